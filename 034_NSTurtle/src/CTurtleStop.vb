' Channel stop built on CStopBase that exits a trade when price reaches the extreme of the last
' Periods bars: the lowest low for a long, the highest high for a short. CalculateExit walks from
' the entry bar to the exit bar already held in tExitInfo. On each bar it tests price against the
' previous bar's extreme, rounded by RoundLevel to the tick size, and records the first bar that
' touches or crosses it. Plot draws the same shifted levels over each trade that oSignals reports.
Imports System.Drawing
Imports CallaRo

Public Class CTurtleStop
    Inherits CStopBase

    Public Sub New()

        Const STR_DESCRIPTION As String = "Signals an exit when price moves below the recent high/low level "
        Dim asName(0) As String, anColor(0) As Color, anStyle(0) As enuLineStyle, anWidth(0) As Short
        Dim astrParameterNames(0) As String, aetParameterTypes(0) As enuParamType
        Dim afParamValue(0) As Single, afParamIncr(0) As Single, afParamStart(0) As Single
        Dim afOptParamIncr(0) As Single, afOptParamStart(0) As Single, afOptParamStop(0) As Single
        Dim abActiveOptParams(0) As Boolean, abDisplayParams(0) As Boolean

        asName(0) = "Stop Level"
        anColor(0) = Color.Red
        anWidth(0) = 1
        astrParameterNames(0) = "Periods"
        afParamValue(0) = 10
        afParamIncr(0) = 1
        afParamStart(0) = 100
        afOptParamIncr(0) = 2
        afOptParamStart(0) = 25
        afOptParamStop(0) = 1

        InitializeStop(False, True, enuPriceUnit.PRICE_UNIT, enuTerm.CUSTOM, False, True, False, INorriVo.enuEntryCalcOptions.EntryDateIncluded, False)
        InitializeDescription("Turtle Stop", "TT-Stop", STR_DESCRIPTION)
        InitializeDisplaySettings(1, asName, anColor, anStyle, anWidth)
        InitializeParameters(1, astrParameterNames, aetParameterTypes, afParamValue)
        InitializeParameterDisplaySettings(afParamIncr, afParamStart, abDisplayParams)
        InitializeOptimization(afOptParamIncr, afOptParamStart, afOptParamStop, abActiveOptParams)

    End Sub

    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryPrice As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As INorriVo.TypeExitInfo)

        Dim afHi(oDP.NumRec - 1) As Single, afLo(oDP.NumRec - 1) As Single
        Dim afArrPrice() As Single
        Dim nRec As Integer, nBarsInTrade As Integer
        Dim nLastRec As Integer

        ' The search is bounded by the exit bar the caller put in tExitInfo; if no bar hits the
        ' stop, nExitBar and nSigExit are left as given.
        nLastRec = tExitInfo.nExitBar

        ' There must be more records than the lookback before any channel level exists.
        If oDP.NumRec <= CInt(ParameterValue(0)) Then Exit Sub
        nBarsInTrade = nLastRec - lEntryRec
        ' Entry must be at bar 1 or later because the starting level is read from the bar before
        ' entry.
        If lEntryRec <= 0 Then Exit Sub
        ' Channel extremes are computed over the whole series, not only the trade.
        If Not (oIndicators.indHighestHigh(0, oDP.NumRec, oDP.ArrHigh, ParameterValue(0), afHi)) Then Exit Sub
        If Not (oIndicators.indLowestLow(0, oDP.NumRec, oDP.ArrLow, ParameterValue(0), afLo)) Then Exit Sub
        If bLong Then
            If bCloseThruStop Then
                afArrPrice = oDP.ArrClose
            Else
                afArrPrice = oDP.ArrLow
            End If
            ' Both levels start at the lowest low of the bar before entry, so the entry bar itself
            ' is already tested.
            tExitInfo.fCurrentLossLevel = afLo(lEntryRec - 1)
            tExitInfo.fNextLossLevel = afLo(lEntryRec - 1)

            ' Each pass moves the last bar's next level into current and stores this bar's low as
            ' next, so bar n is tested against afLo(n - 1). Example: with entry at bar 10, bar 10
            ' is tested against afLo(9) and bar 11 against afLo(10).
            For nRec = lEntryRec To nLastRec
                tExitInfo.fCurrentLossLevel = RoundLevel(tExitInfo.fNextLossLevel, oDP.TickSize)
                tExitInfo.fNextLossLevel = RoundLevel(afLo(nRec), oDP.TickSize)

                ' Touching the level counts; with bCloseThruStop only the close is tested,
                ' otherwise the bar's low.
                If afArrPrice(nRec) <= tExitInfo.fCurrentLossLevel Then
                    tExitInfo.nExitBar = nRec
                    tExitInfo.nSigExit = enuStops.LOSS_SIGNAL
                    Exit Sub
                End If
            Next nRec


        Else
            If bCloseThruStop Then
                afArrPrice = oDP.ArrClose
            Else
                afArrPrice = oDP.ArrHigh
            End If
            tExitInfo.fCurrentLossLevel = afHi(lEntryRec - 1)
            tExitInfo.fNextLossLevel = afHi(lEntryRec - 1)

            ' The short side repeats the same walk against the highest high of the prior bar.
            For nRec = lEntryRec To nLastRec
                tExitInfo.fCurrentLossLevel = RoundLevel(tExitInfo.fNextLossLevel, oDP.TickSize)
                tExitInfo.fNextLossLevel = RoundLevel(afHi(nRec), oDP.TickSize)

                ' A price at or above the level exits a short.
                If afArrPrice(nRec) >= tExitInfo.fCurrentLossLevel Then
                    tExitInfo.nExitBar = nRec
                    tExitInfo.nSigExit = enuStops.LOSS_SIGNAL
                    Exit For
                End If
            Next nRec

        End If

    End Sub

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)
        Dim afHi(oDP.NumRec - 1) As Single, afLo(oDP.NumRec - 1) As Single, nRec As Integer
        Dim nTradeEntryBar As Integer, nTradeExitBar As Integer, nPrevTradeExitBar As Integer, fSize As Integer, fProfit As Single, bLong As Boolean
        Dim afHiStop(oDP.NumRec - 1) As Single, afLoStop(oDP.NumRec - 1) As Single, bNewTrade As Boolean

        If oDP.NumRec <= CInt(ParameterValue(0)) Then Exit Sub
        ' The search for the first trade starts from bar 0.
        bNewTrade = oSignals.GetNextTrade(0, nTradeEntryBar, nTradeExitBar, nPrevTradeExitBar, fSize, fProfit, bLong)

        ' No trade, or one entering at bar 0, leaves nothing to draw, since the levels need a
        ' prior bar.
        If nTradeEntryBar <= 0 Then Exit Sub
        If Not (oIndicators.indHighestHigh(0, oDP.NumRec, oDP.ArrHigh, ParameterValue(0), afHi)) Then Exit Sub
        If Not (oIndicators.indLowestLow(0, oDP.NumRec, oDP.ArrLow, ParameterValue(0), afLo)) Then Exit Sub

        ' The extremes are shifted one bar forward so each plotted level matches the level
        ' CalculateExit tests on that bar; index 0 stays zero.
        For nRec = 1 To oDP.NumRec - 1
            afLoStop(nRec) = RoundLevel(afLo(nRec - 1), oDP.TickSize)
            afHiStop(nRec) = RoundLevel(afHi(nRec - 1), oDP.TickSize)
        Next nRec

        ' Each later search starts from the previous trade's exit bar, and the loop ends when
        ' GetNextTrade returns False.
        While bNewTrade
            If bLong Then
                ' Long trades draw the low stop from entry to exit bar; shorts draw the high stop.
                oPlot.PlotPriceIndicator(nTradeEntryBar, nTradeExitBar, afLoStop, manLineColor(0), LineStyle(0), LineWidth(0))
            Else
                oPlot.PlotPriceIndicator(nTradeEntryBar, nTradeExitBar, afHiStop, manLineColor(0), manLineStyle(0), manLineWidth(0))
            End If
            bNewTrade = oSignals.GetNextTrade(nTradeExitBar, nTradeEntryBar, nTradeExitBar, nPrevTradeExitBar, fSize, fProfit, bLong)
        End While

    End Sub

    Public Overrides ReadOnly Property Summary() As String
        Get
            Dim fLookBack As Single

            ' Summary reports the lookback parameter's current value.
            fLookBack = ParameterValue(0)
            Summary = "Turtle stop with a Lookback of " & Format(fLookBack, "") & " points."
        End Get
    End Property

End Class
