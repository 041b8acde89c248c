' Manages a library of chart pattern recognisers: it builds the library, loads per-pattern
' settings from a settings store, searches data series for patterns, grades the results by
' strength and keeps them in a results store. Initialize registers the instance globally, fills
' gcolPatterns and opens the classification databases. LoadSettings then reads the display
' options, rebuilds matPatternInfo from the library through LoadPatternInfo and queues a
' background load of classification strengths. AnalyzePatterns walks matPatternInfo and, for each
' enabled and licensed pattern, searches, discards old results, scores profit, grades strength and
' collects the results; it saves them together and GetFinalPatterns picks what to report.
' gcolPatterns, matPatternInfo and moResults are the shared state, and Initialize must run before
' LoadSettings, which must run before any analysis.
Imports CallaRo
Imports TorveRo
Imports SeldaTiaThree
Imports SeldaTia
Imports PelviLix
Imports dao
Imports PrilaVikStoreAPI
Imports System.IO
Imports System.Threading

''' <summary>
''' Exposed to COM under fixed class and interface GUIDs through ComClass; COM clients registered
''' against these values depend on them staying unchanged.
''' </summary>
<ComClass("E6210DDB-D655-4FA5-A61B-B2BBD32552B4", "A8C7673E-15D9-46A4-8B74-2461CA8A6FD4")>
Public Class CPatternManager

#Region "Private declarations"
    ''' <summary>
    ''' Relative to UserAppPath; OpenBasicDatabase opens it only if the file exists, and
    ''' ClassificationsDB looks here first for a pattern's classification rows.
    ''' </summary>
    Private Const DB_BASIC = "Database\Assistants.otd"
    ''' <summary>
    ''' Second classification database, also under UserAppPath; SetupAnalysis refuses to analyse
    ''' patterns with a LibraryID above zero or the CPRM3 flag while it is not open.
    ''' </summary>
    Private Const DB_PCRM = "Patterns.otd"
    ''' <summary>
    ''' Table that LoadClassificationsDoIt reads for each pattern's hits and average profit per
    ''' PatternKey.
    ''' </summary>
    Private Const PATTERNS_TABLE = "Classifications"
    Private Const INDEX_PK = "PrimaryKey"
    ''' <summary>
    ''' Default for the MaxBars setting when the settings store has no value; the loaded value in
    ''' mnMaxBars, not this constant, caps analysis and reporting.
    ''' </summary>
    Private Const MAXBARS = 250

    ''' <summary>
    ''' Each connection is Nothing when its file was missing at Initialize; AnalyzePatterns returns
    ''' early only when both are Nothing.
    ''' </summary>
    Private moBasicDB As CADOConnection
    Private moPRCMDB As CADOConnection
    ''' <summary>
    ''' Results store shared by every method here; code that sets its SymbolIndex or saves through
    ''' it wraps the call in SyncLock on this object.
    ''' </summary>
    Private moResults As CPatternResults

    ''' <summary>
    ''' Forwarded to moResults and to the stat calls; when True, DeletePatternResults leaves the
    ''' symbol stats in place.
    ''' </summary>
    Private mbMemoryDatabase As Boolean

    Private msSettingsPath As String = ""
    Private moDisplaySettings As INSDisplaySettings

    ''' <summary>
    ''' Settings for each library pattern, rebuilt by LoadPatternInfo in gcolPatterns key order, so
    ''' an index here names the same pattern as GetKey at that index; AddCustomPattern appends
    ''' entries and DeleteCustomPattern shifts them down until the next rebuild.
    ''' </summary>
    Private matPatternInfo() As CPatternSettings

    ''' <summary>
    ''' Cleared before the background classification load is queued and set when it finishes;
    ''' WaitLoadSettingsDeferred polls it.
    ''' </summary>
    Private mbClassificationsLoaded As Boolean

    Private mnAssistantVisibility As CPatternPlotManager.enuPatternVisibility = CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityMostRecent
    Private mnPatternVisibility As CPatternPlotManager.enuPatternVisibility = CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityMostRecent
    ''' <summary>
    ''' Counted by LoadPatternInfo and EditSettings; zero stops AnalyzePatterns unless the user
    ''' holds CPRM5, and makes GetAllPatterns return an empty array.
    ''' </summary>
    Private mnNumPatternsEnabled As Integer
    ''' <summary>
    ''' Number of trailing bars that GetFinalPatterns searches when pattern visibility is RightEdge;
    ''' EditSettings also reports a change to it as a pattern change.
    ''' </summary>
    Private mnRightEdge As Integer = 5
    Private mnPivotTerm As enuTerm = enuTerm.enuNone
    Private mbDisplayForming As Boolean
    Private mnAssistantTextColor As Int32
    Private mbFibonacciST As Boolean
    Private mbFibonacciMT As Boolean
    Private mbFibonacciLT As Boolean
    ''' <summary>
    ''' These minimum and maximum filter values are loaded, passed to and read back from the CPRM3
    ''' settings form, and saved only for CPRM4 users; nothing else in this class reads them.
    ''' </summary>
    Private mnMinPatterns As Integer
    Private mfMinPPT As Single
    Private mfMinHR As Single
    Private mfMinAPR As Single
    Private mfMaxADD As Single
    Private mbFilterAll As Boolean
    ''' <summary>
    ''' Time of the last settings change; SetupAnalysis analyses from bar 0 again when a symbol's
    ''' stored update time is not later than this.
    ''' </summary>
    Private mdSettingsDate As Date
    ''' <summary>
    ''' Loaded from MaxBars; caps how many bars SetupAnalysis searches, how far back AnalyzePatterns
    ''' keeps results and how many bars GetFinalPatterns reports, and is pushed to library patterns
    ''' as NumBarsToRun.
    ''' </summary>
    Private mnMaxBars As Integer
#End Region

