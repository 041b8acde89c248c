' Picks, for each date window, the best-scoring market state/strategy, strategy/symbol or market
' state/strategy/symbol combinations from precomputed scalar statistics. When bSetMethod is set it
' records each pick on the method, and it always writes every candidate, marked when selected, to
' the scalar file. Each selector sorts a window's stats from highest to lowest StatValue and
' applies an optional score cutoff. It then derives a count limit, either as a percent of
' qualifying entries or as a fixed number, and walks the sorted list. In market state/strategy
' mode with AutoDetectTopCombinations, every candidate past the count limit is tested by
' re-running the method clone with only the chosen combinations enabled and scoring that run, and
' selection stops at the first drop in the score. ClearAutomaticData runs once before the windows
' are processed, so picks accumulate on the method across all windows.
Option Strict On

Imports System.IO
Imports System.Runtime.CompilerServices
Imports CallaRo
Imports NSIndicators
Imports BraveLor
Imports PelviLix
Imports NSVotingEngineResource
Imports CALMEVIA
Imports NSEditor

Partial Public Class CEquity
  Implements IDisposable, IDPCache

#Region "Class Variables"

#End Region

#Region "AutomaticATS Logic"
  'Advanced Market State Strategies
  '  First detect best strategy for each market state
  '  Then if it is changed by the user, recalculate the best symbol for the strategy requirng to be traded (the modified) with the new strategy.
  '  If the change by the user causes the strategy the same as before, no net change is needed.  No symbols are removed from the allowed symbols list.
  Private Sub AutomaticATS_SelectFinalCombinations_MarketStateStrategy(oMethod As CITSMethod,
                                                                        oMethodClone As CITSMethod,
                                                                        colScalarStats As SortedList(Of DateTime, List(Of CScalarStatInfo)),
                                                                        oDPManager As IOTDPMgr, oSignalWatch As IOTSignalWatch, colDPs As SortedList(Of String, CNSDPBase),
                                                                        oParameters As CEquityParameters, adSimDates() As DateTime,
                                                                        aoEquityOrders() As CEquityOrder, dOptimalF As Double, bAnyOptimizations As Boolean,
                                                                        oResultsFile As StreamWriter, oLogFile As StreamWriter, oScalarFile As StreamWriter,
                                                                         oLogScalarCalc As StreamWriter,
                                                                        colParam As SortedList(Of String, Single), bSetMethod As Boolean)
    ' Score of the trial run for the current candidate set, returned by the combination scalar
    ' calculation.
    Dim dScalar As Single
    Dim colSelectedStats As New List(Of CScalarStatInfo)
    ' Best trial score so far in the current window; NaN means no trial has run yet, and it is
    ' reset for every window.
    Dim dCombinationScalar As Single = Single.NaN
    Dim strKey As String
    ' Keys of the form "MarketState;Strategy" chosen in the current window, compared
    ' case-insensitively; used only to put the V mark on rows in the scalar file.
    Dim colSelectedKeys As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Dim eTopOption As CITSMethod.enuAutoTopOption
    Dim nCount As Integer
    Dim nTotalCount As Integer
    Dim nTopOptionCount As Integer

    'Each market state - strategy combination in the series needs to only be used once.

    oMethod.ClearAutomaticData()

    ' Each value holds the stats of one window, taken in DateTime key order; its first entry
    ' supplies the window dates, so each list needs at least one entry.
    For Each colStats As List(Of CScalarStatInfo) In colScalarStats.Values
      goProcess.ProcessMajor = TL("ATM3: Automatically detecting best combinations for %1 - %2...",
                               colStats(0).StartDate.ToShortDateString, colStats(0).EndDate.ToShortDateString)
      ' Checked before any sorting or writing, so a canceled run adds nothing to the scalar file
      ' for the remaining windows.
      If goProcess.ProcessIsCanceled Then Exit For

      'Sort stats list from best result to worst
      Dim colSortedStats As List(Of CScalarStatInfo) = (From o In colStats Order By o.StatValue Descending, o.MarketState, o.Strategy).ToList
      ' Strategies already picked in this window; recreated per window, so the once-only rule
      ' never spans windows.
      Dim colSelectedStrategies As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

      ' All per-window selection state starts fresh here.
      colSelectedKeys.Clear()
      colSelectedStats.Clear()
      nCount = 0
      dCombinationScalar = Single.NaN

      ' With a cutoff in percent mode, the percent base counts only non-NaN scores at or above the
      ' cutoff; otherwise it is every entry, NaN rows included.
      If oMethod.AutoUseScoreCutoff AndAlso oMethod.AutoTopOptionMarketStateStrategy = CITSMethod.enuAutoTopOption.enuPercent Then
        nTopOptionCount = 0
        For i = 0 To colSortedStats.Count - 1
          If Single.IsNaN(colSortedStats(i).StatValue) Then Continue For
          If colSortedStats(i).StatValue >= oMethod.AutoScoreCutoff Then nTopOptionCount += 1
        Next
      Else
        nTopOptionCount = colSortedStats.Count
      End If
      ' CInt rounds to the nearest integer with halves going to even: 40 qualifying entries at 25
      ' gives 10, 7 at 25 gives 1.75 and so 2, and 10 at 25 gives 2.5 and so 2.
      If oMethod.AutoTopOptionMarketStateStrategy = CITSMethod.enuAutoTopOption.enuPercent Then
        nTotalCount = CInt((nTopOptionCount * oMethod.TopCombinationsMarketStateStrategy) / 100)
      Else
        ' In fixed mode the setting is the number of combinations, regardless of how many entries
        ' qualify.
        nTotalCount = CInt(oMethod.TopCombinationsMarketStateStrategy)
      End If

      For i = 0 To colSortedStats.Count - 1
        If goProcess.ProcessIsCanceled Then Exit For

        ' Rows with no score, below the cutoff, or reusing an already picked strategy when
        ' AutoOnlyUseStrategyOnce is on are passed over without affecting the count.
        If Single.IsNaN(colSortedStats(i).StatValue) Then Continue For
        If oMethod.AutoUseScoreCutoff AndAlso colSortedStats(i).StatValue < oMethod.AutoScoreCutoff Then Continue For
        If oMethod.AutoOnlyUseStrategyOnce AndAlso colSelectedStrategies.Contains(colSortedStats(i).Strategy) Then Continue For
        ' The candidate joins the trial set first, so the trial scores it together with everything
        ' already accepted.
        colSelectedStats.Add(colSortedStats(i))


        ' Up to nTotalCount entries are accepted without a trial. Each later one triggers a trial:
        ' with nTotalCount 3, entries one to three go straight in and the fourth is the first
        ' tested. With nTotalCount 0, the very first candidate is tested.
        If oMethod.AutoDetectTopCombinations AndAlso nCount >= nTotalCount Then

          ' The trial runs on oMethodClone, whose enabled flags are rewritten for each trial,
          ' while oMethod only receives the final picks.
          dScalar = AutomaticATS_CalculateCombinationScalar_MarketStateStrategy(oMethodClone, colSelectedStats,
                                                                                colSortedStats(i).StartDate,
                                                                                colSortedStats(i).EndDate,
                                                                                oDPManager, oSignalWatch,
                                                                                colDPs, oParameters, adSimDates,
                                                                                aoEquityOrders, dOptimalF,
                                                                                bAnyOptimizations, oResultsFile,
                                                                                oLogFile, oLogScalarCalc, colParam)

          ' The candidate is dropped and the next one tried, leaving the best score unchanged.
          If Single.IsNaN(dScalar) Then
            '  All results had zero trades so no scalar could be generated.
            colSelectedStats.RemoveAt(colSelectedStats.Count - 1)
            Continue For
          End If

          ' The first trial only sets the baseline, so that candidate is always kept. Example:
          ' trials of 1.2, then 1.5, then 1.5 are all accepted; a following 1.4 ends the window
          ' without marking that candidate.
          If Single.IsNaN(dCombinationScalar) Then
            dCombinationScalar = dScalar
          ElseIf dScalar >= dCombinationScalar Then
            '  The combination with the same scalar as a higher scalar is an improvement.  Keep going
            dCombinationScalar = dScalar
          Else
            '  A lower combination is the worst decision.  Never do that.
            '  Leave without selecting it
            Exit For
          End If
        End If

        ' The Selected flag stays on the shared stat object, and the strategy and key are recorded
        ' for the once-only rule and the file mark.
        colSortedStats(i).Selected = True
        colSelectedStrategies.Add(colSortedStats(i).Strategy)
        colSelectedKeys.Add(String.Concat(colSortedStats(i).MarketState, ";", colSortedStats(i).Strategy))

        ' The pick is stored on the method only when requested; otherwise it affects nothing but
        ' the Selected flags and the scalar file.
        If bSetMethod Then _
            oMethod.SetAutomaticMarketStateStrategy(colSortedStats(i).StartDate,
                                                    colSortedStats(i).EndDate,
                                                    colSortedStats(i).MarketState,
                                                    colSortedStats(i).Strategy)

        ' Without auto-detect, selection stops once nTotalCount picks are made. The check follows
        ' the increment, so one qualifying entry is still taken when nTotalCount rounds to 0. With
        ' auto-detect, only a score drop, cancellation or the end of the list stops it.
        nCount += 1
        If Not oMethod.AutoDetectTopCombinations Then
          If nCount >= nTotalCount Then Exit For
        End If
      Next

      ' Every sorted row is written, selected or not, as start date, end date, quoted market
      ' state, strategy and score, and a V when its key was chosen in this window.
      For Each oStat In colSortedStats
        strKey = String.Concat(oStat.MarketState, ";", oStat.Strategy)
        oScalarFile.WriteLine(String.Concat(Format(oStat.StartDate, "MM/dd/yyyy"), ",",
                                            Format(oStat.EndDate, "MM/dd/yyyy"), ",",
                                            """", oStat.MarketState, """,",
                                            """", oStat.Strategy, """,",
                                            """", CStr(oStat.StatValue), """,",
                                            If(colSelectedKeys.Contains(strKey), "V", "")))
      Next

    Next


  End Sub

  ''' <summary>
  ''' Picks strategy/symbol pairs per window with no trial runs: the top nTotalCount entries that
  ''' pass the NaN and cutoff filters, in score order.
  ''' </summary>
  Private Sub AutomaticATS_SelectFinalCombinations_StrategySymbol(oMethod As CITSMethod,
                                                                  oMethodClone As CITSMethod,
                                                                  colScalarStats As SortedList(Of DateTime, List(Of CScalarStatInfo)),
                                                                  oDPManager As IOTDPMgr, oSignalWatch As IOTSignalWatch, colDPs As SortedList(Of String, CNSDPBase),
                                                                  oParameters As CEquityParameters, aoEquityOrders() As CEquityOrder,
                                                                  dOptimalF As Double, bAnyOptimizations As Boolean,
                                                                  oResultsFile As StreamWriter, oLogFile As StreamWriter, oScalarFile As StreamWriter,
                                                                  colParam As SortedList(Of String, Single), bSetMethod As Boolean)
    Dim colSelectedStats As New List(Of CScalarStatInfo)
    Dim dCombinationScalar As Single = Single.NaN
    Dim strKey As String
    Dim colSelectedKeys As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Dim nTotalCount As Integer
    Dim nCount As Integer
    Dim nTopOptionCount As Integer


    oMethod.ClearAutomaticData()

    For Each colStats As List(Of CScalarStatInfo) In colScalarStats.Values
      goProcess.ProcessMajor = TL("ATM3: Automatically detecting best strategy/symbol combinations for %1 - %2...",
                               colStats(0).StartDate.ToShortDateString, colStats(0).EndDate.ToShortDateString)

      If goProcess.ProcessIsCanceled Then Exit For

      ' Ties are broken by strategy and then symbol; NaN scores sort last as in the market state
      ' selector.
      Dim colSortedStats As List(Of CScalarStatInfo) = (From o In colStats Order By o.StatValue Descending, o.Strategy, o.Symbol).ToList

      ' Reset for each window so marks and counts never carry over.
      colSelectedKeys.Clear()
      colSelectedStats.Clear()
      nCount = 0
      dCombinationScalar = Single.NaN


      ' Same percent base rule as the market state selector, using the symbol/strategy settings.
      If oMethod.AutoUseScoreCutoff AndAlso oMethod.AutoTopOptionSymbolStrategy = CITSMethod.enuAutoTopOption.enuPercent Then
        nTopOptionCount = 0
        For i = 0 To colSortedStats.Count - 1
          If Single.IsNaN(colSortedStats(i).StatValue) Then Continue For
          If colSortedStats(i).StatValue >= oMethod.AutoScoreCutoff Then nTopOptionCount += 1
        Next
      Else
        nTopOptionCount = colSortedStats.Count
      End If
      ' Example: 4 qualifying entries at 10 percent give CInt(0.4) = 0. Because the stop check
      ' follows the increment, one pair is still taken.
      If oMethod.AutoTopOptionSymbolStrategy = CITSMethod.enuAutoTopOption.enuPercent Then
        nTotalCount = CInt((nTopOptionCount * oMethod.TopCombinationsSymbolStrategy) / 100)
      Else
        nTotalCount = CInt(oMethod.TopCombinationsSymbolStrategy)
      End If
      ' No once-per-strategy rule applies here, so one strategy may be paired with several symbols
      ' in a window.
      For i = 0 To colSortedStats.Count - 1
        If goProcess.ProcessIsCanceled Then Exit For

        If Single.IsNaN(colSortedStats(i).StatValue) Then Continue For
        If oMethod.AutoUseScoreCutoff AndAlso colSortedStats(i).StatValue < oMethod.AutoScoreCutoff Then Continue For

        ' Accepted rows are marked and keyed as "Strategy;Symbol" for the scalar file.
        colSortedStats(i).Selected = True
        colSelectedKeys.Add(String.Concat(colSortedStats(i).Strategy, ";", colSortedStats(i).Symbol))

        If bSetMethod Then _
            oMethod.SetAutomaticStrategySymbol(colSortedStats(i).StartDate,
                                               colSortedStats(i).EndDate,
                                               colSortedStats(i).Strategy,
                                               colSortedStats(i).Symbol)
        nCount += 1
        ' Stops after nTotalCount picks, but only after the first one has been taken.
        If nCount >= nTotalCount Then Exit For
      Next

      ' Written in sorted order with a V where the row's strategy/symbol key was chosen.
      For Each oStat In colSortedStats
        strKey = String.Concat(oStat.Strategy, ";", oStat.Symbol)
        oScalarFile.WriteLine(String.Concat(Format(oStat.StartDate, "MM/dd/yyyy"), ",",
                                            Format(oStat.EndDate, "MM/dd/yyyy"), ",",
                                            """", oStat.Strategy, """,",
                                            """", oStat.Symbol, """,",
                                            """", CStr(oStat.StatValue), """,",
                                            If(colSelectedKeys.Contains(strKey), "V", "")))
      Next

    Next

  End Sub

  ''' <summary>
  ''' Picks full market state/strategy/symbol rows per window by score, cutoff and count. No trial
  ''' runs are made and no strategy is excluded after its first use.
  ''' </summary>
  Private Sub AutomaticATS_SelectFinalCombinations_MarketStateStrategySymbol(oMethod As CITSMethod, oMethodClone As CITSMethod,
                                                colScalarStats As SortedList(Of DateTime, List(Of CScalarStatInfo)),
                                                oDPManager As IOTDPMgr, oSignalWatch As IOTSignalWatch, colDPs As SortedList(Of String, CNSDPBase),
                                                oParameters As CEquityParameters,
                                                oResultsFile As StreamWriter, oLogFile As StreamWriter, oScalarFile As StreamWriter,
                                                oLogScalarCalc As StreamWriter, colParam As SortedList(Of String, Single), bSetMethod As Boolean)
    Dim colSelectedStrategies As HashSet(Of String)
    Dim colSelectedStats As New List(Of CScalarStatInfo)
    Dim strKey As String
    Dim eTopOption As CITSMethod.enuAutoTopOption
    Dim nCount As Integer
    Dim nTotalCount As Integer
    Dim nTopOptionCount As Integer

    'Each market state - strategy combination in the series needs to only be used once.

    oMethod.ClearAutomaticData()

    For Each colStats As List(Of CScalarStatInfo) In colScalarStats.Values
      goProcess.ProcessMajor = TL("ATM3: Detecting best combinations for %1 - %2...",
                               colStats(0).StartDate.ToShortDateString, colStats(0).EndDate.ToShortDateString)
      If goProcess.ProcessIsCanceled Then Exit For

      'Sort stats list from best result to worst
      Dim colSortedStats As List(Of CScalarStatInfo) = (From o In colStats Order By o.StatValue Descending, o.MarketState, o.Strategy, o.Symbol).ToList
      ' A fresh set per window, filled with each picked row's strategy.
      colSelectedStrategies = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

      ' Unlike the other selectors, the best scores are not reset here because no trial scoring
      ' happens in this mode.
      colSelectedStats.Clear()
      nCount = 0


      ' The percent base follows the same rule, using the market state/strategy/symbol settings.
      If oMethod.AutoUseScoreCutoff AndAlso oMethod.AutoTopOptionMarketStateStrategySymbol = CITSMethod.enuAutoTopOption.enuPercent Then
        nTopOptionCount = 0
        For i = 0 To colSortedStats.Count - 1
          If Single.IsNaN(colSortedStats(i).StatValue) Then Continue For
          If colSortedStats(i).StatValue >= oMethod.AutoScoreCutoff Then nTopOptionCount += 1
        Next
      Else
        nTopOptionCount = colSortedStats.Count
      End If
      ' Same rounding as elsewhere: CInt of the percent share, or the fixed setting.
      If oMethod.AutoTopOptionMarketStateStrategySymbol = CITSMethod.enuAutoTopOption.enuPercent Then
        nTotalCount = CInt((nTopOptionCount * oMethod.TopCombinationsMarketStateStrategySymbol) / 100)
      Else
        nTotalCount = CInt(oMethod.TopCombinationsMarketStateStrategySymbol)
      End If

      For i = 0 To colSortedStats.Count - 1
        If goProcess.ProcessIsCanceled Then Exit For

        If Single.IsNaN(colSortedStats(i).StatValue) Then Continue For
        ' NaN and below-cutoff rows are skipped before anything is recorded.
        If oMethod.AutoUseScoreCutoff AndAlso colSortedStats(i).StatValue < oMethod.AutoScoreCutoff Then Continue For
        colSelectedStats.Add(colSortedStats(i))


        colSortedStats(i).Selected = True
        colSelectedStrategies.Add(colSortedStats(i).Strategy)

        ' Each picked row is stored both as a market state/strategy pair and as a strategy/symbol
        ' pair for the window dates.
        If bSetMethod Then
          oMethod.SetAutomaticMarketStateStrategy(colSortedStats(i).StartDate,
                                                  colSortedStats(i).EndDate,
                                                  colSortedStats(i).MarketState,
                                                  colSortedStats(i).Strategy)
          oMethod.SetAutomaticStrategySymbol(colSortedStats(i).StartDate,
                                             colSortedStats(i).EndDate,
                                             colSortedStats(i).Strategy,
                                             colSortedStats(i).Symbol)
        End If

        nCount += 1
        ' As in the other selectors, the check follows the increment, so a limit of 0 still lets
        ' one row through.
        If nCount >= nTotalCount Then Exit For
      Next

      ' The mark comes from each row's own Selected flag rather than a key set, so only the exact
      ' rows picked get a V.
      For Each oStat In colSortedStats
        oScalarFile.WriteLine(String.Concat(Format(oStat.StartDate, "MM/dd/yyyy"), ",",
                                            Format(oStat.EndDate, "MM/dd/yyyy"), ",",
                                            """", oStat.MarketState, """,",
                                            """", oStat.Strategy, """,",
                                            """", oStat.Symbol, """,",
                                            """", CStr(oStat.StatValue), """,",
                                            If(oStat.Selected, "V", "")))
      Next

    Next


  End Sub

  '  the oMethod must be a clone of the global method.
  '  if not, it needs to be copied to the clone before being passed
  Private Function AutomaticATS_CalculateCombinationScalar_MarketStateStrategy(oMethod As CITSMethod, colCombinations As List(Of CScalarStatInfo),
                                                  dStartDate As DateTime, dEndDate As DateTime, oDPManager As IOTDPMgr, oSignalWatch As IOTSignalWatch, colDPs As SortedList(Of String, CNSDPBase),
                                                  oParameters As CEquityParameters, adSimDates() As DateTime, aoEquityOrders() As CEquityOrder,
                                                  dOptimalF As Double, bAnyOptimizations As Boolean,
                                                  oResultsFile As StreamWriter, oLogFile As StreamWriter, oLogScalarCalc As StreamWriter,
                                                  colParam As SortedList(Of String, Single)) As Single
    ' This instance is replaced before the run, so each call scores with a fresh statistics
    ' object.
    Dim odblStats As New CEquityStatistics
    Dim odblCombinationStats As CEquityStatistics
    Dim oCombinationResults As CEquityRunDetails
    Dim aTradeInfo() As CTradeInfo

    '  Turn off any enabled market states and strategies
    '  for combinations not in the list
    For Each oMarketState In oMethod.MarketStates
      ' Each market state is disabled first and re-enabled only if a combination names it.
      ' Example: combinations Bull;A, Bull;B and Bear;A leave Bull with A and B enabled, Bear with
      ' only A, and every other state disabled, with its strategies left as they were.
      oMarketState.Enabled = False
      For Each oCombo In colCombinations
        If oCombo.MarketState = oMarketState.Name Then
          oMarketState.Enabled = True
          ' Within an enabled state, a strategy stays on only if some combination pairs it with
          ' that same state.
          For Each oStrategy In oMarketState.Strategies
            oStrategy.Enabled = False
            For Each oMSCombo In colCombinations
              If oMSCombo.MarketState = oCombo.MarketState AndAlso oMSCombo.Strategy = oStrategy.Name Then
                oStrategy.Enabled = True
                Exit For
              End If
            Next
          Next
          ' One match is enough, since the strategy pass above already looked at every combination
          ' for this state.
          Exit For
        End If
      Next
    Next

    odblStats = New CEquityStatistics
    aTradeInfo = Nothing
    ' Simulates the method with the adjusted enabled flags, sharing the equity orders and the
    ' class-level orders-by-trade-ID collection, and collects statistics into odblStats.
    oCombinationResults = RunMethod(oMethod, Nothing, oDPManager, oSignalWatch, colDPs, oParameters, adSimDates, aoEquityOrders, mcolEquityOrdersBytradeID, dOptimalF,
                                    False, bAnyOptimizations, String.Empty,
                                    True, False,
                                    oResultsFile, oLogFile, Nothing, Nothing, odblStats)
    ' aTradeInfo is set to Nothing just before this, so no trade data from an earlier trial
    ' reaches the scalar.
    CalculateStat(oCombinationResults, oMethod, Nothing, oParameters, odblStats, aTradeInfo, Nothing)

    ' Scored over the given window dates; a NaN result makes the caller drop the candidate.
    Return AutomaticATS_CalculateScalar(oMethod, oCombinationResults, aTradeInfo, dStartDate, dEndDate, colParam, oLogScalarCalc)

  End Function


  ''' <summary>
  ''' Same steps as the market state/strategy scorer: enabling is decided only by market state and
  ''' strategy names, and the combinations' symbols are not consulted.
  ''' </summary>
  Private Function AutomaticATS_CalculateCombinationScalar_StrategySymbol(oMethod As CITSMethod, colCombinations As List(Of CScalarStatInfo),
                                                  dStartDate As DateTime, dEndDate As DateTime, oDPManager As IOTDPMgr, oSignalWatch As IOTSignalWatch, colDPs As SortedList(Of String, CNSDPBase),
                                                  oParameters As CEquityParameters, adSimDates() As DateTime, aoEquityOrders() As CEquityOrder,
                                                  dOptimalF As Double, bAnyOptimizations As Boolean,
                                                  oResultsFile As StreamWriter, oLogFile As StreamWriter, oLogScalarCalc As StreamWriter,
                                                  colParam As SortedList(Of String, Single)) As Single
    Dim odblStats As New CEquityStatistics
    Dim odblCombinationStats As CEquityStatistics
    Dim oCombinationResults As CEquityRunDetails
    Dim aTradeInfo() As CTradeInfo

    '  Turn off any enabled market states and strategies
    '  for combinations not in the list
    For Each oMarketState In oMethod.MarketStates
      ' Disabled unless a combination names this state; strategies of states left disabled keep
      ' their previous flags.
      oMarketState.Enabled = False
      For Each oCombo In colCombinations
        If oCombo.MarketState = oMarketState.Name Then
          oMarketState.Enabled = True
          For Each oStrategy In oMarketState.Strategies
            oStrategy.Enabled = False
            For Each oMSCombo In colCombinations
              If oMSCombo.MarketState = oCombo.MarketState AndAlso oMSCombo.Strategy = oStrategy.Name Then
                oStrategy.Enabled = True
                Exit For
              End If
            Next
          Next
          Exit For
        End If
      Next
    Next

    odblStats = New CEquityStatistics
    aTradeInfo = Nothing
    ' Runs the simulation on the reconfigured method, with a fresh statistics object built just
    ' above.
    oCombinationResults = RunMethod(oMethod, Nothing, oDPManager, oSignalWatch, colDPs, oParameters, adSimDates, aoEquityOrders, mcolEquityOrdersBytradeID, dOptimalF,
                                    False, bAnyOptimizations, String.Empty,
                                    True, False,
                                    oResultsFile, oLogFile, Nothing, Nothing, odblStats)
    ' Statistics and trade details are derived from this run's results only.
    CalculateStat(oCombinationResults, oMethod, Nothing, oParameters, odblStats, aTradeInfo, Nothing)

    ' Scored over dStartDate to dEndDate with the same parameters and scalar log as the market
    ' state scorer.
    Return AutomaticATS_CalculateScalar(oMethod, oCombinationResults, aTradeInfo, dStartDate, dEndDate, colParam, oLogScalarCalc)

  End Function

#End Region

End Class
