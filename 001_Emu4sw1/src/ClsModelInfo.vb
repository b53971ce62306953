' Loads every hex-named XML model definition in one folder into a sorted list keyed by file name,
' validates each document's sections and field values, and answers lookups of items, sub-items and
' list items by id. ReadFileData drives ReadFile and CheckFileData; CheckFileData calls the
' validators, which read values through the same getters the rest of the program uses, and those
' all end in GetIdList or GetAttribute. Every getter first calls SetActiveXmlDocument, which
' stores the selected document per managed thread in ActiveXmlDocDic, so m_ActiveXmlDoc is
' meaningful only after that call on the same thread. ChkRangeMain, ChkRange and
' CalculationDefaultValue turn percentage limits into absolute ones using the defaults and
' multipliers of other config items that a field names by id.
Option Explicit On

Imports System.IO
Imports System.Xml


Imports System.Collections.Generic


''' <summary>
''' Callers never hold an XmlDocument: every public getter takes the model code, selects that
''' model's document for the calling thread and reads from it, so the active document after any call
''' is the last model that call touched. Lists returned by the getters are positional ArrayLists
''' whose index meanings are fixed by the order of their Add calls.
''' </summary>
Public Class ClsModelInfo
#Region "コンストラクタ"
    ''' <summary>
    ''' 【機能】コンストラクタ
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

        ' Starts with no models, so every getter returns an empty list or empty string until
        ' ReadFileData has loaded a folder.
        Try
            m_salModelInfo = New SortedList(Of String, XmlDocument)
            m_salModelInfo.Clear()
        Catch ex As Exception

        End Try

    End Sub

#End Region


#Region "定数"
    Private Const C_DELIMETED_FOLDER As String = "\"

    ''' <summary>
    ''' Section element names. Lookups build descendant XPaths such as //ConfigItems from them, so
    ''' the first matching element anywhere in the document is the one read; CheckFileData requires
    ''' ModelInfo, MultiplierItems, ConfigItems and MeasureItems in every model.
    ''' </summary>
    Private Const C_MODELINFO As String = "ModelInfo"                               'ヘッダ情報
    Private Const C_MULTIPLIERITEMS As String = "MultiplierItems"                   '乗数データ設定
    Private Const C_CONFIGITEMS As String = "ConfigItems"                           '条件設定
    Private Const C_MEASUREITEMS As String = "MeasureItems"                         '計測データ設定

    Private Const C_LISTITEMS As String = "ListItems"                               'リストデータ設定
    Private Const C_ITEM As String = "Item"                                         'アイテムタグ
    Private Const C_SUBITEM As String = "SubItem"                                   'サブアイテムタグ
    Private Const C_LISTITEM As String = "ListItem"                                 'リストアイテムタグ
    Private Const C_ID As String = "id"

    ''' <summary>
    ''' Required only when the model's UnitType attribute is '1'; CheckFileData then also checks
    ''' each MainUnitItems entry against the loaded models and checks the CircuitInfo values.
    ''' </summary>
    Private Const C_MAINUNITITEMS As String = "MainUnitItems"                       '制御対象機器情報
    Private Const C_CIRCUITINFO As String = "CircuitInfo"                           '1軸構造内蔵機器回路情報

    ''' <summary>
    ''' Optional section: CheckFileData passes a model without it, but when present it must hold at
    ''' least one valid Item.
    ''' </summary>
    Private Const C_DIRECTVOLTAGEITEMS As String = "DirectVoltageItems"             '直接相電圧表示用データ設定

    'ヘッダ情報
    Private Const C_MODELINFO_PRODUCTNAME As String = "ProductName"                 '製品名
    ''' <summary>
    ''' ProductName and ModelName are child elements of ModelInfo read with GetAttribute, whereas
    ''' UnitType is an XML attribute on the ModelInfo element read by GetUnitType; ModelCode and
    ''' SubFront are child elements of each MainUnitItems Item.
    ''' </summary>
    Private Const C_MODELINFO_MODELNAME As String = "ModelName"                     '型名記号
    Private Const C_MODELINFO_UNITTYPE As String = "UnitType"                       'ユニット識別
    Private Const C_MODELINFO_MODELCODE As String = "ModelCode"                     '型名番号
    Private Const C_MODELINFO_SUBFRONT As String = "SubFront"                       'サブユニット割付開始FRONT

    '乗数データ設定
    Private Const C_MULTIPLIERITEMS_REGADR As String = "RegisterAddress"            'レジスタアドレス

    '条件設定
    Private Const C_CONFIGITEMS_NAME As String = "Name"                             '項目名
    ''' <summary>
    ''' Child element names of a ConfigItems SubItem. GetConfigItem returns their text in a fixed
    ''' order, Name at index 0 through the two-circuit tag number at index 24, and ChkConfigItems
    ''' and CalculationDefaultValue read them by that index, so new fields belong at the end.
    ''' </summary>
    Private Const C_CONFIGITEMS_REGADR As String = "RegisterAddress"                'レジスタアドレス
    Private Const C_CONFIGITEMS_REGLEN As String = "RegisterLength"                 'レジスタ長
    Private Const C_CONFIGITEMS_SETTYPE As String = "SetType"                       '設定入力タイプ
    Private Const C_CONFIGITEMS_MINIMUMVALUE As String = "MinimumValue"             '設定値の下限
    Private Const C_CONFIGITEMS_MAXIMUMVALUE As String = "MaximumValue"             '設定値の上限
    Private Const C_CONFIGITEMS_DEFAULTVALUE As String = "DefaultValue"             'デフォルト設定値
    Private Const C_CONFIGITEMS_UNIT As String = "Unit"                             '単位

    ''' <summary>
    ''' Child elements of a ListItem; GetConfigItem returns Display at index 0 and Value at index 1
    ''' when a ListItem id is given.
    ''' </summary>
    Private Const C_CONFIGITEMS_DISPLAY As String = "Display"                       '表示項目
    Private Const C_CONFIGITEMS_VALUE As String = "Value"                           '設定値

    ''' <summary>
    ''' Optional SubItem fields from here on: an empty or missing element passes its check, and the
    ''' tag-number fields hold config Item ids that ChkRangeMain and CalculationDefaultValue look up
    ''' with GetConfigDefaultAndMulti.
    ''' </summary>
    Private Const C_CONFIGITEMS_SHARDETYPE As String = "SharedType"                 '値の共有タイプ（項目【優先】区別）
    Private Const C_CONFIGITEMS_LINKITEMID As String = "LinkItemId"                 '関連項目ID（タグ番号）
    Private Const C_CONFIGITEMS_LINKITEMIDVALUE As String = "LinkItemIdValue"       '関連項目ID設定値
    Private Const C_CONFIGITEMS_RANGETYPE As String = "RangeType"                   'デフォルト設定値の範囲判定タイプ
    Private Const C_CONFIGITEMS_SPECIFIEDRANGE As String = "SpecifiedRange"         '判定時の第三値
    Private Const C_CONFIGITEMS_MULTIPLYINGFACTOR As String = "MultiplyingFactor"   'レンジ乗数
    Private Const C_CONFIGITEMS_PRIMARYVOLITEMID As String = "PrimaryVolItemId"     '一次電圧のタグ番号
    Private Const C_CONFIGITEMS_PRIMARYCURITEMID As String = "PrimaryCurItemId"     '一次電流のタグ番号
    Private Const C_CONFIGITEMS_PHASEWIRESYSTEMITEMID As String = "PhaseWireSystemItemId"                                 '相線系のタグ番号
    Private Const C_CONFIGITEMS_BROKENDOWNMULTIPLYINGFACTOR As String = "BrokenDownMultiplyingFactor"       '分担乗数
    Private Const C_CONFIGITEMS_SECONDVOLITEMID As String = "SecondVolItemId"                               '二次電圧のタグ番号
    Private Const C_CONFIGITEMS_VTYESNOITEMID As String = "VTYesNoItemId"                                   'VT有無のタグ番号
    Private Const C_CONFIGITEMS_PHASEWIRESYSTEMITEMID_2ND As String = "PhaseWireSystemItemId_2ndVolt"      '２次相電圧の相線系のタグ番号
    Private Const C_CONFIGITEMS_PRIMARYVOLITEMID_2ND As String = "PrimaryVolItemId_2ndVolt"                '２次相電圧の一次電圧のタグ番号
    Private Const C_CONFIGITEMS_PRIMARYVOLTYPE As String = "PrimaryVoltageType"                             '一次電圧種別
    Private Const C_CONFIGITEMS_SIDEITEMID As String = "Limitto3Side"                                       '3系/4系制限有りのタグ番号
    Private Const C_CONFIGITEMS_CIRCUITSYESNOITEMID As String = "Exsitionfor2Circuits"                     '2回路有無設問のタグ番号
    '計測データ設定
    Private Const C_MEASUREITEMS_NAME As String = "Name"                            '項目名
    ''' <summary>
    ''' Child elements of a MeasureItems Item, returned by GetMeasureItem at indexes 0 to 6 with
    ''' OverflowCheck at 7; MaximumCountValue is required only when MeasureType is '1'.
    ''' </summary>
    Private Const C_MEASUREITEMS_REGADR As String = "RegisterAddress"               'レジスタアドレス
    Private Const C_MEASUREITEMS_REGLEN As String = "RegisterLength"                'レジスタ長
    Private Const C_MEASUREITEMS_MEATYPE As String = "MeasureType"                  '計測値種別
    Private Const C_MEASUREITEMS_UNIT As String = "Unit"                            '単位
    Private Const C_MEASUREITEMS_MULTIPLIERID As String = "MultiplierId"            '計測実効値信号の乗数ID
    Private Const C_MEASUREITEMS_MAXCNTVALUE As String = "MaximumCountValue"        '計測値最大カウント値

    '直接相電圧表示用データ設定
    Private Const C_DIRECTVOLITEMS_PHASEWIRESYSTEM As String = "PhaseWireSystem"            '相線系
    ''' <summary>
    ''' All three child elements are required on every DirectVoltageItems Item and are returned by
    ''' GetDirectVoltageItem at indexes 0 to 2.
    ''' </summary>
    Private Const C_DIRECTVOLITEMS_PRIMARYVOLTYPE As String = "PrimaryVoltageType"          '１次電圧種別
    Private Const C_DIRECTVOLITEMS_PRIMARYVOL As String = "PrimaryVoltage"                  '1次電圧

    '条件設定 (追加)
    Private Const C_CONFIGITEMS_CIRCUITNUM As String = "CircuitNum"                 '1軸構造内回路数

    '1軸構造内蔵機器回路情報
    Private Const C_CIRCUITINFO_CIRCUITNUM As String = "CircuitNum"                 '回路数
    ''' <summary>
    ''' Child elements of CircuitInfo; GetCircuitNumAndOffsetValue returns CircuitNum then
    ''' OffsetValue, and ChkCircuitInfo requires a count of at least 1 and an offset from 0 to
    ''' 65535.
    ''' </summary>
    Private Const C_CIRCUITINFO_OFFSETVALUE As String = "OffsetValue"               'オフセット値

    '計測項目情報 (追加)
    Private Const C_MEASUREITEMS_LINKITEMID As String = "LinkItemId"                'リンク項目ID
    Private Const C_MEASUREITEMS_LINKITEMIDVALUE As String = "LinkItemIdValue"      'リンク項目値

    '条件設定のデフォルト値の範囲判定タイプ (追加)
    Private Const C_RANGETYPE_NON As Integer = 0                                    '0:範囲チェックなし
    ''' <summary>
    ''' A written RangeType must be 1, 2 or 3 to pass ChkConfigRangeType, so 0 appears only as the
    ''' fallback for an empty or unparsable value. ChkRangeMain treats that fallback as an unscaled
    ''' range, and CalculationDefaultValue returns an empty string for it.
    ''' </summary>
    Private Const C_RANGETYPE_CUL As Integer = 1                                    '1:（電流Atio）の範囲でチェック
    Private Const C_RANGETYPE_VOL As Integer = 2                                    '2:（電圧Wtio）の範囲でチェック
    Private Const C_RANGETYPE_LOAD As Integer = 3                                   '3:(負荷容量Wtio)の範囲でチェック

    ''' <summary>
    ''' Optional measure field: ChkOverflowCheck accepts only an empty value or the integer 1.
    ''' </summary>
    Private Const C_MEASUREITEMS_OVERFLOWCHECK As String = "OverflowCheck"          'オーバーフローチェック項目

#End Region
#Region "メンバー変数"
    ''' <summary>
    ''' Loaded documents keyed by file name without extension, exactly as written on disk. Only
    ''' documents that passed CheckFileData remain after ReadFileData returns, and the SortedList
    ''' keeps keys in its comparer's order rather than in file order.
    ''' </summary>
    Private m_salModelInfo As SortedList(Of String, XmlDocument)    'モデル番号毎のXMLドキュメント
    ''' <summary>
    ''' Active document per managed thread id, so two threads reading different models do not
    ''' overwrite each other's selection. Entries are replaced but never removed, so a thread that
    ''' reuses an id starts with the last document selected under it.
    ''' </summary>
    Private ActiveXmlDocDic As New Dictionary(Of Integer, XmlDocument)

    ''' <summary>
    ''' Returns Nothing when the calling thread has never selected a document or its last selection
    ''' found no model. Readers in this class select the model first, directly or through a getter;
    ''' a Nothing document makes the next member access throw into the caller's handler.
    ''' </summary>
    Private Property m_ActiveXmlDoc() As XmlDocument
        Get
            Dim curXmlDoc As XmlDocument = Nothing
            Try
                If ActiveXmlDocDic.TryGetValue(System.Threading.Thread.CurrentThread.ManagedThreadId(), curXmlDoc) = False Then
                    curXmlDoc = Nothing
                End If
            Catch ex As Exception
                curXmlDoc = Nothing
            End Try

            Return curXmlDoc
        End Get
        Set(ByVal value As XmlDocument)
            ' Item assignment adds the thread's entry on first use and replaces it afterwards.
            ActiveXmlDocDic.Item(System.Threading.Thread.CurrentThread.ManagedThreadId()) = value
        End Set

    End Property
#End Region

