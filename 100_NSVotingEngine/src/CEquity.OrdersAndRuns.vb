Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Text
Imports CallaRo
Imports PelviLix

' Written for this project: the members of the portfolio simulation (CEquity) that its other files
' call and that are in no file, from their callers and the classes beside them: the object's
' set-up and release, an order's execution against the account (ProcessOrder: an entry sized by
' the market state's allocation methods and the parameters' limits, an exit closing the open entry
' with its profit), the closing orders of a market state, the strategies' orders loaded from the
' profile's results database, the right edge's orders, the daily marking to market, a run's
' statistics and the comparison of two runs, the exhaustive optimization's run of one parameter
' vector, the automatic analyses of market-state/strategy(/symbol) combinations, and small
' conversions. The concurrent market states' run loop (which ProcessMarketState and
' ProcessMarketStatesOrders serve) is in no file: RunMarketState runs the market states one at a
' time (RunMarketStateSimple).
Partial Public Class CEquity

    Public Sub New(ByVal oDBResults As dao.Database)
        moDBResults = oDBResults
        mcolDPs = New SortedList(Of String, CNSDPBase)
        mcolOptionsHistory = New Dictionary(Of String, CHistory)(StringComparer.OrdinalIgnoreCase)
        moTrades = New SortedList(Of String, CTradeInfo())
        moSymInTrade = New Hashtable
        moAllTrades = New SortedList(Of Integer, CTradeInfo)
        mcolStrategyOrders = New Dictionary(Of String, CStrategyOrders)(StringComparer.OrdinalIgnoreCase)
        mcolEquityOrdersBytradeID = New SortedList(Of Integer, CEquityOrder())
        mtsOptimize = New TraceSwitch("PortSimOptimize", "Portfolio simulation optimization log")
        mcolMethods = New List(Of CITSMethod)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If mcolDPs IsNot Nothing Then mcolDPs.Clear()
        If mcolOptionsHistory IsNot Nothing Then mcolOptionsHistory.Clear()
        If mcolStrategyOrders IsNot Nothing Then mcolStrategyOrders.Clear()
        moDBResults = Nothing
    End Sub

#Region "Orders"

    ''' <summary>
    ''' Executes an order at its price on the account: an entry buys (or sells short) the shares that
    ''' dInvestment (NaN: the allocation methods' investment) pays for, within the parameters'
    ''' share limits; an exit closes the open entry of its key with its profit. The entry or exit
    ''' goes to the equity log and the collections of open and closed positions; bLog gives the
    ''' log line in sMsg.
    ''' </summary>
    Private Sub ProcessOrder(ByVal oSignalWatch As IOTSignalWatch, ByVal oDPManager As IOTDPMgr, ByVal colDPs As SortedList(Of String, CNSDPBase),
                             ByVal colInvestment As SortedList(Of Integer, Double), ByVal dInvestment As Double, ByVal oMarketState As CITSMarketState,
                             ByVal listAllocationMethods As List(Of CSimulationMethodBase), ByVal oParameters As CEquityParameters, ByVal oOrder As CEquityOrder,
                             ByVal aoOrders() As CEquityOrder, ByVal colTradesByTradeId As SortedList(Of Integer, CEquityOrder()), ByVal bLog As Boolean,
                             ByVal colEntriesBySymbol As SortedList(Of String, CEntryDetails), ByVal colEntriesByDate As SortedList(Of Date, SortedList(Of String, CEntryDetails)),
                             ByVal colGlobalEntries As SortedList(Of String, CEntryDetails), ByVal colClosedPositions As SortedList(Of String, CEntryDetails),
                             ByRef nLogRecord As Integer, ByVal oEquityDetails As CEquityRunDetails, ByRef sMsg As String, ByVal sLogInfo As StringBuilder)
        Dim sKey As String = GetKey(oOrder, True, True)
        Dim oDP As CNSDPBase = GetDP(oOrder.sSymbol, oOrder.sCountry, oOrder.sExchange, oOrder.nSymbolType, oOrder.oTradeOnSymbolX, oParameters.nBasePeriodicity, oParameters.nBaseCompression, GetKey(oOrder, False, False), oDPManager, oSignalWatch, colDPs)
        Dim fPrice As Single = OrderPrice(oOrder, oDP)
        Dim dFactor As Double = If(oOrder.dPriceFactor = 0, 1, oOrder.dPriceFactor) * If(oOrder.fCurrentExchangeRate = 0, 1, oOrder.fCurrentExchangeRate)
        Dim dMargin As Double = If(oOrder.dMargin <= 0, 1, oOrder.dMargin)
        Dim sMarketState As String = If(oMarketState Is Nothing, String.Empty, oMarketState.Name)
        Dim oEntry As CEntryDetails = Nothing
        Dim dShares As Double
        Dim dCost As Double
        Dim dProfit As Double

        sMsg = String.Empty
        If aoOrders Is Nothing Then aoOrders = New CEquityOrder() {oOrder}
        If oEquityDetails.aoEntryDetails Is Nothing Then oEquityDetails.aoEntryDetails = New CEntryDetails() {}
        If fPrice <= 0 Then
            oOrder.bPriceNotFound = True
            If bLog Then sMsg = String.Format("{0:d} {1}: no price, order skipped.", oOrder.dDate, oOrder.sSymbol)
            Exit Sub
        End If

        If Not oOrder.bExit Then
            If colEntriesBySymbol.ContainsKey(sKey) Then Exit Sub
            If Double.IsNaN(dInvestment) Then
                dInvestment = CalculateInvestment(oSignalWatch, oDPManager, colDPs, colInvestment, oMarketState, listAllocationMethods, oParameters, oOrder, aoOrders, colTradesByTradeId, bLog, oEquityDetails, colEntriesBySymbol, sMsg, sLogInfo)
            End If
            dShares = Math.Floor(dInvestment / (fPrice * dFactor * dMargin))
            If oParameters.bTradeinIncrementsOf AndAlso oParameters.nTradeinIncrementsOf > 0 Then dShares -= dShares Mod oParameters.nTradeinIncrementsOf
            If oParameters.bMaxShares AndAlso dShares > oParameters.nMaxShares Then dShares = oParameters.nMaxShares
            If dShares <= 0 OrElse (oParameters.bMinShares AndAlso dShares < oParameters.nMinShares) Then
                If bLog Then sMsg = String.Format("{0:d} {1}: no shares for an investment of {2:0.00}, entry skipped.", oOrder.dDate, oOrder.sSymbol, dInvestment)
                Exit Sub
            End If
            dCost = dShares * fPrice * dFactor * dMargin
            With oEquityDetails
                .dCurrentCash -= dCost + oOrder.fCommissions
                If .dCurrentBP > 0 Then .dCurrentBP = Math.Max(.dCurrentBP - dCost, 0)
                .dCurrentInvested += dCost
                .dABSInvested += dCost
                .nNumOpenPositions += 1
                .nNumPositionsOpened += 1
                If oOrder.bLong Then .nNumOpenPositionsLong += 1 Else .nNumOpenPositionsShort += 1
                .dCurrentEquity = .dCurrentCash + .dCurrentInvested
                .dEquityAtLastOrder = .dCurrentEquity
            End With
            oOrder.fQuantity = CSng(dShares)
            oOrder.fInvestment = CSng(dCost)
            oOrder.fCurrentPrice = fPrice
            oEntry = SaveEquityDetails(sMarketState, oEquityDetails.dCurrentDate, oOrder.nTradeID, oOrder.sSymbol, oOrder.sCountry, oOrder.sExchange, oOrder.nSymbolType,
                                       oOrder.sBaseSymbol, oOrder.nBaseSymbolType, oOrder.oTradeOnSymbolX, oOrder.sStrategy, oOrder.dSigDate, oOrder.dDate, Date.MinValue,
                                       If(oOrder.bLong, "Buy", "Sell Short"), oOrder.nOrderType, oOrder.bPendingSignal, oOrder.bLong, dShares, fPrice,
                                       If(oOrder.fUnderlyerPrice > 0, oOrder.fUnderlyerPrice, fPrice), If(oOrder.fCurrentExchangeRate = 0, 1, oOrder.fCurrentExchangeRate),
                                       If(oOrder.dPriceFactor = 0, 1, oOrder.dPriceFactor), dMargin, oOrder.bUsedForProtection, dCost,
                                       If(oEquityDetails.dCurrentBP > 0, dCost / oEquityDetails.dCurrentBP, 0), -dCost, oOrder.fCommissions, 0, -oOrder.fCommissions, dCost,
                                       colTradesByTradeId, nLogRecord, oEquityDetails)
            oEntry.LastPrice = fPrice
            colEntriesBySymbol(sKey) = oEntry
            If colGlobalEntries IsNot Nothing Then colGlobalEntries(sKey) = oEntry
            If colEntriesByDate IsNot Nothing Then
                If Not colEntriesByDate.ContainsKey(oOrder.dDate) Then colEntriesByDate.Add(oOrder.dDate, New SortedList(Of String, CEntryDetails))
                colEntriesByDate(oOrder.dDate)(sKey) = oEntry
            End If
            If colInvestment IsNot Nothing Then colInvestment(oOrder.nTradeID) = dCost
            If listAllocationMethods IsNot Nothing Then
                For Each oAllocation As CSimulationMethodBase In listAllocationMethods
                    If oAllocation IsNot Nothing Then oAllocation.PositionEntered(oParameters, oDP, oEntry, oOrder)
                Next
            End If
        Else
            If Not colEntriesBySymbol.TryGetValue(sKey, oEntry) Then Exit Sub
            dShares = oEntry.Shares
            dProfit = (fPrice - oEntry.TransPrice) * dShares * dFactor * If(oEntry.IsLong, 1, -1)
            With oEquityDetails
                .dCurrentCash += oEntry.Investment + dProfit - oOrder.fCommissions
                .dCurrentInvested -= oEntry.Investment
                .nNumOpenPositions -= 1
                .nNumPositionsClosed += 1
                If oEntry.IsLong Then .nNumOpenPositionsLong -= 1 Else .nNumOpenPositionsShort -= 1
                If dProfit - oOrder.fCommissions >= 0 Then .nNumWinners += 1 Else .nNumLosers += 1
                .dCurrentEquity = .dCurrentCash + .dCurrentInvested
                .dEquityAtLastOrder = .dCurrentEquity
            End With
            oOrder.fQuantity = CSng(dShares)
            oOrder.fInvestment = CSng(oEntry.Investment)
            oOrder.fCurrentPrice = fPrice
            oOrder.dProfit = dProfit - oOrder.fCommissions - oEntry.Commissions
            Dim oExit As CEntryDetails = SaveEquityDetails(sMarketState, oEquityDetails.dCurrentDate, oEntry.nTradeID, oEntry.Symbol, oEntry.Country, oEntry.Exchange, oEntry.SymbolType,
                                       oEntry.BaseSymbol, oEntry.BaseSymbolType, oEntry.oTradeOnSymbolX, oEntry.sStrategy, oOrder.dSigDate, oOrder.dDate, Date.MinValue,
                                       If(oEntry.IsLong, "Sell", "Buy to Cover"), oOrder.nOrderType, oOrder.bPendingSignal, oEntry.IsLong, 0, fPrice, fPrice,
                                       oEntry.ExchangeRate, oEntry.PriceFactor, oEntry.Margin, oEntry.UsedForProtection, oEntry.Investment, oEntry.PercOfBP,
                                       oEntry.Investment + dProfit, oOrder.fCommissions, dProfit, oOrder.dProfit, 0, colTradesByTradeId, nLogRecord, oEquityDetails)
            colEntriesBySymbol.Remove(sKey)
            If colGlobalEntries IsNot Nothing Then colGlobalEntries.Remove(sKey)
            If colClosedPositions IsNot Nothing Then colClosedPositions(sKey & "-" & oEntry.nTradeID) = oExit
            If listAllocationMethods IsNot Nothing Then
                For Each oAllocation As CSimulationMethodBase In listAllocationMethods
                    If oAllocation IsNot Nothing Then oAllocation.PositionClosed(oParameters, oDP, oExit, oOrder)
                Next
            End If
        End If
        If bLog Then
            sMsg = String.Format("{0:d} {1} {2} {3} {4:0.####} @ {5:0.####}; cash {6:0.00}, equity {7:0.00}", oOrder.dDate, sMarketState, If(oOrder.bExit, "exit", "entry"),
                                 oOrder.sSymbol, dShares, fPrice, oEquityDetails.dCurrentCash, oEquityDetails.dCurrentEquity)
        End If
    End Sub

    ' An order's price: its own, else the close of its date's bar
    Private Function OrderPrice(ByVal oOrder As CEquityOrder, ByVal oDP As CNSDPBase) As Single
        If oOrder.fCurrentPrice > 0 OrElse oDP Is Nothing Then Return oOrder.fCurrentPrice
        Dim nRec As Integer = oDP.FindRecordByDate(oOrder.dDate)
        If nRec < 0 OrElse nRec >= oDP.NumRec Then Return 0
        Return oDP.Close(nRec)
    End Function

    ''' <summary>
    ''' An entry's investment: the first allocation method's (on the orders of its trade), within the
    ''' parameters' percentage and amount limits and the buying power.
    ''' </summary>
    Private Function CalculateInvestment(ByVal oSignalWatch As IOTSignalWatch, ByVal oDPManager As IOTDPMgr, ByVal colDPs As SortedList(Of String, CNSDPBase),
                                         ByVal colInvestment As SortedList(Of Integer, Double), ByVal oMarketState As CITSMarketState,
                                         ByVal listAllocationMethods As List(Of CSimulationMethodBase), ByVal oParameters As CEquityParameters, ByVal oOrder As CEquityOrder,
                                         ByVal aoOrders() As CEquityOrder, ByVal colTradesByTradeId As SortedList(Of Integer, CEquityOrder()), ByVal bLog As Boolean,
                                         ByVal oEquityDetails As CEquityRunDetails, ByVal colEntriesBySymbol As SortedList(Of String, CEntryDetails),
                                         ByRef sMsg As String, ByVal sLogInfo As StringBuilder) As Double
        Dim oDP As CNSDPBase = GetDP(oOrder.sSymbol, oOrder.sCountry, oOrder.sExchange, oOrder.nSymbolType, oOrder.oTradeOnSymbolX, oParameters.nBasePeriodicity, oParameters.nBaseCompression, GetKey(oOrder, False, False), oDPManager, oSignalWatch, colDPs)
        Dim aoTradeOrders() As CEquityOrder = Nothing
        Dim dInvestment As Double
        Dim dEquity As Double = oEquityDetails.dCurrentEquity

        sMsg = String.Empty
        If colTradesByTradeId Is Nothing OrElse Not colTradesByTradeId.TryGetValue(oOrder.nTradeID, aoTradeOrders) Then aoTradeOrders = New CEquityOrder() {oOrder}
        If listAllocationMethods IsNot Nothing AndAlso listAllocationMethods.Count > 0 AndAlso listAllocationMethods(0) IsNot Nothing Then
            dInvestment = listAllocationMethods(0).CalculateInvestment(oDP, oParameters, oEquityDetails, aoTradeOrders, If(oOrder.dMargin <= 0, 1, oOrder.dMargin), aoOrders)
            ' A method sized in shares (Fixed Trade Size) gives their number: their cost at the order's price
            If listAllocationMethods(0).PositionUnit = enuPositionUnit.enuShares Then dInvestment *= OrderPrice(oOrder, oDP) * If(oOrder.dPriceFactor = 0, 1, oOrder.dPriceFactor) * If(oOrder.fCurrentExchangeRate = 0, 1, oOrder.fCurrentExchangeRate) * If(oOrder.dMargin <= 0, 1, oOrder.dMargin)
        Else
            dInvestment = oOrder.fInvestment
        End If
        If oParameters.bMinPercent AndAlso dInvestment < dEquity * oParameters.fMinPercent / 100 Then dInvestment = 0
        If oParameters.bMaxPercent Then dInvestment = Math.Min(dInvestment, dEquity * oParameters.fMaxPercent / 100)
        If oParameters.bMinAmount AndAlso dInvestment < oParameters.dblMinAmount Then dInvestment = 0
        If oParameters.bMaxAmount Then dInvestment = Math.Min(dInvestment, oParameters.dblMaxAmount)
        If oEquityDetails.dCurrentBP > 0 Then dInvestment = Math.Min(dInvestment, oEquityDetails.dCurrentBP)
        If bLog Then sMsg = String.Format("{0:d} {1}: investment {2:0.00}", oOrder.dDate, oOrder.sSymbol, dInvestment)
        Return Math.Max(dInvestment, 0)
    End Function

    ''' <summary>
    ''' Exit orders for the open positions of a market state (empty: of all) at the current date and
    ''' the last close of their symbols; protection positions only with bIncludeProtection.
    ''' </summary>
    Private Sub GetClosingOrdersForMarketState(ByVal dCurrentDate As Date, ByVal dPreviousDate As Date, ByVal dNextDate As Date, ByVal sMarketState As String,
                                               ByVal colEntriesBySymbol As SortedList(Of String, CEntryDetails), ByVal colDPs As SortedList(Of String, CNSDPBase),
                                               ByVal oLogFile As StreamWriter, ByVal bPendingSignal As Boolean, ByVal bIncludeProtection As Boolean,
                                               ByRef aoOrders() As CEquityOrder)
        Dim listOrders As New List(Of CEquityOrder)
        Dim oDP As CNSDPBase = Nothing

        For Each oEntry As CEntryDetails In colEntriesBySymbol.Values
            If sMarketState.Length > 0 AndAlso String.Compare(oEntry.MarketState, sMarketState, True) <> 0 Then Continue For
            If oEntry.UsedForProtection AndAlso Not bIncludeProtection Then Continue For
            Dim oOrder As New CEquityOrder With {.nTradeID = oEntry.nTradeID, .sSymbol = oEntry.Symbol, .sCountry = oEntry.Country, .sExchange = oEntry.Exchange,
                .nSymbolType = oEntry.SymbolType, .sBaseSymbol = oEntry.BaseSymbol, .nBaseSymbolType = oEntry.BaseSymbolType, .oTradeOnSymbolX = oEntry.oTradeOnSymbolX,
                .sStrategy = oEntry.sStrategy, .dDate = dCurrentDate, .dSigDate = dCurrentDate, .dPrevDate = dPreviousDate, .bLong = oEntry.IsLong, .bExit = True,
                .fQuantity = CSng(oEntry.Shares), .dPriceFactor = oEntry.PriceFactor, .dMargin = oEntry.Margin, .fCurrentExchangeRate = CSng(oEntry.ExchangeRate),
                .bUsedForProtection = oEntry.UsedForProtection, .bPendingSignal = bPendingSignal, .nOrderType = IOrder.enuOrderType.enuMarket}
            oOrder.colMarketStates.Add(oEntry.MarketState)
            If colDPs IsNot Nothing AndAlso colDPs.TryGetValue(GetKey(oOrder, False, False), oDP) Then
                Dim nRec As Integer = oDP.FindRecordByDate(dCurrentDate)
                If nRec >= 0 AndAlso nRec < oDP.NumRec Then oOrder.fCurrentPrice = oDP.Close(nRec)
            End If
            If oOrder.fCurrentPrice <= 0 Then oOrder.fCurrentPrice = oEntry.LastPrice
            listOrders.Add(oOrder)
        Next
        aoOrders = listOrders.ToArray()
        If oLogFile IsNot Nothing AndAlso aoOrders.Length > 0 Then oLogFile.WriteLine(String.Format("{0:d} {1}: closing {2} positions.", dCurrentDate, sMarketState, aoOrders.Length))
    End Sub

    ''' <summary>
    ''' The right edge's orders of a market state between the previous and the current date: its
    ''' strategies' entries there (new signals and, with bPendingSignals, pending ones) and the exits
    ''' of the positions held.
    ''' </summary>
    Private Function GetEquityOrdersRightEdge(ByVal oParameters As CEquityParameters, ByVal dPreviousDate As Date, ByVal dCurrentDate As Date, ByVal bNewSignals As Boolean,
                                              ByVal bPendingSignals As Boolean, ByVal oMarketState As CITSMarketState,
                                              ByVal colCurrentPositions As Dictionary(Of String, CGenericPositionInfo),
                                              ByRef colTradesByTradeId As SortedList(Of Integer, CEquityOrder()), ByRef dOptimalF As Double,
                                              ByVal setExcludeSymbols As HashSet(Of String), ByVal sLogInfo As StringBuilder) As CEquityOrder()
        Dim aoAll() As CEquityOrder = Nothing
        Dim listOrders As New List(Of CEquityOrder)

        Call LoadMarketStateEquityOrders(oParameters, oMarketState, False, Nothing, Nothing, 0, aoAll, colTradesByTradeId, dOptimalF)
        If aoAll Is Nothing Then Return New CEquityOrder() {}
        For Each oOrder As CEquityOrder In aoAll
            If oOrder.dDate <= dPreviousDate OrElse oOrder.dDate > dCurrentDate Then Continue For
            If setExcludeSymbols IsNot Nothing AndAlso setExcludeSymbols.Contains(oOrder.sSymbol) Then Continue For
            If oOrder.bExit Then
                If colCurrentPositions Is Nothing OrElse colCurrentPositions.ContainsKey(GetKey(oOrder, False, False)) Then listOrders.Add(oOrder)
            ElseIf (bNewSignals AndAlso Not oOrder.bPendingSignal) OrElse (bPendingSignals AndAlso oOrder.bPendingSignal) Then
                listOrders.Add(oOrder)
            End If
        Next
        If sLogInfo IsNot Nothing Then sLogInfo.AppendLine(String.Format("{0}: {1} orders between {2:d} and {3:d}.", oMarketState.Name, listOrders.Count, dPreviousDate, dCurrentDate))
        Return listOrders.ToArray()
    End Function

    ''' <summary>
    ''' A strategy's orders from the profile's results database (its orders table), of the list's
    ''' symbols (sSymbol: of that symbol only) between the dates: each trade's entry and exit (its
    ''' trade plan's orders where it has one), by trade ID. False when the strategy has none.
    ''' </summary>
    Private Function LoadStrategyOrders(ByVal oParameters As CEquityParameters, ByVal sStrategy As String, ByVal sSymbol As String, ByVal dMinDate As Date, ByVal dMaxDate As Date,
                                        ByVal bIgnoreTradePlan As Boolean, ByRef aoEquityOrders() As CEquityOrder,
                                        ByRef colTradesByTradeId As SortedList(Of Integer, CEquityOrder()), ByRef dOptimalF As Double, ByVal sList As String) As Boolean
        Dim listOrders As New List(Of CEquityOrder)
        Dim aoData() As EvmeRen.COrderData
        Dim nTradeID As Integer = If(colTradesByTradeId Is Nothing OrElse colTradesByTradeId.Count = 0, 0, colTradesByTradeId.Keys.Max())

        If colTradesByTradeId Is Nothing Then colTradesByTradeId = New SortedList(Of Integer, CEquityOrder())
        If moDBResults Is Nothing Then Return False
        Dim oOrders As New EvmeRen.COrders(moDBResults)
        Try
            If Not oOrders.InitializeDB(sStrategy, sList) Then Return False
            oOrders.LoadOrders(oParameters.nBasePeriodicity, oParameters.nBaseCompression)
            aoData = oOrders.FilterOrderData(dMinDate, dMaxDate, enuTradeTypes.enuBoth, True)
        Finally
            oOrders.Dispose()
        End Try
        If aoData Is Nothing Then Return False
        For Each oData As EvmeRen.COrderData In aoData
            If sSymbol.Length > 0 AndAlso String.Compare(oData.sSymbol, sSymbol, True) <> 0 Then Continue For
            If oData.aoOrders Is Nothing Then Continue For
            For Each oRecord As EvmeRen.COrderRecord In oData.aoOrders
                If oRecord Is Nothing Then Continue For
                nTradeID += 1
                Dim listTrade As New List(Of CEquityOrder)
                If Not bIgnoreTradePlan AndAlso oRecord.aoOrderTradePlan IsNot Nothing AndAlso oRecord.aoOrderTradePlan.Length > 0 Then
                    For Each oStep As COrderTradePlan In oRecord.aoOrderTradePlan
                        listTrade.Add(NewEquityOrder(oData, oRecord, sStrategy, nTradeID, oStep.dDate, oStep.fPrice, oStep.fQuantity < 0 = oRecord.bLong, oStep.nOrderType, oStep.oTradeOnSymbolX))
                    Next
                Else
                    listTrade.Add(NewEquityOrder(oData, oRecord, sStrategy, nTradeID, oRecord.dEntryDate, oRecord.fEntryValue, False, IOrder.enuOrderType.enuMarket, Nothing))
                    If oRecord.dExitDate > Date.MinValue Then listTrade.Add(NewEquityOrder(oData, oRecord, sStrategy, nTradeID, oRecord.dExitDate, oRecord.fExitValue, True, IOrder.enuOrderType.enuMarket, Nothing))
                End If
                colTradesByTradeId(nTradeID) = listTrade.ToArray()
                listOrders.AddRange(listTrade)
            Next
        Next
        aoEquityOrders = listOrders.OrderBy(Function(o) o.dDate).ToArray()
        dOptimalF = OptimalF(colTradesByTradeId.Values.Where(Function(a) a.Length > 1).Select(Function(a) (CDbl(a.Last().fCurrentPrice) / a(0).fCurrentPrice - 1) * If(a(0).bLong, 1, -1)).ToList())
        Return aoEquityOrders.Length > 0
    End Function

    ''' <summary>
    ''' The optimal f of trades' returns: the fraction of equity (0 to 1, in hundredths) whose
    ''' compounding over them (the product of 1 + f * return) is greatest.
    ''' </summary>
    Private Shared Function OptimalF(ByVal listReturns As List(Of Double)) As Double
        Return Enumerable.Range(0, 101).Select(Function(n) n / 100).OrderByDescending(Function(f) listReturns.Aggregate(1.0, Function(d, r) d * Math.Max(0, 1 + f * r))).First()
    End Function

    ''' <summary>
    ''' The strategies of the results database's orders (COrders' tables, Orders_ and the strategy)
    ''' that an enabled market state of the methods trades by its own rule (IsStrategyEnabled: its
    ''' selection, the portfolio simulation's setting or all strategies)
    ''' </summary>
    Private Function TradedStrategies(ByVal colMethods As IEnumerable(Of CITSMethod)) As List(Of String)
        If moDBResults Is Nothing Then Return New List(Of String)
        moDBResults.TableDefs.Refresh()
        Return moDBResults.TableDefs.Cast(Of dao.TableDef)().Where(Function(o) o.Name.StartsWith("Orders_", StringComparison.OrdinalIgnoreCase)).Select(Function(o) o.Name.Substring(7)).
            Where(Function(s) colMethods.SelectMany(Function(o) o.MarketStates).Any(Function(o) o.Enabled AndAlso o.IsStrategyEnabled(s))).ToList()
    End Function

    Private Shared Function NewEquityOrder(ByVal oData As EvmeRen.COrderData, ByVal oRecord As EvmeRen.COrderRecord, ByVal sStrategy As String, ByVal nTradeID As Integer,
                                           ByVal dDate As Date, ByVal fPrice As Single, ByVal bExit As Boolean, ByVal nOrderType As IOrder.enuOrderType,
                                           ByVal oTradeOnSymbolX As CSymbolX) As CEquityOrder
        Return New CEquityOrder With {.nTradeID = nTradeID, .sSymbol = oData.sSymbol, .sCountry = oData.sCountry, .sExchange = oData.sExchange,
            .nSymbolType = oData.nSymbolType, .sBaseSymbol = oData.sSymbol, .nBaseSymbolType = oData.nSymbolType, .oTradeOnSymbolX = oTradeOnSymbolX,
            .sStrategy = sStrategy, .tBTStats = oData.tBTStats, .dPriceFactor = oData.dPriceFactor, .dMargin = oRecord.dMargin, .nADV = oRecord.nADV,
            .dDate = dDate, .dSigDate = If(bExit, oRecord.dSigExitDate, oRecord.dSigEntryDate), .bLong = oRecord.bLong, .bExit = bExit,
            .nOrderType = nOrderType, .fCurrentPrice = fPrice, .fCurrentExchangeRate = 1, .bNewPosition = Not bExit}
    End Function

    ''' <summary>
    ''' The method's strategies' orders up to the market date (from the earliest loaded), for the
    ''' right edge.
    ''' </summary>
    Private Sub LoadEquityOrdersRightEdge(ByVal oMethod As CITSMethod, ByVal oParameters As CEquityParameters, ByVal dMarketDate As Date, ByVal bIgnoreTradePlan As Boolean,
                                          ByRef aoEquityOrders() As CEquityOrder, ByRef colTradesByTradeId As SortedList(Of Integer, CEquityOrder()),
                                          ByRef dOptimalF As Double, ByRef dMinDateLoadOrders As Date)
        Dim listOrders As New List(Of CEquityOrder)

        colTradesByTradeId = New SortedList(Of Integer, CEquityOrder())
        For Each sStrategy As String In TradedStrategies({oMethod})
            Dim aoOrders() As CEquityOrder = Nothing
            If LoadStrategyOrders(oParameters, sStrategy, String.Empty, Date.MinValue, dMarketDate, bIgnoreTradePlan, aoOrders, colTradesByTradeId, dOptimalF, oParameters.sList) Then listOrders.AddRange(aoOrders)
        Next
        aoEquityOrders = listOrders.OrderBy(Function(o) o.dDate).ToArray()
        dMinDateLoadOrders = If(aoEquityOrders.Length > 0, aoEquityOrders(0).dDate, dMarketDate)
    End Sub

    ''' <summary>
    ''' Margin interest orders take the close of their symbol at their date as price.
    ''' </summary>
    Private Sub FillMarginPrice(ByVal oOrder As CEquityOrder, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oDPManager As IOTDPMgr)
        Dim oDP As CNSDPBase = GetDP(oOrder.sSymbol, oOrder.sCountry, oOrder.sExchange, oOrder.nSymbolType, oOrder.sBaseSymbol, oOrder.nBaseSymbolType, oOrder.oTradeOnSymbolX, nPeriodicity, nCompression)
        oOrder.fMarginPrice = OrderPrice(New CEquityOrder With {.dDate = oOrder.dDate}, oDP)
        If oOrder.fCurrentPrice <= 0 Then oOrder.fCurrentPrice = oOrder.fMarginPrice
    End Sub

    ''' <summary>
    ''' Option orders take the option's close at their date from its history (downloaded first with
    ''' bDownload); bOnlyMissing leaves orders that have a price.
    ''' </summary>
    Private Sub UpdateOptionPrices(ByVal listOrders As List(Of CEquityOrder()), ByVal bDownload As Boolean, ByVal bOnlyMissing As Boolean, ByVal oLogFile As StreamWriter)
        For Each aoOrders As CEquityOrder() In listOrders
            If aoOrders Is Nothing Then Continue For
            For Each oOrder As CEquityOrder In aoOrders
                If oOrder.oTradeOnSymbolX Is Nothing OrElse oOrder.oTradeOnSymbolX.nSymbolType <> enuSymbolType.Options Then Continue For
                If bOnlyMissing AndAlso oOrder.fCurrentPrice > 0 Then Continue For
                With oOrder.oTradeOnSymbolX
                    If bDownload Then DownloadOptionsHistory(.sSymbol, .sCountry, .sExchange, .nSymbolType)
                    Dim fPrice As Single = GetRealOptionPrice(.sSymbol, oOrder.dDate)
                    If fPrice > 0 Then oOrder.fCurrentPrice = fPrice Else oOrder.bPriceNotFound = True
                    If fPrice <= 0 AndAlso oLogFile IsNot Nothing Then oLogFile.WriteLine(String.Format("{0:d} {1}: no option price.", oOrder.dDate, .sSymbol))
                End With
            Next
        Next
    End Sub

    Private Sub UpdateOptionPricesBatch(ByVal oMethod As CITSMethod, ByVal oParameters As CEquityParameters, ByVal aoEquityOrders() As CEquityOrder, ByVal oLogFile As StreamWriter)
        UpdateOptionPrices(New List(Of CEquityOrder())(New CEquityOrder()() {aoEquityOrders}), True, False, oLogFile)
    End Sub

#End Region

#Region "Equity"

    ''' <summary>
    ''' Marks the open positions to the current date's closes: their value, the account's invested
    ''' amount, equity, buying power and invested percentage.
    ''' </summary>
    Private Sub UpdateEquityStats(ByVal oDPManager As IOTDPMgr, ByVal oSignalWatch As IOTSignalWatch, ByVal colDPs As SortedList(Of String, CNSDPBase),
                                  ByVal oParameters As CEquityParameters, ByVal colEntriesBySymbol As SortedList(Of String, CEntryDetails),
                                  ByVal colEntriesByDate As SortedList(Of Date, SortedList(Of String, CEntryDetails)), ByRef nLogRecord As Integer,
                                  ByVal oEquityDetails As CEquityRunDetails)
        Dim dValue As Double

        For Each oEntry As CEntryDetails In colEntriesBySymbol.Values
            Dim oDP As CNSDPBase = GetDP(oEntry.Symbol, oEntry.Country, oEntry.Exchange, oEntry.SymbolType, oEntry.BaseSymbol, oEntry.BaseSymbolType, oEntry.oTradeOnSymbolX, oParameters.nBasePeriodicity, oParameters.nBaseCompression)
            If oDP IsNot Nothing Then
                Dim nRec As Integer = oDP.FindRecordByDate(oEquityDetails.dCurrentDate)
                If nRec >= 0 AndAlso nRec < oDP.NumRec Then oEntry.LastPrice = oDP.Close(nRec)
            End If
            oEntry.CurrentValue = oEntry.Investment + (oEntry.LastPrice - oEntry.TransPrice) * oEntry.Shares * If(oEntry.PriceFactor = 0, 1, oEntry.PriceFactor) * If(oEntry.ExchangeRate = 0, 1, oEntry.ExchangeRate) * If(oEntry.IsLong, 1, -1)
            dValue += oEntry.CurrentValue
        Next
        With oEquityDetails
            .dCurrentEquity = .dCurrentCash + dValue
            .dCurrentBP = Math.Max(0, .dCurrentCash * If(oParameters.nLeverageMode = enuLeverageMode.Leverage AndAlso oParameters.fLeverage > 0, oParameters.fLeverage, 1))
            .dPercentInvested = If(.dCurrentEquity <> 0, dValue / .dCurrentEquity * 100, 0)
        End With
    End Sub

    Private Function CalculateCashValue(ByVal oEntry As CEntryDetails, ByVal dShares As Double, ByVal fPrice As Single) As Double
        Return dShares * fPrice * If(oEntry.PriceFactor = 0, 1, oEntry.PriceFactor) * If(oEntry.ExchangeRate = 0, 1, oEntry.ExchangeRate) *
               If(oEntry.oTradeOnSymbolX IsNot Nothing AndAlso oEntry.oTradeOnSymbolX.nSymbolType = enuSymbolType.Options, 100, 1) * If(oEntry.IsLong, 1, -1)
    End Function

    Private Function CalculateTotalCashValue(ByVal colPositions As SortedList(Of String, CEntryDetails), ByVal oParameters As CEquityParameters) As Double
        Return colPositions.Values.Sum(Function(o) CalculateCashValue(o, o.Shares, If(o.LastPrice > 0, o.LastPrice, o.TransPrice)))
    End Function

    ''' <summary>
    ''' The trade dates of the default period from the start to the end date.
    ''' </summary>
    Private Function CreateDates(ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal oTP As INSTradePeriodPC) As Date()
        Dim listDates As New List(Of Date)
        Dim dDate As Date = oTP.MakeTradeDate(dStartDate)
        Do While dDate <= dEndDate
            listDates.Add(dDate)
            dDate = oTP.NextTradeDate(dDate)
        Loop
        Return listDates.ToArray()
    End Function

    ''' <summary>
    ''' The simulation's trade periods: the default (and test boundary) period of its timeframe,
    ''' and the simulated dates' range when given.
    ''' </summary>
    Private Sub SetTestBoundaries(ByVal oSignalWatch As IOTSignalWatch, ByVal oDPManager As IOTDPMgr, ByVal adSimDates() As Date, ByVal oParameters As CEquityParameters)
        oParameters.oDefaultTP = goTradePeriodMgr.DefaultTP(oParameters.nPeriodicity, oParameters.nCompression)
        oParameters.oTestBoundaryTP = goTradePeriodMgr.DefaultTP(oParameters.nBasePeriodicity, oParameters.nBaseCompression)
        If adSimDates IsNot Nothing AndAlso adSimDates.Length > 0 Then
            oParameters.dStartDate = adSimDates(0)
            oParameters.dEndDate = adSimDates(adSimDates.Length - 1)
        End If
    End Sub

    Private Function GenericPositionToGenericOrder(ByVal oPosition As CGenericPositionInfo, ByVal bClose As Boolean) As CGenericOrderInfo
        Dim oOrder As New CGenericOrderInfo(oPosition.Symbol, oPosition.Country, oPosition.Exchange, oPosition.SymbolType)
        oOrder.Shares = oPosition.Shares
        oOrder.OrderType = IOrder.enuOrderType.enuMarket
        oOrder.OrderEvent = IOrder.enuOrderEvent.Pending
        oOrder.Investment = oPosition.Investment
        oOrder.ForceClosePositon = bClose
        oOrder.UsedForHedging = oPosition.UsedForHedging
        oOrder.Strategy = oPosition.Strategy
        oOrder.MarketState = oPosition.MarketState
        oOrder.Legs = New List(Of CGenericOrderLeg)
        If oPosition.Legs IsNot Nothing Then
            For Each oPosLeg As CGenericPositionLeg In oPosition.Legs
                Dim oLeg As New CGenericOrderLeg(oPosLeg.Symbol, oPosLeg.Country, oPosLeg.Exchange, oPosLeg.SymbolType)
                oLeg.Action = If(oPosition.IsLong Xor bClose, IOrder.enuOrderAction.enuBuy, IOrder.enuOrderAction.enuSell)
                oLeg.OrderType = IOrder.enuOrderType.enuMarket
                oLeg.OrderEvent = IOrder.enuOrderEvent.Pending
                oLeg.Shares = oPosLeg.Shares
                oLeg.Price = oPosLeg.LastPrice
                oOrder.Legs.Add(oLeg)
            Next
        End If
        Return oOrder
    End Function

    Private Function GenericPositionToEntryDetail(ByVal oPosition As CGenericPositionInfo, ByVal oLeg As CGenericPositionLeg) As CEntryDetails
        Return New CEntryDetails With {.MarketState = oPosition.MarketState, .sStrategy = oPosition.Strategy, .Symbol = oLeg.Symbol, .Country = oLeg.Country,
            .Exchange = oLeg.Exchange, .SymbolType = oLeg.SymbolType, .BaseSymbol = oPosition.BaseSymbol, .BaseSymbolType = oPosition.BaseSymbolType,
            .IsLong = oPosition.IsLong, .UsedForProtection = oPosition.UsedForHedging, .Shares = oLeg.Shares, .TransPrice = CSng(oLeg.EntryPrice),
            .LastPrice = CSng(oLeg.LastPrice), .LastStockPrice = CSng(oLeg.LastStockPrice), .TransDate = oLeg.EntryDate, .DisplayDate = oLeg.EntryDate,
            .CurDate = oLeg.EntryDate, .PriceFactor = 1, .ExchangeRate = 1, .Margin = 1, .PercOfBP = oPosition.PercOfBP, .Action = If(oPosition.IsLong, "Buy", "Sell Short")}
    End Function

#End Region

#Region "Statistics"

    Private Sub CalculateStat(ByVal oEquity As CEquityRunDetails, ByVal oMethod As CITSMethod, ByVal oParameters As CEquityParameters,
                              ByVal colTradesByTradeId As SortedList(Of Integer, CEquityOrder()), ByRef oStat As CEquityStatistics, ByRef aoTrades() As CTradeInfo)
        Dim colTrades As SortedList(Of Integer, CEquityOrder()) = Nothing
        CalculateStat(oEquity, oMethod, Nothing, oParameters, oStat, aoTrades, colTrades)
    End Sub

    ''' <summary>
    ''' A run's statistics: its trades (aoTrades, and their orders by trade ID with each trade's
    ''' profit), equity and profit measures, drawdowns, sizes and the invested share.
    ''' </summary>
    Private Sub CalculateStat(ByVal oEquity As CEquityRunDetails, ByVal oMethod As CITSMethod, ByVal oMarketState As CITSMarketState, ByVal oParameters As CEquityParameters,
                              ByRef oStat As CEquityStatistics, ByRef aoTrades() As CTradeInfo, ByRef colTradesByTradeId As SortedList(Of Integer, CEquityOrder()))
        Dim colTrades As New SortedList(Of Integer, CTradeInfo)
        Dim dStartDate As Date = If(oEquity.adSimDates Is Nothing OrElse oEquity.adSimDates.Length = 0, Date.MinValue, oEquity.adSimDates(0))
        Dim dEndDate As Date = If(oEquity.adSimDates Is Nothing OrElse oEquity.adSimDates.Length = 0, Date.MaxValue, oEquity.adSimDates(oEquity.adSimDates.Length - 1))

        If oStat Is Nothing Then oStat = New CEquityStatistics
        colTradesByTradeId = New SortedList(Of Integer, CEquityOrder())
        For Each oEntry As CEntryDetails In If(oEquity.aoEntryDetails, New CEntryDetails() {})
            If oEntry Is Nothing Then Continue For
            Dim oTrade As CTradeInfo = Nothing
            If Not colTrades.TryGetValue(oEntry.nTradeID, oTrade) Then
                oTrade = New CTradeInfo With {.nTradeID = oEntry.nTradeID, .sSymbol = oEntry.Symbol, .sCountry = oEntry.Country, .sExchange = oEntry.Exchange,
                    .nSymbolType = oEntry.SymbolType, .sBaseSymbol = oEntry.BaseSymbol, .nBaseSymbolType = oEntry.BaseSymbolType, .sStrategy = oEntry.sStrategy,
                    .dEntryDate = oEntry.TransDate, .dDisplayEntryDate = oEntry.DisplayDate, .dblEntryPrice = oEntry.TransPrice, .dblEntryShares = oEntry.Shares,
                    .dblTotalShares = oEntry.Shares, .dblTotalInvest = oEntry.Investment, .dMargin = If(oEntry.Margin = 0, 1, oEntry.Margin), .nOrderType = oEntry.OrderType,
                    .dblPercOfBP = oEntry.PercOfBP, .dblEquity = oEntry.CurrentEquity, .nIndex = colTrades.Count, .colTradesByID = colTradesByTradeId}
                colTrades.Add(oEntry.nTradeID, oTrade)
                colTradesByTradeId(oEntry.nTradeID) = New CEquityOrder() {New CEquityOrder With {.nTradeID = oEntry.nTradeID, .sSymbol = oEntry.Symbol, .dDate = oEntry.TransDate,
                    .bLong = oEntry.IsLong, .fInvestment = CSng(oEntry.Investment), .fQuantity = CSng(oEntry.Shares), .fCurrentPrice = oEntry.TransPrice, .dMargin = oTrade.dMargin}}
            ElseIf oEntry.Shares = 0 Then
                oTrade.dExitDate = oEntry.TransDate
                oTrade.dDisplayExitDate = oEntry.DisplayDate
                oTrade.dblNetProfit = oEntry.NetProfit
                colTradesByTradeId(oEntry.nTradeID) = colTradesByTradeId(oEntry.nTradeID).Concat({New CEquityOrder With {.nTradeID = oEntry.nTradeID, .sSymbol = oEntry.Symbol,
                    .dDate = oEntry.TransDate, .bLong = oEntry.IsLong, .bExit = True, .fInvestment = CSng(oTrade.dblTotalInvest), .dProfit = oEntry.NetProfit,
                    .fCurrentPrice = oEntry.TransPrice, .dMargin = oTrade.dMargin}}).ToArray()
            End If
        Next
        aoTrades = colTrades.Values.ToArray()

        With oStat
            .sMethodName = If(oMethod Is Nothing, String.Empty, oMethod.Name)
            .dRunDate = Now
            .dblStartingEquity = oParameters.dblStartingBalance
            .dblEndingEquity = oEquity.dCurrentEquity
            .dblEndingCash = oEquity.dCurrentCash
            .dblNetProfit = .dblEndingEquity - .dblStartingEquity
            If .dblStartingEquity <> 0 Then .fROI = CSng(.dblNetProfit / .dblStartingEquity * 100)
            If oMarketState IsNot Nothing AndAlso oMarketState.AllocationMethod IsNot Nothing Then .nPositionUnits = oMarketState.AllocationMethod.PositionUnit
        End With
        If oEquity.afEquity IsNot Nothing AndAlso oEquity.afEquity.Length > 0 Then
            EquityHighLow(oEquity.afEquity, oStat.dblEquityHigh, oStat.dblEquityLow)
            If oEquity.adSimDates IsNot Nothing Then CalculateMaxDrawDown(oEquity.afEquity, oEquity.adSimDates, dStartDate, dEndDate, oStat)
        End If
        CalculateProfitRelated(oParameters, oEquity, dStartDate, dEndDate, colTradesByTradeId, oStat)
        CalculateStDevAndSharpeRatio(oParameters, colTradesByTradeId, oStat)
        CalculateSizes(aoTrades, oEquity, oStat)
        If oEquity.afPercentInvested IsNot Nothing AndAlso oEquity.afPercentInvested.Length > 0 Then oStat.fAvgInvestedPercent = CalculateAvgInvestedPercent(oEquity)
        If oStat.fMaxDrawDownPercent <> 0 Then oStat.fReturnDrawDownRatio = Math.Abs(oStat.fROI / oStat.fMaxDrawDownPercent)
    End Sub

    ''' <summary>
    ''' Whether run 1 is better than run 2 (none: better) by the goal: a run meeting the constraints
    ''' beats one that does not; then the ending equity, the average yearly return over the average
    ''' yearly drawdown, or the total return over the maximum drawdown.
    ''' </summary>
    Private Shared Function BetterResults(ByVal nGoal As enuOptimizationGoal, ByVal oRun1 As CEquityRunDetails, ByVal oStats1 As CEquityStatistics,
                                   ByVal oRun2 As CEquityRunDetails, ByVal oStats2 As CEquityStatistics) As Boolean
        If oRun1 Is Nothing Then Return False
        If oRun2 Is Nothing Then Return True
        If oRun1.bConstraintsMet <> oRun2.bConstraintsMet Then Return oRun1.bConstraintsMet
        Select Case nGoal
            Case enuOptimizationGoal.enuMaxAvgAnnualROI_AvgAnnualMDD
                If oStats1 IsNot Nothing AndAlso oStats2 IsNot Nothing Then Return Ratio(oStats1.fAvgYealryROI, oStats1.fAvgYearlyDrawdownPercent) > Ratio(oStats2.fAvgYealryROI, oStats2.fAvgYearlyDrawdownPercent)
            Case enuOptimizationGoal.enuMaxTotalReturn_MDD
                If oStats1 IsNot Nothing AndAlso oStats2 IsNot Nothing Then Return Ratio(oStats1.fROI, oStats1.fMaxDrawDownPercent) > Ratio(oStats2.fROI, oStats2.fMaxDrawDownPercent)
        End Select
        Return oRun1.dCurrentEquity > oRun2.dCurrentEquity
    End Function

    Private Shared Function Ratio(ByVal fReturn As Single, ByVal fDrawdown As Single) As Double
        Return If(fDrawdown = 0, fReturn, fReturn / Math.Abs(fDrawdown))
    End Function

    ''' <summary>
    ''' The runs' equity logs, a table a method.
    ''' </summary>
    Private Function CombineTrades(ByVal aoEquity() As CEquityRunDetails, ByVal oParameters As CEquityParameters) As DataSet
        Return CreateTempDataSet(aoEquity)
    End Function

#End Region

#Region "Runs"

    ''' <summary>
    ''' The portfolio simulation over the parameters' date range (the run whose caller is in no
    ''' file): the methods' strategies' orders loaded from the results database, the range's trade
    ''' dates, each enabled method run over them (RunEquitySimulation), and the runs' statistics
    ''' (aoStats, a method each).
    ''' </summary>
    Public Function RunSimulation(ByVal colMethods As IList(Of CITSMethod), ByVal oParameters As CEquityParameters, ByVal oDPManager As IOTDPMgr,
                                  ByVal oSignalWatch As IOTSignalWatch, ByRef aoStats() As CEquityStatistics) As CEquityRunDetails()
        Dim listOrders As New List(Of CEquityOrder), dOptimalF As Double, dsEquityData As DataSet = Nothing
        mcolMethods = colMethods
        moDPManager = oDPManager
        SetTestBoundaries(oSignalWatch, oDPManager, Nothing, oParameters)
        mdMinDate = oParameters.dStartDate : mdMinDateLoadOrders = mdMinDate : mdMaxDate = oParameters.dEndDate : mdMaxDateLoadOrders = mdMaxDate
        For Each sStrategy As String In TradedStrategies(colMethods)
            Dim aoOrders() As CEquityOrder = Nothing
            If LoadStrategyOrders(oParameters, sStrategy, String.Empty, oParameters.dStartDate, oParameters.dEndDate, True, aoOrders, mcolEquityOrdersBytradeID, dOptimalF, oParameters.sList) Then listOrders.AddRange(aoOrders)
        Next
        Dim adSimDates() As Date = CreateDates(oParameters.dStartDate, oParameters.dEndDate, oParameters.oDefaultTP)
        ReDim maoEquityResults(colMethods.Count - 1)
        RunEquitySimulation(oDPManager, oSignalWatch, mcolDPs, listOrders.OrderBy(Function(o) o.dDate).ToArray(), oParameters, adSimDates, adSimDates, adSimDates, adSimDates, dOptimalF, Nothing, False, False, maoEquityResults)
        aoStats = colMethods.Select(Function(o) New CEquityStatistics).ToArray()
        CalculateStats(maoEquityResults, oParameters, aoStats, dsEquityData)
        Return maoEquityResults
    End Function

    ''' <summary>
    ''' Runs the market states over the simulated dates. The concurrent run loop is in no file, so the
    ''' states run one at a time; the current and previous state come back as groups.
    ''' </summary>
    Private Sub RunMarketState(ByVal oDPManager As IOTDPMgr, ByVal oSignalWatch As IOTSignalWatch, ByVal colDPs As SortedList(Of String, CNSDPBase), ByVal oMethod As CITSMethod,
                               ByVal oMarketState As CITSMarketState, ByVal oParameters As CEquityParameters, ByVal adSimDates() As Date, ByVal bRightEdge As Boolean,
                               ByVal bNewSignals As Boolean, ByVal bPendingSignals As Boolean, ByRef colEntriesBySymbol As SortedList(Of String, CEntryDetails),
                               ByVal colEntriesByDate As SortedList(Of Date, SortedList(Of String, CEntryDetails)), ByVal colCurrentPositions As Dictionary(Of String, CGenericPositionInfo),
                               ByRef colClosedPositions As SortedList(Of String, CEntryDetails), ByVal aoEquityOrders() As CEquityOrder,
                               ByVal colTradesByTradeId As SortedList(Of Integer, CEquityOrder()), ByVal dOptimalF As Double, ByVal bOptimize As Boolean,
                               ByVal bAnyOptimizations As Boolean, ByVal sParams As String, ByVal oResultsFile As StreamWriter, ByVal oLogFile As StreamWriter,
                               ByVal oOptionsHedgingReportFile As StreamWriter, ByVal oOptionsHedgingTradesFile As StreamWriter,
                               ByRef oCurMarketStates As CMarketStatesGroup, ByRef oPrevMarketStates As CMarketStatesGroup, ByRef oBestEquity As CEquityRunDetails,
                               ByRef oEquityDetails As CEquityRunDetails, ByRef oStats As CEquityStatistics, ByRef sLogInfo As StringBuilder)
        Dim oCur As CITSMarketState = Nothing
        Dim oPrev As CITSMarketState = Nothing

        RunMarketStateSimple(oDPManager, oSignalWatch, colDPs, oMethod, oMarketState, oParameters, adSimDates, bRightEdge, bNewSignals, bPendingSignals, colEntriesBySymbol,
                             colEntriesByDate, colCurrentPositions, colClosedPositions, aoEquityOrders, colTradesByTradeId, dOptimalF, bOptimize, bAnyOptimizations, sParams,
                             oResultsFile, oLogFile, oOptionsHedgingReportFile, oOptionsHedgingTradesFile, oCur, oPrev, oBestEquity, oEquityDetails, oStats, sLogInfo)
        oCurMarketStates = New CMarketStatesGroup
        If oCur IsNot Nothing Then oCurMarketStates.MarketStates.Add(oCur)
        oPrevMarketStates = New CMarketStatesGroup
        If oPrev IsNot Nothing Then oPrevMarketStates.MarketStates.Add(oPrev)
    End Sub

    ''' <summary>
    ''' The exhaustive optimization's run of the market state's current parameter vector: the
    ''' method's run, its statistics and constraints, kept as the best when better.
    ''' </summary>
    Private Function RunMarketStateExhaustive(ByVal oDPManager As IOTDPMgr, ByVal oSignalWatch As IOTSignalWatch, ByVal colDPs As SortedList(Of String, CNSDPBase),
                                              ByVal oMethod As CITSMethod, ByVal oMarketState As CITSMarketState, ByVal oParameters As CEquityParameters,
                                              ByRef nCurIter As Integer, ByVal nTotalIterations As Integer, ByVal adSimDates() As Date, ByVal aoEquityOrders() As CEquityOrder,
                                              ByVal dOptimalF As Double, ByVal bOptimize As Boolean, ByVal bAnyOptimizations As Boolean, ByVal sPars As String,
                                              ByVal oResultsFile As StreamWriter, ByVal oLogFile As StreamWriter, ByVal oOptionsHedgingReportFile As StreamWriter,
                                              ByVal oOptionsHedgingTradesFile As StreamWriter, ByRef oBestEquity As CEquityRunDetails, ByRef oBestStats As CEquityStatistics) As Boolean
        Dim oStats As CEquityStatistics = Nothing
        Dim aoTrades() As CTradeInfo = Nothing
        Dim colTrades As SortedList(Of Integer, CEquityOrder()) = Nothing

        nCurIter += 1
        goProcess.ProcessMajor = TL("Optimizing '%1' (%2 of %3)...", oMarketState.Name, nCurIter, nTotalIterations)
        If goProcess.ProcessIsCanceled Then Return False
        Dim oRun As CEquityRunDetails = RunMethod(oMethod, oMarketState, oDPManager, oSignalWatch, colDPs, oParameters, adSimDates, aoEquityOrders, mcolEquityOrdersBytradeID,
                                                  dOptimalF, bOptimize, bAnyOptimizations, sPars, True, False, oResultsFile, oLogFile, oOptionsHedgingReportFile, oOptionsHedgingTradesFile, oStats)
        CalculateStat(oRun, oMethod, oMarketState, oParameters, oStats, aoTrades, colTrades)
        oRun.bConstraintsMet = oMarketState.AllocationMethod Is Nothing OrElse oMarketState.AllocationMethod.ConstraintsMet(oRun, oStats)
        If oResultsFile IsNot Nothing Then oResultsFile.WriteLine(String.Format("{0},{1},{2:0.00},{3:0.00},{4}", oMarketState.Name, sPars, oRun.dCurrentEquity, oStats.fMaxDrawDownPercent, oRun.bConstraintsMet))
        If BetterResults(oParameters.nOptimizationGoal, oRun, oStats, oBestEquity, oBestStats) Then
            oBestEquity = oRun
            oBestStats = oStats
        End If
        Return True
    End Function

    ''' <summary>
    ''' The exhaustive optimization's delegate: the market state (the list's "MarketState") takes
    ''' the parameter vector.
    ''' </summary>
    Private Function MarketStateOptimizator(ByVal oListArgs As SortedList, ByVal afParams() As Single) As Boolean
        Dim oMarketState As CITSMarketState = CType(oListArgs("MarketState"), CITSMarketState)
        If oMarketState Is Nothing Then Return False
        For nParam As Integer = 0 To Math.Min(afParams.Length, oMarketState.NumParameters) - 1
            oMarketState.ParameterValue(nParam) = afParams(nParam)
        Next
        Return True
    End Function

#End Region

#Region "Automatic ATS"

    ''' <summary>
    ''' Scores each market state with each enabled strategy: a clone of the method kept to its
    ''' Default state runs per state and strategy over adSimDates, its statistics are scored per
    ''' analysis period, and the best combinations are selected over adSimDatesForward (and set on
    ''' the method with bSetMethod).
    ''' </summary>
    Private Sub AutomaticATS_AnalyzeMarketStateStrategyCombinations(ByVal oMethod As CITSMethod, ByVal bRightEdge As Boolean, ByVal oDPManager As IOTDPMgr,
                                                                    ByVal oSignalWatch As IOTSignalWatch, ByVal colDPs As SortedList(Of String, CNSDPBase),
                                                                    ByVal oParameters As CEquityParameters, ByVal dMinStartDate As Date, ByVal adSimDates() As Date,
                                                                    ByVal adSimDatesForward() As Date, ByVal aoEquityOrders() As CEquityOrder, ByVal dOptimalF As Double,
                                                                    ByVal bAnyOptimizations As Boolean, ByVal oResultsFile As StreamWriter, ByVal oLogFile As StreamWriter,
                                                                    ByVal oScalarFile As StreamWriter, ByVal oTradesFile As StreamWriter, ByVal oLogScalarCalc As StreamWriter,
                                                                    ByVal colParam As SortedList(Of String, Single),
                                                                    Optional ByVal colScalarStats As SortedList(Of Date, List(Of CScalarStatInfo)) = Nothing,
                                                                    Optional ByVal bSetMethod As Boolean = True)
        AutomaticATS_AnalyzeCombinations(oMethod, False, oDPManager, oSignalWatch, colDPs, oParameters, dMinStartDate, adSimDates, adSimDatesForward, aoEquityOrders, dOptimalF,
                                         bAnyOptimizations, oResultsFile, oLogFile, oScalarFile, oTradesFile, oLogScalarCalc, colParam, colScalarStats, bSetMethod)
    End Sub

    ''' <summary>
    ''' As the market state/strategy analysis, with each combination scored per symbol as well.
    ''' </summary>
    Private Sub AutomaticATS_AnalyzeMarketStateStrategySymbolCombinations(ByVal oMethod As CITSMethod, ByVal bRightEdge As Boolean, ByVal oDPManager As IOTDPMgr,
                                                                          ByVal oSignalWatch As IOTSignalWatch, ByVal colDPs As SortedList(Of String, CNSDPBase),
                                                                          ByVal oParameters As CEquityParameters, ByVal dMinStartDate As Date, ByVal adSimDates() As Date,
                                                                          ByVal adSimDatesForward() As Date, ByVal aoEquityOrders() As CEquityOrder, ByVal dOptimalF As Double,
                                                                          ByVal bAnyOptimizations As Boolean, ByVal oResultsFile As StreamWriter, ByVal oLogFile As StreamWriter,
                                                                          ByVal oScalarFile As StreamWriter, ByVal oTradesFile As StreamWriter, ByVal oLogScalarCalc As StreamWriter,
                                                                          ByVal colParam As SortedList(Of String, Single))
        AutomaticATS_AnalyzeCombinations(oMethod, True, oDPManager, oSignalWatch, colDPs, oParameters, dMinStartDate, adSimDates, adSimDatesForward, aoEquityOrders, dOptimalF,
                                         bAnyOptimizations, oResultsFile, oLogFile, oScalarFile, oTradesFile, oLogScalarCalc, colParam, Nothing, True)
    End Sub

    ''' <summary>
    ''' The combinations of market state, strategy and symbol that both analyses keep: scored as the
    ''' market state/strategy/symbol analysis.
    ''' </summary>
    Private Sub AutomaticATS_AnalyzeIntersectMarketStateStrategySymbolCombinations(ByVal oMethod As CITSMethod, ByVal bRightEdge As Boolean, ByVal oDPManager As IOTDPMgr,
                                                                                   ByVal oSignalWatch As IOTSignalWatch, ByVal colDPs As SortedList(Of String, CNSDPBase),
                                                                                   ByVal oParameters As CEquityParameters, ByVal dMinStartDate As Date, ByVal adSimDates() As Date,
                                                                                   ByVal adSimDatesForward() As Date, ByVal aoEquityOrders() As CEquityOrder, ByVal dOptimalF As Double,
                                                                                   ByVal bAnyOptimizations As Boolean, ByVal oResultsFile As StreamWriter, ByVal oLogFile As StreamWriter,
                                                                                   ByVal oScalarFile As StreamWriter, ByVal oTradesFile As StreamWriter, ByVal oLogScalarCalc As StreamWriter,
                                                                                   ByVal colParam As SortedList(Of String, Single))
        AutomaticATS_AnalyzeCombinations(oMethod, True, oDPManager, oSignalWatch, colDPs, oParameters, dMinStartDate, adSimDates, adSimDatesForward, aoEquityOrders, dOptimalF,
                                         bAnyOptimizations, oResultsFile, oLogFile, oScalarFile, oTradesFile, oLogScalarCalc, colParam, Nothing, True)
    End Sub

    Private Sub AutomaticATS_AnalyzeCombinations(ByVal oMethod As CITSMethod, ByVal bBySymbol As Boolean, ByVal oDPManager As IOTDPMgr, ByVal oSignalWatch As IOTSignalWatch,
                                                 ByVal colDPs As SortedList(Of String, CNSDPBase), ByVal oParameters As CEquityParameters, ByVal dMinStartDate As Date,
                                                 ByVal adSimDates() As Date, ByVal adSimDatesForward() As Date, ByVal aoEquityOrders() As CEquityOrder, ByVal dOptimalF As Double,
                                                 ByVal bAnyOptimizations As Boolean, ByVal oResultsFile As StreamWriter, ByVal oLogFile As StreamWriter, ByVal oScalarFile As StreamWriter,
                                                 ByVal oTradesFile As StreamWriter, ByVal oLogScalarCalc As StreamWriter, ByVal colParam As SortedList(Of String, Single),
                                                 ByVal colScalarStats As SortedList(Of Date, List(Of CScalarStatInfo)), ByVal bSetMethod As Boolean)
        Dim oClone As CITSMethod = AutomaticATS_CloneMethod(oMethod)
        Dim oPeriodTP As INSTradePeriodPC = goTradePeriodMgr.DefaultTP(oMethod.AutoAnalysisPeriod, 1)
        Dim sError As String = Nothing

        If colScalarStats Is Nothing Then colScalarStats = New SortedList(Of Date, List(Of CScalarStatInfo))
        Try
            oClone.AutomaticATS = False
            oClone.UseConcurrentMarketStates = False
            AutomaticATS_KeepDefaultMarketStateOnly(oClone)
            For Each sMarketState As String In AutomaticATS_LoadMarketStates()
                AutomaticATS_SetMarketState(oClone, sMarketState)
                oClone.IsProfileCustom = True
                oClone.SetLastModified(Now())
                If Not oClone.Compile(True, sError) Then Continue For
                For Each sStrategy As String In modUtilityMain.goProfile.GetEnabledStrategies()
                    If goProcess.ProcessIsCanceled Then Exit Sub
                    goProcess.ProcessMajor = TL("Running '%1-%2' for strategy %3...", oMethod.Name, sMarketState, sStrategy)
                    AutomaticATS_SetStrategy(oClone, sStrategy)
                    Dim oStat As New CEquityStatistics
                    Dim aoTrades() As CTradeInfo = Nothing
                    Dim colTrades As SortedList(Of Integer, CEquityOrder()) = Nothing
                    Dim oMarketState As CITSMarketState = oClone.MarketStates(0)
                    Dim oRun As CEquityRunDetails = RunMethod(oClone, oMarketState, oDPManager, oSignalWatch, colDPs, oParameters, adSimDates, aoEquityOrders,
                                                              mcolEquityOrdersBytradeID, dOptimalF, False, bAnyOptimizations, "", True, False, oResultsFile, oLogFile, Nothing, Nothing, oStat)
                    CalculateStat(oRun, oClone, oMarketState, oParameters, oStat, aoTrades, colTrades)
                    If bBySymbol Then
                        For Each sSymbol As String In aoTrades.Select(Function(t) t.sSymbol).Distinct(StringComparer.OrdinalIgnoreCase)
                            Dim aoSymbolTrades() As CTradeInfo = aoTrades.Where(Function(t) String.Compare(t.sSymbol, sSymbol, True) = 0).ToArray()
                            AutomaticATS_CalculateIncrementalStats(oParameters, adSimDates(0), dMinStartDate, oClone, oMarketState, sStrategy, sSymbol, colScalarStats, oRun, aoSymbolTrades, colTrades, colParam, oLogScalarCalc)
                            AutomaticATS_LogTradesMarketStateStrategySymbol(oMarketState, sStrategy, sSymbol, oPeriodTP, aoSymbolTrades, oTradesFile)
                        Next
                    Else
                        AutomaticATS_CalculateIncrementalStats(oParameters, adSimDates(0), dMinStartDate, oClone, oMarketState, sStrategy, String.Empty, colScalarStats, oRun, aoTrades, colTrades, colParam, oLogScalarCalc)
                        AutomaticATS_LogTrades(oMarketState, sStrategy, oPeriodTP, aoTrades, oTradesFile)
                    End If
                Next sStrategy
            Next sMarketState
            If bBySymbol Then
                AutomaticATS_SelectFinalCombinations_MarketStateStrategySymbol(oMethod, oClone, colScalarStats, oDPManager, oSignalWatch, colDPs, oParameters, oResultsFile, oLogFile, oScalarFile, oLogScalarCalc, colParam, bSetMethod)
            Else
                AutomaticATS_SelectFinalCombinations_MarketStateStrategy(oMethod, oClone, colScalarStats, oDPManager, oSignalWatch, colDPs, oParameters, adSimDatesForward, aoEquityOrders, dOptimalF, bAnyOptimizations, oResultsFile, oLogFile, oScalarFile, oLogScalarCalc, colParam, bSetMethod)
            End If
        Finally
            oClone.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' The strategy/symbol analysis' summary report (the file AutomaticATS_LoadSummaryReportData
    ''' reads): the method and scoring, then each period's combinations with their score and whether
    ''' they were used.
    ''' </summary>
    Private Sub AutomaticATS_GenerateFinalReport_StrategySymbol(ByVal oMethod As CITSMethod, ByVal colScalarStats As SortedList(Of Date, List(Of CScalarStatInfo)))
        Dim sFileName As String = AutomaticATS_GetSummaryReportFileName(oMethod.Name, oMethod.ScalarMethod, CITSMethod.enuAutoOptimizeFor.enuSymbolStrategy)

        Directory.CreateDirectory(Path.GetDirectoryName(sFileName))
        Using oWriter As New StreamWriter(sFileName, False)
            oWriter.WriteLine("Method,Scoring,Created")
            oWriter.WriteLine(oMethod.Name & "," & CITSMethod.ScalarMethodName(oMethod.ScalarMethod) & "," & Now.ToString("yyyy-MM-dd HH:mm"))
            oWriter.WriteLine()
            oWriter.WriteLine("Start Date,End Date,Strategy,Symbol,Score,Used")
            For Each listStats As List(Of CScalarStatInfo) In colScalarStats.Values
                For Each oStat As CScalarStatInfo In listStats
                    oWriter.WriteLine(String.Join(",", oStat.StartDate.ToString("yyyy-MM-dd"), oStat.EndDate.ToString("yyyy-MM-dd"), oStat.Strategy, oStat.Symbol,
                                                  NumericToUS(oStat.StatValue), If(oStat.Selected, "1", "0")))
                Next
            Next
        End Using
    End Sub

#End Region

End Class
