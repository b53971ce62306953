' Shows a live table of configured measurement points and, on request, polls their present values
' from the terminals in the background. On load, CreateList builds a seven-column grid. MakeTable
' then reads terminal, point and model definitions from gClsConfigInfo and gClsModelInfo into two
' sorted tables, and DispData writes one row per point in mslPointTable order, so grid row i
' describes mslPointTable.Values(i). Start locks the check column and launches bgwDataCollect,
' whose worker repeatedly reads every ticked point with retries and writes the time and scaled
' value back through Invoke. Stop only requests cancellation; the completion handler then unlocks
' the controls and tells FrmMain that monitoring ended.
#Region "Imports宣言"
Imports System.ComponentModel
#End Region

Public Class FrmRealTimeMonitoring

#Region "変数宣言"
    ''' <summary>
    ''' Points keyed by the integer value of their point ID, so iteration order is numeric ID order
    ''' across all terminals. That order fixes the grid row order, which later methods index by
    ''' position. A duplicate ID makes SortedList.Add throw inside MakeTable.
    ''' </summary>
    Private mslPointTable As New SortedList(Of Integer, S_POINT_INFO)
    ''' <summary>
    ''' Terminals keyed by terminal ID. Each point's strTerminalID must be a key here, because
    ''' DispData and GetMeasuringData look it up with Item, which throws for a missing key.
    ''' </summary>
    Private mslTerminalTable As New SortedList(Of String, S_TERMINAL_INFO)

#End Region

#Region "定数宣言"
    ''' <summary>
    ''' Matches the six text columns plus the one check box column that CreateList builds.
    ''' </summary>
    Private Const C_COLUMN_CNT = 7 ' DataGrdiViewの列数

    ''' <summary>
    ''' Pixels added to the time and value column widths after they are sized to sample text.
    ''' </summary>
    Private Const C_MARGIN_WIDTH As Integer = 6

    ''' <summary>
    ''' Column positions after CreateList inserts the check box at index 3. SetTargetValue writes
    ''' index 3 directly, so both must change together.
    ''' </summary>
    Private Enum E_COL_LIST
        E_COL_LIST_POINT_NAME = 0
        E_COL_LIST_TERMINAL_NAME = 1
        E_COL_LIST_MEASURE_NAME = 2
        E_COL_LIST_TARGET = 3
        E_COL_LIST_TIME = 4
        E_COL_LIST_PRESENT_VALUE = 5
        E_COL_LIST_UNIT = 6
    End Enum
#End Region

#Region "構造体"
    ''' <summary>
    ''' One configured measurement point. decMultiplier and intDecimal hold -1 when the
    ''' configuration field is empty, and GetDecimalPoint treats intDecimal -1 as "take the digits
    ''' from the model's multiplier entry". mMeasureInfo is filled only when the terminal's model
    ''' code is not "0000".
    ''' </summary>
    Private Structure S_POINT_INFO
        Dim strID As String
        Dim strName As String
        Dim strMeasureItemNo As String
        Dim strRegisterAddress As String
        Dim strRegisterLength As String
        Dim decMultiplier As Decimal
        Dim strMeasureType As String
        Dim intDecimal As Integer
        Dim strUnit As String
        Dim strTerminalID As String
        Dim mMeasureInfo As S_MEASURE_INFO
        Dim strCircuitNum As String
    End Structure

    ''' <summary>
    ''' mModelInfo is filled only when strModelCode is not "0000"; otherwise its list stays Nothing.
    ''' </summary>
    Private Structure S_TERMINAL_INFO
        Dim strID As String
        Dim strName As String
        Dim strSlaveAddress As String
        Dim strModelCode As String
        Dim mModelInfo As S_MODEL_INFO
    End Structure

    Private Structure S_MODEL_INFO
        ''' <summary>
        ''' Holds boxed S_MULTIPLIER_INFO values, which GetDecimalPoint unboxes with CType.
        ''' </summary>
        Dim mMutiplier As ArrayList
    End Structure

    Private Structure S_MEASURE_INFO
        Dim strNo As String
        Dim strName As String
        Dim strRegisterAddress As String
        Dim strRegisterLength As String
        Dim strUnit As String
        ''' <summary>
        ''' Matched against S_MULTIPLIER_INFO.strNo to find the point's decimal digits.
        ''' </summary>
        Dim strMultiNo As String
        Dim strMeasureType As String
    End Structure

    Private Structure S_MULTIPLIER_INFO
        Dim strNo As String
        Dim strRegisterAddress As String
        Dim decMultiplier As Decimal
        Dim intDecimal As Integer
    End Structure

#End Region

#Region "閉じるボタンを無効にする"
    ''' <summary>
    ''' Adds the Win32 class style CS_NOCLOSE (&amp;H200), which disables the window's Close
    ''' command. The form then closes only through btnClose, and that button is disabled while data
    ''' collection runs.
    ''' </summary>
    Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
        <Security.Permissions.SecurityPermission( _
            Security.Permissions.SecurityAction.LinkDemand, _
            Flags:=Security.Permissions.SecurityPermissionFlag.UnmanagedCode)> _
        Get
            Dim cp As System.Windows.Forms.CreateParams = MyBase.CreateParams
            cp.ClassStyle = cp.ClassStyle Or _
  &H200 '//右クリックメニューの閉じるを無効にする
            Return cp
        End Get
    End Property
#End Region

#Region "イベント処理"
    ''' --------------------------------------------------------------------
    ''' <summary>
    '''     フォームのLoadイベントの処理をする </summary>
    ''' <param name="sender">
    '''     イベントの発生源 </param>
    ''' <param name="e">
    '''     イベント引数 </param>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------------
    Private Sub FrmRealTimeMonitoring_Load(ByVal sender As System.Object, _
                                           ByVal e As System.EventArgs) Handles MyBase.Load

        ' 画面の文字列をリソースファイルから取得し、設定します
        gClsStrings.SetTranslationForm(Me)

        ' CreateList runs MakeTable and DispData itself. Any exception inside is passed to
        ' DebugWriteLineEx, and the form still opens with whatever rows were added.
        CreateList()

        ' Initial idle state: every button is enabled except Stop.
        SetContorolEnabled(True)

    End Sub
