' Lets the user edit measurement points in a grid with one row per possible point and write the
' changes back to the configuration. Load builds MaxPoints blank rows and reads each terminal's
' points into two parallel lists of string arrays: a firstMeasureInfoList snapshot and an
' editMeasureInfoList working copy. It then fills the combo choices and shows the working copy.
' Edit and combo events keep the current row's working array in step with its cells, and
' termTypeRegist decides per row whether fields come from model data or are typed freely.
' Registering validates, empties an existing LogData folder with the data-request thread stopped,
' writes rows that differ from the snapshot and saves ConfigInfo.xml.
Imports System.IO

''' <summary>
''' Row index i is shared by the grid row, both info lists, termTypeRegist and measNoHashTable, and
''' always stands for point ID i+1. Rows are never removed, because deletion only blanks them, so
''' this mapping holds for the form's whole life.
''' </summary>
Public Class FrmMeasurePoint

#Region "定義"

#Region "列名列挙型"
    ''' <summary>
    ''' 列名列挙型
    ''' </summary>
    ''' <remarks></remarks>
    Private Enum ColumnNo
        ''' <summary>
        ''' Each value is both a grid column index and an index into a row's string array. Loops run
        ''' 0 To registers, so every row array has 11 elements and the grid is expected to have its
        ''' columns in this order.
        ''' </summary>
        measurePointName = 0
        terminalName = 1
        circuitNum = 2
        measureItem = 3
        unit = 4
        multiplier = 5
        decimalPlace = 6
        measureType = 7
        maxConutValue = 8
        registerAddress = 9
        registers = 10
        ''' <summary>
        ''' NON lies past the last column and marks "no tracked column" in inputColumnNo. The
        ''' KeyPress and SelectedIndexChanged handlers then do nothing.
        ''' </summary>
        NON = 11
    End Enum
#End Region

#Region "定数"
    '2バイトレジスタのみでの最大カウント値
    Private Const maxCountFor2ByteReg As String = "32767"

    '単位は有効桁数7桁(エミュ側無効桁を含めない)
    Private Const UNIT_FORMAT As String = "0.#######"

    ''' <summary>
    ''' "-" is written when a stored point has an empty circuit field and when a terminal's unit
    ''' type gives a single choice. "A" is the only choice for unit type "0".
    ''' </summary>
    Private Const C_SINGLE_CIRCUIT As String = "-"      '単回路
    Private Const C_MULTI_CIRCUIT_MAIN As String = "A" '多回路主
#End Region '定数

#End Region '定義

#Region "変数"
    ''' <summary>表示項目ID</summary>
    ''' <remarks></remarks>
    Private clmHeaderIDList As String() = New String() {"ID0902001", "ID0902002", "ID0902019", _
                              "ID0902003", "ID0902004", "ID0902005", _
                              "ID0902006", "ID0902007", "ID0902008", _
                              "ID0902009", "ID0902010"}

    ''' <summary>表示項目列幅リスト</summary>
    ''' <remarks></remarks>
    Private clmWidthTbl As Integer() = New Integer() {20, 20, 1, 20, 5, 9, 2, 0, 10, 5, 0}

    ''' <summary>列設定用文字リスト</summary>
    ''' <remarks></remarks>
    Private clmCharTbl As String() = New String() {"Ｗ", "Ｗ", "W", "Ｗ", "Ｗ", "9", "9", "0", "9", "9", "0"}

    ''' <summary>入力可能列</summary>
    ''' <remarks></remarks>
    Private inputColumnNo As Integer = ColumnNo.NON

    ''' <summary>計測点数の上限数</summary>
    ''' <remarks></remarks>
    Private maxPointNum As Integer = gClsConfigInfo.MaxPoints - 1

    ''' <summary>計測点：端末の型式が登録済みか</summary>
    ''' <remarks></remarks>
    Private termTypeRegist As Boolean() = New Boolean(maxPointNum) {}

    ''' <summary>計測点：端末の型式照会 端末名⇒端末ID</summary>
    ''' <remarks></remarks>
    Private termHashTable As New Hashtable

    ''' <summary>計測点：端末の型式照会 端末名⇒端末型式コード</summary>
    ''' <remarks></remarks>
    Private codeHashTable As New Hashtable

    ''' <summary>計測点：端末型式計測番号ハッシュテーブル</summary>
    ''' <remarks></remarks>
    Private measNoHashTable As Hashtable() = New Hashtable(maxPointNum) {}

    ''' <summary>画面初期表示時の計測点情報</summary>
    ''' <remarks></remarks>
    Private firstMeasureInfoList As New ArrayList

    ''' <summary>画面内の計測点情報</summary>
    ''' <remarks></remarks>
    Private editMeasureInfoList As New ArrayList

#End Region '変数

