Imports System.IO

''' <summary>
''' One order of a trade plan's condition: what to trade (the leg, its class and, for options, how
''' the contract is chosen), how (action, type, time in force, quantity or percent of the position,
''' stop and limit offsets) and what became of it (submitted, filled, the broker's order number and
''' token, prices and dates). The class was in no folder; it is written for this project from its
''' callers and from the binary layout that 079's database updates read field by field
''' (OrderDetailsFromBinary2016PR3D).
''' </summary>
Public Class CTradePlanOrder
    Implements ITradePlanOrder

    Private mnOrderClass As IOrder.enuOrderClass = IOrder.enuOrderClass.enuStockFuture
    Private mnLegID As Integer
    Private mbOrderSubmitted As Boolean
    Private mbOrderFilled As Boolean
    Private mbOrderError As Boolean
    Private msOrderNumber As String = ""
    ''' <summary>The token given to the broker with the order; CTradePlanManager sets it as it submits.</summary>
    Friend msOrderToken As String = ""
    Private mnOrderEvent As IOrder.enuOrderEvent
    Private mnOrderAction As IOrder.enuOrderAction = IOrder.enuOrderAction.Buy
    Private mnOrderType As IOrder.enuOrderType = IOrder.enuOrderType.Market
    Private msOrderRoute As String = ""
    Private mnOrderTIF As IOrder.enuTimeInForce = IOrder.enuTimeInForce.Day
    Private mfQuantity As Single
    Private mfQuantityPercent As Single
    Private mnOptionRoll As Integer
    Private mnOptionExpiration As Integer
    Private mbOptionITM As Boolean
    Private mnOptionOffset As IOptionable.enuMoneyOffset
    Private mfOptionOffsetAmount As Single
    Private mbUseWeeklyOptions As Boolean
    Private moOptionContract As IOption
    Private mnStopOffsetDirection As IOrder.enuOffsetDirection
    Private mnStopOffsetUnit As IOrder.enuOffsetUnit
    Private mnLimitOffsetDirection As IOrder.enuOffsetDirection
    Private mnLimitOffsetUnit As IOrder.enuOffsetUnit
    Private mdStopOffset As Double
    Private mdLimitOffset As Double
    Private mnATRPeriods As Integer
    Private mdDateSubmitted As Date
    Private mdDateExecuted As Date
    Private mdSubmittedPrice As Double
    Private mdSubmittedStopPrice As Double
    Private mdExecutedPrice As Double
    Private mnTimeLimit As Integer
    Private mbAdjusting As Boolean
    Private mdAdjustedOffset As Double
    Private mbTriggerAtTime As Boolean
    Private mbAllorNone As Boolean
    Private mdTriggerTime As Date
    Private mbStopTriggered As Boolean
    Private msContractKey As String = ""
    Private msPositionKey As String = ""

    Public Sub New()
        mnATRPeriods = COrderUtils.DefaultATRPeriods
    End Sub

#Region " Binary form "

    ''' <summary>
    ''' The layout that OrderDetailsFromBinary2016PR3D (079) reads; the option fields follow only for
    ''' option and combo orders, the contract only once the order was submitted.
    ''' </summary>
    Public Sub ToBinary(ByVal oWriter As BinaryWriter) Implements ITradePlanOrder.ToBinary
        oWriter.Write(CShort(mnOrderClass))
        oWriter.Write(mnLegID)
        oWriter.Write(mbOrderSubmitted)
        oWriter.Write(mbOrderFilled)
        oWriter.Write(mbOrderError)
        oWriter.Write(If(msOrderRoute, ""))
        oWriter.Write(If(msOrderToken, ""))
        oWriter.Write(If(msOrderNumber, ""))
        oWriter.Write(CShort(mnOrderEvent))
        oWriter.Write(CShort(mnOrderAction))
        oWriter.Write(CShort(mnOrderType))
        oWriter.Write(CShort(mnOrderTIF))
        oWriter.Write(mnATRPeriods)
        oWriter.Write(mnTimeLimit)
        oWriter.Write(mfQuantity)
        oWriter.Write(mfQuantityPercent)
        oWriter.Write(mdLimitOffset)
        oWriter.Write(mdStopOffset)
        oWriter.Write(mdTriggerTime.ToOADate)
        oWriter.Write(mdSubmittedStopPrice)
        oWriter.Write(CShort(mnStopOffsetDirection))
        oWriter.Write(CShort(mnStopOffsetUnit))
        oWriter.Write(CShort(mnLimitOffsetDirection))
        oWriter.Write(CShort(mnLimitOffsetUnit))
        oWriter.Write(mbTriggerAtTime)
        oWriter.Write(mbAllorNone)
        oWriter.Write(mdDateSubmitted.ToOADate)
        oWriter.Write(mdDateExecuted.ToOADate)
        oWriter.Write(mdSubmittedPrice)
        oWriter.Write(mdExecutedPrice)
        If mnOrderClass = IOrder.enuOrderClass.Option OrElse mnOrderClass = IOrder.enuOrderClass.Combo Then
            oWriter.Write(mnOptionRoll)
            oWriter.Write(mnOptionExpiration)
            oWriter.Write(mbOptionITM)
            oWriter.Write(CShort(mnOptionOffset))
            oWriter.Write(mfOptionOffsetAmount)
            oWriter.Write(mbUseWeeklyOptions)
            If mbOrderSubmitted Then
                If moOptionContract Is Nothing Then moOptionContract = New COption
                moOptionContract.ToBinary(oWriter)
            End If
        End If
    End Sub

    Public Sub FromBinary(ByVal oReader As BinaryReader) Implements ITradePlanOrder.FromBinary
        mnOrderClass = CType(oReader.ReadInt16, IOrder.enuOrderClass)
        mnLegID = oReader.ReadInt32
        mbOrderSubmitted = oReader.ReadBoolean
        mbOrderFilled = oReader.ReadBoolean
        mbOrderError = oReader.ReadBoolean
        msOrderRoute = oReader.ReadString
        msOrderToken = oReader.ReadString
        msOrderNumber = oReader.ReadString
        mnOrderEvent = CType(oReader.ReadInt16, IOrder.enuOrderEvent)
        mnOrderAction = CType(oReader.ReadInt16, IOrder.enuOrderAction)
        mnOrderType = CType(oReader.ReadInt16, IOrder.enuOrderType)
        mnOrderTIF = CType(oReader.ReadInt16, IOrder.enuTimeInForce)
        mnATRPeriods = oReader.ReadInt32
        mnTimeLimit = oReader.ReadInt32
        mfQuantity = oReader.ReadSingle
        mfQuantityPercent = oReader.ReadSingle
        mdLimitOffset = oReader.ReadDouble
        mdStopOffset = oReader.ReadDouble
        mdTriggerTime = Date.FromOADate(oReader.ReadDouble)
        mdSubmittedStopPrice = oReader.ReadDouble
        mnStopOffsetDirection = CType(oReader.ReadInt16, IOrder.enuOffsetDirection)
        mnStopOffsetUnit = CType(oReader.ReadInt16, IOrder.enuOffsetUnit)
        mnLimitOffsetDirection = CType(oReader.ReadInt16, IOrder.enuOffsetDirection)
        mnLimitOffsetUnit = CType(oReader.ReadInt16, IOrder.enuOffsetUnit)
        mbTriggerAtTime = oReader.ReadBoolean
        mbAllorNone = oReader.ReadBoolean
        mdDateSubmitted = Date.FromOADate(oReader.ReadDouble)
        mdDateExecuted = Date.FromOADate(oReader.ReadDouble)
        mdSubmittedPrice = oReader.ReadDouble
        mdExecutedPrice = oReader.ReadDouble
        If mnOrderClass = IOrder.enuOrderClass.Option OrElse mnOrderClass = IOrder.enuOrderClass.Combo Then
            mnOptionRoll = oReader.ReadInt32
            mnOptionExpiration = oReader.ReadInt32
            mbOptionITM = oReader.ReadBoolean
            mnOptionOffset = CType(oReader.ReadInt16, IOptionable.enuMoneyOffset)
            mfOptionOffsetAmount = oReader.ReadSingle
            mbUseWeeklyOptions = oReader.ReadBoolean
            If mbOrderSubmitted Then
                moOptionContract = New COption
                moOptionContract.FromBinary(oReader)
            End If
        End If
    End Sub

#End Region

    Public Function Clone() As ITradePlanOrder Implements ITradePlanOrder.Clone
        Return CType(MemberwiseClone(), CTradePlanOrder)
    End Function

    ''' <summary>
    ''' 0 when the two orders ask for the same trade (class, leg, action, type, time in force,
    ''' quantities and offsets); what became of them (submitted, filled, numbers) is not compared.
    ''' </summary>
    Public Function CompareTo(ByVal oTPOrder As ITradePlanOrder) As Integer Implements ITradePlanOrder.CompareTo
        Dim nCompare As Integer
        If oTPOrder Is Nothing Then Return 1
        nCompare = mnOrderClass.CompareTo(oTPOrder.OrderClass)
        If nCompare = 0 Then nCompare = mnLegID.CompareTo(oTPOrder.LegID)
        If nCompare = 0 Then nCompare = mnOrderAction.CompareTo(oTPOrder.OrderAction)
        If nCompare = 0 Then nCompare = mnOrderType.CompareTo(oTPOrder.OrderType)
        If nCompare = 0 Then nCompare = mnOrderTIF.CompareTo(oTPOrder.OrderTIF)
        If nCompare = 0 Then nCompare = mfQuantity.CompareTo(oTPOrder.Quantity)
        If nCompare = 0 Then nCompare = mfQuantityPercent.CompareTo(oTPOrder.QuantityPercent)
        If nCompare = 0 Then nCompare = mdStopOffset.CompareTo(oTPOrder.StopOffset)
        If nCompare = 0 Then nCompare = mdLimitOffset.CompareTo(oTPOrder.LimitOffset)
        If nCompare = 0 Then nCompare = mnStopOffsetDirection.CompareTo(oTPOrder.StopOffsetDirection)
        If nCompare = 0 Then nCompare = mnStopOffsetUnit.CompareTo(oTPOrder.StopOffsetUnit)
        If nCompare = 0 Then nCompare = mnLimitOffsetDirection.CompareTo(oTPOrder.LimitOffsetDirection)
        If nCompare = 0 Then nCompare = mnLimitOffsetUnit.CompareTo(oTPOrder.LimitOffsetUnit)
        If nCompare = 0 Then nCompare = String.Compare(msOrderRoute, oTPOrder.OrderRoute, True)
        Return nCompare
    End Function

    ''' <summary>
    ''' Takes over what the other order asks for (as CompareTo compares it), leaving this order's
    ''' state as it is.
    ''' </summary>
    Public Sub CopyOrderDetails(ByVal oTradePlanOrder As ITradePlanOrder) Implements ITradePlanOrder.CopyOrderDetails
        With oTradePlanOrder
            mnOrderClass = .OrderClass
            mnLegID = .LegID
            mnOrderAction = .OrderAction
            mnOrderType = .OrderType
            msOrderRoute = .OrderRoute
            mnOrderTIF = .OrderTIF
            mfQuantity = .Quantity
            mfQuantityPercent = .QuantityPercent
            mnOptionRoll = .OptionRoll
            mnOptionExpiration = .OptionExpiration
            mbOptionITM = .OptionITM
            mnOptionOffset = .OptionOffset
            mfOptionOffsetAmount = .OptionOffsetAmount
            mbUseWeeklyOptions = .UseWeeklyOptions
            mnStopOffsetDirection = .StopOffsetDirection
            mnStopOffsetUnit = .StopOffsetUnit
            mnLimitOffsetDirection = .LimitOffsetDirection
            mnLimitOffsetUnit = .LimitOffsetUnit
            mdStopOffset = .StopOffset
            mdLimitOffset = .LimitOffset
            mnATRPeriods = .ATRPeriods
            mnTimeLimit = .TimeLimit
            mbTriggerAtTime = .TriggerAtTime
            mbAllorNone = .AllorNone
            mdTriggerTime = .TriggerTime
        End With
    End Sub

    ''' <summary>
    ''' "Buy 100 Market Day", with the stop and limit levels the offsets give at nRec; the quantity
    ''' is the percent of the position (of the initial quantity before the trade) where one is set.
    ''' </summary>
    Public Function OrderSummary(ByVal bInTrade As Boolean, ByVal fInitialQuantity As Single, ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal bShortHand As Boolean) As String Implements ITradePlanOrder.OrderSummary
        Dim sSummary As String
        Dim fQuantity As Single
        Dim oDetails As CTypePlaceOrderDetails = Nothing

        If mfQuantityPercent > 0 Then
            fQuantity = CSng(Math.Round(fInitialQuantity * mfQuantityPercent / 100.0!))
        Else
            fQuantity = mfQuantity
        End If
        If bShortHand Then
            sSummary = COrderUtils.OrderActionToString(mnOrderAction) & " " & CStr(fQuantity) & " " & COrderUtils.OrderAbbreviation(mnOrderType)
        Else
            sSummary = COrderUtils.OrderActionToString(mnOrderAction) & " " & CStr(fQuantity) & " " & COrderUtils.OrderTypeToString(mnOrderType) & " " & COrderUtils.OrderTIFToString(mnOrderTIF)
        End If
        If mnOrderClass = IOrder.enuOrderClass.Option AndAlso moOptionContract IsNot Nothing Then
            sSummary &= " " & moOptionContract.Symbol
        End If
        If oDP IsNot Nothing AndAlso nRec > 1 AndAlso nRec < oDP.NumRec Then
            COrderUtils.GetOrderLevels(Me, oDP, nRec, 0, oDP.Close(nRec), oDetails)
            If oDetails IsNot Nothing Then
                If COrderUtils.IsStopOrder(mnOrderType) AndAlso oDetails.dStopPrice > 0 Then sSummary &= " " & TL("Stop") & " " & CUtility.FormatPrice(oDetails.dStopPrice)
                If COrderUtils.IsLimitOrder(mnOrderType) AndAlso oDetails.dLimitPrice > 0 Then sSummary &= " " & TL("Limit") & " " & CUtility.FormatPrice(oDetails.dLimitPrice)
            End If
        End If
        Return sSummary
    End Function

    ''' <summary>
    ''' The symbol the order trades at nRec: the option contract's for an option order, else the
    ''' profile's (the first or second leg's of a pair for spread legs A and B).
    ''' </summary>
    Public Function OrderSymbol(ByVal nRec As Integer, ByVal oDP As CNSDPBase) As String Implements ITradePlanOrder.OrderSymbol
        Dim oOption As IOption
        If oDP Is Nothing Then Return ""
        Select Case mnOrderClass
            Case IOrder.enuOrderClass.enuCall, IOrder.enuOrderClass.enuPut
                oOption = GetOptionContract(oDP, nRec)
                If oOption IsNot Nothing Then Return oOption.Symbol
                Return oDP.Symbol
            Case Else
                Return oDP.Symbol
        End Select
    End Function

    ''' <summary>
    ''' The contract the order holds; else, for an option order, the one the option settings pick
    ''' from the profile's chain at nRec (as modOptionsUtils chooses for a generic plan).
    ''' </summary>
    Public Function GetOptionContract(ByVal oDP As CNSDPBase, ByVal nRec As Integer) As IOption Implements ITradePlanOrder.GetOptionContract
        If moOptionContract IsNot Nothing Then Return moOptionContract
        If mnOrderClass <> IOrder.enuOrderClass.enuCall AndAlso mnOrderClass <> IOrder.enuOrderClass.enuPut Then Return Nothing
        If oDP Is Nothing OrElse Not oDP.SupportsOptions OrElse oDP.OptionData Is Nothing Then Return Nothing
        Return CTradePlanUtils.FindOptionContract(Me, oDP, nRec)
    End Function

    ''' <summary>
    ''' An order needs an action and a quantity (or percent) and, for stop and limit orders, an
    ''' offset; a time-triggered order needs its time.
    ''' </summary>
    Public Function ValidateOrder(ByVal nCurrentStep As Integer, ByVal nCurrentCondition As Integer, ByVal nTotalSteps As Integer, ByRef sError As String) As Boolean Implements ITradePlanOrder.ValidateOrder
        If mfQuantity <= 0 AndAlso mfQuantityPercent <= 0 Then
            sError = TL("Step %1, condition %2: the order has no quantity.", nCurrentStep + 1, nCurrentCondition + 1)
            Return False
        End If
        If mnOrderType = IOrder.enuOrderType.NotSet Then
            sError = TL("Step %1, condition %2: the order has no order type.", nCurrentStep + 1, nCurrentCondition + 1)
            Return False
        End If
        If mbTriggerAtTime AndAlso mdTriggerTime = Date.MinValue Then
            sError = TL("Step %1, condition %2: the order has no trigger time.", nCurrentStep + 1, nCurrentCondition + 1)
            Return False
        End If
        Return True
    End Function

#Region " Properties "

    Public Property OrderClass() As IOrder.enuOrderClass Implements ITradePlanOrder.OrderClass
        Get
            Return mnOrderClass
        End Get
        Set(value As IOrder.enuOrderClass)
            mnOrderClass = value
        End Set
    End Property
    Public Property LegID() As Integer Implements ITradePlanOrder.LegID
        Get
            Return mnLegID
        End Get
        Set(value As Integer)
            mnLegID = value
        End Set
    End Property
    Public Property OrderSubmitted() As Boolean Implements ITradePlanOrder.OrderSubmitted
        Get
            Return mbOrderSubmitted
        End Get
        Set(value As Boolean)
            mbOrderSubmitted = value
        End Set
    End Property
    Public Property OrderFilled() As Boolean Implements ITradePlanOrder.OrderFilled
        Get
            Return mbOrderFilled
        End Get
        Set(value As Boolean)
            mbOrderFilled = value
        End Set
    End Property
    Public Property OrderError() As Boolean Implements ITradePlanOrder.OrderError
        Get
            Return mbOrderError
        End Get
        Set(value As Boolean)
            mbOrderError = value
        End Set
    End Property
    Public Property OrderNumber() As String Implements ITradePlanOrder.OrderNumber
        Get
            Return msOrderNumber
        End Get
        Set(value As String)
            msOrderNumber = value
        End Set
    End Property
    Public Property OrderToken() As String Implements ITradePlanOrder.OrderToken
        Get
            Return msOrderToken
        End Get
        Set(value As String)
            msOrderToken = value
        End Set
    End Property
    Public Property OrderEvent() As IOrder.enuOrderEvent Implements ITradePlanOrder.OrderEvent
        Get
            Return mnOrderEvent
        End Get
        Set(value As IOrder.enuOrderEvent)
            mnOrderEvent = value
        End Set
    End Property
    Public Property OrderAction() As IOrder.enuOrderAction Implements ITradePlanOrder.OrderAction
        Get
            Return mnOrderAction
        End Get
        Set(value As IOrder.enuOrderAction)
            mnOrderAction = value
        End Set
    End Property
    Public Property OrderType() As IOrder.enuOrderType Implements ITradePlanOrder.OrderType
        Get
            Return mnOrderType
        End Get
        Set(value As IOrder.enuOrderType)
            mnOrderType = value
        End Set
    End Property
    Public Property OrderRoute() As String Implements ITradePlanOrder.OrderRoute
        Get
            Return msOrderRoute
        End Get
        Set(value As String)
            msOrderRoute = value
        End Set
    End Property
    Public Property OrderTIF() As IOrder.enuTimeInForce Implements ITradePlanOrder.OrderTIF
        Get
            Return mnOrderTIF
        End Get
        Set(value As IOrder.enuTimeInForce)
            mnOrderTIF = value
        End Set
    End Property
    Public Property Quantity() As Single Implements ITradePlanOrder.Quantity
        Get
            Return mfQuantity
        End Get
        Set(value As Single)
            mfQuantity = value
        End Set
    End Property
    Public Property QuantityPercent() As Single Implements ITradePlanOrder.QuantityPercent
        Get
            Return mfQuantityPercent
        End Get
        Set(value As Single)
            mfQuantityPercent = value
        End Set
    End Property
    Public Property OptionRoll() As Integer Implements ITradePlanOrder.OptionRoll
        Get
            Return mnOptionRoll
        End Get
        Set(value As Integer)
            mnOptionRoll = value
        End Set
    End Property
    Public Property OptionExpiration() As Integer Implements ITradePlanOrder.OptionExpiration
        Get
            Return mnOptionExpiration
        End Get
        Set(value As Integer)
            mnOptionExpiration = value
        End Set
    End Property
    Public Property OptionITM() As Boolean Implements ITradePlanOrder.OptionITM
        Get
            Return mbOptionITM
        End Get
        Set(value As Boolean)
            mbOptionITM = value
        End Set
    End Property
    Public Property OptionOffset() As IOptionable.enuMoneyOffset Implements ITradePlanOrder.OptionOffset
        Get
            Return mnOptionOffset
        End Get
        Set(value As IOptionable.enuMoneyOffset)
            mnOptionOffset = value
        End Set
    End Property
    Public Property OptionOffsetAmount() As Single Implements ITradePlanOrder.OptionOffsetAmount
        Get
            Return mfOptionOffsetAmount
        End Get
        Set(value As Single)
            mfOptionOffsetAmount = value
        End Set
    End Property
    Public Property UseWeeklyOptions() As Boolean Implements ITradePlanOrder.UseWeeklyOptions
        Get
            Return mbUseWeeklyOptions
        End Get
        Set(value As Boolean)
            mbUseWeeklyOptions = value
        End Set
    End Property
    Public Property OptionContract() As IOption Implements ITradePlanOrder.OptionContract
        Get
            Return moOptionContract
        End Get
        Set(value As IOption)
            moOptionContract = value
        End Set
    End Property
    Public Property StopOffsetDirection() As IOrder.enuOffsetDirection Implements ITradePlanOrder.StopOffsetDirection
        Get
            Return mnStopOffsetDirection
        End Get
        Set(value As IOrder.enuOffsetDirection)
            mnStopOffsetDirection = value
        End Set
    End Property
    Public Property StopOffsetUnit() As IOrder.enuOffsetUnit Implements ITradePlanOrder.StopOffsetUnit
        Get
            Return mnStopOffsetUnit
        End Get
        Set(value As IOrder.enuOffsetUnit)
            mnStopOffsetUnit = value
        End Set
    End Property
    Public Property LimitOffsetDirection() As IOrder.enuOffsetDirection Implements ITradePlanOrder.LimitOffsetDirection
        Get
            Return mnLimitOffsetDirection
        End Get
        Set(value As IOrder.enuOffsetDirection)
            mnLimitOffsetDirection = value
        End Set
    End Property
    Public Property LimitOffsetUnit() As IOrder.enuOffsetUnit Implements ITradePlanOrder.LimitOffsetUnit
        Get
            Return mnLimitOffsetUnit
        End Get
        Set(value As IOrder.enuOffsetUnit)
            mnLimitOffsetUnit = value
        End Set
    End Property
    Public Property StopOffset() As Double Implements ITradePlanOrder.StopOffset
        Get
            Return mdStopOffset
        End Get
        Set(value As Double)
            mdStopOffset = value
        End Set
    End Property
    Public Property LimitOffset() As Double Implements ITradePlanOrder.LimitOffset
        Get
            Return mdLimitOffset
        End Get
        Set(value As Double)
            mdLimitOffset = value
        End Set
    End Property
    Public Property ATRPeriods() As Integer Implements ITradePlanOrder.ATRPeriods
        Get
            Return mnATRPeriods
        End Get
        Set(value As Integer)
            mnATRPeriods = value
        End Set
    End Property
    Public Property DateSubmitted() As Date Implements ITradePlanOrder.DateSubmitted
        Get
            Return mdDateSubmitted
        End Get
        Set(value As Date)
            mdDateSubmitted = value
        End Set
    End Property
    Public Property DateExecuted() As Date Implements ITradePlanOrder.DateExecuted
        Get
            Return mdDateExecuted
        End Get
        Set(value As Date)
            mdDateExecuted = value
        End Set
    End Property
    Public Property SubmittedPrice() As Double Implements ITradePlanOrder.SubmittedPrice
        Get
            Return mdSubmittedPrice
        End Get
        Set(value As Double)
            mdSubmittedPrice = value
        End Set
    End Property
    Public Property SubmittedStopPrice() As Double Implements ITradePlanOrder.SubmittedStopPrice
        Get
            Return mdSubmittedStopPrice
        End Get
        Set(value As Double)
            mdSubmittedStopPrice = value
        End Set
    End Property
    Public Property ExecutedPrice() As Double Implements ITradePlanOrder.ExecutedPrice
        Get
            Return mdExecutedPrice
        End Get
        Set(value As Double)
            mdExecutedPrice = value
        End Set
    End Property
    Public Property TimeLimit() As Integer Implements ITradePlanOrder.TimeLimit
        Get
            Return mnTimeLimit
        End Get
        Set(value As Integer)
            mnTimeLimit = value
        End Set
    End Property
    Public Property Adjusting() As Boolean Implements ITradePlanOrder.Adjusting
        Get
            Return mbAdjusting
        End Get
        Set(value As Boolean)
            mbAdjusting = value
        End Set
    End Property
    Public Property AdjustedOffset() As Double Implements ITradePlanOrder.AdjustedOffset
        Get
            Return mdAdjustedOffset
        End Get
        Set(value As Double)
            mdAdjustedOffset = value
        End Set
    End Property
    Public Property TriggerAtTime() As Boolean Implements ITradePlanOrder.TriggerAtTime
        Get
            Return mbTriggerAtTime
        End Get
        Set(value As Boolean)
            mbTriggerAtTime = value
        End Set
    End Property
    Public Property AllorNone() As Boolean Implements ITradePlanOrder.AllorNone
        Get
            Return mbAllorNone
        End Get
        Set(value As Boolean)
            mbAllorNone = value
        End Set
    End Property
    Public Property TriggerTime() As Date Implements ITradePlanOrder.TriggerTime
        Get
            Return mdTriggerTime
        End Get
        Set(value As Date)
            mdTriggerTime = value
        End Set
    End Property
    Public Property StopTriggered() As Boolean Implements ITradePlanOrder.StopTriggered
        Get
            Return mbStopTriggered
        End Get
        Set(value As Boolean)
            mbStopTriggered = value
        End Set
    End Property
    Public Property ContractKey() As String Implements ITradePlanOrder.ContractKey
        Get
            Return msContractKey
        End Get
        Set(value As String)
            msContractKey = value
        End Set
    End Property
    Public Property PositionKey() As String Implements ITradePlanOrder.PositionKey
        Get
            Return msPositionKey
        End Get
        Set(value As String)
            msPositionKey = value
        End Set
    End Property

#End Region

End Class
