' Client for a Distribution server reached over one CConnection. It logs in, then sends typed
' CBinaryData requests for daily history, optionable history, quotes, option chains and bulk
' quote-file updates, and reads each reply through GetInput. Most operations have a blocking form
' and a Begin/End pair. The Begin form runs the same internal request on a CThread (or on the .NET
' thread pool for option chains), stores the results and any exception in a CNSAsyncResult
' subclass, then invokes the callback and signals completion. mbConnected is guarded by locking
' moConnectSemaphore, and most history, quote and option-chain paths wait on moDataSemaphore
' because they share the one connection. Connect or BeginConnect must succeed before any request,
' since every request writes to moConnection directly.
Imports CallaRo

Public Class CDistributionConn
   ''' <summary>
   ''' Declared WithEvents so that moConnection_FileReceiveProgress receives its FileReceiveProgress
   ''' events. Each Connect replaces it with a fresh connection, and Disconnect sets it to Nothing.
   ''' </summary>
   Private WithEvents moConnection As CConnection
   ''' <summary>
   ''' Changed only under SyncLock moConnectSemaphore. Login sets it True only after a no-error
   ''' reply; Logout, Disconnect and failures in CheckConnection clear it.
   ''' </summary>
   Private mbConnected As Boolean
   ''' <summary>
   ''' Server host and port in use. Connect and BeginConnect set them, DownloadOptionChain reuses
   ''' them to reconnect, and GetException puts the host in front of every wrapped error message.
   ''' </summary>
   Private msHost As String = ""
   Private mnPort As Integer
   ''' <summary>
   ''' Bounds each wait on moDataSemaphore and most GetInput reply waits. Connect copies it from its
   ''' argument, and BeginConnect fixes it at 30 seconds.
   ''' </summary>
   Private mnTimeout As TimeSpan
   ''' <summary>
   ''' BeginDownloadQuoteFiles passes its timeout through this field because
   ''' DownloadQuoteFilesThread is started without a state object.
   ''' </summary>
   Private mnDownloadTimeout As TimeSpan
   Private mnEODMode As modCommDataFeed.enuDataMode
   Private msUser As String
   ''' <summary>
   ''' mnSrvCookie is sent in field 12 of the login message. mnClientCookie comes back in field 8 of
   ''' the login reply and is echoed by Logout.
   ''' </summary>
   Private mnSrvCookie As Integer
   Private mnClientCookie As Integer
   ''' <summary>
   ''' Each asynchronous operation kind has one thread field. Its Begin method aborts the previous
   ''' worker before it stores a new one, so each kind has at most one worker tracked. GetInput
   ''' sleeps through the thread passed to it; when that thread is Nothing it uses Thread.Sleep
   ''' instead.
   ''' </summary>
   Private moConnectThread As CThread
   Private moHistThread As CThread
   Private moOptionableHistThread As CThread
   Private moQuoteThread As CThread
   ''' <summary>
   ''' GetInput takes this lock as a writer for its whole wait-and-read cycle.
   ''' </summary>
   Private moSyncLock As New PelviLix.CNSLock("", "Distribution Synchronization", 30000)
   Private moDownloadThread As CThread
   ''' <summary>
   ''' Shared between BeginDownloadQuoteFiles and DownloadQuoteFilesThread. It is the request going
   ''' in and the reply coming out, and both EndDownloadQuoteFiles and AbortDownloadQuoteFiles clear
   ''' it.
   ''' </summary>
   Private moDownloadResult As CDownloadQuoteFilesResult

   ''' <summary>
   ''' Download progress counters. mlTotalBytes is the byte total the server announces for all
   ''' files, mlTotalBytesReceived adds up the finished files, and mlNumBytesReceived holds the last
   ''' count reported for the file in transfer.
   ''' </summary>
   Private mlTotalBytes As Long
   Private mlTotalBytesReceived As Long
   Private mlNumBytesReceived As Long
   ''' <summary>
   ''' Time of the last successful login or connection check.
   ''' </summary>
   Private mdLastUpdate As Date
   ''' <summary>
   ''' Used only as a SyncLock monitor object, never through WaitOne. It guards mbConnected and the
   ''' teardown of moConnection.
   ''' </summary>
   Private moConnectSemaphore As New Threading.Semaphore(1, 1)
   ''' <summary>
   ''' Its count of 1 lets only one request/reply exchange run at a time through the paths that wait
   ''' on it. Each wait is bounded by mnTimeout, and each release sits in a Finally block.
   ''' </summary>
   Private moDataSemaphore As New Threading.Semaphore(1, 1)