#Region "public関数"
    ''' <summary>
    ''' 【機能】モデルに対応するXMLファイルを読み込む
    ''' </summary>
    ''' <param name="strFolderName">格納位置</param>
    ''' <returns>
    ''' True:読込み完了
    ''' False:読込み失敗
    ''' </returns>
    ''' <remarks></remarks>
    Public Function ReadFileData(ByVal strFolderName As String) As Boolean

        ' Holds the CheckFileData result of the most recent file read in the first pass, and that
        ' is the return value: loading 10.xml successfully and then failing the check of 20.xml
        ' returns False even though model 10 stays loaded, and the retry pass after the loop does
        ' not change it.
        Dim strRet As Boolean = False
        Dim strModelName As String = ""
        Dim arLater As New List(Of String)
        Try

            ' Drops every model loaded earlier before the folder is read, so a missing folder,
            ' where GetFiles throws, returns False with no models at all.
            m_salModelInfo.Clear()

            '指定された格納場所内の全てのXMLファイルを取得する
            Dim astrPath() As String = Directory.GetFiles(strFolderName, _
                                                          "*.xml", _
                                                          SearchOption.TopDirectoryOnly)
            ' Read in name order, as Windows lists them, so a main model comes before its sub-unit models.
            Array.Sort(astrPath, StringComparer.OrdinalIgnoreCase)

            ' An empty folder leaves the return value False.
            If (0 <> astrPath.Length) Then
                For i As Integer = 0 To astrPath.Length - 1 Step 1
                    ' Only files whose name parses as a hexadecimal Int32 are loaded; HexNumber
                    ' allows leading and trailing white space but no 0x prefix or sign, and names
                    ' longer than eight hex digits overflow and are skipped. The parsed number is
                    ' discarded and the name text itself becomes the key.
                    Dim iTmpModelCode As Integer = -1
                    'ファイル名を取得
                    strModelName = Path.GetFileNameWithoutExtension(astrPath(i))   'ファイル名をモデルコードとする

                    '取得したファイル名が16進数であることをチェック
                    If Integer.TryParse(strModelName, _
                                        Globalization.NumberStyles.HexNumber, _
                                        Nothing, _
                                        iTmpModelCode) Then

                        'XMLを読込む
                        Dim bret As Boolean = False
                        ' ReadFile adds the parsed document to m_salModelInfo before any check,
                        ' because the checks look the model up by code; a file that does not parse
                        ' is never added, never checked and never retried.
                        bret = ReadFile(strModelName, astrPath(i))
                        If (True = bret) Then
                            ' CheckFileData reads through the lookup by model code, so it sees
                            ' exactly the document just added.
                            strRet = CheckFileData(strModelName)
                            If (False = strRet) Then
                                Dim index As Integer = -1
                                ' Removing the failed model keeps it out of GetModels and makes a
                                ' UnitType '1' model whose MainUnitItems names it fail
                                ' ChkMainUnitItems.
                                index = m_salModelInfo.IndexOfKey(strModelName)
                                If (index >= 0) Then
                                    m_salModelInfo.RemoveAt(index)
                                End If
                                ' Checked once more after the loop, when a main model whose file comes later is loaded.
                                arLater.Add(astrPath(i))
                            Else
                                strRet = True
                            End If
                        End If
                    End If
                    ' Lets the UI process messages between files; handlers that run here see only
                    ' the models loaded so far.
                    Application.DoEvents()
                Next i
                ' Retry pass in name order: each deferred file is parsed again from disk and
                ' checked now that the first pass has finished, and it is dropped again if it
                ' still fails. A deferred model that names another deferred model later in this
                ' list still fails, because that model is not yet back in the list.
                For Each strLater As String In arLater
                    strModelName = Path.GetFileNameWithoutExtension(strLater)
                    If ReadFile(strModelName, strLater) AndAlso False = CheckFileData(strModelName) Then
                        m_salModelInfo.Remove(strModelName)
                    End If
                Next
            End If
        Catch ex As Exception
            strRet = False
        Finally
        End Try
        Return strRet
    End Function

    ''' <summary>
    ''' Lists every loaded model as a two-element String array {model code, ModelName} in key order.
    ''' Models that remain after ReadFileData passed ChkModelInfo, so ModelName is not empty; an
    ''' exception ends the loop and returns the entries gathered so far.
    ''' </summary>
    Public Function GetModels() As ArrayList
        Dim arModels As New ArrayList

        arModels.Clear()
        Try
            ' Keys is a live view of the sorted list in comparer order.
            Dim arKeys As IList(Of String) = m_salModelInfo.Keys
            For i As Integer = 0 To arKeys.Count - 1 Step 1
                Dim isLocked As Boolean = False
                isLocked = SetActiveXmlDocument(arKeys.Item(i))
                If True = isLocked Then
                    Dim arItem As New ArrayList
                    Dim strItem(1) As String

                    arItem = GetProductModel(arKeys.Item(i))
                    If 0 < arItem.Count Then
                        strItem(0) = arKeys.Item(i)
                        strItem(1) = arItem.Item(1)
                        arModels.Add(strItem)
                    End If
                End If
            Next i
        Catch ex As Exception

        Finally
        End Try
        Return arModels
    End Function

    ''' <summary>
    ''' Returns {ProductName, ModelName} for one model, or an empty list when the model code is not
    ''' loaded; a missing element yields an empty string at its index.
    ''' </summary>
    Public Function GetProductAndModels(ByVal strModelCode As String) As ArrayList
        Dim arModels As New ArrayList

        arModels.Clear()
        Try
            Dim isLocked As Boolean = False
            isLocked = SetActiveXmlDocument(strModelCode)
            If True = isLocked Then
                arModels = GetProductModel(strModelCode)
            End If
        Catch ex As Exception
            arModels.Clear()
        Finally
        End Try
        Return arModels
    End Function
    ''' <summary>
    ''' 【機能】乗数データ設定のItemIdを返す
    ''' </summary>
    ''' <param name="strModelCode"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetMultiplierItemIdList(ByVal strModelCode As String) As ArrayList
        ' GetIdList reads the id attributes of the Item children of the first MultiplierItems
        ' element in document order; duplicates are kept and an unknown model gives an empty list.
        Dim strElementPath As String = "//" & C_MULTIPLIERITEMS
        Return GetIdList(strModelCode, strElementPath, C_ITEM, 1)
    End Function

    ''' <summary>
    ''' 【機能】条件設定のItemIdを返す
    ''' </summary>
    ''' <param name="strModelCode"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetConfigItemIdList(ByVal strModelCode As String) As ArrayList
        ' Same id rules as the multiplier list, applied to the first ConfigItems element.
        Dim strElementPath As String = "//" & C_CONFIGITEMS
        Return GetIdList(strModelCode, strElementPath, C_ITEM, 1)
    End Function

    ''' <summary>
    ''' 【機能】計測データ設定のItemIdを返す
    ''' </summary>
    ''' <param name="strModelCode"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetMeasureItemIdList(ByVal strModelCode As String) As ArrayList
        ' Same id rules, applied to the first MeasureItems element.
        Dim strElementPath As String = "//" & C_MEASUREITEMS
        Return GetIdList(strModelCode, strElementPath, C_ITEM, 1)
    End Function


    ''' <summary>
    ''' 【機能】条件設定(SubItem)のSubItemIdを返す
    ''' </summary>
    ''' <param name="strModelCode"></param>
    ''' <param name="strItemId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetConfigSubItemIdList(ByVal strModelCode As String, _
                                     ByVal strItemId As String) As ArrayList
        ' Selects the first ConfigItems Item with this exact id and lists the ids of its SubItem
        ' children; an id that matches no Item gives an empty list.
        Dim strElementPath As String = "//" & C_CONFIGITEMS & "/" & C_ITEM & "[@" & C_ID & "='" & strItemId & "']"
        Return GetIdList(strModelCode, strElementPath, C_SUBITEM, 1)
    End Function

    ''' <summary>
    ''' 【機能】条件設定(ListItem)のListItemIdを返す
    ''' </summary>
    ''' <param name="strModelCode"></param>
    ''' <param name="strItemId"></param>
    ''' <param name="strSubItemId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetConfigListItemIdList(ByVal strModelCode As String, _
                                      ByVal strItemId As String, _
                                      ByVal strSubItemId As String) As ArrayList
        ' Targets the ListItems container under one SubItem, and GetIdList then collects the ids
        ' of its ListItem children; the list is empty when any id along the path has no match.
        Dim strElementPath As String = "//" & C_CONFIGITEMS & "/" & C_ITEM & "[@" & C_ID & "='" & strItemId & "']/" & C_SUBITEM & "[@" & C_ID & "='" & strSubItemId & "']/" & C_LISTITEMS
        Return GetIdList(strModelCode, strElementPath, C_LISTITEM, 1)
    End Function

    ''' <summary>
    ''' 【機能】乗数データ設定を返す
    ''' </summary>
    ''' <param name="strModelCode"></param>
    ''' <param name="strItemId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetMultiplierItem(ByVal strModelCode As String, _
                                      ByVal strItemId As String) As String
        ' Returns the RegisterAddress text of the multiplier Item with this id, or an empty string
        ' when the id is empty, the model or Item is unknown, or the element is missing.
        Dim strRet As String = ""
        Try
            If (False = strItemId.Equals("")) Then
                Dim strElementPath As String = "//" & C_MULTIPLIERITEMS & "/" & C_ITEM & "[@" & C_ID & "='" & strItemId & "']"
                strRet = GetAttribute(strModelCode, strElementPath, C_MULTIPLIERITEMS_REGADR, 1)
            End If
        Catch ex As Exception

        End Try
        Return strRet
    End Function
    ''' <summary>
    ''' Has two modes chosen by which ids are empty. With a SubItem id and an empty ListItem id it
    ''' returns the 25 SubItem fields in fixed order; with all three ids it returns {Display, Value}
    ''' of that ListItem; any other combination returns an empty list. Unknown ids give empty
    ''' strings at each index, not a shorter list.
    ''' </summary>
    Public Function GetConfigItem(ByVal strModelCode As String, _
                                  ByVal strItemId As String, _
                                  ByVal strSubItemId As String, _
                                  ByVal strListItemId As String) As ArrayList

        Dim arRet As New ArrayList
        arRet.Clear()
        Try
            ' And evaluates every operand, so a Nothing id throws from Equals and the handler
            ' returns an empty list.
            If ((False = strItemId.Equals("")) And (False = strSubItemId.Equals("")) And (strListItemId.Equals(""))) Then
                Dim strElementPath As String = "//" & C_CONFIGITEMS & "/" & C_ITEM & "[@" & C_ID & "='" & strItemId & "']/" & C_SUBITEM & "[@" & C_ID & "='" & strSubItemId & "']"

                arRet.Add(GetAttribute(strModelCode, strElementPath, C_CONFIGITEMS_NAME, 1))        '0:項目名
                arRet.Add(GetAttribute(strModelCode, strElementPath, C_CONFIGITEMS_REGADR, 1))      '1:レジスタアドレス
                arRet.Add(GetAttribute(strModelCode, strElementPath, C_CONFIGITEMS_REGLEN, 1))      '2:レジスタ長
                arRet.Add(GetAttribute(strModelCode, strElementPath, C_CONFIGITEMS_SETTYPE, 1))     '3:設定入力タイプ
                ' MinimumValue and MaximumValue are read only when SetType is exactly the text
                ' '1'; otherwise two empty strings keep DefaultValue at index 6 and every later
                ' field at its fixed index.
                If (0 = String.Compare(arRet.Item(3), "1")) Then
                    arRet.Add(GetAttribute(strModelCode, strElementPath, C_CONFIGITEMS_MINIMUMVALUE, 1)) '4:設定値の下限
                    arRet.Add(GetAttribute(strModelCode, strElementPath, C_CONFIGITEMS_MAXIMUMVALUE, 1)) '5:設定値の上限
                Else
                    arRet.Add("")
                    arRet.Add("")
                End If
                arRet.Add(GetAttribute(strModelCode, strElementPath, C_CONFIGITEMS_DEFAULTVALUE, 1))    '6:デフォルト設定値
                arRet.Add(GetAttribute(strModelCode, strElementPath, C_CONFIGITEMS_UNIT, 1))            '7:単位
                arRet.Add(GetAttribute(strModelCode, strElementPath, C_CONFIGITEMS_SHARDETYPE, 1))      '8:値の共有タイプ
                arRet.Add(GetAttribute(strModelCode, strElementPath, C_CONFIGITEMS_LINKITEMID, 1))     '9:関連項目ID
                arRet.Add(GetAttribute(strModelCode, strElementPath, C_CONFIGITEMS_LINKITEMIDVALUE, 1))    '10:関連項目ID設定値
                arRet.Add(GetAttribute(strModelCode, strElementPath, C_CONFIGITEMS_RANGETYPE, 1))      '11:デフォルト設定値の範囲判定タイプ
                arRet.Add(GetAttribute(strModelCode, strElementPath, C_CONFIGITEMS_SPECIFIEDRANGE, 1))     '12:判定時の第三値
                arRet.Add(GetAttribute(strModelCode, strElementPath, C_CONFIGITEMS_MULTIPLYINGFACTOR, 1))  '13:レンジ乗数
                arRet.Add(GetAttribute(strModelCode, strElementPath, C_CONFIGITEMS_PRIMARYVOLITEMID, 1))   '14:一次電圧のタグ番号
                arRet.Add(GetAttribute(strModelCode, strElementPath, C_CONFIGITEMS_PRIMARYCURITEMID, 1))   '15:一次電流のタグ番号
                arRet.Add(GetAttribute(strModelCode, strElementPath, C_CONFIGITEMS_PHASEWIRESYSTEMITEMID, 1))                      '16:相線系のタグ番号
                arRet.Add(GetAttribute(strModelCode, strElementPath, C_CONFIGITEMS_BROKENDOWNMULTIPLYINGFACTOR, 1))    '17:分担乗数
                arRet.Add(GetAttribute(strModelCode, strElementPath, C_CONFIGITEMS_SECONDVOLITEMID, 1))    '18:二次電圧のタグ番号
                arRet.Add(GetAttribute(strModelCode, strElementPath, C_CONFIGITEMS_VTYESNOITEMID, 1))   '19:VT有無のタグ番号
                arRet.Add(GetAttribute(strModelCode, strElementPath, C_CONFIGITEMS_PHASEWIRESYSTEMITEMID_2ND, 1))   '20:２次相電圧の相線系のタグ番号
                arRet.Add(GetAttribute(strModelCode, strElementPath, C_CONFIGITEMS_PRIMARYVOLITEMID_2ND, 1))   '21:２次相電圧の一次電圧のタグ番号
                arRet.Add(GetAttribute(strModelCode, strElementPath, C_CONFIGITEMS_PRIMARYVOLTYPE, 1)) '22:一次電圧種別

                arRet.Add(GetAttribute(strModelCode, strElementPath, C_CONFIGITEMS_SIDEITEMID, 1))   '23:3系/4系制限有りのタグ番号
                arRet.Add(GetAttribute(strModelCode, strElementPath, C_CONFIGITEMS_CIRCUITSYESNOITEMID, 1))   '24:2回路有無設問のタグ番号

            End If
            ' Only one of the two blocks can run, since the first needs an empty ListItem id and
            ' this one a non-empty one.
            If ((False = strItemId.Equals("")) And (False = strSubItemId.Equals("")) And (False = strListItemId.Equals(""))) Then
                Dim strElementPath As String = "//" & C_CONFIGITEMS & "/" & C_ITEM & "[@" & C_ID & "='" & strItemId & "']/" & C_SUBITEM & "[@" & C_ID & "='" & strSubItemId & "']/" & C_LISTITEMS & "/" & C_LISTITEM & "[@" & C_ID & "='" & strListItemId & "']"
                arRet.Add(GetAttribute(strModelCode, strElementPath, C_CONFIGITEMS_DISPLAY, 1))   '0:表示項目
                arRet.Add(GetAttribute(strModelCode, strElementPath, C_CONFIGITEMS_VALUE, 1))     '1:設定値
            End If
        Catch ex As Exception
            arRet.Clear()
        End Try
        Return arRet
    End Function

    ''' <summary>
    ''' 【機能】計測項目を返す
    ''' </summary>
    ''' <param name="strModelCode"></param>
    ''' <param name="strItemId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetMeasureItem(ByVal strModelCode As String, _
                                  ByVal strItemId As String) As ArrayList
        ' Returns eight fields of one measure Item in fixed order, empty strings for missing
        ' elements, or an empty list when the id is empty or an error occurs.
        Dim arRet As New ArrayList
        arRet.Clear()
        Try

            If (False = strItemId.Equals("")) Then
                Dim strElementPath As String = "//" & C_MEASUREITEMS & "/" & C_ITEM & "[@" & C_ID & "='" & strItemId & "']"
                arRet.Add(GetAttribute(strModelCode, strElementPath, C_MEASUREITEMS_NAME, 1))                      '0:項目名
                arRet.Add(GetAttribute(strModelCode, strElementPath, C_MEASUREITEMS_REGADR, 1))                    '1:レジスタアドレス
                arRet.Add(GetAttribute(strModelCode, strElementPath, C_MEASUREITEMS_REGLEN, 1))                    '2:レジスタ長
                arRet.Add(GetAttribute(strModelCode, strElementPath, C_MEASUREITEMS_MEATYPE, 1))                   '3:計測値種別
                arRet.Add(GetAttribute(strModelCode, strElementPath, C_MEASUREITEMS_UNIT, 1))                      '4:単位
                arRet.Add(GetAttribute(strModelCode, strElementPath, C_MEASUREITEMS_MULTIPLIERID, 1))              '5:計測実効値信号の乗数ID
                arRet.Add(GetAttribute(strModelCode, strElementPath, C_MEASUREITEMS_MAXCNTVALUE, 1))               '6:計測値最大カウント値
                arRet.Add(GetAttribute(strModelCode, strElementPath, C_MEASUREITEMS_OVERFLOWCHECK, 1))             '7:オーバーフローチェック
            End If
        Catch ex As Exception
            arRet.Clear()
        End Try
        Return arRet
    End Function

    ''' <summary>
    ''' 【機能】計測値名が、外部設定DBに設定されている計測項目名であるかを調べる
    ''' </summary>
    ''' <param name="strTerminalName">計測値名</param>
    ''' <returns>True:設定可、False:設定不可</returns>
    ''' <remarks></remarks>
    Public Function IsRegModelName(ByVal strTerminalName As String) As Boolean
        ' Looks through the terminal entries provided by gClsConfigInfo for the first whose item 0
        ' equals the given name, and returns True only when that entry's item 2 is not the text
        ' '0000'. No match, a '0000' match or any exception gives False.
        Dim isBlank As Boolean = False

        Try
            Dim arrOutput As ArrayList = gClsConfigInfo.GetTerminalIdList()
            If True <> IsNothing(arrOutput) Then
                For i As Integer = 0 To arrOutput.Count - 1 Step 1
                    Dim arModelInfo As ArrayList = gClsConfigInfo.GetTerminal(arrOutput.Item(i), "")
                    If (0 = String.Compare(strTerminalName, arModelInfo.Item(0))) Then
                        ' Only the first matching terminal decides; later entries with the same
                        ' name are never examined.
                        If (False = CStr(arModelInfo.Item(2)).Equals("0000")) Then
                            isBlank = True
                        Else
                            isBlank = False
                        End If
                        Exit For
                    End If
                Next i
            End If

        Catch ex As Exception
            isBlank = False
        End Try

        Return isBlank
    End Function
#End Region

    ''' <summary>
    ''' Returns {ProductName, ModelName} from the first ModelInfo element of the given model; both
    ''' are empty strings when the model is not loaded, so unlike GetProductAndModels the list still
    ''' has two entries then.
    ''' </summary>
    Private Function GetProductModel(ByVal strModelCode As String) As ArrayList
        Dim arModels As New ArrayList

        arModels.Clear()
        Try
            arModels.Add(GetAttribute(strModelCode, "//" & C_MODELINFO, C_MODELINFO_PRODUCTNAME, 1))                                         '0:製品名
            arModels.Add(GetAttribute(strModelCode, "//" & C_MODELINFO, C_MODELINFO_MODELNAME, 1))                                           '1:型名記号
        Catch ex As Exception
            arModels.Clear()
        Finally
        End Try
        Return arModels
    End Function

