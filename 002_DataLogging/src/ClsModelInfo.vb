''' <summary>
''' Loads one XML definition file per model from a folder, keyed by the file name read as a
''' hexadecimal model code. It checks each file's ModelInfo, MultiplierItems, ConfigItems and
''' MeasureItems sections and answers lookups of their ids and child-element values. ReadFileData
''' must run first: it fills the sorted list and removes each file that fails CheckFileData, so the
''' getters only see files that passed. Almost every accessor first calls SetActiveXmlDocument,
''' which points the shared m_ActiveXmlDoc at the requested model, before GetIdList or GetAttribute
''' query it. Each Chk method catches its own exceptions and returns False instead of throwing.
''' </summary>
Public Class ClsModelInfo

#Region "Declarations"
    Private Const C_DELIMETED_FOLDER = "\"
    Private Const C_MODELINFO = "ModelInfo"
    Private Const C_MULTIPLIERITEMS = "MultiplierItems"
    Private Const C_CONFIGITEMS = "ConfigItems"
    Private Const C_MEASUREITEMS = "MeasureItems"
    Private Const C_LISTITEMS = "ListItems"
    Private Const C_ITEM = "Item"
    Private Const C_SUBITEM = "SubItem"
    Private Const C_LISTITEM = "ListItem"
    ''' <summary>
    ''' GetIdList keeps only attributes whose name equals this text under a case-sensitive
    ''' comparison, so an attribute spelled Id or ID is ignored and its element contributes no id.
    ''' </summary>
    Private Const C_ID = "id"
    'Model部
    Private Const C_MODELINFO_PRODUCTNAME = "ProductName"
    Private Const C_MODELINFO_MODELNAME = "ModelName"
    'MultiplierItems部
    Private Const C_MULTIPLIERITEMS_REGADR = "RegisterAddress"
    'ConfigItems部
    Private Const C_CONFIGITEMS_NAME = "Name"
    Private Const C_CONFIGITEMS_REGADR = "RegisterAddress"
    Private Const C_CONFIGITEMS_REGLEN = "RegisterLength"
    Private Const C_CONFIGITEMS_SETTYPE = "SetType"
    Private Const C_CONFIGITEMS_MINIMUMVALUE = "MinimumValue"
    Private Const C_CONFIGITEMS_MAXIMUMVALUE = "MaximumValue"
    Private Const C_CONFIGITEMS_DEFAULTVALUE = "DefaultValue"
    Private Const C_CONFIGITEMS_UNIT = "Unit"
    Private Const C_CONFIGITEMS_DISPLAY = "Display"
    ''' <summary>
    ''' Display and Value are children of a ListItem, not of a SubItem; GetConfigItem reads them
    ''' only when it is given all three ids.
    ''' </summary>
    Private Const C_CONFIGITEMS_VALUE = "Value"
    'MeasureItems部
    Private Const C_MEASUREITEMS_NAME = "Name"
    Private Const C_MEASUREITEMS_REGADR = "RegisterAddress"
    Private Const C_MEASUREITEMS_REGLEN = "RegisterLength"
    Private Const C_MEASUREITEMS_MEATYPE = "MeasureType"
    Private Const C_MEASUREITEMS_UNIT = "Unit"
    Private Const C_MEASUREITEMS_MULTIPLIERID = "MultiplierId"
    ''' <summary>
    ''' MaximumCountValue is read for every MeasureItem, but ChkMeasureItems checks it and requires
    ''' it only when MeasureType is 1.
    ''' </summary>
    Private Const C_MEASUREITEMS_MAXCNTVALUE = "MaximumCountValue"
    'クラス内プライベート変数
    Private m_salModelInfo As SortedList(Of String, System.Xml.XmlDocument)     'アクティブな受信データXMLファイル(Modelコード)
    ''' <summary>
    ''' Shared cursor set by SetActiveXmlDocument and read by GetIdList, GetAttribute, SetAttribute,
    ''' CheckFileData and the section checks. ChkTags reads it without selecting again, so it must
    ''' already point at the model being checked.
    ''' </summary>
    Private m_ActiveXmlDoc As System.Xml.XmlDocument     'アクティブな受信データXMLファイル
#End Region

