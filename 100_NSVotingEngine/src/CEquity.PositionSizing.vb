' Helpers for position sizing in the equity simulation: they evaluate one market state's
' allocation method for a sub-ranker, pick exit orders for a date window, choose the active market
' state for a record, pre-fill market-state value arrays and write CSV rows of optimization
' results. Market-state values are held in Short arrays where -1 marks an unset slot, and
' GetMarketStateForRecord reads a two-dimensional array of them, taking the first state whose
' value is above zero. The header from DumpOptimizationFileHeader must be written before the rows
' from DumpOptimizationStats, because both emit columns in the same fixed order.
Imports System.IO
Imports CallaRo


Partial Public Class CEquity
    Implements IDisposable, IDPCache

#Region "Private Methods"
#Region "Used in Position Sizing"

    '07/21/2009
    Private Function RunMarketStateForSubRank(ByVal oSubRanker As CITSSubRanker,
                                              ByVal bLongs As Boolean,
                                              ByVal oDPManager As IOTDPMgr,
                                              ByVal oSignalWatch As IOTSignalWatch,
                                              ByVal colDPs As SortedList(Of String, CNSDPBase),
                                              ByVal oMarketState As CITSMarketState,
                                              ByVal oParameters As CEquityParameters,
                                              ByVal adSimDates() As DateTime,
                                              ByVal aoEquityOrders() As CEquityOrder,
                                              ByVal dOptimalF As Double,
                                              ByVal oResultsFile As StreamWriter,
                                              ByVal oLogFile As StreamWriter,
                                              ByRef oBestEquity As CEquityRunDetails,
                                              ByRef oBestStats As CEquityStatistics) As Boolean

        ' The candidate run and its statistics start fresh on each call; they only replace the
        ' caller's best run if the checks below accept them.
        Dim oEquity As New CEquityRunDetails
        Dim oStats As New CEquityStatistics
        Dim arrActiveTradeInfo() As CTradeInfo = Nothing
        Dim bNewBest As Boolean

        Dim sMSName As String = String.Empty

        ' The state label appears in the progress text only when the name is non-empty and not
        ' "Default" (compared case-insensitively), so the default state shows just the method and
        ' sub-ranker names.
        If oMarketState.Name <> String.Empty AndAlso String.Compare(oMarketState.Name, "Default", True) <> 0 Then
            sMSName = "- " & oMarketState.Name & " "
        End If

        goProcess.ProcessMajor = TL("Determining %1 sort order for '%2 %3- %4'...",
                                New Object() {If(bLongs, "Longs", "Shorts"), oMarketState.Method.Name, sMSName, oSubRanker.Name})

        oEquity.dOptimalF = dOptimalF
        oEquity.tOptimizedParams = oBestEquity.tOptimizedParams
        ' Margin works out to 1 / leverage; for example, a leverage of 2 gives (100 / 2) / 100 =
        ' 0.5. A negative result falls back to 1.
        oEquity.dMargin = (100 / oParameters.fLeverage) / 100
        If oEquity.dMargin <= 0 Then oEquity.dMargin = 1
        oEquity.dCurrentCash = oParameters.dblStartingBalance
        oEquity.dCurrentEquity = oParameters.dblStartingBalance
        oEquity.dCurrentBP = 0
        oEquity.bConstraintsMet = True

        ' The per-date arrays get one slot for each simulation date. Entry details get a fixed
        ' 25001 slots (indexes 0 to 25000), whatever the number of dates.
        ReDim oEquity.afEquity(0 To adSimDates.Length - 1)
        ReDim oEquity.afOptionHedge(0 To adSimDates.Length - 1)
        ReDim oEquity.adSimDates(0 To adSimDates.Length - 1)
        ReDim oEquity.afPercentInvested(0 To adSimDates.Length - 1)
        ReDim oEquity.aoEntryDetails(25000)

        ' The allocation method fills the candidate run and statistics, and its Boolean result
        ' says whether the candidate beats the current best.
        bNewBest = oMarketState.AllocationMethod.Optimized(oEquity, oStats, oBestEquity, oBestStats)

        ' A candidate is accepted if it beats the best and meets constraints, or if it meets
        ' constraints when the best does not, even if it is not better. It is also accepted if it
        ' is better and both runs fail constraints. A better candidate that fails constraints
        ' never replaces a best run that meets them.
        If (bNewBest And oEquity.bConstraintsMet) OrElse
        (oEquity.bConstraintsMet And Not oBestEquity.bConstraintsMet) OrElse
        (bNewBest And oEquity.bConstraintsMet = oBestEquity.bConstraintsMet) Then
            ' The parameters are ByRef, so the caller's best run and statistics are replaced by
            ' this call's objects, and True tells the caller a new best was set.
            oBestEquity = oEquity
            oBestStats = oStats
            Return True
        End If

        Return False

    End Function

    Private Sub GetExitOrders(ByVal aoEquityOrders() As CEquityOrder,
                        ByVal sMarketState As String,
                        ByVal dMarketDate As DateTime,
                        ByVal dNextMarketDate As DateTime,
                        ByRef aoExitOrders() As CEquityOrder)

        Dim nArraySize As Integer
        Dim n As Integer

        ' The output first gets room for every order, then is trimmed to the number actually
        ' matched, so the order of the input is kept.
        ReDim aoExitOrders(0 To aoEquityOrders.Length - 1)
        For n = 0 To aoEquityOrders.Length - 1
            With aoEquityOrders(n)
                ' The date window is half-open: an order dated exactly on dNextMarketDate belongs
                ' to the next window, not this one.
                If .dDate >= dMarketDate AndAlso .dDate < dNextMarketDate Then
                    If .bExit Then
                        ' An empty market state name matches every exit order; otherwise the order
                        ' must list that state.
                        If sMarketState = String.Empty OrElse .colMarketStates.Contains(sMarketState) Then
                            aoExitOrders(nArraySize) = aoEquityOrders(n)
                            nArraySize += 1
                        End If
                    End If
                End If
            End With
        Next n

        ' If nothing matched, the trim gives an empty array (bounds 0 to -1), not Nothing.
        If aoExitOrders.Length <> nArraySize Then
            ReDim Preserve aoExitOrders(0 To nArraySize - 1)
        End If

    End Sub


    Private Function GetMarketStateForRecord(ByVal nRecord As Integer,
                                           ByVal oListMarketStates As List(Of CITSMarketState),
                                           ByVal arrMarketStatesValues As Short(,)) As CITSMarketState

        Dim nMS As Integer

        ' The states are checked in list order, so when several states are above zero for a
        ' record, the earliest in the list wins. Zero or -1 (unset) never selects a state.
        For nMS = 0 To oListMarketStates.Count - 1
            If arrMarketStatesValues(nRecord, nMS) > 0 Then
                Return oListMarketStates(nMS)
            End If
        Next nMS

        'Return the default/empty market state 
        Return Nothing

    End Function

    '12/6/13
    Private Sub PreCalculateMarketStatesValuesConcurrent(ByVal allMarketStates As List(Of CITSMarketState),
                                                         ByVal adSimDates() As DateTime,
                                                         ByVal arrMarketStateValues As Short(,,),
                                                         ByVal oDPCache As IDPCache,
                                                         ByVal nPeriodicity As enuPeriodicity,
                                                         ByVal nCompression As Short,
                                                         ByVal oLogFile As StreamWriter,
                                                         ByVal bHistoricalSimulation As Boolean)

        Dim bNoEnabledMarketStates As Boolean

        ' Only slot 0 of the third dimension is reset to -1 for each date and state; other slots
        ' keep whatever they held.
        For i As Integer = 0 To adSimDates.Length - 1
            For j As Integer = 0 To allMarketStates.Count - 1
                arrMarketStateValues(i, j, 0) = -1
            Next
        Next

        '4/2/15
        For ms As Integer = 0 To allMarketStates.Count - 1

            ' The flag is set when any state is disabled or when a state's calculation returns
            ' True. Disabled states are not calculated at all.
            If allMarketStates.Item(ms).Enabled = False Then
                bNoEnabledMarketStates = True
                Continue For
            End If

            If allMarketStates.Item(ms).CalculateMarketStateValues(ms, adSimDates, arrMarketStateValues, allMarketStates,
                                                                   oDPCache, nPeriodicity, nCompression, oLogFile, bHistoricalSimulation) Then
                bNoEnabledMarketStates = True
            End If
        Next

        ' When the flag was never set and there is exactly one state, its slot-0 values are forced
        ' to 0 for every date, replacing whatever the calculation wrote.
        If Not bNoEnabledMarketStates AndAlso allMarketStates.Count = 1 Then
            For nRecord As Integer = 0 To adSimDates.Length - 1
                arrMarketStateValues(nRecord, 0, 0) = 0
            Next
        End If

    End Sub

    '8/28/14
    Private Sub PreCalculateMarketStatesValuesSimple(ByVal allMarketStates As List(Of CITSMarketState),
                                                       ByVal adSimDates() As DateTime,
                                                       ByVal arrMarketStateValues As Short(,),
                                                       ByVal oDPCache As IDPCache,
                                                       ByVal nPeriodicity As enuPeriodicity,
                                                       ByVal nCompression As Short,
                                                       ByVal oLogFile As StreamWriter,
                                                       ByVal bHistoricalSimulation As Boolean)

        Dim nRecord As Integer
        Dim bNoEnabledMarketStates As Boolean

        ' Only column 0 is reset to -1, over every row of the array; columns for the other states
        ' are left as passed in. Rows are bounded by the array itself, not by the number of
        ' simulation dates.
        For nRecord = 0 To arrMarketStateValues.GetUpperBound(0)
            arrMarketStateValues(nRecord, 0) = -1
        Next

        For nMS As Integer = 0 To allMarketStates.Count - 1

            If allMarketStates.Item(nMS).Enabled = False Then
                bNoEnabledMarketStates = True
                Continue For
            End If

            ' Unlike the three-dimensional version, this overload is not given the full list of
            ' states.
            If allMarketStates.Item(nMS).CalculateMarketStateValues(nMS, adSimDates, arrMarketStateValues,
                                                                    oDPCache, nPeriodicity, nCompression, oLogFile, bHistoricalSimulation) Then
                bNoEnabledMarketStates = True
            End If

        Next

        ' With a single state, no disabled states and no True result, every record gets 0. Because
        ' GetMarketStateForRecord needs a value above zero, every record then resolves to Nothing,
        ' the default state.
        If Not bNoEnabledMarketStates AndAlso allMarketStates.Count = 1 Then
            For nRecord = 0 To arrMarketStateValues.GetUpperBound(0)
                arrMarketStateValues(nRecord, 0) = 0
            Next
        End If

    End Sub

    Private Sub DumpOptimizationFileHeader(ByVal oState As CITSMarketState,
                                         ByVal oDumpFile As StreamWriter)
        ' Parameter names come first, then the fixed statistics names. The order must stay in step
        ' with the values appended in DumpOptimizationStats, or the columns will not line up.
        Dim oSB As New System.Text.StringBuilder(2000)
        Dim n As Integer

        With oState
            For n = 0 To .NumParameters - 1
                oSB.Append(.ParameterName(n))
                oSB.Append(",")
            Next
        End With
        '**{Normal Stats}**
        oSB.Append("StartingEquity,HighEquity,LowEquity,FinalEquity,NetProfit,ROI,MDD,MDD%,MDD%Date" &
                   ",LgestLossOnEquity,ProfitFactor,Return-DD Ratio,SharpeRatio,AvgAnnROI,AvgAnnMDD,CalmarRatio" &
                   ",MaxPosSize,$MaxPosSize,MinPosSize,$MinPosSize,AvgPosSize,AgvPosSize$,NumTrades,PercProfTrades" &
                   ",WinLossRatio,LargestWin,LargestWin%,AverageWin,AverageWin%,MaxConsecWins,LargestLoss,LargestLoss%" &
                   ",AverageLoss,AverageLoss%,MaxConsecLosss,AvgProfit,AvgProfit%,AvgInvested,ProfitStdDev")

        ' WriteLine receives the StringBuilder as an object and writes its text.
        oDumpFile.WriteLine(oSB)

    End Sub

    Private Sub DumpOptimizationStats(ByVal oState As CITSMarketState,
                                   ByVal oStats As CEquityStatistics,
                                   ByVal oDumpFile As StreamWriter)

        Dim oSB As New System.Text.StringBuilder(2000)
        Dim n As Integer

        ' Parameter values are appended in the same index order as the names in the header, so
        ' each value sits under its own column.
        With oState
            For n = 0 To .NumParameters - 1
                oSB.Append(.ParameterValue(n))
                oSB.Append(",")
            Next
        End With

        'equity statistics
        oSB.Append(oStats.dblStartingEquity)
        ' Each statistic is followed by a comma, including the last, so every data row ends with
        ' one more separator than the header. The drawdown date and the numbers are written in
        ' their default text form.
        oSB.Append(",")
        oSB.Append(oStats.dblEquityHigh)
        oSB.Append(",")
        oSB.Append(oStats.dblEquityLow)
        oSB.Append(",")
        oSB.Append(oStats.dblEndingEquity)
        oSB.Append(",")
        oSB.Append(oStats.dblNetProfit)
        oSB.Append(",")
        oSB.Append(oStats.fROI)
        oSB.Append(",")
        oSB.Append(oStats.dblMaxDrawDownDollar)
        oSB.Append(",")
        oSB.Append(oStats.fMaxDrawDownPercent)
        oSB.Append(",")
        oSB.Append(oStats.dMaxDrawDownDate)
        oSB.Append(",")
        oSB.Append(oStats.fLargestLossOnEquity)
        oSB.Append(",")
        oSB.Append(oStats.fProfitFactor)
        oSB.Append(",")
        oSB.Append(oStats.fReturnDrawDownRatio)
        oSB.Append(",")
        oSB.Append(oStats.fSharpeRatioModified)
        oSB.Append(",")
        oSB.Append(oStats.fAvgYealryROI)
        oSB.Append(",")
        oSB.Append(oStats.fAvgYearlyDrawdownPercent)
        oSB.Append(",")
        oSB.Append(oStats.fCalmarRatio)
        oSB.Append(",")
        oSB.Append(oStats.dblMaxSizeShares)
        oSB.Append(",")
        oSB.Append(oStats.dblMaxSizeDollar)
        oSB.Append(",")
        oSB.Append(oStats.dblMinSizeShares)
        oSB.Append(",")
        oSB.Append(oStats.dblMinSizeDollar)
        oSB.Append(",")
        oSB.Append(oStats.dblAvgSizeShares)
        oSB.Append(",")
        oSB.Append(oStats.dblAvgSizeDollar)
        oSB.Append(",")
        oSB.Append(oStats.nNumberOfTrades)
        oSB.Append(",")
        oSB.Append(oStats.dblHR)
        oSB.Append(",")
        oSB.Append(oStats.fWinLossRatio)
        oSB.Append(",")
        oSB.Append(oStats.dblLargestWin)
        oSB.Append(",")
        oSB.Append(oStats.fLargestWinPercent)
        oSB.Append(",")
        oSB.Append(oStats.dblAvgWinDollar)
        oSB.Append(",")
        oSB.Append(oStats.dblAvgWinPercent)
        oSB.Append(",")
        oSB.Append(oStats.nMaxConsecutiveWins)
        oSB.Append(",")
        oSB.Append(oStats.dblLargestLoss)
        oSB.Append(",")
        oSB.Append(oStats.fLargestLossPercent)
        oSB.Append(",")
        oSB.Append(oStats.dblAveLossDollar)
        oSB.Append(",")
        oSB.Append(oStats.dblAvgLossPercent)
        oSB.Append(",")
        oSB.Append(oStats.nMaxConsecutiveLosses)
        oSB.Append(",")
        oSB.Append(oStats.dblAvgGainDollar)
        oSB.Append(",")
        oSB.Append(oStats.fAvgGainPercent)
        oSB.Append(",")
        oSB.Append(oStats.fAvgInvestedPercent)
        oSB.Append(",")
        oSB.Append(oStats.fGainStandardDeviation)
        oSB.Append(",")

        oDumpFile.WriteLine(oSB.ToString)
    End Sub

#End Region


#End Region


End Class
