<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDowJonesAgreement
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
        Me.cmdSignNow = New System.Windows.Forms.Button()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.cmdReCheck = New System.Windows.Forms.Button()
        Me.lblText1 = New System.Windows.Forms.Label()
        Me.chkDownAskAgain = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'cmdSignNow
        '
        Me.cmdSignNow.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSignNow.Location = New System.Drawing.Point(190, 63)
        Me.cmdSignNow.Name = "cmdSignNow"
        Me.cmdSignNow.Size = New System.Drawing.Size(86, 28)
        Me.cmdSignNow.TabIndex = 0
        Me.cmdSignNow.Text = "Sign Now"
        Me.cmdSignNow.UseVisualStyleBackColor = True
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Location = New System.Drawing.Point(385, 63)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(86, 28)
        Me.cmdClose.TabIndex = 1
        Me.cmdClose.Text = "Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'cmdReCheck
        '
        Me.cmdReCheck.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdReCheck.Location = New System.Drawing.Point(280, 63)
        Me.cmdReCheck.Name = "cmdReCheck"
        Me.cmdReCheck.Size = New System.Drawing.Size(86, 28)
        Me.cmdReCheck.TabIndex = 1
        Me.cmdReCheck.Text = "Re-check"
        Me.cmdReCheck.UseVisualStyleBackColor = True
        '
        'lblText1
        '
        Me.lblText1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblText1.Location = New System.Drawing.Point(13, 13)
        Me.lblText1.Name = "lblText1"
        Me.lblText1.Size = New System.Drawing.Size(457, 33)
        Me.lblText1.TabIndex = 2
        Me.lblText1.Text = "We've noticed that you didn't yet sign the CME/Dow Jones Agreement. As a result, t" &
    "he Dow Jones indexes will be outdated."
        '
        'chkDownAskAgain
        '
        Me.chkDownAskAgain.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkDownAskAgain.AutoSize = True
        Me.chkDownAskAgain.Location = New System.Drawing.Point(16, 69)
        Me.chkDownAskAgain.Name = "chkDownAskAgain"
        Me.chkDownAskAgain.Size = New System.Drawing.Size(120, 17)
        Me.chkDownAskAgain.TabIndex = 3
        Me.chkDownAskAgain.Text = "Don't Ask Me Again"
        Me.chkDownAskAgain.UseVisualStyleBackColor = True
        '
        'frmDowJonesAgreement
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(478, 101)
        Me.Controls.Add(Me.chkDownAskAgain)
        Me.Controls.Add(Me.lblText1)
        Me.Controls.Add(Me.cmdReCheck)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdSignNow)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDowJonesAgreement"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "CME Dow Jones  Indexes Agreement"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdSignNow As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents cmdReCheck As System.Windows.Forms.Button
    Friend WithEvents lblText1 As System.Windows.Forms.Label
    Friend WithEvents chkDownAskAgain As System.Windows.Forms.CheckBox
End Class
