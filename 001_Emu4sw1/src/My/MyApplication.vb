' Runs the application's startup sequence. It creates the global helper objects and settles the
' language code from Language.set, asking the user when needed. It then loads that language's
' Strings.dat, shows an optional splash, and displays a progress form while the model files and
' ConfigInfo.xml are read. Finally it creates the empty garCurrentValue list and calls
' SetSubInfoFromFile. The order matters: the language code picks every language folder path, and
' gClsStrings must be loaded before its title and messages are used. Any exception cancels
' startup, and the progress form is always closed in Finally.
Imports System.IO

Namespace My

    Partial Friend Class MyApplication

        Private mfrmStartLoading As FrmDspStartInit
        Private mfrmSplash As frmSplash

        Public Declare Ansi Function FindWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As Integer

        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            Try
                Dim blnResult As Boolean = False
                Dim blnSplashOk As Boolean
                Dim dlgResult As DialogResult = DialogResult.Cancel
                Dim intLangResult As Integer = 2
                Dim imgSplash As Image
                Dim strConfigPath As String
                Dim strExePath As String = ""
                Dim strLanguageSetPath As String
                Dim strLcid As String = ""
                strLanguageSetPath = ""
                Dim strModelsPath As String, strSplashPath As String
                Dim strStringsPath As String = ""
                strModelsPath = ""
                strConfigPath = ""

                ' The globals are created before anything reads them, because later code such as
                ' ClsConfigInfoData reads gClsConfigInfo directly.
                gClsStrings = New ClsStrings()
                gClsConfigInfo = New ClsConfigInfo()
                gClsModelInfo = New ClsModelInfo()
                gClsLanguage = New ClsLanguage()

                strExePath = My.Application.Info.DirectoryPath
                strLanguageSetPath = Path.Combine(strExePath, "Language.set")
                ' A result of 1 shows the language dialog, saving the choice on OK and ending the
                ' process on Cancel. A result of 2 sets the fixed code "0409". Any other result
                ' keeps whatever ClsLanguage already holds.
                intLangResult = gClsLanguage.ReadFileData(strLanguageSetPath)
                If 1 = intLangResult Then
                    dlgResult = My.Forms.FrmLanguageId.ShowDialog()
                    If DialogResult.OK = dlgResult Then
                        blnResult = gClsLanguage.WriteFileData(strLanguageSetPath)
                    Else
                        End
                    End If
                ElseIf 2 = intLangResult Then
                    blnResult = gClsLanguage.SetLCID("0409")
                End If
                strLcid = gClsLanguage.GetLCID()

                ' Builds exeDir\Language\<lcid>\Strings.dat; with lcid "0409" that is
                ' exeDir\Language\0409\Strings.dat.
                strStringsPath = Path.Combine(strExePath, "Language")
                strStringsPath = Path.Combine(strStringsPath, strLcid)
                strStringsPath = Path.Combine(strStringsPath, "Strings.dat")
                blnResult = gClsStrings.ReadFileData(strStringsPath)
                If Not blnResult Then
                    Dim strMessage As String
                    ' The text is hard-coded because the string table failed to load; startup then
                    ' ends.
                    Dim strTitle As String = "Data Acquisition Software"
                    strMessage = "String-definition file can not be found." & vbCrLf & "Cannot start-up."
                    MessageBox.Show(strMessage, strTitle, MessageBoxButtons.OK, MessageBoxIcon.Hand)
                    End
                End If

                strSplashPath = Path.Combine(strExePath, "Language")
                strSplashPath = Path.Combine(strSplashPath, strLcid)
                strSplashPath = Path.Combine(strSplashPath, "Splash.png")
                imgSplash = Nothing
                blnSplashOk = True
                ' A missing file still shows the splash with no image, but an unreadable image
                ' skips the splash entirely.
                Try
                    If File.Exists(strSplashPath) Then
                        imgSplash = Image.FromFile(strSplashPath)
                    End If
                Catch exImage As Exception
                    blnSplashOk = False
                End Try
                If blnSplashOk Then
                    mfrmSplash = New frmSplash(imgSplash)
                    ' ShowDialog blocks until the splash closes itself; the image is disposed only
                    ' after the form that used it.
                    mfrmSplash.ShowDialog()
                    mfrmSplash.Close()
                    mfrmSplash.Dispose()
                    If imgSplash IsNot Nothing Then
                        imgSplash.Dispose()
                    End If
                End If

                mfrmStartLoading = New FrmDspStartInit()
                ' A marquee is used because the reads that follow report no progress, and DoEvents
                ' lets the form paint before they block the UI thread.
                mfrmStartLoading.prgBarStatus.Style = ProgressBarStyle.Marquee
                mfrmStartLoading.Show()
                My.Application.DoEvents()

                strModelsPath = Path.Combine(strExePath, "Language")
                strModelsPath = Path.Combine(strModelsPath, strLcid)
                strModelsPath = Path.Combine(strModelsPath, "Models")
                ' The model-read result is overwritten next without being checked.
                blnResult = gClsModelInfo.ReadFileData(strModelsPath)

                strConfigPath = Path.Combine(strExePath, "ConfigInfo.xml")
                blnResult = gClsConfigInfo.ReadFileData(strConfigPath)
                ' A config-load failure only shows a message; unlike the strings failure, startup
                ' continues.
                If Not blnResult Then
                    Dim strMessage As String
                    Dim strTitle As String = gClsStrings.GetApplicationTitle()
                    strMessage = gClsStrings.GetStrings("ID0102002")
                    MessageBox.Show(strMessage, strTitle, MessageBoxButtons.OK, MessageBoxIcon.Hand)
                End If

                ' Created empty before SetSubInfoFromFile runs.
                garCurrentValue = New SortedList(Of String, ClsMeasuringData)
                garCurrentValue.Clear()
                SetSubInfoFromFile()
            Catch ex As Exception
                MessageBox.Show(ex.Message & vbCrLf & "Cannot start-up.", "Data Acquisition Software", MessageBoxButtons.OK, MessageBoxIcon.Hand)
                ' Setting Cancel stops the application framework from opening the main form.
                e.Cancel = True
            Finally
                ' The guard is needed because an exception can occur before the progress form is
                ' created.
                If Not IsNothing(mfrmStartLoading) Then
                    mfrmStartLoading.Close()
                    mfrmStartLoading.Dispose()
                End If
            End Try
        End Sub

    End Class

End Namespace
