Option Strict Off
Option Explicit On

Imports CallaRo

' Stand-in, written for this project, for the platform's paper broker client ("Paper"; its lab-mode
' twin "Paper-LabMode"), a broker outside this repository that 079's broker manager loads from
' AppPath\SDK\Brokers (AddSDKBrokers: a class of IBrokerClient made with the notification manager).
' Connected, its accounts, orders, confirmations and positions are those the brokerage database
' holds for it (modPaperBroker.Connect), and its trade plans are followed by a trade-plan manager
' of its own (096's CTradePlanManager). It accepts an order and fills it at once: at its limit or
' stop price, else at the last price given, else at the close of the symbol's last bar (the start's
' bar files; without any price it stays open until the portfolio's update), and reports it
' (submitted, executed, moved to the history) through the notification
' manager, which hands it to the notifies advised for this broker. Its views are 080's portfolio
' window (an order cancelled there is cancelled, a position closed is sold or covered at once, as
' an order is filled, and moved to the history) and notifications window. What it does not rebuild (positions opened by fills, margin, commissions,
' multi-leg orders, account changes) it answers plainly.

''' <summary>The paper broker client</summary>
Public Class CPaperClient
    Implements IBrokerClient, INSAnalyzeNotify

    Private ReadOnly moNotify As QuariRex.CNotificationManager
    Private ReadOnly msBroker As String
    Private moDB As dao.Database
    Private moBroker As IBrokerClient
    Private moTradePlanManager As ITradePlanManager
    Private mnNextOrder As Integer

    Public Sub New(ByVal oNotifyManager As QuariRex.CNotificationManager)
        Me.New(oNotifyManager, modPaperBroker.BROKER)
    End Sub

    Protected Sub New(ByVal oNotifyManager As QuariRex.CNotificationManager, ByVal sBroker As String)
        moNotify = oNotifyManager
        msBroker = sBroker
    End Sub

    Public Function Connect(ByVal sUserID As String, ByVal sPassword As String, ByVal sBrokerName As String, ByVal sHost As String, ByVal nPort As Integer, ByVal nClientID As Integer, ByVal sToken As String, ByVal sTokenSecret As String, ByVal nTimeout As Integer, ByVal fMaxLeverage As Single, ByVal sForexSpotCode As String, ByVal sForexContributor As String, ByVal sPrimaryExchange As String, ByVal sDefaultCurrency As String, ByRef bUnrecoverableError As Boolean, ByRef sError As String) As Boolean Implements IBrokerClient.Connect
        Disconnect()
        moDB = PelviLix.modUtility.goDBEngine().OpenDatabase(QuariRex.CDBUtils.BrokerageDBPath())
        moBroker = modPaperBroker.Connect(moDB, msBroker)
        mnNextOrder = OpenOrderCollection.Orders.Concat(HistOrderCollection.Orders).Select(Function(o) CInt(Val(o.OrderNumber))).DefaultIfEmpty().Max()
        ' Its trade plans are followed by a trade-plan manager of its own (096), on the broker manager's data
        With PelviLix.modUtilityMain.goBrokerManager
            moTradePlanManager = New LanbeRa.CTradePlanManager(Me, .DataManager, .AnalyzeManager, .OTUtility, Nothing, New PelviLix.frmThreadSynch, moDB, True)
        End With
        moNotify.NotifyBrokerEvent(msBroker, DefaultAccount?.AccountName, QuariRex.CNotificationManager.enuBrokerEvent.enuConnect, True, False)
        Return True
    End Function

    Public Function Disconnect() As Boolean Implements IBrokerClient.Disconnect
        If moDB Is Nothing Then Return True
        moTradePlanManager.Dispose()
        moDB.Close()
        moDB = Nothing
        moBroker = Nothing
        moNotify.NotifyBrokerEvent(msBroker, "", QuariRex.CNotificationManager.enuBrokerEvent.enuDisconnect, True, False)
        Return True
    End Function

    ''' <summary>Places the order in the default account (or the one given) and fills it</summary>
    Public Function PlaceOrder(ByVal oOrderDetails As CTypePlaceOrderDetails, ByRef sOrderToken As String, ByRef aoOrdersToSubmit As List(Of ITradePlanOrder)) As Boolean Implements IBrokerClient.PlaceOrder
        Dim oOrder As IOrder = New QuariRex.COrder
        With oOrderDetails
            mnNextOrder += 1
            If String.IsNullOrEmpty(sOrderToken) Then sOrderToken = msBroker & "-" & mnNextOrder
            oOrder.OrderNumber = CStr(mnNextOrder) : oOrder.Token = sOrderToken
            oOrder.AccountName = If(String.IsNullOrEmpty(.sAccountName), DefaultAccount.AccountName, .sAccountName)
            oOrder.Symbol = .sSymbol : oOrder.OptionContract = .OptionContract
            oOrder.Periodicity = .nPeriodicity : oOrder.Compression = .nCompression
            oOrder.OrderAction = .nOrderAction : oOrder.OrderType = .nOrderType : oOrder.TimeInForce = .nOrderTIF : oOrder.Route = .sOrderRoute
            oOrder.Quantity = .fQuantity : oOrder.QuantityRemaining = .fQuantity
            oOrder.LastPrice = .dLastPrice : oOrder.LimitPrice = .dLimitPrice : oOrder.StopPrice = .dStopPrice : oOrder.TrailOffset = .dTrailOffset
            oOrder.OrderDate = Now : oOrder.Submitted = True
        End With
        OpenOrderCollection.AddOrder(oOrder.OrderNumber, oOrder)
        Using oOrders As New QuariRex.COrderDatabase(msBroker, moDB)
            oOrders.Insert(oOrder, False)
        End Using
        moNotify.NotifyOrderEvent(msBroker, QuariRex.CNotificationManager.enuOrderEvent.enuOrderSubmitted, oOrder)
        Fill(oOrder)
        Return True
    End Function

    ' The close of the symbol's last bar (the start's bar files), 0 where it has none
    Private Function LastClose(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Double
        If modMain.goIOTDPMgr Is Nothing Then Return 0
        Dim oDP As IOTDP = modMain.goIOTDPMgr.GetDPEx(sSymbol, sCountry, sExchange, nSymbolType, New tSymbol, enuPeriodicity.Daily, 1, False)
        Return If(oDP IsNot Nothing AndAlso oDP.NumRec > 0, oDP.Close(oDP.NumRec - 1), 0)
    End Function

    ' The fill of an open order: the whole quantity at the order's price, the last price, or the
    ' last bar's close; without any of them it stays open
    Private Sub Fill(ByVal oOrder As IOrder)
        Dim dPrice As Double = If(oOrder.LimitPrice <> 0, oOrder.LimitPrice, If(oOrder.StopPrice <> 0, oOrder.StopPrice, oOrder.LastPrice))
        If dPrice = 0 Then dPrice = LastClose(oOrder.Symbol, oOrder.Country, oOrder.Exchange, oOrder.SymbolType)
        If dPrice = 0 Then Exit Sub
        OpenOrderCollection.RemoveOrder(oOrder.OrderNumber)
        oOrder.ExecutionPrice = dPrice : oOrder.ExecutionDate = Now
        oOrder.QuantityFilled = oOrder.Quantity : oOrder.QuantityFilledLast = oOrder.Quantity : oOrder.QuantityRemaining = 0
        oOrder.OrderEvent = IOrder.enuOrderEvent.enuOrderExecuted
        HistOrderCollection.AddOrder(oOrder.OrderNumber, oOrder)
        Using oOrders As New QuariRex.COrderDatabase(msBroker, moDB)
            oOrders.Remove(oOrder, False)
            oOrders.Insert(oOrder, True)
        End Using
        moNotify.NotifyOrderEvent(msBroker, QuariRex.CNotificationManager.enuOrderEvent.enuOrderRemoved, oOrder)
        moNotify.NotifyOrderEvent(msBroker, QuariRex.CNotificationManager.enuOrderEvent.enuOrderExecuted, oOrder)
        moNotify.NotifyOrderEvent(msBroker, QuariRex.CNotificationManager.enuOrderEvent.enuOrderHistoryAdded, oOrder)
    End Sub

    ''' <summary>The portfolio window (080) on the broker's accounts, orders and positions; its order and position requests are the broker's to carry out, and it is told what changed</summary>
    Private Function Portfolio() As BelleTec.frmBrokerManager
        Dim oForm As New BelleTec.frmBrokerManager
        oForm.Initialize(False, False, False, False, Me, TradePlanManager, Nothing, 0)
        oForm.AccountsAdded(AccountCollection)
        oForm.OpenOrdersAdded(OpenOrderCollection)
        oForm.HistOrdersAdded(HistOrderCollection)
        oForm.OpenPositionsAdded(OpenPositionCollection)
        oForm.HistPositionsAdded(HistPositionCollection)
        AdviseOrderEvents(oForm, "") : AdvisePositionEvents(oForm, "")
        AddHandler oForm.OnCancelOrder, Sub(sOrderNumber As String)
                                            Dim sError As String = ""
                                            If Not CancelOrder(sOrderNumber, sError) Then oForm.ShowError(sError)
                                        End Sub
        AddHandler oForm.OnClosePosition, Sub(sAccountName As String, sManagerID As String, sSymbol As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType)
                                              Dim sError As String = ""
                                              If Not CloseEntirePosition(sAccountName, sSymbol, sCountry, sExchange, nSymbolType, False, sError) Then oForm.ShowError(sError)
                                          End Sub
        Return oForm
    End Function

    Public Sub ShowAccountInfo() Implements IBrokerClient.ShowAccountInfo
        Portfolio().ShowAccountInfo()
    End Sub

    Public Sub ShowPositionInfo() Implements IBrokerClient.ShowPositionInfo
        Portfolio().ShowPositionInfo()
    End Sub

    Public Sub ShowOrderInfo() Implements IBrokerClient.ShowOrderInfo
        Portfolio().ShowOrderInfo()
    End Sub

    ''' <summary>The notifications window (080) with the broker's notifications and confirmations</summary>
    Public Sub ShowNotifications() Implements IBrokerClient.ShowNotifications
        Dim oForm As New BelleTec.frmNotifyConfirm
        oForm.Initialize(DefaultAccount, 0)
        oForm.AddNotifications(modPaperBroker.Notifications(moDB, False, msBroker), True)
        oForm.AddNotifications(modPaperBroker.Notifications(moDB, True, msBroker), False)
        oForm.AddConfirmations(OpenConfirmationCollection, AccountCollection, True)
        oForm.AddConfirmations(HistConfirmationCollection, AccountCollection, False)
        oForm.Show()
    End Sub

    ''' <summary>Takes in the accounts, orders and positions of another brokerage database of this broker</summary>
    Public Sub ImportPortfolio(ByVal sDBPath As String) Implements IBrokerClient.ImportPortfolio
        Dim oImportDB As dao.Database = PelviLix.modUtility.goDBEngine().OpenDatabase(sDBPath)
        Dim oImported As IBrokerClient = modPaperBroker.Connect(oImportDB, msBroker)
        oImportDB.Close()
        Using oAccounts As New QuariRex.CAccountDatabase(msBroker, moDB), oOrders As New QuariRex.COrderDatabase(msBroker, moDB), oPositions As New QuariRex.CPositionDatabase(msBroker, moDB)
            For Each oAccount As IAccount In oImported.AccountCollection.Accounts
                If AccountCollection.ContainsAccount(oAccount.AccountName) Then Continue For
                AccountCollection.AddAccount(oAccount.AccountName, oAccount)
                oAccounts.Add(oAccount)
            Next
            For Each oOrder As IOrder In oImported.OpenOrderCollection.Orders
                OpenOrderCollection.AddOrder(oOrder.OrderNumber, oOrder)
                oOrders.Insert(oOrder, False)
            Next
            For Each oOrder As IOrder In oImported.HistOrderCollection.Orders
                HistOrderCollection.AddOrder(oOrder.OrderNumber, oOrder)
                oOrders.Insert(oOrder, True)
            Next
            For Each oPosition As IPositionManager In oImported.OpenPositionCollection.Positions
                OpenPositionCollection.AddPosition(oPosition)
                oPositions.Insert(oPosition, False)
            Next
        End Using
    End Sub

    ''' <summary>A vote for a symbol (the portfolio's update): its open orders are filled</summary>
    Private Sub NotifyVote(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sProfile As String, ByVal sStrategy As String, ByVal nCurrentSignal As Integer, ByVal nCurrentAdv As Short, ByVal nPreviousSignal As Integer, ByVal nPreviousAdv As Short, ByVal nCurrentSignalOP As Integer, ByVal nPreviousSignalOP As Integer, ByVal nCurrentSignalEnum As enuSignals, ByVal nPrevSignalEnum As enuSignals) Implements INSAnalyzeNotify.NotifyVote
        For Each oOrder As IOrder In OpenOrderCollection.Orders.Where(Function(o) String.Equals(o.Symbol, sSymbol, StringComparison.OrdinalIgnoreCase)).ToList()
            Fill(oOrder)
        Next
    End Sub

    Private Sub NotifyPattern(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sProfile As String, ByRef tPatternInfo() As TypePatternInfo) Implements INSAnalyzeNotify.NotifyPattern
    End Sub

    Private Sub NotifyThrottle() Implements INSAnalyzeNotify.NotifyThrottle
    End Sub

    Public Sub AdviseBrokerEvents(ByVal oNotify As IBrokerEventsNotify, ByRef sHandle As String) Implements IBrokerClient.AdviseBrokerEvents
        moNotify.AdviseBrokerEvents(msBroker, oNotify, sHandle)
    End Sub

    Public Sub UnadviseBrokerEvents(ByVal sHandle As String) Implements IBrokerClient.UnadviseBrokerEvents
        moNotify.UnadviseBrokerEvents(msBroker, sHandle)
    End Sub

    Public Sub AdviseAccountEvents(ByVal oNotify As IAccountEventsNotify, ByRef sHandle As String) Implements IBrokerClient.AdviseAccountEvents
        moNotify.AdviseAccountEvents(msBroker, oNotify, sHandle)
    End Sub

    Public Sub UnadviseAccountEvents(ByVal sHandle As String) Implements IBrokerClient.UnadviseAccountEvents
        moNotify.UnadviseAccountEvents(msBroker, sHandle)
    End Sub

    Public Sub AdviseOrderEvents(ByVal oNotify As IOrderEventsNotify, ByRef sHandle As String) Implements IBrokerClient.AdviseOrderEvents
        moNotify.AdviseOrderEvents(msBroker, oNotify, sHandle)
    End Sub

    Public Sub UnadviseOrderEvents(ByVal sHandle As String) Implements IBrokerClient.UnadviseOrderEvents
        moNotify.UnadviseOrderEvents(msBroker, sHandle)
    End Sub

    Public Sub AdviseOrderNotificationEvents(ByVal oNotify As IOrderNotificationEventsNotify, ByRef sHandle As String) Implements IBrokerClient.AdviseOrderNotificationEvents
        moNotify.AdviseOrderNotificationEvents(msBroker, oNotify, sHandle)
    End Sub

    Public Sub UnadviseOrderNotificationEvents(ByVal sHandle As String) Implements IBrokerClient.UnadviseOrderNotificationEvents
        moNotify.UnadviseOrderNotificationEvents(msBroker, sHandle)
    End Sub

    Public Sub AdvisePositionEvents(ByVal oNotify As IPositionEventsNotify, ByRef sHandle As String) Implements IBrokerClient.AdvisePositionEvents
        moNotify.AdvisePositionEvents(msBroker, oNotify, sHandle)
    End Sub

    Public Sub UnadvisePositionEvents(ByVal sHandle As String) Implements IBrokerClient.UnadvisePositionEvents
        moNotify.UnadvisePositionEvents(msBroker, sHandle)
    End Sub

    Public ReadOnly Property Name As String Implements IBrokerClient.Name, INSAnalyzeNotify.Name
        Get
            Return msBroker
        End Get
    End Property

    Public ReadOnly Property Broker As String Implements IBrokerClient.Broker
        Get
            Return msBroker
        End Get
    End Property

    Public ReadOnly Property PaperBased As Boolean = True Implements IBrokerClient.PaperBased

    Public ReadOnly Property Connected As Boolean Implements IBrokerClient.Connected
        Get
            Return moBroker IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property DefaultAccount As IAccount Implements IBrokerClient.DefaultAccount
        Get
            Return AccountCollection?.DefaultAccount
        End Get
    End Property

    Public ReadOnly Property AccountCollection As IAccountCollection Implements IBrokerClient.AccountCollection
        Get
            Return moBroker?.AccountCollection
        End Get
    End Property

    Public ReadOnly Property OpenConfirmationCollection As IOrderCollection Implements IBrokerClient.OpenConfirmationCollection
        Get
            Return moBroker?.OpenConfirmationCollection
        End Get
    End Property

    Public ReadOnly Property OpenOrderCollection As IOrderCollection Implements IBrokerClient.OpenOrderCollection
        Get
            Return moBroker?.OpenOrderCollection
        End Get
    End Property

    Public ReadOnly Property HistConfirmationCollection As IOrderCollection Implements IBrokerClient.HistConfirmationCollection
        Get
            Return moBroker?.HistConfirmationCollection
        End Get
    End Property

    Public ReadOnly Property HistOrderCollection As IOrderCollection Implements IBrokerClient.HistOrderCollection
        Get
            Return moBroker?.HistOrderCollection
        End Get
    End Property

    Public ReadOnly Property OpenPositionCollection As IPositionCollection Implements IBrokerClient.OpenPositionCollection
        Get
            Return moBroker?.OpenPositionCollection
        End Get
    End Property

    Public ReadOnly Property HistPositionCollection As IPositionHistCollection Implements IBrokerClient.HistPositionCollection
        Get
            Return moBroker?.HistPositionCollection
        End Get
    End Property

    Public ReadOnly Property TradePlanManager As ITradePlanManager Implements IBrokerClient.TradePlanManager
        Get
            Return moTradePlanManager
        End Get
    End Property

    ' The paper support, with the broker's accounts (as a broker hands its accounts to its order support)
    Public Function OrderSupport() As IOrderSupport Implements IBrokerClient.OrderSupport
        Dim oSupport As IOrderSupport = PelviLix.COrderUtils.GetBaseOrderSupport()
        If AccountCollection IsNot Nothing Then
            For Each oAccount As IAccount In AccountCollection.Accounts
                oSupport.AddAccountSupport(oAccount.AccountName, oAccount.Margin, oAccount.CurrentEquity, oAccount.CurrentBP, oAccount.OpeningBalance, 0)
            Next
        End If
        Return oSupport
    End Function

    Public Function SupportedMode(ByVal nMode As enuMode) As Boolean Implements IBrokerClient.SupportedMode
        Return True
    End Function

    Public Function SetDefaultAccount(ByVal sAccountName As String) As Boolean Implements IBrokerClient.SetDefaultAccount
        Return AccountCollection.SetDefaultAccount(sAccountName)
    End Function

    ' What the stand-in does not rebuild: answered plainly
    Public Function EditSettings() As Boolean Implements IBrokerClient.EditSettings
    End Function
    Public Function ReplaceOrder(ByVal sOrderNumber As String, ByVal oOrderDetails As CTypePlaceOrderDetails, ByRef sError As String) As Boolean Implements IBrokerClient.ReplaceOrder
    End Function
    ''' <summary>The open order cancelled: out of the open orders and the brokerage database</summary>
    Public Function CancelOrder(ByVal sOrderNumber As String, ByRef sError As String) As Boolean Implements IBrokerClient.CancelOrder
        Dim oOrder As IOrder = OpenOrderCollection.Order(sOrderNumber)
        If oOrder Is Nothing Then sError = "No open order " & sOrderNumber : Return False
        OpenOrderCollection.RemoveOrder(sOrderNumber)
        Using oOrders As New QuariRex.COrderDatabase(msBroker, moDB)
            oOrders.Remove(oOrder, False)
        End Using
        moNotify.NotifyOrderEvent(msBroker, QuariRex.CNotificationManager.enuOrderEvent.enuOrderRemoved, oOrder)
        Return True
    End Function
    ''' <summary>The account's open orders of the symbol cancelled</summary>
    Public Function CancelOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean Implements IBrokerClient.CancelOrders
        For Each oOrder As IOrder In OpenOrderCollection.OrdersByUnderlyer(sAccountName, sSymbol, sCountry, sExchange, nSymbolType)
            CancelOrder(oOrder.OrderNumber, sError)
        Next
        Return True
    End Function
    Public Function CancelOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByRef sError As String) As Boolean Implements IBrokerClient.CancelOrders
    End Function
    Public Function CancelOrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean Implements IBrokerClient.CancelOrdersByUnderlyer
    End Function
    Public Function CancelAllOrdersInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean Implements IBrokerClient.CancelAllOrdersInAccount
    End Function
    ''' <summary>The account's position in the underlyer closed: its open orders cancelled, each sub-position closed, the position moved to the history (refused, with nothing changed, where there is no price to close at)</summary>
    Public Function CloseEntirePosition(ByVal sAccountName As String, ByVal sUnderlyer As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bIgnoreCancelFailure As Boolean, ByRef sError As String) As Boolean Implements IBrokerClient.CloseEntirePosition
        Dim oPosition As IPositionManager = OpenPositionCollection.Position(sAccountName, sUnderlyer, sCountry, sExchange, nSymbolType)
        If oPosition Is Nothing Then sError = "No open position in " & sUnderlyer : Return False
        If oPosition.Positions.Any(Function(o) LastClose(o.Symbol, o.Country, o.Exchange, o.SymbolType) = 0) Then sError = "No price to close " & sUnderlyer & " at" : Return False
        CancelOrders(sAccountName, sUnderlyer, sCountry, sExchange, nSymbolType, sError)
        For Each oSubPosition As IPosition In oPosition.Positions
            If Not CloseSubPosition(oSubPosition, sError) Then Return False
        Next
        OpenPositionCollection.RemovePosition(oPosition)
        Using oPositions As New QuariRex.CPositionDatabase(msBroker, moDB)
            oPositions.Remove(oPosition, False)
            QuariRex.CBrokerUtils.AddHistPosition(oPosition, HistPositionCollection, oPositions)
        End Using
        Return True
    End Function
    ''' <summary>The sub-position closed by a market order of its quantity, filled at once (at the last close of its symbol)</summary>
    Public Function CloseSubPosition(ByVal oSubPosition As IPosition, ByRef sError As String) As Boolean Implements IBrokerClient.CloseSubPosition
        Dim oDetails As New CTypePlaceOrderDetails With {.sAccountName = oSubPosition.AccountName, .sSymbol = oSubPosition.Symbol, .OptionContract = oSubPosition.OptionContract,
            .nOrderAction = If(oSubPosition.CloseableQuantity < 0, IOrder.enuOrderAction.BuyToCover, IOrder.enuOrderAction.Sell), .fQuantity = Math.Abs(oSubPosition.CloseableQuantity),
            .nOrderType = IOrder.enuOrderType.Market, .nOrderTIF = IOrder.enuTimeInForce.Day, .sOrderRoute = PelviLix.COrderUtils.DefaultRoute}
        PlaceOrder(oDetails, "", Nothing)
        Dim oOrder As IOrder = HistOrderCollection.Order(CStr(mnNextOrder))
        If oOrder Is Nothing Then sError = "No price to close " & oSubPosition.Symbol & " at" : Return False
        QuariRex.CBrokerUtils.AddPositionTransaction(oSubPosition, oOrder)
        oSubPosition.ExitPrice = oOrder.ExecutionPrice : oSubPosition.ExitDate = oOrder.ExecutionDate
        oSubPosition.CloseableQuantity = 0 : oSubPosition.AggregateQuantity = 0 : oSubPosition.PendingSellQuantity = 0 : oSubPosition.PendingBuyQuantity = 0
        moNotify.NotifyPositionEvent(msBroker, QuariRex.CNotificationManager.enuPositionEvent.enuPositionRemoved, oSubPosition)
        moNotify.NotifyPositionEvent(msBroker, QuariRex.CNotificationManager.enuPositionEvent.enuPositionHistoryAdded, oSubPosition)
        Return True
    End Function
    Public Function CloseAllPositionsInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean Implements IBrokerClient.CloseAllPositionsInAccount
    End Function
    Public Function CloseLongPositionsInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean Implements IBrokerClient.CloseLongPositionsInAccount
    End Function
    Public Function CloseShortPositionsInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean Implements IBrokerClient.CloseShortPositionsInAccount
    End Function
    Public Function CloseAllPositions(ByRef sError As String) As Boolean Implements IBrokerClient.CloseAllPositions
    End Function
    Public Function AddAccount(ByVal sAccountName As String, ByVal sAccountNumber As String, ByVal dCash As Double, ByRef oCommissions As ICommissions, ByVal dMargin As Double, ByVal bDefaultAccount As Boolean, ByVal dDate As Date, ByRef sError As String) As Boolean Implements IBrokerClient.AddAccount
    End Function
    Public Function ResetAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean Implements IBrokerClient.ResetAccount
    End Function
    Public Function DeleteAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean Implements IBrokerClient.DeleteAccount
    End Function
    Public Function DeleteAllAccounts(ByRef sError As String) As Boolean Implements IBrokerClient.DeleteAllAccounts
    End Function
    Public Sub CloseManagers() Implements IBrokerClient.CloseManagers
    End Sub
    Public Sub AddOpenNotification(ByVal oNotification As IOrderNotification) Implements IBrokerClient.AddOpenNotification
    End Sub
    Public Sub ClearOpenNotifications(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) Implements IBrokerClient.ClearOpenNotifications
    End Sub
    Public Function ValidateTradePlan(ByVal oTradePlan As ITradePlan, ByRef sError As String) As Boolean Implements IBrokerClient.ValidateTradePlan
        Return True
    End Function
    Public Sub ProcessSymbolPortfolio(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements IBrokerClient.ProcessSymbolPortfolio
    End Sub
    Public Sub ProcessEntirePortfolio(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements IBrokerClient.ProcessEntirePortfolio
    End Sub
    Public Function SafeToClosePosition(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef sError As String) As Boolean Implements IBrokerClient.SafeToClosePosition
        Return True
    End Function
    Public Function GetBrokerSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As String Implements IBrokerClient.GetBrokerSymbol
        Return sSymbol
    End Function
    Public Sub UpdateEquityCurve(ByVal sAccountName As String) Implements IBrokerClient.UpdateEquityCurve
    End Sub
    Public ReadOnly Property AllowMultiLegOrders As Boolean Implements IBrokerClient.AllowMultiLegOrders
    Public ReadOnly Property AllowNaked As Boolean Implements IBrokerClient.AllowNaked
    Public ReadOnly Property Country As String = "US" Implements IBrokerClient.Country
    Public ReadOnly Property UserID As String = "" Implements IBrokerClient.UserID
    Public ReadOnly Property Password As String = "" Implements IBrokerClient.Password
    Public ReadOnly Property Timeout As Integer = 60 Implements IBrokerClient.Timeout
    Public ReadOnly Property Host As String = "" Implements IBrokerClient.Host
    Public ReadOnly Property Port As Integer Implements IBrokerClient.Port
    Public ReadOnly Property ClientID As Integer Implements IBrokerClient.ClientID
    Public ReadOnly Property UsesSeperateHost As Boolean Implements IBrokerClient.UsesSeperateHost
    Public ReadOnly Property UsesForexTranslation As Boolean Implements IBrokerClient.UsesForexTranslation
    Public ReadOnly Property MaxLeverage As Single Implements IBrokerClient.MaxLeverage
    Public ReadOnly Property ForexSpotCode As String = "" Implements IBrokerClient.ForexSpotCode
    Public ReadOnly Property ForexContributor As String = "" Implements IBrokerClient.ForexContributor

    Public Sub Dispose() Implements IDisposable.Dispose
        Disconnect()
    End Sub

End Class

''' <summary>The paper broker's lab-mode twin, on the accounts the database holds for "Paper-LabMode"</summary>
Public Class CPaperLabModeClient
    Inherits CPaperClient

    Public Sub New(ByVal oNotifyManager As QuariRex.CNotificationManager)
        MyBase.New(oNotifyManager, "Paper-LabMode")
    End Sub

End Class
