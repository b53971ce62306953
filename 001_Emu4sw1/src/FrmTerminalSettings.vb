' Edits a measuring terminal's setting values in one DataGridView and writes them to, or reads
' them from, the device register by register through ClsCommTerminal. mModelCode picks between two
' layouts. "0000" gives a fixed ten-row table of address, register length and data. Any other code
' builds one row per configuration item from gClsModelInfo, with a ClsSetItemInfo in each row's
' Tag and a value/unit column pair per circuit. Load sizes the circuits, builds the columns, fills
' the rows and sets the buttons, while the shared mChangeMaskFlag keeps programmatic cell writes
' from counting as user edits. Edits pass through CellValidating and then CellValueChanged, which
' mirrors shared values, updates linked rows and raises mChangeFlag. Read and write loop circuit
' by circuit over the rows; each row's register address comes from GetTargetInfo and its scale
' from GetMultiplierValue, and every write is checked by reading it back.
Imports System.IO
Imports System.Text


''' <summary>
''' Callers set SlaveAddr, ModelCode, TerminalIdSub and ModelCodeMain before showing the form,
''' because the Load handler reads them once to choose the layout and the register base.
''' </summary>
Public Class FrmTerminalSettings

#Region "クラス定数"
    ''' <summary>
    ''' Column names of the small DataTables that feed every combo box here: the first is shown to
    ''' the user, the second is stored in the cell.
    ''' </summary>
    Private Const C_COLUMN_DISPLAY As String = "Display"
    Private Const C_COLUMN_VALUE As String = "Value"
    ''' <summary>
    ''' Column indexes of the generic "0000" layout. GetTargetInfo reads the address and length
    ''' columns through the default-layout constants 0 and 1, which point at the same columns.
    ''' </summary>
    Private Const C_MODBUS_COL_ADDR As Integer = 0
    Private Const C_MODBUS_COL_REGNUMS As Integer = 1
    Private Const C_MODBUS_COL_VALUE As Integer = 2
    ''' <summary>
    ''' In the default layout column 0 holds the item button, and circuit n uses column 2n-1 for its
    ''' value and column 2n for its unit.
    ''' </summary>
    Private Const C_DEFTERM_COL_ITEM As Integer = 0
    Private Const C_DEFTERM_COL_VALUE As Integer = 1
    Private Const C_DEFTERM_COL_SUB_VALUE As Integer = 3
    ''' <summary>
    ''' Inclusive range accepted for a register address in the generic layout, which is the full
    ''' unsigned 16-bit span.
    ''' </summary>
    Private Const C_REGADDR_MIN As Integer = 0
    Private Const C_REGADDR_MAX As Integer = 65535
    ''' <summary>
    ''' Row count of the generic table. The same number 10 is also used as an index into a sub-item
    ''' list, where element 10 names a controlling item, and as a character count for column widths.
    ''' </summary>
    Private Const C_MODBUS_ITEM_MAX As Integer = 10

    Private Const C_GENERIC_MODBUS As String = "0000"       '汎用Modbusのモデルコード
    Private Const C_LIST_MARGIN As Integer = 6              '一覧表列幅マージン

    ''' <summary>
    ''' Used in ValidateForDefTerm as the lowest column index that takes a range check, which is the
    ''' first circuit's value column.
    ''' </summary>
    Private Const C_1P2W As Integer = 1                                     '1P2W
    ''' <summary>
    ''' Row index of the first setting row when the two header rows (model name and circuit count)
    ''' come first.
    ''' </summary>
    Private Const C_SUB_ITEMS_S_INDEX As Integer = 2                         'サブアイテムの開始行インデクス

    Private Const C_IDENTIFICATION_PHASE As String = "1"            '識別相（1P2W/1P3W/3P4W）
    Private Const C_IDENTIFICATION_PRI_CUR_PHASE_3 As String = "2"  '一次電流3相表示項目の識別文字列

    ''' <summary>
    ''' Compared with sub-item element 9. A matching row keeps one value for all circuits: only the
    ''' first circuit's cell is editable, and the others are copied from it.
    ''' </summary>
    Private Const C_SHARED_TYPE As String = "1"                             'VT、減VTの設定点第一相のレジスタアドレス要素と第三相のレジスタアドレスは同じだから
    ''' <summary>
    ''' Timing for checking a write by reading it back. The first read happens after a 1500 ms
    ''' pause, then reads repeat every 200 ms until the elapsed count passes 11500 ms. That allows
    ''' at most 52 reads, at elapsed counts 1500, 1700, …, 11700.
    ''' </summary>
    Private Const C_WRITING_WAIT_TIME As Integer = 1500                     '書き込み成功後の初回待ち時間(追加:1500ms)
    Private Const C_WRITING_RTRY_WAIT_TIME As Integer = 200                 '書き込み成功後のリトライ待ち時間(間隔:200ms)
    Private Const C_WRITING_TIMEOUT As Integer = 11500                      '書き込み確認のタイムアウト時間
    ''' <summary>
    ''' Number of registers read to get a multiplier exponent in GetMultiplierValue.
    ''' </summary>
    Private Const C_MULTIP0LIER_REG_ADDR_LENGTH As String = "1"             '乗率のレジスタアドレス数
    ''' <summary>
    ''' Phase value that makes IsWrittingForI0r skip a row.
    ''' </summary>
    Private Const C_3P4W As Integer = 4
    ''' <summary>
    ''' Result code from WriteRegister that starts the busy retry loop in btnWrite_Click.
    ''' </summary>
    Private Const C_BUSY_ERRORCODE As String = "Err006"                     '機器ビジー

    'ME96SS-VERB用
    Private Const C_WRITING_WAIT_TIME_ME96SS_VERB As Integer = 1500                     '書き込み成功後の初回待ち時間(追加:1500ms)
    Private Const C_WRITING_TIMEOUT_ME96SS_VERB As Integer = 7500                      '書き込み確認のタイムアウト時間
    Private Const C_WRITING_RTRY_WAIT_TIME_ME96SS_VERB As Integer = 200                 '書き込み成功後のリトライ待ち時間(間隔:200ms)

#End Region

#Region "クラス構造体"
    ''' <summary>設定項目情報クラス</summary>
    ''' <remarks></remarks>
    Private Class ClsSetItemInfo
        ''' <summary>選択中のサブアイテム（cmbSelに表示している値）のインデックス</summary>
        Private mSelIndex As Integer
        ''' <summary>選択中のサブアイテムの項目ID</summary>
        Private mSetId As String
        ''' <summary>選択可能なサブアイテムの一覧</summary>
        Private mSubItems As List(Of ArrayList)
        ''' <summary>
        ''' Position in SubItems of the variant the row currently shows. Clicking the item button
        ''' cycles it, and every lookup of row data goes through it.
        ''' </summary>
        Public Property SelIndex() As Integer
            Get
                Return mSelIndex
            End Get
            Set(ByVal value As Integer)
                mSelIndex = value
            End Set
        End Property
        ''' <summary>
        ''' Item id shared by all variants in SubItems. LinkItemIdSetItemSet compares it with
        ''' element 10 of other rows.
        ''' </summary>
        Public Property SetId() As String
            Get
                Return mSetId
            End Get
            Set(ByVal value As String)
                mSetId = value
            End Set
        End Property
        ''' <summary>
        ''' Each entry has the sub-item id at element 0, followed by the fields GetConfigItem
        ''' returned. So an index into an entry is one higher than the same field's index in the raw
        ''' GetConfigItem list.
        ''' </summary>
        Public Property SubItems() As List(Of ArrayList)
            Get
                Return mSubItems
            End Get
            Set(ByVal value As List(Of ArrayList))
                mSubItems = value
            End Set
        End Property
    End Class
#End Region

#Region "クラス変数"
    ''' <summary>アプリケーションタイトル</summary>
    Private mAppTitle As String = gClsStrings.GetApplicationTitle()
    ''' <summary>設定変更フラグ（未保存の変更点をチェックする）</summary>
    Private mChangeFlag As Boolean = False
    ''' <summary>コントロールイベントマスクフラグ</summary>
    Private mChangeMaskFlag As Boolean = False
    ''' <summary>回路数</summary>
    Private mCircuitNum As Integer = 1
    ''' <summary>オフセット値</summary>
    Private mOffsetValue As Integer = 0
    ''' <summary>モデルコードに対応した設定項目リストの開始インデックス</summary>
    Private mConfigItemsSIndex As Integer = 0
    ''' <summary>表示判定キーに対応する行インデックス</summary>
    Private mHtHyoujiRowIndex As New Hashtable
    ''' <summary>相対レジスタ</summary>
    Private mRelativeRegister As Integer = 0
    ''' <summary>
    ''' Progress window shown during read and write. It is created per operation and closed and
    ''' disposed in that operation's Finally block.
    ''' </summary>
    Private mfrmTerminalSettingLoading As FrmDspPointInit
    ''' <summary>スレーブアドレス</summary>
    Private mSlaveAddr As Integer = 1
    ''' <summary>モデルコード</summary>
    Private mModelCode As String = C_GENERIC_MODBUS
    ''' <summary>小分類TERMINAL_ID情報</summary>
    Private mTerminalIdSub As String = ""
    ''' <summary>主分類MODEL_CODE情報</summary>
    Private mModelCodeMain As String = ""

#End Region

#Region "プロパティ"
    ''' <summary>
    ''' 更新時の現在の端末アドレス値を取得する
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property SlaveAddr() As Integer
        Get
            ' Sent as the slave address of every register request and shown in txtSlaveAddr when
            ' the form loads.
            Return mSlaveAddr
        End Get
        Set(ByVal value As Integer)
            mSlaveAddr = value
        End Set
    End Property

    ''' <summary>
    ''' 更新時の機種コードを取得する
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ModelCode() As String
        Get
            ' Read at load to choose the layout, and checked again in nearly every handler.
            ' Changing it after the form is shown does not rebuild the grid.
            Return mModelCode
        End Get
        Set(ByVal value As String)
            mModelCode = value
        End Set
    End Property

    ''' <summary>
    ''' Passed at load, with ModelCodeMain, to compute mRelativeRegister for unit type "1".
    ''' </summary>
    Public Property TerminalIdSub() As String
        Get
            Return mTerminalIdSub
        End Get
        Set(ByVal value As String)
            mTerminalIdSub = value
        End Set
    End Property

    ''' <summary>
    ''' Second input to the relative register calculation at load.
    ''' </summary>
    Public Property ModelCodeMain() As String
        Get
            Return mModelCodeMain
        End Get
        Set(ByVal value As String)
            mModelCodeMain = value
        End Set
    End Property

#End Region

