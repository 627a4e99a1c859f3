''' <summary>
''' The rules the profile jobs rest on: unit conversions both ways, value checks, the settings'
''' bits, duplicate IDs and the values SaveUserProfile gets.
''' </summary>
Public Class RuleTests
    Inherits TestBase

    <Fact>
    Public Sub HeightAndWeight_ConvertBothWaysAndStayInCmAndKgMode()
        ' In centimetre and kilogram mode both converters return the value unchanged, and the inch
        ' argument is ignored.
        Assert.Equal(182.88, chDBValue_Height(182.88, 0))
        Assert.Equal(65.0, chDBValue_Weight(65))
        Global.Teldalor.My.MySettings.Default.SHeightUnit = 1024
        Global.Teldalor.My.MySettings.Default.SWeightUnit = 4096
        ' 182.88 cm divided by 2.54 is 72 in, which is 6 ft 0 in.
        Assert.Equal({6.0, 0.0}, {chFormValue_Height_Feet(182.88), chFormValue_Height_Inch(182.88)})
        Assert.Equal(182.88, chDBValue_Height(6, 0), 6)
        ' 5 ft 9 in is 69 in, and 69 × 2.54 gives 175.26 cm.
        Assert.Equal(175.26, chDBValue_Height(5, 9), 6)
        ' 154 × 0.45359237 = 69.85322498, so the conversion runs exactly both ways.
        Assert.Equal(154.0, chFormValue_Weight(69.85322498), 6)
        Assert.Equal(69.85322498, chDBValue_Weight(154), 6)
    End Sub

    <Fact>
    Public Sub Glucose_IsShownInMmolAndStoredInMgdl()
        Dim sMax As String = Nothing
        ' When the value is in range, sMax reports the upper bound as text.
        Assert.True(CheckTypeAndRange(16, "255", 0, 255, sMax))
        Assert.Equal("255", sMax)
        Assert.Equal("5.5", ValueChangeByUnit(16, "5.5"))
        Global.Teldalor.My.MySettings.Default.SBGUnit = 2
        Assert.Equal("3.9", getUserProfil_TargerRange(0, False))
        ' Once SBGUnit is 2, an entered 5.5 is converted to 99, a factor of 18.
        Assert.Equal("99", ValueChangeByUnit(16, "5.5"))
        ' Uric acid values are not touched by the glucose unit setting.
        Assert.Equal("7", ValueChangeByUnit(MeasureType.UA, "7"))
        ' The 255 upper bound is checked in the displayed unit: 255 / 18 ≈ 14.17, shown as 14.2,
        ' so 14.3 fails and sMax returns "14.2".
        Assert.False(CheckTypeAndRange(0, "14.3", 0, 255, sMax))
        Assert.Equal("14.2", sMax)
        Assert.True(CheckTypeAndRange(0, "14.2", 0, 255, sMax))
        Assert.Equal({"mmol/L", "mmol/L", "mg/dL"}, {getUserSetting_Unit_Name(17), getUserSetting_Unit_Name(MeasureType.Ketone), getUserSetting_Unit_Name(MeasureType.UA_PC)})
    End Sub

    <Fact>
    Public Sub Values_RoundHalfAwayFromZeroAndDecimalsOnlyForDecimalUnits()
        ' Halves round away from zero on both sides, so 0.25 becomes 0.3 and -0.25 becomes -0.3.
        Assert.Equal({0.3, -0.3, 170.2}, {Round4To5(0.25), Round4To5(-0.25), Round4To5(170.24)})
        Dim isInt As Boolean
        ' IsInteger returns whether the text is numeric at all and sets isInt to whether it is
        ' whole.
        Assert.True(IsInteger("70", isInt) AndAlso isInt)
        Assert.True(IsInteger("7.5", isInt) AndAlso Not isInt)
        Assert.False(IsInteger("7a", isInt))
        Assert.False(PublicFunction.IsNumeric(""))
        ' Both bounds are inclusive: 999 passes and -1 fails.
        Assert.True(CheckValueRange("999", 0, 999) AndAlso Not CheckValueRange("-1", 0, 999))
        Assert.Equal({True, True, True, False, False}, {checkUnit_Decimal("", MeasureType.Ketone), checkUnit_Decimal("", MeasureType.Hb_AC), checkUnit_Decimal("", MeasureType.Temperature), checkUnit_Decimal("", MeasureType.Glucose), checkUnit_Decimal("", MeasureType.HCT)})
    End Sub

    <Fact>
    Public Sub Settings_EachSetBitGivesItsMeasure()
        ' Each set bit yields one row, so &H81 and 5 each give two rows and 0 gives none.
        getDataTable("UPDATE SoftwareSetting SET MPShow = @p0, BPShow = @p1, IRTShow = @p2", &H81, 5, 0)
        Assert.Equal({"0", "6"}, getSoftwareSetting("MPShow").Rows.Cast(Of DataRow).Select(Function(r) r("Value").ToString()))
        Assert.Equal({"7", "9"}, getSoftwareSetting("BPShow").Rows.Cast(Of DataRow).Select(Function(r) r("Value").ToString()))
        Assert.Empty(getSoftwareSetting("IRTShow").Rows)
        ' A measure and an upper-or-lower flag map to the name of a UserProfile target column.
        Assert.Equal({"TargetHCT_PC_U", "TargetBG_L", "TargetPulse_L"}, {getUserProfileLoAndUp(MeasureType.HCT_PC, True), getUserProfileLoAndUp(MeasureType.Glucose_Gen, False), getUserProfileLoAndUp(MeasureType.Pulse, False)})
        Dim m As Meter_Measure = DB2LocalResource_2(MeasureType.UA, 1, True)
        Assert.Equal(MeasureType.UA_AC, m.measureType)
        Assert.Equal("Uric Acid Before Meal (mg/dL)", m.Name)
    End Sub

    <Fact>
    Public Sub UserID_IsADuplicateOnlyWhereAnotherUserHasIt()
        getDataTable("INSERT INTO UserProfile (UserNo, UserID) VALUES (2, @p0)", "User02")
        ' With the flag False, the current user's own ID does not count as taken. With True it
        ' does.
        Assert.False(checkUserIDExist("User01", False))
        Assert.True(checkUserIDExist("User01", True))
        ' Padding is trimmed before the ID is compared.
        Assert.True(checkUserIDExist(" User02 ", False))
        Assert.False(checkUserIDExist("User03", False))
    End Sub

    <Fact>
    Public Sub SaveUserProfile_UnquotesLiteralsAndBindsThemAsValues()
        Dim dt As New DataTable
        dt.Columns.Add("Name")
        dt.Columns.Add("Value")
        dt.Rows.Add("UserNo", "1")
        ' The Value is a quoted SQL literal with doubled quotes. It is unquoted and bound as a
        ' parameter, not run as SQL.
        dt.Rows.Add("UserName", "'O''Neil''); DROP TABLE Meter; --'")
        dt.Rows.Add("TargetBG_U", "140")
        Assert.True(SaveUserProfile(dt))
        Assert.Equal("O'Neil'); DROP TABLE Meter; --", dr_Now_UserProfile("UserName"))
        Assert.Equal(140.0, UserRow()("TargetBG_U"))
        ' The Meter table still has rows, so the text inside the name was stored, not executed.
        Assert.NotEmpty(dt_AllMeter.Rows)
        Assert.False(SaveUserProfile(Nothing))
        dt.Rows.Add("NoSuchColumn", "1")
        ' An unknown column name makes the whole save fail.
        Assert.False(SaveUserProfile(dt))
    End Sub
End Class
