' Runs trading-method simulations for a market state and turns live broker positions into orders.
' The incremental optimizer simulates each enabled in-profile strategy on its own through
' RunMethod and ranks those that meet the constraints. It then adds ranked strategies one at a
' time while results keep improving, and finally rewrites the market state's strategy list with
' the kept ones enabled. RunMethod prepares every enabled market state of the method, compiles the
' method when a ranker needs it, and simulates the one given market state through RunMarketState;
' it can also build order-entry orders from positions found by GetPositionsExitingToday.
' RunMethodOnRightEdge is a shared entry point that looks up a method by name, builds open
' positions from a broker account, asks RunMethodRightEdgeEx for opening and closing orders and
' logs them. The optimizer changes oMarketState.Strategies between runs, so each RunMethod result
' depends on what that list holds at the moment of the call.
Imports System.Text
Imports CallaRo
Imports CallaRo.Utils
Imports CallaRo.modMain
Imports PelviLix.modUtility
Imports PelviLix.modUtilityMain
Imports CALMEVIA
Imports System.IO

Partial Public Class CEquity
    Implements IDisposable, IDPCache


    ''' <summary>
    ''' Returns True only when the whole pass finishes with no cancel or exception and at least one
    ''' strategy met the constraints. In that case the strategy list becomes the kept strategies
    ''' (enabled, in ranked order) followed by every other original record, disabled; otherwise the
    ''' original list is restored in its original order. Example: original [A,B,C,D], with A, B and
    ''' C in profile and ranked B,A,C; if B+A is not better, the result is [B,A,C,D] with only B
    ''' enabled.
    ''' </summary>
    Private Function OptimizeMarketStateStrategies_Incremental( _
            ByVal oMethod As CITSMethod, _
            ByVal oMarketState As CITSMarketState, _
            ByVal oDPManager As IOTDPMgr, _
            ByVal oSignalWatch As IOTSignalWatch, _
            ByVal colDPs As SortedList(Of String, CNSDPBase), _
            ByVal oParameters As CEquityParameters, _
            ByVal adSimDates() As Date, _
            ByVal aoEquityOrders() As CEquityOrder, _
            ByVal dOptimalF As Double, _
            ByVal bAnyOptimizations As Boolean, _
            ByVal oResultsFile As StreamWriter, _
            ByVal oLogFile As StreamWriter) As Boolean

        ' Holds the details of the latest RunMethod call and is reassigned on every run.
        Dim oDetails As CEquityRunDetails
        ' Not created here; RunMethod writes a fresh CEquityStatistics into it through its ByRef
        ' argument, so after each call it holds that run's statistics.
        Dim oEmptyPortfolio As CEquityStatistics
        Dim oBestDetails As CEquityRunDetails
        Dim oBestStats As CEquityStatistics
        Dim bErrors As Boolean = False
        Dim sErrors As New StringBuilder

        ' Candidates are the records that are both Enabled and InProfile at entry.
        Dim lstStrategiesInTheProfile As New List(Of CITSMarketState.CStrategyRecord)
        Dim aoOriginalState() As CITSMarketState.CStrategyRecord
        ' The ranking order comes from CStrategyRunInfo's comparison, built with the optimization
        ' goal; element 0 is the baseline and later elements are tried in this order. A SortedSet
        ' keeps only the first of two runs that compare equal.
        Dim lstSingleStrategiesRanked As New SortedSet(Of CStrategyRunInfo)
        ' Strategies accepted into the final combination, in acceptance order; Finally reads this
        ' list to rebuild the market state.
        Dim lstGoodStrategies As New List(Of CITSMarketState.CStrategyRecord)

        For Each oStrategy As CITSMarketState.CStrategyRecord In oMarketState.Strategies
            If oStrategy.Enabled AndAlso oStrategy.InProfile Then
                lstStrategiesInTheProfile.Add(oStrategy)
            End If
        Next

        ' With no candidate nothing is run and the market state is left untouched.
        If lstStrategiesInTheProfile.Count = 0 Then
            Return False
        End If

        'Saving original strategies status
        ReDim aoOriginalState(oMarketState.Strategies.Count - 1)
        ' Snapshot of the full list, including disabled and out-of-profile records, so it can be
        ' rebuilt after the repeated Clear calls below.
        oMarketState.Strategies.CopyTo(aoOriginalState)

        ' Despite its name, this flag marks success: it is set True here and cleared on cancel, on
        ' no usable result or on an exception. Finally uses it to choose between applying the kept
        ' strategies and restoring the snapshot.
        bErrors = True
        Try
            For i As Integer = 0 To lstStrategiesInTheProfile.Count - 1
                ' During each single-strategy run the market state holds exactly one strategy.
                oMarketState.Strategies.Clear()
                oMarketState.Strategies.Add(lstStrategiesInTheProfile(i))

                goProcess.ProcessMajor = TL("Running '%1-%2' for strategy %3 (%4 of %5)...", oMethod.Name, oMarketState.Name, lstStrategiesInTheProfile(i).Name, i + 1, lstStrategiesInTheProfile.Count)
                ' Locks the major status text for the duration of RunMethod; the Finally unlocks
                ' it even when the run throws.
                goProcess.LockProcessMajor = True
                Try
                    ' bOptimize, bDontCompile and bSetFLColumns_ATM are all False, so each run may
                    ' recompile the method and never generates orders.
                    oDetails = RunMethod(oMethod, oMarketState, oDPManager, oSignalWatch, colDPs, oParameters, adSimDates, aoEquityOrders, mcolEquityOrdersBytradeID, dOptimalF, False, bAnyOptimizations, String.Empty, False, False, oResultsFile, oLogFile, Nothing, Nothing, oEmptyPortfolio)
                    ' A cancel leaves the loop, and the original list is restored later.
                    If goProcess.ProcessIsCanceled Then
                        bErrors = False
                        Exit For
                    End If
                    ' Runs that fail the constraints are dropped from the ranking and never enter
                    ' the combination phase.
                    If oDetails.bConstraintsMet Then
                        lstSingleStrategiesRanked.Add(New CStrategyRunInfo(lstStrategiesInTheProfile(i), oDetails, oEmptyPortfolio, oParameters.nOptimizationGoal))
                    End If
                Finally
                    goProcess.LockProcessMajor = False
                End Try
            Next

            If lstSingleStrategiesRanked.Count = 0 OrElse goProcess.ProcessIsCanceled Then
                bErrors = False
                Exit Try
            End If

            ' The count check above guarantees element 0 exists; its details and statistics are
            ' what BetterResults compares every later combination against.
            oBestDetails = lstSingleStrategiesRanked.ElementAtOrDefault(0).RunDetails
            oBestStats = lstSingleStrategiesRanked.ElementAtOrDefault(0).RunStats

            ' The combination phase starts from the top-ranked strategy alone.
            oMarketState.Strategies.Clear()
            lstGoodStrategies.Add(lstSingleStrategiesRanked.ElementAtOrDefault(0).Strategy)
            oMarketState.Strategies.Add(lstSingleStrategiesRanked.ElementAtOrDefault(0).Strategy)

            'We'll run again all the previous trades and add one by one each strategy only if it'll enhance the results
            goProcess.ProcessMajor = TL("'%1-%2': Running automatic detection of top strategies combinations...", oMethod.Name, oMarketState.Name)
            goProcess.LockProcessMajor = True
            Try
                ' Strategies accumulate, so iteration i runs the top i+1 ranked strategies
                ' together.
                For i As Integer = 1 To lstSingleStrategiesRanked.Count - 1
                    oMarketState.Strategies.Add(lstSingleStrategiesRanked.ElementAtOrDefault(i).Strategy)
                    oDetails = RunMethod(oMethod, oMarketState, oDPManager, oSignalWatch, colDPs, oParameters, adSimDates, aoEquityOrders, mcolEquityOrdersBytradeID, dOptimalF, False, bAnyOptimizations, String.Empty, False, False, oResultsFile, oLogFile, Nothing, Nothing, oEmptyPortfolio)
                    If goProcess.ProcessIsCanceled Then
                        bErrors = False
                        ' This Exit Try leaves only the inner Try; control then reaches the outer
                        ' Finally with the flag False, so the original list comes back.
                        Exit Try
                    End If
                    ' The first combination that is not better ends the search, and lower-ranked
                    ' strategies are not tried. oBestDetails and oBestStats are assigned only from
                    ' the top single-strategy run above.
                    If Not BetterResults(oParameters.nOptimizationGoal, oDetails, oEmptyPortfolio, oBestDetails, oBestStats) Then
                        'Discard this strategy
                        Exit For
                    End If
                    ' Only accepted strategies reach lstGoodStrategies; a rejected one stays in
                    ' oMarketState.Strategies only until Finally clears the list.
                    lstGoodStrategies.Add(lstSingleStrategiesRanked.ElementAtOrDefault(i).Strategy)
                Next
            Finally
                goProcess.LockProcessMajor = False
            End Try
        Catch
            ' Clearing the flag before rethrowing makes Finally restore the snapshot instead of
            ' applying a partial combination.
            bErrors = False
            Throw
        Finally
            'Resetting Original Strategies State
            oMarketState.Strategies.Clear()
            If bErrors Then
                ' Kept strategies go first, forced to Enabled, in acceptance order.
                For Each oStrategy As CITSMarketState.CStrategyRecord In lstGoodStrategies
                    oStrategy.Enabled = True
                    oMarketState.Strategies.Add(oStrategy)
                Next
                ' Every other original record is appended disabled, including records that were
                ' enabled but not in the profile; Contains skips the records already re-added.
                For Each oStrategy As CITSMarketState.CStrategyRecord In aoOriginalState
                    If Not oMarketState.Strategies.Contains(oStrategy) Then
                        oStrategy.Enabled = False
                        oMarketState.Strategies.Add(oStrategy)
                    End If
                Next
            Else
                ' Restores the snapshot in its original order with the Enabled flags untouched.
                For J As Integer = 0 To aoOriginalState.Length - 1
                    oMarketState.Strategies.Add(aoOriginalState(J))
                Next
            End If
        End Try
        Return bErrors

    End Function

    ''' <summary>
    ''' Runs one simulation of oMarketState under oMethod and returns its details. oStats is
    ''' replaced with a new CEquityStatistics before anything else, so callers get fresh statistics
    ''' even when compilation fails. Preparation touches every enabled market state of the method,
    ''' but only the market state passed in is simulated.
    ''' </summary>
    Private Function RunMethod( _
            ByVal oMethod As CITSMethod, _
            ByVal oMarketState As CITSMarketState, _
            ByVal oDPManager As IOTDPMgr, _
            ByVal oSignalWatch As IOTSignalWatch, _
            ByVal colDPs As SortedList(Of String, CNSDPBase), _
            ByVal oParameters As CEquityParameters, _
            ByVal adSimDates() As Date, _
            ByVal aoEquityOrders() As CEquityOrder, _
            ByVal colTradesByTradeId As SortedList(Of Integer, CEquityOrder()), _
            ByVal dOptimalF As Double, _
            ByVal bOptimize As Boolean, _
            ByVal bAnyOptimizations As Boolean, _
            ByVal sParams As String, _
            ByVal bDontCompile As Boolean, _
            ByVal bSetFLColumns_ATM As Boolean, _
            ByVal oResultsFile As StreamWriter, _
            ByVal oLogFile As StreamWriter, _
            ByVal oOptionsHedgingReportFile As StreamWriter, _
            ByVal oOptionsHedgingTradesFile As StreamWriter, _
            ByRef oStats As CEquityStatistics _
            ) As CEquityRunDetails

        ' Returned unsimulated if compilation fails.
        Dim oDetails As New CEquityRunDetails
        Dim bMethodCanCompile As Boolean = False
        Dim sError As String = Nothing

        ' Per-run position state: RunMarketState fills these collections, and the ATM step reads
        ' the open positions and pending orders.
        Dim colClosedPositions As New SortedList(Of Date, SortedList(Of String, CEntryDetails))
        Dim colCurrentPositions As New SortedList(Of String, CEntryDetails)
        Dim colGenericNewEntries As Dictionary(Of String, CGenericPositionInfo)
        Dim colCurrentPendingOrders As New SortedList(Of String, CEntryDetails)

        Dim sbLog As New StringBuilder

        oStats = New CEquityStatistics

        'Check if we need to compile any rankers
        For Each oMS As CITSMarketState In oMethod.MarketStates
            ' Disabled market states are neither given parameters nor reset.
            If Not oMS.Enabled Then Continue For

            'Adding parameters to the classes
            oMS.SetCurrentParameters()

            'Resetting Allocation
            oMS.AllocationMethod.PositionReset()

            'Preparing the ranker
            If Not oMS.UsedRanker Is Nothing AndAlso Not oMS.UsedRanker.ObsoleteRanker Then
                oMS.UsedRanker.PrepareSubRankers(aoEquityOrders, oParameters.nPeriodicity, oParameters.nCompression, Me, oLogFile)
                ' Compilation is wanted only when at least one enabled market state has a
                ' non-obsolete ranker.
                bMethodCanCompile = True
            End If
        Next

        ' bDontCompile overrides that decision, so the method runs with whatever is already
        ' compiled.
        If bDontCompile Then
            bMethodCanCompile = False
        End If

        'Let's compile the method into DLLs
        If bMethodCanCompile AndAlso Not oMethod.Compile(True, sError) Then
            ' Because AndAlso short-circuits, Compile is called only when compilation is wanted.
            ' On failure the error text is written to the log file when one is given.
            If Not oLogFile Is Nothing Then
                oLogFile.WriteLine(oMethod.Name & " failed to compile: " & sError)
            End If
            goProcess.ProcessMajor = oMethod.Name & " failed to compile."
            Return oDetails
        Else
            'The equity engine does not care about the protection method;
            'it uses the fixed trade size allocation method regardless of what is specified in the MS.
            oDetails.oAllocationMethodForProtection = New CSimulationFixedTradeSize

            ' Simulates only oMarketState and fills oDetails, oStats, sbLog and the position
            ' collections created above.
            RunMarketState(oDPManager, oSignalWatch, colDPs, oMethod, oMarketState, oParameters, adSimDates, False, False, False, colCurrentPositions, colClosedPositions, Nothing, colCurrentPendingOrders, aoEquityOrders, colTradesByTradeId, dOptimalF, bOptimize, bAnyOptimizations, sParams, oResultsFile, oLogFile, oOptionsHedgingReportFile, oOptionsHedgingTradesFile, Nothing, Nothing, Nothing, oDetails, oStats, sbLog)

            ' Order generation is skipped after a cancel.
            If bSetFLColumns_ATM AndAlso Not goProcess.ProcessIsCanceled Then
                'Adding orders to the Order Entry
                Dim dToday As Date = oParameters.oDefaultTP.MakeTradeDate(goGlobals.OT_Now())
                ' Today's trade date is the default trade period's MakeTradeDate applied to the
                ' current time. Pending orders dated today that are not already open become
                ' generic positions for the order-entry step.
                colGenericNewEntries = ConvertPortSimPositionsToGenericPositions(GetPositionsExitingToday(dToday, colCurrentPendingOrders, colCurrentPositions))
                GenerateOrders_ATM(oMethod, dToday, False, 0, colGenericNewEntries, colCurrentPositions, colCurrentPendingOrders, New List(Of CGenericOrderInfo), New List(Of CGenericOrderInfo), True, sbLog)
            End If

            Return oDetails
        End If
    End Function

    ''' <summary>
    ''' Returns the entries from colClosedPositions dated exactly dMarketDate whose full key is not
    ''' among the current positions, keyed case-insensitively by a shorter key. The Date comparison
    ''' is exact, so an entry carrying a different time of day is skipped.
    ''' </summary>
    Private Function GetPositionsExitingToday( _
                ByVal dMarketDate As Date, _
                ByVal colClosedPositions As SortedList(Of String, CEntryDetails), _
                ByVal colCurrentPositions As SortedList(Of String, CEntryDetails) _
            ) As SortedList(Of String, CEntryDetails)

        Dim hashColCurrentOpenSymbols As SortedList(Of String, CEntryDetails) = New SortedList(Of String, CEntryDetails)(StringComparer.OrdinalIgnoreCase)
        For Each oEntry As CEntryDetails In colClosedPositions.Values
            If oEntry.TransDate <> dMarketDate Then Continue For

            ' This key, from GetKey(…, True, True), is matched against colCurrentPositions; the
            ' result is keyed by GetKey(…, True, False).
            Dim sKey As String = GetKey(oEntry, True, True)
            If colCurrentPositions.ContainsKey(sKey) Then Continue For

            ' SortedList.Add throws ArgumentException if two qualifying entries produce the same
            ' key, ignoring case.
            hashColCurrentOpenSymbols.Add(GetKey(oEntry, True, False), oEntry)
        Next oEntry

        Return hashColCurrentOpenSymbols
    End Function

    ''' <summary>
    ''' Returns False with sError set when the method name is unknown or RunMethodRightEdgeEx fails.
    ''' On success, listOpeningOrders and listClosingOrders hold the generated orders and sLog holds
    ''' the narrative.
    ''' </summary>
    Public Shared Function RunMethodOnRightEdge( _
        ByVal oSignalWatch As IOTSignalWatch, _
        ByVal dMarketDate As Date, _
        ByVal sMethod As String, _
        ByVal sAccountName As String, _
        ByVal bUseDollarEquity As Boolean, _
        ByVal fPercEquityToUse As Single, _
        ByVal fDollarEquityToUse As Single, _
        ByVal bNewSignals As Boolean, _
        ByVal bPendingSignals As Boolean, _
        ByRef listOpeningOrders As List(Of CGenericOrderInfo), _
        ByRef listClosingOrders As List(Of CGenericOrderInfo), _
        ByRef sLog As StringBuilder, _
        ByRef sError As String) As Boolean

        Dim oMethod As CITSMethod = Nothing

        sError = String.Empty
        ' The caller's builder is replaced, so anything it held before the call is not kept.
        sLog = New StringBuilder

        If Not CITSManager.Instance.TryGetMethod(sMethod, oMethod) Then
            sError = String.Format("AutoTrade failed; Account: {0}, Method: {1} not found.",
                                   sAccountName, sMethod)

            Return False
        End If

        'Creating our Equity object
        Dim oEquity As CEquity = New CEquity(goDBResults())

        'Creating a Dictionary with the positions to check that can feed oEquity
        Dim dictOpenPositions As Dictionary(Of String, CGenericPositionInfo) =
            New Dictionary(Of String, CGenericPositionInfo)(StringComparer.CurrentCultureIgnoreCase)

        'Grabbing current portfolio
        Dim nNumPositionsAdded As Integer = 0
        ' The account's positions come from the default broker only.
        Dim listAllPortfolioPositions As List(Of IPositionManager) =
            goBrokerManager.DefaultBroker.OpenPositionCollection.PositionsByAccount(sAccountName)

        If listAllPortfolioPositions.Count = 0 Then
            sLog.AppendLine(String.Format("Account {0}: No open broker positions found.",
                                          sAccountName))
        Else
            sLog.AppendLine(String.Format("Account {0}: Building a list of open broker positions (by auto-trade), from {1} total broker positions.",
                                          sAccountName, listAllPortfolioPositions.Count))
            sLog.AppendLine(String.Format("Open Position for Account {0}.", sAccountName))
        End If

        For Each oCurrentPosition As IPositionManager In listAllPortfolioPositions
            ' The trade plan lookup only shapes the log messages; whether a position is tracked
            ' depends on its grouping.
            Dim oTradePlan As ITradePlan = goBrokerManager.DefaultBroker.TradePlanManager.ActiveTradePlan(
                                        sAccountName, oCurrentPosition.Symbol, oCurrentPosition.Country, oCurrentPosition.Exchange,
                                        oCurrentPosition.SymbolType)

            Dim bShouldtrackIt As Boolean = False
            Dim bhasTradePlanByAutoTrade As Boolean = False


            If oTradePlan Is Nothing Then
                sLog.AppendLine(String.Format("{0}: Trade plan not found for this broker open position. Number of positions: {1}.",
                                                  oCurrentPosition.Symbol, oCurrentPosition.NumPositions))
            ElseIf String.Compare(oTradePlan.Source, "AutoTrade", True) <> 0 Then
                sLog.AppendLine(String.Format("{0}: Trade plan found for this broker open position, but the source is not AutoTrade, it is {1}.  Number of positions: {2}.",
                                                  oCurrentPosition.Symbol, oTradePlan.Source, oCurrentPosition.NumPositions))
            Else
                sLog.AppendLine(String.Format("{0}: An AutoTrade trade plan has been found for this broker open position. Number of positions: {1}.",
                                                  oCurrentPosition.Symbol, oCurrentPosition.NumPositions))
                bhasTradePlanByAutoTrade = True
            End If

            ' Tracking is decided solely by the grouping starting with AUTOTRADE, compared after
            ' upper-casing.
            bShouldtrackIt = oCurrentPosition.Grouping.ToUpper.StartsWith("AUTOTRADE")

            If Not bShouldtrackIt Then
                If bhasTradePlanByAutoTrade Then
                    sLog.AppendLine(String.Format("{0}: Position grouping not set to AutoTrade, but the trade plan it is set to AutoTrade.",
                                                  oCurrentPosition.Symbol))
                End If
            Else
                If bhasTradePlanByAutoTrade = False Then
                    sLog.AppendLine(String.Format("{0}: Position trade plan set to AutoTrade, but the position grouping not set to AutoTrade.",
                                                  oCurrentPosition.Symbol))
                End If

                'Creating our position that tracks the current positions, 
                'the similar CreatePositionFromLegs will be used for newly created positions
                Dim oGenericPositionInfo As CGenericPositionInfo =
                    New CGenericPositionInfo(oCurrentPosition.Symbol,
                        oCurrentPosition.Country, oCurrentPosition.Exchange, oCurrentPosition.SymbolType, String.Empty, oCurrentPosition.SymbolType, False)

                For Each oPosLeg As IPosition In oCurrentPosition.Positions

                    Dim oPLeg As CGenericPositionLeg = New CGenericPositionLeg(
                                        oPosLeg.Symbol, oPosLeg.Country, oPosLeg.Exchange, oPosLeg.SymbolType)

                    ' CInt rounds a fractional quantity to the nearest integer. Option quantities
                    ' are then scaled by 100, so 2 contracts become 200.
                    oPLeg.Shares = CInt(oPosLeg.CloseableQuantity)
                    If oPLeg.SymbolType = enuSymbolType.Options Then oPLeg.Shares *= 100
                    ' The order type is taken from the leg's first transaction.
                    oPLeg.OrderType = oPosLeg.Transactions(0).nOrderType
                    oPLeg.EntryDate = oPosLeg.EntryDate
                    oPLeg.EntryPrice = oPosLeg.EntryPrice
                    oPLeg.LastPrice = oPosLeg.LastPrice
                    oPLeg.Investment = oPosLeg.Investment
                    oPLeg.Commissions = oPosLeg.CurrentCommission
                    ' Synthetic trade ids start at 10000000 and grow by one per tracked position,
                    ' and all legs of a position share its id; for example, the third tracked
                    ' position's legs get 10000002.
                    oPLeg.TradeId = 10000000 + nNumPositionsAdded

                    oGenericPositionInfo.Legs.Add(oPLeg)
                Next

                ' Dictionary.Add throws if a second tracked position has the same symbol, compared
                ' case-insensitively under the current culture.
                dictOpenPositions.Add(oGenericPositionInfo.Symbol, oGenericPositionInfo)
                nNumPositionsAdded += 1
            End If
        Next

        Dim oStringBuilder As StringBuilder = Nothing
        Dim dEffectiveExposure As Decimal = Nothing
        Dim dCashLoaned As Decimal
        Dim dQtyNetLeverage As Decimal
        ' Starts at 1 and is passed into RunMethodRightEdgeEx; logged investments use its value
        ' after the call. For example, an investment of 5000 with a ratio of 0.8 is logged as
        ' 4000.
        Dim dAdjustmentRatio As Single = 1
        ' Passes the account's current equity, cash and total positions value together with the
        ' equity-usage settings; the main periodicity and compression are passed twice.
        If oEquity.RunMethodRightEdgeEx(oMethod, CallaRo.modMain.goIOTDPMgr, oSignalWatch,
            dMarketDate, goGlobals.MainPeriodicity, goGlobals.MainCompression, goGlobals.MainPeriodicity, goGlobals.MainCompression, False, bNewSignals, bPendingSignals,
            goBrokerManager.DefaultBroker.AccountCollection(sAccountName).CurrentEquity, goBrokerManager.DefaultBroker.AccountCollection(sAccountName).CurrentCash, goBrokerManager.DefaultBroker.AccountCollection(sAccountName).TotalPositionsValue, bUseDollarEquity, fPercEquityToUse, fDollarEquityToUse,
            dictOpenPositions, listClosingOrders, listOpeningOrders,
            dEffectiveExposure, dCashLoaned, dQtyNetLeverage, dAdjustmentRatio, oStringBuilder) Then

            ' The engine's own log is appended before the order summary.
            If oStringBuilder.Length <> 0 Then sLog.Append(oStringBuilder.ToString)

            ' Single-leg orders are logged on one line and multi-leg orders as a header plus one
            ' tab-indented line per leg. Any action other than Buy is written as "Sell Short",
            ' closing legs included.
            For Each oOGI As CGenericOrderInfo In listOpeningOrders
                If oOGI.Legs.Count = 1 Then
                    sLog.AppendLine(String.Format("{0} {1} {2} Shares, Price=${3}, Investment=${4}: Opening order generated => Method={5}, {6}",
                        oOGI.Symbol, If(oOGI.Legs(0).Action = CallaRo.IOrder.enuOrderAction.Buy, "Buy", "Sell Short"), oOGI.Legs(0).Shares, Math.Round(oOGI.Legs(0).Price, 3), Math.Round(oOGI.Investment * dAdjustmentRatio, 2), oMethod.Name, oOGI.Info))
                Else
                    sLog.AppendLine(String.Format("{0}: Multi-leg opening order generated, Investment=${1} => Method={2}, {3}",
                        oOGI.Symbol, Math.Round(oOGI.Investment * dAdjustmentRatio, 2), oMethod.Name, oOGI.Info))
                    For nLegIndex As Integer = 0 To oOGI.Legs.Count - 1
                        sLog.AppendLine(String.Format(vbTab & "LEG{0}: {1} {2} {3} Shares, Price={4}",
                            nLegIndex + 1, oOGI.Legs(nLegIndex).Symbol,
                                If(oOGI.Legs(nLegIndex).Action = CallaRo.IOrder.enuOrderAction.Buy, "Buy", "Sell Short"),
                            oOGI.Legs(nLegIndex).Shares, Math.Round(oOGI.Legs(nLegIndex).Price, 3)))
                    Next
                End If
            Next

            For Each oCGOI As CGenericOrderInfo In listClosingOrders
                If oCGOI.Legs.Count = 1 Then
                    sLog.AppendLine(String.Format("{0} {1} {2} Shares: Closing order generated => Method={3},{4}",
                        oCGOI.Symbol, If(oCGOI.Legs(0).Action = CallaRo.IOrder.enuOrderAction.Buy, "Buy", "Sell Short"), oCGOI.Legs(0).Shares, oMethod.Name, oCGOI.Info))
                Else
                    sLog.AppendLine(String.Format("{0}: Multi-leg closing order generated => Method={1},{2}",
                        oCGOI.Symbol, oMethod.Name, oCGOI.Info))
                    For nLegIndex As Integer = 0 To oCGOI.Legs.Count - 1
                        sLog.AppendLine(String.Format(vbTab & "LEG{0}: {1} {2} {3} Shares",
                        nLegIndex + 1, oCGOI.Legs(nLegIndex).Symbol, If(oCGOI.Legs(nLegIndex).Action = CallaRo.IOrder.enuOrderAction.Buy, "Buy", "Sell Short"), oCGOI.Legs(nLegIndex).Shares))
                    Next
                End If
            Next

            ' Ends the log with the counts of opening and closing orders.
            sLog.AppendLine(String.Format("Generated {0} opening orders, {1} closing orders.",
                                          listOpeningOrders.Count, listClosingOrders.Count))

            Return True
        Else
            ' The failure message names the account and method but carries no detail from the
            ' engine.
            sError = String.Format("AutoTrade failed; Account: {0}, Method: {1}.",
                                   sAccountName, oMethod.Name)

            Return False
        End If

    End Function

End Class