#End Region

#Region "リスト作成"
    ''' -------------------------------------------------------------------------
    ''' <summary>
    '''     DataGridViewのリストを作成する </summary>
    ''' <remarks>
    '''     </remarks>
    ''' -------------------------------------------------------------------------
    Private Sub CreateList()
        Try
            ' データグリッドビューを初期化します
            With dgvDataList

                ' Clearing first lets the grid be rebuilt from nothing, and row indexes restart at
                ' 0, which DispData relies on when it addresses rows by point table index.
                .Columns.Clear()
                .Rows.Clear()

                ' Auto sizing stays off while columns are added and filled; it is switched on
                ' once, after DispData, to measure the content.
                .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
                .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
                .RowTemplate.Resizable = DataGridViewTriState.False
                .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
                Me.dgvDataList.MultiSelect = False
                ' Without the trailing new-row placeholder, Rows.Count equals the number of
                ' points, which the loops over Rows.Count rely on.
                Me.dgvDataList.AllowUserToAddRows = False
                Me.dgvDataList.AllowUserToDeleteRows = False
            End With

            Dim dataCell As DataGridViewTextBoxCell
            Dim dataColumn As DataGridViewColumn
            ' Six read-only text columns. The check box column inserted at index 3 below brings
            ' the count to seven and shifts the last three text columns to indexes 4 to 6.
            For i As Integer = 0 To 5
                dataCell = New DataGridViewTextBoxCell()
                dataColumn = New DataGridViewTextBoxColumn()
                dataColumn.ReadOnly = True
                dataColumn.CellTemplate = dataCell
                dgvDataList.Columns.Add(dataColumn)
            Next
            Dim dataCheckColumn As DataGridViewCheckBoxColumn
            dataCheckColumn = New DataGridViewCheckBoxColumn
            ' Left editable so the user can tick targets; SetEnableStart and SetEnableStop toggle
            ' its ReadOnly flag around a collection run.
            dgvDataList.Columns.Insert(3, dataCheckColumn)

            ' Gives the point, terminal and measure name columns the control background colour.
            For i As Integer = 0 To 2
                dgvDataList.Columns.Item(i).DefaultCellStyle.BackColor = System.Drawing.SystemColors.Control
            Next

            'リソースファイルから列に表示する文字列を取得し設定します
            With dgvDataList
                ' Column names come from string resources; the point name gets one trailing space
                ' appended.
                .Columns(E_COL_LIST.E_COL_LIST_POINT_NAME).Name = gClsStrings.GetStrings("ID0502001") & Space(1)
                .Columns(E_COL_LIST.E_COL_LIST_TERMINAL_NAME).Name = gClsStrings.GetStrings("ID0502002")
                .Columns(E_COL_LIST.E_COL_LIST_MEASURE_NAME).Name = gClsStrings.GetStrings("ID0502003")
                .Columns(E_COL_LIST.E_COL_LIST_TARGET).Name = gClsStrings.GetStrings("ID0502004")
                .Columns(E_COL_LIST.E_COL_LIST_TIME).Name = gClsStrings.GetStrings("ID0502005")
                .Columns(E_COL_LIST.E_COL_LIST_PRESENT_VALUE).Name = gClsStrings.GetStrings("ID0502006")
                .Columns(E_COL_LIST.E_COL_LIST_UNIT).Name = gClsStrings.GetStrings("ID0502007")
            End With

            ' 計測項目リスト作成
            MakeTable()

            ' 計測項目リスト表示
            DispData()

            ' DataGridViewの設定を確定（Columnの設定を行った後に記述が必要）
            With dgvDataList
                ' Sizes every column to its cells, then writes each width back so the measured
                ' value stays once auto sizing is off again. Making the columns unsortable keeps
                ' grid rows aligned with the mslPointTable indexes that other methods use.
                .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
                For Each dgvColumn As DataGridViewColumn In .Columns
                    Dim wd As Integer = dgvColumn.Width
                    dgvColumn.Width = wd
                    dgvColumn.SortMode = DataGridViewColumnSortMode.NotSortable
                Next
                .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None

                ' 時刻カラムと値カラムの幅が2行目移行に表示されないため
                Dim nowDate As String = FormatDateTime(Now, DateFormat.GeneralDate)
                ' The time and value cells are empty at load, so auto sizing alone leaves those
                ' columns narrow. Each is widened to the larger of its width and the pixel width
                ' of sample text, plus C_MARGIN_WIDTH. For example, if TextWidth gives 120 for the
                ' date string and the column is 80 wide, it becomes 126.
                .Columns(4).Width = Math.Max(TextWidth(dgvDataList, nowDate), .Columns(4).Width) + C_MARGIN_WIDTH
                ' Sized to a string of twelve '9' characters as the widest expected value.
                .Columns(5).Width = Math.Max(TextWidth(dgvDataList, New String("9"c, 12)), .Columns(5).Width) + C_MARGIN_WIDTH

                ' 行番号の非表示
                .RowHeadersVisible = False

            End With

        Catch ex As Exception
            ' Errors are passed to DebugWriteLineEx and not rethrown, so Load still completes.
            DebugWriteLineEx(ex)
        End Try
    End Sub
