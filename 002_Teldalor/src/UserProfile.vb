' Shows the current user's profile and per-measurement target ranges, lets the user edit them, and
' writes them back. Load fills the boxes from dr_Now_UserProfile, converting height and weight to
' the display unit picked in My.Settings. AdjustObj builds a four-column grid with one row per
' setting from the MPShow, BPShow and IRTShow lists, and tags each row with its setting number.
' CellValidating checks grid cells as they are edited, and PB_Save_Click repeats the checks over
' the whole form. getUserProfileParameters then turns everything into Name/Value pairs for
' SaveUserProfile, while bIsShowMessageBox links the click handler to the Save button's next
' MouseUp.
Imports System.Drawing.Drawing2D
Imports System.Globalization

Public Class UserProfile

    ''' <summary>
    ''' Set to True on every exit from PB_Save_Click, whether the save succeeded, failed or was
    ''' stopped by a check. The next MouseUp reads it, shows the plain Button_Save image instead of
    ''' the hover image, and clears it again.
    ''' </summary>
    Private bIsShowMessageBox As Boolean

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' AdjustObj runs before the labels and values are filled, so the grid is built with its
    ''' localized headers before anything else on the tab is set.
    ''' </summary>
    Private Sub UserProfile_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        DTP_Birthday.Format = DateTimePickerFormat.Custom
        DTP_Birthday.CustomFormat = MainForm.sDateFormat

        AdjustObj()

        Label1.Text = MainForm.Default.rm.GetString("UserProfile_UserID")
        Label2.Text = MainForm.Default.rm.GetString("UserName")
        Label3.Text = MainForm.Default.rm.GetString("UserProfile_Birthday")
        Label4.Text = MainForm.Default.rm.GetString("UserProfile_Sex")
        Label5.Text = MainForm.Default.rm.GetString("UserProfile_Height")
        Label6.Text = MainForm.Default.rm.GetString("UserProfile_Weight")

        RB_Male.Text = MainForm.Default.rm.GetString("Sex_M")
        RB_Female.Text = MainForm.Default.rm.GetString("Sex_F")

        Me.TabPage1.Text = MainForm.Default.rm.GetString("UserData")

        ' In this block only 512 and 1024 change anything: 512 hides the inch box and its label,
        ' and 1024 shows both. With any other value the label texts stay as they were.
        If My.Settings.SHeightUnit = 512 Then
            TB_Height1.Visible = False
            Label22.Visible = False
            Label21.Text = MainForm.Default.rm.GetString("HeightUnit_cm")
        ElseIf My.Settings.SHeightUnit = 1024 Then
            TB_Height1.Visible = True
            Label22.Visible = True
            Label21.Text = MainForm.Default.rm.GetString("UserProfile_feet")
            Label22.Text = MainForm.Default.rm.GetString("UserProfile_inch")
        End If

        If My.Settings.SWeightUnit = 4096 Then
            Label23.Text = MainForm.Default.rm.GetString("WeightUnit_pound")
        ElseIf My.Settings.SWeightUnit = 2048 Then
            Label23.Text = MainForm.Default.rm.GetString("WeightUnit_kg")
        End If

        ' The stored profile values are copied into the boxes. Gender "0" selects male and any
        ' other stored value selects female.
        TB_UserID.Text = dr_Now_UserProfile("UserID").ToString()
        TB_UserName.Text = dr_Now_UserProfile("UserName").ToString()
        DTP_Birthday.Value = PublicFunction.string2DateTime_Date(dr_Now_UserProfile("Birthday").ToString())
        If (dr_Now_UserProfile("Gender").ToString() = "0") Then
            RB_Male.Checked = True
            RB_Female.Checked = False
        Else
            RB_Male.Checked = False
            RB_Female.Checked = True
        End If
        ' Any height setting other than 512 takes the Else branch, so the stored height is split
        ' into feet and inches by the two helper calls. With 512 the stored value is shown
        ' directly and the inch box holds "0", which getUserProfileParameters still passes to
        ' chDBValue_Height.
        If My.Settings.SHeightUnit = 512 Then
            ' {0:F1} formats with the current culture and one decimal, so a stored 170 shows as
            ' "170.0" or "170,0". This is why the key filter accepts a comma.
            TB_Height.Text = String.Format("{0:F1}", Convert.ToSingle(dr_Now_UserProfile("Height")))
            TB_Height1.Text = "0"
        Else
            TB_Height.Text = String.Format("{0:F1}", PublicFunction.chFormValue_Height_Feet(Convert.ToSingle(dr_Now_UserProfile("Height"))))
            TB_Height1.Text = String.Format("{0:F1}", PublicFunction.chFormValue_Height_Inch(Convert.ToSingle(dr_Now_UserProfile("Height"))))
        End If
        ' Weight mirrors height: the 2048 setting shows the stored value directly, and any other
        ' value goes through chFormValue_Weight first.
        If My.Settings.SWeightUnit = 2048 Then
            TB_Weight.Text = String.Format("{0:F1}", Convert.ToSingle(dr_Now_UserProfile("Weight")))
        Else
            TB_Weight.Text = String.Format("{0:F1}", PublicFunction.chFormValue_Weight(Convert.ToSingle(dr_Now_UserProfile("Weight"))))
        End If

        setToolTip()
        ' Wired here rather than with Handles. Because Load runs once, AdjustObj can rebuild the
        ' grid later without attaching this handler a second time.
        AddHandler dataGridView1.EditingControlShowing, AddressOf dataGridView1_EditingControlShowing
    End Sub

    Private Sub setToolTip()
        ' Set up the ToolTip text for the Object.
        TT_UserProfile.SetToolTip(PB_Save, MainForm.Default.rm.GetString("Save"))
    End Sub

    ''' <summary>
    ''' Rebuilds the target grid from nothing, clearing both columns and rows. It runs from Load and
    ''' again after a successful save, so the rows then reload their ranges from the stored
    ''' settings.
    ''' </summary>
    Friend Sub AdjustObj()
        dataGridView1.Columns.Clear()
        dataGridView1.Rows.Clear()
        ' EditOnEnter starts editing as soon as a cell becomes current. The user can type into a
        ' lower or upper cell without first double-clicking it.
        dataGridView1.EditMode = DataGridViewEditMode.EditOnEnter

        ' Add a TextBox column to the DataGridView.
        Dim columnTarget As DataGridViewColumn = _
           New DataGridViewTextBoxColumn()
        columnTarget.HeaderText = MainForm.Default.rm.GetString("UserProfile_TargetSetting")
        ' Columns 0 (setting name) and 3 (unit) are read-only; only the lower and upper columns,
        ' indexes 1 and 2, take input. CellValidating and the save loops depend on that column
        ' order.
        columnTarget.ReadOnly = True
        columnTarget.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        dataGridView1.Columns.Add(columnTarget)

        ' Add a TextBox column to the DataGridView.
        Dim columnLower As DataGridViewColumn = _
           New DataGridViewTextBoxColumn()
        columnLower.HeaderText = MainForm.Default.rm.GetString("UserProfile_Lower")
        columnLower.ReadOnly = False
        columnLower.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        dataGridView1.Columns.Add(columnLower)

        ' Add a TextBox column to the DataGridView.
        Dim columnUpper As DataGridViewColumn = _
           New DataGridViewTextBoxColumn()
        columnUpper.HeaderText = MainForm.Default.rm.GetString("UserProfile_Upper")
        columnUpper.ReadOnly = False
        columnUpper.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        dataGridView1.Columns.Add(columnUpper)

        ' Add a TextBox column to the DataGridView.
        Dim columnUnit As DataGridViewColumn = _
           New DataGridViewTextBoxColumn()
        columnUnit.HeaderText = MainForm.Default.rm.GetString("UserProfile_Unit")
        columnUnit.ReadOnly = True
        columnUnit.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        dataGridView1.Columns.Add(columnUnit)

        dataGridView1.AutoResizeColumns()

        dataGridView1.RowHeadersVisible = False
        ' Turning off the new-row placeholder means every row in Rows is a real setting row with
        ' its Tags set. The loops over Rows.Count read Cells(0).Tag, Cells(1).Tag and Cells(2).Tag
        ' from each row.
        dataGridView1.AllowUserToAddRows = False

        dataGridView1.BackgroundColor = Color.White

        Add_Support_TargetSetting()

        Dim dgvCellStyle As DataGridViewCellStyle = New DataGridViewCellStyle()
        dgvCellStyle.Padding = New Padding(5, 0, 0, 0)
        dataGridView1.RowsDefaultCellStyle = dgvCellStyle
    End Sub

    Private Sub Add_Support_TargetSetting()
        ' The three lists are merged into dtMP in this order, so the grid shows the MP settings
        ' first and then the BP and IRT ones. Each source row needs a numeric "Value" and a
        ' "Display" column for AddItems.
        Dim dtMP As DataTable = getSoftwareSetting("MPShow")
        Dim dtBP As DataTable = getSoftwareSetting("BPShow")
        Dim dtIRT As DataTable = getSoftwareSetting("IRTShow")
        dtMP.Merge(dtBP)
        dtMP.Merge(dtIRT)

        AddItems(dtMP)
    End Sub

    Private Sub AddItems(ByVal tmp As DataTable)
        ' The grid is filled row by row rather than bound, and Rows.Clear cannot be called while a
        ' DataSource is set. The binding is therefore dropped first.
        dataGridView1.DataSource = Nothing
        dataGridView1.Rows.Clear()
        Dim tempHeight As Integer = 0
        For Each drSD As DataRow In tmp.Rows
            ' "Value" is the setting number that every later lookup uses: the unit name, the lower
            ' and upper range, and the keys that getUserProfileParameters writes.
            Dim setNO As Integer = Convert.ToInt32(drSD("Value").ToString())
            Dim setunitName As String = getUserSetting_Unit_Name(setNO)

            '新增Range區域
            dataGridView1.Rows.Add(New String() {drSD("Display").ToString()})

            Dim dgvcLower As New DataGridViewTextBoxCell
            dgvcLower.Value = getUserProfil_TargerRange(setNO, False)

            ' Column 0's Tag holds the setting number as a string, and columns 1 and 2 hold it as
            ' an Integer. Readers convert both with ToString and then ToInt32, so either form
            ' works.
            dataGridView1.Rows(dataGridView1.Rows.Count - 1).Cells(0).Tag = setNO.ToString()

            ' The new cell is put in the row before its Tag is set. A Tag set on the cell it
            ' replaces would be discarded along with that cell.
            dataGridView1.Rows(dataGridView1.Rows.Count - 1).Cells(1) = dgvcLower
            dataGridView1.Rows(dataGridView1.Rows.Count - 1).Cells(1).Tag = setNO

            ' Lower bounds of the Ketone and CHOL settings, in all their variants, cannot be
            ' edited. Only their upper bound is user-set, though both values are still saved.
            Select Case setNO
                Case MeasureType.Ketone, MeasureType.Ketone_Gen, MeasureType.Ketone_AC, MeasureType.Ketone_PC, MeasureType.CHOL, MeasureType.CHOL_Gen, MeasureType.CHOL_AC, MeasureType.CHOL_PC
                    dataGridView1.Rows(dataGridView1.Rows.Count - 1).Cells(1).ReadOnly = True
            End Select

            Dim dgvcUpper As New DataGridViewTextBoxCell
            dgvcUpper.Value = getUserProfil_TargerRange(setNO, True)
            dataGridView1.Rows(dataGridView1.Rows.Count - 1).Cells(2) = dgvcUpper
            dataGridView1.Rows(dataGridView1.Rows.Count - 1).Cells(2).Tag = setNO

            Dim dgvcUnit As New DataGridViewTextBoxCell
            dgvcUnit.Value = setunitName
            dataGridView1.Rows(dataGridView1.Rows.Count - 1).Cells(3) = dgvcUnit

            ' Adds up the heights of the rows added so far, so the grid can be sized to fit them
            ' after the loop.
            tempHeight = tempHeight + dataGridView1.Rows(dataGridView1.Rows.Count - 1).Height
        Next

        ' The grid only ever shrinks here and never grows. For example, with a 23-pixel header and
        ' three 22-pixel rows the fit is 23 + 66 + 2 = 91, so a 150-pixel grid becomes 91 while an
        ' 80-pixel grid stays 80.
        If dataGridView1.Height >= dataGridView1.ColumnHeadersHeight + tempHeight + 2 Then
            dataGridView1.Height = dataGridView1.ColumnHeadersHeight + tempHeight + 2
        End If
        dataGridView1.AutoResizeColumns()
        dataGridView1.Refresh()
    End Sub

    ''' <summary>
    ''' Builds the Name/Value list handed to SaveUserProfile. Text values are wrapped in single
    ''' quotes with any single quote inside doubled, so O'Neil becomes 'O''Neil', and Gender becomes
    ''' '0' for male or '1' for female.
    ''' </summary>
    Private Function getUserProfileParameters() As DataTable
        Dim tmp As New DataTable
        tmp.Columns.Add("Name", GetType(String))
        tmp.Columns.Add("Value", GetType(String))

        tmp.Rows.Add(New Object() {"UserNo", dr_Now_UserProfile("UserNo").ToString()})
        tmp.Rows.Add(New Object() {"UserID", "'" + TB_UserID.Text.Trim().Replace("'", "''") + "'"})
        tmp.Rows.Add(New Object() {"UserName", "'" + TB_UserName.Text.Trim().Replace("'", "''") + "'"})
        tmp.Rows.Add(New Object() {"Birthday", "'" + PublicFunction.DateTime2String_Date(DTP_Birthday.Value) + "'"})
        tmp.Rows.Add(New Object() {"Gender", If(RB_Male.Checked, "'0'", "'1'")})
        Dim tmpDouble As Double
        ' Both height boxes are passed to chDBValue_Height. The "F" format with en-US culture
        ' always gives two decimals and a period, so 170.5 is stored as "170.50" whatever the
        ' user's culture.
        tmpDouble = PublicFunction.chDBValue_Height(Convert.ToSingle(TB_Height.Text), Convert.ToSingle(TB_Height1.Text))
        tmp.Rows.Add(New Object() {"Height", tmpDouble.ToString("F", System.Globalization.CultureInfo.CreateSpecificCulture("en-US"))})
        tmpDouble = PublicFunction.chDBValue_Weight(Convert.ToSingle(TB_Weight.Text))
        tmp.Rows.Add(New Object() {"Weight", tmpDouble.ToString("F", System.Globalization.CultureInfo.CreateSpecificCulture("en-US"))})

        Dim iCountList As Integer
        ' Each grid row adds one lower pair and one upper pair, or three of each for the seven
        ' settings listed below. A Glucose row with 70 and 180 therefore adds six rows: the lower
        ' value under the Glucose, Glucose_AC and Glucose_PC lower keys, and the upper value under
        ' the three upper keys.
        For iCountList = 0 To dataGridView1.Rows.Count - 1
            Dim setListNo As Integer = Convert.ToInt32(dataGridView1.Rows(iCountList).Cells(0).Tag.ToString())

            ' The lower cell's text is passed through ValueChangeByUnit with that cell's own
            ' setting number before it is stored. getUserProfileLoAndUp(..., False) below picks
            ' the lower key name.
            Dim s As String = PublicFunction.ValueChangeByUnit(Convert.ToInt32(dataGridView1.Rows(iCountList).Cells(1).Tag.ToString()), dataGridView1.Rows(iCountList).Cells(1).Value.ToString())

            s = s.Replace(","c, "."c) 'replace symbol ,(Chinese version)->.(Insert DB)

            If setListNo = MeasureType.Glucose Then
                tmp.Rows.Add(New Object() {getUserProfileLoAndUp(setListNo, False), s})
                tmp.Rows.Add(New Object() {getUserProfileLoAndUp(MeasureType.Glucose_AC, False), s})
                tmp.Rows.Add(New Object() {getUserProfileLoAndUp(MeasureType.Glucose_PC, False), s})
            ElseIf setListNo = MeasureType.Ketone Then
                tmp.Rows.Add(New Object() {getUserProfileLoAndUp(setListNo, False), s})
                tmp.Rows.Add(New Object() {getUserProfileLoAndUp(MeasureType.Ketone_AC, False), s})
                tmp.Rows.Add(New Object() {getUserProfileLoAndUp(MeasureType.Ketone_PC, False), s})
            ElseIf setListNo = MeasureType.CHOL Then
                tmp.Rows.Add(New Object() {getUserProfileLoAndUp(setListNo, False), s})
                tmp.Rows.Add(New Object() {getUserProfileLoAndUp(MeasureType.CHOL_AC, False), s})
                tmp.Rows.Add(New Object() {getUserProfileLoAndUp(MeasureType.CHOL_PC, False), s})
            ElseIf setListNo = MeasureType.UA Then
                tmp.Rows.Add(New Object() {getUserProfileLoAndUp(setListNo, False), s})
                tmp.Rows.Add(New Object() {getUserProfileLoAndUp(MeasureType.UA_AC, False), s})
                tmp.Rows.Add(New Object() {getUserProfileLoAndUp(MeasureType.UA_PC, False), s})
            ElseIf setListNo = MeasureType.Lactate Then
                tmp.Rows.Add(New Object() {getUserProfileLoAndUp(setListNo, False), s})
                tmp.Rows.Add(New Object() {getUserProfileLoAndUp(MeasureType.Lactate_AC, False), s})
                tmp.Rows.Add(New Object() {getUserProfileLoAndUp(MeasureType.Lactate_PC, False), s})
            ElseIf setListNo = MeasureType.Hb Then
                tmp.Rows.Add(New Object() {getUserProfileLoAndUp(setListNo, False), s})
                tmp.Rows.Add(New Object() {getUserProfileLoAndUp(MeasureType.Hb_AC, False), s})
                tmp.Rows.Add(New Object() {getUserProfileLoAndUp(MeasureType.Hb_PC, False), s})
            ElseIf setListNo = MeasureType.HCT Then
                tmp.Rows.Add(New Object() {getUserProfileLoAndUp(setListNo, False), s})
                tmp.Rows.Add(New Object() {getUserProfileLoAndUp(MeasureType.HCT_AC, False), s})
                tmp.Rows.Add(New Object() {getUserProfileLoAndUp(MeasureType.HCT_PC, False), s})
            Else
                ' Only the blood measure rows copy the same value under their AC and PC keys too. Any
                ' other row writes just its own key.
                tmp.Rows.Add(New Object() {getUserProfileLoAndUp(setListNo, False), s})
            End If

            ' The upper bound comes from column 2 and follows the same steps as the lower bound.
            ' The only difference is that getUserProfileLoAndUp is called with True.
            s = PublicFunction.ValueChangeByUnit(Convert.ToInt32(dataGridView1.Rows(iCountList).Cells(2).Tag.ToString()), dataGridView1.Rows(iCountList).Cells(2).Value.ToString())

            s = s.Replace(","c, "."c) 'replace symbol ,(Chinese version)->.(Insert DB)

            If setListNo = MeasureType.Glucose Then
                tmp.Rows.Add(New Object() {getUserProfileLoAndUp(setListNo, True), s})
                tmp.Rows.Add(New Object() {getUserProfileLoAndUp(MeasureType.Glucose_AC, True), s})
                tmp.Rows.Add(New Object() {getUserProfileLoAndUp(MeasureType.Glucose_PC, True), s})
            ElseIf setListNo = MeasureType.Ketone Then
                tmp.Rows.Add(New Object() {getUserProfileLoAndUp(setListNo, True), s})
                tmp.Rows.Add(New Object() {getUserProfileLoAndUp(MeasureType.Ketone_AC, True), s})
                tmp.Rows.Add(New Object() {getUserProfileLoAndUp(MeasureType.Ketone_PC, True), s})
            ElseIf setListNo = MeasureType.CHOL Then
                tmp.Rows.Add(New Object() {getUserProfileLoAndUp(setListNo, True), s})
                tmp.Rows.Add(New Object() {getUserProfileLoAndUp(MeasureType.CHOL_AC, True), s})
                tmp.Rows.Add(New Object() {getUserProfileLoAndUp(MeasureType.CHOL_PC, True), s})
            ElseIf setListNo = MeasureType.UA Then
                tmp.Rows.Add(New Object() {getUserProfileLoAndUp(setListNo, True), s})
                tmp.Rows.Add(New Object() {getUserProfileLoAndUp(MeasureType.UA_AC, True), s})
                tmp.Rows.Add(New Object() {getUserProfileLoAndUp(MeasureType.UA_PC, True), s})
            ElseIf setListNo = MeasureType.Lactate Then
                tmp.Rows.Add(New Object() {getUserProfileLoAndUp(setListNo, True), s})
                tmp.Rows.Add(New Object() {getUserProfileLoAndUp(MeasureType.Lactate_AC, True), s})
                tmp.Rows.Add(New Object() {getUserProfileLoAndUp(MeasureType.Lactate_PC, True), s})
            ElseIf setListNo = MeasureType.Hb Then
                tmp.Rows.Add(New Object() {getUserProfileLoAndUp(setListNo, True), s})
                tmp.Rows.Add(New Object() {getUserProfileLoAndUp(MeasureType.Hb_AC, True), s})
                tmp.Rows.Add(New Object() {getUserProfileLoAndUp(MeasureType.Hb_PC, True), s})
            ElseIf setListNo = MeasureType.HCT Then
                tmp.Rows.Add(New Object() {getUserProfileLoAndUp(setListNo, True), s})
                tmp.Rows.Add(New Object() {getUserProfileLoAndUp(MeasureType.HCT_AC, True), s})
                tmp.Rows.Add(New Object() {getUserProfileLoAndUp(MeasureType.HCT_PC, True), s})
            Else
                tmp.Rows.Add(New Object() {getUserProfileLoAndUp(setListNo, True), s})
            End If
        Next
        Return tmp
    End Function

    ''' <summary>
    ''' The four mouse handlers only swap the Save picture between its idle, hover and pressed
    ''' images.
    ''' </summary>
    Private Sub PB_Save_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles PB_Save.MouseEnter
        PB_Save.Image = My.Resources.Button_Save_Select
    End Sub

    Private Sub PB_Save_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PB_Save.MouseDown
        PB_Save.Image = My.Resources.Button_Save_Enter
    End Sub

    ''' <summary>
    ''' After a click has shown a message box, the pointer may no longer be over the button, so the
    ''' idle image is restored instead of the hover image.
    ''' </summary>
    Private Sub PB_Save_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PB_Save.MouseUp
        If bIsShowMessageBox = True Then
            bIsShowMessageBox = False
            PB_Save.Image = My.Resources.Button_Save
        Else
            PB_Save.Image = My.Resources.Button_Save_Select
        End If
    End Sub

    Private Sub PB_Save_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles PB_Save.MouseLeave
        PB_Save.Image = My.Resources.Button_Save
    End Sub

    ''' <summary>
    ''' Runs the checks in a fixed order and stops at the first failure; each check shows its own
    ''' message and focuses the offending box or cell. Only when all of them pass is the profile
    ''' built and saved.
    ''' </summary>
    Private Sub PB_Save_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PB_Save.Click
        Dim isSucess As Boolean
        Dim irowcount, iColCount As Integer

        ' Focusing the grid and making the first cell current ends any edit in progress. This
        ' raises CellValidating for the edited cell, so the loops below read committed values.
        dataGridView1.Focus()

        Try
            dataGridView1.CurrentCell = dataGridView1.Rows(0).Cells(0)
        Catch
            bIsShowMessageBox = True
            Exit Sub
        End Try

        '檢查字串
        If (TB_UserID.Text.Trim() = "") Then
            MessageBox.Show(MainForm.Default.rm.GetString("Msg_NotEmpty"), MainForm.APP_Title)
            bIsShowMessageBox = True
            Exit Sub
        Else
            ' checkUserIDExist is given the ID exactly as typed, untrimmed, while the empty check
            ' above and the saved setting both use the trimmed text.
            If checkUserIDExist(TB_UserID.Text, False) Then
                MessageBox.Show(MainForm.Default.rm.GetString("Msg_UserIDExist"), MainForm.APP_Title)
                bIsShowMessageBox = True
                Exit Sub
            End If
        End If

        '檢查身高
        If Check_Height() = False Then
            TB_Height.Focus()
            bIsShowMessageBox = True
            Exit Sub
        End If

        '檢查身高(英吋)
        If My.Settings.SHeightUnit = 1024 Then
            If Check_Inch() = False Then
                TB_Height1.Focus()
                bIsShowMessageBox = True
                Exit Sub
            End If
        End If

        '檢查體重
        If Check_Weight() = False Then
            TB_Weight.Focus()
            bIsShowMessageBox = True
            Exit Sub
        End If

        '檢查Target setting  upper lower
        If Check_TargetSetting() = False Then
            bIsShowMessageBox = True
            Exit Sub
        End If

        '檢查Target Setting 資料欄位
        For irowcount = 0 To dataGridView1.Rows.Count - 1
            For iColCount = 1 To 2
                If check_intFloat(dataGridView1.Rows(irowcount).Cells(iColCount).Value.ToString(), Convert.ToInt32(dataGridView1.Rows(irowcount).Cells(iColCount).Tag.ToString())) = False Then
                    dataGridView1.Focus()
                    dataGridView1.CurrentCell = dataGridView1(iColCount, irowcount)
                    bIsShowMessageBox = True
                    Exit Sub
                End If
            Next
        Next


        Dim dt As DataTable = getUserProfileParameters()
        isSucess = SaveUserProfile(dt)
        If (isSucess = True) Then
            ' On success the trimmed ID is stored in the user settings before the grid is rebuilt
            ' and the main form's user name is refreshed.
            My.Settings.SUserID = TB_UserID.Text.Trim()
            MsgBox(MainForm.Default.rm.GetString("SoftwareSet_SaveOK"), MsgBoxStyle.OkOnly, MainForm.APP_Title)
            AdjustObj()
            MainForm.Default.REflashUserName()
        Else
            MsgBox(MainForm.Default.rm.GetString("SoftwareSet_SaveFail"), MsgBoxStyle.OkOnly, MainForm.APP_Title)
        End If
        bIsShowMessageBox = True
    End Sub

    ''' <summary>
    ''' setNo is the row's setting number. When checkUnit_Decimal accepts it, any value IsInteger
    ''' accepts passes. Otherwise only integers pass and a message is shown. When IsInteger itself
    ''' rejects the value, False is returned with no message.
    ''' </summary>
    Private Function check_intFloat(ByVal s As String, ByVal setNo As Integer) As Boolean
        Dim bRes As Boolean = checkUnit_Decimal(s, setNo)
        Dim bRet As Boolean = False
        Dim isInt As Boolean = False
        bRet = IsInteger(s, isInt)
        If bRet Then
            '需要判斷是否為小數點
            If bRes = True Then
                Return True
            End If
            If isInt = False Then
                MessageBox.Show(MainForm.Default.rm.GetString("MSG_Integer"), MainForm.APP_Title)
                Return False
            Else
                Return True
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Passes only when every row's lower value is less than or equal to its upper value, so equal
    ''' bounds are allowed. On the first row that fails, the lower cell of that row is selected.
    ''' </summary>
    Private Function Check_TargetSetting() As Boolean
        Dim iCountList As Integer

        For iCountList = 0 To dataGridView1.Rows.Count - 1
            If Convert.ToSingle(dataGridView1.Rows(iCountList).Cells(1).Value.ToString()) > Convert.ToSingle(dataGridView1.Rows(iCountList).Cells(2).Value.ToString()) Then
                MsgBox(MainForm.Default.rm.GetString("MSG_Upper_Lower"), MsgBoxStyle.OkOnly, MainForm.APP_Title)
                dataGridView1.Focus()
                dataGridView1.CurrentCell = dataGridView1.Rows(iCountList).Cells(1)
                Return False
            End If
        Next
        Return True
    End Function

    Private Sub TabPage1_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles TabPage1.Paint
        ' draw gradient background
        Dim myBrush As LinearGradientBrush = New LinearGradientBrush(e.ClipRectangle, Color.White, Color.SteelBlue, LinearGradientMode.Vertical)

        ' fill whole area with gradient brush
        e.Graphics.FillRectangle(myBrush, e.ClipRectangle)
        myBrush.Dispose()

    End Sub

    ''' <summary>
    ''' Returns the MSG_Upper_Lower text when low is greater than high, and an empty string
    ''' otherwise. Equal values count as in order.
    ''' </summary>
    Private Function Compare2Num(ByVal low As String, ByVal high As String) As String
        If Convert.ToSingle(low) > Convert.ToSingle(high) Then
            Return MainForm.Default.rm.GetString("MSG_Upper_Lower")
        End If

        Return ""
    End Function

    ''' <summary>
    ''' Trims the box and rounds it with Round4To5, then writes the rounded text back before the
    ''' parse and range checks. The box shows the rounded value even when the range check fails, and
    ''' anything outside 0 to 999 is refused.
    ''' </summary>
    Private Function Check_Height() As Boolean
        TB_Height.Text = TB_Height.Text.Trim()

        If PublicFunction.IsNumeric(TB_Height.Text) Then
            TB_Height.Text = Convert.ToString(Round4To5(Convert.ToSingle(TB_Height.Text)))
            Dim height As Double = 0

            If Double.TryParse(TB_Height.Text, NumberStyles.Any, NumberFormatInfo.InvariantInfo, height) Then
                If CheckValueRange(TB_Height.Text, 0, 999) = False Then
                    MsgBox(MainForm.Default.rm.GetString("MSG_Value_0To999"), MsgBoxStyle.OkOnly, MainForm.APP_Title)
                    Return False
                Else
                    Return True
                End If
            Else
                MsgBox(MainForm.Default.rm.GetString("MSG_Numeric"), MsgBoxStyle.OkOnly, MainForm.APP_Title)
                Return False
            End If
        Else
            MsgBox(MainForm.Default.rm.GetString("MSG_Numeric"), MsgBoxStyle.OkOnly, MainForm.APP_Title)
            Return False
        End If
        
    End Function

    ''' <summary>
    ''' Applies the same trim, round, parse and 0 to 999 range steps as Check_Height, but to the
    ''' inch box.
    ''' </summary>
    Private Function Check_Inch() As Boolean
        TB_Height1.Text = TB_Height1.Text.Trim()

        If PublicFunction.IsNumeric(TB_Height1.Text) Then
            TB_Height1.Text = Convert.ToString(Round4To5(Convert.ToSingle(TB_Height1.Text)))
            Dim height1 As Double = 0

            If Double.TryParse(TB_Height1.Text, NumberStyles.Any, NumberFormatInfo.InvariantInfo, height1) Then
                If CheckValueRange(TB_Height1.Text, 0, 999) = False Then
                    MsgBox(MainForm.Default.rm.GetString("MSG_Value_0To999"), MsgBoxStyle.OkOnly, MainForm.APP_Title)
                    Return False
                Else
                    Return True
                End If
            Else
                MsgBox(MainForm.Default.rm.GetString("MSG_Numeric"), MsgBoxStyle.OkOnly, MainForm.APP_Title)
                Return False
            End If
        Else
            MsgBox(MainForm.Default.rm.GetString("MSG_Numeric"), MsgBoxStyle.OkOnly, MainForm.APP_Title)
            Return False
        End If

    End Function

    ''' <summary>
    ''' Applies the same trim, round, parse and 0 to 999 range steps as Check_Height, but to the
    ''' weight box.
    ''' </summary>
    Private Function Check_Weight() As Boolean
        TB_Weight.Text = TB_Weight.Text.Trim()

        If PublicFunction.IsNumeric(TB_Weight.Text) Then
            TB_Weight.Text = Convert.ToString(Round4To5(Convert.ToSingle(TB_Weight.Text)))
            Dim weight As Double = 0

            If Double.TryParse(TB_Weight.Text, NumberStyles.Any, NumberFormatInfo.InvariantInfo, weight) Then
                If CheckValueRange(TB_Weight.Text, 0, 999) = False Then
                    MsgBox(MainForm.Default.rm.GetString("MSG_Value_0To999"), MsgBoxStyle.OkOnly, MainForm.APP_Title)
                    Return False
                Else
                    Return True
                End If
            Else
                MsgBox(MainForm.Default.rm.GetString("MSG_Numeric"), MsgBoxStyle.OkOnly, MainForm.APP_Title)
                Return False
            End If
        Else
            MsgBox(MainForm.Default.rm.GetString("MSG_Numeric"), MsgBoxStyle.OkOnly, MainForm.APP_Title)
            Return False
        End If
    End Function

    Private Sub dataGridView1_CellValidating(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles dataGridView1.CellValidating
        ' Validate the lower and upper bound entries.
        If e.ColumnIndex = 1 OrElse e.ColumnIndex = 2 Then
            Dim bCheck As Boolean = True

            ' Checks run in a fixed order: numeric, then parse, then the range for the setting
            ' type, then the integer or decimal rule, then the order of the lower and upper
            ' bounds. Each later step runs only while bCheck is still True, so the user sees only
            ' the first message.
            If dataGridView1.Rows.Count > 0 Then
                Dim newStr As String
                newStr = e.FormattedValue.ToString().Trim()

                If PublicFunction.IsNumeric(newStr) = True Then
                    Dim dec As Double = 0

                    If Double.TryParse(newStr, NumberStyles.Any, NumberFormatInfo.InvariantInfo, dec) = False Then
                        MessageBox.Show(MainForm.Default.rm.GetString("MSG_Numeric"), MainForm.APP_Title)
                        bCheck = False
                    End If
                    If bCheck Then
                        ' The row's setting number decides the allowed range. The glucose
                        ' settings use CheckTypeAndRange, which also supplies the maximum shown in
                        ' the message. All others use 0 to 999.
                        Select Case Convert.ToInt32(dataGridView1(0, e.RowIndex).Tag.ToString())
                            Case MeasureType.Glucose, MeasureType.Glucose_Gen, MeasureType.Glucose_AC, MeasureType.Glucose_PC
                                Dim _max As String = String.Empty
                                If CheckTypeAndRange(Convert.ToInt32(dataGridView1(0, e.RowIndex).Tag.ToString()), newStr, 0, 255, _max) = False Then
                                    Dim str As String = MainForm.Default.rm.GetString("MSG_Value_x2y").Replace("(XxX)", "0")
                                    str = str.Replace("(YyY)", _max)
                                    MessageBox.Show(str, MainForm.APP_Title)
                                    bCheck = False
                                End If
                            Case Else
                                If CheckValueRange(newStr, 0, 999) = False Then
                                    MessageBox.Show(MainForm.Default.rm.GetString("MSG_Value_0To999"), MainForm.APP_Title)
                                    bCheck = False
                                End If
                        End Select
                    End If

                    '需要判斷單位後面是否為小數點
                    If bCheck = True Then
                        If check_intFloat(newStr, Convert.ToInt32(dataGridView1(0, e.RowIndex).Tag.ToString())) = False Then
                            bCheck = False
                        End If
                    End If

                Else
                    MessageBox.Show(MainForm.Default.rm.GetString("MSG_Numeric"), MainForm.APP_Title)
                    bCheck = False
                End If

                ' The new text is compared with the other bound's committed value in the same row.
                ' With lower 70 and upper 180, typing 200 in the lower cell fails because 200 >
                ' 180, and typing 60 in the upper cell fails because 70 > 60.
                If bCheck = True Then
                    If e.ColumnIndex = 1 Then
                        Dim Upper As String

                        Upper = dataGridView1.Rows(e.RowIndex).Cells(2).Value.ToString()
                        If Convert.ToSingle(newStr) > Convert.ToSingle(Upper) Then
                            bCheck = False
                        End If
                    Else
                        Dim Lower As String

                        Lower = dataGridView1.Rows(e.RowIndex).Cells(1).Value.ToString()
                        If Convert.ToSingle(Lower) > Convert.ToSingle(newStr) Then
                            bCheck = False
                        End If
                    End If
                    If bCheck = False Then
                        MsgBox(MainForm.Default.rm.GetString("MSG_Upper_Lower"), MsgBoxStyle.OkOnly, MainForm.APP_Title)
                    End If

                End If
            End If


            ' Setting Cancel keeps the cell current, and CancelEdit restores its last committed
            ' value. In the example above, the lower cell goes back to 70.
            If bCheck = False Then
                e.Cancel = True

                dataGridView1.CancelEdit()
            End If
        End If
    End Sub

    '增加使用者對dg輸入欄位控制, 只能輸入數字 
    Private Sub TB_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles TB_Height.KeyPress, TB_Height1.KeyPress, TB_Weight.KeyPress
        ' Lets through control characters, digits, period and comma, and swallows any other key by
        ' setting Handled. Ctrl+V arrives as a control character, so pasted text is not filtered
        ' here and is left to the Check_ functions and CellValidating.
        If Not Char.IsControl(e.KeyChar) AndAlso Not Char.IsDigit(e.KeyChar) AndAlso e.KeyChar <> "."c AndAlso e.KeyChar <> ","c AndAlso e.KeyChar <> Chr(8) Then
            e.Handled = True
        End If
    End Sub

    '增加使用者對dg輸入欄位控制, 只能輸入數字 
    Private Sub dataGridView1_EditingControlShowing(ByVal sender As System.Object, ByVal e As DataGridViewEditingControlShowingEventArgs)
        ' The grid can hand back the same editing TextBox each time a cell is edited. Removing the
        ' handler before adding it keeps the handler attached only once, even when the same
        ' TextBox is shown again.
        If TypeOf e.Control Is TextBox Then
            RemoveHandler DirectCast(e.Control, TextBox).KeyPress, AddressOf TB_KeyPress
            AddHandler DirectCast(e.Control, TextBox).KeyPress, AddressOf TB_KeyPress
        End If
    End Sub
End Class
