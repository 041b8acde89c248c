<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlBlockVoting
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
  Friend WithEvents fraVotingTolerance As System.Windows.Forms.GroupBox
  Friend WithEvents lblBars As System.Windows.Forms.Label
  Friend WithEvents txtVotingTolerance As System.Windows.Forms.TextBox
  Friend WithEvents lblVotingTolerance As System.Windows.Forms.Label
  Friend WithEvents fraConflictResolution As System.Windows.Forms.GroupBox
  Friend WithEvents lblAtLeast As System.Windows.Forms.Label
  Friend WithEvents txtConflictPct As System.Windows.Forms.TextBox
  Friend WithEvents optAtLeast As System.Windows.Forms.RadioButton
  Friend WithEvents fraFilter As System.Windows.Forms.GroupBox
  Friend WithEvents optAll As System.Windows.Forms.RadioButton
  Friend WithEvents optAny As System.Windows.Forms.RadioButton
  Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
  Friend WithEvents lblConflict As System.Windows.Forms.Label
  Friend WithEvents txtFilterPct As System.Windows.Forms.TextBox
  Friend WithEvents optPercent As System.Windows.Forms.RadioButton
  Friend WithEvents lblPercent As System.Windows.Forms.Label
  Friend WithEvents optIgnore As System.Windows.Forms.RadioButton
  Friend WithEvents optNeither As System.Windows.Forms.RadioButton
  Friend WithEvents lblVotingMethod As System.Windows.Forms.Label
  Friend WithEvents optBestRank As System.Windows.Forms.RadioButton
  Friend WithEvents optBestAdvisorRating As System.Windows.Forms.RadioButton

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Me.fraVotingTolerance = New System.Windows.Forms.GroupBox()
    Me.lblBars = New System.Windows.Forms.Label()
    Me.txtVotingTolerance = New System.Windows.Forms.TextBox()
    Me.lblVotingTolerance = New System.Windows.Forms.Label()
    Me.fraConflictResolution = New System.Windows.Forms.GroupBox()
    Me.optNeither = New System.Windows.Forms.RadioButton()
    Me.lblConflict = New System.Windows.Forms.Label()
    Me.lblAtLeast = New System.Windows.Forms.Label()
    Me.txtConflictPct = New System.Windows.Forms.TextBox()
    Me.optAtLeast = New System.Windows.Forms.RadioButton()
    Me.optIgnore = New System.Windows.Forms.RadioButton()
    Me.fraFilter = New System.Windows.Forms.GroupBox()
    Me.lblVotingMethod = New System.Windows.Forms.Label()
    Me.optBestRank = New System.Windows.Forms.RadioButton()
    Me.optBestAdvisorRating = New System.Windows.Forms.RadioButton()
    Me.optAll = New System.Windows.Forms.RadioButton()
    Me.optAny = New System.Windows.Forms.RadioButton()
    Me.lblPercent = New System.Windows.Forms.Label()
    Me.txtFilterPct = New System.Windows.Forms.TextBox()
    Me.optPercent = New System.Windows.Forms.RadioButton()
    Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
    Me.fraVotingTolerance.SuspendLayout()
    Me.fraConflictResolution.SuspendLayout()
    Me.fraFilter.SuspendLayout()
    Me.SuspendLayout()
    '
    'fraVotingTolerance
    '
    Me.fraVotingTolerance.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.fraVotingTolerance.Controls.Add(Me.lblBars)
    Me.fraVotingTolerance.Controls.Add(Me.txtVotingTolerance)
    Me.fraVotingTolerance.Controls.Add(Me.lblVotingTolerance)
    Me.fraVotingTolerance.Location = New System.Drawing.Point(0, 0)
    Me.fraVotingTolerance.Name = "fraVotingTolerance"
    Me.fraVotingTolerance.Size = New System.Drawing.Size(380, 48)
    Me.fraVotingTolerance.TabIndex = 3
    Me.fraVotingTolerance.TabStop = False
    Me.fraVotingTolerance.Text = "Voting Tolerance"
    '
    'lblBars
    '
    Me.lblBars.Location = New System.Drawing.Point(160, 24)
    Me.lblBars.Name = "lblBars"
    Me.lblBars.Size = New System.Drawing.Size(112, 16)
    Me.lblBars.TabIndex = 17
    Me.lblBars.Text = "bars"
    '
    'txtVotingTolerance
    '
    Me.txtVotingTolerance.Location = New System.Drawing.Point(112, 20)
    Me.txtVotingTolerance.MaxLength = 5
    Me.txtVotingTolerance.Name = "txtVotingTolerance"
    Me.txtVotingTolerance.Size = New System.Drawing.Size(40, 20)
    Me.txtVotingTolerance.TabIndex = 0
    Me.txtVotingTolerance.Text = "0"
    Me.txtVotingTolerance.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
    '
    'lblVotingTolerance
    '
    Me.lblVotingTolerance.Location = New System.Drawing.Point(8, 24)
    Me.lblVotingTolerance.Name = "lblVotingTolerance"
    Me.lblVotingTolerance.Size = New System.Drawing.Size(96, 16)
    Me.lblVotingTolerance.TabIndex = 2
    Me.lblVotingTolerance.Text = "Lookback period:"
    '
    'fraConflictResolution
    '
    Me.fraConflictResolution.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.fraConflictResolution.Controls.Add(Me.optNeither)
    Me.fraConflictResolution.Controls.Add(Me.lblConflict)
    Me.fraConflictResolution.Controls.Add(Me.lblAtLeast)
    Me.fraConflictResolution.Controls.Add(Me.txtConflictPct)
    Me.fraConflictResolution.Controls.Add(Me.optAtLeast)
    Me.fraConflictResolution.Controls.Add(Me.optIgnore)
    Me.fraConflictResolution.Location = New System.Drawing.Point(0, 216)
    Me.fraConflictResolution.Name = "fraConflictResolution"
    Me.fraConflictResolution.Size = New System.Drawing.Size(380, 124)
    Me.fraConflictResolution.TabIndex = 5
    Me.fraConflictResolution.TabStop = False
    Me.fraConflictResolution.Text = "Conflict Resolution"
    '
    'optNeither
    '
    Me.optNeither.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.optNeither.AutoCheck = False
    Me.optNeither.Location = New System.Drawing.Point(8, 60)
    Me.optNeither.Name = "optNeither"
    Me.optNeither.Size = New System.Drawing.Size(368, 16)
    Me.optNeither.TabIndex = 1
    Me.optNeither.Text = "&Do not generate a signal"
    '
    'lblConflict
    '
    Me.lblConflict.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.lblConflict.Location = New System.Drawing.Point(8, 20)
    Me.lblConflict.Name = "lblConflict"
    Me.lblConflict.Size = New System.Drawing.Size(368, 16)
    Me.lblConflict.TabIndex = 5
    Me.lblConflict.Text = "In the event of conflicting signals within the Lookback Period,"
    '
    'lblAtLeast
    '
    Me.lblAtLeast.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.lblAtLeast.Location = New System.Drawing.Point(160, 80)
    Me.lblAtLeast.Name = "lblAtLeast"
    Me.lblAtLeast.Size = New System.Drawing.Size(216, 40)
    Me.lblAtLeast.TabIndex = 4
    Me.lblAtLeast.Text = "% of all signals below the Vote Line must fire Long (or Short) in the direction of" & _
        " the signal"
    '
    'txtConflictPct
    '
    Me.txtConflictPct.Location = New System.Drawing.Point(112, 80)
    Me.txtConflictPct.MaxLength = 5
    Me.txtConflictPct.Name = "txtConflictPct"
    Me.txtConflictPct.Size = New System.Drawing.Size(40, 20)
    Me.txtConflictPct.TabIndex = 3
    Me.txtConflictPct.Text = "70"
    Me.txtConflictPct.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
    '
    'optAtLeast
    '
    Me.optAtLeast.AutoCheck = False
    Me.optAtLeast.Location = New System.Drawing.Point(8, 80)
    Me.optAtLeast.Name = "optAtLeast"
    Me.optAtLeast.Size = New System.Drawing.Size(88, 16)
    Me.optAtLeast.TabIndex = 2
    Me.optAtLeast.Text = "A&t least"
    '
    'optIgnore
    '
    Me.optIgnore.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.optIgnore.AutoCheck = False
    Me.optIgnore.Location = New System.Drawing.Point(8, 40)
    Me.optIgnore.Name = "optIgnore"
    Me.optIgnore.Size = New System.Drawing.Size(368, 16)
    Me.optIgnore.TabIndex = 0
    Me.optIgnore.Text = "&Generate signals anyway (ignore the conflict)"
    '
    'fraFilter
    '
    Me.fraFilter.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.fraFilter.Controls.Add(Me.lblVotingMethod)
    Me.fraFilter.Controls.Add(Me.optBestRank)
    Me.fraFilter.Controls.Add(Me.optBestAdvisorRating)
    Me.fraFilter.Controls.Add(Me.optAll)
    Me.fraFilter.Controls.Add(Me.optAny)
    Me.fraFilter.Controls.Add(Me.lblPercent)
    Me.fraFilter.Controls.Add(Me.txtFilterPct)
    Me.fraFilter.Controls.Add(Me.optPercent)
    Me.fraFilter.Location = New System.Drawing.Point(0, 52)
    Me.fraFilter.Name = "fraFilter"
    Me.fraFilter.Size = New System.Drawing.Size(380, 160)
    Me.fraFilter.TabIndex = 4
    Me.fraFilter.TabStop = False
    Me.fraFilter.Text = "Voting Method"
    '
    'lblVotingMethod
    '
    Me.lblVotingMethod.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.lblVotingMethod.Location = New System.Drawing.Point(8, 16)
    Me.lblVotingMethod.Name = "lblVotingMethod"
    Me.lblVotingMethod.Size = New System.Drawing.Size(368, 16)
    Me.lblVotingMethod.TabIndex = 17
    Me.lblVotingMethod.Text = "Generate Vote Line signals using:"
    '
    'optBestRank
    '
    Me.optBestRank.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.optBestRank.AutoCheck = False
    Me.optBestRank.Location = New System.Drawing.Point(8, 56)
    Me.optBestRank.Name = "optBestRank"
    Me.optBestRank.Size = New System.Drawing.Size(368, 16)
    Me.optBestRank.TabIndex = 1
    Me.optBestRank.Text = "&Best signal according to Strategy Rank"
    '
    'optBestAdvisorRating
    '
    Me.optBestAdvisorRating.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.optBestAdvisorRating.AutoCheck = False
    Me.optBestAdvisorRating.Location = New System.Drawing.Point(8, 36)
    Me.optBestAdvisorRating.Name = "optBestAdvisorRating"
    Me.optBestAdvisorRating.Size = New System.Drawing.Size(368, 16)
    Me.optBestAdvisorRating.TabIndex = 0
    Me.optBestAdvisorRating.Text = "B&est signal according to Advisor Rating"
    '
    'optAll
    '
    Me.optAll.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.optAll.AutoCheck = False
    Me.optAll.Location = New System.Drawing.Point(8, 96)
    Me.optAll.Name = "optAll"
    Me.optAll.Size = New System.Drawing.Size(368, 16)
    Me.optAll.TabIndex = 3
    Me.optAll.Text = "All strategies below Vote Line must fire Long (or Short)"
    '
    'optAny
    '
    Me.optAny.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.optAny.AutoCheck = False
    Me.optAny.Location = New System.Drawing.Point(8, 76)
    Me.optAny.Name = "optAny"
    Me.optAny.Size = New System.Drawing.Size(368, 16)
    Me.optAny.TabIndex = 2
    Me.optAny.Text = "&Majority of Longs (or Shorts)"
    '
    'lblPercent
    '
    Me.lblPercent.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.lblPercent.Location = New System.Drawing.Point(156, 116)
    Me.lblPercent.Name = "lblPercent"
    Me.lblPercent.Size = New System.Drawing.Size(220, 40)
    Me.lblPercent.TabIndex = 16
    Me.lblPercent.Text = "% of all strategies below the Vote Line must fire Long (or Short)"
    '
    'txtFilterPct
    '
    Me.txtFilterPct.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.txtFilterPct.Location = New System.Drawing.Point(112, 112)
    Me.txtFilterPct.MaxLength = 5
    Me.txtFilterPct.Name = "txtFilterPct"
    Me.txtFilterPct.Size = New System.Drawing.Size(40, 20)
    Me.txtFilterPct.TabIndex = 5
    Me.txtFilterPct.Text = "0"
    Me.txtFilterPct.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
    '
    'optPercent
    '
    Me.optPercent.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.optPercent.AutoCheck = False
    Me.optPercent.Location = New System.Drawing.Point(8, 116)
    Me.optPercent.Name = "optPercent"
    Me.optPercent.Size = New System.Drawing.Size(96, 16)
    Me.optPercent.TabIndex = 4
    Me.optPercent.Text = "At &Least"
    '
    'ToolTip1
    '
    '
    'ctlBlockVoting
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
    Me.Controls.Add(Me.fraVotingTolerance)
    Me.Controls.Add(Me.fraConflictResolution)
    Me.Controls.Add(Me.fraFilter)
    Me.Name = "ctlBlockVoting"
    Me.Size = New System.Drawing.Size(380, 344)
    Me.fraVotingTolerance.ResumeLayout(False)
    Me.fraVotingTolerance.PerformLayout()
    Me.fraConflictResolution.ResumeLayout(False)
    Me.fraConflictResolution.PerformLayout()
    Me.fraFilter.ResumeLayout(False)
    Me.fraFilter.PerformLayout()
    Me.ResumeLayout(False)

  End Sub

End Class
