<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlGroupTraderSettings
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.chkNewSignals = New System.Windows.Forms.CheckBox()
        Me.chkWeightedVoting = New System.Windows.Forms.CheckBox()
        Me.chkAnalyzeTopMembers = New System.Windows.Forms.CheckBox()
        Me.optAll = New System.Windows.Forms.RadioButton()
        Me.chkRunStrategiesOnGroupSymbols = New System.Windows.Forms.CheckBox()
        Me.optMajority = New System.Windows.Forms.RadioButton()
        Me.txtPercent = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.optPercent = New System.Windows.Forms.RadioButton()
        Me.txtTopCharts = New System.Windows.Forms.TextBox()
        Me.lblPercent = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmbSortField = New System.Windows.Forms.ComboBox()
        Me.lblVotingTolerance = New System.Windows.Forms.Label()
        Me.txtLoopback = New System.Windows.Forms.TextBox()
        Me.lblBars = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.chkPlotETFOnly = New System.Windows.Forms.CheckBox()
        Me.chkFastPlotting = New System.Windows.Forms.CheckBox()
        Me.chkPlotGroupChart = New System.Windows.Forms.CheckBox()
        Me.grpCorrelationParams = New System.Windows.Forms.GroupBox()
        Me.txtCorrelationSecandPeriods = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtCorrelationEMAPeriods = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtCorrelationPeriods = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.grpBetaParams = New System.Windows.Forms.GroupBox()
        Me.txtBetaCorrelationPeriods = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.grpRelativeStrengthParams = New System.Windows.Forms.GroupBox()
        Me.txtRelativeStrenghtPeriods = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.grpCorrelationParams.SuspendLayout()
        Me.grpBetaParams.SuspendLayout()
        Me.grpRelativeStrengthParams.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.chkNewSignals)
        Me.GroupBox3.Controls.Add(Me.chkWeightedVoting)
        Me.GroupBox3.Controls.Add(Me.chkAnalyzeTopMembers)
        Me.GroupBox3.Controls.Add(Me.optAll)
        Me.GroupBox3.Controls.Add(Me.chkRunStrategiesOnGroupSymbols)
        Me.GroupBox3.Controls.Add(Me.optMajority)
        Me.GroupBox3.Controls.Add(Me.txtPercent)
        Me.GroupBox3.Controls.Add(Me.Label2)
        Me.GroupBox3.Controls.Add(Me.optPercent)
        Me.GroupBox3.Controls.Add(Me.txtTopCharts)
        Me.GroupBox3.Controls.Add(Me.lblPercent)
        Me.GroupBox3.Controls.Add(Me.Label3)
        Me.GroupBox3.Controls.Add(Me.Label1)
        Me.GroupBox3.Controls.Add(Me.cmbSortField)
        Me.GroupBox3.Controls.Add(Me.lblVotingTolerance)
        Me.GroupBox3.Controls.Add(Me.txtLoopback)
        Me.GroupBox3.Controls.Add(Me.lblBars)
        Me.GroupBox3.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(386, 232)
        Me.GroupBox3.TabIndex = 16
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Signal Generation Settings"
        '
        'chkNewSignals
        '
        Me.chkNewSignals.Location = New System.Drawing.Point(191, 124)
        Me.chkNewSignals.Name = "chkNewSignals"
        Me.chkNewSignals.Size = New System.Drawing.Size(138, 16)
        Me.chkNewSignals.TabIndex = 23
        Me.chkNewSignals.Text = "Use Only New and Reinforcing Signals"
        Me.chkNewSignals.Visible = False
        '
        'chkWeightedVoting
        '
        Me.chkWeightedVoting.Location = New System.Drawing.Point(21, 208)
        Me.chkWeightedVoting.Name = "chkWeightedVoting"
        Me.chkWeightedVoting.Size = New System.Drawing.Size(168, 16)
        Me.chkWeightedVoting.TabIndex = 17
        Me.chkWeightedVoting.Text = "Use weighted voting"
        '
        'chkAnalyzeTopMembers
        '
        Me.chkAnalyzeTopMembers.Location = New System.Drawing.Point(8, 124)
        Me.chkAnalyzeTopMembers.Name = "chkAnalyzeTopMembers"
        Me.chkAnalyzeTopMembers.Size = New System.Drawing.Size(168, 16)
        Me.chkAnalyzeTopMembers.TabIndex = 5
        Me.chkAnalyzeTopMembers.Text = "Analyze Top Members Only"
        '
        'optAll
        '
        Me.optAll.Location = New System.Drawing.Point(8, 166)
        Me.optAll.Name = "optAll"
        Me.optAll.Size = New System.Drawing.Size(353, 16)
        Me.optAll.TabIndex = 7
        Me.optAll.Text = "All selected charts must fire Long (or Short)"
        '
        'chkRunStrategiesOnGroupSymbols
        '
        Me.chkRunStrategiesOnGroupSymbols.Location = New System.Drawing.Point(8, 20)
        Me.chkRunStrategiesOnGroupSymbols.Name = "chkRunStrategiesOnGroupSymbols"
        Me.chkRunStrategiesOnGroupSymbols.Size = New System.Drawing.Size(346, 20)
        Me.chkRunStrategiesOnGroupSymbols.TabIndex = 1
        Me.chkRunStrategiesOnGroupSymbols.Text = "Run Strategies on Group Symbols"
        '
        'optMajority
        '
        Me.optMajority.Location = New System.Drawing.Point(8, 146)
        Me.optMajority.Name = "optMajority"
        Me.optMajority.Size = New System.Drawing.Size(332, 16)
        Me.optMajority.TabIndex = 6
        Me.optMajority.Text = "&Majority of Longs (or Shorts)"
        '
        'txtPercent
        '
        Me.txtPercent.Location = New System.Drawing.Point(84, 182)
        Me.txtPercent.MaxLength = 3
        Me.txtPercent.Name = "txtPercent"
        Me.txtPercent.Size = New System.Drawing.Size(28, 20)
        Me.txtPercent.TabIndex = 9
        Me.txtPercent.Text = "0"
        Me.txtPercent.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(154, 76)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(112, 16)
        Me.Label2.TabIndex = 22
        Me.Label2.Text = "members"
        '
        'optPercent
        '
        Me.optPercent.Location = New System.Drawing.Point(8, 186)
        Me.optPercent.Name = "optPercent"
        Me.optPercent.Size = New System.Drawing.Size(88, 16)
        Me.optPercent.TabIndex = 8
        Me.optPercent.Text = "At &Least"
        '
        'txtTopCharts
        '
        Me.txtTopCharts.Location = New System.Drawing.Point(106, 72)
        Me.txtTopCharts.MaxLength = 5
        Me.txtTopCharts.Name = "txtTopCharts"
        Me.txtTopCharts.Size = New System.Drawing.Size(40, 20)
        Me.txtTopCharts.TabIndex = 3
        Me.txtTopCharts.Text = "0"
        Me.txtTopCharts.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblPercent
        '
        Me.lblPercent.Location = New System.Drawing.Point(118, 186)
        Me.lblPercent.Name = "lblPercent"
        Me.lblPercent.Size = New System.Drawing.Size(261, 16)
        Me.lblPercent.TabIndex = 16
        Me.lblPercent.Text = "% of the charts must fire Long (or Short)"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(6, 76)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(104, 16)
        Me.Label3.TabIndex = 21
        Me.Label3.Text = "Base signal on top:"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(6, 48)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(92, 16)
        Me.Label1.TabIndex = 18
        Me.Label1.Text = "Sort On:"
        '
        'cmbSortField
        '
        Me.cmbSortField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSortField.Location = New System.Drawing.Point(106, 44)
        Me.cmbSortField.Name = "cmbSortField"
        Me.cmbSortField.Size = New System.Drawing.Size(164, 21)
        Me.cmbSortField.TabIndex = 2
        '
        'lblVotingTolerance
        '
        Me.lblVotingTolerance.Location = New System.Drawing.Point(6, 100)
        Me.lblVotingTolerance.Name = "lblVotingTolerance"
        Me.lblVotingTolerance.Size = New System.Drawing.Size(96, 16)
        Me.lblVotingTolerance.TabIndex = 2
        Me.lblVotingTolerance.Text = "Lookback period:"
        '
        'txtLoopback
        '
        Me.txtLoopback.Location = New System.Drawing.Point(106, 96)
        Me.txtLoopback.MaxLength = 5
        Me.txtLoopback.Name = "txtLoopback"
        Me.txtLoopback.Size = New System.Drawing.Size(40, 20)
        Me.txtLoopback.TabIndex = 4
        Me.txtLoopback.Text = "0"
        Me.txtLoopback.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblBars
        '
        Me.lblBars.Location = New System.Drawing.Point(154, 100)
        Me.lblBars.Name = "lblBars"
        Me.lblBars.Size = New System.Drawing.Size(112, 16)
        Me.lblBars.TabIndex = 17
        Me.lblBars.Text = "bars"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.chkPlotETFOnly)
        Me.GroupBox2.Controls.Add(Me.chkFastPlotting)
        Me.GroupBox2.Controls.Add(Me.chkPlotGroupChart)
        Me.GroupBox2.Location = New System.Drawing.Point(3, 238)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(386, 85)
        Me.GroupBox2.TabIndex = 15
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Plot Settings"
        '
        'chkPlotETFOnly
        '
        Me.chkPlotETFOnly.Location = New System.Drawing.Point(8, 62)
        Me.chkPlotETFOnly.Name = "chkPlotETFOnly"
        Me.chkPlotETFOnly.Size = New System.Drawing.Size(346, 20)
        Me.chkPlotETFOnly.TabIndex = 12
        Me.chkPlotETFOnly.Text = "Plot ETF Symbol Only"
        '
        'chkFastPlotting
        '
        Me.chkFastPlotting.Location = New System.Drawing.Point(8, 38)
        Me.chkFastPlotting.Name = "chkFastPlotting"
        Me.chkFastPlotting.Size = New System.Drawing.Size(346, 20)
        Me.chkFastPlotting.TabIndex = 11
        Me.chkFastPlotting.Text = "Enable Fast Plotting (No Voting on Members)"
        '
        'chkPlotGroupChart
        '
        Me.chkPlotGroupChart.Location = New System.Drawing.Point(8, 16)
        Me.chkPlotGroupChart.Name = "chkPlotGroupChart"
        Me.chkPlotGroupChart.Size = New System.Drawing.Size(346, 20)
        Me.chkPlotGroupChart.TabIndex = 10
        Me.chkPlotGroupChart.Text = "Always Plot the Group Chart when Plotting the Members"
        '
        'grpCorrelationParams
        '
        Me.grpCorrelationParams.Controls.Add(Me.txtCorrelationSecandPeriods)
        Me.grpCorrelationParams.Controls.Add(Me.Label6)
        Me.grpCorrelationParams.Controls.Add(Me.txtCorrelationEMAPeriods)
        Me.grpCorrelationParams.Controls.Add(Me.Label5)
        Me.grpCorrelationParams.Controls.Add(Me.txtCorrelationPeriods)
        Me.grpCorrelationParams.Controls.Add(Me.Label4)
        Me.grpCorrelationParams.Location = New System.Drawing.Point(3, 326)
        Me.grpCorrelationParams.Name = "grpCorrelationParams"
        Me.grpCorrelationParams.Size = New System.Drawing.Size(386, 86)
        Me.grpCorrelationParams.TabIndex = 17
        Me.grpCorrelationParams.TabStop = False
        Me.grpCorrelationParams.Text = "Custom Correlation Parameters"
        '
        'txtCorrelationSecandPeriods
        '
        Me.txtCorrelationSecandPeriods.Location = New System.Drawing.Point(215, 59)
        Me.txtCorrelationSecandPeriods.MaxLength = 5
        Me.txtCorrelationSecandPeriods.Name = "txtCorrelationSecandPeriods"
        Me.txtCorrelationSecandPeriods.Size = New System.Drawing.Size(40, 20)
        Me.txtCorrelationSecandPeriods.TabIndex = 26
        Me.txtCorrelationSecandPeriods.Text = "0"
        Me.txtCorrelationSecandPeriods.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(17, 62)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(82, 13)
        Me.Label6.TabIndex = 27
        Me.Label6.Text = "Secant Periods:"
        '
        'txtCorrelationEMAPeriods
        '
        Me.txtCorrelationEMAPeriods.Location = New System.Drawing.Point(215, 37)
        Me.txtCorrelationEMAPeriods.MaxLength = 5
        Me.txtCorrelationEMAPeriods.Name = "txtCorrelationEMAPeriods"
        Me.txtCorrelationEMAPeriods.Size = New System.Drawing.Size(40, 20)
        Me.txtCorrelationEMAPeriods.TabIndex = 24
        Me.txtCorrelationEMAPeriods.Text = "0"
        Me.txtCorrelationEMAPeriods.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(17, 40)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(187, 13)
        Me.Label5.TabIndex = 25
        Me.Label5.Text = "Exponential Moving Average  Periods:"
        '
        'txtCorrelationPeriods
        '
        Me.txtCorrelationPeriods.Location = New System.Drawing.Point(215, 16)
        Me.txtCorrelationPeriods.MaxLength = 5
        Me.txtCorrelationPeriods.Name = "txtCorrelationPeriods"
        Me.txtCorrelationPeriods.Size = New System.Drawing.Size(40, 20)
        Me.txtCorrelationPeriods.TabIndex = 22
        Me.txtCorrelationPeriods.Text = "0"
        Me.txtCorrelationPeriods.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(17, 19)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(98, 13)
        Me.Label4.TabIndex = 23
        Me.Label4.Text = "Correlation Periods:"
        '
        'grpBetaParams
        '
        Me.grpBetaParams.Controls.Add(Me.txtBetaCorrelationPeriods)
        Me.grpBetaParams.Controls.Add(Me.Label9)
        Me.grpBetaParams.Location = New System.Drawing.Point(3, 414)
        Me.grpBetaParams.Name = "grpBetaParams"
        Me.grpBetaParams.Size = New System.Drawing.Size(386, 43)
        Me.grpBetaParams.TabIndex = 18
        Me.grpBetaParams.TabStop = False
        Me.grpBetaParams.Text = "Custom Beta Parameters"
        '
        'txtBetaCorrelationPeriods
        '
        Me.txtBetaCorrelationPeriods.Location = New System.Drawing.Point(215, 16)
        Me.txtBetaCorrelationPeriods.MaxLength = 5
        Me.txtBetaCorrelationPeriods.Name = "txtBetaCorrelationPeriods"
        Me.txtBetaCorrelationPeriods.Size = New System.Drawing.Size(40, 20)
        Me.txtBetaCorrelationPeriods.TabIndex = 22
        Me.txtBetaCorrelationPeriods.Text = "0"
        Me.txtBetaCorrelationPeriods.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(17, 19)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(104, 16)
        Me.Label9.TabIndex = 23
        Me.Label9.Text = "Correlation Periods:"
        '
        'grpRelativeStrengthParams
        '
        Me.grpRelativeStrengthParams.Controls.Add(Me.txtRelativeStrenghtPeriods)
        Me.grpRelativeStrengthParams.Controls.Add(Me.Label7)
        Me.grpRelativeStrengthParams.Location = New System.Drawing.Point(3, 459)
        Me.grpRelativeStrengthParams.Name = "grpRelativeStrengthParams"
        Me.grpRelativeStrengthParams.Size = New System.Drawing.Size(386, 43)
        Me.grpRelativeStrengthParams.TabIndex = 19
        Me.grpRelativeStrengthParams.TabStop = False
        Me.grpRelativeStrengthParams.Text = "Custom Relative-Strength Parameters"
        '
        'txtRelativeStrenghtPeriods
        '
        Me.txtRelativeStrenghtPeriods.Location = New System.Drawing.Point(215, 16)
        Me.txtRelativeStrenghtPeriods.MaxLength = 5
        Me.txtRelativeStrenghtPeriods.Name = "txtRelativeStrenghtPeriods"
        Me.txtRelativeStrenghtPeriods.Size = New System.Drawing.Size(40, 20)
        Me.txtRelativeStrenghtPeriods.TabIndex = 22
        Me.txtRelativeStrenghtPeriods.Text = "0"
        Me.txtRelativeStrenghtPeriods.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(17, 19)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(130, 13)
        Me.Label7.TabIndex = 23
        Me.Label7.Text = "Relative Strength Periods:"
        '
        'ctlGroupTraderSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.grpRelativeStrengthParams)
        Me.Controls.Add(Me.grpBetaParams)
        Me.Controls.Add(Me.grpCorrelationParams)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Name = "ctlGroupTraderSettings"
        Me.Size = New System.Drawing.Size(392, 505)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.grpCorrelationParams.ResumeLayout(False)
        Me.grpCorrelationParams.PerformLayout()
        Me.grpBetaParams.ResumeLayout(False)
        Me.grpBetaParams.PerformLayout()
        Me.grpRelativeStrengthParams.ResumeLayout(False)
        Me.grpRelativeStrengthParams.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents chkRunStrategiesOnGroupSymbols As System.Windows.Forms.CheckBox
    Friend WithEvents chkAnalyzeTopMembers As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtTopCharts As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmbSortField As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblBars As System.Windows.Forms.Label
    Friend WithEvents txtLoopback As System.Windows.Forms.TextBox
    Friend WithEvents lblVotingTolerance As System.Windows.Forms.Label
    Friend WithEvents optAll As System.Windows.Forms.RadioButton
    Friend WithEvents optMajority As System.Windows.Forms.RadioButton
    Friend WithEvents txtPercent As System.Windows.Forms.TextBox
    Friend WithEvents optPercent As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents chkFastPlotting As System.Windows.Forms.CheckBox
    Friend WithEvents chkPlotGroupChart As System.Windows.Forms.CheckBox
    Private WithEvents lblPercent As System.Windows.Forms.Label
    Friend WithEvents chkWeightedVoting As System.Windows.Forms.CheckBox
    Friend WithEvents chkNewSignals As System.Windows.Forms.CheckBox
    Friend WithEvents chkPlotETFOnly As System.Windows.Forms.CheckBox
    Friend WithEvents grpCorrelationParams As System.Windows.Forms.GroupBox
    Friend WithEvents txtCorrelationPeriods As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtCorrelationEMAPeriods As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtCorrelationSecandPeriods As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents grpBetaParams As System.Windows.Forms.GroupBox
    Friend WithEvents txtBetaCorrelationPeriods As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents grpRelativeStrengthParams As System.Windows.Forms.GroupBox
    Friend WithEvents txtRelativeStrenghtPeriods As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label

End Class
