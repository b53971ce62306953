''' <summary>
''' Edits the serial communication settings held in MdlCommon.gClsConfigInfo. On load it fills the
''' port, baud rate, parity, stop bit and retry lists and the timeout spinner, then selects the
''' values currently stored in the shared configuration. Each list is an ArrayList of
''' DictionaryEntry pairs bound through SetComboBox, so an entry's Key is the shown text and its
''' Value is the stored number. btnSet copies the selections into the shared configuration and
''' writes ConfigInfo.xml beside the executable, restoring the earlier values if the write fails.
''' btnClose uses chkChgData to compare the controls with the shared configuration and asks for
''' confirmation before closing when they differ.
''' </summary>
Public Class FrmComSet

#Region " 定数定義 "

    ''' <summary>
    ''' 最小タイムアウト値
    ''' </summary>
    ''' <remarks></remarks>
    Private Const C_MIN_TIMEOUT As Integer = 1

    ''' <summary>
    ''' 最大タイムアウト値
    ''' </summary>
    ''' <remarks></remarks>
    Private Const C_MAX_TIMEOUT As Integer = 60

#End Region ' 定数定義

#Region " クラス内定数定義 "

#End Region ' クラス内定数定義

#Region " コントロールイベント "

    ''' <summary>
    ''' フォームロード時の処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub FrmComSet_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' [X]ボタンで閉じないように設定
        Me.ControlBox = False

        ' 多言語対応
        gClsStrings.SetTranslationForm(Me)

        ' 通信設定の設定可能な値一覧を取得
        DisplayComList()

        ' 通信設定のボーレート一覧を取得
        DisplayBaudRateList()

        ' 通信設定のパリティビット一覧を取得
        DisplayParityBitList()

        ' 通信設定のストップビット一覧を取得
        DisplayStopBitList()

        ' 通信設定の応答待ち時間一覧を取得
        DisplayTimeoutList()

        ' 通信設定のリトライ回数一覧を取得
        DisplayRetryCountList()

    End Sub

    ''' <summary>
    ''' コンボボックスを設定する
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DisplayComList()
        ' Entries are DictionaryEntry(port name, port number), so the combo box shows "COM3" and
        ' its SelectedValue is the integer 3.
        Dim cboKeyValueList As New ArrayList
        ' Keyed by port number so ports sort numerically: COM3, COM10, COM12 rather than the
        ' string order COM10, COM12, COM3.
        Dim sprSortedCom As New SortedList(Of Integer, String)
        Dim lstCom() As String

        ' Any exception not caught further in, such as an overflow in CInt, lands in the outer
        ' Catch and skips the rest of the port setup.
        Try
            ' 利用可能なシリアルポート名の配列を取得
            lstCom = Array.FindAll(System.IO.Ports.SerialPort.GetPortNames(), Function(strName) System.Text.RegularExpressions.Regex.IsMatch(strName, "^COM[0-9]+$"))

            Dim kvp As DictionaryEntry

            ' クリア
            cboPort.Items.Clear()

            ' 取得できなかった時
            If (lstCom.Length = 0) Then
                ' With no matching port found, one COM1 entry with value 1 is offered so the list
                ' is never empty and SelectedIndex 0 is valid.
                cboKeyValueList.Add(New DictionaryEntry("COM1", 1))

                Call SetComboBox(cboPort, cboKeyValueList)
                cboPort.SelectedIndex = 0

                ' プロセス終了
                Return
            End If

            ' The regex filter above guarantees that every name is "COM" followed by digits, so
            ' Substring(3) leaves only the number to convert.
            Dim i, comNo As Integer

            ' ソートのため、キーを付与する
            For i = 0 To lstCom.Length - 1
                ' COMの番号を取得
                comNo = CInt(lstCom(i).Substring(3))

                ' SortedList.Add throws on a key that already exists, so a port reported twice is
                ' kept once and the exception is swallowed so the loop continues.
                Try
                    ' 重複の場合、例外が発生する
                    sprSortedCom.Add(comNo, lstCom(i))
                Catch ex As Exception
                    ' 例外処理はなし
                End Try
            Next i

            ' Values(i) and Keys(i) come from the same sorted position, pairing each name with its
            ' own number in ascending order.
            For i = 0 To sprSortedCom.Count - 1
                cboKeyValueList.Add(New DictionaryEntry(sprSortedCom.Values(i), sprSortedCom.Keys(i)))
            Next i

            Call SetComboBox(cboPort, cboKeyValueList)
            ' The first port is selected before the search below, so it stays selected when the
            ' configured port is absent or CommPortNo cannot be converted.
            cboPort.SelectedIndex = 0

            kvp = New DictionaryEntry
            ' Walks the bound entries and selects the configured port only when its number is
            ' actually present. For example, with COM3 and COM5 listed and a stored "5", COM5
            ' becomes selected.
            For index As Integer = 0 To cboKeyValueList.Count - 1
                kvp = CType(cboKeyValueList(index), DictionaryEntry)

                comNo = CInt(kvp.Value)
                ' CommPortNo is held as text and converted for an integer comparison; a
                ' non-numeric value throws and is caught by the outer Catch.
                If comNo = CInt(MdlCommon.gClsConfigInfo.CommPortNo) Then
                    ' COM番号が存在した場合、そのCOM番号を設定
                    cboPort.SelectedValue = Integer.Parse(MdlCommon.gClsConfigInfo.CommPortNo)

                    ' 終了
                    Return

                End If
            Next

        Catch ex As Exception
            Call DebugWriteLineEx(ex)

        End Try

    End Sub

    ''' <summary>
    ''' コンボボックス設定
    ''' </summary>
    ''' <param name="cboBox">設定対象</param>
    ''' <param name="cboItems">設定値</param>
    ''' <remarks></remarks>
    Private Sub SetComboBox(ByVal cboBox As ComboBox, ByVal cboItems As ArrayList)
        ' Every list on this form goes through here, so the key/value convention applies to all of
        ' them.
        With cboBox
            ' Itemsをクリア
            .Items.Clear()
            ' データソースはArrayList
            .DataSource = cboItems.Clone
            ' 表示テキスト
            .DisplayMember = "Key"
            ' 値
            .ValueMember = "Value"
        End With
    End Sub

    ''' <summary>
    ''' コンボボックス設定(ボーレート)
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DisplayBaudRateList()
        ' The baud rate shown as text and its integer value are the same number, so the stored
        ' value is the rate itself.
        Dim cboKeyValueList As New ArrayList

        ' If CommBaudrate is not an integer, Integer.Parse throws and the explicit selection below
        ' is skipped.
        Try
            ' 設定可能な値をコンボボックスに設定
            With cboKeyValueList
                .Add(New DictionaryEntry("2400", 2400))
                .Add(New DictionaryEntry("4800", 4800))
                .Add(New DictionaryEntry("9600", 9600))
                .Add(New DictionaryEntry("19200", 19200))
                .Add(New DictionaryEntry("38400", 38400))
            End With

            ' Binding happens before SelectedValue is set because a value can only be matched
            ' against items that are already bound.
            Call SetComboBox(cboBoudRate, cboKeyValueList)

            ' ボーレートを設定
            cboBoudRate.SelectedValue = Integer.Parse(MdlCommon.gClsConfigInfo.CommBaudrate)

        Catch ex As Exception
            Call DebugWriteLineEx(ex)

        End Try
    End Sub

    ''' <summary>
    ''' コンボボックス設定(パリティビット)
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DisplayParityBitList()
        ' Parity is stored as 0, 1 or 2; only the labels come from the string table, so they
        ' follow the current language.
        Dim cboKeyValueList As New ArrayList

        Try
            ' 設定可能な値をコンボボックスに設定
            With cboKeyValueList
                .Add(New DictionaryEntry(gClsStrings.GetStrings("ID0602001"), 0))
                .Add(New DictionaryEntry(gClsStrings.GetStrings("ID0602002"), 1))
                .Add(New DictionaryEntry(gClsStrings.GetStrings("ID0602003"), 2))
            End With

            Call SetComboBox(cboParityBit, cboKeyValueList)

            ' パリティビットを設定
            cboParityBit.SelectedValue = Integer.Parse(MdlCommon.gClsConfigInfo.CommParity)

        Catch ex As Exception
            Call DebugWriteLineEx(ex)

        End Try
    End Sub

    ''' <summary>
    ''' コンボボックス設定(ストップビット)
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DisplayStopBitList()
        ' Stop bits are stored as the counts 1 or 2.
        Dim cboKeyValueList As New ArrayList

        Try
            ' 設定可能な値をコンボボックスに設定
            With cboKeyValueList
                .Add(New DictionaryEntry("1bit", 1))
                .Add(New DictionaryEntry("2bit", 2))
            End With

            Call SetComboBox(cboStopBit, cboKeyValueList)

            ' ストップビットを設定
            cboStopBit.SelectedValue = Integer.Parse(MdlCommon.gClsConfigInfo.CommStopBit)

        Catch ex As Exception
            Call DebugWriteLineEx(ex)

        End Try
    End Sub

    ''' <summary>
    ''' コンボボックス設定(応答待ち時間)
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DisplayTimeoutList()
        ' Minimum and Maximum are set before Value because NumericUpDown rejects a Value outside
        ' its range. A stored "90" exceeds 60, throws ArgumentOutOfRangeException, is caught, and
        ' leaves the spinner at its earlier value.
        Try
            ' 設定可能な最小値を設定
            nupTimeout.Minimum = C_MIN_TIMEOUT
            ' 設定可能な最大値を設定
            nupTimeout.Maximum = C_MAX_TIMEOUT
            ' タイムアウト値を設定
            nupTimeout.Value = Integer.Parse(MdlCommon.gClsConfigInfo.CommTimeout)

        Catch ex As Exception
            Call DebugWriteLineEx(ex)

        End Try
    End Sub

    ''' <summary>
    ''' コンボボックス設定(リトライ回数)
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DisplayRetryCountList()
        ' Retry counts 0 to 3 are stored as numbers, with translated labels for display.
        Dim cboKeyValueList As New ArrayList

        Try
            ' 設定可能な値をコンボボックスに設定
            With cboKeyValueList
                .Add(New DictionaryEntry(gClsStrings.GetStrings("ID0602004"), 0))
                .Add(New DictionaryEntry(gClsStrings.GetStrings("ID0602005"), 1))
                .Add(New DictionaryEntry(gClsStrings.GetStrings("ID0602006"), 2))
                .Add(New DictionaryEntry(gClsStrings.GetStrings("ID0602007"), 3))
            End With

            Call SetComboBox(cboRetryCount, cboKeyValueList)

            ' リトライ回数を設定
            cboRetryCount.SelectedValue = Integer.Parse(MdlCommon.gClsConfigInfo.CommRetry)

        Catch ex As Exception
            Call DebugWriteLineEx(ex)

        End Try
    End Sub

    ''' <summary>
    ''' 設定ボタン押下時の処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnSet_Click(sender As Object, e As EventArgs) Handles btnSet.Click
        ' Saves the selected settings to the shared configuration and to disk, keeping memory and
        ' file consistent when the write fails.
        Dim appPath As String
        Dim configFileName As String
        Dim blnRet As Boolean
        ' Passed to WriteFileData, and its Message is what is shown when the write reports
        ' failure.
        Dim ex As New Exception
        Dim ClsConfigInfo As ClsConfigInfo

        ' The configuration file is written in the application's own directory.
        appPath = My.Application.Info.DirectoryPath

        ' 設定を変更する前にバックアップをとっておく
        ClsConfigInfo = MdlCommon.gClsConfigInfo.DeepCopy()

        ' SelectedValue is an Object holding an Integer; it becomes the text form stored in the
        ' configuration, as "3" for COM3.
        MdlCommon.gClsConfigInfo.CommPortNo = cboPort.SelectedValue
        MdlCommon.gClsConfigInfo.CommBaudrate = cboBoudRate.SelectedValue
        MdlCommon.gClsConfigInfo.CommStopBit = cboStopBit.SelectedValue
        MdlCommon.gClsConfigInfo.CommParity = cboParityBit.SelectedValue
        ' nupTimeout.Value is a Decimal and is stored in text form, as "5" for a five-second
        ' setting.
        MdlCommon.gClsConfigInfo.CommTimeout = nupTimeout.Value
        MdlCommon.gClsConfigInfo.CommRetry = cboRetryCount.SelectedValue

        ' 設定ファイルパス
        configFileName = System.IO.Path.Combine(appPath, "ConfigInfo.xml")

        ' Only the Boolean result decides success; the values above are already in memory at this
        ' point, which is why the backup copy exists.
        blnRet = MdlCommon.gClsConfigInfo.WriteFileData(configFileName, ex)

        ' エラーの場合、警告表示後、何もせず終了
        If blnRet = False Then
            ' エラーだった場合、元の値へ戻す
            Dim message As String = ex.Message

            ' メッセージを表示
            MessageBox.Show(message _
                          , MdlCommon.gClsStrings.GetApplicationTitle() _
                          , MessageBoxButtons.OK _
                          , MessageBoxIcon.Error)

            ' データをもとに戻す
            MdlCommon.gClsConfigInfo.CommPortNo = ClsConfigInfo.CommPortNo
            ' Each of the six fields is restored from the DeepCopy taken before editing, so the
            ' in-memory settings match what was last saved.
            MdlCommon.gClsConfigInfo.CommBaudrate = ClsConfigInfo.CommBaudrate
            MdlCommon.gClsConfigInfo.CommStopBit = ClsConfigInfo.CommStopBit
            MdlCommon.gClsConfigInfo.CommParity = ClsConfigInfo.CommParity
            MdlCommon.gClsConfigInfo.CommTimeout = ClsConfigInfo.CommTimeout
            MdlCommon.gClsConfigInfo.CommRetry = ClsConfigInfo.CommRetry

            ' Returning here leaves gblnSetteiEndFlg unchanged and the form open so the user can
            ' retry.
            Return
        End If

        ' 通信設定保存の終了フラグを立てる
        MdlCommon.gblnSetteiEndFlg = True

    End Sub

    ''' <summary>
    ''' 閉じるボタン押下時の処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        ' Closes directly when nothing differs; otherwise asks first, so edits not yet saved with
        ' btnSet are not dropped silently.
        Dim result As DialogResult

        Try
            ' After a successful btnSet the controls and configuration agree, so the form closes
            ' without a prompt.
            If chkChgData() = False Then
                ' 変更通知がない場合、何もせず終了する
                Close()

            Else
                ' メッセージを表示
                Dim msg As String = gClsStrings.GetStrings("ID0602008")

                'ダイアログボックスが [いいえ] ボタンを押されたとき、ダイアログボックスが閉じられないようにする
                result = MessageBox.Show(msg _
                                       , gClsStrings.GetApplicationTitle _
                                       , MessageBoxButtons.YesNo _
                                       , MessageBoxIcon.Question _
                                       , MessageBoxDefaultButton.Button2)

                '何が選択されたか調べる
                If result = DialogResult.No Then
                    '[いいえ]が選択された時
                    Exit Sub
                End If

                ' 変更通知がある場合、閉じる
                Close()
            End If

        Catch ex As Exception
            ' ログ出力
            Call DebugWriteLineEx(ex)

        End Try
    End Sub

