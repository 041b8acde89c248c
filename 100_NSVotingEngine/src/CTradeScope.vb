' Manages a "trade scope" model kept in a Jet database: it records, per symbol, how far price
' later rose and fell from an anchor price, next to the input variable values of the same bar. It
' cuts those values into bins and keeps a lookup of outcome probabilities keyed by the combination
' of variable bins. Training runs in BuildScope, which goes DeleteData, CreateDataTable, then per
' symbol CollectData and CreateGrid, then CreateLookupTable, the global CreateGrid and
' CreateLookup. Initialize or InitializeIndicator loads measurements, settings, inputs, grid and
' lookup before Analyze, GetResults or the historical calls are used. In strategy mode every table
' name gets the msName & "_" prefix and settings live under msName instead of "Ini".
' mcolVariables, mnNumVariables, manBins, mafGrid and mcolGlobalLookup are shared by all these
' steps.
Imports System.IO
Imports VB = Microsoft.VisualBasic
Imports PelviLix
Imports PelviLix.modUtilityMain
Imports CallaRo
Imports CALMEVIA

Partial Public Class CTradeScope
    ''' <summary>
    ''' Column-name prefix for the Data and Lookup tables (Variable1..VariableN, numbered from 1).
    ''' It is also appended to msVBARootName to form msVBABaseName.
    ''' </summary>
    Private Const VARIABLE As String = "Variable"

    ''' <summary>
    ''' Base table names. In strategy mode each is prefixed with msName &amp; "_", so a scope named
    ''' "Gold" uses "Gold_Data" rather than "Data".
    ''' </summary>
    Friend Const LOOKUP_TABLE As String = "Lookup"
    Friend Const DATA_TABLE As String = "Data"
    Friend Const GRID_TABLE As String = "Grid"
    Friend Const MEASUREMENTS_TABLE As String = "Measurements"
    Friend Const SYSTEMPARAMS_TABLE As String = "SystemParams"

    ''' <summary>
    ''' 1-based collection of modAITypes.TypeInput, one item per input variable. Its Count becomes
    ''' mnNumVariables in CreateDataTable and CreateLookupTable.
    ''' </summary>
    Private mcolVariables As Collection
    ''' <summary>
    ''' Database file for all tables and ini data. It is set once in the constructor from the
    ''' strategy path, or from UserAppPath for a standalone scope.
    ''' </summary>
    Private msPath As String
    Private msName As String
    Private mdDateBuilt As Date  'Date when model was successfully built
    Private msDescription As String
    ''' <summary>
    ''' Number of bars in the forward window. CollectData passes it to the highest-high and
    ''' lowest-low indicators, and FormatAndSaveData reads those at nPriceRec + mnOutlook. The
    ''' default is 5.
    ''' </summary>
    Private mnOutlook As Integer
    ''' <summary>
    ''' Decides which bar price FormatAndSaveData measures from. It is forced to enuCurrentPrice
    ''' whenever settings are loaded in strategy mode.
    ''' </summary>
    Private mnAnchor As enuScopeAnchor
    ''' <summary>
    ''' Unit of the saved High/Low ranges: ATR multiples, percent of price, or raw points.
    ''' </summary>
    Private mnPriceUnit As enuPriceUnit
    Private mnATRPeriod As Integer
    ''' <summary>
    ''' Binning for the output row (index mnNumVariables of manBins and the grid). Each input
    ''' variable has its own tBinSettings.
    ''' </summary>
    Private mtBinSettings As modAITypes.TypeBinSettings
    Private mbEnabled As Boolean
    ''' <summary>
    ''' BuildScope checks this after each symbol; once true it stops the loop and drops the partly
    ''' built tables.
    ''' </summary>
    Private mbStopRun As Boolean
    Private mdtMeasurements As DataTable
    Private mdtSystemParams As DataTable
    ''' <summary>
    ''' Measurements and SystemParams linked on their Number column by ConnectTables in
    ''' LoadMeasurements.
    ''' </summary>
    Private mdsData As DataSet
    ''' <summary>
    ''' Global grid with one row per variable (0..mnNumVariables-1) plus the output row at
    ''' mnNumVariables, holding ascending bin boundaries. Its width is mnNumBoundaries columns after
    ''' CreateGrid trims it.
    ''' </summary>
    Private mafGrid(,) As Single
    ''' <summary>
    ''' Bin count for each grid row, of length mnNumVariables + 1, with the last element for the
    ''' output. The last element sets how many Probability columns the Lookup table has.
    ''' </summary>
    Private manBins() As Integer
    ''' <summary>
    ''' Widest row of boundaries over all variables. It sets the number of BoundN columns in the
    ''' Grid table and the trimmed width of the grid arrays.
    ''' </summary>
    Private mnNumBoundaries As Integer
    Private mnNumVariables As Integer
    ''' <summary>
    ''' Rebuilt from goVote by GetTimeframes, or replaced by the caller's list in AnalyzeHistorical.
    ''' </summary>
    Private mcolTimeframes As SortedList      'Collection of timeframes in Global variable
    Private mbStrategy As Boolean
    Private msStrategy As String
    Private msTemplate As String
    ''' <summary>
    ''' Keys are the variable bin indices joined with ";" in variable order, e.g. "1;0;4" for three
    ''' variables.
    ''' </summary>
    Private mcolGlobalLookup As SortedList   'Collection of TypeScopeLookup extracted from global lookup table
    Private mcolSymbolLookup As Dictionary(Of String, SortedList)   'Collection of SortedLists (from TypeScopeLookup.sKey to TypeScopeLookup) extracted from symbol lookup table
    'Company - Symbol. It may be sector-commodity or country-market
    Private mcolSymbolGrid As Dictionary(Of String, Single(,))       'Collection of symbol grids
    ''' <summary>
    ''' Root is the script-safe form of name &amp; "_" (strategy &amp; "_" &amp; name &amp; "_" in
    ''' strategy mode). Base is that root plus "Variable", and is passed to UploadData and the
    ''' script helpers.
    ''' </summary>
    Private msVBABaseName As String
    Private msVBARootName As String

    ''' <summary>
    ''' FormatAndSaveData uses the bar's Open for enuOpen and its Close for both other values.
    ''' </summary>
    Public Enum enuScopeAnchor
        enuPreviousClose
        enuOpen
        enuCurrentPrice
    End Enum

    ''' <summary>
    ''' One lookup row: the ";" key, the bin index of each variable, one probability per output bin,
    ''' and the number of samples behind them.
    ''' </summary>
    Public Structure TypeScopeLookup
        Dim sKey As String 'Key string in first column
        Dim anDiscreteData() As Integer
        Dim afProbability() As Single 'Column of values
        Dim nNumSamples As Integer 'Total number of samples

        ''' <summary>
        ''' Stores the anData array reference itself and sizes afProbability to nNumBins; LoadLookup
        ''' then replaces afProbability with its own filled array.
        ''' </summary>
        Public Sub New(anData() As Integer, nNumBins As Integer)
            anDiscreteData = anData
            ReDim afProbability(nNumBins - 1)
        End Sub
    End Structure

    '============================================================================================================================
    'PUBLIC FUNCTIONS
    '============================================================================================================================
    Public Sub New(sName As String, sPath As String, bStrategy As Boolean)
        ' In strategy mode sPath is the strategy's file and msStrategy its file name without
        ' extension. Otherwise sPath is ignored and the file is msName.otd under
        ' UserAppPath\TradeScope.
        msName = sName
        mbStrategy = bStrategy
        If (bStrategy = True) Then
            msPath = sPath
            msStrategy = System.IO.Path.GetFileNameWithoutExtension(msPath)
        Else
            msPath = UserAppPath & "\TradeScope\" & "\" & msName & ".otd"
        End If
        ' Only the per-symbol collections are created here. mcolGlobalLookup is created in
        ' LoadLookup and mcolTimeframes in GetTimeframes, so both stay Nothing until those run.
        mcolSymbolLookup = New Dictionary(Of String, SortedList)
        mcolSymbolGrid = New Dictionary(Of String, Single(,))
    End Sub

    Public Sub DeleteData() 'For run without caching
        ' Drops the Data, Grid and Lookup tables when present and leaves Measurements and
        ' SystemParams alone, so the input definitions survive a retrain or an aborted run.
        Dim sTable As String

        ' The same Jet 4.0 connection string (engine type 5, Share Deny None) is repeated in every
        ' method. Each method opens and closes its own connection on msPath.
        Dim oConn2 As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
        oConn2.Open()

        'Delete tables, if any
        sTable = IIf(mbStrategy, msName & "_", "") & DATA_TABLE
        ' The table prefix comes from the name, so changing Name between calls points these
        ' statements at different tables.
        If (oConn2.TableExists(sTable)) Then oConn2.ExecuteNonQuery("DROP TABLE [" & sTable & "]")

        sTable = IIf(mbStrategy, msName & "_", "") & GRID_TABLE
        If (oConn2.TableExists(sTable)) Then oConn2.ExecuteNonQuery("DROP TABLE [" & sTable & "]")

        sTable = IIf(mbStrategy, msName & "_", "") & LOOKUP_TABLE
        If (oConn2.TableExists(sTable)) Then oConn2.ExecuteNonQuery("DROP TABLE [" & sTable & "]")

        oConn2.Close()
        oConn2.Dispose()
        oConn2 = Nothing
    End Sub

    ''' <summary>
    ''' Copies a standalone scope's tables (unprefixed names) from sFromPath into sToPath under the
    ''' prefix sUniqueID &amp; "_". It writes this instance's in-memory settings, not values read
    ''' from sFromPath, into ini data keyed by sUniqueID. That matches how a strategy-mode scope
    ''' with msName = sUniqueID names its tables and ini section.
    ''' </summary>
    Public Sub ImportTrainedScope(ByVal sFromPath As String, ByVal sToPath As String, ByVal sUniqueID As String)
        Dim sTable As String
        Dim sNewTable As String
        'Target
        Dim oConnFrom As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sFromPath)
        Dim oConnTo As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sToPath)
        oConnFrom.Open()
        oConnTo.Open()

        'Save tables
        sTable = "Ini"
        sNewTable = sUniqueID
        ' A target table named sUniqueID is dropped only when the source holds an "Ini" table,
        ' before CIni writes the settings for that name.
        If (oConnFrom.TableExists(sTable)) Then
            If (oConnTo.TableExists(sNewTable)) Then oConnTo.ExecuteNonQuery("DROP TABLE [" & sNewTable & "]")
        End If
        Dim oIni As New CIni(sToPath, sUniqueID)
        oIni.SaveData("Settings", "Template", msTemplate)
        ' The key is spelled "Oulook" and LoadINISettings reads the same spelling, so the two must
        ' change together.
        oIni.SaveData("Settings", "Oulook", mnOutlook)
        oIni.SaveData("Settings", "Anchor", CInt(mnAnchor))
        oIni.SaveData("Settings", "PriceUnit", CInt(mnPriceUnit))
        oIni.SaveData("Settings", "ATRPeriod", mnATRPeriod)
        oIni.SaveData("Settings", "Description", msDescription)
        oIni.SaveData("Settings", "BinningMethod", CInt(mtBinSettings.nBinningMethod))
        oIni.SaveData("Settings", "NumBinsSamples", mtBinSettings.nNumBinsSamples)
        oIni.SaveData("Settings", "MinBin", mtBinSettings.fMinBin)
        oIni.SaveData("Settings", "MaxBin", mtBinSettings.fMaxBin)
        oIni.SaveData("Settings", "NumBinsSize", mtBinSettings.nNumBinsSize)
        oIni.SaveData("Settings", "CustomBoundaries", mtBinSettings.sCustomBoundaries)
        ' Only this import writes Last Run alongside the Settings keys. SaveINISettings leaves it
        ' to SaveResults.
        oIni.SaveData("Results", "Last Run", mdDateBuilt)
        oIni.Dispose()

        ' Each of the five tables is copied only if it exists in the source, and any target table
        ' of the new name is dropped first, so repeated imports replace earlier copies.
        sTable = MEASUREMENTS_TABLE
        sNewTable = sUniqueID & "_" & MEASUREMENTS_TABLE
        If (oConnFrom.TableExists(sTable)) Then
            If (oConnTo.TableExists(sNewTable)) Then oConnTo.ExecuteNonQuery("DROP TABLE [" & sNewTable & "]")
            oConnTo.CopyTable(sFromPath, sTable, sNewTable)
        End If

        sTable = SYSTEMPARAMS_TABLE
        sNewTable = sUniqueID & "_" & SYSTEMPARAMS_TABLE
        If (oConnFrom.TableExists(sTable)) Then
            If (oConnTo.TableExists(sNewTable)) Then oConnTo.ExecuteNonQuery("DROP TABLE [" & sNewTable & "]")
            oConnTo.CopyTable(sFromPath, sTable, sNewTable)
        End If

        sTable = DATA_TABLE
        sNewTable = sUniqueID & "_" & DATA_TABLE
        If (oConnFrom.TableExists(sTable)) Then
            If (oConnTo.TableExists(sNewTable)) Then oConnTo.ExecuteNonQuery("DROP TABLE [" & sNewTable & "]")
            oConnTo.CopyTable(sFromPath, sTable, sNewTable)
        End If

        sTable = GRID_TABLE
        sNewTable = sUniqueID & "_" & GRID_TABLE
        If (oConnFrom.TableExists(sTable)) Then
            If (oConnTo.TableExists(sNewTable)) Then oConnTo.ExecuteNonQuery("DROP TABLE [" & sNewTable & "]")
            oConnTo.CopyTable(sFromPath, sTable, sNewTable)
        End If

        sTable = LOOKUP_TABLE
        sNewTable = sUniqueID & "_" & LOOKUP_TABLE
        If (oConnFrom.TableExists(sTable)) Then
            If (oConnTo.TableExists(sNewTable)) Then oConnTo.ExecuteNonQuery("DROP TABLE [" & sNewTable & "]")
            oConnTo.CopyTable(sFromPath, sTable, sNewTable)
        End If

        ' A source table named sUniqueID, if present, is copied to the same sUniqueID_Lookup name.
        ' Because this runs last, it replaces the Lookup copy made just above.
        sTable = sUniqueID
        sNewTable = sUniqueID & "_" & LOOKUP_TABLE
        If (oConnFrom.TableExists(sTable)) Then
            If (oConnTo.TableExists(sNewTable)) Then oConnTo.ExecuteNonQuery("DROP TABLE [" & sNewTable & "]")
            oConnTo.CopyTable(sFromPath, sTable, sNewTable)
        End If

        oConnFrom.Close()
        oConnFrom.Dispose()
        oConnFrom = Nothing

        oConnTo.Close()
        oConnTo.Dispose()
        oConnTo = Nothing
    End Sub

    'Called when re-train the model
    Public Function BuildScope(ByVal atSymbols() As tSymbol, ByVal nNumSymbols As Integer, oDPMgr As IOTDPMgr) As Boolean
        ' Returns False only when the file is missing after the Data table was created. A stopped
        ' run or a failed Trained check still returns True, so callers must use Trained or
        ' DateBuilt to learn whether training succeeded.
        Dim nSymbol As Integer
        Dim oDP As COTDPBase
        Dim nStartRec As Integer
        Dim nNumRec As Integer
        Dim sMessage As String

        'Delete current data tables
        DeleteData()

        ' CreateDataTable issues a plain CREATE TABLE and sets mnNumVariables, so it must follow
        ' DeleteData and precede any per-symbol collection.
        CreateDataTable()
        GetTimeframes()
        If (Not File.Exists(msPath)) Then Return False

        Dim oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
        oConn.Open()

        ' Daily bars are fetched for each symbol. Its rows are appended to the shared Data table,
        ' then CreateGrid builds that symbol's own grid from its rows only.
        For nSymbol = 0 To nNumSymbols - 1
            With atSymbols(nSymbol)
                sMessage = TL("Collecting Samples (%1 of %2): %3.", nSymbol + 1, nNumSymbols, .sSymbol)
                oDP = oDPMgr.GetDPEx(.sSymbol, .sCountry, .sExchange, .nSymbolType, atSymbols(nSymbol), enuPeriodicity.Day, 1, True)

                ' Symbols with no records add neither rows nor a symbol grid.
                If (oDP.NumRec <> 0) Then
                    GetDataCollectionRecords(oDP, nStartRec, nNumRec)
                    'Collect data for symbol only
                    CollectData(oDP, nStartRec, nStartRec + nNumRec, mcolTimeframes, oConn)
                    CreateGrid(GetSymbol(oDP), oConn)
                End If
            End With

            ' The flag is read only between symbols, so a symbol already being collected is
            ' finished before the run stops.
            If (mbStopRun = True) Then
                Exit For
            End If
        Next

        If (mbStopRun = False) Then
            ' CreateLookupTable sizes its Probability columns from manBins(mnNumVariables), which
            ' the CreateGrid calls fill from mtBinSettings.
            CreateLookupTable()
            ' An empty symbol makes CreateGrid read every symbol's rows, set mafGrid and save the
            ' global grid, which the global lookup is then built from.
            CreateGrid("", oConn)
            'Collect global lookup table
            CreateLookup(oConn, "", mafGrid, mcolGlobalLookup)
        End If

        ' On a stop all three tables are dropped, so Trained(False) reports False afterwards.
        If (mbStopRun = True) Then
            'The scope training is terminated
            DeleteData()  'Note: when user terminates the run, delete all tables
        Else
            ' Trained(False) checks only the Data and Grid tables. On success the build time is
            ' stamped and written by SaveResults.
            If Trained(False) Then
                mdDateBuilt = Date.Now
                SaveResults()

            Else
                'Model run failed
            End If
        End If

        oConn.Close()
        oConn.Dispose()
        Return True
    End Function

    ''' <summary>
    ''' Answers from table existence alone, not contents. It needs the Data and Grid tables, plus
    ''' Lookup when bHistorical is set, and returns False when the file does not exist.
    ''' </summary>
    Public Function Trained(ByVal bHistorical As Boolean) As Boolean
        Dim sTable As String
        If (Not File.Exists(msPath)) Then Return False

        Dim oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
        oConn.Open()

        sTable = IIf(mbStrategy, msName & "_", "") & DATA_TABLE
        Trained = oConn.TableExists(sTable)

        sTable = IIf(mbStrategy, msName & "_", "") & GRID_TABLE
        Trained = Trained AndAlso oConn.TableExists(sTable)

        If (bHistorical) Then
            sTable = IIf(mbStrategy, msName & "_", "") & LOOKUP_TABLE
            Trained = Trained AndAlso oConn.TableExists(sTable)
        End If

        oConn.Close()
        oConn.Dispose()
        oConn = Nothing
    End Function

    ''' <summary>
    ''' Same setup as Initialize, except that it compiles the whole TradeScopeLibrary entry for
    ''' msName instead of regenerating input scripts. The root and base names must be set before
    ''' InitInputs and the scripts use them.
    ''' </summary>
    Public Sub InitializeIndicator()
        Dim sError As String

        If (mbStrategy) Then
            msVBARootName = CIDE.ScriptNameFix(msStrategy & "_" & msName & "_")
        Else
            msVBARootName = CIDE.ScriptNameFix(msName & "_")
        End If

        msVBABaseName = msVBARootName & VARIABLE
        LoadMeasurements()
        LoadSettings()

        'Initialize inputs
        InitInputs(mdtMeasurements, mdtSystemParams, modAITypes.enuAIType.TradeScope, False, mcolVariables)
        Call CIDE.GetInstance.Compile(enuVBACompileProject.TradeScopeLibrary, msName, False, False, False, False, Date.MinValue, sError)

        'Read Existing grid table into memory if it exists and the model is trained
        If (LoadGrid("") = False) Then
            ' If the grid cannot be loaded while the Data and Grid tables exist, the scope is
            ' disabled in memory only; the field is set directly, so nothing is written to the ini
            ' data.
            If (Trained(False)) Then mbEnabled = False
        End If

        ' LoadLookup indexes manBins(mnNumVariables), so it runs after the grid step.
        LoadLookup()
    End Sub

    ''' <summary>
    ''' With bCompile, the input scripts are rewritten and the names written are collected in
    ''' sFileSet. Any other script of this scope is then deleted and the rest compiled. Without it,
    ''' only settings, inputs, grid and lookup are reloaded.
    ''' </summary>
    Public Sub Initialize(ByVal bCompile As Boolean)
        ' Case-insensitive because DeleteScripts compares script file paths against it.
        Dim sFileSet As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        If (mbStrategy) Then
            msVBARootName = CIDE.ScriptNameFix(msStrategy & "_" & msName & "_")
        Else
            msVBARootName = CIDE.ScriptNameFix(msName & "_")
        End If

        msVBABaseName = msVBARootName & VARIABLE
        LoadMeasurements()
        LoadSettings()

        'Initialize inputs
        InitInputs(mdtMeasurements, mdtSystemParams, modAITypes.enuAIType.TradeScope, False, mcolVariables)

        If bCompile Then
            SaveInputScripts(mdtMeasurements, Nothing, Nothing, msVBARootName, msVBABaseName, VB.IIf(mbStrategy, msStrategy, msName), modAITypes.enuAIType.TradeScope, mbStrategy, False, sFileSet)
            'Delete any scripts that are no longer needed (e.g. input deleted)
            DeleteScripts(sFileSet)
            CompileInputScripts(VB.IIf(mbStrategy, msStrategy, msName), mbStrategy)
        End If

        'Read Existing grid table into memory if it exists and the model is trained
        If (LoadGrid("") = False) Then
            If (Trained(False)) Then mbEnabled = False
        End If

        LoadLookup()
    End Sub

    ''' <summary>
    ''' oResult is cleared first so a stale object cannot pass. The result counts as found only when
    ''' Analyze produced an object with at least one sample.
    ''' </summary>
    Public Function GetResults(ByVal oDP As COTDPBase, ByVal bSymbol As Boolean, ByVal nRec As Integer, ByRef oResult As CTradeScopeResult) As Boolean
        oResult = Nothing
        Analyze(oDP, bSymbol, nRec, oResult)
        GetResults = (Not (oResult Is Nothing)) AndAlso oResult.NumSamples > 0
    End Function

    ''' <summary>
    ''' Returns one result per bar of oDP, each computed by CalculateScope from the daily series.
    ''' Unlike Analyze it does not call GetTimeframes, so mcolTimeframes must already be set.
    ''' </summary>
    Public Function GetResultsHistorical(ByVal oDP As COTDPBase, ByVal bSymbol As Boolean, ByRef aoResult() As CTradeScopeResult) As Boolean
        Dim oDPD As CNSDPBase
        Dim afData(,) As Single
        Dim abMissing(,) As Boolean
        If (Not oDP.Period.TimeBased) Then Return False  'Supports only time based timeframes and charts
        'Only daily data is supported
        If (oDP.Periodicity = enuPeriodicity.Day And oDP.Compression = 1) Then
            oDPD = oDP
        Else
            oDPD = oDP.GetDP(enuDPConfirmation.Daily, enuPeriodicity.Day, 1)
        End If

        ' Fewer than two daily records, or a failed upload of variable values, ends the call with
        ' False and aoResult left as it was.
        If (oDPD.NumRec < 2) Then Return False
        If (Not UploadData(mcolVariables, msPath, oDPD, 0, oDPD.NumRec, msVBABaseName, afData, abMissing, modAITypes.enuAIType.TradeScope, False, mcolTimeframes) = True) Then Return False
        ' Sized by oDP's records, not oDPD's, because results are indexed by chart bar.
        ReDim aoResult(oDP.NumRec - 1)

        'Risky: Bar based charts may fail!
        Dim nRec As Integer
        For nRec = 0 To oDP.NumRec - 1
            ' False here, where Analyze passes True for the same argument.
            CalculateScope(oDP, oDPD, bSymbol, afData, nRec, False, aoResult(nRec))
        Next nRec
        Return True
    End Function

    'CAUTION: oDP must be time-based
    Public Function Analyze(ByVal oDP As COTDPBase, ByVal bSymbol As Boolean, ByVal nRec As Integer, ByRef oResult As CTradeScopeResult) As Integer
        ' Returns CalculateScope's value, or 0 when the daily series has fewer than two records or
        ' the variable values cannot be uploaded. It rebuilds mcolTimeframes from goVote first.
        Dim oDPD As CNSDPBase 'Daily data
        Dim afData(,) As Single
        Dim abMissing(,) As Boolean
        If (oDP.Periodicity = enuPeriodicity.Day And oDP.Compression = 1) Then
            oDPD = oDP
        Else
            oDPD = oDP.GetDP(enuDPConfirmation.Daily, enuPeriodicity.Day, 1)
        End If
        If (oDPD.NumRec < 2) Then Return 0

        GetTimeframes()

        'Get variable values
        If (Not UploadData(mcolVariables, msPath, oDPD, 0, oDPD.NumRec, msVBABaseName, afData, abMissing, modAITypes.enuAIType.TradeScope, False, mcolTimeframes) = True) Then Return 0

        'Calculate High probability ranges
        Dim nRet As Integer = CalculateScope(oDP, oDPD, bSymbol, afData, nRec, True, oResult)
        Return nRet
    End Function

    'Backtest the scope's predictive power
    Public Function AnalyzeHistorical(oDP As COTDPBase, bSymbol As Boolean, nLongSegmentTop As Integer, fLongCutoffTop As Single, _
                                                                 nLongSegmentBottom As Integer, fLongCutoffBottom As Single, nLongMinSamples As Integer, _
                                                                 nShortSegmentBottom As Integer, fShortCutoffBottom As Single, _
                                                                 nShortSegmentTop As Integer, fShortCutoffTop As Single, nShortMinSamples As Integer, _
                                                                 lStartRec As Integer, lEndRec As Integer, colTimeframes As SortedList, _
                                                                 ByRef oSignals As CVotingSignalsBase) As Boolean
        ' Backtests the scope. The long and short segment, cutoff and minimum-sample arguments go
        ' unchanged to CalculateScopeHistorical over lStartRec..lEndRec, which fills oSignals.
        Dim oDPD As CNSDPBase 'Daily data
        Dim afData(,) As Single
        Dim abMissing(,) As Boolean
        If (Not oDP.Period.TimeBased) Then Return False  'Supports only time based timeframes and charts

        If (oDP.Periodicity = enuPeriodicity.Day And oDP.Compression = 1) Then
            oDPD = oDP
        Else
            oDPD = oDP.GetDP(enuDPConfirmation.Daily, enuPeriodicity.Day, 1)
        End If
        If (oDPD.NumRec < 2) Then Return False

        ' The caller's list replaces the field and stays in place after the call, so later Analyze
        ' calls rebuild it while GetResultsHistorical keeps using it.
        mcolTimeframes = colTimeframes

        'Get variable values
        If (Not UploadData(mcolVariables, msPath, oDPD, 0, oDPD.NumRec, msVBABaseName, afData, abMissing, modAITypes.enuAIType.TradeScope, False, mcolTimeframes) = True) Then Return False
        Return CalculateScopeHistorical(oDP, oDPD, bSymbol, nLongSegmentTop, fLongCutoffTop, nLongSegmentBottom, fLongCutoffBottom, _
                                               nLongMinSamples, nShortSegmentBottom, fShortCutoffBottom, nShortSegmentTop, fShortCutoffTop, _
                                               nShortMinSamples, afData, lStartRec, lEndRec, oSignals)
    End Function

    '============================================================================================================================
    'PRIVATE FUNCTIONS
    '============================================================================================================================
    Private Sub GetTimeframes()
        Dim nIndex As Integer
        Dim nNumTimeframes As Integer

        ' With no goVote the previous mcolTimeframes is kept, which may still be Nothing.
        If (goVote Is Nothing) Then Return
        nNumTimeframes = goVote.NumPeriods
        ' Sorted with a CPeriod comparer, and each period is both key and value. SortedList.Add
        ' throws on a duplicate key, so goVote must not list one period twice.
        mcolTimeframes = New SortedList(New CPeriod, nNumTimeframes)

        For nIndex = 0 To nNumTimeframes - 1
            mcolTimeframes.Add(goVote.Period(nIndex), goVote.Period(nIndex))
        Next nIndex
    End Sub

    ''' <summary>
    ''' Picks the training window that ends at the backtest end date. A floating backtest uses
    ''' dBTEndDate and nLenBT bars; a fixed one uses the bar count between the fixed start and end
    ''' dates. For example, end record 500 with 250 bars gives start 250 and count 250, while end
    ''' record 100 gives start 0 and count 100.
    ''' </summary>
    Private Sub GetDataCollectionRecords(ByVal oDP As CNSDPBase, ByRef nStartRec As Integer, ByRef nNumRec As Integer)
        Dim tSettings As TypeAnalyzeSettings
        Dim dEndDate As Date
        Dim nNumBarsBackTest As Integer
        Dim nStartRecBackTest As Integer
        Dim nEndRecBackTest As Integer
        Dim nEndRec As Integer

        goWorld.GetAnalyzeSettings(Nothing, enuPeriodicity.MinMaxAuto, 0, tSettings)
        If (tSettings.bFloatingBacktest = True) Then
            dEndDate = tSettings.dBTEndDate
            nNumBarsBackTest = tSettings.nLenBT
        Else
            dEndDate = tSettings.dBTFixedEndDate
            ' Both lookups are clamped at 0 before subtracting.
            nStartRecBackTest = Math.Max(oDP.FindRecordByDate(tSettings.dBTFixedStartDate), 0)
            nEndRecBackTest = Math.Max(oDP.FindRecordByDate(tSettings.dBTFixedEndDate), 0)
            nNumBarsBackTest = nEndRecBackTest - nStartRecBackTest
        End If
        nEndRec = oDP.FindRecordByDate(dEndDate)
        If (nEndRec > nNumBarsBackTest) Then
            nStartRec = nEndRec - nNumBarsBackTest
            nNumRec = nNumBarsBackTest
        Else
            nStartRec = 0
            nNumRec = nEndRec
        End If

        ' Any count below 1 becomes 0, so CollectData gets an empty range instead of a negative
        ' one.
        If (nNumRec < 1) Then nNumRec = 0
    End Sub

    ''' <summary>
    ''' Writes only the Last Run value, to the same ini section that LoadSettings reads.
    ''' </summary>
    Private Sub SaveResults()
        Dim oIni As New CIni(msPath, IIf(mbStrategy, msName, "Ini"))

        oIni.SaveData("Results", "Last Run", mdDateBuilt)
        oIni.Dispose()
    End Sub

    ''' <summary>
    ''' Strategy scopes hand deletion to CStrategyManager. Otherwise every project script whose file
    ''' name begins with msName (case-insensitive, e.g. "Gold_Variable1" for msName "Gold") is
    ''' deleted unless its full path is in colExceptFiles.
    ''' </summary>
    Private Sub DeleteScripts(ByVal colExceptFiles As HashSet(Of String))
        If mbStrategy Then
            CStrategyManager.DeleteScriptsOfThisBlock(msStrategy, msVBARootName, colExceptFiles)
            Return
        End If

        Dim asScriptFiles() As String = CIDE.GetScriptFilesForProject(enuVBACompileProject.TradeScopeLibrary, msName)
        Dim nIndex As Integer
        Dim asPath() As String
        For nIndex = 0 To asScriptFiles.Length - 1
            asPath = Split(asScriptFiles(nIndex), "\")
            ' InStr returns 1 only when the trimmed name is a prefix of the file name; any other
            ' position, or 0, skips the file.
            If Not InStr(asPath(asPath.Length - 1).Trim, msName.Trim, CompareMethod.Text) = 1 Then Continue For
            If Not colExceptFiles Is Nothing Then
                If colExceptFiles.Contains(asScriptFiles(nIndex)) Then Continue For
            End If

            CIDE.DeleteScriptWithFullPath(asScriptFiles(nIndex))
        Next
    End Sub

    ''' <summary>
    ''' Rewrites the Measurements and SystemParams tables from the in-memory copies. CreateAllTables
    ''' with True drops and recreates both empty, CopyAdd prepares rows for Update, and the settings
    ''' go to the ini data last.
    ''' </summary>
    Private Sub SaveSettings()
        Dim sTable As String
        Dim sStatement As String
        Dim dtAll As DataTable
        'Target
        Dim oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
        oConn.Open()

        'Save tables
        CreateAllTables(oConn, True)
        oConn.Close()

        sTable = IIf(mbStrategy, msName & "_", "") & MEASUREMENTS_TABLE
        ' The ORDER BY matches the primary key of each table.
        sStatement = "SELECT * FROM [" & sTable & "] ORDER BY Number ASC"
        dtAll = CADOConnection.CopyAdd(mdtMeasurements)
        oConn.Update(dtAll, sStatement)
        dtAll.Dispose()
        dtAll = Nothing

        sTable = IIf(mbStrategy, msName & "_", "") & SYSTEMPARAMS_TABLE
        sStatement = "SELECT * FROM [" & sTable & "] ORDER BY Number ASC, Parameter ASC"
        dtAll = CADOConnection.CopyAdd(mdtSystemParams)
        oConn.Update(dtAll, sStatement)
        dtAll.Dispose()
        dtAll = Nothing

        oConn.Dispose()
        oConn = Nothing

        'Save settings
        Dim oIni As New CIni(msPath, IIf(mbStrategy, msName, "Ini"))
        SaveINISettings(oIni)
        oIni.Dispose()
    End Sub

    ''' <summary>
    ''' Writes the same keys LoadINISettings reads, except Enabled, written by the Enabled setter,
    ''' and Last Run, written by SaveResults. Anchor is saved even in strategy mode, where loading
    ''' ignores it.
    ''' </summary>
    Friend Sub SaveINISettings(oIni As CIni)
        oIni.SaveData("Settings", "Template", msTemplate)
        oIni.SaveData("Settings", "Oulook", mnOutlook)
        oIni.SaveData("Settings", "Anchor", CInt(mnAnchor))
        oIni.SaveData("Settings", "PriceUnit", CInt(mnPriceUnit))
        oIni.SaveData("Settings", "ATRPeriod", mnATRPeriod)
        oIni.SaveData("Settings", "Description", msDescription)
        oIni.SaveData("Settings", "BinningMethod", CInt(mtBinSettings.nBinningMethod))
        oIni.SaveData("Settings", "NumBinsSamples", mtBinSettings.nNumBinsSamples)
        oIni.SaveData("Settings", "MinBin", mtBinSettings.fMinBin)
        oIni.SaveData("Settings", "MaxBin", mtBinSettings.fMaxBin)
        oIni.SaveData("Settings", "NumBinsSize", mtBinSettings.nNumBinsSize)
        oIni.SaveData("Settings", "CustomBoundaries", mtBinSettings.sCustomBoundaries)
    End Sub

    Public Sub LoadSettings()
        Dim oIni As CIni = New CIni(msPath, IIf(mbStrategy, msName, "Ini"))
        LoadINISettings(oIni)
        oIni.Dispose()
    End Sub

    ''' <summary>
    ''' Missing keys fall back to defaults: template "None", outlook 5, ATR period 10, 5 bins, range
    ''' -2 to 2, and boundaries "20, 50, 80". In strategy mode the stored anchor is ignored and
    ''' enuCurrentPrice is used.
    ''' </summary>
    Public Sub LoadINISettings(ByVal oIni As CIni)
        msTemplate = oIni.LoadData("Settings", "Template", "None")
        mnOutlook = oIni.LoadData("Settings", "Oulook", 5)
        If (mbStrategy = True) Then
            'Anchor = Trigger price
            mnAnchor = enuScopeAnchor.enuCurrentPrice
        Else
            ' The Integer from the ini data is converted implicitly to the enum.
            mnAnchor = oIni.LoadData("Settings", "Anchor", 0)
        End If
        mnPriceUnit = CType(oIni.LoadData("Settings", "PriceUnit", 1), enuPriceUnit)
        mnATRPeriod = oIni.LoadData("Settings", "ATRPeriod", 10)
        msDescription = oIni.LoadData("Settings", "Description", String.Empty)
        mtBinSettings.nBinningMethod = CType(oIni.LoadData("Settings", "BinningMethod", 1), modAITypes.enuBinningMethod)
        mtBinSettings.nNumBinsSamples = oIni.LoadData("Settings", "NumBinsSamples", 5)
        mtBinSettings.fMinBin = oIni.LoadData("Settings", "MinBin", -2.0F)
        mtBinSettings.fMaxBin = oIni.LoadData("Settings", "MaxBin", 2.0F)
        mtBinSettings.nNumBinsSize = oIni.LoadData("Settings", "NumBinsSize", 5)
        mtBinSettings.sCustomBoundaries = oIni.LoadData("Settings", "CustomBoundaries", "20, 50, 80")
        ' Enabled defaults to False, so a scope stays off until the Enabled setter saves True.
        mbEnabled = oIni.LoadData("Settings", "Enabled", False)
        mdDateBuilt = oIni.LoadData("Results", "Last Run", Date.Now) 'Dont use end date of training samples
    End Sub

    ''' <summary>
    ''' Rebuilds mcolGlobalLookup from the Lookup table, one TypeScopeLookup per row. Returns True
    ''' only when the table exists and has at least one row, and False otherwise. Two rows with the
    ''' same variable bins would make SortedList.Add throw.
    ''' </summary>
    Private Function LoadLookup() As Boolean
        Dim oConn As CADOConnection
        Dim sStatement As String
        Dim sTable As String
        Dim nData As Integer
        Dim dtTamper As DataTable
        Dim nRecord As Integer
        Dim afValue() As Single
        Dim anData() As Integer
        Dim nValue As Integer
        Dim nNumValues As Integer
        Dim sCombined As String
        Dim atData As TypeScopeLookup

        oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)

        mcolGlobalLookup = New SortedList()
        ' The output bin count must already be in manBins, since it fixes how many Probability
        ' columns are read.
        nNumValues = manBins(mnNumVariables)

        sTable = IIf(mbStrategy, msName & "_", "") & LOOKUP_TABLE
        sStatement = "SELECT * FROM [" & sTable & "]"

        oConn.Open()
        If (oConn.TableExists(sTable)) Then
            dtTamper = oConn.GetDataTable(sStatement, sTable)
            If (Not dtTamper Is Nothing) Then
                For nRecord = 0 To dtTamper.Rows.Count - 1
                    ReDim afValue(nNumValues - 1)
                    ReDim anData(mnNumVariables - 1)
                    ' Builds the ";" key from the Variable columns in order, e.g. bins 1, 0 and 4
                    ' give "1;0;4"; the same form is used when CreateLookup keys the collection.
                    sCombined = ""
                    For nValue = 1 To nNumValues
                        afValue(nValue - 1) = CType(dtTamper.Rows(nRecord)("Probability" & CStr(nValue)), Single)
                    Next nValue
                    For nData = 1 To mnNumVariables
                        ' Variable columns are FLOAT in the schema but hold bin indices, so they
                        ' are converted back to Integer here.
                        anData(nData - 1) = CType(dtTamper.Rows(nRecord)(VARIABLE & CStr(nData)), Integer)
                        sCombined = sCombined & anData(nData - 1).ToString
                        If (nData < mnNumVariables) Then
                            sCombined = sCombined & ";"
                        End If
                    Next nData
                    atData = New TypeScopeLookup(anData, nNumValues)
                    atData.nNumSamples = CType(dtTamper.Rows(nRecord)("Samples"), Integer)
                    atData.afProbability = afValue
                    atData.sKey = sCombined
                    mcolGlobalLookup.Add(sCombined, atData)
                Next nRecord

                LoadLookup = dtTamper.Rows.Count > 0
                dtTamper.Dispose()
                dtTamper = Nothing
            End If
        End If

        oConn.Close()
        oConn.Dispose()
        oConn = Nothing
    End Function

    ''' <summary>
    ''' Disposes the previous tables and dataset, and ensures both input tables exist without
    ''' dropping anything (bDelete False). It then loads them in key order and links them on Number.
    ''' </summary>
    Private Sub LoadMeasurements()
        Dim sTable As String

        Dim oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
        oConn.Open()
        If (Not mdtMeasurements Is Nothing) Then mdtMeasurements.Dispose()
        If (Not mdtSystemParams Is Nothing) Then mdtSystemParams.Dispose()
        If (Not mdsData Is Nothing) Then mdsData.Dispose()

        CreateAllTables(oConn, False)

        sTable = IIf(mbStrategy, msName & "_", "") & MEASUREMENTS_TABLE
        mdtMeasurements = oConn.GetDataTable("SELECT * FROM [" & sTable & "] ORDER BY Number ASC", sTable)
        sTable = IIf(mbStrategy, msName & "_", "") & SYSTEMPARAMS_TABLE
        mdtSystemParams = oConn.GetDataTable("SELECT * FROM [" & sTable & "] ORDER BY Number ASC, Parameter ASC", sTable)

        mdsData = CADOConnection.ConnectTables("Parameters", mdtMeasurements, "Number", mdtSystemParams, "Number")
        oConn.Close()
        oConn.Dispose()
        oConn = Nothing
    End Sub

    ''' <summary>
    ''' For one symbol and range it uploads the variable values and computes the highest high and
    ''' lowest low over mnOutlook bars, then formats and saves the rows. Any failing step returns
    ''' quietly and adds no rows.
    ''' </summary>
    Private Sub CollectData(oDP As COTDPBase, nStartRec As Integer, nEndRec As Integer, colTimeFrames As SortedList, oConn As CADOConnection)
        Dim afData(,) As Single
        Dim abMissing(,) As Boolean
        Dim afLowestLow() As Single
        Dim afHighestHigh() As Single
        Dim oInd As GartaRa.CIndicatorLib

        oInd = New GartaRa.CIndicatorLib

        If (Not UploadData(mcolVariables, msPath, oDP, nStartRec, nEndRec - nStartRec, msVBABaseName, afData, abMissing, modAITypes.enuAIType.TradeScope, False, colTimeFrames) = True) Then Return
        If (Not oInd.indHighestHigh(nStartRec, nEndRec - nStartRec, oDP.ArrHigh(), mnOutlook, afHighestHigh) = True) Then Return
        If (Not oInd.indLowestLow(nStartRec, nEndRec - nStartRec, oDP.ArrLow(), mnOutlook, afLowestLow) = True) Then Return

        If (Not FormatAndSaveData(oDP, nStartRec, nEndRec - nStartRec, afData, afHighestHigh, afLowestLow, oConn) = True) Then

        End If
    End Sub

    ''' <summary>
    ''' Returns the index of the first boundary greater than the sample, or the last bin when none
    ''' is. For boundaries -1, 0 and 1 with 4 bins, 0.5 gives 2, 3 gives 3, and 0 itself gives 2, so
    ''' a value equal to a boundary falls in the upper bin. Sentinel values at or beyond Single's
    ''' limits give bin 0.
    ''' </summary>
    Private Function DiscretizeSample(ByVal fDataSample As Single, ByVal nVariableIndex As Integer, ByVal afGrid(,) As Single) As Integer
        Dim nBin As Integer
        Dim nOffset As Integer

        If (fDataSample <= Single.MinValue OrElse fDataSample >= Single.MaxValue) Then
            Return 0
        End If

        ' Checks at most manBins - 1 boundaries, so the loop may end with nOffset equal to manBins
        ' - 1, the top bin; NaN fails every comparison and also lands there.
        For nOffset = 0 To manBins(nVariableIndex) - 2
            If (fDataSample < afGrid(nVariableIndex, nOffset)) Then
                Exit For
            End If
        Next nOffset
        nBin = nOffset
        Return nBin
    End Function

    ''' <summary>
    ''' Sizes manBins and mnNumBoundaries as CreateGrid does but computes no boundary values, then
    ''' creates the Data, Grid and Lookup tables. The Grid and Lookup schemas depend on those two
    ''' values, so the loop must come first.
    ''' </summary>
    Friend Sub CreateTrainingTables(oConn As CADOConnection) 'Only the tables required by Training Engines
        Dim nVariable As Integer
        Dim bDiscrete As Boolean
        Dim typImp As modAITypes.TypeInput
        Dim asBoundaries() As String
        Dim nBinMethod As modAITypes.enuBinningMethod

        mnNumBoundaries = 0
        ReDim manBins(mnNumVariables)
        ' Index mnNumVariables is the output row and takes the scope's own bin settings; lower
        ' indices take each input's settings.
        For nVariable = 0 To mnNumVariables
            If (nVariable < mnNumVariables) Then
                typImp = mcolVariables.Item(nVariable + 1)
                ' SeriesRate and SignalState inputs are kept as fixed categories; every other type
                ' is binned.
                bDiscrete = (typImp.nType <> modAITypes.enuAIMeasurementType.SeriesRate AndAlso typImp.nType <> modAITypes.enuAIMeasurementType.SignalState)
                nBinMethod = CType(typImp.tBinSettings.nBinningMethod, modAITypes.enuBinningMethod)
            Else
                bDiscrete = True
                nBinMethod = CType(mtBinSettings.nBinningMethod, modAITypes.enuBinningMethod)
            End If
            If (bDiscrete = True) Then
                Select Case nBinMethod
                    Case modAITypes.enuBinningMethod.EqualSampleSize  'Equal Sample Size
                        If (nVariable = mnNumVariables) Then
                            manBins(mnNumVariables) = mtBinSettings.nNumBinsSamples
                        Else
                            manBins(nVariable) = typImp.tBinSettings.nNumBinsSamples
                        End If
                    Case modAITypes.enuBinningMethod.EqualBinSize 'Specified Bin Size
                        If (nVariable = mnNumVariables) Then
                            manBins(nVariable) = mtBinSettings.nNumBinsSize
                        Else
                            manBins(nVariable) = typImp.tBinSettings.nNumBinsSize
                        End If
                    Case modAITypes.enuBinningMethod.Custom 'Custom Boundaries
                        If (nVariable = mnNumVariables) Then
                            asBoundaries = mtBinSettings.sCustomBoundaries.Split(",".ToCharArray)
                        Else
                            asBoundaries = typImp.tBinSettings.sCustomBoundaries.Split(",".ToCharArray)
                        End If
                        ' Custom boundaries give one bin more than the listed values, e.g. "20,
                        ' 50, 80" gives 4 bins.
                        manBins(nVariable) = asBoundaries.Length + 1
                End Select
                mnNumBoundaries = Math.Max(mnNumBoundaries, manBins(nVariable) - 1)
            Else
                manBins(nVariable) = 2
                If (typImp.nType = modAITypes.enuAIMeasurementType.SignalState) Then
                    manBins(nVariable) = 3
                End If
                ' Category rows store one value per category (0, 1 and for SignalState 2) rather
                ' than boundaries, so their full count sets the width.
                mnNumBoundaries = Math.Max(mnNumBoundaries, manBins(nVariable))
            End If
        Next nVariable

        CreateDataTable()
        oConn.Open()
        CreateGridTable(oConn)
        oConn.Close()
        CreateLookupTable()
    End Sub

    ''' <summary>
    ''' With bDelete the Measurements and SystemParams tables are dropped and recreated empty.
    ''' Without it, only missing tables are created and existing rows are kept.
    ''' </summary>
    Friend Sub CreateAllTables(oConn As CADOConnection, bDelete As Boolean)
        Dim sTable As String

        sTable = IIf(mbStrategy, msName & "_", "") & MEASUREMENTS_TABLE
        If (bDelete) Then
            If (oConn.TableExists(sTable)) Then
                oConn.ExecuteNonQuery("DROP TABLE [" & sTable & "]")
            End If
        End If
        If (Not oConn.TableExists(sTable)) Then
            CreateMeasurementsTable(oConn)
        End If

        sTable = IIf(mbStrategy, msName & "_", "") & SYSTEMPARAMS_TABLE
        If (bDelete) Then
            If (oConn.TableExists(sTable)) Then
                oConn.ExecuteNonQuery("DROP TABLE [" & sTable & "]")
            End If
        End If
        If (Not oConn.TableExists(sTable)) Then
            CreateSystemParamsTable(oConn)
        End If
    End Sub

    ''' <summary>
    ''' Number is the primary key, one row per measurement.
    ''' </summary>
    Private Sub CreateMeasurementsTable(oConn As CADOConnection)
        Dim sStatement As String
        Dim sTable As String

        sTable = IIf(mbStrategy, msName & "_", "") & MEASUREMENTS_TABLE
        sStatement = "CREATE TABLE [" & sTable & "] " & _
                                "([Number]             INT NOT NULL, " & _
                                "[Measurement]         TEXT(255) NOT NULL, " & _
                                "[Symbol]              TEXT(255) NOT NULL, " & _
                                "[Timeframe]           INT NOT NULL, " & _
                                "[Dynamic]             BIT NOT NULL, " & _
                                "[Tolerance]           INT NOT NULL, " & _
                                "[Signal]              INT NOT NULL, " & _
                                "[Type]                INT NOT NULL, " & _
                                "[Method]              INT NOT NULL, " & _
                                "[BinsSamples]         INT NOT NULL, " & _
                                "[Min]                 SINGLE NOT NULL, " & _
                                "[Max]                 SINGLE NOT NULL, " & _
                                "[BinsSize]            INT NOT NULL, " & _
                                "[Custom]              TEXT(255) NOT NULL, " & _
                                "Primary Key ([Number]))"
        oConn.ExecuteNonQuery(sStatement)
    End Sub

    ''' <summary>
    ''' The key is Number plus Parameter, so one measurement can own several parameters.
    ''' </summary>
    Private Sub CreateSystemParamsTable(oConn As CADOConnection)
        Dim sStatement As String
        Dim sTable As String

        sTable = IIf(mbStrategy, msName & "_", "") & SYSTEMPARAMS_TABLE
        sStatement = "CREATE TABLE [" & sTable & "] " & _
                                "([Number]             INT NOT NULL, " & _
                                "[Parameter]           INT NOT NULL, " & _
                                "[ParameterName]       TEXT(255) NOT NULL, " & _
                                "[Value]               SINGLE NOT NULL, " & _
                                "Primary Key ([Number], [Parameter]))"
        oConn.ExecuteNonQuery(sStatement)
    End Sub

    ''' <summary>
    ''' Creates the Data table: Symbol, Date, High, Low, then Variable1..VariableN FLOAT columns.
    ''' The CREATE is unconditional, so the table must not already exist.
    ''' </summary>
    Private Sub CreateDataTable()
        Dim nIndex As Integer
        Dim sStatement As String
        Dim oConn As CADOConnection
        Dim sTable As String

        mnNumVariables = mcolVariables.Count

        oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
        sTable = IIf(mbStrategy, msName & "_", "") & DATA_TABLE
        sStatement = "CREATE TABLE [" & sTable
        sStatement = sStatement & "] " & _
                                "([Symbol]               TEXT(255) NOT NULL, " & _
                                "[Date]                  DATE NOT NULL, " & _
                                "[High]                  FLOAT NOT NULL, " & _
                                "[Low]                   FLOAT NOT NULL"
        For nIndex = 1 To mnNumVariables
            sStatement = sStatement & ", " & _
                                "[Variable" & CStr(nIndex) & "]   FLOAT NOT NULL"
        Next nIndex

        sStatement = sStatement & ")"

        oConn.Open()
        oConn.ExecuteNonQuery(sStatement)
        oConn.Close()
        oConn = Nothing
    End Sub

    ''' <summary>
    ''' Creates the Lookup table: Samples, then one Probability column per output bin, then one
    ''' Variable column per input. With 5 output bins and 3 variables that is 9 columns.
    ''' </summary>
    Private Sub CreateLookupTable()
        Dim nIndex As Integer
        Dim sStatement As String
        Dim oConn As CADOConnection
        Dim sTable As String

        mnNumVariables = mcolVariables.Count

        oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
        sTable = IIf(mbStrategy, msName & "_", "") & LOOKUP_TABLE
        sStatement = "CREATE TABLE [" & sTable
        sStatement = sStatement & "] " & _
                                 "([Samples] INT NOT NULL"
        For nIndex = 1 To manBins(mnNumVariables)
            sStatement = sStatement & ", " & _
                              "[Probability" & CStr(nIndex) & "]   FLOAT NOT NULL"
        Next nIndex
        For nIndex = 1 To mnNumVariables
            sStatement = sStatement & ", " & _
                         "[Variable" & CStr(nIndex) & "]   FLOAT NOT NULL"
        Next nIndex

        sStatement = sStatement & ")"

        oConn.Open()
        oConn.ExecuteNonQuery(sStatement)
        oConn.Close()
        oConn = Nothing
    End Sub

    ''' <summary>
    ''' Turns bars into Data rows. Row 0 holds the High range, row 1 the Low range, and row 2 onward
    ''' the variables. A bar with any missing or sentinel value is overwritten by the next bar,
    ''' because nRecord advances only on complete bars. Returns False and writes nothing when no bar
    ''' qualifies.
    ''' </summary>
    Private Function FormatAndSaveData(oDP As INSDP, nStartRec As Integer, nNumRec As Integer, ByVal afData(,) As Single, _
                                                    ByVal afHigh() As Single, ByVal afLow() As Single, ByVal oConn As CADOConnection) As Boolean
        Dim nNumVariables As Integer
        Dim typData As modAITypes.TypeInput
        Dim nVariable As Integer
        Dim nBar As Integer
        Dim nRecord As Integer
        Dim bHasMissing As Boolean
        Dim sSymbol As String
        Dim afNewData(,) As Single
        Dim asInfo(,) As String
        Dim fPrice As Single
        Dim fATR As Single
        Dim nPriceRec As Integer

        nNumVariables = mcolVariables.Count  'Does not include output in index 0

        'Format variables data: High/Low are already in percent information
        ReDim afNewData(nNumVariables + 1, nStartRec + nNumRec)  '+2 for High/Low
        ReDim asInfo(1, nStartRec + nNumRec)

        sSymbol = GetSymbol(oDP)

        ' Starts one bar in so an Open anchor can use the prior bar. It skips bars whose window
        ' would reach the range end: with start 0, 100 records and outlook 5, bars 1 to 93 are
        ' used.
        For nBar = nStartRec + 1 To nStartRec + nNumRec - 1
            If (nBar + mnOutlook + 1 >= nStartRec + nNumRec) Then Continue For
            'Calculate anchor price
            If (mnAnchor = enuScopeAnchor.enuOpen) Then
                fPrice = oDP.Open(nBar)
                nPriceRec = nBar - 1
            Else
                fPrice = oDP.Close(nBar)
                nPriceRec = nBar
            End If

            bHasMissing = Single.IsNaN(afHigh(nPriceRec + mnOutlook)) Or afHigh(nPriceRec + mnOutlook) <= Single.MinValue Or afHigh(nPriceRec + mnOutlook) >= Single.MaxValue
            bHasMissing = bHasMissing Or Single.IsNaN(afLow(nPriceRec + mnOutlook)) Or afLow(nPriceRec + mnOutlook) <= Single.MinValue Or afLow(nPriceRec + mnOutlook) >= Single.MaxValue

            'Calculate relative range
            Select Case mnPriceUnit
                ' ATR units divide by the ATR at nPriceRec; an ATR of zero or below marks the bar
                ' missing.
                Case enuPriceUnit.enuATR
                    fATR = oDP.ATREx(nPriceRec, mnATRPeriod)
                    If (fATR > 0) Then
                        afNewData(0, nRecord) = (afHigh(nPriceRec + mnOutlook) - fPrice) / fATR
                        afNewData(1, nRecord) = (afLow(nPriceRec + mnOutlook) - fPrice) / fATR
                    Else
                        bHasMissing = True
                    End If
                Case enuPriceUnit.enuPercent
                    ' Percent example: price 50, highest high 52 and lowest low 49 give 4 and -2.
                    If (fPrice > 0) Then
                        afNewData(0, nRecord) = (afHigh(nPriceRec + mnOutlook) - fPrice) / fPrice * 100
                        afNewData(1, nRecord) = (afLow(nPriceRec + mnOutlook) - fPrice) / fPrice * 100
                    End If
                Case enuPriceUnit.enuPoints
                    afNewData(0, nRecord) = (afHigh(nPriceRec + mnOutlook) - fPrice)
                    afNewData(1, nRecord) = (afLow(nPriceRec + mnOutlook) - fPrice)
            End Select

            For nVariable = 1 To nNumVariables
                typData = mcolVariables.Item(nVariable)
                ' With an Open anchor a SignalState input takes the previous bar's value, while
                ' the missing check below still tests this bar's value.
                If (typData.nType = modAITypes.enuAIMeasurementType.SignalState AndAlso mnAnchor = enuScopeAnchor.enuOpen) Then
                    afNewData(nVariable + 1, nRecord) = afData(nVariable, nBar - 1)
                Else
                    afNewData(nVariable + 1, nRecord) = afData(nVariable, nBar)
                End If

                If (afData(nVariable, nBar) <= Single.MinValue Or afData(nVariable, nBar) >= Single.MaxValue Or Single.IsNaN(afData(nVariable, nBar))) Then
                    bHasMissing = True
                End If
            Next nVariable

            asInfo(0, nRecord) = sSymbol
            asInfo(1, nRecord) = DateFormatToUS(oDP.Date(nBar))

            If (Not bHasMissing) Then
                nRecord = nRecord + 1
            End If
        Next nBar

        If (nRecord = 0) Then Return False

        ' Trims the arrays to the complete rows only, e.g. 80 good bars keep columns 0 to 79.
        ReDim Preserve afNewData(nNumVariables + 1, nRecord - 1)
        ReDim Preserve asInfo(1, nRecord - 1)

        SaveDataToTable(afNewData, asInfo, oConn)

        Return True
    End Function

    ''' <summary>
    ''' Sends one INSERT per row, in column order Symbol, Date, High, Low, Variable1..N. Row 0 of
    ''' afData goes to High and row 1 to Low. Text goes through SQLFixup and numbers through
    ''' NumericToUS.
    ''' </summary>
    Private Sub SaveDataToTable(ByVal afData(,) As Single, ByVal asInfo(,) As String, ByVal oConn As CADOConnection)
        Dim nIndex As Integer
        Dim sStatement As String
        Dim sValues As String
        Dim nRecord As Integer
        Dim nNumRecords As Integer
        Dim nNumVariables As Integer
        Dim sTable As String

        sTable = IIf(mbStrategy, msName & "_", "") & DATA_TABLE

        sStatement = "INSERT INTO [" & sTable & "]"
        nNumVariables = mcolVariables.Count
        ' UBound gives the last column index, so the loop below runs inclusively over every saved
        ' row.
        nNumRecords = UBound(afData, 2)
        sStatement = sStatement & " ([Symbol], [Date], [High], [Low]"
        For nIndex = 1 To nNumVariables
            sStatement = sStatement & ", [Variable" & CStr(nIndex) & "]"
        Next nIndex
        sStatement = sStatement & ") VALUES ('"

        For nRecord = 0 To nNumRecords
            sValues = sStatement & SQLFixup(asInfo(0, nRecord)) & "', '" & SQLFixup(asInfo(1, nRecord)) & "'"

            For nIndex = 0 To nNumVariables + 1
                sValues = sValues & ", " & NumericToUS(afData(nIndex, nRecord))
            Next nIndex
            sValues = sValues & ")"

            oConn.ExecuteNonQuery(sValues)
        Next nRecord
    End Sub

    ''' <summary>
    ''' Writes each entry of mcolGlobalLookup as one Lookup row, in key order since SortedList
    ''' values are sorted by key. Nothing is written when the Lookup table does not exist.
    ''' </summary>
    Private Sub SaveLookupToTable()
        Dim oConn As CADOConnection
        Dim sStatement As String
        Dim sValues As String
        Dim nData As Integer
        Dim nNumVariables As Integer
        Dim nValue As Integer
        Dim nNumValues As Integer
        Dim sTable As String

        sTable = IIf(mbStrategy, msName & "_", "") & LOOKUP_TABLE

        Dim typData As TypeScopeLookup
        oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
        oConn.Open()

        If (oConn.TableExists(sTable)) Then
            sStatement = "INSERT INTO [" & sTable & "]"
            nNumVariables = mcolVariables.Count
            sStatement = sStatement & " ([Samples]"
            nNumValues = manBins(mnNumVariables)
            For nValue = 1 To nNumValues
                sStatement = sStatement & ", [Probability" & CStr(nValue) & "]"
            Next nValue
            For nData = 1 To nNumVariables
                sStatement = sStatement & ", [Variable" & CStr(nData) & "]"
            Next nData
            sStatement = sStatement & ") VALUES ("

            For Each typData In mcolGlobalLookup.Values()
                sValues = sStatement & NumericToUS(typData.nNumSamples)
                For nValue = 1 To manBins(mnNumVariables)
                    sValues = sValues & ", " & NumericToUS(typData.afProbability(nValue - 1))
                Next nValue
                For nData = 0 To nNumVariables - 1
                    sValues = sValues & ", " & NumericToUS(typData.anDiscreteData(nData))
                Next nData
                sValues = sValues & ")"
                oConn.ExecuteNonQuery(sValues)
            Next typData
        End If

        oConn.Close()
        oConn.Dispose()
        oConn = Nothing
    End Sub

    ''' <summary>
    ''' Columns are ID, Symbol, Bins and Bound0..Bound(mnNumBoundaries-1). The table is created only
    ''' when absent, so its width is fixed by the first creation.
    ''' </summary>
    Private Sub CreateGridTable(oConn As CADOConnection)
        Dim nNumBoundaries As Integer
        Dim sStatement As String
        Dim sTable As String

        sTable = IIf(mbStrategy, msName & "_", "") & GRID_TABLE
        If (Not oConn.TableExists(sTable)) Then
            sStatement = "CREATE TABLE [" & sTable & "] (ID INT NOT NULL, Symbol TEXT(255) NOT NULL, Bins INT NOT NULL"
            For nNumBoundaries = 0 To mnNumBoundaries - 1
                sStatement = sStatement & ", Bound" & CStr(nNumBoundaries) & " FLOAT NOT NULL"
            Next nNumBoundaries
            sStatement = sStatement & ")"
            oConn.ExecuteNonQuery(sStatement)
        End If
    End Sub

    Private Sub DeleteGridTable(oConn As CADOConnection)
        Dim sTable As String

        sTable = IIf(mbStrategy, msName & "_", "") & GRID_TABLE
        If (oConn.TableExists(sTable)) Then
            oConn.ExecuteNonQuery("DROP TABLE [" & sTable & "]")
        End If
    End Sub

    ''' <summary>
    ''' Builds bin boundaries for every variable row and the output row from the Data table, over
    ''' one symbol's rows or, with an empty symbol, over all rows. It sets manBins and
    ''' mnNumBoundaries as shared state. A symbol grid is kept in mcolSymbolGrid only the first time
    ''' that symbol is seen; the global grid goes to mafGrid and is saved.
    ''' </summary>
    Private Sub CreateGrid(sSymbol As String, oConn As CADOConnection)
        Dim nVariable As Integer
        Dim nRecord As Integer
        Dim nBoundary As Integer
        Dim nNumRecords As Integer
        Dim nOffset As Integer
        Dim afTopHalfSorted() As Single
        Dim afBottomHalfSorted() As Single
        Dim nStepSize As Integer
        Dim typImp As modAITypes.TypeInput
        Dim bDiscrete As Boolean
        Dim asBoundaries() As String
        Dim afSortedData() As Single
        Dim nBinMethod As modAITypes.enuBinningMethod
        Dim afGrid(,) As Single

        mnNumBoundaries = 0
        ' At most 101 boundaries per row until the trim at the end.
        ReDim afGrid(mnNumVariables, 100)
        ReDim manBins(mnNumVariables)
        For nVariable = 0 To mnNumVariables
            If (nVariable < mnNumVariables) Then
                typImp = mcolVariables.Item(nVariable + 1)
                bDiscrete = (typImp.nType <> modAITypes.enuAIMeasurementType.SeriesRate AndAlso typImp.nType <> modAITypes.enuAIMeasurementType.SignalState)
                nBinMethod = CType(typImp.tBinSettings.nBinningMethod, modAITypes.enuBinningMethod)
            Else
                bDiscrete = True
                nBinMethod = CType(mtBinSettings.nBinningMethod, modAITypes.enuBinningMethod)
            End If
            If (bDiscrete = True) Then
                Select Case nBinMethod
                    Case modAITypes.enuBinningMethod.EqualSampleSize  'Equal Sample Size
                        If (nVariable = mnNumVariables) Then
                            manBins(mnNumVariables) = mtBinSettings.nNumBinsSamples
                            ' For the output, the lower boundaries come from sorted Low values and
                            ' the upper ones from sorted High values, both taken at equal sample
                            ' steps.
                            nNumRecords = GetSortedData(afBottomHalfSorted, sSymbol, "High")
                            If (nNumRecords > 0) Then
                                nNumRecords = GetSortedData(afTopHalfSorted, sSymbol, "Low")
                                If (nNumRecords > 0) Then
                                    nStepSize = Int(nNumRecords / manBins(nVariable))
                                    'Check if center bin boundary exists

                                    For nOffset = 0 To (manBins(nVariable) - 1) \ 2 - 1
                                        afGrid(nVariable, nOffset) = afTopHalfSorted(nStepSize * (nOffset + 1))
                                        afGrid(nVariable, manBins(nVariable) - nOffset - 2) = afBottomHalfSorted(nNumRecords - nStepSize * (nOffset + 1) - 1)
                                    Next nOffset

                                    ' An even bin count needs a middle boundary. With 4 bins it is
                                    ' the mean of its two neighbours; with 2 bins it is the mean
                                    ' of Low[step] and High[n - step - 1].
                                    If (Math.IEEERemainder(manBins(nVariable), 2) = 0) Then
                                        If (nOffset = 0) Then
                                            afGrid(nVariable, nOffset) = (afTopHalfSorted(nStepSize) + afBottomHalfSorted(nNumRecords - nStepSize - 1)) / 2
                                        Else
                                            afGrid(nVariable, nOffset) = (afGrid(nVariable, nOffset - 1) + afGrid(nVariable, nOffset + 1)) / 2
                                        End If
                                    End If
                                End If
                            End If
                        Else
                            manBins(nVariable) = typImp.tBinSettings.nNumBinsSamples
                            nNumRecords = GetSortedData(afSortedData, sSymbol, VARIABLE & CStr(nVariable + 1))
                            If (nNumRecords > 0) Then
                                ' Assigning the division to an Integer rounds it, and that value
                                ' is the first cumulative target.
                                nStepSize = nNumRecords / manBins(nVariable)
                                nBoundary = 0
                                nRecord = 0
                                ' Walks the sorted values and sets a boundary each time the count
                                ' reaches the target. For values 1 to 10 with 5 bins this gives 2,
                                ' 4, 6 and 8. Runs of equal values are skipped so a boundary never
                                ' splits ties, and nRecord counts loop passes only, so skipped
                                ' ties do not advance it.
                                For nOffset = 0 To nNumRecords - 1
                                    nRecord = nRecord + 1
                                    If (nRecord >= nStepSize) Then
                                        If (nBoundary < manBins(nVariable) - 1) Then
                                            afGrid(nVariable, nBoundary) = afSortedData(nOffset)
                                        End If
                                        While ((nOffset < nNumRecords - 1) AndAlso (afSortedData(nOffset + 1) = afSortedData(nOffset)))
                                            nOffset = nOffset + 1
                                        End While
                                        nBoundary = nBoundary + 1
                                        nStepSize = (nBoundary + 1) * CInt(nNumRecords / manBins(nVariable))
                                        If (nBoundary = manBins(nVariable)) Then Exit For
                                    End If
                                Next nOffset
                            End If
                        End If
                    Case modAITypes.enuBinningMethod.EqualBinSize 'Specified Bin Size
                        If (nVariable = mnNumVariables) Then
                            manBins(nVariable) = mtBinSettings.nNumBinsSize
                            ' Spreads manBins - 1 boundaries evenly from fMinBin to fMaxBin
                            ' inclusive. Range -2 to 2 with 5 bins gives -2, -0.667, 0.667 and 2;
                            ' 2 bins give a single boundary of 0.
                            For nOffset = 0 To manBins(nVariable) - 2
                                If (manBins(nVariable) = 2) Then
                                    afGrid(nVariable, nOffset) = 0
                                Else
                                    afGrid(nVariable, nOffset) = mtBinSettings.fMinBin + (mtBinSettings.fMaxBin - mtBinSettings.fMinBin) * nOffset / (manBins(nVariable) - 2)
                                End If
                            Next
                        Else
                            manBins(nVariable) = typImp.tBinSettings.nNumBinsSize
                            For nOffset = 0 To manBins(nVariable) - 2
                                If (manBins(nVariable) = 2) Then
                                    afGrid(nVariable, nOffset) = 0
                                Else
                                    afGrid(nVariable, nOffset) = typImp.tBinSettings.fMinBin + (typImp.tBinSettings.fMaxBin - typImp.tBinSettings.fMinBin) * nOffset / (manBins(nVariable) - 2)
                                End If
                            Next
                        End If
                    Case modAITypes.enuBinningMethod.Custom 'Custom Boundaries
                        If (nVariable = mnNumVariables) Then
                            asBoundaries = mtBinSettings.sCustomBoundaries.Split(",".ToCharArray)
                        Else
                            asBoundaries = typImp.tBinSettings.sCustomBoundaries.Split(",".ToCharArray)
                        End If
                        manBins(nVariable) = asBoundaries.Length + 1
                        ' Each comma-separated part is converted to Single in the listed order,
                        ' which must already be ascending for DiscretizeSample to work.
                        For nOffset = 0 To asBoundaries.Length - 1
                            afGrid(nVariable, nOffset) = CType(asBoundaries(nOffset), Single)
                        Next
                End Select
                mnNumBoundaries = Math.Max(mnNumBoundaries, manBins(nVariable) - 1)
            Else
                ' Category rows store the category values 0, 1 and for SignalState 2.
                manBins(nVariable) = 2
                afGrid(nVariable, 0) = 0
                afGrid(nVariable, 1) = 1
                If (typImp.nType = modAITypes.enuAIMeasurementType.SignalState) Then
                    manBins(nVariable) = 3
                    afGrid(nVariable, 2) = 2
                End If
                mnNumBoundaries = Math.Max(mnNumBoundaries, manBins(nVariable))
            End If
        Next nVariable
        ' Trims every row to the widest boundary count; row entries past manBins - 1 stay zero.
        ReDim Preserve afGrid(mnNumVariables, mnNumBoundaries - 1)

        If (sSymbol.Length = 0) Then
            'Save the global grid table
            mafGrid = afGrid
            SaveGrid(sSymbol, oConn)
        Else
            If (Not mcolSymbolGrid.ContainsKey(sSymbol)) Then
                'Add it to the grid collection
                mcolSymbolGrid.Add(sSymbol, afGrid)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns one Data column sorted ascending, for one symbol or for all rows when sSymbol is
    ''' empty or Nothing. The count returned is nIndex, which equals the row count after the loop
    ''' and 0 when no table comes back. sVariable is placed in the SQL unquoted, so it must be a
    ''' column name.
    ''' </summary>
    Private Function GetSortedData(ByRef afData() As Single, sSymbol As String, sVariable As String) As Integer
        Dim oConn As CADOConnection
        Dim sStatement As String
        Dim sTable As String
        Dim nIndex As Integer
        Dim dt As DataTable
        Dim nCount As Integer
        Dim bGlobal As Boolean

        oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
        bGlobal = (sSymbol Is Nothing OrElse sSymbol.Length = 0)
        oConn.Open()

        sTable = IIf(mbStrategy, msName & "_", "") & DATA_TABLE
        sStatement = "SELECT " & sVariable & " FROM [" & sTable & "]"
        'Global dP if sSymbol is empty string
        If (Not bGlobal) Then sStatement = sStatement & " WHERE Symbol = '" & SQLFixup(sSymbol) & "'"

        sStatement = sStatement & " ORDER BY " & sVariable & " ASC"
        dt = oConn.GetDataTable(sStatement, sTable)
        If (Not dt Is Nothing) Then
            nCount = dt.Rows.Count
            ReDim afData(nCount - 1)
            For nIndex = 0 To nCount - 1
                afData(nIndex) = CType(dt.Rows(nIndex).Item(sVariable), Single)
            Next nIndex
            dt.Dispose()
            dt = Nothing
        End If

        oConn.Close()
        oConn.Dispose()
        oConn = Nothing
        Return nIndex
    End Function

    Private Function GetSymbol(oDP As INSDP) As String
        Dim oSymbol As LandeBex

        ' CFD commodities are keyed by the symbol object's "Commodity" string, so their rows and
        ' grid share that key; other symbols use oDP.Symbol.
        If (oDP.SymbolType = enuSymbolType.CFDCommodities) Then
            oSymbol = CType(oDP, COTDPBase).GetSymbolObject
            GetSymbol = oSymbol.GetString("Commodity")
            oSymbol.Dispose()
        Else
            GetSymbol = oDP.Symbol
        End If
    End Function

    Public Property Path() As String
        Get
            Path = msPath
        End Get

        Set(ByVal nValue As String)
            ' Changing the path does not update msStrategy, which the constructor derived from the
            ' original path.
            msPath = nValue
        End Set
    End Property

    Public Property Name() As String
        Get
            Name = msName
        End Get

        Set(ByVal nValue As String)
            ' The name sets the table prefix, the ini section in strategy mode and the script
            ' names, so later calls go to different tables.
            msName = nValue
        End Set
    End Property

    Public Property Outlook() As Integer
        Get
            Outlook = mnOutlook
        End Get

        Set(ByVal nValue As Integer)
            mnOutlook = nValue
        End Set
    End Property

    Public Property Anchor() As enuScopeAnchor
        Get
            Anchor = mnAnchor
        End Get

        Set(nValue As enuScopeAnchor)
            mnAnchor = nValue
        End Set
    End Property

    Public Property PriceUnit() As enuPriceUnit
        Get
            PriceUnit = mnPriceUnit
        End Get

        Set(ByVal nValue As enuPriceUnit)
            mnPriceUnit = nValue
        End Set
    End Property

    Public Property ATRPeriod() As Integer
        Get
            ATRPeriod = mnATRPeriod
        End Get

        Set(ByVal nValue As Integer)
            mnATRPeriod = nValue
        End Set
    End Property

    Public Property Template() As String
        Get
            Template = msTemplate
        End Get

        Set(nValue As String)
            msTemplate = nValue
        End Set
    End Property

    Public Property Description() As String
        Get
            Description = msDescription
        End Get

        Set(ByVal nValue As String)
            msDescription = nValue
        End Set
    End Property

    Public Property BinSettings() As modAITypes.TypeBinSettings
        Get
            BinSettings = mtBinSettings
        End Get

        Set(nValue As modAITypes.TypeBinSettings)
            mtBinSettings = nValue
        End Set
    End Property

    Public Property StopRun() As Boolean
        Get
            StopRun = mbStopRun
        End Get

        Set(ByVal nValue As Boolean)
            ' BuildScope reads this flag between symbols. It is not cleared by the class, so a run
            ' after a stop also stops once its first symbol is done unless the caller resets the
            ' flag.
            mbStopRun = nValue
        End Set
    End Property

    'Date built is the time when model is successfully trained.
    Public Property DateBuilt() As Date
        Get
            DateBuilt = mdDateBuilt
        End Get

        Set(nValue As Date)
            mdDateBuilt = nValue
        End Set
    End Property

    Public Property Enabled() As Boolean
        Get
            Enabled = mbEnabled
        End Get

        Set(ByVal nValue As Boolean)
            Dim oIni As CIni

            ' Unlike the other setters, this writes the value at once to the ini data, where
            ' LoadINISettings reads it back.
            mbEnabled = nValue
            oIni = New CIni(msPath, IIf(mbStrategy, msName, "Ini"))
            oIni.SaveData("Settings", "Enabled", mbEnabled)
            oIni.Dispose()
        End Set
    End Property

    Public Property Variables() As Collection
        Get
            Variables = mcolVariables
        End Get

        Set(ByVal nValue As Collection)
            ' mnNumVariables is refreshed from the new collection only when CreateDataTable or
            ' CreateLookupTable next run.
            mcolVariables = nValue
        End Set
    End Property

End Class
