' Switches a trading simulation between market states on each bar and turns their orders into
' executed trades; the whole partial class is compiled only when neither STS nor STS20 is defined.
' The states being left and entered are found as name-based set differences of the previous and
' current groups. LeaveMarketState and EnterMarketState close positions when a state asks for it.
' ProcessMarketState runs each state's orders through filter, rank and apply steps, then
' deduplicates new entries against the other states through a shared daily-entries dictionary.
' ProcessMarketStatesOrders merges the per-state results into one sequence, placing exits after
' entries, and can scale entry sizes to the available buying power. ApplyOptionsHedging applies
' index-protection orders and can halt further entries for the caller.
#If Not STS Then
#If Not STS20 Then
#Region "Imports"

Imports System.Text
Imports CallaRo
Imports CallaRo.Enums
Imports NSNeuralNetworkSolver
Imports PTSUtils = CallaRo.PublicUtils
Imports PelviLix
Imports System.IO
Imports Microsoft.Win32
Imports NSConsensusMatrixSolver
Imports EvmeRen
Imports DaldeVex
Imports C1.C1Chart
Imports PrilaVikStoreAPI
Imports NSVotingEngine.CTrial

#End Region

Partial Public Class CEquity
    Implements IDisposable
    Implements IDPCache

#Region "Variables"

#Region "Enums"

#End Region

#End Region

#Region "Methods"

#Region "Public Methods"

#Region "Run simulation"

#Region "Trade Signals"

#Region "New Trade Signals"