#End Region

#Region "DataTable作成"
    ''' -------------------------------------------------------------------------
    ''' <summary>
    '''     計測項目リストを作成する </summary>
    ''' <remarks>
    '''     </remarks>
    ''' -------------------------------------------------------------------------
    Private Sub MakeTable()
        Dim alistTrmID As New ArrayList
        Dim alistPointID As New ArrayList
        Dim alistPointInfo As New ArrayList     ' 項目情報
        Dim alistItemNo As New ArrayList
        Dim alistMultiNo As New ArrayList

        Try
            ' 定義されている端末数が0の場合は、終了する
            alistTrmID = gClsConfigInfo.GetTerminalIdList
            ' With no terminals the method returns before clearing, so both tables keep any
            ' earlier contents.
            If alistTrmID.Count <= 0 Then Exit Sub

            ' 変数の初期化
            mslPointTable.Clear()
            mslTerminalTable.Clear()

            Dim intI, intJ As Integer               ' ループ変数
            Dim strTerminalID, strPointID As String ' 端末ID、項目ID
            Dim alistTermInfo As ArrayList          ' 端末情報（端末名、スレーブアドレス、機種コード）
            Dim tTerminal As S_TERMINAL_INFO        ' 端末情報（ファイルからの値）
            Dim tModelInfo As S_MODEL_INFO          ' 機種情報 (配列list).
            Dim tPointInfo As S_POINT_INFO          ' 項目情報
            Dim tMutiInfo As S_MULTIPLIER_INFO      ' 乗数情報
            Dim alistMeasInfo As ArrayList          ' 計測項目情報
            Dim tMeasInfo As S_MEASURE_INFO         ' 計測項目情報

            For intI = 0 To alistTrmID.Count - 1

                ' 計測項目数が0の場合は、処理をスキップする
                strTerminalID = CStr(alistTrmID(intI))
                alistPointID = gClsConfigInfo.GetPointIdList(strTerminalID)
                ' A terminal with no points is skipped and never added to mslTerminalTable; no
                ' point refers to it.
                If alistPointID.Count <= 0 Then Continue For

                ' 端末情報を取得する
                alistTermInfo = New ArrayList()
                ' With an empty point ID, the result is read as the terminal record: index 0 is
                ' the name, 1 the slave address and 2 the model code.
                alistTermInfo = gClsConfigInfo.GetTerminal(strTerminalID, "")

                ' ファイルから取得した端末情報を構造体にセットする
                tTerminal = New S_TERMINAL_INFO
                tTerminal.strID = strTerminalID
                tTerminal.strName = alistTermInfo(0).ToString
                tTerminal.strSlaveAddress = alistTermInfo(1).ToString
                tTerminal.strModelCode = alistTermInfo(2).ToString

                ' Model code "0000" marks a terminal without model information. Only other codes
                ' load the model's multiplier list here and, further below, the per-point measure
                ' definition.
                If tTerminal.strModelCode.Equals("0000") = False Then ' 対応する機種情報があるか
                    ' 機種情報を取得する
                    alistItemNo = New ArrayList
                    ' A fresh list is created for each terminal, because tModelInfo is one
                    ' variable reused across terminals and the structure copy stored in tTerminal
                    ' shares the list reference.
                    tModelInfo.mMutiplier = New ArrayList
                    alistMultiNo = New ArrayList

                    ' 機種情報を取得する
                    alistItemNo = gClsModelInfo.GetMultiplierItemIdList(tTerminal.strModelCode)

                    ' ファイルから取得した機種情報（乗数）を構造体にセットする
                    For intJ = 0 To alistItemNo.Count - 1
                        ' tMutiInfo is a structure, so Add stores a boxed copy; reusing the
                        ' variable for the next entry does not change earlier entries.
                        tMutiInfo.strNo = alistItemNo(intJ).ToString
                        tMutiInfo.strRegisterAddress = gClsModelInfo.GetMultiplierItem(tTerminal.strModelCode, tMutiInfo.strNo)
                        tModelInfo.mMutiplier.Add(tMutiInfo)
                    Next

                    tTerminal.mModelInfo = tModelInfo
                End If

                ' ファイルから取得した端末情報、機種情報をテーブルに格納する
                mslTerminalTable.Add(tTerminal.strID, tTerminal)

                ' 計測項目の情報を取得する
                For intJ = 0 To alistPointID.Count - 1
                    strPointID = CStr(alistPointID(intJ))
                    alistPointInfo = New ArrayList
                    ' With a point ID, the same call returns the point record; fields 0 to 7 and 9
                    ' are copied below.
                    alistPointInfo = gClsConfigInfo.GetTerminal(strTerminalID, strPointID)

                    ' ファイルから取得した計測項目情報を構造体にセットする
                    tPointInfo = New S_POINT_INFO

                    tPointInfo.strTerminalID = tTerminal.strID
                    tPointInfo.strID = alistPointID(intJ).ToString
                    tPointInfo.strName = alistPointInfo(0).ToString
                    tPointInfo.strMeasureItemNo = alistPointInfo(1).ToString
                    tPointInfo.strRegisterAddress = alistPointInfo(2).ToString
                    tPointInfo.strRegisterLength = alistPointInfo(3).ToString
                    tPointInfo.strMeasureType = alistPointInfo(4).ToString
                    tPointInfo.strUnit = alistPointInfo(5).ToString
                    ' Empty multiplier or decimal fields become -1, so later code can tell "not
                    ' set" from a real value. A non-empty field that is not numeric makes CDec or
                    ' Integer.Parse throw, which ends MakeTable with the tables partly filled.
                    If alistPointInfo(6).Equals("") Then
                        tPointInfo.decMultiplier = -1D
                    Else
                        tPointInfo.decMultiplier = CDec(alistPointInfo(6))
                    End If
                    If alistPointInfo(7).Equals("") Then
                        tPointInfo.intDecimal = -1
                    Else
                        tPointInfo.intDecimal = Integer.Parse(alistPointInfo(7).ToString)
                    End If

                    tPointInfo.strCircuitNum = alistPointInfo(9).ToString

                    ' 対応する機種情報があるか
                    If tTerminal.strModelCode.Equals("0000") = False Then
                        ' 計測項目情報を取得する
                        alistMeasInfo = New ArrayList

                        ' ファイルから計測項目情報を取得し、構造体にセットする
                        tMeasInfo = New S_MEASURE_INFO
                        ' The point's measure item number selects the model's measure definition,
                        ' read as: 0 name, 1 register address, 2 length, 3 type, 4 unit, 5
                        ' multiplier number.
                        alistMeasInfo = gClsModelInfo.GetMeasureItem(tTerminal.strModelCode, tPointInfo.strMeasureItemNo)

                        tMeasInfo.strNo = tPointInfo.strMeasureItemNo
                        tMeasInfo.strName = alistMeasInfo(0).ToString
                        tMeasInfo.strRegisterAddress = alistMeasInfo(1).ToString
                        tMeasInfo.strRegisterLength = alistMeasInfo(2).ToString
                        tMeasInfo.strMeasureType = alistMeasInfo(3).ToString
                        tMeasInfo.strUnit = alistMeasInfo(4).ToString
                        tMeasInfo.strMultiNo = alistMeasInfo(5).ToString

                        tPointInfo.mMeasureInfo = tMeasInfo
                    End If

                    ' A non-numeric or duplicate point ID throws here. The catch keeps every point
                    ' added so far, and DispData shows just those.
                    mslPointTable.Add(Integer.Parse(tPointInfo.strID), tPointInfo)

                Next
            Next

        Catch ex As Exception
            DebugWriteLineEx(ex)
        End Try
    End Sub