#Region " Public Result Classes "
   ''' <summary>
   ''' Completion object for BeginConnect. When Connect fails, ConnectThread stores the exception
   ''' here.
   ''' </summary>
   Public Class CConnectResult
      Inherits CNSAsyncResult

      Public bSuccess As Boolean

      Public Sub New(ByVal oState As Object, ByVal oCallback As AsyncCallback)
         MyBase.New(oState, oCallback)
      End Sub
   End Class
   ''' <summary>
   ''' Carries the request (symbol, market, type, date range) in and the daily bars out.
   ''' GetHistoryInternal fills the parallel arrays with indices 0 to nNumRecs - 1. The arrays stay
   ''' Nothing when the server reports no records or an error.
   ''' </summary>
   Public Class CHistoryResult
      Inherits CNSAsyncResult

      Public sSymbol As String
      Public sCountry As String
      Public sExchange As String
      Public nType As enuSymbolType
      Public dStartDate As DateTime
      Public dEndDate As DateTime
      Public bReload As Boolean
      ''' <summary>
      ''' Read with GetShort, so one reply holds at most 32767 records.
      ''' </summary>
      Public nNumRecs As Short
      Public adDate() As DateTime
      Public afOpen() As Single
      Public afHigh() As Single
      Public afLow() As Single
      Public afClose() As Single
      Public afVolume() As Single

      Public Sub New(ByVal oState As Object, ByVal oCallback As AsyncCallback, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType, ByVal dStartDate As Date, ByVal dEndDate As Date)
         MyBase.New(oState, oCallback)

         Me.sSymbol = sSymbol
         Me.sCountry = sCountry
         Me.sExchange = sExchange
         Me.nType = nType
         Me.dStartDate = dStartDate
         Me.dEndDate = dEndDate
      End Sub
   End Class
   ''' <summary>
   ''' Result of an optionable-history request. Its request parameters travel separately in an
   ''' object array, not in this class.
   ''' </summary>
   Public Class COptionableHistoryResult
      Inherits CNSAsyncResult

      Public bReload As Boolean
      Public nNumRecs As Integer
      ''' <summary>
      ''' One record per date, built by GetOptionableHistoryInternal from parallel arrays in the
      ''' reply.
      ''' </summary>
      Public atHistory() As TypeOptionableHistoryRecord

      Public Sub New(ByVal oState As Object, ByVal oCallback As AsyncCallback)
         MyBase.New(oState, oCallback)
      End Sub
   End Class
   ''' <summary>
   ''' Multi-symbol quote request and reply. Every array is indexed by the symbol's position in
   ''' asSymbol.
   ''' </summary>
   Public Class CMultiQuoteResult
      Inherits CNSAsyncResult

      Public adQuoteDate() As Date
      Public nNumSymbols As Integer
      Public asSymbol() As String
      Public asCountry() As String
      Public asExchange() As String
      Public anType() As enuSymbolType
      Public afOpen() As Single
      Public afHigh() As Single
      Public afLow() As Single
      Public afClose() As Single
      Public afVolume() As Single
      Public afBid() As Single
      Public afAsk() As Single
      Public abSuccess() As Boolean

      Public Sub New(ByVal oState As Object, ByVal oCallback As AsyncCallback, ByVal adQuoteDate() As Date, ByVal nNumSymbols As Integer, ByVal asSymbol() As String, ByVal asCountry() As String, ByVal asExchange() As String, ByVal anType() As enuSymbolType)
         MyBase.New(oState, oCallback)

         Me.adQuoteDate = adQuoteDate
         Me.nNumSymbols = nNumSymbols
         Me.asSymbol = asSymbol
         Me.asCountry = asCountry
         Me.asExchange = asExchange
         Me.anType = anType

         ' Preallocates one slot per symbol, so abSuccess, afBid and afAsk can be indexed before
         ' any reply arrives. For nNumSymbols = 3 the arrays span indices 0 to 2; for 0, ReDim(-1)
         ' produces empty arrays. GetMultiQuotes later replaces the open, high, low, close and
         ' volume arrays with the server's arrays. Bid and ask keep these zero-filled arrays when
         ' the reply omits them.
         ReDim abSuccess(nNumSymbols - 1)
         ReDim afOpen(nNumSymbols - 1)
         ReDim afHigh(nNumSymbols - 1)
         ReDim afLow(nNumSymbols - 1)
         ReDim afClose(nNumSymbols - 1)
         ReDim afBid(nNumSymbols - 1)
         ReDim afAsk(nNumSymbols - 1)
         ReDim afVolume(nNumSymbols - 1)
      End Sub
   End Class
   ''' <summary>
   ''' Filled by GetQuoteDirect. The caller must create the instance, because GetQuoteDirect writes
   ''' into it without allocating one.
   ''' </summary>
   Public Class CSingleQuoteResult
      Inherits CNSAsyncResult

      Public bSuccess As Boolean
      Public fOpen As Single
      Public fHigh As Single
      Public fLow As Single
      Public fClose As Single
      Public fVolume As Single
      Public fOpenInt As Single
      Public fBid As Single
      Public fAsk As Single

      Public Sub New(ByVal oState As Object, ByVal oCallback As AsyncCallback)
         MyBase.New(oState, oCallback)
      End Sub
   End Class
   ''' <summary>
   ''' Holds both the update request and its outcome. DownloadQuoteFilesInternal overwrites the date
   ''' fields and colSubscriptions in place with the values the server returns.
   ''' </summary>
   Public Class CDownloadQuoteFilesResult
      Inherits CNSAsyncResult

      Public sCountry As String
      Public nSymbolType As enuSymbolType
      Public bData As Boolean
      Public dQuotesCompleteDate As DateTime
      Public dQuotesLastUpdated As DateTime
      Public dFundamentalsDate As DateTime
      Public dFundamentalsLastUpdated As DateTime
      Public dFundamentalsHistoryLastUpdated As DateTime
      Public dSplitsDownloadDate As DateTime
      ''' <summary>
      ''' The same collection object the caller passed in. A successful download clears it and
      ''' refills it from the reply, so the caller sees the new subscriptions.
      ''' </summary>
      Public colSubscriptions As CSubscriptionCollection
      Public nNumFilesRequest As Integer
      Public adDateRecorded() As DateTime
      Public asFileNamesRequest() As String
      Public anFileTypesRequest() As modPrilaVikStorage.enuFileType
      Public asReasonsRequest() As String
      Public lFileSize As Long
      Public lBytesTransfered As Long
      Public sPath As String
      Public sDBVersion As String
      Public sOSVersion As String
      Public dDataCDDate As DateTime
      Public bOmniDataInstalled As Boolean
      Public bOmniDataFeedSelected As Boolean
      ''' <summary>
      ''' Number of files the server said it would send. Set from reply field 10.
      ''' </summary>
      Public nNumFiles As Integer
      Public asFileName() As String
      Public bDownloadPremiumSubscriptions As Boolean
      Public bDownloadCurrentFundamentals As Boolean
      Public bDownloadHistoricalFundamentals As Boolean
      Public bDownloadOptionsModelingData As Boolean
      Public sSubscriptionsToUpdate As String

      Public Sub New(ByVal oState As Object, ByVal oCallback As AsyncCallback, ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bData As Boolean, ByVal dLastCompletedDate As Date, ByVal dLastUpdatedDate As Date, ByVal dFundamentalsDate As Date, ByVal dFundamentalsLastUpdated As Date, ByVal dFundamentalsHistoryLastUpdated As Date, ByVal dSplitsDownloadDate As Date, ByVal colSubscriptions As CSubscriptionCollection, ByVal nNumFilesRequest As Integer, ByVal adDateRecorded() As DateTime, ByVal asFileNamesRequest() As String, ByVal anFileTypesRequest() As modPrilaVikStorage.enuFileType, ByVal asReasonRequest() As String, ByVal sPath As String, ByVal sDBVersion As String, ByVal sOSVersion As String, ByVal dDataCDDate As Date, ByVal bOmniDataCDInstalled As Boolean, ByVal bOmniDataFeedSelected As Boolean,
                     ByVal bDownloadPremiumSubscriptions As Boolean, ByVal bDownloadCurrentFundamentals As Boolean, ByVal bDownloadHistoricalFundamentals As Boolean, ByVal bDownloadOptionsModelingData As Boolean, ByVal sSubscriptionsToUpdate As String)
         MyBase.New(oState, oCallback)

         Me.sCountry = sCountry
         Me.nSymbolType = nSymbolType
         Me.bData = bData
         Me.dQuotesCompleteDate = dLastCompletedDate
         Me.dQuotesLastUpdated = dLastUpdatedDate
         Me.dFundamentalsDate = dFundamentalsDate
         Me.dFundamentalsLastUpdated = dFundamentalsLastUpdated
         Me.dFundamentalsHistoryLastUpdated = dFundamentalsHistoryLastUpdated
         Me.colSubscriptions = colSubscriptions
         Me.nNumFilesRequest = nNumFilesRequest
         Me.adDateRecorded = adDateRecorded
         Me.asFileNamesRequest = asFileNamesRequest
         Me.anFileTypesRequest = anFileTypesRequest
         Me.asReasonsRequest = asReasonRequest
         Me.sPath = sPath
         Me.sDBVersion = sDBVersion
         Me.sOSVersion = sOSVersion
         Me.dDataCDDate = dDataCDDate
         Me.bOmniDataInstalled = bOmniDataCDInstalled
         Me.bOmniDataFeedSelected = bOmniDataFeedSelected
         Me.dSplitsDownloadDate = dSplitsDownloadDate
         Me.bDownloadPremiumSubscriptions = bDownloadPremiumSubscriptions
         Me.bDownloadCurrentFundamentals = bDownloadCurrentFundamentals
         Me.bDownloadHistoricalFundamentals = bDownloadHistoricalFundamentals
         Me.bDownloadOptionsModelingData = bDownloadOptionsModelingData
         Me.sSubscriptionsToUpdate = sSubscriptionsToUpdate
      End Sub
   End Class
   ''' <summary>
   ''' Option-chain reply. Per-contract values are parallel arrays with indices 0 to nNumOptions -
   ''' 1.
   ''' </summary>
   Public Class COptionChainResult
      Inherits CNSAsyncResult

      Public nNumOptions As Integer
      Public dMarketDate As DateTime
      Public dLastUpdated As DateTime
      Public asSymbols() As String
      Public anUnits() As Short
      Public afBid() As Single
      Public afAsk() As Single
      Public afOpen() As Single
      Public afHigh() As Single
      Public afLow() As Single
      Public afLast() As Single
      Public afPrevClose() As Single
      Public afVolume() As Single
      Public afPrevVolume() As Single
      Public afOpenInt() As Single
      Public afIV() As Single
      Public afDelta() As Single
      Public afGamma() As Single
      Public afTheta() As Single
      Public afVega() As Single
      Public adPriceDate() As DateTime
      ''' <summary>
      ''' CallParams, PutParams, fUnderlyingPrice and fInterestRate are filled only when the reply
      ''' carries field 28; otherwise they keep their default values.
      ''' </summary>
      Public CallParams As TypeIVParamsDouble
      Public PutParams As TypeIVParamsDouble
      Public fUnderlyingPrice As Single
      Public fInterestRate As Single

      Public Sub New(ByVal oState As Object, ByVal oCallback As AsyncCallback)
         MyBase.New(oState, oCallback)
      End Sub
   End Class
#End Region

   ''' <summary>
   ''' Raised from the connection's file-progress handler with cumulative figures across all files
   ''' of one download, not per file.
   ''' </summary>
   Public Event TransferProgress(ByVal oSender As Object, ByVal lTotalBytes As Long, ByVal lNumBytesTransfered As Long)

   Public ReadOnly Property Host() As String
      Get
         Host = msHost
      End Get
   End Property
   ''' <summary>
   ''' Returns the last recorded state without touching the network. CheckConnection is the method
   ''' that actually probes the server.
   ''' </summary>
   Public ReadOnly Property Connected() As Boolean
      Get
         Connected = mbConnected
      End Get
   End Property

   ''' <summary>
   ''' Synchronous connect. It drops any current session, resolves the endpoint, opens a new
   ''' CConnection and logs in. It returns True or throws; no path returns False.
   ''' </summary>
   Public Function Connect(ByVal sHost As String, ByVal nPort As Integer, ByVal nEODMode As modCommDataFeed.enuDataMode, ByVal sUser As String, ByVal nTimeout As TimeSpan, ByVal nSrvCookie As Integer, ByVal bAbort As Boolean) As Boolean
      Dim sServerAddress As String
      Dim nHost As System.Net.IPAddress
      Dim nConnEndPt As System.Net.IPEndPoint

      ' Tears down the previous session first, so moConnection is always a new connection when
      ' Login runs.
      Disconnect(bAbort)

      ' A non-empty DistrSrv setting in the INI overrides the arguments. It must have the form
      ' "host:port": "srv:4000" gives host "srv" and port 4000, and uses a fixed server cookie. A
      ' value with no colon makes IndexOf return -1, and the Substring call then throws.
      sServerAddress = modGeneral.LoadStringFromIni(gsOmniDataINI, "OmniData", "DistrSrv", "")
      If sServerAddress.Length <> 0 Then
         'use this address explicitly for testing
         msHost = sServerAddress.Substring(0, sServerAddress.IndexOf(":"))
         mnPort = Integer.Parse(sServerAddress.Substring(sServerAddress.IndexOf(":") + 1))
         mnSrvCookie = 987654321
      Else
         msHost = sHost
         mnPort = nPort
         mnSrvCookie = nSrvCookie
      End If

      mnTimeout = nTimeout
      msUser = sUser
      mnEODMode = nEODMode

      ' A host whose first character is a digit is tried first as an IP literal, with a DNS lookup
      ' as the fallback. Any other host goes straight to DNS. The first address in the DNS list is
      ' used. msHost must be non-empty, because its first character is read.
      If Char.IsDigit(msHost(0)) Then
         Try
            nHost = System.Net.IPAddress.Parse(msHost)
         Catch e As Exception
            nHost = System.Net.Dns.GetHostEntry(msHost).AddressList(0)
         End Try
      Else
         nHost = System.Net.Dns.GetHostEntry(msHost).AddressList(0)
      End If
      nConnEndPt = New System.Net.IPEndPoint(nHost, mnPort)

      moConnection = New CConnection("", nConnEndPt)

      moConnection.KeepAlive = True
      moConnection.ConnectTimeout = 60
      ' Login runs right after the socket connects. If the server refuses, Login throws and
      ' mbConnected stays False.
      moConnection.Connect()
      Login()

      Connect = True
   End Function
   Public Sub Disconnect(ByVal bAbort As Boolean)
      Try
         SyncLock moConnectSemaphore
            ' Returns at once when no session is open, so a second call does nothing.
            If Not mbConnected Then Exit Sub
         End SyncLock

         ' AbortConnect returns True only when it found and stopped a pending connect thread. The
         ' logout message is sent only when an abort was requested and no connect thread was
         ' pending. The one-second pause then gives the queued logout time before the connection
         ' is closed.
         If bAbort AndAlso (Not AbortConnect()) Then
            Logout()
            Threading.Thread.Sleep(1000)
         End If

         ' The teardown runs under the same lock that guards mbConnected, so the flag never reads
         ' True while moConnection is Nothing.
         SyncLock moConnectSemaphore
            moConnection.Disconnect()
            moConnection = Nothing
            mbConnected = False
         End SyncLock
      Catch e As Exception
         ' Exceptions are logged rather than rethrown, so callers such as Connect and GetInput can
         ' call Disconnect without their own error handling.
         modOTError.LogException(e, False)
      End Try
   End Sub

   Public Function BeginConnect(ByVal sHost As String, ByVal nPort As Integer, ByVal nEODMode As modCommDataFeed.enuDataMode, ByVal sUser As String, ByVal nSrvCookie As Integer, ByVal oCallback As AsyncCallback, ByVal oState As Object) As IAsyncResult
      Dim ooResult As CConnectResult

      ' Settings go into fields because ConnectThread takes no arguments other than the result
      ' object and reads them from here.
      Me.msHost = sHost
      Me.mnPort = nPort
      Me.mnEODMode = nEODMode
      Me.msUser = sUser
      Me.mnSrvCookie = nSrvCookie
      Me.mnTimeout = TimeSpan.FromSeconds(30)
      ' Stops any earlier connect attempt before the new thread is created.
      AbortConnect()

      moConnectThread = New CThread("", "Connect Distribution", AddressOf ConnectThread, True)

      ooResult = New CConnectResult(oState, oCallback)
      ' The result object is the thread's state, and ConnectThread casts it back to
      ' CConnectResult.
      CThreadPool.AddThread(moConnectThread, ooResult)

      BeginConnect = ooResult
   End Function
   Public Sub EndConnect(ByVal oResult As IAsyncResult)
      ' Waiting is skipped when EndConnect runs on the connect thread itself, for example from the
      ' callback. InvokeCallback runs before SignalCompletion there, so a wait on that thread
      ' would never end.
      If moConnectThread IsNot Nothing AndAlso moConnectThread.Thread IsNot Threading.Thread.CurrentThread Then
         If Not oResult.IsCompleted Then oResult.AsyncWaitHandle.WaitOne()
         moConnectThread.StopThread()
      End If
      If moConnectThread IsNot Nothing Then
         CThreadPool.RemoveThread(moConnectThread)
         moConnectThread = Nothing
      End If
      ' Cleanup happens first, then the exception stored by the worker is handed to CheckForError.
      CType(oResult, CNSAsyncResult).CheckForError()
   End Sub
   ''' <summary>
   ''' Leaves the return value at its default False when no connect thread exists.
   ''' </summary>
   Public Function AbortConnect() As Boolean
      If moConnectThread IsNot Nothing Then
         moConnectThread.StopThread()
         moConnectThread = Nothing
         AbortConnect = True
      End If
   End Function
   ''' <summary>
   ''' Blocking history request. It waits up to mnTimeout for exclusive use of the connection, then
   ''' returns True only when the server sent at least one record. oHistResult is assigned even when
   ''' False is returned.
   ''' </summary>
   Public Function GetHistory(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType, ByVal dStartDate As DateTime, ByVal dEndDate As DateTime, ByRef oHistResult As CHistoryResult) As Boolean
      If Not moDataSemaphore.WaitOne(mnTimeout, True) Then
         Throw New ApplicationException("Failed to update the history: Timeout.")
      End If

      oHistResult = New CHistoryResult(Nothing, Nothing, sSymbol, sCountry, sExchange, nType, dStartDate, dEndDate)

      Try
         Return GetHistoryInternal(oHistResult)
      Finally
         moDataSemaphore.Release()
      End Try
   End Function
   Public Function BeginGetHistory(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType, ByVal dStartDate As DateTime, ByVal dEndDate As DateTime, ByVal oCallback As AsyncCallback, ByVal oState As Object) As IAsyncResult
      ' Any previous history worker is stopped first, so only the newest request completes.
      AbortGetHistory()

      BeginGetHistory = New CHistoryResult(oState, oCallback, sSymbol, sCountry, sExchange, nType, dStartDate, dEndDate)
      moHistThread = New CThread("", "Get History", AddressOf HistoryThread, True)
      CThreadPool.AddThread(moHistThread, BeginGetHistory)
   End Function
   Public Sub EndGetHistory(ByVal oResult As IAsyncResult, ByRef oHistResult As CHistoryResult)
      ' Skips the wait when called from the worker thread, for example from the callback, because
      ' completion is signalled only after the callback returns.
      If moHistThread IsNot Nothing AndAlso moHistThread.Thread IsNot Threading.Thread.CurrentThread Then
         If Not oResult.IsCompleted Then oResult.AsyncWaitHandle.WaitOne()
         moHistThread.StopThread()
      End If

      CType(oResult, CNSAsyncResult).CheckForError()
      ' The caller receives the same object the worker filled, cast back to CHistoryResult.
      oHistResult = CType(oResult, CHistoryResult)

      If moHistThread IsNot Nothing Then
         CThreadPool.RemoveThread(moHistThread)
         moHistThread = Nothing
      End If
   End Sub
   Public Sub AbortGetHistory()
      If moHistThread IsNot Nothing Then
         moHistThread.StopThread()
         moHistThread = Nothing
      End If
   End Sub

   Public Function GetOptionableHistory(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType, ByVal dStartDate As DateTime, ByVal dEndDate As DateTime, ByRef oHistory As COptionableHistoryResult) As Boolean
      ' The result object is created before the semaphore wait, so oHistory is non-null even when
      ' the wait times out and throws.
      oHistory = New COptionableHistoryResult(Nothing, Nothing)

      If Not moDataSemaphore.WaitOne(mnTimeout, True) Then
         Throw New ApplicationException("Failed to update the history: Timeout.")
      End If

      Try
         Return GetOptionableHistoryInternal(sSymbol, sCountry, sExchange, nType, dStartDate, dEndDate, oHistory)
      Finally
         moDataSemaphore.Release()
      End Try
   End Function
   Public Function BeginGetOptionableHistory(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType, ByVal dStartDate As DateTime, ByVal dEndDate As DateTime, ByVal oCallback As AsyncCallback, ByVal oState As Object) As IAsyncResult
      Dim ooHistory As COptionableHistoryResult

      ooHistory = New COptionableHistoryResult(oState, oCallback)
      AbortGetOptionableHistory()
      moOptionableHistThread = New CThread("", "Get OptionableHistory", AddressOf OptionableHistoryThread, True)
      ' Parameters are packed as symbol, country, exchange, type, start, end, result.
      ' OptionableHistoryThread unpacks them by these indices, so the two orders must stay in
      ' step.
      CThreadPool.AddThread(moOptionableHistThread, New Object() {sSymbol, sCountry, sExchange, nType, dStartDate, dEndDate, ooHistory})

      Return ooHistory
   End Function
   Public Sub EndGetOptionableHistory(ByVal oResult As IAsyncResult, ByRef oHistResult As COptionableHistoryResult)
      If moOptionableHistThread IsNot Nothing AndAlso moOptionableHistThread.Thread IsNot Threading.Thread.CurrentThread Then
         If Not oResult.IsCompleted Then oResult.AsyncWaitHandle.WaitOne()
         moOptionableHistThread.StopThread()
      End If

      CType(oResult, CNSAsyncResult).CheckForError()
      oHistResult = CType(oResult, COptionableHistoryResult)

      If moOptionableHistThread IsNot Nothing Then
         CThreadPool.RemoveThread(moOptionableHistThread)
         moOptionableHistThread = Nothing
      End If
   End Sub
   Public Sub AbortGetOptionableHistory()
      If moOptionableHistThread IsNot Nothing Then
         moOptionableHistThread.StopThread()
         moOptionableHistThread = Nothing
      End If
   End Sub

   ''' <summary>
   ''' Returns True when at least one symbol got a quote; per-symbol outcomes are in
   ''' oQuote.abSuccess.
   ''' </summary>
   Public Function GetQuote(ByVal asSymbol() As String, ByVal asCountry() As String, ByVal asExchange() As String, ByVal anType() As enuSymbolType, ByVal nNumSymbols As Integer, ByVal adQuoteDate() As Date, ByRef oQuote As CMultiQuoteResult) As Boolean
      oQuote = New CMultiQuoteResult(Nothing, Nothing, adQuoteDate, nNumSymbols, asSymbol, asCountry, asExchange, anType)

      If Not moDataSemaphore.WaitOne(mnTimeout, True) Then
         Throw New ApplicationException("Failed to update the history: Timeout.")
      End If

      Try
         Return GetMultiQuotesInternal(oQuote)
      Finally
         moDataSemaphore.Release()
      End Try
   End Function
   Public Function BeginGetQuote(ByVal asSymbol() As String, ByVal asCountry() As String, ByVal asExchange() As String, ByVal anType() As enuSymbolType, ByVal nNumSymbols As Integer, ByVal adQuoteDate() As Date, ByVal oCallback As AsyncCallback, ByVal oState As Object) As IAsyncResult
      ' Stops any earlier quote worker before a new one is queued with the result object as its
      ' state.
      AbortGetQuote()

      BeginGetQuote = New CMultiQuoteResult(oState, oCallback, adQuoteDate, nNumSymbols, asSymbol, asCountry, asExchange, anType)
      moQuoteThread = New CThread("", "Get Quote", AddressOf QuoteThread, True)
      CThreadPool.AddThread(moQuoteThread, BeginGetQuote)

      Return BeginGetQuote
   End Function
   Public Sub EndGetQuote(ByVal oResult As IAsyncResult, ByRef oQuoteResult As CMultiQuoteResult)
      ' Same rule as the other End methods: no wait on the worker's own thread, because completion
      ' is signalled after the callback.
      If moQuoteThread IsNot Nothing AndAlso moQuoteThread.Thread IsNot Threading.Thread.CurrentThread Then
         If Not oResult.IsCompleted Then oResult.AsyncWaitHandle.WaitOne()
         moQuoteThread.StopThread()
      End If

      CType(oResult, CNSAsyncResult).CheckForError()
      oQuoteResult = CType(oResult, CMultiQuoteResult)

      If moQuoteThread IsNot Nothing Then
         CThreadPool.RemoveThread(moQuoteThread)
         moQuoteThread = Nothing
      End If
   End Sub
   Public Sub AbortGetQuote()
      If moQuoteThread IsNot Nothing Then
         moQuoteThread.StopThread()
         moQuoteThread = Nothing
      End If
   End Sub

   ''' <summary>
   ''' Synchronous chain download. The symbol is first mapped through VendorSymbol. The request does
   ''' not take moDataSemaphore, and a failed request triggers a reconnect and retry. Each returned
   ''' contract keeps the server's contract symbol and the caller's original underlying symbol.
   ''' </summary>
   Friend Function DownloadOptionChain(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef dMarketDate As Date, ByRef dLastUpdated As Date, ByRef tCallParams As TypeIVParamsDouble, ByRef tPutParams As TypeIVParamsDouble, ByRef fUnderlyingPrice As Single, ByRef fInterestRate As Single) As IList(Of IOptionContract)
      Dim oTimeout As TimeSpan = mnTimeout
      Dim oOptionChainResult As New COptionChainResult(Nothing, Nothing)
      Dim oContract As COptionContract
      Dim lstOptionContracts As List(Of IOptionContract)
      Dim sVendorSymbol As String
      Dim i As Integer

      sVendorSymbol = VendorSymbol(sSymbol, sExchange, nSymbolType)

      ' Up to three attempts. Failures 1 and 2 are logged and followed by a reconnect; failure 3
      ' is rethrown. A success on any attempt leaves the loop through Exit For.
      For i = 1 To 3
         Try
            GetOptionChain(sVendorSymbol, sCountry, sExchange, nSymbolType, dMarketDate, dLastUpdated, oOptionChainResult)
         Catch e As Exception
            If i = 3 Then Throw
            Log("{0}: Download chain failed - Trial {1}, Error={2}. Retrying...", sSymbol, i, e.Message)
            ' Reconnects with the stored host, port, mode, user, timeout and cookie; Connect
            ' disconnects the old session first.
            Connect(msHost, mnPort, mnEODMode, msUser, mnTimeout, mnSrvCookie, False)
            Continue For
         End Try
         Exit For
      Next i


      ' The count stays 0 when the server answered no-data, because GetOptionChain then returns
      ' without filling the result. In that case the ByRef outputs keep the caller's values.
      If oOptionChainResult.nNumOptions = 0 Then
         Return New List(Of IOptionContract)
      End If

      lstOptionContracts = New List(Of IOptionContract)(oOptionChainResult.nNumOptions)
      With oOptionChainResult
         ' The chain-level values are copied to the ByRef outputs only when at least one contract
         ' came back.
         tCallParams = oOptionChainResult.CallParams
         tPutParams = oOptionChainResult.PutParams
         dLastUpdated = .dLastUpdated
         dMarketDate = .dMarketDate
         fInterestRate = .fInterestRate
         fUnderlyingPrice = .fUnderlyingPrice

         For i = 0 To oOptionChainResult.nNumOptions - 1
            oContract = New COptionContract(.asSymbols(i), sSymbol)
            ' Takes element i of every parallel array, so each array must hold at least
            ' nNumOptions entries.
            oContract.SetData(.anUnits(i), .afBid(i), .afAsk(i), .afOpen(i), .afHigh(i), .afLow(i), .afLast(i), .afPrevClose(i), .afVolume(i), .afPrevVolume(i), .afOpenInt(i), .afIV(i), .afDelta(i), .afGamma(i), .afTheta(i), .afVega(i), .adPriceDate(i))
            lstOptionContracts.Add(oContract)
         Next
      End With

      Return lstOptionContracts
   End Function
   Friend Function DownloadOptionableHistory(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dStartDate As Date, ByVal dEndDate As Date, ByRef nNumRecs As Integer, ByRef atHistory() As TypeOptionableHistoryRecord) As Boolean
      Dim oHistory As COptionableHistoryResult

      ' Returns False on no data or an unexpected reply type; nNumRecs and atHistory are then left
      ' as the caller had them.
      If Not GetOptionableHistory(sSymbol, sCountry, sExchange, nSymbolType, dStartDate, dEndDate, oHistory) Then Return False
      With oHistory
         nNumRecs = .nNumRecs
         atHistory = .atHistory
      End With
      Return True
   End Function
   Public Function BeginGetOptionChain(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType, ByVal dMarketDate As Date, ByVal dLastUpdated As Date, ByVal oCallback As AsyncCallback, ByVal oState As Object) As IAsyncResult
      Dim ooOptionChain As New COptionChainResult(oState, oCallback)

      ' Uses the .NET thread pool, not a CThread, so there is no thread field, no abort method,
      ' and EndGetOptionChain never stops a thread. The array order must match the indices read in
      ' OptionChainThread, with the result object at index 6.
      Threading.ThreadPool.QueueUserWorkItem(AddressOf OptionChainThread, New Object() {sSymbol, sCountry, sExchange, nType, dMarketDate, dLastUpdated, ooOptionChain})

      Return ooOptionChain
   End Function
   Public Sub EndGetOptionChain(ByVal oResult As IAsyncResult, ByRef oOptionChainResult As COptionChainResult)
      ' Blocks until the worker signals completion, then hands the stored exception to
      ' CheckForError.
      If Not oResult.IsCompleted Then
         oResult.AsyncWaitHandle.WaitOne()
      End If
      CType(oResult, CNSAsyncResult).CheckForError()
      oOptionChainResult = CType(oResult, COptionChainResult)
   End Sub

   Public Sub DownloadQuoteFiles(ByVal nSymbolType As enuSymbolType, ByVal bData As Boolean, ByVal dLastCompleteDate As DateTime, ByVal dLastUpdatedDate As DateTime, ByVal dFundamentalsDate As DateTime, ByVal dFundamentalsLastUpdated As DateTime, ByVal dFundamentalsHistoryLastUpdated As DateTime, ByVal dSplitsDownloadDate As Date, ByVal colSubscriptions As CSubscriptionCollection, ByVal nNumFilesRequest As Integer, ByVal adDateRecorded() As DateTime, ByVal asFileNamesRequest() As String, ByVal anFileTypesRequest() As PrilaVik.modPrilaVikStorage.enuFileType, ByVal asReasonsRequest() As String, ByVal sPath As String, ByVal sDBVersion As String, ByVal sOSVersion As String, ByVal dDataCDDate As DateTime, ByVal bOmniDataCDInstalled As Boolean, ByVal bOmniDataFeedSelected As Boolean, ByVal nTimeout As TimeSpan,
                                 ByVal bDownloadPremiumSubscriptions As Boolean, ByVal bDownloadCurrentFundamentals As Boolean, ByVal bDownloadHistoricalFundamentals As Boolean, ByVal bDownloadOptionsModelingData As Boolean, ByVal sSubscriptionsToUpdate As String, ByRef oResult As CDownloadQuoteFilesResult)

      ' Synchronous form: the country is fixed to "US", no semaphore is taken, and the exchange
      ' runs on the caller's thread.
      oResult = New CDownloadQuoteFilesResult(Nothing, Nothing, "US", nSymbolType, bData, dLastCompleteDate, dLastUpdatedDate, dFundamentalsDate, dFundamentalsLastUpdated, dFundamentalsHistoryLastUpdated, dSplitsDownloadDate, colSubscriptions, nNumFilesRequest, adDateRecorded, asFileNamesRequest, anFileTypesRequest,
                                              asReasonsRequest, sPath, sDBVersion, sOSVersion, dDataCDDate, bOmniDataCDInstalled, bOmniDataFeedSelected, bDownloadPremiumSubscriptions, bDownloadCurrentFundamentals, bDownloadHistoricalFundamentals, bDownloadOptionsModelingData, sSubscriptionsToUpdate)
      DownloadQuoteFilesInternal(nTimeout, oResult)
   End Sub
   Public Function BeginDownloadQuoteFiles(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bData As Boolean, ByVal dLastCompleteDate As DateTime, ByVal dLastUpdatedDate As DateTime, ByVal dFundamentalsDate As DateTime, ByVal dFundamentalsLastUpdated As DateTime, ByVal dFundamentalsHistoryLastUpdated As Date, ByVal dSplitsDownloadDate As Date, ByVal colSubscriptions As CSubscriptionCollection, ByVal nNumFilesRequest As Integer, ByVal adDateRecorded() As DateTime, ByVal asFileNamesRequest() As String, ByVal anFileTypesRequest() As modPrilaVikStorage.enuFileType, ByVal asReasonsRequest() As String, ByVal sPath As String, ByVal sDBVersion As String, ByVal sOSVersion As String, ByVal dDataCDDate As DateTime, ByVal bOmniDataCDInstalled As Boolean, ByVal bOmniDataFeedSelected As Boolean, ByVal nTimeout As TimeSpan,
                                            ByVal bDownloadPremiumSubscriptions As Boolean, ByVal bDownloadCurrentFundamentals As Boolean, ByVal bDownloadHistoricalFundamentals As Boolean, ByVal bDownloadOptionsModelingData As Boolean, ByVal sSubscriptionsToUpdate As String, ByVal oCallback As AsyncCallback, ByVal oState As Object) As IAsyncResult
      ' Stops any running download and clears the previous result before a new one is stored.
      AbortDownloadQuoteFiles()

      mnDownloadTimeout = nTimeout
      moDownloadResult = New CDownloadQuoteFilesResult(oState, oCallback, sCountry, nSymbolType, bData, dLastCompleteDate, dLastUpdatedDate, dFundamentalsDate, dFundamentalsLastUpdated, dFundamentalsHistoryLastUpdated, dSplitsDownloadDate, colSubscriptions, nNumFilesRequest, adDateRecorded, asFileNamesRequest, anFileTypesRequest,
                                                       asReasonsRequest, sPath, sDBVersion, sOSVersion, dDataCDDate, bOmniDataCDInstalled, bOmniDataFeedSelected, bDownloadPremiumSubscriptions, bDownloadCurrentFundamentals, bDownloadHistoricalFundamentals, bDownloadOptionsModelingData, sSubscriptionsToUpdate)

      ' The thread receives no state: DownloadQuoteFilesThread reads mnDownloadTimeout and
      ' moDownloadResult, which is why both are assigned before it is added to the pool.
      moDownloadThread = New CThread("", "Download Quote Files", AddressOf Me.DownloadQuoteFilesThread, False)
      CThreadPool.AddThread(moDownloadThread)

      Return moDownloadResult
   End Function
   Public Sub EndDownloadQuoteFiles(ByVal oResult As IAsyncResult, ByRef oDownloadResult As CDownloadQuoteFilesResult)
      Dim bDone As Boolean

      If (moDownloadThread IsNot Nothing) AndAlso (moDownloadThread.Thread IsNot Threading.Thread.CurrentThread) Then
         ' Polls in 10 ms steps and pumps Windows messages between waits, so a UI thread stays
         ' responsive during a long download.
         Do While Not bDone
            bDone = oResult.AsyncWaitHandle.WaitOne(10, False)
            Windows.Forms.Application.DoEvents()
         Loop
      End If

      CType(oResult, CNSAsyncResult).CheckForError()
      oDownloadResult = CType(oResult, CDownloadQuoteFilesResult)
      If moDownloadThread IsNot Nothing Then
         CThreadPool.RemoveThread(moDownloadThread)
         moDownloadThread = Nothing
      End If
      ' Clears the shared field so a later Begin call starts from an empty state.
      moDownloadResult = Nothing
   End Sub
   Public Sub AbortDownloadQuoteFiles()
      If moDownloadThread IsNot Nothing Then
         moDownloadThread.StopThread()
         moDownloadThread = Nothing
      End If
      moDownloadResult = Nothing
   End Sub

   Public Sub CheckConnection(ByVal nTimeout As Integer)
      Dim ooTimeout As TimeSpan = TimeSpan.FromSeconds(nTimeout)
      Dim ooOutput As CBinaryData
      Dim ooInput As CBinaryData

      ' Both checks happen under the connection lock. If the socket has dropped while the flag
      ' still says connected, the flag is corrected before the error is raised.
      SyncLock moConnectSemaphore
         If Not mbConnected Then
            Throw GetException(New CPriviNix(enuGardaRix.enuNotConnected, "Distribution server not connected."))
         End If
         If Not moConnection.Connected Then
            mbConnected = False
            Throw GetException(New CPriviNix(enuGardaRix.enuInternetError, "Connection to distribution server lost."))
         End If
      End SyncLock

      ooInput = Nothing
      ooOutput = New CBinaryData
      ' Sends a type 15 message stamped with the current time and then peeks for up to 10 seconds.
      ' A type 9 reply is consumed. Any other reply is only peeked and so stays in the input for
      ' the next reader.
      ooOutput.Type = 15
      ooOutput.SetDate(1, Now)
      Try
         moConnection.QueueOutput(ooOutput)
         moConnection.PeekInput(TimeSpan.FromSeconds(10), ooInput)
         If (ooInput IsNot Nothing) AndAlso (ooInput.Type = 9) Then
            moConnection.Consume(ooInput.Length)
         End If
         mdLastUpdate = Now
      Catch e As Exception
         SyncLock moConnectSemaphore
            mbConnected = False
         End SyncLock
         Throw New CPriviNix("Failed to Communicate with the Distribution Server", e)
      End Try
   End Sub