#Region "Constracts"
    ''' <summary>
    ''' Starts with an empty model list, so every model lookup finds nothing and returns an empty
    ''' result until ReadFileData has loaded files.
    ''' </summary>
    Public Sub New()
        Try
            m_salModelInfo = New SortedList(Of String, System.Xml.XmlDocument)
            m_salModelInfo.Clear()

        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "Publicメソッド"
    '----------------------------------------------------------------------------------------------------
    '［機能］ファイルデータ追加メソッド
    '［引数］ファイル格納フォルダ
    '［戻値］成功（True）／失敗（False）
    '----------------------------------------------------------------------------------------------------
    Public Function ReadFileData(ByVal strFolderName As String) As Boolean

        Dim bRtn As Boolean = False
        Dim strModelCd As String = ""

        Try

            ' Clearing first makes each call a full reload. Models whose files were removed, or
            ' that now fail the checks, do not linger from an earlier call.
            m_salModelInfo.Clear()

            ' Only *.xml files directly inside the folder are read, and subfolders are ignored. A
            ' missing folder makes GetFiles throw, and the Catch turns that into False.
            Dim folder_list() As String = System.IO.Directory.GetFiles(strFolderName, "*.xml", System.IO.SearchOption.TopDirectoryOnly)
            If 0 <> folder_list.Length Then
                For i As Integer = 0 To folder_list.Length - 1

                    Dim num As Integer = -1

                    strModelCd = System.IO.Path.GetFileNameWithoutExtension(folder_list(i))
                    ' The file name must parse as a hexadecimal Integer. 00A1.xml is loaded under
                    ' the key 00A1, while model1.xml is skipped without changing the result. The
                    ' parsed number is thrown away, and the key stays the original text.
                    If Integer.TryParse(strModelCd, System.Globalization.NumberStyles.HexNumber, Nothing, num) Then
                        '16進数文字列を数値に変換
                        Dim bFileData As Boolean = ReadFile(strModelCd, folder_list(i))
                        If bFileData Then
                            ' The document must already be in m_salModelInfo before this runs,
                            ' because every check finds the model by code through
                            ' SetActiveXmlDocument. bRtn is overwritten for each file that loads,
                            ' so the final value is the check result of the last loaded file. A
                            ' file that fails to load leaves bRtn unchanged.
                            bRtn = CheckFileData(strModelCd)
                            If Not bRtn Then
                                ' A file that loaded but failed validation is taken out again, so
                                ' the getters never see a partly valid model.
                                Dim index As Integer = m_salModelInfo.IndexOfKey(strModelCd)
                                '要素を見つかった場合
                                If 0 <= index Then
                                    m_salModelInfo.RemoveAt(index)
                                End If
                            Else
                                bRtn = True
                            End If
                        End If
                    End If

                Next
            End If

        Catch ex As Exception
            ' An exception stops the scan. Models added before it stay in the list, but the method
            ' reports False.
            bRtn = False
        End Try

        ' An empty folder, or one with no hex-named files, returns False because bRtn keeps its
        ' initial value.
        Return bRtn

    End Function
    '----------------------------------------------------------------------------------------------------
    '［機能］ModelリストListItem取得メソッド
    '［引数］なし
    '［戻値］Modelリスト
    '----------------------------------------------------------------------------------------------------
    Public Function GetModels() As ArrayList

        Dim alReturn As ArrayList = New ArrayList
        alReturn.Clear()

        Try
            ' The Keys of a SortedList come back in sorted order, so the returned models are
            ' ordered by model code.
            Dim models As IList(Of String) = m_salModelInfo.Keys
            For i As Integer = 0 To models.Count - 1
                Dim bModel As Boolean = False

                'Modelを選択する
                bModel = SetActiveXmlDocument(models.Item(i))
                If bModel Then
                    ' Each entry is a two-element string array. Slot 0 holds the model code key,
                    ' and slot 1 holds ModelName, which GetProductModel returns at index 1 after
                    ' ProductName. If GetProductModel hit an exception its list is empty, and that
                    ' model is left out.
                    Dim strModel(1) As String
                    Dim alModel As ArrayList = GetProductModel(models.Item(i))
                    If 0 < alModel.Count Then
                        strModel(0) = models.Item(i)
                        strModel(1) = CType(alModel(1), String)
                        alReturn.Add(strModel)
                    End If
                End If
            Next
        Catch ex As Exception
        End Try

        Return alReturn

    End Function
    '----------------------------------------------------------------------------------------------------
    '［機能］ProdusctName,ModelName取得メソッド
    '［引数］ModelCode
    '［戻値］成功（アイテム）／失敗（なし）
    '----------------------------------------------------------------------------------------------------
    Public Function GetProductAndModels(ByVal strModelCode As String) As ArrayList

        Dim alReturn As ArrayList = New ArrayList
        alReturn.Clear()

        Try
            Dim bModel As Boolean = False

            'Modelを選択する
            bModel = SetActiveXmlDocument(strModelCode)
            If bModel Then
                ' Returns ProductName then ModelName, or an empty list when the code is not
                ' loaded. ChkModelInfo relies on this two-entry order.
                alReturn = GetProductModel(strModelCode)
            End If
        Catch ex As Exception
            alReturn.Clear()
        End Try

        Return alReturn

    End Function
    '----------------------------------------------------------------------------------------------------
    '［機能］MultiplierItem ID取得メソッド
    '［引数］ModelCode
    '［戻値］ID List
    '----------------------------------------------------------------------------------------------------
    Public Function GetMultiplierItemIdList(ByVal strModelCode As String) As ArrayList
        ' Type 0 finds MultiplierItems by tag name anywhere in the document. Only the Item
        ' children of the first such element are listed.
        Return GetIdList(strModelCode, C_MULTIPLIERITEMS, C_ITEM, 0)
    End Function
    '----------------------------------------------------------------------------------------------------
    '［機能］ConfigItem ID取得メソッド
    '［引数］ModelCode
    '［戻値］ID List
    '----------------------------------------------------------------------------------------------------
    Public Function GetConfigItemIdList(ByVal strModelCode As String) As ArrayList
        ' Same lookup as for multipliers: only Item children of the first ConfigItems element
        ' supply ids.
        Return GetIdList(strModelCode, C_CONFIGITEMS, C_ITEM, 0)
    End Function
    '----------------------------------------------------------------------------------------------------
    '［機能］MeasureItem ID取得メソッド
    '［引数］ModelCode
    '［戻値］ID List
    '----------------------------------------------------------------------------------------------------
    Public Function GetMeasureItemIdList(ByVal strModelCode As String) As ArrayList
        ' Only Item children of the first MeasureItems element supply ids.
        Return GetIdList(strModelCode, C_MEASUREITEMS, C_ITEM, 0)
    End Function
    '----------------------------------------------------------------------------------------------------
    '［機能］ConfigSubItem ID取得メソッド
    '［引数］ModelCode
    '［戻値］ID List
    '----------------------------------------------------------------------------------------------------
    Public Function GetConfigSubItemIdList(ByVal strModelCode As String, ByVal strItemId As String) As ArrayList
        ' Uses the XPath form: the ConfigItems Item with the given id, whose SubItem children
        ' supply the ids. For item id 3 the path is //ConfigItems/Item[@id='3']. If several Items
        ' share that id, only the first is used.
        Dim strElementPath As String = "//" & C_CONFIGITEMS & "/" & "Item" & "[@id='" & strItemId & "']"
        Return GetIdList(strModelCode, strElementPath, C_SUBITEM, 1)
    End Function
    '----------------------------------------------------------------------------------------------------
    '［機能］ConfigListItem ID取得メソッド
    '［引数］ModelCode
    '［戻値］ID List
    '----------------------------------------------------------------------------------------------------
    Public Function GetConfigListItemIdList(ByVal strModelCode As String, ByVal strItemId As String, ByVal strSubItemId As String) As ArrayList

        ' The path goes on to the ListItems container of the chosen SubItem, and its ListItem
        ' children supply the ids. Example:
        ' //ConfigItems/Item[@id='3']/SubItem[@id='1']/ListItems.
        Dim strElementPath As String = "//" & C_CONFIGITEMS & "/" & "Item" & "[@id='" & strItemId & "']/" & C_SUBITEM & "[@id='" & strSubItemId & "']/" & C_LISTITEMS

        Return GetIdList(strModelCode, strElementPath, C_LISTITEM, 1)
    End Function
    '----------------------------------------------------------------------------------------------------
    '［機能］指定ID MultiplierItem RegisterAddress取得メソッド
    '［引数］ModelCode,ID番号
    '［戻値］RegisterAddress
    '----------------------------------------------------------------------------------------------------
    Public Function GetMultiplierItem(ByVal strModelCode As String, ByVal strItemId As String) As String

        Dim strReturn As String = ""

        Try
            ' An empty id returns an empty string without any query. A Nothing id makes Equals
            ' throw, which the Catch also turns into an empty string.
            If Not strItemId.Equals("") Then
                Dim strElementPath As String = "//" & C_MULTIPLIERITEMS & "/" & "Item" & "[@id='" & strItemId & "']"
                ' Returns the inner text of the RegisterAddress child of the first matching Item.
                ' It returns an empty string when the model, the item or the child is missing.
                strReturn = GetAttribute(strModelCode, strElementPath, C_MULTIPLIERITEMS_REGADR, 1)
            End If
        Catch ex As Exception
        End Try

        Return strReturn

    End Function
    '----------------------------------------------------------------------------------------------------
    '［機能］指定ID ConfigItem取得メソッド
    '［引数］ModelCode,ItemID,SubItemID,ListItemId
    '［戻値］成功（アイテム）／失敗（なし）
    '----------------------------------------------------------------------------------------------------
    Public Function GetConfigItem(ByVal strModelCode As String, ByVal strItemId As String, ByVal strSubItemId As String, ByVal strListItemId As String) As ArrayList

        Dim alReturn As ArrayList = New ArrayList
        alReturn.Clear()

        Try
            ' The form of the query depends on which ids are empty. Item and SubItem ids with an
            ' empty ListItem id give eight entries: Name, RegisterAddress, RegisterLength,
            ' SetType, MinimumValue, MaximumValue, DefaultValue, Unit. All three ids give two
            ' entries: Display and Value. Any other mix returns an empty list. The conditions use
            ' And rather than AndAlso, so every Equals runs, and a Nothing argument throws into
            ' the Catch.
            If Not strItemId.Equals("") And Not strSubItemId.Equals("") And strListItemId.Equals("") Then
                Dim strElementPath As String = "//" & C_CONFIGITEMS & "/" & "Item" & "[@id='" & strItemId & "']/" & C_SUBITEM & "[@id='" & strSubItemId & "']"
                alReturn.Add(GetAttribute(strModelCode, strElementPath, C_CONFIGITEMS_NAME, 1))
                alReturn.Add(GetAttribute(strModelCode, strElementPath, C_CONFIGITEMS_REGADR, 1))
                alReturn.Add(GetAttribute(strModelCode, strElementPath, C_CONFIGITEMS_REGLEN, 1))
                alReturn.Add(GetAttribute(strModelCode, strElementPath, C_CONFIGITEMS_SETTYPE, 1))
                ' Min and Max are read only when SetType is exactly the text 1. Otherwise two
                ' empty strings keep DefaultValue at index 6 and Unit at index 7, which are the
                ' positions ChkConfigItems reads.
                If 0 = [String].Compare(CType(alReturn(3), String), "1") Then
                    alReturn.Add(GetAttribute(strModelCode, strElementPath, C_CONFIGITEMS_MINIMUMVALUE, 1))
                    alReturn.Add(GetAttribute(strModelCode, strElementPath, C_CONFIGITEMS_MAXIMUMVALUE, 1))
                Else
                    alReturn.Add("")
                    alReturn.Add("")
                End If
                alReturn.Add(GetAttribute(strModelCode, strElementPath, C_CONFIGITEMS_DEFAULTVALUE, 1))
                alReturn.Add(GetAttribute(strModelCode, strElementPath, C_CONFIGITEMS_UNIT, 1))
            ElseIf Not strItemId.Equals("") And Not strSubItemId.Equals("") And Not strListItemId.Equals("") Then
                ' Example path for item 3, subitem 1 and list item 2:
                ' //ConfigItems/Item[@id='3']/SubItem[@id='1']/ListItems/ListItem[@id='2'].
                Dim strElementPath As String = "//" & C_CONFIGITEMS & "/" & "Item" & "[@id='" & strItemId & "']/" & C_SUBITEM & "[@id='" & strSubItemId & "']/" & C_LISTITEMS & "/" & C_LISTITEM & "[@id='" & strListItemId & "']"
                alReturn.Add(GetAttribute(strModelCode, strElementPath, C_CONFIGITEMS_DISPLAY, 1))
                alReturn.Add(GetAttribute(strModelCode, strElementPath, C_CONFIGITEMS_VALUE, 1))
            End If
        Catch ex As Exception
            alReturn.Clear()
        End Try

        Return alReturn

    End Function
    '----------------------------------------------------------------------------------------------------
    '［機能］指定ID MeasureItem取得メソッド
    '［引数］ModelCode,ItemID
    '［戻値］成功（アイテム）／失敗（なし）
    '----------------------------------------------------------------------------------------------------
    Public Function GetMeasureItem(ByVal strModelCode As String, ByVal strItemId As String) As ArrayList

        Dim alReturn As ArrayList = New ArrayList
        alReturn.Clear()

        Try
            ' Returns seven entries in a fixed order: 0 Name, 1 RegisterAddress, 2 RegisterLength,
            ' 3 MeasureType, 4 Unit, 5 MultiplierId, 6 MaximumCountValue. ChkMeasureItems reads
            ' them by these indexes. Missing children come back as empty strings, not as gaps, and
            ' an empty id gives an empty list.
            If Not strItemId.Equals("") Then
                Dim strElementPath As String = "//" & C_MEASUREITEMS & "/" & "Item" & "[@id='" & strItemId & "']"
                alReturn.Add(GetAttribute(strModelCode, strElementPath, C_MEASUREITEMS_NAME, 1))
                alReturn.Add(GetAttribute(strModelCode, strElementPath, C_MEASUREITEMS_REGADR, 1))
                alReturn.Add(GetAttribute(strModelCode, strElementPath, C_MEASUREITEMS_REGLEN, 1))
                alReturn.Add(GetAttribute(strModelCode, strElementPath, C_MEASUREITEMS_MEATYPE, 1))
                alReturn.Add(GetAttribute(strModelCode, strElementPath, C_MEASUREITEMS_UNIT, 1))
                alReturn.Add(GetAttribute(strModelCode, strElementPath, C_MEASUREITEMS_MULTIPLIERID, 1))
                alReturn.Add(GetAttribute(strModelCode, strElementPath, C_MEASUREITEMS_MAXCNTVALUE, 1))
            End If

        Catch ex As Exception
            alReturn.Clear()
        End Try

        Return alReturn

    End Function
    '----------------------------------------------------------------------------------------------------
    '［機能］設置確認対象端末種別であるかチェック
    '［引数］string 端末表示名称
    '［戻値］boolean True:設置確認対象端末種別
    '                 False:設置確認対象外端末種別
    '----------------------------------------------------------------------------------------------------
    Public Function IsRegModelName(ByVal strTerminalName As String) As Boolean
        Dim bReturn As Boolean
        bReturn = False

        Try
            Dim list As ArrayList
            ' Terminal data come from gClsConfigInfo. Each id from GetTerminalIdList is passed to
            ' GetTerminal; element 0 of the result is compared with the given name, and element 2
            ' is treated as the model code. The loaded model files are not consulted.
            list = gClsConfigInfo.GetTerminalIdList()
            If Not IsNothing(list) Then
                For i As Integer = 0 To list.Count - 1

                    Dim terminal As ArrayList
                    terminal = gClsConfigInfo.GetTerminal(CType(list(i), String), "")

                    '端末情報から一致する表示名称を検索
                    If 0 = String.Compare(strTerminalName, CType(terminal(0), String)) Then

                        'Modelコードが0000以外の場合は設置確認対象端末種別として返す
                        If Not CType(terminal(2), String).Equals("0000") Then
                            bReturn = True
                            Exit For
                        Else
                            bReturn = False
                            Exit For
                        End If
                    End If
                Next
            End If

        Catch ex As Exception
            bReturn = False
        End Try

        Return bReturn
    End Function
