' One condition inside a trade plan. It classifies itself by ConditionType and VirtualType, holds
' orders that can be looked up by number or by token, and tests stops per bar or per tick. It also
' evaluates scripted rules, plots itself and summarizes its orders as text. ToBinary needs only a
' writer, but FromBinary and Clone also need the stop collection and an IOTUtility, so whoever
' reads or copies a condition must supply that context.
Imports System
Imports System.IO
Imports System.Collections
Imports System.Collections.Generic
Imports System.Runtime.InteropServices

<Guid("59CAFB88-A64F-4E8C-9F5A-2783DECC4A43")> Public Interface ITradeCondition
    ''' <summary>
    ''' Every member after the first four is an alias. For example, eExit, [Exit] and tcBroker all
    ''' equal enuBoth (3) and compare equal to it. Enum.ToString on a shared value may return any of
    ''' its names, so store the number or a base name rather than rely on a text round trip.
    ''' </summary>
    <Guid("88EB8626-938E-44CC-84AE-C2252932013C")> Enum enuConditionType
        ''' <summary>
        ''' Base values are numbered implicitly 0 to 3. Inserting a member among them renumbers the
        ''' later ones and every alias tied to them, which changes any stored values.
        ''' </summary>
        enuUndefined
        enuVirtual
        enuOrder
        enuBoth
        Always = enuOrder
        Both = enuBoth
        BreakOutCancelCondition = enuBoth
        BreakOutCondition = enuOrder
        Conditional = enuOrder
        ConditionTypeEntry = enuVirtual
        ConditionTypeExits = enuBoth
        CONDTYPE_BOTH = enuBoth
        CONDTYPE_NONE = enuUndefined
        CONDTYPE_ORDER = enuOrder
        CONDTYPE_STOP = enuVirtual
        eEntry = enuOrder
        eExit = enuBoth
        eFilter = enuVirtual
        EnterTradeAndExitTradeOrClause = enuBoth
        EnterTradeOptional = enuOrder
        Entry = enuVirtual
        ENTRY_CONDITION = enuVirtual
        enuCanAdd = enuBoth
        enuCanBegin = enuOrder
        enuNone = enuUndefined
        eStop = enuVirtual
        Executes = enuOrder
        [Exit] = enuBoth
        EXIT_CONDITION = enuBoth
        ExitCondition = enuBoth
        ExitTrade = enuVirtual
        Expires = enuBoth
        kMarketOrder = enuOrder
        kStopOrder = enuVirtual
        LimitCondition = enuUndefined
        LimitStopCondition = enuVirtual
        NoCondition = enuUndefined
        None = enuUndefined
        NSEConditionLogical = enuBoth
        Order = enuOrder
        OrderCondition = enuOrder
        PriceBand = enuBoth
        RealTime = enuVirtual
        Stability = enuVirtual
        StartCondition = enuOrder
        [Stop] = enuVirtual
        StopCondition = enuVirtual
        tcBroker = enuBoth
        tcDisabled = enuUndefined
        tcOrderEntry = enuOrder
        tcTradeManagement = enuVirtual
        TP_IF_PRICE_STOP_BREACHES_RANGE = enuBoth
        TP_IF_PRICE_STOP_WITHIN_RANGE = enuVirtual
        tpSimpleEntry = enuOrder
        tpSimpleManual = enuUndefined
        tpSimpleNotify = enuBoth
        tpSimpleStop = enuVirtual
        TradeConditionEntryStop = enuOrder
        TradeConditionInvalid = enuUndefined
        TradeConditionStops = enuVirtual
        TradeConditionStopsEntryStop = enuBoth
    End Enum

    ''' <summary>
    ''' Because enuNone is -1, automatic numbering gives enuStop 0, enuIndicator 1, enuSystem 2 and
    ''' enuVBA 3. DotNet, kOmniScript and VirtualScript therefore all equal 3, and a
    ''' zero-initialized field of this type reads as enuStop, not enuNone.
    ''' </summary>
    <Guid("74E652B8-06D7-43DB-A90F-4E6EB038554E")> Enum enuVirtualType
        enuNone = -1
        enuStop
        enuIndicator
        enuSystem
        enuVBA
        DotNet = enuVBA
        eStop = enuStop
        kBaseStop = enuStop
        kLimit = enuVBA
        kOmniScript = enuVBA
        kVirtualNone = enuNone
        None = enuNone
        NoVirtualType = enuNone
        RealCondition = enuNone
        [Stop] = enuStop
        Stop_ = enuStop
        StopVirtualTime = enuStop
        Strategy = enuSystem
        Unknown = enuVBA
        VBAScript = enuVBA
        viNone = enuNone
        VIRTUAL_NONE = enuNone
        VirtualNone = enuNone
        VirtualScript = enuVBA
        vtInHouseStop = enuStop
    End Enum

    ''' <summary>
    ''' Parameter names and values are parallel arrays, with nNumParams as their count. Copying the
    ''' structure copies only the array references, so the copy and the original share the same
    ''' array elements.
    ''' </summary>
    <Guid("143DF53C-3E74-4C17-BE7A-D24367675019")> Structure TypeStopInfo
        Public sName As String
        Public nNumParams As Integer
        Public asParamNames() As String
        Public afParamValues() As Single
        Public nEntryCalcOption As INorriVo.enuEntryCalcOptions
        Public bUseClosePrice As Boolean
        Public nUnit As enuPriceUnit
    End Structure

    Sub ToBinary(ByVal oWriter As BinaryWriter)
    ''' <summary>
    ''' BinaryReader carries no field markers, so values must be read in exactly the order ToBinary
    ''' wrote them.
    ''' </summary>
    Sub FromBinary(ByVal oReader As BinaryReader, ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility)

    Function Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oSystemPlot As CSystemPlotBase, ByVal oDisplaySettings As INSDisplaySettings, ByVal anLongScore() As Short, ByVal anShortScore() As Short, ByRef oStopPlotInfo As CStopPlotInfo) As Boolean

    Function Clone(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As ITradeCondition

    Function CompareTo(ByVal oTradeCondition As ITradeCondition, ByVal bInvertVBAFormulae As Boolean) As Integer

    ''' <summary>
    ''' Results come back through seven ByRef parameters besides the Boolean. Here bActive precedes
    ''' fThreshold, while TestTickStop puts fThreshold first, so positional argument lists cannot be
    ''' copied between the two.
    ''' </summary>
    Function TestStop(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal bLong As Boolean, ByVal nEntryRec As Integer, ByVal dRecentOrderLevel As Double, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByVal aoPositions() As CPositionInfo, ByRef nExitRec As Integer, ByRef dCurrrentStopLevel As Double, ByRef dNextStopLevel As Double, ByRef bActive As Boolean, ByRef fThreshold As Single, ByRef nExitCode As Integer, ByRef bDirection As Boolean) As Boolean
    ''' <summary>
    ''' Adds dCurrentClose as an input and reports nActiveBar in place of an exit code and
    ''' direction.
    ''' </summary>
    Function TestTickStop(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal bLong As Boolean, ByVal nEntryRec As Integer, ByVal dRecentOrderLevel As Double, ByVal dCurrentClose As Double, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByVal aoPositions() As CPositionInfo, ByRef nExitRec As Integer, ByRef dCurrentStopLevel As Double, ByRef dNextStopLevel As Double, ByRef fThreshold As Single, ByRef bActive As Boolean, ByRef nActiveBar As Integer) As Boolean

    Function TestVBA(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nMode As enuMode, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nEntryRec As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short, ByRef nExitRec As Integer) As Boolean
    ''' <summary>
    ''' The two overloads differ by nEntryRec and ByRef nExitRec. This one returns one Boolean plus
    ''' the exit record; the next returns a Boolean array with no entry or exit record.
    ''' </summary>
    Function TestVBA_Strategy(ByVal sStrategyName As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nEntryRec As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short, ByRef nExitRec As Integer) As Boolean
    Function TestVBA_Strategy(ByVal sStrategyName As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short) As Boolean()

    Function ConditionSummary() As String
    Function OrdersSummary(ByVal bInTrade As Boolean, ByVal fInitialQuantity As Single, ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal bShortHand As Boolean) As String
    ''' <summary>
    ''' The condition's own step and condition indexes and the total step count are passed in,
    ''' because nothing in this interface gives a condition its position.
    ''' </summary>
    Function ValidateCondition(ByVal nCurrentStep As Integer, ByVal nCurrentCondition As Integer, ByVal nTotalSteps As Integer, ByVal bCustom As Boolean, ByRef sError As String) As Boolean

    Property ConditionType() As enuConditionType
    Property VirtualType() As enuVirtualType
    Property ConditionMet() As Boolean 'If the virtual order has been met
    Property Satisfied() As Boolean 'If the virtual order has been met
    Property DateSatisfied() As Date
    Property DateModified() As Date
    ''' <summary>
    ''' PriorDateModified and PriorModifiedEntry are independent read-write values; nothing in the
    ''' interface links them to DateModified or ModifiedEntry.
    ''' </summary>
    Property PriorDateModified() As Date
    Sub RefreshStopInfo()

    Property Adjusting() As Boolean
    Property AdjustedOffset() As Double
    Property ModifiedEntry() As Double
    Property PriorModifiedEntry() As Double

    ''' <summary>
    ''' Stop and Exit are Visual Basic keywords, which is why they are bracketed here and in the
    ''' enumeration.
    ''' </summary>
    Property [Stop]() As CStopBase
    Property StopInfo() As TypeStopInfo
    Property NextStep() As Integer 'Step where next trade will take place

    Property VBARule() As String
    Property StopAlwaysActive() As Boolean
    Property SimBasedTesting() As Boolean
    Property TestStopDuringTradingSession() As Boolean

    Property Saved() As Boolean

    Function NeedsCurrentData() As Boolean
    Function HasAdjustableOrders() As Boolean
    ''' <summary>
    ''' Orders have two separate keys, OrderNumber and OrderToken of ITradePlanOrder, and each key
    ''' has its own lookup and removal method, so use the matching pair.
    ''' </summary>
    Function OrderByNumber(ByVal sOrderNumber As String) As ITradePlanOrder
    Function OrderByToken(ByVal sOrderNumber As String) As ITradePlanOrder
    Sub RemoveOrderByNumber(ByVal sOrderNumber As String)
    Sub RemoveOrderByToken(ByVal sOrderToken As String)
    Function SubmittedOrders() As List(Of ITradePlanOrder)
    Function ExecutedOrders() As List(Of ITradePlanOrder)
    Function LegOrders(nLegID As Integer) As List(Of ITradePlanOrder)
    Function Orders() As List(Of ITradePlanOrder)
    Function OrdersCopy() As List(Of ITradePlanOrder)
    Function OrdersCopyOpeningFirst() As List(Of ITradePlanOrder)
    Function OrdersCopyClosingFirst() As List(Of ITradePlanOrder)
    Function OrdersCopyLongFirst() As List(Of ITradePlanOrder)
    Sub Clean()

    'Open orders in condition as a group as a multi-legged order
    Property MultiLegOrder() As Boolean
    ''' <summary>
    ''' The grouped order's type, TIF, offset unit and offset direction use the same IOrder
    ''' enumerations as single orders; MultiLegOrderLevel is read together with
    ''' MultiLegOrderLevelUnit.
    ''' </summary>
    Property MultiLegOrderType() As IOrder.enuOrderType
    Property MultiLegOrderTIF() As IOrder.enuTimeInForce
    Property MultiLegOrderLevel() As Double
    Property MultiLegOrderLevelUnit() As IOrder.enuOffsetUnit
    Property MultiLegOffsetDirection() As IOrder.enuOffsetDirection
    Property MultiLegTimeLimit() As Integer

End Interface
