Imports System.IO
Imports System.Runtime.Remoting.Messaging
Imports CallaRo
Imports LanbeRa
Imports Xunit

' 096's trade-plan engine as 079's brokerage engine runs it: a CTradePlanManager made for a broker
' client (here a test broker that keeps the orders placed with it and fills them when the test
' says) on a copy of the brokerage database that 081 ships, in a UserAppPath of the test's own;
' plans come from templates saved through the manager, on bars the test makes.
Public Class LanbeRaTests
    Implements IDisposable

    Private ReadOnly msUserAppPath As String = Path.Combine(Path.GetTempPath(), "LanbeRaTests" & Guid.NewGuid().ToString("N"))
    Private ReadOnly moDB As dao.Database
    Private ReadOnly moBroker As New CTestBroker
    Private ReadOnly moManager As CTradePlanManager

    Public Sub New()
        StartTests.FindPlugins()
        Directory.CreateDirectory(Path.Combine(msUserAppPath, "Brokerage"))
        PelviLix.modAppUtils.UserAppPath = msUserAppPath
        File.Copy(Path.Combine(StartTests.AppFolder(), "..", "081_QuariRex", "Database", "Brokerage.otd"), QuariRex.CDBUtils.BrokerageDBPath.Replace("\", Path.DirectorySeparatorChar))
        moDB = PelviLix.modUtility.goDBEngine().OpenDatabase(QuariRex.CDBUtils.BrokerageDBPath)
        moManager = New CTradePlanManager(moBroker.Client, Nothing, Nothing, Nothing, Nothing, Nothing, moDB, False)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        moManager.Dispose()
        moDB.Close()
        PelviLix.modAppUtils.UserAppPath = Nothing
        Directory.Delete(msUserAppPath, True)
    End Sub

    ''' <summary>
    ''' A broker client: orders placed are kept with a token of their own, and a fill is reported
    ''' to the notify that advised order events, as a broker does.
    ''' </summary>
    Private Class CTestBroker
        Inherits Runtime.Remoting.Proxies.RealProxy

        Public ReadOnly Orders As New List(Of CTypePlaceOrderDetails)
        Public ReadOnly Tokens As New List(Of String)
        Private moNotify As IOrderEventsNotify
        Private ReadOnly moOpenOrders As IOrderCollection = New QuariRex.COrderCollection

        Public Sub New()
            MyBase.New(GetType(IBrokerClient))
        End Sub

        Public ReadOnly Property Client As IBrokerClient
            Get
                Return CType(GetTransparentProxy(), IBrokerClient)
            End Get
        End Property

        Public Sub Fill(ByVal nOrder As Integer, ByVal dPrice As Double)
            Dim oOrder As IOrder = New QuariRex.COrder
            oOrder.Token = Tokens(nOrder) : oOrder.OrderNumber = "N" & nOrder
            oOrder.Quantity = Orders(nOrder).fQuantity : oOrder.QuantityFilled = oOrder.Quantity
            oOrder.ExecutionPrice = dPrice : oOrder.ExecutionDate = #3/4/2024#
            oOrder.OrderEvent = IOrder.enuOrderEvent.Filled
            moNotify.OrderExecuted(oOrder)
        End Sub

        Public Overrides Function Invoke(ByVal oMessage As IMessage) As IMessage
            Dim oCall As IMethodCallMessage = CType(oMessage, IMethodCallMessage)
            Dim aoArgs() As Object = oCall.Args
            Dim oValue As Object = Nothing
            Select Case oCall.MethodName
                Case "PlaceOrder"
                    Orders.Add(CType(aoArgs(0), CTypePlaceOrderDetails))
                    Tokens.Add("T" & Orders.Count)
                    aoArgs(1) = Tokens.Last()
                    oValue = True
                Case "AdviseOrderEvents" : moNotify = CType(aoArgs(0), IOrderEventsNotify) : aoArgs(1) = "H1"
                Case "get_Broker" : oValue = "Test"
                Case "get_OpenOrderCollection" : oValue = moOpenOrders
                Case "CancelOrders", "CancelOrder" : oValue = True
                Case "OrderSupport" : oValue = PelviLix.COrderUtils.GetBaseOrderSupport()
            End Select
            Dim oReturn As Type = CType(oCall.MethodBase, Reflection.MethodInfo).ReturnType
            If oValue Is Nothing AndAlso oReturn.IsValueType AndAlso oReturn IsNot GetType(Void) Then oValue = Activator.CreateInstance(oReturn)
            Return New ReturnMessage(oValue, aoArgs, aoArgs.Length, oCall.LogicalCallContext, oCall)
        End Function
    End Class

    ''' <summary>A template named sName whose long plan has the steps given, saved through the manager.</summary>
    Private Sub SaveTemplate(ByVal sName As String, ByVal ParamArray aoSteps() As ITradeStep)
        Dim oTemplate As ITradePlanTemplate = New CTradePlanTemplate
        Dim sError As String = ""
        oTemplate.TemplateName = sName
        For Each oStep As ITradeStep In aoSteps
            oTemplate.LongPlan.AddTradeStep(oStep)
        Next
        oTemplate.ShortPlan.AddTradeStep(New CTradeStep)
        Assert.True(moManager.SaveTemplate(oTemplate, sError), sError)
        ' The templates are read back from their files
        moManager.CacheTemplates()
    End Sub

    Private Shared Function NewStep(ByVal nType As ITradeCondition.enuConditionType, ByVal sRule As String, ByVal nNextStep As Integer, ByVal ParamArray aoOrders() As ITradePlanOrder) As ITradeStep
        Dim oStep As ITradeStep = New CTradeStep
        Dim oCondition As ITradeCondition = New CTradeCondition
        oCondition.ConditionType = nType
        If sRule IsNot Nothing Then oCondition.VirtualType = ITradeCondition.enuVirtualType.enuVBA : oCondition.VBARule = sRule
        oCondition.NextStep = nNextStep
        oCondition.Orders.AddRange(aoOrders)
        oStep.Conditions.Add(oCondition)
        Return oStep
    End Function

    Private Shared Function NewOrder(ByVal nAction As IOrder.enuOrderAction, ByVal fPercent As Single) As ITradePlanOrder
        Dim oOrder As ITradePlanOrder = New CTradePlanOrder
        oOrder.OrderClass = IOrder.enuOrderClass.enuStockFuture
        oOrder.OrderAction = nAction
        oOrder.OrderType = IOrder.enuOrderType.Market
        oOrder.QuantityPercent = fPercent
        Return oOrder
    End Function

    <Fact>
    Public Sub PlanFromTemplatePlacesItsEntryAndMovesOnWhenFilledToItsExitStep()
        Dim oDP As CDP = StartTests.LoadBars({100, 101, 102, 103})
        Dim sError As String = ""
        ' Step 0 buys at once and goes to step 1, which sells half of it at once and ends the plan
        SaveTemplate("Entry", NewStep(ITradeCondition.enuConditionType.enuOrder, Nothing, 1, NewOrder(IOrder.enuOrderAction.Buy, 100)),
                     NewStep(ITradeCondition.enuConditionType.enuOrder, Nothing, 0, NewOrder(IOrder.enuOrderAction.Sell, 50)))

        Assert.True(moManager.CreateTradePlanAuto(oDP, 3, 103, "", "Entry", "", "A1", IOrder.enuOrderAction.Buy, 200, False, "Test", sError), sError)
        Assert.Equal(1, moBroker.Orders.Count)
        With moBroker.Orders(0)
            Assert.Equal({"A1", oDP.Symbol}, {.sAccountName, .sSymbol})
            Assert.Equal(IOrder.enuOrderAction.Buy, .nOrderAction)
            Assert.Equal(200.0F, .fQuantity)
            Assert.Equal(103.0, .dLastPrice)
        End With
        Dim oPlan As ITradePlan = moManager.ActiveTradePlan("A1", oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType)
        Assert.Equal(0, oPlan.CurrentStep)

        ' The fill moves the plan to step 1, whose order is placed with half the quantity
        moBroker.Fill(0, 103.5)
        Assert.Equal(1, oPlan.CurrentStep)
        Assert.Equal(103.5, oPlan.Steps(0).Conditions(0).Orders(0).ExecutedPrice)
        Assert.Equal(2, moBroker.Orders.Count)
        Assert.Equal(IOrder.enuOrderAction.Sell, moBroker.Orders(1).nOrderAction)
        Assert.Equal(100.0F, moBroker.Orders(1).fQuantity)

        ' Its fill completes the plan: no longer active, among the completed plans
        moBroker.Fill(1, 104)
        Assert.True(oPlan.Completed)
        Assert.Null(moManager.ActiveTradePlan("A1", oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType))
        Dim aoCompleted() As ITradePlan = Nothing
        Assert.Equal(1, moManager.CompletedPlans("A1", aoCompleted))
    End Sub

    <Fact>
    Public Sub RuleConditionIsCompiledThroughTheScriptLanguageAndPlacesItsOrderWhereItHolds()
        Dim sError As String = ""
        ' The step's exit rule, compiled as a script (099), tested on the bars from the step's start
        SaveTemplate("Breakout", NewStep(ITradeCondition.enuConditionType.enuBoth, "Close > 102", 0, NewOrder(IOrder.enuOrderAction.Buy, 100)))
        Dim oFlat As CDP = StartTests.LoadBars({100, 101, 102, 101})
        Assert.True(moManager.CreateTradePlanAuto(oFlat, 3, 101, "", "Breakout", "", "A1", IOrder.enuOrderAction.Buy, 10, False, "Test", sError), sError)
        Assert.Empty(moBroker.Orders)
        Assert.False(moManager.ActiveTradePlan("A1", oFlat.Symbol, oFlat.Country, oFlat.Exchange, oFlat.SymbolType).Steps(0).Conditions(0).ConditionMet)

        Dim oRising As CDP = StartTests.LoadBars({100, 101, 102, 104})
        Assert.True(moManager.CreateTradePlanAuto(oRising, 3, 104, "", "Breakout", "", "A1", IOrder.enuOrderAction.Buy, 10, False, "Test", sError), sError)
        Assert.Equal(1, moBroker.Orders.Count)
        Assert.Equal({oRising.Symbol, "10"}, {moBroker.Orders(0).sSymbol, CStr(moBroker.Orders(0).fQuantity)})
        Dim oCondition As ITradeCondition = moManager.ActiveTradePlan("A1", oRising.Symbol, oRising.Country, oRising.Exchange, oRising.SymbolType).Steps(0).Conditions(0)
        Assert.True(oCondition.ConditionMet)
        Assert.Equal(oRising.Date(3), oCondition.DateSatisfied)
    End Sub

End Class
