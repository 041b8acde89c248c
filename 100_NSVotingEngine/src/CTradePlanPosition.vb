' Two plain data classes with only public fields and no methods: CTradePlanPosition describes one
' position, and CTradePlanData gathers the state of one trade plan, including its positions held
' in an Integer-keyed SortedList.
Option Strict On
Option Explicit On

Imports CallaRo

''' <summary>
''' Every field starts at its default (Nothing, zero or False) until it is assigned, since the class
''' has no constructor or logic.
''' </summary>
Friend Class CTradePlanPosition
	Public sSymbol As String
	Public sCountry As String
	Public sExchange As String
	Public nSymbolType As enuSymbolType
	Public oSymbolX As CSymbolX
	Public oProfitData As IProfitData
	Public nLegID As Integer
	Public nOrderClass As IOrder.enuOrderClass
	Public fClosableQuantity As Single
	Public fPrevOrderPrice As Single
	Public fLastOrderPrice As Single
	Public fUnderlyerAtEntry As Single
	Public nLastOrderRec As Integer
	''' <summary>
	''' These arrays are declared without bounds, so they stay Nothing until they are assigned or
	''' ReDim'd.
	''' </summary>
	Public afReturnNet() As Single
	Public afReturnGross() As Single
	Public afTimeWidth() As Single
	Public afAmountInvested() As Single
	Public nNumPlanExits As Integer
	Public nExpirationRec As Integer
	Public dEntryPrice As Double
	Public nNumOrders As Integer
End Class

Friend Class CTradePlanData
	Public oBasePlan As ITradePlan
	Public oTradePlan As ITradePlan
	Public oCurrentStep As ITradeStep
	Public oCurrentCondition As ITradeCondition
	Public oDP As CNSDPBase
	Public oOTDP As IOTDP
	Public oStrategyOrder As COrderStrategy
	''' <summary>
	''' SortedList keeps entries in ascending key order; Add with a key already present throws
	''' ArgumentException, while assigning through the indexer replaces the entry.
	''' </summary>
	Public colPositions As SortedList(Of Integer, CTradePlanPosition)
	Public colOptionData As SortedList(Of Integer, IOptionContract)
	Public tCommissions As TypeTradeCommissions
	Public aoPositions() As CPositionInfo
	Public bAnyOpenPosition As Boolean
	Public bCancelledEntry As Boolean
	Public bExpired As Boolean
	Public bLossStop As Boolean
	Public bPositionStop As Boolean
	Public bDirection As Boolean
	Public dCurrentVirtualLevel As Double
	Public dCurrentOrderLevel As Double
	Public dStopPrice As Double
	Public dLimitPrice As Double
	Public dMarketStopPrice As Double
	''' <summary>
	''' Nothing until assigned, like the other unbounded arrays in these classes.
	''' </summary>
	Public anShortScore() As Short
	Public anLongScore() As Short
	Public nPrevStep As Integer
	Public nUnderlyerLegID As Integer
	Public nSigRec As Integer
	Public nVirtualExecutedRec As Integer
	Public nVirtualExitCode As Integer
	Public nOrderExecutedRec As Integer
	Public nTimeoutRec As Integer
	Public nNextStep As Integer
	Public nStartRec As Integer
	Public nEndRec As Integer
	Public nRec As Integer
	Public nPlotEndRec As Integer
	Public nNumBarsPerYear As Integer
	Public nNumPlanOrders As Integer
	Public nFinalExitRec As Integer
	Public nFinalExitCode As Integer
	Public fEntryValue As Single
	Public sCondition As String
	Public sUniqueID As String
	Public sStrategyName As String
	''' <summary>
	''' Separate from the same-named field on each CTradePlanPosition; nothing here keeps the two in
	''' step.
	''' </summary>
	Public fUnderlyerAtEntry As Single
End Class
