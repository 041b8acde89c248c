<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAutoCloseMessageBox
    Inherits System.Windows.Forms.Form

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
        Me.components = New System.ComponentModel.Container()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.lblClosingIn = New System.Windows.Forms.Label()
        Me.lblNumSecondsToClose = New System.Windows.Forms.Label()
        Me.tmrAutoClose = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'lblMessage
        '
        Me.lblMessage.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMessage.AutoSize = True
        Me.lblMessage.Location = New System.Drawing.Point(16, 19)
        Me.lblMessage.MaximumSize = New System.Drawing.Size(200, 0)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(60, 13)
        Me.lblMessage.TabIndex = 0
        Me.lblMessage.Text = "lblMessage"
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(138, 73)
        Me.cmdOK.MinimumSize = New System.Drawing.Size(48, 24)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(68, 24)
        Me.cmdOK.TabIndex = 1
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'lblClosingIn
        '
        Me.lblClosingIn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblClosingIn.AutoSize = True
        Me.lblClosingIn.Location = New System.Drawing.Point(218, 79)
        Me.lblClosingIn.Name = "lblClosingIn"
        Me.lblClosingIn.Size = New System.Drawing.Size(52, 13)
        Me.lblClosingIn.TabIndex = 2
        Me.lblClosingIn.Text = "Closing in"
        '
        'lblNumSecondsToClose
        '
        Me.lblNumSecondsToClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblNumSecondsToClose.AutoSize = True
        Me.lblNumSecondsToClose.Location = New System.Drawing.Point(268, 79)
        Me.lblNumSecondsToClose.Name = "lblNumSecondsToClose"
        Me.lblNumSecondsToClose.Size = New System.Drawing.Size(56, 13)
        Me.lblNumSecondsToClose.TabIndex = 3
        Me.lblNumSecondsToClose.Text = "0 seconds"
        '
        'tmrAutoClose
        '
        Me.tmrAutoClose.Interval = 1000
        '
        'frmAutoCloseMessageBox
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(344, 105)
        Me.Controls.Add(Me.lblNumSecondsToClose)
        Me.Controls.Add(Me.lblClosingIn)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.lblMessage)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(350, 28)
        Me.Name = "frmAutoCloseMessageBox"
        Me.Text = "frmAutoCloseMessageBox"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents lblClosingIn As System.Windows.Forms.Label
    Friend WithEvents lblNumSecondsToClose As System.Windows.Forms.Label
    Friend WithEvents tmrAutoClose As System.Windows.Forms.Timer
End Class
