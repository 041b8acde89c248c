<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmStrategyMain
    Inherits CallaRo.frmBase

    'Form overrides dispose to clean up the component list.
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
        Me.components = New System.ComponentModel.Container
        Me.cmdProbeBack = New System.Windows.Forms.Button
        Me.cmdProbeNext = New System.Windows.Forms.Button
        Me.cmdSaveAs = New System.Windows.Forms.Button
        Me.cmdReports = New System.Windows.Forms.Button
        Me.cmdZoomOut = New System.Windows.Forms.Button
        Me.cmdZoomIn = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdUploadStrategy = New System.Windows.Forms.Button
        Me.cmdShareStrategy = New System.Windows.Forms.Button
        Me.cmdUploadStrategyToOmniFunds = New System.Windows.Forms.Button
        Me.CtlStrategyFlowChart = New NSVotingEngine.ctlStrategyFlowChart
        Me.SuspendLayout()
        '
        'cmdProbeBack
        '
        Me.cmdProbeBack.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdProbeBack.Location = New System.Drawing.Point(171, 530)
        Me.cmdProbeBack.Name = "cmdProbeBack"
        Me.cmdProbeBack.Size = New System.Drawing.Size(64, 24)
        Me.cmdProbeBack.TabIndex = 14
        Me.cmdProbeBack.Text = "&Back"
        Me.cmdProbeBack.Visible = False
        '
        'cmdProbeNext
        '
        Me.cmdProbeNext.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdProbeNext.Location = New System.Drawing.Point(243, 530)
        Me.cmdProbeNext.Name = "cmdProbeNext"
        Me.cmdProbeNext.Size = New System.Drawing.Size(64, 24)
        Me.cmdProbeNext.TabIndex = 15
        Me.cmdProbeNext.Text = "&Next"
        Me.cmdProbeNext.Visible = False
        '
        'cmdSaveAs
        '
        Me.cmdSaveAs.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSaveAs.Location = New System.Drawing.Point(812, 530)
        Me.cmdSaveAs.Name = "cmdSaveAs"
        Me.cmdSaveAs.Size = New System.Drawing.Size(64, 24)
        Me.cmdSaveAs.TabIndex = 17
        Me.cmdSaveAs.Text = "&Save As"
        '
        'cmdReports
        '
        Me.cmdReports.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdReports.Location = New System.Drawing.Point(742, 530)
        Me.cmdReports.Name = "cmdReports"
        Me.cmdReports.Size = New System.Drawing.Size(64, 24)
        Me.cmdReports.TabIndex = 16
        Me.cmdReports.Text = "&Reports"
        '
        'cmdZoomOut
        '
        Me.cmdZoomOut.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdZoomOut.Location = New System.Drawing.Point(91, 530)
        Me.cmdZoomOut.Name = "cmdZoomOut"
        Me.cmdZoomOut.Size = New System.Drawing.Size(72, 24)
        Me.cmdZoomOut.TabIndex = 13
        Me.cmdZoomOut.Text = "Zoom &Out"
        '
        'cmdZoomIn
        '
        Me.cmdZoomIn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdZoomIn.Enabled = False
        Me.cmdZoomIn.Location = New System.Drawing.Point(3, 530)
        Me.cmdZoomIn.Name = "cmdZoomIn"
        Me.cmdZoomIn.Size = New System.Drawing.Size(80, 24)
        Me.cmdZoomIn.TabIndex = 12
        Me.cmdZoomIn.Text = "Zoom &In"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(881, 530)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(64, 24)
        Me.cmdCancel.TabIndex = 18
        Me.cmdCancel.Text = "&Cancel"
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(949, 530)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(63, 24)
        Me.cmdOK.TabIndex = 19
        Me.cmdOK.Text = "&OK"
        '
        'cmdUploadStrategy
        '
        Me.cmdUploadStrategy.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdUploadStrategy.Location = New System.Drawing.Point(527, 530)
        Me.cmdUploadStrategy.Name = "cmdUploadStrategy"
        Me.cmdUploadStrategy.Size = New System.Drawing.Size(132, 24)
        Me.cmdUploadStrategy.TabIndex = 16
        Me.cmdUploadStrategy.Text = "&Upload To OmniVest..."
        '
        'cmdShareStrategy
        '
        Me.cmdShareStrategy.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdShareStrategy.Location = New System.Drawing.Point(665, 530)
        Me.cmdShareStrategy.Name = "cmdShareStrategy"
        Me.cmdShareStrategy.Size = New System.Drawing.Size(71, 24)
        Me.cmdShareStrategy.TabIndex = 20
        Me.cmdShareStrategy.Text = "Share..."
        Me.cmdShareStrategy.UseVisualStyleBackColor = True
        '
        'cmdUploadStrategyToOmniFunds
        '
        Me.cmdUploadStrategyToOmniFunds.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdUploadStrategyToOmniFunds.Location = New System.Drawing.Point(385, 530)
        Me.cmdUploadStrategyToOmniFunds.Name = "cmdUploadStrategyToOmniFunds"
        Me.cmdUploadStrategyToOmniFunds.Size = New System.Drawing.Size(136, 24)
        Me.cmdUploadStrategyToOmniFunds.TabIndex = 21
        Me.cmdUploadStrategyToOmniFunds.Text = "Upload To OmniFunds..."
        Me.cmdUploadStrategyToOmniFunds.UseVisualStyleBackColor = True
        '
        'CtlStrategyFlowChart
        '
        Me.CtlStrategyFlowChart.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CtlStrategyFlowChart.AutoSelectChecked = False
        Me.CtlStrategyFlowChart.BlockID = ""
        Me.CtlStrategyFlowChart.BlockTree = Nothing
        Me.CtlStrategyFlowChart.DisableBlocks = Nothing
        Me.CtlStrategyFlowChart.EditMode = False
        Me.CtlStrategyFlowChart.Location = New System.Drawing.Point(1, 2)
        Me.CtlStrategyFlowChart.Name = "CtlStrategyFlowChart"
        Me.CtlStrategyFlowChart.OriBlockTree = Nothing
        Me.CtlStrategyFlowChart.ProfileName = ""
        Me.CtlStrategyFlowChart.Size = New System.Drawing.Size(1013, 522)
        Me.CtlStrategyFlowChart.StrategyEnabled = False
        Me.CtlStrategyFlowChart.StrategyName = ""
        Me.CtlStrategyFlowChart.StrategyPath = ""
        Me.CtlStrategyFlowChart.TabIndex = 0
        Me.CtlStrategyFlowChart.TemplateBlockTypes = Nothing
        '
        'frmStrategyMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(1016, 557)
        Me.Controls.Add(Me.cmdUploadStrategyToOmniFunds)
        Me.Controls.Add(Me.cmdShareStrategy)
        Me.Controls.Add(Me.cmdProbeBack)
        Me.Controls.Add(Me.cmdProbeNext)
        Me.Controls.Add(Me.cmdSaveAs)
        Me.Controls.Add(Me.cmdUploadStrategy)
        Me.Controls.Add(Me.cmdReports)
        Me.Controls.Add(Me.cmdZoomOut)
        Me.Controls.Add(Me.cmdZoomIn)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.CtlStrategyFlowChart)
        Me.MinimumSize = New System.Drawing.Size(470, 400)
        Me.Name = "frmStrategyMain"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "frmStrategyMain"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CtlStrategyFlowChart As NSVotingEngine.ctlStrategyFlowChart
    Friend WithEvents cmdProbeBack As System.Windows.Forms.Button
    Friend WithEvents cmdProbeNext As System.Windows.Forms.Button
    Friend WithEvents cmdSaveAs As System.Windows.Forms.Button
    Friend WithEvents cmdReports As System.Windows.Forms.Button
    Friend WithEvents cmdZoomOut As System.Windows.Forms.Button
    Friend WithEvents cmdZoomIn As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cmdUploadStrategy As System.Windows.Forms.Button
    Friend WithEvents cmdShareStrategy As System.Windows.Forms.Button
    Friend WithEvents cmdUploadStrategyToOmniFunds As System.Windows.Forms.Button
End Class