#End Region

#Region "画面表示処理"

    Private Sub DispData()
        Dim intI As Integer

        Try
            ' Row intI is created for the intI-th point in key order, so the row index and the
            ' mslPointTable index coincide. This depends on CreateList having cleared the rows
            ' first.
            For intI = 0 To mslPointTable.Count - 1
                Dim tPointData As S_POINT_INFO
                tPointData = mslPointTable.Values(intI)

                Dim tTerminalData As S_TERMINAL_INFO
                tTerminalData = mslTerminalTable.Item(tPointData.strTerminalID)

                With dgvDataList
                    .Rows.Add()
                    .Rows(intI).Cells(E_COL_LIST.E_COL_LIST_POINT_NAME).Value = tPointData.strName
                    ' Every point starts ticked as a measurement target.
                    .Rows(intI).Cells(E_COL_LIST.E_COL_LIST_TARGET).Value = True
                    .Rows(intI).Cells(E_COL_LIST.E_COL_LIST_TERMINAL_NAME).Value = tTerminalData.strName

                    ' With model information, the name and unit come from the model's measure
                    ' definition. For model "0000" the measure name is blank and the unit comes
                    ' from the point's own configuration.
                    If tTerminalData.strModelCode.Equals("0000") = False Then
                        .Rows(intI).Cells(E_COL_LIST.E_COL_LIST_MEASURE_NAME).Value = tPointData.mMeasureInfo.strName
                        .Rows(intI).Cells(E_COL_LIST.E_COL_LIST_UNIT).Value = tPointData.mMeasureInfo.strUnit
                    Else
                        .Rows(intI).Cells(E_COL_LIST.E_COL_LIST_MEASURE_NAME).Value = ""
                        .Rows(intI).Cells(E_COL_LIST.E_COL_LIST_UNIT).Value = tPointData.strUnit
                    End If
                End With
            Next
        Catch ex As Exception
            DebugWriteLineEx(ex)
        End Try
    End Sub
#End Region

#Region "ボタンの有効・無効を設定する"
    ''' -------------------------------------------------------------------------
    ''' <summary>
    '''     ボタンの有効・無効を設定する </summary>
    ''' <param name="blnEnabled">
    '''     ボタンの有効・無効を示す値 </param>
    ''' <remarks>
    ''' </remarks>
    ''' -------------------------------------------------------------------------
    Private Sub SetContorolEnabled(ByVal blnEnabled As Boolean)

        ' Stop is always the opposite of the other four buttons, so only one of Start and Stop can
        ' be pressed at a time. This keeps RunWorkerAsync from being called while the worker is
        ' busy.
        btnAllChecked.Enabled = blnEnabled
        btnUnAllChecked.Enabled = blnEnabled

        btnStart.Enabled = blnEnabled
        btnClose.Enabled = blnEnabled
        btnStop.Enabled = Not blnEnabled

    End Sub
