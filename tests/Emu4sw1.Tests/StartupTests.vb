''' <summary>G1 the start-up, G2 the language choice.</summary>
Public Class StartupTests

    <Fact>
    Public Sub StartupLoadsStringsConfigurationAndModels()
        ' Config("3", "") sets port 3 and an empty terminal list, so the port assertion below
        ' shows that the start-up read this file rather than a default.
        ProgramFolder.Prepare(ProgramFolder.Config("3", ""))
        ' The callback gets each form that is shown and leaves it alone, because a normal start-up
        ' is expected to raise no dialog.
        Using driver As New FormDriver(Sub(frm) Return)
            ProgramFolder.RunStartup()
        End Using

        Assert.Equal("Data Acquisition Software", gClsStrings.GetApplicationTitle())
        Assert.Equal("0409", gClsLanguage.GetLCID())
        Assert.Equal("3", gClsConfigInfo.CommPortNo)
        Dim model As String() = CType(gClsModelInfo.GetModels()(0), String())
        Assert.Equal({"0001", "PM-1"}, model)
    End Sub

    <Fact>
    Public Sub BrokenConfigurationIsReportedAndDefaultsAreUsed()
        ' Port "0" makes the start-up report the configuration as broken, after which it must fall
        ' back to port 1 at 19200 baud.
        ProgramFolder.Prepare(ProgramFolder.Config("0", ""))
        ' Setting DialogResult to OK closes each modal form that is shown, so the start-up can
        ' continue past the error message.
        Using driver As New FormDriver(Sub(frm) frm.DialogResult = DialogResult.OK)
            ProgramFolder.RunStartup()
            ' The message is looked up by its string id, so the check does not depend on the
            ' wording in the strings file.
            Assert.Contains(driver.Texts, Function(t) t.Contains(gClsStrings.GetStrings("ID0102002")))
        End Using

        Assert.Equal("1", gClsConfigInfo.CommPortNo)
        Assert.Equal("19200", gClsConfigInfo.CommBaudrate)
    End Sub

    <Fact>
    Public Sub FirstStartAsksForTheLanguageAndSavesIt()
        ProgramFolder.Prepare(ProgramFolder.Config("1", ""))
        ' Removing Language.set makes this a first start, so the language form has to be shown.
        File.Delete(Path.Combine(ProgramFolder.Dir, "Language.set"))
        Dim listed As New List(Of String)
        Using driver As New FormDriver(Sub(frm)
                                           If TypeOf frm Is FrmLanguageId Then
                                               Dim lang As FrmLanguageId = CType(frm, FrmLanguageId)
                                               ' The combo entries are captured before OK is
                                               ' pressed, and pressing OK saves the selected entry.
                                               listed.AddRange(lang.cmbLanguage.Items.Cast(Of Object).Select(Function(o) o.ToString()))
                                               lang.butOk.PerformClick()
                                           End If
                                       End Sub)
            ProgramFolder.RunStartup()
        End Using

        ' Only one language is expected: the display name of culture 0x409.
        Assert.Equal({Globalization.CultureInfo.GetCultureInfo(&H409).DisplayName}, listed)
        ' The saved file holds just the four hex digits of the chosen LCID, with no line break.
        Assert.Equal("0409", File.ReadAllText(Path.Combine(ProgramFolder.Dir, "Language.set")))
        Assert.Equal("Data Acquisition Software", gClsStrings.GetApplicationTitle())
    End Sub

End Class
