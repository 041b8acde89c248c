' Votes like the HL/LH system but also requires the earlier pivot of the pair to fall on the same
' calendar date as the current bar. bPivotBars runs the WT pivot engine from a 21-bar warm-up and
' writes +1 for a qualifying higher low and -1 for a qualifying lower high. CreatePlot draws each
' pivot segment and turns votes from bar 100 onward into signals. CreateSignals does the same
' without drawing and also clips the signals to the requested range.
Option Strict Off
Option Explicit On

Imports CallaRo.modOTError
Imports CallaRo

Public Class CDevRTHLLHSystem
    Inherits CallaRo.CSystemBase

    Public Sub New()
        MyBase.New()
        ' Five parameters, read by ValidParameters and bPivotBars in this order: Sensitivity and
        ' ATR Periods of the WT pivots, Anchor (nonzero: the new pivot must pass the last two),
        ' Lookback (bars within which the earlier pivot must lie) and Hump (the high-to-low gap in
        ' multiples of Wilder's volatility).
        Dim asParamNames() As String = {"Sensitivity", "ATR Periods", "Anchor", "Lookback", "Hump"}
        Dim anParamTypes() As enuParamType = {enuParamType.SingleValue, enuParamType.Integer, enuParamType.GreaterThanOrEqualToZero, enuParamType.Integer, enuParamType.GreaterThanZero}
        Dim afParamDefaults() As Single = {1, 14, 0, 5, 1.5}
        Dim afParamMin() As Single = {0, 1, 0, 1, 0}
        Dim afParamMax() As Single = {5, 500, 1, 100, 10}
        Dim afOptMin() As Single = {0, 1, 0, 1, 0}
        Dim afOptMax() As Single = {5, 500, 1, 100, 10}
        Dim afOptIncrement() As Single = {1, 1, 1, 1, 0.5}
        ' Left all False, so no parameter is set for optimization or unit display.
        Dim abOptimize(4) As Boolean
        Dim abParamUsesUnit(4) As Boolean

        InitializeSystem(enuSystemClass.enuSystemClassTrend)
        ' 218 matches the LibraryID that CSystemsLib reports.
        InitializeDescription(218, "DalnoTia Same-Day HL/LH System", "WT_RTHLLH", "Votes buy on a Higher Low and sell on a Lower High, both pivots on the same day")
        InitializeDisplaySettings(1, New String() {"Pivots"}, New System.Drawing.Color() {System.Drawing.Color.FromArgb(255, 128, 64, 64)}, New enuLineStyle(0) {}, New Short() {1})
        InitializeParameters(5, asParamNames, anParamTypes, afParamDefaults)
        InitializeParameterDisplaySettings(afParamMin, afParamMax, abParamUsesUnit)
        InitializeOptimization(afOptMin, afOptMax, afOptIncrement, abOptimize)
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ' Rejects a Sensitivity of 0, an ATR Periods of 1 or less and a Lookback of 0; Anchor and
        ' Hump are left to their parameter types.
        If ParameterValue(0) > 0 And ParameterValue(1) > 1 And ParameterValue(3) > 0 Then
            ValidParameters = True
        Else
            sErrorDescription = "Parameter Error."
            ValidParameters = False
            Exit Function
        End If

    End Function

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase)
        Dim nEnd As Integer = oDP.NumRec - 1

        Dim i As Integer

        Dim afLongIndicator(nEnd) As Single
        ' Math.Max(0, 100) is always 100, so the plot needs at least 101 records and gives no
        ' signals before bar 100.
        Dim nCalcStartRec As Integer = Math.Max(0, 100)
        If nEnd < nCalcStartRec Then Exit Sub

        ' Anchor is on for any nonzero value, and the Single Lookback becomes an Integer by
        ' implicit conversion.
        If bPivotBars(oDP, oIndicators, afLongIndicator, ParameterValue(2) <> 0, ParameterValue(4), ParameterValue(3), True, oPlot) = False Then Exit Sub

        For i = nCalcStartRec To nEnd
            If afLongIndicator(i) > 0 Then oSignals.AddSignal(enuSignals.BuyInMarket, i)
            If afLongIndicator(i) < 0 Then oSignals.AddSignal(enuSignals.SellInMarket, i)
        Next i
    End Sub

    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase)
        Dim nEnd As Integer = oDP.NumRec - 1

        Dim i As Integer

        Dim afLongIndicator(nEnd) As Single
        ' Example: nStartRec = 0 and nEndRec = 150 scan from 100 and add signals only on bars 100
        ' to 150.
        Dim nCalcStartRec As Integer = Math.Max(nStartRec, 100)
        If nEnd < nCalcStartRec Then Exit Sub

        ' Because bPlot is False, PlotPriceLine never runs, so the Nothing passed for oPlot is
        ' never used.
        If bPivotBars(oDP, oIndicators, afLongIndicator, ParameterValue(2) <> 0, ParameterValue(4), ParameterValue(3), False, Nothing) = False Then Exit Sub

        For i = nCalcStartRec To nEnd
            If afLongIndicator(i) > 0 And i >= nStartRec And i <= nEndRec Then oSignals.AddSignal(enuSignals.BuyInMarket, i)
            If afLongIndicator(i) < 0 And i >= nStartRec And i <= nEndRec Then oSignals.AddSignal(enuSignals.SellInMarket, i)
        Next i
    End Sub


    Private Function bPivotBars(ByRef oDP As CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByVal bAnchor As Boolean, ByVal fHump As Single, ByVal nLookback As Integer, ByVal bPlot As Boolean, ByRef oPlot As CallaRo.CSystemPlotBase) As Boolean
        'This function uses Welles Wilder's True Range Volatility and HLLH Pivots
        '   Inputs:
        '               oDP
        '               oIndicators
        '               afLongIndicator: array holds the buy/sell vote.  1 = Buy in market, -1 = Sell in market
        '               bAnchor: 1 means new pivot must exceed last 2 pivots 0 means only exceed the last pivot
        '               fHump: the percent a level is above or below Wilder's Volatility to Pivot
        '               nLookback: the number of bars after the Higher Low (Lower High) must break
        '               bPlot: Do we plot a line to show the Higher Low and Lower High?
        '               oPlot: Object we should call to generate the plot

        Dim nBarHighLow As Integer, i As Integer
        Dim bSensitive As Integer
        Dim fPivotHigh As Single, fPivotLow As Single, fSensitivity As Single
        Dim nPivots As Integer
        Dim nVolatilityPeriods As Integer
        Dim af() As Single, afHigh() As Single, afLow() As Single, afClose() As Single
        Dim afWildersVolatility() As Single
        Dim bPivot As Boolean
        Dim nBarHigh As Integer, nBarLow As Integer
        Dim afPivotHigh() As Single, anBarHigh() As Integer, afPivotLow() As Single, anBarLow() As Integer
        Dim afLastHLLH() As Single, anLastHLLHBar() As Integer, afLastTH1_Level() As Single, afLastLL1_Level() As Single, anLastLL1_Bar() As Integer
        Dim afLastLH1_Level() As Single, anLastLH1_Bar() As Integer, afLastTL1_Level() As Single, anLastTL1_Bar() As Integer

        ' Each array gets slots 0 to 3; the vote tests read slots 0 to 2.
        nPivots = 3
        fSensitivity = ParameterValue(0)
        nVolatilityPeriods = ParameterValue(1)
        ReDim anBarHigh(nPivots), anBarLow(nPivots), afPivotHigh(nPivots), afPivotLow(nPivots)
        ReDim afWildersVolatility(oDP.NumRec - 1), afLastHLLH(nPivots), anLastHLLHBar(nPivots), afLastTH1_Level(nPivots), afLastLL1_Level(nPivots), anLastLL1_Bar(nPivots), afLastLH1_Level(nPivots), anLastLH1_Bar(nPivots), afLastTL1_Level(nPivots), anLastTL1_Bar(nPivots)

        ' Pivots start at bar 21, so a series of 21 or fewer records returns False.
        nBarHighLow = 21

        If nBarHighLow >= oDP.NumRec Then bPivotBars = False : Exit Function
        afHigh = oDP.ArrHigh : afLow = oDP.ArrLow : afClose = oDP.ArrClose
        ' A failed volatility calculation leaves the default False return, so neither caller adds
        ' signals.
        If oIndicators.indWildersVolatility(0, oDP.NumRec, afHigh, afLow, afClose, nVolatilityPeriods, afWildersVolatility) = False Then Exit Function
        ' This must run before the loop, because it sets up the shared pivot state that each
        ' indWTPivots call then advances.
        oIndicators.indInitializeWTPivots(afHigh, afLow, afClose, nBarHigh, fPivotHigh, nBarLow, anLastLL1_Bar, afLastLL1_Level, anLastTL1_Bar, afLastTL1_Level, bPivot, nPivots, nBarHighLow)
        For i = nBarHighLow To oDP.NumRec - 1
            ' Updates the direction and the low and high levels and bars in place, and raises
            ' bPivot when bar i closes a pivot.
            oIndicators.indWTPivots(afHigh(i), afLow(i), afClose(i), afClose, i, nBarHigh, fPivotHigh, nBarLow, anLastLL1_Bar, afLastLL1_Level, anLastTL1_Bar, afLastTL1_Level, fSensitivity, bPivot, afWildersVolatility)
            If bPivot = True Then
                ' Draws the segment from the latest high to the latest low.
                If bPlot = True Then oPlot.PlotPriceLine(anLastTL1_Bar(0), afLastTL1_Level(0), anLastLL1_Bar(0), afLastLL1_Level(0), ArrLineColor(0), ArrLineStyle(0), ArrLineWidth(0))
                ' AndAlso stops at the first failing test, so the date lookup runs only after the
                ' level, anchor, lookback and hump tests pass. .Date drops the time of day: a
                ' prior low at 10:30 and bar i at 15:00 on the same day pass, but a prior low from
                ' the day before fails.
                If nBarHigh = 1 AndAlso afLastLL1_Level(0) > afLastLL1_Level(1) AndAlso (bAnchor = False OrElse afLastLL1_Level(1) < afLastLL1_Level(2)) AndAlso anLastLL1_Bar(1) > i - nLookback AndAlso afLastTL1_Level(0) - afLastLL1_Level(0) > fHump * afWildersVolatility(i) AndAlso oDP.ArrDate(anLastLL1_Bar(1)).Date = oDP.ArrDate(i).Date Then
                    afLongIndicator(i) = 1
                    bPivot = False
                ElseIf nBarHigh = -1 AndAlso afLastTL1_Level(0) < afLastTL1_Level(1) AndAlso (bAnchor = False OrElse afLastTL1_Level(1) > afLastTL1_Level(2)) AndAlso anLastTL1_Bar(1) > i - nLookback AndAlso afLastTL1_Level(0) - afLastLL1_Level(0) > fHump * afWildersVolatility(i) AndAlso oDP.ArrDate(anLastTL1_Bar(1)).Date = oDP.ArrDate(i).Date Then
                    afLongIndicator(i) = -1
                    bPivot = False
                Else
                    ' Pivots that fail both tests write 0, and unwritten bars stay 0, so a vote
                    ' marks only its own pivot bar.
                    afLongIndicator(i) = 0
                End If
            End If
        Next i
        bPivotBars = True
    End Function

End Class
