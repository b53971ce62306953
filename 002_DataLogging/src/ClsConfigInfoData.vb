' Builds the terminal configuration in memory: serial communication settings, two limits, and a
' dictionary of terminals that each hold their points. The constructor replaces the shared
' gClsConfigInfo reader with a new instance and sets every setting to a built-in default. It then
' calls LoadData, which has that reader parse the file and, only if the read succeeds, overwrites
' the defaults and builds terminals and points from the reader's ID lists. Because the defaults
' come first, a failed read still leaves an object with default settings and an empty terminal
' dictionary. Callers read the results through the read-only properties, getTerminal and
' getTerminals.
Imports DataLogging.MdlCommon

''' <summary>
''' 端末情報
''' </summary>
''' <remarks></remarks>
Public Class ClsConfigInfoData

#Region "端末情報データ定数"
    'デフォルト値（通信設定）
    Private Const C_COMM_PORTNO_DEF As String = "1"                                  'デフォルト値：通信ポート番号
    ''' <summary>
    ''' Communication defaults are kept as text; this class only stores and returns them and never
    ''' parses or range-checks them.
    ''' </summary>
    Private Const C_COMM_BAUDRATE_DEF As String = "19200"                            'デフォルト値：通信速度
    Private Const C_COMM_STOPBIT_DEF As String = "1"                                 'デフォルト値：ストップビット
    Private Const C_COMM_PARITY_DEF As String = "2"                                  'デフォルト値：パリティー
    Private Const C_COMM_SENDWAIT_DEF As String = "50"                              'デフォルト値：送信待ち時間
    Private Const C_COMM_TIMEOUT_DEF As String = "1"                                 'デフォルト値：タイムアウト
    Private Const C_COMM_RETRY_DEF As String = "1"                                   'デフォルト値：リトライ回数

    'デフォルト値（制限値設定）
    Private Const C_MAXTERMINALS_DEF As Integer = 31                                 'デフォルト値：最大端末数
    ''' <summary>
    ''' MaxPoints reports 124 until LoadData replaces it with the value from the file; this class
    ''' does not compare the number of points added per terminal against it.
    ''' </summary>
    Private Const C_MAXPOINTS As Integer = 124                                       'デフォルト値：最大ポイント数

    '測定タイプ(瞬時値)
    Public Const C_MEASURETYPE_INSTANT_VALUE As Integer = 0

    '測定タイプ(推定値)
    Public Const C_MEASURETYPE_ESTIMATE_VALUE As Integer = 1

    '項目インデックス
    Private Enum E_POINT_ITEM_INDEX
        ''' <summary>
        ''' Positions of the fields in the list returned by data.GetTerminal(terminalKey, PointId),
        ''' from the name at 0 to the maximum count at 8. LoadData reads each field by these
        ''' indexes, so this order must match the order in which the reader fills that list.
        ''' </summary>
        E_ROW_NAME = 0              '項目名
        E_ROW_MEASURE_ITEMID        '計測項目ID
        E_ROW_REGISTER_ADDRESS      'レジスタアドレス
        E_ROW_REGISTER_LENGTH       'レジスタ長
        E_ROW_MEASURE_TYPE          '測定タイプ
        E_ROW_UNIT                  '単位
        E_ROW_MULTIPLIER            '乗数
        E_ROW_NUM_DECIMAL_PLACE     '小数点表示桁数
        E_ROW_MAXIMUM_COUNT_VALUE   '最大カウント値
        ''' <summary>
        ''' E_ROW_COUNT (9) is not a field but the minimum list length; LoadData fills a point's
        ''' fields only when the list has at least this many entries.
        ''' </summary>
        E_ROW_COUNT                 '項目数
    End Enum
#End Region

    ''' <summary>
    ''' Each setting field starts at the default set in the constructor and is overwritten only by a
    ''' successful LoadData.
    ''' </summary>
    Private mCommPortNo As String                                                    'シリアル. ポート
    Private mCommBaudrate As String                                                  '通信速度
    Private mCommStopBit As String                                                   'ストップビット
    Private mCommParity As String                                                    'パリティ
    Private mCommSendWait As String                                                 '送信待ち時間
    Private mCommTimeout As String                                                   'タイムアウト
    Private mCommRetry As String                                                     'リトライ回数
    ''' <summary>
    ''' Keyed by the terminal ID after LoadData has parsed it as an integer and turned it back into
    ''' text. A file key "007" is therefore stored under "7" and must be looked up as "7".
    ''' </summary>
    Private mTerminals As Dictionary(Of String, ClsTerminal)                         '端末コレクション(キー:端末ID.)
    Private mMaxTerminls As Integer                                                  '最大端末数
    Private mMaxPoints As Integer                                                    '最大ポイント数(デフォルトは124とし、後から変更可能)

    ''' <summary>
    ''' シリアルポート番号
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CommPortNo() As String
        Get
            Return mCommPortNo
        End Get
    End Property

    ''' <summary>
    ''' 通信速度
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CommBaudrate() As String
        Get
            Return mCommBaudrate
        End Get
    End Property

    ''' <summary>
    ''' ストップビット
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CommStopBit() As String
        Get
            Return mCommStopBit
        End Get
    End Property
    ''' <summary>
    ''' パリティビット
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CommParity() As String
        Get
            Return mCommParity
        End Get
    End Property

    ''' <summary>
    ''' Send wait defaults to "50"; after a successful load it returns the file's text unchanged,
    ''' like the other settings.
    ''' </summary>
    Public ReadOnly Property CommSendWait() As String
        Get
            Return mCommSendWait
        End Get
    End Property

    ''' <summary>
    ''' タイムアウト時間
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CommTimeout() As String
        Get
            Return mCommTimeout
        End Get
    End Property
    ''' <summary>
    ''' リトライ回数
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CommRetry() As String
        Get
            Return mCommRetry
        End Get
    End Property

    ''' <summary>
    ''' 最大端末数
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property MaxTerminls() As Integer
        Get
            ' Returns 31 unless the file supplied a value; addTerminal does not check the terminal
            ' count against it.
            Return mMaxTerminls
        End Get
    End Property

    ''' <summary>
    ''' 最大ポイント数
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property MaxPoints() As Integer
        Get
            Return mMaxPoints
        End Get
    End Property

    '*********************************************************************************
    '機能     : 初期化
    '引数     : strFilepath - ファイルパス
    '戻り値   : なし
    '機能説明 :
    '備考     : 
    '*********************************************************************************
    Public Sub New(ByVal strFilepath As String)
        '端末情報初期化
        gClsConfigInfo = New ClsConfigInfo

        ' Each instance gets its own dictionary, while the gClsConfigInfo reader set just above is
        ' shared and is replaced on every construction.
        mTerminals = New Dictionary(Of String, ClsTerminal)
        mTerminals.Clear()

        '通信設定
        mCommPortNo = C_COMM_PORTNO_DEF
        ' Defaults are assigned before LoadData so that they survive when the file cannot be read.
        mCommBaudrate = C_COMM_BAUDRATE_DEF
        mCommStopBit = C_COMM_STOPBIT_DEF
        mCommParity = C_COMM_PARITY_DEF
        mCommSendWait = C_COMM_SENDWAIT_DEF
        mCommTimeout = C_COMM_TIMEOUT_DEF
        mCommRetry = C_COMM_RETRY_DEF

        '制限値設定
        mMaxTerminls = C_MAXTERMINALS_DEF
        mMaxPoints = C_MAXPOINTS

        '情報をロード
        LoadData(strFilepath)

    End Sub

    '*********************************************************************************
    '機能     : 端末を追加する
    '引数     : term - [I/ ]端末
    '戻り値   : なし
    '機能説明 :
    '備考     : 
    '*********************************************************************************
    Private Sub addTerminal(ByVal term As ClsTerminal)
        ' A Nothing terminal is ignored rather than stored.
        If term Is Nothing Then
            Return
        End If

        '端末の追加
        If mTerminals.ContainsKey(term.TerminalID) Then
            ' An existing ID is overwritten. When two file keys parse to the same number, such as
            ' "1" and "01", the terminal loaded last is kept.
            mTerminals.Item(term.TerminalID) = term
        Else
            mTerminals.Add(term.TerminalID, term)
        End If

    End Sub

    '*********************************************************************************
    '機能     : 端末を取得する
    '引数     : strTermID - [I/ ]端末ID
    '戻り値   : 端末
    '機能説明 :
    '備考     : 
    '*********************************************************************************
    Public Function getTerminal(ByVal strTermID As String) As ClsTerminal

        ' Dictionary.ContainsKey throws ArgumentNullException for a Nothing ID, so callers must
        ' pass a real ID in the normalised form described for mTerminals.
        If mTerminals.ContainsKey(strTermID) Then
            ' Returns the stored instance itself, so changes a caller makes to it are seen by
            ' every later lookup.
            getTerminal = CType(mTerminals.Item(strTermID.ToString), ClsTerminal)
            Exit Function
        End If
        ' An unknown ID yields Nothing.
        getTerminal = Nothing
    End Function

    '*********************************************************************************
    '機能     : 端末を削除する
    '引数     : strTermID - [I/ ]端末ID
    '戻り値   : 削除した場合True
    '機能説明 :
    '備考     : 
    '*********************************************************************************
    Private Function removeTerminal(ByVal strTermID As String) As Boolean

        ' Returns False when the ID is absent, leaving the dictionary unchanged.
        If mTerminals.ContainsKey(strTermID) Then
            mTerminals.Remove(strTermID)
            Return True
        End If
        Return False

    End Function

    '*********************************************************************************
    '機能     : 端末取得する
    '引数     : なし
    '戻り値   : 端末コレクション
    '機能説明 :
    '備考     : 
    '*********************************************************************************
    Public Function getTerminals() As Dictionary(Of String, ClsTerminal)

        'コレクションを返す
        getTerminals = mTerminals

    End Function

    '*********************************************************************************
    '機能     : データのロード(config.xmlファイルを読み込む)(すべての端末を取得する)
    '引数     : strFilepath - ファイルパス
    '戻り値   : なし
    '機能説明 :
    '備考     : 
    '*********************************************************************************
    Private Sub LoadData(ByVal strFilepath As String)
        ' Reads through the shared gClsConfigInfo that the constructor has just created, so this
        ' call must come after that assignment.
        Dim data As ClsConfigInfo = gClsConfigInfo '読み込み中のデータ

        'ファイル読み取り
        If Not data.ReadFileData(strFilepath) Then Exit Sub

        '読み取り成功

        '読み込み中のファイルから情報を設定
        '通信設定
        mCommPortNo = data.CommPortNo
        ' Values are copied as text straight from the reader, with no validation.
        mCommBaudrate = data.CommBaudrate
        mCommStopBit = data.CommStopBit
        mCommParity = data.CommParity
        mCommSendWait = data.CommSendWait
        mCommTimeout = data.CommTimeout
        mCommRetry = data.CommRetry

        '制限値設定
        mMaxTerminls = data.MaxTerminals
        mMaxPoints = data.MaxPoints

        ' 端末情報
        Dim mTerminalIdList As ArrayList = data.GetTerminalIdList()
        ' termID holds the parsed number and is overwritten by each TryParse call.
        Dim termID As Integer
        Dim term As ClsTerminal
        Dim pointlist As ArrayList
        Dim point As ClsPoint
        Dim pointItemList As ArrayList

        ' 各端末単位
        For Each terminalKey As String In mTerminalIdList

            ' Keys that do not parse as an integer are skipped together with all their points.
            ' TryParse accepts leading and trailing spaces, so " 3" becomes terminal "3". Later
            ' reader queries still use the unparsed terminalKey.
            If Integer.TryParse(terminalKey, termID) Then
                ' 端末情報
                term = New ClsTerminal

                ' 端末ID
                term.TerminalID = termID.ToString

                ' 端末名
                term.Name = data.GetTerminal(terminalKey, "", "Name")
                ' スレーブアドレス
                term.SlaveAddress = data.GetTerminal(terminalKey, "", "SlaveAddress")
                ' 型番
                term.ModelCode = data.GetTerminal(terminalKey, "", "ModelCode")

                ' Point IDs are fetched with the original key, not the normalised terminal ID.
                pointlist = data.GetPointIdList(terminalKey)
                ' 各ポイント単位
                For Each PointId As String In pointlist
                    ' Nothing or empty point IDs are dropped.
                    If PointId IsNot Nothing AndAlso 0 < PointId.Length Then

                        ' ポイント情報
                        point = New ClsPoint

                        ' ポイントKey
                        point.PointID = PointId

                        ' ポイント情報取得
                        pointItemList = data.GetTerminal(terminalKey, PointId)

                        ' With fewer than nine entries the point is still added. Only its PointID
                        ' is set, and every other field keeps the empty default from ClsPoint's
                        ' constructor.
                        If E_POINT_ITEM_INDEX.E_ROW_COUNT <= pointItemList.Count Then
                            ' 名前
                            point.Name = pointItemList(CInt(E_POINT_ITEM_INDEX.E_ROW_NAME)).ToString
                            ' 計測項目ID
                            point.MeasureItemId = pointItemList(CInt(E_POINT_ITEM_INDEX.E_ROW_MEASURE_ITEMID)).ToString
                            'レジスタアドレス
                            point.RegisterAddress = pointItemList(CInt(E_POINT_ITEM_INDEX.E_ROW_REGISTER_ADDRESS)).ToString
                            ' レジスタ長
                            point.RegisterLength = pointItemList(CInt(E_POINT_ITEM_INDEX.E_ROW_REGISTER_LENGTH)).ToString
                            ' 測定タイプ
                            point.MeasureType = pointItemList(CInt(E_POINT_ITEM_INDEX.E_ROW_MEASURE_TYPE)).ToString
                            ' 単位
                            point.Unit = pointItemList(CInt(E_POINT_ITEM_INDEX.E_ROW_UNIT)).ToString
                            ' 乗数
                            point.Multiplier = pointItemList(CInt(E_POINT_ITEM_INDEX.E_ROW_MULTIPLIER)).ToString
                            ' 小数点表示桁数
                            point.NumDecimalPlace = pointItemList(CInt(E_POINT_ITEM_INDEX.E_ROW_NUM_DECIMAL_PLACE)).ToString
                            ' 最大カウント値
                            point.MaximumCountValue = pointItemList(CInt(E_POINT_ITEM_INDEX.E_ROW_MAXIMUM_COUNT_VALUE)).ToString
                        End If

                        ' ポイント追加
                        term.addPoint(point)
                    End If
                Next

                ' 端末追加
                addTerminal(term)
            End If

        Next

    End Sub
End Class
