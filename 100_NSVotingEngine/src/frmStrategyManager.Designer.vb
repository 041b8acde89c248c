Imports CallaRo.HelperFunctions
Partial Class frmStrategyManager
#Region "Windows Form Designer generated code "
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
        Me.tabMain = New System.Windows.Forms.TabControl()
        Me.tabPerformance = New System.Windows.Forms.TabPage()
        Me.lblctlBlockSystemRanking1 = New System.Windows.Forms.Label()
        Me.tabSignalGeneration = New System.Windows.Forms.TabPage()
        Me.fraExitGeneration = New System.Windows.Forms.GroupBox()
        Me.chkExitOnReinforcingSignals = New System.Windows.Forms.CheckBox()
        Me.chkExitOnReversingSignals = New System.Windows.Forms.CheckBox()
        Me.lblctlBlockVoting1 = New System.Windows.Forms.Label()
        Me.tabMain.SuspendLayout()
        Me.tabPerformance.SuspendLayout()
        Me.tabSignalGeneration.SuspendLayout()
        Me.fraExitGeneration.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(242, 442)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(64, 24)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "&Cancel"
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(312, 442)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(64, 24)
        Me.cmdOK.TabIndex = 3
        Me.cmdOK.Text = "&OK"
        '
        'tabMain
        '
        Me.tabMain.Controls.Add(Me.tabPerformance)
        Me.tabMain.Controls.Add(Me.tabSignalGeneration)
        Me.tabMain.Location = New System.Drawing.Point(4, 4)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.SelectedIndex = 0
        Me.tabMain.Size = New System.Drawing.Size(376, 432)
        Me.tabMain.TabIndex = 4
        '
        'tabPerformance
        '
        Me.tabPerformance.Controls.Add(Me.lblctlBlockSystemRanking1)
        Me.tabPerformance.Location = New System.Drawing.Point(4, 22)
        Me.tabPerformance.Name = "tabPerformance"
        Me.tabPerformance.Size = New System.Drawing.Size(368, 406)
        Me.tabPerformance.TabIndex = 0
        Me.tabPerformance.Text = "Performance"
        '
        'lblctlBlockSystemRanking1
        '
        Me.lblctlBlockSystemRanking1.Location = New System.Drawing.Point(4, 8)
        Me.lblctlBlockSystemRanking1.Name = "lblctlBlockSystemRanking1"
        Me.lblctlBlockSystemRanking1.Size = New System.Drawing.Size(364, 305)
        Me.lblctlBlockSystemRanking1.TabIndex = 2
        Me.lblctlBlockSystemRanking1.Text = "ctlBlockSystemRanking1"
        Me.lblctlBlockSystemRanking1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlBlockSystemRanking1.Visible = False
        '
        'tabSignalGeneration
        '
        Me.tabSignalGeneration.Controls.Add(Me.fraExitGeneration)
        Me.tabSignalGeneration.Controls.Add(Me.lblctlBlockVoting1)
        Me.tabSignalGeneration.Location = New System.Drawing.Point(4, 22)
        Me.tabSignalGeneration.Name = "tabSignalGeneration"
        Me.tabSignalGeneration.Size = New System.Drawing.Size(368, 406)
        Me.tabSignalGeneration.TabIndex = 1
        Me.tabSignalGeneration.Text = "Signal Generation"
        '
        'fraExitGeneration
        '
        Me.fraExitGeneration.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraExitGeneration.Controls.Add(Me.chkExitOnReinforcingSignals)
        Me.fraExitGeneration.Controls.Add(Me.chkExitOnReversingSignals)
        Me.fraExitGeneration.Location = New System.Drawing.Point(4, 341)
        Me.fraExitGeneration.Name = "fraExitGeneration"
        Me.fraExitGeneration.Size = New System.Drawing.Size(363, 59)
        Me.fraExitGeneration.TabIndex = 6
        Me.fraExitGeneration.TabStop = False
        Me.fraExitGeneration.Text = "Signal Options"
        '
        'chkExitOnReinforcingSignals
        '
        Me.chkExitOnReinforcingSignals.AutoSize = True
        Me.chkExitOnReinforcingSignals.Location = New System.Drawing.Point(7, 36)
        Me.chkExitOnReinforcingSignals.Name = "chkExitOnReinforcingSignals"
        Me.chkExitOnReinforcingSignals.Size = New System.Drawing.Size(139, 17)
        Me.chkExitOnReinforcingSignals.TabIndex = 1
        Me.chkExitOnReinforcingSignals.Text = "Use Reinforcing Signals"
        Me.chkExitOnReinforcingSignals.UseVisualStyleBackColor = True
        '
        'chkExitOnReversingSignals
        '
        Me.chkExitOnReversingSignals.AutoSize = True
        Me.chkExitOnReversingSignals.Location = New System.Drawing.Point(7, 17)
        Me.chkExitOnReversingSignals.Name = "chkExitOnReversingSignals"
        Me.chkExitOnReversingSignals.Size = New System.Drawing.Size(133, 17)
        Me.chkExitOnReversingSignals.TabIndex = 0
        Me.chkExitOnReversingSignals.Text = "Use Reversing Signals"
        Me.chkExitOnReversingSignals.UseVisualStyleBackColor = True
        '
        'lblctlBlockVoting1
        '
        Me.lblctlBlockVoting1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblctlBlockVoting1.Location = New System.Drawing.Point(3, 0)
        Me.lblctlBlockVoting1.Name = "lblctlBlockVoting1"
        Me.lblctlBlockVoting1.Size = New System.Drawing.Size(364, 341)
        Me.lblctlBlockVoting1.TabIndex = 3
        Me.lblctlBlockVoting1.Text = "ctlBlockVoting1"
        Me.lblctlBlockVoting1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlBlockVoting1.Visible = False
        '
        'frmStrategyManager
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(380, 474)
        Me.Controls.Add(Me.tabMain)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Name = "frmStrategyManager"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "frmStrategyManager"
        Me.tabMain.ResumeLayout(False)
        Me.tabPerformance.ResumeLayout(False)
        Me.tabSignalGeneration.ResumeLayout(False)
        Me.fraExitGeneration.ResumeLayout(False)
        Me.fraExitGeneration.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
#End Region
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents tabMain As System.Windows.Forms.TabControl
    Friend WithEvents tabPerformance As System.Windows.Forms.TabPage
    Friend WithEvents tabSignalGeneration As System.Windows.Forms.TabPage
    Friend WithEvents lblctlBlockSystemRanking1 As System.Windows.Forms.Label
    Friend WithEvents fraExitGeneration As System.Windows.Forms.GroupBox
    Friend WithEvents chkExitOnReinforcingSignals As System.Windows.Forms.CheckBox
    Friend WithEvents chkExitOnReversingSignals As System.Windows.Forms.CheckBox
    Friend WithEvents lblctlBlockVoting1 As System.Windows.Forms.Label
End Class