#End Region

#Region "閉じるボタンの処理"
    ''' -------------------------------------------------------------------------
    ''' <summary>
    '''     閉じるボタンの処理をする </summary>
    ''' <param name="sender">
    '''     イベントの発生源 </param>
    ''' <param name="e">
    '''     イベント引数 </param>
    ''' <remarks></remarks>
    ''' -------------------------------------------------------------------------
    Private Sub btnClose_Click(ByVal sender As System.Object, _
                               ByVal e As System.EventArgs) Handles btnClose.Click
        ' Reachable only while btnClose is enabled, that is, while no collection runs.
        Me.Close()
    End Sub
#End Region

#Region "計測経過情報収集処理を開始する"
    ''' -------------------------------------------------------------------------
    ''' <summary>
    '''     開始ボタンの処理をする </summary>
    ''' <param name="sender">
    '''     イベントの発生源 </param>
    ''' <param name="e">
    '''     イベント引数 </param>
    ''' <remarks></remarks>
    ''' -------------------------------------------------------------------------
    Private Sub btnStart_Click(ByVal sender As System.Object, _
                               ByVal e As System.EventArgs) Handles btnStart.Click
        Try

            ' 計測項目リストが存在しない場合は処理を抜ける
            If dgvDataList.Rows.Count = 0 Then
                ' Nothing to collect when the grid is empty.
                Exit Sub
            End If

            ' 計測対象が存在しない場合は処理を抜ける
            Dim bExistTarget As Boolean = False
            For i As Integer = 0 To dgvDataList.Rows.Count - 1
                ' Check box values are Boolean objects set by DispData or SetTargetValue, so
                ' Equals(True) finds the first ticked row.
                If dgvDataList.Rows(i).Cells(E_COL_LIST.E_COL_LIST_TARGET).Value.Equals(True) Then
                    bExistTarget = True
                    Exit For
                End If
            Next
            If bExistTarget = False Then
                ' Start does nothing unless at least one row is ticked.
                Exit Sub
            End If

            ' コントロールの有効・無効をセットする
            SetEnableStart()

            ' 計測経過情報画面処理
            FrmMain.RealTimeMonitoringStart()

            ' データ収集処理を開始する
            bgwDataCollect.WorkerSupportsCancellation = True
            ' Cancellation support is turned on before starting; without it, CancelAsync from
            ' btnStop would throw. The order used (lock the UI, notify FrmMain, then start the
            ' worker) means the controls are locked before the worker first reads the grid.
            bgwDataCollect.RunWorkerAsync()

        Catch ex As Exception
            DebugWriteLineEx(ex)
        End Try
    End Sub
#End Region

#Region "計測経過情報処理を停止する"
    ''' -------------------------------------------------------------------------
    ''' <summary>
    '''     停止ボタンの処理をする</summary>
    ''' <param name="sender">
    '''     イベントの発生源 </param>
    ''' <param name="e">
    '''     イベント引数 </param>
    ''' <remarks></remarks>
    ''' -------------------------------------------------------------------------
    Private Sub btnStop_Click(ByVal sender As System.Object, _
                              ByVal e As System.EventArgs) Handles btnStop.Click

        ' データ収集処理を終了する
        bgwDataCollect.CancelAsync()

    End Sub
#End Region

#Region "実行前、フィールドの有効・無効セット処理"
    ''' <summary>
    '''    実行前、フィールドの有効・無効を設定する
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Sub SetEnableStart()

        ' While collecting, the target column becomes read-only and grey, so the ticks stay as
        ' they were at Start. The worker still rereads each tick on every pass.
        dgvDataList.Columns(E_COL_LIST.E_COL_LIST_TARGET).ReadOnly = True
        For i As Integer = 0 To dgvDataList.Rows.Count - 1
            dgvDataList.Rows(i).Cells(E_COL_LIST.E_COL_LIST_TARGET).Style.BackColor = SystemColors.Control
        Next

        ' Disables Start, Close and both check buttons, and enables Stop.
        SetContorolEnabled(False)
        ' 実行中表示をする
        pgbProgress.Style = ProgressBarStyle.Marquee
    End Sub
#End Region

#Region "実行後、フィールドの有効・無効セット処理"
    ''' <summary>
    '''    実行後、フィールドの有効・無効を設定する
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Sub SetEnableStop()

        ' Reverses SetEnableStart: ticks become editable again with the normal window background.
        dgvDataList.Columns(E_COL_LIST.E_COL_LIST_TARGET).ReadOnly = False
        For i As Integer = 0 To dgvDataList.Rows.Count - 1
            dgvDataList.Rows(i).Cells(E_COL_LIST.E_COL_LIST_TARGET).Style.BackColor = SystemColors.Window
        Next

        SetContorolEnabled(True)

        ' 実行中表示を停止をする
        pgbProgress.Style = ProgressBarStyle.Blocks

    End Sub
#End Region

#Region "すべてチェックボタンの処理"
    ''' -------------------------------------------------------------------------
    ''' <summary>
    '''     すべてチェックボタンの処理をする </summary>
    ''' <param name="sender">
    '''     イベントの発生源 </param>
    ''' <param name="e">
    '''     イベント引数 </param>
    ''' <remarks></remarks>
    ''' -------------------------------------------------------------------------
    Private Sub btnAllChecked_Click(ByVal sender As System.Object, _
                                    ByVal e As System.EventArgs) Handles btnAllChecked.Click

        ' Setting values from code is not blocked by the column's ReadOnly flag, but this button
        ' is disabled during collection anyway.
        SetTargetValue(True)

    End Sub
