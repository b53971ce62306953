' Keeps a communication and terminal configuration as one in-memory XmlDocument that is loaded
' from and saved to an XML file. On load the document is checked in order: required sections, the
' optional environment limits, the communication values, and then every terminal and its points.
' If the load or any check fails, the document is replaced with built-in defaults. The public
' getters and setters read or write the text of child elements that already exist. The
' add/update/delete methods create or remove whole Terminal and Point elements, and they look up
' existing ids first to choose between these paths.
Imports System.Text
Imports System.Xml

Public Class ClsConfigInfo
    Implements ICloneable

#Region "定義"

    ''' <summary>
    ''' Element and attribute names used for every lookup; C_TERMINALS_TERMINAL_NAME and
    ''' C_TERMINALS_POINT_NAME are both "Name", so which element they refer to depends on the path
    ''' they are paired with.
    ''' </summary>
    Public Const C_CONFIGINFO As String = "ConfigInfo"
    Public Const C_COMMSETTINGS As String = "CommSettings"
    Public Const C_TERMINALS As String = "Terminals"
    Public Const C_ENVIRONMENTS As String = "Environments"
    Public Const C_ID As String = "id"
    Public Const C_COMMSETTINGS_COMMPORT As String = "CommPortNo"
    Public Const C_COMMSETTINGS_COMMBAUDRATE As String = "CommBaudrate"
    Public Const C_COMMSETTINGS_COMMSTOPBIT As String = "CommStopBit"
    Public Const C_COMMSETTINGS_COMMPARITY As String = "CommParity"
    Public Const C_COMMSETTINGS_COMMSENDWAIT As String = "CommSendWait"
    Public Const C_COMMSETTINGS_COMMTIMEOUT As String = "CommTimeout"
    Public Const C_COMMSETTINGS_COMMRETRY As String = "CommRetry"
    Public Const C_TERMINALS_TERMINAL As String = "Terminal"
    Public Const C_TERMINALS_TERMINAL_NAME As String = "Name"
    Public Const C_TERMINALS_TERMINAL_SLAVEADDRESS As String = "SlaveAddress"
    Public Const C_TERMINALS_TERMINAL_MODELCODE As String = "ModelCode"
    Public Const C_TERMINALS_POINTS As String = "Points"
    Public Const C_TERMINALS_POINT As String = "Point"
    Public Const C_TERMINALS_POINT_NAME As String = "Name"
    Public Const C_TERMINALS_POINT_MEASUREITEMID As String = "MeasureItemId"
    Public Const C_TERMINALS_POINT_REGISTERADDRESS As String = "RegisterAddress"
    Public Const C_TERMINALS_POINT_REGISTERLENGTH As String = "RegisterLength"
    Public Const C_TERMINALS_POINT_MEASURETYPE As String = "MeasureType"
    Public Const C_TERMINALS_POINT_UNIT As String = "Unit"
    Public Const C_TERMINALS_POINT_MULTIPLIER As String = "Multiplier"
    Public Const C_TERMINALS_POINT_NUMDECIMALPLACE As String = "NumDecimalPlace"
    Public Const C_TERMINALS_POINT_MAXIMUMCOUNTVALUE As String = "MaximumCountValue"
    Public Const C_ENVIRONMENTS_MAXTERMINALS As String = "MaxTerminals"
    Public Const C_ENVIRONMENTS_MAXPOINTS As String = "MaxPoints"

    ''' <summary>
    ''' Default values written by CreateDefaultConfigInfo; DEF_MAXTERMINALS and DEF_MAXPOINTS are
    ''' returned when the Environments section is missing or unparsable, and DEF_COMMSENDWAIT also
    ''' serves as the lower bound in ChkCommSendWait.
    ''' </summary>
    Private Const DEF_COMMPORTNO As Integer = 1
    Private Const DEF_COMMBAUDRATE As Integer = 19200
    Private Const DEF_COMMSTOPBIT As Integer = 1
    Private Const DEF_COMMPARITY As Integer = 2
    Private Const DEF_COMMSENDWAIT As Integer = 50
    Private Const DEF_COMMTIMEOUT As Integer = 1
    Private Const DEF_COMMRETRY As Integer = 1
    Private Const DEF_MAXTERMINALS As Integer = 31
    Private Const DEF_MAXPOINTS As Integer = 124

#End Region

