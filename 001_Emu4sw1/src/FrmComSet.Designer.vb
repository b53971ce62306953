<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmComSet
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
        Me.lblPort = New System.Windows.Forms.Label
        Me.lblBaudRate = New System.Windows.Forms.Label
        Me.lblParityBit = New System.Windows.Forms.Label
        Me.lblStopBit = New System.Windows.Forms.Label
        Me.lblTimeout = New System.Windows.Forms.Label
        Me.lblRetryCount = New System.Windows.Forms.Label
        Me.cboPort = New System.Windows.Forms.ComboBox
        Me.cboBoudRate = New System.Windows.Forms.ComboBox
        Me.cboParityBit = New System.Windows.Forms.ComboBox
        Me.cboStopBit = New System.Windows.Forms.ComboBox
        Me.cboRetryCount = New System.Windows.Forms.ComboBox
        Me.btnSet = New System.Windows.Forms.Button
        Me.nupTimeout = New System.Windows.Forms.NumericUpDown
        Me.lblUnit = New System.Windows.Forms.Label
        Me.btnClose = New System.Windows.Forms.Button
        CType(Me.nupTimeout, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblPort
        '
        Me.lblPort.AutoSize = True
        Me.lblPort.Location = New System.Drawing.Point(21, 21)
        Me.lblPort.Name = "lblPort"
        Me.lblPort.Size = New System.Drawing.Size(28, 12)
        Me.lblPort.TabIndex = 0
        Me.lblPort.Tag = "ID0601003"
        Me.lblPort.Text = "Port:"
        '
        'lblBaudRate
        '
        Me.lblBaudRate.AutoSize = True
        Me.lblBaudRate.Location = New System.Drawing.Point(21, 48)
        Me.lblBaudRate.Name = "lblBaudRate"
        Me.lblBaudRate.Size = New System.Drawing.Size(57, 12)
        Me.lblBaudRate.TabIndex = 1
        Me.lblBaudRate.Tag = "ID0601004"
        Me.lblBaudRate.Text = "Boud rate:"
        '
        'lblParityBit
        '
        Me.lblParityBit.AutoSize = True
        Me.lblParityBit.Location = New System.Drawing.Point(21, 75)
        Me.lblParityBit.Name = "lblParityBit"
        Me.lblParityBit.Size = New System.Drawing.Size(54, 12)
        Me.lblParityBit.TabIndex = 2
        Me.lblParityBit.Tag = "ID0601005"
        Me.lblParityBit.Text = "Parity bit:"
        '
        'lblStopBit
        '
        Me.lblStopBit.AutoSize = True
        Me.lblStopBit.Location = New System.Drawing.Point(21, 102)
        Me.lblStopBit.Name = "lblStopBit"
        Me.lblStopBit.Size = New System.Drawing.Size(47, 12)
        Me.lblStopBit.TabIndex = 3
        Me.lblStopBit.Tag = "ID0601006"
        Me.lblStopBit.Text = "Stop bit:"
        '
        'lblTimeout
        '
        Me.lblTimeout.AutoSize = True
        Me.lblTimeout.Location = New System.Drawing.Point(21, 130)
        Me.lblTimeout.Name = "lblTimeout"
        Me.lblTimeout.Size = New System.Drawing.Size(48, 12)
        Me.lblTimeout.TabIndex = 4
        Me.lblTimeout.Tag = "ID0601007"
        Me.lblTimeout.Text = "Timeout:"
        '
        'lblRetryCount
        '
        Me.lblRetryCount.AutoSize = True
        Me.lblRetryCount.Location = New System.Drawing.Point(21, 156)
        Me.lblRetryCount.Name = "lblRetryCount"
        Me.lblRetryCount.Size = New System.Drawing.Size(67, 12)
        Me.lblRetryCount.TabIndex = 5
        Me.lblRetryCount.Tag = "ID0601008"
        Me.lblRetryCount.Text = "Retry count:"
        '
        'cboPort
        '
        Me.cboPort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPort.FormattingEnabled = True
        Me.cboPort.Location = New System.Drawing.Point(118, 18)
        Me.cboPort.Name = "cboPort"
        Me.cboPort.Size = New System.Drawing.Size(121, 20)
        Me.cboPort.TabIndex = 6
        '
        'cboBoudRate
        '
        Me.cboBoudRate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboBoudRate.FormattingEnabled = True
        Me.cboBoudRate.Location = New System.Drawing.Point(118, 45)
        Me.cboBoudRate.Name = "cboBoudRate"
        Me.cboBoudRate.Size = New System.Drawing.Size(121, 20)
        Me.cboBoudRate.TabIndex = 7
        '
        'cboParityBit
        '
        Me.cboParityBit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboParityBit.FormattingEnabled = True
        Me.cboParityBit.Location = New System.Drawing.Point(118, 72)
        Me.cboParityBit.Name = "cboParityBit"
        Me.cboParityBit.Size = New System.Drawing.Size(121, 20)
        Me.cboParityBit.TabIndex = 8
        '
        'cboStopBit
        '
        Me.cboStopBit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboStopBit.FormattingEnabled = True
        Me.cboStopBit.Location = New System.Drawing.Point(118, 99)
        Me.cboStopBit.Name = "cboStopBit"
        Me.cboStopBit.Size = New System.Drawing.Size(121, 20)
        Me.cboStopBit.TabIndex = 9
        '
        'cboRetryCount
        '
        Me.cboRetryCount.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRetryCount.FormattingEnabled = True
        Me.cboRetryCount.Location = New System.Drawing.Point(118, 153)
        Me.cboRetryCount.Name = "cboRetryCount"
        Me.cboRetryCount.Size = New System.Drawing.Size(121, 20)
        Me.cboRetryCount.TabIndex = 11
        '
        'btnSet
        '
        Me.btnSet.Location = New System.Drawing.Point(23, 197)
        Me.btnSet.Name = "btnSet"
        Me.btnSet.Size = New System.Drawing.Size(105, 31)
        Me.btnSet.TabIndex = 12
        Me.btnSet.Tag = "ID0601002"
        Me.btnSet.Text = "Set"
        Me.btnSet.UseVisualStyleBackColor = True
        '
        'nupTimeout
        '
        Me.nupTimeout.Location = New System.Drawing.Point(118, 128)
        Me.nupTimeout.Maximum = New Decimal(New Integer() {60, 0, 0, 0})
        Me.nupTimeout.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nupTimeout.Name = "nupTimeout"
        Me.nupTimeout.Size = New System.Drawing.Size(67, 19)
        Me.nupTimeout.TabIndex = 10
        Me.nupTimeout.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lblUnit
        '
        Me.lblUnit.AutoSize = True
        Me.lblUnit.Location = New System.Drawing.Point(191, 132)
        Me.lblUnit.Name = "lblUnit"
        Me.lblUnit.Size = New System.Drawing.Size(23, 12)
        Me.lblUnit.TabIndex = 14
        Me.lblUnit.Tag = "ID0601009"
        Me.lblUnit.Text = "sec"
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(134, 197)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(105, 31)
        Me.btnClose.TabIndex = 13
        Me.btnClose.Tag = "ID0001001"
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'FrmComSet
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(257, 240)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.lblUnit)
        Me.Controls.Add(Me.nupTimeout)
        Me.Controls.Add(Me.btnSet)
        Me.Controls.Add(Me.cboRetryCount)
        Me.Controls.Add(Me.cboStopBit)
        Me.Controls.Add(Me.cboParityBit)
        Me.Controls.Add(Me.cboBoudRate)
        Me.Controls.Add(Me.cboPort)
        Me.Controls.Add(Me.lblRetryCount)
        Me.Controls.Add(Me.lblTimeout)
        Me.Controls.Add(Me.lblStopBit)
        Me.Controls.Add(Me.lblParityBit)
        Me.Controls.Add(Me.lblBaudRate)
        Me.Controls.Add(Me.lblPort)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmComSet"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "ID0601001"
        Me.Text = "Communication settings"
        CType(Me.nupTimeout, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblPort As System.Windows.Forms.Label
    Friend WithEvents lblBaudRate As System.Windows.Forms.Label
    Friend WithEvents lblParityBit As System.Windows.Forms.Label
    Friend WithEvents lblStopBit As System.Windows.Forms.Label
    Friend WithEvents lblTimeout As System.Windows.Forms.Label
    Friend WithEvents lblRetryCount As System.Windows.Forms.Label
    Friend WithEvents cboPort As System.Windows.Forms.ComboBox
    Friend WithEvents cboBoudRate As System.Windows.Forms.ComboBox
    Friend WithEvents cboParityBit As System.Windows.Forms.ComboBox
    Friend WithEvents cboStopBit As System.Windows.Forms.ComboBox
    Friend WithEvents cboRetryCount As System.Windows.Forms.ComboBox
    Friend WithEvents btnSet As System.Windows.Forms.Button
    Friend WithEvents nupTimeout As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblUnit As System.Windows.Forms.Label
    Friend WithEvents btnClose As System.Windows.Forms.Button
End Class