#Region "Form Load"
    ''' <summary>
    ''' Shown only while Load runs; the Finally block of Load closes it and sets it back to Nothing.
    ''' </summary>
    Private mfrmPointLoading As FrmDspPointInit

    ''' <summary>型式コード別コンボボックス情報のキャッシュ</summary>
    ''' <remarks></remarks>
    Private mCacheCombo As New Hashtable

    ''' <summary>
    ''' Form Load
    ''' </summary>
    ''' <param name="sender">System.Object型：イベント発生元</param>
    ''' <param name="e">System.EventArgs型：イベント データを格納することをめたイベント引数</param>
    ''' <remarks></remarks>
    Private Sub FrmMeasurePoint_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Every step below runs on the UI thread. The loading form is therefore shown and painted
        ' first, because the grid work can take a while for MaxPoints rows.
        Try
            'ローディングを作成する
            mfrmPointLoading = New FrmDspPointInit
            ' Owner keeps the loading form above this one. DoEvents lets it paint its marquee
            ' before the blocking work starts.
            mfrmPointLoading.Owner = Me
            mfrmPointLoading.prgBarStatus.Style = ProgressBarStyle.Marquee
            mfrmPointLoading.Show()
            Application.DoEvents()

            ' Captions come from the string table by ID, so the same form serves every language
            ' the table holds.
            Me.Text = gClsStrings.GetStrings("ID0901001")
            ExportCSVBtn.Text = gClsStrings.GetStrings("ID0901003")
            RegisterBtn.Text = gClsStrings.GetStrings("ID0901002")
            CloseBtn.Text = gClsStrings.GetStrings("ID0001001")

            '表示項目ID設定
            Dim iLoopCnt As Integer
            Dim strHeaderID As String

            ' The typed columns make the grid parse edits to these types. UNIT_FORMAT on the
            ' Double multiplier column shows up to 7 decimals, for example 1.50 as "1.5" and
            ' 0.00000012 as "0.0000001".
            MeasurePointDataGrid.Columns(ColumnNo.measurePointName).ValueType = GetType(String)
            MeasurePointDataGrid.Columns(ColumnNo.unit).ValueType = GetType(String)
            MeasurePointDataGrid.Columns(ColumnNo.multiplier).ValueType = GetType(Double)
            MeasurePointDataGrid.Columns(ColumnNo.multiplier).DefaultCellStyle.Format = UNIT_FORMAT
            MeasurePointDataGrid.Columns(ColumnNo.decimalPlace).ValueType = GetType(Integer)
            MeasurePointDataGrid.Columns(ColumnNo.maxConutValue).ValueType = GetType(Long)
            MeasurePointDataGrid.Columns(ColumnNo.registerAddress).ValueType = GetType(Integer)
            MeasurePointDataGrid.Columns(ColumnNo.circuitNum).ValueType = GetType(String)

            ' clmHeaderIDList is read in column order, so its third ID (ID0902019) titles the
            ' circuit column, which sits at index 2.
            For iLoopCnt = 0 To ColumnNo.registers
                strHeaderID = clmHeaderIDList(iLoopCnt)
                MeasurePointDataGrid.Columns(iLoopCnt).HeaderText = gClsStrings.GetStrings(strHeaderID)
            Next

            '計測点リストのクリア
            MeasurePointDataGrid.Rows.Clear()

            '行データの作成
            Dim iPointCnt As Integer
            Dim iColumnCnt As Integer
            ' Each row gets its own empty measure-number map and a false flag. The header shows
            ' the 1-based point number. Every cell is seeded with an empty string so that later
            ' Value.ToString() calls never meet Nothing.
            For iPointCnt = 0 To maxPointNum
                measNoHashTable(iPointCnt) = New Hashtable
                termTypeRegist(iPointCnt) = False
                MeasurePointDataGrid.Rows.Add()
                ' ClsExRowHeaderCell replaces the default header cell before its value is set, so
                ' the number goes into the custom cell.
                MeasurePointDataGrid.Rows(iPointCnt).HeaderCell = New ClsExRowHeaderCell
                MeasurePointDataGrid.Rows(iPointCnt).HeaderCell.Value = (iPointCnt + 1).ToString

                For iColumnCnt = 0 To ColumnNo.registers
                    MeasurePointDataGrid(iColumnCnt, iPointCnt).Value = String.Empty
                Next
            Next

            '計測点情報
            Make_MeasurePointList()

            '計測点情報のコンボボックス情報をセットする
            Set_MeasurePointList_Combo()

            '計測点情報表示
            Disp_MeasurePointList()

            '回路番号列の設定
            Set_circuitNumList_Combo()

            '列幅をセル、見出しのサイズに合わせる
            MeasurePointDataGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

            '最小列幅を確保する
            Dim iCnt As Integer
            ' The width is the larger of the autosized width and the width of clmWidthTbl(i)
            ' copies of clmCharTbl(i), plus 6. For example, the name column reserves room for 20
            ' full-width "Ｗ", and the decimal column reserves room for "99". The type and register
            ' columns have count 0, which gives an empty sample string, so their autosized width
            ' stands.
            For iCnt = 0 To ColumnNo.registers
                MeasurePointDataGrid.Columns(iCnt).Width = Math.Max(TextWidth(MeasurePointDataGrid, New String(CChar(clmCharTbl(iCnt)), clmWidthTbl(iCnt))), MeasurePointDataGrid.Columns(iCnt).Width) + 6
            Next

        Catch ex As Exception
            ' Any exception ends loading quietly, but the Finally block still closes the loading
            ' form and brings this form forward.
            Return
        Finally
            mfrmPointLoading.Close()
            mfrmPointLoading = Nothing
            Me.Activate()
        End Try
    End Sub
#End Region 'Form Load

#Region "画面初期表示処理"

    ''' <summary>
    ''' 計測点情報を取得まとめる
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Make_MeasurePointList()

        Try
            Dim terminalIdList As ArrayList
            Dim measPointidList As ArrayList

            ' Both lists are rebuilt from scratch, one placeholder array per row, so every row
            ' index is valid even for points that are not configured.
            firstMeasureInfoList.Clear()
            editMeasureInfoList.Clear()

            Dim arrMeasureInfo As String()
            Dim iLoopCnt As Integer
            Dim iItemNo As Integer

            '行の配列を用意する
            For iLoopCnt = 0 To maxPointNum
                arrMeasureInfo = New String(ColumnNo.registers) {}
                For iItemNo = 0 To ColumnNo.registers
                    arrMeasureInfo(iItemNo) = String.Empty
                Next
                firstMeasureInfoList.Add(arrMeasureInfo)
                ' The working copy gets a clone, so editing a working row never changes the
                ' snapshot that Chk_MeasurePointInfo and Make_ChangeList compare against.
                editMeasureInfoList.Add(arrMeasureInfo.Clone())
            Next

            Dim strTermID As String
            Dim strPointID As String
            Dim termInfo As ArrayList
            Dim pointInfo As ArrayList
            Dim inListNum As Integer

            '端末のリストを取得する
            terminalIdList = gClsConfigInfo.GetTerminalIdList()
            If terminalIdList.Count > 0 Then
                ' Walks every terminal and every point ID under it. termInfo(0) is the terminal
                ' name and termInfo(2) the model code passed on to the model lookups.
                For Each strTermID In terminalIdList
                    '計測点情報リスト
                    measPointidList = gClsConfigInfo.GetPointIdList(strTermID)
                    '端末情報
                    termInfo = gClsConfigInfo.GetTerminal(strTermID, "")
                    If measPointidList.Count > 0 Then
                        For Each strPointID In measPointidList
                            '計測点情報
                            pointInfo = gClsConfigInfo.GetTerminal(strTermID, strPointID)

                            If pointInfo.Count > 0 Then
                                '計測点情報リスト内の位置取得
                                inListNum = Integer.Parse(strPointID) - 1
                                ' pointInfo is read by position. Its order matches the SetPoint
                                ' arguments after the point number: 0 name, 1 measure number, 2
                                ' register address, 3 register count, 4 type code, 5 unit, 6
                                ' multiplier, 7 decimal places, 8 count limit, 9 circuit.
                                Dim strMeasureInfo As String() = New String(ColumnNo.registers) {}

                                For si As Integer = 0 To ColumnNo.registers
                                    strMeasureInfo(si) = String.Empty
                                Next

                                strMeasureInfo(ColumnNo.measurePointName) = pointInfo(0).ToString()
                                strMeasureInfo(ColumnNo.terminalName) = termInfo(0).ToString()
                                ' An empty circuit field is shown as the single-circuit "-".
                                If pointInfo(9).ToString().Equals("") Then
                                    strMeasureInfo(ColumnNo.circuitNum) = C_SINGLE_CIRCUIT
                                Else
                                    strMeasureInfo(ColumnNo.circuitNum) = pointInfo(9).ToString()
                                End If

                                ' Measure number "0" is what Save_MeasurePointList writes for rows
                                ' without model data, so such points are read back as freely typed
                                ' fields. Any other number is looked up in the terminal's model
                                ' data.
                                If pointInfo(1).ToString().Equals("0") Then
                                    Make_MeasurePointList_MODBUS(strPointID, pointInfo, strMeasureInfo)
                                Else
                                    Make_MeasurePointList_EntryUnit(strPointID, pointInfo, termInfo, strMeasureInfo)
                                End If
                                ' The filled array replaces the placeholder. The working copy
                                ' again gets its own clone.
                                firstMeasureInfoList(inListNum) = strMeasureInfo
                                editMeasureInfoList(inListNum) = strMeasureInfo.Clone

                            End If
                        Next
                    End If
                Next
            End If
        Catch ex As Exception
            Return
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' 計測点情報まとめ(Modbus)
    ''' </summary>
    ''' <param name="measPtId"></param>
    ''' <param name="measPtInfo"></param>
    ''' <param name="measInfo"></param>
    ''' <remarks></remarks>
    Private Sub Make_MeasurePointList_MODBUS(ByVal measPtId As String, ByVal measPtInfo As ArrayList, ByRef measInfo As String())
        ' Copies the stored fields into the row array as they are. The item column gets the
        ' generic string ID0902011, matching what TerminalName_SelectChange shows for rows without
        ' model data.
        Try

            Dim inListNum As Integer
            ' The row index is needed only to lock the count-limit cell of type "0" points.
            inListNum = Integer.Parse(measPtId) - 1

            ' 項目
            measInfo(ColumnNo.measureItem) = gClsStrings.GetStrings("ID0902011")

            ' 単位
            measInfo(ColumnNo.unit) = measPtInfo(5).ToString()

            ' 乗率
            measInfo(ColumnNo.multiplier) = measPtInfo(6).ToString()

            ' 小数点位置
            measInfo(ColumnNo.decimalPlace) = measPtInfo(7).ToString()

            ' Type code "0" becomes the ID0902012 text with no count limit and a locked cell, and
            ' "1" becomes the ID0902013 text with the stored limit. Any other code leaves the type
            ' blank but keeps the limit. Save_MeasurePointList maps these texts back to "0", "1"
            ' and "".
            If measPtInfo(4).ToString().Equals("0") Then
                ' 型
                measInfo(ColumnNo.measureType) = gClsStrings.GetStrings("ID0902012")
                ' 連続カウント値上限
                measInfo(ColumnNo.maxConutValue) = String.Empty
                MeasurePointDataGrid(ColumnNo.maxConutValue, inListNum).ReadOnly = True
            ElseIf measPtInfo(4).ToString().Equals("1") Then
                ' 型
                measInfo(ColumnNo.measureType) = gClsStrings.GetStrings("ID0902013")
                ' 連続カウント値上限
                measInfo(ColumnNo.maxConutValue) = measPtInfo(8).ToString()
            Else
                ' 型
                measInfo(ColumnNo.measureType) = String.Empty
                ' 連続カウント値上限
                measInfo(ColumnNo.maxConutValue) = measPtInfo(8).ToString()
            End If

            'レジスタアドレス
            measInfo(ColumnNo.registerAddress) = measPtInfo(2).ToString()
            'レジスタ数
            measInfo(ColumnNo.registers) = measPtInfo(3).ToString()

        Catch ex As Exception
            Return
        Finally

        End Try
    End Sub


    ''' <summary>
    ''' 計測点情報まとめ(単位自動設定)
    ''' </summary>
    ''' <param name="measPtId"></param>
    ''' <param name="measPtInfo"></param>
    ''' <param name="trmInfo"></param>
    ''' <param name="measInfo"></param>
    ''' <remarks></remarks>
    Private Sub Make_MeasurePointList_EntryUnit(ByVal measPtId As String, ByVal measPtInfo As ArrayList, ByVal trmInfo As ArrayList, ByRef measInfo As String())
        ' Builds a row from the terminal's model data. The point itself supplies only the name,
        ' the circuit and, when the item allows it, the multiplier and decimal places. Every other
        ' field comes from the item and its cell is locked.
        Try
            Dim measureInfo As ArrayList
            Dim inListNum As Integer
            inListNum = Integer.Parse(measPtId) - 1

            '計測項目
            measureInfo = gClsModelInfo.GetMeasureItem(trmInfo(2).ToString(), measPtInfo(1).ToString())
            '項目
            measInfo(ColumnNo.measureItem) = measureInfo(0).ToString()
            '単位
            measInfo(ColumnNo.unit) = measureInfo(4).ToString()
            MeasurePointDataGrid(ColumnNo.unit, inListNum).ReadOnly = True

            ' Flag "0" means the item leaves multiplier and decimal places to the user, so the
            ' point's stored values are kept editable. Any other flag blanks and locks both cells.
            If measureInfo(5).ToString().Equals("0") Then
                measInfo(ColumnNo.multiplier) = measPtInfo(6).ToString()
                measInfo(ColumnNo.decimalPlace) = measPtInfo(7).ToString()
            Else
                measInfo(ColumnNo.multiplier) = String.Empty
                MeasurePointDataGrid(ColumnNo.multiplier, inListNum).ReadOnly = True

                measInfo(ColumnNo.decimalPlace) = String.Empty
                MeasurePointDataGrid(ColumnNo.decimalPlace, inListNum).ReadOnly = True
            End If

            '型(編集不可)
            MeasurePointDataGrid(ColumnNo.measureType, inListNum).ReadOnly = True

            '連続カウント値上限(編集不可)
            MeasurePointDataGrid(ColumnNo.maxConutValue, inListNum).ReadOnly = True

            ' 項目テーブルの計測タイプにより値設定
            If measureInfo(3).ToString().Equals("0") Then
                ' 型
                measInfo(ColumnNo.measureType) = gClsStrings.GetStrings("ID0902012")
                ' 連続カウント値上限
                measInfo(ColumnNo.maxConutValue) = String.Empty
            ElseIf measureInfo(3).ToString().Equals("1") Then
                ' 型
                measInfo(ColumnNo.measureType) = gClsStrings.GetStrings("ID0902013")
                ' 連続カウント値上限
                measInfo(ColumnNo.maxConutValue) = measureInfo(6).ToString()
            Else
                ' 型
                measInfo(ColumnNo.measureType) = String.Empty
                ' 連続カウント値上限
                measInfo(ColumnNo.maxConutValue) = measureInfo(6).ToString()
            End If

            'レジスタアドレス（呼出されるたび番号が変わる為、画面でセルは触れない）
            measInfo(ColumnNo.registerAddress) = GetRelativeRegisterAddress(CStr(trmInfo(0)), CStr(trmInfo(2)), measInfo(ColumnNo.circuitNum), CStr(measureInfo(1)))
            MeasurePointDataGrid(ColumnNo.registerAddress, inListNum).ReadOnly = True

            'レジスタ数
            measInfo(ColumnNo.registers) = measureInfo(2).ToString()
            MeasurePointDataGrid(ColumnNo.registers, inListNum).ReadOnly = True

        Catch ex As Exception
            Return
        Finally

        End Try
    End Sub

    ''' <summary>
    '''  計測点情報：項目(計測点名、端末名、項目)の各コンボボックス情報をセットする
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Set_MeasurePointList_Combo()

        Try
            Dim rowIdx As Integer

            ' 項目(計測点名、端末名、項目)の各コンボボックス情報をセット
            Set_MeasurePointList_TermName_Combo()

            For rowIdx = 0 To maxPointNum
                '行の項目(測定項目、計測タイプ)のコンボボックス情報をセットする
                Application.DoEvents()
                Set_MeasureInfoToCombo(MeasurePointDataGrid, rowIdx)
            Next

        Catch ex As Exception
            Return
        Finally

        End Try
    End Sub


    ''' <summary>
    ''' 計測点情報：端末名コンボボックス・型式コード・端末名ハッシュテーブルにセットする
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Set_MeasurePointList_TermName_Combo()

        Try

            Dim terminalIdList As ArrayList
            Dim terminalInfo As ArrayList

            ' All three are rebuilt together, so each name in the TerminalName combo column has
            ' exactly one ID and one model code.
            TerminalName.Items.Clear()
            termHashTable.Clear()
            codeHashTable.Clear()

            Dim dispSize As SizeF
            Dim strTermID As String

            ' 端末一覧取得
            terminalIdList = gClsConfigInfo.GetTerminalIdList()

            If terminalIdList.Count > 0 Then
                For Each strTermID In terminalIdList
                    ' 端末情報取得
                    terminalInfo = gClsConfigInfo.GetTerminal(strTermID, "")

                    If terminalInfo.Count > 0 Then
                        ' Only the first terminal with a given name is taken. That keeps the combo
                        ' free of repeats and keeps Hashtable.Add from throwing on a second
                        ' terminal with the same name.
                        If TerminalName.Items.IndexOf(terminalInfo(0)) < 0 Then
                            TerminalName.Items.Add(terminalInfo(0))
                            dispSize = TextRenderer.MeasureText(terminalInfo(0).ToString(), MeasurePointDataGrid.Font)
                            ' The drop-down only widens: text width plus three times the font
                            ' size. For example, a 90-pixel name with a 9-point font needs 117.
                            If TerminalName.DropDownWidth < dispSize.Width + MeasurePointDataGrid.Font.Size * 3 Then
                                TerminalName.DropDownWidth = CInt(dispSize.Width + MeasurePointDataGrid.Font.Size * 3)
                            End If

                            termHashTable.Add(terminalInfo(0), strTermID)
                            codeHashTable.Add(terminalInfo(0), terminalInfo(2))
                        End If
                    End If
                Next
            End If

        Catch ex As Exception
            Return
        Finally

        End Try
    End Sub


    ''' <summary>
    ''' 計測点情報：計測点情報を表示する
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Disp_MeasurePointList()

        Try
            Dim rowIdx As Integer
            Dim itemIdx As Integer
            Dim arrMeasureInfo As String()

            ' Copies every working array into its row cell by cell, so the grid shows exactly what
            ' the working list holds.
            For rowIdx = 0 To maxPointNum
                arrMeasureInfo = CType(editMeasureInfoList(rowIdx), String())

                For itemIdx = 0 To ColumnNo.registers
                    MeasurePointDataGrid(itemIdx, rowIdx).Value = arrMeasureInfo(itemIdx)
                Next
            Next

        Catch ex As Exception
            Return
        Finally

        End Try
    End Sub

#End Region

#Region "閉じるボタン無効化"
    ''' <summary>
    ''' ウィンドウの閉じるボタンを無効にする
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
        <Security.Permissions.SecurityPermission(Security.Permissions.SecurityAction.LinkDemand, Flags:=Security.Permissions.SecurityPermissionFlag.UnmanagedCode)> _
        Get
            ' Or-ing keeps the base class styles and adds the one named beside it. Closing the
            ' form therefore goes through CloseBtn_Click and its unsaved-change prompt.
            Dim cp As CreateParams = MyBase.CreateParams
            cp.ClassStyle = cp.ClassStyle Or &H200   '// CS_NOCLOSE
            Return cp
        End Get
    End Property

#End Region '閉じるボタン無効化

#Region "計測点情報リスト画面イベント"

#Region "表示項目"

