Imports System.IO
Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Test helpers: a fresh database, settings and meter for each test, the main form as the
''' program shows it, and a closer that shuts each message box as it opens and keeps its text.
''' </summary>
Public MustInherit Class TestBase
    Implements IDisposable

    Protected ReadOnly Messages As New List(Of String)
    Private ReadOnly closer As New Timer With {.Interval = 50}
    Private ReadOnly forms As New List(Of Form)
    Protected ReadOnly MeterFile As String = Path.Combine(Path.GetTempPath(), "teldalor-test-meter.xml")

    Protected Sub New()
        Dim db As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Teldalor.db3")
        If File.Exists(db) Then File.Delete(db)
        With Global.Teldalor.My.MySettings.Default
            .SUserID = ""
            .SHeightUnit = 512
            .SWeightUnit = 2048
            .SUserNo = 0
            .SBGUnit = 1
        End With
        Environment.SetEnvironmentVariable("PCLINK_METER", MeterFile)
        If File.Exists(MeterFile) Then File.Delete(MeterFile)
        getNowUserProfile()
        getSoftwareSetting("MPShow")
        AddHandler closer.Tick, AddressOf CloseMessageBoxes
        closer.Start()
    End Sub

    Private Sub CloseMessageBoxes(sender As Object, e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f.GetType().Name = "MessageBoxForm" Then
                Messages.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                f.Close()
            End If
        Next
    End Sub

    Protected Function ShowMainForm() As MainForm
        Dim f As New MainForm
        forms.Add(f)
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    Protected Shared Function Grid(f As MainForm) As DataGridView
        Return CType(f.UP_UserProfile.Controls.Find("dataGridView1", True)(0), DataGridView)
    End Function

    ''' <summary>
    ''' Clicks a control as the user would (a PictureBox has no PerformClick).
    ''' </summary>
    Protected Shared Sub Click(c As Control)
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {EventArgs.Empty})
        Application.DoEvents()
    End Sub

    Protected Shared Function Key(c As Control, ch As Char) As Boolean
        Dim e As New KeyPressEventArgs(ch)
        GetType(Control).GetMethod("OnKeyPress", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {e})
        Return e.Handled
    End Function

    Protected Shared Function UserRow() As DataRow
        Return getDataTable("SELECT * FROM UserProfile WHERE UserNo = 1").Rows(0)
    End Function

    ''' <summary>
    ''' Writes the attached meter's file: attach is the Attach element, body its Targets and Users.
    ''' </summary>
    Protected Sub WriteMeter(projectNo As String, attach As String, body As String, Optional subModel As String = "")
        File.WriteAllText(MeterFile, "<Meter ProjectNo=""" & projectNo & """ SubModel=""" & subModel & """ Clock=""2026-01-01T00:00:00"">" & attach & body & "</Meter>")
    End Sub

    Protected Function Meter() As XElement
        Return XElement.Load(MeterFile)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        closer.Stop()
        closer.Dispose()
        For Each f As Form In forms
            f.Close()
        Next
        Application.DoEvents()
    End Sub
End Class
