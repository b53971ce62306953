<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmMeasurePoint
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle13 As System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle12 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        DataGridViewCellStyle10 = New System.Windows.Forms.DataGridViewCellStyle
        DataGridViewCellStyle11 = New System.Windows.Forms.DataGridViewCellStyle
        DataGridViewCellStyle13 = New System.Windows.Forms.DataGridViewCellStyle
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMeasurePoint))
        Me.ExportCSVBtn = New System.Windows.Forms.Button
        Me.CloseBtn = New System.Windows.Forms.Button
        Me.RegisterBtn = New System.Windows.Forms.Button
        Me.MeasurePointDataGrid = New System.Windows.Forms.DataGridView
        Me.MeasurePointName = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.TerminalName = New System.Windows.Forms.DataGridViewComboBoxColumn
        Me.CircuitNum = New System.Windows.Forms.DataGridViewComboBoxColumn
        Me.MeasureItem = New System.Windows.Forms.DataGridViewComboBoxColumn
        Me.Unit = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Multiplier = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DecimalPlaces = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.MeasureType = New System.Windows.Forms.DataGridViewComboBoxColumn
        Me.MaxCountValue = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.RegisterAddress = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.RegistersNumber = New System.Windows.Forms.DataGridViewComboBoxColumn
        CType(Me.MeasurePointDataGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ExportCSVBtn
        '
        Me.ExportCSVBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ExportCSVBtn.Location = New System.Drawing.Point(13, 586)
        Me.ExportCSVBtn.Name = "ExportCSVBtn"
        Me.ExportCSVBtn.Size = New System.Drawing.Size(150, 23)
        Me.ExportCSVBtn.TabIndex = 0
        Me.ExportCSVBtn.Text = "Export to CSV"
        Me.ExportCSVBtn.UseVisualStyleBackColor = True
        '
        'CloseBtn
        '
        Me.CloseBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CloseBtn.Location = New System.Drawing.Point(844, 586)
        Me.CloseBtn.Name = "CloseBtn"
        Me.CloseBtn.Size = New System.Drawing.Size(153, 23)
        Me.CloseBtn.TabIndex = 1
        Me.CloseBtn.Text = "Close"
        Me.CloseBtn.UseVisualStyleBackColor = True
        '
        'RegisterBtn
        '
        Me.RegisterBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RegisterBtn.Location = New System.Drawing.Point(685, 586)
        Me.RegisterBtn.Name = "RegisterBtn"
        Me.RegisterBtn.Size = New System.Drawing.Size(153, 23)
        Me.RegisterBtn.TabIndex = 1
        Me.RegisterBtn.Text = "Register"
        Me.RegisterBtn.UseVisualStyleBackColor = True
        '
        'MeasurePointDataGrid
        '
        Me.MeasurePointDataGrid.AllowUserToAddRows = False
        Me.MeasurePointDataGrid.AllowUserToDeleteRows = False
        Me.MeasurePointDataGrid.AllowUserToResizeRows = False
        Me.MeasurePointDataGrid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.MeasurePointDataGrid.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.MeasurePointDataGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.MeasurePointDataGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.MeasurePointName, Me.TerminalName, Me.CircuitNum, Me.MeasureItem, Me.Unit, Me.Multiplier, Me.DecimalPlaces, Me.MeasureType, Me.MaxCountValue, Me.RegisterAddress, Me.RegistersNumber})
        Me.MeasurePointDataGrid.Location = New System.Drawing.Point(13, 12)
        Me.MeasurePointDataGrid.Name = "MeasurePointDataGrid"
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.MeasurePointDataGrid.RowHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.MeasurePointDataGrid.RowTemplate.DefaultCellStyle.BackColor = System.Drawing.SystemColors.Window
        Me.MeasurePointDataGrid.RowTemplate.DefaultCellStyle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MeasurePointDataGrid.RowTemplate.DefaultCellStyle.SelectionBackColor = System.Drawing.SystemColors.Highlight
        Me.MeasurePointDataGrid.RowTemplate.DefaultCellStyle.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        Me.MeasurePointDataGrid.RowTemplate.Height = 21
        Me.MeasurePointDataGrid.Size = New System.Drawing.Size(981, 565)
        Me.MeasurePointDataGrid.StandardTab = True
        Me.MeasurePointDataGrid.TabIndex = 3
        '
        'MeasurePointName
        '
        Me.MeasurePointName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        Me.MeasurePointName.DefaultCellStyle = DataGridViewCellStyle3
        Me.MeasurePointName.HeaderText = "Measure-point name"
        Me.MeasurePointName.MaxInputLength = 40
        Me.MeasurePointName.Name = "MeasurePointName"
        Me.MeasurePointName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.MeasurePointName.Width = 116
        '
        'TerminalName
        '
        Me.TerminalName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        Me.TerminalName.DefaultCellStyle = DataGridViewCellStyle4
        Me.TerminalName.DisplayStyleForCurrentCellOnly = True
        Me.TerminalName.HeaderText = "Terminal name"
        Me.TerminalName.MaxDropDownItems = 10
        Me.TerminalName.Name = "TerminalName"
        Me.TerminalName.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.TerminalName.Width = 86
        '
        'CircuitNum
        '
        Me.CircuitNum.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        Me.CircuitNum.DefaultCellStyle = DataGridViewCellStyle5
        Me.CircuitNum.DisplayStyleForCurrentCellOnly = True
        Me.CircuitNum.HeaderText = "CircuitNum"
        Me.CircuitNum.MaxDropDownItems = 10
        Me.CircuitNum.Name = "CircuitNum"
        Me.CircuitNum.Width = 32
        '
        'MeasureItem
        '
        Me.MeasureItem.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        Me.MeasureItem.DefaultCellStyle = DataGridViewCellStyle6
        Me.MeasureItem.DisplayStyleForCurrentCellOnly = True
        Me.MeasureItem.HeaderText = "Measure-item"
        Me.MeasureItem.MaxDropDownItems = 10
        Me.MeasureItem.Name = "MeasureItem"
        Me.MeasureItem.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.MeasureItem.Width = 82
        '
        'Unit
        '
        Me.Unit.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle7.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle7.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle7.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle7.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        Me.Unit.DefaultCellStyle = DataGridViewCellStyle7
        Me.Unit.HeaderText = "Unit"
        Me.Unit.MaxInputLength = 10
        Me.Unit.Name = "Unit"
        Me.Unit.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Unit.Width = 32
        '
        'Multiplier
        '
        Me.Multiplier.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle8.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle8.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle8.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle8.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        Me.Multiplier.DefaultCellStyle = DataGridViewCellStyle8
        Me.Multiplier.HeaderText = "Multiplier"
        Me.Multiplier.MaxInputLength = 9
        Me.Multiplier.Name = "Multiplier"
        Me.Multiplier.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Multiplier.Width = 58
        '
        'DecimalPlaces
        '
        Me.DecimalPlaces.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle9.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle9.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle9.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle9.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        Me.DecimalPlaces.DefaultCellStyle = DataGridViewCellStyle9
        Me.DecimalPlaces.HeaderText = "Number of decimal places"
        Me.DecimalPlaces.MaxInputLength = 2
        Me.DecimalPlaces.Name = "DecimalPlaces"
        Me.DecimalPlaces.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DecimalPlaces.Width = 144
        '
        'MeasureType
        '
        Me.MeasureType.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle12.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle12.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle12.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle12.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        Me.MeasureType.DefaultCellStyle = DataGridViewCellStyle12
        Me.MeasureType.DisplayStyleForCurrentCellOnly = True
        Me.MeasureType.HeaderText = "Measure-type"
        Me.MeasureType.MaxDropDownItems = 10
        Me.MeasureType.Name = "MeasureType"
        Me.MeasureType.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.MeasureType.Width = 82
        '
        'MaxCountValue
        '
        Me.MaxCountValue.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle10.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle10.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle10.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle10.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        Me.MaxCountValue.DefaultCellStyle = DataGridViewCellStyle10
        Me.MaxCountValue.HeaderText = "Max count value"
        Me.MaxCountValue.MaxInputLength = 10
        Me.MaxCountValue.Name = "MaxCountValue"
        Me.MaxCountValue.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.MaxCountValue.Width = 95
        '
        'RegisterAddress
        '
        Me.RegisterAddress.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle11.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle11.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle11.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle11.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        Me.RegisterAddress.DefaultCellStyle = DataGridViewCellStyle11
        Me.RegisterAddress.HeaderText = "Register address"
        Me.RegisterAddress.MaxInputLength = 5
        Me.RegisterAddress.Name = "RegisterAddress"
        Me.RegisterAddress.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.RegisterAddress.Width = 98
        '
        'RegistersNumber
        '
        Me.RegistersNumber.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle13.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle13.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle13.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle13.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        Me.RegistersNumber.DefaultCellStyle = DataGridViewCellStyle13
        Me.RegistersNumber.DisplayStyleForCurrentCellOnly = True
        Me.RegistersNumber.HeaderText = "Number of registers"
        Me.RegistersNumber.MaxDropDownItems = 10
        Me.RegistersNumber.Name = "RegistersNumber"
        Me.RegistersNumber.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.RegistersNumber.Width = 113
        '
        'FrmMeasurePoint
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1008, 616)
        Me.Controls.Add(Me.MeasurePointDataGrid)
        Me.Controls.Add(Me.RegisterBtn)
        Me.Controls.Add(Me.CloseBtn)
        Me.Controls.Add(Me.ExportCSVBtn)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(500, 200)
        Me.Name = "FrmMeasurePoint"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Measure point registration"
        CType(Me.MeasurePointDataGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ExportCSVBtn As System.Windows.Forms.Button
    Friend WithEvents CloseBtn As System.Windows.Forms.Button
    Friend WithEvents RegisterBtn As System.Windows.Forms.Button
    Friend WithEvents MeasurePointDataGrid As System.Windows.Forms.DataGridView
    Friend WithEvents MeasurePointName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TerminalName As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents CircuitNum As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents MeasureItem As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents Unit As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Multiplier As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DecimalPlaces As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents MeasureType As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents MaxCountValue As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents RegisterAddress As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents RegistersNumber As System.Windows.Forms.DataGridViewComboBoxColumn
End Class
