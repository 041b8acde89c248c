Imports CallaRo.modConstants
Imports CallaRo.modMain
Imports CallaRo.modOTError
Imports CallaRo.modTypes
Imports PelviLix.modAppUtils
Imports CallaRo.modLocalize


Partial Public Class CBatchDownload
   Implements CallaRo.IOmniDataBatchDownload


   '===============================================================================
   Private Sub SaveQuotes(ByVal nSymbolType As CallaRo.enuSymbolType, ByVal dOverallPercent As Double)
      '===============================================================================
      'Description: Loads the quotes files and adds the data to the history files.
      'Parameters : None
      'Returns    : Nothing
      '===============================================================================
      Const nNumQuotesPerCycle As Integer = 60
      Dim nInitialProgress As Integer
      Dim anCompleteCount As Integer
      Dim sSymbolTypeName As String
      Dim nNumQuoteFiles As Integer
      Dim nQuoteFilesIndex As Integer
      Dim nNumNeeded As Integer
      Dim atFileInfo() As TypeFileInfo
      Dim lStartTime As Long

      sSymbolTypeName = SymbolTypeDisplayName(nSymbolType)

      HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, TL("%1: Updating the history database...", sSymbolTypeName))
      Log("{0}: Updating the history database...", sSymbolTypeName)
      moFrm.SetProgressFile(0)
      lStartTime = Date.Now.Ticks

      'Get the list of quote files
      goDBUpdates.GetFileInfo(modPrilaVikStorage.enuFileType.enuQuote, "US", nSymbolType, #1/1/1970#, False, atFileInfo, nNumQuoteFiles)

      Dim dLastCompleteDate As Date = goDBCD.LastCompleteDate("US", nSymbolType)
      ' The newest quote file is left out of this run when its date is later than the last
      ' complete date. It stays on disk, because only the processed range is deleted later. This
      ' relies on the last entry of atFileInfo being the newest file.
      If nNumQuoteFiles > 0 AndAlso atFileInfo(nNumQuoteFiles - 1).dFileDate.Date > dLastCompleteDate.Date Then
         nNumQuoteFiles -= 1
      End If

      ' This is the number of passes of up to 60 files, used to split the progress bars. CInt
      ' rounds to the nearest integer, and the result is never less than 1. Example: 90 files give
      ' 1.5, rounded to 2, matching two passes of 60 and 30.
      nNumNeeded = Math.Max(CInt(nNumQuoteFiles / nNumQuotesPerCycle), 1)
      moFrm.SetProgressFile(0)
      ' With no files, the body still runs once with a count of zero. SaveQuotesForRange then gets
      ' an empty range and only reports progress.
      Do
         ' The last pass takes only the remaining files. Example: 130 files give passes of 60, 60
         ' and 10.
         If (nQuoteFilesIndex + nNumQuotesPerCycle) > nNumQuoteFiles Then
            anCompleteCount = nNumQuoteFiles - nQuoteFilesIndex
         Else
            anCompleteCount = nNumQuotesPerCycle
         End If
         SaveQuotesForRange(nSymbolType, atFileInfo, nQuoteFilesIndex, anCompleteCount, 100.0 / nNumNeeded, dOverallPercent / nNumNeeded)
         nQuoteFilesIndex += anCompleteCount
      Loop While nQuoteFilesIndex < nNumQuoteFiles

      moFrm.SetProgressOverall(nInitialProgress + CInt(dOverallPercent))
      HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, TL("%1: Update history database completed.", sSymbolTypeName))

   End Sub
   '===============================================================================
   Private Sub SaveQuotesForRange(ByVal nSymbolType As CallaRo.enuSymbolType, ByVal atFileInfo() As TypeFileInfo, ByVal nStartIndex As Integer, ByVal nCount As Integer, ByVal dFilePercent As Double, ByVal dOverallPercent As Double)
      '===============================================================================
      Dim nFile As Integer
      Dim nIndex As Integer
      Dim atQuotesNewFiles() As System.Collections.SortedList
      Dim tQuote As CSymbolQuote
      Dim tBar As TypeBar
      Dim lStartTime As Long
      Dim tHistNewSymbols As System.Collections.SortedList
      Dim oBars As CMultiBars
      Dim tHistoryInfo As TypeHistoryInfo
      Dim sSymbolTypeName As String
      Dim nInitialFilesProgress As Integer
      Dim nSymbolCount As Integer

      sSymbolTypeName = modPrilaVikStorage.SymbolTypeDisplayName(nSymbolType)
      lStartTime = Date.Now.Ticks

      'Get the new file info and compare the dates against the complete dates
      tHistNewSymbols = New System.Collections.SortedList(10000)
      ' With nCount zero this makes an empty array, and the loops below do nothing.
      ReDim atQuotesNewFiles(0 To nCount - 1)

      'Loop through each of the new quote files
      For nFile = 0 To nCount - 1
         CheckHistUpdateCanceled()
         TraceInfo("{0}: Pre-processing quotes ({1})...", sSymbolTypeName, atFileInfo(nFile + nStartIndex).sFileName)
         moFrm.SetStatusMessageMinor(TL("%1: Pre-processing quotes for  %2...", sSymbolTypeName, atFileInfo(nFile + nStartIndex).dFileDate.ToShortDateString))

         'Loop through each of the quote data records.
         goDBUpdates.LoadQuotes("US", nSymbolType, atFileInfo(nFile + nStartIndex).dFileDate, False, atQuotesNewFiles(nFile))
         ' GetByIndex walks each file's quotes in the list's key order.
         For nIndex = 0 To atQuotesNewFiles(nFile).Count - 1
            CheckHistUpdateCanceled()
            tQuote = CType(atQuotesNewFiles(nFile).GetByIndex(nIndex), CSymbolQuote)

            'Is this quote for the symbol we might want to debug
            If msDebugSymbol.Length = 0 OrElse msDebugSymbol = tQuote.tSymbol.sSymbol Then

               'Get the class to add the quote data to the history file.
               oBars = CType(tHistNewSymbols(tQuote.tSymbol), CMultiBars)
               If oBars Is Nothing Then
                  ' A symbol is expected to get at most one bar per file, so nCount is the initial
                  ' capacity. AddBar grows the array if more bars arrive.
                  oBars = New CMultiBars(tQuote.tSymbol, nCount)
                  tHistNewSymbols.Add(tQuote.tSymbol, oBars)
               End If

               'Save the quote we want to add
               tBar.tQuote = tQuote.tQuote
               tBar.dDate = atFileInfo(nFile + nStartIndex).dFileDate
               oBars.AddBar(tBar, False)
            End If
         Next nIndex

         'This allows other processes in the same process to run
         If mbSilent Then moUpdateHistThread.Sleep(5)

      Next nFile

      'Add the quotes to the history database.
      moFrm.SetStatusMessageMinor(TL("%1: Adding the quotes to the history database...", sSymbolTypeName))
      ' These are the base values for this pass. nSymbolCount holds the overall progress, not a
      ' count of symbols.
      nInitialFilesProgress = moFrm.ProgressFile
      nSymbolCount = moFrm.ProgressOverall
      For nIndex = 0 To tHistNewSymbols.Count - 1
         CheckHistUpdateCanceled()

         'Save the history record
         oBars = CType(tHistNewSymbols.GetByIndex(nIndex), CMultiBars)

         ' Every entry holds at least one bar, because it is created just before its first AddBar,
         ' and AddBar always appends to an empty list. So Bars(0) and Bars(NumBars - 1) always
         ' exist.
         tHistoryInfo.dStartDate = oBars.Bars(0).dDate
         tHistoryInfo.dEndDate = oBars.Bars(oBars.NumBars - 1).dDate
         tHistoryInfo.tLastBar = oBars.Bars(oBars.NumBars - 1).tQuote
         If oBars.NumBars > 1 Then
            'Get the previous day's close
            tHistoryInfo.fPrevClose = oBars.Bars(oBars.NumBars - 2).tQuote.fClose
         Else
            'There is no valid value for the prevous day's close
            tHistoryInfo.fPrevClose = Single.MinValue
         End If

         tHistoryInfo.tSymbol.nType = nSymbolType
         goDBCD.SetHistoryInfo("US", nSymbolType, oBars.Symbol.sSymbol, tHistoryInfo, False)

         CheckHistUpdateCanceled()

         'This allows other processes in the same process to run
         If mbSilent Then moUpdateHistThread.Sleep(5)

         'Add the history for each day to the database
         'This must come after setting the history info record so that it will get the up-to-date symbol info
         goDBUpdates.AppendHistory(oBars.Symbol, oBars.Bars, oBars.NumBars)

         'Now remove the record from the dictionary
         For nFile = 0 To nCount - 1
            ' Each finished symbol is removed from every file's list, so the periodic save below
            ' rewrites the quote files without the symbols already appended. A rerun after an
            ' abort then starts from the last checkpoint rather than from the full files. The save
            ' runs for all files of the range on every 500th symbol, e.g. symbols 500, 1000 and
            ' 1500.
            atQuotesNewFiles(nFile).Remove(oBars.Symbol.sSymbol)

            'Every so often save the dictionary to the file so that we don't lose too much data 
            'if the process is aborted
            If (nIndex > 0) AndAlso (nIndex Mod 500 = 0) Then
               goDBUpdates.SaveQuotes("US", nSymbolType, atFileInfo(nFile + nStartIndex).dFileDate, False, atQuotesNewFiles(nFile))
               If moUpdateHistThread IsNot Nothing Then moUpdateHistThread.Sleep(1)
            End If
         Next nFile

         If mbSilent Then
            moUpdateHistThread.Sleep(5)
         ElseIf (nIndex Mod 100) = 0 Then
            ' dFilePercent is this pass's share of the file bar, 100 / nNumNeeded. Example: with
            ' two passes it is 50, and at symbol 300 of 1200 the bar moves 12.5, shown as 12, past
            ' where the pass started. Updates come every 100 symbols and only when not silent.
            moFrm.SetProgressFile(nInitialFilesProgress + CInt(dFilePercent * nIndex / tHistNewSymbols.Count))
            moFrm.SetProgressOverall(nSymbolCount + CInt(dOverallPercent * (dFilePercent * 0.01) * nIndex / tHistNewSymbols.Count))
            CheckHistUpdateCanceled()
            If moUpdateHistThread IsNot Nothing Then moUpdateHistThread.Sleep(5)
            Application.DoEvents()
         End If
      Next nIndex

      'Lastly delete the files
      For nFile = nStartIndex To nStartIndex + nCount - 1
         ' Files are deleted only after every symbol of the range has been appended. A cancel
         ' exception before this point leaves them on disk, holding whatever the last periodic
         ' save wrote.
         System.IO.File.Delete(atFileInfo(nFile).sFileName)
      Next

      TraceTiming(lStartTime, $"Update history for {nCount} quote files, {tHistNewSymbols.Count} symbols took ")

      'Display the progress
      moFrm.SetProgressOverall(nSymbolCount + CInt(dOverallPercent))

   End Sub
   '===============================================================================
   Private Sub ApplyCorrections(ByVal nSymbolType As CallaRo.enuSymbolType, ByVal dOverallPercent As Double)
      '===============================================================================
      'Description: Loads the correction files and adds the data to the splits file.
      'NOTE: Unlike Splits we do not do compacting.
      'Parameters : None
      'Returns    : Nothing
      '===============================================================================
      Dim nFileIndex As Integer
      Dim atFileInfo() As TypeFileInfo
      Dim nNumFiles As Integer
      Dim anIndex As Integer
      Dim tCorrections As CSymbolCorrection
      Dim atCorrections As System.Collections.SortedList
      Dim anOverallProgress As Integer
      Dim nCorrectionIndex As Integer
      Dim lStartTime As Long
      Dim tHistCorrections As System.Collections.SortedList
      Dim tHistCorrectionsAfterHist As System.Collections.SortedList
      Dim atHistCorrectionsLoop As System.Collections.SortedList
      Dim tBars As CMultiBars
      Dim dCompleteDate As Date
      Dim sSymbolTypeName As String

      sSymbolTypeName = modPrilaVikStorage.SymbolTypeDisplayName(nSymbolType)
      HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, TL("%1: Applying price corrections...", sSymbolTypeName))
      Log("{0}: Applying price corrections...", sSymbolTypeName)

      'Get the new file info and compare the dates against the complete dates
      moFrm.SetProgressFile(0)
      lStartTime = Date.Now.Ticks
      tHistCorrections = New System.Collections.SortedList(100)
      tHistCorrectionsAfterHist = New System.Collections.SortedList(100)
      goDBUpdates.GetFileInfo(modPrilaVikStorage.enuFileType.enuCorrections, "US", nSymbolType, #1/1/1970#, False, atFileInfo, nNumFiles)

      'Loop through each of the new correction files
      For nFileIndex = 0 To nNumFiles - 1
         CheckHistUpdateCanceled()
         TraceInfo("{0}: Pre-processing corrections ({1})...", sSymbolTypeName, atFileInfo(nFileIndex).sFileName)
         moFrm.SetStatusMessageMinor(TL("%1: Pre-processing corrections for  %2...", sSymbolTypeName, atFileInfo(nFileIndex).dFileDate.ToShortDateString))
         atCorrections = Nothing
         ' Only the date part is kept, so a correction dated on the complete day itself falls into
         ' the on-or-before group below.
         dCompleteDate = goDBCD.LastHistDate("US", nSymbolType).Date
         goDBUpdates.LoadCorrections("US", nSymbolType, False, atFileInfo(nFileIndex).dFileDate, False, atCorrections)

         'Loop through each of the correction data records.
         For nCorrectionIndex = 0 To atCorrections.Count - 1
            CheckHistUpdateCanceled()
            tCorrections = CType(atCorrections.GetByIndex(nCorrectionIndex), CSymbolCorrection)

            If msDebugSymbol.Length = 0 OrElse msDebugSymbol = tCorrections.tSymbol.sSymbol Then
               'Add the history for each day to the database
               For anIndex = 0 To tCorrections.nNumCorrections - 1
                  'This determines whether the correction file was processed before the hist file
                  If tCorrections.atCorrections(anIndex).tBar.dDate <= dCompleteDate Then
                     atHistCorrectionsLoop = tHistCorrectionsAfterHist
                  Else
                     atHistCorrectionsLoop = tHistCorrections
                  End If

                  tBars = CType(atHistCorrectionsLoop(tCorrections.tSymbol), CMultiBars)
                  If tBars Is Nothing Then
                     ' nNumFiles is only the starting capacity; AddBar grows the array when a
                     ' symbol collects more corrections than that.
                     tBars = New CMultiBars(tCorrections.tSymbol, nNumFiles)
                     atHistCorrectionsLoop.Add(tCorrections.tSymbol, tBars)
                  End If

                  'The high bar will have the low set correctly by the corrector
                  'but not the high so we use the same value for both.
                  tBars.AddBar(tCorrections.atCorrections(anIndex).tBar, True)
               Next anIndex
            End If
         Next nCorrectionIndex
      Next nFileIndex

      'Update the progress & status outside the nested loops
      anOverallProgress = moFrm.ProgressOverall
      moFrm.SetStatusMessageMinor(TL("%1: Applying corrections to the history database...", sSymbolTypeName))

      'The correction files are loaded before the history files are processed so we store the corrections for the current
      'day in a separate sorted list (we've already made sure that we don't add tCorrections for dates after today's date when
      'we're processing the quote files). When the history files are processed we put in the corrections for that date.
      'The correction files are always processed before tCorrections that have dates today's date have already been
      'added to the history file. When corrections were added to today's history file it also caused a problem with the "update
      'from file" in the decimator because it would look back two days when it sees the "prior" day bar of today's partial bar.
      For nFileIndex = 0 To tHistCorrectionsAfterHist.Count - 1
         CheckHistUpdateCanceled()
         tBars = CType(tHistCorrectionsAfterHist.GetByIndex(nFileIndex), CMultiBars)
         goDBCD.UpdateHistory(tBars.Symbol, tBars.Bars, tBars.NumBars, False)
         If mbSilent Then
            moUpdateHistThread.Sleep(1)
         ElseIf (nFileIndex Mod 10) = 0 Then
            ' The denominator counts the symbols of both lists, so this first loop fills only its
            ' own share of the file bar. Example: with 30 and 70 symbols, index 20 shows 20
            ' percent.
            moFrm.SetProgressFile(CInt(100 * nFileIndex / (tHistCorrectionsAfterHist.Count + tHistCorrections.Count)))
            moFrm.SetProgressOverall(anOverallProgress + CInt(dOverallPercent * nFileIndex / (tHistCorrectionsAfterHist.Count + tHistCorrections.Count)))
            If moUpdateHistThread IsNot Nothing Then moUpdateHistThread.Sleep(5)
            Application.DoEvents()
         End If
      Next nFileIndex

      For nFileIndex = 0 To tHistCorrections.Count - 1
         CheckHistUpdateCanceled()
         tBars = CType(tHistCorrections.GetByIndex(nFileIndex), CMultiBars)
         goDBUpdates.UpdateHistory(tBars.Symbol, tBars.Bars, tBars.NumBars, False)
         If mbSilent Then
            moUpdateHistThread.Sleep(1)
         ElseIf (nFileIndex Mod 10) = 0 Then
            moFrm.SetProgressFile(CInt(100 * nFileIndex / (tHistCorrections.Count + tHistCorrections.Count)))
            moFrm.SetProgressOverall(anOverallProgress + CInt(dOverallPercent * nFileIndex / (tHistCorrections.Count + tHistCorrections.Count)))
            If moUpdateHistThread IsNot Nothing Then moUpdateHistThread.Sleep(5)
            Application.DoEvents()
         End If
      Next nFileIndex


      'Delete the files
      For nFileIndex = 0 To nNumFiles - 1
         ' Correction files are deleted only after both lists have been applied. A cancel before
         ' this point leaves them all on disk.
         System.IO.File.Delete(atFileInfo(nFileIndex).sFileName)
      Next

      TraceTiming(lStartTime, $"Applying corrections for {nNumFiles} correction files, {tHistCorrectionsAfterHist.Count + tHistCorrections.Count} symbols took ")

      'Display the progress
      moFrm.SetProgressOverall(anOverallProgress + CInt(dOverallPercent))
      HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, TL("%1: Apply corrections completed.", sSymbolTypeName))

   End Sub
   '===============================================================================
   Private Sub CompactSplitFiles(ByVal nSymbolType As CallaRo.enuSymbolType, ByVal bDividends As Boolean, ByVal dOverallPercent As Double)
      '===============================================================================
      'Description: Loads the splits files.  It then goes through and finds an occurance 
      '             of where a symbol has split twice and it will remove the first (not
      '             the second unless it occurs on the same date) and it will save the
      '             remaining splits to a new split file then delete all the old split
      '             files.
      'Parameters : None
      'Returns    : Nothing
      '===============================================================================
      Dim nFileIndex As Integer
      Dim atFileInfo() As TypeFileInfo
      Dim nNumFiles As Integer
      Dim nSplitIndex As Integer
      Dim atSplits As System.Collections.SortedList
      Dim tSplits As CSymbolSplit
      Dim dSplitsCopyTo As System.Collections.SortedList
      Dim lStartTime As Long
      Dim anOverallProgress As Integer
      Dim sSymbolTypeName As String
      Dim dSplitsLastDate As Date = Date.MinValue

      sSymbolTypeName = modPrilaVikStorage.SymbolTypeDisplayName(nSymbolType)
      HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, TL("%1: Compacting %2...", sSymbolTypeName, CStr(IIf(bDividends, "dividends", "splits"))))
      Log("{0}: Compacting {1}...", sSymbolTypeName, CStr(IIf(bDividends, "dividends", "splits")))

      'Get the new files.
      moFrm.SetProgressFile(0)
      lStartTime = Date.Now.Ticks
      goDBUpdates.GetFileInfo(DirectCast(IIf(bDividends, modPrilaVikStorage.enuFileType.enuDividends, modPrilaVikStorage.enuFileType.enuSplits), modPrilaVikStorage.enuFileType), "US", nSymbolType, #1/1/1970#, False, atFileInfo, nNumFiles)
      anOverallProgress = moFrm.ProgressOverall
      If nNumFiles > 0 Then
         'Loop through each of the new split files
         dSplitsCopyTo = New System.Collections.SortedList
         For nFileIndex = 0 To nNumFiles - 1
            CheckHistUpdateCanceled()

            ' Archive files are neither loaded nor deleted here, and they do not change
            ' dSplitsLastDate.
            If Not atFileInfo(nFileIndex).bArchive Then
               TraceInfo("{0}: Compacting {1} ({2})...", sSymbolTypeName, CStr(IIf(bDividends, "dividends", "splits")), atFileInfo(nFileIndex).sFileName)
               moFrm.SetStatusMessageMinor(TL("%1: Compacting %2 for %3...", sSymbolTypeName, CStr(IIf(bDividends, "dividends", "splits")), atFileInfo(nFileIndex).dFileDate.ToShortDateString))

               atSplits = Nothing
               goDBUpdates.LoadSplits("US", nSymbolType, atFileInfo(nFileIndex).dFileDate, atFileInfo(nFileIndex).bArchive, bDividends, False, atSplits)

               'Load the splits into the database
               For nSplitIndex = 0 To atSplits.Count - 1
                  tSplits = CType(atSplits.GetByIndex(nSplitIndex), CSymbolSplit)

                  'Add the split to the list to be saved.
                  'We use the atSplits element from the top level if the symbol is already there. If not
                  'we reuse the existing one.
                  If dSplitsCopyTo.Contains(tSplits.tSymbol.sSymbol) Then
                     'The annoncement date is meaningless. We give the new symbol the older symbol's splits
                     'so we don't lose them.
                     CType(dSplitsCopyTo(tSplits.tSymbol.sSymbol), CSymbolSplit).Add(tSplits.atSplits, tSplits.nNumSplits)
                  Else
                     'Add the reference to the atSplits instance that will the new splits File for this file
                     dSplitsCopyTo.Add(tSplits.tSymbol.sSymbol, tSplits)
                  End If
               Next nSplitIndex

               ' The merged file is saved under the date of the last non-archive file read.
               dSplitsLastDate = atFileInfo(nFileIndex).dFileDate

            End If

            ' Example: with 4 files, index 2 shows 50 percent. Inside the loop the bar reaches 75
            ' at most, and the final overall step after the loop adds the rest.
            moFrm.SetProgressFile(CInt(100 * nFileIndex / nNumFiles))
            moFrm.SetProgressOverall(anOverallProgress + CInt(dOverallPercent * nFileIndex / nNumFiles))
            If moUpdateHistThread IsNot Nothing Then moUpdateHistThread.Sleep(1)
            Application.DoEvents()

         Next nFileIndex

         'If there are splits processed then write them to the unified split files
         If Date.Compare(dSplitsLastDate, Date.MinValue) <> 0 Then
            'Save the split file
            goDBUpdates.SaveSplits("US", nSymbolType, dSplitsLastDate, True, bDividends, False, dSplitsCopyTo)

            'Delete the old split files
            For nFileIndex = 0 To nNumFiles - 1
               If Not atFileInfo(nFileIndex).bArchive Then System.IO.File.Delete(atFileInfo(nFileIndex).sFileName)
            Next
         End If

      End If

      TraceTiming(lStartTime, $"Compacting for {nNumFiles} {CStr(IIf(bDividends, "dividend", "split"))} files took ")
      moFrm.SetProgressOverall(anOverallProgress + CInt(dOverallPercent))
      HistUpdateStatusNotify(enuHistoryUpdateStatus.enuMessage, TL("%1: Apply splits completed.", sSymbolTypeName))

   End Sub
   '===============================================================================
   Private Sub CreateCacheFile(ByVal sCountry As String, ByVal nSymbolType As CallaRo.enuSymbolType)
      '===============================================================================
      'Description: Creates the cache file if the database is not set for 
      '             Partial Database Batch Donwload
      'Parameters : None
      'Returns    : Nothing
      '===============================================================================

      If Not goDBCD.IsDatabaseSetForPartialBatchDownload(sCountry, nSymbolType) Then
         ' The cache file is only created when it is missing and the database is not set for
         ' partial batch download.
         If goOneHistoryFile IsNot Nothing AndAlso Not goOneHistoryFile.Exists Then
            ' In maintenance, the cache file's own status display is off and cancel goes through
            ' ProcessIsCancelled. Otherwise its status shows and its cancel is off.
            If mbMaintenance Then goOneHistoryFile.InitializeStatus(Nothing, Nothing, AddressOf ProcessIsCancelled, Nothing)
            goOneHistoryFile.StatusEnabled = Not mbMaintenance
            goOneHistoryFile.CancelEnabled = mbMaintenance
            goOneHistoryFile.Create()
         End If
      End If

   End Sub
   '===============================================================================
   Private Sub UpdateCacheFile(ByVal sCountry As String, ByVal nSymbolType As CallaRo.enuSymbolType)
      '===============================================================================
      'Description: Updates the cache file if the database is not set for 
      '             Partial Database Batch Donwload
      'Parameters : None
      'Returns    : Nothing
      '=============================================================================== 

      If goOneHistoryFile IsNot Nothing AndAlso goOneHistoryFile.Exists AndAlso Not goDBCD.IsDatabaseSetForPartialBatchDownload(sCountry, nSymbolType) Then
         If mbMaintenance Then goOneHistoryFile.InitializeStatus(Nothing, Nothing, AddressOf ProcessIsCancelled, Nothing)
         goOneHistoryFile.StatusEnabled = Not mbMaintenance
         goOneHistoryFile.CancelEnabled = mbMaintenance

         'Load the history cache file.
         goOneHistoryFile.Load()

         'Flush everything to the file.
         goOneHistoryFile.Save()
      End If

   End Sub
   '===============================================================================
   Private Sub UpdateCacheFileComplete(ByVal sCountry As String, ByVal nSymbolType As CallaRo.enuSymbolType)
      '===============================================================================
      'Description: Updates the cache file and unload the data if the database is not 
      '             set for Partial Database Batch Donwload
      'Parameters : None
      'Returns    : Nothing
      '===============================================================================   

      If goOneHistoryFile IsNot Nothing AndAlso goOneHistoryFile.Exists AndAlso Not goDBCD.IsDatabaseSetForPartialBatchDownload(sCountry, nSymbolType) Then
         If mbMaintenance Then goOneHistoryFile.InitializeStatus(Nothing, Nothing, AddressOf ProcessIsCancelled, Nothing)
         goOneHistoryFile.StatusEnabled = Not mbMaintenance
         goOneHistoryFile.CancelEnabled = mbMaintenance

         'Load the data.
         goOneHistoryFile.UpdateWithSavedData()

         'Remove the data.
         goOneHistoryFile.Unload()
      End If

   End Sub
   '===============================================================================
   Private Sub CheckHistUpdateCanceled()
      '===============================================================================
      'Description: This will check if the update process has been canceled.
      'Parameters : None
      'Returns    : Nothing
      '===============================================================================

      If ProcessIsCancelled() OrElse moUpdateHistThread Is Nothing OrElse moUpdateHistThread.MustStop OrElse moUpdateHistThread.Canceled Then
         ' This also throws when moUpdateHistThread is Nothing, so history steps that call it must
         ' run with that thread object set. Every cause raises the same enuUserAbort error.
         Throw New CPriviNix(enuGardaRix.enuUserAbort)
      End If
   End Sub
   '===============================================================================
   Private Sub CheckUpdateCanceled()
      '===============================================================================
      'Description: This will check if the update process has been canceled.
      'Parameters : None
      'Returns    : Nothing
      '===============================================================================


      If ProcessIsCancelled() Then
         ' Unlike CheckHistUpdateCanceled, this looks only at ProcessIsCancelled and not at the
         ' history thread.
         Throw New CPriviNix(enuGardaRix.enuUserAbort)
      End If

   End Sub
   '===============================================================================
   Private Sub SetPercentageStatusValues(ByVal bOmniScans As Boolean, ByVal bMaintenance As Boolean, ByVal bHistUpdate As Boolean)
      '===============================================================================
      'Description: Will set up the status percent array
      'Parameters : bOmniScans, bMaintenance, bHistUpdate
      'Returns    : Nothing
      '===============================================================================

      If bOmniScans And Not bMaintenance Then
         If bHistUpdate Then
            ' The twelve shares in each of these two tables sum to 1.0.
            madProcessPercent(0) = 0.05           '   CalculateScanSymbolLists
            madProcessPercent(1) = 0.03           '   Initialize
            madProcessPercent(2) = 0.07           '   Download (Market Lab) and Update History (OmniTrader)
            madProcessPercent(3) = 0.05           '   Calculate Indicators
            madProcessPercent(4) = 0.05           '   Transfer
            madProcessPercent(5) = 0.05           '   Scan Data
            madProcessPercent(6) = 0.4            '   Scan
            madProcessPercent(7) = 0              '   Run Criteria Expressions
            madProcessPercent(8) = 0              '   Apply Session Filters
            madProcessPercent(9) = 0.1            '   Re-run Scan (simulations only)
            madProcessPercent(10) = 0.05          '    Analyze Results (simulations only)
            madProcessPercent(11) = 0.15          '    Updating Statistics (simulations only)
         Else
            madProcessPercent(0) = 0.2       '   CalculateScanSymbolLists
            madProcessPercent(1) = 0.03       '   Initialize
            madProcessPercent(2) = 0.07       '   Download (Market Lab) and Update History (OmniTrader)
            madProcessPercent(3) = 0.05       '   Calculate Indicators
            madProcessPercent(4) = 0.05      '   Transfer
            madProcessPercent(5) = 0.1        '   Scan Data
            madProcessPercent(6) = 0.05       '   Scan
            madProcessPercent(7) = 0          '   Run Criteria Expressions
            madProcessPercent(8) = 0          '   Apply Session Filters
            madProcessPercent(9) = 0.15       '   Re-run Scan (simulations only)
            madProcessPercent(10) = 0.05      '    Analyze Results (simulations only)
            madProcessPercent(11) = 0.25      '    Updating Statistics (simulations only)
         End If
      Else
         'Eventually we may want to make this progress the same as the other status's percents after we get Omni working with real downloads.            
         If bHistUpdate Then
            ' These two tables set only entries 0 to 8. Entries 9 to 11 keep whatever values they
            ' already held.
            madProcessPercent(0) = 0.08         '   CalculateScanSymbolLists
            madProcessPercent(1) = 0            '   Initialize
            madProcessPercent(2) = 0            '   Download (Market Lab) and Update History (OmniTrader)
            madProcessPercent(3) = 0.02         '   Calculate Indicators
            madProcessPercent(4) = 0.6          '   Transfer
            madProcessPercent(5) = 0.05         '   Scan Data
            madProcessPercent(6) = 0.05         '   Scan
            madProcessPercent(7) = 0.15         '   Run Criteria Expressions
            madProcessPercent(8) = 0.04         '   Apply Session Filters
         Else
            madProcessPercent(0) = 0.33         '   CalculateScanSymbolLists
            madProcessPercent(1) = 0.0          '   Initialize
            madProcessPercent(2) = 0.0          '   Download (Market Lab) and Update History (OmniTrader)
            madProcessPercent(3) = 0.33         '   Calculate Indicators
            madProcessPercent(4) = 0.0          '   Transfer
            madProcessPercent(5) = 0.0          '   Scan Data
            madProcessPercent(6) = 0.0          '   Scan
            madProcessPercent(7) = 0.28         '   Run Criteria Expressions
            madProcessPercent(8) = 0.05         '   Apply Session Filters
         End If
      End If

   End Sub
   '===============================================================================
   Private Sub DalrizaTransferProgress(ByVal oSender As Object, ByVal lTotalBytes As Long, ByVal lNumBytesTransfered As Long)
      '===============================================================================
      'Description: Sets the progress bar for the file download progress
      'Parameters : oSender, lTotalBytes, lNumBytesTransfered
      'Returns    : Nothing
      '===============================================================================
      If lTotalBytes > 0 Then
         ' The check above keeps these divisions from dividing by zero. Example: 250 of 1000 bytes
         ' gives 25 on the file bar. With mnProgressInitial 40 and mdProgressFraction 10, the
         ' overall bar gets 42.5, which CInt rounds to 42.
         moFrm.SetProgressFile(CInt(100 * lNumBytesTransfered / lTotalBytes))
         moFrm.SetProgressOverall(CInt(moActiveDownload.mnProgressInitial + moActiveDownload.mdProgressFraction * (lNumBytesTransfered / lTotalBytes)))
         moFrm.SetStatusMessageMinor(TL("%1: Download progress: %2/%3", SymbolTypeDisplayName(moActiveDownload.mnSymbolType), lNumBytesTransfered, lTotalBytes))
      End If
   End Sub
   '===============================================================================
   Private Sub TransferStatusNotify(ByVal nStatus As enuTransferStatus)
      '===============================================================================
      'Description: Sets teh download status value so that we can figure out what
      '             tasks were done.
      'Parameters : nStatus
      'Returns    : Nothing
      '===============================================================================
      If moFrm Is Nothing = False Then moFrm.Status = nStatus
   End Sub
   '===============================================================================
   Private Sub DownloadStatusNotify(ByVal nDownloadStatus As enuDownloadStatus, ByVal sMessage As String)
      '===============================================================================
      'Description: Not being called currently
      'Parameters : nDownloadStatus
      'Returns    : Nothing
      '===============================================================================
      If moFrm Is Nothing = False Then
         ' The test above reads as (moFrm Is Nothing) = False, that is, moFrm is set. Login,
         ' connection, missing-file and error statuses relabel the cancel button as Close.
         ' Statuses not listed leave the form unchanged.
         Select Case nDownloadStatus
            Case enuDownloadStatus.enuMessage
               moFrm.SetStatusMessageMinor(sMessage)
            Case enuDownloadStatus.enuLoginSuccess
               moFrm.SetStatusMessageMinor(sMessage)
            Case enuDownloadStatus.enuDownloadComplete
               moFrm.SetStatusMessageMinor(TL("Done"))
            Case enuDownloadStatus.enuDownloadCancelled
               moFrm.SetStatusMessageMinor(TL("Download cancelled: %1", sMessage))
            Case enuDownloadStatus.enuLoginFailed
               moFrm.cmdCancel.Text = TL("&Close")
               moFrm.SetStatusMessageMinor(sMessage)
            Case enuDownloadStatus.enuInternetProblem
               moFrm.cmdCancel.Text = TL("&Close")
               moFrm.SetStatusMessageMinor(TL("Internet problem: %1", sMessage))
            Case enuDownloadStatus.enuFileDoesNotExist
               moFrm.cmdCancel.Text = TL("&Close")
               moFrm.SetStatusMessageMinor(TL("File does not exist: %1", sMessage))
            Case enuDownloadStatus.enuError
               moFrm.cmdCancel.Text = TL("&Close")
               moFrm.SetStatusMessageMinor(TL("Error: %1", sMessage))
         End Select
      End If
   End Sub
   '===============================================================================
   Private Sub HistUpdateStatusNotify(ByVal nStatus As enuHistoryUpdateStatus, ByVal sMessage As String)
      '===============================================================================
      'Description: Sets the status per stage of update
      'Parameters : nStatus, sMessage
      'Returns    : Nothing
      '===============================================================================
      If moFrm Is Nothing = False Then
         ' Every listed status writes to the minor status line; any other status is ignored.
         Select Case nStatus
            Case enuHistoryUpdateStatus.enuMessage
               moFrm.SetStatusMessageMinor(sMessage)
            Case enuHistoryUpdateStatus.enuComplete
               moFrm.SetStatusMessageMinor(TL("Done"))
            Case enuHistoryUpdateStatus.enuCancelled
               moFrm.SetStatusMessageMinor(TL("Download cancelled: %1", sMessage))
            Case enuHistoryUpdateStatus.enuError
               moFrm.SetStatusMessageMinor(TL("%1", sMessage))
         End Select
      End If
   End Sub
   '===============================================================================
   Private Sub FundamentalsFileStatus(ByVal sMessage As String)
      '===============================================================================
      If Not moFrm Is Nothing Then
         moFrm.SetStatusMessageMinor(sMessage)
      End If
   End Sub
   '===============================================================================
   Private Sub FundamentalsFileProgress(ByVal nProgress As Integer)
      '===============================================================================
      moFrm.SetProgressFile(nProgress)
   End Sub
   '===============================================================================
   Private Sub OnFileStatus(ByVal sMessage As String)
      '===============================================================================
      If Not moFrm Is Nothing Then
         moFrm.SetStatusMessageMinor(sMessage)
      End If

   End Sub
   '===============================================================================
   Private Sub OnMajorStatus(ByVal sMessage As String)
      '===============================================================================
      If Not moFrm Is Nothing Then
         ' Only this handler writes the major status line; the other handlers use the minor one.
         moFrm.SetStatusMessage(sMessage)
      End If

   End Sub
   '===============================================================================
   Private Sub OnFileProgress(ByVal nProgress As Integer)
      '===============================================================================
      moFrm.SetProgressFile(nProgress)
   End Sub
   '===============================================================================
   Private Sub OnOverallProgress(ByVal nProgress As Integer)
      '===============================================================================
      moFrm.SetProgressOverall(nProgress)
   End Sub
   '===============================================================================
   Private Function ProcessIsCancelled() As Boolean
      '===============================================================================
      'Description: Determines if the process is canceled. If it is in Silent mode it 
      '             will go through more complicated resolution. Otherwise the cancel 
      '             button will just end the process.
      'Parameters : None
      'Returns    : True/False
      '===============================================================================
      If mbSilent AndAlso Not (goProcess Is Nothing) Then
         ' In silent mode with a process object, a cancel on that process counts as well as the
         ' user abort flag.
         ProcessIsCancelled = mbUserAbort OrElse goProcess.ProcessIsCanceled
      Else
         ProcessIsCancelled = mbUserAbort
      End If
   End Function
   '===============================================================================
   Private Sub EnableCancel(ByVal bEnable As Boolean)
      '===============================================================================
      'Description: Calls the main program form to enable/disable the cancel button
      'Parameters : bEnable
      'Returns    : Nothing
      '===============================================================================
      If moFrm Is Nothing = False Then
         moFrm.SetCancelable(bEnable)
      End If
   End Sub
   '===============================================================================
   Private Function CalculateOverallProgressFractions(ByRef adDownload() As Double, ByRef adUpdateHistory() As Double) As Boolean
      '===============================================================================
      'Description: This will calculate how far off each update will be from complete 
      '             and divide the tasks into evenly weight tasks, so if all the data
      '             is off by 5 days it will be an even weight. If the data is one year
      '             off then that will have the greatest percentage of time.
      '
      'Parameters : None
      'Returns    : True or false on whether or not the Update History is greater or 
      '             less than full accuracy.
      '===============================================================================
      Dim nSymbolType As Integer
      Dim dtLastCompleteDate As Date
      Dim nTotalDownload As Integer
      Dim nDays As Integer
      Dim nTotalProcessTime As Integer
      Dim dMultiplier As Double
      Dim dPercentTotal As Double
      Dim nTotalProcess As Integer
      Dim dtFundamentalsDate As Date
      Dim nFilesName As String
      Dim nNumFiles As Integer
      Dim bFullUpdate As Boolean

      ReDim adDownload(0 To mnNumSymbolTypes - 1)
      ReDim adUpdateHistory(0 To mnNumSymbolTypes - 1)

      'Loop through each of the 4 types and accumulate the number of days late the data is.
      For nSymbolType = 0 To mnNumSymbolTypes - 1
         If manSymbolType(nSymbolType) <> enuSymbolType.enuUndefined Then
            nFilesName = modPrilaVikStorage.SymbolTypeDisplayName(manSymbolType(nSymbolType))
            'Calculate the number of days we are off
            dtLastCompleteDate = madLastCompleteDate(nSymbolType)
            ' This counts whole days since the last complete date, measured from the current local
            ' time. Over 60 days forces a full update below.
            nDays = Now.Subtract(dtLastCompleteDate).Days
            ' A stock type that is already current still gets a download share of 5 days when its
            ' fundamentals date is at least one day old.
            If (nDays = 0) And (manSymbolType(nSymbolType) = enuSymbolType.enuStocks) Then
               dtFundamentalsDate = madFundamentalsDate(nSymbolType)
               nDays = Now.Subtract(dtFundamentalsDate).Days
               If nDays > 0 Then nDays = 5
            End If
            ' The download share uses the day count before any file-count replacement below.
            adDownload(nSymbolType) = nDays
            nTotalDownload += nDays

            'Calculate the number of days we have to catch up to update the history
            bFullUpdate = mbForceUpdate Or bFullUpdate Or (nDays > 60)
            ' bFullUpdate carries over from earlier symbol types. Once one type needs a full
            ' update, every later type counts as full too and skips the file count below.
            If Not bFullUpdate Then
               goDBUpdates.GetFileInfo(modPrilaVikStorage.enuFileType.enuQuote, "US", manSymbolType(nSymbolType), #1/1/1970#, False, Nothing, nNumFiles)
               ' A full update is also assumed when the waiting quote files reach
               ' MAX_NUM_QUOTE_FILES + 15. The update share then counts files instead of days.
               bFullUpdate = nNumFiles >= MAX_NUM_QUOTE_FILES + 15
               If bFullUpdate Then
                  nDays = nNumFiles
               End If
            End If
            adUpdateHistory(nSymbolType) = nDays
            nTotalProcess += nDays
         End If
      Next nSymbolType

      'Now add the data for the database re-creation if all the data is corrupt
      If nTotalProcess > 0 Then
         ' Update-history shares add up to 80 in a full update and to 15 otherwise. Download
         ' shares add up to the remaining 20 or 65, or to 100 when there is no history work.
         If bFullUpdate Then
            dMultiplier = 80 / nTotalProcess
            nTotalProcessTime = 20
         Else
            'Otherwise we base our history update time as the combinded time for each of the complete files of which there areusually 31
            dMultiplier = 15 / nTotalProcess
            nTotalProcessTime = 65
         End If
      Else
         nTotalProcessTime = 100
      End If

      'Calculate the percentage the total is of the max total possible
      If nTotalDownload > 0 Then
         ' Example: download days of 3 and 7 with no full update give 65 / 10 = 6.5, so the shares
         ' are 19.5 and 45.5. When nTotalDownload is zero, dPercentTotal stays 0 and every
         ' download share is 0.
         dPercentTotal = nTotalProcessTime / nTotalDownload
      End If

      'Use the percentage of the max and multiply each of the time calculations
      For nSymbolType = 0 To mnNumSymbolTypes - 1
         adDownload(nSymbolType) = adDownload(nSymbolType) * dPercentTotal
         ' dMultiplier stays 0 when nTotalProcess is zero. Example: update days of 3 and 7 give 15
         ' / 10 = 1.5, so the shares are 4.5 and 10.5.
         adUpdateHistory(nSymbolType) = adUpdateHistory(nSymbolType) * dMultiplier
      Next nSymbolType
      ' This is True when any symbol type needed a full update.
      Return bFullUpdate
   End Function
   '===============================================================================
   Private Function GetSymbolTypeIndex(ByVal nSymbolType As CallaRo.enuSymbolType) As Integer
      '===============================================================================
      'Description: Returns the current index for the symbol type
      'Parameters : nSymbolType
      'Returns    : The current index for the symbol type
      '===============================================================================
      Dim nIndex As Integer

      For nIndex = 0 To manSymbolType.Length - 1
         ' Returns the first matching slot, or -1 when the type is not in manSymbolType.
         If manSymbolType(nIndex) = nSymbolType Then Return nIndex
      Next nIndex
      Return -1

   End Function
   '=========================================================================================
End Class
#Region "Nested classes"
Partial Public Class CBatchDownload
   '=========================================================================================
   Private Class CMultiBars
      '=========================================================================================
      'Description: A class to store the list of bars.  
      '             Note if this class is required in the future, then it should be moved 
      '             to history file within the PrilaVik.dll and not kept here.
      'Parameters : None
      'Returns    : Nothing
      '=========================================================================================
      'Stores the x days worth of quote data for on symbol.
      Private mtSymbol As TypeSymbol
      Private matBars() As TypeBar
      Private mnNumBars As Integer
      Private mnBarCount As Integer
      '===============================================================================
      Public Sub New(ByVal tSymbol As TypeSymbol, ByVal nNumBarsToAdd As Integer)
         '===============================================================================
         'Parameters : tSymbol, nNumBarsToAdd
         'Returns    : Nothing
         '===============================================================================
         mtSymbol = tSymbol
         mnBarCount = 0
         mnNumBars = nNumBarsToAdd
         ' Bounds 0 To n give n + 1 slots, one more than the number of bars asked for.
         ReDim matBars(0 To mnNumBars)
      End Sub
      '===============================================================================
      Public ReadOnly Property Symbol() As TypeSymbol
         '===============================================================================
         Get
            Return mtSymbol
         End Get
      End Property
      '===============================================================================
      Public ReadOnly Property NumBars() As Integer
         '===============================================================================
         Get
            Return mnBarCount
         End Get
      End Property
      '===============================================================================
      Public ReadOnly Property Bars() As TypeBar()
         '===============================================================================
         Get
            ' Returns the internal array itself, including unused slots past NumBars. Read only
            ' the first NumBars entries. Changes made through the returned array change this
            ' object.
            Return matBars
         End Get
      End Property
      '===============================================================================
      Public Function AddBar(ByVal tBar As TypeBar, ByVal bOverwrite As Boolean) As Boolean
         '===============================================================================
         'Parameters : tBar, bOverwrite
         'Returns    : True/False
         '===============================================================================
         If mnBarCount > mnNumBars Then
            mnNumBars = Math.Max(mnBarCount * 2, 100)
            ReDim Preserve matBars(0 To mnNumBars)
         End If

         ' Without bOverwrite, a bar is appended only when it is later than the last stored bar.
         ' An equal date merges into the last bar below, and an earlier date is dropped and
         ' returns False, so bars must be fed in ascending date order. With bOverwrite, every bar
         ' is appended whatever its date.
         If mnBarCount = 0 OrElse bOverwrite OrElse matBars(mnBarCount - 1).dDate < tBar.dDate Then
            matBars(mnBarCount) = tBar
            mnBarCount = mnBarCount + 1
            Return True
         ElseIf matBars(mnBarCount - 1).dDate = tBar.dDate Then
            ' A same-day merge widens the high and low, takes the new close and volume, and keeps
            ' the first bar's open. Example: stored H 10 L 8 C 9 plus new H 11 L 9 C 10.5 gives H
            ' 11 L 8 C 10.5.
            matBars(mnBarCount - 1).tQuote.fHigh = Math.Max(matBars(mnBarCount - 1).tQuote.fHigh, tBar.tQuote.fHigh)
            matBars(mnBarCount - 1).tQuote.fLow = Math.Min(matBars(mnBarCount - 1).tQuote.fLow, tBar.tQuote.fLow)
            matBars(mnBarCount - 1).tQuote.fClose = tBar.tQuote.fClose
            matBars(mnBarCount - 1).tQuote.fVolume = tBar.tQuote.fVolume
            Return True
         End If
         Return False
      End Function
      '===============================================================================
   End Class
   '===============================================================================
End Class
#End Region