#Region "表示項目マスク"

    ''' <summary>
    ''' 全表示項目マスク
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub MeasurePointDataGrid_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles MeasurePointDataGrid.EditingControlShowing

        Try
            Dim strColumnNm As String

            ' DataGridView reuses one editing control across cells. The handler is removed before
            ' it may be added again, so each key or selection runs it only once.
            If TypeOf e.Control Is DataGridViewTextBoxEditingControl Then
                Dim grid As DataGridView = CType(sender, DataGridView)
                Dim tb As DataGridViewTextBoxEditingControl = CType(e.Control, DataGridViewTextBoxEditingControl)

                'イベント多重登録
                RemoveHandler tb.KeyPress, AddressOf dataGridViewTextBox_KeyPress

                'シートから現在の列名を取得する
                strColumnNm = grid.CurrentCell.OwningColumn.Name

                '列名から該当項目の列番号を取得する
                Select Case strColumnNm
                    ' These names are the grid's column Names. They pick which text columns get
                    ' key filtering. Any other text column, such as the locked circuit or item
                    ' text, is left unfiltered.
                    Case "MeasurePointName"
                        inputColumnNo = ColumnNo.measurePointName
                    Case "Unit"
                        inputColumnNo = ColumnNo.unit
                    Case "Multiplier"
                        inputColumnNo = ColumnNo.multiplier
                    Case "DecimalPlaces"
                        inputColumnNo = ColumnNo.decimalPlace
                    Case "MaxCountValue"
                        inputColumnNo = ColumnNo.maxConutValue
                    Case "RegisterAddress"
                        inputColumnNo = ColumnNo.registerAddress
                    Case Else
                        '該当外の為、処理終了
                        inputColumnNo = ColumnNo.NON
                End Select

                ' inputColumnNo is shared with dataGridViewTextBox_KeyPress and
                ' dataGridViewComboBox_SelectedIndexChanged. CellEndEdit sets it back to NON when
                ' the edit ends.
                If inputColumnNo <> ColumnNo.NON Then
                    'イベント登録
                    AddHandler tb.KeyPress, AddressOf dataGridViewTextBox_KeyPress
                End If

            ElseIf TypeOf e.Control Is DataGridViewComboBoxEditingControl Then
                Dim grid As DataGridView = CType(sender, DataGridView)
                Dim cb As DataGridViewComboBoxEditingControl = CType(e.Control, DataGridViewComboBoxEditingControl)

                'イベント多重登録
                RemoveHandler cb.SelectedIndexChanged, AddressOf dataGridViewComboBox_SelectedIndexChanged

                'シートから現在の列名を取得する
                strColumnNm = grid.CurrentCell.OwningColumn.Name

                '列名から該当項目の列番号を取得する
                Select Case strColumnNm
                    ' Combo columns whose selection triggers cascading updates. A combo column not
                    ' listed here gets no handler.
                    Case "TerminalName"
                        inputColumnNo = ColumnNo.terminalName
                    Case "MeasureItem"
                        inputColumnNo = ColumnNo.measureItem
                    Case "MeasureType"
                        inputColumnNo = ColumnNo.measureType
                    Case "RegistersNumber"
                        inputColumnNo = ColumnNo.registers
                    Case "CircuitNum"
                        inputColumnNo = ColumnNo.circuitNum
                    Case Else
                        '該当外の為、処理終了
                        inputColumnNo = ColumnNo.NON
                End Select

                If inputColumnNo <> ColumnNo.NON Then
                    'イベント登録
                    AddHandler cb.SelectedIndexChanged, AddressOf dataGridViewComboBox_SelectedIndexChanged
                End If
            End If

        Catch ex As Exception
            '例外が発生したときの処理
            Return
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' textbox制御
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dataGridViewTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Try
            Dim dgView As DataGridView
            Dim dgTextctrl As DataGridViewTextBoxEditingControl = CType(sender, DataGridViewTextBoxEditingControl)
            dgView = dgTextctrl.EditingControlDataGridView

            ' Multiplier text accepts digits, Backspace and one '.', and refuses the '.' while the
            ' cell is still empty. For example, "1" then "." gives "1.", and a second "." is
            ' refused.
            Select Case inputColumnNo
                Case ColumnNo.multiplier
                    '押されたキーが 0～9 の場合
                    If e.KeyChar <> ChrW(Keys.Back) Then
                        If e.KeyChar <> Convert.ToChar(".") Then
                            If e.KeyChar < Convert.ToChar("0") OrElse Convert.ToChar("9") < e.KeyChar Then
                                e.Handled = True
                                Return
                            End If

                        Else

                            Dim rowIdx As Integer = dgView.CurrentCellAddress.Y
                            Dim columnIdx As Integer = dgView.CurrentCellAddress.X

                            ' The edited, not yet committed text is read, because the cell's Value
                            ' still holds the old value while typing.
                            Dim editedValue As String = dgView.Item(columnIdx, rowIdx) _
                                .GetEditedFormattedValue(rowIdx, DataGridViewDataErrorContexts.Parsing).ToString()
                            If editedValue.Length = 0 Then
                                e.Handled = True
                                Return
                            End If

                            If editedValue.IndexOf(Convert.ToChar(".")) >= 0 Then
                                e.Handled = True
                                Return
                            End If
                        End If

                    End If

                    ' Leaves before the shared Case below, so the multiplier rules are the only
                    ' ones applied.
                    Return

                ' These columns take digits and Backspace only, so a minus sign cannot be typed.
                ' The range checks are left to CellEndEdit.
                Case ColumnNo.decimalPlace, ColumnNo.maxConutValue, ColumnNo.registerAddress
                    '押されたキーが 0～9 の場合
                    If e.KeyChar <> ChrW(Keys.Back) Then
                        If e.KeyChar < Convert.ToChar("0") OrElse Convert.ToChar("9") < e.KeyChar Then
                            e.Handled = True
                            Return
                        End If
                    End If

                Case Else
                    '処理なし
            End Select

        Catch ex As Exception
            '例外が発生したときの処理
            Return
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' コンボボックス表示項目マスク
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dataGridViewComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            ' Sends the change to the handler for the column set by EditingControlShowing. NON
            ' does nothing.
            Select Case inputColumnNo
                Case ColumnNo.terminalName
                    '端末名用
                    TerminalName_SelectChange(sender)
                Case ColumnNo.measureItem
                    '測定項目用
                    MeasureItem_SelectChange(sender)
                Case ColumnNo.measureType
                    '計測タイプ用
                    MeasureType_SelectChange(sender)
                Case ColumnNo.registers
                    'レジスタ数用
                    Registers_SelectChange(sender)
                Case ColumnNo.circuitNum
                    '回路番号用
                    CircuitNum_SelectChange(sender)
                Case Else
                    '処理なし
            End Select
        Catch ex As Exception
            '例外が発生したときの処理
            Return
        Finally

        End Try
    End Sub

#End Region '表示項目マスク

#Region "表示項目イベント"

