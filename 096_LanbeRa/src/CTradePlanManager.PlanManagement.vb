''' <summary>
''' The rest of ITradePlanManager (in no folder; written for this project): looking plans up,
''' making plans (from a chart, a strategy, a fulcrum, a basket), closing them, their orders and
''' stops, validation, the option finder and chain, baskets and throttles, and the calls of the
''' host's charts. The charts are the host's and are not rebuilt: the drawing calls draw nothing.
''' </summary>
Partial Public Class CTradePlanManager

#Region " Looking plans up "

    Public WriteOnly Property BrokerageDB() As Object Implements ITradePlanManager.BrokerageDB
        Set(value As Object)
            moBrokerageDB = TryCast(value, dao.Database)
            moTradePlans = New CTradePlans(If(moClient Is Nothing, "", moClient.Broker), If(moClient Is Nothing, Nothing, moBrokerageDB))
            If moClient IsNot Nothing Then moTradePlans.Load(Stops, moOTUtility)
        End Set
    End Property

    Public Function HasActiveTradePlan(ByVal sAccount As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean Implements ITradePlanManager.HasActiveTradePlan
        Return moTradePlans.Item(sAccount, sSymbol, sCountry, sExchange, nSymbolType) IsNot Nothing
    End Function

    Public Function NumActiveTradeplans(ByVal sAccountName As String) As Integer Implements ITradePlanManager.NumActiveTradeplans
        Return moTradePlans.Plans.Where(Function(p) String.Compare(p.AccountName, sAccountName, True) = 0).Count
    End Function

    Public Function ActiveTradeplanSymbols(ByVal sAccountName As String, ByRef asSymbols As String(), ByRef asCountries As String(), ByRef asExchanges As String(), ByRef anSymbolTypes As enuSymbolType()) As Integer Implements ITradePlanManager.ActiveTradeplanSymbols
        Dim listPlans As List(Of ITradePlan) = moTradePlans.Plans.Where(Function(p) String.Compare(p.AccountName, sAccountName, True) = 0).ToList
        asSymbols = listPlans.Select(Function(p) p.Symbol).ToArray
        asCountries = listPlans.Select(Function(p) p.Country).ToArray
        asExchanges = listPlans.Select(Function(p) p.Exchange).ToArray
        anSymbolTypes = listPlans.Select(Function(p) p.SymbolType).ToArray
        Return listPlans.Count
    End Function

    Public Function ActiveTradePlan(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan Implements ITradePlanManager.ActiveTradePlan
        Return moTradePlans.Item(sAccountName, sSymbol, sCountry, sExchange, nSymbolType)
    End Function

    Public Function ActiveTradePlanClone(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan Implements ITradePlanManager.ActiveTradePlanClone
        Return CloneTradePlan(ActiveTradePlan(sAccountName, sSymbol, sCountry, sExchange, nSymbolType))
    End Function

    ''' <summary>The active plan, else the last plan completed for the symbol in this session.</summary>
    Public Function TradePlan(ByVal sAccount As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan Implements ITradePlanManager.TradePlan
        Dim sKey As String = CTradePlans.Key(sAccount, sSymbol, sCountry, sExchange, nSymbolType)
        Return If(ActiveTradePlan(sAccount, sSymbol, sCountry, sExchange, nSymbolType), moTradePlans.Completed.LastOrDefault(Function(p) CTradePlans.Key(p) = sKey))
    End Function

    Public Function CompletedPlans(ByVal sAccountName As String, ByRef aoTradePlans As ITradePlan()) As Integer Implements ITradePlanManager.CompletedPlans
        aoTradePlans = moTradePlans.Completed.Where(Function(p) String.Compare(p.AccountName, sAccountName, True) = 0).ToArray
        Return aoTradePlans.Length
    End Function

    Public Sub ClearCompletedPlan(ByVal sAccount As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) Implements ITradePlanManager.ClearCompletedPlan
        Dim sKey As String = CTradePlans.Key(sAccount, sSymbol, sCountry, sExchange, nSymbolType)
        moTradePlans.Completed.RemoveAll(Function(p) CTradePlans.Key(p) = sKey)
    End Sub

    ''' <summary>The chart's view of the active plan of the profile's symbol (default account).</summary>
    Public Function TradePlanState(ByVal oDP As CNSDPBase, ByVal fAdjuster As Single) As ITradePlan.TypeTradePlanState Implements ITradePlanManager.TradePlanState
        Dim oPlan As ITradePlan = TradePlan(DefaultAccountName, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType)
        Dim nEndRec As Integer = oDP.NumRec - 1
        If oPlan Is Nothing OrElse nEndRec < 0 Then Return Nothing
        Return oPlan.GetStateInfo(oDP, IndicatorLib, CTradePlanUtils.GetPositionInfo(oPlan, oDP), False, fAdjuster, oPlan.CurrentStep, 0, nEndRec, oDP.Date(nEndRec), oDP.Close(nEndRec))
    End Function

    Public Function GetPositionInfo(ByVal oTradePlan As ITradePlan, ByVal oDP As CNSDPBase) As List(Of CPositionInfo) Implements ITradePlanManager.GetPositionInfo
        Return CTradePlanUtils.GetPositionInfo(oTradePlan, oDP)
    End Function

    Public Function TradeIDs() As List(Of Long) Implements ITradePlanManager.TradeIDs
        Return moFulcrumManager.Fulcrums.Keys.Cast(Of Object).Select(Function(o) CLng(o)).ToList
    End Function

    Public ReadOnly Property FulcrumManager() As IFulcrumManager Implements ITradePlanManager.FulcrumManager
        Get
            Return moFulcrumManager
        End Get
    End Property

    Public ReadOnly Property ThrottleTrades() As SortedList(Of String, TypeThrottleTrade) Implements ITradePlanManager.ThrottleTrades
        Get
            Return mcolThrottleTrades
        End Get
    End Property

#End Region

#Region " Making plans "

    Private Shared Function IsLong(ByVal nOrderAction As IOrder.enuOrderAction) As Boolean
        Return CTradePlanUtils.IsBuyAction(nOrderAction)
    End Function

    ''' <summary>
    ''' A plan for the profile from the default template on the side of the action, opened in the
    ''' trade manager (the active plan where there is one).
    ''' </summary>
    Public Function CreateTradePlan(ByVal oDP As CNSDPBase, ByVal nEntryRec As Integer, ByVal dEntryPrice As Double, ByVal nOrderAction As IOrder.enuOrderAction, ByVal sProfile As String, ByVal bDragging As Boolean, ByVal bAllowAutoTrade As Boolean, ByRef sError As String) As Boolean Implements ITradePlanManager.CreateTradePlan
        Dim oPlan As ITradePlan
        If oDP Is Nothing Then
            sError = TL("There is no data for the trade plan.")
            Return False
        End If
        oPlan = ActiveTradePlanClone(DefaultAccountName, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType)
        If oPlan Is Nothing Then oPlan = PlanFromTemplate(DefaultTemplate, oDP, IsLong(nOrderAction), DefaultAccountName, 0)
        ShowTradeManager(oDP, oPlan, modBrokerageUtility.enuTradeInterface.TradeManager, Nothing)
        Return True
    End Function

    ''' <summary>A plan from the template, submitted at once with the quantity given.</summary>
    Public Function CreateTradePlanAuto(ByVal oDP As CNSDPBase, ByVal nEntryRec As Integer, ByVal dEntryPrice As Double, ByVal sProfile As String, ByVal sTemplate As String, ByVal sStrategy As String, ByVal sAccountName As String, ByVal nOrderAction As IOrder.enuOrderAction, ByVal fQuantity As Single, ByVal bApplyToPosition As Boolean, ByVal sSource As String, ByRef sError As String) As Boolean Implements ITradePlanManager.CreateTradePlanAuto
        Dim oPlan As ITradePlan
        If oDP Is Nothing Then
            sError = TL("There is no data for the trade plan.")
            Return False
        End If
        oPlan = PlanFromTemplate(If(String.IsNullOrEmpty(sTemplate), DefaultTemplate, sTemplate), oDP, IsLong(nOrderAction), If(String.IsNullOrEmpty(sAccountName), DefaultAccountName, sAccountName), fQuantity)
        oPlan.Source = sSource
        Return SubmitTradePlan(oPlan, oDP, False, sError)
    End Function

    ''' <summary>A custom plan of one order as the chart gave it, opened in the trade manager.</summary>
    Public Function CreateTradePlanFromChart(ByVal oDP As CNSDPBase, ByVal nEntryRec As Integer, ByVal dEntryPrice As Double, ByVal sProfile As String, ByVal oOrder As CTypePlaceOrderDetails, ByRef sError As String) As Boolean Implements ITradePlanManager.CreateTradePlanFromChart
        Dim oPlan As ITradePlan = PlanFromTemplate(CTradePlan.CUSTOM_PLAN, oDP, IsLong(oOrder.nOrderAction), If(String.IsNullOrEmpty(oOrder.sAccountName), DefaultAccountName, oOrder.sAccountName), oOrder.fQuantity)
        AddOrder(oPlan, oDP, oOrder)
        ShowTradeManager(oDP, oPlan, modBrokerageUtility.enuTradeInterface.TradeManager, Nothing)
        Return True
    End Function

    ''' <summary>The chart's order added to the active plan's current step (as an order condition).</summary>
    Public Function AddOrderToTradePlan(ByVal oDP As CNSDPBase, ByVal oOrder As CTypePlaceOrderDetails) As Boolean Implements ITradePlanManager.AddOrderToTradePlan
        Dim oPlan As ITradePlan = ActiveTradePlan(If(String.IsNullOrEmpty(oOrder.sAccountName), DefaultAccountName, oOrder.sAccountName), oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType)
        If oPlan Is Nothing Then Return False
        AddOrder(oPlan, oDP, oOrder)
        moTradePlans.Save(oPlan)
        ProcessPlan(oPlan, oDP, True)
        Return True
    End Function

    Private Shared Sub AddOrder(ByVal oPlan As ITradePlan, ByVal oDP As CNSDPBase, ByVal oDetails As CTypePlaceOrderDetails)
        Dim oCondition As ITradeCondition, oOrder As ITradePlanOrder, nLastRec As Integer = CTradePlanUtils.GetLastRec(oDP)
        oPlan.ExtendPlan(Nothing, oDP, True, oDetails.OptionContract)
        oCondition = oPlan.Steps(oPlan.CurrentStep).Conditions.Last
        oOrder = oCondition.Orders(0)
        oOrder.OrderAction = oDetails.nOrderAction
        oOrder.OrderType = oDetails.nOrderType
        If oDetails.nOrderTIF <> IOrder.enuTimeInForce.None Then oOrder.OrderTIF = oDetails.nOrderTIF
        If oDetails.fQuantity > 0 Then
            oOrder.Quantity = oDetails.fQuantity
            oOrder.QuantityPercent = 0
        End If
        ' Levels the chart gave are kept as levels (the actual price of the offset)
        If oDetails.dStopPrice > 0 Then
            oOrder.StopOffset = oDetails.dStopPrice
            oOrder.StopOffsetUnit = IOrder.enuOffsetUnit.Absolute
        End If
        If oDetails.dLimitPrice > 0 Then
            oOrder.LimitOffset = oDetails.dLimitPrice
            oOrder.LimitOffsetUnit = IOrder.enuOffsetUnit.Absolute
        End If
    End Sub

    Public Function CreateTradePlanFromFulcrum(ByVal oDP As CNSDPBase, ByVal nEntryRec As Integer, ByVal dEntryPrice As Double, ByVal sProfile As String, ByVal sTemplate As String, ByVal sAccountName As String, ByVal nOrderAction As IOrder.enuOrderAction, ByVal fQuantity As Single, ByVal bEdit As Boolean, ByRef sError As String) As Boolean Implements ITradePlanManager.CreateTradePlanFromFulcrum
        Dim oPlan As ITradePlan = PlanFromTemplate(sTemplate, oDP, IsLong(nOrderAction), If(String.IsNullOrEmpty(sAccountName), DefaultAccountName, sAccountName), fQuantity)
        oPlan.Source = "Fulcrum"
        If bEdit Then
            ShowTradeManager(oDP, oPlan, modBrokerageUtility.enuTradeInterface.TradeManager, Nothing)
            Return True
        End If
        Return SubmitTradePlan(oPlan, oDP, False, sError)
    End Function

    ''' <summary>As CreateTradePlanAuto, on the data manager's daily profile of the symbol.</summary>
    Public Function CreateTradePlanAutoEx(ByVal sProfile As String, ByVal sTemplate As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sAccountName As String, ByVal nOrderAction As IOrder.enuOrderAction, ByVal fQuantity As Single, ByRef sError As String) As Boolean Implements ITradePlanManager.CreateTradePlanAutoEx
        Dim oDP As CNSDPBase = Nothing
        If moDataManager IsNot Nothing Then oDP = moDataManager.GetDP(sSymbol, sCountry, "", enuSymbolType.Undefined, enuPeriodicity.Daily, 1)
        If oDP Is Nothing Then
            sError = TL("There is no data for '%1'.", sSymbol)
            Return False
        End If
        Return CreateTradePlanAuto(oDP, oDP.NumRec - 1, oDP.Close(oDP.NumRec - 1), sProfile, sTemplate, "", sAccountName, nOrderAction, fQuantity, False, "", sError)
    End Function

    ''' <summary>
    ''' An auto trade's plan: the quantity is the trade size (a percent of the account's equity
    ''' where bPercent, over the last close), rounded down to nRoundQty where asked.
    ''' </summary>
    Public Function CreateTradePlanFromAutoTrade(ByVal sTemplate As String, ByVal sStrategy As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sAccountName As String, ByVal nOrderAction As IOrder.enuOrderAction, ByVal bMethod As Boolean, ByVal sMethod As String, ByVal fMaxEquity As Single, ByVal bUseMaxDollars As Boolean, ByVal fTradeSize As Single, ByVal bPercent As Boolean, ByVal bRoundQty As Boolean, ByVal nRoundQty As Integer, ByRef listPositions As List(Of CPositionInfo), ByRef sError As String) As Boolean Implements ITradePlanManager.CreateTradePlanFromAutoTrade
        Dim oDP As CNSDPBase = Nothing, fQuantity As Single = fTradeSize, dClose As Double
        If moDataManager IsNot Nothing Then oDP = moDataManager.GetDP(sSymbol, sCountry, "", enuSymbolType.Undefined, enuPeriodicity.Daily, 1)
        If oDP Is Nothing OrElse oDP.NumRec <= 0 Then
            sError = TL("There is no data for '%1'.", sSymbol)
            Return False
        End If
        dClose = oDP.Close(oDP.NumRec - 1)
        If bPercent AndAlso dClose > 0 AndAlso moClient IsNot Nothing AndAlso moClient.DefaultAccount IsNot Nothing Then
            fQuantity = CSng(Math.Floor(fTradeSize / 100.0# * moClient.DefaultAccount.CurrentEquity / dClose))
        End If
        If bUseMaxDollars AndAlso fMaxEquity > 0 AndAlso dClose > 0 Then fQuantity = CSng(Math.Min(fQuantity, Math.Floor(fMaxEquity / dClose)))
        If bRoundQty AndAlso nRoundQty > 0 Then fQuantity = CSng(Math.Floor(fQuantity / nRoundQty) * nRoundQty)
        If Not CreateTradePlanAuto(oDP, oDP.NumRec - 1, dClose, "", sTemplate, sStrategy, sAccountName, nOrderAction, fQuantity, False, "AutoTrade", sError) Then Return False
        listPositions = CTradePlanUtils.GetPositionInfo(ActiveTradePlan(sAccountName, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType), oDP)
        Return True
    End Function

    ''' <summary>The active plan of the account and symbol, opened in the trade manager.</summary>
    Public Function EditTradePlan(ByVal sAccount As String, ByVal oDP As CNSDPBase, ByVal dCurrentPrice As Double, ByVal bAddStop As Boolean, ByRef sError As String) As Boolean Implements ITradePlanManager.EditTradePlan
        Dim oPlan As ITradePlan = ActiveTradePlanClone(sAccount, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType)
        If oPlan Is Nothing Then
            sError = TL("There is no active trade plan for '%1'.", oDP.Symbol)
            Return False
        End If
        ShowTradeManager(oDP, oPlan, If(bAddStop, modBrokerageUtility.enuTradeInterface.TradePlan, modBrokerageUtility.enuTradeInterface.TradeManager), Nothing)
        Return True
    End Function

    ''' <summary>A plan whose positions are those held (a position's plan made from it).</summary>
    Public Function ApplyTradePlanToPosition(ByVal oPositionMgr As IPositionManager, ByVal oDP As CNSDPBase, ByRef oTradePlan As ITradePlan) As Boolean Implements ITradePlanManager.ApplyTradePlanToPosition
        If oPositionMgr Is Nothing OrElse oTradePlan Is Nothing OrElse oTradePlan.Started Then Return False
        oTradePlan.AccountName = oPositionMgr.AccountName
        Return True
    End Function

    Public Sub CreateSpreadPlan(ByVal oTradePlan As ITradePlan, ByVal bTemplateStyle As Boolean) Implements ITradePlanManager.CreateSpreadPlan
        oTradePlan.TemplateTarget = ITradePlanTemplate.enuTemplateTarget.enuSpreads
    End Sub

    ''' <summary>The option finder's best plan of the template for the profile (the first result).</summary>
    Public Function FindOptionPlan(ByVal oTemplate As ITradePlanTemplate, ByVal oDP As COTDPBase, ByVal nRec As Integer, ByVal bLong As Boolean, ByVal fInitialQuantity As Single, ByVal bAutoTrade As Boolean, ByVal bUpdateOptionsData As Boolean) As ITradePlan Implements ITradePlanManager.FindOptionPlan
        Dim oFinder As New COptionFinder(Me, oDP)
        Dim listResults As List(Of COptionFinderResult)
        Dim oSettings As New COptionFinderSettings
        listResults = oFinder.Find(New List(Of ITradePlanTemplate) From {oTemplate}, oSettings, Nothing, If(bLong, IOptionFinderSettings.enuOptionFinderDirection.Bullish, IOptionFinderSettings.enuOptionFinderDirection.Bearish), fInitialQuantity, False, 0, IntPtr.Zero)
        If listResults Is Nothing OrElse listResults.Count = 0 Then Return Nothing
        Return CloneTradePlan(If(listResults(0).LongPlan, listResults(0).Template.LongPlan, listResults(0).Template.ShortPlan))
    End Function

#End Region

#Region " Closing plans "

    ''' <summary>Takes the plan out of the active ones; its orders with the broker stay.</summary>
    Public Function UnapplyTradePlan(ByVal sAccount As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean Implements ITradePlanManager.UnapplyTradePlan
        Dim oPlan As ITradePlan = ActiveTradePlan(sAccount, sSymbol, sCountry, sExchange, nSymbolType)
        If oPlan Is Nothing Then
            sError = TL("There is no active trade plan for '%1'.", sSymbol)
            Return False
        End If
        moTradePlans.Remove(oPlan)
        Return True
    End Function

    ''' <summary>Completes the plan and cancels its orders with the broker.</summary>
    Public Function CloseTradePlan(ByVal sAccount As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bUI As Boolean, ByRef sError As String) As Boolean Implements ITradePlanManager.CloseTradePlan
        Dim oPlan As ITradePlan = ActiveTradePlan(sAccount, sSymbol, sCountry, sExchange, nSymbolType)
        If oPlan Is Nothing Then
            sError = TL("There is no active trade plan for '%1'.", sSymbol)
            Return False
        End If
        If bUI AndAlso MsgBox(TL("Close the trade plan for '%1'?", sSymbol), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, TL("Close Trade Plan")) <> MsgBoxResult.Yes Then Return False
        oPlan.Completed = True
        oPlan.CompletedDate = Date.Now
        If moClient IsNot Nothing Then CancelOrdersFromPriorSteps(oPlan)
        moTradePlans.Remove(oPlan)
        RefreshSessions(oPlan)
        Return True
    End Function

    Public Function CloseAllTradePlansInAccount(ByVal sAccount As String, ByRef sError As String) As Boolean Implements ITradePlanManager.CloseAllTradePlansInAccount
        Dim bOK As Boolean = True
        For Each oPlan As ITradePlan In moTradePlans.Plans.Where(Function(p) String.Compare(p.AccountName, sAccount, True) = 0).ToList
            bOK = CloseTradePlan(oPlan.AccountName, oPlan.Symbol, oPlan.Country, oPlan.Exchange, oPlan.SymbolType, False, sError) And bOK
        Next
        Return bOK
    End Function

    Public Function CloseAllTradePlans(ByRef sError As String) As Boolean Implements ITradePlanManager.CloseAllTradePlans
        Dim bOK As Boolean = True
        For Each oPlan As ITradePlan In moTradePlans.Plans
            bOK = CloseTradePlan(oPlan.AccountName, oPlan.Symbol, oPlan.Country, oPlan.Exchange, oPlan.SymbolType, False, sError) And bOK
        Next
        Return bOK
    End Function

    ''' <summary>An account removed from the broker takes its plans with it.</summary>
    Public Sub RemovePlansByAccount(ByVal sAccountName As String) Implements ITradePlanManager.RemovePlansByAccount
        For Each oPlan As ITradePlan In moTradePlans.Plans.Where(Function(p) String.Compare(p.AccountName, sAccountName, True) = 0).ToList
            moTradePlans.Remove(oPlan)
        Next
    End Sub

#End Region

#Region " Orders and stops of the active plan "

    Private Function PlanOf(ByVal oDP As CNSDPBase) As ITradePlan
        Return ActiveTradePlan(DefaultAccountName, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType)
    End Function

    ''' <summary>Moves an order's stop (or limit) level to dLevel before it is placed again.</summary>
    Public Sub AdjustOrder(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nOrder As Integer, ByVal dLevel As Double, ByVal bStopPrice As Boolean) Implements ITradePlanManager.AdjustOrder
        Dim oPlan As ITradePlan = PlanOf(oDP)
        If oPlan Is Nothing Then Exit Sub
        Dim oOrder As ITradePlanOrder = oPlan.Steps(nStep).Conditions(nCondition).Orders(nOrder)
        oOrder.Adjusting = True
        oOrder.AdjustedOffset = If(bStopPrice, oOrder.StopOffset, oOrder.LimitOffset)
        If bStopPrice Then
            oOrder.StopOffset = dLevel : oOrder.StopOffsetUnit = IOrder.enuOffsetUnit.Absolute
        Else
            oOrder.LimitOffset = dLevel : oOrder.LimitOffsetUnit = IOrder.enuOffsetUnit.Absolute
        End If
    End Sub

    ''' <summary>The order with the broker replaced at the new level (reverted where the broker refuses).</summary>
    Public Function ReplaceOrder(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nOrder As Integer, ByVal dLevel As Double, ByVal bStopPrice As Boolean, ByRef sError As String) As Boolean Implements ITradePlanManager.ReplaceOrder
        Dim oPlan As ITradePlan = PlanOf(oDP), oDetails As CTypePlaceOrderDetails = Nothing
        If oPlan Is Nothing OrElse moClient Is Nothing Then Return False
        Dim oOrder As ITradePlanOrder = oPlan.Steps(nStep).Conditions(nCondition).Orders(nOrder)
        AdjustOrder(oDP, nStep, nCondition, nOrder, dLevel, bStopPrice)
        COrderUtils.GetOrderLevels(oOrder, oDP, oDP.NumRec - 1, 0, oDP.Close(oDP.NumRec - 1), oDetails)
        oOrder.Adjusting = False
        If oDetails Is Nothing OrElse Not oOrder.OrderSubmitted OrElse Not moClient.ReplaceOrder(oOrder.OrderNumber, oDetails, sError) Then
            RevertAdjustedLevels(oOrder, bStopPrice)
            Return False
        End If
        moTradePlans.Save(oPlan)
        Return True
    End Function

    Public Sub CancelOrder(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nConditionIndex As Integer, ByVal nOrderIndex As Integer) Implements ITradePlanManager.CancelOrder
        Dim oPlan As ITradePlan = PlanOf(oDP), sError As String = ""
        If oPlan Is Nothing OrElse moClient Is Nothing Then Exit Sub
        Dim oOrder As ITradePlanOrder = oPlan.Steps(nStep).Conditions(nConditionIndex).Orders(nOrderIndex)
        If oOrder.OrderSubmitted AndAlso Not oOrder.OrderFilled AndAlso moClient.CancelOrder(oOrder.OrderNumber, sError) Then
            oOrder.OrderSubmitted = False
            moTradePlans.Save(oPlan)
        End If
    End Sub

    ''' <summary>The stop's parameter set from the level dragged to (the stop's CalculateParam).</summary>
    Public Sub AdjustStop(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal bThreshold As Boolean, ByVal fEntryLevel As Single, ByRef fThreshold As Single, ByRef fStopLevel As Single) Implements ITradePlanManager.AdjustStop
        Dim oPlan As ITradePlan = PlanOf(oDP)
        If oPlan Is Nothing Then Exit Sub
        Dim oCondition As ITradeCondition = oPlan.Steps(nStep).Conditions(nCondition)
        If oCondition.Stop Is Nothing Then Exit Sub
        Dim nStartRec As Integer = CTradePlanUtils.GetStepStartRec(oPlan.Steps(nStep), oDP)
        If bThreshold Then
            oCondition.Stop.CalculateThreshold(fEntryLevel, fThreshold, oDP, IndicatorLib, nStartRec, oDP.NumRec - 1, oPlan.LongSide)
        Else
            oCondition.Stop.CalculateParam(fEntryLevel, fStopLevel, oDP, IndicatorLib, nStartRec, oDP.NumRec - 1, oPlan.LongSide)
        End If
        oCondition.Adjusting = True
        oCondition.RefreshStopInfo()
    End Sub

    Public Function ReplaceStop(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal bThreshold As Boolean, ByVal fEntryLevel As Single, ByRef fThreshold As Single, ByRef fStopLevel As Single, ByRef sError As String) As Boolean Implements ITradePlanManager.ReplaceStop
        Dim oPlan As ITradePlan = PlanOf(oDP)
        If oPlan Is Nothing Then Return False
        AdjustStop(oDP, nStep, nCondition, bThreshold, fEntryLevel, fThreshold, fStopLevel)
        oPlan.Steps(nStep).Conditions(nCondition).Adjusting = False
        oPlan.Steps(nStep).Conditions(nCondition).DateModified = Date.Now
        moTradePlans.Save(oPlan)
        Return True
    End Function

    Public Sub RemoveStop(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nStopIndex As Integer) Implements ITradePlanManager.RemoveStop
        Dim oPlan As ITradePlan = PlanOf(oDP)
        If oPlan Is Nothing Then Exit Sub
        oPlan.Steps(nStep).Conditions.RemoveAt(nStopIndex)
        moTradePlans.Save(oPlan)
    End Sub

    ''' <summary>The stop's current and next levels and threshold in their window.</summary>
    Public Sub ShowStopDetails(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nStopIndex As Integer) Implements ITradePlanManager.ShowStopDetails
        Dim oPlan As ITradePlan = PlanOf(oDP)
        If oPlan Is Nothing Then Exit Sub
        Dim oCondition As ITradeCondition = oPlan.Steps(nStep).Conditions(nStopIndex)
        Dim nExitRec As Integer, dCurrent, dNext As Double, bActive As Boolean, fThreshold As Single, nExitCode As Integer, bDirection As Boolean
        If oCondition.Stop Is Nothing Then Exit Sub
        oCondition.TestStop(oDP, IndicatorLib, oPlan.LongSide, Math.Max(CTradePlanUtils.GetStepStartRec(oPlan.Steps(nStep), oDP), 1), oPlan.GetRecentOrderLevel(oPlan.UnderlyerLegID, oDP, oDP.NumRec - 1), Nothing, Nothing, Nothing, nExitRec, dCurrent, dNext, bActive, fThreshold, nExitCode, bDirection)
        Dim oForm As New frmVirtualStopDetails
        oForm.ShowStopDetails(oCondition.StopInfo.sName, dCurrent, dNext, fThreshold)
    End Sub

#End Region

#Region " Validation, translation "

    Public Function ValidateTradePlan(ByVal oTradePlan As ITradePlan, ByVal oOrderSupport As IOrderSupport, ByVal bValidateQuantity As Boolean, ByRef nError As ITradePlan.enuValidationError, ByRef sError As String) As Boolean Implements ITradePlanManager.ValidateTradePlan
        Dim bWarning As Boolean
        nError = ITradePlan.enuValidationError.enuNoError
        If Not oTradePlan.Validate(oOrderSupport, bWarning, nError, sError) Then Return False
        If bValidateQuantity AndAlso oTradePlan.InitialQuantity <= 0 AndAlso Not oTradePlan.Steps.All(Function(s) s.Conditions.All(Function(c) c.Orders.All(Function(o) o.Quantity > 0))) Then
            nError = ITradePlan.enuValidationError.enuTradePlanError
            sError = TL("The trade plan has no quantity.")
            Return False
        End If
        Return True
    End Function

    ''' <summary>The plan's stops made anew from their names (after a change of the stops).</summary>
    Public Sub TranslatePlan(ByRef oTradePlan As ITradePlan) Implements ITradePlanManager.TranslatePlan
        If oTradePlan IsNot Nothing Then oTradePlan.EnsureConditions(Stops, moOTUtility)
    End Sub

    Public Sub SetOTUtility(ByVal oOTUtility As IOTUtility) Implements ITradePlanManager.SetOTUtility
        moOTUtility = oOTUtility
    End Sub

    Public Sub UpdateSDKCollections() Implements ITradePlanManager.UpdateSDKCollections
        For Each oPlan As ITradePlan In moTradePlans.Plans
            oPlan.EnsureConditions(Stops, moOTUtility)
        Next
    End Sub

    Public Sub SynchTradePlans() Implements ITradePlanManager.SynchTradePlans
        For Each oPlan As ITradePlan In moTradePlans.Plans
            If oPlan.UpdateInDB Then moTradePlans.Save(oPlan)
        Next
    End Sub

    Public Sub ClearVBAFolder() Implements ITradePlanManager.ClearVBAFolder
        CVBAUtils.CleanVBADirectory()
        mcolCompiled.Clear()
    End Sub

    Public Sub InitTradeplans() Implements ITradePlanManager.InitTradeplans
        moTradePlans.Load(Stops, moOTUtility)
        mcolCompiled.Clear()
    End Sub

#End Region

#Region " Option finder and chain "

    ''' <summary>The trade manager in its option finder area on the profile.</summary>
    Public Function ShowOptionFinder(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean Implements ITradePlanManager.ShowOptionFinder
        Dim oPlan As ITradePlan = PlanFromTemplate(CTradePlan.CUSTOM_PLAN, oDP, True, DefaultAccountName, 0)
        oPlan.TemplateTarget = ITradePlanTemplate.enuTemplateTarget.enuOptions
        ShowTradeManager(oDP, oPlan, modBrokerageUtility.enuTradeInterface.OptionFinder, oGraph)
        Return True
    End Function

    Public Function UpdateOptionFinder(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean Implements ITradePlanManager.UpdateOptionFinder
        Return mcolSessions.ContainsKey(CTradePlans.Key("", oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType))
    End Function

    ''' <summary>The chain of the profile's options in a window of its own.</summary>
    Public Sub ShowOptionChain(ByVal oDP As COTDPBase, ByVal nRec As Integer, ByVal fStockPrice As Single, ByVal bAddOptionToSelectedGroup As Boolean, ByVal sGroup As String, ByVal sName As String, ByRef oWindowinfo As IWindowInfo) Implements ITradePlanManager.ShowOptionChain
        Dim oChain As New ctlOptionChain
        Dim oForm As New Form With {.Text = TL("Option Chain - %1", oDP.Symbol), .Width = 700, .Height = 500}
        oChain.Dock = DockStyle.Fill
        oForm.Controls.Add(oChain)
        oChain.Initialize(oDP, nRec, False, 0, Nothing, Nothing)
        oForm.Show()
    End Sub

    ''' <summary>The profile's option chain written to a text file (one contract a line).</summary>
    Public Sub DumpOptionChain(ByVal oDP As COTDPBase, ByVal sPath As String, ByVal dDate As Date) Implements ITradePlanManager.DumpOptionChain
        If oDP Is Nothing OrElse oDP.OptionData Is Nothing Then Exit Sub
        Using oWriter As New IO.StreamWriter(sPath)
            For Each bCall As Boolean In {True, False}
                For Each oContract As IOptionContract In oDP.OptionData.Chain(bCall)
                    oWriter.WriteLine(String.Join(",", oContract.Contract.Symbol, oContract.Contract.StrikePrice, oContract.Contract.ExpirationDate.ToShortDateString, oContract.Bid, oContract.Ask, oContract.Last, oContract.IV))
                Next
            Next
        End Using
    End Sub

#End Region

#Region " Baskets and throttles "

    ''' <summary>The basket window on the group's symbols.</summary>
    Public Sub DisplayBasketUI(ByVal sGroup As String, ByRef asSymbol As String(), ByRef asCountry As String(), ByRef asExchange As String(), ByRef anSymbolType As enuSymbolType(), ByRef asName As String()) Implements ITradePlanManager.DisplayBasketUI
        moBasket = New frmTradeBasket
        If moBasket.Init(True, moDataManager, sGroup, asSymbol, asCountry, asExchange, anSymbolType, asName, False, moOTUtility) Then moBasket.Show()
    End Sub

    ''' <summary>
    ''' The basket's trades: a plan for each (the chosen template, on the trade's side and
    ''' quantity), submitted at once; their positions belong to the basket.
    ''' </summary>
    Private Sub moBasket_OnSubmitOrders(ByVal sID As String, ByVal colTrades As SortedList(Of String, TypeThrottleTrade), ByVal sTradePlan As String, ByVal sInvestmentMethod As String, ByVal fInvestmentValue As Single) Handles moBasket.OnSubmitOrders
        Dim sError As String = ""
        For Each oPair In colTrades
            Dim tTrade As TypeThrottleTrade = oPair.Value
            If Not tTrade.bTrade OrElse tTrade.nQuantity <= 0 Then Continue For
            Dim oDP As CNSDPBase = Nothing
            If moDataManager IsNot Nothing Then oDP = moDataManager.GetDP(tTrade.oSymbol.sSymbol, tTrade.oSymbol.sCountry, tTrade.oSymbol.sExchange, tTrade.oSymbol.nSymbolType, If(tTrade.nPeriodicity = 0, enuPeriodicity.Daily, tTrade.nPeriodicity), Math.Max(tTrade.nCompression, CShort(1)))
            If oDP Is Nothing Then Continue For
            If CreateTradePlanAuto(oDP, oDP.NumRec - 1, tTrade.dLastPrice, "", sTradePlan, "", If(String.IsNullOrEmpty(tTrade.sAccount), DefaultAccountName, tTrade.sAccount),
                                   If(tTrade.bLong, IOrder.enuOrderAction.Buy, IOrder.enuOrderAction.SellShort), tTrade.nQuantity, False, "Basket", sError) Then
                mcolBaskets(oPair.Key) = sID
            Else
                modOTError.Log("Basket {0}: {1}: {2}", sID, tTrade.oSymbol.sSymbol, sError)
            End If
        Next
    End Sub

    ''' <summary>Closes the positions of the basket (or of every basket) in the account.</summary>
    Public Sub CloseBasket(ByVal bAllBaskets As Boolean, ByVal sBasket As String, ByVal sAccount As String) Implements ITradePlanManager.CloseBasket
        Dim sError As String = ""
        If moClient Is Nothing Then Exit Sub
        For Each oPair In mcolBaskets.ToList
            If bAllBaskets OrElse String.Compare(oPair.Value, sBasket, True) = 0 Then
                Dim asKey() As String = oPair.Key.Split("|"c)
                If asKey.Length >= 6 AndAlso String.Compare(asKey(1), sAccount, True) = 0 Then
                    moClient.CloseEntirePosition(asKey(1), asKey(2), asKey(3), asKey(4), CType(CInt(asKey(5)), enuSymbolType), False, sError)
                    mcolBaskets.Remove(oPair.Key)
                End If
            End If
        Next
    End Sub

    Private Function PositionKey(ByVal sBroker As String, ByVal oPosition As IPosition) As String
        Return CTradePlanUtils.CreateKey(sBroker, oPosition.AccountName, oPosition.Symbol, oPosition.Country, oPosition.Exchange, oPosition.SymbolType)
    End Function

    Public Function IsBasketTrade(ByVal sBroker As String, ByVal oPosition As IPosition) As Boolean Implements ITradePlanManager.IsBasketTrade
        Return mcolBaskets.ContainsKey(PositionKey(sBroker, oPosition))
    End Function

    Public Function GetBasketID(ByVal sBroker As String, ByVal oPosition As IPosition) As String Implements ITradePlanManager.GetBasketID
        Dim sID As String = ""
        mcolBaskets.TryGetValue(PositionKey(sBroker, oPosition), sID)
        Return sID
    End Function

    Public Function IsThrottleTrade(ByVal sBroker As String, ByVal oPosition As IPosition) As Boolean Implements ITradePlanManager.IsThrottleTrade
        Return mcolThrottleTrades.ContainsKey(PositionKey(sBroker, oPosition))
    End Function

    Public Function GetThrottleID(ByVal sBroker As String, ByVal oPosition As IPosition) As String Implements ITradePlanManager.GetThrottleID
        Dim tTrade As TypeThrottleTrade
        If Not mcolThrottleTrades.TryGetValue(PositionKey(sBroker, oPosition), tTrade) Then Return ""
        Return tTrade.sThrottleID
    End Function

    Public Function IsAutoTradeTrade(ByVal sBroker As String, ByVal oPosition As IPosition, ByRef dAutoTradePositionsDate As Date) As Boolean Implements ITradePlanManager.IsAutoTradeTrade
        Dim oPlan As ITradePlan = TradePlan(oPosition.AccountName, oPosition.Symbol, oPosition.Country, oPosition.Exchange, oPosition.SymbolType)
        If oPlan Is Nothing OrElse oPlan.Source <> "AutoTrade" Then Return False
        dAutoTradePositionsDate = oPlan.StartDate
        Return True
    End Function

    Public Sub SetGroupings(ByVal sBroker As String, ByVal colPositions As IPositionCollection) Implements ITradePlanManager.SetGroupings
    End Sub

    ''' <summary>The throttle's trades submitted as plans, as the basket's are.</summary>
    Public Sub SubmitOmniFundsTrades(ByVal colTrades As SortedList(Of String, TypeThrottleTrade), ByVal bCloseTrades As Boolean, ByVal sTradePlan As String, ByVal bUseCustomThrottleID As Boolean) Implements ITradePlanManager.SubmitOmniFundsTrades
        For Each oPair In colTrades
            mcolThrottleTrades(oPair.Key) = oPair.Value
        Next
        moBasket_OnSubmitOrders("", colTrades, sTradePlan, "", 0)
    End Sub

    Public Sub SetChokeToOmniFundsTrades() Implements ITradePlanManager.SetChokeToOmniFundsTrades
    End Sub

    ''' <summary>The throttle window: the basket window on the throttle's trades.</summary>
    Public Sub ShowTradeThrottle(ByVal dStartDate As Date, ByVal bBaseThrottle As Boolean, ByVal bReopen As Boolean) Implements ITradePlanManager.ShowTradeThrottle
        Dim asSymbol() As String = mcolThrottleTrades.Values.Select(Function(t) t.oSymbol.sSymbol).ToArray
        Dim asCountry() As String = mcolThrottleTrades.Values.Select(Function(t) t.oSymbol.sCountry).ToArray
        Dim asExchange() As String = mcolThrottleTrades.Values.Select(Function(t) t.oSymbol.sExchange).ToArray
        Dim anSymbolType() As enuSymbolType = mcolThrottleTrades.Values.Select(Function(t) t.oSymbol.nSymbolType).ToArray
        Dim asName() As String = asSymbol
        moBasket = New frmTradeBasket
        If moBasket.Init(False, moDataManager, "Throttle", asSymbol, asCountry, asExchange, anSymbolType, asName, False, moOTUtility) Then moBasket.Show()
    End Sub

    Public Sub StartLabSession() Implements ITradePlanManager.StartLabSession
    End Sub

    Public Sub CloseTradeThrottle(ByVal bWarn As Boolean) Implements ITradePlanManager.CloseTradeThrottle
        If moBasket IsNot Nothing AndAlso Not moBasket.IsDisposed Then moBasket.Close()
    End Sub

    Public Sub RefreshTradeThrottle(ByVal bUpdateMarketState As Boolean) Implements ITradePlanManager.RefreshTradeThrottle
    End Sub

    Public Sub CloseThrottleTrades(ByVal bAllThrottleTrades As Boolean, ByVal sThrottleID As String, ByVal sAccount As String) Implements ITradePlanManager.CloseThrottleTrades
        Dim sError As String = ""
        If moClient Is Nothing Then Exit Sub
        For Each oPair In mcolThrottleTrades.ToList
            If (bAllThrottleTrades OrElse String.Compare(oPair.Value.sThrottleID, sThrottleID, True) = 0) AndAlso String.Compare(oPair.Value.sAccount, sAccount, True) = 0 Then
                With oPair.Value.oSymbol
                    moClient.CloseEntirePosition(sAccount, .sSymbol, .sCountry, .sExchange, .nSymbolType, False, sError)
                End With
                mcolThrottleTrades.Remove(oPair.Key)
            End If
        Next
    End Sub

#End Region

#Region " The host's charts "

    Public Sub DrawIntoBuffers(ByVal oDP As CNSDPBase, ByVal oPlot As CSystemPlotBase, ByVal sChartID As String) Implements ITradePlanManager.DrawIntoBuffers
    End Sub

    Public Sub DrawBuffers(ByVal sChartID As String) Implements ITradePlanManager.DrawBuffers
    End Sub

    Public Sub DestroyPlot(ByVal schartID As String) Implements ITradePlanManager.DestroyPlot
    End Sub

    Public Function ChevronAreaWidth(ByVal sChartID As String, ByVal oPicture As IOTPicture, ByVal oDP As CNSDPBase) As Integer Implements ITradePlanManager.ChevronAreaWidth
        Return 0
    End Function

    Default Public ReadOnly Property GraphObject(ByVal sChartID As String) As CGraphBase Implements ITradePlanManager.GraphObject
        Get
            Return Nothing
        End Get
    End Property

#End Region

#Region " Positions, data and analysis "

    ''' <summary>An open trade manager window of the position's symbol shows the position as it now is.</summary>
    Private Sub PositionChanged(ByVal oPosition As IPosition)
        Dim oForm As frmTradeManager = Nothing
        If moClient Is Nothing OrElse moClient.OpenPositionCollection Is Nothing Then Exit Sub
        If mcolSessions.TryGetValue(CTradePlans.Key("", oPosition.UnderlyerSymbol, oPosition.UnderlyerCountry, oPosition.UnderlyerExchange, oPosition.UnderlyerSymbolType), oForm) OrElse
           mcolSessions.TryGetValue(CTradePlans.Key("", oPosition.Symbol, oPosition.Country, oPosition.Exchange, oPosition.SymbolType), oForm) Then
            If Not oForm.IsDisposed Then oForm.UpdatePosition(moClient.OpenPositionCollection.Position(oPosition.AccountName, oPosition.Symbol, oPosition.Country, oPosition.Exchange, oPosition.SymbolType))
        End If
    End Sub

    Public Sub PositionAdded(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionAdded
        PositionChanged(oPosition)
    End Sub

    Public Sub PositionRemoved(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionRemoved
        PositionChanged(oPosition)
    End Sub

    Public Sub PositionUpdated(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionUpdated
        PositionChanged(oPosition)
    End Sub

    Public Sub PositionUpdatedPL(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionUpdatedPL
    End Sub

    Public Sub PositionHistoryAdded(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionHistoryAdded
    End Sub

    Public Sub PositionHistoryRemoved(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionHistoryRemoved
    End Sub

    Public Sub PositionHistoryUpdated(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionHistoryUpdated
    End Sub

    Public ReadOnly Property IsChart() As Boolean Implements IOTDataNotify.IsChart
        Get
            Return False
        End Get
    End Property

    Public Sub NotifyTick(ByVal oRTData As IOTRTData, ByVal bTrade As Boolean, ByVal bLastTick As Boolean) Implements IOTDataNotify.NotifyTick
    End Sub

    ''' <summary>New bars of a symbol: its active plans of that timeframe are run.</summary>
    Public Sub NotifyBars(ByVal oRTData As IOTRTData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumBars As Integer) Implements IOTDataNotify.NotifyBars
        ProcessTradePlans(nPeriodicity, nCompression)
    End Sub

    Public Sub NotifyChange(ByVal oRTData As IOTRTData, ByVal nMessage As enuDataChangedType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements IOTDataNotify.NotifyChange
    End Sub

    Public Sub NotifyTrades(ByVal oRTData As IOTRTData, ByRef afTicks As Single(), ByRef adTimes As Date()) Implements IOTDataNotifyTicks.NotifyTrades
    End Sub

    Public Sub NotifyVote(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sProfile As String, ByVal sStrategy As String, ByVal nCurrentSignal As Integer, ByVal nCurrentAdv As Short, ByVal nPreviousSignal As Integer, ByVal nPreviousAdv As Short, ByVal nCurrentSignalOP As Integer, ByVal nPreviousSignalOP As Integer, ByVal nCurrentSignalEnum As enuSignals, ByVal nPrevSignalEnum As enuSignals) Implements INSAnalyzeNotify.NotifyVote
    End Sub

    Public Sub NotifyPattern(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sProfile As String, ByRef tPatternInfo As TypePatternInfo()) Implements INSAnalyzeNotify.NotifyPattern
    End Sub

    Public Sub NotifyThrottle() Implements INSAnalyzeNotify.NotifyThrottle
    End Sub

#End Region

End Class
