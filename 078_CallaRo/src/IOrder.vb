Imports System.Runtime.InteropServices

''' <summary>
''' An order object.
''' </summary>
''' <remarks>The order required for placing trades in an account.</remarks>
<Guid("2619918B-9B1A-4770-BFE5-C32A63AE4EFB")> _
Public Interface IOrder
    Inherits IComparable

    ''' <summary>
    ''' Members of these enums take implicit values from 0 in declaration order, and those
    ''' integers are what COM clients and saved data hold. Inserting or reordering a member
    ''' renumbers every later one, so new members go at the end.
    ''' </summary>
    <Guid("04261B62-2095-4256-A0EB-F4F83CBCB7E7")> _
    Enum enuOrderClass
        enuStockFuture
        enuCall
        enuPut
        enuSpread
        enuSpreadA
        enuSpreadB
    End Enum

    ''' <summary>
    ''' enuNoOrder is 0, the value an unset order type holds.
    ''' </summary>
    <Guid("A711B514-2F86-49D9-9DA5-2307C2CA8F88")> _
    Enum enuOrderType
        enuNoOrder
        enuAON
        enuCondOrdLimit
        enuCondOrdMarket
        enuDiscretionary
        enuHidden
        enuLimit
        enuLimitClose
        enuLimitOpen
        enuLimitTrail
        enuLimitTTO
        enuMarket
        enuMarketClose
        enuMarketOpen
        enuMarketTrail
        enuMarketTTO
        enuNormal
        enuNOW
        enuPartial
        enuPNP
        enuReserve
        enuReserveDisc
        enuReserveTTO
        enuReservePEG
        enuStopLimit
        enuStopMarket
        enuStopTTO
        enuStopLimitTTO
        enuStopTrail
        enuThru
        enuTrailingStop
        enuTTOOrder
        enuLimitStop
        enuBarOpen
    End Enum

    <Guid("344EF575-8496-4D5E-A069-BB4E0274212C")> _
    Enum enuOrderAction
        ''' <summary>
        ''' enuNoAction is 0, so an order whose action was never set reads as no action rather
        ''' than a buy.
        ''' </summary>
        enuNoAction
        enuBuy
        enuSell
        enuSellShort
        enuCover
    End Enum

    <Guid("00ADEF17-C6DE-48F8-9A48-324036ECA802")> _
    Enum enuTimeInForce
        ''' <summary>
        ''' enuNone is 0, the value an unset time in force holds.
        ''' </summary>
        enuNone
        enuDay
        enuDayNB
        enuDayPlus
        enuGTC
        enuIOC
        enuOPG
    End Enum

    <Guid("1C5E165D-FD16-4049-BB18-A77B6DEE5AFE")> _
    Enum enuOffsetUnit
        enuOffsetUnitNone
        enuOffsetUnitATR
        enuOffsetUnitPercent
        enuOffsetUnitPoints
        enuOffsetVirtualLevel
        enuOffsetUnitPip
        enuOffsetUnitUnderlierATRs
    End Enum

    ''' <summary>
    ''' This enum has no none member: 0 is enuAboveClose, so an unset direction reads as above
    ''' the close.
    ''' </summary>
    <Guid("E5B43C17-8379-44A2-B1FA-8001DA0C5CFB")> _
    Enum enuOffsetDirection
        enuAboveClose
        enuAboveHigh
        enuBelowClose
        enuBelowLow
        enuAbovePriorFill
        enuBelowPriorFill
        enuAboveClosePrior
        enuAboveHighPrior
        enuBelowClosePrior
        enuBelowLowPrior
        enuBelowOpen
        enuAboveOpen
        enuBidAskSpread
        enuAboveFairValue
        enuBelowFairValue
    End Enum

    <Guid("D9FFC742-1919-4814-B777-55417EE05A85")> _
    Enum enuOrderEvent
        ''' <summary>
        ''' 0 is enuOrderNotSubmitted, so an order whose event was never set reads as not
        ''' submitted.
        ''' </summary>
        enuOrderNotSubmitted
        enuOrderAcknowleged
        enuOrderLive
        enuOrderExecuted
        enuOrderCanceled
        enuOrderRejected
        enuOrderEnter
        enuOrderRemoved
        enuOrderPriceUpdate
        enuOrderCancelRejected
        enuOrderReplacePlaced
        enuOrderReplaceRejected
        enuOrderExecuting
        enuOrderStopped
        enuOrderSubmitted
        enuOrderPendingCancel
        enuOrderExpired
    End Enum

    Function Clone() As IOrder
    Sub CopyProperties(ByVal oOrderSource As IOrder)

    ''' <summary>
    ''' FromBinary must read the same fields in the same order and types that ToBinary writes. A
    ''' change to one side alone breaks reading of existing data.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

    Property AccountName() As String

    Property Symbol() As String

    Property Country() As String

    Property Exchange() As String

    Property SymbolType() As enuSymbolType

    Property UnderlyerSymbol() As String

    Property UnderlyerCountry() As String

    Property UnderlyerExchange() As String

    Property UnderlyerSymbolType() As enuSymbolType

    Property OptionContract() As IOption

    Property Periodicity() As enuPeriodicity
    Property Compression() As Short

    Property PriceFactor() As Double
    Property Margin() As Double

    Property Acknowledged() As Boolean
    Property Submitted() As Boolean

    Property BarSubmittedDate() As Date
    Property BarExecutedDate() As Date

    Property OrderClass() As enuOrderClass
    Property OrderAction() As enuOrderAction
    Property ExecutionDate() As Date
    Property ExecutionPrice() As Double
    Property OrderEvent() As enuOrderEvent
    Property OrderDate() As Date
    Property OrderBeingReplaced() As IOrder

    Property OrderNumber() As String

    Property OrderType() As enuOrderType

    Property LastPrice() As Double
    Property Commission() As Double
    Property TrailOffset() As Double
    Property Quantity() As Single
    Property QuantityFilledLast() As Single
    Property QuantityFilled() As Single
    Property QuantityRemaining() As Single
    Property QuantityInPosition() As Single

    Property Replaceable() As Boolean

    Property Route() As String

    Property LimitPrice() As Double
    Property StopPrice() As Double

    Property StopLossType() As Boolean

    Property TimeInForce() As enuTimeInForce
    Property TimeLimit() As Integer

    Property OrderAtTime() As Date

    Property Token() As String

    Property Message() As String

    Property MultiLeg() As Boolean
    Property NumMultiLegs() As Integer
    Property MultiLegs() As List(Of IMultiLeg)
    Property MultiLegDescription() As String

