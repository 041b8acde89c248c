Partial Class frmITSMethodEditor
    Inherits CallaRo.frmBase

    Friend WithEvents tdbAllocationParameters As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents pnlSubRanks As System.Windows.Forms.Panel
    Friend WithEvents lblAllocationMethod As System.Windows.Forms.Label
    Friend WithEvents cmbAllocationMethods As System.Windows.Forms.ComboBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents optSortLongsDescending As System.Windows.Forms.RadioButton
    Friend WithEvents optSortLongsAscending As System.Windows.Forms.RadioButton
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents optSortShortsDescending As System.Windows.Forms.RadioButton
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents optSortShortsAscending As System.Windows.Forms.RadioButton
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents optSortLongsSmart As System.Windows.Forms.RadioButton
    Friend WithEvents optSortShortsSmart As System.Windows.Forms.RadioButton
    Friend WithEvents chkScaleIndicatorValues As System.Windows.Forms.CheckBox
    Friend WithEvents chkCountOpenPositions As System.Windows.Forms.CheckBox
    Friend WithEvents tabMarketState As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdMarketStateDeleteFormulaParamater As System.Windows.Forms.Button
    Friend WithEvents cmdMarketStateAddFormulaParamater As System.Windows.Forms.Button
    Friend WithEvents tdbMarketStateParameters As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents txtMarketStateSymbol As System.Windows.Forms.TextBox
    Friend WithEvents lblMarketStateSymbol As System.Windows.Forms.Label
    Friend WithEvents ctlMarketStateLibrary As PelviLix.ctlDropDownButton
    Friend WithEvents txtMarketStateCondition As System.Windows.Forms.TextBox
    Friend WithEvents cmdEditMarketState As System.Windows.Forms.Button
    Friend WithEvents cmdMarketstateDelete As System.Windows.Forms.Button
    Friend WithEvents cmdMarketStateAdd As System.Windows.Forms.Button
    Friend WithEvents cmdMarketstateMoveUp As System.Windows.Forms.Button
    Friend WithEvents cmdMarketStateMoveDown As System.Windows.Forms.Button
    Friend WithEvents tabOptimization As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents optOptimizationIncremental As System.Windows.Forms.RadioButton
    Friend WithEvents optOptimizationExhaustive As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents numConvergencePerc As System.Windows.Forms.NumericUpDown
    Friend WithEvents optOptimizationBisection As System.Windows.Forms.RadioButton
    Friend WithEvents tabStrategies As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents chkOptimizeStrategiesSelection As System.Windows.Forms.CheckBox
    Friend WithEvents optSelectMarketStateStrategies As System.Windows.Forms.RadioButton
    Friend WithEvents optUsePortSimStrategiesSetting As System.Windows.Forms.RadioButton
    Friend WithEvents tdbStrategies As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents chkCloseAllTradesWhenLeavingMS As System.Windows.Forms.CheckBox
    Friend WithEvents chkCloseAllTradesWhenEnteringMS As System.Windows.Forms.CheckBox
    Friend WithEvents tabSymbols As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox

End Class
