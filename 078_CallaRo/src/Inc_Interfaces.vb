' Declares the GUID-tagged contracts between a charting and trading host and its data, scan,
' option and scripting services. Nothing here runs: it holds only member signatures and nested
' enums. Many outputs come back through ByRef parameters next to a Boolean, Date or collection
' result, so callers have to read both. Several interfaces address one instrument by the same key
' of symbol, country, exchange and symbol type, often extended by periodicity and compression.
' Paired members such as subscribe/unsubscribe, get/free data reference, Begin/End update and
' ToBinary/FromBinary have to be kept in step by implementations and callers.
Option Explicit On
Option Strict On

Imports Dalriza_DBAccess

''' <summary>
''' The fixed Guid attribute pins the identifier COM interop uses for this interface. Changing it,
''' or reordering members of an interface exposed that way, breaks clients bound to the old layout.
''' IOTUtility also inherits IDisposable and six notify interfaces, so an implementer must supply
''' all of their members too.
''' </summary>
<System.Runtime.InteropServices.Guid("996BA89C-2071-47E1-876D-BEEE6E611BB8")>
Public Interface IOTUtility
  Inherits System.IDisposable
  Inherits IBrokerEventsNotify
  Inherits IOrderEventsNotify
  Inherits IPositionEventsNotify
  Inherits IOrderNotificationEventsNotify
  Inherits IAlertNotify
  Inherits IFulcrumNotify


  ''' <summary>
  ''' All five properties are read-only, so mode, chart handle, user and profile state can only be
  ''' observed here; IOTWalkForward is where ChangeMode appears.
  ''' </summary>
  ReadOnly Property Mode() As enuMode
  ReadOnly Property ActiveChartHandle() As Integer
  ReadOnly Property ProUser() As Boolean
  ReadOnly Property CustNum() As Integer
  ReadOnly Property ProfileName() As String

  ''' <summary>
  ''' Because it is nested inside the interface, callers refer to it as
  ''' IOTUtility.enuSDKCollectionType.
  ''' </summary>
  <System.Runtime.InteropServices.Guid("942DEB6E-54A7-4E9A-A213-B9D2ED500A0A")>
  Enum enuSDKCollectionType
    ''' <summary>
    ''' Values start at 1, not 0, so a default-initialized variable of this type (0) matches no
    ''' member.
    ''' </summary>
    enuIndicators = 1
    enuStops = 2
    enuSystems = 3
    ''' <summary>
    ''' Every name from here to End Enum is an alias equal to enuStops, so TradePlanStop, Stops and
    ''' StopPriceSDKCollection all hold 2; only the values 1, 2 and 3 exist. Since several names
    ''' share 2, turning the value back into a name with ToString or Enum.GetName is not guaranteed
    ''' to give enuStops.
    ''' </summary>
    eStops = enuStops
    knStops = enuStops
    scOnNumericParameters = enuStops
    SDKCollectionStops = enuStops
    StopPriceSDKCollection = enuStops
    Stops = enuStops
    tlStopsShortName = enuStops
    TradePlanStop = enuStops
  End Enum

  Sub RelayBrokerConnection(ByVal bConnection As Boolean)

  Function ResetOpenPositions() As Boolean
  Sub SetFLPositionValue(ByVal oPosition As IPosition)

  ''' <summary>
  ''' oWindow is ByRef, so the implementation may replace the caller's IWindowInfo reference rather
  ''' than only filling it in; MainChartDetails below has the same shape.
  ''' </summary>
  Sub MainWindowDetails(ByRef oWindow As IWindowInfo)
  Function MainHandle() As Integer
  ''' <summary>
  ''' The result comes back two ways, the Boolean return and the ByRef oSymbol, which the
  ''' implementation can replace outright; callers need both.
  ''' </summary>
  Function GetSymbolInfo(ByVal sSymbol As String, ByVal sCountry As String, ByRef oSymbol As LandeBex) As Boolean
  ''' <summary>
  ''' Both parameters are ByRef outputs written into the caller's variables; compression is a Short,
  ''' so it cannot exceed 32767.
  ''' </summary>
  Sub GetCurrentPC(ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short)
  ''' <summary>
  ''' Nine ByRef parameters: a long set and a short set of four arrays each (symbols, signals,
  ''' pattern directions, strategy names), plus bUseSecondList, which can also come back changed.
  ''' Being ByRef, the arrays can be resized or replaced by the implementation.
  ''' </summary>
  Sub GetCurrentSignalsAndPatterns(ByRef atSymbolsLong() As tSymbol, ByRef anSignalsLong() As enuSignals, ByRef anPatternsLong() As enuPatternDirection, ByRef asStrategiesLong() As String, ByRef atSymbolsShort() As tSymbol, ByRef anSignalsShort() As enuSignals, ByRef anPatternsShort() As enuPatternDirection, ByRef asStrategiesShort() As String, ByRef bUseSecondList As Boolean)
  ''' <summary>
  ''' Returns the non-generic System.Collections.SortedList, so keys and values arrive as Object and
  ''' must be cast explicitly under Option Strict On.
  ''' </summary>
  Function GetSDKCollection(ByVal nType As enuSDKCollectionType) As SortedList


  Sub RefreshChart(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
  Sub RefreshCharts()

  ''' <summary>
  ''' Both factories take only a ProgID string and hand back the shared base class, so callers see
  ''' CStopBase or CIndicatorBase rather than a concrete type.
  ''' </summary>
  Function CreateStop(ByVal sProgID As String) As CStopBase
  Function CreateIndicator(ByVal sProgID As String) As CIndicatorBase
  Function IndicatorLib() As CIndicatorLibBase

  ''' <summary>
  ''' FreeDataReference expects the same oDataNotify object, so a caller should keep both the
  ''' returned IOTRTData and its notify object to release the reference later.
  ''' </summary>
  Function GetDataReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As IOTDataNotify) As IOTRTData
  Sub FreeDataReference(ByVal oData As IOTRTData, ByVal oDataNotify As IOTDataNotify)

  ''' <summary>
  ''' sHandle is ByRef, so the implementation hands a string back through it;
  ''' UnSubscribeAnalyzeNotification takes a string handle, which is what the caller keeps for that
  ''' later call.
  ''' </summary>
  Sub SubscribeAnalyzeNotification(ByVal oNotify As INSAnalyzeNotify, ByRef sHandle As String)
  Sub UnSubscribeAnalyzeNotification(ByVal sHandle As String)

  ''' <summary>
  ''' All five graph methods share the six-part key of symbol, country, exchange, symbol type,
  ''' periodicity and compression. Add, Change, Delete and Select pass an IOTGraph and report a
  ''' Boolean, while GetGraph instead looks one up by graph type and an integer tag.
  ''' </summary>
  Function AddGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oGraph As IOTGraph) As Boolean
  Function ChangeGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oGraph As IOTGraph) As Boolean
  Function DeleteGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oGraph As IOTGraph) As Boolean
  Function GetGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nGraphType As enuGraphType, ByVal nTag As Integer) As IOTGraph
  Function SelectGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oGraph As IOTGraph) As Boolean

  Function GetMarketDate(ByVal oTP As INSTradePeriodPC) As Date

  Sub EnableTrendlineAlert(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nAlertID As Integer, ByVal bEnable As Boolean, ByVal nAlertLine As Short)
  Sub RemoveTrendlineAlert(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nAlertID As Integer, ByVal bRemoveChart As Boolean)

  Sub RemoveFulcrum(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nFulcrumID As Integer)

  ''' <summary>
  ''' Both arrays are ByRef, so the implementation can size them; the result is a 64-bit Long, wider
  ''' than the Integer counts other members return.
  ''' </summary>
  Function LoadedPCs(ByRef anPeriodicities() As enuPeriodicity, ByRef anCompressions() As Short) As Long

  Sub SetBroker(ByVal sBroker As String)
  Function SimMode() As Boolean

  Sub RefreshRowFL(ByVal sSymbol As String)

  Function EnsureSymbolInFL(ByVal oSymbol As LandeBex) As Boolean
  ''' <summary>
  ''' Carries the full six-part key plus bAddSymbolToFL, whereas RefreshChart above takes no
  ''' periodicity or compression.
  ''' </summary>
  Sub ReplaceChart(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bAddSymbolToFL As Boolean)
  Sub PeriodicityCompression(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

  Sub MainChartDetails(ByRef oWindow As IWindowInfo)
  Sub NotificationsAlert(ByVal bEnable As Boolean)
  Sub PerformDalrizaSubCheck()
  Sub RefreshBrokerList()
  Sub RelayEliteConnection(ByVal bConnection As Boolean)
  Function DoBrokerageAgreementCheck() As Boolean
  ''' <summary>
  ''' Get and Set mirror each other: the getter returns account name, account ID and trade-view flag
  ''' through ByRef parameters keyed by broker and account name. The setter takes the same values by
  ''' value, plus bSend.
  ''' </summary>
  Function GetSendTradesToElite(ByVal sBroker As String, ByVal sAccountName As String, ByRef sETAccountName As String, ByRef nETAccountID As Integer, ByRef bTradeView As Boolean) As Boolean
  Sub SetSendTradesToElite(ByVal sBroker As String, ByVal sAccountName As String, ByVal sETAccountName As String, ByVal nETAccountID As Integer, ByVal bSend As Boolean, ByVal bTradeView As Boolean)

  ''' <summary>
  ''' Six ByRef outputs (signal date, entry date, advisor, closest stop name, closest stop level,
  ''' chart template) come back next to the Boolean result for the given series key.
  ''' </summary>
  Function CurrentOrderDetails(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef dSignalDate As Date, ByRef dEntryDate As Date, ByRef nAdvisor As Integer, ByRef sClosestStop As String, ByRef fClosestStopLevel As Single, ByRef sChartTemplate As String) As Boolean
  Sub SwitchSessionsView(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
  Sub SetEliteTraderConnection(ByVal bConnected As Boolean)

  ''' <summary>
  ''' These helpers take the enums nested in IOrder, so their mapping depends on IOrder.enuOrderType
  ''' and IOrder.enuTimeInForce keeping their values.
  ''' </summary>
  Function OrderTypeToString(ByVal nOrderType As IOrder.enuOrderType) As String
  Function OrderTIFToString(ByVal nOrderTIF As IOrder.enuTimeInForce) As String
  Function IsLimitOrder(ByVal nOrderType As IOrder.enuOrderType) As Boolean
  Function IsStopOrder(ByVal nOrderType As IOrder.enuOrderType) As Boolean

End Interface

<System.Runtime.InteropServices.Guid("B09B2476-351F-46FA-96B8-519FAA81BADB")>
Public Interface IOTVBAScriptNotify

  ''' <summary>
  ''' Name and priority are read-only, but the unique ID has a setter, so the code that holds the
  ''' notifier can assign its ID.
  ''' </summary>
  ReadOnly Property VBAScriptNotifyName() As String
  Property VBAScriptNotifyUniqueID() As Integer
  ReadOnly Property VBAScriptNotifyPriority() As enumNotifyPriority

  Sub VBAScriptDeleted(ByVal nType As enumVBAScriptType, ByVal sProgID As String)
  ''' <summary>
  ''' Both arrays are ByRef and arrive in one call, one holding script types and one holding
  ''' ProgIDs; VBAScriptChangedFinalCall is a separate member with no arguments.
  ''' </summary>
  Sub VBAScriptChanged(ByRef anType() As enumVBAScriptType, ByRef asProgID() As String)
  Sub VBAScriptChangedFinalCall()
  Sub DelegatesUpdated(ByVal nType As enuVBACompileProject)

End Interface

<System.Runtime.InteropServices.Guid("B18C5A54-91CF-4F74-9871-77C67B33BEE4")>
Public Interface IOTWalkForward

  ''' <summary>
  ''' The Sub returns nothing, so initialization and existence are reported only through these two
  ''' ByRef flags.
  ''' </summary>
  Sub OTStatus(ByRef bInitialized As Boolean, ByRef bExisting As Boolean)
  Sub CloseOT(ByVal nMethod As enumShutdownMethod)
  Function OTPath() As String

  Sub ProcessCommands()

  Sub ChangeMode(ByVal nMode As enuMode)

  Sub CloseProfile()
  Function OpenProfile(ByVal sProfileName As String, ByVal bAskAutoTrade As Boolean) As Boolean
  Sub CloseOpenProfileWindow()
  ReadOnly Property ProfileName() As String

  ''' <summary>
  ''' GetDPEx adds periodicity and compression to the four-part key that GetDP takes.
  ''' </summary>
  Function GetDP(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IOTDP
  Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP


  Sub CloseAllCharts()


  ''' <summary>
  ''' Fourteen positional Boolean flags, the last being bWaitForCompletion. With this many
  ''' same-typed arguments a swapped flag still compiles, so named arguments are the safer way to
  ''' call it. RunToDoDefault takes only the wait flag.
  ''' </summary>
  Sub RunToDo(ByVal bUpdateCOT As Boolean, ByVal bUpdatePortfolio As Boolean, ByVal bConfirmOrders As Boolean, ByVal bDownloadData As Boolean, ByVal bRunLists As Boolean, ByVal bRecalcAllOmniScanLists As Boolean, ByVal bAnalyze As Boolean, ByVal bForceALL As Boolean, ByVal bAnalyzeCurrentListOnly As Boolean, ByVal bTrain As Boolean, ByVal bIncludeGroupComponents As Boolean, ByVal bRunPortfolioSimulation As Boolean, ByVal bCalcATMColumns As Boolean, ByVal bWaitForCompletion As Boolean)
  Sub RunToDoDefault(ByVal bWaitForCompletion As Boolean)


  ReadOnly Property ProfileDBPath() As String

  ReadOnly Property FloatingBackTestPeriod() As Boolean
  ReadOnly Property LimitDataToFTBTPeriod() As Boolean


  ''' <summary>
  ''' Takes no parameters, unlike IOTUtility.FreeDataReference; the two belong to different
  ''' interfaces, so they do not overload each other.
  ''' </summary>
  Sub FreeDataReference()
  Sub ReOpenProfile()
  Function GetDPMgr() As IOTDPMgr
  ''' <summary>
  ''' Returns Object, so callers must convert the result explicitly under Option Strict On.
  ''' nCompression is an Integer here, while every other compression parameter in this file is a
  ''' Short.
  ''' </summary>
  Function GetFLField(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Integer, ByVal sField As String, ByVal bSymbols32 As Boolean) As Object
  Sub ReloadAllData()

  Sub SetModeReal()
  ''' <summary>
  ''' SetModeLab takes a market date and a starting balance, while SetModeReal takes none;
  ''' AdvanceBar reports a Date back.
  ''' </summary>
  Sub SetModeLab(ByVal dMarketdate As Date, ByVal dStartBal As Double)
  Function AdvanceBar() As Date

  Sub DumpTrades(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal sFile As String)
  Sub LogStrategySummaryPerformanceHeader(ByVal sPath As String, ByVal bAppend As Boolean)
  Sub LogStrategySummaryPerformance(ByVal sPath As String, ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nDirection As enuTradeTypes, ByVal sDescription As String)

  ''' <summary>
  ''' PublishStrategyStarted returns its errors through ByRef sErrors; PublishStrategyFinished takes
  ''' client errors in by value and returns server errors through ByRef sServerErrors.
  ''' </summary>
  Function PublishStrategyStarted(ByVal sStrategy As String, ByRef sErrors As String) As Boolean
  Function PublishStrategyFinished(ByVal sStrategy As String, ByVal sClientErrors As String, ByRef sServerErrors As String) As Boolean

End Interface

<System.Runtime.InteropServices.Guid("AA604A16-04E3-4B3B-AD5E-A4DF4E3DED65")>
Public Interface IOmniDataBatchDownload
  ReadOnly Property IsOmniDataCurrentFeed() As Boolean
  Sub Initialize(ByVal sDataPath As String, ByVal sUser As String, ByVal sPassWord As String, ByVal bMaintenance As Boolean)
  Sub InitializeSymbolType(ByVal nSymbolType As enuSymbolType, ByVal bAutomatic As Boolean)
  Sub CheckDataInstallStatus(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bUsingOmniDataFeed As Boolean)
  Sub Terminate()
  Sub Refresh(ByVal nSymbolType As enuSymbolType)
  Sub EditSettings(ByVal sIniPath As String)
  Function DownloadSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
  ''' <summary>
  ''' The symbol-type array comes with a separate nNumSymbolTypes count, and the two ByRef Boolean
  ''' arrays abSymbolsDBUpdated and abFieldsListUpdated carry results back next to the Boolean
  ''' return.
  ''' </summary>
  Function DownloadBatch(ByVal nWndParent As Integer, ByVal bSilent As Boolean, ByRef anSymbolType() As enuSymbolType, ByVal nNumSymbolTypes As Integer, ByVal bData As Boolean, ByVal sSubscriptionsToUpdate As String, ByVal bAnalyzeSymbolLists As Boolean, ByVal bSelectedScansOnly As Boolean, ByVal bMoveToLeftOfFL As Boolean, ByRef abSymbolsDBUpdated() As Boolean, ByRef abFieldsListUpdated() As Boolean) As Boolean
  ''' <summary>
  ''' The three delete variants share the four-part key: DeleteSymbolData takes no limit,
  ''' DeleteSymbolDataByDate a cutoff date, and DeleteSymbolDataByBars a bar count.
  ''' </summary>
  Function DeleteSymbolData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
  Function DeleteSymbolDataByDate(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dDeleteAfterDate As Date) As Boolean
  Function DeleteSymbolDataByBars(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nNumBarsToDelete As Integer) As Boolean
  Function QuotesLastUpdated(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Date
  Function SubscriptionsLastUpdated(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bData As Boolean) As Date
  ''' <summary>
  ''' There are two distinct Booleans here, the function result and the ByRef bOptionable; reading
  ''' one in place of the other gives the wrong answer.
  ''' </summary>
  Function IsOptionableSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef bOptionable As Boolean) As Boolean
  Sub WaitOpenObjectsFinished()
  Sub DownloadEarningsCalendar(ByVal bForce As Boolean, ByVal sSymbol As String)
  Function IsSetForPartialBatchDownload(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Boolean
  Function IsInstalled() As Boolean
  Sub SetFLSymbolsOnly()
End Interface

<System.Runtime.InteropServices.Guid("55CF2E80-D17A-49CD-9649-B3152A738FC8")>
Public Interface IOmniDataDownload
  ReadOnly Property Busy() As Boolean
  ''' <summary>
  ''' The timeout and both retry counts are Short values.
  ''' </summary>
  Sub Initialize(ByVal sUser As String, ByVal sPassword As String, ByVal nTimeOut As Short, ByVal nReTries As Short, ByVal nLoginRetries As Short)
  Function Connect() As Boolean
  Sub Disconnect()
  ''' <summary>
  ''' nNumRecs is a ByRef Short, so the record count it reports cannot exceed 32767. The seven data
  ''' arrays are ByRef and can be resized by the implementation.
  ''' </summary>
  Function DownloaHistory(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dStartDate As Date, ByVal dEndDate As Date, ByRef nNumRecs As Short, ByRef adArrDate() As Date, ByRef afArrOpen() As Single, ByRef afArrHigh() As Single, ByRef afArrLow() As Single, ByRef afArrClose() As Single, ByRef afArrVolume() As Single, ByRef afArrOpenInt() As Single) As Boolean
  ''' <summary>
  ''' adQuoteDate is the only array passed ByVal. The implementation can change its elements but
  ''' cannot replace the caller's array, unlike the ByRef arrays around it; nNumSymbols is a Short.
  ''' </summary>
  Function DownloadQuotes(ByVal nNumSymbols As Short, ByRef asSymbol() As String, ByRef asCountry() As String, ByRef asExchange() As String, ByRef anSymbolType() As enuSymbolType, ByVal adQuoteDate() As Date, ByRef abArrSuccess() As Boolean, ByRef afArrOpen() As Single, ByRef afArrHigh() As Single, ByRef afArrLow() As Single, ByRef afArrClose() As Single, ByRef afArrVolume() As Single, ByRef afArrOpenInt() As Single, ByRef afBid() As Single, ByRef afAsk() As Single) As Boolean
  Function DownloadQuote(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dQuoteDate As Date, ByRef fOpen As Single, ByRef fHigh As Single, ByRef fLow As Single, ByRef fClose As Single, ByRef fVolume As Single, ByRef fOpenInt As Single, ByRef fBid As Single, ByRef fAsk As Single) As Boolean
  ''' <summary>
  ''' Here nNumRecs is an Integer, unlike the Short count in DownloaHistory.
  ''' </summary>
  Function DownloadOptionableHistory(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType, ByVal dStartDate As Date, ByVal dEndDate As Date, ByRef nNumRecs As Integer, ByRef atHistory() As TypeOptionableHistoryRecord) As Boolean
  ''' <summary>
  ''' Returns the contracts as an IList, while market date, last update, call and put parameters,
  ''' underlying price and interest rate come back through ByRef parameters.
  ''' </summary>
  Function DownloadOptionChain(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef dMarketDate As Date, ByRef dLastUpdated As Date, ByRef tCallParams As TypeIVParamsDouble, ByRef tPutParams As TypeIVParamsDouble, ByRef fUnderlyingPrice As Single, ByRef fInterestRate As Single) As System.Collections.Generic.IList(Of IOptionContract)

  ReadOnly Property Connected() As Boolean
  ReadOnly Property VendorName() As String
  ReadOnly Property QuotesSeperate() As Boolean
  Function VendorSymbol(ByVal sOTSymbol As String, ByVal sOTExchange As String, ByVal nSymbolType As enuSymbolType) As String

End Interface

<System.Runtime.InteropServices.Guid("23F828DA-DF3A-4C53-AF6E-782FF935D4BD")>
Public Interface IOmniScans
  ReadOnly Property IsInitialized As Boolean
  Sub Initialize(ByVal sProfileDatabase As String, ByVal nSymbolType As enuSymbolType, ByVal bMaintenance As Boolean)
  ''' <summary>
  ''' The two list builders take an open DAO.Database, while GetPositionsAnalyzedSQL takes none; all
  ''' three return a String.
  ''' </summary>
  Function GetStaticListsAnalyzedSQL(ByVal dbProfile As DAO.Database) As String
  Function GetScanListsAnalyzedSQL(ByVal dbProfile As DAO.Database) As String
  Function GetPositionsAnalyzedSQL() As String
  ''' <summary>
  ''' Returns the filter as a String and reports through ByRef bStaticList and bListExists, two
  ''' flags separate from the return value.
  ''' </summary>
  Function GetListFilter(ByVal sListID As String, ByVal bAnalyzedOnly As Boolean, ByRef bStaticList As Boolean, ByRef bListExists As Boolean) As String

  ReadOnly Property ETFDataReady() As Boolean
  ''' <summary>
  ''' Both ETF lookups fill two ByRef arrays of IDs and names and return an Integer.
  ''' </summary>
  Function GetETFFamilies(ByRef anETFFamilyIDs() As Integer, ByRef asETFFamilyNames() As String) As Integer
  Function GetETFCategories(ByRef anETFCategoryIDs() As Integer, ByRef asETFCategoryNames() As String) As Integer

  ''' <summary>
  ''' Both take a date array with an explicit nNumRec count and return an array, of Single values or
  ''' of Dates, for the requested field.
  ''' </summary>
  Function GetFundamentalsSingle(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nFundamental As enuFundamentalHistoricalField, ByVal adDates() As Date, ByVal nNumRec As Integer) As Single()
  Function GetFundamentalsDate(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nFundamental As enuFundamentalHistoricalField, ByVal adDates() As Date, ByVal nNumRec As Integer) As Date()
  Function ListIdFromListName(ByVal sListName As String) As String
  Function GetOmniScansLists(ByVal bSelectedOnly As Boolean) As System.Collections.Generic.List(Of IOmniScansList)
  Sub RunScanDynamically(ByVal sScanId As String, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal bFullRun As Boolean, ByVal bCustomDates As Boolean, ByVal bCountsOnly As Boolean, ByRef dActualStartDate As Date)
  Function GetLastEdited(ByVal sListId As String) As Date
  ''' <summary>
  ''' These two declarations omit the ByVal keyword, which VB.NET treats as ByVal by default, so
  ''' they pass arguments like the rest.
  ''' </summary>
  Function GetZacksRanking(sSymbol As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType) As Single
  Function GetZacksIndustryRanking(sSymbol As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType) As Single

End Interface

<System.Runtime.InteropServices.Guid("8EB2F0DE-499C-4E35-9A03-E90956B21A6D")>
Public Interface IOmniScansList

  Property Name() As String
  Property Id() As String
  Property Script() As String
  Property IsAlwaysAnalyzed() As Boolean
  Property ListType() As enuListType

  <System.Runtime.InteropServices.Guid("986633CA-C4F9-45CB-B683-D6CE8EF2FB72")>
  Enum enuListType
    ''' <summary>
    ''' Implicit numbering gives enuSystemList 0 up to enuOmniVest 6. Every name after SnapShot
    ''' aliases one of those seven, so None, System, eAllLists and enuCriteriaRule all equal 0, and
    ''' SymbolList, ScannableList and Custom all equal 1.
    ''' </summary>
    enuSystemList
    enuCustomList
    enuIndustryGroupList
    enuStaticSymbolList
    enuCustomGroup
    enuPairTrader
    enuOmniVest
    ''' <summary>
    ''' The explicit 7 continues the implicit sequence. A member inserted above it would push
    ''' enuOmniVest to 7, so it would share a value with eRealTimeProfileList.
    ''' </summary>
    eRealTimeProfileList = 7
    lstResultsList = 8
    SnapShot = 9
    Custom = enuCustomList
    eAllLists = enuSystemList
    eFolderList = enuCustomList
    eGroupManagerList = enuCustomGroup
    eLinkedList = enuIndustryGroupList
    enuCriteriaRule = enuSystemList
    eStatic = enuStaticSymbolList
    eStaticOnlyList = enuStaticSymbolList
    eTemplateList = enuStaticSymbolList
    giCUSTOM_LIST = enuCustomList
    giINDUSTRY_GROUP = enuIndustryGroupList
    giOMNIVEST_LIST = enuOmniVest
    giSTATIC_LIST = enuStaticSymbolList
    giSYSTEM_LIST = enuSystemList
    GroupList = enuCustomGroup
    MySymbols = enuStaticSymbolList
    None = enuSystemList
    nsCustList = enuCustomList
    nsCustomGroup = enuCustomGroup
    nsIndustryGroup = enuIndustryGroupList
    nslSymbolList = enuSystemList
    nsOmniVest = enuOmniVest
    nsPairTrader = enuPairTrader
    nsStatList = enuStaticSymbolList
    nsSysList = enuSystemList
    ScannableList = enuCustomList
    SymbolList = enuCustomList
    System = enuSystemList
    Top = enuStaticSymbolList
  End Enum
End Interface

Public Interface IOption
  Inherits System.IComparable
  Function Clone() As IOption
  Sub CopyProperties(ByVal oSource As IOption)
  ''' <summary>
  ''' Whatever order an implementation writes fields in ToBinary, its FromBinary must read them in
  ''' that same order, since BinaryReader has no field names to match on.
  ''' </summary>
  Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
  Sub FromBinary(ByVal oReader As System.IO.BinaryReader)
  Property Symbol() As String
  Property OldSymbol() As String
  Property UnderlyingSymbol() As String
  ''' <summary>
  ''' Call, Type and Date are VB keywords, so these property names need square brackets in their
  ''' declarations.
  ''' </summary>
  Property [Call]() As Boolean
  Property StrikePrice() As Single
  Property ExpirationDate() As Date
  Property Unit() As Integer
  Property IsFromRealChain() As Boolean
  Property [Type]() As enuOptionType
  ReadOnly Property IsRegular() As Boolean
  ReadOnly Property IsWeekly() As Boolean
  ReadOnly Property IsIntraWeek() As Boolean
  ReadOnly Property IsQuarterly() As Boolean
End Interface

<System.Runtime.InteropServices.Guid("84E67309-5ABE-4D72-B398-F9BD2FB040B6")>
Public Interface IOptionContract

  Property Contract() As IOption
  ReadOnly Property Bid() As Single
  ReadOnly Property Ask() As Single
  ReadOnly Property Open() As Single
  ReadOnly Property High() As Single
  ReadOnly Property Low() As Single
  Property Last() As Single
  ReadOnly Property PrevClose() As Single
  ReadOnly Property Change() As Single
  ReadOnly Property ChangePct() As Single
  ReadOnly Property Volume() As Single
  ReadOnly Property PrevVolume() As Single
  ReadOnly Property OpenInterest() As Single
  ReadOnly Property IV() As Single
  ReadOnly Property Delta() As Single
  ReadOnly Property Theta() As Single
  ReadOnly Property Vega() As Single
  ReadOnly Property Gamma() As Single
  ReadOnly Property [Date]() As System.DateTime
  ''' <summary>
  ''' A Default property in VB.NET must take a parameter; this one makes contract(oDp) shorthand for
  ''' TheoreticalLast(oDp).
  ''' </summary>
  Default ReadOnly Property TheoreticalLast(ByVal oDp As CNSDPBase) As Single
  ''' <summary>
  ''' All the Hist accessors take a CNSDPBase plus a record index nRec.
  ''' </summary>
  ReadOnly Property HistClose(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
  ReadOnly Property HistOpen(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
  ReadOnly Property HistHigh(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
  ReadOnly Property HistLow(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
  ReadOnly Property HistIV(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
  ReadOnly Property HistInterest(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
  ReadOnly Property HistDelta(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
  ReadOnly Property HistGamma(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
  ReadOnly Property HistTheta(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single

End Interface

<System.Runtime.InteropServices.Guid("C60D7281-300E-4E97-853B-386DA5100C87")>
Public Interface IOptionFinderSettings

  Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
  Sub FromBinary(ByVal oReader As System.IO.BinaryReader)
  Function Clone() As IOptionFinderSettings
  ''' <summary>
  ''' CompareTo is declared directly with a typed parameter instead of coming from IComparable, so
  ''' framework sorts that look for IComparable do not pick it up.
  ''' </summary>
  Function CompareTo(ByVal oSettings As IOptionFinderSettings) As Integer
  Sub Load(ByVal sPath As String, ByVal sTableName As String)
  Sub Save(ByVal sPath As String, ByVal sTableName As String)
  Property TargetType() As enuOptionTargetType
  ''' <summary>
  ''' The price, time and loss targets are Strings while the bounds below are numeric, so arithmetic
  ''' on targets needs an explicit conversion under Option Strict On.
  ''' </summary>
  Property PointPrice() As String
  Property PointTime() As String
  Property PointLoss() As String
  Property RangePrice1() As String
  Property RangeTime1() As String
  Property RangePrice2() As String
  Property RangeTime2() As String
  Property RangeLoss1() As String
  Property RangeLoss2() As String
  Property DoubleRangePrice1() As String
  Property DoubleRangeTime1() As String
  Property DoubleRangePrice2() As String
  Property DoubleRangeTime2() As String
  Property DoubleRangePrice3() As String
  Property DoubleRangePrice4() As String
  Property ApplyFilters() As Boolean
  Property RunAllPlans() As Boolean
  Property RiskFixedLoss() As Boolean
  Property CurveLabelsPercent() As Boolean
  Property CurveLabelsPoints() As Boolean
  Property CurveLabelsTotalGain() As Boolean

  Property MarginMin() As Double
  Property MarginMax() As Double
  Property PriceMin() As Single
  Property PriceMax() As Single
  Property VolumeMin() As Single
  Property VolumeMax() As Single
  Property BidAskSpreadMin() As Single
  Property BidAskSpreadMax() As Single
  Property BidAskSpreadPercentMin() As Single
  Property BidAskSpreadPercentMax() As Single
  Property IVMin() As Single
  Property IVMax() As Single
  Property GainUnitMin() As Single
  Property GainUnitMax() As Single
  Property GainTotalValueMin() As Single
  Property GainTotalValueMax() As Single
  Property LossAmount() As Double
  Property AdjustedLossAmount1() As Double
  Property AdjustedLossAmount2() As Double
  Property IVMultiplier() As Single
  Property CalcMarginMax() As Double
  Property CalcRiskMax() As Double
  Property MaxPriceAtExpiration() As Single

  <System.Runtime.InteropServices.Guid("6D668A30-6BCA-4ECC-AC97-5F1F655F8284")>
  Enum enuOptionFinderDirection
    ''' <summary>
    ''' Values run from enuBullish 0 to enuNeutralBearish 4; Bullish is 0, Bearish 1, and both
    ''' Neutral and LongOrShort equal 2.
    ''' </summary>
    enuBullish
    enuBearish
    enuNeutral
    enuNeutralBullish
    enuNeutralBearish
    Bearish = enuBearish
    Bullish = enuBullish
    LongOrShort = enuNeutral
    Neutral = enuNeutral
  End Enum

  <System.Runtime.InteropServices.Guid("E59217BA-D890-4973-826D-C7FD495BECDC")>
  Enum enuOptionTargetType
    ''' <summary>
    ''' Values run from enuPoint 0 to enuExpiration 3; Point and PointPrice both equal 0, and this
    ''' PointPrice is separate from the String property of that name, reached as
    ''' enuOptionTargetType.PointPrice.
    ''' </summary>
    enuPoint
    enuRange
    enuDoubleRange
    enuExpiration
    DoubleRange = enuDoubleRange
    Expiration = enuExpiration
    Point = enuPoint
    PointPrice = enuPoint
    Range = enuRange
  End Enum

  <System.Runtime.InteropServices.Guid("C5DAE329-0091-494D-9A20-3BF0BD717E81")>
  Enum enuOptionLabelJustify
    enuLeft
    enuCenter
    enuRight
    Center = enuCenter
    Left = enuLeft
    Right = enuRight
    ''' <summary>
    ''' topleft aliases enuLeft, value 0.
    ''' </summary>
    topleft = enuLeft
  End Enum

  Property OptionFinderDirection() As enuOptionFinderDirection
  Property OptionLabelJustify() As enuOptionLabelJustify
  ''' <summary>
  ''' Dirty has no setter, so only the implementation can change it.
  ''' </summary>
  ReadOnly Property Dirty() As Boolean
End Interface

<System.Runtime.InteropServices.Guid("10AA4FDF-0AE9-4640-BCA4-79F70928C18B")>
Public Interface IOptionSearchDistance
  Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
  Sub FromBinary(ByVal oReader As System.IO.BinaryReader)
  Function CompareTo(ByVal oDistance As IOptionSearchDistance) As Integer
  Property Leg1() As Integer
  Property Leg2() As Integer
  Property MinStrikeDistance() As Integer
  Property MinExpirationDistance() As Integer
  Property MaxStrikeDistance() As Integer
  Property MaxExpirationDistance() As Integer
End Interface

<System.Runtime.InteropServices.Guid("6EAA0562-3DC5-48EB-BB7D-4B6D47EB021F")>
Public Interface IOptionSearchEquivalency
  Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
  Sub FromBinary(ByVal oReader As System.IO.BinaryReader)
  Function CompareTo(ByVal oEquivalency As IOptionSearchEquivalency) As Integer
  Property LegA1() As Integer
  Property LegA2() As Integer
  Property LegB1() As Integer
  Property LegB2() As Integer
  <System.Runtime.InteropServices.Guid("AB23B326-1707-4681-84F2-C14006D9604D")>
  Enum enuLegOperator
    ''' <summary>
    ''' With no explicit values, enuLess is 0 and enuGreater is 4 in declaration order; inserting a
    ''' member shifts every later value wherever these numbers are stored.
    ''' </summary>
    enuLess
    enuLessOrEqual
    enuEqual
    enuGreaterOrEqual
    enuGreater
  End Enum
  Property LegOperator() As enuLegOperator
End Interface

<System.Runtime.InteropServices.Guid("E33F455F-9892-45E5-BD19-950F4BDAAA74")>
Public Interface IOptionSearchSettings

  ' Gets the settings's dirty state when applicable.
  ReadOnly Property Dirty As Boolean

  Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
  Sub FromBinary(ByVal oReader As System.IO.BinaryReader)
  Function Clone As IOptionSearchSettings
  Function CompareTo(ByVal oSettings As IOptionSearchSettings) As Integer

  Property SearchOptionSpace As Boolean

  <System.Runtime.InteropServices.Guid("F890D89E-6F2A-4F95-8737-364A2FFCE92D")>
  Enum enuOptionSearchObjective
    ''' <summary>
    ''' Values run from enuMargin 0 to enuTotalValue 6; ExpectedProfit aliases enuGainDollar, value
    ''' 2.
    ''' </summary>
    enuMargin
    enuGainPercent
    enuGainDollar
    enuRiskDollar
    enuRiskPercent
    enuRewardRisk
    enuTotalValue
    ExpectedProfit = enuGainDollar
  End Enum
  Property SearchObjective As enuOptionSearchObjective

  Property Highest As Boolean
  Property AllowCrossATM As Boolean
  Property AllowExpiration As Boolean
  Property StrikeMinOffset As Integer
  Property StrikeMaxOffset As Integer
  Property ExpMinOffset As Integer
  Property ExpMaxOffset As Integer
  Property AllowWeeklyOptions() As Boolean

  ''' <summary>
  ''' ReadOnly stops the list reference from being replaced but not the returned List's contents
  ''' from changing; UpdateEquivalencies and UpdateDistances are the members that take a whole new
  ''' list.
  ''' </summary>
  ReadOnly Property Equivalencies As List(Of IOptionSearchEquivalency)
  Sub UpdateEquivalencies(ByVal listEquivalencies As List(Of IOptionSearchEquivalency))

  ReadOnly Property Distances As List(Of IOptionSearchDistance)
  Sub UpdateDistances(ByVal listDistances As List(Of IOptionSearchDistance))

End Interface

<System.Runtime.InteropServices.Guid("C15291E6-CE48-453D-9038-7D6C3780ECC9")>
Public Interface IOptionable
  Enum enuSortingField
    ''' <summary>
    ''' Default needs brackets as a keyword. Members run 0, 1, 2, and the explicit 3 and 4 match
    ''' where implicit numbering would have placed them.
    ''' </summary>
    [Default]
    InTheMoney
    Customized
    SortExpirationDateThenBy = 3
    SortStrikeThenBy = 4
  End Enum
  Enum enuMoneyOffset
    ''' <summary>
    ''' enuStrike is 0, enuATR 1, enuPoints 2 and cOffsetInPct 3; cOffsetInPctVal aliases 3 and
    ''' cOffsetInStrike aliases 0.
    ''' </summary>
    enuStrike
    enuATR
    enuPoints
    cOffsetInPct = 3
    cOffsetInPctVal = cOffsetInPct
    cOffsetInStrike = enuStrike
  End Enum
  Property SupportsOptions() As Boolean
  ''' <summary>
  ''' The default property is indexed by a Boolean, so optionable(True) and optionable(False) return
  ''' two separate chains, one per bCall value.
  ''' </summary>
  Default ReadOnly Property Chain(ByVal bCall As Boolean) As System.Collections.Generic.IList(Of IOptionContract)
  Property SortField() As enuSortingField
  Property LastUpdated() As Date
  Property MostRecentQuoteTime() As Date
  ReadOnly Property HasChain As Boolean
  ReadOnly Property HasWeeklyOptions() As Boolean
  ReadOnly Property HistoryStartDate() As Date
  Function VolumeSum(ByVal bCall As Boolean, ByVal adDates() As Date) As Single()
  Function OpenInterestSum(ByVal bCall As Boolean, ByVal adDates() As Date) As Single()
  ''' <summary>
  ''' Returns a Boolean, while interest rate and implied volatility come back through ByRef Singles.
  ''' </summary>
  Function GetOptionStats(ByVal dForDate As Date, ByVal bCall As Boolean, ByVal fStrikePrice As Single, ByVal dExpirationDate As Date, ByVal fStockPrice As Single, ByRef fInterestRate As Single, ByRef fImpliedVolatility As Single) As Boolean
  Function ImpliedVolatilityUnderlier(ByVal dOnDate As Date) As Single
  Function ImpliedVolatility(ByVal dOnDate As Date, ByVal bCall As Boolean, ByVal fStrikePrice As Single, ByVal dExpirationDate As Date, ByVal fStockPrice As Single) As Single
  Function OptionPrice(ByVal dOnDate As Date, ByVal bCall As Boolean, ByVal fStrikePrice As Single, ByVal dExpirationDate As Date, ByVal fStockPrice As Single) As Single
  Function OptionPriceEx(ByVal dOnDate As Date, ByVal bCall As Boolean, ByVal fStrikePrice As Single, ByVal dExpirationDate As Date, ByVal fStockPrice As Single) As Single
  ''' <summary>
  ''' Both lists are keyed by Date; SortedList keeps keys ascending and rejects duplicates, so each
  ''' date maps to exactly one IOption array.
  ''' </summary>
  Sub LoadHistChain(ByVal oCallList As System.Collections.Generic.SortedList(Of Date, IOption()), ByVal oPutList As System.Collections.Generic.SortedList(Of Date, IOption()))
  Sub Sort(ByVal fStockPrice As Single, ByVal oComparer As System.Collections.IComparer, ByVal bForceSort As Boolean)
  Sub SortHistorical()
  Sub ClearHistChain()
  Sub ClearTempCache(ByVal bForce As Boolean)
  Function GetIndexOf(ByVal fStrike As Single, ByVal dExpDate As Date, ByVal bCall As Boolean) As Integer
  Function GetOptionContract(ByVal sOptionSymbol As String) As IOptionContract
  Function GetHistOptionContract(ByVal sOptionSymbol As String) As IOptionContract
  Function BuildHistContractFromOptionSymbol(ByVal sOptionSymbol As String) As IOptionContract
  ''' <summary>
  ''' Twelve positional arguments, five of them Booleans (bITM, bCall, bUseWeeklyOptions,
  ''' bRightEdge, bForceModeledData); named arguments keep a swapped flag from compiling unnoticed.
  ''' </summary>
  Function GetContractsByInTheMoney(ByVal fAmount As Single, ByVal bITM As Boolean, ByVal nMoneyOffset As enuMoneyOffset, ByVal nOffsetToCurrentExpDate As Integer, ByVal nMonthIncrement As Integer, ByVal bCall As Boolean, ByVal fStockPrice As Single, ByVal dDate As Date, ByVal sUnderlyerSymbol As String, ByVal bUseWeeklyOptions As Boolean, ByVal bRightEdge As Boolean, ByVal bForceModeledData As Boolean) As IOptionContract
  ''' <summary>
  ''' Returns contracts grouped into one array per Date key, in ascending date order because the
  ''' result is a SortedList; the Hist variant has the same shape.
  ''' </summary>
  Function GetSortedChainGroupedByDate(ByVal bCall As Boolean, ByVal dCurrentDate As Date) As System.Collections.Generic.SortedList(Of Date, IOptionContract())
  Function GetSortedHistChainGroupedByDate(ByVal bCall As Boolean, ByVal dCurrentDate As Date) As System.Collections.Generic.SortedList(Of Date, IOptionContract())
  Function GetFairValue(ByVal oContract As IOptionContract, ByVal bLong As Boolean) As Double
  Function GetModeledDataRecord(ByVal dDate As Date, ByRef tModeledData As TypeOptionableHistoryRecord) As Boolean

End Interface

<System.Runtime.InteropServices.Guid("9CE7148E-8D85-40BB-AD68-97585EC7314E")>
Public Interface IOptionsDataManager
  ReadOnly Property Busy() As Boolean
  Function UpdateOptionsData(ByVal hWnd As Integer, ByVal bShowProgress As Boolean, ByVal bForce As Boolean) As Boolean
  Function LoadOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IOptionable
  Function UnloadOptionable(ByVal oOptionable As IOptionable) As Integer
  Function UpdateOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bChain As Boolean, ByVal bModeledData As Boolean, ByVal bForce As Boolean) As Boolean
  ''' <summary>
  ''' The partial update takes reference contracts plus four Integer offsets, strikes below and
  ''' above and months before and after, along with weekly and force flags.
  ''' </summary>
  Function UpdateOptionablePartial(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oRefContracts As List(Of IOption), ByVal nMinusStrikes As Integer, ByVal nPlusStrikes As Integer, ByVal nMinusMonths As Integer, ByVal nPlusMonths As Integer, ByVal bIncludeWeekly As Boolean, ByVal bForce As Boolean) As Boolean
  Function OptionableLastUpdated(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Date
  ''' <summary>
  ''' The callback delegate is nested in the interface and receives the concrete
  ''' CUpdateOptionableAsyncResult, while EndUpdateOptionable accepts the wider System.IAsyncResult.
  ''' </summary>
  Delegate Sub UpdateOptionableAsyncCallback(ByVal oResult As CUpdateOptionableAsyncResult)
  ''' <summary>
  ''' Follows the Begin/End pairing: the result returned here, which the callback also receives, is
  ''' what a caller passes to EndUpdateOptionable, and oState rides along with the call.
  ''' </summary>
  Function BeginUpdateOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bChain As Boolean, ByVal bModeledData As Boolean, ByVal oState As Object, ByVal oCallback As UpdateOptionableAsyncCallback) As CUpdateOptionableAsyncResult
  Sub EndUpdateOptionable(ByVal oResult As System.IAsyncResult)
  Sub Sort(ByVal sSymbol As String, ByVal fStock As Single, ByVal oComparer As System.Collections.IComparer, ByVal bForceSort As Boolean)
End Interface
