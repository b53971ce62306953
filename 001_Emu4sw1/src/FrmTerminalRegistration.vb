''' <summary>
''' Edits a grid of terminal registrations. Each configured terminal slot has one row with a name, a
''' Modbus slave address, a read-only circuit count and a model chosen from a combo list. On load
''' the grid is built and filled from gClsConfigInfo. Choosing or loading a multi-circuit main model
''' (unit type "0") inserts three sub-unit rows headed "&lt;id&gt;-1" to "&lt;id&gt;-3" with their
''' slave address locked to "-", and changing the model away removes them. The row header text
''' serves as the terminal ID, so validation, the settings dialog and saving all rely on each main
''' row sitting directly above its sub rows. Registering checks for duplicates and partly filled
''' rows, may stop the acquisition thread and delete the LogData path, writes every row into
''' gClsConfigInfo and saves ConfigInfo.xml, while mChangeFlag tracks unsaved edits for the close
''' prompt.
''' </summary>
Public Class FrmTerminalRegistration

    '============================================================================
    ' Constant
    '============================================================================
    ' コンボボックス列表示テキスト列名
    Private Const C_COLUMN_DISPLAY As String = "Display"

    ' コンボボックス列値列名
    Private Const C_COLUMN_VALUE As String = "Value"

    ' 列インデックス
    Private Const C_COL_TERMINAL As Integer = 0     ' 端末
    ''' <summary>
    ''' Column indexes must match the order in which InitTerminalList adds the columns: name, slave
    ''' address, circuit count, then model.
    ''' </summary>
    Private Const C_COL_SLAVE As Integer = 1        ' Modbusスレーブアドレス
    Private Const C_COL_CIRCUIT As Integer = 2      ' 回路数
    Private Const C_COL_MODEL As Integer = 3        ' 型式
    ''' <summary>
    ''' Sizes the name column in DispTerminalList: it is made at least as wide as 20 full-width "Ｗ"
    ''' characters.
    ''' </summary>
    Private Const C_TERMNAME_MAX As Integer = 20    ' 端末名の表示文字数
    ''' <summary>
    ''' Lower bound used by CellValidating, so an entered address of 0 is rejected.
    ''' </summary>
    Private Const C_SLAVE_MIN As Integer = 1        ' Modbusスレーブアドレスの範囲（最小値）
    ''' <summary>
    ''' Upper bound used by CellValidating, so an address of 256 is rejected and 255 is accepted.
    ''' </summary>
    Private Const C_SLAVE_MAX As Integer = 255      ' Modbusスレーブアドレスの範囲（最大値）
    ''' <summary>
    ''' Sizes the model column in DispTerminalList: it is made at least as wide as 20 "W"
    ''' characters.
    ''' </summary>
    Private Const C_MODEL_MAX As Integer = 20       ' 型式の表示文字数

    ' リストビューの周囲の余白
    Private Const C_LIST_MARGIN As Integer = 6

    ' 型式（汎用Modbus機器）
    Private Const C_GENERIC_MODBUS As String = "0000"

    ' 回路数（単一回路）
    Private Const C_SINGLE_CIRCUIT As String = "-"

    ' 回路数（複数回路主機）
    Private Const C_MULTI_CIRCUIT_MAIN As String = "1"

    ' Modbusスレーブアドレス（複数回路子機）
    Private Const C_MULTI_SLAVE_ADDRESS_MAIN As String = "-"

    '============================================================================
    ' Member variable
    '============================================================================

    ' アプリケーション表題
    Private mAppTitle As String = gClsStrings.GetApplicationTitle()

    ' データが変更されたか否か
    Private mChangeFlag As Boolean = False

    ' DGV内コンボボックスのハンドラを設定するために必要
    Private dataGridViewComboBox As DataGridViewComboBoxEditingControl = Nothing

    ' 型式変更前の値
    Private strBfrModelCode As String = ""

    ' Modbusスレーブアドレス（複数回路主機）
    Private strSlaveAddressMain As String = ""

    '============================================================================
    ' Method
    '============================================================================

    '****************************************************************************
    ' Summary      : 「閉じる」ボタン押下処理
    ' Parameters   : sender As System.Object
    '              : e As System.EventArgs
    ' Returns      : なし
    ' Overrides    : なし
    '****************************************************************************
    Private Sub btnClose_Click(ByVal sender As System.Object, _
                               ByVal e As System.EventArgs) Handles btnClose.Click

        ' 内容に変更がある場合は確認

        If mChangeFlag Then

            ' 「データが変更されています。登録せずに終了しますか？」

            Dim msgboxResult As DialogResult = MessageBox.Show(gClsStrings.GetStrings("ID0702008"), _
                                                               mAppTitle, _
                                                               MessageBoxButtons.YesNo, _
                                                               MessageBoxIcon.Question, _
                                                               MessageBoxDefaultButton.Button2)
            ' The default button is No, so pressing Enter keeps the form open with the edits
            ' intact; only Yes goes on to reload the stored information and close.
            If msgboxResult = Windows.Forms.DialogResult.No Then

                ' 閉じない
                Return

            End If

        End If

        ' 情報ファイルから情報を復元する
        SetSubInfoFromFile()

        ' 閉じる

        Me.Close()

    End Sub

    '****************************************************************************
    ' Summary      : ウィンドウスタイルの設定（閉じるボタン無効）
    ' Parameters   : なし
    ' Returns      : なし
    ' Overrides    : なし
    '****************************************************************************
    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        <Security.Permissions.SecurityPermissionAttribute(Security.Permissions.SecurityAction.LinkDemand, Flags:=Security.Permissions.SecurityPermissionFlag.UnmanagedCode)> Get
            ' ウィンドウスタイルを設定する
            Dim cp As CreateParams = MyBase.CreateParams
            ' ORs this bit into the window class style, which the header above describes as
            ' disabling the close button, so leaving the form goes through btnClose_Click and its
            ' unsaved-changes prompt.
            cp.ClassStyle = cp.ClassStyle Or &H200
            Return cp
        End Get
    End Property

    '****************************************************************************
    ' Summary      : ロード処理
    ' Parameters   : sender As System.Object
    '              : e As System.EventArgs
    ' Returns      : なし
    ' Overrides    : なし
    '****************************************************************************
    Private Sub FrmTerminalRegistration_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' 言語の選択
        gClsStrings.SetTranslationForm(Me)

        ' 型式の編集開始時にBindingContextが作られると、その編集が終了してしまうため先に作成する
        Me.BindingContext = New BindingContext()

        ' DataGridViewコントロール内容(1)
        InitTerminalList(dgvList)

        ' DataGridViewコントロール内容(2)
        DispTerminalList(dgvList)

        ' Focus goes to the grid so keyboard input such as [Del] reaches dgvList_KeyDown straight
        ' away.
        dgvList.Focus()

        ' Filling the cells in DispTerminalList raises CellValueChanged, which sets the flag, so
        ' it has to be cleared after loading or the close prompt would appear without any user
        ' edit.
        mChangeFlag = False

    End Sub

    '****************************************************************************
    ' Summary      : DataGridViewの初期設定
    ' Parameters   : dgv As System.Windows.DataGridView
    ' Returns      : なし
    ' Overrides    : なし
    '****************************************************************************
    Private Sub InitTerminalList(ByVal dgv As DataGridView)
        ' Builds the grid in a fixed order: grid behaviour, three text columns, the model combo
        ' column, then the rows. Any exception stops the remaining steps and is handed to
        ' DebugWriteLineEx.
        Try
            With dgv
                '--------------------------------------------------------------------
                ' DataGridViewのヘッダの自動調整を行わない
                .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None

                ' DataGridViewのヘッダの高さは変更できない
                .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing

                ' DataGridViewの行の自動調整を行う
                .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells

                ' DataGridViewの行のサイズは変更できない
                .RowTemplate.Resizable = DataGridViewTriState.False

                ' DataGridViewの行ヘッダの幅は変更できない
                .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing

                ' DataGridViewは複数選択はできない
                .MultiSelect = False

                ' DataGridViewは行の削除はできない
                .AllowUserToDeleteRows = False

                ' DataGridViewは行の追加はできない
                .AllowUserToAddRows = False

                '--------------------------------------------------------------------
                ' DataGridViewのTerminal名
                Dim colText As New DataGridViewTextBoxColumn

                ' タイトル名
                colText.Name = gClsStrings.GetStrings("ID0702003")

                ' ソート不可
                colText.SortMode = DataGridViewColumnSortMode.NotSortable

                ' The first column added becomes index 0 (C_COL_TERMINAL), so the order of the Add
                ' calls defines every C_COL_ index used elsewhere.
                .Columns.Add(colText)

                ' DataGridViewのスレーブアドレス
                colText = New DataGridViewTextBoxColumn

                ' タイトル名
                colText.Name = gClsStrings.GetStrings("ID0702001")

                ' ソート不可
                colText.SortMode = DataGridViewColumnSortMode.NotSortable

                ' The address column is typed as Integer, so typed text is parsed on commit;
                ' failures go to dgvList_DataError.
                colText.ValueType = GetType(Integer)

                .Columns.Add(colText)

                ' DataGridViewの回路数（表示のみ）
                colText = New DataGridViewTextBoxColumn
                ' The circuit count is never typed by the user; SetSlaveAddressCircuitNum fills it
                ' from the model's unit type.
                colText.Name = gClsStrings.GetStrings("ID0702009")
                colText.SortMode = DataGridViewColumnSortMode.NotSortable
                colText.ValueType = GetType(Integer)
                ' ReadOnly only blocks user editing, so code can still write "1", "-" or the
                ' sub-unit count into these cells.
                colText.ReadOnly = True
                .Columns.Add(colText)

                '--------------------------------------------------------------------
                ' problem 2010/09/15
                ' DataGridViewコンボボックス列における
                ' 「DataSourceNeededException」の対策
                Dim columnWidth As Integer = 0

                ' 機器モデルアイテム作成
                Dim dtModel As DataTable = MakeModelItems(dgvList, columnWidth)

                ' コンボボックス列オブジェクト作成
                Dim colCmb As New DataGridViewComboBoxColumn


                '----------------------------------------------------------------------------------------------------' 
                ' 設定項目　: タイトル
                ' 設定する値: 端末の型式 
                colCmb.Name = gClsStrings.GetStrings("ID0702002")

                ' ソート不可
                colCmb.SortMode = DataGridViewColumnSortMode.NotSortable

                ' The dropdown button is drawn only in the current cell, so other rows show just
                ' the model name.
                colCmb.DisplayStyleForCurrentCellOnly = True
                colCmb.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
                ' The cell Value holds the model code (ValueMember), and the list shows the model
                ' name (DisplayMember), both taken from the table built by MakeModelItems.
                colCmb.DataSource = dtModel.DefaultView
                colCmb.DisplayMember = C_COLUMN_DISPLAY
                colCmb.ValueMember = C_COLUMN_VALUE

                ' problem 2010/09/15
                ' DataGridViewコンボボックス列における「DataSourceNeededException」の対策()
                colCmb.Width = columnWidth
                ' The width is the widest model name measured in MakeModelItems, so no entry in
                ' the list is clipped.
                .Columns.Add(colCmb)

                '--------------------------------------------------------------------
                dgvList.RowCount = gClsConfigInfo.MaxTerminals
                ' Creates gClsConfigInfo.MaxTerminals rows and numbers their headers from "1".
                ' These header strings are the terminal IDs that DispTerminalList, ModifySetData
                ' and the settings dialog read back.
                For idx As Integer = 0 To dgvList.Rows.Count - 1
                    dgvList.Rows(idx).HeaderCell = New ClsExRowHeaderCell
                    dgvList.Rows(idx).HeaderCell.Value = (idx + 1).ToString
                Next

            End With
        Catch ex As Exception
            ' 例外の捕捉
            DebugWriteLineEx(ex)
        Finally
        End Try

    End Sub

    '****************************************************************************
    ' Summary      : 機器モデルのアイテム取得
    ' Parameters   : dgv As System.Windows.Forms.DataGridView
    '              : ref colWidth As Integer
    ' Returns      : 機器モデルのアイテムのデータテーブル
    ' Overrides    : なし
    '****************************************************************************
    Private Function MakeModelItems(ByVal dgv As System.Windows.Forms.DataGridView, _
                                    ByRef colWidth As Integer) As DataTable

        ' データテーブル
        Dim dt As DataTable = Nothing

        ' 機器モデルのテキストの最大幅を求める
        colWidth = 0

        '------------------------------------------------------------------------------------------------------------------------------------
        ' 機器モデルのデータテーブル作成
        dt = New DataTable("ModelTable")
        ' The table has two string columns: the display name and the model code that becomes the
        ' cell value.
        With dt

            ' 機器モデルのデータテーブル
            ' - 表示（機器モデル名）
            .Columns.Add(C_COLUMN_DISPLAY, GetType(String))

            ' - 値　（機器モデルコード）
            .Columns.Add(C_COLUMN_VALUE, GetType(String))

        End With

        ' 複数回路子機を除く機器モデルを追加
        Dim arMember As ArrayList = gClsModelInfo.GetModels()
        ' Clone copies only the schema, giving an empty table with the same columns where the rows
        ' can be collected before sorting.
        Dim dtTemp As DataTable = dt.Clone()

        ' Get Rows
        Dim drTemp() As DataRow

        ' Each member is treated as a string array whose element 0 is the model code and element 1
        ' is the display name.
        For Each memobj As Object In arMember

            Dim memarr() As String = DirectCast(memobj, String())
            Dim strUnitType As String = gClsModelInfo.GetUnitType(memarr(0))
            ' Models of unit type "1" (multi-circuit sub-units) are left out of the main list;
            ' they are offered only in the sub-unit rows through MakeModelItemsForSub.
            If Not strUnitType.Equals("1") Then
                dtTemp.Rows.Add(memarr(1), memarr(0))
            End If

        Next

        ' Sorts by display name, then by code. For example, two models with the same name appear
        ' in ascending code order.
        drTemp = dtTemp.Select(Nothing, C_COLUMN_DISPLAY & " ASC," & C_COLUMN_VALUE & " ASC")

        For Each dr As DataRow In drTemp
            ' ImportRow copies each sorted row into dt, so the list order follows the sort rather
            ' than the order returned by GetModels.
            dt.ImportRow(dr)
        Next

        dtTemp.Dispose()

        ' - 汎用Modbus機器を追加
        Dim strModel As String = gClsStrings.GetStrings("ID0702004")
        ' The generic Modbus entry (code "0000") is added after the sorted models, so it is always
        ' the last item in the list.
        dt.Rows.Add(strModel, C_GENERIC_MODBUS)

        ' 機器モデルコードのアイテム名を最大幅をなるものをセット
        For Each dtRow As DataRow In dt.Rows

            ' 機器モデルの表示文字
            strModel = dtRow(C_COLUMN_DISPLAY).ToString()

            ' 一番幅が長い文字列を求める
            colWidth = Math.Max(colWidth, TextWidth(dgv, strModel))

        Next

        ' 機器モデルコードのデータテーブルを返す
        Return dt

    End Function

    '****************************************************************************
    ' Summary      : DataGridViewの表示
    ' Parameters   : dgv As System.Windows.DataGridView
    ' Returns      : なし
    ' Overrides    : なし
    '****************************************************************************
    Private Sub DispTerminalList(ByVal dgv As DataGridView)
        ' Fills each row from gClsConfigInfo using its header ID, then widens the columns.
        ' Exceptions end the fill and are handed to DebugWriteLineEx.
        Try
            ' ------------------------------------------------------------------------------------------------------------------------------------
            Dim termId As String
            Dim modelCode As String
            Dim Name As String
            Dim SlaveAddress As String
            Dim unitType As String = ""


            ' The unit type is read before the name check, so a main unit with no stored name
            ' still gets its three sub-unit rows. The rows are walked by index up to the current
            ' count, so the sub-unit rows inserted on the way are visited too.
            For Each dr As DataGridViewRow In Enumerable.Range(0, Integer.MaxValue).TakeWhile(Function(i) i < dgv.Rows.Count).Select(Function(i) dgv.Rows(i))

                ' 端末IDの取得
                termId = GetCellString(dr.HeaderCell.Value)
                ' 機器モデルコードの取得
                modelCode = gClsConfigInfo.GetTerminal(termId, "", "ModelCode")
                ' 単複区分取得
                unitType = gClsModelInfo.GetUnitType(modelCode)
                ' 単複区分
                If (0 = String.Compare(unitType, "0")) Then
                    ' 複・主の場合は子機の行を追加
                    AddLineForMultiCircuit(modelCode, dr.Index)
                End If
                ' 端末名
                Name = gClsConfigInfo.GetTerminal(termId, "", "Name")
                ' A row with no stored name leaves its name, address and model cells empty, so
                ' CheckSetData later sees it as an unused row.
                If (Name.Equals("")) Then
                    Continue For
                End If
                '-------------------------------------------------------
                dr.Cells(0).Value = Name
                '-------------------------------------------------------
                ' Modbusスレーブアドレス
                SlaveAddress = gClsConfigInfo.GetTerminal(termId, "", "SlaveAddress")
                ' The stored address string is put straight into the Integer-typed column; for
                ' sub-unit rows SetSlaveAddressCircuitNum then replaces it with "-".
                dr.Cells(1).Value = SlaveAddress
                '-------------------------------------------------------------------------
                ' 機器モデルコードの取得
                modelCode = gClsConfigInfo.GetTerminal(termId, "", "ModelCode")
                '-------------------------------------------------------
                dr.Cells(3).Value = modelCode
                '-------------------------------------------------------
                ' 回路数設定
                SetSlaveAddressCircuitNum(dr.Index, modelCode)
                '-------------------------------------------------------
            Next
            ' Sizes the columns to their content first, so each Max below compares the content
            ' width against a minimum sample width.
            dgvList.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

            ' The final width is the larger of the content width and the sample width, plus the
            ' 6-pixel margin. For example, if the content is 80 px and 20 "Ｗ" are 200 px, the
            ' column becomes 206 px.
            dgvList.Columns(C_COL_TERMINAL).Width = Math.Max(TextWidth(dgv, New String("Ｗ"c, C_TERMNAME_MAX)), dgvList.Columns(C_COL_TERMINAL).Width) + C_LIST_MARGIN
            ' The three "9" characters match the widest allowed address, 255.
            dgvList.Columns(C_COL_SLAVE).Width = Math.Max(TextWidth(dgv, New String("9"c, 3)), dgvList.Columns(C_COL_SLAVE).Width) + C_LIST_MARGIN
            dgvList.Columns(C_COL_CIRCUIT).Width = Math.Max(TextWidth(dgv, New String("W"c, 3)), dgvList.Columns(C_COL_CIRCUIT).Width) + C_LIST_MARGIN
            dgvList.Columns(C_COL_MODEL).Width = Math.Max(TextWidth(dgv, New String("W"c, C_MODEL_MAX)), dgvList.Columns(C_COL_MODEL).Width) + C_LIST_MARGIN

        Catch ex As Exception
            ' 例外の捕捉
            DebugWriteLineEx(ex)
        Finally
        End Try

    End Sub