#Region "変数"

    ''' <summary>
    ''' The single document that all reads, writes and checks act on; it is created in the
    ''' constructor and is replaced in place by Load or LoadXml, never reassigned except in
    ''' DeepCopy's copy.
    ''' </summary>
    Private m_XmlConfigInfo As XmlDocument

#End Region

#Region "プロパティ"

    ''' <summary>
    ''' Parses the MaxTerminals text under Environments; with no Environments element (as in the
    ''' default document) or non-numeric text, GetEnvironments yields "" or garbage and the property
    ''' falls back to 31.
    ''' </summary>
    Public ReadOnly Property MaxTerminals() As Integer
        Get
            ' 定義ファイルからデータの抽出
            Dim strWork As String = ""
            Dim iWork As Integer = 0

            strWork = GetEnvironments(C_ENVIRONMENTS_MAXTERMINALS)
            ' チェック
            If Int32.TryParse(strWork, iWork) = False Then
                ' Only a parse failure triggers the fallback, so an out-of-range number such as
                ' 500 is returned as is; CheckFileData runs ChkEnvironments before ChkTerminals so
                ' such a value is rejected before it is used as a limit.
                iWork = DEF_MAXTERMINALS
            End If

            Return iWork
        End Get
    End Property

    ''' <summary>
    ''' Same scheme as MaxTerminals for the MaxPoints limit, falling back to 124; ChkTerminals
    ''' compares the total point count of all terminals against this value.
    ''' </summary>
    Public ReadOnly Property MaxPoints() As Integer
        Get
            ' 定義ファイルからデータの抽出
            Dim strWork As String = ""
            Dim iWork As Integer = 0

            strWork = GetEnvironments(C_ENVIRONMENTS_MAXPOINTS)
            ' チェック
            If Int32.TryParse(strWork, iWork) = False Then
                iWork = DEF_MAXPOINTS
            End If

            Return iWork
        End Get
    End Property

    ''' <summary>
    ''' Communication properties are plain strings: the getters return "" when the element is
    ''' absent, and the setters neither validate the value nor create a missing element, so a value
    ''' set here is only checked the next time a file is read.
    ''' </summary>
    Public Property CommPortNo() As String
        Get
            Return GetCommSettings(C_COMMSETTINGS_COMMPORT)
        End Get
        Set(ByVal value As String)
            ' SetAttribute with type 0 finds the first CommSettings element anywhere in the
            ' document by tag name and changes the first child with this name.
            SetAttribute(C_COMMSETTINGS, C_COMMSETTINGS_COMMPORT, value, 0)
        End Set
    End Property

    Public Property CommBaudrate() As String
        Get
            Return GetCommSettings(C_COMMSETTINGS_COMMBAUDRATE)
        End Get
        Set(ByVal value As String)
            SetAttribute(C_COMMSETTINGS, C_COMMSETTINGS_COMMBAUDRATE, value, 0)
        End Set
    End Property

    Public Property CommStopBit() As String
        Get
            Return GetCommSettings(C_COMMSETTINGS_COMMSTOPBIT)
        End Get
        Set(ByVal value As String)
            SetAttribute(C_COMMSETTINGS, C_COMMSETTINGS_COMMSTOPBIT, value, 0)
        End Set
    End Property

    Public Property CommParity() As String
        Get
            Return GetCommSettings(C_COMMSETTINGS_COMMPARITY)
        End Get
        Set(ByVal value As String)
            SetAttribute(C_COMMSETTINGS, C_COMMSETTINGS_COMMPARITY, value, 0)
        End Set
    End Property

    Public Property CommSendWait() As String
        Get
            Return GetCommSettings(C_COMMSETTINGS_COMMSENDWAIT)
        End Get
        Set(ByVal value As String)
            SetAttribute(C_COMMSETTINGS, C_COMMSETTINGS_COMMSENDWAIT, value, 0)
        End Set
    End Property

    Public Property CommTimeout() As String
        Get
            Return GetCommSettings(C_COMMSETTINGS_COMMTIMEOUT)
        End Get
        Set(ByVal value As String)
            SetAttribute(C_COMMSETTINGS, C_COMMSETTINGS_COMMTIMEOUT, value, 0)
        End Set
    End Property

    Public Property CommRetry() As String
        Get
            Return GetCommSettings(C_COMMSETTINGS_COMMRETRY)
        End Get
        Set(ByVal value As String)
            SetAttribute(C_COMMSETTINGS, C_COMMSETTINGS_COMMRETRY, value, 0)
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Starts with an empty document, so until ReadFileData runs every getter returns "", the id
    ''' lists are empty, and MaxTerminals/MaxPoints return their defaults.
    ''' </summary>
    Public Sub New()
        Try
            '  XMLファイルの定義
            m_XmlConfigInfo = New System.Xml.XmlDocument
        Catch ex As Exception
        Finally
        End Try
    End Sub

#Region "基本"

    ''' <summary>
    ''' Returns True only when the file loads and passes CheckFileData; on False the document holds
    ''' the built-in defaults instead of the rejected file.
    ''' </summary>
    Public Function ReadFileData(ByVal strFname As String) As Boolean

        Dim bRtn As Boolean = False

        Try

            ' Load replaces the whole current content, so data from an earlier read is discarded
            ' even if the new file then fails the checks.
            If IsNothing(m_XmlConfigInfo) = False Then
                ' XMLファイルのロード
                m_XmlConfigInfo.Load(strFname)

                '  データチェック
                bRtn = CheckFileData()
            End If

        Catch ex As Exception
            bRtn = False
        Finally
            ' Runs for both a failed check and a thrown exception (missing file, malformed XML),
            ' resetting to defaults so callers never work with a half-validated document.
            If bRtn = False AndAlso IsNothing(m_XmlConfigInfo) = False Then
                ' 初期データの生成
                CreateDefaultConfigInfo()
            End If
        End Try

        Return bRtn
    End Function

    ''' <summary>
    ''' exResult is written only when Save throws; on success it keeps whatever the caller passed
    ''' in, so callers should test the Boolean result first.
    ''' </summary>
    Public Function WriteFileData(ByVal strFname As String, ByRef exResult As Exception) As Boolean

        Dim bRtn As Boolean = False

        Try

            If IsNothing(m_XmlConfigInfo) = False Then
                ' XMLファイルの保存
                m_XmlConfigInfo.Save(strFname)
                bRtn = True
            End If

        Catch ex As Exception
            exResult = ex
        Finally
        End Try

        Return bRtn
    End Function

    ''' <summary>
    ''' Returns the id attribute of each Terminal child of the first Terminals element, in document
    ''' order, as strings; a Terminal without an id contributes "".
    ''' </summary>
    Public Function GetTerminalIdList() As ArrayList
        Dim lstRtn As ArrayList
        Dim strElPath As String = "//Terminals"

        lstRtn = GetIdList(strElPath, C_TERMINALS_TERMINAL, 1)
        Return lstRtn
    End Function

    ''' <summary>
    ''' The terminal id is inserted into the XPath as is; for an unknown terminal nothing matches
    ''' and the list is empty, which ChkPointIdList treats as "no such point".
    ''' </summary>
    Public Function GetPointIdList(ByVal strTermId As String) As ArrayList
        Dim lstRtn As ArrayList
        Dim strElPath As String = "//Terminals/Terminal[@id='" & strTermId & "']/Points"

        lstRtn = GetIdList(strElPath, C_TERMINALS_POINT, 1)
        Return lstRtn
    End Function

    ''' <summary>
    ''' Returns the seven communication values in a fixed order (port, baud rate, stop bit, parity,
    ''' send wait, timeout, retry); ChkCommSettings relies on these indexes, and a missing child
    ''' shows up as "" rather than shortening the list.
    ''' </summary>
    Public Function GetCommSettings() As ArrayList
        Dim lstRtn As New ArrayList
        lstRtn.Clear()

        Try
            lstRtn.Add(GetAttribute(C_COMMSETTINGS, C_COMMSETTINGS_COMMPORT, 0))
            lstRtn.Add(GetAttribute(C_COMMSETTINGS, C_COMMSETTINGS_COMMBAUDRATE, 0))
            lstRtn.Add(GetAttribute(C_COMMSETTINGS, C_COMMSETTINGS_COMMSTOPBIT, 0))
            lstRtn.Add(GetAttribute(C_COMMSETTINGS, C_COMMSETTINGS_COMMPARITY, 0))
            lstRtn.Add(GetAttribute(C_COMMSETTINGS, C_COMMSETTINGS_COMMSENDWAIT, 0))
            lstRtn.Add(GetAttribute(C_COMMSETTINGS, C_COMMSETTINGS_COMMTIMEOUT, 0))
            lstRtn.Add(GetAttribute(C_COMMSETTINGS, C_COMMSETTINGS_COMMRETRY, 0))
        Catch ex As Exception
            lstRtn.Clear()
        Finally
        End Try

        Return lstRtn
    End Function

    ''' <summary>
    ''' With a point id of "" it returns the three terminal values (name, slave address, model
    ''' code); with both ids it returns the nine point values in constant order; with an empty
    ''' terminal id it returns an empty list.
    ''' </summary>
    Public Function GetTerminal(ByVal strTermId As String, ByVal strPointId As String) As ArrayList
        Dim lstRtn As New ArrayList
        lstRtn.Clear()

        Try
            Dim strElPath As String
            ' Every value comes from GetAttribute, which yields "" for an unknown id or missing
            ' child, so for example an unknown terminal still gives three "" entries and callers
            ' indexing (2) do not throw.
            If (strTermId.Equals("") = False And strPointId.Equals("") = True) Then
                strElPath = "//Terminal[@id='" & strTermId & "']"
                lstRtn.Add(GetAttribute(strElPath, C_TERMINALS_TERMINAL_NAME, 1))
                lstRtn.Add(GetAttribute(strElPath, C_TERMINALS_TERMINAL_SLAVEADDRESS, 1))
                lstRtn.Add(GetAttribute(strElPath, C_TERMINALS_TERMINAL_MODELCODE, 1))
            ElseIf (strTermId.Equals("") = False And strPointId.Equals("") = False) Then
                strElPath = "//Terminal[@id='" & strTermId & "']/Points/Point[@id='" & strPointId & "']"
                lstRtn.Add(GetAttribute(strElPath, C_TERMINALS_POINT_NAME, 1))
                lstRtn.Add(GetAttribute(strElPath, C_TERMINALS_POINT_MEASUREITEMID, 1))
                lstRtn.Add(GetAttribute(strElPath, C_TERMINALS_POINT_REGISTERADDRESS, 1))
                lstRtn.Add(GetAttribute(strElPath, C_TERMINALS_POINT_REGISTERLENGTH, 1))
                lstRtn.Add(GetAttribute(strElPath, C_TERMINALS_POINT_MEASURETYPE, 1))
                lstRtn.Add(GetAttribute(strElPath, C_TERMINALS_POINT_UNIT, 1))
                lstRtn.Add(GetAttribute(strElPath, C_TERMINALS_POINT_MULTIPLIER, 1))
                lstRtn.Add(GetAttribute(strElPath, C_TERMINALS_POINT_NUMDECIMALPLACE, 1))
                lstRtn.Add(GetAttribute(strElPath, C_TERMINALS_POINT_MAXIMUMCOUNTVALUE, 1))
            End If
        Catch ex As Exception
            lstRtn.Clear()
        Finally
        End Try

        Return lstRtn
    End Function

    ''' <summary>
    ''' Single-value form of GetCommSettings used by the properties; Nothing yields "" without
    ''' touching the document.
    ''' </summary>
    Public Function GetCommSettings(ByVal strElement As String) As String
        If IsNothing(strElement) = False Then
            Return GetAttribute(C_COMMSETTINGS, strElement, 0)
        End If

        Return ""
    End Function

    ''' <summary>
    ''' Same path selection as the list form of GetTerminal but returns one named child's text; the
    ''' Return statements inside Try leave directly, so strRtn only matters for the empty-id and
    ''' exception paths.
    ''' </summary>
    Public Function GetTerminal(ByVal strTermId As String, ByVal strPointId As String, ByVal strElement As String) As String
        Dim strRtn As String = ""

        Try
            Dim strElPath As String

            If (strTermId.Equals("") = False And strPointId.Equals("") = True) Then
                strElPath = "//Terminal[@id='" & strTermId & "']"
                Return GetAttribute(strElPath, strElement, 1)
            ElseIf (strTermId.Equals("") = False And strPointId.Equals("") = False) Then
                strElPath = "//Terminal[@id='" & strTermId & "']/Points/Point[@id='" & strPointId & "']"
                Return GetAttribute(strElPath, strElement, 1)
            Else
                ' Reached when the terminal id is "", regardless of the point id.
                Return strRtn
            End If
        Catch ex As Exception
            strRtn = ""
        Finally
        End Try

        Return strRtn
    End Function

    ''' <summary>
    ''' Reads one child of the first Environments element; used by MaxTerminals, MaxPoints and their
    ''' range checks.
    ''' </summary>
    Public Function GetEnvironments(ByVal strElement As String) As String
        If IsNothing(strElement) = False Then
            Return GetAttribute(C_ENVIRONMENTS, strElement, 0)
        End If

        Return ""
    End Function

    ''' <summary>
    ''' Adds, updates or deletes one Terminal depending on whether the id already exists and which
    ''' arguments are blank; returns False only when a step throws or an update step reports
    ''' failure.
    ''' </summary>
    Public Function SetTerminal(ByVal strId As String, _
                                ByVal strNmae As String, _
                                ByVal strSlaveAdd As String, _
                                ByVal strModelCode As String) As Boolean
        Dim bRtn As Boolean = True

        Try
            Dim strRepModCode As String
            Dim strElPath As String = "//Terminal[@id='" & strId & "']"
            Dim xmlElmnts As XmlNodeList = Nothing

            ' Existing id: all three values blank deletes the terminal, anything else overwrites
            ' all three (blanks included). New id: all three must be non-blank or nothing is added
            ' and True is still returned.
            If ChkTerminalIdList(strId) = True Then
                '  追加対象が存在
                If strNmae.Equals("") = True And _
                    strSlaveAdd.Equals("") = True And _
                    strModelCode.Equals("") = True Then
                    'すべてブイランク指定
                    bRtn = DeleteElement(C_TERMINALS, C_TERMINALS_TERMINAL, strId, 0)
                Else
                    'ブランク指定なし
                    strRepModCode = GetAttribute(strElPath, C_TERMINALS_TERMINAL_MODELCODE, 1)
                    ' The old model code is read before it is overwritten so the later comparison
                    ' can tell whether it changed; for example "0000" replaced by "1A2B" clears
                    ' every point.
                    If bRtn = True Then
                        bRtn = SetAttribute(strElPath, C_TERMINALS_TERMINAL_NAME, strNmae, 1)
                    End If
                    If bRtn = True Then
                        bRtn = SetAttribute(strElPath, C_TERMINALS_TERMINAL_SLAVEADDRESS, strSlaveAdd, 1)
                    End If
                    If bRtn = True Then
                        bRtn = SetAttribute(strElPath, C_TERMINALS_TERMINAL_MODELCODE, strModelCode, 1)
                    End If
                    ' モデル'コードが変わっている場合
                    If bRtn = True AndAlso 0 <> String.Compare(strRepModCode, strModelCode) Then
                        '   ポイントID一覧を取得
                        Dim lstPnt As ArrayList = GetPointIdList(strId)
                        '   ポイントById削除
                        For i As Integer = 0 To lstPnt.Count - 1
                            ' Passing blank name and measure item id makes SetPoint take its
                            ' delete path, so each listed point is removed; a failed removal does
                            ' not change this method's result.
                            Dim bRtPnt As Boolean = False
                            bRtPnt = SetPoint(strId, _
                                                 lstPnt(i), _
                                                 "", _
                                                 "", _
                                                 "", _
                                                 "", _
                                                 "", _
                                                 "", _
                                                 "", _
                                                 "", _
                                                 "")
                        Next
                    End If
                End If
            Else
                '  追加対象が存在なし
                If strNmae.Equals("") = False And _
                    strSlaveAdd.Equals("") = False And _
                    strModelCode.Equals("") = False Then
                    'すべてブイランク指定なし

                    ' 端末要素の追加
                    ' 追加する要素を作成
                    Dim xmlNew As XmlNode = Nothing   ' 追加するノード．
                    ' The new terminal is built as text in a separate document and then imported,
                    ' because an XmlNode can only be appended to the document that owns it.
                    Dim strElPathWork As String = ""

                    ' 文字列メモリ
                    Dim sbEnter As New StringBuilder
                    Dim strInnerXml As String

                    ' デーー取得
                    sbEnter.Append("<Terminal id=""" & strId & """>")
                    ' Only the name is escaped; slave address and model code go into the markup
                    ' unchanged, so a value containing "<" or "&" makes LoadXml throw and the
                    ' method return False.
                    sbEnter.Append("  <Name>" & System.Security.SecurityElement.Escape(strNmae) & "</Name>")
                    sbEnter.Append("  <SlaveAddress>" & strSlaveAdd & "</SlaveAddress>")
                    sbEnter.Append("  <ModelCode>" & strModelCode & "</ModelCode>")
                    sbEnter.Append("    <Points>")
                    sbEnter.Append("    </Points>")
                    sbEnter.Append("</Terminal>")

                    strInnerXml = sbEnter.ToString

                    ' 出力文字列バッファー
                    strElPathWork = "Terminal[@id='" & strId & "']"
                    ' The scratch document's root is the new Terminal, so the relative path
                    ' "Terminal[@id=...]" evaluated from the document node selects that root.
                    Dim xmlNewParentDoc As XmlDocument = New XmlDocument
                    xmlNew = Nothing

                    xmlNewParentDoc.LoadXml(strInnerXml)
                    ' ImportNode with True copies the whole subtree into m_XmlConfigInfo; it is
                    ' then appended to the first Terminals element, and if there is none Item(0)
                    ' is Nothing and the resulting exception turns into False.
                    xmlNew = xmlNewParentDoc.SelectNodes(strElPathWork).Item(0)

                    ' 新しいノードの子ノードとしてインポートするノードを追加する．
                    xmlNew = m_XmlConfigInfo.ImportNode(xmlNew, True)
                    '  elmの取得
                    xmlElmnts = m_XmlConfigInfo.GetElementsByTagName(C_TERMINALS)
                    '   elmに追加する．
                    xmlElmnts.Item(0).AppendChild(xmlNew)
                End If
            End If
        Catch ex As Exception
            ' Any exception, including one from a partly finished update, returns False; changes
            ' already applied before the exception stay in the document.
            bRtn = False
        Finally
        End Try

        Return bRtn
    End Function

    ''' <summary>
    ''' Adds, updates or deletes one Point of a terminal; blank name plus blank measure item id
    ''' means delete, and adding requires both to be non-blank.
    ''' </summary>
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
                             ByVal strMaxCntVal As String) As Boolean
        Dim bRtn As Boolean = True

        Try
            Dim strElPath As String
            Dim xmlElmnts As XmlNodeList = Nothing
            ' Path to the existing point; it is reused by every update below and replaced later
            ' with the Points path when adding.
            strElPath = "//Terminal[@id='" & strTermId & "']/Points/Point[@id='" & strPointId & "']"

            ' Existence is decided by the id list under the first Points of the matching terminal,
            ' so an unknown terminal always falls into the add branch.
            If ChkPointIdList(strTermId, strPointId) = True Then
                '  追加対象が存在
                If strName.Equals("") = True And strMeasureId.Equals("") = True Then
                    'すべてブイランク指定
                    bRtn = DeleteElement("//Terminal[@id='" & strTermId & "']/Points", C_TERMINALS_POINT, strPointId, 1)
                Else
                    'ブイランク指定なし
                    If bRtn = True Then
                        ' Name, measure item id, unit and maximum count value are written even
                        ' when blank; the other five fields are written only when a non-blank
                        ' value is passed, so blanks leave their current text unchanged.
                        bRtn = SetAttribute(strElPath, C_TERMINALS_POINT_NAME, strName, 1)
                    End If
                    If bRtn = True Then
                        bRtn = SetAttribute(strElPath, C_TERMINALS_POINT_MEASUREITEMID, strMeasureId, 1)
                    End If
                    ' These updates only change child elements that already exist; a point created
                    ' without RegisterAddress (non-manual model) silently keeps lacking it and the
                    ' call still succeeds.
                    If bRtn = True And strRegAdr.Equals("") = False Then
                        bRtn = SetAttribute(strElPath, C_TERMINALS_POINT_REGISTERADDRESS, strRegAdr, 1)
                    End If
                    If bRtn = True And strRegLen.Equals("") = False Then
                        bRtn = SetAttribute(strElPath, C_TERMINALS_POINT_REGISTERLENGTH, strRegLen, 1)
                    End If
                    If bRtn = True And strMeaType.Equals("") = False Then
                        bRtn = SetAttribute(strElPath, C_TERMINALS_POINT_MEASURETYPE, strMeaType, 1)
                    End If
                    If bRtn = True Then
                        bRtn = SetAttribute(strElPath, C_TERMINALS_POINT_UNIT, strUnit, 1)
                    End If
                    If bRtn = True And strMultiplier.Equals("") = False Then
                        bRtn = SetAttribute(strElPath, C_TERMINALS_POINT_MULTIPLIER, strMultiplier, 1)
                    End If
                    If bRtn = True And strDecimal.Equals("") = False Then
                        bRtn = SetAttribute(strElPath, C_TERMINALS_POINT_NUMDECIMALPLACE, strDecimal, 1)
                    End If
                    If bRtn = True Then
                        bRtn = SetAttribute(strElPath, C_TERMINALS_POINT_MAXIMUMCOUNTVALUE, strMaxCntVal, 1)
                    End If
                End If
            Else
                '  追加対象が存在なし
                If strName.Equals("") = False And strMeasureId.Equals("") = False Then
                    'すべてブイランク指定なし

                    ' 端末要素の追加
                    ' 追加する要素を作成
                    Dim xmlNew As XmlNode = Nothing   ' 追加するノード．
                    Dim strElPathWork As String = ""

                    ' The terminal's model code decides which children the new point gets;
                    ' GetTerminal with an empty point id returns the three terminal values and
                    ' index 2 is the model code.
                    Dim strInnerXml As String
                    strInnerXml = ""
                    ' model code取得
                    Dim aryTermInfo As New ArrayList
                    aryTermInfo.Clear()
                    aryTermInfo = GetTerminal(strTermId, "")

                    ' Model code "0000" is the manual-entry case; an empty terminal id leaves the
                    ' list empty so indexing it throws and the method returns False.
                    If CType(aryTermInfo(2), String).Equals("0000") = True Then
                        '手入力
                        ' 文字列メモリ
                        Dim sbEnter As New StringBuilder
                        ' Manual points get all nine children, matching the full tag set that
                        ' ChkPointTags expects for "0000" when the measure type is "1".
                        sbEnter.Append("  <Point id=""" & strPointId & """>")
                        sbEnter.Append("    <Name>" & System.Security.SecurityElement.Escape(strName) & "</Name>")
                        ' For manual points MeasureItemId is fixed to 0 whatever strMeasureId
                        ' says, because ChkTerminals accepts only the exact text "0" here.
                        sbEnter.Append("    <MeasureItemId>0</MeasureItemId>")
                        sbEnter.Append("    <RegisterAddress>" & strRegAdr & "</RegisterAddress>")
                        sbEnter.Append("    <RegisterLength>" & strRegLen & "</RegisterLength>")
                        sbEnter.Append("    <MeasureType>" & strMeaType & "</MeasureType>")
                        sbEnter.Append("    <Unit>" & System.Security.SecurityElement.Escape(strUnit) & "</Unit>")
                        sbEnter.Append("    <Multiplier>" & strMultiplier & "</Multiplier>")
                        sbEnter.Append("    <NumDecimalPlace>" & strDecimal & "</NumDecimalPlace>")
                        sbEnter.Append("    <MaximumCountValue>" & strMaxCntVal & "</MaximumCountValue>")
                        sbEnter.Append("  </Point>")

                        ' デーー取得
                        strInnerXml = sbEnter.ToString
                    Else
                        '手入力でない
                        ' 文字列メモリ
                        Dim sbEnter As New StringBuilder
                        ' Non-manual points carry only the four children that ChkPointTags can
                        ' require for a model-defined item; the remaining values come from the
                        ' model data instead of the file.
                        sbEnter.Append("  <Point id=""" & strPointId & """>")
                        sbEnter.Append("    <Name>" & System.Security.SecurityElement.Escape(strName) & "</Name>")
                        sbEnter.Append("    <MeasureItemId>" & strMeasureId & "</MeasureItemId>")
                        sbEnter.Append("    <Multiplier>" & strMultiplier & "</Multiplier>")
                        sbEnter.Append("    <NumDecimalPlace>" & strDecimal & "</NumDecimalPlace>")
                        sbEnter.Append("  </Point>")

                        ' デーー取得
                        strInnerXml = sbEnter.ToString
                    End If

                    ' 出力文字列バッファー
                    strElPathWork = "/Point[@id='" & strPointId & "']"
                    ' "/Point[@id=...]" is absolute, selecting the root Point of the scratch
                    ' document before it is imported the same way as in SetTerminal.
                    Dim xmlNewParentDoc As XmlDocument = New XmlDocument
                    xmlNew = Nothing

                    xmlNewParentDoc.LoadXml(strInnerXml)
                    xmlNew = xmlNewParentDoc.SelectNodes(strElPathWork).Item(0)

                    ' 新しいノードの子ノードとしてインポートするノードを追加する．
                    xmlNew = m_XmlConfigInfo.ImportNode(xmlNew, True)
                    '  elmの取得
                    strElPath = "//Terminal[@id='" & strTermId & "']/Points"
                    ' The new point is appended to the first Points element of the terminal; if
                    ' the terminal or its Points element is missing, Item(0) is Nothing and the
                    ' exception makes the result False.
                    xmlElmnts = m_XmlConfigInfo.SelectNodes(strElPath)
                    '   elmに追加する．
                    xmlElmnts.Item(0).AppendChild(xmlNew)
                End If
            End If

        Catch ex As Exception
            bRtn = False
        Finally
        End Try

        Return bRtn
    End Function

#End Region

#Region "内部処理"

#Region "初期生成処理"

    ''' <summary>
    ''' Replaces the document with a fixed default configuration: the seven communication defaults
    ''' and an empty Terminals section, and no Environments section, so the limits fall back to 31
    ''' and 124.
    ''' </summary>
    Private Function CreateDefaultConfigInfo() As Boolean
        Dim bRtn As Boolean = False
        '  文字列創生
        Try
            Dim sbEnter As New StringBuilder
            Dim strInnerXml As String

            ' The constants are concatenated as their decimal text, for example DEF_COMMBAUDRATE
            ' gives <CommBaudrate>19200</CommBaudrate>, which passes ChkCommBaudrate.
            sbEnter.Append("<?xml version=""1.0"" encoding=""utf-8""?>")
            sbEnter.Append("<ConfigInfo>")
            sbEnter.Append("  <CommSettings>")
            sbEnter.Append("    <CommPortNo>" & DEF_COMMPORTNO & "</CommPortNo>")
            sbEnter.Append("    <CommBaudrate>" & DEF_COMMBAUDRATE & "</CommBaudrate>")
            sbEnter.Append("    <CommStopBit>" & DEF_COMMSTOPBIT & "</CommStopBit>")
            sbEnter.Append("    <CommParity>" & DEF_COMMPARITY & "</CommParity>")
            sbEnter.Append("    <CommSendWait>" & DEF_COMMSENDWAIT & "</CommSendWait>")
            sbEnter.Append("    <CommTimeout>" & DEF_COMMTIMEOUT & "</CommTimeout>")
            sbEnter.Append("    <CommRetry>" & DEF_COMMRETRY & "</CommRetry>")
            sbEnter.Append("  </CommSettings>")
            sbEnter.Append("  <Terminals>")
            sbEnter.Append("  </Terminals>")
            sbEnter.Append("</ConfigInfo>")

            ' デーー取得
            strInnerXml = sbEnter.ToString
            ' LoadXml discards whatever was loaded before; if it throws, the previous content
            ' stays and the method returns False.
            m_XmlConfigInfo.LoadXml(strInnerXml)

            bRtn = True
        Catch ex As Exception
            bRtn = False
        Finally
        End Try

        Return bRtn
    End Function

#End Region

#Region "チェック処理"

    ''' <summary>
    ''' Runs the structural and value checks in a fixed order and stops at the first failure;
    ''' returns True only when every applicable check passes.
    ''' </summary>
    Private Function CheckFileData() As Boolean
        Dim bRtn As Boolean = False
        Dim bChk As Boolean

        Try
            If IsNothing(m_XmlConfigInfo) = False Then


                Dim xmlElmnts As XmlNodeList = Nothing
                Dim xmlElmnt As XmlNode = Nothing

                bChk = False

                ' GetElementsByTagName searches the whole tree, so these three sections only need
                ' to exist somewhere in the document, not directly under the root.
                xmlElmnts = m_XmlConfigInfo.GetElementsByTagName(C_CONFIGINFO)
                '   要素は存在するか？
                If xmlElmnts.Count <= 0 Then
                    '   無ければ抜ける．
                    Exit Try
                End If
                xmlElmnts = m_XmlConfigInfo.GetElementsByTagName(C_COMMSETTINGS)
                '   要素は存在するか？
                If xmlElmnts.Count <= 0 Then
                    '   無ければ抜ける．
                    Exit Try
                End If
                xmlElmnts = m_XmlConfigInfo.GetElementsByTagName(C_TERMINALS)
                '   要素は存在するか？
                If xmlElmnts.Count <= 0 Then
                    '   無ければ抜ける．
                    Exit Try
                End If
                ' Environments is optional: when it is absent its checks are skipped and the
                ' limits use their defaults.
                xmlElmnts = m_XmlConfigInfo.GetElementsByTagName(C_ENVIRONMENTS)
                '   要素は存在するか？
                If 0 < xmlElmnts.Count Then
                    ' 要素チェック処理

                    ' 環境の妥当性チェックより
                    bChk = ChkEnvironments()
                    If bChk = False Then
                        '   偽なら、ループを抜ける．
                        Exit Try
                    End If

                End If

                '   通信条件チェック
                bChk = ChkCommSettings()
                ' Exit Try jumps past the bRtn = True line, so any failing check leaves the result
                ' False.
                If bChk = False Then
                    '   偽なら、ループを抜ける．
                    Exit Try
                End If

                '   端末の情報チェック
                bChk = ChkTerminals()
                ' ChkTerminals runs last because it depends on MaxTerminals and MaxPoints, whose
                ' values have already been range-checked by ChkEnvironments when present.
                If bChk = False Then
                    '   偽なら、ループを抜ける．
                    Exit Try
                End If

            End If

            ' Also reached when the document is Nothing, so that case counts as passing; the
            ' constructor always creates the document, so in practice the checks above have run.
            bRtn = True
        Catch ex As Exception
            bRtn = False
        Finally
        End Try

        Return bRtn
    End Function

    ''' <summary>
    ''' Validates each of the seven communication values with its own range rule; returns False when
    ''' CommSettings is missing, when a value is out of range, or when a child is absent (its ""
    ''' fails to parse).
    ''' </summary>
    Private Function ChkCommSettings() As Boolean
        Dim bRtn As Boolean = False

        Try
            Dim xmlElmnts As XmlNodeList = Nothing
            Dim xmlElmnt As XmlNode = Nothing

            xmlElmnts = m_XmlConfigInfo.GetElementsByTagName(C_COMMSETTINGS)
            '   要素は存在するか？
            If 0 < xmlElmnts.Count Then
                ' Indexes 0 to 6 follow the fixed order that GetCommSettings() adds values in; if
                ' that list is reordered this mapping must change with it.
                Dim aryCommSetting As ArrayList = GetCommSettings()
                '   各項目の範囲比較をする

                '   通信ポート番号
                bRtn = ChkCommPortNo(aryCommSetting(0))
                If bRtn = False Then
                    '   偽なら、ループを抜ける．
                    Exit Try
                End If

                '   通信ボーレート
                bRtn = ChkCommBaudrate(aryCommSetting(1))
                If bRtn = False Then
                    '   偽なら、ループを抜ける．
                    Exit Try
                End If

                '   通信ストップビット
                bRtn = ChkCommStopBit(aryCommSetting(2))
                If bRtn = False Then
                    '   偽なら、ループを抜ける．
                    Exit Try
                End If

                '   通信パリティ
                bRtn = ChkCommParity(aryCommSetting(3))
                If bRtn = False Then
                    '   偽なら、ループを抜ける．
                    Exit Try
                End If

                '   通信送信後ウェイト時間
                bRtn = ChkCommSendWait(aryCommSetting(4))
                If bRtn = False Then
                    '   偽なら、ループを抜ける．
                    Exit Try
                End If

                '   通信レスポンス受信タイムアウト時間
                bRtn = ChkCommTimeout(aryCommSetting(5))
                If bRtn = False Then
                    '   偽なら、ループを抜ける．
                    Exit Try
                End If

                '   通信同一装置内処理 変換単位でのリトライ
                bRtn = ChkCommRetry(aryCommSetting(6))
                If bRtn = False Then
                    '   偽なら、ループを抜ける．
                    Exit Try
                End If

                ' Reached only after all seven checks pass; every earlier failure leaves through
                ' Exit Try with bRtn False.
                bRtn = True
            End If
        Catch ex As Exception
            bRtn = False
        Finally
        End Try
        Return bRtn
    End Function

    ''' <summary>
    ''' Checks the two environment limits; returns False when no Environments element exists,
    ''' although CheckFileData only calls it when one does.
    ''' </summary>
    Private Function ChkEnvironments() As Boolean
        Dim bRtn As Boolean = False

        Try

            Dim xmlElmnts As XmlNodeList = Nothing
            Dim xmlEnvNode As XmlElement
            Dim xmlEnvChildList As XmlNodeList

            xmlEnvChildList = Nothing

            xmlElmnts = m_XmlConfigInfo.GetElementsByTagName(C_ENVIRONMENTS)
            '   要素は存在するか？
            If 0 < xmlElmnts.Count Then

                ' xmlElmnts.Item(0) is assigned to an XmlElement typed variable through late-bound
                ' conversion; the limit checks themselves look the values up again by name.
                xmlEnvNode = xmlElmnts.Item(0)
                xmlEnvChildList = xmlEnvNode.ChildNodes

                '   MaxTerminals のチェック
                bRtn = ChkMaxTerminals()
                If bRtn = False Then
                    '   偽なら、ループを抜ける．
                    Exit Try
                End If

                '   MaxPoints のチェック
                bRtn = ChkMaxPoints()
                If bRtn = False Then
                    '   偽なら、ループを抜ける．
                    Exit Try
                End If

                ' True only after both MaxTerminals and MaxPoints pass or are absent.
                bRtn = True
            End If
        Catch ex As Exception
            bRtn = False
        Finally
        End Try

        Return bRtn
    End Function

    ''' <summary>
    ''' Checks the terminal count, each terminal's id, child tags and values, then each point's id
    ''' and values by model rules, and finally the total point count across all terminals.
    ''' </summary>
    Private Function ChkTerminals() As Boolean
        Dim bRtn As Boolean = False
        Dim bChk As Boolean

        Try
            Dim xmlElmnts As XmlNodeList = Nothing
            Dim iAllPntCnt As Integer = 0
            Dim lstTermIdList As ArrayList   ' 端末id一覧
            ' Ids come in document order; the count check uses the number of Terminal elements,
            ' duplicates included.
            lstTermIdList = GetTerminalIdList()

            ' For example with no Environments section the limit is 31, so 32 terminals fail here
            ' before any terminal is examined.
            If MaxTerminals < lstTermIdList.Count Then
                '   MaxTerminalsを超えているならばループを抜ける
                Exit Try
            Else
                '  端末単位ループ
                For i As Integer = 0 To lstTermIdList.Count - 1
                    ' 端末id
                    bChk = ChkTermId(lstTermIdList(i))
                    ' Ids must parse to an integer of at least 1, so "0", "-3" or "" stop the
                    ' whole check.
                    If bChk = False Then
                        '   偽なら、ループを抜ける．
                        Exit Try
                    End If
                    Dim lstTermInfo As ArrayList   ' 端末情報
                    ' The tag check runs before the value checks because a missing Name reads as
                    ' "", which ChkTermName accepts (zero bytes), so only ChkTerminalTags catches
                    ' its absence.
                    lstTermInfo = GetTerminal(lstTermIdList(i), "")
                    '   端末 要素の子要素のタグ名チェック
                    bChk = ChkTerminalTags(lstTermIdList(i))
                    If bChk = False Then
                        '   偽なら、ループを抜ける．
                        Exit Try
                    End If
                    '   名称
                    bChk = ChkTermName(lstTermInfo(0))
                    If bChk = False Then
                        '   偽なら、ループを抜ける．
                        Exit Try
                    End If
                    '   スレーブアドレス
                    bChk = ChkSlaveAddr(lstTermInfo(1))
                    If bChk = False Then
                        '   偽なら、ループを抜ける．
                        Exit Try
                    End If
                    '   モデルコード
                    bChk = ChkModelCode(lstTermInfo(2))
                    If bChk = False Then
                        '   偽なら、ループを抜ける．
                        Exit Try
                    End If
                    ' 端末下のポイント要素群
                    Dim lstPntIdLst As ArrayList   ' ポイントid一覧
                    ' Point ids are read from the first Points element of the terminal; a terminal
                    ' with an empty Points element contributes zero points.
                    lstPntIdLst = GetPointIdList(lstTermIdList(i))
                    ' ポイント単位ループ
                    For k As Integer = 0 To lstPntIdLst.Count - 1
                        ' ポイントid
                        bChk = ChkPntId(lstPntIdLst(k))
                        If bChk = False Then
                            '   偽なら、ループを抜ける．
                            Exit Try
                        End If
                        Dim lstPntInfo As ArrayList   ' ポイント情報
                        ' Index mapping of lstPntInfo: 0 Name, 1 MeasureItemId, 2 RegisterAddress,
                        ' 3 RegisterLength, 4 MeasureType, 5 Unit, 6 Multiplier, 7
                        ' NumDecimalPlace, 8 MaximumCountValue.
                        lstPntInfo = GetTerminal(lstTermIdList(i), lstPntIdLst(k))
                        ' 手入力ならば
                        If CType(lstTermInfo(2), String).Equals("0000") = True Then
                            '   名称
                            bChk = ChkPntName(lstPntInfo(0))
                            If bChk = False Then
                                '   偽なら、ループを抜ける．
                                Exit Try
                            End If
                            '計測項目id
                            bChk = CType(lstPntInfo(1), String).Equals("0")
                            ' Manual points must store the exact text "0"; "00" or " 0" fail even
                            ' though they parse to zero, matching what SetPoint writes.
                            If bChk = False Then
                                '   偽なら、ループを抜ける．
                                Exit Try
                            End If
                            ' レジスタアドレス
                            bChk = ChkPntRegAddr(lstPntInfo(2))
                            If bChk = False Then
                                '   偽なら、ループを抜ける．
                                Exit Try
                            End If
                            ' レジスタ長
                            bChk = ChkPntRegLen(lstPntInfo(3))
                            If bChk = False Then
                                '   偽なら、ループを抜ける．
                                Exit Try
                            End If
                            '計測種別
                            bChk = ChkPntMeaType(lstPntInfo(4))
                            If bChk = False Then
                                '   偽なら、ループを抜ける．
                                Exit Try
                            End If
                            ' 単位
                            bChk = ChkPntUnit(lstPntInfo(5))
                            If bChk = False Then
                                '   偽なら、ループを抜ける．
                                Exit Try
                            End If
                            ' 乗数
                            bChk = ChkPntMultiplier(lstPntInfo(6))
                            If bChk = False Then
                                '   偽なら、ループを抜ける．
                                Exit Try
                            End If
                            ' 小数点
                            bChk = ChkPntDecimal(lstPntInfo(7))
                            ' After the decimal check, a measure type of exactly "1" adds the
                            ' maximum count check, whose allowed range depends on the register
                            ' length text at index 3.
                            If bChk = False Then
                                '   偽なら、ループを抜ける．
                                Exit Try
                            End If
                            '計測種別が単純カウンタならば
                            If CType(lstPntInfo(4), String).Equals("1") = True Then
                                ' 最大カウント値
                                bChk = ChkPntMaxCnt(lstPntInfo(8), lstPntInfo(3))
                                If bChk = False Then
                                    '   偽なら、ループを抜ける．
                                    Exit Try
                                End If
                            End If

                            '端末のポイント要素内にタグチェック
                            bChk = ChkPointTags(lstTermInfo(2), _
                                                  lstPntInfo(4), _
                                                  lstTermIdList(i), _
                                                  lstPntIdLst(k))
                            If bChk = False Then
                                '   偽なら、ループを抜ける．
                                Exit Try
                            End If

                        Else
                            ' 手入力でなければ
                            '   名称
                            bChk = ChkPntName(lstPntInfo(0))
                            If bChk = False Then
                                '   偽なら、ループを抜ける．
                                Exit Try
                            End If
                            '計測項目id
                            bChk = ChkPntMeaItemId(lstPntInfo(1), CType(lstTermInfo(2), String))
                            If bChk = False Then
                                '   偽なら、ループを抜ける．
                                Exit Try
                            End If
                            '計測項目id単位情報取得
                            Dim lstMeaItmUnit As ArrayList
                            ' The measure item data comes from the shared model information; index
                            ' 5 of the returned list is used as the measurement category both for
                            ' the multiplier/decimal checks and for the required tag set.
                            lstMeaItmUnit = MdlCommon.gClsModelInfo.GetMeasureItem(lstTermInfo(2), lstPntInfo(1))

                            ' 計測項目の計測区分が順送り，単純カウンター（0)ならば
                            If CType(lstMeaItmUnit(5), String).Equals("0") Then
                                ' 乗数
                                bChk = ChkPntMultiplier(lstPntInfo(6))
                                ' Multiplier and decimal places are checked only when the category
                                ' is "0"; for other categories these children may be absent or
                                ' hold any text.
                                If bChk = False Then
                                    '   偽なら、ループを抜ける．
                                    Exit Try
                                End If
                                ' 小数点
                                bChk = ChkPntDecimal(lstPntInfo(7))
                                If bChk = False Then
                                    '   偽なら、ループを抜ける．
                                    Exit Try
                                End If
                            End If
                            '端末のポイント要素内にタグチェック
                            bChk = ChkPointTags(lstTermInfo(2), _
                                                  lstMeaItmUnit(5), _
                                                  lstTermIdList(i), _
                                                  lstPntIdLst(k))
                            If bChk = False Then
                                '   偽なら、ループを抜ける．
                                Exit Try
                            End If
                        End If
                    Next

                    ' Points are totalled across all terminals; for example 60 and 70 points make
                    ' 130, which exceeds the default limit of 124 and fails.
                    iAllPntCnt = iAllPntCnt + lstPntIdLst.Count       ' ＭＸＰＮＴＳカウント
                Next

                ' The total limit is checked only after every terminal has passed, so a
                ' per-terminal failure is reported first.
                If MaxPoints < iAllPntCnt Then
                    '  超えているならループ脱出
                    Exit Try
                End If
            End If
            ' Reached only when nothing above left through Exit Try.
            bRtn = True
        Catch ex As Exception
            bRtn = False
        Finally
        End Try

        Return bRtn
    End Function
    '端末のタグチェック
    Private Function ChkTerminalTags(ByVal strTermId As String) As Boolean
        ' Starts at True and turns False only when a required child is missing or the query
        ' throws.
        Dim bRtn As Boolean = True

        Try
            '端末の子要素タグ名一覧の定義 byElmeName
            Dim strElPath As String
            Dim strChildElmNames As String()
            Dim xmlElmnts As XmlNodeList = Nothing
            Dim strChildElmName As String

            ' The trailing "/" lets each child name be appended to form paths like
            ' //Terminal[@id='3']/Name.
            strElPath = "//Terminal[@id='" & strTermId & "']/"

            '   当初タグリスト定義
            strChildElmNames = New String() {C_TERMINALS_TERMINAL_NAME, _
                                             C_TERMINALS_TERMINAL_SLAVEADDRESS, _
                                             C_TERMINALS_TERMINAL_MODELCODE, _
                                             C_TERMINALS_POINTS
                                            }
            ' Each of the four children must appear at least once under some Terminal with this
            ' id; extra or repeated children are not rejected.
            For Each strChildElmName In strChildElmNames
                '   任意の子要素タグのパスが見つかるか．
                xmlElmnts = m_XmlConfigInfo.SelectNodes(strElPath & strChildElmName)
                If xmlElmnts.Count = 0 Then
                    '   該当の要素が無い場合はエラー
                    bRtn = False
                    Exit Try
                End If
            Next

        Catch ex As Exception
            bRtn = False
        End Try
        Return bRtn
    End Function
    '端末ポイント内のタグチェック
    Private Function ChkPointTags(ByVal strModelCode As String, _
                                  ByVal strCond As String, _
                                  ByVal strTermId As String, _
                                  ByVal strPointId As String) As Boolean
        ' strCond is the measure type for manual terminals or the model's category for others; the
        ' required tag list is chosen from it and the model code.
        Dim bRtn As Boolean = True  '   返却用
        Try
            Dim strElPath As String
            Dim lstChildElmNames As List(Of String)   ' pntグルプ名称一覧
            Dim xmlElmnts As XmlNodeList = Nothing
            Dim strChildElmName As String

            ' Path prefix ending in "/" to which each required child name is appended.
            strElPath = "//Terminal[@id='" & strTermId & "']/Points/Point[@id='" & strPointId & "']/"

            lstChildElmNames = New List(Of String)
            ' 手入力の場合
            If strModelCode.Equals("0000") Then
                ' Manual model "0000": every field except MaximumCountValue is required; Unit and
                ' MeasureItemId are listed because their value checks accept text that a missing
                ' element would also produce.
                lstChildElmNames.AddRange(New String() {C_TERMINALS_POINT_NAME, _
                                                        C_TERMINALS_POINT_MEASUREITEMID, _
                                                        C_TERMINALS_POINT_REGISTERADDRESS, _
                                                        C_TERMINALS_POINT_REGISTERLENGTH, _
                                                        C_TERMINALS_POINT_MEASURETYPE, _
                                                        C_TERMINALS_POINT_UNIT, _
                                                        C_TERMINALS_POINT_MULTIPLIER, _
                                                        C_TERMINALS_POINT_NUMDECIMALPLACE _
                                                        })
                ' 計測区分が単純カウンターならば'    単元チェックの時にしかケース
                If strCond.Equals("1") = True Then
                    ' MaximumCountValue is required only when the measure type is "1", the same
                    ' case in which ChkTerminals validates it.
                    lstChildElmNames.Add(C_TERMINALS_POINT_MAXIMUMCOUNTVALUE) ' 固定追加
                End If
            Else
                ' Model-defined points always need Name and MeasureItemId, which SetPoint always
                ' writes for them.
                lstChildElmNames.AddRange(New String() {C_TERMINALS_POINT_NAME, _
                                                        C_TERMINALS_POINT_MEASUREITEMID})
                ' 計測区分が順送り，単純カウンターならば'    単元チェックの時にしかケース
                If strCond.Equals("0") = True Then
                    ' Category "0" also needs Multiplier and NumDecimalPlace, matching the extra
                    ' value checks ChkTerminals runs in that case.
                    lstChildElmNames.AddRange(New String() {C_TERMINALS_POINT_MULTIPLIER, _
                                                            C_TERMINALS_POINT_NUMDECIMALPLACE})
                End If
            End If

            ' Stops at the first required child with no matching node and reports False.
            For Each strChildElmName In lstChildElmNames
                xmlElmnts = m_XmlConfigInfo.SelectNodes(strElPath & strChildElmName)
                If xmlElmnts.Count = 0 Then
                    '   該当の要素が無い場合はエラー
                    bRtn = False
                    Exit Try
                End If
            Next


        Catch ex As Exception
            bRtn = False
        End Try
        Return bRtn
    End Function
    '通信ポート番号の範囲をチェック
    Private Function ChkCommPortNo(ByVal strCommPortNo As String) As Boolean
        ' Port number must parse as an integer from 1 to 256 inclusive; for example "0" and "257"
        ' fail and the default 1 passes.
        Dim bRtn As Boolean = False

        Try
            Dim bWrk As Boolean
            Dim iWork As Integer = 0

            '   文字列→数値
            bWrk = Int32.TryParse(strCommPortNo, iWork)

            '   数値化が成功したか判断
            If bWrk = True Then
                '   数値比較
                If 1 <= iWork And iWork <= 256 Then
                    bRtn = True
                End If
            End If
        Catch ex As Exception
            bRtn = False
        Finally
        End Try
        Return bRtn
    End Function
    '通信ボーレートの範囲をチェック
    Private Function ChkCommBaudrate(ByVal strCommBaudrate As String) As Boolean
        Dim bRtn As Boolean = False

        Try
            Dim bWrk As Boolean
            Dim iWork As Integer = 0

            '   文字列→数値
            bWrk = Int32.TryParse(strCommBaudrate, iWork)

            '   数値化が成功したか判断
            If bWrk = True Then
                '   数値比較
                Select Case iWork
                    ' Only these five exact rates are accepted; for example "115200" or "19200.0"
                    ' fail, the latter because Int32.TryParse rejects a decimal point.
                    Case 2400, 4800, 9600, 19200, 38400
                        bRtn = True

                End Select
            End If
        Catch ex As Exception
            bRtn = False
        Finally
        End Try
        Return bRtn
    End Function
    '通信ストップビットの範囲をチェック
    Private Function ChkCommStopBit(ByVal strCommStopBit As String) As Boolean
        Dim bRtn As Boolean = False

        Try
            Dim bWrk As Boolean
            Dim iWork As Integer = 0

            '   文字列→数値
            bWrk = Int32.TryParse(strCommStopBit, iWork)

            '   数値化が成功したか判断
            If bWrk = True Then
                '   数値比較
                Select Case iWork
                    ' Stop bit must be exactly 1 or 2 after parsing.
                    Case 1, 2
                        bRtn = True
                End Select
            End If
        Catch ex As Exception
            bRtn = False
        Finally
        End Try
        Return bRtn
    End Function
    '通信パリティの範囲をチェック
    Private Function ChkCommParity(ByVal strCommParity As String) As Boolean
        Dim bRtn As Boolean = False

        Try
            Dim bWrk As Boolean
            Dim iWork As Integer = 0

            '   文字列→数値
            bWrk = Int32.TryParse(strCommParity, iWork)

            '   数値化が成功したか判断
            If bWrk = True Then
                '   数値比較
                Select Case iWork
                    ' Parity must parse to 0, 1 or 2; the default written by
                    ' CreateDefaultConfigInfo is 2.
                    Case 0, 1, 2
                        bRtn = True
                End Select
            End If
        Catch ex As Exception
            bRtn = False
        Finally
        End Try
        Return bRtn
    End Function
    '通信送信後ウェイト時間の範囲をチェック
    Private Function ChkCommSendWait(ByVal strCommSendWait As String) As Boolean
        ' Wait must be between DEF_COMMSENDWAIT (50) and 1000 inclusive, so the default itself is
        ' the smallest allowed value and "49" fails.
        Dim bRtn As Boolean = False

        Try
            Dim bWrk As Boolean
            Dim iWork As Integer = 0

            '   文字列→数値
            bWrk = Int32.TryParse(strCommSendWait, iWork)

            '   数値化が成功したか判断
            If bWrk = True Then
                '   数値比較
                If DEF_COMMSENDWAIT <= iWork And iWork <= 1000 Then     ' ミリ単位で 1000 は  固定
                    bRtn = True
                End If
            End If
        Catch ex As Exception
            bRtn = False
        Finally
        End Try
        Return bRtn
    End Function
    '通信レスポンス受信タイムアウト時間の範囲をチェック
    Private Function ChkCommTimeout(ByVal strCommTimeout As String) As Boolean
        ' Timeout must be between 1 and 60 inclusive.
        Dim bRtn As Boolean = False

        Try
            Dim bWrk As Boolean
            Dim iWork As Integer = 0

            '   文字列→数値
            bWrk = Int32.TryParse(strCommTimeout, iWork)

            '   数値化が成功したか判断
            If bWrk = True Then
                '   数値比較
                If 1 <= iWork And iWork <= 60 Then      '   秒単位で 60 は  固定
                    bRtn = True
                End If
            End If
        Catch ex As Exception
            bRtn = False
        Finally
        End Try
        Return bRtn
    End Function
    '同一端末内処理　変換単位でのリトライの範囲をチェック
    Private Function ChkCommRetry(ByVal strCommRetry As String) As Boolean
        Dim bRtn As Boolean = False

        Try
            Dim bWrk As Boolean
            Dim iWork As Integer = 0

            '   文字列→数値
            bWrk = Int32.TryParse(strCommRetry, iWork)

            '   数値化が成功したか判断
            If bWrk = True Then
                '   数値比較
                Select Case iWork
                    ' Retry must parse to 0 through 3; the default is 1.
                    Case 0, 1, 2, 3
                        bRtn = True
                End Select
            End If
        Catch ex As Exception
            bRtn = False
        Finally
        End Try
        Return bRtn
    End Function

    ''' <summary>
    ''' Passes when no MaxTerminals element exists anywhere in the document; otherwise the value
    ''' read from the first Environments element must parse to 1 through 99.
    ''' </summary>
    Private Function ChkMaxTerminals() As Boolean
        '=========================================================================
        '＜機能＞
        '   MaxTerminalsの範囲チェック
        '＜機能説明＞
        '   MaxTerminalsの範囲チェック
        '＜備考＞
        '   UIから呼ばれる場合がある．
        '=========================================================================

        Dim iWork As Integer = 0
        Dim bRtn As Boolean = False
        Dim bWrk As Boolean
        Dim xmlElmnts As XmlNodeList = Nothing
        Dim strWork As String

        Try
            ' Presence is tested across the whole tree, but the value is read only from
            ' Environments, so an element elsewhere is validated through GetEnvironments and reads
            ' as "".
            xmlElmnts = m_XmlConfigInfo.GetElementsByTagName(C_ENVIRONMENTS_MAXTERMINALS)
            '   要素は存在するか？
            If 0 < xmlElmnts.Count Then
                strWork = GetEnvironments(C_ENVIRONMENTS_MAXTERMINALS)
                ' チェック
                bWrk = Int32.TryParse(strWork, iWork)
                If bWrk = False Then
                    Exit Try
                End If

                ' A parse failure or an exception leaves bRtn False, since the Catch block does
                ' not set it.
                If (1 <= iWork And iWork <= 99) Then
                    bRtn = True
                End If
            Else
                '    Falseなし時は適用されないので無条件にtrue
                bRtn = True
            End If

        Catch ex As Exception
        Finally
        End Try

        Return bRtn
    End Function

    ''' <summary>
    ''' Same scheme as ChkMaxTerminals with an allowed range of 1 to 255 for the total point limit.
    ''' </summary>
    Private Function ChkMaxPoints() As Boolean
        '=========================================================================
        '＜機能＞
        '   MaxPointsの範囲チェック
        '＜機能説明＞
        '   MaxPointsの範囲チェック
        '＜備考＞
        '   UIから呼ばれる場合がある．
        '=========================================================================

        Dim iWork As Integer = 0
        Dim bRtn As Boolean = False
        Dim bWrk As Boolean
        Dim xmlElmnts As XmlNodeList = Nothing
        Dim strWork As String

        Try
            ' Absent element means the default limit applies, so the check passes.
            xmlElmnts = m_XmlConfigInfo.GetElementsByTagName(C_ENVIRONMENTS_MAXPOINTS)
            '   要素は存在するか？
            If 0 < xmlElmnts.Count Then
                strWork = GetEnvironments(C_ENVIRONMENTS_MAXPOINTS)
                ' チェック
                bWrk = Int32.TryParse(strWork, iWork)
                If bWrk = False Then
                    Exit Try
                End If

                ' For example "124" passes and "0" or "256" fail.
                If (1 <= iWork And iWork <= 255) Then
                    bRtn = True
                End If
            Else
                '    Falseなし時は適用されないので無条件にtrue
                bRtn = True
            End If
        Catch ex As Exception
        Finally
        End Try

        Return bRtn
    End Function
    '端末id
    Private Function ChkTermId(ByVal strTermId As String) As Boolean
        ' Used for both terminal and point ids: the text must parse as an Int32 of at least 1,
        ' with no upper bound; "007" passes and is kept as the text "007" elsewhere.
        Dim bRtn As Boolean = False
        Try
            Dim bTryParse As Boolean
            Dim iGetPointId As Integer = 0   ' 取得された端末id

            '   文字列→数値
            bTryParse = Int32.TryParse(strTermId, iGetPointId)

            '   数値化が成功したか判断
            If bTryParse = True Then
                '   数値比較
                If 1 <= iGetPointId Then
                    bRtn = True
                End If
            End If
        Catch ex As Exception
            bRtn = False
        Finally
        End Try

        Return bRtn

    End Function
    '端末名称
    Private Function ChkTermName(ByVal strName As String) As Boolean
        ' Limits the name by byte count in the platform's default encoding, not by characters;
        ' with a two-byte encoding 20 such characters (40 bytes) pass and 21 fail. Null input
        ' throws inside Try and returns False.
        Dim bRtn As Boolean = False
        Try
            If Encoding.Default.GetByteCount(strName) <= 40 Then ' 既定のエンコードでのバイト数
                bRtn = True
            Else

            End If
        Catch ex As Exception
            bRtn = False
        Finally
        End Try
        Return bRtn

    End Function
    ' スレーブアドレス
    Private Function ChkSlaveAddr(ByVal strSlaveAddr As String) As Boolean
        ' Slave address must parse to 1 through 255 inclusive.
        Dim bRtn As Boolean = False
        Try
            Dim bTryParse As Boolean
            Dim iSlaveAddr As Integer = 0   ' 取得されたスレーブアドレス

            '   文字列→数値
            bTryParse = Int32.TryParse(strSlaveAddr, iSlaveAddr)

            '   数値化が成功したか判断
            If bTryParse = True Then
                '   数値比較
                If 1 <= iSlaveAddr And iSlaveAddr <= 255 Then
                    bRtn = True
                End If
            End If
        Catch ex As Exception
            bRtn = False
        Finally
        End Try
        Return bRtn
    End Function

    ' モデルコード
    Private Function ChkModelCode(ByVal strModelCode As String) As Boolean
        ' Accepts exactly four bytes of hexadecimal text that is either "0000" or the first
        ' element of one of the model entries from the shared model information.
        Dim bRtn As Boolean = False

        Try
            Dim lModelCode As Long = 0
            Dim bTryParse As Boolean

            ' The byte-length test comes before parsing, so "FFF" or "0FFFF" fail here even though
            ' they are valid hexadecimal numbers.
            If 4 <> Encoding.Default.GetByteCount(strModelCode) Then
                '   4バイト長でないので抜ける．
                Exit Try
            Else
                '   モデル コードが16進文字列（4バイト長）になっているか．
                bTryParse = Int64.TryParse(strModelCode, Globalization.NumberStyles.HexNumber, Nothing, lModelCode)
                '   モデルコードの範囲は，16進表現で，0..FFFF (10進数の 0..65535)
                If bTryParse = True Then
                    ' Four hexadecimal digits are at most FFFF (65535), which is the upper bound
                    ' checked here.
                    If 0 <= lModelCode And lModelCode <= 65535 Then

                        ' "0000" is the manual-entry code and is accepted without looking up the
                        ' model list.
                        If 0 <> String.Compare("0000", strModelCode) Then
                            ' モデルコード一覧の取得
                            Dim lstModelElm As ArrayList
                            ' Each model entry is cast to a String array; element 0 is compared to
                            ' the code, and a different element type throws and returns False.
                            lstModelElm = MdlCommon.gClsModelInfo.GetModels()
                            ' 要素単位でループ
                            For Each aryModel As Object In lstModelElm
                                Dim wrkary() As String
                                wrkary = CType(aryModel, String())
                                ' String.Compare is case-sensitive, so "00ab" does not match an
                                ' entry "00AB" even though both parse to the same number.
                                If 0 = String.Compare(strModelCode, wrkary(0)) Then
                                    bRtn = True
                                    Exit For
                                End If
                            Next
                        Else
                            bRtn = True
                        End If
                    Else
                        'モデルコード範囲外
                        '  範囲外なのでループを抜ける．
                    End If
                Else
                    'モデルコード→数値変換失敗
                    '  変換に失敗なので　ループを抜ける．
                End If

            End If
        Catch ex As Exception
            bRtn = False
        Finally
        End Try
        Return bRtn
    End Function

    'ポイントid
    Private Function ChkPntId(ByVal strPntId As String) As Boolean
        ' Point ids follow the same rule as terminal ids: an integer of at least 1.
        Dim bRtn As Boolean = False
        Try
            bRtn = ChkTermId(strPntId)
        Catch ex As Exception
            bRtn = False
        Finally
        End Try

        Return bRtn

    End Function

    'ポイント名称
    Private Function ChkPntName(ByVal strName As String) As Boolean

        ' 端末名称と同一
        Dim bRtn As Boolean = False
        ' Point names follow the same 40-byte limit as terminal names.
        Try
            bRtn = ChkTermName(strName)
        Catch ex As Exception
            bRtn = False
        Finally
        End Try
        Return bRtn
    End Function

    ''' <summary>
    ''' The id must parse to an integer of at least 1 and its text must equal one of the ids listed
    ''' for the model code; for example "01" parses to 1 but does not equal "1".
    ''' </summary>
    Private Function ChkPntMeaItemId(ByVal strMeaItemId As String, ByVal strModelCode As String) As Boolean
        Dim bRtn As Boolean = False

        Try
            Dim bNumChk As Boolean
            Dim iPntMeaItemId As Integer = 0

            '   文字列→数値
            bNumChk = Int32.TryParse(strMeaItemId, iPntMeaItemId)

            '   数値化が成功したか判断
            If bNumChk = True Then
                '   数値比較
                If 1 <= iPntMeaItemId Then
                    Dim lstMeaItemId As ArrayList
                    ' モデルコードから　計測項目ID一覧を取得する
                    lstMeaItemId = MdlCommon.gClsModelInfo.GetMeasureItemIdList(strModelCode)
                    ' 要素単位でループ
                    For Each ElmId As Object In lstMeaItemId
                        ' The loop continues after a match without clearing bRtn, so one match
                        ' anywhere in the list is enough.
                        Dim strGetId As String = CType(ElmId, String)
                        If strGetId.Equals(strMeaItemId) Then
                            bRtn = True
                        End If
                    Next

                End If
            End If
        Catch ex As Exception
            bRtn = False
        Finally
        End Try
        Return bRtn
    End Function

    ''' <summary>
    ''' Register address must parse to 0 through 65535 inclusive, so 0 is allowed here, unlike the
    ''' ids.
    ''' </summary>
    Private Function ChkPntRegAddr(ByVal strRegAddr As String) As Boolean
        Dim bRtn As Boolean = False
        Try
            Dim bNumChk As Boolean
            Dim iPntRegSddr As Integer = 0

            '   文字列→数値
            bNumChk = Int32.TryParse(strRegAddr, iPntRegSddr)

            '   数値化が成功したか判断
            If bNumChk = True Then
                '   数値比較
                If 0 <= iPntRegSddr And iPntRegSddr <= 65535 Then
                    bRtn = True
                End If
            End If
        Catch ex As Exception
            bRtn = False
        Finally
        End Try
        Return bRtn
    End Function

    ''' <summary>
    ''' Register length must be 1 or 2; ChkPntMaxCnt uses the same text to pick its upper bound.
    ''' </summary>
    Private Function ChkPntRegLen(ByVal strRegLen As String) As Boolean
        Dim bRtn As Boolean = False

        Try
            Dim bNumChk As Boolean
            Dim iPntRegLen As Integer = 0

            '   文字列→数値
            bNumChk = Int32.TryParse(strRegLen, iPntRegLen)

            '   数値化が成功したか判断
            If bNumChk = True Then
                '   数値比較
                Select Case iPntRegLen
                    Case 1, 2

                        bRtn = True
                    Case Else

                End Select
            End If
        Catch ex As Exception
            bRtn = False
        Finally
        End Try
        Return bRtn
    End Function

    ''' <summary>
    ''' Measure type must be 0 or 1; "1" additionally requires and validates MaximumCountValue for
    ''' manual points.
    ''' </summary>
    Private Function ChkPntMeaType(ByVal strMeaType As String) As Boolean
        Dim bRtn As Boolean = False

        Try
            Dim bNumChk As Boolean
            Dim iPntMeaType As Integer = 0

            '   文字列→数値
            bNumChk = Int32.TryParse(strMeaType, iPntMeaType)

            '   数値化が成功したか判断
            If bNumChk = True Then
                '   数値比較
                Select Case iPntMeaType
                    Case 0, 1

                        bRtn = True
                    Case Else

                End Select
            End If
        Catch ex As Exception
            bRtn = False
        Finally
        End Try
        Return bRtn

    End Function

    ''' <summary>
    ''' Unit is limited to 10 bytes in the default encoding; an empty unit passes, so a missing Unit
    ''' element is caught only by ChkPointTags.
    ''' </summary>
    Private Function ChkPntUnit(ByVal strUnit As String) As Boolean
        Dim bRtn As Boolean = False
        Try
            If Encoding.Default.GetByteCount(strUnit) <= 10 Then ' 既定のエンコードでのバイト数
                bRtn = True
            Else

            End If
        Catch ex As Exception
            bRtn = False
        Finally
        End Try
        Return bRtn

    End Function

    Private Function ChkPntMultiplier(ByVal strMultiplier As String) As Boolean
        Dim bRtn As Boolean = False
        Dim bWrk As Boolean
        ' Decimal.TryParse follows the current culture, so the decimal separator accepted depends
        ' on the system settings.
        Dim fWork As Decimal = 0

        ' The multiplier must lie between 0.0000001 and 1000000 inclusive; for example "0.5"
        ' passes, "0" and "-1" fail.
        Try
            '   文字列→数値
            bWrk = [Decimal].TryParse(strMultiplier, fWork)


            '   数値化が成功したか判断
            If bWrk = True Then
                '   数値比較
                If 0.0000001 <= fWork And fWork <= 1000000 Then
                    bRtn = True
                End If
            End If
        Catch ex As Exception
            bRtn = False
        Finally
        End Try
        Return bRtn
    End Function

    ''' <summary>
    ''' Decimal places must parse to 0 through 14 inclusive.
    ''' </summary>
    Private Function ChkPntDecimal(ByVal strDecimal As String) As Boolean
        Dim bRtn As Boolean = False
        Dim bWrk As Boolean
        Dim iWork As Integer = 0

        Try
            bWrk = Int32.TryParse(strDecimal, iWork)

            '   数値化が成功したか判断
            If bWrk = True Then
                '   数値比較
                If 0 <= iWork And iWork <= 14 Then
                    bRtn = True
                End If
            End If
        Catch ex As Exception
            bRtn = False
        Finally
        End Try
        Return bRtn
    End Function

    Private Function ChkPntMaxCnt(ByVal strMaxCnt As String, _
                                  ByVal strRegLen As String) As Boolean
        Dim bRtn As Boolean = False
        Dim bWrk As Boolean
        Dim lWork As Long = 0

        ' Parsed as Int64 so values above Int32 range fail the comparison instead of the parse;
        ' register length "1" allows 1 to 32767 (Int16 maximum) and any other length allows 1 to
        ' 2147483647 (Int32 maximum), for example 40000 fails with length "1" but passes with "2".
        Try
            '   文字列→数値
            bWrk = Int64.TryParse(strMaxCnt, lWork)
            '   数値化が成功したか判断
            If bWrk = True Then
                ' 端末のレジスタ長で判断
                If CType(strRegLen, String).Equals("1") = True Then
                    '   数値比較
                    If 1 <= lWork And lWork <= 32767 Then
                        bRtn = True
                    End If
                Else
                    '   数値比較
                    If 1 <= lWork And lWork <= 2147483647 Then
                        bRtn = True
                    End If
                End If
            End If
        Catch ex As Exception
            bRtn = False
        Finally
        End Try
        Return bRtn
    End Function

