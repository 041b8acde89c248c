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
        PelviLix.modAppUtils.UserAppPath = StartTests.AppFolder()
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

    ''' <summary>
    ''' An option chain of the test's own (082's contracts, quoted by the test), as the data profile's
    ''' option data: a contract is picked by its distance in points from the stock price (in the
    ''' money below it for a call) and found again by its symbol.
    ''' </summary>
    Private Class CTestChain
        Inherits Runtime.Remoting.Proxies.RealProxy

        Private ReadOnly mlistContracts As New List(Of IOptionContract)

        Public Sub New()
            MyBase.New(GetType(IOptionable))
        End Sub

        Public Sub AddCall(ByVal sSymbol As String, ByVal fBid As Single, ByVal fAsk As Single)
            Dim oContract As New PrilaVik.COptionContract(sSymbol, "TST")
            oContract.SetData(100, fBid, fAsk, 0, 0, 0, fAsk, 0, 500, 0, 0, 0, 0, 0, 0, 0, #1/1/2024#)
            mlistContracts.Add(oContract)
        End Sub

        Public Overrides Function Invoke(ByVal oMessage As IMessage) As IMessage
            Dim oCall As IMethodCallMessage = CType(oMessage, IMethodCallMessage)
            Dim aoArgs() As Object = oCall.Args
            Dim oValue As Object = Nothing
            Select Case oCall.MethodName
                Case "GetContractsByInTheMoney"
                    Dim fStrike As Single = CSng(aoArgs(6)) + If(CBool(aoArgs(1)), -1, 1) * CSng(aoArgs(0))
                    oValue = mlistContracts.FirstOrDefault(Function(o) o.Contract.Call = CBool(aoArgs(5)) AndAlso o.Contract.StrikePrice = fStrike)
                Case "GetOptionContract" : oValue = mlistContracts.FirstOrDefault(Function(o) o.Contract.Symbol = CStr(aoArgs(0)))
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

    ''' <summary>The grid's rows as the window shows them: each row's cells of the columns named.</summary>
    Private Shared Function GridRows(ByVal oForm As Form, ByVal sGrid As String, ByVal ParamArray asColumns() As String) As String()
        Dim oGrid As DataGridView = CType(oForm.Controls.Find(sGrid, True).Single(), DataGridView)
        Return oGrid.Rows.Cast(Of DataGridViewRow).Select(Function(r) String.Join(",", asColumns.Select(Function(c) CStr(r.Cells(c).Value)))).ToArray
    End Function

    <Fact>
    Public Sub TemplateManagerListsTheSavedTemplatesWithTheFirstAsDefault()
        Dim sError As String = ""
        SaveTemplate("Pullback", New CTradeStep)
        SaveTemplate("Breakout", New CTradeStep)
        Assert.True(moManager.ManageTemplates(False, sError), sError)
        Dim oForm As Form = Application.OpenForms.Cast(Of Form).Single(Function(f) f.Name = "frmTemplateManager")
        Try
            Application.DoEvents()
            ' No default saved: the first of the templates by name is the default
            Assert.Equal({"Breakout,True", "Pullback,False"}, GridRows(oForm, "tdbSymbolBased", "Template Name", "Default"))
        Finally
            oForm.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub TemplateManagersNewOpensTheEditorOnAPlanWhoseEntryGoesToItsFinalStep()
        Dim sError As String = ""
        Assert.True(moManager.ManageTemplates(False, sError), sError)
        Dim oForm As Form = Application.OpenForms.Cast(Of Form).Single(Function(f) f.Name = "frmTemplateManager")
        Try
            Application.DoEvents()
            CType(oForm.Controls.Find("cmdNew", True).Single(), Button).PerformClick()
            Dim oEditor As Form = Application.OpenForms.Cast(Of Form).Single(Function(f) f.Controls.Find("tdbTPView", True).Any())
            Application.DoEvents()
            ' The new plan's steps: step 0's row, its entry condition going to step 1, the final step's
            ' row (a step's own row has no next step); and the stop parameters' designer columns
            Dim oPlanGrid As DataGridView = CType(oEditor.Controls.Find("tdbTPView", True).First(), DataGridView)
            Assert.Equal({"0,-1", "0,1", "1,-1"}, oPlanGrid.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells("StepNumber").Value & "," & r.Cells("Next").Value))
            Assert.Equal({"Parameter Name", "Value"}, CType(oEditor.Controls.Find("tdbStopParams", True).First(), DataGridView).Columns.Cast(Of DataGridViewColumn).Select(Function(c) c.Name))
            oEditor.Dispose()
        Finally
            oForm.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub FulcrumListShowsTheBrokersFulcrumsAndUntickingActivateMakesThemInactive()
        ' A fulcrum of the test's broker, stored through the fulcrum table's own code
        Dim oFulcrum As IFulcrum = moManager.FulcrumManager.InitializeFulcrum()
        oFulcrum.Symbol = "TST" : oFulcrum.Country = "US" : oFulcrum.AccountName = "A1"
        Dim oDataType As Type = GetType(CTradePlanManager).Assembly.GetType("LanbeRa.CFulcrumData")
        Using oData As IDisposable = CType(Activator.CreateInstance(oDataType, QuariRex.CDBUtils.BrokerageDBPath), IDisposable)
            Assert.True(CBool(oDataType.GetMethod("AddFulcrum").Invoke(oData, {oFulcrum})))
        End Using

        moManager.FulcrumManager.ShowFulcrumList()
        Dim oForm As Form = Application.OpenForms.Cast(Of Form).Single(Function(f) f.Name = "frmFulcrumList")
        Try
            Application.DoEvents()
            Assert.Equal({oFulcrum.FulcrumID & ",TST,A1,1"}, GridRows(oForm, "tdbActiveFulcrums", "FulcrumID", "Symbol", "AccountName", "State"))
            CType(oForm.Controls.Find("chkActivate", True).Single(), CheckBox).Checked = False
            Assert.Equal({oFulcrum.FulcrumID & ",TST,A1,0"}, GridRows(oForm, "tdbActiveFulcrums", "FulcrumID", "Symbol", "AccountName", "State"))
            Dim oRS As dao.Recordset = moDB.OpenRecordset("Select [State] From [Fulcrums]")
            Assert.Equal(CInt(IFulcrum.enuFulcrumState.enuInactive), CInt(oRS.Fields("State").Value))
            oRS.Close()
        Finally
            oForm.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub TradePlanSourceLoadsWithNoTemplatesListed()
        Dim oType As Type = GetType(CTradePlanManager).Assembly.GetType("LanbeRa.ctlTradePlanSource")
        Using oSource As Control = CType(Activator.CreateInstance(oType, True), Control)
            oType.GetMethod("Initialize", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(oSource, {New List(Of String), "", False, False})
            Assert.Equal(-1, CType(oSource.Controls.Find("cmbTemplates", True).Single(), ComboBox).SelectedIndex)
        End Using
    End Sub

    <Fact>
    Public Sub TradeLogListsAClosedPositionWithTheDateItWasClosed()
        ' Bought 10 on 1 March, sold on 4 March
        Dim oPosition As IPosition = New QuariRex.CPosition
        oPosition.Symbol = "TST" : oPosition.EntryDate = #3/1/2024# : oPosition.EntryPrice = 100
        oPosition.ExitDate = #3/4/2024# : oPosition.ExitPrice = 104
        oPosition.AddTransaction("N1", #3/1/2024#, IOrder.enuOrderAction.Buy, IOrder.enuOrderType.Market, False, 10, 100, 0, 0, 1000)
        Using oSummary As New ctlTradeSummary, oIni As New PelviLix.CIni(QuariRex.CDBUtils.BrokerageDBPath, QuariRex.CDBUtils.INITableName)
            oSummary.Initialize(Nothing, Nothing, Nothing, New List(Of IOrder), New List(Of IOrder), New List(Of IPosition) From {oPosition}, oIni)
            Dim oGrid As DataGridView = CType(oSummary.Controls.Find("tdbSummaryClosedPositions", True).Single(), DataGridView)
            Dim oExitDate As DataGridViewColumn = oGrid.Columns.Cast(Of DataGridViewColumn).Single(Function(c) c.DataPropertyName = "ExitDate")
            Assert.Equal(#3/4/2024#, oGrid.Rows(0).Cells(oExitDate.Index).Value)
        End Using
    End Sub

    <Fact>
    Public Sub PositionsFollowTheQuoteAndKeepTheirGainPercentWhereAClosedPositionIsListedFirst()
        ' The account's positions: OLD, closed; 10 XYZ bought at 100; 2 FUT futures on a margin of 1,000, 200 up
        Dim oManager As IPositionManager = New QuariRex.CPositionManager
        oManager.AccountName = "A1"
        For Each sSymbol As String In {"OLD", "XYZ", "FUT"}
            Dim oPosition As IPosition = New QuariRex.CPosition
            oPosition.Symbol = sSymbol : oPosition.Country = "US" : oPosition.EntryPrice = 100 : oPosition.LastPrice = 100 : oPosition.Margin = 1000
            oPosition.SymbolType = If(sSymbol = "FUT", enuSymbolType.enuSymbolTypeFuture, enuSymbolType.enuSymbolTypeStock)
            oPosition.AggregateQuantity = If(sSymbol = "OLD", 0, If(sSymbol = "XYZ", 10, 2))
            oPosition.CurrentPL = If(sSymbol = "FUT", 200, 0)
            oManager.AddPosition(oPosition)
        Next
        Using oPositions As New ctlTradePositions
            oPositions.Initialize(CType(New QuariRexTests.COptionDataOfTest(GetType(IDataManager), New Dictionary(Of String, Object)).GetTransparentProxy(), IDataManager), "A1", enuPeriodicity.Daily, 1)
            oPositions.DisplayPositions(oManager)
            ' A quote of XYZ at 105: its row is worth 10 at 105; FUT's gain stays 100 a contract on 1,000
            Dim oQuote As IOTRTData = CType(New QuariRexTests.COptionDataOfTest(GetType(IOTRTData), New Dictionary(Of String, Object) From {
                {"get_Symbol", "XYZ"}, {"get_Country", "US"}, {"get_SymbolType", enuSymbolType.enuSymbolTypeStock}, {"GetRTFieldDouble", 105.0}}).GetTransparentProxy(), IOTRTData)
            oPositions.NotifyTick(oQuote, True, True)
            Assert.Equal({"$1,050.00", "10.00%"}, {"lblLastValue0", "lblGainPercent1"}.Select(Function(s) oPositions.Controls.Find(s, True).Single().Text))
        End Using
    End Sub

    ''' <summary>An option template whose long plan buys one call fPoints from the money (in it where bITM).</summary>
    Private Shared Function CallTemplate(ByVal sName As String, ByVal fPoints As Single, ByVal bITM As Boolean) As ITradePlanTemplate
        Dim oTemplate As ITradePlanTemplate = New CTradePlanTemplate
        Dim oOrder As ITradePlanOrder = NewOrder(IOrder.enuOrderAction.Buy, 100)
        oOrder.OrderClass = IOrder.enuOrderClass.enuCall
        oOrder.OptionOffset = IOptionable.enuMoneyOffset.enuPoints : oOrder.OptionOffsetAmount = fPoints : oOrder.OptionITM = bITM
        oTemplate.TemplateName = sName
        oTemplate.Target = ITradePlanTemplate.enuTemplateTarget.eOption
        oTemplate.LongPlan.AddTradeStep(NewStep(ITradeCondition.enuConditionType.enuOrder, Nothing, 0, oOrder))
        Return oTemplate
    End Function

    ''' <summary>The option finder's search (COptionFinder.Find, as ctlOptionFinder runs it): each result's template and the value ranked.</summary>
    Private Function RunFinder(ByVal oDP As CDP, ByVal listTemplates As List(Of ITradePlanTemplate), ByVal nObjective As IOptionSearchSettings.enuOptionSearchObjective, ByVal sValue As String) As String()
        Const MEMBERS As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public
        Dim oFinderType As Type = GetType(CTradePlanManager).Assembly.GetType("LanbeRa.COptionFinder")
        Dim oFinder As Object = Activator.CreateInstance(oFinderType, MEMBERS, Nothing, {moManager, oDP}, Nothing)
        listTemplates(0).LongPlan.OptionSearchSettings.SearchObjective = nObjective
        ' The chart's target: 110 ten days ahead; one set of contracts (100 shares)
        Dim oResults As IEnumerable = CType(oFinderType.GetMethod("Find", MEMBERS).Invoke(oFinder, {listTemplates, New COptionFinderSettings, New Drawing.PointF() {New Drawing.PointF(10, 110)}, IOptionFinderSettings.enuOptionFinderDirection.Bullish, 100.0F, False, 0.0, IntPtr.Zero}), IEnumerable)
        Return oResults.Cast(Of Object).Select(Function(o) CType(o.GetType().GetProperty("Template", MEMBERS).GetValue(o), ITradePlanTemplate).TemplateName & "=" &
                                                   Math.Round(CDbl(o.GetType().GetProperty(sValue, MEMBERS).GetValue(o)), 3).ToString(Globalization.CultureInfo.InvariantCulture)).ToArray
    End Function

    <Fact>
    Public Sub OptionFinderValuesEachTemplateOnTheChainAtTheTargetAndRanksByTheSearchObjective()
        ' The stock at 100; calls expiring 16 Feb 2024 at 95, 100, 105 and 110, bought at their ask
        Dim oDP As CDP = StartTests.LoadBars({98, 99, 100})
        Dim oChain As New CTestChain
        oChain.AddCall("TST   240216C00095000", 6.8, 7)
        oChain.AddCall("TST   240216C00100000", 2.8, 3)
        oChain.AddCall("TST   240216C00105000", 0.8, 1)
        oChain.AddCall("TST   240216C00110000", 0.1, 0.2)
        oDP.OptionData = CType(oChain.GetTransparentProxy(), IOptionable)
        Dim listTemplates As New List(Of ITradePlanTemplate) From {CallTemplate("ATM", 0, False), CallTemplate("ITM", 5, True), CallTemplate("OTM", 5, False), CallTemplate("Far OTM", 10, False)}

        ' At 110 at expiration, 100 shares of each: the 95 call paid 700 is worth 1500 (gain 800),
        ' the 100 call paid 300 1000 (700), the 105 call paid 100 500 (400); the 110 call's ask
        ' (0.20) is under the settings' lowest price (0.25): it is left out
        Assert.Equal({"ITM=800", "ATM=700", "OTM=400"}, RunFinder(oDP, listTemplates, IOptionSearchSettings.enuOptionSearchObjective.enuGainDollar, "GainDollar"))
        ' The worst loss is what was paid: gain over risk 800/700, 700/300, 400/100, the highest first
        Assert.Equal({"OTM=4", "ATM=2.333", "ITM=1.143"}, RunFinder(oDP, listTemplates, IOptionSearchSettings.enuOptionSearchObjective.enuRewardRisk, "RewardRisk"))
        ' The margin (what is paid, at most the risk), the lowest first
        Assert.Equal({"OTM=100", "ATM=300", "ITM=700"}, RunFinder(oDP, listTemplates, IOptionSearchSettings.enuOptionSearchObjective.enuMargin, "Margin"))
    End Sub

    <Fact>
    Public Sub SearchSettingsChangedAndGivenTheirListsBackUnchangedStayChanged()
        ' The search space's OK: the lowest ranked first, the same (empty) lists handed back
        Dim oSettings As IOptionSearchSettings = New COptionSearchSettings
        oSettings.Highest = False
        oSettings.UpdateEquivalencies(New List(Of IOptionSearchEquivalency))
        oSettings.UpdateDistances(New List(Of IOptionSearchDistance))
        Assert.True(oSettings.Dirty)
    End Sub

    <Fact>
    Public Sub ConditionEditorsApplyOfAScriptThatDoesNotCompileKeepsTheRuleItHad()
        Dim oCondition As ITradeCondition = New CTradeCondition
        oCondition.VirtualType = ITradeCondition.enuVirtualType.VBAScript : oCondition.VBARule = "Close > 102"
        Dim sShown As String = ""
        ' The compiler's error box, closed as it shows
        Dim oTimer As New Timer With {.Interval = 100}
        AddHandler oTimer.Tick, Sub()
                                    For Each oBox As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Text = "VBA Compiler Error").ToList
                                        sShown = oBox.Text : oBox.Close()
                                    Next
                                End Sub
        Using oForm As New frmEditCondition
            oForm.Initialize(0, 0, oCondition, Nothing)
            oForm.Show()
            Application.DoEvents()
            FindControls(Of Editor.TextEditorControl)(oForm).Single().Text = "(Close > 102"
            oTimer.Start()
            CType(oForm.Controls.Find("cmdApplyVBA", True).Single(), Button).PerformClick()
            oTimer.Stop()
        End Using
        Assert.Equal("VBA Compiler Error", sShown)
        Assert.Equal("Close > 102", oCondition.VBARule)
    End Sub

    Private Shared Function FindControls(Of T As Control)(ByVal oParent As Control) As IEnumerable(Of T)
        Return oParent.Controls.Cast(Of Control).SelectMany(Function(c) If(TypeOf c Is T, {CType(c, T)}, FindControls(Of T)(c)))
    End Function

End Class
