' Runs a practice trading session on a paper broker client for a fixed game-mode account.
' StartGameSession disconnects the client, wipes that account's stored orders and positions,
' resets its balances, commissions and transactions in the brokerage database, then reconnects and
' clears trade plans and fulcrums. While the session runs, GetAccountValues totals the open
' positions and ShowEndResults closes the position, counts wins in the position history and shows
' a results form. EndGameSession, which Dispose also calls, removes the account's orders,
' positions and plans again and disconnects.
Imports dao
Imports CallaRo
Imports PelviLix
Imports QuariRex
Imports BelleTec

Friend Class CGameControl
    Implements IGameControl


#Region "Member Variables"

    Private moPaperClient As IBrokerClient
    Private moDataManager As IDataManager
    Private moAnalyzeManager As IAnalyzeManager
    Private moOTUtility As IOTUtility
    Private moNotifyManager As CNotificationManager
    Private moBrokerageDB As Database

    ''' <summary>
    ''' Starting capital from StartGameSession; ShowEndResults subtracts it from the final cash to
    ''' get the gain.
    ''' </summary>
    Private mdStartBalance As Double
    Private mdBorrowed As Double
    ''' <summary>
    ''' This and mbAutoTPExecution are stored by StartGameSession and exposed through properties;
    ''' this class does not otherwise read them.
    ''' </summary>
    Private mfDefaultQuantity As Single
    Private mbAutoTPExecution As Boolean
    Private moGameResults As frmGameEnd


#End Region