#Region "コンボボックスセレクト実行処理"

    ''' <summary>
    ''' テキストボックス入力禁止 選択中端末名コンボボックス
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <remarks></remarks>
    Private Sub TerminalName_SelectChange(ByVal sender As Object)

        Try
            Dim dgView As DataGridView
            Dim supervisionTerminalName As String
            Dim rowIdx As Integer
            Dim editCtrl As DataGridViewComboBoxEditingControl
            Dim arrEditMeasPointInfo As String()

            ' The row comes from the grid's current cell. The new value is the combo's displayed
            ' text, read before the cell commits it.
            editCtrl = CType(sender, DataGridViewComboBoxEditingControl)

            Dim dgComboCtrl As DataGridViewComboBoxEditingControl = DirectCast(editCtrl, DataGridViewComboBoxEditingControl)
            dgView = dgComboCtrl.EditingControlDataGridView

            '最後に選択した行番号を取得する
            rowIdx = dgView.CurrentCellAddress.Y
            'ユーザが選択した値を取得
            supervisionTerminalName = editCtrl.GetEditingControlFormattedValue(DataGridViewDataErrorContexts.Parsing).ToString()

            arrEditMeasPointInfo = CType(editMeasureInfoList(rowIdx), String())

            '現在設定されている端末名と同じ場合は処理しない
            If supervisionTerminalName.Equals(arrEditMeasPointInfo(ColumnNo.terminalName)) Then
                Return
            End If

            '編集内容を保存して置く(端末:リスト)
            arrEditMeasPointInfo(ColumnNo.terminalName) = supervisionTerminalName

            '回路No.設定
            Set_CircuitNumCombo(MeasurePointDataGrid, rowIdx, supervisionTerminalName, True)

            '測定項目、計測タイプ、単位、項目未選択
            Set_MeasureInfoToCombo(dgView, rowIdx)

            '単位、乗率、小数点桁数、型、最大カウント値、レジスタアドレス、レジスタ数
            '一旦、全ての値を空にする
            dgView(ColumnNo.unit, rowIdx).Value = String.Empty
            dgView(ColumnNo.multiplier, rowIdx).Value = String.Empty
            dgView(ColumnNo.decimalPlace, rowIdx).Value = String.Empty
            dgView(ColumnNo.measureType, rowIdx).Value = String.Empty
            dgView(ColumnNo.maxConutValue, rowIdx).Value = String.Empty
            dgView(ColumnNo.registerAddress, rowIdx).Value = String.Empty
            dgView(ColumnNo.registers, rowIdx).Value = String.Empty

            '端末種別が存在する場合は、項目は空白を表示
            '存在しない場合は、項目に既定の項目を表示
            If termTypeRegist(rowIdx) Then
                dgView(ColumnNo.measureItem, rowIdx).Value = String.Empty

                'データグリッドをReadOnlyにする
                dgView(ColumnNo.unit, rowIdx).ReadOnly = True
                dgView(ColumnNo.multiplier, rowIdx).ReadOnly = True
                dgView(ColumnNo.decimalPlace, rowIdx).ReadOnly = True
                dgView(ColumnNo.measureType, rowIdx).ReadOnly = True
                dgView(ColumnNo.maxConutValue, rowIdx).ReadOnly = True
                dgView(ColumnNo.registerAddress, rowIdx).ReadOnly = True
                dgView(ColumnNo.registers, rowIdx).ReadOnly = True
            Else
                dgView(ColumnNo.circuitNum, rowIdx).Value = C_SINGLE_CIRCUIT
                dgView(ColumnNo.measureItem, rowIdx).Value = gClsStrings.GetStrings("ID0902011")

                'データグリッドのReadOnlyを解除する
                dgView(ColumnNo.unit, rowIdx).ReadOnly = False
                dgView(ColumnNo.multiplier, rowIdx).ReadOnly = False
                dgView(ColumnNo.decimalPlace, rowIdx).ReadOnly = False
                dgView(ColumnNo.measureType, rowIdx).ReadOnly = False
                dgView(ColumnNo.maxConutValue, rowIdx).ReadOnly = False
                dgView(ColumnNo.registerAddress, rowIdx).ReadOnly = False
                dgView(ColumnNo.registers, rowIdx).ReadOnly = False
            End If

            '編集内容を保存して置く
            arrEditMeasPointInfo(ColumnNo.circuitNum) = dgView(ColumnNo.circuitNum, rowIdx).Value.ToString()
            arrEditMeasPointInfo(ColumnNo.measureItem) = dgView(ColumnNo.measureItem, rowIdx).Value.ToString()
            arrEditMeasPointInfo(ColumnNo.unit) = dgView(ColumnNo.unit, rowIdx).Value.ToString()
            arrEditMeasPointInfo(ColumnNo.multiplier) = dgView(ColumnNo.multiplier, rowIdx).Value.ToString()
            arrEditMeasPointInfo(ColumnNo.decimalPlace) = dgView(ColumnNo.decimalPlace, rowIdx).Value.ToString()
            arrEditMeasPointInfo(ColumnNo.measureType) = dgView(ColumnNo.measureType, rowIdx).Value.ToString()
            arrEditMeasPointInfo(ColumnNo.maxConutValue) = dgView(ColumnNo.maxConutValue, rowIdx).Value.ToString()
            arrEditMeasPointInfo(ColumnNo.registerAddress) = dgView(ColumnNo.registerAddress, rowIdx).Value.ToString()
            arrEditMeasPointInfo(ColumnNo.registers) = dgView(ColumnNo.registers, rowIdx).Value.ToString()

        Catch ex As Exception
            Return
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' テキストボックス入力禁止  選択中計測項目コンボボックス
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <remarks></remarks>
    Private Sub MeasureItem_SelectChange(ByVal sender As Object)

        Try
            Dim dgView As DataGridView
            Dim selCbo As String
            Dim rowIdx As Integer
            Dim editCtrl As DataGridViewComboBoxEditingControl
            Dim arrEditMeasPointInfo As String()

            editCtrl = CType(sender, DataGridViewComboBoxEditingControl)

            Dim dgComboCtrl As DataGridViewComboBoxEditingControl = DirectCast(editCtrl, DataGridViewComboBoxEditingControl)
            dgView = dgComboCtrl.EditingControlDataGridView

            '現在の行番号取得
            rowIdx = dgView.CurrentCellAddress.Y
            'ユーザが選択した値を取得
            selCbo = editCtrl.GetEditingControlFormattedValue(DataGridViewDataErrorContexts.Parsing).ToString()

            arrEditMeasPointInfo = CType(editMeasureInfoList(rowIdx), String())

            '同じ項目を選択している場合は処理しない
            If selCbo.Equals(arrEditMeasPointInfo(ColumnNo.measureItem)) Then
                Return
            End If

            ' Only rows with model data derive fields from the item. For other rows just the
            ' chosen item text is stored below.
            If termTypeRegist(rowIdx) Then
                '端末の場合;単位・計測タイプ自動設定

                'コンボの値から計測番号を取得
                Dim measureNo As String
                Dim codVal As String
                Dim measureInfo As ArrayList

                ' Terminal name to model code, then this row's item name to measure number. Both
                ' maps were filled by the terminal-name and row combo setup.
                codVal = codeHashTable(arrEditMeasPointInfo(ColumnNo.terminalName)).ToString()
                measureNo = measNoHashTable(rowIdx)(selCbo).ToString()

                measureInfo = gClsModelInfo.GetMeasureItem(codVal, measureNo)

                '単位
                dgView(ColumnNo.unit, rowIdx).Value = measureInfo(4)
                dgView(ColumnNo.unit, rowIdx).ReadOnly = True

                '乗率・小数点以下桁数
                dgView(ColumnNo.multiplier, rowIdx).Value = String.Empty
                dgView(ColumnNo.decimalPlace, rowIdx).Value = String.Empty
                ' The multiplier and decimal cells are cleared either way. Flag "0" opens them for
                ' entry, which BlankChk_MeasurePointInfo then requires; any other flag locks them
                ' empty.
                If measureInfo(5).ToString().Equals("0") Then
                    dgView(ColumnNo.multiplier, rowIdx).ReadOnly = False
                    dgView(ColumnNo.decimalPlace, rowIdx).ReadOnly = False
                Else
                    dgView(ColumnNo.multiplier, rowIdx).ReadOnly = True
                    dgView(ColumnNo.decimalPlace, rowIdx).ReadOnly = True
                End If

                '連続カウント値上限(編集不可)
                dgView(ColumnNo.maxConutValue, rowIdx).ReadOnly = True

                ' 項目テーブルの計測タイプにより値設定
                If measureInfo(3).ToString().Equals("0") Then
                    ' 型
                    dgView(ColumnNo.measureType, rowIdx).Value = gClsStrings.GetStrings("ID0902012")
                    ' 連続カウント値上限
                    dgView(ColumnNo.maxConutValue, rowIdx).Value = String.Empty
                ElseIf measureInfo(3).ToString().Equals("1") Then
                    ' 型
                    dgView(ColumnNo.measureType, rowIdx).Value = gClsStrings.GetStrings("ID0902013")
                    ' 連続カウント値上限
                    dgView(ColumnNo.maxConutValue, rowIdx).Value = measureInfo(6)
                Else
                    ' 型
                    dgView(ColumnNo.measureType, rowIdx).Value = String.Empty
                    ' 連続カウント値上限
                    dgView(ColumnNo.maxConutValue, rowIdx).Value = measureInfo(6)
                End If

                'レジスタアドレス（呼出されるたび番号が変わる為、画面でセルは触れない）
                dgView(ColumnNo.registerAddress, rowIdx).Value = GetRelativeRegisterAddress(CStr(dgView(ColumnNo.terminalName, rowIdx).Value), codVal, arrEditMeasPointInfo(ColumnNo.circuitNum), CStr(measureInfo(1)))
                dgView(ColumnNo.registerAddress, rowIdx).ReadOnly = True

                'レジスタ数
                dgView(ColumnNo.registers, rowIdx).Value = measureInfo(2)
                dgView(ColumnNo.registers, rowIdx).ReadOnly = True
            End If

            '編集内容を保存して置く
            arrEditMeasPointInfo(ColumnNo.measureItem) = selCbo
            arrEditMeasPointInfo(ColumnNo.unit) = dgView(ColumnNo.unit, rowIdx).Value.ToString()
            arrEditMeasPointInfo(ColumnNo.multiplier) = dgView(ColumnNo.multiplier, rowIdx).Value.ToString()
            arrEditMeasPointInfo(ColumnNo.decimalPlace) = dgView(ColumnNo.decimalPlace, rowIdx).Value.ToString()
            arrEditMeasPointInfo(ColumnNo.measureType) = dgView(ColumnNo.measureType, rowIdx).Value.ToString()
            arrEditMeasPointInfo(ColumnNo.maxConutValue) = dgView(ColumnNo.maxConutValue, rowIdx).Value.ToString()
            arrEditMeasPointInfo(ColumnNo.registerAddress) = dgView(ColumnNo.registerAddress, rowIdx).Value.ToString()
            arrEditMeasPointInfo(ColumnNo.registers) = dgView(ColumnNo.registers, rowIdx).Value.ToString()

        Catch ex As Exception
            Return
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' テキストボックス入力禁止  選択中計測タイプコンボボックス
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <remarks></remarks>
    Private Sub MeasureType_SelectChange(ByVal sender As Object)
        Try
            Dim dgView As DataGridView
            Dim selCbo As String
            Dim rowIdx As Integer
            Dim editCtrl As DataGridViewComboBoxEditingControl
            Dim arrEditMeasPointInfo As String()

            editCtrl = CType(sender, DataGridViewComboBoxEditingControl)

            Dim dgComboCtrl As DataGridViewComboBoxEditingControl = DirectCast(editCtrl, DataGridViewComboBoxEditingControl)
            dgView = dgComboCtrl.EditingControlDataGridView

            '現在の行番号取得
            rowIdx = dgView.CurrentCellAddress.Y
            'ユーザが選択した値を取得
            selCbo = editCtrl.GetEditingControlFormattedValue(DataGridViewDataErrorContexts.Parsing).ToString()

            arrEditMeasPointInfo = CType(editMeasureInfoList(rowIdx), String())

            '同じ項目を選択している場合は処理しない
            If selCbo.Equals(arrEditMeasPointInfo(ColumnNo.measureType)) Then
                Return
            End If

            ' With model data the limit is unlocked and blanked only when the ID0902012 type is
            ' chosen. For free-field rows the limit is always blanked and is locked for ID0902012,
            ' unlocked otherwise.
            If termTypeRegist(rowIdx) Then
                '項目によって"連続カウント値上限"を変える
                dgView(ColumnNo.maxConutValue, rowIdx).ReadOnly = False

                Dim noUseString As String
                noUseString = gClsStrings.GetStrings("ID0902012")

                'noUseStringを選択時の時、空白にする
                If selCbo.Equals(noUseString) Then
                    dgView(ColumnNo.maxConutValue, rowIdx).Value = String.Empty
                End If
            Else
                '枠のみの場合
                dgView(ColumnNo.maxConutValue, rowIdx).Value = String.Empty

                Dim noUseString As String
                noUseString = gClsStrings.GetStrings("ID0902012")

                'noUseStringを選択時の時、編集不可にする
                If selCbo.Equals(noUseString) Then
                    dgView(ColumnNo.maxConutValue, rowIdx).ReadOnly = True
                Else
                    dgView(ColumnNo.maxConutValue, rowIdx).ReadOnly = False
                End If
            End If

            '編集内容を保存して置く
            arrEditMeasPointInfo(ColumnNo.measureType) = selCbo
            arrEditMeasPointInfo(ColumnNo.maxConutValue) = dgView(ColumnNo.maxConutValue, rowIdx).Value.ToString()

        Catch ex As Exception
            Return
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' テキストボックス入力禁止 選択中レジスタ数コンボボックス
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <remarks></remarks>
    Private Sub Registers_SelectChange(ByVal sender As Object)
        Try
            Dim dgView As DataGridView
            Dim selRegisterNumCbo As String
            Dim rowIdx As Integer
            Dim editCtrl As DataGridViewComboBoxEditingControl
            Dim measureVal As String
            Dim arrEditMeasPointInfo As String()

            editCtrl = CType(sender, DataGridViewComboBoxEditingControl)

            Dim dgComboCtrl As DataGridViewComboBoxEditingControl = DirectCast(editCtrl, DataGridViewComboBoxEditingControl)
            dgView = dgComboCtrl.EditingControlDataGridView

            '現在の行番号取得
            rowIdx = dgView.CurrentCellAddress.Y
            'ユーザが選択した値を取得
            selRegisterNumCbo = editCtrl.GetEditingControlFormattedValue(DataGridViewDataErrorContexts.Parsing).ToString()
            ' The current limit is read before the comparison, so the clamp below uses the value
            ' on screen.
            measureVal = dgView(ColumnNo.maxConutValue, rowIdx).Value.ToString()
            arrEditMeasPointInfo = CType(editMeasureInfoList(rowIdx), String())

            '同項目を選択した場合は処理を行わない
            If selRegisterNumCbo.Equals(arrEditMeasPointInfo(ColumnNo.registers)) Then
                Return
            End If

            ' Rows with model data only store the new count.
            If termTypeRegist(rowIdx) Then

            Else
                'レジスタ数は1の場合、連続カウント最大値 > 2バイトレジスタ限界値の場合、限界値をセットする
                If selRegisterNumCbo.Equals("1") AndAlso Not String.IsNullOrEmpty(measureVal) AndAlso (Long.Parse(measureVal) > Long.Parse(maxCountFor2ByteReg)) Then
                    dgView(ColumnNo.maxConutValue, rowIdx).Value() = maxCountFor2ByteReg
                End If
            End If

            '編集内容を保存して置く
            arrEditMeasPointInfo(ColumnNo.registers) = selRegisterNumCbo
            arrEditMeasPointInfo(ColumnNo.maxConutValue) = dgView(ColumnNo.maxConutValue, rowIdx).Value.ToString()

        Catch ex As Exception
            Return
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' 回路番号
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <remarks></remarks>
    Private Sub CircuitNum_SelectChange(ByVal sender As Object)

        Try
            Dim dgView As DataGridView
            Dim selRegisterNumCbo As String
            Dim rowIdx As Integer
            Dim editCtrl As DataGridViewComboBoxEditingControl
            Dim arrEditMeasPointInfo As String()

            editCtrl = CType(sender, DataGridViewComboBoxEditingControl)

            Dim dgComboCtrl As DataGridViewComboBoxEditingControl = DirectCast(editCtrl, DataGridViewComboBoxEditingControl)
            dgView = dgComboCtrl.EditingControlDataGridView

            '現在の行番号取得
            rowIdx = dgView.CurrentCellAddress.Y
            'ユーザが選択した値を取得
            selRegisterNumCbo = editCtrl.GetEditingControlFormattedValue(DataGridViewDataErrorContexts.Parsing).ToString()
            arrEditMeasPointInfo = CType(editMeasureInfoList(rowIdx), String())

            '同項目を選択した場合は処理を行わない
            If selRegisterNumCbo.Equals(arrEditMeasPointInfo(ColumnNo.circuitNum)) Then
                Return
            End If

            '単位、乗率、小数点桁数、型、最大カウント値、レジスタアドレス、レジスタ数をクリア
            dgView(ColumnNo.unit, rowIdx).Value = String.Empty
            dgView(ColumnNo.multiplier, rowIdx).Value = String.Empty
            dgView(ColumnNo.decimalPlace, rowIdx).Value = String.Empty
            dgView(ColumnNo.measureType, rowIdx).Value = String.Empty
            dgView(ColumnNo.maxConutValue, rowIdx).Value = String.Empty
            dgView(ColumnNo.registerAddress, rowIdx).Value = String.Empty
            dgView(ColumnNo.registers, rowIdx).Value = String.Empty

            '端末種別が存在する場合は、項目は空白を表示
            '存在しない場合は、項目に既定の項目を表示
            If termTypeRegist(rowIdx) Then
                dgView(ColumnNo.measureItem, rowIdx).Value = String.Empty

                dgView(ColumnNo.unit, rowIdx).ReadOnly = True
                dgView(ColumnNo.multiplier, rowIdx).ReadOnly = True
                dgView(ColumnNo.decimalPlace, rowIdx).ReadOnly = True
                dgView(ColumnNo.measureType, rowIdx).ReadOnly = True
                dgView(ColumnNo.maxConutValue, rowIdx).ReadOnly = True
                dgView(ColumnNo.registerAddress, rowIdx).ReadOnly = True
                dgView(ColumnNo.registers, rowIdx).ReadOnly = True
            Else
                dgView(ColumnNo.measureItem, rowIdx).Value = gClsStrings.GetStrings("ID0902011")

                dgView(ColumnNo.unit, rowIdx).ReadOnly = False
                dgView(ColumnNo.multiplier, rowIdx).ReadOnly = False
                dgView(ColumnNo.decimalPlace, rowIdx).ReadOnly = False
                dgView(ColumnNo.measureType, rowIdx).ReadOnly = False
                dgView(ColumnNo.maxConutValue, rowIdx).ReadOnly = False
                dgView(ColumnNo.registerAddress, rowIdx).ReadOnly = False
                dgView(ColumnNo.registers, rowIdx).ReadOnly = False
            End If

            '編集内容を保存して置く
            arrEditMeasPointInfo(ColumnNo.circuitNum) = dgView(ColumnNo.circuitNum, rowIdx).Value.ToString()
            arrEditMeasPointInfo(ColumnNo.measureItem) = dgView(ColumnNo.measureItem, rowIdx).Value.ToString()
            arrEditMeasPointInfo(ColumnNo.unit) = dgView(ColumnNo.unit, rowIdx).Value.ToString()
            arrEditMeasPointInfo(ColumnNo.multiplier) = dgView(ColumnNo.multiplier, rowIdx).Value.ToString()
            arrEditMeasPointInfo(ColumnNo.decimalPlace) = dgView(ColumnNo.decimalPlace, rowIdx).Value.ToString()
            arrEditMeasPointInfo(ColumnNo.measureType) = dgView(ColumnNo.measureType, rowIdx).Value.ToString()
            arrEditMeasPointInfo(ColumnNo.maxConutValue) = dgView(ColumnNo.maxConutValue, rowIdx).Value.ToString()
            arrEditMeasPointInfo(ColumnNo.registerAddress) = dgView(ColumnNo.registerAddress, rowIdx).Value.ToString()
            arrEditMeasPointInfo(ColumnNo.registers) = dgView(ColumnNo.registers, rowIdx).Value.ToString()

        Catch ex As Exception
            Return
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Runs after every cell edit, typed or chosen. An out-of-range or emptied value is put back to
    ''' the last value stored in the working array; otherwise the new value is stored there.
    ''' </summary>
    Private Sub MeasurePointDataGrid_CellEndEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles MeasurePointDataGrid.CellEndEdit
        Try
            Dim dgView As DataGridView
            Dim arrEditMeasurePointInfo As String()
            Dim rowIdx As Integer
            Dim columnIdx As Integer

            dgView = CType(sender, DataGridView)
            rowIdx = dgView.CurrentCellAddress.Y
            columnIdx = dgView.CurrentCellAddress.X

            'セルの編集情報を取得
            arrEditMeasurePointInfo = CType(editMeasureInfoList(rowIdx), String())

            '値がNullの場合、空をセットする
            If (dgView.Item(columnIdx, rowIdx).Value Is Nothing) Then
                dgView.Item(columnIdx, rowIdx).Value = String.Empty
            End If

            'ユーザの入力項目チェック
            Select Case columnIdx
                Case ColumnNo.measurePointName, ColumnNo.unit
                    '計測点名，単位
                    If Not String.IsNullOrEmpty(dgView.Item(columnIdx, rowIdx).Value.ToString()) Then
                        ' The limit counts bytes in the default encoding, twice the clmWidthTbl
                        ' entry: 40 for the name and 10 for the unit. For example, on a
                        ' double-byte code page, 20 full-width characters fit and 21 are put back.
                        Dim nBytes As Integer = System.Text.Encoding.Default.GetByteCount(dgView.Item(columnIdx, rowIdx).Value.ToString())
                        If nBytes > clmWidthTbl(columnIdx) * 2 Then
                            dgView.Item(columnIdx, rowIdx).Value = arrEditMeasurePointInfo(columnIdx)
                        End If
                    End If
                Case ColumnNo.multiplier
                    '乗率
                    If String.IsNullOrEmpty(dgView.Item(columnIdx, rowIdx).Value.ToString()) Then
                        dgView.Item(columnIdx, rowIdx).Value = arrEditMeasurePointInfo(columnIdx)
                    Else
                        ' Allowed range is 0.0000001 to 1000000. For example, 0.00000005 and
                        ' 2000000 are put back, and 1000000 is kept.
                        Dim dMulti As Double = Double.Parse(dgView.Item(columnIdx, rowIdx).Value.ToString())
                        Dim dMultiMin As Double = Double.Parse("0.0000001")
                        Dim dMultiMax As Double = Double.Parse("1000000")
                        If dMulti < dMultiMin Or dMulti > dMultiMax Then
                            dgView.Item(columnIdx, rowIdx).Value = arrEditMeasurePointInfo(columnIdx)
                        End If
                    End If

                Case ColumnNo.decimalPlace
                    '小数点以下桁数
                    If String.IsNullOrEmpty(dgView.Item(columnIdx, rowIdx).Value.ToString()) Then
                        dgView.Item(columnIdx, rowIdx).Value = arrEditMeasurePointInfo(columnIdx)
                    Else
                        ' Decimal places must lie between 0 and 14. A number too large for Integer
                        ' makes Parse throw, and the method then leaves without storing it.
                        Dim iDigit As Integer = Integer.Parse(dgView.Item(columnIdx, rowIdx).Value.ToString())
                        If iDigit < 0 Or iDigit > 14 Then
                            dgView.Item(columnIdx, rowIdx).Value = arrEditMeasurePointInfo(columnIdx)
                        End If
                    End If

                Case ColumnNo.maxConutValue
                    '連続カウント値上限
                    If String.IsNullOrEmpty(dgView.Item(columnIdx, rowIdx).Value.ToString()) Then
                        dgView.Item(columnIdx, rowIdx).Value = arrEditMeasurePointInfo(columnIdx)
                    Else
                        ' The limit depends on the row's register count. With one register it must
                        ' lie in 1..32767, otherwise in 1..2147483647. For example, 40000 is kept
                        ' with two registers and put back with one.
                        Dim lMaxCnt As Long = Long.Parse(dgView.Item(columnIdx, rowIdx).Value.ToString())
                        If dgView.Item(ColumnNo.registers, rowIdx).Value.ToString().Equals("1") Then
                            '1ワード：1　～　32767
                            If lMaxCnt < 1 Or lMaxCnt > 32767 Then
                                dgView.Item(columnIdx, rowIdx).Value = arrEditMeasurePointInfo(columnIdx)
                            End If
                        Else
                            '2ワード：1　～　2147483647
                            If lMaxCnt < 1 Or lMaxCnt > 2147483647 Then
                                dgView.Item(columnIdx, rowIdx).Value = arrEditMeasurePointInfo(columnIdx)
                            End If
                        End If
                    End If

                Case ColumnNo.registerAddress
                    'レジスタアドレス
                    If String.IsNullOrEmpty(dgView.Item(columnIdx, rowIdx).Value.ToString()) Then
                        dgView.Item(columnIdx, rowIdx).Value = arrEditMeasurePointInfo(columnIdx)
                    Else
                        ' Register addresses must lie between 0 and 65535. For example, 70000 is
                        ' put back to the stored value.
                        Dim iRegAddress As Integer = Integer.Parse(dgView.Item(columnIdx, rowIdx).Value.ToString())
                        If iRegAddress < 0 Or iRegAddress > 65535 Then
                            dgView.Item(columnIdx, rowIdx).Value = arrEditMeasurePointInfo(columnIdx)
                        End If
                    End If

            End Select
            ' The multiplier is stored in display form, so the working array compares equal to the
            ' loaded text. For example, "1.50" is stored as "1.5".
            If columnIdx = ColumnNo.multiplier Then
                '単位の桁合わせ
                Dim x As Double = Double.Parse(dgView.Item(columnIdx, rowIdx).Value.ToString())
                Dim result As String = Format(x, UNIT_FORMAT)
                arrEditMeasurePointInfo(columnIdx) = result
            Else
                'ユーザ入力値を一旦退避
                If dgView.Item(columnIdx, rowIdx).Value Is Nothing Then
                    dgView.Item(columnIdx, rowIdx).Value = String.Empty
                    arrEditMeasurePointInfo(columnIdx) = String.Empty
                ElseIf String.IsNullOrEmpty(dgView.Item(columnIdx, rowIdx).Value.ToString()) Then
                    dgView.Item(columnIdx, rowIdx).Value = String.Empty
                    arrEditMeasurePointInfo(columnIdx) = String.Empty
                Else
                    arrEditMeasurePointInfo(columnIdx) = dgView.Item(columnIdx, rowIdx).Value.ToString()
                End If
            End If
        Catch ex As Exception
            Return
        Finally
            ' Reset even after an exception, so a later combo event is not sent to the column of a
            ' finished edit.
            inputColumnNo = ColumnNo.NON

        End Try
    End Sub

