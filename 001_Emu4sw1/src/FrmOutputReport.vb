''' <summary>
''' Lets the user choose a monthly, daily or detailed report, a start date and hour, a span, and a
''' template workbook, then opens FrmMakeReport modally with those choices. The Load handler records
''' the current time, derives two time display formats and checks the monthly radio button. Each
''' radio button change calls SetFormControl, which refills the span unit combo and the template
''' list from a folder for that report type and stores the folder in mFolderPath for the create
''' button. CS_NOCLOSE is added to the window class so that the caption's close box is disabled and
''' the form closes only through the close button.
''' </summary>
Public Class FrmOutputReport

#Region "定数"
    ''' <summary>
    ''' Used both as the fixed span of 1 and as the span maximum when the first unit item is
    ''' selected.
    ''' </summary>
    Private Const C_SPANUNITMAX_DAY As Integer = 1
    ''' <summary>
    ''' Span maximum when the second unit item (time) is selected in detailed mode.
    ''' </summary>
    Private Const C_SPANUNITMAX_TIME As Integer = 24
    ''' <summary>
    ''' Combo index that ComboBoxSpanUnit_SelectedValueChanged treats as the one-unit case; in
    ''' monthly and daily mode it is the only item.
    ''' </summary>
    Private Const C_SPANUNITINDEX_DEFAULT As Integer = 0

    ''' <summary>
    ''' コンボボックスのスパン単位リストボックスのインデックス最小値<br/>
    ''' 0:スパン単位を表す関連番号である
    ''' </summary>
    Private Const C_SPANUNITINDEX_MONTH As Integer = 0
    Private Const C_SPANUNITINDEX_DAY As Integer = 0
    Private Const C_SPANUNITINDEX_DETAIL_DAY As Integer = 0
    ''' <summary>
    ''' Second unit item, which exists only in detailed mode and maps to span type 2 in
    ''' ButtonCreate_Click.
    ''' </summary>
    Private Const C_SPANUNITINDEX_DETAIL_TIME As Integer = 1

    ''' <summary>
    ''' リストボックスのスタイル最小値<br/>
    ''' 0:Liststyleプロパティのインデックス番号を表す関連番号である
    ''' </summary>
    Private Const C_STYLEINDEX_DEFAULT As Integer = 0
#End Region

    ''' <summary>
    ''' Captured once at Load; every mode switch rebuilds both pickers from it, so a switch replaces
    ''' any date or time the user entered.
    ''' </summary>
    Private mBaseDate As Date
    ''' <summary>
    ''' Template folder of the current mode, overwritten on each SetFormControl call and passed
    ''' unchanged to FrmMakeReport.
    ''' </summary>
    Private mFolderPath As String
    Private customShortTime As String = String.Empty
    ''' <summary>
    ''' The short time pattern with "mm" replaced by "00", so "H:mm" becomes "H:00" and the picker
    ''' shows a fixed 00 for minutes; a pattern without "mm" is kept as it is.
    ''' </summary>
    Private customShortTimeWithoutMin As String = String.Empty

    Public Sub New()
        InitializeComponent()
        ' Load is wired here rather than with a Handles clause, so FrmOutputReport_Load runs once
        ' per Load event after the designer controls exist.
        AddHandler Me.Load, AddressOf FrmOutputReport_Load
    End Sub

    Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
        <Security.Permissions.SecurityPermission(Security.Permissions.SecurityAction.Demand, UnmanagedCode:=True)> _
        Get
            Dim cp As System.Windows.Forms.CreateParams = MyBase.CreateParams
            ' Sets CS_NOCLOSE, which greys out the window's close box and the system menu Close
            ' item.
            cp.ClassStyle = cp.ClassStyle Or &H200 'CS_NOCLOSE
            Return cp
        End Get
    End Property

