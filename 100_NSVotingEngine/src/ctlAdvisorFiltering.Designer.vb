<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlAdvisorFiltering
    Inherits CallaRo.ctlBase

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Control Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.fraAdvisorCutoff = New System.Windows.Forms.GroupBox
        Me.optAIScore = New System.Windows.Forms.RadioButton
        Me.lblctlOptimization = New System.Windows.Forms.Label
        Me.txtMinAdvisor = New System.Windows.Forms.TextBox
        Me.optFixed = New System.Windows.Forms.RadioButton
        Me.optOptimize = New System.Windows.Forms.RadioButton
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.fraAdvisorCutoff.SuspendLayout()
        Me.SuspendLayout()
        '
        'fraAdvisorCutoff
        '
        Me.fraAdvisorCutoff.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraAdvisorCutoff.Controls.Add(Me.optAIScore)
        Me.fraAdvisorCutoff.Controls.Add(Me.lblctlOptimization)
        Me.fraAdvisorCutoff.Controls.Add(Me.txtMinAdvisor)
        Me.fraAdvisorCutoff.Controls.Add(Me.optFixed)
        Me.fraAdvisorCutoff.Controls.Add(Me.optOptimize)
        Me.fraAdvisorCutoff.Location = New System.Drawing.Point(0, 0)
        Me.fraAdvisorCutoff.Name = "fraAdvisorCutoff"
        Me.fraAdvisorCutoff.Size = New System.Drawing.Size(380, 144)
        Me.fraAdvisorCutoff.TabIndex = 1
        Me.fraAdvisorCutoff.TabStop = False
        Me.fraAdvisorCutoff.Text = "Advisor Cutoff"
        '
        'optAIScore
        '
        Me.optAIScore.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.optAIScore.AutoCheck = False
        Me.optAIScore.Location = New System.Drawing.Point(277, 21)
        Me.optAIScore.Name = "optAIScore"
        Me.optAIScore.Size = New System.Drawing.Size(95, 16)
        Me.optAIScore.TabIndex = 7
        Me.optAIScore.Text = "Use AI Score"
        '
        'lblctlOptimization
        '
        Me.lblctlOptimization.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblctlOptimization.Location = New System.Drawing.Point(8, 40)
        Me.lblctlOptimization.Name = "lblctlOptimization"
        Me.lblctlOptimization.Size = New System.Drawing.Size(364, 96)
        Me.lblctlOptimization.TabIndex = 6
        Me.lblctlOptimization.Text = "ctlOptimization"
        Me.lblctlOptimization.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlOptimization.Visible = False
        '
        'txtMinAdvisor
        '
        Me.txtMinAdvisor.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMinAdvisor.Location = New System.Drawing.Point(200, 19)
        Me.txtMinAdvisor.Name = "txtMinAdvisor"
        Me.txtMinAdvisor.Size = New System.Drawing.Size(36, 20)
        Me.txtMinAdvisor.TabIndex = 4
        Me.txtMinAdvisor.Text = "0"
        '
        'optFixed
        '
        Me.optFixed.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.optFixed.AutoCheck = False
        Me.optFixed.Location = New System.Drawing.Point(134, 20)
        Me.optFixed.Name = "optFixed"
        Me.optFixed.Size = New System.Drawing.Size(55, 16)
        Me.optFixed.TabIndex = 3
        Me.optFixed.Text = "Fixed:"
        '
        'optOptimize
        '
        Me.optOptimize.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.optOptimize.AutoCheck = False
        Me.optOptimize.Location = New System.Drawing.Point(8, 20)
        Me.optOptimize.Name = "optOptimize"
        Me.optOptimize.Size = New System.Drawing.Size(82, 16)
        Me.optOptimize.TabIndex = 2
        Me.optOptimize.Text = "O&ptimized"
        '
        'ctlAdvisorFiltering
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.Controls.Add(Me.fraAdvisorCutoff)
        Me.Name = "ctlAdvisorFiltering"
        Me.Size = New System.Drawing.Size(380, 144)
        Me.fraAdvisorCutoff.ResumeLayout(False)
        Me.fraAdvisorCutoff.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents fraAdvisorCutoff As System.Windows.Forms.GroupBox
    Friend WithEvents txtMinAdvisor As System.Windows.Forms.TextBox
    Friend WithEvents optFixed As System.Windows.Forms.RadioButton
    Friend WithEvents optOptimize As System.Windows.Forms.RadioButton
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents optAIScore As System.Windows.Forms.RadioButton
    Friend WithEvents lblctlOptimization As System.Windows.Forms.Label

End Class