#Region "メソッド"

    ''' <summary>
    ''' 閉じる
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        ' The default button is No, so pressing Enter on the warning keeps the form open and keeps
        ' the unsaved values.
        If mChangeFlag Then
            ' 未保存の変更がある場合は警告する
            Dim ret As DialogResult
            ret = MessageBox.Show(gClsStrings.GetStrings("ID0802011"), _
                                    mAppTitle, MessageBoxButtons.YesNo, _
                                    MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
            If ret = DialogResult.No Then
                Return
            End If
        End If
        Me.Close()
    End Sub

    ''' <summary>
    ''' CS_NOCLOSE disables the window's close box, so the form can only be closed through btnClose
    ''' and its unsaved-change check.
    ''' </summary>
    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        <Security.Permissions.SecurityPermission(Security.Permissions.SecurityAction.LinkDemand, _
            Flags:=Security.Permissions.SecurityPermissionFlag.UnmanagedCode)> _
        Get
            Dim cp As CreateParams = MyBase.CreateParams
            Const CS_NOCLOSE As Integer = &H200
            cp.ClassStyle = cp.ClassStyle Or CS_NOCLOSE
            Return cp
        End Get
    End Property

    ''' <summary>
    ''' フォームロード
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub FrmTerminalSettings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Layout setup must finish before InitSetItemList, because both the column count and the
        ' row start index depend on mCircuitNum and mConfigItemsSIndex.
        Dim strUnitType As String = ""
        Dim circuitNumAndOffsetInfo As New ArrayList

        ' Only unit type "1" reads a circuit count, a per-circuit register offset and a relative
        ' register base. Other types keep one circuit, offset 0 and start rows at index 0.
        strUnitType = gClsModelInfo.GetUnitType(mModelCode)

        If 0 = String.Compare(strUnitType, "1") Then
            circuitNumAndOffsetInfo = gClsModelInfo.GetCircuitNumAndOffsetValue(mModelCode)
            ' Element 0 is converted to an Integer here, and the next line casts it to String, so
            ' the model data supplies it as text.
            mCircuitNum = CType(circuitNumAndOffsetInfo(0), Integer)
            ' A count of "99" flags a single repeat. The circuit count becomes 1, and
            ' AddModelNameCircuitNum hides the circuit-count row.
            If DirectCast(circuitNumAndOffsetInfo(0), String).Equals("99") Then
                'VTの場合は、回数を１回繰り返す
                mCircuitNum = 1
            End If
            ' Register offset between circuits. GetTargetInfo and GetMultiplierValue multiply it
            ' by (circuit − 1).
            mOffsetValue = CType(circuitNumAndOffsetInfo(1), Integer)

            ' Rows 0 and 1 are the header rows that AddModelNameCircuitNum adds, so setting rows
            ' start at index 2.
            mConfigItemsSIndex = C_SUB_ITEMS_S_INDEX
            '主分類MODEL_CODEと小分類TERMINAL_IDなら、相対レジスタを計算する
            '小分類より、APID取る
            mRelativeRegister = MdlCommon.CalRelativeRegisterAddressSubTop(mTerminalIdSub, mModelCodeMain)

        End If

        '言語初期処理
        gClsStrings.SetTranslationForm(Me)

        ' リスト項目の編集開始時にBindingContextが作られると、その編集が終了してしまうため先に作成する
        Me.BindingContext = New BindingContext()

        ' The slave address box only shows this value; nothing in this class reads it back.
        txtSlaveAddr.Text = mSlaveAddr.ToString()

        ' While the mask is set, CellValueChanged does no mirroring or linking and leaves
        ' mChangeFlag alone. Filling the grid therefore does not count as an edit.
        mChangeMaskFlag = True
        ' 選択されたモデルコードに応じて、DataGridViewの設定を行う
        InitSetItemList(dgvList)
        ' Columns must exist before rows are filled, because InitRowForDefTerm adds cells by
        ' column position.
        DispSetItemList(dgvList)
        ' フォーカスを設定する
        dgvList.Focus()
        ' Runs after filling so that, in generic mode, the buttons reflect the empty rows.
        UpdateButtonState(dgvList)
        ' Reset after population so that only later user edits mark the form as changed.
        mChangeFlag = False
        mChangeMaskFlag = False
    End Sub

    ''' <summary>
    ''' 設定項目用のDataGridViewの設定処理
    ''' </summary>
    ''' <param name="dgv"></param>
    ''' <remarks></remarks>
    Private Sub InitSetItemList(ByVal dgv As DataGridView)
        With dgv
            ' 列・行を自動サイズ調整「しない」
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
            ' ScrollBars.Vertical = ScrollBars.VerticalScrollBarをVisible=False になっているので列ヘッダサイズ変更を無効にする
            .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
            ' Rows grow to fit their content, which matters for multi-line item labels in the
            ' button column.
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells
            ' ScrollBars.Vertical = ScrollBars.VerticalScrollBarをVisible=False になっているので行サイズ変更を無効にする
            .RowTemplate.Resizable = DataGridViewTriState.False
            ' Row header width stays fixed, so the numbers in the generic layout do not move the
            ' columns.
            .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
            ' 1カラムのみ選択
            .MultiSelect = False
            ' 行の削除不可
            .AllowUserToDeleteRows = False
            ' 行の追加不可
            .AllowUserToAddRows = False

            ' Any code other than "0000" takes the model-defined layout, even if gClsModelInfo has
            ' no data for that code.
            If Not mModelCode.Equals(C_GENERIC_MODBUS) Then
                ' デフォルト端末仕様 モデルコードが"0000"以外
                ' 列を定義する
                InitListForDefTerm(dgv)
                ' ヘッダ列を表示しない
                .RowHeadersVisible = False

            Else
                ' ユーザ定義端末仕様 モデルコードが"0000"
                ' 列を定義する
                InitListForGenericModbus(dgv)
                ' ヘッダ列を表示する
                .RowHeadersVisible = True
            End If
        End With
    End Sub

    ''' <summary>
    ''' デフォルト端末仕様の場合のDataGridView設定処理
    ''' </summary>
    ''' <param name="dgv"></param>
    ''' <remarks></remarks>
    Private Sub InitListForDefTerm(ByVal dgv As DataGridView)
        ' Columns: one item column, then a value column and a read-only unit column for each
        ' circuit. For example, 3 circuits give 7 columns, and circuit 2 uses columns 3 and 4.
        Dim iColumn As DataGridViewTextBoxColumn
        ' 列－－－－－－－－－－－－－－－－－－－－－－－－
        ' 列:項目
        iColumn = New DataGridViewTextBoxColumn
        iColumn.Name = gClsStrings.GetStrings("ID0802002") '項目
        iColumn.SortMode = DataGridViewColumnSortMode.NotSortable
        dgv.Columns.Add(iColumn)
        ' All circuit columns get the same header texts, so the grid does not label which circuit
        ' each column belongs to.
        For i As Integer = 1 To mCircuitNum
            ' 列:回路
            iColumn = New DataGridViewTextBoxColumn
            iColumn.Name = gClsStrings.GetStrings("ID0802003") '回路
            iColumn.SortMode = DataGridViewColumnSortMode.NotSortable
            ' Double is the declared value type, but cells later get their own cell objects and
            ' values in InitRowForDefTerm.
            iColumn.ValueType = GetType(Double)
            dgv.Columns.Add(iColumn)
            ' 列:単位
            iColumn = New DataGridViewTextBoxColumn
            iColumn.Name = gClsStrings.GetStrings("ID0802004") '単位
            iColumn.SortMode = DataGridViewColumnSortMode.NotSortable
            iColumn.ReadOnly = True
            iColumn.DefaultCellStyle.BackColor = SystemColors.Control
            dgv.Columns.Add(iColumn)
        Next
    End Sub

    ''' <summary>
    ''' ユーザー定義端末仕様（汎用Modbus）の場合のDataGridView設定処理
    ''' </summary>
    ''' <param name="dgv"></param>
    ''' <remarks></remarks>
    Private Sub InitListForGenericModbus(ByVal dgv As DataGridView)
        ' Three columns (address, register length, data) and a fixed number of rows. Reading and
        ' writing treat each row as one register operation.
        Dim iColumn As DataGridViewTextBoxColumn
        Dim cComboBoxCell As DataGridViewComboBoxColumn
        Dim iTable As DataTable 'ITEMコードリスト
        ' 列－－－－－－－－－－－－－－－－－－－－－－－－
        ' 列:レジスタアドレス
        iColumn = New DataGridViewTextBoxColumn
        iColumn.Name = gClsStrings.GetStrings("ID0802008") 'レジスタアドレス
        iColumn.SortMode = DataGridViewColumnSortMode.NotSortable
        iColumn.ValueType = GetType(Integer)
        dgv.Columns.Add(iColumn)
        ' 列:データレングス
        iTable = New DataTable("NumOfReg")
        With iTable
            .Columns.Add(C_COLUMN_DISPLAY, GetType(String))
            .Columns.Add(C_COLUMN_VALUE, GetType(String))
            .Rows.Add(New Object() {"1", "1"})
            .Rows.Add(New Object() {"2", "2"})
        End With
        cComboBoxCell = New DataGridViewComboBoxColumn
        cComboBoxCell.Name = gClsStrings.GetStrings("ID0802009") 'レジスタレングス
        cComboBoxCell.SortMode = DataGridViewColumnSortMode.NotSortable
        cComboBoxCell.DisplayStyleForCurrentCellOnly = True
        ' The DataView is shared by every cell of the column, so all rows offer the same two
        ' lengths.
        cComboBoxCell.DataSource = iTable.DefaultView ' データ保持のDataTable
        cComboBoxCell.DisplayMember = C_COLUMN_DISPLAY ' 表示メンバー
        cComboBoxCell.ValueMember = C_COLUMN_VALUE ' 比較する値
        dgv.Columns.Add(cComboBoxCell)
        ' 列:データ
        iColumn = New DataGridViewTextBoxColumn
        iColumn.Name = gClsStrings.GetStrings("ID0802003") '項目
        iColumn.SortMode = DataGridViewColumnSortMode.NotSortable
        iColumn.ValueType = GetType(Integer)
        dgv.Columns.Add(iColumn)
        ' 行数設定－－－－－－－－－－－－－－－－－－－－－－－－
        ' 行数=10行
        dgvList.RowCount = C_MODBUS_ITEM_MAX
        ' 行ヘッダーセルに連番設定
        For iRow As Integer = 0 To dgvList.Rows.Count - 1
            ' Each row header shows its 1-based position, so row index 0 shows "1".
            dgvList.Rows(iRow).HeaderCell = New ClsExRowHeaderCell
            dgvList.Rows(iRow).HeaderCell.Value = (iRow + 1).ToString()
        Next
    End Sub

    ''' <summary>
    ''' DataGridViewの表示処理
    ''' </summary>
    ''' <param name="dgv"></param>
    ''' <remarks></remarks>
    Private Sub DispSetItemList(ByVal dgv As DataGridView)
        ' Exceptions end up in DebugWriteLineEx and are not rethrown. A failure part-way leaves
        ' the rows built so far, and Load continues.
        Try


            If Not mModelCode.Equals(C_GENERIC_MODBUS) Then
                ' デフォルト端末仕様の場合
                DispListForDefTerm(dgv)
            Else
                ' ユーザ定義端末仕様の場合
                DispListForGenericModbus(dgv)
                ' The message label is hidden only in the generic layout.
                lblMassage.Visible = False
            End If
        Catch ex As Exception
            DebugWriteLineEx(ex)
        End Try
    End Sub

    ''' <summary>
    ''' デフォルト端末仕様の場合のDataGridView表示処理
    ''' </summary>
    ''' <param name="dgv"></param>
    ''' <remarks></remarks>
    Private Sub DispListForDefTerm(ByVal dgv As DataGridView)
        ' Adds one grid row per configuration item. Every variant of the item is stored in the
        ' row's ClsSetItemInfo, but only the first variant fills the cells, and the button click
        ' swaps in the others later.
        Dim row As DataGridViewRow
        Dim info As ClsSetItemInfo
        Dim configIdList As ArrayList
        Dim itemId As String
        Dim subItemIdList As ArrayList
        Dim subItemInfo As ArrayList
        Dim infoItems As ArrayList
        Dim subItemId As String
        Dim rowIndex As Integer

        With dgv
            ' Items appear in the order this list returns, which sets the row order that other
            ' rows refer to by 1-based item number.
            configIdList = gClsModelInfo.GetConfigItemIdList(mModelCode)
            ' rowIndex follows the grid index of the row just added. It starts after any header
            ' rows so that .Rows(rowIndex) below refers to that row.
            rowIndex = mConfigItemsSIndex

            'モデル名表示
            Call AddModelNameCircuitNum(dgv)

            For Each itemId In configIdList
                subItemIdList = gClsModelInfo.GetConfigSubItemIdList(mModelCode, itemId)
                info = New ClsSetItemInfo()
                info.SubItems = New List(Of ArrayList)
                info.SelIndex = 0
                info.SetId = itemId
                For Each subItemId In subItemIdList
                    'サブアイテムのリストをセル情報に追加する
                    subItemInfo = gClsModelInfo.GetConfigItem(mModelCode, itemId, subItemId, "")
                    infoItems = New ArrayList()
                    infoItems.Add(subItemId)
                    infoItems.AddRange(subItemInfo)
                    info.SubItems.Add(infoItems)
                    'サブアイテムが1行目の場合のみ表示
                    If (info.SubItems.Count = 1) Then
                        row = New DataGridViewRow()
                        row.Tag = info
                        '１つ目のサブアイテムの情報で初期化する
                        Call InitRowForDefTerm(row, itemId, subItemId, infoItems)
                        .Rows.Add(row)

                        Dim commonInfo As ArrayList
                        ' Raw field 9 is the stored element 10, the controlling item id. The
                        ' common record is looked up under that id with the same sub-item id.
                        commonInfo = gClsModelInfo.GetConfigItem(mModelCode, subItemInfo(9).ToString, subItemId, "")
                        ' An empty common record leaves the row visible and out of
                        ' mHtHyoujiRowIndex.
                        If Not commonInfo.Count.Equals(0) Then '定数マスタ更新デバッグ用
                            ' Raw field 10 (stored element 11) is compared with element 6 of the
                            ' common record. If they differ the row is hidden, so only the
                            ' matching variant position is visible.
                            If Not commonInfo(6).Equals(subItemInfo(C_MODBUS_ITEM_MAX)) Then
                                .Rows(rowIndex).Visible = False
                            Else
                                '汎用Modbus設定項目ID + レジスタアドレス(相対レジスタアドレス)

                                Dim strHyoujiHantei As String = ""
                                ' The key is the controlling item id, a space and raw field 1
                                ' (stored element 2, the register address part). For example, item
                                ' "5" with address "100" gives "5 100". LinkItemIdSetItemSet
                                ' builds the same key to find this row.
                                strHyoujiHantei = subItemInfo(9).ToString & " " & subItemInfo(1).ToString
                                ' Hashtable.Add throws on a duplicate key. The throw ends the
                                ' loop, and DispSetItemList's catch leaves the remaining items
                                ' unbuilt.
                                mHtHyoujiRowIndex.Add(strHyoujiHantei, rowIndex)
                            End If
                        End If
                        ' Advanced only when a row was added, so rowIndex keeps matching the grid.
                        rowIndex += 1
                    End If
                Next
            Next
            ' 列幅自動調整
            .AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
            ' 1列目の幅に10文字分を設定、ヘッダのサイズと比較して大きい方を採用する
            .Columns(C_MODBUS_COL_ADDR).Width = Math.Max(MdlCommon.TextWidth(dgv, New String("Ｗ"c, C_MODBUS_ITEM_MAX)), .Columns(C_MODBUS_COL_ADDR).Width) + C_LIST_MARGIN
            ' 2列目の幅に12文字分を設定、ヘッダのサイズと比較して大きい方を採用する
            .Columns(C_MODBUS_COL_REGNUMS).Width = Math.Max(MdlCommon.TextWidth(dgv, New String("9"c, 12)), .Columns(C_MODBUS_COL_REGNUMS).Width) + C_LIST_MARGIN
        End With
    End Sub

    ''' <summary>
    ''' DataGridView表示用の行を初期化する
    ''' </summary>
    ''' <param name="dgrow">対象の行</param>
    ''' <param name="id">対象項目の項目ID</param>
    ''' <param name="subid">対象項目のサブアイテムID</param>
    ''' <param name="infoItems">初期化情報</param>
    ''' <remarks></remarks>
    Private Sub InitRowForDefTerm( _
        ByRef dgrow As DataGridViewRow, _
        ByVal id As String, _
        ByVal subid As String, _
        ByVal infoItems As ArrayList)
        ' Writes one variant's data into a row, both when the row is first built and when the
        ' button cycles variants. Cells that already exist are replaced in place through
        ' UpdateCell.
        Dim defValue As Double = 0
        Dim dgvCell As DataGridViewCell
        Dim column As Integer = 1

        ' 選択項目として"項目と単位"を追加する
        Call UpdateCell(dgrow, C_DEFTERM_COL_ITEM, New DataGridViewButtonCell(), infoItems(1))

        Dim comboBox As DataGridViewComboBoxCell
        Dim iVariableItems As String
        Dim iTextbox As DataGridViewTextBoxCell

        ' Every circuit gets the same default and unit, taken from the same variant.
        For i As Integer = 1 To mCircuitNum
            ' Stored element 4 "0" makes the value a drop-down list. Any other value makes it free
            ' text.
            iVariableItems = infoItems(4).ToString

            If iVariableItems.Equals("0") Then

                ' 選択項目としてコンボボックスを追加する
                comboBox = New DataGridViewComboBoxCell()
                ' The cell is put in place before it gets its DataSource. No value is passed, so
                ' the selection is set inside the loop below.
                Call UpdateCell(dgrow, column, comboBox, Nothing)
                Dim tempcComboBoxTable As DataTable = New DataTable("ItemTable") 'ITEMコードリスト
                With tempcComboBoxTable
                    .Columns.Add(C_COLUMN_DISPLAY, GetType(String))
                    .Columns.Add(C_COLUMN_VALUE, GetType(String))

                    Dim totalDefValueItemId As ArrayList
                    Dim defValueSubItem As ArrayList

                    ' Returns the list entry ids for this item and variant. Each entry gives one
                    ' display/value pair.
                    totalDefValueItemId = gClsModelInfo.GetConfigListItemIdList(mModelCode, id, subid)

                    Dim irow As Integer = 0
                    For Each defValueSubItemId As String In totalDefValueItemId
                        defValueSubItem = gClsModelInfo.GetConfigItem(mModelCode, id, subid, defValueSubItemId)

                        .Rows.Add(New Object() {defValueSubItem(0), defValueSubItem(1)})

                        ' Stored element 7 holds the zero-based position of the default entry. For
                        ' example, "2" selects the value of the third entry. Positions that match
                        ' no entry leave the cell empty.
                        If irow.ToString.Equals(infoItems(7)) Then
                            comboBox.Value = defValueSubItem(1)
                        End If

                        irow = irow + 1
                    Next
                End With

                'DisplayMemberとValueMemberの追加
                comboBox.DataSource = tempcComboBoxTable.DefaultView 'データ保持のDataTable
                comboBox.DisplayMember = C_COLUMN_DISPLAY '表示メンバー
                comboBox.ValueMember = C_COLUMN_VALUE '比較する値
                ' Limits the drop-down look to the current cell, which keeps many combo cells in a
                ' row readable.
                comboBox.DisplayStyleForCurrentCellOnly = True                      '１行の任意のセルしかドロップダウンリストを表示しない
                'ComboBoxCellであればForeColor=ControlText(黒)
                comboBox.Style.ForeColor = SystemColors.ControlText


            Else
                ' 選択項目としてテキストボックスを追加する
                iTextbox = New DataGridViewTextBoxCell()
                ' A non-empty raw field 11 (stored element 12) means the default is calculated
                ' from the other items. The result overwrites element 7 of this stored variant, so
                ' later reads of element 7, such as in CellValidating and LinkItemIdSetItemSet,
                ' see the calculated value.
                Dim configidlist As ArrayList
                Dim infocollection As ArrayList
                configidlist = gClsModelInfo.GetConfigItemIdList(mModelCode)
                infocollection = gClsModelInfo.GetConfigItem(mModelCode, id, subid, "")
                If Not CType(infocollection(11), String).Equals("") Then
                    infoItems(7) = gClsModelInfo.CalculationDefaultValue(mModelCode, CType(infocollection(11), String), configidlist, infocollection)
                End If

                ' A free-text cell gets its default value directly.
                Call UpdateCell(dgrow, column, iTextbox, infoItems(7))
                'TextBoxCellの場合はForeColor=ControlText (黒)
                iTextbox.Style.ForeColor = SystemColors.ControlText

            End If
            ' Plain And evaluates both sides. For circuits after the first, a shared-type row is
            ' made read-only and grey, and CellValueChanged fills it by copying circuit 1's value.
            If Not i.Equals(1) And infoItems(9).Equals(C_SHARED_TYPE) Then
                '3相目で、VT、減VT設定点
                dgrow.Cells(column).ReadOnly = True
                dgrow.Cells(column).Style.ForeColor = Color.Gray
            Else
                'それではないか、第一相の場合
                dgrow.Cells(column).ReadOnly = False
                dgrow.Cells(column).Style.ForeColor = Color.Black
            End If
            ' The column moves past the value cell to the unit cell, then past the unit cell to
            ' the next circuit's value. With 2 circuits that visits 1, 2, 3, 4.
            column = column + 1

            ' Unit text comes from stored element 8. The column is read-only, so the cell only
            ' displays the unit.
            iTextbox = New DataGridViewTextBoxCell()
            Call UpdateCell(dgrow, column, iTextbox, infoItems(8))
            column = column + 1
        Next
    End Sub

    ''' <summary>
    ''' 行のセルを更新する
    ''' </summary>
    ''' <param name="dgrow">対象の行</param>
    ''' <param name="column">参照先のセルインデクス</param>
    ''' <param name="dgvCell">作成する種類のセル</param>
    ''' <param name="defValue">デフォルト値</param>
    ''' <remarks></remarks>
    Private Sub UpdateCell( _
        ByRef dgrow As DataGridViewRow, _
        ByVal column As Integer, _
        ByVal dgvCell As DataGridViewCell, _
        ByVal defValue As Object)

        ' A row still being built has fewer cells than columns. Cells are appended in column
        ' order, so column must equal Cells.Count at that point.
        If dgrow.Cells.Count <= column Then
            dgrow.Cells.Add(dgvCell)
        Else
            ' An old combo cell's DataView is disposed before the cell is replaced. The DataView
            ' is created per cell in InitRowForDefTerm, so nothing else holds it.
            If TypeOf dgrow.Cells(column) Is DataGridViewComboBoxCell Then
                Dim comboBox As DataGridViewComboBoxCell = CType(dgrow.Cells(column), DataGridViewComboBoxCell)
                If Not (comboBox.DataSource Is Nothing) Then
                    CType(comboBox.DataSource, DataView).Dispose()
                End If
            End If

            dgrow.Cells(column).Dispose()
            ' The new cell takes the slot of the disposed cell.
            dgrow.Cells(column) = dgvCell
        End If
        ' Nothing leaves the new cell's value unset, which lets callers set it afterwards, as the
        ' combo path does.
        If Not defValue Is Nothing Then
            dgvCell.Value = defValue
        End If
    End Sub


    ''' <summary>
    ''' ユーザー定義端末仕様場合のDataGridView表示処理
    ''' </summary>
    ''' <param name="dgv"></param>
    ''' <remarks></remarks>
    Private Sub DispListForGenericModbus(ByVal dgv As DataGridView)
        ' Works on dgvList directly. The dgv parameter is only used for measuring text.
        With dgvList
            ' 列幅自動調整
            .AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
            ' 1列目の幅に5文字分を設定、ヘッダのサイズと比較して大きい方を採用する
            .Columns(C_MODBUS_COL_ADDR).Width = Math.Max(MdlCommon.TextWidth(dgv, New String("9"c, 5)), .Columns(C_MODBUS_COL_ADDR).Width) + C_LIST_MARGIN
            ' 3列目の幅に12文字分を設定、ヘッダのサイズと比較して大きい方を採用する
            .Columns(C_MODBUS_COL_VALUE).Width = Math.Max(MdlCommon.TextWidth(dgv, New String("9"c, 12)), .Columns(C_MODBUS_COL_VALUE).Width) + C_LIST_MARGIN
        End With
    End Sub

#Region " 末5桁表示 "

    ''' <summary>
    ''' A click on the item button advances SelIndex and wraps to 0 after the last variant. For
    ''' example, with 3 variants, index 2 becomes 0. The row's cells are then rebuilt from the new
    ''' variant.
    ''' </summary>
    Private Sub DataGridView1_CellContentClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dgvList.CellContentClick
        Try
            ' Generic rows have no Tag, so the click handling is limited to the default layout.
            If Not mModelCode.Equals(C_GENERIC_MODBUS) Then
                ' デフォルト端末仕様の場合
                If e.ColumnIndex = C_DEFTERM_COL_ITEM Then
                    Dim dgvSender As DataGridView = CType(sender, DataGridView)
                    Dim row As DataGridViewRow = dgvSender.Rows(e.RowIndex)
                    Dim info As ClsSetItemInfo = CType(row.Tag, ClsSetItemInfo)

                    ' An item with a single variant ignores the click.
                    If info.SubItems.Count > 1 Then
                        ' Masked so the cell replacements do not trigger mirroring, linking or the
                        ' change flag. As a result, switching variants alone does not mark the
                        ' form as changed.
                        mChangeMaskFlag = True
                        info.SelIndex += 1
                        If info.SelIndex >= info.SubItems.Count Then
                            info.SelIndex = 0
                        End If
                        Dim subItems As ArrayList = info.SubItems(info.SelIndex)
                        Dim subId As String = subItems(0).ToString
                        Call InitRowForDefTerm(row, info.SetId, subId, subItems)
                    End If
                End If
            End If
        Catch ex As Exception
            DebugWriteLineEx(ex)
        Finally
            ' Cleared even if the rebuild throws, so later edits are tracked again.
            mChangeMaskFlag = False
        End Try
    End Sub

#End Region

#Region " 検証イベント "

    ''' <summary>
    ''' DataGridView検証
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dgvList_CellValidating(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles dgvList.CellValidating

        ' 値が変更されている場合のみ検証

        ' 選択されたDataGridViewを取得
        Dim dgv As DataGridView = CType(sender, DataGridView)

        ' Runs only when the user typed something or the new formatted text differs from the
        ' current one. Moving through cells without editing skips validation.
        If dgv.IsCurrentCellDirty() OrElse Not CStr(e.FormattedValue).Equals(CStr(dgv.CurrentCell.FormattedValue)) Then
            ' 検証対象の行を取得
            Dim dgrow As DataGridViewRow = dgv.Rows(e.RowIndex)
            ' 項目入力値を取得（キャスト前に取得すること）
            Dim newValue As String = CType(e.FormattedValue, String)
            Dim bRet As Boolean
            If Not mModelCode.Equals(C_GENERIC_MODBUS) Then
                '上限下限値のチェック
                ' デフォルト端末仕様の場合
                ' 項目における選択されている項目スレーブアドレスを取得
                Dim info As ClsSetItemInfo = CType(dgrow.Tag, ClsSetItemInfo)
                ' Element 10 names, by 1-based item number, the item whose selection decides which
                ' row's range rules apply.
                Dim subItem As ArrayList = info.SubItems(info.SelIndex)
                If Not subItem(C_MODBUS_ITEM_MAX).Equals("") Then
                    ' indexY is the grid index of the controlling row. For example, element 10 "3"
                    ' with start index 2 gives row 4.
                    Dim indexY As Integer = (CType(subItem(C_MODBUS_ITEM_MAX), Integer) - 1) + mConfigItemsSIndex
                    ' The controlling row's current value in the same circuit column.
                    Dim value As Integer = CType(dgvList.Rows(indexY).Cells(e.ColumnIndex).Value, Integer)

                    ' 参照先の行の項目情報を取得
                    dgrow = dgv.Rows(indexY)
                    info = CType(dgrow.Tag, ClsSetItemInfo)
                    subItem = info.SubItems(info.SelIndex)
                    ' 更新する項目のデフォルト値取得
                    Dim prevDefVal As Integer = CType(subItem(7), Integer)
                    ' 更新する項目の行取得
                    dgrow = dgv.Rows(e.RowIndex + (value - prevDefVal))
                End If
                ' チェック
                bRet = ValidateForDefTerm(dgrow, e.ColumnIndex, newValue)

            Else
                ' ユーザー定義端末仕様の場合
                ' チェック
                bRet = ValidateForGenericModbus(dgrow, e.ColumnIndex, newValue)
            End If
            ' On failure the event is cancelled and the edit is reverted, so the cell returns to
            ' its previous value rather than keeping invalid text.
            If Not bRet Then
                ' エラーの場合はイベントキャンセル
                e.Cancel = True
                ' 入力変更をキャンセルする
                dgvList.CancelEdit()
                dgvList.EndEdit()
            End If
        End If
    End Sub

    ''' <summary>
    ''' デフォルト端末仕様の場合の検証処理
    ''' </summary>
    ''' <param name="dgvrow"></param>
    ''' <param name="column">対象の列</param>
    ''' <param name="value">検証入力値</param>
    ''' <returns></returns>
    ''' <remarks>True：検証成功、False：検証失敗</remarks>
    Private Function ValidateForDefTerm(ByVal dgvrow As DataGridViewRow, ByVal column As Integer, ByVal value As String) As Boolean
        ' Checks a typed value against the variant's range, using values of related rows in the
        ' same circuit column. rowIndex serves as a column index when resetting colours.
        Dim rowIndex As Integer = 1

        Dim indexY2 As Integer
        Dim indexY3 As Integer
        Dim indexY4 As Integer
        Dim vtValue As Double = 0
        Dim secndVolValue As Double = 0
        Dim priCurValue As Double = 0
        Dim ret As Boolean = False


        Try
            Dim info As ClsSetItemInfo = CType(dgvrow.Tag, ClsSetItemInfo)

            Dim subItem As ArrayList = info.SubItems(info.SelIndex)
            ' Stored element 4 "1" marks items that get a range check. Every other item is
            ' accepted unchecked.
            Dim strUnitType As String = subItem(4).ToString

            Dim vali As Double = 0
            ' Only value or unit columns of some circuit are checked, i.e. columns 1 through 2 ×
            ' circuits. For example, with 2 circuits that is columns 1 to 4.
            If (C_1P2W <= column) And (column <= mCircuitNum * 2) Then
                If strUnitType.Equals("1") Then
                    '一次電圧が設定されたときは、設定されている場合、VT一次電圧の行を取得する

                    '１２．上下限VT一次電圧チェック		

                    If Not subItem(15).Equals("") Then
                        indexY2 = CType(subItem(15), Integer) + mConfigItemsSIndex - 1
                        ' The cell value is converted implicitly to Double. Non-numeric text
                        ' throws, the catch below leaves ret False, and the edit is rejected.
                        vtValue = dgvList.Rows(indexY2).Cells(column).Value
                    End If

                    '１３．上下限減VT一次電圧チェック
                    If Not subItem(16).Equals("") Then
                        indexY3 = CType(subItem(16), Integer) + mConfigItemsSIndex - 1
                        secndVolValue = dgvList.Rows(indexY3).Cells(column).Value
                    End If

                    '１４．上下限一次電流チェック
                    If Not subItem(17).Equals("") Then
                        indexY4 = CType(subItem(17), Integer) + mConfigItemsSIndex - 1
                        priCurValue = dgvList.Rows(indexY4).Cells(column).Value

                        ' The related row's value and item reference are turned into an index that
                        ' is passed to the check.
                        vali = gClsModelInfo.GetPhaseValueIndex(mModelCode, dgvList.Rows(indexY4).Cells(column).Value, subItem(17))
                    End If

                    ' The final verdict comes from the model data: element 5 and 6 bounds,
                    ' elements 12, 13 and 15–17, the typed value, and the three reference values.
                    ret = gClsModelInfo.ChkRangeMain(mModelCode, CStr(subItem(5)), CStr(subItem(6)), CStr(subItem(13)), CStr(subItem(15)), CStr(subItem(16)), CStr(subItem(17)), CStr(subItem(12)), value, False, vtValue, secndVolValue, vali)
                Else
                    ret = True
                End If
            Else
                ret = True
            End If

            ' After a pass the cell's text colour goes back to normal, clearing any red left by a
            ' failed write.
            If ret Then
                'OK の場合、文字色を黒にする
                If (C_1P2W <= column) And (column <= (mCircuitNum * 2)) Then
                    ' 文字色を黒色にする
                    dgvrow.Cells(column).Style.ForeColor = SystemColors.ControlText
                Else
                    ' For column 0 a shared-type row resets only column 1. Other rows reset each
                    ' circuit's value column. With 3 circuits those are columns 1, 3 and 5.
                    If subItem(9).Equals(C_SHARED_TYPE) Then
                        dgvrow.Cells(1).Style.ForeColor = SystemColors.ControlText
                    Else
                        For j As Integer = 1 To (mCircuitNum)
                            dgvrow.Cells(rowIndex).Style.ForeColor = SystemColors.ControlText
                            rowIndex += 2
                        Next
                    End If

                End If
            End If
        Catch ex As Exception
            DebugWriteLineEx(ex)
        End Try

        Return ret

    End Function

    ''' <summary>
    ''' ユーザー定義端末仕様（汎用Modbus）の場合の検証処理
    ''' </summary>
    ''' <param name="dgvrow"></param>
    ''' <param name="column">対象の列</param>
    ''' <param name="value">検証入力値</param>
    ''' <returns></returns>
    ''' <remarks>True：検証成功、False：検証失敗</remarks>
    Private Function ValidateForGenericModbus(ByVal dgvrow As DataGridViewRow, _
                                              ByVal column As Integer, _
                                              ByVal value As String) As Boolean
        ' Empty input always passes, so a row can be cleared cell by cell.
        Dim address As Integer
        Dim regNum As String
        Dim ret As Boolean = False

        Try
            ' Empty or missing text passes at once, whatever the column.
            If Not value Is Nothing AndAlso Not value.Equals("") Then
                Select Case column
                    ' The address must parse as an Integer between 0 and 65535 inclusive.
                    Case C_MODBUS_COL_ADDR
                        ' 列:レジスタアドレス
                        If Integer.TryParse(value, address) Then
                            ' 設定値 0 - 65535
                            If (address >= C_REGADDR_MIN) _
                                AndAlso (address <= C_REGADDR_MAX) Then
                                ret = True
                            End If
                        End If
                        '----------------------------------------------------------------------
                        ' データ列チェック
                        ' ※データ値がレジスタレングスの方を超えていないか最大値で確認；
                        '   超えていた場合はデータ列を空にする
                        '----------------------------------------------------------------------
                    Case C_MODBUS_COL_REGNUMS
                        ' 列:レジスタレングス
                        ' 現在のところ、レジスタレングスを修正する際はデータ値列を更新しない。
                        ' データ値を更新する場合は、一度レジスタレングスを別の値に設定し直してから
                        ' 元の値へ戻す必要がある。
                        ' その為、データ値をチェックする必要がある為にこのタイミングで自身の列を
                        ' チェックする
                        regNum = value
                        ' When the length changes, the existing data is checked against the new
                        ' length. Data that no longer fits is cleared, and the length change
                        ' itself is always accepted. For example, switching to "1" with data 40000
                        ' clears the data, since 40000 exceeds 32767.
                        value = GetCellString(dgvrow.Cells(C_MODBUS_COL_VALUE).Value)
                        ret = CheckRangeRegSize(value, regNum)
                        If Not ret Then
                            dgvrow.Cells(2).Value = "" '値の新規データ変換を行う
                            dgvrow.Cells(2).Style.ForeColor = SystemColors.ControlText
                        End If
                        ret = True

                    Case C_MODBUS_COL_VALUE
                        ' 列:データ
                        regNum = GetCellString(dgvrow.Cells(C_MODBUS_COL_REGNUMS).Value)
                        ret = CheckRangeRegSize(value, regNum)
                    Case Else
                        ret = True
                End Select
            Else
                ret = True
            End If
            '選択項目列のOK の場合、文字色を黒にする
            If ret Then
                ' A pass resets the data cell colour, which read or write may have turned red.
                dgvrow.Cells(C_MODBUS_COL_VALUE).Style.ForeColor = SystemColors.ControlText
            End If
        Catch ex As Exception
            DebugWriteLineEx(ex)
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' 値１が値２で指定されたレジスタ数に収まっているか判定する
    ''' </summary>
    ''' <param name="value">検証値</param>
    ''' <param name="regNums">現在のレジスタ数</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CheckRangeRegSize(ByVal value As String, ByVal regNums As String) As Boolean
        ' Decides whether text fits a register count as a signed integer. It returns True for
        ' empty text; for text that parses as an Integer it returns True unless the count is "1"
        ' and the value lies outside −32768…32767; it returns False for everything else.
        Dim address As Integer
        CheckRangeRegSize = False

        If Not value Is Nothing AndAlso Not value.Equals("") Then
            ' Integer.TryParse rejects anything beyond 32 bits and any decimals, so such values
            ' fail whatever the length.
            If Integer.TryParse(value, address) Then
                Select Case regNums
                    Case "1"
                        ' 設定値 -32768 - 32767
                        If (address >= -32768) AndAlso (address <= 32767) Then
                            CheckRangeRegSize = True

                        End If
                    Case "2"
                        ' 設定値 -2147483648 - 2147483647
                        If (address >= Integer.MinValue) AndAlso (address <= Integer.MaxValue) Then
                            CheckRangeRegSize = True

                        End If
                    Case Else
                        ' An empty or unknown length accepts any integer.
                        CheckRangeRegSize = True

                End Select
            End If
        Else
            CheckRangeRegSize = True
        End If

    End Function

#End Region

    ''' <summary>
    ''' DataGridView値変更
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dgvList_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvList.CellValueChanged
        ' Reacts to a committed cell value. List cells are normalised first. Then, unless masked,
        ' shared values are mirrored, linked rows are updated and the form is marked changed.
        Dim strUnitType As String = ""
        Dim subItem As ArrayList
        Dim dgVadvse As DataGridView
        Dim dgRow As DataGridViewRow
        Dim info As ClsSetItemInfo

        dgVadvse = CType(sender, DataGridView)

        ' リスト項目のセルには表示名でなく値を保持する（置き換えた値でこのイベントが再度発生する）
        If SetComboEditValue(dgVadvse, e) Then
            Return
        End If

        ' In the generic layout the Tag is Nothing. info is only used in the default-layout branch
        ' below.
        dgRow = dgVadvse.Rows(e.RowIndex)
        info = CType(dgRow.Tag, ClsSetItemInfo)
        subItem = New ArrayList()

        ' Programmatic writes made while the mask is set (loading, variant cycling, read/write)
        ' stop here.
        If Not mChangeMaskFlag Then
            If Not mModelCode.Equals(C_GENERIC_MODBUS) Then
                strUnitType = gClsModelInfo.GetUnitType(mModelCode)
                subItem = info.SubItems(info.SelIndex)

                ' Only unit type "1" with a shared-type row mirrors the value.
                If 0 = String.Compare(strUnitType, "1") AndAlso subItem(9).Equals(C_SHARED_TYPE) Then
                    ' The loop steps by 2, counting the manual increment plus Next, and copies
                    ' column 1 into each later circuit's value column. With 3 circuits that is
                    ' columns 3 and 5.
                    For i As Integer = 3 To (mCircuitNum * 2)

                        ' The handler is detached around each copy, so the copy does not run this
                        ' logic again.
                        RemoveHandler Me.dgvList.CellValueChanged, AddressOf dgvList_CellValueChanged
                        dgVadvse.Rows(e.RowIndex).Cells(i).Value = dgVadvse.Rows(e.RowIndex).Cells(1).Value
                        AddHandler Me.dgvList.CellValueChanged, AddressOf dgvList_CellValueChanged

                        i = i + 1
                    Next
                End If

                ' Uses the new value to update the default and unit in the rows this item
                ' controls.
                LinkItemIdSetItemSet(sender, e.RowIndex, e.ColumnIndex)
            End If
            mChangeFlag = True
            ' Generic mode needs this because adding or clearing cells can enable or disable read
            ' and write.
            UpdateButtonState(CType(sender, DataGridView))
        End If
    End Sub

    ''' <summary>
    ''' DataGridView書式設定（リスト項目は値を表示名で表示する）
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dgvList_CellFormatting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles dgvList.CellFormatting
        ' Header cells (index −1) are skipped. A display object replaces the stored value only on
        ' screen; the cell keeps its stored value.
        If e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0 Then
            Dim objDisplay As Object = GetComboDisplay(dgvList.Rows(e.RowIndex).Cells(e.ColumnIndex), e.Value)
            If objDisplay IsNot Nothing Then
                e.Value = objDisplay
                e.FormattingApplied = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' DataGridView編集コントロール表示（リスト項目はセルの値の項目を選択する）
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dgvList_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles dgvList.EditingControlShowing
        If TypeOf e.Control Is DataGridViewComboBoxEditingControl Then
            ' Preselects the item whose value the cell stores, so the drop-down opens on the
            ' current choice.
            CType(e.Control, DataGridViewComboBoxEditingControl).SelectedValue = GetCellString(dgvList.CurrentCell.Value)
        End If
    End Sub

    ''' <summary>
    ''' 入力テーブルの状態により、コマンドボタン状態を更新する
    ''' </summary>
    ''' <param name="dgv"></param>
    ''' <remarks></remarks>
    Private Sub UpdateButtonState(ByVal dgv As DataGridView)
        ' Generic mode enables write if any row has address, length and data, and read if any row
        ' has address and length. Ten empty rows disable both. The default layout always enables
        ' both.
        Dim blnHanting As Boolean = False
        Dim judgement(1) As Boolean          ' 0:書込 1:読込
        judgement(0) = False
        judgement(1) = False

        If (mModelCode.Equals(C_GENERIC_MODBUS)) Then
            For Each row As DataGridViewRow In dgv.Rows

                ' 書込対象チェック
                blnHanting = CheckSkipRow(row, False)

                If Not blnHanting Then
                    judgement(0) = True
                End If

                ' 読込み対象チェック
                blnHanting = CheckSkipRow(row, True)
                If Not blnHanting Then
                    judgement(1) = True
                End If
            Next
        Else
            ' デフォルト端末仕様
            judgement(0) = True
            judgement(1) = True
        End If

        ' ボタン状態設定
        btnWrite.Enabled = judgement(0)
        btnRead.Enabled = judgement(1)
    End Sub

    ''' <summary>
    ''' 行をスキップするべきか判定する
    ''' </summary>
    ''' <param name="dgvRow">対象DataGridView行情報</param>
    ''' <param name="isReadMode">true: read mode, false: write mode</param>
    ''' <returns>true  : スキップ
    '''          false : スキップしない</returns>
    ''' <remarks>デフォルト仕様端末の場合、既定の条件にマッチした場合スキップする。
    '''          ユーザー定義の条件の場合、アドレスまたはデータレングスが空の場合、
    '''          書込処理ではさらにデータ値が空の場合、実行を行わない。</remarks>
    Private Function CheckSkipRow(ByVal dgvRow As DataGridViewRow, ByVal isReadMode As Boolean) As Boolean
        ' Returns True for rows that read or write must skip. The result defaults to False, so a
        ' default-layout row is processed unless one of the conditions below holds.
        CheckSkipRow = False

        If (mModelCode.Equals(C_GENERIC_MODBUS)) Then
            ' ユーザ定義端末仕様
            Dim listDgvCell As New List(Of DataGridViewCell)
            ' アドレス
            listDgvCell.Add(dgvRow.Cells(C_MODBUS_COL_ADDR))
            ' データレングス
            listDgvCell.Add(dgvRow.Cells(C_MODBUS_COL_REGNUMS))
            ' データ
            If Not isReadMode Then
                listDgvCell.Add(dgvRow.Cells(C_MODBUS_COL_VALUE))
            End If
            ' セルの文字列が取得できない場合処理停止
            For Each cell As DataGridViewCell In listDgvCell
                Dim cellString As String
                cellString = GetCellString(cell.Value)
                ' GetCellString turns Nothing and DBNull into "", so one blank required cell is
                ' enough to skip the row.
                If cellString.Equals("") Then
                    ' 取得できない場合、スキップする
                    CheckSkipRow = True
                    Exit Function
                End If
            Next

        Else
            ' デフォルト端末仕様
            ' 行が非表示の場合処理対象外
            If dgvRow.Visible = False Then
                CheckSkipRow = True
                ' 機種名・回路数の行は処理対象外
            ElseIf dgvRow.Cells(0).Value.Equals(gClsStrings.GetStrings("ID0802013")) _
                    Or dgvRow.Cells(0).Value.Equals(gClsStrings.GetStrings("ID0802014")) Then
                CheckSkipRow = True
            End If
        End If

    End Function

#Region " DataGridView エラー "

    ''' <summary>
    ''' DataGridView エラー処理(無効化)
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dgvList_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgvList.DataError
        '例外をスローしない
        e.Cancel = False
    End Sub
#End Region

    ''' <summary>
    ''' データグリッドビューの表示および入力可能状態を設定する
    ''' </summary>
    ''' <param name="state"></param>
    ''' <remarks></remarks>
    Private Sub DataGridViewEnabled(ByVal state As Boolean)
        ' True restores normal colours, re-evaluates the buttons and ends the mask. False greys
        ' out and locks the grid and every button, and masks change events during communication.
        If state Then
            mChangeMaskFlag = False
            dgvList.Enabled = True
            dgvList.DefaultCellStyle.BackColor = SystemColors.Window
            dgvList.DefaultCellStyle.SelectionBackColor = SystemColors.Highlight
            dgvList.DefaultCellStyle.SelectionForeColor = SystemColors.HighlightText
            ' Buttons are recalculated instead of simply enabled, so generic mode keeps write or
            ' read off when no row qualifies.
            UpdateButtonState(dgvList)
            ExportCSVBtn.Enabled = True

            btnClose.Enabled = True
        Else
            ' Set before communication, so the values read back into cells do not trigger
            ' mirroring, linking or the change flag.
            mChangeMaskFlag = True
            dgvList.DefaultCellStyle.BackColor = SystemColors.Control
            dgvList.DefaultCellStyle.SelectionBackColor = SystemColors.Control
            dgvList.DefaultCellStyle.SelectionForeColor = SystemColors.ControlText
            dgvList.Enabled = False

            btnWrite.Enabled = False
            btnRead.Enabled = False
            ExportCSVBtn.Enabled = False
            btnClose.Enabled = False

        End If
    End Sub

#End Region

#Region "書込"

    ''' <summary>
    ''' 書き込み確認ダイアログフォーム
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnWrite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWrite.Click
        ' Writes every eligible row, circuit by circuit. Each write is checked by reading it back,
        ' and the first hard failure stops the whole operation.
        Dim strSendTargetResult As String = ""
        Dim strRegAddr As String = ""
        Dim strRegNums As String = ""
        Dim iUpdateColumn As Integer = 1
        Dim bAbNormal As Boolean = False
        Dim bWriting As Boolean = False
        Dim bWritingFor2Vol As Boolean = False
        Dim bSkipRow As Boolean
        Dim msg As String
        msg = gClsStrings.GetStrings("ID0802016")
        Dim ret As DialogResult

        ' The default button is No, so pressing Enter does not start the write.
        ret = MessageBox.Show(msg, _
            gClsStrings.GetApplicationTitle(), _
            MessageBoxButtons.YesNo, MessageBoxIcon.Question, _
            MessageBoxDefaultButton.Button2)
        If ret = DialogResult.No Then
            Return
        End If

        Try
            ' DoEvents lets the progress window paint, because all communication runs on the UI
            ' thread.
            DataGridViewEnabled(False)
            mfrmTerminalSettingLoading = New FrmDspPointInit()
            mfrmTerminalSettingLoading.Owner = Me
            mfrmTerminalSettingLoading.prgBarStatus.Style = ProgressBarStyle.Marquee
            mfrmTerminalSettingLoading.Show()
            Application.DoEvents()

            With gClsConfigInfo
                ' Port settings are applied fresh each time from gClsConfigInfo, so changes to the
                ' configuration take effect on the next write.
                ClsCommTerminal.SetParameter(.CommPortNo, .CommBaudrate, .CommStopBit, .CommParity, .CommSendWait, .CommTimeout, .CommRetry)
            End With
            bWriting = ClsCommTerminal.StartCommunication()
            If Not bWriting Then
                txtResult.Text = gClsStrings.GetStrings("ID0802006")
                ' エラー"ERR001":接続に失敗しました。ケーブルなどの接続を確認してください。
                MessageBox.Show(gClsStrings.GetStrings("ID0002001"), _
                        mAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' Returning here still runs the Finally block, which stops communication and
                ' re-enables the form.
                Return
            Else
                txtResult.Text = gClsStrings.GetStrings("ID0802005")
            End If

            ' 列数ループ
            For iCircuitNum As Integer = 1 To mCircuitNum

                ' １行ずつ書き込みを実行する
                For Each row As DataGridViewRow In dgvList.Rows

                    ' Blank generic rows, hidden rows and header rows are never written.
                    bSkipRow = CheckSkipRow(row, False)
                    If Not bSkipRow Then

                        '3相目(V3,I3,P3)は2次電圧判定を行わない
                        bWritingFor2Vol = IsWrittingForSecondVolt(row, iUpdateColumn)
                        If Not bWritingFor2Vol Then
                            Continue For
                        End If

                        '3P4W,0レジスタの場合はしてはいけない
                        bWritingFor2Vol = IsWrittingFor3Side(row, iUpdateColumn)
                        If Not bWritingFor2Vol Then
                            Continue For
                        End If

                        'I0rの第2点目(I0r, P0r, PF0r)
                        'と第3点目(PHIr0, VTC)(3sys only)
                        bWritingFor2Vol = IsWrittingForI0r(row, iUpdateColumn)
                        If Not bWritingFor2Vol Then
                            Continue For
                        End If
                        '書き込み先の情報を取得する
                        GetTargetInfo(row, strRegAddr, strRegNums, iCircuitNum)

                        '乗率を取得する
                        Dim strMultiplier As String = ""
                        If Not mModelCode.Equals(C_GENERIC_MODBUS) Then
                            Dim subItemInfo As ClsSetItemInfo = CType(row.Tag, ClsSetItemInfo)
                            Dim subItem As New ArrayList
                            subItem = subItemInfo.SubItems(subItemInfo.SelIndex)

                            ' A row controlled by another item takes its multiplier from the row
                            ' whose element 10 matches and whose element 11 equals the
                            ' controller's current value. Otherwise the row uses its own
                            ' multiplier.
                            If Not subItem(C_MODBUS_ITEM_MAX).Equals("") Then
                                ' The controlling row's value is converted implicitly to Integer.
                                ' Non-numeric text throws, and the outer catch ends the write.
                                Dim data As Integer = dgvList.Rows(CType(subItem(C_MODBUS_ITEM_MAX).ToString, Integer) + mConfigItemsSIndex - 1).Cells(iUpdateColumn).Value

                                For Each _row As DataGridViewRow In dgvList.Rows
                                    If IsNothing(_row.Tag) = True Then
                                        Continue For
                                    End If
                                    Dim subItemInfo1 As ClsSetItemInfo = CType(_row.Tag, ClsSetItemInfo)
                                    Dim subItem1 As New ArrayList
                                    subItem1 = subItemInfo1.SubItems(subItemInfo1.SelIndex)

                                    If subItem1(C_MODBUS_ITEM_MAX).ToString.Equals(subItem(C_MODBUS_ITEM_MAX).ToString) And subItem1(11).ToString.Equals(data.ToString) Then

                                        'Modelcord=="0000"以外の場合、必ずマルチカウントを取得する
                                        GetMultiplierValue(_row, iCircuitNum, strMultiplier)
                                        Exit For
                                    End If
                                Next
                            Else
                                'Modelcord=="0000"以外の場合、必ずマルチカウントを取得する
                                GetMultiplierValue(row, iCircuitNum, strMultiplier)
                            End If
                        End If

                        ' In generic mode the data cell is always column 2.
                        If mModelCode.Equals(C_GENERIC_MODBUS) Then
                            iUpdateColumn = C_MODBUS_COL_VALUE
                        End If
                        Dim strData As String = GetCellString(row.Cells(iUpdateColumn).Value)
                        Dim multiplierValue As Decimal
                        Dim totalValue As Decimal

                        ' Values are scaled and truncated toward zero: positive values use Floor,
                        ' negative ones Ceiling. For example, 12.34 × 100 sends 1234, and −1.239 ×
                        ' 100 sends −123. If either text fails to parse, the cell text is sent
                        ' unchanged.
                        If Decimal.TryParse(strData, totalValue) And Decimal.TryParse(strMultiplier, multiplierValue) Then
                            If totalValue > Decimal.Zero Then
                                strData = System.Math.Floor(totalValue * multiplierValue)
                            Else
                                strData = System.Math.Ceiling(totalValue * multiplierValue)
                            End If

                        End If

                        ' strSendTargetResult receives the device response, and a busy code leads
                        ' into the retries below.
                        bWriting = WriteRegister(strRegAddr, strRegNums, strData, strSendTargetResult)
                        '機器ビジー:Write
                        If Not bWriting And strSendTargetResult.Equals(C_BUSY_ERRORCODE) Then
                            Dim times As Integer = 0
                            Threading.Thread.Sleep(C_WRITING_WAIT_TIME)
                            times += C_WRITING_WAIT_TIME
                            While Not bWriting And strSendTargetResult.Equals(C_BUSY_ERRORCODE) And times < C_WRITING_TIMEOUT_ME96SS_VERB
                                bWriting = WriteRegister(strRegAddr, strRegNums, strData, strSendTargetResult)
                                Threading.Thread.Sleep(C_WRITING_RTRY_WAIT_TIME_ME96SS_VERB)
                                times += C_WRITING_RTRY_WAIT_TIME_ME96SS_VERB
                            End While
                        End If
                        ' After a successful write, the register is read back until it matches the
                        ' sent text or the elapsed count passes the timeout. The comparison is by
                        ' string, so the read value must have exactly the same text form as
                        ' strData.
                        If bWriting Then
                            Dim times As Integer = 0
                            Threading.Thread.Sleep(C_WRITING_WAIT_TIME_ME96SS_VERB)
                            times += C_WRITING_WAIT_TIME_ME96SS_VERB
                            Do
                                bWriting = ReadRegister(strRegAddr, strRegNums, strSendTargetResult)
                                If bWriting Then
                                    If Not strData.Equals(strSendTargetResult) Then
                                        ' A value that still differs at the timeout is shown in
                                        ' red. bAbNormal is set, and the loop moves on to the next
                                        ' row.
                                        If times > C_WRITING_TIMEOUT Then
                                            '書き込めた値と読込めた値が異なる場合
                                            row.Cells(iUpdateColumn).Value = strSendTargetResult
                                            row.Cells(iUpdateColumn).Style.ForeColor = Color.Red
                                            bAbNormal = True
                                            Exit Do
                                        Else
                                            Threading.Thread.Sleep(C_WRITING_RTRY_WAIT_TIME)
                                            times += C_WRITING_RTRY_WAIT_TIME
                                        End If
                                    Else
                                        ' A confirmed cell regains its normal colour: grey for
                                        ' read-only cells, black otherwise.
                                        If row.Cells(iUpdateColumn).ReadOnly Then
                                            row.Cells(iUpdateColumn).Style.ForeColor = Color.Gray
                                        Else
                                            row.Cells(iUpdateColumn).Style.ForeColor = SystemColors.ControlText
                                        End If
                                        Exit Do
                                    End If
                                Else
                                    ' If read-back keeps failing until the timeout, bWriting stays
                                    ' False, and the check below stops the whole write.
                                    If times > C_WRITING_TIMEOUT Then
                                        '読込に失敗した場合
                                        row.Cells(iUpdateColumn).Style.ForeColor = Color.Red
                                        bAbNormal = True
                                        Exit Do
                                    Else
                                        Threading.Thread.Sleep(C_WRITING_RTRY_WAIT_TIME)
                                        times += C_WRITING_RTRY_WAIT_TIME
                                    End If
                                End If
                            Loop

                        Else
                            ' The write itself failed: the cell turns red, and the check below
                            ' stops the operation.
                            row.Cells(iUpdateColumn).Style.ForeColor = Color.Red
                        End If

                        ' A hard failure ends the write at once, so the remaining rows and
                        ' circuits are left unsent. Finally still runs the cleanup.
                        If Not bWriting Then
                            txtResult.Text = gClsStrings.GetStrings("ID0802006") _
                                                    & " : " & strSendTargetResult
                            Return
                        End If
                    End If
                    ' Keeps the window responsive between rows.
                    Application.DoEvents()
                Next

                ' 次の列の更新のため次の更新項目を取得する
                iUpdateColumn = iUpdateColumn + 2
                Application.DoEvents()
            Next
            ' Reached only when every row was written. The change flag is cleared only if no
            ' read-back differed.
            txtResult.Text = gClsStrings.GetStrings("ID0802007")
            If bAbNormal Then
                ' エラー"ERR008":読込み値が書込み値に等しくない
                MessageBox.Show(gClsStrings.GetStrings("ID0802010"), _
                                            mAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                mChangeFlag = False
            End If
        Catch ex As Exception
            DebugWriteLineEx(ex)
            txtResult.Text = gClsStrings.GetStrings("ID0802006") & " : " & ex.Message
            MessageBox.Show(ex.Message, mAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ClsCommTerminal.StopCommunication()
            mfrmTerminalSettingLoading.Close()
            mfrmTerminalSettingLoading.Dispose()
            DataGridViewEnabled(True)
            Me.Activate()
        End Try
    End Sub

    ''' <summary>
    '''  任意のレジスタに書き込む
    ''' </summary>
    ''' <param name="regAddr">登録するレジスタ</param>
    ''' <param name="regNums">登録するサイズ</param>
    ''' <param name="value">書き込む値</param>
    ''' <param name="result">処理結果</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function WriteRegister(ByVal regAddr As String, _
                                   ByVal regNums As String, _
                                   ByVal value As String, _
                                   ByRef result As String) As Boolean
        ' Any result starting with "Err" counts as failure. An exception also returns False and
        ' leaves result with whatever value the caller passed in.
        Dim transmissionData As New ClsRegisterReg
        WriteRegister = False
        Try
            With transmissionData
                .SlaveAddress = mSlaveAddr.ToString
                .RegisterAddress = regAddr
                .RegisterLength = regNums
                .RegisterValue = value
            End With

            ' レジスタに書き込み値を書き込む
            result = ClsCommTerminal.WriteRegister(transmissionData)
            ' レジスタ書き込みの結果がエラーの場合
            If result.StartsWith("Err") Then
                Return False
            End If

            WriteRegister = True
        Catch ex As Exception
            DebugWriteLineEx(ex)
        End Try
    End Function

    ''' <summary>
    ''' Reads every eligible row, circuit by circuit, into the grid and divides by the row's
    ''' multiplier. The first failed read stops the operation. Unlike write, it applies no wiring
    ''' checks and also disables the whole form.
    ''' </summary>
    Private Sub btnRead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRead.Click
        Dim strReadRegisterResult As String = ""
        Dim strRegAddr As String = ""
        Dim strRegNums As String = ""
        Dim iUpdateColumn As Integer = 1
        Dim bReading As Boolean
        Dim bSkipRow As Boolean

        Dim msg As String
        msg = gClsStrings.GetStrings("ID0802017")
        Dim ret As DialogResult

        ret = MessageBox.Show(msg, _
            gClsStrings.GetApplicationTitle(), _
            MessageBoxButtons.YesNo, MessageBoxIcon.Question, _
            MessageBoxDefaultButton.Button2)
        If ret = DialogResult.No Then
            Return
        End If

        Try
            DataGridViewEnabled(False)
            ' The whole form is disabled, not just the grid, so no control can be used while the
            ' grid fills.
            Me.Enabled = False
            mfrmTerminalSettingLoading = New FrmDspPointInit()
            mfrmTerminalSettingLoading.Owner = Me
            mfrmTerminalSettingLoading.prgBarStatus.Style = ProgressBarStyle.Marquee
            mfrmTerminalSettingLoading.Show()
            Application.DoEvents()

            With gClsConfigInfo
                ClsCommTerminal.SetParameter(.CommPortNo, .CommBaudrate, .CommStopBit, .CommParity, .CommSendWait, .CommTimeout, .CommRetry)
            End With

            bReading = ClsCommTerminal.StartCommunication()
            If Not bReading Then

                txtResult.Text = gClsStrings.GetStrings("ID0802006")
                ' エラー"ERR001":接続に失敗しました。ケーブルなどの接続を確認してください。
                MessageBox.Show(gClsStrings.GetStrings("ID0002001"), _
                        mAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            Else
                txtResult.Text = gClsStrings.GetStrings("ID0802005")
            End If

            ' 列数ループ
            For iCircuitNum As Integer = 1 To mCircuitNum
                ' １行ずつ読み込みを実行する
                For Each row As DataGridViewRow In dgvList.Rows

                    ' Uses read mode, so a generic row needs only an address and a length.
                    bSkipRow = CheckSkipRow(row, True)
                    If Not bSkipRow Then

                        GetTargetInfo(row, strRegAddr, strRegNums, iCircuitNum)

                        If mModelCode.Equals(C_GENERIC_MODBUS) Then
                            iUpdateColumn = C_MODBUS_COL_VALUE
                        End If
                        ' One failed read ends the whole operation. Rows already read keep their
                        ' new values.
                        bReading = ReadRegister(strRegAddr, strRegNums, strReadRegisterResult)
                        If Not bReading Then
                            txtResult.Text = gClsStrings.GetStrings("ID0802006") _
                                        & " : " & strReadRegisterResult
                            row.Cells(iUpdateColumn).Style.ForeColor = Color.Red
                            Return
                        End If


                        Dim decData As Decimal
                        Dim decMultiplier As Decimal

                        If Not mModelCode.Equals(C_GENERIC_MODBUS) Then

                            Dim strMultiplier As String = ""
                            Dim subItemInfo As ClsSetItemInfo = CType(row.Tag, ClsSetItemInfo)
                            Dim subItem As New ArrayList()
                            subItem = subItemInfo.SubItems(subItemInfo.SelIndex)

                            ' A controlled row takes its multiplier and unit from the row chosen
                            ' by the controller's current value, as in the write path. The unit
                            ' text is copied into the cell right of the value.
                            If Not subItem(C_MODBUS_ITEM_MAX).Equals("") Then
                                Dim data As Integer = dgvList.Rows(CType(subItem(C_MODBUS_ITEM_MAX).ToString, Integer) + mConfigItemsSIndex - 1).Cells(iUpdateColumn).Value

                                For Each _row As DataGridViewRow In dgvList.Rows
                                    If IsNothing(_row.Tag) = True Then
                                        Continue For
                                    End If
                                    Dim subItemInfo1 As ClsSetItemInfo = CType(_row.Tag, ClsSetItemInfo)
                                    Dim subItem1 As New ArrayList
                                    subItem1 = subItemInfo1.SubItems(subItemInfo1.SelIndex)

                                    If subItem1(C_MODBUS_ITEM_MAX).ToString.Equals(subItem(C_MODBUS_ITEM_MAX).ToString) And subItem1(11).ToString.Equals(data.ToString) Then

                                        'Modelcord=="0000"以外の場合、必ずマルチカウントを取得する
                                        GetMultiplierValue(_row, iCircuitNum, strMultiplier)
                                        row.Cells(iUpdateColumn + 1).Value = subItem1(8)
                                        Exit For
                                    End If
                                Next
                            Else
                                'Modelcord=="0000"以外の場合、必ずマルチカウントを取得する
                                GetMultiplierValue(row, iCircuitNum, strMultiplier)
                                row.Cells(iUpdateColumn + 1).Value = subItem(8)
                            End If

                            ' The read value is divided by the multiplier and truncated toward
                            ' zero. For example, 1234 with multiplier 100 shows 12. A multiplier
                            ' of 0 throws, and the outer catch ends the read. Text that is not
                            ' numeric is shown as read.
                            If Decimal.TryParse(strReadRegisterResult, decData) And Decimal.TryParse(strMultiplier, decMultiplier) Then
                                If decData > Decimal.Zero Then
                                    row.Cells(iUpdateColumn).Value = CType(System.Math.Floor(decData / decMultiplier), String)
                                Else
                                    row.Cells(iUpdateColumn).Value = CType(System.Math.Ceiling(decData / decMultiplier), String)
                                End If
                            Else
                                row.Cells(iUpdateColumn).Value = strReadRegisterResult
                            End If
                        Else
                            row.Cells(iUpdateColumn).Value = strReadRegisterResult
                        End If

                        If row.Cells(iUpdateColumn).ReadOnly Then
                            row.Cells(iUpdateColumn).Style.ForeColor = Color.Gray
                        Else
                            row.Cells(iUpdateColumn).Style.ForeColor = SystemColors.ControlText
                        End If
                    End If

                    Application.DoEvents()
                Next

                ' 次の列の更新のため次の更新項目を取得する
                iUpdateColumn = iUpdateColumn + 2
                Application.DoEvents()
            Next
            txtResult.Text = gClsStrings.GetStrings("ID0802007")
            ' After a full read the grid matches the device, so there is nothing unsaved.
            mChangeFlag = False
        Catch ex As Exception
            DebugWriteLineEx(ex)
            txtResult.Text = gClsStrings.GetStrings("ID0802006") & " : " & ex.Message
            MessageBox.Show(ex.Message, mAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ClsCommTerminal.StopCommunication()
            mfrmTerminalSettingLoading.Close()
            mfrmTerminalSettingLoading.Dispose()
            Me.Enabled = True
            DataGridViewEnabled(True)
            Me.Activate()
        End Try
    End Sub
    ''' <summary>
    ''' 書き込み先の情報を取得する
    ''' </summary>
    ''' <param name="row">取得元の行</param>
    ''' <param name="regAddr">書き込み先のレジスタアドレス</param>
    ''' <param name="regNums">書き込み先のデータレングス</param>
    ''' <param name="updateColumn">更新する列</param>
    ''' <remarks></remarks>
    Private Sub GetTargetInfo(ByVal row As DataGridViewRow, _
                              ByRef regAddr As String, _
                              ByRef regNums As String, _
                              ByVal updateColumn As Integer)
        ' The unit type is fetched for every row, but only used in the default layout.
        Dim info As ClsSetItemInfo
        Dim strUnitType As String = ""
        Dim subItem As ArrayList
        strUnitType = gClsModelInfo.GetUnitType(mModelCode)
        If Not mModelCode.Equals(C_GENERIC_MODBUS) Then
            ' Address = relative base + offset × (circuit − 1) + element 2. For example, base
            ' 1000, offset 200, circuit 3 and element "10" give 1410. The Integer sum is passed
            ' back as text.
            If 0 = String.Compare(strUnitType, "1") Then
                info = CType(row.Tag, ClsSetItemInfo)
                subItem = info.SubItems(info.SelIndex)
                '端末設定読込み時の現在のレジスタアドレスを設定する
                '相対レジスタ + オフセット値・（実行回数-１） + 相対アドレスを設定する
                regAddr = mRelativeRegister + (mOffsetValue * (updateColumn - 1)) + CType(subItem(2), Integer)
                regNums = subItem(3).ToString

            Else
                '１相３線式、３相３線式の場合、通常
                info = CType(row.Tag, ClsSetItemInfo)
                subItem = info.SubItems(info.SelIndex)
                '通常マップ、固定レジスタアドレスを設定する
                regAddr = subItem(2).ToString
                regNums = subItem(3).ToString

            End If
        Else
            ' Generic rows take the address and length from columns 0 and 1. Through
            ' GetCellString, an Integer cell value comes back as its digits.
            regAddr = GetCellString(row.Cells(C_DEFTERM_COL_ITEM).Value)
            regNums = GetCellString(row.Cells(C_DEFTERM_COL_VALUE).Value)
        End If
    End Sub

    ''' <summary>
    '''  任意のレジスタから読み込む
    ''' </summary>
    ''' <param name="regAddr">登録するレジスタ</param>
    ''' <param name="regNums">登録するサイズ</param>
    ''' <param name="result">処理結果</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ReadRegister(ByVal regAddr As String, _
                                  ByVal regNums As String, _
                                  ByRef result As String) As Boolean
        ' Empty text counts as a failure just like an "Err" code, so callers never get a blank
        ' successful result.
        Dim transmissionData As New ClsRegisterReg
        Dim receivedData As New ClsRegisterReg

        ReadRegister = False
        Try
            With transmissionData
                .SlaveAddress = mSlaveAddr.ToString
                .RegisterAddress = regAddr
                .RegisterLength = regNums
                ' OverflowCheck is always sent as "" by this form.
                .OverflowCheck = ""
            End With

            receivedData = ClsCommTerminal.ReadRegister(transmissionData)
            result = receivedData.RegisterValue

            ' レジスタから読み込んだ結果が空もしくは、エラー場合
            If result.Equals("") OrElse result.StartsWith("Err") Then
                Return False
            End If

            ReadRegister = True
        Catch ex As Exception
            DebugWriteLineEx(ex)
        End Try
    End Function

    ''' <summary>
    ''' DataGridViewの値を文字列として取得する
    ''' </summary>
    ''' <param name="value">タイプヌルを挟む場合、オブジェクトタイプの引数</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetCellString(ByVal value As Object) As String
        ' Nothing and DBNull both become "", the value the skip and range checks treat as blank.
        If value Is Nothing OrElse TypeOf (value) Is DBNull Then
            Return ""
        End If

        ' CType converts non-string values, such as the Integer address cells, to their text form.
        Return CType(value, String)
    End Function

    ''' <summary>
    ''' Exceptions passed here are not rethrown, so each caller's catch block ends its operation
    ''' without showing anything.
    ''' </summary>
    Private Sub DebugWriteLineEx(ByVal ex As Exception)
        Try
        Catch

        End Try
    End Sub

#End Region

#Region " 補完処理 "

    ''' <summary>
    ''' 機種名と回路数データを一覧に追加する
    ''' </summary>
    ''' <param name="dgv"></param>
    ''' <remarks></remarks>
    Private Sub AddModelNameCircuitNum(ByVal dgv As DataGridView)
        ' Adds the two header rows (model name and circuit count) in front of the setting rows,
        ' for unit type "1" only. rowindex steps through columns, not rows.
        Dim strUnitType As String = ""
        Dim productAndModels As New ArrayList
        Dim rowindex As Integer = 1
        Dim cell As DataGridViewButtonCell

        Try
            strUnitType = gClsModelInfo.GetUnitType(mModelCode)

            If 0 = String.Compare(strUnitType, "1") Then

                ' Column 0 of each header row is replaced by a button cell that shows a translated
                ' label. CheckSkipRow recognises these rows by those labels.
                dgv.Rows.Add()
                cell = New DataGridViewButtonCell
                cell.Value = gClsStrings.GetStrings("ID0802013") '機種名
                dgv.Rows(0).Cells(0) = cell

                dgv.Rows.Add()
                cell = New DataGridViewButtonCell
                cell.Value = gClsStrings.GetStrings("ID0802014") '回路数
                dgv.Rows(1).Cells(0) = cell

                '機種名と使用数を設定する

                productAndModels = gClsModelInfo.GetProductAndModels(mModelCode)
                ' Each circuit's value cell gets the model name and that circuit's entry from
                ' C_TBL_CIRCUIT_NUM. Value and unit cells are made read-only.
                For i As Integer = 1 To mCircuitNum

                    dgv.Rows(0).Cells(rowindex).Value = DirectCast(productAndModels(1), String)
                    dgv.Rows(0).Cells(rowindex).ReadOnly = True

                    dgv.Rows(1).Cells(rowindex).Value = C_TBL_CIRCUIT_NUM(i - 1)
                    dgv.Rows(1).Cells(rowindex).ReadOnly = True
                    rowindex += 1

                    dgv.Rows(0).Cells(rowindex).ReadOnly = True
                    dgv.Rows(1).Cells(rowindex).ReadOnly = True
                    rowindex += 1

                Next

                Dim circuitNumAndOffsetInfo As New ArrayList
                circuitNumAndOffsetInfo = gClsModelInfo.GetCircuitNumAndOffsetValue(mModelCode)
                ' Same "99" test as in Load. The circuit-count row is hidden, and CheckSkipRow
                ' then skips it as hidden.
                If DirectCast(circuitNumAndOffsetInfo(0), String).Equals("99") Then
                    'VTの場合は、回数を１回繰り返す
                    dgv.Rows(1).Visible = False
                End If
            End If
        Catch ex As Exception
            DebugWriteLineEx(ex)
        End Try

    End Sub

    ''' <summary>
    ''' When a controlling item's value changes, every row it controls gets the default and unit of
    ''' the variant chosen by that value. The target row is found through the key table built in
    ''' DispListForDefTerm.
    ''' </summary>
    Private Sub LinkItemIdSetItemSet(ByVal sender As Object, _
                                     ByVal Row As Integer, _
                                     ByVal Col As Integer)
        Dim dgv As DataGridView = CType(sender, DataGridView)

        Dim dgRow As DataGridViewRow = dgv.Rows(Row)
        Dim info As ClsSetItemInfo = CType(dgRow.Tag, ClsSetItemInfo)
        Dim strItemId As String = ""
        Dim targetCircuit As Integer = 0
        Dim targetPosition As String = ""
        Dim configItemIdList As New ArrayList
        Dim defValueSubItem As New ArrayList
        Dim totalDefValueSubItem As New ArrayList
        Dim htHyoujiRowIndex As Integer = 0
        Try
            strItemId = info.SetId '項目Id
            ' The new value is converted to Integer. Non-numeric text throws, the catch ends the
            ' update silently, and dependent rows are left unchanged.
            targetCircuit = dgv.Rows(Row).Cells(Col).Value '選択したインデックス
            configItemIdList = gClsModelInfo.GetConfigListItemIdList(mModelCode, info.SetId, info.SubItems.Count.ToString)
            For Each itemId As Integer In configItemIdList

                defValueSubItem = gClsModelInfo.GetConfigItem(mModelCode, info.SetId, info.SubItems.Count.ToString, itemId)
                '選択された項目IDに対して選択した回路数対応のサブアイテムIDを取得する
                If targetCircuit = CType(defValueSubItem(1), Integer) Then
                    ' The match is stored as a zero-based position for comparison with element 11.
                    ' For example, list entry 3 gives "2". If nothing matches, targetPosition
                    ' stays "".
                    targetPosition = CType(itemId - 1, String)
                    Exit For
                End If
            Next

            ' Starts after the header rows, whose Tag is Nothing, and visits every setting row.
            For iRowCounter As Integer = mConfigItemsSIndex To dgvList.Rows.Count - 1

                dgRow = dgv.Rows(iRowCounter)
                info = CType(dgRow.Tag, ClsSetItemInfo)
                totalDefValueSubItem = info.SubItems(info.SelIndex)
                '項目において選択されている項目スレーブアドレスを取得

                If CType(totalDefValueSubItem(C_MODBUS_ITEM_MAX), String).Equals(strItemId) _
                    And CType(totalDefValueSubItem(11), String).Equals(targetPosition) Then
                    ' Detached so the writes below do not run CellValueChanged again.
                    RemoveHandler Me.dgvList.CellValueChanged, AddressOf dgvList_CellValueChanged
                    Dim strHyoujiHantei As String
                    ' Rebuilds the "item id + space + address" key from elements 10 and 2, which
                    ' points at the visible row registered for this position.
                    strHyoujiHantei = totalDefValueSubItem(C_MODBUS_ITEM_MAX).ToString & " " & totalDefValueSubItem(2).ToString
                    htHyoujiRowIndex = mHtHyoujiRowIndex.Item(strHyoujiHantei)

                    ' Writes the default value (element 7) and unit (element 8) into that row's
                    ' circuit value cell and the cell to its right.
                    dgv.Rows(htHyoujiRowIndex).Cells(Col).Value = totalDefValueSubItem(7)
                    dgvList.Rows(htHyoujiRowIndex).Cells(Col + 1).Value = totalDefValueSubItem(8)
                    AddHandler Me.dgvList.CellValueChanged, AddressOf dgvList_CellValueChanged
                End If
            Next
        Catch ex As Exception
            DebugWriteLineEx(ex)
        End Try

    End Sub

    ''' <summary>
    ''' 選択セルの値が"1"以外なら、３点目以降のセルを選択不可に設定する
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="Identification">選択セルのディスプレイタイプ</param>
    ''' <param name="Row">選択セルの行番号</param>
    ''' <param name="Col">選択セルの列番号</param>
    ''' <remarks></remarks>
    Private Sub IdentificationSetNonSet(ByVal sender As Object, _
                                        ByVal Identification As String, _
                                        ByVal Row As Integer, _
                                        ByVal Col As Integer)

        ' Only the identification value "1" has an effect. A selected cell holding anything other
        ' than 1 locks the rows marked in SubItems, and 1 unlocks them.
        Dim dgv As DataGridView = CType(sender, DataGridView)

        Try
            '"1"の場合

            If Identification.Equals("1") Then
                '選択している項目の値が"1"以外の場合

                If Not CType(dgv.Rows(Row).Cells(Col).Value, Integer).Equals(1) Then
                    '３点目以降のデータグリッドビューのセルを選択不可にする
                    IdentificationSetNonSet_Sub(dgv, Row, True, Color.Gray)
                Else
                    '３点目以降のデータグリッドビューのセルを選択できるようにする
                    IdentificationSetNonSet_Sub(dgv, Row, False, Color.Black)
                End If
            End If
        Catch ex As Exception
            DebugWriteLineEx(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Every setting row whose variant has element 18 equal to "2" gets the given read-only state
    ''' and colour on cells 1 through mCircuitNum.
    ''' </summary>
    Private Sub IdentificationSetNonSet_Sub(ByVal dgv As DataGridView, _
                                            ByVal Row As Integer, _
                                            ByVal ReadOnlyflg As Boolean, _
                                            ByVal ForeColor As Color)
        Dim totalDefValueSubItem As ArrayList
        Dim dgRow As DataGridViewRow = dgv.Rows(Row)
        Dim info As ClsSetItemInfo = CType(dgRow.Tag, ClsSetItemInfo)

        totalDefValueSubItem = New ArrayList()

        Try
            '３点目以降のデータグリッドビューのセルを選択不可にする
            For iRowCounter As Integer = mConfigItemsSIndex To dgvList.Rows.Count - 1

                dgRow = dgv.Rows(iRowCounter)
                info = CType(dgRow.Tag, ClsSetItemInfo)
                totalDefValueSubItem = info.SubItems(info.SelIndex)
                '第３点以上のデータ列のフラグは"2"
                If totalDefValueSubItem(18).Equals("2") Then
                    For iCounter As Integer = 1 To mCircuitNum
                        dgv.Rows(iRowCounter).Cells(iCounter).ReadOnly = ReadOnlyflg
                        dgv.Rows(iRowCounter).Cells(iCounter).Style.ForeColor = ForeColor
                    Next
                End If

            Next
        Catch ex As Exception
            DebugWriteLineEx(ex)
        End Try

    End Sub

    ''' <summary>
    ''' 相判断-３相４線式の二次電圧を確認する、（選択セルがVT TypeかVTWY Type）場合、二次電圧を確認する
    ''' </summary>
    ''' <param name="row"></param>
    ''' <param name="column"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsWrittingForSecondVolt(ByVal row As DataGridViewRow, ByVal column As Integer) As Boolean
        ' Decides whether a row is written. With no second-voltage reference it is written. When a
        ' VT-presence row is referenced, it is written only if that row holds 1. Otherwise it is
        ' written unless the setup matches a direct-connection entry.
        Dim ret As Boolean = False
        Dim pVLtId As Integer = 0
        Dim sVLtId As Integer = 0
        Dim vtYesNo As Integer = -1
        Dim Phase As Integer = 0
        Dim dblVol As Double = 0
        Dim pVLtType As Integer = 0
        If Not mModelCode.Equals(C_GENERIC_MODBUS) Then
            'モデルコードは"0000"じゃない場合
            '二次電圧判定情報を取得する
            GetSecondVolJudgmentInfo(row, column, pVLtId, sVLtId, vtYesNo, Phase, dblVol, pVLtType)
            ' sVLtId keeps its 0 default when element 19 is empty, so rows without a
            ' second-voltage link always pass.
            If 0 = sVLtId Then
                '二次電圧がない場合、結果はＯＫ
                ret = True
            ElseIf 0 <= vtYesNo Then
                'VT有無が設定されている場合、判断する
                If 1 = vtYesNo Then
                    'VT有無 = 1の場合
                    ret = True

                End If
            Else
                '直結回路でない場合、結果はＯＫ
                Dim isDirect As Boolean = IsDirectVoltage(Phase, pVLtType, dblVol)
                If Not isDirect Then
                    ret = True
                End If
            End If
        Else
            '汎用Modbusの場合、OK
            ret = True
        End If

        Return ret
    End Function

    ''' <summary>
    '''  二次電圧判定情報を取得する
    ''' </summary>
    ''' <param name="row"></param>
    ''' <param name="column"></param>
    ''' <param name="intPrimaryVolId"></param>
    ''' <param name="intSecondVolId"></param>
    ''' <param name="intVtYesNo"></param>
    ''' <param name="intPhase"></param>
    ''' <param name="dblVol"></param>
    ''' <param name="intPrimaryVolType"> 一次電圧タイプ</param>
    ''' <remarks></remarks>
    Private Sub GetSecondVolJudgmentInfo(ByVal row As DataGridViewRow, ByVal column As Integer, _
                                       ByRef intPrimaryVolId As Integer, ByRef intSecondVolId As Integer, ByRef intVtYesNo As Integer, ByRef intPhase As Integer, ByRef dblVol As Double, ByRef intPrimaryVolType As Integer)

        ' Reads the related rows in the given circuit column. Elements 20, 21 and 22 are 1-based
        ' item numbers turned into grid rows by adding the start index. An empty element leaves
        ' the caller's default.
        Dim info As ClsSetItemInfo = CType(row.Tag, ClsSetItemInfo)
        Dim subItem As ArrayList = info.SubItems(info.SelIndex)
        If Not subItem(19).Equals("") Then
            intSecondVolId = CType(subItem(19), Integer)
        End If
        If Not subItem(20).Equals("") Then
            intVtYesNo = CType(dgvList.Rows(CType(subItem(20), Integer) + mConfigItemsSIndex - 1).Cells(column).Value, Integer)
        End If

        If Not subItem(21).Equals("") Then
            intPhase = CType(dgvList.Rows(CType(subItem(21), Integer) + mConfigItemsSIndex - 1).Cells(column).Value, Integer)
        End If
        '一次電圧種別判定
        If Not subItem(22).Equals("") Then
            intPrimaryVolId = CType(subItem(22), Integer)
            ' The primary voltage value and, from that row's current variant, its voltage type
            ' (element 23) are both taken from the row named by element 22.
            dblVol = CType(dgvList.Rows(intPrimaryVolId + mConfigItemsSIndex - 1).Cells(column).Value, Double)
            Dim info1 As ClsSetItemInfo = CType(dgvList.Rows(intPrimaryVolId + mConfigItemsSIndex - 1).Tag, ClsSetItemInfo)
            Dim subItem1 As ArrayList = info1.SubItems(info1.SelIndex)
            If Not subItem1(23).Equals("") Then
                intPrimaryVolType = CType(subItem1(23), Integer)
            End If
        End If
    End Sub

    ''' <summary>
    ''' 直結回路の判断
    ''' </summary>
    ''' <param name="intPhase"></param>
    ''' <param name="intPrimaryVolType"></param>
    ''' <param name="dblVol"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsDirectVoltage(ByVal intPhase As Integer, ByVal intPrimaryVolType As Integer, ByVal dblVol As Double) As Boolean
        ' Returns True only when one entry matches the phase, the primary voltage type and the
        ' voltage all at once. The voltage is compared exactly as a Double, and an empty list
        ' gives False.
        Dim ret As Boolean = False
        Dim configItemId As ArrayList
        Dim directVoltageInfo As ArrayList

        '直結回路を含む場合のみ、直結回路のアイテムIDの取得
        configItemId = gClsModelInfo.GetDirectVoltageItemIdList(mModelCode)
        For Each Item As String In configItemId
            'アイテムIDに対するアイテム定数を取得する
            directVoltageInfo = gClsModelInfo.GetDirectVoltageItem(mModelCode, Item)

            If CType(directVoltageInfo(0), Integer) = intPhase And CType(directVoltageInfo(1), Integer) = intPrimaryVolType _
                               And CType(directVoltageInfo(2), Double) = dblVol Then
                ret = True
                Exit For
            End If
        Next

        Return ret


    End Function

    ''' <summary>
    ''' 3相3線式の場合、０のレジスタを書き込まない処理
    ''' </summary>
    ''' <param name="row">選択しているＤＧＶのノード</param>
    ''' <param name="column">書き込む回路数のカラム数</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsWrittingFor3Side(ByVal row As DataGridViewRow, ByVal column As Integer) As Boolean
        ' When element 24 is set, the row named by element 25 is read in the same circuit column.
        ' A value of 0 keeps this row from being written. Generic mode always writes.
        Dim ret As Boolean = True

        If Not mModelCode.Equals(C_GENERIC_MODBUS) Then

            Dim info As ClsSetItemInfo = CType(row.Tag, ClsSetItemInfo)
            Dim subItem As ArrayList = info.SubItems(info.SelIndex)
            If Not subItem(24).Equals("") Then
                Dim data As Integer = dgvList.Rows(CType(subItem(25).ToString, Integer) + mConfigItemsSIndex - 1).Cells(column).Value
                If data = 0 Then
                    ret = False
                End If
            End If

        End If

        Return ret
    End Function
    ''' <summary>
    ''' Reads one circuit's value for every row, in grid order. Each read result, or "" for a
    ''' skipped row, is appended to infoItems. The first failed read returns False and leaves the
    ''' list partly filled.
    ''' </summary>
    Private Function GetTargetRegisterInfo(ByVal circuitNum As Integer, ByVal infoItems As ArrayList, ByRef result As String) As Boolean
        Dim regAddr As String
        Dim regNums As String
        Dim ret As Boolean = False


        regAddr = ""
        regNums = ""


        Try
            result = ""
            For Each row As DataGridViewRow In dgvList.Rows

                Dim bSkipRow As Boolean = CheckSkipRow(row, True)
                If Not bSkipRow Then
                    GetTargetInfo(row, regAddr, regNums, circuitNum)

                    ret = ReadRegister(regAddr, regNums, result)
                    If Not ret Then
                        Return False
                    End If

                    infoItems.Add(result)
                Else
                    infoItems.Add("")
                End If

                Application.DoEvents()

            Next
            ret = True
        Catch ex As Exception
            DebugWriteLineEx(ex)
        Finally

        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Returns in strMultiplier the factor that grid values are multiplied by before writing and
    ''' divided by after reading. It starts at "1", so any early return or failed read leaves a
    ''' factor of 1.
    ''' </summary>
    Private Sub GetMultiplierValue(ByVal row As DataGridViewRow, ByVal circuitNum As Integer, ByRef strMultiplier As String)

        Dim ret As Boolean = False
        Dim regAddr As String = ""
        Dim result As String = ""
        Dim targetSlaveAddr As String
        Dim info As ClsSetItemInfo = CType(row.Tag, ClsSetItemInfo)
        Dim subItem As New ArrayList
        strMultiplier = "1"

        If Not mModelCode.Equals(C_GENERIC_MODBUS) Then
            '汎用Modbus以外の場合、堅倍率を取得する
            Dim strUnitType As String = gClsModelInfo.GetUnitType(mModelCode)
            If 0 = String.Compare(strUnitType, "1") Then
                targetSlaveAddr = mTerminalIdSub
            Else
                targetSlaveAddr = mSlaveAddr.ToString
            End If
            subItem = info.SubItems(info.SelIndex)

            '倍率が無しの場合、乗率１を設定する
            If "0" >= CStr(subItem(18)) Or subItem(18).Equals("") Then
                strMultiplier = "1"
                Dim decMultiplier As Decimal
                '基本パラメータ下限値_2.1
                If Decimal.TryParse(subItem(14).ToString, decMultiplier) And Not subItem(C_MODBUS_ITEM_MAX).Equals("") Then
                    strMultiplier = subItem(14).ToString

                End If
            Else
                '乗率を取得する
                Dim targetMultiplier As String = gClsModelInfo.GetMultiplierItem(mModelCode, subItem(18))

                If Not targetMultiplier Is Nothing Then

                    ' The multiplier register lies in the same circuit block as the settings:
                    ' relative base + offset × (circuit − 1) + register offset.
                    regAddr = mRelativeRegister + (mOffsetValue * (circuitNum - 1)) + CType(targetMultiplier, Integer)
                    ret = ReadRegister(regAddr, C_MULTIP0LIER_REG_ADDR_LENGTH, result)

                    If Not ret Then
                        Return
                    End If
                    '乗率を計算する
                    Dim decResult1 As Decimal
                    Dim decMultiplier1 As Decimal
                    If Decimal.TryParse(result, decResult1) Then

                        ' The register holds a power of ten. The factor becomes element 14 divided
                        ' by 10^value. For example, a read of −1 gives 0.1, element 14 "1" gives
                        ' 10, and 12.3 is then written as 123.
                        decMultiplier1 = System.Math.Pow(10, System.Convert.ToDouble(decResult1))
                        strMultiplier = decMultiplier1.ToString
                        Dim decMultiplier As Decimal
                        If Decimal.TryParse(subItem(14).ToString, decMultiplier) Then

                            ' A zero power falls back to factor 1 instead of dividing by zero.
                            If Decimal.Compare(decMultiplier1, Decimal.Zero) <> 0 Then
                                strMultiplier = (decMultiplier / decMultiplier1).ToString
                            Else
                                strMultiplier = "1"
                            End If

                        End If
                    Else
                        ' エラー”Err002”：値の異常
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns False, so the row is not written, when the row has a phase reference (element 17),
    ''' no calculation rule (element 12) and the referenced phase row holds 4 in this circuit
    ''' column.
    ''' </summary>
    Private Function IsWrittingForI0r(ByVal row As DataGridViewRow, ByVal column As Integer) As Boolean
        Dim ret As Boolean = True

        If Not mModelCode.Equals(C_GENERIC_MODBUS) Then
            Dim info As ClsSetItemInfo = CType(row.Tag, ClsSetItemInfo)
            Dim subItem As ArrayList = info.SubItems(info.SelIndex)
            If Not subItem(17).Equals("") And subItem(12).Equals("") Then
                Dim targetRow As Integer = CType(subItem(17), Integer) + mConfigItemsSIndex - 1
                ' The phase row's value is converted implicitly to Integer. Non-numeric text
                ' throws, and the caller's catch ends the write.
                Dim data As Integer = dgvList.Rows(targetRow).Cells(column).Value
                If C_3P4W = data Then
                    ret = False
                End If
            End If
        End If
        Return ret
    End Function

#End Region

#Region "CSV出力"
    ''' <summary>
    ''' 端末設定CSV出力
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ExportCSVBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportCSVBtn.Click
        ' Saves the whole grid as CSV: one line of column headers, then one line per visible row.
        Try

            Dim idgColumn As Integer
            Dim idgRow As Integer
            Dim diagResult As DialogResult
            Dim saveFileDlg As SaveFileDialog
            Dim filePath As String
            Dim stringCSV As StringBuilder

            Dim sw As StreamWriter
            Dim celValue As String

            'SaveFileDialogオブジェクトを作成する
            saveFileDlg = New SaveFileDialog()

            '初期表示するフォルダを指定する
            saveFileDlg.InitialDirectory = ""
            saveFileDlg.FileName = ""
            ' Only .csv files are offered. If the dialog is cancelled, nothing is built or
            ' written.
            saveFileDlg.Filter = "*.csv|*.csv"
            'ダイアログのフィルタインデックスを指定する
            saveFileDlg.FilterIndex = 0
            'ダイアログのタイトルを指定する
            saveFileDlg.Title = gClsStrings.GetStrings("ID0802015")
            '初期表示するフォルダの、前に表示した場所を復元するか指定する
            saveFileDlg.RestoreDirectory = True

            '数組を格納するためのインスタンス生成
            stringCSV = New StringBuilder()
            'ダイアログを表示する
            diagResult = saveFileDlg.ShowDialog()

            'OKの場合
            If diagResult = DialogResult.OK Then

                'データグリットビュー列の合計で
                For idgColumn = 0 To dgvList.ColumnCount - 1

                    ' Fields on a line are joined with commas, and a line break follows the last
                    ' column. Header texts are taken as they are.
                    Select Case idgColumn

                            'セルの場合1行目（先頭）ならDGVのヘッダーテキストを追加
                        Case 0
                            stringCSV.Append(dgvList.Columns(idgColumn).HeaderText.ToString)
                            'セルの場合１行目（最後）なら添え字にd仕付けるためにカンマの後に改行コードを追加する
                        Case dgvList.Columns.Count - 1
                            stringCSV.Append("," & dgvList.Columns(idgColumn).HeaderText.ToString & vbNewLine)
                        Case Else
                            stringCSV.Append("," & dgvList.Columns(idgColumn).HeaderText.ToString)
                    End Select
                Next

                '表示されている行数分
                For idgRow = 0 To dgvList.Rows.Count - 1

                    '入力が隠されているか
                    If dgvList.Rows(idgRow).Visible = False Then
                        '隠されている場合、次の行へ
                        Continue For
                    End If

                    '非表示ではなければ選択行分
                    For idgColumn = 0 To dgvList.ColumnCount - 1


                        '文字列に初期化
                        celValue = ""
                        ' Empty cells give an empty field. Others use EditedFormattedValue, so
                        ' list cells export their display text and not the stored value.
                        If dgvList.Rows(idgRow).Cells(idgColumn).Value Is Nothing = True Then
                            '初期化のままで
                        Else
                            celValue = EscapeCsvField(dgvList.Rows(idgRow).Cells(idgColumn).EditedFormattedValue.ToString)

                        End If

                        Select Case idgColumn

                                '先頭列ならセルの値を追加
                            Case 0
                                stringCSV.Append(celValue)
                                '最後の列ならカンマの後にセルの値と改行コードを追加する
                            Case dgvList.Columns.Count - 1
                                stringCSV.Append("," & celValue & vbNewLine)
                            Case Else
                                stringCSV.Append("," & celValue)
                        End Select
                    Next

                Next

                'ファイルパスを変数に格納する
                filePath = saveFileDlg.FileName

                Try

                    'ファイルオープン
                    sw = New StreamWriter(filePath, False, _
                                            System.Text.Encoding.GetEncoding("utf-8"))
                    Try
                        '出力
                        sw.Write(stringCSV.ToString)

                    Catch excp As Exception
                        MessageBox.Show(excp.Message, gClsStrings.GetApplicationTitle(), _
                                                MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Finally

                        'ファイルクローズ
                        sw.Close()
                        sw.Dispose()
                    End Try
                Catch excp As Exception
                    ' Failures while opening the file, such as a path that cannot be written, are
                    ' reported in a message box.
                    MessageBox.Show(excp.Message, gClsStrings.GetApplicationTitle() _
                                        , MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End If
        Catch excp As Exception
        Finally
        End Try


    End Sub
#End Region

End Class
