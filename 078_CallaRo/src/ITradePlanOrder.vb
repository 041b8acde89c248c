Imports System
Imports System.IO
Imports System.Runtime.InteropServices

<Guid("CFFDC5EE-6D9D-447B-8CEB-FF172F93A6A7")> Public Interface ITradePlanOrder
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    ''' <summary>
    ''' BinaryWriter writes no field names or markers. This must read the same fields, in the same
    ''' types and order, that ToBinary writes.
    ''' </summary>
    Sub FromBinary(ByVal oReader As BinaryReader)

    Property OrderClass() As IOrder.enuOrderClass
    Function OrderSummary(ByVal bInTrade As Boolean, ByVal fInitialQuantity As Single, ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal bShortHand As Boolean) As String
    Function OrderSymbol(ByVal nRec As Integer, ByVal oDP As CNSDPBase) As String
    Function Clone() As ITradePlanOrder
    ''' <summary>
    ''' This interface does not inherit IComparable, so sorting a list of orders needs an explicit
    ''' comparer.
    ''' </summary>
    Function CompareTo(ByVal oTPOrder As ITradePlanOrder) As Integer
    Sub CopyOrderDetails(ByVal oTradePlanOrder As ITradePlanOrder)
    Function ValidateOrder(ByVal nCurrentStep As Integer, ByVal nCurrentCondition As Integer, ByVal nTotalSteps As Integer, ByRef sError As String) As Boolean

    Property LegID() As Integer
    Property OrderSubmitted() As Boolean
    Property OrderFilled() As Boolean
    Property OrderError() As Boolean
    Function GetOptionContract(ByVal oDP As CNSDPBase, ByVal nRec As Integer) As IOption

    Property OrderNumber() As String
    ''' <summary>
    ''' The token is stored as a String, so the = operator compares text. The same Guid written in
    ''' another case or format will not match.
    ''' </summary>
    Property OrderToken() As String 'Guid
    Property OrderEvent() As IOrder.enuOrderEvent 'Needed to find the position in AddEquityToStrategy to set it to net
    Property OrderAction() As IOrder.enuOrderAction
    Property OrderType() As IOrder.enuOrderType
    Property OrderRoute() As String
    Property OrderTIF() As IOrder.enuTimeInForce
    Property Quantity() As Single
    Property QuantityPercent() As Single '>0 if the quantity is specified in terms of a percentage of the invested units
    Property OptionRoll() As Integer 'Number of rolls from front expiration (only options): 0-Front expiration, 1-Second Month, ...
    Property OptionExpiration() As Integer 'Number of months after current month
    Property OptionITM() As Boolean
    Property OptionOffset() As IOptionable.enuMoneyOffset
    Property OptionOffsetAmount() As Single
    Property UseWeeklyOptions() As Boolean
    Property OptionContract() As IOption
    Property StopOffsetDirection() As IOrder.enuOffsetDirection
    Property StopOffsetUnit() As IOrder.enuOffsetUnit
    Property LimitOffsetDirection() As IOrder.enuOffsetDirection
    Property LimitOffsetUnit() As IOrder.enuOffsetUnit
    Property StopOffset() As Double
    Property LimitOffset() As Double
    Property ATRPeriods() As Integer

    'Information saved here for persistent tradeplans created from the chart or an indicator
    Property DateSubmitted() As Date
    ''' <summary>
    ''' Date is a value type and can never be Nothing. An unexecuted order can only be marked by a
    ''' chosen value such as Date.MinValue.
    ''' </summary>
    Property DateExecuted() As Date
    Property SubmittedPrice() As Double
    Property SubmittedStopPrice() As Double
    Property ExecutedPrice() As Double
    Property TimeLimit() As Integer

    Property Adjusting() As Boolean
    Property AdjustedOffset() As Double

    Property TriggerAtTime() As Boolean
    Property AllorNone() As Boolean
    Property TriggerTime() As Date

    'Boolean to indicate that the order was triggered using a inside order as opposed to an external order. This flag is used to execute orders within the strategy for orders that could not be sent as standing orders in the market
    Property StopTriggered() As Boolean

    Property ContractKey() As String
    Property PositionKey As String

End Interface