#Region "IDisposable implementation"
    ''' <summary>
    ''' Releases both database connections, the results store and the display settings. The global
    ''' goPatternMgr is cleared only when it still refers to this instance, so disposing an older
    ''' manager leaves a newer registration in place.
    ''' </summary>
    Public Sub Dispose()
        If moBasicDB IsNot Nothing Then
            moBasicDB.Close()
            moBasicDB = Nothing
        End If

        If moPRCMDB IsNot Nothing Then
            moPRCMDB.Close()
            moPRCMDB = Nothing
        End If

        If moResults IsNot Nothing Then
            moResults.Dispose()
        End If

        If moDisplaySettings IsNot Nothing Then
            CType(moDisplaySettings, CNSDisplaySettings).Dispose()
            moDisplaySettings = Nothing
        End If

        If goPatternMgr Is Me Then
            goPatternMgr = Nothing
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Registers this instance globally, then builds the library. goSecurity must be initialised
    ''' before the library is filled, because the CPRM4 licence decides whether the TorveRo
    ''' patterns are added. A missing database file is not an error here, and the method always
    ''' returns True.
    ''' </summary>
    Public Function Initialize() As Boolean
        goPatternMgr = Me

        goSecurity.Initialize()

        ' A SortedList, so its values and GetKey indexes follow key order, not the order of the
        ' Add calls below; LoadPatternInfo relies on Values and GetKey walking that same order.
        ' Built-in keys are class names; custom keys are a class name, a semicolon and the custom
        ' name.
        gcolPatterns = New SortedList

        moResults = New CPatternResults()

        ' Results start in non-memory mode; the MemoryDatabase property can switch both this flag
        ' and moResults later.
        mbMemoryDatabase = False

        moResults.MemoryDatabase = mbMemoryDatabase

        'Populate pattern library collection
        gcolPatterns.Add("SeldaTia.CPatternCandle", New CPatternCandle())
        gcolPatterns.Add("SeldaTiaThree.CPatternCandle3", New CPatternCandle3())
        gcolPatterns.Add("SeldaTia.CPatternFibonacci", New CPatternFibonacci())
        gcolPatterns.Add("SeldaTiaThree.CPatternFibonacci3", New CPatternFibonacci3())
        gcolPatterns.Add("SeldaTia.CPatternGap", New CPatternGap())
        gcolPatterns.Add("SeldaTiaThree.CPatternGap3", New CPatternGap3())
        gcolPatterns.Add("SeldaTia.CPatternSaucer", New CPatternSaucer())
        gcolPatterns.Add("SeldaTiaThree.CPatternSaucer3", New CPatternSaucer3())
        gcolPatterns.Add("SeldaTia.CPatternVolume", New CPatternVolume())
        gcolPatterns.Add("SeldaTiaThree.CPatternVolume3", New CPatternVolume3())
        gcolPatterns.Add("SeldaTia.CPatternSupportResistance", New CPatternSupportResistance())
        gcolPatterns.Add("SeldaTiaThree.CPatternSupportResistance3", New CPatternSupportResistance3())
        gcolPatterns.Add("SeldaTia.CPatternConsolidations", New CPatternConsolidations())
        gcolPatterns.Add("SeldaTiaThree.CPatternConsolidations3", New CPatternConsolidations3())
        gcolPatterns.Add("SeldaTia.CPatternTrendlines", New CPatternTrendlines())
        gcolPatterns.Add("SeldaTiaThree.CPatternTrendlines3", New CPatternTrendlines3())
        If goSecurity.AuthorizedCPRM4 Then
            gcolPatterns.Add("TorveRo.CPatternHeadShoulders", New CPatternHeadShoulders())
            gcolPatterns.Add("TorveRo.CPatternTopBottom", New CPatternTopBottom())
            gcolPatterns.Add("TorveRo.CPatternCupHandle", New CPatternCupHandle())
            gcolPatterns.Add("TorveRo.CPatternChannels", New CPatternChannels())
            gcolPatterns.Add("TorveRo.CPatternScallops", New CPatternScallops())
        End If

        'Attempt to open PRCM database
        OpenBasicDatabase()
        OpenPCRMDatabase()

        Return True
    End Function
    ''' <summary>
    ''' Finds the settings entry through CPatternUtils.PatternIndex and sets its enabled flag in
    ''' place; the count of enabled patterns is not updated here, only by LoadPatternInfo and
    ''' EditSettings.
    ''' </summary>
    Public Function EnableCustomPattern(ByVal sPatternID As String, ByVal bEnable As Boolean) As Boolean
        Dim nPattern As Integer = CPatternUtils.PatternIndex(matPatternInfo, sPatternID)
        matPatternInfo(nPattern).bEnabled = bEnable
    End Function
    'Add a new custom pattern
    Public Function AddCustomPattern(ByVal sPatternClass As String, ByVal oPattern As CPatternBase) As Boolean
        ' Custom patterns are keyed by class text, a semicolon and the custom name, so the same
        ' class can be added several times under different names; an existing key returns False
        ' and changes nothing.
        If Not gcolPatterns.Contains(sPatternClass & ";" & oPattern.CustomName) Then
            gcolPatterns.Add(sPatternClass & ";" & oPattern.CustomName, oPattern)

            Dim nPatternInfo As CPatternSettings
            If matPatternInfo Is Nothing Then
                ReDim matPatternInfo(0)
            Else
                ' Grows the array by one: with 21 entries, ReDim Preserve to upper bound 21 gives
                ' 22 entries, and the new settings land at index 21.
                ReDim Preserve matPatternInfo(matPatternInfo.Length)
            End If

            nPatternInfo = New CPatternSettings
            nPatternInfo.bCustom = True
            nPatternInfo.bCPRM3 = True
            ' The plot template carries the given instance and its class text as ProgID;
            ' sub-patterns, strengths and thresholds stay as CPatternSettings creates them until
            ' LoadPatternInfo rebuilds the array.
            nPatternInfo.oPlotInfo = New CPlotTemplate(enuPlotType.enuPlotPattern)
            nPatternInfo.oPlotInfo.Plottable = oPattern
            nPatternInfo.oPlotInfo.ProgID = sPatternClass
            matPatternInfo(matPatternInfo.Length - 1) = nPatternInfo

            Return True
        Else
            Return False
        End If
    End Function
    'Determines if a custom pattern is already in the pattern library
    Public Function ContainsCustomPattern(ByVal sPatternClass As String, ByVal oPattern As CPatternBase) As Boolean
        Return gcolPatterns.Contains(sPatternClass & ";" & oPattern.CustomName)
    End Function
    Public Function DeleteCustomPattern(ByVal oPattern As CPatternBase) As Boolean
        ' The key is rebuilt from ToString, so it matches only when ToString yields the same class
        ' text that AddCustomPattern received as sPatternClass.
        If gcolPatterns.Contains(oPattern.ToString & ";" & oPattern.CustomName) Then
            gcolPatterns.Remove(oPattern.ToString & ";" & oPattern.CustomName)

            'Remove settings
            Dim nPattern As Integer = CPatternUtils.PatternIndex(matPatternInfo, oPattern.CustomName)
            ' The settings entry is found by custom name. Later entries shift down one and the
            ' array shrinks: with 23 entries and a match at 20, entries 21 and 22 move to 20 and
            ' 21 and the upper bound becomes 21. A match at the last index skips the loop, and no
            ' match leaves the settings untouched.
            If nPattern >= 0 Then
                Dim nIndex As Integer

                For nIndex = nPattern To matPatternInfo.Length - 2
                    matPatternInfo(nIndex) = matPatternInfo(nIndex + 1)
                Next

                ReDim Preserve matPatternInfo(matPatternInfo.Length - 2)
            End If

            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Renames the first library entry whose CustomName equals sOldName and whose key holds a
    ''' semicolon, by removing it and adding it back under the new key. It returns what
    ''' AddCustomPattern returns, or False when no custom entry matches. Returning right after
    ''' RemoveAt keeps the loop index from running over the shortened list.
    ''' </summary>
    Public Function EditCustomName(ByVal sOldName As String, ByVal sNewName As String) As Boolean
        Dim nPattern As Integer
        Dim oPattern As CPatternBase
        Dim sKey As String, sClass As String

        For nPattern = 0 To gcolPatterns.Count - 1
            If CType(gcolPatterns(gcolPatterns.GetKey(nPattern)), CPatternBase).CustomName = sOldName Then
                oPattern = gcolPatterns(gcolPatterns.GetKey(nPattern))
                sKey = gcolPatterns.GetKey(nPattern)

                If sKey.IndexOf(";") >= 0 Then
                    sClass = Left(sKey, sKey.IndexOf(";"))
                    gcolPatterns.RemoveAt(nPattern)
                    oPattern.CustomName = sNewName
                    Return AddCustomPattern(sClass, oPattern)
                End If
            End If
        Next
        Return False
    End Function
    Public Sub AnalyzePatterns(ByVal sProfileName As String, ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal oPatternInfo As CPatternInfo)
        'Validate pattern enabled and licensed
        If mnNumPatternsEnabled = 0 AndAlso Not goSecurity.AuthorizedCPRM5 Then
            Exit Sub
        End If
        ' At least one classification database must be open, because SetupAnalysis and the
        ' strength tables depend on them.
        If moBasicDB Is Nothing And moPRCMDB Is Nothing Then
            Exit Sub
        End If
        'Validate dp is valid and has data
        If oDP Is Nothing OrElse oDP.NumRec <= 0 Then
            Exit Sub
        End If

        Dim oPattern As CPatternBase
        Dim atResults1() As CPatternBase.TypePatternResult
        Dim atResults2() As CPatternBase.TypePatternResult
        Dim atFinalResults() As CPatternBase.TypePatternResult
        Dim nPattern As Integer
        Dim nStartRec As Integer
        Dim nFirstRecToReturn As Integer
        Dim bAnyNewPatterns As Boolean

        'Validates the correct symbol before each pattern search
        nFirstRecToReturn = 0
        ' First bar whose results are kept. With 1000 bars and mnMaxBars 250, 999 exceeds 250, so
        ' the cutoff is bar 749 and results formed earlier are discarded below.
        If (oDP.NumRec - 1) > mnMaxBars Then
            nFirstRecToReturn = oDP.NumRec - 1 - mnMaxBars
        End If
        ' The symbol index is set once for this data series before the loads, deletes and saves
        ' below, which address results through it.
        SyncLock moResults
            moResults.SymbolIndex = moResults.GetSymbolIndex(oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, oDP.Periodicity, oDP.Compression)
        End SyncLock

        'Determine start bars and analyze
        Dim sPatternName As String
        For nPattern = 0 To matPatternInfo.Length - 1
            goProcess.DoEvents(True)
            oPattern = matPatternInfo(nPattern).Pattern

            'Only analyze enabled patterns and patterns for which the user is licensed
            If matPatternInfo(nPattern).bEnabled AndAlso
                    ((oPattern.CPRM3 AndAlso goSecurity.AuthorizedCPRM3()) OrElse
                    (Not oPattern.CPRM3 AndAlso Not goSecurity.AuthorizedCPRM3() AndAlso goSecurity.AuthorizedSystem(oPattern.LibraryID))) Then
                ' Reached only for enabled patterns under the licence rule: CPRM3 patterns need
                ' CPRM3 authorisation, and other patterns run only when CPRM3 is not authorised
                ' and their LibraryID is, so one user never runs both families. Results of custom
                ' patterns are stored under the custom name, others under UniqueID.
                sPatternName = IIf(matPatternInfo(nPattern).bCustom, matPatternInfo(nPattern).Pattern.CustomName, oPattern.UniqueID)

                If matPatternInfo(nPattern).bCustom Then
                    oPattern.SystemRun = True
                End If

                ' Locking the pattern object keeps other code that locks the same instance out
                ' while its search and result handling run.
                SyncLock oPattern
                    ' SetupAnalysis returns the first bar to search in nStartRec; False means no
                    ' new bar needs searching or the needed database is closed.
                    If SetupAnalysis(oDP, oPattern, nStartRec) Then
                        'Analysis is needed
                        'Load prior results
                        atResults1 = Nothing
                        ' Prior results seed the search only for non-custom patterns that use
                        ' them. Stored results for this pattern are then deleted and the search
                        ' runs from nStartRec to the last bar, so each analysed pattern's stored
                        ' set is replaced.
                        If oPattern.UsesPriorResults AndAlso Not matPatternInfo(nPattern).bCustom Then
                            atResults1 = moResults.LoadResults(sPatternName, oDP)
                        End If

                        'Delete results after start bar
                        moResults.DeleteResultsByPattern(sPatternName, oDP)

                        'Analyze patterns
                        atResults2 = oPattern.FindPatterns(oDP, oIndicatorLib, atResults1, nStartRec, oDP.NumRec - 1)
                    Else
                        'Analysis is not needed, just load prior results
                        atResults2 = Nothing
                        ' With nothing new to search, stored results are reused; custom patterns
                        ' and patterns that do not use prior results contribute nothing on such a
                        ' pass.
                        If oPattern.UsesPriorResults AndAlso Not matPatternInfo(nPattern).bCustom Then
                            atResults2 = moResults.LoadResults(sPatternName, oDP)
                        End If
                    End If

                    'Load strengths for newly analyzed patterns
                    If atResults2 IsNot Nothing AndAlso atResults2.Length > 0 Then

                        'Discard old patterns
                        If oPattern.UsesPriorResults AndAlso Not matPatternInfo(nPattern).bCustom Then
                            ' Drops results formed before the kept window computed above.
                            Call DiscardOldPatterns(oDP.Date(nFirstRecToReturn), atResults2)
                        End If

                        ' Each result's exit, profit, APR and drawdown, which the statistics add up
                        Call CalculateProfitStats(oDP, oIndicatorLib, atResults2)

                        ' Strength grading uses the classification table of this settings entry,
                        ' keyed by each result's sPatternKey; nPattern indexes matPatternInfo, so
                        ' the two must stay aligned.
                        SetStrengths(nPattern, atResults2)

                        'Add new patterns to final results
                        AddToFinalResults(sPatternName, atResults2, atFinalResults, matPatternInfo(nPattern).bCustom, matPatternInfo(nPattern).Pattern.CustomName)
                        bAnyNewPatterns = True
                    End If

                    'Update analysis stats
                    Call SaveAnalysisStats(sPatternName, oDP.Date(oDP.NumRec - 1), Now, oDP)
                End SyncLock
            End If
        Next

        'Save the final results
        SyncLock moResults
            ' The results of all patterns are saved in one call for this symbol; atFinalResults
            ' stays Nothing when no pattern produced any.
            moResults.SaveResults(atFinalResults, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, oDP.Periodicity, oDP.Compression)
        End SyncLock

        ' Refreshes the caller's pattern info from the results just saved, ending at the last bar.
        Call GetFinalPatterns(oDP, oPatternInfo)
    End Sub
    'Discards patterns that are before the actual analysis start date
    'This can occur when a pattern looks backwards and analysis occurs using old data
    Private Sub DiscardOldPatterns(ByVal dMinDate As Date, ByRef atResults() As CPatternBase.TypePatternResult)
        Dim atNewResults(-1) As CPatternBase.TypePatternResult
        Dim nPattern As Integer
        If atResults.Length > 0 Then
            nPattern = atResults.Length - 1
            Do While nPattern > 0 AndAlso atResults(nPattern).dFormDate >= dMinDate
                nPattern -= 1
            Loop

            If atResults(nPattern).dFormDate < dMinDate Then
                ' Upper bound Length - nPattern - 2 gives Length - nPattern - 1 elements, the
                ' count after index nPattern: 4 results and nPattern 1 give 2.
                ReDim atNewResults(atResults.Length - nPattern - 2)
                Array.Copy(atResults, nPattern + 1, atNewResults, 0, atResults.Length - (nPattern + 1))
                atResults = atNewResults
            End If
        End If
    End Sub
    ''' <summary>
    ''' Orders two result arrays. Both Nothing gives 0, and exactly one Nothing gives 1 whichever
    ''' side it is; otherwise the shorter array sorts first, and arrays of equal length are compared
    ''' element by element from the last result backwards.
    ''' </summary>
    Private Function CompareResults(ByVal atResults1() As CPatternBase.TypePatternResult, ByVal atResults2() As CPatternBase.TypePatternResult) As Integer
        Dim nIndex As Integer
        Dim nCompare As Integer
        'Pattern results objects are not getting evaluated as Nothing.
        If atResults1 Is Nothing And atResults2 Is Nothing Then
            Return 0
        ElseIf (atResults1 Is Nothing) Xor (atResults2 Is Nothing) Then
            Return 1
        Else
            'invalid cast exception when RangeBound of Pattern is active.
            nCompare = atResults1.Length.CompareTo(atResults2.Length)
            If nCompare <> 0 Then
                Return nCompare
            End If

            For nIndex = atResults1.Length - 1 To 0 Step -1
                nCompare = atResults1(nIndex).CompareTo(atResults2(nIndex))
                If nCompare <> 0 Then
                    Return nCompare
                End If
            Next
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Builds a snapshot of the current display settings and hands a new plot manager to the
    ''' chart's pattern zone. atPatternsToPlot holds a reference to the current settings array, so
    ''' edits to its entries show in the plot, while an array rebuilt later by LoadPatternInfo does
    ''' not.
    ''' </summary>
    Public Sub PlotPatterns(ByVal sProfileName As String, ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal oPlot As IOTSystemPlotEx, ByVal nStrength As enuPatternPower, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal sPatternName As String, ByVal sPatternKey As String)
        'Validate dp is valid and has data
        If oDP.NumRec <= 0 Then
            Exit Sub
        End If

        Dim oPlotManager As CPatternPlotManager
        Dim tPlotSettings As CPatternPlotManager.TypePatternPlotSettings

        tPlotSettings.sProfileName = sProfileName
        tPlotSettings.dStartDate = dStartDate
        tPlotSettings.dEndDate = dEndDate
        tPlotSettings.nStrength = nStrength
        tPlotSettings.sPatternName = sPatternName
        tPlotSettings.sPatternKey = sPatternKey
        tPlotSettings.oIndicatorLib = oIndicatorLib
        tPlotSettings.atPatternsToPlot = matPatternInfo
        tPlotSettings.oDisplaySettings = moDisplaySettings
        tPlotSettings.nAssistantVisibility = mnAssistantVisibility
        tPlotSettings.nPatternVisibility = mnPatternVisibility
        tPlotSettings.nRightEdge = mnRightEdge
        tPlotSettings.nPivotTerm = mnPivotTerm
        tPlotSettings.bDisplayForming = mbDisplayForming
        tPlotSettings.nAssistantTextColor = mnAssistantTextColor
        tPlotSettings.oResults = moResults

        oPlotManager = New CPatternPlotManager
        oPlotManager.PatternPlotSettings = tPlotSettings
        oPlot.AddGraph(oPlotManager, enuPCDChartZone.enuChartZonePatterns)
    End Sub
    ''' <summary>
    ''' Fills one CPatternInfo per bar with the final pattern at each strength level and leaves bars
    ''' without a pattern as Nothing; zero enabled patterns return an empty array.
    ''' </summary>
    Public Sub GetAllPatterns(ByVal oDP As CNSDPBase, ByRef oPatternInfo() As CPatternInfo)
        If oDP Is Nothing OrElse oDP.NumRec <= 0 Then
            Exit Sub
        End If

        If mnNumPatternsEnabled = 0 Then
            ReDim oPatternInfo(-1)
            Exit Sub
        End If

        Dim nPatternType As enuPatternPower
        Dim atResults() As CPatternBase.TypePatternResult
        Dim nResult As Integer, nRec As Integer
        Dim nNumRecords As Integer

        'Load all final patterns
        nNumRecords = oDP.NumRec
        'Loop through all pattern types, synchronizing results against data being displayed for that date
        ReDim oPatternInfo(nNumRecords - 1)
        ' Levels run from Strong up to ReversalWeak by incrementing the enum, which relies on
        ' those values being consecutive.
        nPatternType = enuPatternPower.enuPriceStrong
        Do
            goProcess.DoEvents(True)
            ' Results for the whole data range at this level are taken as sorted by end date.
            ' Walking them from the last, each final result marks every bar from the current
            ' position back to its end date: with bars 0 to 9 and results ending at bars 3 and 7,
            ' bars 9 to 7 take the later one, bars 6 to 3 the earlier one, and bars 0 to 2 stay
            ' empty. A non-final result marks nothing, and the next one continues from the same
            ' bar.
            atResults = moResults.LoadResults(oDP.Date(0), oDP.Date(nNumRecords - 1), nPatternType, oDP)
            nRec = nNumRecords - 1
            If Not atResults Is Nothing AndAlso atResults.Length > 0 Then
                For nResult = atResults.Length - 1 To 0 Step -1
                    Do While nRec >= 0 AndAlso oDP.Date(nRec) >= atResults(nResult).dEndDate And atResults(nResult).nType = CPatternBase.enuPatternType.enuFinalPattern
                        If oPatternInfo(nRec) Is Nothing Then
                            oPatternInfo(nRec) = New CPatternInfo()
                        End If
                        oPatternInfo(nRec).FinalPattern(nPatternType) = atResults(nResult).sPatternName
                        oPatternInfo(nRec).FinalDescription(nPatternType) = atResults(nResult).sDescription
                        oPatternInfo(nRec).FinalShortName(nPatternType) = CPatternUtils.PatternShortName(atResults(nResult).sPatternName)
                        oPatternInfo(nRec).FinalStrength(nPatternType) = atResults(nResult).nStrength
                        oPatternInfo(nRec).FinalDirection(nPatternType) = CPatternUtils.DetermineDirection(atResults(nResult).nDirection)
                        oPatternInfo(nRec).FinalDate(nPatternType) = atResults(nResult).dEndDate
                        nRec -= 1
                    Loop
                Next
            End If

            nPatternType += 1
        Loop While nPatternType <= enuPatternPower.enuPriceReversalWeak
    End Sub
    Public Sub GetFinalPatterns(ByVal oDP As CNSDPBase, ByVal oPatternInfo As CPatternInfo, ByVal nEndRec As Integer)
        Dim atResults() As CPatternBase.TypePatternResult
        Dim nResult As Integer
        Dim nPatternType As enuPatternPower
        Dim nStartRec As Integer

        ' Reset comes first so the caller sees cleared info even when an early exit follows.
        oPatternInfo.Reset()

        If oDP Is Nothing OrElse oDP.NumRec <= 0 Then
            Exit Sub
        End If

        If mnPatternVisibility = CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityNone Then Exit Sub

        ' Clamps nEndRec to the last bar. With RightEdge visibility the window is the last
        ' mnRightEdge bars up to it; otherwise it starts at bar 0. The window is then capped at
        ' mnMaxBars: end 999 with RightEdge 5 gives bars 995 to 999, while other visibility gives
        ' 0 to 999, which the cap moves to 750 to 999.
        If nEndRec > oDP.NumRec - 1 Then nEndRec = oDP.NumRec - 1

        If mnPatternVisibility = CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityRightEdge Then
            If nEndRec - mnRightEdge + 1 > 0 Then
                nStartRec = nEndRec - mnRightEdge + 1
            Else
                nStartRec = 0
            End If
        End If

        If (nEndRec - nStartRec + 1) > mnMaxBars Then nStartRec = nEndRec - mnMaxBars + 1

        ' Results in the window are loaded once; each strength level then takes the newest result
        ' that passes ValidFinalPattern at that level.
        atResults = moResults.LoadResults(oDP.Date(nStartRec), oDP.Date(nEndRec), enuPatternPower.enuPriceStrong, oDP)
        If atResults IsNot Nothing AndAlso atResults.Length > 0 Then
            'If patterns are not ordered by the date, the final strength which is last set is overwriting the
            'results for the Plot. Starting iteration over atResults from end to start so that its set based on the pattern strength precedence.
            'Stronger pattern is plotted. 
            For nPatternType = enuPatternPower.enuPriceStrong To enuPatternPower.enuPriceReversalWeak
                For nResult = atResults.Length - 1 To 0 Step -1
                    'Skip all patterns that do not fall under current filter settings
                    If ValidFinalPattern(oDP, atResults(nResult), nPatternType, nStartRec, nEndRec) Then
                        oPatternInfo.FinalPattern(nPatternType) = atResults(nResult).sDescription
                        oPatternInfo.FinalShortName(nPatternType) = CPatternUtils.PatternShortName(atResults(nResult).sPatternName)
                        oPatternInfo.FinalStrength(nPatternType) = atResults(nResult).nStrength
                        oPatternInfo.FinalDirection(nPatternType) = CPatternUtils.DetermineDirection(atResults(nResult).nDirection)
                        oPatternInfo.FinalDate(nPatternType) = atResults(nResult).dEndDate
                        Exit For
                    End If
                Next
            Next
        End If
    End Sub
    ''' <summary>
    ''' Reports patterns up to the last bar.
    ''' </summary>
    Public Sub GetFinalPatterns(ByVal oDP As CNSDPBase, ByRef oPatternInfo As CPatternInfo)
        Call GetFinalPatterns(oDP, oPatternInfo, oDP.NumRec - 1)
    End Sub

    ''' <summary>
    ''' Accepts a result only when its pattern is known and enabled, it is a final pattern at or
    ''' above nStrength, its start bar index is not negative and its end bar lies between nStartRec
    ''' and nEndRec. CPRM3 patterns also need CPRM3 authorisation and, unless custom, an enabled and
    ''' shown sub-pattern for the result's code whose term fits the bar span. Other patterns use the
    ''' pattern-level display flag and term instead. The span is end bar minus start bar, so 100 to
    ''' 120 gives 20.
    ''' </summary>
    Private Function ValidFinalPattern(ByVal oDP As CNSDPBase, ByVal tResult As CPatternBase.TypePatternResult, ByVal nStrength As enuPatternPower, ByVal nStartRec As Integer, ByVal nEndRec As Integer) As Boolean
        Dim bValid As Boolean = True
        Dim nIndex As Integer, nStartIndx As Integer, nEndIndx As Integer
        Dim oSubPattern As CSubPatternSettings

        nIndex = CPatternUtils.PatternIndex(matPatternInfo, tResult.sPatternName)
        If nIndex < 0 Then Return False
        'returns false if the pattern info is disabled due to custom pattern deletion.
        If Not matPatternInfo(nIndex).bEnabled Then Return False

        nStartIndx = oDP.FindRecordByDate(tResult.dStartDate)
        nEndIndx = oDP.FindRecordByDate(tResult.dEndDate)

        If matPatternInfo(nIndex).Pattern.CPRM3 Then
            If goSecurity.AuthorizedCPRM3 Then
                If matPatternInfo(nIndex).Pattern.Custom Then
                    bValid = True
                Else
                    Dim sCode As String = matPatternInfo(nIndex).Pattern.GetPatternCodeFromKey(tResult.sPatternKey)
                    If matPatternInfo(nIndex).colSubPatterns.ContainsKey(sCode) Then
                        oSubPattern = matPatternInfo(nIndex).colSubPatterns.Item(sCode)
                        bValid = bValid AndAlso oSubPattern.Enabled AndAlso oSubPattern.DisplayInFL AndAlso
                                CPatternUtils.WithinTerm(nEndIndx - nStartIndx, oSubPattern.PatternTerm)
                    Else
                        bValid = False
                    End If
                End If
            Else
                bValid = False
            End If
        Else
            bValid = bValid And matPatternInfo(nIndex).bDisplayInFL
            bValid = bValid And CPatternUtils.WithinTerm(nEndIndx - nStartIndx, matPatternInfo(nIndex).nPatternTerm)
        End If

        bValid = bValid And tResult.nType = CPatternBase.enuPatternType.enuFinalPattern
        bValid = bValid And tResult.nStrength >= nStrength
        bValid = bValid And nStartIndx >= 0
        bValid = bValid And nEndIndx >= nStartRec
        bValid = bValid And nEndIndx <= nEndRec

        Return bValid

    End Function

    Public Sub ResetPatternAnalysis()

        ' Needs a loaded settings path. Stamping SettingsDate with the current time makes
        ' SetupAnalysis treat every stored analysis time as older, so the next analysis of each
        ' symbol starts from bar 0, capped at mnMaxBars.
        If msSettingsPath Is Nothing OrElse msSettingsPath.Length = 0 Then Exit Sub

        Dim oINI As New CIni(msSettingsPath, "Ini")
        mdSettingsDate = Now
        oINI.SaveData("Patterns", "SettingsDate", mdSettingsDate)
        oINI.Dispose()
    End Sub

    Public Sub ResetSymbolAnalysis(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)

        ' Removes the symbol's stored analysis stats, which SetupAnalysis reads to resume after
        ' the last analysed bar.
        moResults.DeleteSymbolStat(sSymbol, sCountry, sExchange, nSymbolType)
    End Sub

    Public Sub DeletePatternResults(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)

        moResults.DeleteResultsBySymbol(sSymbol, sCountry, sExchange, nSymbolType)
        ' In memory-database mode only the results are deleted and the symbol stats are kept.
        If Not mbMemoryDatabase Then
            moResults.DeleteSymbolStat(sSymbol, sCountry, sExchange, nSymbolType)
        End If
    End Sub

    Public Sub LoadSettings(ByVal sPath As String)
        Dim oINI As CIni

        ' The path is kept first because LoadPatternInfo, EditSettings and ResetPatternAnalysis
        ' each open their own CIni objects from it.
        msSettingsPath = sPath
        oINI = New CIni(msSettingsPath, "Ini")

        'Do this to save on disk access during plotting
        oINI.SwitchToMemory()

        ' The old display settings object is disposed before it is replaced.
        If moDisplaySettings IsNot Nothing Then
            CType(moDisplaySettings, CNSDisplaySettings).Dispose()
        End If
        moDisplaySettings = New CNSDisplaySettings(oINI)

        mnAssistantVisibility = oINI.LoadData("Patterns", "AssistantVisibility", CInt(mnAssistantVisibility))

        ' Users holding neither Patterns nor CPRM3 ignore the saved visibility and always get
        ' RightEdge visibility; the right edge width is read in both branches.
        If goSecurity.AuthorizedPatterns() Or goSecurity.AuthorizedCPRM3() Then
            mnPatternVisibility = oINI.LoadData("Patterns", "PatternVisibility", CInt(mnPatternVisibility))
            mnRightEdge = oINI.LoadData("Patterns", "RightEdge", mnRightEdge)
        Else
            'Default user settings for CPRM4 unauthorized processor/user to highest details case.
            mnPatternVisibility = CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityRightEdge
            mnRightEdge = oINI.LoadData("Patterns", "RightEdge", mnRightEdge)
        End If

        mnPivotTerm = oINI.LoadData("Patterns", "PivotTerm", CInt(mnPivotTerm))
        mbDisplayForming = oINI.LoadData("Patterns", "DisplayForming", mbDisplayForming)
        mnAssistantTextColor = oINI.LoadData("Patterns", "AssistantTextColor", ColorTranslator.ToWin32(Color.Navy))
        mbFibonacciST = oINI.LoadData("Patterns", "FibonacciST", False)
        mbFibonacciMT = oINI.LoadData("Patterns", "FibonacciMT", False)
        mbFibonacciLT = oINI.LoadData("Patterns", "FibonacciLT", False)
        mnMinPatterns = oINI.LoadData("Patterns", "MinPatterns", 0)
        mfMinPPT = oINI.LoadData("Patterns", "MinPPT", 0.0)
        mfMinHR = oINI.LoadData("Patterns", "MinHR", 0.0)
        mfMinAPR = oINI.LoadData("Patterns", "MinAPR", 0.0)
        mfMaxADD = oINI.LoadData("Patterns", "MaxADD", 10.0)
        mbFilterAll = oINI.LoadData("Patterns", "FilterAll", False)
        mdSettingsDate = oINI.LoadData("Patterns", "SettingsDate", #1/1/1970#)
        ' MaxBars is read before LoadPatternInfo, which assigns it to every library pattern as
        ' NumBarsToRun.
        mnMaxBars = oINI.LoadData("Patterns", "MaxBars", MAXBARS)
        Call LoadPatternInfo(matPatternInfo)
        'Classifications database too big to copy to memory
        mbClassificationsLoaded = False
        ' The flag is cleared before the load is queued, so a waiter cannot see the previous
        ' load's True; the worker reads matPatternInfo, which LoadPatternInfo has just rebuilt.
        ThreadPool.QueueUserWorkItem(AddressOf LoadClassificationsDoIt)

        'Close and clear the cache for this profile
        'It may have already been cleared in IPNCP
        moResults.ResetCache()
    End Sub
    ''' <summary>
    ''' moResults is tested, so a call before Initialize does nothing.
    ''' </summary>
    Public Sub CloseProfile()
        'It may have already been cleared in IPNCP
        If moResults IsNot Nothing Then
            moResults.ResetCache()
        End If
    End Sub

    ''' <summary>
    ''' Shows the settings form that matches the user's licence and saves what it returns. It
    ''' reports through bChangedPatterns whether stored results must be recomputed, and through
    ''' bChangedDisplay whether only the chart needs redrawing. Old values are captured first so
    ''' that both flags can be computed after the modal form closes.
    ''' </summary>
    Public Sub EditSettings(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef aoDP() As IOTDP, ByRef oIndicators As INSIndicatorLib, ByRef bChangedPatterns As Boolean, ByRef bChangedDisplay As Boolean, ByVal oSignalWatch As CallaRo.IOTSignalWatch)

        Dim frmPatternsCPRM3 As frmPatternsCPRM3
        Dim nPattern As Integer
        Dim oPattern As CPlottableBase
        Dim oCPatternBase As CPatternBase
        Dim nParam As Integer
        Dim oIni As CIni
        Dim oPrmIni As CIni
        Dim oSubPattern As CSubPatternSettings
        Dim sPatternIDTag As String
        Dim sPatternID As String
        Dim sPatternName As String
        Dim sPatternIDKey As String
        Dim atOldPatternInfo() As CPatternSettings
        Dim nOldVisibility As CPatternPlotManager.enuPatternVisibility
        Dim nOldAssistantVisibility As CPatternPlotManager.enuPatternVisibility
        Dim nOldRightEdge As Integer
        Dim nOldPivotTerm As enuTerm
        Dim bOldDisplayForming As Boolean
        Dim nOldAssistantTextColor As Int32
        Dim bOldFibonacciST As Boolean
        Dim bOldFibonacciMT As Boolean
        Dim bOldFibonacciLT As Boolean
        Dim nOldMaxBars As Integer

        ' Pattern settings live in the Ini table and the list of custom patterns in the
        ' CustomPatterns table of the same settings file.
        oIni = New CIni(msSettingsPath, "Ini")
        oPrmIni = New CIni(msSettingsPath, "CustomPatterns")

        'Clear prior saved custom patterns.  May be constructing a deleted pattern if old id exists
        If oPrmIni.TableExists("CustomPatterns") Then
            ' The custom pattern list is rewritten below from matPatternInfo, so custom patterns
            ' deleted in the form drop out of it.
            Call oPrmIni.DeleteSection("Pattern")
        End If

        'Clear patterns before saving.  Something goes wrong with the .net copy of the object
        'This step is to see if the old pattern is different than the new pattern
        bChangedPatterns = False
        bChangedDisplay = False

        'Clone the array
        atOldPatternInfo = matPatternInfo.Clone
        For nPattern = 0 To atOldPatternInfo.Length - 1
            If atOldPatternInfo(nPattern) IsNot Nothing Then
                atOldPatternInfo(nPattern) = atOldPatternInfo(nPattern).Clone
            End If
        Next

        'Assign current values to old values
        nOldVisibility = mnPatternVisibility
        nOldAssistantVisibility = mnAssistantVisibility
        nOldRightEdge = mnRightEdge
        nOldPivotTerm = mnPivotTerm
        bOldDisplayForming = mbDisplayForming
        nOldAssistantTextColor = mnAssistantTextColor
        bOldFibonacciST = mbFibonacciST
        bOldFibonacciMT = mbFibonacciMT
        bOldFibonacciLT = mbFibonacciLT
        nOldMaxBars = mnMaxBars

        'Display UI
        If goSecurity.AuthorizedCPRM3() Then
            ' CPRM3 holders get the full form including filters, Patterns holders a form without
            ' filters, and everyone else a form without max bars or pattern visibility, which keep
            ' their current values.
            frmPatternsCPRM3 = New frmPatternsCPRM3

            Call frmPatternsCPRM3.Initialize(msSettingsPath,
                                            matPatternInfo,
                                            mnAssistantVisibility,
                                            mnPatternVisibility,
                                            mnMaxBars,
                                            mnRightEdge,
                                            mnPivotTerm,
                                            mbDisplayForming,
                                            mnAssistantTextColor,
                                            mbFibonacciST,
                                            mbFibonacciMT,
                                            mbFibonacciLT,
                                            mnMinPatterns,
                                            mfMinPPT,
                                            mfMinHR,
                                            mfMinAPR,
                                            mfMaxADD,
                                            mbFilterAll,
                                            nPeriodicity,
                                            nCompression,
                                            aoDP,
                                            oIndicators,
                                            oSignalWatch
                                            )


            ' ShowDialog blocks until the user closes the form; its values are then read back
            ' through GetDisplaySettings.
            frmPatternsCPRM3.ShowDialog()
            frmPatternsCPRM3.GetDisplaySettings(mnAssistantVisibility, mnPatternVisibility, mnMaxBars, mnRightEdge, mnPivotTerm,
                                    mbDisplayForming, mnAssistantTextColor, mbFibonacciST, mbFibonacciMT, mbFibonacciLT, mnMinPatterns,
                                    mfMinPPT, mfMinHR, mfMinAPR, mfMaxADD, mbFilterAll, matPatternInfo)

            frmPatternsCPRM3.Dispose()
        ElseIf goSecurity.AuthorizedPatterns() Then
            'reviewed code in the above if block. Reusing it here.
            Dim frmPatterns As frmPatterns
            frmPatterns = New frmPatterns
            Call frmPatterns.Initialize(msSettingsPath, matPatternInfo, mnAssistantVisibility,
              mnPatternVisibility, mnMaxBars, mnRightEdge, mnPivotTerm,
              mbDisplayForming, mnAssistantTextColor, mbFibonacciST, mbFibonacciMT, mbFibonacciLT)
            frmPatterns.ShowDialog()
            frmPatterns.GetDisplaySettings(mnAssistantVisibility, mnPatternVisibility, mnMaxBars,
                                            mnRightEdge, mnPivotTerm, mbDisplayForming, mnAssistantTextColor, mbFibonacciST,
                                            mbFibonacciMT, mbFibonacciLT)
            frmPatterns.Dispose()
        Else
            'Add the UI for the not CRPM4 user.
            Dim frmPatterns As frmPatternsNoPRCM
            frmPatterns = New frmPatternsNoPRCM
            Call frmPatterns.Initialize(msSettingsPath, matPatternInfo, mnAssistantVisibility,
              mnPatternVisibility, mnRightEdge, mnPivotTerm,
              mbDisplayForming, mnAssistantTextColor, mbFibonacciST, mbFibonacciMT, mbFibonacciLT)
            frmPatterns.ShowDialog()
            frmPatterns.GetDisplaySettings(mnAssistantVisibility, mnRightEdge, mnPivotTerm,
                                           mbDisplayForming, mnAssistantTextColor, mbFibonacciST, mbFibonacciMT, mbFibonacciLT)
            frmPatterns.Dispose()
        End If
        goMouse.Busy()

        ' Display settings are saved whichever form was shown; the filter values are saved only
        ' for CPRM4 holders.
        oIni.SaveData("Patterns", "MaxBars", mnMaxBars)
        oIni.SaveData("Patterns", "AssistantVisibility", CInt(mnAssistantVisibility))
        oIni.SaveData("Patterns", "PatternVisibility", CInt(mnPatternVisibility))
        oIni.SaveData("Patterns", "RightEdge", mnRightEdge)
        oIni.SaveData("Patterns", "PivotTerm", CInt(mnPivotTerm))
        oIni.SaveData("Patterns", "DisplayForming", mbDisplayForming)
        oIni.SaveData("Patterns", "AssistantTextColor", mnAssistantTextColor)
        oIni.SaveData("Patterns", "FibonacciST", mbFibonacciST)
        oIni.SaveData("Patterns", "FibonacciMT", mbFibonacciMT)
        oIni.SaveData("Patterns", "FibonacciLT", mbFibonacciLT)
        If goSecurity.AuthorizedCPRM4 Then
            oIni.SaveData("Patterns", "MinPatterns", mnMinPatterns)
            oIni.SaveData("Patterns", "MinPPT", mfMinPPT)
            oIni.SaveData("Patterns", "MinHR", mfMinHR)
            oIni.SaveData("Patterns", "MinAPR", mfMinAPR)
            oIni.SaveData("Patterns", "MaxADD", mfMaxADD)
            oIni.SaveData("Patterns", "FilterAll", mbFilterAll)
        End If

        ' A new bar limit is pushed to every library pattern instance.
        If mnMaxBars <> nOldMaxBars Then
            For Each oCPatternBase In gcolPatterns.Values
                oCPatternBase.NumBarsToRun = mnMaxBars
            Next
        End If

        'Reset number of patterns enabled
        mnNumPatternsEnabled = 0
        ' The enabled count is recomputed from the edited settings and passed to the results
        ' store.
        For nPattern = 0 To matPatternInfo.Length - 1
            If matPatternInfo(nPattern).bEnabled Then
                mnNumPatternsEnabled += 1
            End If
        Next
        moResults.NumPatterns = mnNumPatternsEnabled

        'Save the settings
        For nPattern = 0 To matPatternInfo.Length - 1
            'Save to INI object
            oPattern = matPatternInfo(nPattern).oPlotInfo.Plottable
            ' Each pattern is saved under a section made of a tag and its ID: Custom_Patterns_
            ' plus the custom name, CPRM3_Patterns_ plus UniqueID, or Patterns_ plus UniqueID;
            ' LoadPatternInfo reads the same sections back.
            oCPatternBase = CType(oPattern, CPatternBase)
            sPatternIDTag = ""

            If matPatternInfo(nPattern).bCustom Then
                sPatternIDTag = "Custom_"
                sPatternID = oCPatternBase.CustomName
                sPatternName = oCPatternBase.CustomName
            Else
                If matPatternInfo(nPattern).bCPRM3 Then
                    sPatternIDTag = "CPRM3_"
                End If
                sPatternID = oCPatternBase.UniqueID
                sPatternName = oCPatternBase.Name
            End If

            sPatternIDTag += "Patterns_"

            Call CPlottableUtil.SavePlottable(oPattern, False, True, oIni, sPatternIDTag & sPatternID)
            ' AndAlso binds tighter than OrElse, so the Enabled flag, kept under Patterns_ plus
            ' the pattern name, is written for non-CPRM3 patterns always and for CPRM3 patterns
            ' only when CPRM3 is authorised.
            If CType(oPattern, CPatternBase).CPRM3 AndAlso goSecurity.AuthorizedCPRM3() OrElse Not CType(oPattern, CPatternBase).CPRM3 Then 'vp 1461
                oIni.SaveData("Patterns_" & sPatternName, "Enabled", matPatternInfo(nPattern).bEnabled)
            End If
            oIni.SaveData(sPatternIDTag & sPatternID, "DisplayInFL", matPatternInfo(nPattern).bDisplayInFL)
            oIni.SaveData(sPatternIDTag & sPatternID, "Term", CInt(matPatternInfo(nPattern).nPatternTerm))
            oIni.SaveData(sPatternIDTag & sPatternID, "CPRM3", matPatternInfo(nPattern).bCPRM3)
            If matPatternInfo(nPattern).bCustom Then
                ' Custom patterns are listed in the Pattern section, keyed by their class text
                ' with the custom name as value, which is the form LoadPatternInfo reads to
                ' recreate them.
                oPrmIni.SaveData("Pattern", matPatternInfo(nPattern).Pattern.ToString, matPatternInfo(nPattern).Pattern.CustomName)

                'Save the custom pattern name
                oIni.SaveData(sPatternIDTag & sPatternID, "CustomName", matPatternInfo(nPattern).Pattern.CustomName)
                'Save the custom pattern parameters
                For nParam = 0 To matPatternInfo(nPattern).Pattern.NumParameters - 1
                    ' Parameters are saved as Parameter0 up to one below NumParameters and read
                    ' back under the same names.
                    oIni.SaveData(sPatternIDTag & sPatternID, "Parameter" & nParam, matPatternInfo(nPattern).Pattern.ParameterValue(nParam))
                Next
            Else
                ' The five strength levels save their thresholds as MinHits1 to MinHits5 and
                ' MinProfit1 to MinProfit5 from array slots 0 to 4.
                If goSecurity.AuthorizedPatterns() Or goSecurity.AuthorizedCPRM3() Then
                    oIni.SaveData(sPatternIDTag & sPatternID, "CustomStrength", matPatternInfo(nPattern).bCustomStrength)
                    For nParam = 1 To 5
                        oIni.SaveData(sPatternIDTag & sPatternID, "MinHits" & nParam, matPatternInfo(nPattern).anMinHits(nParam - 1))
                        oIni.SaveData(sPatternIDTag & sPatternID, "MinProfit" & nParam, matPatternInfo(nPattern).afMinProfit(nParam - 1))
                    Next
                End If
                If goSecurity.AuthorizedCPRM3() Then
                    ' Each sub-pattern gets its own section: the pattern section name, an
                    ' underscore and the pattern code.
                    For Each oSubPattern In matPatternInfo(nPattern).colSubPatterns.Values
                        sPatternIDKey = sPatternIDTag & sPatternID & "_" & oSubPattern.PatternCode
                        oIni.SaveData(sPatternIDKey, "Enabled", oSubPattern.Enabled)
                        oIni.SaveData(sPatternIDKey, "DisplayInFL", oSubPattern.DisplayInFL)
                        oIni.SaveData(sPatternIDKey, "Term", CInt(oSubPattern.PatternTerm))
                    Next
                End If
            End If
        Next
        'Set the enable mode for all CPRM3 patterns if not CPRM3
        For nPattern = 0 To matPatternInfo.Length - 1
            oCPatternBase = CType(matPatternInfo(nPattern).oPlotInfo.Plottable, CPatternBase)
            'Set all patterns which are disabled by the CPRM3 user back to enabled since they needn't be
            'toggled off for the CPRM4 user.
            If oCPatternBase.CPRM3 And Not goSecurity.AuthorizedCPRM3 And Not matPatternInfo(nPattern).bCustom Then
                matPatternInfo(nPattern).bEnabled = oIni.LoadData("Patterns_" & oCPatternBase.Name, "Enabled", False)
            End If
        Next

        'Update gcolPatterns if on prcm 5
        If goSecurity.AuthorizedCPRM5() Then
            'Check for different number of patterns
            bChangedPatterns = matPatternInfo.Length <> atOldPatternInfo.Length

            'Process pattern names
            For nPattern = 0 To matPatternInfo.Length - 1
                ' For CPRM5 holders a different pattern count already counts as a change, and each
                ' custom settings entry takes its custom flag and name back from the library entry
                ' with the same key.
                If matPatternInfo(nPattern).bCustom Then
                    If gcolPatterns.Contains(matPatternInfo(nPattern).Pattern.ToString & ";" & matPatternInfo(nPattern).Pattern.CustomName) Then
                        oCPatternBase = gcolPatterns(matPatternInfo(nPattern).Pattern.ToString & ";" & matPatternInfo(nPattern).Pattern.CustomName)
                        oCPatternBase.Custom = True
                        matPatternInfo(nPattern).Pattern.Custom = True
                        matPatternInfo(nPattern).Pattern.CustomName = oCPatternBase.CustomName
                    End If
                End If
            Next
        End If

        ' Entries are compared pairwise with the snapshot only when the counts match, so the
        ' indexes line up; the first difference ends the scan.
        If Not bChangedPatterns Then
            'Test for changed pattern settings
            For nPattern = 0 To matPatternInfo.Length - 1
                bChangedPatterns = matPatternInfo(nPattern).CompareTo(atOldPatternInfo(nPattern)) <> 0

                If bChangedPatterns Then
                    Exit For
                End If
            Next
        End If

        ' A pattern or bar limit change stamps a new SettingsDate, which makes the next analysis
        ' of every symbol start again from bar 0.
        bChangedPatterns = bChangedPatterns OrElse mnMaxBars <> nOldMaxBars
        If bChangedPatterns Then
            mdSettingsDate = Now
            oIni.SaveData("Patterns", "SettingsDate", mdSettingsDate)
        End If

        oPrmIni.Dispose()

        oIni.SwitchToMemory()        'Do this to save on disk access during plotting

        If moDisplaySettings IsNot Nothing Then
            CType(moDisplaySettings, CNSDisplaySettings).Dispose()
        End If
        ' Display settings are rebuilt from the in-memory store, so plotting sees the values just
        ' saved.
        moDisplaySettings = New CNSDisplaySettings(oIni)

        'Changing pivot braces does not cause a recalc
        bChangedPatterns = bChangedPatterns Or mnRightEdge <> nOldRightEdge
        ' A right edge change is reported as a pattern change but comes after the date stamp, so
        ' it does not force a full reanalysis. Display changes cover visibility, right edge, pivot
        ' term, forming display, text colour and the three Fibonacci flags; bar limit and filter
        ' changes are not among them.
        bChangedDisplay = (mnRightEdge <> nOldRightEdge OrElse mnAssistantVisibility <> nOldAssistantVisibility OrElse mnPatternVisibility <> nOldVisibility OrElse
                            mnPivotTerm <> nOldPivotTerm OrElse mbDisplayForming <> bOldDisplayForming OrElse mnAssistantTextColor <> nOldAssistantTextColor OrElse mbFibonacciST <> bOldFibonacciST OrElse
                            mbFibonacciMT <> bOldFibonacciMT) OrElse mbFibonacciLT <> bOldFibonacciLT

        goMouse.Done()
    End Sub

    ''' <summary>
    ''' Output arrays are emptied first, so with no results store the caller gets empty arrays and a
    ''' return of 0. Otherwise the matches come from moResults for final patterns of this
    ''' description, strength, periodicity and compression. The ArrayList filled by the load is not
    ''' returned.
    ''' </summary>
    Public Function GetPatternExamples(ByVal sPatternDesc As String, ByVal nStrength As enuPatternPower, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef asSymbol() As String, ByRef asCountry() As String, ByRef asExchange() As String, ByRef anSymbolType() As enuSymbolType, ByRef adStartDate() As Date, ByRef adEndDate() As Date, ByRef asKeys() As String) As Integer
        'return array of matching patterns
        Dim nReturn As Integer
        Dim arrResults As ArrayList

        ReDim asSymbol(-1)
        ReDim asCountry(-1)
        ReDim asExchange(-1)
        ReDim anSymbolType(-1)
        ReDim adStartDate(-1)
        ReDim adEndDate(-1)

        If moResults Is Nothing Then
            Exit Function
        End If

        nReturn = moResults.LoadResults(sPatternDesc, nStrength, CPatternBase.enuPatternType.enuFinalPattern, nPeriodicity, nCompression, asSymbol, asCountry, asExchange, anSymbolType, adStartDate, adEndDate, asKeys, arrResults)

        Return nReturn

    End Function

    Public Function GetPatternsForStats(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As ArrayList
        'Load all patterns

        Dim res As ArrayList

        ' An empty description and no output arrays ask the results store for final patterns of
        ' this periodicity and compression, returned only as the ArrayList it fills.
        moResults.LoadResults("", enuPatternPower.enuPriceStrong, CPatternBase.enuPatternType.enuFinalPattern, nPeriodicity, nCompression, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, res)

        Return res
    End Function


    ''' <summary>
    ''' Returns a deep copy of the settings, so callers can change entries without touching
    ''' matPatternInfo; the array sized from gcolPatterns is replaced by the clone, so the result
    ''' has matPatternInfo's length.
    ''' </summary>
    Public Function GetPatternInfo() As CPatternSettings()
        Dim aPatterInfo(gcolPatterns.Count - 1) As CPatternSettings
        Dim nPattern As Integer

        'Clone the array
        aPatterInfo = matPatternInfo.Clone
        For nPattern = 0 To aPatterInfo.Length - 1
            aPatterInfo(nPattern) = aPatterInfo(nPattern).Clone
        Next

        Return aPatterInfo
    End Function
    ''' <summary>
    ''' Returns clones of the enabled entries in the user's licence family: CPRM3 holders get CPRM3
    ''' entries and others get non-CPRM3 ones. With no match aReturn is never sized, and Nothing is
    ''' returned.
    ''' </summary>
    Public Function GetEnabledPatternInfo() As CPatternSettings()
        Dim aPatterInfo(gcolPatterns.Count - 1) As CPatternSettings
        Dim aReturn() As CPatternSettings
        Dim nCount As Integer
        Dim nPattern As Integer

        'Clone the array
        aPatterInfo = matPatternInfo.Clone

        For nPattern = 0 To aPatterInfo.Length - 1
            If aPatterInfo(nPattern).bEnabled AndAlso
                IIf(goSecurity.AuthorizedCPRM3(), aPatterInfo(nPattern).bCPRM3, Not aPatterInfo(nPattern).bCPRM3) Then
                ReDim Preserve aReturn(nCount)
                aReturn(nCount) = aPatterInfo(nPattern).Clone()
                nCount += 1
            End If
        Next

        Return aReturn
    End Function

    ''' <summary>
    ''' Builds the settings array from the library and the settings store. For CPRM5 holders the
    ''' custom patterns are first rebuilt from the CustomPatterns list. Each library entry then gets
    ''' a settings entry with its own new pattern instance, enabled state, terms, sub-patterns,
    ''' strength thresholds and plot settings, and the enabled count is recomputed.
    ''' </summary>
    Private Sub LoadPatternInfo(ByRef atPatternInfo() As CPatternSettings)
        Dim oCPatternBase As CPatternBase

        Dim oIni As New CIni(msSettingsPath, "Ini")
        Dim nPatternIndex As Integer   'Index within gcolPatterns
        Dim sPatternClass As String
        Dim sPatternFile As String
        Dim nPatternCodeIndex As Integer
        Dim nParam As Integer
        Dim oPrmIni As CIni
        Dim oSubPattern As CSubPatternSettings
        Dim sPatternIDTag As String
        Dim sPatternIDKey As String
        Dim sPatternID As String
        Dim sPatternName As String
        Dim sPatternCodes() As String


        ' Count the number of enabled patterns.
        mnNumPatternsEnabled = 0
        ' Only extra CPRM5 auth user
        If goSecurity.AuthorizedCPRM5 Then
            'Remove names of custom patterns
            For nPatternIndex = 0 To gcolPatterns.Count - 1
                ' All custom keys are removed first. The loop bound was fixed when the loop
                ' started, so this guard stops it once removals shrink the list, and stepping back
                ' after RemoveAt rechecks the entry that moved into this index: with 25 entries
                ' and 3 custom ones the bound stays 24 while the count falls to 22.
                If nPatternIndex >= gcolPatterns.Count Then Exit For
                sPatternClass = gcolPatterns.GetKey(nPatternIndex)
                If sPatternClass.IndexOf(";") >= 0 Then
                    gcolPatterns.RemoveAt(nPatternIndex)
                    nPatternIndex -= 1
                End If
            Next

            oPrmIni = New CIni(msSettingsPath, "CustomPatterns")
            Dim colList As New SortedList
            ' Each item in the Pattern section has the class text as key and the custom name as
            ' value, as EditSettings writes them.
            If oPrmIni.GetItemListInSection("Pattern", colList) Then
                For nPatternIndex = 0 To colList.Count - 1
                    sPatternFile = colList.GetKey(nPatternIndex).ToString
                    ' Only SeldaTiaThree and TorveRo classes can be custom. The text
                    ' after the first dot picks the class: "TorveRo.CPatternTopBottom"
                    ' gives "CPatternTopBottom".
                    If sPatternFile.StartsWith("SeldaTiaThree") OrElse sPatternFile.StartsWith("TorveRo") Then
                        Select Case Right(sPatternFile, sPatternFile.Length - sPatternFile.IndexOf(".") - 1)
                            Case "CPatternFibonacci3"
                                oCPatternBase = New CPatternFibonacci3()
                            Case "CPatternGap3"
                                oCPatternBase = New CPatternGap3()
                            Case "CPatternSaucer3"
                                oCPatternBase = New CPatternSaucer3()
                            Case "CPatternVolume3"
                                oCPatternBase = New CPatternVolume3()
                            Case "CPatternSupportResistance3"
                                oCPatternBase = New CPatternSupportResistance3()
                            Case "CPatternConsolidations3"
                                oCPatternBase = New CPatternConsolidations3()
                            Case "CPatternTrendlines3"
                                oCPatternBase = New CPatternTrendlines3()
                            Case "CPatternHeadShoulders"
                                oCPatternBase = New CPatternHeadShoulders()
                            Case "CPatternTopBottom"
                                oCPatternBase = New CPatternTopBottom()
                            Case "CPatternCupHandle"
                                oCPatternBase = New CPatternCupHandle()
                            Case "CPatternChannels"
                                oCPatternBase = New CPatternChannels()
                            Case "CPatternScallops"
                                oCPatternBase = New CPatternScallops()
                            Case "CPatternRanges"
                                oCPatternBase = New CPatternRanges()
                        End Select
                        ' Flags and custom name are set before AddCustomPattern, which keys the
                        ' entry by that name. Entries it appends to matPatternInfo are discarded
                        ' by the rebuild below.
                        oCPatternBase.SystemRun = True
                        oCPatternBase.Custom = True
                        oCPatternBase.CustomName = colList.GetValueList()(nPatternIndex).ToString
                        Call AddCustomPattern(sPatternFile, oCPatternBase)
                    End If
                Next
            End If
            oPrmIni.Dispose()

        End If
        ' Rebuilds without Preserve, one entry per library item. For Each over Values and GetKey
        ' with a running index both walk key order, so each entry pairs with its own key.
        ReDim atPatternInfo(gcolPatterns.Count - 1)
        nPatternIndex = 0

        For Each oCPatternBase In gcolPatterns.Values
            oCPatternBase.NumBarsToRun = mnMaxBars
            atPatternInfo(nPatternIndex) = New CPatternSettings
            With atPatternInfo(nPatternIndex)
                .oPlotInfo = New CPlotTemplate(enuPlotType.enuPlotPattern)
                sPatternClass = gcolPatterns.GetKey(nPatternIndex)

                ' A custom key carries the class text before the semicolon, which becomes the
                ' ProgID; other keys are the ProgID as they stand.
                If sPatternClass.IndexOf(";") >= 0 Then
                    sPatternFile = Left(sPatternClass, sPatternClass.IndexOf(";"))
                    .oPlotInfo.ProgID = sPatternFile
                    .bCustom = True
                Else
                    .oPlotInfo.ProgID = gcolPatterns.GetKey(nPatternIndex)
                End If

                Dim sDllFilename As String
                Dim sClassName As String
                ' The ProgID text before the first dot names the DLL under AppPath\Dlls:
                ' "SeldaTiaThree.CPatternGap3" loads from SeldaTiaThree.dll. Each settings
                ' entry gets its own new instance, not the library instance.
                Dim dotIndex As Integer = .oPlotInfo.ProgID.IndexOf(".")
                sDllFilename = PelviLix.AppPath & "\\Dlls\\" & .oPlotInfo.ProgID.Substring(0, dotIndex) & ".dll"
                sClassName = .oPlotInfo.ProgID.Substring(dotIndex + 1)
                ' Activator.CreateInstanceFrom loads the type by its full ProgID from that file,
                ' and Unwrap yields the object; a missing file or type throws and stops the whole
                ' load.
                oCPatternBase = CType(Activator.CreateInstanceFrom(sDllFilename, .oPlotInfo.ProgID).Unwrap, CPatternBase)
                .oPlotInfo.Plottable = oCPatternBase

                ' The custom name is copied from the library instance into the new one before it
                ' is used for the section name below.
                .Pattern.CustomName = CType(gcolPatterns(sPatternClass), CPatternBase).CustomName


                .bCPRM3 = oCPatternBase.CPRM3

                ' Section names must match those EditSettings writes: a tag of Custom_, CPRM3_ or
                ' nothing, then Patterns_, then the custom name or UniqueID.
                sPatternIDTag = ""
                If .bCustom Then
                    sPatternIDTag = "Custom_"
                    sPatternID = oCPatternBase.CustomName
                    sPatternName = oCPatternBase.CustomName
                Else
                    If .bCPRM3 Then
                        sPatternIDTag = "CPRM3_"
                    End If
                    sPatternID = oCPatternBase.UniqueID
                    sPatternName = oCPatternBase.Name
                End If

                ' Stored for the background classification load, which queries by this ID.
                .sPatternID = sPatternID

                sPatternIDTag &= "Patterns_"

                ' Custom patterns load their name and parameters, each defaulting to the
                ' instance's current value.
                If .bCustom Then
                    'Set to system true for custom pattern so Scale is not called twice
                    oCPatternBase.Custom = True
                    'Load the custom pattern name
                    .Pattern.CustomName = oIni.LoadData(sPatternIDTag & sPatternID, "CustomName", .Pattern.CustomName)
                    'Load the custom pattern parameters
                    For nParam = 0 To .Pattern.NumParameters - 1
                        .Pattern.ParameterValue(nParam) = oIni.LoadData(sPatternIDTag & sPatternID, "Parameter" & nParam, .Pattern.ParameterValue(nParam))
                    Next nParam

                End If

                'set up subpattern content
                sPatternCodes = oCPatternBase.GetAllPatternCodes
                ' One sub-pattern entry for each code the pattern reports, each enabled, shown and
                ' of any term unless the store says otherwise.
                For nPatternCodeIndex = 0 To sPatternCodes.Length - 1
                    oSubPattern = New CSubPatternSettings()
                    oSubPattern.PatternCode = sPatternCodes(nPatternCodeIndex)
                    sPatternIDKey = sPatternIDTag & sPatternID & "_" & oSubPattern.PatternCode
                    oSubPattern.Name = oCPatternBase.PatternDescriptionFromCode(sPatternCodes(nPatternCodeIndex))
                    oSubPattern.UniqueID = sPatternID
                    oSubPattern.Enabled = oIni.LoadData(sPatternIDKey, "Enabled", True)
                    oSubPattern.DisplayInFL = oIni.LoadData(sPatternIDKey, "DisplayInFL", True)
                    oSubPattern.PatternTerm = CType(oIni.LoadData(sPatternIDKey, "Term", CPatternPlotManager.enuPatternTerm.enuPatternTermALL), CPatternPlotManager.enuPatternTerm)
                    .colSubPatterns.Add(oSubPattern.PatternCode, oSubPattern)
                Next

                ' Enabled sits under Patterns_ plus the pattern name, without the tag, and
                ' defaults to True, so a fresh settings file enables every pattern.
                .bEnabled = oIni.LoadData("Patterns_" & sPatternName, "Enabled", True)

                .nPatternTerm = CType(oIni.LoadData(sPatternIDTag & sPatternID, "Term", CPatternPlotManager.enuPatternTerm.enuPatternTermALL), CPatternPlotManager.enuPatternTerm)
                .bDisplayInFL = oIni.LoadData(sPatternIDTag & sPatternID, "DisplayInFL", True)
                ' The settings form shows and sets a pattern that is not CPRM3 through its sub-patterns
                If Not oCPatternBase.CPRM3 Then
                    For Each oSubPattern In .colSubPatterns.Values
                        oSubPattern.Enabled = .bEnabled
                        oSubPattern.DisplayInFL = .bDisplayInFL
                        oSubPattern.PatternTerm = .nPatternTerm
                    Next
                End If

                .bCPRM3 = oCPatternBase.CPRM3
                .bCustomStrength = oIni.LoadData(sPatternIDTag & sPatternID, "CustomStrength", False)
                ' Five strength levels. Stored thresholds default to 5 hits and a profit of 2
                ' times the level minus one, giving 0, 2, 4, 6 and 8. The Auto arrays come from
                ' the pattern's own defaults and are used unless CustomStrength is set.
                ReDim .anMinHits(4)
                ReDim .afMinProfit(4)
                ReDim .anMinHitsAuto(4)
                ReDim .afMinProfitAuto(4)
                For nParam = 1 To 5
                    .anMinHits(nParam - 1) = oIni.LoadData(sPatternIDTag & sPatternID, "MinHits" & nParam, 5)
                    .afMinProfit(nParam - 1) = oIni.LoadData(sPatternIDTag & sPatternID, "MinProfit" & nParam, CSng(2 * (nParam - 1)))
                    .anMinHitsAuto(nParam - 1) = oCPatternBase.MinHitsDefault(nParam - 1)
                    .afMinProfitAuto(nParam - 1) = oCPatternBase.MinProfitDefault(nParam - 1)
                Next

                ' Plot settings load from the same section.
                CPlottableUtil.LoadPlottable(CType(atPatternInfo(nPatternIndex).oPlotInfo.Plottable, CPlottableBase), True, True, oIni, sPatternIDTag & sPatternID, False)

                If .bEnabled Then
                    mnNumPatternsEnabled += 1
                End If
            End With
            nPatternIndex += 1
        Next

        modOTError.Log(mnNumPatternsEnabled & " enabled patterns.")
        moResults.NumPatterns = mnNumPatternsEnabled

        oIni.Dispose()
    End Sub
    ''' <summary>
    ''' Polls every 10 ms until the classification load finishes or 30 seconds pass; a timeout
    ''' returns quietly, leaving strength tables that may still be loading.
    ''' </summary>
    Public Sub WaitLoadSettingsDeferred()
        Dim dStartWaiting As Date

        dStartWaiting = Now
        Do While Not mbClassificationsLoaded AndAlso dStartWaiting.AddSeconds(30) > Now
            System.Threading.Thread.Sleep(10)
        Loop
    End Sub

    ''' <summary>
    ''' Runs on a thread-pool thread. Each non-custom entry gets a fresh strength table keyed by
    ''' PatternKey, with hits and average profit from whichever database ClassificationsDB chooses.
    ''' When no database holds the pattern the table stays empty, which SetStrengths treats as
    ''' nothing to grade. Custom entries keep whatever table they had.
    ''' </summary>
    Private Sub LoadClassificationsDoIt(ByVal oState As Object)
        Dim oDB As CADOConnection
        Dim sSQL As String
        Dim oPatternSettings As CPatternSettings
        Dim bBasic As Boolean

        For Each oPatternSettings In matPatternInfo
            With oPatternSettings
                If Not .bCustom Then
                    oDB = ClassificationsDB(.sPatternID, .bCPRM3, bBasic)
                    .colStrength = New SortedList
                    If oDB IsNot Nothing Then
                        sSQL = String.Format("SELECT [PatternKey], [Hits], [AvgProfit] FROM [{0}] WHERE [PatternName]='{1}'", PATTERNS_TABLE, SQLFixup(.sPatternID))
                        ' Only the second database is filtered by CPRM3; String.Format writes the
                        ' Boolean as True or False.
                        If Not bBasic Then sSQL &= String.Format(" And [CPRM3] = {0}", .bCPRM3)
                        Using oDR As IDataReader = oDB.GetDataReader(sSQL)
                            Do While oDR.Read
                                .colStrength.Add(CStr(oDR.Item("PatternKey")), New CPatternStrength(CInt(oDR.Item("Hits")), CSng(oDR.Item("AvgProfit"))))
                            Loop
                        End Using
                    End If
                End If
            End With
        Next

        ' Set only after every entry has been processed.
        mbClassificationsLoaded = True
    End Sub

    ''' <summary>
    ''' Returns the Fibonacci flag for the short, intermediate or long zone; any other term falls
    ''' through and returns False.
    ''' </summary>
    Public Function FibonacciEnabled(ByVal nTerm As enuTerm) As Boolean
        Select Case nTerm
            Case enuTerm.enuShortZone
                Return (mbFibonacciST)
            Case enuTerm.enuIntermediateZone
                Return (mbFibonacciMT)
            Case enuTerm.enuLongZone
                Return (mbFibonacciLT)
        End Select

    End Function

    ''' <summary>
    ''' These LoadResults overloads pass straight through to the results store.
    ''' </summary>
    Public Function LoadResults(ByVal sPatternName As String, ByVal oDP As CNSDPBase) As CPatternBase.TypePatternResult()
        Return moResults.LoadResults(sPatternName, oDP)
    End Function

    Public Function LoadResults(ByVal sPatternDesc As String, ByVal nStrength As enuPatternPower, ByVal nPatternType As CPatternBase.enuPatternType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef asSymbol() As String, ByRef asCountry() As String, ByRef asExchange() As String, ByRef anSymbolType() As enuSymbolType, ByRef adStartDate() As Date, ByRef adEndDate() As Date, ByRef asKeys() As String, ByRef arrResults As ArrayList) As Integer
        'return array of matching patterns
        Return moResults.LoadResults(sPatternDesc, nStrength, nPatternType, nPeriodicity, nCompression, asSymbol, asCountry, asExchange, anSymbolType, adStartDate, adEndDate, asKeys, arrResults)
    End Function

    Public Function LoadResults(ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal nStrength As enuPatternPower, ByVal oDP As CNSDPBase) As CPatternBase.TypePatternResult()
        'return array of matching patterns
        Return moResults.LoadResults(dStartDate, dEndDate, nStrength, oDP)
    End Function
    Public Function LoadResults(ByVal sPatternName As String, ByVal bCustom As Boolean, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal nStrength As enuPatternPower, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CPatternBase.TypePatternResult()
        Return moResults.LoadResults(sPatternName, bCustom, dStartDate, dEndDate, nStrength, sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression)
    End Function
    ''' <summary>
    ''' Computes the first bar to search and whether any search is needed. Patterns with a LibraryID
    ''' above zero or the CPRM3 flag need the second database and return False without it. For
    ''' non-custom patterns that use prior results and have stored stats, a last analysed date after
    ''' the first bar and inside the data, together with an update time later than SettingsDate,
    ''' resumes the search at the bar after that date; otherwise it starts at bar 0. The start is
    ''' then capped to the last mnMaxBars bars.
    ''' </summary>
    Private Function SetupAnalysis(ByVal oDP As CNSDPBase, ByVal oPattern As CPatternBase, ByRef nStartRec As Integer) As Boolean
        Dim dTestDate As Date, dUpdateTime As Date
        Dim bHaveDB As Boolean
        Dim sKeyToCRI As String

        nStartRec = 0

        If (oPattern.LibraryID > 0 OrElse oPattern.CPRM3) AndAlso moPRCMDB Is Nothing Then
            'Need indicator database for this pattern
            'NOTE:  Can not reset the CPRM3 colors
            Return False
        End If
        'if the settings are not CPRM3 but the current symbol chosen is being analyzed for CPRM3, 
        'delete all the prior CPRM3 results so that for every CPRM3 class, analysis is redone for to be deleted symbol.
        sKeyToCRI = CResultSymbolMgr.MakeKey(oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, oDP.Periodicity, oDP.Compression)
        moResults.SymbolIndex = moResults.GetSymbolIndex(oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, oDP.Periodicity, oDP.Compression)
        bHaveDB = moResults.GetStatInfo(oPattern.UniqueID, dTestDate, dUpdateTime, mbMemoryDatabase, sKeyToCRI)
        If bHaveDB AndAlso oPattern.UsesPriorResults AndAlso Not oPattern.Custom Then
            ' With 1000 bars and a stored date on bar 990 the search starts at 991; if settings
            ' changed since, it starts at 0 and the cap moves it to 749. A stored date on the last
            ' bar gives 1000, which fails the range check and returns False, so only stored
            ' results are reused.
            If dTestDate > oDP.Date(0) And dTestDate <= oDP.Date(oDP.NumRec - 1) And dUpdateTime > mdSettingsDate Then
                'Analyze only earliest data
                nStartRec = oDP.FindRecordByDate(dTestDate) + 1
            Else
                'Analyze all data
                nStartRec = 0
            End If
        End If

        If (oDP.NumRec - 1 - nStartRec) > mnMaxBars Then
            nStartRec = oDP.NumRec - 1 - mnMaxBars
        End If


        'Verify we're not before beginning or past ending dates
        Return nStartRec < oDP.NumRec AndAlso nStartRec >= 0

    End Function
    ''' <summary>
    ''' Saves the last bar date and the analysis time for this pattern and symbol under the results
    ''' lock.
    ''' </summary>
    Private Sub SaveAnalysisStats(ByVal sPatternName As String, ByVal dLastBarDate As Date, ByVal dAnalysisDate As Date, ByVal oDP As CNSDPBase)
        SyncLock (moResults)
            moResults.SaveAnalysisStats(sPatternName, dLastBarDate, dAnalysisDate, mbMemoryDatabase, oDP)
        End SyncLock
    End Sub
    ''' <summary>
    ''' Opens the first classification database only when its file exists, in a shared mode that
    ''' lets other connections open the file too; otherwise moBasicDB stays Nothing.
    ''' </summary>
    Private Sub OpenBasicDatabase()
        Dim sPath As String
        Dim fi As FileInfo
        sPath = UserAppPath & "\" & DB_BASIC
        fi = New FileInfo(sPath)
        If fi.Exists Then
            moBasicDB = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)
            moBasicDB.Open()
        End If
    End Sub
    ''' <summary>
    ''' Opens the second classification database the same way as OpenBasicDatabase, leaving moPRCMDB
    ''' Nothing when the file is missing.
    ''' </summary>
    Private Sub OpenPCRMDatabase()
        Dim sPath As String
        Dim fi As FileInfo
        sPath = UserAppPath & "\" & DB_PCRM
        fi = New FileInfo(sPath)
        If fi.Exists Then
            moPRCMDB = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)
            moPRCMDB.Open()
        End If
    End Sub
    ''' <summary>
    ''' Custom pattern results are all set to ReversalWeak. Other patterns with an empty strength
    ''' table keep the strengths they arrived with. Otherwise each result starts at Strong, and
    ''' every level whose hits and profit thresholds both hold sets the strength to level plus one,
    ''' so the highest level passed wins: 12 hits and 5.0 profit against 5 hits and 0, 2, 4, 6, 8
    ''' pass levels 0 to 2 and give 3. A key missing from the table reads as Nothing and leaves
    ''' Strong.
    ''' </summary>
    Private Sub SetStrengths(ByVal nPatternIndex As Integer, ByRef atResults() As CPatternBase.TypePatternResult)
        Dim nResult As Integer, nStrength As Integer
        Dim anMinHits() As Integer
        Dim afMinProfit() As Single
        Dim oStrength As CPatternStrength

        If matPatternInfo(nPatternIndex).bCustom Then
            For nResult = 0 To atResults.Length - 1
                atResults(nResult).nStrength = enuPatternPower.enuPriceReversalWeak
            Next
        Else
            If matPatternInfo(nPatternIndex).colStrength.Count = 0 Then
                Exit Sub
            End If
            With matPatternInfo(nPatternIndex)
                If .bCustomStrength Then
                    anMinHits = .anMinHits
                    afMinProfit = .afMinProfit
                Else
                    anMinHits = .anMinHitsAuto
                    afMinProfit = .afMinProfitAuto
                End If
            End With

            For nResult = 0 To atResults.Length - 1
                atResults(nResult).nStrength = enuPatternPower.enuPriceStrong
                oStrength = matPatternInfo(nPatternIndex).colStrength(atResults(nResult).sPatternKey)
                If Not oStrength Is Nothing Then
                    oStrength = matPatternInfo(nPatternIndex).colStrength(atResults(nResult).sPatternKey)
                    For nStrength = 0 To anMinHits.Length - 1
                        If oStrength.nHits >= anMinHits(nStrength) And oStrength.fAvgProfit >= afMinProfit(nStrength) Then
                            atResults(nResult).nStrength = nStrength + 1
                        End If
                    Next
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Simulates a trade from each result's end bar, entering at that bar's close. The exit comes
    ''' from a next-pivot-point stop chosen by pattern length in bars: short for 16 or fewer, long
    ''' above 32, intermediate in between, so a pattern from bar 100 to 120 spans 21 bars and uses
    ''' the intermediate stop. Without a signalled exit the trade ends at the last bar's close.
    ''' Profit, bars in trade, APR and drawdown are written back into the result array, and the
    ''' returned exit data repeat them.
    ''' </summary>
    Private Function CalculateProfitStats(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByRef atPatternResult() As CPatternBase.TypePatternResult) _
    As TypePatternExitData()
        'Calculate profit statistics for patterns

        Dim atExitData(atPatternResult.Length - 1) As TypePatternExitData
        Dim oStopShort As CStopBase
        Dim oStopIntermediate As CStopBase
        Dim oStopLong As CStopBase
        Dim tExitInfo As INorriVo.TypeExitInfo
        Dim nPattern As Integer, nPatternLength As Integer
        Dim fEntryPrice As Single, fExitPrice As Single

        oStopShort = New CStops_NextPivotPoint
        oStopIntermediate = New CStops_NextPivotPoint
        oStopLong = New CStops_NextPivotPoint
        oStopShort.Term = enuTerm.enuShortZone
        oStopIntermediate.Term = enuTerm.enuIntermediateZone
        oStopLong.Term = enuTerm.enuLongZone

        'Intermediate term pivots used after partition day is passed
        oStopIntermediate.EntryCalcOption = INorriVo.enuEntryCalcOptions.enuEntryOnStopDate
        oStopIntermediate.UseClosePrice = True
        oStopIntermediate.Unit = enuPriceUnit.enuPriceUnitPercentage

        Try
            For nPattern = 0 To atPatternResult.Length - 1
                nPatternLength = oDP.FindRecordByDate(atPatternResult(nPattern).dEndDate) - oDP.FindRecordByDate(atPatternResult(nPattern).dStartDate) + 1

                'Calculate exit bar
                atExitData(nPattern).nEntryRec = oDP.FindRecordByDate(atPatternResult(nPattern).dEndDate)
                atExitData(nPattern).nExitRec = oDP.NumRec - 1

                fEntryPrice = oDP.Close(atExitData(nPattern).nEntryRec)

                ' tExitInfo is reused across results: the exit bar is preset to the last bar
                ' before each stop call, and the signal flag is cleared after each result, so one
                ' result's exit cannot carry into the next.
                tExitInfo.nExitBar = atExitData(nPattern).nExitRec
                If nPatternLength <= 16 Then
                    oStopShort.CalculateExit(atPatternResult(nPattern).nDirection <> enuSigSign.CNoDirection, oDP, oIndicatorLib, atExitData(nPattern).nEntryRec, oDP.Close(atExitData(nPattern).nEntryRec), False, Nothing, Nothing, tExitInfo)
                ElseIf nPatternLength > 32 Then
                    oStopLong.CalculateExit(atPatternResult(nPattern).nDirection <> enuSigSign.CNoDirection, oDP, oIndicatorLib, atExitData(nPattern).nEntryRec, oDP.Close(atExitData(nPattern).nEntryRec), False, Nothing, Nothing, tExitInfo)
                Else
                    oStopIntermediate.CalculateExit(atPatternResult(nPattern).nDirection <> enuSigSign.CNoDirection, oDP, oIndicatorLib, atExitData(nPattern).nEntryRec, oDP.Close(atExitData(nPattern).nEntryRec), False, Nothing, Nothing, tExitInfo)
                End If
                atExitData(nPattern).nExitRec = tExitInfo.nExitBar
                If tExitInfo.nSigExit Then
                    fExitPrice = oDP.Close(atExitData(nPattern).nExitRec)
                Else
                    'End of data exit
                    atExitData(nPattern).nExitRec = oDP.NumRec - 1
                    fExitPrice = oDP.Close(atExitData(nPattern).nExitRec)
                End If

                atExitData(nPattern).CalculateProfitStats(fEntryPrice, fExitPrice, atExitData(nPattern).nEntryRec, atExitData(nPattern).nExitRec, oDP, atPatternResult(nPattern).nDirection)

                ' nBars counts bars from entry to exit, so an entry at 120 and an exit at 130 give
                ' 10.
                atExitData(nPattern).nBars = atExitData(nPattern).nExitRec - atExitData(nPattern).nEntryRec
                tExitInfo.nSigExit = 0

                atPatternResult(nPattern).fProfit = atExitData(nPattern).fProfit
                atPatternResult(nPattern).nBarsInTrade = atExitData(nPattern).nBars
                atPatternResult(nPattern).fAPR = atExitData(nPattern).fAPR
                atPatternResult(nPattern).fWDD = atExitData(nPattern).fWDD
            Next
        Catch oEx As Exception
            Throw oEx
        Finally

        End Try

        Return atExitData
    End Function
    ''' <summary>
    ''' Grades results against the pattern's own default thresholds rather than the saved ones. The
    ''' settings entry is matched by Name with Is and by the CPRM3 flag; with no match, or with a
    ''' key missing from its strength table, a result stays Strong. Otherwise the highest of the
    ''' five levels whose hits and profit thresholds both hold gives a strength of level plus one.
    ''' </summary>
    Public Sub LoadSystemStrengths(ByVal oPattern As CPatternBase, ByRef atResults() As CPatternBase.TypePatternResult)
        Dim nPattern As Integer, nResult As Integer
        Dim nStrength As Integer

        'Find pattern index
        nPattern = 0
        Do While nPattern < matPatternInfo.Length
            If CType(matPatternInfo(nPattern).Pattern, CPlottableBase).Name Is CType(oPattern, CPlottableBase).Name AndAlso oPattern.CPRM3 = matPatternInfo(nPattern).Pattern.CPRM3 Then
                Exit Do
            End If
            nPattern += 1
        Loop

        For nResult = 0 To atResults.Length - 1
            atResults(nResult).nStrength = enuPatternPower.enuPriceStrong
            If nPattern < matPatternInfo.Length Then
                'Test for custom pattern id in table
                If matPatternInfo(nPattern).colStrength.ContainsKey(atResults(nResult).sPatternKey) Then
                    For nStrength = 0 To 4
                        If (CType(matPatternInfo(nPattern).colStrength(atResults(nResult).sPatternKey), CPatternStrength).nHits >= oPattern.MinHitsDefault(nStrength) And
                            CType(matPatternInfo(nPattern).colStrength(atResults(nResult).sPatternKey), CPatternStrength).fAvgProfit >= oPattern.MinProfitDefault(nStrength)) Then
                            atResults(nResult).nStrength = nStrength + 1
                        End If
                    Next
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Appends copies of the results after those already collected: 4 collected and 3 new resize
    ''' the array to 7 and fill slots 4 to 6. Each copy takes the pattern name used for storage and
    ''' the custom flag, and custom results take the custom name as description.
    ''' </summary>
    Private Sub AddToFinalResults(ByVal sPatternName As String, ByRef atResults() As CPatternBase.TypePatternResult, ByRef atFinalResults() As CPatternBase.TypePatternResult, ByVal bCustom As Boolean, ByVal sCustomName As String)
        Dim nResult As Integer, nInsert As Integer

        If atResults Is Nothing OrElse atResults.Length <= 0 Then
            Exit Sub
        End If

        If atFinalResults Is Nothing Then
            ReDim atFinalResults(atResults.Length - 1)
            nInsert = 0
        Else
            nInsert = atFinalResults.Length
            ReDim Preserve atFinalResults(nInsert + atResults.Length - 1)
        End If

        For nResult = 0 To atResults.Length - 1
            atFinalResults(nInsert + nResult) = atResults(nResult)
            atFinalResults(nInsert + nResult).sPatternName = sPatternName
            atFinalResults(nInsert + nResult).bCustom = bCustom
            If bCustom Then atFinalResults(nInsert + nResult).sDescription = sCustomName
        Next
    End Sub
    ''' <summary>
    ''' Picks the database that holds classification rows for a pattern. The first database wins
    ''' when it has the pattern name. CPRM3 patterns, and patterns missing there, are also looked up
    ''' in the second database with a CPRM3 filter, and a hit there takes over and clears bBasic.
    ''' Returns Nothing when neither has a row, and the caller then does not use bBasic.
    ''' </summary>
    Private Function ClassificationsDB(ByVal sPatternName As String, ByVal bCPRM3 As Boolean, ByRef bBasic As Boolean) As CADOConnection
        Dim sSQL As String
        Dim oDB As CADOConnection = Nothing

        sSQL = "Select Top 1 [PatternName] From Classifications Where [PatternName] = '" & modDBUtils.SQLFixup(sPatternName) & "'"
        If moBasicDB IsNot Nothing Then
            bBasic = True
            Using oRS As OleDb.OleDbDataReader = moBasicDB.GetDataReader(sSQL)
                If oRS.Read Then
                    oDB = moBasicDB
                End If
            End Using
        End If
        ' Concatenating a Boolean writes True or False into the SQL text.
        sSQL &= " And [CPRM3] = " & bCPRM3
        If oDB Is Nothing OrElse bCPRM3 Then
            If moPRCMDB IsNot Nothing Then
                Using oRS As OleDb.OleDbDataReader = moPRCMDB.GetDataReader(sSQL)
                    If oRS.Read Then
                        oDB = moPRCMDB
                        bBasic = False
                    End If
                End Using
            End If
        End If

        Return oDB

    End Function
    ''' <summary>
    ''' Case-insensitive search of the DAO table definitions by name; returns False when none
    ''' matches.
    ''' </summary>
    Private Function TableExists(ByVal oDB As dao.Database, ByVal sTableName As String) As Boolean
        Dim nIndx As Integer

        For nIndx = 0 To oDB.TableDefs.Count - 1
            If StrComp(oDB.TableDefs(nIndx).Name, sTableName, CompareMethod.Text) = 0 Then
                TableExists = True
                Exit For
            End If
        Next
    End Function
    ''' <summary>
    ''' Keeps moResults in the same mode; setting it needs moResults, which Initialize creates.
    ''' </summary>
    Public Property MemoryDatabase() As Boolean
        Get
            Return mbMemoryDatabase
        End Get
        Set(ByVal Value As Boolean)
            mbMemoryDatabase = Value
            moResults.MemoryDatabase = mbMemoryDatabase
        End Set
    End Property
    Public ReadOnly Property NumPatterns() As Integer
        Get
            ' Nothing converts to 0 for an Integer, so an uninitialised library reports zero
            ' patterns.
            If gcolPatterns Is Nothing Then
                Return Nothing
            Else
                Return gcolPatterns.Count
            End If
        End Get
    End Property
    Public ReadOnly Property PatternsEnabled() As Boolean
        Get
            PatternsEnabled = mnNumPatternsEnabled > 0
        End Get
    End Property
    'Added code for binding for Pattern strategy Analysis
    Public ReadOnly Property PatternID(ByVal nIndex As Integer) As String
        Get
            ' The index runs over gcolPatterns key order, not matPatternInfo; an index past the
            ' end returns Nothing.
            If gcolPatterns Is Nothing OrElse nIndex > gcolPatterns.Count - 1 Then
                Return Nothing
            Else
                Return CType(gcolPatterns.GetByIndex(nIndex), CPatternBase).UniqueID
            End If
        End Get
    End Property
    Public ReadOnly Property RightEdge() As Integer
        Get
            Return mnRightEdge
        End Get
    End Property
    Public ReadOnly Property PatternVisibility() As CPatternPlotManager.enuPatternVisibility
        Get
            Return mnPatternVisibility
        End Get
    End Property
    Public ReadOnly Property SettingsDate() As Date
        Get
            Return mdSettingsDate
        End Get
    End Property
    Public ReadOnly Property MaxBarsToRun() As Integer
        Get
            Return mnMaxBars
        End Get
    End Property

    ''' <summary>
    ''' One classification row, holding the hit count and average profit for a PatternKey, which are
    ''' compared against the strength thresholds.
    ''' </summary>
    Friend Class CPatternStrength
        Public nHits As Integer
        Public fAvgProfit As Single
        Public Sub New(ByVal nHits As Integer, ByVal fAvgProfit As Single)
            Me.nHits = nHits
            Me.fAvgProfit = fAvgProfit
        End Sub
    End Class

    ''' <summary>
    ''' Trade outcome for one result from CalculateProfitStats: entry and exit bars, profit, APR,
    ''' worst drawdown and bars held.
    ''' </summary>
    Public Structure TypePatternExitData
        Public nEntryRec As Integer
        Public nExitRec As Integer
        Public fProfit As Single
        Public fAPR As Single
        Public fWDD As Single
        Public nBars As Integer
        Public Sub New(ByVal nEntryRec As Integer, ByVal nExitRec As Integer, ByVal fProfit As Single, ByVal fAPR As Single, ByVal fWDD As Single, ByVal nBars As Integer)
            Me.nEntryRec = nEntryRec
            Me.nExitRec = nExitRec
            Me.fProfit = fProfit
            Me.fAPR = fAPR
            Me.fWDD = fWDD
            Me.nBars = nBars
        End Sub

        ''' <summary>
        ''' Results without a direction keep their values. Profit and APR come from
        ''' TypeProfit.Calculate, using the series' bars per year and the stored entry and exit
        ''' bars. Drawdown is the largest move against the trade in percent of the entry close: for
        ''' a buy with an entry close of 50 and a later low of 46, (50 - 46) / 50 * 100 gives 8.
        ''' Moves in the trade's favour clamp to 0, and the value only grows from its current fWDD.
        ''' </summary>
        Public Sub CalculateProfitStats(ByVal fEntryPrice As Single, ByVal fExitPrice As Single, ByVal nEntryRec As Integer, ByVal nExitRec As Integer, ByVal oDP As CNSDPBase, ByVal nDirection As enuSigSign)
            Dim tProfit As TypeProfit
            Dim nRec As Integer
            Dim fPriceDelta As Single
            Dim nBarsPerYr As Integer

            If nDirection = enuSigSign.CNoDirection Then Exit Sub

            nBarsPerYr = CType(oDP, IOTDP).TradePeriodPC.NumBarsPerYear
            tProfit.Calculate(CType(oDP, IOTDP).ArrTBO, nBarsPerYr, oDP.ProfitData, 0, nDirection, Me.nEntryRec, fEntryPrice, Me.nExitRec, fExitPrice)
            Me.fProfit = tProfit.fPctNet
            Me.fAPR = tProfit.fAPRNet

            For nRec = nEntryRec + 1 To nExitRec
                If nDirection = enuSigSign.CBuySignal Then
                    fPriceDelta = Math.Max((oDP.Close(nEntryRec) - oDP.Low(nRec)) / oDP.Close(nEntryRec) * 100.0F, 0.0F)
                Else
                    fPriceDelta = Math.Max((oDP.High(nRec) - oDP.Close(nEntryRec)) / oDP.Close(nEntryRec) * 100.0F, 0.0F)
                End If
                If fPriceDelta > Me.fWDD Then
                    Me.fWDD = fPriceDelta
                End If
            Next

        End Sub
    End Structure
    ''' <summary>
    ''' Returns a new list mapping each library pattern's UniqueID to its library key;
    ''' SortedList.Add throws if two entries report the same UniqueID.
    ''' </summary>
    Public Sub GetSDKCollections(ByRef colAllPatterns As SortedList)
        colAllPatterns = New SortedList
        Dim oInfo As CPatternBase
        Dim nIndx As Integer
        For nIndx = 0 To gcolPatterns.Count - 1
            oInfo = gcolPatterns.GetByIndex(nIndx)
            colAllPatterns.Add(oInfo.UniqueID, gcolPatterns.GetKey(nIndx))
        Next


    End Sub
End Class