#Region "DataGridView"
    '****************************************************************************
    ' Summary      : DataGridView入力検証のイベントハンドラ
    ' Parameters   : sender As System.Object
    '              : e As System.Windows.Forms.DataGridViewCellValidatingEventArgs
    ' Returns      : なし
    ' Overrides    : なし
    '****************************************************************************
    Private Sub dgvList_CellValidating(ByVal sender As System.Object, _
                                       ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) _
                                       Handles dgvList.CellValidating

        ' 入力されない場合は処理を終了する
        If e.FormattedValue.Equals("") Then
            ' An empty entry passes here so a cell can be cleared; whether the row is complete is
            ' judged later by CheckSetData.
            Return
        End If

        Dim strModel As String
        Dim strUnitType As String
        Dim chkResult As Boolean
        Dim strInput As String = CStr(e.FormattedValue)

        chkResult = False

        Select Case e.ColumnIndex

            ' The limit is counted in bytes of the system default encoding, not characters. In a
            ' double-byte code page, 20 double-byte characters (40 bytes) pass, while 41
            ' single-byte characters fail.
            Case C_COL_TERMINAL

                '------------------------------------------------------------------------------------------------------------------------------------
                ' 端末名
                ' 文字数は20文字（40バイト）以内
                Dim intLen As Integer = System.Text.Encoding.Default.GetByteCount(strInput)
                If intLen <= 40 Then
                    chkResult = True
                End If

            ' Any text that is not an integer fails, as does any value outside 1–255. For example,
            ' "12" passes, while "0", "256" and "1a" fail.
            Case C_COL_SLAVE

                '------------------------------------------------------------------------------------------------------------------------------------
                ' Modbusスレーブアドレス
                ' 1. 半角数字であっているか
                ' 2. 範囲内にあるか
                ' 3. 複数回路子機の場合は検証しない

                Dim intSlaveAddress As Integer

                ' 1. 2. 数値で範囲内にあるか
                If (Integer.TryParse(strInput, intSlaveAddress)) AndAlso _
                   (C_SLAVE_MIN <= intSlaveAddress AndAlso _
                    C_SLAVE_MAX >= intSlaveAddress) Then
                    chkResult = True
                End If

                ' 3. 機器モデルコード
                strModel = GetCellString(dgvList.Rows(e.RowIndex).Cells(C_COL_MODEL).Value)
                strUnitType = gClsModelInfo.GetUnitType(strModel)

                ' A sub-unit row accepts any address text, because its address is shown as "-" and
                ' ModifySetData takes the main row's address instead.
                If (0 = String.Compare(strUnitType, "1")) Then
                    '-------------------------------------------------------
                    chkResult = True
                    '-------------------------------------------------------
                End If

            ' The circuit column is read-only and the model column takes only listed values, so
            ' neither needs checking.
            Case Else

                chkResult = True
        End Select

        '------------------------------------------------------------------------------------------------------------------------------------
        ' 判定OK?

        If (Not (chkResult)) Then
            ' Cancelling the validation and then the edit throws away the typed text, so the cell
            ' returns to its previous value and leaves edit mode.
            e.Cancel = True

            ' セルの入力を中止する
            dgvList.CancelEdit()
            dgvList.EndEdit()

        End If

    End Sub

    '****************************************************************************
    ' Summary      : DataGridViewセルの値変更のイベントハンドラ
    ' Parameters   : sender As System.Object
    '              : e As System.Windows.Forms.DataGridViewCellEventArgs
    ' Returns      : なし
    ' Overrides    : なし
    '****************************************************************************
    Private Sub dgvList_CellValueChanged(ByVal sender As Object, _
                                         ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) _
                                         Handles dgvList.CellValueChanged

        ' Every change counts, including those made by code (row inserts, circuit counts, Delete
        ' clearing). This is why the Load handler clears the flag after filling the grid.
        mChangeFlag = True

        ' 型式セルには型式名でなく型式コードを保持する
        SetComboEditValue(dgvList, e)

    End Sub

    '****************************************************************************
    ' Summary      : DataGridViewセル書式設定のイベントハンドラ（型式コードを型式名で表示）
    ' Parameters   : sender As System.Object
    '              : e As System.Windows.Forms.DataGridViewCellFormattingEventArgs
    ' Returns      : なし
    ' Overrides    : なし
    '****************************************************************************
    Private Sub dgvList_CellFormatting(ByVal sender As Object, _
                                       ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) _
                                       Handles dgvList.CellFormatting

        ' Only real model cells are formatted (header cells have index -1). When GetComboDisplay
        ' gives Nothing, the stored value is shown as it is.
        If e.ColumnIndex = C_COL_MODEL AndAlso e.RowIndex >= 0 Then
            Dim objModelName As Object = GetComboDisplay(dgvList.Rows(e.RowIndex).Cells(C_COL_MODEL), e.Value)
            If objModelName IsNot Nothing Then
                e.Value = objModelName
                e.FormattingApplied = True
            End If
        End If

    End Sub

    '****************************************************************************
    ' Summary      : DataGridViewデータエラーのイベントハンドラ
    ' Parameters   : sender As System.Object
    '              : e As System.Windows.Forms.DataGridViewDataErrorEventArgs
    ' Returns      : なし
    ' Overrides    : なし
    '****************************************************************************
    Private Sub dgvList_DataError(ByVal sender As System.Object, _
                                  ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) _
                                  Handles dgvList.DataError

        ' エラーを通知しない
        e.Cancel = False

    End Sub

    '****************************************************************************
    ' Summary      : DataGridViewキー下げイベントハンドラ
    ' Parameters   : sender As System.Object
    '              : e As System.Windows.Forms.KeyEventArgs
    ' Returns      : なし
    ' Overrides    : なし
    '****************************************************************************
    Private Sub dgvList_KeyDown(ByVal sender As System.Object, _
                                ByVal e As System.Windows.Forms.KeyEventArgs) _
                                Handles dgvList.KeyDown

        ' [Del]
        If e.KeyData = Keys.Delete Then

            ' アクティブな行を取得
            Dim dgvRow As DataGridViewRow = dgvList.CurrentRow

            ' Delete acts only when the current row is also selected, which a row-header click
            ' brings about together with dgvList_MouseDown.
            If dgvRow Is Nothing _
            OrElse dgvRow.Selected = False Then

                Return

            End If

            ' 機器モデル
            Dim strModel As String = GetCellString(dgvList.Rows(dgvRow.Index).Cells(C_COL_MODEL).Value)

            Dim strUnitType As String = gClsModelInfo.GetUnitType(strModel)
            ' Clearing a multi-circuit main row also removes its three sub rows. The question
            ' defaults to No, and a No answer leaves the row untouched.
            If (0 = String.Compare(strUnitType, "0")) Then
                ' ------------------------------------------------------------------------------------------------------------------------------------
                ' 「複数回路主機を選択した場合、下段の子機も合わせて設定をクリアします。よろしいですか？」
                Dim msgboxResult As DialogResult = MessageBox.Show(gClsStrings.GetStrings("ID0702010"), _
                                                                   mAppTitle, _
                                                                   MessageBoxButtons.YesNo, _
                                                                   MessageBoxIcon.Question, _
                                                                   MessageBoxDefaultButton.Button2)
                If msgboxResult = Windows.Forms.DialogResult.No Then
                    Return
                End If

                ' Removes the three rows below the main row before its cells are cleared, so the
                ' main row's index is still correct.
                DelLineForMultiCircuit(dgvRow.Index)

            End If

            ' 選択されている行の全てのセルをクリアする
            For Each dgvCell As DataGridViewCell In dgvRow.Cells
                ' Every cell, including the read-only circuit cell, is set to Nothing. Each change
                ' raises CellValueChanged and marks the data as changed.
                dgvCell.Value = Nothing
            Next
        End If
    End Sub

    '****************************************************************************
    ' Summary      : DataGridView行ヘッダをクリックしたイベントハンドラ
    ' Parameters   : sender As System.Object
    '              : e As System.Windows.Forms.DataGridViewCellMouseEventArgs
    ' Returns      : なし
    ' Overrides    : なし
    '****************************************************************************
    Private Sub dgvList_RowHeaderMouseClick(ByVal sender As System.Object, _
                                            ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) _
                                            Handles dgvList.RowHeaderMouseClick
        ' Validates the active control, so a cell still being edited is committed or rejected
        ' through CellValidating before the header click takes effect.
        Me.Validate()
    End Sub

    '****************************************************************************
    ' Summary      : DataGridViewマウス押下のイベントハンドラ（行ヘッダの行をアクティブにする）
    ' Parameters   : sender As System.Object
    '              : e As System.Windows.Forms.MouseEventArgs
    ' Returns      : なし
    ' Overrides    : なし
    '****************************************************************************
    Private Sub dgvList_MouseDown(ByVal sender As Object, _
                                  ByVal e As System.Windows.Forms.MouseEventArgs) _
                                  Handles dgvList.MouseDown

        ' Hit-tests the press so a row-header click makes that row current, which dgvList_KeyDown
        ' and ShowTermSetDialog depend on.
        Dim hti As DataGridView.HitTestInfo = dgvList.HitTest(e.X, e.Y)
        If hti.Type = DataGridViewHitTestType.RowHeader AndAlso dgvList.CurrentCellAddress.Y <> hti.RowIndex Then
            ' Keeps the current column when changing rows. When there is no current cell,
            ' CurrentCellAddress.X is -1, so Max picks column 0.
            dgvList.CurrentCell = dgvList.Rows(hti.RowIndex).Cells(Math.Max(dgvList.CurrentCellAddress.X, 0))
        End If

    End Sub

    '****************************************************************************
    ' Summary      : DataGridView行ヘッダをダブルクリックしたイベントハンドラ
    ' Parameters   : sender As System.Object
    '              : e As System.Windows.Forms.DataGridViewCellMouseEventArgs
    ' Returns      : なし
    ' Overrides    : なし
    '****************************************************************************
    Private Sub dgvList_RowHeaderMouseDoubleClick(ByVal sender As System.Object, _
                                                  ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) _
                                                  Handles dgvList.RowHeaderMouseDoubleClick

        ' A double-click on a row header opens the same settings dialog as the settings button.
        ShowTermSetDialog()

    End Sub
