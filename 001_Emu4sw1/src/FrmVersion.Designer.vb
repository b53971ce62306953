<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmVersion
    Inherits System.Windows.Forms.Form

    'Form はコンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmVersion))
        Me.lblProductName = New System.Windows.Forms.Label
        Me.lblVersion = New System.Windows.Forms.Label
        Me.lblCopyRight = New System.Windows.Forms.Label
        Me.btnClose = New System.Windows.Forms.Button
        Me.picProductMark = New System.Windows.Forms.PictureBox
        CType(Me.picProductMark, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblProductName
        '
        Me.lblProductName.Location = New System.Drawing.Point(82, 9)
        Me.lblProductName.Name = "lblProductName"
        Me.lblProductName.Size = New System.Drawing.Size(181, 15)
        Me.lblProductName.TabIndex = 0
        Me.lblProductName.Tag = "ID0000001"
        Me.lblProductName.Text = "Data Acquisition Software"
        '
        'lblVersion
        '
        Me.lblVersion.Location = New System.Drawing.Point(82, 38)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(150, 12)
        Me.lblVersion.TabIndex = 1
        Me.lblVersion.Tag = "ID0301002"
        Me.lblVersion.Text = "Version 1.0.0"
        '
        'lblCopyRight
        '
        Me.lblCopyRight.Location = New System.Drawing.Point(82, 64)
        Me.lblCopyRight.Name = "lblCopyRight"
        Me.lblCopyRight.Size = New System.Drawing.Size(365, 34)
        Me.lblCopyRight.TabIndex = 2
        Me.lblCopyRight.Text = "COPYRIGHT(C) 2013-2019 MELVIRIX ELECTRIC CORPORATION. ALL RIGHTS RESERVED."
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(361, 101)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(86, 23)
        Me.btnClose.TabIndex = 3
        Me.btnClose.Tag = "ID0001001"
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'picProductMark
        '
        Me.picProductMark.Image = CType(resources.GetObject("picProductMark.Image"), System.Drawing.Image)
        Me.picProductMark.Location = New System.Drawing.Point(12, 12)
        Me.picProductMark.Name = "picProductMark"
        Me.picProductMark.Size = New System.Drawing.Size(64, 64)
        Me.picProductMark.TabIndex = 4
        Me.picProductMark.TabStop = False
        '
        'FrmVersion
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(459, 134)
        Me.Controls.Add(Me.picProductMark)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.lblCopyRight)
        Me.Controls.Add(Me.lblVersion)
        Me.Controls.Add(Me.lblProductName)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmVersion"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "ID0301001"
        Me.Text = "Version"
        CType(Me.picProductMark, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblProductName As System.Windows.Forms.Label
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents lblCopyRight As System.Windows.Forms.Label
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents picProductMark As System.Windows.Forms.PictureBox
End Class