#Region " Connect/DisConnect/Login/Logout "
   ''' <summary>
   ''' Worker for BeginConnect. It runs Connect with the fields BeginConnect stored, records any
   ''' error other than a thread abort in the result, then calls back and signals.
   ''' </summary>
   Protected Sub ConnectThread(ByVal oState As Object)
      Dim ooResult As CConnectResult

      ooResult = CType(oState, CConnectResult)

      Try
         Connect(msHost, mnPort, Me.mnEODMode, msUser, Me.mnTimeout, mnSrvCookie, False)
      Catch e As System.Threading.ThreadAbortException
      Catch e As Exception
         modOTError.LogException(e, False)
         ooResult.Exception = e
      End Try

      ooResult.InvokeCallback()
      ooResult.SignalCompletion()
   End Sub
   ''' <summary>
   ''' Sends the login message and waits for its reply. On success it stores the client cookie and
   ''' sets mbConnected; on a refusal it throws with the server's error code and mode.
   ''' </summary>
   Private Sub Login()
      Dim ooData As CBinaryData
      Dim ooInput As CBinaryData
      Dim eError As enuGardaRix

      ooData = New CBinaryData
      ooData.Type = 2
      ooData.SetInt(12, mnSrvCookie)
      With ooData
         ' The user name is sent encrypted with modCommGlobal.EncryptTripleDES, never as plain
         ' text.
         .SetByteArray(1, modCommGlobal.EncryptTripleDES(msUser))
         .SetString(3, PelviLix.modAppUtils.GetProductName)
         .SetString(4, PelviLix.modAppUtils.GetEXEVersion)
         .SetString(6, PelviLix.modAppUtils.GetAssemblyVersion)
         .SetByte(21, CByte(mnEODMode))
         .SetString(5, modCommDataFeed.OMNIDATA_PROTOCOL_VERSION.ToString)
      End With
      moConnection.QueueOutput(ooData)

      ' Waits for the reply using moConnectThread for sleeps; during a synchronous Connect that
      ' field may be Nothing, and GetInput then uses Thread.Sleep.
      GetInput(moConnection, mnTimeout, moConnectThread, ooInput)
      ' Byte field 20 of the reply carries the error code; enuNoError means the login was
      ' accepted.
      eError = CType(ooInput.GetByte(20), enuGardaRix)
      If eError = enuGardaRix.enuNoError Then
         ' Logout must echo this cookie later.
         mnClientCookie = ooInput.GetInt(8)
         Log("{0}: Successfully connected to the Distribution server ({1}).", mnEODMode, msHost)
         mdLastUpdate = Now
         SyncLock moConnectSemaphore
            mbConnected = True
         End SyncLock
      Else
         Throw GetException(New CPriviNix(eError, String.Format("Logon into Distribution server (Mode={0}) failed: {1}", CInt(mnEODMode), CPriviNix.ErrorCodeToString(eError))))
      End If
   End Sub
   Private Sub Logout()
      Dim ooData As CBinaryData

      ooData = New CBinaryData
      ooData.Type = 4
      ' Identifies the session to the server by the cookie received at login.
      ooData.SetInt(1, mnClientCookie)

      SyncLock moConnectSemaphore
         ' The message is only queued, and the connected flag is cleared in the same locked step.
         moConnection.QueueOutput(ooData)
         mbConnected = False
      End SyncLock
   End Sub
