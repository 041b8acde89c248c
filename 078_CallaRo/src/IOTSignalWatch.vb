' Declares the COM-visible contract a client uses to drive the host trading application: opening
' and closing profiles, looking up symbols, dates and fields, building and refreshing charts,
' registering notification sinks, and reading filter lists, strategies, graphs and broker state.
' Symbol-specific calls mostly name an instrument by symbol, country, exchange and enuSymbolType,
' and a timeframe by an enuPeriodicity plus a Short compression. Results with several values come
' back through ByRef parameters, often parallel arrays with a count that is either returned or
' written to a separate ByRef argument. As an interface it holds no state of its own, so any
' required call order is set by the implementation.
Imports System.Runtime.InteropServices

''Interface for the OwnerTraderApp object
<Guid("11A87294-810A-4598-A9F3-F19CA270E1BD")> _
Public Interface IOTSignalWatch

    ''' <summary>
    ''' The Guid attribute fixes the COM identity of this nested enum, so changing it breaks callers
    ''' built against the existing value.
    ''' </summary>
    <Guid("3690C57D-9B55-4027-9ABA-74DB31D87DAD")> _
    Enum enuCheckState
        ''' <summary>
        ''' The members number on from the explicit zero: enuUnchecked is 0, enuChecked 1 and
        ''' enuGreyed 2. This gives a three-state value like a tri-state checkbox, which
        ''' SetDataSettings and RunAutoMode take for each option.
        ''' </summary>
        enuUnchecked = 0
        enuChecked
        enuGreyed
    End Enum


    ''' <summary>
    ''' Periodicity and Compression have no setters here. The PeriodicityCompression sub below is
    ''' the only member of this interface that sets them, and it takes both together.
    ''' </summary>
    ReadOnly Property Periodicity() As enuPeriodicity
    ReadOnly Property Compression() As Short
    ''' <summary>
    ''' Unlike the two properties above, these four are read-write.
    ''' </summary>
    Property Mode() As enuMode
    Property FLVisible() As Boolean
    Property ChartDate() As Date
    Property ChartBars() As Short

    '''Not the preferred method to access data
    Sub PeriodicityCompression(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

    ''Profile stuff
    Property [IniFile](ByVal sFile As String, ByVal sSection As String, ByVal sItem As String) As String
    ''' <summary>
    ''' Returns a Boolean outcome. The three flags are independent Booleans, so any combination of
    ''' bypassing the queue, suppressing warnings and asking about auto-trade can be requested.
    ''' </summary>
    Function OpenProfile(ByVal sProfileName As String, ByVal bBypassQueue As Boolean, _
     ByVal bSuppressWarnings As Boolean, ByVal bAskAutoTrade As Boolean) As Boolean
    Sub CloseProfile()
    ''' <summary>
    ''' These four profile values are read-only, and this interface offers no member that sets them
    ''' directly.
    ''' </summary>
    ReadOnly Property ProfileName() As String
    ReadOnly Property GameProfileName() As String
    ReadOnly Property NewLabProfileName() As String
    ReadOnly Property ProfileDate() As Date
    ''Symbol functions
    Function SymbolExists(ByVal sSymbol As String) As Boolean
    ''' <summary>
    ''' Returns a Boolean outcome. SymbolExists above checks by symbol alone, without country,
    ''' exchange or type.
    ''' </summary>
    Function AddSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    ''' <summary>
    ''' Each of these three maps one Date to another and takes no symbol, so the calendar they apply
    ''' cannot differ per instrument through this signature.
    ''' </summary>
    Function MakeTradeDate(ByVal dDate As Date) As Date
    Function PrevTradeDate(ByVal dDate As Date) As Date
    Function NextTradeDate(ByVal dDate As Date) As Date

    ''Historical data
    Default ReadOnly Property [GetField](ByVal sSymbol As String, ByVal sField As String) As Object 'obsolete - use symbol object as much as possible
    ''' <summary>
    ''' Returns a String keyed by the enuField enum. The default GetField property above instead
    ''' returns an Object keyed by a field-name string, and because it is Default it can be read
    ''' from VB as obj(symbol, field).
    ''' </summary>
    Function GetRTField(ByVal sSymbol As String, ByVal nFieldID As enuField) As String
    ''' <summary>
    ''' Parameterized read-only property: the date depends on the symbol and on the
    ''' periodicity/compression pair, so each timeframe has its own value.
    ''' </summary>
    ReadOnly Property [LastDPDate](ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date

    ''Charting objects
    Sub SetupChart(ByVal sFont As String, ByVal fFontSize As Single, ByVal nChartType As enuChartType, ByVal nColorScheme As enuChartColorScheme, ByVal lWidth As Integer, ByVal lHeight As Integer)
    ''' <summary>
    ''' Unlike most chart members it names the symbol only, without country, exchange or type.
    ''' </summary>
    Sub AddSignalToChart(ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dSigDate As Date, ByVal nSignal As enuSignals)
    ''' <summary>
    ''' Takes the full six-part key of symbol, country, exchange, type, periodicity and compression.
    ''' The same key recurs in CurrentOrderDetails and in the graph functions below.
    ''' </summary>
    Function IsCharted(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean
    ''' <summary>
    ''' The two Booleans govern profile membership: whether the symbol must already be in the
    ''' profile, and whether to add it when it is not.
    ''' </summary>
    Sub ReplaceChart(ByVal sSymbol As String, ByVal bRequireInProfile As Boolean, ByVal bAddIfNotInProfile As Boolean)
    ''' <summary>
    ''' Besides its Boolean result, it writes six ByRef outputs: signal and entry dates, an advisor
    ''' number, the closest stop's name and level, and a chart template name.
    ''' </summary>
    Function CurrentOrderDetails(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef dSignalDate As Date, ByRef dEntryDate As Date, ByRef nAdvisor As Integer, ByRef sClosestStop As String, ByRef fClosestStopLevel As Single, ByRef sChartTemplate As String) As Boolean
    Sub CloseCharts() ' Run before closing profile method to allow for chart user properties to be saved properly.

    'Filter List 2008
    Sub EnableFLFilter(ByVal nNumProfiles As Integer, ByRef asProfiles() As String)
    ''' <summary>
    ''' Like EnableFLFilter, it passes the count separately from the ByRef array, so the signature
    ''' does not tie nNumProfiles to the array length.
    ''' </summary>
    Sub DisableFLFilter(ByVal nNumProfiles As Integer, ByRef asProfiles() As String)

    'DP Signal Watch - don't use unless you helped write it :-)
    Sub SetDataService(ByVal sServiceID As String, ByVal sUserName As String, ByVal sPassword As String, ByVal bEndOfDay As Boolean, ByVal bIntraday As Boolean, ByVal bRealtime As Boolean, ByVal nTab As Short)
    ''' <summary>
    ''' Both arguments are enuCheckState values, so each setting has a third, greyed state besides
    ''' checked and unchecked.
    ''' </summary>
    Sub SetDataSettings(ByVal nOnDemand As enuCheckState, ByVal nAllowIntraday As enuCheckState)
    ''' <summary>
    ''' Takes four separate enuCheckState switches. The profile count and array are passed
    ''' separately, as in the filter subs.
    ''' </summary>
    Sub RunAutoMode(ByVal nNumProfiles As Integer, ByRef asProfiles() As String, ByVal nCollectData As enuCheckState, ByVal nUpdatePortfolio As enuCheckState, ByVal nAnalyze As enuCheckState, ByVal nOptionAsNeeded As enuCheckState)

    'Watcher functions
    Sub MainWindowDetails(ByRef oWindow As IWindowInfo)
    ''' <summary>
    ''' The IWindowInfo argument is ByRef, so the callee may fill it or replace the object the
    ''' caller holds.
    ''' </summary>
    Sub MainChartDetails(ByRef oWindow As IWindowInfo)
    ''Shut down the application
    Sub CloseOT()

    ''' <summary>
    ''' These four status properties are read-only; Version is a Short and CommandCount an Integer.
    ''' </summary>
    ReadOnly Property AppPath() As String
    ReadOnly Property Version() As Short
    ReadOnly Property Initialized() As Boolean
    ReadOnly Property CommandCount() As Integer

    ''***These properties and methods added for 1.1 :)
    Sub SubscribeAnalyzeNotification(ByVal oNotifee As INSAnalyzeNotify, ByRef sHandle As String)
    ''' <summary>
    ''' Each Subscribe call in this group hands back a String through its ByRef sHandle, and the
    ''' matching UnSubscribe takes one String to identify the registration.
    ''' </summary>
    Sub UnSubscribeAnalyzeNotification(ByVal sHandle As String)
    Sub SubscribeOrderNotification(ByVal oNotifee As IOrderEventsNotify, ByRef sHandle As String)
    Sub UnSubscribeOrderNotification(ByVal sHandle As String)
    Sub SubscribeAlertNotification(ByVal oNotifee As IAlertNotify, ByRef sHandle As String)
    ''' <summary>
    ''' The parameter is named sName here and in the fulcrum pair, but it is the same single String
    ''' argument that the other UnSubscribe members call sHandle.
    ''' </summary>
    Sub UnSubscribeAlertNotification(ByVal sName As String)
    Sub SubscribeFulcrumNotification(ByVal oNotifee As IFulcrumNotify, ByRef sHandle As String)
    Sub UnSubscribeFulcrumNotification(ByVal sName As String)
    Sub SubscribePositionNotification(ByVal oNotifee As IPositionEventsNotify, ByRef sHandle As String)
    Sub UnSubscribePositionNotification(ByVal sHandle As String)
    Sub SubscribeBrokerNotification(ByVal oNotifee As IBrokerEventsNotify, ByRef sHandle As String)
    Sub UnSubscribeBrokerNotification(ByVal sHandle As String)

    'Eye data functions
    ''Data referencing in commands
    Function GetDataReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oNotify As IOTDataNotify) As IOTRTData

    ''Data referencing in commands with a notification for tick data
    Function GetDataReferenceEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oNotify As IOTDataNotify, ByVal oNotifyTicks As IOTDataNotifyTicks) As IOTRTData

    ''Removing data referencing for commands 
    Sub FreeDataReference(ByVal oData As IOTRTData, ByVal oNotify As IOTDataNotify)
    ''' <summary>
    ''' The Ex variant also takes the tick notifier that GetDataReferenceEx accepts, so a reference
    ''' obtained with tick notification has a matching release call.
    ''' </summary>
    Sub FreeDataReferenceEx(ByVal oData As IOTRTData, ByVal oNotify As IOTDataNotify, ByVal oNotifyTicks As IOTDataNotifyTicks)

    'Alert Plottables
    Function CreatePlottable(ByVal sProgID As String) As INSPlottable

    'Indicators
    Function IndicatorLib() As INSIndicatorLib

    'Stops

    Function GetAllStops(ByRef SasNames() As String, ByRef asProgIDs() As String) As Integer

    ''Processing control
    Sub CancelProcess()
    ''' <summary>
    ''' Lets a caller test whether the current process can be cancelled before calling CancelProcess
    ''' above.
    ''' </summary>
    Function ProcessIsCancellable() As Boolean
    ''' <summary>
    ''' RefreshChart targets one instrument by its four-part key, while RefreshCharts takes no
    ''' arguments.
    ''' </summary>
    Sub RefreshChart(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub RefreshCharts()

    'Symbol
    Function GetSymbol(ByVal sSymbol As String, ByVal sCountry As String) As LandeBex

    'Trading
    Function GetMarketDate(ByVal oTP As INSTradePeriodPC) As Date

    'Trendline Alerts
    Sub EnableTrendlineAlert(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal lAlertID As Integer, ByVal bEnable As Boolean, ByVal nAlertLine As Short)
    ''' <summary>
    ''' Both removal subs identify an alert or fulcrum by instrument plus an Integer ID. Only
    ''' RemoveTrendlineAlert also has a flag to remove the chart.
    ''' </summary>
    Sub RemoveTrendlineAlert(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal lAlertID As Integer, ByVal bRemoveChart As Boolean)
    Sub RemoveFulcrum(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal lFulcrumID As Integer)

    'PCs
    Function LoadedPCs(ByRef anPeriodicities() As enuPeriodicity, ByRef anCompressions() As Short) As Integer 'returns the number of loaded periodicities

    'U/C
    Sub SetEliteTraderConnection(ByVal bConnected As Boolean)
    Sub SetBroker(ByVal sBroker As String)

    '''2011 Changes ''''''''''''''''''''''''''''''''''''

    Property Strategy() As String 'THE filter list strategy name
    ''' <summary>
    ''' These are read-write Strings that, together with Strategy above, hold the filter-list
    ''' settings.
    ''' </summary>
    Property FLSort() As String
    Property FLList() As String
    Sub RefreshRowFL(ByVal sSymbol As String) '1.1.26 to be used when updating a signal on FL
    Sub NotificationsAlert(ByVal bEnable As Boolean)       'v 1.1.30 - allows users to stop being alerted that the application cannot connect to a server while using MB

    '''''plotting/new analyze methods for timeframes
    Function FLListExists(ByVal sList As String, ByVal bEnabledOnly As Boolean) As Boolean
    ''' <summary>
    ''' Returns the query String for a named list; FLListExists above can test the name first.
    ''' </summary>
    Function GetFLQuery(ByVal sList As String) As String
    'NEW analyze/plotting methods for timeframes
    Sub GetFLLists(ByVal bEnabledOnly As Boolean, ByRef lNumLists As Integer, ByRef asLists() As String)
    ''' <summary>
    ''' Watch the argument order: here the count nNumSymbols follows the array, whereas GetFLLists
    ''' above writes lNumLists before asLists.
    ''' </summary>
    Sub GetListSymbols(ByVal sList As String, ByVal bFilter As Boolean, ByRef atSymbols() As tSymbol, ByRef nNumSymbols As Integer)
    ''' <summary>
    ''' Fills two parallel sets of arrays, one for long and one for short, each holding symbols,
    ''' signals, pattern directions and strategy names. bUseSecondList is also ByRef, so it comes
    ''' back as an output.
    ''' </summary>
    Sub GetCurrentSignalsAndPatterns(ByRef atSymbolsLong() As tSymbol, ByRef anSignalsLong() As enuSignals, _
    ByRef anPatternsLong() As enuPatternDirection, ByRef asStrategiesLong() As String, ByRef atSymbolsShort() As tSymbol, _
    ByRef anSignalsShort() As enuSignals, ByRef anPatternsShort() As enuPatternDirection, ByRef asStrategiesShort() As String, _
    ByRef bUseSecondList As Boolean)
    ''' <summary>
    ''' Fills three parallel ByRef arrays. No count is returned, so the array bounds are the only
    ''' size information.
    ''' </summary>
    Sub GetAutoTradeSignals(ByVal bUsingMethod As Boolean, ByRef atSymbols() As tSymbol, ByRef anSignals() As enuSignals, ByRef asStrategies() As String)

    ''' <summary>
    ''' Fills five parallel ByRef arrays, with shares as Integer and percentage as Single. As with
    ''' GetAutoTradeSignals, there is no count argument.
    ''' </summary>
    Sub GetATMethodSignals(ByRef atSymbols() As tSymbol, ByRef anSignals() As enuSignals, ByRef anShares() As Integer, ByRef afPercentage() As Single, ByRef asStrategy() As String)
    ''' <summary>
    ''' Returns voting signals for one strategy, symbol and timeframe, naming the instrument by
    ''' symbol alone.
    ''' </summary>
    Function GetVotingSignals(ByVal sStrategy As String, ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSVotingSignals

    'PROFILES
    Function GetProfileTimeframes(ByVal sProfile As String, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Integer, ByRef abAnalysis() As Boolean) As Integer
    ''' <summary>
    ''' These two return String arrays directly. GetProfileTimeframes, by contrast, fills ByRef
    ''' arrays and returns a count, and its compressions are Integer rather than Short.
    ''' </summary>
    Function GetProfileEnabledStrategies(ByVal sProfile As String) As String()
    Function GetProfileLists(ByVal sProfile As String) As String()

    'Symbol
    Function InList(ByVal sListName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean   'MB Functionality 2 - checks to see if symbol is in a specific list

    'Profile Info
    Function GetSymbolInfo(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tSymbolInfo As TypeSymbolInfo) As Boolean

    'Manual Graphing
    Function AddGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oGraph As IOTGraph) As Boolean
    ''' <summary>
    ''' Add, change, delete and select share one signature: each takes an IOTGraph and returns a
    ''' Boolean. GetGraph instead looks a graph up by graph type and an Integer tag.
    ''' </summary>
    Function ChangeGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oGraph As IOTGraph) As Boolean
    Function DeleteGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oGraph As IOTGraph) As Boolean
    Function GetGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nGraphType As enuGraphType, ByVal nTag As Integer) As IOTGraph
    Function SelectGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oGraph As IOTGraph) As Boolean

    'V 1.1.30 RemoveAllSymbols and ImportMySymbols methods for switching between PPs - if ImportMySymbols is false, then it didn't find the mySymbols list
    Sub RemoveAllSymbols()
    Function ImportMySymbols(ByVal sProfile As String) As Boolean
    ''' <summary>
    ''' Returns a Boolean for importing one named list from a profile, alongside ImportMySymbols
    ''' above.
    ''' </summary>
    Function ImportList(ByVal sProfile As String, ByVal sListName As String) As Boolean
    Function SendEmail(ByVal nCustNum As Integer, ByVal sFrom As String, ByVal sFromName As String, ByVal sTo As String, ByVal sToName As String, ByVal sSubject As String, ByVal sBody As String, ByVal bHighPriority As Boolean) As Boolean

    'Added in V 1.1.32
    Function GetParameterList() As CSFData
    ''' <summary>
    ''' Takes the CSFData that GetParameterList returns, so parameters can be read, edited and
    ''' written back.
    ''' </summary>
    Sub SetParameters(ByVal oData As CSFData)
    ''' <summary>
    ''' SaveStrategy and GetPerformanceDetailReport name a strategy by String; the report comes back
    ''' as CSFData.
    ''' </summary>
    Sub SaveStrategy(ByVal sStrategy As String)
    Function GetPerformanceDetailReport(ByVal sStrategy As String) As CSFData
    Sub PerformDalrizaSubCheck() 'This forces a check for a new Sub key.

    Sub RefreshBrokerList()

    ''' <summary>
    ''' Builds a named table from a list for one timeframe. DeleteListSymbolsTable below drops it by
    ''' the same table name.
    ''' </summary>
    Sub CreateListSymbolsTable(ByVal sTableName As String, ByVal sListName As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    ''' <summary>
    ''' Pages are named by String. CreatePage reports success and DeletePage does not, while
    ''' AddChart and SaveChart address a chart by page, symbol and timeframe.
    ''' </summary>
    Function CreatePage(ByVal sPageName As String) As Boolean
    Sub DeletePage(ByVal sPageName As String)
    Function AddChart(ByVal sPageName As String, ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nChartWidth As Short, ByVal nChartHeight As Short, ByVal nNumBars As Integer) As Boolean
    Sub SaveChart(ByVal sPageName As String, ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sPath As String)

    ''' NEW ADDITIONS ON 02/20/2013 ''''''''''''''''''
    Function MainHandle() As Integer
    Sub DeleteListSymbolsTable(ByVal sTableName As String)
    ''' <summary>
    ''' Fills the ByRef order array for one account and returns an Integer count.
    ''' </summary>
    Function GetSimulationOrdersFromPortfolio(ByVal sAccountName As String, ByRef aoOrders() As CEquityOrder) As Integer
    ''' <summary>
    ''' Fills a TypeAnalyzeSettings structure ByRef for one timeframe and returns a Boolean.
    ''' </summary>
    Function GetAnalyzeSettings(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings) As Boolean
    Function ResetOpenPositions() As Boolean

    Shadows Function RefreshList(ByVal sListID As String) As Boolean

    ''' <summary>
    ''' nValue is an Integer, which is 32 bits in VB.NET.
    ''' </summary>
    Function SetFieldLong(ByVal sSymbol As String, ByVal sCountry As String, ByVal sField As String, ByVal nValue As Integer) As Boolean

    Function TimeZoneMgr() As INSTimeZoneMgr
    Sub BrokerDisconnected ()
    Sub BrokerReconnected ()
    Sub EliteConnectionUpdate(ByVal bConnected as boolean) 'v2.0.0 updated for new elite connection object
    Function DoBrokerageAgreementCheck() As Boolean
    ''' <summary>
    ''' SetMarketDateMode chooses between a fixed and a non-fixed market date, and SetMarketDate
    ''' supplies the date.
    ''' </summary>
    Sub SetMarketDateMode(ByVal bFixed As Boolean)
    Sub SetMarketDate(ByVal dMarketDate As Date)
    Sub SwitchSessionsView(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub GetWebINIFile(ByVal bRetry As Boolean)
    ''' <summary>
    ''' Returns a Boolean and writes five ByRef outputs: whether any key is new, a name, a customer
    ''' number, a Boolean flag and a password string.
    ''' </summary>
    Function GetMyCDKeys(ByVal sDalrizaID As String, ByVal sPassword As String, ByRef bAnyNewKey As Boolean, ByRef sName As String, ByRef lCustNum As Integer, ByRef bGXTrader As Boolean, ByRef sDalrizaPW As String) As Boolean
    ''' <summary>
    ''' Reports whether the key is new through ByRef bNewKey, separately from its Boolean result.
    ''' </summary>
    Function ProcessKey(ByVal sKey As String, ByRef bNewKey As Boolean) As Boolean

End Interface