#Region "Constructors/Destructors"

    ''' <summary>
    ''' Only keeps references; nothing connects until StartGameSession.
    ''' </summary>
    Friend Sub New(ByVal oDataManager As IDataManager, ByVal oAnalyzeManager As IAnalyzeManager, ByVal oPaperClient As IBrokerClient, ByVal oOTUtility As IOTUtility, ByVal oNotifyManager As CNotificationManager, ByVal oBrokerageDB As Database)
        MyBase.New()
        moDataManager = oDataManager
        moAnalyzeManager = oAnalyzeManager
        moPaperClient = oPaperClient
        moOTUtility = oOTUtility
        moNotifyManager = oNotifyManager
        moBrokerageDB = oBrokerageDB
    End Sub

    ''' <summary>
    ''' Private, so it is reached only through the interface. The session is ended before references
    ''' are cleared, because EndGameSession needs moPaperClient.
    ''' </summary>
    Private Sub Dispose() Implements System.IDisposable.Dispose
        EndGameSession()

        If Not moGameResults Is Nothing Then
            moGameResults.Close()
            moGameResults = Nothing
        End If
        moDataManager = Nothing
        moAnalyzeManager = Nothing
        moOTUtility = Nothing
        moNotifyManager = Nothing
        moPaperClient = Nothing
        moBrokerageDB = Nothing
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region "IGameControl Implementation"

    Private Sub StartGameSession(ByVal dGameDate As Date, ByVal dStartingCapital As Double, ByVal fQuantity As Single, ByVal bAutoTPExecution As Boolean) Implements IGameControl.StartGameSession
        mdStartBalance = dStartingCapital
        mfDefaultQuantity = fQuantity
        mbAutoTPExecution = bAutoTPExecution

        ' The client is disconnected before the stored orders, positions and account are changed,
        ' and reconnected only after the databases are disposed.
        moPaperClient.Disconnect()

        Dim oOrderDB As COrderDatabase = New COrderDatabase(moPaperClient.Name, moBrokerageDB)
        Dim oPositionDB As CPositionDatabase = New CPositionDatabase(moPaperClient.Name, moBrokerageDB)
        Dim oAccountDB As CAccountDatabase = New CAccountDatabase(moPaperClient.Name, moBrokerageDB)

        Dim oAccounts As IAccountCollection = New CAccountCollection

        oOrderDB.RemoveAllByAccount(CAccountDatabase.GameModeAccountName)
        oPositionDB.RemoveAllByAccount(CAccountDatabase.GameModeAccountName)
        ' Accounts are loaded from the same brokerage database whose game-mode orders and
        ' positions were just removed.
        oAccountDB.Load(oAccounts)

        Dim oAccount As IAccount = oAccounts.Account(CAccountDatabase.GameModeAccountName)
        oAccount.AccountNumber = CAccountDatabase.GameModeAccountName
        oAccount.AccountName = CAccountDatabase.GameModeAccountName
        ' Cash, buying power and equity all start at dStartingCapital, e.g. 10000 each, with
        ' margin set to 0.01.
        oAccount.CurrentCash = mdStartBalance
        oAccount.CurrentBP = oAccount.CurrentCash
        oAccount.CurrentEquity = oAccount.CurrentCash
        oAccount.Margin = 0.01R

        ' Every commission rate is zero and the stock, fund and future methods are set to no
        ' charge.
        Dim oCommissions As ICommissions = New CCommissions
        oCommissions.CommissionStocks = 0R
        oCommissions.CommissionTypeStocks = enuCalculationMethod.CommissionNoCharge
        oCommissions.CommissionReferenceStocks = enuCommissionReference.MarketValue
        oCommissions.CommissionFunds = 0R
        oCommissions.CommissionTypeFunds = enuCalculationMethod.CommissionNoCharge
        oCommissions.CommissionFutures = 0R
        oCommissions.CommissionTypeFutures = enuCalculationMethod.CommissionNoCharge
        oCommissions.CommissionReferenceFutures = enuCommissionReference.MarketValue
        oCommissions.CommissionOptionsPerContract = 0R
        oCommissions.CommissionOptionsPerTrade = 0R
        oAccount.Commissions.SetCommissions(oCommissions)

        ' History is reduced to one deposit of the starting capital dated on the game date.
        oAccount.ClearTransactions()
        oAccount.AddTransaction(dGameDate, CallaRo.IAccount.enuTransactionType.DEPOSIT, dStartingCapital, "")
        oAccountDB.Update(oAccount)

        oOrderDB.Dispose()
        oPositionDB.Dispose()
        oAccountDB.Dispose()
        ' Connects with empty strings, zeros and False; trade plans and fulcrums are cleared only
        ' after this call.
        moPaperClient.Connect("", "", "", "", 0, 0, "", "", 0, 0.0F, "", "", String.Empty, String.Empty, False, "")
        moPaperClient.TradePlanManager.FulcrumManager.ClearFulcrums()
        moPaperClient.TradePlanManager.RemovePlansByAccount(CAccountDatabase.GameModeAccountName)

    End Sub
    Private Sub EndGameSession() Implements IGameControl.EndGameSession
        Dim oOrderDB As COrderDatabase
        Dim oPositionDB As CPositionDatabase

        ' Does nothing unless a client exists and is connected, so a second call after
        ' disconnecting is a no-op.
        If moPaperClient Is Nothing Then Exit Sub
        If Not moPaperClient.Connected Then Exit Sub


        oOrderDB = New COrderDatabase(moPaperClient.Name, moBrokerageDB)
        oPositionDB = New CPositionDatabase(moPaperClient.Name, moBrokerageDB)

        oOrderDB.RemoveAllByAccount(CAccountDatabase.GameModeAccountName)
        oPositionDB.RemoveAllByAccount(CAccountDatabase.GameModeAccountName)
        moPaperClient.TradePlanManager.RemovePlansByAccount(CAccountDatabase.GameModeAccountName)

        oOrderDB.Dispose()
        oPositionDB.Dispose()

        moPaperClient.Disconnect()
    End Sub
    ''' <summary>
    ''' Only CurrentCash changes here, with no connection check, transaction entry or database
    ''' update; a negative value lowers the cash.
    ''' </summary>
    Private Sub MakeDeposit(ByVal dDeposit As Double) Implements IGameControl.MakeDeposit
        Dim oAccount As IAccount

        oAccount = moPaperClient.AccountCollection.Account(CAccountDatabase.GameModeAccountName)
        oAccount.CurrentCash += dDeposit
    End Sub
    ''' <summary>
    ''' When there is no connected client the ByRef arguments keep the values the caller passed in.
    ''' </summary>
    Private Sub GetAccountValues(ByRef dCash As Double, ByRef dLongs As Double, ByRef dShorts As Double, ByRef dMargin As Double, ByRef dEquity As Double) Implements IGameControl.GetAccountValues
        If moPaperClient Is Nothing Then Exit Sub
        If Not moPaperClient.Connected Then Exit Sub
        Dim oAccount As IAccount = moPaperClient.AccountCollection.Account(CAccountDatabase.GameModeAccountName)
        dCash = oAccount.CurrentCash
        dEquity = oAccount.CurrentEquity
        dLongs = 0.0R
        dShorts = 0.0R
        dMargin = 0.0R
        For Each oPosition As IPositionManager In moPaperClient.OpenPositionCollection.Positions
            For Each oPos As IPosition In oPosition.Positions
                ' Positions with zero closeable quantity add to neither longs nor shorts.
                If oPos.CloseableQuantity > 0.0F Then
                    If oPos.SymbolType = enuSymbolType.FUTURE Then
                        dLongs += (oPos.RealizedPL)
                    Else
                        ' Non-futures longs add cost plus realized P/L: 10 shares entered at 50
                        ' with 5 realized add 505; futures add only realized P/L.
                        dLongs += (oPos.EntryPrice * oPos.CloseableQuantity) + oPos.RealizedPL
                    End If
                End If
                If oPos.CloseableQuantity < 0.0F Then
                    If oPos.SymbolType = enuSymbolType.FUTURE Then
                        dShorts += (oPos.RealizedPL)
                    Else
                        ' Short quantity is negative, so 10 shares short at 50 with 5 realized add
                        ' -500 - 5 = -505.
                        dShorts += (oPos.EntryPrice * oPos.CloseableQuantity) - oPos.RealizedPL
                    End If
                End If
                ' Futures margin is summed whatever the quantity's sign, zero included.
                If oPos.SymbolType = enuSymbolType.FUTURE Then
                    dMargin += oPos.Margin
                End If
            Next
            ' Each position manager's chart is refreshed once, after its positions are totalled.
            moOTUtility.RefreshChart(oPosition.Symbol, oPosition.Country, oPosition.Exchange, oPosition.SymbolType)
        Next
    End Sub
    Private Sub ShowEndResults(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) Implements IGameControl.ShowEndResults
        Dim oAccount As IAccount
        Dim nTradeCount As Integer
        Dim nWins As Integer
        Dim nWinPercent As Single
        Dim dEndValue As Double
        Dim dGain As Double

        If moPaperClient Is Nothing Then Exit Sub
        If Not moPaperClient.Connected Then Exit Sub


        Dim nSymbolInfo As CallaRo.LandeBex = Nothing
        ' The position closed below is taken from the symbol info looked up by sSymbol, not from
        ' the other arguments.
        moOTUtility.GetSymbolInfo(sSymbol, "", nSymbolInfo)

        moPaperClient.CloseEntirePosition(CAccountDatabase.GameModeAccountName, nSymbolInfo.Symbol, nSymbolInfo.Country, nSymbolInfo.Exchange, nSymbolInfo.SymbolType, False, "")

        For Each oPosition As IPositionManager In moPaperClient.HistPositionCollection.Positions
            For Each oPos As IPosition In oPosition.Positions
                nTradeCount += 1
                ' A non-negative comparison result counts as a win, so a trade whose realized P/L
                ' compares equal to zero is a win.
                If CompareDoubles(oPos.RealizedPL, 0.0R, 0.00001) >= 0 Then
                    nWins += 1
                End If
            Next
        Next

        If nTradeCount > 0 Then
            ' Example: 7 wins in 10 trades give 70; with no trades the percent stays 0.
            nWinPercent = ((nWins / nTradeCount * 100))
        End If


        oAccount = moPaperClient.AccountCollection.Account(CAccountDatabase.GameModeAccountName)
        ' End value is cash only, read after the position is closed; e.g. start 10000 and end
        ' 10500 give a gain of 500.
        dEndValue = oAccount.CurrentCash
        dGain = dEndValue - mdStartBalance
        ' Any earlier results form is closed first, so one stays open at a time.
        If Not moGameResults Is Nothing Then
            moGameResults.Close()
            moGameResults = Nothing
        End If
        moGameResults = New frmGameEnd
        moGameResults.ShowResults(sSymbol, mdStartBalance, dEndValue, dGain, nWinPercent)

    End Sub
    Private Sub ShowAccountInfo() Implements IGameControl.ShowAccountInfo
        ' The Show methods below all do nothing unless the client exists and is connected.
        If moPaperClient Is Nothing Then Exit Sub
        If Not moPaperClient.Connected Then Exit Sub
        moPaperClient.ShowAccountInfo()
    End Sub
    Private Sub ShowPositionInfo() Implements IGameControl.ShowPositionInfo
        If moPaperClient Is Nothing Then Exit Sub
        If Not moPaperClient.Connected Then Exit Sub
        moPaperClient.ShowPositionInfo()
    End Sub
    Private Sub ShowOrderInfo() Implements IGameControl.ShowOrderInfo
        If moPaperClient Is Nothing Then Exit Sub
        If Not moPaperClient.Connected Then Exit Sub
        moPaperClient.ShowOrderInfo()
    End Sub
    Private Sub ShowNotifications() Implements IGameControl.ShowNotifications
        If moPaperClient Is Nothing Then Exit Sub
        If Not moPaperClient.Connected Then Exit Sub
        moPaperClient.ShowNotifications()
    End Sub
    ''' <summary>
    ''' Set by StartGameSession and writable here; this class only stores the value.
    ''' </summary>
    Private Property AutoTPExecution() As Boolean Implements IGameControl.AutoTPExecution
        Get
            Return mbAutoTPExecution
        End Get
        Set(ByVal value As Boolean)
            mbAutoTPExecution = value
        End Set
    End Property
    Private Property DefaultQuantity() As Single Implements IGameControl.DefaultQuantity
        Get
            Return mfDefaultQuantity
        End Get
        Set(ByVal value As Single)
            mfDefaultQuantity = value
        End Set
    End Property
    Private ReadOnly Property GameModeAccountName() As String Implements IGameControl.GameModeAccountName
        Get
            ' The same name every session method uses to find the game-mode account.
            Return CAccountDatabase.GameModeAccountName
        End Get
    End Property
    Private ReadOnly Property Client() As IBrokerClient Implements IGameControl.Client
        Get
            Return moPaperClient
        End Get
    End Property


#End Region

End Class
