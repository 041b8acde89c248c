<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlBlockAdvisorFilteringProbe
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
        Me.fraAdvisorCutoff = New System.Windows.Forms.GroupBox()
        Me.picAdvisorCutoff = New System.Windows.Forms.PictureBox()
        Me.lblAdvisorCutoff = New System.Windows.Forms.Label()
        Me.fraAdvisorCutoff.SuspendLayout()
        Me.SuspendLayout()
        '
        'fraAdvisorCutoff
        '
        Me.fraAdvisorCutoff.Controls.Add(Me.picAdvisorCutoff)
        Me.fraAdvisorCutoff.Controls.Add(Me.lblAdvisorCutoff)
        Me.fraAdvisorCutoff.Dock = System.Windows.Forms.DockStyle.Top
        Me.fraAdvisorCutoff.Location = New System.Drawing.Point(0, 0)
        Me.fraAdvisorCutoff.Name = "fraAdvisorCutoff"
        Me.fraAdvisorCutoff.Size = New System.Drawing.Size(320, 64)
        Me.fraAdvisorCutoff.TabIndex = 0
        Me.fraAdvisorCutoff.TabStop = False
        Me.fraAdvisorCutoff.Text = "Advisor Cutoff"
        '
        'picAdvisorCutoff
        '
        Me.picAdvisorCutoff.Location = New System.Drawing.Point(16, 32)
        Me.picAdvisorCutoff.Name = "picAdvisorCutoff"
        Me.picAdvisorCutoff.Size = New System.Drawing.Size(16, 16)
        Me.picAdvisorCutoff.TabIndex = 18
        Me.picAdvisorCutoff.TabStop = False
        '
        'lblAdvisorCutoff
        '
        Me.lblAdvisorCutoff.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblAdvisorCutoff.Location = New System.Drawing.Point(40, 24)
        Me.lblAdvisorCutoff.Name = "lblAdvisorCutoff"
        Me.lblAdvisorCutoff.Size = New System.Drawing.Size(264, 32)
        Me.lblAdvisorCutoff.TabIndex = 0
        Me.lblAdvisorCutoff.Text = "Advisor Cutoff text goes here"
        '
        'ctlBlockAdvisorFilteringProbe
        '
        Me.Controls.Add(Me.fraAdvisorCutoff)
        Me.Name = "ctlBlockAdvisorFilteringProbe"
        Me.Size = New System.Drawing.Size(320, 64)
        Me.fraAdvisorCutoff.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents fraAdvisorCutoff As System.Windows.Forms.GroupBox
    Friend WithEvents lblAdvisorCutoff As System.Windows.Forms.Label
    Friend WithEvents picAdvisorCutoff As System.Windows.Forms.PictureBox

End Class
