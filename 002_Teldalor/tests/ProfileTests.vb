''' <summary>
''' The profile screen's jobs (show, save, edit a target cell) through UserProfile as MainForm
''' hosts it.
''' </summary>
Public Class ProfileTests
    Inherits TestBase

    ''' <summary>
    ''' The seeded user's values are expected to appear with the default settings from TestBase:
    ''' centimetres, kilograms and mg/dL.
    ''' </summary>
    <Fact>
    Public Sub Show_TheSeededUserWithTheEnabledMeasures()
        Dim f As MainForm = ShowMainForm()
        Dim up As UserProfile = f.UP_UserProfile
        Assert.Equal("User 1", f.LB_UserName.Text)
        ' Label21 and Label23 are the unit labels for height and weight, so they confirm which
        ' units the form chose.
        Assert.Equal({"User01", "User 1", "1980/01/01", "170.0", "65.0", "cm", "kg"}, {up.TB_UserID.Text, up.TB_UserName.Text, up.DTP_Birthday.Text, up.TB_Height.Text, up.TB_Weight.Text, up.Label21.Text, up.Label23.Text})
        Assert.True(up.RB_Male.Checked)
        Dim g As DataGridView = Grid(f)
        ' Only the enabled measures get rows, and row order matters because later lines address
        ' cells by row index: row 0 is Glucose and row 5 is Body Temperature.
        Assert.Equal({"Glucose", "Uric Acid", "Systolic", "Diastolic", "Pulse", "Body Temperature"}, g.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells(0).Value.ToString()))
        ' Columns 1, 2 and 3 hold the lower limit, upper limit and unit. The glucose target of 70
        ' to 130 is shown in mg/dL.
        Assert.Equal({"70", "130", "mg/dL"}, {g(1, 0).Value, g(2, 0).Value, g(3, 0).Value})
        Assert.Equal({"35.5", "37.5", "°C"}, {g(1, 5).Value, g(2, 5).Value, g(3, 5).Value})
    End Sub

    <Fact>
    Public Sub Show_FeetInchesPoundsAndMmol()
        Global.Teldalor.My.MySettings.Default.SHeightUnit = 1024
        Global.Teldalor.My.MySettings.Default.SWeightUnit = 4096
        Global.Teldalor.My.MySettings.Default.SBGUnit = 2
        Dim up As UserProfile = ShowMainForm().UP_UserProfile
        ' 170 cm = 66.9 in = 5 ft 6.9 in; 65 kg = 143.3 lb; 70 to 130 mg/dL = 3.9 to 7.2 mmol/L.
        Assert.Equal({"5.0", "6.9", "ft", "in", "143.3", "lb"}, {up.TB_Height.Text, up.TB_Height1.Text, up.Label21.Text, up.Label22.Text, up.TB_Weight.Text, up.Label23.Text})
        ' The second height box appears only when height is split into feet and inches.
        Assert.True(up.TB_Height1.Visible)
        Dim g As DataGridView = Grid(MainForm.Default)
        Assert.Equal({"3.9", "7.2", "mmol/L"}, {g(1, 0).Value, g(2, 0).Value, g(3, 0).Value})
    End Sub

    <Fact>
    Public Sub Save_StoresTheProfileAndShowsItAgainAfterARestart()
        Dim f As MainForm = ShowMainForm()
        Dim up As UserProfile = f.UP_UserProfile
        ' The padding around the ID checks that Save trims it. The apostrophes in the ID and name
        ' check that quotes survive the trip through the database.
        up.TB_UserID.Text = " O'Neil01 "
        up.TB_UserName.Text = "Ann O'Neil"
        up.TB_Height.Text = "180.25"
        up.TB_Weight.Text = "70"
        up.RB_Female.Checked = True
        ' One glucose lower-limit edit is expected to land in three columns: TargetBG_L,
        ' TargetBG_AC_L and TargetBG_PC_L all read 80 below.
        Grid(f)(1, 0).Value = "80"
        Grid(f)(1, 5).Value = "36.1"
        Click(up.PB_Save)
        Assert.Equal({"Saved."}, Messages)
        Assert.Equal("Ann O'Neil", f.LB_UserName.Text)
        Assert.Equal("O'Neil01", Global.Teldalor.My.MySettings.Default.SUserID)
        Dim r As DataRow = UserRow()
        ' Gender is stored as "1" for the Female button. Height 180.25 is rounded half away from
        ' zero to 180.3, the same rule RuleTests checks with Round4To5.
        Assert.Equal({"O'Neil01", "Ann O'Neil", "1", "180.3", "70", "80", "80", "80"}, {r("UserID"), r("UserName"), r("Gender"), r("Height").ToString(), r("Weight").ToString(), r("TargetBG_L").ToString(), r("TargetBG_AC_L").ToString(), r("TargetBG_PC_L").ToString()})

        ' Closing and reopening the form makes it reload everything from the database and settings
        ' rather than keep its own controls.
        f.Close()
        Dim again As MainForm = ShowMainForm()
        ' Weight stored as 70 comes back formatted with one decimal, as "70.0".
        Assert.Equal({"O'Neil01", "Ann O'Neil", "180.3", "70.0", "80", "36.1"}, {again.UP_UserProfile.TB_UserID.Text, again.UP_UserProfile.TB_UserName.Text, again.UP_UserProfile.TB_Height.Text, again.UP_UserProfile.TB_Weight.Text, Grid(again)(1, 0).Value, Grid(again)(1, 5).Value})
        Assert.True(again.UP_UserProfile.RB_Female.Checked)
    End Sub

    <Fact>
    Public Sub Save_InPoundsAndFeetStoresKilogramsAndCentimetres()
        Global.Teldalor.My.MySettings.Default.SHeightUnit = 1024
        Global.Teldalor.My.MySettings.Default.SWeightUnit = 4096
        Dim up As UserProfile = ShowMainForm().UP_UserProfile
        up.TB_Height.Text = "6"
        up.TB_Height1.Text = "0"
        up.TB_Weight.Text = "154"
        Click(up.PB_Save)
        Assert.Equal({"Saved."}, Messages)
        ' 6 ft = 72 in = 182.88 cm; 154 lb = 69.85 kg.
        Assert.Equal({"182.88", "69.85"}, {UserRow()("Height").ToString(), UserRow()("Weight").ToString()})
    End Sub

    <Fact>
    Public Sub Save_RefusesBadInputWithItsMessageAndSavesNothing()
        ' A second user holding "User02" makes the duplicate-ID case fail for the right reason.
        getDataTable("INSERT INTO UserProfile (UserNo, UserID, UserName) VALUES (2, @p0, 'Other')", "User02")
        ' This snapshot of user 1's row is compared after every refused save to prove nothing was
        ' written.
        Dim before As Object() = UserRow().ItemArray
        ' Each case pairs one bad edit with the single message Save must show for it.
        Dim cases As New List(Of Tuple(Of Action(Of MainForm), String)) From {
            Tuple.Create(Of Action(Of MainForm), String)(Sub(f) f.UP_UserProfile.TB_UserID.Text = "  ", "The user ID cannot be empty."),
            Tuple.Create(Of Action(Of MainForm), String)(Sub(f) f.UP_UserProfile.TB_UserID.Text = "User02 ", "This user ID is already in use."),
            Tuple.Create(Of Action(Of MainForm), String)(Sub(f) f.UP_UserProfile.TB_Height.Text = "abc", "Please enter a number."),
            Tuple.Create(Of Action(Of MainForm), String)(Sub(f) f.UP_UserProfile.TB_Weight.Text = "1000", "Please enter a value from 0 to 999."),
            Tuple.Create(Of Action(Of MainForm), String)(Sub(f) Grid(f)(1, 0).Value = "200", "The lower limit cannot be greater than the upper limit."),
            Tuple.Create(Of Action(Of MainForm), String)(Sub(f) Grid(f)(2, 1).Value = "6.5", "Please enter a whole number.")}
        For Each c In cases
            Dim f As MainForm = ShowMainForm()
            ' A valid name change goes along with each bad edit, so a partial save would show up
            ' in the row comparison.
            f.UP_UserProfile.TB_UserName.Text = "Changed"
            c.Item1.Invoke(f)
            ' Messages is cleared so only the boxes raised by this Save are counted.
            Messages.Clear()
            Click(f.UP_UserProfile.PB_Save)
            Assert.Equal({c.Item2}, Messages)
            Assert.Equal(before, UserRow().ItemArray)
            f.Close()
        Next
    End Sub

    <Fact>
    Public Sub EditTargetCell_IsCheckedWhenLeftAndTakesOnlyNumbers()
        Dim f As MainForm = ShowMainForm()
        Dim g As DataGridView = Grid(f)
        g.Focus()
        ' The cast on the next line relies on the grid having an editing TextBox once this cell is
        ' current.
        g.CurrentCell = g(1, 0)
        Dim box As TextBox = CType(g.EditingControl, TextBox)
        ' Key returns Handled, so True means the keystroke was rejected. Letters are refused,
        ' while digits, '.' and ',' are let through.
        Assert.True(Key(box, "a"c))
        Assert.False(Key(box, "5"c) OrElse Key(box, "."c) OrElse Key(box, ","c))

        ' The three bad values fail for different reasons: 300 is above the 0 to 255 range, 140 is
        ' above the upper limit of 130, and x is not a number.
        For Each bad In {"300", "140", "x"}
            g.BeginEdit(False)
            box = CType(g.EditingControl, TextBox)
            box.Text = bad
            ' When validation cancels the move, DataGridView can throw InvalidOperationException
            ' on the CurrentCell change. The asserts below check the outcome instead.
            Try
                g.CurrentCell = g(2, 0)
            Catch ex As InvalidOperationException
            End Try
            Assert.Same(g(1, 0), g.CurrentCell)
            ' A refused value is never committed, so the cell keeps 70.
            Assert.Equal("70", g(1, 0).Value)
        Next
        Assert.Equal({"Please enter a value from 0 to 255.", "The lower limit cannot be greater than the upper limit.", "Please enter a number."}, Messages)

        g.BeginEdit(False)
        box = CType(g.EditingControl, TextBox)
        box.Text = "60"
        ' 60 passes both the range check and the upper limit, so the move succeeds and the value
        ' commits.
        g.CurrentCell = g(2, 0)
        Assert.Equal("60", g(1, 0).Value)
    End Sub
End Class
