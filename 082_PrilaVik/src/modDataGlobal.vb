' Keeps two file databases and an in-memory cache of dated quote, correction, split and dividend
' files, and builds a symbol's bar history from them. InitializeDataGlobals opens the main
' database (goDBCD) and the updates database (goDBUpdates); both must exist before any other
' routine here runs. LoadAllDataFiles fills the cache for one symbol type on demand and stores it
' in moListCachedTypes. The history loaders read bars from the main database, the updates database
' and the cached quote files, trim overlaps so each date comes from one source, then apply cached
' splits, dividends and corrections. Saves, renames and deletions change the cached files and
' write them back through goDBUpdates, so the cache and the updates database stay in step.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms

Imports CallaRo
Imports PelviLix.modUtilityMain
Imports PelviLix.modAppUtils
Imports PrilaVik.modPrilaVikMain
Imports PrilaVik.modPrilaVikStorage
Imports PrilaVik.modSplitUtils
Imports PrilaVik.modOSMasterDatabases
Imports CALMEVIA.modVBAScripting

Public Module modDataGlobal
    ''' <summary>
    ''' One cached data file: its loaded contents plus the country, symbol type and file type needed
    ''' to write it back with Save. The file date is both the key in the owning sorted list and the
    ''' FileDate value here.
    ''' </summary>
    Private Class CCachedFile
        Private msCountry As String
        Private mnSymbolType As enuSymbolType
        Private mnFileType As enuFileType
        Private mtFileInfo As TypeFileInfo

        Public Sub New(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal nFileType As enuFileType, ByVal tFileInfo As TypeFileInfo)
            msCountry = sCountry
            mnSymbolType = nSymbolType
            mnFileType = nFileType
            mtFileInfo = tFileInfo
        End Sub

        ''' <summary>
        ''' Sorted list keyed by symbol string; entries are CSymbolQuote, CSymbolCorrection or
        ''' CSymbolSplit depending on the file type. Callers change this list in place and then call
        ''' Save.
        ''' </summary>
        Public ReadOnly Property Data() As SortedList
            Get
                Return mtFileInfo.colData
            End Get
        End Property

        ''' <summary>
        ''' Compared by LoadDataFiles with the timestamp reported on disk; a mismatch makes the file
        ''' reload.
        ''' </summary>
        Public ReadOnly Property LastUpdated() As Date
            Get
                Return mtFileInfo.dLastUpdated
            End Get
        End Property

        Public ReadOnly Property FileDate() As Date
            Get
                Return mtFileInfo.dFileDate
            End Get
        End Property

        Public ReadOnly Property Archive() As Boolean
            Get
                Return mtFileInfo.bArchive
            End Get
        End Property

        ''' <summary>
        ''' Writes the current in-memory contents back through the given database, using the file
        ''' type, country and symbol type captured at construction.
        ''' </summary>
        Public Sub Save(ByVal oDB As CFileDatabase)
            With mtFileInfo
                oDB.SaveData(mnFileType, msCountry, mnSymbolType, .dFileDate, .bArchive, .bTimeStamps, .colData)
            End With
        End Sub
    End Class

    ''' <summary>
    ''' All cached files for one symbol type, one sorted list per file kind. Each list is keyed by
    ''' file date and holds CCachedFile values, so GetByIndex walks the files from oldest to newest.
    ''' </summary>
    Private Class CCachedData
        Private moListQuoteFiles As New SortedList
        Private moListCorrectionFiles As New SortedList
        Private moListCacheCorrectionFiles As New SortedList
        Private moListSplitFiles As New SortedList
        Private moListDividendFiles As New SortedList

        Public ReadOnly Property QuoteFiles() As SortedList
            Get
                Return moListQuoteFiles
            End Get
        End Property

        Public ReadOnly Property CorrectionFiles() As SortedList
            Get
                Return moListCorrectionFiles
            End Get
        End Property

        Public ReadOnly Property CacheCorrectionFiles() As SortedList
            Get
                Return moListCacheCorrectionFiles
            End Get
        End Property

        Public ReadOnly Property SplitFiles() As SortedList
            Get
                Return moListSplitFiles
            End Get
        End Property

        Public ReadOnly Property DividendFiles() As SortedList
            Get
                Return moListDividendFiles
            End Get
        End Property
    End Class

    Public Const ONEFILE_MAX_BARS As Integer = 500
    Public Const OMNISCANS_ALL As String = "OS:All"
    Public Const OMNISCANS_STOCKS As String = "OS:Stock"
    Public Const FUTURES_ENTILEMENT As String = "EOD:Future"

    ''' <summary>
    ''' Main history database, created by InitializeDataGlobals and released by
    ''' TerminateDataGlobals.
    ''' </summary>
    Public goDBCD As CFileDatabase
    ''' <summary>
    ''' Database rooted in the Updates subfolder. It holds newer bars and the dated quote,
    ''' correction, split and dividend files that make up the cache.
    ''' </summary>
    Public goDBUpdates As CFileDatabase
    ''' <summary>
    ''' Set only when initialization runs outside maintenance mode and the stock database for the
    ''' current country is installed; otherwise it keeps its previous value.
    ''' </summary>
    Public gdStocksLastCompleteDate As Date
    Private mbInitialized As Boolean
    Private mbOmniScansInitialized As Boolean
    Friend goOneHistoryFile As COneHistoryFile
    Friend goTechnicalScans As CTechnicalScans
    Friend WithEvents goFundamentalScans As CFundamentalScans
    Private mbIsFullOmniScan As Boolean
    ''' <summary>
    ''' Maps a symbol type to its CCachedData. Lookups use the non-generic SortedList indexer, which
    ''' returns Nothing for a missing key, so callers test for Nothing rather than catching an
    ''' exception.
    ''' </summary>
    Private moListCachedTypes As New SortedList

    Public gbOmniScanInstalled As Boolean
    Public gsProfileDatabase As String = ""
    Public gbOmniScanEntitled As Boolean
    Public gsCountry As String
    Public gnSymbolType As enuSymbolType

    ''' <summary>
    ''' When already initialized, a call without bForce does nothing; with bForce the databases are
    ''' closed first and reopened. In maintenance mode the database date checks are turned off and
    ''' the stock install and date lookups are skipped.
    ''' </summary>
    Public Sub InitializeDataGlobals(ByVal bMaintenance As Boolean, ByVal bForce As Boolean)
        Dim bCheckDBDates As Boolean
        Dim bUpdateCheckSums As Boolean

        bCheckDBDates = Not bMaintenance
        bUpdateCheckSums = True

        If mbInitialized Then
            If Not bForce Then Exit Sub
            TerminateDataGlobals()
        End If

        ' The per-country folder must exist before the seed database is copied into it.
        If Not System.IO.Directory.Exists(gsRootPath & "\" & GlobalCountry) Then
            System.IO.Directory.CreateDirectory(gsRootPath & "\" & GlobalCountry)
        End If
        Dim sStocksDB As String = gsRootPath & "\" & GlobalCountry & "\Stocks.otd"
        ' A fresh country folder gets a copy of the stock database shipped under the application
        ' path. The copy keeps the source file's attributes, so a read-only flag is cleared to
        ' leave the file writable.
        If Not System.IO.File.Exists(sStocksDB) Then
            System.IO.File.Copy(AppPath & "\Database\Stocks.otd", sStocksDB)
            Dim attrCurr As System.IO.FileAttributes = System.IO.File.GetAttributes(sStocksDB)
            If (attrCurr And System.IO.FileAttributes.ReadOnly) <> 0 Then
                System.IO.File.SetAttributes(sStocksDB, attrCurr And (Not System.IO.FileAttributes.ReadOnly))
            End If
        End If

        ' The main database must be opened before the install checks below, which all go through
        ' goDBCD.
        goDBCD = New CFileDatabase
        goDBCD.Initialize(gsRootPath, GlobalCountry, True, False, bCheckDBDates, False, bUpdateCheckSums)
        ' Computed once here and reported by IsFullOmniScan. It is True only for the US country
        ' with the US stock database installed and the data feed selected.
        mbIsFullOmniScan = GlobalCountry() = "US" AndAlso goDBCD.IsDatabaseInstalled("US", enuSymbolType.SYMT_STOCK, True) AndAlso goGlobals.OmniDataFeedSelected()

        If Not bMaintenance Then
            If goDBCD.IsDatabaseInstalled(GlobalCountry(), enuSymbolType.SYMT_STOCK, False) Then
                gdStocksLastCompleteDate = goDBCD.LastCompleteDate(GlobalCountry, enuSymbolType.SYMT_STOCK).Date
                gbOmniScanInstalled = COmniScans.IsInstalled(goDBCD.GetSymbolsDatabase(GlobalCountry, enuSymbolType.SYMT_STOCK))
            End If
        End If
        ' The updates database is opened without checksum updates, unlike the main database above.
        goDBUpdates = New CFileDatabase
        goDBUpdates.Initialize(gsRootPath & "\Updates", GlobalCountry, False, False, bCheckDBDates, False, False)

        InitializeVendorUtils()

        ' Replacing the list drops every cached type, so the cache is reloaded lazily after a
        ' (re)initialization.
        moListCachedTypes = New SortedList

        mbInitialized = True
    End Sub

    Public Sub TerminateDataGlobals()
        If mbInitialized Then
            goDBCD.Terminate()
            goDBCD = Nothing
            goDBUpdates.Terminate()
            goDBUpdates = Nothing

            mbInitialized = False
        End If
    End Sub

    ''' <summary>
    ''' Returns True at once when scanning is enabled, already initialized and not forced. Otherwise
    ''' it always tears down the previous state first, so a call with bEnable False only terminates.
    ''' Returns False only if the symbol list manager fails to initialize.
    ''' </summary>
    Public Function InitializeOmniScans(ByVal nSymbolType As enuSymbolType, ByVal bEnable As Boolean, ByVal bForce As Boolean, ByVal bMaintenance As Boolean) As Boolean
        modOTError.Log(String.Format("Initializing OmniScans: SymbolType={0}, ProfileDb={1}, Enable={2}, Force={3}", nSymbolType, gsProfileDatabase, bEnable, bForce))

        If bEnable And mbOmniScansInitialized And Not bForce Then
            modOTError.Log("OmniScan already initialized.")
            Return True
        End If

        modOTError.TraceInfo("Reseting previous initialization...")
        ' Teardown happens before the new objects are created because TerminateOmniScans acts on
        ' the objects held in the global fields.
        TerminateOmniScans()
        modOTError.TraceInfo("Previous initialization reset successfull.")
        If bEnable Then
            modOTError.TraceInfo("Initializing OmniData cache...")
            ' The cache for the symbol type is loaded before the scan objects are constructed.
            InitializeCache(nSymbolType)
            modOTError.TraceInfo("Initialize OmniData cache complete.")
            goTechnicalScans = New CTechnicalScans(nSymbolType)
            goFundamentalScans = New CFundamentalScans(nSymbolType)
            goSymbolListManager = New CSymbolListManager
            ' In maintenance mode the list manager and fundamental scans are created but not
            ' initialized, and the state is still marked as initialized.
            If Not bMaintenance Then
                modOTError.TraceInfo("Initializing Symbols List Manager...")
                If Not goSymbolListManager.Initialize(True) Then
                    modOTError.Log("Initialize Symbols List Manager failed.")
                    ' The flag stays False on this path, although the scan objects above have
                    ' already been created and assigned.
                    Return False
                End If
                modOTError.TraceInfo("Initialize Symbols List Manager completed.")
                modOTError.TraceInfo("Initializing Symbols List Manager for Profile...")
                goSymbolListManager.InitializeProfile(gsProfileDatabase)
                modOTError.TraceInfo("Initialize Symbols List Manager for Profile completed.")
                modOTError.TraceInfo("Initializing Fundamental Scans Manager...")
                goFundamentalScans.Initialize()
                modOTError.TraceInfo("Initialize Fundamental Scans Manager completed.")
            End If
            mbOmniScansInitialized = True
        End If
        Return True
    End Function

    ''' <summary>
    ''' Runs only when the initialized flag is set. It also resets the profile database path to
    ''' empty and the country to US.
    ''' </summary>
    Public Sub TerminateOmniScans()
        If mbOmniScansInitialized Then
            goTechnicalScans.Terminate()
            goFundamentalScans.Terminate()
            goSymbolListManager.Terminate()
            gsProfileDatabase = ""
            gsCountry = "US"
            mbOmniScansInitialized = False
        End If
    End Sub

    ''' <summary>
    ''' Fund and fundamental types share the stock cache. Data is loaded only the first time a type
    ''' is requested; later calls return at once, and RefreshCache is the way to reload.
    ''' </summary>
    Public Sub InitializeCache(ByVal nSymbolType As enuSymbolType)
        If nSymbolType = enuSymbolType.SYMT_FUND Or nSymbolType = enuSymbolType.SYMT_FUNDAMENTAL Then nSymbolType = enuSymbolType.SYMT_STOCK

        If Not moListCachedTypes.Contains(nSymbolType) Then LoadAllDataFiles("US", nSymbolType)
    End Sub

    ''' <summary>
    ''' Removing the entry drops the only reference this module holds to that type's cached lists;
    ''' ForceGC is then called so the memory can be reclaimed. Does nothing if the type is not
    ''' cached.
    ''' </summary>
    Public Sub TerminateCache(ByVal nSymbolType As enuSymbolType)
        If nSymbolType = enuSymbolType.SYMT_FUND Or nSymbolType = enuSymbolType.SYMT_FUNDAMENTAL Then nSymbolType = enuSymbolType.SYMT_STOCK

        If moListCachedTypes.Contains(nSymbolType) Then
            moListCachedTypes.Remove(nSymbolType)
            ForceGC()
        End If
    End Sub

    Public Sub TerminateCache()
        moListCachedTypes.Clear()
        ForceGC()
    End Sub

    ''' <summary>
    ''' Always calls LoadAllDataFiles, which reloads only changed or new files plus the newest
    ''' cached file of each kind. The single history file is refreshed only when entitled,
    ''' requested, and the type matches gnSymbolType.
    ''' </summary>
    Public Sub RefreshCache(ByVal nSymbolType As enuSymbolType, ByVal bOneHistoryFile As Boolean)
        If nSymbolType = enuSymbolType.SYMT_FUND Or nSymbolType = enuSymbolType.SYMT_FUNDAMENTAL Then nSymbolType = enuSymbolType.SYMT_STOCK

        LoadAllDataFiles("US", nSymbolType)
        If gbOmniScanEntitled Then
            If bOneHistoryFile Then
                If nSymbolType = gnSymbolType Then goOneHistoryFile.RefreshCache()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the given bars into the cached quote files and saves each changed file through
    ''' goDBUpdates. Returns at once if the symbol's file type has no cache.
    ''' </summary>
    Public Sub UpdateCachedQuotes(ByVal tSymbol As TypeSymbol, ByVal atBars() As TypeBar, ByVal nNumBars As Integer)
        Dim i As Integer
        Dim nBarIndex, nLastFoundBar As Integer
        Dim tSymbolQuote, tSymbolQuote2 As CSymbolQuote
        Dim nFileType As enuSymbolType
        Dim oCacheData As CCachedData
        Dim oCachedFile As CCachedFile

        nFileType = SymbolTypeToFileType(tSymbol.nType)

        ' Cached data is keyed by the file type that SymbolTypeToFileType returns, not by the raw
        ' symbol type.
        oCacheData = moListCachedTypes.Item(nFileType)
        If oCacheData Is Nothing Then Exit Sub

        ' Update all caches with the current bar
        nLastFoundBar = -1
        ' First pass: for each existing quote file (oldest to newest), find the bar with that
        ' file's date, then add or update this symbol's quote in it. A file is saved only when the
        ' quote is new or CompareTo reports a difference.
        For i = 0 To oCacheData.QuoteFiles.Count - 1
            oCachedFile = oCacheData.QuoteFiles.GetByIndex(i)
            nBarIndex = FindBar(atBars, nNumBars, oCachedFile.FileDate, True)
            If nBarIndex >= 0 Then
                tSymbolQuote = oCachedFile.Data.Item(tSymbol.sSymbol)
                If tSymbolQuote Is Nothing Then
                    tSymbolQuote = New CSymbolQuote
                    tSymbolQuote.tSymbol = tSymbol
                    tSymbolQuote.tQuote = atBars(nBarIndex).tQuote
                    tSymbolQuote.dDatePosted = Now
                    oCachedFile.Data.Add(tSymbol.sSymbol, tSymbolQuote)
                    oCachedFile.Save(goDBUpdates)
                ElseIf tSymbolQuote.tQuote.CompareTo(atBars(nBarIndex).tQuote) <> 0 Then
                    tSymbolQuote.tQuote = atBars(nBarIndex).tQuote
                    tSymbolQuote.dDatePosted = Now
                    oCachedFile.Save(goDBUpdates)
                End If
                ' Because files are visited in ascending date order, this ends as the index of the
                ' bar that matched the newest cached file.
                nLastFoundBar = nBarIndex
            End If
        Next

        ' Second pass: bars after the newest matched file are written one by one. Example: files
        ' for Jan 2 and Jan 3 and bars Jan 2 to Jan 5 give nLastFoundBar = 1, so this loop handles
        ' the Jan 4 and Jan 5 bars. If no bar matched any file, this pass is skipped.
        If nLastFoundBar >= 0 Then
            For i = nLastFoundBar + 1 To nNumBars - 1
                tSymbolQuote = New CSymbolQuote
                tSymbolQuote.tSymbol = tSymbol
                tSymbolQuote.tQuote = atBars(i).tQuote
                tSymbolQuote.dDatePosted = Now
                ' Looks up a cached file using the bar's date value as the key.
                oCachedFile = oCacheData.QuoteFiles.Item(atBars(i).dDate)
                ' With no cached file for that date, the quote is saved as a new file, and that
                ' file is then loaded into the cache with bRemoveOld set, so any entry with the
                ' same key is replaced rather than duplicated.
                If oCachedFile Is Nothing OrElse oCachedFile.Data Is Nothing Then
                    goDBUpdates.SaveQuote(atBars(i).dDate, tSymbolQuote)
                    Dim tFileInfo As TypeFileInfo
                    tFileInfo.dFileDate = atBars(i).dDate
                    tFileInfo.sFileName = goDBUpdates.GetQuotesFileName(tSymbol.sCountry, tSymbol.nType, atBars(i).dDate)
                    tFileInfo.dLastUpdated = Now
                    AddFilesToCache(oCacheData.QuoteFiles, tSymbol.sCountry, tSymbol.nType, enuFileType.enuQuote, tFileInfo, True)
                Else
                    tSymbolQuote2 = oCachedFile.Data.Item(tSymbol.sSymbol)
                    If tSymbolQuote2 Is Nothing Then
                        oCachedFile.Data.Add(tSymbol.sSymbol, tSymbolQuote)
                        oCachedFile.Save(goDBUpdates)
                    ElseIf tSymbolQuote2.tQuote.CompareTo(tSymbolQuote.tQuote) <> 0 Then
                        tSymbolQuote2.tQuote = tSymbolQuote.tQuote
                        tSymbolQuote2.dDatePosted = Now
                        oCachedFile.Save(goDBUpdates)
                    End If
                End If
            Next i
        End If
    End Sub

    ''' <summary>
    ''' Brings stored corrections in line with newly arrived bars. For every correction file that
    ''' has a record for the symbol, each correction whose date matches a bar takes that bar when
    ''' the quotes differ. bCacheCorr selects the cache-correction files instead of the regular
    ''' ones.
    ''' </summary>
    Public Sub UpdateCachedCorrections(ByVal tSymbol As TypeSymbol, ByVal bCacheCorr As Boolean, ByVal atBars() As TypeBar, ByVal nNumBars As Integer)
        Dim i As Integer
        Dim j As Integer
        Dim tSymbolCorr As CSymbolCorrection
        Dim nFileType As enuSymbolType
        Dim oCacheData As CCachedData
        Dim dDate As Date
        Dim colCorrections As SortedList
        Dim colEntries As SortedList
        Dim nBarIndex As Integer
        Dim bSave As Boolean

        nFileType = SymbolTypeToFileType(tSymbol.nType)

        oCacheData = moListCachedTypes.Item(nFileType)
        If oCacheData Is Nothing Then Exit Sub

        If bCacheCorr Then
            colCorrections = oCacheData.CacheCorrectionFiles
        Else
            colCorrections = oCacheData.CorrectionFiles
        End If

        For i = 0 To colCorrections.Count - 1
            colEntries = DirectCast(colCorrections.GetByIndex(i), CCachedFile).Data

            ' The file date is the key that SaveCorrection needs to write back the right file.
            dDate = colCorrections.GetKey(i)

            tSymbolCorr = colEntries.Item(tSymbol.sSymbol)
            If Not tSymbolCorr Is Nothing Then
                bSave = False
                For j = 0 To tSymbolCorr.nNumCorrections - 1
                    nBarIndex = FindBar(atBars, nNumBars, tSymbolCorr.atCorrections(j).tBar.dDate, True)
                    If nBarIndex >= 0 Then
                        If tSymbolCorr.atCorrections(j).tBar.tQuote.CompareTo(atBars(nBarIndex).tQuote) <> 0 Then
                            tSymbolCorr.atCorrections(j).tBar = atBars(nBarIndex)
                            bSave = True
                        End If
                    End If
                Next
                ' A record is saved once per file, after all of its corrections are checked, and
                ' only if at least one changed.
                If bSave Then goDBUpdates.SaveCorrection(dDate, bCacheCorr, tSymbolCorr)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Copies cached data from old symbols to new ones for every file dated on or before each
    ''' rename date. Example: with a rename date of Mar 10, a Mar 8 file gets a copy under the new
    ''' symbol and a Mar 12 file is left alone. The old entry is kept. An existing entry for the new
    ''' symbol is never overwritten.
    ''' </summary>
    Public Sub RenameCachedData(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal atRenRecs() As TypeRenameRec, ByVal nNumRenRecs As Integer)
        Dim i As Integer
        Dim j As Integer
        ' Unlike the other cache routines, this looks up the cache with nSymbolType as given,
        ' without converting it to a file type.
        Dim oCacheData As CCachedData = moListCachedTypes.Item(nSymbolType)
        If oCacheData Is Nothing Then Exit Sub

        Dim colEntries As SortedList
        Dim dDate As Date
        Dim bSave As Boolean
        Dim bArchive As Boolean
        Dim bTimeStamps As Boolean
        Dim tSymbolQuote As CSymbolQuote
        Dim tNewSymbolQuote As CSymbolQuote
        Dim tSymbolSplit As CSymbolSplit
        Dim tNewSymbolSplit As CSymbolSplit

        For i = 0 To oCacheData.QuoteFiles.Count - 1
            colEntries = DirectCast(oCacheData.QuoteFiles.GetByIndex(i), CCachedFile).Data
            dDate = oCacheData.QuoteFiles.GetKey(i)

            bSave = False
            For j = 0 To nNumRenRecs - 1
                If dDate <= atRenRecs(j).dRenameDate Then
                    tSymbolQuote = colEntries.Item(atRenRecs(j).tOldSym.sSymbol)
                    If tSymbolQuote IsNot Nothing Then
                        tNewSymbolQuote = colEntries.Item(atRenRecs(j).tNewSym.sSymbol)
                        If tNewSymbolQuote Is Nothing Then
                            tNewSymbolQuote = New CSymbolQuote
                            tNewSymbolQuote.tSymbol = atRenRecs(j).tNewSym
                            ' CopyTo fills the new entry from the old one; the new symbol set just
                            ' above identifies it.
                            tSymbolQuote.CopyTo(tNewSymbolQuote)
                            colEntries.Add(tNewSymbolQuote.tSymbol.sSymbol, tNewSymbolQuote)
                            bSave = True
                        End If
                    End If
                End If
            Next j
            ' Each changed quote file is written back whole.
            If bSave Then
                bArchive = goDBUpdates.QuotesTimeStamps(sCountry, nSymbolType, dDate)
                goDBUpdates.SaveQuotes(sCountry, nSymbolType, dDate, bArchive, colEntries)
            End If
        Next

        ' Regular corrections are always renamed; cache corrections only when entitled.
        RenameCorrectionsCachedData(sCountry, nSymbolType, False, oCacheData, atRenRecs, nNumRenRecs)
        If gbOmniScanEntitled Then RenameCorrectionsCachedData(sCountry, nSymbolType, True, oCacheData, atRenRecs, nNumRenRecs)

        For i = 0 To oCacheData.SplitFiles.Count - 1
            colEntries = DirectCast(oCacheData.SplitFiles.GetByIndex(i), CCachedFile).Data
            ' Split files keep their own archive flag, which is passed back unchanged when saving.
            bArchive = DirectCast(oCacheData.SplitFiles.GetByIndex(i), CCachedFile).Archive
            dDate = oCacheData.SplitFiles.GetKey(i)

            bSave = False
            For j = 0 To nNumRenRecs - 1
                If dDate <= atRenRecs(j).dRenameDate Then
                    tSymbolSplit = colEntries.Item(atRenRecs(j).tOldSym.sSymbol)
                    If tSymbolSplit IsNot Nothing Then
                        tNewSymbolSplit = colEntries.Item(atRenRecs(j).tNewSym.sSymbol)
                        If tNewSymbolSplit Is Nothing Then
                            tNewSymbolSplit = New CSymbolSplit
                            tNewSymbolSplit.tSymbol = atRenRecs(j).tNewSym
                            tSymbolSplit.CopyTo(tNewSymbolSplit)
                            colEntries.Add(tNewSymbolSplit.tSymbol.sSymbol, tNewSymbolSplit)
                            bSave = True
                        End If
                    End If
                End If
            Next j
            If bSave Then
                ' The False argument selects split files; the dividend loop below passes True to
                ' the same SplitsTimeStamps and SaveSplits methods.
                bTimeStamps = goDBUpdates.SplitsTimeStamps(sCountry, nSymbolType, dDate, bArchive, False)
                goDBUpdates.SaveSplits(sCountry, nSymbolType, dDate, bArchive, False, bTimeStamps, colEntries)
            End If
        Next

        ' Dividend files hold CSymbolSplit records too, so they are renamed with the same code as
        ' split files.
        For i = 0 To oCacheData.DividendFiles.Count - 1
            colEntries = DirectCast(oCacheData.DividendFiles.GetByIndex(i), CCachedFile).Data
            dDate = oCacheData.DividendFiles.GetKey(i)
            bArchive = DirectCast(oCacheData.DividendFiles.GetByIndex(i), CCachedFile).Archive

            bSave = False
            For j = 0 To nNumRenRecs - 1
                If dDate <= atRenRecs(j).dRenameDate Then
                    tSymbolSplit = colEntries.Item(atRenRecs(j).tOldSym.sSymbol)
                    If tSymbolSplit IsNot Nothing Then
                        tNewSymbolSplit = colEntries.Item(atRenRecs(j).tNewSym.sSymbol)
                        If tNewSymbolSplit Is Nothing Then
                            tNewSymbolSplit = New CSymbolSplit
                            tNewSymbolSplit.tSymbol = atRenRecs(j).tNewSym
                            tSymbolSplit.CopyTo(tNewSymbolSplit)
                            colEntries.Add(tNewSymbolSplit.tSymbol.sSymbol, tNewSymbolSplit)
                            bSave = True
                        End If
                    End If
                End If
            Next j
            If bSave Then
                bTimeStamps = goDBUpdates.SplitsTimeStamps(sCountry, nSymbolType, dDate, bArchive, True)
                goDBUpdates.SaveSplits(sCountry, nSymbolType, dDate, bArchive, True, bTimeStamps, colEntries)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same copy-on-rename rule as RenameCachedData, applied to either the regular or the cache
    ''' correction files depending on bCacheCorr.
    ''' </summary>
    Private Sub RenameCorrectionsCachedData(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bCacheCorr As Boolean, ByVal oCache As CCachedData, ByVal atRenRecs() As TypeRenameRec, ByVal nNumRenRecs As Integer)
        Dim i As Integer
        Dim j As Integer
        Dim colEntries, colCorr As SortedList
        Dim dDate As Date
        Dim bSave As Boolean
        Dim tSymbolCorr, tNewSymbolCorr As CSymbolCorrection
        Dim bArchive As Boolean

        If bCacheCorr Then colCorr = oCache.CacheCorrectionFiles Else colCorr = oCache.CorrectionFiles

        For i = 0 To colCorr.Count - 1
            colEntries = DirectCast(colCorr.GetByIndex(i), CCachedFile).Data
            dDate = colCorr.GetKey(i)

            bSave = False
            For j = 0 To nNumRenRecs - 1
                If dDate <= atRenRecs(j).dRenameDate Then
                    tSymbolCorr = colEntries.Item(atRenRecs(j).tOldSym.sSymbol)
                    If tSymbolCorr IsNot Nothing Then
                        tNewSymbolCorr = colEntries.Item(atRenRecs(j).tNewSym.sSymbol)
                        If tNewSymbolCorr Is Nothing Then
                            tNewSymbolCorr = New CSymbolCorrection
                            tNewSymbolCorr.tSymbol = atRenRecs(j).tNewSym
                            tSymbolCorr.CopyTo(tNewSymbolCorr)
                            colEntries.Add(tNewSymbolCorr.tSymbol.sSymbol, tNewSymbolCorr)
                            bSave = True
                        End If
                    End If
                End If
            Next j
            If bSave Then
                bArchive = goDBUpdates.CorrectionsTimeStamps(sCountry, nSymbolType, bCacheCorr, dDate)
                goDBUpdates.SaveCorrections(sCountry, nSymbolType, bCacheCorr, dDate, bArchive, colEntries)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Passing Nothing as the start date gives Date.MinValue, so every cached quote file up to
    ''' today is affected.
    ''' </summary>
    Public Sub DeleteCachedData(ByVal tSymbol As TypeSymbol)
        Call DeleteCachedData(tSymbol, Nothing, Date.Today)
    End Sub

    ''' <summary>
    ''' Removes the symbol from cached quote files whose date lies in the inclusive range from
    ''' dStartDate to dEndDate, and saves each file it changes. The correction files are then
    ''' cleared of the symbol for every date, because DeleteCorrectionsCachedData takes no date
    ''' range.
    ''' </summary>
    Public Sub DeleteCachedData(ByVal tSymbol As TypeSymbol, ByVal dStartDate As Date, ByVal dEndDate As Date)
        Dim i As Integer
        Dim oCacheData As CCachedData
        Dim colEntries As SortedList
        Dim dDate As Date
        Dim nFileType As enuSymbolType

        nFileType = SymbolTypeToFileType(tSymbol.nType)

        oCacheData = moListCachedTypes.Item(nFileType)
        If oCacheData Is Nothing Then Exit Sub

        For i = 0 To oCacheData.QuoteFiles.Count - 1
            colEntries = DirectCast(oCacheData.QuoteFiles.GetByIndex(i), CCachedFile).Data
            dDate = oCacheData.QuoteFiles.GetKey(i)

            ' Files without the symbol are neither changed nor saved.
            If dDate >= dStartDate AndAlso dDate <= dEndDate AndAlso colEntries.Contains(tSymbol.sSymbol) Then
                colEntries.Remove(tSymbol.sSymbol)
                Dim bArchive As Boolean = goDBUpdates.QuotesTimeStamps(tSymbol.sCountry, tSymbol.nType, dDate)
                goDBUpdates.SaveQuotes(tSymbol.sCountry, tSymbol.nType, dDate, bArchive, colEntries)
            End If
        Next

        DeleteCorrectionsCachedData(oCacheData, False, tSymbol)
        If gbOmniScanEntitled Then DeleteCorrectionsCachedData(oCacheData, True, tSymbol)
    End Sub

    ''' <summary>
    ''' Removes the symbol's record from every regular or cache correction file that has one, and
    ''' saves each changed file through goDBUpdates.
    ''' </summary>
    Private Sub DeleteCorrectionsCachedData(ByVal oCache As CCachedData, ByVal bCacheCorr As Boolean, ByVal tSymbol As TypeSymbol)
        Dim i As Integer
        Dim colEntries, colCorr As SortedList
        Dim dDate As Date
        Dim nSymbolType As enuSymbolType

        nSymbolType = SymbolTypeToFileType(tSymbol.nType)

        If bCacheCorr Then colCorr = oCache.CacheCorrectionFiles Else colCorr = oCache.CorrectionFiles

        For i = 0 To colCorr.Count - 1
            colEntries = DirectCast(colCorr.GetByIndex(i), CCachedFile).Data
            dDate = colCorr.GetKey(i)

            If colEntries.Contains(tSymbol.sSymbol) Then
                colEntries.Remove(tSymbol.sSymbol)
                Dim bArchive As Boolean = goDBUpdates.CorrectionsTimeStamps(tSymbol.sCountry, tSymbol.nType, bCacheCorr, dDate)
                goDBUpdates.SaveCorrections(tSymbol.sCountry, tSymbol.nType, bCacheCorr, dDate, bArchive, colEntries)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Splits new bars at the last date the main database already holds: bars up to and including
    ''' that date go to the main database, later bars go to the updates database. Example: 10 bars
    ''' with the last main date at index 6 send bars 7 to 9 to updates and the first 7 bars to the
    ''' main database.
    ''' </summary>
    Public Sub SaveNewHistory(ByVal tSymbol As TypeSymbol, ByVal atBars() As TypeBar, ByVal nNumBars As Integer, ByVal bUpdateCache As Boolean)
        Dim nLastDBDate As Date
        Dim nBarIndex As Integer
        Dim atBars2() As TypeBar
        Dim nNumBars2 As Integer

        nBarIndex = -1
        If goDBCD.IsDatabaseInstalled(tSymbol.sCountry, tSymbol.nType, False) Then
            nLastDBDate = goDBCD.LastHistDate(tSymbol.sCountry, tSymbol.nType).Date
            nBarIndex = FindBar(atBars, nNumBars, nLastDBDate, False)
        End If
        ' With no main database installed, or no bar found for its last date, every bar goes to
        ' the updates database.
        If nBarIndex >= 0 Then
            nNumBars2 = nNumBars - nBarIndex - 1
            If nNumBars2 > 0 Then
                ReDim atBars2(nNumBars2 - 1)
                Array.Copy(atBars, nBarIndex + 1, atBars2, 0, nNumBars2)
                goDBUpdates.SaveHistory(tSymbol, atBars2, nNumBars2, False)
            End If
            ' Receives the whole array with a count of nBarIndex + 1, so only the leading bars are
            ' written.
            goDBCD.SaveHistory(tSymbol, atBars, nBarIndex + 1, False)
        Else
            goDBUpdates.SaveHistory(tSymbol, atBars, nNumBars, False)
        End If

        ' Optionally brings the cached quotes and corrections in line with the new bars, then
        ' updates the main database's history info.
        If bUpdateCache Then
            UpdateCachedQuotes(tSymbol, atBars, nNumBars)
            UpdateCachedCorrections(tSymbol, False, atBars, nNumBars)
            If gbOmniScanEntitled Then UpdateCachedCorrections(tSymbol, True, atBars, nNumBars)
            goDBCD.SetHistoryInfo(tSymbol, atBars, nNumBars, True, False)
        End If
    End Sub

    ''' <summary>
    ''' Returns the date of the bar that is nNumBarsBack from the end of the full history up to
    ''' today. Example: with 100 bars, 1 gives the last bar and 100 gives the first. It returns an
    ''' empty Date when no history loads or when more bars are asked for than exist.
    ''' </summary>
    Public Function GetDateNBarsAgo(ByVal tSymbol As TypeSymbol, ByVal nNumBarsBack As Integer) As Date
        Dim atBars() As TypeBar = Nothing
        Dim nNumBars As Integer
        Dim dRetDate As Date

        dRetDate = Nothing

        If Not LoadHistory(tSymbol, Date.Today, Integer.MaxValue, atBars, nNumBars) Then Return dRetDate
        If nNumBarsBack > nNumBars Then Return dRetDate
        Return atBars(nNumBars - nNumBarsBack).dDate
    End Function

    ''' <summary>
    ''' Deletes bars dated from dDeleteAfterDate through today, but only when the symbol has some
    ''' history up to that date. The cache is cleared first, then the updates database, then the
    ''' main database.
    ''' </summary>
    Public Sub DeleteHistory(ByVal tSymbol As TypeSymbol, ByVal dDeleteAfterDate As Date)
        Dim atBars() As TypeBar = Nothing
        Dim nNumBars As Integer

        If LoadHistory(tSymbol, dDeleteAfterDate, Integer.MaxValue, atBars, nNumBars) Then
            ' delete cached data first
            DeleteCachedData(tSymbol, dDeleteAfterDate, Date.Today)

            goDBUpdates.DeleteHistory(tSymbol, dDeleteAfterDate, Date.Today)
            goDBCD.DeleteHistory(tSymbol, dDeleteAfterDate, Date.Today)
        End If
    End Sub

    ''' <summary>
    ''' Fills or refreshes the cache for one type. It does nothing when gbServerScans is set. After
    ''' loading, split and dividend files are applied to the correction files according to the
    ''' adjustment settings. Cache corrections are loaded and adjusted only when entitled, and for
    ''' those either the dividend or the distribution setting triggers the dividend pass.
    ''' </summary>
    Public Sub LoadAllDataFiles(ByVal sCountry As String, ByVal nType As enuSymbolType)
        Dim oCacheData As CCachedData

        If gbServerScans Then Exit Sub

        ' Creates an empty cache entry for the type if none exists, so later lookups find it even
        ' when no files load.
        oCacheData = GetCacheDataObject(nType)

        LoadDataFiles(sCountry, nType, enuFileType.enuQuote, oCacheData.QuoteFiles)
        LoadDataFiles(sCountry, nType, enuFileType.enuCorrections, oCacheData.CorrectionFiles)
        LoadDataFiles(sCountry, nType, enuFileType.enuSplits, oCacheData.SplitFiles)
        LoadDataFiles(sCountry, nType, enuFileType.enuDividends, oCacheData.DividendFiles)
        If goGlobals.OmniDataSplitAdjustment Then ApplySplitsFilesToCorrectionsFiles(oCacheData.SplitFiles, oCacheData.CorrectionFiles, False)
        If goGlobals.OmniDataDividendsAdjustment Then ApplySplitsFilesToCorrectionsFiles(oCacheData.DividendFiles, oCacheData.CorrectionFiles, True)
        If gbOmniScanEntitled Then
            LoadDataFiles(sCountry, nType, enuFileType.enuCacheCorrections, oCacheData.CacheCorrectionFiles)
            If goGlobals.OmniDataSplitAdjustment Then ApplySplitsFilesToCorrectionsFiles(oCacheData.SplitFiles, oCacheData.CacheCorrectionFiles, False)
            If goGlobals.OmniDataDividendsAdjustment OrElse goGlobals.OmniDataDistributionsAdjustment Then ApplySplitsFilesToCorrectionsFiles(oCacheData.DividendFiles, oCacheData.CacheCorrectionFiles, True)
        End If
    End Sub

    ''' <summary>
    ''' Syncs one sorted list of cached files with the files the updates database reports. Files
    ''' that disappeared are dropped, files whose timestamp changed are reloaded, new files are
    ''' added, and the file matching the newest cached date is always reloaded.
    ''' </summary>
    Private Sub LoadDataFiles(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal nFileType As enuFileType, ByVal lstCachedFiles As SortedList)
        Dim atFiles() As TypeFileInfo = Nothing
        Dim nNumFiles As Integer
        Dim bLastFileInCache As Boolean
        Dim bCacheContains As Boolean
        Dim nIndex As Integer
        Dim dLastCachedDate As Date

        ' Remembers the newest cached date before anything is removed or added; Nothing when the
        ' list is empty.
        If lstCachedFiles.Count > 0 Then
            dLastCachedDate = lstCachedFiles.GetKey(lstCachedFiles.Count - 1)
        Else
            dLastCachedDate = Nothing
        End If

        goDBUpdates.GetFileInfo(nFileType, sCountry, nSymbolType, Nothing, False, atFiles, nNumFiles)

        ' Removing files that are no longer listed happens first, so later lookups see only files
        ' that still exist.
        CleanupNotFoundFiles(lstCachedFiles, atFiles, nNumFiles)

        For nIndex = 0 To nNumFiles - 1
            bLastFileInCache = atFiles(nIndex).dFileDate = dLastCachedDate
            bCacheContains = lstCachedFiles.Contains(atFiles(nIndex).dFileDate)

            If bCacheContains Then
                ' A timestamp mismatch removes the stale entry so the check below reloads it.
                If DirectCast(lstCachedFiles(atFiles(nIndex).dFileDate), CCachedFile).LastUpdated <> atFiles(nIndex).dLastUpdated Then
                    lstCachedFiles.Remove(atFiles(nIndex).dFileDate)
                    bCacheContains = False
                End If
            End If

            ' Example: cached files Jan 2 and Jan 3, listed files Jan 2, Jan 3, Jan 4 with no
            ' timestamp changes. Jan 2 is kept, Jan 3 is reloaded because it is the newest cached
            ' date, and Jan 4 is added. bRemoveOld is True only for the newest one, whose old
            ' entry is still present.
            If bLastFileInCache OrElse Not bCacheContains Then
                AddFilesToCache(lstCachedFiles, sCountry, nSymbolType, nFileType, atFiles(nIndex), bLastFileInCache)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Returns the cache for the type, creating and registering an empty one on first use.
    ''' </summary>
    Private Function GetCacheDataObject(ByVal nSymbolType As enuSymbolType) As CCachedData
        Dim oCacheData As CCachedData

        oCacheData = moListCachedTypes.Item(nSymbolType)
        If oCacheData Is Nothing Then
            oCacheData = New CCachedData
            moListCachedTypes.Add(nSymbolType, oCacheData)
        End If

        Return oCacheData
    End Function

    ''' <summary>
    ''' The file enters the cache only if LoadData reports success. With bRemoveOld, an existing
    ''' entry under the same date is removed first, because SortedList.Add throws on a duplicate
    ''' key. A load error is passed to HandleDecodingException and then rethrown to the caller.
    ''' </summary>
    Private Sub AddFilesToCache(ByVal lstCachedFiles As SortedList, ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal nFileType As enuFileType, ByVal tFileInfo As TypeFileInfo, ByVal bRemoveOld As Boolean)
        Try
            If goDBUpdates.LoadData(nFileType, sCountry, nSymbolType, tFileInfo.dFileDate, tFileInfo.bArchive, tFileInfo.bTimeStamps, tFileInfo.colData) Then
                If bRemoveOld Then lstCachedFiles.Remove(tFileInfo.dFileDate)
                lstCachedFiles.Add(tFileInfo.dFileDate, New CCachedFile(sCountry, nSymbolType, nFileType, tFileInfo))
            End If
        Catch exErr As Exception
            goDBCD.HandleDecodingException("LoadDataFiles", exErr, "US", nSymbolType, tFileInfo.sFileName, enuFileType.enuQuote)
            Throw exErr
        End Try
    End Sub

    ''' <summary>
    ''' Builds a symbol's history from three sources, oldest first: main database bars, then updates
    ''' database bars, then cached quote-file bars. Each source is cut to the dates before the next
    ''' source begins. Splits, dividends and corrections are then applied, the result is trimmed to
    ''' the newest nMaxNumBars, and index bars may be cut at the agreement date. Returns True when
    ''' any bar remains.
    ''' </summary>
    Public Function LoadHistory(ByVal tSymbol As TypeSymbol, ByVal dEndDate As Date, ByVal nMaxNumBars As Integer, ByRef atBars() As TypeBar, ByRef nNumBars As Integer) As Boolean
        Dim atSavedBars(), atCachedBars(), atTempBars() As TypeBar
        Dim nNumSavedBars, nNumCachedBars, nNumTempBars, nIndex, nIndex2 As Integer
        Dim sCacheFileName As String

        ' init
        nNumBars = 0
        ReDim atBars(-1)

        ' load data from cache
        LoadCachedHistory(tSymbol, dEndDate.Date, nMaxNumBars, atCachedBars, nNumCachedBars)

        ' load data from our add-on
        Try
            ' A read error here is reported through HandleDecodingException and not rethrown, so
            ' the load goes on with the other sources.
            goDBUpdates.LoadHistory(tSymbol, dEndDate.Date, nMaxNumBars, atSavedBars, nNumSavedBars)
            If nNumSavedBars > 0 Then Array.Sort(atSavedBars)
        Catch exErr As Exception
            sCacheFileName = goDBUpdates.GetHistoryFileName(tSymbol)
            goDBCD.HandleDecodingException("ICyleZa.LoadData", exErr, tSymbol.sCountry, tSymbol.nType, sCacheFileName, enuFileType.enuHistory)
        End Try

        ' Keeps only the saved bars dated before the first cached bar, using TypeBar's own
        ' comparison. The complement of a negative BinarySearch result is the insertion point,
        ' which equals that count; on an exact match the matching saved bar is dropped and the
        ' cached bar is used.
        If nNumSavedBars > 0 And nNumCachedBars > 0 Then
            nNumSavedBars = Array.BinarySearch(atSavedBars, atCachedBars(0))
            If nNumSavedBars < 0 Then nNumSavedBars = Not nNumSavedBars
        End If

        ' load data history
        If nNumCachedBars + nNumSavedBars < nMaxNumBars Then
            goDBCD.LoadHistory(tSymbol, dEndDate.Date, nMaxNumBars, atTempBars, nNumTempBars)

            ' False is returned early only when all three sources are empty.
            If nNumTempBars = 0 And nNumSavedBars = 0 And nNumCachedBars = 0 Then
                Return False
            End If

            ' Main database bars are cut before the first saved bar, or before the first cached
            ' bar when there are no saved bars.
            If nNumTempBars > 0 Then
                If nNumSavedBars > 0 Then
                    nNumTempBars = Array.BinarySearch(atTempBars, atSavedBars(0))
                    If nNumTempBars < 0 Then nNumTempBars = Not nNumTempBars
                ElseIf nNumCachedBars > 0 Then
                    nNumTempBars = Array.BinarySearch(atTempBars, atCachedBars(0))
                    If nNumTempBars < 0 Then nNumTempBars = Not nNumTempBars
                End If
            End If
        End If

        ' combine data - database, cached and downloaded
        nNumBars = nNumTempBars + nNumSavedBars + nNumCachedBars
        ' The three trimmed arrays are concatenated in order, so the result stays sorted as long
        ' as each source is sorted.
        ReDim atBars(nNumBars - 1)
        For nIndex = 0 To nNumTempBars - 1
            atBars(nIndex) = atTempBars(nIndex)
        Next
        For nIndex = 0 To nNumSavedBars - 1
            atBars(nNumTempBars + nIndex) = atSavedBars(nIndex)
        Next
        For nIndex = 0 To nNumCachedBars - 1
            atBars(nNumTempBars + nNumSavedBars + nIndex) = atCachedBars(nIndex)
        Next

        ' now adjust for splits and dividenda
        If goGlobals.OmniDataSplitAdjustment OrElse tSymbol.nType = enuSymbolType.SYMT_CURRENCY Then
            ' adjust the bars
            ApplySplits(tSymbol, atBars, nNumBars)
        End If
        ' Dividends apply to stocks under the dividend setting and to ETFs under the distribution
        ' setting.
        If (tSymbol.nType = enuSymbolType.SYMT_STOCK And goGlobals.OmniDataDividendsAdjustment) OrElse
           (tSymbol.nType = enuSymbolType.SYMT_ETF And goGlobals.OmniDataDistributionsAdjustment) Then
            ' adjust for dividends
            ApplyDividends(tSymbol, atBars, nNumBars)
        End If

        ' now adjust for corrections
        ApplyCorrections(tSymbol, False, Nothing, atBars, nNumBars)

        ' make sure we don't have more than max number of bars
        If nNumBars > nMaxNumBars Then
            ' Keeps the newest bars. Example: 120 bars with a maximum of 100 copies from index 20
            ' down to index 0 and shrinks the array to 100.
            nIndex2 = nNumBars - nMaxNumBars
            Array.Copy(atBars, nIndex2, atBars, 0, nNumBars - nIndex2)
            nNumBars = nMaxNumBars
            ReDim Preserve atBars(nNumBars - 1)
        End If

        ' check if this is a Dow Jones symbol. If it is, load only history up to the cutoff date if the Customer hasn't signed the Agreement
        If goGlobals.OmniDataFeedSelected Then
            ' Only while the agreement flag is False. The dialog is shown only when it has not
            ' been asked this session and the stored "don't ask again" setting is off. The
            ' OnReCheck handler is attached only for the dialog's lifetime.
            If nNumBars > 0 AndAlso Not gbDowJonesAgreementSigned Then
                If Not goGlobals.AskedForDJAgreement AndAlso Not goGlobals.goIni.LoadData("DJIndexesAgreement", "DontAskAgain", False) Then
                    Dim f As New PelviLix.frmDowJonesAgreement
                    AddHandler f.OnReCheck, AddressOf OnReCheckDJIndexesAgreement
                    f.Initialize(False, gdDJCutoffDate)
                    f.ShowDialog()
                    RemoveHandler f.OnReCheck, AddressOf OnReCheckDJIndexesAgreement
                    f.Dispose()
                    ' If the dialog closed without the flag being set, the web service is asked
                    ' once more.
                    If Not gbDowJonesAgreementSigned Then
                        Using objWebComm As New VeltaDor.CWebComm
                            gbDowJonesAgreementSigned = objWebComm.DowJonesAgreementSigned(goGlobals.CustNum, goGlobals.DalrizaId, False, gdDJCutoffDate)
                        End Using
                    End If
                End If
                ' Set whether or not the dialog was shown, so later loads do not prompt again.
                goGlobals.AskedForDJAgreement = True

                If Not gbDowJonesAgreementSigned Then
                    ' Truncation needs a cutoff date after the year 2000 and a symbol listed in
                    ' gcolDJIndexes.
                    If gdDJCutoffDate.Year > 2000 Then
                        If gcolDJIndexes.Contains(tSymbol.sSymbol) Then
                            ' Searching for one minute before midnight after the cutoff day gives
                            ' the number of bars dated on or before that day. Example: bars Jun
                            ' 29, Jun 30 and Jul 1 with a Jun 30 cutoff give insertion point 2, so
                            ' two bars are kept. A result of 0 leaves an empty array.
                            nIndex = Array.BinarySearch(atBars, gdDJCutoffDate.Date.AddDays(1).AddMinutes(-1))
                            If nIndex < 0 Then nIndex = Not nIndex
                            If nIndex >= 0 Then
                                nNumBars = nIndex
                                ReDim Preserve atBars(nNumBars - 1)

                            End If
                        End If
                    End If
                End If
            End If
        End If

        atCachedBars = Nothing
        atSavedBars = Nothing
        atTempBars = Nothing

        Return nNumBars > 0
    End Function

    ''' <summary>
    ''' Called by the agreement dialog's OnReCheck event. It asks the web service for the current
    ''' status, stores it in the shared flag read by LoadHistory, and tells the user the result in a
    ''' message box.
    ''' </summary>
    Private Sub OnReCheckDJIndexesAgreement()
        Using objWebComm As New VeltaDor.CWebComm
            gbDowJonesAgreementSigned = objWebComm.DowJonesAgreementSigned(goGlobals.CustNum, goGlobals.DalrizaId, False, gdDJCutoffDate)
        End Using
        If gbDowJonesAgreementSigned Then
            MessageBox.Show("The CME/Dow Jones Agreement has been succesfully signed. Thank you!", "CME/Dow Jones Agreement Signed")
        Else
            MessageBox.Show("The CME/Dow Jones Agreement has not been signed yet.", "CME/Dow Jones Agreement Not Signed")
        End If
    End Sub

    ''' <summary>
    ''' Combines only database bars: the updates database first, then main database bars dated
    ''' before the first saved bar. Cached quote files are not used. The adjustments run only when
    ''' bApplyCachedData is set, and no final trim to nMaxNumBars is done.
    ''' </summary>
    Public Function LoadSavedHistory(ByVal tSymbol As TypeSymbol, ByVal dEndDate As Date, ByVal nMaxNumBars As Integer, ByVal bApplyCachedData As Boolean, ByRef atBars() As TypeBar, ByRef nNumBars As Integer) As Boolean
        Dim atSavedBars(), atTempBars() As TypeBar
        Dim nNumSavedBars, nNumCachedBars, nIndex As Integer
        Dim sCacheFileName As String

        ' load data from our add-on
        Try
            goDBUpdates.LoadHistory(tSymbol, dEndDate.Date, nMaxNumBars, atSavedBars, nNumSavedBars)
            If nNumSavedBars > 0 Then Array.Sort(atSavedBars)
        Catch exErr As Exception
            sCacheFileName = goDBUpdates.GetHistoryFileName(tSymbol)
            goDBCD.HandleDecodingException("ICyleZa.LoadData", exErr, tSymbol.sCountry, tSymbol.nType, sCacheFileName, enuFileType.enuHistory)
        End Try

        ' The main database is asked for the remaining count. Example: a maximum of 100 with 30
        ' saved bars requests 70.
        goDBCD.LoadHistory(tSymbol, dEndDate.Date, nMaxNumBars - nNumSavedBars, atTempBars, nNumCachedBars)
        If nNumCachedBars = 0 And nNumSavedBars = 0 Then
            Return False
        End If

        If nNumSavedBars > 0 And nNumCachedBars > 0 Then
            nNumCachedBars = Array.BinarySearch(atTempBars, atSavedBars(0))
            If nNumCachedBars < 0 Then nNumCachedBars = Not nNumCachedBars
        End If
        nNumBars = nNumCachedBars + nNumSavedBars
        ReDim atBars(nNumBars - 1)
        For nIndex = 0 To nNumCachedBars - 1
            atBars(nIndex) = atTempBars(nIndex)
        Next
        For nIndex = 0 To nNumSavedBars - 1
            atBars(nNumCachedBars + nIndex) = atSavedBars(nIndex)
        Next

        ' now adjust for splits and dividends
        If bApplyCachedData Then
            If goGlobals.OmniDataSplitAdjustment OrElse tSymbol.nType = enuSymbolType.SYMT_CURRENCY Then
                ' adjust the bars
                ApplySplits(tSymbol, atBars, nNumBars)
            End If
            ' Unlike LoadHistory, dividends apply here when either the dividend or the
            ' distribution setting is on, whatever the symbol type.
            If goGlobals.OmniDataDividendsAdjustment OrElse goGlobals.OmniDataDistributionsAdjustment Then
                ' adjust for dividends
                ApplyDividends(tSymbol, atBars, nNumBars)
            End If
            ApplyCorrections(tSymbol, False, Nothing, atBars, nNumBars)
        End If

        atSavedBars = Nothing
        atTempBars = Nothing

        Return nNumBars > 0
    End Function

    ''' <summary>
    ''' Like LoadSavedHistory, but both databases are read without an end date, and the result is
    ''' capped at nMaxNumBars, taking the newest bars.
    ''' </summary>
    Public Function LoadSavedHistoryEx(ByVal tSymbol As TypeSymbol, ByVal nMaxNumBars As Integer, ByVal bApplyCachedData As Boolean, ByRef atBars() As TypeBar, ByRef nNumBars As Integer) As Boolean
        Dim atSavedBars(), atCachedBars() As TypeBar
        Dim nNumSavedBars, nNumCachedBars As Integer
        Dim nIndex, nStartSavedIndex, nStartCachedIndex As Integer
        Dim sCacheFileName As String

        ' load data from our add-on
        Try
            goDBUpdates.LoadHistory(tSymbol, atSavedBars, nNumSavedBars)
            If nNumSavedBars > 0 Then Array.Sort(atSavedBars)
        Catch exErr As Exception
            sCacheFileName = goDBUpdates.GetHistoryFileName(tSymbol)
            goDBCD.HandleDecodingException("ICyleZa.LoadData", exErr, tSymbol.sCountry, tSymbol.nType, sCacheFileName, enuFileType.enuHistory)
        End Try

        ' Enough saved bars alone: keep the newest nMaxNumBars of them and skip the main database.
        ' Example: 150 saved bars with a maximum of 100 gives start index 50 and 100 bars.
        If nNumSavedBars >= nMaxNumBars Then
            nStartSavedIndex = nNumSavedBars - nMaxNumBars
            nNumSavedBars = nNumSavedBars - nStartSavedIndex
        Else
            goDBCD.LoadHistory(tSymbol, atCachedBars, nNumCachedBars)
            If nNumCachedBars = 0 And nNumSavedBars = 0 Then
                Return False
            End If
        End If

        ' Main database bars are first cut to those before the first saved bar, then only the
        ' newest that fit beside the saved bars are kept. Example: maximum 100, 30 saved bars and
        ' 200 earlier main bars give start 130 and keep 70. A negative start keeps them all.
        If nNumSavedBars > 0 And nNumCachedBars > 0 Then
            nNumCachedBars = Array.BinarySearch(atCachedBars, atSavedBars(0))
            If nNumCachedBars < 0 Then nNumCachedBars = Not nNumCachedBars
            nStartCachedIndex = nNumCachedBars - (nMaxNumBars - nNumSavedBars)
            If nStartCachedIndex < 0 Then
                nStartCachedIndex = 0
            Else
                nNumCachedBars = nNumCachedBars - nStartCachedIndex
            End If
        ElseIf nNumCachedBars > nMaxNumBars Then
            nStartCachedIndex = nNumCachedBars - nMaxNumBars
            nNumCachedBars = nNumCachedBars - nStartCachedIndex
        End If
        nNumBars = nNumCachedBars + nNumSavedBars
        ReDim atBars(nNumBars - 1)
        For nIndex = 0 To nNumCachedBars - 1
            atBars(nIndex) = atCachedBars(nStartCachedIndex + nIndex)
        Next
        For nIndex = 0 To nNumSavedBars - 1
            atBars(nNumCachedBars + nIndex) = atSavedBars(nStartSavedIndex + nIndex)
        Next

        ' now adjust for splits and dividends
        If bApplyCachedData Then
            If goGlobals.OmniDataSplitAdjustment OrElse tSymbol.nType = enuSymbolType.SYMT_CURRENCY Then
                ' adjust the bars
                ApplySplits(tSymbol, atBars, nNumBars)
            End If
            If goGlobals.OmniDataDividendsAdjustment OrElse goGlobals.OmniDataDistributionsAdjustment Then
                ' adjust for dividends
                ApplyDividends(tSymbol, atBars, nNumBars)
            End If
            ApplyCorrections(tSymbol, False, Nothing, atBars, nNumBars)
        End If

        atCachedBars = Nothing
        atSavedBars = Nothing

        Return nNumBars > 0
    End Function

    ''' <summary>
    ''' Returns one bar per cached quote file that holds the symbol, dated with the file's date and
    ''' stopping at the first such file after dEndDate. The type's cache is loaded first if missing.
    ''' Only the newest nMaxNumBars are kept.
    ''' </summary>
    Public Function LoadCachedHistory(ByVal tSymbol As TypeSymbol, ByVal dEndDate As Date, ByVal nMaxNumBars As Integer, ByRef atBars() As TypeBar, ByRef nNumBars As Integer) As Boolean
        Dim tSymbolQuote As CSymbolQuote
        Dim nIndex As Integer
        Dim oCacheData As CCachedData
        Dim nFileType As enuSymbolType

        '' make sure our add-on loaded first

        nFileType = SymbolTypeToFileType(tSymbol.nType)
        If Not moListCachedTypes.Contains(nFileType) Then LoadAllDataFiles("US", nFileType)
        oCacheData = moListCachedTypes.Item(nFileType)
        If oCacheData Is Nothing Then
            ReDim atBars(-1)
            nNumBars = 0
            Return False
        End If

        ' Sized for one bar per file. The array may stay longer than nNumBars, so callers must use
        ' the count rather than the array length.
        ReDim atBars(oCacheData.QuoteFiles.Count - 1)
        nNumBars = 0
        For nIndex = 0 To oCacheData.QuoteFiles.Count - 1
            tSymbolQuote = DirectCast(oCacheData.QuoteFiles.GetByIndex(nIndex), CCachedFile).Data.Item(tSymbol.sSymbol)
            If Not tSymbolQuote Is Nothing Then
                ' The date is written before the end-date check; on exit the count is not
                ' increased, so that slot is not counted.
                atBars(nNumBars).dDate = oCacheData.QuoteFiles.GetKey(nIndex)
                If atBars(nNumBars).dDate > dEndDate Then Exit For
                atBars(nNumBars).tQuote = tSymbolQuote.tQuote
                nNumBars = nNumBars + 1
            End If
        Next

        If nNumBars > nMaxNumBars Then
            Array.Copy(atBars, nNumBars - nMaxNumBars, atBars, 0, nMaxNumBars)
            nNumBars = nMaxNumBars
            ReDim Preserve atBars(nNumBars - 1)
        End If

        Return nNumBars > 0
    End Function

    ''' <summary>
    ''' Applies every cached split for the symbol, from every split file, to the parallel price
    ''' arrays through AdjustForSplit. Does nothing with zero records or when the type has no cache.
    ''' </summary>
    Public Sub ApplySplits(ByVal tSymbol As TypeSymbol, ByVal nNumRec As Integer, ByRef adDate() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single)
        Dim nIndex, nIndex2 As Integer
        Dim tSymbolSplit As CSymbolSplit
        Dim nFileType As enuSymbolType
        Dim oCacheData As CCachedData
        Dim dFileDate As Date

        nFileType = SymbolTypeToFileType(tSymbol.nType)

        If nNumRec = 0 Then Exit Sub

        ' apply cached data between Database and today

        oCacheData = moListCachedTypes.Item(nFileType)
        If oCacheData Is Nothing Then Exit Sub

        ' apply splits
        For nIndex = 0 To oCacheData.SplitFiles.Count - 1
            tSymbolSplit = DirectCast(oCacheData.SplitFiles.GetByIndex(nIndex), CCachedFile).Data.Item(tSymbol.sSymbol)
            dFileDate = oCacheData.SplitFiles.GetKey(nIndex)
            If Not tSymbolSplit Is Nothing Then
                For nIndex2 = 0 To tSymbolSplit.nNumSplits - 1
                    AdjustForSplit(adDate, afOpen, afHigh, afLow, afClose, afVolume, nNumRec, tSymbolSplit.atSplits(nIndex2).dDate, tSymbolSplit.atSplits(nIndex2).fRatio, False, False)
                Next
            End If
        Next

    End Sub

    ''' <summary>
    ''' Bar-array form of the split pass. The array is passed by value, but AdjustForSplit changes
    ''' its elements in place, so the caller sees the adjusted bars.
    ''' </summary>
    Public Sub ApplySplits(ByVal tSymbol As TypeSymbol, ByVal atBars() As TypeBar, ByVal nNumBars As Integer)
        Dim nIndex, nIndex2 As Integer
        Dim tSymbolSplit As CSymbolSplit
        Dim nFileType As enuSymbolType
        Dim oCacheData As CCachedData
        Dim dFileDate As Date

        nFileType = SymbolTypeToFileType(tSymbol.nType)

        If nNumBars = 0 Then Exit Sub

        ' apply cached data between Database and today

        oCacheData = moListCachedTypes.Item(nFileType)
        If oCacheData Is Nothing Then Exit Sub

        ' apply splits
        For nIndex = 0 To oCacheData.SplitFiles.Count - 1
            tSymbolSplit = DirectCast(oCacheData.SplitFiles.GetByIndex(nIndex), CCachedFile).Data.Item(tSymbol.sSymbol)
            dFileDate = oCacheData.SplitFiles.GetKey(nIndex)
            If Not tSymbolSplit Is Nothing Then
                For nIndex2 = 0 To tSymbolSplit.nNumSplits - 1
                    AdjustForSplit(atBars, 0, nNumBars, tSymbolSplit.atSplits(nIndex2).dDate, tSymbolSplit.atSplits(nIndex2).fRatio, False, False, tSymbol.nType)
                Next
            End If
        Next

    End Sub

    ''' <summary>
    ''' Applies each cached dividend record as a split-style adjustment. Each dividend's ratio is
    ''' first multiplied by the ratios of all of the symbol's splits dated after it, taken from
    ''' every split file.
    ''' </summary>
    Public Sub ApplyDividends(ByVal tSymbol As TypeSymbol, ByVal atBars() As TypeBar, ByVal nNumBars As Integer)
        Dim nIndex, nIndex2 As Integer
        Dim tSymbolSplit As CSymbolSplit
        Dim nFileType As enuSymbolType
        Dim oCacheData As CCachedData
        Dim colEntries As SortedList

        Dim nIndex3, nIndex4 As Integer
        Dim tSymbolSplit2 As CSymbolSplit
        Dim fRatio As Single

        nFileType = SymbolTypeToFileType(tSymbol.nType)

        If nNumBars = 0 Then Exit Sub

        ' apply cached data between Database and today

        oCacheData = moListCachedTypes.Item(nFileType)
        If oCacheData Is Nothing Then Exit Sub

        ' apply dividends
        For nIndex = 0 To oCacheData.DividendFiles.Count - 1
            tSymbolSplit = DirectCast(oCacheData.DividendFiles.GetByIndex(nIndex), CCachedFile).Data.Item(tSymbol.sSymbol)
            If Not tSymbolSplit Is Nothing Then
                For nIndex2 = 0 To tSymbolSplit.nNumSplits - 1
                    fRatio = tSymbolSplit.atSplits(nIndex2).fRatio

                    ' we have to adjust the distributions to future splits
                    For nIndex3 = 0 To oCacheData.SplitFiles.Count - 1
                        colEntries = DirectCast(oCacheData.SplitFiles.GetByIndex(nIndex3), CCachedFile).Data
                        If colEntries.ContainsKey(tSymbol.sSymbol) Then
                            tSymbolSplit2 = DirectCast(colEntries.Item(tSymbol.sSymbol), CSymbolSplit)
                            For nIndex4 = 0 To tSymbolSplit2.nNumSplits - 1
                                ' Example: a dividend ratio r dated Mar 1 and a split ratio of 2
                                ' dated Apr 1 give r * 2; a split dated before the dividend leaves
                                ' the ratio unchanged.
                                If tSymbolSplit.atSplits(nIndex2).dDate < tSymbolSplit2.atSplits(nIndex4).dDate Then fRatio = fRatio * tSymbolSplit2.atSplits(nIndex4).fRatio
                            Next
                        End If
                    Next nIndex3

                    AdjustForSplit(atBars, 0, nNumBars, tSymbolSplit.atSplits(nIndex2).dDate, fRatio, True, False, tSymbol.nType)
                Next
            End If
        Next

    End Sub

    ''' <summary>
    ''' Replays corrections from the regular or cache correction files onto a date-sorted bar array.
    ''' The array and count are ByRef because bars can be inserted or removed. Bars are located by
    ''' BinarySearch against the correction date, so atBars must be sorted by date.
    ''' </summary>
    Public Sub ApplyCorrections(ByVal tSymbol As TypeSymbol, ByVal bCacheCorr As Boolean, ByVal dMinDate As Date, ByRef atBars() As TypeBar, ByRef nNumBars As Integer)
        Dim i As Integer
        Dim j, nBarIndex As Integer
        Dim tSymbolCorr As CSymbolCorrection
        Dim nFileType As enuSymbolType
        Dim oCacheData As CCachedData
        Dim colCorrections As SortedList

        nFileType = SymbolTypeToFileType(tSymbol.nType)

        oCacheData = moListCachedTypes.Item(nFileType)
        If oCacheData Is Nothing Then Exit Sub

        If bCacheCorr Then
            colCorrections = oCacheData.CacheCorrectionFiles
        Else
            colCorrections = oCacheData.CorrectionFiles
        End If

        For i = 0 To colCorrections.Count - 1
            tSymbolCorr = DirectCast(colCorrections.GetByIndex(i), CCachedFile).Data.Item(tSymbol.sSymbol)
            If Not tSymbolCorr Is Nothing Then
                For j = 0 To tSymbolCorr.nNumCorrections - 1
                    nBarIndex = Array.BinarySearch(atBars, tSymbolCorr.atCorrections(j).tBar.dDate)
                    ' A correction whose quote is empty for the symbol's price type deletes the
                    ' matching bar: later bars shift down and the array shrinks by one. Setting
                    ' the index to -1 skips the overwrite below.
                    If tSymbolCorr.atCorrections(j).tBar.tQuote.IsEmpty(SymbolTypeToPriceType(tSymbol.nType)) Then
                        ' that bar doesn't exists any longer, remove it
                        If nBarIndex >= 0 Then
                            Array.Copy(atBars, nBarIndex + 1, atBars, nBarIndex, nNumBars - nBarIndex - 1)
                            nNumBars = nNumBars - 1
                            nBarIndex = -1
                            ReDim Preserve atBars(nNumBars - 1)
                        End If
                    Else
                        ' A missing bar is inserted at its sorted position. Example: bars Jan 2
                        ' and Jan 4 with a Jan 3 correction give insertion point 1, so the result
                        ' is Jan 2, Jan 3, Jan 4.
                        If nBarIndex < 0 Then
                            nBarIndex = Not nBarIndex

                            ' Inserting before the first bar is allowed only when the correction
                            ' is dated at or after dMinDate. Callers passing Nothing get
                            ' Date.MinValue, which always allows it.
                            If nBarIndex <= 0 Then
                                If tSymbolCorr.atCorrections(j).tBar.dDate >= dMinDate Then
                                    nBarIndex = 0
                                Else
                                    nBarIndex = -1
                                End If
                            End If
                            If nBarIndex >= 0 Then
                                ReDim Preserve atBars(nNumBars)
                                Array.Copy(atBars, nBarIndex, atBars, nBarIndex + 1, nNumBars - nBarIndex)
                                nNumBars = nNumBars + 1
                            End If
                        End If
                    End If
                    ' The bar at the index takes the correction bar, and so does each following
                    ' bar on the same calendar day.
                    If nBarIndex >= 0 Then
                        atBars(nBarIndex) = tSymbolCorr.atCorrections(j).tBar
                        nBarIndex = nBarIndex + 1

                        While nBarIndex < nNumBars AndAlso atBars(nBarIndex).dDate.Date = tSymbolCorr.atCorrections(j).tBar.dDate
                            atBars(nBarIndex) = tSymbolCorr.atCorrections(j).tBar
                            nBarIndex = nBarIndex + 1
                        End While
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Parallel-array form: converts the arrays to bars, applies corrections, then converts back.
    ''' The arrays are ByRef because the bar count can change.
    ''' </summary>
    Public Sub ApplyCorrections(ByVal tSymbol As TypeSymbol, ByVal bCacheCorr As Boolean, ByVal dMinDate As Date, ByRef nNumBars As Integer, ByRef adDate() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single)
        Dim atBars() As TypeBar

        ConvertArraysToBars(adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt, nNumBars, atBars)
        ApplyCorrections(tSymbol, bCacheCorr, dMinDate, atBars, nNumBars)
        ConvertBarsToArrays(atBars, nNumBars, adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt)
    End Sub

    ''' <summary>
    ''' An empty or Nothing symbol returns False. When the main database knows the symbol, its info
    ''' is extended with cached quote data and True is returned even if the cache holds nothing.
    ''' Otherwise each of goDBCD.SymbolTypes is tried in order and the first type with cached quotes
    ''' wins, which leaves tInfo.tSymbol.nType set to that type.
    ''' </summary>
    Public Function GetSymbolInfo(ByVal sCountry As String, ByVal sSymbol As String, ByRef tInfo As TypeHistoryInfo) As Boolean
        Dim bRetVal As Boolean

        If sSymbol Is Nothing OrElse sSymbol.Length = 0 Then Return False

        If Not goDBCD.GetSymbolInfo(sCountry, sSymbol, tInfo) Then
            tInfo.tSymbol.sSymbol = sSymbol
            tInfo.tSymbol.sCountry = sCountry
            For nIndex As Integer = 0 To goDBCD.SymbolTypes.Length - 1
                tInfo.tSymbol.nType = goDBCD.SymbolTypes(nIndex)
                If GetCachedInfo(tInfo) Then
                    bRetVal = True
                    Exit For
                End If
            Next
            If Not bRetVal Then Return False
            Return True
        End If

        Call GetCachedInfo(tInfo)
        Return True
    End Function

    ''' <summary>
    ''' Same lookup as GetSymbolInfo, but the main database is asked through GetSymbolInfoDirect.
    ''' </summary>
    Public Function GetSymbolInfoDirect(ByVal sCountry As String, ByVal sSymbol As String, ByRef tInfo As TypeHistoryInfo) As Boolean
        Dim bRetVal As Boolean

        If sSymbol Is Nothing OrElse sSymbol.Length = 0 Then Return False

        If Not goDBCD.GetSymbolInfoDirect(sCountry, sSymbol, tInfo) Then
            tInfo.tSymbol.sSymbol = sSymbol
            tInfo.tSymbol.sCountry = sCountry
            For nIndex As Integer = 0 To goDBCD.SymbolTypes.Length - 1
                tInfo.tSymbol.nType = goDBCD.SymbolTypes(nIndex)
                If GetCachedInfo(tInfo) Then
                    bRetVal = True
                    Exit For
                End If
            Next
            If Not bRetVal Then Return False
            Return True
        End If

        Call GetCachedInfo(tInfo)
        Return True
    End Function

    ''' <summary>
    ''' Scans cached quote files oldest to newest for the symbol. Each hit updates the last bar and
    ''' end date, and fPrevClose takes the close from the previous hit. The start date is filled
    ''' only when it is at or before Jan 1, 1900. Example: hits on Jan 2, Jan 3 and Jan 4 with
    ''' closes 10, 11, 12 give last close 12, previous close 11 and end date Jan 4.
    ''' </summary>
    Public Function GetCachedInfo(ByRef tInfo As TypeHistoryInfo) As Boolean
        Dim nIndex As Integer
        Dim tSymbolQuote As CSymbolQuote
        Dim oCacheData As CCachedData
        Dim nFileType As enuSymbolType
        Dim fPrevClose As Single
        Dim bRet As Boolean

        '' make sure our add-on loaded first

        nFileType = SymbolTypeToFileType(tInfo.tSymbol.nType)
        If Not moListCachedTypes.Contains(nFileType) Then LoadAllDataFiles("US", nFileType)
        oCacheData = moListCachedTypes.Item(nFileType)

        bRet = False

        ' Single.MinValue marks that no earlier hit exists, so a single hit leaves
        ' tInfo.fPrevClose as it was.
        fPrevClose = Single.MinValue
        For nIndex = 0 To oCacheData.QuoteFiles.Count - 1
            tSymbolQuote = DirectCast(oCacheData.QuoteFiles.GetByIndex(nIndex), CCachedFile).Data.Item(tInfo.tSymbol.sSymbol)
            If Not tSymbolQuote Is Nothing Then
                If tInfo.dStartDate <= #1/1/1900# Then tInfo.dStartDate = oCacheData.QuoteFiles.GetKey(nIndex)
                tInfo.tLastBar = tSymbolQuote.tQuote
                If fPrevClose <> Single.MinValue Then tInfo.fPrevClose = fPrevClose
                fPrevClose = tInfo.tLastBar.fClose
                tInfo.dEndDate = oCacheData.QuoteFiles.GetKey(nIndex)
                bRet = True
            End If
        Next

        Return bRet
    End Function

    ''' <summary>
    ''' Removes cached files whose date is not among the listed files. Keys are collected first and
    ''' removed afterwards, because removing inside the index loop would shift the remaining
    ''' indexes.
    ''' </summary>
    Public Sub CleanupNotFoundFiles(ByVal oListFiles As SortedList, ByVal atFileInfo() As TypeFileInfo, ByVal nNumFiles As Integer)
        Dim nIndex1, nIndex2 As Integer
        Dim dFileDate As Date
        Dim bFound As Boolean

        Dim atRemove(oListFiles.Count - 1) As Object
        Dim nNumRemove As Integer

        For nIndex1 = 0 To oListFiles.Count - 1
            dFileDate = oListFiles.GetKey(nIndex1)

            bFound = False
            For nIndex2 = 0 To nNumFiles - 1
                If atFileInfo(nIndex2).dFileDate = dFileDate Then
                    bFound = True
                    Exit For
                End If
            Next nIndex2

            If Not bFound Then
                atRemove(nNumRemove) = dFileDate
                nNumRemove = nNumRemove + 1
            End If
        Next

        For nIndex1 = 0 To nNumRemove - 1
            oListFiles.Remove(atRemove(nIndex1))
        Next

    End Sub

    ''' <summary>
    ''' Applies every split record in a split file to one correction file. VB's Or does not
    ''' short-circuit, so every record is applied even after one returns True. Returns True if any
    ''' correction changed, and False when either list is Nothing.
    ''' </summary>
    Public Function ApplySplitsToCorrectionsData(ByVal colSplits As SortedList, ByVal dSplitsDate As Date, ByVal bDividends As Boolean, ByVal colCorrData As SortedList, ByVal dCorrDate As Date) As Boolean
        Dim tSplit As CSymbolSplit
        Dim bRet As Boolean

        If colCorrData Is Nothing OrElse colSplits Is Nothing Then Return False

        For Each tSplit In colSplits.Values
            bRet = bRet Or ApplySplitToCorrectionsData(tSplit, dSplitsDate, bDividends, colCorrData, dCorrDate)
        Next

        Return bRet
    End Function

    ''' <summary>
    ''' Scales each non-empty correction bar of the split's symbol by each split ratio, but only
    ''' when the split file's date is later than the correction file's date. File dates are compared
    ''' here, not the dates inside each record.
    ''' </summary>
    Public Function ApplySplitToCorrectionsData(ByVal oSplit As CSymbolSplit, ByVal dSplitsDate As Date, ByVal bDividends As Boolean, ByVal colCorrData As SortedList, ByVal dCorrDate As Date) As Boolean
        Dim tCorr As CSymbolCorrection
        Dim i, nIndex As Integer
        Dim bRet As Boolean

        tCorr = colCorrData.Item(oSplit.tSymbol.sSymbol)
        If tCorr Is Nothing OrElse tCorr.nNumCorrections = 0 Then Return False

        ' we have to adjust the corrections to apply to future splits and distributions
        For i = 0 To oSplit.nNumSplits - 1
            For nIndex = 0 To tCorr.nNumCorrections - 1
                ' don't adjust correction bars with no data (they are sometimes used as windows)
                If Not tCorr.atCorrections(nIndex).tBar.tQuote.IsEmpty(SymbolTypeToPriceType(oSplit.tSymbol.nType)) AndAlso dSplitsDate > dCorrDate Then
                    AdjustForSplit(tCorr.atCorrections(nIndex).tBar.tQuote, oSplit.atSplits(i).fRatio, bDividends, False)
                    bRet = True
                End If
            Next nIndex
        Next i

        Return bRet
    End Function

    ''' <summary>
    ''' Applies every split (or dividend) file to every correction file, so the work grows with the
    ''' product of the two file counts.
    ''' </summary>
    Private Function ApplySplitsFilesToCorrectionsFiles(ByVal colSplitFiles As SortedList, ByVal colCorrFiles As SortedList, ByVal bDividends As Boolean) As Boolean
        Dim oSplitFile, oCorrFile As CCachedFile
        Dim bRet As Boolean

        For Each oSplitFile In colSplitFiles.Values
            For Each oCorrFile In colCorrFiles.Values
                bRet = bRet Or ApplySplitsToCorrectionsData(oSplitFile.Data, oSplitFile.FileDate, bDividends, oCorrFile.Data, oCorrFile.FileDate)
            Next
        Next

        Return bRet
    End Function

    ''' <summary>
    ''' Merges two date-sorted bar arrays into one sorted array. On equal dates the bar from atBars1
    ''' is kept and the bar from atBars2 is dropped. Example: dates 1, 3 and 2, 3 give 1, 2, 3 with
    ''' the 3 from atBars1, and the array is trimmed from 4 slots to 3. Returns False when both
    ''' inputs are empty.
    ''' </summary>
    Public Function CombineBars(ByVal atBars1() As TypeBar, ByVal nNumBars1 As Integer, ByVal atBars2() As TypeBar, ByVal nNumBars2 As Integer, ByRef atBars() As TypeBar, ByRef nNumBars As Integer) As Boolean
        Dim nIndex1, nIndex2, nCompare As Integer

        nNumBars = 0
        ReDim atBars(nNumBars1 + nNumBars2 - 1)

        While nIndex1 < nNumBars1 And nIndex2 < nNumBars2
            nCompare = CompareDates(atBars1(nIndex1).dDate, atBars2(nIndex2).dDate)
            If nCompare = 0 Then
                atBars(nNumBars) = atBars1(nIndex1)
                nIndex1 = nIndex1 + 1
                nIndex2 = nIndex2 + 1
                nNumBars = nNumBars + 1
            ElseIf nCompare < 0 Then
                atBars(nNumBars) = atBars1(nIndex1)
                nIndex1 = nIndex1 + 1
                nNumBars = nNumBars + 1
            Else
                atBars(nNumBars) = atBars2(nIndex2)
                nIndex2 = nIndex2 + 1
                nNumBars = nNumBars + 1
            End If
        End While

        While nIndex1 < nNumBars1
            atBars(nNumBars) = atBars1(nIndex1)
            nIndex1 = nIndex1 + 1
            nNumBars = nNumBars + 1
        End While

        While nIndex2 < nNumBars2
            atBars(nNumBars) = atBars2(nIndex2)
            nIndex2 = nIndex2 + 1
            nNumBars = nNumBars + 1
        End While

        If nNumBars <> nNumBars1 + nNumBars2 Then ReDim Preserve atBars(nNumBars - 1)

        Return nNumBars > 0
    End Function

    ''' <summary>
    ''' Closes the symbols database objects and, when asked and present, the list manager and scan
    ''' control objects. AcquireDatabase reopens the same set.
    ''' </summary>
    Public Sub ReleaseDatabase(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bLists As Boolean, ByVal bOmniScansCtl As Boolean, ByVal bDatabases As Boolean)
        Dim oDB As CClientDatabase
        oDB = goDBCD.GetSymbolsDatabase(sCountry, nSymbolType)
        If oDB IsNot Nothing Then
            oDB.ReleaseObjects(bDatabases)
        End If
        If bLists AndAlso Not goSymbolListManager Is Nothing Then
            goSymbolListManager.ReleaseDatabaseObjects()
        End If
        If bOmniScansCtl AndAlso Not gctlOmniScans Is Nothing Then
            gctlOmniScans.ReleaseDatabase()
        End If
    End Sub

    Public Sub AcquireDatabase(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bLists As Boolean, ByVal bOmniScansCtl As Boolean, ByVal bDatabases As Boolean)
        Dim oDB As CClientDatabase
        oDB = goDBCD.GetSymbolsDatabase(sCountry, nSymbolType)
        If oDB IsNot Nothing Then
            oDB.OpenObjects(bDatabases)
        End If
        If bLists AndAlso Not goSymbolListManager Is Nothing Then
            goSymbolListManager.OpenDatabaseObjects()
        End If
        If bOmniScansCtl AndAlso Not gctlOmniScans Is Nothing Then
            gctlOmniScans.ReOpenDatabase()
        End If
    End Sub

    ''' <summary>
    ''' Releases the list and scan control objects, but not the databases, around the compaction.
    ''' Finally makes sure they are reacquired even if compaction throws.
    ''' </summary>
    Public Sub CompactSymbolsDatabase(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType)
        ReleaseDatabase(sCountry, nSymbolType, True, True, False)
        Try
            goDBCD.CompactDatabase(sCountry, nSymbolType)
        Finally
            AcquireDatabase(sCountry, nSymbolType, True, True, False)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the trade period manager's country when it is set and non-empty, otherwise US.
    ''' </summary>
    Friend Function GlobalCountry() As String
        If Not goTradePeriodMgr Is Nothing AndAlso Not goTradePeriodMgr.SymbolsDBCountry Is Nothing AndAlso goTradePeriodMgr.SymbolsDBCountry <> String.Empty Then
            Return goTradePeriodMgr.SymbolsDBCountry
        Else
            Return "US"
        End If
    End Function

    ''' <summary>
    ''' Value fixed at the last InitializeDataGlobals call; it does not change afterwards until the
    ''' next initialization.
    ''' </summary>
    Friend Function IsFullOmniScan() As Boolean
        Return mbIsFullOmniScan
    End Function

End Module
