''' <summary>G7 measure points.</summary>
Public Class MeasurePointTests

    <Fact>
    Public Sub MeasurePointsAreEditedAndRegisteredAndDuplicateNamesRefused()
        ' Terminals come from TerminalTests.C_TERMINALS on port 1, and RunStartup then loads this
        ' folder's ConfigInfo.xml before any form opens.
        ProgramFolder.Prepare(ProgramFolder.Config("1", TerminalTests.C_TERMINALS))
        ProgramFolder.RunStartup()
        Emu4sw1.My.MyProject.Forms.FrmMain.Show()
        Dim lstRows As List(Of String)
        Using frm As New FrmMeasurePoint()
            frm.Show()
            ' Lets queued window messages run, so the grid holds its rows before they are read.
            Application.DoEvents()
            Dim dgv As DataGridView = frm.MeasurePointDataGrid
            ' Takes a snapshot of the first three rows and four columns before any edit, joining
            ' each row's cells with "|" (for example "Voltage A|Meter A|-|(Not used)"). It is
            ' checked at the end, once the forms are closed.
            lstRows = Enumerable.Range(0, 3).Select(Function(r) String.Join("|", Enumerable.Range(0, 4).Select(Function(c) CStr(dgv(c, r).FormattedValue)))).ToList()
            Using driver As New FormDriver(Sub(box) box.DialogResult = DialogResult.OK)
                ' Row 3 gets the name row 0 already has, so the first registration is refused with
                ' a message. Row 3 is then blanked and row 0 renamed, so the second registration
                ' goes through.
                SettingsTests.Enter(dgv, 3, 0, "Voltage A")
                frm.RegisterBtn.PerformClick()
                SettingsTests.Enter(dgv, 3, 0, "")
                SettingsTests.Enter(dgv, 0, 0, "Voltage X")
                ' Grid column 5 is saved at index 6 of the point's list, which the last assertion
                ' reads back as "0.5".
                SettingsTests.Enter(dgv, 0, 5, "0.5")
                frm.RegisterBtn.PerformClick()
                ' There is one text, the refusal of the duplicate name; the accepted registration
                ' shows no message box.
                Assert.Equal({gClsStrings.GetStrings("ID0902015")}, driver.Texts)
            End Using
            frm.Close()
        End Using
        ' FrmMain is the default instance, and setting it to Nothing makes the next test create a
        ' new main window instead of getting this closed one.
        Emu4sw1.My.MyProject.Forms.FrmMain.Close()
        Emu4sw1.My.MyProject.Forms.FrmMain = Nothing

        Assert.Equal({"Voltage A|Meter A|-|(Not used)", "Current B|Meter B|-|(Not used)", "Energy C|Meter C|-|Energy"}, lstRows)
        Dim clsSaved As New ClsConfigInfo()
        Assert.True(clsSaved.ReadFileData(Path.Combine(ProgramFolder.Dir, "ConfigInfo.xml")))
        Dim lstPoint As ArrayList = clsSaved.GetTerminal("1", "1")
        Assert.Equal({"Voltage X", "0.5"}, {CStr(lstPoint(0)), CStr(lstPoint(6))})
    End Sub

    <Fact>
    Public Sub DeletedPointIsBlankedAndRegisteredAwayAndTheOthersKeepTheirIds()
        TerminalTests.PrepareTerminals()
        ProgramFolder.RunStartup()
        Emu4sw1.My.MyProject.Forms.FrmMain.Show()
        Using frm As New FrmMeasurePoint()
            frm.Show()
            Application.DoEvents()
            Dim dgv As DataGridView = frm.MeasurePointDataGrid
            Dim intRows As Integer = dgv.Rows.Count
            ' A row-header click selects the row; the Delete key then reaches the grid.
            dgv.CurrentCell = dgv(0, 1)
            ' Selecting row 1, as well as making it current, puts the key press on a selected row,
            ' as a header click does.
            dgv.Rows(1).Selected = True
            ' OnKeyDown is protected, so it is invoked through reflection to feed the Delete key
            ' to the grid's own key handling.
            GetType(DataGridView).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(dgv, {New KeyEventArgs(Keys.Delete)})
            ' Delete blanks the row instead of removing it: the row count and the header numbers
            ' stay, and row 1's name cell is empty.
            Assert.Equal(intRows, dgv.Rows.Count)
            Assert.Equal({"1", "2", "3"}, Enumerable.Range(0, 3).Select(Function(r) CStr(dgv.Rows(r).HeaderCell.Value)))
            Assert.Equal("", CStr(dgv(0, 1).FormattedValue))
            Using driver As New FormDriver(Sub(box) box.DialogResult = DialogResult.OK)
                frm.RegisterBtn.PerformClick()
            End Using
            frm.Close()
        End Using
        Emu4sw1.My.MyProject.Forms.FrmMain.Close()
        Emu4sw1.My.MyProject.Forms.FrmMain = Nothing

        Dim clsSaved As New ClsConfigInfo()
        Assert.True(clsSaved.ReadFileData(Path.Combine(ProgramFolder.Dir, "ConfigInfo.xml")))
        ' These are the point id lists of terminals 1 to 3, joined by commas. The blanked row
        ' leaves terminal 2 with none, while terminal 3 still lists point 3.
        Assert.Equal({"1", "", "3"}, {"1", "2", "3"}.Select(Function(t) String.Join(",", clsSaved.GetPointIdList(t).Cast(Of String))))
        Assert.Equal("Energy C", CStr(clsSaved.GetTerminal("3", "3")(0)))
    End Sub

End Class