#End Region  'コンボボックスセレクト実行処理

#End Region  '表示項目イベント

#Region "計測点削除：選択行の削除"

    ''' <summary>
    ''' 計測点情報リスト 選択行の削除 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub MeasurePointDataGrid_UserDeletingRow(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowCancelEventArgs) Handles MeasurePointDataGrid.UserDeletingRow
        Try
            Dim rowItemInfo As String()
            Dim row As DataGridViewRow
            Dim columnIdx As Integer

            ' Only fully selected rows are in SelectedRows, so a lone selected cell leaves the
            ' data alone.
            If MeasurePointDataGrid.SelectedRows.Count > 0 Then
                For Each row In MeasurePointDataGrid.SelectedRows
                    rowItemInfo = CType(editMeasureInfoList(row.Index), String())

                    ' Each cell and its working copy are blanked. Save_MeasurePointList then sees
                    ' an empty changed row and clears the point under its original terminal.
                    For columnIdx = 0 To ColumnNo.registers
                        row.Cells(columnIdx).Value = String.Empty
                        rowItemInfo(columnIdx) = row.Cells(columnIdx).Value.ToString()
                    Next

                    ' The row falls back to free-field mode. Its combo items stay as they were
                    ' until a terminal is chosen again.
                    termTypeRegist(row.Index) = False

                Next
            End If

        Catch ex As Exception
            Return
        Finally
            ' Cancelled even after an exception, so no row is ever removed and the
            ' row-to-point-number mapping stays intact.
            e.Cancel = True
        End Try
    End Sub

    ''' <summary>
    ''' 計測点情報リスト [Del]キー押下：選択行の削除
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub MeasurePointDataGrid_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MeasurePointDataGrid.KeyDown
        ' [Del]
        If e.KeyData = Keys.Delete Then
            ' Delete goes through the same blanking. That handler uses SelectedRows, not the row
            ' passed in the event args.
            MeasurePointDataGrid_UserDeletingRow(sender, New DataGridViewRowCancelEventArgs(MeasurePointDataGrid.CurrentRow))
        End If
    End Sub

#End Region  '計測点削除：選択行の削除

#End Region

    ''' <summary>
    ''' datagridview例外回避
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dgvList_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles MeasurePointDataGrid.DataError
        ' Handling this event at all keeps DataGridView from showing its default error dialog when
        ' a value does not fit a column's type or combo items.
        e.Cancel = False
    End Sub

#End Region  '計測点情報画面イベント

#Region "ボタン制御"

#Region "閉じるボタン"


    ''' <summary>
    ''' 閉じる
    ''' </summary>
    ''' <param name="sender">System.Object型：イベント発生元</param>
    ''' <param name="e">System.EventArgs型：イベント データを格納することをめたイベント引数</param>
    ''' <remarks>
    ''' </remarks>
    Private Sub CloseBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseBtn.Click
        Try
            Dim result As DialogResult
            Dim messageText As String

            '編集前と編集後に差異がある場合は確認する
            If Chk_MeasurePointInfo() Then
                messageText = gClsStrings.GetStrings("ID0902018")
                result = MessageBox.Show(messageText, _
                                                 gClsStrings.GetApplicationTitle(), _
                                                 MessageBoxButtons.YesNo, _
                                                 MessageBoxIcon.Question, _
                                                 MessageBoxDefaultButton.Button2)
                If result = DialogResult.Yes Then
                    Me.Close()
                End If
            Else
                Me.Close()
            End If

        Catch ex As Exception

            Return
        Finally

        End Try
    End Sub

#End Region

#Region "CSV出力ボタン"


    ''' <summary>
    ''' csvエクスポート
    ''' </summary>
    ''' <param name="sender">System.Object型：イベント発生元</param>
    ''' <param name="e">System.EventArgs型：イベント データを格納することをめたイベント引数</param>
    ''' <remarks>
    ''' </remarks>
    Private Sub ExportCSVBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportCSVBtn.Click
        ' Writes the grid as shown: the header, then all MaxPoints rows, with blank rows included
        ' as bare commas. A value holding a comma, quote or line break is quoted.
        Try

            ' The dialog starts with no folder or name and offers only .csv. RestoreDirectory puts
            ' the process's current folder back after the dialog.
            Dim sfd As New SaveFileDialog
            Dim result As DialogResult
            Dim writeFileName As String
            'ファイル指定ダイアログ
            'ディレクトリ：指定なし（カレントディレクトリ）
            sfd.InitialDirectory = ""
            'ファイル名：初期値なし
            sfd.FileName = ""
            'フィルタ・ファイルの種類：csv
            sfd.Filter = "*.csv|*.csv"
            'フィルターインデックス：csv
            sfd.FilterIndex = 0
            'ダイアログボックスタイトル
            sfd.Title = gClsStrings.GetStrings("ID0902014")
            'ディレクトリを復元
            sfd.RestoreDirectory = True

            'csv作成用
            Dim strBuilderCsv As New System.Text.StringBuilder

            'ダイアログ実行
            result = sfd.ShowDialog()

            If result = DialogResult.OK Then
                '・作成
                Dim idxCol As Integer
                Dim idxRow As Integer

                'ヘッダー行
                For idxCol = 0 To ColumnNo.registers
                    ' Header texts are joined with commas as they are, without EscapeCsvField. The
                    ' line break follows the column whose index is Columns.Count - 1.
                    Select Case idxCol
                        Case 0
                            strBuilderCsv.Append(MeasurePointDataGrid.Columns(idxCol).HeaderText.ToString())
                        Case MeasurePointDataGrid.Columns.Count - 1
                            '改行
                            strBuilderCsv.Append("," + MeasurePointDataGrid.Columns(idxCol).HeaderText.ToString() + vbCrLf)
                        Case Else
                            strBuilderCsv.Append("," + MeasurePointDataGrid.Columns(idxCol).HeaderText.ToString())
                    End Select
                Next

                '行は行数分
                For idxRow = 0 To MeasurePointDataGrid.Rows.Count - 1
                    For idxCol = 0 To ColumnNo.registers
                        Select Case idxCol
                            Case 0
                                strBuilderCsv.Append(EscapeCsvField(MeasurePointDataGrid.Rows(idxRow).Cells(idxCol).Value.ToString()))
                            Case 10
                                '改行
                                strBuilderCsv.Append("," + EscapeCsvField(MeasurePointDataGrid.Rows(idxRow).Cells(idxCol).Value.ToString()) + vbCrLf)
                            Case Else
                                strBuilderCsv.Append("," + EscapeCsvField(MeasurePointDataGrid.Rows(idxRow).Cells(idxCol).Value.ToString()))
                        End Select
                    Next
                Next

                '出力するCSVファイル名
                writeFileName = sfd.FileName

                Dim sw As StreamWriter
                Try
                    ' False overwrites an existing file. The inner Try reports write errors and
                    ' still disposes the writer; the outer one reports failures to open the file.
                    sw = New StreamWriter(writeFileName, False, System.Text.Encoding.GetEncoding("utf-8"))
                    Try
                        sw.Write(strBuilderCsv.ToString())
                    Catch ex As Exception
                        MessageBox.Show(ex.Message, _
                                        gClsStrings.GetApplicationTitle(), _
                                        MessageBoxButtons.OK, _
                                        MessageBoxIcon.Error)

                    Finally
                        sw.Dispose()
                    End Try

                Catch eWrite As Exception
                    MessageBox.Show(eWrite.Message, _
                                    gClsStrings.GetApplicationTitle(), _
                                    MessageBoxButtons.OK, _
                                    MessageBoxIcon.Error)
                End Try

            End If

        Catch ex As Exception
            Return
        Finally

        End Try
    End Sub