#Region "コントロールの設定"
    ''' <summary>
    ''' フォームの初期化
    ''' </summary>
    Private Sub SetFormControl()
        ' Any exception while filling the controls is caught and ignored, so the form keeps
        ' whatever was filled before the failure.
        Try
            ' GetFiles with "*.xls" also matches longer extensions such as ".xlsx", so each name
            ' is checked again against this exact lowercased extension.
            Dim _extension As String = ".xls"

            '月報
            If RB_Monthly.Checked Then
                ' Minutes and seconds are dropped: a base time of 14:37:12 gives 14:00:00.
                Dim _sDateTime As New DateTime(mBaseDate.Year, mBaseDate.Month, mBaseDate.Day, mBaseDate.Hour, 0, 0)
                DateTimePicker_Date.Value = _sDateTime
                ' The format is set before the value so that the hour-only display is in effect
                ' when the value appears.
                DateTimePicker_Time.CustomFormat = customShortTimeWithoutMin
                DateTimePicker_Time.Value = _sDateTime

                NumericUpDown_Span.Value = C_SPANUNITMAX_DAY
                ' Monthly reports always cover one unit, so the span is locked at 1.
                NumericUpDown_Span.Enabled = False

                ComboBox_SpanUnit.Items.Clear()
                ComboBox_SpanUnit.Items.Add(gClsStrings.GetStrings("ID1102001"))
                ComboBox_SpanUnit.Text = ComboBox_SpanUnit.GetItemText(ComboBox_SpanUnit.Items(C_SPANUNITINDEX_MONTH))
                ComboBox_SpanUnit.Enabled = False

                ListBox_Style.Items.Clear()

                mFolderPath = ""
                ' The path is built from the executable's folder, for example
                ' <exe dir>\Language\<LCID>\MasterData\Monthly. The same path goes to
                ' FrmMakeReport, so it must stay the folder the list was read from.
                mFolderPath = System.IO.Path.Combine(My.Application.Info.DirectoryPath, "Language")
                mFolderPath = System.IO.Path.Combine(mFolderPath, gClsLanguage.GetLCID)
                mFolderPath = System.IO.Path.Combine(mFolderPath, "MasterData")
                mFolderPath = System.IO.Path.Combine(mFolderPath, "Monthly")
                If System.IO.Directory.Exists(mFolderPath) Then
                    ' Only the top level of the folder is searched; subfolders are ignored.
                    Dim _fileList As String() = System.IO.Directory.GetFiles(mFolderPath, "*.xls", System.IO.SearchOption.TopDirectoryOnly)
                    For i As Integer = 0 To _fileList.Length - 1
                        If _extension.Equals(System.IO.Path.GetExtension(_fileList(i)).ToLower) Then
                            ListBox_Style.Items.Add(System.IO.Path.GetFileName(_fileList(i)))
                        End If
                    Next
                End If
                ' This entry is always added last, and ButtonCreate_Click treats the last index as
                ' "no template" and passes Nothing. A real file cannot take its place because
                ' angle brackets are not allowed in Windows file names.
                ListBox_Style.Items.Add("<" & gClsStrings.GetStrings("ID1102004") & ">")
                ' Selects the first template if there is one; otherwise it selects the no-template
                ' entry.
                ListBox_Style.SelectedIndex = C_STYLEINDEX_DEFAULT

            ElseIf RB_Daily.Checked Then
                '日報
                Dim _sDateTime As New DateTime(mBaseDate.Year, mBaseDate.Month, mBaseDate.Day, mBaseDate.Hour, 0, 0)
                DateTimePicker_Date.Value = _sDateTime
                DateTimePicker_Time.CustomFormat = customShortTimeWithoutMin
                DateTimePicker_Time.Value = _sDateTime

                NumericUpDown_Span.Value = C_SPANUNITMAX_DAY
                NumericUpDown_Span.Enabled = False

                ComboBox_SpanUnit.Items.Clear()
                ComboBox_SpanUnit.Items.Add(gClsStrings.GetStrings("ID1102002"))
                ComboBox_SpanUnit.Text = ComboBox_SpanUnit.GetItemText(ComboBox_SpanUnit.Items(C_SPANUNITINDEX_DAY))
                ComboBox_SpanUnit.Enabled = False

                ListBox_Style.Items.Clear()

                mFolderPath = ""
                mFolderPath = System.IO.Path.Combine(My.Application.Info.DirectoryPath, "Language")
                mFolderPath = System.IO.Path.Combine(mFolderPath, gClsLanguage.GetLCID)
                mFolderPath = System.IO.Path.Combine(mFolderPath, "MasterData")
                ' Same steps as the monthly branch, but with the day unit label and the Daily
                ' template folder.
                mFolderPath = System.IO.Path.Combine(mFolderPath, "Daily")
                If System.IO.Directory.Exists(mFolderPath) Then
                    Dim _fileList As String() = System.IO.Directory.GetFiles(mFolderPath, "*.xls", System.IO.SearchOption.TopDirectoryOnly)
                    For i As Integer = 0 To _fileList.Length - 1
                        If _extension.Equals(System.IO.Path.GetExtension(_fileList(i)).ToLower) Then
                            ListBox_Style.Items.Add(System.IO.Path.GetFileName(_fileList(i)))
                        End If
                    Next
                End If
                ListBox_Style.Items.Add("<" & gClsStrings.GetStrings("ID1102004") & ">")
                ListBox_Style.SelectedIndex = C_STYLEINDEX_DEFAULT

            ElseIf RB_Detailed.Checked Then
                '詳細
                Dim _sDateTime As New DateTime(mBaseDate.Year, mBaseDate.Month, mBaseDate.Day, mBaseDate.Hour, mBaseDate.Minute, 0)
                ' Detailed mode keeps minutes: 14:37:12 becomes 14:37:00, shown with the full
                ' short time pattern.
                DateTimePicker_Date.Value = _sDateTime
                DateTimePicker_Time.CustomFormat = customShortTime
                DateTimePicker_Time.Value = _sDateTime

                NumericUpDown_Span.Value = C_SPANUNITMAX_DAY
                ' Only detailed mode lets the user change the span and unit.
                NumericUpDown_Span.Enabled = True

                ComboBox_SpanUnit.Items.Clear()
                ComboBox_SpanUnit.Items.Add(gClsStrings.GetStrings("ID1102002"))
                ' Index 0 is days (maximum 1) and index 1 is hours (maximum 24), as applied in
                ' ComboBoxSpanUnit_SelectedValueChanged.
                ComboBox_SpanUnit.Items.Add(gClsStrings.GetStrings("ID1102003"))
                ComboBox_SpanUnit.Text = ComboBox_SpanUnit.GetItemText(ComboBox_SpanUnit.Items(C_SPANUNITINDEX_DETAIL_DAY))
                ComboBox_SpanUnit.Enabled = True

                ListBox_Style.Items.Clear()

                mFolderPath = ""
                mFolderPath = System.IO.Path.Combine(My.Application.Info.DirectoryPath, "Language")
                mFolderPath = System.IO.Path.Combine(mFolderPath, gClsLanguage.GetLCID)
                mFolderPath = System.IO.Path.Combine(mFolderPath, "MasterData")
                ' Same listing steps as the other modes, using the Detailed template folder.
                mFolderPath = System.IO.Path.Combine(mFolderPath, "Detailed")
                If System.IO.Directory.Exists(mFolderPath) Then
                    Dim _fileList As String() = System.IO.Directory.GetFiles(mFolderPath, "*.xls", System.IO.SearchOption.TopDirectoryOnly)
                    For i As Integer = 0 To _fileList.Length - 1
                        If _extension.Equals(System.IO.Path.GetExtension(_fileList(i)).ToLower) Then
                            ListBox_Style.Items.Add(System.IO.Path.GetFileName(_fileList(i)))
                        End If
                    Next
                End If
                ListBox_Style.Items.Add("<" & gClsStrings.GetStrings("ID1102004") & ">")
                ListBox_Style.SelectedIndex = C_STYLEINDEX_DEFAULT
            End If

        Catch ex As Exception
        Finally
        End Try
    End Sub

#End Region

#Region "イベント"
    ''' <summary>
    ''' フォームロードイベント
    ''' </summary>
    ''' <param name="sender">イベントを受信するオブジェクト</param>
    ''' <param name="e">LoadイベントのEventArgs</param>
    Private Sub FrmOutputReport_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            gClsStrings.SetTranslationForm(Me)
            mBaseDate = Now
            customShortTime = Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortTimePattern
            ' Computed once here and reused by every SetFormControl call.
            customShortTimeWithoutMin = customShortTime.Replace("mm", "00")
            ' Setting Checked raises CheckedChanged, but only if the button was not already
            ' checked, and that event runs SetFormControl to fill the controls the first time.
            RB_Monthly.Checked = True
        Catch ex As Exception
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' 月報・日報・詳細の選択イベント(月報)
    ''' </summary>
    ''' <param name="sender">イベントを受信するオブジェクト</param>
    ''' <param name="e">CheckedChangedイベントのEventArgs</param>
    Private Sub RadioButtonMonthly_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RB_Monthly.CheckedChanged
        ' CheckedChanged fires for the button being unchecked as well as the one being checked, so
        ' one mode switch runs SetFormControl twice; the result depends only on which button is
        ' checked.
        SetFormControl()
    End Sub

    ''' <summary>
    ''' 月報・日報・詳細の選択イベント(日報)
    ''' </summary>
    ''' <param name="sender">イベントを受信するオブジェクト</param>
    ''' <param name="e">CheckedChangedイベントのEventArgs</param>
    Private Sub RadioButtonDaily_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RB_Daily.CheckedChanged
        SetFormControl()
    End Sub

    ''' <summary>
    ''' 月報・日報・詳細の選択イベント(詳細)
    ''' </summary>
    ''' <param name="sender">イベントを受信するオブジェクト</param>
    ''' <param name="e">CheckedChangedイベントのEventArgs</param>
    Private Sub RadioButtonDetailed_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RB_Detailed.CheckedChanged
        SetFormControl()
    End Sub

    ''' <summary>
    ''' スパン選択イベント
    ''' </summary>
    ''' <param name="sender">イベントを受信するオブジェクト</param>
    ''' <param name="e">SelectedValueChangedイベントのEventArgs</param>
    Private Sub ComboBoxSpanUnit_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox_SpanUnit.SelectedValueChanged
        Try
            With ComboBox_SpanUnit
                ' Example: in detailed mode, choosing the hour unit allows spans of 1 to 24;
                ' switching back to the day unit sets the maximum to 1, and NumericUpDown lowers a
                ' larger current value to 1.
                If .SelectedIndex = C_SPANUNITINDEX_DEFAULT Then
                    NumericUpDown_Span.Maximum = C_SPANUNITMAX_DAY
                Else
                    NumericUpDown_Span.Maximum = C_SPANUNITMAX_TIME
                End If
            End With
        Catch ex As Exception
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' 作成イベント
    ''' </summary>
    ''' <param name="sender">イベントを受信するオブジェクト</param>
    ''' <param name="e">ClickイベントのEventArgs</param>
    Private Sub ButtonCreate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Try
            Dim _type As Integer
            Dim _spanType As Integer
            ' Type 0/1/2 is monthly/daily/detailed. Span type 0 is month, 1 is day and 2 is hour,
            ' so detailed mode gives (2,1) for the day unit and (2,2) for the hour unit.
            If RB_Monthly.Checked Then
                _type = 0
                _spanType = 0
            ElseIf RB_Daily.Checked Then
                _type = 1
                _spanType = 1
            Else
                _type = 2
                If ComboBox_SpanUnit.SelectedIndex = 0 Then
                    _spanType = 1
                Else
                    _spanType = 2
                End If
            End If

            Dim _fileName As String
            ' The last list item is the no-template entry added by SetFormControl, so it becomes a
            ' Nothing file name.
            If ListBox_Style.SelectedIndex = ListBox_Style.Items.Count - 1 Then
                _fileName = Nothing
            Else
                _fileName = ListBox_Style.SelectedItem.ToString
            End If

            'マクロの実行
            Dim _frmMakeReport As New FrmMakeReport(_type, _
                                                    DateTimePicker_Date.Value, _
                                                    DateTimePicker_Time.Value, _
                                                    NumericUpDown_Span.Value, _
                                                    _spanType, _
                                                    mFolderPath, _
                                                    _fileName)

            'レポート作成中は閉じる、作成ボタンの非アクティブ化をする
            Me.Enabled = False
            ' Blocks until the report form closes, and the disabled owner keeps the user from
            ' starting another report meanwhile.
            _frmMakeReport.ShowDialog()
            ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here.
            _frmMakeReport.Dispose()
            Me.Enabled = True
        Catch ex As Exception
            ' Any failure while building or showing the report form is shown to the user with this
            ' form's caption.
            System.Windows.Forms.MessageBox.Show(ex.Message, Me.Text, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        Finally
            ' Runs even after an exception, so the form never stays disabled.
            Me.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' 終了イベント
    ''' </summary>
    ''' <param name="sender">イベントを受信するオブジェクト</param>
    ''' <param name="e">ClickイベントのEventArgs</param>
    Private Sub ButtonClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' With CS_NOCLOSE set, this button is the form's only close path.
        Me.Close()
    End Sub

    ''' <summary>
    ''' 詳細レポートの分で表示されないバグ対応用イベント
    ''' </summary>
    ''' <param name="sender">イベントを受信するオブジェクト</param>
    ''' <param name="e">ValueChangedイベントのEventArgs</param>
    Private Sub DateTimePicker_Time_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DateTimePicker_Time.ValueChanged
        Try
            ' The sender is DateTimePicker_Time itself, the only control wired to this handler.
            Dim _d As System.Windows.Forms.DateTimePicker = CType(sender, System.Windows.Forms.DateTimePicker)

            If RB_Detailed.Checked Then
                ' Seconds are cleared in detailed mode; other modes also clear minutes, so
                ' 09:45:30 becomes 09:00:00. The assignment raises ValueChanged again, but the
                ' second pass computes the same value, so no further event follows.
                _d.Value = New Date(_d.Value.Year, _d.Value.Month, _d.Value.Day, _d.Value.Hour, _d.Value.Minute, 0)
            Else
                _d.Value = New Date(_d.Value.Year, _d.Value.Month, _d.Value.Day, _d.Value.Hour, 0, 0)
            End If

            DateTimePicker_Time.Value = _d.Value

        Catch ex As Exception
        Finally
        End Try
    End Sub
#End Region

End Class
