''' <summary>
''' How the plan manager runs a plan (written for this project, in no folder): a submitted plan is
''' active from its first step; at each step its conditions are tested on the profile's bars (an
''' order condition holds at once, a stop through its plug-in, a rule through its compiled script)
''' and the first that holds places its orders with the broker; when a condition's orders are all
''' filled (the broker's order events) the plan moves to the condition's next step, and a next
''' step of 0 (or one with no conditions) completes it. 100's CBlockTradePlans runs plans the
''' same way over a strategy's bars.
''' </summary>
Partial Public Class CTradePlanManager

    ''' <summary>Fills the broker reported before PlaceOrder gave back the order's token.</summary>
    Private ReadOnly mcolEarlyFills As New Dictionary(Of String, IOrder)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>The plans whose rules were compiled in this session.</summary>
    Private ReadOnly mcolCompiled As New HashSet(Of ITradePlan)

    ''' <summary>
    ''' Starts the plan (it becomes the active plan of its account and symbol) and runs its first
    ''' step on the profile's bars; False (and why) where it is not valid.
    ''' </summary>
    Friend Function SubmitTradePlan(ByVal oTradePlan As ITradePlan, ByVal oDP As CNSDPBase, ByVal bFromUI As Boolean, ByRef sError As String) As Boolean
        Dim nError As ITradePlan.enuValidationError
        If Not oTradePlan.ValidateForExecution(OrderSupport, oDP, IndicatorLib, enuMode.TRADE_PLAN, True, nError, sError) Then Return False
        If Not oTradePlan.Started Then
            oTradePlan.Started = True
            oTradePlan.StartDate = LastDate(oDP)
            oTradePlan.CurrentStep = 0
            oTradePlan.PreviousStep = 0
            oTradePlan.Completed = False
        End If
        oTradePlan.IdentifyLegs()
        moTradePlans.Add(oTradePlan)
        mcolCompiled.Remove(oTradePlan)
        If oDP IsNot Nothing Then moDPs(CTradePlans.Key(oTradePlan)) = oDP
        ProcessPlan(oTradePlan, oDP, bFromUI)
        Return True
    End Function

    Private Shared Function LastDate(ByVal oDP As CNSDPBase) As Date
        If oDP Is Nothing OrElse oDP.NumRec <= 0 Then Return Date.Now
        Return oDP.Date(oDP.NumRec - 1)
    End Function

    ''' <summary>
    ''' Tests the conditions of the plan's current step on the bars from the step's start; the
    ''' first that holds places its orders (a condition without orders moves the plan on at once).
    ''' </summary>
    Friend Sub ProcessPlan(ByVal oTradePlan As ITradePlan, ByVal oDP As CNSDPBase, ByVal bFromUI As Boolean)
        Dim oStep As ITradeStep, oCondition As ITradeCondition
        Dim nEndRec, nStepStartRec, nHitRec As Integer
        Dim sError As String = ""

        If oTradePlan Is Nothing OrElse Not oTradePlan.Started OrElse oTradePlan.Completed Then Exit Sub
        If oDP Is Nothing OrElse oDP.NumRec <= 0 Then Exit Sub
        If oTradePlan.CurrentStep < 0 OrElse oTradePlan.CurrentStep >= oTradePlan.Steps.Count Then Exit Sub
        nEndRec = oDP.NumRec - 1
        oStep = oTradePlan.Steps(oTradePlan.CurrentStep)
        If Not oStep.Started Then
            oStep.Started = True
            oStep.StartDate = oDP.Date(nEndRec)
            oStep.UnderlyerClose = oDP.Close(nEndRec)
        End If
        nStepStartRec = CTradePlanUtils.GetStepStartRec(oStep, oDP)
        If Not mcolCompiled.Contains(oTradePlan) Then
            If Not CVBAUtils.CompilePlan(enuMode.TRADE_PLAN, oTradePlan, sError) Then modOTError.Log("Trade plan {0}: {1}", oTradePlan.Symbol, sError)
            mcolCompiled.Add(oTradePlan)
        End If

        For nCondition As Integer = 0 To oStep.Conditions.Count - 1
            oCondition = oStep.Conditions(nCondition)
            If oCondition.ConditionMet Then
                ' Its orders are with the broker; the plan moves on once they are filled
                If ConditionFilled(oCondition) Then AdvanceStep(oTradePlan, oCondition, oDP, bFromUI)
                Exit Sub
            End If
            nHitRec = -1
            If TestCondition(oTradePlan, oCondition, oDP, nCondition, nStepStartRec, nHitRec) Then
                oCondition.ConditionMet = True
                oCondition.DateSatisfied = oDP.Date(If(nHitRec >= 0, nHitRec, nEndRec))
                If oCondition.Orders.Count = 0 Then
                    oCondition.Satisfied = True
                    AdvanceStep(oTradePlan, oCondition, oDP, bFromUI)
                ElseIf oCondition.MultiLegOrder AndAlso oCondition.Orders.Count > 1 Then
                    ProcessOrderMultiLeg(oTradePlan.AccountName, oTradePlan.InitialQuantity, nStepStartRec, nEndRec, False, oCondition.NextStep, oTradePlan, oCondition.OrdersCopy, oCondition, oDP, bFromUI)
                Else
                    For Each oOrder As ITradePlanOrder In oCondition.OrdersCopyClosingFirst
                        If Not oOrder.OrderSubmitted AndAlso Not oOrder.OrderFilled Then SubmitOrder(oTradePlan, oOrder, oDP, nEndRec, bFromUI)
                    Next
                End If
                moTradePlans.Save(oTradePlan)
                If oTradePlan.Completed = False AndAlso ConditionFilled(oCondition) Then AdvanceStep(oTradePlan, oCondition, oDP, bFromUI)
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Whether the condition holds on the bars from the step's start (nHitRec, the bar it held on):
    ''' an order condition at once; a stop or exit through its stop plug-in; a rule through its
    ''' compiled script.
    ''' </summary>
    Friend Function TestCondition(ByVal oTradePlan As ITradePlan, ByVal oCondition As ITradeCondition, ByVal oDP As CNSDPBase, ByVal nCondition As Integer, ByVal nStepStartRec As Integer, ByRef nHitRec As Integer) As Boolean
        Dim dCurrent, dNext As Double, bActive As Boolean, fThreshold As Single, nExitCode As Integer, bDirection As Boolean
        Select Case oCondition.ConditionType
            Case ITradeCondition.enuConditionType.enuOrder
                nHitRec = oDP.NumRec - 1
                Return True
            Case ITradeCondition.enuConditionType.enuVirtual, ITradeCondition.enuConditionType.enuBoth
                If oCondition.VirtualType = ITradeCondition.enuVirtualType.enuVBA Then
                    Return oCondition.TestVBA(oDP, IndicatorLib, enuMode.TRADE_PLAN, oTradePlan.CurrentStep, nCondition, nStepStartRec, Nothing, Nothing, nHitRec)
                ElseIf oCondition.Stop IsNot Nothing Then
                    Return oCondition.TestStop(oDP, IndicatorLib, oTradePlan.LongSide, Math.Max(nStepStartRec, 1), oTradePlan.GetRecentOrderLevel(oTradePlan.UnderlyerLegID, oDP, nStepStartRec),
                                               Nothing, Nothing, CTradePlanUtils.GetPositionInfo(oTradePlan, oDP).ToArray, nHitRec, dCurrent, dNext, bActive, fThreshold, nExitCode, bDirection)
                End If
        End Select
        Return False
    End Function

    Private Shared Function ConditionFilled(ByVal oCondition As ITradeCondition) As Boolean
        Return oCondition.Orders.Count > 0 AndAlso oCondition.Orders.All(Function(o) o.OrderFilled)
    End Function

    ''' <summary>
    ''' The step is done: the plan goes to the condition's next step, or is completed where that is
    ''' 0, past the plan, or a step with no conditions; orders left from earlier steps are cancelled.
    ''' </summary>
    Private Sub AdvanceStep(ByVal oTradePlan As ITradePlan, ByVal oCondition As ITradeCondition, ByVal oDP As CNSDPBase, ByVal bFromUI As Boolean)
        Dim oStep As ITradeStep = oTradePlan.Steps(oTradePlan.CurrentStep)
        Dim nNextStep As Integer = oCondition.NextStep
        Dim dNow As Date = LastDate(oDP)

        oCondition.Satisfied = True
        oStep.Completed = True
        oStep.CompletedDate = dNow
        oTradePlan.PreviousStep = oTradePlan.CurrentStep
        If nNextStep <= 0 OrElse nNextStep >= oTradePlan.Steps.Count OrElse oTradePlan.Steps(nNextStep).Conditions.Count = 0 Then
            If nNextStep > 0 AndAlso nNextStep < oTradePlan.Steps.Count Then oTradePlan.CurrentStep = nNextStep
            oTradePlan.Completed = True
            oTradePlan.CompletedDate = dNow
            If moClient IsNot Nothing Then CancelOrdersFromPriorSteps(oTradePlan)
            moTradePlans.Remove(oTradePlan)
            CLogUtils.LogIt($"{oTradePlan.Symbol}: Trade Plan completed.", CLogUtils.enuLogFrequency.Normal)
        Else
            oTradePlan.CurrentStep = nNextStep
            If moClient IsNot Nothing Then CancelOrdersFromPriorSteps(oTradePlan)
            moTradePlans.Save(oTradePlan)
            ProcessPlan(oTradePlan, oDP, bFromUI)
        End If
        RefreshSessions(oTradePlan)
    End Sub

    ''' <summary>
    ''' Places one order of the plan with the broker at the bar nRec: the symbol it trades (an
    ''' option order's contract), its quantity (its percent of the initial quantity), its levels
    ''' from its offsets, the close as the last price.
    ''' </summary>
    Friend Function SubmitOrder(ByVal oTradePlan As ITradePlan, ByVal oOrder As ITradePlanOrder, ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal bFromUI As Boolean) As Boolean
        Dim oDetails As New CTypePlaceOrderDetails
        Dim sToken As String = ""
        Dim listOrders As New List(Of ITradePlanOrder) From {oOrder}
        Dim oOption As IOption = Nothing
        Dim bSubmitted As Boolean
        Dim oFilled As IOrder = Nothing

        If moClient Is Nothing Then Return False
        If oOrder.OrderClass = IOrder.enuOrderClass.enuCall OrElse oOrder.OrderClass = IOrder.enuOrderClass.enuPut Then
            If Not GetContractFromOrder(oOrder, oTradePlan, oDP, nRec, oOption) Then
                oOrder.OrderError = True
                Return False
            End If
        End If
        With oDetails
            .sAccountName = oTradePlan.AccountName
            .sSymbol = If(oOption IsNot Nothing, oOption.Symbol, oTradePlan.Symbol)
            .OptionContract = oOption
            .nPeriodicity = oTradePlan.Periodicity
            .nCompression = oTradePlan.Compression
            .nOrderAction = oOrder.OrderAction
            .nOrderType = oOrder.OrderType
            .nOrderTIF = oOrder.OrderTIF
            .sOrderRoute = oOrder.OrderRoute
            .fQuantity = CTradePlanUtils.OrderQuantity(oOrder, oTradePlan.InitialQuantity)
            .dLastPrice = oDP.Close(nRec)
        End With
        COrderUtils.GetOrderLevels(oOrder, oDP, nRec, oTradePlan.GetRecentOrderLevel(oTradePlan.UnderlyerLegID, oDP, nRec), oDP.Close(nRec), oDetails)
        If oDetails.fQuantity <= 0 Then
            oOrder.OrderError = True
            Return False
        End If

        bSubmitted = moClient.PlaceOrder(oDetails, sToken, listOrders)
        oOrder.OrderSubmitted = bSubmitted
        oOrder.OrderError = Not bSubmitted
        oOrder.DateSubmitted = LastDate(oDP)
        oOrder.SubmittedPrice = If(oDetails.dLimitPrice > 0, oDetails.dLimitPrice, oDetails.dLastPrice)
        oOrder.SubmittedStopPrice = oDetails.dStopPrice
        If Not String.IsNullOrEmpty(sToken) Then CType(oOrder, CTradePlanOrder).msOrderToken = sToken
        CLogUtils.LogIt($"{oDetails.sSymbol}: Trade Plan order {If(bSubmitted, "submitted", "failed")} ({COrderUtils.OrderActionToString(oDetails.nOrderAction)} {oDetails.fQuantity} {COrderUtils.OrderTypeToString(oDetails.nOrderType)}, Token: {sToken})", CLogUtils.enuLogFrequency.Always)
        If Not bSubmitted AndAlso bFromUI Then
            MessageBox.Show(TL("Submitting the order for '%1' failed.", oDetails.sSymbol), TL("Order Submission Error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
        ' A fill that the broker reported while placing the order
        If Not String.IsNullOrEmpty(sToken) AndAlso mcolEarlyFills.TryGetValue(sToken, oFilled) Then
            mcolEarlyFills.Remove(sToken)
            SetOrderFilled(oOrder, oFilled)
        End If
        Return bSubmitted
    End Function

    ''' <summary>The plan order (and its plan and condition) that the broker's order is.</summary>
    Private Function FindPlanOrder(ByVal oOrder As IOrder, ByRef oTradePlan As ITradePlan, ByRef oCondition As ITradeCondition) As ITradePlanOrder
        For Each oPlan As ITradePlan In moTradePlans.Plans
            For Each oStep As ITradeStep In oPlan.Steps
                For Each oCond As ITradeCondition In oStep.Conditions
                    Dim oTPOrder As ITradePlanOrder = Nothing
                    If Not String.IsNullOrEmpty(oOrder.Token) Then oTPOrder = oCond.OrderByToken(oOrder.Token)
                    If oTPOrder Is Nothing AndAlso Not String.IsNullOrEmpty(oOrder.OrderNumber) Then oTPOrder = oCond.OrderByNumber(oOrder.OrderNumber)
                    If oTPOrder IsNot Nothing Then
                        oTradePlan = oPlan
                        oCondition = oCond
                        Return oTPOrder
                    End If
                Next
            Next
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Finds a plan's order by token (bToken) or number: its step, its index in the step's orders
    ''' and its leg.
    ''' </summary>
    Private Function FindOrderEx(ByVal oTradePlan As ITradePlan, ByVal sKey As String, ByVal bToken As Boolean, ByRef nStepIndex As Integer, ByRef nOrderIndex As Integer, ByRef nLegIndex As Integer) As Boolean
        nStepIndex = -1 : nOrderIndex = -1 : nLegIndex = -1
        If String.IsNullOrEmpty(sKey) Then Return False
        For nStep As Integer = 0 To oTradePlan.Steps.Count - 1
            Dim nIndex As Integer = 0
            For Each oCondition As ITradeCondition In oTradePlan.Steps(nStep).Conditions
                For Each oOrder As ITradePlanOrder In oCondition.Orders
                    If String.Compare(If(bToken, oOrder.OrderToken, oOrder.OrderNumber), sKey, True) = 0 Then
                        nStepIndex = nStep : nOrderIndex = nIndex : nLegIndex = oOrder.LegID
                        Return True
                    End If
                    nIndex += 1
                Next
            Next
        Next
        Return False
    End Function

    Private Sub SetOrderFilled(ByVal oTPOrder As ITradePlanOrder, ByVal oOrder As IOrder)
        oTPOrder.OrderNumber = oOrder.OrderNumber
        oTPOrder.OrderEvent = oOrder.OrderEvent
        oTPOrder.OrderFilled = True
        oTPOrder.OrderSubmitted = True
        oTPOrder.ExecutedPrice = oOrder.ExecutionPrice
        oTPOrder.DateExecuted = If(oOrder.ExecutionDate = Date.MinValue, Date.Now, oOrder.ExecutionDate)
    End Sub

#Region " Order events "

    Public Sub OrderSubmitted(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderSubmitted
        UpdateOrderState(oOrder)
    End Sub

    Public Sub OrderAcknowledged(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderAcknowledged
        UpdateOrderState(oOrder)
    End Sub

    Public Sub OrderExecuting(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderExecuting
        UpdateOrderState(oOrder)
    End Sub

    Public Sub OrderReplacePlaced(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderReplacePlaced
        UpdateOrderState(oOrder)
    End Sub

    Public Sub OrderReplaceRejected(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderReplaceRejected
        UpdateOrderState(oOrder)
    End Sub

    Public Sub OrderHistoryAdded(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderHistoryAdded
    End Sub

    Public Sub OrderHistoryRemoved(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderHistoryRemoved
    End Sub

    ''' <summary>The plan order takes the broker's number and state.</summary>
    Private Sub UpdateOrderState(ByVal oOrder As IOrder)
        Dim oTradePlan As ITradePlan = Nothing, oCondition As ITradeCondition = Nothing
        Dim oTPOrder As ITradePlanOrder = FindPlanOrder(oOrder, oTradePlan, oCondition)
        If oTPOrder Is Nothing Then Exit Sub
        oTPOrder.OrderNumber = oOrder.OrderNumber
        oTPOrder.OrderEvent = oOrder.OrderEvent
    End Sub

    ''' <summary>
    ''' A fill: the plan order is filled at the broker's price; when all the orders of its
    ''' condition are, the plan moves on.
    ''' </summary>
    Public Sub OrderExecuted(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderExecuted
        Dim oTradePlan As ITradePlan = Nothing, oCondition As ITradeCondition = Nothing
        Dim oTPOrder As ITradePlanOrder = FindPlanOrder(oOrder, oTradePlan, oCondition)
        If oTPOrder Is Nothing Then
            If Not String.IsNullOrEmpty(oOrder.Token) Then mcolEarlyFills(oOrder.Token) = oOrder
            Exit Sub
        End If
        If oOrder.QuantityFilled < oOrder.Quantity AndAlso oOrder.OrderEvent = IOrder.enuOrderEvent.OrderPartialFill Then
            oTPOrder.OrderEvent = oOrder.OrderEvent
            Exit Sub
        End If
        SetOrderFilled(oTPOrder, oOrder)
        moTradePlans.Save(oTradePlan)
        If ConditionFilled(oCondition) AndAlso oTradePlan.Steps(oTradePlan.CurrentStep).Conditions.Contains(oCondition) Then
            AdvanceStep(oTradePlan, oCondition, DPOf(oTradePlan), False)
        Else
            RefreshSessions(oTradePlan)
        End If
    End Sub

    ''' <summary>A cancelled order is no longer with the broker: it may be placed again.</summary>
    Public Sub OrderRemoved(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderRemoved
        Dim oTradePlan As ITradePlan = Nothing, oCondition As ITradeCondition = Nothing
        Dim oTPOrder As ITradePlanOrder = FindPlanOrder(oOrder, oTradePlan, oCondition)
        If oTPOrder Is Nothing OrElse oTPOrder.OrderFilled Then Exit Sub
        oTPOrder.OrderSubmitted = False
        oTPOrder.OrderEvent = oOrder.OrderEvent
        moTradePlans.Save(oTradePlan)
    End Sub

    Public Sub OrderSubmissionError(ByVal oOrder As IOrder, ByVal sError As String) Implements IOrderEventsNotify.OrderSubmissionError
        Dim oTradePlan As ITradePlan = Nothing, oCondition As ITradeCondition = Nothing
        Dim oTPOrder As ITradePlanOrder = FindPlanOrder(oOrder, oTradePlan, oCondition)
        If oTPOrder Is Nothing Then Exit Sub
        oTPOrder.OrderError = True
        oTPOrder.OrderSubmitted = False
        moTradePlans.Save(oTradePlan)
    End Sub

#End Region

    ''' <summary>The profile a plan was last run on, else the data manager's for its timeframe.</summary>
    Private Function DPOf(ByVal oTradePlan As ITradePlan) As CNSDPBase
        Dim oDP As CNSDPBase = Nothing
        If moDPs.TryGetValue(CTradePlans.Key(oTradePlan), oDP) Then Return oDP
        If moDataManager Is Nothing Then Return Nothing
        With oTradePlan
            Return moDataManager.GetDP(.Symbol, .Country, .Exchange, .SymbolType, .Periodicity, .Compression)
        End With
    End Function

    ''' <summary>Runs the active plans of that timeframe on their profiles' bars.</summary>
    Public Sub ProcessTradePlans(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements ITradePlanManager.ProcessTradePlans
        For Each oTradePlan As ITradePlan In moTradePlans.Plans
            If oTradePlan.Periodicity = nPeriodicity AndAlso oTradePlan.Compression = nCompression Then ProcessPlan(oTradePlan, DPOf(oTradePlan), False)
        Next
    End Sub

End Class
