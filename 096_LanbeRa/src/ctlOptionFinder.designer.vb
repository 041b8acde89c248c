Imports NSEditor
Imports BelleTec
Imports C1.Win.C1TrueDBGrid
Imports C1.Win.C1Chart3D

Partial Class ctlOptionFinder
    Inherits CallaRo.ctlBase

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctlOptionFinder))
        Me.ttMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.scMain = New System.Windows.Forms.SplitContainer()
        Me.tabOptionAreas = New System.Windows.Forms.TabControl()
        Me.tpOptionFinder = New System.Windows.Forms.TabPage()
        Me.chkAutoRun = New System.Windows.Forms.CheckBox()
        Me.fraInitialTarget = New System.Windows.Forms.GroupBox()
        Me.panDirection = New System.Windows.Forms.Panel()
        Me.optBearish = New System.Windows.Forms.RadioButton()
        Me.optNeutral = New System.Windows.Forms.RadioButton()
        Me.optBullish = New System.Windows.Forms.RadioButton()
        Me.optExpiration = New System.Windows.Forms.RadioButton()
        Me.optDouble = New System.Windows.Forms.RadioButton()
        Me.optPoint = New System.Windows.Forms.RadioButton()
        Me.optRange = New System.Windows.Forms.RadioButton()
        Me.fraSizing = New System.Windows.Forms.GroupBox()
        Me.cmdMarginCalculator = New System.Windows.Forms.Button()
        Me.txtMaxRisk = New System.Windows.Forms.TextBox()
        Me.lblMaxRisk = New System.Windows.Forms.Label()
        Me.txtMaxMargin = New System.Windows.Forms.TextBox()
        Me.lblMaxMargin = New System.Windows.Forms.Label()
        Me.cmdRunFinder = New System.Windows.Forms.Button()
        Me.fraPositions = New System.Windows.Forms.GroupBox()
        Me.tdbPositions = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.chkApplyFilters = New System.Windows.Forms.CheckBox()
        Me.fraOptionPlans = New System.Windows.Forms.GroupBox()
        Me.cmdTradePlan = New System.Windows.Forms.Button()
        Me.cmdTrade = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.chkAutoSelect = New System.Windows.Forms.CheckBox()
        Me.chkPlansShow = New System.Windows.Forms.CheckBox()
        Me.cmbRankBy = New System.Windows.Forms.ComboBox()
        Me.tdbPlans = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.lblRankBy = New System.Windows.Forms.Label()
        Me.cmdSettings = New System.Windows.Forms.Button()
        Me.tpOtionGrid = New System.Windows.Forms.TabPage()
        Me.pnlOptionGrid = New System.Windows.Forms.Panel()
        Me.lblChainLastChange = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblChainLastUpdated = New System.Windows.Forms.Label()
        Me.lblChainUpdatedCaption = New System.Windows.Forms.Label()
        Me.cmdTradeGrid = New System.Windows.Forms.Button()
        Me.cmdCancelGrid = New System.Windows.Forms.Button()
        Me.fraUnderlier = New System.Windows.Forms.GroupBox()
        Me.cmdResetUnderlier = New System.Windows.Forms.Button()
        Me.cmdSellUnderlier = New System.Windows.Forms.Button()
        Me.cmdBuyUnderlier = New System.Windows.Forms.Button()
        Me.txtUnderlierQuantity = New System.Windows.Forms.TextBox()
        Me.lblUnderlierQuantity = New System.Windows.Forms.Label()
        Me.tbVolatilityViewer = New System.Windows.Forms.TabPage()
        Me.fraAnimation = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.sbAnimationSpeed = New System.Windows.Forms.HScrollBar()
        Me.sbVolatilityScrollbar = New System.Windows.Forms.HScrollBar()
        Me.cmdAnimateVolatility = New System.Windows.Forms.Button()
        Me.lblVolatilityDate = New System.Windows.Forms.Label()
        Me.dtVolatilityDate = New System.Windows.Forms.DateTimePicker()
        Me.fraVolatilityViewerSettings = New System.Windows.Forms.GroupBox()
        Me.optPut = New System.Windows.Forms.RadioButton()
        Me.optCall = New System.Windows.Forms.RadioButton()
        Me.lblMoneynessSegs = New System.Windows.Forms.Label()
        Me.txtMoneynessSegs = New System.Windows.Forms.TextBox()
        Me.txtDaySeg = New System.Windows.Forms.TextBox()
        Me.lblDaysSegs = New System.Windows.Forms.Label()
        Me.lblMinDays = New System.Windows.Forms.Label()
        Me.txtMinDays = New System.Windows.Forms.TextBox()
        Me.txtMaxDays = New System.Windows.Forms.TextBox()
        Me.lblMaxDays = New System.Windows.Forms.Label()
        Me.c1cVolatility3D = New C1.Win.C1Chart3D.C1Chart3D()
        Me.tabMain = New System.Windows.Forms.TabControl()
        Me.tabCurves = New System.Windows.Forms.TabPage()
        Me.scCurves = New System.Windows.Forms.SplitContainer()
        Me.tabPrices = New System.Windows.Forms.TabPage()
        Me.tdbPrices = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.mnuPosition = New System.Windows.Forms.ContextMenu()
        Me.mnuConfigurePosition = New System.Windows.Forms.MenuItem()
        Me.mnuPrices = New System.Windows.Forms.ContextMenu()
        Me.mnuConfigurePrices = New System.Windows.Forms.MenuItem()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.ctlOptionChain = New LanbeRa.ctlOptionChain()
        Me.ctlVolatilitySlider = New LanbeRa.ctlVolatilitySlider()
        Me.ctlProfitCurves = New LanbeRa.ctlProfitCurves()
        CType(Me.scMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.scMain.Panel1.SuspendLayout()
        Me.scMain.Panel2.SuspendLayout()
        Me.scMain.SuspendLayout()
        Me.tabOptionAreas.SuspendLayout()
        Me.tpOptionFinder.SuspendLayout()
        Me.fraInitialTarget.SuspendLayout()
        Me.panDirection.SuspendLayout()
        Me.fraSizing.SuspendLayout()
        Me.fraPositions.SuspendLayout()
        CType(Me.tdbPositions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraOptionPlans.SuspendLayout()
        CType(Me.tdbPlans, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpOtionGrid.SuspendLayout()
        Me.pnlOptionGrid.SuspendLayout()
        Me.fraUnderlier.SuspendLayout()
        Me.tbVolatilityViewer.SuspendLayout()
        Me.fraAnimation.SuspendLayout()
        Me.fraVolatilityViewerSettings.SuspendLayout()
        CType(Me.c1cVolatility3D, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabMain.SuspendLayout()
        Me.tabCurves.SuspendLayout()
        CType(Me.scCurves, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.scCurves.Panel1.SuspendLayout()
        Me.scCurves.Panel2.SuspendLayout()
        Me.scCurves.SuspendLayout()
        Me.tabPrices.SuspendLayout()
        CType(Me.tdbPrices, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'scMain
        '
        Me.scMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.scMain.Location = New System.Drawing.Point(0, 0)
        Me.scMain.Name = "scMain"
        Me.scMain.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'scMain.Panel1
        '
        Me.scMain.Panel1.Controls.Add(Me.tabOptionAreas)
        '
        'scMain.Panel2
        '
        Me.scMain.Panel2.Controls.Add(Me.tabMain)
        Me.scMain.Size = New System.Drawing.Size(675, 718)
        Me.scMain.SplitterDistance = 533
        Me.scMain.TabIndex = 8
        '
        'tabOptionAreas
        '
        Me.tabOptionAreas.Controls.Add(Me.tpOptionFinder)
        Me.tabOptionAreas.Controls.Add(Me.tpOtionGrid)
        Me.tabOptionAreas.Controls.Add(Me.tbVolatilityViewer)
        Me.tabOptionAreas.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabOptionAreas.Location = New System.Drawing.Point(0, 0)
        Me.tabOptionAreas.Name = "tabOptionAreas"
        Me.tabOptionAreas.Padding = New System.Drawing.Point(3, 3)
        Me.tabOptionAreas.SelectedIndex = 0
        Me.tabOptionAreas.Size = New System.Drawing.Size(675, 533)
        Me.tabOptionAreas.TabIndex = 0
        '
        'tpOptionFinder
        '
        Me.tpOptionFinder.Controls.Add(Me.chkAutoRun)
        Me.tpOptionFinder.Controls.Add(Me.fraInitialTarget)
        Me.tpOptionFinder.Controls.Add(Me.fraSizing)
        Me.tpOptionFinder.Controls.Add(Me.cmdRunFinder)
        Me.tpOptionFinder.Controls.Add(Me.fraPositions)
        Me.tpOptionFinder.Controls.Add(Me.chkApplyFilters)
        Me.tpOptionFinder.Controls.Add(Me.fraOptionPlans)
        Me.tpOptionFinder.Controls.Add(Me.cmdSettings)
        Me.tpOptionFinder.Location = New System.Drawing.Point(4, 22)
        Me.tpOptionFinder.Name = "tpOptionFinder"
        Me.tpOptionFinder.Padding = New System.Windows.Forms.Padding(3)
        Me.tpOptionFinder.Size = New System.Drawing.Size(667, 507)
        Me.tpOptionFinder.TabIndex = 0
        Me.tpOptionFinder.Text = "Option Finder"
        Me.tpOptionFinder.UseVisualStyleBackColor = True
        '
        'chkAutoRun
        '
        Me.chkAutoRun.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkAutoRun.AutoSize = True
        Me.chkAutoRun.Location = New System.Drawing.Point(162, 485)
        Me.chkAutoRun.Name = "chkAutoRun"
        Me.chkAutoRun.Size = New System.Drawing.Size(326, 17)
        Me.chkAutoRun.TabIndex = 73
        Me.chkAutoRun.Text = "Automatically Run Option Finder when Target is placed in chart."
        Me.chkAutoRun.UseVisualStyleBackColor = True
        '
        'fraInitialTarget
        '
        Me.fraInitialTarget.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraInitialTarget.Controls.Add(Me.panDirection)
        Me.fraInitialTarget.Controls.Add(Me.optExpiration)
        Me.fraInitialTarget.Controls.Add(Me.optDouble)
        Me.fraInitialTarget.Controls.Add(Me.optPoint)
        Me.fraInitialTarget.Controls.Add(Me.optRange)
        Me.fraInitialTarget.Location = New System.Drawing.Point(340, 3)
        Me.fraInitialTarget.Name = "fraInitialTarget"
        Me.fraInitialTarget.Size = New System.Drawing.Size(323, 45)
        Me.fraInitialTarget.TabIndex = 72
        Me.fraInitialTarget.TabStop = False
        Me.fraInitialTarget.Text = "Initial Target"
        '
        'panDirection
        '
        Me.panDirection.Controls.Add(Me.optBearish)
        Me.panDirection.Controls.Add(Me.optNeutral)
        Me.panDirection.Controls.Add(Me.optBullish)
        Me.panDirection.Location = New System.Drawing.Point(3, 16)
        Me.panDirection.Name = "panDirection"
        Me.panDirection.Size = New System.Drawing.Size(182, 23)
        Me.panDirection.TabIndex = 72
        '
        'optBearish
        '
        Me.optBearish.AutoSize = True
        Me.optBearish.Location = New System.Drawing.Point(60, 2)
        Me.optBearish.Name = "optBearish"
        Me.optBearish.Size = New System.Drawing.Size(60, 17)
        Me.optBearish.TabIndex = 70
        Me.optBearish.Text = "Bearish"
        Me.optBearish.UseVisualStyleBackColor = True
        '
        'optNeutral
        '
        Me.optNeutral.AutoSize = True
        Me.optNeutral.Location = New System.Drawing.Point(123, 2)
        Me.optNeutral.Name = "optNeutral"
        Me.optNeutral.Size = New System.Drawing.Size(59, 17)
        Me.optNeutral.TabIndex = 71
        Me.optNeutral.Text = "Neutral"
        Me.optNeutral.UseVisualStyleBackColor = True
        '
        'optBullish
        '
        Me.optBullish.AutoSize = True
        Me.optBullish.Checked = True
        Me.optBullish.Location = New System.Drawing.Point(2, 2)
        Me.optBullish.Name = "optBullish"
        Me.optBullish.Size = New System.Drawing.Size(55, 17)
        Me.optBullish.TabIndex = 69
        Me.optBullish.TabStop = True
        Me.optBullish.Text = "Bullish"
        Me.optBullish.UseVisualStyleBackColor = True
        '
        'optExpiration
        '
        Me.optExpiration.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.optExpiration.Appearance = System.Windows.Forms.Appearance.Button
        Me.optExpiration.BackColor = System.Drawing.SystemColors.Control
        Me.optExpiration.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optExpiration.Location = New System.Drawing.Point(193, 14)
        Me.optExpiration.Name = "optExpiration"
        Me.optExpiration.Size = New System.Drawing.Size(27, 27)
        Me.optExpiration.TabIndex = 34
        Me.optExpiration.Text = "E"
        Me.optExpiration.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.optExpiration.UseVisualStyleBackColor = False
        '
        'optDouble
        '
        Me.optDouble.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.optDouble.Appearance = System.Windows.Forms.Appearance.Button
        Me.optDouble.BackColor = System.Drawing.SystemColors.Control
        Me.optDouble.BackgroundImage = CType(resources.GetObject("optDouble.BackgroundImage"), System.Drawing.Image)
        Me.optDouble.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.optDouble.Location = New System.Drawing.Point(292, 14)
        Me.optDouble.Name = "optDouble"
        Me.optDouble.Size = New System.Drawing.Size(27, 27)
        Me.optDouble.TabIndex = 37
        Me.optDouble.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.optDouble.UseVisualStyleBackColor = False
        '
        'optPoint
        '
        Me.optPoint.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.optPoint.Appearance = System.Windows.Forms.Appearance.Button
        Me.optPoint.BackColor = System.Drawing.SystemColors.Control
        Me.optPoint.BackgroundImage = CType(resources.GetObject("optPoint.BackgroundImage"), System.Drawing.Image)
        Me.optPoint.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.optPoint.Location = New System.Drawing.Point(226, 14)
        Me.optPoint.Name = "optPoint"
        Me.optPoint.Size = New System.Drawing.Size(27, 27)
        Me.optPoint.TabIndex = 35
        Me.optPoint.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.optPoint.UseVisualStyleBackColor = True
        '
        'optRange
        '
        Me.optRange.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.optRange.Appearance = System.Windows.Forms.Appearance.Button
        Me.optRange.BackColor = System.Drawing.SystemColors.Control
        Me.optRange.BackgroundImage = CType(resources.GetObject("optRange.BackgroundImage"), System.Drawing.Image)
        Me.optRange.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.optRange.Location = New System.Drawing.Point(259, 14)
        Me.optRange.Name = "optRange"
        Me.optRange.Size = New System.Drawing.Size(27, 27)
        Me.optRange.TabIndex = 36
        Me.optRange.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.optRange.UseVisualStyleBackColor = False
        '
        'fraSizing
        '
        Me.fraSizing.Controls.Add(Me.cmdMarginCalculator)
        Me.fraSizing.Controls.Add(Me.txtMaxRisk)
        Me.fraSizing.Controls.Add(Me.lblMaxRisk)
        Me.fraSizing.Controls.Add(Me.txtMaxMargin)
        Me.fraSizing.Controls.Add(Me.lblMaxMargin)
        Me.fraSizing.Location = New System.Drawing.Point(4, 3)
        Me.fraSizing.Name = "fraSizing"
        Me.fraSizing.Size = New System.Drawing.Size(333, 45)
        Me.fraSizing.TabIndex = 38
        Me.fraSizing.TabStop = False
        Me.fraSizing.Text = "Sizing"
        '
        'cmdMarginCalculator
        '
        Me.cmdMarginCalculator.AutoSize = True
        Me.cmdMarginCalculator.Location = New System.Drawing.Point(5, 15)
        Me.cmdMarginCalculator.Name = "cmdMarginCalculator"
        Me.cmdMarginCalculator.Size = New System.Drawing.Size(74, 23)
        Me.cmdMarginCalculator.TabIndex = 68
        Me.cmdMarginCalculator.Text = "Calculator"
        '
        'txtMaxRisk
        '
        Me.txtMaxRisk.Location = New System.Drawing.Point(276, 16)
        Me.txtMaxRisk.Name = "txtMaxRisk"
        Me.txtMaxRisk.Size = New System.Drawing.Size(50, 20)
        Me.txtMaxRisk.TabIndex = 66
        Me.txtMaxRisk.Text = "1000"
        Me.txtMaxRisk.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblMaxRisk
        '
        Me.lblMaxRisk.Location = New System.Drawing.Point(218, 16)
        Me.lblMaxRisk.Name = "lblMaxRisk"
        Me.lblMaxRisk.Size = New System.Drawing.Size(58, 20)
        Me.lblMaxRisk.TabIndex = 67
        Me.lblMaxRisk.Text = "Max Risk:"
        Me.lblMaxRisk.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtMaxMargin
        '
        Me.txtMaxMargin.Location = New System.Drawing.Point(158, 16)
        Me.txtMaxMargin.Name = "txtMaxMargin"
        Me.txtMaxMargin.Size = New System.Drawing.Size(50, 20)
        Me.txtMaxMargin.TabIndex = 64
        Me.txtMaxMargin.Text = "5000"
        Me.txtMaxMargin.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblMaxMargin
        '
        Me.lblMaxMargin.Location = New System.Drawing.Point(85, 20)
        Me.lblMaxMargin.Name = "lblMaxMargin"
        Me.lblMaxMargin.Size = New System.Drawing.Size(80, 13)
        Me.lblMaxMargin.TabIndex = 65
        Me.lblMaxMargin.Text = "Max Margin:"
        Me.lblMaxMargin.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdRunFinder
        '
        Me.cmdRunFinder.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdRunFinder.Location = New System.Drawing.Point(600, 480)
        Me.cmdRunFinder.Name = "cmdRunFinder"
        Me.cmdRunFinder.Size = New System.Drawing.Size(64, 24)
        Me.cmdRunFinder.TabIndex = 12
        Me.cmdRunFinder.Text = "&Run"
        Me.cmdRunFinder.UseVisualStyleBackColor = True
        '
        'fraPositions
        '
        Me.fraPositions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraPositions.Controls.Add(Me.tdbPositions)
        Me.fraPositions.Location = New System.Drawing.Point(3, 288)
        Me.fraPositions.Name = "fraPositions"
        Me.fraPositions.Size = New System.Drawing.Size(661, 189)
        Me.fraPositions.TabIndex = 3
        Me.fraPositions.TabStop = False
        Me.fraPositions.Text = "Position Performance"
        '
        'tdbPositions
        '
        Me.tdbPositions.AllowColMove = False
        Me.tdbPositions.AllowColSelect = False
        Me.tdbPositions.AllowFilter = False
        Me.tdbPositions.AllowRowSelect = False
        Me.tdbPositions.AllowRowSizing = C1.Win.C1TrueDBGrid.RowSizingEnum.None
        Me.tdbPositions.AllowUpdate = False
        Me.tdbPositions.AllowUpdateOnBlur = False
        Me.tdbPositions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tdbPositions.ExtendRightColumn = True
        Me.tdbPositions.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbPositions.Images.Add(CType(resources.GetObject("tdbPositions.Images"), System.Drawing.Image))
        Me.tdbPositions.Location = New System.Drawing.Point(6, 16)
        Me.tdbPositions.Name = "tdbPositions"
        Me.tdbPositions.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbPositions.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbPositions.PreviewInfo.ZoomFactor = 75
        Me.tdbPositions.PrintInfo.PageSettings = CType(resources.GetObject("tdbPositions.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbPositions.RecordSelectors = False
        Me.tdbPositions.Size = New System.Drawing.Size(649, 167)
        Me.tdbPositions.TabIndex = 8
        Me.tdbPositions.PropBag = resources.GetString("tdbPositions.PropBag")
        '
        'chkApplyFilters
        '
        Me.chkApplyFilters.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkApplyFilters.AutoSize = True
        Me.chkApplyFilters.Location = New System.Drawing.Point(73, 485)
        Me.chkApplyFilters.Name = "chkApplyFilters"
        Me.chkApplyFilters.Size = New System.Drawing.Size(82, 17)
        Me.chkApplyFilters.TabIndex = 11
        Me.chkApplyFilters.Text = "Apply Filters"
        Me.chkApplyFilters.UseVisualStyleBackColor = True
        '
        'fraOptionPlans
        '
        Me.fraOptionPlans.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraOptionPlans.Controls.Add(Me.cmdTradePlan)
        Me.fraOptionPlans.Controls.Add(Me.cmdTrade)
        Me.fraOptionPlans.Controls.Add(Me.cmdCancel)
        Me.fraOptionPlans.Controls.Add(Me.chkAutoSelect)
        Me.fraOptionPlans.Controls.Add(Me.chkPlansShow)
        Me.fraOptionPlans.Controls.Add(Me.cmbRankBy)
        Me.fraOptionPlans.Controls.Add(Me.tdbPlans)
        Me.fraOptionPlans.Controls.Add(Me.lblRankBy)
        Me.fraOptionPlans.Location = New System.Drawing.Point(3, 48)
        Me.fraOptionPlans.Name = "fraOptionPlans"
        Me.fraOptionPlans.Size = New System.Drawing.Size(661, 236)
        Me.fraOptionPlans.TabIndex = 2
        Me.fraOptionPlans.TabStop = False
        Me.fraOptionPlans.Text = "Option Methods"
        '
        'cmdTradePlan
        '
        Me.cmdTradePlan.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdTradePlan.Location = New System.Drawing.Point(580, 16)
        Me.cmdTradePlan.Name = "cmdTradePlan"
        Me.cmdTradePlan.Size = New System.Drawing.Size(75, 24)
        Me.cmdTradePlan.TabIndex = 6
        Me.cmdTradePlan.Text = "Trade &Plan"
        Me.cmdTradePlan.UseVisualStyleBackColor = True
        '
        'cmdTrade
        '
        Me.cmdTrade.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdTrade.Location = New System.Drawing.Point(510, 16)
        Me.cmdTrade.Name = "cmdTrade"
        Me.cmdTrade.Size = New System.Drawing.Size(64, 24)
        Me.cmdTrade.TabIndex = 5
        Me.cmdTrade.Text = "&Trade"
        Me.cmdTrade.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.Location = New System.Drawing.Point(440, 16)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(64, 24)
        Me.cmdCancel.TabIndex = 4
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'chkAutoSelect
        '
        Me.chkAutoSelect.AutoSize = True
        Me.chkAutoSelect.Checked = True
        Me.chkAutoSelect.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAutoSelect.Location = New System.Drawing.Point(114, 21)
        Me.chkAutoSelect.Name = "chkAutoSelect"
        Me.chkAutoSelect.Size = New System.Drawing.Size(81, 17)
        Me.chkAutoSelect.TabIndex = 1
        Me.chkAutoSelect.Text = "Auto Select"
        Me.chkAutoSelect.UseVisualStyleBackColor = True
        '
        'chkPlansShow
        '
        Me.chkPlansShow.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkPlansShow.Location = New System.Drawing.Point(6, 18)
        Me.chkPlansShow.Name = "chkPlansShow"
        Me.chkPlansShow.Size = New System.Drawing.Size(92, 20)
        Me.chkPlansShow.TabIndex = 0
        Me.chkPlansShow.Text = "Show Selected"
        Me.chkPlansShow.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmbRankBy
        '
        Me.cmbRankBy.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbRankBy.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRankBy.FormattingEnabled = True
        Me.cmbRankBy.Location = New System.Drawing.Point(309, 18)
        Me.cmbRankBy.Name = "cmbRankBy"
        Me.cmbRankBy.Size = New System.Drawing.Size(88, 21)
        Me.cmbRankBy.TabIndex = 3
        '
        'tdbPlans
        '
        Me.tdbPlans.AllowColMove = False
        Me.tdbPlans.AllowColSelect = False
        Me.tdbPlans.AllowFilter = False
        Me.tdbPlans.AllowRowSelect = False
        Me.tdbPlans.AllowRowSizing = C1.Win.C1TrueDBGrid.RowSizingEnum.None
        Me.tdbPlans.AllowSort = False
        Me.tdbPlans.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tdbPlans.ExtendRightColumn = True
        Me.tdbPlans.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbPlans.Images.Add(CType(resources.GetObject("tdbPlans.Images"), System.Drawing.Image))
        Me.tdbPlans.Location = New System.Drawing.Point(6, 44)
        Me.tdbPlans.Margin = New System.Windows.Forms.Padding(3, 3, 3, 6)
        Me.tdbPlans.Name = "tdbPlans"
        Me.tdbPlans.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbPlans.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbPlans.PreviewInfo.ZoomFactor = 75
        Me.tdbPlans.PrintInfo.PageSettings = CType(resources.GetObject("tdbPlans.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbPlans.RecordSelectors = False
        Me.tdbPlans.Size = New System.Drawing.Size(649, 186)
        Me.tdbPlans.TabIndex = 7
        Me.tdbPlans.PropBag = resources.GetString("tdbPlans.PropBag")
        '
        'lblRankBy
        '
        Me.lblRankBy.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblRankBy.Location = New System.Drawing.Point(205, 18)
        Me.lblRankBy.Name = "lblRankBy"
        Me.lblRankBy.Size = New System.Drawing.Size(100, 20)
        Me.lblRankBy.TabIndex = 2
        Me.lblRankBy.Text = "Rank Positions by:"
        Me.lblRankBy.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdSettings
        '
        Me.cmdSettings.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdSettings.Location = New System.Drawing.Point(3, 480)
        Me.cmdSettings.Name = "cmdSettings"
        Me.cmdSettings.Size = New System.Drawing.Size(64, 24)
        Me.cmdSettings.TabIndex = 9
        Me.cmdSettings.Text = "&Settings"
        Me.cmdSettings.UseVisualStyleBackColor = True
        '
        'tpOtionGrid
        '
        Me.tpOtionGrid.Controls.Add(Me.pnlOptionGrid)
        Me.tpOtionGrid.Location = New System.Drawing.Point(4, 22)
        Me.tpOtionGrid.Name = "tpOtionGrid"
        Me.tpOtionGrid.Size = New System.Drawing.Size(667, 507)
        Me.tpOtionGrid.TabIndex = 1
        Me.tpOtionGrid.Text = "Option Grid"
        Me.tpOtionGrid.UseVisualStyleBackColor = True
        '
        'pnlOptionGrid
        '
        Me.pnlOptionGrid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlOptionGrid.Controls.Add(Me.lblChainLastChange)
        Me.pnlOptionGrid.Controls.Add(Me.Label1)
        Me.pnlOptionGrid.Controls.Add(Me.lblChainLastUpdated)
        Me.pnlOptionGrid.Controls.Add(Me.lblChainUpdatedCaption)
        Me.pnlOptionGrid.Controls.Add(Me.cmdTradeGrid)
        Me.pnlOptionGrid.Controls.Add(Me.cmdCancelGrid)
        Me.pnlOptionGrid.Controls.Add(Me.ctlOptionChain)
        Me.pnlOptionGrid.Controls.Add(Me.fraUnderlier)
        Me.pnlOptionGrid.Location = New System.Drawing.Point(0, 0)
        Me.pnlOptionGrid.Name = "pnlOptionGrid"
        Me.pnlOptionGrid.Size = New System.Drawing.Size(667, 507)
        Me.pnlOptionGrid.TabIndex = 29
        '
        'lblChainLastChange
        '
        Me.lblChainLastChange.AutoSize = True
        Me.lblChainLastChange.Location = New System.Drawing.Point(271, 9)
        Me.lblChainLastChange.Name = "lblChainLastChange"
        Me.lblChainLastChange.Size = New System.Drawing.Size(98, 13)
        Me.lblChainLastChange.TabIndex = 33
        Me.lblChainLastChange.Text = "1/1/1900 00:00:00"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(204, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(62, 13)
        Me.Label1.TabIndex = 33
        Me.Label1.Text = "Last Quote:"
        '
        'lblChainLastUpdated
        '
        Me.lblChainLastUpdated.AutoSize = True
        Me.lblChainLastUpdated.Location = New System.Drawing.Point(82, 9)
        Me.lblChainLastUpdated.Name = "lblChainLastUpdated"
        Me.lblChainLastUpdated.Size = New System.Drawing.Size(98, 13)
        Me.lblChainLastUpdated.TabIndex = 33
        Me.lblChainLastUpdated.Text = "1/1/1900 00:00:00"
        '
        'lblChainUpdatedCaption
        '
        Me.lblChainUpdatedCaption.AutoSize = True
        Me.lblChainUpdatedCaption.Location = New System.Drawing.Point(9, 9)
        Me.lblChainUpdatedCaption.Name = "lblChainUpdatedCaption"
        Me.lblChainUpdatedCaption.Size = New System.Drawing.Size(74, 13)
        Me.lblChainUpdatedCaption.TabIndex = 33
        Me.lblChainUpdatedCaption.Text = "Last Updated:"
        '
        'cmdTradeGrid
        '
        Me.cmdTradeGrid.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdTradeGrid.Location = New System.Drawing.Point(599, 3)
        Me.cmdTradeGrid.Name = "cmdTradeGrid"
        Me.cmdTradeGrid.Size = New System.Drawing.Size(64, 24)
        Me.cmdTradeGrid.TabIndex = 30
        Me.cmdTradeGrid.Text = "&Trade"
        Me.cmdTradeGrid.UseVisualStyleBackColor = True
        '
        'cmdCancelGrid
        '
        Me.cmdCancelGrid.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancelGrid.Location = New System.Drawing.Point(529, 3)
        Me.cmdCancelGrid.Name = "cmdCancelGrid"
        Me.cmdCancelGrid.Size = New System.Drawing.Size(64, 24)
        Me.cmdCancelGrid.TabIndex = 29
        Me.cmdCancelGrid.Text = "&Cancel"
        Me.cmdCancelGrid.UseVisualStyleBackColor = True
        '
        'fraUnderlier
        '
        Me.fraUnderlier.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraUnderlier.Controls.Add(Me.cmdResetUnderlier)
        Me.fraUnderlier.Controls.Add(Me.cmdSellUnderlier)
        Me.fraUnderlier.Controls.Add(Me.cmdBuyUnderlier)
        Me.fraUnderlier.Controls.Add(Me.txtUnderlierQuantity)
        Me.fraUnderlier.Controls.Add(Me.lblUnderlierQuantity)
        Me.fraUnderlier.Location = New System.Drawing.Point(5, 462)
        Me.fraUnderlier.Name = "fraUnderlier"
        Me.fraUnderlier.Size = New System.Drawing.Size(659, 42)
        Me.fraUnderlier.TabIndex = 31
        Me.fraUnderlier.TabStop = False
        Me.fraUnderlier.Text = "Underlier Position"
        '
        'cmdResetUnderlier
        '
        Me.cmdResetUnderlier.Location = New System.Drawing.Point(311, 13)
        Me.cmdResetUnderlier.Name = "cmdResetUnderlier"
        Me.cmdResetUnderlier.Size = New System.Drawing.Size(45, 23)
        Me.cmdResetUnderlier.TabIndex = 72
        Me.cmdResetUnderlier.Text = "Clear"
        '
        'cmdSellUnderlier
        '
        Me.cmdSellUnderlier.Location = New System.Drawing.Point(256, 13)
        Me.cmdSellUnderlier.Name = "cmdSellUnderlier"
        Me.cmdSellUnderlier.Size = New System.Drawing.Size(45, 23)
        Me.cmdSellUnderlier.TabIndex = 71
        Me.cmdSellUnderlier.Text = "Sell"
        '
        'cmdBuyUnderlier
        '
        Me.cmdBuyUnderlier.Location = New System.Drawing.Point(201, 13)
        Me.cmdBuyUnderlier.Name = "cmdBuyUnderlier"
        Me.cmdBuyUnderlier.Size = New System.Drawing.Size(45, 23)
        Me.cmdBuyUnderlier.TabIndex = 70
        Me.cmdBuyUnderlier.Text = "Buy"
        '
        'txtUnderlierQuantity
        '
        Me.txtUnderlierQuantity.Location = New System.Drawing.Point(135, 16)
        Me.txtUnderlierQuantity.Name = "txtUnderlierQuantity"
        Me.txtUnderlierQuantity.Size = New System.Drawing.Size(50, 20)
        Me.txtUnderlierQuantity.TabIndex = 68
        Me.txtUnderlierQuantity.Text = "100"
        Me.txtUnderlierQuantity.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblUnderlierQuantity
        '
        Me.lblUnderlierQuantity.Location = New System.Drawing.Point(15, 16)
        Me.lblUnderlierQuantity.Name = "lblUnderlierQuantity"
        Me.lblUnderlierQuantity.Size = New System.Drawing.Size(114, 20)
        Me.lblUnderlierQuantity.TabIndex = 69
        Me.lblUnderlierQuantity.Text = "Underlier Quantity:"
        Me.lblUnderlierQuantity.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tbVolatilityViewer
        '
        Me.tbVolatilityViewer.Controls.Add(Me.fraAnimation)
        Me.tbVolatilityViewer.Controls.Add(Me.fraVolatilityViewerSettings)
        Me.tbVolatilityViewer.Controls.Add(Me.c1cVolatility3D)
        Me.tbVolatilityViewer.Location = New System.Drawing.Point(4, 22)
        Me.tbVolatilityViewer.Name = "tbVolatilityViewer"
        Me.tbVolatilityViewer.Size = New System.Drawing.Size(667, 507)
        Me.tbVolatilityViewer.TabIndex = 2
        Me.tbVolatilityViewer.Text = "Volatility Viewer"
        Me.tbVolatilityViewer.UseVisualStyleBackColor = True
        '
        'fraAnimation
        '
        Me.fraAnimation.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.fraAnimation.Controls.Add(Me.Label2)
        Me.fraAnimation.Controls.Add(Me.sbAnimationSpeed)
        Me.fraAnimation.Controls.Add(Me.sbVolatilityScrollbar)
        Me.fraAnimation.Controls.Add(Me.cmdAnimateVolatility)
        Me.fraAnimation.Controls.Add(Me.lblVolatilityDate)
        Me.fraAnimation.Controls.Add(Me.dtVolatilityDate)
        Me.fraAnimation.Location = New System.Drawing.Point(332, 401)
        Me.fraAnimation.Name = "fraAnimation"
        Me.fraAnimation.Size = New System.Drawing.Size(338, 92)
        Me.fraAnimation.TabIndex = 83
        Me.fraAnimation.TabStop = False
        Me.fraAnimation.Text = "Animation"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(112, 58)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(90, 13)
        Me.Label2.TabIndex = 82
        Me.Label2.Text = "Animation Speed:"
        '
        'sbAnimationSpeed
        '
        Me.sbAnimationSpeed.Location = New System.Drawing.Point(218, 55)
        Me.sbAnimationSpeed.Maximum = 10
        Me.sbAnimationSpeed.Minimum = 1
        Me.sbAnimationSpeed.Name = "sbAnimationSpeed"
        Me.sbAnimationSpeed.Size = New System.Drawing.Size(85, 18)
        Me.sbAnimationSpeed.TabIndex = 81
        Me.sbAnimationSpeed.Value = 1
        '
        'sbVolatilityScrollbar
        '
        Me.sbVolatilityScrollbar.Location = New System.Drawing.Point(5, 30)
        Me.sbVolatilityScrollbar.Name = "sbVolatilityScrollbar"
        Me.sbVolatilityScrollbar.Size = New System.Drawing.Size(314, 18)
        Me.sbVolatilityScrollbar.TabIndex = 80
        Me.sbVolatilityScrollbar.Value = 100
        '
        'cmdAnimateVolatility
        '
        Me.cmdAnimateVolatility.Location = New System.Drawing.Point(31, 54)
        Me.cmdAnimateVolatility.Name = "cmdAnimateVolatility"
        Me.cmdAnimateVolatility.Size = New System.Drawing.Size(62, 22)
        Me.cmdAnimateVolatility.TabIndex = 79
        Me.cmdAnimateVolatility.Text = "Animate"
        Me.cmdAnimateVolatility.UseVisualStyleBackColor = True
        '
        'lblVolatilityDate
        '
        Me.lblVolatilityDate.Location = New System.Drawing.Point(84, 10)
        Me.lblVolatilityDate.Name = "lblVolatilityDate"
        Me.lblVolatilityDate.Size = New System.Drawing.Size(43, 13)
        Me.lblVolatilityDate.TabIndex = 66
        Me.lblVolatilityDate.Text = "Date:"
        Me.lblVolatilityDate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'dtVolatilityDate
        '
        Me.dtVolatilityDate.Checked = False
        Me.dtVolatilityDate.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.dtVolatilityDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtVolatilityDate.Location = New System.Drawing.Point(136, 8)
        Me.dtVolatilityDate.Name = "dtVolatilityDate"
        Me.dtVolatilityDate.Size = New System.Drawing.Size(100, 20)
        Me.dtVolatilityDate.TabIndex = 4
        '
        'fraVolatilityViewerSettings
        '
        Me.fraVolatilityViewerSettings.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.fraVolatilityViewerSettings.Controls.Add(Me.optPut)
        Me.fraVolatilityViewerSettings.Controls.Add(Me.optCall)
        Me.fraVolatilityViewerSettings.Controls.Add(Me.lblMoneynessSegs)
        Me.fraVolatilityViewerSettings.Controls.Add(Me.txtMoneynessSegs)
        Me.fraVolatilityViewerSettings.Controls.Add(Me.txtDaySeg)
        Me.fraVolatilityViewerSettings.Controls.Add(Me.lblDaysSegs)
        Me.fraVolatilityViewerSettings.Controls.Add(Me.lblMinDays)
        Me.fraVolatilityViewerSettings.Controls.Add(Me.txtMinDays)
        Me.fraVolatilityViewerSettings.Controls.Add(Me.txtMaxDays)
        Me.fraVolatilityViewerSettings.Controls.Add(Me.lblMaxDays)
        Me.fraVolatilityViewerSettings.Location = New System.Drawing.Point(4, 401)
        Me.fraVolatilityViewerSettings.Name = "fraVolatilityViewerSettings"
        Me.fraVolatilityViewerSettings.Size = New System.Drawing.Size(322, 92)
        Me.fraVolatilityViewerSettings.TabIndex = 82
        Me.fraVolatilityViewerSettings.TabStop = False
        Me.fraVolatilityViewerSettings.Text = "Settings"
        '
        'optPut
        '
        Me.optPut.AutoSize = True
        Me.optPut.Location = New System.Drawing.Point(16, 33)
        Me.optPut.Name = "optPut"
        Me.optPut.Size = New System.Drawing.Size(41, 17)
        Me.optPut.TabIndex = 68
        Me.optPut.Text = "Put"
        Me.optPut.UseVisualStyleBackColor = True
        '
        'optCall
        '
        Me.optCall.AutoSize = True
        Me.optCall.Checked = True
        Me.optCall.Location = New System.Drawing.Point(16, 16)
        Me.optCall.Name = "optCall"
        Me.optCall.Size = New System.Drawing.Size(42, 17)
        Me.optCall.TabIndex = 67
        Me.optCall.TabStop = True
        Me.optCall.Text = "Call"
        Me.optCall.UseVisualStyleBackColor = True
        '
        'lblMoneynessSegs
        '
        Me.lblMoneynessSegs.AutoSize = True
        Me.lblMoneynessSegs.Location = New System.Drawing.Point(13, 58)
        Me.lblMoneynessSegs.Name = "lblMoneynessSegs"
        Me.lblMoneynessSegs.Size = New System.Drawing.Size(72, 13)
        Me.lblMoneynessSegs.TabIndex = 76
        Me.lblMoneynessSegs.Text = "Strike Range:"
        '
        'txtMoneynessSegs
        '
        Me.txtMoneynessSegs.Location = New System.Drawing.Point(91, 55)
        Me.txtMoneynessSegs.Name = "txtMoneynessSegs"
        Me.txtMoneynessSegs.Size = New System.Drawing.Size(50, 20)
        Me.txtMoneynessSegs.TabIndex = 75
        Me.txtMoneynessSegs.Text = "3"
        Me.txtMoneynessSegs.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtDaySeg
        '
        Me.txtDaySeg.Location = New System.Drawing.Point(230, 57)
        Me.txtDaySeg.Name = "txtDaySeg"
        Me.txtDaySeg.Size = New System.Drawing.Size(50, 20)
        Me.txtDaySeg.TabIndex = 77
        Me.txtDaySeg.Text = "10"
        Me.txtDaySeg.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblDaysSegs
        '
        Me.lblDaysSegs.AutoSize = True
        Me.lblDaysSegs.Location = New System.Drawing.Point(158, 57)
        Me.lblDaysSegs.Name = "lblDaysSegs"
        Me.lblDaysSegs.Size = New System.Drawing.Size(57, 13)
        Me.lblDaysSegs.TabIndex = 78
        Me.lblDaysSegs.Text = "Segments:"
        '
        'lblMinDays
        '
        Me.lblMinDays.AutoSize = True
        Me.lblMinDays.Location = New System.Drawing.Point(158, 18)
        Me.lblMinDays.Name = "lblMinDays"
        Me.lblMinDays.Size = New System.Drawing.Size(54, 13)
        Me.lblMinDays.TabIndex = 72
        Me.lblMinDays.Text = "Min Days:"
        '
        'txtMinDays
        '
        Me.txtMinDays.Location = New System.Drawing.Point(230, 15)
        Me.txtMinDays.Name = "txtMinDays"
        Me.txtMinDays.Size = New System.Drawing.Size(51, 20)
        Me.txtMinDays.TabIndex = 70
        Me.txtMinDays.Text = "7"
        Me.txtMinDays.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtMaxDays
        '
        Me.txtMaxDays.Location = New System.Drawing.Point(230, 36)
        Me.txtMaxDays.Name = "txtMaxDays"
        Me.txtMaxDays.Size = New System.Drawing.Size(51, 20)
        Me.txtMaxDays.TabIndex = 71
        Me.txtMaxDays.Text = "90"
        Me.txtMaxDays.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblMaxDays
        '
        Me.lblMaxDays.AutoSize = True
        Me.lblMaxDays.Location = New System.Drawing.Point(158, 39)
        Me.lblMaxDays.Name = "lblMaxDays"
        Me.lblMaxDays.Size = New System.Drawing.Size(57, 13)
        Me.lblMaxDays.TabIndex = 73
        Me.lblMaxDays.Text = "Max Days:"
        '
        'c1cVolatility3D
        '
        Me.c1cVolatility3D.BackColor = System.Drawing.Color.Transparent
        Me.c1cVolatility3D.Location = New System.Drawing.Point(-1, 3)
        Me.c1cVolatility3D.Name = "c1cVolatility3D"
        Me.c1cVolatility3D.PropBag = resources.GetString("c1cVolatility3D.PropBag")
        Me.c1cVolatility3D.Size = New System.Drawing.Size(667, 431)
        Me.c1cVolatility3D.TabIndex = 1
        '
        'tabMain
        '
        Me.tabMain.Controls.Add(Me.tabCurves)
        Me.tabMain.Controls.Add(Me.tabPrices)
        Me.tabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabMain.Location = New System.Drawing.Point(0, 0)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.SelectedIndex = 0
        Me.tabMain.Size = New System.Drawing.Size(675, 181)
        Me.tabMain.TabIndex = 13
        '
        'tabCurves
        '
        Me.tabCurves.Controls.Add(Me.scCurves)
        Me.tabCurves.Location = New System.Drawing.Point(4, 22)
        Me.tabCurves.Name = "tabCurves"
        Me.tabCurves.Padding = New System.Windows.Forms.Padding(3)
        Me.tabCurves.Size = New System.Drawing.Size(667, 155)
        Me.tabCurves.TabIndex = 0
        Me.tabCurves.Text = "Curves"
        Me.tabCurves.UseVisualStyleBackColor = True
        '
        'scCurves
        '
        Me.scCurves.Dock = System.Windows.Forms.DockStyle.Fill
        Me.scCurves.Location = New System.Drawing.Point(3, 3)
        Me.scCurves.Name = "scCurves"
        '
        'scCurves.Panel1
        '
        Me.scCurves.Panel1.Controls.Add(Me.ctlVolatilitySlider)
        '
        'scCurves.Panel2
        '
        Me.scCurves.Panel2.Controls.Add(Me.ctlProfitCurves)
        Me.scCurves.Size = New System.Drawing.Size(661, 149)
        Me.scCurves.SplitterDistance = 346
        Me.scCurves.TabIndex = 26
        '
        'tabPrices
        '
        Me.tabPrices.Controls.Add(Me.tdbPrices)
        Me.tabPrices.Location = New System.Drawing.Point(4, 22)
        Me.tabPrices.Name = "tabPrices"
        Me.tabPrices.Padding = New System.Windows.Forms.Padding(3)
        Me.tabPrices.Size = New System.Drawing.Size(667, 155)
        Me.tabPrices.TabIndex = 1
        Me.tabPrices.Text = "Prices"
        Me.tabPrices.UseVisualStyleBackColor = True
        '
        'tdbPrices
        '
        Me.tdbPrices.AllowColMove = False
        Me.tdbPrices.AllowColSelect = False
        Me.tdbPrices.AllowFilter = False
        Me.tdbPrices.AllowRowSelect = False
        Me.tdbPrices.AllowSort = False
        Me.tdbPrices.AllowUpdate = False
        Me.tdbPrices.AllowUpdateOnBlur = False
        Me.tdbPrices.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tdbPrices.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbPrices.Images.Add(CType(resources.GetObject("tdbPrices.Images"), System.Drawing.Image))
        Me.tdbPrices.Location = New System.Drawing.Point(0, 0)
        Me.tdbPrices.Name = "tdbPrices"
        Me.tdbPrices.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbPrices.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbPrices.PreviewInfo.ZoomFactor = 75
        Me.tdbPrices.PrintInfo.PageSettings = CType(resources.GetObject("tdbPrices.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbPrices.Size = New System.Drawing.Size(661, 152)
        Me.tdbPrices.TabIndex = 0
        Me.tdbPrices.Text = "C1TrueDBGrid1"
        Me.tdbPrices.PropBag = resources.GetString("tdbPrices.PropBag")
        '
        'mnuPosition
        '
        Me.mnuPosition.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuConfigurePosition})
        '
        'mnuConfigurePosition
        '
        Me.mnuConfigurePosition.Index = 0
        Me.mnuConfigurePosition.Text = "Configure"
        '
        'mnuPrices
        '
        Me.mnuPrices.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuConfigurePrices})
        '
        'mnuConfigurePrices
        '
        Me.mnuConfigurePrices.Index = 0
        Me.mnuConfigurePrices.Text = "Configure"
        '
        'Timer1
        '
        Me.Timer1.Interval = 500
        '
        'ctlOptionChain
        '
        Me.ctlOptionChain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ctlOptionChain.Location = New System.Drawing.Point(-2, 31)
        Me.ctlOptionChain.Name = "ctlOptionChain"
        Me.ctlOptionChain.Size = New System.Drawing.Size(666, 425)
        Me.ctlOptionChain.TabIndex = 32
        '
        'ctlVolatilitySlider
        '
        Me.ctlVolatilitySlider.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ctlVolatilitySlider.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ctlVolatilitySlider.Location = New System.Drawing.Point(1, 0)
        Me.ctlVolatilitySlider.Name = "ctlVolatilitySlider"
        Me.ctlVolatilitySlider.Size = New System.Drawing.Size(342, 149)
        Me.ctlVolatilitySlider.TabIndex = 25
        '
        'ctlProfitCurves
        '
        Me.ctlProfitCurves.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ctlProfitCurves.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ctlProfitCurves.Location = New System.Drawing.Point(0, 0)
        Me.ctlProfitCurves.Name = "ctlProfitCurves"
        Me.ctlProfitCurves.Size = New System.Drawing.Size(310, 149)
        Me.ctlProfitCurves.TabIndex = 24
        '
        'ctlOptionFinder
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.scMain)
        Me.Name = "ctlOptionFinder"
        Me.Size = New System.Drawing.Size(675, 718)
        Me.scMain.Panel1.ResumeLayout(False)
        Me.scMain.Panel2.ResumeLayout(False)
        CType(Me.scMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.scMain.ResumeLayout(False)
        Me.tabOptionAreas.ResumeLayout(False)
        Me.tpOptionFinder.ResumeLayout(False)
        Me.tpOptionFinder.PerformLayout()
        Me.fraInitialTarget.ResumeLayout(False)
        Me.panDirection.ResumeLayout(False)
        Me.panDirection.PerformLayout()
        Me.fraSizing.ResumeLayout(False)
        Me.fraSizing.PerformLayout()
        Me.fraPositions.ResumeLayout(False)
        CType(Me.tdbPositions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraOptionPlans.ResumeLayout(False)
        Me.fraOptionPlans.PerformLayout()
        CType(Me.tdbPlans, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpOtionGrid.ResumeLayout(False)
        Me.pnlOptionGrid.ResumeLayout(False)
        Me.pnlOptionGrid.PerformLayout()
        Me.fraUnderlier.ResumeLayout(False)
        Me.fraUnderlier.PerformLayout()
        Me.tbVolatilityViewer.ResumeLayout(False)
        Me.fraAnimation.ResumeLayout(False)
        Me.fraAnimation.PerformLayout()
        Me.fraVolatilityViewerSettings.ResumeLayout(False)
        Me.fraVolatilityViewerSettings.PerformLayout()
        CType(Me.c1cVolatility3D, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabMain.ResumeLayout(False)
        Me.tabCurves.ResumeLayout(False)
        Me.scCurves.Panel1.ResumeLayout(False)
        Me.scCurves.Panel2.ResumeLayout(False)
        CType(Me.scCurves, System.ComponentModel.ISupportInitialize).EndInit()
        Me.scCurves.ResumeLayout(False)
        Me.tabPrices.ResumeLayout(False)
        CType(Me.tdbPrices, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
