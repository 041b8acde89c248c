' Central broker manager for the application. Initialize builds the shared data, analysis, utility
' and notification objects and opens the brokerage database. It then loads SDK broker plug-ins
' from DLLs, creates the game and lab controls on the two paper clients, and connects the stored
' default broker. Broker switching runs SetDefaultBroker → SetDefaultBrokerInternal →
' ConnectToBroker and falls back to the "Paper" client when the requested connection cannot be
' made. The mode reported by moOTUtility decides which client and trade plan manager serve the
' display, chart and mouse calls, through DefaultBroker and CurrentTradePlanManager. Broker,
' account, order and position events are mostly logged and relayed to moOTUtility, and Dispose
' tears the shared objects down in dependency order.
Imports System.Reflection
Imports CallaRo
Imports PelviLix
Imports QuariRex
Imports NSEditor
Imports EvmeRen
Imports LanbeRa
Imports PelviLix.modUtilityMain
Imports PelviLix.CFileUtils
Imports PelviLix.CLogUtils
Imports PelviLix.modAppUtils
Imports PelviLix.COrderUtils
Imports System.Xml.Serialization
Imports PelviLix.CUtility
Imports CallaRo.enuUserLevels
Imports CallaRo.modMain
Imports BelleTec

''' <summary>
''' Every interface member is declared Private with Implements, so callers reach them only through
''' an IBrokerManager or notify-interface reference. The public members are the exceptions.
''' </summary>
Public Class CBrokerManager
	Implements IBrokerManager, IBrokerEventsNotify, IAccountEventsNotify, IOrderEventsNotify, IPositionEventsNotify, IOTVBAScriptNotify

#Region "Declarations"
    ''' <summary>
    ''' Only security is prepared here; the manager objects are built later in Initialize. Until
    ''' then moOTUtility is Nothing, which is why ReInitSecurity and DefaultBroker test it before
    ''' use.
    ''' </summary>
    Public Sub New()
        goSecurity.Initialize()
        modTradePlanEngine.ReInitSecurity()
	End Sub

    ''' <summary>
    ''' Reached through IDisposable or Shutdown. mbDisposing is raised first so that broker
    ''' disconnects fired while the objects below are torn down do not send auto-trade disconnect
    ''' emails (OnDisconnect checks it).
    ''' </summary>
    Private Sub Dispose() Implements IDisposable.Dispose
        mbDisposing = True

        ' The SDK brokers' trade plan managers unadvise their clients' events, so they go while the
        ' notification manager still stands.
        For Each oSDKBrokerData As CSDKBrokerData In mcolSDKBrokersData.Values
            ' Only managers that really are CTradePlanManager are disposed; the null-conditional
            ' call skips entries whose manager is Nothing or of another type.
            TryCast(oSDKBrokerData.TradePlanManager, CTradePlanManager)?.Dispose()
        Next

        ' The game and lab controls were built on the notify, data and analyze managers, so they
        ' are disposed before those managers.
        If moGameControl IsNot Nothing Then moGameControl.Dispose()
        If moLabControl IsNot Nothing Then moLabControl.Dispose()

        ' The notification manager goes after the SDK trade plan managers, as the comment above
        ' requires, and after the game and lab controls.
        If moNotifyManager IsNot Nothing Then moNotifyManager.Dispose()
        If moDataManager IsNot Nothing Then moDataManager.Dispose()
        If moAnalyzeManager IsNot Nothing Then moAnalyzeManager.Dispose()

        If moOTUtility IsNot Nothing Then moOTUtility.Dispose()

        If moDefaultTradePlanMgr IsNot Nothing Then moDefaultTradePlanMgr.Dispose()

        ' The database is closed only after every trade plan manager and control that was handed
        ' moBrokerageDB has been disposed.
        If moBrokerageDB IsNot Nothing Then moBrokerageDB.Close()

        ' Logging is shut down last, after all the disposals above have run.
        CLogUtils.Terminate()

        mcolBrokers = Nothing
        moDataManager = Nothing
        moAnalyzeManager = Nothing
        moOTUtility = Nothing
        moDefaultTradePlanMgr = Nothing
		moBrokerageDB = Nothing
		moGameControl = Nothing
		moLabControl = Nothing
        ' goSecurity is cleared here, so HasGXTrader and HasTradeKing return False after disposal
        ' because both test it for Nothing.
        goSecurity = Nothing

        mcolBrokerEventHandles = Nothing
        mcolAccountEventHandles = Nothing
        mcolOrderEventHandles = Nothing
        mcolPositionEventHandles = Nothing

        ' Once mbDisposed is set, CurrentTradePlanManager returns Nothing. The chart, plot and
        ' mouse handlers then do nothing, because each one checks its manager for Nothing.
        mbDisposed = True

        GC.SuppressFinalize(Me)
    End Sub

