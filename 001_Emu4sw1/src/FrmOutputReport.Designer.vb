<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmOutputReport
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmOutputReport))
        Me.GroupBox2_1 = New System.Windows.Forms.GroupBox
        Me.RB_Monthly = New System.Windows.Forms.RadioButton
        Me.RB_Daily = New System.Windows.Forms.RadioButton
        Me.RB_Detailed = New System.Windows.Forms.RadioButton
        Me.GroupBox3_2 = New System.Windows.Forms.GroupBox
        Me.ComboBox_SpanUnit = New System.Windows.Forms.ComboBox
        Me.NumericUpDown_Span = New System.Windows.Forms.NumericUpDown
        Me.DateTimePicker_Time = New System.Windows.Forms.DateTimePicker
        Me.DateTimePicker_Date = New System.Windows.Forms.DateTimePicker
        Me.Label16 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.ListBox_Style = New System.Windows.Forms.ListBox
        Me.Button3 = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        Me.GroupBox2_1.SuspendLayout()
        Me.GroupBox3_2.SuspendLayout()
        CType(Me.NumericUpDown_Span, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox2_1
        '
        Me.GroupBox2_1.Controls.Add(Me.RB_Monthly)
        Me.GroupBox2_1.Controls.Add(Me.RB_Daily)
        Me.GroupBox2_1.Controls.Add(Me.RB_Detailed)
        Me.GroupBox2_1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox2_1.Name = "GroupBox2_1"
        Me.GroupBox2_1.Size = New System.Drawing.Size(450, 40)
        Me.GroupBox2_1.TabIndex = 11
        Me.GroupBox2_1.TabStop = False
        Me.GroupBox2_1.Tag = "ID1101003"
        Me.GroupBox2_1.Text = "Type"
        '
        'RB_Monthly
        '
        Me.RB_Monthly.Location = New System.Drawing.Point(48, 18)
        Me.RB_Monthly.Name = "RB_Monthly"
        Me.RB_Monthly.Size = New System.Drawing.Size(128, 16)
        Me.RB_Monthly.TabIndex = 1
        Me.RB_Monthly.Tag = "ID1101004"
        Me.RB_Monthly.Text = "Monthly"
        Me.RB_Monthly.UseVisualStyleBackColor = True
        '
        'RB_Daily
        '
        Me.RB_Daily.Location = New System.Drawing.Point(182, 18)
        Me.RB_Daily.Name = "RB_Daily"
        Me.RB_Daily.Size = New System.Drawing.Size(128, 16)
        Me.RB_Daily.TabIndex = 2
        Me.RB_Daily.TabStop = True
        Me.RB_Daily.Tag = "ID1101005"
        Me.RB_Daily.Text = "Daily"
        Me.RB_Daily.UseVisualStyleBackColor = True
        '
        'RB_Detailed
        '
        Me.RB_Detailed.Location = New System.Drawing.Point(316, 18)
        Me.RB_Detailed.Name = "RB_Detailed"
        Me.RB_Detailed.Size = New System.Drawing.Size(128, 16)
        Me.RB_Detailed.TabIndex = 3
        Me.RB_Detailed.TabStop = True
        Me.RB_Detailed.Tag = "ID1101006"
        Me.RB_Detailed.Text = "Detail"
        Me.RB_Detailed.UseVisualStyleBackColor = True
        '
        'GroupBox3_2
        '
        Me.GroupBox3_2.Controls.Add(Me.ComboBox_SpanUnit)
        Me.GroupBox3_2.Controls.Add(Me.NumericUpDown_Span)
        Me.GroupBox3_2.Controls.Add(Me.DateTimePicker_Time)
        Me.GroupBox3_2.Controls.Add(Me.DateTimePicker_Date)
        Me.GroupBox3_2.Controls.Add(Me.Label16)
        Me.GroupBox3_2.Controls.Add(Me.Label1)
        Me.GroupBox3_2.Controls.Add(Me.Label5)
        Me.GroupBox3_2.Location = New System.Drawing.Point(12, 58)
        Me.GroupBox3_2.Name = "GroupBox3_2"
        Me.GroupBox3_2.Size = New System.Drawing.Size(450, 94)
        Me.GroupBox3_2.TabIndex = 14
        Me.GroupBox3_2.TabStop = False
        Me.GroupBox3_2.Tag = "ID1101007"
        Me.GroupBox3_2.Text = "スパン"
        '
        'ComboBox_SpanUnit
        '
        Me.ComboBox_SpanUnit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox_SpanUnit.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ComboBox_SpanUnit.FormattingEnabled = True
        Me.ComboBox_SpanUnit.Location = New System.Drawing.Point(182, 68)
        Me.ComboBox_SpanUnit.Name = "ComboBox_SpanUnit"
        Me.ComboBox_SpanUnit.Size = New System.Drawing.Size(86, 20)
        Me.ComboBox_SpanUnit.TabIndex = 7
        '
        'NumericUpDown_Span
        '
        Me.NumericUpDown_Span.Enabled = False
        Me.NumericUpDown_Span.Location = New System.Drawing.Point(112, 69)
        Me.NumericUpDown_Span.Maximum = New Decimal(New Integer() {24, 0, 0, 0})
        Me.NumericUpDown_Span.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDown_Span.Name = "NumericUpDown_Span"
        Me.NumericUpDown_Span.Size = New System.Drawing.Size(64, 19)
        Me.NumericUpDown_Span.TabIndex = 6
        Me.NumericUpDown_Span.Value = New Decimal(New Integer() {12, 0, 0, 0})
        '
        'DateTimePicker_Time
        '
        Me.DateTimePicker_Time.CustomFormat = ""
        Me.DateTimePicker_Time.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.DateTimePicker_Time.Location = New System.Drawing.Point(112, 43)
        Me.DateTimePicker_Time.Name = "DateTimePicker_Time"
        Me.DateTimePicker_Time.ShowUpDown = True
        Me.DateTimePicker_Time.Size = New System.Drawing.Size(91, 19)
        Me.DateTimePicker_Time.TabIndex = 5
        '
        'DateTimePicker_Date
        '
        Me.DateTimePicker_Date.CustomFormat = ""
        Me.DateTimePicker_Date.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DateTimePicker_Date.Location = New System.Drawing.Point(112, 18)
        Me.DateTimePicker_Date.Name = "DateTimePicker_Date"
        Me.DateTimePicker_Date.Size = New System.Drawing.Size(200, 19)
        Me.DateTimePicker_Date.TabIndex = 4
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(6, 69)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(100, 19)
        Me.Label16.TabIndex = 0
        Me.Label16.Tag = "ID1101010"
        Me.Label16.Text = "span"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(6, 43)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(100, 19)
        Me.Label1.TabIndex = 0
        Me.Label1.Tag = "ID1101009"
        Me.Label1.Text = "Stime"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(6, 19)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(100, 19)
        Me.Label5.TabIndex = 0
        Me.Label5.Tag = "ID1101008"
        Me.Label5.Text = "Sdate"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.GroupBox1.Controls.Add(Me.ListBox_Style)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 158)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(450, 76)
        Me.GroupBox1.TabIndex = 15
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Tag = "ID1101011"
        Me.GroupBox1.Text = "style"
        '
        'ListBox_Style
        '
        Me.ListBox_Style.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListBox_Style.FormattingEnabled = True
        Me.ListBox_Style.ItemHeight = 12
        Me.ListBox_Style.Items.AddRange(New Object() {"DailyReportStyle1.xls", "<No style>"})
        Me.ListBox_Style.Location = New System.Drawing.Point(6, 18)
        Me.ListBox_Style.Name = "ListBox_Style"
        Me.ListBox_Style.Size = New System.Drawing.Size(438, 52)
        Me.ListBox_Style.TabIndex = 8
        '
        'Button3
        '
        Me.Button3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button3.Location = New System.Drawing.Point(362, 240)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(100, 23)
        Me.Button3.TabIndex = 11
        Me.Button3.Tag = "ID0001001"
        Me.Button3.Text = "Closed"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button2.Location = New System.Drawing.Point(256, 240)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(100, 23)
        Me.Button2.TabIndex = 10
        Me.Button2.Tag = "ID1101002"
        Me.Button2.Text = "Createｄ"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'FrmOutputReport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(474, 275)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GroupBox3_2)
        Me.Controls.Add(Me.GroupBox2_1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmOutputReport"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "ID1101001"
        Me.Text = "Report"
        Me.GroupBox2_1.ResumeLayout(False)
        Me.GroupBox3_2.ResumeLayout(False)
        CType(Me.NumericUpDown_Span, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox2_1 As System.Windows.Forms.GroupBox
    Friend WithEvents RB_Detailed As System.Windows.Forms.RadioButton
    Friend WithEvents RB_Daily As System.Windows.Forms.RadioButton
    Friend WithEvents RB_Monthly As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox3_2 As System.Windows.Forms.GroupBox
    Friend WithEvents DateTimePicker_Time As System.Windows.Forms.DateTimePicker
    Friend WithEvents DateTimePicker_Date As System.Windows.Forms.DateTimePicker
    Friend WithEvents NumericUpDown_Span As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents ListBox_Style As System.Windows.Forms.ListBox
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents ComboBox_SpanUnit As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label

End Class
