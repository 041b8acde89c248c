Imports System.IO
Imports System.Windows.Forms
Imports CallaRo
Imports QuariRex
Imports Xunit

' 079's brokerage engine as the start creates it (Start.modBrokerEngine.BrokerManager): each test
' has a UserAppPath of its own with a copy of the brokerage database that 081 ships, holding the
' paper broker's account A1 and an open order, and the engine loads the paper broker client that
' the build lays out in the app folder's SDK\Brokers.
Public Class PridaTiaTests
    Implements IDisposable

    Private ReadOnly msUserAppPath As String = Path.Combine(Path.GetTempPath(), "PridaTiaTests" & Guid.NewGuid().ToString("N"))
    Private ReadOnly msOldUserAppPath As String
    Private ReadOnly moOldDPMgr As IOTDPMgr

    Public Sub New()
        StartTests.FindPlugins()
        msOldUserAppPath = PelviLix.modAppUtils.UserAppPath
        moOldDPMgr = CallaRo.modMain.goIOTDPMgr
        Directory.CreateDirectory(Path.Combine(msUserAppPath, "Brokerage"))
        PelviLix.modAppUtils.UserAppPath = msUserAppPath
        File.Copy(Path.Combine(StartTests.AppFolder(), "..", "081_QuariRex", "Database", "Brokerage.otd"), CDBUtils.BrokerageDBPath.Replace("\", Path.DirectorySeparatorChar))
        ' The bars of XYZ, whose last close is 12.5
        File.WriteAllText(Path.Combine(msUserAppPath, "XYZ.csv"), "Date,Open,High,Low,Close,Volume" & vbLf & "2024-03-01,10,11,9,10.5,1000" & vbLf & "2024-03-04,10.5,13,10,12.5,1200" & vbLf)
        CallaRo.modMain.goIOTDPMgr = New Start.CBarFileDPMgr(msUserAppPath)
        Dim oDB As dao.Database = PelviLix.modUtility.goDBEngine().OpenDatabase(CDBUtils.BrokerageDBPath)
        AddAccount(oDB, "A1", True)
        Using oOrders As New COrderDatabase("Paper", oDB)
            oOrders.Insert(NewOrder("1", "MSFT", IOrder.enuOrderType.Limit, 27), False)
        End Using
        oDB.Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Start.modBrokerEngine.Shutdown()
        CallaRo.modMain.goIOTDPMgr = moOldDPMgr
        PelviLix.modAppUtils.UserAppPath = msOldUserAppPath
        Directory.Delete(msUserAppPath, True)
    End Sub

    Private Shared Sub AddAccount(ByVal oDB As dao.Database, ByVal sName As String, ByVal bDefault As Boolean)
        Dim oAccount As IAccount = New CAccount
        oAccount.AccountName = sName : oAccount.AccountNumber = sName & "-1" : oAccount.DefaultAccount = bDefault
        oAccount.OpeningBalance = 10000 : oAccount.CurrentCash = 10000 : oAccount.CurrentEquity = 10000
        Using oAccounts As New CAccountDatabase("Paper", oDB)
            oAccounts.Add(oAccount)
        End Using
    End Sub

    Private Shared Function NewOrder(ByVal sNumber As String, ByVal sSymbol As String, ByVal nType As IOrder.enuOrderType, ByVal dLimit As Double) As IOrder
        Dim oOrder As IOrder = New COrder
        oOrder.AccountName = "A1" : oOrder.OrderNumber = sNumber
        oOrder.Symbol = sSymbol : oOrder.Country = "US" : oOrder.SymbolType = enuSymbolType.enuStock
        oOrder.OrderAction = IOrder.enuOrderAction.Sell : oOrder.OrderType = nType
        oOrder.Quantity = 100 : oOrder.LimitPrice = dLimit
        oOrder.OrderDate = #3/4/2024 10:00:00 AM#
        Return oOrder
    End Function

    Private Shared Function Manager() As IBrokerManager
        Return Start.modBrokerEngine.BrokerManager()
    End Function

    <Fact>
    Public Sub TheStartConnectsTheDefaultBrokerPaperOnItsAccounts()
        Dim oClient As IBrokerClient = Manager().DefaultBroker

        Assert.Equal("Paper", oClient.Name)
        Assert.True(oClient.Connected)
        Assert.Equal("A1", oClient.DefaultAccount.AccountName)
        Assert.Equal("1", oClient.OpenOrderCollection.Orders.Single().OrderNumber)
    End Sub

    <Fact>
    Public Sub TheBrokerListHoldsPaperAndSimulationAsTheLicenceRefusesTheOthers()
        Dim asBrokers() As String = Nothing

        Assert.Equal(2, Manager().BrokerList(asBrokers))
        Assert.Equal({"Paper", "Simulation"}, asBrokers)
        Assert.False(Manager().HasGXTrader())
        Assert.False(Manager().HasTradeKing())
    End Sub

    <Fact>
    Public Sub AnUnknownBrokerIsRefusedAndTheConnectionKept()
        Dim sError As String = ""

        Assert.False(Manager().SetDefaultBroker("Nobody", True, sError))
        Assert.Contains("'Nobody' does not exist", sError)
        Assert.True(Manager().DefaultBroker.Connected)
    End Sub

    <Fact>
    Public Sub ThePortfolioUpdateFillsOpenOrdersAtTheirPriceOrTheLastBarsClose()
        Dim oClient As IBrokerClient = Manager().DefaultBroker
        Dim oDB As dao.Database = PelviLix.modUtility.goDBEngine().OpenDatabase(CDBUtils.BrokerageDBPath)
        Using oOrders As New COrderDatabase("Paper", oDB)
            For Each oOrder As IOrder In {NewOrder("2", "XYZ", IOrder.enuOrderType.Market, 0), NewOrder("3", "NOBARS", IOrder.enuOrderType.Market, 0)}
                oClient.OpenOrderCollection.AddOrder(oOrder.OrderNumber, oOrder)
                oOrders.Insert(oOrder, False)
            Next
        End Using
        oDB.Close()

        Manager().UpdatePortfolio()

        Assert.Equal(27.0, oClient.HistOrderCollection.Order("1").ExecutionPrice)
        Assert.Equal(12.5, oClient.HistOrderCollection.Order("2").ExecutionPrice)
        Assert.Equal(100.0F, oClient.HistOrderCollection.Order("2").QuantityFilled)
        ' Without a price or a bar the order stays open
        Assert.Equal("3", oClient.OpenOrderCollection.Orders.Single().OrderNumber)
        Assert.Equal(Now.Date, Manager().PortfolioDateUpdated.Date)
    End Sub

    <Fact>
    Public Sub AnImportedPortfolioAddsItsAccountsAndIsDeleted()
        Dim sImport As String = Path.Combine(msUserAppPath, "Import.otd")
        File.Copy(Path.Combine(StartTests.AppFolder(), "..", "081_QuariRex", "Database", "Brokerage.otd"), sImport)
        Dim oDB As dao.Database = PelviLix.modUtility.goDBEngine().OpenDatabase(sImport)
        AddAccount(oDB, "B1", False)
        oDB.Close()

        Manager().ImportPortfolio(sImport, "")
        Dim sError As String = ""
        Assert.True(Manager().SetDefaultBroker("Paper", True, sError))

        Assert.False(File.Exists(sImport))
        Assert.Equal({"A1", "B1"}, Manager().DefaultBroker.AccountCollection.Accounts.Select(Function(o) o.AccountName).OrderBy(Function(s) s).ToArray())
    End Sub

    <Fact>
    Public Sub ThePositionViewIsThePortfolioWindowOfTheConnectedBroker()
        Manager().ShowPositionInfo()

        Dim oForm As Form = Application.OpenForms.OfType(Of BelleTec.frmBrokerManager)().Single()
        Try
            Assert.True(oForm.Visible)
            Assert.Equal("tpOpenPositionInfo", CType(oForm.Controls.Find("tabBrokerAreas", True).Single(), TabControl).SelectedTab.Name)
        Finally
            oForm.Dispose()
        End Try
    End Sub

End Class
