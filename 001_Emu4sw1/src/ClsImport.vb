' Imports a settings file. The file is first read into a new ClsConfigInfo. Then, if
' CheckExistFile reports files in the LogData folder beside the executable, the user is asked what
' to do with them. The new settings are then saved to ConfigInfo.xml in that folder, and only
' after that do they replace gClsConfigInfo. Each step can stop the import, and a later step runs
' only if the earlier ones succeed.
Imports System.IO

Public Class ClsImport

    '****************************************************************
    '   機能:   インポート関連
    '   入力:   (In)  strFileName   選択ファイル名
    '   戻値:   なし
    '****************************************************************
    Public Sub Import(ByVal strFname As String)
        ' A fresh instance is filled and saved first, so gClsConfigInfo stays untouched unless
        ' every step below succeeds.
        Dim clsConfig As New ClsConfigInfo
        Dim exErr As New Exception
        ' Any exception ends the import with an error message. The global settings change only if the
        ' final assignment was reached.
        Try
            '-------------------------------
            ' 設定ファイル読込み(nameSpace付き)
            '-------------------------------
            If (ReadSetFile(strFname, clsConfig) = False) Then
                ' ReadSetFile has already warned the user, and nothing on disk or in memory has
                ' been changed yet.
                Exit Sub
            End If

            '-------------------------------
            ' ログファイルの存在チェック
            '-------------------------------
            Dim strExePath As String = My.Application.Info.DirectoryPath
            Dim strLogDataPath As String = Path.Combine(strExePath, "LogData")
            ' Without a LogData folder beside the executable, the log check is skipped and the
            ' import goes straight to saving ConfigInfo.xml.
            If (Directory.Exists(strLogDataPath)) Then
                If (CheckExistFile(strLogDataPath)) Then

                    ' ログファイル作成確認メッセージを表示
                    Dim result As DialogResult = _
                        MessageBox.Show(gClsStrings.GetStrings("ID0202010"), _
                                        gClsStrings.GetApplicationTitle, _
                                        MessageBoxButtons.YesNoCancel, _
                                        MessageBoxIcon.Question, _
                                        MessageBoxDefaultButton.Button3)

                    ' メッセージの値がYesならexplorerを起動
                    ' メッセージの値がNoならログファイル削除
                    ' 他の場合は処理を止める
                    If (result = DialogResult.Yes) Then
                        ' Yes opens the folder and shows a notice but does not stop the import.
                        ' Both Yes and No fall through to the deletion below.
                        Call OpenExplorer(strLogDataPath)
                        Dim strMsg As String = gClsStrings.GetStrings("ID0202011")
                        Call MessageBox.Show(strMsg, gClsStrings.GetApplicationTitle, _
                                             MessageBoxButtons.OK, MessageBoxIcon.Question)
                    ElseIf (result = DialogResult.No) Then
                        ' NOP
                    Else
                        ' Cancel, which is also the default button, ends the import before
                        ' anything is deleted or saved, and so does closing the dialog.
                        Exit Sub
                    End If

                    ' ファイル削除
                    If Not DeleteFile(strLogDataPath) Then
                        ' If DeleteFile returns False, the import stops, so the imported settings
                        ' are neither saved nor applied.
                        Exit Sub
                    End If
                End If
            End If

            '-------------------------------
            ' ConfigInfo.xml に書込み(NamePapce無)
            '-------------------------------
            Dim strFileConfig As String = Path.Combine(strExePath, "ConfigInfo.xml")
            Dim bResult As Boolean
            bResult = clsConfig.WriteFileData(strFileConfig, exErr)
            If (bResult = False) Then
                MessageBox.Show(exErr.Message, gClsStrings.GetApplicationTitle(), _
                                MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' A failed save leaves gClsConfigInfo unchanged, although log files may already
                ' have been deleted by this point.
                Exit Sub
            End If

            '-------------------------------
            ' グローバル変数に反映
            '-------------------------------
            gClsConfigInfo = clsConfig
        Catch ex As Exception
            MessageBox.Show(ex.Message, gClsStrings.GetApplicationTitle(), _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    '****************************************************************
    '   機能:   設定ファイルの読み込み
    '   入力:   (In)  strFname      対象ファイル名
    '           (Out) clsConfig     読込み設定
    '   戻値:   Boolean
    '****************************************************************
    Private Function ReadSetFile(ByVal strFname As String, ByRef clsConfig As ClsConfigInfo) As Boolean
        ' Returns whatever ReadFileData returned, showing a warning first when that is False.
        ' clsConfig keeps whatever ReadFileData put into it.
        Dim bResult As Boolean = False
        Dim strMsg As String = ""
        bResult = clsConfig.ReadFileData(strFname)
        If (bResult = False) Then
            strMsg = gClsStrings.GetStrings("ID0202009")
            MessageBox.Show(strMsg, gClsStrings.GetApplicationTitle, _
                                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If

        Return bResult
    End Function

    '----End of Class
End Class
