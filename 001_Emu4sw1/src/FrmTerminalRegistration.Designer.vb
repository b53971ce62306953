<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmTerminalRegistration
    Inherits System.Windows.Forms.Form

    'form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmTerminalRegistration))
        Me.dgvList = New System.Windows.Forms.DataGridView
        Me.btnClose = New System.Windows.Forms.Button
        Me.btnEntry = New System.Windows.Forms.Button
        Me.btnTermSet = New System.Windows.Forms.Button
        Me.ExportCSVBtn = New System.Windows.Forms.Button
        CType(Me.dgvList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dgvList
        '
        Me.dgvList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvList.Location = New System.Drawing.Point(12, 12)
        Me.dgvList.Name = "dgvList"
        Me.dgvList.RowTemplate.Height = 21
        Me.dgvList.Size = New System.Drawing.Size(713, 549)
        Me.dgvList.StandardTab = True
        Me.dgvList.TabIndex = 0
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.Location = New System.Drawing.Point(615, 567)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(110, 23)
        Me.btnClose.TabIndex = 4
        Me.btnClose.Tag = "ID0001001"
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'btnEntry
        '
        Me.btnEntry.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEntry.Location = New System.Drawing.Point(499, 567)
        Me.btnEntry.Name = "btnEntry"
        Me.btnEntry.Size = New System.Drawing.Size(110, 23)
        Me.btnEntry.TabIndex = 3
        Me.btnEntry.Tag = "ID0701003"
        Me.btnEntry.Text = "Register"
        Me.btnEntry.UseVisualStyleBackColor = True
        '
        'btnTermSet
        '
        Me.btnTermSet.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnTermSet.Location = New System.Drawing.Point(12, 567)
        Me.btnTermSet.Name = "btnTermSet"
        Me.btnTermSet.Size = New System.Drawing.Size(110, 23)
        Me.btnTermSet.TabIndex = 1
        Me.btnTermSet.Tag = "ID0701002"
        Me.btnTermSet.Text = "Terminal settings"
        Me.btnTermSet.UseVisualStyleBackColor = True
        '
        'ExportCSVBtn
        '
        Me.ExportCSVBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ExportCSVBtn.Location = New System.Drawing.Point(128, 567)
        Me.ExportCSVBtn.Name = "ExportCSVBtn"
        Me.ExportCSVBtn.Size = New System.Drawing.Size(110, 23)
        Me.ExportCSVBtn.TabIndex = 2
        Me.ExportCSVBtn.Tag = "ID0701004"
        Me.ExportCSVBtn.Text = "Export to CSV"
        Me.ExportCSVBtn.UseVisualStyleBackColor = True
        '
        'FrmTerminalRegistration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(737, 602)
        Me.Controls.Add(Me.ExportCSVBtn)
        Me.Controls.Add(Me.btnTermSet)
        Me.Controls.Add(Me.btnEntry)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.dgvList)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(497, 135)
        Me.Name = "FrmTerminalRegistration"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "ID0701001"
        Me.Text = "端末登録"
        CType(Me.dgvList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents dgvList As System.Windows.Forms.DataGridView
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents btnEntry As System.Windows.Forms.Button
    Friend WithEvents btnTermSet As System.Windows.Forms.Button
    Friend WithEvents ExportCSVBtn As System.Windows.Forms.Button
End Class