#Region "private関数"
    ''' <summary>
    ''' 【機能】ファイルデータをチェックする
    ''' </summary>
    ''' <param name="strModelCode"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CheckFileData(ByVal strModelCode As String) As Boolean
        ' Runs the structural checks first, required sections and UnitType, then the value checks
        ' in a fixed order, and stops at the first failure with False. Every validator reselects
        ' the document by model code, so the model must already be in m_salModelInfo, which
        ' ReadFile ensures when called from ReadFileData.
        Dim bRet As Boolean = False
        Try
            Dim bLock As Boolean = False
            Dim arTgtElement As XmlNodeList = Nothing
            Dim xmlNodeWk As XmlNode = Nothing

            'モデル番号毎のXMLノードを検索
            bLock = False
            bLock = SetActiveXmlDocument(strModelCode)
            If (True = bLock) Then
                'ヘッダ情報チェック
                arTgtElement = m_ActiveXmlDoc.GetElementsByTagName(C_MODELINFO)
                ' ModelInfo may sit anywhere in the document for this test, although GetUnitType
                ' only finds it as the root element.
                If (0 >= arTgtElement.Count) Then
                    Exit Function
                End If
                ' UnitType '' and '0' mean an ordinary model; '1' adds the MainUnitItems and
                ' CircuitInfo requirements below, and any other value fails ChkUnitType.
                Dim strUnitType As String = GetUnitType(strModelCode)
                bLock = ChkUnitType(strModelCode)
                If (False = bLock) Then
                    Exit Function
                End If
                ' For UnitType '1' both sections must exist before ChkMainUnitItems and
                ' ChkCircuitInfo inspect their contents.
                If (0 = String.Compare(strUnitType, "1")) Then
                    arTgtElement = m_ActiveXmlDoc.GetElementsByTagName(C_MAINUNITITEMS)
                    If (0 >= arTgtElement.Count) Then
                        Exit Function
                    End If
                    arTgtElement = m_ActiveXmlDoc.GetElementsByTagName(C_CIRCUITINFO)
                    If (0 >= arTgtElement.Count) Then
                        Exit Function
                    End If
                    ' Each referenced ModelCode must already be in m_salModelInfo. Files are
                    ' checked as they load, so a referenced file that is listed later is not
                    ' yet present; ReadFileData checks the referring model again after the rest.
                    bLock = ChkMainUnitItems(strModelCode)
                    If (False = bLock) Then
                        Exit Function
                    End If
                    bLock = ChkCircuitInfo(strModelCode)
                    If (False = bLock) Then
                        Exit Function
                    End If
                End If

                ' These three sections are required for every model; whether they may be empty is
                ' decided by each section's validator, where MultiplierItems may hold no Item but
                ' ConfigItems and MeasureItems may not.
                arTgtElement = m_ActiveXmlDoc.GetElementsByTagName(C_MULTIPLIERITEMS)
                If (0 >= arTgtElement.Count) Then
                    Exit Function
                End If
                arTgtElement = m_ActiveXmlDoc.GetElementsByTagName(C_CONFIGITEMS)
                If (0 >= arTgtElement.Count) Then
                    Exit Function
                End If
                arTgtElement = m_ActiveXmlDoc.GetElementsByTagName(C_MEASUREITEMS)
                If (0 >= arTgtElement.Count) Then
                    Exit Function
                End If
                arTgtElement = m_ActiveXmlDoc.GetElementsByTagName(C_DIRECTVOLTAGEITEMS)
                ' Value checks follow in this order: header, multipliers, config items, measure
                ' items, then direct voltage items.
                bRet = ChkModelInfo(strModelCode)
                If (False = bRet) Then
                    Exit Function
                End If
                bRet = ChkMultiplierItems(strModelCode)
                If (False = bRet) Then
                    Exit Function
                End If
                bRet = ChkConfigItems(strModelCode)
                If (False = bRet) Then
                    Exit Function
                End If
                bRet = ChkMeasureItems(strModelCode)
                If (False = bRet) Then
                    Exit Function
                End If
                bRet = ChkDirectVoltageItems(strModelCode)
                If (False = bRet) Then
                    Exit Function
                End If
                bRet = True
            End If
        Catch ex As Exception
            bRet = False
        Finally
        End Try

        Return bRet
    End Function

    ''' <summary>
    ''' 【機能】ヘッダデータをチェックする
    ''' </summary>
    ''' <param name="strModelCode"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ChkModelInfo(ByVal strModelCode As String) As Boolean
        ' Passes when ProductName and ModelName are both non-empty; for an unknown model
        ' GetProductAndModels returns an empty list, Item(0) throws and the handler returns False.
        Dim strRet As Boolean = False

        Try
            Dim arData As ArrayList
            arData = GetProductAndModels(strModelCode)

            If True = CStr(arData.Item(0)).Equals("") Then          '製品名
                Exit Function
            End If

            If True = CStr(arData.Item(1)).Equals("") Then           '型名記号
                Exit Function
            End If

            strRet = True
        Catch ex As Exception
            strRet = False
        Finally
        End Try
        Return strRet
    End Function

    ''' <summary>
    ''' 【機能】乗数データをチェックする
    ''' </summary>
    ''' <param name="strModelCode"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ChkMultiplierItems(ByVal strModelCode As String) As Boolean
        ' An empty MultiplierItems section passes. With duplicate Item ids the XPath in
        ' GetMultiplierItem always finds the first one, so only that Item's RegisterAddress is
        ' checked for each repeat.
        Dim strRet As Boolean = False

        Try
            Dim bLock As Boolean = False
            Dim arTgtElement As XmlNodeList = Nothing

            'モデル番号毎のXMLノードを検索
            bLock = False
            arTgtElement = Nothing
            bLock = SetActiveXmlDocument(strModelCode)
            If (True = bLock) Then
                arTgtElement = m_ActiveXmlDoc.SelectNodes("//" & C_MULTIPLIERITEMS)
                If (0 < arTgtElement.Count) Then
                    Dim arItemId As ArrayList = GetMultiplierItemIdList(strModelCode)
                    For i As Integer = 0 To arItemId.Count - 1 Step 1
                        ' Each id must be a decimal integer of at least 1 and each RegisterAddress
                        ' a decimal value from 0 to 65535.
                        bLock = ChkMultiId(arItemId.Item(i))
                        If (False = bLock) Then
                            Exit Function
                        End If
                        Dim strRegAddr As String = GetMultiplierItem(strModelCode, arItemId.Item(i))
                        bLock = ChkMultiRegAddr(strRegAddr)
                        If (False = bLock) Then
                            Exit Function
                        End If
                    Next i
                End If
            End If
            strRet = True
        Catch ex As Exception
            strRet = False
        Finally
        End Try
        Return strRet
    End Function

    ''' <summary>
    ''' 【機能】条件設定をチェックする
    ''' </summary>
    ''' <param name="strModelCode"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ChkConfigItems(ByVal strModelCode As String) As Boolean
        ' Every Item needs at least one SubItem and the section needs at least one Item. For each
        ' SubItem the fields are checked in index order, then the numeric or list part chosen by
        ' SetType, then the default value and unit, and finally the presence of the required child
        ' elements.
        Dim strRet As Boolean = False

        Try
            Dim bLock As Boolean = False
            Dim arTgtElement As XmlNodeList = Nothing

            'モデル番号毎のXMLノードを検索
            bLock = False
            Dim isNodePass As Boolean = False
            arTgtElement = Nothing
            bLock = SetActiveXmlDocument(strModelCode)
            If (True = bLock) Then
                arTgtElement = m_ActiveXmlDoc.GetElementsByTagName(C_CONFIGITEMS)
                If (0 < arTgtElement.Count) Then

                    Dim arItemId As ArrayList = GetConfigItemIdList(strModelCode)
                    For i As Integer = 0 To arItemId.Count - 1 Step 1
                        bLock = ChkConfigItemId(arItemId.Item(i))
                        If (False = bLock) Then
                            Exit Function
                        End If

                        ' isNodePass is reset per Item, so an Item without SubItem children leaves
                        ' it False and fails the check after the inner loop.
                        Dim arSubItemId As ArrayList = GetConfigSubItemIdList(strModelCode, arItemId.Item(i))

                        'SubItemの場合
                        isNodePass = False

                        For j As Integer = 0 To arSubItemId.Count - 1 Step 1
                            ' The list is created once per SubItem, so a tag added for one
                            ' SubItem is not required for later SubItems of the same Item.
                            Dim tags As New List(Of String)
                            tags.AddRange(New String() {C_CONFIGITEMS_NAME, _
                                                        C_CONFIGITEMS_REGADR, _
                                                        C_CONFIGITEMS_REGLEN, _
                                                        C_CONFIGITEMS_SETTYPE})
                            bLock = ChkConfigSubItemId(arSubItemId.Item(j))
                            If (False = bLock) Then
                                Exit Function
                            End If
                            Dim arData As ArrayList
                            ' With an empty ListItem id GetConfigItem returns the 25 SubItem
                            ' fields; the indexes used below follow that order.
                            arData = GetConfigItem(strModelCode, _
                                                   arItemId.Item(i), _
                                                   arSubItemId.Item(j), _
                                                   "")
                            bLock = ChkConfigName(arData.Item(0))           'データチェック<項目名>
                            If (False = bLock) Then
                                Exit Function
                            End If
                            bLock = ChkConfigRegAddr(arData.Item(1))        'データチェック<レジスタアドレス>
                            If (False = bLock) Then
                                Exit Function
                            End If
                            bLock = ChkConfigRegLen(arData.Item(2))         'データチェック<レジスタ長>
                            If (False = bLock) Then
                                Exit Function
                            End If
                            bLock = ChkConfigSetType(arData.Item(3))        'データチェック<設定入力タイプ>
                            If (False = bLock) Then
                                Exit Function
                            End If

                            'チェックタグ追加 最大値、最小値(設定入力タイプが0の場合、Min、Max不要)
                            If True = CStr(arData.Item(3)).Equals("1") Then
                                ' SetType '1' needs valid minimum and maximum values and their
                                ' tags; any other text takes the list branch, which needs at least
                                ' one valid ListItem. A SetType with surrounding spaces passes
                                ' ChkConfigSetType, because Integer.TryParse allows white space,
                                ' but does not equal '1' here and takes the list branch.
                                bLock = ChkConfigMinMaxValue(arData.Item(2), arData.Item(4), arData.Item(5))        'データチェック<最小設定値＆最大設定値>
                                If (False = bLock) Then
                                    Exit Function
                                End If
                                tags.AddRange(New String() {C_CONFIGITEMS_MINIMUMVALUE, C_CONFIGITEMS_MAXIMUMVALUE})
                            Else
                                'チェックタグ追加 リストアイテム
                                bLock = ChkConfigListItems(strModelCode, arItemId.Item(i), arSubItemId.Item(j), arData.Item(2))   'データチェック<リストアイテム>
                                If (False = bLock) Then
                                    Exit Function
                                End If
                            End If

                            bLock = ChkConfigSharedType(arData.Item(8))        'データチェック<共有タイプ>
                            If (False = bLock) Then
                                Exit Function
                            End If
                            bLock = ChkConfigLinkItemId(arData.Item(9))        'データチェック<関連項目ID>
                            If (False = bLock) Then
                                Exit Function
                            End If
                            bLock = ChkConfigLinkItemIdValue(arData.Item(10))        'データチェック<関連項目ID設定値>
                            If (False = bLock) Then
                                Exit Function
                            End If

                            bLock = ChkConfigRangeType(arData.Item(11))        'データチェック<デフォルト設定値の範囲判定タイプ>
                            If (False = bLock) Then
                                Exit Function
                            End If
                            bLock = ChkConfigSpecifiedRange(arData.Item(12))          'データチェック<判定時の第三値>
                            If (False = bLock) Then
                                Exit Function
                            End If
                            bLock = ChkConfigMultiplyingFactor(arData.Item(13))          'データチェック<レンジ乗数>
                            If (False = bLock) Then
                                Exit Function
                            End If
                            bLock = ChkConfigPrimaryVolItemId(arData.Item(14))          'データチェック<一次電圧のタグ番号>
                            If (False = bLock) Then
                                Exit Function
                            End If
                            bLock = ChkConfigPrimaryCurItemId(arData.Item(15))          'データチェック<一次電流のタグ番号>
                            If (False = bLock) Then
                                Exit Function
                            End If
                            bLock = ChkConfigPhaseWireSystemItemId(arData.Item(16))          'データチェック<相線系のタグ番号>
                            If (False = bLock) Then
                                Exit Function
                            End If
                            bLock = ChkConfigBrokenDownMultiplyingFactor(arData.Item(17))          'データチェック<分担乗数>
                            If (False = bLock) Then
                                Exit Function
                            End If
                            bLock = ChkConfigSecondVolItemId(arData.Item(18))          'データチェック<二次電圧のタグ番号>
                            If (False = bLock) Then
                                Exit Function
                            End If
                            bLock = ChkConfigVTYesNoItemId(arData.Item(19))          'データチェック<VT有無のタグ番号>
                            If (False = bLock) Then
                                Exit Function
                            End If
                            bLock = ChkConfigPhaseWireSystemItemId_2nd(arData.Item(20))    'データチェック<２次相電圧の相線系のタグ番号>
                            If (False = bLock) Then
                                Exit Function
                            End If
                            bLock = ChkConfigPrimaryVolItemId_2nd(arData.Item(21))    'データチェック<２次相電圧の一次電圧のタグ番号>
                            If (False = bLock) Then
                                Exit Function
                            End If
                            bLock = ChkConfigPrimaryVolType(arData.Item(22))        'データチェック<一次電圧種別>
                            If (False = bLock) Then
                                Exit Function
                            End If

                            bLock = ChkConfigSideItemId(arData.Item(23))        'データチェック<3系/4系制限有りのタグ番号>
                            If (False = bLock) Then
                                Exit Function
                            End If

                            bLock = ChkConfigCircuitsYesNoItemId(arData.Item(24))        'データチェック<2回路有無設問のタグ番号>
                            If (False = bLock) Then
                                Exit Function
                            End If
                            '条件設定デフォルト値を確認する
                            bLock = ChkConfigDefValue(arData.Item(3), _
                                                      arData.Item(2), _
                                                      arData.Item(6), _
                                                      strModelCode, _
                                                      arItemId.Item(i), _
                                                      arSubItemId.Item(j), _
                                                      arData.Item(4), _
                                                      arData.Item(5), _
                                                      arData.Item(11), _
                                                      arData.Item(12), _
                                                      arData.Item(14), _
                                                      arData.Item(15), _
                                                      arData.Item(16))
                            ' The default-value check runs after the field checks because it
                            ' converts SetType, RegisterLength and, for list types, the ListItem
                            ' ids with Integer.Parse; ChkConfigSetType, ChkConfigRegLen and
                            ' ChkConfigListItems have by then shown those conversions succeed.
                            If (False = bLock) Then
                                Exit Function
                            End If

                            bLock = ChkConfigUnit(arData.Item(7))        'データチェック<単位>
                            If (False = bLock) Then
                                Exit Function
                            End If

                            ' The path ends with '/' so ChkTags can append each tag name. Presence
                            ' is tested separately because GetAttribute returns an empty string
                            ' for a missing element, and an empty Name or Unit still passes
                            ' ChkConfigName and ChkConfigUnit.
                            Dim strElementPath As String = "//" & C_CONFIGITEMS & "/" & C_ITEM & "[@" & C_ID & "='" & arItemId.Item(i) & "']/" & C_SUBITEM & "[@" & C_ID & "='" & arSubItemId.Item(j) & "']/"
                            tags.AddRange(New String() {C_CONFIGITEMS_DEFAULTVALUE, C_CONFIGITEMS_UNIT})

                            bLock = ChkTags(strElementPath, tags)
                            If (False = bLock) Then
                                Exit Function
                            End If
                            isNodePass = True
                        Next j
                        If (False = isNodePass) Then
                            Exit Function
                        End If
                    Next i
                    ' Still False here only when the section has no Item at all, because an Item
                    ' without a SubItem has already returned.
                    If (False = isNodePass) Then
                        Exit Function
                    End If
                End If
            End If
            strRet = True
        Catch ex As Exception
            strRet = False
        Finally
        End Try
        Return strRet
    End Function

    ''' <summary>
    ''' 【機能】計測データをチェックする
    ''' </summary>
    ''' <param name="strModelCode"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ChkMeasureItems(ByVal strModelCode As String) As Boolean
        ' Requires at least one Item; each needs an id of at least 1, valid field values, a
        ' MultiplierId that is 0 or names an existing multiplier Item, and the required child
        ' elements, with MaximumCountValue required only for MeasureType '1'.
        Dim strRet As Boolean = False

        Try
            Dim bLock As Boolean = False
            Dim arTgtElement As XmlNodeList = Nothing

            'モデル番号毎のXMLノードを検索
            bLock = False
            Dim isNodePass As Boolean = False
            arTgtElement = Nothing
            bLock = SetActiveXmlDocument(strModelCode)
            If (True = bLock) Then
                arTgtElement = m_ActiveXmlDoc.GetElementsByTagName(C_MEASUREITEMS)
                If (0 < arTgtElement.Count) Then

                    Dim arItemId As ArrayList = GetMeasureItemIdList(strModelCode)
                    For i As Integer = 0 To arItemId.Count - 1 Step 1
                        bLock = ChkMeasureItemId(arItemId.Item(i))
                        If (False = bLock) Then
                            Exit Function
                        End If
                        Dim arData As ArrayList = GetMeasureItem(strModelCode, arItemId.Item(i))
                        bLock = ChkMeasureName(arData.Item(0))                    'データチェック<項目名>
                        If (False = bLock) Then
                            Exit Function
                        End If
                        bLock = ChkMeasureRegAddr(arData.Item(1))                'データチェック<レジスタアドレス>
                        If (False = bLock) Then
                            Exit Function
                        End If

                        bLock = ChkMeasureRegLen(arData.Item(2))                 'データチェック<レジスタ長>
                        If (False = bLock) Then
                            Exit Function
                        End If
                        bLock = ChkMeasureMeaType(arData.Item(3))                'データチェック<計測値種別>
                        If (False = bLock) Then
                            Exit Function
                        End If
                        bLock = ChkMeasureUnit(arData.Item(4))                   'データチェック<単位>
                        If (False = bLock) Then
                            Exit Function
                        End If
                        bLock = ChkMeasureMultiId(arData.Item(5))                'データチェック<計測実効値信号の乗数ID>
                        If (False = bLock) Then
                            Exit Function
                        End If

                        ' MultiplierId '0' means no multiplier. Any other value must equal a
                        ' multiplier Item id as text, so '05' does not match an Item with id '5'
                        ' even though both parse to 5.
                        If (False = CStr(arData.Item(5)).Equals("0")) Then
                            Dim arMultiItems As ArrayList = GetMultiplierItemIdList(strModelCode)
                            Dim index As Integer = -1
                            index = arMultiItems.IndexOf(CStr(arData.Item(5)))
                            If (0 > index) Then
                                Exit Function
                            End If
                        End If

                        Dim tags As New List(Of String)
                        Dim strElementPath As String = "//" & C_MEASUREITEMS & "/" & C_ITEM & "[@" & C_ID & "='" & arItemId.Item(i) & "']/"
                        tags.AddRange(New String() {C_MEASUREITEMS_NAME, _
                            C_MEASUREITEMS_REGADR, _
                            C_MEASUREITEMS_REGLEN, _
                            C_MEASUREITEMS_MEATYPE, _
                            C_MEASUREITEMS_UNIT, _
                            C_MEASUREITEMS_MULTIPLIERID})

                        ' MaximumCountValue is checked and required only for MeasureType '1'; for
                        ' any other type it is neither checked nor required.
                        If True = CStr(arData.Item(3)).Equals("1") Then      '計測値種別が1:計測実効値の場合
                            bLock = ChkMeasureMaxCnt(arData.Item(6), arData.Item(2))          'データチェック<計測値最大カウント値>
                            If (False = bLock) Then
                                Exit Function
                            End If
                            tags.AddRange(New String() {C_MEASUREITEMS_MAXCNTVALUE})
                        End If

                        bLock = ChkOverflowCheck(arData.Item(7))                 'データチェック<オーバーフローチェック>
                        If (False = bLock) Then
                            Exit Function
                        End If

                        bLock = ChkTags(strElementPath, tags)
                        If (False = bLock) Then
                            Exit Function
                        End If
                        isNodePass = True

                    Next i
                    ' False only when the section has no Item, since a failing Item has already
                    ' returned.
                    If (False = isNodePass) Then
                        Exit Function
                    End If
                End If
            End If
            strRet = True
        Catch ex As Exception
            strRet = False
        Finally
        End Try
        Return strRet
    End Function

    ''' <summary>
    ''' 【機能】ItemIdのチェック
    ''' </summary>
    ''' <param name="strMultiId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ChkMultiId(ByVal strMultiId As String) As Boolean
        ' Shared id rule for multiplier, config, list, measure and direct-voltage ids: a decimal
        ' integer of at least 1. '0', '-3', '1.0' and an empty string fail; Integer.TryParse
        ' allows surrounding white space.
        Dim strRet As Boolean = False

        Try
            Dim bRet As Boolean = False
            Dim iLen As Integer = 0

            bRet = Integer.TryParse(strMultiId, iLen)
            If (True = bRet) Then
                If (1 <= iLen) Then                     '1～
                    strRet = True
                End If
            End If
        Catch ex As Exception
            strRet = False
        Finally
        End Try
        Return strRet
    End Function

    ''' <summary>
    ''' 【機能】レジスタアドレスチェック<乗数データ設定>
    ''' </summary>
    ''' <param name="strRegAddr"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ChkMultiRegAddr(ByVal strRegAddr As String) As Boolean
        Dim strRet As Boolean = False

        Try
            Dim bRet As Boolean = False
            Dim iVal As Integer = 0
            bRet = Integer.TryParse(strRegAddr, iVal)
            If True = bRet Then
                ' Decimal text only, from 0 to 65535: '65535' passes, '65536' fails, and
                ' hexadecimal forms such as 'FFFF' fail to parse. Config and measure register
                ' addresses use the same rule.
                If ((0 <= iVal) And (iVal <= &HFFFF)) Then              '10進数0～65535
                    strRet = True
                End If
            End If
        Catch ex As Exception
            strRet = False
        Finally
        End Try
        Return strRet
    End Function

    ''' <summary>
    ''' 【機能】条件設定 < Itemタグのid属性 >チェック
    ''' </summary>
    ''' <param name="strConfigItemId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ChkConfigItemId(ByVal strConfigItemId As String) As Boolean
        Dim strRet As Boolean = False

        Try
            ' Config Item ids follow the ChkMultiId rule; the SubItem, ListItem, measure Item and
            ' direct-voltage Item id checks below do the same.
            strRet = ChkMultiId(strConfigItemId)
        Catch ex As Exception
            strRet = False
        Finally
        End Try
        Return strRet
    End Function

    ''' <summary>
    ''' 【機能】条件設定 Item直下のSubItemタグのid属性チェック
    ''' </summary>
    ''' <param name="strConfigSubItemId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ChkConfigSubItemId(ByVal strConfigSubItemId As String) As Boolean
        Dim strRet As Boolean = False

        Try
            strRet = ChkMultiId(strConfigSubItemId)
        Catch ex As Exception
            strRet = False
        Finally
        End Try

        Return strRet
    End Function

    ''' <summary>
    ''' 【機能】条件設定 項目名以下のチェック
    ''' </summary>
    ''' <param name="strName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ChkConfigName(ByVal strName As String) As Boolean
        Dim sRet As Boolean = False


        Try
            Dim iLen As Integer = 0
            ' Counts bytes in Encoding.Default, so the limit of 40 depends on the process's
            ' default encoding; with a double-byte code page 40 single-byte or 20 double-byte
            ' characters fit. An empty name passes, which is why the Name element's presence is
            ' checked separately. ListItem Display and measure names use the same limit.
            iLen = System.Text.Encoding.Default.GetByteCount(strName)
            If (40 >= iLen) Then                            '半角２０文字(全角１０文字)
                sRet = True
            End If
        Catch ex As Exception
            sRet = False
        Finally
        End Try
        Return sRet
    End Function

    ''' <summary>
    ''' 【機能】条件設定 レジスタアドレス以下のチェック
    ''' </summary>
    ''' <param name="strRegAddr"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ChkConfigRegAddr(ByVal strRegAddr As String) As Boolean
        Dim strRet As Boolean = False

        Try
            strRet = ChkMultiRegAddr(strRegAddr)
        Catch ex As Exception
            strRet = False
        Finally
        End Try
        Return strRet
    End Function

    ''' <summary>
    ''' 【機能】条件設定 レジスタ長以下のチェック
    ''' </summary>
    ''' <param name="strRegLen"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ChkConfigRegLen(ByVal strRegLen As String) As Boolean
        Dim sRet As Boolean = False

        Try
            Dim bRet As Boolean = False
            Dim iVal As Integer = 0

            bRet = Integer.TryParse(strRegLen, iVal)
            If True = bRet Then
                ' Register length 1 or 2; the value checks then use the 16-bit range for 1 and the
                ' 32-bit range for any other length.
                Select Case iVal
                    Case 1, 2                                               '1:16ビット,2:32ビット
                        sRet = True
                    Case Else
                End Select
            End If

        Catch ex As Exception
            sRet = False
        Finally
        End Try
        Return sRet
    End Function

    ''' <summary>
    ''' 【機能】条件設定 設定入力タイプ以下のチェック
    ''' </summary>
    ''' <param name="strSetType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ChkConfigSetType(ByVal strSetType As String) As Boolean
        Dim sRet As Boolean = False

        Try
            Dim bRet As Boolean = False
            Dim iVal As Integer = 0

            bRet = Integer.TryParse(strSetType, iVal)
            If True = bRet Then
                ' SetType 0 or 1; ChkConfigItems and GetConfigItem then compare the raw text with
                ' '1', not the parsed number.
                Select Case iVal
                    Case 0, 1       '0:リスト設定、1:数値設定
                        sRet = True
                    Case Else
                End Select
            End If
        Catch ex As Exception
            sRet = False

        Finally

        End Try
        Return sRet
    End Function

    ''' <summary>
    ''' 【機能】条件設定<最小設定値 ＆ 最大設定値>チェック
    ''' </summary>
    ''' <param name="strRegLen">レジスタ長</param>
    ''' <param name="strMinValue">最小設定値</param>
    ''' <param name="strMaxValue">最大設定値</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ChkConfigMinMaxValue(ByVal strRegLen As String, _
                                          ByVal strMinValue As String, _
                                          ByVal strMaxValue As String) As Boolean
        ' Both bounds must fit the register size, and the maximum must not be below the minimum;
        ' equal bounds pass. Example with RegisterLength 1: min -100 and max 100 pass, while max
        ' 40000 fails the size check.
        Dim strRet As Boolean = False
        Try

            Dim bRet As Boolean = False
            bRet = ChkConfigMinValue(strRegLen, strMinValue)
            If (False = bRet) Then
                Exit Function
            End If
            bRet = ChkConfigMaxValue(strRegLen, strMaxValue)
            If (False = bRet) Then
                Exit Function
            End If
            Dim dblMinValue As Double = 0.0
            Dim dblMaxValue As Double = 0.0

            ' Double.Parse cannot fail here, because ChkConfigMinValue already parsed the same
            ' strings with Double.TryParse under the same culture.
            dblMinValue = Double.Parse(strMinValue)
            dblMaxValue = Double.Parse(strMaxValue)
            If (dblMaxValue < dblMinValue) Then
                Exit Function
            End If
            strRet = True

        Catch ex As Exception
            strRet = False
        Finally

        End Try
        Return strRet
    End Function

    ''' <summary>
    ''' 【機能】条件設定 最小値以下のチェック
    ''' </summary>
    ''' <param name="strMinValue">最小設定値</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ChkConfigMinValue(ByVal strRegLen As String, ByVal strMinValue As String) As Boolean
        ' Checks a value against the signed range of the register: RegisterLength 1 allows -32768
        ' to 32767, any other parsed length allows the Int32 range. The value is parsed as Double
        ' in the current culture, so fractions such as 12.5 pass; a non-numeric register length
        ' makes Integer.Parse throw and the result False.
        Dim sRet As Boolean

        sRet = False

        Try
            Dim bRet As Boolean = False
            Dim iRegLen As Integer = 0
            Dim dblVal As Double = 0.0

            iRegLen = Integer.Parse(strRegLen)
            bRet = Double.TryParse(strMinValue, dblVal)
            If True = bRet Then
                If 1 = iRegLen Then         '2バイト
                    If ((-32768.0 <= dblVal) And (dblVal <= 32767.0)) Then
                        sRet = True
                    End If
                Else                        '4バイト
                    If ((-2147483648.0 <= dblVal) And (dblVal <= 2147483647.0)) Then
                        sRet = True
                    End If
                End If
            End If
        Catch ex As Exception
            sRet = False
        Finally
        End Try
        Return sRet
    End Function

    ''' <summary>
    ''' 【機能】条件設定 最大値以下のチェック
    ''' </summary>
    ''' <param name="strMaxValue">最大設定値</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ChkConfigMaxValue(ByVal strRegLen As String, ByVal strMaxValue As String) As Boolean
        ' Maximum values use the same register range as minimum values; the order of the two
        ' bounds is checked by ChkConfigMinMaxValue.
        Dim sRet As Boolean = False

        Try
            sRet = ChkConfigMinValue(strRegLen, strMaxValue)

        Catch ex As Exception
            sRet = False
        Finally
        End Try
        Return sRet
    End Function

    ''' <summary>
    ''' 【機能】条件設定<デフォルト設定値>チェック【タグチェック後に実行】
    ''' </summary>
    ''' <param name="strSetType"></param>
    ''' <param name="strRegLen"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ChkConfigDefValue(ByVal strSetType As String, _
                                       ByVal strRegLen As String, _
                                       ByVal strDefValue As String, _
                                       ByVal strModelCode As String, _
                                       ByVal strItemId As String, _
                                       ByVal strSubItemId As String, _
                                       ByVal strMin As String, _
                                       ByVal strMax As String, _
                                       ByVal strRangeType As String, _
                                       ByVal strSpecifiedRange As String, _
                                       ByVal strVolId As String, _
                                       ByVal strCurId As String, _
                                       ByVal strPhaseWireSystemItemId As String) As Boolean
        ' DefaultValue must parse as a decimal Int32 for either SetType, so '12.5' fails even for
        ' numeric items. List types compare DefaultValue plus 1 with the largest ListItem id;
        ' numeric types pass it to ChkRangeMain with blnDefault True.
        Dim sRet As Boolean = False

        Try
            Dim bRet As Boolean
            Dim iSetType As Integer = 0
            Dim iRegADR As Integer = 0
            Dim iVal As Integer = 0

            iSetType = Integer.Parse(strSetType)
            iRegADR = Integer.Parse(strRegLen)
            iVal = 0
            bRet = Integer.TryParse(strDefValue, iVal)
            If (True = bRet) Then

                If (0 = iSetType) Then                  'リストの場合
                    ' Only the upper bound is tested: with ListItem ids 1, 2 and 3, defaults 0 to
                    ' 2 give 1 to 3 and pass, while 3 gives 4 and fails.
                    iVal += 1
                    Dim iListMaxValue As Integer = -1
                    Dim arList As ArrayList = GetConfigListItemIdList(strModelCode, strItemId, strSubItemId)

                    For i As Integer = 0 To arList.Count - 1 Step 1
                        Dim iWkVal As Integer = Integer.Parse(arList.Item(i))
                        If (iListMaxValue < iWkVal) Then
                            iListMaxValue = iWkVal
                        End If
                    Next i
                    If (iVal <= iListMaxValue) Then
                        sRet = True
                    End If
                Else                                    '数値の場合
                    ' Min and max come from GetConfigItem indexes 4 and 5, which hold values only
                    ' for SetType '1', so a numeric SubItem reaches here with both bounds already
                    ' validated.
                    sRet = ChkRangeMain(strModelCode, strMin, strMax, strSpecifiedRange, strVolId, strCurId, strPhaseWireSystemItemId, strRangeType, strDefValue, True)

                End If
            End If
        Catch ex As Exception
            sRet = False
        Finally
        End Try

        Return sRet

    End Function

    ''' <summary>
    ''' 【機能】条件設定 単位以下のチェック
    ''' </summary>
    ''' <param name="strUnit"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ChkConfigUnit(ByVal strUnit As String) As Boolean
        ' At most 10 bytes in Encoding.Default; an empty unit passes, so the Unit element's
        ' presence is checked separately by ChkTags. Measure units use the same rule.
        Dim sRet As Boolean = False

        Try
            Dim iLen As Integer = 0
            iLen = System.Text.Encoding.Default.GetByteCount(strUnit)
            If (10 >= iLen) Then                                        '半角１０文字(全角５文字)
                sRet = True
            End If

        Catch ex As Exception
            sRet = False
        Finally
        End Try
        Return sRet
    End Function

    ''' <summary>
    ''' 【機能】条件設定 ListItemのid属性チェック
    ''' </summary>
    ''' <param name="strConfigListItemId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ChkConfigListItemId(ByVal strConfigListItemId As String) As Boolean
        Dim sRet As Boolean = False

        Try
            sRet = ChkMultiId(strConfigListItemId)
        Catch ex As Exception
            sRet = False
        Finally
        End Try

        Return sRet
    End Function

    ''' <summary>
    ''' 【機能】計測データ設定 Itemタグのid属性チェック
    ''' </summary>
    ''' <param name="strMeasureItemId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ChkMeasureItemId(ByVal strMeasureItemId As String) As Boolean
        Dim sRet As Boolean = False

        Try
            sRet = ChkMultiId(strMeasureItemId)
        Catch ex As Exception
            sRet = False
        Finally

        End Try
        Return sRet
    End Function

    ''' <summary>
    ''' 【機能】リストアイテムチェック
    ''' </summary>
    ''' <param name="strModelCode"></param>
    ''' <param name="strItemId"></param>
    ''' <param name="strSubItemId"></param>
    ''' <param name="strRegLen"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ChkConfigListItems(ByVal strModelCode As String, _
                                        ByVal strItemId As String, _
                                        ByVal strSubItemId As String, _
                                        ByVal strRegLen As String) As Boolean
        ' Needs at least one ListItem. For each one, in document order: a valid id, Display and
        ' Value elements present, Display within the name length limit and Value within the signed
        ' range of the SubItem's register length.
        Dim strRet As Boolean = False
        Dim isChk As Boolean = False
        Try

            Dim arItemId As ArrayList = GetConfigListItemIdList(strModelCode, strItemId, strSubItemId)

            For i As Integer = 0 To arItemId.Count - 1 Step 1
                strRet = ChkConfigListItemId(arItemId.Item(i))              'データチェック<Itemタグのid属性>
                If (False = strRet) Then
                    Exit Function
                End If
                Dim arData As ArrayList = GetConfigItem(strModelCode, _
                                                        strItemId, _
                                                        strSubItemId, _
                                                        arItemId.Item(i))

                Dim strElementPath As String = "//" & C_CONFIGITEMS & "/" & C_ITEM & "[@" & C_ID & _
                   "='" & strItemId & "']/" & C_SUBITEM & "[@" & C_ID & "='" & strSubItemId & _
                   "']/" & C_LISTITEMS & "/" & C_LISTITEM & "[@" & C_ID & "='" & arItemId.Item(i) & "']/"


                Dim tags As New List(Of String)
                tags.AddRange(New String() {C_CONFIGITEMS_DISPLAY, C_CONFIGITEMS_VALUE})

                ' Presence is tested before content because GetConfigItem returns an empty string
                ' for a missing Display, and an empty Display would pass ChkConfigDisplay.
                strRet = ChkTags(strElementPath, tags)
                If (False = strRet) Then
                    Exit Function
                End If


                strRet = ChkConfigDisplay(arData.Item(0))                     'データチェック<表示文字データ>
                If (False = strRet) Then
                    Exit Function
                End If
                strRet = ChkConfigValue(arData.Item(1), strRegLen)           'データチェック<設定値>
                If (False = strRet) Then
                    Exit Function
                End If
                isChk = True
            Next i
            ' Still False only when the SubItem has no ListItem, because a failing ListItem has
            ' already returned.
            If (False = isChk) Then
                Exit Function
            End If
            strRet = True
        Catch ex As Exception
            strRet = False
        Finally
        End Try
        Return strRet
    End Function

    ''' <summary>
    ''' 【機能】必須タグ存在チェック
    ''' </summary>
    ''' <param name="strElementPath"></param>
    ''' <param name="tags"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ChkTags(ByVal strElementPath As String, ByVal tags As List(Of String)) As Boolean
        ' Queries the thread's active document, so the model must have been selected first; each
        ' caller here has just read the same model through a getter, which selected it. Each tag
        ' is appended to the path and must match at least one node; an empty tag list passes, and
        ' a missing active document throws and gives False.
        Dim strRet As Boolean = True
        Try
            Dim arTgtElement As XmlNodeList = Nothing
            For Each tagName As String In tags
                ' The path is a descendant XPath, so when several Items share an id, the tag found
                ' on any of them satisfies the test.
                arTgtElement = m_ActiveXmlDoc.SelectNodes(strElementPath & tagName)
                If (0 = arTgtElement.Count) Then
                    strRet = False
                    Exit Try
                End If
            Next
        Catch ex As Exception
            strRet = False
        End Try
        Return strRet
    End Function

    ''' <summary>
    ''' 【機能】条件設定<表示文字データ>チェック
    ''' </summary>
    ''' <param name="strDisplay"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ChkConfigDisplay(ByVal strDisplay As String) As Boolean
        Dim strRet As Boolean = False
        Try
            strRet = ChkConfigName(strDisplay)
        Catch ex As Exception
            strRet = False
        Finally
        End Try
        Return strRet
    End Function

    ''' <summary>
    ''' 【機能】条件設定<設定値>チェック
    ''' </summary>
    ''' <param name="strValue"></param>
    ''' <param name="strRegLen"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ChkConfigValue(ByVal strValue As String, _
                                    ByVal strRegLen As String) As Boolean
        ' A list Value must fit the same signed register range as a numeric minimum: with
        ' RegisterLength 1, '40000' fails and '-1' passes.
        Dim strRet As Boolean = False

        Try

            strRet = ChkConfigMinValue(strRegLen, strValue)

        Catch ex As Exception
            strRet = False
        Finally

        End Try
        Return strRet
    End Function


    ''' <summary>
    ''' 【機能】計測データ設定<項目名>チェック
    ''' </summary>
    ''' <param name="strName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ChkMeasureName(ByVal strName As String) As Boolean
        Dim sRet As Boolean = False

        Try
            sRet = ChkConfigName(strName)
        Catch ex As Exception
            sRet = False

        Finally
        End Try

        Return sRet
    End Function

    ''' <summary>
    ''' 【機能】計測データ設定<レジスタアドレス>チェック
    ''' </summary>
    ''' <param name="strRegAddr"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ChkMeasureRegAddr(ByVal strRegAddr As String) As Boolean
        Dim sRet As Boolean = False

        Try
            sRet = ChkMultiRegAddr(strRegAddr)
        Catch ex As Exception
            sRet = False

        Finally

        End Try
        Return sRet
    End Function

    ''' <summary>
    ''' 【機能】計測データ設定<レジスタ長>チェック
    ''' </summary>
    ''' <param name="strRegLen"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ChkMeasureRegLen(ByVal strRegLen As String) As Boolean
        Dim sRet As Boolean = False

        Try
            sRet = ChkConfigRegLen(strRegLen)
        Catch ex As Exception
            sRet = False

        Finally
        End Try
        Return sRet
    End Function

    ''' <summary>
    ''' 【機能】計測データ設定<計測値種別>チェック
    ''' </summary>
    ''' <param name="strMeaType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ChkMeasureMeaType(ByVal strMeaType As String) As Boolean
        ' MeasureType 0 or 1; ChkMeasureItems then compares the raw text with '1' to decide
        ' whether a maximum count is required.
        Dim sRet As Boolean = False
        Try
            Dim bRet As Boolean = False
            Dim iVal As Integer = 0
            bRet = Integer.TryParse(strMeaType, iVal)
            If (True = bRet) Then
                Select Case iVal
                    Case 0, 1               '0:計測実効値,1:計測瞬時値
                        sRet = True
                    Case Else
                End Select
            End If

        Catch ex As Exception
            sRet = False

        Finally
        End Try
        Return sRet
    End Function

    ''' <summary>
    ''' 【機能】計測データ設定<単位>チェック
    ''' </summary>
    ''' <param name="strUnit"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ChkMeasureUnit(ByVal strUnit As String) As Boolean
        Dim sRet As Boolean = False
        Try
            sRet = ChkConfigUnit(strUnit)
        Catch ex As Exception
            sRet = False

        Finally

        End Try
        Return sRet
    End Function

    ''' <summary>
    ''' 【機能】計測データ設定<計測実効値信号の乗数ID>チェック
    ''' </summary>
    ''' <param name="strMultiId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ChkMeasureMultiId(ByVal strMultiId As String) As Boolean
        ' Accepts 0 as well as positive integers, since 0 stands for no multiplier; the reference
        ' to an existing multiplier Item is checked by ChkMeasureItems.
        Dim strRet As Boolean = False

        Try
            Dim bRet As Boolean = False
            Dim iLen As Integer = 0

            bRet = Integer.TryParse(strMultiId, iLen)
            If (True = bRet) Then
                If (0 <= iLen) Then                     '。値にかかわらず設定した内容を保持
                    strRet = True
                End If
            End If
        Catch ex As Exception
            strRet = False
        Finally
        End Try
        Return strRet

    End Function

    ''' <summary>
    ''' 【機能】計測データ設定<計測値最大カウント値>チェック
    ''' </summary>
    ''' <param name="strMaxCnt"></param>
    ''' <param name="strRegLen"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ChkMeasureMaxCnt(ByVal strMaxCnt As String, ByVal strRegLen As String) As Boolean
        Dim sRet As Boolean = False

        Try
            Dim bRet As Boolean = False
            Dim lRet As Long = 0

            bRet = Long.TryParse(strMaxCnt, lRet)
            If True = bRet Then
                ' The register size is chosen by exact text: '1' allows counts 1 to 32767, any
                ' other text allows 1 to 2147483647. A count of 40000 fails with length 1 and
                ' passes with length 2; values beyond the Int32 range still parse as Long and fail
                ' the range test.
                If True = strRegLen.Equals("1") Then        '16ビット(1)の時
                    If (1 <= lRet) And (lRet <= 32767) Then
                        sRet = True
                    End If
                Else                                        '32ビット(2)の時
                    If (1 <= lRet) And (lRet <= 2147483647) Then
                        sRet = True
                    End If
                End If
            End If
        Catch ex As Exception
            sRet = False

        Finally
        End Try
        Return sRet
    End Function
#End Region

#Region "XMLドキュメント操作"

    ''' <summary>
    ''' 【機能】操作対象のXMLを選択する
    ''' </summary>
    ''' <param name="strModelCode">モデル番号</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SetActiveXmlDocument(ByVal strModelCode As String) As Boolean
        ' Looks the model code up in m_salModelInfo and stores the found document for the calling
        ' thread; returns True only when the code is loaded. A Nothing code makes IndexOfKey
        ' throw, which is swallowed, returns False and leaves the previous selection in place.
        Dim sRet As Boolean = False
        Try
            Dim iIndex As Integer = -1
            iIndex = m_salModelInfo.IndexOfKey(strModelCode)
            If (0 <= iIndex) Then               '対象のXMLが存在している
                m_ActiveXmlDoc = m_salModelInfo.Values(iIndex)
                sRet = True
            Else                                '対象のXMLが存在しない
                ' Clearing the selection on a miss keeps later reads on this thread from using the
                ' previously selected model.
                m_ActiveXmlDoc = Nothing
            End If
        Catch ex As Exception
        Finally
        End Try

        Return sRet
    End Function

    ''' <summary>
    ''' 【機能】指定されたタグのIDリストを返す
    ''' </summary>
    ''' <param name="strModelCode">モデル番号</param>
    ''' <param name="strElementPath">要素パス</param>
    ''' <param name="strAttribute">要素名</param>
    ''' <param name="iType">
    ''' 0:要素パスがフルに設定されている
    ''' 1:階層を意識して設定されている
    ''' </param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetIdList(ByVal strModelCode As String, _
                               ByVal strElementPath As String, _
                               ByVal strAttribute As String, _
                               ByVal iType As Integer) As ArrayList

        ' Returns the id attribute values of the direct children named strAttribute under the
        ' first node found by strElementPath, in document order. Children without an id add
        ' nothing, duplicate ids are all kept, and an unknown model, no match or any error gives
        ' an empty list.
        Dim arIdList As New ArrayList
        arIdList.Clear()
        Try

            Dim bRet As Boolean = False
            Dim arTgtElement As XmlNodeList = Nothing

            'モデル番号毎のXMLノードを検索
            bRet = SetActiveXmlDocument(strModelCode)
            If (True = bRet) Then
                ' iType 0 treats strElementPath as a plain tag name for GetElementsByTagName; 1
                ' evaluates it as XPath. Every call in this class passes 1.
                If (0 = iType) Then
                    arTgtElement = m_ActiveXmlDoc.GetElementsByTagName(strElementPath)
                Else
                    arTgtElement = m_ActiveXmlDoc.SelectNodes(strElementPath)
                End If

                '対象ノードにヒット＆レコードオブジェクトをセットできた場合
                If (0 < arTgtElement.Count) Then
                    ' Only the first match is read, and only its direct children, so ids nested
                    ' deeper are not collected. Child names are compared with String.Compare, so
                    ' case matters.
                    Dim xmlParentElement As XmlElement = arTgtElement.Item(0)
                    Dim xmlChildren As XmlNodeList = Nothing
                    xmlChildren = xmlParentElement.ChildNodes
                    For i As Integer = 0 To xmlChildren.Count - 1 Step 1
                        Dim strWkTag As String = xmlChildren.Item(i).Name
                        If (0 = String.Compare(strAttribute, strWkTag)) Then            'Itemタグ(第二階層）の場合

                            For xmlAttr As Integer = 0 To xmlChildren.Item(i).Attributes.Count - 1
                                Dim strAttr As String = ""
                                strAttr = xmlChildren.Item(i).Attributes.Item(xmlAttr).Name
                                If (0 = String.Compare(C_ID, strAttr)) Then
                                    arIdList.Add(xmlChildren.Item(i).Attributes.Item(xmlAttr).Value)
                                End If
                            Next xmlAttr
                        End If
                    Next i
                End If
            End If

        Catch ex As Exception
            arIdList.Clear()
        Finally
        End Try

        Return arIdList
    End Function

    ''' <summary>
    ''' 【機能】XMLから属性値を読みだす
    ''' </summary>
    ''' <param name="strModelCode">モデル番号</param>
    ''' <param name="strElementPath">Item要素</param>
    ''' <param name="strElement">項目名</param>
    ''' <param name="iType">0:フルパス指定 1:部分指定</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetAttribute(ByVal strModelCode As String, _
                                  ByVal strElementPath As String, _
                                  ByVal strElement As String, _
                                  ByVal iType As Integer) As String
        ' Returns the text of the first direct child element named strElement under the first node
        ' found by strElementPath; XML attributes are not consulted. An unknown model, no matching
        ' node, a missing child or any error all give an empty string, so an empty result cannot
        ' tell a missing element from an empty one.
        Dim strRet As String = ""

        Try
            Dim bRet As Boolean = False
            Dim arTgtElement As XmlNodeList = Nothing
            Dim arNode As XmlNodeList = Nothing

            'モデル番号毎のXMLノードを検索
            bRet = SetActiveXmlDocument(strModelCode)
            If (True = bRet) Then
                If (0 = iType) Then
                    arTgtElement = m_ActiveXmlDoc.GetElementsByTagName(strElementPath)
                Else
                    arTgtElement = m_ActiveXmlDoc.SelectNodes(strElementPath)
                End If

                '対象ノードにヒットした場合
                If (0 < arTgtElement.Count) Then
                    Dim xmlItemElement As XmlElement = arTgtElement.Item(0)
                    arNode = xmlItemElement.ChildNodes
                    For i As Integer = 0 To arNode.Count - 1 Step 1
                        Dim strTagName As String = arNode.Item(i).Name
                        If (0 = String.Compare(strTagName, strElement)) Then            'Itemタグ(第二階層）の場合
                            ' InnerText joins the text of all descendants and keeps surrounding
                            ' white space, so a value written across lines keeps its line breaks.
                            strRet = arNode.Item(i).InnerText
                            Exit For
                        End If
                    Next i
                End If
            End If
        Catch ex As Exception
            strRet = ""
        End Try
        Return strRet
    End Function

    ''' <summary>
    ''' 【機能】XMLに属性値を設定する
    ''' </summary>
    ''' <param name="strModelCode">モデル番号</param>
    ''' <param name="strElementPath">Item要素</param>
    ''' <param name="strElement">項目名</param>
    ''' <param name="strAttribute">設定値</param>
    ''' <param name="iType">0:フルパス指定 1:部分指定</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SetAttribute(ByVal strModelCode As String, _
                                  ByVal strElementPath As String, _
                                  ByVal strElement As String, _
                                  ByVal strAttribute As String, _
                                  ByVal iType As Integer) As Boolean
        ' Writes strAttribute as the text of the first matching child element, in memory only;
        ' nothing here saves the document. Returns True whenever the model is loaded, even when no
        ' node or child matched and nothing was written.
        Dim sRet As Boolean = False

        Try
            Dim bRet As Boolean = False
            Dim arTgtElement As XmlNodeList = Nothing
            Dim arNode As XmlNodeList = Nothing

            'モデル番号毎のXMLノードを検索
            bRet = SetActiveXmlDocument(strModelCode)
            If (True = bRet) Then
                If (0 = iType) Then
                    arTgtElement = m_ActiveXmlDoc.GetElementsByTagName(strElementPath)
                Else
                    arTgtElement = m_ActiveXmlDoc.SelectNodes(strElementPath)
                End If

                '対象ノードにヒットした場合
                If (0 < arTgtElement.Count) Then
                    Dim xmlItemElement As XmlElement = arTgtElement.Item(0)
                    arNode = xmlItemElement.ChildNodes
                    For i As Integer = 0 To arNode.Count - 1 Step 1
                        Dim strTagName As String = arNode.Item(i).Name
                        If (0 = String.Compare(strTagName, strElement)) Then            'Itemタグ(第二階層）の場合
                            arNode.Item(i).InnerText = strAttribute
                            Exit For
                        End If
                    Next i
                End If
                sRet = True
            End If
        Catch ex As Exception
            sRet = False
        End Try

        Return sRet
    End Function
