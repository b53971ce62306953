<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmDataAcquisition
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmDataAcquisition))
        Me.butClose = New System.Windows.Forms.Button
        Me.lblStatus = New System.Windows.Forms.Label
        Me.butStop = New System.Windows.Forms.Button
        Me.butStart = New System.Windows.Forms.Button
        Me.rdoHour = New System.Windows.Forms.RadioButton
        Me.grpStatus = New System.Windows.Forms.GroupBox
        Me.prgBarStatus = New System.Windows.Forms.ProgressBar
        Me.butResult = New System.Windows.Forms.Button
        Me.rdoMinute = New System.Windows.Forms.RadioButton
        Me.grpCycle = New System.Windows.Forms.GroupBox
        Me.grpStatus.SuspendLayout()
        Me.grpCycle.SuspendLayout()
        Me.SuspendLayout()
        '
        'butClose
        '
        Me.butClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.butClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.butClose.Location = New System.Drawing.Point(231, 169)
        Me.butClose.Name = "butClose"
        Me.butClose.Size = New System.Drawing.Size(103, 23)
        Me.butClose.TabIndex = 7
        Me.butClose.Tag = "ID0001001"
        Me.butClose.Text = "Close"
        Me.butClose.UseVisualStyleBackColor = True
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Location = New System.Drawing.Point(16, 24)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(159, 12)
        Me.lblStatus.TabIndex = 0
        Me.lblStatus.Tag = "ID0402001"
        Me.lblStatus.Text = "Data acquisition task Stopped"
        '
        'butStop
        '
        Me.butStop.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.butStop.Enabled = False
        Me.butStop.Location = New System.Drawing.Point(123, 169)
        Me.butStop.Name = "butStop"
        Me.butStop.Size = New System.Drawing.Size(103, 23)
        Me.butStop.TabIndex = 8
        Me.butStop.Tag = "ID0401007"
        Me.butStop.Text = "Stop"
        Me.butStop.UseVisualStyleBackColor = True
        '
        'butStart
        '
        Me.butStart.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.butStart.Location = New System.Drawing.Point(15, 169)
        Me.butStart.Name = "butStart"
        Me.butStart.Size = New System.Drawing.Size(103, 23)
        Me.butStart.TabIndex = 9
        Me.butStart.Tag = "ID0401006"
        Me.butStart.Text = "Start"
        Me.butStart.UseVisualStyleBackColor = True
        '
        'rdoHour
        '
        Me.rdoHour.AutoSize = True
        Me.rdoHour.Location = New System.Drawing.Point(192, 18)
        Me.rdoHour.Name = "rdoHour"
        Me.rdoHour.Size = New System.Drawing.Size(51, 16)
        Me.rdoHour.TabIndex = 0
        Me.rdoHour.Tag = "ID0401004"
        Me.rdoHour.Text = "1hour"
        Me.rdoHour.UseVisualStyleBackColor = True
        '
        'grpStatus
        '
        Me.grpStatus.Controls.Add(Me.lblStatus)
        Me.grpStatus.Controls.Add(Me.prgBarStatus)
        Me.grpStatus.Controls.Add(Me.butResult)
        Me.grpStatus.Location = New System.Drawing.Point(14, 57)
        Me.grpStatus.Name = "grpStatus"
        Me.grpStatus.Size = New System.Drawing.Size(321, 103)
        Me.grpStatus.TabIndex = 6
        Me.grpStatus.TabStop = False
        Me.grpStatus.Tag = "ID0401005"
        Me.grpStatus.Text = "収集状態"
        '
        'prgBarStatus
        '
        Me.prgBarStatus.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.prgBarStatus.Location = New System.Drawing.Point(5, 75)
        Me.prgBarStatus.Name = "prgBarStatus"
        Me.prgBarStatus.Size = New System.Drawing.Size(310, 23)
        Me.prgBarStatus.TabIndex = 2
        '
        'butResult
        '
        Me.butResult.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.butResult.Location = New System.Drawing.Point(5, 46)
        Me.butResult.Name = "butResult"
        Me.butResult.Size = New System.Drawing.Size(154, 23)
        Me.butResult.TabIndex = 9
        Me.butResult.Tag = "ID0401008"
        Me.butResult.Text = "Last excecute status"
        Me.butResult.UseVisualStyleBackColor = True
        '
        'rdoMinute
        '
        Me.rdoMinute.AutoSize = True
        Me.rdoMinute.Checked = True
        Me.rdoMinute.Location = New System.Drawing.Point(64, 18)
        Me.rdoMinute.Name = "rdoMinute"
        Me.rdoMinute.Size = New System.Drawing.Size(63, 16)
        Me.rdoMinute.TabIndex = 0
        Me.rdoMinute.TabStop = True
        Me.rdoMinute.Tag = "ID0401003"
        Me.rdoMinute.Text = "1minute"
        Me.rdoMinute.UseVisualStyleBackColor = True
        '
        'grpCycle
        '
        Me.grpCycle.Controls.Add(Me.rdoHour)
        Me.grpCycle.Controls.Add(Me.rdoMinute)
        Me.grpCycle.Location = New System.Drawing.Point(14, 10)
        Me.grpCycle.Name = "grpCycle"
        Me.grpCycle.Size = New System.Drawing.Size(321, 40)
        Me.grpCycle.TabIndex = 5
        Me.grpCycle.TabStop = False
        Me.grpCycle.Tag = "ID0401002"
        Me.grpCycle.Text = "Acquisition"
        '
        'FrmDataAcquisition
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(345, 202)
        Me.Controls.Add(Me.butClose)
        Me.Controls.Add(Me.butStop)
        Me.Controls.Add(Me.butStart)
        Me.Controls.Add(Me.grpStatus)
        Me.Controls.Add(Me.grpCycle)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmDataAcquisition"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "ID0401001"
        Me.Text = "データ収集"
        Me.grpStatus.ResumeLayout(False)
        Me.grpStatus.PerformLayout()
        Me.grpCycle.ResumeLayout(False)
        Me.grpCycle.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents butClose As System.Windows.Forms.Button
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents butStop As System.Windows.Forms.Button
    Friend WithEvents butStart As System.Windows.Forms.Button
    Friend WithEvents rdoHour As System.Windows.Forms.RadioButton
    Friend WithEvents grpStatus As System.Windows.Forms.GroupBox
    Friend WithEvents prgBarStatus As System.Windows.Forms.ProgressBar
    Friend WithEvents rdoMinute As System.Windows.Forms.RadioButton
    Friend WithEvents grpCycle As System.Windows.Forms.GroupBox
    Friend WithEvents butResult As System.Windows.Forms.Button
End Class
