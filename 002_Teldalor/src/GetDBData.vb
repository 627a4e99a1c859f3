Imports System.IO
Imports Mono.Data.Sqlite

''' <summary>
''' The program's database: an SQLite file in the program's folder, made from Teldalor.sql (schema
''' and seed) when it does not exist yet. Values are bound as parameters.
''' </summary>
Public Module GetDBData
    ''' <summary>
    ''' Setting numbers: blood measure k is 0 to 6, its Gen, AC and PC variants are 15 + 3k, 16 + 3k
    ''' and 17 + 3k; blood pressure and body temperature are 7 to 10.
    ''' </summary>
    Public Enum MeasureType
        Glucose = 0
        Ketone = 1
        CHOL = 2
        UA = 3
        Lactate = 4
        Hb = 5
        HCT = 6
        SYS = 7
        DIA = 8
        Pulse = 9
        Temperature = 10
        Glucose_Gen = 15
        Glucose_AC = 16
        Glucose_PC = 17
        Ketone_Gen = 18
        Ketone_AC = 19
        Ketone_PC = 20
        CHOL_Gen = 21
        CHOL_AC = 22
        CHOL_PC = 23
        UA_Gen = 24
        UA_AC = 25
        UA_PC = 26
        Lactate_Gen = 27
        Lactate_AC = 28
        Lactate_PC = 29
        Hb_Gen = 30
        Hb_AC = 31
        Hb_PC = 32
        HCT_Gen = 33
        HCT_AC = 34
        HCT_PC = 35
    End Enum

    Public Structure Meter_Measure
        Public Name As String
        Public measureType As MeasureType
    End Structure

    ''' <summary>
    ''' The current user's UserProfile row.
    ''' </summary>
    Friend dr_Now_UserProfile As DataRow
    ''' <summary>
    ''' The SoftwareSetting table (MPShow, BPShow, IRTShow), reloaded by getSoftwareSetting.
    ''' </summary>
    Friend dt_SoftSetting As DataTable

    Private ReadOnly sDBFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Teldalor.db3")
    ' Column names of the measures 0 to 10, and their names and the Gen, AC, PC names in the resources.
    Private ReadOnly sColumnName() As String = {"BG", "Ketone", "CHOL", "UA", "LAC", "Hb", "HCT", "SYS", "DIA", "Pulse", "Temp"}
    Private ReadOnly sMeasureKey() As String = {"Measure_Glucose", "Measure_Ketone", "Measure_CHOL", "Measure_UA", "Measure_Lactate", "Measure_Hb", "Measure_HCT", "Measure_SYS", "Measure_DIA", "Measure_Pulse", "Measure_Temp"}
    Private ReadOnly sVariantKey() As String = {"Target_Gen", "Target_AC", "Target_PC"}

    Private Function OpenDB() As SqliteConnection
        Dim bNew As Boolean = Not File.Exists(sDBFile)
        Dim conn As New SqliteConnection("Data Source=" & sDBFile & ";Version=3")
        conn.Open()
        If bNew Then
            Using sr As New StreamReader(GetType(GetDBData).Assembly.GetManifestResourceStream("Teldalor.sql"))
                Using cmd As New SqliteCommand(sr.ReadToEnd(), conn)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        End If
        Return conn
    End Function

    ''' <summary>
    ''' Runs a query whose values are bound as @p0, @p1, ... in the order given.
    ''' </summary>
    Friend Function getDataTable(ByVal sSQL As String, ByVal ParamArray args() As Object) As DataTable
        Using conn As SqliteConnection = OpenDB()
            Using cmd As New SqliteCommand(sSQL, conn)
                For i As Integer = 0 To args.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, args(i))
                Next
                Dim dt As New DataTable
                Using da As New SqliteDataAdapter(cmd)
                    da.Fill(dt)
                End Using
                Return dt
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Loads the current user: the row whose UserID is My.Settings.SUserID, else the first row.
    ''' </summary>
    Friend Sub getNowUserProfile()
        Dim dt As DataTable = getDataTable("SELECT * FROM UserProfile WHERE UserID = @p0", My.Settings.SUserID)
        If dt.Rows.Count = 0 Then dt = getDataTable("SELECT * FROM UserProfile ORDER BY UserNo LIMIT 1")
        dr_Now_UserProfile = dt.Rows(0)
    End Sub

    ''' <summary>
    ''' Reloads dt_SoftSetting and returns one row per bit that is set in the field: Value is the
    ''' setting number, Display its name.
    ''' </summary>
    Friend Function getSoftwareSetting(ByVal sField As String) As DataTable
        dt_SoftSetting = getDataTable("SELECT * FROM SoftwareSetting")
        Dim dt As New DataTable
        dt.Columns.Add("Value", GetType(String))
        dt.Columns.Add("Display", GetType(String))
        Dim iBits As Integer = Convert.ToInt32(dt_SoftSetting.Rows(0)(sField))
        For iBit As Integer = 0 To 7
            If ((iBits >> iBit) And 1) = 1 Then
                Dim mMeasure As Meter_Measure = DB2LocalResource(sField, iBit)
                If mMeasure.Name IsNot Nothing Then dt.Rows.Add(CInt(mMeasure.measureType).ToString(), mMeasure.Name)
            End If
        Next
        Return dt
    End Function

    ''' <summary>
    ''' The measure that bit iBit of a SoftwareSetting field enables; Name is Nothing where none.
    ''' </summary>
    Friend Function DB2LocalResource(ByVal sField As String, ByVal iBit As Integer) As Meter_Measure
        Dim mMeasure As New Meter_Measure
        Dim iType As Integer = -1
        Select Case sField
            Case "MPShow"
                If iBit >= 0 AndAlso iBit <= 7 Then iType = Math.Min(iBit, MeasureType.HCT)
            Case "BPShow"
                If iBit >= 0 AndAlso iBit <= 2 Then iType = MeasureType.SYS + iBit
            Case "IRTShow"
                If iBit = 0 Then iType = MeasureType.Temperature
        End Select
        If iType >= 0 Then
            mMeasure.measureType = CType(iType, MeasureType)
            mMeasure.Name = MainForm.rm.GetString(sMeasureKey(iType))
        End If
        Return mMeasure
    End Function

    ''' <summary>
    ''' The Gen (index 0), AC (1) or PC (2) variant of a blood measure, its unit added to the name
    ''' where bWithUnit is set; Name is Nothing for any other measure.
    ''' </summary>
    Friend Function DB2LocalResource_2(ByVal type As MeasureType, ByVal index As Integer, ByVal bWithUnit As Boolean) As Meter_Measure
        Dim mMeasure As New Meter_Measure
        If type >= MeasureType.Glucose AndAlso type <= MeasureType.HCT AndAlso index >= 0 AndAlso index <= 2 Then
            mMeasure.measureType = CType(MeasureType.Glucose_Gen + 3 * type + index, MeasureType)
            mMeasure.Name = MainForm.rm.GetString(sMeasureKey(type)) & " " & MainForm.rm.GetString(sVariantKey(index))
            If bWithUnit Then mMeasure.Name &= " (" & getUserSetting_Unit_Name(mMeasure.measureType) & ")"
        End If
        Return mMeasure
    End Function

    ''' <summary>
    ''' The UserProfile column of a setting's lower (bUpper False) or upper bound.
    ''' </summary>
    Friend Function getUserProfileLoAndUp(ByVal setNo As Integer, ByVal bUpper As Boolean) As String
        Dim sName As String
        If setNo >= MeasureType.Glucose_Gen AndAlso setNo <= MeasureType.HCT_PC Then
            sName = sColumnName((setNo - MeasureType.Glucose_Gen) \ 3) & {"", "_AC", "_PC"}((setNo - MeasureType.Glucose_Gen) Mod 3)
        ElseIf setNo >= MeasureType.Glucose AndAlso setNo <= MeasureType.Temperature Then
            sName = sColumnName(setNo)
        Else
            Return Nothing
        End If
        Return "Target" & sName & If(bUpper, "_U", "_L")
    End Function

    ''' <summary>
    ''' The current user's bound as shown: glucose in mmol/L where SBGUnit is 2.
    ''' </summary>
    Friend Function getUserProfil_TargerRange(ByVal setNo As Integer, ByVal bUpper As Boolean) As String
        Dim oValue As Object = dr_Now_UserProfile(getUserProfileLoAndUp(setNo, bUpper))
        If IsDBNull(oValue) Then Return "0"
        If isBGmmol(setNo) Then Return Round4To5(Convert.ToDouble(oValue) / MgdlPerMmol).ToString()
        ' A REAL column comes back as a Single: its own text is the value as saved (36.1, not 36.0999...).
        Return oValue.ToString()
    End Function

    ''' <summary>
    ''' Updates the UserProfile row of dt's UserNo with dt's other Name/Value rows; a quoted
    ''' literal such as 'O''Neil' is unquoted first. Reloads dr_Now_UserProfile from that row.
    ''' </summary>
    Friend Function SaveUserProfile(ByVal dt As DataTable) As Boolean
        If dt Is Nothing Then Return False
        Try
            Dim sUserNo As String = Nothing
            Dim iRows As Integer
            Using conn As SqliteConnection = OpenDB()
                Using cmd As New SqliteCommand(conn)
                    Dim sSet As New List(Of String)
                    For Each r As DataRow In dt.Rows
                        Dim sValue As String = r("Value").ToString()
                        If sValue.Length >= 2 AndAlso sValue.StartsWith("'") AndAlso sValue.EndsWith("'") Then sValue = sValue.Substring(1, sValue.Length - 2).Replace("''", "'")
                        If r("Name").ToString() = "UserNo" Then
                            sUserNo = sValue
                        Else
                            cmd.Parameters.AddWithValue("@p" & sSet.Count, sValue)
                            sSet.Add(r("Name").ToString() & " = @p" & sSet.Count)
                        End If
                    Next
                    cmd.Parameters.AddWithValue("@UserNo", sUserNo)
                    cmd.CommandText = "UPDATE UserProfile SET " & String.Join(", ", sSet) & " WHERE UserNo = @UserNo"
                    iRows = cmd.ExecuteNonQuery()
                End Using
            End Using
            dr_Now_UserProfile = getDataTable("SELECT * FROM UserProfile WHERE UserNo = @p0", sUserNo).Rows(0)
            Return iRows = 1
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' True where a user has this ID: any user where bIncludeNow is set, else another user than
    ''' the current one.
    ''' </summary>
    Friend Function checkUserIDExist(ByVal sUserID As String, ByVal bIncludeNow As Boolean) As Boolean
        Return getDataTable("SELECT UserNo FROM UserProfile WHERE UserID = @p0 AND (@p1 = 1 OR UserNo <> @p2)", sUserID.Trim(), If(bIncludeNow, 1, 0), dr_Now_UserProfile("UserNo")).Rows.Count > 0
    End Function
End Module