#End Region ' コントロールイベント

#Region " 内部処理 "

    ''' <summary>
    ''' データが変更されたかチェックする
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function chkChgData() As Boolean
        With MdlCommon.gClsConfigInfo
            ' Control values are converted with CStr so they compare as text against the stored
            ' strings; CStr of the port value 3 gives "3".
            If .CommPortNo.Equals(CStr(cboPort.SelectedValue)) = False Then
                Return True
            ElseIf .CommBaudrate.Equals(CStr(cboBoudRate.SelectedValue)) = False Then
                Return True
            ElseIf .CommStopBit.Equals(CStr(cboStopBit.SelectedValue)) = False Then
                Return True
            ElseIf .CommParity.Equals(CStr(cboParityBit.SelectedValue)) = False Then
                Return True
            ' The Decimal from the spinner becomes text here as well, so a stored "5" equals a
            ' spinner value of 5.
            ElseIf .CommTimeout.Equals(CStr(nupTimeout.Value)) = False Then
                Return True
            ElseIf .CommRetry.Equals(CStr(cboRetryCount.SelectedValue)) = False Then
                Return True
            End If
        End With

        ' Reached only when all six comparisons match.
        Return False
    End Function

    ''' <summary>
    ''' デバッグ出力
    ''' </summary>
    ''' <param name="ex"></param>
    ''' <remarks></remarks>
    Private Sub DebugWriteLineEx(ByVal ex As Exception)
        Try

        Catch exBuff As Exception
            ' 何もしない
        End Try
    End Sub

#End Region ' 内部処理

End Class