#End Region

    '--------------------------------------------------------------------------

#Region "get処理"

    ''' <summary>
    ''' Collects the id attribute of every child named strAttribute under the first node found: type
    ''' 0 finds it by tag name, any other type treats strElementPath as XPath. Returns an empty list
    ''' on no match or on any exception.
    ''' </summary>
    Private Function GetIdList(ByVal strElementPath As String, _
                                  ByVal strAttribute As String, _
                                  ByVal iType As Integer) As ArrayList

        'タグパスを使用して直接アクセスでき
        '取得対象の要素が一階層以下の場合かつ一定の長さ
        '情報生成のコスト、アクセス頻度、保守性
        'を念頭に参照を行う

        Dim lstRtn As New ArrayList
        lstRtn.Clear()

        Try
            Dim xmlElmnts As XmlNodeList = Nothing

            ' Both lookups are evaluated against the whole document, and only Item(0) is used, so
            ' with several matches only the first is searched.
            If 0 = iType Then
                xmlElmnts = m_XmlConfigInfo.GetElementsByTagName(strElementPath)
            Else
                xmlElmnts = m_XmlConfigInfo.SelectNodes(strElementPath)
            End If

            '   要素は存在するか？
            If 0 < xmlElmnts.Count Then
                '   存在するなら、最初の存在する要素を取得
                Dim xmlElChild As XmlElement = xmlElmnts.Item(0)
                Dim strWork As String

                '   子要素以下に探索 する子タグの番地を特定する

                ' 子要素のリストを獲得
                Dim xmlChildList As XmlNodeList = Nothing
                ' ChildNodes includes comments and text nodes; their names never equal an element
                ' name, so they are skipped by the comparison.
                xmlChildList = xmlElChild.ChildNodes
                For i As Integer = 0 To xmlChildList.Count - 1
                    Dim bFchk As Boolean = False
                    ' 名前を取得
                    strWork = xmlChildList.Item(i).Name
                    ' 欲しい名前なら
                    If 0 = String.Compare(strAttribute, strWork) Then
                        '   属性の番地を特定
                        For k As Integer = 0 To xmlChildList.Item(i).Attributes.Count - 1
                            Dim strAttrbName As String = ""
                            '   属性名を取得
                            strAttrbName = xmlChildList.Item(i).Attributes(k).Name
                            '   必要な要素の属性なら
                            If 0 = String.Compare(C_ID, strAttrbName) Then
                                lstRtn.Add(xmlChildList.Item(i).Attributes(k).Value)
                                bFchk = True
                                Exit For
                            End If
                        Next
                        ' A matching child without an id attribute still adds "" so the list
                        ' length equals the number of matching children.
                        If bFchk = False Then
                            ' 異常
                            lstRtn.Add("")
                        End If
                    End If
                Next
            Else
                '  なし
            End If
        Catch ex As Exception
            ' A failure part-way clears what was collected, so callers see either a complete list
            ' or an empty one.
            lstRtn.Clear()
        Finally
        End Try

        Return lstRtn
    End Function


    ''' <summary>
    ''' Returns the InnerText of the first child named strElement under the first node found by tag
    ''' name (type 0) or XPath (other types); "" when the node, the child or the lookup fails.
    ''' </summary>
    Private Function GetAttribute(ByVal strElementPath As String, _
                                  ByVal strElement As String, _
                                  ByVal iType As Integer _
                                  ) As String
        Dim strRtn As String = ""

        Try
            Dim xmlElmnts As XmlNodeList = Nothing
            Dim xmlChildList As XmlNodeList = Nothing

            ' 一階層目の要素に含まれる構成する数を反映しないリストになっているので、情報ツリーを作る．
            If 0 = iType Then
                ' GetElementsByTagName matches only the exact tag name, so the paths passed with
                ' type 0 are plain element names such as "CommSettings".
                xmlElmnts = m_XmlConfigInfo.GetElementsByTagName(strElementPath)
            Else
                xmlElmnts = m_XmlConfigInfo.SelectNodes(strElementPath)
            End If

            '   要素は存在するか？
            If 0 < xmlElmnts.Count Then
                '   存在するなら、最初の存在する要素を取得
                Dim xmlElChild As XmlElement = xmlElmnts.Item(0)
                Dim strWork As String

                '   子要素以下に探索 する子タグの番地を特定する

                ' 子要素のリストを獲得
                xmlChildList = xmlElChild.ChildNodes
                For i As Integer = 0 To xmlChildList.Count - 1
                    ' 名前を取得
                    strWork = xmlChildList.Item(i).Name
                    ' 欲しい名前なら
                    If 0 = String.Compare(strWork, strElement) Then
                        ' InnerText concatenates all descendant text, and the first child with the
                        ' name wins when several exist.
                        strRtn = xmlChildList.Item(i).InnerText
                        Exit For
                    End If
                Next
            Else
                '  なし
            End If

        Catch ex As Exception
            strRtn = ""
        Finally
        End Try

        Return strRtn
    End Function

#End Region

#Region "set処理"

    ''' <summary>
    ''' Replaces the text of the first child named strElement under the first node found; it never
    ''' creates elements, and it returns True even when the node or child does not exist, failing
    ''' only on an exception.
    ''' </summary>
    Private Function SetAttribute(ByVal strElementPath As String, _
                                  ByVal strElement As String, _
                                  ByVal strAttribute As String, _
                                  ByVal iType As Integer _
                                  ) As Boolean
        Dim bRtn As Boolean = False

        Try
            Dim xmlElmnts As XmlNodeList = Nothing
            Dim xmlChildList As XmlNodeList = Nothing

            ' 一階層目の要素に含まれる構成する数を反映しないリストになっているので、情報ツリーを作る．
            If 0 = iType Then
                xmlElmnts = m_XmlConfigInfo.GetElementsByTagName(strElementPath)
            Else
                xmlElmnts = m_XmlConfigInfo.SelectNodes(strElementPath)
            End If

            '   要素は存在するか？
            If 0 < xmlElmnts.Count Then
                '   存在するなら、最初の存在する要素を取得
                Dim xmlElChild As XmlElement = xmlElmnts.Item(0)
                Dim strWork As String

                '   子要素以下に探索 する子タグの番地を特定する

                ' 子要素のリストを獲得
                xmlChildList = xmlElChild.ChildNodes
                For i As Integer = 0 To xmlChildList.Count - 1
                    ' 名前を取得
                    strWork = xmlChildList.Item(i).Name
                    ' 欲しい名前なら
                    If 0 = String.Compare(strWork, strElement) Then
                        ' Setting InnerText replaces the child's content with a single text node
                        ' and escapes markup characters, so values set here need no escaping,
                        ' unlike the markup built by SetTerminal and SetPoint.
                        xmlChildList.Item(i).InnerText = strAttribute
                        Exit For
                    End If
                Next
            Else
                '   なし
            End If

            ' True means no exception occurred, not that a value was written.
            bRtn = True
        Catch ex As Exception
            bRtn = False
        Finally
        End Try

        Return bRtn
    End Function

    ''' <summary>
    ''' Removes the first child named strElement whose id attribute equals strAttribute from the
    ''' first node found by tag name or XPath; returns True also when nothing matched.
    ''' </summary>
    Private Function DeleteElement(ByVal strElementPath As String, _
                                  ByVal strElement As String, _
                                  ByVal strAttribute As String, _
                                  ByVal iType As Integer _
                                  ) As Boolean
        Dim bRtn As Boolean = False

        Try
            Dim xmlElmnts As XmlNodeList = Nothing

            ' 一階層目の要素に含まれる構成する数を反映しないリストになっているので、情報ツリーを作る．
            If 0 = iType Then
                xmlElmnts = m_XmlConfigInfo.GetElementsByTagName(strElementPath)
            Else
                xmlElmnts = m_XmlConfigInfo.SelectNodes(strElementPath)
            End If

            '   要素は存在するか？
            If 0 < xmlElmnts.Count Then
                '   存在するなら、最初の存在する要素を取得
                Dim xmlElChild As XmlElement = xmlElmnts.Item(0)
                Dim strWork As String
                Dim xmlChildList As XmlNodeList = Nothing

                Dim bFlag As Boolean = False

                '   子要素以下に探索 する子タグの番地を特定する

                ' 子要素のリストを獲得
                xmlChildList = xmlElChild.ChildNodes
                For i As Integer = 0 To xmlChildList.Count - 1
                    ' 名前を取得
                    strWork = xmlChildList.Item(i).Name
                    ' 欲しい名前なら
                    If 0 = String.Compare(strElement, strWork) Then
                        '   属性の番地を特定
                        For k As Integer = 0 To xmlChildList.Item(i).Attributes.Count - 1
                            Dim strAttrbName As String = ""
                            '   属性名を取得
                            strAttrbName = xmlChildList.Item(i).Attributes(k).Name
                            '   必要な要素の属性なら
                            If 0 = String.Compare(C_ID, strAttrbName) Then
                                If 0 = String.Compare(strAttribute, xmlChildList.Item(i).Attributes(k).Value) Then
                                    ' The removal is done on the same first node whose children
                                    ' are being scanned, so only direct children are affected.
                                    xmlElmnts.Item(0).RemoveChild(xmlChildList.Item(i))

                                    bFlag = True
                                    Exit For
                                End If
                            End If
                        Next
                    End If

                    ' Leaving both loops right after the removal keeps the index from running over
                    ' the live ChildNodes list, which has just become one element shorter.
                    If True = bFlag Then Exit For
                Next
            Else
                '   なし
            End If

            bRtn = True
        Catch ex As Exception
            bRtn = False
        Finally
        End Try
        Return bRtn
    End Function

    ' 定義されている端末idと一致するか？
    Private Function ChkTerminalIdList(ByVal strId As String) As Boolean
        ' True when the id exactly equals, by ordinal string comparison, one of the Terminal ids;
        ' "3" and "03" are different ids here.
        Dim bRtn As Boolean = False

        Try
            ' 端末idの一覧を取得する
            Dim lstTermIdList As ArrayList = GetTerminalIdList()
            ' 端末id単位のループ
            For i As Integer = 0 To lstTermIdList.Count - 1
                ' 比較処理
                If strId.Equals(CType(lstTermIdList(i), String)) = True Then
                    ' Exit Try ends the search at the first match and skips the rest of the list.
                    bRtn = True
                    Exit Try
                End If
            Next

        Catch ex As Exception
            bRtn = False
        Finally
        End Try
        Return bRtn

    End Function

    ''' <summary>
    ''' Same exact-match test against the point ids of one terminal; an unknown terminal gives an
    ''' empty list and therefore False.
    ''' </summary>
    Private Function ChkPointIdList(ByVal strTermId As String, ByVal strPntId As String) As Boolean
        Dim bRtn As Boolean = False

        Try
            Dim lstPointIdList As ArrayList = GetPointIdList(strTermId)
            ' ポイントid単位のループ
            For i As Integer = 0 To lstPointIdList.Count - 1
                ' 比較処理
                If strPntId.Equals(CType(lstPointIdList(i), String)) = True Then
                    bRtn = True
                    Exit Try
                End If
            Next

        Catch ex As Exception
            bRtn = False
        Finally
        End Try
        Return bRtn

    End Function


#End Region

#End Region

#Region "Iクローンできるオブジェクトの定義"

    ''' <summary>
    ''' MemberwiseClone copies the object shell only, so the clone and the original share the same
    ''' XmlDocument; callers reaching this through ICloneable get that shared state.
    ''' </summary>
    Private Function Clone() As Object Implements System.ICloneable.Clone
        Return Me.MemberwiseClone()
    End Function


    ''' <summary>
    ''' Returns an independent copy whose document can be edited without affecting this instance.
    ''' </summary>
    Public Function DeepCopy() As ClsConfigInfo
        Dim objCloneLoc As ClsConfigInfo

        objCloneLoc = Me.Clone()

        ' XmlDocument.Clone copies the whole document tree, replacing the shared reference that
        ' MemberwiseClone left in the copy.
        objCloneLoc.m_XmlConfigInfo = m_XmlConfigInfo.Clone()

        Return objCloneLoc
    End Function

#End Region

End Class