#End Region

#End Region 'ボタン制御

#Region "計測点情報チェック"

#Region "登録前チェック"
    ''' <summary>
    ''' 登録前の重複チェック
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function DupChk_MeasurePointName() As Boolean
        Try

            Dim rowIdx, columnIdx As Integer
            rowIdx = MeasurePointDataGrid.CurrentCellAddress.Y
            columnIdx = MeasurePointDataGrid.CurrentCellAddress.X

            ' combination maps row index to name, and ContainsValue scans it, so the first row
            ' with a name keeps it. Each later duplicate sets errRowIdx, so the last one is
            ' focused. For example, rows 3 and 7 both named "P1" focus row 7, which is point 8.
            Dim combination As New Hashtable
            Dim blnDupItem As Boolean = True
            Dim errRowIdx As Integer = columnIdx
            Dim rowIndex As Integer
            Dim measPointInfo As String()

            For rowIndex = 0 To maxPointNum
                measPointInfo = CType(editMeasureInfoList(rowIndex), String())

                ' Rows without a name are skipped, so any number of blank rows never count as
                ' duplicates.
                If String.IsNullOrEmpty(measPointInfo(0)) Then
                    Continue For
                End If

                If combination.ContainsValue(measPointInfo(0)) = False Then
                    combination.Add(rowIndex, measPointInfo(0))
                Else
                    errRowIdx = rowIndex
                    blnDupItem = False
                End If
            Next

            ' On a duplicate, the current selection is cleared and the grid scrolls to the name
            ' cell of the reported row.
            If Not blnDupItem Then
                MeasurePointDataGrid(columnIdx, rowIdx).Selected = False                    '現在フォーカスのあるCellの選択状態を解除
                MeasurePointDataGrid(0, errRowIdx).Selected = True                          '計測点名にフォーカスをセット
                MeasurePointDataGrid.CurrentCell = MeasurePointDataGrid(0, errRowIdx)       '記載ミスのあるRowまでスクロールバーを持っていく
                MeasurePointDataGrid.FirstDisplayedScrollingColumnIndex = ColumnNo.measurePointName
                MeasurePointDataGrid.FirstDisplayedScrollingRowIndex = errRowIdx
            End If
            Return blnDupItem

        Catch ex As Exception
            ' An exception lets the blank check and registration go on.
            Return True     '異常時True：処理を止めないため
        Finally
        End Try
    End Function

    '「空白のチェック」
    ''' <summary>
    '   登録前の空白チェック
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function BlankChk_MeasurePointInfo() As Boolean

        Try
            Dim rowIdx As Integer   'フォーカスのある列
            Dim columnIdx As Integer    'フォーカスのある行
            Dim rowIndex As Integer
            Dim columnIndex As Integer
            Dim measPointInfo As String()
            Dim strMeasureNum As String
            Dim codVal As String
            Dim measureInfo As ArrayList
            Dim noUseString As String

            ' The indexer below receives X then Y, which addresses the current cell in the grid's
            ' column-then-row order.
            columnIdx = MeasurePointDataGrid.CurrentCellAddress.Y
            rowIdx = MeasurePointDataGrid.CurrentCellAddress.X

            For rowIndex = 0 To maxPointNum
                measPointInfo = CType(editMeasureInfoList(rowIndex), String())

                'rowが空でなければ
                If RegistChk_MeasurePointInfo(measPointInfo) Then
                    If String.IsNullOrEmpty(measPointInfo(ColumnNo.measurePointName)) Then
                        'ColumnNo.measurePointNameの値が空の場合，そのセルにフォーカスを設定する
                        MeasurePointDataGrid(rowIdx, columnIdx).Selected = False                                    '現在フォーカスのあるCellの選択状態を解除
                        MeasurePointDataGrid(ColumnNo.measurePointName, rowIndex).Selected = True                   '計測点名にフォーカスをセット
                        MeasurePointDataGrid.CurrentCell = MeasurePointDataGrid(ColumnNo.measurePointName, rowIndex)    '記載ミスのあるRowまでスクロールバーを持っていく
                        MeasurePointDataGrid.FirstDisplayedScrollingColumnIndex = ColumnNo.measurePointName
                        MeasurePointDataGrid.FirstDisplayedScrollingRowIndex = rowIndex

                        Return False
                    ElseIf String.IsNullOrEmpty(measPointInfo(ColumnNo.terminalName)) Then
                        'ColumnNo.terminalNameの値が空の場合，そのセルにフォーカスを設定する
                        MeasurePointDataGrid(rowIdx, columnIdx).Selected = False                                    '現在フォーカスのあるCellの選択状態を解除
                        MeasurePointDataGrid(ColumnNo.terminalName, rowIndex).Selected = True                       '端末名にフォーカスをセット
                        MeasurePointDataGrid.CurrentCell = MeasurePointDataGrid(ColumnNo.terminalName, rowIndex)        '記載ミスのあるRowまでスクロールバーを持っていく
                        MeasurePointDataGrid.FirstDisplayedScrollingColumnIndex = ColumnNo.terminalName
                        MeasurePointDataGrid.FirstDisplayedScrollingRowIndex = rowIndex

                        Return False
                    ElseIf String.IsNullOrEmpty(measPointInfo(ColumnNo.circuitNum)) Then
                        'ColumnNo.circuitNumの値が空の場合，そのセルにフォーカスを設定する
                        MeasurePointDataGrid(rowIdx, columnIdx).Selected = False                                    '現在フォーカスのあるCellの選択状態を解除
                        MeasurePointDataGrid(ColumnNo.circuitNum, rowIndex).Selected = True                       '回路番号にフォーカスをセット
                        MeasurePointDataGrid.CurrentCell = MeasurePointDataGrid(ColumnNo.circuitNum, rowIndex)        '記載ミスのあるRowまでスクロールバーを持っていく
                        MeasurePointDataGrid.FirstDisplayedScrollingColumnIndex = ColumnNo.circuitNum
                        MeasurePointDataGrid.FirstDisplayedScrollingRowIndex = rowIndex

                        Return False
                    ElseIf String.IsNullOrEmpty(measPointInfo(ColumnNo.measureItem)) Then
                        'ColumnNo.measureItemの値が空の場合，そのセルにフォーカスを設定する
                        MeasurePointDataGrid(rowIdx, columnIdx).Selected = False                                        '現在フォーカスのあるCellの選択状態を解除
                        MeasurePointDataGrid(ColumnNo.measureItem, rowIndex).Selected = True                            '項目にフォーカスをセット
                        MeasurePointDataGrid.CurrentCell = MeasurePointDataGrid(ColumnNo.measureItem, rowIndex)         '記載ミスのあるRowまでスクロールバーを持っていく
                        MeasurePointDataGrid.FirstDisplayedScrollingColumnIndex = ColumnNo.measureItem
                        MeasurePointDataGrid.FirstDisplayedScrollingRowIndex = rowIndex

                        Return False
                    End If

                    ' For rows with model data, multiplier and decimal places are required only
                    ' when the item's flag is "0". The other fields were filled from the item.
                    If termTypeRegist(rowIndex) Then
                        'データ
                        Dim measureValues As String()
                        measureValues = CType(editMeasureInfoList(rowIndex), String())

                        ' measureValues is the same array as measPointInfo. Element 1 is the
                        ' terminal name and element 3 the item name, the keys for model code and
                        ' measure number.
                        codVal = codeHashTable(measureValues(1)).ToString()
                        strMeasureNum = measNoHashTable(rowIndex)(measPointInfo(3)).ToString()

                        measureInfo = gClsModelInfo.GetMeasureItem(codVal, strMeasureNum)

                        '項目の設定が「0」の場合のみ，以下のチェックが有効
                        ' 乗率
                        ' 小数点位置
                        If measureInfo(5).ToString().Equals("0") Then
                            If String.IsNullOrEmpty(measPointInfo(ColumnNo.multiplier)) Then
                                MeasurePointDataGrid(rowIdx, columnIdx).Selected = False                                    '現在フォーカスのあるCellの選択状態を解除
                                MeasurePointDataGrid(ColumnNo.multiplier, rowIndex).Selected = True                       '乗率にフォーカスをセット
                                MeasurePointDataGrid.CurrentCell = MeasurePointDataGrid(ColumnNo.multiplier, rowIndex)        '記載ミスのあるRowまでスクロールバーを持っていく
                                MeasurePointDataGrid.FirstDisplayedScrollingColumnIndex = ColumnNo.multiplier
                                MeasurePointDataGrid.FirstDisplayedScrollingRowIndex = rowIndex

                                Return False
                            ElseIf String.IsNullOrEmpty(measPointInfo(ColumnNo.decimalPlace)) Then
                                MeasurePointDataGrid(rowIdx, columnIdx).Selected = False                                    '現在フォーカスのあるCellの選択状態を解除
                                MeasurePointDataGrid(ColumnNo.decimalPlace, rowIndex).Selected = True                       '小数点以下桁数にフォーカスをセット
                                MeasurePointDataGrid.CurrentCell = MeasurePointDataGrid(ColumnNo.decimalPlace, rowIndex)        '記載ミスのあるRowまでスクロールバーを持っていく
                                MeasurePointDataGrid.FirstDisplayedScrollingColumnIndex = ColumnNo.decimalPlace
                                MeasurePointDataGrid.FirstDisplayedScrollingRowIndex = rowIndex

                                Return False
                            End If
                        End If
                    Else
                        'フレーム
                        For columnIndex = ColumnNo.unit To ColumnNo.registers
                            If String.IsNullOrEmpty(measPointInfo(columnIndex)) Then
                                '値が空の場合，そのセルにフォーカスを設定する
                                If columnIndex <> ColumnNo.unit Then
                                    ' 型
                                    If columnIndex = ColumnNo.maxConutValue Then
                                        noUseString = gClsStrings.GetStrings("ID0902012")
                                        If (measPointInfo(ColumnNo.measureType)).Equals(noUseString) Then
                                            Continue For
                                        Else

                                            MeasurePointDataGrid(rowIdx, columnIdx).Selected = False                                    '現在フォーカスのあるCellの選択状態を解除
                                            MeasurePointDataGrid(columnIndex, rowIndex).Selected = True                       '該当セルにフォーカスをセット
                                            MeasurePointDataGrid.CurrentCell = MeasurePointDataGrid(columnIndex, rowIndex)        '記載ミスのあるRowまでスクロールバーを持っていく
                                            MeasurePointDataGrid.FirstDisplayedScrollingColumnIndex = columnIndex
                                            MeasurePointDataGrid.FirstDisplayedScrollingRowIndex = rowIndex

                                            Return False
                                        End If
                                    Else
                                        MeasurePointDataGrid(rowIdx, columnIdx).Selected = False                                    '現在フォーカスのあるCellの選択状態を解除
                                        MeasurePointDataGrid(columnIndex, rowIndex).Selected = True                       '該当セルにフォーカスをセット
                                        MeasurePointDataGrid.CurrentCell = MeasurePointDataGrid(columnIndex, rowIndex)        '記載ミスのあるRowまでスクロールバーを持っていく
                                        MeasurePointDataGrid.FirstDisplayedScrollingColumnIndex = columnIndex
                                        MeasurePointDataGrid.FirstDisplayedScrollingRowIndex = rowIndex

                                        Return False
                                    End If

                                End If
                            End If
                        Next
                    End If
                End If
            Next

            ' Reached only when every non-empty row passed.
            Return True     '正常時True：処理を止めないため

        Catch ex As Exception
            Return True     '異常時True：処理を止めないため
        Finally

        End Try

    End Function

    ''' <summary>
    ''' 登録既存チェック
    ''' </summary>
    ''' <param name="measInfo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function RegistChk_MeasurePointInfo(ByVal measInfo As String()) As Boolean

        ' True when any of the 11 fields is non-empty. The checks and the save use this to tell
        ' rows in use from blank ones.
        Dim itemIdx As Integer

        For itemIdx = 0 To ColumnNo.registers
            If Not String.IsNullOrEmpty(measInfo(itemIdx)) Then
                Return True
            End If
        Next

        Return False

    End Function

#End Region '登録前チェック

#End Region '計測点情報チェック

#Region "計測点情報保存"
    ''' <summary>
    ''' 計測点情報保存ボタン
    ''' </summary>
    ''' <param name="sender">System.Object型：イベント発生元</param>
    ''' <param name="e">System.EventArgs型：イベント データを格納することをめたイベント引数</param>
    ''' <remarks>
    ''' </remarks>
    Private Sub RegisterBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RegisterBtn.Click
        Try