#End Region

#Region "すべて外すボタンの処理"
    ''' -------------------------------------------------------------------------
    ''' <summary>
    '''     すべて外すボタンの処理をする </summary>
    ''' <param name="sender">
    '''     イベントの発生源 </param>
    ''' <param name="e">
    '''     イベント引数 </param>
    ''' <remarks></remarks>
    ''' -------------------------------------------------------------------------
    Private Sub btnUnAllChecked_Click(ByVal sender As System.Object, _
                                      ByVal e As System.EventArgs) Handles btnUnAllChecked.Click

        SetTargetValue(False)

    End Sub
#End Region

#Region "計測項目リストの計測対象値をセットする"
    ''' -------------------------------------------------------------------------
    ''' <summary>
    '''     計測項目リストの計測対象値をセットする </summary>
    ''' <param name="blnValue">
    '''     計測対象に設定する値</param>
    ''' <remarks></remarks>
    ''' -------------------------------------------------------------------------
    Private Sub SetTargetValue(ByVal blnValue As Boolean)

        ' 計測項目リストの行数を取得する
        Dim intCount As Integer = dgvDataList.Rows.Count

        ' An empty grid is left untouched.
        If intCount <= 0 Then
            Exit Sub
        End If

        ' 計測項目リストの計測対象行の値を設定された値に変換する
        With Me.dgvDataList
            .BeginEdit(False)
            For intIndex As Integer = 0 To intCount - 1
                ' Column 3 is the target check box column, E_COL_LIST_TARGET.
                .Rows(intIndex).Cells(3).Value = blnValue
            Next
            .EndEdit()
        End With

    End Sub
#End Region

