Partial Class frmBlockClassicARM2R2Voting
#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.lblctlBlockARM2R21 = New System.Windows.Forms.Label()
        Me.lblctlBlockVoting1 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(602, 201)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(64, 24)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "&Cancel"
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(674, 201)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(64, 24)
        Me.cmdOK.TabIndex = 3
        Me.cmdOK.Text = "&OK"
        '
        'lblctlBlockARM2R21
        '
        Me.lblctlBlockARM2R21.Location = New System.Drawing.Point(362, 4)
        Me.lblctlBlockARM2R21.Name = "lblctlBlockARM2R21"
        Me.lblctlBlockARM2R21.Size = New System.Drawing.Size(376, 188)
        Me.lblctlBlockARM2R21.TabIndex = 4
        Me.lblctlBlockARM2R21.Text = "ctlBlockARM2R21"
        Me.lblctlBlockARM2R21.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlBlockARM2R21.Visible = False
        '
        'lblctlBlockVoting1
        '
        Me.lblctlBlockVoting1.Location = New System.Drawing.Point(4, 4)
        Me.lblctlBlockVoting1.Name = "lblctlBlockVoting1"
        Me.lblctlBlockVoting1.Size = New System.Drawing.Size(352, 193)
        Me.lblctlBlockVoting1.TabIndex = 5
        Me.lblctlBlockVoting1.Text = "ctlBlockVoting1"
        Me.lblctlBlockVoting1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlBlockVoting1.Visible = False
        '
        'frmBlockClassicARM2R2Voting
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(743, 230)
        Me.Controls.Add(Me.lblctlBlockVoting1)
        Me.Controls.Add(Me.lblctlBlockARM2R21)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmBlockClassicARM2R2Voting"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ARM2 Release 2 Voting"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents lblctlBlockARM2R21 As System.Windows.Forms.Label
    Friend WithEvents lblctlBlockVoting1 As System.Windows.Forms.Label

#End Region

End Class