#Region "Equity Level"

    ''' <summary>
    ''' Executes the index-protection orders for the current bar. Protection exits always run first.
    ''' After that, either every open position is closed and the caller's bStopEntries is raised
    ''' (when oEquityDetails.bProtectionLevelViolated is set), or the protection entries are opened.
    ''' Both kinds of protection order are recorded in oEquityDetails.colProtectionTradesByTradeId.
    ''' The forced closes are charged to the first market state and its allocation method.
    ''' </summary>
    Private Sub ApplyOptionsHedging(ByVal oMethod As CITSMethod, _
                                ByVal oEquityDetails As CEquityRunDetails, _
                                ByVal oDPManager As IOTDPMgr, _
                                ByVal oSignalWatch As IOTSignalWatch, _
                                ByVal colDPs As SortedList(Of String, CNSDPBase), _
                                ByVal oParameters As CEquityParameters, _
                                ByVal bRightEdge As Boolean, _
                                ByVal colInvestment As SortedList(Of Int32, Double), _
                                ByVal colEntriesBySymbol As SortedList(Of String, CEntryDetails), _
                                ByVal colEntriesByDate As SortedList(Of Date, SortedList(Of String, CEntryDetails)), _
                                ByVal colGlobalEntries As SortedList(Of String, CEntryDetails), _
                                ByVal colClosedPositions As SortedList(Of String, CEntryDetails), _
                                ByVal oLogFile As StreamWriter, _
                                ByVal oOptionsHedgingReportFile As StreamWriter, _
                                ByVal oOptionsHedgingTradesFile As StreamWriter, _
                                ByRef bStopEntries As Boolean, _
                                ByRef nLogRecord As Integer, _
                                ByRef sLogInfo As StringBuilder)
        Dim sMsg As String
        Dim listProtectionEntries As List(Of CEquityOrder)
        Dim listProtectionExits As List(Of CEquityOrder)

        ' Builds both protection lists in one call; the flag passed is the inverse of bRightEdge.
        GetIndexProtectionOrders(oMethod, oEquityDetails, oParameters, colEntriesBySymbol, Not bRightEdge, oLogFile, oOptionsHedgingReportFile, oOptionsHedgingTradesFile, listProtectionEntries, listProtectionExits)

        ' Exits are processed before any entries or forced closes, so the protection being unwound
        ' is settled first.
        For Each oEquityOrder As CEquityOrder In listProtectionExits
            Call ProcessOrder(oSignalWatch, oDPManager, colDPs, colInvestment, Double.NaN, Nothing, Nothing, oParameters, oEquityOrder, Nothing, oEquityDetails.colProtectionTradesByTradeId, True, colEntriesBySymbol, colEntriesByDate, colGlobalEntries, colClosedPositions, nLogRecord, oEquityDetails, sMsg, sLogInfo)
            If sMsg <> String.Empty AndAlso oLogFile IsNot Nothing Then oLogFile.WriteLine(sMsg)
        Next    'For Each oEquityOrder In listProtectionExits
        ' A violated protection level takes precedence over new protection entries: when it is
        ' set, listProtectionEntries is left unprocessed for this bar.
        If oEquityDetails.bProtectionLevelViolated Then
            ' close all trades and stop entries
            bStopEntries = True

            If Not bStopEntries Then
                oEquityDetails.bProtectionLevelViolated = False
                oEquityDetails.fLastProtectionLevel = 0
            End If 'If Not bStopEntries Then

            Dim oEquityOrders() As CEquityOrder
            ' An empty market-state name is passed so the closing orders cover open entries
            ' regardless of the state that opened them.
            Call GetClosingOrdersForMarketState(oEquityDetails.dCurrentDate, oEquityDetails.dPreviousDate, oEquityDetails.dNextDate, String.Empty, colEntriesBySymbol, colDPs, oLogFile, False, True, oEquityOrders)

            For Each oItem As CEquityOrder In oEquityOrders
                ' Forced closes have no owning state here, so they are attributed to
                ' oMethod.MarketStates(0) and its AllocationMethod; this assumes the method has at
                ' least one market state.
                Call ProcessOrder(oSignalWatch, oDPManager, colDPs, colInvestment, Double.NaN, oMethod.MarketStates(0), New List(Of CSimulationMethodBase) From {oMethod.MarketStates(0).AllocationMethod}, oParameters, oItem, Nothing, Nothing, True, colEntriesBySymbol, colEntriesByDate, colGlobalEntries, colClosedPositions, nLogRecord, oEquityDetails, sMsg, sLogInfo)
                If sMsg <> String.Empty AndAlso oLogFile IsNot Nothing Then oLogFile.WriteLine(sMsg)
            Next 'For Each oItem In oEquityOrders
        Else
            ' Protection entries run only when the protection level holds, and always after the
            ' protection exits above.
            For Each oEquityOrder As CEquityOrder In listProtectionEntries
                Call ProcessOrder(oSignalWatch, oDPManager, colDPs, colInvestment, Double.NaN, Nothing, Nothing, oParameters, oEquityOrder, Nothing, oEquityDetails.colProtectionTradesByTradeId, True, colEntriesBySymbol, colEntriesByDate, colGlobalEntries, colClosedPositions, nLogRecord, oEquityDetails, sMsg, sLogInfo)
                If sMsg <> String.Empty AndAlso oLogFile IsNot Nothing Then oLogFile.WriteLine(sMsg)
            Next    'For Each oEquityOrder In listProtectionEntries
        End If 'If oEquityDetails.bProtectionLevelViolated Then
    End Sub


    'we're going to create a method to get market states leaving and entering
    'instead of iterating on them twice

    Private Function GetMarketStatesLeaving(ByVal curMarketStates As CEquity.CMarketStatesGroup, ByVal prevMarketStates As CEquity.CMarketStatesGroup) As CEquity.CMarketStatesGroup
        ' Returns the states present in prevMarketStates but absent from curMarketStates, compared
        ' by Name and kept in the previous group's order. Example: prev {A, B}, cur {B, C} gives
        ' {A}. A null or empty previous group yields an empty result. A null current group makes
        ' every previous state count as leaving.
        GetMarketStatesLeaving = New CEquity.CMarketStatesGroup
        ' Nothing can be left when there was no previous state, so the new, empty group is
        ' returned as is.
        If prevMarketStates Is Nothing OrElse prevMarketStates.IsEmpty Then Return GetMarketStatesLeaving
        For Each oMarketState As CITSMarketState In prevMarketStates.MarketStates
            If curMarketStates Is Nothing OrElse Not curMarketStates.ContainsMarketState(oMarketState.Name) Then GetMarketStatesLeaving.MarketStates.Add(oMarketState)
        Next    'For Each oMarketState In prevMarketStates.MarketStates
    End Function

    Private Function GetMarketStatesEntering(ByVal curMarketStates As CEquity.CMarketStatesGroup, ByVal prevMarketStates As CEquity.CMarketStatesGroup) As CEquity.CMarketStatesGroup
        ' Mirror of GetMarketStatesLeaving: returns the current states whose Name is not in
        ' prevMarketStates, in current order. Example: prev {A, B}, cur {B, C} gives {C}. A null
        ' or empty current group yields an empty result, and a null previous group makes every
        ' current state count as entering.
        GetMarketStatesEntering = New CEquity.CMarketStatesGroup
        If curMarketStates Is Nothing OrElse curMarketStates.IsEmpty Then Return GetMarketStatesEntering
        For Each oMarketState As CITSMarketState In curMarketStates.MarketStates
            If prevMarketStates Is Nothing OrElse Not prevMarketStates.ContainsMarketState(oMarketState.Name) Then GetMarketStatesEntering.MarketStates.Add(oMarketState)
        Next    'For Each oMarketState In curMarketStates.MarketStates
    End Function

    Private Sub EnterMarketState(ByVal oDPManager As IOTDPMgr, _
                                 ByVal oSignalWatch As IOTSignalWatch, _
                                 ByVal colDPs As SortedList(Of String, CNSDPBase), _
                                 ByVal oMarketState As CITSMarketState, _
                                 ByVal oParameters As CEquityParameters, _
                                 ByVal oEquityDetails As CEquityRunDetails, _
                                 ByVal colEntriesBySymbol As SortedList(Of String, CEntryDetails), _
                                 ByVal colEntriesByDate As SortedList(Of Date, SortedList(Of String, CEntryDetails)), _
                                 ByVal colGlobalEntries As SortedList(Of String, CEntryDetails), _
                                 ByVal colClosedPositions As SortedList(Of String, CEntryDetails), _
                                 ByVal colInvestment As SortedList(Of Int32, Double), _
                                 ByVal oLogFile As StreamWriter, _
                                 ByVal sLogInfo As StringBuilder, _
                                 ByRef nLogRecord As Integer)
        ' Does work only for states flagged CloseAllTradesWhenEntering. It closes that state's
        ' open entries through ProcessOrder, using the state's own allocation method. A state
        ' without the flag produces no orders here.
        Dim oEquityOrders() As CEquityOrder
        Dim colPrevMarketStateTradesByTradeId As SortedList(Of Int32, CEquityOrder())
        Dim sMsg As String

        If oMarketState.CloseAllTradesWhenEntering Then
            ' Closing orders are collected for the state's name only, using the current, previous
            ' and next dates held in oEquityDetails.
            Call GetClosingOrdersForMarketState(oEquityDetails.dCurrentDate, oEquityDetails.dPreviousDate, oEquityDetails.dNextDate, oMarketState.Name, colEntriesBySymbol, colDPs, oLogFile, False, True, oEquityOrders)

            For Each oItem As CEquityOrder In oEquityOrders
                Call ProcessOrder(oSignalWatch, oDPManager, colDPs, colInvestment, Double.NaN, oMarketState, New List(Of CSimulationMethodBase) From {oMarketState.AllocationMethod}, oParameters, oItem, Nothing, colPrevMarketStateTradesByTradeId, True, colEntriesBySymbol, colEntriesByDate, colGlobalEntries, colClosedPositions, nLogRecord, oEquityDetails, sMsg, sLogInfo)
                If sMsg <> String.Empty AndAlso oLogFile IsNot Nothing Then oLogFile.WriteLine(sMsg)
            Next
        End If    'If oMarketState.CloseAllTradesWhenEntering Then
    End Sub

    Private Sub ProcessMarketStatesOrders(ByVal listOrders As List(Of CEquity.CMarketStateOrders), _
                                          ByVal nTradeSelectionMethod As CITSMethod.enuCMSTradesSelection, _
                                          ByVal bScaleTradeSizeToFullAllocation As Boolean, _
                                          ByVal oDPManager As IOTDPMgr, _
                                          ByVal oSignalWatch As IOTSignalWatch, _
                                          ByVal colDPs As SortedList(Of String, CNSDPBase), _
                                          ByVal oParameters As CEquityParameters, _
                                          ByVal oEquityDetails As CEquityRunDetails, _
                                          ByVal dNextMarketDate As Date, _
                                          ByVal bStopEntries As Boolean, _
                                          ByVal bRightEdge As Boolean, _
                                          ByVal colEntriesBySymbol As SortedList(Of String, CEntryDetails), _
                                          ByVal colEntriesByDate As SortedList(Of Date, SortedList(Of String, CEntryDetails)), _
                                          ByVal colGlobalEntries As SortedList(Of String, CEntryDetails), _
                                          ByVal colClosedPositions As SortedList(Of String, CEntryDetails), _
                                          ByVal colInvestment As SortedList(Of Int32, Double), _
                                          ByVal oLogFile As StreamWriter, _
                                          ByVal sLogInfo As StringBuilder, _
                                          ByRef nLogRecord As Integer)
        ' Combines the order groups of several market states into one ordered array and executes
        ' the orders that fall in the window [dCurrentDate, dNextMarketDate). Entries come first,
        ' in the sequence chosen by nTradeSelectionMethod, and exits are appended after them. With
        ' nothing to do the method returns at once, so the arrays below are sized from at least
        ' one group.
        If listOrders.Count = 0 Then Exit Sub

        Dim nOrderIndex As Int32
        Dim nEntryOrdersCount As Int32
        Dim nExitOrdersCount As Int32

        ' Totals across all groups size both flat arrays exactly. nOrderIndex later walks from 0
        ' up to the combined count.
        For Each CMarketStateOrders As CEquity.CMarketStateOrders In listOrders
            nEntryOrdersCount += CMarketStateOrders.EntryOrders.Count
            nExitOrdersCount += CMarketStateOrders.ExitOrders.Count
        Next

        Dim aoEntriesOrders(nEntryOrdersCount - 1) As CEquity.CMarketStateOrder
        ' aoOrders holds the plain CEquityOrder of every entry and exit. It is handed to each
        ' ProcessOrder and CalculateInvestment call as the full set of orders for the bar.
        Dim aoOrders(nEntryOrdersCount + nExitOrdersCount - 1) As CEquityOrder
        Dim aoSortedEntriesOrders() As CEquity.CMarketStateOrder
        Dim oEquityOrder As CEquity.CMarketStateEquityOrder
        Dim bContinue As Boolean
        Dim sMsg As String

        ' Sequential selection interleaves the groups round-robin. Each pass takes the head entry
        ' of every group that still has one, and passes repeat until a pass takes nothing.
        ' Example: A = a1, a2, a3 and B = b1 give a1, b1, a2, a3.
        If nTradeSelectionMethod = CITSMethod.enuCMSTradesSelection.enuSequential Then    'If the trades order is sequential, just add the orders to the orders array in order and remove them from the lists of orders
            Do
                bContinue = False

                For Each CMarketStateOrders As CEquity.CMarketStateOrders In listOrders
                    If CMarketStateOrders.EntryOrders.Count > 0 Then
                        aoEntriesOrders(nOrderIndex) = New CEquity.CMarketStateOrder(CMarketStateOrders, CMarketStateOrders.EntryOrders(0))
                        nOrderIndex += 1

                        ' Removing the head is what advances the round-robin, so the groups'
                        ' EntryOrders lists are emptied by this path and the caller sees them
                        ' empty afterwards.
                        CMarketStateOrders.EntryOrders.RemoveAt(0)

                        bContinue = True
                    End If  'If CMarketStateOrders.EntryOrders.Count > 0 Then
                Next    'For Each CMarketStateOrders As CEquity.CMarketStateOrders In listOrders
            Loop While bContinue
        Else    'If nTradeSelectionMethod = CITSMethod.enuCMSTradesSelection.enuSequential Then
            ' Non-sequential selection concatenates the groups' entries in list order without
            ' changing the source lists.
            For Each CMarketStateOrders As CEquity.CMarketStateOrders In listOrders
                For nEntryOrderIndex As Int32 = 0 To CMarketStateOrders.EntryOrders.Count - 1
                    aoEntriesOrders(nOrderIndex) = New CEquity.CMarketStateOrder(CMarketStateOrders, CMarketStateOrders.EntryOrders(nEntryOrderIndex))
                    nOrderIndex += 1
                Next    'For nEntryOrderIndex As Int32 = 0 To CMarketStateOrders.EntryOrders.Count - 1
            Next    'For Each CMarketStateOrders As CEquity.CMarketStateOrders In listOrders

            ' Combined selection reorders all entries by fRankValue, highest first, across every
            ' group. OrderByDescending is stable, so equal ranks keep their concatenated order.
            ' The sorted copy has the same length, so nOrderIndex still equals nEntryOrdersCount.
            If nTradeSelectionMethod = CITSMethod.enuCMSTradesSelection.enuCombined Then
                aoSortedEntriesOrders = aoEntriesOrders.OrderByDescending(Function(o) o.Order.Order.fRankValue).ToArray
                aoEntriesOrders = aoSortedEntriesOrders
            End If  'If nTradeSelectionMethod = CITSMethod.enuCMSTradesSelection.enuCombined Then
        End If  'If nTradeSelectionMethod = CITSMethod.enuCMSTradesSelection.enuSequential Then

        'we don't want the exit orders to be considered as better trades of the entry orders, that's why we change the sequence of the array
        ReDim Preserve aoEntriesOrders(nEntryOrdersCount + nExitOrdersCount - 1)

        ' Exit orders are wrapped with the owning state's name and placed after every entry,
        ' continuing from nOrderIndex, so ranking never moves an exit ahead of an entry.
        For Each CMarketStateOrders As CEquity.CMarketStateOrders In listOrders
            For Each oExitOrder As CEquityOrder In CMarketStateOrders.ExitOrders
                aoEntriesOrders(nOrderIndex) = New CEquity.CMarketStateOrder(CMarketStateOrders, New CEquity.CMarketStateEquityOrder(CMarketStateOrders.MarketState.Name, oExitOrder))
                nOrderIndex += 1
            Next    'For Each oExitOrder In CMarketStateOrders.ExitOrders
        Next    'For Each CMarketStateOrders As CEquity.CMarketStateOrders In listOrders

        ' Flattens the wrapped orders into aoOrders in the same final sequence.
        For nIndex As Int32 = 0 To nOrderIndex - 1
            aoOrders(nIndex) = aoEntriesOrders(nIndex).Order.Order
        Next    'For nIndex As Int32 = 0 To nOrderIndex - 1

        ' Scaled mode works in three passes. First, in-window exits are executed. Second, each
        ' in-window entry's Investment is calculated and summed. Third, every entry is executed at
        ' Investment times dCurrentBP divided by that sum. Example: buying power 100,000 with
        ' entries of 30,000 and 20,000 gives a ratio of 2, so the entries run at 60,000 and
        ' 40,000.
        If bScaleTradeSizeToFullAllocation Then
            Dim dTotalInvestment As Double
            Dim dInvestmentRatio As Double

            ' for every order in the list
            For nIndex As Int32 = 0 To nOrderIndex - 1
                ' Exits run before any investment is calculated, so the entry sizing below sees
                ' the state left by these exits.
                oEquityOrder = aoEntriesOrders(nIndex).Order

                ' if this is exit order and the exit is going to execute now
                If oEquityOrder.Order.bExit AndAlso oEquityOrder.Order.dDate >= oEquityDetails.dCurrentDate AndAlso oEquityOrder.Order.dDate < dNextMarketDate Then
                    ' execute the order now
                    Call ProcessOrder(oSignalWatch, oDPManager, colDPs, colInvestment, Double.NaN, aoEntriesOrders(nIndex).MarketStateOrders.MarketState, oEquityOrder.AllocationMethods, oParameters, oEquityOrder.Order, aoOrders, aoEntriesOrders(nIndex).MarketStateOrders.TradesByTradeId, True, colEntriesBySymbol, colEntriesByDate, colGlobalEntries, colClosedPositions, nLogRecord, oEquityDetails, sMsg, sLogInfo)
                    If sMsg <> String.Empty AndAlso oLogFile IsNot Nothing Then oLogFile.WriteLine(sMsg)
                End If    'If oEquityOrder.Order.bExit AndAlso (oEquityOrder.Order.dDate >= oEquityDetails.dCurrentDate) AndAlso (oEquityOrder.Order.dDate < dNextMarketDate) Then
            Next    'For nIndex As Int32 = 0 To nOrderIndex - 1

            ' Calculate investment for not-executed orders and add this amount to total investment
            For nIndex As Int32 = 0 To nOrderIndex - 1
                ' The investment is stored on the wrapper so the third pass can reuse it without
                ' recalculating.
                oEquityOrder = aoEntriesOrders(nIndex).Order

                ' if this is entry order and the entry is going to execute now
                If (Not oEquityOrder.Order.bExit) AndAlso (oEquityOrder.Order.dDate >= oEquityDetails.dCurrentDate) AndAlso (oEquityOrder.Order.dDate < dNextMarketDate) Then
                    ' calculate the investment for the order
                    oEquityOrder.Investment = CalculateInvestment(oSignalWatch, oDPManager, colDPs, colInvestment, aoEntriesOrders(nIndex).MarketStateOrders.MarketState, oEquityOrder.AllocationMethods, oParameters, oEquityOrder.Order, aoOrders, aoEntriesOrders(nIndex).MarketStateOrders.TradesByTradeId, True, oEquityDetails, colEntriesBySymbol, sMsg, sLogInfo)
                    If sMsg <> String.Empty AndAlso oLogFile IsNot Nothing Then oLogFile.WriteLine(sMsg)

                    dTotalInvestment += oEquityOrder.Investment
                End If    'If (Not oEquityOrder.Order.bExit) AndAlso (oEquityOrder.Order.dDate >= oEquityDetails.dCurrentDate) AndAlso (oEquityOrder.Order.dDate < dNextMarketDate) Then
            Next    'For nIndex As Int32 = 0 To nOrderIndex - 1

            ' When no entry falls in the window the sum stays 0 and the ratio is not a finite
            ' number, but the final pass then has no entries to execute.
            dInvestmentRatio = (oEquityDetails.dCurrentBP) / dTotalInvestment

            ' Execute not-executed orders with allocation size normalized to full availavle allocation
            For nIndex As Int32 = 0 To nOrderIndex - 1
                ' Only in-window entries are executed, now with an explicit investment amount in
                ' place of the NaN passed elsewhere.
                oEquityOrder = aoEntriesOrders(nIndex).Order

                ' if this is entry order and the entry is going to execute now
                If (Not oEquityOrder.Order.bExit) AndAlso (oEquityOrder.Order.dDate >= oEquityDetails.dCurrentDate) AndAlso (oEquityOrder.Order.dDate < dNextMarketDate) Then
                    ' execute the order now
                    Call ProcessOrder(oSignalWatch, oDPManager, colDPs, colInvestment, oEquityOrder.Investment * dInvestmentRatio, aoEntriesOrders(nIndex).MarketStateOrders.MarketState, oEquityOrder.AllocationMethods, oParameters, oEquityOrder.Order, aoOrders, aoEntriesOrders(nIndex).MarketStateOrders.TradesByTradeId, True, colEntriesBySymbol, colEntriesByDate, colGlobalEntries, colClosedPositions, nLogRecord, oEquityDetails, sMsg, sLogInfo)
                    If sMsg <> String.Empty AndAlso oLogFile IsNot Nothing Then oLogFile.WriteLine(sMsg)
                End If    'If (Not oEquityOrder.Order.bExit) AndAlso (oEquityOrder.Order.dDate >= oEquityDetails.dCurrentDate) AndAlso (oEquityOrder.Order.dDate < dNextMarketDate) Then
            Next    'For nIndex As Int32 = 0 To nOrderIndex - 1
        Else    'If bScaleTradeSizeToFullAllocation Then
            ' Unscaled mode makes a single pass in the final sequence and passes NaN as the
            ' investment. Orders outside the window are skipped, and entries are also skipped once
            ' bStopEntries is set; exits still run.
            For nIndex As Int32 = 0 To nOrderIndex - 1
                oEquityOrder = aoEntriesOrders(nIndex).Order

                If oEquityOrder.Order.dDate >= oEquityDetails.dCurrentDate AndAlso _
                   oEquityOrder.Order.dDate < dNextMarketDate AndAlso _
                   Not (bStopEntries AndAlso Not oEquityOrder.Order.bExit) Then
                    Call ProcessOrder(oSignalWatch, oDPManager, colDPs, colInvestment, Double.NaN, aoEntriesOrders(nIndex).MarketStateOrders.MarketState, oEquityOrder.AllocationMethods, oParameters, oEquityOrder.Order, aoOrders, aoEntriesOrders(nIndex).MarketStateOrders.TradesByTradeId, True, colEntriesBySymbol, colEntriesByDate, colGlobalEntries, colClosedPositions, nLogRecord, oEquityDetails, sMsg, sLogInfo)
                    If sMsg <> String.Empty AndAlso oLogFile IsNot Nothing Then oLogFile.WriteLine(sMsg)
                End If    'If (oEquityOrder.Order.dDate >= oEquityDetails.dCurrentDate) AndAlso (oEquityOrder.Order.dDate < dNextMarketDate) AndAlso Not (bStopEntries AndAlso Not oEquityOrder.Order.bExit) Then
            Next    'For nIndex As Int32 = 0 To nOrderIndex - 1
        End If    'If bScaleTradeSizeToFullAllocation Then
    End Sub

    Private Function ProcessMarketState(ByVal oDPManager As IOTDPMgr, _
                                        ByVal oSignalWatch As IOTSignalWatch, _
                                        ByVal colDPs As SortedList(Of String, CNSDPBase), _
                                        ByVal oMarketState As CITSMarketState, _
                                        ByVal oParameters As CEquityParameters, _
                                        ByVal oEquityDetails As CEquityRunDetails, _
                                        ByVal dNextMarketDate As Date, _
                                        ByVal aoEquityOrdersOrig() As CEquityOrder, _
                                        ByVal colTradesByTradeIdOrig As SortedList(Of Int32, CEquityOrder()), _
                                        ByVal dOptimalFOrig As Double, _
                                        ByVal bStopEntries As Boolean, _
                                        ByVal colPrevMarketStateExits As Dictionary(Of String, CEquityOrder), _
                                        ByVal bRightEdge As Boolean, _
                                        ByVal bNewSignals As Boolean, _
                                        ByVal bPendingSignals As Boolean, _
                                        ByVal colEntriesBySymbol As SortedList(Of String, CEntryDetails), _
                                        ByVal colEntriesByDate As SortedList(Of Date, SortedList(Of String, CEntryDetails)), _
                                        ByVal colGlobalEntries As SortedList(Of String, CEntryDetails), _
                                        ByVal colDailyEntries As Dictionary(Of String, CEquity.CMarketStateEquityOrder), _
                                        ByVal colCurrentPositions As Dictionary(Of String, CEquity.CGenericPositionInfo), _
                                        ByVal colClosedPositions As SortedList(Of String, CEntryDetails), _
                                        ByVal colInvestment As SortedList(Of Int32, Double), _
                                        ByVal oLogFile As StreamWriter, _
                                        ByVal sLogInfo As StringBuilder, _
                                        ByRef nLogRecord As Integer, _
                                        ByVal oOptionsHedgingReportFile As StreamWriter, _
                                        ByVal oOptionsHedgingTradesFile As StreamWriter) As CMarketStateOrders
        ' Produces one market state's candidate orders for the bar without executing entries. The
        ' state may first close all its trades. It then loads orders and runs them through
        ' FilterOrders, RankOrders, ApplyMarketState and ResortOrders. Finally it keeps the
        ' in-window orders that pass the stop and automatic-ATS checks. Exits are collected as
        ' they are. New-position entries are claimed in colDailyEntries, which the caller shares
        ' across states, so only the first state to reach a symbol key keeps that entry. The
        ' result groups the kept entries, the exits and the trade map.
        Dim aoClosingEntryOrders() As CEquityOrder
        Dim aoEquityOrders() As CEquityOrder
        Dim aoSortedOrders() As CEquityOrder
        Dim aoEntriesOrders() As CEquityOrder
        Dim aoAppliedOrders() As CEquityOrder
        Dim colTradesByTradeId As SortedList(Of Int32, CEquityOrder())
        Dim dOptimalF As Double
        Dim setExcludeSymbols As HashSet(Of String)
        ' The comparer takes bReuseIntradayMoney, so how ResortOrders orders processed entries
        ' depends on that setting.
        Dim setEntriesProcessed As New SortedSet(Of CEquityOrdersCollection)(New CEquityOrderCollectionComparer(oParameters.bReuseIntradayMoney))
        Dim setSymbolsWithNewPositions As New HashSet(Of String)
        Dim listExitsProcessed As New List(Of CEquityOrder)
        Dim sMsg As String
        Dim oOrder As CEquityOrder
        Dim sKey As String
        Dim colMarketStateOrders As New List(Of CEquity.CMarketStateEquityOrder)

        'close all open positions (in case the strategy used to open positions closes all his trade when a new market state is entered
        If oMarketState.CloseAllTradesWhenEntering Then
            ' Closing happens before any orders are loaded, so positions closed here are already
            ' gone when the state's new orders are ranked and applied.
            Call GetClosingOrdersForMarketState(oEquityDetails.dCurrentDate, oEquityDetails.dPreviousDate, oEquityDetails.dNextDate, oMarketState.Name, colEntriesBySymbol, colDPs, oLogFile, False, True, aoClosingEntryOrders)

            For Each oItem As CEquityOrder In aoClosingEntryOrders
                Call ProcessOrder(oSignalWatch, oDPManager, colDPs, colInvestment, Double.NaN, oMarketState, New List(Of CSimulationMethodBase) From {oMarketState.AllocationMethod}, oParameters, oItem, Nothing, colTradesByTradeId, True, colEntriesBySymbol, colEntriesByDate, colGlobalEntries, colClosedPositions, nLogRecord, oEquityDetails, sMsg, sLogInfo)
                If sMsg <> String.Empty AndAlso oLogFile IsNot Nothing Then oLogFile.WriteLine(sMsg)
            Next
        End If    'If oMarketState.CloseAllTradesWhenEntering Then

        ' Right-edge runs ask GetEquityOrdersRightEdge for orders as of the current bar, which
        ' also returns the trade map and optimal f. Otherwise the state's orders are loaded from
        ' the precomputed original arrays.
        If bRightEdge Then
            aoEquityOrders = GetEquityOrdersRightEdge(oParameters, oEquityDetails.dPreviousDate, oEquityDetails.dCurrentDate, bNewSignals, bPendingSignals, oMarketState, colCurrentPositions, colTradesByTradeId, dOptimalF, Nothing, sLogInfo)
        Else
            Call LoadMarketStateEquityOrders(oParameters, oMarketState, Not bRightEdge, aoEquityOrdersOrig, colTradesByTradeIdOrig, dOptimalFOrig, aoEquityOrders, colTradesByTradeId, dOptimalF)
        End If    'If bRightEdge Then

        ' Exclusive symbols are fetched only when goSecurity.AuthorizedITS() is true; otherwise
        ' setExcludeSymbols stays Nothing for FilterOrders.
        If goSecurity.AuthorizedITS() Then setExcludeSymbols = oMarketState.Method.GetExclusiveSymbols(oMarketState.Name)

        'filter orders based on conditions
        Call oMarketState.FilterOrders(aoEquityOrders, oEquityDetails.dCurrentDate, dNextMarketDate, oParameters.nBasePeriodicity, oParameters.nBaseCompression, setExcludeSymbols, Me, oLogFile, aoSortedOrders, sLogInfo)

        'create a rank for each order
        Call oMarketState.RankOrders(aoSortedOrders, oEquityDetails.dCurrentDate, dNextMarketDate, oParameters.nBasePeriodicity, oParameters.nBaseCompression, Me, oLogFile, bRightEdge, aoEntriesOrders)

        'take into account entries and exits based on the state of the market state
        Call oMarketState.ApplyMarketState(aoEntriesOrders, oEquityDetails.dCurrentDate, dNextMarketDate, oParameters.nBasePeriodicity, oParameters.nBaseCompression, colGlobalEntries, oEquityDetails.nNumOpenPositionsLong, oEquityDetails.nNumOpenPositionsShort, Me, oLogFile, aoAppliedOrders, sLogInfo)

        'resort the orders as they might have become bad trades after applying the market state
        Call ResortOrders(oEquityDetails.dCurrentDate, dNextMarketDate, oMarketState.Name, oParameters.bReuseIntradayMoney, setEntriesProcessed, setSymbolsWithNewPositions, listExitsProcessed, colPrevMarketStateExits, aoAppliedOrders)
        ' ResortOrders fills listExitsProcessed, so it is cleared here. The list then collects
        ' only the exits kept by the loop below, which become the returned exits.
        listExitsProcessed.Clear()

        ' The window is half-open: an order dated exactly dNextMarketDate belongs to the next bar.
        For Each oOrder In aoAppliedOrders
            If oOrder.dDate < oEquityDetails.dCurrentDate OrElse _
                oOrder.dDate >= dNextMarketDate Then Continue For
            If bStopEntries AndAlso Not oOrder.bExit Then Continue For
            ' The automatic-ATS checks apply only to entries dated after dBTEndDate; exits and
            ' backtest-period entries pass through. MarketStateStrategy mode checks the state and
            ' the strategy. SymbolStrategy mode checks the strategy and symbol pair. Any other
            ' mode requires all three checks.
            If oMarketState.Method.AutomaticATS AndAlso _
               oOrder.dDate > oParameters.dBTEndDate AndAlso _
               Not oOrder.bExit Then
                If oMarketState.Method.AutoOptimizeFor = CITSMethod.enuAutoOptimizeFor.enuMarketStateStrategy Then
                    If Not Me.AutomaticATS_IsMarketStateEnabledForDate(oParameters, oMarketState.Method, oEquityDetails.dCurrentDate, oMarketState.Name) Then Continue For
                    If Not Me.AutomaticATS_IsStrategyEnabledForDate(oParameters, oMarketState.Method.GetMarketState(oMarketState.Name), oEquityDetails.dCurrentDate, oOrder.sStrategy) Then Continue For
                ElseIf oMarketState.Method.AutoOptimizeFor = CITSMethod.enuAutoOptimizeFor.enuSymbolStrategy Then
                    If Not Me.AutomaticATS_IsStrategySymbolEnabledForDate(oParameters, oMarketState.Method, oEquityDetails.dCurrentDate, oOrder.sStrategy, oOrder.sSymbol) Then Continue For
                Else    'If oMarketState.Method.AutoOptimizeFor = CITSMethod.enuAutoOptimizeFor.enuSymbolStrategy Then
                    If Not Me.AutomaticATS_IsMarketStateEnabledForDate(oParameters, oMarketState.Method, oEquityDetails.dCurrentDate, oMarketState.Name) Then Continue For
                    If Not Me.AutomaticATS_IsStrategyEnabledForDate(oParameters, oMarketState.Method.GetMarketState(oMarketState.Name), oEquityDetails.dCurrentDate, oOrder.sStrategy) Then Continue For
                    If Not Me.AutomaticATS_IsStrategySymbolEnabledForDate(oParameters, oMarketState.Method, oEquityDetails.dCurrentDate, oOrder.sStrategy, oOrder.sSymbol) Then Continue For
                End If    'If oMarketState.Method.AutoOptimizeFor = CITSMethod.enuAutoOptimizeFor.enuMarketStateStrategy Then
            End If    'If oMarketState.Method.AutomaticATS AndAlso (oOrder.dDate > oParameters.dBTEndDate) AndAlso (Not oOrder.bExit) Then
            'At this point, we need to make sure we don't have more than one entry for instruments
            'If we have duplicates, we need to decide which one is taken and what position gets placed
            sKey = GetKey(oOrder, True, False)
            ' Exits are not deduplicated; each one that reaches this point is kept.
            If oOrder.bExit Then
                listExitsProcessed.Add(oOrder)
            Else    'If oOrder.bExit Then
                Dim oDailyEntry As CEquity.CMarketStateEquityOrder
                Dim sMsg2 As String

                ' New positions are deduplicated across states by key. If an earlier-processed
                ' state already claimed the key, this state's allocation method is added to that
                ' winner's AllocationMethods, the skip is logged, and the order is dropped.
                If oOrder.bNewPosition Then
                    If colDailyEntries.TryGetValue(sKey, oDailyEntry) Then
                        'There already is someone who has a better ranking, the market Order remains in the queue for the next possible opportunity.
                        oDailyEntry.AllocationMethods.Add(oMarketState.AllocationMethod)
                        sMsg2 = String.Format("{0}: On {1}, Market state {2} found an existing order for {3}: order taken from {4}=>{5}, ignored from {6}=>{7}.", Now, oOrder.dDate, oMarketState.Name, oOrder.sSymbol, oDailyEntry.MarketState, oDailyEntry.Order.sStrategy, oMarketState.Name, oOrder.sStrategy)
                        sLogInfo.AppendLine(sMsg2)
                        If oLogFile IsNot Nothing Then oLogFile.WriteLine(sMsg2)
                        Continue For
                    Else
                        ' The first claim stores the wrapper in colDailyEntries, so any later
                        ' state on the same bar that hits this key takes the branch above.
                        oDailyEntry = New CEquity.CMarketStateEquityOrder(oMarketState.Name, oOrder)
                        oDailyEntry.AllocationMethods.Add(oMarketState.AllocationMethod)

                        colDailyEntries.Add(sKey, oDailyEntry)
                    End If    'If colDailyEntries.TryGetValue(sKey, oDailyEntry) Then
                Else
                    ' Orders that are not new positions bypass colDailyEntries and are never
                    ' treated as duplicates.
                    oDailyEntry = New CEquity.CMarketStateEquityOrder(oMarketState.Name, oOrder)
                    oDailyEntry.AllocationMethods.Add(oMarketState.AllocationMethod)
                End If    'If oOrder.bNewPosition Then

                colMarketStateOrders.Add(oDailyEntry)
            End If    'If oOrder.bExit Then

            ' Any pending exit for the same key from a state being left is dropped, because this
            ' state now handles that key.
            If colPrevMarketStateExits.ContainsKey(sKey) Then colPrevMarketStateExits.Remove(sKey)
        Next    'For Each oOrder In aoAppliedOrders

        ' The returned group carries this state's trade map, which ProcessMarketStatesOrders
        ' passes to ProcessOrder for every order of the group.
        ProcessMarketState = New CMarketStateOrders(oMarketState, colMarketStateOrders, listExitsProcessed, colTradesByTradeId)
    End Function

    Private Sub LeaveMarketState(ByVal oDPManager As IOTDPMgr, _
                                 ByVal oSignalWatch As IOTSignalWatch, _
                                 ByVal colDPs As SortedList(Of String, CNSDPBase), _
                                 ByVal oMarketState As CITSMarketState, _
                                 ByVal oParameters As CEquityParameters, _
                                 ByVal oEquityDetails As CEquityRunDetails, _
                                 ByVal dNextMarketDate As Date, _
                                 ByVal aoEquityOrdersOrig() As CEquityOrder, _
                                 ByVal colTradesByTradeIdOrig As SortedList(Of Int32, CEquityOrder()), _
                                 ByVal dOptimalFOrig As Double, _
                                 ByVal bStopEntries As Boolean, _
                                 ByVal colPrevMarketStateExits As Dictionary(Of String, CEquityOrder), _
                                 ByVal bRightEdge As Boolean, _
                                 ByVal bNewSignals As Boolean, _
                                 ByVal bPendingSignals As Boolean, _
                                 ByVal colEntriesBySymbol As SortedList(Of String, CEntryDetails), _
                                 ByVal colEntriesByDate As SortedList(Of Date, SortedList(Of String, CEntryDetails)), _
                                 ByVal colGlobalEntries As SortedList(Of String, CEntryDetails), _
                                 ByVal colClosedPositions As SortedList(Of String, CEntryDetails), _
                                 ByVal colInvestment As SortedList(Of Int32, Double), _
                                 ByVal oLogFile As StreamWriter, _
                                 ByVal sLogInfo As StringBuilder, _
                                 ByRef nLogRecord As Integer)
        ' Handles a state the simulation is leaving. With CloseAllTradesWhenLeaving, the state's
        ' open entries are closed at once and its allocation method then adjusts equity. Otherwise
        ' GetExitsForMarketState receives colPrevMarketStateExits for the state's exits, and
        ' ProcessMarketState later removes from that dictionary any key a remaining state takes
        ' over.
        Dim aoClosingOrders() As CEquityOrder
        Dim setSymbolsProcessed As New HashSet(Of String)
        Dim listExitsProcessed As New List(Of CEquityOrder)
        Dim sMsg As String

        If oMarketState.CloseAllTradesWhenLeaving Then
            Call GetClosingOrdersForMarketState(oEquityDetails.dCurrentDate, oEquityDetails.dPreviousDate, oEquityDetails.dNextDate, oMarketState.Name, colEntriesBySymbol, colDPs, oLogFile, False, True, aoClosingOrders)

            For Each oItem As CEquityOrder In aoClosingOrders
                ' These closes pass Nothing as the trade map, unlike the per-state orders, which
                ' carry their group's TradesByTradeId.
                Call ProcessOrder(oSignalWatch, oDPManager, colDPs, colInvestment, Double.NaN, oMarketState, New List(Of CSimulationMethodBase) From {oMarketState.AllocationMethod}, oParameters, oItem, Nothing, Nothing, True, colEntriesBySymbol, colEntriesByDate, colGlobalEntries, colClosedPositions, nLogRecord, oEquityDetails, sMsg, sLogInfo)
                If sMsg <> String.Empty AndAlso oLogFile IsNot Nothing Then oLogFile.WriteLine(sMsg)
            Next
            ' AdjustEquity runs only after all closes are processed, so it sees the equity after
            ' the positions are closed.
            oMarketState.AllocationMethod.AdjustEquity(oEquityDetails)
        Else
            ' Without the close-all flag nothing is executed here. Only exit orders are gathered,
            ' from the original orders, the open entries and the right-edge and signal flags.
            GetExitsForMarketState(oParameters, oEquityDetails, oMarketState, aoEquityOrdersOrig, colEntriesBySymbol, bRightEdge, bNewSignals, bPendingSignals, colPrevMarketStateExits, sLogInfo)
        End If    'If oMarketState.CloseAllTradesWhenLeaving Then
    End Sub

#End Region

#End Region

#End Region

#End Region

#End Region

#End Region
End Class
#End If
#End If