#End Region

#Region "ファイル操作"

    ''' <summary>
    ''' 【機能】指定場所(フォルダ名を含む）に存在するXMLファイルを読み込む
    ''' </summary>
    ''' <param name="strModelCode">モデル番号</param>
    ''' <param name="strFolder">格納位置</param>
    ''' <returns>True:読込み成功 False:読込み失敗</returns>
    ''' <remarks></remarks>
    Private Function ReadFile(ByVal strModelCode As String, _
                              ByVal strFolder As String) As Boolean

        ' Parses one file into a new XmlDocument and adds it under the model code. A parse error
        ' or a code that is already a key returns False and leaves the list unchanged.
        Dim strRet As Boolean = False

        Try
            Dim xmlDocWk As New XmlDocument

            ' With no resolver the parser does not fetch external DTDs or entities named in the
            ' file.
            xmlDocWk.XmlResolver = Nothing
            xmlDocWk.Load(strFolder)
            ' Add runs only after Load succeeds, so only fully parsed documents enter the list.
            m_salModelInfo.Add(strModelCode, xmlDocWk)
            strRet = True
        Catch ex As Exception
            strRet = False
        End Try

        Return strRet
    End Function

#End Region

    ''' <summary>
    ''' Returns the UnitType XML attribute of the ModelInfo element, or an empty string when the
    ''' model is not loaded or the attribute is absent. It also leaves that model selected for the
    ''' calling thread.
    ''' </summary>
    Public Function GetUnitType(ByVal strModelCode As String) As String
        Dim bLock As Boolean = False
        Dim strRet As String = ""

        Dim arTgtElement As XmlNodeList = Nothing

        'モデル番号毎のXMLノードを検索
        bLock = SetActiveXmlDocument(strModelCode)

        If (True = bLock) Then                  '対象のXMLを設定完了
            ' The path has no leading '//', so it is evaluated from the document node and matches
            ' only when ModelInfo is the root element; a ModelInfo nested deeper, which
            ' CheckFileData still counts as present, yields an empty UnitType.
            arTgtElement = m_ActiveXmlDoc.SelectNodes(C_MODELINFO)
            If (0 < arTgtElement.Count) Then
                For item As Integer = 0 To arTgtElement.Count - 1 Step 1
                    For attributes As Integer = 0 To arTgtElement.Item(item).Attributes.Count - 1
                        Dim strAttr As String = arTgtElement.Item(item).Attributes.Item(attributes).Name
                        If 0 = String.Compare(strAttr, C_MODELINFO_UNITTYPE) Then
                            strRet = arTgtElement.Item(item).Attributes.Item(attributes).Value
                            Exit For
                        End If
                    Next
                Next
            End If
        End If
        Return strRet

    End Function

    ''' <summary>
    ''' Accepts exactly the texts '', '0' and '1'; ' 1' or '01' fail because no numeric parsing is
    ''' done.
    ''' </summary>
    Private Function ChkUnitType(ByVal strModelCode As String) As Boolean
        Dim strRet As Boolean = False

        Dim strUnitType As String = GetUnitType(strModelCode)
        If (0 = String.Compare(strUnitType, "")) Or _
            (0 = String.Compare(strUnitType, "0")) Or _
            (0 = String.Compare(strUnitType, "1")) Then
            strRet = True
        Else
            strRet = False
        End If
        Return strRet
    End Function

    ''' <summary>
    ''' When a MainUnitItems section exists, each of its Items needs an id of at least 1, a SubFront
    ''' that parses as Int32 and a ModelCode that is the key of a loaded model. Without the section
    ''' only UnitType '1' fails. Returns False when the model itself is not loaded.
    ''' </summary>
    Private Function ChkMainUnitItems(ByVal strModelCode As String) As Boolean
        Dim strRet As Boolean = False
        Dim isLocked As Boolean = False
        Dim isTarget As Boolean = False
        Dim arTgtElement As XmlNodeList = Nothing

        Dim strUnitType As String = GetUnitType(strModelCode)

        'モデル番号毎のXMLノードを検索
        isLocked = SetActiveXmlDocument(strModelCode)

        If (True = isLocked) Then                  '対象のXMLを設定完了
            arTgtElement = m_ActiveXmlDoc.GetElementsByTagName(C_MAINUNITITEMS)
            If 0 < arTgtElement.Count Then        '要素が存在する場合
                ' Ids come from the first MainUnitItems element, while the existence test above
                ' accepts any MainUnitItems element in the document.
                Dim arId As ArrayList = GetIdList(strModelCode, "//" & C_MAINUNITITEMS, C_ITEM, 1)
                For i As Integer = 0 To arId.Count - 1 Step 1
                    Dim iTmp1 As Integer = 0
                    isLocked = Integer.TryParse(CStr(arId.Item(i)), iTmp1)
                    If False = isLocked Then          'ID値が数値に変換できない時はエラー(通過が正)
                        Exit Function
                    Else
                        If 1 > iTmp1 Then       'iD値が正の整数でない場合はエラー(通過が正)
                            Exit Function
                        End If
                    End If
                    'データ取得
                    Dim strElementPath As String = "//" & C_MAINUNITITEMS & "/" & C_ITEM & "[@" & C_ID & "='" & arId.Item(i) & "']"
                    Dim strWkMainModelCode As String = GetAttribute(strModelCode, strElementPath, C_MODELINFO_MODELCODE, 1)
                    Dim iTmp2 As Integer = 0
                    ' The model's own code is parsed here, decimal first and hexadecimal second;
                    ' ReadFileData loads only names that parse as hexadecimal, so for models it
                    ' loaded the second attempt succeeds.
                    isLocked = Integer.TryParse(strModelCode, iTmp2)
                    If False = isLocked Then            '10進で取得できない場合16進を試行
                        Try
                            iTmp2 = Integer.Parse(strModelCode, Globalization.NumberStyles.HexNumber)
                        Catch ex As Exception
                            Exit Function
                        End Try
                    End If
                    ' SubFront only has to parse as a decimal Int32; its range is not checked
                    ' here.
                    Dim strSubFront As String = GetAttribute(strModelCode, strElementPath, C_MODELINFO_SUBFRONT, 1)
                    Dim iTmp3 As Integer = 0
                    isLocked = Integer.TryParse(strSubFront, iTmp3)
                    If False = isLocked Then       'レジスタアドレスが数値に変換できない時はエラー(通過が正)
                        Exit Function
                    End If
                    ' The referenced main model must already be loaded under exactly this text;
                    ' during ReadFileData's first pass only models from earlier files that passed
                    ' their checks can match.
                    Dim iHit As Integer = m_salModelInfo.IndexOfKey(strWkMainModelCode)
                    If 0 > iHit Then          '配列番号が取得できない（該当記号が存在しない）場合はエラー(通過が正)
                        Exit Function
                    End If
                Next i
            Else
                If 0 = String.Compare(strUnitType, "1") Then       '1軸構造内蔵専用ユニット
                    Exit Function                                   '情報が存在しない場合にもエラー（通過が正）
                End If
            End If
            strRet = True
        End If

        Return strRet
    End Function

    ''' <summary>
    ''' For a loaded model CircuitNum must be an integer of at least 1 and OffsetValue an integer
    ''' from 0 to 65535; a missing element reads as an empty string and fails its parse.
    ''' </summary>
    Private Function ChkCircuitInfo(ByVal strModelCode As String) As Boolean
        Dim strRet As Boolean = False
        Try
            Dim strUnitType As String = GetUnitType(strModelCode)
            Dim arCircuit As ArrayList
            arCircuit = GetCircuitNumAndOffsetValue(strModelCode)
            If 2 = arCircuit.Count Then
                Dim iCircuitNum As Integer
                strRet = Integer.TryParse(CStr(arCircuit.Item(0)), iCircuitNum)       '回路数数値変換
                If False = strRet Then
                    Exit Function
                End If
                If 1 > iCircuitNum Then
                    Exit Function
                End If

                Dim iOffsetValue As Integer
                strRet = Integer.TryParse(CStr(arCircuit.Item(1)), iOffsetValue)       'オフセット値数値変換
                If False = strRet Then
                    Exit Function
                End If
                ' Example: OffsetValue 65535 passes, while 65536 and -1 fail.
                If (0 > iOffsetValue) Or (65535 < iOffsetValue) Then
                    Exit Function
                End If
            Else
                If 0 = String.Compare(strUnitType, "1") Then       '1軸構造内蔵専用ユニット
                    Exit Function                                   '情報が存在しない場合にエラー（通過が正）
                End If
            End If
            strRet = True
        Catch ex As Exception
            strRet = False
        End Try
        Return strRet
    End Function

    ''' <summary>
    ''' Returns {CircuitNum, OffsetValue} from the first CircuitInfo element, with empty strings for
    ''' missing elements, or an empty list when the model is not loaded.
    ''' </summary>
    Public Function GetCircuitNumAndOffsetValue(ByVal strModelCode As String) As ArrayList
        Dim arRet As New ArrayList
        arRet.Clear()
        Try
            Dim strElementPath As String = ""
            Dim bRet As Boolean = False
            bRet = SetActiveXmlDocument(strModelCode)
            If True = bRet Then
                strElementPath = "//" & C_CIRCUITINFO
                arRet.Add(GetAttribute(strModelCode, strElementPath, C_CIRCUITINFO_CIRCUITNUM, 1))
                arRet.Add(GetAttribute(strModelCode, strElementPath, C_CIRCUITINFO_OFFSETVALUE, 1))
            End If

        Catch ex As Exception
            arRet.Clear()
        End Try
        Return arRet
    End Function

    ''' <summary>
    ''' Empty passes; otherwise the value must parse as 0 or 1.
    ''' </summary>
    Private Function ChkConfigSharedType(ByVal strSharedType As String) As Boolean
        Dim strRet As Boolean = False

        Try
            Dim iSharedType As Integer = 0

            If 0 = String.Compare(strSharedType, "") Then
                strRet = True

            Else
                Dim bRet As Boolean = Integer.TryParse(strSharedType, iSharedType)
                If (True = bRet) And (0 = iSharedType Or 1 = iSharedType) Then
                    strRet = True
                End If
            End If
        Catch ex As Exception
            strRet = False
        Finally
        End Try
        Return strRet
    End Function

    ''' <summary>
    ''' Empty passes; otherwise any integer of 0 or more. Whether the id names an existing Item is
    ''' not checked.
    ''' </summary>
    Private Function ChkConfigLinkItemId(ByVal strLinkItemId As String) As Boolean
        Dim strRet As Boolean = False

        Try
            Dim iLength As Integer = 0
            If 0 = String.Compare(strLinkItemId, "") Then
                strRet = True
            Else
                Dim bRet As Boolean = Integer.TryParse(strLinkItemId, iLength)
                If (True = bRet) And (0 <= iLength) Then
                    strRet = True
                End If
            End If
        Catch ex As Exception
            strRet = False
        Finally
        End Try
        Return strRet
    End Function

    ''' <summary>
    ''' Empty passes; otherwise any Int32, negative values included.
    ''' </summary>
    Private Function ChkConfigLinkItemIdValue(ByVal strLinkItemIdValue As String) As Boolean
        Dim strRet As Boolean = False

        Try
            Dim iLength As Integer = 0
            If 0 = String.Compare(strLinkItemIdValue, "") Then
                strRet = True
            Else
                Dim bRet As Boolean = Integer.TryParse(strLinkItemIdValue, iLength)
                If (True = bRet) Then
                    strRet = True
                End If
            End If
        Catch ex As Exception
            strRet = False
        Finally
        End Try
        Return strRet
    End Function


    ''' <summary>
    ''' Empty passes; a written value must be 1, 2 or 3, so an explicit '0' fails even though 0 is
    ''' the internal code for no range check.
    ''' </summary>
    Private Function ChkConfigRangeType(ByVal strRangeType As String) As Boolean
        Dim strRet As Boolean = False

        Try
            Dim iRangeType As Integer = 0
            If 0 = String.Compare(strRangeType, "") Then
                strRet = True
            Else
                Dim bRet As Boolean = Integer.TryParse(strRangeType, iRangeType)
                If (True = bRet) And ((C_RANGETYPE_CUL <= iRangeType) And (iRangeType <= C_RANGETYPE_LOAD)) Then
                    strRet = True
                End If
            End If
        Catch ex As Exception
            strRet = False
        Finally
        End Try
        Return strRet
    End Function


    ''' <summary>
    ''' Empty passes; otherwise the value must be an integer, although ChkRangeMain later parses it
    ''' as Double.
    ''' </summary>
    Private Function ChkConfigSpecifiedRange(ByVal strSpecifiedRange As String) As Boolean
        Dim strRet As Boolean = False

        Try
            Dim iSpecifiedRange As Integer = 0
            If 0 = String.Compare(strSpecifiedRange, "") Then
                strRet = True
            Else
                strRet = Integer.TryParse(strSpecifiedRange, iSpecifiedRange)
            End If
        Catch ex As Exception
            strRet = False
        Finally
        End Try
        Return strRet
    End Function
#Region "本体設定 デフォルト値範囲チェック"
    ''' <summary>
    ''' Empty passes; otherwise any value that parses as Double in the current culture, including 0
    ''' and negatives.
    ''' </summary>
    Private Function ChkConfigMultiplyingFactor(ByVal strMultiplyingFactor As String) As Boolean
        Dim strRet As Boolean = False

        Try

            Dim dbSpecifiedRange As Double = 0.0

            If 0 = String.Compare(strMultiplyingFactor, "") Then        '２バイト０のNULL
                strRet = True
            Else
                strRet = Double.TryParse(strMultiplyingFactor, dbSpecifiedRange)        '数値変換判定
            End If
        Catch ex As Exception
            strRet = False
        Finally
        End Try
        Return strRet
    End Function

    ''' <summary>
    ''' Empty passes; otherwise any Int32. If the number names no config Item,
    ''' GetConfigDefaultAndMulti falls back to a default of 0 and a multiplier of 1. The primary
    ''' current and phase-wire tag numbers below use the same rule.
    ''' </summary>
    Private Function ChkConfigPrimaryVolItemId(ByVal strPrimaryVolItemId As String) As Boolean
        Dim strRet As Boolean = False

        Try
            Dim iPrimaryVolItemId As Integer = 0

            If 0 = String.Compare(strPrimaryVolItemId, "") Then        '２バイト０のNULL
                strRet = True
            Else
                strRet = Integer.TryParse(strPrimaryVolItemId, iPrimaryVolItemId)
            End If
        Catch ex As Exception
            strRet = False
        Finally
        End Try
        Return strRet
    End Function

    Private Function ChkConfigPrimaryCurItemId(ByVal strPrimaryCurItemId As String) As Boolean
        Dim strRet As Boolean = False

        Try
            Dim iPrimaryCurItemId As Integer = 0
            If 0 = String.Compare(strPrimaryCurItemId, "") Then        '２バイト０のNULL
                strRet = True
            Else
                strRet = Integer.TryParse(strPrimaryCurItemId, iPrimaryCurItemId)
            End If
        Catch ex As Exception
            strRet = False
        Finally
        End Try
        Return strRet
    End Function

    Private Function ChkConfigPhaseWireSystemItemId(ByVal strPhaseWireSystemItemId As String) As Boolean
        Dim strRet As Boolean = False

        Try
            Dim iPhaseWireSystemItemId As Integer = 0
            If 0 = String.Compare(strPhaseWireSystemItemId, "") Then        '２バイト０のNULL
                strRet = True
            Else
                strRet = Integer.TryParse(strPhaseWireSystemItemId, iPhaseWireSystemItemId)
            End If
        Catch ex As Exception
            strRet = False
        Finally
        End Try
        Return strRet
    End Function

    ''' <summary>
    ''' Returns one S_MAINUNIT_ITEMS per Item of the first MainUnitItems element, in document order,
    ''' holding the ModelCode and SubFront texts; an unknown model or a model without the section
    ''' gives an empty list.
    ''' </summary>
    Public Function GetMainUnitItems(ByVal strModelCode As String) As ArrayList
        Dim arTgtElement As XmlNodeList = Nothing
        Dim bRet As Boolean = False
        Dim bFlg As Boolean = True

        Dim arRet As New ArrayList

        arRet.Clear()
        'モデル番号毎のXMLノードを検索
        bRet = SetActiveXmlDocument(strModelCode)

        If (True = bRet) Then                  '対象のXMLを設定完了
            arTgtElement = m_ActiveXmlDoc.SelectNodes("//" & C_MAINUNITITEMS)
            If (0 < arTgtElement.Count) Then
                Dim arId As ArrayList = GetIdList(strModelCode, "//" & C_MAINUNITITEMS, C_ITEM, 1)
                For Item As Integer = 0 To arId.Count - 1 Step 1
                    Dim strElementPath As String = "//" & C_MAINUNITITEMS & "/" & C_ITEM & "[@" & C_ID & "='" & arId.Item(Item) & "']"
                    Dim strMainModelCode As String = GetAttribute(strModelCode, strElementPath, C_MODELINFO_MODELCODE, 1)
                    Dim strMainUseAddr As String = GetAttribute(strModelCode, strElementPath, C_MODELINFO_SUBFRONT, 1)
                    Dim strwk As S_MAINUNIT_ITEMS
                    strwk.strMainModelCode = strMainModelCode
                    strwk.strMainUseAddr = strMainUseAddr
                    arRet.Add(strwk)

                Next Item
            End If
        Else
            bFlg = False
        End If

        Return arRet
    End Function


    ''' <summary>
    ''' Lists {model code, ModelName} for every loaded model of UnitType '1' whose MainUnitItems
    ''' names strModelCode as ModelCode by exact text. A sub-unit that names the same main model in
    ''' two Items appears twice. An error ends the search and returns what was found so far.
    ''' </summary>
    Public Function GetSubUnitModelList(ByVal strModelCode As String) As ArrayList
        Dim strwk As S_MAINUNIT_ITEMS
        Dim bRet As Boolean = False
        Dim arRet As New ArrayList

        arRet.Clear()
        Try
            Dim arKeys As IList(Of String) = m_salModelInfo.Keys

            For model As Integer = 0 To arKeys.Count - 1 Step 1
                ' UnitType is read through the global gClsModelInfo instance, while keys and
                ' main-unit items come from this instance.
                Dim strUnitType As String = gClsModelInfo.GetUnitType(arKeys.Item(model))
                If strUnitType.Equals("1") Then     '1 = 1軸構造内蔵（専用ユニット）
                    Dim arMainUnitItems As ArrayList = GetMainUnitItems(arKeys.Item(model))
                    For i As Integer = 0 To arMainUnitItems.Count - 1 Step 1
                        strwk = CType(arMainUnitItems.Item(i), S_MAINUNIT_ITEMS)
                        If strwk.strMainModelCode.Equals(strModelCode) Then
                            Dim arItem(1) As String
                            Dim arModels As New ArrayList
                            arModels = GetProductModel(arKeys.Item(model))
                            If 0 < arModels.Count Then
                                arItem(0) = arKeys.Item(model)
                                arItem(1) = arModels.Item(1)
                                arRet.Add(arItem)
                            End If

                        End If
                    Next i
                End If
            Next model

        Catch ex As Exception

        End Try

        Return arRet
    End Function
    ''' <summary>
    ''' Finds the config Item whose id equals strId, takes its first SubItem and returns that
    ''' SubItem's DefaultValue and MultiplyingFactor as Doubles. The outputs start as 0 and 1 and
    ''' keep those values when no Item matches or a field does not parse, so a missing factor
    ''' multiplies by 1. Example: DefaultValue '5' and MultiplyingFactor '100' give 5 and 100.
    ''' </summary>
    Private Sub GetConfigDefaultAndMulti(ByVal strModelCode As String, _
                                         ByVal arItemIdList As ArrayList, _
                                         ByVal strId As String, _
                                         ByRef dblDefValue As Double, _
                                         ByRef dblMultiplyValue As Double)
        dblDefValue = 0
        dblMultiplyValue = 1

        Try

            For i As Integer = 0 To arItemIdList.Count - 1 Step 1
                ' The loop stops at the first Item with this id that has a SubItem; a matching
                ' Item without SubItems is passed over.
                If CStr(arItemIdList.Item(i)) = strId Then
                    Dim arSubItemId As ArrayList = GetConfigSubItemIdList(strModelCode, arItemIdList.Item(i))
                    If 0 < arSubItemId.Count Then
                        Dim arData As ArrayList = GetConfigItem(strModelCode, arItemIdList.Item(i), arSubItemId.Item(0), "")
                        ' A failed TryParse stores 0, which is also the fallback for the default;
                        ' for the factor the fallback of 1 is set explicitly after the failed
                        ' parse stored 0.
                        If Double.TryParse(arData.Item(6), dblDefValue) = False Then
                            dblDefValue = 0
                        End If

                        If Double.TryParse(arData.Item(13), dblMultiplyValue) = False Then
                            dblMultiplyValue = 1            '数値変換できない場合は破棄値
                            Exit Sub
                        Else
                            Exit Sub
                        End If
                    End If

                End If
            Next

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Checks strCheckValue against strMin and strMax, scaled by range type. With blnDefault True
    ''' the value is a percentage of a reference taken from the config items named by strCurId,
    ''' strVolId and strPhaseWireSystemItemId; with False it is absolute, and the reference is
    ''' dblCur, dblVol and dblPhase with the items' multipliers. Any parse error returns False.
    ''' </summary>
    Public Function ChkRangeMain(ByVal strModelCode As String, _
                                   ByVal strMin As String, _
                                   ByVal strMax As String, _
                                   ByVal strSpecifiedRange As String, _
                                   ByVal strVolId As String, _
                                   ByVal strCurId As String, _
                                   ByVal strPhaseWireSystemItemId As String, _
                                   ByVal strRangeType As String, _
                                   ByVal strCheckValue As String, _
                                   ByVal blnDefault As Boolean, _
                                   Optional ByVal dblVol As Double = 0.0, _
                                   Optional ByVal dblCur As Double = 0.0, _
                                   Optional ByVal dblPhase As Double = 0.0) As Boolean
        Dim blnResult As Boolean = False
        Try
            ' Check value, min and max must all parse as Double; an empty min or max, as on a
            ' list-type SubItem, throws and gives False.
            Dim dblDefValue As Double = Double.Parse(strCheckValue)
            Dim dblMin As Double = Double.Parse(strMin)
            Dim dblMax As Double = Double.Parse(strMax)

            ' No range type and no third value: a plain inclusive test, so min 0 and max 100
            ' accept 0 and 100 and reject 101.
            If strRangeType.Equals("") And strSpecifiedRange.Equals("") Then
                If (dblMin <= dblDefValue) And (dblDefValue <= dblMax) Then
                    blnResult = True
                Else
                    Exit Try
                End If

            Else
                Dim dbl3th As Double = 0.0
                Dim dblCurDef As Double = 0.0
                Dim dblCurMul As Double = 0.0
                Dim dblVolDef As Double = 0.0
                Dim dblVolMul As Double = 0.0
                Dim dblPhsDef As Double = 0.0
                Dim dblPhsMul As Double = 0.0
                Dim dblPtyFact As Double = 0.0
                Dim arItemId As ArrayList = GetConfigItemIdList(strModelCode)

                Dim iRangeType As Integer = 0
                ' An unparsable range type, including an empty one when a third value is given,
                ' becomes 0 and takes the unscaled branch at the end.
                If False = Integer.TryParse(strRangeType, iRangeType) Then
                    iRangeType = 0
                End If

                ' Current range: min, max and the third value are percentages of the reference
                ' current. Example with blnDefault True: current item default 5 and factor 100
                ' give 500; a DefaultValue of 80 becomes 400, and min 10 and max 120 become 50 and
                ' 600, so the check passes.
                If C_RANGETYPE_CUL = iRangeType Then             '最大電流の場合------------------

                    GetConfigDefaultAndMulti(strModelCode, arItemId, strCurId, dblCurDef, dblCurMul)
                    If False = blnDefault Then
                        dblCurDef = dblCur * dblCurMul
                    Else
                        dblCurDef *= dblCurMul
                        dblDefValue = (dblCurDef * dblDefValue) / 100.0
                    End If


                    dblMin = dblCurDef * (dblMin / 100.0)
                    dblMax = dblCurDef * (dblMax / 100.0)
                    If False = strSpecifiedRange.Equals("") Then
                        dbl3th = dblCurDef * (Double.Parse(strSpecifiedRange) / 100.0)
                    End If
                    blnResult = ChkRange(strSpecifiedRange, dblMin, dblMax, dbl3th, dblDefValue)

                ElseIf C_RANGETYPE_VOL = iRangeType Then        '最大電圧の場合------------------
                    ' Voltage range: the same scaling as the current range, using the voltage item
                    ' named by strVolId.
                    GetConfigDefaultAndMulti(strModelCode, arItemId, strVolId, dblVolDef, dblVolMul)
                    If False = blnDefault Then
                        dblVolDef = dblVol * dblVolMul
                    Else
                        dblVolDef *= dblVolMul
                        dblDefValue = (dblVolDef * dblDefValue) / 100.0
                    End If


                    dblMin = dblVolDef * (dblMin / 100.0)
                    ' The upper bound is further multiplied by 15/11: with a reference of 110 and
                    ' max 100, the bound becomes 110 * 1.0 * 15 / 11 = 150.
                    dblMax = dblVolDef * (dblMax / 100.0) * 15.0 / 11.0
                    If False = strSpecifiedRange.Equals("") Then
                        dbl3th = dblVolDef * (Double.Parse(strSpecifiedRange) / 100.0)
                    End If
                    blnResult = ChkRange(strSpecifiedRange, dblMin, dblMax, dbl3th, dblDefValue)

                ElseIf C_RANGETYPE_LOAD = iRangeType Then        '負荷容量の場合
                    ' Load range: the reference is a load computed from current, voltage and the
                    ' phase-wire system, each read from the config item it names.
                    GetConfigDefaultAndMulti(strModelCode, arItemId, strCurId, dblCurDef, dblCurMul)
                    GetConfigDefaultAndMulti(strModelCode, arItemId, strVolId, dblVolDef, dblVolMul)
                    GetConfigDefaultAndMulti(strModelCode, arItemId, strPhaseWireSystemItemId, dblPhsDef, dblPhsMul)
                    If False = blnDefault Then
                        dblCurDef = dblCur * dblCurMul
                        dblVolDef = dblVol * dblVolMul
                        ' The phase value is used without its multiplier in both modes; with
                        ' blnDefault True it is the phase item's own DefaultValue.
                        dblPhsDef = dblPhase
                    Else
                        dblCurDef *= dblCurMul
                        dblVolDef *= dblVolMul
                    End If
                    ' CorrectionPhaseValueIndex turns the phase value into a ListItem Value minus
                    ' 1, and that index selects the factor; index 2 and any other value fall to
                    ' the square root of 3.
                    Select Case CorrectionPhaseValueIndex(strModelCode, dblPhsDef, strPhaseWireSystemItemId)
                        Case 0      '単相2線式
                            dblPtyFact = 1.0
                        Case 1      '単相3線式
                            dblPtyFact = 2.0
                        Case 3      '3相4線式
                            dblPtyFact = 3.0
                        Case Else   '3相3線Y結線
                            dblPtyFact = Math.Sqrt(3.0)
                    End Select
                    ' Example: factor 2 for index 1, current 100 and voltage 100 give 2 * 100 *
                    ' 100 / 1000 = 20; min 0 and max 120 become 0 and 24, and a default of 50 is
                    ' tested as 20 * 50 / 100 = 10, which passes.
                    Dim dblMaxLoad As Double = dblPtyFact * dblCurDef * dblVolDef / 1000.0
                    dblMin = dblMaxLoad * (dblMin / 100.0)
                    dblMax = dblMaxLoad * (dblMax / 100.0)
                    If False = strSpecifiedRange.Equals("") Then
                        dbl3th = dblMaxLoad * (Double.Parse(strSpecifiedRange) / 100.0)
                    End If
                    ' Here the default is converted to an absolute load only in the ChkRange
                    ' argument; an absolute check value is compared unchanged.
                    If False = blnDefault Then
                        blnResult = ChkRange(strSpecifiedRange, dblMin, dblMax, dbl3th, dblDefValue)
                    Else
                        blnResult = ChkRange(strSpecifiedRange, dblMin, dblMax, dbl3th, dblMaxLoad * dblDefValue / 100.0)
                    End If
                Else
                    ' Range type 0 or unknown with a third value: bounds stay unscaled and the
                    ' third value is used as written.
                    If False = strSpecifiedRange.Equals("") Then
                        dbl3th = Double.Parse(strSpecifiedRange)
                    End If

                    blnResult = ChkRange(strSpecifiedRange, dblMin, dblMax, dbl3th, dblDefValue)

                End If

            End If          '範囲チェック要項目

        Catch ex As Exception

        End Try
        Return blnResult
    End Function
    ''' <summary>
    ''' With no third value the test is inclusive from min to max. With a third value the accepted
    ''' range depends on which side of max the third value lies and on the sign of the value; when
    ''' the third value equals max every value fails.
    ''' </summary>
    Private Function ChkRange(ByVal strSpecifiedRange As String, ByVal dblMin As Double, ByVal dblMax As Double, ByVal dbl3th As Double, ByVal dblDefValue As Double) As Boolean
        Dim blnResult As Boolean = False
        Try
            If strSpecifiedRange.Equals("") Then
                If (dblMin <= dblDefValue) And (dblDefValue <= dblMax) Then
                    blnResult = True
                End If

            Else
                ' Third value below max: non-negative values must lie from the third value to max,
                ' negative values above -max and at most min. Example: min -50, max 100 and third
                ' 10 accept 50 and -60 and reject 5 and -20.
                If dbl3th < dblMax Then
                    If 0 <= dblDefValue Then
                        If (dbl3th <= dblDefValue) And (dblDefValue <= dblMax) Then
                            blnResult = True
                        End If
                    Else
                        If (dblMax * -1 < dblDefValue) _
                        And (dblDefValue <= dblMin) Then
                            blnResult = True
                        End If
                    End If

                ElseIf dblMax < dbl3th Then
                    ' Third value above max: non-negative values must lie from max to the third
                    ' value, negative values from min to max. Example: min -10, max 20 and third
                    ' 50 accept 30 and -5 and reject 10.
                    If 0 <= dblDefValue Then
                        If (dblMax <= dblDefValue) And (dblDefValue <= dbl3th) Then
                            blnResult = True
                        End If
                    Else
                        If (dblMin <= dblDefValue) And (dblDefValue <= dblMax) Then
                            blnResult = True
                        End If

                    End If
                End If
            End If

        Catch ex As Exception

        End Try
        Return blnResult
    End Function
#End Region

    ''' <summary>
    ''' Empty passes; otherwise any Int32.
    ''' </summary>
    Private Function ChkConfigItemIdentification(ByVal strItemIdentification As String) As Boolean
        Dim strRet As Boolean = False

        Try
            Dim iItemIdentification As Integer = 0
            If 0 = String.Compare(strItemIdentification, "") Then
                strRet = True

            Else
                strRet = Integer.TryParse(strItemIdentification, iItemIdentification)
            End If

        Catch ex As Exception
            strRet = False
        Finally
        End Try
        Return strRet
    End Function

#Region "本体設定 デフォルト値範囲チェック"

    ''' <summary>
    ''' 【機能】設定項目のデフォルト値を求める
    ''' </summary>
    ''' <param name="strRangeType">範囲判定タイプ</param>
    ''' <param name="arConfigItemIdList"></param>
    ''' <param name="arConfigItemList"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CalculationDefaultValue(ByVal strModelCode As String, _
                                        ByVal strRangeType As String, _
                                        ByVal arConfigItemIdList As ArrayList, _
                                        ByVal arConfigItemList As ArrayList) As String
        ' Computes an absolute default from the 25-field list of one SubItem, as returned by
        ' GetConfigItem, and the model's config Item ids, with lookups through the global
        ' gClsModelInfo. Range type 1 uses the item named at index 15, type 2 index 14, type 3
        ' indexes 14 to 16; any other type returns an empty string. The reference is then scaled
        ' by DefaultValue at index 6 as a percentage and rounded down.
        Dim strRet As String = ""


        Try
            Dim iRangeType As Integer = 0 'Calculationタイプ
            Dim dblCurDefValue As Double = 0.0
            Dim dblCurMulti As Double = 0.0
            Dim dblVolDefValue As Double = 0.0
            Dim dblVolMulti As Double = 0.0
            Dim dblPhsDefValue As Double = 0.0
            Dim dblPhsMulti As Double = 0.0
            Dim dblPhaseFactpr As Double = 0.0

            Dim dblRate As Double = 0.0
            Dim iRateDef As Integer
            Dim dblToDef As Double = 0.0


            ' An unparsable or empty range type becomes 0 and leads to the empty-string result
            ' below.
            If False = Integer.TryParse(strRangeType, iRangeType) Then
                iRangeType = C_RANGETYPE_NON 'Calculation=0 	デフォルト値をそのまま算出する。
            End If

            ' Reference current is the current item's default times its multiplier; 5 and 100 give
            ' 500.
            If C_RANGETYPE_CUL = iRangeType Then
                gClsModelInfo.GetConfigDefaultAndMulti(strModelCode, arConfigItemIdList, CStr(arConfigItemList.Item(15)), dblCurDefValue, dblCurMulti)
                dblToDef = dblCurDefValue * dblCurMulti
            ElseIf C_RANGETYPE_VOL = iRangeType Then
                gClsModelInfo.GetConfigDefaultAndMulti(strModelCode, arConfigItemIdList, CStr(arConfigItemList.Item(14)), dblVolDefValue, dblVolMulti)
                dblToDef = dblVolDefValue * dblVolMulti
            ElseIf C_RANGETYPE_LOAD = iRangeType Then
                ' The reference load uses the same phase factors as ChkRangeMain; the phase item's
                ' default goes to CorrectionPhaseValueIndex without its multiplier.
                gClsModelInfo.GetConfigDefaultAndMulti(strModelCode, arConfigItemIdList, CStr(arConfigItemList.Item(15)), dblCurDefValue, dblCurMulti)
                gClsModelInfo.GetConfigDefaultAndMulti(strModelCode, arConfigItemIdList, CStr(arConfigItemList.Item(14)), dblVolDefValue, dblVolMulti)
                gClsModelInfo.GetConfigDefaultAndMulti(strModelCode, arConfigItemIdList, CStr(arConfigItemList.Item(16)), dblPhsDefValue, dblPhsMulti)

                dblCurDefValue = dblCurDefValue * dblCurMulti
                dblVolDefValue = dblVolDefValue * dblVolMulti

                Select Case CorrectionPhaseValueIndex(strModelCode, dblPhsDefValue, CStr(arConfigItemList.Item(16)))
                    Case 0      '単相2線式
                        dblPhaseFactpr = 1.0
                    Case 1      '単相3線式
                        dblPhaseFactpr = 2.0
                    Case 3      '3相4線式
                        dblPhaseFactpr = 3.0
                    Case Else   '3相3線Y結線
                        dblPhaseFactpr = Math.Sqrt(3.0)
                End Select
                dblToDef = dblPhaseFactpr * dblCurDefValue * dblVolDefValue / 1000.0

            Else
                Exit Try
            End If

            ' A DefaultValue that parses as an integer is a percentage of the reference; otherwise
            ' the reference itself is the default. Example: reference 500 and DefaultValue 80 give
            ' 400; the result is rounded down, so 20 * 33 / 100 = 6.6 gives '6' and -2.5 gives
            ' '-3'.
            If Integer.TryParse(CStr(arConfigItemList.Item(6)), iRateDef) Then '上記チェックケースのデフォルトを得るときは、負荷容量を比率をかけた値を規定値とする。
                dblRate = dblToDef * iRateDef / 100.0
            Else
                dblRate = dblToDef
            End If
            '小数点以下切り捨て ' 算出した上下限値が整数でない場合は整数に変換
            strRet = Math.Floor(dblRate).ToString
        Catch ex As Exception
            strRet = ""
        End Try
        Return strRet
    End Function


#End Region
    ''' <summary>
    ''' Empty passes; otherwise any Int32. The VT, second-voltage phase-wire and second-voltage
    ''' primary tag numbers below follow the same rule.
    ''' </summary>
    Private Function ChkConfigSecondVolItemId(ByVal strSecondVolItemId As String) As Boolean
        Dim strRet As Boolean = False

        Try
            Dim iSecondVolItemId As Integer = 0
            If 0 = String.Compare(strSecondVolItemId, "") Then        '２バイト０のNULL
                strRet = True
            Else
                strRet = Integer.TryParse(strSecondVolItemId, iSecondVolItemId)
            End If
        Catch ex As Exception
            strRet = False
        Finally
        End Try
        Return strRet
    End Function

    Private Function ChkConfigVTYesNoItemId(ByVal strVTYesNoItemId As String) As Boolean
        Dim strRet As Boolean = False

        Try
            Dim iVTYesNoItemId As Integer = 0
            If 0 = String.Compare(strVTYesNoItemId, "") Then        '２バイト０のNULL
                strRet = True
            Else
                strRet = Integer.TryParse(strVTYesNoItemId, iVTYesNoItemId)
            End If
        Catch ex As Exception
            strRet = False
        Finally
        End Try
        Return strRet
    End Function

    Private Function ChkConfigPhaseWireSystemItemId_2nd(ByVal strPhaseWireSystemItemId As String) As Boolean
        Dim strRet As Boolean = False

        Try
            Dim iPhaseWireSystemItemId_2nd As Integer = 0
            If 0 = String.Compare(strPhaseWireSystemItemId, "") Then        '２バイト０のNULL
                strRet = True
            Else
                strRet = Integer.TryParse(strPhaseWireSystemItemId, iPhaseWireSystemItemId_2nd)
            End If
        Catch ex As Exception
            strRet = False
        Finally
        End Try
        Return strRet
    End Function


    Private Function ChkConfigPrimaryVolItemId_2nd(ByVal strPrimaryVolItemId As String) As Boolean
        Dim strRet As Boolean = False

        Try
            Dim iPrimaryVolItemId_2nd As Integer = 0

            If 0 = String.Compare(strPrimaryVolItemId, "") Then        '２バイト０のNULL
                strRet = True
            Else
                strRet = Integer.TryParse(strPrimaryVolItemId, iPrimaryVolItemId_2nd)
            End If
        Catch ex As Exception
            strRet = False
        Finally
        End Try
        Return strRet
    End Function

    ''' <summary>
    ''' Empty passes; otherwise only 1 or 2, the same values ChkDirectVoltagePrimaryVolType
    ''' requires.
    ''' </summary>
    Private Function ChkConfigPrimaryVolType(ByVal strPrimaryVolType As String) As Boolean
        Dim strRet As Boolean = False

        Try
            Dim iPrimaryVolType As Integer = 0
            If 0 = String.Compare(strPrimaryVolType, "") Then        '２バイト０のNULL
                strRet = True
            Else
                Dim bRet As Boolean = Integer.TryParse(strPrimaryVolType, iPrimaryVolType)
                If (True = bRet) And (1 <= iPrimaryVolType) And (iPrimaryVolType <= 2) Then
                    strRet = True
                End If
            End If
        Catch ex As Exception
            strRet = False
        Finally
        End Try
        Return strRet
    End Function

    ''' <summary>
    ''' An absent section passes. A present one needs at least one Item, and each Item needs an id
    ''' of at least 1, valid PhaseWireSystem, PrimaryVoltageType and PrimaryVoltage values, and all
    ''' three elements present.
    ''' </summary>
    Private Function ChkDirectVoltageItems(ByVal strModelCode As String) As Boolean
        Dim strRet As Boolean = False

        Try
            Dim bLock As Boolean = False
            Dim arTgtElement As XmlNodeList = Nothing

            'モデル番号毎のXMLノードを検索
            bLock = False
            Dim isNodePass As Boolean = False
            arTgtElement = Nothing
            bLock = SetActiveXmlDocument(strModelCode)
            If (True = bLock) Then
                arTgtElement = m_ActiveXmlDoc.GetElementsByTagName(C_DIRECTVOLTAGEITEMS)
                If (0 < arTgtElement.Count) Then

                    Dim arItemId As ArrayList = GetDirectVoltageItemIdList(strModelCode)
                    For i As Integer = 0 To arItemId.Count - 1 Step 1
                        bLock = ChkDirectVoltageItemId(arItemId.Item(i))
                        If (False = bLock) Then
                            Exit Function
                        End If
                        Dim arData As ArrayList = GetDirectVoltageItem(strModelCode, arItemId.Item(i))

                        bLock = ChkDirectVoltagePhaseWireSystem(arData.Item(0))                 'データチェック<相線系>
                        If (False = bLock) Then
                            Exit Function
                        End If

                        bLock = ChkDirectVoltagePrimaryVolType(arData.Item(1))                  'データチェック<一次電圧種別>
                        If (False = bLock) Then
                            Exit Function
                        End If

                        bLock = ChkDirectVoltagePrimaryVolTage(arData.Item(2))        'データチェック<一次電圧>
                        If (False = bLock) Then
                            Exit Function
                        End If

                        Dim tags As New List(Of String)
                        Dim strElementPath As String = "//" & C_DIRECTVOLTAGEITEMS & "/" & C_ITEM & "[@" & C_ID & "='" & arItemId.Item(i) & "']/"
                        tags.AddRange(New String() {C_DIRECTVOLITEMS_PHASEWIRESYSTEM, C_DIRECTVOLITEMS_PRIMARYVOLTYPE, C_DIRECTVOLITEMS_PRIMARYVOL})

                        bLock = ChkTags(strElementPath, tags)
                        If (False = bLock) Then
                            Exit Function
                        End If
                        isNodePass = True

                    Next i

                    'Elementの存在が条件の場合はReturn False

                    If (False = isNodePass) Then
                        ' Reached with False only when the section has no Item, since a failing
                        ' Item has already returned.
                        Exit Function
                    End If
                End If
            End If
            strRet = True
        Catch ex As Exception
            strRet = False
        Finally
        End Try
        Return strRet
    End Function

    ''' <summary>
    ''' 【機能】直接相電圧表示用データ設定のItemIdを返す
    ''' </summary>
    ''' <param name="strModelCode">モデル番号</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetDirectVoltageItemIdList(ByVal strModelCode As String) As ArrayList
        ' Ids of the Item children of the first DirectVoltageItems element, in document order.
        Dim strElementPath As String = "//" & C_DIRECTVOLTAGEITEMS
        Return GetIdList(strModelCode, strElementPath, C_ITEM, 1)
    End Function

    Private Function ChkDirectVoltageItemId(ByVal strConfigItemId As String) As Boolean
        Dim strRet As Boolean = False

        Try
            strRet = ChkMultiId(strConfigItemId)
        Catch ex As Exception
            strRet = False
        Finally
        End Try
        Return strRet
    End Function

    ''' <summary>
    ''' 【機能】直接相電圧表示用データ設定を返す
    ''' </summary>
    ''' <param name="strModelCode"></param>
    ''' <param name="strItemId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetDirectVoltageItem(ByVal strModelCode As String, _
                                  ByVal strItemId As String) As ArrayList

        ' Returns {PhaseWireSystem, PrimaryVoltageType, PrimaryVoltage} for one Item, empty
        ' strings for missing elements, or an empty list when the id is empty.
        Dim arRet As New ArrayList
        arRet.Clear()
        Try
            If (False = strItemId.Equals("")) Then
                Dim strElementPath As String = "//" & C_DIRECTVOLTAGEITEMS & "/" & C_ITEM & "[@" & C_ID & "='" & strItemId & "']"

                arRet.Add(GetAttribute(strModelCode, strElementPath, C_DIRECTVOLITEMS_PHASEWIRESYSTEM, 1))          '0:相線系
                arRet.Add(GetAttribute(strModelCode, strElementPath, C_DIRECTVOLITEMS_PRIMARYVOLTYPE, 1))           '1:一次電圧種別
                arRet.Add(GetAttribute(strModelCode, strElementPath, C_DIRECTVOLITEMS_PRIMARYVOL, 1))               '2:一次電圧

            End If
        Catch ex As Exception
            arRet.Clear()
        End Try
        Return arRet
    End Function

    Private Function ChkDirectVoltagePhaseWireSystem(ByVal strPhaseWireSystem As String) As Boolean
        Dim strRet As Boolean = False

        Try
            Dim iPhaseWireSystem As Integer = 0

            Dim bRet As Boolean = Integer.TryParse(strPhaseWireSystem, iPhaseWireSystem)
            ' PhaseWireSystem must be an integer from 1 to 6; an empty value fails, unlike the
            ' optional config fields.
            If (True = bRet) And (1 <= iPhaseWireSystem) And (iPhaseWireSystem <= 6) Then
                strRet = True
            End If
        Catch ex As Exception
            strRet = False
        Finally
        End Try
        Return strRet
    End Function

    Private Function ChkDirectVoltagePrimaryVolType(ByVal strPrimaryVolType As String) As Boolean
        Dim strRet As Boolean = False

        Try
            Dim iPrimaryVolType As Integer = 0

            Dim bRet As Boolean = Integer.TryParse(strPrimaryVolType, iPrimaryVolType)
            ' Required integer 1 or 2; an empty value fails.
            If (True = bRet) And (1 <= iPrimaryVolType) And (iPrimaryVolType <= 2) Then
                strRet = True
            End If
        Catch ex As Exception
            strRet = False
        Finally
        End Try
        Return strRet
    End Function

    Private Function ChkDirectVoltagePrimaryVolTage(ByVal strPrimaryVolTage As String) As Boolean
        Dim strRet As Boolean = False

        Try
            Dim iPrimaryVolTage As Integer = 0
            ' Any Int32 passes, including zero and negatives; only non-numeric or empty text
            ' fails.
            Dim bRet As Boolean = Integer.TryParse(strPrimaryVolTage, iPrimaryVolTage)
            If (True = bRet) Then       '0以上のチェックはNG
                strRet = True
            End If
        Catch ex As Exception
            strRet = False
        Finally
        End Try
        Return strRet
    End Function

    ''' <summary>
    ''' Empty passes; a written value must be exactly the integer 1, so '0' fails.
    ''' </summary>
    Private Function ChkOverflowCheck(ByVal strChkOverflowCheck As String) As Boolean
        Dim strRet As Boolean = False

        Try
            Dim iOverflowCheck As Integer = 0
            If 0 = String.Compare(strChkOverflowCheck, "") Then
                strRet = True
            Else
                Dim bRet As Boolean = Integer.TryParse(strChkOverflowCheck, iOverflowCheck)
                If (True = bRet) And (1 = iOverflowCheck) Then
                    strRet = True
                End If
            End If
        Catch ex As Exception
            strRet = False
        Finally
        End Try
        Return strRet
    End Function

    ''' <summary>
    ''' Empty passes; otherwise an integer of at least 1. ChkConfigCircuitsYesNoItemId applies the
    ''' same rule.
    ''' </summary>
    Private Function ChkConfigSideItemId(ByVal strItemId As String) As Boolean
        Dim strRet As Boolean = False

        Try
            Dim iItemId As Integer = 0
            If 0 = String.Compare(strItemId, "") Then
                strRet = True
            Else
                Dim bRet As Boolean = Integer.TryParse(strItemId, iItemId)
                If (True = bRet) And (1 <= iItemId) Then
                    strRet = True
                End If
            End If
        Catch ex As Exception
            strRet = False
        Finally
        End Try
        Return strRet
    End Function
    Private Function ChkConfigCircuitsYesNoItemId(ByVal strItemId As String) As Boolean
        Dim strRet As Boolean = False

        Try
            Dim iItemId As Integer = 0
            If 0 = String.Compare(strItemId, "") Then
                strRet = True
            Else
                Dim bRet As Boolean = Integer.TryParse(strItemId, iItemId)
                If (True = bRet) And (1 <= iItemId) Then
                    strRet = True
                End If
            End If
        Catch ex As Exception
            strRet = False
        Finally
        End Try
        Return strRet

    End Function

    ''' <summary>
    ''' 【機能】分担乗数のチェック
    ''' </summary>
    ''' <param name="strBrokenDownMultiplyingFactor"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ChkConfigBrokenDownMultiplyingFactor(ByVal strBrokenDownMultiplyingFactor As String) As Boolean
        ' Empty passes; otherwise an integer of 0 or more, so fractional factors such as 0.5 fail.
        Dim strRet As Boolean = False

        Try
            Dim iBrokenDownMultiplyingFactor As Integer = 0
            If (0 = String.Compare(strBrokenDownMultiplyingFactor, "")) Then
                strRet = True
            Else
                Dim bRet As Boolean = Integer.TryParse(strBrokenDownMultiplyingFactor, iBrokenDownMultiplyingFactor)
                If (True = bRet) And (0 <= iBrokenDownMultiplyingFactor) Then
                    strRet = True
                End If
            End If
        Catch ex As Exception
            strRet = False
        Finally
        End Try
        Return strRet
    End Function

    ''' <summary>
    ''' 【機能】表示を補正します（DBは現在選択している相線式の0から始まるインデックス）
    ''' </summary>
    ''' <param name="dblPhaseValue"> [i/o] 相線式を指定するdblPhaseValueにより指定された相線式のインデックス</param>
    ''' <param name="strPhaseWireSystemItemId"> [in] 相線式を指示する相線式</param>
    ''' <returns>値</returns>
    ''' <remarks></remarks>
    Private Function CorrectionPhaseValueIndex(ByVal strModelCode As String, ByVal dblPhaseValue As Double, ByVal strPhaseWireSystemItemId As String) As Integer

        ' Treats dblPhaseValue as a zero-based position among the ListItems of the first SubItem
        ' of config Item strPhaseWireSystemItemId and returns that ListItem's Value minus 1. When
        ' the Item has no SubItem or the position is past the end, the rounded position itself is
        ' returned. Example: ListItem Values 1, 2 and 4 with position 2 give 3.
        Dim iDefValue As Integer = CInt(dblPhaseValue)

        '2回路情報を取得する
        Dim arData As ArrayList = gClsModelInfo.GetConfigSubItemIdList(strModelCode, strPhaseWireSystemItemId)     'SubItemId

        If 0 < arData.Count Then
            Dim iIndex As Integer = 0

            Dim arListItems As ArrayList = GetConfigListItemIdList(strModelCode, strPhaseWireSystemItemId, arData.Item(0).ToString)

            ' Only the upper end is tested: a negative position throws from the ArrayList index,
            ' as does a Value that is not numeric, and with no handler here the exception reaches
            ' the caller's Try, which reports a failed check or an empty default.
            If CInt(dblPhaseValue) < arListItems.Count Then
                Dim arDatas As ArrayList = gClsModelInfo.GetConfigItem(strModelCode, strPhaseWireSystemItemId, arData.Item(0).ToString, arListItems.Item(CInt(dblPhaseValue)).ToString)

                iDefValue = CInt(arDatas.Item(1).ToString) - 1         'リストタグに保持されている値から1を引いたモノ
            End If

        End If
        Return iDefValue
    End Function

    Public Function GetPhaseValueIndex(ByVal strModelCode As String, ByVal dblPhaseValue As Double, ByVal strPhaseWireSystemItemId As String) As Double

        ' Reverse of CorrectionPhaseValueIndex: returns the zero-based position of the first
        ' ListItem whose Value text equals dblPhaseValue.ToString(), or dblPhaseValue minus 1 when
        ' none matches. Example: with Values 1, 2 and 4, the value 4 maps to position 2, while 3
        ' is not found and gives 2.
        Dim dblDefValue As Double = dblPhaseValue - 1

        '2回路情報を取得する
        Dim arData As ArrayList = gClsModelInfo.GetConfigSubItemIdList(strModelCode, strPhaseWireSystemItemId)     'SubItemId

        If 0 < arData.Count Then
            Dim arListItems As ArrayList = GetConfigListItemIdList(strModelCode, strPhaseWireSystemItemId, arData.Item(0).ToString)
            For j As Integer = 0 To arListItems.Count - 1
                Dim arDatas As ArrayList = gClsModelInfo.GetConfigItem(strModelCode, strPhaseWireSystemItemId, arData.Item(0).ToString, arListItems.Item(j).ToString)
                ' The comparison is on text, so a Value written as '04' never matches 4, and
                ' ToString uses the current culture for fractional values.
                If CStr(arDatas.Item(1)).Equals(dblPhaseValue.ToString) Then
                    dblDefValue = j
                    Exit For
                End If
            Next
        End If

        Return dblDefValue
    End Function

End Class