#Region "計測項目リストの計測対象行が存在するかをチェックする"
    ''' --------------------------------------------------------------------
    ''' <summary>
    '''     計測項目リストの計測対象行が存在するかをチェックする</summary>
    ''' <param name="strTerminalID">
    '''     計測対象が所属する端末ID</param>
    ''' <returns>
    '''     計測対象行の存在結果</returns>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------------
    Private Function ChkExistTargetPoint(ByVal strTerminalID As String) As Boolean

        ' Relies on grid row intIndex describing mslPointTable.Values(intIndex): the terminal ID
        ' comes from the table and the tick from the same-numbered row. For example, with points 1
        ' and 2 on terminal A and only row index 1 ticked, the result for A is True.
        Try

            ' 計測項目リストの行分ループする
            For intIndex As Integer = 0 To mslPointTable.Count - 1

                Dim tPointData As S_POINT_INFO
                tPointData = mslPointTable.Values(intIndex)

                ' 端末IDが同じで計測対象がチェックされている行が存在する場合
                If tPointData.strTerminalID = strTerminalID AndAlso _
                   dgvDataList.Rows(intIndex).Cells(E_COL_LIST.E_COL_LIST_TARGET).Value.Equals(True) Then

                    ' 計測対象行が存在することを示す値を返して終了する
                    Return True

                End If
            Next

            ' ループの最後まで達した場合は、計測対象行が存在しないことを示す値を返して終了する
            Return False

        Catch ex As Exception
            ' After an exception the function reaches its end without Return and yields False, the
            ' default Boolean.
            DebugWriteLineEx(ex)
        End Try

    End Function
#End Region

#Region "DataCollectバックグラウンド処理"

    Private Sub bgwDataCollect_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgwDataCollect.DoWork

        ' A cancellation requested before the worker starts ends it at once.
        If (bgwDataCollect.CancellationPending) Then
            e.Cancel = True
            Return
        End If

        ' GetMeasuringData loops until it sees cancellation or hits an exception, so this call
        ' blocks for the whole session.
        GetMeasuringData()

        ' The result is always reported as cancelled, whether the loop ended by Stop or by a
        ' caught exception, so RunWorkerCompleted sees e.Cancelled as True.
        e.Cancel = True

    End Sub

    ''' <summary>
    ''' Raised on the UI thread that started the worker, so it can touch the controls directly. It
    ''' restores the idle layout and tells FrmMain that monitoring ended.
    ''' </summary>
    Private Sub bgwDataCollect_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwDataCollect.RunWorkerCompleted

        ' コントロールの有効・無効をセットする
        SetEnableStop()

        ' 計測経過情報画面処理
        FrmMain.RealTimeMonitoringStop()

    End Sub

#End Region

#Region "Function - 下限値求める"
    '''--------------------------------------------------------------------
    ''' <summary>
    '''      下限値求める</summary>
    ''' <param name="decValue">
    '''     変換前の実数</param>
    ''' <param name="iDigits">
    '''     対象の小数部の精度</param>
    ''' <returns>
    '''  戻り値 下限値</returns>
    ''' <remarks>
    ''' </remarks>
    '''--------------------------------------------------------------------
    Private Function ToRoundDown(ByVal decValue As Decimal, ByVal iDigits As Integer) As Decimal

        ' 10の乗数を返します。
        Dim decResult As Decimal = (10 ^ iDigits)

        ' 下限を求めます。
        If decValue > 0 Then
            ' Truncates toward zero at iDigits decimals: positive values use Floor and the others
            ' use Ceiling. With iDigits 2, 1.239 gives Floor(123.9)/100 = 1.23, and -1.239 gives
            ' Ceiling(-123.9)/100 = -1.23. Zero stays zero.
            Return Math.Floor(decValue * decResult) / decResult
        Else
            Return Math.Ceiling(decValue * decResult) / decResult
        End If

    End Function
#End Region

#Region "計測値取得"
    ''' --------------------------------------------------------------------
    ''' <summary>
    '''     計測値取得処理を行う</summary>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------------
    Private Sub GetMeasuringData()

        ' Filled by GetMeasuredValueForRealTimeMonitor with the reading and the text shown in the
        ' time column. They are declared outside the loops, so they carry the last text between
        ' calls.
        Dim strMeasuredValue As String = ""
        Dim strDeviationValue As String = ""

        ' Everything, including parsing CommRetry, sits inside this Try. A non-numeric retry
        ' setting or any exception during reading ends the whole loop, and the worker then
        ' completes as cancelled.
        Try

            ' 通信リトライ回数取得
            Dim intRetryCount As Integer = Integer.Parse(gClsConfigInfo.CommRetry)


            Dim i As Integer
            Dim tPointData As S_POINT_INFO
            Dim tTerminalData As S_TERMINAL_INFO
            Dim tRegInfo As ClsRegisterReg
            Dim strRegisterAddress As String
            Dim decTargetValue As Decimal
            Dim strTargetValue As String
            ' Endless polling passes over all points; the only exits are the cancellation check
            ' and an exception.
            Do

                For i = 0 To mslPointTable.Count - 1

                    ' キャンセル確認
                    If bgwDataCollect.CancellationPending Then
                        ' Checked once per point, so Stop takes effect only after the current
                        ' point's attempts finish.
                        Exit Sub
                    End If

                    ' The tick is read through Invoke because the worker thread must not touch the
                    ' grid directly. It is reread on every pass, and row i belongs to this point
                    ' because the rows were built in table order.
                    tPointData = mslPointTable.Values(i)    ' 対象データ取得

                    ' 取得対象とし確認
                    If dgvDataList.Invoke(Function() dgvDataList.Rows(i).Cells(E_COL_LIST.E_COL_LIST_TARGET).Value).Equals(False) Then
                        Continue For
                    End If

                    ' 端末項目を取得
                    tTerminalData = mslTerminalTable.Item(tPointData.strTerminalID)

                    ' 通信情報取得
                    tRegInfo = New ClsRegisterReg
                    tRegInfo.SlaveAddress = tTerminalData.strSlaveAddress

                    ' レジスタアドレス/データ長設定
                    If tPointData.strMeasureItemNo.Equals("0") Then
                        ' Measure item number "0" means the point defines its own register address
                        ' and length. Any other number uses the model's measure definition loaded
                        ' in MakeTable.
                        tRegInfo.RegisterAddress = tPointData.strRegisterAddress
                        tRegInfo.RegisterLength = tPointData.strRegisterLength
                    Else
                        tRegInfo.RegisterAddress = tPointData.mMeasureInfo.strRegisterAddress
                        tRegInfo.RegisterLength = tPointData.mMeasureInfo.strRegisterLength
                    End If

                    ' レジスタアドレスを置き換える
                    strRegisterAddress = GetRelativeRegisterAddress(tTerminalData.strName, _
                                                                      tTerminalData.strModelCode, _
                                                                      tPointData.strCircuitNum, _
                                                                      tRegInfo.RegisterAddress)

                    ' 通信リトライ回数分処理を行う
                    For iCount As Integer = 0 To intRetryCount

                        ' 計測値を取得する
                        If GetMeasuredValueForRealTimeMonitor(tRegInfo.SlaveAddress, _
                                                              strRegisterAddress, _
                                                              strMeasuredValue, _
                                                              strDeviationValue, _
                                                              tPointData.decMultiplier, _
                                                              tPointData.intDecimal) Then

                            ' 取得した計測値をパラメータに設定した小数点位置に合わせて表示値を求める
                            If (Decimal.TryParse(strMeasuredValue, decTargetValue)) Then
                                ' Only a reading that parses as Decimal is rounded and formatted
                                ' by GetUpdateCurrentData; any other reading is displayed as
                                ' returned.
                                strTargetValue = GetUpdateCurrentData(tPointData, tTerminalData, decTargetValue)

                                ' 変換した計測値を設定する
                                strMeasuredValue = strTargetValue.ToString
                            End If

                            ' 計測した値と時刻を画面に表示（画面のスレッドで）
                            dgvDataList.Invoke(New MethodInvoker(Sub()
                                                                     ' Invoke waits until the UI thread has run this
                                                                     ' delegate, so the captured i and strings still hold
                                                                     ' this point's values when written.
                                                                     ' strDeviationValue goes into the time column.
                                                                     dgvDataList.Rows(i).Cells(E_COL_LIST.E_COL_LIST_TIME).Value = strDeviationValue
                                                                     dgvDataList.Rows(i).Cells(E_COL_LIST.E_COL_LIST_PRESENT_VALUE).Value = strMeasuredValue
                                                                 End Sub))

                            ' Short pause after each successful read before the next point.
                            Threading.Thread.Sleep(5)
                            ' Leaves the retry loop after the first success. The loop runs from 0
                            ' to intRetryCount, so a CommRetry of 2 allows 3 attempts. Each
                            ' failure sleeps 500 ms, so a point that never answers costs about 1.5
                            ' s per pass and keeps its old cells.
                            Exit For
                        Else
                            ' 計測失敗した場合、0.5秒待ち
                            Threading.Thread.Sleep(500)
                        End If
                    Next
                Next

            Loop

        Catch ex As Exception
            ' An exception ends GetMeasuringData; DoWork then reports cancellation and the UI
            ' returns to idle.
            DebugWriteLineEx(ex)
        End Try

    End Sub


