' Runs the history update for one symbol type on a pool thread while the UI thread waits, in the
' Begin/End asynchronous style, with a CASyncStateHistUpdate object serving as the IAsyncResult.
' BeginUpdateHistory prepares the progress form and the state, then starts
' UpdateHistoryDatabaseThread. That worker walks a fixed chain of stages and records its outcome
' in shared module flags and in the state's Exception. EndUpdateHistory pumps messages until the
' state is signalled, rethrows any worker error, then compacts and refreshes the symbols database
' and tears the thread down. AbortUpdateHistory is wired to the form as its cancel handler, and
' the remaining routines apply downloaded definition files and command files.
Option Strict On
Option Explicit On

Imports CallaRo
Imports System.IO
Imports System.Threading
Imports PelviLix
Imports System.Runtime.InteropServices

Partial Public Class CBatchDownload
    Implements CallaRo.IOmniDataBatchDownload

    '---------------------------------------------------------------------------------------
    ' Procedure : BeginUpdateHistory
    ' DateTime  : 2/22/2019
    ' Purpose   : Called to begin the history update process in parallel to downloading of 
    '           : symbols and history data.
    '---------------------------------------------------------------------------------------
    Private Function BeginUpdateHistory(oCallback As AsyncCallback, oState As Object, sCountry As String, _
        nSymbolType As CallaRo.enuSymbolType, bData As Boolean, dProgressFraction As Double, dUpdateDate As Date) As IAsyncResult

        ' The close-form delegate must exist before the worker starts, because AbortUpdateHistory
        ' uses it to close the form from whichever thread calls it; EndUpdateHistory clears it
        ' again.
        mdelAbortCloseForm = New DelegateAbortCloseForm(AddressOf AbortCloseForm)

        ' The form title depends on bData, and AbortUpdateHistory is registered as the handler the
        ' form calls when the user cancels.
        moFrm.Initialize(TL(CStr(IIf(bData, "OmniData Update", "Subscriptions Update."))), AddressOf AbortUpdateHistory)
        If bData Then
            moFrm.SetStatusMessageMinor(TL("%1: Updating History Data...", SymbolTypeDisplayName(nSymbolType)))
        Else
            moFrm.SetStatusMessageMinor(TL("%1: Updating Subscriptions...", SymbolTypeDisplayName(nSymbolType)))
        End If

        ' The worker reads every input from moUpdateHistState, so it is assigned before the thread
        ' is queued at the AddThread call below.
        moUpdateHistState = New CASyncStateHistUpdate(oState, oCallback, nSymbolType, bData, dProgressFraction, dUpdateDate)
        moUpdateHistThread = New CThread("", "UpdateHistoryDatabase", AddressOf UpdateHistoryDatabaseThread, True)
        CThreadPool.AddThread(moUpdateHistThread)
        Return moUpdateHistState
    End Function


    '---------------------------------------------------------------------------------------
    ' Procedure : EndUpdateHistory
    ' DateTime  : 2/22/2019
    ' Purpose   : Completes OmniData History update by waiting for completion of updating
    '           : work started in BeginUpdateHistory and cleaning up. Any exceptions
    '           : which occured during the update process is currently being handled
    '           : within this method.
    '---------------------------------------------------------------------------------------
    Private Sub EndUpdateHistory(oAsyncResult As IAsyncResult, sCountry As String, nSymbolType As CallaRo.enuSymbolType)

        ' The IAsyncResult must be the object returned by BeginUpdateHistory, otherwise this cast
        ' throws before the Try, and none of the cleanup below runs.
        Dim oState As CASyncStateHistUpdate = CType(oAsyncResult, CASyncStateHistUpdate)

        Try
            TraceVerbose("Entering EndUpdateHistory...")

            Dim fComplete As Boolean
            ' Polls the wait handle in 10 ms slices and pumps the message queue between polls, so
            ' the progress form keeps repainting and its cancel button still works while the
            ' worker runs.
            While Not fComplete
                Application.DoEvents()
                fComplete = oAsyncResult.AsyncWaitHandle.WaitOne(10, False)
            End While

            TraceVerbose("EndUpdateHistory: exiting the waiting loop with complete={0}", fComplete)

            ' Worker failures come back through the state's Exception. A user abort arrives as a
            ' CPriviNix carrying enuUserAbort, set by the worker's ThreadAbortException handler.
            If Not (oState.Exception Is Nothing) Then
                TraceVerbose("EndUpdateHistory: State has an exception: {0}", oState.Exception.ToString())

                ' Rewrapping keeps CPriviNix as the thrown type so callers that catch it by
                ' type still match. The original stays as InnerException.
                If TypeOf oState.Exception Is CPriviNix Then
                    Throw New CPriviNix(oState.Exception.Message, oState.Exception)
                Else
                    Throw New Exception(oState.Exception.Message, oState.Exception)
                End If
            End If

        Finally
            ' The Finally runs on success, on error and on abort alike, so compaction and the
            ' symbol refresh happen even when the update failed part way.
            Dim toSymDB As CClientDatabase = goDBCD.GetSymbolsDatabase(sCountry, nSymbolType)

            If modDBUtils.NeedToCompact(toSymDB.Settings, toSymDB.DBPath, 2) Then

                'do not call CleanSymbolsDatabase since this will be run as a seperate batch
                CompactSymbolsDatabase(sCountry, nSymbolType)
            End If

            ' mbSymbolsDBUpdated is set by the worker from UpdateSymbolList, RenameSymbols and
            ' ProcessSQLCommands; cached symbol info is reloaded only when one of them reported a
            ' change.
            If mbSymbolsDBUpdated Then
                TraceVerbose("RefreshSymbolInfo")
                goDBCD.RefreshSymbolInfo(sCountry, nSymbolType)
            End If

            mdelAbortCloseForm = Nothing

            oState.Dispose()
            ' After a cancel, AbortUpdateHistory has already stopped the thread and set the field
            ' to Nothing. The worker also clears the field itself when it finishes successfully,
            ' so StopThread is reached only when the field is still set.
            If Not ProcessIsCancelled() AndAlso (moUpdateHistThread IsNot Nothing) Then
                TraceVerbose("EndUpdateHistory: Stopping moUpdateHistThread...")
                moUpdateHistThread.StopThread()
                TraceVerbose("EndUpdateHistory: moUpdateHistThread stopped successfully.")
                moUpdateHistThread = Nothing
            End If
            moUpdateHistState = Nothing

        End Try

    End Sub

    ''' <summary>
    ''' bFormClosed is True when the form itself is already closing, in which case the form is not
    ''' closed a second time. The method sets mbUserAbort, asks the worker to cancel and waits for
    ''' it.
    ''' </summary>
    Public Sub AbortUpdateHistory(bFormClosed As Boolean)
        mbUserAbort = True
        If (moUpdateHistThread IsNot Nothing) Then
            moUpdateHistThread.Cancel()

            ' Waits up to 60 seconds for the worker to wind down, pumping messages meanwhile. On
            ' timeout it logs and falls through to a forced StopThread.
            Dim dwStart As Date = Now
            While Not (moUpdateHistThread Is Nothing) AndAlso moUpdateHistThread.Thread.IsAlive
                If Now.Subtract(dwStart) > System.TimeSpan.FromSeconds(60) Then
                    CallaRo.modOTError.Log("AbortUpdateHistory: Timeout")
                    Exit While
                End If

                Application.DoEvents()
            End While

            If (Not (moUpdateHistThread Is Nothing)) AndAlso moUpdateHistThread.Thread.IsAlive Then
                moUpdateHistThread.StopThread()
            End If
            moUpdateHistThread = Nothing
        End If

        ' The form is closed through the delegate created in BeginUpdateHistory. Invoke marshals
        ' the call to the form's thread when this runs on another thread.
        If (Not (moFrm Is Nothing)) And (Not bFormClosed) Then
            If moFrm.InvokeRequired Then
                moFrm.Invoke(mdelAbortCloseForm)
            Else
                mdelAbortCloseForm.Invoke()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reports the cancel to status listeners before terminating the form, then drops the reference
    ''' so later code sees no form.
    ''' </summary>
    Public Sub AbortCloseForm()
        If Not (moFrm Is Nothing) Then
            HistUpdateStatusNotify(enuHistoryUpdateStatus.enuCancelled, TL("User initiated cancel"))

            moFrm.Terminate()    'Vb terminates the class object
            moFrm = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Completion callback handed to BeginUpdateHistory. The worker calls it through InvokeCallback
    ''' only on success, so the "Completed" message never appears after an error.
    ''' </summary>
    Private Sub CallBackUpdateHistory(oAsyncResult As IAsyncResult)

        Dim oState As CASyncStateHistUpdate = CType(oAsyncResult, CASyncStateHistUpdate)
        moFrm.SetStatusMessageMinor(TL(CStr(IIf(oState.Data, "%1: Update History Database Completed.", "%1: Update Subscriptions Completed.")), SymbolTypeDisplayName(oState.SymbolType)))

        oState.Dispose()
    End Sub

    Private Sub UpdateHistoryDatabaseThread()

        TraceVerbose("Entering UpdateHistoryThread...")

        ' The worker always works on the "US" symbols database. BeginThreadUpdate is paired with
        ' EndThreadUpdate in the Finally, so the pair is balanced on every exit path.
        Dim toSymDB As CClientDatabase = goDBCD.GetSymbolsDatabase("US", moUpdateHistState.SymbolType)
        toSymDB.BeginThreadUpdate()

        Try

            ' Resets the per-run change flags and the updated-fields collection, so that values
            ' from an earlier run are not reported again.
            mbListsUpdated = False
            mbFieldsUpdated = False
            mbFundamentalsUpdated = False
            mcolFieldsUpdated.Clear()

            ' Stays False unless mbGuessUpdate is set. Under mbMaintenance the history check uses
            ' a margin of 0 instead of NUM_QUOTE_FILES_MARGIN.
            Dim bMustCompactHist As Boolean      'TRUE if a complete update is needed
            If mbGuessUpdate Then
                TraceVerbose("Guess update...")

                If mbForceUpdate Then       ' 318 Don't do MustCompactHist check if Recover was used
                    bMustCompactHist = True
                Else
                    bMustCompactHist = MustCompactHistory("US", moUpdateHistState.SymbolType, _
                        CInt(IIf(mbMaintenance, 0, NUM_QUOTE_FILES_MARGIN)))
                End If
            End If

            TraceVerbose("SetPercentageStatusValues")
            ' Fills madProcessPercent for this run. Each stage below takes ProgressFraction *
            ' madProcessPercent(mnCurProcess) as its share, so every mnCurProcess increment moves
            ' the next stage onto its own entry.
            SetPercentageStatusValues(gbOmniScanEntitled, mbMaintenance, bMustCompactHist)

            Dim atRenameRecs() As TypeRenameRec
            Dim lRenameRowCount As Integer
            TraceVerbose("UpdateSymbolList")
            ' Rename records are collected here but applied only near the end by RenameSymbols,
            ' after the history data has been processed.
            mbSymbolsDBUpdated = UpdateSymbolList(moUpdateHistState.SymbolType, moUpdateHistState.UpdateDate, _
                moUpdateHistState.ProgressFraction * madProcessPercent(mnCurProcess), atRenameRecs, lRenameRowCount)
            mnCurProcess += 1

            If gbOmniScanEntitled Then
                TraceVerbose("CreateCacheFile")
                CreateCacheFile("US", moUpdateHistState.SymbolType)
            End If

            ' Fundamentals, industry groups, folders and lists are skipped in maintenance mode and
            ' when a debug symbol is set. Industry groups, folders and lists get 0 as their share
            ' of overall progress.
            If Not mbMaintenance AndAlso (msDebugSymbol.Length = 0) Then
                'Implies mbMaintenance = False

                CheckHistUpdateCanceled()

                TraceVerbose("UpdateFundamentalCriteriaInfo")
                mbFieldsUpdated = UpdateFundamentalCriteriaInfo(moUpdateHistState.SymbolType, 0)

                CheckHistUpdateCanceled()
                TraceVerbose("UpdateIndustryGroupInfo")
                UpdateIndustryGroupInfo(moUpdateHistState.SymbolType, 0)

                CheckHistUpdateCanceled()
                TraceVerbose("UpdateFoldersInfo")
                UpdateFoldersInfo(moUpdateHistState.SymbolType, 0)

                CheckHistUpdateCanceled()
                TraceVerbose("UpdateListsInfo")
                mbListsUpdated = UpdateListsInfo(moUpdateHistState.SymbolType, 0)

                If gbOmniScanEntitled Then
                    CheckHistUpdateCanceled()
                    TraceVerbose("UpdateFundamentalInfo")
                    mbFundamentalsUpdated = UpdateFundamentalInfo(moUpdateHistState.SymbolType, moUpdateHistState.ProgressFraction * madProcessPercent(mnCurProcess))
                    mnCurProcess += 1
                    TraceVerbose("UpdateFundamentalHistory")
                    ' Or keeps mbFundamentalsUpdated True if either the fundamental info step or
                    ' the fundamental history step changed data.
                    mbFundamentalsUpdated = mbFundamentalsUpdated Or UpdateFundamentalHistory(moUpdateHistState.SymbolType, moUpdateHistState.ProgressFraction * madProcessPercent(mnCurProcess))
                End If
            End If

            mnCurProcess += 1

            CheckHistUpdateCanceled()
            TraceVerbose("UpdateSubscriptionsData")
            ' Runs twice, first with False and then with True (traced as V2). Both runs add to the
            ' same mcolFieldsUpdated, and mbSubscriptionsUpdated is True if either run changed
            ' anything.
            mbSubscriptionsUpdated = UpdateSubscriptionsData(False, moUpdateHistState.SymbolType, moUpdateHistState.ProgressFraction * madProcessPercent(mnCurProcess), mcolFieldsUpdated)
            mnCurProcess += 1

            TraceVerbose("UpdateSubscriptionsDataV2")
            mbSubscriptionsUpdated = mbSubscriptionsUpdated Or UpdateSubscriptionsData(True, moUpdateHistState.SymbolType, moUpdateHistState.ProgressFraction * madProcessPercent(mnCurProcess), mcolFieldsUpdated)
            mnCurProcess += 1

            ' The cache counts as valid only for an entitled user whose run needed compaction but
            ' for whom a second MustCompactHistory check with the normal margin now says no. For
            ' example, entitled with bMustCompactHist True and the recheck False gives True; any
            ' False input gives False.
            Dim fValidCacheFile As Boolean = gbOmniScanEntitled AndAlso bMustCompactHist AndAlso _
                Not MustCompactHistory("US", moUpdateHistState.SymbolType, NUM_QUOTE_FILES_MARGIN)

            Dim atFileInfo() As TypeFileInfo = Nothing
            Dim lFileCount As Integer
            ' If there is no valid cache and GetFileInfo finds no enuCHist files, the jump skips
            ' loading the cache into memory.
            If Not fValidCacheFile AndAlso
                    Not goDBUpdates.GetFileInfo(enuFileType.enuCHist, "US", moUpdateHistState.SymbolType, New Date(1970, 1, 1), True, atFileInfo, lFileCount) Then

                GoTo NoCacheFile
            End If

            TraceVerbose("SetStatusMessageMinor")
            moFrm.SetStatusMessageMinor(TL("Loading the data files into memory..."))

            TraceVerbose("RefreshCache1")
            RefreshCache(moUpdateHistState.SymbolType, gbOmniScanEntitled)
            ' When the GoTo skips this line, fCacheLoaded keeps its default False, and the
            ' no-compaction branch below loads the cache instead.
            Dim fCacheLoaded As Boolean = True

NoCacheFile:

            CheckHistUpdateCanceled()
            TraceVerbose("ApplyHistoryUpdates")
            ApplyHistoryUpdates(moUpdateHistState.SymbolType, moUpdateHistState.ProgressFraction * madProcessPercent(mnCurProcess))
            mnCurProcess += 1

            ' Compaction path: the cache is released before SaveQuotes and the correction and
            ' split stages, then reloaded in the Finally even if one of them throws.
            If bMustCompactHist Then
                If fValidCacheFile AndAlso (msDebugSymbol.Length = 0) Then
                    TraceVerbose("UpdateCacheFile")
                    UpdateCacheFile("US", moUpdateHistState.SymbolType)
                End If

                TraceVerbose("ReleaseCacheMemory")
                ReleaseCacheMemory("US", moUpdateHistState.SymbolType)

                Try
                    CheckHistUpdateCanceled()
                    TraceVerbose("SaveQuotes")
                    SaveQuotes(moUpdateHistState.SymbolType, moUpdateHistState.ProgressFraction * madProcessPercent(mnCurProcess))
                    mnCurProcess += 1

                    TraceVerbose("ApplyCorrections")
                    ApplyCorrections(moUpdateHistState.SymbolType, moUpdateHistState.ProgressFraction * madProcessPercent(mnCurProcess))

                    mnCurProcess += 1
                    TraceVerbose("CompactSplitFiles (splits)")
                    CompactSplitFiles(moUpdateHistState.SymbolType, False, moUpdateHistState.ProgressFraction * madProcessPercent(mnCurProcess))
                    TraceVerbose("CompactSplitFiles (dividends)")
                    CompactSplitFiles(moUpdateHistState.SymbolType, True, moUpdateHistState.ProgressFraction * madProcessPercent(mnCurProcess))

                    mnCurProcess += 1
                    ' The last history update date is set to the last complete date only after
                    ' every compaction stage has finished without throwing.
                    goDBCD.LastHistUpdateDate("US", moUpdateHistState.SymbolType) = goDBCD.LastCompleteDate("US", moUpdateHistState.SymbolType)

                    ForceGC()

                    If gbOmniScanEntitled AndAlso (Not fValidCacheFile) AndAlso (msDebugSymbol.Length = 0) Then
                        TraceVerbose("UpdateCacheFileComplete")
                        UpdateCacheFileComplete("US", moUpdateHistState.SymbolType)
                    End If
                Finally
                    TraceVerbose("ForceGC")
                    ForceGC()
                    TraceVerbose("RefreshCache2")
                    RefreshCache(moUpdateHistState.SymbolType, True)
                End Try

                TraceVerbose("GetSymbolsDatabase")
                With goDBCD.GetSymbolsDatabase("US", moUpdateHistState.SymbolType)
                    ' The "CacheFile" settings section is removed once compaction is done.
                    .Settings.DeleteSection("CacheFile")
                End With

            Else
                ' Without compaction, the three stage slots used by SaveQuotes, ApplyCorrections
                ' and CompactSplitFiles are skipped at once (+3), matching the three increments on
                ' the compaction path.
                If Not fCacheLoaded Then
                    TraceVerbose("RefreshCache3")
                    RefreshCache(moUpdateHistState.SymbolType, gbOmniScanEntitled)
                End If
                mnCurProcess += 3
            End If

            TraceVerbose("RenameSymbols")
            mbSymbolsDBUpdated = mbSymbolsDBUpdated Or RenameSymbols(moUpdateHistState.SymbolType, moUpdateHistState.ProgressFraction * madProcessPercent(mnCurProcess), atRenameRecs, lRenameRowCount)

            TraceVerbose("DeleteFiles")
            ' The enuSymbolInfoV2 update files are deleted after the renames are applied.
            goDBUpdates.DeleteFiles("US", moUpdateHistState.SymbolType, enuFileType.enuSymbolInfoV2)


            mnCurProcess += 1

            TraceVerbose("ProcessSQLCommands")
            mbSymbolsDBUpdated = mbSymbolsDBUpdated Or ProcessSQLCommands("US", moUpdateHistState.SymbolType, moUpdateHistState.ProgressFraction * madProcessPercent(mnCurProcess))
            mnCurProcess += 1

        Catch ex As ThreadAbortException
            moUpdateHistThread.Exception = New CPriviNix(enuGardaRix.enuUserAbort)
            moUpdateHistState.Exception = New CPriviNix(enuGardaRix.enuUserAbort)
            moUpdateHistState.SignalCompletion()
            TraceVerbose("UpdateHistoryThread thread aborted.")

        Catch ex As Exception
            TraceVerbose("UpdateHistoryThread thread error: {0}", ex.ToString())
            CThreadPool.LastErrNumber = Err.Number

            If Not (moUpdateHistThread Is Nothing) Then
                moUpdateHistThread.Exception = ex
            End If

            If Not (moUpdateHistState Is Nothing) Then
                moUpdateHistState.Exception = ex
                moUpdateHistState.SignalCompletion()
            End If
            Exit Sub
        Finally
            toSymDB.EndThreadUpdate()
        End Try

        ' The callback runs before SignalCompletion, so its status message is shown before
        ' EndUpdateHistory stops waiting.
        TraceVerbose("InvokeCallback")
        moUpdateHistState.InvokeCallback()

        TraceVerbose("SignalCompletion")
        moUpdateHistState.SignalCompletion()

        moUpdateHistThread = Nothing
        TraceVerbose("Exiting UpdateHistoryThread with success")
    End Sub

    ''' <summary>
    ''' The single history file is unloaded only for entitled users whose database is not set for a
    ''' partial batch download. The cache is terminated and garbage collection forced in every case.
    ''' </summary>
    Private Sub ReleaseCacheMemory(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType)
        If gbOmniScanEntitled AndAlso (goOneHistoryFile IsNot Nothing) AndAlso Not goDBCD.IsDatabaseSetForPartialBatchDownload(sCountry, nSymbolType) Then
            goOneHistoryFile.Unload()
        End If

        TerminateCache(nSymbolType)
        ForceGC()
    End Sub

    ''' <summary>
    ''' The database-update files are first checked without applying them. If none would change the
    ''' definition and there are no file-command files, those update files are deleted and nothing
    ''' else happens.
    ''' </summary>
    Private Sub ProcessCriticalUpdates(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType)

        Dim atFileInfo() As TypeFileInfo = Nothing
        Dim lFileCount As Integer

        goDBUpdates.GetFileInfo(enuFileType.enuDatabaseUpdate, "US", nSymbolType, New Date(1970, 1, 1), False, _
            atFileInfo, lFileCount)
        Dim fUpdateDBDef As Boolean = (lFileCount > 0) AndAlso UpdateDBDefinition(nSymbolType, True)
        Dim fProcessFileCmds As Boolean = goDBUpdates.GetFileInfo(enuFileType.enuFileCommands, sCountry, nSymbolType, _
            New Date(1970, 1, 1), False, Nothing, 0)

        If Not (fUpdateDBDef Or fProcessFileCmds) Then
            Dim I As Integer
            For I = 0 To lFileCount - 1
                File.Delete(atFileInfo(I).sFileName)
            Next

            Exit Sub
        End If

        ' The database is released while commands and definition changes run, and cancel is turned
        ' off so these steps cannot be interrupted part way. The Finally restores both even on
        ' error.
        ReleaseDatabase(sCountry, nSymbolType, True, True, False)
        Try
            moFrm.SetCancelable(False)

            ' File commands run before the definition update.
            If fProcessFileCmds Then
                ProcessFileCommands(sCountry, nSymbolType)
            End If

            If fUpdateDBDef Then
                UpdateDBDefinition(nSymbolType, False)
            End If
        Finally
            moFrm.SetCancelable(True)
            AcquireDatabase(sCountry, nSymbolType, True, True, False)
        End Try
    End Sub

    ''' <summary>
    ''' With bCheckOnly, the method returns True as soon as one file would change the definition and
    ''' deletes nothing. For example, with three files where the second would change it, it stops
    ''' after two. Otherwise it applies every file, deleting each one after it is processed.
    ''' </summary>
    Private Function UpdateDBDefinition(ByVal nSymbolType As enuSymbolType, ByVal bCheckOnly As Boolean) As Boolean
        Dim atFileInfo() As TypeFileInfo = Nothing
        Dim lFileCount As Integer
        Dim I As Integer
        Dim fUpdatedDef As Boolean = False
        Dim nStartTime As Long = Date.Now.Ticks
        Dim sSymbolType As String = SymbolTypeDisplayName(nSymbolType)

        If Not bCheckOnly Then
            HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, TL("%1: Updating Database Definition...", sSymbolType))
        End If

        Log("{0}: Updating Database Definition (Check only = {1})...", New Object() {sSymbolType, bCheckOnly})

        goDBUpdates.GetFileInfo(enuFileType.enuDatabaseUpdate, "US", nSymbolType, New Date(1970, 1, 1), False, _
            atFileInfo, lFileCount)

        For I = 0 To lFileCount - 1
            Log("{0}: Updating Database Definition ({1})...", New Object() {sSymbolType, atFileInfo(I).sFileName})
            If Not bCheckOnly Then
                moFrm.SetStatusMessageMinor(TL("Updating Database Definition  %1...", atFileInfo(I).dFileDate.ToShortDateString()))
            End If

            If goDBCD.UpdateDatabaseDefinition("US", nSymbolType, atFileInfo(I).sFileName, bCheckOnly) Then
                fUpdatedDef = True
                If bCheckOnly Then Exit For
            End If

            If Not bCheckOnly Then
                File.Delete(atFileInfo(I).sFileName)
                Thread.Sleep(5)
            End If

            Application.DoEvents()
        Next

        TraceTiming(nStartTime, String.Format(TL("Updating Database for %1 files took (Check only = %2)", lFileCount, bCheckOnly)))
        Return fUpdatedDef
    End Function

    Private Sub ProcessFileCommands(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType)
        Dim atFileInfo() As TypeFileInfo = Nothing
        Dim lFileCount As Integer
        Dim I As Integer
        Dim nStartTime As Long = Date.Now.Ticks
        Dim sSymbolType As String = SymbolTypeDisplayName(nSymbolType)

        HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, TL("%1: Processing File Commands...", sSymbolType))

        Log("{0}: Processing File Commands...", New Object() {sSymbolType})

        goDBUpdates.GetFileInfo(enuFileType.enuFileCommands, sCountry, nSymbolType, New Date(1970, 1, 1), False, _
            atFileInfo, lFileCount)

        ' A file is deleted only after all of its commands have run. An exception from
        ' ProcessFileCommandsFile propagates and leaves that file and any later ones in place.
        For I = 0 To lFileCount - 1
            Log("{0}: Processing File Commands ({1})...", New Object() {sSymbolType, atFileInfo(I).sFileName})
            moFrm.SetStatusMessageMinor(TL("Processing Commands %1...", atFileInfo(I).dFileDate.ToShortDateString()))

            ProcessFileCommandsFile(sCountry, nSymbolType, atFileInfo(I).sFileName)

            File.Delete(atFileInfo(I).sFileName)

            Thread.Sleep(5)

            Application.DoEvents()
        Next

        TraceTiming(nStartTime, String.Format(TL("Processing File Commands for %1 files took ", lFileCount)))
    End Sub

    ''' <summary>
    ''' The StreamReader detects the encoding from a byte-order mark. It is closed in the Finally
    ''' even when the header check throws.
    ''' </summary>
    Private Sub ProcessFileCommandsFile(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, _
            sCmdFile As String)

        Dim tsStream As StreamReader = New StreamReader(sCmdFile, True)
        Dim asHeader() As String
        Dim sCommand As String

        Try
            sCommand = tsStream.ReadLine()
            If sCommand Is Nothing Then
                Throw New ApplicationException(TL("Empty SQL commands file."))
            End If

            ' The first line is a "name=version" header. For example, "Version=2.1" against a
            ' moVersionFCM of 2.0 compares greater and is rejected. A header without "=" has no
            ' second element and throws an IndexOutOfRangeException.
            asHeader = sCommand.Split("=".ToCharArray)
            If (New Version(asHeader(1))).CompareTo(moVersionFCM) > 0 Then
                Throw New ApplicationException(TL("Invalid version. SQL commands file not processed."))
            End If

            ' Reads to end of file, skipping blank and whitespace-only lines. Each other line goes
            ' to ProcessFileCommand untrimmed.
            Do
                sCommand = tsStream.ReadLine()
                If sCommand Is Nothing Then
                    Exit Do
                ElseIf sCommand.Trim.Length > 0 Then
                    ProcessFileCommand(sCountry, nSymbolType, sCommand)
                End If
            Loop

        Finally
            tsStream.Close()
        End Try
    End Sub

    Private Sub ProcessFileCommand(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, _
            sCommand As String)

        Log("Processing File Command: {0}", New Object() {sCommand})
        Dim sCmd As String
        Dim sParam As String
        ' Splits at the first space. For example, "DELETE Data\*.tmp" gives the command DELETE
        ' with the parameter "Data\*.tmp". A line with a leading space gives position 0, so the
        ' whole untrimmed line becomes the command and falls into Case Else.
        Dim lSpacePos As Integer = sCommand.IndexOf(" ")

        If lSpacePos <= 0 Then
            sCmd = sCommand
            sParam = String.Empty
        Else
            sCmd = sCommand.Substring(0, lSpacePos).Trim
            sParam = sCommand.Substring(lSpacePos + 1).Trim
        End If

        Select Case sCmd.ToUpper
            Case "DELETE"
                ProcessDeleteCommand(sParam)

            Case "COMPACT"
                ' COMPACT with no parameter compacts the current symbols database. With a
                ' parameter, that path relative to the root folder is compacted.
                If (sParam = String.Empty) Then
                    ProcessCompactCommand(sCountry, nSymbolType)
                Else
                    ProcessCompactCommand(sParam)
                End If

            Case Else
                Log("File Command not supported: {0}", New Object() {sCommand})
        End Select
    End Sub

    ''' <summary>
    ''' Both paths are made absolute, which resolves "..", and given a trailing backslash. That way
    ''' "C:\Root2" does not pass as under "C:\Root\", while the root folder itself does. The
    ''' comparison ignores case.
    ''' </summary>
    Private Function IsUnderRootPath(ByVal sPath As String) As Boolean
        Dim sBase As String = Path.GetFullPath(String.Concat(gsRootPath, "\"))
        If Not sBase.EndsWith("\") Then sBase = String.Concat(sBase, "\")

        Dim sFull As String = Path.GetFullPath(sPath)
        If Not sFull.EndsWith("\") Then sFull = String.Concat(sFull, "\")

        Return sFull.StartsWith(sBase, StringComparison.OrdinalIgnoreCase)
    End Function

    Private Sub ProcessDeleteCommand(ByVal sFileToDelete As String)
        ' The parameter is taken relative to the root folder. Only its directory part is checked
        ' against the root, and its file-name part may hold wildcards for GetFiles.
        Dim sDirectory As String = Path.GetDirectoryName(String.Concat(gsRootPath, "\", sFileToDelete))
        If String.IsNullOrEmpty(sDirectory) OrElse Not IsUnderRootPath(sDirectory) Then
            Log("ProcessDeleteCommand: path outside root folder - {0}", New Object() {sFileToDelete})
            Exit Sub
        End If

        With New DirectoryInfo(sDirectory)
            If Not .Exists Then
                Exit Sub
            End If

            Dim sFileName As String = Path.GetFileName(sFileToDelete)
            Dim atFileInfo() As FileInfo = .GetFiles(sFileName)
            Dim lI As Integer

            ' A failed delete is logged, and the loop goes on to the remaining matching files.
            For lI = 0 To atFileInfo.Length - 1
                Try
                    File.Delete(atFileInfo(lI).FullName)
                Catch ex As Exception
                    LogError(ex, Err.Number, Err.Description, True)
                End Try
            Next
        End With
    End Sub

    ''' <summary>
    ''' The path is taken relative to the root folder. A path outside the root or a missing file is
    ''' only logged, and compaction errors are logged instead of thrown.
    ''' </summary>
    Private Sub ProcessCompactCommand(ByVal sDatabase As String)
        Dim sDBPath As String = String.Concat(gsRootPath, "\", sDatabase)

        Try
            If Not IsUnderRootPath(sDBPath) Then
                Log("ProcessCompactCommand: path outside root folder - {0}", New Object() {sDBPath})
            ElseIf File.Exists(sDBPath) Then
                DBCompact(sDBPath)
            Else
                Log("ProcessCompactCommand: database not found - {0}", New Object() {sDBPath})
            End If
        Catch ex As Exception
            LogError(ex, Err.Number, Err.Description, True)
        End Try
    End Sub

    Private Sub ProcessCompactCommand(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType)
        Try
            goDBCD.CompactDatabase(sCountry, nSymbolType)
        Catch ex As Exception
            LogError(ex, Err.Number, Err.Description, True)
        End Try
    End Sub

    Private Function UpdateIndustryGroupInfo(ByVal nSymbolType As enuSymbolType, ByVal dOverallPercent As Double) As Boolean
        Dim atFileInfo() As TypeFileInfo = Nothing
        Dim lFileCount As Integer
        Dim fType As enuFileType = enuFileType.enuFunIndustryGroup
        Dim I As Integer
        Dim sSymbolType As String = SymbolTypeDisplayName(nSymbolType)

        HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, TL("%1: Updating Industry Group Info...", sSymbolType))

        Log("{0}: Updating Industry Group Info ...", New Object() {sSymbolType})

        moFrm.SetProgressFile(0)
        Dim nStartTime As Long = Date.Now.Ticks
        goDBUpdates.GetFileInfo(fType, "US", nSymbolType, New Date(1970, 1, 1), False, _
            atFileInfo, lFileCount)

        ' Overall progress is measured from its value on entry. For example, with 40, a share of
        ' 10 and 4 files, the steps set 40, 42, 45 and 48 (CInt rounds 2.5 to 2), and the final
        ' call sets 50.
        Dim lCurProgress As Integer = moFrm.ProgressOverall

        For I = 0 To lFileCount - 1
            CheckHistUpdateCanceled()

            TraceInfo("{0}: Processing Industry Group updates ({1})...", New Object() {sSymbolType, atFileInfo(I).sFileName})

            moFrm.SetStatusMessageMinor(TL("%1: Processing Industry Group updates for %2...", sSymbolType, atFileInfo(I).dFileDate.ToShortDateString()))

            goDBCD.UpdateIndustryGroupInfo("US", nSymbolType, atFileInfo(I).sFileName)

            File.Delete(atFileInfo(I).sFileName)
            ' File progress is set before the file counts as done, so it reads 0, 25, 50 and 75
            ' for four files and never 100. With zero files the loop does not run, so there is no
            ' division by zero.
            moFrm.SetProgressFile(CInt(100 * I / lFileCount))

            moFrm.SetProgressOverall(lCurProgress + CInt(dOverallPercent * I / lFileCount))
            If moUpdateHistThread IsNot Nothing Then
                moUpdateHistThread.Sleep(5)
            End If
            Application.DoEvents()
        Next

        TraceTiming(nStartTime, String.Format("Updating Industry Groups for {0} files took ", lFileCount))

        moFrm.SetProgressOverall(lCurProgress + CInt(dOverallPercent))
        HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, TL("%1: Update Industry Groups completed.", sSymbolType))
        ' Returns True whenever any industry-group files were found, whether or not they changed
        ' data.
        Return (lFileCount > 0)
    End Function

End Class
