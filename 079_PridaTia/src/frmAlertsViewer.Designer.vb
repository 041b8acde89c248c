Option Strict Off
Option Explicit On

Partial Class frmAlertsViewer
	Inherits CallaRo.frmBase

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

	Friend WithEvents fraAlerts As System.Windows.Forms.GroupBox
	Friend WithEvents lblctlAlerts As System.Windows.Forms.Label
	
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.fraAlerts = New System.Windows.Forms.GroupBox()
        Me.lblctlAlerts = New System.Windows.Forms.Label()
        Me.fraAlerts.SuspendLayout()
        Me.SuspendLayout()
        '
        'fraAlerts
        '
        Me.fraAlerts.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraAlerts.Controls.Add(Me.lblctlAlerts)
        Me.fraAlerts.Location = New System.Drawing.Point(4, 4)
        Me.fraAlerts.Name = "fraAlerts"
        Me.fraAlerts.Size = New System.Drawing.Size(628, 300)
        Me.fraAlerts.TabIndex = 0
        Me.fraAlerts.TabStop = False
        Me.fraAlerts.Text = "Alerts"
        '
        'lblctlAlerts
        '
        Me.lblctlAlerts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblctlAlerts.Location = New System.Drawing.Point(3, 16)
        Me.lblctlAlerts.Name = "lblctlAlerts"
        Me.lblctlAlerts.Size = New System.Drawing.Size(622, 281)
        Me.lblctlAlerts.TabIndex = 0
        Me.lblctlAlerts.Text = "lblctlAlerts"
        Me.lblctlAlerts.Visible = False
        '
        'frmAlertsViewer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.ClientSize = New System.Drawing.Size(635, 315)
        Me.Controls.Add(Me.fraAlerts)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimumSize = New System.Drawing.Size(424, 340)
        Me.Name = "frmAlertsViewer"
        Me.Text = "frmAlertsViewer"
        Me.fraAlerts.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
