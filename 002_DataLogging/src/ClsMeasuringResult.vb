' Appends one timestamped row of measurement values per call to a CSV logging file, first writing
' six header lines when the file does not exist yet. Values are gathered with AddMeasureData keyed
' by integer point ID. Header and data columns both follow that ascending ID order.
' MeasurementDate supplies each row's time, and ReadFile separately returns a whole file's text.
Imports System.IO
Imports System.Text

Public Class ClsMeasuringResult

#Region "定数定義"
    '----- 共通 -----
    Private Const C_FILE_ENCODING As String = "UTF-8" '計測データファイル文字エンコーディング

    Private Const C_DELIMETED As String = "," '区切り文字

    '----- 一行目 -----
    Private Const C_ROW_HEADER1 As String = "[LOGGING]" 'ヘッダー行目1
    '----- 二行目 -----
    Private Const C_ROW_HEADER2 As String = "DATETIME[YYYY/MM/DD hh:mm:ss]" 'ヘッダー行目2
    Private Const C_ROW2_HEADER2 As String = "DOUBLE[DEC.{0}]" 'ヘッダー行目2（各項目）
    '----- 三行目 -----
    Private Const C_ROW_HEADER3 As String = "TIME" 'ヘッダー行目3
    '----- 四行目 -----
    Private Const C_ROW_HEADER4 As String = "" 'ヘッダー行目4
    '　ヘッダー行目4には各項目の測定種別が入る
    '----- 五行目 -----
    Private Const C_ROW_HEADER5 As String = "" 'ヘッダー行目5
    '　ヘッダー行目5には各項目の倍数が入る
    '----- 六行目 -----
    Private Const C_ROW_HEADER6 As String = "" 'ヘッダー行目6
    '　ヘッダー行目6にはカウント値が入る

    Private Const C_DATETIME_FORMAT As String = "yyyy/MM/dd HH:mm:00" '日時フォーマット


    Private Const C_FILE_VERSION As Integer = 1 'ファイルバージョン
    Private Const C_DATATYPE_ROW As Integer = 2 'データタイプ行
    Private Const C_DATANAME_ROW As Integer = 3 'データ名行
    Private Const C_DATASTART_ROW As Integer = 7 'データ開始行

#End Region

#Region "メンバ変数"
    ''' <summary>
    ''' Keyed by the integer value of PointID, so the enumeration order sets the column order in
    ''' both header and data rows.
    ''' </summary>
    Private mMeasureDatas As SortedList(Of Integer, ClsMeasuringData)
    Private mMeasurementDate As DateTime
    Public Property MeasurementDate() As DateTime
        Get
            Return Me.mMeasurementDate
        End Get
        Set(ByVal value As DateTime)
            Me.mMeasurementDate = value
        End Set
    End Property
#End Region

    Public Sub New()
        mMeasureDatas = New SortedList(Of Integer, ClsMeasuringData)
        mMeasurementDate = Nothing
    End Sub

