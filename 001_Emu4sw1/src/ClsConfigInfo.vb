' Holds a configuration XML document in memory and gives access to its communication settings, its
' optional Environments limits, and a tree of Terminal entries that each contain Point entries.
' ReadFileData loads a file and runs CheckFileData. CheckFileData checks the required elements,
' then the Environments limits, then the communication values, and finally every terminal and
' point through ChkTerminals. If loading or checking fails, the in-memory document is replaced
' with default content. Reads and writes go through GetAttribute, SetAttribute, GetIdList and
' DeleteElement, which find a container by tag name or XPath and then scan its direct children by
' name. SetTerminal and SetPoint add, update or delete entries, and WriteFileData saves the
' current document.
Option Explicit On
Option Strict On

Imports System.Xml
Imports System.Text
Imports System.Globalization

'************************************************************************/
'/** @brief      ConfigInfoクラス
'/** @par        機能概要：設定ファイル(ConfigInfo.xml)の内容
'/** @par        備考：なし
'/***********************************************************************/
Public Class ClsConfigInfo
    Implements ICloneable

#Region " 定数定義 "
    '--- @定数 C_CONFIGINFO
    Public Const C_CONFIGINFO As String = "ConfigInfo"
    '--- @定数 C_COMMSETTINGS
    Public Const C_COMMSETTINGS As String = "CommSettings"
    '--- @定数 C_TERMINALS
    Public Const C_TERMINALS As String = "Terminals"
    '--- @定数 C_ENVIRONMENTS
    Public Const C_ENVIRONMENTS As String = "Environments"
    '--- @定数 C_ID
    Public Const C_ID As String = "id"

    '--- 通信設定タグ ---
    '--- @定数 C_COMMSETTINGS_COMMPORT
    Public Const C_COMMSETTINGS_COMMPORT As String = "CommPortNo"
    '--- @定数 C_COMMSETTINGS_COMMBAUDRATE
    Public Const C_COMMSETTINGS_COMMBAUDRATE As String = "CommBaudrate"
    '--- @定数 C_COMMSETTINGS_COMMSTOPBIT
    Public Const C_COMMSETTINGS_COMMSTOPBIT As String = "CommStopBit"
    '--- @定数 C_COMMSETTINGS_COMMPARITY
    Public Const C_COMMSETTINGS_COMMPARITY As String = "CommParity"
    '--- @定数 C_COMMSETTINGS_COMMSENDWAIT
    Public Const C_COMMSETTINGS_COMMSENDWAIT As String = "CommSendWait"
    '--- @定数 C_COMMSETTINGS_COMMTIMEOUT
    Public Const C_COMMSETTINGS_COMMTIMEOUT As String = "CommTimeout"
    '--- @定数 C_COMMSETTINGS_COMMRETRY
    Public Const C_COMMSETTINGS_COMMRETRY As String = "CommRetry"

    '--- RTU全体構成情報タグ ---
    '--- @定数 C_TERMINALS_TERMINAL
    Public Const C_TERMINALS_TERMINAL As String = "Terminal"
    '--- @定数 C_TERMINALS_TERMINAL_NAME
    Public Const C_TERMINALS_TERMINAL_NAME As String = "Name"
    '--- @定数 C_TERMINALS_TERMINAL_SLAVEADDRESS
    Public Const C_TERMINALS_TERMINAL_SLAVEADDRESS As String = "SlaveAddress"
    '--- @定数 C_TERMINALS_TERMINAL_MODELCODE
    Public Const C_TERMINALS_TERMINAL_MODELCODE As String = "ModelCode"
    '--- @定数 C_TERMINALS_TERMINAL_CIRCUITNUM
    Public Const C_TERMINALS_TERMINAL_CIRCUITNUM As String = "CircuitNum"
    '--- @定数 C_TERMINALS_POINTS
    Public Const C_TERMINALS_POINTS As String = "Points"
    '--- @定数 C_TERMINALS_POINT
    Public Const C_TERMINALS_POINT As String = "Point"
    '--- @定数 C_TERMINALS_POINT_NAME
    Public Const C_TERMINALS_POINT_NAME As String = "Name"
    '--- @定数 C_TERMINALS_POINT_MEASUREITEMID
    Public Const C_TERMINALS_POINT_MEASUREITEMID As String = "MeasureItemId"
    '--- @定数 C_TERMINALS_POINT_REGISTERADDRESS
    Public Const C_TERMINALS_POINT_REGISTERADDRESS As String = "RegisterAddress"
    '--- @定数 C_TERMINALS_POINT_REGISTERLENGTH
    Public Const C_TERMINALS_POINT_REGISTERLENGTH As String = "RegisterLength"
    '--- @定数 C_TERMINALS_POINT_MEASURETYPE
    Public Const C_TERMINALS_POINT_MEASURETYPE As String = "MeasureType"
    '--- @定数 C_TERMINALS_POINT_UNIT
    Public Const C_TERMINALS_POINT_UNIT As String = "Unit"
    '--- @定数 C_TERMINALS_POINT_MULTIPLIER
    Public Const C_TERMINALS_POINT_MULTIPLIER As String = "Multiplier"
    '--- @定数 C_TERMINALS_POINT_NUMDECIMALPLACE
    Public Const C_TERMINALS_POINT_NUMDECIMALPLACE As String = "NumDecimalPlace"
    '--- @定数 C_TERMINALS_POINT_MAXIMUMCOUNTVALUE
    Public Const C_TERMINALS_POINT_MAXIMUMCOUNTVALUE As String = "MaximumCountValue"
    '--- @定数 C_TERMINALS_POINT_CIRCUITNO
    Public Const C_TERMINALS_POINT_CIRCUITNO As String = "CircuitNo"


    Private Const C_MULTI_SLAVE_FIRST As String = "-1"
    Private Const C_MULTI_SLAVE_SECOND As String = "-2"
    Private Const C_MULTI_SLAVE_THIRD As String = "-3"

    '--- 環境設定タグ ---
    '--- @定数 C_ENVIRONMENTS_MAXTERMINALS
    Public Const C_ENVIRONMENTS_MAXTERMINALS As String = "MaxTerminals"
    '--- @定数 C_ENVIRONMENTS_MAXPOINTS
    Public Const C_ENVIRONMENTS_MAXPOINTS As String = "MaxPoints"
#End Region

#Region " ローカル定数定義 "
    '--- 通信ポート番号デフォルト値
    Private Const DEF_COMMPORTNO As Integer = 1
    '--- 通信ポートビットレートデフォルト値
    Private Const DEF_COMMBAUDRATE As Integer = 19200
    '--- 通信ポートストップビットデフォルト値
    Private Const DEF_COMMSTOPBIT As Integer = 1 '' C_STOPBITS_ONEBIT
    '--- 通信ポートパリティデフォルト値
    Private Const DEF_COMMPARITY As Integer = 2 '' C_EVENPARITY
    '--- 通信ポート間隔時間デフォルト値
    Private Const DEF_COMMSENDWAIT As Integer = 50
    '--- 通信ポートタイムアウトデフォルト値
    Private Const DEF_COMMTIMEOUT As Integer = 1
    '--- 通信ポートリトライ回数デフォルト値
    Private Const DEF_COMMRETRY As Integer = 1
    '--- 形式設定_最大端末数デフォルト値
    Private Const DEF_MAXTERMINALS As Integer = 31
    '--- 形式設定_最大点数デフォルト値
    Private Const DEF_MAXPOINTS As Integer = 124
#End Region

#Region " メンバー変数 "
    '--- 設定ファイル(ConfigInfo.xml)データ
    Private m_XmlConfigInfo As XmlDocument
#End Region

#Region " プロパティ "
    '***********************************************************************/
    '/** @brief      形式設定_最大端末数
    '/** @par        機能概要：最大端末数を取得する（読み込み専用）
    '/** @par        詳細説明：設定ファイル未設定（値がないなど）の場合、デフォルト値
    '/** @par        詳細説明：を返す。
    '/** @retval     最大端末数(1〜99)
    '/***********************************************************************/
    Public ReadOnly Property MaxTerminals() As Integer
        Get
            ' Reads the MaxTerminals child of the first Environments element. When that element or
            ' child is missing, or its text is not an integer, TryParse fails and DEF_MAXTERMINALS
            ' (31) is used. No range check happens here; the 1 to 99 range is enforced only by
            ' ChkMaxTerminals while a file is loaded. A document built by CreateDefaultConfigInfo
            ' has no Environments element, so it yields 31.
            Dim iResult As Integer
            If (Not (Integer.TryParse(Me.GetEnvironments(Me.C_ENVIRONMENTS_MAXTERMINALS), iResult))) Then
                iResult = DEF_MAXTERMINALS
            End If
            Return iResult
        End Get
    End Property
    '***********************************************************************/
    '/** @brief      形式設定_最大点数
    '/** @par        機能概要：最大点数を取得する（読み込み専用）
    '/** @par        詳細説明：設定ファイル未設定（値がないなど）の場合、デフォルト値
    '/** @par        詳細説明：を返す。
    '/** @retval     最大点数(1〜255)
    '/***********************************************************************/
    Public ReadOnly Property MaxPoints() As Integer
        Get
            ' Same lookup as MaxTerminals, for the MaxPoints child. It falls back to DEF_MAXPOINTS
            ' (124) when the value is absent or unparsable; for example, a value of abc returns
            ' 124. The 1 to 255 range is checked only by ChkMaxPoints during loading.
            Dim iResult As Integer
            If (Not (Integer.TryParse(Me.GetEnvironments(Me.C_ENVIRONMENTS_MAXPOINTS), iResult))) Then
                iResult = DEF_MAXPOINTS
            End If
            Return iResult
        End Get
    End Property
    '***********************************************************************/
    '/** @brief      通信設定_通信ポート番号
    '/** @par        機能概要：通信ポート番号の取得/設定を行う
    '/** @param      通信ポート番号（値の範囲：1〜256）
    '/** @retval     通信ポート番号
    '/***********************************************************************/
    Public Property CommPortNo() As String
        Get
            ' Returns the raw text of the CommPortNo child of the first CommSettings element, or
            ' an empty string when either is missing. The value is not parsed here, so callers get
            ' whatever text the document holds.
            Return Me.GetCommSettings(Me.C_COMMSETTINGS_COMMPORT)
        End Get
        Set(ByVal value As String)
            ' SetAttribute only overwrites the text of an existing CommPortNo child; when that
            ' element is missing nothing is added and no error is reported. The value is not
            ' validated, so an out-of-range port is rejected only by ChkCommPortNo on the next
            ' ReadFileData.
            Me.SetAttribute(Me.C_COMMSETTINGS, Me.C_COMMSETTINGS_COMMPORT, value)
        End Set
    End Property
    '***********************************************************************/
    '/** @brief      通信設定_通信ポートビットレート
    '/** @par        機能概要：通信ポートビットレートの取得/設定を行う
    '/** @param      通信ポートビットレート（値の範囲：2400,4800,9600,19200,38400）
    '/** @retval     通信ポートビットレート
    '/***********************************************************************/
    Public Property CommBaudrate() As String
        Get
            Return Me.GetCommSettings(Me.C_COMMSETTINGS_COMMBAUDRATE)
        End Get
        Set(ByVal value As String)
            Me.SetAttribute(Me.C_COMMSETTINGS, Me.C_COMMSETTINGS_COMMBAUDRATE, value)
        End Set
    End Property
    '***********************************************************************/
    '/** @brief      通信設定_通信ポートストップビット
    '/** @par        機能概要：通信ポートストップビットの取得/設定を行う
    '/** @param      通信ポートストップビット（値の範囲：1,2）
    '/** @retval     通信ポートストップビット
    '/***********************************************************************/
    Public Property CommStopBit() As String
        Get
            Return Me.GetCommSettings(Me.C_COMMSETTINGS_COMMSTOPBIT)
        End Get
        Set(ByVal value As String)
            Me.SetAttribute(Me.C_COMMSETTINGS, Me.C_COMMSETTINGS_COMMSTOPBIT, value)
        End Set
    End Property
    '***********************************************************************/
    '/** @brief      通信設定_通信ポートパリティ
    '/** @par        機能概要：通信ポートパリティの取得/設定を行う
    '/** @param      通信ポートパリティ（値の範囲：0(なし),1(奇数),2(偶数)）
    '/** @retval     通信ポートパリティ
    '/***********************************************************************/
    Public Property CommParity() As String
        Get
            Return Me.GetCommSettings(Me.C_COMMSETTINGS_COMMPARITY)
        End Get
        Set(ByVal value As String)
            Me.SetAttribute(Me.C_COMMSETTINGS, Me.C_COMMSETTINGS_COMMPARITY, value)
        End Set
    End Property
    '***********************************************************************/
    '/** @brief      通信設定_通信ポート間隔時間
    '/** @par        機能概要：通信ポート間隔時間の取得/設定を行う
    '/** @param      通信ポート間隔時間（値の範囲：50〜1000msec）
    '/** @retval     通信ポート間隔時間
    '/***********************************************************************/
    Public Property CommSendWait() As String
        Get
            Return Me.GetCommSettings(Me.C_COMMSETTINGS_COMMSENDWAIT)
        End Get
        Set(ByVal value As String)
            ' As with the other communication setters, any text is accepted. The DEF_COMMSENDWAIT
            ' to 1000 range applied by ChkCommSendWait is enforced only while a file is loaded.
            Me.SetAttribute(Me.C_COMMSETTINGS, Me.C_COMMSETTINGS_COMMSENDWAIT, value)
        End Set
    End Property
    '***********************************************************************/
    '/** @brief      通信設定_通信タイムアウト
    '/** @par        機能概要：通信タイムアウトの取得/設定を行う
    '/** @param      通信タイムアウト（値の範囲：1〜60sec）
    '/** @retval     通信タイムアウト
    '/***********************************************************************/
    Public Property CommTimeout() As String
        Get
            Return Me.GetCommSettings(Me.C_COMMSETTINGS_COMMTIMEOUT)
        End Get
        Set(ByVal value As String)
            Me.SetAttribute(Me.C_COMMSETTINGS, Me.C_COMMSETTINGS_COMMTIMEOUT, value)
        End Set
    End Property
    '***********************************************************************/
    '/** @brief      通信設定_通信リトライ回数
    '/** @par        機能概要：通信リトライ回数の取得/設定を行う
    '/** @param      通信リトライ回数（値の範囲：0〜3回）
    '/** @retval     通信リトライ回数
    '/***********************************************************************/
    Public Property CommRetry() As String
        Get
            Return Me.GetCommSettings(Me.C_COMMSETTINGS_COMMRETRY)
        End Get
        Set(ByVal value As String)
            Me.SetAttribute(Me.C_COMMSETTINGS, Me.C_COMMSETTINGS_COMMRETRY, value)
        End Set
    End Property
#End Region


