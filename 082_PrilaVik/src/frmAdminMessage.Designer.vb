<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAdminMessage
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.txtMessage = New System.Windows.Forms.RichTextBox
        Me.btnContinue = New System.Windows.Forms.Button
        Me.lblElapsed = New System.Windows.Forms.Label
        Me.tmrElapsed = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'txtMessage
        '
        Me.txtMessage.AutoSize = True
        Me.txtMessage.Location = New System.Drawing.Point(4, 4)
        Me.txtMessage.Name = "txtMessage"
        Me.txtMessage.ReadOnly = True
        Me.txtMessage.Size = New System.Drawing.Size(424, 384)
        Me.txtMessage.TabIndex = 0
        Me.txtMessage.Text = ""
        '
        'btnContinue
        '
        Me.btnContinue.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnContinue.Location = New System.Drawing.Point(168, 396)
        Me.btnContinue.Name = "btnContinue"
        Me.btnContinue.Size = New System.Drawing.Size(96, 24)
        Me.btnContinue.TabIndex = 1
        Me.btnContinue.Text = "Continue"
        '
        'lblElapsed
        '
        Me.lblElapsed.BackColor = System.Drawing.SystemColors.Control
        Me.lblElapsed.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblElapsed.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblElapsed.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblElapsed.Location = New System.Drawing.Point(404, 400)
        Me.lblElapsed.Name = "lblElapsed"
        Me.lblElapsed.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblElapsed.Size = New System.Drawing.Size(17, 17)
        Me.lblElapsed.TabIndex = 3
        Me.lblElapsed.Text = "0"
        '
        'tmrElapsed
        '
        Me.tmrElapsed.Enabled = True
        '
        'frmAdminMessage
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(430, 427)
        Me.Controls.Add(Me.lblElapsed)
        Me.Controls.Add(Me.btnContinue)
        Me.Controls.Add(Me.txtMessage)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "frmAdminMessage"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Northwind Data Administrative Message"
        Me.ResumeLayout(False)

    End Sub
	Friend WithEvents txtMessage As System.Windows.Forms.RichTextBox
	Friend WithEvents btnContinue As System.Windows.Forms.Button
#End Region 
	Public WithEvents lblElapsed As System.Windows.Forms.Label
    Public WithEvents tmrElapsed As System.Windows.Forms.Timer
End Class
