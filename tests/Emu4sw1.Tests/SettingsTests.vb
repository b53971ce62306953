''' <summary>G4 communication settings, G5 terminal registration, and the checks they rest on.</summary>
Public Class SettingsTests

    Private Shared ReadOnly Property ConfigFile As String
        Get
            Return Path.Combine(ProgramFolder.Dir, "ConfigInfo.xml")
        End Get
    End Property

    <Fact>
    Public Sub CommunicationSettingsOfferComPortsAndAreSaved()
        ' The config names port 3, but the port list offers only COM1, and the saved port number
        ' ends up "1".
        ProgramFolder.Prepare(ProgramFolder.Config("3", ""))
        ProgramFolder.RunStartup()
        ' The flag is cleared first, so the final assertion shows that the settings form set it.
        gblnSetteiEndFlg = False
        Using frm As New FrmComSet()
            frm.Show()
            ' The driver is not in a Using: it stays alive across both Close clicks and is
            ' disposed once the form is hidden. Every message box is answered No.
            Dim driver As New FormDriver(Sub(box) box.DialogResult = DialogResult.No)
            Assert.Equal({"COM1"}, frm.cboPort.Items.Cast(Of DictionaryEntry).Select(Function(d) CStr(d.Key)))
            frm.cboBoudRate.SelectedValue = 9600

            ' The changed baud rate makes Close ask first. Answering No leaves the form open, and
            ' DoEvents lets the posted answer run before the checks.
            frm.btnClose.PerformClick()
            Application.DoEvents()
            Assert.Equal({gClsStrings.GetStrings("ID0602008")}, driver.Texts)
            Assert.True(frm.Visible)

            ' After Set, Close hides the form without a second question, so the text count stays
            ' at one.
            frm.btnSet.PerformClick()
            frm.btnClose.PerformClick()
            Assert.False(frm.Visible)
            Assert.Single(driver.Texts)
            driver.Dispose()
        End Using

        Assert.True(gblnSetteiEndFlg)
        Dim clsSaved As New ClsConfigInfo()
        Assert.True(clsSaved.ReadFileData(ConfigFile))
        Assert.Equal({"1", "9600"}, {clsSaved.CommPortNo, clsSaved.CommBaudrate})
    End Sub

    Private Shared ReadOnly Property GenericModel As String
        Get
            ' This is the generic model's display name from the language strings. Terminals given
            ' it are saved with model code "0000".
            Return gClsStrings.GetStrings("ID0702004")
        End Get
    End Property

    ''' <summary>Enters a value as a user does: edits the cell, types the text or picks it in the grid's combo box, ends the edit.</summary>
    Friend Shared Sub Enter(ByVal dgv As DataGridView, ByVal intRow As Integer, ByVal intColumn As Integer, ByVal strText As String)
        ' The cell is made current before BeginEdit, so the editing control belongs to this cell.
        dgv.CurrentCell = dgv.Rows(intRow).Cells(intColumn)
        dgv.BeginEdit(True)
        Dim cmb As ComboBox = TryCast(dgv.EditingControl, ComboBox)
        If cmb Is Nothing Then
            ' Text cells get the text directly. Combo cells get the exact match, and
            ' FindStringExact returns -1 for an unknown text, which leaves no item picked. EndEdit
            ' then commits through the grid's own validation.
            dgv.EditingControl.Text = strText
        Else
            cmb.SelectedIndex = cmb.FindStringExact(strText)
        End If
        dgv.EndEdit()
    End Sub

    Private Shared Sub SetRow(ByVal frm As FrmTerminalRegistration, ByVal intRow As Integer, ByVal strName As String, ByVal strSlave As String, ByVal strModelName As String)
        ' Name and slave are set as values directly; only the model goes through Enter, so the
        ' combo box's selection path runs.
        frm.dgvList.Rows(intRow).Cells(0).Value = strName
        frm.dgvList.Rows(intRow).Cells(1).Value = strSlave
        Enter(frm.dgvList, intRow, 3, strModelName)
    End Sub

    <Fact>
    Public Sub TerminalsAreRegisteredAfterAskingToWipeLogData()
        ProgramFolder.Prepare(ProgramFolder.Config("1", ""))
        ProgramFolder.RunStartup()
        ' A log file is placed so the test can see whether registration removes the log data.
        Dim strLog As String = Path.Combine(ProgramFolder.Dir, "LogData", "1HOUR", "H261201.csv")
        Directory.CreateDirectory(Path.GetDirectoryName(strLog))
        File.WriteAllText(strLog, "x")
        Dim strCsv As String = Path.Combine(Path.GetTempPath(), "Emu4sw1Terminals.csv")
        File.Delete(strCsv)
        ' The main window runs the acquisition worker that registration stops and restarts.
        Emu4sw1.My.MyProject.Forms.FrmMain.Show()

        Using frm As New FrmTerminalRegistration()
            frm.Show()
            SetRow(frm, 0, "Meter A", "1", "PM-1")
            SetRow(frm, 1, "Meter B", "2", GenericModel)
            SetRow(frm, 2, "Pump & Fan, East", "3", GenericModel)
            ' The single question is answered No. Afterwards the log file is gone and the three
            ' terminals are saved.
            Using driver As New FormDriver(Sub(box) box.DialogResult = DialogResult.No)
                frm.btnEntry.PerformClick()
                Assert.Equal({gClsStrings.GetStrings("ID0702006")}, driver.Texts)
            End Using
            Using driver As New FormDriver(Sub(dlg) FormDriver.SaveAs(dlg, strCsv))
                frm.ExportCSVBtn.PerformClick()
            End Using
            frm.Close()
        End Using
        Emu4sw1.My.MyProject.Forms.FrmMain.Close()
        Emu4sw1.My.MyProject.Forms.FrmMain = Nothing

        Assert.False(File.Exists(strLog))
        Dim clsSaved As New ClsConfigInfo()
        Assert.True(clsSaved.ReadFileData(ConfigFile))
        Assert.Equal({"1", "2", "3"}, clsSaved.GetTerminalIdList().Cast(Of String))
        ' PM-1 is the model Prepare writes as 0001.xml, so Meter A is saved with model code
        ' "0001".
        Assert.Equal({"Meter A", "1", "0001"}, clsSaved.GetTerminal("1", "").Cast(Of String).Take(3))
        Assert.Equal({"Meter B", "2", "0000"}, clsSaved.GetTerminal("2", "").Cast(Of String).Take(3))
        Assert.Equal("Pump & Fan, East", clsSaved.GetTerminal("3", "")(0))
        ' The CSV's first line is skipped. The third column is "-", and a name containing a comma
        ' is quoted.
        Assert.Equal({"Meter A,1,-,PM-1", "Meter B,2,-," & GenericModel, """Pump & Fan, East"",3,-," & GenericModel}, File.ReadAllLines(strCsv).Skip(1).Take(3))
    End Sub

    <Fact>
    Public Sub WrongTerminalEntriesAreRefused()
        ProgramFolder.Prepare(ProgramFolder.Config("1", ""))
        ProgramFolder.RunStartup()
        Dim strBefore As String = File.ReadAllText(ConfigFile)
        Using frm As New FrmTerminalRegistration()
            frm.Show()
            Using driver As New FormDriver(Sub(box) box.DialogResult = DialogResult.OK)
                ' An empty name is refused with a message.
                SetRow(frm, 0, "", "1", GenericModel)
                frm.btnEntry.PerformClick()
                SetRow(frm, 0, "Meter A", "1", GenericModel)
                ' Row 1 repeats row 0's name and is refused with the same message.
                SetRow(frm, 1, "Meter A", "2", GenericModel)
                frm.btnEntry.PerformClick()
                Assert.Equal({gClsStrings.GetStrings("ID0702005"), gClsStrings.GetStrings("ID0702005")}, driver.Texts)
            End Using

            ' Slave addresses 0 and 256 are rejected in the cell itself: its value stays "2".
            For Each strSlave As String In {"0", "256"}
                Enter(frm.dgvList, 1, 1, strSlave)
                Assert.Equal("2", frm.dgvList.Rows(1).Cells(1).Value)
            Next
            frm.Close()
        End Using
        ' Nothing is written: the config file is exactly what Prepare wrote.
        Assert.Equal(strBefore, File.ReadAllText(ConfigFile))
    End Sub

    <Fact>
    Public Sub MultiCircuitTerminalsGetSubUnitRowsWhoseModelsAreChosenAndSaved()
        ProgramFolder.Prepare(ProgramFolder.Config("1", _
            "<Terminal id=""1""><Name>Main</Name><SlaveAddress>1</SlaveAddress><ModelCode>0002</ModelCode><Points /></Terminal>" & _
            "<Terminal id=""2""><Name>Meter B</Name><SlaveAddress>2</SlaveAddress><ModelCode>0000</ModelCode><Points /></Terminal>"))
        Dim strModels As String = Path.Combine(ProgramFolder.Dir, "Language", "0409", "Models")
        ' Model 0002 is the PM-1 model marked UnitType 0 and named PM-3. Model 0003, PM-S, is
        ' marked UnitType 1, lists 0002 as its main unit and has one circuit at offset 10.
        File.WriteAllText(Path.Combine(strModels, "0002.xml"), ProgramFolder.C_MODEL_0001.Replace("<ModelInfo>", "<ModelInfo UnitType=""0"">").Replace(">PM-1<", ">PM-3<"))
        File.WriteAllText(Path.Combine(strModels, "0003.xml"), ProgramFolder.C_MODEL_0001.Replace(">PM-1<", ">PM-S<").Replace("<ModelInfo>", _
            "<ModelInfo UnitType=""1""><MainUnitItems><Item id=""1""><ModelCode>0002</ModelCode><SubFront>0</SubFront></Item></MainUnitItems>" & _
            "<CircuitInfo><CircuitNum>1</CircuitNum><OffsetValue>10</OffsetValue></CircuitInfo>"))
        ProgramFolder.RunStartup()
        Using frm As New FrmTerminalRegistration()
            frm.Show()
            Dim dgv As DataGridView = frm.dgvList
            ' Terminal 1 with model 0002 gets three sub rows, 1-1 to 1-3, directly under it and
            ' before terminal 2.
            Assert.Equal({"1", "1-1", "1-2", "1-3", "2"}, dgv.Rows.Cast(Of DataGridViewRow).Take(5).Select(Function(r) CStr(r.HeaderCell.Value)))
            Assert.Equal({"Main", "PM-3", "Meter B", GenericModel}, {dgv(0, 0).FormattedValue, dgv(3, 0).FormattedValue, dgv(0, 4).FormattedValue, dgv(3, 4).FormattedValue})

            dgv(0, 1).Value = "Sub 1"
            Enter(dgv, 1, 3, "PM-S")
            ' An edit cancelled on the row below (Escape) leaves that row alone.
            dgv.CurrentCell = dgv(3, 6)
            dgv.BeginEdit(True)
            ' Cancelling the edit on row 6 must leave that row alone when row 5 becomes a new
            ' terminal.
            dgv.CancelEdit()
            ' Giving row 5 model PM-3 inserts three sub rows under it, so the later rows are
            ' renumbered: 3, 3-1 to 3-3, then 4 and 5.
            SetRow(frm, 5, "Main 3", "7", "PM-3")
            Assert.Equal({"3", "3-1", "3-2", "3-3", "4", "5"}, dgv.Rows.Cast(Of DataGridViewRow).Skip(5).Take(6).Select(Function(r) CStr(r.HeaderCell.Value)))
            dgv(0, 6).Value = "Sub 3"
            Enter(dgv, 6, 3, "PM-S")
            Using driver As New FormDriver(Sub(box) box.DialogResult = DialogResult.OK)
                frm.btnEntry.PerformClick()
                Assert.Empty(driver.Texts)
            End Using
            frm.Close()
        End Using

        Dim clsSaved As New ClsConfigInfo()
        Assert.True(clsSaved.ReadFileData(ConfigFile))
        ' Checks the saved name, slave and model code for 1-1, 3 and 3-1. The sub rows carry their
        ' main row's slave address (1 and 7) and PM-S's code 0003.
        Assert.Equal({"Sub 1|1|0003", "Main 3|7|0002", "Sub 3|7|0003"}, {"1-1", "3", "3-1"}.Select(Function(t) String.Join("|", clsSaved.GetTerminal(t, "").Cast(Of String).Take(3))))
    End Sub

    ''' <summary>
    ''' Opens the terminal settings of the terminal registered in row 2 from the registration
    ''' window, after a click on that row's header, and hands the dialog to the test's steps;
    ''' message boxes are answered Yes. Returns the texts of the message boxes.
    ''' </summary>
    Private Shared Function RunTerminalSettings(ByVal strSlave As String, ByVal actSteps As Action(Of FrmTerminalSettings), Optional ByVal strModel As String = "0000") As List(Of String)
        ' Terminal 1 fills row 0, and terminal 2 ("Generic") fills row 1 with the given slave
        ' address and model code.
        ProgramFolder.Prepare(ProgramFolder.Config("1", "<Terminal id=""1""><Name>Other</Name><SlaveAddress>5</SlaveAddress><ModelCode>0000</ModelCode><Points /></Terminal>" & _
                                                        "<Terminal id=""2""><Name>Generic</Name><SlaveAddress>" & strSlave & _
                                                        "</SlaveAddress><ModelCode>" & strModel & "</ModelCode><Points /></Terminal>"))
        ProgramFolder.RunStartup()
        Using frm As New FrmTerminalRegistration()
            frm.Show()
            ' The point is the middle of row 1's header. OnMouseDown is protected, so it is called
            ' through reflection as a left click there.
            Dim rctRow As Drawing.Rectangle = frm.dgvList.GetRowDisplayRectangle(1, False)
            GetType(DataGridView).GetMethod("OnMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(frm.dgvList, _
                {New MouseEventArgs(MouseButtons.Left, 1, frm.dgvList.RowHeadersWidth \ 2, rctRow.Top + rctRow.Height \ 2, 0)})
            ' The steps run on the form's thread inside the dialog's own loop, where an exception
            ' would not reach the test. The exception is kept, the dialog is closed anyway, and it
            ' is rethrown after btnTermSet's click returns.
            Dim exStep As Exception = Nothing
            Using driver As New FormDriver(Sub(dlg)
                                               If TypeOf dlg Is FrmTerminalSettings Then
                                                   Try
                                                       actSteps(CType(dlg, FrmTerminalSettings))
                                                   Catch ex As Exception
                                                       exStep = ex
                                                   End Try
                                                   dlg.Close()
                                               ElseIf Not TypeOf dlg Is FrmDspPointInit Then
                                                   dlg.DialogResult = DialogResult.Yes
                                               End If
                                           End Sub)
                frm.btnTermSet.PerformClick()
                frm.Close()
                If exStep IsNot Nothing Then Throw exStep
                Return driver.Texts
            End Using
        End Using
    End Function

    <Fact>
    Public Sub TerminalSettingsAreReadAndWrittenBack()
        Dim strValues As New List(Of String)
        ' Register lines read "slave register value": slave 1 holds 2305 at 100 and -5 at 101.
        Using line As New SerialLine("1 100 2305" & vbLf & "1 101 -5" & vbLf)
            Dim strMessages As List(Of String) = RunTerminalSettings("1", _
                Sub(dlg)
                    ' Rows 0 and 1 are set to registers 100 and 101, each with length 1.
                    For intRow As Integer = 0 To 1
                        Enter(dlg.dgvList, intRow, 0, CStr(100 + intRow))
                        Enter(dlg.dgvList, intRow, 1, "1")
                    Next
                    dlg.btnRead.PerformClick()
                    strValues.AddRange({CStr(dlg.dgvList.Rows(0).Cells(2).Value), CStr(dlg.dgvList.Rows(1).Cells(2).Value), dlg.txtResult.Text})
                    Enter(dlg.dgvList, 1, 2, "-300")
                    dlg.btnWrite.PerformClick()
                    ' The cell is overwritten before the second read, so the -300 read back comes
                    ' from the terminal.
                    dlg.dgvList.Rows(1).Cells(2).Value = 0
                    dlg.btnRead.PerformClick()
                    strValues.AddRange({CStr(dlg.dgvList.Rows(1).Cells(2).Value), dlg.txtResult.Text})
                End Sub)
            ' One message box appears for each of the Read, Write and Read clicks, in that order.
            Assert.Equal({"ID0802017", "ID0802016", "ID0802017"}.Select(AddressOf gClsStrings.GetStrings), strMessages)
        End Using
        Assert.Equal({"2305", "-5", "Completed", "-300", "Completed"}, strValues)
    End Sub

    <Fact>
    Public Sub TerminalSettingsShowTheErrorOfATerminalThatDoesNotAnswer()
        Dim strResult As String = ""
        Using line As New SerialLine("1 100 2305" & vbLf)
            ' Slave 9 has no registers on the line, so the read fails and the result box shows the
            ' communication error.
            RunTerminalSettings("9", Sub(dlg)
                                         dlg.dgvList.Rows(0).Cells(0).Value = 100
                                         dlg.dgvList.Rows(0).Cells(1).Value = "1"
                                         dlg.btnRead.PerformClick()
                                         strResult = dlg.txtResult.Text
                                     End Sub)
        End Using
        Assert.Equal("Communication error : Err304", strResult)
    End Sub

    <Fact>
    Public Sub SettingOfAModelTerminalIsReadAndWrittenBack()
        Dim strValues As New List(Of String)
        ' Registers 10 and 11 of slave 1 hold 1 and 50, for the Mode and CT items of model 0001.
        Using line As New SerialLine("1 10 1" & vbLf & "1 11 50" & vbLf)
            RunTerminalSettings("1", Sub(dlg)
                                         Dim dgv As DataGridView = dlg.dgvList
                                         dlg.btnRead.PerformClick()
                                         ' Joins each row's cells: Mode shows "Fast" for value 1
                                         ' with no unit, and CT shows 50 with unit A.
                                         strValues.AddRange(Enumerable.Range(0, 2).Select(Function(r) String.Join("|", dgv.Rows(r).Cells.Cast(Of DataGridViewCell).Select(Function(c) CStr(c.FormattedValue)))))
                                         ' An edit of the list item left without a pick keeps its value.
                                         dgv.CurrentCell = dgv(1, 0)
                                         dgv.BeginEdit(True)
                                         dgv.EndEdit()
                                         strValues.Add(CStr(dgv(1, 0).Value))
                                         ' 7000 is above CT's maximum of 6000 and is refused, so
                                         ' 50 stays.
                                         Enter(dgv, 1, 1, "7000")
                                         strValues.Add(CStr(dgv(1, 1).Value))
                                         Enter(dgv, 1, 1, "100")
                                         ' Picking "Normal" stores its list value "0" and shows
                                         ' "Normal".
                                         Enter(dgv, 0, 1, "Normal")
                                         strValues.AddRange({CStr(dgv(1, 0).Value), CStr(dgv(1, 0).FormattedValue)})
                                         dlg.btnWrite.PerformClick()
                                         ' Both cells are overwritten before reading back, so the
                                         ' 0 and 100 that return come from the terminal.
                                         dgv(1, 0).Value = "1"
                                         dgv(1, 1).Value = "1"
                                         dlg.btnRead.PerformClick()
                                         strValues.AddRange({CStr(dgv(1, 0).Value), CStr(dgv(1, 1).Value), dlg.txtResult.Text})
                                     End Sub, "0001")
        End Using
        Assert.Equal({"Mode|Fast|", "CT|50|A", "1", "50", "0", "Normal", "0", "100", "Completed"}, strValues)
    End Sub

End Class