#End Region

#Region "Privateメソッド"
    '----------------------------------------------------------------------------------------------------
    '［機能］ProdusctName,ModelName取得メソッド
    '［引数］ModelCode
    '［戻値］成功（アイテム）／失敗（なし）
    '----------------------------------------------------------------------------------------------------
    Private Function GetProductModel(ByVal strModelCode As String) As ArrayList

        Dim alReturn As ArrayList = New ArrayList
        alReturn.Clear()

        Try
            ' Type 0 finds ModelInfo by tag name anywhere in the document, and only its first
            ' occurrence is read. A missing child gives an empty string, so the list has two
            ' entries unless an exception clears it.
            alReturn.Add(GetAttribute(strModelCode, C_MODELINFO, C_MODELINFO_PRODUCTNAME, 0))
            alReturn.Add(GetAttribute(strModelCode, C_MODELINFO, C_MODELINFO_MODELNAME, 0))
        Catch ex As Exception
            alReturn.Clear()
        End Try

        Return alReturn

    End Function
    '----------------------------------------------------------------------------------------------------
    '［機能］ファイルチェックメソッド
    '［引数］ModelCode
    '［戻値］成功（True）／失敗（False）
    '----------------------------------------------------------------------------------------------------
    Private Function CheckFileData(ByVal strModelCode As String) As Boolean

        Dim bReturn As Boolean = False

        Try
            Dim nodeList As System.Xml.XmlNodeList = Nothing
            Dim xmlNode As System.Xml.XmlNode = Nothing
            Dim bLoop As Boolean = False

            '取扱説明書バージョン1.0
            'Modelを選択する
            bLoop = SetActiveXmlDocument(strModelCode)
            ' When the model code is not in the list, no section is examined and bReturn stays
            ' False.
            If bLoop Then

                'ModelInfo存在チェック
                nodeList = m_ActiveXmlDoc.GetElementsByTagName(C_MODELINFO)
                If 0 >= nodeList.Count Then
                    Return False
                End If

                'MultiplierItems存在チェック
                nodeList = m_ActiveXmlDoc.GetElementsByTagName(C_MULTIPLIERITEMS)
                If 0 >= nodeList.Count Then
                    Return False
                End If

                'ConfigItems存在チェック
                nodeList = m_ActiveXmlDoc.GetElementsByTagName(C_CONFIGITEMS)
                If 0 >= nodeList.Count Then
                    Return False
                End If

                'MeasureItems存在チェック
                nodeList = m_ActiveXmlDoc.GetElementsByTagName(C_MEASUREITEMS)
                If 0 >= nodeList.Count Then
                    Return False
                End If

                'ModelInfoチェック
                bReturn = ChkModelInfo(strModelCode)
                If Not bReturn Then
                    Return False
                End If

                'MultiplierItemsチェック
                bReturn = ChkMultiplierItems(strModelCode)
                If Not bReturn Then
                    Return False
                End If

                'ConfigItemsチェック
                bReturn = ChkConfigItems(strModelCode)
                If Not bReturn Then
                    Return False
                End If

                'MeasureItemsチェック
                bReturn = ChkMeasureItems(strModelCode)
                If Not bReturn Then
                    Return False
                End If

                bReturn = True
            End If

        Catch ex As Exception
            bReturn = False
        End Try

        Return bReturn

    End Function
    '----------------------------------------------------------------------------------------------------
    '［機能］ModelInfoチェックメソッド
    '［引数］ModelCode
    '［戻値］成功（True）／失敗（False）
    '----------------------------------------------------------------------------------------------------
    Private Function ChkModelInfo(ByVal strModelCode As String) As Boolean

        Dim bReturn As Boolean = False

        Try
            ' When the model is missing, the list is empty, indexing it throws, and the Catch
            ' returns False.
            Dim alList As ArrayList = GetProductAndModels(strModelCode)     'Product Name, Model Name取得
            '取扱説明書バージョン1.0
            '0：Product Name
            '1：Model Name

            If CType(alList(0), String).Equals("") Then
                Return False
            End If

            If CType(alList(1), String).Equals("") Then
                Return False
            End If

            bReturn = True
        Catch ex As Exception
            bReturn = False
        End Try

        Return bReturn

    End Function
    '----------------------------------------------------------------------------------------------------
    '［機能］MultiplierItemチェックメソッド
    '［引数］ModelCode
    '［戻値］成功（True）／失敗（False）
    '----------------------------------------------------------------------------------------------------
    Private Function ChkMultiplierItems(ByVal strModelCode As String) As Boolean

        Dim bReturn As Boolean = False

        Try
            Dim bLoop As Boolean = False

            Dim MultiplierItemNodeList As System.Xml.XmlNodeList = Nothing

            'Modelを選択する
            bLoop = SetActiveXmlDocument(strModelCode)
            If bLoop Then

                MultiplierItemNodeList = m_ActiveXmlDoc.GetElementsByTagName(C_MULTIPLIERITEMS)
                ' An empty MultiplierItems section passes, because the loop simply does not run.
                ' Unlike the config and measure checks, no minimum number of items is enforced.
                If 0 < MultiplierItemNodeList.Count Then
                    Dim alMultiplierItemIdList As ArrayList = GetMultiplierItemIdList(strModelCode)
                    For i As Integer = 0 To alMultiplierItemIdList.Count - 1
                        ' Each id must be an integer of at least 1. Exit Function returns the
                        ' Boolean default False and skips the remaining items.
                        bLoop = ChkMultiId(CType(alMultiplierItemIdList(i), String))
                        If Not bLoop Then
                            Exit Function
                        End If

                        ' A missing RegisterAddress element reads as an empty string, which fails
                        ' TryParse, so the range check also forces the element to exist. Valid
                        ' values are 0 to 65535.
                        Dim strRegAddr As String = GetMultiplierItem(strModelCode, CType(alMultiplierItemIdList(i), String))
                        bLoop = ChkMultiRegAddr(strRegAddr)
                        If Not bLoop Then
                            Exit Function
                        End If
                    Next
                End If
            End If

            bReturn = True
        Catch ex As Exception
            bReturn = False
        End Try

        Return bReturn

    End Function
    '----------------------------------------------------------------------------------------------------
    '［機能］ConfigItemチェックメソッド
    '［引数］ModelCode
    '［戻値］成功（True）／失敗（False）
    '----------------------------------------------------------------------------------------------------
    Private Function ChkConfigItems(ByVal strModelCode As String) As Boolean

        Dim bReturn As Boolean = False

        Try
            Dim bLoop As Boolean = False
            Dim bTag As Boolean = False
            Dim ConfigItemNodeList As System.Xml.XmlNodeList = Nothing

            'Modelを選択する
            bLoop = SetActiveXmlDocument(strModelCode)
            If bLoop Then

                ConfigItemNodeList = m_ActiveXmlDoc.GetElementsByTagName(C_CONFIGITEMS)
                If 0 < ConfigItemNodeList.Count Then
                    ' Walks every Item and, inside it, every SubItem, checking the values
                    ' GetConfigItem returns at fixed indexes. The first failed check exits with
                    ' False.
                    Dim alConfigItemIdList As ArrayList = GetConfigItemIdList(strModelCode)
                    For i As Integer = 0 To alConfigItemIdList.Count - 1
                        bLoop = ChkConfigItemId(CType(alConfigItemIdList(i), String))
                        If Not bLoop Then
                            Exit Function
                        End If

                        Dim alConfigSubItemIdList As ArrayList = GetConfigSubItemIdList(strModelCode, CType(alConfigItemIdList(i), String))
                        ' bTag is reset for each Item and set only when one of its SubItems passes
                        ' every check, so an Item with no SubItems fails at the check after this
                        ' loop.
                        bTag = False
                        For j As Integer = 0 To alConfigSubItemIdList.Count - 1
                            ' Lists the tags that must exist as real child elements. GetAttribute
                            ' returns an empty string for a missing child, and that empty string
                            ' would pass the length checks on Name and Unit, so ChkTags confirms
                            ' presence separately.
                            Dim configTagList As New List(Of String)
                            configTagList.AddRange(New String() {C_CONFIGITEMS_NAME _
                                                               , C_CONFIGITEMS_REGADR _
                                                               , C_CONFIGITEMS_REGLEN _
                                                               , C_CONFIGITEMS_SETTYPE})
                            bLoop = ChkConfigSubItemId(CType(alConfigSubItemIdList(j), String))
                            If Not bLoop Then
                                Exit Function
                            End If

                            ' An empty ListItem id selects the eight-entry form of GetConfigItem.
                            ' Its GetAttribute calls also leave m_ActiveXmlDoc on this model,
                            ' which ChkTags below relies on.
                            Dim alConfigItems As ArrayList = GetConfigItem(strModelCode, CType(alConfigItemIdList(i), String), CType(alConfigSubItemIdList(j), String), "")

                            bLoop = ChkConfigName(CType(alConfigItems(0), String))
                            If Not bLoop Then
                                Exit Function
                            End If

                            bLoop = ChkConfigRegAddr(CType(alConfigItems(1), String))
                            If Not bLoop Then
                                Exit Function
                            End If

                            bLoop = ChkConfigRegLen(CType(alConfigItems(2), String))
                            If Not bLoop Then
                                Exit Function
                            End If

                            bLoop = ChkConfigSetType(CType(alConfigItems(3), String))
                            If Not bLoop Then
                                Exit Function
                            End If

                            ' SetType 1 means a numeric range: Min and Max must fit the register
                            ' length, and Max must not be below Min. SetType 0 means a list:
                            ' ChkConfigListItems checks the ListItems, and Min and Max are neither
                            ' read nor required.
                            If CType(alConfigItems(3), String).Equals("1") Then
                                bLoop = ChkConfigMinMaxValue(CType(alConfigItems(2), String), CType(alConfigItems(4), String), CType(alConfigItems(5), String))
                                If Not bLoop Then
                                    Exit Function
                                Else
                                    configTagList.AddRange(New String() {C_CONFIGITEMS_MINIMUMVALUE _
                                                                       , C_CONFIGITEMS_MAXIMUMVALUE})
                                End If
                            Else
                                bLoop = ChkConfigListItems(strModelCode, CType(alConfigItemIdList(i), String), CType(alConfigSubItemIdList(j), String), CType(alConfigItems(2), String))
                                If Not bLoop Then
                                    Exit Function
                                End If
                            End If

                            ' Passes both the ListItem context and the Min/Max strings, so the
                            ' default can be checked against whichever rule the SetType selects.
                            ' For SetType 0, Min and Max are empty strings that are never parsed.
                            bLoop = ChkConfigDefValue(CType(alConfigItems(3), String), CType(alConfigItems(2), String), CType(alConfigItems(6), String), strModelCode, _
                                                      CType(alConfigItemIdList(i), String), CType(alConfigSubItemIdList(j), String), CType(alConfigItems(4), String), CType(alConfigItems(5), String))
                            If Not bLoop Then
                                Exit Function
                            End If

                            bLoop = ChkConfigUnit(CType(alConfigItems(7), String))
                            If Not bLoop Then
                                Exit Function
                            End If

                            ' The path ends with a slash so ChkTags can append each tag name.
                            ' Example: //ConfigItems/Item[@id='1']/SubItem[@id='2']/ becomes
                            ' //ConfigItems/Item[@id='1']/SubItem[@id='2']/Name.
                            Dim str As String = "//" & C_CONFIGITEMS & "/" & C_ITEM & "[@id='" & CType(alConfigItemIdList(i), String) & "']/" & C_SUBITEM & "[@id='" & CType(alConfigSubItemIdList(j), String) & "']/"
                            configTagList.AddRange(New String() {C_CONFIGITEMS_DEFAULTVALUE _
                                                               , C_CONFIGITEMS_UNIT})
                            bLoop = ChkTags(str, configTagList)

                            If Not bLoop Then
                                Exit Function
                            Else
                                bTag = True
                            End If
                        Next
                        If Not bTag Then
                            Exit Function
                        End If
                    Next
                    ' This is reached with bTag False only when ConfigItems has no Item at all,
                    ' because an Item without a passing SubItem has already exited. So at least
                    ' one Item is required.
                    If Not bTag Then
                        Exit Function
                    End If
                End If
            End If

            bReturn = True
        Catch ex As Exception
            bReturn = False
        End Try

        Return bReturn

    End Function
    '----------------------------------------------------------------------------------------------------
    '［機能］MeasureItemチェックメソッド
    '［引数］ModelCode
    '［戻値］成功（True）／失敗（False）
    '----------------------------------------------------------------------------------------------------
    Private Function ChkMeasureItems(ByVal strModelCode As String) As Boolean

        Dim bReturn As Boolean = False

        Try
            Dim bLoop As Boolean = False
            Dim bTag As Boolean = False
            Dim MeasureItemNodeList As System.Xml.XmlNodeList = Nothing

            'Modelを選択する
            bLoop = SetActiveXmlDocument(strModelCode)
            If bLoop Then

                MeasureItemNodeList = m_ActiveXmlDoc.GetElementsByTagName(C_MEASUREITEMS)
                If 0 < MeasureItemNodeList.Count Then
                    Dim alMeasureItemIdList As ArrayList = GetMeasureItemIdList(strModelCode)
                    ' Each MeasureItem must pass every check below. Exit Function returns False at
                    ' the first failure.
                    For i As Integer = 0 To alMeasureItemIdList.Count - 1
                        bLoop = ChkMeasureItemId(CType(alMeasureItemIdList(i), String))
                        If Not bLoop Then
                            Exit Function
                        End If

                        Dim alMeasureItems As ArrayList = GetMeasureItem(strModelCode, CType(alMeasureItemIdList(i), String))

                        bLoop = ChkMeasureName(CType(alMeasureItems(0), String))
                        If Not bLoop Then
                            Exit Function
                        End If

                        bLoop = ChkMeasureRegAddr(CType(alMeasureItems(1), String))
                        If Not bLoop Then
                            Exit Function
                        End If

                        bLoop = ChkMeasureRegLen(CType(alMeasureItems(2), String))
                        If Not bLoop Then
                            Exit Function
                        End If

                        bLoop = ChkMeasureMeaType(CType(alMeasureItems(3), String))
                        If Not bLoop Then
                            Exit Function
                        End If

                        bLoop = ChkMeasureUnit(CType(alMeasureItems(4), String))
                        If Not bLoop Then
                            Exit Function
                        End If

                        bLoop = ChkMeasureMultiId(CType(alMeasureItems(5), String))
                        If Not bLoop Then
                            Exit Function
                        Else

                            ' MultiplierId 0 means no multiplier and is not looked up. Any other
                            ' value must equal, as text, an id listed in MultiplierItems. IndexOf
                            ' compares strings, so 01 does not match an id written as 1.
                            If Not CType(alMeasureItems(5), String).Equals("0") Then
                                '0の場合は省略
                                Dim aMultiList As ArrayList = GetMultiplierItemIdList(strModelCode)
                                Dim index As Integer = -1
                                index = aMultiList.IndexOf(CType(alMeasureItems(5), String))

                                If index < 0 Then
                                    Exit Function
                                End If
                            End If
                        End If

                        ' Lists the required child elements. GetAttribute cannot tell a missing
                        ' element from an empty one, so ChkTags checks that each one is present.
                        Dim measurTagList As New List(Of String)

                        Dim strElementPath As String = "//" & C_MEASUREITEMS & "/" & "Item" & "[@id='" & CType(alMeasureItemIdList(i), String) & "']/"
                        measurTagList.AddRange(New String() {C_MEASUREITEMS_NAME _
                                                           , C_MEASUREITEMS_REGADR _
                                                           , C_MEASUREITEMS_REGLEN _
                                                           , C_MEASUREITEMS_MEATYPE _
                                                           , C_MEASUREITEMS_UNIT _
                                                           , C_MEASUREITEMS_MULTIPLIERID})
                        ' MaximumCountValue is checked and required only for MeasureType 1. For
                        ' type 0 it may be absent or hold any text.
                        If CType(alMeasureItems(3), String).Equals("1") Then
                            'MeasureType=1の時のみ出力
                            bLoop = ChkMeasureMaxCnt(CType(alMeasureItems(6), String), CType(alMeasureItems(2), String))
                            If Not bLoop Then
                                Exit Function
                            Else
                                measurTagList.AddRange(New String() {C_MEASUREITEMS_MAXCNTVALUE})
                            End If
                        End If

                        bLoop = ChkTags(strElementPath, measurTagList)

                        If Not bLoop Then
                            Exit Function
                        Else
                            bTag = True
                        End If
                    Next
                    ' Fails when MeasureItems holds no Item, since bTag is set only after an Item
                    ' passes every check.
                    If Not bTag Then
                        Exit Function
                    End If
                End If
            End If

            bReturn = True
        Catch ex As Exception
            bReturn = False
        End Try

        Return bReturn

    End Function
    '----------------------------------------------------------------------------------------------------
    '［機能］Multiplier ID チェック
    '［引数］
    '［戻値］成功（True）／失敗（False）
    '----------------------------------------------------------------------------------------------------
    Private Function ChkMultiId(ByVal strMultiId As String) As Boolean

        Dim bReturn As Boolean = False
        Dim bParse As Boolean

        Try
            Dim MultiplierId As Integer = 0
            ' Integer.TryParse with its default style accepts surrounding whitespace and a leading
            ' sign, and the value must then be at least 1. Examples: 1 passes, while 0, -3 and abc
            ' fail. The config, subitem, list item and measure id checks all reuse this rule.
            bParse = Integer.TryParse(strMultiId, MultiplierId)
            If bParse Then
                If 1 <= MultiplierId Then
                    bReturn = True
                End If
            End If

        Catch ex As Exception
            bReturn = False
        End Try

        Return bReturn

    End Function
    '----------------------------------------------------------------------------------------------------
    '［機能］Multiplier RegisterAddress チェック
    '［引数］
    '［戻値］成功（True）／失敗（False）
    '----------------------------------------------------------------------------------------------------
    Private Function ChkMultiRegAddr(ByVal strRegAddr As String) As Boolean

        Dim bReturn As Boolean = False
        Dim bParse As Boolean

        Try
            Dim RegAddr As Integer = 0
            bParse = Integer.TryParse(strRegAddr, RegAddr)
            If bParse Then
                ' Accepts the range 0 to 65535. 0 and 65535 pass, while 65536 and -1 fail. Config
                ' and measure register addresses reuse this check.
                If 0 <= RegAddr And RegAddr <= 65535 Then
                    bReturn = True
                End If
            End If

        Catch ex As Exception
            bReturn = False
        End Try

        Return bReturn

    End Function
    '----------------------------------------------------------------------------------------------------
    '［機能］ConfigItem ID チェック
    '［引数］
    '［戻値］成功（True）／失敗（False）
    '----------------------------------------------------------------------------------------------------
    Private Function ChkConfigItemId(ByVal strConfigItemId As String) As Boolean

        Dim bReturn As Boolean = False

        Try
            ' Config Item ids follow the multiplier id rule: an integer of at least 1.
            bReturn = ChkMultiId(strConfigItemId)
        Catch ex As Exception
            bReturn = False
        End Try

        Return bReturn

    End Function
    '----------------------------------------------------------------------------------------------------
    '［機能］ConfigSubItem ID チェック
    '［引数］
    '［戻値］成功（True）／失敗（False）
    '----------------------------------------------------------------------------------------------------
    Private Function ChkConfigSubItemId(ByVal strConfigSubItemId As String) As Boolean

        Dim bReturn As Boolean = False

        Try
            bReturn = ChkMultiId(strConfigSubItemId)
        Catch ex As Exception
            bReturn = False
        End Try

        Return bReturn

    End Function
    '----------------------------------------------------------------------------------------------------
    '［機能］Config Name チェック
    '［引数］
    '［戻値］成功（True）／失敗（False）
    '----------------------------------------------------------------------------------------------------
    Private Function ChkConfigName(ByVal strName As String) As Boolean

        Dim bReturn As Boolean = False

        Try
            ' Counts bytes in the platform's default encoding, not characters, so characters that
            ' encode to several bytes reach the limit of 40 sooner. An empty string passes, and a
            ' Nothing argument throws, which returns False.
            If System.Text.Encoding.Default.GetByteCount(strName) <= 40 Then
                bReturn = True
            End If
        Catch ex As Exception
            bReturn = False
        End Try

        Return bReturn

    End Function
    '----------------------------------------------------------------------------------------------------
    '［機能］Config RegisterAddress チェック
    '［引数］
    '［戻値］成功（True）／失敗（False）
    '----------------------------------------------------------------------------------------------------
    Private Function ChkConfigRegAddr(ByVal strRegAddr As String) As Boolean

        Dim bReturn As Boolean = False

        Try
            bReturn = ChkMultiRegAddr(strRegAddr)
        Catch ex As Exception
            bReturn = False
        End Try

        Return bReturn

    End Function
    '----------------------------------------------------------------------------------------------------
    '［機能］Config RegisterLength チェック
    '［引数］
    '［戻値］成功（True）／失敗（False）
    '----------------------------------------------------------------------------------------------------
    Private Function ChkConfigRegLen(ByVal strRegLen As String) As Boolean

        Dim bReturn As Boolean = False
        Dim bParse As Boolean

        Try
            Dim iLen As Integer = 0
            bParse = Integer.TryParse(strRegLen, iLen)
            If bParse Then
                ' Visual Basic Case blocks do not fall through. The empty Case 1 and Case 2
                ' continue after End Select to set True, while Case Else leaves the Try with
                ' bReturn still False. So only lengths 1 and 2 pass.
                Select Case iLen
                    Case 1
                    Case 2
                    Case Else
                        Exit Try
                End Select
                bReturn = True
            End If
        Catch ex As Exception
            bReturn = False
        End Try

        Return bReturn

    End Function
    '----------------------------------------------------------------------------------------------------
    '［機能］Config SetType チェック
    '［引数］
    '［戻値］成功（True）／失敗（False）
    '----------------------------------------------------------------------------------------------------
    Private Function ChkConfigSetType(ByVal strSetType As String) As Boolean

        Dim bReturn As Boolean = False
        Dim bParse As Boolean

        Try
            Dim iSettype As Integer = 0
            bParse = Integer.TryParse(strSetType, iSettype)
            If bParse Then
                ' Uses the same Select pattern, so only SetType 0 and 1 pass.
                Select Case iSettype
                    Case 0
                    Case 1
                    Case Else
                        Exit Try
                End Select
                bReturn = True
            End If
        Catch ex As Exception
            bReturn = False
        End Try

        Return bReturn

    End Function
    '----------------------------------------------------------------------------------------------------
    '［機能］Config Min Max Value チェック
    '［引数］
    '［戻値］成功（True）／失敗（False）
    '----------------------------------------------------------------------------------------------------
    Private Function ChkConfigMinMaxValue(ByVal strRegLen As String, ByVal strMinValue As String, ByVal strMaxValue As String) As Boolean

        Dim bReturn As Boolean = False

        Try
            Dim bValue As Boolean = False

            bValue = ChkConfigMinValue(strRegLen, strMinValue)
            If Not bValue Then
                Exit Try
            End If

            bValue = ChkConfigMaxValue(strRegLen, strMaxValue)
            If Not bValue Then
                Exit Try
            End If

            ' Both strings already passed TryParse in the range checks above, so Parse cannot fail
            ' here. Example: Min 10 with Max 5 fails, while Min 5 with Max 5 passes.
            Dim min As Integer = Integer.Parse(strMinValue)
            Dim max As Integer = Integer.Parse(strMaxValue)
            If max < min Then
                Exit Function
            End If

            bReturn = True
        Catch ex As Exception
            bReturn = False
        End Try

        Return bReturn

    End Function
    '----------------------------------------------------------------------------------------------------
    '［機能］Config Min Value チェック
    '［引数］
    '［戻値］成功（True）／失敗（False）
    '----------------------------------------------------------------------------------------------------
    Private Function ChkConfigMinValue(ByVal strRegLen As String, ByVal strMinValue As String) As Boolean

        Dim bReturn As Boolean = False
        Dim bParse As Boolean

        Try
            Dim min As Integer = 0
            ' RegisterLength is parsed with Parse, so non-numeric text throws and the Catch
            ' returns False.
            Dim len As Integer = Integer.Parse(strRegLen)

            bParse = Integer.TryParse(strMinValue, min)
            If bParse Then
                ' Length 1 limits the value to -32768 to 32767. Any other length accepts the whole
                ' Integer range, which TryParse has already enforced. Example: 40000 fails with
                ' length 1 and passes with length 2.
                If 1 = len Then
                    If -32768 <= min And min <= 32767 Then
                        bReturn = True
                    End If
                Else
                    If -2147483648 <= min And min <= 2147483647 Then
                        bReturn = True
                    End If
                End If
            End If
        Catch ex As Exception
            bReturn = False
        End Try

        Return bReturn

    End Function
    '----------------------------------------------------------------------------------------------------
    '［機能］Config Max Value チェック
    '［引数］
    '［戻値］成功（True）／失敗（False）
    '----------------------------------------------------------------------------------------------------
    Private Function ChkConfigMaxValue(ByVal strRegLen As String, ByVal strMaxValue As String) As Boolean

        Dim bReturn As Boolean = False

        Try
            ' Max follows the same range rule as Min. The check that Min is not above Max is made
            ' in ChkConfigMinMaxValue.
            bReturn = ChkConfigMinValue(strRegLen, strMaxValue)
        Catch ex As Exception
            bReturn = False
        End Try

        Return bReturn

    End Function
    '----------------------------------------------------------------------------------------------------
    '［機能］Config Default Value チェック
    '［引数］
    '［戻値］成功（True）／失敗（False）
    '----------------------------------------------------------------------------------------------------
    Private Function ChkConfigDefValue(ByVal strSetType As String, ByVal strRegLen As String, ByVal strDefValue As String, ByVal strModelCode As String, ByVal strItemId As String, ByVal strSubItemId As String, ByVal strMin As String, ByVal strMax As String) As Boolean

        Dim bReturn As Boolean = False
        Dim bParse As Boolean

        Try
            ' In the ChkConfigItems flow, SetType and RegisterLength were checked before this
            ' call, so these Parse calls succeed. Text that cannot parse throws and returns False
            ' through the Catch.
            Dim setType As Integer = Integer.Parse(strSetType)
            Dim len As Integer = Integer.Parse(strRegLen)
            Dim def As Integer = 0

            bParse = Integer.TryParse(strDefValue, def)
            If bParse Then
                If 0 = setType Then
                    ' For a list setting, the default plus one is compared with the highest
                    ' ListItem id. Example: ids 1, 2 and 3 give 3; DefaultValue 2 becomes 3 and
                    ' passes, while DefaultValue 3 becomes 4 and fails.
                    def = def + 1
                    Dim maxItemId As Integer = -1
                    Dim alListItemIdList As ArrayList = GetConfigListItemIdList(strModelCode, strItemId, strSubItemId)
                    For i As Integer = 0 To alListItemIdList.Count - 1
                        ' ListItem ids are parsed with Parse, so a non-numeric id throws and fails
                        ' the check. ChkConfigListItems, which runs first, has already required
                        ' each id to be an integer of at least 1.
                        Dim itemid As Integer = Integer.Parse(CType(alListItemIdList(i), String))
                        If maxItemId < itemid Then
                            maxItemId = itemid
                        End If
                    Next
                    If def <= maxItemId Then
                        bReturn = True
                    End If
                Else
                    ' For a range setting both bounds are inclusive. Example: Min 0 and Max 100
                    ' accept a DefaultValue of 0 or 100 and reject 101.
                    Dim iMin As Integer = Integer.Parse(strMin)
                    Dim iMax As Integer = Integer.Parse(strMax)

                    If iMin <= def And def <= iMax Then
                        bReturn = True
                    End If
                End If
            End If
        Catch ex As Exception
            bReturn = False
        End Try

        Return bReturn

    End Function
    '----------------------------------------------------------------------------------------------------
    '［機能］Config Unit チェック
    '［引数］
    '［戻値］成功（True）／失敗（False）
    '----------------------------------------------------------------------------------------------------
    Private Function ChkConfigUnit(ByVal strUnit As String) As Boolean

        Dim bReturn As Boolean = False

        Try
            ' A unit may use at most 10 bytes in the default encoding, and an empty unit passes.
            ' Measure units reuse this rule.
            If System.Text.Encoding.Default.GetByteCount(strUnit) <= 10 Then
                bReturn = True
            End If
        Catch ex As Exception
            bReturn = False
        End Try

        Return bReturn

    End Function
    '----------------------------------------------------------------------------------------------------
    '［機能］ConfigListItem ID チェック
    '［引数］
    '［戻値］成功（True）／失敗（False）
    '----------------------------------------------------------------------------------------------------
    Private Function ChkConfigListItemId(ByVal strConfigListItemId As String) As Boolean

        Dim bReturn As Boolean = False

        Try
            bReturn = ChkMultiId(strConfigListItemId)
        Catch ex As Exception
            bReturn = False
        End Try

        Return bReturn

    End Function
    '----------------------------------------------------------------------------------------------------
    '［機能］MeasureItem ID チェック
    '［引数］
    '［戻値］成功（True）／失敗（False）
    '----------------------------------------------------------------------------------------------------
    Private Function ChkMeasureItemId(ByVal strMeasureItemId As String) As Boolean

        Dim bReturn As Boolean = False

        Try
            bReturn = ChkMultiId(strMeasureItemId)
        Catch ex As Exception
            bReturn = False
        End Try

        Return bReturn

    End Function
    '----------------------------------------------------------------------------------------------------
    '［機能］Config ListItem
    '［引数］Model Code,Item ID, SubItem ID
    '［戻値］成功（True）／失敗（False）
    '----------------------------------------------------------------------------------------------------
    Private Function ChkConfigListItems(ByVal strModelCode As String, ByVal strItemId As String, ByVal strSubItemId As String, ByVal strRegLen As String) As Boolean

        Dim bReturn As Boolean = False
        Dim bLoop As Boolean = False

        Try
            ' Runs only for SetType 0. Each ListItem needs an id of at least 1, Display and Value
            ' children, a Display of at most 40 bytes, and a Value within the range for the
            ' register length.
            Dim alConfigListItemIdList As ArrayList = GetConfigListItemIdList(strModelCode, strItemId, strSubItemId)
            For i As Integer = 0 To alConfigListItemIdList.Count - 1
                bReturn = ChkConfigListItemId(CType(alConfigListItemIdList(i), String))
                If Not bReturn Then
                    Exit Function
                End If

                ' Passing all three ids selects the two-entry form of GetConfigItem: 0 Display, 1
                ' Value.
                Dim alConfigListItems As ArrayList = GetConfigItem(strModelCode, strItemId, strSubItemId, CType(alConfigListItemIdList(i), String))
                Dim strElementPath As String = "//" & C_CONFIGITEMS & "/" & C_ITEM & "[@id='" & strItemId & "']/" & C_SUBITEM & "[@id='" & strSubItemId & "']/" & C_LISTITEMS & "/" & C_LISTITEM & "[@id='" & CType(alConfigListItemIdList(i), String) & "']/"

                Dim tags As New List(Of String)
                tags.AddRange(New String() {C_CONFIGITEMS_DISPLAY _
                                          , C_CONFIGITEMS_VALUE})
                ' ChkTags runs before the value checks because a missing Display would read as an
                ' empty string, and an empty Display passes the length test.
                bReturn = ChkTags(strElementPath, tags)
                If Not bReturn Then
                    Exit Function
                End If

                bReturn = ChkConfigDisplay(CType(alConfigListItems(0), String))
                If Not bReturn Then
                    Exit Function
                End If

                bReturn = ChkConfigValue(CType(alConfigListItems(1), String), strRegLen)
                If Not bReturn Then
                    Exit Function
                Else
                    bLoop = True
                End If

            Next

            ' bLoop is set only after a ListItem passes every check, so a SubItem with SetType 0
            ' and no ListItems fails.
            If Not bLoop Then
                Exit Function
            End If
            bReturn = True
        Catch ex As Exception
            bReturn = False
        End Try

        Return bReturn

    End Function

    ''' <summary>
    ''' Checks whether all tags(items) are available or not.
    ''' </summary>
    ''' <param name="strElementPath">The parent element path.</param>
    ''' <param name="tags">All name of tags(items).</param>
    ''' <returns>True if all tags are available, otherwise false.</returns>
    ''' <remarks></remarks>
    Private Function ChkTags(ByVal strElementPath As String, ByVal tags As List(Of String)) As Boolean

        ' Starts True, so an empty tag list passes.
        Dim bValue As Boolean = True

        Try

            Dim nodeList As System.Xml.XmlNodeList = Nothing

            For Each tag As String In tags
                ' Each tag is appended straight to the path, so the path must end with a slash.
                ' The query runs against whatever document m_ActiveXmlDoc holds now; if it is
                ' Nothing, the call throws and the Catch returns False.
                nodeList = m_ActiveXmlDoc.SelectNodes(strElementPath & tag)
                If nodeList.Count = 0 Then
                    bValue = False
                    Exit For
                End If
            Next
        Catch ex As Exception
            bValue = False
        End Try

        Return bValue

    End Function

    '----------------------------------------------------------------------------------------------------
    '［機能］ConfigListItem Display チェック
    '［引数］Display
    '［戻値］成功（True）／失敗（False）
    '----------------------------------------------------------------------------------------------------
    Private Function ChkConfigDisplay(ByVal strDisplay As String) As Boolean

        Dim bReturn As Boolean = False

        Try
            ' A ListItem Display follows the same 40-byte rule as names.
            bReturn = ChkConfigName(strDisplay)
        Catch ex As Exception
            bReturn = False
        End Try

        Return bReturn

    End Function
    '----------------------------------------------------------------------------------------------------
    '［機能］ConfigListItem Value チェック
    '［引数］Value, RegisterLength
    '［戻値］成功（True）／失敗（False）
    '----------------------------------------------------------------------------------------------------
    Private Function ChkConfigValue(ByVal strValue As String, ByVal strRegLen As String) As Boolean

        Dim bReturn As Boolean = False

        Try
            ' A ListItem Value must fit the same range as Min and Max for the register length, so
            ' 40000 fails under length 1.
            bReturn = ChkConfigMinValue(strRegLen, strValue)
        Catch ex As Exception
            bReturn = False
        End Try

        Return bReturn

    End Function
    '----------------------------------------------------------------------------------------------------
    '［機能］Measure Name チェック
    '［引数］
    '［戻値］成功（True）／失敗（False）
    '----------------------------------------------------------------------------------------------------
    Private Function ChkMeasureName(ByVal strName As String) As Boolean

        Dim bReturn As Boolean = False

        Try
            ' Measure names share the 40-byte limit used for config names.
            bReturn = ChkConfigName(strName)
        Catch ex As Exception
            bReturn = False
        End Try

        Return bReturn

    End Function
    '----------------------------------------------------------------------------------------------------
    '［機能］Measure RegisterAddress チェック
    '［引数］
    '［戻値］成功（True）／失敗（False）
    '----------------------------------------------------------------------------------------------------
    Private Function ChkMeasureRegAddr(ByVal strRegAddr As String) As Boolean

        Dim bReturn As Boolean = False

        Try
            ' Measure register addresses share the range 0 to 65535.
            bReturn = ChkMultiRegAddr(strRegAddr)
        Catch ex As Exception
            bReturn = False
        End Try

        Return bReturn

    End Function
    '----------------------------------------------------------------------------------------------------
    '［機能］Measure RegisterLength チェック
    '［引数］
    '［戻値］成功（True）／失敗（False）
    '----------------------------------------------------------------------------------------------------
    Private Function ChkMeasureRegLen(ByVal strRegLen As String) As Boolean

        Dim bReturn As Boolean = False

        Try
            ' Measure register lengths are also limited to 1 or 2, which keeps ChkMeasureMaxCnt
            ' choosing between its two ranges.
            bReturn = ChkConfigRegLen(strRegLen)
        Catch ex As Exception
            bReturn = False
        End Try

        Return bReturn

    End Function
    '----------------------------------------------------------------------------------------------------
    '［機能］Measure MeasureType チェック
    '［引数］
    '［戻値］成功（True）／失敗（False）
    '----------------------------------------------------------------------------------------------------
    Private Function ChkMeasureMeaType(ByVal strMeaType As String) As Boolean

        Dim bReturn As Boolean = False
        Dim bParse As Boolean

        Try
            Dim iMeaType As Integer = 0
            bParse = Integer.TryParse(strMeaType, iMeaType)
            If bParse Then
                ' Only 0 and 1 pass. ChkMeasureItems treats 1 as the type that also requires
                ' MaximumCountValue.
                Select Case iMeaType
                    Case 0
                    Case 1
                    Case Else
                        Exit Try
                End Select
                bReturn = True
            End If
        Catch ex As Exception
            bReturn = False
        End Try

        Return bReturn

    End Function
    '----------------------------------------------------------------------------------------------------
    '［機能］Measure Unit チェック
    '［引数］
    '［戻値］成功（True）／失敗（False）
    '----------------------------------------------------------------------------------------------------
    Private Function ChkMeasureUnit(ByVal strUnit As String) As Boolean

        Dim bReturn As Boolean = False

        Try
            bReturn = ChkConfigUnit(strUnit)
        Catch ex As Exception
            bReturn = False
        End Try

        Return bReturn

    End Function
    '----------------------------------------------------------------------------------------------------
    '［機能］Measure Multiplier ID チェック
    '［引数］
    '［戻値］成功（True）／失敗（False）
    '----------------------------------------------------------------------------------------------------
    Private Function ChkMeasureMultiId(ByVal strMultiId As String) As Boolean

        Dim bReturn As Boolean = False
        Dim bParse As Boolean

        Try
            Dim bMultiId As Integer = 0
            bParse = Integer.TryParse(strMultiId, bMultiId)
            If bParse Then
                ' Unlike the other ids, 0 is accepted here, and ChkMeasureItems reads 0 as no
                ' multiplier.
                If 0 <= bMultiId Then
                    bReturn = True
                End If
            End If
        Catch ex As Exception
            bReturn = False
        End Try

        Return bReturn

    End Function
    '----------------------------------------------------------------------------------------------------
    '［機能］Measure Maximum Count Value チェック
    '［引数］
    '［戻値］成功（True）／失敗（False）
    '----------------------------------------------------------------------------------------------------
    Private Function ChkMeasureMaxCnt(ByVal strMaxCnt As String, ByVal strRegLen As String) As Boolean

        Dim bReturn As Boolean = False
        Dim bParse As Boolean

        Try
            Dim iMaxCnt As Long = 0
            ' Parsed as Long, so values beyond the Integer range still parse and are then rejected
            ' by the bound check rather than by TryParse.
            bParse = Long.TryParse(strMaxCnt, iMaxCnt)
            If bParse Then
                ' The register length is compared as text. Exactly 1 limits the count to 1 through
                ' 32767, and any other text allows 1 through 2147483647. Example: 40000 fails
                ' under 1 and passes under 2, while 0 always fails.
                If strRegLen.Equals("1") Then
                    If 1 <= iMaxCnt And iMaxCnt <= 32767 Then
                        bReturn = True
                    End If
                Else
                    If 1 <= iMaxCnt And iMaxCnt <= 2147483647 Then
                        bReturn = True
                    End If
                End If
            End If
        Catch ex As Exception
            bReturn = False
        End Try

        Return bReturn

    End Function
    '----------------------------------------------------------------------------------------------------
    '［機能］XmlDocument選択メソッド
    '［引数］ModelCode
    '［戻値］成功（True）／失敗（False）
    '----------------------------------------------------------------------------------------------------
    Private Function SetActiveXmlDocument(ByVal strModelCode As String) As Boolean

        Dim bRtn As Boolean = False

        Try
            Dim index As Integer = -1

            ' Looks up the exact key. On a miss m_ActiveXmlDoc is set to Nothing rather than left
            ' on the previous model, so a later query cannot silently read another model's data.
            index = m_salModelInfo.IndexOfKey(strModelCode)
            '要素を見つかった場合
            If 0 <= index Then
                ' Values(index) matches the position IndexOfKey found in the sorted list.
                m_ActiveXmlDoc = m_salModelInfo.Values(index)
                bRtn = True
            Else
                m_ActiveXmlDoc = Nothing
            End If
        Catch ex As Exception
        End Try

        Return bRtn

    End Function
    '----------------------------------------------------------------------------------------------------
    '［機能］ID取得メソッド
    '［引数］ModelCode,ElementPath,Element,iType-0:GetElementsByTagName 1:SelectNodes
    '［戻値］成功（ArrayList）／失敗（なし）
    '----------------------------------------------------------------------------------------------------
    Private Function GetIdList(ByVal strModelCode As String, ByVal strElementPath As String, ByVal strAttribute As String, ByVal iType As Integer) As ArrayList
        Dim alReturn As ArrayList = New ArrayList
        alReturn.Clear()

        Try
            Dim nodeList As System.Xml.XmlNodeList = Nothing
            Dim bLoop As Boolean = False

            'Modelを選択する
            bLoop = SetActiveXmlDocument(strModelCode)
            If bLoop Then
                ' With iType 0, strElementPath is a plain tag name searched anywhere in the
                ' document; any other iType treats it as an XPath expression.
                If 0 = iType Then
                    nodeList = m_ActiveXmlDoc.GetElementsByTagName(strElementPath)
                Else
                    nodeList = m_ActiveXmlDoc.SelectNodes(strElementPath)
                End If

                If 0 < nodeList.Count Then
                    ' Only the first matching element is examined. Its direct children named
                    ' strAttribute add their id values in document order. Example: a ConfigItems
                    ' element whose Item children carry ids 1 and 2 gives 1, 2. Children without
                    ' an id add nothing.
                    Dim parentElement As System.Xml.XmlElement = CType(nodeList.Item(0), System.Xml.XmlElement)
                    Dim childNodes As System.Xml.XmlNodeList = Nothing
                    childNodes = parentElement.ChildNodes
                    For i As Integer = 0 To childNodes.Count - 1
                        Dim strNext As String = childNodes.Item(i).Name
                        If 0 = String.Compare(strAttribute, strNext) Then
                            For j As Integer = 0 To childNodes.Item(i).Attributes.Count - 1
                                Dim strId As String = ""
                                strId = childNodes.Item(i).Attributes(j).Name
                                If 0 = [String].Compare(C_ID, strId) Then
                                    alReturn.Add(childNodes.Item(i).Attributes(j).Value)
                                End If
                            Next
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            ' On any failure the partial list is dropped, so callers get either every id or none.
            alReturn.Clear()
        End Try

        Return alReturn

    End Function
    '----------------------------------------------------------------------------------------------------
    '［機能］指定属性値取得メソッド
    '［引数］ModelCode,ElementPath,Element,iType-0:IGetElementsByTagName 1:SelectNodes
    '［戻値］成功（属性値）／失敗（なし）
    '----------------------------------------------------------------------------------------------------
    Private Function GetAttribute(ByVal strModelCode As String, ByVal strElementPath As String, ByVal strElement As String, ByVal iType As Integer) As String

        Dim strReturn As String = ""

        Try
            Dim nodeList As System.Xml.XmlNodeList = Nothing
            Dim childNodes As System.Xml.XmlNodeList = Nothing
            Dim bLoop As Boolean = False

            'Modelを選択する
            bLoop = SetActiveXmlDocument(strModelCode)
            If bLoop Then
                ' Uses the same iType rule as GetIdList: 0 means a tag-name search, and anything
                ' else means XPath.
                If 0 = iType Then
                    nodeList = m_ActiveXmlDoc.GetElementsByTagName(strElementPath)
                Else
                    nodeList = m_ActiveXmlDoc.SelectNodes(strElementPath)
                End If

                If 0 < nodeList.Count Then
                    Dim parentElement As System.Xml.XmlElement = CType(nodeList.Item(0), System.Xml.XmlElement)
                    childNodes = parentElement.ChildNodes
                    For i As Integer = 0 To childNodes.Count - 1
                        Dim strNext As String = childNodes.Item(i).Name

                        ' Returns the InnerText of the first direct child with this element name,
                        ' not an XML attribute. A missing child leaves an empty string, which
                        ' looks the same as an empty element; that is why the checks also call
                        ' ChkTags.
                        If 0 = String.Compare(strNext, strElement) Then
                            strReturn = childNodes.Item(i).InnerText
                            Exit For
                        End If

                    Next
                End If
            End If
        Catch ex As Exception
            strReturn = ""
        End Try

        Return strReturn

    End Function
    '----------------------------------------------------------------------------------------------------
    '［機能］指定属性値設定メソッド
    '［引数］ModelCode,ElementPath,Element,iType-0:IGetElementsByTagName 1:SelectNodes
    '［戻値］成功（True）／失敗（False）
    '----------------------------------------------------------------------------------------------------
    Private Function SetAttribute(ByVal strModelCode As String, ByVal strElementPath As String, ByVal strElement As String, ByVal strAttribute As String, ByVal iType As Integer) As Boolean

        Dim bReturn As Boolean = False

        Try
            Dim nodeList As System.Xml.XmlNodeList = Nothing
            Dim childNodes As System.Xml.XmlNodeList = Nothing
            Dim bLoop As Boolean = False

            'Modelを選択する
            bLoop = SetActiveXmlDocument(strModelCode)
            If bLoop Then
                If 0 = iType Then
                    nodeList = m_ActiveXmlDoc.GetElementsByTagName(strElementPath)
                Else
                    nodeList = m_ActiveXmlDoc.SelectNodes(strElementPath)
                End If

                If 0 < nodeList.Count Then
                    Dim parentElement As System.Xml.XmlElement = CType(nodeList.Item(0), System.Xml.XmlElement)
                    childNodes = parentElement.ChildNodes
                    For i As Integer = 0 To childNodes.Count - 1
                        Dim strNext As String = childNodes.Item(i).Name

                        If 0 = String.Compare(strNext, strElement) Then
                            ' Changes only the in-memory document. Nothing in this method writes
                            ' it back to the file.
                            childNodes.Item(i).InnerText = strAttribute
                            Exit For
                        End If

                    Next
                End If

                ' True means only that the model was found. It is also returned when no child
                ' matched and nothing was written.
                bReturn = True
            End If
        Catch ex As Exception
            bReturn = False
        End Try

        Return bReturn

    End Function
    '----------------------------------------------------------------------------------------------------
    '［機能］ファイル読込み処理
    '［引数］ModelCode,strファイル
    '［戻値］成功（True）／失敗（False）
    '----------------------------------------------------------------------------------------------------
    Private Function ReadFile(ByVal strModelCode As String, ByVal strFolder As String) As Boolean

        Dim bReturn As Boolean = False

        Try
            Dim xmlDoc As New System.Xml.XmlDocument
            ' With no resolver, Load does not fetch external DTDs or entities referenced by the
            ' file.
            xmlDoc.XmlResolver = Nothing
            ' Load throws on malformed XML, so a broken file returns False and is never added to
            ' the list.
            xmlDoc.Load(strFolder)
            ' Add throws if the key already exists. The Catch turns that into False, and the
            ' document already stored stays.
            m_salModelInfo.Add(strModelCode, xmlDoc)
            bReturn = True
        Catch ex As Exception
            bReturn = False
        End Try

        Return bReturn

    End Function
#End Region

End Class
