' Holds program-wide enums, global instances and folder and file names, along with helpers that
' open a folder in Explorer, empty a log folder and measure text width. It also manages the
' Windows scheduled task that runs DataLogging.exe every minute or every hour. The task helpers
' start a hidden command interpreter prepared by SetProcessInfo and drive SCHTASKS through its
' arguments. gstrTaskCyc links them: SchTasksDelete records the cycle of the task it removed, and
' SchTasksCreate reads it to choose which task to create. SchTasksQuery looks for the 1-minute
' task first and the hourly task second.
Imports System.IO
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Diagnostics

Module MdlCommon

    ''' <summary>
    ''' Each value after the first counts up from it, so E_DAYLY is 1 and E_DETAILED is 2; the other
    ''' enums follow the same pattern.
    ''' </summary>
    Public Enum E_REPORT_TYPE
        E_MONTHLY = 0
        E_DAYLY
        E_DETAILED
    End Enum

    Public Enum E_SPAN_UNIT
        E_MONTH = 0
        E_DAY
        E_TIME
    End Enum

    Public Enum E_FILEACCESS_RESULT
        E_NORMAL = 0
        E_NONFILE     'ファイルが無い
        E_ERROR '異常
    End Enum

    Public Enum E_STYLE
        E_NONE = 0
        E_MASTER
    End Enum

    ''' <summary>
    ''' 多言語文字列クラスのインスタンス
    ''' </summary>
    ''' <remarks></remarks>
    Public gClsStrings As ClsStrings = Nothing

    ''' <summary>
    ''' コンフィグ情報クラスのインスタンス
    ''' </summary>
    ''' <remarks></remarks>
    Public gClsConfigInfo As ClsConfigInfo = Nothing


    ''' <summary>
    ''' モデル情報クラスのインスタンス
    ''' </summary>
    ''' <remarks></remarks>
    Public gClsModelInfo As ClsModelInfo = Nothing

    ''' <summary>
    ''' 表示言語の定義
    ''' </summary>
    ''' <remarks></remarks>
    Public gClsLanguage As ClsLanguage = Nothing

    'フォルダ名
    Public Const C_FOLDER_LANGUAGE = "Language"
    Public Const C_FOLDER_MODELS = "Models"
    Public Const C_FOLDER_MASTERDATA = "MasterData"
    Public Const C_FOLDER_DETAILED = "Detailed"
    Public Const C_FOLDER_DAYLY = "Daily"
    Public Const C_FOLDER_MONTHLY = "Monthly"
    Public Const C_FOLDER_LOGDATA = "LogData"
    Public Const C_FOLDER_1MIN = "1MIN"
    Public Const C_FOLDER_1HOUR = "1HOUR"

    'ファイル名
    Public Const C_FNAM_CONFIGINFO = "ConfigInfo.xml"
    Public Const C_FNAM_LANGUAGE = "Language.set"
    Public Const C_FNAM_STRINGS = "Strings.dat"
    Public Const C_FNAM_LASTRESULT = "LastResult.csv"

    ''' <summary>
    ''' These are the cycle codes that SchTasksQuery returns and gstrTaskCyc holds.
    ''' </summary>
    Public Const C_TASKCYC_1MIN As String = "1M"
    Public Const C_TASKCYC_1HOUR As String = "1H"
    Private Const C_ENAM_DATALOGGING As String = "DataLogging.exe"
    ''' <summary>
    ''' These task names are passed to SCHTASKS /TN; the query finds them by a text match on each
    ''' listed line.
    ''' </summary>
    Public Const C_TSKNAM_1MIN As String = "DataLogging1M"
    Public Const C_TSKNAM_1HOUR As String = "DataLogging1H"
    ''' <summary>
    ''' Any value other than C_TASKCYC_1HOUR, including the initial "", makes SchTasksCreate build
    ''' the 1-minute task.
    ''' </summary>
    Public gstrTaskCyc As String = ""
    ''' <summary>
    ''' These are the schedule types passed to /SC.
    ''' </summary>
    Private Const C_TSKSCOPT_1MIN As String = "MINUTE"
    Private Const C_TSKSCOPT_1HOUR As String = "HOURLY"

    '言語コード
    Public Const C_LANGAGE_ENG_USA_HEX = "0409"
    Public Const C_LANGAGE_ENG_USA = "1033"

    ''' <summary>
    ''' エクスプローラ起動
    ''' </summary>
    ''' <param name="strFolderName"></param>
    ''' <remarks></remarks>
    Public Sub OpenExplorer(ByVal strFolderName As String)
        Try
            Dim psi As New ProcessStartInfo
            'エクスプローラ起動
            psi.FileName = strFolderName
            ' The "explore" verb makes the shell open the path in an Explorer window; any failure
            ' is ignored.
            psi.Verb = "explore"
            Process.Start(psi)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' ファイルが無いか調べる
    ''' </summary>
    ''' <param name="strFolderName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CheckExistFile(ByVal strFolderName As String) As Boolean
        Try
            '指定したフォルダの内容を調べる
            Dim result1 As String() = Directory.GetFiles(strFolderName, "*", SearchOption.AllDirectories)
            If result1.Length = 0 Then
                Return False
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' ファイルを削除する
    ''' </summary>
    ''' <param name="strFolderName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DeleteFile(ByVal strFolderName As String) As Boolean
        Try
            Dim i As Integer = 0
            ' Each attempt waits 100 ms and then deletes the whole tree. If an attempt fails while
            ' the folder still exists, it is retried until i passes 3, so there are at most four
            ' attempts. If the folder is already gone, the exception is rethrown at once.
            While True
                Try
                    Threading.Thread.Sleep(100)
                    Directory.Delete(strFolderName, True)
                    Exit While
                Catch ex As Exception
                    If Directory.Exists(strFolderName) Then
                        i += 1
                        If i <= 3 Then
                            Continue While
                        End If
                    End If
                    Throw ex
                End Try
            End While

            ' The folder is recreated with its 1MIN and 1HOUR subfolders, so the net effect is an
            ' emptied folder rather than a removed one.
            Directory.CreateDirectory(strFolderName)
            Directory.CreateDirectory(Path.Combine(strFolderName, C_FOLDER_1MIN))
            Directory.CreateDirectory(Path.Combine(strFolderName, C_FOLDER_1HOUR))
            Return True
        Catch ex As Exception
            ' The message caption comes from gClsStrings, so gClsStrings must be assigned before
            ' this runs.
            MessageBox.Show(ex.Message, gClsStrings.GetApplicationTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' タスク作成
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SchTasksCreate() As Boolean

        Dim objProcess As Process = Nothing
        SchTasksCreate = False

        Try
            Dim psi As New System.Diagnostics.ProcessStartInfo
            Dim stTempData As String = ""
            Dim strBeforeFileName As String = ""
            Dim strFolder As String = ""

            '現在のディレクトリ取得
            Dim currentDir As String = ""
            ' The task command is built from the application's startup folder, which must be the
            ' folder holding DataLogging.exe.
            currentDir = Application.StartupPath

            ' After this call, psi runs the command interpreter hidden with its output redirected.
            ' With gstrTaskCyc set to "1H" and a startup folder of D:\Tools, the arguments built
            ' below become: /c SCHTASKS /CREATE /RU SYSTEM /TN DataLogging1H /TR
            ' "\"D:\Tools\DataLogging.exe\"" /ST 00:00:00 /SC HOURLY /MO 1. The escaped quotes
            ' keep a path that contains spaces in one piece.
            Call SetProcessInfo(psi)

            '作成するタスクの設定
            If C_TASKCYC_1HOUR.Equals(gstrTaskCyc) Then
                strBeforeFileName = C_TSKNAM_1HOUR
                strFolder = C_TSKSCOPT_1HOUR
            Else
                strBeforeFileName = C_TSKNAM_1MIN
                strFolder = C_TSKSCOPT_1MIN
            End If

            'コマンドライン設定
            psi.Arguments = "/c SCHTASKS /CREATE /RU SYSTEM /TN " & _
                           strBeforeFileName & " /TR ""\""" & currentDir & "\" & C_ENAM_DATALOGGING & "\""""" & _
                           " /ST 00:00:00" & _
                           " /SC " & strFolder & _
                           " /MO 1"

            'プロセス実行
            objProcess = Process.Start(psi)
            'タスクが終了するまで待機
            stTempData = objProcess.StandardOutput.ReadToEnd()
            ' The output is read to the end before waiting, because a full redirected pipe could
            ' otherwise block the child process while this thread waits for it to exit.
            objProcess.WaitForExit()

            '結果判定
            If 0 = objProcess.ExitCode Then
                ' A nonzero exit code or any exception leaves the result False.
                Return True
            End If

        Catch ex As Exception

        Finally
            ' Disposes the process on every path, including after an exception.
            If Not IsNothing(objProcess) Then
                'プロセス破棄
                objProcess.Close()
                objProcess.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' タスクを持っているか確認
    ''' </summary>
    ''' <returns>
    ''' 1M=1分間隔
    ''' 1H=1時間間隔
    ''' ""=いずれも無し
    ''' </returns>
    ''' <remarks></remarks>
    Public Function SchTasksQuery() As String
        ' If both tasks exist, "1M" is reported, because the 1-minute task is queried first.
        SchTasksQuery = ""
        Try
            Dim Result As Boolean = False

            Result = SchTasksQuery(C_TSKNAM_1MIN)
            If Not Result Then
                Result = SchTasksQuery(C_TSKNAM_1HOUR)
                If Not Result Then Exit Try
                SchTasksQuery = C_TASKCYC_1HOUR

            Else
                SchTasksQuery = C_TASKCYC_1MIN

            End If

        Catch ex As Exception
            SchTasksQuery = ""
        Finally

        End Try
    End Function

    ''' <summary>
    ''' タスクを持っているか確認する
    ''' </summary>
    ''' <param name="strTaskCycle">サイクル種別</param>
    ''' <returns>True=タスクあり False タスクなし</returns>
    ''' <remarks></remarks>
    Private Function SchTasksQuery(ByVal strTaskCycle As String) As Boolean
        ' Lists all tasks without headers and pipes them to FIND /C, which prints how many lines
        ' contain the given name. Output of "1" gives True and "0" gives False, and output that
        ' does not parse as an Integer also gives False.
        SchTasksQuery = False
        Try
            Dim objProcess As Process = Nothing
            Dim psi As New System.Diagnostics.ProcessStartInfo
            Dim intCount As Integer = -1
            Dim strResult As String = ""

            Call SetProcessInfo(psi)

            'タスクが存在するか確認
            ' intCount が1の時登録済み
            psi.Arguments = "/c SCHTASKS /QUERY /NH | FIND """ & strTaskCycle & """ /C"
            'プロセス実行
            objProcess = Process.Start(psi)
            ' Integer.TryParse accepts the trailing line break in FIND's output, so the count
            ' parses as a number.
            strResult = objProcess.StandardOutput.ReadToEnd()
            'データ存在チェック（0以外の場合）
            If Integer.TryParse(strResult, intCount) Then
                '0以外の場合
                If Not 0 = intCount Then
                    SchTasksQuery = True
                End If

            End If

            'タスクが終了するまで待機
            objProcess.WaitForExit()
            'プロセス破棄
            objProcess.Close()
            objProcess.Dispose()

        Catch ex As Exception

        Finally

        End Try

    End Function

    ''' <summary>
    ''' タスク削除
    ''' </summary>
    ''' <param name="force">True=起動中のプロセス強制終了 False=何もしない</param>
    ''' <returns>-1:エラー 0:未処理 1:処理済み</returns>
    ''' <remarks></remarks>
    Public Function SchTasksDelete(Optional ByVal force As Boolean = True) As Integer

        ' The result is -1 for errors and exceptions, 0 when no task was found and nothing ran,
        ' and 1 when the task was deleted.
        SchTasksDelete = -1 '-1:エラー 0:未処理 1:処理済み

        Dim objProcess As Process = Nothing
        Try
            Dim psi As New System.Diagnostics.ProcessStartInfo
            Dim strBeforeFileName As String = ""
            Dim strResult As String = ""

            'タスク作成確認
            strResult = SchTasksQuery()

            '登録されていなければ
            If strResult.Equals("") Then
                Return 0 '未処理
            End If

            Call SetProcessInfo(psi)

            If C_TASKCYC_1HOUR.Equals(strResult) Then
                ' Deletes whichever task SchTasksQuery reported, so when both tasks exist only the
                ' 1-minute task is removed; /F skips the confirmation prompt.
                strBeforeFileName = C_TSKNAM_1HOUR
            Else
                strBeforeFileName = C_TSKNAM_1MIN
            End If

            'コマンドライン設定
            psi.Arguments = "/c SCHTASKS /DELETE /TN " & strBeforeFileName & " /F"
            objProcess = Process.Start(psi)
            'タスクが消えるのを待つ
            objProcess.WaitForExit()

            '結果判定
            If 0 = objProcess.ExitCode Then
                ' Recording the removed cycle lets a later SchTasksCreate call recreate the same
                ' task.
                gstrTaskCyc = strResult '消したタスクの種別を記録しておく

                If force Then
                    '起動中のプロセスを殺す
                    Dim myProcess As New Process
                    ' GetProcessesByName takes the name without ".exe", so this finds every
                    ' running DataLogging process. Each one is reopened by Id and killed;
                    ' exceptions from a process that has already exited are ignored, and both
                    ' Process objects are disposed.
                    Dim Procs() As Process = Process.GetProcessesByName(Path.GetFileNameWithoutExtension(C_ENAM_DATALOGGING))
                    For Each proc As Process In Procs
                        myProcess = Nothing
                        Try
                            myProcess = Process.GetProcessById(proc.Id)
                            myProcess.Kill()
                        Catch ex As ArgumentException
                            ' The process had already exited.
                        Catch ex As InvalidOperationException
                            ' The process had already exited.
                        Catch ex As System.ComponentModel.Win32Exception
                            ' The process was already terminating.
                        Finally
                            If Not IsNothing(myProcess) Then myProcess.Dispose()
                            proc.Dispose()
                        End Try
                    Next
                End If

                Return 1 '処理済み

            Else
                Return -1 'エラー

            End If

        Catch ex As Exception
            Return -1

        Finally
            If Not IsNothing(objProcess) Then
                'プロセス破棄
                objProcess.Close()
                objProcess.Dispose()
            End If

        End Try

    End Function

    ''' <summary>
    ''' プロセス実行の準備
    ''' </summary>
    ''' <param name="psi"></param>
    ''' <remarks></remarks>
    Private Sub SetProcessInfo(ByRef psi As System.Diagnostics.ProcessStartInfo)

        ' ComSpec gives the path of the command interpreter. UseShellExecute must be False for
        ' output redirection to work, and CreateNoWindow then keeps the console hidden.
        Try
            'コマンドプロンプト起動情報
            psi.FileName = Environment.GetEnvironmentVariable("ComSpec")
            psi.RedirectStandardInput = False
            psi.RedirectStandardOutput = True
            psi.UseShellExecute = False
            psi.CreateNoWindow = True


        Catch ex As System.Exception
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' コントロールに対する、文字列の幅を返す
    ''' </summary>
    ''' <param name="ctrl">対象コントロール</param>
    ''' <param name="text">文字列</param>
    ''' <returns>文字列の幅</returns>
    ''' <remarks></remarks>
    Public Function TextWidth(ByVal ctrl As Control, ByVal text As String) As Integer

        '描画先
        Dim g As Graphics = ctrl.CreateGraphics()
        '書式設定
        Dim sf As New StringFormat(StringFormatFlags.NoWrap Or StringFormatFlags.NoClip)
        'Graphicsオブジェクトからstringの幅を取得する
        Dim w As SizeF = g.MeasureString(text, _
                                         ctrl.Font, _
                                         ctrl.ClientSize.Width, _
                                         sf)
        'リソースを解放する
        sf.Dispose()
        g.Dispose()

        ' The text is measured in the control's font, with the control's client width as the
        ' layout width and NoWrap set, so it stays on one line. CInt rounds to the nearest integer
        ' and sends halves to the even neighbour, so 52.5 gives 52 and 52.6 gives 53.
        Return CInt(w.Width)
    End Function

End Module
