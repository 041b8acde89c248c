Partial Class ctlTrade
    Inherits CallaRo.ctlBase

    Friend WithEvents ctlTradePositions As ctlTradePositions
    Friend WithEvents ctlNextConditions As ctlTradeConditions
    Friend WithEvents fraCondition As GroupBox
    Friend WithEvents cmbStops As ComboBox
    Friend WithEvents lblLinkVirtualsInfo As LinkLabel
    Friend WithEvents chkBrokerStop As CheckBox
    Friend WithEvents ctlCurrentConditions As ctlTradeConditions
    Friend WithEvents cmbAccounts As ComboBox
    Friend WithEvents lblAccount As Label
    Friend WithEvents ttMain As ToolTip
    Friend WithEvents lblQuickPercentFixedLoss As Label
    Friend WithEvents txtQuickPercentFixedLoss As TextBox
    Friend WithEvents chkQuickFixedLoss As CheckBox
    Friend WithEvents fraQuickStops As GroupBox
    Friend WithEvents chkQuickFixedProfit As CheckBox
    Friend WithEvents lblQuickPointsFixedProfit As Label
    Friend WithEvents txtQuickPercentFixedProfit As TextBox
    Friend WithEvents txtQuickPercentTrailingProfit As TextBox
    Friend WithEvents lblQuickPercentTrailingProfit As Label
    Friend WithEvents chkQuickTrailingProfit As CheckBox
    Friend WithEvents lblSymbol As Label
    Friend WithEvents cmdCancel As Button
    Friend WithEvents cmdSubmit As Button
    Friend WithEvents ctlOrderQuick As ctlOrderQuick
    Friend WithEvents cmdEditCondition As Button
    Friend WithEvents ctlTradeOrders As ctlTradeOrders
    Friend WithEvents cmdExpandCollapse As Button
    Friend WithEvents chkQuickFixedBelowPrice As CheckBox
    Friend WithEvents chkQuickFixedAbovePrice As CheckBox
    Friend WithEvents chkQuickDownTrailing As CheckBox
    Friend WithEvents chkQuickUpTrailing As CheckBox
    Friend WithEvents txtQuickPointsFixedBelow As TextBox
    Friend WithEvents txtQuickPointsDownTrailing As TextBox
    Friend WithEvents txtQuickPointsUpTrailing As TextBox
    Friend WithEvents txtQuickPointsFixedAbove As TextBox
    Friend WithEvents lblQuickPointsFixedBelow As Label
    Friend WithEvents lblQuickPointsDownTrailing As Label
    Friend WithEvents lblQuickPointsUpTrailing As Label
    Friend WithEvents lblQuickPointsFixedAbove As Label
    Friend WithEvents fraQuickStopsUnderlyer As GroupBox
    Friend WithEvents fraMultiLegOrders As GroupBox
    Friend WithEvents chkMultiLegOrder As CheckBox
    Friend WithEvents cmbMultiLegOrderTypes As ComboBox
    Friend WithEvents cmbMultiLegOrderTIFs As ComboBox
    Friend WithEvents lblOrderType As Label
    Friend WithEvents lblOrderTIF As Label
    Friend WithEvents lblLimitLevel As Label
    Friend WithEvents txtMultiLegLimitPrice As TextBox

    Public Event OnLayoutPerformed As OnLayoutPerformedEventHandler
End Class
