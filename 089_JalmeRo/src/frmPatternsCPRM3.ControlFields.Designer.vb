Partial Class frmPatternsCPRM3
    Inherits CallaRo.frmBase

    Friend WithEvents txtMinAPR As System.Windows.Forms.TextBox
    Friend WithEvents lblPatternsFound As System.Windows.Forms.Label
    Friend WithEvents lblNumPatterns As System.Windows.Forms.Label
    Friend WithEvents cmdRestore As System.Windows.Forms.Button
    Friend WithEvents cmdEnableAll As System.Windows.Forms.Button
    Friend WithEvents chkFilterAll As System.Windows.Forms.CheckBox
    Friend WithEvents tabPatterns As System.Windows.Forms.TabControl
    Friend WithEvents tabStandard As System.Windows.Forms.TabPage
    Friend WithEvents tabCustom As System.Windows.Forms.TabPage
    Friend WithEvents tdbCustomPatterns As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents cmdEditCustom As System.Windows.Forms.Button
    Friend WithEvents lblCustomName As System.Windows.Forms.Label
    Friend WithEvents txtCustomName As System.Windows.Forms.TextBox
    Friend WithEvents lblctlPlottableSettings1 As System.Windows.Forms.Label
    Friend WithEvents panParameters As System.Windows.Forms.Panel
    Friend WithEvents cmdAdd As System.Windows.Forms.ToolBarButton
    Friend WithEvents cmdDelete As System.Windows.Forms.Button
    Friend WithEvents cmdHelp As System.Windows.Forms.Button
    Friend WithEvents cmdDefaultParams As System.Windows.Forms.Button
    Friend WithEvents ToolBar1 As System.Windows.Forms.ToolBar
    Friend WithEvents ToolBarButton1 As System.Windows.Forms.ToolBarButton
    Friend WithEvents mnuAdd As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuChannels As System.Windows.Forms.MenuItem
    Friend WithEvents mnuConsolidations As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCupHandle As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFibonacci As System.Windows.Forms.MenuItem
    Friend WithEvents mnuGaps As System.Windows.Forms.MenuItem
    Friend WithEvents mnuHeadShoulders As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRanges As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSaucers As System.Windows.Forms.MenuItem
    Friend WithEvents mnuScallops As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSupportResistance As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTopsBottoms As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTrendlines As System.Windows.Forms.MenuItem
    Friend WithEvents mnuVolume As System.Windows.Forms.MenuItem
    Friend WithEvents lblPatternType As System.Windows.Forms.Label
    Friend WithEvents chkDisplayForming As System.Windows.Forms.CheckBox
End Class
