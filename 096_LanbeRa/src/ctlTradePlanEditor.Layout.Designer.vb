Partial Class ctlTradePlanEditor
    Inherits CallaRo.ctlBase

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctlTradePlanEditor))
        Me.ttMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.mnuTradePlan = New System.Windows.Forms.ContextMenu
        Me.mnuInsertStep = New System.Windows.Forms.MenuItem
        Me.mnuDeleteStep = New System.Windows.Forms.MenuItem
        Me.mnuStartStep = New System.Windows.Forms.MenuItem
        Me.mnuAddCondition = New System.Windows.Forms.MenuItem
        Me.mnuRemoveCondition = New System.Windows.Forms.MenuItem
        Me.mnuStopParams = New System.Windows.Forms.ContextMenu
        Me.mnuStopParamsExpandedView = New System.Windows.Forms.MenuItem
        Me.pnlTop = New System.Windows.Forms.Panel
        Me.fraTradePlanView = New System.Windows.Forms.GroupBox
        Me.tdbTPView = New C1.Win.C1TrueDBGrid.C1TrueDBGrid
        Me.SplitterMiddle = New System.Windows.Forms.Splitter
        Me.pnlBottom = New System.Windows.Forms.Panel
        Me.tabCondition = New System.Windows.Forms.TabControl
        Me.tpVirtual = New System.Windows.Forms.TabPage
        Me.lblLinkVirtualsInfo = New System.Windows.Forms.LinkLabel
        Me.lblVirtualMsg = New System.Windows.Forms.Label
        Me.fraVirtuals = New System.Windows.Forms.GroupBox
        Me.tdbVirtuals = New C1.Win.C1TrueDBGrid.C1TrueDBGrid
        Me.fraStopParams = New System.Windows.Forms.GroupBox
        Me.fraTestStop = New System.Windows.Forms.GroupBox
        Me.chkTestStopInSession = New System.Windows.Forms.CheckBox
        Me.optTestBar = New System.Windows.Forms.RadioButton
        Me.optTestTick = New System.Windows.Forms.RadioButton
        Me.chkVirtualBrokerStop = New System.Windows.Forms.CheckBox
        Me.fraAdjustEntryStop = New System.Windows.Forms.GroupBox
        Me.lblVirtualUnits = New System.Windows.Forms.Label
        Me.lblCurrentBar = New System.Windows.Forms.Label
        Me.lblPriorBar = New System.Windows.Forms.Label
        Me.optEntryHighLow = New System.Windows.Forms.RadioButton
        Me.optEntryClose = New System.Windows.Forms.RadioButton
        Me.cmbVirtualUnits = New System.Windows.Forms.ComboBox
        Me.optEntryEntry = New System.Windows.Forms.RadioButton
        Me.optEntryOpen = New System.Windows.Forms.RadioButton
        Me.fraThresholdStop = New System.Windows.Forms.GroupBox
        Me.optUseThreshold = New System.Windows.Forms.RadioButton
        Me.optIgnoreThreshold = New System.Windows.Forms.RadioButton
        Me.cmdVirtualDefaults = New System.Windows.Forms.Button
        Me.tdbStopParams = New C1.Win.C1TrueDBGrid.C1TrueDBGrid
        Me.fraAdjustStop = New System.Windows.Forms.GroupBox
        Me.optClosePrice = New System.Windows.Forms.RadioButton
        Me.optHighLowPrice = New System.Windows.Forms.RadioButton
        Me.fraVBAEditor = New System.Windows.Forms.GroupBox
        Me.cmdApply = New System.Windows.Forms.Button
        Me.lblVBAEditor = New System.Windows.Forms.Label
        Me.cmdFormulaBuilder = New System.Windows.Forms.Button
        Me.tpOrders = New System.Windows.Forms.TabPage
        Me.fraOptionSearch = New System.Windows.Forms.GroupBox
        Me.cmdSettings = New System.Windows.Forms.Button
        Me.chkEnableSearch = New System.Windows.Forms.CheckBox
        Me.cmdSearch = New System.Windows.Forms.Button
        Me.fraOrders = New System.Windows.Forms.GroupBox
        Me.fraMultiLegOrders = New System.Windows.Forms.GroupBox
        Me.txtStopTimeLimit = New System.Windows.Forms.TextBox
        Me.lblStopTimeLimit = New System.Windows.Forms.Label
        Me.lblLimitOffset = New System.Windows.Forms.Label
        Me.cmbLimitOffsets = New System.Windows.Forms.ComboBox
        Me.cmbOrderTypes = New System.Windows.Forms.ComboBox
        Me.cmbOrderTIFs = New System.Windows.Forms.ComboBox
        Me.lblOrderType = New System.Windows.Forms.Label
        Me.cmbLimitUnits = New System.Windows.Forms.ComboBox
        Me.lblOrderTIF = New System.Windows.Forms.Label
        Me.chkMultiLegOrder = New System.Windows.Forms.CheckBox
        Me.lblLimitLevel = New System.Windows.Forms.Label
        Me.lblLimitUnits = New System.Windows.Forms.Label
        Me.txtLimitLevel = New System.Windows.Forms.TextBox
        Me.chkCloseAll = New System.Windows.Forms.CheckBox
        Me.cmdOrderAdd = New System.Windows.Forms.Button
        Me.flpOrders = New System.Windows.Forms.FlowLayoutPanel
        Me.lblNoOrders = New System.Windows.Forms.Label
        Me.pnlTop.SuspendLayout()
        Me.fraTradePlanView.SuspendLayout()
        CType(Me.tdbTPView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBottom.SuspendLayout()
        Me.tabCondition.SuspendLayout()
        Me.tpVirtual.SuspendLayout()
        Me.fraVirtuals.SuspendLayout()
        CType(Me.tdbVirtuals, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraStopParams.SuspendLayout()
        Me.fraTestStop.SuspendLayout()
        Me.fraAdjustEntryStop.SuspendLayout()
        Me.fraThresholdStop.SuspendLayout()
        CType(Me.tdbStopParams, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraAdjustStop.SuspendLayout()
        Me.fraVBAEditor.SuspendLayout()
        Me.tpOrders.SuspendLayout()
        Me.fraOptionSearch.SuspendLayout()
        Me.fraOrders.SuspendLayout()
        Me.fraMultiLegOrders.SuspendLayout()
        Me.SuspendLayout()
        '
        'mnuTradePlan
        '
        Me.mnuTradePlan.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuInsertStep, Me.mnuDeleteStep, Me.mnuStartStep, Me.mnuAddCondition, Me.mnuRemoveCondition})
        '
        'mnuInsertStep
        '
        Me.mnuInsertStep.Index = 0
        Me.mnuInsertStep.Text = "Insert Step"
        '
        'mnuDeleteStep
        '
        Me.mnuDeleteStep.Index = 1
        Me.mnuDeleteStep.Text = "Delete Step"
        '
        'mnuStartStep
        '
        Me.mnuStartStep.Index = 2
        Me.mnuStartStep.Text = "Start Step"
        '
        'mnuAddCondition
        '
        Me.mnuAddCondition.Index = 3
        Me.mnuAddCondition.Text = "Add Condition"
        '
        'mnuRemoveCondition
        '
        Me.mnuRemoveCondition.Index = 4
        Me.mnuRemoveCondition.Text = "Remove Condition"
        '
        'mnuStopParams
        '
        Me.mnuStopParams.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuStopParamsExpandedView})
        '
        'mnuStopParamsExpandedView
        '
        Me.mnuStopParamsExpandedView.Index = 0
        Me.mnuStopParamsExpandedView.Text = "Show Expanded View"
        '
        'pnlTop
        '
        Me.pnlTop.Controls.Add(Me.fraTradePlanView)
        Me.pnlTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTop.Location = New System.Drawing.Point(0, 0)
        Me.pnlTop.Name = "pnlTop"
        Me.pnlTop.Padding = New System.Windows.Forms.Padding(0, 0, 0, 1)
        Me.pnlTop.Size = New System.Drawing.Size(662, 213)
        Me.pnlTop.TabIndex = 27
        '
        'fraTradePlanView
        '
        Me.fraTradePlanView.Controls.Add(Me.tdbTPView)
        Me.fraTradePlanView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fraTradePlanView.Location = New System.Drawing.Point(0, 0)
        Me.fraTradePlanView.Name = "fraTradePlanView"
        Me.fraTradePlanView.Padding = New System.Windows.Forms.Padding(4, 3, 5, 5)
        Me.fraTradePlanView.Size = New System.Drawing.Size(662, 212)
        Me.fraTradePlanView.TabIndex = 21
        Me.fraTradePlanView.TabStop = False
        Me.fraTradePlanView.Text = "Trade Plan View"
        '
        'tdbTPView
        '
        Me.tdbTPView.AllowArrows = False
        Me.tdbTPView.AllowColSelect = False
        Me.tdbTPView.AllowDrag = True
        Me.tdbTPView.AllowFilter = False
        Me.tdbTPView.AllowRowSelect = False
        Me.tdbTPView.AllowRowSizing = C1.Win.C1TrueDBGrid.RowSizingEnum.None
        Me.tdbTPView.AllowSort = False
        Me.tdbTPView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tdbTPView.ExtendRightColumn = True
        Me.tdbTPView.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbTPView.Images.Add(CType(resources.GetObject("tdbTPView.Images"), System.Drawing.Image))
        Me.tdbTPView.Location = New System.Drawing.Point(4, 16)
        Me.tdbTPView.Name = "tdbTPView"
        Me.tdbTPView.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbTPView.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbTPView.PreviewInfo.ZoomFactor = 75
        Me.tdbTPView.PrintInfo.PageSettings = CType(resources.GetObject("tdbTPView.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbTPView.RecordSelectors = False
        Me.tdbTPView.Size = New System.Drawing.Size(653, 191)
        Me.tdbTPView.TabIndex = 0
        Me.tdbTPView.PropBag = resources.GetString("tdbTPView.PropBag")
        '
        'SplitterMiddle
        '
        Me.SplitterMiddle.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.SplitterMiddle.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SplitterMiddle.Location = New System.Drawing.Point(0, 213)
        Me.SplitterMiddle.Name = "SplitterMiddle"
        Me.SplitterMiddle.Size = New System.Drawing.Size(662, 8)
        Me.SplitterMiddle.TabIndex = 26
        Me.SplitterMiddle.TabStop = False
        '
        'pnlBottom
        '
        Me.pnlBottom.Controls.Add(Me.tabCondition)
        Me.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBottom.Location = New System.Drawing.Point(0, 221)
        Me.pnlBottom.Name = "pnlBottom"
        Me.pnlBottom.Size = New System.Drawing.Size(662, 428)
        Me.pnlBottom.TabIndex = 25
        '
        'tabCondition
        '
        Me.tabCondition.Controls.Add(Me.tpVirtual)
        Me.tabCondition.Controls.Add(Me.tpOrders)
        Me.tabCondition.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabCondition.ItemSize = New System.Drawing.Size(80, 18)
        Me.tabCondition.Location = New System.Drawing.Point(0, 0)
        Me.tabCondition.Name = "tabCondition"
        Me.tabCondition.SelectedIndex = 0
        Me.tabCondition.Size = New System.Drawing.Size(662, 428)
        Me.tabCondition.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.tabCondition.TabIndex = 1
        '
        'tpVirtual
        '
        Me.tpVirtual.Controls.Add(Me.lblLinkVirtualsInfo)
        Me.tpVirtual.Controls.Add(Me.lblVirtualMsg)
        Me.tpVirtual.Controls.Add(Me.fraVirtuals)
        Me.tpVirtual.Controls.Add(Me.fraStopParams)
        Me.tpVirtual.Controls.Add(Me.fraVBAEditor)
        Me.tpVirtual.Location = New System.Drawing.Point(4, 22)
        Me.tpVirtual.Name = "tpVirtual"
        Me.tpVirtual.Padding = New System.Windows.Forms.Padding(3)
        Me.tpVirtual.Size = New System.Drawing.Size(654, 402)
        Me.tpVirtual.TabIndex = 0
        Me.tpVirtual.Text = "Condition"
        Me.tpVirtual.UseVisualStyleBackColor = True
        '
        'lblLinkVirtualsInfo
        '
        Me.lblLinkVirtualsInfo.Location = New System.Drawing.Point(444, 4)
        Me.lblLinkVirtualsInfo.Name = "lblLinkVirtualsInfo"
        Me.lblLinkVirtualsInfo.Size = New System.Drawing.Size(64, 15)
        Me.lblLinkVirtualsInfo.TabIndex = 30
        Me.lblLinkVirtualsInfo.TabStop = True
        Me.lblLinkVirtualsInfo.Text = "More Info.."
        '
        'lblVirtualMsg
        '
        Me.lblVirtualMsg.Location = New System.Drawing.Point(4, 4)
        Me.lblVirtualMsg.Name = "lblVirtualMsg"
        Me.lblVirtualMsg.Size = New System.Drawing.Size(452, 16)
        Me.lblVirtualMsg.TabIndex = 29
        Me.lblVirtualMsg.Text = "IMPORTANT: OmniTrader must have current data for any virtual condition to be check" & _
            "ed."
        '
        'fraVirtuals
        '
        Me.fraVirtuals.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraVirtuals.Controls.Add(Me.tdbVirtuals)
        Me.fraVirtuals.Location = New System.Drawing.Point(4, 24)
        Me.fraVirtuals.Name = "fraVirtuals"
        Me.fraVirtuals.Size = New System.Drawing.Size(339, 376)
        Me.fraVirtuals.TabIndex = 22
        Me.fraVirtuals.TabStop = False
        Me.fraVirtuals.Text = "Virtual Conditions"
        '
        'tdbVirtuals
        '
        Me.tdbVirtuals.AllowArrows = False
        Me.tdbVirtuals.AllowColMove = False
        Me.tdbVirtuals.AllowColSelect = False
        Me.tdbVirtuals.AllowFilter = False
        Me.tdbVirtuals.AllowRowSelect = False
        Me.tdbVirtuals.AllowSort = False
        Me.tdbVirtuals.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tdbVirtuals.ExtendRightColumn = True
        Me.tdbVirtuals.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbVirtuals.Images.Add(CType(resources.GetObject("tdbVirtuals.Images"), System.Drawing.Image))
        Me.tdbVirtuals.Location = New System.Drawing.Point(4, 16)
        Me.tdbVirtuals.Name = "tdbVirtuals"
        Me.tdbVirtuals.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbVirtuals.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbVirtuals.PreviewInfo.ZoomFactor = 75
        Me.tdbVirtuals.PrintInfo.PageSettings = CType(resources.GetObject("tdbVirtuals.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbVirtuals.RecordSelectors = False
        Me.tdbVirtuals.Size = New System.Drawing.Size(330, 355)
        Me.tdbVirtuals.TabIndex = 2
        Me.tdbVirtuals.Text = "C1TrueDBGrid1"
        Me.tdbVirtuals.PropBag = resources.GetString("tdbVirtuals.PropBag")
        '
        'fraStopParams
        '
        Me.fraStopParams.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraStopParams.Controls.Add(Me.fraTestStop)
        Me.fraStopParams.Controls.Add(Me.chkVirtualBrokerStop)
        Me.fraStopParams.Controls.Add(Me.fraAdjustEntryStop)
        Me.fraStopParams.Controls.Add(Me.fraThresholdStop)
        Me.fraStopParams.Controls.Add(Me.cmdVirtualDefaults)
        Me.fraStopParams.Controls.Add(Me.tdbStopParams)
        Me.fraStopParams.Controls.Add(Me.fraAdjustStop)
        Me.fraStopParams.Location = New System.Drawing.Point(345, 24)
        Me.fraStopParams.Name = "fraStopParams"
        Me.fraStopParams.Size = New System.Drawing.Size(305, 376)
        Me.fraStopParams.TabIndex = 27
        Me.fraStopParams.TabStop = False
        Me.fraStopParams.Text = "Parameters"
        '
        'fraTestStop
        '
        Me.fraTestStop.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraTestStop.Controls.Add(Me.chkTestStopInSession)
        Me.fraTestStop.Controls.Add(Me.optTestBar)
        Me.fraTestStop.Controls.Add(Me.optTestTick)
        Me.fraTestStop.Location = New System.Drawing.Point(4, 298)
        Me.fraTestStop.Name = "fraTestStop"
        Me.fraTestStop.Size = New System.Drawing.Size(297, 44)
        Me.fraTestStop.TabIndex = 34
        Me.fraTestStop.TabStop = False
        Me.fraTestStop.Text = "Test stop against:"
        '
        'chkTestStopInSession
        '
        Me.chkTestStopInSession.AutoSize = True
        Me.chkTestStopInSession.Location = New System.Drawing.Point(163, 19)
        Me.chkTestStopInSession.Name = "chkTestStopInSession"
        Me.chkTestStopInSession.Size = New System.Drawing.Size(121, 17)
        Me.chkTestStopInSession.TabIndex = 11
        Me.chkTestStopInSession.Text = "Test During Session"
        Me.chkTestStopInSession.UseVisualStyleBackColor = True
        '
        'optTestBar
        '
        Me.optTestBar.Location = New System.Drawing.Point(85, 17)
        Me.optTestBar.Name = "optTestBar"
        Me.optTestBar.Size = New System.Drawing.Size(73, 19)
        Me.optTestBar.TabIndex = 10
        Me.optTestBar.Text = "Entire Bar"
        '
        'optTestTick
        '
        Me.optTestTick.Location = New System.Drawing.Point(9, 17)
        Me.optTestTick.Name = "optTestTick"
        Me.optTestTick.Size = New System.Drawing.Size(73, 20)
        Me.optTestTick.TabIndex = 9
        Me.optTestTick.Text = "Last Price"
        '
        'chkVirtualBrokerStop
        '
        Me.chkVirtualBrokerStop.Location = New System.Drawing.Point(12, 348)
        Me.chkVirtualBrokerStop.Name = "chkVirtualBrokerStop"
        Me.chkVirtualBrokerStop.Size = New System.Drawing.Size(198, 22)
        Me.chkVirtualBrokerStop.TabIndex = 33
        Me.chkVirtualBrokerStop.Text = "Use enabled stop as a broker stop."
        Me.chkVirtualBrokerStop.UseVisualStyleBackColor = True
        '
        'fraAdjustEntryStop
        '
        Me.fraAdjustEntryStop.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraAdjustEntryStop.Controls.Add(Me.lblVirtualUnits)
        Me.fraAdjustEntryStop.Controls.Add(Me.lblCurrentBar)
        Me.fraAdjustEntryStop.Controls.Add(Me.lblPriorBar)
        Me.fraAdjustEntryStop.Controls.Add(Me.optEntryHighLow)
        Me.fraAdjustEntryStop.Controls.Add(Me.optEntryClose)
        Me.fraAdjustEntryStop.Controls.Add(Me.cmbVirtualUnits)
        Me.fraAdjustEntryStop.Controls.Add(Me.optEntryEntry)
        Me.fraAdjustEntryStop.Controls.Add(Me.optEntryOpen)
        Me.fraAdjustEntryStop.Location = New System.Drawing.Point(4, 110)
        Me.fraAdjustEntryStop.Name = "fraAdjustEntryStop"
        Me.fraAdjustEntryStop.Size = New System.Drawing.Size(297, 88)
        Me.fraAdjustEntryStop.TabIndex = 32
        Me.fraAdjustEntryStop.TabStop = False
        Me.fraAdjustEntryStop.Text = "Adjust entry stop level based on:"
        '
        'lblVirtualUnits
        '
        Me.lblVirtualUnits.Location = New System.Drawing.Point(8, 66)
        Me.lblVirtualUnits.Name = "lblVirtualUnits"
        Me.lblVirtualUnits.Size = New System.Drawing.Size(68, 16)
        Me.lblVirtualUnits.TabIndex = 33
        Me.lblVirtualUnits.Text = "Units:"
        '
        'lblCurrentBar
        '
        Me.lblCurrentBar.Location = New System.Drawing.Point(8, 42)
        Me.lblCurrentBar.Name = "lblCurrentBar"
        Me.lblCurrentBar.Size = New System.Drawing.Size(68, 16)
        Me.lblCurrentBar.TabIndex = 9
        Me.lblCurrentBar.Text = "Current Bar:"
        '
        'lblPriorBar
        '
        Me.lblPriorBar.Location = New System.Drawing.Point(8, 20)
        Me.lblPriorBar.Name = "lblPriorBar"
        Me.lblPriorBar.Size = New System.Drawing.Size(68, 16)
        Me.lblPriorBar.TabIndex = 8
        Me.lblPriorBar.Text = "Prior Bar:"
        '
        'optEntryHighLow
        '
        Me.optEntryHighLow.Location = New System.Drawing.Point(80, 18)
        Me.optEntryHighLow.Name = "optEntryHighLow"
        Me.optEntryHighLow.Size = New System.Drawing.Size(100, 20)
        Me.optEntryHighLow.TabIndex = 4
        Me.optEntryHighLow.Text = "High\Low Price"
        '
        'optEntryClose
        '
        Me.optEntryClose.Location = New System.Drawing.Point(184, 18)
        Me.optEntryClose.Name = "optEntryClose"
        Me.optEntryClose.Size = New System.Drawing.Size(80, 20)
        Me.optEntryClose.TabIndex = 5
        Me.optEntryClose.Text = "Close Price"
        '
        'cmbVirtualUnits
        '
        Me.cmbVirtualUnits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbVirtualUnits.Location = New System.Drawing.Point(80, 62)
        Me.cmbVirtualUnits.Name = "cmbVirtualUnits"
        Me.cmbVirtualUnits.Size = New System.Drawing.Size(102, 21)
        Me.cmbVirtualUnits.TabIndex = 8
        '
        'optEntryEntry
        '
        Me.optEntryEntry.Location = New System.Drawing.Point(80, 40)
        Me.optEntryEntry.Name = "optEntryEntry"
        Me.optEntryEntry.Size = New System.Drawing.Size(100, 20)
        Me.optEntryEntry.TabIndex = 6
        Me.optEntryEntry.Text = "Entry Price"
        '
        'optEntryOpen
        '
        Me.optEntryOpen.Location = New System.Drawing.Point(184, 40)
        Me.optEntryOpen.Name = "optEntryOpen"
        Me.optEntryOpen.Size = New System.Drawing.Size(80, 20)
        Me.optEntryOpen.TabIndex = 7
        Me.optEntryOpen.Text = "Open Price"
        '
        'fraThresholdStop
        '
        Me.fraThresholdStop.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraThresholdStop.Controls.Add(Me.optUseThreshold)
        Me.fraThresholdStop.Controls.Add(Me.optIgnoreThreshold)
        Me.fraThresholdStop.Location = New System.Drawing.Point(4, 250)
        Me.fraThresholdStop.Name = "fraThresholdStop"
        Me.fraThresholdStop.Size = New System.Drawing.Size(297, 44)
        Me.fraThresholdStop.TabIndex = 31
        Me.fraThresholdStop.TabStop = False
        Me.fraThresholdStop.Text = "Threshold setting:"
        '
        'optUseThreshold
        '
        Me.optUseThreshold.Location = New System.Drawing.Point(8, 20)
        Me.optUseThreshold.Name = "optUseThreshold"
        Me.optUseThreshold.Size = New System.Drawing.Size(108, 20)
        Me.optUseThreshold.TabIndex = 11
        Me.optUseThreshold.Text = "Use Threshold"
        '
        'optIgnoreThreshold
        '
        Me.optIgnoreThreshold.Location = New System.Drawing.Point(116, 20)
        Me.optIgnoreThreshold.Name = "optIgnoreThreshold"
        Me.optIgnoreThreshold.Size = New System.Drawing.Size(108, 20)
        Me.optIgnoreThreshold.TabIndex = 12
        Me.optIgnoreThreshold.Text = "Ignore Threshold"
        '
        'cmdVirtualDefaults
        '
        Me.cmdVirtualDefaults.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdVirtualDefaults.Location = New System.Drawing.Point(235, 346)
        Me.cmdVirtualDefaults.Name = "cmdVirtualDefaults"
        Me.cmdVirtualDefaults.Size = New System.Drawing.Size(64, 24)
        Me.cmdVirtualDefaults.TabIndex = 13
        Me.cmdVirtualDefaults.Text = "Defaults"
        '
        'tdbStopParams
        '
        Me.tdbStopParams.AllowArrows = False
        Me.tdbStopParams.AllowColMove = False
        Me.tdbStopParams.AllowColSelect = False
        Me.tdbStopParams.AllowFilter = False
        Me.tdbStopParams.AllowRowSelect = False
        Me.tdbStopParams.AllowSort = False
        Me.tdbStopParams.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tdbStopParams.ExtendRightColumn = True
        Me.tdbStopParams.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbStopParams.Images.Add(CType(resources.GetObject("tdbStopParams.Images"), System.Drawing.Image))
        Me.tdbStopParams.Location = New System.Drawing.Point(4, 16)
        Me.tdbStopParams.Name = "tdbStopParams"
        Me.tdbStopParams.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbStopParams.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbStopParams.PreviewInfo.ZoomFactor = 75
        Me.tdbStopParams.PrintInfo.PageSettings = CType(resources.GetObject("tdbStopParams.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbStopParams.RecordSelectors = False
        Me.tdbStopParams.Size = New System.Drawing.Size(297, 90)
        Me.tdbStopParams.TabIndex = 3
        Me.tdbStopParams.PropBag = resources.GetString("tdbStopParams.PropBag")
        '
        'fraAdjustStop
        '
        Me.fraAdjustStop.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraAdjustStop.Controls.Add(Me.optClosePrice)
        Me.fraAdjustStop.Controls.Add(Me.optHighLowPrice)
        Me.fraAdjustStop.Location = New System.Drawing.Point(4, 202)
        Me.fraAdjustStop.Name = "fraAdjustStop"
        Me.fraAdjustStop.Size = New System.Drawing.Size(297, 44)
        Me.fraAdjustStop.TabIndex = 28
        Me.fraAdjustStop.TabStop = False
        Me.fraAdjustStop.Text = "Adjust stop after entry  based on:"
        '
        'optClosePrice
        '
        Me.optClosePrice.Location = New System.Drawing.Point(116, 20)
        Me.optClosePrice.Name = "optClosePrice"
        Me.optClosePrice.Size = New System.Drawing.Size(108, 20)
        Me.optClosePrice.TabIndex = 10
        Me.optClosePrice.Text = "Close Prices"
        '
        'optHighLowPrice
        '
        Me.optHighLowPrice.Location = New System.Drawing.Point(8, 20)
        Me.optHighLowPrice.Name = "optHighLowPrice"
        Me.optHighLowPrice.Size = New System.Drawing.Size(112, 20)
        Me.optHighLowPrice.TabIndex = 9
        Me.optHighLowPrice.Text = "High\Low Prices"
        '
        'fraVBAEditor
        '
        Me.fraVBAEditor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraVBAEditor.Controls.Add(Me.cmdApply)
        Me.fraVBAEditor.Controls.Add(Me.lblVBAEditor)
        Me.fraVBAEditor.Controls.Add(Me.cmdFormulaBuilder)
        Me.fraVBAEditor.Location = New System.Drawing.Point(368, 24)
        Me.fraVBAEditor.Name = "fraVBAEditor"
        Me.fraVBAEditor.Size = New System.Drawing.Size(282, 376)
        Me.fraVBAEditor.TabIndex = 28
        Me.fraVBAEditor.TabStop = False
        Me.fraVBAEditor.Text = "OmniScript Editor"
        '
        'cmdApply
        '
        Me.cmdApply.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdApply.Location = New System.Drawing.Point(213, 347)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.Size = New System.Drawing.Size(64, 24)
        Me.cmdApply.TabIndex = 14
        Me.cmdApply.Text = "Apply"
        '
        'lblVBAEditor
        '
        Me.lblVBAEditor.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblVBAEditor.Location = New System.Drawing.Point(8, 20)
        Me.lblVBAEditor.Name = "lblVBAEditor"
        Me.lblVBAEditor.Size = New System.Drawing.Size(270, 323)
        Me.lblVBAEditor.TabIndex = 6
        Me.lblVBAEditor.Text = "VBA Editor"
        Me.lblVBAEditor.Visible = False
        '
        'cmdFormulaBuilder
        '
        Me.cmdFormulaBuilder.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdFormulaBuilder.Location = New System.Drawing.Point(106, 347)
        Me.cmdFormulaBuilder.Name = "cmdFormulaBuilder"
        Me.cmdFormulaBuilder.Size = New System.Drawing.Size(100, 24)
        Me.cmdFormulaBuilder.TabIndex = 13
        Me.cmdFormulaBuilder.Text = "Formula Builder"
        '
        'tpOrders
        '
        Me.tpOrders.Controls.Add(Me.fraOptionSearch)
        Me.tpOrders.Controls.Add(Me.fraOrders)
        Me.tpOrders.Location = New System.Drawing.Point(4, 22)
        Me.tpOrders.Name = "tpOrders"
        Me.tpOrders.Padding = New System.Windows.Forms.Padding(3)
        Me.tpOrders.Size = New System.Drawing.Size(654, 402)
        Me.tpOrders.TabIndex = 1
        Me.tpOrders.Text = "Orders"
        Me.tpOrders.UseVisualStyleBackColor = True
        '
        'fraOptionSearch
        '
        Me.fraOptionSearch.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraOptionSearch.Controls.Add(Me.cmdSettings)
        Me.fraOptionSearch.Controls.Add(Me.chkEnableSearch)
        Me.fraOptionSearch.Controls.Add(Me.cmdSearch)
        Me.fraOptionSearch.Location = New System.Drawing.Point(4, 353)
        Me.fraOptionSearch.Name = "fraOptionSearch"
        Me.fraOptionSearch.Size = New System.Drawing.Size(644, 46)
        Me.fraOptionSearch.TabIndex = 19
        Me.fraOptionSearch.TabStop = False
        Me.fraOptionSearch.Text = "Option Search"
        '
        'cmdSettings
        '
        Me.cmdSettings.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdSettings.Location = New System.Drawing.Point(148, 16)
        Me.cmdSettings.Name = "cmdSettings"
        Me.cmdSettings.Size = New System.Drawing.Size(80, 24)
        Me.cmdSettings.TabIndex = 19
        Me.cmdSettings.Text = "Settings"
        '
        'chkEnableSearch
        '
        Me.chkEnableSearch.AutoSize = True
        Me.chkEnableSearch.Location = New System.Drawing.Point(6, 20)
        Me.chkEnableSearch.Name = "chkEnableSearch"
        Me.chkEnableSearch.Size = New System.Drawing.Size(130, 17)
        Me.chkEnableSearch.TabIndex = 18
        Me.chkEnableSearch.Text = "Enable Option Search"
        Me.chkEnableSearch.UseVisualStyleBackColor = True
        '
        'cmdSearch
        '
        Me.cmdSearch.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdSearch.Location = New System.Drawing.Point(240, 16)
        Me.cmdSearch.Name = "cmdSearch"
        Me.cmdSearch.Size = New System.Drawing.Size(84, 24)
        Me.cmdSearch.TabIndex = 17
        Me.cmdSearch.Text = "Search Space"
        '
        'fraOrders
        '
        Me.fraOrders.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraOrders.Controls.Add(Me.fraMultiLegOrders)
        Me.fraOrders.Controls.Add(Me.chkCloseAll)
        Me.fraOrders.Controls.Add(Me.cmdOrderAdd)
        Me.fraOrders.Controls.Add(Me.flpOrders)
        Me.fraOrders.Controls.Add(Me.lblNoOrders)
        Me.fraOrders.Location = New System.Drawing.Point(4, 4)
        Me.fraOrders.Name = "fraOrders"
        Me.fraOrders.Size = New System.Drawing.Size(644, 349)
        Me.fraOrders.TabIndex = 16
        Me.fraOrders.TabStop = False
        Me.fraOrders.Text = "Orders"
        '
        'fraMultiLegOrders
        '
        Me.fraMultiLegOrders.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraMultiLegOrders.Controls.Add(Me.txtStopTimeLimit)
        Me.fraMultiLegOrders.Controls.Add(Me.lblStopTimeLimit)
        Me.fraMultiLegOrders.Controls.Add(Me.lblLimitOffset)
        Me.fraMultiLegOrders.Controls.Add(Me.cmbLimitOffsets)
        Me.fraMultiLegOrders.Controls.Add(Me.cmbOrderTypes)
        Me.fraMultiLegOrders.Controls.Add(Me.cmbOrderTIFs)
        Me.fraMultiLegOrders.Controls.Add(Me.lblOrderType)
        Me.fraMultiLegOrders.Controls.Add(Me.cmbLimitUnits)
        Me.fraMultiLegOrders.Controls.Add(Me.lblOrderTIF)
        Me.fraMultiLegOrders.Controls.Add(Me.chkMultiLegOrder)
        Me.fraMultiLegOrders.Controls.Add(Me.lblLimitLevel)
        Me.fraMultiLegOrders.Controls.Add(Me.lblLimitUnits)
        Me.fraMultiLegOrders.Controls.Add(Me.txtLimitLevel)
        Me.fraMultiLegOrders.Location = New System.Drawing.Point(6, 13)
        Me.fraMultiLegOrders.Name = "fraMultiLegOrders"
        Me.fraMultiLegOrders.Size = New System.Drawing.Size(634, 72)
        Me.fraMultiLegOrders.TabIndex = 20
        Me.fraMultiLegOrders.TabStop = False
        Me.fraMultiLegOrders.Text = "Multi-Leg Order"
        '
        'txtStopTimeLimit
        '
        Me.txtStopTimeLimit.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtStopTimeLimit.Location = New System.Drawing.Point(476, 15)
        Me.txtStopTimeLimit.MaxLength = 6
        Me.txtStopTimeLimit.Name = "txtStopTimeLimit"
        Me.txtStopTimeLimit.Size = New System.Drawing.Size(144, 20)
        Me.txtStopTimeLimit.TabIndex = 145
        Me.txtStopTimeLimit.Text = "0"
        '
        'lblStopTimeLimit
        '
        Me.lblStopTimeLimit.Location = New System.Drawing.Point(388, 17)
        Me.lblStopTimeLimit.Name = "lblStopTimeLimit"
        Me.lblStopTimeLimit.Size = New System.Drawing.Size(90, 16)
        Me.lblStopTimeLimit.TabIndex = 146
        Me.lblStopTimeLimit.Text = "Periods in Force:"
        '
        'lblLimitOffset
        '
        Me.lblLimitOffset.Location = New System.Drawing.Point(424, 44)
        Me.lblLimitOffset.Name = "lblLimitOffset"
        Me.lblLimitOffset.Size = New System.Drawing.Size(46, 16)
        Me.lblLimitOffset.TabIndex = 135
        Me.lblLimitOffset.Text = "Offset:"
        '
        'cmbLimitOffsets
        '
        Me.cmbLimitOffsets.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbLimitOffsets.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbLimitOffsets.Items.AddRange(New Object() {"Below Last"})
        Me.cmbLimitOffsets.Location = New System.Drawing.Point(476, 40)
        Me.cmbLimitOffsets.Name = "cmbLimitOffsets"
        Me.cmbLimitOffsets.Size = New System.Drawing.Size(144, 21)
        Me.cmbLimitOffsets.TabIndex = 134
        '
        'cmbOrderTypes
        '
        Me.cmbOrderTypes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOrderTypes.Location = New System.Drawing.Point(125, 13)
        Me.cmbOrderTypes.Name = "cmbOrderTypes"
        Me.cmbOrderTypes.Size = New System.Drawing.Size(80, 21)
        Me.cmbOrderTypes.TabIndex = 121
        '
        'cmbOrderTIFs
        '
        Me.cmbOrderTIFs.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOrderTIFs.Location = New System.Drawing.Point(282, 13)
        Me.cmbOrderTIFs.Name = "cmbOrderTIFs"
        Me.cmbOrderTIFs.Size = New System.Drawing.Size(100, 21)
        Me.cmbOrderTIFs.TabIndex = 132
        '
        'lblOrderType
        '
        Me.lblOrderType.Location = New System.Drawing.Point(63, 17)
        Me.lblOrderType.Name = "lblOrderType"
        Me.lblOrderType.Size = New System.Drawing.Size(64, 16)
        Me.lblOrderType.TabIndex = 122
        Me.lblOrderType.Text = "Order Type:"
        '
        'cmbLimitUnits
        '
        Me.cmbLimitUnits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbLimitUnits.Location = New System.Drawing.Point(282, 40)
        Me.cmbLimitUnits.Name = "cmbLimitUnits"
        Me.cmbLimitUnits.Size = New System.Drawing.Size(100, 21)
        Me.cmbLimitUnits.TabIndex = 128
        '
        'lblOrderTIF
        '
        Me.lblOrderTIF.AutoSize = True
        Me.lblOrderTIF.Location = New System.Drawing.Point(210, 17)
        Me.lblOrderTIF.Name = "lblOrderTIF"
        Me.lblOrderTIF.Size = New System.Drawing.Size(74, 13)
        Me.lblOrderTIF.TabIndex = 133
        Me.lblOrderTIF.Text = "Time in Force:"
        '
        'chkMultiLegOrder
        '
        Me.chkMultiLegOrder.AutoSize = True
        Me.chkMultiLegOrder.Location = New System.Drawing.Point(6, 15)
        Me.chkMultiLegOrder.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.chkMultiLegOrder.Name = "chkMultiLegOrder"
        Me.chkMultiLegOrder.Size = New System.Drawing.Size(59, 17)
        Me.chkMultiLegOrder.TabIndex = 14
        Me.chkMultiLegOrder.Text = "Enable"
        Me.chkMultiLegOrder.UseVisualStyleBackColor = True
        '
        'lblLimitLevel
        '
        Me.lblLimitLevel.Location = New System.Drawing.Point(62, 43)
        Me.lblLimitLevel.Name = "lblLimitLevel"
        Me.lblLimitLevel.Size = New System.Drawing.Size(62, 16)
        Me.lblLimitLevel.TabIndex = 129
        Me.lblLimitLevel.Text = "Limit Level:"
        '
        'lblLimitUnits
        '
        Me.lblLimitUnits.AutoSize = True
        Me.lblLimitUnits.Location = New System.Drawing.Point(218, 43)
        Me.lblLimitUnits.Name = "lblLimitUnits"
        Me.lblLimitUnits.Size = New System.Drawing.Size(58, 13)
        Me.lblLimitUnits.TabIndex = 130
        Me.lblLimitUnits.Text = "Limit Units:"
        '
        'txtLimitLevel
        '
        Me.txtLimitLevel.Location = New System.Drawing.Point(125, 41)
        Me.txtLimitLevel.Name = "txtLimitLevel"
        Me.txtLimitLevel.Size = New System.Drawing.Size(80, 20)
        Me.txtLimitLevel.TabIndex = 127
        Me.txtLimitLevel.Text = "0"
        '
        'chkCloseAll
        '
        Me.chkCloseAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkCloseAll.AutoSize = True
        Me.chkCloseAll.Location = New System.Drawing.Point(374, 330)
        Me.chkCloseAll.Name = "chkCloseAll"
        Me.chkCloseAll.Size = New System.Drawing.Size(265, 17)
        Me.chkCloseAll.TabIndex = 16
        Me.chkCloseAll.Text = "Close all positions for symbol when plan completes."
        Me.chkCloseAll.UseVisualStyleBackColor = True
        '
        'cmdOrderAdd
        '
        Me.cmdOrderAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdOrderAdd.Location = New System.Drawing.Point(4, 325)
        Me.cmdOrderAdd.Name = "cmdOrderAdd"
        Me.cmdOrderAdd.Size = New System.Drawing.Size(80, 24)
        Me.cmdOrderAdd.TabIndex = 15
        Me.cmdOrderAdd.Text = "Add Order"
        '
        'flpOrders
        '
        Me.flpOrders.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.flpOrders.AutoScroll = True
        Me.flpOrders.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.flpOrders.Location = New System.Drawing.Point(4, 92)
        Me.flpOrders.Name = "flpOrders"
        Me.flpOrders.Size = New System.Drawing.Size(635, 230)
        Me.flpOrders.TabIndex = 14
        Me.flpOrders.WrapContents = False
        '
        'lblNoOrders
        '
        Me.lblNoOrders.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblNoOrders.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblNoOrders.Location = New System.Drawing.Point(4, 92)
        Me.lblNoOrders.Name = "lblNoOrders"
        Me.lblNoOrders.Size = New System.Drawing.Size(635, 235)
        Me.lblNoOrders.TabIndex = 15
        Me.lblNoOrders.Text = "There are no orders to display for the selected condition."
        Me.lblNoOrders.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ctlTradePlanEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.Controls.Add(Me.pnlTop)
        Me.Controls.Add(Me.SplitterMiddle)
        Me.Controls.Add(Me.pnlBottom)
        Me.Name = "ctlTradePlanEditor"
        Me.Size = New System.Drawing.Size(662, 649)
        Me.pnlTop.ResumeLayout(False)
        Me.fraTradePlanView.ResumeLayout(False)
        CType(Me.tdbTPView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBottom.ResumeLayout(False)
        Me.tabCondition.ResumeLayout(False)
        Me.tpVirtual.ResumeLayout(False)
        Me.fraVirtuals.ResumeLayout(False)
        CType(Me.tdbVirtuals, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraStopParams.ResumeLayout(False)
        Me.fraTestStop.ResumeLayout(False)
        Me.fraTestStop.PerformLayout()
        Me.fraAdjustEntryStop.ResumeLayout(False)
        Me.fraThresholdStop.ResumeLayout(False)
        CType(Me.tdbStopParams, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraAdjustStop.ResumeLayout(False)
        Me.fraVBAEditor.ResumeLayout(False)
        Me.tpOrders.ResumeLayout(False)
        Me.fraOptionSearch.ResumeLayout(False)
        Me.fraOptionSearch.PerformLayout()
        Me.fraOrders.ResumeLayout(False)
        Me.fraOrders.PerformLayout()
        Me.fraMultiLegOrders.ResumeLayout(False)
        Me.fraMultiLegOrders.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
