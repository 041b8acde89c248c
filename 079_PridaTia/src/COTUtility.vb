' Acts as a single go-between for a host component and the signal-watch object passed in at
' construction. Broker, order, position, order-notification, alert and fulcrum events that arrive
' here are relayed one-for-one to the sink of the same interface type, and most IOTUtility members
' pass their arguments to moSignalWatch and return its result. Only a few members keep state of
' their own: a cache of symbol objects and a cache of position codes, both keyed by symbol & "-" &
' country, plus a CEliteAccountManager holding settings per broker and account. The caches fill
' lazily in GetSymbolInfo and SetFLPositionValue, ResetOpenPositions clears the position codes,
' and Dispose drops both. With Option Strict Off, Object values read from the SortedLists and the
' results of CreatePlottable are converted implicitly at run time.
Option Strict Off
Option Explicit On

Imports CallaRo
Imports PelviLix
Imports NSEditor
Imports System.Runtime.InteropServices

Partial Public Class COTUtility
  Implements CallaRo.IOTUtility, IBrokerEventsNotify, IOrderEventsNotify, IPositionEventsNotify, IOrderNotificationEventsNotify, IAlertNotify, IFulcrumNotify


  ''' <summary>
  ''' Target of most forwarded calls. Dispose sets it to Nothing, and RelayEliteConnection is the
  ''' one member that checks for that, so Dispose must come after all other calls.
  ''' </summary>
  Private moSignalWatch As IOTSignalWatch
  ''' <summary>
  ''' Event sinks: each callback this class implements is handed unchanged to the sink of the
  ''' matching interface type.
  ''' </summary>
  Private moOTAlertNotify As IAlertNotify
  Private moOTFulcrumNotify As IFulcrumNotify
  Private moOTOrderNotify As IOrderEventsNotify
  ''' <summary>
  ''' Settings per broker and account name, read and written through its two-argument default
  ''' property as EliteAccount values. It is created here, not passed in.
  ''' </summary>
  Private moEliteAccountSettings As CEliteAccountManager
  Private moOTPositionNotify As IPositionEventsNotify
  Private moOTOrderNotificationNotify As IOrderNotificationEventsNotify
  Private moOTBrokerNotify As IBrokerEventsNotify

  Private moDataManager As IDataManager
  ''' <summary>
  ''' Symbol objects found by GetSymbolInfo, keyed like "ABC-US" for symbol "ABC" and country "US".
  ''' Only lookups that return an object are added.
  ''' </summary>
  Private mcolSymbolObjects As SortedList
  ''' <summary>
  ''' Last Pos code written for each symbol-country key by SetFLPositionValue (0, 1, 2, 6 or 7). It
  ''' lets repeated calls with the same state skip rewriting the code and refreshing the row.
  ''' </summary>
  Private mcolPositionFLValues As SortedList
  ''' <summary>
  ''' Customer number, fixed at construction and exposed through CustNum.
  ''' </summary>
  Private mnCustNum As Integer


  ''' <summary>
  ''' Stores the collaborators as given, with no checks for Nothing. A Nothing sink only raises
  ''' NullReferenceException when an event for it arrives.
  ''' </summary>
  Friend Sub New(ByVal oSignalWatch As IOTSignalWatch, ByVal oOTAlertNotify As IAlertNotify, ByVal oOTFulcrumNotify As IFulcrumNotify, ByVal oOTOrderNotify As IOrderEventsNotify, ByVal oOTPositionNotify As IPositionEventsNotify, ByVal oOTOrderNotificationNotify As IOrderNotificationEventsNotify, ByVal oOTBrokerNotify As IBrokerEventsNotify, ByVal oDataManager As IDataManager, ByVal nCustNum As Integer)

    moSignalWatch = oSignalWatch
    moOTAlertNotify = oOTAlertNotify
    moOTFulcrumNotify = oOTFulcrumNotify
    moOTOrderNotify = oOTOrderNotify
    moOTPositionNotify = oOTPositionNotify
    moOTOrderNotificationNotify = oOTOrderNotificationNotify

    moOTBrokerNotify = oOTBrokerNotify
    moDataManager = oDataManager

    mnCustNum = nCustNum


    'INITIALIZE SYMBOL OBJECT SORTED LIST
    mcolSymbolObjects = New SortedList(32)
    ' The capacity of 32 is only an initial size; a SortedList grows as keys are added.
    mcolPositionFLValues = New SortedList(32)

    moEliteAccountSettings = New CEliteAccountManager

  End Sub
  ''' <summary>
  ''' Drops references so the caches and collaborators can be collected. GC.SuppressFinalize tells
  ''' the runtime not to run a finalizer for this instance. Afterwards any member that dereferences
  ''' moSignalWatch or a cache meets Nothing.
  ''' </summary>
  Public Sub Dispose() Implements IDisposable.Dispose

    moSignalWatch = Nothing
    moOTAlertNotify = Nothing
    moOTOrderNotify = Nothing
    moOTOrderNotificationNotify = Nothing
    mcolSymbolObjects = Nothing
    mcolPositionFLValues = Nothing
    moDataManager = Nothing
    moEliteAccountSettings = Nothing
    GC.SuppressFinalize(Me)

  End Sub

  ''' <summary>
  ''' Broker and quote connection events are passed straight to the broker sink, and nothing is
  ''' recorded here.
  ''' </summary>
  Public Sub OnConnect(ByVal sBroker As String) Implements IBrokerEventsNotify.OnConnect
    moOTBrokerNotify.OnConnect(sBroker)
  End Sub
  Public Sub OnDisconnect(ByVal sBroker As String, ByVal bAutoReconnect As Boolean) Implements IBrokerEventsNotify.OnDisconnect
    moOTBrokerNotify.OnDisconnect(sBroker, bAutoReconnect)
  End Sub
  Public Sub OnLogon(ByVal sBroker As String, ByVal bSucceeded As Boolean) Implements IBrokerEventsNotify.OnLogon
    moOTBrokerNotify.OnLogon(sBroker, bSucceeded)
  End Sub
  Public Sub QuotesOnLogon(ByVal sBroker As String, ByVal bSucceeded As Boolean) Implements IBrokerEventsNotify.QuotesOnLogon
    moOTBrokerNotify.QuotesOnLogon(sBroker, bSucceeded)
  End Sub
  Public Sub QuotesOnConnect(ByVal sBroker As String) Implements IBrokerEventsNotify.QuotesOnConnect
    moOTBrokerNotify.QuotesOnConnect(sBroker)
  End Sub
  Public Sub QuotesOnDisconnect(ByVal sBroker As String) Implements IBrokerEventsNotify.QuotesOnDisconnect
    moOTBrokerNotify.QuotesOnDisconnect(sBroker)
  End Sub

  ''' <summary>
  ''' Every Name property of the six notify interfaces returns this same string, so each interface
  ''' reports one identity for this object.
  ''' </summary>
  Private ReadOnly Property myIBrokerName() As String Implements IBrokerEventsNotify.Name

    Get
      Return "COTUtility"
    End Get

  End Property

  Private ReadOnly Property myIOrderName() As String Implements IOrderEventsNotify.Name
    Get
      Return "COTUtility"
    End Get

  End Property

  ''' <summary>
  ''' Order events are relayed one-for-one to the order sink with the same IOrder object.
  ''' </summary>
  Private Sub myIOrderOrderAcknowledged(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderAcknowledged
    moOTOrderNotify.OrderAcknowledged(oOrder)
  End Sub
  ''' <summary>
  ''' OrderExecuting is accepted but not relayed, so the order sink never receives this event from
  ''' here.
  ''' </summary>
  Private Sub myIOrderOrderExecuting(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderExecuting

  End Sub

  Private Sub myIOrderOrderExecuted(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderExecuted
    moOTOrderNotify.OrderExecuted(oOrder)
  End Sub

  Private Sub myIOrderOrderReplacePlaced(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderReplacePlaced
    moOTOrderNotify.OrderReplacePlaced(oOrder)
  End Sub
  Private Sub myIOrderOrderReplaceRejected(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderReplaceRejected
    moOTOrderNotify.OrderReplaceRejected(oOrder)
  End Sub
  Private Sub myIOrderOrderRemoved(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderRemoved
    moOTOrderNotify.OrderRemoved(oOrder)
  End Sub
  Private Sub myIOrderOrderSubmitted(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderSubmitted
    moOTOrderNotify.OrderSubmitted(oOrder)
  End Sub
  Private Sub myIOrderOrderSubmissionError(ByVal oOrder As IOrder, ByVal sError As String) Implements IOrderEventsNotify.OrderSubmissionError
    moOTOrderNotify.OrderSubmissionError(oOrder, sError)
  End Sub

  Private Sub myIOrderOrderHistoryAdded(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderHistoryAdded
    moOTOrderNotify.OrderHistoryAdded(oOrder)
  End Sub
  Private Sub myIOrderOrderHistoryRemoved(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderHistoryRemoved
    moOTOrderNotify.OrderHistoryRemoved(oOrder)
  End Sub

  ''' <summary>
  ''' Position events, including PL-only updates and history changes, go straight to the position
  ''' sink. SetFLPositionValue is not called from these handlers.
  ''' </summary>
  Private Sub myIPositionPositionAdded(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionAdded
    moOTPositionNotify.PositionAdded(oPosition)
  End Sub
  Private Sub myIPositionPositionRemoved(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionRemoved
    moOTPositionNotify.PositionRemoved(oPosition)
  End Sub
  Private Sub myIPositionPositionUpdated(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionUpdated
    moOTPositionNotify.PositionUpdated(oPosition)
  End Sub
  Private Sub myIPositionPositionUpdatedPL(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionUpdatedPL
    moOTPositionNotify.PositionUpdatedPL(oPosition)
  End Sub
  Private Sub myIPositionPositionHistoryAdded(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionHistoryAdded
    moOTPositionNotify.PositionHistoryAdded(oPosition)
  End Sub
  Private Sub myIPositionPositionHistoryRemoved(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionHistoryRemoved
    moOTPositionNotify.PositionHistoryRemoved(oPosition)
  End Sub
  Private Sub myIPositionPositionHistoryUpdated(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionHistoryUpdated
    moOTPositionNotify.PositionHistoryUpdated(oPosition)
  End Sub

  Private ReadOnly Property myIPositionName() As String Implements IPositionEventsNotify.Name
    Get
      Return "COTUtility"
    End Get
  End Property

  Private ReadOnly Property myIOrderNotificationName() As String Implements IOrderNotificationEventsNotify.Name
    Get
      Return "COTUtility"
    End Get
  End Property

  ''' <summary>
  ''' Order-notification events go to their own sink, which is separate from the order sink used
  ''' above.
  ''' </summary>
  Private Sub moMgr_OrderNotificationSubmitted(ByVal oOrder As IOrder) Implements IOrderNotificationEventsNotify.OrderNotificationSubmitted
    moOTOrderNotificationNotify.OrderNotificationSubmitted(oOrder)
  End Sub

  Private Sub moMgr_OrderNotificationAcknowledged(ByVal oOrder As IOrder) Implements IOrderNotificationEventsNotify.OrderNotificationAcknowledged
    moOTOrderNotificationNotify.OrderNotificationAcknowledged(oOrder)
  End Sub

  Private Sub moMgr_OrderNotificationRemoved(ByVal oOrder As IOrder) Implements IOrderNotificationEventsNotify.OrderNotificationRemoved
    moOTOrderNotificationNotify.OrderNotificationRemoved(oOrder)
  End Sub

  Private Sub moMgr_OrderNotificationHistoryAdded(ByVal oOrder As IOrder) Implements IOrderNotificationEventsNotify.OrderNotificationHistoryAdded
    moOTOrderNotificationNotify.OrderNotificationHistoryAdded(oOrder)
  End Sub

  Private Sub moMgr_OrderNotificationHistoryDeleted(ByVal oOrder As IOrder) Implements IOrderNotificationEventsNotify.OrderNotificationHistoryDeleted
    moOTOrderNotificationNotify.OrderNotificationHistoryDeleted(oOrder)
  End Sub

  ''' <summary>
  ''' Fired alerts and fulcrums are relayed as they arrive, each to its own sink.
  ''' </summary>
  Private Sub myIAlertNotifyAlertFired(ByVal oAlert As IAlert) Implements IAlertNotify.AlertFired
    moOTAlertNotify.AlertFired(oAlert)
  End Sub
  Private ReadOnly Property myIAlertNotifyName() As String Implements IAlertNotify.Name
    Get
      Return "COTUtility"
    End Get
  End Property
  Private Sub myIFulcrumNotifyFulcrumFired(ByVal oFulcrum As CallaRo.IFulcrum) Implements IFulcrumNotify.FulcrumFired
    moOTFulcrumNotify.FulcrumFired(oFulcrum)
  End Sub
  Private ReadOnly Property myIFulcrumNotifyName() As String Implements IFulcrumNotify.Name
    Get
      Return "COTUtility"
    End Get
  End Property

  ''' <summary>
  ''' Both checks query CEliteAccountManager by broker and account name, and the rules they apply
  ''' live in that class.
  ''' </summary>
  Public Function CheckSendTradesToElite(ByVal sBroker As String, ByVal sAccountName As String) As Boolean
    Return (moEliteAccountSettings.CheckSendTrades(sBroker, sAccountName))
  End Function
  Public Function IsTradeViewAccount(ByVal sBroker As String, ByVal sAccountName As String) As Boolean
    Return (moEliteAccountSettings.IsTradeViewAccount(sBroker, sAccountName))
  End Function
  ''' <summary>
  ''' Reads the stored EliteAccount for the pair and unpacks it. The account name, ID and trade-view
  ''' flag go out through the ByRef parameters, and the send flag is the return value. The structure
  ''' created on the first line is replaced by the lookup result.
  ''' </summary>
  Public Function GetSendTradesToElite(ByVal sBroker As String, ByVal sAccountName As String, ByRef sEliteAccount As String, ByRef nEliteAccountID As Integer, ByRef bTradeView As Boolean) As Boolean Implements CallaRo.IOTUtility.GetSendTradesToElite

    Dim eEliteAccount As EliteAccount = New EliteAccount
    eEliteAccount = moEliteAccountSettings(sBroker, sAccountName)

    sEliteAccount = eEliteAccount.sEliteAccount
    nEliteAccountID = eEliteAccount.nAccountID
    bTradeView = eEliteAccount.bTradeView
    Return (eEliteAccount.bSendTrades)

  End Function
  ''' <summary>
  ''' Builds a fresh EliteAccount from all four values and stores it for the pair. Every field is
  ''' overwritten, so there is no partial update.
  ''' </summary>
  Public Sub SetSendTradesToElite(ByVal sBroker As String, ByVal sAccountName As String, ByVal sEliteAccount As String, ByVal nEliteAccountID As Integer, ByVal bSend As Boolean, ByVal bTradeView As Boolean) Implements CallaRo.IOTUtility.SetSendTradesToElite

    Dim eEliteAccount As EliteAccount = New EliteAccount
    eEliteAccount.bSendTrades = bSend
    eEliteAccount.sEliteAccount = sEliteAccount
    eEliteAccount.nAccountID = nEliteAccountID
    eEliteAccount.bTradeView = bTradeView
    moEliteAccountSettings(sBroker, sAccountName) = eEliteAccount

  End Sub
  ''' <summary>
  ''' Stops and indicators both come from CreatePlottable given a ProgID. With Option Strict Off the
  ''' returned object is converted to CStopBase at run time, and an object of another kind raises
  ''' InvalidCastException.
  ''' </summary>
  Private Function CreateStop(ByVal sProgID As String) As CallaRo.CStopBase Implements CallaRo.IOTUtility.CreateStop

    Dim oStop As CallaRo.CStopBase

    oStop = moSignalWatch.CreatePlottable(sProgID)
    Return oStop

  End Function
  ''' <summary>
  ''' Uses the same creation path as CreateStop, but converts the result to CIndicatorBase.
  ''' </summary>
  Private Function CreateIndicator(ByVal sProgID As String) As CallaRo.CIndicatorBase Implements CallaRo.IOTUtility.CreateIndicator

    Dim oIndicator As CallaRo.CIndicatorBase

    oIndicator = moSignalWatch.CreatePlottable(sProgID)
    Return oIndicator

  End Function
  ''' <summary>
  ''' Returns a SortedList keyed by display name with the ProgID as value, so entries come back
  ''' ordered by name. Only the stops type is filled. Any other type leaves nMax at 0, so the loop
  ''' does not run and an empty list is returned.
  ''' </summary>
  Private Function myIOTUtilityGetSDKCollection(ByVal nType As CallaRo.IOTUtility.enuSDKCollectionType) As SortedList Implements CallaRo.IOTUtility.GetSDKCollection

    Dim asProgIDs() As String
    Dim asNames() As String
    Dim colSDKs As New SortedList
    Dim asProgIDsTemp() As String
    Dim asNamesTemp() As String
    Dim nMax As Integer
    Dim nCount As Integer


    Select Case nType

      Case CallaRo.IOTUtility.enuSDKCollectionType.enuStops
        ' GetAllStops fills both arrays ByRef and returns how many entries to read. Index i of one
        ' array is paired with index i of the other.
        nMax = moSignalWatch.GetAllStops(asProgIDs, asNames)

      Case Else

    End Select

    asNamesTemp = asNames
    asProgIDsTemp = asProgIDs
    ' SortedList.Add throws ArgumentException on a duplicate key, so two stops sharing a display
    ' name would abort the whole call.
    For nCount = 0 To nMax - 1
      colSDKs.Add(asNamesTemp(nCount), asProgIDsTemp(nCount))
    Next nCount

    Return colSDKs

  End Function
  Private Function myIOTUtilityIndicatorLib() As CallaRo.CIndicatorLibBase Implements CallaRo.IOTUtility.IndicatorLib
    Return moSignalWatch.IndicatorLib
  End Function

  Public Sub RefreshChart(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) Implements CallaRo.IOTUtility.RefreshChart
    moSignalWatch.RefreshChart(sSymbol, sCountry, sExchange, nSymbolType)
  End Sub

  Public Sub RefreshCharts() Implements CallaRo.IOTUtility.RefreshCharts
    moSignalWatch.RefreshCharts()
  End Sub

  Private Function myIOTUtilityGetDataReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As CallaRo.enuSymbolType, ByVal oDataNotify As CallaRo.IOTDataNotify) As CallaRo.IOTRTData Implements CallaRo.IOTUtility.GetDataReference

    Return moSignalWatch.GetDataReference(sSymbol, sCountry, sExchange, nSymbolType, oDataNotify)

  End Function
  Private Sub myIOTUtilityFreeDataReference(ByVal oData As CallaRo.IOTRTData, ByVal oDataNotify As CallaRo.IOTDataNotify) Implements CallaRo.IOTUtility.FreeDataReference

    moSignalWatch.FreeDataReference(oData, oDataNotify)

  End Sub
  ''' <summary>
  ''' The handle comes back ByRef from moSignalWatch, and UnSubscribeAnalyzeNotification takes a
  ''' handle string of the same kind.
  ''' </summary>
  Private Sub myIOTUtilitySubscribeAnalyzeNotification(ByVal oNotify As INSAnalyzeNotify, ByRef sHandle As String) Implements CallaRo.IOTUtility.SubscribeAnalyzeNotification

    moSignalWatch.SubscribeAnalyzeNotification(oNotify, sHandle)

  End Sub
  Private Sub myIOTUtilityUnSubscribeAnalyzeNotification(ByVal sHandle As String) Implements CallaRo.IOTUtility.UnSubscribeAnalyzeNotification

    moSignalWatch.UnSubscribeAnalyzeNotification(sHandle)

  End Sub
  ''' <summary>
  ''' Checks the cache first, then asks moSignalWatch and caches only a result that is not Nothing,
  ''' so a symbol that is not found is looked up again on every call. Returns True exactly when
  ''' oSymbol ends up set. Cached entries are not refreshed here.
  ''' </summary>
  Private Function myIOTUtilityGetSymbolInfo(ByVal sSymbol As String, ByVal sCountry As String, ByRef oSymbol As LandeBex) As Boolean Implements CallaRo.IOTUtility.GetSymbolInfo

    Dim sKey As String

    ' The key format matches mcolPositionFLValues, for example "ABC-US".
    sKey = sSymbol & "-" & sCountry
    If mcolSymbolObjects.Contains(sKey) Then
      ' Option Strict Off lets the Object stored in the list be assigned to the LandeBex parameter
      ' without a cast.
      oSymbol = mcolSymbolObjects(sKey)
    Else
      oSymbol = moSignalWatch.GetSymbol(sSymbol, sCountry)
      If Not oSymbol Is Nothing Then
        mcolSymbolObjects.Add(sKey, oSymbol)
      End If
    End If
    Return Not (oSymbol Is Nothing)

  End Function
  ''' <summary>
  ''' The add, change, delete, get and select graph calls pass every argument through and return
  ''' moSignalWatch's result unchanged.
  ''' </summary>
  Private Function myIOTUtilityAddGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As CallaRo.enuSymbolType, ByVal nPeriodicity As CallaRo.enuPeriodicity, ByVal nCompression As Short, ByVal oGraph As CallaRo.IOTGraph) As Boolean Implements CallaRo.IOTUtility.AddGraph

    Return moSignalWatch.AddGraph(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, oGraph)

  End Function
  Private Function myIOTUtilityChangeGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As CallaRo.enuSymbolType, ByVal nPeriodicity As CallaRo.enuPeriodicity, ByVal nCompression As Short, ByVal oGraph As CallaRo.IOTGraph) As Boolean Implements CallaRo.IOTUtility.ChangeGraph

    Return moSignalWatch.ChangeGraph(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, oGraph)

  End Function
  Private Function myIOTUtilityDeleteGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As CallaRo.enuSymbolType, ByVal nPeriodicity As CallaRo.enuPeriodicity, ByVal nCompression As Short, ByVal oGraph As CallaRo.IOTGraph) As Boolean Implements CallaRo.IOTUtility.DeleteGraph

    Return moSignalWatch.DeleteGraph(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, oGraph)

  End Function

  Private Function myIOTUtilityGetGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As CallaRo.enuSymbolType, ByVal nPeriodicity As CallaRo.enuPeriodicity, ByVal nCompression As Short, ByVal nGraphType As CallaRo.enuGraphType, ByVal nTag As Integer) As CallaRo.IOTGraph Implements CallaRo.IOTUtility.GetGraph
    Return moSignalWatch.GetGraph(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, nGraphType, nTag)
  End Function

  Public Function SelectGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As CallaRo.enuSymbolType, ByVal nPeriodicity As CallaRo.enuPeriodicity, ByVal nCompression As Short, ByVal oGraph As CallaRo.IOTGraph) As Boolean Implements CallaRo.IOTUtility.SelectGraph
    Return moSignalWatch.SelectGraph(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, oGraph)
  End Function

  Private Function myIOTUtilityGetMarketDate(ByVal oTP As CallaRo.INSTradePeriodPC) As Date Implements CallaRo.IOTUtility.GetMarketDate
    Return moSignalWatch.GetMarketDate(oTP)
  End Function

  ''' <summary>
  ''' Reports the periodicity and compression currently set on moSignalWatch, which is the same pair
  ''' that PeriodicityCompression sets.
  ''' </summary>
  Public Sub GetCurrentPC(ByRef nPeriodicity As CallaRo.enuPeriodicity, ByRef nCompression As Short) Implements CallaRo.IOTUtility.GetCurrentPC
    nPeriodicity = moSignalWatch.Periodicity
    nCompression = moSignalWatch.Compression
  End Sub

  Private Sub myIOTUtilityGetCurrentSignalsAndPatterns(ByRef atSymbolsLong() As CallaRo.tSymbol, ByRef anSignalsLong() As enuSignals, ByRef anPatternsLong() As enuPatternDirection, ByRef asStrategiesLong() As String, ByRef atSymbolsShort() As CallaRo.tSymbol, ByRef anSignalsShort() As enuSignals, ByRef anPatternsShort() As enuPatternDirection, ByRef asStrategiesShort() As String, ByRef bUseSecondList As Boolean) Implements CallaRo.IOTUtility.GetCurrentSignalsAndPatterns
    moSignalWatch.GetCurrentSignalsAndPatterns(atSymbolsLong, anSignalsLong, anPatternsLong, asStrategiesLong, atSymbolsShort, anSignalsShort, anPatternsShort, asStrategiesShort, bUseSecondList)
  End Sub

  Private Sub myIOTUtilityEnableTrendlineAlert(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nAlertID As Integer, ByVal bEnable As Boolean, ByVal nAlertLine As Short) Implements CallaRo.IOTUtility.EnableTrendlineAlert
    moSignalWatch.EnableTrendlineAlert(sSymbol, sCountry, sExchange, nSymbolType, nAlertID, bEnable, nAlertLine)
  End Sub

  Private Sub myIOTUtilityRemoveTrendlineAlert(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nAlertID As Integer, ByVal bRemoveChart As Boolean) Implements CallaRo.IOTUtility.RemoveTrendlineAlert
    moSignalWatch.RemoveTrendlineAlert(sSymbol, sCountry, sExchange, nSymbolType, nAlertID, bRemoveChart)
  End Sub

  Private Sub myIOTUtilityRemoveFulcrum(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nFulcrumID As Integer) Implements CallaRo.IOTUtility.RemoveFulcrum
    moSignalWatch.RemoveFulcrum(sSymbol, sCountry, sExchange, nSymbolType, nFulcrumID)
  End Sub

  ''' <summary>
  ''' The caller's arrays are assigned only when the count is positive; with 0 or a negative count
  ''' they keep whatever they held. The Integer count is returned widened to Long.
  ''' </summary>
  Private Function myIOTUtilityLoadedPCs(ByRef anPeriodicities() As CallaRo.enuPeriodicity, ByRef anCompressions() As Short) As Long Implements CallaRo.IOTUtility.LoadedPCs

    Dim nCount As Integer
    Dim nPeriodicities() As CallaRo.enuPeriodicity
    Dim nCompressions() As Short

    nCount = moSignalWatch.LoadedPCs(nPeriodicities, nCompressions)
    If nCount > 0 Then
      anPeriodicities = nPeriodicities
      anCompressions = nCompressions
    End If
    Return (nCount)

  End Function
  Public Sub SetBroker(ByVal sBroker As String) Implements CallaRo.IOTUtility.SetBroker
    moSignalWatch.SetBroker(sBroker)
  End Sub

  Private Sub myIOTUtilitySetEliteTraderConnection(ByVal bConnected As Boolean) Implements CallaRo.IOTUtility.SetEliteTraderConnection
    moSignalWatch.SetEliteTraderConnection(bConnected)
  End Sub

  ''' <summary>
  ''' True in either simulation mode. Or evaluates both comparisons, so Mode is read twice.
  ''' </summary>
  Private Function myIOTUtilitySimMode() As Boolean Implements CallaRo.IOTUtility.SimMode
    Return moSignalWatch.Mode = enuMode.enuLiveSimulation Or moSignalWatch.Mode = enuMode.enuSimulation
  End Function

  Private Sub myIOTUtilityRefreshRowFL(ByVal sSymbol As String) Implements CallaRo.IOTUtility.RefreshRowFL
    moSignalWatch.RefreshRowFL(sSymbol)
  End Sub

  ''' <summary>
  ''' Unpacks the symbol object into symbol, country, exchange and type for AddSymbol, so oSymbol
  ''' must not be Nothing.
  ''' </summary>
  Private Function myIOTUtilityEnsureSymbolInFL(ByVal oSymbol As LandeBex) As Boolean Implements CallaRo.IOTUtility.EnsureSymbolInFL
    Return moSignalWatch.AddSymbol(oSymbol.Symbol, oSymbol.Country, oSymbol.Exchange, oSymbol.SymbolType)
  End Function

  ''' <summary>
  ''' Does nothing when the symbol is already charted at this periodicity and compression. Otherwise
  ''' the pair is set first, because ReplaceChart receives only the symbol, and then the chart is
  ''' replaced with both flags False.
  ''' </summary>
  Private Sub myIOTUtilityReplaceChart(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bAddSymbolToFL As Boolean) Implements CallaRo.IOTUtility.ReplaceChart
    If moSignalWatch.IsCharted(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression) Then Return
    moSignalWatch.PeriodicityCompression(nPeriodicity, nCompression)
    moSignalWatch.ReplaceChart(sSymbol, False, False)
  End Sub

  Private Sub myIOTUtilityPeriodicityCompression(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements CallaRo.IOTUtility.PeriodicityCompression
    moSignalWatch.PeriodicityCompression(nPeriodicity, nCompression)
  End Sub

  Private Sub myIOTUtilityNotificationsAlert(ByVal bEnable As Boolean) Implements CallaRo.IOTUtility.NotificationsAlert
    moSignalWatch.NotificationsAlert(bEnable)
  End Sub

  Public Sub PerformDalrizaSubCheck() Implements CallaRo.IOTUtility.PerformDalrizaSubCheck
    moSignalWatch.PerformDalrizaSubCheck()
  End Sub

  Public Sub RefreshBrokerList() Implements CallaRo.IOTUtility.RefreshBrokerList
    moSignalWatch.RefreshBrokerList()
  End Sub

  Private Sub myIOTUtilityMainWindowDetails(ByRef oWindow As CallaRo.IWindowInfo) Implements CallaRo.IOTUtility.MainWindowDetails

    moSignalWatch.MainWindowDetails(oWindow)

  End Sub

  Private Function myIOTUtilityMainHandle() As Integer Implements CallaRo.IOTUtility.MainHandle
    Return moSignalWatch.MainHandle()
  End Function

  Private Sub myIOTUtilityMainChartDetails(ByRef oWindow As CallaRo.IWindowInfo) Implements CallaRo.IOTUtility.MainChartDetails

    moSignalWatch.MainChartDetails(oWindow)

  End Sub
  ''' <summary>
  ''' Clears the Pos cache, so the next SetFLPositionValue call for each symbol writes its code and
  ''' refreshes the row even if the code matches what was shown before. The result comes from
  ''' moSignalWatch.
  ''' </summary>
  Public Function ResetOpenPositions() As Boolean Implements CallaRo.IOTUtility.ResetOpenPositions

    If mcolPositionFLValues IsNot Nothing Then
      mcolPositionFLValues.Clear()
    End If
    Return moSignalWatch.ResetOpenPositions()

  End Function
  ''' <summary>
  ''' Derives a position code for the position's underlying symbol and writes PL values and the code
  ''' onto that symbol. The row is refreshed only when the code changes. Because the code is cached
  ''' per symbol-country key, repeated calls with the same state only rewrite PL($) and PL(%).
  ''' </summary>
  Public Sub SetFLPositionValue(ByVal oPosition As IPosition) Implements CallaRo.IOTUtility.SetFLPositionValue

    'Handles the setting of a position to a symbol in the FL.
    'sets what will be displayed and the color.

    Dim nPosVal As Integer
    Dim sKey As String
    Dim oSymbol As LandeBex
    Dim nLocalVal As Integer = 0
    Dim nOpenQuantity As Single

    ' In import mode nothing is written or cached.
    If Mode = enuMode.enuImport Then
      Return
    End If

    ' Despite its prefix this is a Single. A zero aggregate falls back to the closeable quantity,
    ' so such a position can still show as long or short.
    nOpenQuantity = oPosition.AggregateQuantity()
    If nOpenQuantity = 0 Then
      'This positions not metamerge merge set so we use closeable quantity.
      nOpenQuantity = oPosition.CloseableQuantity
    End If

    ' Select Case True takes the first case that holds. Pending orders with no entry price (0 or
    ' below) therefore win over the open quantity, and pending sell wins over pending buy.
    ' Example: PendingSellQuantity 100, EntryPrice 0 and open quantity 50 gives 7, not 1; with
    ' EntryPrice 10 the same position gives 1. And evaluates both sides of each test.
    Select Case True

      Case oPosition.PendingSellQuantity > 0 And oPosition.EntryPrice <= 0
        nLocalVal = 7
        'Pending sell (pending entry price so pending exit)
      Case oPosition.PendingBuyQuantity > 0 And oPosition.EntryPrice <= 0
        nLocalVal = 6
        'Pending buy (pending entry price so pending exit)
      Case nOpenQuantity > 0
        nLocalVal = 1
        'Long pos
      Case nOpenQuantity < 0
        nLocalVal = 2
        'ShorT POs
      Case Else
        nLocalVal = 0

    End Select
    ' The symbol object is fetched fresh from moSignalWatch, not from mcolSymbolObjects, and
    ' disposed in Finally. If none is found, the method leaves without touching the cache.
    oSymbol = moSignalWatch.GetSymbol(oPosition.UnderlyerSymbol, oPosition.UnderlyerCountry)
    If oSymbol Is Nothing Then
      Return
    End If

    Try

      ' A code of 0 zeroes both PL fields. Otherwise PL is rounded to 2 places, and
      ' CurrentPLPercent is multiplied by 100 before rounding, so 0.01234 becomes 1.23.
      If nLocalVal = 0 Then
        oSymbol.SetDouble("PL($)", 0)
        oSymbol.SetDouble("PL(%)", 0)
      Else
        oSymbol.SetDouble("PL($)", Math.Round(oPosition.CurrentPL, 2))
        oSymbol.SetDouble("PL(%)", Math.Round(oPosition.CurrentPLPercent * 100, 2))
      End If

      ' PL values are written on every call; from here on, work happens only when the code differs
      ' from the cached one. An early Return still runs Finally, so the symbol is disposed on
      ' every path after the fetch.
      sKey = oPosition.UnderlyerSymbol & "-" & oPosition.UnderlyerCountry
      If mcolPositionFLValues.Contains(sKey) Then
        nPosVal = mcolPositionFLValues(sKey)
        If nPosVal = nLocalVal Then
          Return
        End If
      End If

      ' Pos is written before the cache is updated. If SetLong throws, the cache keeps the old
      ' code and the next call tries again.
      oSymbol.SetLong("Pos", nLocalVal)

      ' Updates in place or adds, because SortedList.Add would throw on a key that already exists.
      If mcolPositionFLValues.Contains(sKey) Then
        mcolPositionFLValues(sKey) = nLocalVal
      Else
        mcolPositionFLValues.Add(sKey, nLocalVal)
      End If
      ' The row refresh is requested by symbol alone, without the country.
      myIOTUtilityRefreshRowFL(oSymbol.Symbol)

    Finally
      oSymbol.Dispose()
    End Try

  End Sub

  ''' <summary>
  ''' Charts are refreshed after either notification, reconnect or disconnect.
  ''' </summary>
  Public Sub RelayBrokerConnection(ByVal bConnection As Boolean) Implements CallaRo.IOTUtility.RelayBrokerConnection

    If bConnection = True Then
      moSignalWatch.BrokerReconnected()
    Else
      moSignalWatch.BrokerDisconnected()
    End If
    moSignalWatch.RefreshCharts()
  End Sub
  ''' <summary>
  ''' After Dispose this returns without doing anything, unlike the members that use moSignalWatch
  ''' unchecked.
  ''' </summary>
  Public Sub RelayEliteConnection(ByVal bConnection As Boolean) Implements CallaRo.IOTUtility.RelayEliteConnection
    If moSignalWatch Is Nothing Then Return
    moSignalWatch.EliteConnectionUpdate(bConnection)
  End Sub

  Public Function DoBrokerageAgreementCheck() As Boolean Implements CallaRo.IOTUtility.DoBrokerageAgreementCheck
    Return moSignalWatch.DoBrokerageAgreementCheck
  End Function

  Private Function myIOTUtilityCurrentOrderDetails(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As CallaRo.enuSymbolType, ByVal nPeriodicity As CallaRo.enuPeriodicity, ByVal nCompression As Short, ByRef dSignalDate As Date, ByRef dEntryDate As Date, ByRef nAdvisor As Integer, ByRef sClosestStop As String, ByRef fClosestStopLevel As Single, ByRef sChartTemplate As String) As Boolean Implements CallaRo.IOTUtility.CurrentOrderDetails
    Return moSignalWatch.CurrentOrderDetails(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, dSignalDate, dEntryDate, nAdvisor, sClosestStop, fClosestStopLevel, sChartTemplate)
  End Function

  Private Sub myIOTUtilitySwitchSessionsView(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As CallaRo.enuSymbolType) Implements CallaRo.IOTUtility.SwitchSessionsView
    moSignalWatch.SwitchSessionsView(sSymbol, sCountry, sExchange, nSymbolType)
  End Sub

  ''' <summary>
  ''' The order type and time-in-force helpers call the shared COrderUtils methods rather than
  ''' moSignalWatch, so they do not depend on it being set.
  ''' </summary>
  Private Function myIOTUtilityOrderTypeToString(ByVal nOrderType As IOrder.enuOrderType) As String Implements CallaRo.IOTUtility.OrderTypeToString
    Return COrderUtils.OrderTypeToString(nOrderType)
  End Function
  Private Function myIOTUtilityOrderTIFToString(ByVal nOrderTIF As IOrder.enuTimeInForce) As String Implements CallaRo.IOTUtility.OrderTIFToString
    Return COrderUtils.OrderTIFToString(nOrderTIF)
  End Function
  Private Function myIOTUtilityIsLimitOrder(ByVal nOrderType As IOrder.enuOrderType) As Boolean Implements CallaRo.IOTUtility.IsLimitOrder
    Return COrderUtils.IsLimitOrder(nOrderType)
  End Function
  Private Function myIOTUtilityIsStopOrder(ByVal nOrderType As IOrder.enuOrderType) As Boolean Implements CallaRo.IOTUtility.IsStopOrder
    Return COrderUtils.IsStopOrder(nOrderType)
  End Function

  ''' <summary>
  ''' Asks moSignalWatch to fill a window info ByRef. Returns 0 when none is supplied, otherwise
  ''' that window's Handle.
  ''' </summary>
  Private ReadOnly Property myIOTUtilityActiveChartHandle() As Integer Implements CallaRo.IOTUtility.ActiveChartHandle

    Get
      Dim oActiveChart As IWindowInfo

      moSignalWatch.MainChartDetails(oActiveChart)
      If oActiveChart Is Nothing Then
        Return 0
      Else
        Return oActiveChart.Handle
      End If

    End Get

  End Property

  ''' <summary>
  ''' Read from moSignalWatch on each access; SetFLPositionValue uses it to skip import mode.
  ''' </summary>
  Public ReadOnly Property Mode() As enuMode Implements CallaRo.IOTUtility.Mode
    Get
      Return moSignalWatch.Mode

    End Get

  End Property

  Public ReadOnly Property ProUser() As Boolean Implements CallaRo.IOTUtility.ProUser
    Get
      Return goSecurity.AuthorizedPRO()
    End Get
  End Property

  Public ReadOnly Property CustNum() As Integer Implements CallaRo.IOTUtility.CustNum

    Get
      Return mnCustNum
    End Get
  End Property
  ''' <summary>
  ''' In live simulation the new-lab profile name is returned instead of the regular profile name.
  ''' </summary>
  Private ReadOnly Property myIOTUtilityProfileName() As String Implements CallaRo.IOTUtility.ProfileName
    Get
      If moSignalWatch.Mode = enuMode.enuLiveSimulation Then
        Return moSignalWatch.NewLabProfileName()
      Else
        Return moSignalWatch.ProfileName()
      End If
    End Get

  End Property
  ''' <summary>
  ''' These key and credential calls are Friend and outside IOTUtility. They return moSignalWatch's
  ''' result along with its ByRef outputs.
  ''' </summary>
  Friend Function GetMyCDKeys(ByVal sDalrizaID As String, ByVal sPassword As String, ByRef bAnyNewKey As Boolean, ByRef sName As String, ByRef lCustNum As Integer, ByRef bGXTrader As Boolean, ByRef sDalrizaPW As String) As Boolean
    Return moSignalWatch.GetMyCDKeys(sDalrizaID, sPassword, bAnyNewKey, sName, lCustNum, bGXTrader, sDalrizaPW)
  End Function
  Friend Function ProcessKey(ByVal sKey As String, ByRef bNewKey As Boolean) As Boolean
    Return moSignalWatch.ProcessKey(sKey, bNewKey)
  End Function

  ''' <summary>
  ''' Value stored per broker and account by CEliteAccountManager. GetSendTradesToElite returns
  ''' bSendTrades and hands the other three fields back through its ByRef parameters.
  ''' </summary>
  Public Structure EliteAccount
    Public sEliteAccount As String
    Public nAccountID As Integer
    Public bSendTrades As Boolean
    Public bTradeView As Boolean
  End Structure

End Class
