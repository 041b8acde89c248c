' Runs the automatic ATS search and scores each candidate. For every hard-coded market-state
' formula and every enabled strategy, it clones the method, reduces the clone to its "Default"
' market state and one strategy, compiles it, runs it, and turns the equity curve into monthly
' scalar scores. The shared colMonthlyScalars table collects those scores by month and combination
' key. From that table the final combinations are selected and written into the original method,
' which is then saved. The other members hold the pieces: a per-period date mapping for enable
' checks, cloning by serialization, windowed statistics that are computed or reloaded from saved
' results, and several scalar formulas. The calls must run in this order: clone, keep Default, set
' formula, compile, set strategy, run, then score.
Option Strict Off
Option Explicit On

Imports System.IO
Imports CallaRo
Imports PelviLix

Partial Public Class CEquity
	Implements System.IDisposable, IDPCache

#Region "Automatic ATS Methods"

    ''' <summary>
    ''' Tests every market-state/strategy pair in turn and fills colMonthlyScalars. When the run is
    ''' cancelled it returns False before anything is selected or saved. Only the clones are changed
    ''' during the loops; oMethod itself is changed only after both loops have finished.
    ''' </summary>
    Private Function AutomaticATS_AnalyzeMarketStateStrategyCombinations_Dradefen(oMethod As CITSMethod, oDPManager As IOTDPMgr, oSignalWatch As IOTSignalWatch, colDPs As SortedList(Of String, CNSDPBase), oParameters As CEquityParameters, adSimDates As Date(), aoEquityOrders As CEquityOrder(), dOptimalF As Double, bAnyOptimizations As Boolean, oResultsFile As StreamWriter, oLogFile As StreamWriter, oScalarFile As StreamWriter, oLogScalarCalc As StreamWriter, colParam As SortedList(Of String, Single)) As Boolean
        Dim colAllScalarInfos As SortedList(Of Date, SortedList(Of String, String))
        ' Keyed by month date, then by "marketstate ChrW(1) strategy".
        ' AutomaticATS_CalculateIncrementalStats_Dradefen fills it and
        ' AutomaticATS_SelectFinalCombinations_Dradefen reads it.
        Dim colMonthlyScalars As New SortedList(Of Date, SortedList(Of String, Single))
        Dim sKey As String
        Dim oEquityRunDetails As CEquityRunDetails
        Dim aoTrades() As CTradeInfo
        Dim dStartProcess As Date = Now

        ' The formula list is fixed in code, not read from the method, so every run tests the same
        ' market states in the same order.
        Dim asMarketStatesToAnalyze As List(Of String) = AutomaticATS_LoadMarketStates()
        Dim asStrategies() As String = modUtilityMain.goProfile.GetEnabledStrategies()

        Dim colOrdersByTradeID As SortedList(Of Integer, CEquityOrder())
        Dim oEquityStat As New CEquityStatistics

        Dim oCloneMethod As CITSMethod
        Dim sErrorDescription As String
        Dim oMarketState As CITSMarketState

        For Each sMarketState In asMarketStatesToAnalyze
            If goProcess.ProcessIsCanceled Then Exit For
            ' Each market state gets a new clone, so the changes below never reach oMethod. All
            ' clones share one name, so each must be disposed before the next one is made.
            oCloneMethod = AutomaticATS_CloneMethod(oMethod)
            Try
                ' Turns off the automatic ATS flag and concurrent market states on the clone, so
                ' it runs as a plain method with one market state.
                oCloneMethod.AutomaticATS = False
                oCloneMethod.UseConcurrentMarketStates = False
                AutomaticATS_KeepDefaultMarketStateOnly(oCloneMethod)
                AutomaticATS_SetMarketState(oCloneMethod, sMarketState)
                oCloneMethod.IsProfileCustom = True
                oCloneMethod.SetLastModified(Now())
                ' A formula that fails to compile skips all strategies for that market state.
                ' Continue For still passes through the Finally, so the clone is disposed.
                If Not oCloneMethod.Compile(True, sErrorDescription) Then Continue For
                For Each sStrategy In asStrategies
                    goProcess.ProcessMajor = TL("Running '%1-%2' for strategy %3...", oMethod.Name, sMarketState, sStrategy)
                    ' Exit For leaves only the strategy loop. The market state loop and the
                    ' final selection and save check the same flag and stop as well.
                    If goProcess.ProcessIsCanceled Then Exit For
                    AutomaticATS_SetStrategy(oCloneMethod, sStrategy)
                    ' Fresh statistics and trades for each strategy, so one run's results are
                    ' never mixed into the next.
                    oEquityStat = New CEquityStatistics
                    aoTrades = Nothing
                    ' After AutomaticATS_KeepDefaultMarketStateOnly, index 0 is the Default state,
                    ' now holding the formula and the one strategy set above.
                    oMarketState = oCloneMethod.MarketStates(0)
                    oEquityRunDetails = RunMethod(oCloneMethod, oMarketState, oDPManager, oSignalWatch, colDPs, oParameters, adSimDates, aoEquityOrders, mcolEquityOrdersBytradeID, dOptimalF, False, bAnyOptimizations, "", True, False, oResultsFile, oLogFile, Nothing, Nothing, oEquityStat)
                    CalculateStat(oEquityRunDetails, oCloneMethod, oMarketState, oParameters, oEquityStat, aoTrades, colOrdersByTradeID)
                    ' ChrW(1) separates the two parts, because the formula text can contain
                    ' spaces, colons and brackets. The key uses the untrimmed list entry, so an
                    ' entry's trailing space stays part of its key.
                    sKey = sMarketState & ChrW(1) & sStrategy
                    ' Adds one scalar per month for this key. Nothing is added when the run
                    ' produced no trades.
                    AutomaticATS_CalculateIncrementalStats_Dradefen(oParameters, oCloneMethod, oMarketState, sKey, colMonthlyScalars, oEquityRunDetails, aoTrades, colParam, oLogScalarCalc)
                Next sStrategy
            Finally
                oCloneMethod?.Dispose()
            End Try
        Next sMarketState
        If goProcess.ProcessIsCanceled Then Return False
        ' The result holds the chosen combinations from the monthly scores. Next, oMethod is cut
        ' back to Default before the combinations are applied, so states left from an earlier run
        ' are replaced, not merged.
        colAllScalarInfos = AutomaticATS_SelectFinalCombinations_Dradefen(oScalarFile, colMonthlyScalars)
        AutomaticATS_KeepDefaultMarketStateOnly(oMethod)
        AutomaticATS_SetCombinations(oMethod, colAllScalarInfos)
        oMethod.Save(True, True)
    End Function

    Public Function AutomaticATS_IsMarketStateEnabledForDate(oParameters As CEquityParameters, oMethod As CITSMethod, dCurDate As Date, sMarketState As String) As Boolean
        Dim oDefaultTradePeriod As INSTradePeriodPC = goTradePeriodMgr.DefaultTP(oMethod.AutoAnalysisPeriod, 1)
        Dim oTradePeriod As INSTradePeriodPC = goTradePeriodMgr.DefaultTP(oParameters.nPeriodicity, oParameters.nCompression)
        ' Maps dCurDate to its date in the auto-analysis period, steps back one second and maps
        ' that instant to the simulation's periodicity. The check therefore uses the simulation
        ' bar just before that analysis-period date. The three functions below use the same
        ' mapping.
        Dim dMonthLastDate As Date = oTradePeriod.MakeTradeDate(oDefaultTradePeriod.MakeTradeDate(dCurDate).AddSeconds(-1))

        AutomaticATS_IsMarketStateEnabledForDate = oMethod.IsMarketStateEnabledForDate(dMonthLastDate, sMarketState)
    End Function

    Public Function AutomaticATS_IsStrategyEnabledForDate(oParameters As CEquityParameters, oMarketState As CITSMarketState, dCurDate As Date, sStrategy As String) As Boolean
        Dim oDefaultTradePeriod As INSTradePeriodPC = goTradePeriodMgr.DefaultTP(oMarketState.Method.AutoAnalysisPeriod, 1)
        Dim oTradePeriod As INSTradePeriodPC = goTradePeriodMgr.DefaultTP(oParameters.nPeriodicity, oParameters.nCompression)
        Dim dMonthLastDate As Date = oTradePeriod.MakeTradeDate(oDefaultTradePeriod.MakeTradeDate(dCurDate).AddSeconds(-1))

        AutomaticATS_IsStrategyEnabledForDate = oMarketState.IsStrategiesEnabledForDate(sStrategy, dMonthLastDate)
    End Function

    Public Function AutomaticATS_IsStrategySymbolEnabledForDate(oParameters As CEquityParameters, oMethod As CITSMethod, dCurDate As Date, sStrategy As String, sSymbol As String) As Boolean
        Dim oDefaultTradePeriod As INSTradePeriodPC = goTradePeriodMgr.DefaultTP(oMethod.AutoAnalysisPeriod, 1)
        Dim oTradePeriod As INSTradePeriodPC = goTradePeriodMgr.DefaultTP(oParameters.nPeriodicity, oParameters.nCompression)
        Dim dMonthLastDate As Date = oTradePeriod.MakeTradeDate(oDefaultTradePeriod.MakeTradeDate(dCurDate).AddSeconds(-1))

        Return oMethod.IsStrategySymbolEnabledForDate(dMonthLastDate, sStrategy, sSymbol)
    End Function

    Private Sub AutomaticATS_SetStrategiesUsedForMarketState(oParameters As CEquityParameters, oMarketState As CITSMarketState, dCurDate As Date)
        Dim oDefaultTradePeriod As INSTradePeriodPC = goTradePeriodMgr.DefaultTP(oMarketState.Method.AutoAnalysisPeriod, 1)
        Dim oTradePeriod As INSTradePeriodPC = goTradePeriodMgr.DefaultTP(oParameters.nPeriodicity, oParameters.nCompression)
        Dim dMonthLastDate As Date = oTradePeriod.MakeTradeDate(oDefaultTradePeriod.MakeTradeDate(dCurDate).AddSeconds(-1))

        ' User selection is set first, so the per-date enable call below acts on an explicit
        ' strategy list.
        oMarketState.StrategiesMethod = CITSMarketState.enuITSStrategiesMethod.enuUserSelection
        'Per the ITS the list of strategies that trade with a particular market state must exactly match the list of strategies that longside or shortside for that market state's symbol. 
        'Any strategies that disagree with the market state's longside/shortside should be set to non-trading for that market state.
        oMarketState.SetStrategiesEnabledForDate(dMonthLastDate)
    End Sub

    ''' <summary>
    ''' Each entry is "SYMBOL: formula". AutomaticATS_SetMarketState splits it at the first colon,
    ''' so a symbol must not contain a colon.
    ''' </summary>
    Private Function AutomaticATS_LoadMarketStates() As List(Of String)
        'Note: The list of market states should be sorted from narrow ranges to wide ranges.
        Dim arValues As New List(Of String)
        arValues.Add(("SPY: ((SMA(BOP(200),20) <= 0) AND ((MACD_HIST(20,60,100)>0) AND ((VTY_PRICE(20,60)<=VTY_PRICE(20,60)[1]) OR (VTY_PRICE(20,60)<=SMA(VTY_PRICE(20,60),10)))))"))
        arValues.Add("SPY: ((SMA(BOP(200),20) <= 0) AND ((MACD_HIST(10,15,90)<0) AND ((VTY_PRICE(10,25)>VTY_PRICE(10,20)[1]) OR (VTY_PRICE(10,25)>VTY_PRICE(10,25)[1])) AND (BOL_UPPER(14,1.20)>=H) AND (BOL_Middle(14,1.20)>=L)))")
        arValues.Add("SPY: SMA(BOP(200),20) <= 0")
        arValues.Add("SPY: ((SMA(BOP(20),20) > 0) AND ((MACD_HIST(20,60,100)>0) AND ((VTY_PRICE(20,60)<=VTY_PRICE(20,60)[1]) OR (VTY_PRICE(20,60)<=SMA(VTY_PRICE(20,60),10)))))")
        ' The trailing space is trimmed from the formula when it is set, but it stays in the
        ' combination key built in the main loop.
        arValues.Add("SPY: ((SMA(BOP(20),20) > 0) AND ((MACD_HIST(10,15,90)<0) AND ((VTY_PRICE(10,25)>VTY_PRICE(10,20)[1]) OR (VTY_PRICE(10,25)>VTY_PRICE(10,25)[1])) AND (BOL_UPPER(14,1.20)>=H) AND (BOL_Middle(14,1.20)>=L))) ")
        arValues.Add("SPY: (SMA(BOP(20),20) > 0)")
        arValues.Add("SPY: (MACD_HIST(20,60,100)>0) AND ((VTY_PRICE(20,60)<=VTY_PRICE(20,60)[1]) OR (VTY_PRICE(20,60)<=SMA(VTY_PRICE(20,60),10)))")
        arValues.Add("SPY: (MACD_HIST(10,15,90)<0) AND ((VTY_PRICE(10,25)>VTY_PRICE(10,20)[1]) OR (VTY_PRICE(10,25)>VTY_PRICE(10,25)[1])) AND (BOL_UPPER(14,1.20)>=H) AND (BOL_Middle(14,1.20)>=L)")
        arValues.Add("SPY: VTY_PRICE(30,10) < .007")
        arValues.Add("SPY: C < SMA(200)")
        arValues.Add("SPY: VTY_PRICE(30,10) >.014")
        arValues.Add("SPY: VTY_PRICE(30,10) >= .007 AND VTY_PRICE(30,10) <= .014")

        arValues.Add("$VIX: C>=SMA(150)")
        arValues.Add("$VIX: C<SMA(150)")

        arValues.Add("$SPX: TRII(120, 60) > 80")
        arValues.Add("$DJI: TRII(120, 60) > 80")
        arValues.Add("$SPX: CCI(12)<10")
        arValues.Add("$DJI: CCI(12)<10")
        arValues.Add("$SPX: CCI(12)>=90")
        arValues.Add("$DJI: CCI(12)>=90")
        arValues.Add("$SPX: RSI(14)>80")
        arValues.Add("$DJI: RSI(14)>80")
        arValues.Add("$SPX: RSI(14)<20")
        arValues.Add("$DJI: RSI(14)<20")

        AutomaticATS_LoadMarketStates = arValues
    End Function

    Private Function AutomaticATS_CloneMethod(oMethod As CITSMethod) As CITSMethod
        ' Every clone of a given method gets this same name. Deleting any project left under that
        ' name is required before the new CITSMethod with that name is created.
        Dim sNewMethodName As String = oMethod.Name & "-ATM3-Clone9" 'Note: ATM3 uses Clone9

        'Clean up potential left-over problem from earlier iteration (CAUSES MAJOR PROBLEMS)
        CALMEVIA.CIDE.DeleteProject(enuVBACompileProject.enuITSMethod, sNewMethodName)

        'Need to copy method to avoid loosing changes
        'Clone method
        Dim oStream As New MemoryStream
        Dim oWriter As New StreamWriter(oStream)
        Dim oReader As StreamReader

        Try
            ' The method is copied by saving it to memory and loading it back. Flush pushes
            ' buffered text into the MemoryStream, and resetting Position lets the reader start
            ' from the first byte; without these steps the reader would see no data.
            oMethod.Save(oWriter, True, True)
            oWriter.Flush()
            oStream.Position = 0

            oReader = New StreamReader(oStream)
            Try
                ' The function's return value is set here. If Save or Load throws, the exception
                ' propagates after the Finally blocks close the streams.
                AutomaticATS_CloneMethod = New CITSMethod(sNewMethodName, CITSMethod.enuITSMethodType.enuITS)
                AutomaticATS_CloneMethod.Load(oReader)
            Finally
                oReader.Close()
            End Try
        Finally
            oWriter.Close()
            oWriter = Nothing
            oStream.Close()
            oStream = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns a copy of one market state by cloning the whole method. It deletes that state from
    ''' the clone and points its Method back to oMethod before the clone is disposed. The copy then
    ''' refers to the original method, not the disposed clone.
    ''' </summary>
    Private Function AutomaticATS_CloneMarketState(oMethod As CITSMethod, oMarketState As CITSMarketState) As CITSMarketState
        Dim oCloneMethod As CITSMethod = AutomaticATS_CloneMethod(oMethod)
        AutomaticATS_CloneMarketState = oCloneMethod.GetMarketState(oMarketState.Name)
        oCloneMethod.DeleteMarketState(AutomaticATS_CloneMarketState.Name)
        AutomaticATS_CloneMarketState.Method = oMethod
        oCloneMethod.Dispose()
    End Function

    ''' <summary>
    ''' Names are collected first and deleted in a second loop, so the MarketStates collection is
    ''' not changed while it is enumerated. The name match with "Default" is case-sensitive.
    ''' </summary>
    Private Sub AutomaticATS_KeepDefaultMarketStateOnly(oMethod As CITSMethod)
        Dim asMarketStates As New List(Of String)
        Dim oMarketState, oDefaultMS As CITSMarketState

        For Each oMarketState In oMethod.MarketStates
            If oMarketState.Name = "Default" Then
                oDefaultMS = oMarketState
            Else
                asMarketStates.Add(oMarketState.Name)
            End If
        Next

        ' The check happens before any deletion, so a method with no Default state is left
        ' unchanged when the exception is thrown.
        If oDefaultMS Is Nothing Then Throw New ArgumentException("Default marketstate not found!")

        'Delete all market states except market state "Default"
        For Each sMarketState In asMarketStates
            oMethod.DeleteMarketState(sMarketState)
        Next sMarketState
    End Sub

    ''' <summary>
    ''' Splits a "SYMBOL: formula" entry at the first colon; for example, "$VIX: C&gt;=SMA(150)"
    ''' gives symbol "$VIX" and formula "C&gt;=SMA(150)". An entry with no colon makes IndexOf
    ''' return -1, and Substring(0, -1) throws. Writes to MarketStates(0), so Default must already
    ''' be the only state.
    ''' </summary>
    Private Sub AutomaticATS_SetMarketState(oMethod As CITSMethod, sSymbolMarketState As String)
        With oMethod.MarketStates(0)
            .Formula = sSymbolMarketState.Substring(sSymbolMarketState.IndexOf(":") + 1).Trim
            .Symbol = sSymbolMarketState.Substring(0, sSymbolMarketState.IndexOf(":")).Trim
        End With
    End Sub

    Private Sub AutomaticATS_SetStrategy(oMethod As CITSMethod, sStrategy As String)
        Dim oStrategyRecord As CITSMarketState.CStrategyRecord

        With oMethod.MarketStates(0)
            .StrategiesMethod = CITSMarketState.enuITSStrategiesMethod.enuUserSelection
            ' Clearing first leaves exactly one strategy record, so each run trades only the
            ' strategy under test.
            .Strategies.Clear()
            oStrategyRecord = New CITSMarketState.CStrategyRecord(sStrategy, True, True)
            .Strategies.Add(oStrategyRecord)
        End With
    End Sub

    ''' <summary>
    ''' Walks forward one analysis period at a time. For each period it computes statistics over a
    ''' window that ends at that period's mapped bar. The scalar is stored under the window end
    ''' date, or NaN when the stats fail or a filter rejects the window. Because the loop is Do/Loop
    ''' While, at least one window is always written.
    ''' </summary>
    Private Sub AutomaticATS_CalculateIncrementalStats(oParameters As CEquityParameters, dStartDate As Date, dMinStartDate As Date, oMethod As CITSMethod, oMarketState As CITSMarketState, sStrategy As String, sSymbol As String, colScalarStats As SortedList(Of Date, List(Of CScalarStatInfo)), oEquityRunDetails As CEquityRunDetails, aoTrades As CTradeInfo(), colTradesByTradeId As SortedList(Of Integer, CEquityOrder()), colParam As SortedList(Of String, Single), oLogScalarCalc As StreamWriter)
        Dim oTradePeriod As INSTradePeriodPC = goTradePeriodMgr.DefaultTP(oMethod.AutoAnalysisPeriod, 1)
        Dim oCurTradePeriod As INSTradePeriodPC = goTradePeriodMgr.DefaultTP(oParameters.nPeriodicity, oParameters.nCompression)
        Dim dMonthStartDateNext As Date = oTradePeriod.MakeTradeDate(dStartDate)
        ' The first window end is the simulation bar just before the analysis-period date that
        ' MakeTradeDate gives for dStartDate, the same mapping as in the enable checks.
        Dim dMonthLastDateNext As Date = oCurTradePeriod.MakeTradeDate(dMonthStartDateNext.AddSeconds(-1))
        Dim dMonthFirstDate As Date
        Dim oEquityStat As CEquityStatistics
        Dim fScalar As Single
        Dim aoList As List(Of CScalarStatInfo)
        Dim bFound As Boolean

        ' The window either grows from dMinStartDate or slides with a length of AutoAnalysisBars
        ' bars. A sliding start is never earlier than dMinStartDate.
        If oMethod.AutoAnalysisUseAllPriorData Then
            dMonthFirstDate = dMinStartDate
        Else
            dMonthFirstDate = oCurTradePeriod.DateBarsAfter(dMonthLastDateNext, -oMethod.AutoAnalysisBars)
            If dMonthFirstDate < dMinStartDate Then dMonthFirstDate = dMinStartDate
        End If

        Do
            Dim dScalarStartDate As Date = dMonthFirstDate
            Dim dScalarEndDate As Date = dMonthLastDateNext

            'Note: There was a bug causing negative days between entry/exit dates to appear in the log. Avoid future ones!
            oEquityStat = New CEquityStatistics
            If Not AutomaticATS_CalculateStats(oMethod, oEquityRunDetails, dScalarStartDate, dScalarEndDate, oParameters, oEquityStat, aoTrades, colTradesByTradeId) Then
                fScalar = Single.NaN
            Else
                Dim bPassedFilters As Boolean = True

                ' The percent limits are divided by 100 to match the fractional statistics; for
                ' example, fWorstTrade = 15 allows a largest loss up to 0.15. Each filter is
                ' applied only while the earlier ones have passed.
                If oParameters.bWorstTrade Then bPassedFilters = oEquityStat.fLargestLossOnEquity <= oParameters.fWorstTrade / 100.0!
                If bPassedFilters And oParameters.bWorstDrawdown Then bPassedFilters = oEquityStat.fMaxDrawDownPercent <= oParameters.fWorstDrawdown / 100.0!
                If bPassedFilters And oParameters.bProfitFactor Then bPassedFilters = oEquityStat.fProfitFactor >= oParameters.fProfitFactor
                If bPassedFilters And oParameters.bReturnDrawdownRatio Then bPassedFilters = oEquityStat.fReturnDrawDownRatio >= oParameters.fReturnDrawdownRatio
                If aoTrades IsNot Nothing AndAlso bPassedFilters Then
                    fScalar = AutomaticATS_CalculateScalar(oMethod, oEquityRunDetails, aoTrades, dScalarStartDate, dScalarEndDate, colParam, oLogScalarCalc)
                Else
                    fScalar = Single.NaN
                End If
            End If


            ' Window results are grouped under their end date. A list is created the first time a
            ' date is seen. Entries are always appended, so one date can hold entries for many
            ' market states, strategies and symbols.
            If Not colScalarStats.TryGetValue(dMonthLastDateNext, aoList) Then
                aoList = New List(Of CScalarStatInfo)
                colScalarStats.Add(dMonthLastDateNext, aoList)
            End If

            For Each oScalar As CScalarStatInfo In aoList
                bFound = oScalar.StartDate = dScalarStartDate AndAlso oScalar.MarketState = If(oMarketState Is Nothing, String.Empty, oMarketState.Name) AndAlso oScalar.Strategy = sStrategy AndAlso oScalar.Symbol = sSymbol
                If bFound Then
                Else
                End If
            Next

            aoList.Add(New CScalarStatInfo(dScalarStartDate, dScalarEndDate, If(oMarketState Is Nothing, String.Empty, oMarketState.Name), sStrategy, sSymbol, fScalar))

            ' Moves the window end forward. Two NextTradeDate steps in the analysis period are
            ' followed by a one-second step back, and the result is mapped to a simulation bar,
            ' the same way the first end was derived.
            dMonthLastDateNext = oTradePeriod.NextTradeDate(dMonthLastDateNext)
            dMonthLastDateNext = oCurTradePeriod.MakeTradeDate(oTradePeriod.NextTradeDate(dMonthLastDateNext).AddSeconds(-1))

            ' Only a sliding window moves its start. With all prior data, the start stays at
            ' dMinStartDate.
            If oMethod.AutoAnalysisUseAllPriorData = False Then
                dMonthFirstDate = oCurTradePeriod.DateBarsAfter(dMonthLastDateNext, -oMethod.AutoAnalysisBars)
                If dMonthFirstDate < dMinStartDate Then dMonthFirstDate = dMinStartDate
            End If
        Loop While dMonthLastDateNext < oEquityRunDetails.adSimDates(oEquityRunDetails.adSimDates.Length - 1)
    End Sub

    ''' <summary>
    ''' Fills oStat for the bars between dStartDate and dEndDate. It returns False when there is no
    ''' equity or the start date is earlier than every simulation date. adSimDates must be sorted
    ''' ascending and aligned index by index with afEquity.
    ''' </summary>
    Private Function AutomaticATS_CalculateStats(oMethod As CITSMethod, oEquity As CEquityRunDetails, dStartDate As Date, dEndDate As Date, oParameters As CEquityParameters, oStat As CEquityStatistics, aoTrades As CTradeInfo(), colTradesByTradeId As SortedList(Of Integer, CEquityOrder())) As Boolean
        Dim afEquity As Single() = oEquity.afEquity
        If afEquity Is Nothing OrElse afEquity.Length = 0 Then Return False

        ' A failed BinarySearch returns the complement of the insertion point. Not(result) - 1 is
        ' the index of the nearest earlier date. For dates {Jan 1, Jan 2, Jan 5}, a search for Jan
        ' 3 returns -3, Not gives 2, and the index used is 1 (Jan 2). A date after the last one
        ' maps to the last index.
        Dim nPosAtDateStart As Integer = Array.BinarySearch(Of Date)(oEquity.adSimDates, dStartDate)
        Dim nPosAtDateEnd As Integer

        If nPosAtDateStart < 0 Then
            'Data point not found, use location of nearest smaller date.
            nPosAtDateStart = (Not nPosAtDateStart) - 1
        End If

        nPosAtDateEnd = Array.BinarySearch(Of Date)(oEquity.adSimDates, dEndDate)
        If nPosAtDateEnd < 0 Then
            'Data point not found, use location of nearest smaller date.
            nPosAtDateEnd = (Not nPosAtDateEnd) - 1
        End If

        ' A negative index here means the date lies before the first simulation date. There is no
        ' earlier bar to use, so the window is rejected.
        If nPosAtDateStart < 0 OrElse nPosAtDateEnd < 0 Then
            Return False
        Else
            oStat.dblStartingEquity = oEquity.afEquity(nPosAtDateStart)
            oStat.dblEndingEquity = oEquity.afEquity(nPosAtDateEnd)

            CalculateProfitRelated(oParameters, oEquity, dStartDate, dEndDate, colTradesByTradeId, oStat)
            CalculateMaxDrawDown(afEquity, oEquity.adSimDates, dStartDate, dEndDate, oStat)

            With oStat
                'Calculate from new data
                If .dblStartingEquity <> 0 Then
                    ' ROI is a fraction of the starting equity; for example, 100 to 112 gives
                    ' 0.12. It is left unset when the starting equity is zero.
                    .dblNetProfit = .dblEndingEquity - .dblStartingEquity
                    .fROI = .dblNetProfit / .dblStartingEquity
                End If
                ' The average win and loss values come from the whole run in oEquity, not only
                ' from this window.
                .dblAvgLossPercent = Math.Abs(oEquity.dAvgLoss)
                .dblAvgWinPercent = oEquity.dAvgProfit
                If Not .nNumberOfTrades = 0 Then
                    .dblAvgGainDollar = .dblNetProfit / .nNumberOfTrades
                End If
                If Not oEquity.dAvgLoss = 0 Then
                    .fWinLossRatio = .dblAvgWinPercent / .dblAvgLossPercent
                End If
                ' Each ratio is computed only when its divisor is nonzero, so an empty or flat
                ' window leaves these fields at their earlier values.
                If Not .fMaxDrawDownPercent = 0.0# Then
                    .fReturnDrawDownRatio = .fROI / .fMaxDrawDownPercent
                End If

                'Percentage of Time Invested
                .fAvgInvestedPercent = CalculateAvgInvestedPercent(oEquity)
            End With

            'Return True as no error has occurred
            Return True
        End If
    End Function

    ''' <summary>
    ''' Rebuilds the same window sequence as AutomaticATS_CalculateIncrementalStats, starting from
    ''' adSimDates(0), and looks up saved scalars to reuse for this market state, strategy and
    ''' symbol. Matches are collected first and copied into colScalarStats only after every window
    ''' is found. One missing window returns False and adds nothing.
    ''' </summary>
    Private Function AutomaticATS_LoadIncrementalStats(oParameters As CEquityParameters, adSimDates As Date(), dMinStartDate As Date, oMethod As CITSMethod, oMarketState As CITSMarketState, sStrategy As String, sSymbol As String, colSavedScalarStats As SortedList(Of Date, List(Of CScalarStatInfo)), colScalarStats As SortedList(Of Date, List(Of CScalarStatInfo))) As Boolean
        Dim aoScalarsToCopy As New List(Of CScalarStatInfo)
        Dim dMonthFirstDate As Date
        Dim dMonthStartDateNext As Date
        Dim dMonthLastDateNext As Date
        Dim oTradePeriod As INSTradePeriodPC = goTradePeriodMgr.DefaultTP(oMethod.AutoAnalysisPeriod, 1)
        Dim oCurTradePeriod As INSTradePeriodPC = goTradePeriodMgr.DefaultTP(oParameters.nPeriodicity, oParameters.nCompression)
        Dim aoScalars As List(Of CScalarStatInfo)
        Dim oScalarInfoToCopy As CScalarStatInfo

        ' The window ends and starts must follow the same rules as the calculation that saved
        ' them, or the date lookups below will not match.
        dMonthStartDateNext = oTradePeriod.MakeTradeDate(adSimDates(0))
        dMonthLastDateNext = oCurTradePeriod.MakeTradeDate(dMonthStartDateNext.AddSeconds(-1))

        If oMethod.AutoAnalysisUseAllPriorData Then
            dMonthFirstDate = dMinStartDate
        Else
            dMonthFirstDate = oCurTradePeriod.DateBarsAfter(dMonthLastDateNext, -oMethod.AutoAnalysisBars)
            If dMonthFirstDate < dMinStartDate Then dMonthFirstDate = dMinStartDate
        End If

        Do
            If Not colSavedScalarStats.TryGetValue(dMonthLastDateNext, aoScalars) Then
                'Did not find collection collection in dictionary
                Return False
            Else
                oScalarInfoToCopy = Nothing
                For Each oScalarInfo In aoScalars
                    ' A saved entry must match the window start exactly, as well as the
                    ' market-state name (empty when there is no market state), the strategy and
                    ' the symbol.
                    If oScalarInfo.StartDate = dMonthFirstDate Then
                        If oScalarInfo.MarketState = If(oMarketState Is Nothing, String.Empty, oMarketState.Name) AndAlso oScalarInfo.Strategy = sStrategy AndAlso oScalarInfo.Symbol = sSymbol Then
                            oScalarInfoToCopy = oScalarInfo
                            Exit For
                        End If
                    End If
                Next

                If oScalarInfoToCopy Is Nothing Then
                    Return False
                End If

                ' Moves the entry's end date to the current window end before the entry is used to
                ' key colScalarStats.
                If oScalarInfoToCopy.EndDate <> dMonthLastDateNext Then oScalarInfoToCopy.EndDate = dMonthLastDateNext
                aoScalarsToCopy.Add(oScalarInfoToCopy)

                dMonthLastDateNext = oTradePeriod.NextTradeDate(dMonthLastDateNext)
                dMonthLastDateNext = oCurTradePeriod.MakeTradeDate(oTradePeriod.NextTradeDate(dMonthLastDateNext).AddSeconds(-1))

                If oMethod.AutoAnalysisUseAllPriorData = False Then
                    dMonthFirstDate = oCurTradePeriod.DateBarsAfter(dMonthLastDateNext, -oMethod.AutoAnalysisBars)
                    If dMonthFirstDate < dMinStartDate Then dMonthFirstDate = dMinStartDate
                End If
            End If
        Loop While dMonthLastDateNext < adSimDates(adSimDates.Length - 1)

        For Each oScalarToCopy In aoScalarsToCopy
            If Not colScalarStats.TryGetValue(oScalarToCopy.EndDate, aoScalars) Then
                aoScalars = New List(Of CScalarStatInfo)
                colScalarStats.Add(oScalarToCopy.EndDate, aoScalars)
            End If

            aoScalars.Add(oScalarToCopy)
        Next oScalarToCopy

        Return True
    End Function
    ''' <summary>
    ''' Scores one combination over expanding calendar-month windows, not trade periods. Trace for a
    ''' first simulation date of 15 Mar: the start becomes 1 Apr, and the first window runs to 1 May
    ''' and is stored under 1 May. Later windows keep the 1 Apr start and end on 1 Jun, 1 Jul and so
    ''' on. Each key is the first day of a month.
    ''' </summary>
    Private Sub AutomaticATS_CalculateIncrementalStats_Dradefen(oParameters As CEquityParameters, oMethod As CITSMethod, oMarketState As CITSMarketState, sKey As String, colScalarStats As SortedList(Of Date, SortedList(Of String, Single)), oEquityRunDetails As CEquityRunDetails, aoTrades As CTradeInfo(), colParam As SortedList(Of String, Single), oLogScalarCalc As StreamWriter)
        Dim dMonthStartDateNext As Date
        Dim dMonthLastDateNext As Date
        Dim dMonthFirstDate As Date
        Dim fScalar As Single

        ' With no trades there is nothing to score, and no month entries are added for this key.
        If aoTrades Is Nothing Then Return

        ' Step back one day, then go to the first day of that month and add one month. When the
        ' simulation starts on the 1st of a month, the window starts in that same month.
        dMonthLastDateNext = oEquityRunDetails.adSimDates(0).AddDays(-1)
        dMonthStartDateNext = dMonthLastDateNext.AddDays(1 - dMonthLastDateNext.Day)
        dMonthLastDateNext = dMonthStartDateNext.AddMonths(1)
        dMonthFirstDate = dMonthLastDateNext.AddMonths(1)

        Do
            ' dMonthLastDateNext is not changed inside the loop, so every window starts on the
            ' same date and only its end moves forward.
            fScalar = AutomaticATS_CalculateScalar(oMethod, oEquityRunDetails, aoTrades, dMonthLastDateNext, dMonthFirstDate, colParam, oLogScalarCalc)
            If Not colScalarStats.ContainsKey(dMonthFirstDate) Then
                colScalarStats.Add(dMonthFirstDate, New SortedList(Of String, Single))
            End If
            ' SortedList.Add throws if this key already exists for the month. Every
            ' market-state/strategy pair must therefore be scored only once per run.
            colScalarStats(dMonthFirstDate).Add(sKey, fScalar)
            dMonthStartDateNext = dMonthFirstDate

            ' Add a day, add a month, take a day back. From 1 May this gives 2 May, then 2 Jun,
            ' then 1 Jun, the next month's first day.
            dMonthStartDateNext = dMonthStartDateNext.AddDays(1)
            dMonthStartDateNext = dMonthStartDateNext.AddMonths(1)
            dMonthFirstDate = dMonthStartDateNext.AddDays(-1)
        Loop While dMonthFirstDate < oEquityRunDetails.adSimDates(oEquityRunDetails.adSimDates.Length - 1)
    End Sub

    Private Function AutomaticATS_CalculateScalar(oMethod As CITSMethod, oEquityRunDetails As CEquityRunDetails, aoTrades As CTradeInfo(), dStartDate As Date, dEndDate As Date, colParam As SortedList(Of String, Single), oLogScalarCalc As StreamWriter) As Single
        ' No trades or no equity gives a score of 0.0 for every scalar method.
        If aoTrades Is Nothing OrElse aoTrades.Length = 0 OrElse oEquityRunDetails Is Nothing OrElse oEquityRunDetails.afEquity Is Nothing OrElse oEquityRunDetails.afEquity.Length = 0 Then
            Return 0.0!
        Else
            Select Case oMethod.ScalarMethod
                ' enuInvalid, and any method not listed here, selects nothing, so the function
                ' returns the default Single value 0.
                Case CITSMethod.enuScalarMethod.enuInvalid
                Case CITSMethod.enuScalarMethod.enuHR
                    Return AutomaticATS_CalculateScalarHR(aoTrades, dStartDate, dEndDate)
                Case CITSMethod.enuScalarMethod.enuECGainPercent
                    Return AutomaticATS_CalculateScalarECGainPercent(oEquityRunDetails, dStartDate, dEndDate)
                Case CITSMethod.enuScalarMethod.enuOVConsistency
                    Return AutomaticATS_CalculateScalarConsistency(oEquityRunDetails, dStartDate, dEndDate)
                Case CITSMethod.enuScalarMethod.enuOVStability
                    Return AutomaticATS_CalculateScalarStability(oEquityRunDetails, dStartDate, dEndDate)
                Case CITSMethod.enuScalarMethod.enuMark1
                    Return AutomaticATS_CalculateScalarMark1(oEquityRunDetails.adSimDates, oEquityRunDetails.afEquity, aoTrades, dStartDate, dEndDate)
                Case CITSMethod.enuScalarMethod.enuMark2
                    Return AutomaticATS_CalculateScalarMark2(oMethod, oEquityRunDetails.adSimDates, oEquityRunDetails.afEquity, aoTrades, dStartDate, dEndDate, colParam, oLogScalarCalc)
                Case CITSMethod.enuScalarMethod.enuDradefen
                    Return AutomaticATS_CalculateScalarDradefen(oMethod, oEquityRunDetails.adSimDates, oEquityRunDetails.afEquity, aoTrades, dStartDate, dEndDate, colParam)
            End Select
        End If
    End Function

    ''' <summary>
    ''' Hit rate: the share of trades whose entry and exit both fall inside the inclusive date
    ''' range. A trade with zero net profit counts as a winner.
    ''' </summary>
    Private Function AutomaticATS_CalculateScalarHR(aoTrades As CTradeInfo(), dStartDate As Date, dEndDate As Date) As Single
        Dim nTrades As Integer
        Dim nWinningTrades As Integer
        Dim oTrade As CTradeInfo
        Dim fWinningPct As Single

        For Each oTrade In aoTrades
            If oTrade.dEntryDate >= dStartDate AndAlso oTrade.dEntryDate <= dEndDate AndAlso oTrade.dExitDate >= dStartDate AndAlso oTrade.dExitDate <= dEndDate Then
                nTrades += 1
                If oTrade.dblNetProfit >= 0 Then nWinningTrades += 1
            End If
        Next

        If nTrades > 0 Then
            ' Below ten trades the ratio is scaled by trades/10. With 3 wins out of 4 trades, 0.75
            ' × 0.4 = 0.3. With 20 trades and 15 wins the score is simply 0.75.
            If nTrades >= 10 Then
                fWinningPct = CType(nWinningTrades / nTrades, Single)
            Else
                'Less than 10 trades, decrease score by declining popularity of strategy with less than 10 trades
                fWinningPct = CType(nWinningTrades / nTrades, Single) * nTrades / 10.0!
            End If
            Return fWinningPct
        Else
            Return 0.0!
        End If
    End Function

    ''' <summary>
    ''' Equity gain over the window as a fraction, not a percent: 100 to 110 returns 0.1. Zero or
    ''' negative starting equity returns 0.
    ''' </summary>
    Private Function AutomaticATS_CalculateScalarECGainPercent(oEquityRunDetails As CEquityRunDetails, dStartDate As Date, dEndDate As Date) As Single
        Dim nStartEquity As Single
        Dim nEndEquity As Single
        Dim i As Integer
        Dim nStartPos As Integer
        Dim nEndPos As Integer

        'Find start point
        nStartPos = -1 'array position of start point
        nEndPos = -1 'array positiom of end point

        ' The start is the first bar on or after dStartDate. When every bar is earlier, the score
        ' is 0.
        For i = 0 To oEquityRunDetails.adSimDates.Length - 1
            If oEquityRunDetails.adSimDates(i) < dStartDate Then
                'Not found yet
            Else
                nStartPos = i
                Exit For
            End If
        Next i

        If nStartPos < 0 Then
            'No start date found, return 0.0#
            Return 0.0!
        Else
            ' The end defaults to the last bar. Otherwise it is the first bar on or after
            ' dEndDate, so it can lie one bar past the end date. When the start is already the
            ' last bar, start and end are the same bar and the gain is 0.
            nEndPos = oEquityRunDetails.adSimDates.Length - 1

            For i = nStartPos + 1 To oEquityRunDetails.adSimDates.Length - 1
                If oEquityRunDetails.adSimDates(i) < dEndDate Then
                    'Not found yet
                Else
                    nEndPos = i
                    Exit For
                End If
            Next i

            nStartEquity = oEquityRunDetails.afEquity(nStartPos)
            nEndEquity = oEquityRunDetails.afEquity(nEndPos)

            If nStartEquity > 0.0 Then
                Return (nEndEquity - nStartEquity) / nStartEquity
            Else
                Return 0.0#
            End If
        End If
    End Function

    ''' <summary>
    ''' The share of months in the range where equity rose. Each month runs from its first in-range
    ''' bar to the first bar of the next month; for example, 9 rising months out of 12 gives 0.75.
    ''' With no bar in range the score is 0.
    ''' </summary>
    Private Shared Function AutomaticATS_CalculateScalarConsistency(oEquityRunDetails As CEquityRunDetails, dStartDate As Date, dEndDate As Date) As Single
        Dim nPrevMonths As Integer
        Dim nStartMonthPos As Integer = -1
        Dim nEndMonthPos As Integer

        Dim nMonthsProfit As Integer

        Dim nLastEquity As Single
        Dim dStartDateMonth As Date

        With oEquityRunDetails
            If (.afEquity Is Nothing OrElse .afEquity.Count = 0) Then Return 0.0!

            For nPos = 0 To .adSimDates.Length - 1
                If .adSimDates(nPos) < dStartDate Then
                    'Not found yet
                Else
                    If .adSimDates(nPos) > dEndDate Then
                    Else
                        If nStartMonthPos = -1 Then
                            'Found first date in range, initialize it
                            nStartMonthPos = nPos

                            'Set starting point
                            nLastEquity = .afEquity(nPos)
                            dStartDateMonth = .adSimDates(nPos)
                        End If

                        nEndMonthPos = nPos

                        ' Only the month number is compared, not the year. The anchor resets at
                        ' each change, so the next month is measured from this bar.
                        If .adSimDates(nPos).Month <> dStartDateMonth.Month Then
                            'Found new month, check if previous month equity went up. 
                            nPrevMonths = nPrevMonths + 1
                            If .afEquity(nPos) > .afEquity(nStartMonthPos) Then
                                nMonthsProfit = nMonthsProfit + 1
                            End If
                            nStartMonthPos = nPos
                            dStartDateMonth = .adSimDates(nPos)
                        End If
                    End If
                End If
            Next
            ' The final partial month counts only when more than ten bars follow its anchor. A
            ' last month with 8 trailing bars is ignored; one with 12 is scored like a full month.
            If nEndMonthPos > nStartMonthPos + 10 Then
                'End of array reached, leftover days evaluated as full month
                nPrevMonths = nPrevMonths + 1
                If .afEquity(nEndMonthPos) > .afEquity(nStartMonthPos) Then
                    nMonthsProfit = nMonthsProfit + 1
                End If
            End If
        End With

        ' With no completed month the division is skipped and 0 is returned.
        If nPrevMonths > 0 Then
            Return CType(nMonthsProfit / nPrevMonths, Single)
        Else
            Return 0.0!
        End If
    End Function

#End Region

End Class
