' Shared definitions and helpers for the rest of the program: result and report enums, folder and
' file name constants, global instances of the strings, config, model and language classes, and
' small file, Explorer, text-measurement, CSV and grid-combo helpers. Most of the logic computes
' relative register addresses for multi-circuit sub units. SetSubInfoFromFile must fill
' gHtModelCodeInfo from gClsConfigInfo before GetRelativeRegisterAddress or
' CalRelativeRegisterAddressSubTop run, because both look up model codes there.
' CalRelativeRegisterAddressForAcquisition reads the prebuilt arRelativeRegInfo list instead of
' scanning the config. GetMeasuredValueForRealTimeMonitor reads garCurrentValue under a lock,
' since that list is shared with whatever fills it.
Option Explicit On 

Imports System.Diagnostics.Process
Module MdlCommon

    ''' <summary>ファイルアクセス処理結果列挙体</summary>
    Public Enum E_FILEACCESS_RESULT
        ''' <summary>処理結果=正常</summary>
        E_NORMAL
        ''' <summary>処理結果=ファイルなし</summary>
        E_NONFILE
        ''' <summary>処理結果=エラー</summary>
        E_ERROR
    End Enum

    ''' <summary>帳票種類列挙体</summary>
    Public Enum E_REPORT_TYPE
        ''' <summary>月報</summary>
        E_MONTHLY
        ''' <summary>日報</summary>
        E_DAILY
        ''' <summary>詳細</summary>
        E_DETAILED
    End Enum

    ''' <summary>帳票 表示単位列挙体</summary>
    Public Enum E_SPAN_UNIT
        ''' <summary>月単位</summary>
        E_MONTH
        ''' <summary>日単位</summary>
        E_DAY
        ''' <summary>時間単位</summary>
        E_TIME
    End Enum

    ''' <summary>リソースタイプ列挙体</summary>
    Public Enum E_STYLE
        E_NONE      '初期値(未選択)
        E_MASTER    '機種：マスター
    End Enum

    ''' <summary>下位フォルダパス定数</summary>
    Public Const C_FOLDER_LANGUAGE As String = "Language"

    ''' <summary>下位フォルダパス定数</summary>
    Public Const C_FOLDER_MODELS As String = "Models"

    ''' <summary>下位フォルダパス定数</summary>
    Public Const C_FOLDER_MASTERDATA As String = "MasterData"

    ''' <summary>下位フォルダパス定数</summary>
    Public Const C_FOLDER_DETAILED As String = "Detailed"

    ''' <summary>下位フォルダパス定数</summary>
    Public Const C_FOLDER_DAYLY As String = "Daily"

    ''' <summary>下位フォルダパス定数</summary>
    Public Const C_FOLDER_MONTHLY As String = "Monthly"

    ''' <summary>下位フォルダパス定数</summary>
    Public Const C_FOLDER_LOGDATA As String = "LogData"
    
    ''' <summary>下位フォルダパス定数</summary>
    Public Const C_FOLDER_1MIN As String = "1MIN"
    
    ''' <summary>下位フォルダパス定数</summary>
    Public Const C_FOLDER_1HOUR As String = "1HOUR"

    ''' <summary>言語設定ファイル定数</summary>
    Public Const C_FNAM_CONFIGINFO As String = "ConfigInfo.xml"

    ''' <summary>言語設定ファイル定数</summary>
    Public Const C_FNAM_LANGUAGE As String = "Language.set"

    ''' <summary>文言ファイル定数</summary>
    Public Const C_FNAM_STRINGS As String = "Strings.dat"

    Public Const C_FNAM_LASTRESULT As String = "LastResult.csv"

    ''' <summary>イメージファイル定数</summary>
    Public Const C_FNAM_SPLASH As String = "Splash.png"


    ''' <summary>タスク周期情報(周期[1M])定数</summary>
    Public Const C_TASKCYC_1MIN As String = "1M"

    ''' <summary>タスク周期情報(周期[1H])定数</summary>
    Public Const C_TASKCYC_1HOUR As String = "1H"

    ''' <summary>データロギング実行ファイル名定数</summary>
    Private Const C_ENAM_DATALOGGING As String = "DataLogging.exe"

    ''' <summary>1分間隔タスク名(DataLogging1M)定数 </summary>
    Public Const C_TSKNAM_1MIN As String = "DataLogging1M"

    ''' <summary>1時間間隔タスク名(DataLogging1H)定数 </summary>
    Public Const C_TSKNAM_1HOUR As String = "DataLogging1H"

    ''' <summary>1分スケジュールオプション定数 </summary>
    Private Const C_TSKSCOPT_1MIN As String = "MINUTE"

    ''' <summary>1時スケジュールオプション定数 </summary>
    Private Const C_TSKSCOPT_1HOUR As String = "HOURLY"

    '2012.12.11 ADD
    Public Const C_LANGAGE_ENG_USA_HEX As String = "0409"
    ''' <summary>
    ''' The same language identifier as C_LANGAGE_ENG_USA_HEX, written in decimal: hex 0409 equals
    ''' 1033.
    ''' </summary>
    Public Const C_LANGAGE_ENG_USA As String = "1033"

    Public Const C_UNITTYPE_SINGLECIRCUIT As String = "" '単一回路機種

    '上位機種 = "0"
    Public Const C_UNITTYPE_MULTICIRCUIT_MAIN As String = "0"

    '下位機種 = "1"
    Public Const C_UNITTYPE_MULTICIRCUIT_SUB As String = "1"

    ''' <summary>
    ''' These globals start as Nothing and must be assigned before the helpers below run. DeleteFile
    ''' uses gClsStrings for its error box, and the address functions dereference gClsConfigInfo and
    ''' gClsModelInfo directly.
    ''' </summary>
    Public gClsStrings As ClsStrings = Nothing
    Public gClsConfigInfo As ClsConfigInfo = Nothing
    Public gClsModelInfo As ClsModelInfo = Nothing
    Public gClsLanguage As ClsLanguage = Nothing

    '読込みデータ存储（画面更新用）
    Public garCurrentValue As SortedList(Of String, ClsMeasuringData)

    '起動している周期[1M] 、[1H] 
    Public gstrTaskCyc As String = ""

    ''Terminal & ModelCode List
    Public gHtModelCodeInfo As New Hashtable

    '回路No(single circuit["A" - "Z"])
    Public ReadOnly C_TBL_CIRCUIT_NUM As String() = {"A", "B", "C", "D", "E", "F", "G", "H", "I", "J", "K", "L", "M", "N", "O", "P", "Q", "R", "S", "T", "U", "V", "W", "X", "Y", "Z"}

    ''' <summary>
    ''' Pad widths for the garCurrentValue key. GetMeasuredValueForRealTimeMonitor right-aligns the
    ''' slave address in 4 characters and the register address in 8. Slave "1" with register "100"
    ''' becomes "   1     100".
    ''' </summary>
    Public Const C_KEY_SLVADDR As Integer = 4
    Public Const C_KEY_REGADDR As Integer = 8
    ''' <summary>
    ''' Terminal IDs are split on this character. The first segment is the model ID matched against
    ''' arRelativeRegInfo and gHtModelCodeInfo. The part after the last separator is parsed as the
    ''' unit's position number.
    ''' </summary>
    Public Const C_TERMINAL_ID_SPLITWORD As Char = "-"

    ''' <summary>
    ''' Upper bound of sub-unit slot keys walked by CalRelativeRegisterAddressForAcquisition. Keys 1
    ''' through 3 are visited in order.
    ''' </summary>
    Public Const C_MULTI_SUB_COUNT As Integer = 3

    Public gdtNextReqAcquisitionTime As DateTime
    ''' <summary>
    ''' Circuit value meaning no circuit letter was given. Both sub-unit address functions map it to
    ''' "A", which is circuit index 0.
    ''' </summary>
    Private Const C_SINGLE_CIRCUIT As String = "-" '単一回路機種

    ''' <summary>
    ''' Circuit-count value that both address calculations treat as a single circuit when summing
    ''' the space taken by earlier sub units.
    ''' </summary>
    Public Const C_CIRCUIT_99 As String = "99"

    'Terminal & ModelCode & CircuitNum & OffsetValue
    Public arRelativeRegInfo As New ArrayList
	Public gblnSetteiEndFlg As Boolean = False

    ''' <summary>上位機種情報(機種コード・構成台数)構造体宣言定数</summary>
    Public Structure S_MAINUNIT_ITEMS
        ''' <summary>機種コード変数</summary>
        Dim strMainModelCode As String
        ''' <summary>占有アドレス数情報変数</summary>
        Public strMainUseAddr As String
    End Structure

    ''' <summary>下位機種情報(ID・機種コード・回路数・占有アドレス数・開始アドレス)構造体宣言定数</summary>
    Public Structure S_SUBUNIT_ITEMS
        ''' <summary>機種ID変数</summary>
        Public strSubModelID As String
        ''' <summary>機種コード変数</summary>
        Public strSubModelCode As String
        ''' <summary>回路数情報変数</summary>
        Public iSubCurcuitNum As Integer
        ''' <summary>占有アドレス数情報変数</summary>
        Public iSubUseAddr As Integer
        ''' <summary>添字変数</summary>
        Public iSubIdx As Integer
        ''' <summary>開始アドレス変数</summary>
        Public iSubStartAddr As Integer
    End Structure

    ''' <summary>機種情報(上位機種有り情報)構造体宣言定数</summary>
    Public Structure S_REGADDR_ITEMS
        ''' <summary>機種ID</summary>
		Public strMainModelID As String
		''' <summary>機種コード</summary>
		Public strMainModelCode As String
        ''' <summary>機種情報(下位機種有り情報)構造体宣言定数</summary>
        Public arSubUnit As SortedList(Of Integer, S_SUBUNIT_ITEMS)
    End Structure

    ''' <summary>ファイル フォルダを開く処理</summary>
    ''' <param name="strFolderName">(I)フォルダパス</param>
    ''' <remarks></remarks>
    Public Sub OpenExplorer(ByVal strFolderName As String)
        ' Failures to launch Explorer are swallowed, so the call returns silently whether or not a
        ' window opened.
        Try
            Dim psi As New ProcessStartInfo
            With psi
                .FileName = strFolderName
                .Verb = "explore"
            End With
            ' Start resolves to Process.Start through the Imports of System.Diagnostics.Process.
            ' The "explore" verb needs the shell, which ProcessStartInfo uses by default here.
            Start(psi)
        Catch ex As Exception
        Finally
        End Try
    End Sub

    ''' <summary>指定されたファイル・フォルダ有無チェック</summary>
    ''' <param name="strFolderName">ファイル・フォルダ名(フルパス指定)</param>
    ''' <returns>true:ファイル存在  　false:ファイル無し</returns>
    ''' <remarks></remarks>
    Public Function CheckExistFile(ByVal strFolderName As String) As Boolean
        ' The search is recursive. A folder holding only empty subfolders counts as having no
        ' files. Any exception, such as a missing folder or denied access, also gives False, so
        ' callers cannot tell empty from unreadable.
        Try
            'ファイル数確認
            Dim fileList As String() = IO.Directory.GetFiles(strFolderName, "*", IO.SearchOption.AllDirectories)

            If fileList.Length = 0 Then
                Return False
            End If

            Return True

        Catch ex As Exception
            'ファイル操作中にエラー発生など
            Return False
        Finally

        End Try
    End Function

    ''' <summary>指定されたファイル・フォルダの当日削除処理</summary>
    ''' <param name="strFolderName">ファイル・フォルダ名(フルパス指定)</param>
    ''' <returns>True：削除成功　/　False：削除失敗</returns>
    ''' <remarks></remarks>
    Public Function DeleteFile(ByVal strFolderName As String) As Boolean

        ' Deletes the whole folder tree, then recreates it empty with its 1MIN and 1HOUR
        ' subfolders. Callers always get the same layout back on success.
        Try
            Dim du As Integer = 0
            ' Each attempt waits 100 ms first. While the folder still exists after a failure, du
            ' counts retries: failures 1 to 3 loop again and the 4th rethrows, so there are at
            ' most four attempts. If the folder is already gone, the first failure is rethrown at
            ' once, reaches the outer handler, and nothing is recreated.
            Do
                Try
                    System.Threading.Thread.Sleep(100)
                    IO.Directory.Delete(strFolderName, True)
                    Exit Do
                Catch ex As Exception
                    'Del失敗かつFolderが存在する場合は3回回リトライ
                    If IO.Directory.Exists(strFolderName) = True Then
                        du = du + 1
                        If du <= 3 Then
                            Continue Do
                        End If
                    End If
                    Throw ex
                End Try
            Loop
            ' The root is created before its children so the 1MIN and 1HOUR paths always have a
            ' parent.
            IO.Directory.CreateDirectory(strFolderName)
            IO.Directory.CreateDirectory(IO.Path.Combine(strFolderName, C_FOLDER_1MIN))
            IO.Directory.CreateDirectory(IO.Path.Combine(strFolderName, C_FOLDER_1HOUR))

            Return True
        Catch ex As Exception
            'ファイル操作中にエラー発生
            MessageBox.Show(ex.Message, _
                            gClsStrings.GetApplicationTitle, _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Error)
            ' The error has already been shown to the user, so callers only need to check the
            ' False result.
            Return False
        Finally


        End Try

    End Function

    '--------------------------------------------------------------------------------------------------
    '名称：SetProcessInfo
    '機能：プロセス起動情報設定
    '引数：(I/O)psi：                    ProcessStartInfo
    '戻値:  なし
    '機能説明: プロセス起動情報設定
    '備考：なし
    '--------------------------------------------------------------------------------------------------
    'Option Strict Onのため、psi実引数を参照渡しに変更
    Private Sub SetProcessInfo(ByRef psi As ProcessStartInfo)

        ' Prepares a start-info for the command interpreter named by the ComSpec environment
        ' variable, with standard output captured and no console window. The caller sets the
        ' arguments and starts the process.
        Dim blnOutput As Boolean = False

        Try
            '起動するファイルのパスを指定する
            psi.FileName = System.Environment.GetEnvironmentVariable("ComSpec")
            '出力を読み取れるようにする
            psi.RedirectStandardInput = False
            psi.RedirectStandardOutput = True
            'ウィンドウを表示しないようにする
            psi.UseShellExecute = False
            psi.CreateNoWindow = True

        Catch ex As Exception
        Finally
        End Try

    End Sub

    ''' <summary>テキストの幅を取得する</summary>
    ''' <param name="ctrl">幅を求めるコントロール</param>
    ''' <param name="text">幅を求めるテキスト</param>
    ''' <returns>コントロールに描画できる幅</returns>
    ''' <remarks>
    ''' Textの長さ = Me.TextWidth(label1, label1.Text)
    ''' </remarks>
    Public Function TextWidth(ByVal ctrl As System.Windows.Forms.Control, _
                                ByVal text As String) As Integer

        'コントロールのGraphicsオブジェクトを取得する
        Dim g As System.Drawing.Graphics = ctrl.CreateGraphics()

        'StringFormatオブジェクトを作成する
        Dim sf As New System.Drawing.StringFormat( _
            System.Drawing.StringFormatFlags.NoWrap Or _
            System.Drawing.StringFormatFlags.NoClip)

        '描画した場合のサイズを計算する
        Dim sz As System.Drawing.SizeF = g.MeasureString(text, ctrl.Font, ctrl.ClientSize.Width, sf)

        'リソースを解放する
        sf.Dispose()
        ' The Graphics and StringFormat are created on every call and must be disposed here, or
        ' each measurement leaks GDI handles.
        g.Dispose()

        ' CType from Single to Integer rounds to nearest, with halves going to the even number,
        ' rather than truncating. 52.5 gives 52 and 53.5 gives 54.
        Return CType(sz.Width, Integer)
    End Function

    ''' <summary>CSVフィールドの整形（RFC4180）：カンマ、引用符、改行を含む値を引用符で囲む</summary>
    ''' <param name="value">セルのテキスト</param>
    ''' <returns>整形後のテキスト</returns>
    Public Function EscapeCsvField(ByVal value As String) As String
        ' The field is quoted only when it holds a comma, double quote, CR or LF, and inner quotes
        ' are doubled. a"b,c becomes "a""b,c", while abc is returned unchanged. value must not be
        ' Nothing, because IndexOfAny is called on it.
        If value.IndexOfAny(New Char() {","c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then
            Return """" & value.Replace("""", """""") & """"
        End If
        Return value
    End Function

    ''' <summary>コンボボックスセルの選択肢（DataSource）から、値が一致する項目の表示名を取得する</summary>
    ''' <param name="cell">対象のセル</param>
    ''' <param name="value">セルの値</param>
    ''' <returns>表示名（選択肢を持つコンボボックスセルでない場合、一致する項目がない場合はNothing）</returns>
    Public Function GetComboDisplay(ByVal cell As DataGridViewCell, ByVal value As Object) As Object

        ' Returns Nothing for cells that are not combo cells or have no DataSource, so callers can
        ' fall back to the raw value.
        Dim cmbCell As DataGridViewComboBoxCell = TryCast(cell, DataGridViewComboBoxCell)
        If cmbCell Is Nothing OrElse cmbCell.DataSource Is Nothing Then
            Return Nothing
        End If

        ' The DataSource must be a DataView; any other source type makes the CType throw. Equals
        ' is type-strict, so an Integer 1 does not match a String "1". The first matching row
        ' wins.
        For Each drvItem As DataRowView In CType(cmbCell.DataSource, DataView)
            If drvItem(cmbCell.ValueMember).Equals(value) Then
                Return drvItem(cmbCell.DisplayMember)
            End If
        Next
        Return Nothing

    End Function

    ''' <summary>
    ''' コンボボックスの編集の確定でセルに表示名が入った場合、選択された項目の値に置き換える
    ''' </summary>
    ''' <param name="dgv">対象のDataGridView</param>
    ''' <param name="e">値が変更されたセル</param>
    ''' <returns>置き換えた場合はTrue</returns>
    Public Function SetComboEditValue(ByVal dgv As DataGridView, ByVal e As DataGridViewCellEventArgs) As Boolean

        ' Every condition must hold before writing. The editing control must be a combo with a
        ' selected value, and the event's cell must be the current cell, since Point(X, Y) is
        ' compared as (column, row). The value must also differ from the selection. The last check
        ' makes the CellValueChanged raised by this write return False the second time, stopping a
        ' loop.
        Dim cmbEdit As DataGridViewComboBoxEditingControl = TryCast(dgv.EditingControl, DataGridViewComboBoxEditingControl)
        If cmbEdit Is Nothing OrElse cmbEdit.SelectedValue Is Nothing _
        OrElse Not dgv.CurrentCellAddress.Equals(New Point(e.ColumnIndex, e.RowIndex)) _
        OrElse cmbEdit.SelectedValue.Equals(dgv.CurrentCell.Value) Then
            Return False
        End If

        dgv.CurrentCell.Value = cmbEdit.SelectedValue
        Return True

    End Function

    ''' <summary>
    ''' Rebuilds the map from terminal ID to model code that the sub-unit address calculations rely
    ''' on. It must run again whenever the terminal configuration changes.
    ''' </summary>
    Public Sub SetSubInfoFromFile()
        Dim arTerminalInfo As ArrayList
        Dim arModelcodeInfo As ArrayList
        Dim strTerminalName As String = ""
        Dim strTermialInfoLine As String

        Try
            'Terminal & ModelCode & CircuitNum & OffsetValue
            'Need to set Terminal & ModelCode for each time 
            gHtModelCodeInfo.Clear()
            'get terminal ID from master data (mst_mg_unit)
            arTerminalInfo = gClsConfigInfo.GetTerminalIdList
            'get terminal ID Info from master data (mst_mg_terminal)
            If arTerminalInfo.Count > 0 Then
                For Each strTermialInfoLine In arTerminalInfo
                    ' Element 2 of the terminal record is the model code. Terminals with an empty
                    ' record are skipped and get no map entry.
                    arModelcodeInfo = gClsConfigInfo.GetTerminal(strTermialInfoLine, "")
                    If arModelcodeInfo.Count > 0 Then
                        ' Hashtable.Add throws on a repeated terminal ID. The empty Catch then
                        ' stops the loop, leaving the map holding only the entries added so far.
                        gHtModelCodeInfo.Add(strTermialInfoLine, CStr(arModelcodeInfo(2)))
                    End If
                Next
            End If

        Catch ex As Exception
        Finally
        End Try

    End Sub

    ''' <summary>相対レジスタアドレス(下位(回路2)の子機先頭の相対レジスタアドレス)の計算</summary>
    ''' <param name="strTerminalIdSub"></param>
    ''' <param name="strModelCodeMain"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CalRelativeRegisterAddressSubTop(ByVal strTerminalIdSub As String, _
                                                    ByVal strModelCodeMain As String) As Integer
        ' Computes where a sub unit's block starts. It sums the space used by every sibling with a
        ' lower position number, then adds the used-address count of the matching main-unit entry.
        Dim iDotIdx As Integer = 0
        Dim strSubCircuitNum As String
        Dim strTerminalNoGet As String = ""
        Dim strMainModeCodeTemp As String = ""
        Dim iSubSumCurcuitNum As Integer = 0
		Dim arCircuitAndOffset As New ArrayList
        Dim arMainInfo As New ArrayList
        Dim strMainUseAddr As String = ""
        Dim strTerminalIdSubTemp As String = ""
        Dim iTerminalNo As Integer
        Dim i As Integer
        Dim m_smi As MdlCommon.S_MAINUNIT_ITEMS
        Dim UseAddrTemp As Integer

        ' UseAddrTemp is only set on the last step, and any failure here is passed on to the
        ' caller. Failures include a non-numeric part after the separator and an unknown model.
        Try

            'Get Circuit Num of sub-unit 
            iDotIdx = strTerminalIdSub.LastIndexOf(C_TERMINAL_ID_SPLITWORD)
            ' Takes the text after the last separator as the position number. For "X-3", iDotIdx
            ' is 1 and strTerminalNoGet is "3".
            strTerminalNoGet = strTerminalIdSub.Remove(0, iDotIdx + 1)
            strTerminalIdSubTemp = strTerminalIdSub
            ' Visits positions 1 to n-1. For position 1 the loop does not run and the sum stays 0.
            For iTerminalNo = 1 To CInt(strTerminalNoGet) - 1
                ' The Mid statement overwrites the digits after the separator in place, turning
                ' "X-3" into "X-1" and then "X-2" to name each earlier sibling.
                Mid(strTerminalIdSubTemp, iDotIdx + 2, CStr(iTerminalNo).Length) = CStr(iTerminalNo)
                strMainModeCodeTemp = gHtModelCodeInfo.Item(strTerminalIdSubTemp)
                arCircuitAndOffset = gClsModelInfo.GetCircuitNumAndOffsetValue(strMainModeCodeTemp)
                strSubCircuitNum = DirectCast(arCircuitAndOffset(0), String)
                If strSubCircuitNum.Equals(CStr(C_CIRCUIT_99)) Then
                    strSubCircuitNum = CStr(1)
                End If
                ' Each earlier sibling adds its circuit count times its per-circuit offset, with
                ' the value 99 counting as 1. Sibling 1 with 2 circuits and offset 10 adds 20;
                ' sibling 2 with 99 and offset 15 adds 15; the sum is 35.
                iSubSumCurcuitNum = iSubSumCurcuitNum + CInt(strSubCircuitNum) * CInt(arCircuitAndOffset(1))
            Next

            '*********************************************************************************************
            'Get Use Addrress  and model Code of mainunit(single unit or 上位 unit) for sub unit selected 
            '*********************************************************************************************
            strMainModeCodeTemp = gHtModelCodeInfo.Item(strTerminalIdSub)
            arMainInfo = gClsModelInfo.GetMainUnitItems(strMainModeCodeTemp)
            For i = 0 To arMainInfo.Count - 1
                m_smi = arMainInfo(i)
                ' The loop does not stop on a match, so if several main-unit entries share the
                ' model code, the last one's address count is used.
                If (m_smi.strMainModelCode.Equals(strModelCodeMain)) Then
                    strMainUseAddr = m_smi.strMainUseAddr
                End If
            Next i
            ' Continuing the example, a main-unit address count of "100" gives 100 + 35 = 135.
            UseAddrTemp = CInt(strMainUseAddr) + iSubSumCurcuitNum

        Catch ex As Exception
            Throw
        End Try

        Return UseAddrTemp
    End Function


    ''' <summary>相対レジスタアドレスの計算</summary>
    ''' <param name="strTerminalName"></param>
    ''' <param name="strModelCode"></param>
    ''' <param name="strCircuitNum"></param>
    ''' <param name="strRegisterAddress"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetRelativeRegisterAddress(ByVal strTerminalName As String, _
                                        ByVal strModelCode As String, _
                                        ByVal strCircuitNum As String, _
                                        ByVal strRegisterAddress As String) As String

        Dim arCircuitAndOffset As ArrayList
        Dim iSubRegAddr As String
        Dim iSubTopRegAddress As Integer = 0
        Dim strUnitType As String = ""

        iSubRegAddr = ""

        'Get sub-unit top relative reg-addr
        iSubTopRegAddress = GetRelativeRegisterAddressSubTop(strTerminalName)
        arCircuitAndOffset = gClsModelInfo.GetCircuitNumAndOffsetValue(strModelCode)

        strUnitType = gClsModelInfo.GetUnitType(strModelCode)

        ' Only sub units are offset. Every other unit type returns the register address unchanged.
        If 0 = String.Compare(strUnitType, C_UNITTYPE_MULTICIRCUIT_SUB) Then
            'select circuit A
            If strCircuitNum.Equals(C_SINGLE_CIRCUIT) Then
                strCircuitNum = C_TBL_CIRCUIT_NUM(0)
            End If
            For i As Integer = 0 To C_TBL_CIRCUIT_NUM.Length - 1
                If C_TBL_CIRCUIT_NUM(i).Equals(strCircuitNum) Then
                    ' The result is top plus offset times circuit index plus the register address.
                    ' With top 135, offset 20, circuit "C" (index 2) and register "5", it gives
                    ' 135 + 40 + 5 = 180. A letter not in A to Z leaves the result empty.
                    iSubRegAddr = CStr(iSubTopRegAddress + CInt(arCircuitAndOffset(1)) * i + CInt(strRegisterAddress))
                End If
            Next

        Else
            iSubRegAddr = strRegisterAddress
        End If

        Return iSubRegAddr
    End Function

    ''' <summary>[移植元関数名]GetSubUnitTopRelativeRegisterAddress。機種ごと(形名)に選択している機種数を元に算出する。</summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetRelativeRegisterAddressSubTop(ByVal strTerminalName As String) As Integer

        Dim arListAllTerminal As ArrayList    '全ターミナルID一覧
        Dim arTerminalInfo As ArrayList       'ターミナル情報

        Dim strUnitType As String = ""
        Dim strModelId As String = ""
        Dim strTerminalId As String = ""
        Dim Divid() As String

        Dim strModelCode As String = ""   '機種コード
        Dim iSubTopRegAddress As Integer  'サブ機器先頭相対レジスタアドレス

        iSubTopRegAddress = 0
        ' Scans every configured terminal and keeps the result of the last sub-unit terminal whose
        ' name (element 0) matches. It returns 0 when none matches.
        arListAllTerminal = gClsConfigInfo.GetTerminalIdList

        If arListAllTerminal.Count > 0 Then

            For Each strTerminalId In arListAllTerminal

                arTerminalInfo = gClsConfigInfo.GetTerminal(strTerminalId, "")

                If arTerminalInfo.Count > 0 Then
                    strUnitType = gClsModelInfo.GetUnitType(CStr(arTerminalInfo(2)))

                    If 0 = String.Compare(strUnitType, C_UNITTYPE_MULTICIRCUIT_SUB) Then
                        If arTerminalInfo(0).Equals(strTerminalName) Then
                            Divid = strTerminalId.Split(C_TERMINAL_ID_SPLITWORD)
                            ' The first segment of the terminal ID is the key used in
                            ' gHtModelCodeInfo. Its model code is passed on as the main model code
                            ' to compare against the main-unit entries.
                            strModelId = Divid(0)
                            strModelCode = gHtModelCodeInfo.Item(strModelId)
                            iSubTopRegAddress = CalRelativeRegisterAddressSubTop(strTerminalId, strModelCode)
                        End If
                    End If
                End If

            Next


        End If

        Return iSubTopRegAddress

    End Function

    ''' <summary> 相対レジスタアドレス計算(データ取得時用) </summary>
    ''' <param name="strUnitType 上位機　=  0 ,下位機 =  1, 単一回路機種 = """>機種種類</param>
    ''' <param name="strTerminalID ">機種指定名称</param>
    ''' <param name="strCircuitNo  ">回路構成番号[0-Z]</param>
    ''' <param name="strRegisterAddress  ">レジスタアドレス(#00000-product manual)</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CalRelativeRegisterAddressForAcquisition(ByVal strUnitType As String, _
                                                ByVal strTerminalID As String, _
                                                ByVal strCircuitNo As String, _
                                                ByVal strRegisterAddress As String) As String
        Dim strRes() As String
        Dim iStartReg As Integer
        Dim i_index As Integer
        Dim tmpUnit As MdlCommon.S_REGADDR_ITEMS
        Dim _smi As MdlCommon.S_SUBUNIT_ITEMS
        Dim iSettedCurcuitNum As Integer
        Dim iStartCurcuitNo As Integer
        Dim CircuitNozimo As Integer
        Dim strResult As String = ""

        Try
            ' Unlike GetRelativeRegisterAddress, this uses the precomputed arRelativeRegInfo,
            ' where each sub slot already carries its own start address and per-circuit address
            ' count.
            If 0 = String.Compare(strUnitType, C_UNITTYPE_MULTICIRCUIT_SUB) Then
                '下位機種の場合
                strRes = strTerminalID.Split(C_TERMINAL_ID_SPLITWORD)
                ' Only the first entry whose main model ID matches the ID's first segment is used;
                ' Exit For follows even if the terminal was not found in its slots.
                For Each tmpUnit In arRelativeRegInfo
                    If (tmpUnit.strMainModelID.Equals(strRes(0))) Then

                        ' 先頭子機(1回路目)の開始アドレス設定
                        iStartReg = 0

                        i_index = 1         '1回路目
                        Do
                            ' Slots are looked up by key 1, 2, 3. A missing key makes IndexOfKey
                            ' return -1, Values(-1) then throws, and the empty Catch returns an
                            ' empty string.
                            iSettedCurcuitNum = tmpUnit.arSubUnit.IndexOfKey(i_index)
                            _smi = (tmpUnit.arSubUnit.Values(iSettedCurcuitNum))

                            ' is single circuit in sub unit
                            ' and cirtuienum of info file is 99 or empty
                            ' circitNum = 1
                            CircuitNozimo = _smi.iSubCurcuitNum

                            If (_smi.iSubCurcuitNum = CInt(C_CIRCUIT_99)) Then
                                CircuitNozimo = 1
                            End If

                            If _smi.strSubModelID.Equals(strTerminalID) Then
                                iStartReg = iStartReg + _smi.iSubStartAddr
                                If strCircuitNo.Equals(C_SINGLE_CIRCUIT) Then
                                    strCircuitNo = C_TBL_CIRCUIT_NUM(0)
                                End If
                                ' Circuit letters map to 1-based numbers: "A" gives 1 and "C"
                                ' gives 3.
                                iStartCurcuitNo = Asc(strCircuitNo) - Asc("A") + 1
                                iStartReg = iStartReg + _smi.iSubUseAddr * (iStartCurcuitNo - 1)
                                ' Worked case: slot 1 uses 10 addresses per circuit with 2
                                ' circuits, adding 20. Slot 2 is the target, with start address
                                ' 100 and circuit "B", adding 100 + 10. Register "7" brings the
                                ' total to 20 + 110 + 7 = 137.
                                iStartReg = iStartReg + Integer.Parse(strRegisterAddress)
                                strResult = iStartReg.ToString()
                                Exit Do
                            Else
                                ' Slots before the target add their full footprint, per-circuit
                                ' addresses times circuit count, with 99 treated as one circuit.
                                iStartReg = iStartReg + _smi.iSubUseAddr * CircuitNozimo
                            End If

                            i_index = i_index + 1
                        Loop Until i_index > C_MULTI_SUB_COUNT
                        Exit For

                    End If
                Next tmpUnit
            Else
                ' Main and single-circuit units need no offset, so the register address passes
                ' through unchanged.
                strResult = strRegisterAddress
            End If

        Catch ex As Exception
        End Try

        ' Any failure inside the Try, such as a non-numeric register or an unmatched slot, yields
        ' an empty string instead of an exception.
        Return strResult
    End Function

    ''' <summary> 測定値取得 </summary>
    ''' <param name="strSlaveAddr"></param>
    ''' <param name="strRegAddr"></param>
    ''' <param name="strMeasureValue"></param>
    ''' <param name="strDTime"></param>
    ''' <param name="decMultiplier"></param>
    ''' <param name="intNumDecimalPlace"></param>
    ''' <returns></returns>
    ''' <remarks>現在値として設定されている測定値を取得する。</remarks>
    Public Function GetMeasuredValueForRealTimeMonitor(ByVal strSlaveAddr As String, _
                                         ByVal strRegAddr As String, _
                                         ByRef strMeasureValue As String, _
                                         ByRef strDTime As String, _
                                         ByRef decMultiplier As Decimal, _
                                         ByRef intNumDecimalPlace As Integer) As Boolean
        Dim blnDataFound As Boolean = False
        Dim iIdx As Integer = -1
        Dim strKeyWK As String = ""

        'Initial output parameters
        strMeasureValue = ""
        ' The output strings are reset so a miss leaves them empty. intNumDecimalPlace is not
        ' reset and keeps the caller's value on a miss.
        strDTime = ""

        Try
            ' The key format must match the one used when garCurrentValue was filled, so the
            ' padding widths here and there must agree.
            strKeyWK = strSlaveAddr.PadLeft(C_KEY_SLVADDR) & strRegAddr.PadLeft(C_KEY_REGADDR)
            ' The lock keeps the lookup and the reads below consistent with other code that locks
            ' the same list. If the list is Nothing, SyncLock throws, and the catch returns False.
            SyncLock garCurrentValue
                iIdx = garCurrentValue.IndexOfKey(strKeyWK)
                If 0 <= iIdx Then
                    With garCurrentValue.Values(iIdx)
                        ' An empty measured value means no reading was stored, so the
                        ' communication result is returned in its place for display.
                        If .Value.Equals("") Then
                            strMeasureValue = .ComResult
                        Else
                            strMeasureValue = .Value
                        End If

                        strDTime = .AcquisitionDate
                        intNumDecimalPlace = .NumDecimalPlace

                        blnDataFound = True
                    End With
                End If
            End SyncLock


        Catch ex As Exception
        End Try

        Return blnDataFound
    End Function




End Module
