Imports System.IO
Imports System.Windows.Forms
Imports CallaRo
Imports QuariRex
Imports Xunit

' 080's brokerage screens as the start opens them (Start's modBrokerage): on the paper broker's
' accounts, orders, positions and notifications in a brokerage database of the test's own (081's
' shipped one, filled through 081's storage classes as a broker stores them).
Public Class BelleTecTests
    Implements IDisposable

    Private ReadOnly msUserAppPath As String = Path.Combine(Path.GetTempPath(), "BelleTecTests" & Guid.NewGuid().ToString("N"))
    Private ReadOnly msOldUserAppPath As String

    Public Sub New()
        ' The start's globals and profile; the user's folder with the exchanges' database (a new position's countries)
        Start.modStart.OpenProfile(StartTests.AppFolder())
        msOldUserAppPath = PelviLix.modAppUtils.UserAppPath
        Directory.CreateDirectory(Path.Combine(msUserAppPath, "Brokerage"))
        Directory.CreateDirectory(Path.Combine(msUserAppPath, "Database"))
        File.Copy(Path.Combine(StartTests.AppFolder(), "Database", "ExchangeInfo.otd"), Path.Combine(msUserAppPath, "Database", "ExchangeInfo.otd"))
        PelviLix.modAppUtils.UserAppPath = msUserAppPath
        File.Copy(Path.Combine(StartTests.AppFolder(), "..", "081_QuariRex", "Database", "Brokerage.otd"), CDBUtils.BrokerageDBPath.Replace("\", Path.DirectorySeparatorChar))
        Dim oDB As dao.Database = PelviLix.modUtility.goDBEngine().OpenDatabase(CDBUtils.BrokerageDBPath)

        Dim oAccount As IAccount = New CAccount
        oAccount.AccountName = "A1" : oAccount.AccountNumber = "123-45" : oAccount.DefaultAccount = True
        oAccount.AccountType = IAccount.enuAccountType.enuMargin
        oAccount.OpeningBalance = 10000 : oAccount.CurrentCash = 7500 : oAccount.CurrentBP = 15000 : oAccount.CurrentEquity = 10100
        oAccount.AddTransaction(#3/1/2024#, IAccount.enuTransactionType.DEPOSIT, 10000, "opening")
        Call New CAccountDatabase(PaperBroker.modPaperBroker.BROKER, oDB).Add(oAccount)

        Dim oBuy As IOrder = NewOrder("1", IOrder.enuOrderAction.Buy, 25)
        oBuy.QuantityFilled = 100 : oBuy.ExecutionPrice = 25 : oBuy.ExecutionDate = #3/4/2024 10:05:00 AM# : oBuy.OrderEvent = IOrder.enuOrderEvent.Filled
        Call New COrderDatabase(PaperBroker.modPaperBroker.BROKER, oDB).Insert(oBuy, True)
        Call New COrderDatabase(PaperBroker.modPaperBroker.BROKER, oDB).Insert(NewOrder("2", IOrder.enuOrderAction.Sell, 27), False)

        Dim oManager As IPositionManager = CBrokerUtils.CreatePosition(oBuy)
        Dim oPosition As IPosition = CBrokerUtils.CreateSubPosition(oBuy)
        CBrokerUtils.AddPositionTransaction(oPosition, oBuy)
        oPosition.EntryPrice = 25 : oPosition.LastPrice = 26 : oPosition.CloseableQuantity = 100 : oPosition.AggregateQuantity = 100
        oManager.AddPosition(oPosition)
        Call New CPositionDatabase(PaperBroker.modPaperBroker.BROKER, oDB).Insert(oManager, False)

        Dim oNotification As IOrderNotification = New COrderNotification
        oNotification.AccountName = "A1" : oNotification.Symbol = "MSFT" : oNotification.Country = "US" : oNotification.Exchange = "NASDAQ"
        oNotification.SymbolType = enuSymbolType.enuStock : oNotification.Periodicity = enuPeriodicity.Daily : oNotification.Compression = 1
        oNotification.Date = #3/4/2024 4:00:00 PM# : oNotification.ProfitStopLevel = 28.5 : oNotification.LossStopLevel = 0
        Call New CNotificationData(PaperBroker.modPaperBroker.BROKER, oDB).Insert(oNotification, False)
        oDB.Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each oForm As Form In Application.OpenForms.Cast(Of Form)().ToList()
            oForm.Dispose()
        Next
        Start.modBrokerage.Disconnect()
        PelviLix.modAppUtils.UserAppPath = msOldUserAppPath
        Directory.Delete(msUserAppPath, True)
    End Sub

    Private Shared Function NewOrder(ByVal sNumber As String, ByVal nAction As IOrder.enuOrderAction, ByVal dPrice As Double) As IOrder
        Dim oOrder As IOrder = New COrder
        oOrder.AccountName = "A1" : oOrder.OrderNumber = sNumber : oOrder.Token = PaperBroker.modPaperBroker.BROKER & "-" & sNumber
        oOrder.Symbol = "MSFT" : oOrder.Country = "US" : oOrder.Exchange = "NASDAQ"
        oOrder.UnderlyerSymbol = "MSFT" : oOrder.UnderlyerCountry = "US" : oOrder.UnderlyerExchange = "NASDAQ"
        oOrder.SymbolType = enuSymbolType.enuStock : oOrder.UnderlyerSymbolType = enuSymbolType.enuStock
        oOrder.OrderAction = nAction : oOrder.OrderType = IOrder.enuOrderType.Limit
        oOrder.Quantity = 100 : oOrder.LimitPrice = dPrice
        oOrder.Route = PelviLix.COrderUtils.DefaultRoute : oOrder.TimeInForce = IOrder.enuTimeInForce.Day
        oOrder.OrderDate = #3/4/2024 10:00:00 AM# : oOrder.OrderEvent = IOrder.enuOrderEvent.Submitted
        Return oOrder
    End Function

    ' A window shown as the start shows it, and a control of it by name
    Private Shared Function Shown(Of T As Form)(ByVal oForm As T) As T
        oForm.Show()
        Application.DoEvents()
        Return oForm
    End Function

    Private Shared Function Find(Of T As Control)(ByVal oForm As Form, ByVal sName As String) As T
        Return CType(oForm.Controls.Find(sName, True).Single(), T)
    End Function

    ' The text a grid shows in a row for a field
    Private Shared Function Cell(ByVal oForm As Form, ByVal sGrid As String, ByVal nRow As Integer, ByVal sField As String) As String
        Dim oGrid As C1.Win.C1TrueDBGrid.C1TrueDBGrid = Find(Of C1.Win.C1TrueDBGrid.C1TrueDBGrid)(oForm, sGrid)
        Return oGrid.Columns(sField).CellText(nRow)
    End Function

    <Fact>
    Public Sub PortfolioShowsTheDefaultAccountsBalancesTransactionsAndOrders()
        Dim oForm As Form = Shown(Start.modBrokerage.BrokerManager())

        Assert.Equal("123-45", Find(Of Label)(oForm, "lblNumberValue").Text)
        Assert.Equal("$7,500.00", Cell(oForm, "tdbAccount", 5, "Value"))
        Assert.Equal("$10,100.00", Cell(oForm, "tdbAccount", 7, "Value"))
        ' The cash transactions by their type's name; the order history with the filled buy, the open orders with the sell
        Assert.Equal("Deposit", Cell(oForm, "tdbCashTransactions", 0, "Type"))
        Assert.Equal("Buy", Cell(oForm, "tdbHistOrders", 0, "Order Action"))
        Assert.Equal("Sell", Cell(oForm, "tdbOpenOrders", 0, "Order Action"))
    End Sub

    <Fact>
    Public Sub PortfolioShowsEachOpenOrderByItsToken()
        ' A second open order, its token set as the paper broker sets it (README's recipe)
        Dim oDB As dao.Database = PelviLix.modUtility.goDBEngine().OpenDatabase(CDBUtils.BrokerageDBPath)
        Call New COrderDatabase(PaperBroker.modPaperBroker.BROKER, oDB).Insert(NewOrder("3", IOrder.enuOrderAction.Sell, 28), False)
        oDB.Close()
        Dim oForm As Form = Shown(Start.modBrokerage.BrokerManager())

        Assert.Equal({"Paper-2", "Paper-3"}, {Cell(oForm, "tdbOpenOrders", 0, "Order Token"), Cell(oForm, "tdbOpenOrders", 1, "Order Token")})
    End Sub

    <Fact>
    Public Sub OpenOrderClickedIsTheOneEdited()
        Dim oForm As Form = Shown(Start.modBrokerage.BrokerManager())
        Dim oOut As New StringWriter
        Start.modBrokerage.PrintEvents(oForm, oOut)
        Dim oGrid As C1.Win.C1TrueDBGrid.C1TrueDBGrid = Find(Of C1.Win.C1TrueDBGrid.C1TrueDBGrid)(oForm, "tdbOpenOrders")

        ' A click on the order's row selects it (CGrid: one row a click) and enables its cancel
        Dim oRect As Drawing.Rectangle = oGrid.GetRowDisplayRectangle(0, False)
        Dim oArgs As New MouseEventArgs(MouseButtons.Left, 1, oRect.X + 5, oRect.Y + 5, 0)
        For Each sEvent As String In {"OnMouseDown", "OnMouseUp"}
            GetType(Control).GetMethod(sEvent, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(oGrid, {oArgs})
        Next
        Assert.True(Find(Of Button)(oForm, "cmdCancelOrder").Enabled)
        ' Its menu's Edit Order hands the order's number on
        Dim oControl As Object = oGrid.Parent
        CType(oControl.GetType().GetProperty("mnuOrdersEdit", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(oControl), MenuItem).PerformClick()
        Assert.Equal("OnEditOrder 2" & Environment.NewLine, oOut.ToString())
    End Sub

    <Fact>
    Public Sub PositionAddedWithNoManagerIsClosedAndEdited()
        Dim oForm As Form = Shown(Start.modBrokerage.BrokerManager())
        Dim oOut As New StringWriter
        Start.modBrokerage.PrintEvents(oForm, oOut)
        Dim oPosition As IPosition = New CPosition
        oPosition.AccountName = "A1" : oPosition.Symbol = "IBM" : oPosition.Country = "US" : oPosition.Exchange = "NYSE" : oPosition.SymbolType = enuSymbolType.enuStock
        oPosition.EntryDate = #3/4/2024# : oPosition.AggregateQuantity = 1 : oPosition.ManagerID = Nothing
        CType(oForm, IPositionEventsNotify).PositionAdded(oPosition)

        ' Its row selected, the menu's Close and Edit hand it on, with no manager
        Dim oGrid As C1.Win.C1TrueDBGrid.C1TrueDBGrid = Find(Of C1.Win.C1TrueDBGrid.C1TrueDBGrid)(oForm, "tdbOpenPositions")
        oGrid.SelectedRows.Clear()
        oGrid.SelectedRows.Add(CType(oGrid.DataSource, Data.DataView).Cast(Of Data.DataRowView)().ToList().FindIndex(Function(o) CStr(o("Symbol")) = "IBM"))
        For Each sMenu As String In {"mnuPositionsClose", "mnuPositionsEdit"}
            CType(oGrid.Parent.GetType().GetProperty(sMenu, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(oGrid.Parent), MenuItem).PerformClick()
        Next
        Assert.Equal("OnClosePosition A1  IBM US NYSE 1" & Environment.NewLine & "OnEditPosition A1 IBM False" & Environment.NewLine, oOut.ToString())
    End Sub

    <Fact>
    Public Sub EditOrderIsOfferedBesideCancelForAPaperBroker()
        Dim oForm As Form = Shown(Start.modBrokerage.BrokerManager())
        Find(Of TabControl)(oForm, "tabBrokerAreas").SelectedTab = Find(Of TabPage)(oForm, "tpOpenOrderInfo")
        Application.DoEvents()

        Assert.True(Find(Of Button)(oForm, "cmdEditOrder").Visible)
        Assert.NotEqual(Find(Of Button)(oForm, "cmdEditOrder").Location, Find(Of Button)(oForm, "cmdCancelOrder").Location)
    End Sub

    <Fact>
    Public Sub HistoricalPositionRemovedLeavesAnotherManagersOfTheSameKey()
        Dim oForm As Form = Shown(Start.modBrokerage.BrokerManager())
        Dim aoPositions(1) As IPosition
        For nIndex As Integer = 0 To 1
            aoPositions(nIndex) = New CPosition
            aoPositions(nIndex).AccountName = "A1" : aoPositions(nIndex).Symbol = "IBM" : aoPositions(nIndex).Country = "US" : aoPositions(nIndex).Exchange = "NYSE"
            aoPositions(nIndex).SymbolType = enuSymbolType.enuStock : aoPositions(nIndex).EntryDate = #3/1/2024# : aoPositions(nIndex).ExitDate = #3/5/2024#
            aoPositions(nIndex).ManagerID = "M" & nIndex
            CType(oForm, IPositionEventsNotify).PositionHistoryAdded(aoPositions(nIndex))
        Next
        CType(oForm, IPositionEventsNotify).PositionHistoryRemoved(aoPositions(0))

        Dim oView As Data.DataView = CType(Find(Of C1.Win.C1TrueDBGrid.C1TrueDBGrid)(oForm, "tdbHistPositions").DataSource, Data.DataView)
        Assert.Equal({"M1"}, oView.Cast(Of Data.DataRowView)().Where(Function(o) CStr(o("Symbol")) = "IBM").Select(Function(o) CStr(o("ManagerID"))).ToArray())
    End Sub

    <Fact>
    Public Sub OptionGroupsEachShowTheirOwnPercent()
        Dim oForm As Form = Shown(Start.modBrokerage.BrokerManager())
        Find(Of RadioButton)(oForm, "optDisplayOptions").Checked = True
        ' Two option positions on two underliers (100 on 1000, -50 on 500), then a stock of no group
        For Each oValues As Object() In {New Object() {"AAA", enuSymbolType.enuSymbolTypeOption, 100.0, 1000.0}, New Object() {"BBB", enuSymbolType.enuSymbolTypeOption, -50.0, 500.0}, New Object() {"CCC", enuSymbolType.enuStock, 10.0, 100.0}}
            Dim oPosition As IPosition = New CPosition
            oPosition.AccountName = "A1" : oPosition.Symbol = CStr(oValues(0)) & "1" : oPosition.Country = "US" : oPosition.Exchange = "NASDAQ" : oPosition.SymbolType = CType(oValues(1), enuSymbolType)
            oPosition.UnderlyerSymbol = CStr(oValues(0)) : oPosition.UnderlyerCountry = "US" : oPosition.UnderlyerExchange = "NASDAQ" : oPosition.UnderlyerSymbolType = enuSymbolType.enuStock
            oPosition.EntryDate = #3/4/2024# : oPosition.AggregateQuantity = 1 : oPosition.CurrentPL = CDbl(oValues(2)) : oPosition.Investment = CDbl(oValues(3))
            CType(oForm, IPositionEventsNotify).PositionAdded(oPosition)
        Next

        Dim oView As Data.DataView = CType(Find(Of C1.Win.C1TrueDBGrid.C1TrueDBGrid)(oForm, "tdbOPGrouping").DataSource, Data.DataView)
        Assert.Equal({"AAA 0.1", "BBB -0.1"}, oView.Cast(Of Data.DataRowView)().Select(Function(o) CStr(o("Grouping")) & " " & CStr(o("CurrentPLPercent"))).OrderBy(Function(s) s).ToArray())
    End Sub

    <Fact>
    Public Sub AccountRemovedTakesItsOptionGroupsAlong()
        Dim oForm As Form = Shown(Start.modBrokerage.BrokerManager())
        Find(Of RadioButton)(oForm, "optDisplayOptions").Checked = True
        Dim oPosition As IPosition = New CPosition
        oPosition.AccountName = "A1" : oPosition.Symbol = "AAA1" : oPosition.Country = "US" : oPosition.Exchange = "NASDAQ" : oPosition.SymbolType = enuSymbolType.enuSymbolTypeOption
        oPosition.UnderlyerSymbol = "AAA" : oPosition.UnderlyerCountry = "US" : oPosition.UnderlyerExchange = "NASDAQ" : oPosition.UnderlyerSymbolType = enuSymbolType.enuStock
        oPosition.EntryDate = #3/4/2024# : oPosition.AggregateQuantity = 1
        CType(oForm, IPositionEventsNotify).PositionAdded(oPosition)
        CType(oForm, IAccountEventsNotify).AccountRemoved(Start.modBrokerage.Broker().DefaultAccount)

        Assert.Equal(0, CType(Find(Of C1.Win.C1TrueDBGrid.C1TrueDBGrid)(oForm, "tdbOPGrouping").DataSource, Data.DataView).Count)
    End Sub

    <Fact>
    Public Sub EquityTabOfAVirtualPaperBrokerRecalculatesEquity()
        ' A virtual broker's window has no cash tab
        Dim oForm As New BelleTec.frmBrokerManager
        oForm.Initialize(True, False, False, False, Start.modBrokerage.Broker(), Start.modBrokerage.Broker().TradePlanManager, Nothing, 0)
        oForm.AccountsAdded(Start.modBrokerage.Broker().AccountCollection)
        Shown(oForm)
        Dim oOut As New StringWriter
        Start.modBrokerage.PrintEvents(oForm, oOut)
        Find(Of TabControl)(oForm, "tabBrokerAreas").SelectedTab = Find(Of TabPage)(oForm, "tpEquityCurveInfo")
        Application.DoEvents()

        Assert.Equal("OnCalculateEquity A1" & Environment.NewLine, oOut.ToString())
    End Sub

    <Fact>
    Public Sub EquityTabWithNoAccountChosenRecalculatesNothing()
        ' An account added to the open window refills the accounts' box with none chosen
        Dim oForm As BelleTec.frmBrokerManager = Shown(Start.modBrokerage.BrokerManager())
        Dim oAccount As IAccount = New CAccount
        oAccount.AccountName = "B2"
        oForm.AccountAdded(oAccount)
        Dim oOut As New StringWriter
        Start.modBrokerage.PrintEvents(oForm, oOut)
        Find(Of TabControl)(oForm, "tabBrokerAreas").SelectedTab = Find(Of TabPage)(oForm, "tpEquityCurveInfo")
        Application.DoEvents()

        Assert.Equal("", oOut.ToString())
    End Sub

    <Fact>
    Public Sub EquityCurveShowsTheAccountsStatistics()
        Dim oForm As Form = Shown(Start.modBrokerage.BrokerManager())
        Dim oAccount As IAccount = Start.modBrokerage.Broker().DefaultAccount

        Assert.Equal(Format(oAccount.StartingBalance, "$0.00"), Find(Of Label)(oForm, "lblStartingBalanceValue").Text)
        Assert.Equal(oAccount.NumberOfTrades.ToString(), Find(Of Label)(oForm, "lblNoOfTradesValue").Text)
    End Sub

    <Fact>
    Public Sub NotificationAcknowledgedIsRaisedWithItsSymbol()
        Dim oForm As Form = Shown(Start.modBrokerage.NotifyConfirm())
        Dim oOut As New StringWriter
        Start.modBrokerage.PrintEvents(oForm, oOut)
        Dim oGrid As C1.Win.C1TrueDBGrid.C1TrueDBGrid = Find(Of C1.Win.C1TrueDBGrid.C1TrueDBGrid)(oForm, "tdbOpenNotifications")

        ' Ticked as acknowledged, the notification is handed on to the broker
        oGrid.CurrentCell = oGrid.Rows(0).Cells("Acknowledged")
        oGrid.Rows(0).Cells("Acknowledged").Value = True
        Assert.Equal("OnNotificationAcknowledged MSFT" & Environment.NewLine, oOut.ToString())
    End Sub

    <Fact>
    Public Sub NotificationRepeatedWithFractionalSecondsReplacesItsRow()
        Dim oForm As BelleTec.frmNotifyConfirm = Shown(Start.modBrokerage.NotifyConfirm())
        Dim oNotification As IOrderNotification = New COrderNotification
        oNotification.AccountName = "A1" : oNotification.Symbol = "MSFT" : oNotification.Country = "US" : oNotification.Exchange = "NASDAQ"
        oNotification.SymbolType = enuSymbolType.enuStock : oNotification.Periodicity = enuPeriodicity.Daily : oNotification.Compression = 1
        oNotification.Date = #3/4/2024 4:00:00 PM#.AddMilliseconds(250)
        oForm.AddNotification(oNotification, True)
        oForm.AddNotification(oNotification, True)

        ' The stored notification at 16:00:00 and the repeated one at 16:00:00.250, once
        Assert.Equal(2, CType(Find(Of C1.Win.C1TrueDBGrid.C1TrueDBGrid)(oForm, "tdbOpenNotifications").DataSource, Data.DataView).Count)
    End Sub

    <Fact>
    Public Sub NewCashTransactionIsADepositOfHalfTheCash()
        Dim oForm As Form = Start.modBrokerage.Dialog("BelleTec.frmCash")

        Assert.EndsWith(" Deposit 3750 ", Start.modBrokerage.Values(oForm))
    End Sub

    <Fact>
    Public Sub PositionClosesAtItsLastPrice()
        Dim oForm As Form = Start.modBrokerage.Dialog("BelleTec.frmClosePosition")

        Assert.Contains(" exit " & Now.ToString("yyyy-MM-dd") & " 26 ", Start.modBrokerage.Values(oForm))
    End Sub

    <Fact>
    Public Sub PositionEditedKeepsItsTransactions()
        Dim oForm As Form = Start.modBrokerage.Dialog("BelleTec.frmNewPosition")

        Assert.StartsWith("MSFT entry 2024-03-04 25 ", Start.modBrokerage.Values(oForm))
        Assert.Contains(" quantity 100 ", Start.modBrokerage.Values(oForm))
    End Sub

    <Fact>
    Public Sub AccountSetupTakesTheMarginAsAPercentage()
        Dim oForm As Form = Start.modBrokerage.Dialog("BelleTec.frmAccountSetup")
        Find(Of TextBox)(oForm, "txtMaxMargin").Text = "50"

        Assert.Equal("A1 123-45 opening 10000 cash 7500 equity 10100 buying power 15000 margin 0.5 tax type 3", Start.modBrokerage.Values(oForm))
    End Sub

    <Fact>
    Public Sub OrderEditedAndFilled()
        Dim oSetup As Form = Start.modBrokerage.Dialog("BelleTec.frmOrderSetup")
        Find(Of TextBox)(oSetup, "txtQuantity").Text = "50"
        Assert.Equal("MSFT Sell Limit 50 limit 27 stop 0 Day", Start.modBrokerage.Values(oSetup))

        Dim oConfirm As Form = Start.modBrokerage.Dialog("BelleTec.frmOrderConfirm")
        Find(Of TextBox)(oConfirm, "txtFillPrice").Text = "26.5"
        Assert.Equal("2024-03-04 10:00 26.5", Start.modBrokerage.Values(oConfirm))
    End Sub

    <Fact>
    Public Sub AccountSelectOffersTheChosenAccountsFolios()
        Dim oForm As New BelleTec.frmAccountSelect
        oForm.Initialize({"A1", "B2", "A1", "A1"}, {"f1", "g1", "f2", "f1"})
        Find(Of ComboBox)(oForm, "cmbAccount").SelectedIndex = 1
        Find(Of ComboBox)(oForm, "cmbAccount").SelectedIndex = 0
        Dim sAccount As String = Nothing, sFolio As String = Nothing
        oForm.GetValues(sAccount, sFolio)

        Assert.Equal({"f1", "f2"}, Find(Of ComboBox)(oForm, "cmbFolio").Items.Cast(Of String)().ToArray())
        Assert.Equal({"A1", "f1"}, {sAccount, sFolio})
    End Sub

    <Fact>
    Public Sub AlertCountsDownItsTimeout()
        Using oForm As New BelleTec.frmAlert
            oForm.ShowAlert("Alert", "MSFT 26", 30)
            Dim oLabel As Label = Find(Of Label)(oForm, "lblElapsed")
            Assert.Equal("30", oLabel.Text)
            ' The timer shows the seconds left, each whole second elapsed taken off
            Dim dEnd As Date = Now.AddSeconds(5)
            While oLabel.Text = "30" AndAlso Now < dEnd
                Application.DoEvents()
                Threading.Thread.Sleep(50)
            End While
            Assert.Equal("29", oLabel.Text)
        End Using
    End Sub

End Class
