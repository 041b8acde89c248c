Imports CallaRo
Imports QuariRex
Imports PelviLix
Imports dao

''' <summary>
''' Drives a paper-trading lab session on one paper broker client. It creates the lab account,
''' refreshes every symbol in use on each bar, runs the daily fund throttle and opens the
''' client's views.
''' </summary>
Friend Class CLabControl
    Implements ILabControl


    Private moPaperClient As IBrokerClient
    Private moDataManager As IDataManager
    Private moAnalyzeManager As IAnalyzeManager
    Private moOTUtility As IOTUtility
    Private moNotifyManager As CNotificationManager
    Private moAlertManager As IAlertManager
    Private moBrokerageDB As Database
    Private mdStartBalance As Double
    ''' <summary>
    ''' The 1970 value means no bar has been refreshed yet, so the first AdvanceBar for any
    ''' later lab date always runs.
    ''' </summary>
    Private mdLastLabDate As Date = #1/1/1970#
    ''' <summary>
    ''' Any value at or before 1/2/1970 is treated as "no throttle day seen yet" by
    ''' OmniFundsAutoTrade.
    ''' </summary>
    Private mdLastThrottleDate As Date = #1/1/1970#

    Friend Sub New(ByVal oDataManager As IDataManager, ByVal oAnalyzeManager As IAnalyzeManager, ByVal oPaperClient As IBrokerClient, ByVal oOTUtility As IOTUtility, ByVal oNotifyManager As CNotificationManager, ByVal oAlertManager As IAlertManager, ByVal oBrokerageDB As Database)
        moDataManager = oDataManager
        moAnalyzeManager = oAnalyzeManager
        moPaperClient = oPaperClient
        moOTUtility = oOTUtility
        moNotifyManager = oNotifyManager
        moAlertManager = oAlertManager
        moBrokerageDB = oBrokerageDB
    End Sub

#Region " IDisposable Support "
    ''' <summary>
    ''' The session is ended first, while the client reference is still set, so throttle changes
    ''' are saved before the fields are cleared.
    ''' </summary>
    Private Sub IDisposable_Dispose() Implements IDisposable.Dispose
        Call ILabControl_EndLabSession()

        moDataManager = Nothing
        moAnalyzeManager = Nothing
        moPaperClient = Nothing
        moOTUtility = Nothing
        moNotifyManager = Nothing
        moBrokerageDB = Nothing

        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ''' <summary>
    ''' Resets the client to a single fresh account with fixed lab commissions, clears fulcrums
    ''' and optionally shows the fund throttle for the start date.
    ''' </summary>
    Private Sub ILabControl_StartLabSession(ByVal sAccountName As String, ByVal dStartDate As Date, ByVal dStartingCapital As Double) Implements ILabControl.StartLabSession

        Dim oCommissions As ICommissions
        Dim oIni As CIni

        'save our start capital
        mdStartBalance = dStartingCapital

        'BEFORE WE CONNECT WE NEED TO CREATE A CUSTOM COMMISSION STRUCTURE FOR LAB TRADES
        oCommissions = New CCommissions
        ' With caps, minimums and incremental tiers off, the rates below apply exactly as set.
        oCommissions.MaxCommissionEnabled = False
        oCommissions.MinCommissionEnabled = False
        oCommissions.IncrementalCommissionEnabled = False

        'STOCKS
        oCommissions.CommissionStocks = 0.01
        ' Per-share stock commission, for example 200 shares × 0.01 = 2.00.
        oCommissions.CommissionTypeStocks = enuCalculationMethod.kPerShare
        oCommissions.CommissionReferenceStocks = enuCommissionReference.kBothCrossing
        'FUNDS
        oCommissions.CommissionFunds = 0
        oCommissions.CommissionTypeFunds = enuCalculationMethod.kFlat
        'FUTURES
        oCommissions.CommissionFutures = 2
        oCommissions.CommissionTypeFutures = enuCalculationMethod.kFlat
        oCommissions.CommissionReferenceFutures = enuCommissionReference.kBothCrossing
        'OPTIONS
        oCommissions.CommissionOptionsPerContract = 0.05  '$10 per trade for 200 shares is nearly zero
        oCommissions.CommissionOptionsPerTrade = 0

        ' Resetting here means the first throttle pass of a new session only stamps the date;
        ' see OmniFundsAutoTrade.
        mdLastThrottleDate = #1/1/1970#

        Call moPaperClient.Connect("", "", "", "", 1, 0, "", "", 0, 0, "", "", "", "", False, "")

        Call moPaperClient.TradePlanManager.FulcrumManager.ClearFulcrums()

        ' Every existing paper account is removed before the lab account is added, so the
        ' session starts with exactly one account funded at the start capital.
        Call moPaperClient.DeleteAllAccounts("")

        'default account to lab mode name if not specified
        If sAccountName = vbNullString Then sAccountName = CAccountDatabase.LabModeAccountName

        Call moPaperClient.AddAccount(sAccountName, sAccountName, mdStartBalance, oCommissions, 0.5, True, dStartDate, "")

        'begin an lab session in order to use notifications when threshold crossing
        Call moPaperClient.TradePlanManager.StartLabSession()

        oIni = New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)

        ' The missing-value default of False leaves the throttle off when the OmniFunds
        ' section has no Active entry.
        If oIni.LoadData("OmniFunds", "Active", False) Then
            Call moPaperClient.TradePlanManager.ShowTradeThrottle(dStartDate, oIni.LoadData("OmniFunds", "BaseThrottle", False), True)
        End If

        Call oIni.Dispose()
    End Sub

    Private Sub ILabControl_ContinueLabSession() Implements ILabControl.ContinueLabSession
        ' Only a missing client is checked here, because this call reconnects. Accounts,
        ' orders and fulcrums are left as they are, unlike StartLabSession.
        If moPaperClient Is Nothing Then Exit Sub

        Call moPaperClient.Connect("", "", "", "", 0, 0, "", "", 0, 0, "", "", "", "", False, "")
    End Sub

    Private Sub ILabControl_EndLabSession() Implements ILabControl.EndLabSession

        If moPaperClient Is Nothing Then Exit Sub
        ' With no connected client there is nothing to save, and the session ends silently.
        If moPaperClient.Connected = False Then Exit Sub

        If moPaperClient.TradePlanManager IsNot Nothing Then

            'check for and save changes to any trade throttle objects now- we only record throttle in lab mode
            Call moPaperClient.TradePlanManager.RefreshTradeThrottle(False)
        End If
    End Sub

    Private Sub ILabControl_EnableEliteAccount(ByVal nEliteAccountId As Integer, ByVal sEliteAccountName As String) Implements ILabControl.EnableEliteAccount
        If moPaperClient Is Nothing Then Exit Sub
        If moPaperClient.Connected = False Then Exit Sub

        ' Item(0) is the account added in StartLabSession, because all other accounts were
        ' deleted before it was created.
        Call CType(goBrokerManager, CBrokerManager).EnableEliteAccount(moPaperClient, moPaperClient.AccountCollection.Accounts.Item(0).AccountName, nEliteAccountId, sEliteAccountName, False)
    End Sub

    ''' <summary>
    ''' Notifies each distinct underlyer from orders, positions, active trade plans and fulcrum
    ''' scripts once per lab market date, then refreshes its chart.
    ''' </summary>
    Private Sub ILabControl_AdvanceBar(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bFastest As Boolean) Implements ILabControl.AdvanceBar

        Dim udtSymbol As TypeSymbolInfo
        Dim arrSymbolInfo() As TypeSymbolInfo = Nothing
        Dim oSymbolIndex As New SortedList
        Dim INSAnalyze As INSAnalyzeNotify
        Dim INSAnalyzeTradePlan As INSAnalyzeNotify
        Dim INSAnalyzeFulcrum As INSAnalyzeNotify
        Dim oAccount As IAccount
        Dim oOrder As IOrder
        Dim oPosition As IPositionManager
        Dim oFulcrum As IFulcrum
        Dim nSymbols As Integer
        Dim nSymbol As Integer
        Dim sSymbols() As String = Nothing
        Dim sCountries() As String = Nothing
        Dim sExchanges() As String = Nothing
        Dim arrSymbolTypes() As enuSymbolType = Nothing
        Dim sKey As String

        'first build a list of all open positions and orders
        'and add them to a list of symbols for viewing, updating, and
        'trading signals
        If moPaperClient Is Nothing Then Exit Sub
        ' A lab date is refreshed at most once, and mdLastLabDate is set only after every
        ' symbol is notified. If a notification throws midway, the date is not recorded and
        ' the next call repeats the whole pass.
        If moPaperClient.Connected = False Then Exit Sub

        'don't waste time notifying trade recs if we already notified for this lab date (instant OT or mass adviser in progress)
        If mdLastLabDate = goGlobals.LabMarketDate Then Exit Sub

        'if we try to update the database for an adviser signal while the editing is being done by another adviser
        '(either a mass adviser is running or the user is manually doing successive ot ideas) then
        'the editing session will never be closed an the orables wont be updated
        'avoid this problem by committing any edits here before updating anything
        Call moPaperClient.TradePlanManager.CloseAnyEditSession()

        'for building a unique index of symbols
        '----------------------------------------------
        'add all open orders
        For Each oOrder In moPaperClient.OpenOrderCollection.Orders
            'dont notify on an entry order until the price crosses the threshold - just get an update and check for stops and targets
            If oOrder.OrderAction <> IOrder.enuOrderAction.kEntry And oOrder.OrderAction <> IOrder.enuOrderAction.kEntryWithBracket Then
                'check the index for this unique type
                sKey = CollectionKey(oOrder.UnderlyerSymbol, oOrder.UnderlyerCountry, oOrder.UnderlyerExchange, oOrder.UnderlyerSymbolType)
                ' The SortedList only prevents duplicates; the array keeps first-seen order.
                ' Symbols are notified as non-entry orders, then entry orders, positions,
                ' trade plan symbols and fulcrums.
                If oSymbolIndex.Contains(sKey) = False Then
                    'create our symbol info structure
                    udtSymbol = New TypeSymbolInfo
                    udtSymbol.sName = oOrder.UnderlyerSymbol
                    udtSymbol.sCountry = oOrder.UnderlyerCountry
                    udtSymbol.sExchange = oOrder.UnderlyerExchange
                    udtSymbol.nSymbolType = oOrder.UnderlyerSymbolType
                    'add to our index
                    oSymbolIndex.Add(sKey, udtSymbol)
                    'add to our array
                    If arrSymbolInfo Is Nothing Then
                        ReDim arrSymbolInfo(0)
                    Else
                        ' ReDim takes an upper bound, not a length, so the array grows by one.
                        ' With Length 3, ReDim Preserve (3) gives indices 0 to 3, and the new
                        ' symbol goes in slot 3.
                        ReDim Preserve arrSymbolInfo(arrSymbolInfo.Length)
                    End If
                    arrSymbolInfo(arrSymbolInfo.Length - 1) = udtSymbol
                End If
            End If
        Next oOrder

        'now add oco/r orders so that we notify for threshold crossing on conditional orders
        For Each oOrder In moPaperClient.OpenOrderCollection.Orders
            'ps condition triggered orders need notification
            If oOrder.OrderAction = IOrder.enuOrderAction.kEntry Or oOrder.OrderAction = IOrder.enuOrderAction.kEntryWithBracket Then
                'check the index for this unique type
                sKey = CollectionKey(oOrder.UnderlyerSymbol, oOrder.UnderlyerCountry, oOrder.UnderlyerExchange, oOrder.UnderlyerSymbolType)
                ' A symbol already added by a non-entry order, position or earlier entry order
                ' is not added again, so each underlyer is notified once per bar.
                If oSymbolIndex.Contains(sKey) = False Then
                    'create our symbol info structure
                    udtSymbol = New TypeSymbolInfo
                    udtSymbol.sName = oOrder.UnderlyerSymbol
                    udtSymbol.sCountry = oOrder.UnderlyerCountry
                    udtSymbol.sExchange = oOrder.UnderlyerExchange
                    udtSymbol.nSymbolType = oOrder.UnderlyerSymbolType
                    'add to our index
                    oSymbolIndex.Add(sKey, udtSymbol)
                    'add to our array
                    If arrSymbolInfo Is Nothing Then
                        ReDim arrSymbolInfo(0)
                    Else
                        ReDim Preserve arrSymbolInfo(arrSymbolInfo.Length)
                    End If
                    arrSymbolInfo(arrSymbolInfo.Length - 1) = udtSymbol
                End If
            End If
        Next oOrder

        'now add open positions
        For Each oPosition In moPaperClient.OpenPositionCollection.Positions
            'check the index for this unique type
            sKey = CollectionKey(oPosition.Symbol, oPosition.Country, oPosition.Exchange, oPosition.SymbolType)
            If oSymbolIndex.Contains(sKey) = False Then
                'create our symbol info structure
                udtSymbol = New TypeSymbolInfo
                udtSymbol.sName = oPosition.Symbol
                udtSymbol.sCountry = oPosition.Country
                udtSymbol.sExchange = oPosition.Exchange
                udtSymbol.nSymbolType = oPosition.SymbolType
                'add to our index
                oSymbolIndex.Add(sKey, udtSymbol)
                'add to our array
                If arrSymbolInfo Is Nothing Then
                    ReDim arrSymbolInfo(0)
                Else
                    ReDim Preserve arrSymbolInfo(arrSymbolInfo.Length)
                End If
                arrSymbolInfo(arrSymbolInfo.Length - 1) = udtSymbol
            End If
        Next oPosition

        'next get a list of symbols for all adviser active trade plans
        For Each oAccount In moPaperClient.AccountCollection.Accounts
            ' The call fills the ByRef arrays and returns the count, and only that many
            ' entries are read. The arrays are reused for every account, and a zero count
            ' skips the inner loop.
            nSymbols = moPaperClient.TradePlanManager.ActiveTradeplanSymbols(oAccount.AccountName, sSymbols, sCountries, sExchanges, arrSymbolTypes)
            For nSymbol = 0 To nSymbols - 1
                'check the index for this unique type
                sKey = CollectionKey(sSymbols(nSymbol), sCountries(nSymbol), sExchanges(nSymbol), arrSymbolTypes(nSymbol))
                If oSymbolIndex.Contains(sKey) = False Then
                    'create our symbol info structure
                    udtSymbol = New TypeSymbolInfo
                    udtSymbol.sName = sSymbols(nSymbol)
                    udtSymbol.sCountry = sCountries(nSymbol)
                    udtSymbol.sExchange = sExchanges(nSymbol)
                    udtSymbol.nSymbolType = arrSymbolTypes(nSymbol)
                    'add to our index
                    oSymbolIndex.Add(sKey, udtSymbol)
                    'add to our array
                    If arrSymbolInfo Is Nothing Then
                        ReDim arrSymbolInfo(0)
                    Else
                        ReDim Preserve arrSymbolInfo(arrSymbolInfo.Length)
                    End If
                    arrSymbolInfo(arrSymbolInfo.Length - 1) = udtSymbol
                End If
            Next nSymbol
        Next oAccount

        'add fulcrum script symbols
        'next get a list of symbols for all fulcrum scripts
        For Each oFulcrum In moPaperClient.TradePlanManager.FulcrumManager.Fulcrums.Values

            'will the device update these?? - OK the fulcrum will update on the first bar for daily bars!!!

            'check the index for this unique type
            sKey = CollectionKey(oFulcrum.Symbol, oFulcrum.Country, oFulcrum.Exchange, oFulcrum.SymbolType)
            If oSymbolIndex.Contains(sKey) = False Then
                'create our symbol info structure
                udtSymbol = New TypeSymbolInfo
                udtSymbol.sName = oFulcrum.Symbol
                udtSymbol.sCountry = oFulcrum.Country
                udtSymbol.sExchange = oFulcrum.Exchange
                udtSymbol.nSymbolType = oFulcrum.SymbolType
                'add to our index
                oSymbolIndex.Add(sKey, udtSymbol)
                'add to our array
                If arrSymbolInfo Is Nothing Then
                    ReDim arrSymbolInfo(0)
                Else
                    ReDim Preserve arrSymbolInfo(arrSymbolInfo.Length)
                End If
                arrSymbolInfo(arrSymbolInfo.Length - 1) = udtSymbol
            End If
        Next oFulcrum

        ' The client, trade plan manager and fulcrum manager each get the same vote for every
        ' symbol. All carry NoSignal and zero values, followed by a chart refresh.
        INSAnalyze = moPaperClient
        INSAnalyzeTradePlan = moPaperClient.TradePlanManager
        INSAnalyzeFulcrum = moPaperClient.TradePlanManager.FulcrumManager
        'for building a unique index of symbols
        If arrSymbolInfo Is Nothing = False Then
            ' Read as (arrSymbolInfo Is Nothing) = False, so with no orders, positions, plans
            ' or fulcrums nothing is notified, but the lab date is still recorded.
            For nSymbol = 0 To arrSymbolInfo.Length - 1
                udtSymbol = arrSymbolInfo(nSymbol)
                INSAnalyze.NotifyVote(udtSymbol.sName, udtSymbol.sCountry, udtSymbol.sExchange, udtSymbol.nSymbolType, nPeriodicity, nCompression, "", "", 0, 0, 0, 0, 0, 0, enuSignals.NoSignal, enuSignals.NoSignal)
                INSAnalyzeTradePlan.NotifyVote(udtSymbol.sName, udtSymbol.sCountry, udtSymbol.sExchange, udtSymbol.nSymbolType, nPeriodicity, nCompression, "", "", 0, 0, 0, 0, 0, 0, enuSignals.NoSignal, enuSignals.NoSignal)
                INSAnalyzeFulcrum.NotifyVote(udtSymbol.sName, udtSymbol.sCountry, udtSymbol.sExchange, udtSymbol.nSymbolType, nPeriodicity, nCompression, "", "", 0, 0, 0, 0, 0, 0, enuSignals.NoSignal, enuSignals.NoSignal)
                moOTUtility.RefreshChart(udtSymbol.sName, udtSymbol.sCountry, udtSymbol.sExchange, udtSymbol.nSymbolType)
            Next nSymbol
        End If

        'save the last date that we did notifications
        mdLastLabDate = goGlobals.LabMarketDate
    End Sub

    ''' <summary>
    ''' Commits any open edit session before throttling, so the throttle record can be changed
    ''' or deleted. It then notifies the throttle at most once per lab market date.
    ''' </summary>
    Private Sub ILabControl_OmniFundsAutoTrade() Implements ILabControl.OmniFundsAutoTrade

        Dim INSAnalyze As INSAnalyzeNotify

        If moPaperClient Is Nothing Then Exit Sub
        If moPaperClient.Connected = False Then Exit Sub

        're-throttle AND STORE THE RESULTS??

        'if this trade plan manager has any (open) throttle records they must be committed before any other editing in case the blending process below has to change
        'or delete the throttle record
        Call moPaperClient.TradePlanManager.CloseAnyEditSession()


        'don't waste time notifying trade recs if we already notified for this lab date (instant OT or mass adviser in progress)
        If mdLastThrottleDate = goGlobals.LabMarketDate = False Then

            'on each day we need to re notify the throttle object and store the result
            If mdLastThrottleDate > #1/2/1970# Then

                INSAnalyze = moPaperClient.TradePlanManager
                Call INSAnalyze.NotifyThrottle()

            End If

            'save the last date that we did throttle notifications
            mdLastThrottleDate = goGlobals.LabMarketDate

        End If

    End Sub


    Private Sub ILabControl_ShowAccountInfo() Implements ILabControl.ShowAccountInfo
        ' The Show calls below open nothing unless a connected client exists.
        If moPaperClient Is Nothing Then Exit Sub
        If moPaperClient.Connected = False Then Exit Sub

        Call moPaperClient.ShowAccountInfo()
    End Sub

    Private Sub ILabControl_ShowPositionInfo() Implements ILabControl.ShowPositionInfo
        If moPaperClient Is Nothing Then Exit Sub
        If moPaperClient.Connected = False Then Exit Sub

        Call moPaperClient.ShowPositionInfo()
    End Sub

    Private Sub ILabControl_ShowOrderInfo() Implements ILabControl.ShowOrderInfo
        If moPaperClient Is Nothing Then Exit Sub
        If moPaperClient.Connected = False Then Exit Sub

        Call moPaperClient.ShowOrderInfo()
    End Sub

    Private Sub ILabControl_ShowNotifications() Implements ILabControl.ShowNotifications
        If moPaperClient Is Nothing Then Exit Sub
        If moPaperClient.Connected = False Then Exit Sub

        Call moPaperClient.ShowNotifications()
    End Sub

    Private ReadOnly Property ILabControl_Client As IBrokerClient Implements ILabControl.Client
        Get
            ILabControl_Client = moPaperClient
        End Get
    End Property

    ''' <summary>
    ''' Example: "ABC", "US", "NYSE" with a symbol type of 1 gives "ABC-US-NYSE-1". The numeric
    ''' type keeps the same ticker under different types apart.
    ''' </summary>
    Private Function CollectionKey(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As String
        CollectionKey = sSymbol & "-" & sCountry & "-" & sExchange & "-" & CInt(nSymbolType)
    End Function

End Class