#Region "Private Class Declarations"

    ''' <summary>
    ''' Per-connection data for a broker loaded from the SDK folder. It is stored in
    ''' mcolSDKBrokersData under the client's Name, and its TradePlanManager is replaced on every
    ''' successful connect in ConnectToBroker.
    ''' </summary>
    Private Class CSDKBrokerData
		Public TradePlanManager As ITradePlanManager
    End Class
#End Region

#Region "Private Variable Declarations"
    ''' <summary>
    ''' Opened in Initialize from CDBUtils.BrokerageDBPath and shared with the default trade plan
    ''' manager, the game and lab controls and every SDK trade plan manager. It is closed in
    ''' Dispose.
    ''' </summary>
    Private moBrokerageDB As DAO.Database
    Private moOTUtility As COTUtility
    Private moEditSettings As CAdminSettings
    Private moThreadSynch As CThreadSynch
    Private moTpComp_Timer As Timers.Timer
    Private moTradePlanMgr As CTradePlanManager
    Private moAccountSettings As CAccountSettings
    ''' <summary>
    ''' Trade plan manager built with no client. CurrentTradePlanManager(False) returns it when no
    ''' real-world client is connected; GlobalTradePlanManager always returns it.
    ''' </summary>
    Private moDefaultTradePlanMgr As CTradePlanManager
    Private moAlertManager As CAlertManager
    ''' <summary>
    ''' The client chosen by SetDefaultBrokerInternal. It is Nothing from the moment the old client
    ''' is dropped until a connection succeeds, and it stays Nothing after a failed connect.
    ''' </summary>
    Private moDefaultClient As IBrokerClient
    Private moSWLiveTradeServer As CSWLiveTradeServerAPI
    Private moGameControl As IGameControl
    Private moLabControl As ILabControl
    Private moNotifyManager As CNotificationManager
    ''' <summary>
    ''' Chart ID of the last MouseDown. It lets MouseDown tell when a click lands in a different
    ''' chart than the previous one.
    ''' </summary>
    Private msChartID As String
	Private mcolBrokerEventHandles As CCentralEventHandles
    Private mcolAccountEventHandles As CCentralEventHandles
	Private mcolOrderEventHandles As CCentralEventHandles
	Private mcolPositionEventHandles As CCentralEventHandles

    ''' <summary>
    ''' Broker clients keyed by broker name. Initialize, GetSimulationAccounts and
    ''' GetSimulationOrdersFromPortfolio index "Paper" and "Paper-LabMode" directly.
    ''' </summary>
    Private mcolBrokers As IBrokerClientCollection = New CBrokerClientCollection
	''' <summary>
	''' Broker names of clients loaded by AddSDKBrokers, compared case-insensitively.
	''' ConnectToBroker tests oClient.Broker against this set.
	''' </summary>
	Private mcolSDKBrokers As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
	''' <summary>
	''' Keyed by client Name rather than Broker, case-insensitively, so each named connection to an
	''' SDK broker keeps its own trade plan manager.
	''' </summary>
	Private mcolSDKBrokersData As New Dictionary(Of String, CSDKBrokerData)(StringComparer.OrdinalIgnoreCase)
	Private moDataManager As IDataManager
	Private moAnalyzeManager As IAnalyzeManager
	''' <summary>
	''' Set by ConnectToElite. UpdateEliteConnection checks the current broker only while this is
	''' True.
	''' </summary>
	Private mbTradingIntoElite As Boolean

	Private mbDisposing As Boolean 'True when we are in the process of disposing this object, but it is not quite completed.  Used to prevent infinite loops.
	Private mbDisposed As Boolean
	''' <summary>
	''' Maps local account name to elite account ID. UpdateEliteConnection replaces it with an empty
	''' list on each call, and EnableEliteAccount adds entries to it. It is Nothing until the first
	''' UpdateEliteConnection.
	''' </summary>
	Private mlistEliteAccounts As SortedList(Of String, Integer)
	Private mnLastEliteBroker As enuBroker
    ''' <summary>
    ''' True after a disconnect event and False after a connect event. This limits auto-trade emails
    ''' to one per change of state.
    ''' </summary>
    Private mbDisconnected As Boolean
    Private mlEliteTraderServerCheck As Integer

    ''' <summary>
    ''' Value assigned by the script notifier through VBAScriptNotifyUniqueID; it is only stored and
    ''' returned here.
    ''' </summary>
    Private mnVBAScriptUniqueID As Integer = 0

	''' <summary>
	''' Guard for ConnectToBroker. While one attempt is running, a second call returns False at
	''' once.
	''' </summary>
	Private mbConnecting As Boolean
#End Region
#End Region

#Region "IBrokerManager Interface"
    ''' <summary>
    ''' Order matters throughout this method. The data manager must exist before COTUtility, which
    ''' takes it. The notification manager must exist before AddSDKBrokers, which passes it to each
    ''' plug-in constructor. The broker collection must be filled before the game and lab controls
    ''' take its paper clients. The default broker is connected last, and the False argument marks
    ''' the call as not coming from the UI.
    ''' </summary>
    Private Sub Initialize(ByVal oSignalWatch As IOTSignalWatch, _
                           ByVal oDPMgr As IOTDPMgr, _
                           ByVal oOTAlertNotify As IAlertNotify, _
                           ByVal oOTFulcrumNotify As IFulcrumNotify, _
                           ByVal oOTOrderNotify As IOrderEventsNotify, _
                           ByVal oPositionNotify As IPositionEventsNotify, _
                           ByVal oOTOrderNotificationNotify As IOrderNotificationEventsNotify, _
                           ByVal oOTBrokerNotify As IBrokerEventsNotify, _
                           ByVal nCustNum As Integer) Implements IBrokerManager.Initialize

		moDataManager = New CDataManager(oSignalWatch, oDPMgr)

        moOTUtility = New COTUtility(oSignalWatch, oOTAlertNotify, oOTFulcrumNotify, oOTOrderNotify, oPositionNotify, oOTOrderNotificationNotify, oOTBrokerNotify, moDataManager, nCustNum)

        ' The log is archived before the first LogIt of this session is written.
        ArchiveLog()

        LogIt("********BrokerageEngine initialization (OT startup)..********")

        moNotifyManager = New CNotificationManager 'Instantiate object used for broker HTML notifications.
        moAnalyzeManager = New CAnalyzeManager(moOTUtility)
        moThreadSynch = New frmThreadSynch
        ' The live-trade server receives a delegate bound to moOTUtility and the thread synch
        ' object, so both must already exist.
        moSWLiveTradeServer = New CSWLiveTradeServerAPI(AddressOf moOTUtility.RelayEliteConnection, moThreadSynch)
        moBrokerageDB = goDBEngine.OpenDatabase(CDBUtils.BrokerageDBPath)

        ' No client, data manager, analyze manager or live server is given, so this manager serves
        ' only as the fallback when no real-world client is connected.
        moDefaultTradePlanMgr = New CTradePlanManager(Nothing, Nothing, Nothing, moOTUtility, Nothing, moThreadSynch, moBrokerageDB, True)
        ' The broker clients, the game and lab controls on the paper clients, and the default broker connected
        AddSDKBrokers()
        ' Both controls index the collection by name, so the "Paper" and "Paper-LabMode" clients
        ' must be present by this point.
        moGameControl = New CGameControl(moDataManager, moAnalyzeManager, mcolBrokers("Paper"), moOTUtility, moNotifyManager, moBrokerageDB)
        moLabControl = New CLabControl(moDataManager, moAnalyzeManager, mcolBrokers("Paper-LabMode"), moOTUtility, moNotifyManager, goAlertManager, moBrokerageDB)
        ' sError receives any failure text from SetDefaultBroker, but Initialize does not read it.
        ' If the stored broker fails, SetDefaultBroker has already fallen back to Paper.
        Dim oSettings As New CBrokerSettings(CDBUtils.BrokerageDBPath), sError As String = ""
        SetDefaultBroker(oSettings.GetDefaultBroker(), False, sError)
        oSettings.Dispose()
        goProcess.ProcessMajor = ""

    End Sub

    ''' <summary>
    ''' Runs only after Initialize and before Dispose, because both goSecurity and moOTUtility must
    ''' be non-Nothing. It refreshes security, recomputes the elite state without UI messages, then
    ''' reinitializes trade-plan-engine security and recaches the default manager's templates, in
    ''' that order.
    ''' </summary>
    Private Sub ReInitSecurity() Implements IBrokerManager.ReInitSecurity
        Dim bRefreshBrokerList As Boolean

        If goSecurity IsNot Nothing And moOTUtility IsNot Nothing Then
            goSecurity.Initialize()

            If Not goSecurity.AuthorizedGXTrader() Then
                If goSecurity.AuthorizedBrokerage() Then
                    If goSecurity.AuthorizedTradeKing() Then
                    Else
                    End If
                End If
			End If

            ' False means any problem is written to the log instead of shown in a message box.
            Call UpdateEliteConnection(False)

            If goSecurity.AuthorizedBrokerage() Then
                If Not goSecurity.AuthorizedTradeKing Then
                End If
            End If

            If bRefreshBrokerList Then
                Call moOTUtility.RefreshBrokerList()
            End If

			modTradePlanEngine.ReInitSecurity()
			' Templates are recached after the engine's security is reinitialized, so the cache
			' reflects the new authorization.
			moDefaultTradePlanMgr.CacheTemplates()
        End If

    End Sub
    'Handles scenarios in which portfolio database files from the previous
    'version of Spectrum have been imported (e.g. from the PDA).
    Private Sub ImportPortfolio(ByVal sPortfolioDBPath As String, ByVal sOTDBPath As String) Implements IBrokerManager.ImportPortfolio
        ' The import runs only when a "Paper" client exists and the database file is present. The
        ' paper client is connected with blank credentials, the file is imported, then the client
        ' is disconnected and the file deleted. Because of the deletion, the Exists check stops
        ' the same file from being imported again.
        Dim oFI As IO.FileInfo 'References the portfolio DB.

        oFI = New IO.FileInfo(sPortfolioDBPath)

        'Connect to paper account.

        If mcolBrokers.ContainsClient("Paper") Then
            If oFI.Exists Then
                With mcolBrokers("Paper")
                    .Connect("", "", "", "", 0, 0, "", "", 0, 0, "", "", String.Empty, String.Empty, False, "")
                    'Update portfolio and delete portfolio DB.

                    .ImportPortfolio(sPortfolioDBPath)
                    .Disconnect()
                    oFI.Delete()
                End With
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs only when the default client is connected and named "Paper", compared
    ''' case-insensitively. Symbols from open orders and open positions are merged into one list,
    ''' and each symbol is then pushed once to the client and to its trade plan manager. Each push
    ''' uses the current periodicity and period count with zeroed vote values and is followed by a
    ''' chart refresh. The time of the update is then saved for PortfolioDateUpdated to read.
    ''' </summary>
    Private Sub UpdatePortfolio() Implements IBrokerManager.UpdatePortfolio
        Dim oAnalyzeNotify As INSAnalyzeNotify
        Dim oOrder As IOrder
        Dim oPosition As IPositionManager
        Dim sHash As String
        Dim listSymbols As SortedList
        Dim oSym As TypeSymbolInfo
        Dim nPeriodicity As enuPeriodicity
        Dim oIni As CIni
        Dim nPC As Short

        If moDefaultClient IsNot Nothing AndAlso moDefaultClient.Connected AndAlso StrComp(moDefaultClient.Name, "Paper", CompareMethod.Text) = 0 Then
            goProcess.ProcessMajor = TL("Updating portfolio with latest data.")

            ' Fills nPeriodicity and nPC by reference with the periodicity and period count
            ' currently in use.
            Call moOTUtility.GetCurrentPC(nPeriodicity, nPC)

            'Create unique list of symbols in the portfolio.

            listSymbols = New SortedList

            For Each oOrder In moDefaultClient.OpenOrderCollection.Orders
                ' The key joins symbol, country, exchange and type with dashes. An order and a
                ' position on the same symbol and exchange produce the same key, so the symbol is
                ' notified only once.
                sHash = oOrder.Symbol & "-" & oOrder.Country & "-" & oOrder.Exchange & "-" & oOrder.SymbolType

                If Not listSymbols.Contains(sHash) Then
                    oSym = New TypeSymbolInfo
                    oSym.sName = oOrder.Symbol
                    oSym.sCountry = oOrder.Country
                    oSym.sExchange = oOrder.Exchange
                    oSym.nSymbolType = oOrder.SymbolType
                    listSymbols.Add(sHash, oSym)
                End If
            Next oOrder

            ' The open position collection yields position-manager entries, and each one supplies
            ' its own symbol fields for the key.
            For Each oPosition In moDefaultClient.OpenPositionCollection.Positions
                sHash = oPosition.Symbol & "-" & oPosition.Country & "-" & oPosition.Exchange & "-" & oPosition.SymbolType

                If Not listSymbols.Contains(sHash) Then
                    oSym = New TypeSymbolInfo
                    oSym.sName = oPosition.Symbol
                    oSym.sCountry = oPosition.Country
                    oSym.sExchange = oPosition.Exchange
                    oSym.nSymbolType = oPosition.SymbolType
                    listSymbols.Add(sHash, oSym)
                End If
            Next oPosition

            'Update each symbol in the list.

            For Each oSym In listSymbols.Values
                ' The client itself is used as the analyze-notify sink, then its trade plan
                ' manager is used the same way. Both see the same vote for the symbol.
                oAnalyzeNotify = moDefaultClient
                oAnalyzeNotify.NotifyVote(oSym.sName, oSym.sCountry, oSym.sExchange, oSym.nSymbolType, nPeriodicity, nPC, "", "", 0, 0, 0, 0, 0, 0, 0, 0)

                oAnalyzeNotify = moDefaultClient.TradePlanManager
                oAnalyzeNotify.NotifyVote(oSym.sName, oSym.sCountry, oSym.sExchange, oSym.nSymbolType, nPeriodicity, nPC, "", "", 0, 0, 0, 0, 0, 0, 0, 0)
                moOTUtility.RefreshChart(oSym.sName, oSym.sCountry, oSym.sExchange, oSym.nSymbolType)
            Next oSym

            oIni = New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)
            ' PortfolioDateUpdated reads this same section and item, falling back to its default
            ' date when nothing has been saved.
            oIni.SaveData(INI_SECTION_LOG, INI_ITEM_PORTFOLIO_UPDATED, Now)
            oIni.Dispose()
            goProcess.ProcessMajor = ""
        End If

    End Sub
    'Returns an array of our brokers.
	Private Function BrokerList(ByRef asBrokers() As String) As Integer Implements IBrokerManager.BrokerList
        Dim nIndex As Integer
        Dim nCount As Integer
        Dim nNextIndex As Integer
		Dim oSettings As New CBrokerSettings(CDBUtils.BrokerageDBPath)
        Dim asBrokerNames() As String

        nCount = oSettings.GetNames(asBrokerNames)
        oSettings.Dispose()

        ' When the settings hold no names, the count is zero and the loop is skipped, so the array
        ' starts with "Paper".
        For nIndex = 0 To nCount - 1
            ReDim Preserve asBrokers(nNextIndex)
            asBrokers(nNextIndex) = asBrokerNames(nIndex)
            nNextIndex += 1
        Next nIndex

        ReDim Preserve asBrokers(nNextIndex)
        asBrokers(nNextIndex) = "Paper"
        nNextIndex += 1

        ReDim Preserve asBrokers(nNextIndex)
        asBrokers(nNextIndex) = "Simulation"
        nNextIndex += 1

		'Add GXTrader and Paper-GXTrader for the client.
		If goSecurity.AuthorizedBrokerage OrElse goSecurity.AuthorizedTradeKing OrElse goSecurity.AuthorizedGXTrader Then
			ReDim Preserve asBrokers(nNextIndex)
			If goSecurity.AuthorizedTradeKing Then
				asBrokers(nNextIndex) = "TradeKing"
			Else
				asBrokers(nNextIndex) = "GXTrader"
				nNextIndex += 1
				ReDim Preserve asBrokers(nNextIndex)
				asBrokers(nNextIndex) = "Paper-GXTrader"
			End If
            nNextIndex += 1
        End If

        ' The whole array is sorted with the default string comparer, so callers get alphabetical
        ' order, not the order in which names were added.
        System.Array.Sort(asBrokers)

        Return nNextIndex
    End Function
    'Entry point for switching brokers in the engine.  This involves
    'kicking out of the existing broker connection, reconnecting
    'to the new broker.
    Private Function SetDefaultBroker(ByVal sName As String, ByVal bFromUI As Boolean, ByRef sError As String) As Boolean Implements IBrokerManager.SetDefaultBroker
        Dim oBrokerSettings As New CBrokerSettings(CDBUtils.BrokerageDBPath)
		Dim bResetWarning As Boolean
		Dim sClassName As String
		Dim sUserID As String
		Dim sPassword As String
		Dim sHost As String
		Dim nPort As Integer
		Dim nClientID As Integer
		Dim nTimeout As Integer
		Dim fMaxLeverage As Single
		Dim sForexSpotCode As String
		Dim sForexContributor As String
		Dim sPrimaryExchange As String
		Dim sDefaultCurrency As String
		Dim sMessage As String

		' A Nothing name or a name with no stored broker class returns False with a translated
		' sError, and nothing is disconnected.
		If sName Is Nothing Then
			oBrokerSettings.Dispose()
			sError = TL("A broker connection name must be given to switch brokers.")
			Return False
		Else
			sClassName = oBrokerSettings.GetBroker(sName)
			If sClassName Is Nothing OrElse sClassName.Length = 0 Then
				oBrokerSettings.Dispose()
				sError = TL("Broker connection with name '%1' does not exist!", sName)
				Return False
			Else
				'Get the broker information.

				oBrokerSettings.GetBrokerInfo(sName, sUserID, sPassword, sHost, nPort, nClientID, nTimeout, fMaxLeverage, sForexSpotCode, sForexContributor, sPrimaryExchange, sDefaultCurrency)

				'We already have a connection.  Check to see if this connection is different than the new one being made.
				'If so, disconnect from the old broker so that we can connect to the new one.

				If moDefaultClient IsNot Nothing AndAlso moDefaultClient.Connected Then
					' Clients with a separate host count as the same connection only when name,
					' host, port, client ID, timeout, leverage, forex spot code and forex
					' contributor all match. The strings are compared case-insensitively.
					If moDefaultClient.UsesSeperateHost Then
						bResetWarning = StrComp(sName, moDefaultClient.Name, CompareMethod.Text) = 0 And
						 StrComp(moDefaultClient.Host, sHost, CompareMethod.Text) = 0 And
						 moDefaultClient.Port.CompareTo(nPort) = 0 And
						 moDefaultClient.ClientID.CompareTo(nClientID) = 0 And
						 moDefaultClient.Timeout.CompareTo(nTimeout) = 0 And
						 moDefaultClient.MaxLeverage.CompareTo(fMaxLeverage) = 0 And
						 StrComp(moDefaultClient.ForexSpotCode, sForexSpotCode, CompareMethod.Text) = 0 And
						 StrComp(moDefaultClient.ForexContributor, sForexContributor, CompareMethod.Text) = 0
					Else
						' Other clients must have the same name. A paper-based client then counts
						' as the same connection straight away; otherwise user ID, password,
						' timeout, leverage and both forex codes must all match.
						If StrComp(sName, moDefaultClient.Name, CompareMethod.Text) = 0 Then
							bResetWarning = moDefaultClient.PaperBased
							If (Not bResetWarning AndAlso (StrComp(moDefaultClient.UserID, sUserID, CompareMethod.Text) = 0 And
							 StrComp(moDefaultClient.Password, sPassword, CompareMethod.Text) = 0 And
							 moDefaultClient.Timeout.CompareTo(nTimeout) = 0)) And
							 moDefaultClient.MaxLeverage.CompareTo(fMaxLeverage) = 0 And
							 StrComp(moDefaultClient.ForexSpotCode, sForexSpotCode, CompareMethod.Text) = 0 And
							 StrComp(moDefaultClient.ForexContributor, sForexContributor, CompareMethod.Text) = 0 Then
								bResetWarning = True
							End If
						End If
					End If
				End If

				If bResetWarning = False Then
					' The reconnect result takes the place of the "same connection" flag, so True
					' below means connected either way.
					bResetWarning = SetDefaultBrokerInternal(sClassName, sUserID, sPassword, sName, sHost, nPort, nClientID, nTimeout, fMaxLeverage, sForexSpotCode, sForexContributor, sPrimaryExchange, sDefaultCurrency, sError)
				End If

				If bResetWarning = True Then
					' Only a working connection is recorded with the utility and saved as the
					' stored default broker.
					moOTUtility.SetBroker(sName)
					oBrokerSettings.SetDefaultBroker(sName)
					sMessage = sClassName
				Else
                    ' Paper is connected with blank details and a 60-second timeout.
                    ' SetDefaultBrokerInternal and ConnectToBroker write sError only on failure,
                    ' so the first failure's message survives a successful paper fallback, and the
                    ' caller still gets False.
                    SetDefaultBrokerInternal("Paper", "", "", "", "", 0, 0, 60, 0.0, "", "", String.Empty, String.Empty, sError)
                    moOTUtility.SetBroker("Paper")
					oBrokerSettings.SetDefaultBroker("Paper")
					sMessage = "Paper"
				End If
				oBrokerSettings.Dispose()

                'Update the current account for elites.

                SetDefaultAccountForElite(bFromUI)

                'Inform OT that a broker is available (or not).

                moOTUtility.RelayBrokerConnection(bResetWarning)

                'Redisplay all charts.

                moOTUtility.RefreshCharts()

                Return bResetWarning
            End If
        End If
    End Function

    Private Sub SetDefaultAccountForElite(ByVal bFromUI As Boolean)
    End Sub

    ''' <summary>
    ''' In game or lab mode the matching control shows the information. Otherwise the default client
    ''' shows it, but only while it is connected. The other Show methods below dispatch the same
    ''' way.
    ''' </summary>
    Private Sub ShowAccountInfo() Implements IBrokerManager.ShowAccountInfo
        Select Case moOTUtility.Mode
            Case enuMode.emGame : moGameControl.ShowAccountInfo()
            Case enuMode.emLAB : moLabControl.ShowAccountInfo()
            Case Else
                If moDefaultClient IsNot Nothing AndAlso moDefaultClient.Connected Then
                    Call moDefaultClient.ShowAccountInfo()
                End If
        End Select
    End Sub

    Private Sub ShowPositionInfo() Implements IBrokerManager.ShowPositionInfo
        Select Case moOTUtility.Mode
            Case enuMode.emGame : moGameControl.ShowPositionInfo()
            Case enuMode.emLAB : moLabControl.ShowPositionInfo()
            Case Else
                If moDefaultClient IsNot Nothing AndAlso moDefaultClient.Connected Then
                    Call moDefaultClient.ShowPositionInfo()
                End If
        End Select
    End Sub

    Private Sub ShowOrderInfo() Implements IBrokerManager.ShowOrderInfo
        Select Case moOTUtility.Mode
            Case enuMode.emGame : moGameControl.ShowOrderInfo()
            Case enuMode.emLAB : moLabControl.ShowOrderInfo()
            Case Else
                If moDefaultClient IsNot Nothing AndAlso moDefaultClient.Connected Then
                    Call moDefaultClient.ShowOrderInfo()
                End If
        End Select
    End Sub

    Private Sub ShowNotifications() Implements IBrokerManager.ShowNotifications
        Select Case moOTUtility.Mode
            Case enuMode.emGame : moGameControl.ShowNotifications()
            Case enuMode.emLAB : moLabControl.ShowNotifications()
            Case Else
                If moDefaultClient IsNot Nothing AndAlso moDefaultClient.Connected Then
                    Call moDefaultClient.ShowNotifications()
                End If
        End Select
    End Sub
    'All position data that has a pending quantity will have those quantities
    'cleared to synch them with the broker.  This is necessary as any information
    'missed in the interim (when OFT was shutdown) would throw off the summing of
    'the pending quantities.
    Private Sub SynchOpenPositions() Implements IBrokerManager.SynchOpenPositions
        ' The utility's open positions are reset before anything else, even when no broker is
        ' available. Then each position of the connected DefaultBroker that belongs to its default
        ' account, compared case-insensitively, is written back through SetFLPositionValue.
        ' DefaultBroker follows the mode, so in game mode the game client's positions are used.
        Dim oBroker As IBrokerClient
        Dim oPositions As IPositionManager
        Dim oPosition As IPosition

        If moOTUtility Is Nothing Then Exit Sub

        moOTUtility.ResetOpenPositions()

        oBroker = DefaultBroker
        If oBroker Is Nothing Then Exit Sub

        If oBroker.Connected Then
            For Each oPositions In oBroker.OpenPositionCollection.Positions
                For Each oPosition In oPositions.Positions
                    ' Positions held in any other account of the same broker are skipped.
                    If String.Compare(oPosition.AccountName, oBroker.DefaultAccount.AccountName, True) = 0 Then
                        Call moOTUtility.SetFLPositionValue(oPosition)
                    End If
                Next oPosition
            Next oPositions
        End If

    End Sub

    ''' <summary>
    ''' For each open position of the connected DefaultBroker, the symbol is registered with the
    ''' data server under the "Position" tag with priority value 0.
    ''' </summary>
    Private Sub SetOpenPositionsPriority()
        Dim oBroker As IBrokerClient
        Dim oPositions As IPositionManager
        Dim oPosition As IPosition

        oBroker = DefaultBroker
        If oBroker Is Nothing Then Exit Sub

        If oBroker.Connected Then
            For Each oPositions In oBroker.OpenPositionCollection.Positions
                For Each oPosition In oPositions.Positions
                    goIDataServer.SetSymbolPriority(oPosition.Symbol, oPosition.Country, oPosition.Exchange, oPosition.SymbolType, "Position", 0)
                Next oPosition
            Next oPositions
        End If

    End Sub

    ''' <summary>
    ''' The report is always built on moDefaultClient, whatever the mode. An unknown report type
    ''' leaves the result False, and the reporting object is disposed in every case.
    ''' </summary>
    Private Function GenerateReport(ByVal oDPMgr As IOTDPMgr, ByVal nReportType As enuReportTypes, ByVal sAccountName As String, ByVal dBeginDate As Date, ByVal dEndDate As Date, ByVal bShortTerm As Boolean, ByVal bPrint As Boolean) As Boolean Implements IBrokerManager.GenerateReport
        Dim bRetVal As Boolean
        Dim oReporting As New CReporting(moDefaultClient)

        Select Case nReportType
            Case enuReportTypes.emAccount : bRetVal = oReporting.GenerateAccountReport(bPrint)
            Case enuReportTypes.emOpenPositions : bRetVal = oReporting.GenerateOpenPositionsReport(sAccountName, bPrint)
            Case enuReportTypes.emClosedPositions : bRetVal = oReporting.GenerateClosedPositionsReport(sAccountName, dBeginDate, dEndDate, bPrint)
            Case enuReportTypes.emOpenOrders : bRetVal = oReporting.GenerateOpenOrdersReport(sAccountName, bPrint)
            Case enuReportTypes.emScheduleD : bRetVal = oReporting.GenerateScheduleDReport(sAccountName, dBeginDate, dEndDate, bShortTerm, bPrint)
            Case enuReportTypes.emTransaction : bRetVal = oReporting.GenerateTransactionReport(sAccountName, dBeginDate, dEndDate, bPrint)
        End Select
        oReporting.Dispose()

        Return bRetVal
    End Function

    ''' <summary>
    ''' The same one-entry list, mapping "Default" to itself, is passed as both the forex spot-code
    ''' list and the contributor list.
    ''' </summary>
    Private Function EditSettings() As Boolean Implements IBrokerManager.EditSettings
        ' The brokers' forex spot codes and contributors: the default of each
        Dim colCodes As New SortedList From {{"Default", "Default"}}
        Dim oSettings As New CBrokerSettings(CDBUtils.BrokerageDBPath)
        EditSettings = oSettings.EditSettings(mcolBrokers, colCodes, colCodes)
        oSettings.Dispose()
    End Function

    Private Sub RefreshEliteTraderAccounts() Implements IBrokerManager.RefreshEliteTraderAccounts
    End Sub

    Private Sub EditEliteTraderSettings() Implements IBrokerManager.EditEliteTraderSettings
    End Sub

    Public Function PublishStrategyStarted(ByVal sStrategy As String, ByRef sErrors As String) As Boolean Implements IBrokerManager.PublishStrategyStarted
        Return False
    End Function

    Public Function PublishStrategyFinished(ByVal sStrategy As String, ByVal sClientErrors As String, ByRef sServerErrors As String) As Boolean Implements IBrokerManager.PublishStrategyFinished
        Return False
    End Function
    'Returns True if we have an api based broker like IB or TK, as opposed to only
    'GX/NT based brokers.
    Private Function HasAPIBroker() As Boolean Implements IBrokerManager.HasAPIBroker
        ' True when the broker collection exists and holds a client under either of two fixed
        ' broker names.
        Return mcolBrokers IsNot Nothing AndAlso (mcolBrokers.ContainsClient("Interactive Brokers") OrElse mcolBrokers.ContainsClient("TradeKing"))
    End Function
    'Returns True if the user is using the GXTrader version.
    Private Function HasGXTrader() As Boolean Implements IBrokerManager.HasGXTrader

        Return goSecurity IsNot Nothing AndAlso goSecurity.AuthorizedGXTrader

    End Function

    Private Function HasTradeKing() As Boolean Implements IBrokerManager.HasTradeKing
        Return goSecurity IsNot Nothing AndAlso goSecurity.AuthorizedTradeKing
    End Function
    'Detethers all OT connections to this engine.  This method is called by
    'the UI when it is being shutdown.
    Private Sub Shutdown() Implements IBrokerManager.Shutdown

        ' Shutdown and IDisposable.Dispose run the same teardown.
        Call Dispose()

    End Sub
    'Returns a list of simulation accounts associated with the Paper and Paper-LabMode brokers.  We
    'only want to return those account names that have been traded into.
    Private Function GetSimulationAccounts(ByRef asAccountNames() As String) As Integer Implements IBrokerManager.GetSimulationAccounts
        Dim nNextIndex As Integer
        Dim nIndex As Integer
        Dim oPaper As IBrokerClient
        Dim oPaperLabMode As IBrokerClient
		Dim asAccounts() As String
		Dim asLabAccounts() As String

        'Get the account names associated with the Paper broker.

        oPaper = mcolBrokers("Paper")
        oPaperLabMode = mcolBrokers("Paper-LabMode")

        If Not oPaper.Connected Then oPaper.Connect("", "", "", "", 0, 0, "", "", 0, 0, "", "", String.Empty, String.Empty, False, "")
        oPaper.AccountCollection.GetAccountNames(asAccounts)

        ' When there is no default client, the paper client is left connected, because the
        ' condition needs a default client to compare names with.
        If moDefaultClient IsNot Nothing AndAlso StrComp(moDefaultClient.Name, oPaper.Name, CompareMethod.Text) <> 0 Then oPaper.Disconnect()

        'Get the account names associated with the Paper-LabMode broker.

        If Not oPaperLabMode.Connected Then oPaperLabMode.Connect("", "", "", "", 0, 0, "", "", 0, 0, "", "", String.Empty, String.Empty, False, "")
        oPaperLabMode.AccountCollection.GetAccountNames(asLabAccounts)

        If moDefaultClient IsNot Nothing AndAlso StrComp(moDefaultClient.Name, oPaperLabMode.Name, CompareMethod.Text) <> 0 Then oPaperLabMode.Disconnect()

        'Append the two arrays.

        If asAccounts IsNot Nothing AndAlso asAccounts.Length > 0 Then
            For nIndex = 0 To asAccounts.Length - 1
                ReDim Preserve asAccountNames(nNextIndex)
                asAccountNames(nNextIndex) = asAccounts(nIndex)
                nNextIndex += 1
            Next nIndex
        End If

        If asLabAccounts IsNot Nothing AndAlso asLabAccounts.Length > 0 Then
            For nIndex = 0 To asLabAccounts.Length - 1
                ReDim Preserve asAccountNames(nNextIndex)
                ' GetSimulationOrdersFromPortfolio removes this suffix to choose the lab client,
                ' so the two strings must stay the same.
                asAccountNames(nNextIndex) = asLabAccounts(nIndex) & " (Lab Mode)"
                nNextIndex += 1
            Next nIndex
        End If

        Return nNextIndex
    End Function
    'aoOrders will be populated with the simulation orders of the given account.
    Private Function GetSimulationOrdersFromPortfolio(ByVal sAccountName As String, ByRef aoOrders() As CEquityOrder) As Integer Implements IBrokerManager.GetSimulationOrdersFromPortfolio
        Dim oBroker As IBrokerClient
        Dim oReporting As CReporting
        Dim nReturn As Integer

        If InStr(sAccountName, " (Lab Mode)", CompareMethod.Text) > 0 Then
            oBroker = mcolBrokers("Paper-LabMode")
            sAccountName = Replace(sAccountName, " (Lab Mode)", "", 1, -1, CompareMethod.Text)
        Else
            oBroker = mcolBrokers("Paper")
        End If

        If Not oBroker.Connected Then oBroker.Connect("", "", "", "", 0, 0, "", "", 0, 0, "", "", String.Empty, String.Empty, False, "")

        oReporting = New CReporting(oBroker)
        nReturn = oReporting.GetSimulationOrders(sAccountName, aoOrders)
        oReporting.Dispose()

        If moDefaultClient IsNot Nothing AndAlso StrComp(moDefaultClient.Name, oBroker.Name, CompareMethod.Text) <> 0 Then oBroker.Disconnect()

        Return nReturn
    End Function

    ''' <summary>
    ''' Passes False so that, with no connected real-world client, the default trade plan manager
    ''' answers. When no manager is found, the width stays 0.
    ''' </summary>
    Private Function ChevronAreaWidth(ByVal sChartID As String, ByVal oPicture As IOTPicture, ByVal oDP As CNSDPBase) As Integer Implements IBrokerManager.ChevronAreaWidth
        Dim nWidth As Integer
        Dim oTradePlanMgr As ITradePlanManager

        oTradePlanMgr = CurrentTradePlanManager(False)

        If oTradePlanMgr IsNot Nothing Then
            nWidth = oTradePlanMgr.ChevronAreaWidth(sChartID, oPicture, oDP)
        End If

        Return nWidth
    End Function

    ''' <summary>
    ''' The current manager, or the default one when no real-world client is connected, draws into
    ''' the chart's buffers; with no manager nothing is drawn.
    ''' </summary>
    Private Sub DrawIntoBuffers(ByVal oDP As CNSDPBase, ByVal oPlot As CSystemPlotBase, ByVal sChartID As String) Implements IBrokerManager.DrawIntoBuffers
        Dim oTradePlanMgr As ITradePlanManager

        oTradePlanMgr = CurrentTradePlanManager(False)

        If oTradePlanMgr IsNot Nothing Then
            oTradePlanMgr.DrawIntoBuffers(oDP, oPlot, sChartID)
        End If
    End Sub

    ''' <summary>
    ''' Resolves the manager the same way as DrawIntoBuffers and forwards only the chart ID.
    ''' </summary>
    Private Sub DrawBuffers(ByVal sChartID As String) Implements IBrokerManager.DrawBuffers
        Dim oTradePlanMgr As ITradePlanManager

        oTradePlanMgr = CurrentTradePlanManager(False)

        If oTradePlanMgr IsNot Nothing Then
            oTradePlanMgr.DrawBuffers(sChartID)
        End If
    End Sub

    ''' <summary>
    ''' A Nothing chart ID returns before any manager is looked up.
    ''' </summary>
    Private Sub DestroyPlot(ByVal sChartID As String) Implements IBrokerManager.DestroyPlot
        Dim oTradePlanMgr As ITradePlanManager

        If sChartID Is Nothing Then Exit Sub

        oTradePlanMgr = CurrentTradePlanManager(False)

        If oTradePlanMgr IsNot Nothing Then
            oTradePlanMgr.DestroyPlot(sChartID)
        End If
    End Sub

    ''' <summary>
    ''' Forwards to the graph object of the given chart. When there is no manager or no graph for
    ''' the chart, the function returns its default value, False.
    ''' </summary>
    Private Function MouseMove(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal sChartID As String) As Boolean Implements IBrokerManager.MouseMove
        Dim oTradePlanMgr As ITradePlanManager
        Dim oGraphics As CGraphBase

        oTradePlanMgr = CurrentTradePlanManager(False)

        If oTradePlanMgr IsNot Nothing Then
            oGraphics = oTradePlanMgr.GraphObject(sChartID)

            If oGraphics IsNot Nothing Then
                Return oGraphics.MouseMove(nButton, nShift, fX, fY, fOri_X, fOri_Y, fWidth, fHeight)
            End If
        End If
    End Function

    ''' <summary>
    ''' When the graph does not handle the click and the chart differs from the previous MouseDown's
    ''' chart, the quick trade is moved to this chart's data. msChartID is updated on every call,
    ''' even when no manager or graph was found.
    ''' </summary>
    Private Function MouseDown(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal sChartID As String) As Boolean Implements IBrokerManager.MouseDown
        Dim oTradePlanMgr As ITradePlanManager
        Dim oGraphics As CGraphBase

        oTradePlanMgr = CurrentTradePlanManager(False)

        If oTradePlanMgr IsNot Nothing Then
            oGraphics = oTradePlanMgr.GraphObject(sChartID)

            If oGraphics IsNot Nothing Then
                If Not oGraphics.MouseDown(nButton, nShift, fX, fY, fOri_X, fOri_Y, fWidth, fHeight) Then
                    'Updates quick trade if the control was clicked on in a different chart than it was created in.
                    If msChartID <> sChartID Then oTradePlanMgr.UpdateQuickTrade(oGraphics.DataObject)
                End If
            End If
        End If
        msChartID = sChartID
    End Function

    ''' <summary>
    ''' Same lookup as MouseMove; returns False when there is no manager or no graph for the chart.
    ''' </summary>
    Private Function MouseUp(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal sChartID As String) As Boolean Implements IBrokerManager.MouseUp
        Dim oTradePlanMgr As ITradePlanManager
        Dim oGraphics As CGraphBase

        oTradePlanMgr = CurrentTradePlanManager(False)

        If oTradePlanMgr IsNot Nothing Then
            oGraphics = oTradePlanMgr.GraphObject(sChartID)

            If oGraphics IsNot Nothing Then
                Return oGraphics.MouseUp(nButton, nShift, fX, fY, fOri_X, fOri_Y, fWidth, fHeight)
            End If
        End If
    End Function
    'Updates the elite account information and relays it to the elite trader server.
    Private Function ConnectToElite() As Boolean Implements IBrokerManager.ConnectToElite
        ' The flag is set before the update, so UpdateEliteConnection checks the current broker.
        ' True makes a failure show a message box instead of a log line.
        mbTradingIntoElite = True
        Return UpdateEliteConnection(True)
    End Function

    'Sends the given order and position to omnivest.  Raises an error as it is not supported.
    Private Sub SendOrderAndPositionToOmniVest(ByVal oOrder As IOrder, ByVal oPosition As IPosition) Implements IBrokerManager.SendOrderAndPositionToOmniVest

        Throw New NotImplementedException("SendOrderAndPositionToOmniVest not implemented.")
    End Sub

    Friend Function ValidateEliteTraderConnection(ByVal bUpdateEliteAccounts As Boolean, ByRef sError As String) As Boolean
        Return False
    End Function

