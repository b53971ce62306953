''' <summary>G3 the main window, G12/G13 export and import of the settings, G14 the version dialog.</summary>
Public Class MainWindowTests

    <Fact>
    Public Sub MainWindowIsTranslatedAndImportIsBlockedDuringAcquisition()
        ProgramFolder.Prepare(ProgramFolder.Config("1", ""))
        ProgramFolder.RunStartup()
        Using frm As New FrmMain()
            frm.Show()
            ' DoEvents handles the pending window messages, so the form's start-up work has run
            ' before the asserts.
            Application.DoEvents()

            Assert.Equal("Data Acquisition Software", frm.Text)
            Assert.Equal("Report output", frm.butReportOut.Text)
            Assert.Equal("Data acquisition stopped", frm.lblDataAcq.Text)
            Assert.True(frm.butImport.Enabled)
            ' A TransparentSheet's visibility follows its Enabled state, so while Import is usable
            ' its sheet stays hidden.
            Assert.False(frm.TransparentS_Import.Visible)
            Assert.True(frm.butReportOut.Enabled)
            Assert.False(frm.TransparentS_Report.Visible)
            Assert.True(frm.bgwAcquisition.IsBusy)

            frm.DataAcquisitionStart()
            ' After acquisition starts, CallBtnSetting is expected to disable Import and show its
            ' sheet. The tooltip is read from the sheet, not from the disabled button.
            frm.CallBtnSetting()
            Assert.Equal("Data acquisition running", frm.lblDataAcq.Text)
            Assert.False(frm.butImport.Enabled)
            Assert.True(frm.TransparentS_Import.Visible)
            Assert.Equal(gClsStrings.GetStrings("ID0202002"), frm.ToolTip1.GetToolTip(frm.TransparentS_Import))

            ' Acquisition is stopped before the form closes.
            frm.DataAcquisitionStop()
            frm.Close()
        End Using
    End Sub

    <Fact>
    Public Sub ExportedSettingsImportBackAfterLogDataIsWiped()
        ' The export is taken with port 4. ConfigInfo.xml is then rewritten with port 1 and read
        ' again, so only the import can bring 4 back.
        ProgramFolder.Prepare(ProgramFolder.Config("4", ""))
        ProgramFolder.RunStartup()
        Dim strExport As String = Path.Combine(Path.GetTempPath(), "Emu4sw1Export.xml")
        Call New ClsExport().Export(strExport)
        File.WriteAllText(Path.Combine(ProgramFolder.Dir, "ConfigInfo.xml"), ProgramFolder.Config("1", ""))
        gClsConfigInfo.ReadFileData(Path.Combine(ProgramFolder.Dir, "ConfigInfo.xml"))
        ' A log file that the import is expected to delete.
        Dim strLog As String = Path.Combine(ProgramFolder.Dir, "LogData", "1MIN", "01M260101.csv")
        Directory.CreateDirectory(Path.GetDirectoryName(strLog))
        File.WriteAllText(strLog, "x")

        ' FormDriver answers each dialog with No. Exactly one message, ID0202010, is expected.
        Using driver As New FormDriver(Sub(frm) frm.DialogResult = DialogResult.No)
            Call New ClsImport().Import(strExport)
            Assert.Equal({gClsStrings.GetStrings("ID0202010")}, driver.Texts)
        End Using

        Assert.False(File.Exists(strLog))
        Assert.Equal("4", gClsConfigInfo.CommPortNo)
        Assert.Contains("<CommPortNo>4</CommPortNo>", File.ReadAllText(Path.Combine(ProgramFolder.Dir, "ConfigInfo.xml")))
    End Sub

    <Fact>
    Public Sub ImportOfABadFileWarnsAndKeepsTheSettings()
        ProgramFolder.Prepare(ProgramFolder.Config("2", ""))
        ProgramFolder.RunStartup()
        Dim strBad As String = Path.Combine(Path.GetTempPath(), "Emu4sw1Bad.xml")
        ' The terminal has only a Name. The single message expected is ID0202009.
        File.WriteAllText(strBad, ProgramFolder.Config("2", "<Terminal id=""1""><Name>T1</Name></Terminal>"))

        Using driver As New FormDriver(Sub(frm) frm.DialogResult = DialogResult.OK)
            Call New ClsImport().Import(strBad)
            Assert.Equal({gClsStrings.GetStrings("ID0202009")}, driver.Texts)
        End Using

        ' Both the loaded port and the text of ConfigInfo.xml are expected to be unchanged.
        Assert.Equal("2", gClsConfigInfo.CommPortNo)
        Assert.Equal(ProgramFolder.Config("2", ""), File.ReadAllText(Path.Combine(ProgramFolder.Dir, "ConfigInfo.xml")))
    End Sub

    <Fact>
    Public Sub VersionDialogShowsNameAndVersion()
        ProgramFolder.Prepare(ProgramFolder.Config("1", ""))
        ProgramFolder.RunStartup()
        Using frm As New FrmVersion()
            frm.Show()
            Assert.Equal("Version", frm.Text)
            Assert.Equal("Data Acquisition Software", frm.lblProductName.Text)
            Assert.Equal("Version 1.0.0", frm.lblVersion.Text)
            ' The close button is expected to hide the dialog while the Using block still holds
            ' it.
            frm.btnClose.PerformClick()
            Assert.False(frm.Visible)
        End Using
    End Sub

End Class
