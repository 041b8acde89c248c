Partial Class frmBlockSystemTesting
#Region "Windows Form Designer generated code "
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
	Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
	Friend WithEvents cmdOK As System.Windows.Forms.Button
	Friend WithEvents cmdCancel As System.Windows.Forms.Button
	Friend WithEvents lblctlBlockSystemTesting As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.cmdOK = New System.Windows.Forms.Button
		Me.cmdCancel = New System.Windows.Forms.Button
		Me.lblctlBlockSystemTesting = New System.Windows.Forms.Label
		Me.SuspendLayout()
		'
		'cmdOK
		'
		Me.cmdOK.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
		Me.cmdOK.Location = New System.Drawing.Point(669, 357)
		Me.cmdOK.Name = "cmdOK"
		Me.cmdOK.Size = New System.Drawing.Size(64, 24)
		Me.cmdOK.TabIndex = 2
		Me.cmdOK.Text = "&OK"
		Me.ToolTip1.SetToolTip(Me.cmdOK, "Accept the changes")
		'
		'cmdCancel
		'
		Me.cmdCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
		Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdCancel.Location = New System.Drawing.Point(597, 357)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.Size = New System.Drawing.Size(64, 24)
		Me.cmdCancel.TabIndex = 1
		Me.cmdCancel.Text = "&Cancel"
		Me.ToolTip1.SetToolTip(Me.cmdCancel, "Cancel any changes made")
		'
		'lblctlBlockSystemTesting
		'
		Me.lblctlBlockSystemTesting.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
		Me.lblctlBlockSystemTesting.Location = New System.Drawing.Point(0, 4)
		Me.lblctlBlockSystemTesting.Name = "lblctlBlockSystemTesting"
		Me.lblctlBlockSystemTesting.Size = New System.Drawing.Size(738, 385)
		Me.lblctlBlockSystemTesting.TabIndex = 0
		Me.lblctlBlockSystemTesting.Text = "ctlBlockSystemTesting1"
		Me.lblctlBlockSystemTesting.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		Me.lblctlBlockSystemTesting.Visible = False
		'
		'frmBlockSystemTesting
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(737, 393)
		Me.Controls.Add(Me.cmdOK)
		Me.Controls.Add(Me.cmdCancel)
		Me.Controls.Add(Me.lblctlBlockSystemTesting)
		Me.MinimumSize = New System.Drawing.Size(745, 420)
		Me.Name = "frmBlockSystemTesting"
		Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
		Me.Text = "Trading Systems"
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents ctlBlockSystemTesting1 As ctlBlockSystemTesting = New ctlBlockSystemTesting
#End Region 
End Class