#Region "初期状態"
            Dim dlgRet As DialogResult
            Dim dlgMessage As String
            Dim blnChk As Boolean = False

            Dim dataReqThreadStatus As Integer = -1

            '登録押下固定
            Me.Enabled = False
#End Region '初期状態

#Region "計測点名に重複・空白がある場合"

            blnChk = False

            '計測点名の重複チェック
            blnChk = DupChk_MeasurePointName()

            If blnChk Then
                '空白のチェック
                blnChk = BlankChk_MeasurePointInfo()

            End If

            If Not blnChk Then
                dlgMessage = gClsStrings.GetStrings("ID0902015")
                dlgRet = MessageBox.Show(dlgMessage, _
                                         gClsStrings.GetApplicationTitle(), _
                                         MessageBoxButtons.OK, _
                                         MessageBoxIcon.Exclamation, _
                                         MessageBoxDefaultButton.Button1)

                Return

            End If

#End Region '計測点名に重複・空白がある場合

#Region "変更がない場合"

            '変更なし
            If Not Chk_MeasurePointInfo() Then
                Return
            End If

#End Region '変更がない場合

#Region "計測点情報を保存する"

            'フォルダチェック
            Dim exeDir As String
            Dim logDir As String
            exeDir = My.Application.Info.DirectoryPath
            logDir = Path.Combine(exeDir, "LogData")

            ' The LogData folder under the program folder is handled only if it exists. Without it
            ' the data-request thread is not stopped.
            If Directory.Exists(logDir) Then
                '/LogDataディレクトリが作成されている
                If CheckExistFile(logDir) Then
                    'ファイル元々存在する場合

                    Dim answer As DialogResult
                    dlgMessage = gClsStrings.GetStrings("ID0902016")
                    answer = MessageBox.Show(dlgMessage, _
                                             gClsStrings.GetApplicationTitle(), _
                                             MessageBoxButtons.YesNoCancel, _
                                             MessageBoxIcon.Question, _
                                             MessageBoxDefaultButton.Button3)
                    ' Cancel aborts the save. Yes opens the folder and shows a notice before going
                    ' on. No goes straight on.
                    Select Case answer
                        Case DialogResult.Cancel
                            '中止して画面にもどる
                            Exit Sub
                        Case DialogResult.Yes
                            '「はい」のとき、エクスプローラを表示する
                            OpenExplorer(logDir)
                            dlgMessage = gClsStrings.GetStrings("ID0902017")
                            dlgRet = MessageBox.Show(dlgMessage, _
                                                     gClsStrings.GetApplicationTitle(), _
                                                     MessageBoxButtons.OK, _
                                                     MessageBoxIcon.Question)
                    End Select

                End If

                'データ要求スレッドを停止します。
                FrmMain.DataReqAcquisitionThreadStop()
                dataReqThreadStatus = 1

                '/LogData内のファイルを削除する
                If Not DeleteFile(logDir) Then
                    '消せなかった場合処理中断
                    If dataReqThreadStatus = 1 Then
                        FrmMain.DataReqAcquisitionThreadStart()
                    End If
                    Exit Sub
                End If
            End If

            Save_MeasurePointList()

            ' Restarted only when this method stopped it.
            If dataReqThreadStatus = 1 Then
                FrmMain.DataReqAcquisitionThreadStart()
            End If

            '設定終了フラグ
            gblnSetteiEndFlg = True

#End Region '計測点情報を保存する

        Catch ex As Exception
            '例外が発生したときの処理
            Return
        Finally
            '登録解除
            Me.Enabled = True

        End Try

    End Sub

    ''' <summary>
    ''' 計測点情報保存処理
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Save_MeasurePointList()

        ' The whole configuration is copied before any SetPoint, so a failed write or an exception
        ' puts every point back as it was.
        Dim backupConfig As ClsConfigInfo

        backupConfig = gClsConfigInfo.DeepCopy()

        Dim strTermID As String
        Dim strMeasNo As String
        Dim termInfo As Boolean

        Try

            Dim editMeasurePointInfo As String()
            Dim firstMeasurePointInfo As String()
            Dim runPoint As Integer

            Dim stringCircuitCheckUA As String
            Dim stringCircuitMainWayU As String

            Dim changListNum As ArrayList
            Dim iChangListNum As Integer
            Dim rowIdx As Integer

            ' Only rows that differ from the snapshot are written, in ascending row order.
            changListNum = Make_ChangeList()

            '変更のあった行をすべてみていく
            For iChangListNum = 0 To changListNum.Count - 1
                rowIdx = CInt(changListNum(iChangListNum))

                editMeasurePointInfo = CType(editMeasureInfoList(rowIdx), String())
                firstMeasurePointInfo = CType(firstMeasureInfoList(rowIdx), String())
                stringCircuitCheckUA = gClsStrings.GetStrings("ID0902012")
                stringCircuitMainWayU = gClsStrings.GetStrings("ID0902013")

                '型
                If editMeasurePointInfo(7).Equals(stringCircuitCheckUA) Then
                    strTermID = "0"
                ElseIf editMeasurePointInfo(7).Equals(stringCircuitMainWayU) Then
                    strTermID = "1"
                Else
                    strTermID = ""
                End If

                ' Rows with model data store the item's measure number. Free-field rows store "0",
                ' which Make_MeasurePointList reads as the free-field path.
                If termTypeRegist(rowIdx) Then
                    '端末の場合
                    strMeasNo = measNoHashTable(rowIdx)(editMeasurePointInfo(ColumnNo.measureItem)).ToString()
                Else
                    '枠の場合
                    strMeasNo = "0"
                End If

                Dim strTmnNo As String
                strTmnNo = String.Empty

                ' A row in use is written under the terminal now chosen. A row that was blanked is
                ' written under its original terminal with an empty measure number and empty
                ' fields, which clears the point. For example, blanking row 5 of terminal "T"
                ' writes point "6" under T's ID.
                If RegistChk_MeasurePointInfo(editMeasurePointInfo) Then
                    strTmnNo = termHashTable(editMeasurePointInfo(1)).ToString()
                Else
                    strTmnNo = termHashTable(firstMeasurePointInfo(1)).ToString()
                    strMeasNo = ""
                End If

                termInfo = gClsConfigInfo.SetPoint(strTmnNo, (rowIdx + 1).ToString(), editMeasurePointInfo(ColumnNo.measurePointName), _
                                    strMeasNo, editMeasurePointInfo(ColumnNo.registerAddress), _
                                    editMeasurePointInfo(ColumnNo.registers), strTermID, _
                                    editMeasurePointInfo(ColumnNo.unit), editMeasurePointInfo(ColumnNo.multiplier), _
                                    editMeasurePointInfo(ColumnNo.decimalPlace), editMeasurePointInfo(ColumnNo.maxConutValue), _
                                    editMeasurePointInfo(ColumnNo.circuitNum))

                ' When a kept row moved to another terminal, the point number is also blanked
                ' under the old terminal. The new terminal's entry has already been written.
                If RegistChk_MeasurePointInfo(editMeasurePointInfo) AndAlso RegistChk_MeasurePointInfo(firstMeasurePointInfo) Then
                    If Not firstMeasurePointInfo(1).ToString().Equals(editMeasurePointInfo(1).ToString()) Then
                        '端末に変更ありの場合､データを削除
                        strTmnNo = termHashTable(firstMeasurePointInfo(1)).ToString()
                        termInfo = gClsConfigInfo.SetPoint(strTmnNo, (rowIdx + 1).ToString(), "", _
                                                                  "", "", _
                                                                  "", "", _
                                                                  "", "", _
                                                                  "", "", _
                                                                  "")
                    End If
                End If

            Next

            Dim strFolder As String = My.Application.Info.DirectoryPath
            Dim writError As New Exception
            Dim strConfigFile As String
            Dim retBool As Boolean

            ' The configuration file is ConfigInfo.xml in the program folder. WriteFileData
            ' reports failure through its return value and the exception object passed in.
            strConfigFile = Path.Combine(strFolder, "ConfigInfo.xml")

            '設定ファイル作成処理
            retBool = gClsConfigInfo.WriteFileData(strConfigFile, writError)

            If retBool Then

                '編集後の計測点情報を初期状態として保持する
                Dim runPointInfo As String()

                ' After a successful write, the snapshot becomes a clone of the working copy, so
                ' later closes and saves compare against what was just written.
                For runPoint = 0 To maxPointNum
                    runPointInfo = CType(editMeasureInfoList(runPoint), String())
                    firstMeasureInfoList(runPoint) = runPointInfo.Clone()

                Next

            Else
                ' A failed write restores a fresh copy of the backup rather than the backup
                ' itself, then shows the write error.
                gClsConfigInfo = backupConfig.DeepCopy()
                MessageBox.Show(writError.Message, _
                                gClsStrings.GetApplicationTitle(), _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Error)
            End If

        Catch ex As Exception
            'バックアップからリストア
            gClsConfigInfo = backupConfig.DeepCopy()
            MessageBox.Show(ex.Message, _
                            gClsStrings.GetApplicationTitle(), _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Error)
            Return
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' リスト変更差異検出
    ''' </summary>
    ''' <remarks></remarks>
    Private Function Make_ChangeList() As ArrayList

        Dim changListNum As New ArrayList
        Dim measInfo As String()
        Dim meas As String()

        Dim iRow As Integer
        Dim iColumn As Integer
        For iRow = 0 To maxPointNum
            measInfo = CType(firstMeasureInfoList(iRow), String())
            meas = CType(editMeasureInfoList(iRow), String())

            For iColumn = 0 To ColumnNo.registers
                ' One difference is enough. Exit For keeps each row index in the list once.
                If measInfo(iColumn).Equals(meas(iColumn)) = False Then
                    changListNum.Add(iRow)
                    Exit For

                End If

            Next
        Next

        Return changListNum

    End Function

#End Region '計測点情報保存

