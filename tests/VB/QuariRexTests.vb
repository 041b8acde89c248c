Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Runtime.Remoting.Messaging
Imports CallaRo
Imports QuariRex
Imports Xunit

' 081's brokerage objects as the brokers of 079 keep them: each test opens its own copy of the
' brokerage database that 081 ships (Database\Brokerage.otd), at the path CDBUtils names in a
' UserAppPath of the test's own, and reads back through the storage classes what it wrote.
Public Class QuariRexTests
    Implements IDisposable

    Private Const BROKER As String = "Paper"
    Private ReadOnly msUserAppPath As String = Path.Combine(Path.GetTempPath(), "QuariRexTests" & Guid.NewGuid().ToString("N"))
    Private ReadOnly moDB As dao.Database

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(msUserAppPath, "Brokerage"))
        PelviLix.modAppUtils.UserAppPath = msUserAppPath
        File.Copy(Path.Combine(StartTests.AppFolder(), "..", "081_QuariRex", "Database", "Brokerage.otd"), CDBUtils.BrokerageDBPath.Replace("\", Path.DirectorySeparatorChar))
        moDB = PelviLix.modUtility.goDBEngine().OpenDatabase(CDBUtils.BrokerageDBPath)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        moDB.Close()
        PelviLix.modAppUtils.UserAppPath = StartTests.AppFolder()
        Directory.Delete(msUserAppPath, True)
    End Sub

    Private Shared Function NewOrder(ByVal sNumber As String, ByVal nAction As IOrder.enuOrderAction, ByVal fQuantity As Single, ByVal dPrice As Double) As IOrder
        Dim oOrder As IOrder = New COrder
        oOrder.AccountName = "A1"
        oOrder.OrderNumber = sNumber
        oOrder.Symbol = "MSFT" : oOrder.Country = "US" : oOrder.Exchange = "NASDAQ"
        oOrder.UnderlyerSymbol = "MSFT" : oOrder.UnderlyerCountry = "US" : oOrder.UnderlyerExchange = "NASDAQ"
        oOrder.SymbolType = enuSymbolType.enuStock : oOrder.UnderlyerSymbolType = enuSymbolType.enuStock
        oOrder.OrderAction = nAction
        oOrder.OrderType = IOrder.enuOrderType.Limit
        oOrder.Quantity = fQuantity
        oOrder.LimitPrice = dPrice
        oOrder.OrderDate = #3/4/2024 10:00:00 AM#
        oOrder.BarSubmittedDate = #3/4/2024#
        Return oOrder
    End Function

    Private Shared Sub Fill(ByVal oOrder As IOrder, ByVal dPrice As Double, ByVal dDate As Date)
        oOrder.QuantityFilled = oOrder.Quantity
        oOrder.ExecutionPrice = dPrice
        oOrder.ExecutionDate = dDate
        oOrder.BarExecutedDate = dDate.Date
        oOrder.OrderEvent = IOrder.enuOrderEvent.Filled
    End Sub

    <Fact>
    Public Sub AccountIsSavedAndLoadedWithItsBalances()
        Dim oAccount As IAccount = New CAccount
        oAccount.AccountName = "A1" : oAccount.AccountNumber = "123-45"
        oAccount.AccountType = IAccount.enuAccountType.enuMargin
        oAccount.OpeningBalance = 10000 : oAccount.CurrentCash = 7500.25 : oAccount.CurrentBP = 15000.5 : oAccount.CurrentEquity = 10250.75
        oAccount.LongPositionsValue = 2750.5 : oAccount.ShortPositionsValue = -1000
        oAccount.Commissions.CommissionStocks = 4.95
        oAccount.AddTransaction(#3/1/2024#, IAccount.enuTransactionType.DEPOSIT, 10000, "opening")
        oAccount.AddTransaction(#3/5/2024#, IAccount.enuTransactionType.WITHDRAWAL, 250, "fee")

        Dim oAccountDB As New CAccountDatabase(BROKER, moDB)
        oAccountDB.Add(oAccount)
        oAccount.CurrentCash = 7000
        oAccountDB.Update(oAccount)
        Dim colAccounts As IAccountCollection = New CAccountCollection
        Call New CAccountDatabase("Other", moDB).Load(colAccounts)
        Assert.Equal(0, colAccounts.NumAccounts)
        oAccountDB.Load(colAccounts)

        Dim oLoaded As IAccount = colAccounts("A1")
        Assert.Equal("123-45", oLoaded.AccountNumber)
        Assert.Equal(IAccount.enuAccountType.enuMargin, oLoaded.AccountType)
        Assert.Equal({10000, 7000, 15000.5, 10250.75, 4.95}, {oLoaded.OpeningBalance, oLoaded.CurrentCash, oLoaded.CurrentBP, oLoaded.CurrentEquity, oLoaded.Commissions.CommissionStocks})
        ' The total is rebuilt from both sides' sizes when the account is read
        Assert.Equal(3750.5, oLoaded.TotalPositionsValue)
        Assert.Equal(2, oLoaded.NumTransactions)
        With oLoaded.Transaction(1)
            Assert.Equal(#3/5/2024#, .dTransDate)
            Assert.Equal(IAccount.enuTransactionType.enuWithdrawal, .nTransType)
            Assert.Equal(250, .dAmount)
            Assert.Equal("fee", .sMemo)
        End With
        Assert.Equal(0, oLoaded.CompareTo(oAccount))
    End Sub

    <Fact>
    Public Sub OrderIsPlacedFilledAndMovedToHistory()
        Dim oOrderDB As New COrderDatabase(BROKER, moDB)
        Dim colOpen As IOrderCollection = New COrderCollection
        Dim oOrder As IOrder = NewOrder("1-342024-PAPR", IOrder.enuOrderAction.Buy, 100, 25.5)
        oOrder.OrderEvent = IOrder.enuOrderEvent.Submitted
        colOpen.AddOrder(oOrder.OrderNumber, oOrder)
        oOrderDB.Insert(oOrder, False)

        Fill(oOrder, 25.4, #3/4/2024 10:05:00 AM#)
        oOrderDB.Remove(oOrder, False)
        oOrderDB.Insert(oOrder, True)
        colOpen.RemoveOrder(oOrder.OrderNumber)
        Dim colHistory As IOrderHistoryList = New COrderHistoryList
        colHistory.AddOrder(oOrder)

        oOrderDB.LoadOpenOrders(colOpen)
        Assert.Equal(0, colOpen.NumOrders)
        Dim colHist As IOrderCollection = New COrderCollection
        oOrderDB.LoadHistOrders(colHist)
        Dim oLoaded As IOrder = colHist.Order("1-342024-PAPR")
        Assert.Equal({100.0F, 100.0F}, {oLoaded.Quantity, oLoaded.QuantityFilled})
        Assert.Equal({25.4, 25.5}, {oLoaded.ExecutionPrice, oLoaded.LimitPrice})
        Assert.Equal(IOrder.enuOrderEvent.Filled, oLoaded.OrderEvent)
        Assert.Equal(#3/4/2024 10:05:00 AM#, oLoaded.ExecutionDate)
        Assert.Equal(0, oLoaded.CompareTo(colHistory.OrdersByAccount("A1")(0)))
    End Sub

    ' Bought 100 at 25, sold 100 at 27: the position's transactions carry the cash each took (-2500,
    ' +2700), the sale's quantity negative; closed, it moves from the open to the historical table.
    <Fact>
    Public Sub PositionIsOpenedGivenATransactionAndClosed()
        Dim oPositionDB As New CPositionDatabase(BROKER, moDB)
        Dim oBuy As IOrder = NewOrder("1", IOrder.enuOrderAction.Buy, 100, 25)
        Fill(oBuy, 25, #3/4/2024 10:05:00 AM#)
        Dim oPositionMgr As IPositionManager = CBrokerUtils.CreatePosition(oBuy)
        Dim oPosition As IPosition = CBrokerUtils.CreateSubPosition(oBuy)
        CBrokerUtils.AddPositionTransaction(oPosition, oBuy)
        oPosition.EntryPrice = 25 : oPosition.CloseableQuantity = 100 : oPosition.AggregateQuantity = 100
        oPositionMgr.AddPosition(oPosition)
        oPositionDB.Insert(oPositionMgr, False)

        Dim colOpen As IPositionCollection = New CPositionCollection
        oPositionDB.LoadOpenPositions(colOpen)
        Assert.True(CBrokerUtils.IsPositionActive(colOpen.Position("A1", "MSFT", "US", "NASDAQ", enuSymbolType.enuStock)))
        oPosition = colOpen.Position(oPositionMgr.ID).Position("MSFT", enuSymbolType.enuStock)
        Assert.Equal({100.0, 25, -2500}, {oPosition.Transaction(0).fQuantity, oPosition.Transaction(0).dPrice, oPosition.Transaction(0).dAmount})

        Dim oSell As IOrder = NewOrder("2", IOrder.enuOrderAction.Sell, 100, 27)
        Fill(oSell, 27, #3/6/2024 3:00:00 PM#)
        CBrokerUtils.AddPositionTransaction(oPosition, oSell)
        oPosition.CloseableQuantity = 0 : oPosition.AggregateQuantity = 0
        oPosition.ExitDate = Now : oPosition.ExitPrice = 27
        oPositionMgr = colOpen.Position(oPositionMgr.ID)
        Assert.False(CBrokerUtils.IsPositionActive(oPositionMgr))
        Dim colHist As IPositionHistCollection = New CPositionHistCollection
        CBrokerUtils.AddHistPosition(oPositionMgr, colHist, oPositionDB)
        oPositionDB.Remove(oPositionMgr, False)

        oPositionDB.LoadOpenPositions(colOpen)
        Assert.Equal(0, colOpen.NumPositions)
        colHist.ClearPositions()
        CBrokerUtils.InitHistPositions(oPositionDB, colHist)
        Assert.Equal(1, colHist.NumPositionsByAccount("A1"))
        Dim oClosed As IPosition = colHist.SubPositions(0)
        Assert.Equal({-100.0, 27, 2700}, {oClosed.Transaction(1).fQuantity, oClosed.Transaction(1).dPrice, oClosed.Transaction(1).dAmount})
        Assert.Equal(200, oClosed.Transactions.Sum(Function(t) t.dAmount))
        Assert.Equal(27, oClosed.ExitPrice)
    End Sub

    <Fact>
    Public Sub NotificationIsConfirmed()
        Dim oNotificationDB As New CNotificationData(BROKER, moDB)
        Dim oNotification As IOrderNotification = New COrderNotification
        oNotification.AccountName = "A1" : oNotification.Symbol = "MSFT" : oNotification.Country = "US" : oNotification.Exchange = "NASDAQ"
        oNotification.SymbolType = enuSymbolType.enuStock : oNotification.Periodicity = enuPeriodicity.Daily : oNotification.Compression = 1
        oNotification.Date = #3/4/2024 4:00:00 PM#
        oNotification.ProfitStopLevel = 28.5 : oNotification.LossStopLevel = 23.75
        oNotificationDB.Insert(oNotification, False)

        Dim colNotifications As IOrderNotificationCollection = New COrderNotificationCollection(True)
        oNotificationDB.LoadNotifications(colNotifications, False)
        Dim oOpen As IOrderNotification = colNotifications.Notification("A1", "MSFT", "US", "NASDAQ", enuSymbolType.enuStock, #3/4/2024 4:00:00 PM#)
        Assert.False(oOpen.Acknowledged)
        oOpen.Acknowledged = True
        oNotificationDB.Update(oOpen, False)
        oNotificationDB.Remove(oOpen, False)
        oNotificationDB.Insert(oOpen, True)

        oNotificationDB.LoadNotifications(colNotifications, False)
        Assert.Equal(0, colNotifications.NumNotifications)
        oNotificationDB.LoadNotifications(colNotifications, True)
        Dim oConfirmed As IOrderNotification = colNotifications.NotificationsByAccount("a1")(0)
        Assert.True(oConfirmed.Acknowledged)
        Assert.Equal({28.5, 23.75}, {oConfirmed.ProfitStopLevel, oConfirmed.LossStopLevel})
    End Sub

    ' A data source of the test's own: each member named in its table answers that value,
    ' every other one its type's default
    Friend Class COptionDataOfTest
        Inherits Runtime.Remoting.Proxies.RealProxy
        Private ReadOnly mcolAnswers As Dictionary(Of String, Object)

        Public Sub New(ByVal oType As Type, ByVal colAnswers As Dictionary(Of String, Object))
            MyBase.New(oType)
            mcolAnswers = colAnswers
        End Sub

        Public Overrides Function Invoke(ByVal oMessage As IMessage) As IMessage
            Dim oCall As IMethodCallMessage = CType(oMessage, IMethodCallMessage)
            Dim oType As Type = CType(oCall.MethodBase, MethodInfo).ReturnType
            Dim oValue As Object = Nothing
            If Not mcolAnswers.TryGetValue(oCall.MethodName, oValue) AndAlso oType.IsValueType AndAlso oType IsNot GetType(Void) Then oValue = Activator.CreateInstance(oType)
            Return New ReturnMessage(oValue, Nothing, 0, oCall.LogicalCallContext, oCall)
        End Function
    End Class

    ' One call bought at 2.50: the margin of a long option is its premium, for the 100 shares of a
    ' contract 100 x 2.50 = 250, whatever the underlying does
    <Fact>
    Public Sub OptionMarginIsThePremiumOfALongContract()
        Dim oDP As CDP = StartTests.LoadBars(Enumerable.Range(0, 30).Select(Function(n) CSng(100 + n Mod 5)).ToArray())
        Dim oContract As Object = New COptionDataOfTest(GetType(IOptionContract), New Dictionary(Of String, Object) From {
            {"get_Bid", 2.4F}, {"get_Ask", 2.6F}, {"get_Volume", 50.0F}, {"get_HistIV", 0.3F}, {"get_HistInterest", 0.05F}}).GetTransparentProxy()
        oDP.OptionData = CType(New COptionDataOfTest(GetType(IOptionable), New Dictionary(Of String, Object) From {{"GetOptionContract", oContract}}).GetTransparentProxy(), IOptionable)
        Dim oOption As IOption = New COption With {.Symbol = "MSFT240419C00105000", .UnderlyingSymbol = "MSFT", .Call = True, .StrikePrice = 105, .ExpirationDate = #4/19/2024#}

        Assert.Equal(250, modCalculations.CalcOptionsMargin(oOption, oDP, 29, 1, 2.5), 3)
        ' Two contracts, twice the premium: 2 x 100 x 2.50
        Assert.Equal(500, modCalculations.CalcOptionsMargin(oOption, oDP, 29, 2, 2.5), 3)
        ' No contract in the data source, no margin
        oDP.OptionData = CType(New COptionDataOfTest(GetType(IOptionable), New Dictionary(Of String, Object)).GetTransparentProxy(), IOptionable)
        Assert.Equal(0, modCalculations.CalcOptionsMargin(oOption, oDP, 29, 1, 2.5))
    End Sub

    ' A filled order and its confirmation kept in history, their fill price corrected: the update
    ' rewrites both stored rows
    <Fact>
    Public Sub OrderAndConfirmationInHistoryAreUpdated()
        Dim oOrder As IOrder = NewOrder("3-342024-PAPR", IOrder.enuOrderAction.Buy, 100, 25.5)
        Fill(oOrder, 25.4, #3/4/2024 10:05:00 AM#)
        Dim oOrderDB As New COrderDatabase(BROKER, moDB)
        Dim oConfirmationDB As New CConfirmationData(BROKER, moDB)
        oOrderDB.Insert(oOrder, True)
        oConfirmationDB.Insert(oOrder, True)

        oOrder.ExecutionPrice = 25.3
        oOrderDB.Update(oOrder, True)
        oConfirmationDB.Update(oOrder, True)

        Dim colHist As IOrderCollection = New COrderCollection
        oOrderDB.LoadHistOrders(colHist)
        Assert.Equal(25.3, colHist.Order("3-342024-PAPR").ExecutionPrice)
        oConfirmationDB.LoadHistConfirmations(colHist)
        Assert.Equal(25.3, colHist.Order("3-342024-PAPR").ExecutionPrice)
    End Sub

    ' An order with an option contract and one without, neither given an account: each sorts the
    ' other the opposite way
    <Fact>
    Public Sub OrdersWithAndWithoutAContractCompareBothWays()
        Dim oStock As IComparable = New COrder
        Dim oOptionOrder As New COrder
        CType(oOptionOrder, IOrder).OptionContract = New COption With {.Symbol = "MSFT240419C00105000", .UnderlyingSymbol = "MSFT", .Call = True, .StrikePrice = 105}

        Dim nCompare As Integer = oStock.CompareTo(oOptionOrder)
        Assert.NotEqual(0, nCompare)
        Assert.Equal(-nCompare, oOptionOrder.CompareTo(oStock))
    End Sub

    ' A two-legged option order written and read back: its legs, their contracts and the order's
    ' fields come back as they were, and it writes again the same bytes
    <Fact>
    Public Sub OrderWithLegsRoundTripsThroughItsBinaryForm()
        Dim oOrder As IOrder = NewOrder("7-342024-PAPR", IOrder.enuOrderAction.Buy, 2, 1.15)
        oOrder.SymbolType = enuSymbolType.enuOption
        oOrder.OptionContract = New COption With {.Symbol = "MSFT240419C00105000", .UnderlyingSymbol = "MSFT", .Call = True, .StrikePrice = 105, .ExpirationDate = #4/19/2024#}
        oOrder.TimeInForce = IOrder.enuTimeInForce.GTC
        oOrder.TimeLimit = 30
        oOrder.MultiLeg = True
        oOrder.NumMultiLegs = 2
        For Each tLeg In {New With {.Strike = 105.0F, .Action = IOrder.enuOrderAction.Buy, .Price = 3.2}, New With {.Strike = 110.0F, .Action = IOrder.enuOrderAction.Sell, .Price = 2.05}}
            Dim oLeg As IMultiLeg = New CMultiLeg
            oLeg.Symbol = "MSFT" & tLeg.Strike : oLeg.SymbolType = enuSymbolType.enuOption : oLeg.OrderAction = tLeg.Action
            oLeg.Quantity = 2 : oLeg.LastPrice = tLeg.Price
            oLeg.OptionContract = New COption With {.Symbol = oLeg.Symbol, .UnderlyingSymbol = "MSFT", .Call = True, .StrikePrice = tLeg.Strike, .ExpirationDate = #4/19/2024#}
            oOrder.MultiLegs.Add(oLeg)
        Next

        Dim oStream As New MemoryStream
        oOrder.ToBinary(New BinaryWriter(oStream))
        oStream.Position = 0
        Dim oRead As IOrder = New COrder
        oRead.FromBinary(New BinaryReader(oStream))
        Dim oStreamAgain As New MemoryStream
        oRead.ToBinary(New BinaryWriter(oStreamAgain))

        Assert.Equal(oStream.Length, oStream.Position)
        Assert.Equal(oStream.ToArray(), oStreamAgain.ToArray())
        Assert.Equal({2, 30}, {oRead.NumMultiLegs, oRead.TimeLimit})
        With oRead.MultiLegs(1)
            Assert.Equal("MSFT110", .Symbol)
            Assert.Equal(IOrder.enuOrderAction.enuSell, .OrderAction)
            Assert.Equal({110, 2.05}, {.OptionContract.StrikePrice, .LastPrice})
        End With
        Assert.Equal(0, oRead.MultiLegs(0).CompareTo(oOrder.MultiLegs(0)))
        Assert.Equal(#4/19/2024#, oRead.OptionContract.ExpirationDate)
    End Sub

    ' Under Mono, once a SOAP client (101's) has run in an application domain other than the default
    ' one, as the test runner's is, System.Web takes the domain's configuration over, where WCF finds
    ' no client endpoints (the program runs in the default domain, which keeps its own): the domain's
    ' own configuration system, back for the call
    Private Shared Function WithOwnConfiguration(ByVal oSystem As Object) As Object
        Dim oChange As MethodInfo = GetType(System.Configuration.ConfigurationManager).GetMethod("ChangeConfigurationSystem", BindingFlags.NonPublic Or BindingFlags.Static)
        If oChange Is Nothing Then Return Nothing
        If oSystem Is Nothing Then oSystem = Activator.CreateInstance(GetType(System.Configuration.ConfigurationManager).Assembly.GetType("System.Configuration.ClientConfigurationSystem"), True)
        Return oChange.Invoke(Nothing, {oSystem})
    End Function

    ' The trade server's stand-in on a free local port: a plan is sent on connection, listed, and
    ' recalled; it arrives with the account's equity to the cent, its entry price to the tick and its
    ' position's transaction as an executed order
    <Fact>
    Public Sub TradePlanIsTransmittedToTheServerAndRecalled()
        StartTests.FindPlugins()
        Dim oConfiguration As Object = WithOwnConfiguration(Nothing)
        Try
            TransmitAndRecall()
        Finally
            If oConfiguration IsNot Nothing Then WithOwnConfiguration(oConfiguration)
        End Try
    End Sub

    Private Shared Sub TransmitAndRecall()
        Dim oPort As New TcpListener(IPAddress.Loopback, 0)
        oPort.Start()
        Dim nPort As Integer = CType(oPort.LocalEndpoint, IPEndPoint).Port
        oPort.Stop()
        Using oHost As ServiceModel.ServiceHost = SWLiveTradeServer.Server.Start(nPort)
            Dim abStatus As New List(Of Boolean)
            Dim oServer As New CSWLiveTradeServerAPI(AddressOf abStatus.Add, New PelviLix.frmThreadSynch)
            Assert.True(oServer.Connect("net.tcp://localhost:" & nPort & "/SWLiveTradeServer", "user", "password"))
            Try
                Dim oBuy As IOrder = NewOrder("1", IOrder.enuOrderAction.Buy, 100, 25.013)
                Fill(oBuy, 25.013, #3/4/2024 10:05:00 AM#)
                Dim oPosition As IPosition = CBrokerUtils.CreateSubPosition(oBuy)
                CBrokerUtils.AddPositionTransaction(oPosition, oBuy)
                oPosition.EntryDate = #3/4/2024 10:05:00 AM#
                oPosition.EntryPrice = 25.013 : oPosition.CloseableQuantity = 100 : oPosition.AggregateQuantity = 100
                Dim oArgs As New CSWLiveTradeServerAPI.CTransmitArgs With {.Broker = BROKER, .AccountName = "A1", .AccountEquity = 10250.756,
                    .Symbol = "MSFT", .Country = "US", .Exchange = "NASDAQ", .SymbolType = enuSymbolType.enuStock, .Periodicity = enuPeriodicity.Daily, .Compression = 1,
                    .Position = oPosition, .AllOrders = New List(Of IOrder), .TickSize = 0.01, .LastPrice = 26, .Add = True}
                Assert.True(oServer.TransmitTrade(oArgs))

                Dim oPlan As SWLiveBase.ISWLiveTradePlan = SWLiveTradeServer.Server.Plans(oArgs.TradeID)
                Assert.Equal(10250.76, oPlan.AccountEquity, 6)
                Assert.Equal(25.01, oPlan.EntryPrice, 6)
                Assert.Equal(1, oPlan.NumExecutedOrders)
                With oPlan.ExecutedOrder(0)
                    Assert.Equal(100, .OrderQuantity)
                    Assert.Equal(25.01, .OrderExecutionPrice, 6)
                    Assert.Equal(-2501.3, .OrderTotal, 6)
                End With
                Dim alIDs() As Long = Nothing, asBrokers() As String = Nothing, asAccounts() As String = Nothing, asSymbols() As String = Nothing
                Dim asCountries() As String = Nothing, asExchanges() As String = Nothing, anTypes() As enuSymbolType = Nothing
                Assert.Equal(1, oServer.GetTrades(alIDs, asBrokers, asAccounts, asSymbols, asCountries, asExchanges, anTypes))
                Assert.Equal({oArgs.TradeID.ToString(), BROKER, "A1", "MSFT"}, {alIDs(0).ToString(), asBrokers(0), asAccounts(0), asSymbols(0)})

                Assert.True(oServer.RecallTradePlan(oArgs.TradeID))
                Dim dWait As Date = Now.AddSeconds(10)
                While SWLiveTradeServer.Server.Plans.ContainsKey(oArgs.TradeID) AndAlso Now < dWait
                    Threading.Thread.Sleep(50)
                End While
                Assert.False(SWLiveTradeServer.Server.Plans.ContainsKey(oArgs.TradeID))
            Finally
                oServer.Disconnect()
            End Try
            Assert.False(oServer.Connected)
            ' The calls leave no ambient transaction on this thread for later database connections to join
            Assert.Null(Transactions.Transaction.Current)
        End Using
    End Sub

End Class
