' Turns stop and signal results into trade exits and order records for a strategy block.
' ApplyPureStops asks each stop in a sorted collection for its exit and keeps the earliest one.
' CalculateExit then clamps the chosen loss and profit levels to the exit bar's open and stores
' them in a tPSTD record. TradeCalculate takes such a record, lets generated exits, reversing
' signals and all-trades signals pull the exit earlier, rewrites the signal array across the
' trade, and moves the entry index to the exit for the next trade. CreateOrders builds per-leg
' trade plans, commissions and profit percentages for each order, with four legs for pair traders
' and two otherwise, and GetStops prepares the stops and runs ApplyStops from a given record.
Option Strict On
Option Explicit On
Imports NSVotingEngine
Imports CallaRo
Imports PelviLix
Imports EvmeRen
Imports PelviLix.modInfoPanel
Imports PelviLix.modEnums
Imports PelviLix.modCurveFit
Imports PelviLix.modSignals
Imports PelviLix.modProfit

Namespace Global.NSVotingEngine
Partial Public Class CBlockStops
    Inherits CStrategyBlockBase
    Implements IDisposable, System.Runtime.Serialization.ISerializable

#Region " Private Variables "

#Region " Stop Variables "
#End Region

#End Region

    ''' <summary>
    ''' Fills the trade plan legs and profit figures of the first nNumOrders entries of aoOrders in
    ''' place, replacing each order's aoOrderTradePlan array. Pair-trader data gets four legs, entry
    ''' and exit for each of the two symbols, and other data gets two. Commissions are computed per
    ''' leg and then summed into the profit calculation, so every leg's fCommissions must be set
    ''' before the profit lines of its branch run.
    ''' </summary>
    Private Function CreateOrders(ByVal oDP As CNSDPBase, ByVal tCommissions As TypeTradeCommissions, ByVal anTBO() As Integer, ByVal nNumBarsPerYear As Integer, ByVal anSig() As Integer, ByVal nNumOrders As Integer, ByRef aoOrders() As COrderStrategy) As Boolean
        Dim oODSimulation As COrderData = New COrderData
        Dim oOrder As COrderStrategy
        Dim oTradePlans As CBlockTradePlans = New CBlockTradePlans
        Dim afEntryPrice() As Single, afExitPrice() As Single
        Dim nCount As Integer
        Dim dCommissions As Double
        Dim nNumRecs As Integer
        Dim nOrder As Integer
        Dim tProfit As modProfit.TypeProfit = New modProfit.TypeProfit
        Dim tProfit2 As modProfit.TypeProfit = New modProfit.TypeProfit

        ReDim afEntryPrice(nNumOrders - 1)
        ReDim afExitPrice(nNumOrders - 1)

        ' Create Trade Plans
        oTradePlans = New CBlockTradePlans              ' Used by the predictor code to use the trade plan.
        Dim dEntryValue1 As Double
        Dim dEntryValue2 As Double
        For nOrder = 0 To nNumOrders - 1
            oOrder = aoOrders(nOrder)

            ' Indexes 0 and 1 are the two entry legs in the pair layout but entry and exit in the
            ' single layout, so anything reading aoOrderTradePlan must check IsPairTrader to
            ' interpret them.
            If oDP.IsPairTrader Then
                ReDim oOrder.aoOrderTradePlan(3)
            Else
                ReDim oOrder.aoOrderTradePlan(1)
            End If
            oOrder.aoOrderTradePlan(0) = New COrderTradePlan
            oOrder.aoOrderTradePlan(1) = New COrderTradePlan
            If oDP.IsPairTrader Then
                oOrder.aoOrderTradePlan(2) = New COrderTradePlan
                oOrder.aoOrderTradePlan(3) = New COrderTradePlan

                'SetCalculatedFields requires dates on critical FX. Otherwise it will fail.
                oDP.PairDP1.ProfitData.Calculate(oOrder.nEntryRec, oOrder.fEntryPairPrice1, oOrder.nEntryRec, oOrder.fEntryPairPrice1)
                ' The margin and exchange rate read back from ProfitData and copied into the legs
                ' below come from this entry-bar calculation, so these calls must stay ahead of
                ' the With blocks.
                oDP.PairDP1.ProfitData.SetCalculatedFields(oDP.PairDP1.ProfitData.Margin, oDP.PairDP1.ProfitData.ExchangeRate)
                oDP.PairDP2.ProfitData.Calculate(oOrder.nEntryRec, oOrder.fEntryPairPrice2, oOrder.nEntryRec, oOrder.fEntryPairPrice2)
                oDP.PairDP2.ProfitData.SetCalculatedFields(oDP.PairDP2.ProfitData.Margin, oDP.PairDP2.ProfitData.ExchangeRate)

                With oOrder.aoOrderTradePlan(0)       ' Long Symbol
                    ' Entry
                    .sSymbol = oDP.PairDP1.Symbol
                    .sCountry = oDP.PairDP1.Country
                    .sExchange = oDP.PairDP1.Exchange
                    .nSymbolType = oDP.PairDP1.SymbolType
                    ' The first symbol's leg carries the order's direction at unit size: +1 for a
                    ' long order, -1 for a short.
                    .fQuantity = CSng(IIf(oOrder.bLong, 1, -1))
                    .nTBO = oDP.TBO(oOrder.nEntryRec)
                    .dDate = oOrder.dEntryDate
                    .fPrice = oOrder.fEntryPairPrice1
                    .dMargin = oDP.PairDP1.ProfitData.Margin
                    .dPriceFactor = oDP.PairDP1.ProfitData.PriceFactor
                    .fExchangeRate = CSng(oDP.PairDP1.ProfitData.ExchangeRate)
                    .nStep = 0
                    .nLegID = 0
                    .sCondition = SigOrderTypeName(oOrder.nEntryExecution)
                    ' The final True marks this as an entry leg for the commission calculation;
                    ' the exit legs pass False.
                    .fCommissions = CalcTradePlanCommissions(tCommissions, oDP.PairDP1.ProfitData, .fPrice, .fQuantity, True)
                End With
                With oOrder.aoOrderTradePlan(1)       ' Short Symbol
                    ' Entry
                    .sSymbol = oDP.PairDP2.Symbol
                    .sCountry = oDP.PairDP2.Country
                    .sExchange = oDP.PairDP2.Exchange
                    .nSymbolType = oDP.PairDP2.SymbolType
                    ' The second symbol trades against the first, scaled by the absolute pair
                    ' weight at the signal entry bar and rounded to two decimals. For example, a
                    ' long order with weight -1.234 gives -1 * 1.234 = -1.234, which is stored as
                    ' -1.23.
                    .fQuantity = CSng(IIf(oOrder.bLong = False, 1, -1)) * Math.Abs(oDP.PairWeight2(oOrder.nSigEntryRec))
                    .fQuantity = CSng(Math.Round(.fQuantity, 2))
                    .nTBO = oDP.TBO(oOrder.nEntryRec)
                    .dDate = oOrder.dEntryDate
                    .fPrice = oOrder.fEntryPairPrice2
                    .dMargin = oDP.PairDP2.ProfitData.Margin
                    .dPriceFactor = oDP.PairDP2.ProfitData.PriceFactor
                    .fExchangeRate = CSng(oDP.PairDP2.ProfitData.ExchangeRate)
                    .nStep = 0
                    .nLegID = 1
                    .sCondition = SigOrderTypeName(oOrder.nEntryExecution)
                    .fCommissions = CalcTradePlanCommissions(tCommissions, oDP.PairDP2.ProfitData, .fPrice, .fQuantity, True)
                End With
                With oOrder.aoOrderTradePlan(2)       ' Long Symbol
                    ' Exit
                    .sSymbol = oDP.PairDP1.Symbol
                    .sCountry = oDP.PairDP1.Country
                    .sExchange = oDP.PairDP1.Exchange
                    .nSymbolType = oDP.PairDP1.SymbolType
                    .fQuantity = -1.0F * oOrder.aoOrderTradePlan(0).fQuantity          ' Opposite of entry!
                    .nTBO = oDP.TBO(oOrder.nExitRec)
                    .dDate = oOrder.dExitDate
                    .fPrice = oOrder.fExitPairPrice1
                    .dMargin = oDP.PairDP1.ProfitData.Margin
                    .dPriceFactor = oDP.PairDP1.ProfitData.PriceFactor
                    .fExchangeRate = CSng(oDP.PairDP1.ProfitData.ExchangeRate)
                    .nStep = 1
                    .nLegID = 0
                    ' When the exit execution code has every bit of either mask set, the leg is
                    ' labelled as still in trade. Otherwise the label comes from the signal at the
                    ' order's signal exit bar, so anSig must cover nSigExitRec.
                    If (((oOrder.nExitExecution And 251658240) = 251658240) Or ((oOrder.nExitExecution And 496) = 496)) Then
                        .sCondition = "In Trade"
                    Else
                        .sCondition = SigExitName(anSig(oOrder.nSigExitRec))
                    End If
                    .fCommissions = CalcTradePlanCommissions(tCommissions, oDP.PairDP1.ProfitData, .fPrice, .fQuantity, False)
                End With
                With oOrder.aoOrderTradePlan(3)       ' Short Symbol
                    ' Exit
                    .sSymbol = oDP.PairDP2.Symbol
                    .sCountry = oDP.PairDP2.Country
                    .sExchange = oDP.PairDP2.Exchange
                    .nSymbolType = oDP.PairDP2.SymbolType
                    .fQuantity = -1.0F * oOrder.aoOrderTradePlan(1).fQuantity
                    .nTBO = oDP.TBO(oOrder.nExitRec)
                    .dDate = oOrder.dExitDate
                    .fPrice = oOrder.fExitPairPrice2
                    .dMargin = oDP.PairDP2.ProfitData.Margin
                    .dPriceFactor = oDP.PairDP2.ProfitData.PriceFactor
                    .fExchangeRate = CSng(oDP.PairDP2.ProfitData.ExchangeRate)
                    .nStep = 1
                    .nLegID = 1
                    If (((oOrder.nExitExecution And 251658240) = 251658240) Or ((oOrder.nExitExecution And 496) = 496)) Then
                        .sCondition = "In Trade"
                    Else
                        .sCondition = SigExitName(anSig(oOrder.nSigExitRec))
                    End If
                    .fCommissions = CalcTradePlanCommissions(tCommissions, oDP.PairDP2.ProfitData, .fPrice, .fQuantity, False)
                End With
                ' Each symbol's profit is computed separately with its own ProfitData and the
                ' commissions of its own entry and exit legs. The second symbol is always given
                ' the direction opposite to the order.
                tProfit.Calculate(anTBO, nNumBarsPerYear, oDP.PairDP1.ProfitData, oOrder.aoOrderTradePlan(0).fCommissions + oOrder.aoOrderTradePlan(2).fCommissions, CType(IIf(oOrder.bLong, enuSigSign.Long, enuSigSign.Short), enuSigSign), oOrder.nEntryRec, oOrder.aoOrderTradePlan(0).fPrice, oOrder.nExitRec, oOrder.aoOrderTradePlan(2).fPrice)
                tProfit2.Calculate(anTBO, nNumBarsPerYear, oDP.PairDP2.ProfitData, oOrder.aoOrderTradePlan(1).fCommissions + oOrder.aoOrderTradePlan(3).fCommissions, CType(IIf(oOrder.bLong, enuSigSign.Short, enuSigSign.Long), enuSigSign), oOrder.nEntryRec, oOrder.aoOrderTradePlan(1).fPrice, oOrder.nExitRec, oOrder.aoOrderTradePlan(3).fPrice)
                ' Entry capital per leg works as follows. FX symbols use price times PriceFactor
                ' even when margin is on, because the FX test comes first. Other symbols use the
                ' margin when UseMargin is set, and the raw price otherwise.
                If oDP.PairDP1.ProfitData.SymbolType = enuSymbolType.FX Then
                    dEntryValue1 = oOrder.aoOrderTradePlan(0).fPrice * oDP.PairDP1.ProfitData.PriceFactor
                ElseIf oDP.PairDP1.ProfitData.UseMargin = True Then
                    dEntryValue1 = oDP.PairDP1.ProfitData.Margin
                Else
                    dEntryValue1 = oOrder.aoOrderTradePlan(0).fPrice
                End If
                If oDP.PairDP2.ProfitData.SymbolType = enuSymbolType.FX Then
                    dEntryValue2 = oOrder.aoOrderTradePlan(1).fPrice * oDP.PairDP2.ProfitData.PriceFactor
                ElseIf oDP.PairDP2.ProfitData.UseMargin = True Then
                    dEntryValue2 = oDP.PairDP2.ProfitData.Margin
                Else
                    dEntryValue2 = oOrder.aoOrderTradePlan(1).fPrice
                End If
                ' Pair percentages are the combined profit over the combined entry capital. For
                ' example, gross profits of 30 and -10 on entry values of 1000 and 1000 give 20 /
                ' 2000 * 100 = 1.00%.
                oOrder.fProfitPctGross = CSng(Math.Round(((tProfit.fGross + tProfit2.fGross) / (dEntryValue1 + dEntryValue2)) * 100, 2))
                oOrder.fProfitPctNet = CSng(Math.Round(((tProfit.fNet + tProfit2.fNet) / (dEntryValue1 + dEntryValue2)) * 100, 2))
                ' APR scales the net percentage by the bar distance taken from anTBO rather than
                ' the record distance. For example, 1.00% over 10 bars with 252 bars per year
                ' gives 1.00 / 10 * 252 = 25.2.
                nNumRecs = anTBO(oOrder.nExitRec) - anTBO(oOrder.nEntryRec)
                oOrder.fAPR = CSng(oOrder.fProfitPctNet / nNumRecs * nNumBarsPerYear)
                nCount += 1
            Else
                With oOrder.aoOrderTradePlan(0)       ' Long Symbol
                    ' Entry
                    .sSymbol = oDP.Symbol
                    .sCountry = oDP.Country
                    .sExchange = oDP.Exchange
                    .nSymbolType = oDP.SymbolType
                    .fQuantity = CSng(IIf(oOrder.bLong, 1, -1))
                    .nTBO = oDP.TBO(oOrder.nEntryRec)
                    .dDate = oOrder.dEntryDate
                    .fPrice = oOrder.fEntryValue
                    ' SetCalculatedFields is fed the order's own margin and entry exchange rate
                    ' before Margin is read two lines down. The exit leg reuses that same Margin,
                    ' so this call must come before both reads.
                    oDP.ProfitData.SetCalculatedFields(oOrder.fMargin, oOrder.fEntryExchangeRate)
                    .fExchangeRate = oOrder.fEntryExchangeRate
                    .dMargin = oDP.ProfitData.Margin
                    .nStep = 0
                    .sCondition = SigOrderTypeName(oOrder.nEntryExecution)
                    .fCommissions = CalcTradePlanCommissions(tCommissions, oDP.ProfitData, oOrder.fEntryValue, .fQuantity, True)
                End With
                With oOrder.aoOrderTradePlan(1)       ' Exit
                    .sSymbol = oDP.Symbol
                    .sCountry = oDP.Country
                    .sExchange = oDP.Exchange
                    .nSymbolType = oDP.SymbolType
                    .fQuantity = -1.0F * oOrder.aoOrderTradePlan(0).fQuantity          ' Opposite of entry!
                    .nTBO = oDP.TBO(oOrder.nExitRec)
                    .dDate = oOrder.dExitDate
                    .fPrice = oOrder.fExitValue
                    .fExchangeRate = oOrder.fExitExchangeRate
                    .nSymbolType = oDP.SymbolType
                    .dMargin = oDP.ProfitData.Margin
                    .nStep = 1
                    ' The exit leg is labelled by the same in-trade mask test as the pair exit
                    ' legs.
                    If (((oOrder.nExitExecution And 251658240) = 251658240) Or ((oOrder.nExitExecution And 496) = 496)) Then
                        .sCondition = "In Trade"
                    Else
                        .sCondition = SigExitName(anSig(oOrder.nSigExitRec))
                    End If
                    .fCommissions = CalcTradePlanCommissions(tCommissions, oDP.ProfitData, oOrder.fExitValue, .fQuantity, False)
                End With
                dCommissions = oOrder.aoOrderTradePlan(0).fCommissions + oOrder.aoOrderTradePlan(1).fCommissions
                ' NOTE we need to use Day not rec for tBO for the profit.
                tProfit.Calculate(anTBO, nNumBarsPerYear, oDP.ProfitData, dCommissions, CType(IIf(oOrder.bLong, enuSigSign.Long, enuSigSign.Short), enuSigSign), oOrder.nEntryRec, oOrder.fEntryValue, oOrder.nExitRec, oOrder.fExitValue)
                ' Unlike the pair branch, the single-symbol percentages and APR come straight from
                ' TypeProfit, which receives anTBO and nNumBarsPerYear for the annualisation.
                oOrder.fProfitPctGross = tProfit.fPctGross
                oOrder.fProfitPctNet = tProfit.fPctNet
                oOrder.fAPR = tProfit.fAPRNet
            End If
        Next nOrder
    End Function

    ''' <summary>
    ''' Finalises one trade from the stop result in tExits. It copies the exit bar, levels and
    ''' per-stop arrays into the ByRef outputs, lets signal-based exits move the exit earlier, and
    ''' rewrites anSig for the bars of the trade. It then moves nEntryRec onto the exit bar so the
    ''' caller's next trade search starts there. anSig is modified in place and is indexed
    ''' unconditionally, so it must be supplied.
    ''' </summary>
    Private Sub TradeCalculate(ByVal bLong As Boolean, ByVal bUseRepeatingSignals As Boolean, ByVal bAllTrades As Boolean, ByVal nExitExecution As enumExitExecution, ByVal oDP As CNSDPBase, ByVal nEnd As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef tExits As tPSTD, Optional ByRef fLossLevel As Single = 0, Optional ByRef sLossStop As String = Nothing, Optional ByRef fProfitLevel As Single = 0, Optional ByRef sProfitStop As String = Nothing, Optional ByRef anSig() As Integer = Nothing, Optional ByVal anExitSig() As Integer = Nothing, Optional ByRef nState As enuSignalState = enuSignalState.None, Optional ByRef asStops() As String = Nothing, Optional ByRef afStopLevels() As Single = Nothing, Optional ByRef abStopActive() As Boolean = Nothing)
        Dim nCount As Integer
        Dim nSigExit As Integer
        nSigExit = tExits.sigExit
        nExitRec = tExits.nBarExit
        fLossLevel = tExits.fLossLevel
        sLossStop = tExits.sLossStop
        fProfitLevel = tExits.fProfitLevel
        sProfitStop = tExits.sProfitStop
        asStops = tExits.asStops
        afStopLevels = tExits.afStopLevels
        abStopActive = tExits.abStopActive

        ' Apply generated Exits
        Dim fPrcEntry As Single
        ' The three signal checks run in this order. Each receives nExitRec ByRef and scans only
        ' up to it, so a later check can only keep or shorten the exit chosen before it, and the
        ' last check that fires sets the exit code and labels. The reversing and all-trades checks
        ' return fPrcEntry as 0, so both levels become 0 when they fire.
        If Not anExitSig Is Nothing Then
            If GeneratedStop(bLong, oDP, anExitSig, nEntryRec, nExitRec, nSigExit, fPrcEntry) Then
                fLossLevel = fPrcEntry
                fProfitLevel = fPrcEntry
                sLossStop = "Generated Exit"
                sProfitStop = "Generated Exit"
            End If
        End If

        'apply Reversing Signal Stop
        If (mbReversingSignals = True) Then
            If ReversingSignalStop(bLong, oDP, anSig, nEntryRec, nExitRec, nSigExit, fPrcEntry) Then
                fLossLevel = fPrcEntry
                fProfitLevel = fPrcEntry
                sLossStop = "Reversing Signals"
                sProfitStop = "Reversing Signals"
            End If
        End If

        If bAllTrades Then
            If AllTradesStop(bLong, oDP, anSig, nEntryRec, nExitRec, nSigExit, fPrcEntry) Then
                fLossLevel = fPrcEntry
                fProfitLevel = fPrcEntry
                sLossStop = "All Trades"
                sProfitStop = "All Trades"
            End If
        End If

        ' Repoint signals
        For nCount = nEntryRec + 1 To nExitRec - 1

            If bLong Then
                If bUseRepeatingSignals And anSig(nCount) = 1 Then
                    anSig(nCount) = 512
                ElseIf bAllTrades And anSig(nCount) = 1 Then
                    anSig(nCount) = 1
                Else
                    anSig(nCount) = 0
                End If
            Else
                If bUseRepeatingSignals And anSig(nCount) = 2 Then
                    anSig(nCount) = 1024
                ElseIf bAllTrades And anSig(nCount) = 2 Then
                    anSig(nCount) = 2
                Else
                    anSig(nCount) = 0
                End If
            End If
        Next

        '- When exiting on signal, exit on close of the original signal.
        '  For stop exit's this close (now open, need to change enumeration name) will 
        '  set the new levels for the next loop.
        If nSigExit = 16 Then
            If nExitExecution <> enumExitExecution.enuStopMarket And nExitExecution <> enumExitExecution.enuMarketOnOpen Then
                If bLong And anSig(nExitRec) = 2 And (mtEntryExecution.mnEnterTrades = enumEnterTrades.enuBoth Or mtEntryExecution.mnEnterTrades = enumEnterTrades.enuShorts) Then
                    anSig(nExitRec) = anSig(nExitRec) Or 16 Or 2
                    nState = enuSignalState.InShort
                ElseIf Not bLong And anSig(nExitRec) = 1 And (mtEntryExecution.mnEnterTrades = enumEnterTrades.enuBoth Or mtEntryExecution.mnEnterTrades = enumEnterTrades.enuLongs) Then
                    anSig(nExitRec) = anSig(nExitRec) Or 16 Or 1
                    nState = enuSignalState.InLong
                Else
                    anSig(nExitRec) = anSig(nExitRec) Or 16
                    nState = enuSignalState.None
                End If
            Else
                anSig(nExitRec) = anSig(nExitRec) Or 16
                nState = enuSignalState.None
            End If
        ElseIf nSigExit = 320 Then
            If nExitExecution <> enumExitExecution.enuStopMarket And nExitExecution <> enumExitExecution.enuMarketOnOpen Then
                If bLong And anSig(nExitRec) = 1 And (mtEntryExecution.mnEnterTrades = enumEnterTrades.enuBoth Or mtEntryExecution.mnEnterTrades = enumEnterTrades.enuLongs) Then
                    anSig(nExitRec) = anSig(nExitRec) Or 320 Or 1
                    nState = enuSignalState.InLong
                ElseIf Not bLong And anSig(nExitRec) = 2 And (mtEntryExecution.mnEnterTrades = enumEnterTrades.enuBoth Or mtEntryExecution.mnEnterTrades = enumEnterTrades.enuShorts) Then
                    anSig(nExitRec) = anSig(nExitRec) Or 320 Or 2
                    nState = enuSignalState.InShort
                Else
                    anSig(nExitRec) = anSig(nExitRec) Or 320
                    nState = enuSignalState.None
                End If
            Else
                anSig(nExitRec) = anSig(nExitRec) Or 320
                nState = enuSignalState.None
            End If
        ElseIf nSigExit = 496 Then
            Dim nEntrySig As Integer = 0
            If (anSig(nExitRec) And 983040) = 0 Then
                nEntrySig = 251658240
            End If
            If bLong Then
                ' A long exit bar equal to exactly 1 also receives 512 here, the same value given
                ' to repeated long signals inside the trade.
                If anSig(nExitRec) = 1 Then
                    anSig(nExitRec) = anSig(nExitRec) Or 512 Or 496 Or nEntrySig
                Else
                    If (anSig(nExitRec) And 983040) = 0 Then
                        anSig(nExitRec) = anSig(nExitRec) Or 496 Or nEntrySig
                    Else
                        anSig(nExitRec) = anSig(nExitRec) Or 496
                    End If
                End If
                anSig(nExitRec) = anSig(nExitRec) And (Not 2)
            Else
                If anSig(nExitRec) = 2 Then
                    anSig(nExitRec) = anSig(nExitRec) Or 1024 Or 496 Or nEntrySig
                Else
                    anSig(nExitRec) = anSig(nExitRec) Or 496 Or nEntrySig
                End If
                anSig(nExitRec) = anSig(nExitRec) And (Not 1)
            End If
        Else
            ' Any other exit code, including 448 from GeneratedStop, is ORed onto the exit bar,
            ' and the position is reported flat.
            anSig(nExitRec) = (anSig(nExitRec) Or nSigExit)
            nState = enuSignalState.None
        End If
        ' The exit bar becomes the start of the next entry search, so a reversal or re-entry
        ' recorded above begins on this same bar.
        nEntryRec = nExitRec
    End Sub

    ''' <summary>
    ''' Finds the first bar, from the entry bar itself through nExitBar, whose low three bits equal
    ''' the opposite direction: 2 for a long trade, 1 for a short. On a hit the exit bar moves there
    ''' with code 16 and price 0. For example, a long trade entered at bar 10 with exit 20 and
    ''' anSig(13) = 2 gets its exit moved to 13. anSig is only read here.
    ''' </summary>
    Private Function ReversingSignalStop(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByRef anSig() As Integer, ByVal nEntryRec As Integer, ByRef nExitBar As Integer, ByRef nSigExit As Integer, ByRef fPrcExit As Single) As Boolean
        Dim nCount As Integer
        Dim nSignal As Integer
        Dim nCompSignal As Integer

        If bLong Then
            nCompSignal = 2
        Else
            nCompSignal = 1
        End If

        For nCount = nEntryRec To nExitBar
            nSignal = (anSig(nCount) And 7)
            If nSignal = nCompSignal Then
                ' Signal found! Lets find where we can enter.
                nSigExit = 16
                nExitBar = nCount
                fPrcExit = 0.0F
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Performs the same scan as ReversingSignalStop, but it starts one bar after entry and looks
    ''' for the trade's own direction. On a hit it returns exit code 320, so a fresh same-side
    ''' signal closes the trade at that bar.
    ''' </summary>
    Private Function AllTradesStop(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByRef anSig() As Integer, ByVal nEntryRec As Integer, ByRef nExitBar As Integer, ByRef nSigExit As Integer, ByRef fPrcExit As Single) As Boolean
        Dim nCount As Integer
        Dim nSignal As Integer
        Dim nCompSignal As Integer

        If bLong Then
            nCompSignal = 1
        Else
            nCompSignal = 2
        End If

        For nCount = nEntryRec + 1 To nExitBar
            nSignal = (anSig(nCount) And 7)
            If nSignal = nCompSignal Then
                ' Signal found! Lets find where we can enter.
                nSigExit = 320
                nExitBar = nCount
                fPrcExit = 0.0F
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Searches for an exit signal given the original entrybar and details of the exit bar.
    ''' </summary>
    ''' <returns>True if this exit bar and close has been changed during the search.  If true, we need to recalculate the stops.</returns>
    ''' <remarks>A generated exit's close will always be the close of the bar it occured on.</remarks>
    Private Function GeneratedStop(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByRef anSig() As Integer, ByVal nEntryRec As Integer, ByRef nExitBar As Integer, ByRef nSigExit As Integer, ByRef fPrcExit As Single) As Boolean
        Dim nCount As Integer
        Dim nSignal As Integer
        Dim nCompSignal As Integer

        ' Here anSig is the separate exit-signal array passed by TradeCalculate. A bar matches
        ' when it shares any bit with the mask (1026 for longs, 513 for shorts), not only when it
        ' equals the mask, and the scan starts one bar after entry.
        If bLong Then
            ' Specific Exit
            nCompSignal = 1026
        Else
            ' Specific Exit
            nCompSignal = 513
        End If

        For nCount = nEntryRec + 1 To nExitBar
            nSignal = (anSig(nCount) And nCompSignal)
            If nSignal <> 0 Then
                ' Signal found! Lets find where we can enter.
                nSigExit = 448
                nExitBar = nCount
                ' The exit price is the close of the matching bar, and TradeCalculate uses it as
                ' both the loss and the profit level.
                fPrcExit = oDP.Close(nExitBar)
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Runs the stop collection for one trade and stores the outcome in tPSTD. The recorded entry
    ''' price is always the close of the entry bar, whatever fEntryValue was passed to the stops.
    ''' The signal entry and exit bars are set equal to the fill bars, and nRec is reset to 0.
    ''' </summary>
    Private Sub CalculateExit(ByVal nCache As Integer, _
                                ByRef tPSTD As tPSTD, _
                                ByVal oDP As CNSDPBase, _
                                ByVal bLong As Boolean, _
                                ByVal nEntryRec As Integer, _
                                ByVal nEndRec As Integer, _
                                ByVal fEntryValue As Single, _
                                ByVal anLongAdvisor() As Short, _
                                ByVal anShortAdvisor() As Short)
        Dim nStopSignal As enuStops
        Dim fLossLevel As Single
        Dim fProfitLevel As Single
        Dim sLossStop As String
        Dim sProfitStop As String
        Dim nExitRec As Integer
        Dim asStops() As String
        Dim afStopLevels() As Single
        Dim abStopActive() As Boolean

        ApplyPureStops(mcolStops, oDP, bLong, nEntryRec, nEndRec, anLongAdvisor, anShortAdvisor, nStopSignal, nExitRec, fLossLevel, sLossStop, fProfitLevel, sProfitStop, fEntryValue, asStops, afStopLevels, abStopActive)

        If bLong Then ' Long Processing ---------------------------------------------------------
            tPSTD.fPrcEntry = oDP.Close(nEntryRec)
            ' A level of 0 or less means no stop set it. If no stop fired at all, the code is
            ' still enuSig_X_All, the trade ends at nEndRec, and the level becomes that bar's
            ' close; otherwise the level stays 0.
            If fLossLevel <= 0.0F Then
                If nStopSignal = enuStops.enuSig_X_All Then
                    tPSTD.fLossLevel = oDP.Close(nExitRec)
                Else
                    tPSTD.fLossLevel = 0.0F
                End If
            ElseIf fLossLevel > oDP.Open(nExitRec) Then      'gap
                tPSTD.fLossLevel = oDP.Open(nExitRec)
            Else
                tPSTD.fLossLevel = fLossLevel
            End If
            tPSTD.sLossStop = sLossStop
            If fProfitLevel <= 0.0F Then
                If nStopSignal = enuStops.enuSig_X_All Then    'gap
                    tPSTD.fProfitLevel = oDP.Close(nExitRec)
                Else
                    tPSTD.fProfitLevel = 0.0F
                End If
            ElseIf fProfitLevel < oDP.Open(nExitRec) Then
                tPSTD.fProfitLevel = oDP.Open(nExitRec)
            Else
                tPSTD.fProfitLevel = fProfitLevel
            End If
            tPSTD.sProfitStop = sProfitStop
            tPSTD.nBarEntry = nEntryRec
            tPSTD.nBarExit = nExitRec
            tPSTD.nBarSigEntry = nEntryRec
            tPSTD.nBarSigExit = nExitRec
            tPSTD.sigExit = nStopSignal
            tPSTD.nRec = 0
            tPSTD.asStops = asStops
            tPSTD.afStopLevels = afStopLevels
            tPSTD.abStopActive = abStopActive
        Else ' Short Processing -----------------------------------------------------------------
            tPSTD.fPrcEntry = oDP.Close(nEntryRec)
            If fLossLevel <= 0.0F Then
                If nStopSignal = enuStops.enuSig_X_All Then
                    tPSTD.fLossLevel = oDP.Close(nExitRec)
                Else
                    tPSTD.fLossLevel = 0.0F
                End If
            ElseIf fLossLevel < oDP.Open(nExitRec) Then    'gap
                tPSTD.fLossLevel = oDP.Open(nExitRec)
            Else
                tPSTD.fLossLevel = fLossLevel
            End If
            tPSTD.sLossStop = sLossStop
            If fProfitLevel <= 0.0F Then
                If nStopSignal = enuStops.enuSig_X_All Then   'gap
                    tPSTD.fProfitLevel = oDP.Close(nExitRec)
                Else
                    tPSTD.fProfitLevel = 0.0F
                End If
            ElseIf fProfitLevel > oDP.Open(nExitRec) Then
                tPSTD.fProfitLevel = oDP.Open(nExitRec)
            Else
                tPSTD.fProfitLevel = fProfitLevel
            End If
            tPSTD.sProfitStop = sProfitStop
            tPSTD.nBarEntry = nEntryRec
            tPSTD.nBarExit = nExitRec
            tPSTD.nBarSigEntry = nEntryRec
            tPSTD.nBarSigExit = nExitRec
            tPSTD.sigExit = nStopSignal
            tPSTD.nRec = 0
            tPSTD.asStops = asStops
            tPSTD.afStopLevels = afStopLevels
            tPSTD.abStopActive = abStopActive
        End If

    End Sub

    ''' <summary>
    ''' Asks every stop in oColStops, in the SortedList's key order, for its exit and keeps the
    ''' earliest exit bar. When no stop fires, the exit defaults to nEndRec with code enuSig_X_All.
    ''' The per-stop arrays are resized to the collection count and filled for every stop, whether
    ''' or not it fired. An empty collection gives zero-length arrays and the default exit.
    ''' </summary>
    Private Sub ApplyPureStops(ByVal oColStops As SortedList, _
                        ByVal oDP As CNSDPBase, _
                        ByVal bLong As Boolean, _
                        ByVal nEntryRec As Integer, _
                        ByVal nEndRec As Integer, _
                        ByVal anLongAdvisor() As Short, _
                        ByVal anShortAdvisor() As Short, _
                        ByRef nSigExit As enuStops, _
                        ByRef nExitRec As Integer, _
                        ByRef fLossLevel As Single, _
                        ByRef sLossStop As String, _
                        ByRef fProfitLevel As Single, _
                        ByRef sProfitStop As String, _
                        ByVal fEntryValue As Single, _
                        ByRef asStops() As String, _
                        ByRef afStopLevels() As Single, _
                        ByRef abStopActive() As Boolean)
        Dim oStopInfo As TypeStopInfo
        Dim oStop As CStopBase
        Dim tStop As INorriVo.TypeExitInfo
        Dim nStop As Integer
        Dim nTemp As Integer
        Dim bCloseMarket As Boolean

        fLossLevel = 0.0F
        fProfitLevel = 0.0F
        sLossStop = ""
        sProfitStop = ""
        nExitRec = nEndRec

        ' get close on stops...
        nTemp = nExitRec
        tStop.nExitBar = nExitRec
        nSigExit = enuStops.enuSig_X_All

        ' Stops are told to use close-market handling only for the market-on-close-through-stop
        ' execution.
        If mtExitExecution.mnExecution = enumExitExecution.enuMarketOnCloseThruStop Then
            bCloseMarket = True
        Else
            bCloseMarket = False
        End If

        ReDim asStops(oColStops.Count - 1)
        ReDim afStopLevels(oColStops.Count - 1)
        ReDim abStopActive(oColStops.Count - 1)

        For nStop = 0 To oColStops.Count - 1
            oStopInfo = DirectCast(oColStops.GetByIndex(nStop), TypeStopInfo)
            ' The flag, level and signal fields are cleared before each stop runs, so a stop that
            ' sets none of them leaves them zero rather than carrying the previous stop's values.
            tStop.bActive = False
            tStop.fNextLossLevel = 0.0F
            tStop.fNextProfitLevel = 0.0F
            tStop.fCurrentLossLevel = 0.0F
            tStop.fCurrentProfitLevel = 0.0F
            tStop.nSigExit = Nothing
            oStop = oStopInfo.oStop
            oStop.CalculateExit(bLong, oDP, goIndiLib, nEntryRec, fEntryValue, bCloseMarket, anLongAdvisor, anShortAdvisor, tStop)
            asStops(nStop) = oStop.Name
            ' Each stop reports a single level, the larger of its next loss level and its next
            ' profit level.
            afStopLevels(nStop) = Math.Max(tStop.fNextLossLevel, tStop.fNextProfitLevel)
            abStopActive(nStop) = tStop.bActive
            If tStop.nSigExit <> 0 Then
                ' Please note that sProfitStop and sLossStop will be set from fProfitLevel & fLossLevel
                If tStop.nExitBar < nTemp Then
                    nTemp = tStop.nExitBar
                    nSigExit = tStop.nSigExit
                    If ((tStop.fCurrentLossLevel > 0.0F) Or (tStop.fCurrentProfitLevel <= 0.0F)) Then
                        fLossLevel = tStop.fCurrentLossLevel
                        sLossStop = oStopInfo.oStop.Name
                        fProfitLevel = 0.0F
                        sProfitStop = ""
                    Else
                        fProfitLevel = tStop.fCurrentProfitLevel
                        sProfitStop = oStopInfo.oStop.Name
                        fLossLevel = 0.0F
                        sLossStop = ""
                    End If
                ElseIf tStop.nExitBar = nTemp Then
                    ' stops on same day
                    If nSigExit = enuStops.enuSig_X_All Then
                        ' On a tie with the current exit bar when nothing has fired yet, this stop
                        ' is taken and only one side is set, leaving the other side untouched.
                        nSigExit = tStop.nSigExit
                        If ((tStop.fCurrentLossLevel > 0.0F) Or (tStop.fCurrentProfitLevel <= 0.0F)) Then
                            fLossLevel = tStop.fCurrentLossLevel
                            sLossStop = oStopInfo.oStop.Name
                        Else
                            fProfitLevel = tStop.fCurrentProfitLevel
                            sProfitStop = oStopInfo.oStop.Name
                        End If
                    ElseIf tStop.fCurrentLossLevel <> 0.0F Or tStop.fCurrentProfitLevel <> 0.0F Then
                        If ((tStop.fCurrentLossLevel > 0.0F) Or (tStop.fCurrentProfitLevel <= 0.0F)) Then
                            If bLong Then
                                ' Choose higher stop level
                                If fLossLevel = 0.0F Or tStop.fCurrentLossLevel > fLossLevel Then
                                    fLossLevel = tStop.fCurrentLossLevel
                                    nSigExit = tStop.nSigExit
                                    sLossStop = oStopInfo.oStop.Name
                                End If
                            Else
                                ' Choose lower stop level
                                If fLossLevel = 0.0F Or tStop.fCurrentLossLevel < fLossLevel Then
                                    fLossLevel = tStop.fCurrentLossLevel
                                    nSigExit = tStop.nSigExit
                                    sLossStop = oStopInfo.oStop.Name
                                End If
                            End If
                        Else
                            ' We're dealing with a target or profit.
                            If bLong Then
                                ' Choose lower profit level
                                If fProfitLevel = 0.0F Or tStop.fCurrentProfitLevel < fProfitLevel Then
                                    fProfitLevel = tStop.fCurrentProfitLevel
                                    nSigExit = tStop.nSigExit
                                    sProfitStop = oStopInfo.oStop.Name
                                End If
                            Else
                                ' Short Position!
                                ' Choose the higher profit stop.
                                If fProfitLevel = 0.0F Or tStop.fCurrentProfitLevel > fProfitLevel Then
                                    fProfitLevel = tStop.fCurrentProfitLevel
                                    nSigExit = tStop.nSigExit
                                    sProfitStop = oStopInfo.oStop.Name
                                End If
                            End If
                        End If  ' tStop.fCurrentLosslevel
                    Else
                        ' Stop on same day but it hasn't been active.
                    End If  ' nSigExit = enuStops.enuSig_X_All
                Else
                    ' stop on next day
                End If
            End If
        Next nStop
        ' nExitRec changes only if some stop reported an exit on or before nEndRec; later exits
        ' are ignored.
        nExitRec = nTemp
    End Sub

    ''' <summary>
    ''' Returns the Stop column of the last enabled row in table order, or an empty string when no
    ''' row is enabled. Deleted rows are skipped because ADO.NET throws when a deleted DataRow's
    ''' fields are read.
    ''' </summary>
    Private Function GetStopDetails(ByVal dtStopsTable As DataTable) As String
        Dim sStopDetails As String
        Dim dr As DataRow
        sStopDetails = ""
        For Each dr In dtStopsTable.Rows
            If dr.RowState <> DataRowState.Deleted Then
                If CBool(dr("Enabled")) = True Then sStopDetails = CStr(dr("Stop"))
            End If
        Next
        Return sStopDetails
    End Function

    ''' <summary>
    ''' Prepares the stops for oSymbol and tSettings, then applies them to the orders from nRec
    ''' through the last record. It returns at once on empty data. oDP must also be a COTDPBase,
    ''' because the CType cast throws otherwise and the TBO array and bars-per-year come from that
    ''' type.
    ''' </summary>
    Public Sub GetStops(ByVal oDP As CNSDPBase, ByVal anSig() As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short, ByVal nRec As Integer, ByVal oSymbol As LandeBex, ByVal tSettings As TypeAnalyzeSettings, ByVal oResult As CVotingResultBase, ByRef aoOrders() As COrderStrategy, ByVal oSignals As CVotingSignalsBase)
        If oDP.NumRec = 0 Then Exit Sub

        Dim bPrepared As Boolean
        Dim oOTDP As COTDPBase
        Dim bChanged As Boolean = False
        ' Whether a full optimization runs depends on the settings, the stored settings date and
        ' the force flag. The interval bounds below are filled by reference and then passed on to
        ' PrepareStops.
        Dim bNeedToOptimize As Boolean = CStrategyBlockUtils.NeedToOptimize(tSettings, mdSettingsDate, tSettings.bForceFullOptimization)
        Dim nOptStart As Integer = 0
        Dim nOptEnd As Integer = 0
        Dim nTestStart As Integer = 0
        Dim nTestEnd As Integer = 0

        CStrategyBlockUtils.GetOptimizationIntervals(oDP, tSettings, nOptStart, nOptEnd, nTestStart, nTestEnd)
        bPrepared = PrepareStops(oDP, oSymbol, oResult, tSettings, bNeedToOptimize, enuNeuralNetworkPass.None, anSig, anLongScore, anShortScore, 1, nOptStart, nOptEnd, nTestStart, nTestEnd, bChanged, oSignals)
        oOTDP = CType(oDP, COTDPBase)
        ApplyStops(oDP, oOTDP.ArrTBO, oDP.ArrClose(), oOTDP.TradePeriodPC.NumBarsPerYear, tSettings.tCommissions, anLongScore, anShortScore, anSig, Nothing, 1, aoOrders, nRec, oDP.NumRec - 1, True, False, mbMechanicalExits, False, False)
    End Sub

End Class
End Namespace