#Region "(API)計測データ保持処理"
    ''' <summary>
    ''' 計測データを追加します（計測日時は更新されません）
    ''' </summary>
    ''' <param name="data">計測データ</param>
    Public Sub AddMeasureData(ByVal data As ClsMeasuringData)
        Dim pointID As Integer
        If Not data Is Nothing Then
            ' A non-integer PointID is ignored, a repeated ID replaces the earlier data, and
            ' Nothing is ignored.
            If Integer.TryParse(data.PointID, pointID) Then
                If Me.mMeasureDatas.ContainsKey(pointID) Then
                    Me.mMeasureDatas.Item(pointID) = data
                Else
                    Me.mMeasureDatas.Add(pointID, data)
                End If
            End If
        End If
    End Sub

    Public Sub ReadFile(ByVal path As String, ByRef outdata As String)
        Dim sr As StreamReader = Nothing
        Try
            sr = New StreamReader(path, Encoding.GetEncoding(C_FILE_ENCODING))
            outdata = sr.ReadToEnd()
        Catch ex As Exception
            ' On failure, outdata is cleared before the exception is rethrown to the caller, and
            ' Finally still closes the reader.
            outdata = ""
            Throw ex
        Finally
            If Not sr Is Nothing Then
                sr.Close()
                sr.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' 計測データを指定されたファイルに出力します
    ''' </summary>
    ''' <param name="strFilename">出力対象のファイルパス</param>
    Public Function WriteFile(ByVal strFilename As String) As Integer
        Dim intRet As Integer = 0   '0:正常 2:ファイルパスが不正
        Dim srTable As StreamWriter = Nothing
        Try
            Dim bFirst As Boolean = False
            Dim strHeaderLogging As String = C_ROW_HEADER2
            Dim strHeaderTime As String = C_ROW_HEADER3
            Dim strHeaderType As String = ""
            Dim strHeaderMultiplier As String = ""
            Dim strHeaderCount As String = ""
            Dim strDatetime As String = ""

            ' An unset date becomes the current time and is stored. Repeated calls without setting
            ' MeasurementDate therefore stamp every row with the first call's time.
            If DateTime.Compare(Nothing, Me.mMeasurementDate) = 0 Then
                Me.mMeasurementDate = DateTime.Now
            End If

            strDatetime = Me.mMeasurementDate.ToString(C_DATETIME_FORMAT)

            Dim strDirectory As String
            strDirectory = Path.GetDirectoryName(strFilename)

            If Not MdlCommon.CheckExistFile(strDirectory) Then
                Directory.CreateDirectory(strDirectory)
            End If

            ' The header is written only for a new file, so its columns reflect the items held at
            ' that first write. Later rows line up with it only if the same point IDs are held
            ' each time.
            If Not File.Exists(strFilename) Then
                bFirst = True
            End If

            srTable = New StreamWriter(strFilename, True, Encoding.GetEncoding(C_FILE_ENCODING))
            srTable.NewLine = vbCrLf

            If bFirst Then
                'ヘッダー行を書き込む
                Dim measureData As ClsMeasuringData

                srTable.WriteLine("[LOGGING]," & C_FILE_VERSION & "," & C_DATATYPE_ROW & "," & C_DATANAME_ROW & "," & C_DATASTART_ROW)

                For Each measureData In Me.mMeasureDatas.Values

                    strHeaderLogging = strHeaderLogging & "," & String.Format(C_ROW2_HEADER2, measureData.NumDecimalPlace)
                    strHeaderTime = strHeaderTime & "," & measureData.Name
                    If 0 < measureData.Unit.Length Then
                        strHeaderTime = strHeaderTime & "[" & measureData.Unit & "]"
                    End If
                    ' The type, multiplier and count lines start empty and gain a leading comma
                    ' per item, which leaves their first column blank under the TIME column.
                    strHeaderType = strHeaderType & "," & measureData.MeasureType
                    strHeaderMultiplier = strHeaderMultiplier & "," & measureData.Multiplier

                    ' Only type "1" contributes a maximum count; every other type leaves an empty
                    ' cell so the columns stay aligned.
                    Select Case measureData.MeasureType
                        Case (1).ToString
                            strHeaderCount = strHeaderCount & "," & measureData.MaximumCountValue
                        Case Else
                            strHeaderCount = strHeaderCount & ","
                    End Select
                Next

                srTable.WriteLine(strHeaderLogging)
                srTable.WriteLine(strHeaderTime)
                srTable.WriteLine(strHeaderType)
                srTable.WriteLine(strHeaderMultiplier)
                srTable.WriteLine(strHeaderCount)

            End If

            'データ行を書き込む
            Dim data As ClsMeasuringData
            Dim decimalValue As Decimal
            Dim intType As Integer
            Dim intDecimal As Integer
            Dim Tmmp As Decimal
            For Each data In Me.mMeasureDatas.Values
                ' The comma is added even when the value below is skipped. An item with an
                ' unparsable type, decimal count or value thus leaves an empty cell and keeps
                ' later columns aligned.
                strDatetime = strDatetime & ","
                '値書き込み
                If Integer.TryParse(data.MeasureType, intType) _
                   And Integer.TryParse(data.NumDecimalPlace, intDecimal) _
                   And Decimal.TryParse(data.Value, decimalValue) Then
                    ' Type 0 uses Math.Round's default round-half-to-even; any other type
                    ' truncates toward zero at intDecimal places. With 2 places, 2.347 becomes
                    ' 2.35 for type 0 and 2.34 otherwise. 2.345 gives 2.34 either way, because the
                    ' tie rounds to the even digit.
                    If 0 = intType Then
                        Tmmp = System.Math.Round(decimalValue, intDecimal)
                    Else

                        ' Worked case with 2 places: 2.347 * 100 = 234.7, truncated to 234,
                        ' divided by 100 gives 2.34. Likewise -2.347 gives -2.34.
                        Tmmp = System.Math.Truncate(decimalValue * CDec(10 ^ intDecimal)) / CDec(10 ^ intDecimal)
                    End If
                    ' The "F" format pads to the decimal count, so 2.3 with 2 places is written as
                    ' 2.30.
                    strDatetime = strDatetime & Tmmp.ToString("F" & data.NumDecimalPlace.ToString)
                End If
            Next
            srTable.WriteLine(strDatetime)

            intRet = 0

        Catch ex As Exception
            ' Any failure, whether creating the folder, opening the file or writing, yields 2.
            intRet = 2 'ファイルパス異常
        Finally
            If srTable IsNot Nothing Then
                srTable.Close()
            End If
        End Try
        Return intRet
    End Function
#End Region

End Class