#Region " コンストラクタ/デストラクタ "
    '***********************************************************************/
    '/** @brief      コンストラクタ
    '/** @par        機能概要：ConfigInfoクラスの初期化
    '/***********************************************************************/
    Public Sub New()

        Try
            ' The document starts empty. Until ReadFileData succeeds or falls back to defaults,
            ' lookups return empty strings and MaxTerminals and MaxPoints return their defaults.
            ' SetTerminal also cannot add a terminal yet, because no Terminals element exists.
            Me.m_XmlConfigInfo = New XmlDocument

        Catch ex As Exception

        End Try

    End Sub
#End Region

#Region "公開メソッド"
    '***********************************************************************/
    '/** @brief      ファイル読込
    '/** @par        機能概要：設定ファイル(ConfigInfo.xml)を読み込み
    '/** @par        メモリを確保する
    '/** @param[in]  strFname             ファイル名(フルパス)
    '/** @retval     True   設定ファイル(ConfigInfo.xml)をメモリに読み込まれた
    '/** @retval     False  設定ファイル(ConfigInfo.xml)はメモリに読み込まない
    '/***********************************************************************/
    Public Function ReadFileData(ByVal strFname As String) As Boolean
        ' Returns True only when the file both loads and passes CheckFileData. On False the
        ' document has already been replaced with the default content, so the object stays usable
        ' but the file's contents are discarded.
        Dim blResult As Boolean = False

        Try
            '----------------------------
            '--- 設定ファイルデータ確認 ---
            '----------------------------
            If (Not IsNothing(Me.m_XmlConfigInfo)) Then
                ' Load throws on a missing file or malformed XML. The Catch turns that into False,
                ' and the Finally block then builds the default document.
                Me.m_XmlConfigInfo.Load(strFname)
                blResult = Me.CheckFileData()

            End If

        Catch ex As Exception
            blResult = False

        Finally
            '--- 読み込めない場合、設定ファイル(ConfigInfo.xml)内容を作成
            If Not (blResult) Then

                ' Runs both for a failed check and for a thrown exception. CreateDefaultConfigInfo
                ' replaces the whole document through LoadXml, so no partially loaded content
                ' survives.
                If (Not (IsNothing(Me.m_XmlConfigInfo))) Then
                    Me.CreateDefaultConfigInfo()
                End If

            End If

        End Try

        ' The return value reports whether the file was accepted, not whether the object holds
        ' data: after a False return the object holds the defaults.
        Return blResult
    End Function
    '***********************************************************************/
    '/** @brief      ファイル書き込み
    '/** @par        機能概要：設定ファイル(ConfigInfo.xml)を書き込み
    '/** @param[in]  strFname             ファイル名(フルパス)
    '/** @param[out] exResult             設定ファイル(ConfigInfo.xml)を書き込み時、エラーが発生する
    '/** @retval     True   設定ファイル(ConfigInfo.xml)が書き込まれる
    '/** @retval     False  設定ファイル(ConfigInfo.xml)を書き込みする
    '/***********************************************************************/
    Public Function WriteFileData(ByVal strFname As String, _
                                       ByRef exResult As Exception) As Boolean
        ' Saves the current in-memory document as it is. No validation runs before writing, so
        ' values set through the property setters, SetTerminal or SetPoint are written unchecked.
        Dim blResult As Boolean = False

        Try
            '----------------------------
            '--- 設定ファイルデータ確認 ---
            '----------------------------
            If (Not (IsNothing(Me.m_XmlConfigInfo))) Then
                '-------------------------
                '--- 設定ファイル書き込み ---
                '--------------------------------------------------------------
                Me.m_XmlConfigInfo.Save(strFname)
                blResult = True

            End If

        Catch ex As Exception
            ' exResult is assigned only when Save throws. On success, or when the document is
            ' Nothing, it keeps whatever value the caller passed in, so callers should test the
            ' Boolean result first.
            exResult = ex

        Finally

        End Try

        Return blResult
    End Function
    '***********************************************************************/
    '/** @brief      構成端末idリスト取得
    '/** @par        機能概要：構成端末idリストを取得する
    '/** @retval     構成端末idの集合
    '/***********************************************************************/
    Public Function GetTerminalIdList() As ArrayList
        ' Uses XPath (iType 1), so the first Terminals element anywhere in the document is the
        ' container. Ids come back in document order. A Terminal child without an id attribute
        ' contributes an empty string, which keeps positions aligned with the Terminal elements.
        Dim strStartTag As String = "//Terminals"
        Return Me.GetIdList(strStartTag, Me.C_TERMINALS_TERMINAL, 1)

    End Function
    '***********************************************************************/
    '/** @brief      構成点id一覧取得
    '/** @par        機能概要：構成点id一覧を取得する
    '/** @param[in]  strTermId            取得したい点idリストの端末id
    '/** @retval     構成点id一覧
    '/***********************************************************************/
    Public Function GetPointIdList(ByVal strTermId As String) As ArrayList
        ' The terminal id is inserted directly into the XPath expression. An id containing a
        ' single quote makes the expression invalid; the exception is caught in GetIdList, which
        ' returns an empty list. An unknown terminal id also yields an empty list, because no
        ' Points container matches.
        Dim strStartTag As String = "//Terminals/Terminal[@id='" & strTermId & "']/Points"
        Return Me.GetIdList(strStartTag, Me.C_TERMINALS_POINT, 1)

    End Function
    '***********************************************************************/
    '/** @brief      通信設定一覧取得
    '/** @par        機能概要：通信設定一覧を取得する
    '/** @retval     通信設定一覧
    '***********************************************************************/
    Public Function GetCommSettings() As ArrayList
        ' The seven values are added in a fixed order: port, baud rate, stop bit, parity, send
        ' wait, timeout, retry. ChkCommSettings reads them back by index 0 to 6, so this order
        ' must stay in step with it. A missing child gives an empty string rather than a shorter
        ' list.
        Dim ArLstResult As New ArrayList

        ArLstResult.Clear()
        Try

            '--- 1. 通信ポート番号を取得する ---
            ArLstResult.Add(Me.GetAttribute(Me.C_COMMSETTINGS, Me.C_COMMSETTINGS_COMMPORT))
            '--- 2. 通信ポートビットレートを取得する ---
            ArLstResult.Add(Me.GetAttribute(Me.C_COMMSETTINGS, Me.C_COMMSETTINGS_COMMBAUDRATE))
            '--- 3. 通信ポートストップビットを取得する ---
            ArLstResult.Add(Me.GetAttribute(Me.C_COMMSETTINGS, Me.C_COMMSETTINGS_COMMSTOPBIT))
            '--- 4. 通信ポートパリティを取得する ---
            ArLstResult.Add(Me.GetAttribute(Me.C_COMMSETTINGS, Me.C_COMMSETTINGS_COMMPARITY))
            '--- 5. 通信ポート間隔時間を取得する ---
            ArLstResult.Add(Me.GetAttribute(Me.C_COMMSETTINGS, Me.C_COMMSETTINGS_COMMSENDWAIT))
            '--- 6. 通信タイムアウトを取得する ---
            ArLstResult.Add(Me.GetAttribute(Me.C_COMMSETTINGS, Me.C_COMMSETTINGS_COMMTIMEOUT))
            '--- 7. 通信リトライ回数を取得する ---
            ArLstResult.Add(Me.GetAttribute(Me.C_COMMSETTINGS, Me.C_COMMSETTINGS_COMMRETRY))

        Catch ex As Exception
            ' GetAttribute catches its own exceptions, so this Catch is reached only by failures
            ' outside it. The caller then gets an empty list and must handle that before indexing
            ' by position.
            ArLstResult.Clear()

        Finally

        End Try

        Return ArLstResult
    End Function
    '***********************************************************************/
    '/** @brief      端末定義情報一覧取得
    '/** @par        機能概要：端末定義情報一覧を取得する
    '/** @param[in]  strTermId            取得した端末id（デフォルト値はnull）
    '/** @param[in]  strPointId           取得した点id（デフォルト値はnull）
    '/** @retval     端末定義情報一覧
    '***********************************************************************/
    Public Function GetTerminal(ByVal strTermId As String, _
                                     ByVal strPointId As String) As ArrayList
        ' The id combination selects the shape of the result. A terminal id with an empty point id
        ' gives four values (Name, SlaveAddress, ModelCode, CircuitNum), and both ids give the ten
        ' point values read below. An empty terminal id gives an empty list, and a Nothing
        ' argument throws inside the Try, which also gives an empty list. An id that matches no
        ' element still gives four or ten empty strings, because GetAttribute returns an empty
        ' string for a missing path.
        Dim ArLstResult As New ArrayList

        ArLstResult.Clear()
        Try
            '---------------------------------
            '--- 1. パラメータを判断して、取得する ---
            '-------------------------------------------------------------------------------
            If Not (strTermId.Equals("")) And (strPointId.Equals("")) Then
                '----------------------------------
                '--- 端末定義情報一覧を取得する ---
                '----------------------------------
                '--- パスを宣言する
                Dim strBasePath As String = "//Terminal[@id='" & strTermId & "']"
                '--- 1. 機器名を取得する
                ArLstResult.Add(Me.GetAttribute(strBasePath, Me.C_TERMINALS_TERMINAL_NAME, 1))
                '--- 2. スレーブアドレスを取得する
                ArLstResult.Add(Me.GetAttribute(strBasePath, Me.C_TERMINALS_TERMINAL_SLAVEADDRESS, 1))
                '--- 3. 機種コードを取得する
                ArLstResult.Add(Me.GetAttribute(strBasePath, Me.C_TERMINALS_TERMINAL_MODELCODE, 1))
                '--- 4. 回路数を取得する。
                ArLstResult.Add(Me.GetAttribute(strBasePath, Me.C_TERMINALS_TERMINAL_CIRCUITNUM, 1))


            ElseIf Not (strTermId.Equals("")) And Not (strPointId.Equals("")) Then
                '----------------------------------
                '--- 構成点一覧を取得する ---
                '----------------------------------
                '--- パスを宣言する
                Dim strBasePath As String
                ' The path starts with //Terminal, so it matches a Terminal element at any depth,
                ' and GetAttribute uses only the first match. Positions 0 to 9 of the result
                ' follow the ten reads below. ChkTerminals relies on index 1 for the measure item
                ' id, 3 for register length, 4 for measure type, 8 for the maximum count and 9 for
                ' the circuit.
                strBasePath = "//Terminal[@id='" & strTermId & "']/Points/Point[@id='" & strPointId & "']"

                '--- 1. 点名を取得する
                ArLstResult.Add(Me.GetAttribute(strBasePath, Me.C_TERMINALS_POINT_NAME, 1))
                '--- 2. 計測項目IDを取得する
                ArLstResult.Add(Me.GetAttribute(strBasePath, Me.C_TERMINALS_POINT_MEASUREITEMID, 1))
                '--- 3. レジスタアドレスを取得する
                ArLstResult.Add(Me.GetAttribute(strBasePath, Me.C_TERMINALS_POINT_REGISTERADDRESS, 1))
                '--- 4. レジスタ長を取得する
                ArLstResult.Add(Me.GetAttribute(strBasePath, Me.C_TERMINALS_POINT_REGISTERLENGTH, 1))
                '--- 5. 計測種別を取得する
                ArLstResult.Add(Me.GetAttribute(strBasePath, Me.C_TERMINALS_POINT_MEASURETYPE, 1))
                '--- 6. 単位を取得する
                ArLstResult.Add(Me.GetAttribute(strBasePath, Me.C_TERMINALS_POINT_UNIT, 1))
                '--- 7. 倍率を取得する
                ArLstResult.Add(Me.GetAttribute(strBasePath, Me.C_TERMINALS_POINT_MULTIPLIER, 1))
                '--- 8. 小数点以下桁数を取得する
                ArLstResult.Add(Me.GetAttribute(strBasePath, Me.C_TERMINALS_POINT_NUMDECIMALPLACE, 1))
                '--- 9. 積算計測最大カウント値を取得する
                ArLstResult.Add(Me.GetAttribute(strBasePath, Me.C_TERMINALS_POINT_MAXIMUMCOUNTVALUE, 1))
                '--- 10. 回路を取得する
                ArLstResult.Add(Me.GetAttribute(strBasePath, Me.C_TERMINALS_POINT_CIRCUITNO, 1))
            End If

        Catch ex As Exception
            ' Reached only on an exception outside GetAttribute, for example a Nothing id.
            ' Clearing the list means callers do not receive a partially filled one.
            ArLstResult.Clear()

        Finally

        End Try

        Return ArLstResult
    End Function
    '***********************************************************************/
    '/** @brief      通信設定についてのデータ取得 データ型String
    '/** @par        機能概要：通信設定についてのデータを取得する
    '/** @param[in]  strElement           取得したい要素
    '/** @retval     通信設定についてのデータ
    '***********************************************************************/
    Public Function GetCommSettings(ByVal strElement As String) As String
        ' Looks up strElement as a direct child of the first CommSettings element, by tag name. An
        ' unknown element name gives an empty string, and so does Nothing.
        If Not IsNothing(strElement) Then
            Return Me.GetAttribute(Me.C_COMMSETTINGS, strElement)
        End If
        Return ""

    End Function
    '***********************************************************************/
    '/** @brief      端末定義情報についてのデータ取得 データ型String
    '/** @par        機能概要：端末定義情報のデータを取得する
    '/** @param[in]  strTermId            取得した端末id
    '/** @param[in]  strPointId           取得した点id（デフォルト値はnull）
    '/** @param[in]  strElement           取得したい要素
    '/** @retval     端末定義情報についてのデータ
    '***********************************************************************/
    Public Function GetTerminal(ByVal strTermId As String, _
                                     ByVal strPointId As String, _
                                     ByVal strElement As String) As String
        ' Single-value counterpart of the list overload. The same id rules pick a terminal path or
        ' a point path, and strElement names the child whose text is returned. The result is an
        ' empty string when the terminal id is empty, when the element is missing, or on an
        ' exception such as a Nothing id.
        Dim strResult As String = ""

        Try
            '---------------------------------
            '--- 1. パラメータを判断して、取得する ---
            '-------------------------------------------------------------------------------
            If Not (strTermId.Equals("")) And (strPointId.Equals("")) Then
                '----------------------------------
                '--- 端末定義情報一覧を取得する ---
                '----------------------------------
                '--- パスを宣言する
                Dim strBasePath As String = "//Terminal[@id='" & strTermId & "']"

                Return Me.GetAttribute(strBasePath, strElement, 1)

            ElseIf Not (strTermId.Equals("")) And Not (strPointId.Equals("")) Then
                '----------------------------------
                '--- 構成点一覧を取得する ---
                '----------------------------------
                '--- パスを宣言する
                Dim strBasePath As String
                strBasePath = "//Terminal[@id='" & strTermId & "']/Points/Point[@id='" & strPointId & "']"

                Return Me.GetAttribute(strBasePath, strElement, 1)

            End If

        Catch ex As Exception
            '--- 2. 戻り値を空 を設定する
            strResult = ""

        Finally

        End Try

        ' Reached when neither branch applies, such as an empty terminal id, or after the Catch.
        Return strResult
    End Function
    '***********************************************************************/
    '/** @brief      形式設定についてのデータ取得 データ型String
    '/** @par        機能概要：形式設定についてのデータを取得する
    '/** @param[in]  strElement           取得したい要素
    '/** @retval     形式設定についてのデータ
    '***********************************************************************/
    Public Function GetEnvironments(ByVal strElement As String) As String
        ' Reads a child of the first Environments element. Because that section is optional, a
        ' missing section yields an empty string, which MaxTerminals and MaxPoints turn into their
        ' defaults.
        If Not IsNothing(strElement) Then
            Return Me.GetAttribute(Me.C_ENVIRONMENTS, strElement)
        End If
        Return ""

    End Function
    '***********************************************************************/
    '/** @brief      端末定義情報一覧設定
    '/** @par        機能概要：端末定義情報一覧を設定する
    '/** @param[in]  strId                機器id
    '/** @param[in]  strNmae              機器名
    '/** @param[in]  strSlaveAdd          スレーブアドレス
    '/** @param[in]  strModelCode         機種コード
    '/** @retval     True:  端末定義情報一覧を正常に設定できた
    '/** @retval     False: 端末定義情報一覧を設定できない
    '***********************************************************************/
    Public Function SetTerminal(ByVal strId As String, _
                                        ByVal strNmae As String, _
                                        ByVal strSlaveAdd As String, _
                                        ByVal strModelCode As String) As Boolean

        ' ChkTerminalIdList decides the mode. An existing id is deleted when all three values are
        ' empty and updated otherwise. An unknown id is added only when all three values are
        ' non-empty; any other unknown-id case leaves the document unchanged and returns True.
        ' blResult starts True so that the update chain can run, and each step there runs only if
        ' the previous one succeeded.
        Dim blResult As Boolean = True
        Try

            '------------------------------------------
            '--- パスを定義 ---
            '--------------------------------------------------
            Dim strPath As String
            ' The XPath matches a Terminal with exactly this id anywhere in the document. The
            ' suffixed entries strId-1 to strId-3 are separate Terminal elements with their own
            ' ids and are handled explicitly below.
            strPath = "//Terminal[@id='" & strId & "']"

            Dim XmlNodeListTerminals As XmlNodeList = Nothing
            XmlNodeListTerminals = Nothing

            '--- 構成端末ist中の要素内容がないの場合
            If Me.ChkTerminalIdList(strId) Then
                '--- 機器名、スレーブアドレス、機種コードの三つ項目内容が共に無しに設定していれば
                If strNmae.Equals("") And strSlaveAdd.Equals("") And strModelCode.Equals("") Then

                    '----------------------------------------------------
                    '--- i. 端末定義情報を削除する ---
                    '------------------------------------------
                    blResult = Me.DeleteElement(C_TERMINALS, C_TERMINALS_TERMINAL, strId)

                    '--- ii. 枝番(-1〜-3)付きの端末定義情報を削除する ---
                    For iSub As Integer = 1 To 3
                        ' Removes the suffixed siblings, for example ids 5-1, 5-2 and 5-3 when
                        ' strId is 5. blResult keeps only the last DeleteElement result.
                        ' DeleteElement returns True when nothing matched, so absent suffixed
                        ' entries do not make the call fail.
                        blResult = Me.DeleteElement(C_TERMINALS, C_TERMINALS_TERMINAL, strId & "-" & iSub.ToString)
                    Next iSub

                    '--- 要素内容がある場合
                Else
                    '--- 1. 要素内容を取得する
                    Dim strOldModelCode As String = Me.GetAttribute(strPath, C_TERMINALS_TERMINAL_MODELCODE, 1)

                    ' strOldModelCode is read before the ModelCode child is overwritten, which
                    ' lets the comparison below detect a model change. SetAttribute does not
                    ' create missing children: a Terminal without SlaveAddress stays without it,
                    ' and the step still returns True.
                    If (blResult) Then
                        '--- 2. 機器名を設定する
                        blResult = Me.SetAttribute(strPath, _
                                                            "Name", _
                                                            strNmae, 1)
                    End If

                    If (blResult) Then
                        '--- 3. スレーブアドレスを設定する---
                        blResult = Me.SetAttribute(strPath, _
                                                            Me.C_TERMINALS_TERMINAL_SLAVEADDRESS, _
                                                            strSlaveAdd, 1)
                    End If

                    If (blResult) Then
                        '--- 4. 機種コードを設定する ---
                        blResult = Me.SetAttribute(strPath, _
                                                            Me.C_TERMINALS_TERMINAL_MODELCODE, _
                                                            strModelCode, 1)
                    End If

                    '--------------------------------
                    '--- 構成点情報をを削除する ---
                    '--------------------------------
                    If (blResult) _
                        AndAlso (0 <> String.Compare(strOldModelCode, strModelCode)) Then

                        ' Runs only when the model code changed. String.Compare is case-sensitive
                        ' here, so 00ab and 00AB count as different. Each existing point is
                        ' removed by calling SetPoint with an empty name and measure item id,
                        ' which takes its delete branch. The id list is taken once up front, so
                        ' removing points does not disturb the loop, and the individual results in
                        ' blTermRslt are not checked.
                        Dim strPoints As ArrayList = Me.GetPointIdList(strId)
                        For i As Integer = 0 To strPoints.Count - 1
                            Dim blTermRslt As Boolean = False
                            '--- 構成点情報を削除する
                            blTermRslt = Me.SetPoint(strId, _
                                                                         CType(strPoints.Item(i), String), _
                                                                         "", "", "", "", "", "", "", "", "", "")
                        Next i

                        '--- 枝番(-1〜-3)付きの端末定義情報を削除する
                        For iSub As Integer = 1 To 3
                            blResult = Me.DeleteElement(C_TERMINALS, C_TERMINALS_TERMINAL, strId & "-" & iSub.ToString)
                        Next iSub
                    End If


                End If

                '------------------------------------------
                '--- 構成端末ist中の要素内容がある場合 ---
                '------------------------------------------
            Else
                '------------------------------------------
                '--- 機器名、スレーブアドレスまたは機種コードがある場合 ---
                '--------------------------------------------------------------
                If Not (strNmae.Equals("")) _
                    And Not (strSlaveAdd.Equals("")) _
                    And Not (strModelCode.Equals("")) Then

                    '-----------------------------------
                    '--- 構成端末情報(Terminalタグ)を作成 ---
                    '-----------------------------------
                    Dim strNodeName As String = ""
                    Dim strPath1 As String = ""
                    Dim strTerm As StringBuilder = New StringBuilder
                    ' The name is escaped for the markup; the other values are inserted as
                    ' they are. A value containing "<" or "&" among those makes LoadXml throw,
                    ' and the method returns False. The new terminal gets an empty Points
                    ' element, which ChkTerminalTags requires.
                    strTerm.Append("<Terminal id=""").Append(strId).Append(""">")
                    strTerm.Append("  <Name>").Append(System.Security.SecurityElement.Escape(strNmae)).Append("</Name>")
                    strTerm.Append("  <SlaveAddress>").Append(strSlaveAdd).Append("</SlaveAddress>")
                    strTerm.Append("  <ModelCode>").Append(strModelCode).Append("</ModelCode>")
                    strTerm.Append("    <Points>")
                    strTerm.Append("    </Points>")
                    strTerm.Append("</Terminal>")
                    strNodeName = strTerm.ToString
                    ' Relative XPath evaluated against the temporary document, whose only child is
                    ' the new Terminal root, so Item(0) is that element.
                    strPath1 = "Terminal[@id='" & strId & "']"

                    '--- i. 新しいXmlDocumentオブジェクトを作成する
                    Dim XmlDocNewData As XmlDocument = New XmlDocument()
                    Dim XmlNewNode As XmlNode = Nothing
                    ' The markup is parsed into a separate document first, so a parse failure
                    ' leaves m_XmlConfigInfo untouched.
                    XmlDocNewData.LoadXml(strNodeName)

                    '--- ii. 新しいXmlNodeオブジェクトを作成する
                    XmlNewNode = XmlDocNewData.SelectNodes(strPath1).Item(0)
                    ' ImportNode with deep set to True copies the element and all its children
                    ' into m_XmlConfigInfo's ownership. A node from another document cannot be
                    ' appended directly.
                    XmlNewNode = Me.m_XmlConfigInfo.ImportNode(XmlNewNode, True)

                    '--- iii. Terminalを追加する
                    XmlNodeListTerminals = _
                        Me.m_XmlConfigInfo.GetElementsByTagName(C_TERMINALS)

                    ' The new terminal goes at the end of the first Terminals element found by tag
                    ' name. If the document has none, Item(0) is Nothing, the call throws and the
                    ' method returns False. The new entry has no CircuitNum child, so GetTerminal
                    ' reports an empty string for it.
                    XmlNodeListTerminals.Item(0).AppendChild(XmlNewNode)
                End If

            End If

        Catch ex As Exception
            ' Any exception becomes False, including XPath errors from an id containing a single
            ' quote. Steps already applied before the failure are not rolled back.
            blResult = False

        Finally

        End Try

        Return blResult
    End Function
    '***********************************************************************/
    '/** @brief      点定義情報一覧設定
    '/** @par        機能概要：点定義情報一覧を設定する
    '/** @param[in]  strTermId            端末id
    '/** @param[in]  strPointId           点id
    '/** @param[in]  strName              機器の点の名称
    '/** @param[in]  strMeasureId         機器の点の計測項目ID
    '/** @param[in]  strRegAdr            機器のRKSに対するレジスタアドレス
    '/** @param[in]  strRegLen            機器のRKSに対するレジスタのレジスタ長
    '/** @param[in]  strMeaType           機器の計測種別
    '/** @param[in]  strUnit             機器の点の単位
    '/** @param[in]  strMultiplier       機器の点の倍率値
    '/** @param[in]  strDecimal          機器の小数点以下桁数
    '/** @param[in]  strMaxCntVal         機器の積算計測最大カウント
    '/** @param[in]  strCircuitNo         機器主端末点での回路番号
    '/** @retval     True:  点定義情報一覧を正常に設定できた
    '/** @retval     False: 点定義情報一覧を設定できない
    '***********************************************************************/
    Public Function SetPoint(ByVal strTermId As String, _
                                        ByVal strPointId As String, _
                                        ByVal strName As String, _
                                        ByVal strMeasureId As String, _
                                        ByVal strRegAdr As String, _
                                        ByVal strRegLen As String, _
                                        ByVal strMeaType As String, _
                                        ByVal strUnit As String, _
                                        ByVal strMultiplier As String, _
                                        ByVal strDecimal As String, _
                                        ByVal strMaxCntVal As String, _
                                        ByVal strCircuitNo As String) As Boolean

        ' Mirrors SetTerminal for a single point, with ChkPointIdList deciding whether the point
        ' exists. An existing point is deleted when the name and measure item id are both empty,
        ' and otherwise its children are overwritten. A new point is added only when both are
        ' non-empty; in the remaining cases nothing changes and True is returned.
        Dim blResult As Boolean = True
        Dim strPath As String

        Try

            Dim XmlNodeListTerminals As XmlNodeList = Nothing
            XmlNodeListTerminals = Nothing

            '------------------------------------------
            '--- パスを定義 ---
            '--------------------------------------------------
            strPath = "//Terminal[@id='" & strTermId & "']/Points/Point[@id='" & strPointId & "']"

            '--- 構成点ID中の要素内容がない の場合
            If Me.ChkPointIdList(strTermId, strPointId) Then
                '--- 点の名称と計測項目IDが共に無しに設定して
                If strName.Equals("") And strMeasureId.Equals("") Then
                    ' Finds the Points container by XPath (iType 1) and removes the first Point
                    ' child whose id attribute equals strPointId. DeleteElement returns True
                    ' whether or not a matching Point was found.
                    blResult = Me.DeleteElement("//Terminal[@id='" & strTermId & "']/Points", C_TERMINALS_POINT, strPointId, 1)

                    '--- 点の名称と計測項目IDには無し以外に設定した
                Else
                    '--- 1. 点の名称を設定する

                    If (blResult) Then
                        ' Name and measure item id are overwritten even with an empty string. This
                        ' branch is reached whenever at least one of the two is non-empty.
                        blResult = Me.SetAttribute(strPath, _
                                                            "Name", _
                                                            strName, 1)
                    End If

                    '--- 2. 計測項目IDを設定する
                    If (blResult) Then
                        blResult = Me.SetAttribute(strPath, _
                                                            Me.C_TERMINALS_POINT_MEASUREITEMID, _
                                                            strMeasureId, 1)

                        '--- 3. レジスタアドレスを設定する
                    End If

                    ' Register address, register length and measure type change only when a
                    ' non-empty value is passed. Callers can therefore pass empty strings to keep
                    ' the stored values.
                    If (blResult) And Not (strRegAdr.Equals("")) Then
                        blResult = Me.SetAttribute(strPath, _
                                                            Me.C_TERMINALS_POINT_REGISTERADDRESS, _
                                                            strRegAdr, 1)
                    End If

                    '--- 4. レジスタ長を設定する
                    If (blResult) And Not (strRegLen.Equals("")) Then
                        blResult = Me.SetAttribute(strPath, _
                                                            Me.C_TERMINALS_POINT_REGISTERLENGTH, _
                                                            strRegLen, 1)

                    End If

                    '--- 5. 計測種別を設定する
                    If (blResult) And Not (strMeaType.Equals("")) Then
                        blResult = Me.SetAttribute(strPath, _
                                                            Me.C_TERMINALS_POINT_MEASURETYPE, _
                                                            strMeaType, 1)
                    End If

                    '--- 6. 単位を設定する
                    If (blResult) Then
                        ' Unit, multiplier, decimal places, maximum count and circuit are written
                        ' even when empty, which replaces a stored value with an empty string.
                        ' SetAttribute adds nothing when a child is missing, so fields absent from
                        ' a non-0000 point, such as Unit, stay absent.
                        blResult = Me.SetAttribute(strPath, _
                                                            Me.C_TERMINALS_POINT_UNIT, _
                                                            strUnit, 1)
                    End If

                    '--- 7. 倍率を設定する
                    If (blResult) Then
                        blResult = Me.SetAttribute(strPath, _
                                                            Me.C_TERMINALS_POINT_MULTIPLIER, _
                                                            strMultiplier, 1)

                    End If

                    '--- 8. 小数点以下桁数を設定する
                    If (blResult) Then
                        blResult = Me.SetAttribute(strPath, _
                                                            Me.C_TERMINALS_POINT_NUMDECIMALPLACE, _
                                                            strDecimal, 1)

                    End If

                    '--- 9. 積算計測最大カウント値を設定する
                    If (blResult) Then
                        blResult = Me.SetAttribute(strPath, _
                                                            Me.C_TERMINALS_POINT_MAXIMUMCOUNTVALUE, _
                                                            strMaxCntVal, 1)
                    End If

                    '--- 10. 回路を設定する
                    If (blResult) Then
                        blResult = Me.SetAttribute(strPath, _
                                                            Me.C_TERMINALS_POINT_CIRCUITNO, _
                                                            strCircuitNo, 1)

                    End If
                End If

                '--- 構成端末ist中の要素内容がある の場合
            Else
                '--- 名称と計測項目IDが共に有りに設定する　の場合
                If Not (strName.Equals("")) _
                    And Not (strMeasureId.Equals("")) Then
                    Dim strNodeName As String = ""
                    Dim strPath1 As String = ""
                    Dim ArLstPntData As ArrayList = New ArrayList
                    ArLstPntData.Clear()

                    ' Reads the owning terminal's data to choose the markup layout; item 2 is its
                    ' ModelCode. For an unknown terminal the list holds four empty strings. The
                    ' second layout is then chosen, and the append further down fails because no
                    ' Points element matches.
                    ArLstPntData = Me.GetTerminal(strTermId, "")
                    '--- 新規作成の場合
                    If CType(ArLstPntData.Item(2), String).Equals("0000") Then

                        ' For model code 0000 the point carries the full register layout that
                        ' ChkTerminals validates in its 0000 branch. That means register address,
                        ' length, measure type, unit and maximum count in addition to the common
                        ' fields. Only the name and unit are escaped; the other values must
                        ' contain no markup characters, or LoadXml throws.
                        Dim strPointFirst As StringBuilder = New StringBuilder
                        strPointFirst.Append("  <Point id=""").Append(strPointId).Append(""">")
                        strPointFirst.Append("    <Name>").Append(System.Security.SecurityElement.Escape(strName)).Append("</Name>")
                        ' The measure item id is written as a literal 0 whatever strMeasureId
                        ' holds. This matches the ChkTerminals rule that points of a 0000 terminal
                        ' must have measure item id 0. The caller still has to pass a non-empty
                        ' strMeasureId to reach this branch.
                        strPointFirst.Append("    <MeasureItemId>0</MeasureItemId>")
                        strPointFirst.Append("    <RegisterAddress>").Append(strRegAdr).Append("</RegisterAddress>")
                        strPointFirst.Append("    <RegisterLength>").Append(strRegLen).Append("</RegisterLength>")
                        strPointFirst.Append("    <MeasureType>").Append(strMeaType).Append("</MeasureType>")
                        strPointFirst.Append("    <Unit>").Append(System.Security.SecurityElement.Escape(strUnit)).Append("</Unit>")
                        strPointFirst.Append("    <Multiplier>").Append(strMultiplier).Append("</Multiplier>")
                        strPointFirst.Append("    <NumDecimalPlace>").Append(strDecimal).Append("</NumDecimalPlace>")
                        strPointFirst.Append("    <MaximumCountValue>").Append(strMaxCntVal).Append("</MaximumCountValue>")
                        strPointFirst.Append("    <CircuitNo>").Append(strCircuitNo).Append("</CircuitNo>")
                        strPointFirst.Append("  </Point>")
                        strNodeName = strPointFirst.ToString

                    Else
                        '--- 2行目または3行目の場合
                        Dim strPointSecond As StringBuilder = New StringBuilder
                        ' For any other model code the point stores only name, measure item id,
                        ' multiplier, decimal places and circuit. That covers every tag
                        ' ChkPointTags can require for such a point; the register fields and unit
                        ' are left out.
                        strPointSecond.Append("  <Point id=""").Append(strPointId).Append(""">")
                        strPointSecond.Append("    <Name>").Append(System.Security.SecurityElement.Escape(strName)).Append("</Name>")
                        strPointSecond.Append("    <MeasureItemId>").Append(strMeasureId).Append("</MeasureItemId>")
                        strPointSecond.Append("    <Multiplier>").Append(strMultiplier).Append("</Multiplier>")
                        strPointSecond.Append("    <NumDecimalPlace>").Append(strDecimal).Append("</NumDecimalPlace>")
                        strPointSecond.Append("    <CircuitNo>").Append(strCircuitNo).Append("</CircuitNo>")
                        strPointSecond.Append("  </Point>")
                        strNodeName = strPointSecond.ToString
                    End If
                    ' Absolute path on the temporary document, whose root is the single Point
                    ' element, so Item(0) is the new point.
                    strPath1 = "/Point[@id='" & strPointId & "']"

                    '--- i. 新しいXmlDocumentオブジェクトを作成する
                    Dim XmlDocNewData As XmlDocument = New XmlDocument()
                    Dim XmlNewNode As XmlNode = Nothing
                    XmlDocNewData.LoadXml(strNodeName)

                    '--- ii. 新しいXmlNodeオブジェクトを作成する
                    XmlNewNode = XmlDocNewData.SelectNodes(strPath1).Item(0)

                    ' A deep import is needed because the node belongs to XmlDocNewData. Appending
                    ' it to m_XmlConfigInfo without importing would throw.
                    XmlNewNode = Me.m_XmlConfigInfo.ImportNode(XmlNewNode, True)

                    '--- iii. Pointリスト追加する
                    strPath = "//Terminal[@id='" & strTermId & "']/Points"
                    ' The point is appended after any existing points in the first Points element
                    ' under the terminal. GetPointIdList therefore returns ids in insertion order.
                    XmlNodeListTerminals = Me.m_XmlConfigInfo.SelectNodes(strPath)

                    XmlNodeListTerminals.Item(0).AppendChild(XmlNewNode)

                End If

            End If

        Catch ex As Exception
            ' Covers malformed markup, a missing terminal and invalid XPath from quotes in ids.
            ' Earlier SetAttribute calls in the update branch are not undone.
            blResult = False

        Finally

        End Try

        Return blResult
    End Function

#End Region

#Region " 非公開メソッド "
#Region " ユーティリティ "
    '***********************************************************************/
    '/** @brief      設定ファイル内容作成
    '/** @par        機能概要：設定ファイル(ConfigInfo.xml)内容を作成する
    '/** @retval     True   設定ファイル(ConfigInfo.xml)内容が作成された
    '/** @retval     False  設定ファイル(ConfigInfo.xml)内容を作成失敗した
    '/***********************************************************************/
    Private Function CreateDefaultConfigInfo() As Boolean
        ' Builds the minimal document that passes CheckFileData: a ConfigInfo root, CommSettings
        ' filled with the DEF_ values, and an empty Terminals element. No Environments element is
        ' written, so MaxTerminals and MaxPoints fall back to their defaults of 31 and 124.
        Dim blResult As Boolean = False

        Try
            '-------------------------------------------------------------------
            '--- 設定ファイル(ConfigInfo.xml)内容がない、作成失敗した、作成する ---
            '-------------------------------------------------------------------
            Dim strElement As StringBuilder = New StringBuilder

            '--- 1. 通信設定を作成する
            '--- i. ヘッダーを作成する
            strElement.Append("<?xml version=""1.0"" encoding=""utf-8""?>")
            '--- ConfigInfoを作成する
            strElement.Append("<").Append(Me.C_CONFIGINFO).Append(">")

            '--- 2. 通信設定を作成する ---
            '--- i. 通信タグを作成する
            strElement.Append("  <").Append(Me.C_COMMSETTINGS).Append(">")
            '--- 1) 通信ポート
            strElement.Append("    <").Append(Me.C_COMMSETTINGS_COMMPORT).Append(">")
            ' Integer values are appended in their string form, so the port text is 1, the baud
            ' rate text is 19200, and so on. Each of these lies inside the range its Chk function
            ' accepts.
            strElement.Append(DEF_COMMPORTNO)
            strElement.Append("</").Append(Me.C_COMMSETTINGS_COMMPORT).Append(">")
            '--- 2) 通信ポートビットレート
            strElement.Append("    <").Append(Me.C_COMMSETTINGS_COMMBAUDRATE).Append(">")
            strElement.Append(DEF_COMMBAUDRATE)
            strElement.Append("</").Append(Me.C_COMMSETTINGS_COMMBAUDRATE).Append(">")
            '--- 3) 通信ポートストップビット
            strElement.Append("    <").Append(Me.C_COMMSETTINGS_COMMSTOPBIT).Append(">")
            strElement.Append(DEF_COMMSTOPBIT)
            strElement.Append("</").Append(Me.C_COMMSETTINGS_COMMSTOPBIT).Append(">")
            '--- 4) 通信ポートパリティ
            strElement.Append("    <").Append(Me.C_COMMSETTINGS_COMMPARITY).Append(">")
            strElement.Append(DEF_COMMPARITY)
            strElement.Append("</").Append(Me.C_COMMSETTINGS_COMMPARITY).Append(">")
            '--- 5) 通信ポート間隔時間
            strElement.Append("    <").Append(Me.C_COMMSETTINGS_COMMSENDWAIT).Append(">")
            strElement.Append(DEF_COMMSENDWAIT)
            strElement.Append("</").Append(Me.C_COMMSETTINGS_COMMSENDWAIT).Append(">")
            '--- 6) 通信タイムアウト
            strElement.Append("    <").Append(Me.C_COMMSETTINGS_COMMTIMEOUT).Append(">")
            strElement.Append(DEF_COMMTIMEOUT)
            strElement.Append("</").Append(Me.C_COMMSETTINGS_COMMTIMEOUT).Append(">")
            '--- 7) 通信リトライ回数
            strElement.Append("    <").Append(Me.C_COMMSETTINGS_COMMRETRY).Append(">")
            strElement.Append(DEF_COMMRETRY)
            strElement.Append("</").Append(Me.C_COMMSETTINGS_COMMRETRY).Append(">")
            strElement.Append("  </").Append(Me.C_COMMSETTINGS).Append(">")

            '--- 3. RTU全体構成情報を作成する ---
            strElement.Append("  <").Append(Me.C_TERMINALS).Append(">")
            ' An empty Terminals element is still required. CheckFileData rejects a document
            ' without one, and SetTerminal appends new terminals to it.
            strElement.Append("  </").Append(Me.C_TERMINALS).Append(">")

            '-----------------------------------------------------------------------
            '--- 設定ファイル(ConfigInfo.xml)ファイルの文字列全体をセットする
            '-----------------------------------------------------------------------
            strElement.Append("</").Append(Me.C_CONFIGINFO).Append(">")

            '--- Xmlファイル(ConfigInfo.xml)内容格納
            Dim strXmlData As String = strElement.ToString
            ' LoadXml discards the previous content entirely. With the default whitespace
            ' handling, the indentation spaces between elements are not kept as nodes, and the
            ' lookups match children by name anyway.
            Me.m_XmlConfigInfo.LoadXml(strXmlData)

            '--- 作成成功
            blResult = True

        Catch ex As Exception
            blResult = False

        Finally

        End Try

        Return blResult
    End Function
    '***********************************************************************/
    '/** @brief      設定ファイル内容確認
    '/** @par        機能概要：設定ファイル(ConfigInfo.xml)内容を確認する
    '/** @retval     True   設定ファイル(ConfigInfo.xml)内容が確認OK
    '/** @retval     False  設定ファイル(ConfigInfo.xml)内容が確認NG
    '/***********************************************************************/
    Private Function CheckFileData() As Boolean
        ' The checks run from the outside in and stop at the first failure: required elements,
        ' then the optional Environments limits, then the communication values, then every
        ' terminal and point. Environments is validated before ChkTerminals because ChkTerminals
        ' compares counts against MaxTerminals and MaxPoints, which read those same values.
        Dim blResult As Boolean = False

        Try
            '----------------------------
            '--- 設定ファイルデータ確認 ---
            '----------------------------
            If (Not (IsNothing(Me.m_XmlConfigInfo))) Then
                Dim blCheckRslt As Boolean
                Dim XmlNodeConfigInfoList As XmlNodeList = Nothing
                Dim XmlNodeConfigInfo As XmlNode = Nothing

                blCheckRslt = False

                '-----------------------
                '--- 1. ConfigInfo要素確認 ---
                '-----------------------

                XmlNodeConfigInfoList = Me.m_XmlConfigInfo.GetElementsByTagName(C_CONFIGINFO)
                ' GetElementsByTagName searches the whole document. These three checks therefore
                ' confirm only that the elements exist somewhere, not that they sit directly under
                ' the root.
                If (XmlNodeConfigInfoList.Count <= 0) Then GoTo CheckFileDataExit

                '---------------------------------
                '--- 2. CommSettings要素確認 ---
                '---------------------------------
                XmlNodeConfigInfoList = Me.m_XmlConfigInfo.GetElementsByTagName(Me.C_COMMSETTINGS)
                If (XmlNodeConfigInfoList.Count <= 0) Then GoTo CheckFileDataExit

                '---------------------------------
                '--- 3. Terminals要素確認 ---
                '---------------------------------
                XmlNodeConfigInfoList = Me.m_XmlConfigInfo.GetElementsByTagName(Me.C_TERMINALS)
                If (XmlNodeConfigInfoList.Count <= 0) Then GoTo CheckFileDataExit

                '---------------------------------------
                '--- 4. Environments要素存在時確認 ---
                '---------------------------------------
                XmlNodeConfigInfoList = Me.m_XmlConfigInfo.GetElementsByTagName(Me.C_ENVIRONMENTS)
                ' The Environments section is optional. Its MaxTerminals and MaxPoints values are
                ' range-checked only when it is present.
                If 0 < XmlNodeConfigInfoList.Count Then
                    blCheckRslt = Me.ChkEnvironments()

                    If Not blCheckRslt Then GoTo CheckFileDataExit
                End If

                '-------------------------------------
                '--- 5. CommSettings子属性確認 ---
                '-------------------------------------
                blCheckRslt = Me.ChkCommSettings
                ' ChkCommSettings also returns False when no CommSettings element exists. The
                ' earlier element check has already ruled that case out.
                If Not blCheckRslt Then GoTo CheckFileDataExit

                '--- 6. RTU全体構成情報を確認する ---
                blCheckRslt = Me.ChkTerminals
                If Not blCheckRslt Then GoTo CheckFileDataExit

                '--- 成功
            End If

            blResult = True

        Catch ex As Exception
            blResult = False

        Finally

        End Try

        Return blResult

' Every failed check jumps here. Exit Function returns the function's implicit result, which is
' False because nothing assigns the function name; blResult plays no part on this path.
CheckFileDataExit:
        Exit Function
    End Function
    '***********************************************************************/
    '/** @brief      通信設定属性チェック
    '/** @par        機能概要：通信設定属性をチェックする
    '/** @retval     True:  設定OK
    '/** @retval     False: 設定NG
    '***********************************************************************/
    Private Function ChkCommSettings() As Boolean
        ' Reads the seven values through GetCommSettings and validates them in list order,
        ' stopping at the first value that fails. If no CommSettings element exists, blResult
        ' stays False.
        Dim blResult As Boolean = False
        Dim blCheckRslt As Boolean

        Try
            Dim nodeCommSettings As XmlNodeList = Nothing
            Dim xmlNodeChildNodes As XmlNodeList = Nothing

            '----------------------------
            '--- 設定ファイルデータ確認 ---
            '----------------------------
            nodeCommSettings = Me.m_XmlConfigInfo.GetElementsByTagName(Me.C_COMMSETTINGS)
            If (0 < nodeCommSettings.Count) Then
                ' Indexes 0 to 6 must match the order in which GetCommSettings adds the values. A
                ' missing child arrives as an empty string, which every Chk function below rejects
                ' because TryParse fails.
                Dim arlCommSettings As ArrayList = Me.GetCommSettings()

                blCheckRslt = Me.ChkCommPortNo(CType(arlCommSettings.Item(0), String))
                If Not blCheckRslt Then GoTo ChkCommSettingsExit

                blCheckRslt = Me.ChkCommBaudrate(CType(arlCommSettings.Item(1), String))
                If Not blCheckRslt Then GoTo ChkCommSettingsExit

                blCheckRslt = Me.ChkCommStopBit(CType(arlCommSettings.Item(2), String))
                If Not blCheckRslt Then GoTo ChkCommSettingsExit

                blCheckRslt = Me.ChkCommParity(CType(arlCommSettings.Item(3), String))
                If Not blCheckRslt Then GoTo ChkCommSettingsExit

                blCheckRslt = Me.ChkCommSendWait(CType(arlCommSettings.Item(4), String))
                If Not blCheckRslt Then GoTo ChkCommSettingsExit

                blCheckRslt = Me.ChkCommTimeout(CType(arlCommSettings.Item(5), String))
                If Not blCheckRslt Then GoTo ChkCommSettingsExit

                blCheckRslt = Me.ChkCommRetry(CType(arlCommSettings.Item(6), String))
                If Not blCheckRslt Then GoTo ChkCommSettingsExit

                '--- 成功
                blResult = True
            End If

        Catch ex As Exception
            blResult = False

        Finally

        End Try

        Return blResult

' Reached only after a failed check, so blCheckRslt is False here.
ChkCommSettingsExit:
        Return blCheckRslt
    End Function
    '***********************************************************************/
    '/** @brief      形式設定属性チェック
    '/** @par        機能概要：形式設定属性をチェックする
    '/** @retval     True:  設定OK
    '/** @retval     False: 設定NG
    '***********************************************************************/
    Private Function ChkEnvironments() As Boolean
        ' Delegates to ChkMaxTerminals and ChkMaxPoints. Each of those accepts a missing child, so
        ' an Environments element containing neither limit passes.
        Dim blResult As Boolean = False
        Dim blCheckRslt As Boolean

        Try
            Dim XmlNodeListEnvironments As XmlNodeList = Nothing
            Dim XmlNodeListChildNodes As XmlNodeList = Nothing

            '----------------------------
            '--- 設定ファイルデータ確認 ---
            '----------------------------
            XmlNodeListEnvironments = Me.m_XmlConfigInfo.GetElementsByTagName(Me.C_ENVIRONMENTS)
            If (0 < XmlNodeListEnvironments.Count) Then
                Dim ElementEnvironments As XmlElement = CType(XmlNodeListEnvironments.Item(0), XmlElement)

                '--- 1. 最大端末数の存在を確認する
                XmlNodeListChildNodes = ElementEnvironments.ChildNodes
                ' The two checks run in this order. The first False leaves through
                ' ChkEnvironmentsExit, which returns that False.
                blCheckRslt = Me.ChkMaxTerminals()
                If Not blCheckRslt Then GoTo ChkEnvironmentsExit

                '--- 2. 最大点数の存在を確認する
                blCheckRslt = Me.ChkMaxPoints()
                If Not blCheckRslt Then GoTo ChkEnvironmentsExit

                '--- 成功
                blResult = True

            End If

        Catch ex As Exception
            blResult = False

        Finally

        End Try

        Return blResult

ChkEnvironmentsExit:
        Return blCheckRslt
    End Function
    '***********************************************************************/
    '/** @brief      構成端末属性チェック
    '/** @par        機能概要：構成端末属性をチェックする
    '/** @retval     True:  設定OK
    '/** @retval     False: 設定NG
    '***********************************************************************/
    Private Function ChkTerminals() As Boolean
        ' Walks every Terminal id from GetTerminalIdList and every Point id under it. It validates
        ' ids, required child elements and values, using rules that depend on the terminal's model
        ' code. The number of unsuffixed terminals must not exceed MaxTerminals, and the total
        ' point count is compared with MaxPoints after the loop. Exceeding MaxTerminals returns
        ' False from ChkTerminalsExit, because blCheckRslt has not been assigned at that point.
        Dim blResult As Boolean = False
        Dim blCheckRslt As Boolean
        Try

            Dim arlTermId As ArrayList
            Dim xmlNodeListTerm As XmlNodeList = Nothing
            Dim intPointCount As Integer = 0
            Dim intCounterTerm As Integer

            ' 1. 構成端末情報を抽出する
            xmlNodeListTerm = Nothing

            '--- 1. 構成端末ＩＤリストを取得する
            arlTermId = Me.GetTerminalIdList

            ' 2. 構成端末の台数を取得する
            intCounterTerm = 0
            ' Only ids without a hyphen count toward MaxTerminals. For ids 1, 2, 2-1 and 2-2 the
            ' count is 2, so suffixed entries do not count against the limit.
            For i As Integer = 0 To arlTermId.Count - 1
                '--- "－"を含まない場合
                If Not CType(arlTermId.Item(i), String).Contains("-") Then

                    intCounterTerm = intCounterTerm + 1
                End If
            Next i

            '--- 追加:ここから ---
            If Me.MaxTerminals < intCounterTerm Then GoTo ChkTerminalsExit
            '--- 追加:ここまで ---

            For j As Integer = 0 To arlTermId.Count - 1
                ' Each id must have the form ChkTermId accepts, such as 5 or 5-2, before its data
                ' is read.
                blCheckRslt = Me.ChkTermId(CType(arlTermId.Item(j), String))
                If Not blCheckRslt Then GoTo ChkTerminalsExit

                '--- i. 構成端末情報(基本)
                '--- 1. 機器データを取得する
                Dim arlTermData As ArrayList = Me.GetTerminal(CType(arlTermId.Item(j), String), "")

                '--- iv. 構成端末情報の点デタタグ
                '--- 1. 構成端末情報の点デタタグ
                blCheckRslt = Me.ChkTerminalTags(CType(arlTermId.Item(j), String))
                ' ChkTerminalTags confirms that the Name, SlaveAddress, ModelCode and Points
                ' children exist. This matters because GetTerminal reports a missing child as an
                ' empty string, and an empty name would otherwise pass ChkTermName.
                If Not blCheckRslt Then GoTo ChkTerminalsExit

                '--- 2. 端末名あるか確認する
                blCheckRslt = Me.ChkTermName(CType(arlTermData.Item(0), String))
                If Not blCheckRslt Then GoTo ChkTerminalsExit

                '--- 3. スレーブアドレスあるか確認する
                blCheckRslt = Me.ChkSlaveAddr(CType(arlTermData.Item(1), String))
                If Not blCheckRslt Then GoTo ChkTerminalsExit

                '--- 4. 機種コードあるか確認する
                blCheckRslt = Me.ChkModelCode(CType(arlTermData.Item(2), String))
                If Not blCheckRslt Then GoTo ChkTerminalsExit

                '--- ii. 構成端末情報(拡張)
                '--- 1. 点IＤを取得する
                Dim arlPntId As ArrayList = Me.GetPointIdList(CType(arlTermId.Item(j), String))

                '--- iii. 構成点情報
                For k As Integer = 0 To arlPntId.Count - 1
                    '--- 1. Pointタグ内の点情報を取得する
                    blCheckRslt = Me.ChkPntId(CType(arlPntId.Item(k), String))
                    If Not blCheckRslt Then GoTo ChkTerminalsExit

                    Dim arlPntData As ArrayList = Me.GetTerminal(CType(arlTermId.Item(j), String), CType(arlPntId.Item(k), String))

                    ' Model code 0000 selects the full register layout. In that layout every field
                    ' is checked here and the measure item id must be exactly 0. Any other model
                    ' code relies on the measure item data returned by gClsModelInfo.
                    If CType(arlTermData.Item(2), String).Equals("0000") Then

                        '--- 2. 名称を確認する
                        blCheckRslt = Me.ChkPntName(CType(arlPntData.Item(0), String))
                        If Not blCheckRslt Then GoTo ChkTerminalsExit

                        '--- 3. 計測項目IDを確認する
                        blCheckRslt = CType(arlPntData.Item(1), String).Equals("0")
                        ' The text comparison above accepts only the exact string 0. Values such
                        ' as 00 or +0 fail for this layout even though they parse as zero.
                        If Not blCheckRslt Then GoTo ChkTerminalsExit

                        '--- 4. レジスタアドレスありかどうかを確認する
                        blCheckRslt = Me.ChkPntRegAddr(CType(arlPntData.Item(2), String))
                        If Not blCheckRslt Then GoTo ChkTerminalsExit

                        '--- 5. レジスタ長を確認する
                        blCheckRslt = Me.ChkPntRegLen(CType(arlPntData.Item(3), String))
                        If Not blCheckRslt Then GoTo ChkTerminalsExit


                        '--- 6. 計測種別を確認する
                        blCheckRslt = Me.ChkPntMeaType(CType(arlPntData.Item(4), String))
                        If Not blCheckRslt Then GoTo ChkTerminalsExit

                        '--- 7. 単位を確認する
                        blCheckRslt = Me.ChkPntUnit(CType(arlPntData.Item(5), String))
                        ' Unit is only length-checked, so an empty or missing Unit passes here.
                        ' The ChkPointTags call below is what rejects a point that has no Unit
                        ' element.
                        If Not blCheckRslt Then GoTo ChkTerminalsExit

                        '--- 8. 倍率を確認する
                        blCheckRslt = Me.ChkPntMultiplier(CType(arlPntData.Item(6), String))
                        If Not blCheckRslt Then GoTo ChkTerminalsExit

                        '--- 9. 小数点以下桁数を確認する
                        blCheckRslt = Me.ChkPntDecimal(CType(arlPntData.Item(7), String))
                        If Not blCheckRslt Then GoTo ChkTerminalsExit

                        '--- 12. 積算計測最大数を確認する
                        If CType(arlPntData.Item(4), String).Equals("1") Then
                            ' The maximum count is checked only for measure type 1, and its upper
                            ' bound depends on the register length at index 3. For example, 40000
                            ' fails with length 1 but passes with length 2.
                            blCheckRslt = Me.ChkPntMaxCnt(CType(arlPntData.Item(8), String), CType(arlPntData.Item(3), String))
                            If Not blCheckRslt Then GoTo ChkTerminalsExit
                        End If

                        '--- 13. 点属性確認
                        blCheckRslt = Me.ChkPointTags(CType(arlTermData.Item(2), String), _
                                                                                     CType(arlPntData.Item(4), String), _
                                                                                     CType(arlTermId.Item(j), String), _
                                                                                     CType(arlPntId.Item(k), String))
                        If Not blCheckRslt Then GoTo ChkTerminalsExit
                    Else
                        '--- 2. 名称を確認する
                        blCheckRslt = Me.ChkPntName(CType(arlPntData.Item(0), String))
                        If Not blCheckRslt Then GoTo ChkTerminalsExit

                        '--- 3. 計測項目IDを確認する
                        blCheckRslt = Me.ChkPntMeaItemId(CType(arlPntData.Item(1), String), CType(arlTermData.Item(2), String))
                        If Not blCheckRslt Then GoTo ChkTerminalsExit


                        ' Fetches the measure item data for this model and item id. Its index 5
                        ' decides whether multiplier and decimal places are checked and which tags
                        ' ChkPointTags requires. ChkPntMeaItemId has already confirmed that the id
                        ' appears in gClsModelInfo.GetMeasureItemIdList for this model.
                        Dim objMeasureItemData As ArrayList = gClsModelInfo.GetMeasureItem(CType(arlTermData.Item(2), String), CType(arlPntData.Item(1), String))

                        '--- 6. 倍率を確認する
                        If CType(objMeasureItemData.Item(5), String).Equals("0") Then
                            blCheckRslt = Me.ChkPntMultiplier(CType(arlPntData.Item(6), String))
                            If Not blCheckRslt Then GoTo ChkTerminalsExit

                            '--- 7. 小数点以下桁数を確認する
                            blCheckRslt = Me.ChkPntDecimal(CType(arlPntData.Item(7), String))
                            If Not blCheckRslt Then GoTo ChkTerminalsExit
                        End If
                        '--- 13. 点属性確認
                        blCheckRslt = Me.ChkPointTags(CType(arlTermData.Item(2), String), _
                                                                                     CType(objMeasureItemData.Item(5), String), _
                                                                                     CType(arlTermId.Item(j), String), _
                                                                                     CType(arlPntId.Item(k), String))
                        ' The ChkPointTags call above receives index 5 of the measure item data as
                        ' its condition, not the point's own measure type. For these models the
                        ' required tags therefore follow the model definition.
                        If Not blCheckRslt Then GoTo ChkTerminalsExit

                        '--- 10. 回路番号を確認する
                        blCheckRslt = Me.ChkCircuitNo(CType(arlPntData.Item(9), String))
                        ' The circuit check above runs only for non-0000 terminals and accepts an
                        ' empty value. A point written by SetPoint with an empty circuit therefore
                        ' still passes.
                        If Not blCheckRslt Then GoTo ChkTerminalsExit
                    End If
                Next k ' PT

                ' Adds this terminal's point count to the running total that is compared with
                ' MaxPoints after the loop. Points under suffixed terminal ids are included.
                intPointCount = intPointCount + arlPntId.Count
            Next j ' TM

            '--- i. RTU点数確認
            '--- 1. RTUの点数が最大点数を超過するかどうを確認する
            '--- 追加:ここから ---
            If Me.MaxPoints < intPointCount Then GoTo ChkTerminalsExit
            '--- 追加:ここまで ---

            '--- 成功
            blResult = True

        Catch ex As Exception
            blResult = False

        Finally

        End Try

        Return blResult

ChkTerminalsExit:
        Return blCheckRslt

    End Function
    '***********************************************************************/
    '/** @brief      構成端末属性チェック
    '/** @par        機能概要：構成端末属性をチェックする
    '/** @param[in]  strTermId              端末id
    '/** @retval     blResult = True:  設定OK
    '/** @retval    blResult = False: 設定NG
    '***********************************************************************/
    Private Function ChkTerminalTags(ByVal strTermId As String) As Boolean
        ' Builds one XPath per required child of the terminal and fails on the first one that
        ' selects nothing; for id 5 the first query is //Terminal[@id='5']/Name. Only existence is
        ' checked, not content.
        Dim blResult As Boolean = True
        Dim strTagNames() As String
        Try
            Dim strBasePath As String
            Dim xmlNodeSet As XmlNodeList = Nothing

            strBasePath = "//Terminal[@id='" & strTermId & "']/"

            strTagNames = New String() {"Name", _
                                                                    C_TERMINALS_TERMINAL_SLAVEADDRESS, _
                                                                    C_TERMINALS_TERMINAL_MODELCODE, _
                                                                    C_TERMINALS_POINTS}

            For Each strTag As String In strTagNames
                ' An id containing a single quote makes the XPath invalid; the exception is caught
                ' and the check fails.
                xmlNodeSet = Me.m_XmlConfigInfo.SelectNodes(strBasePath & strTag)
                If xmlNodeSet.Count = 0 Then
                    blResult = False
                    GoTo Chk_EndFunc
                End If
            Next

Chk_EndFunc:
        Catch ex As Exception
            blResult = False
        End Try
        Return blResult
    End Function
    '***********************************************************************/
    '/** @brief      構成点属性チェック
    '/** @par        機能概要：構成点属性をチェックする
    '/** @param[in]  strModelCode           機種コード
    '/** @param[in]  strCond                計測種別
    '/** @param[in]  strTermId              端末id
    '/** @param[in]  strPointId             点id
    '/** @retval     blResult = True:  設定OK
    '/** @retval     blResult = False: 設定NG
    '***********************************************************************/
    Private Function ChkPointTags(ByVal strModelCode As String, _
                                                  ByVal strCond As String, _
                                                  ByVal strTermId As String, _
                                                  ByVal strPointId As String) As Boolean
        ' Chooses the required tags from the model code and a condition value. For 0000 it
        ' requires the eight register-layout tags, plus MaximumCountValue when strCond is 1.
        ' Otherwise it requires Name and MeasureItemId, plus Multiplier and NumDecimalPlace when
        ' strCond is 0. Each tag must exist as a child of the point; values are not examined here,
        ' and CircuitNo is required in neither case.
        Dim blResult As Boolean = True
        Dim strBasePath As String
        Dim lstTagNames As List(Of String)
        Try
            Dim xmlNodeSet As XmlNodeList = Nothing

            strBasePath = "//Terminal[@id='" & strTermId & "']/Points/Point[@id='" & strPointId & "']/"

            lstTagNames = New List(Of String)
            If strModelCode.Equals("0000") Then
                lstTagNames.AddRange(New String() {"Name", _
                                                   C_TERMINALS_POINT_MEASUREITEMID, _
                                                   C_TERMINALS_POINT_REGISTERADDRESS, _
                                                   C_TERMINALS_POINT_REGISTERLENGTH, _
                                                   C_TERMINALS_POINT_MEASURETYPE, _
                                                   C_TERMINALS_POINT_UNIT, _
                                                   C_TERMINALS_POINT_MULTIPLIER, _
                                                   C_TERMINALS_POINT_NUMDECIMALPLACE})
                If strCond.Equals("1") Then
                    lstTagNames.Add(C_TERMINALS_POINT_MAXIMUMCOUNTVALUE)
                End If
            Else
                lstTagNames.AddRange(New String() {"Name", _
                                                   C_TERMINALS_POINT_MEASUREITEMID})
                ' For non-0000 models, a strCond other than 0 leaves Multiplier and
                ' NumDecimalPlace optional.
                If strCond.Equals("0") Then
                    lstTagNames.AddRange(New String() {C_TERMINALS_POINT_MULTIPLIER, _
                                                       C_TERMINALS_POINT_NUMDECIMALPLACE})
                End If
            End If

            For Each strTag As String In lstTagNames
                xmlNodeSet = Me.m_XmlConfigInfo.SelectNodes(strBasePath & strTag)
                If xmlNodeSet.Count = 0 Then
                    blResult = False
                    GoTo Chk_EndFunc
                End If
            Next

Chk_EndFunc:
        Catch ex As Exception
            blResult = False
        End Try

        Return blResult
    End Function
    '***********************************************************************/
    '/** @brief      通信ポートNo属性チェック
    '/** @par        機能概要：通信ポートNo属性をチェックする
    '/** @param[in]  strCommPortNo        通信ポート番号
    '/** @retval     True   取得OK
    '/** @retval     False  取得NG
    '***********************************************************************/
    Private Function ChkCommPortNo(ByVal strCommPortNo As String) As Boolean
        ' Accepts integer text from 1 to 256; empty or non-numeric text fails TryParse. TryParse
        ' with the default style tolerates surrounding whitespace and a leading sign, so +3 is
        ' accepted.
        Dim blResult As Boolean = False

        Try
            Dim blRslt As Boolean
            Dim iPortNoVal As Integer = 0

            '--- i. 1〜256のみ
            blRslt = Integer.TryParse(strCommPortNo, iPortNoVal)
            If blRslt Then
                If (1 <= iPortNoVal And iPortNoVal <= 256) Then
                    blResult = True
                End If
            End If

        Catch ex As Exception
            blResult = False

        Finally

        End Try

        Return blResult
    End Function
    '***********************************************************************/
    '/** @brief      通信ビットレート属性チェック
    '/** @par        機能概要：通信ビットレートの属性をチェックする
    '/** @param[in]  strCommBaudrate      通信ビットレート
    '/** @retval     True   取得OK
    '/** @retval     False  取得NG
    '***********************************************************************/
    Private Function ChkCommBaudrate(ByVal strCommBaudrate As String) As Boolean
        Dim blResult As Boolean = False

        Try
            Dim blRslt As Boolean
            Dim iBaudRateVal As Integer = 0

            '--- 2400, 4800, 9600, 19200, 38400のみ
            blRslt = Integer.TryParse(strCommBaudrate, iBaudRateVal)

            If blRslt Then
                ' The empty Case branches act as the list of allowed values. A matching value
                ' falls through to blResult = True, while Case Else jumps past it; for example,
                ' 14400 is rejected.
                Select Case iBaudRateVal
                    Case 2400
                    Case 4800
                    Case 9600
                    Case 19200
                    Case 38400
                    Case Else
                        GoTo ChkCommBaudrateExit
                End Select
                blResult = True
            End If

ChkCommBaudrateExit:

        Catch ex As Exception
            blResult = False

        Finally

        End Try

        Return blResult
    End Function
    '***********************************************************************/
    '/** @brief      通信ストップビット属性チェック
    '/** @par        機能概要：通信ストップビット属性をチェックする
    '/** @param[in]  strCommStopBit        通信ストップビット番号
    '/** @retval     True   取得OK
    '/** @retval     False  取得NG
    '***********************************************************************/
    Private Function ChkCommStopBit(ByVal strCommStopBit As String) As Boolean
        Dim blResult As Boolean = False

        Try
            Dim blRslt As Boolean
            Dim iStopBitVal As Integer = 0

            '--- 1, 2 のみ
            blRslt = Integer.TryParse(strCommStopBit, iStopBitVal)

            If blRslt Then
                Select Case iStopBitVal
                    Case 1
                    Case 2
                    Case Else
                        GoTo ChkCommStopBitExit
                End Select
                blResult = True
            End If

ChkCommStopBitExit:

        Catch ex As Exception
            blResult = False

        Finally

        End Try

        Return blResult
    End Function
    '***********************************************************************/
    '/** @brief      通信パリティ属性チェック
    '/** @par        機能概要：通信パリティ属性をチェックする
    '/** @param[in]  strCommParity        通信パリティ
    '/** @retval     True   取得OK
    '/** @retval     False  取得NG
    '***********************************************************************/
    Private Function ChkCommParity(ByVal strCommParity As String) As Boolean
        Dim blResult As Boolean = False

        Try
            Dim blRslt As Boolean
            Dim iParityVal As Integer = 0

            '--- 0, 1, 2のいずれか
            blRslt = Integer.TryParse(strCommParity, iParityVal)

            If blRslt Then
                Select Case iParityVal
                    Case 0
                    Case 1
                    Case 2
                    Case Else
                        GoTo ChkCommParityExit
                End Select
                blResult = True
            End If

ChkCommParityExit:

        Catch ex As Exception
            blResult = False

        Finally

        End Try

        Return blResult
    End Function
    '***********************************************************************/
    '/** @brief      通信間隔時間属性チェック
    '/** @par        機能概要：通信間隔時間属性をチェックする
    '/** @param[in]  strCommSendWait        通信間隔時間
    '/** @retval     True   取得OK
    '/** @retval     False  取得NG
    '***********************************************************************/
    Private Function ChkCommSendWait(ByVal strCommSendWait As String) As Boolean
        Dim blResult As Boolean = False

        Try
            Dim blRslt As Boolean
            Dim iSendWaitVal As Integer = 0
            '--- 50以上1000以下の整数値
            blRslt = Integer.TryParse(strCommSendWait, iSendWaitVal)
            If blRslt Then
                ' The lower bound reuses DEF_COMMSENDWAIT. Changing that default also changes the
                ' smallest send wait accepted here.
                If (DEF_COMMSENDWAIT <= iSendWaitVal And iSendWaitVal <= 1000) Then
                    blResult = True
                End If
            End If

        Catch ex As Exception
            blResult = False

        Finally

        End Try

        Return blResult
    End Function
    '***********************************************************************/
    '/** @brief      タイムアウト属性チェック
    '/** @par        機能概要：タイムアウト属性をチェックする
    '/** @param[in]  strCommTimeout       タイムアウト
    '/** @retval     True   取得OK
    '/** @retval     False  取得NG
    '***********************************************************************/
    Private Function ChkCommTimeout(ByVal strCommTimeout As String) As Boolean
        Dim blResult As Boolean = False

        Try
            Dim blRslt As Boolean
            Dim iTimeoutVal As Integer = 0

            '--- 1〜60まで
            blRslt = Integer.TryParse(strCommTimeout, iTimeoutVal)
            If blRslt Then
                If (1 <= iTimeoutVal And iTimeoutVal <= 60) Then
                    blResult = True
                End If
            End If

        Catch ex As Exception
            blResult = False

        Finally

        End Try

        Return blResult
    End Function
    '***********************************************************************/
    '/** @brief      リトライ回数属性チェック
    '/** @par        機能概要：リトライ回数属性をチェックする
    '/** @param[in]  strCommRetry         リトライ回数
    '/** @retval     True   取得OK
    '/** @retval     False  取得NG
    '***********************************************************************/
    Private Function ChkCommRetry(ByVal strCommRetry As String) As Boolean
        Dim blResult As Boolean = False

        Try
            Dim blRslt As Boolean
            Dim iCommRetryVal As Integer = 0

            '--- 0, 1, 2, 3のいずれか
            blRslt = Integer.TryParse(strCommRetry, iCommRetryVal)

            If blRslt Then
                Select Case iCommRetryVal
                    Case 0
                    Case 1
                    Case 2
                    Case 3
                    Case Else
                        GoTo ChkCommRetryExit
                End Select
                blResult = True
            End If

ChkCommRetryExit:

        Catch ex As Exception
            blResult = False

        Finally

        End Try

        Return blResult
    End Function
    '***********************************************************************/
    '/** @brief      最大端末数属性チェック(形式設定_最大端末数)
    '/** @par        機能概要：形式設定_最大端末数属性をチェックする
    '/** @param      なし
    '/** @retval     True   取得OK
    '/** @retval     False  取得NG
    '***********************************************************************/
    Private Function ChkMaxTerminals() As Boolean
        ' A missing MaxTerminals element is accepted, since MaxTerminals then falls back to its
        ' default. A present element must hold an integer from 1 to 99, so an empty element fails.
        Dim blResult As Boolean = False

        Try
            Dim intGetVal As Integer = 0
            Dim XmlNodeEnvironments As XmlNodeList = Nothing

            XmlNodeEnvironments = _
                Me.m_XmlConfigInfo.GetElementsByTagName(C_ENVIRONMENTS_MAXTERMINALS)

            ' The existence test searches the whole document by tag name, but the value is read
            ' from the first Environments element. A MaxTerminals element placed elsewhere passes
            ' this test, then reads as empty and fails TryParse.
            If (0 < XmlNodeEnvironments.Count) Then
                Dim blRslt As Boolean

                '--- 1. 値があるか確認する
                Dim strMaxTerminals As String = Me.GetEnvironments(C_ENVIRONMENTS_MAXTERMINALS)
                blRslt = Integer.TryParse(strMaxTerminals, intGetVal)

                If Not (blRslt) Then
                    GoTo ChkMaxTerminalsExit
                End If

                '--- 2. 値が1〜99の範囲内にあるか確認する
                If (1 <= intGetVal And intGetVal <= 99) Then
                    blResult = True
                End If

            Else
                blResult = True

            End If

ChkMaxTerminalsExit:

        Catch ex As Exception
            blResult = False

        Finally

        End Try

        Return blResult
    End Function
    '***********************************************************************/
    '/** @brief      最大点数属性チェック(形式設定_最大点数)
    '/** @par        機能概要：形式設定_最大点数属性をチェックする
    '/** @param      なし
    '/** @retval     True   取得OK
    '/** @retval     False  取得NG
    '***********************************************************************/
    Private Function ChkMaxPoints() As Boolean
        ' Same pattern as ChkMaxTerminals, with a range of 1 to 255. For example, 300 fails while
        ' an absent element passes.
        Dim blResult As Boolean = False

        Try
            Dim intGetVal As Integer = 0
            Dim XmlNodeEnvironments As XmlNodeList = Nothing

            '----------------------------
            '--- 設定ファイルデータ確認 ---
            '----------------------------
            XmlNodeEnvironments = _
                Me.m_XmlConfigInfo.GetElementsByTagName(C_ENVIRONMENTS_MAXPOINTS)

            If (0 < XmlNodeEnvironments.Count) Then
                Dim blRslt As Boolean

                '--- 1. 値があるか確認する
                Dim strMaxPoints As String = Me.GetEnvironments(C_ENVIRONMENTS_MAXPOINTS)
                blRslt = Integer.TryParse(strMaxPoints, intGetVal)

                If Not (blRslt) Then
                    GoTo ChkMaxPointsExit
                End If

                '--- 2. 値が1〜255の範囲内にあるか確認する
                If (1 <= intGetVal And intGetVal <= 255) Then blResult = True

            Else
                blResult = True

            End If

ChkMaxPointsExit:

        Catch ex As Exception
            blResult = False

        Finally

        End Try

        Return blResult
    End Function
    '***********************************************************************/
    '/** @brief      端末id属性チェック
    '/** @par        機能概要：端末id属性をチェックする
    '/** @param[in]  strTermId            端末id
    '/** @retval     True   取得OK
    '/** @retval     False  取得NG
    '***********************************************************************/
    Public Function ChkTermId(ByVal strTermId As String) As Boolean
        ' Accepts a positive integer, optionally followed by a hyphen and a suffix from 1 to 3.
        ' For example, 5 and 5-3 pass, while 0, 5-0, 5-4, 5- and 5-1-1 fail. The method is public,
        ' and ChkPntId applies the same rule to point ids.
        Dim blResult As Boolean = True

        Try
            Dim iCheckVal As Integer = 0
            Dim arlValues() As String = Nothing

            '--- スレーブコード（必須）⇒ITR（オプション）
            arlValues = strTermId.Split("-"c)

            ' An id with two or more hyphens splits into three or more parts and is rejected here.
            ' An empty id splits into one empty part and fails TryParse below.
            If (0 = arlValues.Length) _
                Or (2 < arlValues.Length) Then
                blResult = False
                GoTo ChkTermIdExit
            End If

            ' Each part is parsed separately. The base number is limited only by the Integer
            ' range, while index 1, the suffix, is capped at 3.
            For i As Integer = 0 To arlValues.Length - 1
                blResult = Integer.TryParse(arlValues(i), iCheckVal)

                If (blResult) Then
                    If iCheckVal <= 0 Then
                        'NG
                        blResult = False
                        GoTo ChkTermIdExit

                    ElseIf (i = 1) And (3 < iCheckVal) Then
                        blResult = False
                        GoTo ChkTermIdExit

                    End If

                Else
                    blResult = False
                    GoTo ChkTermIdExit
                End If

            Next

ChkTermIdExit:

        Catch ex As Exception
            blResult = False

        Finally

        End Try

        Return blResult
    End Function
    '***********************************************************************/
    '/** @brief      機器名属性チェック
    '/** @par        機能概要：機器名属性をチェックする
    '/** @param[in]  strName        機器名
    '/** @retval     True   取得OK
    '/** @retval     False  取得NG
    '***********************************************************************/
    Private Function ChkTermName(ByVal strName As String) As Boolean
        ' Measures the name in bytes of Encoding.Default, not in characters, so a character that
        ' encodes to two bytes uses two of the 40. An empty name passes, and Nothing throws and
        ' returns False. ChkPntName applies the same 40-byte limit to point names.
        Dim blResult As Boolean = False

        Try
            Dim intCount As Integer = System.Text.Encoding.Default.GetByteCount(strName)
            If (intCount <= 40) Then
                blResult = True
            End If

        Catch ex As Exception
            blResult = False

        Finally

        End Try

        Return blResult

    End Function
    '***********************************************************************/
    '/** @brief      スレーブアドレス属性チェック
    '/** @par        機能概要：スレーブアドレス属性をチェックする
    '/** @param[in]  strSlaveAddr        スレーブアドレス
    '/** @retval     True   取得OK
    '/** @retval     False  取得NG
    '***********************************************************************/
    Private Function ChkSlaveAddr(ByVal strSlaveAddr As String) As Boolean
        ' The slave address must be integer text from 1 to 255; 0 and 256 are rejected.
        Dim blResult As Boolean = False

        Try
            Dim blRslt As Boolean
            Dim iSlaveAddrVal As Integer = 0

            '--- 1〜255値のみ
            blRslt = Integer.TryParse(strSlaveAddr, iSlaveAddrVal)

            If blRslt Then
                If (1 <= iSlaveAddrVal And iSlaveAddrVal <= 255) Then
                    blResult = True
                End If
            End If

        Catch ex As Exception
            blResult = False

        Finally

        End Try

        Return blResult
    End Function
    '***********************************************************************/
    '/** @brief      機種コード属性チェック
    '/** @par        機能概要：機種コード属性をチェックする
    '/** @param[in]  strModelCode        機種コード
    '/** @retval     True   取得OK
    '/** @retval     False  取得NG
    '***********************************************************************/
    Private Function ChkModelCode(ByVal strModelCode As String) As Boolean
        ' A model code must be exactly four bytes in Encoding.Default and must parse as
        ' hexadecimal. 0000 is accepted outright. Any other code must equal, case-sensitively, the
        ' first element of one of the String arrays from gClsModelInfo.GetModels, so 00A1 passes
        ' only if that list contains 00A1 exactly, not 00a1.
        Dim blResult As Boolean = False

        Try
            Dim blRslt As Boolean
            Dim iModelCodeVal As Long = 0

            ' The byte-length test comes before parsing, so 1A and 01A2B fail early. Any four
            ' hexadecimal digits lie between 0 and 65535, which the range test below accepts.
            If (4 = System.Text.Encoding.Default.GetByteCount(strModelCode)) Then

                '--- 1. 16進数値のみの確認する
                blRslt = Long.TryParse(strModelCode, NumberStyles.HexNumber, Nothing, iModelCodeVal)

                If blRslt Then
                    If (0 <= iModelCodeVal _
                        And iModelCodeVal <= 65535) Then

                        '--- 2. ００００でありません場合、連続モデルコードのどれかに一致するかどうか確認する
                        If 0 <> String.Compare("0000", strModelCode) Then
                            '--- 1）連続モデルコード一覧を取得する
                            Dim ArLstModelCode As ArrayList = gClsModelInfo.GetModels()

                            '--- 2）チェックする
                            For Each objModel As String() In ArLstModelCode
                                ' The loop stops at the first matching entry. When no entry
                                ' matches, blResult stays False.
                                If 0 = _
                                    String.Compare(strModelCode, objModel(0)) Then
                                    blResult = True
                                    GoTo ChkModelCodeExit
                                End If
                            Next

                        Else
                            '--- 2-1. ００００でありの場合
                            blResult = True
                        End If

                    End If
                End If

            End If

ChkModelCodeExit:

        Catch ex As Exception
            blResult = False

        Finally

        End Try

        Return blResult
    End Function
    '***********************************************************************/
    '/** @brief      点id属性チェック
    '/** @par        機能概要：点id属性をチェックする
    '/** @param[in]  strPntId             点ID
    '/** @retval     True   取得OK
    '/** @retval     False  取得NG
    '***********************************************************************/
    Private Function ChkPntId(ByVal strPntId As String) As Boolean
        ' Point ids follow the same format as terminal ids, as checked by ChkTermId.
        Dim blResult As Boolean = False

        Try
            Return Me.ChkTermId(strPntId)

        Catch ex As Exception
            blResult = False

        Finally

        End Try

        Return blResult
    End Function
    '***********************************************************************/
    '/** @brief      点の名称属性チェック
    '/** @par        機能概要：点の名称属性をチェックする
    '/** @param[in]  strName        機器名
    '/** @retval     True   取得OK
    '/** @retval     False  取得NG
    '***********************************************************************/
    Private Function ChkPntName(ByVal strName As String) As Boolean
        Dim blResult As Boolean = False

        Try
            Return Me.ChkTermName(strName)

        Catch ex As Exception
            blResult = False

        Finally

        End Try

        Return blResult
    End Function
    '***********************************************************************/
    '/** @brief      計測項目ID属性チェック
    '/** @par        機能概要：計測項目ID属性をチェックする
    '/** @param[in]  strMeaItemId        計測項目id
    '/**                 strModelCode        機種コード
    '/** @retval     True   取得OK
    '/** @retval     False  取得NG
    '***********************************************************************/
    Private Function ChkPntMeaItemId(ByVal strMeaItemId As String, ByVal strModelCode As String) As Boolean
        ' The id must parse to an integer of at least 1. It must then appear, as the identical
        ' string, in the list from gClsModelInfo.GetMeasureItemIdList for the terminal's model
        ' code. So 0001 and 1 are both numerically valid, but only the spelling present in that
        ' list passes.
        Dim blResult As Boolean = False

        Try
            '--- 0001からはじめ自然数値のみ
            Dim blRslt As Boolean
            Dim iMeaItemId As Integer = 0

            blRslt = Integer.TryParse(strMeaItemId, iMeaItemId)

            If blRslt Then
                If (1 <= iMeaItemId) Then

                    '--- MeasureItemdata.xmlに定義された計測項目IDかどうかを確認する
                    Dim ArLstMeaItem As ArrayList = gClsModelInfo.GetMeasureItemIdList(strModelCode)

                    ' The loop does not stop at a match, and a later non-matching entry does not
                    ' reset blResult, so any single match is enough.
                    For Each itm As String In ArLstMeaItem
                        If (itm.Equals(strMeaItemId)) Then
                            blResult = True
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            blResult = False

        Finally

        End Try

        Return blResult
    End Function
    '***********************************************************************/
    '/** @brief      レジスタアドレス属性チェック
    '/** @par        機能概要：レジスタアドレス属性をチェックする
    '/** @param[in]  strRegAddr        レジスタアドレス
    '/** @retval     True:  値OK
    '/** @retval     False: 値NG
    '***********************************************************************/
    Private Function ChkPntRegAddr(ByVal strRegAddr As String) As Boolean
        ' The register address must be integer text from 0 to 65535. Zero is allowed here, unlike
        ' for the slave address.
        Dim blResult As Boolean = False

        Try
            '--- 0から65535
            Dim blRslt As Boolean
            Dim iMeaRegAddr As Integer = 0

            blRslt = Integer.TryParse(strRegAddr, iMeaRegAddr)

            If blRslt Then
                If (0 <= iMeaRegAddr And iMeaRegAddr <= 65535) Then
                    blResult = True
                End If
            End If

        Catch ex As Exception
            blResult = False

        Finally

        End Try

        Return blResult
    End Function
    '***********************************************************************/
    '/** @brief      レジスタ長属性チェック
    '/** @par        機能概要：レジスタ長属性をチェックする
    '/** @param[in]  strRegLen        レジスタ長
    '/** @retval     True:  値OK
    '/** @retval     False: 値NG
    '***********************************************************************/
    Private Function ChkPntRegLen(ByVal strRegLen As String) As Boolean
        ' The register length must be 1 or 2. It also selects the upper bound used in
        ' ChkPntMaxCnt.
        Dim blResult As Boolean = False

        Try
            '--- 1、２のどれか
            Dim blRslt As Boolean
            Dim iMeaRegLen As Integer = 0

            blRslt = Integer.TryParse(strRegLen, iMeaRegLen)
            If blRslt Then
                Select Case iMeaRegLen
                    Case 1
                    Case 2
                    Case Else
                        GoTo ChkPntRegLenExit
                End Select
                blResult = True
            End If

ChkPntRegLenExit:

        Catch ex As Exception
            blResult = False

        Finally

        End Try

        Return blResult
    End Function
    '***********************************************************************/
    '/** @brief      計測種別属性チェック
    '/** @par        機能概要：計測種別属性をチェックする
    '/** @param[in]  strMeaType        計測種別
    '/** @retval     True:  値OK
    '/** @retval     False: 値NG
    '***********************************************************************/
    Private Function ChkPntMeaType(ByVal strMeaType As String) As Boolean
        ' The measure type must be 0 or 1. ChkTerminals uses the value 1 to require and check
        ' MaximumCountValue.
        Dim blResult As Boolean = False

        Try
            '--- 0、１のどれか
            Dim blRslt As Boolean
            Dim iMeasureType As Integer = 0

            blRslt = Integer.TryParse(strMeaType, iMeasureType)
            If blRslt Then
                Select Case iMeasureType
                    Case 0
                    Case 1
                    Case Else
                        GoTo ChkMeaTypeExit
                End Select
                blResult = True
            End If

ChkMeaTypeExit:

        Catch ex As Exception
            blResult = False

        Finally

        End Try

        Return blResult
    End Function
    '***********************************************************************/
    '/** @brief      機器単位属性をチェックする
    '/** @par        機能概要：機器単位属性チェック
    '/** @param[in]  strUnit          機器単位
    '/** @retval     True  値OK
    '/** @retval     False 値NG
    '***********************************************************************/
    Private Function ChkPntUnit(ByVal strUnit As String) As Boolean
        ' The unit is limited to 10 bytes in Encoding.Default. An empty unit passes, so a missing
        ' Unit element is caught only by ChkPointTags.
        Dim blResult As Boolean = False

        Try
            Dim intCount As Integer = System.Text.Encoding.Default.GetByteCount(strUnit)

            If (intCount <= 10) Then
                blResult = True
            End If

        Catch ex As Exception
            blResult = False

        Finally

        End Try

        Return blResult
    End Function
    '***********************************************************************/
    '/** @brief      倍率属性チェック
    '/** @par        機能概要：倍率属性をチェックする
    '/** @param[in]  strMultiplier        倍率
    '/** @retval     True:  値OK
    '/** @retval     False: 値NG
    '***********************************************************************/
    Private Function ChkPntMultiplier(ByVal strMultiplier As String) As Boolean
        ' Decimal.TryParse uses the current culture, so the decimal separator it accepts depends
        ' on system settings. The value must lie from 0.0000001 to 1000000: 0.5 passes, while 0
        ' and negative values fail.
        Dim blResult As Boolean = False

        Try
            '--- 0.0000001〜1000000
            Dim blRslt As Boolean
            Dim decMeaMultiplier As Decimal = 0

            blRslt = Decimal.TryParse(strMultiplier, decMeaMultiplier)

            If blRslt Then
                If (0.0000001 <= decMeaMultiplier _
                       And decMeaMultiplier <= 1000000) Then
                    blResult = True
                End If
            End If

        Catch ex As Exception
            blResult = False

        Finally

        End Try

        Return blResult


    End Function
    '***********************************************************************/
    '/** @brief      小数点以下桁数属性チェック
    '/** @par        機能概要：小数点以下桁数属性をチェックする
    '/** @param[in]  strDecimal        小数点以下桁数
    '/** @retval     True:  値OK
    '/** @retval     False: 値NG
    '***********************************************************************/
    Private Function ChkPntDecimal(ByVal strDecimal As String) As Boolean
        ' Decimal places must be integer text from 0 to 14; 15 is rejected.
        Dim blResult As Boolean = False

        Try
            '--- 0〜14
            Dim blRslt As Boolean
            Dim iDecimal As Integer = 0

            blRslt = Integer.TryParse(strDecimal, iDecimal)
            If blRslt Then
                If (0 <= iDecimal And iDecimal <= 14) Then
                    blResult = True
                End If
            End If

        Catch ex As Exception
            blResult = False

        Finally

        End Try

        Return blResult
    End Function
    '***********************************************************************/
    '/** @brief      積算計測最大数属性チェック
    '/** @par        機能概要：積算計測最大数属性をチェックする
    '/** @param[in]  strMaxCnt        最大数
    '/**                 strRegLen        レジスタ長 
    '/** @retval     True:  値OK
    '/** @retval     False: 値NG
    '***********************************************************************/
    Private Function ChkPntMaxCnt(ByVal strMaxCnt As String, ByVal strRegLen As String) As Boolean
        ' Parses as Long, so values above the Integer range fail the range comparison rather than
        ' the parse. Register length 1 allows 1 to 32767; any other length text, including 2,
        ' allows 1 to 2147483647. So 40000 fails with length 1 and passes with length 2.
        Dim blResult As Boolean = False
        Try
            Dim blRslt As Boolean
            Dim lngMax As Long = 0

            blRslt = Long.TryParse(strMaxCnt, lngMax)
            If blRslt Then
                If (strRegLen.Equals("1")) Then
                    If (1 <= lngMax And lngMax <= 32767) Then
                        blResult = True
                    End If
                Else
                    If (1 <= lngMax And lngMax <= 2147483647) Then
                        blResult = True
                    End If
                End If
            End If

        Catch ex As Exception
            blResult = False

        Finally

        End Try

        Return blResult
    End Function
    '***********************************************************************/
    '/** @brief      id一覧取得
    '/** @par        機能概要：id一覧を取得する
    '/** @param[in]  strElementPath       属性一覧を取得するパス
    '/** @param[in]  strAttribute         属性タグ
    '/** @param[in]  iType                0:全てのタグは対象:算索後読込する、1:指定のタグは対象
    '/** @retval     ids一覧
    '***********************************************************************/
    Private Function GetIdList(ByVal strElementPath As String, _
                                        ByVal strAttribute As String, _
                                        ByVal iType As Integer) As ArrayList
        ' Finds a container by tag name (iType 0) or by XPath (iType 1) and takes only the first
        ' match. It collects the id attribute of each direct child whose name equals strAttribute,
        ' skipping children with other names. A matching child without an id contributes an empty
        ' string. No match, or an exception, gives an empty list.
        Dim ArLstResult As New ArrayList

        ArLstResult.Clear()
        Try
            Dim xmlNodeListTerminals As XmlNodeList = Nothing
            Dim xmlElementTerminals As XmlElement = Nothing
            Dim xmlNodeListChildNodes As XmlNodeList = Nothing
            Dim blFound As Boolean
            Dim strNodeName As String
            Dim strNodeAttrName As String

            If (0 = iType) Then
                xmlNodeListTerminals = Me.m_XmlConfigInfo.GetElementsByTagName(strElementPath)
            Else
                xmlNodeListTerminals = Me.m_XmlConfigInfo.SelectNodes(strElementPath)
            End If

            If (0 < xmlNodeListTerminals.Count) Then
                ' The cast assumes the first match is an element. An XPath that selects an
                ' attribute or text node makes the cast throw, and the Catch turns that into an
                ' empty list.
                xmlElementTerminals = CType(xmlNodeListTerminals.Item(0), XmlElement)
                xmlNodeListChildNodes = Nothing
                xmlNodeListChildNodes = xmlElementTerminals.ChildNodes
                For iIndex1 As Integer = 0 To xmlNodeListChildNodes.Count - 1
                    blFound = False
                    strNodeName = xmlNodeListChildNodes.Item(iIndex1).Name
                    If (0 = String.Compare(strAttribute, strNodeName)) Then
                        For iIndex2 As Integer = 0 To xmlNodeListChildNodes.Item(iIndex1).Attributes.Count - 1
                            strNodeAttrName = ""
                            strNodeAttrName = xmlNodeListChildNodes.Item(iIndex1).Attributes(iIndex2).Name
                            If (0 = String.Compare(C_ID, strNodeAttrName)) Then
                                '-------------------------
                                '--- id追加する ---
                                '-------------------------
                                ArLstResult.Add(xmlNodeListChildNodes.Item(iIndex1).Attributes(iIndex2).Value)
                                blFound = True
                                Exit For
                            End If
                        Next

                        ' The placeholder keeps one entry per matching child, so indices stay
                        ' aligned with the child elements. ChkTermId later rejects the empty id.
                        If Not blFound Then
                            ArLstResult.Add("")
                        End If

                    End If
                Next
            End If

        Catch ex As Exception
            ' Any partial list is discarded, so callers receive either every id or none.
            ArLstResult.Clear()

        Finally

        End Try

        Return ArLstResult

    End Function
    '***********************************************************************/
    '/** @brief      属性値取得
    '/** @par        機能概要：属性値を取得する
    '/** @param[in]  strElementPath        属性一覧を取得するパス
    '/** @param[in]  strElement            属性名称
    '/** @param[in]  iType                 0:全てのタグは対象:算索後読込する、1:指定のタグは対象
    '/** @retval     属性値
    '***********************************************************************/
    Private Function GetAttribute(ByVal strElementPath As String, _
                                           ByVal strElement As String, _
                                           Optional ByVal iType As Integer = 0) As String
        ' Returns the InnerText of the first direct child named strElement under the first
        ' container. InnerText joins all descendant text, so a child with nested elements returns
        ' their combined text. A missing container, a missing child or an exception gives an empty
        ' string, so callers cannot tell an empty value from an absent one.
        Dim strResult As String = ""

        Try
            Dim xmlElementTerminals As XmlElement
            Dim nodeListTerminals As XmlNodeList
            Dim nodeListTarget As XmlNodeList
            Dim strNodeName As String

            nodeListTarget = Nothing
            nodeListTerminals = Nothing

            ' With iType 0, strElementPath is a tag name such as CommSettings and the search
            ' covers the whole document. With any other value it is an XPath expression, as used
            ' for terminal and point paths.
            If (0 = iType) Then
                nodeListTarget = Me.m_XmlConfigInfo.GetElementsByTagName(strElementPath)
            Else
                nodeListTarget = Me.m_XmlConfigInfo.SelectNodes(strElementPath)
            End If

            If (0 < nodeListTarget.Count) Then
                xmlElementTerminals = CType(nodeListTarget.Item(0), XmlElement)
                nodeListTerminals = xmlElementTerminals.ChildNodes

                For iIndex As Integer = 0 To nodeListTerminals.Count - 1
                    strNodeName = nodeListTerminals.Item(iIndex).Name

                    ' String.Compare without options is case-sensitive, so a child named
                    ' commportno does not match CommPortNo.
                    If (0 = String.Compare(strNodeName, strElement)) Then
                        strResult = nodeListTerminals.Item(iIndex).InnerText
                        Exit For
                    End If
                Next
            End If

        Catch ex As Exception
            strResult = ""

        Finally

        End Try

        Return strResult
    End Function
    '***********************************************************************/
    '/** @brief      属性値セット
    '/** @par        機能概要：属性値をセットする
    '/** @param[in]  strElementPath        属性一覧を取得するパス
    '/** @param[in]  strElement            属性名称
    '/** @param[in]  strAttribute          属性値
    '/** @param[in]  iType                 0:全てのタグは対象:算索後読込する、1:指定のタグは対象
    '/** @retval     True:  定義情報を正常に設定できた
    '/** @retval     False: 定義情報を設定できない
    '***********************************************************************/
    Private Function SetAttribute(ByVal strElementPath As String, _
                                           ByVal strElement As String, _
                                           ByVal strAttribute As String, _
                                           Optional ByVal iType As Integer = 0) As Boolean
        ' Overwrites the text of the first direct child named strElement under the first
        ' container. Missing containers or children are not created and still return True, so True
        ' means only that no exception occurred. False comes from exceptions such as an invalid
        ' XPath.
        Dim blResult As Boolean = False

        Try
            Dim xmlElementTerminals As XmlElement
            Dim nodeListTerminals As XmlNodeList
            Dim nodeListTarget As XmlNodeList
            Dim strNodeName As String

            nodeListTarget = Nothing
            nodeListTerminals = Nothing

            If (0 = iType) Then
                nodeListTarget = Me.m_XmlConfigInfo.GetElementsByTagName(strElementPath)
            Else
                nodeListTarget = Me.m_XmlConfigInfo.SelectNodes(strElementPath)
            End If

            If (0 < nodeListTarget.Count) Then
                xmlElementTerminals = CType(nodeListTarget.Item(0), XmlElement)
                nodeListTerminals = xmlElementTerminals.ChildNodes

                For iIndex As Integer = 0 To nodeListTerminals.Count - 1
                    strNodeName = nodeListTerminals.Item(iIndex).Name
                    ' Setting InnerText replaces all existing content of the child, including any
                    ' nested elements, with a single text node.
                    If (0 = String.Compare(strNodeName, strElement)) Then
                        nodeListTerminals.Item(iIndex).InnerText = strAttribute
                        Exit For

                    End If
                Next
            End If

            blResult = True

        Catch ex As Exception
            blResult = False

        Finally

        End Try

        Return blResult
    End Function
    '***********************************************************************/
    '/** @brief      要素と子要素を削除
    '/** @par        機能概要：要素と子要素を削除する
    '/** @param[in]  strElementPath         属性一覧を取得するパス
    '/** @param[in]  strElement             要素名称
    '/** @param[in]  strAttribute           対象属性
    '/** @param[in]  iType                  0:全てのタグは対象:算索後読込する、1:指定のタグは対象
    '/** @retval     True:  定義情報を正常に設定できた
    '/** @retval     False: 定義情報を設定できない
    '***********************************************************************/
    Private Function DeleteElement(ByVal strElementPath As String, _
                                              ByVal strElement As String, _
                                              ByVal strAttribute As String, _
                                              Optional ByVal iType As Integer = 0) As Boolean
        ' Removes the first direct child named strElement whose id attribute equals strAttribute.
        ' The container is the first one found by tag name (iType 0) or by XPath (iType 1). The
        ' comparison is exact and case-sensitive, so 5 does not remove 05. Finding nothing still
        ' returns True.
        Dim blResult As Boolean = False
        Try
            Dim xmlElementTerminals As XmlElement
            Dim nodeListTerminals As XmlNodeList = Nothing
            Dim nodeListTarget As XmlNodeList = Nothing
            Dim strNodeName As String
            Dim blFound As Boolean


            If (0 = iType) Then
                nodeListTarget = Me.m_XmlConfigInfo.GetElementsByTagName(strElementPath)
            Else
                nodeListTarget = Me.m_XmlConfigInfo.SelectNodes(strElementPath)
            End If

            If (0 < nodeListTarget.Count) Then
                xmlElementTerminals = CType(nodeListTarget.Item(0), XmlElement)
                nodeListTerminals = xmlElementTerminals.ChildNodes
                blFound = False

                For iIndex1 As Integer = 0 To nodeListTerminals.Count - 1
                    strNodeName = nodeListTerminals.Item(iIndex1).Name

                    If (0 = String.Compare(strElement, strNodeName)) Then
                        Dim strNodeAttrName As String

                        For iIndex2 As Integer = 0 To nodeListTerminals.Item(iIndex1).Attributes.Count - 1
                            strNodeAttrName = ""
                            strNodeAttrName = nodeListTerminals.Item(iIndex1).Attributes(iIndex2).Name
                            If (0 = String.Compare(C_ID, strNodeAttrName)) Then
                                If (0 = String.Compare(strAttribute, nodeListTerminals.Item(iIndex1).Attributes(iIndex2).Value)) Then

                                    ' The child is removed while ChildNodes is being iterated, and
                                    ' that list is live. blFound then breaks out of both loops at
                                    ' once, so no further indices are read after the list has
                                    ' shifted.
                                    nodeListTarget.Item(0).RemoveChild(nodeListTerminals.Item(iIndex1))
                                    blFound = True
                                    Exit For
                                End If
                            End If
                        Next
                    End If

                    If (blFound) Then
                        Exit For
                    End If
                Next
            End If

            blResult = True

        Catch ex As Exception
            blResult = False

        Finally

        End Try

        Return blResult
    End Function
    '***********************************************************************/
    '/** @brief      構成端末id一覧確認
    '/** @par        機能概要：構成端末id一覧を確認する
    '/** @param[in]  strId           チェックする機器id
    '/** @retval     True   設定ファイル(ConfigInfo.xml)が取得できる
    '/** @retval     False  設定ファイル(ConfigInfo.xml)が取得できない
    '***********************************************************************/
    Private Function ChkTerminalIdList(ByVal strId As String) As Boolean
        ' True when strId exactly equals one of the ids from GetTerminalIdList. An empty terminal
        ' list gives False. SetTerminal uses the result to choose between update or delete on one
        ' side and insertion on the other.
        Dim blResult As Boolean = False
        Dim arIdList As ArrayList

        Try
            'i. 構成端末id一覧を確認する
            arIdList = Me.GetTerminalIdList
            For i As Integer = 0 To arIdList.Count - 1
                If strId.Equals(CType(arIdList.Item(i), String)) Then
                    blResult = True
                    Exit For
                End If
            Next

        Catch ex As Exception
            blResult = False

        Finally

        End Try

        Return blResult
    End Function
    '***********************************************************************/
    '/** @brief      構成点一覧確認
    '/** @par        機能概要：構成点一覧を確認する
    '/** @param[in]  strPntId           チェックする点id
    '/** @retval     True   設定ファイル(ConfigInfo.xml)が取得できる
    '/** @retval     False  設定ファイル(ConfigInfo.xml)が取得できない
    '***********************************************************************/
    Private Function ChkPointIdList(ByVal strTermId As String, _
                                                             ByVal strPntId As String) As Boolean
        ' Same test for a point id within one terminal's Points element. For an unknown terminal
        ' the list is empty, so SetPoint takes its insertion branch.
        Dim blResult As Boolean = False
        Dim arPointIdList As ArrayList

        Try
            'i. 構成点一覧を確認する
            arPointIdList = Me.GetPointIdList(strTermId)
            For i As Integer = 0 To arPointIdList.Count - 1
                If strPntId.Equals(CType(arPointIdList.Item(i), String)) Then
                    blResult = True
                    Exit For
                End If
            Next

        Catch ex As Exception
            blResult = False

        Finally

        End Try

        Return blResult
    End Function


#End Region

#End Region

#Region " ICloneable メンバー "
    ''' <summary>
    ''' The ICloneable implementation is a shallow MemberwiseClone. A copy obtained through the
    ''' interface shares the same XmlDocument with the original, so edits made through either are
    ''' visible in both.
    ''' </summary>
    Private Function Clone() As Object Implements System.ICloneable.Clone
        Return Me.MemberwiseClone
    End Function
    ''' <summary>
    ''' Produces an independent copy: after the shallow clone, the document field is replaced with a
    ''' cloned XmlDocument. SetTerminal or SetPoint on the copy therefore do not change the
    ''' original. The source document must not be Nothing, or the Clone call throws.
    ''' </summary>
    Public Function DeepCopy() As ClsConfigInfo
        Dim Cln As ClsConfigInfo = CType(Me.Clone, ClsConfigInfo)
        Cln.m_XmlConfigInfo = CType(Me.m_XmlConfigInfo.Clone, XmlDocument)
        Return Cln
    End Function

#End Region

    ''' <summary>
    ''' Accepts an empty string, a single hyphen, or one character whose code minus 64 lies from 1
    ''' to 26, which covers the uppercase letters A to Z. For example, C gives 67 - 64 = 3 and
    ''' passes, lowercase c gives 99 - 64 = 35 and fails, and AB fails on length.
    ''' </summary>
    Private Function ChkCircuitNo(ByVal strCircuitNum As String) As Boolean
        Dim blResult As Boolean = False

        Try
            Dim iCheckVal As Integer = 0

            If strCircuitNum.Equals("-") Then
                blResult = True
            Else
                If strCircuitNum.Equals("") Then
                    blResult = True
                Else
                    If strCircuitNum.Length = 1 Then
                        iCheckVal = Asc(strCircuitNum) - 64
                        If iCheckVal >= 1 And iCheckVal <= 26 Then
                            blResult = True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            blResult = False

        Finally

        End Try

        Return blResult
    End Function

End Class
