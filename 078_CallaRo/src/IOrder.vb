' Defines the COM-visible contracts for trading orders. IOrder carries one order's instrument,
' prices, quantities and state, and nests enums whose many alias names collapse onto a small set
' of integer values. IOrderCollection holds orders addressed by order number and token and
' filtered by account, symbol or underlyer, while IOrderHistoryList holds orders addressed by
' position. IOrderEventsNotify is the callback surface a listener implements, receiving the
' affected IOrder with each notification. The Guid attributes from System.Runtime.InteropServices
' fix each type's COM identity, so changing one breaks clients already bound to it.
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
        ''' <summary>
        ''' enuStockFuture takes 0, so an order whose class was never set reads as enuStockFuture;
        ''' enuCall through enuSpreadB follow as 1 to 5.
        ''' </summary>
        enuStockFuture
        enuCall
        enuPut
        enuSpread
        enuSpreadA
        enuSpreadB
        ''' <summary>
        ''' eUndefined is set explicitly to -1, outside the 0 to 5 run, so it can never equal a real
        ''' class, and code that assumes a non-negative class value must check for it first.
        ''' </summary>
        eUndefined = -1
        ''' <summary>
        ''' Every member from here down is an alias assigned from one of the six base members and
        ''' adds no new value: OrderClass = Option_Put and OrderClass = enuPut are the same test,
        ''' both 2. Several names share each integer, so Enum.ToString on a stored value returns one
        ''' of them and which one is not defined; do not rely on the name for display or parsing
        ''' round-trips.
        ''' </summary>
        BUY_OPTION_MARKET = enuCall
        [CALL] = enuCall
        CallPut = enuPut
        Cash = enuStockFuture
        Combo = enuSpread
        Contract = enuSpread
        eEquityOrder = enuStockFuture
        eMultiLeg = enuSpreadB
        eOptionCoveredShort = enuPut
        eOptionNakedShort = enuCall
        ePrimary = enuPut
        EquityUnit = enuStockFuture
        eSpreadLegA = enuSpreadA
        eSpreadLegB = enuSpreadB
        eSpreadOrder = enuSpread
        eStockOrder = enuStockFuture
        kEquityClass = enuStockFuture
        kOptionClass = enuCall
        Normal = enuStockFuture
        [Option] = enuCall
        Option_ = enuCall
        Option_Call = enuCall
        Option_Put = enuPut
        OptionBased = enuCall
        OptionCall = enuCall
        OptionExit = enuPut
        OptionPut = enuPut
        Options = enuCall
        OptionSpreadBased = enuSpread
        PairDP1 = enuSpreadA
        PairDP2 = enuSpreadB
        PairPrimary = enuSpreadA
        PairSecondary = enuSpreadB
        Position = enuSpread
        PositionExit = enuStockFuture
        Price1Normal = enuSpreadA
        Price2Normal = enuSpreadB
        PUT = enuPut
        Spread = enuSpread
        SPREADA = enuSpreadA
        SPREADB = enuSpreadB
        Stock = enuStockFuture
        StockBased = enuStockFuture
        SYM = enuStockFuture
        SyntheticOptions = enuPut
        Underlyer = enuStockFuture
        Underlyer_as_of_Movement_Index = enuSpreadA
        Underlyer_as_of_Transaction_Price_Index = enuSpreadB
        WRITE_OPTION_MARKET = enuPut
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
        ''' <summary>
        ''' enuBarOpen is the last implicit member and lands on 33, which is why the explicit run
        ''' below starts at 34; an implicit member added above it would push enuBarOpen onto 34 and
        ''' collide with eMarginInterest.
        ''' </summary>
        enuBarOpen
        ''' <summary>
        ''' eMarginInterest through SpreadOrder are numbered 34 to 43 by hand, so they must stay
        ''' distinct from the implicit run above.
        ''' </summary>
        eMarginInterest = 34
        enuClosingTrade = 35
        eOco = 36
        epcOptionsStrategy = 37
        Good_Till_Cancelled_Limit_Order = 38
        Limit_Offset__OnEntry_NonPersistent = 39
        Market_at__Limit = 40
        MultiLeg = 41
        PriceBand = 42
        SpreadOrder = 43
        ''' <summary>
        ''' From BTC down every name aliases a member above and compares equal to it; epcBuyMarket,
        ''' epcSellMarket and Market all hold 11, the value of enuMarket, so an order's type cannot
        ''' record which of these names set it.
        ''' </summary>
        BTC = enuStopMarket
        Day_Cancel_After = enuMarket
        epcBuyLimit = enuLimit
        epcBuyMarket = enuMarket
        epcBuyStopLimit = enuStopLimit
        epcBuyStopMarket = enuStopMarket
        epcSellMarket = enuMarket
        epcSessionClose = enuMarketClose
        eSimpleMarketOrder = enuMarket
        kLimitOrder = enuLimit
        kStopOrder = enuStopMarket
        Limit = enuLimit
        LO = enuLimit
        Market = enuMarket
        MARKET_ONOPEN_ORDER = enuMarketOpen
        MarketOnOpen = enuMarketOpen
        nMarket = enuMarket
        NotSet = enuNoOrder
        NSEOrderTypeAllOrNothing = enuAON
        NSEOrderTypeBarOnOpen = enuBarOpen
        NSEOrderTypeConditionalLimit = enuCondOrdLimit
        NSEOrderTypeConditionalMarket = enuCondOrdMarket
        NSEOrderTypeDiscReserve = enuReserveDisc
        NSEOrderTypeDiscretionary = enuDiscretionary
        NSEOrderTypeHidden = enuHidden
        NSEOrderTypeLimit = enuLimit
        NSEOrderTypeLimitOnClose = enuLimitClose
        NSEOrderTypeLimitOnOpen = enuLimitOpen
        NSEOrderTypeLimitTrail = enuLimitTrail
        NSEOrderTypeLimitTTO = enuLimitTTO
        NSEOrderTypeMarket = enuMarket
        NSEOrderTypeMarketOnClose = enuMarketClose
        NSEOrderTypeMarketOnOpen = enuMarketOpen
        NSEOrderTypeMarketTrail = enuMarketTrail
        NSEOrderTypeMarketTTO = enuMarketTTO
        NSEOrderTypeNone = enuNoOrder
        NSEOrderTypeNormal = enuNormal
        NSEOrderTypeNOW = enuNOW
        NSEOrderTypePartial = enuPartial
        NSEOrderTypePNP = enuPNP
        NSEOrderTypeReserve = enuReserve
        NSEOrderTypeReservePEG = enuReservePEG
        NSEOrderTypeReserveTTO = enuReserveTTO
        NSEOrderTypeStopLimit = enuStopLimit
        NSEOrderTypeStopMarket = enuStopMarket
        NSEOrderTypeStopTrailing = enuStopTrail
        NSEOrderTypeStopTTO = enuStopTTO
        NSEOrderTypeThru = enuThru
        NSEOrderTypeTrailingStop = enuTrailingStop
        NSEOrderTypeTTO = enuTTOOrder
        OrderLimit = enuLimit
        OrderStop = enuStopMarket
        OrderStopLimit = enuStopLimit
        OrderTrailingStopLimit = enuTrailingStop
        Stop_Offset__OnEntry_NonPersistent = enuStopMarket
        Stop_Offset_Then_Limit_Offset_OnEntry_NonPersistent = enuStopLimit
        StopOnly = enuStopMarket
        Trail = enuTrailingStop
        TT_Protection = enuStopMarket
    End Enum

    <Guid("344EF575-8496-4D5E-A069-BB4E0274212C")> _
    Enum enuOrderAction
        ''' <summary>
        ''' enuNoAction is 0, so an order whose action was never set reads as no action rather
        ''' than a buy.
        ''' </summary>
        enuNoAction
        ''' <summary>
        ''' enuBuy to enuCover take 1 to 4, and every later name aliases one of these five; for
        ''' example Cover, eCoverShort and BUY_TO_COVER all equal 4.
        ''' </summary>
        enuBuy
        enuSell
        enuSellShort
        enuCover
        atSell = enuSell
        Buy = enuBuy
        BUY_TO_COVER = enuCover
        BuyToCover = enuCover
        Cover = enuCover
        eCoverShort = enuCover
        eExitLong = enuSell
        Entry = enuBuy
        enuEnterOpenLong = enuBuy
        enuEnterOpenShort = enuSellShort
        ''' <summary>
        ''' enuStay and NSEOrderNone alias enuNoAction (0), so they are indistinguishable from an
        ''' action that was never set.
        ''' </summary>
        enuStay = enuNoAction
        eoaBuy = enuBuy
        eoaCover = enuCover
        eoaSell = enuSell
        eoaShort = enuSellShort
        kEntry = enuBuy
        kEntryWithBracket = enuSellShort
        nBuy = enuBuy
        nBuyCover = enuCover
        nSell = enuSell
        nSellShort = enuSellShort
        NSEOrderBuy = enuBuy
        NSEOrderCover = enuCover
        NSEOrderNone = enuNoAction
        NSEOrderSell = enuSell
        NSEOrderShort = enuSellShort
        OpenLong = enuBuy
        OpenShort = enuSellShort
        OrderBuy = enuBuy
        OrderBuyToCover = enuCover
        OrderSell = enuSell
        OrderSellShort = enuSellShort
        ReverseEntry = enuCover
        Sell = enuSell
        SellShort = enuSellShort
        [Short] = enuSellShort
        ShortEntry = enuSellShort
    End Enum

    <Guid("00ADEF17-C6DE-48F8-9A48-324036ECA802")> _
    Enum enuTimeInForce
        ''' <summary>
        ''' enuNone is 0, the value an unset time in force holds.
        ''' </summary>
        enuNone
        ''' <summary>
        ''' enuDay to enuOPG take 1 to 6 in order, and the names after them only alias these;
        ''' tifGoodUntilCancel, GTC and NSEOrderTimeInForceGTC all equal 4.
        ''' </summary>
        enuDay
        enuDayNB
        enuDayPlus
        enuGTC
        enuIOC
        enuOPG
        Day = enuDay
        epcDay = enuDay
        GTC = enuGTC
        kDay = enuDay
        None = enuNone
        NSEOrderTimeInForceDay = enuDay
        NSEOrderTimeInForceDayNB = enuDayNB
        NSEOrderTimeInForceDayPlus = enuDayPlus
        NSEOrderTimeInForceGTC = enuGTC
        NSEOrderTimeInForceIOC = enuIOC
        NSEOrderTimeInForceNone = enuNone
        NSEOrderTimeInForceOPG = enuOPG
        tifGoodUntilCancel = enuGTC
    End Enum

    <Guid("1C5E165D-FD16-4049-BB18-A77B6DEE5AFE")> _
    Enum enuOffsetUnit
        ''' <summary>
        ''' enuOffsetUnitNone is 0, so an unset unit reads as none, and Absolute, Dollar, Fixed,
        ''' Last, kPrice and the other names assigned from it read exactly the same way.
        ''' </summary>
        enuOffsetUnitNone
        enuOffsetUnitATR
        enuOffsetUnitPercent
        enuOffsetUnitPoints
        enuOffsetVirtualLevel
        enuOffsetUnitPip
        enuOffsetUnitUnderlierATRs
        ''' <summary>
        ''' Day and Dollars_Option are pinned at 7 and 8, directly after enuOffsetUnitUnderlierATRs
        ''' at 6; a member inserted among the implicit ones would push that run onto 7 and collide
        ''' with Day.
        ''' </summary>
        Day = 7
        Dollars_Option = 8
        Absolute = enuOffsetUnitNone
        ATR = enuOffsetUnitATR
        BasePoint = enuOffsetUnitPoints
        Dollar = enuOffsetUnitNone
        Dollars_Share = enuOffsetUnitPoints
        ELevels = enuOffsetUnitUnderlierATRs
        ePriceValue = enuOffsetUnitNone
        Expression = enuOffsetUnitUnderlierATRs
        Fixed = enuOffsetUnitNone
        FixedCashAmount = enuOffsetUnitPoints
        kPercent = enuOffsetUnitPercent
        kPoints = enuOffsetUnitPoints
        kPrice = enuOffsetUnitNone
        Last = enuOffsetUnitNone
        LevelName = enuOffsetVirtualLevel
        LevelValue = enuOffsetUnitNone
        NSEOffsetActualValue = enuOffsetUnitNone
        NSEOffsetATRs = enuOffsetUnitATR
        NSEOffsetPct = enuOffsetUnitPercent
        NSEOffsetPIPs = enuOffsetUnitPip
        NSEOffsetPoints = enuOffsetUnitPoints
        NSEOffsetuATR = enuOffsetUnitUnderlierATRs
        NSEOffsetVirtual = enuOffsetVirtualLevel
        Percent = enuOffsetUnitPercent
        Pips = enuOffsetUnitPip
        PreviousDayAverageSpread = enuOffsetUnitUnderlierATRs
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
        ''' <summary>
        ''' Auto through towardMid are numbered 15 to 21 by hand, continuing from enuBelowFairValue
        ''' at 14, so an implicit member added above would overlap Auto.
        ''' </summary>
        Auto = 15
        AwayMid = 16
        NoChange = 17
        ToMid = 18
        ToMktDn = 19
        ToMktUp = 20
        towardMid = 21
        ''' <summary>
        ''' From Above down every name aliases a member above, and several share one value: Above,
        ''' Any, Bid, Up and NSEOffsetAboveLast are all 0, so reading the direction back cannot tell
        ''' which name was assigned.
        ''' </summary>
        Above = enuAboveClose
        Any = enuAboveClose
        Ask = enuBelowOpen
        Below = enuBelowClose
        Bid = enuAboveClose
        Cls0ATRCls0 = enuBelowFairValue
        LockLoss = enuAboveFairValue
        LockProfit = enuBelowFairValue
        NSEOffsetAboveFairValue = enuAboveFairValue
        NSEOffsetAboveHigh = enuAboveHigh
        NSEOffsetAboveLast = enuAboveClose
        NSEOffsetAboveOpen = enuAboveOpen
        NSEOffsetAbovePriorClose = enuAboveClosePrior
        NSEOffsetAbovePriorFill = enuAbovePriorFill
        NSEOffsetAbovePriorHigh = enuAboveHighPrior
        NSEOffsetBelowFairValue = enuBelowFairValue
        NSEOffsetBelowLast = enuBelowClose
        NSEOffsetBelowLow = enuBelowLow
        NSEOffsetBelowOpen = enuBelowOpen
        NSEOffsetBelowPriorClose = enuBelowClosePrior
        NSEOffsetBelowPriorFill = enuBelowPriorFill
        NSEOffsetBelowPriorLow = enuBelowLowPrior
        NSEOffsetBidAskSpread = enuBidAskSpread
        Offer = enuBelowClose
        PercentPrior = enuAboveOpen
        PreviousAsk = enuAboveClosePrior
        PreviousBid = enuBelowClosePrior
        Spread = enuBidAskSpread
        Up = enuAboveClose
    End Enum

    <Guid("D9FFC742-1919-4814-B777-55417EE05A85")> _
    Enum enuOrderEvent
        ''' <summary>
        ''' 0 is enuOrderNotSubmitted, so an order whose event was never set reads as not
        ''' submitted.
        ''' </summary>
        enuOrderNotSubmitted
        ''' <summary>
        ''' The implicit numbering follows declaration order, not the order events happen in:
        ''' enuOrderSubmitted is 14 while enuOrderLive is 2 and enuOrderExecuted is 3, so comparing
        ''' events with less-than or greater-than does not tell whether an order has progressed
        ''' further.
        ''' </summary>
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
        ''' <summary>
        ''' Unknown is set to -1, below every other value, and unlike None it does not coincide with
        ''' enuOrderNotSubmitted (0).
        ''' </summary>
        Unknown = -1
        ''' <summary>
        ''' The aliases from here down add no new states; Filled, OrderFilled and OE_OrderFill all
        ''' equal enuOrderExecuted (3), while OrderPartialFill maps to enuOrderExecuting (12).
        ''' </summary>
        ACTIVE = enuOrderLive
        EliteOrderReject = enuOrderRejected
        eoLive = enuOrderLive
        Filled = enuOrderExecuted
        None = enuOrderNotSubmitted
        NSEOrderEventAcknowledged = enuOrderAcknowleged
        NSEOrderEventCanceled = enuOrderCanceled
        NSEOrderEventCancelRejected = enuOrderCancelRejected
        NSEOrderEventEnter = enuOrderEnter
        NSEOrderEventExecuted = enuOrderExecuted
        NSEOrderEventExecuting = enuOrderExecuting
        NSEOrderEventExpired = enuOrderExpired
        NSEOrderEventLive = enuOrderLive
        NSEOrderEventNotSubmitted = enuOrderNotSubmitted
        NSEOrderEventPendingCancel = enuOrderPendingCancel
        NSEOrderEventPriceUpdate = enuOrderPriceUpdate
        NSEOrderEventRejected = enuOrderRejected
        NSEOrderEventRemoved = enuOrderRemoved
        NSEOrderEventReplacePlaced = enuOrderReplacePlaced
        NSEOrderEventReplaceRejected = enuOrderReplaceRejected
        NSEOrderEventStopped = enuOrderStopped
        NSEOrderEventSubmitted = enuOrderSubmitted
        OE_OrderFill = enuOrderExecuted
        OrderFilled = enuOrderExecuted
        OrderPartialFill = enuOrderExecuting
        Pending = enuOrderLive
        Rejected = enuOrderRejected
        Submitted = enuOrderSubmitted
        Submitting = enuOrderEnter
    End Enum

    ''' <summary>
    ''' Clone returns an IOrder and CopyProperties fills the current order from oOrderSource; the
    ''' interface does not say whether reference members such as OptionContract, OrderBeingReplaced
    ''' and MultiLegs are shared with the source or duplicated, so check the implementing class
    ''' before mutating a copy.
    ''' </summary>
    Function Clone() As IOrder
    Sub CopyProperties(ByVal oOrderSource As IOrder)

    ''' <summary>
    ''' FromBinary must read the same fields in the same order and types that ToBinary writes. A
    ''' change to one side alone breaks reading of existing data.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    ''' <summary>
    ''' BinaryReader reads sequentially from its current position, so when several orders share one
    ''' stream they must be read back in the order they were written.
    ''' </summary>
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

    ''' <summary>
    ''' AccountName, Symbol, Country, Exchange and SymbolType are the same five values that
    ''' IOrderCollection's ContainsOrders and OrdersBySymbol take as arguments.
    ''' </summary>
    Property AccountName() As String

    Property Symbol() As String

    Property Country() As String

    Property Exchange() As String

    Property SymbolType() As enuSymbolType

    ''' <summary>
    ''' The Underlyer properties repeat the symbol, country, exchange and type for the underlying
    ''' instrument, matching the arguments of OrdersByUnderlyer and ContainsOrdersByUnderlyer.
    ''' </summary>
    Property UnderlyerSymbol() As String

    Property UnderlyerCountry() As String

    Property UnderlyerExchange() As String

    Property UnderlyerSymbolType() As enuSymbolType

    Property OptionContract() As IOption

    Property Periodicity() As enuPeriodicity
    Property Compression() As Short

    Property PriceFactor() As Double
    Property Margin() As Double

    ''' <summary>
    ''' Acknowledged and Submitted are stored apart from OrderEvent, and nothing in the interface
    ''' keeps them in step, so an order can report OrderEvent = enuOrderSubmitted while Submitted is
    ''' False unless the implementation syncs them.
    ''' </summary>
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
    ''' <summary>
    ''' OrderBeingReplaced links this order to another IOrder by object reference rather than by
    ''' order number.
    ''' </summary>
    Property OrderBeingReplaced() As IOrder

    ''' <summary>
    ''' OrderNumber is the String key IOrderCollection looks orders up by. The IComparable that
    ''' IOrder inherits is what List(Of IOrder).Sort uses when no comparer is passed, so the sort
    ''' order comes from the implementing class's CompareTo.
    ''' </summary>
    Property OrderNumber() As String

    Property OrderType() As enuOrderType

    Property LastPrice() As Double
    Property Commission() As Double
    Property TrailOffset() As Double
    ''' <summary>
    ''' Each quantity property is a Single settable on its own, so the interface does not enforce
    ''' QuantityRemaining = Quantity - QuantityFilled; with Quantity 100 and QuantityFilled 40,
    ''' remaining is 60 only if the implementation sets it. Single holds about seven significant
    ''' digits, so not every whole count above 16,777,216 is representable.
    ''' </summary>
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

    ''' <summary>
    ''' MultiLeg, NumMultiLegs and MultiLegs have separate setters, so NumMultiLegs can disagree
    ''' with MultiLegs.Count unless the implementation derives one from the other.
    ''' </summary>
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
    ''' <summary>
    ''' RemoveOrder takes only the order number, so an order added under a key that differs from its
    ''' OrderNumber has to be removed by that key.
    ''' </summary>
    Sub RemoveOrder(ByVal sOrderNumber As String)

    Function ContainsOrder(ByVal sOrderNumber As String) As Boolean
    Function ContainsOrders(ByVal sAccountName As String, _
                            ByVal sSymbol As String, ByVal sCountry As String, _
                            ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    ''' <summary>
    ''' This method takes the same five arguments as ContainsOrders, so calling the wrong one of the
    ''' two still compiles; only the method chosen decides which set of order fields is compared.
    ''' </summary>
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

    ''' <summary>
    ''' The callee fills four ByRef arrays and returns an Integer, the same array-and-count shape as
    ''' OrdersVB6. In VB a ByRef argument that is not a variable, such as a property or an
    ''' expression, is passed as a temporary copy, so callers must pass plain array variables or the
    ''' results are lost.
    ''' </summary>
    Function GetSymbols(ByVal sAccountName As String, _
                        ByRef asSymbols() As String, ByRef asCountries() As String, _
                        ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer

    ''' <summary>
    ''' Order is keyed by order number like ContainsOrder and RemoveOrder, and unlike Orders and
    ''' NumOrders it has a setter as well as a getter.
    ''' </summary>
    Property Order(ByVal sOrderNumber As String) As IOrder
    ''' <summary>
    ''' ReadOnly only prevents assigning a new list; the List(Of IOrder) returned is itself mutable,
    ''' and whether changing it affects the collection depends on the implementation.
    ''' </summary>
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
    ''' <summary>
    ''' RemoveOrder takes the order object rather than a number; whether it matches by reference or
    ''' by equality depends on the implementation, so pass the same instance that was added when in
    ''' doubt.
    ''' </summary>
    Sub RemoveOrder(ByVal oOrderHist As IOrder)
    ''' <summary>
    ''' RemoveOrderAt takes a position, and positions shift after any add or remove, so fetch it
    ''' from IndexOfOrder immediately before calling.
    ''' </summary>
    Sub RemoveOrderAt(ByVal nIndex As Integer)

    Function IndexOfOrder(ByVal oOrderHist As IOrder) As Integer

    ''' <summary>
    ''' This list is addressed by position, so looking up by order number goes through
    ''' GetOrderByNumber rather than the Order property, which IOrderCollection indexes by number.
    ''' </summary>
    Function GetOrderByNumber(ByVal sOrderNumber As String) As IOrder

    Function OrdersByAccount(ByVal sAccountNumber As String) As List(Of IOrder)

    ''' <summary>
    ''' Order is indexed by position here, so an index saved before an AddOrder or RemoveOrderAt
    ''' call may point at a different order afterwards.
    ''' </summary>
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

    ''' <summary>
    ''' Each callback receives the affected order itself, so a listener reads the current
    ''' OrderEvent, quantities and prices from oOrder rather than from separate arguments.
    ''' </summary>
    Sub OrderSubmitted(ByVal oOrder As IOrder)
    Sub OrderAcknowledged(ByVal oOrder As IOrder)
    Sub OrderExecuted(ByVal oOrder As IOrder)
    Sub OrderExecuting(ByVal oOrder As IOrder)
    Sub OrderReplacePlaced(ByVal oOrder As IOrder)
    Sub OrderReplaceRejected(ByVal oOrder As IOrder)
    ''' <summary>
    ''' The callbacks do not cover every enuOrderEvent value; there is no method for states such as
    ''' enuOrderCanceled, enuOrderRejected or enuOrderExpired, so a listener tracking those must
    ''' read oOrder.OrderEvent.
    ''' </summary>
    Sub OrderRemoved(ByVal oOrder As IOrder)
    ''' <summary>
    ''' The error text arrives as sError alongside the order.
    ''' </summary>
    Sub OrderSubmissionError(ByVal oOrder As IOrder, ByVal sError As String)

    Sub OrderHistoryAdded(ByVal oOrder As IOrder)
    Sub OrderHistoryRemoved(ByVal oOrder As IOrder)

    ''' <summary>
    ''' Name is the only member here that is not a callback, and it is ReadOnly, so a caller holding
    ''' the listener can read it but not change it.
    ''' </summary>
    ReadOnly Property Name() As String

End Interface
