' Provides the built-in functions and properties that scripts call, resolving each one against an
' execution context held per thread. _PushObjects places a data frame (the symbol's data provider,
' a record range and a failure flag) on the calling thread's stack, alongside matching plot and
' signal pushes, and _PopObjects removes all three in the same order. Symbol properties read the
' innermost frame. GetOpen/GetHigh/GetLow/GetClose/GetVolume fetch another symbol's field, align
' it bar by bar to the current symbol's dates and cache the result. Position functions query the
' default broker's default account. _Initialize must run first because it creates the lock and
' both collections.
Imports CallaRo
Imports PelviLix
Imports System.Threading
Imports Editor

<CLSCompliant(False)> _
Public Module _modMain
 Friend Const PROJECT_NAME As String = "Language Constructs"
 Friend Const PROJECT_NAME_SHORT As String = "Language"
 Friend Const PROJECT_NAMESPACE As String = "VelsaNor"
 Friend Const PROJECT_ASSEMBLY_KEY As String = "C:\Dev\NSSignalsEngine\Bin\Dlls\Language.snk"

 ''' <summary>
 ''' Category passed to the CProperty attributes of DebugMsg and TickSize.
 ''' </summary>
 Private Const _CATEGORY As String = "OmniLanguage"
 ''' <summary>
 ''' Category passed to the CProperty attributes of the five one-argument price accessors.
 ''' </summary>
 Public Const _CATEGORYDATA As String = "Pricing Data"
 Private Const _NAMESPACE As String = ""

 ''' <summary>
 ''' Milliseconds to wait for moDataLock; if the lock is not granted in time, ReaderWriterLock
 ''' throws instead of continuing unlocked.
 ''' </summary>
 Private Const TIMEOUT As Integer = 10000
 ''' <summary>
 ''' One lock guards both the per-thread context stacks (mcolDP) and the price cache
 ''' (mcolDataArrays).
 ''' </summary>
 Private moDataLock As ReaderWriterLock
 Private moListener As TraceListener
 ''' <summary>
 ''' A cached field array younger than this is returned without asking the data provider; an older
 ''' one is reused only if the provider's LastUpdated has not changed.
 ''' </summary>
 Private DATA_CACHE_TIMEOUT As TimeSpan = TimeSpan.FromSeconds(5)

 Public Enum enumPlotSignalArea
  FullArea
  PriceArea
  VolArea
 End Enum

 ''' <summary>
 ''' One context frame. nStartRec and nEndRec form an inclusive record range, and bFailure is the
 ''' flag set through _SetVBAFailure.
 ''' </summary>
 Private Class CStackData
  Public oDP As CNSDPBase
  Public nStartRec As Integer
  Public nEndRec As Integer
  Public bFailure As Boolean
 End Class

 ''' <summary>
 ''' Keyed by ManagedThreadId, so each thread sees only its own context. Nested pushes on one thread
 ''' restore the outer frame when popped. Thread entries are only removed by _Terminate.
 ''' </summary>
 Private mcolDP As Dictionary(Of Integer, Stack(Of CStackData))

 ''' <summary>
 ''' Holds one DataArrays per date span, keyed by the first and last bar ticks of the trading
 ''' symbol. Lookups ignore case.
 ''' </summary>
 Private Class DataArraysPC
  Public Data As Dictionary(Of String, DataArrays)

  Public Sub New()
   Data = New Dictionary(Of String, DataArrays)(StringComparer.CurrentCultureIgnoreCase)
  End Sub
 End Class

 ''' <summary>
 ''' For each field it keeps the aligned array, the wall-clock time it was stored, and the
 ''' provider's LastUpdated value at that moment.
 ''' </summary>
 Private Class DataArrays
  Friend afClose() As Single
  Friend dCloseUpdated As DateTime
  Friend dCloseDPUpdated As DateTime
  Friend afHigh() As Single
  Friend dHighUpdated As DateTime
  Friend dHighDPUpdated As DateTime
  Friend afLow() As Single
  Friend dLowUpdated As DateTime
  Friend dLowDPUpdated As DateTime
  Friend afOpen() As Single
  Friend dOpenUpdated As DateTime
  Friend dOpenDPUpdated As DateTime
  Friend afVolume() As Single
  Friend dVolumeUpdated As DateTime
  Friend dVolumeDPUpdated As DateTime
  
  ''' <summary>
  ''' Fields other than the five price fields give Nothing, which GetData treats as a cache miss.
  ''' </summary>
  Friend Function GetDataArray(ByVal nField As enuField) As Single()
    Select Case nField
      Case enuField.Open : Return afOpen
      Case enuField.High : Return afHigh
      Case enuField.Low : Return afLow
      Case enuField.Close : Return afClose
      Case enuField.Volume : Return afVolume
    End Select
    Return Nothing
  End Function
  
  ''' <summary>
  ''' Return Nothing in a DateTime function yields DateTime.MinValue. A field never stored therefore
  ''' always counts as older than DATA_CACHE_TIMEOUT.
  ''' </summary>
  Friend Function GetDataArrayLastUpdated(ByVal nField As enuField) As DateTime
    Select Case nField
      Case enuField.Open : Return dOpenUpdated
      Case enuField.High : Return dHighUpdated
      Case enuField.Low : Return dLowUpdated
      Case enuField.Close : Return dCloseUpdated
      Case enuField.Volume : Return dVolumeUpdated
    End Select
    Return Nothing
  End Function
  
  ''' <summary>
  ''' Also DateTime.MinValue for a field never stored, so it only matches a provider LastUpdated
  ''' equal to that value.
  ''' </summary>
  Friend Function GetDataArrayDPLastUpdated(ByVal nField As enuField) As DateTime
    Select Case nField
      Case enuField.Open : Return dOpenDPUpdated
      Case enuField.High : Return dHighDPUpdated
      Case enuField.Low : Return dLowDPUpdated
      Case enuField.Close : Return dCloseDPUpdated
      Case enuField.Volume : Return dVolumeDPUpdated
    End Select
    Return Nothing
  End Function
  
  ''' <summary>
  ''' Stores the array reference itself, not a copy, and stamps the local wall-clock time used by
  ''' the freshness check.
  ''' </summary>
  Friend Sub SetDataArray(ByVal nField As enuField, ByRef afData() As Single, ByVal dDPUpdated As DateTime)
    Select Case nField
      Case enuField.Open
       afOpen = afData
       dOpenUpdated = Date.Now
       dOpenDPUpdated = dDPUpdated
      Case enuField.High
       afHigh = afData
       dHighUpdated = Date.Now
       dHighDPUpdated = dDPUpdated
      Case enuField.Low
       afLow = afData
       dLowUpdated = Date.Now
       dLowDPUpdated = dDPUpdated
      Case enuField.Close
       afClose = afData
       dCloseUpdated = Date.Now
       dCloseDPUpdated = dDPUpdated
      Case enuField.Volume
       afVolume = afData
       dVolumeUpdated = Date.Now
       dVolumeDPUpdated = dDPUpdated
    End Select
  End Sub

 End Class
 
 ''' <summary>
 ''' Recreates the lock and both collections and discards any earlier state. The stack dictionary
 ''' starts with a capacity of 1000 thread entries.
 ''' </summary>
 <CLSCompliant(False)> _
 Public Sub _Initialize(ByVal oListener As TraceListener)
  moDataLock = New ReaderWriterLock()
  mcolDP = New Dictionary(Of Integer, Stack(Of CStackData))(1000)
  moListener = oListener
  mcolDataArrays = New Dictionary(Of String, SortedList(Of String, DataArraysPC))(StringComparer.CurrentCultureIgnoreCase)
 End Sub

 ''' <summary>
 ''' Afterwards mcolDataArrays is Nothing, so the price accessors fail until _Initialize runs again.
 ''' </summary>
 Public Sub _Terminate()
  moListener = Nothing
  mcolDP.Clear()
  moSig = Nothing
  mcolDataArrays.Clear()
  mcolDataArrays = Nothing
 End Sub

 ''' <summary>
 ''' All _PushObjects overloads push the data, plot and signal contexts in this order. Each push
 ''' must be balanced by one _PopObjects on the same thread.
 ''' </summary>
 Public Sub _PushObjects(ByVal nScriptType As enumVBAScriptType, _
     ByVal oDP As CNSDPBase, ByVal oPlot As CSystemPlotBase, ByVal oSignals As CSignalsBase, _
     ByVal nSigType As enuSignals, ByVal nTradeEntryRec As Integer, ByVal nTradeExitRec As Integer, _
     ByVal fTradeEntryValue As Single, ByVal oPlotBase As CPlottableBase, _
     ByVal anLongScore() As Short, ByVal anShortScore() As Short)
  ' Covers the whole series. With NumRec = 0 the range is 0 to -1.
  PushStackData(oDP, 0, oDP.NumRec - 1, False)
  PushPlotObject(oPlot, oPlotBase)
  Signal.PushSignalObject(nScriptType, oSignals, nSigType, nTradeEntryRec, nTradeExitRec, fTradeEntryValue, anLongScore, anShortScore)
 End Sub

 Public Sub _PushObjects(ByVal nScriptType As enumVBAScriptType, _
     ByVal oDP As CNSDPBase, ByVal oPlot As CSystemPlotBase, ByVal otrnsList As CSignalsBase, _
     ByVal nSigType As enuSignals, ByVal nTradeEntryRec As Integer, ByVal nTradeExitRec As Integer, _
     ByVal fTradeEntryValue As Single, _
     ByVal anLongScore() As Short, ByVal anShortScore() As Short)
  PushStackData(oDP, 0, oDP.NumRec - 1, False)
  PushPlotObject(oPlot, Nothing)
  Signal.PushSignalObject(nScriptType, otrnsList, nSigType, nTradeEntryRec, nTradeExitRec, fTradeEntryValue, anLongScore, anShortScore)
 End Sub
 
 ''' <summary>
 ''' The only overload that takes a caller-chosen record range instead of 0 to NumRec-1.
 ''' </summary>
 Public Sub _PushObjects(ByVal nScriptType As enumVBAScriptType, _
     ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oPlot As CSystemPlotBase, ByVal otrnsList As CSignalsBase, _
     ByVal nSigType As enuSignals, ByVal nTradeEntryRec As Integer, ByVal nTradeExitRec As Integer, _
     ByVal fTradeEntryValue As Single, _
     ByVal anLongScore() As Short, ByVal anShortScore() As Short)
  PushStackData(oDP, nStartRec, nEndRec, False)
  PushPlotObject(oPlot, Nothing)
  Signal.PushSignalObject(nScriptType, otrnsList, nSigType, nTradeEntryRec, nTradeExitRec, fTradeEntryValue, anLongScore, anShortScore)
 End Sub
 
 Public Sub _PushObjects(ByVal nScriptType As enumVBAScriptType, ByVal oDP As CNSDPBase)
  PushStackData(oDP, 0, oDP.NumRec - 1, False)
  PushPlotObject(Nothing, Nothing)
  ' Pushes a signal context with no signal object, both trade records set to -1 and no score
  ' arrays.
  Signal.PushSignalObject(nScriptType, Nothing, 0, -1, -1, 0, Nothing, Nothing)
 End Sub

 ''' <summary>
 ''' Pops in the same order as the push. A thread with no stack entry raises KeyNotFoundException,
 ''' and an empty stack raises InvalidOperationException.
 ''' </summary>
 Public Sub _PopObjects()
  PopStackData()
  PopPlotObject()
  Signal.PopSignalObject()
 End Sub

 Public Sub _SetVBAFailure(ByVal bFailure As Boolean)
  ' Needs the writer lock because it changes the top frame. Only the calling thread's innermost
  ' frame is affected.
  moDataLock.AcquireWriterLock(TIMEOUT)
  Try
   mcolDP.Item(Thread.CurrentThread.ManagedThreadId).Peek.bFailure = bFailure
  Finally
   moDataLock.ReleaseWriterLock()
  End Try
 End Sub

 <CLSCompliant(False)> _
 Public Function _GetVBAFailure() As Boolean
  Return PeekStackData.bFailure
 End Function

 Friend Sub PushStackData(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal bFailureFlag As Boolean)
  Dim tData As New CStackData()
  tData.oDP = oDP
  tData.nStartRec = nStartRec
  tData.nEndRec = nEndRec
  tData.bFailure = bFailureFlag
  PushStackData(tData)
 End Sub

 ''' <summary>
 ''' Creates the thread's stack on its first push. The check and the add run under one writer lock,
 ''' so two threads cannot both add.
 ''' </summary>
 Private Sub PushStackData(ByVal oData As CStackData)
  moDataLock.AcquireWriterLock(TIMEOUT)
  Try
   If Not mcolDP.ContainsKey(Thread.CurrentThread.ManagedThreadId) Then mcolDP.Add(Thread.CurrentThread.ManagedThreadId, New Stack(Of CStackData))
   mcolDP.Item(Thread.CurrentThread.ManagedThreadId).Push(oData)
  Finally
   moDataLock.ReleaseWriterLock()
  End Try
 End Sub

 Private Function PopStackData() As CStackData
  moDataLock.AcquireWriterLock(TIMEOUT)
  Try
   Return mcolDP.Item(Thread.CurrentThread.ManagedThreadId).Pop
  Finally
   moDataLock.ReleaseWriterLock()
  End Try
 End Function

 ''' <summary>
 ''' Uses the reader lock so several threads can peek at once. Every context property below goes
 ''' through this method and reflects the innermost pushed frame.
 ''' </summary>
 Private Function PeekStackData() As CStackData
  moDataLock.AcquireReaderLock(TIMEOUT)
  Try
   Return mcolDP.Item(Thread.CurrentThread.ManagedThreadId).Peek
  Finally
   moDataLock.ReleaseReaderLock()
  End Try
 End Function

 <COTLanguageFunctions()> _
 <CProperty("DebugMsg", "", _CATEGORY, "Message", "", "", CProperty.enuLongsShorts.NotApplicable, "", CType(246, Enums.ExcludedUserType))> _
 Public Sub DebugMsg(ByVal sMessage As String)
  ' Queued with BeginInvoke on gfrmThreadSynch, so the script thread does not wait for the write.
  ' The message is dropped when no listener was given to _Initialize.
  If moListener IsNot Nothing Then gfrmThreadSynch.BeginInvoke(New modDelegates.DelegateThreadSynchSubString(AddressOf moListener.WriteLine), New Object() {sMessage})
 End Sub

 Public ReadOnly Property SymbolData() As CNSDPBase
  Get
   Return PeekStackData.oDP
  End Get
 End Property

 Public ReadOnly Property StartRec() As Integer
  Get
   Return PeekStackData.nStartRec
  End Get
 End Property

 Public ReadOnly Property EndRec() As Integer
  Get
   Return PeekStackData.nEndRec
  End Get
 End Property

 Public ReadOnly Property IndicatorLib() As CIndicatorLibBase
  Get
   ' Each access creates a new indicator library instance.
   Return New GartaRa.CIndicatorLib()
  End Get
 End Property

 <COTLanguageFunctions()> _
 Public ReadOnly Property Symbol() As String
  Get
   ' Like the other symbol properties, this reads the provider of the current thread's top frame.
   Return PeekStackData.oDP.Symbol
  End Get
 End Property

 <COTLanguageFunctions()> _
 Public ReadOnly Property Country() As String
  Get
   Return PeekStackData.oDP.Country
  End Get
 End Property

 <COTLanguageFunctions()> _
 Public ReadOnly Property Exchange() As String
  Get
   Return PeekStackData.oDP.Exchange
  End Get
 End Property

 <COTLanguageFunctions()> _
 Public ReadOnly Property SymbolType() As enuSymbolType
  Get
   Return PeekStackData.oDP.SymbolType
  End Get
 End Property

 <COTLanguageFunctions()> _
 Public ReadOnly Property Periodicity() As enuPeriodicity
  Get
   Return PeekStackData.oDP.Periodicity
  End Get
 End Property

 <COTLanguageFunctions()> _
 Public ReadOnly Property Compression() As Short
  Get
   Return PeekStackData.oDP.Compression
  End Get
 End Property

 <COTLanguageFunctions()> _
 <CProperty("TickSize", "", _CATEGORY, "", "", "", CProperty.enuLongsShorts.NotApplicable, "", Enums.ExcludedUserType.Global)> _
 Public ReadOnly Property TickSize() As Single
  Get
   Return PeekStackData.oDP.TickSize
  End Get
 End Property

 <COTLanguageFunctions()> _
 Public Function InList(ByVal sList As String, ByVal sSymbol As String) As Single()
  Return InList(sList, sSymbol, "", "")
 End Function

 <COTLanguageFunctions()> _
 Public Function InList(ByVal sList As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String) As Single()
  Dim oDP As CNSDPBase = PeekStackData.oDP
  Dim afData(oDP.NumRec - 1) As Single
  If CType(oDP, COTDPBase).GetDPMgr.InList(sList, sSymbol, sCountry, sExchange, CType(-1, enuSymbolType)) Then
   For lIndex As Integer = 0 To afData.Length - 1
    afData(lIndex) = -1
   Next
  Else

  End If
  Return afData
 End Function

 <COTLanguageFunctions()> _
 <CProperty("GetOpen", "", _CATEGORYDATA, "Symbol", "", "", CProperty.enuLongsShorts.NotApplicable, "", Enums.ExcludedUserType.Global)> _
 Public Function [GetOpen](ByVal sSymbol As String) As Single()
  ' The one-argument accessors forward with empty country and exchange. The three-argument ones
  ' call GetData with symbol type -1 and their own field.
  Return [GetOpen](sSymbol, "", "")
 End Function

 <COTLanguageFunctions()> _
 Public Function [GetOpen](ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String) As Single()
  Return GetData(sSymbol, sCountry, sExchange, CType(-1, enuSymbolType), enuField.Open)
 End Function

 <COTLanguageFunctions()> _
 <CProperty("GetHigh", "", _CATEGORYDATA, "Symbol", "", "", CProperty.enuLongsShorts.NotApplicable, "", Enums.ExcludedUserType.Global)> _
 Public Function [GetHigh](ByVal sSymbol As String) As Single()
  Return [GetHigh](sSymbol, "", "")
 End Function

 <COTLanguageFunctions()> _
 Public Function [GetHigh](ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String) As Single()
  Return GetData(sSymbol, sCountry, sExchange, CType(-1, enuSymbolType), enuField.High)
 End Function

 <COTLanguageFunctions()> _
 <CProperty("GetLow", "", _CATEGORYDATA, "Symbol", "", "", CProperty.enuLongsShorts.NotApplicable, "", Enums.ExcludedUserType.Global)> _
 Public Function [GetLow](ByVal sSymbol As String) As Single()
  Return [GetLow](sSymbol, "", "")
 End Function

 <COTLanguageFunctions()> _
 Public Function [GetLow](ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String) As Single()
  Return GetData(sSymbol, sCountry, sExchange, CType(-1, enuSymbolType), enuField.Low)
 End Function

 <COTLanguageFunctions()> _
 <CProperty("GetClose", "", _CATEGORYDATA, "Symbol", "", "", CProperty.enuLongsShorts.NotApplicable, "", Enums.ExcludedUserType.Global)> _
 Public Function [GetClose](ByVal sSymbol As String) As Single()
  Return [GetClose](sSymbol, "", "")
 End Function

 <COTLanguageFunctions()> _
 Public Function [GetClose](ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String) As Single()
  Return GetData(sSymbol, sCountry, sExchange, CType(-1, enuSymbolType), enuField.Close)
 End Function

 <COTLanguageFunctions()> _
 <CProperty("GetVolume", "", _CATEGORYDATA, "Symbol", "", "", CProperty.enuLongsShorts.NotApplicable, "", Enums.ExcludedUserType.Global)> _
 Public Function [GetVolume](ByVal sSymbol As String) As Single()
  Return [GetVolume](sSymbol, "", "")
 End Function

 <COTLanguageFunctions()> _
 Public Function [GetVolume](ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String) As Single()
  Return GetData(sSymbol, sCountry, sExchange, CType(-1, enuSymbolType), enuField.Volume)
 End Function

 <COTLanguageFunctions()> _
 Public Function LongAdvisor() As Single()
  Return Signal._LongAdvisor()
 End Function

 <COTLanguageFunctions()> _
 Public Function ShortAdvisor() As Single()
  Return Signal._ShortAdvisor()
 End Function

 <COTLanguageFunctions()> _
 Public Function PositionsTotal() As Integer
  ' Counts the sub-positions of the default broker's default account. The Position* functions
  ' below index this same collection.
  Return goBrokerManager.DefaultBroker.OpenPositionCollection.SubPositionsByAccount(goBrokerManager.DefaultBroker.DefaultAccount.AccountName).Count
 End Function

 <COTLanguageFunctions()> _
 Public Function PositionsLong() As Integer
  Dim lCount As Integer = 0
  For Each oPosition As IPosition In goBrokerManager.DefaultBroker.OpenPositionCollection.SubPositionsByAccount(goBrokerManager.DefaultBroker.DefaultAccount.AccountName)
   ' Positions with zero aggregate quantity are counted by neither PositionsLong nor
   ' PositionsShort.
   If oPosition.AggregateQuantity > 0 Then lCount += 1
  Next
  Return lCount
 End Function

 <COTLanguageFunctions()> _
 Public Function PositionsShort() As Integer
  Dim lCount As Integer = 0
  For Each oPosition As IPosition In goBrokerManager.DefaultBroker.OpenPositionCollection.SubPositionsByAccount(goBrokerManager.DefaultBroker.DefaultAccount.AccountName)
   If oPosition.AggregateQuantity < 0 Then lCount += 1
  Next
  Return lCount
 End Function

 <COTLanguageFunctions()> _
 Public Function PositionsSymbol(ByVal nPositionIndex As Integer) As String
  Return goBrokerManager.DefaultBroker.OpenPositionCollection.SubPositionsByAccount(goBrokerManager.DefaultBroker.DefaultAccount.AccountName)(nPositionIndex).Symbol
 End Function

 <COTLanguageFunctions()> _
 Public Function PositionQuantity(ByVal nPositionIndex As Integer) As Single
  Return goBrokerManager.DefaultBroker.OpenPositionCollection.SubPositionsByAccount(goBrokerManager.DefaultBroker.DefaultAccount.AccountName)(nPositionIndex).AggregateQuantity
 End Function

 <COTLanguageFunctions()> _
 Public Function PositionEntryPrice(ByVal nPositionIndex As Integer) As Double
  Return goBrokerManager.DefaultBroker.OpenPositionCollection.SubPositionsByAccount(goBrokerManager.DefaultBroker.DefaultAccount.AccountName)(nPositionIndex).EntryPrice
 End Function

 <COTLanguageFunctions()> _
 Public Function PositionCurrentPL(ByVal nPositionIndex As Integer) As Double
  Return goBrokerManager.DefaultBroker.OpenPositionCollection.SubPositionsByAccount(goBrokerManager.DefaultBroker.DefaultAccount.AccountName)(nPositionIndex).CurrentPL
 End Function

 <COTLanguageFunctions()> _
 Public Function PositionCurrentPLPerc(ByVal nPositionIndex As Integer) As Double
  ' Gives P/L per unit divided by a per-unit margin, as a fraction. Options use entry price ×
  ' contract unit, instruments with PriceFactor 1 use entry price, and others use Margin. Example:
  ' entry 2.5, unit 100 → margin 250; CurrentPL 500 on quantity 2 → 250 / 250 = 1.0.
  Dim nMarginEx As Double
  Dim nPLPercEx As Double = 0
  Dim oPI As IPosition = goBrokerManager.DefaultBroker.OpenPositionCollection.SubPositionsByAccount(goBrokerManager.DefaultBroker.DefaultAccount.AccountName)(nPositionIndex)
  If oPI.OptionContract IsNot Nothing Then
   nMarginEx = oPI.EntryPrice * oPI.OptionContract.Unit
  Else
   If oPI.PriceFactor = 1 Then
    nMarginEx = oPI.EntryPrice
   Else
    nMarginEx = oPI.Margin
   End If
  End If

  ' Leaves 0 when the quantity is zero or the margin is not positive, which also prevents division
  ' by zero.
  If oPI.AggregateQuantity <> 0 And nMarginEx > 0 Then
   nPLPercEx = ((oPI.CurrentPL / oPI.AggregateQuantity) / nMarginEx)
  End If

  ' Inverts the sign for short positions. Example: CurrentPL 100 on quantity -2 gives -50 /
  ' margin, and this makes it positive.
  If oPI.AggregateQuantity < 0 Then nPLPercEx = -1 * nPLPercEx
  Return nPLPercEx
 End Function

 <COTLanguageFunctions()> _
 Public Function PositionLastPrice(ByVal nPositionIndex As Integer) As Double
  Return goBrokerManager.DefaultBroker.OpenPositionCollection.SubPositionsByAccount(goBrokerManager.DefaultBroker.DefaultAccount.AccountName)(nPositionIndex).LastPrice
 End Function

 ''' <summary>
 ''' Three-level cache: trading symbol key → matching key (requested symbol, country, exchange,
 ''' type, periodicity, compression) → date-span key → DataArrays.
 ''' </summary>
 Private mcolDataArrays As Dictionary(Of String, SortedList(Of String, DataArraysPC))

 Private Function GetData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nField As enuField) As Single()
  Dim bCheckOutdated As Boolean = False
  Dim nTradeSymbol As CNSDPBase = PeekStackData.oDP

  ' A current symbol with no records returns an empty array and never touches the cache.
  If nTradeSymbol.NumRec = 0 Then
   Dim asRes(-1) As Single
   Return asRes
  End If

  Dim sTradeSymbolKey As String = nTradeSymbol.Symbol & "-" & nTradeSymbol.Country & "-" & nTradeSymbol.Exchange & "-" & nTradeSymbol.SymbolType
  Dim sMatchingSymbolKey As String = sSymbol & "-" & sCountry & "-" & sExchange & "-" & nSymbolType & "-" & nTradeSymbol.Periodicity & "-" & nTradeSymbol.Compression
  ' The span key changes whenever the first or last bar changes, so a new bar starts a new cache
  ' entry and does not overwrite the old one.
  Dim sSerie As String = nTradeSymbol.Date(0).Ticks & "-" & nTradeSymbol.Date(nTradeSymbol.NumRec - 1).Ticks
  moDataLock.AcquireWriterLock(TIMEOUT)
  Dim oDA As DataArrays
  Try
   Dim slDataArraysTS As SortedList(Of String, DataArraysPC)

   If mcolDataArrays.TryGetValue(sTradeSymbolKey, slDataArraysTS) Then
    Dim oDataPC As DataArraysPC
    If slDataArraysTS.TryGetValue(sMatchingSymbolKey, oDataPC) Then
     ' When three or more spans build up under one matching key, all are dropped and a fresh entry
     ' is started. Execution then falls through to a full provider fetch.
     If oDataPC.Data.Count > 2 Then 'Exceeded cache potential
      oDataPC.Data.Clear()
      oDA = New DataArrays()
      oDataPC.Data.Add(sSerie, oDA)
     Else
     If oDataPC.Data.TryGetValue(sSerie, oDA) Then
      ' A stale entry is kept and only flagged. The provider check below may still reuse its
      ' array.
      If Date.Now.Subtract(oDA.GetDataArrayLastUpdated(nField)) > DATA_CACHE_TIMEOUT Then
       bCheckOutdated = True
      Else
       Dim afData() As Single = oDA.GetDataArray(nField)
       ' A fresh array is returned only if its length still equals the current record count.
       ' Otherwise the field is fetched again.
       If afData IsNot Nothing AndAlso afData.Length = nTradeSymbol.NumRec Then Return afData
      End If
     Else
      oDA = New DataArrays()
      oDataPC.Data.Add(sSerie, oDA)
     End If
     End If
    Else
     oDataPC = New DataArraysPC()
     oDA = New DataArrays()
     oDataPC.Data.Add(sSerie, oDA)
     slDataArraysTS.Add(sMatchingSymbolKey, oDataPC)
    End If
   Else
    slDataArraysTS = New SortedList(Of String, DataArraysPC)()
    Dim oDataPC As DataArraysPC = New DataArraysPC()
    oDA = New DataArrays()
    oDataPC.Data.Add(sSerie, oDA)
    slDataArraysTS.Add(sMatchingSymbolKey, oDataPC)
    mcolDataArrays.Add(sTradeSymbolKey, slDataArraysTS)
   End If
  Finally
   ' The lock is released before the provider call, so the fetch and alignment below run unlocked.
   moDataLock.ReleaseWriterLock()
  End Try

  ' Uses the current frame's Periodicity and Compression through the module properties, which peek
  ' the stack again.
  Dim oDP As COTDPBase = nTradeSymbol.GetDPExEx(sSymbol, sCountry, sExchange, nSymbolType, Periodicity, Compression, True)

  If oDP IsNot Nothing AndAlso oDP.NumRec <> 0 Then
   If bCheckOutdated Then
    ' Reuse does not restamp the wall-clock time, so every later call after the timeout repeats
    ' this LastUpdated comparison.
    If oDP.LastUpdated = oDA.GetDataArrayDPLastUpdated(nField) Then
     Dim afData() As Single = oDA.GetDataArray(nField)
     If afData IsNot Nothing AndAlso afData.Length = nTradeSymbol.NumRec Then Return afData
    End If
   End If

   Dim afTmp() As Single
   Select Case nField
    Case enuField.Open : afTmp = oDP.ArrOpen
    Case enuField.High : afTmp = oDP.ArrHigh
    Case enuField.Low : afTmp = oDP.ArrLow
    Case enuField.Close : afTmp = oDP.ArrClose
    Case enuField.Volume : afTmp = oDP.ArrVolume
    ' Any other field yields a zero array as long as the current symbol's data.
    Case Else : ReDim afTmp(nTradeSymbol.NumRec - 1)
   End Select

   Dim afRes() As Single = AlignFloatData(nTradeSymbol, oDP, afTmp)
   ' Records the provider's LastUpdated so the next stale check can tell whether the data changed.
   oDA.SetDataArray(nField, afRes, If(oDP Is Nothing, #1/1/1900#, oDP.LastUpdated))
   Return afRes
  Else
   ' A missing or empty provider gives zeros of the current length. These zeros are cached and
   ' served again for the next five seconds.
   Dim afRes(nTradeSymbol.NumRec - 1) As Single
   oDA.SetDataArray(nField, afRes, If(oDP Is Nothing, #1/1/1900#, oDP.LastUpdated))
   Return afRes
  End If
 End Function

 ''' <summary>
 ''' Maps each record of the main symbol to a record of the other symbol and copies that value,
 ''' giving an array as long as the main series. Records with no valid match carry the previous
 ''' value forward, and record 0 stays 0.
 ''' </summary>
 Private Function AlignFloatData(ByVal oDPMainSymbol As CNSDPBase, ByVal oDPSymbol As CNSDPBase, ByVal afData() As Single) As Single()
  Dim oCOTDP As COTDPBase = oDPMainSymbol
  Dim oCOTDPSM As COTDPBase = oDPSymbol
  Dim adCOTDPSM() As Date = Nothing
  ' The binary-search path is only used when both series share the same base periodicity and
  ' compression.
  Dim bAreSameTF As Boolean = (oDPMainSymbol.Period.BasePeriodicity = oDPSymbol.Period.BasePeriodicity AndAlso oDPMainSymbol.Period.BaseCompression = oDPSymbol.Period.BaseCompression)

  Dim afRes(oDPMainSymbol.NumRec - 1) As Single
  If oCOTDPSM.NumRec = 0 Then Return afRes

  If bAreSameTF Then adCOTDPSM = oCOTDPSM.ArrDate

  For ndx As Integer = 0 To oDPMainSymbol.NumRec - 1
   Dim lIndex As Integer
   ' Fast path for series that line up: the same index with an equal date is used directly.
   If ndx < oCOTDPSM.NumRec AndAlso oCOTDP.Date(ndx) = oCOTDPSM.Date(ndx) Then
    lIndex = ndx
   Else
    If bAreSameTF Then
     lIndex = Array.BinarySearch(adCOTDPSM, 0, adCOTDPSM.Length, oCOTDP.Date(ndx))
     ' On a miss, BinarySearch returns the complement of the insertion point. Xor -1 recovers that
     ' point, and -1 steps back to the last earlier bar. Example: dates [D1,D3,D5], looking up D4
     ' → -3 → 2 → 1, so the D3 value is used. A date before D1 gives -1, which counts as out of
     ' range.
     If lIndex < 0 Then lIndex = (lIndex Xor -1) - 1
    Else
     ' For different timeframes the record mapping is done by CStrategyBlockUtils.ConvertRecord.
     lIndex = CStrategyBlockUtils.ConvertRecord(oCOTDP, oCOTDPSM, ndx, True, False)
    End If
   End If

   If lIndex >= 0 AndAlso lIndex < afData.Length Then
    afRes(ndx) = afData(lIndex)
   Else
    If ndx > 0 Then afRes(ndx) = afRes(ndx - 1)
   End If
  Next
  Return afRes

 End Function

 ''' <summary>
 ''' This Signal instance is created once with the module and cleared by _Terminate. GetSignalObj
 ''' returns its SignalObj.
 ''' </summary>
 Private moSig As New Signal()
 Friend Function GetSignalObj() As CSignalsBase
  Return moSig.SignalObj
 End Function

End Module
