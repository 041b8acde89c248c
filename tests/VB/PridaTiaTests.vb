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
        oAccount.OpeningBalance = 10000 : oAccount.CurrentCash = 10000 : oAccount.CurrentEquity = 10000 : oAccount.CurrentBP = 11000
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
    Public Sub AnAccountSavedInAFreshBrokersTableIsReadBackWithItsConnectionSettings()
        ' A brokerage database without the Brokers table, which the broker settings make
        Dim oDB As dao.Database = PelviLix.modUtility.goDBEngine().OpenDatabase(CDBUtils.BrokerageDBPath)
        oDB.Execute("DROP TABLE [Brokers]")
        oDB.Close()
        Manager()
        ' An account as the settings dialog saves it (frmBrokerageSettings.SetRow)
        Dim sUser As String = Convert.ToBase64String(PelviLix.modCommGlobal.EncryptTripleDES("me"))
        oDB = PelviLix.modUtility.goDBEngine().OpenDatabase(CDBUtils.BrokerageDBPath)
        oDB.Execute("INSERT INTO [Brokers] ([Name], [Broker], [UserID], [Password], [Default], [Host], [Port], [ClientID], [Timeout], [MaxLeverage], " &
                    "[ForexSpotCode], [ForexContributor], [PrimaryExchange], [DefaultCurrency]) VALUES ('Mine', 'Paper', '" & sUser & "', '" & sUser & "', False, '', 0, 0, 30, 2, 'Default', 'Default', '', '')")
        oDB.Close()
        Dim sError As String = ""

        ' The switch reads the account's settings (CBrokerSettings.GetBrokerInfo)
        Assert.True(Manager().SetDefaultBroker("Mine", True, sError), sError)
    End Sub

    ''' <summary>Runs a call during which each visible window of type T is closed (hidden, as the broker keeps it); a call still waiting 5 seconds on is ended: False</summary>
    Private Shared Function EndsOnceClosed(Of T As Form)(ByVal oCall As Action) As Boolean
        Dim nTicks As Integer
        Dim oTimer As New Timer With {.Interval = 200}
        AddHandler oTimer.Tick, Sub()
                                    nTicks += 1
                                    For Each oForm As Form In Application.OpenForms.OfType(Of T)().Where(Function(f) f.Visible).ToList()
                                        oForm.Close()
                                    Next
                                    If nTicks = 25 Then Application.ExitThread()
                                End Sub
        oTimer.Start()
        Try
            oCall()
        Finally
            oTimer.Dispose()
            For Each oForm As Form In Application.OpenForms.OfType(Of T)().ToList()
                oForm.Dispose()
            Next
        End Try
        Return nTicks < 25
    End Function

    <Fact>
    Public Sub TheBrokerCommandGoesOnOnceItsWindowIsClosed()
        Dim oOut As New StringWriter
        Assert.True(EndsOnceClosed(Of BelleTec.frmBrokerManager)(Sub() Start.modBrokerEngine.Broker({"accounts"}, oOut)))
        Assert.Contains("account A1 cash 10000 equity 10000", oOut.ToString())
    End Sub

    ''' <summary>Runs a call during which each message box is answered with the button named; the boxes' captions</summary>
    Private Shared Function Answering(ByVal sButton As String, ByVal oCall As Action) As List(Of String)
        Dim listCaptions As New List(Of String)
        Dim oTimer As New Timer With {.Interval = 200}
        AddHandler oTimer.Tick, Sub()
                                    For Each oBox As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal AndAlso f.Visible).ToList()
                                        listCaptions.Add(oBox.Text)
                                        oBox.Controls.OfType(Of Button)().First(Function(o) o.Text.Replace("&", "") = sButton).PerformClick()
                                    Next
                                End Sub
        oTimer.Start()
        Try
            oCall()
        Finally
            oTimer.Dispose()
        End Try
        Return listCaptions
    End Function

    ''' <summary>A click on the grid's first row (it is selected, and the buttons that act on it enabled)</summary>
    Private Shared Sub ClickFirstRow(ByVal oGrid As C1.Win.C1TrueDBGrid.C1TrueDBGrid)
        Dim oRect As Drawing.Rectangle = oGrid.GetRowDisplayRectangle(0, False)
        Dim oArgs As New MouseEventArgs(MouseButtons.Left, 1, oRect.X + 5, oRect.Y + 5, 0)
        For Each sEvent As String In {"OnMouseDown", "OnMouseUp"}
            GetType(Control).GetMethod(sEvent, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(oGrid, {oArgs})
        Next
    End Sub

    <Fact>
    Public Sub PortfolioWindowsCancelOrderAndClosePositionAreCarriedOutInTheBrokerageDatabase()
        ' A long of 100 XYZ (whose last close is 12.5)
        Dim oBuy As IOrder = NewOrder("9", "XYZ", IOrder.enuOrderType.Market, 0)
        oBuy.UnderlyerSymbol = "XYZ" : oBuy.UnderlyerCountry = "US" : oBuy.UnderlyerSymbolType = enuSymbolType.enuStock
        Dim oPositionMgr As IPositionManager = CBrokerUtils.CreatePosition(oBuy), oPosition As IPosition = CBrokerUtils.CreateSubPosition(oBuy)
        oPosition.CloseableQuantity = 100 : oPositionMgr.AddPosition(oPosition)
        Dim oDB As dao.Database = PelviLix.modUtility.goDBEngine().OpenDatabase(CDBUtils.BrokerageDBPath)
        Call New CPositionDatabase("Paper", oDB).Insert(oPositionMgr, False)
        oDB.Close()

        Manager().ShowPositionInfo()
        Dim oForm As Form = Application.OpenForms.OfType(Of BelleTec.frmBrokerManager)().Single()
        Try
            ' Close Position on its row: sold at the last close, the position moved to the history
            ClickFirstRow(Find(Of C1.Win.C1TrueDBGrid.C1TrueDBGrid)(oForm, "tdbOpenPositions"))
            Find(Of Button)(oForm, "cmdClosePosition").PerformClick()
            Assert.Equal({"2 XYZ Sell 100 12.5"}, FilledOrders())
            ' Cancel Order on the open order's row, confirmed: out of the open orders
            Find(Of TabControl)(oForm, "tabBrokerAreas").SelectedTab = Find(Of TabPage)(oForm, "tpOpenOrderInfo")
            ClickFirstRow(Find(Of C1.Win.C1TrueDBGrid.C1TrueDBGrid)(oForm, "tdbOpenOrders"))
            Assert.Equal({"Confirm Order Cancellation"}, Answering("Yes", Sub() Find(Of Button)(oForm, "cmdCancelOrder").PerformClick()))
            Assert.Empty(Find(Of C1.Win.C1TrueDBGrid.C1TrueDBGrid)(oForm, "tdbOpenPositions").Rows)
            Assert.Empty(Find(Of C1.Win.C1TrueDBGrid.C1TrueDBGrid)(oForm, "tdbOpenOrders").Rows)
        Finally
            oForm.Dispose()
        End Try
        oDB = PelviLix.modUtility.goDBEngine().OpenDatabase(CDBUtils.BrokerageDBPath)
        Dim colOpen As IOrderCollection = New COrderCollection, colPositions As IPositionCollection = New CPositionCollection, colHistPositions As IPositionHistCollection = New CPositionHistCollection
        Call New COrderDatabase("Paper", oDB).LoadOpenOrders(colOpen)
        Call New CPositionDatabase("Paper", oDB).LoadOpenPositions(colPositions)
        Call New CPositionDatabase("Paper", oDB).LoadHistPositions(colHistPositions)
        oDB.Close()
        Assert.Equal({0, 0}, {colOpen.NumOrders, colPositions.NumPositions})
        Assert.Equal(12.5, colHistPositions.SubPositions.Single().ExitPrice)
    End Sub

    ''' <summary>The open orders of the brokerage database: their numbers</summary>
    Private Shared Function OpenOrders() As String()
        Dim oDB As dao.Database = PelviLix.modUtility.goDBEngine().OpenDatabase(CDBUtils.BrokerageDBPath)
        Dim colOrders As IOrderCollection = New COrderCollection
        Call New COrderDatabase("Paper", oDB).LoadOpenOrders(colOrders)
        oDB.Close()
        Return colOrders.Orders.Select(Function(o) o.OrderNumber).OrderBy(Function(s) s).ToArray()
    End Function

    <Fact>
    Public Sub ANewOrderIsNumberedPastTheHighestOrderNumberAndTheOpenOrdersKeepTheirs()
        ' Open orders 1 and 3 (order 2 cancelled in an earlier run)
        Dim oDB As dao.Database = PelviLix.modUtility.goDBEngine().OpenDatabase(CDBUtils.BrokerageDBPath)
        Call New COrderDatabase("Paper", oDB).Insert(NewOrder("3", "ABC", IOrder.enuOrderType.Limit, 30), False)
        oDB.Close()

        Manager().DefaultBroker.PlaceOrder(New CTypePlaceOrderDetails With {.sSymbol = "XYZ", .nOrderAction = IOrder.enuOrderAction.Buy, .fQuantity = 10, .nOrderType = IOrder.enuOrderType.Market}, "", Nothing)

        Assert.Equal({"4 XYZ Buy 10 12.5"}, FilledOrders())
        Assert.Equal({"1", "3"}, OpenOrders())
    End Sub

    <Fact>
    Public Sub AClosePositionWithoutAPriceIsRefusedBeforeAnyOrderIsCancelledOrPlaced()
        ' A position in NOBARS (no bar file, so no price) and its open sell order 2
        Dim oSell As IOrder = NewOrder("2", "NOBARS", IOrder.enuOrderType.Limit, 30)
        oSell.UnderlyerSymbol = "NOBARS" : oSell.UnderlyerCountry = "US" : oSell.UnderlyerSymbolType = enuSymbolType.enuStock
        Dim oPositionMgr As IPositionManager = CBrokerUtils.CreatePosition(oSell), oPosition As IPosition = CBrokerUtils.CreateSubPosition(oSell)
        oPosition.CloseableQuantity = 100 : oPositionMgr.AddPosition(oPosition)
        Dim oDB As dao.Database = PelviLix.modUtility.goDBEngine().OpenDatabase(CDBUtils.BrokerageDBPath)
        Call New CPositionDatabase("Paper", oDB).Insert(oPositionMgr, False)
        Call New COrderDatabase("Paper", oDB).Insert(oSell, False)
        oDB.Close()
        Dim sError As String = ""

        Assert.False(Manager().DefaultBroker.CloseEntirePosition("A1", "NOBARS", "US", "", enuSymbolType.enuStock, False, sError))
        Assert.Equal("No price to close NOBARS at", sError)
        Assert.Equal({"1", "2"}, OpenOrders())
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

    ''' <summary>The XYZ bars as the start loads a bar file, the trade confirmation turned off as its "do not show again" leaves it</summary>
    Private Function XYZ() As CNSDPBase
        Using oIni As New PelviLix.CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)
            oIni.SaveData("Brokerage Options", "Use Trade Confirmation", False)
        End Using
        Return New Start.CBarFileDPMgr(msUserAppPath).LoadBarFile(Path.Combine(msUserAppPath, "XYZ.csv"))
    End Function

    ''' <summary>The filled orders of the brokerage database: number, symbol, action, quantity filled and price</summary>
    Private Shared Function FilledOrders() As String()
        Dim oDB As dao.Database = PelviLix.modUtility.goDBEngine().OpenDatabase(CDBUtils.BrokerageDBPath)
        Dim colOrders As IOrderCollection = New COrderCollection
        Using oOrders As New COrderDatabase("Paper", oDB)
            oOrders.LoadHistOrders(colOrders)
        End Using
        oDB.Close()
        Return colOrders.Orders.Select(Function(o) String.Join(" ", o.OrderNumber, o.Symbol, PelviLix.COrderUtils.OrderActionToString(o.OrderAction), o.QuantityFilled, o.ExecutionPrice)).ToArray()
    End Function

    ''' <summary>A control of the window by name (a designer's) or, for one made in code, by its field</summary>
    Private Shared Function Find(Of T As Control)(ByVal oParent As Control, ByVal sName As String) As T
        Dim oFound As Control = oParent.Controls.Find(sName, True).FirstOrDefault()
        If oFound Is Nothing Then oFound = CType(oParent.GetType().GetProperty(sName, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(oParent), Control)
        Return CType(oFound, T)
    End Function

    ''' <summary>The template that ships (the template manager's New, saved from the editor: a market buy of the plan's quantity), where the build lays it out</summary>
    Private Sub ShipTemplate()
        Directory.CreateDirectory(Path.Combine(msUserAppPath, "TradePlans"))
        File.Copy(Path.Combine(StartTests.AppFolder(), "..", "096_LanbeRa", "TradePlans", "Market.ott"), Path.Combine(msUserAppPath, "TradePlans", "Market.ott"))
    End Sub

    <Fact>
    Public Sub TradeManagersPlanFromTheShippedTemplateIsSubmittedAndItsOrderFilledInTheBrokerageDatabase()
        ShipTemplate()
        Directory.CreateDirectory(Path.Combine(msUserAppPath, "Profiles"))   ' where the allocation keeps the profile's settings
        Dim oDP As CNSDPBase = XYZ(), sError As String = ""
        Assert.True(Manager().TradePlanManager.CreateTradePlan(oDP, oDP.NumRec - 1, oDP.Close(oDP.NumRec - 1), IOrder.enuOrderAction.Buy, "Start", False, False, sError), sError)
        Dim oForm As Form = Application.OpenForms.OfType(Of LanbeRa.frmTradeManager)().Single()
        Try
            Assert.Equal("Market", Find(Of ComboBox)(oForm, "cmbTemplates").Text)
            ' The trade plan area: the plan's quantity edited to 30 and submitted
            Find(Of RadioButton)(oForm, "optTradePlan").Checked = True
            Dim oOrderInfo As Control = Find(Of Control)(oForm, "ctlGlobalOrderInfo")
            Find(Of TextBox)(oOrderInfo, "txtInitialQuantity").Text = "30"
            Find(Of Button)(oOrderInfo, "cmdSubmit").PerformClick()

            ' The paper broker filled it at the last close (its number follows the open order 1); the plan is done
            Assert.Equal({"2 XYZ Buy 30 12.5"}, FilledOrders())
            Assert.Null(Manager().TradePlanManager.ActiveTradePlan("A1", oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType))
            ' and the completed plan's cancelling of the symbol's open orders (none left) raised no alert
            Assert.Empty(Application.OpenForms.OfType(Of BelleTec.frmAlert)())
        Finally
            oForm.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub TradeManagersLimitPriceTypedIsTheOrdersPrice()
        ShipTemplate()
        Directory.CreateDirectory(Path.Combine(msUserAppPath, "Profiles"))
        ' A third bar (an order's levels are priced from the bar before)
        File.AppendAllText(Path.Combine(msUserAppPath, "XYZ.csv"), "2024-03-05,12.5,13,12,12.8,1000" & vbLf)
        Dim oDP As CNSDPBase = XYZ(), sError As String = ""
        Assert.True(Manager().TradePlanManager.CreateTradePlan(oDP, oDP.NumRec - 1, oDP.Close(oDP.NumRec - 1), IOrder.enuOrderAction.Buy, "Start", False, False, sError), sError)
        Dim oForm As Form = Application.OpenForms.OfType(Of LanbeRa.frmTradeManager)().Single()
        Try
            Dim oTrade As Control = Find(Of Control)(oForm, "ctlTrade"), oQuick As Control = Find(Of Control)(oTrade, "ctlOrderQuick")
            Find(Of TextBox)(oQuick, "txtQuantity").Text = "10"
            Find(Of ComboBox)(oQuick, "cmbOrderType").SelectedIndex = 1
            ' 41.10 typed key by key, each at the cursor
            Dim oLimit As TextBox = Find(Of TextBox)(oQuick, "txtLimitPrice")
            For Each c As Char In "41.10"
                oLimit.SelectedText = c
            Next
            Find(Of Button)(oTrade, "cmdSubmit").PerformClick()

            Assert.Equal({"2 XYZ Buy 10 41.1"}, FilledOrders())
        Finally
            oForm.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub OptionFinderOpensOnTheShippedOptionTemplateAndTheLicenceRefusesItsData()
        ' The templates that ship, where the build lays them out
        Directory.CreateDirectory(Path.Combine(msUserAppPath, "TradePlans"))
        For Each sFile As String In Directory.GetFiles(Path.Combine(StartTests.AppFolder(), "..", "096_LanbeRa", "TradePlans"))
            File.Copy(sFile, Path.Combine(msUserAppPath, "TradePlans", Path.GetFileName(sFile)))
        Next
        Dim oDP As CNSDPBase = XYZ()
        ' The bars' options data as the options data manager gives it without the licence: none
        oDP.OptionData = New PrilaVik.COptionable(oDP.Symbol, oDP.Country, oDP.Exchange)

        Assert.Equal({"Options Download Failure"}, Answering("OK", Sub() Manager().TradePlanManager.ShowOptionFinder(oDP, Nothing)))
        Dim oForm As Form = Application.OpenForms.OfType(Of LanbeRa.frmTradeManager)().Single()
        Try
            Assert.Equal({"Option"}, Find(Of ComboBox)(oForm, "cmbTemplates").Items.Cast(Of String)())
        Finally
            oForm.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub QuickTradesOrderIsSubmittedAndFilledInTheBrokerageDatabase()
        Dim oDP As CNSDPBase = XYZ()
        Manager().TradePlanManager.ShowQuickTrade(oDP)
        Dim oForm As Form = Application.OpenForms.OfType(Of LanbeRa.frmTradeQuick)().Single()
        Try
            Find(Of TextBox)(Find(Of Control)(oForm, "ctlOrderQuick"), "txtQuantity").Text = "40"
            Find(Of Button)(oForm, "cmdSubmit").PerformClick()

            Assert.Equal({"2 XYZ Buy 40 12.5"}, FilledOrders())
        Finally
            oForm.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub BasketSizesItsTradeFromItsShareOfTheBuyingPowerInIncrementsAndSubmitsItOnTheTemplateChosen()
        Dim oOldIni As PelviLix.CIni = PelviLix.modUtilityMain.goGlobals.goIni
        Dim nOldPeriodicity As enuPeriodicity = PelviLix.modUtilityMain.goGlobals.MainPeriodicity, nOldCompression As Short = PelviLix.modUtilityMain.goGlobals.MainCompression
        ShipTemplate()
        Dim oDP As CNSDPBase = XYZ()
        ' As the start sets them: the program's settings and the main periodicity, the bars'
        PelviLix.modUtilityMain.goGlobals.goIni = New PelviLix.CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)
        PelviLix.modUtilityMain.goGlobals.MainPeriodicity = enuPeriodicity.Daily : PelviLix.modUtilityMain.goGlobals.MainCompression = 1
        Try
            Manager().TradePlanManager.DisplayBasketUI("Test", {"XYZ"}, {oDP.Country}, {oDP.Exchange}, {oDP.SymbolType}, {"XYZ"})
            Dim oForm As Form = Application.OpenForms.OfType(Of LanbeRa.frmTradeBasket)().Single()
            Try
                ' Long, at the settings' defaults: 10% of the buying power for the basket, in increments of 10
                Find(Of RadioButton)(oForm, "optLong").Checked = True
                Dim oOrders As DataTable = CType(Find(Of C1.Win.C1TrueDBGrid.C1TrueDBGrid)(oForm, "tdbOrders").DataSource, DataView).Table
                Dim dEnd As Date = Now.AddSeconds(10)
                While CInt(oOrders.Rows(0)("Qty")) = 0 AndAlso Now < dEnd
                    Application.DoEvents()
                End While
                ' 10% of 11,000 is 1,100; at the last close 12.5 that buys 88, 90 in tens
                Assert.Equal({"12.5", "90", "1125"}, {CStr(oOrders.Rows(0)("Last")), CStr(oOrders.Rows(0)("Qty")), CStr(oOrders.Rows(0)("Net"))})

                ' Submitted on the shipped template: its plan buys the 90, which the paper broker fills
                Find(Of ComboBox)(oForm, "cmbTradeplan").SelectedItem = "Market"
                Find(Of Button)(oForm, "cmdSubmitOrders").PerformClick()
                Assert.Equal({"2 XYZ Buy 90 12.5"}, FilledOrders())
            Finally
                oForm.Dispose()
            End Try
        Finally
            PelviLix.modUtilityMain.goGlobals.goIni.Dispose()
            PelviLix.modUtilityMain.goGlobals.goIni = oOldIni
            PelviLix.modUtilityMain.goGlobals.MainPeriodicity = nOldPeriodicity : PelviLix.modUtilityMain.goGlobals.MainCompression = nOldCompression
        End Try
    End Sub

    <Fact>
    Public Sub ATradesListenerThatUnregistersListenersInItsCallbackLeavesTheOthersTheirTrades()
        Dim oManager As IDataManager = Manager().DataManager
        Dim oA As New CTradesListener("A"), oB As New CTradesListener("B"), oC As New CTradesListener("C")
        For Each oListener As CTradesListener In {oA, oB, oC}
            oManager.AddNotifyTicks(oListener)
            oManager.NotifyTicks("TRD", "US", "", enuSymbolType.enuStock, oListener)
        Next
        ' A one-shot listener: A leaves on its first trades, and takes C with it
        oA.OnTrades = Sub()
                          oManager.RemoveNotifyTicks(oA)
                          oManager.RemoveNotifyTicks(oC)
                      End Sub
        Dim afTicks() As Single = {12.5F}, adTimes() As Date = {#3/4/2024 10:00:00 AM#}

        CType(oManager, IOTDataNotifyTicks).NotifyTrades(oManager.GetDataObject("TRD", "US", "", enuSymbolType.enuStock), afTicks, adTimes)

        Assert.Equal({1, 1, 0}, {oA.Trades, oB.Trades, oC.Trades})
    End Sub

    <Fact>
    Public Sub AGroupPatternAlertFiresOnAPatternOfASymbolOfItsGroup()
        ' The shell's data server (XYZ is of the group MG1) and its pattern power, which the start does not make
        Dim oOldServer As IDataServer = CallaRo.modMain.goIDataServer, oOldCallback As IOTProcessCallback = PelviLix.modUtilityMain.goOTProcessCallback
        Dim oGroup As Object = New QuariRexTests.COptionDataOfTest(GetType(IOTRTData), New Dictionary(Of String, Object) From {{"get_Group", "MG1"}}).GetTransparentProxy()
        CallaRo.modMain.goIDataServer = CType(New QuariRexTests.COptionDataOfTest(GetType(IDataServer), New Dictionary(Of String, Object) From {{"GetDataReference", oGroup}}).GetTransparentProxy(), IDataServer)
        PelviLix.modUtilityMain.goOTProcessCallback = CType(New QuariRexTests.COptionDataOfTest(GetType(IOTProcessCallback), New Dictionary(Of String, Object) From {{"GetPatternPower", enuPatternPower.enuPatternPower1}}).GetTransparentProxy(), IOTProcessCallback)
        If CALMEVIA.CIDE.GetInstance() Is Nothing Then CALMEVIA.modGlobals.goIDE = New CALMEVIA.CIDE
        ' A daily alert on the pattern DJ in the group MG1, in the alerts' table that the alert manager makes
        Dim sDB As String = Path.Combine(msUserAppPath, "Alerts.otd"), oManager As IBrokerManager = Manager()
        Dim oAlerts As New PridaTia.CAlertManager(oManager.DataManager, oManager.AnalyzeManager, oManager.OTUtility, sDB)
        oAlerts.Dispose()
        Dim oDB As dao.Database = PelviLix.modUtility.goDBEngine().OpenDatabase(sDB)
        oDB.Execute("INSERT INTO [Alerts] ([Symbol], [Country], [Periodicity], [Compression], [RTField], [Status], [GTC], [AlertType], [AlertPatterns]) VALUES ('MG1', 'US', " &
                    CInt(enuPeriodicity.Daily) & ", 1, " & CInt(IAlertManager.enuAlertType.PatternsGroup) & ", 0, True, 0, 'DJ')")
        oDB.Close()
        oAlerts = New PridaTia.CAlertManager(oManager.DataManager, oManager.AnalyzeManager, oManager.OTUtility, sDB)
        Dim atPatterns(5) As TypePatternInfo
        atPatterns(1) = New TypePatternInfo With {.sShortName = "DJ", .nStrength = enuPatternPower.enuPatternPower3, .dDate = #3/4/2024#}
        Try
            ' The analysis reports the pattern DJ on XYZ
            CType(oManager.AnalyzeManager, INSAnalyzeNotify).NotifyPattern("XYZ", "US", "", enuSymbolType.enuStock, enuPeriodicity.Daily, 1, "", atPatterns)
        Finally
            oAlerts.Dispose()
            CallaRo.modMain.goIDataServer = oOldServer
            PelviLix.modUtilityMain.goOTProcessCallback = oOldCallback
        End Try

        ' The alert fired on XYZ: its hit is stored beside it
        oDB = PelviLix.modUtility.goDBEngine().OpenDatabase(sDB)
        Assert.Equal(1, CInt(oDB.OpenRecordset("SELECT COUNT(*) FROM [Alerts] WHERE [Symbol] = 'XYZ' AND [Status] = 1").Fields(0).Value))
        oDB.Close()
    End Sub

    Private Class CTradesListener
        Implements IOTDataNotifyTicks
        Public Trades As Integer
        Public OnTrades As Action
        Private ReadOnly msName As String
        Public Sub New(ByVal sName As String)
            msName = sName
        End Sub
        Public Sub NotifyTrades(ByVal oRTData As IOTRTData, ByRef afTicks() As Single, ByRef adTimes() As Date) Implements IOTDataNotifyTicks.NotifyTrades
            Trades += 1
            If OnTrades IsNot Nothing Then OnTrades()
        End Sub
        Public ReadOnly Property Name As String Implements IOTDataNotifyTicks.Name
            Get
                Return msName
            End Get
        End Property
    End Class

End Class
