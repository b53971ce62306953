' Main menu form that opens the setting and report dialogs, imports and exports the configuration
' as XML, and runs a BackgroundWorker loop that polls the configured terminals over a serial link.
' Initialize loads model and configuration data and builds the main-unit to sub-unit address map,
' then each pass of the loop runs GetParameter, StartConnection, GetMeasureData and EndConnection
' in that order. Every reading is stored in the shared garCurrentValue table under SyncLock. When
' scheduled collection is on and its due time has passed, the readings are written by
' ExportMeasureFile and ExportLastResultFIle and the due time moves on by one cycle. The public
' Start and Stop methods only set the two flags that the worker reads on each pass.
Imports System.IO
Public Class FrmMain
    ''' <summary>
    ''' A point counts as failed whenever its result string differs from this value.
    ''' </summary>
    Private Const C_STR_RESULT_SUCCESS As String = "Good"
    ''' <summary>
    ''' Terminals with this model code take unit, multiplier and register settings from the point
    ''' itself rather than from the model definition.
    ''' </summary>
    Private Const C_MODEL_CODE_ANY As String = "0000"
    ''' <summary>
    ''' Register length passed when the multiplier exponent register is read.
    ''' </summary>
    Private Const C_MULTIP0LIER_REG_ADDR_LENGTH As String = "1"
    ''' <summary>
    ''' Initialize mode that loads model definitions and then configuration; C_INIT_TYPE_CONFIG
    ''' reloads only the configuration, and any other value makes Initialize return False.
    ''' </summary>
    Private Const C_INIT_TYPE_ALL As Integer = &H0
    Private Const C_INIT_TYPE_CONFIG As Integer = &H3

    ''' <summary>
    ''' Daily file names: the prefix followed by two-digit year, month and day of mMeasureDate, so
    ''' every pass on the same day writes to the same file.
    ''' </summary>
    Private Const C_FILE_NAME_FORMAT_1MIN As String = "01M{0:yyMMdd}.csv"
    Private Const C_FILE_NAME_FORMAT_1HOUR As String = "H{0:yyMMdd}.csv"

    Private mExcelFlg As Boolean                               'Excelチェックフラグ
    Private mMeasureDate As Date                               '取得日時
    Private mLanguageLCID As String

    Private mClsModelInfo As ClsModelInfoData
    Private mClsConfigInfo As ClsConfigInfoData

    Private mConnecteResult As Boolean                        '通信結果
    Private mMeasureDatas As ArrayList                        '取得測定データ
    Private mClsCommTerminal As ClsCommTerminal
    Private mResultDatas As ArrayList                         '取得最終結果
    Private mExportFilepath As String

    ''' <summary>
    ''' Both flags are written by UI-thread methods and read by the worker thread on every pass;
    ''' when either is True the loop polls the terminals.
    ''' </summary>
    Private mblnRealTimeMonitoringFlg As Boolean = False
    Private mblnDataReqAcquisitionFlg As Boolean = False

    Private Sub FrmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            '*****ダイアログ類の初期設定******************************************************

            'ボタンのイベント設定
            gClsStrings.SetTranslationForm(Me)


            ToolTip1.InitialDelay = 1000   'ツールチップ表示までの遅延時間のミリ秒を設定
            ToolTip1.ReshowDelay = 1000    'ツールチップ表示中のマウスの移動の応答時間を設定
            ToolTip1.AutoPopDelay = 10000  'ツールチップ非表示間でのミリ秒を設定
            ToolTip1.ShowAlways = False
            ToolTip1.SetToolTip(TransparentS_Report, gClsStrings.GetStrings("ID0202001"))
            ToolTip1.SetToolTip(TransparentS_Import, gClsStrings.GetStrings("ID0202002"))

            'Excelインストール確認
            Dim typExcel As Type
            Try
                ' GetTypeFromProgID returns Nothing when the ProgID is not registered, and that
                ' disables the report button below.
                typExcel = System.Type.GetTypeFromProgID("Excel.Application")
            Catch exProgId As NotImplementedException
                ' Mono activates no COM class: CreateObject makes the program's class of that ProgId.
                typExcel = GetType(FrmMain).Assembly.GetTypes().FirstOrDefault(Function(t) Attribute.GetCustomAttributes(t, GetType(Runtime.InteropServices.ProgIdAttribute)).Cast(Of Runtime.InteropServices.ProgIdAttribute)().Any(Function(a) a.Value = "Excel.Application"))
            End Try
            If (typExcel Is Nothing) Then
                butReportOut.Enabled = False
                mExcelFlg = False
            Else
                butReportOut.Enabled = True
                mExcelFlg = True
            End If

        Catch ex As Exception

        Finally

            ' Runs in Finally so that the buttons are set and the worker starts even when the
            ' Excel check above throws.
            Me.FrmMain_BtnSetting()

            Me.DataReqAcquisitionThreadStart()

        End Try
    End Sub

    Private Sub FrmMain_BtnSetting()
        Try
            Dim enableImport As Boolean
            ' Import is blocked while scheduled collection runs, because an import changes the
            ' configuration that the worker is reading.
            If (mblnDataReqAcquisitionFlg) Then 'データ収集中の場合
                butImport.Enabled = False
                lblDataAcq.Text = gClsStrings.GetStrings("ID0202008")
                enableImport = False
            Else 'データ収集中ではない場合
                butImport.Enabled = True
                lblDataAcq.Text = gClsStrings.GetStrings("ID0202007")
                enableImport = True
            End If
            ' Each transparent control is enabled exactly when its matching button is disabled,
            ' and these are the controls that carry the tooltips set in FrmMain_Load.
            TransparentS_Report.Enabled = Not (mExcelFlg)
            TransparentS_Import.Enabled = Not (enableImport)
        Catch ex As Exception

        Finally

        End Try

    End Sub

    Private Sub butDataAcq_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butDataAcq.Click

        frmShowDialog(FrmDataAcquisition)

    End Sub

    Private Sub butRealTime_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butRealTime.Click

        frmShowDialog(FrmRealTimeMonitoring)

    End Sub

    Private Sub butReportOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butReportOut.Click

        frmShowDialog(FrmOutputReport)

    End Sub

    Private Sub butCommunication_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butCommunication.Click

        frmShowDialog(FrmComSet)

    End Sub

    Private Sub butTerminal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butTerminal.Click

        frmShowDialog(FrmTerminalRegistration)

    End Sub

    Private Sub butMeasureItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butMeasureItem.Click

        frmShowDialog(FrmMeasurePoint)

    End Sub

    Private Sub butExport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles butExport.Click
        Try
            Dim ExportCls As New ClsExport

            ' The form stays disabled for the whole dialog and export, and Finally always enables
            ' it again, even after an error.
            Me.Enabled = False

            'クラス生成
            Dim sfdSK As New SaveFileDialog

            'はじめのファイル名を指定する
            'はじめに「ファイル名」で表示される文字列を指定する
            sfdSK.FileName = ""
            sfdSK.InitialDirectory = ""

            sfdSK.Filter = "*.xml|*.xml"

            'タイトル　バーの文字列を変更する
            sfdSK.Title = gClsStrings.GetStrings("ID0202005")
            'ダイアログボックスを閉じる前に現在のディレクトリを復元する
            sfdSK.RestoreDirectory = True

            '既に存在するファイル名を指定したとき警告する
            '[上書き保存]ダイアログボックスでは、デフォルトでTrueなので指定する必要はない
            sfdSK.OverwritePrompt = True
            'ダイアログボックスに存在しないパスが指定されたとき警告を表示する
            sfdSK.CheckPathExists = True
            'ダイアログボックスを表示する
            If sfdSK.ShowDialog() = DialogResult.OK Then
                ExportCls.Export(sfdSK.FileName)
            End If

        Catch ex As Exception
        Finally
            Me.Enabled = True
        End Try
    End Sub

    Private Sub butImport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles butImport.Click
        Try

            Dim ImportCls As New ClsImport

            Me.Enabled = False

            'クラス生成
            Dim ofdSK As New OpenFileDialog

            'はじめのファイル名を指定する
            'はじめに「ファイル名」で表示される文字列を指定する
            ofdSK.FileName = ""
            ofdSK.InitialDirectory = ""

            ofdSK.Filter = "*.xml|*.xml"

            'タイトル　バーの文字列を変更する
            ofdSK.Title = gClsStrings.GetStrings("ID0202006")
            'ダイアログボックスを閉じる前に現在のディレクトリを復元する
            ofdSK.RestoreDirectory = True

            'ダイアログボックスに存在しないパスが指定されたとき警告を表示する
            ofdSK.CheckPathExists = True
            'ダイアログボックスを表示する
            If ofdSK.ShowDialog() = DialogResult.OK Then
                ' Import is followed by SetSubInfoFromFile, and gblnSetteiEndFlg is then raised so
                ' the worker reloads the configuration with Initialize(C_INIT_TYPE_CONFIG) on its
                ' next active pass.
                ImportCls.Import(ofdSK.FileName)
                SetSubInfoFromFile()

                gblnSetteiEndFlg = True

            End If

        Catch ex As Exception
        Finally
            Me.Enabled = True
        End Try

    End Sub

    Private Sub butVersion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butVersion.Click

        frmShowDialog(FrmVersion)

    End Sub

    Private Sub butExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butExit.Click

        Me.Close()

    End Sub

    ''' <summary>
    ''' Shows a dialog modally with the main form disabled, then disposes it. The callers pass VB
    ''' default form instances, and after Dispose the next access to that name creates a new
    ''' instance, so each dialog opens fresh.
    ''' </summary>
    Private Sub frmShowDialog(ByVal FormObject As System.Windows.Forms.Form)

        Try
            Me.Enabled = False

            FormObject.ShowDialog()
            FormObject.Dispose()

        Catch ex As Exception

        Finally

            Me.Enabled = True

        End Try

    End Sub

    ''' <summary>
    ''' Public entry that other code can call to refresh the button and label states from the
    ''' current flags.
    ''' </summary>
    Public Sub CallBtnSetting()

        Me.FrmMain_BtnSetting()

    End Sub

    ''' <summary>
    ''' Worker loop that runs until cancellation. When neither flag is set it sleeps one second per
    ''' pass. With real-time monitoring on, it reads every pass without waiting for the schedule.
    ''' With only scheduled collection on, it waits until gdtNextReqAcquisitionTime. A failed step
    ''' or any exception sleeps one second and retries, so the loop stops only at a cancellation
    ''' check.
    ''' </summary>
    Private Sub bgwAcquisition_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgwAcquisition.DoWork
        Dim blnConOpenFlg As Boolean = False

        Try
            ' The return value is not checked, so if the configuration fails to load the loop
            ' still starts and the later steps throw into the inner Catch.
            Call Me.Initialize(C_INIT_TYPE_ALL)

            While (True)
                Try
                    If (mblnDataReqAcquisitionFlg Or mblnRealTimeMonitoringFlg) Then 'データ収集中の場合
                        'キャンセル確認
                        If Me.bgwAcquisition.CancellationPending Then
                            Exit Sub
                        End If

                        ' The reload is consumed here only while one of the flags is on, so a
                        ' settings change made while idle is applied at the start of the next
                        ' active pass.
                        If (gblnSetteiEndFlg) Then
                            gblnSetteiEndFlg = False
                            Call Me.Initialize(C_INIT_TYPE_CONFIG)
                        End If

                        '開始時刻更新
                        mMeasureDate = Now

                        'データ要求収集中でリアルタイムモニタリングではない場合
                        If (mblnDataReqAcquisitionFlg And (Not (mblnRealTimeMonitoringFlg))) Then
                            '次回要求収集時刻を過ぎていない場合
                            If (mMeasureDate < gdtNextReqAcquisitionTime) Then
                                '1秒待機
                                Threading.Thread.Sleep(1000)
                                Continue While
                            End If
                        End If

                        'パラメータ取得
                        If (Not (GetParameter())) Then
                            Threading.Thread.Sleep(1000)
                            Continue While
                        End If

                        '通信開始
                        If (Not (StartConnection())) Then
                            EndConnection()
                            ' EndConnection runs even though the port failed to open, so
                            ' mConnecteResult is reset before the retry.
                            Threading.Thread.Sleep(1000)
                            Continue While
                        End If

                        '測定データ取得
                        Try
                            ' Finally closes the port even when reading throws or returns early on
                            ' cancellation.
                            GetMeasureData()
                        Finally
                            '通信終了
                            EndConnection()
                        End Try

                        'キャンセル確認
                        If Me.bgwAcquisition.CancellationPending Then
                            Exit Sub
                        End If

                        'データ収集中で次回収集時不明が現在時刻より前の場合
                        If (gdtNextReqAcquisitionTime < mMeasureDate And mblnDataReqAcquisitionFlg) Then
                            '測定データを測定データファイルに出力する
                            If (Not (ExportMeasureFile())) Then
                                ' The due time advances even when writing fails, so a failing file
                                ' is not retried on every pass.
                                UpdateNextReqAcquisitionTime()
                                Continue While
                            End If
                            '最終結果を最終結果ファイルに出力する
                            If (Not (ExportLastResultFIle())) Then
                                UpdateNextReqAcquisitionTime()
                                Continue While
                            End If
                            'データ収集要求時刻の更新
                            UpdateNextReqAcquisitionTime()
                        End If
                    Else
                        'キャンセル確認
                        If Me.bgwAcquisition.CancellationPending Then
                            Exit Sub
                        End If
                        '1秒待機
                        Threading.Thread.Sleep(1000)
                    End If
                    'キャンセル確認
                    If Me.bgwAcquisition.CancellationPending Then
                        Exit Sub
                    End If
                Catch ex As Exception
                    Threading.Thread.Sleep(1000)
                End Try
            End While
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Only asks the worker to stop and does not wait; the worker exits at its next cancellation
    ''' check.
    ''' </summary>
    Private Sub FrmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        '測定値更新スレッドを停止する
        Me.bgwAcquisition.CancelAsync()
    End Sub

    ''' <summary>
    ''' Returns False for an unknown mode or when any step throws. It rebuilds arRelativeRegInfo in
    ''' two passes: main units (unit type "0") first, then sub units (unit type "1") attached to
    ''' them. It also clears garCurrentValue and creates new measurement and result lists, so it
    ''' must run before GetMeasureData.
    ''' </summary>
    Private Function Initialize(ByVal iInitType As Integer) As Boolean

        Dim ConfigPath As String
        Dim DefaultPath As String
        Dim Terminals As Dictionary(Of String, ClsTerminal).ValueCollection
        Dim prTerminal As ClsTerminal
        Dim UnitType As String

        Dim prTerminalSub As ClsTerminal
        Dim strSubUnitType As String
        Dim arSubUnitNum As ArrayList
        Dim iSubUnitNum As Integer
        Dim strSplitId As String
        Dim vstrSplitId() As String
        Dim prRegInfo As S_REGADDR_ITEMS
        Dim arMainUnitParam As ArrayList
        Dim prMainUnitParam As S_MAINUNIT_ITEMS
        Dim prSubUnitParam As S_SUBUNIT_ITEMS

        Try

            If (Not (C_INIT_TYPE_ALL = iInitType)) And (Not (C_INIT_TYPE_CONFIG = iInitType)) Then
                Return (False)
            End If

            ' Model definitions are read from Language under the current LCID folder and then
            ' Models, so they follow the selected language.
            If (Not (C_INIT_TYPE_CONFIG = iInitType)) Then

                'モデル情報クラス呼び出し
                mLanguageLCID = gClsLanguage.GetLCID
                DefaultPath = Path.Combine(GetAppCurrentDirectory, "Language")
                DefaultPath = Path.Combine(DefaultPath, mLanguageLCID)
                DefaultPath = Path.Combine(DefaultPath, "Models")
                mClsModelInfo = New ClsModelInfoData(DefaultPath)

            End If


            '設定情報クラス呼び出し
            ConfigPath = Path.Combine(GetAppCurrentDirectory, "ConfigInfo.xml")
            mClsConfigInfo = New ClsConfigInfoData(ConfigPath)

            'アドレス関係マッピングテーブル生成
            'メイン生成
            arRelativeRegInfo.Clear()
            ' First pass: one entry per main unit, each with an empty SortedList keyed by sub-unit
            ' index.
            For Each prTerminal In mClsConfigInfo.getTerminals().Values
                UnitType = gClsModelInfo.GetUnitType(prTerminal.ModelCode)
                If (0 = String.Compare(UnitType, "0")) Then
                    prRegInfo = New S_REGADDR_ITEMS
                    prRegInfo.strMainModelCode = prTerminal.ModelCode
                    prRegInfo.strMainModelID = prTerminal.TerminalID
                    prRegInfo.arSubUnit = New Generic.SortedList(Of Integer, S_SUBUNIT_ITEMS)
                    prRegInfo.arSubUnit.Clear()
                    arRelativeRegInfo.Add(prRegInfo)
                End If
            Next
            ' The second pass needs the main-unit entries to exist already, so the two loops
            ' cannot be merged.
            For Each prTerminalSub In mClsConfigInfo.getTerminals().Values
                strSubUnitType = gClsModelInfo.GetUnitType(prTerminalSub.ModelCode)
                If (0 = String.Compare(strSubUnitType, "1")) Then
                    prSubUnitParam = New S_SUBUNIT_ITEMS
                    prSubUnitParam.strSubModelCode = prTerminalSub.ModelCode
                    prSubUnitParam.strSubModelID = prTerminalSub.TerminalID

                    'サブユニットの回路数を取得
                    arSubUnitNum = gClsModelInfo.GetCircuitNumAndOffsetValue(prTerminalSub.ModelCode)
                    ' Item 0 is the sub unit's circuit count and item 1 its address value;
                    ' TryParse leaves a field at 0 when the text is not a number.
                    Integer.TryParse(CType(arSubUnitNum(0), String), prSubUnitParam.iSubCurcuitNum)
                    Integer.TryParse(CType(arSubUnitNum(1), String), prSubUnitParam.iSubUseAddr)

                    ' Sub-unit IDs have the form main ID, hyphen, index: for "3-2" the part "3"
                    ' selects the main unit whose TerminalID is "3", and 2 becomes iSubIdx. An ID
                    ' without a hyphen throws here, and Initialize returns False.
                    vstrSplitId = prTerminalSub.TerminalID.Split("-"c)
                    Integer.TryParse(vstrSplitId(1), prSubUnitParam.iSubIdx)

                    'サブユニットの開始アドレスを取得
                    arMainUnitParam = gClsModelInfo.GetMainUnitItems(prTerminalSub.ModelCode)
                    For iSubUnitNum = 0 To arRelativeRegInfo.Count - 1 Step 1
                        prRegInfo = arRelativeRegInfo.Item(iSubUnitNum)
                        strSplitId = prRegInfo.strMainModelID
                        ' A sub unit whose prefix matches no main unit is left out of the map.
                        If (strSplitId.Equals(vstrSplitId(0))) Then
                            For Each prMainUnitParam In arMainUnitParam
                                If (prMainUnitParam.strMainModelCode.Equals(prRegInfo.strMainModelCode)) Then
                                    ' The start address comes from the main-unit item whose model
                                    ' code matches the parent's model.
                                    Integer.TryParse(prMainUnitParam.strMainUseAddr, prSubUnitParam.iSubStartAddr)
                                    'サブユニット並び順=サブユニットID順
                                    prRegInfo.arSubUnit.Add(prSubUnitParam.iSubIdx, prSubUnitParam)
                                    Exit For
                                End If
                            Next
                            Exit For
                        End If
                    Next
                End If
            Next


            '最新データを格納するハッシュテーブルクリア
            SyncLock garCurrentValue
                garCurrentValue.Clear()
            End SyncLock

            '測定クラスのインスタンス生成
            mClsCommTerminal = New ClsCommTerminal

            '測定データクリア
            mMeasureDatas = New ArrayList()

            'リザルトデータクリア
            mResultDatas = New ArrayList()

            '通信結果を失敗と設定
            mConnecteResult = False

        Catch ex As Exception
            Return (False)
        End Try

        Return (True)

    End Function

    ''' <summary>
    ''' Sets mExportFilepath under LogData to a 1MIN or 1HOUR folder, depending on gstrTaskCyc. For
    ''' any other cycle value it keeps the previous path. It always returns True, so the failure
    ''' branch in the worker loop is never taken.
    ''' </summary>
    Private Function GetParameter() As Boolean
        Dim strExportPath As String
        Dim strExportFileName As String

        strExportPath = Path.Combine(GetAppCurrentDirectory, "LogData")
        Select Case gstrTaskCyc
            Case "1M"
                strExportFileName = String.Format(C_FILE_NAME_FORMAT_1MIN, mMeasureDate)
                strExportPath = Path.Combine(strExportPath, "1MIN")
                mExportFilepath = Path.Combine(strExportPath, strExportFileName)
            Case "1H"
                strExportFileName = String.Format(C_FILE_NAME_FORMAT_1HOUR, mMeasureDate)
                strExportPath = Path.Combine(strExportPath, "1HOUR")
                mExportFilepath = Path.Combine(strExportPath, strExportFileName)
            Case Else
        End Select

        Return (True)

    End Function

    ''' <summary>
    ''' Applies the serial settings from the current configuration before each opening, so changes
    ''' made through a reload take effect on the next pass.
    ''' </summary>
    Private Function StartConnection() As Boolean
        ClsCommTerminal.SetParameter(mClsConfigInfo.CommPortNo, _
                                     mClsConfigInfo.CommBaudrate, _
                                     mClsConfigInfo.CommStopBit, _
                                     mClsConfigInfo.CommParity, _
                                     mClsConfigInfo.CommSendWait, _
                                     mClsConfigInfo.CommTimeout, _
                                     mClsConfigInfo.CommRetry)

        'スレーブクラスを初期化する
        mConnecteResult = ClsCommTerminal.StartCommunication()
        Return (mConnecteResult)
    End Function

    Private Sub EndConnection()
        '通信クローズ
        ClsCommTerminal.StopCommunication()

        mConnecteResult = False

    End Sub

    ''' <summary>
    ''' Reads every point of every terminal, which takes one register read per point plus one more
    ''' for a model-defined multiplier. It fills mMeasureDatas and mResultDatas from scratch and
    ''' updates garCurrentValue. A cancellation can stop it partway, and then the lists hold only
    ''' the points read so far.
    ''' </summary>
    Private Sub GetMeasureData()
        Dim strRegAddrResult As String
        Dim strComResult As String
        Dim prTerminal As ClsTerminal
        Dim prSubTerminal As ClsTerminal
        Dim vdMultiplier As Decimal
        Dim dcValue As Decimal
        Dim iRet As Integer
        Dim prMeasuringData As ClsMeasuringData
        Dim prPoint As ClsPoint
        Dim prResultRes As ClsResultItem
        Dim strPointRegAddr As String
        Dim strPointRegLength As String
        Dim strProcPath As String
        Dim strUnitType As String
        Dim prModel As ClsModel
        Dim prMeasureItem As ClsMeasureItem
        Dim arParameter As ArrayList
        Dim dcMultiplier As Decimal
        Dim dcTemp As Decimal
        Dim strSplitStr() As String

        '測定データクリア
        mMeasureDatas.Clear()

        'リザルトデータクリア
        mResultDatas.Clear()

        For Each prTerminal In mClsConfigInfo.getTerminals.Values
            'パス初期化
            strProcPath = ""
            strUnitType = gClsModelInfo.GetUnitType(prTerminal.ModelCode)

            For Each prPoint In prTerminal.Points.Values
                'キャンセル確認
                If Me.bgwAcquisition.CancellationPending Then
                    Exit Sub
                End If
                prMeasuringData = New ClsMeasuringData

                'レジスタアドレス初期化
                strPointRegAddr = ""
                'レジスタ長初期化
                strPointRegLength = ""
                'レジスタQ値クリア
                strRegAddrResult = ""

                prMeasuringData.PointID = prPoint.PointID
                prMeasuringData.Name = prPoint.Name

                ' For a model-defined terminal whose model or measure item is not found, the
                ' register address and length stay empty, and the read below still runs with them.
                If (0 = String.Compare(prTerminal.ModelCode, C_MODEL_CODE_ANY)) Then
                    prMeasuringData.Unit = prPoint.Unit
                    prMeasuringData.MeasureType = prPoint.MeasureType.ToString
                    prMeasuringData.Multiplier = prPoint.Multiplier
                    prMeasuringData.NumDecimalPlace = prPoint.NumDecimalPlace
                    prMeasuringData.MaximumCountValue = prPoint.MaximumCountValue.ToString
                    strPointRegAddr = prPoint.RegisterAddress.ToString
                    strPointRegLength = prPoint.RegisterLength.ToString
                Else
                    prModel = mClsModelInfo.GetModel(prTerminal.ModelCode)
                    If (prModel IsNot Nothing) Then
                        prMeasureItem = prModel.GetMesureItem(prPoint.MeasureItemId)
                        If (prMeasureItem IsNot Nothing) Then
                            prMeasuringData.Unit = prMeasureItem.Unit
                            prMeasuringData.MeasureType = prMeasureItem.MeasureType.ToString
                            prMeasuringData.MaximumCountValue = prMeasureItem.MaximumCountValue
                            arParameter = gClsModelInfo.GetMeasureItem(prTerminal.ModelCode, prPoint.MeasureItemId)
                            ' Index 7 of the model's measure item parameters is passed to the
                            ' register read as the overflow check.
                            prMeasuringData.OverflowCheck = arParameter(7).ToString
                            ' A multiplier ID of "0" means a fixed multiplier from the point. Any
                            ' other ID means the multiplier is read from the device as a
                            ' power-of-ten exponent.
                            If (0 = String.Compare("0", prMeasureItem.MultiplierID)) Then
                                prMeasuringData.Multiplier = prPoint.Multiplier
                                prMeasuringData.NumDecimalPlace = prPoint.NumDecimalPlace
                            Else
                                strProcPath = CalRelativeRegisterAddressForAcquisition(strUnitType, prTerminal.TerminalID, prPoint.CircuitNo, prMeasureItem.MultiplierRegisterAddress)
                                strRegAddrResult = Me.GetRegisterAddrValue(prTerminal.SlaveAddress.ToString, strProcPath, C_MULTIP0LIER_REG_ADDR_LENGTH, "")
                                If (Decimal.TryParse(strRegAddrResult, dcMultiplier)) Then
                                    ' The register holds an exponent. For example, -2 gives 10^-2
                                    ' = 0.01, which is written as "0.01" in the current culture.
                                    ' Splitting on the culture's decimal separator leaves "01", so
                                    ' NumDecimalPlace becomes 2. An exponent of 0 or more gives 0
                                    ' places.
                                    dcTemp = 10 ^ dcMultiplier
                                    prMeasuringData.Multiplier = dcTemp.ToString
                                    If (0 <= dcMultiplier) Then
                                        prMeasuringData.NumDecimalPlace = "0"
                                    Else
                                        strSplitStr = prMeasuringData.Multiplier.Split(New String() {Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator}, StringSplitOptions.None)
                                        If (1 < strSplitStr.Length) Then
                                            prMeasuringData.NumDecimalPlace = strSplitStr(1).Length.ToString
                                        Else
                                            prMeasuringData.NumDecimalPlace = "0"
                                        End If
                                    End If
                                Else
                                    ' If the exponent register does not read as a number, the
                                    ' point falls back to a multiplier of 1 with no decimals.
                                    prMeasuringData.Multiplier = "1"
                                    prMeasuringData.NumDecimalPlace = "0"
                                End If

                            End If
                            strPointRegAddr = CalRelativeRegisterAddressForAcquisition(strUnitType, prTerminal.TerminalID, prPoint.CircuitNo, prMeasureItem.RegisterAddress)

                            strPointRegLength = prMeasureItem.RegisterLength.ToString
                        End If
                    End If

                End If

                'キャンセル確認
                If Me.bgwAcquisition.CancellationPending Then
                    Exit Sub
                End If

                '要求ユニット秒
                prMeasuringData.AcquisitionDate = FormatDateTime(Now)
                'サブユニットレジスタアドレス変換
                strComResult = C_STR_RESULT_SUCCESS
                strRegAddrResult = Me.GetRegisterAddrValue(prTerminal.SlaveAddress, strPointRegAddr, strPointRegLength, prMeasuringData.OverflowCheck)

                ' And evaluates both TryParse calls. The scaled value is the raw reading times the
                ' multiplier; for example 1234 times 0.01 gives 12.34. If either string fails to
                ' parse, Value stays unset and the string read from the device becomes ComResult,
                ' which marks the point as failed below.
                If (Decimal.TryParse(strRegAddrResult, vdMultiplier) And Decimal.TryParse(prMeasuringData.Multiplier, dcValue)) Then 'INT型に変換可の場合
                    prMeasuringData.Value = (vdMultiplier * dcValue).ToString
                Else 'INT型に変換不能の場合
                    strComResult = strRegAddrResult
                End If

                prMeasuringData.ComResult = strComResult

                prMeasuringData.RegAddr = strPointRegAddr


                '測定データリスト格納
                mMeasureDatas.Add(prMeasuringData)

                '最新データリストにデータを格納する
                SyncLock garCurrentValue
                    ' The key is the slave address padded to 4 characters followed by the register
                    ' address padded to 8, so slave "1" with address "100" keys as "   1     100".
                    ' Any older entry under that key is removed first, so the table keeps only the
                    ' newest reading per register.
                    iRet = garCurrentValue.IndexOfKey(prTerminal.SlaveAddress.PadLeft(4) & strPointRegAddr.PadLeft(8))
                    '既に存在する場合は削除
                    If (Not (iRet < 0)) Then
                        garCurrentValue.RemoveAt(iRet)
                    End If

                    garCurrentValue.Add(prTerminal.SlaveAddress.PadLeft(4) & strPointRegAddr.PadLeft(8), prMeasuringData)
                End SyncLock

                prResultRes = New ClsResultItem
                If (0 = String.Compare(C_STR_RESULT_SUCCESS, strComResult)) Then 'OKの場合
                    prResultRes.FailedState = False
                Else
                    prResultRes.FailedState = True
                End If
                prResultRes.PointID = prPoint.PointID
                prResultRes.PointName = prPoint.Name
                prResultRes.TermName = prTerminal.Name
                prResultRes.Result = strComResult

                mResultDatas.Add(prResultRes)
            Next
        Next

    End Sub

    ''' <summary>
    ''' Builds one request from the given slave address, register address, length and overflow
    ''' check, then returns only RegisterValue from the response. The caller tells numeric values
    ''' from other results by parsing it.
    ''' </summary>
    Private Function GetRegisterAddrValue(ByRef strSlaveAddr As String, _
                                          ByRef strAddr As String, _
                                          ByRef strRegLen As String, _
                                          ByVal strOverflowCheck As String) As String
        Dim prReqRegData As New ClsRegisterReg
        Dim prResRegData As New ClsRegisterReg
        Dim strRegValue As String

        '入力情報の設定
        prReqRegData.SlaveAddress = strSlaveAddr
        prReqRegData.RegisterAddress = strAddr
        prReqRegData.RegisterLength = strRegLen
        prReqRegData.OverflowCheck = strOverflowCheck
        prResRegData = ClsCommTerminal.ReadRegister(prReqRegData)
        strRegValue = prResRegData.RegisterValue

        Return strRegValue

    End Function

    ''' <summary>
    ''' Copies this pass's readings into one result stamped with the pass start time and writes them
    ''' to mExportFilepath. A WriteFile return of 0 counts as success.
    ''' </summary>
    Private Function ExportMeasureFile() As Boolean
        Dim prData As ClsMeasuringData
        Dim deMeasureData As IEnumerator
        Dim blnRst As Boolean = False
        Dim clsMeasureResult As New ClsMeasuringResult
        Dim prMeasureResult As ClsMeasuringData

        clsMeasureResult.MeasurementDate = mMeasureDate

        deMeasureData = mMeasureDatas.GetEnumerator
        While deMeasureData.MoveNext
            prData = CType(deMeasureData.Current, ClsMeasuringData)
            prMeasureResult = CType(prData, ClsMeasuringData)
            clsMeasureResult.AddMeasureData(prMeasureResult)
        End While


        If (0 = clsMeasureResult.WriteFile(mExportFilepath)) Then
            blnRst = True
        End If

        Return (blnRst)

    End Function

    ''' <summary>
    ''' Writes this pass's result items to LastResult.csv in the startup folder, stamped with the
    ''' pass start time. A return of 0 counts as success.
    ''' </summary>
    Private Function ExportLastResultFIle() As Boolean
        Dim blnRst As Boolean = False
        Dim prLastResult As ClsLastResult
        Dim prResult As ClsResultItem
        Dim deResLst As IEnumerator
        Dim strLastResultPath As String

        '最終結果ファイルパスを取得
        strLastResultPath = Path.Combine(GetAppCurrentDirectory, "LastResult.csv")

        'ファイルの生成
        prLastResult = New ClsLastResult
        prLastResult.CollectionDate = mMeasureDate
        deResLst = mResultDatas.GetEnumerator
        While deResLst.MoveNext
            prResult = CType(deResLst.Current, ClsResultItem)
            prLastResult.AddResultItem(prResult)
        End While
        If (0 = prLastResult.WriteLastResultFile(strLastResultPath)) Then
            blnRst = True
        End If
        Return (blnRst)
    End Function

    Private Function GetAppCurrentDirectory() As String
        Dim strAppPath As String

        strAppPath = Application.StartupPath

        Return strAppPath

    End Function
    ''' <summary>
    ''' Any cycle other than "1M" advances by one hour, which matches the "1H" case in GetParameter.
    ''' </summary>
    Private Sub UpdateNextReqAcquisitionTime()
        If (0 = String.Compare(gstrTaskCyc, "1M")) Then
            gdtNextReqAcquisitionTime = gdtNextReqAcquisitionTime.AddMinutes(1)
        Else
            gdtNextReqAcquisitionTime = gdtNextReqAcquisitionTime.AddHours(1)
        End If
    End Sub


    ''' <summary>
    ''' Cancellation support must be enabled before RunWorkerAsync, otherwise CancelAsync would
    ''' throw.
    ''' </summary>
    Public Sub DataReqAcquisitionThreadStart()

        Me.bgwAcquisition.WorkerSupportsCancellation = True
        Me.bgwAcquisition.RunWorkerAsync()

    End Sub

    ''' <summary>
    ''' Requests cancellation and then waits at most 50 rounds of 100 ms, about five seconds.
    ''' DoEvents pumps messages in each round so the worker's completion, posted back to the UI
    ''' thread, can clear IsBusy. After the limit it returns even if the worker is still running.
    ''' </summary>
    Public Sub DataReqAcquisitionThreadStop()

        Dim iCount As Integer

        Me.bgwAcquisition.CancelAsync()

        iCount = 0
        While (Me.bgwAcquisition.IsBusy)
            'ループアウト確認
            If (50 <= iCount) Then
                Return
            End If

            'ＵＩ操作可
            Application.DoEvents()
            System.Threading.Thread.Sleep(100)

            'カウントインクリメント
            iCount = iCount + 1
        End While

    End Sub

    ''' <summary>
    ''' Clears garCurrentValue before raising the flag, so the monitoring view shows only values
    ''' read after this call.
    ''' </summary>
    Public Sub RealTimeMonitoringStart()
        '最新データを格納するハッシュテーブルクリア
        SyncLock garCurrentValue
            garCurrentValue.Clear()
        End SyncLock

        '測定中状態にする
        mblnRealTimeMonitoringFlg = True
    End Sub

    Public Sub RealTimeMonitoringStop()
        '未測定状態にする
        mblnRealTimeMonitoringFlg = False
    End Sub

    ''' <summary>
    ''' Turns on scheduled collection; the worker still waits until gdtNextReqAcquisitionTime before
    ''' the first scheduled read unless real-time monitoring is also on.
    ''' </summary>
    Public Sub DataAcquisitionStart()
        mblnDataReqAcquisitionFlg = True
    End Sub

    Public Sub DataAcquisitionStop()
        mblnDataReqAcquisitionFlg = False
    End Sub

    Public Function DataAcquisitionStatus() As Boolean

        Return (mblnDataReqAcquisitionFlg)

    End Function


End Class
