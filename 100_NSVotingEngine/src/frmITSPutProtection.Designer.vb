<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmITSPutProtection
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmITSPutProtection))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.chkDisplayHedgeLevel = New System.Windows.Forms.CheckBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.tabSettings = New System.Windows.Forms.TabControl()
        Me.tabATM3 = New System.Windows.Forms.TabPage()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.lblRecentRange = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.chkUseScoreCutoff = New System.Windows.Forms.CheckBox()
        Me.numScoreCutoff = New System.Windows.Forms.NumericUpDown()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.cmbTopOptionMSSS = New System.Windows.Forms.ComboBox()
        Me.cmbTopOptionMarketStateStrategy = New System.Windows.Forms.ComboBox()
        Me.cmbTopOptionSymbolStrategy = New System.Windows.Forms.ComboBox()
        Me.optMarketStateStrategySymbolIntersection = New System.Windows.Forms.RadioButton()
        Me.optOptimizeMarketStateStrategySymbol = New System.Windows.Forms.RadioButton()
        Me.chkOnlyUseStrategyOncePerInterval = New System.Windows.Forms.CheckBox()
        Me.optOptimizeMarketStateStrategy = New System.Windows.Forms.RadioButton()
        Me.optOptimizeSymbolStrategy = New System.Windows.Forms.RadioButton()
        Me.numTopCombinationsSymbolStrategy = New System.Windows.Forms.NumericUpDown()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lblTopCombinationsMSSS = New System.Windows.Forms.Label()
        Me.numTopCombinationsMSSS = New System.Windows.Forms.NumericUpDown()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.numTopCombinations = New System.Windows.Forms.NumericUpDown()
        Me.chkAutoDetectTopCombinations = New System.Windows.Forms.CheckBox()
        Me.chkUseAllPriorData = New System.Windows.Forms.CheckBox()
        Me.numAnalysisNumBars = New System.Windows.Forms.NumericUpDown()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblIncrement = New System.Windows.Forms.Label()
        Me.cmbIncrementPeriod = New System.Windows.Forms.ComboBox()
        Me.cmbATMFitness = New System.Windows.Forms.ComboBox()
        Me.chkAutoStrategySelection = New System.Windows.Forms.CheckBox()
        Me.lblPerfStat = New System.Windows.Forms.Label()
        Me.pnlMark2Params = New System.Windows.Forms.Panel()
        Me.lblMark2InternalFTBars = New System.Windows.Forms.Label()
        Me.numMark2InternalFTBars = New System.Windows.Forms.NumericUpDown()
        Me.pnlSmoothParams = New System.Windows.Forms.Panel()
        Me.lblSmothMaxDD = New System.Windows.Forms.Label()
        Me.lblSmothTargetCAR = New System.Windows.Forms.Label()
        Me.numSmothMaxDD = New System.Windows.Forms.NumericUpDown()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.numSmothTargetCar = New System.Windows.Forms.NumericUpDown()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.tabCMSSettings = New System.Windows.Forms.TabPage()
        Me.numBlendCMSFactor = New System.Windows.Forms.NumericUpDown()
        Me.chkBlendCMSAllocation = New System.Windows.Forms.CheckBox()
        Me.chkAlwaysTradeCMS = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.optTradesSelectionCombined = New System.Windows.Forms.RadioButton()
        Me.optTradesSelectionSequential = New System.Windows.Forms.RadioButton()
        Me.optTradesSelectionMarketState = New System.Windows.Forms.RadioButton()
        Me.tabPageHedging = New System.Windows.Forms.TabPage()
        Me.pnlctlPutProtection = New System.Windows.Forms.Panel()
        Me.chkScaleToFullAllocation = New System.Windows.Forms.CheckBox()
        Me.tabSettings.SuspendLayout()
        Me.tabATM3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.numScoreCutoff, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox3.SuspendLayout()
        CType(Me.numTopCombinationsSymbolStrategy, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numTopCombinationsMSSS, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numTopCombinations, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numAnalysisNumBars, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlMark2Params.SuspendLayout()
        CType(Me.numMark2InternalFTBars, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlSmoothParams.SuspendLayout()
        CType(Me.numSmothMaxDD, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numSmothTargetCar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabCMSSettings.SuspendLayout()
        CType(Me.numBlendCMSFactor, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.tabPageHedging.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(397, 454)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(73, 22)
        Me.cmdOK.TabIndex = 4
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'chkDisplayHedgeLevel
        '
        Me.chkDisplayHedgeLevel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkDisplayHedgeLevel.AutoSize = True
        Me.chkDisplayHedgeLevel.Location = New System.Drawing.Point(11, 401)
        Me.chkDisplayHedgeLevel.Name = "chkDisplayHedgeLevel"
        Me.chkDisplayHedgeLevel.Size = New System.Drawing.Size(124, 17)
        Me.chkDisplayHedgeLevel.TabIndex = 62
        Me.chkDisplayHedgeLevel.Text = "Display Hedge Level"
        Me.chkDisplayHedgeLevel.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(318, 454)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(73, 22)
        Me.cmdCancel.TabIndex = 6
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'tabSettings
        '
        Me.tabSettings.Controls.Add(Me.tabATM3)
        Me.tabSettings.Controls.Add(Me.tabCMSSettings)
        Me.tabSettings.Controls.Add(Me.tabPageHedging)
        Me.tabSettings.Location = New System.Drawing.Point(4, 4)
        Me.tabSettings.Name = "tabSettings"
        Me.tabSettings.SelectedIndex = 0
        Me.tabSettings.Size = New System.Drawing.Size(465, 446)
        Me.tabSettings.TabIndex = 63
        '
        'tabATM3
        '
        Me.tabATM3.Controls.Add(Me.GroupBox2)
        Me.tabATM3.Location = New System.Drawing.Point(4, 22)
        Me.tabATM3.Name = "tabATM3"
        Me.tabATM3.Padding = New System.Windows.Forms.Padding(3)
        Me.tabATM3.Size = New System.Drawing.Size(457, 420)
        Me.tabATM3.TabIndex = 2
        Me.tabATM3.Text = "Automation"
        Me.tabATM3.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.lblRecentRange)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.chkUseScoreCutoff)
        Me.GroupBox2.Controls.Add(Me.numScoreCutoff)
        Me.GroupBox2.Controls.Add(Me.GroupBox3)
        Me.GroupBox2.Controls.Add(Me.chkUseAllPriorData)
        Me.GroupBox2.Controls.Add(Me.numAnalysisNumBars)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Controls.Add(Me.lblIncrement)
        Me.GroupBox2.Controls.Add(Me.cmbIncrementPeriod)
        Me.GroupBox2.Controls.Add(Me.cmbATMFitness)
        Me.GroupBox2.Controls.Add(Me.chkAutoStrategySelection)
        Me.GroupBox2.Controls.Add(Me.lblPerfStat)
        Me.GroupBox2.Controls.Add(Me.pnlMark2Params)
        Me.GroupBox2.Controls.Add(Me.pnlSmoothParams)
        Me.GroupBox2.Location = New System.Drawing.Point(6, 8)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(445, 354)
        Me.GroupBox2.TabIndex = 71
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Automation Settings"
        '
        'lblRecentRange
        '
        Me.lblRecentRange.AutoSize = True
        Me.lblRecentRange.Location = New System.Drawing.Point(288, 323)
        Me.lblRecentRange.Name = "lblRecentRange"
        Me.lblRecentRange.Size = New System.Drawing.Size(70, 13)
        Me.lblRecentRange.TabIndex = 78
        Me.lblRecentRange.Text = "Not Available"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(202, 323)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(80, 13)
        Me.Label3.TabIndex = 78
        Me.Label3.Text = "Recent Range:"
        '
        'chkUseScoreCutoff
        '
        Me.chkUseScoreCutoff.AutoSize = True
        Me.chkUseScoreCutoff.Location = New System.Drawing.Point(12, 322)
        Me.chkUseScoreCutoff.Name = "chkUseScoreCutoff"
        Me.chkUseScoreCutoff.Size = New System.Drawing.Size(110, 17)
        Me.chkUseScoreCutoff.TabIndex = 77
        Me.chkUseScoreCutoff.Text = "Use Score Cutoff:"
        Me.chkUseScoreCutoff.UseVisualStyleBackColor = True
        '
        'numScoreCutoff
        '
        Me.numScoreCutoff.DecimalPlaces = 2
        Me.numScoreCutoff.Increment = New Decimal(New Integer() {100, 0, 0, 0})
        Me.numScoreCutoff.Location = New System.Drawing.Point(126, 320)
        Me.numScoreCutoff.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.numScoreCutoff.Minimum = New Decimal(New Integer() {100000, 0, 0, -2147483648})
        Me.numScoreCutoff.Name = "numScoreCutoff"
        Me.numScoreCutoff.Size = New System.Drawing.Size(70, 20)
        Me.numScoreCutoff.TabIndex = 72
        Me.numScoreCutoff.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.cmbTopOptionMSSS)
        Me.GroupBox3.Controls.Add(Me.cmbTopOptionMarketStateStrategy)
        Me.GroupBox3.Controls.Add(Me.cmbTopOptionSymbolStrategy)
        Me.GroupBox3.Controls.Add(Me.optMarketStateStrategySymbolIntersection)
        Me.GroupBox3.Controls.Add(Me.optOptimizeMarketStateStrategySymbol)
        Me.GroupBox3.Controls.Add(Me.chkOnlyUseStrategyOncePerInterval)
        Me.GroupBox3.Controls.Add(Me.optOptimizeMarketStateStrategy)
        Me.GroupBox3.Controls.Add(Me.optOptimizeSymbolStrategy)
        Me.GroupBox3.Controls.Add(Me.numTopCombinationsSymbolStrategy)
        Me.GroupBox3.Controls.Add(Me.Label4)
        Me.GroupBox3.Controls.Add(Me.lblTopCombinationsMSSS)
        Me.GroupBox3.Controls.Add(Me.numTopCombinationsMSSS)
        Me.GroupBox3.Controls.Add(Me.Label2)
        Me.GroupBox3.Controls.Add(Me.numTopCombinations)
        Me.GroupBox3.Controls.Add(Me.chkAutoDetectTopCombinations)
        Me.GroupBox3.Location = New System.Drawing.Point(9, 45)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(434, 149)
        Me.GroupBox3.TabIndex = 76
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Optimize For"
        '
        'cmbTopOptionMSSS
        '
        Me.cmbTopOptionMSSS.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTopOptionMSSS.FormattingEnabled = True
        Me.cmbTopOptionMSSS.Items.AddRange(New Object() {"Percent", "Pairs"})
        Me.cmbTopOptionMSSS.Location = New System.Drawing.Point(321, 91)
        Me.cmbTopOptionMSSS.Name = "cmbTopOptionMSSS"
        Me.cmbTopOptionMSSS.Size = New System.Drawing.Size(69, 21)
        Me.cmbTopOptionMSSS.TabIndex = 76
        '
        'cmbTopOptionMarketStateStrategy
        '
        Me.cmbTopOptionMarketStateStrategy.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTopOptionMarketStateStrategy.FormattingEnabled = True
        Me.cmbTopOptionMarketStateStrategy.Items.AddRange(New Object() {"Percent", "Pairs"})
        Me.cmbTopOptionMarketStateStrategy.Location = New System.Drawing.Point(321, 42)
        Me.cmbTopOptionMarketStateStrategy.Name = "cmbTopOptionMarketStateStrategy"
        Me.cmbTopOptionMarketStateStrategy.Size = New System.Drawing.Size(69, 21)
        Me.cmbTopOptionMarketStateStrategy.TabIndex = 76
        '
        'cmbTopOptionSymbolStrategy
        '
        Me.cmbTopOptionSymbolStrategy.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTopOptionSymbolStrategy.FormattingEnabled = True
        Me.cmbTopOptionSymbolStrategy.Items.AddRange(New Object() {"Percent", "Pairs"})
        Me.cmbTopOptionSymbolStrategy.Location = New System.Drawing.Point(321, 17)
        Me.cmbTopOptionSymbolStrategy.Name = "cmbTopOptionSymbolStrategy"
        Me.cmbTopOptionSymbolStrategy.Size = New System.Drawing.Size(69, 21)
        Me.cmbTopOptionSymbolStrategy.TabIndex = 76
        '
        'optMarketStateStrategySymbolIntersection
        '
        Me.optMarketStateStrategySymbolIntersection.AutoSize = True
        Me.optMarketStateStrategySymbolIntersection.Location = New System.Drawing.Point(9, 68)
        Me.optMarketStateStrategySymbolIntersection.Name = "optMarketStateStrategySymbolIntersection"
        Me.optMarketStateStrategySymbolIntersection.Size = New System.Drawing.Size(295, 17)
        Me.optMarketStateStrategySymbolIntersection.TabIndex = 1
        Me.optMarketStateStrategySymbolIntersection.TabStop = True
        Me.optMarketStateStrategySymbolIntersection.Text = "Intersection of Symbol - Strategy && MarketState - Strategy"
        Me.optMarketStateStrategySymbolIntersection.UseVisualStyleBackColor = True
        '
        'optOptimizeMarketStateStrategySymbol
        '
        Me.optOptimizeMarketStateStrategySymbol.AutoSize = True
        Me.optOptimizeMarketStateStrategySymbol.Location = New System.Drawing.Point(9, 92)
        Me.optOptimizeMarketStateStrategySymbol.Name = "optOptimizeMarketStateStrategySymbol"
        Me.optOptimizeMarketStateStrategySymbol.Size = New System.Drawing.Size(174, 17)
        Me.optOptimizeMarketStateStrategySymbol.TabIndex = 1
        Me.optOptimizeMarketStateStrategySymbol.TabStop = True
        Me.optOptimizeMarketStateStrategySymbol.Text = "Symbol - MarketState - Strategy"
        Me.optOptimizeMarketStateStrategySymbol.UseVisualStyleBackColor = True
        '
        'chkOnlyUseStrategyOncePerInterval
        '
        Me.chkOnlyUseStrategyOncePerInterval.AutoSize = True
        Me.chkOnlyUseStrategyOncePerInterval.Location = New System.Drawing.Point(6, 123)
        Me.chkOnlyUseStrategyOncePerInterval.Name = "chkOnlyUseStrategyOncePerInterval"
        Me.chkOnlyUseStrategyOncePerInterval.Size = New System.Drawing.Size(205, 17)
        Me.chkOnlyUseStrategyOncePerInterval.TabIndex = 74
        Me.chkOnlyUseStrategyOncePerInterval.Text = "Only Use a Strategy Once per Interval"
        Me.chkOnlyUseStrategyOncePerInterval.UseVisualStyleBackColor = True
        '
        'optOptimizeMarketStateStrategy
        '
        Me.optOptimizeMarketStateStrategy.AutoSize = True
        Me.optOptimizeMarketStateStrategy.Location = New System.Drawing.Point(9, 43)
        Me.optOptimizeMarketStateStrategy.Name = "optOptimizeMarketStateStrategy"
        Me.optOptimizeMarketStateStrategy.Size = New System.Drawing.Size(131, 17)
        Me.optOptimizeMarketStateStrategy.TabIndex = 1
        Me.optOptimizeMarketStateStrategy.TabStop = True
        Me.optOptimizeMarketStateStrategy.Text = "MarketState - Strategy"
        Me.optOptimizeMarketStateStrategy.UseVisualStyleBackColor = True
        '
        'optOptimizeSymbolStrategy
        '
        Me.optOptimizeSymbolStrategy.AutoSize = True
        Me.optOptimizeSymbolStrategy.Location = New System.Drawing.Point(9, 18)
        Me.optOptimizeSymbolStrategy.Name = "optOptimizeSymbolStrategy"
        Me.optOptimizeSymbolStrategy.Size = New System.Drawing.Size(107, 17)
        Me.optOptimizeSymbolStrategy.TabIndex = 0
        Me.optOptimizeSymbolStrategy.TabStop = True
        Me.optOptimizeSymbolStrategy.Text = "Symbol - Strategy"
        Me.optOptimizeSymbolStrategy.UseVisualStyleBackColor = True
        '
        'numTopCombinationsSymbolStrategy
        '
        Me.numTopCombinationsSymbolStrategy.DecimalPlaces = 2
        Me.numTopCombinationsSymbolStrategy.Location = New System.Drawing.Point(268, 18)
        Me.numTopCombinationsSymbolStrategy.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.numTopCombinationsSymbolStrategy.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numTopCombinationsSymbolStrategy.Name = "numTopCombinationsSymbolStrategy"
        Me.numTopCombinationsSymbolStrategy.Size = New System.Drawing.Size(50, 20)
        Me.numTopCombinationsSymbolStrategy.TabIndex = 72
        Me.numTopCombinationsSymbolStrategy.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(195, 20)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(69, 13)
        Me.Label4.TabIndex = 71
        Me.Label4.Text = "Use the Top:"
        '
        'lblTopCombinationsMSSS
        '
        Me.lblTopCombinationsMSSS.AutoSize = True
        Me.lblTopCombinationsMSSS.Location = New System.Drawing.Point(195, 94)
        Me.lblTopCombinationsMSSS.Name = "lblTopCombinationsMSSS"
        Me.lblTopCombinationsMSSS.Size = New System.Drawing.Size(69, 13)
        Me.lblTopCombinationsMSSS.TabIndex = 71
        Me.lblTopCombinationsMSSS.Text = "Use the Top:"
        '
        'numTopCombinationsMSSS
        '
        Me.numTopCombinationsMSSS.DecimalPlaces = 2
        Me.numTopCombinationsMSSS.Location = New System.Drawing.Point(268, 92)
        Me.numTopCombinationsMSSS.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.numTopCombinationsMSSS.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numTopCombinationsMSSS.Name = "numTopCombinationsMSSS"
        Me.numTopCombinationsMSSS.Size = New System.Drawing.Size(50, 20)
        Me.numTopCombinationsMSSS.TabIndex = 72
        Me.numTopCombinationsMSSS.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(195, 45)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(69, 13)
        Me.Label2.TabIndex = 71
        Me.Label2.Text = "Use the Top:"
        '
        'numTopCombinations
        '
        Me.numTopCombinations.DecimalPlaces = 2
        Me.numTopCombinations.Location = New System.Drawing.Point(268, 43)
        Me.numTopCombinations.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.numTopCombinations.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numTopCombinations.Name = "numTopCombinations"
        Me.numTopCombinations.Size = New System.Drawing.Size(50, 20)
        Me.numTopCombinations.TabIndex = 72
        Me.numTopCombinations.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'chkAutoDetectTopCombinations
        '
        Me.chkAutoDetectTopCombinations.AutoSize = True
        Me.chkAutoDetectTopCombinations.Location = New System.Drawing.Point(393, 46)
        Me.chkAutoDetectTopCombinations.Name = "chkAutoDetectTopCombinations"
        Me.chkAutoDetectTopCombinations.Size = New System.Drawing.Size(48, 17)
        Me.chkAutoDetectTopCombinations.TabIndex = 75
        Me.chkAutoDetectTopCombinations.Text = "Auto"
        Me.chkAutoDetectTopCombinations.UseVisualStyleBackColor = True
        '
        'chkUseAllPriorData
        '
        Me.chkUseAllPriorData.AutoSize = True
        Me.chkUseAllPriorData.Location = New System.Drawing.Point(205, 285)
        Me.chkUseAllPriorData.Name = "chkUseAllPriorData"
        Me.chkUseAllPriorData.Size = New System.Drawing.Size(109, 17)
        Me.chkUseAllPriorData.TabIndex = 73
        Me.chkUseAllPriorData.Text = "Use All Prior Data"
        Me.chkUseAllPriorData.UseVisualStyleBackColor = True
        '
        'numAnalysisNumBars
        '
        Me.numAnalysisNumBars.Increment = New Decimal(New Integer() {50, 0, 0, 0})
        Me.numAnalysisNumBars.Location = New System.Drawing.Point(126, 283)
        Me.numAnalysisNumBars.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.numAnalysisNumBars.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numAnalysisNumBars.Name = "numAnalysisNumBars"
        Me.numAnalysisNumBars.Size = New System.Drawing.Size(70, 20)
        Me.numAnalysisNumBars.TabIndex = 72
        Me.numAnalysisNumBars.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 285)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(72, 13)
        Me.Label1.TabIndex = 71
        Me.Label1.Text = "Analysis Bars:"
        '
        'lblIncrement
        '
        Me.lblIncrement.AutoSize = True
        Me.lblIncrement.Location = New System.Drawing.Point(10, 257)
        Me.lblIncrement.Name = "lblIncrement"
        Me.lblIncrement.Size = New System.Drawing.Size(90, 13)
        Me.lblIncrement.TabIndex = 71
        Me.lblIncrement.Text = "Increment Period:"
        '
        'cmbIncrementPeriod
        '
        Me.cmbIncrementPeriod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbIncrementPeriod.FormattingEnabled = True
        Me.cmbIncrementPeriod.Location = New System.Drawing.Point(126, 254)
        Me.cmbIncrementPeriod.Name = "cmbIncrementPeriod"
        Me.cmbIncrementPeriod.Size = New System.Drawing.Size(145, 21)
        Me.cmbIncrementPeriod.TabIndex = 68
        '
        'cmbATMFitness
        '
        Me.cmbATMFitness.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbATMFitness.FormattingEnabled = True
        Me.cmbATMFitness.Location = New System.Drawing.Point(126, 202)
        Me.cmbATMFitness.Name = "cmbATMFitness"
        Me.cmbATMFitness.Size = New System.Drawing.Size(145, 21)
        Me.cmbATMFitness.TabIndex = 68
        '
        'chkAutoStrategySelection
        '
        Me.chkAutoStrategySelection.AutoSize = True
        Me.chkAutoStrategySelection.Location = New System.Drawing.Point(10, 21)
        Me.chkAutoStrategySelection.Name = "chkAutoStrategySelection"
        Me.chkAutoStrategySelection.Size = New System.Drawing.Size(115, 17)
        Me.chkAutoStrategySelection.TabIndex = 70
        Me.chkAutoStrategySelection.Text = "Enable Automation"
        Me.chkAutoStrategySelection.UseVisualStyleBackColor = True
        '
        'lblPerfStat
        '
        Me.lblPerfStat.AutoSize = True
        Me.lblPerfStat.Location = New System.Drawing.Point(10, 205)
        Me.lblPerfStat.Name = "lblPerfStat"
        Me.lblPerfStat.Size = New System.Drawing.Size(85, 13)
        Me.lblPerfStat.TabIndex = 69
        Me.lblPerfStat.Text = "Scoring Method:"
        '
        'pnlMark2Params
        '
        Me.pnlMark2Params.Controls.Add(Me.lblMark2InternalFTBars)
        Me.pnlMark2Params.Controls.Add(Me.numMark2InternalFTBars)
        Me.pnlMark2Params.Location = New System.Drawing.Point(126, 224)
        Me.pnlMark2Params.Name = "pnlMark2Params"
        Me.pnlMark2Params.Size = New System.Drawing.Size(151, 25)
        Me.pnlMark2Params.TabIndex = 72
        '
        'lblMark2InternalFTBars
        '
        Me.lblMark2InternalFTBars.AutoSize = True
        Me.lblMark2InternalFTBars.Location = New System.Drawing.Point(1, 6)
        Me.lblMark2InternalFTBars.Name = "lblMark2InternalFTBars"
        Me.lblMark2InternalFTBars.Size = New System.Drawing.Size(85, 13)
        Me.lblMark2InternalFTBars.TabIndex = 71
        Me.lblMark2InternalFTBars.Text = "Internal FT Bars:"
        '
        'numMark2InternalFTBars
        '
        Me.numMark2InternalFTBars.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.numMark2InternalFTBars.Location = New System.Drawing.Point(91, 4)
        Me.numMark2InternalFTBars.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.numMark2InternalFTBars.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numMark2InternalFTBars.Name = "numMark2InternalFTBars"
        Me.numMark2InternalFTBars.Size = New System.Drawing.Size(59, 20)
        Me.numMark2InternalFTBars.TabIndex = 72
        Me.numMark2InternalFTBars.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'pnlSmoothParams
        '
        Me.pnlSmoothParams.Controls.Add(Me.lblSmothMaxDD)
        Me.pnlSmoothParams.Controls.Add(Me.lblSmothTargetCAR)
        Me.pnlSmoothParams.Controls.Add(Me.numSmothMaxDD)
        Me.pnlSmoothParams.Controls.Add(Me.Label7)
        Me.pnlSmoothParams.Controls.Add(Me.numSmothTargetCar)
        Me.pnlSmoothParams.Controls.Add(Me.Label6)
        Me.pnlSmoothParams.Location = New System.Drawing.Point(128, 224)
        Me.pnlSmoothParams.Name = "pnlSmoothParams"
        Me.pnlSmoothParams.Size = New System.Drawing.Size(312, 25)
        Me.pnlSmoothParams.TabIndex = 79
        '
        'lblSmothMaxDD
        '
        Me.lblSmothMaxDD.AutoSize = True
        Me.lblSmothMaxDD.Location = New System.Drawing.Point(-3, 5)
        Me.lblSmothMaxDD.Name = "lblSmothMaxDD"
        Me.lblSmothMaxDD.Size = New System.Drawing.Size(89, 13)
        Me.lblSmothMaxDD.TabIndex = 79
        Me.lblSmothMaxDD.Text = "Max Draw Down:"
        '
        'lblSmothTargetCAR
        '
        Me.lblSmothTargetCAR.AutoSize = True
        Me.lblSmothTargetCAR.Location = New System.Drawing.Point(164, 6)
        Me.lblSmothTargetCAR.Name = "lblSmothTargetCAR"
        Me.lblSmothTargetCAR.Size = New System.Drawing.Size(66, 13)
        Me.lblSmothTargetCAR.TabIndex = 79
        Me.lblSmothTargetCAR.Text = "Target CAR:"
        '
        'numSmothMaxDD
        '
        Me.numSmothMaxDD.DecimalPlaces = 2
        Me.numSmothMaxDD.Location = New System.Drawing.Point(88, 3)
        Me.numSmothMaxDD.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.numSmothMaxDD.Name = "numSmothMaxDD"
        Me.numSmothMaxDD.Size = New System.Drawing.Size(57, 20)
        Me.numSmothMaxDD.TabIndex = 72
        Me.numSmothMaxDD.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(146, 5)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(15, 13)
        Me.Label7.TabIndex = 79
        Me.Label7.Text = "%"
        '
        'numSmothTargetCar
        '
        Me.numSmothTargetCar.DecimalPlaces = 2
        Me.numSmothTargetCar.Location = New System.Drawing.Point(233, 3)
        Me.numSmothTargetCar.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.numSmothTargetCar.Name = "numSmothTargetCar"
        Me.numSmothTargetCar.Size = New System.Drawing.Size(57, 20)
        Me.numSmothTargetCar.TabIndex = 72
        Me.numSmothTargetCar.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(290, 6)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(15, 13)
        Me.Label6.TabIndex = 79
        Me.Label6.Text = "%"
        '
        'tabCMSSettings
        '
        Me.tabCMSSettings.Controls.Add(Me.numBlendCMSFactor)
        Me.tabCMSSettings.Controls.Add(Me.chkScaleToFullAllocation)
        Me.tabCMSSettings.Controls.Add(Me.chkBlendCMSAllocation)
        Me.tabCMSSettings.Controls.Add(Me.chkAlwaysTradeCMS)
        Me.tabCMSSettings.Controls.Add(Me.GroupBox1)
        Me.tabCMSSettings.Location = New System.Drawing.Point(4, 22)
        Me.tabCMSSettings.Name = "tabCMSSettings"
        Me.tabCMSSettings.Padding = New System.Windows.Forms.Padding(3)
        Me.tabCMSSettings.Size = New System.Drawing.Size(457, 420)
        Me.tabCMSSettings.TabIndex = 1
        Me.tabCMSSettings.Text = "Concurrent Market States"
        Me.tabCMSSettings.UseVisualStyleBackColor = True
        '
        'numBlendCMSFactor
        '
        Me.numBlendCMSFactor.DecimalPlaces = 2
        Me.numBlendCMSFactor.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.numBlendCMSFactor.Location = New System.Drawing.Point(368, 110)
        Me.numBlendCMSFactor.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.numBlendCMSFactor.Minimum = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.numBlendCMSFactor.Name = "numBlendCMSFactor"
        Me.numBlendCMSFactor.Size = New System.Drawing.Size(56, 20)
        Me.numBlendCMSFactor.TabIndex = 75
        Me.numBlendCMSFactor.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'chkBlendCMSAllocation
        '
        Me.chkBlendCMSAllocation.AutoSize = True
        Me.chkBlendCMSAllocation.Location = New System.Drawing.Point(10, 113)
        Me.chkBlendCMSAllocation.Name = "chkBlendCMSAllocation"
        Me.chkBlendCMSAllocation.Size = New System.Drawing.Size(339, 17)
        Me.chkBlendCMSAllocation.TabIndex = 76
        Me.chkBlendCMSAllocation.Text = "Blend Allocation between Concurrent Market States. Blend Factor:"
        Me.chkBlendCMSAllocation.UseVisualStyleBackColor = True
        '
        'chkAlwaysTradeCMS
        '
        Me.chkAlwaysTradeCMS.AutoSize = True
        Me.chkAlwaysTradeCMS.Location = New System.Drawing.Point(10, 158)
        Me.chkAlwaysTradeCMS.Name = "chkAlwaysTradeCMS"
        Me.chkAlwaysTradeCMS.Size = New System.Drawing.Size(214, 17)
        Me.chkAlwaysTradeCMS.TabIndex = 1
        Me.chkAlwaysTradeCMS.Text = "Always Trade Concurrent Market States"
        Me.chkAlwaysTradeCMS.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.optTradesSelectionCombined)
        Me.GroupBox1.Controls.Add(Me.optTradesSelectionSequential)
        Me.GroupBox1.Controls.Add(Me.optTradesSelectionMarketState)
        Me.GroupBox1.Location = New System.Drawing.Point(10, 9)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(438, 95)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Trades Selection"
        '
        'optTradesSelectionCombined
        '
        Me.optTradesSelectionCombined.AutoSize = True
        Me.optTradesSelectionCombined.Location = New System.Drawing.Point(16, 64)
        Me.optTradesSelectionCombined.Name = "optTradesSelectionCombined"
        Me.optTradesSelectionCombined.Size = New System.Drawing.Size(274, 17)
        Me.optTradesSelectionCombined.TabIndex = 0
        Me.optTradesSelectionCombined.TabStop = True
        Me.optTradesSelectionCombined.Text = "Combined: All Sorted  Together on Ranking Function"
        Me.optTradesSelectionCombined.UseVisualStyleBackColor = True
        '
        'optTradesSelectionSequential
        '
        Me.optTradesSelectionSequential.AutoSize = True
        Me.optTradesSelectionSequential.Location = New System.Drawing.Point(16, 41)
        Me.optTradesSelectionSequential.Name = "optTradesSelectionSequential"
        Me.optTradesSelectionSequential.Size = New System.Drawing.Size(227, 17)
        Me.optTradesSelectionSequential.TabIndex = 0
        Me.optTradesSelectionSequential.TabStop = True
        Me.optTradesSelectionSequential.Text = "Sequential: First From Each Group, Repeat"
        Me.optTradesSelectionSequential.UseVisualStyleBackColor = True
        '
        'optTradesSelectionMarketState
        '
        Me.optTradesSelectionMarketState.AutoSize = True
        Me.optTradesSelectionMarketState.Location = New System.Drawing.Point(16, 18)
        Me.optTradesSelectionMarketState.Name = "optTradesSelectionMarketState"
        Me.optTradesSelectionMarketState.Size = New System.Drawing.Size(221, 17)
        Me.optTradesSelectionMarketState.TabIndex = 0
        Me.optTradesSelectionMarketState.TabStop = True
        Me.optTradesSelectionMarketState.Text = "Market State: Trades in Order, Top Down"
        Me.optTradesSelectionMarketState.UseVisualStyleBackColor = True
        '
        'tabPageHedging
        '
        Me.tabPageHedging.Controls.Add(Me.pnlctlPutProtection)
        Me.tabPageHedging.Controls.Add(Me.chkDisplayHedgeLevel)
        Me.tabPageHedging.Location = New System.Drawing.Point(4, 22)
        Me.tabPageHedging.Name = "tabPageHedging"
        Me.tabPageHedging.Padding = New System.Windows.Forms.Padding(3)
        Me.tabPageHedging.Size = New System.Drawing.Size(457, 420)
        Me.tabPageHedging.TabIndex = 0
        Me.tabPageHedging.Text = "Hedge Defaults"
        Me.tabPageHedging.UseVisualStyleBackColor = True
        '
        'pnlctlPutProtection
        '
        Me.pnlctlPutProtection.Location = New System.Drawing.Point(5, 6)
        Me.pnlctlPutProtection.Name = "pnlctlPutProtection"
        Me.pnlctlPutProtection.Size = New System.Drawing.Size(448, 390)
        Me.pnlctlPutProtection.TabIndex = 63
        '
        'chkScaleToFullAllocation
        '
        Me.chkScaleToFullAllocation.AutoSize = True
        Me.chkScaleToFullAllocation.Location = New System.Drawing.Point(10, 135)
        Me.chkScaleToFullAllocation.Name = "chkScaleToFullAllocation"
        Me.chkScaleToFullAllocation.Size = New System.Drawing.Size(187, 17)
        Me.chkScaleToFullAllocation.TabIndex = 76
        Me.chkScaleToFullAllocation.Text = "Scale Trade Size to Full Allocation"
        Me.chkScaleToFullAllocation.UseVisualStyleBackColor = True
        '
        'frmITSPutProtection
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(474, 481)
        Me.Controls.Add(Me.tabSettings)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(490, 520)
        Me.MinimumSize = New System.Drawing.Size(490, 520)
        Me.Name = "frmITSPutProtection"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Method Settings"
        Me.tabSettings.ResumeLayout(False)
        Me.tabATM3.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.numScoreCutoff, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        CType(Me.numTopCombinationsSymbolStrategy, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numTopCombinationsMSSS, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numTopCombinations, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numAnalysisNumBars, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlMark2Params.ResumeLayout(False)
        Me.pnlMark2Params.PerformLayout()
        CType(Me.numMark2InternalFTBars, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlSmoothParams.ResumeLayout(False)
        Me.pnlSmoothParams.PerformLayout()
        CType(Me.numSmothMaxDD, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numSmothTargetCar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabCMSSettings.ResumeLayout(False)
        Me.tabCMSSettings.PerformLayout()
        CType(Me.numBlendCMSFactor, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.tabPageHedging.ResumeLayout(False)
        Me.tabPageHedging.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents chkDisplayHedgeLevel As System.Windows.Forms.CheckBox
    Friend WithEvents tabSettings As System.Windows.Forms.TabControl
    Friend WithEvents tabPageHedging As System.Windows.Forms.TabPage
    Friend WithEvents pnlctlPutProtection As System.Windows.Forms.Panel
    Friend WithEvents tabCMSSettings As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents optTradesSelectionCombined As System.Windows.Forms.RadioButton
    Friend WithEvents optTradesSelectionSequential As System.Windows.Forms.RadioButton
    Friend WithEvents optTradesSelectionMarketState As System.Windows.Forms.RadioButton
    Friend WithEvents tabATM3 As System.Windows.Forms.TabPage
    Friend WithEvents cmbATMFitness As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents chkAutoStrategySelection As System.Windows.Forms.CheckBox
    Friend WithEvents lblPerfStat As System.Windows.Forms.Label
    Friend WithEvents numAnalysisNumBars As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblIncrement As System.Windows.Forms.Label
    Friend WithEvents cmbIncrementPeriod As System.Windows.Forms.ComboBox
    Friend WithEvents chkUseAllPriorData As System.Windows.Forms.CheckBox
    Friend WithEvents numTopCombinations As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents chkOnlyUseStrategyOncePerInterval As System.Windows.Forms.CheckBox
    Friend WithEvents chkAutoDetectTopCombinations As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents optOptimizeMarketStateStrategy As System.Windows.Forms.RadioButton
    Friend WithEvents optOptimizeSymbolStrategy As System.Windows.Forms.RadioButton
    Friend WithEvents optOptimizeMarketStateStrategySymbol As System.Windows.Forms.RadioButton
    Friend WithEvents numTopCombinationsSymbolStrategy As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblSmothMaxDD As System.Windows.Forms.Label
    Friend WithEvents lblSmothTargetCAR As System.Windows.Forms.Label
    Friend WithEvents lblRecentRange As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents chkUseScoreCutoff As System.Windows.Forms.CheckBox
    Friend WithEvents numScoreCutoff As System.Windows.Forms.NumericUpDown
    Friend WithEvents cmbTopOptionMarketStateStrategy As System.Windows.Forms.ComboBox
    Friend WithEvents cmbTopOptionSymbolStrategy As System.Windows.Forms.ComboBox
    Friend WithEvents numSmothMaxDD As System.Windows.Forms.NumericUpDown
    Friend WithEvents numSmothTargetCar As System.Windows.Forms.NumericUpDown
    Friend WithEvents numMark2InternalFTBars As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblMark2InternalFTBars As System.Windows.Forms.Label
    Friend WithEvents pnlMark2Params As System.Windows.Forms.Panel
    Friend WithEvents pnlSmoothParams As System.Windows.Forms.Panel
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents chkAlwaysTradeCMS As System.Windows.Forms.CheckBox
    Friend WithEvents numBlendCMSFactor As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkBlendCMSAllocation As System.Windows.Forms.CheckBox
    Friend WithEvents cmbTopOptionMSSS As System.Windows.Forms.ComboBox
    Friend WithEvents lblTopCombinationsMSSS As System.Windows.Forms.Label
    Friend WithEvents numTopCombinationsMSSS As System.Windows.Forms.NumericUpDown
    Friend WithEvents optMarketStateStrategySymbolIntersection As System.Windows.Forms.RadioButton
    Friend WithEvents chkScaleToFullAllocation As System.Windows.Forms.CheckBox
End Class
