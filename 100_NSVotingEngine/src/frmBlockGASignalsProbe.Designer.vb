Imports NSVotingEngine
Namespace Global.NSVotingEngine
Partial Class frmBlockGASignalsProbe
 Inherits CallaRo.frmBase

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

 Friend WithEvents cmdOK As System.Windows.Forms.Button
	Friend WithEvents tdbChromosome As C1.Win.C1TrueDBGrid.C1TrueDBGrid
	Friend WithEvents fraFitness As System.Windows.Forms.GroupBox
    Friend WithEvents lblTarget As System.Windows.Forms.Label
  Friend WithEvents fraInformation As System.Windows.Forms.GroupBox
  Friend WithEvents lblInformation As System.Windows.Forms.Label
  Friend WithEvents lblTargetInfo As System.Windows.Forms.Label
  Friend WithEvents cmGeneMenu As System.Windows.Forms.ContextMenu
  Friend WithEvents fraGenes As System.Windows.Forms.GroupBox
  Friend WithEvents lblFitness As System.Windows.Forms.Label
  Friend WithEvents fraRule As System.Windows.Forms.GroupBox
  Friend WithEvents lblRule As System.Windows.Forms.Label
  Friend WithEvents mnuGeneRanges As System.Windows.Forms.MenuItem
  Friend WithEvents lblHits As System.Windows.Forms.Label
  Friend WithEvents lblAPR As System.Windows.Forms.Label
  Friend WithEvents lblProfitPerTrade As System.Windows.Forms.Label
  Friend WithEvents lblHitRate As System.Windows.Forms.Label
  Friend WithEvents picResult As System.Windows.Forms.PictureBox
  Friend WithEvents lblFitnessResult As System.Windows.Forms.Label
  Friend WithEvents lblStdDev As System.Windows.Forms.Label
  Friend WithEvents lblResult As System.Windows.Forms.Label
    Friend WithEvents lblHitsValue As System.Windows.Forms.Label
    Friend WithEvents lblAPRValue As System.Windows.Forms.Label
    Friend WithEvents lblProfitPerTradeValue As System.Windows.Forms.Label
    Friend WithEvents lblStdDevValue As System.Windows.Forms.Label
    Friend WithEvents lblHitRateValue As System.Windows.Forms.Label
    Friend WithEvents lblFitnessResultValue As System.Windows.Forms.Label
    Friend WithEvents lblRuleValue As System.Windows.Forms.Label
    Friend WithEvents cmdScatterPlot As System.Windows.Forms.Button
    Friend WithEvents cmdRuleInfo As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBlockGASignalsProbe))
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.tdbChromosome = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.cmGeneMenu = New System.Windows.Forms.ContextMenu()
        Me.mnuGeneRanges = New System.Windows.Forms.MenuItem()
        Me.fraGenes = New System.Windows.Forms.GroupBox()
        Me.fraFitness = New System.Windows.Forms.GroupBox()
        Me.lblTarget = New System.Windows.Forms.Label()
        Me.lblFitness = New System.Windows.Forms.Label()
        Me.lblTargetInfo = New System.Windows.Forms.Label()
        Me.fraInformation = New System.Windows.Forms.GroupBox()
        Me.lblInformation = New System.Windows.Forms.Label()
        Me.fraRule = New System.Windows.Forms.GroupBox()
        Me.lblHitsValue = New System.Windows.Forms.Label()
        Me.lblAPRValue = New System.Windows.Forms.Label()
        Me.lblProfitPerTradeValue = New System.Windows.Forms.Label()
        Me.lblStdDevValue = New System.Windows.Forms.Label()
        Me.lblHitRateValue = New System.Windows.Forms.Label()
        Me.lblFitnessResultValue = New System.Windows.Forms.Label()
        Me.lblRuleValue = New System.Windows.Forms.Label()
        Me.lblHits = New System.Windows.Forms.Label()
        Me.lblAPR = New System.Windows.Forms.Label()
        Me.lblProfitPerTrade = New System.Windows.Forms.Label()
        Me.lblStdDev = New System.Windows.Forms.Label()
        Me.picResult = New System.Windows.Forms.PictureBox()
        Me.lblResult = New System.Windows.Forms.Label()
        Me.lblHitRate = New System.Windows.Forms.Label()
        Me.lblRule = New System.Windows.Forms.Label()
        Me.lblFitnessResult = New System.Windows.Forms.Label()
        Me.cmdRuleInfo = New System.Windows.Forms.Button()
        Me.cmdScatterPlot = New System.Windows.Forms.Button()
        CType(Me.tdbChromosome, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraGenes.SuspendLayout()
        Me.fraFitness.SuspendLayout()
        Me.fraInformation.SuspendLayout()
        Me.fraRule.SuspendLayout()
        CType(Me.picResult, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(735, 397)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(64, 24)
        Me.cmdOK.TabIndex = 0
        Me.cmdOK.Text = "&OK"
        '
        'tdbChromosome
        '
        Me.tdbChromosome.AllowColMove = False
        Me.tdbChromosome.AllowColSelect = False
        Me.tdbChromosome.AllowRowSelect = False
        Me.tdbChromosome.AllowRowSizing = C1.Win.C1TrueDBGrid.RowSizingEnum.None
        Me.tdbChromosome.AllowUpdate = False
        Me.tdbChromosome.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tdbChromosome.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tdbChromosome.DirectionAfterEnter = C1.Win.C1TrueDBGrid.DirectionAfterEnterEnum.MoveDown
        Me.tdbChromosome.ExtendRightColumn = True
        Me.tdbChromosome.FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Standard
        Me.tdbChromosome.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbChromosome.Images.Add(CType(resources.GetObject("tdbChromosome.Images"), System.Drawing.Image))
        Me.tdbChromosome.Location = New System.Drawing.Point(3, 16)
        Me.tdbChromosome.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
        Me.tdbChromosome.MultiSelect = C1.Win.C1TrueDBGrid.MultiSelectEnum.Simple
        Me.tdbChromosome.Name = "tdbChromosome"
        Me.tdbChromosome.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbChromosome.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbChromosome.PreviewInfo.ZoomFactor = 75
        Me.tdbChromosome.PrintInfo.PageSettings = CType(resources.GetObject("tdbChromosome.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbChromosome.RecordSelectors = False
        Me.tdbChromosome.Size = New System.Drawing.Size(620, 150)
        Me.tdbChromosome.TabIndex = 51
        Me.tdbChromosome.Text = "c"
        Me.tdbChromosome.WrapCellPointer = True
        Me.tdbChromosome.PropBag = resources.GetString("tdbChromosome.PropBag")
        '
        'cmGeneMenu
        '
        Me.cmGeneMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuGeneRanges})
        '
        'mnuGeneRanges
        '
        Me.mnuGeneRanges.Index = 0
        Me.mnuGeneRanges.Text = "View Gene Ranges"
        '
        'fraGenes
        '
        Me.fraGenes.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraGenes.Controls.Add(Me.tdbChromosome)
        Me.fraGenes.Location = New System.Drawing.Point(4, 4)
        Me.fraGenes.Name = "fraGenes"
        Me.fraGenes.Size = New System.Drawing.Size(629, 172)
        Me.fraGenes.TabIndex = 1
        Me.fraGenes.TabStop = False
        Me.fraGenes.Text = "Genes"
        '
        'fraFitness
        '
        Me.fraFitness.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraFitness.Controls.Add(Me.lblTarget)
        Me.fraFitness.Controls.Add(Me.lblFitness)
        Me.fraFitness.Controls.Add(Me.lblTargetInfo)
        Me.fraFitness.Location = New System.Drawing.Point(635, 4)
        Me.fraFitness.Name = "fraFitness"
        Me.fraFitness.Size = New System.Drawing.Size(164, 172)
        Me.fraFitness.TabIndex = 2
        Me.fraFitness.TabStop = False
        Me.fraFitness.Text = "Fitness Function"
        '
        'lblTarget
        '
        Me.lblTarget.Location = New System.Drawing.Point(4, 48)
        Me.lblTarget.Name = "lblTarget"
        Me.lblTarget.Size = New System.Drawing.Size(156, 16)
        Me.lblTarget.TabIndex = 52
        Me.lblTarget.Text = "Target:"
        '
        'lblFitness
        '
        Me.lblFitness.Location = New System.Drawing.Point(4, 24)
        Me.lblFitness.Name = "lblFitness"
        Me.lblFitness.Size = New System.Drawing.Size(156, 16)
        Me.lblFitness.TabIndex = 0
        Me.lblFitness.Text = "Fitness:"
        '
        'lblTargetInfo
        '
        Me.lblTargetInfo.Location = New System.Drawing.Point(4, 72)
        Me.lblTargetInfo.Name = "lblTargetInfo"
        Me.lblTargetInfo.Size = New System.Drawing.Size(156, 16)
        Me.lblTargetInfo.TabIndex = 0
        Me.lblTargetInfo.Text = "Target Information"
        '
        'fraInformation
        '
        Me.fraInformation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraInformation.Controls.Add(Me.lblInformation)
        Me.fraInformation.Location = New System.Drawing.Point(240, 182)
        Me.fraInformation.Name = "fraInformation"
        Me.fraInformation.Size = New System.Drawing.Size(559, 209)
        Me.fraInformation.TabIndex = 4
        Me.fraInformation.TabStop = False
        Me.fraInformation.Text = "Genetic Algorithm Information"
        '
        'lblInformation
        '
        Me.lblInformation.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblInformation.Location = New System.Drawing.Point(4, 16)
        Me.lblInformation.Name = "lblInformation"
        Me.lblInformation.Size = New System.Drawing.Size(551, 185)
        Me.lblInformation.TabIndex = 5
        '
        'fraRule
        '
        Me.fraRule.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.fraRule.Controls.Add(Me.lblHitsValue)
        Me.fraRule.Controls.Add(Me.lblAPRValue)
        Me.fraRule.Controls.Add(Me.lblProfitPerTradeValue)
        Me.fraRule.Controls.Add(Me.lblStdDevValue)
        Me.fraRule.Controls.Add(Me.lblHitRateValue)
        Me.fraRule.Controls.Add(Me.lblFitnessResultValue)
        Me.fraRule.Controls.Add(Me.lblRuleValue)
        Me.fraRule.Controls.Add(Me.lblHits)
        Me.fraRule.Controls.Add(Me.lblAPR)
        Me.fraRule.Controls.Add(Me.lblProfitPerTrade)
        Me.fraRule.Controls.Add(Me.lblStdDev)
        Me.fraRule.Controls.Add(Me.picResult)
        Me.fraRule.Controls.Add(Me.lblResult)
        Me.fraRule.Controls.Add(Me.lblHitRate)
        Me.fraRule.Controls.Add(Me.lblRule)
        Me.fraRule.Controls.Add(Me.lblFitnessResult)
        Me.fraRule.Location = New System.Drawing.Point(4, 182)
        Me.fraRule.Name = "fraRule"
        Me.fraRule.Size = New System.Drawing.Size(232, 209)
        Me.fraRule.TabIndex = 3
        Me.fraRule.TabStop = False
        Me.fraRule.Text = "Rule"
        '
        'lblHitsValue
        '
        Me.lblHitsValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblHitsValue.Location = New System.Drawing.Point(128, 100)
        Me.lblHitsValue.Name = "lblHitsValue"
        Me.lblHitsValue.Size = New System.Drawing.Size(100, 16)
        Me.lblHitsValue.TabIndex = 40
        '
        'lblAPRValue
        '
        Me.lblAPRValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblAPRValue.Location = New System.Drawing.Point(128, 80)
        Me.lblAPRValue.Name = "lblAPRValue"
        Me.lblAPRValue.Size = New System.Drawing.Size(100, 16)
        Me.lblAPRValue.TabIndex = 39
        '
        'lblProfitPerTradeValue
        '
        Me.lblProfitPerTradeValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblProfitPerTradeValue.Location = New System.Drawing.Point(128, 40)
        Me.lblProfitPerTradeValue.Name = "lblProfitPerTradeValue"
        Me.lblProfitPerTradeValue.Size = New System.Drawing.Size(100, 16)
        Me.lblProfitPerTradeValue.TabIndex = 38
        '
        'lblStdDevValue
        '
        Me.lblStdDevValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblStdDevValue.Location = New System.Drawing.Point(128, 120)
        Me.lblStdDevValue.Name = "lblStdDevValue"
        Me.lblStdDevValue.Size = New System.Drawing.Size(100, 16)
        Me.lblStdDevValue.TabIndex = 37
        '
        'lblHitRateValue
        '
        Me.lblHitRateValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblHitRateValue.Location = New System.Drawing.Point(128, 60)
        Me.lblHitRateValue.Name = "lblHitRateValue"
        Me.lblHitRateValue.Size = New System.Drawing.Size(100, 16)
        Me.lblHitRateValue.TabIndex = 36
        '
        'lblFitnessResultValue
        '
        Me.lblFitnessResultValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblFitnessResultValue.Location = New System.Drawing.Point(128, 140)
        Me.lblFitnessResultValue.Name = "lblFitnessResultValue"
        Me.lblFitnessResultValue.Size = New System.Drawing.Size(100, 16)
        Me.lblFitnessResultValue.TabIndex = 35
        '
        'lblRuleValue
        '
        Me.lblRuleValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblRuleValue.Location = New System.Drawing.Point(128, 20)
        Me.lblRuleValue.Name = "lblRuleValue"
        Me.lblRuleValue.Size = New System.Drawing.Size(68, 16)
        Me.lblRuleValue.TabIndex = 34
        '
        'lblHits
        '
        Me.lblHits.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblHits.Location = New System.Drawing.Point(8, 100)
        Me.lblHits.Name = "lblHits"
        Me.lblHits.Size = New System.Drawing.Size(112, 16)
        Me.lblHits.TabIndex = 33
        Me.lblHits.Text = "Hits:"
        '
        'lblAPR
        '
        Me.lblAPR.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblAPR.Location = New System.Drawing.Point(8, 80)
        Me.lblAPR.Name = "lblAPR"
        Me.lblAPR.Size = New System.Drawing.Size(112, 16)
        Me.lblAPR.TabIndex = 32
        Me.lblAPR.Text = "APR:"
        '
        'lblProfitPerTrade
        '
        Me.lblProfitPerTrade.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblProfitPerTrade.Location = New System.Drawing.Point(8, 40)
        Me.lblProfitPerTrade.Name = "lblProfitPerTrade"
        Me.lblProfitPerTrade.Size = New System.Drawing.Size(112, 16)
        Me.lblProfitPerTrade.TabIndex = 31
        Me.lblProfitPerTrade.Text = "Profit Per Trade:"
        '
        'lblStdDev
        '
        Me.lblStdDev.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblStdDev.Location = New System.Drawing.Point(8, 120)
        Me.lblStdDev.Name = "lblStdDev"
        Me.lblStdDev.Size = New System.Drawing.Size(112, 16)
        Me.lblStdDev.TabIndex = 30
        Me.lblStdDev.Text = "Standard Deviation:"
        '
        'picResult
        '
        Me.picResult.Location = New System.Drawing.Point(128, 160)
        Me.picResult.Name = "picResult"
        Me.picResult.Size = New System.Drawing.Size(100, 16)
        Me.picResult.TabIndex = 29
        Me.picResult.TabStop = False
        '
        'lblResult
        '
        Me.lblResult.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblResult.Location = New System.Drawing.Point(8, 160)
        Me.lblResult.Name = "lblResult"
        Me.lblResult.Size = New System.Drawing.Size(112, 16)
        Me.lblResult.TabIndex = 3
        Me.lblResult.Text = "Result:"
        '
        'lblHitRate
        '
        Me.lblHitRate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblHitRate.Location = New System.Drawing.Point(8, 60)
        Me.lblHitRate.Name = "lblHitRate"
        Me.lblHitRate.Size = New System.Drawing.Size(112, 16)
        Me.lblHitRate.TabIndex = 2
        Me.lblHitRate.Text = "Hit Rate:"
        '
        'lblRule
        '
        Me.lblRule.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblRule.Location = New System.Drawing.Point(8, 20)
        Me.lblRule.Name = "lblRule"
        Me.lblRule.Size = New System.Drawing.Size(112, 16)
        Me.lblRule.TabIndex = 0
        Me.lblRule.Text = "Using Rule:"
        '
        'lblFitnessResult
        '
        Me.lblFitnessResult.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblFitnessResult.Location = New System.Drawing.Point(8, 140)
        Me.lblFitnessResult.Name = "lblFitnessResult"
        Me.lblFitnessResult.Size = New System.Drawing.Size(112, 16)
        Me.lblFitnessResult.TabIndex = 1
        Me.lblFitnessResult.Text = "Fitness Result:"
        '
        'cmdRuleInfo
        '
        Me.cmdRuleInfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdRuleInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRuleInfo.Location = New System.Drawing.Point(160, 397)
        Me.cmdRuleInfo.Name = "cmdRuleInfo"
        Me.cmdRuleInfo.Size = New System.Drawing.Size(76, 24)
        Me.cmdRuleInfo.TabIndex = 5
        Me.cmdRuleInfo.Text = "Rule Report"
        '
        'cmdScatterPlot
        '
        Me.cmdScatterPlot.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdScatterPlot.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdScatterPlot.Location = New System.Drawing.Point(78, 397)
        Me.cmdScatterPlot.Name = "cmdScatterPlot"
        Me.cmdScatterPlot.Size = New System.Drawing.Size(76, 24)
        Me.cmdScatterPlot.TabIndex = 6
        Me.cmdScatterPlot.Text = "Scatter Plot"
        '
        'frmBlockGASignalsProbe
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.ClientSize = New System.Drawing.Size(805, 423)
        Me.Controls.Add(Me.cmdScatterPlot)
        Me.Controls.Add(Me.fraRule)
        Me.Controls.Add(Me.fraInformation)
        Me.Controls.Add(Me.fraFitness)
        Me.Controls.Add(Me.fraGenes)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdRuleInfo)
        Me.MinimumSize = New System.Drawing.Size(813, 450)
        Me.Name = "frmBlockGASignalsProbe"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "GA Signals Probe"
        CType(Me.tdbChromosome, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraGenes.ResumeLayout(False)
        Me.fraFitness.ResumeLayout(False)
        Me.fraInformation.ResumeLayout(False)
        Me.fraRule.ResumeLayout(False)
        CType(Me.picResult, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