End Interface

''' <summary>
''' A collection of for interfacing with orders and their current state sorted by Ordernumber.
''' </summary>
<Guid("7B43B5A4-47B0-4049-94BB-BF7C90CFF9CA")> _
Public Interface IOrderCollection

    Sub ClearOrders()
    Sub RemoveOrder(ByVal sOrderNumber As String)

    Function ContainsOrder(ByVal sOrderNumber As String) As Boolean
    Function ContainsOrders(ByVal sAccountName As String, _
                            ByVal sSymbol As String, ByVal sCountry As String, _
                            ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Function ContainsOrdersByUnderlyer(ByVal sAccountName As String, _
                                       ByVal sSymbol As String, ByVal sCountry As String, _
                                       ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean


    ''' <summary>
    ''' The key is passed separately from oOrder, so nothing in this signature ties it to
    ''' oOrder.OrderNumber. ContainsOrder, Order and RemoveOrder look up by order number, so the
    ''' two should match.
    ''' </summary>
    Sub AddOrder(ByVal sOrderNumber As String, ByVal oOrder As IOrder)

    Function OrdersByAccount(ByVal sAccountName As String) As List(Of IOrder)
    ''' <summary>
    ''' Token gives a second way to find an order besides its order number.
    ''' </summary>
    Function OrderByToken(ByVal sOrderToken As String) As IOrder
    Function OrdersBySymbol(ByVal sAccountName As String, _
                            ByVal sSymbol As String, ByVal sCountry As String, _
                            ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As List(Of IOrder)
    ''' <summary>
    ''' This overload takes no exchange or symbol type, unlike the five-argument form.
    ''' </summary>
    Function OrdersBySymbol(ByVal sAccountName As String, _
                            ByVal sSymbol As String, ByVal sCountry As String) As List(Of IOrder)
    Function OrdersByUnderlyer(ByVal sAccountName As String, _
                               ByVal sSymbol As String, ByVal sCountry As String, _
                               ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As List(Of IOrder)
    Function ExecutedOrdersByUnderlyer(ByVal sAccountName As String, _
                                       ByVal sSymbol As String, ByVal sCountry As String, _
                                       ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                                       ByVal dStartDate As Date) As List(Of IOrder)

    ''' <summary>
    ''' Orders come back in a ByRef array with an Integer result instead of a List(Of IOrder), a
    ''' shape VB6 callers can consume.
    ''' </summary>
    Function OrdersVB6(ByVal sAccountName As String, _
                       ByVal sSymbol As String, ByVal sCountry As String, _
                       ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                       ByRef aoOrders() As IOrder) As Integer

    Function GetSymbols(ByVal sAccountName As String, _
                        ByRef asSymbols() As String, ByRef asCountries() As String, _
                        ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer

    Property Order(ByVal sOrderNumber As String) As IOrder
    ReadOnly Property Orders() As List(Of IOrder)

    ReadOnly Property NumOrders() As Integer

End Interface

''' <summary>
''' A collection of historical orders arranged by date.
''' </summary>
<Guid("69431A35-EB01-400F-B523-C5D4BE5E8C32")> _
Public Interface IOrderHistoryList

    Sub ClearOrders()
    ''' <summary>
    ''' The Integer returned here, and any from IndexOfOrder, refers to the current arrangement
    ''' and can shift once orders are added or removed.
    ''' </summary>
    Function AddOrder(ByVal oOrderHist As IOrder) As Integer
    Sub RemoveOrder(ByVal oOrderHist As IOrder)
    Sub RemoveOrderAt(ByVal nIndex As Integer)

    Function IndexOfOrder(ByVal oOrderHist As IOrder) As Integer

    Function GetOrderByNumber(ByVal sOrderNumber As String) As IOrder

    Function OrdersByAccount(ByVal sAccountNumber As String) As List(Of IOrder)

    Property Order(ByVal nIndex As Integer) As IOrder
    ReadOnly Property Orders() As List(Of IOrder)

    ReadOnly Property NumOrders() As Integer
End Interface

''' <summary>
''' Provides the notification that something has happened to the order.
''' </summary>
''' <remarks>
''' A minimal class that when seen provides the client with the indication that there has been a state change.
''' </remarks>
<Guid("62120B97-73AE-4D2A-95A9-EDE3C1DF2052")> _
Public Interface IOrderEventsNotify

    Sub OrderSubmitted(ByVal oOrder As IOrder)
    Sub OrderAcknowledged(ByVal oOrder As IOrder)
    Sub OrderExecuted(ByVal oOrder As IOrder)
    Sub OrderExecuting(ByVal oOrder As IOrder)
    Sub OrderReplacePlaced(ByVal oOrder As IOrder)
    Sub OrderReplaceRejected(ByVal oOrder As IOrder)
    Sub OrderRemoved(ByVal oOrder As IOrder)
    ''' <summary>
    ''' The error text arrives as sError alongside the order.
    ''' </summary>
    Sub OrderSubmissionError(ByVal oOrder As IOrder, ByVal sError As String)

    Sub OrderHistoryAdded(ByVal oOrder As IOrder)
    Sub OrderHistoryRemoved(ByVal oOrder As IOrder)

    ReadOnly Property Name() As String

End Interface