#End Region

    Private Sub btnTermSet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTermSet.Click

        ' Uses the current row, which a row-header click sets through dgvList_MouseDown.
        ShowTermSetDialog()

    End Sub

    ''' <summary>
    ''' Opens FrmTerminalSettings for the current row, but only when every cell in the row has a
    ''' value. For a sub-unit row it also needs the main row's address to be set, and no filled sub
    ''' row of the same group may come after an empty one.
    ''' </summary>
    Private Sub ShowTermSetDialog()
        Dim strCircuitNum As String = "" ' 2010/09/30 Adds Ver1.1.6.0() NW-013
        Dim strSlaveAddressSub As String = "" ' 2010/09/30 Adds Ver1.1.6.0() NW-013
        Dim intStrCount As Integer = 0 ' 2010/09/30 Adds Ver1.1.6.0() NW-013

        ' 代入時、文字を区分け
        Dim strArray1() As String
        Dim strArray2() As String

        Try

            ' 端末設定対象行が未選択の場合は処理を終了する
            If dgvList.CurrentRow Is Nothing Then Exit Sub

            '-------------------------------------------------------
            ' any empty cell ?
            Dim emptyCell As Boolean = True
            ' emptyCell stays True only when no cell in the row is empty; the first empty cell
            ' sets it to False and stops the scan.
            For Each dgvCell As DataGridViewCell In dgvList.CurrentRow.Cells

                If GetCellString(dgvCell.Value).Equals("") Then

                    ' empty cell !
                    emptyCell = False
                    Exit For

                End If

            Next

            ' no empty cell ?
            If emptyCell Then

                ' The dialog gets its model from the row. The slave address comes from the row
                ' itself, or from the main row for a sub-unit row.
                Dim dlg As New FrmTerminalSettings

                ' アクティブな行を取得
                dlg.ModelCode = CStr(dgvList.CurrentRow.Cells(C_COL_MODEL).Value)

                ' 単複区分
                strCircuitNum = gClsModelInfo.GetUnitType(dlg.ModelCode)
                '-------------------------------------------------------

                If (0 = String.Compare(strCircuitNum, "1")) Then
                    ' A sub-unit header has the form "<main id>-<n>". For example, "5-2" splits
                    ' into "5" and "2", and 2 is how many rows above the main row sits.
                    Dim strTerminalIdSub As String = CStr(dgvList.CurrentRow.HeaderCell.Value)
                    strArray1 = strTerminalIdSub.Split(CChar("-"))
                    Dim intCnt As Integer = 0
                    ' A suffix that is not a number ends the method without opening the dialog.
                    If Not Integer.TryParse(strArray1(1), intCnt) Then
                        Return
                    End If

                    ' 主機のModbusスレーブアドレスは設定済か確認
                    If (dgvList.Rows(dgvList.CurrentRow.Index - intCnt).Cells(C_COL_SLAVE).Value.ToString().Equals("")) Then
                        Return
                    End If


                    ' Scans every sub row of the same main ID in grid order. Once an empty sub row
                    ' has been seen, any later filled sub row of that group ends the method. For
                    ' example, "5-1" empty and "5-2" filled means no dialog.
                    Dim bIsPress As Boolean = True
                    For Each dr2 As DataGridViewRow In dgvList.Rows

                        strTerminalIdSub = GetCellString(dr2.HeaderCell.Value)
                        strArray2 = strTerminalIdSub.Split(CChar("-"))
                        ' Only two-part headers with the same main ID count. Plain headers such as
                        ' "5" split into a single part and are skipped.
                        If (strArray1(0).Equals(strArray2(0))) And (2 = strArray2.Length) Then
                            Dim bIsEmpty As Boolean = True
                            ' 設定済でないかを確認
                            For Each dr3 As DataGridViewCell In dr2.Cells
                                If Not GetCellString(dr3.Value).Equals("") Then
                                    bIsEmpty = False
                                    Exit For
                                End If
                            Next

                            If bIsEmpty Then
                                ' 未設定の子機がある
                                bIsPress = False
                            ElseIf Not bIsPress Then
                                ' 未設定の子機より後の子機は設定できない
                                Return
                            End If
                        End If
                    Next

                    ' Counts back from the number after the last "-". For example, header "5-3" on
                    ' row 8 points to the main row at index 5, whose address and model code are
                    ' passed to the dialog.
                    dlg.TerminalIdSub = GetCellString(dgvList.CurrentRow.HeaderCell.Value)
                    intStrCount = dlg.TerminalIdSub.LastIndexOf("-"c)
                    strSlaveAddressSub = dlg.TerminalIdSub.Remove(0, intStrCount + 1)
                    dlg.SlaveAddr = CInt(dgvList.Rows(dgvList.CurrentRow.Index - CInt(strSlaveAddressSub)).Cells(C_COL_SLAVE).Value)
                    dlg.ModelCodeMain = CStr(dgvList.Rows(dgvList.CurrentRow.Index - CInt(strSlaveAddressSub)).Cells(C_COL_MODEL).Value)
                Else
                    ' Single-circuit and main rows pass their own address. It was already checked
                    ' to be non-empty and is converted with CInt.
                    dlg.SlaveAddr = CInt(dgvList.CurrentRow.Cells(C_COL_SLAVE).Value)
                End If

                ' SetSubInfoFromFileでgHtModelCodeInfoをクリアしておかないと、
                ' 一度設定すると情報が残ってしまう
                SetSubInfoTerminalRegistation()


                ' gHtModelCodeInfo is rebuilt from the grid just before this call, so the dialog
                ' sees the models currently in the grid rather than the saved ones.
                dlg.ShowDialog()
                ' The dialog is disposed as soon as it closes, since it is created again on every
                ' call.
                dlg.Dispose()
            End If
            '-------------------------------------------------------

        Catch ex As Exception
            ' 例外の補足
            DebugWriteLineEx(ex)
        Finally
        End Try

    End Sub


    '****************************************************************************
    ' Summary      : 「登録」ボタン押下処理
    ' Parameters   : sender As System.Object
    '              : e As System.EventArgs
    ' Returns      : なし
    ' Overrides    : なし
    '****************************************************************************
    Private Sub btnEntry_Click(ByVal sender As Object, _
                               ByVal e As System.EventArgs) Handles btnEntry.Click
        ' Stays True when no acquisition data has to be deleted, so the update steps below still
        ' run.
        Dim bolResultFlg As Boolean = True
        ' Set to 1 only after the acquisition thread has been stopped. Both the normal path and
        ' the Catch use it to restart the thread exactly once.
        Dim btnChoice As Integer = -1

        Try

            ' The acquisition data location is "LogData" under the application directory.
            Dim strPath As String = My.Application.Info.DirectoryPath
            Dim strAcquisitionFileName As String = System.IO.Path.Combine(strPath, "LogData")

            ' 画面を操作不可にする
            Me.Enabled = False

            ' 設定データチェック
            Dim bChk As Boolean = CheckSetData()

            ' 設定データチェックOK?
            If bChk Then
                ' Valid but unchanged data needs nothing saved. The Finally block still runs and
                ' enables the form again.
                If mChangeFlag = False Then
                    Return
                End If

                ' E_CO_040
                ' 取得データファイルが存在したとき
                ' 「端末登録を変更すると、取得データファイルは削除されます。変更内容を登録しますか？」
                Dim StrAcquisitionFileFlag As Boolean

                StrAcquisitionFileFlag = CheckExistFile(strAcquisitionFileName)
                If StrAcquisitionFileFlag = True Then
                    ' The default is Cancel, which aborts without deleting anything. Yes opens the
                    ' location and shows a notice before deleting, and No deletes straight away.
                    Select Case MessageBox.Show(gClsStrings.GetStrings("ID0702006"), _
                                                mAppTitle, _
                                                MessageBoxButtons.YesNoCancel, _
                                                MessageBoxIcon.Question, _
                                                MessageBoxDefaultButton.Button3)

                        Case DialogResult.Yes
                            ' データをエクスプローラで開く
                            OpenExplorer(strAcquisitionFileName)
                            MessageBox.Show(gClsStrings.GetStrings("ID0702007"), mAppTitle, _
                                            MessageBoxButtons.OK, _
                                            MessageBoxIcon.Question)

                        Case DialogResult.No

                        Case Else
                            Return

                    End Select

                    ' データ取得スレッド停止
                    FrmMain.DataReqAcquisitionThreadStop()
                    ' The thread has been stopped, so it must be restarted below or in the Catch.
                    btnChoice = 1
                    ' データファイル削除
                    bolResultFlg = DeleteFile(strAcquisitionFileName)

                End If


                ' データファイル削除成功
                If bolResultFlg = True Then

                    ' 設定前の機器毎情報バックアップ
                    Dim bakConfigInfo As ClsConfigInfo = gClsConfigInfo.DeepCopy()

                    ' 設定データ更新
                    bolResultFlg = ModifySetData()

                    ' The file is written only when every row was stored in gClsConfigInfo. The
                    ' backup is put back only when writing the file fails.
                    If bolResultFlg = True Then

                        ' 設定データファイル更新
                        bolResultFlg = SaveSetFile()

                        ' 設定データファイル更新失敗
                        If bolResultFlg = False Then
                            ' 機器毎情報をバックアップした内容に戻す
                            gClsConfigInfo = bakConfigInfo
                        End If

                    End If

                End If

                ' 共通定数(config.xml集約ファイル格納構造体）の作成
                SetSubInfoFromFile()

                ' データ取得スレッド開始
                If btnChoice = 1 Then
                    ' Reset before restarting, so the thread is not started a second time if an
                    ' exception follows.
                    btnChoice = -1
                    FrmMain.DataReqAcquisitionThreadStart()
                End If

                ' Set after every attempt that passed CheckSetData and got past the delete prompt,
                ' whether or not the save succeeded.
                gblnSetteiEndFlg = True

            Else

                ' 各端末の各項目が登録されていません。
                MessageBox.Show(gClsStrings.GetStrings("ID0702005"), mAppTitle, _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Exclamation)
            End If

        Catch ex As Exception
            ' 停止したデータ取得スレッドを再開する
            If btnChoice = 1 Then
                ' Restores the acquisition thread stopped earlier when a later step throws, before
                ' the error message is shown.
                FrmMain.DataReqAcquisitionThreadStart()
            End If
            MessageBox.Show(ex.Message, mAppTitle, _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Error)
        Finally
            ' Enables the form again on every path, including the early Returns and exceptions.
            Me.Enabled = True
        End Try
    End Sub

    '****************************************************************************
    ' Summary      : 設定データチェック
    '                - 重複チェック
    '                - 必須チェック
    ' Parameters   : なし
    ' Returns      : True  -> 重複なし
    '                False -> 重複あり
    ' Overrides    : なし
    '****************************************************************************
    Private Function CheckSetData() As Boolean

        ' These two variables hold the cell that the Finally block selects when the check fails.
        Dim intEmptyColumn As Integer
        Dim intEmptyRow As Integer

        ' Collects the sub-unit rows of the current group, keyed by the number after "-", until
        ' the next plain-ID row closes the group.
        Dim sltTerminalList As New SortedList(Of Integer, ArrayList)
        Dim intEmptyCnt As Integer
        Dim breturn As Boolean = True

        Try
            sltTerminalList.Clear()

            ' 全行分ループ
            For Each dr As DataGridViewRow In dgvList.Rows
                Dim tmpstr As String
                Dim stu As String
                Dim strTerminalIdSub As String
                Dim strArray1() As String
                Dim intCircuitNum As Integer
                Dim arTerminalInfo As ArrayList
                Dim bIsEmptyAddress As Boolean

                tmpstr = GetCellString(dgvList.Rows(dr.Index).Cells(C_COL_MODEL).Value)
                stu = gClsModelInfo.GetUnitType(tmpstr)

                ' 端末名の重複チェック
                intEmptyColumn = C_COL_TERMINAL
                ' A duplicate name makes intEmptyRow the other row that holds it. For example, if
                ' rows 2 and 7 are both "A", checking row 2 points the cursor at row 7.
                intEmptyRow = IsDuplicate(intEmptyColumn, dr.Index)
                If intEmptyRow >= 0 Then
                    breturn = False
                    Exit For
                End If

                ' 複数回路子機以外はModbusスレーブアドレスの重複チェック
                If (0 <> String.Compare(stu, "1")) Then
                    ' Sub-unit rows skip this check because they all show "-". Empty addresses
                    ' never count as duplicates, since IsDuplicate ignores empty text.
                    intEmptyColumn = C_COL_SLAVE
                    intEmptyRow = IsDuplicate(intEmptyColumn, dr.Index)

                    If intEmptyRow >= 0 Then
                        breturn = False
                        Exit For
                    End If
                End If

                ' 未設定のセル数を数える
                intEmptyCnt = 0
                ' Counts the empty cells in the row and remembers the first one, so the cursor can
                ' be placed on the first missing item.
                For Each dr2 As DataGridViewCell In dr.Cells

                    Dim tmpStr2 As String = GetCellString(dr2.Value)

                    If tmpStr2.Equals("") Then

                        ' 最初の項目が未設定のセルは記憶する
                        If intEmptyCnt = 0 Then
                            intEmptyColumn = dr2.ColumnIndex
                            intEmptyRow = dr.Index
                        End If
                        intEmptyCnt += 1
                    End If
                Next


                ' 空の項目が存在し、全項目が空でない場合
                If intEmptyCnt > 0 AndAlso intEmptyCnt <> dr.Cells.Count Then
                    ' Only a partly filled row fails. With four columns, two empty cells fail,
                    ' while four empty cells mean the row is unused and passes.
                    breturn = False
                    Exit For
                End If

                ' For a sub row "5-2", the key is 2 and the value holds the row index plus whether
                ' the name is empty. ChkEmptyForSubUnit uses this to check fill order.
                strTerminalIdSub = GetCellString(dr.HeaderCell.Value)
                strArray1 = strTerminalIdSub.Split(CChar("-"))

                ' 端末IDに"-"区切り
                If (2 = strArray1.Length) Then
                    ' The key comes from the header suffix, so the list always sorts as 1, 2, 3
                    ' within a group.
                    If Integer.TryParse(strArray1(1), intCircuitNum) Then
                        bIsEmptyAddress = False
                        Dim tmpTermName As String = GetCellString(dgvList.Rows(dr.Index).Cells(C_COL_TERMINAL).Value)

                        If tmpTermName.Equals("") Then
                            ' 端末名称が未設定の場合、スレーブアドレスは空白で設定されている
                            bIsEmptyAddress = True
                        End If
                        arTerminalInfo = New ArrayList
                        arTerminalInfo.Add(dr.Index)
                        arTerminalInfo.Add(bIsEmptyAddress)
                        sltTerminalList.Add(intCircuitNum, arTerminalInfo)
                    End If

                    ' 端末IDに"-"区切り無し
                Else

                    ' 複数回路が設定されたかの確認を行う
                    If sltTerminalList.Count = 3 Then
                        ' A plain-ID row follows a complete group of three sub rows, so that
                        ' group's fill order is checked here. On failure, intEmptyRow receives the
                        ' offending sub row.
                        breturn = ChkEmptyForSubUnit(sltTerminalList, intEmptyRow)
                        If breturn = False Then

                            ' 別処理では必須未設定と出ている場合、
                            ' そのセルにカーソルを設定してあげる
                            intEmptyColumn = 0
                            Exit For
                        End If
                    End If

                    ' SortedList<int, ArrayList>初期化
                    sltTerminalList.Clear()
                    ' The list is cleared before leaving the loop, so every group starts empty.
                    If Not breturn Then
                        Exit For
                    End If
                End If
            Next

            ' The Finally block runs after the result is fixed, so a failure still moves the
            ' cursor before returning.
            Return breturn

        Finally
            ' 空のセルが見つかった時
            If Not breturn Then
                ' Selects the remembered cell and scrolls its row to the top of the visible area.
                dgvList.Rows(intEmptyRow).Cells(intEmptyColumn).Selected = True
                dgvList.FirstDisplayedScrollingRowIndex = intEmptyRow
            End If
        End Try

    End Function

    '****************************************************************************
    ' Summary      : テキスト重複チェック
    '              : 
    ' Parameters   : colIdx As Integer
    '              : rowIdx As Integer
    ' Returns      : テキストが重複する行のインデックス
    ' Overrides    : なし
    '****************************************************************************
    Private Function IsDuplicate(ByVal colIdx As Integer, _
                                 ByVal rowIdx As Integer) As Integer

        ' テキストが重複する行のインデックス
        Dim dupIdx As Integer = -1

        ' The cell text is held as Object, so Equals below is String.Equals: an exact,
        ' case-sensitive match ("A" and "a" differ).
        Dim ptrn As Object = GetCellString(dgvList.Rows(rowIdx).Cells(colIdx).Value)
        Dim targ As Object

        ' 空なら処理を終了する
        If ptrn.Equals("") Then Return dupIdx


        '-------------------------------------------------------
        For Each dgvRow As DataGridViewRow In dgvList.Rows

            ' 自分ならスキップ
            If dgvRow.Index = rowIdx Then

                ' A row is never compared with itself, so a value only counts as a duplicate when
                ' another row holds it.
                Continue For

            End If

            ' If several rows match, the last one wins, so the returned index is the lowest row
            ' below in grid order that matches, or the last match overall.
            targ = GetCellString(dgvRow.Cells(colIdx).Value)

            ' 0:端末, 1:Modbusスレーブアドレス
            If ptrn.Equals(targ) Then

                ' 重複行を記憶
                dupIdx = dgvRow.Index

            End If

        Next
        '-------------------------------------------------------
        Return dupIdx

    End Function

    '****************************************************************************
    ' Summary      : 設定データ更新
    ' Parameters   : なし
    ' Returns      : なし
    ' Overrides    : なし
    '****************************************************************************
    Private Function ModifySetData() As Boolean

        ' Writes every row back through gClsConfigInfo.SetTerminal, empty rows included (as empty
        ' strings). The result is False from the first row that fails.
        Dim result As Boolean = True

        '------------------------------------------------------------------------------------------------------------------------------------
        ' - 端末ID
        ' - 端末名
        ' - Modbusスレーブアドレス
        ' - 型式
        Dim termId As String
        Dim modelCd As String
        Dim termName As String

        ' 全行分ループ
        For Each dr As DataGridViewRow In dgvList.Rows

            ' 端末ID
            termId = GetCellString(dr.HeaderCell.Value)

            ' 端末名
            termName = GetCellString(dr.Cells(C_COL_TERMINAL).Value)

            ' Modbusスレーブアドレス
            Dim slvAdr As String = GetCellString(dr.Cells(C_COL_SLAVE).Value)

            ' 型式
            modelCd = GetCellString(dr.Cells(C_COL_MODEL).Value)

            ' 単複区分
            Dim unitType As String = gClsModelInfo.GetUnitType(modelCd)
            ' 複・主
            If (0 = String.Compare(unitType, "0")) Then
                ' The main row's address is kept in the field so the sub rows below it can use it.
                strSlaveAddressMain = slvAdr
                ' 複・子
            ElseIf (0 = String.Compare(unitType, "1")) Then
                ' Sub rows get the address of the most recent main row above them. For example, a
                ' main row with "10" makes "5-1" to "5-3" save "10" instead of "-".
                slvAdr = strSlaveAddressMain
            End If

            ' 設定に失敗した場合は終了
            result = gClsConfigInfo.SetTerminal(termId, termName, slvAdr, modelCd)
            ' Stops at the first failure, leaving the rows before it already applied to
            ' gClsConfigInfo.
            If Not result Then
                Exit For
            End If

        Next

        Return result

    End Function

    '****************************************************************************
    ' Summary      : 設定データファイル更新
    ' Parameters   : なし
    ' Returns      : なし
    ' Overrides    : なし
    '****************************************************************************
    Private Function SaveSetFile() As Boolean

        ' Filled by WriteFileData when the write fails; its message is what the user sees.
        Dim clsEx As Exception
        Dim result As Boolean

        ' パスを取得
        Dim strPath As String = My.Application.Info.DirectoryPath

        ' ファイルパスを生成
        Dim strFilePath As String = System.IO.Path.Combine(strPath, "ConfigInfo.xml")

        ' ファイルを出力する
        clsEx = Nothing
        ' Writes the configuration to ConfigInfo.xml in the application directory.
        result = gClsConfigInfo.WriteFileData(strFilePath, clsEx)

        ' ファイルが出力されている場合
        If result = True Then

            ' Only a successful write clears the unsaved-changes flag, so a failed save still
            ' triggers the close prompt.
            mChangeFlag = False

        Else

            ' E_TERM_035
            ' 「XMLファイルの出力に失敗しました。」
            MessageBox.Show(clsEx.Message, mAppTitle, _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Error)

        End If

        ' btnEntry_Click uses False to put back the backed-up configuration.
        Return result

    End Function

    '****************************************************************************
    ' Summary      : セルの値（テキスト）を取得する
    ' Parameters   : value As Object
    ' Returns      : テキスト
    ' Overrides    : なし
    '****************************************************************************
    Private Function GetCellString(ByRef value As Object) As String

        ' テキストがNothingかDBNULLだった場合は空文字を返す
        If value Is Nothing OrElse _
           TypeOf value Is System.DBNull Then

            ' Both an unset cell (Nothing) and DBNull become "", so callers can test emptiness
            ' with Equals("").
            Return ""

        End If

        ' Other values are converted with CStr. For example, an Integer address of 5 becomes "5".
        Return CStr(value)

    End Function

    Private Sub DebugWriteLine(ByVal msg As String)
        Try
        Catch ex As Exception
            ' なにもしない
        End Try
    End Sub

    Private Sub DebugWriteLineEx(ByVal ex As Exception)
        Try
        Catch ex2 As Exception
            ' なにもしない
        End Try
    End Sub

    ''' <summary>
    ''' Hooks the model combo only while it is being edited. The selection is preset before the
    ''' handler is added, so presetting does not fire dataGridViewComboBox_SelectedIndexChanged.
    ''' </summary>
    Private Sub dgvList_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles dgvList.EditingControlShowing

        If (TypeOf e.Control Is DataGridViewComboBoxEditingControl) Then

            Dim dgv As DataGridView = CType(sender, DataGridView)
            ' Cleared for every combo edit, so the previous code never carries over from another
            ' cell.
            strBfrModelCode = ""

            ' 型式列の場合
            If (3 = dgv.CurrentCell.OwningColumn.Index) Then
                ' The grid reuses its editing control, so the reference is kept here for removal
                ' in dgvList_CellEndEdit.
                dataGridViewComboBox = CType(e.Control, DataGridViewComboBoxEditingControl)
                ' 編集開始時はセルの型式を選択する
                dataGridViewComboBox.SelectedValue = GetCellString(dgv.CurrentCell.Value)
                ' The code before any change, used to put the selection back when the user refuses
                ' to remove the sub rows.
                strBfrModelCode = DirectCast(dataGridViewComboBox.SelectedValue, String)
                DebugWriteLine("dgvList_EditingControlShowing：strBfrModelCode=" & strBfrModelCode)

                ' ハンドラの追加
                AddHandler dataGridViewComboBox.SelectedIndexChanged, AddressOf dataGridViewComboBox_SelectedIndexChanged
            End If
        End If
    End Sub

    ' 編集開始時にも削除する（取り消された編集ではCellEndEditが発生しないことがあるため）
    Private Sub dgvList_CellEndEdit(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvList.CellEndEdit, dgvList.CellBeginEdit
        ' RemoveHandler on a handler that is not attached does nothing, so running this on both
        ' begin and end is harmless and leaves at most one subscription.
        If (dataGridViewComboBox IsNot Nothing) Then
            ' DataGridViewコンボボックスのハンドラ削除
            RemoveHandler dataGridViewComboBox.SelectedIndexChanged, AddressOf dataGridViewComboBox_SelectedIndexChanged
            ' 再初期化
            dataGridViewComboBox = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Runs when the user picks another model. It may remove the three sub rows below (after
    ''' confirmation), adds new ones for a multi-circuit main model, and refreshes the address and
    ''' circuit cells.
    ''' </summary>
    Private Sub dataGridViewComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            Dim cmbb As DataGridViewComboBoxEditingControl = CType(sender, DataGridViewComboBoxEditingControl)
            ' The code comes from the combo's ValueMember, not from the cell, which is only
            ' updated when the edit commits.
            Dim strModelCode As String = DirectCast(cmbb.SelectedValue, String)
            Dim unitType As String = gClsModelInfo.GetUnitType(strModelCode)

            ' Position of the last "-" in the next row's header; the digits after it are compared
            ' with 1, 2 and 3.
            Dim intOffset As Integer = 0
            Dim bIsDeleteLine As Boolean = False

            ' ハンドラ削除
            RemoveHandler dataGridViewComboBox.SelectedIndexChanged, AddressOf dataGridViewComboBox_SelectedIndexChanged

            ' Checks whether the next three rows are this row's sub rows. For example, with "4"
            ' followed by "4-1", "4-2", "4-3", the offset is 1 and the suffixes "1", "2", "3"
            ' match. With "4" followed by "5", LastIndexOf gives -1, so "5" is compared with "1"
            ' and fails.
            If (dgvList.CurrentRow.Index <= dgvList.Rows.Count - 2) Then
                intOffset = CStr(dgvList.Rows(1 + dgvList.CurrentRow.Index).HeaderCell.Value).LastIndexOf(CChar("-"))
                For idx As Integer = 1 To 3
                    If (CStr(dgvList.Rows(idx + dgvList.CurrentRow.Index).HeaderCell.Value).Substring(intOffset + 1) = CStr(idx)) Then
                        bIsDeleteLine = True
                    Else
                        bIsDeleteLine = False
                        Exit For
                    End If
                Next
            End If

            ' 下の行が子機の行の場合は削除を確認する
            If (bIsDeleteLine) Then
                ' Default is No; changing the model away from a main row requires agreeing to
                ' clear its sub rows.
                Dim msgboxResult As DialogResult = MessageBox.Show(gClsStrings.GetStrings("ID0702010"), _
                                                                   mAppTitle, _
                                                                   MessageBoxButtons.YesNo, _
                                                                   MessageBoxIcon.Question, _
                                                                   MessageBoxDefaultButton.Button2)
                If msgboxResult = Windows.Forms.DialogResult.No Then
                    ' Puts the previous model back in the combo. The handler is detached at this
                    ' point, so this does not run the method again, and the Finally attaches it
                    ' again.
                    cmbb.SelectedValue = strBfrModelCode
                    Return
                End If
                ' Sub rows are removed before new ones are inserted, so a main model replacing
                ' another main model ends with exactly three sub rows.
                DelLineForMultiCircuit(cmbb.EditingControlRowIndex)
            End If

            ' 複数回路主機の場合は子機の行を追加する
            If unitType.Equals("0") Then
                ' Inserts three sub rows below the edited row whose lists hold only this main
                ' model's sub-unit models.
                AddLineForMultiCircuit(strModelCode, cmbb.EditingControlRowIndex)
            End If

            ' Modbusスレーブアドレスと回路数の設定
            SetSlaveAddressCircuitNum(cmbb.EditingControlRowIndex, strModelCode)
            ' Remembered, so a later refusal in this same edit goes back to this code.
            strBfrModelCode = strModelCode

        Catch ex As Exception
            ' 例外の捕捉
        Finally

            ' DataGridViewコンボボックスに再度ハンドラを設定（DataGridView内の値変更のため）
            AddHandler dataGridViewComboBox.SelectedIndexChanged, AddressOf dataGridViewComboBox_SelectedIndexChanged
        End Try
    End Sub

    '****************************************************************************
    ' Summary      : 複数回路子機のコンボBOX項目の取得
    ' Parameters   : Modelcode
    ' Returns      : 機器モデルのアイテムのデータテーブル
    ' Overrides    : なし
    '****************************************************************************
    Private Function MakeModelItemsForSub(ByVal dgv As System.Windows.Forms.DataGridView, _
                                          ByRef colWidth As Integer, _
                                          ByVal strModelCode As String) As DataTable

        ' データテーブル
        Dim dt As DataTable = Nothing

        ' 機器モデルのテキストの最大幅を求める
        colWidth = 0

        '------------------------------------------------------------------------------------------------------------------------------------
        ' 機器モデルのデータテーブル作成
        dt = New DataTable("ModelTableSub")
        ' Same two-column layout as MakeModelItems, so the sub rows' combo cells can use the
        ' column's DisplayMember and ValueMember.
        With dt

            ' 機器モデルのデータテーブル
            ' - 表示（機器モデル名）
            .Columns.Add(C_COLUMN_DISPLAY, GetType(String))

            ' - 値　（機器モデルコード）
            .Columns.Add(C_COLUMN_VALUE, GetType(String))

        End With

        '' 2010/09/08 Mods >>>>>>>>>>>>>>>>>>>>>>>>
        '' Ver1.1.6.0() NW-003
        '' 子機の型式を追加
        Dim arMember As ArrayList = gClsModelInfo.GetSubUnitModelList(strModelCode)
        ' Schema-only copy used to collect the rows before sorting.
        Dim dtTemp As DataTable = dt.Clone()

        ' Get Rows
        Dim drTemp() As DataRow

        ' Every sub-unit model returned for this main model is listed. There is no unit-type
        ' filter and no generic Modbus entry here.
        For Each memobj As Object In arMember

            Dim memarr() As String = DirectCast(memobj, String())
            dtTemp.Rows.Add(memarr(1), memarr(0))

        Next

        ' Sorted by display name, then code, in the same way as the main model list.
        drTemp = dtTemp.Select(Nothing, C_COLUMN_DISPLAY & " ASC," & C_COLUMN_VALUE & " ASC")

        For Each dr As DataRow In drTemp
            dt.ImportRow(dr)

        Next

        dtTemp.Dispose()


        '' 機器モデルコードのアイテム名を最大幅をなるものをセット
        For Each dtRow As DataRow In dt.Rows

            ' 機器モデルの表示文字
            Dim strModel As String = dtRow(C_COLUMN_DISPLAY).ToString()

            ' 一番幅が長い文字列を求める
            colWidth = Math.Max(colWidth, TextWidth(dgv, strModel))

        Next

        '' 機器モデルコードのデータテーブルを返す
        Return dt

    End Function


    '****************************************************************************
    ' Summary      : 複数回路の行追加
    ' Parameters   : modelCode As String(モデルコード）
    '                dgvRowIdx As Integer (編集中の行)
    ' Returns      : なし
    ' Overrides    : なし
    '****************************************************************************
    Private Sub AddLineForMultiCircuit(ByVal strModelCode As String, ByVal intEditRowIdx As Integer)
        ' Inserts three rows directly below the main row with headers "<main id>-1" to "<main
        ' id>-3". Each row's model cell is limited to the sub-unit models, and its address is
        ' locked. The grid then holds three more rows than MaxTerminals.
        Try
            Dim columnWidth As Integer = 0

            ' 機器モデルアイテム作成
            Dim dtSubModel As DataTable = MakeModelItemsForSub(dgvList, columnWidth, strModelCode)
            Dim subModelCell As DataGridViewComboBoxCell

            For subIdx As Integer = 1 To 3

                ' Inserting at main index + 1, + 2, + 3 in turn keeps the sub rows in order 1, 2,
                ' 3 directly under the main row.
                dgvList.Rows.Insert(intEditRowIdx + subIdx, New Object() {})
                dgvList.Rows(intEditRowIdx + subIdx).HeaderCell = New ClsExRowHeaderCell
                ' The header value is cast to String, so the main row's header must be text, as
                ' InitTerminalList sets it.
                dgvList.Rows(intEditRowIdx + subIdx).HeaderCell.Value = DirectCast(dgvList.Rows(intEditRowIdx).HeaderCell.Value, String) & "-" & subIdx.ToString()

                ' Column 3 is the combo column, so every cell in it is a DataGridViewComboBoxCell.
                subModelCell = CType(dgvList.Rows(intEditRowIdx + subIdx).Cells(3), DataGridViewComboBoxCell)

                ' A per-cell DataSource replaces the column's full model list for this cell only.
                subModelCell.DataSource = dtSubModel.DefaultView

                '' 複・子機の場合はSlaveAddressは機能させない
                dgvList.Rows(intEditRowIdx + subIdx).Cells(C_COL_SLAVE).ReadOnly = True

            Next

        Catch ex As Exception
            ' 例外の捕捉
        Finally
        End Try

    End Sub

    '****************************************************************************
    ' Summary      : 複数回路の行削除
    ' Parameters   : dgvRowIdx As Integer (編集中の行)
    ' Returns      : なし
    ' Overrides    : なし
    '****************************************************************************
    Private Sub DelLineForMultiCircuit(ByVal intEditRowIdx As Integer)

        ' lost connections between model code cell and the sub cells
        For idx As Integer = 1 To 3
            ' Just remove the position (edit rowIdx+1), because delete lines from top to bottom.
            dgvList.Rows.RemoveAt(intEditRowIdx + 1)
        Next
    End Sub

    '****************************************************************************
    ' Summary      : Modbusスレーブアドレスと回路数の設定
    ' Parameters   : intRow As Integer
    '                strModelCode As String
    ' Returns      : なし
    ' Overrides    : なし
    '****************************************************************************
    Private Sub SetSlaveAddressCircuitNum(ByVal intRow As Integer, ByVal strModelCode As String)
        ' Despite its name, strSlaveAddress holds the model's unit type: "0" for a multi-circuit
        ' main, "1" for a sub-unit, anything else for single-circuit.
        Dim strSlaveAddress As String = ""
        Dim arResult As New ArrayList

        Try
            strSlaveAddress = gClsModelInfo.GetUnitType(strModelCode)

            ' A main row shows circuit "1" and keeps its address editable.
            If (0 = String.Compare(strSlaveAddress, "0")) Then

                ' 複数回路主機の場合
                dgvList.Rows(intRow).Cells(C_COL_CIRCUIT).Value = C_MULTI_CIRCUIT_MAIN
                dgvList.Rows(intRow).Cells(C_COL_SLAVE).ReadOnly = False

            ElseIf (0 = String.Compare(strSlaveAddress, "1")) Then

                ' 複数回路子機の場合
                arResult = gClsModelInfo.GetCircuitNumAndOffsetValue(strModelCode)
                ' The circuit cell gets the first element returned for the sub-unit model; a value
                ' of "99" is shown as "1" instead.
                dgvList.Rows(intRow).Cells(C_COL_CIRCUIT).Value = DirectCast(arResult(0), String)
                If (DirectCast(arResult(0), String).Equals("99")) Then
                    dgvList.Rows(intRow).Cells(C_COL_CIRCUIT).Value = "1"
                End If
                ' The address shows "-" and is locked, since ModifySetData saves the main row's
                ' address for sub rows.
                dgvList.Rows(intRow).Cells(C_COL_SLAVE).Value = C_MULTI_SLAVE_ADDRESS_MAIN
                dgvList.Rows(intRow).Cells(C_COL_SLAVE).ReadOnly = True

            Else

                ' 単一回路の場合
                dgvList.Rows(intRow).Cells(C_COL_CIRCUIT).Value = C_SINGLE_CIRCUIT
                ' A single-circuit row shows "-" as its circuit count and keeps its address
                ' editable.
                dgvList.Rows(intRow).Cells(C_COL_SLAVE).ReadOnly = False

            End If

        Catch ex As Exception
            ' 例外の捕捉
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' 端末登録対象における機器毎情報（内部保持情報）を設定する
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetSubInfoTerminalRegistation()

        ' Rebuilds gHtModelCodeInfo from the grid before the settings dialog opens, mapping each
        ' terminal ID (header text) to its model code.
        Dim ModelTmp As String
        Dim TerminalId As String = ""

        Try
            ' Cleared first, so models removed from the grid do not stay from an earlier call.
            gHtModelCodeInfo.Clear()

            For Each dr As DataGridViewRow In dgvList.Rows

                TerminalId = GetCellString(dgvList.Rows(dr.Index).HeaderCell.Value)
                ModelTmp = GetCellString(dgvList.Rows(dr.Index).Cells(C_COL_MODEL).Value)
                ' Rows without a model are left out, so only registered terminals appear in the
                ' table.
                If Not ModelTmp.Equals("") Then
                    gHtModelCodeInfo.Add(TerminalId, ModelTmp)
                End If

            Next

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' 複数回路子機の設定状態の確認
    ''' </summary>
    ''' <param name="arTerminalIdList"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ChkEmptyForSubUnit(ByVal arTerminalIdList As SortedList(Of Integer, ArrayList), _
                                        ByRef rowIdx As Integer) As Boolean
        ' Walks sub keys 1 to 3 and fails when a sub row with a name follows one without. The
        ' failing row's index goes to rowIdx. For example, "-1" empty and "-2" named fails at
        ' "-2", while "-1" named and "-2", "-3" empty passes.
        Try
            Dim bolCurCircuitNumIsEmpty As Boolean = False
            Dim bolPreCircuitNumIsEmpty As Boolean
            Dim bolCurAddressIsEmpty As Boolean = False
            bolPreCircuitNumIsEmpty = False

            Dim success As Boolean = True
            Dim intOffsetSerachIdx As Integer

            For intKeyIdx As Integer = 1 To 3
                intOffsetSerachIdx = arTerminalIdList.IndexOfKey(intKeyIdx)
                ' A missing key is skipped, leaving the previous row's flag in place for the next
                ' comparison.
                If (0 <= intOffsetSerachIdx) Then
                    Dim arCurrent As ArrayList = arTerminalIdList.Values(intOffsetSerachIdx)
                    bolCurAddressIsEmpty = CBool(arCurrent(1))

                    Dim intOffset As Integer = arTerminalIdList.IndexOfKey(intKeyIdx - 1)
                    If (0 <= intOffset) Then

                        Dim arPrev As ArrayList = arTerminalIdList.Values(intOffset)
                        bolPreCircuitNumIsEmpty = CBool(arPrev(1))
                        ' bolCurCircuitNumIsEmpty still holds the previous row's flag here, so the
                        ' test reduces to: previous name empty and current name set.
                        If (Not (bolPreCircuitNumIsEmpty = bolCurAddressIsEmpty) And bolCurCircuitNumIsEmpty) Then
                            success = False
                            rowIdx = CInt(arCurrent(0))
                            Exit For
                        End If
                        ' Carries this row's flag forward for the comparison with the next sub
                        ' key.
                        bolCurCircuitNumIsEmpty = bolCurAddressIsEmpty
                    Else
                        bolCurCircuitNumIsEmpty = bolCurAddressIsEmpty
                    End If
                End If
            Next

            ' If an exception is caught, the function ends without a Return and gives the default
            ' False.
            Return success
        Catch ex As Exception
            ' 例外の捕捉
        End Try
    End Function

    ''' <summary>
    ''' データグリッドビューの内容をCSV出力
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ExportCSVBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportCSVBtn.Click

        ' Writes the grid as CSV: a header line of column titles, then one line per row with every
        ' field passed through EscapeCsvField. The model column uses its displayed name rather
        ' than its code.
        Try
            '
            Dim sfdOver As New SaveFileDialog

            sfdOver.InitialDirectory = ""
            sfdOver.FileName = ""
            ' Lists only .csv files in the save dialog.
            sfdOver.Filter = "*.csv|*.csv"
            sfdOver.FilterIndex = 0
            sfdOver.Title = gClsStrings.GetStrings("ID0702011")
            sfdOver.RestoreDirectory = True

            '

            Dim sbBuff As New Text.StringBuilder

            'Dialog表示
            Dim rtValue As DialogResult = sfdOver.ShowDialog()

            'OKボタンがクリックされた場合は、CSV生成
            If rtValue = DialogResult.OK Then

                ' The first title is written without a comma and the last one ends the line. For
                ' example, four columns give "t0,t1,t2,t3" plus CRLF.
                For intCol As Integer = 0 To dgvList.ColumnCount - 1
                    Select Case intCol
                        Case 0
                            sbBuff.Append(dgvList.Columns(intCol).HeaderText.ToString())
                        Case dgvList.Columns.Count - 1
                            sbBuff.Append("," + dgvList.Columns(intCol).HeaderText.ToString() + vbCrLf)
                        Case Else
                            sbBuff.Append("," + dgvList.Columns(intCol).HeaderText.ToString())
                    End Select

                Next

                'データレコード生成
                For intRow As Integer = 0 To dgvList.Rows.Count - 1
                    For intCol As Integer = 0 To dgvList.ColumnCount - 1
                        Dim Value As String = ""

                        ' Empty cells become empty fields, so every line keeps the same number of
                        ' commas.
                        If dgvList.Rows(intRow).Cells(intCol).Value Is Nothing Then
                            ' 何もしない
                        ElseIf intCol = C_COL_MODEL Then
                            ' EditedFormattedValue gives the text shown in the cell, which
                            ' CellFormatting turns into the model name instead of the stored code.
                            Value = dgvList.Rows(intRow).Cells(intCol).EditedFormattedValue.ToString
                        Else
                            Value = dgvList.Rows(intRow).Cells(intCol).Value.ToString
                        End If
                        ' Every field is escaped before it is joined, so a comma or quote inside a
                        ' terminal name does not split the field.
                        Value = EscapeCsvField(Value)
                        Select Case intCol
                            Case 0
                                sbBuff.Append(Value)
                            Case dgvList.Columns.Count - 1
                                sbBuff.Append("," + Value + vbCrLf)
                            Case Else
                                sbBuff.Append("," + Value)
                        End Select
                    Next
                Next

                'UTF-8で書き込む
                'RFC4180に従うならば、文字列は UTF-8 または ISO-8859-1 (Latin-1) でエンコーディングする
                Dim strFileName As String = sfdOver.FileName
                Try
                    ' Overwrites any existing file (append is False) and writes it as UTF-8.
                    Dim swNew As New System.IO.StreamWriter(strFileName, False, System.Text.Encoding.GetEncoding("utf-8"))
                    Try
                        swNew.Write(sbBuff.ToString)
                    Catch ex As Exception
                        System.Windows.Forms.MessageBox.Show(ex.Message, gClsStrings.GetApplicationTitle(), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Finally
                        ' Closes the writer in Finally so the file handle is released even when
                        ' the write fails.
                        swNew.Close()
                        swNew.Dispose()
                    End Try
                Catch ex As Exception
                    System.Windows.Forms.MessageBox.Show(ex.Message, gClsStrings.GetApplicationTitle(), MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End If
        Catch ex As Exception
            ' 例外の捕捉

        Finally
        End Try
    End Sub

End Class
