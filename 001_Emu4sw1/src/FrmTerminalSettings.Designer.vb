<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmTerminalSettings
    Inherits System.Windows.Forms.Form

    'Form をオーバーライドしてコンポーネントの一覧をクリーンアップします。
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmTerminalSettings))
        Me.dgvList = New System.Windows.Forms.DataGridView
        Me.btnRead = New System.Windows.Forms.Button
        Me.btnWrite = New System.Windows.Forms.Button
        Me.btnClose = New System.Windows.Forms.Button
        Me.lblSlaveInfo = New System.Windows.Forms.Label
        Me.txtSlaveAddr = New System.Windows.Forms.TextBox
        Me.txtResult = New System.Windows.Forms.TextBox
        Me.lblResultInfo = New System.Windows.Forms.Label
        Me.lblMassage = New System.Windows.Forms.Label
        Me.ExportCSVBtn = New System.Windows.Forms.Button
        CType(Me.dgvList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dgvList
        '
        Me.dgvList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvList.Location = New System.Drawing.Point(12, 37)
        Me.dgvList.Name = "dgvList"
        Me.dgvList.RowTemplate.Height = 18
        Me.dgvList.Size = New System.Drawing.Size(578, 339)
        Me.dgvList.StandardTab = True
        Me.dgvList.TabIndex = 0
        '
        'btnRead
        '
        Me.btnRead.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnRead.Location = New System.Drawing.Point(118, 473)
        Me.btnRead.Name = "btnRead"
        Me.btnRead.Size = New System.Drawing.Size(100, 23)
        Me.btnRead.TabIndex = 3
        Me.btnRead.Tag = "ID0801005"
        Me.btnRead.Text = "読み出し"
        Me.btnRead.UseVisualStyleBackColor = True
        '
        'btnWrite
        '
        Me.btnWrite.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnWrite.Location = New System.Drawing.Point(12, 473)
        Me.btnWrite.Name = "btnWrite"
        Me.btnWrite.Size = New System.Drawing.Size(100, 23)
        Me.btnWrite.TabIndex = 2
        Me.btnWrite.Tag = "ID0801004"
        Me.btnWrite.Text = "書き込み"
        Me.btnWrite.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.Location = New System.Drawing.Point(490, 473)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(100, 23)
        Me.btnClose.TabIndex = 5
        Me.btnClose.Tag = "ID0001001"
        Me.btnClose.Text = "閉じる"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'lblSlaveInfo
        '
        Me.lblSlaveInfo.Location = New System.Drawing.Point(12, 13)
        Me.lblSlaveInfo.Name = "lblSlaveInfo"
        Me.lblSlaveInfo.Size = New System.Drawing.Size(128, 18)
        Me.lblSlaveInfo.TabIndex = 9
        Me.lblSlaveInfo.Tag = "ID0801002"
        Me.lblSlaveInfo.Text = "スレーブアドレス："
        Me.lblSlaveInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtSlaveAddr
        '
        Me.txtSlaveAddr.Location = New System.Drawing.Point(146, 12)
        Me.txtSlaveAddr.Name = "txtSlaveAddr"
        Me.txtSlaveAddr.ReadOnly = True
        Me.txtSlaveAddr.Size = New System.Drawing.Size(100, 19)
        Me.txtSlaveAddr.TabIndex = 5
        Me.txtSlaveAddr.TabStop = False
        '
        'txtResult
        '
        Me.txtResult.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtResult.Location = New System.Drawing.Point(146, 433)
        Me.txtResult.Name = "txtResult"
        Me.txtResult.ReadOnly = True
        Me.txtResult.Size = New System.Drawing.Size(187, 19)
        Me.txtResult.TabIndex = 1
        Me.txtResult.TabStop = False
        Me.txtResult.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtResult.WordWrap = False
        '
        'lblResultInfo
        '
        Me.lblResultInfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblResultInfo.Location = New System.Drawing.Point(12, 433)
        Me.lblResultInfo.Name = "lblResultInfo"
        Me.lblResultInfo.Size = New System.Drawing.Size(128, 18)
        Me.lblResultInfo.TabIndex = 14
        Me.lblResultInfo.Tag = "ID0801003"
        Me.lblResultInfo.Text = "通信結果："
        Me.lblResultInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblMassage
        '
        Me.lblMassage.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblMassage.Location = New System.Drawing.Point(12, 387)
        Me.lblMassage.Name = "lblMassage"
        Me.lblMassage.Size = New System.Drawing.Size(467, 43)
        Me.lblMassage.TabIndex = 14
        Me.lblMassage.Tag = "ID0802012"
        Me.lblMassage.Text = "※デフォルト値を表示しています。設定は、最新端末設定情報を読み出した後で行ってください。"
        '
        'ExportCSVBtn
        '
        Me.ExportCSVBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ExportCSVBtn.Location = New System.Drawing.Point(224, 473)
        Me.ExportCSVBtn.Name = "ExportCSVBtn"
        Me.ExportCSVBtn.Size = New System.Drawing.Size(100, 23)
        Me.ExportCSVBtn.TabIndex = 4
        Me.ExportCSVBtn.Tag = "ID0801008"
        Me.ExportCSVBtn.Text = "CSV出力"
        Me.ExportCSVBtn.UseVisualStyleBackColor = True
        '
        'FrmTerminalSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(602, 508)
        Me.Controls.Add(Me.ExportCSVBtn)
        Me.Controls.Add(Me.txtResult)
        Me.Controls.Add(Me.lblMassage)
        Me.Controls.Add(Me.lblResultInfo)
        Me.Controls.Add(Me.txtSlaveAddr)
        Me.Controls.Add(Me.lblSlaveInfo)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnRead)
        Me.Controls.Add(Me.btnWrite)
        Me.Controls.Add(Me.dgvList)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(458, 224)
        Me.Name = "FrmTerminalSettings"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "ID0801001"
        Me.Text = "端末設定"
        CType(Me.dgvList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents dgvList As System.Windows.Forms.DataGridView
    Friend WithEvents btnRead As System.Windows.Forms.Button
    Friend WithEvents btnWrite As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents lblSlaveInfo As System.Windows.Forms.Label
    Friend WithEvents txtSlaveAddr As System.Windows.Forms.TextBox
    Friend WithEvents txtResult As System.Windows.Forms.TextBox
    Friend WithEvents lblResultInfo As System.Windows.Forms.Label
    Friend WithEvents lblMassage As System.Windows.Forms.Label
    Friend WithEvents ExportCSVBtn As System.Windows.Forms.Button
End Class