#Region "IBrokerManager Properties"
	Private ReadOnly Property AlertManager() As IAlertManager Implements IBrokerManager.AlertManager
		Get
			Throw New NotImplementedException()
		End Get
	End Property

	''' <summary>
	''' Always the client-less default manager, whatever the mode or connection.
	''' </summary>
	Private ReadOnly Property GlobalTradePlanManager() As ITradePlanManager Implements IBrokerManager.GlobalTradePlanManager
		Get
			Return moDefaultTradePlanMgr
		End Get
	End Property

    ''' <summary>
    ''' Uses CurrentTradePlanManager(False), so without a connected real-world client the default
    ''' manager's fulcrum manager is returned.
    ''' </summary>
    Private ReadOnly Property GlobalFulcrumManager() As IFulcrumManager Implements IBrokerManager.GlobalFulcrumManager
        Get
            Dim oTPMgr As ITradePlanManager

            oTPMgr = CurrentTradePlanManager(False)
            Return oTPMgr.FulcrumManager
        End Get
    End Property

    ''' <summary>
    ''' Passes True, so outside game and lab mode this is Nothing when no real-world client is
    ''' connected. Callers such as AccountDefaultChanged and SetDefaultBrokerInternal test for that.
    ''' </summary>
    Private ReadOnly Property TradePlanManager() As ITradePlanManager Implements IBrokerManager.TradePlanManager
        Get
            Return CurrentTradePlanManager(True)
        End Get
    End Property

	Private ReadOnly Property GameControl() As IGameControl Implements IBrokerManager.GameControl
        Get
            Return moGameControl
        End Get
    End Property

    Private ReadOnly Property LabControl() As ILabControl Implements IBrokerManager.LabControl
        Get
            Return moLabControl
        End Get
    End Property

    Private ReadOnly Property DataManager() As IDataManager Implements IBrokerManager.DataManager
        Get
            Return moDataManager
        End Get
    End Property

    Private ReadOnly Property AnalyzeManager() As IAnalyzeManager Implements IBrokerManager.AnalyzeManager
        Get
            Return moAnalyzeManager
        End Get
    End Property

    Private ReadOnly Property OTUtility() As IOTUtility Implements IBrokerManager.OTUtility
        Get
            Return moOTUtility
        End Get
    End Property
    'Returns the brokers collection.
    Private ReadOnly Property BrokerClients() As IBrokerClientCollection Implements IBrokerManager.BrokerClients
        Get
            Return mcolBrokers
        End Get
    End Property
    'Returns the default broker.
    Private ReadOnly Property DefaultBroker() As IBrokerClient Implements IBrokerManager.DefaultBroker
        Get
            If moOTUtility Is Nothing Then
                Return Nothing
            Else
                Select Case moOTUtility.Mode
                    Case enuMode.emGame : Return moGameControl.Client
                    Case enuMode.emLAB : Return moLabControl.Client
                    Case Else : Return moDefaultClient
                End Select
            End If
        End Get
    End Property
    Private ReadOnly Property BrokerageDB() As Object Implements IBrokerManager.BrokerageDB
        Get
            Return moBrokerageDB
        End Get
    End Property
    'Returns the last date when the portfolio was last updated, or '1/1/1998' when it has
    'never been updated.
    Private ReadOnly Property PortfolioDateUpdated() As Date Implements IBrokerManager.PortfolioDateUpdated
        Get
            Dim oIni As CIni 'General purpose ini object.
            Dim dDateUpdated As Date

            oIni = New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)
            dDateUpdated = oIni.LoadData(INI_SECTION_LOG, INI_ITEM_PORTFOLIO_UPDATED, #1/1/1998#)
            oIni.Dispose()

            Return dDateUpdated
        End Get
    End Property

    Private ReadOnly Property EliteConnected() As Boolean Implements IBrokerManager.EliteConnected
        Get
            Return False
        End Get
    End Property

#End Region
#End Region

#Region "IBrokerEventsNotify Interface"
	' Occurs when the broker connects successfully
	Private Sub OnConnect(ByVal sBroker As String) Implements IBrokerEventsNotify.OnConnect
		Dim bLog As Boolean = sBroker IsNot Nothing AndAlso InStr(sBroker, "Paper", CompareMethod.Text) <= 0

		If bLog Then
			goProcess.ProcessMajor = TL("Connection made to '%1'.", sBroker)
			LogIt(String.Format("{0}: Connection established.", sBroker))
		End If

		moOTUtility.OnConnect(sBroker)

		If bLog AndAlso goGlobals.AutoTradeMode AndAlso mbDisconnected Then
			SendAutoTradeEmail(TL("Re-connected to %1 broker while in Auto-Trade mode.", sBroker))
		End If
		mbDisconnected = False
	End Sub
	' Occurs when the broker disconnects
	Private Sub OnDisconnect(ByVal sBroker As String, ByVal bAutoReconnect As Boolean) Implements IBrokerEventsNotify.OnDisconnect
		Dim bLog As Boolean = sBroker IsNot Nothing AndAlso InStr(sBroker, "Paper", CompareMethod.Text) <= 0

		If bLog Then
			goProcess.ProcessMajor = TL("Disconnected from '%1'.", sBroker)
			LogIt(String.Format("{0}: Disconnected.", sBroker))
		End If

        moOTUtility.OnDisconnect(sBroker, bAutoReconnect)

		'Redisplay all charts.

		moOTUtility.RefreshCharts()

		If sBroker IsNot Nothing AndAlso InStr(sBroker, "Simulation", CompareMethod.Text) <= 0 Then
			UpdateEliteConnection(False)
		End If

		If bLog AndAlso goGlobals.AutoTradeMode AndAlso Not mbDisconnected AndAlso Not mbDisposing Then
			SendAutoTradeEmail(TL("Disconnected from %1 broker while in Auto-Trade mode.", sBroker))
		End If
		mbDisconnected = True
	End Sub

	' Occurs when the broker logon is attempted
	Private Sub OnLogon(ByVal sBroker As String, ByVal bSucceeded As Boolean) Implements IBrokerEventsNotify.OnLogon
		' Logon results for names containing "Paper" are not logged or shown, but are still
		' relayed and the charts refreshed.
		If InStr(sBroker, "Paper", CompareMethod.Text) <= 0 Then
			If bSucceeded Then
				goProcess.ProcessMajor = TL("Successful login made to '%1'.", sBroker)
				LogIt(String.Format("{0}: Successful login.", sBroker))
			Else
				goProcess.ProcessMajor = TL("Unsuccessful login made to '%1'.", sBroker)
				LogIt(String.Format("{0}: Unsuccessful login.", sBroker))
			End If
		End If

		moOTUtility.OnLogon(sBroker, bSucceeded)

		'Redisplay all charts.

		moOTUtility.RefreshCharts()
	End Sub

	' Occurs when the logon to the quote server is attempted by the broker quoting libraries.
	' We need this event because we need to log in to our quote server
	' after it starts just in case it crashed and restarted.
	Private Sub QuotesOnLogon(ByVal sBroker As String, ByVal bSucceeded As Boolean) Implements IBrokerEventsNotify.QuotesOnLogon
		If bSucceeded Then
			goProcess.ProcessMajor = TL("Successful login made to the '%1' Quotes Server.", sBroker)
			LogIt(String.Format("{0}: Successful login to quotes server.", sBroker))
		Else
			goProcess.ProcessMajor = TL("Unsuccessful login made to the '%1' Quotes Server.", sBroker)
			LogIt(String.Format("{0}: Unsuccessful login to quotes server.", sBroker))
		End If

		moOTUtility.QuotesOnLogon(sBroker, bSucceeded)
	End Sub

	' Occurs when the broker connects to the Quote server
	Private Sub QuotesOnConnect(ByVal sBroker As String) Implements IBrokerEventsNotify.QuotesOnConnect
		goProcess.ProcessMajor = TL("Connection made to the '%1' Quote Server.", sBroker)
        LogIt(String.Format("{0}: Connection made to quotes server.", sBroker))

        moOTUtility.QuotesOnConnect(sBroker)
	End Sub

	' Occurs when the broker is disconnected from the Quote server
	Private Sub QuotesOnDisconnect(ByVal sBroker As String) Implements IBrokerEventsNotify.QuotesOnDisconnect
		goProcess.ProcessMajor = TL("Disconnected from the '%1' Quote Server.", sBroker)
		LogIt(String.Format("{0}: Disconnection to quotes server.", sBroker))

		moOTUtility.QuotesOnDisconnect(sBroker)
	End Sub

	' Used to identify this particular event notification to the OrderTicket
	Private ReadOnly Property IBrokerEventsNotify_Name() As String Implements IBrokerEventsNotify.Name
		Get
			Return "CBrokerManager"
		End Get
	End Property

#End Region

#Region "IAccountEventsNotify Interface"
	' Occurs when an account has been added.
	Private Sub AccountAdded(ByVal oAccount As IAccount) Implements IAccountEventsNotify.AccountAdded
		' Only logs; the account details are formatted in the same order for every account event
		' below.
		LogIt(String.Format("Account has been added (Name: {0}, Cash: {1}, Equity: {2}, Buying Power: {3}, Margin: {4}).", _
							oAccount.AccountName, oAccount.CurrentCash, oAccount.CurrentEquity, oAccount.CurrentBP, oAccount.Margin))
	End Sub

	' Occurs when an account has had its cash, BP, equity, margin, etc. changed.
	Private Sub AccountChanged(ByVal oAccount As IAccount) Implements IAccountEventsNotify.AccountChanged
		LogIt(String.Format("Account has been changed (Name: {0}, Cash: {1}, Equity: {2}, Buying Power: {3}, Margin: {4}).", _
							oAccount.AccountName, oAccount.CurrentCash, oAccount.CurrentEquity, oAccount.CurrentBP, oAccount.Margin))
	End Sub

	' Occurs when the account's equity curve has been updated.
	' Used to refresh stats
	Private Sub EquityCurveUpdated(ByVal oAccount As IAccount) Implements IAccountEventsNotify.EquityCurveUpdated
		LogIt(String.Format("Account equity curve has been changed (Name: {0}, Cash: {1}, Equity: {2}, Buying Power: {3}, Margin: {4}).", _
							oAccount.AccountName, oAccount.CurrentCash, oAccount.CurrentEquity, oAccount.CurrentBP, oAccount.Margin))
	End Sub

	' Occurs when a new default account has been set.
	Private Sub AccountDefaultChanged(ByVal oAccount As IAccount) Implements IAccountEventsNotify.AccountDefaultChanged
		' After logging, charts are refreshed and the open positions resynced for the new default
		' account. The trade throttle is then refreshed through the global manager; the
		' null-conditional call skips this when no trade plan manager is available.
		LogIt(String.Format("Default account has been changed (Name: {0}, Cash: {1}, Equity: {2}, Buying Power: {3}, Margin: {4}).", _
							oAccount.AccountName, oAccount.CurrentCash, oAccount.CurrentEquity, oAccount.CurrentBP, oAccount.Margin))
		moOTUtility.RefreshCharts()
		SynchOpenPositions()
		goBrokerManager.TradePlanManager?.RefreshTradeThrottle(False)
	End Sub

	' Occurs when an account has been removed.
	Private Sub AccountRemoved(ByVal oAccount As IAccount) Implements IAccountEventsNotify.AccountRemoved
		LogIt(String.Format("Account has been removed (Name: {0}, Cash: {1}, Equity: {2}, Buying Power: {3}, Margin: {4}).", _
							oAccount.AccountName, oAccount.CurrentCash, oAccount.CurrentEquity, oAccount.CurrentBP, oAccount.Margin))
		' A removed account only needs the charts redrawn; positions are not resynced here.
		moOTUtility.RefreshCharts()
	End Sub

	Private Sub AccountUpdated(ByVal oAccount As IAccount) Implements IAccountEventsNotify.AccountUpdated
		LogIt(String.Format("Account has been updated (Name: {0}, Cash: {1}, Equity: {2}, Buying Power: {3}, Margin: {4}).", _
							oAccount.AccountName, oAccount.CurrentCash, oAccount.CurrentEquity, oAccount.CurrentBP, oAccount.Margin))
	End Sub

	' Used to identify this particular event notification to the OrderTicket
	Private ReadOnly Property IAccountEventsNotify_Name() As String Implements IAccountEventsNotify.Name
		Get
			Return "CBrokerManager"
		End Get
	End Property

#End Region

#Region "IOrderEventsNotify Interface"

	' Used to identify this particular event notification to the OrderTicket
	Private ReadOnly Property IOrderEventsNotify_Name() As String Implements IOrderEventsNotify.Name
		Get
			Return "CBrokerManager"
		End Get
    End Property

    ''' <summary>
    ''' Each order event is logged with the same fields: multi-leg description, exchange, account,
    ''' number, quantity, then event, type and time in force converted to text, and the token.
    ''' </summary>
    Private Sub OrderAcknowledged(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderAcknowledged
        LogIt(String.Format("{0}, {1}: Order Acknowledged: {2}, Order Number: {3}, Quantity: {4}, Order Event: {5}, Order Type: {6}, Order TIF: {7}, Order Token: {8})", _
                            MultiLegOrderDescription(oOrder), oOrder.Exchange, oOrder.AccountName, oOrder.OrderNumber, oOrder.Quantity, OrderEventToString(oOrder.OrderEvent), OrderTypeToString(oOrder.OrderType), OrderTIFToString(oOrder.TimeInForce), oOrder.Token))
    End Sub

    ' Occurs when the order is being sent to the broker.
    Private Sub OrderExecuting(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderExecuting
        'Don't care here.
    End Sub

    Private Sub OrderExecuted(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderExecuted
        LogIt(String.Format("{0}, {1}: Order Executed: {2}, Order Number: {3}, Quantity: {4}, Order Event: {5}, Order Type: {6}, Order TIF: {7}, Order Token: {8})", _
                            MultiLegOrderDescription(oOrder), oOrder.Exchange, oOrder.AccountName, oOrder.OrderNumber, oOrder.Quantity, OrderEventToString(oOrder.OrderEvent), OrderTypeToString(oOrder.OrderType), OrderTIFToString(oOrder.TimeInForce), oOrder.Token))
    End Sub

    Private Sub OrderReplacePlaced(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderReplacePlaced
        LogIt(String.Format("{0}, {1}: Order Replaced Placed: {2}, Order Number: {3}, Quantity: {4}, Order Event: {5}, Order Type: {6}, Order TIF: {7}, Order Token: {8})", _
                MultiLegOrderDescription(oOrder), oOrder.Exchange, oOrder.AccountName, oOrder.OrderNumber, oOrder.Quantity, OrderEventToString(oOrder.OrderEvent), OrderTypeToString(oOrder.OrderType), OrderTIFToString(oOrder.TimeInForce), oOrder.Token))
    End Sub

    ''' <summary>
    ''' Logged with the same field layout as the other order events.
    ''' </summary>
    Private Sub OrderReplaceRejected(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderReplaceRejected
        Dim sError As String = ""
        LogIt(String.Format("{0}, {1}: Order Rejected: {2}, Order Number: {3}, Quantity: {4}, Order Event: {5}, Order Type: {6}, Order TIF: {7}, Order Token: {8})", _
        MultiLegOrderDescription(oOrder), oOrder.Exchange, oOrder.AccountName, oOrder.OrderNumber, oOrder.Quantity, OrderEventToString(oOrder.OrderEvent), OrderTypeToString(oOrder.OrderType), OrderTIFToString(oOrder.TimeInForce), oOrder.Token))

    End Sub

    Private Sub OrderRemoved(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderRemoved
        LogIt(String.Format("{0}, {1}: Order Removed: {2}, Order Number: {3}, Quantity: {4}, Order Event: {5}, Order Type: {6}, Order TIF: {7}, Order Token: {8})", _
                        MultiLegOrderDescription(oOrder), oOrder.Exchange, oOrder.AccountName, oOrder.OrderNumber, oOrder.Quantity, OrderEventToString(oOrder.OrderEvent), OrderTypeToString(oOrder.OrderType), OrderTIFToString(oOrder.TimeInForce), oOrder.Token))
    End Sub

    Private Sub OrderSubmitted(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderSubmitted
        LogIt(String.Format("{0}, {1}: Order Submitted (Account Name: {2}, Order Number: {3}, Quantity: {4}, Order Event: {5}, Order Type: {6}, Order TIF: {7}, Order Token: {8})", _
                        MultiLegOrderDescription(oOrder), oOrder.Exchange, oOrder.AccountName, oOrder.OrderNumber, oOrder.Quantity, OrderEventToString(oOrder.OrderEvent), OrderTypeToString(oOrder.OrderType), OrderTIFToString(oOrder.TimeInForce), oOrder.Token))
    End Sub

    Private Sub OrderSubmissionError(ByVal oOrder As IOrder, ByVal sError As String) Implements IOrderEventsNotify.OrderSubmissionError

    End Sub

    Private Sub OrderHistoryAdded(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderHistoryAdded
        LogIt(String.Format("{0}, {1}: Order History Added (Account Name: {2}, Order Number: {3}, Quantity: {4}, Order Event: {5}, Order Type: {6}, Order TIF: {7}, Order Token: {8})", _
                        MultiLegOrderDescription(oOrder), oOrder.Exchange, oOrder.AccountName, oOrder.OrderNumber, oOrder.Quantity, OrderEventToString(oOrder.OrderEvent), OrderTypeToString(oOrder.OrderType), OrderTIFToString(oOrder.TimeInForce), oOrder.Token))
    End Sub

    Private Sub OrderHistoryRemoved(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderHistoryRemoved
        LogIt(String.Format("{0}, {1}: Order History Removed (Account Name: {2}, Order Number: {3}, Quantity: {4}, Order Event: {5}, Order Type: {6}, Order TIF: {7}, Order Token: {8})", _
                        MultiLegOrderDescription(oOrder), oOrder.Exchange, oOrder.AccountName, oOrder.OrderNumber, oOrder.Quantity, OrderEventToString(oOrder.OrderEvent), OrderTypeToString(oOrder.OrderType), OrderTIFToString(oOrder.TimeInForce), oOrder.Token))
    End Sub

#End Region

#Region "IPositionEventsNotify Interface"
	''' <summary>
	''' After logging, the symbol is raised to immediate priority under the "Position" tag, but only
	''' when the event-processing manager exists.
	''' </summary>
	Private Sub PositionAdded(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionAdded
        LogIt(String.Format("{0}, {1}: Position Added (Account Name: {2}, Aggregate Quantity: {3}, Closeable Quantity: {4}, Pending Buy Quantity: {5}, Pending Sell Quantity: {6}, Entry Price: {7}, Exit Price: {8}, Entry Date: {9}, Exit Date: {10}, Realized PL: {11}).", _
                            oPosition.Symbol, oPosition.Exchange, oPosition.AccountName, oPosition.AggregateQuantity, oPosition.CloseableQuantity, oPosition.PendingBuyQuantity, oPosition.PendingSellQuantity, oPosition.EntryPrice, oPosition.ExitPrice, oPosition.EntryDate, oPosition.ExitDate, oPosition.RealizedPL))

        If goEventProcessingManager Is Nothing Then Exit Sub

		'Set the symbol as a position priority.

		goIDataServer.SetSymbolPriority(oPosition.Symbol, oPosition.Country, oPosition.Exchange, oPosition.SymbolType, "Position", enuEventPriority.emImmediately)
	End Sub

	''' <summary>
	''' The reverse of PositionAdded: the symbol is set to low priority under the "Position" tag,
	''' also only when the event-processing manager exists.
	''' </summary>
	Private Sub PositionRemoved(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionRemoved
        LogIt(String.Format("{0}, {1}: Position Removed (Account Name: {2}, Aggregate Quantity: {3}, Closeable Quantity: {4}, Pending Buy Quantity: {5}, Pending Sell Quantity: {6}, Entry Price: {7}, Exit Price: {8}, Entry Date: {9}, Exit Date: {10}, Realized PL: {11}).", _
                               oPosition.Symbol, oPosition.Exchange, oPosition.AccountName, oPosition.AggregateQuantity, oPosition.CloseableQuantity, oPosition.PendingBuyQuantity, oPosition.PendingSellQuantity, oPosition.EntryPrice, oPosition.ExitPrice, oPosition.EntryDate, oPosition.ExitDate, oPosition.RealizedPL))

        If goEventProcessingManager Is Nothing Then Exit Sub

		'Set the symbol as a non-priority.

		goIDataServer.SetSymbolPriority(oPosition.Symbol, oPosition.Country, oPosition.Exchange, oPosition.SymbolType, "Position", enuEventPriority.emLow)
	End Sub

	Private Sub PositionUpdated(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionUpdated
        LogIt(String.Format("{0}, {1}: Position Updated (Account Name: {2}, Aggregate Quantity: {3}, Closeable Quantity: {4}, Pending Buy Quantity: {5}, Pending Sell Quantity: {6}, Entry Price: {7}, Exit Price: {8}, Entry Date: {9}, Exit Date: {10}, Realized PL: {11}).", _
                   oPosition.Symbol, oPosition.Exchange, oPosition.AccountName, oPosition.AggregateQuantity, oPosition.CloseableQuantity, oPosition.PendingBuyQuantity, oPosition.PendingSellQuantity, oPosition.EntryPrice, oPosition.ExitPrice, oPosition.EntryDate, oPosition.ExitDate, oPosition.RealizedPL))
        If goBrokerManager.DefaultBroker Is Nothing Then Exit Sub
    End Sub

    Private Sub PositionUpdatedPL(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionUpdatedPL
        LogIt(String.Format("{0}, {1}: Position Updated PL (Account Name: {2}, Aggregate Quantity: {3}, Closeable Quantity: {4}, Pending Buy Quantity: {5}, Pending Sell Quantity: {6}, Entry Price: {7}, Exit Price: {8}, Entry Date: {9}, Exit Date: {10}, Realized PL: {11}).", _
                   oPosition.Symbol, oPosition.Exchange, oPosition.AccountName, oPosition.AggregateQuantity, oPosition.CloseableQuantity, oPosition.PendingBuyQuantity, oPosition.PendingSellQuantity, oPosition.EntryPrice, oPosition.ExitPrice, oPosition.EntryDate, oPosition.ExitDate, oPosition.RealizedPL))
    End Sub

    Private Sub PositionHistoryAdded(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionHistoryAdded
        LogIt(String.Format("{0}, {1}: Position History Added (Account Name: {2}, Closeable Quantity: {3}, Closeable Quantity: {4}, Pending Buy Quantity: {5}, Pending Sell Quantity: {6}, Entry Price: {7}, Exit Price: {8}, Entry Date: {9}, Exit Date: {10}, Realized PL: {11}).", _
                           oPosition.Symbol, oPosition.Exchange, oPosition.AccountName, oPosition.AggregateQuantity, oPosition.CloseableQuantity, oPosition.PendingBuyQuantity, oPosition.PendingSellQuantity, oPosition.EntryPrice, oPosition.ExitPrice, oPosition.EntryDate, oPosition.ExitDate, oPosition.RealizedPL))
    End Sub

    Private Sub PositionHistoryRemoved(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionHistoryRemoved
        LogIt(String.Format("{0}, {1}: Position History Removed (Account Name: {2}, Aggregate Quantity: {3}, Closeable Quantity: {4}, Pending Buy Quantity: {5}, Pending Sell Quantity: {6}, Entry Price: {7}, Exit Price: {8}, Entry Date: {9}, Exit Date: {10}, Realized PL: {11}).", _
                           oPosition.Symbol, oPosition.Exchange, oPosition.AccountName, oPosition.AggregateQuantity, oPosition.CloseableQuantity, oPosition.PendingBuyQuantity, oPosition.PendingSellQuantity, oPosition.EntryPrice, oPosition.ExitPrice, oPosition.EntryDate, oPosition.ExitDate, oPosition.RealizedPL))
    End Sub

    Private Sub PositionHistoryUpdated(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionHistoryUpdated
        LogIt(String.Format("{0}, {1}: Position History Updated (Account Name: {2}, Aggregate Quantity: {3}, Closeable Quantity: {4}, Pending Buy Quantity: {5}, Pending Sell Quantity: {6}, Entry Price: {7}, Exit Price: {8}, Entry Date: {9}, Exit Date: {10}, Realized PL: {11}).", _
                           oPosition.Symbol, oPosition.Exchange, oPosition.AccountName, oPosition.AggregateQuantity, oPosition.CloseableQuantity, oPosition.PendingBuyQuantity, oPosition.PendingSellQuantity, oPosition.EntryPrice, oPosition.ExitPrice, oPosition.EntryDate, oPosition.ExitDate, oPosition.RealizedPL))
    End Sub

	' Used to identify this particular event notification to the OrderTicket
	Private ReadOnly Property IPositionEventsNotify_Name() As String Implements IPositionEventsNotify.Name
		Get
			Return "CBrokerManager"
		End Get
	End Property

#End Region

#Region "IOTVBAScriptNotify Interface"
	''' <summary>
	''' Scans the changed script types. At the first SDK entry, the connected default client's trade
	''' plan manager rebuilds its SDK collections and the method returns, so several SDK entries
	''' cause a single rebuild. Other types are ignored. The client's own TradePlanManager is used
	''' here, not the per-connection manager held in mcolSDKBrokersData.
	''' </summary>
	Private Sub VBAScriptChanged(ByRef anType() As enumVBAScriptType, ByRef asProgID() As String) Implements IOTVBAScriptNotify.VBAScriptChanged
		For Each nType In anType
			Select Case nType
				Case enumVBAScriptType.SDK
					If moDefaultClient IsNot Nothing AndAlso moDefaultClient.Connected Then
						If moDefaultClient.TradePlanManager IsNot Nothing Then
							moDefaultClient.TradePlanManager.UpdateSDKCollections()
						End If
					End If
					Exit Sub
			End Select
		Next nType
	End Sub

	Private Sub VBAScriptChangedFinalCall() Implements IOTVBAScriptNotify.VBAScriptChangedFinalCall
	End Sub

	''' <summary>
	''' Only a deleted SDK script triggers a rebuild of the connected default client's SDK
	''' collections.
	''' </summary>
	Private Sub VBAScriptDeleted(ByVal nType As enumVBAScriptType, ByVal sProgId As String) Implements IOTVBAScriptNotify.VBAScriptDeleted
		If nType = enumVBAScriptType.SDK Then
			If moDefaultClient IsNot Nothing AndAlso moDefaultClient.Connected Then
				moDefaultClient.TradePlanManager.UpdateSDKCollections()
			End If
		End If
	End Sub

	Private ReadOnly Property IOTVBAScriptNotify_Name() As String Implements IOTVBAScriptNotify.VBAScriptNotifyName
		Get
			Return "CBrokerManager"
		End Get
	End Property

	''' <summary>
	''' Stores whatever ID the script notifier assigns; nothing here reads it.
	''' </summary>
	Public Property VBAScriptNotifyUniqueID As Integer Implements IOTVBAScriptNotify.VBAScriptNotifyUniqueID
		Get
			Return mnVBAScriptUniqueID
		End Get

		Set(nVBAScriptUniqueID As Integer)
			mnVBAScriptUniqueID = nVBAScriptUniqueID
		End Set
	End Property

	''' <summary>
	''' Asks the script notifier to treat this sink at the highest listed priority.
	''' </summary>
	Private ReadOnly Property IOTVBAScriptNotify_Priority() As enumNotifyPriority Implements IOTVBAScriptNotify.VBAScriptNotifyPriority
		Get
			Return enumNotifyPriority.enuHighest1
		End Get
	End Property

    ''' <summary>
    ''' Any project type triggers the rebuild, provided the default client is connected and has a
    ''' trade plan manager.
    ''' </summary>
    Public Sub DelegatesUpdated(nType As enuVBACompileProject) Implements IOTVBAScriptNotify.DelegatesUpdated
        If Not moDefaultClient Is Nothing Then
            If moDefaultClient.Connected Then
                If Not moDefaultClient.TradePlanManager Is Nothing Then moDefaultClient.TradePlanManager.UpdateSDKCollections()
            End If
        End If
    End Sub
#End Region

#Region "Elite Trader Methods"

    Public Sub CreateEliteTraderDeferred() Implements IBrokerManager.CreateEliteTraderDeferred
	End Sub

    Private Sub CreateEliteTraderDoIt(oState As Object)
    End Sub

	Private Sub WaitCreateEliteTrader()
	End Sub
	'bUIEvent is True if we are calling this from a UI event (forces a message display).
	'Updates the elite account information.  Returns True if there is at least one
	'account connected to the elite trader server.
	Private Function UpdateEliteConnection(ByVal bUIEvent As Boolean) As Boolean

		Dim oBroker As IBrokerClient

		WaitCreateEliteTrader()

		mlistEliteAccounts = New SortedList(Of String, Integer)

		If mbTradingIntoElite Then
			'User is not allowed to trade into elite unless they select a broker that is in the active call group for paper based brokers.
			oBroker = DefaultBroker
			If oBroker IsNot Nothing Then
				If Not oBroker.Connected Then
					If bUIEvent Then
						' The UI flag only chooses between a message box and a log line; the
						' result is False either way.
						MsgBox(TL("You cannot connect to the Elite Trader Server as the current selected broker '%1' is not connected.", oBroker.Name), MsgBoxStyle.Information, TL("Elite Trader"))
					Else
						Log(String.Format("Could not connect to the Elite Trader Server as the current selected broker '{0}' is not connected.", oBroker.Name))
					End If
					Return False
				End If
			End If

			Return mlistEliteAccounts.Count > 0
		End If

	End Function

	''' <summary>
	''' The mapping is written only when the broker is connected, has at least one account, and
	''' holds the local account. An old entry is removed first because Add on a SortedList throws on
	''' a duplicate key. Any exception, including one from a list not yet created, is logged and not
	''' rethrown.
	''' </summary>
	Friend Sub EnableEliteAccount(ByVal oBroker As IBrokerClient, ByVal sLocalAccount As String, ByVal nEliteAccountId As Integer, ByVal sEliteAccountName As String, ByVal bTradeView As Boolean)
        Try
            If oBroker Is Nothing Then Exit Sub

            If oBroker.Connected AndAlso oBroker.AccountCollection.NumAccounts > 0 Then
                If oBroker.AccountCollection.ContainsAccount(sLocalAccount) Then
                    If mlistEliteAccounts.ContainsKey(sLocalAccount) Then mlistEliteAccounts.Remove(sLocalAccount)

                    mlistEliteAccounts.Add(sLocalAccount, nEliteAccountId)
                    ' The utility is told to send this account's trades to elite, with the
                    ' trade-view flag passed through unchanged.
                    moOTUtility.SetSendTradesToElite(oBroker.Broker, sLocalAccount, sEliteAccountName, nEliteAccountId, True, bTradeView)
                End If
            End If
        Catch ex As Exception
            LogError(ex, Err.Number, Err.Description)
        End Try
    End Sub

    ''' <summary>
    ''' The current elite settings are read back by reference and written again with the enable flag
    ''' False, keeping name, ID and trade-view flag. The local elite account list is not changed,
    ''' and exceptions are logged and swallowed.
    ''' </summary>
    Friend Sub DisableEliteAccount(ByVal oBroker As IBrokerClient, ByVal sLocalAccount As String)
        Dim sEliteAccountName As String
        Dim nEliteAccountId As Integer
        Dim bTradeView As Boolean
        Try
            If oBroker Is Nothing Then Exit Sub

            If oBroker.Connected AndAlso oBroker.AccountCollection.NumAccounts > 0 Then
                If oBroker.AccountCollection.ContainsAccount(sLocalAccount) Then
                    If moOTUtility.GetSendTradesToElite(oBroker.Broker, sLocalAccount, sEliteAccountName, nEliteAccountId, bTradeView) Then
                        moOTUtility.SetSendTradesToElite(oBroker.Broker, sLocalAccount, sEliteAccountName, nEliteAccountId, False, bTradeView)
                    End If
                End If
            End If
        Catch ex As Exception
            LogError(ex, Err.Number, Err.Description)
        End Try
    End Sub

    Friend Function EliteSupportsOrder(ByVal sAccount As String, ByVal nOrderType As IOrder.enuOrderType, ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType, ByRef sReason As String) As Boolean Implements IBrokerManager.EliteSupportsOrder
        Return False
    End Function

    Public Function EnableTradeView(ByVal bEnable As Boolean, ByVal bFromUI As Boolean) As Boolean Implements IBrokerManager.EnableTradeView
        Return False
    End Function

    Friend ReadOnly Property TradeViewEnabled() As Boolean Implements IBrokerManager.TradeViewEnabled
        Get
            Return False
        End Get
    End Property

    Friend Sub ShowTradeViewUI(ByVal oParent As System.Windows.Forms.IWin32Window) Implements IBrokerManager.ShowTradeViewUI
    End Sub

    'Returns True if the given account trades into elite.
    Friend Function AccountTradedIntoElite(ByVal sAccount As String) As Boolean Implements IBrokerManager.AccountTradedIntoElite

        If moDefaultClient Is Nothing Then Return False

        If mlistEliteAccounts Is Nothing OrElse Not mlistEliteAccounts.ContainsKey(sAccount) Then Return False

        Return moOTUtility.CheckSendTradesToElite(moDefaultClient.Broker, sAccount)
    End Function

    ''' <summary>
    ''' Same gating as AccountTradedIntoElite, but asks the utility whether the account is a
    ''' trade-view account.
    ''' </summary>
    Private Function IsTradeViewAccount(ByVal sAccount As String) As Boolean

        If moDefaultClient Is Nothing Then Return False

        If mlistEliteAccounts Is Nothing OrElse Not mlistEliteAccounts.ContainsKey(sAccount) Then Return False

        Return moOTUtility.IsTradeViewAccount(moDefaultClient.Broker, sAccount)
    End Function

#End Region

#Region "Private Methods"
    'Used to set both the paper trading and other brokers as the default broker.
	' sAccountName is only referenced when connecting to GXTrader.
	' Returns True if successful. If not successful, sError is set and False is returned.
    Private Function SetDefaultBrokerInternal(ByVal sBroker As String, ByVal sUserID As String, ByVal sPassword As String, ByVal sAccountName As String, _
     ByVal sHost As String, ByVal nPort As Integer, ByVal nClientID As Integer, ByVal nTimeout As Integer,
     ByVal fMaxLeverage As Single, ByVal sForexSpotCode As String, ByVal sForexContributor As String, ByVal sPrimaryExchange As String, ByVal sDefaultCurrency As String, ByRef sError As String) As Boolean
		Dim oClient As IBrokerClient

		' The throttle is closed through the global manager while TradePlanManager still resolves
		' to the outgoing client's manager.
		If goBrokerManager.TradePlanManager IsNot Nothing Then goBrokerManager.TradePlanManager.CloseTradeThrottle(False)

		'Disconnect from the current broker.

		If moDefaultClient IsNot Nothing Then
			moDefaultClient.Disconnect()
			moDefaultClient = Nothing
		End If

		If IsBrokerModule(sBroker) Then
			'Make sure that they have signed an agreement that allows them to connect to the real world.
			If Not CheckLiveBrokerAgreement(sBroker) Then
				' This failure and the agreement failure below return False without writing
				' sError, so the caller keeps any earlier message.
				Return False
			End If

			moOTUtility.PerformDalrizaSubCheck()

			If Not goSecurity.AuthorizedBrokerage Then
				sError = TL("You are not authorized to use '%1'.  Please contact Dalriza for assistance.", sBroker)
				Return False
			End If

			'One more check to be safe.

			If moOTUtility.DoBrokerageAgreementCheck() = False Then 'Don't delete.
				Return False
			End If
		End If

		If mcolBrokers.ContainsClient(sBroker) Then
			'Select the broker and try to connect.

			oClient = mcolBrokers(sBroker)

			' The status line shows sAccountName, which SetDefaultBroker passes as the connection
			' name; paper-based clients show nothing.
			If Not oClient.PaperBased Then goProcess.ProcessMajor = TL("Connecting to '%1'.", sAccountName)
			' A client that is already connected is disconnected first, so Connect always starts
			' from a disconnected state.
			If oClient.Connected() Then oClient.Disconnect()

			' The client becomes the default before the attempt, so code reached during the
			' attempt that reads moDefaultClient already sees it. It is cleared again if the
			' attempt fails.
			moDefaultClient = oClient
			If ConnectToBroker(oClient, sUserID, sPassword, sAccountName, sHost, nPort, nClientID, nTimeout, fMaxLeverage, sForexSpotCode, sForexContributor, sPrimaryExchange, sDefaultCurrency, sError) Then
				' Pending quantities are resynced only after a successful connect.
				SynchOpenPositions() 'Synchronize the open positions with our broker.
				Return True

			Else
				'The connection failed, disconnect from the broker.

				moDefaultClient = Nothing
			End If
		Else
			' An unknown name sets sError, and the function returns its default value, False.
			sError = TL("Broker '%1' does not exist!", sBroker)
		End If
	End Function 'SetDefaultBrokerInternal

	' sAccountName only needed for GXTrader
    Private Function ConnectToBroker(ByVal oClient As IBrokerClient, ByVal sUserID As String, ByVal sPassword As String, ByVal sAccountName As String, _
     ByVal sHost As String, ByVal nPort As Integer, ByVal nClientID As Integer, ByVal nTimeout As Integer, ByVal fMaxLeverage As Single,
     ByVal sForexSpotCode As String, ByVal sForexContributor As String, ByVal sPrimaryExchange As String, ByVal sDefaultCurrency As String, ByRef sError As String) As Boolean

		Dim sConnectError As String
		Dim bReconnectFlag As Boolean
		Dim oSDKBrokerData As CSDKBrokerData
		' A call made while another connection attempt is still running leaves without
		' connecting and returns False.
		If mbConnecting Then Return False
		' mbConnecting is set only inside the Try, so a call rejected by the guard above never
		' clears the flag owned by the running attempt. The Finally clears it on every exit,
		' including failed connects and exceptions.
		Try
			If oClient Is Nothing Then Return False
			mbConnecting = True

			Log("Brokerage connection attempt to: {0}", oClient.Broker)
			' The connect error text and reconnect flag come back by reference; the two empty
			' strings fill fixed slots in the client's Connect signature.
			If Not oClient.Connect(sUserID, sPassword, sAccountName, sHost, nPort, nClientID, "", "", nTimeout, fMaxLeverage, sForexSpotCode, sForexContributor, sPrimaryExchange, sDefaultCurrency, bReconnectFlag, sConnectError) Then
				' sError gets a translated heading naming the connection, two line breaks, then
				' the client's reason. An empty reason leaves sError unchanged.
				If sConnectError IsNot Nothing AndAlso sConnectError.Length > 0 Then sError = TL("A connection to '%1' could not be established for the following reason:", sAccountName) & vbCrLf & vbCrLf & sConnectError
				Return False
			Else
				' SDK membership is tested by broker, but the data is stored by client Name. Each
				' named connection therefore gets its own entry, created on first connect.
				Dim bSDKBroker As Boolean = mcolSDKBrokers.Contains(oClient.Broker)
				If bSDKBroker Then
					If Not mcolSDKBrokersData.TryGetValue(oClient.Name, oSDKBrokerData) Then
						oSDKBrokerData = New CSDKBrokerData()
						mcolSDKBrokersData.Add(oClient.Name, oSDKBrokerData)
					End If

					' The previous manager for this connection is disposed before its replacement
					' is built, so only one manager at a time is tied to the client.
					TryCast(oSDKBrokerData.TradePlanManager, CTradePlanManager)?.Dispose()
					oSDKBrokerData.TradePlanManager = New CTradePlanManager(oClient, moDataManager, moAnalyzeManager, moOTUtility, moSWLiveTradeServer, moThreadSynch, moBrokerageDB, True)
				End If

				Log("Brokerage connection made to: {0}", oClient.Broker)

				Return True
			End If

		Finally
			mbConnecting = False
		End Try

	End Function 'ConnectToBroker

    ''' <summary>
    ''' Returns Nothing after Dispose. In game or lab mode the control client's manager is used.
    ''' Otherwise a connected default client supplies its SDK per-connection manager if one exists,
    ''' and its own manager if not. With no connected client, the default manager is returned only
    ''' when bUseDefault is False: the chart handlers pass False and get it, while the
    ''' TradePlanManager property passes True and gets Nothing.
    ''' </summary>
    Private Function CurrentTradePlanManager(ByVal bUseDefault As Boolean) As ITradePlanManager
        Dim oTradePlanMgr As ITradePlanManager 'The current trade plan manager.
		Dim oSDKBrokerData As CSDKBrokerData
		If mbDisposed Then Return Nothing

        Select Case moOTUtility.Mode
            Case enuMode.emGame : oTradePlanMgr = moGameControl.Client.TradePlanManager
            Case enuMode.emLAB : oTradePlanMgr = moLabControl.Client.TradePlanManager
            Case Else
                If moDefaultClient IsNot Nothing AndAlso moDefaultClient.Connected Then
					If mcolSDKBrokersData.TryGetValue(moDefaultClient.Name, oSDKBrokerData) Then
						oTradePlanMgr = oSDKBrokerData.TradePlanManager
					Else
						oTradePlanMgr = moDefaultClient.TradePlanManager
                    End If
				Else
                    'None of the objects existed for real world, set Trade Plan Manager to default.

                    If Not bUseDefault Then Return moDefaultTradePlanMgr
                End If
        End Select

        Return oTradePlanMgr
    End Function

    'Returns True if the given broker string is a supported broker module.
    Private Function IsBrokerModule(ByVal sBroker As String) As Boolean
        ' Case-insensitive match against four fixed broker names. Or evaluates every comparison,
        ' which has no side effects here.
        If StrComp(sBroker, "MB Trading", CompareMethod.Text) = 0 Or StrComp(sBroker, "Interactive Brokers", CompareMethod.Text) = 0 Or StrComp(sBroker, "TradeKing", CompareMethod.Text) = 0 Or StrComp(sBroker, "GXTrader", CompareMethod.Text) = 0 Then
            Return True
        Else
            Return False
        End If
	End Function 'IsBrokerModule

	Private Function CheckLiveBrokerAgreement(ByVal sBroker As String) As Boolean
		Return False
	End Function

	'Adds all available dynamic SDK brokers.
	Private Sub AddSDKBrokers()
		Dim sSDKBrokerPath As String
		Dim asBrokerFiles() As String
		Dim asClasses() As String
		Dim nClasses As Short
		Dim oBroker As IBrokerClient

		sSDKBrokerPath = AppPath() & "\SDK\Brokers"
		If Not IO.Directory.Exists(sSDKBrokerPath) Then Exit Sub

		asBrokerFiles = IO.Directory.GetFiles(sSDKBrokerPath, "*.dll")
		For Each sBrokerFile In asBrokerFiles
			Try
				If Not GetObjectsByInterfaceNET(sBrokerFile, GetType(IBrokerClient), asClasses, nClasses) Then Continue For
				If nClasses = 0 Then Continue For
				For Each sClass As String In asClasses
					' Activator.CreateInstanceFrom loads the type by file and name, with type-name
					' case ignored, and Unwrap yields the object, which is then used as an
					' IBrokerClient.
					oBroker = Activator.CreateInstanceFrom(sBrokerFile, sClass, True, BindingFlags.Default, Nothing, New Object() {moNotifyManager}, Nothing, Nothing).Unwrap()
					mcolBrokers.AddClient(oBroker.Broker, oBroker)
					' HashSet.Add returns False on a repeat name instead of throwing, so a
					' duplicate broker name leaves the set unchanged.
					mcolSDKBrokers.Add(oBroker.Broker)
				Next
			Catch ex As Exception
				LogException(ex)
			End Try
		Next sBrokerFile
	End Sub
#End Region

End Class
