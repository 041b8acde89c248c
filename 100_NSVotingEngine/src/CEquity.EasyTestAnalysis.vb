' Runs the symbol-strategy pass of an automatic analysis. It takes the strategies that are in the
' profile and usable in any market state of a compiled clone of the method, loads their orders and
' groups them into symbol-strategy pairs. Each pair is simulated alone on a percent-of-equity
' allocation; scalar stats are computed, trades are logged, and the results go to the results
' database before final selection and reporting. Stats are kept in a list keyed by end date, and
' the database tables are shared through the same method, stat id and pair setting filter.
' Previously saved results are loaded first so that pairs can be skipped when
' AutomaticATS_LoadIncrementalStats returns True.
Option Strict Off
Option Explicit On

Imports NSVotingEngine
Imports CallaRo
Imports PelviLix
Imports dao
Imports System.IO
Imports VB = Microsoft.VisualBasic

Namespace Global.NSVotingEngine
Partial Public Class CEquity
	Implements System.IDisposable, IDPCache
#Region "Member Variables"

#End Region

#Region "Easy Test Analysis"

    ''' <summary>
    ''' Builds a CSV path under the user app path, product name and Log folder from the profile
    ''' name, method name, report type label and scalar method name, e.g. enuSymbolStrategy gives
    ''' "..._Automatic__Report_SymbolStrategy_&lt;scalar name&gt;.csv"; any report type other than
    ''' the three tested maps to "SymbolMSStrategy".
    ''' </summary>
    Public Shared Function AutomaticATS_GetSummaryReportFileName(ByVal sMethodName As String, ByVal nScoringMethod As CITSMethod.enuScalarMethod, ByVal nReportType As CITSMethod.enuAutoOptimizeFor) As String
        Return modAppUtils.UserAppPath & "\" & CITSManager.Instance.ProductName & "\Log" & "\" & goProfile.Name & "_" & sMethodName & "_Automatic__Report_" & _
            If(nReportType = CITSMethod.enuAutoOptimizeFor.enuMarketStateStrategy, "MarketStateStrategy", If(nReportType = CITSMethod.enuAutoOptimizeFor.enuSymbolStrategy, "SymbolStrategy", If(nReportType = CITSMethod.enuAutoOptimizeFor.enuIntersectMarketStateStrategySymbol, "Both", "SymbolMSStrategy"))) & "_" & CITSMethod.ScalarMethodName(nScoringMethod) & ".csv"
    End Function

    ''' <summary>
    ''' Uses the same folder and type label as the summary name, but takes the scalar name from
    ''' oMethod.ScalarMethod and inserts "_Score", plus "Calc" when bCalcReport is True, e.g.
    ''' "..._Automatic__Both_ScoreCalc_&lt;scalar name&gt;.csv".
    ''' </summary>
    Private Shared Function AutomaticATS_GetScoreReportFileName(ByVal oMethod As CITSMethod, ByVal nReportType As CITSMethod.enuAutoOptimizeFor, ByVal bCalcReport As Boolean) As String
        Return modAppUtils.UserAppPath & "\" & CITSManager.Instance.ProductName & "\Log" & "\" & goProfile.Name & "_" & oMethod.Name & "_Automatic__" & _
            If(nReportType = CITSMethod.enuAutoOptimizeFor.enuMarketStateStrategy, "MarketStateStrategy", If(nReportType = CITSMethod.enuAutoOptimizeFor.enuSymbolStrategy, "SymbolStrategy", If(nReportType = CITSMethod.enuAutoOptimizeFor.enuIntersectMarketStateStrategySymbol, "Both", "SymbolMSStrategy"))) & "_Score" & If(bCalcReport, "Calc", String.Empty) & "_" & CITSMethod.ScalarMethodName(oMethod.ScalarMethod) & ".csv"
    End Function

    Public Shared Sub AutomaticATS_ShowSummaryReport(ByVal oMethod As CITSMethod, ByVal nReportType As CITSMethod.enuAutoOptimizeFor)

    End Sub

    '-----------------------------------------------------------------------------------------------------------

    Private Sub AutomaticATS_AnalyzeStrategySymbolCombinations(ByVal oMethod As CITSMethod, ByVal bRightEdge As Boolean, ByVal oDPManager As IOTDPMgr, ByVal oSignalWatch As IOTSignalWatch, ByVal colDPs As SortedList(Of String, CNSDPBase), ByVal oParameters As CEquityParameters, ByVal dMinStartDate As Date, ByVal adSimDatesATM3() As Date, ByVal adSimDatesForwardTest() As Date, ByVal aoEquityOrdersOrig() As CEquityOrder, ByVal dOptimalFOrig As Double, ByVal bAnyOptimizations As Boolean, ByVal oResultsFile As StreamWriter, ByVal oLogFile As StreamWriter, ByVal oScalarFile As StreamWriter, ByVal oLogScalarCalc As StreamWriter, ByVal oAutomaticTradesFiles As StreamWriter, ByVal colParam As SortedList(Of String, Single), ByRef colScalarStats As SortedList(Of Date, List(Of CScalarStatInfo)), ByVal bSetMethod As Boolean)
        Dim dStartTime As Date = Now
        Dim goBrokerEnabled As Boolean = True
        Dim oMethodTempSym As CITSMethod
        Dim oRunDetailsNoFilter As CEquityRunDetails
        Dim ePct As INSTradePeriodPC
        Dim aoSimEquityOrders() As CEquityOrder = Nothing
        ' Case-insensitive set of strategy names that are in the profile and, for market states
        ' using user selection, explicitly enabled there.
        Dim setValidStrategies As New SortedSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Dim setStrategiesInATS As New SortedSet(Of String)(StringComparer.OrdinalIgnoreCase)
        ' Keyed by symbol, a NUL character, then strategy, so "AB"+"C" and "A"+"BC" stay distinct;
        ' being sorted, pairs are simulated in symbol-first key order.
        Dim dicPairs As New SortedDictionary(Of String, CSymbolStrategyOrders)(StringComparer.OrdinalIgnoreCase)
        Dim oTempMarketState As CITSMarketState
        Dim listSimulations As New List(Of CSimulationMethodBase)
        Dim dicTradesByTradeID As SortedList(Of Integer, CEquityOrder())
        Dim oPair As CSymbolStrategyOrders
        Dim sPairKey As String
        Dim colScalarStatsTemp As SortedList(Of Date, List(Of CScalarStatInfo))
        Dim bAutoResults As Boolean = False
        ' Empty filter list, so SortEquityOrders gets no compare fields.
        Dim oFilters(-1) As CallaRo.typePortSimCompareField

        ' Both date arrays must be non-empty: adSimDatesForwardTest(0) is read for every pair, and
        ' the ATM3 dates size the equity arrays.
        If adSimDatesForwardTest.Length = 0 OrElse adSimDatesATM3.Length = 0 Then
            'nothing to calculate - shouldn't happen
            oLogFile.WriteLine("Can't run Automatic ATM (MarketState-Strategy) - invalid test period boundaries.")
            Exit Sub
        End If

        oAutomaticTradesFiles.WriteLine("""MarketState"",""MSSymbol"",""Strategy"",""Symbol"",""EntryDate"",""ExitDate"",""NumBars"",""EntryPrice"",""NetProfit"",""NumShares""")

        ' The ByRef output is replaced here, so the caller only sees entries added during this run
        ' by the load or calculate stats calls.
        colScalarStats = New SortedList(Of Date, List(Of CScalarStatInfo))

        ' Previously saved symbol-strategy results for this method and scalar stat, grouped by end
        ' date.
        colScalarStatsTemp = AutomaticATS_LoadAutoResults(oMethod, bRightEdge, CITSMethod.enuAutoOptimizeFor.enuSymbolStrategy)

        ePct = goTradePeriodMgr.DefaultTP(oParameters.nPeriodicity, oParameters.nCompression)

        Dim asEnabledStrategies As String() = goProfile.GetEnabledStrategies
        ' The clone, with AutomaticATS switched off, is what gets compiled and later passed to the
        ' stats calculation; the Finally block restores the flag and disposes it.
        oMethodTempSym = AutomaticATS_CloneMethod(oMethod)
        oMethodTempSym.AutomaticATS = False
        Try
            oMethodTempSym.Compile()
            For Each oTempMarketState In oMethodTempSym.MarketStates
                For Each oRecord In oTempMarketState.Strategies
                    If Not oRecord.InProfile Then Continue For
                    ' Market states that use user selection only contribute strategies they have
                    ' enabled; other market states take every in-profile strategy.
                    If oTempMarketState.StrategiesMethod = CITSMarketState.enuITSStrategiesMethod.enuUserSelection AndAlso Not oTempMarketState.IsStrategyEnabled(oRecord.Name) Then Continue For
                    If Not setValidStrategies.Contains(oRecord.Name) Then setValidStrategies.Add(oRecord.Name)
                Next
            Next
            For Each oTempMarketState In oMethodTempSym.MarketStates
                For Each oRecord In oTempMarketState.Strategies
                    If Not oRecord.InProfile OrElse Not setValidStrategies.Contains(oRecord.Name) Then Continue For
                    If Not setStrategiesInATS.Contains(oRecord.Name) Then setStrategiesInATS.Add(oRecord.Name)
                Next
            Next

            For Each sStrategy In setStrategiesInATS
                dicTradesByTradeID = New SortedList(Of Integer, CEquityOrder())

                aoSimEquityOrders = Nothing
                ' A strategy whose orders fail to load is skipped; each strategy gets its own
                ' trade-ID map, shared by all pairs built from its orders.
                If Not LoadStrategyOrders(oParameters, sStrategy, String.Empty, mdMinDateLoadOrders, mdMaxDateLoadOrders, True, aoSimEquityOrders, dicTradesByTradeID, 0, oParameters.sList) Then
                    Continue For
                End If

                ' Sorting before grouping keeps each pair's order list in sorted order.
                SortEquityOrders(aoSimEquityOrders, oFilters)

                For Each oOrder In aoSimEquityOrders
                    sPairKey = oOrder.sSymbol & ControlChars.NullChar & sStrategy
                    If Not dicPairs.TryGetValue(sPairKey, oPair) Then
                        oPair = New CSymbolStrategyOrders(oOrder.sSymbol, oOrder.sStrategy)
                        oPair.TradesByTradeID = dicTradesByTradeID

                        dicPairs.Add(sPairKey, oPair)
                    End If

                    oPair.EquityOrders.Add(oOrder)
                Next
            Next

            oRunDetailsNoFilter = New CEquityRunDetails
            ' One slot per ATM3 date; this run-details object is reused for every pair and
            ' overwritten by each simulation.
            ReDim oRunDetailsNoFilter.afEquity(adSimDatesATM3.Length - 1), oRunDetailsNoFilter.adSimDates(adSimDatesATM3.Length - 1), oRunDetailsNoFilter.afPercentInvested(adSimDatesATM3.Length - 1)
            ReDim oRunDetailsNoFilter.aoEntryDetails(25000)

            ' A throwaway market state under a dummy method, so each pair is simulated on its own
            ' with a percent-of-equity allocation whose value comes from ATM.ini, section
            ' StrategySymbol, key AllocationPercent, default 100; a non-numeric value makes CInt
            ' throw.
            oTempMarketState = New CITSMarketState("TempAutoMarketState", New CITSMethod("TempAutoMethod", CITSMethod.enuITSMethodType.enuITS), New CSimulationPercentOfEquity)
            oTempMarketState.AllocationMethod.ParameterValue(0) = CInt(CIni.LoadStringFromIni(modAppUtils.UserAppPath & "\ATM.ini", "StrategySymbol", "AllocationPercent", "100"))
            listSimulations.Add(oTempMarketState.AllocationMethod)

            Dim aoSymStratEquityOrders() As CEquityOrder
            Dim oTradesSim() As CTradeInfo
            For Each oPair In dicPairs.Values
                aoSymStratEquityOrders = oPair.EquityOrders.ToArray

                goProcess.ProcessMajor = modLocalize.TL("ATM3: Testing %1 - %2...", oPair.Symbol, oPair.Strategy)
                goProcess.DoEvents(False)

                ' When this returns True the pair is not simulated and does not set bAutoResults.
                If AutomaticATS_LoadIncrementalStats(oParameters, adSimDatesForwardTest, dMinStartDate, oMethod, Nothing, oPair.Strategy, oPair.Symbol, colScalarStatsTemp, colScalarStats) Then
                    Continue For
                End If
                ' Marks that at least one pair was computed in this run, which is what triggers
                ' the database save below.
                bAutoResults = True

                ' Cancellation is checked between each stage; leaving the loop this way also skips
                ' saving, final selection and reporting.
                If goProcess.ProcessIsCanceled Then Exit For

                oTradesSim = Nothing
                ' Both are ByRef outputs of the simulation; from here dicTradesByTradeID holds the
                ' trades for stats, not the loaded strategy map.
                dicTradesByTradeID = Nothing
                ' No market-state flags are passed, so entries are not filtered by market state; a
                ' pair whose simulation returns False is skipped.
                If Not RunSimplePortfolioSimulation(oParameters, Nothing, adSimDatesATM3, oDPManager, oSignalWatch, colDPs, oTempMarketState, listSimulations, oPair.Strategy, oRunDetailsNoFilter, aoSymStratEquityOrders, oPair.TradesByTradeID, oTradesSim, dicTradesByTradeID, oLogFile) Then
                    Continue For
                End If

                If goProcess.ProcessIsCanceled Then Exit For

                oLogScalarCalc.WriteLine("""" & oPair.Strategy & """,""" & oPair.Symbol & """")
                ' Stats are calculated from the first forward-test date, using the compiled clone
                ' rather than oMethod.
                AutomaticATS_CalculateIncrementalStats(oParameters, adSimDatesForwardTest(0), dMinStartDate, oMethodTempSym, Nothing, oPair.Strategy, oPair.Symbol, colScalarStats, oRunDetailsNoFilter, oTradesSim, dicTradesByTradeID, colParam, oLogScalarCalc)
                If goProcess.ProcessIsCanceled Then Exit For

                AutomaticATS_LogTradesStrategySymbol(oPair.Strategy, oPair.Symbol, ePct, oTradesSim, oAutomaticTradesFiles)

                If goProcess.ProcessIsCanceled Then Exit For
            Next

            If Not goProcess.ProcessIsCanceled Then
                ' Saving deletes earlier rows for this method, stat and pair setting, then writes
                ' all of colScalarStats.
                If bAutoResults Then
                    'save data to saved results
                    AutomaticATS_SaveAutoResults(oMethod, bRightEdge, CITSMethod.enuAutoOptimizeFor.enuSymbolStrategy, True, colScalarStats)
                End If
                AutomaticATS_SelectFinalCombinations_StrategySymbol(oMethod, oMethodTempSym, colScalarStats, oDPManager, oSignalWatch, colDPs, oParameters, aoEquityOrdersOrig, dOptimalFOrig, bAnyOptimizations, oResultsFile, oLogFile, oScalarFile, colParam, bSetMethod)
                AutomaticATS_GenerateFinalReport_StrategySymbol(oMethod, colScalarStats)
                goProcess.ProcessMajor = modLocalize.TL("ATM3: Testing Symbol/Strategies completed.")
            Else
                goProcess.ProcessMajor = modLocalize.TL("ATM3: Testing Symbol/Strategies canceled.")
            End If
        Finally
            ' Runs on success, cancellation or an exception, so the clone is always cleaned up and
            ' disposed.
            oMethodTempSym.AutomaticATS = True

            oMethodTempSym.CleanupVBA()
            oMethodTempSym.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Writes one row per stat into the normal or right-edge table; NaN values are stored as
    ''' Single.MinValue, which AutomaticATS_LoadAutoResults turns back into NaN.
    ''' </summary>
    Private Sub AutomaticATS_SaveAutoResults(ByVal oMethod As CITSMethod, ByVal bRightEdge As Boolean, ByVal nOptimizeFor As CITSMethod.enuAutoOptimizeFor, ByVal bClearPrevious As Boolean, ByVal colScalarStats As SortedList(Of Date, List(Of CScalarStatInfo)))
        Dim sSQL As String
        Dim nCount As Integer
        Dim nPct As Single, nPctLast As Single

        Dim nTable As String

        nTable = If(bRightEdge, SIMULATION_AUTO_RESULTS_TABLE_RIGHT_EDGE, SIMULATION_AUTO_RESULTS_TABLE)

        goProcess.ProcessMajor = modLocalize.TL("%1: Saving automatic results in the database...", oMethod.Name)
        goProcess.LockProcessMajor = True
        Try
            If bClearPrevious Then
                'Clear previous results
                sSQL = String.Format("DELETE FROM {0} WHERE Method = '{1}' AND StatId={2} AND PairSetting={3}", nTable, modDBUtils.SQLFixup(oMethod.Name), modDBUtils.NumericToUS(CInt(oMethod.ScalarMethod)), modDBUtils.NumericToUS(CInt(nOptimizeFor)))
                ' dbFailOnError makes a failed statement raise, which ends the save; the Finally
                ' block still unlocks the progress text.
                moDBResults.Execute(sSQL, dao.RecordsetOptionEnum.dbFailOnError)
            End If

            'Save results
            For Each colScalarStatList In colScalarStats.Values
                For Each oScalarStat In colScalarStatList
                    sSQL = String.Format("INSERT INTO {0} (Method,PairSetting,MarketState,Strategy,Symbol,StartDate,EndDate,StatId,StatValue)" &
                                         " VALUES ('{1}','{2}','{3}','{4}','{5}','{6}','{7}','{8}','{9}')",
                                         nTable, modDBUtils.SQLFixup(oMethod.Name), modDBUtils.NumericToUS(CInt(nOptimizeFor)), modDBUtils.SQLFixup(oScalarStat.MarketState), modDBUtils.SQLFixup(oScalarStat.Strategy), modDBUtils.SQLFixup(oScalarStat.Symbol),
                                         modDBUtils.DateFormatToUS(oScalarStat.StartDate), modDBUtils.DateFormatToUS(oScalarStat.EndDate),
                                         modDBUtils.NumericToUS(CInt(oMethod.ScalarMethod)), modDBUtils.NumericToUS(If(Single.IsNaN(oScalarStat.StatValue), Single.MinValue, oScalarStat.StatValue)))
                    moDBResults.Execute(sSQL, dao.RecordsetOptionEnum.dbFailOnError)

                    nCount += 1
                    ' Progress is nCount over the number of dates times the size of the current
                    ' list, e.g. 2 dates with 3 stats each gives 6/(2*3)*100 = 100 after the sixth
                    ' insert; it is only pushed when its whole-number part changes.
                    nPct = CSng(nCount / (colScalarStats.Count * colScalarStatList.Count)) * 100
                    If Math.Floor(nPct) <> Math.Floor(nPctLast) Then goProcess.ProcessPercent = nPct
                    nPctLast = nPct

                    ' Cancelling stops further inserts; rows already written and any earlier
                    ' delete stay in place.
                    If goProcess.ProcessIsCanceled Then Exit For
                Next

                If goProcess.ProcessIsCanceled Then Exit For
            Next
        Finally
            goProcess.LockProcessMajor = False
        End Try
        goProcess.ProcessMajor = modLocalize.TL("%1: Saving automatic results completed.", oMethod.Name)
    End Sub

    ''' <summary>
    ''' Reads rows matching the same method, stat id and pair setting filter that the save uses,
    ''' through a forward-only recordset. It groups them into lists keyed by EndDate and returns an
    ''' empty list when no rows match.
    ''' </summary>
    Private Function AutomaticATS_LoadAutoResults(ByVal oMethod As CITSMethod, ByVal bRightEdge As Boolean, ByVal nOptimizeFor As CITSMethod.enuAutoOptimizeFor) As SortedList(Of Date, List(Of CScalarStatInfo))
        Dim sSQL As String
        Dim oRSResults As dao.Recordset
        Dim colScalarStats As New SortedList(Of Date, List(Of CScalarStatInfo))
        Dim oScalarStatList As List(Of CScalarStatInfo)
        Dim oScalarStat As CScalarStatInfo
        Dim sTable As String

        sTable = If(bRightEdge, SIMULATION_AUTO_RESULTS_TABLE_RIGHT_EDGE, SIMULATION_AUTO_RESULTS_TABLE)

        'Load last results
        sSQL = String.Format("SELECT * FROM {0} WHERE Method = '{1}' AND StatId={2} AND PairSetting={3}", sTable, modDBUtils.SQLFixup(oMethod.Name), modDBUtils.NumericToUS(CInt(oMethod.ScalarMethod)), modDBUtils.NumericToUS(CInt(nOptimizeFor)))
        oRSResults = moDBResults.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenForwardOnly)

        While Not oRSResults.EOF
            oScalarStat = New CScalarStatInfo(CType(oRSResults.Fields("StartDate").Value, Date), CType(oRSResults.Fields("EndDate").Value, Date), CStr(oRSResults.Fields("MarketState").Value), CStr(oRSResults.Fields("Strategy").Value), CStr(oRSResults.Fields("Symbol").Value), CSng(oRSResults.Fields("StatValue").Value))
            ' Reverses the Single.MinValue sentinel written for NaN stats on save.
            If oScalarStat.StatValue = Single.MinValue Then oScalarStat.StatValue = Single.NaN
            If Not colScalarStats.TryGetValue(oScalarStat.EndDate, oScalarStatList) Then
                oScalarStatList = New List(Of CScalarStatInfo)
                colScalarStats.Add(oScalarStat.EndDate, oScalarStatList)
            End If
            oScalarStatList.Add(oScalarStat)
            oRSResults.MoveNext()
        End While
        oRSResults.Close()

        Return colScalarStats
    End Function

    ''' <summary>
    ''' Walks the simulation dates and passes each order dated within a date's interval to
    ''' ProcessOrder, recording equity at the end of each date. It then calculates stats and fills
    ''' the ByRef trade outputs, and returns True whenever it completes without throwing.
    ''' </summary>
    Private Function RunSimplePortfolioSimulation(ByVal oParameters As CEquityParameters, ByVal arrMarketStateFlags(,,) As Short, ByVal adSimDates() As Date, ByVal oDPManager As IOTDPMgr, ByVal oSignalWatch As IOTSignalWatch, ByVal colDPs As SortedList(Of String, CNSDPBase), ByVal oMarketState As CITSMarketState, ByVal oListAlocationMethods As List(Of CSimulationMethodBase), ByVal sStrategy As String, ByVal oEquityDetails As CEquityRunDetails, ByVal aoEquityOrders() As CEquityOrder, ByVal colTradesByTradeId As SortedList(Of Integer, CEquityOrder()), ByRef aoTrades() As CTradeInfo, ByRef colTradesByTradeIdForStats As SortedList(Of Integer, CEquityOrder()), ByVal oLogFile As StreamWriter) As Boolean
        Dim colInitialFocusList As New SortedList(Of Integer, Double)
        Dim sIndex As Integer
        Dim dicEntryOrders As New SortedList(Of Date, SortedList(Of String, CEntryDetails))
        Dim oOpenPositions As New SortedList(Of String, CEntryDetails)
        Dim oOpenAutoPositions As New SortedList(Of String, CEntryDetails)
        Dim oEquityStatistics As New CEquityStatistics
        Dim sKey As String
        Dim oEntry As CEntryDetails
        Dim dInitialBalance As Double = oParameters.dblStartingBalance

        ' Every pair is simulated on the same fixed 100000 starting balance; the Finally block
        ' restores the caller's value.
        oParameters.dblStartingBalance = 100000

        Try
            oEquityDetails.dCurrentEquity = oParameters.dblStartingBalance
            oEquityDetails.dCurrentCash = oParameters.dblStartingBalance
            oEquityDetails.dCurrentInvested = 0
            oEquityDetails.bConstraintsMet = True
            For idx As Integer = 0 To adSimDates.Length - 1
                oEquityDetails.adSimDates(idx) = adSimDates(idx)

                For Each oEquityOrder As CEquityOrder In aoEquityOrders
                    ' An order belongs to date idx when it is on or after that date and before the
                    ' next one; the last date is open-ended. E.g. with dates Jan 1 and Jan 8, an
                    ' order on Jan 5 goes to idx 0 and one on Jan 20 to idx 1.
                    If oEquityOrder.dDate < adSimDates(idx) OrElse oEquityOrder.dDate >= If(idx < adSimDates.Length - 1, adSimDates(idx + 1), Date.MaxValue) Then Continue For
                    ' The market-state flag filters entry orders only; exit orders are never
                    ' filtered by it.
                    If arrMarketStateFlags IsNot Nothing AndAlso Not oEquityOrder.bExit Then
                        If arrMarketStateFlags(idx, oMarketState.Index, 0) <= 0 Then Continue For
                    End If
                    ' Orders whose trade ID is not in the supplied map are ignored.
                    If Not colTradesByTradeId.ContainsKey(oEquityOrder.nTradeID) Then Continue For

                    If oEquityOrder.bNewPosition Then
                        ' Only one open position per key: a second entry while one is open is
                        ' logged and dropped.
                        sKey = GetKey(oEquityOrder, True, True)
                        If oOpenPositions.TryGetValue(sKey, oEntry) Then
                            'can't have more than one open position at the same time - should not happen except maybe end of period
                            If oLogFile IsNot Nothing Then oLogFile.WriteLine(String.Format("{0} - Automatic symbol-strategy error - already in position for {1}, entry date {2} (same strategy)", oEquityOrder.dDate, sKey, oEntry.TransDate))
                            Continue For
                        End If
                    End If

                    ' sIndex is later treated as the number of entry details filled, so the array
                    ' is trimmed to it.
                    ProcessOrder(oSignalWatch, oDPManager, colDPs, colInitialFocusList, Double.NaN, oMarketState, oListAlocationMethods, oParameters, oEquityOrder, aoEquityOrders, colTradesByTradeId, False, oOpenPositions, dicEntryOrders, oOpenAutoPositions, Nothing, sIndex, oEquityDetails, Nothing, Nothing)
                Next

                oEquityDetails.afEquity(idx) = CSng(oEquityDetails.dCurrentEquity)
            Next

            ' Trims the entry details to the used count; with sIndex 0 the array becomes empty.
            ReDim Preserve oEquityDetails.aoEntryDetails(sIndex - 1)
            ' Fills aoTrades and colTradesByTradeIdForStats, which the caller passes on to the
            ' incremental stats calculation.
            CalculateStat(oEquityDetails, oMarketState.Method, oMarketState, oParameters, oEquityStatistics, aoTrades, colTradesByTradeIdForStats)
        Finally
            oParameters.dblStartingBalance = dInitialBalance
        End Try

        Return True
    End Function

#End Region

End Class
End Namespace