#End Region
   Protected Sub QuoteThread(ByVal oState As Object)
      Dim ooQuoteResult As CMultiQuoteResult

      ooQuoteResult = CType(oState, CMultiQuoteResult)

      Try
         ' When multiple clients are trying to download latest quote/backadjustment 
         ' from the server using same connection, they should block/wait until 
         ' previous client completes the download.

         If Not moDataSemaphore.WaitOne(mnTimeout, True) Then
            Throw New ApplicationException("Failed to get quotes: Timeout.")
         End If

         Try
            GetMultiQuotesInternal(ooQuoteResult)
         Finally
            moDataSemaphore.Release()
         End Try

      Catch e As Threading.ThreadAbortException
      Catch e As Exception
         modOTError.LogException(e, False)
         ooQuoteResult.Exception = e
      End Try

      ooQuoteResult.InvokeCallback()
      ooQuoteResult.SignalCompletion()
   End Sub
   ''' <summary>
   ''' Requests all quotes in one exchange, then ORs the per-symbol flags. For flags {False, True,
   ''' False} the result is True; it is False only when every symbol failed or there are no symbols.
   ''' </summary>
   Friend Function GetMultiQuotesInternal(ByRef oQuote As CMultiQuoteResult) As Boolean
      Dim i As Integer

      GetMultiQuotes(oQuote)
      For i = 0 To oQuote.nNumSymbols - 1
         GetMultiQuotesInternal = GetMultiQuotesInternal Or oQuote.abSuccess(i)
      Next i
   End Function
   ''' <summary>
   ''' Single-symbol quote sent as a type 14 request. Unlike GetQuote, it does not wait on
   ''' moDataSemaphore.
   ''' </summary>
   Public Sub GetQuoteDirect(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dQuoteDate As Date, ByRef oQuote As CSingleQuoteResult)
      Dim ooQuote As CBinaryData
      Dim ooInput As CBinaryData
      Dim eError As enuGardaRix
      Dim sMsg As String
      Dim nIndx As Integer

      ooQuote = New CBinaryData

      ' Cleared first, so any path that throws leaves the quote marked as not successful.
      oQuote.bSuccess = False

      ooQuote.Type = 14

      ooQuote.SetString(1, sSymbol)
      ooQuote.SetString(2, sCountry)
      ooQuote.SetString(3, sExchange)
      ooQuote.SetByte(4, CByte(nSymbolType))
      ooQuote.SetDate(5, dQuoteDate)

      moConnection.QueueOutput(ooQuote)
      ' FlushOutput sends the queued request at once instead of waiting for later output.
      moConnection.FlushOutput()

      GetInput(moConnection, mnTimeout, moQuoteThread, ooInput)
      If ooInput.Type = 1 Then
         eError = CType(ooInput.GetByte(1), enuGardaRix)
         sMsg = ooInput.GetString(2)
         ' For these two codes the server's message is cut at its first colon before logging. For
         ' example, "XYZ: not found" is logged as "XYZ". A colon at position 0 keeps the whole
         ' message, because only nIndx > 0 trims.
         If eError = enuGardaRix.enuInvalidSymbol Or eError = enuGardaRix.enuNoDataAvailable Then
            nIndx = sMsg.IndexOf(":"c)
            If nIndx > 0 Then
               sMsg = sMsg.Substring(0, nIndx)
            End If
            Log("{0}: No quote available - {1}", sSymbol, sMsg)
            oQuote.bSuccess = False
            Exit Sub
         Else
            ' Any other server error becomes an exception prefixed with the host.
            Throw GetException(New CPriviNix(eError, sMsg))
         End If
      Else
         With oQuote
            .bSuccess = True
            .fOpen = ooInput.GetSingle(6)
            .fHigh = ooInput.GetSingle(7)
            .fLow = ooInput.GetSingle(8)
            .fClose = ooInput.GetSingle(9)
            .fVolume = ooInput.GetSingle(10)
            .fOpenInt = ooInput.GetSingle(12)
            ' Bid and ask are optional reply fields; when absent they are set to 0 instead of
            ' keeping old values.
            If ooInput.ContainsSingle(13) Then .fBid = ooInput.GetSingle(13) Else .fBid = 0
            If ooInput.ContainsSingle(14) Then .fAsk = ooInput.GetSingle(14) Else .fAsk = 0
         End With
      End If
   End Sub
   ''' <summary>
   ''' Builds one type 18 request for all symbols and copies the reply's arrays into the result. An
   ''' error reply throws with the server's code.
   ''' </summary>
   Private Sub GetMultiQuotes(ByVal oQuote As CMultiQuoteResult)
      Dim oData As New CBinaryData
      Dim oInput As CBinaryData
      Dim eError As enuGardaRix
      Dim sMsg As String
      Dim abSuccess() As Byte
      Dim i As Integer
      ' One byte per symbol holds the symbol type, because the request carries types as a byte
      ' array.
      Dim abNoTypes(oQuote.nNumSymbols - 1) As Byte

      With oQuote
         For i = 0 To .nNumSymbols - 1
            ' Every flag is reset before sending, so a failed exchange leaves all symbols
            ' unsuccessful.
            .abSuccess(i) = False
            abNoTypes(i) = CByte(.anType(i))
         Next i
      End With

      oData.Type = 18
      oData.SetInt(1, oQuote.nNumSymbols)
      oData.SetStringArray(2, oQuote.asSymbol)
      oData.SetStringArray(3, oQuote.asCountry)
      oData.SetStringArray(4, oQuote.asExchange)
      oData.SetByteArray(5, abNoTypes)
      oData.SetDateArray(16, oQuote.adQuoteDate)

      moConnection.QueueOutput(oData)
      moConnection.FlushOutput()

      ' Uses a fixed three-minute wait rather than mnTimeout, because a multi-symbol request can
      ' take longer.
      GetInput(moConnection, TimeSpan.FromMinutes(3), moQuoteThread, oInput)

      If oInput.Type = 1 Then
         eError = CType(oInput.GetByte(1), enuGardaRix)
         sMsg = oInput.GetString(2)
         Throw GetException(New CPriviNix(eError, sMsg))
      Else
         abSuccess = oInput.GetByteArray(7)

         With oQuote
            For i = 0 To .nNumSymbols - 1
               ' Each nonzero byte marks success: {1, 0, 1} gives True, False, True. The reply
               ' array must have at least nNumSymbols entries.
               .abSuccess(i) = abSuccess(i) <> 0
            Next i
            ' These assignments replace the preallocated arrays with whatever length the server
            ' sent.
            .afOpen = oInput.GetSingleArray(8)
            .afHigh = oInput.GetSingleArray(9)
            .afLow = oInput.GetSingleArray(10)
            .afClose = oInput.GetSingleArray(11)
            .afVolume = oInput.GetSingleArray(12)

            ' Bid and ask arrays are optional; when absent, the zero-filled arrays from the
            ' constructor remain.
            If oInput.ContainsSingleArray(14) Then .afBid = oInput.GetSingleArray(14)
            If oInput.ContainsSingleArray(15) Then .afAsk = oInput.GetSingleArray(15)
         End With
      End If
   End Sub

   ''' <summary>
   ''' Worker for BeginGetOptionChain. It unpacks the parameter array, fetches the chain under
   ''' moDataSemaphore, and always finishes by calling back and signalling, including on the exit
   ''' and error paths.
   ''' </summary>
   Protected Sub OptionChainThread(ByVal oParams As Object)
      Dim aoParams() As Object
      Dim ooChain As COptionChainResult

      aoParams = CType(oParams, Object())
      ooChain = CType(aoParams(6), COptionChainResult)

      Try
         ' Application exit is checked both before and after the possibly long semaphore wait, so
         ' a pending chain request gives up quietly during shutdown.
         If PelviLix.modUtilityMain.goGlobals.gbExit Then
            Log("Exiting option chain update thread due to application exit...")
         Else
            If Not moDataSemaphore.WaitOne(mnTimeout, True) Then
               Throw New ApplicationException("Failed to retried the option's chain: Timeout.")
            End If

            If PelviLix.modUtilityMain.goGlobals.gbExit Then
               Log("Exiting option chain update thread due to application exit...")
            Else
               Try
                  GetOptionChain(CStr(aoParams(0)), CStr(aoParams(1)), CStr(aoParams(2)), CType(aoParams(3), enuSymbolType), CDate(aoParams(4)), CDate(aoParams(5)), ooChain)
               Finally
                  moDataSemaphore.Release()
               End Try
            End If
         End If

         ' Reached also on the exit paths, so the callback then sees an empty chain with no
         ' exception.
         ooChain.InvokeCallback()
         ooChain.SignalCompletion()
      Catch e As Threading.ThreadAbortException
      Catch e As Exception
         modOTError.LogException(e, False)
         ' Storing the error and calling back are themselves guarded, so a failing callback is
         ' logged instead of escaping the pool thread.
         Try
            ooChain.Exception = e
            ooChain.InvokeCallback()
            ooChain.SignalCompletion()
         Catch e2 As Exception
            modOTError.LogException(e2, False)
         End Try
      End Try
   End Sub
   ''' <summary>
   ''' Sends a type 19 request and fills oOptionChain from the reply. An invalid-symbol or no-data
   ''' reply is logged and leaves the result untouched. Other server errors throw, and reply types
   ''' other than 1 and 19 are ignored.
   ''' </summary>
   Private Sub GetOptionChain(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dChainDate As Date, ByVal dLastUpdated As Date, ByRef oOptionChain As COptionChainResult)
      Dim oRequest As CBinaryData
      Dim oResponse As CBinaryData
      Dim eError As enuGardaRix
      Dim sMsg As String
      Dim nIndx As Integer

      oRequest = New CBinaryData
      oRequest.Type = 19
      oRequest.SetString(1, sSymbol)
      oRequest.SetString(2, sCountry)
      oRequest.SetString(3, sExchange)
      oRequest.SetByte(4, CByte(nSymbolType))
      ' The caller's chain date and last-updated date are sent in fields 5 and 6 of the request.
      oRequest.SetDate(5, dChainDate)
      oRequest.SetDate(6, dLastUpdated)
      moConnection.QueueOutput(oRequest)
      moConnection.FlushOutput()

      ' No thread is passed, because this runs on a pool thread or the caller's thread; waits
      ' therefore use Thread.Sleep.
      GetInput(moConnection, mnTimeout, Nothing, oResponse)
      ' A null reply gets a dedicated message, unlike the other reply readers, which read Type
      ' directly.
      If oResponse Is Nothing Then
         Throw New ApplicationException(String.Format("{0}: Failed to download the option chain. The server returned invalid response (null)", sSymbol))
      ElseIf oResponse.Type = 1 Then
         eError = CType(oResponse.GetByte(1), enuGardaRix)
         sMsg = oResponse.GetString(2)
         If eError = enuGardaRix.enuInvalidSymbol Or eError = enuGardaRix.enuNoDataAvailable Then
            nIndx = sMsg.IndexOf(":"c)
            If nIndx > 0 Then
               ' Here the logged symbol is replaced with the text before the first colon of the
               ' server message. For "ABC: none", the log line starts with "ABC".
               sSymbol = sMsg.Substring(0, nIndx)
            End If
            Log("{0}: No OptionChain available - {1}", sSymbol, sMsg)
            Exit Sub
         Else
            Throw GetException(New CPriviNix(eError, sMsg))
         End If
      ElseIf oResponse.Type = 19 Then
         With oOptionChain
            .dLastUpdated = oResponse.GetDate(6)
            .dMarketDate = oResponse.GetDate(5)
            .nNumOptions = oResponse.GetInt(7)
            .asSymbols = oResponse.GetStringArray(8)
            .anUnits = oResponse.GetShortArray(10)
            .afBid = oResponse.GetSingleArray(11)
            .afAsk = oResponse.GetSingleArray(12)
            .afOpen = oResponse.GetSingleArray(13)
            .afHigh = oResponse.GetSingleArray(14)
            .afLow = oResponse.GetSingleArray(15)
            .afLast = oResponse.GetSingleArray(16)
            .afPrevClose = oResponse.GetSingleArray(17)
            .afVolume = oResponse.GetSingleArray(18)
            .afPrevVolume = oResponse.GetSingleArray(27)
            .afOpenInt = oResponse.GetSingleArray(19)
            .afIV = oResponse.GetSingleArray(20)
            .afDelta = oResponse.GetSingleArray(21)
            .afGamma = oResponse.GetSingleArray(22)
            .afTheta = oResponse.GetSingleArray(23)
            .afVega = oResponse.GetSingleArray(24)
            .adPriceDate = oResponse.GetDateArray(26)
            ' Each side's IV model arrives as eight doubles in a fixed order: A, B, C, D, E,
            ' average, volume sum, open-interest sum. Calls are in field 28 and puts in field 29,
            ' so both arrays need at least eight entries.
            If oResponse.ContainsDoubleArray(28) Then
               Dim adIVParams() As Double
               adIVParams = oResponse.GetDoubleArray(28)
               .CallParams.IVA = adIVParams(0)
               .CallParams.IVB = adIVParams(1)
               .CallParams.IVC = adIVParams(2)
               .CallParams.IVD = adIVParams(3)
               .CallParams.IVE = adIVParams(4)
               .CallParams.IVAvg = adIVParams(5)
               .CallParams.VolSum = adIVParams(6)
               .CallParams.OISum = adIVParams(7)

               adIVParams = oResponse.GetDoubleArray(29)

               .PutParams.IVA = adIVParams(0)
               .PutParams.IVB = adIVParams(1)
               .PutParams.IVC = adIVParams(2)
               .PutParams.IVD = adIVParams(3)
               .PutParams.IVE = adIVParams(4)
               .PutParams.IVAvg = adIVParams(5)
               .PutParams.VolSum = adIVParams(6)
               .PutParams.OISum = adIVParams(7)

               ' Underlying price and interest rate are read only inside this branch, so chains
               ' without field 28 report 0 for both.
               .fUnderlyingPrice = oResponse.GetSingle(30)
               .fInterestRate = oResponse.GetSingle(31)
            End If
         End With
      End If
   End Sub
   ''' <summary>
   ''' Worker for BeginGetHistory. It runs GetHistoryInternal under moDataSemaphore and stores any
   ''' error other than a thread abort in the result before calling back.
   ''' </summary>
   Protected Sub HistoryThread(ByVal oState As Object)
      Dim ooHistoryResult As CHistoryResult

      ooHistoryResult = CType(oState, CHistoryResult)

      Try
         If Not moDataSemaphore.WaitOne(mnTimeout, True) Then
            Throw New ApplicationException("Failed to update the history: Timeout.")
         End If

         Try
            GetHistoryInternal(ooHistoryResult)
         Finally
            moDataSemaphore.Release()
         End Try
      Catch e As System.Threading.ThreadAbortException
      Catch e As Exception
         modOTError.LogException(e, False)
         ooHistoryResult.Exception = e
      End Try

      ooHistoryResult.InvokeCallback()
      ooHistoryResult.SignalCompletion()
   End Sub
   ''' <summary>
   ''' Sends a type 13 request and reads the bars. It returns False for no data, an unexpected reply
   ''' type or zero records, and throws for other server errors.
   ''' </summary>
   Private Function GetHistoryInternal(ByRef oHistory As CHistoryResult) As Boolean
      Dim ooOutput As New CBinaryData
      Dim ooInput As CBinaryData
      Dim eError As enuGardaRix

      ooOutput.Type = 13
      ooOutput.SetString(1, oHistory.sSymbol)
      ooOutput.SetString(2, oHistory.sCountry)
      ooOutput.SetString(3, oHistory.sExchange)
      ooOutput.SetByte(4, CByte(oHistory.nType))
      ooOutput.SetDate(6, oHistory.dStartDate)
      ooOutput.SetDate(7, oHistory.dEndDate)

      moConnection.QueueOutput(ooOutput)
      moConnection.FlushOutput()

      GetInput(moConnection, mnTimeout, moHistThread, ooInput)

      ' The count is zeroed before the error is examined, so an error reply never leaves a stale
      ' record count.
      If ooInput.Type = 1 Then
         oHistory.nNumRecs = 0

         eError = CType(ooInput.GetByte(1), enuGardaRix)
         If eError = enuGardaRix.enuInvalidSymbol Or eError = enuGardaRix.enuNoDataAvailable Then
            Log("{0}: No historical data available - {1}", oHistory.sSymbol, ooInput.GetString(2))
            Return False
         Else
            Throw GetException(New CPriviNix(eError, ooInput.GetString(2)))
         End If
      ElseIf ooInput.Type <> 13 Then
         Return False
      End If

      With oHistory
         ' The reply's reload flag is copied into bReload as True for any nonzero byte.
         .bReload = ooInput.GetByte(5) <> 0
         .nNumRecs = ooInput.GetShort(8)
         ' With zero records the arrays are left as they were and False is returned.
         If .nNumRecs = 0 Then
            Return False
         Else
            .adDate = ooInput.GetDateArray(9)
            .afOpen = ooInput.GetSingleArray(10)
            .afHigh = ooInput.GetSingleArray(11)
            .afLow = ooInput.GetSingleArray(12)
            .afClose = ooInput.GetSingleArray(13)
            .afVolume = ooInput.GetSingleArray(14)
            Return True
         End If
      End With
   End Function
   ''' <summary>
   ''' Worker for BeginGetOptionableHistory. It unpacks the seven-element array in the order
   ''' BeginGetOptionableHistory packed it and otherwise follows the same semaphore, callback and
   ''' error pattern as OptionChainThread.
   ''' </summary>
   Protected Sub OptionableHistoryThread(ByVal oParams As Object)
      Dim aoParams() As Object
      Dim oOptionableHistory As COptionableHistoryResult

      aoParams = CType(oParams, Object())
      oOptionableHistory = CType(aoParams(6), COptionableHistoryResult)

      Try
         If Not moDataSemaphore.WaitOne(mnTimeout, True) Then
            Throw New ApplicationException("Failed to update the optionable history: Timeout.")
         End If

         Try
            ' DirectCast works on index 3 because the array holds the boxed enuSymbolType value
            ' itself.
            GetOptionableHistoryInternal(CStr(aoParams(0)), CStr(aoParams(1)), CStr(aoParams(2)), DirectCast(aoParams(3), enuSymbolType), CDate(aoParams(4)), CDate(aoParams(5)), oOptionableHistory)
         Finally
            moDataSemaphore.Release()
         End Try

         oOptionableHistory.InvokeCallback()
         oOptionableHistory.SignalCompletion()
      Catch e As Threading.ThreadAbortException
      Catch e As Exception
         modOTError.LogException(e, False)
         Try
            oOptionableHistory.Exception = e
            oOptionableHistory.InvokeCallback()
            oOptionableHistory.SignalCompletion()
         Catch e2 As Exception
            modOTError.LogException(e2, False)
         End Try
      End Try
   End Sub
   ''' <summary>
   ''' Sends a type 20 request and converts the reply's column arrays into one
   ''' TypeOptionableHistoryRecord per date. Its return and error rules match GetHistoryInternal.
   ''' </summary>
   Private Function GetOptionableHistoryInternal(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dStartDate As Date, ByVal dEndDate As Date, ByRef oHistory As COptionableHistoryResult) As Boolean
      Dim ooOutput As New CBinaryData
      Dim ooInput As CBinaryData
      Dim eError As enuGardaRix
      Dim adDates() As DateTime
      Dim afInterestRate(), afCallsIVA() As Single, afCallsIVB() As Single, afCallsIVC() As Single, afCallsIVD() As Single, afCallsIVE() As Single, afCallsAVG() As Single
      Dim afPutsIVA() As Single, afPutsIVB() As Single, afPutsIVC() As Single, afPutsIVD() As Single, afPutsIVE() As Single, afPutsAVG() As Single
      Dim afCallsVolSum() As Single, afCallsOisum() As Single, afPutsVolSum() As Single, afPutsOIsum() As Single

      ooOutput.Type = 20
      ooOutput.SetString(1, sSymbol)
      ooOutput.SetString(2, sCountry)
      ooOutput.SetString(3, sExchange)
      ooOutput.SetByte(4, CByte(nSymbolType))
      ooOutput.SetDate(6, dStartDate)
      ooOutput.SetDate(7, dEndDate)

      moConnection.QueueOutput(ooOutput)
      moConnection.FlushOutput()

      GetInput(moConnection, mnTimeout, moHistThread, ooInput)
      If ooInput.Type = 1 Then
         oHistory.nNumRecs = 0

         eError = CType(ooInput.GetByte(1), enuGardaRix)
         If eError = enuGardaRix.enuInvalidSymbol Or eError = enuGardaRix.enuNoDataAvailable Then
            Log("{0}: No optionable historical data available - {1}", sSymbol, ooInput.GetString(2))
            Return False
         Else
            Throw GetException(New CPriviNix(eError, ooInput.GetString(2)))
         End If
      ElseIf ooInput.Type <> 20 Then
         Return False
      End If

      With oHistory
         .bReload = ooInput.GetByte(5) <> 0
         ' Unlike daily history, the record count here is a full Integer.
         .nNumRecs = ooInput.GetInt(8)
         If .nNumRecs = 0 Then
            Return False
         Else
            adDates = ooInput.GetDateArray(9)

            afInterestRate = ooInput.GetSingleArray(10)
            afCallsIVA = ooInput.GetSingleArray(11)
            afCallsIVB = ooInput.GetSingleArray(12)
            afCallsIVC = ooInput.GetSingleArray(13)
            afCallsIVD = ooInput.GetSingleArray(14)
            afCallsIVE = ooInput.GetSingleArray(15)
            afCallsAVG = ooInput.GetSingleArray(16)
            afPutsIVA = ooInput.GetSingleArray(17)
            afPutsIVB = ooInput.GetSingleArray(18)
            afPutsIVC = ooInput.GetSingleArray(19)
            afPutsIVD = ooInput.GetSingleArray(20)
            afPutsIVE = ooInput.GetSingleArray(21)
            afPutsAVG = ooInput.GetSingleArray(22)
            ' Only index symbols carry volume and open-interest sums: calls in fields 24 and 26,
            ' puts in 25 and 27. For other types those record members keep their defaults.
            If nSymbolType = enuSymbolType.enuIndex Then
               afCallsVolSum = ooInput.GetSingleArray(24)
               afCallsOisum = ooInput.GetSingleArray(26)
               afPutsVolSum = ooInput.GetSingleArray(25)
               afPutsOIsum = ooInput.GetSingleArray(27)
            End If

            ' Every column array must hold at least nNumRecs entries, because each record reads
            ' element i of all of them.
            ReDim .atHistory(.nNumRecs - 1)
            For i As Integer = 0 To .nNumRecs - 1
               .atHistory(i).Date = adDates(i)
               .atHistory(i).fInterestRate = afInterestRate(i)
               .atHistory(i).tParamsCalls.IVA = afCallsIVA(i)
               .atHistory(i).tParamsCalls.IVB = afCallsIVB(i)
               .atHistory(i).tParamsCalls.IVC = afCallsIVC(i)
               .atHistory(i).tParamsCalls.IVD = afCallsIVD(i)
               .atHistory(i).tParamsCalls.IVE = afCallsIVE(i)
               .atHistory(i).tParamsCalls.IVAvg = afCallsAVG(i)
               .atHistory(i).tParamsPuts.IVA = afPutsIVA(i)
               .atHistory(i).tParamsPuts.IVB = afPutsIVB(i)
               .atHistory(i).tParamsPuts.IVC = afPutsIVC(i)
               .atHistory(i).tParamsPuts.IVD = afPutsIVD(i)
               .atHistory(i).tParamsPuts.IVE = afPutsIVE(i)
               .atHistory(i).tParamsPuts.IVAvg = afPutsAVG(i)

               If nSymbolType = enuSymbolType.enuIndex Then
                  .atHistory(i).tParamsCalls.VolSum = afCallsVolSum(i)
                  .atHistory(i).tParamsCalls.OISum = afCallsOisum(i)
                  .atHistory(i).tParamsPuts.VolSum = afPutsVolSum(i)
                  .atHistory(i).tParamsPuts.OISum = afPutsOIsum(i)
               End If
            Next
            Return True
         End If
      End With
   End Function

   ''' <summary>
   ''' Worker for BeginDownloadQuoteFiles. All of its input comes from the shared fields rather than
   ''' from a thread argument.
   ''' </summary>
   Protected Sub DownloadQuoteFilesThread()
      Try
         DownloadQuoteFilesInternal(mnDownloadTimeout, moDownloadResult)
      Catch e As System.Threading.ThreadAbortException
         ' A thread abort is recorded as a user abort and completion is signalled here. The
         ' runtime re-raises ThreadAbortException at the end of this Catch block unless the abort
         ' is reset, so the lines after the Try are not relied on for this case.
         moDownloadResult.Exception = New CPriviNix(enuGardaRix.enuUserAbort)
         moDownloadResult.SignalCompletion()
      Catch e As Exception
         moDownloadResult.Exception = e
      End Try

      moDownloadResult.InvokeCallback()
      moDownloadResult.SignalCompletion()
   End Sub
   ''' <summary>
   ''' Sends one update command describing the local database state: dates, subscriptions, requested
   ''' files and options. The server answers with new dates, the new subscription list and a file
   ''' count. The files then arrive one after another and are saved into sPath, and zip files are
   ''' extracted there and deleted.
   ''' </summary>
   Public Sub DownloadQuoteFilesInternal(ByVal nTimeout As TimeSpan, ByRef oResult As CDownloadQuoteFilesResult)
      Dim ooOutput As New CBinaryData
      Dim ooInput As CBinaryData
      Dim sFileName As String
      Dim bZip As Boolean
      Dim nIndx As Integer
      Dim sFor As String
      Dim anFileTypes() As Byte
      Dim nNoSubs As Integer
      Dim asSubNames() As String
      Dim adSubMarketDates() As DateTime
      Dim adSubUpdateDates() As DateTime

      sFor = SymbolTypeToListEx(oResult.nSymbolType)
      Log(sFor & ": Start Downloading Updated Files...")

      With oResult
         nNoSubs = .colSubscriptions.Count
         ' With zero subscriptions, ReDim(-1) gives empty arrays and the loop does not run.
         ReDim asSubNames(nNoSubs - 1), adSubMarketDates(nNoSubs - 1), adSubUpdateDates(nNoSubs - 1)
         For nIndx = 0 To .colSubscriptions.Count - 1
            asSubNames(nIndx) = .colSubscriptions(nIndx).Name
            adSubMarketDates(nIndx) = .colSubscriptions(nIndx).MarketDate
            adSubUpdateDates(nIndx) = .colSubscriptions(nIndx).LastUpdated
         Next nIndx

         With ooOutput
            ' bData selects the command: a data update when True, a subscriptions-only update when
            ' False.
            .Type = CByte(DirectCast(IIf(oResult.bData, modCommDataFeed.enuDataCommand.enuDataUpdate, modCommDataFeed.enuDataCommand.enuSubscriptionsUpdate), modCommDataFeed.enuDataCommand))
            .SetString(0, oResult.sCountry)
            .SetByte(1, CByte(oResult.nSymbolType))
            ' Some servers will not be able to get a quote before local market close.
            ' For the first update for a day, set the latest market date from the previous day
            ' so quote history will be updated for the previous day by the server
            If (oResult.nSymbolType = enuSymbolType.enuNasdaq) AndAlso (oResult.dQuotesCompleteDate = Now.Date) AndAlso (Now.TimeOfDay < New TimeSpan(17, 15, 0)) Then
               .SetDate(2, oResult.dQuotesCompleteDate.AddDays(-1))
            Else
               .SetDate(2, oResult.dQuotesCompleteDate)
            End If
            .SetDate(3, oResult.dQuotesLastUpdated)   'Date quote was updated in db is being used to identify the quote update point which is one day before the oData.Date returned by the Disrt server.
            .SetDate(13, oResult.dFundamentalsDate)
            .SetDate(14, oResult.dFundamentalsLastUpdated)
            .SetDate(27, oResult.dFundamentalsHistoryLastUpdated)
            ' Subscription arrays are added only when the count is nonzero; the count field itself
            ' is always sent.
            .SetShort(20, CShort(nNoSubs))
            If nNoSubs <> 0 Then
               .SetStringArray(21, asSubNames)
               .SetDateArray(22, adSubMarketDates)
               .SetDateArray(23, adSubUpdateDates)
            End If
            .SetDate(17, oResult.dDataCDDate)
            .SetString(15, oResult.sDBVersion)
            .SetString(16, oResult.sOSVersion)
            .SetShort(4, CShort(oResult.nNumFilesRequest))
            ' Requested files are described by parallel arrays, each needing at least
            ' nNumFilesRequest entries. File types are narrowed to bytes one by one because the
            ' message carries them as a byte array.
            If oResult.nNumFilesRequest > 0 Then
               .SetDateArray(5, oResult.adDateRecorded)
               .SetStringArray(6, oResult.asFileNamesRequest)
               .SetStringArray(9, oResult.asReasonsRequest)
               ReDim anFileTypes(oResult.nNumFilesRequest - 1)
               For nIndx = 0 To oResult.nNumFilesRequest - 1
                  anFileTypes(nIndx) = CByte(oResult.anFileTypesRequest(nIndx))
               Next nIndx
               .SetByteArray(8, anFileTypes)
            End If
            ' CByte on a Boolean gives 255 for True and 0 for False, so these flags go out as 255
            ' or 0.
            .SetByte(24, CByte(oResult.bOmniDataInstalled))
            .SetByte(25, CByte(oResult.bOmniDataFeedSelected))
            ' Date.MinValue means "no splits date", and the field is then left out of the request.
            If oResult.dSplitsDownloadDate <> Date.MinValue Then
               .SetDate(26, oResult.dSplitsDownloadDate)
            End If
            .SetByte(28, CByte(oResult.bDownloadPremiumSubscriptions))
            .SetByte(29, CByte(oResult.bDownloadCurrentFundamentals))
            .SetByte(30, CByte(oResult.bDownloadHistoricalFundamentals))
            .SetByte(31, CByte(oResult.bDownloadOptionsModelingData))
            .SetString(32, oResult.sSubscriptionsToUpdate)
         End With
      End With
      moConnection.QueueOutput(ooOutput)
      moConnection.FlushOutput()

      GetInput(moConnection, nTimeout, moDownloadThread, ooInput)


      ' An error reply is turned into an exception that keeps the server's error code and message.
      If ooInput.Type = 1 Then
         Throw GetException(New CPriviNix(CType(ooInput.GetByte(1), enuGardaRix),
                            ooInput.GetString(2)))
      Else
         With oResult
            .nNumFiles = ooInput.GetInt(10)

            ' With no files, the method returns before touching the result's dates or
            ' subscriptions and before the final success log.
            If .nNumFiles = 0 Then
               Log("No Updated Files to Download.")
               Return
            Else
               Log("Downloading {0} Updated Files...", .nNumFiles)
            End If

            .dQuotesCompleteDate = ooInput.GetDate(2)
            .dQuotesLastUpdated = ooInput.GetDate(3)

            ' When fields are missing, 1/1/1900 is used for the fundamentals and
            ' fundamentals-history dates, and the fundamentals last-updated date falls back to the
            ' fundamentals date.
            If ooInput.FindDate(13) Then
               .dFundamentalsDate = ooInput.GetDate(13)
            Else
               .dFundamentalsDate = #1/1/1900#
            End If

            If ooInput.FindDate(14) Then
               .dFundamentalsLastUpdated = ooInput.GetDate(14)
            Else
               .dFundamentalsLastUpdated = .dFundamentalsDate
            End If

            If ooInput.FindDate(27) Then
               .dFundamentalsHistoryLastUpdated = ooInput.GetDate(27)
            Else
               .dFundamentalsHistoryLastUpdated = #1/1/1900#
            End If

            ' The caller's collection is cleared and rebuilt from the server's list; when the
            ' server sends zero subscriptions it ends up empty.
            .colSubscriptions.Clear()
            nNoSubs = ooInput.GetShort(20)
            If nNoSubs <> 0 Then
               asSubNames = ooInput.GetStringArray(21)
               adSubMarketDates = ooInput.GetDateArray(22)
               adSubUpdateDates = ooInput.GetDateArray(23)
               For nIndx = 0 To nNoSubs - 1
                  .colSubscriptions.Add(New CSubscription(asSubNames(nIndx), adSubMarketDates(nIndx), adSubUpdateDates(nIndx)))
               Next nIndx
            End If

            ' The total is reset for each download. mlNumBytesReceived is added after each file,
            ' so progress events stay cumulative across files.
            mlTotalBytes = ooInput.GetInt(11)
            mlTotalBytesReceived = 0

            For nIndx = 0 To .nNumFiles - 1
               Log("Downloading file {0}...", nIndx + 1)
               ' ReceiveFile returns the file's name and whether it is zipped through its ByRef
               ' arguments; files are received strictly in order.
               moConnection.ReceiveFile(.sPath, nTimeout, sFileName, bZip)
               Log("File {0} ({1} bytes) successfully downloaded.", sFileName, mlNumBytesReceived)

               mlTotalBytesReceived += mlNumBytesReceived
               If bZip Then
                  ' LocalFilePath checks that the server-supplied name resolves inside sPath
                  ' before the file is unzipped and deleted.
                  Dim sLocalFile As String = LocalFilePath(.sPath, sFileName)
                  Log("Unzipping file {0}...", sFileName)
                  CZip.UnZip(sLocalFile, .sPath)
                  IO.File.Delete(sLocalFile)
                  Log("File {0} successfully unzipped.", sFileName)
               End If
            Next
         End With
      End If

      Log(sFor & ": Successfully Downloaded {0} Updated Files.", oResult.nNumFiles)

      Exit Sub
   End Sub
   ''' <summary>
   ''' Waits for the next reply on oConn and returns it in oInput. Type 9 messages are discarded and
   ''' waiting continues. It throws on disconnect or timeout, and on timeout it disconnects first.
   ''' If the application is exiting, oInput stays Nothing.
   ''' </summary>
   Private Sub GetInput(ByVal oConn As CConnection, ByVal nTimeout As TimeSpan, ByVal oThread As CThread, ByRef oInput As CBinaryData)
      ' The start time is taken before the lock is requested, so time spent waiting for moSyncLock
      ' counts against nTimeout. With 30 seconds allowed and 10 spent waiting for the lock, 20
      ' remain for the reply.
      Dim nStartTime As Date = Now

      oInput = Nothing

      ' The writer lock is held for the whole wait and read, and the Finally block releases it
      ' even when a timeout or disconnect exception is thrown.
      moSyncLock.AcquireWriterLock()
      Try
         Do While Not PelviLix.modUtilityMain.goGlobals.gbExit
            Do While (Not oConn.HasPendingCommData) And Not PelviLix.modUtilityMain.goGlobals.gbExit
               If Not oConn.Connected Then
                  Throw GetException(New CPriviNix(enuGardaRix.enuServerDisconnect, "Disconnected from Distribution server."))
               ElseIf nTimeout < Date.Now.Subtract(nStartTime) Then
                  ' The session is dropped before the timeout is reported, so a late reply cannot
                  ' be taken as the answer to a later request.
                  Disconnect(False)
                  Throw GetException(New CPriviNix(enuGardaRix.enuTimeout, "Timeout:  No data received from the Distribution server."))
               End If
               oConn.AcceptInput(1000)
               ' Pumping Windows messages and sleeping 1 ms per pass keeps the loop from blocking
               ' a UI thread or spinning the CPU.
               Windows.Forms.Application.DoEvents()
               If oThread Is Nothing Then
                  System.Threading.Thread.Sleep(1)
               Else
                  oThread.Sleep(1)
               End If
            Loop
            ' When the connection yields no message, the method returns with whatever GetInput
            ' left in oInput.
            If Not oConn.GetInput(oInput, True) Then Exit Sub
            If oInput.Type <> 9 Then Exit Sub
         Loop
      Finally
         moSyncLock.ReleaseWriterLock()
      End Try
   End Sub


   ''' <summary>
   ''' Rejects file names whose full path resolves outside the base folder. With base "C:\Data",
   ''' "q.zip" passes, but "..\q.zip" resolves to "C:\q.zip" and throws. The returned path is the
   ''' unnormalised concatenation, not the checked full path.
   ''' </summary>
   Private Function LocalFilePath(ByVal sBasePath As String, ByVal sFileName As String) As String
      Dim sBase As String = IO.Path.GetFullPath(sBasePath & "\")
      Dim sFull As String = IO.Path.GetFullPath(sBasePath & "\" & sFileName)

      If Not sFull.StartsWith(sBase, StringComparison.OrdinalIgnoreCase) Then
         Throw New ApplicationException(String.Format("Invalid file name received from the Distribution server: {0}", sFileName))
      End If
      Return sBasePath & "\" & sFileName
   End Function

   ''' <summary>
   ''' Prefixes the host to the message: with host "srv", "Timeout" becomes "srv: Timeout".
   ''' </summary>
   Private Function GetException(ByVal e As Exception) As System.Exception
      ' A CPriviNix inner exception passes its class, category and error code on to the new one.
      Return New CPriviNix(msHost & ": " & e.Message, e)
   End Function

   Public Function VendorSymbol(ByVal sSymbol As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As String
      ' The country passed on is always "US", whatever market the caller works with.
      Return modGeneral.VendorSymbol(sSymbol, "US", sExchange, nSymbolType)
   End Function

   ''' <summary>
   ''' Example: with an announced total of 1000 bytes, file 1 reporting 400 raises (1000, 400).
   ''' After file 1, mlTotalBytesReceived is 400, and file 2 reporting 250 then raises (1000, 650).
   ''' </summary>
   Private Sub moConnection_FileReceiveProgress(ByVal oSender As Object, ByVal lTotalBytes As Long, ByVal lNumBytesTransfered As Long) Handles moConnection.FileReceiveProgress
      mlNumBytesReceived = lNumBytesTransfered
      RaiseEvent TransferProgress(Me, mlTotalBytes, mlTotalBytesReceived + lNumBytesTransfered)
   End Sub
End Class
