''' <summary>
''' The rest of frmTradeSettings (in no file): the settings handed in and taken back by the trade
''' manager and quick trade windows: the default trade interface, the order types when dragging and
''' when clicking a chevron, the default time in force (from those the broker offers) and whether
''' to confirm trades. Written for this project from the two callers.
''' </summary>
Partial Public Class frmTradeSettings

    Friend Sub Initialize(ByVal nTradeInterface As QuariRex.modBrokerageUtility.enuTradeInterface, ByVal nOrderType As CallaRo.IOrder.enuOrderType,
                          ByVal nQuickOrderType As CallaRo.IOrder.enuOrderType, ByVal anOrderTIFs() As CallaRo.IOrder.enuTimeInForce,
                          ByVal nOrderTIF As CallaRo.IOrder.enuTimeInForce, ByVal bUseTradeConfirm As Boolean, ByVal bPaperBased As Boolean)
        mlistDefaultOrderTypes = New List(Of CallaRo.IOrder.enuOrderType) From {CallaRo.IOrder.enuOrderType.enuMarket, CallaRo.IOrder.enuOrderType.enuLimit, CallaRo.IOrder.enuOrderType.enuStopMarket, CallaRo.IOrder.enuOrderType.enuStopLimit}
        For Each oCombo As ComboBox In {cmbDefaultOrderTypesWhenDragging, cmbDefaultOrderTypesWhenClicking}
            oCombo.DropDownStyle = ComboBoxStyle.DropDownList
            oCombo.Items.Clear()
            For Each nType As CallaRo.IOrder.enuOrderType In mlistDefaultOrderTypes
                oCombo.Items.Add(New CListItem(PelviLix.COrderUtils.OrderTypeToString(nType), nType))
            Next
        Next
        SelectValue(cmbDefaultOrderTypesWhenDragging, nOrderType)
        SelectValue(cmbDefaultOrderTypesWhenClicking, nQuickOrderType)
        cmbDefaultOrderTIFs.DropDownStyle = ComboBoxStyle.DropDownList
        cmbDefaultOrderTIFs.Items.Clear()
        For Each nTIF As CallaRo.IOrder.enuTimeInForce In If(anOrderTIFs, New CallaRo.IOrder.enuTimeInForce() {CallaRo.IOrder.enuTimeInForce.Day, CallaRo.IOrder.enuTimeInForce.GTC})
            cmbDefaultOrderTIFs.Items.Add(New CListItem(PelviLix.COrderUtils.OrderTIFToString(nTIF), nTIF))
        Next
        SelectValue(cmbDefaultOrderTIFs, nOrderTIF)
        optTIQuickTrade.Checked = (nTradeInterface = QuariRex.modBrokerageUtility.enuTradeInterface.QuickTrade)
        optTITradeManager.Checked = (nTradeInterface = QuariRex.modBrokerageUtility.enuTradeInterface.TradeManager)
        optTITradePlan.Checked = (nTradeInterface = QuariRex.modBrokerageUtility.enuTradeInterface.TradePlan)
        chkUseTradeConfirmation.Checked = bUseTradeConfirm
    End Sub

    Friend Sub GetValues(ByRef nTradeInterface As QuariRex.modBrokerageUtility.enuTradeInterface, ByRef nOrderType As CallaRo.IOrder.enuOrderType,
                         ByRef nQuickOrderType As CallaRo.IOrder.enuOrderType, ByRef nOrderTIF As CallaRo.IOrder.enuTimeInForce, ByRef bUseTradeConfirm As Boolean)
        If optTIQuickTrade.Checked Then nTradeInterface = QuariRex.modBrokerageUtility.enuTradeInterface.QuickTrade
        If optTITradeManager.Checked Then nTradeInterface = QuariRex.modBrokerageUtility.enuTradeInterface.TradeManager
        If optTITradePlan.Checked Then nTradeInterface = QuariRex.modBrokerageUtility.enuTradeInterface.TradePlan
        If cmbDefaultOrderTypesWhenDragging.SelectedItem IsNot Nothing Then nOrderType = CType(CType(cmbDefaultOrderTypesWhenDragging.SelectedItem, CListItem).Value, CallaRo.IOrder.enuOrderType)
        If cmbDefaultOrderTypesWhenClicking.SelectedItem IsNot Nothing Then nQuickOrderType = CType(CType(cmbDefaultOrderTypesWhenClicking.SelectedItem, CListItem).Value, CallaRo.IOrder.enuOrderType)
        If cmbDefaultOrderTIFs.SelectedItem IsNot Nothing Then nOrderTIF = CType(CType(cmbDefaultOrderTIFs.SelectedItem, CListItem).Value, CallaRo.IOrder.enuTimeInForce)
        bUseTradeConfirm = chkUseTradeConfirmation.Checked
    End Sub

    Private Shared Sub SelectValue(ByVal oCombo As ComboBox, ByVal oValue As Object)
        For Each oItem As CListItem In oCombo.Items
            If CInt(oItem.Value) = CInt(oValue) Then oCombo.SelectedItem = oItem
        Next
        If oCombo.SelectedIndex < 0 AndAlso oCombo.Items.Count > 0 Then oCombo.SelectedIndex = 0
    End Sub

    ''' <summary>A choice shown by its text, carrying its value.</summary>
    Private Class CListItem
        Public ReadOnly Text As String
        Public ReadOnly Value As Object
        Public Sub New(ByVal sText As String, ByVal oValue As Object)
            Text = sText : Value = oValue
        End Sub
        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class

End Class
