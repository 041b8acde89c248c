' Runs the US end-of-day batch download and exposes helpers that delete a symbol's stored history
' and report update dates, subscriptions and symbol names. DownloadBatch copies the caller's
' arrays into shared module fields, holds a cross-process lock and shows an optional status form.
' It connects to the gateway, then downloads each installed symbol type while protecting the
' newest quote, corrections, splits and dividends files with backups. It then updates history per
' type. The delete functions all follow one order: check initialization and installation, map the
' symbol to the vendor form, clear the cache and both history stores, then queue a history file
' request.
Option Strict Off
Option Explicit On

Imports ICSharpCode.SharpZipLib.Zip
Imports System.IO
Imports System.Data.OleDb
Imports System.Collections.Concurrent
Imports System.Collections.Specialized
Imports System.Threading
Imports PelviLix.modUtilityMain
Imports PelviLix.modAppUtils

Imports System.Runtime.InteropServices
Imports CallaRo
Imports System.Text
Imports PelviLix

#Region "COM Interface - CBatchDownload"

Partial Public Class CBatchDownload
    Implements IOmniDataBatchDownload


    ''' <summary>
    ''' Returns True when at least one symbol type's DownloadOmniData call reported success. The
    ''' ByRef abSymbolsDBUpdated and abFieldsListUpdated arrays are filled per symbol type during
    ''' the history pass. Elements of anSymbolType set to -1 are skipped everywhere. The mutex and a
    ''' connected gateway are released in the Finally block, but only once control reaches the Try.
    ''' </summary>
    Public Function DownloadBatch(ByVal nWndParent As IntPtr, ByVal sUserID As String, ByVal sPassWord As String, ByRef anSymbolType() As enuSymbolType, ByVal nNumSymbolTypes As Integer, ByVal nNumSymbolTypesInstalled As Integer, _
    ByVal adLastCompleteDate() As Date, ByVal adLastUpdatedDate() As Date, ByVal adFundamentalsDate() As Date, ByVal adFundamentalsLastUpdated() As Date, ByVal adFundamentalsHistoryLastUpdated() As Date, ByVal aoSubscriptions() As CSubscriptionCollection, _
    ByRef abSymbolsDBUpdated() As Boolean, ByRef abFieldsListUpdated() As Boolean, ByVal bUpdateHistory As Boolean, ByVal bSilent As Boolean, ByVal bData As Boolean, ByVal bAnalyzeSymbolLists As Boolean, ByVal sSubscriptionsToUpdate As String, ByVal bSelectesScansOnly As Boolean, ByVal bMoveToLeftOfFL As Boolean) As Boolean

        Dim nRet As Boolean
        Dim oGateway As New CGatewayConn
        ' Need to reset commdatafeed in dist and FeedData list in indicators unless there is an exception 
        Dim oDist As New CDistributionConn
        Dim adProratedProgressMinutes() As Double
        Dim adHistoryProgressMinutes() As Double
        Dim oLoginResult As CGatewayConn.CLoginResult
        Dim anSymbolList() As enuFileType = {enuFileType.enuQuote, enuFileType.enuCorrections, enuFileType.enuSplits, enuFileType.enuDividends}
        Dim abNeedsUpdate(anSymbolList.Length - 1) As Boolean
        Dim asBackupFileName(anSymbolList.Length - 1) As String
        Dim afiFile(anSymbolList.Length - 1) As TypeFileInfo
        Dim afiFileList() As TypeFileInfo
        Dim nNumFiles As Integer
        Dim nTime As Integer
        Dim oEmptyData As SortedList
        Dim bEmptyError As Boolean
        Dim bFirstOmniData As Boolean
        Dim oMutex As Mutex
        Dim bAlreadyLocked As Boolean
        Dim oEx As Exception = Nothing
        Dim oDownloadEx As Exception = Nothing
        Dim nSymbolType As Integer
        Dim nFileType As Integer

        Dim asSymbolList() As StringCollection

        Dim bAnyDataGathered As Boolean = False
        Dim bGatewayConnected As Boolean = False

        modOTError.Log("DownloadBatch: Beginning Download")
        ' Only US data is handled. For any other country the two output arrays are still resized
        ' to one slot per symbol type, so callers can index them safely, and the function returns
        ' False without downloading.
        If String.Compare(GlobalCountry(), "US", True) <> 0 Then
            ReDim abSymbolsDBUpdated(nNumSymbolTypes - 1)
            ReDim abFieldsListUpdated(nNumSymbolTypes - 1)
            modOTError.Log("DownloadBatch1: Batch update disabled, non-US data.")
            DownloadBatch = False
            Exit Function
        End If

        ' Clears the last thread-pool error and any abort left over from a previous run, so an
        ' earlier cancel does not stop this download.
        CThreadPool.LastErrNumber = 0
        mbUserAbort = False ' Make sure the user abort process is reset.

        ' Only the user id is tested here; the password goes straight to the gateway. The wording
        ' of the message depends on goGlobals.BatchDownload.
        If sUserID Is Nothing OrElse sUserID.Trim.Length = 0 Then
            If goGlobals.BatchDownload Then
                MsgBox(TL("OmniData user id and/or password not set. Please set the OmniData user id and password properly into your data settings, and try again."), MsgBoxStyle.Exclamation, TL("OmniData Settings Error"))
            Else
                MsgBox(TL("Quorvex id and/or password not set. Please set the Quorvex id and password properly into your registration settings, and try again."), MsgBoxStyle.Exclamation, TL("Quorvex User Settings Error"))
            End If
            DownloadBatch = False
            Exit Function
        End If

        ' Later methods read these module fields instead of parameters. Assigning an array copies
        ' only its reference, so manSymbolType is the caller's anSymbolType array. Setting an
        ' element to -1 below is therefore also visible through anSymbolType and to the caller.
        manSymbolType = anSymbolType
        madLastCompleteDate = adLastCompleteDate
        madLastUpdatedDate = adLastUpdatedDate
        madFundamentalsDate = adFundamentalsDate
        madFundamentalsLastUpdated = adFundamentalsLastUpdated
        madFundamentalsHistoryLastUpdated = adFundamentalsHistoryLastUpdated
        maoSubscriptions = aoSubscriptions
        mnNumSymbolTypes = nNumSymbolTypes
        mnNumSymbolTypesInstalled = nNumSymbolTypesInstalled
        ' Seconds to wait. It is used both for the gateway connect timeout and for each
        ' DownloadOmniData call.
        nTime = 120

        ' A form left by an earlier run is disposed before a new one is created, so only one
        ' status form exists per component.
        If Not moFrm Is Nothing Then
            moFrm.Dispose()
            moFrm = Nothing
        End If

        moFrm = New frmBatchDownload
        mbSilent = bSilent
        moFrm.Silent = bSilent
        moFrm.SetCancelable(True)
        moFrm.SetCancelVisible(True)

        ' In silent mode the form is created but never shown, parented or centered, and no status
        ' message is set on it here.
        If Not bSilent Then
            TraceInfo("Initializing the status message form...")
            ' Notify a status message for the user.
            modAppUtils.SetParent(moFrm.Handle, nWndParent)

            moFrm.Initialize(TL(IIf(bData, "OmniData Update", "Subscriptions Update")), AddressOf AbortDownloadDalriza)
            modAppUtils.CenterWindow(moFrm.Handle, nWndParent, True)
            If bMoveToLeftOfFL Then
                modAppUtils.MoveToLeftOfFL(modPrilaVikMain.gnFLAppWindow, moFrm.Handle)
            End If
            moFrm.Show()
            moFrm.Refresh()

            TraceInfo("Initialize the status message form complete.")

            moFrm.SetStatusMessage(TL(IIf(bData, "Updating OmniData...", "Updating Subscriptions...")))
        End If

        ' Gives up if the concurrency check fails or another update already holds the lock. This
        ' Return comes before the Try, so the Finally block that releases oMutex does not run on
        ' this path.
        If Not CheckConcurrentUpdate(oMutex, bAlreadyLocked) Or bAlreadyLocked Then
            ' The update failed, the other concurrent update was ok.
            If Not moFrm Is Nothing And bAlreadyLocked Then
                moFrm.Terminate()
                moFrm = Nothing
            End If
            Return False
        End If


        Try
            ' For a data download, finds out which symbol types can be served. A type set for
            ' partial batch download counts as usable and has its symbol history requests
            ' collected into asSymbolList. A type whose database is not installed is marked -1, so
            ' every later loop skips it.
            If bData Then

                bFirstOmniData = False

                ' Add support for partial update here.
                ' If the database has just been set for partial batch updates - reset the dates
                ' for clearing... But try to do a full update...

                ' Check if OmniData US is installed. If it not installed, None of downloads
                ' will be performed. We need to message the user on that.
                ' Also remove any symbol types that are not entitled.

                ReDim asSymbolList(mnNumSymbolTypes - 1)

                For nSymbolType = 0 To mnNumSymbolTypes - 1
                    If manSymbolType(nSymbolType) <> -1 Then

                        If goDBCD.IsDatabaseSetForPartialBatchDownload("US", manSymbolType(nSymbolType)) Then
                            bFirstOmniData = True
                            AddSymbolHistoryRequestsforProfile("US", manSymbolType(nSymbolType), asSymbolList(nSymbolType))
                        Else
                            If Not goDBCD.IsDatabaseInstalled("US", manSymbolType(nSymbolType), True) Then
                                manSymbolType(nSymbolType) = -1
                            Else
                                bFirstOmniData = True
                            End If
                        End If
                    End If
                Next nSymbolType

                ' When no type is usable the run ends here. A visible form gets an error status
                ' and an auto-close timer. Because this Return is inside the Try, the Finally
                ' block still releases the mutex.
                If Not bFirstOmniData Then
                    TraceInfo("OmniData is not installed.")
                    If Not bSilent AndAlso moFrm IsNot Nothing Then
                        moFrm.EnableAutoCloseTimer(True)
                        DownloadStatusNotify(enuDownloadStatus.enuError, TL("OmniData is not installed or installation is corrupted."))
                    End If
                    Return False
                End If

            End If

            DownloadStatusNotify(enuDownloadStatus.enuMessage, TL("Connecting to the gateway server..."))
            ' bGatewayConnected is set only after Connect returns. If Connect throws, the Finally
            ' block does not try to disconnect a gateway that never connected.
            oGateway.Connect(enuDataMode.enuEODBatch, sUserID, sPassWord, TimeSpan.FromSeconds(nTime), True, oLoginResult)
            bGatewayConnected = True
            ' Hooks the database component's file status, progress and cancel checks to this
            ' class. Its work from here on reports through the same form and honours the same
            ' abort flag.
            goDBCD.InitializeStatus(AddressOf OnFileStatus, AddressOf OnFileProgress, AddressOf ProcessIsCancelled)

            ' An admin message from the login result is shown in a modal form and stored in
            ' globals. It is then marked as displayed so it is not shown again.
            If oLoginResult.MustDisplayMsg = True Then
                TraceInfo("Displaying admin message to the user...")
                gsAdminMessageTitle = oLoginResult.sAdminMsgTitle
                gsAdminMessageText = oLoginResult.sAdminMsgText
                gnAdminMessageId = oLoginResult.nMessageId

                Dim oMsg As New frmAdminMessage
                oMsg.DisplayMessage(gsAdminMessageTitle, gsAdminMessageText)
                oMsg.Dispose()
                oLoginResult.SetMessageDisplayed()
                TraceInfo("Display admin message complete.")
            End If

            ' Now check what is the banner to be auto-displayed.
            gbOmniScanEntitled = gbOmniScanInstalled AndAlso oLoginResult.IsEntitledForOmniScans("US", enuSymbolType.enuStock)

            ' Fills one download share and one history share of progress minutes per symbol type,
            ' indexed like manSymbolType. These are passed to DownloadOmniData and
            ' UpdateHistoryForSymbolType below.
            mbGuessUpdate = CalculateOverallProgressFractions(adProratedProgressMinutes, adHistoryProgressMinutes)

            ' We need to download quotes before we do data management and indicators
            ' Quotes are already done so we skip them below, after indicators
            If Not bData Then
                ' The earnings calendar is fetched only for a subscriptions update, before any
                ' symbol type is processed.
                DownloadEarningsCalendar(False, "")
            End If
            ' The whole per-type download loop, and the distribution disconnect after it, run only
            ' when no debug symbol is set.
            If msDebugSymbol.Length = 0 Then
                For nSymbolType = 0 To mnNumSymbolTypes - 1
                    modOTError.Log("DownloadBatch: Start Symbol Type " & manSymbolType(nSymbolType))
                    ' Options and index types are skipped entirely unless options modeling data is
                    ' enabled. The check reads anSymbolType, which is the same array as
                    ' manSymbolType.
                    If anSymbolType(nSymbolType) = enuSymbolType.enuOption OrElse anSymbolType(nSymbolType) = enuSymbolType.enuIndex Then
                        If Not goGlobals.DownloadOptionsModelingData Then
                            modOTError.Log("DownloadBatch: Options modeling data download skipped, user option.")
                            Continue For
                        End If
                    End If

                    If manSymbolType(nSymbolType) <> -1 Then
                        If bData Then

                            ' For each of the four file types, the newest existing file is
                            ' remembered and copied to a .bak file next to it. Any older .bak is
                            ' deleted first because File.Copy without overwrite throws when the
                            ' target already exists.
                            For nFileType = 0 To anSymbolList.Length - 1
                                goDBUpdates.GetFileInfo(anSymbolList(nFileType), "US", manSymbolType(nSymbolType), Nothing, False, afiFileList, nNumFiles)
                                abNeedsUpdate(nFileType) = nNumFiles > 0
                                If abNeedsUpdate(nFileType) Then
                                    afiFile(nFileType) = afiFileList(nNumFiles - 1)

                                    ' Get the last file name and backup it.
                                    asBackupFileName(nFileType) = afiFile(nFileType).sFileName & ".bak"
                                    If File.Exists(asBackupFileName(nFileType)) Then
                                        File.Delete(asBackupFileName(nFileType))
                                    End If

                                    ' Make a copy of the data file, so we can use it to merge.
                                    File.Copy(afiFileList(nNumFiles - 1).sFileName, asBackupFileName(nFileType))
                                End If
                            Next nFileType
                        End If

                        ' Left at the default Date value unless the type was just set for partial
                        ' batch download. In that case an early fixed date is passed so
                        ' DownloadOmniData gets a starting point far in the past.
                        Dim dDate As Date = Nothing

                        If goDBCD.JustSetForPartialBatchDownload("US", manSymbolType(nSymbolType)) Then
                            dDate = #1/1/1990#
                        End If

                        ' Results are OR-ed across types. For example, if stocks return True and
                        ' funds return False, nRet stays True and the function reports success.
                        nRet = nRet Or DownloadOmniData(nSymbolType, sUserID, oLoginResult, oGateway, oDist, nTime, adProratedProgressMinutes(nSymbolType), dDate, bData, sSubscriptionsToUpdate, oDownloadEx)

                        ' Only the most recent error is kept in oEx. A type that finishes without
                        ' an error sets bAnyDataGathered, and that later stops the run from
                        ' failing outright.
                        If oDownloadEx IsNot Nothing Then
                            ' There was an error.
                            oEx = oDownloadEx
                        Else
                            bAnyDataGathered = True
                        End If

                        ' A data run stores the complete and updated dates for the type and
                        ' mirrors the stock complete date into a global. A subscriptions run
                        ' stores fundamentals dates instead, each gated by its own user option
                        ' and, for current fundamentals, by OmniScan entitlement.
                        If bData Then
                            goDBCD.LastCompleteDate("US", manSymbolType(nSymbolType)) = madLastCompleteDate(nSymbolType)
                            If manSymbolType(nSymbolType) = enuSymbolType.enuStock Then
                                gdStocksLastCompleteDate = madLastCompleteDate(nSymbolType).Date
                            End If
                            goDBCD.LastUpdatedDate("US", manSymbolType(nSymbolType)) = madLastUpdatedDate(nSymbolType)
                        Else
                            If gbOmniScanEntitled Then
                                If goGlobals.DownloadCurrentFundamentals Then
                                    goDBCD.FundamentalsDate("US", manSymbolType(nSymbolType)) = madFundamentalsDate(nSymbolType)
                                    goDBCD.FundamentalsLastUpdated("US", manSymbolType(nSymbolType)) = madFundamentalsLastUpdated(nSymbolType)
                                    goDBCD.LastOmniScanEntitledDate("US", manSymbolType(nSymbolType)) = madLastUpdatedDate(nSymbolType)
                                End If
                            End If
                            If goGlobals.DownloadHistoricalFundamentals Then
                                goDBCD.FundamentalsHistoryLastUpdated("US", manSymbolType(nSymbolType)) = madFundamentalsHistoryLastUpdated(nSymbolType)
                            End If
                        End If


                        ' Subscription dates and the subscription collection are saved into the
                        ' type's symbols database for every data run. For a subscriptions run this
                        ' happens only when premium subscriptions are enabled.
                        If bData OrElse goGlobals.DownloadPremiumSubscriptions Then
                            goDBCD.SubscriptionsLastUpdated("US", manSymbolType(nSymbolType), bData) = madLastUpdatedDate(nSymbolType)
                            goDBCD.SubscriptionsLastUpdatedLocalTime("US", manSymbolType(nSymbolType)) = Now
                            maoSubscriptions(nSymbolType).Save(goDBCD.GetSymbolsDatabase("US", manSymbolType(nSymbolType)).Settings, bData)
                        End If

                        ' After the download, each backed-up file type is checked again, starting
                        ' one minute before the saved file date. If the newest file keeps the same
                        ' file date but its last-updated stamp changed, that file was rewritten
                        ' during the download.
                        If bData Then
                            For nFileType = 0 To anSymbolList.Length - 1

                                ' Reload the latest file.
                                If abNeedsUpdate(nFileType) Then
                                    goDBUpdates.GetFileInfo(anSymbolList(nFileType), "US", manSymbolType(nSymbolType), afiFile(nFileType).dFileDate.AddMinutes(-1), False, afiFileList, nNumFiles)
                                    If nNumFiles > 0 AndAlso afiFileList(nNumFiles - 1).dFileDate = afiFile(nFileType).dFileDate AndAlso afiFileList(nNumFiles - 1).dLastUpdated <> afiFile(nFileType).dLastUpdated Then
                                        ' When LoadData succeeds, the rewritten file is deleted
                                        ' and the backup is renamed into its place. UpdateData is
                                        ' then called for the same file date with the loaded data.
                                        ' In every other case only the backup is removed, so no
                                        ' .bak file is left behind.
                                        If goDBUpdates.LoadData(anSymbolList(nFileType), "US", manSymbolType(nSymbolType), afiFile(nFileType).dFileDate, False, bEmptyError, oEmptyData) Then
                                            File.Delete(afiFileList(nNumFiles - 1).sFileName)
                                            RenameFile(asBackupFileName(nFileType), afiFileList(nNumFiles - 1).sFileName, 3)
                                            goDBUpdates.UpdateData(anSymbolList(nFileType), "US", manSymbolType(nSymbolType), afiFile(nFileType).dFileDate, afiFile(nFileType).bArchive, bEmptyError, oEmptyData)
                                        Else
                                            File.Delete(asBackupFileName(nFileType))
                                        End If
                                    Else
                                        File.Delete(asBackupFileName(nFileType))
                                    End If
                                End If
                            Next nFileType
                        End If
                    End If
                    modOTError.Log("DownloadBatch: Completed Symbol Type " & manSymbolType(nSymbolType))
                Next nSymbolType

                TraceInfo("Disconnecting from the distribution server...")
                ' The distribution connection is closed once per run, after all symbol types, and
                ' only when the download loop ran.
                oDist.Disconnect(True)
                TraceInfo("Disconnect from the distribution server completed.")
            End If

            'The gateway connects slowly. We don't need to update dist during the split/dividend
            'checking. The distribution server plays no further role in downloading data.
            TraceInfo("Disconnecting from the gateway server...")
            ' bGatewayConnected is cleared right away so the Finally block does not disconnect a
            ' second time.
            oGateway.Disconnect()
            bGatewayConnected = False
            TraceInfo("Disconnect from the gateway server completed.")

            ' Iterate through the symbol types... but this time we perform the management operations. we also
            ' Update the history for each symbol type.
            If Not bAnyDataGathered AndAlso oEx IsNot Nothing Then
                If CPriviNix.IsPriviNix(oEx, enuGardaRix.enuNotEntitled) Then
                    Throw New CPriviNix(enuGardaRix.enuNotEntitled, TL("Download failed: ") & oEx.Message)
                Else
                    Throw New ApplicationException(TL("Download failed: ") & oEx.Message)
                End If
            End If

            ' For types set for partial batch download, each symbol collected earlier in
            ' asSymbolList is recorded as downloaded now. asSymbolList exists only in a data run,
            ' which is the only case where this loop runs.
            If bData Then
                For nSymbolType = 0 To mnNumSymbolTypes - 1
                    If manSymbolType(nSymbolType) <> -1 Then

                        ' See if its a partial update.
                        If goDBCD.IsDatabaseSetForPartialBatchDownload("US", manSymbolType(nSymbolType)) Then
                            ' This is a partial batch update, we will not update history, and will remove the
                            ' Filter flag. We also need to mark the updated symbols as to get updated as part
                            ' of the just downloaded files.
                            Dim oSyms As CClientDatabase = goDBCD.GetSymbolsDatabase("US", manSymbolType(nSymbolType))
                            If oSyms IsNot Nothing Then
                                For Each sSym As String In asSymbolList(nSymbolType)
                                    oSyms.AddDownloadedSymbol(sSym, Now(), Now())
                                Next
                            End If
                        End If
                    End If
                Next
            End If

            ' Cancellation is checked before the history pass and again at the start of each
            ' symbol type, so an abort stops history updates between types.
            If bUpdateHistory And Not ProcessIsCancelled() Then
                For nSymbolType = 0 To mnNumSymbolTypes - 1
                    If ProcessIsCancelled() Then Exit For

                    If anSymbolType(nSymbolType) = enuSymbolType.enuOption OrElse anSymbolType(nSymbolType) = enuSymbolType.enuIndex Then
                        If Not goGlobals.DownloadOptionsModelingData Then
                            modOTError.Log("DownloadBatch: Options modeling data update skipped, user option.")
                            Continue For
                        End If
                    End If

                    If manSymbolType(nSymbolType) <> -1 Then
                        Dim bAlreadyUpdatedHistory As Boolean = False

                        ' Stocks with OmniScan entitlement, outside a partial batch download,
                        ' first store the fundamentals dates for a subscriptions run. They then
                        ' initialize OmniScans and hook the history cache file to this class's
                        ' status and cancel callbacks.
                        If manSymbolType(nSymbolType) = enuSymbolType.enuStock Then
                            If gbOmniScanEntitled Then
                                ' Handle the case when a partial UPDATE happened
                                If goDBCD.IsDatabaseSetForPartialBatchDownload("US", manSymbolType(nSymbolType)) = False Then
                                    If bData = False Then
                                        If goGlobals.DownloadCurrentFundamentals Then
                                            goDBCD.FundamentalsDate("US", manSymbolType(nSymbolType)) = madFundamentalsDate(nSymbolType)
                                            goDBCD.FundamentalsLastUpdated("US", manSymbolType(nSymbolType)) = madFundamentalsLastUpdated(nSymbolType)
                                        End If
                                        If goGlobals.DownloadHistoricalFundamentals Then
                                            goDBCD.FundamentalsHistoryLastUpdated("US", manSymbolType(nSymbolType)) = madFundamentalsHistoryLastUpdated(nSymbolType)
                                        End If
                                    End If
                                    TraceInfo("Initializing OmniScans, Forced=False...")
                                    InitializeOmniScans(manSymbolType(nSymbolType), True, False, False)
                                    TraceInfo("Initialize OmniScans complete.")

                                    TraceInfo("Initializing the cache file message status support...")
                                    goOneHistoryFile.InitializeStatus(AddressOf OnFileStatus, AddressOf OnFileProgress, AddressOf ProcessIsCancelled, AddressOf EnableCancel)
                                    TraceInfo("Initialize the cache file message status support done.")
                                End If
                            End If
                            ' The Finally block unhooks the cache file status under the same
                            ' condition that hooked it, so a failed history update does not leave
                            ' the hooks in place.
                            Try
                                TraceInfo("Updating history for {0}, OmniScans={1}...", manSymbolType(nSymbolType).ToString, gbOmniScanEntitled)
                                UpdateHistoryForSymbolType("US", manSymbolType(nSymbolType), bData, bAnalyzeSymbolLists, bSelectesScansOnly, gbOmniScanEntitled, adHistoryProgressMinutes(nSymbolType), madLastUpdatedDate(nSymbolType))
                                TraceInfo("Update history for {0} complete.", manSymbolType(nSymbolType).ToString)
                                ' Updated EOD entitlement. And we assume that if we got here, we got OmniScans
                                ' The EOD entitlement propagation has changed.
                                goDBCD.IsEntitledForOmniScan(GetOmniScanProductName, "US", manSymbolType(nSymbolType)) = gbOmniScanEntitled
                                ' Set only when the stock history update completes. If it throws,
                                ' the exception leaves the function instead of reaching the
                                ' fallback below.
                                bAlreadyUpdatedHistory = True
                            Finally
                                If gbOmniScanEntitled Then
                                    If goDBCD.IsDatabaseSetForPartialBatchDownload("US", manSymbolType(nSymbolType)) = False Then
                                        goOneHistoryFile.ResetUserStatus()
                                    End If
                                End If
                            End Try
                        End If

                        ' Runs for every non-stock type, always with OmniScan turned off.
                        If Not bAlreadyUpdatedHistory Then
                            TraceInfo("Updating history for {0}, OmniScans={1}...", manSymbolType(nSymbolType).ToString, gbOmniScanEntitled)
                            UpdateHistoryForSymbolType("US", manSymbolType(nSymbolType), bData, bAnalyzeSymbolLists, bSelectesScansOnly, False, adHistoryProgressMinutes(nSymbolType), madLastUpdatedDate(nSymbolType))
                            TraceInfo("Update history for {0} complete.", manSymbolType(nSymbolType).ToString)
                        End If

                        ' These values come from module fields that the history update sets,
                        ' copied into the caller's arrays at this type's index.
                        abSymbolsDBUpdated(nSymbolType) = mbSymbolsDBUpdated
                        abFieldsListUpdated(nSymbolType) = mbFieldsUpdated
                    End If
                Next nSymbolType

            End If

            ' Progress bars are set to full before the form closes. The form is dropped here, so a
            ' later run creates a fresh one.
            If Not moFrm Is Nothing Then
                moFrm.SetProgressFile(100)
                moFrm.SetProgressOverall(100)
                moFrm.Terminate()
                moFrm = Nothing
            End If
        Finally
            If oMutex IsNot Nothing Then
                oMutex.ReleaseMutex()
            End If
            If bGatewayConnected Then
                oGateway.Disconnect()
            End If
        End Try
        DownloadBatch = nRet
    End Function


    ''' <summary>
    ''' Removes all stored data for one symbol. Returns False without changes when the type's
    ''' database is not installed, and throws when the component is not initialized.
    ''' </summary>
    Public Function DeleteSymbolData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean Implements IOmniDataBatchDownload.DeleteSymbolData

        If Not mbInitialized Then Throw New CPriviNix(enuGardaRix.enuNotInitialized, "Batch Download Component Not Initialized.")

        If goDBCD.IsDatabaseInstalled("US", nSymbolType, False) = False Then
            Return False
        End If

        ' The symbol is converted to the vendor form before it is used, so the cache, both history
        ' stores and the file request all refer to the same key.
        sSymbol = VendorSymbol(sSymbol, sCountry, sExchange, nSymbolType)
        Dim oSym As New TypeSymbol(sSymbol, sCountry, sExchange, nSymbolType)

        ' Delete the data.
        DeleteCachedData(oSym)
        goDBUpdates.DeleteHistory(oSym, False, False)
        goDBCD.DeleteHistory(oSym, True, False)

        ' After the deletes, a request for the symbol's history file is queued with the reason
        ' text "User Delete Data".
        goDBCD.AddFileRequest(sCountry, nSymbolType, enuFileType.enuHistory, goDBUpdates.GetHistoryFileName(oSym), "User Delete Data")

        Return True

    End Function
    ''' <summary>
    ''' Delete symbol data given a delete after date
    ''' </summary>
    ''' <param name="sSymbol"></param>
    ''' <param name="sCountry"></param>
    ''' <param name="sExchange"></param>
    ''' <param name="nSymbolType"></param>
    ''' <param name="dDeleteAfterDate">The date to start deleting from. This date and all dates following will be deleted</param>
    ''' <returns></returns>
    Function DeleteSymbolDataByDate(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                               ByVal nSymbolType As enuSymbolType, ByVal dDeleteAfterDate As Date) As Boolean Implements IOmniDataBatchDownload.DeleteSymbolDataByDate

        ' The history kept ends on the given date and deletion starts the next day. For example, a
        ' cutoff of day D deletes from D plus one through today.
        Dim dStartDate As Date = dDeleteAfterDate.AddDays(1) 'Delete including and after this date

        If Not mbInitialized Then Throw New CPriviNix(enuGardaRix.enuNotInitialized, "Batch Download Component Not Initialized.")

        If goDBCD.IsDatabaseInstalled("US", nSymbolType, False) = False Then
            Return False
        End If

        sSymbol = VendorSymbol(sSymbol, sCountry, sExchange, nSymbolType)
        Dim oSym As New TypeSymbol(sSymbol, sCountry, sExchange, nSymbolType)

        'Delete the data.
        DeleteCachedData(oSym, dStartDate, Date.Today)
        goDBUpdates.DeleteHistory(oSym, dStartDate, Date.Today)
        ' The database history is backed up before its date range is deleted. The whole-symbol
        ' delete above has no such step.
        goDBCD.BackupHistory(oSym, False)
        goDBCD.DeleteHistory(oSym, dStartDate, Date.Today)

        goDBCD.AddFileRequest(sCountry, nSymbolType, enuFileType.enuHistory, goDBUpdates.GetHistoryFileName(oSym), "User Delete Data")

        Return True

    End Function
    ''' <summary>
    ''' Delete a number of bars
    ''' </summary>
    ''' <param name="sSymbol"></param>
    ''' <param name="sCountry"></param>
    ''' <param name="sExchange"></param>
    ''' <param name="nSymbolType"></param>
    ''' <param name="nNumBarsToDelete">The number of bars from the end to be deleted</param>
    ''' <returns></returns>
    Function DeleteSymbolDataByBars(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                                   ByVal nSymbolType As enuSymbolType, ByVal nNumBarsToDelete As Integer) As Boolean Implements IOmniDataBatchDownload.DeleteSymbolDataByBars

        ' Has the same initialization and installation checks as the other delete functions.
        If Not mbInitialized Then Throw New CPriviNix(enuGardaRix.enuNotInitialized, "Batch Download Component Not Initialized.")

        ' return false if  goDBCD.IsDatabaseInstalled("US", nSymbolType)   is false
        If goDBCD.IsDatabaseInstalled("US", nSymbolType, False) = False Then
            Return False
        End If
        sSymbol = VendorSymbol(sSymbol, sCountry, sExchange, nSymbolType)
        Dim oSym As New TypeSymbol(sSymbol, sCountry, sExchange, nSymbolType)
        '' use the input country and nSymbolType.
        Dim dDeleteAfterDate As Date = GetDateNBarsAgo(oSym, nNumBarsToDelete)


        'Delete the data.
        DeleteCachedData(oSym, dDeleteAfterDate, Date.Today)
        goDBUpdates.DeleteHistory(oSym, dDeleteAfterDate, Date.Today)
        goDBCD.BackupHistory(oSym, False)
        goDBCD.DeleteHistory(oSym, dDeleteAfterDate, Date.Today)


        goDBCD.AddFileRequest(sCountry, nSymbolType, enuFileType.enuHistory, goDBUpdates.GetHistoryFileName(oSym), "User Delete Data")

        Return True

    End Function

    ''' <summary>
    ''' Returns a fixed early sentinel date when the database component is missing or the type is
    ''' not installed, so callers always get a comparable Date.
    ''' </summary>
    Function QuotesLastUpdated(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Date Implements IOmniDataBatchDownload.QuotesLastUpdated
        If goDBCD Is Nothing OrElse goDBCD.IsDatabaseInstalled(sCountry, nSymbolType, True) = False Then
            Return #1/1/1900#
        Else
            Return goDBCD.LastUpdatedDate(sCountry, nSymbolType)
        End If
    End Function

    ''' <summary>
    ''' Uses the same sentinel rule as QuotesLastUpdated. bData chooses between the data date and
    ''' the subscriptions date.
    ''' </summary>
    Function SubscriptionsLastUpdated(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bData As Boolean) As Date Implements IOmniDataBatchDownload.SubscriptionsLastUpdated
        If goDBCD Is Nothing OrElse goDBCD.IsDatabaseInstalled(sCountry, nSymbolType, True) = False Then
            Return #1/1/1900#
        Else
            Return goDBCD.SubscriptionsLastUpdatedDate(sCountry, nSymbolType, bData)
        End If
    End Function

    ''' <summary>
    ''' Never returns Nothing. A missing component, an uninstalled type or a missing symbols
    ''' database all give an empty collection.
    ''' </summary>
    Public Function GetSubscriptions(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bData As Boolean) As CSubscriptionCollection
        Dim oResult As New CSubscriptionCollection
        If goDBCD Is Nothing OrElse goDBCD.IsDatabaseInstalled(sCountry, nSymbolType, True) = False Then Return oResult

        Dim oDb As CClientDatabase
        oDb = goDBCD.GetSymbolsDatabase(sCountry, nSymbolType)
        If Not oDb Is Nothing Then
            oResult.Load(oDb.Settings, bData)
        End If
        Return oResult
    End Function

    ''' <summary>
    ''' Returns the number of rows read. Only that many leading elements of each array are filled,
    ''' because the arrays grow in chunks and may be longer. When no symbols database exists it
    ''' returns 0 and leaves both arrays as the caller passed them.
    ''' </summary>
    Public Function GetSymbolNames(sCountry As String, nSymbolType As enuSymbolType, ByRef asSymbols() As String, ByRef asNames() As String) As Integer
        Dim oDb As CClientDatabase

        ' The data globals are initialized first so goDBCD is available even when this is called
        ' before any download.
        InitializeDataGlobals(False, False)

        oDb = goDBCD.GetSymbolsDatabase(sCountry, nSymbolType)
        If oDb Is Nothing Then Return 0

        ReDim asSymbols(-1)
        ReDim asNames(-1)

        Dim nIndex As Integer

        Dim sSql As String
        ' The query filters on the numeric value of the symbol type. Rows come in whatever order
        ' the reader gives.
        sSql = String.Format("SELECT [Symbol], [Name] FROM [Symbols] WHERE [Type]={0}", CInt(nSymbolType))
        Dim oRS As OleDbDataReader
        oRS = oDb.GetDataReaderEx(sSql)

        Try
            Dim nSymbolOrd As Integer = oRS.GetOrdinal("Symbol")
            Dim nNameOrd As Integer = oRS.GetOrdinal("Name")

            While oRS.Read
                ' Both arrays grow together in blocks of 598 slots. On the first row, length 0
                ' grows to 598. After 598 rows, nIndex reaches 598 and the length grows to 1196.
                If nIndex >= asSymbols.Length Then
                    ReDim Preserve asSymbols(nIndex + 597)
                    ReDim Preserve asNames(nIndex + 597)
                End If
                asSymbols(nIndex) = oRS.GetString(nSymbolOrd)
                asNames(nIndex) = oRS.GetString(nNameOrd)

                nIndex += 1
            End While
        Finally
            ' The reader is closed in the Finally block, so a read error still releases it.
            oRS.Close()
        End Try

        Return nIndex

    End Function


End Class

#End Region
