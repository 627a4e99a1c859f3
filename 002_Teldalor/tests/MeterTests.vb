''' <summary>
''' The meter jobs through PCLinkLib_Connect, against meter files the tests write for the
''' stand-in, and through the buttons of MainForm.
''' </summary>
Public Class MeterTests
    Inherits TestBase

    ''' <summary>
    ''' An attachment of HID kind, which Connect2Meter accepts on the cable path with an empty port
    ''' and reports with an empty sPort.
    ''' </summary>
    Private Const HID As String = "<Attach Kind=""HID"" Vid=""10C4"" Pid=""EA80"" Baud=""19200"" />"
    ''' <summary>
    ''' The three meter targets, in the order that ReadBGTarget maps to the Gen, AC and PC glucose
    ''' columns: 60–180, 70–130 and 90–200.
    ''' </summary>
    Private Const Targets As String = "<Targets><Target Para1=""Strip"" Low=""60"" High=""180"" /><Target Para1=""FastinAfterMeal"" Low=""70"" High=""130"" /><Target Para1=""BeforePostMeal"" Low=""90"" High=""200"" /></Targets>"
    ''' <summary>
    ''' User 1 holds six readings: two of them are a two-in-one pair with the same time that merge
    ''' into one row, which gives five rows. User 2 holds a single blood-pressure reading.
    ''' </summary>
    Private Const Records As String = "<User No=""1"">" &
        "<BloodGlucose MeasureDateTime=""2026-12-13T21:10:00"" BloodPara1=""Strip"" BloodPara2=""Glucose"" Value=""650"" />" &
        "<BloodGlucose2in1 MeasureDateTime=""2026-12-14T07:00:00"" BloodPara1=""Strip"" BloodPara2=""Glucose"" Glucose=""120"" />" &
        "<BloodGlucose2in1 MeasureDateTime=""2026-12-14T07:00:00"" BloodPara1=""3"" BloodPara2=""UA"" Glucose=""6"" />" &
        "<BloodPressure MeasureDateTime=""2026-12-14T19:45:00"" Systolic=""120"" Diastolic=""80"" Pulse=""70"" />" &
        "<Temperature MeasureDateTime=""2026-12-12T07:20:00"" ObjectType=""Ear"" ObjectTemperature=""36.6"" AmbientTemperature=""22.5"" />" &
        "<BloodGlucose MeasureDateTime=""2026-12-15T08:00:00"" BloodPara1=""FastinAfterMeal"" BloodPara2=""Glucose"" Value=""95"" />" &
        "</User><User No=""2""><BloodPressure MeasureDateTime=""2026-12-10T08:00:00"" Systolic=""130"" Diastolic=""85"" Pulse=""72"" /></User>"

    ''' <summary>
    ''' Connects on the cable path with an empty port, fails the test if that does not succeed, and
    ''' hands back the open link.
    ''' </summary>
    Private Function Connected(Optional model As String = "TD4238") As PCLinkLib_Connect
        Dim link As New PCLinkLib_Connect
        Assert.True(link.Connect2Meter("", model, True, ""))
        Return link
    End Function

    ''' <summary>
    ''' Joins the named columns of each row with spaces, so that a whole table can be compared as an
    ''' array of strings.
    ''' </summary>
    Private Shared Function Cells(dt As DataTable, ParamArray columns() As String) As String()
        Return dt.Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", columns.Select(Function(c) r(c).ToString()))).ToArray()
    End Function

    <Fact>
    Public Sub Connect_ByHidCableOrBluetoothWhereTheMeterIsAttached()
        ' Receives the port digits by reference from each Connect2Meter call below.
        Dim port As String = ""
        WriteMeter("4238", HID, "")
        Assert.True(New PCLinkLib_Connect().Connect2Meter("", "TD4238", True, port))
        ' The cable meter is on COM5, so the number "5" connects, and "5" comes back as the port.
        WriteMeter("4238", "<Attach Kind=""Cable"" Port=""COM5"" Baud=""19200"" />", "")
        Assert.True(New PCLinkLib_Connect().Connect2Meter("5", "TD4238", True, port))
        Assert.Equal("5", port)
        WriteMeter("3128", "<Attach Kind=""Bluetooth"" Port=""COM7"" Baud=""19200"" />", "")
        Assert.True(New PCLinkLib_Connect().Connect2Meter("7", "TD3128", False, port))
        Assert.Equal("7", port)
        ' The Bluetooth meter is on COM7, so asking for port 6 fails.
        Assert.False(New PCLinkLib_Connect().Connect2Meter("6", "TD3128", False, port))
        ' The STHID kind also connects on the cable path with an empty port.
        WriteMeter("4261", "<Attach Kind=""STHID"" Vid=""255A"" Pid=""4FFF"" />", "")
        Assert.True(New PCLinkLib_Connect().Connect2Meter("", "TD4261", True, port))
    End Sub

    <Fact>
    Public Sub Connect_RefusesAWrongModelAndAMissingMeter()
        WriteMeter("4238", HID, "")
        ' The model in the meter file differs from the one asked for, so the connection is
        ' refused; the next call fails because the meter file no longer exists.
        Assert.False(New PCLinkLib_Connect().Connect2Meter("", "TD4253", True, ""))
        IO.File.Delete(MeterFile)
        Assert.False(New PCLinkLib_Connect().Connect2Meter("", "TD4238", True, ""))
    End Sub

    <Fact>
    Public Sub DownLoad_GivesEachRecordKindNewestFirstWithTwoInOnePairsMerged()
        WriteMeter("4238", HID, Records)
        Dim dt As DataTable = Nothing
        Assert.True(Connected().DownLoad(0, 100, dt))
        ' Rows come newest first across all record kinds. Temperatures come in tenths (36.6
        ' becomes 366, 22.5 becomes 225). The pair merges into one row with UA 6 in SValue1 and
        ' SMPType 8. The FastinAfterMeal slot gives PMeterSlotType 1, and Strip gives 0.
        Assert.Equal({
            "2026/12/15 08:00 0 0 95 0 0 1 0 0 0 3",
            "2026/12/14 19:45 1 0 120 80 70 0 3 0 0 3",
            "2026/12/14 07:00 3 0 120 0 0 0 0 8 6 0",
            "2026/12/13 21:10 0 0 650 0 0 0 2 0 0 3",
            "2026/12/12 07:20 2 0 366 225 0 0 0 0 0 3"}, Cells(dt, "MDate", "MTime", "PParasType", "PParasSubType", "PValue1", "PValue2", "PValue3", "PMeterSlotType", "PMeasuredStatus", "SMPType", "SValue1", "SMeasuredStatus"))
    End Sub

    <Fact>
    Public Sub DownLoad_OfFewerRecordsThanTheMeterHoldsStillMergesTheirSecondParts()
        WriteMeter("4238", HID, "<User No=""1"">" &
            "<BloodGlucose2in1 MeasureDateTime=""2026-12-14T07:00:00"" BloodPara1=""Strip"" BloodPara2=""Glucose"" Glucose=""120"" />" &
            "<BloodGlucose2in1 MeasureDateTime=""2026-12-14T07:00:00"" BloodPara1=""3"" BloodPara2=""UA"" Glucose=""6"" />" &
            "<BloodGlucose MeasureDateTime=""2026-12-13T07:00:00"" BloodPara1=""Strip"" BloodPara2=""Glucose"" Value=""99"" /></User>")
        Dim dt As DataTable = Nothing
        ' A count of 1 still returns the pair as one merged row, glucose 120 with UA 6.
        Assert.True(Connected().DownLoad(0, 1, dt))
        Assert.Equal({"120 6"}, Cells(dt, "PValue1", "SValue1"))
        WriteMeter("4238", HID, Records)
        ' With the full record set, the newest single reading comes back with no second part.
        Assert.True(Connected().DownLoad(0, 1, dt))
        Assert.Equal({"95 0"}, Cells(dt, "PValue1", "SValue1"))
        ' Three pairs an hour apart: glucose 107 to 109 with UA 7 to 9, where the UA text "07" is
        ' read as 7.
        Dim pairs As String = String.Concat({"07", "08", "09"}.Select(Function(h) $"<BloodGlucose2in1 MeasureDateTime=""2026-12-14T{h}:00:00"" BloodPara1=""Strip"" BloodPara2=""Glucose"" Glucose=""1{h}"" /><BloodGlucose2in1 MeasureDateTime=""2026-12-14T{h}:00:00"" BloodPara1=""3"" BloodPara2=""UA"" Glucose=""{h}"" />"))
        WriteMeter("4238", HID, "<User No=""1"">" & pairs & "</User>")
        ' A count of 2 gives the two newest pairs, each merged.
        Assert.True(Connected().DownLoad(0, 2, dt))
        Assert.Equal({"109 9", "108 8"}, Cells(dt, "PValue1", "SValue1"))
    End Sub

    <Fact>
    Public Sub DownLoad_OfAnEmptyMeterSaysSo()
        WriteMeter("4238", HID, "<User No=""1"" />")
        Dim dt As DataTable = Nothing
        ' An empty user yields False, leaves dt Nothing and shows exactly one message.
        Assert.False(Connected().DownLoad(0, 100, dt))
        Assert.Null(dt)
        Assert.Equal({"There are no records in the meter."}, Messages)
    End Sub

    <Fact>
    Public Sub DownLoad_AndClear_OfThe3261EMeterTakeUsersAAndBTogether()
        ' The fourth argument writes an "E" variant of the 3261 model.
        WriteMeter("3261", HID, Records, "E")
        Dim link As PCLinkLib_Connect = Connected("TD3261")
        Dim dt As DataTable = Nothing
        ' Rows from both users come back in one table: seven rows, with user 2's reading (systolic
        ' 130) last, at index 6.
        Assert.True(link.DownLoad(0, 100, dt))
        Assert.Equal(7, dt.Rows.Count)
        Assert.Equal("130", dt.Rows(6)("PValue1"))
        ' Clearing without the multi-user flag empties every User element of this model.
        Assert.True(link.ClearRecord(False))
        Assert.Empty(Meter().Elements("User").Elements())
    End Sub

    <Fact>
    Public Sub ClearRecord_ClearsTheCurrentUserOrUser1InMultiUserMode()
        WriteMeter("4238", HID, Records)
        ' Only user 1 is emptied, and user 2 keeps its single reading.
        Assert.True(Connected().ClearRecord(False))
        Assert.Equal({0, 1}, Meter().Elements("User").Select(Function(u) u.Elements().Count()))
        ' The renumbering turns the file into user 3 with six readings and user 1 with one.
        WriteMeter("4238", HID, Records.Replace("User No=""1""", "User No=""3""").Replace("User No=""2""", "User No=""1"""))
        Global.Teldalor.My.MySettings.Default.SUserNo = 2
        ' With SUserNo at 2, multi-user clearing empties user 1 and sets SUserNo to 1, leaving
        ' user 3 untouched.
        Assert.True(Connected().ClearRecord(True))
        Assert.Equal(1, Global.Teldalor.My.MySettings.Default.SUserNo)
        Assert.Equal({6, 0}, Meter().Elements("User").Select(Function(u) u.Elements().Count()))
    End Sub

    <Fact>
    Public Sub SetTime_WritesTheMeterClock()
        WriteMeter("4238", HID, "")
        ' The time passed in is written as the meter's Clock attribute in ISO form.
        Assert.True(Connected().setTime(New DateTime(2026, 12, 16, 10, 20, 30), "TD4238"))
        Assert.Equal("2026-12-16T10:20:30", Meter().@Clock)
    End Sub

    <Fact>
    Public Sub ReadBGTarget_PutsTheMeterRangesIntoTheProfile()
        WriteMeter("4238", HID, Targets)
        Assert.True(Connected().ReadBGTarget())
        Dim r As DataRow = UserRow()
        ' The meter's three glucose ranges fill the Gen, AC and PC glucose columns of the current
        ' user's row.
        Assert.Equal({"60 180", "70 130", "90 200", "60 180", "0 0.6"}, {r("TargetBG_L") & " " & r("TargetBG_U"), r("TargetBG_AC_L") & " " & r("TargetBG_AC_U"), r("TargetBG_PC_L") & " " & r("TargetBG_PC_U"), r("TargetUA_L") & " " & r("TargetUA_U"), r("TargetKetone_L") & " " & r("TargetKetone_U")})
    End Sub

    <Fact>
    Public Sub DownLoad_And_ReadTarget_DoesBothOnOneConnection()
        WriteMeter("4238", HID, Targets & Records)
        Dim dt As DataTable = Nothing
        ' One connection both downloads the five rows and stores the targets, so the PC lower
        ' bound 90 is in the profile afterwards.
        Assert.True(Connected().DownLoad_And_ReadTarget(0, 100, dt))
        Assert.Equal(5, dt.Rows.Count)
        Assert.Equal(90.0, UserRow()("TargetBG_PC_L"))
    End Sub

    <Fact>
    Public Sub Targets_OfAMeterWithoutThemAreLeftAlone()
        WriteMeter("4238", HID, Records)
        ' The row is snapshotted to show that reading from a meter without targets succeeds yet
        ' changes nothing.
        Dim before As Object() = UserRow().ItemArray
        Dim link As PCLinkLib_Connect = Connected()
        Assert.True(link.ReadBGTarget())
        Assert.Equal(before, UserRow().ItemArray)
        ' Writing to a meter that has no targets returns 2, and model TD3128 returns 2 even when
        ' its file holds targets.
        Assert.Equal(2, link.setTaregt(TargetTable()))
        WriteMeter("3128", HID, Targets)
        Assert.Equal(2, Connected("TD3128").setTaregt(TargetTable()))
    End Sub

    Private Shared Function TargetTable() As DataTable
        Dim dt As New DataTable
        dt.Columns.Add("BG_Type")
        dt.Columns.Add("Lower_Value")
        dt.Columns.Add("Upper_Value")
        ' Ranges for Gen (65.9–170) and AC (72–120), plus a blood-pressure row.
        dt.Rows.Add(CInt(MeasureType.Glucose_Gen), "65.9", "170")
        dt.Rows.Add(CInt(MeasureType.Glucose_AC), "72", "120")
        dt.Rows.Add(CInt(MeasureType.SYS), "90", "140")
        Return dt
    End Function

    <Fact>
    Public Sub SetTaregt_WritesTheRangesToTheMeter()
        WriteMeter("4238", HID, Targets)
        Assert.Equal(1, Connected().setTaregt(TargetTable()))
        ' The value 65.9 is written as 65, dropping the fraction. The PC target keeps 90–200
        ' because the table has no PC row, and the SYS row leaves no trace.
        Assert.Equal({"Strip 65 170", "FastinAfterMeal 72 120", "BeforePostMeal 90 200"}, Meter().<Targets>.<Target>.Select(Function(t) t.@Para1 & " " & t.@Low & " " & t.@High))
    End Sub

    <Fact>
    Public Sub DisConnect2Meter_ClosesTheMeter()
        WriteMeter("4238", HID, Records)
        Dim link As PCLinkLib_Connect = Connected()
        link.DisConnect2Meter()
        ' After disconnecting, reading records returns Nothing and reports the failure once.
        Assert.Null(link.getLastNRecord(10, 0))
        Assert.Equal({"Reading the meter's records failed."}, Messages)
    End Sub

    <Fact>
    Public Sub MainFormButtons_RunTheMeterJobs()
        Dim f As MainForm = ShowMainForm()
        f.CB_Meter.SelectedItem = "TD4238"
        f.BT_Connect.PerformClick()
        ' The meter file does not exist yet, so Connect fails and shows the connection error.
        Assert.Equal({"Cannot connect to the meter."}, Messages)
        WriteMeter("4238", HID, Targets & Records)
        f.BT_Connect.PerformClick()
        Assert.Equal("Connected: USB", f.LB_ConnectedPort.Text)
        f.BT_DownloadTarget.PerformClick()
        Assert.Equal(5, f.DGV_Records.Rows.Count)
        Assert.Equal("60", Grid(f)(1, 0).Value)
        ' The update changes the database only; reloading dr_Now_UserProfile is needed because
        ' BT_WriteTarget_Click reads that row.
        getDataTable("UPDATE UserProfile SET TargetBG_PC_L = 95")
        getNowUserProfile()
        f.BT_WriteTarget.PerformClick()
        f.BT_SetClock.PerformClick()
        ' User number 0 makes BT_Clear call ClearRecord(False), which empties the first user.
        f.NUD_UserNo.Value = 0
        f.BT_Clear.PerformClick()
        f.BT_Disconnect.PerformClick()
        ' The download, the target read and the disconnect add no messages; each other button adds
        ' one.
        Assert.Equal({"Cannot connect to the meter.", "The target ranges were written to the meter.", "The meter's clock was set.", "The meter's memory was cleared."}, Messages)
        ' The PC lower bound 95, set in the profile above, reached the meter's last target.
        Assert.Equal("95", Meter().<Targets>.<Target>.Last().@Low)
        Assert.Empty(Meter().<User>.First().Elements())
        Assert.Equal("", f.LB_ConnectedPort.Text)
    End Sub
End Class
