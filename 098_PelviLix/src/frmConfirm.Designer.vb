<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConfirm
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
        Me.chkDontAsk = New System.Windows.Forms.CheckBox()
        Me.cmdYes = New System.Windows.Forms.Button()
        Me.cmdNo = New System.Windows.Forms.Button()
        Me.lblMainAsk = New System.Windows.Forms.Label()
        Me.lblShortAsk = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'chkDontAsk
        '
        Me.chkDontAsk.AutoSize = True
        Me.chkDontAsk.Location = New System.Drawing.Point(11, 97)
        Me.chkDontAsk.Name = "chkDontAsk"
        Me.chkDontAsk.Size = New System.Drawing.Size(141, 17)
        Me.chkDontAsk.TabIndex = 0
        Me.chkDontAsk.Text = "Do not ask me any more"
        Me.chkDontAsk.UseVisualStyleBackColor = True
        '
        'cmdYes
        '
        Me.cmdYes.DialogResult = System.Windows.Forms.DialogResult.Yes
        Me.cmdYes.Location = New System.Drawing.Point(229, 93)
        Me.cmdYes.Name = "cmdYes"
        Me.cmdYes.Size = New System.Drawing.Size(60, 23)
        Me.cmdYes.TabIndex = 2
        Me.cmdYes.Text = "&Yes"
        Me.cmdYes.UseVisualStyleBackColor = True
        '
        'cmdNo
        '
        Me.cmdNo.DialogResult = System.Windows.Forms.DialogResult.No
        Me.cmdNo.Location = New System.Drawing.Point(295, 93)
        Me.cmdNo.Name = "cmdNo"
        Me.cmdNo.Size = New System.Drawing.Size(60, 23)
        Me.cmdNo.TabIndex = 3
        Me.cmdNo.Text = "&No"
        Me.cmdNo.UseVisualStyleBackColor = True
        '
        'lblMainAsk
        '
        Me.lblMainAsk.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMainAsk.Location = New System.Drawing.Point(8, 8)
        Me.lblMainAsk.Name = "lblMainAsk"
        Me.lblMainAsk.Size = New System.Drawing.Size(347, 45)
        Me.lblMainAsk.TabIndex = 4
        Me.lblMainAsk.Text = "Dynamic optimization and a forward test period has been detected. This will signi" & _
    "ficantly increase the amount of time of your analysis."
        '
        'lblShortAsk
        '
        Me.lblShortAsk.AutoSize = True
        Me.lblShortAsk.Location = New System.Drawing.Point(8, 53)
        Me.lblShortAsk.Name = "lblShortAsk"
        Me.lblShortAsk.Size = New System.Drawing.Size(125, 13)
        Me.lblShortAsk.TabIndex = 5
        Me.lblShortAsk.Text = "Do you wish to proceed?"
        '
        'frmConfirm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(367, 121)
        Me.Controls.Add(Me.lblShortAsk)
        Me.Controls.Add(Me.lblMainAsk)
        Me.Controls.Add(Me.cmdNo)
        Me.Controls.Add(Me.cmdYes)
        Me.Controls.Add(Me.chkDontAsk)
        Me.Name = "frmConfirm"
        Me.Text = "frmConfirm"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents chkDontAsk As System.Windows.Forms.CheckBox
    Friend WithEvents cmdYes As System.Windows.Forms.Button
    Friend WithEvents cmdNo As System.Windows.Forms.Button
    Friend WithEvents lblMainAsk As System.Windows.Forms.Label
    Friend WithEvents lblShortAsk As System.Windows.Forms.Label

End Class
