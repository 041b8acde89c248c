Partial Class frmBlockClassicARM2R3Probe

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
        Me.lblctlBlockARM2R3Probe1 = New System.Windows.Forms.Label()
        Me.lblctlBlockVotingProbe1 = New System.Windows.Forms.Label()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblctlBlockARM2R3Probe1
        '
        Me.lblctlBlockARM2R3Probe1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblctlBlockARM2R3Probe1.Location = New System.Drawing.Point(4, 442)
        Me.lblctlBlockARM2R3Probe1.Name = "lblctlBlockARM2R3Probe1"
        Me.lblctlBlockARM2R3Probe1.Size = New System.Drawing.Size(392, 96)
        Me.lblctlBlockARM2R3Probe1.TabIndex = 16
        Me.lblctlBlockARM2R3Probe1.Text = "ctlBlockARM2R3Probe1"
        Me.lblctlBlockARM2R3Probe1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlBlockARM2R3Probe1.Visible = False
        '
        'lblctlBlockVotingProbe1
        '
        Me.lblctlBlockVotingProbe1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lblctlBlockVotingProbe1.Location = New System.Drawing.Point(4, 2)
        Me.lblctlBlockVotingProbe1.Name = "lblctlBlockVotingProbe1"
        Me.lblctlBlockVotingProbe1.Size = New System.Drawing.Size(392, 436)
        Me.lblctlBlockVotingProbe1.TabIndex = 17
        Me.lblctlBlockVotingProbe1.Text = "ctlBlockVotingProbe1"
        Me.lblctlBlockVotingProbe1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlBlockVotingProbe1.Visible = False
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(331, 546)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(64, 24)
        Me.cmdOK.TabIndex = 18
        Me.cmdOK.Text = "&OK"
        '
        'frmBlockClassicARM2R3Probe
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(399, 574)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.lblctlBlockVotingProbe1)
        Me.Controls.Add(Me.lblctlBlockARM2R3Probe1)
        Me.MinimumSize = New System.Drawing.Size(407, 608)
        Me.Name = "frmBlockClassicARM2R3Probe"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Arm2 R3 Vote Probe"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblctlBlockARM2R3Probe1 As System.Windows.Forms.Label
    Friend WithEvents lblctlBlockVotingProbe1 As System.Windows.Forms.Label
    Friend WithEvents cmdOK As System.Windows.Forms.Button
#End Region

End Class
