' Builds a measurement report as an Excel workbook while a progress form stays on screen. When the
' form loads it starts a worker thread that reads one CSV log per day of the requested period,
' keeps the rows inside the period, places them on a fixed time grid and turns counting columns
' into per-interval differences. The worker leaves its status in mReportResult and then clears
' mThreadRunState. Timer1 polls that flag on the form's thread; once it drops, the timer writes
' the grid into the Data sheet of the master workbook, asks where to save it and reports any
' failure before closing. The result code and the prepared lists are fields shared between the two
' threads, and EndOfThread sets the result before it clears the flag.
Option Explicit On

Public Class FrmMakeReport
    'コンストラクタ定義
    Public Sub New(ByVal Type As Integer, ByVal DateInfo As Date, ByVal TimeInfo As Date, ByVal Span As Decimal, ByVal SpanUnit As Integer, ByVal FolderPath As String, ByVal FileName As String)
        InitializeComponent()
        ' Only stores the caller's settings here; no work starts until the Load event.
        Me.mType = Type
        Me.mDateInfo = DateInfo
        Me.mTimeInfo = TimeInfo
        Me.mSpan = Span
        Me.mSpanUnit = SpanUnit
        Me.mFolderPath = FolderPath
        Me.mFileName = FileName
    End Sub

    'ログデータファイル名（Fomrat指定）
    Private Const C_FILE_NAME_FORMAT_1MIN As String = "01M{0:yyMMdd}.csv"
    ''' <summary>
    ''' A day's log name is built from these patterns: a prefix, the day as two-digit year, month
    ''' and day, then .csv. Detailed reports read the one-minute pattern and the other report types
    ''' read the hourly one.
    ''' </summary>
    Private Const C_FILE_NAME_FORMAT_1HOUR As String = "H{0:yyMMdd}.csv"
    'エクセルブック名
    Private Const C_EXCEL_SHEET_NAME As String = "Data"
    ''' <summary>
    ''' Sheet layout: item names go on row 1 and data starts on row 2 at column 1, so the timestamp
    ''' sits in column 1 and measurement columns start at column 2.
    ''' </summary>
    Private Const C_EXCEL_SHEET_DATANAME_ROW_START As Integer = CInt(1)
    Private Const C_EXCEL_SHEET_DATANAME_COL_START As Integer = CInt(1)
    Private Const C_EXCEL_SHEET_DATA_ROW_START As Integer = CInt(2)
    Private Const C_EXCEL_SHEET_DATA_COL_START As Integer = CInt(1)

    '2007.12.12 レポート名設定変更対応 -Start-
    Private Const C_EXCEL_FILE_NAME_MONTHLY_INIT As String = "MonthlyReport.xls" 'mod 2010.02.19
    ''' <summary>
    ''' Default names offered in the save dialog, picked by report type in GetNewFilePath.
    ''' </summary>
    Private Const C_EXCEL_FILE_NAME_DAYLY_INIT As String = "DailyReport.xls" 'mod 2010.02.19
    Private Const C_EXCEL_FILE_NAME_DETAILED_INIT As String = "DetailedReport.xls"   '2009.07.15
    '2007.12.12 レポート名設定変更対応 -End-

    Public Enum E_MES_TYPE
        ''' <summary>
        ''' Value of a column's measurement-type header field; CalcReportData compares it with 1 to
        ''' pick counting columns, which get differenced, and treats every other value as an instant
        ''' reading.
        ''' </summary>
        E_NOWDATA = 0
        E_COUNTDATA = 1
    End Enum

    Public Enum E_REPORT_RESULT
        ''' <summary>
        ''' Status codes kept in mReportResult. The worker sets NODATA and FORMAT, and MakeExcelFile
        ''' sets NOEXCEL, MASTER and SAVE. ShowErrMsg shows a fixed message for the first three
        ''' failures and the Excel error text for the rest.
        ''' </summary>
        E_OK = 0
        E_ERR_NODATA = 1
        E_ERR_FORMAT = 2
        E_ERR_NOEXCEL = 3
        E_ERR_MASTER = 4
        E_ERR_SAVE = 5
    End Enum

    '################################################################################
    'レポート出力処理

    '呼び出し元から渡されるデータ
    Private mType As Integer
    ''' <summary>
    ''' Date part comes from mDateInfo and hour and minute from mTimeInfo. mSpan counts units of
    ''' mSpanUnit, and mType picks both the log folder and the grid step.
    ''' </summary>
    Private mDateInfo As Date
    Private mTimeInfo As Date
    Private mSpan As Decimal
    Private mSpanUnit As Integer
    Private mFolderPath As String 'フォルダパス
    Private mFileName As String 'ファイル名

    '計算結果
    Private mStartDate As Date
    ''' <summary>
    ''' mStartDate and mEndDate bound the report period, and both ends are inclusive. mExcelDataName
    ''' holds the header names, with index 0 for the timestamp column, and mExcelDataList holds the
    ''' finished grid rows. The worker fills these and the UI thread reads them only after
    ''' mThreadRunState turns False.
    ''' </summary>
    Private mEndDate As Date
    Private mExcelObj As ClsExcel
    Private mExcelDataName() As String
    Private mExcelDataList As New ArrayList

    'プログレスバー用フラグ
    Private mThreadRunState As Boolean '実行中フラグ
    ''' <summary>
    ''' The worker writes this before clearing mThreadRunState, so Timer_Tick reads a final value
    ''' once it sees the flag False.
    ''' </summary>
    Private mReportResult As Integer '計算結果 0:正常終了

    ''' <summary>
    ''' Error text copied from ClsExcel; ShowErrMsg uses it for the MASTER and SAVE results.
    ''' </summary>
    Private mRunTimeErrMsg As String

    ''' <summary>
    ''' The flag is set to True before the thread starts, so a Timer1 tick cannot see False before
    ''' the worker has finished. Any exception here is swallowed, and the form then stays open with
    ''' the flag still True.
    ''' </summary>
    Private Sub FrmMakeReport_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            'タイトルバー
            Me.ControlBox = False 'mod 2010.02.19
            ' gClsStrings.SetTranslationForm is passed the whole form.
            Call gClsStrings.SetTranslationForm(Me)

            'プログレスバー
            Me.prgBarStatus.Style = ProgressBarStyle.Marquee

            'スレッド開始
            Me.mThreadRunState = True
            ' The worker gets no arguments; it reads the fields set by the constructor and
            ' publishes its result through EndOfThread.
            Dim threadReport As New System.Threading.Thread(AddressOf Me.MakeReportThread)
            threadReport.Start()

        Catch ex As Exception

        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Runs the data pipeline in order: dates, file read, header parse, row split, period filter,
    ''' grid fill, counter differencing. Every early exit uses Exit Try, so the Finally block still
    ''' calls EndOfThread. An unexpected exception is reported as a format error.
    ''' </summary>
    Private Sub MakeReportThread()
        Dim strmsg As String
        Dim intResult As Integer = CInt(E_REPORT_RESULT.E_OK)

        Try
            '日付の初期化
            Call InitDateInfo()

            'データ取得
            Dim DataList As New ArrayList
            ' Returns one string per existing daily file, in date order. The Boolean result is not
            ' used; an empty list is what marks a missing period.
            Call GetReportData(DataList)
            If DataList.Count = 0 Then
                intResult = CInt(E_REPORT_RESULT.E_ERR_NODATA)
                Exit Try
            End If

            '############################################################
            'DataList → NewDataList
            '############################################################
            '結果配列
            Dim NewDataList As New ArrayList

            '項目が違う場合は、処理不能とする。
            strmsg = DataList(0).ToString
            ' The layout is taken from the first file only, and every later file is assumed to
            ' share the same header lines.
            Dim strline() As String = Split(strmsg, vbCrLf)

            Dim HeaderInfoDataTypeLine As Integer
            Dim HeaderInfoDataNameLine As Integer
            Dim HeaderInfoDataStartLine As Integer
            If GetHeaderInfo(strline(0), _
                             HeaderInfoDataTypeLine, _
                             HeaderInfoDataNameLine, _
                             HeaderInfoDataStartLine) = False Then
                intResult = CInt(E_REPORT_RESULT.E_ERR_FORMAT)
                Exit Try
            End If

            'Excel用データ名称取得
            Dim strDataType() As String = strline(HeaderInfoDataTypeLine).Split(CChar(Chr(44)))
            'データ項目数取得
            Me.mExcelDataName = (strline(HeaderInfoDataNameLine).Split(CChar(Chr(44))))
            ' Column 0 of the name line is the timestamp, so a line with four fields gives three
            ' measurement columns.
            Dim intMesNum As Integer = Me.mExcelDataName.Length - 1
            '測定種類
            Dim strMesType() As String = (strline(HeaderInfoDataNameLine + 1).Split(CChar(Chr(44))))
            'レート
            Dim strMesRate() As String = (strline(HeaderInfoDataNameLine + 2).Split(CChar(Chr(44))))
            '積算のMaxを入れる所。
            Dim Max() As String = (strline(HeaderInfoDataNameLine + 3).Split(CChar(Chr(44))))

            'DataListからデータを抽 出しTimeStampと共にArrayListに纏める。
            Dim i As Integer
            ' Rows from all files go into one flat list of comma-split arrays in file order. Each
            ' array keeps the timestamp text at index 0.
            For i = 0 To DataList.Count - 1
                '1行のデータ取得
                strmsg = DataList(i).ToString
                strline = Split(strmsg, vbCrLf)

                Dim arrData() As String
                Dim introw As Integer

                '各行の処理	(Nextは次のファイルの先頭行データがある為対応)
                For introw = HeaderInfoDataStartLine To strline.Length - 2
                    arrData = strline(introw).Split(CChar(Chr(44)))
                    NewDataList.Add(arrData)
                Next
            Next

            'データが無ければ終了
            If NewDataList.Count = 0 Then
                intResult = CInt(E_REPORT_RESULT.E_ERR_NODATA)
                Exit Try
            End If

            'NewDataList内のデータのうち、指定期間以外のログは削除し、重複は上書きする
            Dim SortList As New ArrayList
            ' Keeps only rows inside the period and lets a later row with the same time replace an
            ' earlier one. A timestamp that will not parse after an in-period row counts as a
            ' format error.
            If CheckTimestamp(NewDataList, SortList) = False Then
                intResult = CInt(E_REPORT_RESULT.E_ERR_FORMAT)
                Exit Try
            End If
            ' Builds one row per grid step from mStartDate to mEndDate. False here means no step
            ' matched any logged row, which is reported as no data.
            If FilterTimestamp(SortList, Me.mExcelDataList, intMesNum) = False Then
                intResult = CInt(E_REPORT_RESULT.E_ERR_NODATA)
                Exit Try
            End If
            ' A name line with only the timestamp column leaves nothing to report.
            If intMesNum = 0 Then
                intResult = CInt(E_REPORT_RESULT.E_ERR_FORMAT)
                Exit Try
            End If

            '計算後のデータを作成
            If CalcReportData(Me.mExcelDataList, intMesNum, strDataType, strMesType, strMesRate, Max) = False Then
                intResult = CInt(E_REPORT_RESULT.E_ERR_FORMAT)
                Exit Try
            End If

        Catch ex As Exception
            intResult = CInt(E_REPORT_RESULT.E_ERR_FORMAT)

        Finally
            '終了処理
            Call Me.EndOfThread(intResult)

        End Try
    End Sub

    ''' <summary>
    ''' Runs on the report thread, so it touches no control.
    ''' </summary>
    Private Sub InitDateInfo()
        ' Seconds are dropped, so the grid steps land on whole minutes. For example, a start at
        ' 08:30 with a span of 3 in day units ends three days later at 08:30. Any unit value other
        ' than month or day is taken as hours.
        Me.mStartDate = New Date(Me.mDateInfo.Year, Me.mDateInfo.Month, Me.mDateInfo.Day, Me.mTimeInfo.Hour, Me.mTimeInfo.Minute, 0)
        If Me.mSpanUnit = E_SPAN_UNIT.E_MONTH Then
            ' CInt rounds a fractional month count to the nearest whole number, so a span of 1.5
            ' months becomes 2.
            Me.mEndDate = Me.mStartDate.AddMonths(CInt(Me.mSpan))
        ElseIf Me.mSpanUnit = E_SPAN_UNIT.E_DAY Then
            Me.mEndDate = Me.mStartDate.AddDays(CDbl(Me.mSpan))
        Else
            Me.mEndDate = Me.mStartDate.AddHours(CDbl(Me.mSpan))
        End If
    End Sub

    Private Sub EndOfThread(ByRef intResult As Integer)
        Try
            ' The result is stored before the flag is cleared because Timer_Tick reads the result
            ' as soon as it sees the flag False.
            Me.mReportResult = intResult
            Me.mThreadRunState = False
        Catch ex As Exception

        Finally

        End Try
    End Sub

    '指定期間のデータ取得
    '戻り値：データあり true
    '   データなし false
    Private Function GetReportData(ByRef strDataList As ArrayList) As Boolean
        Try
            Dim FileExistFlg As Boolean = False

            ' The walk uses whole days and includes both the start day and the end day, so a
            ' period from the evening of one day to the morning of the next reads two files.
            Dim tmpSeaech As Date = New Date(Me.mStartDate.Year, Me.mStartDate.Month, Me.mStartDate.Day)

            Dim endseach As Date = New Date(Me.mEndDate.Year, Me.mEndDate.Month, Me.mEndDate.Day)

            'strDataListにデータを格納していく
            Do

                Dim FullFileName As String
                Dim strData As String = ""
                Dim pLogData As ClsMeasuringResult = New ClsMeasuringResult
                FullFileName = ""

                ' Detailed reports read one-minute logs; monthly and daily reports both read
                ' hourly logs. The LogData folder is taken from the executable folder.
                If Me.mType = E_REPORT_TYPE.E_DETAILED Then
                    'フルパスをFileExistsで検索
                    FullFileName = IO.Path.Combine(My.Application.Info.DirectoryPath, "LogData")
                    FullFileName = IO.Path.Combine(FullFileName, "1MIN")
                    FullFileName = IO.Path.Combine(FullFileName, String.Format(C_FILE_NAME_FORMAT_1MIN, tmpSeaech))
                Else
                    'フルパスをFileExistsで検索
                    FullFileName = IO.Path.Combine(My.Application.Info.DirectoryPath, "LogData")
                    FullFileName = IO.Path.Combine(FullFileName, "1HOUR")
                    FullFileName = IO.Path.Combine(FullFileName, String.Format(C_FILE_NAME_FORMAT_1HOUR, tmpSeaech))
                End If
                ' A missing day is skipped without error, so gaps in the logs only show up later
                ' as blank grid rows.
                If IO.File.Exists(FullFileName) Then
                    Call pLogData.ReadFile(FullFileName, strData)
                    strDataList.Add(strData)
                End If

                ' The equality test stops the loop after the end day has been handled.
                If tmpSeaech.Equals(endseach) Then Exit Do
                tmpSeaech = tmpSeaech.AddDays(1)

            Loop
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    'レポート一覧から抽出用項目データ初 行位置を取得
    '戻り値：true-取得成功 
    '   false-取得失敗
    Private Function GetHeaderInfo(ByRef strLine As String, _
                                   ByRef DataTypeLine As Integer, _
                                   ByRef DataNameLine As Integer, _
                                   ByRef DataStartLine As Integer) As Boolean

        ' Fields 2, 3 and 4 of the header line hold one-based line numbers. For a header whose
        ' fields 2 to 4 are 3, 4 and 9, the results are 2, 3 and 8. A header with fewer fields
        ' throws, and the catch returns False.
        Try
            '行データを分解
            Dim arrData() As String = strLine.Split(CChar(Chr(44)))
            'データ数を取得する
            If Integer.TryParse(arrData(2), DataTypeLine) = False Then
                Return False
            End If
            DataTypeLine = DataTypeLine - 1

            If Integer.TryParse(arrData(3), DataNameLine) = False Then
                Return False
            End If
            DataNameLine = DataNameLine - 1

            If Integer.TryParse(arrData(4), DataStartLine) = False Then
                Return False
            End If
            DataStartLine = DataStartLine - 1

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    'DataListのTimeStampの検証を行い、重複処理を行う。
    Private Function CheckTimestamp(ByVal Datalist As ArrayList, ByRef NewDataList As ArrayList) As Boolean
        Try
            ' Filter is True only while the last timestamp that parsed was inside the period. It
            ' does not change for rows before mStartDate and is cleared by rows after mEndDate, so
            ' a bad timestamp counts as an error only right after in-period data.
            Dim Result As Boolean = True
            Dim Filter As Boolean = False
            Dim i As Integer

            For i = 0 To Datalist.Count - 1

                Dim tmpData() As String = DirectCast(Datalist(i), String())
                Dim tmpTime As DateTime

                'TimeStampの取得
                If DateTime.TryParse(tmpData(0), tmpTime) = False Then
                    If Filter = True Then
                        'TimeStampの取得が出来なかった場合、 NewDataList内の並び替えは出来ない状態なので破棄する。
                        'TimeStampが複数回不正なフォマットで存在する場合は対象外
                        Result = False
                    End If
                Else
                    ' Rows earlier than the start are left out without changing Filter.
                    If DateTime.Compare(tmpTime, mStartDate) >= 0 Then
                        '開始時刻以降のTimeStamp
                        If DateTime.Compare(tmpTime, mEndDate) > 0 Then
                            '終了時刻以降なのでもはや必要なし
                            Filter = False
                        Else
                            '期間内のデータである。
                            Filter = True
                            Dim SearchPos As Integer
                            ' A duplicate time keeps its first position in the list but takes the
                            ' content of the later row, so the list follows first appearance and
                            ' is not sorted.
                            If SearchTimeStamp(NewDataList, tmpTime, SearchPos) = True Then
                                '重複データの場合は上書き
                                NewDataList(SearchPos) = Datalist(i)
                            Else
                                '末尾に追加
                                NewDataList.Add(Datalist(i))

                            End If
                        End If
                    End If
                End If
            Next
            Return Result
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Scans linearly and returns the first row whose column 0 parses to exactly the same instant.
    ''' Rows that do not parse are skipped, and Pos is left untouched when nothing matches. Each
    ''' call starts from the beginning, so callers that loop over it do work in proportion to both
    ''' list sizes.
    ''' </summary>
    Private Function SearchTimeStamp(ByVal SearchList As ArrayList, ByVal TimeStamp As DateTime, ByRef Pos As Integer) As Boolean
        '指定日付が含まれるか検索する関数
        Try
            Dim i As Integer
            If SearchList.Count > 0 Then
                For i = 0 To SearchList.Count - 1
                    Dim tmpData() As String = DirectCast(SearchList(i), String())
                    Dim tmpTime As DateTime
                    If DateTime.TryParse(tmpData(0), tmpTime) = False Then
                        'データが破損しているためcontinue
                        Continue For
                    Else
                        If DateTime.Compare(TimeStamp, tmpTime) = 0 Then
                            '一致するタイムスタンプが見つかった
                            Pos = i
                            Return True
                        End If
                    End If
                Next
            End If
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    '指定期間に対し、データの抜けが無いよう NewDatalistSortListデータを含めて整備する
    Private Function FilterTimestamp(ByVal Datalist As ArrayList, ByRef NewDataList As ArrayList, ByVal MesPointNum As Integer) As Boolean
        Try
            ' The function returns True only if at least one grid step found a logged row, so a
            ' period full of blank rows counts as no data.
            Dim Result As Boolean = False

            ' The grid starts exactly at mStartDate and includes mEndDate. A daily report starting
            ' at 00:00 with a span of 1 day therefore gives 25 hourly slots, the last one being
            ' 00:00 on the next day.
            Dim NewDate As New DateTime(mStartDate.Year, mStartDate.Month, mStartDate.Day, mStartDate.Hour, mStartDate.Minute, mStartDate.Second)

            Do While DateTime.Compare(NewDate, mEndDate) <= 0
                Dim SearchPos As Integer

                'TimeStampが記録されている場合データを流用
                If SearchTimeStamp(Datalist, NewDate, SearchPos) = True Then
                    ' The array is the same object held in the input list. Rewriting its column 0
                    ' replaces the logged text with this machine's default date format.
                    Dim NewLine As String() = DirectCast(Datalist(SearchPos), String())
                    'タイムスタンプをリフォーム
                    NewLine(0) = NewDate.ToString
                    NewDataList.Add(NewLine)
                    Result = True
                Else
                    'Null配列を作成
                    Dim NewLine(MesPointNum) As String
                    Dim i As Integer
                    For i = 0 To NewLine.Length - 1
                        NewLine(i) = ""
                    Next i
                    'タイムスタンプをリフォーム
                    NewLine(0) = NewDate.ToString
                    NewDataList.Add(NewLine)
                End If

                '積算なし、ロギング設定に従う。
                If Me.mType = E_REPORT_TYPE.E_MONTHLY Then
                    NewDate = NewDate.AddDays(1)
                ElseIf Me.mType = E_REPORT_TYPE.E_DAILY Then
                    NewDate = NewDate.AddHours(1)
                Else
                    NewDate = NewDate.AddMinutes(1)
                End If
            Loop
            Return Result
        Catch ex As Exception
            Return False
        End Try
    End Function

    '計算後のデータを作成
    Private Function CalcReportData(ByRef NewDatalist As ArrayList, ByVal MesPointNum As Integer, ByVal strDataType() As String, ByVal strMesType() As String, ByVal strMesRate() As String, ByVal strMesMaxVal() As String) As Boolean
        ' PrevData sits outside every loop, but it is only read after nextlineexistData has been
        ' set in the same column, so a value left from an earlier column is not used.
        Dim PrevData As Decimal '前レコードの積算値
        Try
            Dim ConvertedData As Decimal
            '積算値計算中の仮定値
            Dim Max(MesPointNum) As Decimal
            Dim RateArray(MesPointNum) As Decimal

            '1.データがない場合
            '最初の計算データに1つでもデータがあればOKなので、本当に全く無い場合のみエラーとする？

            Dim MesSum(MesPointNum) As Integer
            Dim MesMaxVal(MesPointNum) As Integer
            ' Validates each column's header values up front. Non-numeric types count as instant.
            ' A counting column needs a numeric rate and maximum, and every column's type text
            ' needs a dot followed by a digit count ending in a closing bracket.
            For i As Integer = 1 To MesPointNum
                If Integer.TryParse(strMesType(i), MesSum(i)) = False Then
                    MesSum(i) = 0
                End If
                '積算項目の場合
                If MesSum(i) = 1 And Decimal.TryParse(strMesRate(i), RateArray(i)) = False Then
                    Return False
                End If
                If MesSum(i) = 1 And Decimal.TryParse(strMesMaxVal(i), Max(i)) = False Then
                    Return False
                End If

                ' For type text such as "x.2]", the part after the dot up to the bracket gives 2,
                ' the number of decimal places kept. Text with no dot makes index 1 go out of
                ' range, and the catch returns False.
                Dim strDotName() As String = Split(strDataType(i), ".")
                Dim NumMojiName() As String = Split(strDotName(1), "]")
                If Integer.TryParse(NumMojiName(0), MesMaxVal(i)) = False Then
                    Return False
                End If
            Next

            '行毎ループ(2行ループ)
            For row As Integer = 1 To MesPointNum

                ' Reset for each column and set on the first readable value. After that, a blank
                ' current reading makes the difference run from the last readable reading in this
                ' column.
                Dim nextlineexistData As Boolean = False

                '列毎ループ
                'データ列 : data(0)タイムスタンプ  date(1)～有効データ 最終列＝項目数-1
                For i As Integer = 0 To NewDatalist.Count - 1 - 1
                    Dim line As String() = DirectCast(NewDatalist(i), String())
                    ' Row i is overwritten in place, but row i + 1 still holds its raw reading
                    ' when it is read here.
                    Dim Nextline As String() = DirectCast(NewDatalist(i + 1), String())
                    '1.積算項目の場合 指定項目の最初と最後のデータとメモリの合計値の差分

                    If MesSum(row) = CInt(E_MES_TYPE.E_COUNTDATA) Then

                        '今行データ(i)を10進数に変換
                        If Decimal.TryParse(line(row), ConvertedData) Then
                            '取得出来た場合はメモリーに保存
                            nextlineexistData = True
                            PrevData = CDec(ConvertedData)

                        End If
                        '次行データ(i+1)を10進数に変換
                        If Decimal.TryParse(Nextline(row), ConvertedData) = False Then
                            ' A blank or non-numeric next reading leaves this interval blank.
                            line(row) = ""
                        Else
                            Dim buf As Decimal '演算後
                            Dim buforginal As Decimal '次レコード

                            buforginal = CDec(ConvertedData)

                            If nextlineexistData = False Then
                                '次のデータがCSV-ファイルに記録されているが、それが無効なデータの場合
                                '次も無効である場合があるが、後のデータの検証は行わないため、ここで処理を切る
                                line(row) = ""
                            Else
                                '12.13	変換後は現在処理中のレコード(i)も変換後であるため、値の検証を行う必要が有る

                                If buforginal >= PrevData Then
                                    buf = buforginal - PrevData
                                Else
                                    ' When the counter has wrapped, the wrapped range (maximum +
                                    ' 1) × rate is added back. With maximum 9999, rate 0.1,
                                    ' previous 999.5 and next 0.3, the result is 0.3 + 1000 −
                                    ' 999.5 = 0.8.
                                    buf = buforginal + (Max(row) + 1) * RateArray(row) - PrevData '(1)
                                End If

                                Dim iDigit As Decimal '1.倍数 10^(3桁limit-整数桁数)
                                ' Cuts the result to the column's decimal places by truncating
                                ' toward zero. With 2 places, 1.2345 becomes 123.45, then 123,
                                ' then 1.23.
                                iDigit = CDec(System.Math.Pow(10, MesMaxVal(row))) '2010.01.23

                                buf = buf * iDigit '2010.01.23
                                buf = System.Math.Truncate(buf)
                                buf = buf / iDigit '2010.01.23

                                ' Each counting cell ends up holding the increase from its own
                                ' time to the next grid time.
                                line(row) = buf.ToString '小数点以下数字付きの数値としてstringに変換する（nFormatだと四捨五入してしまう）
                            End If
                        End If
                    Else
                        '積算ではない瞬時値項目の場合でも有効な10進数データになっているかチェック
                        If Decimal.TryParse(line(row), ConvertedData) = False Then
                            'データ種別に既定為値以外のデータがある場合、処理を行わず、データを空にする 
                            line(row) = ""
                        End If
                    End If
                Next i
            Next row

            Return True
        Catch ex As Exception
            Return False

        End Try
    End Function

    '####################################################
    'Excelファイルの作成
    Private Function MakeExcelFile(ByVal strDataName As String(), ByVal NewDataList As ArrayList) As Boolean

        ' Runs on the form's thread from Timer_Tick, which is also where the save dialog must be
        ' shown. Each failure stores a result code and the ClsExcel error text for ShowErrMsg, and
        ' Excel is always ended in Finally.
        Try
            'データ項目数取得
            Dim intMesNum As Integer = strDataName.Length - 1

            'Excel作成
            Me.mExcelObj = New ClsExcel
            Dim bRet As Boolean = Me.mExcelObj.StartExcel
            If bRet = False Then
                Me.mRunTimeErrMsg = Me.mExcelObj.GetRunTimeErrMsg
                Me.mReportResult = CInt(E_REPORT_RESULT.E_ERR_NOEXCEL)
                Return False
            End If

            'Excelブック（マスタファイル）のオープン
            Dim strFileFullName As String
            ' With no file name, Nothing is passed to OpenWorkbook instead of a combined path.
            If IsNothing(Me.mFileName) Then
                strFileFullName = Nothing
            Else
                strFileFullName = IO.Path.Combine(Me.mFolderPath, Me.mFileName)
            End If

            bRet = Me.mExcelObj.OpenWorkbook(strFileFullName)
            If bRet = False Then
                Me.mRunTimeErrMsg = Me.mExcelObj.GetRunTimeErrMsg
                Me.mReportResult = CInt(E_REPORT_RESULT.E_ERR_MASTER)
                Return False
            End If

            'シート名の取得
            Dim sheetNameList As New ArrayList
            bRet = Me.mExcelObj.getSheetNameList(sheetNameList)
            ' A workbook whose sheet list cannot be read or is empty is reported as a save error.
            If (bRet = False) Or (sheetNameList.Count = 0) Then
                Me.mRunTimeErrMsg = Me.mExcelObj.GetRunTimeErrMsg
                Me.mReportResult = CInt(E_REPORT_RESULT.E_ERR_SAVE)
                Return False
            End If

            'Sheet'Data'があるかを確認処理
            Dim intSheetIndex As Integer
            If Me.mExcelObj.GetSheetIndex(C_EXCEL_SHEET_NAME, intSheetIndex) = False Then
                '存在しない場合、新たに追加する
                bRet = Me.mExcelObj.SheetAdd(C_EXCEL_SHEET_NAME, sheetNameList.Item(0).ToString)
                If bRet = False Then
                    Me.mRunTimeErrMsg = Me.mExcelObj.GetRunTimeErrMsg
                    Me.mReportResult = CInt(E_REPORT_RESULT.E_ERR_SAVE)
                    Return False
                End If
            End If

            'データ項目名の書き込み
            For i As Integer = 1 To intMesNum
                ' Names go to row 1 from column 2 on. Column 1 of row 1 is left as the master has
                ' it.
                bRet = Me.mExcelObj.SetCellData(C_EXCEL_SHEET_NAME, 1, (1 + i), strDataName(i))
                If bRet = False Then
                    Me.mRunTimeErrMsg = Me.mExcelObj.GetRunTimeErrMsg
                    Me.mReportResult = CInt(E_REPORT_RESULT.E_ERR_SAVE)
                    Return False
                End If
            Next

            'データを書き込み用にReDime
            Dim MesPointString(NewDataList.Count - 2, intMesNum) As Object

            'DataListからデータを抽 Objectに変換
            For row As Integer = 0 To NewDataList.Count - 2
                Dim Strline() As String = DirectCast(NewDataList(row), String())
                For col As Integer = 0 To intMesNum
                    MesPointString(row, col) = Strline(col)
                Next
            Next

            'データをセルに書き込む
            bRet = Me.mExcelObj.SetRangeData _
                (C_EXCEL_SHEET_NAME, C_EXCEL_SHEET_DATA_ROW_START, C_EXCEL_SHEET_DATA_COL_START, _
                C_EXCEL_SHEET_DATA_ROW_START + NewDataList.Count - 2, C_EXCEL_SHEET_DATA_COL_START + intMesNum, _
                MesPointString)

            If bRet = False Then
                Me.mRunTimeErrMsg = Me.mExcelObj.GetRunTimeErrMsg
                Me.mReportResult = CInt(E_REPORT_RESULT.E_ERR_SAVE)
                Return False
            End If

            '名前を付けて保存（ただし「キャンセル」のときは処理を抜ける）
            Dim strFilePath As String = ""
            ' Cancelling the dialog skips the save and still returns True, so no error message
            ' follows.
            If Me.GetNewFilePath(strFilePath) = True Then
                bRet = Me.mExcelObj.SaveWorkbook(strFilePath)
                If bRet = False Then
                    Me.mRunTimeErrMsg = Me.mExcelObj.GetRunTimeErrMsg
                    Me.mReportResult = CInt(E_REPORT_RESULT.E_ERR_SAVE)
                    Return False
                End If
            End If

            Return True

        Catch ex As Exception
            Me.mRunTimeErrMsg = Me.mExcelObj.GetRunTimeErrMsg
            Me.mReportResult = CInt(E_REPORT_RESULT.E_ERR_SAVE)
            Return False

        Finally
            'Excel終了処理
            If IsNothing(Me.mExcelObj) = False Then
                Me.mExcelObj.TermExcel()
            End If

        End Try
    End Function

    '名前を付けてファイルを保存（ファイルの選択）
    Private Function GetNewFilePath(ByRef filepath As String) As Boolean
        Try
            ' The default name depends on the report type. Cancel returns False with an empty
            ' path, and the caller treats that as a choice not to save.
            Dim sfDialog As New SaveFileDialog

            sfDialog.Title = ""
            sfDialog.InitialDirectory = ""
            sfDialog.Filter = "*.xls|*.xls"
            If Me.mType = E_REPORT_TYPE.E_MONTHLY Then  '2009.07.15
                sfDialog.FileName = C_EXCEL_FILE_NAME_MONTHLY_INIT '2009.07.15
            ElseIf Me.mType = E_REPORT_TYPE.E_DAILY Then
                sfDialog.FileName = C_EXCEL_FILE_NAME_DAYLY_INIT   '2009.07.15
            Else
                sfDialog.FileName = C_EXCEL_FILE_NAME_DETAILED_INIT '2009.07.15
            End If
            sfDialog.AddExtension = True
            sfDialog.DefaultExt = "xls"
            sfDialog.RestoreDirectory = True

            If sfDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                filepath = sfDialog.FileName
                Return True

            Else
                filepath = ""
                Return False

            End If

        Catch ex As Exception
            Return False

        Finally

        End Try
    End Function

    Private Sub Timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Try
            ' Polls until the worker clears the flag. The timer is switched off first so later
            ' ticks cannot start a second Excel run.
            If Me.mThreadRunState = True Then
                Exit Sub
            End If

            Timer1.Enabled = False
            ' The progress form is hidden before the Excel work and the dialogs begin.
            Me.Visible = False

            If mReportResult = CInt(E_REPORT_RESULT.E_OK) Then
                ' MakeExcelFile may change mReportResult on failure, so ShowErrMsg must run after
                ' it to report the Excel error.
                Call MakeExcelFile(mExcelDataName, mExcelDataList)
            End If


            Call ShowErrMsg()

            Me.Close()

        Catch ex As Exception
            Me.Close()

        Finally

        End Try
    End Sub

    ''' <summary>
    ''' For MASTER and SAVE the message is the text captured from ClsExcel instead of a fixed
    ''' string.
    ''' </summary>
    Private Sub ShowErrMsg()
        Dim strmsg As String

        'タイトルバー
        Dim strtitle As String = gClsStrings.GetApplicationTitle
        If mReportResult = CInt(E_REPORT_RESULT.E_OK) Then
            Exit Sub
        ElseIf mReportResult = CInt(E_REPORT_RESULT.E_ERR_NODATA) Then
            'No data
            strmsg = gClsStrings.GetStrings("ID1102005")
        ElseIf mReportResult = CInt(E_REPORT_RESULT.E_ERR_FORMAT) Then
            'CSV Error
            strmsg = gClsStrings.GetStrings("ID1102006")
        ElseIf mReportResult = CInt(E_REPORT_RESULT.E_ERR_NOEXCEL) Then
            'make exl object error
            strmsg = gClsStrings.GetStrings("ID1102007")
        Else
            strmsg = mRunTimeErrMsg
        End If

        'メッセージボックス
        Windows.Forms.MessageBox.Show(strmsg, _
                                      strtitle, _
                                      Windows.Forms.MessageBoxButtons.OK, _
                                      Windows.Forms.MessageBoxIcon.Error)

    End Sub

    'Xm制御bar非表示用
    Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
        <System.Security.Permissions.SecurityPermissionAttribute(System.Security.Permissions.SecurityAction.Demand, _
                                                                 Flags:=System.Security.Permissions.SecurityPermissionFlag.UnmanagedCode)> _
        Get
            Dim cp As System.Windows.Forms.CreateParams = MyBase.CreateParams
            '閉じるボタンを無効にする
            Const CS_NOCLOSE As Integer = &H200
            ' Together with ControlBox False set in Load, this keeps the user from closing the
            ' form while the worker runs; the form closes itself from Timer_Tick.
            cp.ClassStyle = cp.ClassStyle Or CS_NOCLOSE
            Return cp
        End Get
    End Property

End Class
