<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmMain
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMain))
        Me.grpMeasure = New System.Windows.Forms.GroupBox
        Me.lblDataAcq = New System.Windows.Forms.Label
        Me.butRealTime = New System.Windows.Forms.Button
        Me.butDataAcq = New System.Windows.Forms.Button
        Me.grpOutput = New System.Windows.Forms.GroupBox
        Me.TransparentS_Report = New Emu4sw1.TransparentSheet
        Me.butReportOut = New System.Windows.Forms.Button
        Me.grpSettings = New System.Windows.Forms.GroupBox
        Me.TransparentS_Import = New Emu4sw1.TransparentSheet
        Me.butImport = New System.Windows.Forms.Button
        Me.butExport = New System.Windows.Forms.Button
        Me.butMeasureItem = New System.Windows.Forms.Button
        Me.butTerminal = New System.Windows.Forms.Button
        Me.butCommunication = New System.Windows.Forms.Button
        Me.butVersion = New System.Windows.Forms.Button
        Me.butExit = New System.Windows.Forms.Button
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.bgwAcquisition = New System.ComponentModel.BackgroundWorker
        Me.grpMeasure.SuspendLayout()
        Me.grpOutput.SuspendLayout()
        Me.grpSettings.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpMeasure
        '
        Me.grpMeasure.Controls.Add(Me.lblDataAcq)
        Me.grpMeasure.Controls.Add(Me.butRealTime)
        Me.grpMeasure.Controls.Add(Me.butDataAcq)
        Me.grpMeasure.Location = New System.Drawing.Point(13, 11)
        Me.grpMeasure.Name = "grpMeasure"
        Me.grpMeasure.Size = New System.Drawing.Size(467, 79)
        Me.grpMeasure.TabIndex = 0
        Me.grpMeasure.TabStop = False
        Me.grpMeasure.Tag = "ID0201001"
        Me.grpMeasure.Text = "Measure"
        '
        'lblDataAcq
        '
        Me.lblDataAcq.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDataAcq.Location = New System.Drawing.Point(13, 50)
        Me.lblDataAcq.Name = "lblDataAcq"
        Me.lblDataAcq.Size = New System.Drawing.Size(210, 22)
        Me.lblDataAcq.TabIndex = 2
        Me.lblDataAcq.Text = "Data acquisition state"
        Me.lblDataAcq.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'butRealTime
        '
        Me.butRealTime.Location = New System.Drawing.Point(241, 25)
        Me.butRealTime.Name = "butRealTime"
        Me.butRealTime.Size = New System.Drawing.Size(210, 23)
        Me.butRealTime.TabIndex = 1
        Me.butRealTime.Tag = "ID0201003"
        Me.butRealTime.Text = "Real-time monitoring"
        Me.butRealTime.UseVisualStyleBackColor = True
        '
        'butDataAcq
        '
        Me.butDataAcq.Location = New System.Drawing.Point(13, 24)
        Me.butDataAcq.Name = "butDataAcq"
        Me.butDataAcq.Size = New System.Drawing.Size(210, 23)
        Me.butDataAcq.TabIndex = 0
        Me.butDataAcq.Tag = "ID0201002"
        Me.butDataAcq.Text = "Data acquisition"
        Me.butDataAcq.UseVisualStyleBackColor = True
        '
        'grpOutput
        '
        Me.grpOutput.Controls.Add(Me.TransparentS_Report)
        Me.grpOutput.Controls.Add(Me.butReportOut)
        Me.grpOutput.Location = New System.Drawing.Point(13, 91)
        Me.grpOutput.Name = "grpOutput"
        Me.grpOutput.Size = New System.Drawing.Size(467, 60)
        Me.grpOutput.TabIndex = 1
        Me.grpOutput.TabStop = False
        Me.grpOutput.Tag = "ID0201004"
        Me.grpOutput.Text = "Output"
        '
        'TransparentS_Report
        '
        Me.TransparentS_Report.Enabled = False
        Me.TransparentS_Report.Location = New System.Drawing.Point(13, 22)
        Me.TransparentS_Report.Name = "TransparentS_Report"
        Me.TransparentS_Report.Size = New System.Drawing.Size(210, 23)
        Me.TransparentS_Report.TabIndex = 2
        Me.TransparentS_Report.TabStop = False
        Me.TransparentS_Report.Text = "TransparentSheet1"
        Me.ToolTip1.SetToolTip(Me.TransparentS_Report, "ああああああ")
        '
        'butReportOut
        '
        Me.butReportOut.Location = New System.Drawing.Point(13, 22)
        Me.butReportOut.Name = "butReportOut"
        Me.butReportOut.Size = New System.Drawing.Size(210, 23)
        Me.butReportOut.TabIndex = 1
        Me.butReportOut.Tag = "ID0201005"
        Me.butReportOut.Text = "Report output"
        Me.butReportOut.UseVisualStyleBackColor = True
        '
        'grpSettings
        '
        Me.grpSettings.Controls.Add(Me.TransparentS_Import)
        Me.grpSettings.Controls.Add(Me.butImport)
        Me.grpSettings.Controls.Add(Me.butExport)
        Me.grpSettings.Controls.Add(Me.butMeasureItem)
        Me.grpSettings.Controls.Add(Me.butTerminal)
        Me.grpSettings.Controls.Add(Me.butCommunication)
        Me.grpSettings.Location = New System.Drawing.Point(12, 152)
        Me.grpSettings.Name = "grpSettings"
        Me.grpSettings.Size = New System.Drawing.Size(468, 113)
        Me.grpSettings.TabIndex = 2
        Me.grpSettings.TabStop = False
        Me.grpSettings.Tag = "ID0201006"
        Me.grpSettings.Text = "Settings"
        '
        'TransparentS_Import
        '
        Me.TransparentS_Import.Location = New System.Drawing.Point(242, 47)
        Me.TransparentS_Import.Name = "TransparentS_Import"
        Me.TransparentS_Import.Size = New System.Drawing.Size(210, 23)
        Me.TransparentS_Import.TabIndex = 7
        Me.TransparentS_Import.TabStop = False
        Me.TransparentS_Import.Text = "TransparentSheet1"
        '
        'butImport
        '
        Me.butImport.Location = New System.Drawing.Point(242, 47)
        Me.butImport.Name = "butImport"
        Me.butImport.Size = New System.Drawing.Size(210, 23)
        Me.butImport.TabIndex = 6
        Me.butImport.Tag = "ID0201011"
        Me.butImport.Text = "Import"
        Me.butImport.UseVisualStyleBackColor = True
        '
        'butExport
        '
        Me.butExport.Location = New System.Drawing.Point(242, 18)
        Me.butExport.Name = "butExport"
        Me.butExport.Size = New System.Drawing.Size(210, 23)
        Me.butExport.TabIndex = 5
        Me.butExport.Tag = "ID0201010"
        Me.butExport.Text = "Export"
        Me.butExport.UseVisualStyleBackColor = True
        '
        'butMeasureItem
        '
        Me.butMeasureItem.Location = New System.Drawing.Point(14, 76)
        Me.butMeasureItem.Name = "butMeasureItem"
        Me.butMeasureItem.Size = New System.Drawing.Size(210, 23)
        Me.butMeasureItem.TabIndex = 4
        Me.butMeasureItem.Tag = "ID0201009"
        Me.butMeasureItem.Text = "Measure-item registration"
        Me.butMeasureItem.UseVisualStyleBackColor = True
        '
        'butTerminal
        '
        Me.butTerminal.Location = New System.Drawing.Point(14, 47)
        Me.butTerminal.Name = "butTerminal"
        Me.butTerminal.Size = New System.Drawing.Size(210, 23)
        Me.butTerminal.TabIndex = 3
        Me.butTerminal.Tag = "ID0201008"
        Me.butTerminal.Text = "Terminal registration/settings"
        Me.butTerminal.UseVisualStyleBackColor = True
        '
        'butCommunication
        '
        Me.butCommunication.Location = New System.Drawing.Point(14, 18)
        Me.butCommunication.Name = "butCommunication"
        Me.butCommunication.Size = New System.Drawing.Size(210, 23)
        Me.butCommunication.TabIndex = 2
        Me.butCommunication.Tag = "ID0201007"
        Me.butCommunication.Text = "Communication settings"
        Me.butCommunication.UseVisualStyleBackColor = True
        '
        'butVersion
        '
        Me.butVersion.Location = New System.Drawing.Point(26, 279)
        Me.butVersion.Name = "butVersion"
        Me.butVersion.Size = New System.Drawing.Size(210, 23)
        Me.butVersion.TabIndex = 3
        Me.butVersion.Tag = "ID0201012"
        Me.butVersion.Text = "Version"
        Me.butVersion.UseVisualStyleBackColor = True
        '
        'butExit
        '
        Me.butExit.Location = New System.Drawing.Point(254, 279)
        Me.butExit.Name = "butExit"
        Me.butExit.Size = New System.Drawing.Size(210, 23)
        Me.butExit.TabIndex = 4
        Me.butExit.Tag = "ID0201013"
        Me.butExit.Text = "Exit"
        Me.butExit.UseVisualStyleBackColor = True
        '
        'FrmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(493, 314)
        Me.Controls.Add(Me.butExit)
        Me.Controls.Add(Me.butVersion)
        Me.Controls.Add(Me.grpSettings)
        Me.Controls.Add(Me.grpOutput)
        Me.Controls.Add(Me.grpMeasure)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "FrmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Tag = "ID0000001"
        Me.Text = "Data Acquisition Software"
        Me.grpMeasure.ResumeLayout(False)
        Me.grpOutput.ResumeLayout(False)
        Me.grpSettings.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents grpMeasure As System.Windows.Forms.GroupBox
    Friend WithEvents butRealTime As System.Windows.Forms.Button
    Friend WithEvents butDataAcq As System.Windows.Forms.Button
    Friend WithEvents grpOutput As System.Windows.Forms.GroupBox
    Friend WithEvents butReportOut As System.Windows.Forms.Button
    Friend WithEvents grpSettings As System.Windows.Forms.GroupBox
    Friend WithEvents butImport As System.Windows.Forms.Button
    Friend WithEvents butExport As System.Windows.Forms.Button
    Friend WithEvents butMeasureItem As System.Windows.Forms.Button
    Friend WithEvents butTerminal As System.Windows.Forms.Button
    Friend WithEvents butCommunication As System.Windows.Forms.Button
    Friend WithEvents lblDataAcq As System.Windows.Forms.Label
    Friend WithEvents butVersion As System.Windows.Forms.Button
    Friend WithEvents butExit As System.Windows.Forms.Button
    Friend WithEvents TransparentS_Report As Emu4sw1.TransparentSheet
    Friend WithEvents TransparentS_Import As Emu4sw1.TransparentSheet
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents bgwAcquisition As System.ComponentModel.BackgroundWorker

End Class
