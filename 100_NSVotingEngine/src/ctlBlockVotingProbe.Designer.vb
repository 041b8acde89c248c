Partial Class ctlBlockVotingProbe
    Inherits CallaRo.ctlBase

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents fraConflictResolution As System.Windows.Forms.GroupBox
    Friend WithEvents picConflictResolution As System.Windows.Forms.PictureBox
    Friend WithEvents lblConflictResolution As System.Windows.Forms.Label
    Friend WithEvents fraVotingMethod As System.Windows.Forms.GroupBox
    Friend WithEvents picVotingMethod As System.Windows.Forms.PictureBox
    Friend WithEvents lblVotingMethod As System.Windows.Forms.Label
    Friend WithEvents fraSignals As System.Windows.Forms.GroupBox
    Friend WithEvents lblNumSignals As System.Windows.Forms.Label
    Friend WithEvents LblNumSources As System.Windows.Forms.Label
    Friend WithEvents lblNumShorts As System.Windows.Forms.Label
    Friend WithEvents lblNumLongs As System.Windows.Forms.Label
    Friend WithEvents tdbVotedSignals As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents lblLookbackPeriod As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctlBlockVotingProbe))
        Me.fraConflictResolution = New System.Windows.Forms.GroupBox()
        Me.picConflictResolution = New System.Windows.Forms.PictureBox()
        Me.lblConflictResolution = New System.Windows.Forms.Label()
        Me.fraVotingMethod = New System.Windows.Forms.GroupBox()
        Me.picVotingMethod = New System.Windows.Forms.PictureBox()
        Me.lblVotingMethod = New System.Windows.Forms.Label()
        Me.fraSignals = New System.Windows.Forms.GroupBox()
        Me.lblLookbackPeriod = New System.Windows.Forms.Label()
        Me.lblNumSignals = New System.Windows.Forms.Label()
        Me.LblNumSources = New System.Windows.Forms.Label()
        Me.lblNumShorts = New System.Windows.Forms.Label()
        Me.lblNumLongs = New System.Windows.Forms.Label()
        Me.tdbVotedSignals = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.fraConflictResolution.SuspendLayout()
        CType(Me.picConflictResolution, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraVotingMethod.SuspendLayout()
        CType(Me.picVotingMethod, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraSignals.SuspendLayout()
        CType(Me.tdbVotedSignals, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'fraConflictResolution
        '
        Me.fraConflictResolution.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraConflictResolution.Controls.Add(Me.picConflictResolution)
        Me.fraConflictResolution.Controls.Add(Me.lblConflictResolution)
        Me.fraConflictResolution.Location = New System.Drawing.Point(4, 364)
        Me.fraConflictResolution.Name = "fraConflictResolution"
        Me.fraConflictResolution.Size = New System.Drawing.Size(384, 64)
        Me.fraConflictResolution.TabIndex = 21
        Me.fraConflictResolution.TabStop = False
        Me.fraConflictResolution.Text = "Conflict Resolution"
        '
        'picConflictResolution
        '
        Me.picConflictResolution.Location = New System.Drawing.Point(12, 32)
        Me.picConflictResolution.Name = "picConflictResolution"
        Me.picConflictResolution.Size = New System.Drawing.Size(16, 16)
        Me.picConflictResolution.TabIndex = 14
        Me.picConflictResolution.TabStop = False
        '
        'lblConflictResolution
        '
        Me.lblConflictResolution.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblConflictResolution.Location = New System.Drawing.Point(36, 20)
        Me.lblConflictResolution.Name = "lblConflictResolution"
        Me.lblConflictResolution.Size = New System.Drawing.Size(344, 40)
        Me.lblConflictResolution.TabIndex = 13
        Me.lblConflictResolution.Text = "Conflict resolution method goes here"
        '
        'fraVotingMethod
        '
        Me.fraVotingMethod.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraVotingMethod.Controls.Add(Me.picVotingMethod)
        Me.fraVotingMethod.Controls.Add(Me.lblVotingMethod)
        Me.fraVotingMethod.Location = New System.Drawing.Point(4, 296)
        Me.fraVotingMethod.Name = "fraVotingMethod"
        Me.fraVotingMethod.Size = New System.Drawing.Size(384, 64)
        Me.fraVotingMethod.TabIndex = 22
        Me.fraVotingMethod.TabStop = False
        Me.fraVotingMethod.Text = "Voting Method"
        '
        'picVotingMethod
        '
        Me.picVotingMethod.Location = New System.Drawing.Point(12, 32)
        Me.picVotingMethod.Name = "picVotingMethod"
        Me.picVotingMethod.Size = New System.Drawing.Size(16, 16)
        Me.picVotingMethod.TabIndex = 17
        Me.picVotingMethod.TabStop = False
        '
        'lblVotingMethod
        '
        Me.lblVotingMethod.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblVotingMethod.Location = New System.Drawing.Point(36, 20)
        Me.lblVotingMethod.Name = "lblVotingMethod"
        Me.lblVotingMethod.Size = New System.Drawing.Size(344, 40)
        Me.lblVotingMethod.TabIndex = 16
        Me.lblVotingMethod.Text = "Voting method goes here"
        '
        'fraSignals
        '
        Me.fraSignals.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraSignals.Controls.Add(Me.lblLookbackPeriod)
        Me.fraSignals.Controls.Add(Me.lblNumSignals)
        Me.fraSignals.Controls.Add(Me.LblNumSources)
        Me.fraSignals.Controls.Add(Me.lblNumShorts)
        Me.fraSignals.Controls.Add(Me.lblNumLongs)
        Me.fraSignals.Controls.Add(Me.tdbVotedSignals)
        Me.fraSignals.Controls.Add(Me.fraVotingMethod)
        Me.fraSignals.Controls.Add(Me.fraConflictResolution)
        Me.fraSignals.Location = New System.Drawing.Point(0, 0)
        Me.fraSignals.Name = "fraSignals"
        Me.fraSignals.Size = New System.Drawing.Size(392, 432)
        Me.fraSignals.TabIndex = 23
        Me.fraSignals.TabStop = False
        Me.fraSignals.Text = "Signals"
        '
        'lblLookbackPeriod
        '
        Me.lblLookbackPeriod.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblLookbackPeriod.Location = New System.Drawing.Point(8, 274)
        Me.lblLookbackPeriod.Name = "lblLookbackPeriod"
        Me.lblLookbackPeriod.Size = New System.Drawing.Size(160, 15)
        Me.lblLookbackPeriod.TabIndex = 20
        Me.lblLookbackPeriod.Text = "Lookback Period:"
        '
        'lblNumSignals
        '
        Me.lblNumSignals.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblNumSignals.Location = New System.Drawing.Point(8, 242)
        Me.lblNumSignals.Name = "lblNumSignals"
        Me.lblNumSignals.Size = New System.Drawing.Size(160, 16)
        Me.lblNumSignals.TabIndex = 19
        Me.lblNumSignals.Text = "# of Signals:"
        '
        'LblNumSources
        '
        Me.LblNumSources.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LblNumSources.Location = New System.Drawing.Point(8, 258)
        Me.LblNumSources.Name = "LblNumSources"
        Me.LblNumSources.Size = New System.Drawing.Size(160, 16)
        Me.LblNumSources.TabIndex = 16
        Me.LblNumSources.Text = "# of Sources:"
        '
        'lblNumShorts
        '
        Me.lblNumShorts.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblNumShorts.Location = New System.Drawing.Point(208, 258)
        Me.lblNumShorts.Name = "lblNumShorts"
        Me.lblNumShorts.Size = New System.Drawing.Size(180, 16)
        Me.lblNumShorts.TabIndex = 15
        Me.lblNumShorts.Text = "# of Short Signals:"
        '
        'lblNumLongs
        '
        Me.lblNumLongs.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblNumLongs.Location = New System.Drawing.Point(208, 242)
        Me.lblNumLongs.Name = "lblNumLongs"
        Me.lblNumLongs.Size = New System.Drawing.Size(180, 16)
        Me.lblNumLongs.TabIndex = 14
        Me.lblNumLongs.Text = "# of Long Signals:"
        '
        'tdbVotedSignals
        '
        Me.tdbVotedSignals.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tdbVotedSignals.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tdbVotedSignals.ExtendRightColumn = True
        Me.tdbVotedSignals.FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Standard
        Me.tdbVotedSignals.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbVotedSignals.Images.Add(CType(resources.GetObject("tdbVotedSignals.Images"), System.Drawing.Image))
        Me.tdbVotedSignals.Location = New System.Drawing.Point(4, 14)
        Me.tdbVotedSignals.Name = "tdbVotedSignals"
        Me.tdbVotedSignals.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbVotedSignals.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbVotedSignals.PreviewInfo.ZoomFactor = 75.0R
        Me.tdbVotedSignals.PrintInfo.PageSettings = CType(resources.GetObject("tdbVotedSignals.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbVotedSignals.RecordSelectors = False
        Me.tdbVotedSignals.Size = New System.Drawing.Size(384, 224)
        Me.tdbVotedSignals.TabIndex = 13
        Me.tdbVotedSignals.PropBag = resources.GetString("tdbVotedSignals.PropBag")
        '
        'ctlBlockVotingProbe
        '
        Me.Controls.Add(Me.fraSignals)
        Me.Name = "ctlBlockVotingProbe"
        Me.Size = New System.Drawing.Size(392, 432)
        Me.fraConflictResolution.ResumeLayout(False)
        CType(Me.picConflictResolution, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraVotingMethod.ResumeLayout(False)
        CType(Me.picVotingMethod, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraSignals.ResumeLayout(False)
        CType(Me.tdbVotedSignals, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
