Option Strict Off
Option Explicit On

Imports ctlMenu
Imports CallaRo
Imports PelviLix
Imports NSEditor
Imports VeltaDor
Imports NSIndicators

Partial Public Class ctlOmniScans
	Inherits ctlVB6UserControlBase
#Region " Windows Form Designer generated code "

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctlOmniScans))
        Me.pnlListDefinition = New System.Windows.Forms.Panel()
        Me.pnlCriteriaRules = New System.Windows.Forms.Panel()
        Me.grpCriteriaRules = New System.Windows.Forms.GroupBox()
        Me.ctlLibrary = New PelviLix.ctlDropDownButton()
        Me.mnuLibrary = New System.Windows.Forms.ContextMenu()
        Me.cmdAddTechRule = New System.Windows.Forms.Button()
        Me.cmdAddFundRule = New System.Windows.Forms.Button()
        Me.lblNewRule = New System.Windows.Forms.Label()
        Me.cmdDeleteRule = New System.Windows.Forms.Button()
        Me.cmdMoveCriteriaUp = New System.Windows.Forms.Button()
        Me.cmdMoveCriteriaDown = New System.Windows.Forms.Button()
        Me.lvCriteriaRules = New System.Windows.Forms.ListView()
        Me.colRuleText = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colSymbol = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colTimeframe = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colCount = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.mnuCriteriaRules = New System.Windows.Forms.ContextMenu()
        Me.mnuAddCriteriaRule = New System.Windows.Forms.MenuItem()
        Me.mnuAddFundamentalRangeRule = New System.Windows.Forms.MenuItem()
        Me.mnuAddTechFormulaRule = New System.Windows.Forms.MenuItem()
        Me.mnuEditCriteriaRule = New System.Windows.Forms.MenuItem()
        Me.mnuDeleteCriteriaRule = New System.Windows.Forms.MenuItem()
        Me.MenuItem5 = New System.Windows.Forms.MenuItem()
        Me.mnuMoveCriteriaRuleUp = New System.Windows.Forms.MenuItem()
        Me.mnuMoveCriteriaRuleDown = New System.Windows.Forms.MenuItem()
        Me.cmdEditRule = New System.Windows.Forms.Button()
        Me.pnlSortValue = New System.Windows.Forms.Panel()
        Me.grpSortValue = New System.Windows.Forms.GroupBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblEditorSize = New System.Windows.Forms.Label()
        Me.numTopMembers = New System.Windows.Forms.NumericUpDown()
        Me.cmbSortOrder = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmdSortFundamental = New System.Windows.Forms.Button()
        Me.cmdApplySort = New System.Windows.Forms.Button()
        Me.cmdClear = New System.Windows.Forms.Button()
        Me.cmdReset = New System.Windows.Forms.Button()
        Me.cmdSortTechnical = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.pnlUpdateFrequency = New System.Windows.Forms.Panel()
        Me.fraUpdateInterval = New System.Windows.Forms.GroupBox()
        Me.optDontUpdateAutomatically = New System.Windows.Forms.RadioButton()
        Me.optAutomaticListUpdate = New System.Windows.Forms.RadioButton()
        Me.btnApplyUpdateFrequency = New System.Windows.Forms.Button()
        Me.lblUpdateMinute = New System.Windows.Forms.Label()
        Me.upDownUpdateIntervalMinutes = New System.Windows.Forms.NumericUpDown()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.upDownUpdateIntervalSeconds1 = New System.Windows.Forms.NumericUpDown()
        Me.Splitter1 = New System.Windows.Forms.Splitter()
        Me.pnlStartingPopulation = New System.Windows.Forms.Panel()
        Me.grpStartLists = New System.Windows.Forms.GroupBox()
        Me.lvStartLists = New System.Windows.Forms.ListView()
        Me.colListName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colStartCount = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.mnuStartLists = New System.Windows.Forms.ContextMenu()
        Me.mnuAddStartList = New System.Windows.Forms.MenuItem()
        Me.mnuDeleteStartList = New System.Windows.Forms.MenuItem()
        Me.cmdAddStartList = New System.Windows.Forms.Button()
        Me.cmdDeleteStartList = New System.Windows.Forms.Button()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.splListSplitter = New System.Windows.Forms.Splitter()
        Me.pnlTreeViewControls = New System.Windows.Forms.Panel()
        Me.cmdScanNow = New System.Windows.Forms.Button()
        Me.cmdCloneList = New System.Windows.Forms.Button()
        Me.lblCountHeader = New System.Windows.Forms.Label()
        Me.cmdDeleteList = New System.Windows.Forms.Button()
        Me.lblSymbolListsHeader = New System.Windows.Forms.Label()
        Me.cmdNewList = New System.Windows.Forms.Button()
        Me.ctlNSTreeview = New PrilaVik.ctlNSTreeview()
        Me.mnuFolderMenu = New System.Windows.Forms.ContextMenu()
        Me.mnuFolder_AddGroupList = New System.Windows.Forms.MenuItem()
        Me.mnuFolder_AddStaticList = New System.Windows.Forms.MenuItem()
        Me.mnuFolder_AddScanList = New System.Windows.Forms.MenuItem()
        Me.mnuFolder_AddPairTrader = New System.Windows.Forms.MenuItem()
        Me.MenuItem8 = New System.Windows.Forms.MenuItem()
        Me.mnuFolder_NewFolder = New System.Windows.Forms.MenuItem()
        Me.mnuFolder_DeleteFolder = New System.Windows.Forms.MenuItem()
        Me.mnuFolder_RenameFolder = New System.Windows.Forms.MenuItem()
        Me.MenuItem2 = New System.Windows.Forms.MenuItem()
        Me.mnuFolder_ListMaintenance = New System.Windows.Forms.MenuItem()
        Me.mnuFolder_BackupLists = New System.Windows.Forms.MenuItem()
        Me.mnuFolder_RestoreLists = New System.Windows.Forms.MenuItem()
        Me.mnuFolder_RestoreListsManual = New System.Windows.Forms.MenuItem()
        Me.mnuFolder_RestoreListsAuto = New System.Windows.Forms.MenuItem()
        Me.mnuListMenu = New System.Windows.Forms.ContextMenu()
        Me.mnuList_AddStaticList = New System.Windows.Forms.MenuItem()
        Me.mnuList_AddGroup = New System.Windows.Forms.MenuItem()
        Me.mnuList_AddScanList = New System.Windows.Forms.MenuItem()
        Me.mnulist_AddPairTrader = New System.Windows.Forms.MenuItem()
        Me.mnuList_DeleteList = New System.Windows.Forms.MenuItem()
        Me.mnuList_CloneList = New System.Windows.Forms.MenuItem()
        Me.mnuList_SaveAsSeparator = New System.Windows.Forms.MenuItem()
        Me.mnuList_SaveSymbolsAs = New System.Windows.Forms.MenuItem()
        Me.mnuList_ConvertToStatic = New System.Windows.Forms.MenuItem()
        Me.mnuList_ConvertToGroup = New System.Windows.Forms.MenuItem()
        Me.mnuSeparator2 = New System.Windows.Forms.MenuItem()
        Me.mnuList_RenameList = New System.Windows.Forms.MenuItem()
        Me.mnuList_MoveSeparator = New System.Windows.Forms.MenuItem()
        Me.mnuList_MoveList = New System.Windows.Forms.MenuItem()
        Me.MenuItem7 = New System.Windows.Forms.MenuItem()
        Me.mnuList_MoveToNew = New System.Windows.Forms.MenuItem()
        Me.mnuList_ImportSeparator = New System.Windows.Forms.MenuItem()
        Me.mnuList_Import = New System.Windows.Forms.MenuItem()
        Me.mnuList_Export = New System.Windows.Forms.MenuItem()
        Me.MenuItem1 = New System.Windows.Forms.MenuItem()
        Me.mnuList_ListMaintenance = New System.Windows.Forms.MenuItem()
        Me.mnuList_BackupLists = New System.Windows.Forms.MenuItem()
        Me.mnuList_RestoreLists = New System.Windows.Forms.MenuItem()
        Me.mnuList_RestoreListsManual = New System.Windows.Forms.MenuItem()
        Me.mnuList_RestoreListsAuto = New System.Windows.Forms.MenuItem()
        Me.mnuList_RestoreOTListsManual = New System.Windows.Forms.MenuItem()
        Me.mnuList_RestoreOTListsAuto = New System.Windows.Forms.MenuItem()
        Me.mnuSortFundamentals = New System.Windows.Forms.ContextMenu()
        Me.pnlListDefinition.SuspendLayout()
        Me.pnlCriteriaRules.SuspendLayout()
        Me.grpCriteriaRules.SuspendLayout()
        Me.pnlSortValue.SuspendLayout()
        Me.grpSortValue.SuspendLayout()
        CType(Me.numTopMembers, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlUpdateFrequency.SuspendLayout()
        Me.fraUpdateInterval.SuspendLayout()
        CType(Me.upDownUpdateIntervalMinutes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.upDownUpdateIntervalSeconds1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlStartingPopulation.SuspendLayout()
        Me.grpStartLists.SuspendLayout()
        Me.pnlTreeViewControls.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlListDefinition
        '
        Me.pnlListDefinition.Controls.Add(Me.pnlCriteriaRules)
        Me.pnlListDefinition.Controls.Add(Me.pnlSortValue)
        Me.pnlListDefinition.Controls.Add(Me.pnlUpdateFrequency)
        Me.pnlListDefinition.Controls.Add(Me.Splitter1)
        Me.pnlListDefinition.Controls.Add(Me.pnlStartingPopulation)
        Me.pnlListDefinition.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlListDefinition.Location = New System.Drawing.Point(571, 0)
        Me.pnlListDefinition.Name = "pnlListDefinition"
        Me.pnlListDefinition.Size = New System.Drawing.Size(379, 570)
        Me.pnlListDefinition.TabIndex = 32
        '
        'pnlCriteriaRules
        '
        Me.pnlCriteriaRules.Controls.Add(Me.grpCriteriaRules)
        Me.pnlCriteriaRules.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlCriteriaRules.Location = New System.Drawing.Point(0, 249)
        Me.pnlCriteriaRules.Name = "pnlCriteriaRules"
        Me.pnlCriteriaRules.Size = New System.Drawing.Size(379, 185)
        Me.pnlCriteriaRules.TabIndex = 39
        '
        'grpCriteriaRules
        '
        Me.grpCriteriaRules.Controls.Add(Me.ctlLibrary)
        Me.grpCriteriaRules.Controls.Add(Me.cmdAddTechRule)
        Me.grpCriteriaRules.Controls.Add(Me.cmdAddFundRule)
        Me.grpCriteriaRules.Controls.Add(Me.lblNewRule)
        Me.grpCriteriaRules.Controls.Add(Me.cmdDeleteRule)
        Me.grpCriteriaRules.Controls.Add(Me.cmdMoveCriteriaUp)
        Me.grpCriteriaRules.Controls.Add(Me.cmdMoveCriteriaDown)
        Me.grpCriteriaRules.Controls.Add(Me.lvCriteriaRules)
        Me.grpCriteriaRules.Controls.Add(Me.cmdEditRule)
        Me.grpCriteriaRules.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpCriteriaRules.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpCriteriaRules.Location = New System.Drawing.Point(0, 0)
        Me.grpCriteriaRules.Name = "grpCriteriaRules"
        Me.grpCriteriaRules.Size = New System.Drawing.Size(379, 185)
        Me.grpCriteriaRules.TabIndex = 37
        Me.grpCriteriaRules.TabStop = False
        Me.grpCriteriaRules.Text = "Criteria Rules"
        '
        'ctlLibrary
        '
        Me.ctlLibrary.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ctlLibrary.ButtonText = "&Library"
        Me.ctlLibrary.ContextMenu = Me.mnuLibrary
        Me.ctlLibrary.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!)
        Me.ctlLibrary.Location = New System.Drawing.Point(7, 154)
        Me.ctlLibrary.Name = "ctlLibrary"
        Me.ctlLibrary.Size = New System.Drawing.Size(82, 24)
        Me.ctlLibrary.TabIndex = 28
        Me.ctlLibrary.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdAddTechRule
        '
        Me.cmdAddTechRule.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdAddTechRule.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddTechRule.Location = New System.Drawing.Point(177, 154)
        Me.cmdAddTechRule.Name = "cmdAddTechRule"
        Me.cmdAddTechRule.Size = New System.Drawing.Size(78, 24)
        Me.cmdAddTechRule.TabIndex = 25
        Me.cmdAddTechRule.Text = "&Technical..."
        '
        'cmdAddFundRule
        '
        Me.cmdAddFundRule.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdAddFundRule.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddFundRule.ImageAlign = System.Drawing.ContentAlignment.BottomRight
        Me.cmdAddFundRule.Location = New System.Drawing.Point(91, 154)
        Me.cmdAddFundRule.Name = "cmdAddFundRule"
        Me.cmdAddFundRule.Size = New System.Drawing.Size(85, 24)
        Me.cmdAddFundRule.TabIndex = 24
        Me.cmdAddFundRule.Text = "&Fundamental..."
        Me.cmdAddFundRule.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblNewRule
        '
        Me.lblNewRule.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblNewRule.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNewRule.Location = New System.Drawing.Point(4, 186)
        Me.lblNewRule.Name = "lblNewRule"
        Me.lblNewRule.Size = New System.Drawing.Size(60, 16)
        Me.lblNewRule.TabIndex = 22
        Me.lblNewRule.Text = "Add Rule:"
        '
        'cmdDeleteRule
        '
        Me.cmdDeleteRule.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDeleteRule.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdDeleteRule.Location = New System.Drawing.Point(325, 45)
        Me.cmdDeleteRule.Name = "cmdDeleteRule"
        Me.cmdDeleteRule.Size = New System.Drawing.Size(48, 20)
        Me.cmdDeleteRule.TabIndex = 20
        Me.cmdDeleteRule.Text = "&Delete"
        '
        'cmdMoveCriteriaUp
        '
        Me.cmdMoveCriteriaUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdMoveCriteriaUp.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdMoveCriteriaUp.Location = New System.Drawing.Point(325, 77)
        Me.cmdMoveCriteriaUp.Name = "cmdMoveCriteriaUp"
        Me.cmdMoveCriteriaUp.Size = New System.Drawing.Size(48, 20)
        Me.cmdMoveCriteriaUp.TabIndex = 19
        Me.cmdMoveCriteriaUp.Text = "&Up"
        '
        'cmdMoveCriteriaDown
        '
        Me.cmdMoveCriteriaDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdMoveCriteriaDown.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdMoveCriteriaDown.Location = New System.Drawing.Point(325, 103)
        Me.cmdMoveCriteriaDown.Name = "cmdMoveCriteriaDown"
        Me.cmdMoveCriteriaDown.Size = New System.Drawing.Size(48, 20)
        Me.cmdMoveCriteriaDown.TabIndex = 18
        Me.cmdMoveCriteriaDown.Text = "Do&wn"
        '
        'lvCriteriaRules
        '
        Me.lvCriteriaRules.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvCriteriaRules.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colRuleText, Me.colSymbol, Me.colTimeframe, Me.colCount})
        Me.lvCriteriaRules.ContextMenu = Me.mnuCriteriaRules
        Me.lvCriteriaRules.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvCriteriaRules.FullRowSelect = True
        Me.lvCriteriaRules.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvCriteriaRules.HideSelection = False
        Me.lvCriteriaRules.Location = New System.Drawing.Point(8, 20)
        Me.lvCriteriaRules.Name = "lvCriteriaRules"
        Me.lvCriteriaRules.Size = New System.Drawing.Size(311, 128)
        Me.lvCriteriaRules.TabIndex = 2
        Me.lvCriteriaRules.UseCompatibleStateImageBehavior = False
        Me.lvCriteriaRules.View = System.Windows.Forms.View.Details
        '
        'colRuleText
        '
        Me.colRuleText.Text = "Rules"
        Me.colRuleText.Width = 150
        '
        'colSymbol
        '
        Me.colSymbol.Text = "Symbol"
        Me.colSymbol.Width = 46
        '
        'colTimeframe
        '
        Me.colTimeframe.Text = "Timeframe"
        '
        'colCount
        '
        Me.colCount.Text = "Count"
        Me.colCount.Width = 30
        '
        'mnuCriteriaRules
        '
        Me.mnuCriteriaRules.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuAddCriteriaRule, Me.mnuEditCriteriaRule, Me.mnuDeleteCriteriaRule, Me.MenuItem5, Me.mnuMoveCriteriaRuleUp, Me.mnuMoveCriteriaRuleDown})
        '
        'mnuAddCriteriaRule
        '
        Me.mnuAddCriteriaRule.Index = 0
        Me.mnuAddCriteriaRule.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuAddFundamentalRangeRule, Me.mnuAddTechFormulaRule})
        Me.mnuAddCriteriaRule.Text = "&Add Rule"
        '
        'mnuAddFundamentalRangeRule
        '
        Me.mnuAddFundamentalRangeRule.Index = 0
        Me.mnuAddFundamentalRangeRule.Text = "Fundamental Range"
        '
        'mnuAddTechFormulaRule
        '
        Me.mnuAddTechFormulaRule.Index = 1
        Me.mnuAddTechFormulaRule.Text = "Technical Formula"
        '
        'mnuEditCriteriaRule
        '
        Me.mnuEditCriteriaRule.Index = 1
        Me.mnuEditCriteriaRule.Text = "&Edit Rule"
        '
        'mnuDeleteCriteriaRule
        '
        Me.mnuDeleteCriteriaRule.Index = 2
        Me.mnuDeleteCriteriaRule.Text = "&Delete Rule"
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 3
        Me.MenuItem5.Text = "-"
        '
        'mnuMoveCriteriaRuleUp
        '
        Me.mnuMoveCriteriaRuleUp.Index = 4
        Me.mnuMoveCriteriaRuleUp.Text = "Move Rule &Up"
        '
        'mnuMoveCriteriaRuleDown
        '
        Me.mnuMoveCriteriaRuleDown.Index = 5
        Me.mnuMoveCriteriaRuleDown.Text = "&Move Rule Down"
        '
        'cmdEditRule
        '
        Me.cmdEditRule.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdEditRule.Enabled = False
        Me.cmdEditRule.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdEditRule.Location = New System.Drawing.Point(325, 19)
        Me.cmdEditRule.Name = "cmdEditRule"
        Me.cmdEditRule.Size = New System.Drawing.Size(48, 20)
        Me.cmdEditRule.TabIndex = 21
        Me.cmdEditRule.Text = "&Edit"
        '
        'pnlSortValue
        '
        Me.pnlSortValue.Controls.Add(Me.grpSortValue)
        Me.pnlSortValue.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlSortValue.Location = New System.Drawing.Point(0, 434)
        Me.pnlSortValue.Name = "pnlSortValue"
        Me.pnlSortValue.Size = New System.Drawing.Size(379, 136)
        Me.pnlSortValue.TabIndex = 38
        '
        'grpSortValue
        '
        Me.grpSortValue.Controls.Add(Me.Label3)
        Me.grpSortValue.Controls.Add(Me.lblEditorSize)
        Me.grpSortValue.Controls.Add(Me.numTopMembers)
        Me.grpSortValue.Controls.Add(Me.cmbSortOrder)
        Me.grpSortValue.Controls.Add(Me.Label5)
        Me.grpSortValue.Controls.Add(Me.Label2)
        Me.grpSortValue.Controls.Add(Me.cmdSortFundamental)
        Me.grpSortValue.Controls.Add(Me.cmdApplySort)
        Me.grpSortValue.Controls.Add(Me.cmdClear)
        Me.grpSortValue.Controls.Add(Me.cmdReset)
        Me.grpSortValue.Controls.Add(Me.cmdSortTechnical)
        Me.grpSortValue.Controls.Add(Me.Label4)
        Me.grpSortValue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpSortValue.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpSortValue.Location = New System.Drawing.Point(0, 0)
        Me.grpSortValue.Name = "grpSortValue"
        Me.grpSortValue.Size = New System.Drawing.Size(379, 136)
        Me.grpSortValue.TabIndex = 41
        Me.grpSortValue.TabStop = False
        Me.grpSortValue.Text = "Sort Value"
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(187, 113)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(30, 13)
        Me.Label3.TabIndex = 38
        Me.Label3.Text = "Sort"
        '
        'lblEditorSize
        '
        Me.lblEditorSize.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblEditorSize.BackColor = System.Drawing.Color.White
        Me.lblEditorSize.Location = New System.Drawing.Point(8, 17)
        Me.lblEditorSize.Name = "lblEditorSize"
        Me.lblEditorSize.Size = New System.Drawing.Size(303, 89)
        Me.lblEditorSize.TabIndex = 37
        Me.lblEditorSize.Visible = False
        '
        'numTopMembers
        '
        Me.numTopMembers.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.numTopMembers.Location = New System.Drawing.Point(73, 110)
        Me.numTopMembers.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.numTopMembers.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numTopMembers.Name = "numTopMembers"
        Me.numTopMembers.Size = New System.Drawing.Size(47, 20)
        Me.numTopMembers.TabIndex = 36
        Me.numTopMembers.Value = New Decimal(New Integer() {20, 0, 0, 0})
        '
        'cmbSortOrder
        '
        Me.cmbSortOrder.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbSortOrder.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSortOrder.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbSortOrder.FormattingEnabled = True
        Me.cmbSortOrder.Items.AddRange(New Object() {"Ascending", "Descending"})
        Me.cmbSortOrder.Location = New System.Drawing.Point(222, 109)
        Me.cmbSortOrder.Name = "cmbSortOrder"
        Me.cmbSortOrder.Size = New System.Drawing.Size(90, 21)
        Me.cmbSortOrder.TabIndex = 35
        '
        'Label5
        '
        Me.Label5.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(4, 113)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(65, 13)
        Me.Label5.TabIndex = 34
        Me.Label5.Text = "Select top"
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(121, 113)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(44, 13)
        Me.Label2.TabIndex = 34
        Me.Label2.Text = "stocks"
        '
        'cmdSortFundamental
        '
        Me.cmdSortFundamental.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSortFundamental.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSortFundamental.Location = New System.Drawing.Point(317, 16)
        Me.cmdSortFundamental.Name = "cmdSortFundamental"
        Me.cmdSortFundamental.Size = New System.Drawing.Size(59, 21)
        Me.cmdSortFundamental.TabIndex = 25
        Me.cmdSortFundamental.Text = "Fund"
        '
        'cmdApplySort
        '
        Me.cmdApplySort.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdApplySort.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdApplySort.Location = New System.Drawing.Point(317, 109)
        Me.cmdApplySort.Name = "cmdApplySort"
        Me.cmdApplySort.Size = New System.Drawing.Size(59, 21)
        Me.cmdApplySort.TabIndex = 25
        Me.cmdApplySort.Text = "Apply"
        '
        'cmdClear
        '
        Me.cmdClear.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClear.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClear.Location = New System.Drawing.Point(317, 84)
        Me.cmdClear.Name = "cmdClear"
        Me.cmdClear.Size = New System.Drawing.Size(59, 21)
        Me.cmdClear.TabIndex = 25
        Me.cmdClear.Text = "Clear"
        '
        'cmdReset
        '
        Me.cmdReset.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdReset.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdReset.Location = New System.Drawing.Point(317, 62)
        Me.cmdReset.Name = "cmdReset"
        Me.cmdReset.Size = New System.Drawing.Size(59, 21)
        Me.cmdReset.TabIndex = 25
        Me.cmdReset.Text = "Reset"
        '
        'cmdSortTechnical
        '
        Me.cmdSortTechnical.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSortTechnical.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSortTechnical.Location = New System.Drawing.Point(317, 39)
        Me.cmdSortTechnical.Name = "cmdSortTechnical"
        Me.cmdSortTechnical.Size = New System.Drawing.Size(59, 21)
        Me.cmdSortTechnical.TabIndex = 25
        Me.cmdSortTechnical.Text = "Tech"
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(4, -65)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(60, 16)
        Me.Label4.TabIndex = 22
        Me.Label4.Text = "Add Rule:"
        '
        'pnlUpdateFrequency
        '
        Me.pnlUpdateFrequency.Controls.Add(Me.fraUpdateInterval)
        Me.pnlUpdateFrequency.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlUpdateFrequency.Location = New System.Drawing.Point(0, 171)
        Me.pnlUpdateFrequency.Name = "pnlUpdateFrequency"
        Me.pnlUpdateFrequency.Size = New System.Drawing.Size(379, 78)
        Me.pnlUpdateFrequency.TabIndex = 24
        '
        'fraUpdateInterval
        '
        Me.fraUpdateInterval.Controls.Add(Me.optDontUpdateAutomatically)
        Me.fraUpdateInterval.Controls.Add(Me.optAutomaticListUpdate)
        Me.fraUpdateInterval.Controls.Add(Me.btnApplyUpdateFrequency)
        Me.fraUpdateInterval.Controls.Add(Me.lblUpdateMinute)
        Me.fraUpdateInterval.Controls.Add(Me.upDownUpdateIntervalMinutes)
        Me.fraUpdateInterval.Controls.Add(Me.Label1)
        Me.fraUpdateInterval.Controls.Add(Me.upDownUpdateIntervalSeconds1)
        Me.fraUpdateInterval.Dock = System.Windows.Forms.DockStyle.Top
        Me.fraUpdateInterval.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraUpdateInterval.Location = New System.Drawing.Point(0, 0)
        Me.fraUpdateInterval.Name = "fraUpdateInterval"
        Me.fraUpdateInterval.Size = New System.Drawing.Size(379, 72)
        Me.fraUpdateInterval.TabIndex = 26
        Me.fraUpdateInterval.TabStop = False
        Me.fraUpdateInterval.Text = "Update Frequency"
        '
        'optDontUpdateAutomatically
        '
        Me.optDontUpdateAutomatically.AutoSize = True
        Me.optDontUpdateAutomatically.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optDontUpdateAutomatically.Location = New System.Drawing.Point(17, 45)
        Me.optDontUpdateAutomatically.Name = "optDontUpdateAutomatically"
        Me.optDontUpdateAutomatically.Size = New System.Drawing.Size(194, 17)
        Me.optDontUpdateAutomatically.TabIndex = 29
        Me.optDontUpdateAutomatically.TabStop = True
        Me.optDontUpdateAutomatically.Text = "Don't update the scan automatically"
        Me.optDontUpdateAutomatically.UseVisualStyleBackColor = True
        '
        'optAutomaticListUpdate
        '
        Me.optAutomaticListUpdate.AutoSize = True
        Me.optAutomaticListUpdate.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optAutomaticListUpdate.Location = New System.Drawing.Point(17, 19)
        Me.optAutomaticListUpdate.Name = "optAutomaticListUpdate"
        Me.optAutomaticListUpdate.Size = New System.Drawing.Size(152, 17)
        Me.optAutomaticListUpdate.TabIndex = 28
        Me.optAutomaticListUpdate.TabStop = True
        Me.optAutomaticListUpdate.Text = "Automatically update every"
        Me.optAutomaticListUpdate.UseVisualStyleBackColor = True
        '
        'btnApplyUpdateFrequency
        '
        Me.btnApplyUpdateFrequency.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnApplyUpdateFrequency.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnApplyUpdateFrequency.Location = New System.Drawing.Point(325, 42)
        Me.btnApplyUpdateFrequency.Name = "btnApplyUpdateFrequency"
        Me.btnApplyUpdateFrequency.Size = New System.Drawing.Size(48, 22)
        Me.btnApplyUpdateFrequency.TabIndex = 27
        Me.btnApplyUpdateFrequency.Text = "Apply"
        Me.btnApplyUpdateFrequency.Visible = False
        '
        'lblUpdateMinute
        '
        Me.lblUpdateMinute.AutoSize = True
        Me.lblUpdateMinute.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUpdateMinute.Location = New System.Drawing.Point(218, 21)
        Me.lblUpdateMinute.Name = "lblUpdateMinute"
        Me.lblUpdateMinute.Size = New System.Drawing.Size(23, 13)
        Me.lblUpdateMinute.TabIndex = 25
        Me.lblUpdateMinute.Text = "min"
        '
        'upDownUpdateIntervalMinutes
        '
        Me.upDownUpdateIntervalMinutes.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.upDownUpdateIntervalMinutes.Location = New System.Drawing.Point(177, 19)
        Me.upDownUpdateIntervalMinutes.Maximum = New Decimal(New Integer() {99, 0, 0, 0})
        Me.upDownUpdateIntervalMinutes.Name = "upDownUpdateIntervalMinutes"
        Me.upDownUpdateIntervalMinutes.Size = New System.Drawing.Size(40, 20)
        Me.upDownUpdateIntervalMinutes.TabIndex = 25
        Me.upDownUpdateIntervalMinutes.Value = New Decimal(New Integer() {99, 0, 0, 0})
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(283, 21)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(24, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "sec"
        Me.Label1.Visible = False
        '
        'upDownUpdateIntervalSeconds1
        '
        Me.upDownUpdateIntervalSeconds1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.upDownUpdateIntervalSeconds1.Location = New System.Drawing.Point(247, 19)
        Me.upDownUpdateIntervalSeconds1.Maximum = New Decimal(New Integer() {59, 0, 0, 0})
        Me.upDownUpdateIntervalSeconds1.Name = "upDownUpdateIntervalSeconds1"
        Me.upDownUpdateIntervalSeconds1.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.upDownUpdateIntervalSeconds1.Size = New System.Drawing.Size(33, 20)
        Me.upDownUpdateIntervalSeconds1.TabIndex = 26
        Me.upDownUpdateIntervalSeconds1.Visible = False
        '
        'Splitter1
        '
        Me.Splitter1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Splitter1.Location = New System.Drawing.Point(0, 161)
        Me.Splitter1.MinExtra = 150
        Me.Splitter1.MinSize = 20
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(379, 10)
        Me.Splitter1.TabIndex = 36
        Me.Splitter1.TabStop = False
        '
        'pnlStartingPopulation
        '
        Me.pnlStartingPopulation.Controls.Add(Me.grpStartLists)
        Me.pnlStartingPopulation.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlStartingPopulation.Location = New System.Drawing.Point(0, 0)
        Me.pnlStartingPopulation.Name = "pnlStartingPopulation"
        Me.pnlStartingPopulation.Size = New System.Drawing.Size(379, 161)
        Me.pnlStartingPopulation.TabIndex = 37
        '
        'grpStartLists
        '
        Me.grpStartLists.Controls.Add(Me.lvStartLists)
        Me.grpStartLists.Controls.Add(Me.cmdAddStartList)
        Me.grpStartLists.Controls.Add(Me.cmdDeleteStartList)
        Me.grpStartLists.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpStartLists.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpStartLists.Location = New System.Drawing.Point(0, 0)
        Me.grpStartLists.Name = "grpStartLists"
        Me.grpStartLists.Size = New System.Drawing.Size(379, 161)
        Me.grpStartLists.TabIndex = 34
        Me.grpStartLists.TabStop = False
        Me.grpStartLists.Text = "Starting Population"
        '
        'lvStartLists
        '
        Me.lvStartLists.AllowDrop = True
        Me.lvStartLists.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvStartLists.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colListName, Me.colStartCount})
        Me.lvStartLists.ContextMenu = Me.mnuStartLists
        Me.lvStartLists.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvStartLists.FullRowSelect = True
        Me.lvStartLists.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvStartLists.HideSelection = False
        Me.lvStartLists.Location = New System.Drawing.Point(6, 16)
        Me.lvStartLists.Name = "lvStartLists"
        Me.lvStartLists.Size = New System.Drawing.Size(313, 145)
        Me.lvStartLists.TabIndex = 1
        Me.lvStartLists.UseCompatibleStateImageBehavior = False
        Me.lvStartLists.View = System.Windows.Forms.View.Details
        '
        'colListName
        '
        Me.colListName.Text = "List Names"
        Me.colListName.Width = 190
        '
        'colStartCount
        '
        Me.colStartCount.Text = "Count"
        Me.colStartCount.Width = 56
        '
        'mnuStartLists
        '
        Me.mnuStartLists.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuAddStartList, Me.mnuDeleteStartList})
        '
        'mnuAddStartList
        '
        Me.mnuAddStartList.Index = 0
        Me.mnuAddStartList.Text = "&Add List"
        '
        'mnuDeleteStartList
        '
        Me.mnuDeleteStartList.Index = 1
        Me.mnuDeleteStartList.Text = "&Delete List"
        '
        'cmdAddStartList
        '
        Me.cmdAddStartList.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdAddStartList.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddStartList.Location = New System.Drawing.Point(325, 20)
        Me.cmdAddStartList.Name = "cmdAddStartList"
        Me.cmdAddStartList.Size = New System.Drawing.Size(48, 20)
        Me.cmdAddStartList.TabIndex = 22
        Me.cmdAddStartList.Text = "&Add"
        '
        'cmdDeleteStartList
        '
        Me.cmdDeleteStartList.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDeleteStartList.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdDeleteStartList.Location = New System.Drawing.Point(325, 46)
        Me.cmdDeleteStartList.Name = "cmdDeleteStartList"
        Me.cmdDeleteStartList.Size = New System.Drawing.Size(48, 20)
        Me.cmdDeleteStartList.TabIndex = 23
        Me.cmdDeleteStartList.Text = "&Delete"
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "")
        '
        'splListSplitter
        '
        Me.splListSplitter.Location = New System.Drawing.Point(566, 0)
        Me.splListSplitter.MinExtra = 312
        Me.splListSplitter.MinSize = 288
        Me.splListSplitter.Name = "splListSplitter"
        Me.splListSplitter.Size = New System.Drawing.Size(5, 570)
        Me.splListSplitter.TabIndex = 33
        Me.splListSplitter.TabStop = False
        '
        'pnlTreeViewControls
        '
        Me.pnlTreeViewControls.BackColor = System.Drawing.SystemColors.Control
        Me.pnlTreeViewControls.Controls.Add(Me.cmdScanNow)
        Me.pnlTreeViewControls.Controls.Add(Me.cmdCloneList)
        Me.pnlTreeViewControls.Controls.Add(Me.lblCountHeader)
        Me.pnlTreeViewControls.Controls.Add(Me.cmdDeleteList)
        Me.pnlTreeViewControls.Controls.Add(Me.lblSymbolListsHeader)
        Me.pnlTreeViewControls.Controls.Add(Me.cmdNewList)
        Me.pnlTreeViewControls.Controls.Add(Me.ctlNSTreeview)
        Me.pnlTreeViewControls.Dock = System.Windows.Forms.DockStyle.Left
        Me.pnlTreeViewControls.Location = New System.Drawing.Point(0, 0)
        Me.pnlTreeViewControls.Name = "pnlTreeViewControls"
        Me.pnlTreeViewControls.Padding = New System.Windows.Forms.Padding(0, 0, 1, 0)
        Me.pnlTreeViewControls.Size = New System.Drawing.Size(566, 570)
        Me.pnlTreeViewControls.TabIndex = 34
        '
        'cmdScanNow
        '
        Me.cmdScanNow.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdScanNow.Enabled = False
        Me.cmdScanNow.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdScanNow.Location = New System.Drawing.Point(481, 541)
        Me.cmdScanNow.Name = "cmdScanNow"
        Me.cmdScanNow.Size = New System.Drawing.Size(76, 24)
        Me.cmdScanNow.TabIndex = 28
        Me.cmdScanNow.Text = "Update Now"
        '
        'cmdCloneList
        '
        Me.cmdCloneList.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCloneList.Enabled = False
        Me.cmdCloneList.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCloneList.Location = New System.Drawing.Point(397, 541)
        Me.cmdCloneList.Name = "cmdCloneList"
        Me.cmdCloneList.Size = New System.Drawing.Size(76, 24)
        Me.cmdCloneList.TabIndex = 28
        Me.cmdCloneList.Text = "Duplicate"
        '
        'lblCountHeader
        '
        Me.lblCountHeader.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCountHeader.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCountHeader.Location = New System.Drawing.Point(489, 8)
        Me.lblCountHeader.Name = "lblCountHeader"
        Me.lblCountHeader.Size = New System.Drawing.Size(53, 16)
        Me.lblCountHeader.TabIndex = 26
        Me.lblCountHeader.Text = "Count:"
        '
        'cmdDeleteList
        '
        Me.cmdDeleteList.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDeleteList.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdDeleteList.Location = New System.Drawing.Point(313, 541)
        Me.cmdDeleteList.Name = "cmdDeleteList"
        Me.cmdDeleteList.Size = New System.Drawing.Size(76, 24)
        Me.cmdDeleteList.TabIndex = 23
        Me.cmdDeleteList.Text = "Delete List"
        '
        'lblSymbolListsHeader
        '
        Me.lblSymbolListsHeader.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSymbolListsHeader.Location = New System.Drawing.Point(20, 8)
        Me.lblSymbolListsHeader.Name = "lblSymbolListsHeader"
        Me.lblSymbolListsHeader.Size = New System.Drawing.Size(90, 16)
        Me.lblSymbolListsHeader.TabIndex = 22
        Me.lblSymbolListsHeader.Text = "Symbol Lists:"
        Me.lblSymbolListsHeader.Visible = False
        '
        'cmdNewList
        '
        Me.cmdNewList.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdNewList.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdNewList.Location = New System.Drawing.Point(229, 541)
        Me.cmdNewList.Name = "cmdNewList"
        Me.cmdNewList.Size = New System.Drawing.Size(76, 24)
        Me.cmdNewList.TabIndex = 24
        Me.cmdNewList.Text = "New List"
        '
        'ctlNSTreeview
        '
        Me.ctlNSTreeview.AllowDrop = True
        Me.ctlNSTreeview.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ctlNSTreeview.LoadingTreeview = False
        Me.ctlNSTreeview.Location = New System.Drawing.Point(8, 24)
        Me.ctlNSTreeview.Name = "ctlNSTreeview"
        Me.ctlNSTreeview.Size = New System.Drawing.Size(549, 514)
        Me.ctlNSTreeview.TabIndex = 27
        Me.ctlNSTreeview.TriStateEnabled = False
        '
        'mnuFolderMenu
        '
        Me.mnuFolderMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFolder_AddGroupList, Me.mnuFolder_AddStaticList, Me.mnuFolder_AddScanList, Me.mnuFolder_AddPairTrader, Me.MenuItem8, Me.mnuFolder_NewFolder, Me.mnuFolder_DeleteFolder, Me.mnuFolder_RenameFolder, Me.MenuItem2, Me.mnuFolder_ListMaintenance})
        '
        'mnuFolder_AddGroupList
        '
        Me.mnuFolder_AddGroupList.Index = 0
        Me.mnuFolder_AddGroupList.Text = "&New Custom Group"
        '
        'mnuFolder_AddStaticList
        '
        Me.mnuFolder_AddStaticList.Index = 1
        Me.mnuFolder_AddStaticList.Text = "&New ""My Symbols"" List"
        '
        'mnuFolder_AddScanList
        '
        Me.mnuFolder_AddScanList.Index = 2
        Me.mnuFolder_AddScanList.Text = "&New OmniScan List"
        '
        'mnuFolder_AddPairTrader
        '
        Me.mnuFolder_AddPairTrader.Index = 3
        Me.mnuFolder_AddPairTrader.Text = "&New PairTrader List"
        '
        'MenuItem8
        '
        Me.MenuItem8.Index = 4
        Me.MenuItem8.Text = "-"
        '
        'mnuFolder_NewFolder
        '
        Me.mnuFolder_NewFolder.Index = 5
        Me.mnuFolder_NewFolder.Text = "New Folder"
        '
        'mnuFolder_DeleteFolder
        '
        Me.mnuFolder_DeleteFolder.Index = 6
        Me.mnuFolder_DeleteFolder.Text = "Delete Folder"
        '
        'mnuFolder_RenameFolder
        '
        Me.mnuFolder_RenameFolder.Index = 7
        Me.mnuFolder_RenameFolder.Text = "Rename Folder"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 8
        Me.MenuItem2.Text = "-"
        '
        'mnuFolder_ListMaintenance
        '
        Me.mnuFolder_ListMaintenance.Index = 9
        Me.mnuFolder_ListMaintenance.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFolder_BackupLists, Me.mnuFolder_RestoreLists})
        Me.mnuFolder_ListMaintenance.Text = "List Maintenance"
        '
        'mnuFolder_BackupLists
        '
        Me.mnuFolder_BackupLists.Index = 0
        Me.mnuFolder_BackupLists.Text = "Backup Custom Lists"
        '
        'mnuFolder_RestoreLists
        '
        Me.mnuFolder_RestoreLists.Index = 1
        Me.mnuFolder_RestoreLists.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFolder_RestoreListsManual, Me.mnuFolder_RestoreListsAuto})
        Me.mnuFolder_RestoreLists.Text = "Restore Custom Lists"
        '
        'mnuFolder_RestoreListsManual
        '
        Me.mnuFolder_RestoreListsManual.Index = 0
        Me.mnuFolder_RestoreListsManual.Text = "From Manual Backup"
        '
        'mnuFolder_RestoreListsAuto
        '
        Me.mnuFolder_RestoreListsAuto.Index = 1
        Me.mnuFolder_RestoreListsAuto.Text = "From Automatic Backup"
        '
        'mnuListMenu
        '
        Me.mnuListMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuList_AddStaticList, Me.mnuList_AddGroup, Me.mnuList_AddScanList, Me.mnulist_AddPairTrader, Me.mnuList_DeleteList, Me.mnuList_CloneList, Me.mnuList_SaveAsSeparator, Me.mnuList_SaveSymbolsAs, Me.mnuSeparator2, Me.mnuList_RenameList, Me.mnuList_MoveSeparator, Me.mnuList_MoveList, Me.mnuList_ImportSeparator, Me.mnuList_Import, Me.mnuList_Export, Me.MenuItem1, Me.mnuList_ListMaintenance})
        '
        'mnuList_AddStaticList
        '
        Me.mnuList_AddStaticList.Index = 0
        Me.mnuList_AddStaticList.Text = "New ""&My Symbols"" List"
        '
        'mnuList_AddGroup
        '
        Me.mnuList_AddGroup.Index = 1
        Me.mnuList_AddGroup.Text = "New Custom &Group"
        '
        'mnuList_AddScanList
        '
        Me.mnuList_AddScanList.Index = 2
        Me.mnuList_AddScanList.Text = "&New List"
        '
        'mnulist_AddPairTrader
        '
        Me.mnulist_AddPairTrader.Index = 3
        Me.mnulist_AddPairTrader.Text = "New PairTrader List"
        '
        'mnuList_DeleteList
        '
        Me.mnuList_DeleteList.Index = 4
        Me.mnuList_DeleteList.Text = "&Delete List"
        '
        'mnuList_CloneList
        '
        Me.mnuList_CloneList.Index = 5
        Me.mnuList_CloneList.Text = "D&uplicate List"
        '
        'mnuList_SaveAsSeparator
        '
        Me.mnuList_SaveAsSeparator.Index = 6
        Me.mnuList_SaveAsSeparator.Text = "-"
        '
        'mnuList_SaveSymbolsAs
        '
        Me.mnuList_SaveSymbolsAs.Index = 7
        Me.mnuList_SaveSymbolsAs.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuList_ConvertToStatic, Me.mnuList_ConvertToGroup})
        Me.mnuList_SaveSymbolsAs.Text = "Save Symbols As..."
        '
        'mnuList_ConvertToStatic
        '
        Me.mnuList_ConvertToStatic.Index = 0
        Me.mnuList_ConvertToStatic.Text = "New ""My Symbols"" List"
        '
        'mnuList_ConvertToGroup
        '
        Me.mnuList_ConvertToGroup.Index = 1
        Me.mnuList_ConvertToGroup.Text = "New Custom Group"
        '
        'mnuSeparator2
        '
        Me.mnuSeparator2.Index = 8
        Me.mnuSeparator2.Text = "-"
        '
        'mnuList_RenameList
        '
        Me.mnuList_RenameList.Index = 9
        Me.mnuList_RenameList.Text = "&Rename"
        '
        'mnuList_MoveSeparator
        '
        Me.mnuList_MoveSeparator.Index = 10
        Me.mnuList_MoveSeparator.Text = "-"
        '
        'mnuList_MoveList
        '
        Me.mnuList_MoveList.Index = 11
        Me.mnuList_MoveList.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem7, Me.mnuList_MoveToNew})
        Me.mnuList_MoveList.Text = "Move To Folder"
        '
        'MenuItem7
        '
        Me.MenuItem7.Index = 0
        Me.MenuItem7.Text = "-"
        '
        'mnuList_MoveToNew
        '
        Me.mnuList_MoveToNew.Index = 1
        Me.mnuList_MoveToNew.Text = "[New Folder]"
        '
        'mnuList_ImportSeparator
        '
        Me.mnuList_ImportSeparator.Index = 12
        Me.mnuList_ImportSeparator.Text = "-"
        '
        'mnuList_Import
        '
        Me.mnuList_Import.Index = 13
        Me.mnuList_Import.Text = "&Import List"
        '
        'mnuList_Export
        '
        Me.mnuList_Export.Index = 14
        Me.mnuList_Export.Text = "&Export List"
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 15
        Me.MenuItem1.Text = "-"
        '
        'mnuList_ListMaintenance
        '
        Me.mnuList_ListMaintenance.Index = 16
        Me.mnuList_ListMaintenance.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuList_BackupLists, Me.mnuList_RestoreLists})
        Me.mnuList_ListMaintenance.Text = "List Maintenance"
        '
        'mnuList_BackupLists
        '
        Me.mnuList_BackupLists.Index = 0
        Me.mnuList_BackupLists.Text = "Backup OmniScan Lists"
        '
        'mnuList_RestoreLists
        '
        Me.mnuList_RestoreLists.Index = 1
        Me.mnuList_RestoreLists.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuList_RestoreListsManual, Me.mnuList_RestoreListsAuto, Me.mnuList_RestoreOTListsManual, Me.mnuList_RestoreOTListsAuto})
        Me.mnuList_RestoreLists.Text = "Restore OmniScan Lists"
        '
        'mnuList_RestoreListsManual
        '
        Me.mnuList_RestoreListsManual.Index = 0
        Me.mnuList_RestoreListsManual.Text = "From Manual Backup"
        '
        'mnuList_RestoreListsAuto
        '
        Me.mnuList_RestoreListsAuto.Index = 1
        Me.mnuList_RestoreListsAuto.Text = "From Automatic Backup"
        '
        'mnuList_RestoreOTListsManual
        '
        Me.mnuList_RestoreOTListsManual.Index = 2
        Me.mnuList_RestoreOTListsManual.Text = "From OmniTrader Manual Backup"
        '
        'mnuList_RestoreOTListsAuto
        '
        Me.mnuList_RestoreOTListsAuto.Index = 3
        Me.mnuList_RestoreOTListsAuto.Text = "From OmniTrader Automatic Backup"
        '
        'ctlOmniScans
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.pnlListDefinition)
        Me.Controls.Add(Me.splListSplitter)
        Me.Controls.Add(Me.pnlTreeViewControls)
        Me.Name = "ctlOmniScans"
        Me.Size = New System.Drawing.Size(950, 570)
        Me.pnlListDefinition.ResumeLayout(False)
        Me.pnlCriteriaRules.ResumeLayout(False)
        Me.grpCriteriaRules.ResumeLayout(False)
        Me.pnlSortValue.ResumeLayout(False)
        Me.grpSortValue.ResumeLayout(False)
        Me.grpSortValue.PerformLayout()
        CType(Me.numTopMembers, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlUpdateFrequency.ResumeLayout(False)
        Me.fraUpdateInterval.ResumeLayout(False)
        Me.fraUpdateInterval.PerformLayout()
        CType(Me.upDownUpdateIntervalMinutes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.upDownUpdateIntervalSeconds1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlStartingPopulation.ResumeLayout(False)
        Me.grpStartLists.ResumeLayout(False)
        Me.pnlTreeViewControls.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
