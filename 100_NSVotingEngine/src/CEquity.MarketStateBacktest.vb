' Runs a day-by-day backtest in which a precomputed market-state index for each simulation date
' decides which state's orders are active. Results go into a CEquityRunDetails as an equity curve,
' a percent-invested curve and entry records. RunMarketStateSimple drives the loop: it replays
' closing orders queued for the day, handles state switches, builds the day's order list and feeds
' each order to ProcessOrder. On a state switch it either closes all positions or keeps the
' leaving state's pending exits. ProcessClosingOrders either processes a closing order at once or
' queues it in a date-keyed dictionary that the loop drains on later days. GetExitsForMarketState
' gathers one state's exit orders that still match open entries, and statistics and constraint
' checks run once after the loop outside right-edge mode.
Imports System.IO
Imports System.Text
Imports CallaRo
Imports CallaRo.modMain

Partial Public Class CEquity
    Implements IDisposable
    Implements IDPCache

    ''' <summary>
    ''' Simulates the whole date range for one method. State shared between days lives in local
    ''' collections (the pending queue, the exit dictionary and the processed-order set) and in
    ''' oEquityDetails, which every ProcessOrder call updates. In right-edge mode (bRighEdge) every
    ''' date but the last only records the market state, so orders are built and processed only on
    ''' the final date. That mode reads adSimDates(0) and adSimDates(1) when it fetches orders, so
    ''' it needs at least two dates. oEquityDetails, oMethod and oParameters are dereferenced before
    ''' any check and must not be Nothing.
    ''' </summary>
    Private Sub RunMarketStateSimple(ByVal oDPManager As IOTDPMgr,
                                     ByVal oSignalWatch As IOTSignalWatch,
                                     ByVal colDPs As SortedList(Of String, CNSDPBase),
                                     ByVal oMethod As CITSMethod,
                                     ByVal oMarketState As CITSMarketState,
                                     ByVal oParameters As CEquityParameters,
                                     ByVal adSimDates() As Date,
                                     ByVal bRighEdge As Boolean,
                                     ByVal bNewSignals As Boolean,
                                     ByVal bPendingSignals As Boolean,
                                     ByRef colEntriesBySymbol As SortedList(Of String, CEntryDetails),
                                     ByVal colEntriesByDate As SortedList(Of Date, SortedList(Of String, CEntryDetails)),
                                     ByVal colCurrentPositions As Dictionary(Of String, CGenericPositionInfo),
                                     ByRef colClosedPositions As SortedList(Of String, CEntryDetails),
                                     ByVal aoEquityOrdersOrig() As CEquityOrder,
                                     ByVal colTradesByTradeIdOrig As SortedList(Of Integer, CEquityOrder()),
                                     ByVal dOptimalFOrig As Double,
                                     ByVal bOptimize As Boolean,
                                     ByVal bAnyOptimizations As Boolean,
                                     ByVal sParams As String,
                                     ByVal oResultsFile As StreamWriter,
                                     ByVal oLogFile As StreamWriter,
                                     ByVal oOptionsHedgingReportFile As StreamWriter,
                                     ByVal oOptionsHedgingTradesFile As StreamWriter,
                                     ByRef oCurMarketState As CITSMarketState,
                                     ByRef oPrevMarketState As CITSMarketState,
                                     ByRef oBestEquity As CEquityRunDetails,
                                     ByRef oEquityDetails As CEquityRunDetails,
                                     ByRef oStats As CEquityStatistics,
                                     ByRef sLogInfo As StringBuilder)

        ' Shared by every ProcessOrder call and by ApplyOptionsHedging for the whole run, so its
        ' contents carry over from one day to the next instead of being rebuilt per day.
        Dim colInvestment As New SortedList(Of Integer, Double)

        Dim aoClosingOrders() As CEquityOrder
        Dim aoStateOrders() As CEquityOrder
        ' Trade map filled by whichever loader last ran (LoadMarketStateEquityOrders or
        ' GetEquityOrdersRightEdge). It stays Nothing until the first active market state is
        ' loaded, and it is handed to ProcessOrder and stored with queued closing orders.
        Dim colTradesByTradeId As SortedList(Of Integer, CEquityOrder())
        Dim dOptimalF As Double
        Dim aoTrades() As CTradeInfo = Nothing
        ' True when equity is negative or the protection level has been violated. While True the
        ' day's order loop is skipped, but options hedging, stat updates and the allocation
        ' adjustment still run.
        Dim bProcess As Boolean
        ' Running count of entry-detail records, passed to the processing calls. After the loop it
        ' sets the final length of aoEntryDetails.
        Dim nLogRecord As Integer
        ' The day's final order list, rebuilt on every active day by ApplyMarketState or
        ' GetExitOrders and then ResortOrders. It is walked by position through
        ' oEquityDetails.nEquityIndex.
        Dim aoEquityOrders() As CEquityOrder
        Dim aoFilteredOrders() As CEquityOrder
        Dim aoRankedOrders() As CEquityOrder

        Dim sLogLine As String = String.Empty

        'Order matching (fast search for not-yet processed orders)
        Dim colAllOrdersFromMarketState As New SortedSet(Of CEquityOrdersCollection)(New CEquityOrderCollectionComparer(oParameters.bReuseIntradayMoney))
        ' In this method these collections are touched only by ResortOrders and live for the whole
        ' run, so their contents carry over from day to day.
        Dim colProcessedEquityOrders As New HashSet(Of String)
        Dim colPotentiallyEligibleEquityOrders As New List(Of CEquityOrder)

        Dim sKey As String
        Dim dCurDate As Date
        Dim sLogDetails2 As String

        ' Separate holders for the leaving state's orders, so loading them does not overwrite
        ' colTradesByTradeId and dOptimalF of the state being entered.
        Dim aoExitOrders() As CEquityOrder
        Dim colTradesByTradeId2 As SortedList(Of Integer, CEquityOrder())
        Dim dOptimalF2 As Double

        'Cancel/Close Orders
        Dim colMarketStateExits As New Dictionary(Of String, CEquityOrder)(StringComparer.CurrentCultureIgnoreCase)
        ' Symbols returned by GetExclusiveSymbols for the current state and passed to
        ' FilterOrders. It is reloaded on every active day.
        Dim colExcludeSymbols As HashSet(Of String)
        ' Row n holds the index into oMethod.MarketStates that is active on adSimDates(n), or a
        ' negative value when no state applies. The single column and Int16 element type limit the
        ' index to 32767.
        Dim aasMatrix(,) As Int16

        Dim oEntryDetails As CEntryDetails

        Dim colEquityDetailsBySymbol As New SortedList(Of String, CEntryDetails) 'this is only used for optimization within the market state!

        ' Closing orders dated on or after the next simulation date wait here, keyed by their own
        ' date. The top of the date loop drains only the entry whose key equals the day's
        ' dCurrentDate exactly.
        Dim colMarketStateOrdersForDate As New Dictionary(Of Date, CMarketStateOrdersForDate)
        Dim oMarketStateOrdersForDate As CMarketStateOrdersForDate

        Dim sLogDetails As String
        Dim nNewProgress As Integer
        ' Starts at -1 so the first date always reports progress, even when its percentage rounds
        ' to 0.
        Dim nOldProgress As Integer = -1

        ' Keys are gathered while enumerating the queued orders and removed afterwards, because
        ' removing from Orders while iterating its Values would invalidate the enumeration.
        Dim colProcessedOrders As New List(Of String)

        ' Both ByRef outputs start empty so the caller sees only states met during this run. After
        ' the loop oCurMarketState holds whatever the last date left in it, which the allocation
        ' constraint check uses.
        oCurMarketState = Nothing
        oPrevMarketState = Nothing

        ' A Nothing list is replaced. colEntriesBySymbol is ByRef, so the caller receives the new
        ' list; colEntriesByDate is ByVal, so a list created for it stays local to this call.
        If colEntriesBySymbol Is Nothing Then colEntriesBySymbol = New SortedList(Of String, CEntryDetails)
        If colEntriesByDate Is Nothing Then colEntriesByDate = New SortedList(Of Date, SortedList(Of String, CEntryDetails))

        'Trace statement -- Start:
        If oLogFile IsNot Nothing Then
            Dim sLogInfo2 As New StringBuilder(2000)
            Dim nLastPrice As Integer = -1
            Dim sLastPriceTime As String = String.Empty

            ' Writes one header line naming the state and its parameters. For example, parameters
            ' A=1 and B=2 produce "##########  Name  ########## A=1,B=2," with a trailing comma.
            ' Nothing is written when the state has no parameters.
            If oMarketState IsNot Nothing AndAlso oMarketState.NumParameters > 0 Then
                sLogInfo2.Append("##########  ")
                sLogInfo2.Append(oMarketState.Name)
                sLogInfo2.Append("  ########## ")
                For nParam As Integer = 0 To oMarketState.NumParameters - 1
                    sLogInfo2.Append(oMarketState.ParameterName(nParam))
                    sLogInfo2.Append("=")
                    sLogInfo2.Append(oMarketState.ParameterValue(nParam))
                    sLogInfo2.Append(",")
                Next
                oLogFile.WriteLine(sLogInfo2)
            End If
        End If
        'Trace statement -- End.

        oEquityDetails.dOptimalF = dOptimalFOrig

        ' The best run's optimized parameters carry into this run; without a previous best the
        ' existing value is kept.
        If oBestEquity IsNot Nothing Then oEquityDetails.tOptimizedParams = oBestEquity.tOptimizedParams

        ' Margin is the reciprocal of leverage: leverage 2 gives (100/2)/100 = 0.5, and leverage 1
        ' gives 1. A negative result, such as -0.25 from leverage -4, falls back to full margin 1.
        oEquityDetails.dMargin = (100 / oParameters.fLeverage) / 100
        If oEquityDetails.dMargin <= 0# Then oEquityDetails.dMargin = 1#

        ' Cash is reset only in a normal backtest, so right-edge runs keep the cash already in
        ' oEquityDetails. Equity and buying power always restart at the starting balance.
        If bRighEdge = False Then oEquityDetails.dCurrentCash = oParameters.dblStartingBalance
        oEquityDetails.dCurrentEquity = oParameters.dblStartingBalance
        oEquityDetails.dCurrentBP = oParameters.dblStartingBalance

        ' Starts as met; the checks after the loop can only turn it False.
        oEquityDetails.bConstraintsMet = True

        oEquityDetails.bDisplayHedgeLevel = oMethod.DisplayHedgeLevel

        ' The per-date output arrays match adSimDates one to one. aoEntryDetails is preallocated
        ' with 25001 slots and trimmed after the loop.
        oEquityDetails.afEquity = New Single(adSimDates.Length - 1) {}
        oEquityDetails.afOptionHedge = New Single(adSimDates.Length - 1) {}
        oEquityDetails.adSimDates = New Date(adSimDates.Length - 1) {}
        oEquityDetails.afPercentInvested = New Single(adSimDates.Length - 1) {}
        oEquityDetails.aoEntryDetails = New CEntryDetails(25000) {}

        ReDim aasMatrix(adSimDates.Length - 1, 0)

        ' Fills aasMatrix for every date before the loop, so the loop only reads state indexes.
        ' The last argument tells it whether this is a normal rather than a right-edge run.
        PreCalculateMarketStatesValuesSimple(oMethod.MarketStates, adSimDates, aasMatrix, Me, oParameters.nBasePeriodicity, oParameters.nBaseCompression, oLogFile, bRighEdge = False)

        'Day Cycle
        oCurMarketState = Nothing

        For nDate As Integer = 0 To adSimDates.Length - 1

            ' The list is reused each day, so it only holds positions closed on the current date.
            If colClosedPositions IsNot Nothing Then colClosedPositions.Clear()

            ' End of the current day's order window. With three simulation dates, indexes 0 and 1
            ' take the following simulation date, and index 2 asks the default trading-period
            ' object for the next trade date. An order belongs to the day when dCurrentDate <=
            ' dDate < dCurDate.
            dCurDate = If(nDate < adSimDates.Length - 1,
                          adSimDates(nDate + 1),
                          oParameters.oDefaultTP.NextTradeDate(adSimDates(nDate)))

            oEquityDetails.nRunDetailIndex = nDate

            ' Start-of-day snapshot. It stays as the recorded value for days left early through
            ' Continue For, and is overwritten after orders are processed.
            oEquityDetails.afEquity(nDate) = CSng(oEquityDetails.dCurrentEquity)
            oEquityDetails.afPercentInvested(nDate) = CSng(oEquityDetails.dPercentInvested) * 100
            oEquityDetails.adSimDates(nDate) = adSimDates(nDate)

            ' On the first date, dPreviousDate becomes whatever dCurrentDate oEquityDetails held
            ' before the call.
            oEquityDetails.dPreviousDate = oEquityDetails.dCurrentDate
            oEquityDetails.dCurrentDate = adSimDates(nDate)

            oEquityDetails.dNextDate = dCurDate

            ' Computed from the Single snapshot just stored, so it reflects equity at the start of
            ' the day.
            bProcess = (oEquityDetails.afEquity(nDate) < 0 OrElse oEquityDetails.bProtectionLevelViolated)

            ' Percentage of dates started; for example, with 250 dates, index 100 gives 40. The
            ' shared progress value is written only when the integer changes.
            nNewProgress = CInt((100.0F * nDate / adSimDates.Length))
            If nNewProgress <> nOldProgress Then
                goProcess.ProcessPercent = nNewProgress
                nOldProgress = nNewProgress
            End If

            'Process the pending orders that were queued for the current date.
            If colMarketStateOrdersForDate.TryGetValue(oEquityDetails.dCurrentDate, oMarketStateOrdersForDate) Then
                colProcessedOrders.Clear()
                For Each oOrder As CallaRo.CEquityOrder In oMarketStateOrdersForDate.Orders.Values
                    ' Queued orders outside the day's window are skipped. Because only processed
                    ' keys are removed, they stay queued, and the date entry is dropped only once
                    ' it is empty.
                    If oOrder.dDate < oEquityDetails.dCurrentDate OrElse oOrder.dDate >= oEquityDetails.dNextDate Then Continue For

                    ProcessOrder(oSignalWatch,
                                 oDPManager,
                                 colDPs,
                                 colInvestment,
                                 Double.NaN,
                                 oMarketStateOrdersForDate.MarketState,
                                 New List(Of CSimulationMethodBase)(New CSimulationMethodBase() {oMarketStateOrdersForDate.MarketState.AllocationMethod}),
                                 oParameters,
                                 oOrder,
                                 Nothing,
                                 colTradesByTradeId,
                                 True,
                                 colEntriesBySymbol,
                                 colEntriesByDate,
                                 colEquityDetailsBySymbol,
                                 colClosedPositions,
                                 nLogRecord,
                                 oEquityDetails,
                                 sLogDetails,
                                 sLogInfo)

                    If sLogDetails <> String.Empty Then
                        If oLogFile IsNot Nothing Then oLogFile.WriteLine(sLogDetails)
                    End If
                    ' Same key form ProcessClosingOrders used when queueing, so the removal below
                    ' hits the stored entry.
                    colProcessedOrders.Add(GetKey(oOrder, True, False))
                Next
                For Each sProcessedKey As String In colProcessedOrders
                    oMarketStateOrdersForDate.Orders.Remove(sProcessedKey)
                Next
                'Remove the date once all of its pending orders have been processed.
                If oMarketStateOrdersForDate.Orders.Count = 0 Then
                    colMarketStateOrdersForDate.Remove(oEquityDetails.dCurrentDate)
                End If
            End If

            ' A negative matrix value means no state applies on this date.
            oCurMarketState = If(aasMatrix(nDate, 0) < 0, Nothing, oMethod.MarketStates(aasMatrix(nDate, 0)))

            ' In right-edge mode, every date except the last only tracks the state.
            ' oPrevMarketState therefore reaches the last date holding the state of the day
            ' before, and that drives the switch detection there.
            If bRighEdge AndAlso nDate < adSimDates.Length - 1 Then

                oPrevMarketState = oCurMarketState

            Else
                'Close the open positions at the end of the back testing period.
                If oMethod.AutomaticATS AndAlso oEquityDetails.dCurrentDate < oParameters.dBTEndDate AndAlso oEquityDetails.dNextDate >= oParameters.dBTEndDate Then

                    ' With AutomaticATS, the day whose window crosses dBTEndDate closes every open
                    ' entry. That is the day when dCurrentDate is before the end date and
                    ' dNextDate is on or after it.
                    GetClosingOrdersForMarketState(oEquityDetails.dCurrentDate,
                                                   oEquityDetails.dPreviousDate,
                                                   oEquityDetails.dNextDate,
                                                   String.Empty,
                                                   colEntriesBySymbol,
                                                   colDPs,
                                                   oLogFile,
                                                   False,
                                                   True,
                                                   aoClosingOrders)
                    ' Closing orders here are processed immediately regardless of their date. They
                    ' run under the first market state, with no allocation list and no trade map,
                    ' unlike ProcessClosingOrders, which may queue them.
                    For Each oOrder As CallaRo.CEquityOrder In aoClosingOrders
                        ProcessOrder(oSignalWatch,
                                     oDPManager,
                                     colDPs,
                                     colInvestment,
                                     Double.NaN,
                                     oMethod.MarketStates(0),
                                     Nothing, oParameters,
                                     oOrder,
                                     Nothing,
                                     Nothing,
                                     True,
                                     colEntriesBySymbol,
                                     colEntriesByDate,
                                     colEquityDetailsBySymbol,
                                     colClosedPositions,
                                     nLogRecord,
                                     oEquityDetails,
                                     sLogDetails,
                                     sLogInfo)

                        If sLogDetails <> String.Empty Then
                            If oLogFile IsNot Nothing Then oLogFile.WriteLine(sLogDetails)
                        End If
                    Next

                    ' All positions were just closed, so pending exits of a previously left state
                    ' no longer apply.
                    colMarketStateExits.Clear()

                End If

                ' No state for today. If none was active before either, the day is skipped with
                ' only the start-of-day snapshot recorded.
                If oCurMarketState Is Nothing Then
                    If oPrevMarketState Is Nothing Then
                        Continue For 'There is no previously active market state, so there is nothing to do. 
                    Else
                        sLogDetails2 = String.Format("{0} - Market State Switch from {1} ({2}) to {3} ({4}).",
                                            Now.ToString, oPrevMarketState.Name, oEquityDetails.dPreviousDate, "(None)", oEquityDetails.dCurrentDate)
                        sLogInfo.AppendLine(sLogDetails2)
                        If oLogFile IsNot Nothing Then
                            oLogFile.WriteLine(sLogDetails2)
                        End If

                        oCurMarketState = oPrevMarketState 'Keep using the previous market state.

                        ' When the leaving state demands it, every entry is closed, equity is
                        ' adjusted by that state's allocation method and the snapshot is updated.
                        ' Resetting oPrevMarketState to Nothing makes later state-less days take
                        ' the skip path above.
                        If oCurMarketState.CloseAllTradesWhenLeaving = True Then
                            GetClosingOrdersForMarketState(oEquityDetails.dCurrentDate,
                                                           oEquityDetails.dPreviousDate,
                                                           oEquityDetails.dNextDate,
                                                           String.Empty,
                                                           colEntriesBySymbol,
                                                           colDPs,
                                                           oLogFile,
                                                           False,
                                                           True,
                                                           aoClosingOrders)
                            ProcessClosingOrders(aoClosingOrders,
                                                 colMarketStateOrdersForDate,
                                                 oSignalWatch,
                                                 oDPManager,
                                                 colDPs,
                                                 colInvestment,
                                                 oPrevMarketState,
                                                 oParameters,
                                                 colTradesByTradeId,
                                                 colEntriesBySymbol,
                                                 colEntriesByDate,
                                                 colEquityDetailsBySymbol,
                                                 colClosedPositions,
                                                 oLogFile,
                                                 nLogRecord,
                                                 oEquityDetails,
                                                 sLogDetails,
                                                 sLogInfo)
                            oPrevMarketState.AllocationMethod.AdjustEquity(oEquityDetails)
                            oEquityDetails.afEquity(nDate) = CSng(oEquityDetails.dCurrentEquity)
                            oEquityDetails.afPercentInvested(nDate) = CSng(oEquityDetails.dPercentInvested) * 100
                            oPrevMarketState = Nothing
                            Continue For
                        End If

                        ' Otherwise the previous state stays in effect for the day. Its orders are
                        ' loaded again and then narrowed by GetExitOrders below.
                        If bRighEdge Then
                            aoStateOrders = GetEquityOrdersRightEdge(oParameters,
                                                                     adSimDates(0),
                                                                     adSimDates(1),
                                                                     bNewSignals,
                                                                     bPendingSignals,
                                                                     oCurMarketState,
                                                                     Nothing,
                                                                     colTradesByTradeId,
                                                                     dOptimalF,
                                                                     Nothing,
                                                                     sLogInfo)
                        Else
                            LoadMarketStateEquityOrders(oParameters,
                                                        oCurMarketState,
                                                        bRighEdge = False,
                                                        aoEquityOrdersOrig,
                                                        colTradesByTradeIdOrig,
                                                        dOptimalFOrig,
                                                        aoStateOrders,
                                                        colTradesByTradeId,
                                                        dOptimalF)
                        End If

                        ' Falls back to the original order list when the loader left aoStateOrders
                        ' as Nothing. The list is narrowed to the window from dCurrentDate to
                        ' dCurDate.
                        GetExitOrders(If(aoStateOrders Is Nothing, aoEquityOrdersOrig, aoStateOrders),
                                      String.Empty,
                                      oEquityDetails.dCurrentDate,
                                      dCurDate,
                                      aoEquityOrders)

                        ' ResortOrders receives the day's list together with the persistent
                        ' matching collections and the pending exit dictionary. Its result in
                        ' aoEquityOrders is what the order loop walks.
                        ResortOrders(oEquityDetails.dCurrentDate,
                                     dCurDate,
                                     oCurMarketState.Name,
                                     oParameters.bReuseIntradayMoney,
                                     colAllOrdersFromMarketState,
                                     colProcessedEquityOrders,
                                     colPotentiallyEligibleEquityOrders,
                                     colMarketStateExits,
                                     aoEquityOrders)

                    End If
                Else

                    ' A switch is detected by Name, so two state objects with the same name count
                    ' as one state. On the first active day oPrevMarketState is Nothing, which
                    ' counts as a switch.
                    If oPrevMarketState Is Nothing OrElse oCurMarketState.Name <> oPrevMarketState.Name Then

                        sLogDetails2 = String.Format("{0} - Market State Switch from {1} ({2}) to {3} (Now={4}).",
                                            oEquityDetails.dCurrentDate, If(oPrevMarketState Is Nothing, "(None)", oPrevMarketState.Name), oEquityDetails.dPreviousDate,
                                            oCurMarketState.Name, Now.ToString)
                        sLogInfo.AppendLine(sLogDetails2)
                        If oLogFile IsNot Nothing Then
                            oLogFile.WriteLine(sLogDetails2)
                        End If

                        ' The entering state closes everything first, under its own allocation
                        ' method.
                        If oCurMarketState.CloseAllTradesWhenEntering = True Then
                            GetClosingOrdersForMarketState(oEquityDetails.dCurrentDate,
                                                           oEquityDetails.dPreviousDate,
                                                           oEquityDetails.dNextDate,
                                                           String.Empty,
                                                           colEntriesBySymbol,
                                                           colDPs,
                                                           oLogFile,
                                                           False,
                                                           True,
                                                           aoClosingOrders)
                            ProcessClosingOrders(aoClosingOrders,
                                                 colMarketStateOrdersForDate,
                                                 oSignalWatch,
                                                 oDPManager,
                                                 colDPs,
                                                 colInvestment,
                                                 oCurMarketState,
                                                 oParameters,
                                                 colTradesByTradeId,
                                                 colEntriesBySymbol,
                                                 colEntriesByDate,
                                                 colEquityDetailsBySymbol,
                                                 colClosedPositions,
                                                 oLogFile,
                                                 nLogRecord,
                                                 oEquityDetails,
                                                 sLogDetails,
                                                 sLogInfo)
                        End If

                        ' Handles the state being left: either close all of its positions, or keep
                        ' its pending exit orders so they can still fire after the switch.
                        If oPrevMarketState IsNot Nothing Then
                            ' Cleared first so that exits recorded at an earlier switch do not
                            ' linger after the close-all.
                            If oPrevMarketState.CloseAllTradesWhenLeaving Then
                                colMarketStateExits.Clear()
                                GetClosingOrdersForMarketState(oEquityDetails.dCurrentDate,
                                                               oEquityDetails.dPreviousDate,
                                                               oEquityDetails.dNextDate,
                                                               String.Empty,
                                                               colEntriesBySymbol,
                                                               colDPs,
                                                               oLogFile,
                                                               False,
                                                               True,
                                                               aoClosingOrders)

                                ProcessClosingOrders(aoClosingOrders,
                                                     colMarketStateOrdersForDate,
                                                     oSignalWatch,
                                                     oDPManager,
                                                     colDPs,
                                                     colInvestment,
                                                     oPrevMarketState,
                                                     oParameters,
                                                     colTradesByTradeId,
                                                     colEntriesBySymbol,
                                                     colEntriesByDate,
                                                     colEquityDetailsBySymbol,
                                                     colClosedPositions,
                                                     oLogFile,
                                                     nLogRecord,
                                                     oEquityDetails,
                                                     sLogDetails,
                                                     sLogInfo)
                            Else
                                ' In right-edge mode the leaving state's orders come from
                                ' GetEquityOrdersRightEdge over the first two simulation dates.
                                ' Otherwise they come from the original order list.
                                If bRighEdge Then

                                    aoExitOrders = GetEquityOrdersRightEdge(oParameters,
                                                                            adSimDates(0),
                                                                            adSimDates(1),
                                                                            bNewSignals,
                                                                            bPendingSignals,
                                                                            oPrevMarketState,
                                                                            Nothing,
                                                                            colTradesByTradeId,
                                                                            dOptimalF,
                                                                            Nothing,
                                                                            sLogInfo)

                                Else
                                    'Note that under normal circumstances, the equity orders are loaded when the method and market state objects are created.
                                    LoadMarketStateEquityOrders(oParameters,
                                                                oPrevMarketState,
                                                                bRighEdge = False,
                                                                aoEquityOrdersOrig,
                                                                colTradesByTradeIdOrig,
                                                                dOptimalFOrig,
                                                                aoExitOrders,
                                                                colTradesByTradeId2,
                                                                dOptimalF2)

                                End If

                                ' Exit orders from today onward with no upper date bound, so exits
                                ' scheduled for later days are captured too.
                                GetExitOrders(aoExitOrders,
                                              String.Empty,
                                              oEquityDetails.dCurrentDate,
                                              Date.MaxValue,
                                              aoClosingOrders)

                                For Each oClosingOrder As CEquityOrder In aoClosingOrders

                                    If Not colEntriesBySymbol.TryGetValue(GetKey(oClosingOrder, True, True), oEntryDetails) Then Continue For 'A closing order must have a matching entry detail record so that the position to be closed can be identified

                                    ' Stored under the same key form the order loop uses to retire
                                    ' them. When two exits share a key, the first one is kept.
                                    sKey = GetKey(oClosingOrder, True, False)
                                    If Not colMarketStateExits.ContainsKey(sKey) Then colMarketStateExits.Add(sKey, oClosingOrder)
                                Next

                            End If
                        End If

                    End If

                    ' From here on the entering state is the previous state for tomorrow's switch
                    ' check. The right-edge call below also fetches its orders with the open
                    ' positions in colCurrentPositions.
                    oPrevMarketState = oCurMarketState

                    If bRighEdge Then
                        aoStateOrders = GetEquityOrdersRightEdge(oParameters,
                            adSimDates(0),
                            adSimDates(1),
                            bNewSignals,
                            bPendingSignals,
                            oPrevMarketState,
                            colCurrentPositions,
                            colTradesByTradeId,
                            dOptimalF,
                            Nothing,
                            sLogInfo)
                    Else
                        LoadMarketStateEquityOrders(oParameters,
                                                oCurMarketState,
                                                bRighEdge = False,
                                                aoEquityOrdersOrig,
                                                colTradesByTradeIdOrig,
                                                dOptimalFOrig,
                                                aoStateOrders,
                                                colTradesByTradeId,
                                                dOptimalF)
                    End If

                    ' With authorization, the state's FilterOrders narrows the orders for the
                    ' window and excludes the symbols from GetExclusiveSymbols. Without it, all
                    ' loaded orders pass through unfiltered.
                    If goSecurity.AuthorizedITS() Then
                        'Get new list of symbols
                        colExcludeSymbols = oMethod.GetExclusiveSymbols(oCurMarketState.Name)

                        'Populate potential signals
                        oCurMarketState.FilterOrders(aoStateOrders,
                                                     oEquityDetails.dCurrentDate,
                                                     dCurDate,
                                                     oParameters.nBasePeriodicity,
                                                     oParameters.nBaseCompression,
                                                     colExcludeSymbols,
                                                     Me,
                                                     oLogFile,
                                                     aoFilteredOrders,
                                                     sLogInfo)
                    Else
                        aoFilteredOrders = aoStateOrders
                    End If

                    ' Filter, rank and apply run in this order because each step consumes the
                    ' previous step's output. ApplyMarketState also gets the open long and short
                    ' counts and colEquityDetailsBySymbol to build the day's aoEquityOrders.
                    oCurMarketState.RankOrders(aoFilteredOrders,
                                                   oEquityDetails.dCurrentDate,
                                                   dCurDate,
                                                   oParameters.nBasePeriodicity,
                                                   oParameters.nBaseCompression,
                                                   Me,
                                                   oLogFile,
                                                   bRighEdge,
                                                   aoRankedOrders)

                    oCurMarketState.ApplyMarketState(aoRankedOrders,
                                                     oEquityDetails.dCurrentDate,
                                                     dCurDate,
                                                     oParameters.nBasePeriodicity,
                                                     oParameters.nBaseCompression,
                                                     colEquityDetailsBySymbol,
                                                     oEquityDetails.nNumOpenPositionsLong,
                                                     oEquityDetails.nNumOpenPositionsShort,
                                                     Me,
                                                     oLogFile,
                                                     aoEquityOrders,
                                                     sLogInfo)

                    'Optimize exit by removing already processed exit orders
                    ResortOrders(oEquityDetails.dCurrentDate,
                             dCurDate,
                             oCurMarketState.Name,
                             oParameters.bReuseIntradayMoney,
                             colAllOrdersFromMarketState,
                             colProcessedEquityOrders,
                             colPotentiallyEligibleEquityOrders,
                             colMarketStateExits,
                             aoEquityOrders)

                End If 'End If oCurMarketState Is Nothing Then

                ' The index lives in oEquityDetails and restarts at 0 each day because
                ' aoEquityOrders has just been rebuilt.
                oEquityDetails.nEquityIndex = 0

                'Check for a valid market state before processing the orders.
                If oCurMarketState Is Nothing Then Continue For

                If Not bProcess Then

                    ' Walks the day's orders in list order. The list may hold orders outside the
                    ' window, and these are skipped.
                    Do While oEquityDetails.nEquityIndex < aoEquityOrders.Length

                        If aoEquityOrders(oEquityDetails.nEquityIndex).dDate < oEquityDetails.dCurrentDate OrElse
                            aoEquityOrders(oEquityDetails.nEquityIndex).dDate >= dCurDate Then
                            oEquityDetails.nEquityIndex += 1
                            Continue Do
                        End If

                        ' Under AutomaticATS, an order dated after dBTEndDate that is not an exit
                        ' runs only if the auto-optimization settings enable it for the current
                        ' date. Exits, orders up to the end date and all orders without
                        ' AutomaticATS always run.
                        Dim bIsTransaction As Boolean

                        'Decide whether or not the next order should be processed.
                        If oMethod.AutomaticATS AndAlso aoEquityOrders(oEquityDetails.nEquityIndex).dDate > oParameters.dBTEndDate AndAlso Not aoEquityOrders(oEquityDetails.nEquityIndex).bExit Then
                            bIsTransaction = False
                            ' Market-state-strategy mode requires the state to be enabled for the
                            ' date and the order's strategy to be enabled within that state.
                            If oMethod.AutoOptimizeFor = CITSMethod.enuAutoOptimizeFor.enuMarketStateStrategy Then
                                If AutomaticATS_IsMarketStateEnabledForDate(oParameters, oMethod, oEquityDetails.dCurrentDate, oCurMarketState.Name) = False Then
                                    bIsTransaction = False
                                Else
                                    bIsTransaction = AutomaticATS_IsStrategyEnabledForDate(oParameters,
                                                                                           oMethod.GetMarketState(oCurMarketState.Name),
                                                                                           oEquityDetails.dCurrentDate,
                                                                                           aoEquityOrders(oEquityDetails.nEquityIndex).sStrategy)
                                End If
                            ElseIf oMethod.AutoOptimizeFor = CITSMethod.enuAutoOptimizeFor.enuSymbolStrategy Then
                                ' Symbol-strategy mode checks only the strategy and symbol pair,
                                ' ignoring the market state.
                                bIsTransaction = AutomaticATS_IsStrategySymbolEnabledForDate(oParameters,
                                                                                             oMethod,
                                                                                             oEquityDetails.dCurrentDate,
                                                                                             aoEquityOrders(oEquityDetails.nEquityIndex).sStrategy,
                                                                                             aoEquityOrders(oEquityDetails.nEquityIndex).sSymbol)
                            Else
                                ' Any other mode requires all three: the state enabled, the
                                ' strategy enabled in the state, and the strategy and symbol pair
                                ' enabled. For example, an enabled state with a disabled strategy
                                ' gives False without checking the symbol.
                                If AutomaticATS_IsMarketStateEnabledForDate(oParameters, oMethod, oEquityDetails.dCurrentDate, oCurMarketState.Name) = False Then
                                    bIsTransaction = False
                                Else
                                    If AutomaticATS_IsStrategyEnabledForDate(oParameters,
                                                                             oMethod.GetMarketState(oCurMarketState.Name),
                                                                             oEquityDetails.dCurrentDate,
                                                                             aoEquityOrders(oEquityDetails.nEquityIndex).sStrategy) = False Then
                                        bIsTransaction = False
                                    Else
                                        bIsTransaction = AutomaticATS_IsStrategySymbolEnabledForDate(oParameters,
                                                                                                     oMethod,
                                                                                                     oEquityDetails.dCurrentDate,
                                                                                                     aoEquityOrders(oEquityDetails.nEquityIndex).sStrategy,
                                                                                                     aoEquityOrders(oEquityDetails.nEquityIndex).sSymbol)

                                    End If
                                End If
                            End If
                        Else
                            bIsTransaction = True
                        End If

                        If bIsTransaction Then

                            ' The full day list is passed along with the current order, and the
                            ' allocation method is wrapped in a one-element list.
                            ProcessOrder(oSignalWatch,
                                         oDPManager,
                                         colDPs,
                                         colInvestment,
                                         Double.NaN,
                                         oCurMarketState,
                                         New List(Of CSimulationMethodBase)(New CSimulationMethodBase() {oCurMarketState.AllocationMethod}),
                                         oParameters,
                                         aoEquityOrders(oEquityDetails.nEquityIndex),
                                         aoEquityOrders,
                                         colTradesByTradeId,
                                         True,
                                         colEntriesBySymbol,
                                         colEntriesByDate,
                                         colEquityDetailsBySymbol,
                                         colClosedPositions,
                                         nLogRecord,
                                         oEquityDetails,
                                         sLogDetails,
                                         sLogInfo)

                            ' Snapshot refreshed after each executed order, so the stored value
                            ' follows the latest equity.
                            oEquityDetails.afEquity(nDate) = CSng(oEquityDetails.dCurrentEquity)
                            oEquityDetails.afPercentInvested(nDate) = CSng(oEquityDetails.dPercentInvested) * 100

                            If sLogDetails <> String.Empty Then
                                If oLogFile IsNot Nothing Then oLogFile.WriteLine(sLogDetails)
                            End If

                        End If

                        ' Any order reaching this point whose key matches a pending exit retires
                        ' that exit, whether or not it was executed.
                        If colMarketStateExits.Count > 0 Then
                            sKey = GetKey(aoEquityOrders(oEquityDetails.nEquityIndex), True, False)
                            If colMarketStateExits.ContainsKey(sKey) Then colMarketStateExits.Remove(sKey)
                        End If

                        oEquityDetails.nEquityIndex += 1

                    Loop 'Do While oEquityDetails.nEquityIndex < aoEquityOrders.Length

                End If

                'Options Hedging - Start:

                ApplyOptionsHedging(oMethod,
                                    oEquityDetails,
                                    oDPManager,
                                    oSignalWatch,
                                    colDPs,
                                    oParameters,
                                    bRighEdge,
                                    colInvestment,
                                    colEntriesBySymbol,
                                    colEntriesByDate,
                                    colClosedPositions,
                                    Nothing,
                                    oLogFile,
                                    oOptionsHedgingReportFile,
                                    oOptionsHedgingTradesFile,
                                    bProcess,
                                    nLogRecord,
                                    sLogInfo)

                ' Options hedging runs on every active day, even when bProcess blocked the orders.
                ' Equity statistics are updated only in normal runs, before the current state's
                ' allocation method adjusts equity.
                If bRighEdge = False Then
                    UpdateEquityStats(oDPManager,
                                      oSignalWatch,
                                      colDPs,
                                      oParameters,
                                      colEntriesBySymbol,
                                      colEntriesByDate,
                                      nLogRecord,
                                      oEquityDetails)
                End If

                'Options Hedging - End.

                oCurMarketState.AllocationMethod.AdjustEquity(oEquityDetails)

                ' End-of-day snapshot taken after hedging and the allocation adjustment,
                ' overwriting the start-of-day values at the same index.
                oEquityDetails.afEquity(nDate) = CSng(oEquityDetails.dCurrentEquity)
                oEquityDetails.afPercentInvested(nDate) = CSng(oEquityDetails.dPercentInvested) * 100
                oEquityDetails.adSimDates(nDate) = adSimDates(nDate)

                oEquityDetails.dPreviousDate = oEquityDetails.dCurrentDate
                bProcess = (oEquityDetails.afEquity(nDate) < 0 OrElse oEquityDetails.bProtectionLevelViolated)

                ' Lets the host handle pending events. A cancel stops the loop after the current
                ' date finishes, and no statistics are produced.
                goProcess.DoEvents(True)
                If goProcess.ProcessIsCanceled Then Exit For

            End If

        Next nDate

        ' Right-edge runs produce no statistics and no constraint checks, and leave aoEntryDetails
        ' at its preallocated size.
        If bRighEdge Then Exit Sub 'Only go through the subsequent statements once, at the end of the process.

        If goProcess.ProcessIsCanceled Then Exit Sub
        ' Shrinks the entry array to the nLogRecord records in use. With nLogRecord 0, the bound
        ' -1 gives an empty array.
        ReDim Preserve oEquityDetails.aoEntryDetails(nLogRecord - 1)

        ' Fills oStats from the finished run; the constraint checks below read it.
        CalculateStat(oEquityDetails, oMethod, oMarketState, oParameters, oStats, aoTrades, Nothing)

        ' Each constraint is tested only while all earlier ones pass, so the first failure
        ' decides. Percentage settings are divided by 100: fWorstTrade 20 requires
        ' fLargestLossOnEquity <= 0.2. Profit factor and the return/drawdown ratio are compared
        ' directly as minimums.
        If oParameters.bWorstTrade Then oEquityDetails.bConstraintsMet = (oStats.fLargestLossOnEquity <= oParameters.fWorstTrade / 100)
        If oEquityDetails.bConstraintsMet And oParameters.bWorstDrawdown Then oEquityDetails.bConstraintsMet = (oStats.fMaxDrawDownPercent <= oParameters.fWorstDrawdown / 100)
        If oEquityDetails.bConstraintsMet And oParameters.bProfitFactor Then oEquityDetails.bConstraintsMet = (oStats.fProfitFactor >= oParameters.fProfitFactor)
        If oEquityDetails.bConstraintsMet And oParameters.bReturnDrawdownRatio Then oEquityDetails.bConstraintsMet = (oStats.fReturnDrawDownRatio >= oParameters.fReturnDrawdownRatio)

        ' Last comes the constraint check of the allocation method of the state left in
        ' oCurMarketState. If that is Nothing, the result stands.
        If oEquityDetails.bConstraintsMet Then
            If oCurMarketState IsNot Nothing Then
                oEquityDetails.bConstraintsMet = oCurMarketState.AllocationMethod.ConstraintsMet(oEquityDetails, oStats)
            End If
        End If

        ' Optimization statistics are written only when a specific market state was passed in.
        If oMarketState IsNot Nothing Then
            DumpOptimizationStats(oMarketState, oStats, oResultsFile)
        End If

    End Sub

    ''' <summary>
    ''' Applies closing orders relative to the current window. Orders dated before the day are
    ''' ignored, and those in [dCurrentDate, dNextDate) are processed now under the given state's
    ''' allocation method. Later ones are queued in colPendingOrders, and RunMarketStateSimple
    ''' processes them on the simulation date equal to their own date. After each immediate order,
    ''' the detail line that ProcessOrder set is written to the log.
    ''' </summary>
    Private Sub ProcessClosingOrders(ByVal aoClosingOrders() As CEquityOrder,
                                     ByVal colPendingOrders As Dictionary(Of Date, CMarketStateOrdersForDate),
                                     ByVal oSignalWatch As IOTSignalWatch,
                                     ByVal oDPManager As IOTDPMgr,
                                     ByVal colDPs As SortedList(Of String, CNSDPBase),
                                     ByVal colInvestment As SortedList(Of Integer, Double),
                                     ByVal oCurMarketState As CITSMarketState,
                                     ByVal oParameters As CEquityParameters,
                                     ByVal colTradesByTradeId As SortedList(Of Integer, CEquityOrder()),
                                     ByVal colEntriesBySymbol As SortedList(Of String, CEntryDetails),
                                     ByVal colEntriesByDate As SortedList(Of Date, SortedList(Of String, CEntryDetails)),
                                     ByVal colGlobalEntries As SortedList(Of String, CEntryDetails),
                                     ByVal colClosedPositions As SortedList(Of String, CEntryDetails),
                                     ByVal oLogFile As StreamWriter,
                                     ByRef nLogRecord As Integer,
                                     ByRef oEquityDetails As CEquityRunDetails,
                                     ByRef sLogDetails As String,
                                     ByRef sLogInfo As StringBuilder)

        Dim oMarketStateOrdersForDate As CMarketStateOrdersForDate
        Dim sKey As String
        Dim oOrder As CEquityOrder

        For Each oClosingOrder As CEquityOrder In aoClosingOrders

            ' Already past: such orders are neither processed nor queued.
            If oClosingOrder.dDate < oEquityDetails.dCurrentDate Then Continue For

            If oClosingOrder.dDate >= oEquityDetails.dNextDate Then

                'Queue the order for a later date.
                If Not colPendingOrders.TryGetValue(oClosingOrder.dDate, oMarketStateOrdersForDate) Then
                    ' The first order for a date creates the bucket, which stores the state and
                    ' trade map used when it is later processed. Later orders for that date reuse
                    ' them, even if they come from a different state.
                    oMarketStateOrdersForDate = New CMarketStateOrdersForDate(oClosingOrder.dDate, oCurMarketState, colTradesByTradeId)
                    colPendingOrders.Add(oClosingOrder.dDate, oMarketStateOrdersForDate)
                End If

                sKey = GetKey(oClosingOrder, True, False)

                ' A second order with the same key for the same date is dropped, so closing the
                ' same entries on successive switches does not queue duplicates.
                If oMarketStateOrdersForDate.Orders.TryGetValue(sKey, oOrder) Then Continue For

                oMarketStateOrdersForDate.Orders.Add(sKey, oClosingOrder)

            Else

                ' colGlobalEntries fills the slot where RunMarketStateSimple passes its per-state
                ' entry list.
                ProcessOrder(oSignalWatch,
                                     oDPManager,
                                     colDPs,
                                     colInvestment,
                                     Double.NaN,
                                     oCurMarketState,
                                     New List(Of CSimulationMethodBase)(New CSimulationMethodBase() {oCurMarketState.AllocationMethod}),
                                     oParameters,
                                     oClosingOrder,
                                     Nothing,
                                     colTradesByTradeId,
                                     True,
                                     colEntriesBySymbol,
                                     colEntriesByDate,
                                     colGlobalEntries,
                                     colClosedPositions,
                                     nLogRecord,
                                     oEquityDetails,
                                     sLogDetails,
                                     sLogInfo)

                If sLogDetails <> String.Empty Then
                    If oLogFile IsNot Nothing Then oLogFile.WriteLine(sLogDetails)
                End If

            End If

        Next

    End Sub

    ''' <summary>
    ''' Collects the exit orders of one market state, from the current date with no end date. It
    ''' records those whose open entry belongs to that state into colMarketStateExits.
    ''' </summary>
    Private Sub GetExitsForMarketState(ByVal oParameters As CEquityParameters,
                                       ByVal oEquityDetails As CEquityRunDetails,
                                       ByVal oMarketState As CITSMarketState,
                                       ByVal aoAllEquityOrders() As CEquityOrder,
                                       ByVal colEntriesBySymbol As SortedList(Of String, CEntryDetails),
                                       ByVal bRightEdge As Boolean,
                                       ByVal bNewSignals As Boolean,
                                       ByVal bPendingSignals As Boolean,
                                       ByVal colMarketStateExits As Dictionary(Of String, CEquityOrder),
                                       ByVal sLogInfo As StringBuilder)

        Dim aoEquityOrders() As CEquityOrder
        Dim aoClosingOrders() As CEquityOrder
        Dim sKey As String
        Dim oEntryDetails As CEntryDetails
        Dim colTradesByTradeId As SortedList(Of Integer, CEquityOrder())
        Dim dOptimalF As Double
        Dim colCurrentPositionsByMarketState As HashSet(Of String)

        ' In right-edge mode, orders are fetched over the previous-to-current date window.
        ' Otherwise they come from aoAllEquityOrders through LoadMarketStateEquityOrders.
        If bRightEdge Then

            aoEquityOrders = GetEquityOrdersRightEdge(oParameters,
                                                      oEquityDetails.dPreviousDate,
                                                      oEquityDetails.dCurrentDate,
                                                      bNewSignals,
                                                      bPendingSignals,
                                                      oMarketState,
                                                      Nothing,
                                                      colTradesByTradeId,
                                                      Nothing,
                                                      colCurrentPositionsByMarketState,
                                                      sLogInfo)

        Else
            'Note that under normal circumstances, the equity orders are loaded when the method and market state objects are created.
            LoadMarketStateEquityOrders(oParameters,
                                        oMarketState,
                                        bRightEdge = False,
                                        aoAllEquityOrders,
                                        Nothing,
                                        0.0,
                                        aoEquityOrders,
                                        colTradesByTradeId,
                                        dOptimalF)
        End If

        ' Filtered by the state name here, unlike the calls in RunMarketStateSimple, which pass an
        ' empty name.
        GetExitOrders(aoEquityOrders,
                                    oMarketState.Name,
                                    oEquityDetails.dCurrentDate,
                                    Date.MaxValue,
                                    aoClosingOrders)

        For Each oClosingOrder As CEquityOrder In aoClosingOrders

            ' Besides having an open entry, the entry must have been opened under this market
            ' state, so exits for positions opened by another state are ignored.
            If Not colEntriesBySymbol.TryGetValue(GetKey(oClosingOrder, True, True), oEntryDetails) OrElse
                    oEntryDetails.MarketState <> oMarketState.Name Then Continue For 'A closing order must have a matching entry detail record so that the position to be closed can be identified

            ' Existing keys are kept, so an exit already recorded for another state is not
            ' replaced.
            sKey = GetKey(oClosingOrder, True, False)
            If Not colMarketStateExits.ContainsKey(sKey) Then colMarketStateExits.Add(sKey, oClosingOrder)

        Next

    End Sub
End Class
