<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAlert
	Inherits CallaRo.frmBase

	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub
	Friend WithEvents fraAlertMessage As System.Windows.Forms.GroupBox
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents picLong As System.Windows.Forms.PictureBox
    Friend WithEvents picShort As System.Windows.Forms.PictureBox
    Friend WithEvents tmrFlash As System.Windows.Forms.Timer
    Friend WithEvents ttMain As System.Windows.Forms.ToolTip
    Public WithEvents lblElapsed As System.Windows.Forms.Label
	Friend WithEvents tmrElapsed As System.Windows.Forms.Timer
	Friend WithEvents txtMessage As System.Windows.Forms.TextBox

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAlert))
		Me.fraAlertMessage = New System.Windows.Forms.GroupBox()
		Me.txtMessage = New System.Windows.Forms.TextBox()
		Me.picLong = New System.Windows.Forms.PictureBox()
		Me.picShort = New System.Windows.Forms.PictureBox()
		Me.cmdClose = New System.Windows.Forms.Button()
		Me.tmrFlash = New System.Windows.Forms.Timer(Me.components)
		Me.ttMain = New System.Windows.Forms.ToolTip(Me.components)
		Me.tmrElapsed = New System.Windows.Forms.Timer(Me.components)
		Me.lblElapsed = New System.Windows.Forms.Label()
		Me.fraAlertMessage.SuspendLayout()
		CType(Me.picLong, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.picShort, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'fraAlertMessage
		'
		Me.fraAlertMessage.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.fraAlertMessage.Controls.Add(Me.txtMessage)
		Me.fraAlertMessage.Controls.Add(Me.picLong)
		Me.fraAlertMessage.Controls.Add(Me.picShort)
		Me.fraAlertMessage.Location = New System.Drawing.Point(4, 4)
		Me.fraAlertMessage.Name = "fraAlertMessage"
		Me.fraAlertMessage.Size = New System.Drawing.Size(276, 86)
		Me.fraAlertMessage.TabIndex = 0
		Me.fraAlertMessage.TabStop = False
		Me.fraAlertMessage.Text = "Alert Details"
		'
		'txtMessage
		'
		Me.txtMessage.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.txtMessage.Location = New System.Drawing.Point(6, 17)
		Me.txtMessage.Multiline = True
		Me.txtMessage.Name = "txtMessage"
		Me.txtMessage.ReadOnly = True
		Me.txtMessage.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
		Me.txtMessage.Size = New System.Drawing.Size(226, 63)
		Me.txtMessage.TabIndex = 4
		Me.txtMessage.TabStop = False
		'
		'picLong
		'
		Me.picLong.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.picLong.Image = CType(resources.GetObject("picLong.Image"), System.Drawing.Image)
		Me.picLong.Location = New System.Drawing.Point(236, 17)
		Me.picLong.Name = "picLong"
		Me.picLong.Size = New System.Drawing.Size(36, 32)
		Me.picLong.TabIndex = 2
		Me.picLong.TabStop = False
		Me.picLong.Visible = False
		'
		'picShort
		'
		Me.picShort.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.picShort.Image = CType(resources.GetObject("picShort.Image"), System.Drawing.Image)
		Me.picShort.Location = New System.Drawing.Point(236, 17)
		Me.picShort.Name = "picShort"
		Me.picShort.Size = New System.Drawing.Size(36, 32)
		Me.picShort.TabIndex = 3
		Me.picShort.TabStop = False
		Me.picShort.Visible = False
		'
		'cmdClose
		'
		Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdClose.Location = New System.Drawing.Point(216, 94)
		Me.cmdClose.Name = "cmdClose"
		Me.cmdClose.Size = New System.Drawing.Size(64, 24)
		Me.cmdClose.TabIndex = 0
		Me.cmdClose.Text = "Close"
		'
		'tmrFlash
		'
		Me.tmrFlash.Enabled = True
		Me.tmrFlash.Interval = 400
		'
		'tmrElapsed
		'
		'
		'lblElapsed
		'
		Me.lblElapsed.AutoSize = True
		Me.lblElapsed.BackColor = System.Drawing.SystemColors.Control
		Me.lblElapsed.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblElapsed.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblElapsed.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblElapsed.Location = New System.Drawing.Point(8, 94)
		Me.lblElapsed.Name = "lblElapsed"
		Me.lblElapsed.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblElapsed.Size = New System.Drawing.Size(13, 14)
		Me.lblElapsed.TabIndex = 3
		Me.lblElapsed.Text = "0"
		Me.lblElapsed.Visible = False
		'
		'frmAlert
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
		Me.ClientSize = New System.Drawing.Size(284, 122)
		Me.Controls.Add(Me.lblElapsed)
		Me.Controls.Add(Me.cmdClose)
		Me.Controls.Add(Me.fraAlertMessage)
		Me.MaximizeBox = False
		Me.Name = "frmAlert"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "Alert Triggered!"
		Me.fraAlertMessage.ResumeLayout(False)
		Me.fraAlertMessage.PerformLayout()
		CType(Me.picLong, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.picShort, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
End Class
