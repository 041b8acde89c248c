' Refreshes earnings dates from a web service into the symbols database, exports stored daily
' history to per-symbol folders through a converter, rebuilds corrupted scan-cache entries, and
' drives the history update. UpdateHistory walks each valid symbol type and hands it to
' UpdateHistoryForSymbolType, which temporarily overrides the global scan entitlement. The
' distribution download runs DownloadOmniData, then BeginDownload, then EndDownload on one state
' object. That object is kept in moActiveDownload, with the progress form in moFrm, so
' AbortDownloadDalriza can cancel the transfer from the form and EndDownload can release it.
' BeginDownload returns the state object rather than the connection's result, and both EndDownload
' and CallBackBatchDownload cast it back.
Option Strict Off
Option Explicit On

Imports CallaRo
Imports PelviLix
Imports System.IO
Imports VeltaDor
Imports System.Threading

Partial Public Class CBatchDownload
    Implements IOmniDataBatchDownload

#Region " --- Earnings --- "
    ''' <summary>
    ''' Updates [Stocks] rows from the server's earnings list: an empty sSymbol updates every
    ''' returned symbol, otherwise only the row matching sSymbol, compared case-insensitively.
    ''' </summary>
    Public Sub DownloadEarningsCalendar(ByVal bForce As Boolean, ByVal sSymbol As String) Implements IOmniDataBatchDownload.DownloadEarningsCalendar
        Dim dLastPostDate As Date, dQuarterEnd As Date, sSQL As String
        Dim lEntryIndex As Integer
        Dim asSymbols() As String
        Dim adEarningsDate(), adQuarterEndDate() As Date
        Dim adConsensusEstimate() As Single
        Dim sError As String

        ' Returns silently when there is no symbols database or the global country is not US.
        If goGlobals.gdbSymbols Is Nothing Then Return
        If String.Compare(modDataGlobal.GlobalCountry, "US", True) <> 0 Then Return      'Earnings calendar available for US only

        Using oWebComm As New CWebComm
            Using oIni As New CIni(goGlobals.gdbSymbols.Name, "Ini")
                ' The INI is keyed by the symbols database name, so each database keeps its own
                ' last post date; the 1970 default makes a first run fall into the four-month
                ' clamp below.
                dLastPostDate = oIni.LoadData("Earnings Download", "Last Post Date", #1/2/1970#)
                ' The request never reaches back more than four months, and a forced run always
                ' asks for the full four months. Example: a stored date from a year ago becomes
                ' today minus four months.
                If dLastPostDate < Now.AddMonths(-4) OrElse bForce Then dLastPostDate = Now.AddMonths(-4)

                ' Without bForce the server is queried only once the current date is past the
                ' stored post date.
                If bForce OrElse Now.Date > dLastPostDate Then
                    If oWebComm.GetEarningsCalendar(goSecurity.CustomerNumber, dLastPostDate, asSymbols, adEarningsDate, adQuarterEndDate, adConsensusEstimate, dQuarterEnd, sError) Then

                        ' A successful call can still return no symbols, in which case no rows
                        ' change but the post date still advances.
                        If Not asSymbols Is Nothing Then
                            For lEntryIndex = 0 To asSymbols.Length - 1
                                If sSymbol.Length = 0 OrElse String.Compare(asSymbols(lEntryIndex), sSymbol, True) = 0 Then
                                    ' The date and number are formatted in US form and the symbol
                                    ' goes through SQLFixup before being put into the SQL text.
                                    sSQL = String.Format("UPDATE [Stocks] SET [EarningsDate]=#{0}#, [ConsensusEstimate]={1} where [Symbol]='{2}'", modDBUtils.DateFormatToUS(adQuarterEndDate(lEntryIndex)), NumericToUS(adConsensusEstimate(lEntryIndex)), SQLFixup(asSymbols(lEntryIndex)))
                                    goGlobals.gdbSymbols.Execute(sSQL)
                                End If
                            Next
                        End If

                        ' The post date is saved only when GetEarningsCalendar returns True, so a
                        ' failed request leaves the old date and the next call retries the same
                        ' range.
                        goGlobals.EarningsPostDate = Today
                        oIni.SaveData("Earnings Download", "Last Post Date", goGlobals.EarningsPostDate)
                    End If
                End If
            End Using
        End Using
    End Sub
#End Region

#Region "Export Utility"
    ''' <summary>
    ''' Loads each symbol's full daily history and writes it through the converter into a folder per
    ''' symbol under sMetaStockPath, showing progress in a form parented to hWndParent.
    ''' </summary>
    Public Sub ExportDataToMetastock(ByVal hWndParent As IntPtr, ByVal sMetaStockPath As String, ByVal nProfileMode As enuProfileMode, ByVal anSymbolType() As enuSymbolType, ByVal nNumSymbolTypes As Integer, ByVal bAll As Boolean, ByVal atSymbols() As tSymbol, ByVal nNumSymbols As Integer)

        ' Does nothing until the instance has been initialized.
        If Not mbInitialized Then Return

        Dim sOutputDir As String
        Dim nTypeIndex As Integer
        Dim nSymbIndex As Integer
        Dim tExportSymbol As TypeSymbol
        Dim atExportSymbols() As TypeSymbol
        Dim nNumExportSymbols As Integer
        Dim nNumSymbolsTemp As Integer
        Dim atHistInfo() As TypeHistoryInfo
        Dim atBars() As TypeBar
        Dim nNumBars As Integer
        Dim adDate() As Date
        Dim afOpen() As Single
        Dim afHigh() As Single
        Dim afLow() As Single
        Dim afClose() As Single
        Dim afVolume() As Single
        Dim afOpenInt() As Single
        Dim nNumRowsInvalid As Integer

        Dim moConverter As ICyleZa = New CyleZa.CLSMetaStock

        Dim frmBatch As New frmBatchDownload
        Try

        SetParent(frmBatch.Handle, hWndParent)
        frmBatch.Initialize("OmniData Downloader", Nothing)
        CenterWindow(frmBatch.Handle, hWndParent, True)

        frmBatch.ProgressFileEnabled = False
        frmBatch.Show()

        ' With bAll the export list is built from the US filtered symbol list of each requested
        ' type, appending each type's results after the previous ones; otherwise the caller's
        ' nNumSymbols symbols are converted one by one.
        If bAll Then
            frmBatch.SetStatusMessage(TL("Building the symbol list to export..."))
            Application.DoEvents()

            For nTypeIndex = 0 To nNumSymbolTypes - 1
                goDBCD.GetFilteredSymbolList("US", anSymbolType(nTypeIndex), False, 0, 0, atHistInfo, nNumSymbolsTemp)
                If nNumSymbolsTemp <> 0 Then
                    ReDim Preserve atExportSymbols(nNumExportSymbols + nNumSymbolsTemp)
                    For nSymbIndex = 0 To nNumSymbolsTemp - 1
                        atExportSymbols(nNumExportSymbols + nSymbIndex) = atHistInfo(nSymbIndex).tSymbol
                    Next
                    nNumExportSymbols = nNumExportSymbols + nNumSymbolsTemp
                End If
            Next
        Else
            ' This branch expects nNumSymbols to be at least 1; a count of 0 gives an upper bound
            ' of -1, which yields an empty array.
            ReDim atExportSymbols(nNumSymbols - 1)

            For nSymbIndex = 0 To nNumSymbols - 1
                atExportSymbols(nSymbIndex).FromOTSymbol(atSymbols(nSymbIndex))
            Next
            nNumExportSymbols = nNumSymbols
        End If

        frmBatch.SetStatusMessage(TL("Exporting data into MetaStock format..."))
        For nSymbIndex = 0 To nNumExportSymbols - 1
            tExportSymbol = atExportSymbols(nSymbIndex)

            ' Date.MaxValue and Integer.MaxValue request all bars up to the latest; symbols whose
            ' history fails to load are skipped but still count toward progress.
            If LoadHistory(tExportSymbol, Date.MaxValue, Integer.MaxValue, atBars, nNumBars) Then
                ' SymbolToPath maps the symbol to a subfolder, and CreateDirectory does nothing
                ' when the folder already exists.
                sOutputDir = sMetaStockPath & "\" & CFileDatabase.SymbolToPath(tExportSymbol.sSymbol)
                Directory.CreateDirectory(sOutputDir)

                ' The converter takes parallel arrays of dates and prices instead of bar records,
                ' so each symbol's bars are split first.
                ConvertBarsToArrays(atBars, nNumBars, adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt)

                moConverter.SaveData(atExportSymbols(nSymbIndex).sSymbol, atExportSymbols(nSymbIndex).sCountry, atExportSymbols(nSymbIndex).sExchange, atExportSymbols(nSymbIndex).nType, atExportSymbols(nSymbIndex).sName, sOutputDir, nProfileMode, enuPeriodicity.DAILY, 1, False, nNumBars, adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt, nNumRowsInvalid, #1/1/1900#)

            End If

            ' Progress is the share of symbols done. Example: the 3rd of 8 symbols gives 3/8*100 =
            ' 37.5, which CInt rounds to 38.
            frmBatch.SetProgressOverall(CInt((nSymbIndex + 1) / nNumExportSymbols * 100))
            Application.DoEvents()
        Next

        Finally
            ' The form is disposed even if loading or saving throws.
            frmBatch.Dispose()
        End Try

    End Sub
#End Region

#Region " --- OmniScan Cache --- "
    ''' <summary>
    ''' Returns -1 when scans are not entitled, the database is set for partial batch download, or
    ''' it is not installed; 0 when no corrupted records exist; otherwise the number of corrupted
    ''' symbols found, even if the run was cancelled partway.
    ''' </summary>
    Public Function FixOmniScanCache(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Integer
        Dim nEntry As Integer
        Dim nNumSymbols As Integer
        Dim adMinDate() As Date
        Dim atSymbols() As TypeSymbol
        Dim anTypes() As enuCorruptedData
        Dim asMessages() As String

        If Not gbOmniScanEntitled OrElse goDBCD.IsDatabaseSetForPartialBatchDownload(sCountry, nSymbolType) Then
            FixOmniScanCache = -1
            Exit Function
        End If

        If Not goDBCD.IsDatabaseInstalled(sCountry, nSymbolType, True) Then
            Log("FixOmniScanCache: OmniData not installed for {0}:{1}. Exiting now.", sCountry, nSymbolType)
            FixOmniScanCache = -1
            Exit Function
        End If

        ' Each corrupted record supplies a symbol, its earliest affected date, a corruption type
        ' and a message, in parallel arrays of nNumSymbols entries.
        nNumSymbols = goDBCD.GetSymbolCorruptedRecords(sCountry, nSymbolType, adMinDate, atSymbols, anTypes, asMessages)
        If nNumSymbols = 0 Then
            FixOmniScanCache = 0
            Exit Function
        End If

        Log("Detected OmniScan Cache Corrupted Data ({0} symbols):", nNumSymbols)
        Dim lTicks As Long = Now.Ticks
        ' One writer is opened for the whole batch and must be closed by EndWrite, which the
        ' Finally block does on normal exit, exceptions and the cancel jump.
        Dim writer As BinaryWriter = goOneHistoryFile.BeginWrite()
        Try
            For nEntry = 0 To nNumSymbols - 1
                ' The GoTo leaves the Try, so the Finally still runs EndWrite before control
                ' reaches CancelExit.
                If ProcessIsCancelled() Then GoTo CancelExit
                Log("Fixing {0},{1},{2},{3}...", atSymbols(nEntry).ToString, adMinDate(nEntry), anTypes(nEntry).ToString, asMessages(nEntry))
                goOneHistoryFile.UpdateSymbolData(atSymbols(nEntry), True, True, True, writer)
                ' Each corrupted record is deleted only after its symbol has been rewritten, so a
                ' cancelled or failed run leaves the remaining records for the next call.
                goDBCD.DeleteSymbolCorruptedRecord(atSymbols(nEntry))
            Next
        Finally
            goOneHistoryFile.EndWrite(writer)

        End Try
CancelExit:
        TraceTiming(lTicks, "Fixing " & nNumSymbols.ToString & " corrupted symbols took ")

        If ProcessIsCancelled() Then
            Log("Fixing OmniScan Cache Corrupted Data process aborted.")
        Else
            Log("OmniScan Cache Corrupted Data fixed.")
        End If

        FixOmniScanCache = nNumSymbols

    End Function

#End Region

#Region " --- Download --- "
    ''' <summary>
    ''' Tries each distribution server from the login result in turn until one download succeeds. It
    ''' returns True only when that download reported data files, and False when cancelled, not
    ''' entitled, or out of servers without an exception.
    ''' </summary>
    Private Function DownloadOmniData(ByVal nTypeIndex As Integer, ByVal sUserId As String, ByVal oLoginRes As CGatewayConn.CLoginResult, ByVal oGateConn As CGatewayConn, ByVal oDistrConn As CDistributionConn, ByVal nTimeOut As Integer, ByVal dProgressFraction As Double, ByVal dDownloadSplitsDate As Date, ByVal bData As Boolean, ByVal sSubscriptionsToUpdate As String, ByRef ex As Exception) As Boolean
        Dim sSymbolTypeDisplayName As String
        Dim lTicks As Long
        Dim sFileDataPath As String
        Dim sFileFundamentalsPath As String
        Dim nDistrServerIndex As Integer
        Dim nDataFiles As Integer
        Dim oDB As CClientDatabase
        Dim bCanceled As Boolean
        Dim nPrevProgressOverall As Integer
        Dim nPrevProgressFile As Integer
        Dim nMonthsToDownload As Integer
        Dim adOmniDataDate() As Date
        Dim asFileNames() As String
        Dim anFileTypes() As enuFileType
        Dim asReasons() As String

        ' ex stays Nothing on success; after a failed server attempt it holds that attempt's
        ' exception, even when the method then returns False.
        ex = Nothing

        sSymbolTypeDisplayName = SymbolTypeDisplayName(manSymbolType(nTypeIndex))
        oDB = goDBCD.GetSymbolsDatabase("US", manSymbolType(nTypeIndex))

        ' The quotes and fundamentals folders under the Updates path are created up front, since
        ' the download writes into the quotes folder.
        sFileDataPath = CFileDatabase.GetQuotesPath(msDataPath & "Updates", "US", manSymbolType(nTypeIndex))
        If Not DirectoryExists(sFileDataPath) Then
            MkDir(sFileDataPath)
        End If
        sFileFundamentalsPath = CFileDatabase.GetFundamentalsPath(msDataPath & "Updates", "US", manSymbolType(nTypeIndex))
        If Not DirectoryExists(sFileFundamentalsPath) Then
            MkDir(sFileFundamentalsPath)
        End If

        ' The timeout grows by 30 seconds for each month beyond the first since the last complete
        ' date. Example: 100 days gives CInt(3.33) = 3 months, so 60 seconds are added.
        nMonthsToDownload = CInt(((Now.Date).Subtract(madLastCompleteDate(nTypeIndex))).TotalDays / 30)
        If nMonthsToDownload > 1 Then
            Log("DownloadOmniData", "Increased the download timeout from " & nTimeOut & " sec to " & nTimeOut + (nMonthsToDownload - 1) * 30 & " sec.")
            nTimeOut += (nMonthsToDownload - 1) * 30
        End If

        For nDistrServerIndex = 0 To oLoginRes.asDistrServers.Length - 1
            Try
                If ProcessIsCancelled() Then Exit For

                ' Progress is captured before each attempt so a failed server's partial progress
                ' can be rolled back before the next server is tried.
                nPrevProgressOverall = moFrm.ProgressOverall
                nPrevProgressFile = moFrm.ProgressFile

                DownloadStatusNotify(enuDownloadStatus.enuMessage, TL("Connecting to the distribution server..."))
                oDistrConn.Connect(oLoginRes.asDistrServers(nDistrServerIndex), oLoginRes.anDistrPorts(nDistrServerIndex), enuDataMode.enuEODBatch, sUserId, TimeSpan.FromSeconds(nTimeOut), oLoginRes.anDistrCookies(nDistrServerIndex), True)
                If ProcessIsCancelled() Then Exit For

                moFrm.SetStatusMessageMinor(TL("Downloading Data for %1...", sSymbolTypeDisplayName))
                lTicks = Now.Ticks

                ' Pending file requests are read fresh for each attempt and passed to the server
                ' with the download.
                nDataFiles = goDBCD.GetFileRequests("US", manSymbolType(nTypeIndex), adOmniDataDate, asFileNames, anFileTypes, asReasons)

                ' The state is kept in moActiveDownload so AbortDownloadDalriza can reach the
                ' connections while EndDownload waits. Options-modeling data is requested only
                ' when the database is not set for partial batch download.
                moActiveDownload = DirectCast(BeginDownload("US", manSymbolType(nTypeIndex), oGateConn, oDistrConn, bData, madLastCompleteDate(nTypeIndex), madLastUpdatedDate(nTypeIndex), madFundamentalsDate(nTypeIndex), madFundamentalsLastUpdated(nTypeIndex), madFundamentalsHistoryLastUpdated(nTypeIndex), dDownloadSplitsDate, maoSubscriptions(nTypeIndex), nDataFiles, adOmniDataDate, asFileNames, anFileTypes, asReasons, sFileDataPath, oDB.DatabaseVersion.ToString, oDB.OmniScanVersion.ToString, oDB.LastHistDate, goDBCD.IsDatabaseInstalled("US", manSymbolType(nTypeIndex), True), mbOmniDataFeedCurrent, nTimeOut, goGlobals.DownloadPremiumSubscriptions, goGlobals.DownloadCurrentFundamentals, goGlobals.DownloadHistoricalFundamentals, goGlobals.DownloadOptionsModelingData AndAlso Not oDB.IsSetForPartialBatchDownload, sSubscriptionsToUpdate, dProgressFraction, AddressOf CallBackBatchDownload, Nothing), CASyncStateDownloadDalriza)
                ' Cancellation is sampled before EndDownload so a cancelled download leaves the
                ' stored dates, subscriptions and file count unchanged.
                bCanceled = ProcessIsCancelled()
                EndDownload(moActiveDownload, bCanceled, madLastCompleteDate(nTypeIndex), madLastUpdatedDate(nTypeIndex), madFundamentalsDate(nTypeIndex), madFundamentalsLastUpdated(nTypeIndex), madFundamentalsHistoryLastUpdated(nTypeIndex), maoSubscriptions(nTypeIndex), nDataFiles)

                If bCanceled Then Exit For

                ' File requests are cleared and the partial-download flag reset only after a
                ' download that finished without cancellation.
                goDBCD.DeleteFileRequests("US", manSymbolType(nTypeIndex))
                goDBCD.JustSetForPartialBatchDownload("US", manSymbolType(nTypeIndex)) = False

                Timing(lTicks, sSymbolTypeDisplayName & ": Download quotes took ")

                'caller should act accordingly
                Return nDataFiles > 0
            Catch e As Exception
                ex = e

                Log("Download from " & oLoginRes.asDistrServers(nDistrServerIndex) & " failed: " & e.Message)

                ' A user abort is rethrown at once, and a not-entitled error stops trying servers
                ' and returns False. Any other error moves on to the next server, or is rethrown
                ' after the last one.
                If CPriviNix.IsPriviNix(e, enuGardaRix.enuUserAbort) Then
                    Throw New CPriviNix(e.Message, e)
                ElseIf CPriviNix.IsPriviNix(e, enuGardaRix.enuNotEntitled) Then
                    Exit For
                Else
                    DownloadStatusNotify(enuDownloadStatus.enuError, TL("Download failed: ") & e.Message)

                    If nDistrServerIndex < oLoginRes.asDistrServers.Length - 1 Then
                        Log("Trying the next distribution server: " & oLoginRes.asDistrServers(nDistrServerIndex + 1))
                        Thread.Sleep(1000)
                        DownloadStatusNotify(enuDownloadStatus.enuMessage, TL("Trying the next distribution server..."))
                        moFrm.SetProgressOverall(nPrevProgressOverall)
                        moFrm.SetProgressFile(nPrevProgressFile)
                        Thread.Sleep(1000)
                        oDistrConn.Disconnect(True)
                    Else
                        ' When the last server rejects the request for too many symbols, the
                        ' pending file requests are dropped before the error is rethrown.
                        If CPriviNix.IsPriviNix(e, enuGardaRix.enuTooManySymbols) Then
                            goDBCD.DeleteFileRequests("US", manSymbolType(nTypeIndex))
                        End If
                        Throw New CException(Err.Number, e.Message, e)
                    End If
                End If
            End Try
        Next

        Return False
    End Function

    ''' <summary>
    ''' Called through the AsyncCallback given to BeginDownloadQuoteFiles; its AsyncState is the
    ''' CASyncStateDownloadDalriza that BeginDownload passed as state, so the cast holds for
    ''' downloads started there.
    ''' </summary>
    Private Sub CallBackBatchDownload(ByVal oAsyncResult As IAsyncResult)
        Dim oState As CASyncStateDownloadDalriza

        oState = DirectCast(oAsyncResult.AsyncState, CASyncStateDownloadDalriza)

        TransferStatusNotify(oState.Status)

        DownloadStatusNotify(enuDownloadStatus.enuDownloadComplete, "")

        moFrm.SetStatusMessageMinor(TL("%1: Download completed.", SymbolTypeDisplayName(oState.mnSymbolType)))
    End Sub

    ''' <summary>
    ''' Returns the state object, not the connection's IAsyncResult. EndDownload and
    ''' AbortDownloadDalriza both rely on that cast.
    ''' </summary>
    Private Function BeginDownload(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal oGateConn As CGatewayConn, ByVal oDistrConn As CDistributionConn, ByVal bData As Boolean, ByVal dLastCompleteDate As Date, ByVal dLastUpdateDate As Date, ByVal dFundamentalsDate As Date, ByVal dFundamentalsLastUpdated As Date, ByVal dFundamentalsHistoryLastUpdated As Date, ByVal dSplitsDownloadDate As Date, ByVal colSubscriptions As CSubscriptionCollection, ByVal nNumFilesRequest As Integer, ByVal adDateRecorded() As Date, ByVal asFileNamesRequest() As String, ByVal anFileTypesRequest() As enuFileType, ByVal asReasonsRequest() As String, ByVal sDownloadPath As String, ByVal sDBVersion As String, ByVal sOSVersion As String, ByVal dDataCDDate As Date, ByVal bOmniDataCDInstalled As Boolean, ByVal bOmniDataFeedSelected As Boolean, ByVal nTimeOut As Integer, ByVal bDownloadPremiumSubscriptions As Boolean, ByVal bDownloadCurrentFundamentals As Boolean, ByVal bDownloadHistoricalFundamentals As Boolean, ByVal bDownloadOptionsModelingData As Boolean, ByVal sSubscriptionsToUpdate As String, ByVal dProgressFraction As Double, ByVal oCallback As AsyncCallback, ByVal oState As Object) As IAsyncResult
        ' The state records the symbol type, both connections, the progress share and the form's
        ' current overall progress, along with the caller's callback and state.
        Dim oASyncState As CBatchDownload.CASyncStateDownloadDalriza =
           New CBatchDownload.CASyncStateDownloadDalriza(nType, oGateConn, oDistrConn, dProgressFraction, moFrm.ProgressOverall,
                                                         oCallback, oState)
        DownloadStatusNotify(enuDownloadStatus.enuMessage, TL(IIf(bData, "%1: Downloading data...", "%1: Downloading subscriptions data..."), SymbolTypeDisplayName(oASyncState.mnSymbolType)))

        ' Transfer progress events from the distribution connection are routed to
        ' DalrizaTransferProgress.
        AddHandler oDistrConn.TransferProgress, AddressOf DalrizaTransferProgress

        Dim oResult As IAsyncResult =
           oDistrConn.BeginDownloadQuoteFiles(sCountry, nType, bData, dLastCompleteDate, dLastUpdateDate, dFundamentalsDate, dFundamentalsLastUpdated, dFundamentalsHistoryLastUpdated, dSplitsDownloadDate, colSubscriptions, nNumFilesRequest, adDateRecorded, asFileNamesRequest, anFileTypesRequest, asReasonsRequest, sDownloadPath, sDBVersion, sOSVersion, dDataCDDate, bOmniDataCDInstalled, bOmniDataFeedSelected, TimeSpan.FromSeconds(nTimeOut), bDownloadPremiumSubscriptions, bDownloadCurrentFundamentals, bDownloadHistoricalFundamentals, bDownloadOptionsModelingData, sSubscriptionsToUpdate,
                                               oCallback, oASyncState)
        ' DirectCast throws if the connection returns a different IAsyncResult type; EndDownload
        ' and AbortDownloadDalriza reach the result through this field.
        oASyncState.Result = DirectCast(oResult, CDistributionConn.CDownloadQuoteFilesResult)
        Return oASyncState
    End Function

    ''' <summary>
    ''' Sets the user-abort flag, stops any active transfer and closes both connections. A pending
    ''' result is then completed with a user-abort error, so code waiting on it sees the abort as an
    ''' exception.
    ''' </summary>
    Friend Sub AbortDownloadDalriza(ByVal bFormClosed As Boolean)
        mbUserAbort = True

        If Not moActiveDownload Is Nothing Then
            moActiveDownload.DistrConn.AbortDownloadQuoteFiles()
            moActiveDownload.GateConn.Disconnect()
            moActiveDownload.DistrConn.Disconnect(True)

            If Not moActiveDownload.Result Is Nothing Then
                moActiveDownload.Result.Exception = New CPriviNix(enuGardaRix.enuUserAbort)
                moActiveDownload.Result.SignalCompletion()
            End If
        End If

        ' When bFormClosed is True the form is left untouched and the cancel notice is not sent.
        If Not moFrm Is Nothing And Not bFormClosed Then
            DownloadStatusNotify(enuDownloadStatus.enuDownloadCancelled, TL("User initiated cancel"))
            moFrm.Terminate()
            moFrm = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Waits for the download through the distribution connection and copies the result's dates,
    ''' subscriptions and file count into the caller's ByRef variables, except when cancelled. The
    ''' state is always disposed, and moActiveDownload and mbMaintenance are always reset.
    ''' </summary>
    Private Sub EndDownload(ByVal oAsyncResult As IAsyncResult, ByVal bDownloadCanceled As Boolean, ByRef dLastCompleteDate As Date, ByRef dLastUpdateDate As Date, ByRef dFundamentalsDate As Date, ByRef dFundamentalsLastUpdated As Date, ByRef dFundamentalsHistoryLastUpdated As Date, ByRef colSubscriptions As CSubscriptionCollection, ByRef nNumFiles As Integer)
        Try
            Dim oState As CBatchDownload.CASyncStateDownloadDalriza = DirectCast(oAsyncResult, CBatchDownload.CASyncStateDownloadDalriza)

            Try
                moActiveDownload.DistrConn.EndDownloadQuoteFiles(oState.Result, oState.Result)

                If Not bDownloadCanceled Then
                    dLastCompleteDate = oState.Result.dQuotesCompleteDate
                    dLastUpdateDate = oState.Result.dQuotesLastUpdated
                    dFundamentalsDate = oState.Result.dFundamentalsDate
                    dFundamentalsLastUpdated = oState.Result.dFundamentalsLastUpdated
                    dFundamentalsHistoryLastUpdated = oState.Result.dFundamentalsHistoryLastUpdated
                    colSubscriptions = oState.Result.colSubscriptions
                    nNumFiles = oState.Result.nNumFiles
                End If
            Finally
                oState.Dispose()
            End Try
        Finally
            moActiveDownload = Nothing
            mbMaintenance = False
        End Try
    End Sub

    ''' <summary>
    ''' Counts the valid symbol types and exits when there are none. It creates the progress form,
    ''' whose window is initialized and shown only when not silent, then updates each valid type in
    ''' order.
    ''' </summary>
    Public Sub UpdateHistory(ByVal anSymbolType() As enuSymbolType, ByVal abData() As Boolean, ByVal abOmniScan() As Boolean, ByVal bSelectedScansOnly As Boolean, ByVal nNumSymbolTypes As Integer, ByVal bSilent As Boolean, ByVal bForceUpdate As Boolean, ByVal bMaintenanceMode As Boolean)
        Dim nTypeIndex As Integer

        CThreadPool.LastErrNumber = 0

        manSymbolType = anSymbolType
        mnNumSymbolTypes = nNumSymbolTypes

        mnNumSymbolTypesInstalled = 0
        For nTypeIndex = 0 To mnNumSymbolTypes - 1
            If manSymbolType(nTypeIndex) <> enuSymbolType.enuInvalid Then
                mnNumSymbolTypesInstalled += 1
            End If
        Next

        ' Example: types {enuInvalid, X} give one installed type, so X receives the full 100
        ' percent of progress.
        If mnNumSymbolTypesInstalled = 0 Then Exit Sub

        mbSilent = bSilent
        mbGuessUpdate = True
        mbForceUpdate = bForceUpdate
        mbMaintenance = bMaintenanceMode

        moFrm = New frmBatchDownload
        moFrm.Silent = bSilent

        Try
            If Not bSilent Then
                moFrm.StartPosition = FormStartPosition.CenterScreen
                ' Title and status text follow abData(0), then are reset per type inside the loop
                ' from that type's abData entry.
                moFrm.Initialize(TL(IIf(abData(0), "OmniData Update", "Subscriptions Update")), AddressOf AbortDownloadDalriza)
                moFrm.Show()
                moFrm.Refresh()

                moFrm.SetStatusMessage(TL(IIf(abData(0), "Updating OmniData...", "Updating Subscriptions...")))
                goDBCD.InitializeStatus(AddressOf OnFileStatus, AddressOf OnFileProgress, AddressOf ProcessIsCancelled)
            End If

            For nTypeIndex = 0 To mnNumSymbolTypes - 1
                If manSymbolType(nTypeIndex) <> enuSymbolType.enuInvalid Then
                    moFrm.Text = TL(IIf(abData(nTypeIndex), "OmniData Update", "Subscriptions Update."))
                    moFrm.SetStatusMessage(TL(IIf(abData(nTypeIndex), "Updating OmniData...", "Updating Subscriptions...")))

                    ' Scans are initialized only for scan types outside maintenance mode whose
                    ' database is not partial. The same test is repeated in the Finally block so
                    ' ResetUserStatus pairs with the InitializeStatus call.
                    If abOmniScan(nTypeIndex) AndAlso Not bMaintenanceMode AndAlso Not goDBCD.IsDatabaseSetForPartialBatchDownload("US", manSymbolType(nTypeIndex)) Then
                        InitializeOmniScans(manSymbolType(nTypeIndex), True, False, False)
                        goOneHistoryFile.InitializeStatus(AddressOf OnFileStatus, AddressOf OnFileProgress, AddressOf ProcessIsCancelled, AddressOf EnableCancel)
                    End If

                    Try
                        ' Each installed type gets an equal share of progress. Example: 3
                        ' installed types give 100/3 = 33.33 each.
                        UpdateHistoryForSymbolType("US", manSymbolType(nTypeIndex), abData(nTypeIndex), abOmniScan(nTypeIndex), True, bSelectedScansOnly, 100 / mnNumSymbolTypesInstalled, goDBCD.LastUpdatedDate("US", manSymbolType(nTypeIndex)))
                    Finally
                        If abOmniScan(nTypeIndex) AndAlso Not bMaintenanceMode AndAlso Not goDBCD.IsDatabaseSetForPartialBatchDownload("US", manSymbolType(nTypeIndex)) Then
                            goOneHistoryFile.ResetUserStatus()
                        End If
                    End Try
                End If
            Next

            If Not moFrm Is Nothing Then
                moFrm.Terminate()
                moFrm = Nothing
            End If
        Catch e As Exception
            ' A user abort is only logged. Other errors of this type, and any other exception
            ' except ThreadAbortException, are reported, their error number stored in
            ' CThreadPool.LastErrNumber, and rethrown wrapped.
            If TypeOf e Is CPriviNix Then
                If Not CPriviNix.IsPriviNix(e, enuGardaRix.enuUserAbort) Then
                    HistUpdateStatusNotify(enuHistoryUpdateStatus.enuError, TL("Update history failed: %1", e.Message))
                    CThreadPool.LastErrNumber = Err.Number
                    Throw New CPriviNix("Update history failed.", e)
                Else
                    Log("Update history interrupted. User aborted the process.")
                End If
            ElseIf Not TypeOf e Is ThreadAbortException Then
                HistUpdateStatusNotify(enuHistoryUpdateStatus.enuError, TL("Update history failed: %1", e.Message))
                CThreadPool.LastErrNumber = Err.Number
                Throw New Exception("Update history failed.", e)
            End If

            If Not moFrm Is Nothing Then
                moFrm.Terminate()
                moFrm = Nothing
            End If
        Finally
            ' The form is terminated on every exit path, and moFrm is cleared so later calls see
            ' no form.
            If Not moFrm Is Nothing Then
                moFrm.Terminate()
                moFrm = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Replaces gbOmniScanEntitled with bOmniScan for the duration of the update and restores the
    ''' previous value in Finally, even when the update throws.
    ''' </summary>
    Private Sub UpdateHistoryForSymbolType(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bData As Boolean, ByVal bOmniScan As Boolean, ByVal bAnalyzeSymbolLists As Boolean, ByVal bSelectedScansOnly As Boolean, ByVal dProgressFraction As Double, ByVal dUpdateDate As Date)
        Dim bScanEntitled As Boolean = gbOmniScanEntitled

        gbOmniScanEntitled = bOmniScan
        Try
            Dim lTicks As Long = DateTime.Now.Ticks

            ' Critical updates for the country and type are processed before the history update
            ' begins.
            ProcessCriticalUpdates(sCountry, nSymbolType)

            CThreadPool.LastErrNumber = 0

            mnCurProcess = 0

            ' The update runs through a Begin/End pair held in moUpdateHistState; the progress
            ' fraction is read back from that state before EndUpdateHistory.
            moUpdateHistState = BeginUpdateHistory(AddressOf CallBackUpdateHistory, Nothing, sCountry, nSymbolType, bData, dProgressFraction, dUpdateDate)

            dProgressFraction = moUpdateHistState.ProgressFraction
            EndUpdateHistory(moUpdateHistState, sCountry, nSymbolType)

            ' Lists, fields and scans are refreshed only outside maintenance mode and only for the
            ' all-symbol-types update.
            If Not mbMaintenance AndAlso nSymbolType = enuSymbolType.enuAllSymbolTypes Then
                ' With an initialized list manager, lists are reloaded and field events raised
                ' only for what changed; without one, scans are initialized when entitled and the
                ' database is not partial.
                If Not goSymbolListManager Is Nothing AndAlso goSymbolListManager.IsInitialized Then
                    If mbListsUpdated Then
                        goSymbolListManager.LoadAllLists()
                    End If
                    If mbFieldsUpdated Then
                        goFundamentalScans.RaiseFieldsUpdatedEvent()
                    End If
                Else
                    If bOmniScan AndAlso Not goDBCD.IsDatabaseSetForPartialBatchDownload(sCountry, nSymbolType) Then
                        InitializeOmniScans(nSymbolType, True, False, False)
                        goOneHistoryFile.InitializeStatus(AddressOf OnFileStatus, AddressOf OnFileProgress, AddressOf ProcessIsCancelled, AddressOf EnableCancel)
                    End If
                End If

                If mbFundamentalsUpdated Or mbListsUpdated Or mbSubscriptionsUpdated OrElse mcolFieldsUpdated.Count > 0 Then
                    ' Changed fundamentals or lists empty mcolFieldsUpdated, so AnalyzeSymbolLists
                    ' then receives an empty collection instead of individual field changes.
                    If mbFundamentalsUpdated Or mbListsUpdated Then
                        mcolFieldsUpdated.Clear()
                    End If

                    If bAnalyzeSymbolLists Then
                        ' The progress amount is the type's share times madProcessPercent of the
                        ' current process index, which this method set to 0 before the update.
                        COmniScans.AnalyzeSymbolLists(nSymbolType, bSelectedScansOnly, True, False, True, True, mcolFieldsUpdated, dProgressFraction * madProcessPercent(mnCurProcess), Me.moFrm)
                    End If
                End If

                ' The scans control is reloaded only when lists or fields changed and a control
                ' exists.
                If (mbListsUpdated Or mbFieldsUpdated) AndAlso Not gctlOmniScans Is Nothing Then
                    gctlOmniScans.Reload()
                End If
            End If

            Timing(lTicks, String.Format("{0}: Update history took ", SymbolTypeDisplayName(nSymbolType)))
        Finally
            ' Restoring the global here keeps one symbol type's scan setting from carrying over to
            ' the next type or to other callers.
            gbOmniScanEntitled = bScanEntitled
        End Try
    End Sub

#End Region
End Class