#Region "行の項目(測定項目、計測タイプ)のコンボボックス情報をセットする"

    ''' <summary>
    ''' 行の項目(測定項目、計測タイプ)のコンボボックス情報をセットする
    ''' </summary>
    ''' <param name="sender">DataGrid</param>
    ''' <param name="rowIdx">行index</param>
    ''' <remarks></remarks>
    Private Sub Set_MeasureInfoToCombo(ByVal sender As Object, ByVal rowIdx As Integer)

        Try
            Dim dgView As DataGridView
            Dim arrEditMeasPointInfo As String()

            Dim dispCombo As DataGridViewComboBoxCell
            Dim typeCombo As DataGridViewComboBoxCell
            Dim registerCombo As DataGridViewComboBoxCell
            Dim supCode As String

            dgView = CType(sender, DataGridView)

            '項目No.をクリア
            measNoHashTable(rowIdx).Clear()

            arrEditMeasPointInfo = CType(editMeasureInfoList(rowIdx), String())
            supCode = arrEditMeasPointInfo(ColumnNo.terminalName).ToString()

            '端末の型式存在チェック
            If gClsModelInfo.IsRegModelName(supCode) Then

                '測定項目
                dispCombo = CType(dgView(ColumnNo.measureItem, rowIdx), DataGridViewComboBoxCell)

                '計測タイプ
                typeCombo = CType(dgView(ColumnNo.measureType, rowIdx), DataGridViewComboBoxCell)

                'レジスタ数
                registerCombo = CType(dgView(ColumnNo.registers, rowIdx), DataGridViewComboBoxCell)

                '端末の型式が存在する旨のフラグを立てる
                termTypeRegist(rowIdx) = True

                '測定項目クリア
                dispCombo.Items.Clear()
                typeCombo.Items.Clear()
                'レジスタ数クリア
                registerCombo.Items.Clear()

                Dim comboBoxSize As SizeF

                'キャッシュの有無確認
                If mCacheCombo.ContainsKey(codeHashTable(supCode).ToString()) Then
                    Dim cacheList As ArrayList

                    cacheList = CType(mCacheCombo(codeHashTable(supCode).ToString()), ArrayList)

                    measNoHashTable(rowIdx) = CType(CType(cacheList(0), Hashtable).Clone(), Hashtable)

                    dispCombo.Items.AddRange(CType(cacheList(1), ArrayList).ToArray())
                    dispCombo.DropDownWidth = CType(cacheList(2), Integer)

                    typeCombo.Items.AddRange(CType(cacheList(3), ArrayList).ToArray())
                    typeCombo.DropDownWidth = CType(cacheList(4), Integer)

                    registerCombo.Items.AddRange(CType(cacheList(5), ArrayList).ToArray())
                    registerCombo.DropDownWidth = CType(cacheList(6), Integer)

                    Return
                End If

                Dim itemIdList As ArrayList
                Dim itemValue As ArrayList

                '計測項目IDリスト取得
                itemIdList = gClsModelInfo.GetMeasureItemIdList(codeHashTable(supCode).ToString())

                ' Each item name is added once. A repeated name keeps the measure number of its
                ' first item, which also keeps Hashtable.Add from throwing.
                If itemIdList.Count > 0 Then
                    For Each measurePointId As String In itemIdList
                        '計測項目情報取得
                        itemValue = gClsModelInfo.GetMeasureItem(codeHashTable(supCode).ToString(), measurePointId)

                        If itemValue.Count > 0 Then
                            '測定項目

                            If dispCombo.Items.IndexOf(itemValue(0)) < 0 Then
                                dispCombo.Items.Add(itemValue(0))
                                '測定項目キー、計測ポジション
                                measNoHashTable(rowIdx).Add(itemValue(0), measurePointId)

                                '横スクロールバーが出ていても問題ないように、サイズを増やしておく.
                                comboBoxSize = TextRenderer.MeasureText(itemValue(0).ToString(), dgView.Font)
                                If dispCombo.DropDownWidth < comboBoxSize.Width + dgView.Font.Size * 3 Then
                                    dispCombo.DropDownWidth = CInt(comboBoxSize.Width + dgView.Font.Size * 3)
                                End If
                            End If

                            ' Type choices are collected from the item codes: "0" adds the
                            ' ID0902012 text and "1" the ID0902013 text. Other codes add nothing.
                            If itemValue(3).ToString().Equals("0") Then
                                Dim noUseString As String
                                noUseString = gClsStrings.GetStrings("ID0902012")
                                If typeCombo.Items.IndexOf(noUseString) < 0 Then
                                    typeCombo.Items.Add(noUseString)

                                    comboBoxSize = TextRenderer.MeasureText(noUseString, dgView.Font)
                                    If typeCombo.DropDownWidth < comboBoxSize.Width + dgView.Font.Size * 3 Then
                                        typeCombo.DropDownWidth = CInt(comboBoxSize.Width + dgView.Font.Size * 3)
                                    End If
                                End If
                            ElseIf itemValue(3).ToString().Equals("1") Then
                                Dim omoteString As String
                                omoteString = gClsStrings.GetStrings("ID0902013")
                                If typeCombo.Items.IndexOf(omoteString) < 0 Then
                                    typeCombo.Items.Add(omoteString)

                                    comboBoxSize = TextRenderer.MeasureText(omoteString, dgView.Font)
                                    If typeCombo.DropDownWidth < comboBoxSize.Width + dgView.Font.Size * 3 Then
                                        typeCombo.DropDownWidth = CInt(comboBoxSize.Width + dgView.Font.Size * 3)
                                    End If
                                End If
                            End If

                            'レジスタ数
                            If registerCombo.Items.IndexOf(itemValue(2)) < 0 Then
                                registerCombo.Items.Add(itemValue(2))

                                comboBoxSize = TextRenderer.MeasureText(itemValue(2).ToString(), dgView.Font)
                                If registerCombo.DropDownWidth < comboBoxSize.Width + dgView.Font.Size * 3 Then
                                    registerCombo.DropDownWidth = CInt(comboBoxSize.Width + dgView.Font.Size * 3)
                                End If
                            End If

                        End If
                    Next
                End If

                ' Cache entries are stored by position: 0 map, 1 items, 2 item width, 3 types, 4
                ' type width, 5 register counts, 6 register width. The cache-hit branch above
                ' reads them in the same order.
                Dim cacheValues As ArrayList
                cacheValues = New ArrayList

                cacheValues.Add(measNoHashTable(rowIdx).Clone())
                cacheValues.Add(New ArrayList(dispCombo.Items))
                cacheValues.Add(dispCombo.DropDownWidth)
                cacheValues.Add(New ArrayList(typeCombo.Items))
                cacheValues.Add(typeCombo.DropDownWidth)
                cacheValues.Add(New ArrayList(registerCombo.Items))
                cacheValues.Add(registerCombo.DropDownWidth)

                mCacheCombo.Add(codeHashTable(supCode).ToString(), cacheValues)
            Else
                '端末の型式が存在しない旨のフラグを立てる
                termTypeRegist(rowIdx) = False
                Dim dispString As String
                Dim omoteString As String
                Dim cboComboDropDownWidth As SizeF
                '枠
                '項目
                dispCombo = CType(dgView(ColumnNo.measureItem, rowIdx), DataGridViewComboBoxCell)
                '計測タイプ
                typeCombo = CType(dgView(ColumnNo.measureType, rowIdx), DataGridViewComboBoxCell)
                'レジスタ数
                registerCombo = CType(dgView(ColumnNo.registers, rowIdx), DataGridViewComboBoxCell)

                '項目クリア
                dispString = gClsStrings.GetStrings("ID0902011")
                ' Free-field rows get one generic item, both type texts and register counts "1"
                ' and "2". Widths are measured from the texts, with "1" standing for both counts
                ' since they are equally wide.
                dispCombo.Items.Clear()
                dispCombo.Items.Add(dispString)

                ' DropDownWidth = 1番広い項目の表示幅です。
                cboComboDropDownWidth = TextRenderer.MeasureText(dispString, dgView.Font)
                dispCombo.DropDownWidth = CInt(cboComboDropDownWidth.Width + dgView.Font.Size * 3)

                '計測タイプ
                Dim noUseString As String
                noUseString = gClsStrings.GetStrings("ID0902012")
                omoteString = gClsStrings.GetStrings("ID0902013")

                typeCombo.Items.Clear()
                typeCombo.Items.Add(noUseString)

                ' DropDownWidth = 1番広い項目の表示幅です。
                cboComboDropDownWidth = TextRenderer.MeasureText(noUseString, dgView.Font)
                typeCombo.DropDownWidth = CInt(cboComboDropDownWidth.Width + dgView.Font.Size * 3)

                typeCombo.Items.Add(omoteString)
                cboComboDropDownWidth = TextRenderer.MeasureText(omoteString, dgView.Font)
                If typeCombo.DropDownWidth < cboComboDropDownWidth.Width + dgView.Font.Size * 3 Then
                    typeCombo.DropDownWidth = CInt(cboComboDropDownWidth.Width + dgView.Font.Size * 3)
                End If

                'レジスタ数
                registerCombo.Items.Clear()
                registerCombo.Items.Add("1")
                registerCombo.Items.Add("2")

                ' DropDownWidth = 1番広い項目の表示幅です。
                cboComboDropDownWidth = TextRenderer.MeasureText("1", dgView.Font)
                registerCombo.DropDownWidth = CInt(cboComboDropDownWidth.Width + dgView.Font.Size * 3)
            End If

        Catch ex As Exception
            Return
        Finally

        End Try
    End Sub

#End Region

#Region "計測点情報変更有無"

    ''' <summary>
    ''' 計測点情報変更有無
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Chk_MeasurePointInfo() As Boolean
        Try
            Dim rowIdx As Integer
            Dim firstArrMeasureInfo As String()
            Dim EditArrMeasureInfo As String()
            Dim columnIdx As Integer

            ' Returns True at the first cell that differs and False when all match. An exception
            ' also gives False, so a failed comparison counts as no change.
            For rowIdx = 0 To maxPointNum
                firstArrMeasureInfo = CType(firstMeasureInfoList(rowIdx), String())
                EditArrMeasureInfo = CType(editMeasureInfoList(rowIdx), String())
                For columnIdx = 0 To ColumnNo.registers
                    If firstArrMeasureInfo(columnIdx).Equals(EditArrMeasureInfo(columnIdx)) = False Then
                        Return True
                    End If
                Next
            Next

            Return False

        Catch ex As Exception
            Return False

        Finally

        End Try

    End Function

#End Region '計測点情報変更有無

#Region "選択中端末名の設定されている回路数をコンボボックスにセットする"

    ''' <summary>
    ''' 選択中端末名の設定されている回路数をコンボボックスにセットする
    ''' </summary>
    ''' <param name="sender">DataGridView</param>
    ''' <param name="rowIdx">行index</param>
    ''' <param name="measurecbo">選択中端末名</param>
    ''' <param name="blnChangeflg">選択端末変更の場合、TRUE</param>
    ''' <remarks></remarks>
    Private Sub Set_CircuitNumCombo(ByVal sender As Object, ByVal rowIdx As Integer, ByVal measurecbo As String, ByVal blnChangeflg As Boolean)
        Try
            Dim dgView As DataGridView
            Dim circuitCombo As DataGridViewComboBoxCell

            '端末一覧取得
            '端末名一覧リスト
            Dim terminalIdList As ArrayList
            '循環処理用端末ID
            Dim strTermID As String
            '機器情報
            Dim terminalInfo As ArrayList
            Dim StrUnitType As String    '単回路・多回路

            '循環処理用
            Dim idxCnt As Integer
            Dim circuitNum As ArrayList

            StrUnitType = ""
            dgView = CType(sender, DataGridView)
            ' The circuit choices are rebuilt from the first terminal whose name matches. If no
            ' terminal matches, such as for a blank row, the list stays empty and the cell value
            ' is untouched.
            circuitCombo = CType(dgView(ColumnNo.circuitNum, rowIdx), DataGridViewComboBoxCell)
            circuitNum = New ArrayList

            '回路選択をクリアする
            circuitCombo.Items.Clear()

            ' 端末一覧取得
            terminalIdList = gClsConfigInfo.GetTerminalIdList()

            If terminalIdList.Count > 0 Then
                For Each strTermID In terminalIdList
                    ' 端末情報取得
                    terminalInfo = gClsConfigInfo.GetTerminal(strTermID, "")

                    If terminalInfo.Count > 0 Then
                        If measurecbo = CStr(terminalInfo(0)) Then
                            StrUnitType = gClsModelInfo.GetUnitType(terminalInfo(2).ToString())
                            ' Unit type "1" lists numbered circuits. Element 0 of the circuit data
                            ' gives the count, so a count of 3 offers the first three entries of
                            ' C_TBL_CIRCUIT_NUM.
                            If 0 = String.Compare(StrUnitType, "1") Then
                                circuitNum = gClsModelInfo.GetCircuitNumAndOffsetValue(terminalInfo(2).ToString())
                                ' When element 0 is "99", the row gets only "-", set as its value,
                                ' instead of a numbered list.
                                If CType(circuitNum(0), String).Equals("99") Then
                                    circuitCombo.Items.Add(C_SINGLE_CIRCUIT)
                                    dgView(ColumnNo.circuitNum, rowIdx).Value = C_SINGLE_CIRCUIT
                                    Exit For
                                End If
                                For idxCnt = 0 To CType(circuitNum(0), Integer) - 1
                                    ' 回路番号を追加する
                                    circuitCombo.Items.Add(C_TBL_CIRCUIT_NUM(idxCnt))
                                Next
                                ' The value is cleared only on a terminal change. At load the
                                ' saved circuit number is kept.
                                If blnChangeflg Then
                                    dgView(ColumnNo.circuitNum, rowIdx).Value = String.Empty
                                End If
                            ElseIf 0 = String.Compare(StrUnitType, "0") Then
                                circuitCombo.Items.Add(C_MULTI_CIRCUIT_MAIN)
                                dgView(ColumnNo.circuitNum, rowIdx).Value = C_MULTI_CIRCUIT_MAIN
                            Else
                                circuitCombo.Items.Add(C_SINGLE_CIRCUIT)
                                dgView(ColumnNo.circuitNum, rowIdx).Value = C_SINGLE_CIRCUIT
                            End If
                            Exit For
                        End If
                    End If
                Next
            End If

        Catch ex As Exception
            Return
        End Try

    End Sub

#End Region

#Region "全行の回路番号コンボボックスをセットする"

    ''' <summary>
    ''' 全行の回路番号コンボボックスをセットする
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Set_circuitNumList_Combo()

        Try
            Dim rowIdx As Integer

            'データグリッドビュー範囲の回路数コンボボックスに設定する.
            For rowIdx = 0 To maxPointNum
                ' False keeps each row's loaded circuit number. The terminal name is read from the
                ' grid, which Disp_MeasurePointList filled.
                Set_CircuitNumCombo(MeasurePointDataGrid, rowIdx, MeasurePointDataGrid.Rows(rowIdx).Cells(ColumnNo.terminalName).Value.ToString(), False)
            Next

        Catch ex As Exception
            Return
        Finally

        End Try

    End Sub

#End Region


End Class
