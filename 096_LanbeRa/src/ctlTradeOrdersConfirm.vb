''' <summary>
''' The orders of a plan's step that frmTradeConfirm asks the user to confirm: one row an order
''' (condition, action, quantity, symbol, order type with its stop and limit at the last bar, time
''' in force) under a framed heading. The control was in no folder; it is written for this project
''' from frmTradeConfirm's calls, as ctlTradeOrders lists the orders of a condition.
''' </summary>
Public Class ctlTradeOrdersConfirm
    Inherits CallaRo.ctlBase

    Friend WithEvents fraOrders As GroupBox
    Friend WithEvents tlpOrders As TableLayoutPanel

    Public Sub New()
        fraOrders = New GroupBox With {.Dock = DockStyle.Fill}
        tlpOrders = New TableLayoutPanel With {.Location = New Point(6, 18), .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink, .ColumnCount = 7}
        fraOrders.Controls.Add(tlpOrders)
        Controls.Add(fraOrders)
    End Sub

    Public Sub Initialize(ByVal sFrameLabel As String)
        fraOrders.Text = sFrameLabel
    End Sub

    ''' <summary>The orders of step nStep not yet sent, at the last bar of oDP.</summary>
    Public Sub DisplayOrders(ByVal oTradePlan As ITradePlan, ByVal aoPositions() As CPositionInfo, ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal nStep As Integer)
        Dim nLastRec As Integer = CTradePlanUtils.GetLastRec(oDP)
        tlpOrders.SuspendLayout()
        Try
            tlpOrders.Controls.Clear()
            tlpOrders.RowCount = 0
            AddRow(TL("Condition"), TL("Action"), TL("Quantity"), TL("Symbol"), TL("Type"), TL("Price"), TL("TIF"))
            If nStep >= 0 AndAlso nStep < oTradePlan.Steps.Count Then
                Dim oStep As ITradeStep = oTradePlan.Steps(nStep)
                For nCondition As Integer = 0 To oStep.Conditions.Count - 1
                    For Each oOrder As ITradePlanOrder In oStep.Conditions(nCondition).Orders
                        If oOrder.OrderSubmitted OrElse oOrder.OrderFilled Then Continue For
                        Dim oDetails As CTypePlaceOrderDetails = Nothing
                        Dim sPrice As String = ""
                        If nLastRec > 1 Then COrderUtils.GetOrderLevels(oOrder, oDP, nLastRec, oTradePlan.GetRecentOrderLevel(oTradePlan.UnderlyerLegID, oDP, nLastRec), oDP.Close(nLastRec), oDetails)
                        If oDetails IsNot Nothing Then
                            If COrderUtils.IsStopOrder(oOrder.OrderType) AndAlso oDetails.dStopPrice > 0 Then sPrice = CUtility.FormatPrice(oDetails.dStopPrice)
                            If COrderUtils.IsLimitOrder(oOrder.OrderType) AndAlso oDetails.dLimitPrice > 0 Then sPrice &= If(sPrice.Length > 0, " / ", "") & CUtility.FormatPrice(oDetails.dLimitPrice)
                        End If
                        AddRow(oStep.Conditions(nCondition).ConditionSummary, COrderUtils.OrderActionToString(oOrder.OrderAction),
                               CStr(CTradePlanUtils.OrderQuantity(oOrder, oTradePlan.InitialQuantity)), oOrder.OrderSymbol(nLastRec, oDP),
                               COrderUtils.OrderTypeToString(oOrder.OrderType), sPrice, COrderUtils.OrderTIFToString(oOrder.OrderTIF))
                    Next
                Next
            End If
        Finally
            tlpOrders.ResumeLayout()
        End Try
    End Sub

    Private Sub AddRow(ByVal ParamArray asCells() As String)
        tlpOrders.RowCount += 1
        For nColumn As Integer = 0 To asCells.Length - 1
            tlpOrders.Controls.Add(New Label With {.Text = asCells(nColumn), .AutoSize = True, .Margin = New Padding(3)}, nColumn, tlpOrders.RowCount - 1)
        Next
    End Sub

    ''' <summary>The height the frame needs to show every row.</summary>
    Public Function ActualHeight() As Integer
        Return tlpOrders.Top + tlpOrders.PreferredSize.Height + 10
    End Function

End Class