#End Region

#Region "目標値を求める"
    ''' <summary>
    '''     目標値を求める
    ''' </summary>
    ''' <param name="pointData"></param>
    ''' <param name="termData"></param>
    ''' <param name="decConvValue"></param>
    ''' <remarks></remarks>
    Private Function GetUpdateCurrentData(ByVal pointData As S_POINT_INFO, ByVal termData As S_TERMINAL_INFO, ByVal decConvValue As Decimal) As String

        ' Rounds the reading to the digit count from GetDecimalPoint, using a rule chosen by
        ' measure type, and returns it as text for the value column.
        Dim decCurrentValue As Decimal ' 演算により求めた値
        Dim strCurrentFormatStr As String = "" ' フォーマット用文字列
        Dim intDecimal As Integer ' 小数点位置
        Dim strMeasureType As String

        ' 小数点位置取得処理
        intDecimal = GetDecimalPoint(pointData, termData)

        ' 計測項目種別
        If termData.strModelCode.Equals("0000") Then
            ' Model "0000" takes the measure type from the point itself; other models take it from
            ' the model's measure definition.
            strMeasureType = pointData.strMeasureType
        Else
            ' Type "0" (cumulative, per the existing comments) rounds half away from zero, and any
            ' other type truncates toward zero with ToRoundDown. With 2 digits, 12.345 becomes
            ' "12.35" for type "0" and "12.34" otherwise. The {0:f2} format keeps trailing zeros,
            ' so 1.5 prints as "1.50".
            strMeasureType = pointData.mMeasureInfo.strMeasureType
        End If

        ' 小数点以下の桁数
        If intDecimal > 0 Then

            ' 小数点位置
            If strMeasureType.Equals("0") Then
                ' 積算の場合、少数点の四捨五入
                decCurrentValue = Math.Round(decConvValue, intDecimal, MidpointRounding.AwayFromZero)
            Else
                ' 少数点の下限値を求める計算
                decCurrentValue = ToRoundDown(decConvValue, intDecimal)
            End If

            ' フォーマット用文字列
            strCurrentFormatStr = "{0:f" & intDecimal & "}"
            ' 書式指定を行った文字列を作成
            GetUpdateCurrentData = String.Format(strCurrentFormatStr, decCurrentValue)
        Else

            ' 計測項目種別による編集または、演算(四捨五入)後の数値
            If strMeasureType.Equals("0") Then
                ' 積算の場合、少数点の四捨五入
                decCurrentValue = Math.Round(decConvValue, 0, MidpointRounding.AwayFromZero)
            Else
                ' 少数点の下限値を求める計算
                decCurrentValue = ToRoundDown(decConvValue, 0)
            End If
            ' With 0 or fewer digits the value is rounded to a whole number and printed with plain
            ' ToString. For example, 12.5 gives 13 for type "0" and 12 otherwise.
            GetUpdateCurrentData = decCurrentValue.ToString
        End If

    End Function

    ' 小数点位置取得処理
    ''' <summary>
    '''     小数点位置取得
    '''     小数位置取得
    ''' </summary>
    ''' <param name="pointData"></param>
    ''' <param name="termData"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetDecimalPoint(ByVal pointData As S_POINT_INFO, ByVal termData As S_TERMINAL_INFO) As Integer

        Dim i As Integer
        ' A point-level digit count other than -1 wins. With -1, the model's multiplier list is
        ' searched for the entry whose strNo equals the point's multiplier number, and 0 is
        ' returned if none matches.
        Dim intDecimalPoint As Integer = 0
        Dim measureInfo As S_MULTIPLIER_INFO

        If pointData.intDecimal <> -1 Then
            ' 小数点がある場合、その桁数分を返す
            intDecimalPoint = pointData.intDecimal
        Else

            ' 機種情報の乗数の取得
            For i = 0 To termData.mModelInfo.mMutiplier.Count - 1
                ' Entries are boxed S_MULTIPLIER_INFO values, so CType unboxes a copy.
                measureInfo = CType(termData.mModelInfo.mMutiplier(i), S_MULTIPLIER_INFO)

                ' 機種情報の計測項目の乗数と計測項目の乗数が一致するものを扱う
                If pointData.mMeasureInfo.strMultiNo = measureInfo.strNo Then
                    intDecimalPoint = measureInfo.intDecimal
                    Exit For
                End If
            Next
        End If

        Return intDecimalPoint

    End Function

#End Region

#Region "例外処理"
    ''' -------------------------------------------------------------------------
    ''' <summary>
    '''     例外処理 </summary>
    ''' <param name="ex">
    '''     例外 </param>
    ''' <remarks>
    ''' </remarks>
    ''' -------------------------------------------------------------------------
    Private Sub DebugWriteLineEx(ByVal ex As Exception)
        ' The Try block is empty, so every exception passed here produces no output, and callers
        ' carry on as if their Catch block had simply finished.
        Try

        Catch exc As Exception
            ' Do Nothing

        End Try
    End Sub
#End Region

End Class
