Partial Class frmITSMethodEditor
    Inherits CallaRo.frmBase

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmITSMethodEditor))
        Me.tabMethod = New System.Windows.Forms.TabControl()
        Me.tabMarketState = New System.Windows.Forms.TabPage()
        Me.chkCloseAllTradesWhenEnteringMS = New System.Windows.Forms.CheckBox()
        Me.chkCloseAllTradesWhenLeavingMS = New System.Windows.Forms.CheckBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.cmdMarketStateDeleteFormulaParamater = New System.Windows.Forms.Button()
        Me.cmdMarketStateAddFormulaParamater = New System.Windows.Forms.Button()
        Me.tdbMarketStateParameters = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.txtMarketStateSymbol = New System.Windows.Forms.TextBox()
        Me.lblMarketStateSymbol = New System.Windows.Forms.Label()
        Me.ctlMarketStateLibrary = New PelviLix.ctlDropDownButton()
        Me.mnuNamedFormulas = New System.Windows.Forms.ContextMenu()
        Me.txtMarketStateCondition = New System.Windows.Forms.TextBox()
        Me.cmdEditMarketState = New System.Windows.Forms.Button()
        Me.tabTradeFiltering = New System.Windows.Forms.TabPage()
        Me.cmdFilterAdd = New System.Windows.Forms.Button()
        Me.fraParameters = New System.Windows.Forms.GroupBox()
        Me.cmdFilterDeleteParam = New System.Windows.Forms.Button()
        Me.cmdFilterAddParam = New System.Windows.Forms.Button()
        Me.tdbFilterParameters = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.cmdFilterDelete = New System.Windows.Forms.Button()
        Me.tdbFilters = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.fraConditions = New System.Windows.Forms.GroupBox()
        Me.ctlFilterLibraryShort = New PelviLix.ctlDropDownButton()
        Me.ctlFilterLibraryLong = New PelviLix.ctlDropDownButton()
        Me.lblLongCondition = New System.Windows.Forms.Label()
        Me.txtFilterLongCondition = New System.Windows.Forms.TextBox()
        Me.cmdFilterEditShort = New System.Windows.Forms.Button()
        Me.txtFilterShortCondition = New System.Windows.Forms.TextBox()
        Me.lblShortCondition = New System.Windows.Forms.Label()
        Me.cmdFilterEditLong = New System.Windows.Forms.Button()
        Me.tabTradeRanking = New System.Windows.Forms.TabPage()
        Me.pnlSubRanks = New System.Windows.Forms.Panel()
        Me.chkScaleIndicatorValues = New System.Windows.Forms.CheckBox()
        Me.fraRankingConditions = New System.Windows.Forms.GroupBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.optSortLongsSmart = New System.Windows.Forms.RadioButton()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.optSortLongsDescending = New System.Windows.Forms.RadioButton()
        Me.optSortLongsAscending = New System.Windows.Forms.RadioButton()
        Me.ctlRankerLibraryShort = New PelviLix.ctlDropDownButton()
        Me.ctlRankerLibraryLong = New PelviLix.ctlDropDownButton()
        Me.lblRankingLong = New System.Windows.Forms.Label()
        Me.txtRankerLongCondition = New System.Windows.Forms.TextBox()
        Me.cmdRankerEditShort = New System.Windows.Forms.Button()
        Me.txtRankerShortCondition = New System.Windows.Forms.TextBox()
        Me.lblRankingShort = New System.Windows.Forms.Label()
        Me.cmdRankerEditLong = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.optSortShortsSmart = New System.Windows.Forms.RadioButton()
        Me.optSortShortsDescending = New System.Windows.Forms.RadioButton()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.optSortShortsAscending = New System.Windows.Forms.RadioButton()
        Me.cmdRankerAdd = New System.Windows.Forms.Button()
        Me.tdbRankers = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.cmdRankerDelete = New System.Windows.Forms.Button()
        Me.fraRankParameters = New System.Windows.Forms.GroupBox()
        Me.cmdRankerParameterDelete = New System.Windows.Forms.Button()
        Me.cmdRankerAddParameter = New System.Windows.Forms.Button()
        Me.tdbRankerParameters = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.tabAllocation = New System.Windows.Forms.TabPage()
        Me.lblAllocationMethod = New System.Windows.Forms.Label()
        Me.cmbAllocationMethods = New System.Windows.Forms.ComboBox()
        Me.grpAllocationRatios = New System.Windows.Forms.GroupBox()
        Me.chkCountOpenPositions = New System.Windows.Forms.CheckBox()
        Me.tdbAllocationParameters = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.tdbSimMethodParameters = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.tabStrategies = New System.Windows.Forms.TabPage()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.optUseAllProfileStrategies = New System.Windows.Forms.RadioButton()
        Me.cmdDisableAllStrategies = New System.Windows.Forms.Button()
        Me.cmdEnableAllStrategies = New System.Windows.Forms.Button()
        Me.chkOptimizeStrategiesSelection = New System.Windows.Forms.CheckBox()
        Me.optSelectMarketStateStrategies = New System.Windows.Forms.RadioButton()
        Me.optUsePortSimStrategiesSetting = New System.Windows.Forms.RadioButton()
        Me.tdbStrategies = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.tabSymbols = New System.Windows.Forms.TabPage()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.cmdAddSymbols = New System.Windows.Forms.Button()
        Me.cmdDeleteSymbols = New System.Windows.Forms.Button()
        Me.tdbSymbols = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.optSelectMarketStateSymbols = New System.Windows.Forms.RadioButton()
        Me.optUsePortSimSymbolsSetting = New System.Windows.Forms.RadioButton()
        Me.tabOptimization = New System.Windows.Forms.TabPage()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.numConvergencePerc = New System.Windows.Forms.NumericUpDown()
        Me.optOptimizationBisection = New System.Windows.Forms.RadioButton()
        Me.optOptimizationIncremental = New System.Windows.Forms.RadioButton()
        Me.optOptimizationExhaustive = New System.Windows.Forms.RadioButton()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdSaveAs = New System.Windows.Forms.Button()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.chkConcurrentMarketStates = New System.Windows.Forms.CheckBox()
        Me.chkAutomatic = New System.Windows.Forms.CheckBox()
        Me.tdbMarketState = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.cmdMarketstateDelete = New System.Windows.Forms.Button()
        Me.cmdMarketStateAdd = New System.Windows.Forms.Button()
        Me.cmdMarketstateMoveUp = New System.Windows.Forms.Button()
        Me.cmdMarketStateMoveDown = New System.Windows.Forms.Button()
        Me.cmdSettings = New System.Windows.Forms.Button()
        Me.mnuMarketStatesRightClick = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuRenameMarketState = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDuplicateMarketState = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdUpload = New System.Windows.Forms.Button()
        Me.tabMethod.SuspendLayout()
        Me.tabMarketState.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        CType(Me.tdbMarketStateParameters, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        Me.tabTradeFiltering.SuspendLayout()
        Me.fraParameters.SuspendLayout()
        CType(Me.tdbFilterParameters, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tdbFilters, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraConditions.SuspendLayout()
        Me.tabTradeRanking.SuspendLayout()
        Me.pnlSubRanks.SuspendLayout()
        Me.fraRankingConditions.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.tdbRankers, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraRankParameters.SuspendLayout()
        CType(Me.tdbRankerParameters, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabAllocation.SuspendLayout()
        Me.grpAllocationRatios.SuspendLayout()
        CType(Me.tdbAllocationParameters, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        CType(Me.tdbSimMethodParameters, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabStrategies.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        CType(Me.tdbStrategies, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabSymbols.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        CType(Me.tdbSymbols, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabOptimization.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        CType(Me.numConvergencePerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tdbMarketState, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.mnuMarketStatesRightClick.SuspendLayout()
        Me.SuspendLayout()
        '
        'tabMethod
        '
        Me.tabMethod.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabMethod.Controls.Add(Me.tabMarketState)
        Me.tabMethod.Controls.Add(Me.tabTradeFiltering)
        Me.tabMethod.Controls.Add(Me.tabTradeRanking)
        Me.tabMethod.Controls.Add(Me.tabAllocation)
        Me.tabMethod.Controls.Add(Me.tabStrategies)
        Me.tabMethod.Controls.Add(Me.tabSymbols)
        Me.tabMethod.Controls.Add(Me.tabOptimization)
        Me.tabMethod.Location = New System.Drawing.Point(255, 5)
        Me.tabMethod.Name = "tabMethod"
        Me.tabMethod.SelectedIndex = 0
        Me.tabMethod.Size = New System.Drawing.Size(692, 496)
        Me.tabMethod.TabIndex = 0
        '
        'tabMarketState
        '
        Me.tabMarketState.Controls.Add(Me.chkCloseAllTradesWhenEnteringMS)
        Me.tabMarketState.Controls.Add(Me.chkCloseAllTradesWhenLeavingMS)
        Me.tabMarketState.Controls.Add(Me.GroupBox3)
        Me.tabMarketState.Controls.Add(Me.GroupBox2)
        Me.tabMarketState.Location = New System.Drawing.Point(4, 22)
        Me.tabMarketState.Name = "tabMarketState"
        Me.tabMarketState.Size = New System.Drawing.Size(684, 470)
        Me.tabMarketState.TabIndex = 3
        Me.tabMarketState.Text = "MarketState"
        Me.tabMarketState.UseVisualStyleBackColor = True
        '
        'chkCloseAllTradesWhenEnteringMS
        '
        Me.chkCloseAllTradesWhenEnteringMS.AutoSize = True
        Me.chkCloseAllTradesWhenEnteringMS.Location = New System.Drawing.Point(13, 212)
        Me.chkCloseAllTradesWhenEnteringMS.Name = "chkCloseAllTradesWhenEnteringMS"
        Me.chkCloseAllTradesWhenEnteringMS.Size = New System.Drawing.Size(256, 17)
        Me.chkCloseAllTradesWhenEnteringMS.TabIndex = 17
        Me.chkCloseAllTradesWhenEnteringMS.Text = "Close All Trades when Entering this Market State"
        Me.chkCloseAllTradesWhenEnteringMS.UseVisualStyleBackColor = True
        '
        'chkCloseAllTradesWhenLeavingMS
        '
        Me.chkCloseAllTradesWhenLeavingMS.AutoSize = True
        Me.chkCloseAllTradesWhenLeavingMS.Location = New System.Drawing.Point(13, 189)
        Me.chkCloseAllTradesWhenLeavingMS.Name = "chkCloseAllTradesWhenLeavingMS"
        Me.chkCloseAllTradesWhenLeavingMS.Size = New System.Drawing.Size(255, 17)
        Me.chkCloseAllTradesWhenLeavingMS.TabIndex = 17
        Me.chkCloseAllTradesWhenLeavingMS.Text = "Close All Trades when Leaving this Market State"
        Me.chkCloseAllTradesWhenLeavingMS.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox3.Controls.Add(Me.cmdMarketStateDeleteFormulaParamater)
        Me.GroupBox3.Controls.Add(Me.cmdMarketStateAddFormulaParamater)
        Me.GroupBox3.Controls.Add(Me.tdbMarketStateParameters)
        Me.GroupBox3.Location = New System.Drawing.Point(330, 3)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(354, 458)
        Me.GroupBox3.TabIndex = 16
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Parameters"
        '
        'cmdMarketStateDeleteFormulaParamater
        '
        Me.cmdMarketStateDeleteFormulaParamater.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdMarketStateDeleteFormulaParamater.Location = New System.Drawing.Point(212, 426)
        Me.cmdMarketStateDeleteFormulaParamater.Name = "cmdMarketStateDeleteFormulaParamater"
        Me.cmdMarketStateDeleteFormulaParamater.Size = New System.Drawing.Size(64, 23)
        Me.cmdMarketStateDeleteFormulaParamater.TabIndex = 1
        Me.cmdMarketStateDeleteFormulaParamater.Text = "Delete"
        '
        'cmdMarketStateAddFormulaParamater
        '
        Me.cmdMarketStateAddFormulaParamater.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdMarketStateAddFormulaParamater.Location = New System.Drawing.Point(282, 426)
        Me.cmdMarketStateAddFormulaParamater.Name = "cmdMarketStateAddFormulaParamater"
        Me.cmdMarketStateAddFormulaParamater.Size = New System.Drawing.Size(64, 23)
        Me.cmdMarketStateAddFormulaParamater.TabIndex = 2
        Me.cmdMarketStateAddFormulaParamater.Text = "Add"
        '
        'tdbMarketStateParameters
        '
        Me.tdbMarketStateParameters.AllowRowSelect = False
        Me.tdbMarketStateParameters.AllowRowSizing = C1.Win.C1TrueDBGrid.RowSizingEnum.None
        Me.tdbMarketStateParameters.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tdbMarketStateParameters.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tdbMarketStateParameters.ExtendRightColumn = True
        Me.tdbMarketStateParameters.FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Standard
        Me.tdbMarketStateParameters.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbMarketStateParameters.Images.Add(CType(resources.GetObject("tdbMarketStateParameters.Images"), System.Drawing.Image))
        Me.tdbMarketStateParameters.Location = New System.Drawing.Point(8, 16)
        Me.tdbMarketStateParameters.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
        Me.tdbMarketStateParameters.MultiSelect = C1.Win.C1TrueDBGrid.MultiSelectEnum.None
        Me.tdbMarketStateParameters.Name = "tdbMarketStateParameters"
        Me.tdbMarketStateParameters.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbMarketStateParameters.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbMarketStateParameters.PreviewInfo.ZoomFactor = 75.0R
        Me.tdbMarketStateParameters.PrintInfo.PageSettings = CType(resources.GetObject("tdbMarketStateParameters.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbMarketStateParameters.Size = New System.Drawing.Size(338, 402)
        Me.tdbMarketStateParameters.TabIndex = 0
        Me.tdbMarketStateParameters.PropBag = resources.GetString("tdbMarketStateParameters.PropBag")
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.txtMarketStateSymbol)
        Me.GroupBox2.Controls.Add(Me.lblMarketStateSymbol)
        Me.GroupBox2.Controls.Add(Me.ctlMarketStateLibrary)
        Me.GroupBox2.Controls.Add(Me.txtMarketStateCondition)
        Me.GroupBox2.Controls.Add(Me.cmdEditMarketState)
        Me.GroupBox2.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(321, 171)
        Me.GroupBox2.TabIndex = 15
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Condition"
        '
        'txtMarketStateSymbol
        '
        Me.txtMarketStateSymbol.Location = New System.Drawing.Point(58, 13)
        Me.txtMarketStateSymbol.Name = "txtMarketStateSymbol"
        Me.txtMarketStateSymbol.Size = New System.Drawing.Size(60, 20)
        Me.txtMarketStateSymbol.TabIndex = 8
        '
        'lblMarketStateSymbol
        '
        Me.lblMarketStateSymbol.AutoSize = True
        Me.lblMarketStateSymbol.Location = New System.Drawing.Point(8, 16)
        Me.lblMarketStateSymbol.Name = "lblMarketStateSymbol"
        Me.lblMarketStateSymbol.Size = New System.Drawing.Size(44, 13)
        Me.lblMarketStateSymbol.TabIndex = 7
        Me.lblMarketStateSymbol.Text = "Symbol:"
        '
        'ctlMarketStateLibrary
        '
        Me.ctlMarketStateLibrary.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ctlMarketStateLibrary.ButtonText = "Li&brary"
        Me.ctlMarketStateLibrary.ContextMenu = Me.mnuNamedFormulas
        Me.ctlMarketStateLibrary.Location = New System.Drawing.Point(222, 138)
        Me.ctlMarketStateLibrary.Name = "ctlMarketStateLibrary"
        Me.ctlMarketStateLibrary.Size = New System.Drawing.Size(96, 23)
        Me.ctlMarketStateLibrary.TabIndex = 6
        Me.ctlMarketStateLibrary.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtMarketStateCondition
        '
        Me.txtMarketStateCondition.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMarketStateCondition.Location = New System.Drawing.Point(8, 43)
        Me.txtMarketStateCondition.Multiline = True
        Me.txtMarketStateCondition.Name = "txtMarketStateCondition"
        Me.txtMarketStateCondition.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtMarketStateCondition.Size = New System.Drawing.Size(310, 88)
        Me.txtMarketStateCondition.TabIndex = 1
        '
        'cmdEditMarketState
        '
        Me.cmdEditMarketState.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdEditMarketState.Location = New System.Drawing.Point(120, 138)
        Me.cmdEditMarketState.Name = "cmdEditMarketState"
        Me.cmdEditMarketState.Size = New System.Drawing.Size(96, 23)
        Me.cmdEditMarketState.TabIndex = 2
        Me.cmdEditMarketState.Text = "For&mula Builder"
        '
        'tabTradeFiltering
        '
        Me.tabTradeFiltering.Controls.Add(Me.cmdFilterAdd)
        Me.tabTradeFiltering.Controls.Add(Me.fraParameters)
        Me.tabTradeFiltering.Controls.Add(Me.cmdFilterDelete)
        Me.tabTradeFiltering.Controls.Add(Me.tdbFilters)
        Me.tabTradeFiltering.Controls.Add(Me.fraConditions)
        Me.tabTradeFiltering.Location = New System.Drawing.Point(4, 22)
        Me.tabTradeFiltering.Name = "tabTradeFiltering"
        Me.tabTradeFiltering.Padding = New System.Windows.Forms.Padding(3)
        Me.tabTradeFiltering.Size = New System.Drawing.Size(684, 470)
        Me.tabTradeFiltering.TabIndex = 0
        Me.tabTradeFiltering.Text = "Trade Filtering"
        Me.tabTradeFiltering.UseVisualStyleBackColor = True
        '
        'cmdFilterAdd
        '
        Me.cmdFilterAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdFilterAdd.Location = New System.Drawing.Point(260, 234)
        Me.cmdFilterAdd.Name = "cmdFilterAdd"
        Me.cmdFilterAdd.Size = New System.Drawing.Size(64, 23)
        Me.cmdFilterAdd.TabIndex = 13
        Me.cmdFilterAdd.Text = "&Add"
        '
        'fraParameters
        '
        Me.fraParameters.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraParameters.Controls.Add(Me.cmdFilterDeleteParam)
        Me.fraParameters.Controls.Add(Me.cmdFilterAddParam)
        Me.fraParameters.Controls.Add(Me.tdbFilterParameters)
        Me.fraParameters.Location = New System.Drawing.Point(330, 3)
        Me.fraParameters.Name = "fraParameters"
        Me.fraParameters.Size = New System.Drawing.Size(339, 459)
        Me.fraParameters.TabIndex = 15
        Me.fraParameters.TabStop = False
        Me.fraParameters.Text = "Parameters"
        '
        'cmdFilterDeleteParam
        '
        Me.cmdFilterDeleteParam.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdFilterDeleteParam.Location = New System.Drawing.Point(197, 427)
        Me.cmdFilterDeleteParam.Name = "cmdFilterDeleteParam"
        Me.cmdFilterDeleteParam.Size = New System.Drawing.Size(64, 23)
        Me.cmdFilterDeleteParam.TabIndex = 1
        Me.cmdFilterDeleteParam.Text = "Delete"
        '
        'cmdFilterAddParam
        '
        Me.cmdFilterAddParam.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdFilterAddParam.Location = New System.Drawing.Point(267, 427)
        Me.cmdFilterAddParam.Name = "cmdFilterAddParam"
        Me.cmdFilterAddParam.Size = New System.Drawing.Size(64, 23)
        Me.cmdFilterAddParam.TabIndex = 2
        Me.cmdFilterAddParam.Text = "Add"
        '
        'tdbFilterParameters
        '
        Me.tdbFilterParameters.AllowRowSelect = False
        Me.tdbFilterParameters.AllowRowSizing = C1.Win.C1TrueDBGrid.RowSizingEnum.None
        Me.tdbFilterParameters.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tdbFilterParameters.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tdbFilterParameters.ExtendRightColumn = True
        Me.tdbFilterParameters.FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Standard
        Me.tdbFilterParameters.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbFilterParameters.Images.Add(CType(resources.GetObject("tdbFilterParameters.Images"), System.Drawing.Image))
        Me.tdbFilterParameters.Location = New System.Drawing.Point(8, 16)
        Me.tdbFilterParameters.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
        Me.tdbFilterParameters.MultiSelect = C1.Win.C1TrueDBGrid.MultiSelectEnum.None
        Me.tdbFilterParameters.Name = "tdbFilterParameters"
        Me.tdbFilterParameters.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbFilterParameters.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbFilterParameters.PreviewInfo.ZoomFactor = 75.0R
        Me.tdbFilterParameters.PrintInfo.PageSettings = CType(resources.GetObject("tdbFilterParameters.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbFilterParameters.Size = New System.Drawing.Size(323, 403)
        Me.tdbFilterParameters.TabIndex = 0
        Me.tdbFilterParameters.PropBag = resources.GetString("tdbFilterParameters.PropBag")
        '
        'cmdFilterDelete
        '
        Me.cmdFilterDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdFilterDelete.Location = New System.Drawing.Point(190, 234)
        Me.cmdFilterDelete.Name = "cmdFilterDelete"
        Me.cmdFilterDelete.Size = New System.Drawing.Size(64, 23)
        Me.cmdFilterDelete.TabIndex = 12
        Me.cmdFilterDelete.Text = "D&elete"
        '
        'tdbFilters
        '
        Me.tdbFilters.AllowColMove = False
        Me.tdbFilters.AllowColSelect = False
        Me.tdbFilters.AllowRowSelect = False
        Me.tdbFilters.AllowRowSizing = C1.Win.C1TrueDBGrid.RowSizingEnum.None
        Me.tdbFilters.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.tdbFilters.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tdbFilters.DirectionAfterEnter = C1.Win.C1TrueDBGrid.DirectionAfterEnterEnum.MoveDown
        Me.tdbFilters.ExtendRightColumn = True
        Me.tdbFilters.FilterBar = True
        Me.tdbFilters.FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Standard
        Me.tdbFilters.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbFilters.Images.Add(CType(resources.GetObject("tdbFilters.Images"), System.Drawing.Image))
        Me.tdbFilters.Location = New System.Drawing.Point(6, 7)
        Me.tdbFilters.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
        Me.tdbFilters.MultiSelect = C1.Win.C1TrueDBGrid.MultiSelectEnum.None
        Me.tdbFilters.Name = "tdbFilters"
        Me.tdbFilters.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbFilters.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbFilters.PreviewInfo.ZoomFactor = 75.0R
        Me.tdbFilters.PrintInfo.PageSettings = CType(resources.GetObject("tdbFilters.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbFilters.Size = New System.Drawing.Size(321, 219)
        Me.tdbFilters.TabIndex = 9
        Me.tdbFilters.Text = "C1TrueDBGrid1"
        Me.tdbFilters.WrapCellPointer = True
        Me.tdbFilters.PropBag = resources.GetString("tdbFilters.PropBag")
        '
        'fraConditions
        '
        Me.fraConditions.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.fraConditions.Controls.Add(Me.ctlFilterLibraryShort)
        Me.fraConditions.Controls.Add(Me.ctlFilterLibraryLong)
        Me.fraConditions.Controls.Add(Me.lblLongCondition)
        Me.fraConditions.Controls.Add(Me.txtFilterLongCondition)
        Me.fraConditions.Controls.Add(Me.cmdFilterEditShort)
        Me.fraConditions.Controls.Add(Me.txtFilterShortCondition)
        Me.fraConditions.Controls.Add(Me.lblShortCondition)
        Me.fraConditions.Controls.Add(Me.cmdFilterEditLong)
        Me.fraConditions.Location = New System.Drawing.Point(4, 264)
        Me.fraConditions.Name = "fraConditions"
        Me.fraConditions.Size = New System.Drawing.Size(323, 199)
        Me.fraConditions.TabIndex = 14
        Me.fraConditions.TabStop = False
        Me.fraConditions.Text = "Conditions"
        '
        'ctlFilterLibraryShort
        '
        Me.ctlFilterLibraryShort.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ctlFilterLibraryShort.ButtonText = "Libra&ry"
        Me.ctlFilterLibraryShort.ContextMenu = Me.mnuNamedFormulas
        Me.ctlFilterLibraryShort.Location = New System.Drawing.Point(224, 168)
        Me.ctlFilterLibraryShort.Name = "ctlFilterLibraryShort"
        Me.ctlFilterLibraryShort.Size = New System.Drawing.Size(96, 23)
        Me.ctlFilterLibraryShort.TabIndex = 7
        Me.ctlFilterLibraryShort.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ctlFilterLibraryLong
        '
        Me.ctlFilterLibraryLong.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ctlFilterLibraryLong.ButtonText = "Li&brary"
        Me.ctlFilterLibraryLong.ContextMenu = Me.mnuNamedFormulas
        Me.ctlFilterLibraryLong.Location = New System.Drawing.Point(224, 88)
        Me.ctlFilterLibraryLong.Name = "ctlFilterLibraryLong"
        Me.ctlFilterLibraryLong.Size = New System.Drawing.Size(96, 23)
        Me.ctlFilterLibraryLong.TabIndex = 6
        Me.ctlFilterLibraryLong.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblLongCondition
        '
        Me.lblLongCondition.Location = New System.Drawing.Point(8, 20)
        Me.lblLongCondition.Name = "lblLongCondition"
        Me.lblLongCondition.Size = New System.Drawing.Size(43, 16)
        Me.lblLongCondition.TabIndex = 0
        Me.lblLongCondition.Text = "Long "
        '
        'txtFilterLongCondition
        '
        Me.txtFilterLongCondition.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFilterLongCondition.Location = New System.Drawing.Point(8, 36)
        Me.txtFilterLongCondition.Multiline = True
        Me.txtFilterLongCondition.Name = "txtFilterLongCondition"
        Me.txtFilterLongCondition.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtFilterLongCondition.Size = New System.Drawing.Size(312, 44)
        Me.txtFilterLongCondition.TabIndex = 1
        '
        'cmdFilterEditShort
        '
        Me.cmdFilterEditShort.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdFilterEditShort.Location = New System.Drawing.Point(120, 168)
        Me.cmdFilterEditShort.Name = "cmdFilterEditShort"
        Me.cmdFilterEditShort.Size = New System.Drawing.Size(96, 23)
        Me.cmdFilterEditShort.TabIndex = 5
        Me.cmdFilterEditShort.Text = "Formula B&ulider"
        '
        'txtFilterShortCondition
        '
        Me.txtFilterShortCondition.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFilterShortCondition.Location = New System.Drawing.Point(8, 120)
        Me.txtFilterShortCondition.Multiline = True
        Me.txtFilterShortCondition.Name = "txtFilterShortCondition"
        Me.txtFilterShortCondition.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtFilterShortCondition.Size = New System.Drawing.Size(312, 44)
        Me.txtFilterShortCondition.TabIndex = 4
        '
        'lblShortCondition
        '
        Me.lblShortCondition.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblShortCondition.Location = New System.Drawing.Point(8, 104)
        Me.lblShortCondition.Name = "lblShortCondition"
        Me.lblShortCondition.Size = New System.Drawing.Size(47, 16)
        Me.lblShortCondition.TabIndex = 3
        Me.lblShortCondition.Text = "Short "
        '
        'cmdFilterEditLong
        '
        Me.cmdFilterEditLong.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdFilterEditLong.Location = New System.Drawing.Point(120, 88)
        Me.cmdFilterEditLong.Name = "cmdFilterEditLong"
        Me.cmdFilterEditLong.Size = New System.Drawing.Size(96, 23)
        Me.cmdFilterEditLong.TabIndex = 2
        Me.cmdFilterEditLong.Text = "For&mula Builder"
        '
        'tabTradeRanking
        '
        Me.tabTradeRanking.Controls.Add(Me.pnlSubRanks)
        Me.tabTradeRanking.Controls.Add(Me.fraRankParameters)
        Me.tabTradeRanking.Location = New System.Drawing.Point(4, 22)
        Me.tabTradeRanking.Name = "tabTradeRanking"
        Me.tabTradeRanking.Padding = New System.Windows.Forms.Padding(3)
        Me.tabTradeRanking.Size = New System.Drawing.Size(684, 470)
        Me.tabTradeRanking.TabIndex = 1
        Me.tabTradeRanking.Text = "Trade Ranking"
        Me.tabTradeRanking.UseVisualStyleBackColor = True
        '
        'pnlSubRanks
        '
        Me.pnlSubRanks.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.pnlSubRanks.Controls.Add(Me.chkScaleIndicatorValues)
        Me.pnlSubRanks.Controls.Add(Me.fraRankingConditions)
        Me.pnlSubRanks.Controls.Add(Me.cmdRankerAdd)
        Me.pnlSubRanks.Controls.Add(Me.tdbRankers)
        Me.pnlSubRanks.Controls.Add(Me.cmdRankerDelete)
        Me.pnlSubRanks.Location = New System.Drawing.Point(4, 6)
        Me.pnlSubRanks.Name = "pnlSubRanks"
        Me.pnlSubRanks.Size = New System.Drawing.Size(359, 462)
        Me.pnlSubRanks.TabIndex = 16
        '
        'chkScaleIndicatorValues
        '
        Me.chkScaleIndicatorValues.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkScaleIndicatorValues.AutoSize = True
        Me.chkScaleIndicatorValues.Location = New System.Drawing.Point(19, 220)
        Me.chkScaleIndicatorValues.Name = "chkScaleIndicatorValues"
        Me.chkScaleIndicatorValues.Size = New System.Drawing.Size(132, 17)
        Me.chkScaleIndicatorValues.TabIndex = 15
        Me.chkScaleIndicatorValues.Text = "Scale Indicator Values"
        Me.chkScaleIndicatorValues.UseVisualStyleBackColor = True
        '
        'fraRankingConditions
        '
        Me.fraRankingConditions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraRankingConditions.Controls.Add(Me.Panel2)
        Me.fraRankingConditions.Controls.Add(Me.ctlRankerLibraryShort)
        Me.fraRankingConditions.Controls.Add(Me.ctlRankerLibraryLong)
        Me.fraRankingConditions.Controls.Add(Me.lblRankingLong)
        Me.fraRankingConditions.Controls.Add(Me.txtRankerLongCondition)
        Me.fraRankingConditions.Controls.Add(Me.cmdRankerEditShort)
        Me.fraRankingConditions.Controls.Add(Me.txtRankerShortCondition)
        Me.fraRankingConditions.Controls.Add(Me.lblRankingShort)
        Me.fraRankingConditions.Controls.Add(Me.cmdRankerEditLong)
        Me.fraRankingConditions.Controls.Add(Me.Panel1)
        Me.fraRankingConditions.Location = New System.Drawing.Point(4, 244)
        Me.fraRankingConditions.Name = "fraRankingConditions"
        Me.fraRankingConditions.Size = New System.Drawing.Size(350, 213)
        Me.fraRankingConditions.TabIndex = 14
        Me.fraRankingConditions.TabStop = False
        Me.fraRankingConditions.Text = "Conditions"
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel2.Controls.Add(Me.optSortLongsSmart)
        Me.Panel2.Controls.Add(Me.Label7)
        Me.Panel2.Controls.Add(Me.optSortLongsDescending)
        Me.Panel2.Controls.Add(Me.optSortLongsAscending)
        Me.Panel2.Location = New System.Drawing.Point(81, 14)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(265, 23)
        Me.Panel2.TabIndex = 15
        '
        'optSortLongsSmart
        '
        Me.optSortLongsSmart.AutoSize = True
        Me.optSortLongsSmart.Location = New System.Drawing.Point(241, 4)
        Me.optSortLongsSmart.Name = "optSortLongsSmart"
        Me.optSortLongsSmart.Size = New System.Drawing.Size(52, 17)
        Me.optSortLongsSmart.TabIndex = 15
        Me.optSortLongsSmart.TabStop = True
        Me.optSortLongsSmart.Text = "Smart"
        Me.optSortLongsSmart.UseVisualStyleBackColor = True
        Me.optSortLongsSmart.Visible = False
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(40, 6)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(29, 13)
        Me.Label7.TabIndex = 11
        Me.Label7.Text = "Sort:"
        '
        'optSortLongsDescending
        '
        Me.optSortLongsDescending.AutoSize = True
        Me.optSortLongsDescending.Location = New System.Drawing.Point(155, 4)
        Me.optSortLongsDescending.Name = "optSortLongsDescending"
        Me.optSortLongsDescending.Size = New System.Drawing.Size(82, 17)
        Me.optSortLongsDescending.TabIndex = 10
        Me.optSortLongsDescending.Text = "Descending"
        Me.optSortLongsDescending.UseVisualStyleBackColor = True
        '
        'optSortLongsAscending
        '
        Me.optSortLongsAscending.AutoSize = True
        Me.optSortLongsAscending.Checked = True
        Me.optSortLongsAscending.Location = New System.Drawing.Point(76, 4)
        Me.optSortLongsAscending.Name = "optSortLongsAscending"
        Me.optSortLongsAscending.Size = New System.Drawing.Size(75, 17)
        Me.optSortLongsAscending.TabIndex = 9
        Me.optSortLongsAscending.TabStop = True
        Me.optSortLongsAscending.Text = "Ascending"
        Me.optSortLongsAscending.UseVisualStyleBackColor = True
        '
        'ctlRankerLibraryShort
        '
        Me.ctlRankerLibraryShort.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ctlRankerLibraryShort.ButtonText = "Libra&ry"
        Me.ctlRankerLibraryShort.ContextMenu = Me.mnuNamedFormulas
        Me.ctlRankerLibraryShort.Location = New System.Drawing.Point(249, 187)
        Me.ctlRankerLibraryShort.Name = "ctlRankerLibraryShort"
        Me.ctlRankerLibraryShort.Size = New System.Drawing.Size(96, 23)
        Me.ctlRankerLibraryShort.TabIndex = 7
        Me.ctlRankerLibraryShort.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ctlRankerLibraryLong
        '
        Me.ctlRankerLibraryLong.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ctlRankerLibraryLong.ButtonText = "Li&brary"
        Me.ctlRankerLibraryLong.ContextMenu = Me.mnuNamedFormulas
        Me.ctlRankerLibraryLong.Location = New System.Drawing.Point(249, 85)
        Me.ctlRankerLibraryLong.Name = "ctlRankerLibraryLong"
        Me.ctlRankerLibraryLong.Size = New System.Drawing.Size(96, 23)
        Me.ctlRankerLibraryLong.TabIndex = 6
        Me.ctlRankerLibraryLong.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblRankingLong
        '
        Me.lblRankingLong.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRankingLong.Location = New System.Drawing.Point(6, 18)
        Me.lblRankingLong.Name = "lblRankingLong"
        Me.lblRankingLong.Size = New System.Drawing.Size(43, 16)
        Me.lblRankingLong.TabIndex = 0
        Me.lblRankingLong.Text = "Long "
        '
        'txtRankerLongCondition
        '
        Me.txtRankerLongCondition.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtRankerLongCondition.Location = New System.Drawing.Point(6, 37)
        Me.txtRankerLongCondition.Multiline = True
        Me.txtRankerLongCondition.Name = "txtRankerLongCondition"
        Me.txtRankerLongCondition.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtRankerLongCondition.Size = New System.Drawing.Size(339, 44)
        Me.txtRankerLongCondition.TabIndex = 1
        '
        'cmdRankerEditShort
        '
        Me.cmdRankerEditShort.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdRankerEditShort.Location = New System.Drawing.Point(145, 187)
        Me.cmdRankerEditShort.Name = "cmdRankerEditShort"
        Me.cmdRankerEditShort.Size = New System.Drawing.Size(96, 23)
        Me.cmdRankerEditShort.TabIndex = 5
        Me.cmdRankerEditShort.Text = "Formula B&uilder"
        '
        'txtRankerShortCondition
        '
        Me.txtRankerShortCondition.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtRankerShortCondition.Location = New System.Drawing.Point(6, 139)
        Me.txtRankerShortCondition.Multiline = True
        Me.txtRankerShortCondition.Name = "txtRankerShortCondition"
        Me.txtRankerShortCondition.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtRankerShortCondition.Size = New System.Drawing.Size(339, 44)
        Me.txtRankerShortCondition.TabIndex = 4
        '
        'lblRankingShort
        '
        Me.lblRankingShort.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblRankingShort.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRankingShort.Location = New System.Drawing.Point(3, 121)
        Me.lblRankingShort.Name = "lblRankingShort"
        Me.lblRankingShort.Size = New System.Drawing.Size(47, 16)
        Me.lblRankingShort.TabIndex = 3
        Me.lblRankingShort.Text = "Short "
        '
        'cmdRankerEditLong
        '
        Me.cmdRankerEditLong.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdRankerEditLong.Location = New System.Drawing.Point(145, 85)
        Me.cmdRankerEditLong.Name = "cmdRankerEditLong"
        Me.cmdRankerEditLong.Size = New System.Drawing.Size(96, 23)
        Me.cmdRankerEditLong.TabIndex = 2
        Me.cmdRankerEditLong.Text = "For&mula Builder"
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.Controls.Add(Me.optSortShortsSmart)
        Me.Panel1.Controls.Add(Me.optSortShortsDescending)
        Me.Panel1.Controls.Add(Me.Label8)
        Me.Panel1.Controls.Add(Me.optSortShortsAscending)
        Me.Panel1.Location = New System.Drawing.Point(81, 117)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(265, 23)
        Me.Panel1.TabIndex = 15
        '
        'optSortShortsSmart
        '
        Me.optSortShortsSmart.AutoSize = True
        Me.optSortShortsSmart.Location = New System.Drawing.Point(241, 2)
        Me.optSortShortsSmart.Name = "optSortShortsSmart"
        Me.optSortShortsSmart.Size = New System.Drawing.Size(52, 17)
        Me.optSortShortsSmart.TabIndex = 15
        Me.optSortShortsSmart.TabStop = True
        Me.optSortShortsSmart.Text = "Smart"
        Me.optSortShortsSmart.UseVisualStyleBackColor = True
        Me.optSortShortsSmart.Visible = False
        '
        'optSortShortsDescending
        '
        Me.optSortShortsDescending.AutoSize = True
        Me.optSortShortsDescending.Checked = True
        Me.optSortShortsDescending.Location = New System.Drawing.Point(155, 2)
        Me.optSortShortsDescending.Name = "optSortShortsDescending"
        Me.optSortShortsDescending.Size = New System.Drawing.Size(82, 17)
        Me.optSortShortsDescending.TabIndex = 13
        Me.optSortShortsDescending.TabStop = True
        Me.optSortShortsDescending.Text = "Descending"
        Me.optSortShortsDescending.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(40, 4)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(29, 13)
        Me.Label8.TabIndex = 14
        Me.Label8.Text = "Sort:"
        '
        'optSortShortsAscending
        '
        Me.optSortShortsAscending.AutoSize = True
        Me.optSortShortsAscending.Location = New System.Drawing.Point(76, 2)
        Me.optSortShortsAscending.Name = "optSortShortsAscending"
        Me.optSortShortsAscending.Size = New System.Drawing.Size(75, 17)
        Me.optSortShortsAscending.TabIndex = 12
        Me.optSortShortsAscending.Text = "Ascending"
        Me.optSortShortsAscending.UseVisualStyleBackColor = True
        '
        'cmdRankerAdd
        '
        Me.cmdRankerAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdRankerAdd.Location = New System.Drawing.Point(290, 214)
        Me.cmdRankerAdd.Name = "cmdRankerAdd"
        Me.cmdRankerAdd.Size = New System.Drawing.Size(64, 23)
        Me.cmdRankerAdd.TabIndex = 13
        Me.cmdRankerAdd.Text = "&Add"
        '
        'tdbRankers
        '
        Me.tdbRankers.AllowColMove = False
        Me.tdbRankers.AllowColSelect = False
        Me.tdbRankers.AllowRowSelect = False
        Me.tdbRankers.AllowRowSizing = C1.Win.C1TrueDBGrid.RowSizingEnum.None
        Me.tdbRankers.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tdbRankers.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tdbRankers.DirectionAfterEnter = C1.Win.C1TrueDBGrid.DirectionAfterEnterEnum.MoveDown
        Me.tdbRankers.ExtendRightColumn = True
        Me.tdbRankers.FilterBar = True
        Me.tdbRankers.FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Standard
        Me.tdbRankers.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbRankers.Images.Add(CType(resources.GetObject("tdbRankers.Images"), System.Drawing.Image))
        Me.tdbRankers.Location = New System.Drawing.Point(5, 3)
        Me.tdbRankers.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
        Me.tdbRankers.MultiSelect = C1.Win.C1TrueDBGrid.MultiSelectEnum.None
        Me.tdbRankers.Name = "tdbRankers"
        Me.tdbRankers.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbRankers.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbRankers.PreviewInfo.ZoomFactor = 75.0R
        Me.tdbRankers.PrintInfo.PageSettings = CType(resources.GetObject("tdbRankers.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbRankers.Size = New System.Drawing.Size(349, 206)
        Me.tdbRankers.TabIndex = 9
        Me.tdbRankers.Text = "C1TrueDBGrid1"
        Me.tdbRankers.WrapCellPointer = True
        Me.tdbRankers.PropBag = resources.GetString("tdbRankers.PropBag")
        '
        'cmdRankerDelete
        '
        Me.cmdRankerDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdRankerDelete.Location = New System.Drawing.Point(220, 214)
        Me.cmdRankerDelete.Name = "cmdRankerDelete"
        Me.cmdRankerDelete.Size = New System.Drawing.Size(64, 23)
        Me.cmdRankerDelete.TabIndex = 12
        Me.cmdRankerDelete.Text = "D&elete"
        '
        'fraRankParameters
        '
        Me.fraRankParameters.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraRankParameters.Controls.Add(Me.cmdRankerParameterDelete)
        Me.fraRankParameters.Controls.Add(Me.cmdRankerAddParameter)
        Me.fraRankParameters.Controls.Add(Me.tdbRankerParameters)
        Me.fraRankParameters.Location = New System.Drawing.Point(364, 0)
        Me.fraRankParameters.Name = "fraRankParameters"
        Me.fraRankParameters.Size = New System.Drawing.Size(300, 462)
        Me.fraRankParameters.TabIndex = 15
        Me.fraRankParameters.TabStop = False
        Me.fraRankParameters.Text = "Parameters"
        '
        'cmdRankerParameterDelete
        '
        Me.cmdRankerParameterDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdRankerParameterDelete.Location = New System.Drawing.Point(163, 429)
        Me.cmdRankerParameterDelete.Name = "cmdRankerParameterDelete"
        Me.cmdRankerParameterDelete.Size = New System.Drawing.Size(64, 23)
        Me.cmdRankerParameterDelete.TabIndex = 1
        Me.cmdRankerParameterDelete.Text = "Delete"
        '
        'cmdRankerAddParameter
        '
        Me.cmdRankerAddParameter.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdRankerAddParameter.Location = New System.Drawing.Point(233, 429)
        Me.cmdRankerAddParameter.Name = "cmdRankerAddParameter"
        Me.cmdRankerAddParameter.Size = New System.Drawing.Size(64, 23)
        Me.cmdRankerAddParameter.TabIndex = 2
        Me.cmdRankerAddParameter.Text = "Add"
        '
        'tdbRankerParameters
        '
        Me.tdbRankerParameters.AllowRowSelect = False
        Me.tdbRankerParameters.AllowRowSizing = C1.Win.C1TrueDBGrid.RowSizingEnum.None
        Me.tdbRankerParameters.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tdbRankerParameters.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tdbRankerParameters.ExtendRightColumn = True
        Me.tdbRankerParameters.FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Standard
        Me.tdbRankerParameters.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbRankerParameters.Images.Add(CType(resources.GetObject("tdbRankerParameters.Images"), System.Drawing.Image))
        Me.tdbRankerParameters.Location = New System.Drawing.Point(6, 16)
        Me.tdbRankerParameters.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
        Me.tdbRankerParameters.MultiSelect = C1.Win.C1TrueDBGrid.MultiSelectEnum.None
        Me.tdbRankerParameters.Name = "tdbRankerParameters"
        Me.tdbRankerParameters.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbRankerParameters.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbRankerParameters.PreviewInfo.ZoomFactor = 75.0R
        Me.tdbRankerParameters.PrintInfo.PageSettings = CType(resources.GetObject("tdbRankerParameters.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbRankerParameters.Size = New System.Drawing.Size(289, 406)
        Me.tdbRankerParameters.TabIndex = 0
        Me.tdbRankerParameters.PropBag = resources.GetString("tdbRankerParameters.PropBag")
        '
        'tabAllocation
        '
        Me.tabAllocation.Controls.Add(Me.lblAllocationMethod)
        Me.tabAllocation.Controls.Add(Me.cmbAllocationMethods)
        Me.tabAllocation.Controls.Add(Me.grpAllocationRatios)
        Me.tabAllocation.Controls.Add(Me.GroupBox1)
        Me.tabAllocation.Location = New System.Drawing.Point(4, 22)
        Me.tabAllocation.Name = "tabAllocation"
        Me.tabAllocation.Padding = New System.Windows.Forms.Padding(3)
        Me.tabAllocation.Size = New System.Drawing.Size(684, 470)
        Me.tabAllocation.TabIndex = 2
        Me.tabAllocation.Text = "Allocation"
        Me.tabAllocation.UseVisualStyleBackColor = True
        '
        'lblAllocationMethod
        '
        Me.lblAllocationMethod.AutoSize = True
        Me.lblAllocationMethod.Location = New System.Drawing.Point(12, 11)
        Me.lblAllocationMethod.Name = "lblAllocationMethod"
        Me.lblAllocationMethod.Size = New System.Drawing.Size(133, 13)
        Me.lblAllocationMethod.TabIndex = 19
        Me.lblAllocationMethod.Text = "Allocation Method To Use:"
        '
        'cmbAllocationMethods
        '
        Me.cmbAllocationMethods.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbAllocationMethods.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAllocationMethods.FormattingEnabled = True
        Me.cmbAllocationMethods.Location = New System.Drawing.Point(151, 8)
        Me.cmbAllocationMethods.Name = "cmbAllocationMethods"
        Me.cmbAllocationMethods.Size = New System.Drawing.Size(504, 21)
        Me.cmbAllocationMethods.TabIndex = 18
        '
        'grpAllocationRatios
        '
        Me.grpAllocationRatios.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpAllocationRatios.Controls.Add(Me.chkCountOpenPositions)
        Me.grpAllocationRatios.Controls.Add(Me.tdbAllocationParameters)
        Me.grpAllocationRatios.Location = New System.Drawing.Point(7, 274)
        Me.grpAllocationRatios.Name = "grpAllocationRatios"
        Me.grpAllocationRatios.Size = New System.Drawing.Size(648, 197)
        Me.grpAllocationRatios.TabIndex = 1
        Me.grpAllocationRatios.TabStop = False
        Me.grpAllocationRatios.Text = "Allocation Ratios"
        '
        'chkCountOpenPositions
        '
        Me.chkCountOpenPositions.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkCountOpenPositions.AutoSize = True
        Me.chkCountOpenPositions.Location = New System.Drawing.Point(6, 174)
        Me.chkCountOpenPositions.Name = "chkCountOpenPositions"
        Me.chkCountOpenPositions.Size = New System.Drawing.Size(125, 17)
        Me.chkCountOpenPositions.TabIndex = 3
        Me.chkCountOpenPositions.Text = "Use In Trade Signals"
        Me.chkCountOpenPositions.UseVisualStyleBackColor = True
        '
        'tdbAllocationParameters
        '
        Me.tdbAllocationParameters.AllowRowSelect = False
        Me.tdbAllocationParameters.AllowRowSizing = C1.Win.C1TrueDBGrid.RowSizingEnum.None
        Me.tdbAllocationParameters.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tdbAllocationParameters.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tdbAllocationParameters.ExtendRightColumn = True
        Me.tdbAllocationParameters.FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Standard
        Me.tdbAllocationParameters.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbAllocationParameters.Images.Add(CType(resources.GetObject("tdbAllocationParameters.Images"), System.Drawing.Image))
        Me.tdbAllocationParameters.Location = New System.Drawing.Point(6, 19)
        Me.tdbAllocationParameters.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
        Me.tdbAllocationParameters.MultiSelect = C1.Win.C1TrueDBGrid.MultiSelectEnum.None
        Me.tdbAllocationParameters.Name = "tdbAllocationParameters"
        Me.tdbAllocationParameters.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbAllocationParameters.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbAllocationParameters.PreviewInfo.ZoomFactor = 75.0R
        Me.tdbAllocationParameters.PrintInfo.PageSettings = CType(resources.GetObject("tdbAllocationParameters.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbAllocationParameters.Size = New System.Drawing.Size(636, 150)
        Me.tdbAllocationParameters.TabIndex = 2
        Me.tdbAllocationParameters.PropBag = resources.GetString("tdbAllocationParameters.PropBag")
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.tdbSimMethodParameters)
        Me.GroupBox1.Location = New System.Drawing.Point(7, 35)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(648, 233)
        Me.GroupBox1.TabIndex = 16
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Parameters"
        '
        'tdbSimMethodParameters
        '
        Me.tdbSimMethodParameters.AllowRowSelect = False
        Me.tdbSimMethodParameters.AllowRowSizing = C1.Win.C1TrueDBGrid.RowSizingEnum.None
        Me.tdbSimMethodParameters.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tdbSimMethodParameters.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tdbSimMethodParameters.ExtendRightColumn = True
        Me.tdbSimMethodParameters.FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Standard
        Me.tdbSimMethodParameters.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbSimMethodParameters.Images.Add(CType(resources.GetObject("tdbSimMethodParameters.Images"), System.Drawing.Image))
        Me.tdbSimMethodParameters.Location = New System.Drawing.Point(6, 19)
        Me.tdbSimMethodParameters.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
        Me.tdbSimMethodParameters.MultiSelect = C1.Win.C1TrueDBGrid.MultiSelectEnum.None
        Me.tdbSimMethodParameters.Name = "tdbSimMethodParameters"
        Me.tdbSimMethodParameters.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbSimMethodParameters.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbSimMethodParameters.PreviewInfo.ZoomFactor = 75.0R
        Me.tdbSimMethodParameters.PrintInfo.PageSettings = CType(resources.GetObject("tdbSimMethodParameters.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbSimMethodParameters.Size = New System.Drawing.Size(636, 208)
        Me.tdbSimMethodParameters.TabIndex = 0
        Me.tdbSimMethodParameters.PropBag = resources.GetString("tdbSimMethodParameters.PropBag")
        '
        'tabStrategies
        '
        Me.tabStrategies.Controls.Add(Me.GroupBox5)
        Me.tabStrategies.Location = New System.Drawing.Point(4, 22)
        Me.tabStrategies.Name = "tabStrategies"
        Me.tabStrategies.Size = New System.Drawing.Size(684, 470)
        Me.tabStrategies.TabIndex = 5
        Me.tabStrategies.Text = "Strategies"
        Me.tabStrategies.UseVisualStyleBackColor = True
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.optUseAllProfileStrategies)
        Me.GroupBox5.Controls.Add(Me.cmdDisableAllStrategies)
        Me.GroupBox5.Controls.Add(Me.cmdEnableAllStrategies)
        Me.GroupBox5.Controls.Add(Me.chkOptimizeStrategiesSelection)
        Me.GroupBox5.Controls.Add(Me.optSelectMarketStateStrategies)
        Me.GroupBox5.Controls.Add(Me.optUsePortSimStrategiesSetting)
        Me.GroupBox5.Controls.Add(Me.tdbStrategies)
        Me.GroupBox5.Location = New System.Drawing.Point(11, 4)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(388, 368)
        Me.GroupBox5.TabIndex = 8
        Me.GroupBox5.TabStop = False
        '
        'optUseAllProfileStrategies
        '
        Me.optUseAllProfileStrategies.AutoSize = True
        Me.optUseAllProfileStrategies.Location = New System.Drawing.Point(19, 44)
        Me.optUseAllProfileStrategies.Name = "optUseAllProfileStrategies"
        Me.optUseAllProfileStrategies.Size = New System.Drawing.Size(188, 17)
        Me.optUseAllProfileStrategies.TabIndex = 9
        Me.optUseAllProfileStrategies.TabStop = True
        Me.optUseAllProfileStrategies.Text = "Use All Strategies in Current Profile"
        Me.optUseAllProfileStrategies.UseVisualStyleBackColor = True
        '
        'cmdDisableAllStrategies
        '
        Me.cmdDisableAllStrategies.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDisableAllStrategies.Location = New System.Drawing.Point(302, 318)
        Me.cmdDisableAllStrategies.Name = "cmdDisableAllStrategies"
        Me.cmdDisableAllStrategies.Size = New System.Drawing.Size(68, 21)
        Me.cmdDisableAllStrategies.TabIndex = 8
        Me.cmdDisableAllStrategies.Text = "Disable All"
        Me.cmdDisableAllStrategies.UseVisualStyleBackColor = True
        '
        'cmdEnableAllStrategies
        '
        Me.cmdEnableAllStrategies.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdEnableAllStrategies.Location = New System.Drawing.Point(232, 318)
        Me.cmdEnableAllStrategies.Name = "cmdEnableAllStrategies"
        Me.cmdEnableAllStrategies.Size = New System.Drawing.Size(68, 21)
        Me.cmdEnableAllStrategies.TabIndex = 8
        Me.cmdEnableAllStrategies.Text = "Enable All"
        Me.cmdEnableAllStrategies.UseVisualStyleBackColor = True
        '
        'chkOptimizeStrategiesSelection
        '
        Me.chkOptimizeStrategiesSelection.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkOptimizeStrategiesSelection.AutoSize = True
        Me.chkOptimizeStrategiesSelection.Location = New System.Drawing.Point(19, 343)
        Me.chkOptimizeStrategiesSelection.Name = "chkOptimizeStrategiesSelection"
        Me.chkOptimizeStrategiesSelection.Size = New System.Drawing.Size(116, 17)
        Me.chkOptimizeStrategiesSelection.TabIndex = 7
        Me.chkOptimizeStrategiesSelection.Text = "Optimize Strategies"
        Me.chkOptimizeStrategiesSelection.UseVisualStyleBackColor = True
        '
        'optSelectMarketStateStrategies
        '
        Me.optSelectMarketStateStrategies.AutoSize = True
        Me.optSelectMarketStateStrategies.Location = New System.Drawing.Point(19, 67)
        Me.optSelectMarketStateStrategies.Name = "optSelectMarketStateStrategies"
        Me.optSelectMarketStateStrategies.Size = New System.Drawing.Size(130, 17)
        Me.optSelectMarketStateStrategies.TabIndex = 6
        Me.optSelectMarketStateStrategies.TabStop = True
        Me.optSelectMarketStateStrategies.Text = "Use These Strategies:"
        Me.optSelectMarketStateStrategies.UseVisualStyleBackColor = True
        '
        'optUsePortSimStrategiesSetting
        '
        Me.optUsePortSimStrategiesSetting.AutoSize = True
        Me.optUsePortSimStrategiesSetting.Location = New System.Drawing.Point(19, 21)
        Me.optUsePortSimStrategiesSetting.Name = "optUsePortSimStrategiesSetting"
        Me.optUsePortSimStrategiesSetting.Size = New System.Drawing.Size(237, 17)
        Me.optUsePortSimStrategiesSetting.TabIndex = 6
        Me.optUsePortSimStrategiesSetting.TabStop = True
        Me.optUsePortSimStrategiesSetting.Text = "Use Portfolio Simulation Setting for Strategies"
        Me.optUsePortSimStrategiesSetting.UseVisualStyleBackColor = True
        '
        'tdbStrategies
        '
        Me.tdbStrategies.AllowRowSelect = False
        Me.tdbStrategies.AllowRowSizing = C1.Win.C1TrueDBGrid.RowSizingEnum.None
        Me.tdbStrategies.AllowSort = False
        Me.tdbStrategies.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tdbStrategies.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tdbStrategies.ExtendRightColumn = True
        Me.tdbStrategies.FetchRowStyles = True
        Me.tdbStrategies.FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Standard
        Me.tdbStrategies.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbStrategies.Images.Add(CType(resources.GetObject("tdbStrategies.Images"), System.Drawing.Image))
        Me.tdbStrategies.Location = New System.Drawing.Point(38, 90)
        Me.tdbStrategies.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
        Me.tdbStrategies.MultiSelect = C1.Win.C1TrueDBGrid.MultiSelectEnum.None
        Me.tdbStrategies.Name = "tdbStrategies"
        Me.tdbStrategies.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbStrategies.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbStrategies.PreviewInfo.ZoomFactor = 75.0R
        Me.tdbStrategies.PrintInfo.PageSettings = CType(resources.GetObject("tdbStrategies.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbStrategies.RecordSelectors = False
        Me.tdbStrategies.Size = New System.Drawing.Size(334, 223)
        Me.tdbStrategies.TabIndex = 5
        Me.tdbStrategies.PropBag = resources.GetString("tdbStrategies.PropBag")
        '
        'tabSymbols
        '
        Me.tabSymbols.Controls.Add(Me.GroupBox6)
        Me.tabSymbols.Location = New System.Drawing.Point(4, 22)
        Me.tabSymbols.Name = "tabSymbols"
        Me.tabSymbols.Size = New System.Drawing.Size(684, 470)
        Me.tabSymbols.TabIndex = 6
        Me.tabSymbols.Text = "Symbols"
        Me.tabSymbols.UseVisualStyleBackColor = True
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.cmdAddSymbols)
        Me.GroupBox6.Controls.Add(Me.cmdDeleteSymbols)
        Me.GroupBox6.Controls.Add(Me.tdbSymbols)
        Me.GroupBox6.Controls.Add(Me.optSelectMarketStateSymbols)
        Me.GroupBox6.Controls.Add(Me.optUsePortSimSymbolsSetting)
        Me.GroupBox6.Location = New System.Drawing.Point(11, 4)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(388, 341)
        Me.GroupBox6.TabIndex = 9
        Me.GroupBox6.TabStop = False
        '
        'cmdAddSymbols
        '
        Me.cmdAddSymbols.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdAddSymbols.Location = New System.Drawing.Point(303, 314)
        Me.cmdAddSymbols.Name = "cmdAddSymbols"
        Me.cmdAddSymbols.Size = New System.Drawing.Size(64, 23)
        Me.cmdAddSymbols.TabIndex = 15
        Me.cmdAddSymbols.Text = "Add"
        '
        'cmdDeleteSymbols
        '
        Me.cmdDeleteSymbols.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDeleteSymbols.Location = New System.Drawing.Point(233, 314)
        Me.cmdDeleteSymbols.Name = "cmdDeleteSymbols"
        Me.cmdDeleteSymbols.Size = New System.Drawing.Size(64, 23)
        Me.cmdDeleteSymbols.TabIndex = 14
        Me.cmdDeleteSymbols.Text = "Delete"
        '
        'tdbSymbols
        '
        Me.tdbSymbols.AllowRowSizing = C1.Win.C1TrueDBGrid.RowSizingEnum.None
        Me.tdbSymbols.AllowSort = False
        Me.tdbSymbols.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tdbSymbols.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tdbSymbols.ExtendRightColumn = True
        Me.tdbSymbols.FetchRowStyles = True
        Me.tdbSymbols.FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Standard
        Me.tdbSymbols.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbSymbols.Images.Add(CType(resources.GetObject("tdbSymbols.Images"), System.Drawing.Image))
        Me.tdbSymbols.Location = New System.Drawing.Point(38, 67)
        Me.tdbSymbols.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
        Me.tdbSymbols.MultiSelect = C1.Win.C1TrueDBGrid.MultiSelectEnum.None
        Me.tdbSymbols.Name = "tdbSymbols"
        Me.tdbSymbols.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbSymbols.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbSymbols.PreviewInfo.ZoomFactor = 75.0R
        Me.tdbSymbols.PrintInfo.PageSettings = CType(resources.GetObject("tdbSymbols.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbSymbols.RecordSelectors = False
        Me.tdbSymbols.Size = New System.Drawing.Size(334, 244)
        Me.tdbSymbols.TabIndex = 8
        Me.tdbSymbols.PropBag = resources.GetString("tdbSymbols.PropBag")
        '
        'optSelectMarketStateSymbols
        '
        Me.optSelectMarketStateSymbols.AutoSize = True
        Me.optSelectMarketStateSymbols.Location = New System.Drawing.Point(19, 44)
        Me.optSelectMarketStateSymbols.Name = "optSelectMarketStateSymbols"
        Me.optSelectMarketStateSymbols.Size = New System.Drawing.Size(122, 17)
        Me.optSelectMarketStateSymbols.TabIndex = 6
        Me.optSelectMarketStateSymbols.TabStop = True
        Me.optSelectMarketStateSymbols.Text = "Use These Symbols:"
        Me.optSelectMarketStateSymbols.UseVisualStyleBackColor = True
        '
        'optUsePortSimSymbolsSetting
        '
        Me.optUsePortSimSymbolsSetting.AutoSize = True
        Me.optUsePortSimSymbolsSetting.Location = New System.Drawing.Point(19, 21)
        Me.optUsePortSimSymbolsSetting.Name = "optUsePortSimSymbolsSetting"
        Me.optUsePortSimSymbolsSetting.Size = New System.Drawing.Size(229, 17)
        Me.optUsePortSimSymbolsSetting.TabIndex = 6
        Me.optUsePortSimSymbolsSetting.TabStop = True
        Me.optUsePortSimSymbolsSetting.Text = "Use Portfolio Simulation Setting for Symbols"
        Me.optUsePortSimSymbolsSetting.UseVisualStyleBackColor = True
        '
        'tabOptimization
        '
        Me.tabOptimization.Controls.Add(Me.GroupBox4)
        Me.tabOptimization.Location = New System.Drawing.Point(4, 22)
        Me.tabOptimization.Name = "tabOptimization"
        Me.tabOptimization.Size = New System.Drawing.Size(684, 470)
        Me.tabOptimization.TabIndex = 4
        Me.tabOptimization.Text = "Optimization"
        Me.tabOptimization.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.Label1)
        Me.GroupBox4.Controls.Add(Me.numConvergencePerc)
        Me.GroupBox4.Controls.Add(Me.optOptimizationBisection)
        Me.GroupBox4.Controls.Add(Me.optOptimizationIncremental)
        Me.GroupBox4.Controls.Add(Me.optOptimizationExhaustive)
        Me.GroupBox4.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(518, 53)
        Me.GroupBox4.TabIndex = 1
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Optimization Method"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(478, 23)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(15, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "%"
        '
        'numConvergencePerc
        '
        Me.numConvergencePerc.Location = New System.Drawing.Point(439, 18)
        Me.numConvergencePerc.Name = "numConvergencePerc"
        Me.numConvergencePerc.Size = New System.Drawing.Size(40, 20)
        Me.numConvergencePerc.TabIndex = 2
        '
        'optOptimizationBisection
        '
        Me.optOptimizationBisection.AutoSize = True
        Me.optOptimizationBisection.Location = New System.Drawing.Point(262, 19)
        Me.optOptimizationBisection.Name = "optOptimizationBisection"
        Me.optOptimizationBisection.Size = New System.Drawing.Size(172, 17)
        Me.optOptimizationBisection.TabIndex = 2
        Me.optOptimizationBisection.TabStop = True
        Me.optOptimizationBisection.Text = "Bisection with Convergence at:"
        Me.optOptimizationBisection.UseVisualStyleBackColor = True
        '
        'optOptimizationIncremental
        '
        Me.optOptimizationIncremental.AutoSize = True
        Me.optOptimizationIncremental.Location = New System.Drawing.Point(153, 19)
        Me.optOptimizationIncremental.Name = "optOptimizationIncremental"
        Me.optOptimizationIncremental.Size = New System.Drawing.Size(80, 17)
        Me.optOptimizationIncremental.TabIndex = 2
        Me.optOptimizationIncremental.TabStop = True
        Me.optOptimizationIncremental.Text = "Incremental"
        Me.optOptimizationIncremental.UseVisualStyleBackColor = True
        '
        'optOptimizationExhaustive
        '
        Me.optOptimizationExhaustive.AutoSize = True
        Me.optOptimizationExhaustive.Location = New System.Drawing.Point(45, 19)
        Me.optOptimizationExhaustive.Name = "optOptimizationExhaustive"
        Me.optOptimizationExhaustive.Size = New System.Drawing.Size(77, 17)
        Me.optOptimizationExhaustive.TabIndex = 1
        Me.optOptimizationExhaustive.TabStop = True
        Me.optOptimizationExhaustive.Text = "Exhaustive"
        Me.optOptimizationExhaustive.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(658, 505)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(82, 23)
        Me.cmdCancel.TabIndex = 10
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdSaveAs
        '
        Me.cmdSaveAs.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSaveAs.Location = New System.Drawing.Point(777, 506)
        Me.cmdSaveAs.Name = "cmdSaveAs"
        Me.cmdSaveAs.Size = New System.Drawing.Size(82, 23)
        Me.cmdSaveAs.TabIndex = 9
        Me.cmdSaveAs.Text = "Save As..."
        Me.cmdSaveAs.UseVisualStyleBackColor = True
        '
        'cmdSave
        '
        Me.cmdSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSave.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdSave.Location = New System.Drawing.Point(865, 506)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(82, 23)
        Me.cmdSave.TabIndex = 8
        Me.cmdSave.Text = "Save"
        Me.cmdSave.UseVisualStyleBackColor = True
        '
        'chkConcurrentMarketStates
        '
        Me.chkConcurrentMarketStates.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkConcurrentMarketStates.AutoSize = True
        Me.chkConcurrentMarketStates.Location = New System.Drawing.Point(224, 509)
        Me.chkConcurrentMarketStates.Name = "chkConcurrentMarketStates"
        Me.chkConcurrentMarketStates.Size = New System.Drawing.Size(85, 17)
        Me.chkConcurrentMarketStates.TabIndex = 63
        Me.chkConcurrentMarketStates.Text = "Enable CMS"
        Me.ToolTip1.SetToolTip(Me.chkConcurrentMarketStates, "Enable Concurrent Market States Feature for this Method")
        Me.chkConcurrentMarketStates.UseVisualStyleBackColor = True
        '
        'chkAutomatic
        '
        Me.chkAutomatic.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkAutomatic.AutoSize = True
        Me.chkAutomatic.Location = New System.Drawing.Point(315, 509)
        Me.chkAutomatic.Name = "chkAutomatic"
        Me.chkAutomatic.Size = New System.Drawing.Size(71, 17)
        Me.chkAutomatic.TabIndex = 63
        Me.chkAutomatic.Text = "Automate"
        Me.ToolTip1.SetToolTip(Me.chkAutomatic, "Automate the method using ATM3 features")
        Me.chkAutomatic.UseVisualStyleBackColor = True
        '
        'tdbMarketState
        '
        Me.tdbMarketState.AllowColMove = False
        Me.tdbMarketState.AllowColSelect = False
        Me.tdbMarketState.AllowRowSelect = False
        Me.tdbMarketState.AllowRowSizing = C1.Win.C1TrueDBGrid.RowSizingEnum.None
        Me.tdbMarketState.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.tdbMarketState.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tdbMarketState.DirectionAfterEnter = C1.Win.C1TrueDBGrid.DirectionAfterEnterEnum.MoveDown
        Me.tdbMarketState.ExtendRightColumn = True
        Me.tdbMarketState.FilterBar = True
        Me.tdbMarketState.FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Standard
        Me.tdbMarketState.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbMarketState.Images.Add(CType(resources.GetObject("tdbMarketState.Images"), System.Drawing.Image))
        Me.tdbMarketState.Location = New System.Drawing.Point(4, 5)
        Me.tdbMarketState.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
        Me.tdbMarketState.MultiSelect = C1.Win.C1TrueDBGrid.MultiSelectEnum.None
        Me.tdbMarketState.Name = "tdbMarketState"
        Me.tdbMarketState.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbMarketState.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbMarketState.PreviewInfo.ZoomFactor = 75.0R
        Me.tdbMarketState.PrintInfo.PageSettings = CType(resources.GetObject("tdbMarketState.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbMarketState.Size = New System.Drawing.Size(249, 464)
        Me.tdbMarketState.TabIndex = 11
        Me.tdbMarketState.Text = "C1TrueDBGrid1"
        Me.tdbMarketState.WrapCellPointer = True
        Me.tdbMarketState.PropBag = resources.GetString("tdbMarketState.PropBag")
        '
        'cmdMarketstateDelete
        '
        Me.cmdMarketstateDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdMarketstateDelete.Location = New System.Drawing.Point(4, 475)
        Me.cmdMarketstateDelete.Name = "cmdMarketstateDelete"
        Me.cmdMarketstateDelete.Size = New System.Drawing.Size(64, 23)
        Me.cmdMarketstateDelete.TabIndex = 12
        Me.cmdMarketstateDelete.Text = "Delete"
        Me.cmdMarketstateDelete.UseVisualStyleBackColor = True
        '
        'cmdMarketStateAdd
        '
        Me.cmdMarketStateAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdMarketStateAdd.Location = New System.Drawing.Point(74, 475)
        Me.cmdMarketStateAdd.Name = "cmdMarketStateAdd"
        Me.cmdMarketStateAdd.Size = New System.Drawing.Size(64, 23)
        Me.cmdMarketStateAdd.TabIndex = 13
        Me.cmdMarketStateAdd.Text = "Add"
        Me.cmdMarketStateAdd.UseVisualStyleBackColor = True
        '
        'cmdMarketstateMoveUp
        '
        Me.cmdMarketstateMoveUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdMarketstateMoveUp.Location = New System.Drawing.Point(163, 475)
        Me.cmdMarketstateMoveUp.Name = "cmdMarketstateMoveUp"
        Me.cmdMarketstateMoveUp.Size = New System.Drawing.Size(26, 23)
        Me.cmdMarketstateMoveUp.TabIndex = 14
        Me.cmdMarketstateMoveUp.Text = "↑"
        Me.cmdMarketstateMoveUp.UseVisualStyleBackColor = True
        '
        'cmdMarketStateMoveDown
        '
        Me.cmdMarketStateMoveDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdMarketStateMoveDown.Location = New System.Drawing.Point(193, 475)
        Me.cmdMarketStateMoveDown.Name = "cmdMarketStateMoveDown"
        Me.cmdMarketStateMoveDown.Size = New System.Drawing.Size(26, 23)
        Me.cmdMarketStateMoveDown.TabIndex = 15
        Me.cmdMarketStateMoveDown.Text = "↓"
        Me.cmdMarketStateMoveDown.UseVisualStyleBackColor = True
        '
        'cmdSettings
        '
        Me.cmdSettings.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdSettings.Location = New System.Drawing.Point(4, 505)
        Me.cmdSettings.Name = "cmdSettings"
        Me.cmdSettings.Size = New System.Drawing.Size(94, 23)
        Me.cmdSettings.TabIndex = 16
        Me.cmdSettings.Text = "Settings..."
        Me.cmdSettings.UseVisualStyleBackColor = True
        '
        'mnuMarketStatesRightClick
        '
        Me.mnuMarketStatesRightClick.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuRenameMarketState, Me.mnuDuplicateMarketState})
        Me.mnuMarketStatesRightClick.Name = "mnuMarketStatesRightClick"
        Me.mnuMarketStatesRightClick.ShowImageMargin = False
        Me.mnuMarketStatesRightClick.Size = New System.Drawing.Size(100, 48)
        '
        'mnuRenameMarketState
        '
        Me.mnuRenameMarketState.Name = "mnuRenameMarketState"
        Me.mnuRenameMarketState.Size = New System.Drawing.Size(99, 22)
        Me.mnuRenameMarketState.Text = "Rename"
        '
        'mnuDuplicateMarketState
        '
        Me.mnuDuplicateMarketState.Name = "mnuDuplicateMarketState"
        Me.mnuDuplicateMarketState.Size = New System.Drawing.Size(99, 22)
        Me.mnuDuplicateMarketState.Text = "Duplicate"
        '
        'cmdUpload
        '
        Me.cmdUpload.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdUpload.Location = New System.Drawing.Point(104, 505)
        Me.cmdUpload.Name = "cmdUpload"
        Me.cmdUpload.Size = New System.Drawing.Size(114, 23)
        Me.cmdUpload.TabIndex = 64
        Me.cmdUpload.Text = "Upload to Server..."
        Me.cmdUpload.UseVisualStyleBackColor = True
        '
        'frmITSMethodEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(956, 533)
        Me.Controls.Add(Me.cmdUpload)
        Me.Controls.Add(Me.chkAutomatic)
        Me.Controls.Add(Me.chkConcurrentMarketStates)
        Me.Controls.Add(Me.cmdSettings)
        Me.Controls.Add(Me.cmdMarketStateMoveDown)
        Me.Controls.Add(Me.cmdMarketstateMoveUp)
        Me.Controls.Add(Me.cmdMarketStateAdd)
        Me.Controls.Add(Me.cmdMarketstateDelete)
        Me.Controls.Add(Me.tdbMarketState)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdSaveAs)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.tabMethod)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(900, 500)
        Me.Name = "frmITSMethodEditor"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "ITS Method Editor"
        Me.tabMethod.ResumeLayout(False)
        Me.tabMarketState.ResumeLayout(False)
        Me.tabMarketState.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        CType(Me.tdbMarketStateParameters, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.tabTradeFiltering.ResumeLayout(False)
        Me.fraParameters.ResumeLayout(False)
        CType(Me.tdbFilterParameters, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tdbFilters, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraConditions.ResumeLayout(False)
        Me.fraConditions.PerformLayout()
        Me.tabTradeRanking.ResumeLayout(False)
        Me.pnlSubRanks.ResumeLayout(False)
        Me.pnlSubRanks.PerformLayout()
        Me.fraRankingConditions.ResumeLayout(False)
        Me.fraRankingConditions.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.tdbRankers, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraRankParameters.ResumeLayout(False)
        CType(Me.tdbRankerParameters, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabAllocation.ResumeLayout(False)
        Me.tabAllocation.PerformLayout()
        Me.grpAllocationRatios.ResumeLayout(False)
        Me.grpAllocationRatios.PerformLayout()
        CType(Me.tdbAllocationParameters, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.tdbSimMethodParameters, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabStrategies.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        CType(Me.tdbStrategies, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabSymbols.ResumeLayout(False)
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        CType(Me.tdbSymbols, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabOptimization.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        CType(Me.numConvergencePerc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tdbMarketState, System.ComponentModel.ISupportInitialize).EndInit()
        Me.mnuMarketStatesRightClick.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
