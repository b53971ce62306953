' Saves each run's per-point success or failure to a CSV file and reads the previous run's file
' back. Results for the current run are collected with AddResultItem, keyed by integer point ID.
' WriteLastResultFile stamps them with CollectionDate and writes a timestamp line, then one line
' per point in ID order. ReadLastResultFile reads the file named by C_FNAM_LASTRESULT in the
' application folder and validates the timestamp line and every data line. It fills the
' previous-run time and row list that GetLastResultTime, GetLastResultCnt and GetLastResultData
' expose. The state for writing (mResultItems, mCollectionDate) is kept apart from the state read
' back (mdtmLastExecTime, mslLastResult).
Imports System.IO
Imports System.Text
Imports System.Threading
Imports System.Globalization

'=========================================================
'2回目以降
'   項目1：前回実行日時
'   項目2～：各測定値(IDは1は含まず)
'
'=========================================================

Public Class ClsLastResult

#Region "定数定義"
    '----- 共通 -----
    Private Const C_FILE_ENCODING As String = "UTF-8" '前回実行情報ファイル文字エンコーディング

    Private Const C_DELIMETED As String = "," '区切り文字
    ''' <summary>
    ''' Seconds are always written as 00, so a stored time keeps only minute precision. The "/" in
    ''' the pattern becomes the current culture's date separator, which LastResultErrCheck1 accounts
    ''' for when parsing.
    ''' </summary>
    Private Const C_DATETIME_FORMAT As String = "yyyy/MM/dd HH:mm:00" '日時フォーマット

    Private Const C_FAILED_FLG_NOTFAILED As String = "0"    '正常フラグ
    Private Const C_FAILED_FLG_FAILED As String = "1"    '異常フラグ

#End Region

#Region "メンバ変数"
    Private mdtmLastExecTime As DateTime
    ''' <summary>
    ''' Rows from ReadLastResultFile: the first line after the timestamp has key 0. Each value is
    ''' that line split on commas.
    ''' </summary>
    Private mslLastResult As SortedList(Of Integer, String()) '1～

    Private mCollectionDate As DateTime
    ''' <summary>
    ''' Items for the next write, keyed by the integer value of PointID so the SortedList yields
    ''' them in ascending ID order.
    ''' </summary>
    Private mResultItems As SortedList(Of Integer, ClsResultItem)

    Public Property CollectionDate() As DateTime
        Get
            Return Me.mCollectionDate
        End Get
        Set(ByVal value As DateTime)
            Me.mCollectionDate = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Public Sub New()
        Me.mdtmLastExecTime = Nothing
        Me.mslLastResult = New SortedList(Of Integer, String())

        Me.mResultItems = New SortedList(Of Integer, ClsResultItem)
        Me.mResultItems.Clear()
        Me.mCollectionDate = Nothing
    End Sub

#Region "(API)結果保持処理"
    ''' <summary>
    ''' 指定された測定成否情報を追加します（収集日時は更新されません）。
    ''' </summary>
    ''' <param name="resultItem">取得測定成否情報</param>
    Public Sub AddResultItem(ByVal resultItem As ClsResultItem)
        Dim pointID As New Integer

        If Not resultItem Is Nothing Then
            ' An item whose PointID is not an integer is dropped without notice. One whose ID is
            ' already present replaces the earlier item, and Nothing is ignored.
            If Integer.TryParse(resultItem.PointID, pointID) Then
                If Me.mResultItems.ContainsKey(resultItem.PointID) Then
                    Me.mResultItems.Item(pointID) = resultItem
                Else
                    Me.mResultItems.Add(pointID, resultItem)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' 前回実行情報ファイルから情報を読み込みます
    ''' </summary>
    Public Function ReadLastResultFile() As Integer

        Dim srLast As StreamReader = Nothing
        Dim i As Integer = 0
        Try

            ' The file is read from the executable folder.
            Dim strFile As String = Path.Combine(My.Application.Info.DirectoryPath, C_FNAM_LASTRESULT)
            ' Returns 1 when the file is missing and 2 for any content or read error. It returns 0
            ' only when the timestamp line and every nonblank data line pass their checks.
            If Not System.IO.File.Exists(strFile) Then
                Return 1
            Else
                ' Rows from an earlier read are discarded. If a read fails, the list keeps the
                ' lines accepted before the failure, and mdtmLastExecTime may already hold the new
                ' time.
                Me.mslLastResult.Clear()
                i = 0
                Dim strItems() As String
                Dim dtmTime As DateTime

                srLast = New StreamReader(strFile, Encoding.GetEncoding(C_FILE_ENCODING))
                Do While srLast.EndOfStream = False
                    Dim strstrDataString As String = srLast.ReadLine

                    '空行はスキップ
                    If strstrDataString.Equals("") Then
                        ' A blank first line fails the read. Later blank lines are skipped without
                        ' advancing i, so they leave no gap in the row keys.
                        If 0 < i Then
                            Continue Do
                        Else
                            Return 2
                        End If
                    End If

                    strItems = Split(strstrDataString, C_DELIMETED)

                    ' Only the first field of the first line is taken as the date; any further
                    ' fields on that line are ignored.
                    If 0 >= i Then

                        '１行目の場合は日付のチェック        
                        If Me.LastResultErrCheck1(strItems(0), dtmTime) Then
                            'OK
                            Me.mdtmLastExecTime = dtmTime
                        Else
                            Return 2
                        End If
                    Else
                        '１行目以外の場合は中身をチェック
                        If Me.LastResultErrCheck2(strItems) Then
                            '--------------------------------------
                            '値を設定
                            '--------------------------------------
                            'OK
                            Me.mslLastResult.Add(i - 1, strItems)
                        Else
                            Return 2
                        End If
                    End If

                    ' Only accepted lines are counted, so the Add above stores the nth data line
                    ' under key n - 1. For example, the line after the timestamp goes under key 0.
                    i = i + 1
                Loop

            End If

        Catch oExcept As Exception
            ' A read error gives 2. Finally closes the reader both here and for each Return inside
            ' the Try.
            Return 2
        Finally
            If srLast IsNot Nothing Then srLast.Close()
        End Try

        ' A file with no lines never enters the loop and is reported as invalid here.
        If 1 > i Then
            Return 2
        End If

        Return 0

    End Function

    ''' <summary>
    ''' 前回実行情報ファイルから読み込んだ先頭行のチェックを行う
    ''' </summary>
    ''' <returns>
    ''' True：正常
    ''' False：異常
    ''' </returns>
    Private Function LastResultErrCheck1(ByVal strDataString As String, ByRef dtmTime As DateTime) As Boolean
        Dim lcid As Integer
        ' The check fails unless the value returned by gClsLanguage.GetLCID parses as hexadecimal.
        ' The date separator, however, comes from the current thread's culture.
        If Integer.TryParse(gClsLanguage.GetLCID, System.Globalization.NumberStyles.HexNumber, Nothing, lcid) = True Then

            ' 現在のスレッドのカルチャ情報を取得する
            Dim before_Thread As System.Threading.Thread
            Dim before_Culti As System.Globalization.CultureInfo

            before_Thread = System.Threading.Thread.CurrentThread
            before_Culti = before_Thread.CurrentCulture

            Dim culti As New System.Globalization.CultureInfo(before_Culti.LCID)

            Dim strDateSeparator As String = culti.DateTimeFormat.DateSeparator
            ' With Nothing as provider, TryParseExact uses the current culture, whose separator
            ' stands in for each "/" in the format. Replacing "/" in the input the same way lets a
            ' line written with "/" parse under a culture that uses ".". Text already written with
            ' "." has no "/" and is unchanged.
            If Not strDateSeparator.Equals("/") Then
                strDataString = strDataString.Replace("/", strDateSeparator)
            End If

            ' The exact pattern needs both the date and the time parts; a line holding only a date
            ' fails, and the read returns 2.
            If DateTime.TryParseExact(strDataString, "yyyy/MM/dd HH:mm:ss", Nothing, System.Globalization.DateTimeStyles.None, dtmTime) = False Then
                Return False
            End If

        Else
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' 前回実行情報ファイルから読み込んだ先頭行以外のチェックを行う
    ''' </summary>
    ''' <returns>
    ''' True：正常
    ''' False：異常
    ''' </returns>
    Private Function LastResultErrCheck2(ByVal strDataString() As String) As Boolean

        ' Only a line with fewer than four fields is rejected outright. Of the fields, only the
        ' flag in position 0 is checked, and it must be 0 or 1, as WriteLastResultFile writes it.
        If strDataString.Length < 4 Then Return False

        Dim bCnvRet As Boolean
        Dim intTmp As Integer = -1

        '測定成否
        bCnvRet = Integer.TryParse(strDataString(0), intTmp)
        If False = bCnvRet Then
            Return False
        End If
        If Not (0 = intTmp) And Not (1 = intTmp) Then
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' 前回実行日時を取得する
    ''' </summary>
    ''' <returns>
    ''' 前回実行日時
    ''' </returns>
    Public Function GetLastResultTime() As DateTime

        Dim dtmRet As DateTime

        dtmRet = mdtmLastExecTime

        Return dtmRet

    End Function

    ''' <summary>
    ''' 前回実行結果を取得する
    ''' </summary>
    ''' <returns>
    ''' 前回実行結果
    ''' </returns>
    Public Function GetLastResultData(ByVal intKey As Integer) As String()

        Dim strRet() As String
        Dim i As Integer

        ' Valid keys run from 0 to GetLastResultCnt - 1. An absent key gives IndexOfKey -1, and
        ' reading Values at -1 throws.
        i = mslLastResult.IndexOfKey(intKey)

        strRet = mslLastResult.Values(i)

        Return strRet

    End Function

    ''' <summary>
    ''' 前回実行結果の件数を取得する
    ''' </summary>
    ''' <returns>
    ''' 前回実行結果の件数
    ''' </returns>
    Public Function GetLastResultCnt() As Integer

        Dim intRet As Integer

        intRet = mslLastResult.Count
        Return intRet

    End Function

    ''' <summary>
    ''' 収集結果情報ファイルに現在の情報を出力します。(IDの順に書出し)
    ''' </summary>
    ''' <param name="strFilepath">出力対象ファイル名</param>
    Public Function WriteLastResultFile(ByVal strFilepath As String) As Integer

        Dim intRet As Integer = 0   '0:正常 2:ファイルパスが不正
        Dim srTable As StreamWriter = Nothing

        Try
            ' An unset CollectionDate (the DateTime default) is replaced by the current time and
            ' kept. Later writes then reuse that time until CollectionDate is set again.
            If DateTime.Compare(Nothing, Me.mCollectionDate) = 0 Then
                Me.mCollectionDate = DateTime.Now
            End If

            Dim strDirectory As String
            strDirectory = Path.GetDirectoryName(strFilepath)

            If Not MdlCommon.CheckExistFile(strDirectory) Then
                Directory.CreateDirectory(strDirectory)
            End If

            ' With append False, each call overwrites the file. It writes the timestamp line, then
            ' one line per item as flag, PointName, TermName, Result.
            srTable = New StreamWriter(strFilepath, False, Encoding.GetEncoding(C_FILE_ENCODING))
            '日時行を書き込む
            srTable.WriteLine(Me.mCollectionDate.ToString(C_DATETIME_FORMAT))
            'データ行を書き込む
            Dim resultItem As ClsResultItem
            Dim strTmp As String

            For Each resultItem In Me.mResultItems.Values

                '測定成否
                If resultItem.FailedState Then
                    strTmp = C_FAILED_FLG_FAILED
                Else
                    strTmp = C_FAILED_FLG_NOTFAILED
                End If
                'データ名、測定項目名、データ値
                strTmp = strTmp & C_DELIMETED & resultItem.PointName & C_DELIMETED & resultItem.TermName & C_DELIMETED & resultItem.Result

                srTable.WriteLine(strTmp)
            Next

            intRet = 0

        Catch ex As Exception
            ' Any exception, whether creating the folder, opening the file or writing, yields 2.
            intRet = 2 'ファイルパス異常
        Finally
            If srTable IsNot Nothing Then srTable.Close()
        End Try
        Return intRet

    End Function

#End Region

End Class
