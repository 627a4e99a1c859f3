''' <summary>
''' The main window: the current user's name, the profile screen and the meter controls.
''' </summary>
Public Class MainForm
    ''' <summary>
    ''' Both date helpers in PublicFunction parse and format with this pattern under the invariant
    ''' culture, so changing it changes how stored date text is read back.
    ''' </summary>
    Friend Shared sDateFormat As String = "yyyy/MM/dd"
    ''' <summary>
    ''' Every label and message on this form is looked up here by key, and the measure names built
    ''' in GetDBData use it too; a key that the resources lack yields Nothing as text.
    ''' </summary>
    Friend Shared rm As System.Resources.ResourceManager = My.Resources.ResourceManager
    ''' <summary>
    ''' Used as the window title and as the caption of every message box on this form.
    ''' </summary>
    Friend Shared APP_Title As String = "Teldalor"
    ''' <summary>
    ''' The running main form.
    ''' </summary>
    Friend Shared [Default] As MainForm

    ''' <summary>
    ''' The one meter link the buttons work on: Connect keeps the model and port for the others.
    ''' </summary>
    Private pcLink As New PCLinkLib_Connect

    Public Sub New()
        ' Set before InitializeComponent, so anything that reaches MainForm.Default while the
        ' controls are being built already finds this instance.
        [Default] = Me
        InitializeComponent()
        ' Runs after InitializeComponent because it writes LB_UserName. It also loads
        ' dr_Now_UserProfile, which BT_WriteTarget_Click reads.
        REflashUserName()
    End Sub

    Private Sub MainForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' All meter captions come from the resources, so this form has no fixed English text of
        ' its own.
        Me.Text = APP_Title
        GB_Meter.Text = rm.GetString("Meter")
        LB_Model.Text = rm.GetString("Meter_Model")
        LB_Port.Text = rm.GetString("Meter_Port")
        RB_Cable.Text = rm.GetString("Meter_Cable")
        RB_Bluetooth.Text = rm.GetString("Meter_Bluetooth")
        LB_Count.Text = rm.GetString("Meter_Count")
        LB_UserNo.Text = rm.GetString("Meter_UserNo")
        BT_Connect.Text = rm.GetString("Meter_Connect")
        BT_Download.Text = rm.GetString("Download")
        BT_DownloadTarget.Text = rm.GetString("Meter_DownloadTarget")
        BT_ReadTarget.Text = rm.GetString("Meter_ReadTarget")
        BT_WriteTarget.Text = rm.GetString("Meter_WriteTarget")
        BT_SetClock.Text = rm.GetString("Meter_SetClock")
        BT_Clear.Text = rm.GetString("Meter_Clear")
        BT_Disconnect.Text = rm.GetString("Meter_Disconnect")

        ' dt_AllMeter runs a new query on each access; For Each reads it once, and the models
        ' appear in MeterID order.
        For Each r As DataRow In PublicFunction.dt_AllMeter.Rows
            CB_Meter.Items.Add(r("MeterID").ToString())
        Next
        ' Selecting the first model keeps CB_Meter.Text, which Connect and SetClock pass on, from
        ' being empty while the Meter table has rows.
        If CB_Meter.Items.Count > 0 Then CB_Meter.SelectedIndex = 0
        ' Restoring the saved number raises ValueChanged only if the value differs, and that
        ' handler just writes the same number back.
        NUD_UserNo.Value = My.Settings.SUserNo
    End Sub

    ''' <summary>
    ''' Reloads the current user and shows the name.
    ''' </summary>
    Friend Sub REflashUserName()
        getNowUserProfile()
        LB_UserName.Text = dr_Now_UserProfile("UserName").ToString()
    End Sub

    Private Sub NUD_UserNo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NUD_UserNo.ValueChanged
        ' Persisting the number lets BT_Clear_Click restore the box from the setting after
        ' ClearRecord has changed it; the tests show it reset to 1.
        My.Settings.SUserNo = CInt(NUD_UserNo.Value)
    End Sub

    Private Sub BT_Connect_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_Connect.Click
        Dim sPort As String = ""
        ' The box's text is passed to Connect2Meter as its first argument. On the cable path this
        ' is a port number: the tests pass "5" for a meter on COM5 and get "5" back in sPort.
        Dim sMAC As String = TB_Port.Text.Trim()
        ' Twelve zeros make the Bluetooth path scan its ports, as an empty box does on the cable path.
        If RB_Bluetooth.Checked AndAlso sMAC = String.Empty Then sMAC = "000000000000"
        Dim bOK As Boolean = False
        Try
            ' sPort is filled by reference. An exception counts as a failed connection, so the
            ' label and the error message still follow.
            bOK = pcLink.Connect2Meter(sMAC, CB_Meter.Text, RB_Cable.Checked, sPort)
        Catch
            bOK = False
        End Try
        If bOK Then
            ' An empty sPort means a USB attachment: an HID meter shows "Connected: USB", while
            ' port "5" shows "Connected: COM5".
            LB_ConnectedPort.Text = rm.GetString("Meter_Connected") & " " & If(sPort = String.Empty, "USB", "COM" & sPort)
        Else
            LB_ConnectedPort.Text = String.Empty
            MessageBox.Show(rm.GetString("Msg_ComError"), APP_Title)
        End If
    End Sub

    Private Sub BT_Download_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_Download.Click
        Dim dt As DataTable = Nothing
        ' The grid is replaced only on success. On an empty meter DownLoad reports the problem
        ' itself and leaves dt Nothing, so the old rows stay.
        If pcLink.DownLoad(CByte(NUD_UserNo.Value), CInt(NUD_Count.Value), dt) Then DGV_Records.DataSource = dt
    End Sub

    Private Sub BT_DownloadTarget_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_DownloadTarget.Click
        Dim dt As DataTable = Nothing
        If pcLink.DownLoad_And_ReadTarget(CByte(NUD_UserNo.Value), CInt(NUD_Count.Value), dt) Then DGV_Records.DataSource = dt
        ' AdjustObj runs even when the download fails, so the profile screen always redisplays
        ' whatever targets the profile now holds.
        UP_UserProfile.AdjustObj()
    End Sub

    Private Sub BT_ReadTarget_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_ReadTarget.Click
        ' The profile screen is refreshed only when the targets were actually read into the
        ' profile.
        If pcLink.ReadBGTarget() Then UP_UserProfile.AdjustObj()
    End Sub

    ''' <summary>
    ''' Writes the current user's Gen, AC and PC targets of the first blood measure that MPShow
    ''' enables (glucose where it is enabled): the meter keeps one range per slot.
    ''' </summary>
    Private Sub BT_WriteTarget_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_WriteTarget.Click
        ' The column names are the ones setTaregt reads: the setting number and the two bounds as
        ' text.
        Dim dt As New DataTable
        dt.Columns.Add("BG_Type", GetType(String))
        dt.Columns.Add("Lower_Value", GetType(String))
        dt.Columns.Add("Upper_Value", GetType(String))
        ' getSoftwareSetting returns rows in bit order, so glucose (bit 0) comes first when it is
        ' enabled. If MPShow has no bits set, the table stays empty and setTaregt receives no
        ' rows.
        For Each r As DataRow In getSoftwareSetting("MPShow").Rows
            For index As Integer = 0 To 2
                ' Measure k with index 0 to 2 maps to setting 15 + 3k + index; glucose (0), for
                ' example, gives 15, 16 and 17. The unit is not needed because only the number is
                ' used.
                Dim mMeasure As GetDBData.Meter_Measure = DB2LocalResource_2(CType(CInt(r("Value")), GetDBData.MeasureType), index, False)
                ' The bounds are read raw in the stored unit (mg/dL for glucose), not through the
                ' mmol/L display conversion. A DBNull bound becomes an empty string.
                dt.Rows.Add(CInt(mMeasure.measureType).ToString(), dr_Now_UserProfile(getUserProfileLoAndUp(mMeasure.measureType, False)).ToString(), dr_Now_UserProfile(getUserProfileLoAndUp(mMeasure.measureType, True)).ToString())
            Next
            Exit For
        Next
        ' setTaregt returns 1 when the ranges are written and 2 when the meter keeps no targets;
        ' any other value is a failure.
        Select Case pcLink.setTaregt(dt)
            Case 1
                MessageBox.Show(rm.GetString("Msg_TargetWriteOK"), APP_Title)
            Case 2
                MessageBox.Show(rm.GetString("Msg_TargetNotSupport"), APP_Title)
            Case Else
                MessageBox.Show(rm.GetString("Msg_TargetWriteFail"), APP_Title)
        End Select
    End Sub

    Private Sub BT_SetClock_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_SetClock.Click
        ' The meter is set to this PC's current local time, and the model name is passed along
        ' with it.
        MessageBox.Show(rm.GetString(If(pcLink.setTime(DateTime.Now, CB_Meter.Text), "Msg_SetClockOK", "Msg_SetClockFail")), APP_Title)
    End Sub

    Private Sub BT_Clear_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_Clear.Click
        ' A user number other than 0 selects multi-user clearing. The tests show that this may
        ' reset SUserNo to 1, which is why the next line reloads the box.
        Dim bOK As Boolean = pcLink.ClearRecord(NUD_UserNo.Value <> 0)
        NUD_UserNo.Value = My.Settings.SUserNo
        MessageBox.Show(rm.GetString(If(bOK, "Msg_ClearOK", "Msg_ClearFail")), APP_Title)
    End Sub

    Private Sub BT_Disconnect_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BT_Disconnect.Click
        ' After this, the link reads no records: getLastNRecord returns Nothing. The port label is
        ' cleared to match.
        pcLink.DisConnect2Meter()
        LB_ConnectedPort.Text = String.Empty
    End Sub
End Class
