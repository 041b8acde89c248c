' Shared helpers for a trading and backtesting program. Predicate functions sort order-type enum
' values into families, and the ToString and abbreviation functions turn order enums into display
' text. SetOrderLevel and CalculateOffset turn an absolute price level into a stored offset in
' points, percent, ATRs, pips or an actual/virtual level. GetOrderLevels and the
' GetPriceFromOffset overloads go the other way and fill a CTypePlaceOrderDetails with stop, limit
' and trail prices, which ReplaceOrder compares with what was submitted. The GetFillPrice
' overloads simulate execution prices from one bar's open, high, low and close, and no state is
' kept between calls.
Option Strict On
Option Explicit On

Imports CallaRo

Public Class COrderUtils
    ''' <summary>
    ''' Private constructor, so the class is reached only through its Shared members; nothing here
    ''' holds instance state.
    ''' </summary>
    Private Sub New()
        'do nothing
    End Sub

    ''' <summary>
    ''' True for the five market variants plus BarOnOpen. GetOrderLevels uses it to find market
    ''' orders whose positive StopOffset holds a level. GetBaseOrderSupport uses it to choose which
    ''' paper types are also registered for FUT and CSH symbols.
    ''' </summary>
    Public Shared Function IsMarketOrder(ByVal nOrderType As IOrder.enuOrderType) As Boolean
        Return (nOrderType = IOrder.enuOrderType.NSEOrderTypeMarket OrElse _
                nOrderType = IOrder.enuOrderType.NSEOrderTypeMarketOnClose OrElse _
                nOrderType = IOrder.enuOrderType.NSEOrderTypeMarketOnOpen OrElse _
                nOrderType = IOrder.enuOrderType.NSEOrderTypeMarketTrail OrElse _
                nOrderType = IOrder.enuOrderType.NSEOrderTypeMarketTTO OrElse _
                nOrderType = IOrder.enuOrderType.NSEOrderTypeBarOnOpen)
    End Function

    ''' <summary>
    ''' The family includes StopLimit and, through the two helpers below, the discretionary and
    ''' reserve types. A StopLimit therefore answers True both here and in IsStopOrder, so
    ''' GetOrderLevels fills both its limit and stop prices. SetOrderLevel has to test StopLimit
    ''' before it reaches this check.
    ''' </summary>
    Public Shared Function IsLimitOrder(ByVal nOrderType As IOrder.enuOrderType) As Boolean
        Return (nOrderType = IOrder.enuOrderType.NSEOrderTypeLimit OrElse _
                nOrderType = IOrder.enuOrderType.NSEOrderTypeLimitOnClose OrElse _
                nOrderType = IOrder.enuOrderType.NSEOrderTypeLimitOnOpen OrElse _
                nOrderType = IOrder.enuOrderType.NSEOrderTypeLimitTrail OrElse _
                nOrderType = IOrder.enuOrderType.NSEOrderTypeLimitTTO OrElse _
                nOrderType = IOrder.enuOrderType.NSEOrderTypeStopLimit OrElse _
                IsDiscretionaryOrder(nOrderType) OrElse _
                IsReserveOrder(nOrderType))
    End Function

    ''' <summary>
    ''' Matches the four TTO-suffixed types plus the plain TTO type. ReserveTTO also counts as a
    ''' limit and reserve order, and StopTTO also counts as a stop order, so these types get prices
    ''' computed through those families.
    ''' </summary>
    Public Shared Function IsTTOOrder(ByVal nOrderType As IOrder.enuOrderType) As Boolean
        Return (nOrderType = IOrder.enuOrderType.NSEOrderTypeLimitTTO OrElse _
                nOrderType = IOrder.enuOrderType.NSEOrderTypeMarketTTO OrElse _
                nOrderType = IOrder.enuOrderType.NSEOrderTypeStopTTO OrElse _
                nOrderType = IOrder.enuOrderType.NSEOrderTypeReserveTTO OrElse _
                nOrderType = IOrder.enuOrderType.NSEOrderTypeTTO)
    End Function

    ''' <summary>
    ''' Only three stop types are listed. StopLimit is shared with IsLimitOrder, and TrailingStop is
    ''' not included here; the level code reaches it only through IsTrailingOrder.
    ''' </summary>
    Public Shared Function IsStopOrder(ByVal nOrderType As IOrder.enuOrderType) As Boolean
        Return (nOrderType = IOrder.enuOrderType.NSEOrderTypeStopLimit OrElse _
                nOrderType = IOrder.enuOrderType.NSEOrderTypeStopMarket OrElse _
                nOrderType = IOrder.enuOrderType.NSEOrderTypeStopTTO)
    End Function

    ''' <summary>
    ''' DiscReserve counts as both discretionary and reserve, and both results feed IsLimitOrder, so
    ''' it is a limit order either way.
    ''' </summary>
    Public Shared Function IsDiscretionaryOrder(ByVal nOrderType As IOrder.enuOrderType) As Boolean
        Return (nOrderType = IOrder.enuOrderType.NSEOrderTypeDiscretionary OrElse _
                nOrderType = IOrder.enuOrderType.NSEOrderTypeDiscReserve)
    End Function

    ''' <summary>
    ''' These are the reserve types that IsLimitOrder accepts. ReservePEG is not in the list, so
    ''' none of these helpers treat it as a limit or reserve order.
    ''' </summary>
    Public Shared Function IsReserveOrder(ByVal nOrderType As IOrder.enuOrderType) As Boolean
        Return (nOrderType = IOrder.enuOrderType.NSEOrderTypeReserve OrElse _
                nOrderType = IOrder.enuOrderType.NSEOrderTypeDiscReserve OrElse _
                nOrderType = IOrder.enuOrderType.NSEOrderTypeReserveTTO)
    End Function

    ''' <summary>
    ''' Only TrailingStop qualifies. SetOrderLevel stores its level as a StopOffset, and
    ''' GetOrderLevels converts it into a trail distance instead of a stop price.
    ''' </summary>
    Public Shared Function IsTrailingOrder(ByVal nOrderType As IOrder.enuOrderType) As Boolean
        Return (nOrderType = IOrder.enuOrderType.NSEOrderTypeTrailingStop)
    End Function

    ''' <summary>
    ''' Only plain Limit and Market orders answer True. Every variant of those two, such as
    ''' LimitOnOpen or MarketTTO, answers False.
    ''' </summary>
    Public Shared Function SupportsTimeTrigger(ByVal nOrderType As IOrder.enuOrderType) As Boolean
        Return (nOrderType = IOrder.enuOrderType.NSEOrderTypeLimit OrElse _
                nOrderType = IOrder.enuOrderType.NSEOrderTypeMarket)
    End Function

    ''' <summary>
    ''' Gate for ReplaceOrder: only these five types ever have a price difference computed, and each
    ''' has its own branch in ReplaceOrder's Select Case. A type added here without a matching
    ''' branch keeps a difference of 0, so ReplaceOrder would always return False for it.
    ''' </summary>
    Public Shared Function IsAdjustable(ByVal nOrderType As IOrder.enuOrderType) As Boolean
        Return (nOrderType = IOrder.enuOrderType.NSEOrderTypeLimit OrElse _
                nOrderType = IOrder.enuOrderType.NSEOrderTypeLimitOnOpen OrElse _
                nOrderType = IOrder.enuOrderType.NSEOrderTypeStopMarket OrElse _
                nOrderType = IOrder.enuOrderType.NSEOrderTypeTrailingStop OrElse _
                nOrderType = IOrder.enuOrderType.NSEOrderTypeStopLimit)
    End Function

    ''' <summary>
    ''' Only Limit and StopMarket may carry a virtual dependent level. The check looks at the order
    ''' type alone, while IsVirtualDependent and HasVirtualDependent look at the offset units of
    ''' actual orders.
    ''' </summary>
    Public Shared Function IsVirtualDependentAllowed(ByVal nOrderType As IOrder.enuOrderType) As Boolean
        Return (nOrderType = IOrder.enuOrderType.NSEOrderTypeLimit OrElse _
                nOrderType = IOrder.enuOrderType.NSEOrderTypeStopMarket)
    End Function

    ''' <summary>
    ''' Only logical conditions are scanned; any other condition type returns False without reading
    ''' its orders. The scan returns True at the first order whose relevant unit is Virtual: the
    ''' stop unit for stop types and the limit unit for limit types. A StopLimit is checked on both
    ''' units because it passes both predicates.
    ''' </summary>
    Public Shared Function HasVirtualDependent(ByVal oCondition As ITradeCondition) As Boolean
        If oCondition.ConditionType = ITradeCondition.enuConditionType.NSEConditionLogical Then
            For Each oTPOrder As ITradePlanOrder In oCondition.Orders()
                ' The stop test runs first, but either line can end the loop. An order that is
                ' neither stop nor limit, such as a market or trailing order, never makes the
                ' result True.
                If IsStopOrder(oTPOrder.OrderType) AndAlso oTPOrder.StopOffsetUnit = IOrder.enuOffsetUnit.NSEOffsetVirtual Then Return True
                If IsLimitOrder(oTPOrder.OrderType) AndAlso oTPOrder.LimitOffsetUnit = IOrder.enuOffsetUnit.NSEOffsetVirtual Then Return True
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' Same scan, limited to orders whose LegID equals nLegID, with bStopLoss choosing which side
    ''' counts. True looks only at stop-type orders' stop units, and False only at limit-type
    ''' orders' limit units. Example: a StopLimit in leg 2 with a virtual limit unit and a points
    ''' stop unit gives True for (2, False) and False for (2, True).
    ''' </summary>
    Public Shared Function HasVirtualDependent(ByVal oCondition As ITradeCondition, ByVal nLegID As Integer, ByVal bStopLoss As Boolean) As Boolean
        Dim oTPOrder As ITradePlanOrder
        If oCondition.ConditionType = ITradeCondition.enuConditionType.NSEConditionLogical Then
            For Each oTPOrder In oCondition.Orders()
                If oTPOrder.LegID = nLegID Then
                    If IsStopOrder(oTPOrder.OrderType) AndAlso oTPOrder.StopOffsetUnit = IOrder.enuOffsetUnit.NSEOffsetVirtual AndAlso bStopLoss = True Then Return True
                    If IsLimitOrder(oTPOrder.OrderType) AndAlso oTPOrder.LimitOffsetUnit = IOrder.enuOffsetUnit.NSEOffsetVirtual AndAlso bStopLoss = False Then Return True
                End If
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' Stop types are tested first, so a StopLimit is judged only by its stop unit even though it
    ''' is also a limit order. Types that are neither stop nor limit leave bReturn at its default
    ''' False.
    ''' </summary>
    Public Shared Function IsVirtualDependent(ByVal oTPOrder As ITradePlanOrder) As Boolean
        Dim bReturn As Boolean
        If IsStopOrder(oTPOrder.OrderType) Then
            bReturn = (oTPOrder.StopOffsetUnit = IOrder.enuOffsetUnit.NSEOffsetVirtual)
        ElseIf IsLimitOrder(oTPOrder.OrderType) Then
            bReturn = (oTPOrder.LimitOffsetUnit = IOrder.enuOffsetUnit.NSEOffsetVirtual)
        End If
        Return bReturn
    End Function

    ''' <summary>
    ''' Fixed labels that are not passed through modLocalize, unlike the action and type strings.
    ''' SPREADA and SPREADB gain a space ("SPREAD A"), and any unmapped class yields UNK rather than
    ''' an empty string.
    ''' </summary>
    Public Shared Function OrderClassToString(ByVal nOrderClass As IOrder.enuOrderClass) As String
        Select Case nOrderClass
            Case IOrder.enuOrderClass.SYM
                Return "SYM"
            Case IOrder.enuOrderClass.CALL
                Return "CALL"
            Case IOrder.enuOrderClass.PUT
                Return "PUT"
            Case IOrder.enuOrderClass.SPREAD
                Return "SPREAD"
            Case IOrder.enuOrderClass.SPREADA
                Return "SPREAD A"
            Case IOrder.enuOrderClass.SPREADB
                Return "SPREAD B"
            Case Else
                Return "UNK"
        End Select
    End Function

    ''' <summary>
    ''' Display text for an action, run through modLocalize.TL. NSEOrderNone maps to a dash, and any
    ''' value outside the five listed returns an empty string without calling TL.
    ''' </summary>
    Public Shared Function OrderActionToString(ByVal nOrderAction As IOrder.enuOrderAction) As String
        Select Case nOrderAction
            Case IOrder.enuOrderAction.NSEOrderBuy
                Return modLocalize.TL("Buy")
            Case IOrder.enuOrderAction.NSEOrderCover
                Return modLocalize.TL("Cover")
            Case IOrder.enuOrderAction.NSEOrderSell
                Return modLocalize.TL("Sell")
            Case IOrder.enuOrderAction.NSEOrderShort
                Return modLocalize.TL("Short")
            Case IOrder.enuOrderAction.NSEOrderNone
                Return modLocalize.TL("-")
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Long display name for each order type, run through modLocalize.TL. A type without a Case
    ''' returns an empty string, so a new enum value needs an entry here and in OrderAbbreviation to
    ''' show up in either.
    ''' </summary>
    Public Shared Function OrderTypeToString(ByVal nOrderType As IOrder.enuOrderType) As String
        Select Case nOrderType
            Case IOrder.enuOrderType.NSEOrderTypeAllOrNothing
                Return modLocalize.TL("All or Nothing")
            Case IOrder.enuOrderType.NSEOrderTypeBarOnOpen
                Return modLocalize.TL("Bar on Open")
            Case IOrder.enuOrderType.NSEOrderTypeConditionalLimit
                Return modLocalize.TL("Conditional Limit")
            Case IOrder.enuOrderType.NSEOrderTypeConditionalMarket
                Return modLocalize.TL("Conditional Market")
            Case IOrder.enuOrderType.NSEOrderTypeDiscretionary
                Return modLocalize.TL("Descretionary")
            Case IOrder.enuOrderType.NSEOrderTypeHidden
                Return modLocalize.TL("Hidden")
            Case IOrder.enuOrderType.NSEOrderTypeLimit
                Return modLocalize.TL("Limit")
            Case IOrder.enuOrderType.NSEOrderTypeLimitOnClose
                Return modLocalize.TL("Limit on Close")
            Case IOrder.enuOrderType.NSEOrderTypeLimitOnOpen
                Return modLocalize.TL("Limit on Open")
            Case IOrder.enuOrderType.NSEOrderTypeLimitTrail
                Return modLocalize.TL("Limit Trail")
            Case IOrder.enuOrderType.NSEOrderTypeLimitTTO
                Return modLocalize.TL("Limit TTO")
            Case IOrder.enuOrderType.NSEOrderTypeMarket
                Return modLocalize.TL("Market")
            Case IOrder.enuOrderType.NSEOrderTypeMarketOnClose
                Return modLocalize.TL("Market on Close")
            Case IOrder.enuOrderType.NSEOrderTypeMarketOnOpen
                Return modLocalize.TL("Market on Open")
            Case IOrder.enuOrderType.NSEOrderTypeMarketTrail
                Return modLocalize.TL("Market Trail")
            Case IOrder.enuOrderType.NSEOrderTypeMarketTTO
                Return modLocalize.TL("Market TTO")
            Case IOrder.enuOrderType.NSEOrderTypeNone
                Return modLocalize.TL("No Order")
            Case IOrder.enuOrderType.NSEOrderTypeNormal
                Return modLocalize.TL("Normal")
            Case IOrder.enuOrderType.NSEOrderTypeNOW
                Return modLocalize.TL("NOW")
            Case IOrder.enuOrderType.NSEOrderTypePartial
                Return modLocalize.TL("Partial")
            Case IOrder.enuOrderType.NSEOrderTypePNP
                Return modLocalize.TL("PNP")
            Case IOrder.enuOrderType.NSEOrderTypeReserve
                Return modLocalize.TL("Reserve")
            Case IOrder.enuOrderType.NSEOrderTypeDiscReserve
                Return modLocalize.TL("Disc. Reserve")
            Case IOrder.enuOrderType.NSEOrderTypeReservePEG
                Return modLocalize.TL("Reserve PEG")
            Case IOrder.enuOrderType.NSEOrderTypeReserveTTO
                Return modLocalize.TL("Reserve TTO")
            Case IOrder.enuOrderType.NSEOrderTypeStopLimit
                Return modLocalize.TL("Stop Limit")
            Case IOrder.enuOrderType.NSEOrderTypeStopMarket
                Return modLocalize.TL("Stop Market")
            Case IOrder.enuOrderType.NSEOrderTypeStopTrailing
                Return modLocalize.TL("Stop Trailing")
            Case IOrder.enuOrderType.NSEOrderTypeStopTTO
                Return modLocalize.TL("Stop TTO")
            Case IOrder.enuOrderType.NSEOrderTypeThru
                Return modLocalize.TL("Thru")
            Case IOrder.enuOrderType.NSEOrderTypeTrailingStop
                Return modLocalize.TL("Trailing Stop")
            Case IOrder.enuOrderType.NSEOrderTypeTTO
                Return modLocalize.TL("TTO")
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Time-in-force display text run through modLocalize.TL; values without a Case give an empty
    ''' string.
    ''' </summary>
    Public Shared Function OrderTIFToString(ByVal nOrderTIF As IOrder.enuTimeInForce) As String
        Select Case nOrderTIF
            Case IOrder.enuTimeInForce.NSEOrderTimeInForceDay
                Return modLocalize.TL("Day")
            Case IOrder.enuTimeInForce.NSEOrderTimeInForceDayNB
                Return modLocalize.TL("Day NB")
            Case IOrder.enuTimeInForce.NSEOrderTimeInForceDayPlus
                Return modLocalize.TL("Day+")
            Case IOrder.enuTimeInForce.NSEOrderTimeInForceGTC
                Return modLocalize.TL("GTC")
            Case IOrder.enuTimeInForce.NSEOrderTimeInForceIOC
                Return modLocalize.TL("IOC")
            Case IOrder.enuTimeInForce.NSEOrderTimeInForceOPG
                Return modLocalize.TL("OPG")
            Case IOrder.enuTimeInForce.NSEOrderTimeInForceNone
                Return modLocalize.TL("None")
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Two-letter code for each order type, kept parallel to OrderTypeToString and also run through
    ''' modLocalize.TL. NSEOrderTypeNone goes through TL like the others, while unlisted types
    ''' return an empty string directly.
    ''' </summary>
    Public Shared Function OrderAbbreviation(ByVal nOrderType As IOrder.enuOrderType) As String
        Select Case nOrderType
            Case IOrder.enuOrderType.NSEOrderTypeAllOrNothing
                Return modLocalize.TL("AN")
            Case IOrder.enuOrderType.NSEOrderTypeBarOnOpen
                Return modLocalize.TL("BO")
            Case IOrder.enuOrderType.NSEOrderTypeConditionalLimit
                Return modLocalize.TL("CL")
            Case IOrder.enuOrderType.NSEOrderTypeConditionalMarket
                Return modLocalize.TL("CM")
            Case IOrder.enuOrderType.NSEOrderTypeDiscretionary
                Return modLocalize.TL("DS")
            Case IOrder.enuOrderType.NSEOrderTypeHidden
                Return modLocalize.TL("HD")
            Case IOrder.enuOrderType.NSEOrderTypeLimit
                Return modLocalize.TL("LI")
            Case IOrder.enuOrderType.NSEOrderTypeLimitOnClose
                Return modLocalize.TL("LC")
            Case IOrder.enuOrderType.NSEOrderTypeLimitOnOpen
                Return modLocalize.TL("LO")
            Case IOrder.enuOrderType.NSEOrderTypeLimitTrail
                Return modLocalize.TL("LR")
            Case IOrder.enuOrderType.NSEOrderTypeLimitTTO
                Return modLocalize.TL("LT")
            Case IOrder.enuOrderType.NSEOrderTypeMarket
                Return modLocalize.TL("MA")
            Case IOrder.enuOrderType.NSEOrderTypeMarketOnClose
                Return modLocalize.TL("MC")
            Case IOrder.enuOrderType.NSEOrderTypeMarketOnOpen
                Return modLocalize.TL("MO")
            Case IOrder.enuOrderType.NSEOrderTypeMarketTrail
                Return modLocalize.TL("MR")
            Case IOrder.enuOrderType.NSEOrderTypeMarketTTO
                Return modLocalize.TL("MT")
            Case IOrder.enuOrderType.NSEOrderTypeNormal
                Return modLocalize.TL("NM")
            Case IOrder.enuOrderType.NSEOrderTypeNOW
                Return modLocalize.TL("NW")
            Case IOrder.enuOrderType.NSEOrderTypePartial
                Return modLocalize.TL("PT")
            Case IOrder.enuOrderType.NSEOrderTypePNP
                Return modLocalize.TL("PN")
            Case IOrder.enuOrderType.NSEOrderTypeReserve
                Return modLocalize.TL("RV")
            Case IOrder.enuOrderType.NSEOrderTypeDiscReserve
                Return modLocalize.TL("RD")
            Case IOrder.enuOrderType.NSEOrderTypeReservePEG
                Return modLocalize.TL("RP")
            Case IOrder.enuOrderType.NSEOrderTypeReserveTTO
                Return modLocalize.TL("RT")
            Case IOrder.enuOrderType.NSEOrderTypeStopLimit
                Return modLocalize.TL("SL")
            Case IOrder.enuOrderType.NSEOrderTypeStopMarket
                Return modLocalize.TL("SM")
            Case IOrder.enuOrderType.NSEOrderTypeStopTrailing
                Return modLocalize.TL("SR")
            Case IOrder.enuOrderType.NSEOrderTypeStopTTO
                Return modLocalize.TL("ST")
            Case IOrder.enuOrderType.NSEOrderTypeThru
                Return modLocalize.TL("TH")
            Case IOrder.enuOrderType.NSEOrderTypeTrailingStop
                Return modLocalize.TL("TS")
            Case IOrder.enuOrderType.NSEOrderTypeTTO
                Return modLocalize.TL("TT")
            Case IOrder.enuOrderType.NSEOrderTypeNone
                Return modLocalize.TL("")
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Event names are returned as fixed English text, not through modLocalize, so they read the
    ''' same in every language. Unmapped events give an empty string.
    ''' </summary>
    Public Shared Function OrderEventToString(ByVal nOrderEvent As IOrder.enuOrderEvent) As String
        Select Case nOrderEvent
            Case IOrder.enuOrderEvent.NSEOrderEventAcknowledged
                Return "Acknowledged"
            Case IOrder.enuOrderEvent.NSEOrderEventCanceled
                Return "Canceled"
            Case IOrder.enuOrderEvent.NSEOrderEventCancelRejected
                Return "Cancel Rejected"
            Case IOrder.enuOrderEvent.NSEOrderEventEnter
                Return "Enter"
            Case IOrder.enuOrderEvent.NSEOrderEventExecuted
                Return "Executed"
            Case IOrder.enuOrderEvent.NSEOrderEventExecuting
                Return "Executing"
            Case IOrder.enuOrderEvent.NSEOrderEventLive
                Return "Live"
            Case IOrder.enuOrderEvent.NSEOrderEventNotSubmitted
                Return "Not Submitted"
            Case IOrder.enuOrderEvent.NSEOrderEventPendingCancel
                Return "Pending Cancel"
            Case IOrder.enuOrderEvent.NSEOrderEventPriceUpdate
                Return "Price Update"
            Case IOrder.enuOrderEvent.NSEOrderEventRejected
                Return "Rejected"
            Case IOrder.enuOrderEvent.NSEOrderEventRemoved
                Return "Removed"
            Case IOrder.enuOrderEvent.NSEOrderEventReplacePlaced
                Return "Replace Placed"
            Case IOrder.enuOrderEvent.NSEOrderEventReplaceRejected
                Return "Replace Rejected"
            Case IOrder.enuOrderEvent.NSEOrderEventStopped
                Return "Stopped"
            Case IOrder.enuOrderEvent.NSEOrderEventSubmitted
                Return "Submitted"
            Case IOrder.enuOrderEvent.NSEOrderEventExpired
                Return "Expired"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Labels for every direction the offset functions handle, BidAskSpread and the fair-value pair
    ''' included. The prior-bar directions read as "... Prior Bar" rather than following the enum's
    ''' word order.
    ''' </summary>
    Public Shared Function OffsetDirectionToString(ByVal nDirection As IOrder.enuOffsetDirection) As String
        Select Case nDirection
            Case IOrder.enuOffsetDirection.NSEOffsetAboveLast
                Return modLocalize.TL("Above Last")
            Case IOrder.enuOffsetDirection.NSEOffsetAboveHigh
                Return modLocalize.TL("Above High")
            Case IOrder.enuOffsetDirection.NSEOffsetBelowLast
                Return modLocalize.TL("Below Last")
            Case IOrder.enuOffsetDirection.NSEOffsetBelowLow
                Return modLocalize.TL("Below Low")
            Case IOrder.enuOffsetDirection.NSEOffsetAbovePriorFill
                Return modLocalize.TL("Above Prior Fill")
            Case IOrder.enuOffsetDirection.NSEOffsetBelowPriorFill
                Return modLocalize.TL("Below Prior Fill")
            Case IOrder.enuOffsetDirection.NSEOffsetAbovePriorClose
                Return modLocalize.TL("Above Close Prior Bar")
            Case IOrder.enuOffsetDirection.NSEOffsetAbovePriorHigh
                Return modLocalize.TL("Above High Prior Bar")
            Case IOrder.enuOffsetDirection.NSEOffsetBelowPriorClose
                Return modLocalize.TL("Below Close Prior Bar")
            Case IOrder.enuOffsetDirection.NSEOffsetBelowPriorLow
                Return modLocalize.TL("Below Low Prior Bar")
            Case IOrder.enuOffsetDirection.NSEOffsetBelowOpen
                Return modLocalize.TL("Below Open")
            Case IOrder.enuOffsetDirection.NSEOffsetAboveOpen
                Return modLocalize.TL("Above Open")
            Case IOrder.enuOffsetDirection.NSEOffsetBidAskSpread
                Return modLocalize.TL("Bid-Ask Spread")
            Case IOrder.enuOffsetDirection.NSEOffsetAboveFairValue
                Return modLocalize.TL("Above Fair Value")
            Case IOrder.enuOffsetDirection.NSEOffsetBelowFairValue
                Return modLocalize.TL("Below Fair Value")
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Unit labels. uATR is listed, but among the level functions only GetPriceFromOffsetMultileg
    ''' turns that unit into a price.
    ''' </summary>
    Public Shared Function OffsetUnitToString(ByVal nUnit As IOrder.enuOffsetUnit) As String
        Select Case nUnit
            Case IOrder.enuOffsetUnit.NSEOffsetActualValue
                Return modLocalize.TL("Actual Value")
            Case IOrder.enuOffsetUnit.NSEOffsetATRs
                Return modLocalize.TL("ATRs")
            Case IOrder.enuOffsetUnit.NSEOffsetPct
                Return modLocalize.TL("Percent")
            Case IOrder.enuOffsetUnit.NSEOffsetPoints
                Return modLocalize.TL("Points")
            Case IOrder.enuOffsetUnit.NSEOffsetPIPs
                Return modLocalize.TL("PIPs")
            Case IOrder.enuOffsetUnit.NSEOffsetVirtual
                Return modLocalize.TL("Virtual Level")
            Case IOrder.enuOffsetUnit.NSEOffsetuATR
                Return modLocalize.TL("uATRs")
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Constant default quantity of 100, exposed as a Single.
    ''' </summary>
    Public Shared ReadOnly Property DefaultQuantity() As Single
        Get
            Return 100
        End Get
    End Property

    ''' <summary>
    ''' Fallback ATR look-back of 14. SetOrderLevel and GetOrderLevels write it back into an order
    ''' whose ATRPeriods is zero or negative. The GetPriceFromOffset overloads apply it only to
    ''' their local parameter.
    ''' </summary>
    Public Shared ReadOnly Property DefaultATRPeriods() As Integer
        Get
            Return 14
        End Get
    End Property

    ''' <summary>
    ''' Constant default of 100 for a percent-based quantity.
    ''' </summary>
    Public Shared ReadOnly Property DefaultQuantityPercent() As Single
        Get
            Return 100
        End Get
    End Property

    ''' <summary>
    ''' Route name that GetBaseOrderSupport uses both as the only entry in its route list and as the
    ''' support object's DefaultRoute.
    ''' </summary>
    Public Shared ReadOnly Property DefaultRoute() As String
        Get
            Return "Default"
        End Get
    End Property

    ''' <summary>
    ''' Decides whether a working order's price has moved far enough to justify a replace. It
    ''' returns False when a replace is already placed, or the order is unsubmitted, filled, missing
    ''' its number or token, or not adjustable. Otherwise it compares the submitted price with the
    ''' newly computed price in oOrderDetails. It answers True only when the tick-rounded absolute
    ''' difference is at least one tick.
    ''' </summary>
    Public Shared Function ReplaceOrder(ByVal oTradePlanOrder As ITradePlanOrder, _
                                        ByVal oOrderDetails As CTypePlaceOrderDetails, _
                                        ByVal dTickSize As Double, _
                                        ByVal dCurrentClose As Double) As Boolean
        Dim dDifference As Double

        ' A replace that has already been placed is never stacked with another one.
        If oTradePlanOrder.OrderEvent = IOrder.enuOrderEvent.NSEOrderEventReplacePlaced Then
            Return False
        ElseIf oTradePlanOrder.OrderSubmitted = False Or oTradePlanOrder.OrderFilled = True Then
            Return False
        ElseIf oTradePlanOrder.OrderNumber = "" Or oTradePlanOrder.OrderToken = "" Then
            Return False
        ElseIf IsAdjustable(oTradePlanOrder.OrderType) = False Then
            Return False
        Else
            ' A non-positive tick size is replaced by 0.01. That gives both RoundPrice and the
            ' one-tick threshold at the end a positive step to work with.
            If dTickSize <= 0 Then dTickSize = 0.01
            ' Each adjustable type compares the submitted price with the matching field in the new
            ' details. StopMarket uses the stop price, and Limit and LimitOnOpen use the limit
            ' price.
            Select Case oTradePlanOrder.OrderType
                Case IOrder.enuOrderType.NSEOrderTypeStopMarket
                    dDifference = RoundPrice(System.Math.Abs(oTradePlanOrder.SubmittedPrice - oOrderDetails.dStopPrice), dTickSize)
                Case IOrder.enuOrderType.NSEOrderTypeLimit
                    dDifference = RoundPrice(System.Math.Abs(oTradePlanOrder.SubmittedPrice - oOrderDetails.dLimitPrice), dTickSize)
                Case IOrder.enuOrderType.NSEOrderTypeLimitOnOpen
                    dDifference = RoundPrice(System.Math.Abs(oTradePlanOrder.SubmittedPrice - oOrderDetails.dLimitPrice), dTickSize)
                ' For a StopLimit the limit side is compared first. Only when it moved by less
                ' than a tick is the stop side (SubmittedStopPrice against dStopPrice) used
                ' instead, so a one-tick change in either price is enough.
                Case IOrder.enuOrderType.NSEOrderTypeStopLimit
                    dDifference = RoundPrice(System.Math.Abs(oTradePlanOrder.SubmittedPrice - oOrderDetails.dLimitPrice), dTickSize)
                    If CompareDoubles(dDifference, dTickSize, 0.00001) < 0 Then dDifference = RoundPrice(System.Math.Abs(oTradePlanOrder.SubmittedStopPrice - oOrderDetails.dStopPrice), dTickSize)
                ' Trailing stops compare SubmittedStopPrice with dTrailOffset, the distance
                ' GetOrderLevels stores for TrailingStop orders.
                Case IOrder.enuOrderType.NSEOrderTypeTrailingStop
                    dDifference = RoundPrice(System.Math.Abs(oTradePlanOrder.SubmittedStopPrice - oOrderDetails.dTrailOffset), dTickSize)
            End Select
            ' Example: tick 0.05, submitted limit 10.00 and new limit 10.10 give a difference of
            ' 0.10, which is at least one tick, so the result is True. A new limit of 10.00 gives
            ' 0 and False.
            Return (CompareDoubles(dDifference, dTickSize, 0.00001) >= 0)
        End If
    End Function

    ''' <summary>
    ''' Calculates the level for the specified order if the specified condition pertains
    ''' based on the order and condition
    ''' </summary>
    ''' <param name="oTPOrder">The order in question</param>
    ''' <param name="oDP">The applicable data (to be used for calculation)</param>
    ''' <param name="dRecentOrderLevel">the current level of the order (applies if a virtual level is one of the legs of the order</param>
    ''' <param name="nRec">The rec to be used for the calculation</param>
    ''' <param name="dLevel">The level to use for the conversion as a basis</param>
    ''' <param name="bRoundToTick">If true, then the final price value (for stop and/or limit) will be rounded to the nearest tick</param>
    ''' <param name="bStopPrice">if true, then convert a price to a stop level</param>
    ''' <remarks></remarks>
    Public Shared Sub SetOrderLevel(ByVal oTPOrder As ITradePlanOrder, _
                                    ByVal oDP As CNSDPBase, _
                                    ByVal dRecentOrderLevel As Double, _
                                    ByVal nRec As Integer, _
                                    ByVal dLevel As Double, _
                                    ByVal bRoundToTick As Boolean, _
                                    ByVal bStopPrice As Boolean, _
                                    ByVal oContract As IOptionContract)
        ' Turns an absolute level (dLevel) into the order's stored stop or limit offset. It calls
        ' CalculateOffset with the order's own direction, unit and ATR periods, and writes the
        ' result back onto the order object.
        Dim bLong As Boolean

        ' Without an order there is nothing to update. With no records there is no bar to measure
        ' from, so the method leaves without changes.
        If oTPOrder Is Nothing Then Exit Sub
        If oDP Is Nothing OrElse oDP.NumRec <= 0 Then Exit Sub
        ' A negative record index means the latest bar; with 250 records, nRec -1 becomes 249.
        If nRec < 0 Then nRec = oDP.NumRec - 1

        With oTPOrder
            ' Buy and Cover are treated as the long side. Within CalculateOffset only the
            ' fair-value directions use this flag, to ask for the fair value of the matching side.
            bLong = (.OrderAction = IOrder.enuOrderAction.NSEOrderBuy OrElse .OrderAction = IOrder.enuOrderAction.NSEOrderCover)

            'set the ATR periods
            If .ATRPeriods <= 0 Then .ATRPeriods = DefaultATRPeriods

            ' Select Case True takes the first matching branch, so StopLimit must stay first. It
            ' also passes IsLimitOrder and IsStopOrder, and only here does bStopPrice choose which
            ' of its two offsets gets written. Types that match no branch, such as plain market
            ' orders, are left unchanged.
            Select Case True
                Case (.OrderType = IOrder.enuOrderType.NSEOrderTypeStopLimit)
                    If bStopPrice = True Then
                        ' The stop side of a StopLimit uses the stop direction and unit; the other
                        ' offset on the order is not touched.
                        .StopOffset = CalculateOffset(oDP, nRec, .StopOffsetDirection, .StopOffsetUnit, .ATRPeriods, dRecentOrderLevel, dLevel, oDP.TickSize, bRoundToTick, oContract, bLong)
                    Else
                        .LimitOffset = CalculateOffset(oDP, nRec, .LimitOffsetDirection, .LimitOffsetUnit, .ATRPeriods, dRecentOrderLevel, dLevel, oDP.TickSize, bRoundToTick, oContract, bLong)
                    End If
                ' Limit-family types, discretionary and reserve included, store the result in
                ' LimitOffset.
                Case (IsLimitOrder(.OrderType))
                    .LimitOffset = CalculateOffset(oDP, nRec, .LimitOffsetDirection, .LimitOffsetUnit, .ATRPeriods, dRecentOrderLevel, dLevel, oDP.TickSize, bRoundToTick, oContract, bLong)
                Case (IsStopOrder(.OrderType))
                    .StopOffset = CalculateOffset(oDP, nRec, .StopOffsetDirection, .StopOffsetUnit, .ATRPeriods, dRecentOrderLevel, dLevel, oDP.TickSize, bRoundToTick, oContract, bLong)
                ' TrailingStop stores its level as a StopOffset. GetOrderLevels later turns it
                ' back into a stop-loss price and then a trail distance from the close.
                Case (IsTrailingOrder(.OrderType))
                    .StopOffset = CalculateOffset(oDP, nRec, .StopOffsetDirection, .StopOffsetUnit, .ATRPeriods, dRecentOrderLevel, dLevel, oDP.TickSize, bRoundToTick, oContract, bLong)
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Inverse of GetPriceFromOffset. It picks a basis price from the direction, then expresses
    ''' dLevel as a signed distance from that basis in the requested unit. Actual and Virtual units
    ''' return the level itself, and directions with no Case, such as BidAskSpread, leave the basis
    ''' at 0.
    ''' </summary>
    Public Shared Function CalculateOffset(ByVal oDP As CNSDPBase, _
                                           ByVal nRec As Integer, _
                                           ByVal nDirection As IOrder.enuOffsetDirection, _
                                           ByVal nUnit As IOrder.enuOffsetUnit, _
                                           ByVal nATRPeriods As Integer, _
                                           ByVal dEntry As Double, _
                                           ByVal dLevel As Double, _
                                           ByVal dTickSize As Double, _
                                           ByVal bRoundToTick As Boolean, _
                                           ByVal oContract As IOptionContract, _
                                           ByVal bLong As Boolean) As Double
        Dim dBasis As Double
        Dim dOffset As Double

        ' The current-bar directions read record nRec, while the prior-bar directions read nRec -
        ' 1, so they need nRec of at least 1. Prior-fill directions use dEntry, the caller's
        ' recent order level, instead of bar data.
        Select Case nDirection
            Case IOrder.enuOffsetDirection.NSEOffsetAboveLast
                dBasis = oDP.Close(nRec)
            Case IOrder.enuOffsetDirection.NSEOffsetAboveHigh
                dBasis = oDP.High(nRec)
            Case IOrder.enuOffsetDirection.NSEOffsetBelowLast
                dBasis = oDP.Close(nRec)
            Case IOrder.enuOffsetDirection.NSEOffsetBelowLow
                dBasis = oDP.Low(nRec)
            Case IOrder.enuOffsetDirection.NSEOffsetAbovePriorFill
                dBasis = dEntry
            Case IOrder.enuOffsetDirection.NSEOffsetBelowPriorFill
                dBasis = dEntry
            Case IOrder.enuOffsetDirection.NSEOffsetAbovePriorClose
                dBasis = oDP.Close(nRec - 1)
            Case IOrder.enuOffsetDirection.NSEOffsetBelowPriorClose
                dBasis = oDP.Close(nRec - 1)
            Case IOrder.enuOffsetDirection.NSEOffsetAbovePriorHigh
                dBasis = oDP.High(nRec - 1)
            Case IOrder.enuOffsetDirection.NSEOffsetBelowPriorLow
                dBasis = oDP.Low(nRec - 1)
            Case IOrder.enuOffsetDirection.NSEOffsetBelowOpen
                dBasis = oDP.Open(nRec)
            Case IOrder.enuOffsetDirection.NSEOffsetAboveOpen
                dBasis = oDP.Open(nRec)
            Case IOrder.enuOffsetDirection.NSEOffsetAboveFairValue
                ' Fair-value directions take the basis from the option data's fair value for the
                ' contract and side, through FairOptionValue.
                dBasis = FairOptionValue(oDP, bLong, oContract)
            Case IOrder.enuOffsetDirection.NSEOffsetBelowFairValue
                dBasis = FairOptionValue(oDP, bLong, oContract)
        End Select
        ' With rounding on, both the basis and the level are rounded with the tick size before the
        ' distance is taken, and the result is rounded again at the end.
        If bRoundToTick = True Then
            dBasis = RoundPrice(dBasis, dTickSize)
            dLevel = RoundPrice(dLevel, dTickSize)
        End If
        ' Each unit helper applies the direction's sign, so the offset is positive when the level
        ' lies on the named side of the basis. Example, points, AboveLast, close 50.00, level
        ' 52.50: the offset is 2.50.
        Select Case nUnit
            Case IOrder.enuOffsetUnit.NSEOffsetATRs
                ' ATR offsets divide by ATREx at nRec - 1, the same record GetPriceFromOffset
                ' multiplies by. Converting back with the same record therefore returns the level,
                ' apart from Single precision and tick rounding.
                dOffset = CalculateATROffset(nDirection, oDP.ATREx(nRec - 1, nATRPeriods), dLevel, dBasis)
            Case IOrder.enuOffsetUnit.NSEOffsetPct
                dOffset = CalculatePercentOffset(nDirection, dLevel, dBasis)
            Case IOrder.enuOffsetUnit.NSEOffsetPoints
                dOffset = CalculatePointsOffset(nDirection, dLevel, dBasis)
            Case IOrder.enuOffsetUnit.NSEOffsetPIPs
                ' Pip offsets divide by the pip size from the data's ProfitData.
                dOffset = CalculatePIPOffset(nDirection, oDP.ProfitData.Pip, dLevel, dBasis)
            ' Actual and Virtual pass the level through unchanged. uATR has no case here, so for
            ' that unit the result is 0.
            Case IOrder.enuOffsetUnit.NSEOffsetActualValue, IOrder.enuOffsetUnit.NSEOffsetVirtual
                'do nothing
                dOffset = dLevel
        End Select

        ' The final rounding applies to the offset in its own unit, so ATR, percent and pip
        ' offsets are rounded with the tick size as well.
        If bRoundToTick = True Then dOffset = RoundPrice(dOffset, dTickSize)

        Return dOffset
    End Function

    ''' <summary>
    ''' Signed distance in ATRs. Above directions use level minus basis and Below directions basis
    ''' minus level, so a level on the named side gives a positive number. Example: BelowLow, low
    ''' 40, level 38, ATR 0.5 gives 4. An ATR of 0 produces infinity or NaN from the Double division
    ''' rather than an error. Directions with no Case, such as BidAskSpread, return 0.
    ''' </summary>
    Public Shared Function CalculateATROffset(ByVal nDirection As IOrder.enuOffsetDirection, ByVal dATR As Single, ByVal dLevel As Double, ByVal dBasis As Double) As Double
        Dim dOffset As Double

        Select Case nDirection
            Case IOrder.enuOffsetDirection.NSEOffsetAboveLast
                dOffset = (dLevel - dBasis) / dATR
            Case IOrder.enuOffsetDirection.NSEOffsetAbovePriorClose
                dOffset = (dLevel - dBasis) / dATR
            Case IOrder.enuOffsetDirection.NSEOffsetAboveHigh
                dOffset = (dLevel - dBasis) / dATR
            Case IOrder.enuOffsetDirection.NSEOffsetAbovePriorHigh
                dOffset = (dLevel - dBasis) / dATR
            Case IOrder.enuOffsetDirection.NSEOffsetBelowLast
                dOffset = (dBasis - dLevel) / dATR
            Case IOrder.enuOffsetDirection.NSEOffsetBelowPriorClose
                dOffset = (dBasis - dLevel) / dATR
            Case IOrder.enuOffsetDirection.NSEOffsetBelowLow
                dOffset = (dBasis - dLevel) / dATR
            Case IOrder.enuOffsetDirection.NSEOffsetBelowPriorLow
                dOffset = (dBasis - dLevel) / dATR
            Case IOrder.enuOffsetDirection.NSEOffsetAbovePriorFill
                dOffset = (dLevel - dBasis) / dATR
            Case IOrder.enuOffsetDirection.NSEOffsetBelowPriorFill
                dOffset = (dBasis - dLevel) / dATR
            Case IOrder.enuOffsetDirection.NSEOffsetBelowOpen
                dOffset = (dBasis - dLevel) / dATR
            Case IOrder.enuOffsetDirection.NSEOffsetAboveOpen
                dOffset = (dLevel - dBasis) / dATR
            Case IOrder.enuOffsetDirection.NSEOffsetBelowFairValue
                dOffset = (dBasis - dLevel) / dATR
            Case IOrder.enuOffsetDirection.NSEOffsetAboveFairValue
                dOffset = (dLevel - dBasis) / dATR
        End Select

        Return dOffset
    End Function

    ''' <summary>
    ''' Same sign rule as the ATR version, expressed as a percent of the basis. Example:
    ''' AbovePriorClose, prior close 50, level 51 gives 2. A basis of 0, as from an unlisted
    ''' direction in CalculateOffset, produces infinity or NaN from the division.
    ''' </summary>
    Public Shared Function CalculatePercentOffset(ByVal nDirection As IOrder.enuOffsetDirection, ByVal dLevel As Double, ByVal dBasis As Double) As Double
        Dim dOffset As Double

        Select Case nDirection
            Case IOrder.enuOffsetDirection.NSEOffsetAboveLast
                dOffset = ((dLevel - dBasis) / dBasis) * 100
            Case IOrder.enuOffsetDirection.NSEOffsetAbovePriorClose
                dOffset = ((dLevel - dBasis) / dBasis) * 100
            Case IOrder.enuOffsetDirection.NSEOffsetAboveHigh
                dOffset = ((dLevel - dBasis) / dBasis) * 100
            Case IOrder.enuOffsetDirection.NSEOffsetAbovePriorHigh
                dOffset = ((dLevel - dBasis) / dBasis) * 100
            Case IOrder.enuOffsetDirection.NSEOffsetBelowLast
                dOffset = ((dBasis - dLevel) / dBasis) * 100
            Case IOrder.enuOffsetDirection.NSEOffsetBelowPriorClose
                dOffset = ((dBasis - dLevel) / dBasis) * 100
            Case IOrder.enuOffsetDirection.NSEOffsetBelowLow
                dOffset = ((dBasis - dLevel) / dBasis) * 100
            Case IOrder.enuOffsetDirection.NSEOffsetBelowPriorLow
                dOffset = ((dBasis - dLevel) / dBasis) * 100
            Case IOrder.enuOffsetDirection.NSEOffsetAbovePriorFill
                dOffset = ((dLevel - dBasis) / dBasis) * 100
            Case IOrder.enuOffsetDirection.NSEOffsetBelowPriorFill
                dOffset = ((dBasis - dLevel) / dBasis) * 100
            Case IOrder.enuOffsetDirection.NSEOffsetBelowOpen
                dOffset = ((dBasis - dLevel) / dBasis) * 100
            Case IOrder.enuOffsetDirection.NSEOffsetAboveOpen
                dOffset = ((dLevel - dBasis) / dBasis) * 100
            Case IOrder.enuOffsetDirection.NSEOffsetAboveFairValue
                dOffset = ((dLevel - dBasis) / dBasis) * 100
            Case IOrder.enuOffsetDirection.NSEOffsetBelowFairValue
                dOffset = ((dBasis - dLevel) / dBasis) * 100
        End Select

        Return dOffset
    End Function

    ''' <summary>
    ''' Plain signed price difference with the same sign rule. Example: BelowLast, close 50, level
    ''' 49.25 gives 0.75. BidAskSpread and any other unlisted direction return 0.
    ''' </summary>
    Public Shared Function CalculatePointsOffset(ByVal nDirection As IOrder.enuOffsetDirection, ByVal dLevel As Double, ByVal dBasis As Double) As Double
        Dim dOffset As Double

        Select Case nDirection
            Case IOrder.enuOffsetDirection.NSEOffsetAboveLast
                dOffset = dLevel - dBasis
            Case IOrder.enuOffsetDirection.NSEOffsetAbovePriorClose
                dOffset = dLevel - dBasis
            Case IOrder.enuOffsetDirection.NSEOffsetAboveHigh
                dOffset = dLevel - dBasis
            Case IOrder.enuOffsetDirection.NSEOffsetAbovePriorHigh
                dOffset = dLevel - dBasis
            Case IOrder.enuOffsetDirection.NSEOffsetBelowLast
                dOffset = dBasis - dLevel
            Case IOrder.enuOffsetDirection.NSEOffsetBelowPriorClose
                dOffset = dBasis - dLevel
            Case IOrder.enuOffsetDirection.NSEOffsetBelowLow
                dOffset = dBasis - dLevel
            Case IOrder.enuOffsetDirection.NSEOffsetBelowPriorLow
                dOffset = dBasis - dLevel
            Case IOrder.enuOffsetDirection.NSEOffsetAbovePriorFill
                dOffset = dLevel - dBasis
            Case IOrder.enuOffsetDirection.NSEOffsetBelowPriorFill
                dOffset = dBasis - dLevel
            Case IOrder.enuOffsetDirection.NSEOffsetBelowOpen
                dOffset = dBasis - dLevel
            Case IOrder.enuOffsetDirection.NSEOffsetAboveOpen
                dOffset = dLevel - dBasis
            Case IOrder.enuOffsetDirection.NSEOffsetAboveFairValue
                dOffset = dLevel - dBasis
            Case IOrder.enuOffsetDirection.NSEOffsetBelowFairValue
                dOffset = dBasis - dLevel
        End Select

        Return dOffset
    End Function

    ''' <summary>
    ''' Distance divided by the pip size. Example: BelowLast, close 1.2500, level 1.2450, pip 0.0001
    ''' gives 50. A pip of 0 gives infinity or NaN.
    ''' </summary>
    Public Shared Function CalculatePIPOffset(ByVal nDirection As IOrder.enuOffsetDirection, ByVal dPIP As Double, ByVal dLevel As Double, ByVal dBasis As Double) As Double
        Dim dOffset As Double

        Select Case nDirection
            Case IOrder.enuOffsetDirection.NSEOffsetAboveLast
                dOffset = (dLevel - dBasis) / dPIP
            Case IOrder.enuOffsetDirection.NSEOffsetAbovePriorClose
                dOffset = (dLevel - dBasis) / dPIP
            Case IOrder.enuOffsetDirection.NSEOffsetAboveHigh
                dOffset = (dLevel - dBasis) / dPIP
            Case IOrder.enuOffsetDirection.NSEOffsetAbovePriorHigh
                dOffset = (dLevel - dBasis) / dPIP
            Case IOrder.enuOffsetDirection.NSEOffsetBelowLast
                dOffset = (dBasis - dLevel) / dPIP
            Case IOrder.enuOffsetDirection.NSEOffsetBelowPriorClose
                dOffset = (dBasis - dLevel) / dPIP
            Case IOrder.enuOffsetDirection.NSEOffsetBelowLow
                dOffset = (dBasis - dLevel) / dPIP
            Case IOrder.enuOffsetDirection.NSEOffsetBelowPriorLow
                dOffset = (dBasis - dLevel) / dPIP
            Case IOrder.enuOffsetDirection.NSEOffsetAbovePriorFill
                dOffset = (dLevel - dBasis) / dPIP
            Case IOrder.enuOffsetDirection.NSEOffsetBelowPriorFill
                dOffset = (dBasis - dLevel) / dPIP
            Case IOrder.enuOffsetDirection.NSEOffsetBelowOpen
                dOffset = (dBasis - dLevel) / dPIP
            Case IOrder.enuOffsetDirection.NSEOffsetAboveOpen
                dOffset = (dLevel - dBasis) / dPIP
            Case IOrder.enuOffsetDirection.NSEOffsetBelowFairValue
                dOffset = (dBasis - dLevel) / dPIP
            Case IOrder.enuOffsetDirection.NSEOffsetAboveFairValue
                dOffset = (dLevel - dBasis) / dPIP
        End Select

        Return dOffset
    End Function

    ''' <summary>
    ''' Get the option price based on the input parameters
    ''' </summary>
    ''' <param name="bBuyOrCover">if True, then buy/cover price; False for sell/short</param>
    ''' <param name="sSymbol">The underlying option symbol</param>
    ''' <param name="sCountry">The option country</param>
    ''' <param name="sExchange">The option exchange</param>
    ''' <param name="nSymbolType">The symbol type for the option (applicable to an OC object)</param>
    ''' <param name="oOptionData">An Option Contract containing the required data</param>
    ''' <param name="dOpenPrice">The open price (returned)</param>
    ''' <param name="dHighPrice">The high price (returned)</param>
    ''' <param name="dLowPrice">the low price (returned)</param>
    ''' <param name="dClosePrice">The close price associated with the parameters specified</param>
    ''' <param name="oDataManager">A data manager object for finding the option</param>
    ''' <remarks></remarks>
    Public Shared Sub GetOptionPrice(ByVal bBuyOrCover As Boolean, _
                                     ByVal sSymbol As String, _
                                     ByVal sCountry As String, _
                                     ByVal sExchange As String, _
                                     ByVal nSymbolType As enuSymbolType, _
                                     ByVal oOptionData As IOptionContract, _
                                     ByRef dOpenPrice As Double, _
                                     ByRef dHighPrice As Double, _
                                     ByRef dLowPrice As Double, _
                                     ByRef dClosePrice As Double, _
                                     ByVal oDataManager As IDataManager)
        ' Looks up real-time data for the option, first under the given symbol and then under a
        ' symbol built from the contract's call flag, underlying, expiry and strike. It reads
        ' open, high, low and a side-dependent price from that data. When that yields no close,
        ' the values come from the option contract's own fields.
        Dim oData As IOTRTData
        Dim sOptionSymbol As String

        ' All four outputs start at 0. A failed lookup therefore leaves the close at 0, which
        ' triggers the contract fallback below.
        dOpenPrice = 0
        dHighPrice = 0
        dLowPrice = 0
        dClosePrice = 0

        If oDataManager.ContainsDataObject(sSymbol, sCountry, sExchange, nSymbolType) Then
            'try to get the associated option contract real-time data
            oData = oDataManager.GetDataObject(sSymbol, sCountry, sExchange, nSymbolType)
        Else
            ' Second attempt under the symbol that modOptionsUtils.BuildOptionSymbolDalriza
            ' returns, keeping the same country, exchange and symbol type.
            sOptionSymbol = modOptionsUtils.BuildOptionSymbolDalriza(oOptionData.Contract.Call, oOptionData.Contract.UnderlyingSymbol, oOptionData.Contract.ExpirationDate, oOptionData.Contract.StrikePrice)
            If oDataManager.ContainsDataObject(sOptionSymbol, sCountry, sExchange, nSymbolType) Then
                oData = oDataManager.GetDataObject(sOptionSymbol, sCountry, sExchange, nSymbolType)
            End If
        End If
        If oData IsNot Nothing Then
            ' Open, high and low come from the real-time fields regardless of side; only the close
            ' depends on the order side.
            dOpenPrice = oData.GetRTFieldDouble(enuField.Open)
            dHighPrice = oData.GetRTFieldDouble(enuField.High)
            dLowPrice = oData.GetRTFieldDouble(enuField.Low)
            ' The close is a quote: buyers and covering shorts get the Ask, sellers and shorts the
            ' Bid.
            If bBuyOrCover = True Then
                dClosePrice = oData.GetRTFieldDouble(enuField.Ask)
            Else
                dClosePrice = oData.GetRTFieldDouble(enuField.Bid)
            End If
        End If

        ' A zero close means either no data object was found or its quote was 0. In both cases all
        ' four values are re-read from the option contract, replacing any real-time open, high and
        ' low.
        If dClosePrice = 0 Then
            'use option chain object...
            dOpenPrice = oOptionData.Open
            dHighPrice = oOptionData.High
            dLowPrice = oOptionData.Low

            If bBuyOrCover = True Then
                dClosePrice = oOptionData.Ask
            Else
                dClosePrice = oOptionData.Bid
            End If
            ' Missing bar values are filled with the close. For example, a contract with Open 0
            ' and Ask 2.50, bought, gives an open, high and low of 2.50 as well.
            If dOpenPrice = 0 Then dOpenPrice = dClosePrice
            If dHighPrice = 0 Then dHighPrice = dClosePrice
            If dLowPrice = 0 Then dLowPrice = dClosePrice
        End If
    End Sub

    ''' <summary>
    ''' Get the order levels for the specified TPO as of the specified date and other parameters
    ''' </summary>
    ''' <param name="oTPOrder">The order in question</param>
    ''' <param name="oDP">The TradePlan data object</param>
    ''' <param name="nCalcRec">The record to be analyzed</param>
    ''' <param name="dRecentOrderLevel">An indicator the prior order level for the order in question (applies to LogicalTPOs)</param>
    ''' <param name="dCurrentClose">The current close (convert to a level if not already present)</param>
    ''' <param name="oOrderDetails">(passed as ByRef) the details associated with the order (reference or new); updated with the appropriate levels</param>
    ''' <remarks></remarks>
    Public Shared Sub GetOrderLevels(ByVal oTPOrder As ITradePlanOrder, _
                                     ByVal oDP As CNSDPBase, _
                                     ByVal nCalcRec As Integer, _
                                     ByVal dRecentOrderLevel As Double, _
                                     ByVal dCurrentClose As Double, _
                                     ByRef oOrderDetails As CTypePlaceOrderDetails)
        ' No data means nothing can be computed, and oOrderDetails is left as it is, even when it
        ' is Nothing.
        If oDP Is Nothing OrElse oDP.NumRec <= 0 Then Exit Sub
        ' nCalcRec must be at least 2 for any level to be computed; GetPriceFromOffset and the
        ' option history calls read record nCalcRec - 1.
        If nCalcRec <= 1 Then Exit Sub

        'don't update if there is an order in place for dates after the iPrevFillCount effective
        'for options, don't attempt to update if trade fill has occurred
        If oTPOrder.OrderSubmitted = True Then
            ' Once a limit order priced off fair value has been submitted with a nonzero price,
            ' its levels are frozen. The method returns before touching oOrderDetails, so
            ' dLastPrice is not refreshed either.
            If ((oTPOrder.LimitOffsetDirection = IOrder.enuOffsetDirection.NSEOffsetAboveFairValue OrElse oTPOrder.LimitOffsetDirection = IOrder.enuOffsetDirection.NSEOffsetBelowFairValue) AndAlso oTPOrder.SubmittedPrice <> 0) = True Then Exit Sub
        End If

        ' oOrderDetails is ByRef, so a details object created here is handed back to the caller.
        If oOrderDetails Is Nothing Then oOrderDetails = New CTypePlaceOrderDetails
        Dim bLong As Boolean, dStopLoss As Double
        With oTPOrder
            ' Long for Buy or Cover. It is passed on so that fair-value and bid-ask prices use the
            ' matching side.
            bLong = (oTPOrder.OrderAction = IOrder.enuOrderAction.NSEOrderBuy OrElse oTPOrder.OrderAction = IOrder.enuOrderAction.NSEOrderCover)
            'set the ATR periods
            If .ATRPeriods <= 0 Then .ATRPeriods = DefaultATRPeriods

            'get the prevailing limit price, stop price, stop loss (
            If IsLimitOrder(.OrderType) Then oOrderDetails.dLimitPrice = GetPriceFromOffset(oDP, oTPOrder.GetOptionContract(oDP, nCalcRec), nCalcRec, .ATRPeriods, .LimitOffset, .LimitOffsetDirection, .LimitOffsetUnit, dRecentOrderLevel, bLong, True)
            ' A StopLimit passes both IsLimitOrder and IsStopOrder, so both its limit price above
            ' and its stop price here are filled. The object from GetOptionContract is passed as
            ' the option; when it is Nothing the underlying bars supply the prices.
            If IsStopOrder(.OrderType) Then oOrderDetails.dStopPrice = GetPriceFromOffset(oDP, oTPOrder.GetOptionContract(oDP, nCalcRec), nCalcRec, .ATRPeriods, .StopOffset, .StopOffsetDirection, .StopOffsetUnit, dRecentOrderLevel, bLong, True)
            ' A zero or negative StopOffset leaves dStopPrice untouched. A positive one is copied
            ' as an absolute price, rounded with the tick size, with no direction or unit applied.
            If IsMarketOrder(.OrderType) And .StopOffset > 0 Then
                'this section requires some explanation. When dealing with instances
                'where we have the condition as follows:
                'Buy Crossover (34.4, 1 Month) on the Day Close > 0.4 percent Above Prior Close
                'We want to track the level of the 34.4 percent on both the underlying and the option (else how would we track the level of the option at each
                'point in time when the underlying is at 0.4% above prior close).
                'We store the level of the 34.4 and result in the stop offset (the StopOffset variable is also used as a marker of whether there is an offset used
                'for the condition
                'This section is directed at the case where we want to set the stop price of a market order so that a corresponding order can be placed on the option
                'for purposes of backtesting.
                'Thus, if we want to mark the stop price of a market order without the actions as shown above, then the stop offset should be zero or less
                'Note: during trade management processing, we will want to mark the stop offset for use in advanced triggers
                oOrderDetails.dStopPrice = RoundPrice(.StopOffset, oDP.TickSize)
            End If
            ' Trailing orders get a distance rather than a price. The stop-loss level is computed
            ' from the stop offset, then its absolute distance from the record's close is rounded.
            ' Example: close 50.00, stop level 48.50 gives a dTrailOffset of 1.50.
            If IsTrailingOrder(.OrderType) Then
                dStopLoss = GetPriceFromOffset(oDP, oTPOrder.GetOptionContract(oDP, nCalcRec), nCalcRec, .ATRPeriods, .StopOffset, .StopOffsetDirection, .StopOffsetUnit, dRecentOrderLevel, bLong, True)
                oOrderDetails.dTrailOffset = RoundPrice(System.Math.Abs(oDP.Close(nCalcRec) - dStopLoss), oDP.TickSize)
            End If
        End With

        ' dLastPrice comes from the caller rather than the data, and is set on every path that
        ' gets past the early exits.
        oOrderDetails.dLastPrice = dCurrentClose
    End Sub

    ''' <summary>
    ''' Turns a stored offset back into a price for the underlying. The unit first converts dOffset
    ''' into a price distance, then the direction adds it to or subtracts it from a value of record
    ''' nCalcRec or nCalcRec - 1. Prior-fill and fair-value directions use dEntry instead. Actual
    ''' and Virtual units return dOffset itself as the price.
    ''' </summary>
    Public Shared Function GetPriceFromOffset(ByVal oDP As CNSDPBase, ByVal nCalcRec As Integer, ByVal nATRPeriods As Integer, _
                                              ByVal dOffset As Double, ByVal nDirection As IOrder.enuOffsetDirection, _
                                              ByVal nUnit As IOrder.enuOffsetUnit, ByVal dEntry As Double, Optional ByVal bRound As Boolean = True) As Double

        ' fOffset is a Single, so a converted distance keeps only about seven significant digits
        ' before it is added to a Double price.
        Dim fOffset As Single
        Dim dReturn As Double
        If nATRPeriods <= 0 Then nATRPeriods = DefaultATRPeriods

        Select Case nUnit
            Case IOrder.enuOffsetUnit.NSEOffsetATRs
                ' ATR units use the ATR at the previous record, matching the record
                ' CalculateOffset divides by.
                fOffset = CSng(dOffset * oDP.ATREx(nCalcRec - 1, nATRPeriods))
            Case IOrder.enuOffsetUnit.NSEOffsetPct
                ' Percent is taken of the prior record's close, whatever the direction. Example: 2
                ' percent with a prior close of 50 is 1.00, and AboveLast with a close of 51 then
                ' gives 52.00.
                fOffset = CSng((dOffset / 100) * oDP.Close(nCalcRec - 1))
            Case IOrder.enuOffsetUnit.NSEOffsetPoints
                fOffset = CSng(dOffset)
            Case IOrder.enuOffsetUnit.NSEOffsetPIPs
                ' Pip units multiply by the pip size from ProfitData. Example: 50 pips at 0.0001
                ' is 0.005.
                fOffset = CSng(dOffset * oDP.ProfitData.Pip)
            Case IOrder.enuOffsetUnit.NSEOffsetActualValue, IOrder.enuOffsetUnit.NSEOffsetVirtual
                'do nothing
                dReturn = dOffset
        End Select

        ' Absolute units skip the direction step entirely. A unit with no case above, such as
        ' uATR, leaves fOffset at 0, so the price equals the directional basis.
        If nUnit <> IOrder.enuOffsetUnit.NSEOffsetVirtual And nUnit <> IOrder.enuOffsetUnit.NSEOffsetActualValue Then
            Select Case nDirection
                'if it has an ATR associated with it (will have an offset unit - then get the level of the ATR offset
                Case IOrder.enuOffsetDirection.NSEOffsetAboveLast
                    dReturn = oDP.Close(nCalcRec) + fOffset
                Case IOrder.enuOffsetDirection.NSEOffsetAboveHigh
                    dReturn = oDP.High(nCalcRec) + fOffset
                Case IOrder.enuOffsetDirection.NSEOffsetBelowLast
                    dReturn = oDP.Close(nCalcRec) - fOffset
                Case IOrder.enuOffsetDirection.NSEOffsetBelowLow
                    dReturn = oDP.Low(nCalcRec) - fOffset
                Case IOrder.enuOffsetDirection.NSEOffsetAbovePriorFill
                    ' Prior-fill and fair-value directions both measure from dEntry, so the
                    ' caller's recent order level is the basis for all four.
                    dReturn = dEntry + fOffset
                Case IOrder.enuOffsetDirection.NSEOffsetBelowPriorFill
                    dReturn = dEntry - fOffset
                Case IOrder.enuOffsetDirection.NSEOffsetAbovePriorClose
                    dReturn = oDP.Close(nCalcRec - 1) + fOffset
                Case IOrder.enuOffsetDirection.NSEOffsetAbovePriorHigh
                    dReturn = oDP.High(nCalcRec - 1) + fOffset
                Case IOrder.enuOffsetDirection.NSEOffsetBelowPriorClose
                    dReturn = oDP.Close(nCalcRec - 1) - fOffset
                Case IOrder.enuOffsetDirection.NSEOffsetBelowPriorLow
                    dReturn = oDP.Low(nCalcRec - 1) - fOffset
                Case IOrder.enuOffsetDirection.NSEOffsetBelowOpen
                    dReturn = oDP.Open(nCalcRec) - fOffset
                Case IOrder.enuOffsetDirection.NSEOffsetAboveOpen
                    dReturn = oDP.Open(nCalcRec) + fOffset
                Case IOrder.enuOffsetDirection.NSEOffsetBidAskSpread
                    ' BidAskSpread ignores the offset in this overload and returns the record's
                    ' close.
                    dReturn = oDP.Close(nCalcRec)
                Case IOrder.enuOffsetDirection.NSEOffsetAboveFairValue
                    dReturn = dEntry + fOffset
                Case IOrder.enuOffsetDirection.NSEOffsetBelowFairValue
                    dReturn = dEntry - fOffset
            End Select
        End If

        ' bRound defaults to True. Rounding uses the data's own TickSize, not a caller-supplied
        ' one.
        If bRound = True Then
            Return RoundPrice(dReturn, oDP.TickSize)
        Else
            Return dReturn
        End If

    End Function

    ''' <summary>
    ''' Multi-leg variant that takes its bar values as arguments instead of reading records. From
    ''' oDP it reads only ProfitData.Pip, TickSize, and whatever CTradeStats.PositionValue uses. For
    ''' the uATR unit it passes fPrice + dOffset * fATR to CTradeStats.PositionValue for
    ''' colPositions on dDate, divides the result by 100, and returns that without a direction step.
    ''' </summary>
    Public Shared Function GetPriceFromOffsetMultileg(ByVal colPositions As List(Of CPositionInfo), ByVal oDP As CNSDPBase, ByVal fPrice As Single, _
                                              ByVal dDate As Date, ByVal fClose As Single, ByVal fOpen As Single, _
                                              ByVal fClosePrior As Single, ByVal dOffset As Double, ByVal fATR As Single, _
                                              ByVal nDirection As IOrder.enuOffsetDirection, ByVal nUnit As IOrder.enuOffsetUnit, _
                                              ByVal dEntry As Double, ByVal bRound As Boolean) As Double

        Dim fOffset As Single
        Dim dReturn As Double

        ' Percent is based on fClosePrior. There is no ATRs case, so that unit leaves fOffset at 0
        ' and returns the directional basis.
        Select Case nUnit
            Case IOrder.enuOffsetUnit.NSEOffsetPct
                fOffset = CSng((dOffset / 100) * fClosePrior)
            Case IOrder.enuOffsetUnit.NSEOffsetPoints
                fOffset = CSng(dOffset)
            Case IOrder.enuOffsetUnit.NSEOffsetPIPs
                fOffset = CSng(dOffset * oDP.ProfitData.Pip)
            Case IOrder.enuOffsetUnit.NSEOffsetActualValue
                'do nothing
                dReturn = dOffset
            Case IOrder.enuOffsetUnit.NSEOffsetuATR
                'array is dummy in this call
                dReturn = (CTradeStats.PositionValue(colPositions, oDP, dDate, dDate, CSng(fPrice + dOffset * fATR)) / 100)
        End Select

        ' High, low, prior-high, prior-low and prior-fill directions have no case here, so a
        ' relative unit combined with them leaves dReturn at 0.
        If nUnit <> IOrder.enuOffsetUnit.NSEOffsetActualValue AndAlso nUnit <> IOrder.enuOffsetUnit.NSEOffsetuATR Then
            Select Case nDirection
                'if it has an ATR associated with it (will have an offset unit - then get the level of the ATR offset
                Case IOrder.enuOffsetDirection.NSEOffsetAboveLast
                    dReturn = fClose + fOffset
                Case IOrder.enuOffsetDirection.NSEOffsetBelowLast
                    dReturn = fClose - fOffset
                Case IOrder.enuOffsetDirection.NSEOffsetAbovePriorClose
                    dReturn = fClosePrior + fOffset
                Case IOrder.enuOffsetDirection.NSEOffsetBelowPriorClose
                    dReturn = fClosePrior - fOffset
                Case IOrder.enuOffsetDirection.NSEOffsetBelowOpen
                    dReturn = fOpen - fOffset
                Case IOrder.enuOffsetDirection.NSEOffsetAboveOpen
                    dReturn = fOpen + fOffset
                Case IOrder.enuOffsetDirection.NSEOffsetBidAskSpread
                    ' BidAskSpread returns fClose with no offset in this variant.
                    dReturn = fClose
                Case IOrder.enuOffsetDirection.NSEOffsetAboveFairValue
                    dReturn = dEntry + fOffset
                Case IOrder.enuOffsetDirection.NSEOffsetBelowFairValue
                    dReturn = dEntry - fOffset
            End Select
        End If

        If bRound = True Then
            Return RoundPrice(dReturn, oDP.TickSize)
        Else
            Return dReturn
        End If

    End Function

    ''' <summary>
    ''' Option-aware version. With oOption given, the open, high, low, close, prior values and
    ''' bid/ask come from the option contract; otherwise they come from the underlying records. The
    ''' same unit-then-direction conversion follows. It adds bid-ask spread offsets and a fair-value
    ''' basis, and returns 0 when the option's contract cannot be found.
    ''' </summary>
    Public Shared Function GetPriceFromOffset(ByVal oDP As CNSDPBase, ByVal oOption As IOption, ByVal nCalcRec As Integer, ByVal nATRPeriods As Integer, _
                                             ByVal dOffset As Double, ByVal nDirection As IOrder.enuOffsetDirection, _
                                             ByVal nUnit As IOrder.enuOffsetUnit, ByVal dEntry As Double, ByVal bLong As Boolean, _
                                             Optional ByVal bRound As Boolean = True) As Double
        Dim fOffset As Single
        Dim dReturn As Double
        Dim dFairValue As Double

        If nATRPeriods <= 0 Then nATRPeriods = DefaultATRPeriods

        Dim oContract As IOptionContract
        Dim fOpen As Single, fHigh As Single, fLow As Single, fClose As Single, fClosePrior As Single
        Dim fLowPrior As Single, fHighPrior As Single
        Dim dAsk As Double, dBid As Double

        If oOption IsNot Nothing Then
            'set up the option compatible base price elements
            oContract = oDP.OptionData.GetOptionContract(oOption.Symbol)
            ' The current-chain contract is tried first and the historical contract second. With
            ' neither, the function exits and returns 0.
            If oContract Is Nothing Then oContract = oDP.OptionData.GetHistOptionContract(oOption.Symbol)
            If oContract Is Nothing Then Exit Function
            ' Live quote fields are used only when the contract comes from a real chain and is
            ' dated the same day as the record. Otherwise every price, bid and ask included, comes
            ' from the contract's history at nCalcRec and nCalcRec - 1. On the live path the prior
            ' high and low still come from history.
            If oContract.Contract.IsFromRealChain = True AndAlso oContract.Date.Date = oDP.Date(nCalcRec) Then
                fOpen = oContract.Open
                fHigh = oContract.High
                fLow = oContract.Low
                fClose = oContract.Last
                fLowPrior = oContract.HistLow(oDP, nCalcRec - 1)
                fHighPrior = oContract.HistHigh(oDP, nCalcRec - 1)
                ' On the live path the prior close is the contract's own PrevClose rather than its
                ' history at nCalcRec - 1.
                fClosePrior = oContract.PrevClose
                'use current bid-ask
                dAsk = oContract.Ask
                dBid = oContract.Bid
            Else
                fOpen = oContract.HistOpen(oDP, nCalcRec)
                fHigh = oContract.HistHigh(oDP, nCalcRec)
                fLow = oContract.HistLow(oDP, nCalcRec)
                fClose = oContract.HistClose(oDP, nCalcRec)
                fLowPrior = oContract.HistLow(oDP, nCalcRec - 1)
                fHighPrior = oContract.HistHigh(oDP, nCalcRec - 1)
                fClosePrior = oContract.HistClose(oDP, nCalcRec - 1)
                'use the option close for the bid-ask
                dAsk = fClose
                dBid = fClose
            End If
            If nDirection = IOrder.enuOffsetDirection.NSEOffsetAboveFairValue OrElse nDirection = IOrder.enuOffsetDirection.NSEOffsetBelowFairValue Then
                'fair value of the option; fall back to the close if not available
                dFairValue = oDP.OptionData.GetFairValue(oContract, bLong)
                ' A missing or non-positive fair value falls back to the option's close, so the
                ' fair-value directions still have a basis.
                If dFairValue <= 0 Then dFairValue = fClose
            End If
        Else
            'underlying compatible setup
            fOpen = oDP.Open(nCalcRec)
            fHigh = oDP.High(nCalcRec)
            fLow = oDP.Low(nCalcRec)
            fClose = oDP.Close(nCalcRec)
            fLowPrior = oDP.Low(nCalcRec - 1)
            fHighPrior = oDP.High(nCalcRec - 1)
            fClosePrior = oDP.Close(nCalcRec - 1)
            'use the close for the bid-ask
            dAsk = fClose
            ' With bid and ask both equal to the underlying close, a percent-of-spread offset is
            ' always 0 for the underlying.
            dBid = fClose
        End If

        ' Bid-ask offsets handle only percent of the spread, points, and the absolute units. Any
        ' other unit leaves fOffset at 0, so the price sits on the ask or bid. Example: bid 1.00,
        ' ask 1.20, 50 percent gives 0.10.
        If nDirection = IOrder.enuOffsetDirection.NSEOffsetBidAskSpread Then
            Select Case nUnit
                Case IOrder.enuOffsetUnit.NSEOffsetPct
                    fOffset = CSng((dOffset / 100) * Math.Abs(dBid - dAsk))
                Case IOrder.enuOffsetUnit.NSEOffsetPoints
                    fOffset = CSng(dOffset)
                Case IOrder.enuOffsetUnit.NSEOffsetActualValue, IOrder.enuOffsetUnit.NSEOffsetVirtual
                    'do nothing
                    dReturn = dOffset
            End Select
        Else
            Select Case nUnit
                Case IOrder.enuOffsetUnit.NSEOffsetATRs
                    ' ATR units use the underlying's ATREx at nCalcRec - 1, even when option
                    ' prices form the basis.
                    fOffset = CSng(dOffset * oDP.ATREx(nCalcRec - 1, nATRPeriods))
                Case IOrder.enuOffsetUnit.NSEOffsetPct
                    ' Percent is taken of the prior close of whichever series is in use, option or
                    ' underlying.
                    fOffset = CSng((dOffset / 100) * fClosePrior)
                Case IOrder.enuOffsetUnit.NSEOffsetPoints
                    fOffset = CSng(dOffset)
                Case IOrder.enuOffsetUnit.NSEOffsetPIPs
                    fOffset = CSng(dOffset * oDP.ProfitData.Pip)
                Case IOrder.enuOffsetUnit.NSEOffsetActualValue, IOrder.enuOffsetUnit.NSEOffsetVirtual
                    'do nothing
                    dReturn = dOffset
            End Select
        End If

        ' The direction step is skipped for Actual and Virtual, whose dReturn was already set to
        ' dOffset above.
        If nUnit <> IOrder.enuOffsetUnit.NSEOffsetVirtual And nUnit <> IOrder.enuOffsetUnit.NSEOffsetActualValue Then
            Select Case nDirection
                'if it has an ATR associated with it (will have an offset unit - then get the level of the ATR offset
                Case IOrder.enuOffsetDirection.NSEOffsetAboveLast
                    dReturn = fClose + fOffset
                Case IOrder.enuOffsetDirection.NSEOffsetAboveHigh
                    dReturn = fHigh + fOffset
                Case IOrder.enuOffsetDirection.NSEOffsetBelowLast
                    dReturn = fClose - fOffset
                Case IOrder.enuOffsetDirection.NSEOffsetBelowLow
                    dReturn = fLow - fOffset
                Case IOrder.enuOffsetDirection.NSEOffsetAbovePriorFill
                    dReturn = dEntry + fOffset
                Case IOrder.enuOffsetDirection.NSEOffsetBelowPriorFill
                    dReturn = dEntry - fOffset
                Case IOrder.enuOffsetDirection.NSEOffsetAbovePriorClose
                    dReturn = fClosePrior + fOffset
                Case IOrder.enuOffsetDirection.NSEOffsetAbovePriorHigh
                    dReturn = fHighPrior + fOffset
                Case IOrder.enuOffsetDirection.NSEOffsetBelowPriorClose
                    dReturn = fClosePrior - fOffset
                Case IOrder.enuOffsetDirection.NSEOffsetBelowPriorLow
                    dReturn = fLowPrior - fOffset
                Case IOrder.enuOffsetDirection.NSEOffsetBelowOpen
                    dReturn = fOpen - fOffset
                Case IOrder.enuOffsetDirection.NSEOffsetAboveOpen
                    dReturn = fOpen + fOffset
                ' Longs work down from the ask and shorts up from the bid. Continuing the
                ' 1.00/1.20 example with a 0.10 offset, a long gets 1.10 and a short also gets
                ' 1.10.
                Case IOrder.enuOffsetDirection.NSEOffsetBidAskSpread
                    'if buy, then relative to ask; if sell, then relative to bid
                    dReturn = CDbl(IIf(bLong = True, dAsk, dBid)) + CDbl(IIf(bLong = True, -1, 1)) * fOffset
                ' dFairValue is set only on the option path and only for these two directions.
                ' Without an option it stays 0, so these directions return just the signed offset.
                Case IOrder.enuOffsetDirection.NSEOffsetAboveFairValue
                    dReturn = dFairValue + fOffset
                Case IOrder.enuOffsetDirection.NSEOffsetBelowFairValue
                    dReturn = dFairValue - fOffset

            End Select
        End If

        ' Rounding uses the underlying data's TickSize, also when the prices came from an option
        ' contract.
        If bRound = True Then
            Return RoundPrice(dReturn, oDP.TickSize)
        Else
            Return dReturn
        End If
    End Function

    ''' <summary>
    ''' Every tick-rounding step in this class goes through this method, which delegates to
    ''' modBrokerSDK.RoundPrice.
    ''' </summary>
    Public Shared Function RoundPrice(ByVal dLevel As Double,
                                      ByVal dTickSize As Double) As Double
        Return CallaRo.modBrokerSDK.RoundPrice(dLevel, dTickSize)
    End Function

    ''' <summary>
    ''' Finds the record associated with the specified date
    ''' </summary>
    ''' <param name="oDP">The data</param>
    ''' <param name="dDate">The date in question</param>
    ''' <returns>the desired record (if one is found)</returns>
    ''' <remarks>if not found, then return -1, unless the date is more recent than the most recent record in the data
    ''' If not found, then return the rec of the data (older than the specified date)
    ''' The most recent rec (relative to the specified date).
    ''' </remarks>
    Public Shared Function FindRecordByDate(ByVal oDP As CNSDPBase, _
                                            ByVal dDate As Date) As Integer
        ' Wraps the data object's own FindRecordByDate and adds one rule: a date at or before the
        ' first record maps to record 0 instead of a negative result. Any other negative result is
        ' returned as it is.
        Dim nRec As Integer

        ' No records means no record can match, so -1 is returned before the data object is asked.
        If oDP.NumRec <= 0 Then Return -1
        'get the most current rec which is on the date corresponding to dTestDate
        nRec = oDP.FindRecordByDate(dDate)
        ' And does not short-circuit, so oDP.Date(0) is always read; the NumRec check above
        ' ensures record 0 exists. The cutoff literal keeps an unset Date value, which is far
        ' earlier, from mapping to record 0.
        If nRec < 0 And dDate > #1/1/1970# And oDP.Date(0) >= dDate Then
            'specified date is older than the first record found in the available data; thus, use the first record
            nRec = 0
        End If
        Return nRec
    End Function

    ''' <summary>
    ''' return the fair value for the option in question
    ''' </summary>
    ''' <param name="oDP">The data parameters</param>
    ''' <param name="bLong">True if long; false if short</param>
    ''' <param name="oContract">The option contract in question</param>
    ''' <returns>The price if available; 0 if not</returns>
    Public Shared Function FairOptionValue(ByVal oDP As CNSDPBase, ByVal bLong As Boolean, ByVal oContract As IOptionContract) As Double
        ' Delegates to the option data with the same side flag. CalculateOffset uses it as the
        ' basis for fair-value directions, while the option overload of GetPriceFromOffset calls
        ' GetFairValue directly and falls back to the close.
        Return oDP.OptionData.GetFairValue(oContract, bLong)
    End Function

    ''' <summary>
    ''' Return the description (format = buy <shares> <symbol> | sell <shares> <symbol>)
    ''' </summary>
    ''' <param name="oOrder">The multi-leg order</param>
    ''' <returns>The</returns>
    ''' <remarks>If not multi-leg (maybe single-leg with actions??), return the symbol</remarks>
    Public Shared Function MultiLegOrderDescription(ByVal oOrder As CallaRo.IOrder) As String
        ' Builds "action quantity symbol" for each leg, joined by " | ". For example, two legs
        ' give "Buy 100 XYZ | Sell 100 ABC", with the action word coming from OrderActionToString.
        ' An order flagged multi-leg with no legs returns an empty string.
        Dim sReturn As String = ""
        If oOrder.MultiLeg = False Then
            ' Single-leg orders are described by their symbol alone, without action or quantity.
            Return oOrder.Symbol
        Else
            ' nIndex starts at 0, so the separator goes before every leg except the first.
            Dim nIndex As Integer
            For Each oLeg As IMultiLeg In oOrder.MultiLegs
                If nIndex > 0 Then sReturn = sReturn & " | "
                sReturn = sReturn & OrderActionToString(oLeg.OrderAction) & " "
                sReturn = sReturn & oLeg.Quantity.ToString & " "
                sReturn = sReturn & oLeg.Symbol
                nIndex += 1
            Next
        End If
        Return sReturn
    End Function

    ''' <summary>
    ''' Builds the paper-trading capability set under the name "Paper". It has four actions, seven
    ''' order types, the single default route and Day/GTC time-in-force, is marked paper-based, and
    ''' has AllorNone off.
    ''' </summary>
    Public Shared Function GetBaseOrderSupport() As CallaRo.IOrderSupport
        Dim oReturn As IOrderSupport
        ' VB array bounds are upper indexes, so OrderAction(3) holds four elements, OrderType(6)
        ' seven, sRoutes(0) one and oTIF(1) two.
        Dim OrderAction(3) As IOrder.enuOrderAction
        Dim OrderType(6) As IOrder.enuOrderType
        Dim sRoutes(0) As String
        Dim oTIF(1) As IOrder.enuTimeInForce

        OrderAction(0) = IOrder.enuOrderAction.NSEOrderBuy
        OrderAction(1) = IOrder.enuOrderAction.NSEOrderSell
        OrderAction(2) = IOrder.enuOrderAction.NSEOrderShort
        OrderAction(3) = IOrder.enuOrderAction.NSEOrderCover

        OrderType(0) = IOrder.enuOrderType.NSEOrderTypeBarOnOpen
        OrderType(1) = IOrder.enuOrderType.NSEOrderTypeLimit
        OrderType(2) = IOrder.enuOrderType.NSEOrderTypeMarket
        OrderType(3) = IOrder.enuOrderType.NSEOrderTypeMarketOnOpen
        OrderType(4) = IOrder.enuOrderType.NSEOrderTypeMarketOnClose
        OrderType(5) = IOrder.enuOrderType.NSEOrderTypeStopLimit
        OrderType(6) = IOrder.enuOrderType.NSEOrderTypeStopMarket

        ' The only route offered is the same name that is set as the support object's DefaultRoute
        ' below.
        sRoutes(0) = DefaultRoute

        oTIF(0) = IOrder.enuTimeInForce.NSEOrderTimeInForceDay
        oTIF(1) = IOrder.enuTimeInForce.NSEOrderTimeInForceGTC

        oReturn = New COrderSupport("Paper")
        oReturn.PaperBased = True
        oReturn.DefaultRoute = DefaultRoute
        oReturn.AllorNone = False

        ' All seven types are added for NOV, FST, CEF, MTF, ING and STK. Only those passing
        ' IsMarketOrder (BarOnOpen, Market, MarketOnOpen and MarketOnClose) also go to FUT and
        ' CSH, so Limit, StopLimit and StopMarket are not registered for those two.
        For Each nType As IOrder.enuOrderType In OrderType
            oReturn.AddOrderTypeSupport(enuSymbolType.NOV, nType, OrderAction, sRoutes, oTIF, False)
            oReturn.AddOrderTypeSupport(enuSymbolType.FST, nType, OrderAction, sRoutes, oTIF, False)
            oReturn.AddOrderTypeSupport(enuSymbolType.CEF, nType, OrderAction, sRoutes, oTIF, False)
            oReturn.AddOrderTypeSupport(enuSymbolType.MTF, nType, OrderAction, sRoutes, oTIF, False)
            oReturn.AddOrderTypeSupport(enuSymbolType.ING, nType, OrderAction, sRoutes, oTIF, False)
            oReturn.AddOrderTypeSupport(enuSymbolType.STK, nType, OrderAction, sRoutes, oTIF, False)
            If IsMarketOrder(nType) = True OrElse nType = IOrder.enuOrderType.NSEOrderTypeBarOnOpen Then
                oReturn.AddOrderTypeSupport(enuSymbolType.FUT, nType, OrderAction, sRoutes, oTIF, False)
                oReturn.AddOrderTypeSupport(enuSymbolType.CSH, nType, OrderAction, sRoutes, oTIF, False)
            End If
        Next
        Return oReturn
    End Function

    ''' <summary>
    ''' Get the fill price for the specified order parameters and data
    ''' </summary>
    ''' <param name="oDP">The symbol-period-compression data object</param>
    ''' <param name="nRec">The record for fill determination</param>
    ''' <param name="nOrderType">The order type to be analyzed</param>
    ''' <param name="nOrderAction">The action (buy, sell, short, cover) of the order</param>
    ''' <param name="bProfitStop">The profit stop status of the position</param>
    ''' <param name="dStopPrice">The stop price (in the event of a stop market - specifies if the fill occurred)</param>
    ''' <param name="fCloseableQuantity">the closeable shares of the resulting position (less the fill quantity)</param>
    ''' <returns>The fill price (if one occurred) or 0 if no fill</returns>
    ''' <remarks></remarks>
    Public Shared Function GetFillPrice(ByVal oDP As CNSDPBase, _
                                        ByVal nRec As Integer, _
                                        ByVal nOrderType As IOrder.enuOrderType, _
                                        ByVal nOrderAction As IOrder.enuOrderAction, _
                                        ByVal bProfitStop As Boolean, _
                                        ByVal dStopPrice As Double, _
                                        ByVal dLimitPrice As Double, _
                                        ByVal fCloseableQuantity As Single, _
                                        ByVal bStrategy As Boolean) As Double
        ' Returns 0 when nRec is past the last record. Otherwise it passes the record's open,
        ' high, low and close to the price-only overload.
        If nRec > oDP.NumRec - 1 Then Exit Function
        Return GetFillPrice(nOrderType, nOrderAction, bProfitStop, dStopPrice, dLimitPrice, fCloseableQuantity, oDP.Open(nRec), oDP.High(nRec), oDP.Low(nRec), oDP.Close(nRec), bStrategy)
    End Function

    Public Shared Function GetFillPrice(ByVal oDP As CNSDPBase, _
                                        ByVal oOption As IOption, _
                                        ByVal nRec As Integer, _
                                        ByVal nOrderType As IOrder.enuOrderType, _
                                        ByVal nOrderAction As IOrder.enuOrderAction, _
                                        ByVal bProfitStop As Boolean, _
                                        ByVal dStopPrice As Double, _
                                        ByVal dLimitPrice As Double, _
                                        ByVal fCloseableQuantity As Single, _
                                        ByVal bStrategy As Boolean) As Double
        ' Returns 0 past the last record. oOption's fields are read without a check, so it must
        ' not be Nothing.
        If nRec > oDP.NumRec - 1 Then Exit Function
        ' Each underlying price of the record is turned into an option price by
        ' OptionData.OptionPrice, using the record's date and the option's call flag, strike and
        ' expiry. The fill is then simulated on that derived option bar.
        Dim dOpenPrice As Double = oDP.OptionData.OptionPrice(oDP.Date(nRec), oOption.Call, oOption.StrikePrice, oOption.ExpirationDate, oDP.Open(nRec))
        Dim dHighPrice As Double = oDP.OptionData.OptionPrice(oDP.Date(nRec), oOption.Call, oOption.StrikePrice, oOption.ExpirationDate, oDP.High(nRec))
        Dim dLowPrice As Double = oDP.OptionData.OptionPrice(oDP.Date(nRec), oOption.Call, oOption.StrikePrice, oOption.ExpirationDate, oDP.Low(nRec))
        Dim dClosePrice As Double = oDP.OptionData.OptionPrice(oDP.Date(nRec), oOption.Call, oOption.StrikePrice, oOption.ExpirationDate, oDP.Close(nRec))

        Return GetFillPrice(nOrderType, nOrderAction, bProfitStop, dStopPrice, dLimitPrice, fCloseableQuantity, dOpenPrice, dHighPrice, dLowPrice, dClosePrice, bStrategy)
    End Function

    ''' <summary>
    ''' Get the fill price given the parameters specified (single order-action only - not multi-leg)
    ''' </summary>
    ''' <param name="nOrderType">The order type to be analyzed</param>
    ''' <param name="nOrderAction">The order action</param>
    ''' <param name="bProfitStop">If True, then analyze as a profit stop; </param>
    ''' <param name="dStopPrice">if a stop, then the stop price (else the trailing stop price</param>
    ''' <param name="dLimitPrice">if limit (or TTO), then the limit price</param>
    ''' <param name="fCloseableQuantity">The position resulting quantity - may be used to determine if the stop price reached, etc.</param>
    ''' <param name="dOpenPrice">The open price</param>
    ''' <param name="dHighPrice">The high price</param>
    ''' <param name="dLowPrice">The low price</param>
    ''' <param name="dClosePrice">The close price</param>
    ''' <returns>The price at which the execution took place</returns>
    ''' <remarks></remarks>
    Public Shared Function GetFillPrice(ByVal nOrderType As IOrder.enuOrderType, _
                                        ByVal nOrderAction As IOrder.enuOrderAction, _
                                        ByVal bProfitStop As Boolean, _
                                        ByVal dStopPrice As Double, _
                                        ByVal dLimitPrice As Double, _
                                        ByVal fCloseableQuantity As Single, _
                                        ByVal dOpenPrice As Double, _
                                        ByVal dHighPrice As Double, _
                                        ByVal dLowPrice As Double, _
                                        ByVal dClosePrice As Double, _
                                        ByVal bStrategy As Boolean) As Double
        ' Simulated fill for one bar. Market orders without a stop fill at the open for strategies
        ' and at the close otherwise. Market orders with a stop, and stop-market orders, fill at
        ' the stop unless the open already gapped past it. Limit orders fill at the open when it
        ' beats the limit, else at the limit, and unmatched order types return 0.
        Select Case nOrderType
            Case IOrder.enuOrderType.NSEOrderTypeMarket
                'stop market
                If dStopPrice = 0 Then
                    'no stop price; fill at the open price
                    If bStrategy = True Then
                        ' Strategy runs fill market orders at the bar's open; other callers take
                        ' the close, as the comments above note.
                        GetFillPrice = dOpenPrice
                    Else
                        'get the close value for individual ORs
                        GetFillPrice = dClosePrice
                    End If
                Else
                    'stop price associated with the order; determine if the stop price was reached at open or at some other time during the day
                    'and at what price
                    If fCloseableQuantity <> 0 Then
                        Dim bLong As Boolean
                        ' The sign of the closeable quantity, not the order action, decides the
                        ' side: positive is long, negative is short.
                        bLong = (fCloseableQuantity > 0)
                        ' Loss stops: a short fills at the stop when the open is at or below it
                        ' and the high reaches it, and a long when the open is at or above it and
                        ' the low reaches it. Example: long, stop 48, open 50, low 47 gives 48.
                        ' With a gap open at 46, neither test passes and the fill is the open.
                        If bProfitStop = False Then
                            If CompareDoubles(dOpenPrice, dStopPrice, 0.00001) <= 0 And CompareDoubles(dHighPrice, dStopPrice, 0.00001) >= 0 And bLong = False Then
                                'loss stop short
                                GetFillPrice = dStopPrice
                            ElseIf CompareDoubles(dOpenPrice, dStopPrice, 0.00001) >= 0 And CompareDoubles(dLowPrice, dStopPrice, 0.00001) <= 0 And bLong = True Then
                                'loss stop long
                                GetFillPrice = dStopPrice
                            Else
                                GetFillPrice = dOpenPrice
                            End If
                        Else
                            ' Profit stops mirror the loss rules. A long fills at the stop when
                            ' the open is at or below it and the high reaches it, and a short when
                            ' the open is at or above it and the low reaches it; otherwise the
                            ' fill is the open.
                            If CompareDoubles(dOpenPrice, dStopPrice, 0.00001) <= 0 And CompareDoubles(dHighPrice, dStopPrice, 0.00001) >= 0 And bLong = True Then
                                'profit stop long
                                GetFillPrice = dStopPrice
                            ElseIf CompareDoubles(dOpenPrice, dStopPrice, 0.00001) >= 0 And CompareDoubles(dLowPrice, dStopPrice, 0.00001) <= 0 And bLong = False Then
                                'profit stop short
                                GetFillPrice = dStopPrice
                            Else
                                GetFillPrice = dOpenPrice
                            End If
                        End If
                    Else
                        'position is closed
                        GetFillPrice = dStopPrice
                        'now test again the stop price indicated
                        If nOrderAction = IOrder.enuOrderAction.NSEOrderSell Or nOrderAction = IOrder.enuOrderAction.NSEOrderShort Then
                            'short assumed
                            If CompareDoubles(dOpenPrice, GetFillPrice, 0.00001) <= 0 Then GetFillPrice = dOpenPrice
                        Else
                            'long assumed
                            If CompareDoubles(dOpenPrice, GetFillPrice, 0.00001) >= 0 Then GetFillPrice = dOpenPrice
                        End If
                    End If
                End If
            ' On-open types fill at the open and MarketOnClose at the close, with no check against
            ' the bar's range.
            Case IOrder.enuOrderType.NSEOrderTypeMarketOnOpen
                GetFillPrice = dOpenPrice
            Case IOrder.enuOrderType.NSEOrderTypeBarOnOpen
                GetFillPrice = dOpenPrice
            Case IOrder.enuOrderType.NSEOrderTypeMarketOnClose
                GetFillPrice = dClosePrice
            ' Stop-market fill is the stop price, unless the open is already beyond it in the
            ' order's direction. Example: a sell with stop 48 and open 47 fills at 47, and a buy
            ' with stop 52 and open 53 fills at 53. A stopped market order with zero closeable
            ' quantity follows the same rule.
            Case IOrder.enuOrderType.NSEOrderTypeStopMarket
                GetFillPrice = dStopPrice
                If nOrderAction = IOrder.enuOrderAction.NSEOrderSell Or nOrderAction = IOrder.enuOrderAction.NSEOrderShort Then
                    'short assumed
                    If CompareDoubles(dOpenPrice, GetFillPrice, 0.00001) <= 0 Then GetFillPrice = dOpenPrice
                Else
                    'long assumed
                    If CompareDoubles(dOpenPrice, GetFillPrice, 0.00001) >= 0 Then GetFillPrice = dOpenPrice
                End If
            ' Without a stop, a buy or cover fills at the open if the open is at or below the
            ' limit, otherwise at the limit; sells and shorts mirror this. Example: buy limit 50
            ' with open 49 gives 49, and with open 51 gives 50. The bar's high and low are not
            ' consulted.
            Case IOrder.enuOrderType.NSEOrderTypeLimit
                If dStopPrice <= 0 Then
                    'simple limit - no stop price (thus, order is canceled if fill is not achieved)
                    'at the open, if limit price is between open and current close (for buy order) [or if sell order - between close at open and limit price (long), else fill at open]
                    If (nOrderAction = IOrder.enuOrderAction.NSEOrderBuy Or nOrderAction = IOrder.enuOrderAction.NSEOrderCover) And CompareDoubles(dOpenPrice, dLimitPrice, 0.00001) <= 0 Then
                        'buy below or at limit - thus open price better...fill there
                        GetFillPrice = dOpenPrice
                    ElseIf (nOrderAction = IOrder.enuOrderAction.NSEOrderSell Or nOrderAction = IOrder.enuOrderAction.NSEOrderShort) And CompareDoubles(dOpenPrice, dLimitPrice, 0.00001) >= 0 Then
                        'sell, open is higher...fill there
                        GetFillPrice = dOpenPrice
                    Else
                        'must be a fill at the limit...
                        'the same logic as above applied...
                        GetFillPrice = dLimitPrice
                    End If
                Else
                    'there is a stop price; limit becomes active at open if stop criteria met
                    'for a buy, sell stop condition is met at open or dstoplimit price has already been met...
                    'following logic similar to above, but starting condition is reversed
                    'THIS LOGIC SHOULD NEVER OCCUR SINCE WE ALREADY TESTED FOR IT
                    If nOrderAction = IOrder.enuOrderAction.NSEOrderBuy Or nOrderAction = IOrder.enuOrderAction.NSEOrderCover Then
                        ' With a stop price, a buy or cover fills at the stop only when the limit
                        ' is at or above the stop, and a sell or short only when the limit is at
                        ' or below it. Otherwise 0 is returned.
                        If CompareDoubles(dLimitPrice, dStopPrice, 0.00001) >= 0 Then
                            GetFillPrice = dStopPrice
                        End If
                    Else
                        If CompareDoubles(dLimitPrice, dStopPrice, 0.00001) <= 0 Then
                            GetFillPrice = dStopPrice
                        End If
                    End If
                End If
            Case IOrder.enuOrderType.NSEOrderTypeLimitOnOpen
                ' LimitOnOpen applies the Limit rules. The no-stop case is decided by comparing
                ' dStopPrice with 0 through CompareDoubles and the same tolerance.
                If CompareDoubles(dStopPrice, 0, 0.00001) <= 0 Then
                    If (nOrderAction = IOrder.enuOrderAction.NSEOrderBuy Or nOrderAction = IOrder.enuOrderAction.NSEOrderCover) And CompareDoubles(dOpenPrice, dLimitPrice, 0.00001) <= 0 Then
                        GetFillPrice = dOpenPrice
                    ElseIf (nOrderAction = IOrder.enuOrderAction.NSEOrderSell Or nOrderAction = IOrder.enuOrderAction.NSEOrderShort) And CompareDoubles(dOpenPrice, dLimitPrice, 0.00001) >= 0 Then
                        GetFillPrice = dOpenPrice
                    Else
                        GetFillPrice = dLimitPrice
                    End If
                Else
                    If nOrderAction = IOrder.enuOrderAction.NSEOrderBuy Or nOrderAction = IOrder.enuOrderAction.NSEOrderCover Then
                        If CompareDoubles(dLimitPrice, dStopPrice, 0.00001) >= 0 Then
                            GetFillPrice = dStopPrice
                        End If
                    Else
                        If CompareDoubles(dLimitPrice, dStopPrice, 0.00001) <= 0 Then
                            GetFillPrice = dStopPrice
                        End If
                    End If
                End If

            Case IOrder.enuOrderType.NSEOrderTypeLimitOnClose
            Case IOrder.enuOrderType.NSEOrderTypeLimitTrail
            Case IOrder.enuOrderType.NSEOrderTypeLimitTTO
        End Select

    End Function

    ''' <summary>
    ''' Extended fill rules that also take the order class and three stop flags: position stop, loss
    ''' stop and direction. Paths without a stop match the price-only overload, and StopLimit is
    ''' added using the simple-limit rules.
    ''' </summary>
    Public Shared Function GetFillPrice(ByVal nOrderClass As IOrder.enuOrderClass, _
                                        ByVal nOrderType As IOrder.enuOrderType, _
                                        ByVal nOrderAction As IOrder.enuOrderAction, _
                                        ByVal bLossStop As Boolean, _
                                        ByVal bPositionStop As Boolean, _
                                        ByVal bDirection As Boolean, _
                                        ByVal dStopPrice As Double, _
                                        ByVal dLimitPrice As Double, _
                                        ByVal fCloseableQuantity As Single, _
                                        ByVal dOpenPrice As Double, _
                                        ByVal dHighPrice As Double, _
                                        ByVal dLowPrice As Double, _
                                        ByVal dClosePrice As Double, _
                                        ByVal bStrategy As Boolean) As Double
        Select Case nOrderType
            Case IOrder.enuOrderType.NSEOrderTypeMarket
                'stop market
                If dStopPrice = 0 Then
                    'no stop price; fill at the open price
                    If bStrategy = True Then
                        ' Same split as the price-only overload: open for strategies, close
                        ' otherwise.
                        GetFillPrice = dOpenPrice
                    Else
                        'get the close value for individual ORs
                        GetFillPrice = dClosePrice
                    End If
                Else
                    'stop price associated with the order; determine if the stop price was reached at open or at some other time during the day
                    'and at what price
                    If fCloseableQuantity <> 0 Then
                        Dim bLong As Boolean
                        ' As in the price-only overload, a positive closeable quantity means long.
                        bLong = (fCloseableQuantity > 0)
                        ' bOption is True for the SYM and CALL classes; it feeds only the
                        ' position-stop test below.
                        Dim bOption As Boolean = (nOrderClass = IOrder.enuOrderClass.SYM OrElse nOrderClass = IOrder.enuOrderClass.CALL)
                        ' The eight listed combinations are exactly those where an even number of
                        ' bLong, bDirection, bLossStop and bOption are True, so flipping any
                        ' single flag switches between the loss-stop and profit-stop fill rules.
                        ' Example: long, directional, not a loss stop, bOption False has two True
                        ' flags and takes the loss-stop rule.
                        If bPositionStop = True Then
                            'position stop...
                            If (bLong = True And bDirection = True And bLossStop = True And bOption = True) OrElse _
                                (bLong = True And bDirection = True And bLossStop = False And bOption = False) OrElse _
                                (bLong = True And bDirection = False And bLossStop = True And bOption = False) OrElse _
                                (bLong = True And bDirection = False And bLossStop = False And bOption = True) OrElse _
                                (bLong = False And bDirection = True And bLossStop = True And bOption = False) OrElse _
                                (bLong = False And bDirection = True And bLossStop = False And bOption = True) OrElse _
                                (bLong = False And bDirection = False And bLossStop = True And bOption = True) OrElse _
                                (bLong = False And bDirection = False And bLossStop = False And bOption = False) Then
                                'loss stop...
                                If (CompareDoubles(dOpenPrice, dStopPrice, 0.00001) <= 0 And CompareDoubles(dHighPrice, dStopPrice, 0.00001) >= 0 And bLong = False) Then
                                    'loss stop short...fill at the stop price
                                    GetFillPrice = dStopPrice
                                ElseIf (CompareDoubles(dOpenPrice, dStopPrice, 0.00001) >= 0 And CompareDoubles(dLowPrice, dStopPrice, 0.00001) <= 0 And bLong = True) Then
                                    'loss stop long...fill at the stop price
                                    GetFillPrice = dStopPrice
                                Else
                                    'fill at the open price; no fill at the stop price
                                    GetFillPrice = dOpenPrice
                                End If
                            Else
                                'NOT A LOSS STOP
                                If CompareDoubles(dOpenPrice, dStopPrice, 0.00001) <= 0 And CompareDoubles(dHighPrice, dStopPrice, 0.00001) >= 0 And bLong = True Then
                                    'profit stop long
                                    GetFillPrice = dStopPrice
                                ElseIf CompareDoubles(dOpenPrice, dStopPrice, 0.00001) >= 0 And CompareDoubles(dLowPrice, dStopPrice, 0.00001) <= 0 And bLong = False Then
                                    'profit stop short
                                    GetFillPrice = dStopPrice
                                Else
                                    ' No profit-stop test matched, so the fill falls back to the
                                    ' bar's open.
                                    GetFillPrice = dOpenPrice
                                End If
                            End If
                        Else
                            'NOT A POSITION STOP
                            'if this is an option, we want to make sure that the stop price is not reached on the short side
                            If nOrderClass = IOrder.enuOrderClass.CALL OrElse nOrderClass = IOrder.enuOrderClass.PUT Then
                                'options; simply fill at stop price unless we have a position stop
                                GetFillPrice = dStopPrice
                            Else
                                ' Non-position stops on the CALL or PUT classes fill straight at
                                ' the stop price above. Every other class uses the side-based loss
                                ' or profit rules from the price-only overload, chosen by
                                ' bLossStop alone.
                                If bLossStop = True Then
                                    If CompareDoubles(dOpenPrice, dStopPrice, 0.00001) <= 0 And CompareDoubles(dHighPrice, dStopPrice, 0.00001) >= 0 And bLong = False Then
                                        'loss stop short
                                        GetFillPrice = dStopPrice
                                    ElseIf CompareDoubles(dOpenPrice, dStopPrice, 0.00001) >= 0 And CompareDoubles(dLowPrice, dStopPrice, 0.00001) <= 0 And bLong = True Then
                                        'loss stop long
                                        GetFillPrice = dStopPrice
                                    Else
                                        GetFillPrice = dOpenPrice
                                    End If
                                Else
                                    'PROFIT STOP - BUT NOT DIRECTIONAL
                                    If CompareDoubles(dOpenPrice, dStopPrice, 0.00001) <= 0 And CompareDoubles(dHighPrice, dStopPrice, 0.00001) >= 0 And bLong = True Then
                                        'profit stop long
                                        GetFillPrice = dStopPrice
                                    ElseIf CompareDoubles(dOpenPrice, dStopPrice, 0.00001) >= 0 And CompareDoubles(dLowPrice, dStopPrice, 0.00001) <= 0 And bLong = False Then
                                        'profit stop short
                                        GetFillPrice = dStopPrice
                                    Else
                                        GetFillPrice = dOpenPrice
                                    End If
                                End If
                            End If
                        End If
                    Else
                        'position is closed

                        GetFillPrice = dStopPrice
                        'now test again the stop price indicated
                        If nOrderAction = IOrder.enuOrderAction.NSEOrderSell Or nOrderAction = IOrder.enuOrderAction.NSEOrderShort Then
                            'short assumed
                            If CompareDoubles(dOpenPrice, GetFillPrice, 0.00001) <= 0 Then GetFillPrice = dOpenPrice
                        Else
                            'long assumed
                            If CompareDoubles(dOpenPrice, GetFillPrice, 0.00001) >= 0 Then GetFillPrice = dOpenPrice
                        End If
                    End If
                End If
            Case IOrder.enuOrderType.NSEOrderTypeMarketOnOpen
                GetFillPrice = dOpenPrice
            Case IOrder.enuOrderType.NSEOrderTypeBarOnOpen
                GetFillPrice = dOpenPrice
            Case IOrder.enuOrderType.NSEOrderTypeMarketOnClose
                GetFillPrice = dClosePrice
            ' Stop-market and closed-position fills use the same gap rule as the price-only
            ' overload: the stop price, or the open when the open is already past the stop.
            Case IOrder.enuOrderType.NSEOrderTypeStopMarket
                GetFillPrice = dStopPrice
                If nOrderAction = IOrder.enuOrderAction.NSEOrderSell Or nOrderAction = IOrder.enuOrderAction.NSEOrderShort Then
                    'short assumed
                    If CompareDoubles(dOpenPrice, GetFillPrice, 0.00001) <= 0 Then GetFillPrice = dOpenPrice
                Else
                    'long assumed
                    If CompareDoubles(dOpenPrice, GetFillPrice, 0.00001) >= 0 Then GetFillPrice = dOpenPrice
                End If
            ' Same Limit and LimitOnOpen rules as the price-only overload, including the variant
            ' that applies when a stop price is given.
            Case IOrder.enuOrderType.NSEOrderTypeLimit
                If dStopPrice <= 0 Then
                    'simple limit - no stop price (thus, order is canceled if fill is not achieved)
                    'at the open, if limit price is between open and current close (for buy order) [or if sell order - between close at open and limit price (long), else fill at open]
                    If (nOrderAction = IOrder.enuOrderAction.NSEOrderBuy Or nOrderAction = IOrder.enuOrderAction.NSEOrderCover) And CompareDoubles(dOpenPrice, dLimitPrice, 0.00001) <= 0 Then
                        'buy below or at limit - thus open price better...fill there
                        GetFillPrice = dOpenPrice
                    ElseIf (nOrderAction = IOrder.enuOrderAction.NSEOrderSell Or nOrderAction = IOrder.enuOrderAction.NSEOrderShort) And CompareDoubles(dOpenPrice, dLimitPrice, 0.00001) >= 0 Then
                        'sell, open is higher...fill there
                        GetFillPrice = dOpenPrice
                    Else
                        'must be a fill at the limit...
                        'the same logic as above applied...
                        GetFillPrice = dLimitPrice
                    End If
                Else
                    'there is a stop price; limit becomes active at open if stop criteria met
                    'for a buy, sell stop condition is met at open or dstoplimit price has already been met...
                    'following logic similar to above, but starting condition is reversed
                    'THIS LOGIC SHOULD NEVER OCCUR SINCE WE ALREADY TESTED FOR IT
                    If nOrderAction = IOrder.enuOrderAction.NSEOrderBuy Or nOrderAction = IOrder.enuOrderAction.NSEOrderCover Then
                        If CompareDoubles(dLimitPrice, dStopPrice, 0.00001) >= 0 Then
                            GetFillPrice = dStopPrice
                        End If
                    Else
                        If CompareDoubles(dLimitPrice, dStopPrice, 0.00001) <= 0 Then
                            GetFillPrice = dStopPrice
                        End If
                    End If
                End If
            Case IOrder.enuOrderType.NSEOrderTypeLimitOnOpen
                If CompareDoubles(dStopPrice, 0, 0.00001) <= 0 Then
                    If (nOrderAction = IOrder.enuOrderAction.NSEOrderBuy Or nOrderAction = IOrder.enuOrderAction.NSEOrderCover) And CompareDoubles(dOpenPrice, dLimitPrice, 0.00001) <= 0 Then
                        GetFillPrice = dOpenPrice
                    ElseIf (nOrderAction = IOrder.enuOrderAction.NSEOrderSell Or nOrderAction = IOrder.enuOrderAction.NSEOrderShort) And CompareDoubles(dOpenPrice, dLimitPrice, 0.00001) >= 0 Then
                        GetFillPrice = dOpenPrice
                    Else
                        GetFillPrice = dLimitPrice
                    End If
                Else
                    If nOrderAction = IOrder.enuOrderAction.NSEOrderBuy Or nOrderAction = IOrder.enuOrderAction.NSEOrderCover Then
                        If CompareDoubles(dLimitPrice, dStopPrice, 0.00001) >= 0 Then
                            GetFillPrice = dStopPrice
                        End If
                    Else
                        If CompareDoubles(dLimitPrice, dStopPrice, 0.00001) <= 0 Then
                            GetFillPrice = dStopPrice
                        End If
                    End If
                End If
            ' StopLimit fills like a simple limit: at the open if the open is at or better than
            ' the limit for the side, else at the limit. The stop price is not consulted here.
            Case IOrder.enuOrderType.NSEOrderTypeStopLimit
                If (nOrderAction = IOrder.enuOrderAction.NSEOrderBuy Or nOrderAction = IOrder.enuOrderAction.NSEOrderCover) And CompareDoubles(dOpenPrice, dLimitPrice, 0.00001) <= 0 Then
                    GetFillPrice = dOpenPrice
                ElseIf (nOrderAction = IOrder.enuOrderAction.NSEOrderSell Or nOrderAction = IOrder.enuOrderAction.NSEOrderShort) And CompareDoubles(dOpenPrice, dLimitPrice, 0.00001) >= 0 Then
                    GetFillPrice = dOpenPrice
                Else
                    GetFillPrice = dLimitPrice
                End If
        End Select

    End Function
    ''' <summary>
    ''' Return if the order event corresponds to a live order
    ''' </summary>
    ''' <param name="nOrderEvent">The order event</param>
    ''' <returns>True if live; false if not</returns>
    ''' <remarks></remarks>
    Public Shared Function IsOrderLive(ByVal nOrderEvent As IOrder.enuOrderEvent) As Boolean
        ' Seven events count as not live: not yet submitted, executed, canceled, rejected, and the
        ' replace or cancel outcomes. Every other event, including Submitted, Enter, Acknowledged
        ' and Live, counts as live.
        Select Case nOrderEvent
            Case IOrder.enuOrderEvent.NSEOrderEventNotSubmitted, IOrder.enuOrderEvent.NSEOrderEventExecuted, IOrder.enuOrderEvent.NSEOrderEventCanceled, IOrder.enuOrderEvent.NSEOrderEventCancelRejected, IOrder.enuOrderEvent.NSEOrderEventReplacePlaced, IOrder.enuOrderEvent.NSEOrderEventReplaceRejected, IOrder.enuOrderEvent.NSEOrderEventRejected
                Return False
            Case Else
                Return True
        End Select
    End Function
    ''' <summary>
    ''' Return if the order event corresponds to a replaceable order
    ''' </summary>
    ''' <param name="nOrderEvent">The order event</param>
    ''' <returns>True if live; false if not</returns>
    ''' <remarks></remarks>
    Public Shared Function IsOrderReplaceable(ByVal nOrderEvent As IOrder.enuOrderEvent) As Boolean
        ' Same exclusions as IsOrderLive plus Submitted and Enter. An order becomes replaceable
        ' only after an event beyond submission, such as Acknowledged or Live.
        Select Case nOrderEvent
            Case IOrder.enuOrderEvent.NSEOrderEventNotSubmitted, IOrder.enuOrderEvent.NSEOrderEventExecuted, IOrder.enuOrderEvent.NSEOrderEventCanceled, IOrder.enuOrderEvent.NSEOrderEventCancelRejected, IOrder.enuOrderEvent.NSEOrderEventReplacePlaced, IOrder.enuOrderEvent.NSEOrderEventReplaceRejected, IOrder.enuOrderEvent.NSEOrderEventRejected, IOrder.enuOrderEvent.NSEOrderEventSubmitted, IOrder.enuOrderEvent.NSEOrderEventEnter
                Return False
            Case Else
                Return True
        End Select
    End Function

    ''' <summary>
    ''' Projects a straight line through two dated prices to a third date. Time is measured in the
    ''' TBO units returned by ConvertDateToTBO rather than calendar days. Returns False when there
    ''' is no data, no trade period, the two dates map to the same TBO, or any TBO is zero or
    ''' negative. On False, fFulcrumLevel is not assigned.
    ''' </summary>
    Public Shared Function CalculateFulcrumLevel(ByVal oDP As CNSDPBase, _
                                                 ByVal dDate1 As Date, _
                                                 ByVal dDate2 As Date, _
                                                 ByVal fPrice1 As Single, _
                                                 ByVal fPrice2 As Single, _
                                                 ByVal dCalcDate As Date, _
                                                 ByRef fFulcrumLevel As Single) As Boolean
        If oDP Is Nothing OrElse oDP.NumRec <= 0 Then
            Return False
        Else
            ' Uses the trade period that matches the data's own periodicity and compression, so
            ' TBO counts follow the bars of this series.
            Dim oTradePeriod As INSTradePeriodPC = oDP.TradePeriod(oDP.Periodicity, oDP.Compression)
            If oTradePeriod Is Nothing Then
                Return False
            Else
                Dim nTBO1 As Long = oTradePeriod.ConvertDateToTBO(dDate1)
                Dim nTBO2 As Long = oTradePeriod.ConvertDateToTBO(dDate2)
                Dim nCalcTBO As Long = oTradePeriod.ConvertDateToTBO(dCalcDate)
                ' Or does not short-circuit, but all four tests are plain comparisons of values
                ' already computed. An equal pair of TBOs is rejected before it can cause a
                ' division by zero.
                If (nTBO2 - nTBO1) = 0 Or nTBO1 <= 0 Or nTBO2 <= 0 Or nCalcTBO <= 0 Then
                    Return False
                Else
                    ' Example: TBO 10 at 100 and TBO 20 at 110 give a slope of 1. A calc date at
                    ' TBO 25 yields 115, and one at TBO 5 extrapolates backwards to 95.
                    Dim fSlope As Single = (fPrice2 - fPrice1) / (nTBO2 - nTBO1)
                    fFulcrumLevel = fSlope * (nCalcTBO - nTBO1) + fPrice1
                    Return True
                End If
            End If
        End If
    End Function
End Class
