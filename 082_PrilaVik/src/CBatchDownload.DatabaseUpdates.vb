' Applies downloaded batch update files to the local database, caches and one-history file, one
' category per method. Most methods share a pattern. They ask goDBUpdates for the pending files of
' one file type and symbol type, hand each file to a goDBCD or cache method and then delete it.
' They also move the form's file bar and a slice of the overall bar measured from where the
' overall bar stood when the loop began. Each loop checks for cancellation, sleeps briefly on
' moUpdateHistThread when it exists and pumps window messages. UpdateSymbolList passes a rename
' array by reference for each symbol file, and RenameSymbols takes such an array to merge
' old-symbol history into the new symbol. Writes to the one-history file are wrapped in
' BeginWrite/EndWrite pairs that only run when entitled and not set for partial batch download.
Option Strict On

Imports CallaRo.modOTError
Imports System.Collections.Generic
Imports System.Collections.Specialized
Imports System.IO
Imports PelviLix.modUtilityMain
Imports PrilaVik.modPrilaVikStorage

Partial Public Class CBatchDownload
	Implements CallaRo.IOmniDataBatchDownload


    ''' <summary>
    ''' Applies each pending folders file for the symbol type, in the order GetFileInfo returns
    ''' them, then deletes it. dOverallPercent is the number of overall-bar points this step may
    ''' consume. With zero files the loop is skipped, but the overall bar still advances by the full
    ''' share at the end.
    ''' </summary>
    Private Sub UpdateFoldersInfo(ByVal nSymbolType As CallaRo.enuSymbolType, ByVal dOverallPercent As Double)

        Dim atFiles() As TypeFileInfo
        Dim nNumFiles As Integer
        Dim nFile As Integer
        Dim lTimeStamp As Long

        Dim sSymbolType As String = PrilaVik.modPrilaVikStorage.SymbolTypeDisplayName(nSymbolType)

        HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, CallaRo.modLocalize.TL("%1: Updating Folders ...", sSymbolType))
        moFrm.SetProgressFile(0)

        lTimeStamp = Date.Now.Ticks
        ' The 1970 date literal and False flag are the same in nearly every sibling;
        ' ApplyHistoryUpdates is the one caller here that passes True.
        goDBUpdates.GetFileInfo(modPrilaVikStorage.enuFileType.enuFunFolders, "US", nSymbolType, #1/1/1970#, False, atFiles, nNumFiles)

        ' Captured once so each iteration sets the overall bar relative to this base instead of
        ' adding to a moving value.
        Dim nStartProgressOverall As Integer = moFrm.ProgressOverall
        For nFile = 0 To nNumFiles - 1
            ' Checked once per file, before any work on it, so a cancel is seen between files.
            CheckHistUpdateCanceled()
            CallaRo.modOTError.Log("{0}: Processing Folders updates ({1})...", sSymbolType, atFiles(nFile).sFileName)
            moFrm.SetStatusMessageMinor(CallaRo.modLocalize.TL("%1: Processing Folders updates for  %2...", sSymbolType, atFiles(nFile).dFileDate.ToShortDateString))
            goDBCD.UpdateFoldersInfo("US", nSymbolType, atFiles(nFile).sFileName)
            ' Runs only after the apply call returns, so a file whose apply throws is left on
            ' disk.
            File.Delete(atFiles(nFile).sFileName)
            ' Reports files finished before the current one: with 4 files the bar shows 0, 25, 50,
            ' 75, and never 100 inside the loop.
            moFrm.SetProgressFile(CInt((100 * nFile) / nNumFiles))
            moFrm.SetProgressOverall(nStartProgressOverall + CInt(dOverallPercent * nFile / nNumFiles))
            ' Yields briefly on the history thread when one is set, and DoEvents lets the form
            ' repaint and react during long runs.
            If moUpdateHistThread IsNot Nothing Then moUpdateHistThread.Sleep(5)
            Application.DoEvents()
        Next

        PelviLix.modAppUtils.TraceTiming(lTimeStamp, CallaRo.modLocalize.TL("Updating Folders for {%1} files took ", nNumFiles))
        ' Snaps the overall bar to base plus the full share, covering the last file and any
        ' rounding loss.
        moFrm.SetProgressOverall(nStartProgressOverall + CInt(dOverallPercent))
        HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, CallaRo.modLocalize.TL("%1: Update Folders completed.", sSymbolType))

    End Sub

    ''' <summary>
    ''' Same loop as folders, but when the database is set for partial batch download the list files
    ''' are only deleted, not applied. The result is True whenever any list file was found, even if
    ''' every one was skipped.
    ''' </summary>
    Private Function UpdateListsInfo(ByVal nSymbolType As CallaRo.enuSymbolType, ByVal dOverallPercent As Double) As Boolean

        Dim atFiles() As TypeFileInfo
        Dim nNumFiles As Integer
        Dim nFile As Integer
        Dim lTimeStamp As Long
        Dim bPartialBatchDoWnload As Boolean

        Dim sSymbolType As String = PrilaVik.modPrilaVikStorage.SymbolTypeDisplayName(nSymbolType)

        HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, CallaRo.modLocalize.TL("%1: Updating Lists ...", sSymbolType))
        moFrm.SetProgressFile(0)
        ' Read once before the loop, so every file in this run gets the same decision.
        bPartialBatchDoWnload = IsSetForPartialBatchDownload("US", nSymbolType)

        lTimeStamp = Date.Now.Ticks
        goDBUpdates.GetFileInfo(modPrilaVikStorage.enuFileType.enuFunLists, "US", nSymbolType, #1/1/1970#, False, atFiles, nNumFiles)

        Dim nStartProgressOverall As Integer = moFrm.ProgressOverall
        For nFile = 0 To nNumFiles - 1
            CheckHistUpdateCanceled()
            If Not bPartialBatchDoWnload Then
                CallaRo.modOTError.Log("{0}: Processing Lists updates ({1})...", sSymbolType, atFiles(nFile).sFileName)
                moFrm.SetStatusMessageMinor(CallaRo.modLocalize.TL("%1: Processing Lists updates for  %2...", sSymbolType, atFiles(nFile).dFileDate.ToShortDateString))
                goDBCD.UpdateListsInfo("US", nSymbolType, atFiles(nFile).sFileName)
            End If

            File.Delete(atFiles(nFile).sFileName)
            moFrm.SetProgressFile(CInt((100 * nFile) / nNumFiles))
            moFrm.SetProgressOverall(nStartProgressOverall + CInt(dOverallPercent * nFile / nNumFiles))
            If moUpdateHistThread IsNot Nothing Then moUpdateHistThread.Sleep(5)
            Application.DoEvents()
        Next

        PelviLix.modAppUtils.TraceTiming(lTimeStamp, CallaRo.modLocalize.TL("Updating Lists for {%1} files took ", nNumFiles))
        moFrm.SetProgressOverall(nStartProgressOverall + CInt(dOverallPercent))
        HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, CallaRo.modLocalize.TL("%1: Update Lists completed.", sSymbolType))
        Return (nNumFiles > 0)

    End Function

    ''' <summary>
    ''' Applies every fundamental criteria file through UpdateFundamentalCriteriaInformation,
    ''' deleting each afterwards. Returns True if any file was found.
    ''' </summary>
    Private Function UpdateFundamentalCriteriaInfo(ByVal nSymbolType As CallaRo.enuSymbolType, ByVal dOverallPercent As Double) As Boolean

        Dim atFiles() As TypeFileInfo
        Dim nNumFiles As Integer
        Dim nFile As Integer
        Dim lTimeStamp As Long

        Dim sSymbolType As String = PrilaVik.modPrilaVikStorage.SymbolTypeDisplayName(nSymbolType)

        HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, CallaRo.modLocalize.TL("%1: Updating Fundamental Fields...", sSymbolType))
        CallaRo.modOTError.Log("{0}: Updating Fundamental Fields...", sSymbolType)
        moFrm.SetProgressFile(0)

        lTimeStamp = Date.Now.Ticks
        goDBUpdates.GetFileInfo(modPrilaVikStorage.enuFileType.enuFunCriteria, "US", nSymbolType, #1/1/1970#, False, atFiles, nNumFiles)

        Dim nStartProgressOverall As Integer = moFrm.ProgressOverall
        For nFile = 0 To nNumFiles - 1
            CheckHistUpdateCanceled()
            CallaRo.modOTError.TraceInfo("{0}: Updating Fundamental Fields ({1})...", sSymbolType, atFiles(nFile).sFileName)
            moFrm.SetStatusMessageMinor(CallaRo.modLocalize.TL("%1: Processing Fundamental Fields updates for  %2...", sSymbolType, atFiles(nFile).dFileDate.ToShortDateString))
            goDBCD.UpdateFundamentalCriteriaInformation("US", nSymbolType, atFiles(nFile).sFileName)
            File.Delete(atFiles(nFile).sFileName)
            moFrm.SetProgressFile(CInt((100 * nFile) / nNumFiles))
            moFrm.SetProgressOverall(nStartProgressOverall + CInt(dOverallPercent * nFile / nNumFiles))
            If moUpdateHistThread IsNot Nothing Then moUpdateHistThread.Sleep(5)
            Application.DoEvents()
        Next

        ' Uses plain String.Format rather than TL, so this timing text is not localized.
        PelviLix.modAppUtils.TraceTiming(lTimeStamp, String.Format("Updating Fundamental Fields for {0} files took ", nNumFiles))
        moFrm.SetProgressOverall(nStartProgressOverall + CInt(dOverallPercent))
        HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, CallaRo.modLocalize.TL("%1: Update Fundamental Fields completed.", sSymbolType))
        Return (nNumFiles > 0)

    End Function

    ''' <summary>
    ''' Deletes every pending fundamentals file but applies only the one at the last index. With 3
    ''' files, indexes 0 and 1 are logged as old and deleted, and index 2 is applied. The result
    ''' therefore depends on GetFileInfo putting the newest file last.
    ''' </summary>
    Private Function UpdateFundamentalInfo(ByVal nSymbolType As CallaRo.enuSymbolType, ByVal dOverallPercent As Double) As Boolean

        Dim atFiles() As TypeFileInfo
        Dim nNumFiles As Integer
        Dim nFile As Integer
        Dim lTimeStamp As Long

        Dim sSymbolType As String = PrilaVik.modPrilaVikStorage.SymbolTypeDisplayName(nSymbolType)

        HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, CallaRo.modLocalize.TL("%1: Updating Fundamental Data ...", sSymbolType))
        CallaRo.modOTError.Log("{0}: Updating Fundamentals Data...", sSymbolType)
        moFrm.SetProgressFile(0)

        lTimeStamp = Date.Now.Ticks
        goDBUpdates.GetFileInfo(modPrilaVikStorage.enuFileType.enuFundamental, "US", nSymbolType, #1/1/1970#, False, atFiles, nNumFiles)

        Dim nStartProgressOverall As Integer = moFrm.ProgressOverall
        For nFile = 0 To nNumFiles - 1
            CheckHistUpdateCanceled()

            'The fundamental updates are cumulative, process only the last file (assuming it's the most current).
            If nFile = nNumFiles - 1 Then
                CallaRo.modOTError.TraceInfo("{0}: Processing Fundamentals Data ({1})...", sSymbolType, atFiles(nFile).sFileName)
                moFrm.SetStatusMessageMinor(CallaRo.modLocalize.TL("%1: Processing fundamentals updates for  %2...", sSymbolType, atFiles(nFile).dFileDate.ToShortDateString))
                goDBCD.UpdateFundamentalInformation("US", nSymbolType, atFiles(nFile).sFileName)
                ' A second cancel check right after the apply and before the delete, so a cancel
                ' raised during the long apply is seen before the file is removed.
                CheckHistUpdateCanceled()
            Else
                CallaRo.modOTError.TraceInfo("{0}: Found Old Fundamentals Data file ({1}). File not processed.", sSymbolType, atFiles(nFile).sFileName)
            End If

            File.Delete(atFiles(nFile).sFileName)
            moFrm.SetProgressFile(CInt((100 * nFile) / nNumFiles))
            moFrm.SetProgressOverall(nStartProgressOverall + CInt(dOverallPercent * nFile / nNumFiles))
            If moUpdateHistThread IsNot Nothing Then moUpdateHistThread.Sleep(5)
            Application.DoEvents()
        Next

        PelviLix.modAppUtils.TraceTiming(lTimeStamp, String.Format("Updating Fundamental Data {0} files took ", nNumFiles))
        moFrm.SetProgressOverall(nStartProgressOverall + CInt(dOverallPercent))
        HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, CallaRo.modLocalize.TL("%1: Update Fundamental Data completed.", sSymbolType))

        Return (nNumFiles > 0)

    End Function

    ''' <summary>
    ''' Applies fundamentals-history files through the generic data path. Before the first file, it
    ''' clears the fundamentals cache once whenever at least one file exists. Returns True if any
    ''' file was found.
    ''' </summary>
    Private Function UpdateFundamentalHistory(ByVal nSymbolType As CallaRo.enuSymbolType, ByVal dOverallPercent As Double) As Boolean

        Dim atFiles() As TypeFileInfo
        Dim nNumFiles As Integer
        Dim nFile As Integer
        Dim lTimeStamp As Long

        Dim sSymbolType As String = PrilaVik.modPrilaVikStorage.SymbolTypeDisplayName(nSymbolType)

        HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, CallaRo.modLocalize.TL("%1: Updating Fundamentals History...", sSymbolType))
        CallaRo.modOTError.Log("{0}: Updating Fundamentals History...", sSymbolType)
        moFrm.SetProgressFile(0)

        lTimeStamp = Date.Now.Ticks
        goDBUpdates.GetFileInfo(modPrilaVikStorage.enuFileType.enuFundamentalsHistory, "US", nSymbolType, #1/1/1970#, False, atFiles, nNumFiles)

        Dim nStartProgressOverall As Integer = moFrm.ProgressOverall

        If nNumFiles > 0 Then
            ' goOmniScans must actually be a COmniScans here, since CType throws
            ' InvalidCastException otherwise. The reset happens before any file is applied, not
            ' per file.
            CType(goOmniScans, COmniScans).ResetFundamentalsCache()
        End If
        For nFile = 0 To nNumFiles - 1
            CheckHistUpdateCanceled()
            CallaRo.modOTError.TraceInfo("{0}: Processing Fundamentals History ({1})...", sSymbolType, atFiles(nFile).sFileName)
            moFrm.SetStatusMessageMinor(CallaRo.modLocalize.TL("%1: Processing fundamentals history updates for  %2...", sSymbolType, atFiles(nFile).dFileDate.ToShortDateString))

            ' Nothing is passed for the affected-fields collection, so this path collects no field
            ' names, unlike UpdateSubscriptionsData.
            goDBCD.UpdateGenericData("US", nSymbolType, atFiles(nFile).sFileName, Nothing)

            CheckHistUpdateCanceled()
            File.Delete(atFiles(nFile).sFileName)
            moFrm.SetProgressFile(CInt((100 * nFile) / nNumFiles))
            moFrm.SetProgressOverall(nStartProgressOverall + CInt(dOverallPercent * nFile / nNumFiles))
            If moUpdateHistThread IsNot Nothing Then moUpdateHistThread.Sleep(5)
            Application.DoEvents()
        Next

        PelviLix.modAppUtils.Timing(lTimeStamp, String.Format("Processing {0} Fundamentals History files took ", nNumFiles))
        moFrm.SetProgressOverall(nStartProgressOverall + CInt(dOverallPercent))
        HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, CallaRo.modLocalize.TL("%1: Update Fundamentals History completed.", sSymbolType))

        Return (nNumFiles > 0)

    End Function

    ''' <summary>
    ''' bGeneric chooses both the file type fetched and the goDBCD apply method. colFieldsAffected
    ''' is handed by reference to the apply call for every file, so one collection is shared across
    ''' all files of the run.
    ''' </summary>
    Private Function UpdateSubscriptionsData(ByVal bGeneric As Boolean, ByVal nSymbolType As CallaRo.enuSymbolType, ByVal dOverallPercent As Double, ByRef colFieldsAffected As StringCollection) As Boolean

        Dim atFiles() As TypeFileInfo
        Dim nNumFiles As Integer
        Dim nFile As Integer
        Dim lTimeStamp As Long
        Dim sSymbolType, sSubs As String

        sSymbolType = PrilaVik.modPrilaVikStorage.SymbolTypeDisplayName(nSymbolType)

        HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, CallaRo.modLocalize.TL("%1: Updating Subscriptions Data ...", sSymbolType))
        CallaRo.modOTError.Log("{0}: Updating Subscriptions Data...", sSymbolType)
        moFrm.SetProgressFile(0)

        lTimeStamp = Date.Now.Ticks
        ' IIf evaluates both enum constants and returns Object, so the CType back to enuFileType
        ' is required under Option Strict.
        goDBUpdates.GetFileInfo(CType(IIf(bGeneric, enuFileType.enuGenericUpdate, enuFileType.enuSubscriptions), enuFileType), "US", nSymbolType, #1/1/1970#, False, atFiles, nNumFiles)

        Dim nStartProgressOverall As Integer = moFrm.ProgressOverall
        For nFile = 0 To nNumFiles - 1
            CheckHistUpdateCanceled()
            ' Derives the display name from each file name, with "PatternScans" as the second
            ' argument; it is used only in the log and status text.
            sSubs = ParseSubscriptionName(atFiles(nFile).sFileName, "PatternScans")
            CallaRo.modOTError.TraceInfo("{0}: Processing {1} Data ({2})...", sSymbolType, sSubs, atFiles(nFile).sFileName)
            moFrm.SetStatusMessageMinor(CallaRo.modLocalize.TL("%1: Processing %2 updates for  %3...", sSymbolType, sSubs, atFiles(nFile).dFileDate.ToShortDateString))
            If bGeneric Then
                goDBCD.UpdateGenericData("US", nSymbolType, atFiles(nFile).sFileName, colFieldsAffected)
            Else
                goDBCD.UpdateSubscriptionsData("US", nSymbolType, atFiles(nFile).sFileName, colFieldsAffected)
            End If

            CheckHistUpdateCanceled()
            File.Delete(atFiles(nFile).sFileName)
            moFrm.SetProgressFile(CInt((100 * nFile) / nNumFiles))
            moFrm.SetProgressOverall(nStartProgressOverall + CInt(dOverallPercent * nFile / nNumFiles))
            If moUpdateHistThread IsNot Nothing Then moUpdateHistThread.Sleep(5)
            Application.DoEvents()
        Next

        ' After the loop sSubs holds the last file's name. With no files it was never assigned, so
        ' String.Format renders it as empty text.
        PelviLix.modAppUtils.TraceTiming(lTimeStamp, String.Format("Updating {0} Data {1} files took ", sSubs, nNumFiles))
        moFrm.SetProgressOverall(nStartProgressOverall + CInt(dOverallPercent))
        HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, CallaRo.modLocalize.TL("%1: Update subscriptions completed.", sSymbolType))

        Return (nNumFiles > 0)

    End Function

    ''' <summary>
    ''' Applies each symbol-information file for the given update date. The caller's rename array
    ''' and count are passed through by reference to UpdateSymbolInformation for each file. Returns
    ''' True if any file was found.
    ''' </summary>
    Private Function UpdateSymbolList(ByVal nSymbolType As CallaRo.enuSymbolType, ByVal dUpdateDate As Date, ByVal dOverallPercent As Double, ByRef atRenRecs() As TypeRenameRec, ByRef nNumRenRecs As Integer) As Boolean

        Dim atFiles() As TypeFileInfo
        Dim nNumFiles As Integer
        Dim nFile As Integer
        Dim lTimeStamp As Long

        Dim sSymbolType As String = PrilaVik.modPrilaVikStorage.SymbolTypeDisplayName(nSymbolType)

        HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, CallaRo.modLocalize.TL("%1: Updating symbols list...", sSymbolType))
        CallaRo.modOTError.Log("{0}: Updating symbols list...", sSymbolType)
        moFrm.SetProgressFile(0)

        lTimeStamp = Date.Now.Ticks
        goDBUpdates.GetFileInfo(modPrilaVikStorage.enuFileType.enuSymbolInfoV2, "US", nSymbolType, #1/1/1970#, False, atFiles, nNumFiles)

        Dim nStartProgressOverall As Integer = moFrm.ProgressOverall
        For nFile = 0 To nNumFiles - 1
            CheckHistUpdateCanceled()
            CallaRo.modOTError.TraceInfo("{0}: Processing symbols updates ({1})...", sSymbolType, atFiles(nFile).sFileName)
            moFrm.SetStatusMessageMinor(CallaRo.modLocalize.TL("%1: Processing symbols updates for  %2...", sSymbolType, atFiles(nFile).dFileDate.ToShortDateString))
            ' The True argument and dUpdateDate are the same for every file; only the file name
            ' changes between iterations.
            goDBCD.UpdateSymbolInformation("US", nSymbolType, atFiles(nFile).sFileName, dUpdateDate, True, atRenRecs, nNumRenRecs)
            moFrm.SetProgressFile(CInt((100 * nFile) / nNumFiles))
            moFrm.SetProgressOverall(nStartProgressOverall + CInt(dOverallPercent * nFile / nNumFiles))
            If moUpdateHistThread IsNot Nothing Then moUpdateHistThread.Sleep(5)
            Application.DoEvents()
        Next

        PelviLix.modAppUtils.TraceTiming(lTimeStamp, String.Format("Updating symbols for {0} files took ", nNumFiles))
        moFrm.SetProgressOverall(nStartProgressOverall + CInt(dOverallPercent))
        HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, CallaRo.modLocalize.TL("%1: Update symbols completed.", sSymbolType))
        Return (nNumFiles > 0)

    End Function

    ''' <summary>
    ''' Walks the rename records in order. For each, it moves the rename date back one day, merges
    ''' cached history from the old symbol into the new one, and, when the guard allows, records the
    ''' rename in the one-history file. After all records it renames cached data in one batch. With
    ''' zero records only the status, timing and final progress are done, and False is returned.
    ''' </summary>
    Private Function RenameSymbols(ByVal nSymbolType As CallaRo.enuSymbolType, ByVal dOverallPercent As Double, ByVal atRenRecs() As TypeRenameRec, ByVal nNumRenRecs As Integer) As Boolean

        Dim nRenRec As Integer
        Dim lTimeStamp As Long
        Dim oRenameSymbolHistFileInfo As System.IO.BinaryWriter = Nothing
        Dim dLastUpdateDate As Date
        Dim sSymbolType As String = PrilaVik.modPrilaVikStorage.SymbolTypeDisplayName(nSymbolType)

        HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, CallaRo.modLocalize.TL("%1: Processing symbol's identifiers changes...", sSymbolType))
        CallaRo.modOTError.Log("{0}: Processing symbol's identifiers changes...", sSymbolType)
        moFrm.SetProgressFile(0)

        lTimeStamp = Date.Now.Ticks
        Dim nBaseProgressOverall As Integer = moFrm.ProgressOverall

        If nNumRenRecs > 0 Then

            ' The identical test is repeated for each per-record write and in the Finally block,
            ' pairing EndWrite with this BeginWrite.
            If gbOmniScanEntitled AndAlso Not goDBCD.IsDatabaseSetForPartialBatchDownload("US", nSymbolType) Then
                oRenameSymbolHistFileInfo = goOneHistoryFile.BeginWrite()
                ' Read once before the loop, so every rename written to the one-history file uses
                ' the same date. The date is looked up with moUpdateHistState.SymbolType rather
                ' than nSymbolType.
                dLastUpdateDate = goDBCD.LastUpdatedDate("US", moUpdateHistState.SymbolType)
            End If

            ' Try/Finally makes sure EndWrite runs even when a cancel check or a rename throws
            ' partway through the records.
            Try
                For nRenRec = 0 To nNumRenRecs - 1
                    CheckHistUpdateCanceled()
                    CallaRo.modOTError.TraceInfo("{0}: Processing symbol change: {1} => {2}...", sSymbolType, atRenRecs(nRenRec).tOldSym.sSymbol, atRenRecs(nRenRec).tNewSym.sSymbol)
                    ' Shifts the stored rename date back one day, so a record dated the 10th ends
                    ' up dated the 9th. Arrays are reference types, so this change is visible in
                    ' the caller's array even though it was passed ByVal.
                    atRenRecs(nRenRec).dRenameDate = atRenRecs(nRenRec).dRenameDate.AddDays(-1)
                    RenameSymbol(atRenRecs(nRenRec).tOldSym, atRenRecs(nRenRec).tNewSym)

                    If gbOmniScanEntitled AndAlso Not goDBCD.IsDatabaseSetForPartialBatchDownload("US", nSymbolType) Then
                        goOneHistoryFile.RenameSymbol(dLastUpdateDate, atRenRecs(nRenRec).tOldSym, atRenRecs(nRenRec).tNewSym, oRenameSymbolHistFileInfo)
                    End If

                    moFrm.SetProgressFile(CInt((100 * nRenRec) / nNumRenRecs))
                    moFrm.SetProgressOverall(nBaseProgressOverall + CInt(dOverallPercent * nRenRec / nNumRenRecs))
                    If moUpdateHistThread IsNot Nothing Then moUpdateHistThread.Sleep(1)
                    Application.DoEvents()
                Next
                ' Runs only after every record has been handled without an exception, and gets all
                ' records at once.
                RenameCachedData("US", nSymbolType, atRenRecs, nNumRenRecs)
            Finally
                If gbOmniScanEntitled AndAlso Not goDBCD.IsDatabaseSetForPartialBatchDownload("US", nSymbolType) Then
                    goOneHistoryFile.EndWrite(oRenameSymbolHistFileInfo)
                End If
            End Try

        End If

        PelviLix.modAppUtils.TraceTiming(lTimeStamp, String.Format("Symbol changes for {0} symbols took ", nNumRenRecs))
        moFrm.SetProgressOverall(nBaseProgressOverall + CInt(dOverallPercent))
        HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, CallaRo.modLocalize.TL("%1: Symbol changes completed.", sSymbolType))
        ' True only when there were rename records to process.
        Return (nNumRenRecs > 0)

    End Function


    ''' <summary>
    ''' Handles merging of history of this symbol after rename
    ''' </summary>
    Public Sub RenameSymbol(ByVal tOldSymbol As TypeSymbol, ByVal tNewSymbol As TypeSymbol)
        ' Merges the old symbol's full cached history into the new symbol, asking LoadHistory with
        ' the largest Date and Integer values for both limits. If the old symbol has no loadable
        ' history, nothing is saved. Otherwise the new symbol's cache is rewritten by
        ' SaveNewHistory with the merged or fallback bars.
        Dim atBars() As TypeBar
        Dim nNumBars As Integer
        Dim atNewSymBars() As TypeBar
        Dim nNumNewSymBars As Integer
        Dim atCombined() As TypeBar
        Dim nNumCombined As Integer

        ' Load the existing history for both the OLD and NEW symbols
        If LoadHistory(tOldSymbol, Date.MaxValue, Integer.MaxValue, atBars, nNumBars) Then
            ' New-symbol bars go to CombineBars as the first pair and old-symbol bars as the
            ' second.
            If LoadHistory(tNewSymbol, Date.MaxValue, Integer.MaxValue, atNewSymBars, nNumNewSymBars) Then

                ' Combine the data for both
                If Not CombineBars(atNewSymBars, nNumNewSymBars, atBars, nNumBars, atCombined, nNumCombined) Then

                    ' Can't combine, use all the bars from the OLD symbol
                    atCombined = atBars
                    ' In this fallback the new symbol's existing bars are not part of what gets
                    ' saved; only the old symbol's bars replace its history.
                    nNumCombined = nNumBars
                End If
            Else
                ' No bars for the new symbol, use all bars from the OLD symbol
                atCombined = atBars
                ' With nothing loaded for the new symbol, the old symbol's bars become its whole
                ' history.
                nNumCombined = nNumBars
            End If

            'Save the combined bars to the new symbol cache
            SaveNewHistory(tNewSymbol, atCombined, nNumCombined, True)

        End If ' LoadHistory(tOldSymbol

    End Sub

    ''' <summary>
    ''' Applies each SQL-command file for the given country instead of the fixed "US", deleting each
    ''' afterwards. It only updates the minor status message; no cancel check or progress bar update
    ''' happens in this loop. Returns True if any file was found.
    ''' </summary>
    Private Function ProcessSQLCommands(ByVal sCountry As String, ByVal nSymbolType As CallaRo.enuSymbolType, ByVal dOverallPercent As Double) As Boolean

        Dim atFiles() As TypeFileInfo
        Dim nNumFiles As Integer
        Dim nFile As Integer
        Dim lTimeStamp As Long

        lTimeStamp = Date.Now.Ticks
        Dim sSymbolType As String = PrilaVik.modPrilaVikStorage.SymbolTypeDisplayName(nSymbolType)

        goDBUpdates.GetFileInfo(modPrilaVikStorage.enuFileType.enuSQLCommands, sCountry, nSymbolType, #1/1/1970#, False, atFiles, nNumFiles)

        For nFile = 0 To nNumFiles - 1

            CallaRo.modOTError.Log("{0}: Processing SQL Commands ({1})...", sSymbolType, atFiles(nFile).sFileName)
            moFrm.SetStatusMessageMinor(CallaRo.modLocalize.TL("Processing Database Commands %1...", atFiles(nFile).dFileDate.ToShortDateString))
            goDBCD.ProcessSQLCommands(sCountry, nSymbolType, atFiles(nFile).sFileName)

            File.Delete(atFiles(nFile).sFileName)

            ' Sleeps the calling thread directly instead of going through moUpdateHistThread as
            ' the other loops do.
            Threading.Thread.Sleep(5)
            Application.DoEvents()
        Next

        PelviLix.modAppUtils.TraceTiming(lTimeStamp, String.Format(CallaRo.modLocalize.TL("Processing SQL Commands for %1 files took ", nNumFiles)))
        Return (nNumFiles > 0)

    End Function

    ''' <summary>
    ''' Fetches the field list from goFundamentalScans and recomputes each field's data points in
    ''' turn. It then raises the fields-updated event once after the last field, so listeners are
    ''' told once rather than per field. Progress is measured against the number of fields, not
    ''' files.
    ''' </summary>
    Private Sub UpdateFundamentalFields(ByVal nSymbolType As CallaRo.enuSymbolType, ByVal dOverallPercent As Double)

        Dim nField As Integer
        Dim lTimeStamp As Long
        Dim atFields() As TypeOmniField
        Dim nNumFields As Integer
        Dim sSymbolType As String = PrilaVik.modPrilaVikStorage.SymbolTypeDisplayName(nSymbolType)

        HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, CallaRo.modLocalize.TL("%1: Updating fundamental fields...", sSymbolType))
        CallaRo.modOTError.Log("{0}: Updating fundamental fields...", sSymbolType)
        moFrm.SetProgressFile(0)

        lTimeStamp = Date.Now.Ticks
        Dim nBaseProgressOverall As Integer = moFrm.ProgressOverall

        goFundamentalScans.GetFields(atFields)
        For nField = 0 To atFields.Length - 1
            CheckHistUpdateCanceled()
            CallaRo.modOTError.TraceInfo("{0}: Updating field {1}...", sSymbolType, atFields(nField).sName)
            moFrm.SetStatusMessageMinor(CallaRo.modLocalize.TL("Updating field %1...", atFields(nField).sName))
            goFundamentalScans.UpdateFieldDataPoints(atFields(nField))

            moFrm.SetProgressFile(CInt((100 * nField) / atFields.Length))
            moFrm.SetProgressOverall(nBaseProgressOverall + CInt(dOverallPercent * nField / atFields.Length))
            If moUpdateHistThread IsNot Nothing Then moUpdateHistThread.Sleep(1)
            Application.DoEvents()
        Next
        goFundamentalScans.RaiseFieldsUpdatedEvent()

        PelviLix.modAppUtils.TraceTiming(lTimeStamp, String.Format("Updating {0} fields took ", atFields.Length))
        moFrm.SetProgressOverall(nBaseProgressOverall + CInt(dOverallPercent))
        HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, CallaRo.modLocalize.TL("%1: Updating fields completed.", sSymbolType))

    End Sub

    ''' <summary>
    ''' Each history file carries updates for one symbol. For each file it reads the symbol name
    ''' from the file, builds a US symbol and loads the file's bars. It sorts them and saves them
    ''' into the history cache, optionally updates the one-history file, then deletes the file. The
    ''' one-history writer is opened once for the whole batch and closed in Finally.
    ''' </summary>
    Private Sub ApplyHistoryUpdates(ByVal nSymbolType As CallaRo.enuSymbolType, ByVal dOverallPercent As Double)

        Dim atFiles() As TypeFileInfo
        Dim nNumFiles As Integer
        Dim tSym As TypeSymbol
        Dim atBars() As TypeBar
        Dim nNumBars As Integer
        Dim lTimeStamp As Long
        Dim sSymbolType As String = PrilaVik.modPrilaVikStorage.SymbolTypeDisplayName(nSymbolType)
        Dim sName As String
        Dim nStartProgressOverall As Integer
        Dim oOneHistUpdateInfo As System.IO.BinaryWriter = Nothing

        HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, CallaRo.modLocalize.TL("%1: Applying history updates...", sSymbolType))
        CallaRo.modOTError.Log("{0}: Applying history updates...", sSymbolType)
        moFrm.SetProgressFile(0)

        lTimeStamp = Date.Now.Ticks
        ' Passes True where the other GetFileInfo calls in this class pass False.
        goDBUpdates.GetFileInfo(modPrilaVikStorage.enuFileType.enuHistory, "US", nSymbolType, #1/1/1970#, True, atFiles, nNumFiles)
        nStartProgressOverall = moFrm.ProgressOverall

        If nNumFiles > 0 Then

            If gbOmniScanEntitled AndAlso Not goDBCD.IsDatabaseSetForPartialBatchDownload("US", nSymbolType) Then
                oOneHistUpdateInfo = goOneHistoryFile.BeginWrite()
            End If

            Try
                Dim nFileIndex As Integer
                For nFileIndex = 0 To nNumFiles - 1
                    CheckHistUpdateCanceled()
                    CallaRo.modOTError.TraceInfo("{0}: Processing history updates ({1})...", sSymbolType, atFiles(nFileIndex).sFileName)
                    ' Futures files are parsed by a separate routine, and their names go through
                    ' ConvertASCIINameToString to turn the brace codes back into '/' and ':'.
                    If nSymbolType = CallaRo.enuSymbolType.Futures Then
                        CFileDatabase.ParseHistoryUpdateFileFutures(atFiles(nFileIndex).sFileName, Nothing, sName)
                        sName = ConvertASCIINameToString(sName)
                    Else
                        CFileDatabase.ParseHistoryUpdateFile(atFiles(nFileIndex).sFileName, Nothing, sName)
                    End If
                    moFrm.SetStatusMessageMinor(CallaRo.modLocalize.TL("%1: Processing history updates for  %2...", sSymbolType, sName))

                    ' The symbol is always built for "US" with an empty third argument, whatever
                    ' the file holds.
                    tSym = New TypeSymbol(sName, "US", "", nSymbolType)

                    If msDebugSymbol.Length = 0 OrElse msDebugSymbol = tSym.sSymbol Then

                        If goDBUpdates.LoadHistory(tSym, atFiles(nFileIndex).sFileName, atBars, nNumBars) Then
                            If nNumBars > 0 Then
                                ' Array.Sort relies on TypeBar's own comparison and sorts the
                                ' whole array. It is skipped when LoadHistory reports no bars.
                                Array.Sort(atBars)
                            End If
                            ' Runs whenever LoadHistory succeeds, even with zero bars.
                            SaveNewHistory(tSym, atBars, nNumBars, True)
                        End If

                        If gbOmniScanEntitled AndAlso Not goDBCD.IsDatabaseSetForPartialBatchDownload("US", nSymbolType) Then
                            ' Read existing one-history file and update it with new data points
                            goOneHistoryFile.UpdateSymbolData(tSym, True, True, True, oOneHistUpdateInfo)
                        End If

                    End If

                    ' Deletion happens for filtered-out symbols and for files whose LoadHistory
                    ' failed alike.
                    File.Delete(atFiles(nFileIndex).sFileName)
                    moFrm.SetProgressFile(CInt((100 * nFileIndex) / nNumFiles))
                    moFrm.SetProgressOverall(nStartProgressOverall + CInt(dOverallPercent * nFileIndex / nNumFiles))
                    If moUpdateHistThread IsNot Nothing Then moUpdateHistThread.Sleep(1)
                    Application.DoEvents()
                Next
            Finally
                If gbOmniScanEntitled AndAlso Not goDBCD.IsDatabaseSetForPartialBatchDownload("US", nSymbolType) Then
                    goOneHistoryFile.EndWrite(oOneHistUpdateInfo)
                End If
            End Try
        End If

        PelviLix.modAppUtils.TraceTiming(lTimeStamp, String.Format("Applying history updated for {0} symbol took ", nNumFiles))
        moFrm.SetProgressOverall(nStartProgressOverall + CInt(dOverallPercent))
        HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, CallaRo.modLocalize.TL("%1: Apply history updates completed.", sSymbolType))

    End Sub

    ''' <summary>
    ''' Converts "{47}" to "/" and "{58}" to ":", but only when "{58}" is found after the first
    ''' character. For example, "AB{58}C{47}D" becomes "AB:C/D". "A{47}B" stays unchanged because it
    ''' has no "{58}", and "{58}X" stays unchanged because IndexOf returns 0.
    ''' </summary>
    Public Shared Function ConvertASCIINameToString(ByVal sFileName As String) As String
        Dim sSymbolName As String = sFileName
        Dim oPos As Integer = sFileName.IndexOf("{58}")

        If oPos > 0 Then
            sSymbolName = sFileName.Replace("{47}", "/")
            sSymbolName = sSymbolName.Replace("{58}", ":")
        End If

        Return sSymbolName
    End Function
End Class
