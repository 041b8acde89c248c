Partial Class ctlTradePlanEditor
    Inherits CallaRo.ctlBase

    Friend WithEvents pnlBottom As System.Windows.Forms.Panel
    Friend WithEvents pnlTop As System.Windows.Forms.Panel
    Friend WithEvents SplitterMiddle As System.Windows.Forms.Splitter
    Friend WithEvents tabCondition As System.Windows.Forms.TabControl
    Friend WithEvents tpVirtual As System.Windows.Forms.TabPage
    Friend WithEvents lblVirtualUnits As System.Windows.Forms.Label
    Friend WithEvents cmdOrderAdd As System.Windows.Forms.Button
    Friend WithEvents chkCloseAll As System.Windows.Forms.CheckBox
    Friend WithEvents tpOrders As System.Windows.Forms.TabPage
    Friend WithEvents flpOrders As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents fraOrders As System.Windows.Forms.GroupBox
    Friend WithEvents lblNoOrders As System.Windows.Forms.Label
    Friend WithEvents chkVirtualBrokerStop As System.Windows.Forms.CheckBox
    Friend WithEvents fraTestStop As System.Windows.Forms.GroupBox
    Friend WithEvents optTestBar As System.Windows.Forms.RadioButton
    Friend WithEvents optTestTick As System.Windows.Forms.RadioButton
    Friend WithEvents mnuStopParams As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuStopParamsExpandedView As System.Windows.Forms.MenuItem
    Friend WithEvents cmdSearch As Button
    Friend WithEvents chkEnableSearch As CheckBox
    Friend WithEvents fraOptionSearch As GroupBox
    Friend WithEvents cmdSettings As Button
End Class
