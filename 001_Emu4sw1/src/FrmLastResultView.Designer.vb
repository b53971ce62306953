<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmLastResultView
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

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmLastResultView))
        Me.lblLastExecTime = New System.Windows.Forms.Label
        Me.txtLastExecTime = New System.Windows.Forms.TextBox
        Me.btnReflesh = New System.Windows.Forms.Button
        Me.dgdvLastResult = New System.Windows.Forms.DataGridView
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.btnClose = New System.Windows.Forms.Button
        CType(Me.dgdvLastResult, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblLastExecTime
        '
        Me.lblLastExecTime.Location = New System.Drawing.Point(10, 14)
        Me.lblLastExecTime.Name = "lblLastExecTime"
        Me.lblLastExecTime.Size = New System.Drawing.Size(110, 12)
        Me.lblLastExecTime.TabIndex = 0
        Me.lblLastExecTime.Tag = "ID1201002"
        Me.lblLastExecTime.Text = "Last execution time"
        '
        'txtLastExecTime
        '
        Me.txtLastExecTime.BackColor = System.Drawing.SystemColors.Window
        Me.txtLastExecTime.Location = New System.Drawing.Point(132, 11)
        Me.txtLastExecTime.Name = "txtLastExecTime"
        Me.txtLastExecTime.ReadOnly = True
        Me.txtLastExecTime.Size = New System.Drawing.Size(367, 19)
        Me.txtLastExecTime.TabIndex = 2
        Me.txtLastExecTime.Text = "WWWWWWWWWWWWWWWWWWWWWWWWWWWWWWWWWWWWWWWW"
        '
        'btnReflesh
        '
        Me.btnReflesh.Location = New System.Drawing.Point(510, 11)
        Me.btnReflesh.Name = "btnReflesh"
        Me.btnReflesh.Size = New System.Drawing.Size(100, 19)
        Me.btnReflesh.TabIndex = 3
        Me.btnReflesh.Tag = "ID1201003"
        Me.btnReflesh.Text = "Reflesh"
        Me.btnReflesh.UseVisualStyleBackColor = True
        '
        'dgdvLastResult
        '
        Me.dgdvLastResult.AllowUserToAddRows = False
        Me.dgdvLastResult.AllowUserToDeleteRows = False
        Me.dgdvLastResult.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgdvLastResult.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgdvLastResult.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column1, Me.Column2, Me.Column3})
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle3.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgdvLastResult.DefaultCellStyle = DataGridViewCellStyle3
        Me.dgdvLastResult.Location = New System.Drawing.Point(13, 36)
        Me.dgdvLastResult.Name = "dgdvLastResult"
        Me.dgdvLastResult.ReadOnly = True
        Me.dgdvLastResult.RowHeadersVisible = False
        Me.dgdvLastResult.RowTemplate.Height = 21
        Me.dgdvLastResult.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgdvLastResult.Size = New System.Drawing.Size(843, 547)
        Me.dgdvLastResult.StandardTab = True
        Me.dgdvLastResult.TabIndex = 4
        '
        'Column1
        '
        Me.Column1.HeaderText = "計測点名"
        Me.Column1.Name = "Column1"
        Me.Column1.ReadOnly = True
        '
        'Column2
        '
        Me.Column2.HeaderText = "端末名"
        Me.Column2.Name = "Column2"
        Me.Column2.ReadOnly = True
        '
        'Column3
        '
        Me.Column3.HeaderText = "結果"
        Me.Column3.Name = "Column3"
        Me.Column3.ReadOnly = True
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.Location = New System.Drawing.Point(757, 589)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(99, 28)
        Me.btnClose.TabIndex = 5
        Me.btnClose.Tag = "ID0001001"
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'FrmLastResultView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(885, 626)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.dgdvLastResult)
        Me.Controls.Add(Me.btnReflesh)
        Me.Controls.Add(Me.txtLastExecTime)
        Me.Controls.Add(Me.lblLastExecTime)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(633, 108)
        Me.Name = "FrmLastResultView"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "ID1201001"
        Me.Text = "Last excecution time"
        CType(Me.dgdvLastResult, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblLastExecTime As System.Windows.Forms.Label
    Friend WithEvents txtLastExecTime As System.Windows.Forms.TextBox
    Friend WithEvents btnReflesh As System.Windows.Forms.Button
    Friend WithEvents dgdvLastResult As System.Windows.Forms.DataGridView
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column3 As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
