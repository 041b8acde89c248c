' Turns the WT pivot stream into a zig-zag state that is -1 after a pivot with nBarHigh = 1 and +1
' after one with nBarHigh = -1, held on every bar in between. bPivotBars fills that state after a
' warm-up of twice the ATR period plus one bars. Plot draws the pivot segments on price, then
' draws the state line in its own zero-based pane with bands at its extremes. GetEntryFilterData
' returns the state as one array used for both sides.
Option Strict Off
Option Explicit On

Imports CallaRo.modOTError
Imports CallaRo

Public Class CWTZigZag
    Inherits CallaRo.CIndicatorBase

    Public Sub New()
        MyBase.New()
        ' Two parameters, read by ValidParameters and bPivotBars: Sensitivity and ATR Periods of
        ' the WT pivots. Line 0 draws the pivot segments on the price, line 1 the +1/-1 state.
        Dim asParamNames() As String = {"Sensitivity", "ATR Periods"}
        Dim anParamTypes() As enuParamType = {enuParamType.SingleValue, enuParamType.Integer}
        Dim afParamDefaults() As Single = {1, 14}
        Dim afParamMin() As Single = {0, 1}
        Dim afParamMax() As Single = {5, 500}
        Dim afOptIncrement() As Single = {1, 1}
        Dim abOptimize(1) As Boolean
        Dim abParamUsesUnit(1) As Boolean

        ' GetEntryFilterData returns one shared array.
        SeparateArrays = False
        InitializeIndicator(enuIndicatorType.enuIndicatorTypeZeroBased)
        InitializeDescription(218, "DalnoTia Zig Zag", "WT_ZZ", "Flips between 1 and -1 at each pivot")
        InitializeDisplaySettings(2, New String() {"Pivots", "Indicator"}, New System.Drawing.Color() {System.Drawing.Color.FromArgb(255, 128, 64, 64), System.Drawing.Color.Blue}, New enuLineStyle(1) {}, New Short() {1, 1})
        InitializeParameters(2, asParamNames, anParamTypes, afParamDefaults)
        InitializeParameterDisplaySettings(afParamMin, afParamMax, abParamUsesUnit)
        ' The display limits double as the optimization range, and abOptimize is all False.
        InitializeOptimization(afParamMin, afParamMax, afOptIncrement, abOptimize)
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ' Sensitivity must be above 0 and ATR Periods above 1.
        If ParameterValue(0) > 0 And ParameterValue(1) > 1 Then
            ValidParameters = True
        Else
            sErrorDescription = "Parameter Error."
            ValidParameters = False
            Exit Function
        End If

    End Function

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotExBase, ByVal oSignals As CallaRo.CVoteLineBase)
        Dim nEnd As Integer = oDP.NumRec - 1

        Dim afLongIndicator(nEnd) As Single
        Dim afShortIndicator(oDP.NumRec - 1) As Single
        Dim afDirection(oDP.NumRec - 1) As Single
        Dim afLongDist(oDP.NumRec - 1) As Single
        Dim afShortDist(oDP.NumRec - 1) As Single
        Dim fTopFilter(oDP.NumRec - 1) As Single
        Dim fBottomFilter(oDP.NumRec - 1) As Single
        Dim afData(oDP.NumRec - 1) As Single

        ' Only afLongIndicator is filled; bPivotBars does not write the other arrays passed to it.
        If bPivotBars(oDP, oIndicators, afLongIndicator, afShortIndicator, afDirection, afLongDist, afShortDist, oPlot, True) = False Then Exit Sub

        'Pick one of the arrays for data:
        afData = afLongIndicator

        ' Both start at 0, so the bands always include 0.
        Dim fHighest As Single, fLowest As Single
        Dim j As Integer

        'Now get the filter:
        For j = 0 To oDP.NumRec - 1
            fHighest = System.Math.Max(afData(j), fHighest)
            fLowest = System.Math.Min(afData(j), fLowest)
        Next j
        For j = 0 To oDP.NumRec - 1
            fTopFilter(j) = fHighest
            fBottomFilter(j) = fLowest
        Next j

        ' Draws the state with the constant bands as its top and bottom filters.
        CType(oPlot, CallaRo.CSystemPlotBase).PlotFullIndicator(0, oDP.NumRec - 1, afData, ArrLineColor(1), ArrLineStyle(1), ArrLineWidth(1), fTopFilter, fBottomFilter)


    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim afShort(oDP.NumRec - 1) As Single
        Dim afDirection(oDP.NumRec - 1) As Single
        Dim afLongDist(oDP.NumRec - 1) As Single
        Dim afShortDist(oDP.NumRec - 1) As Single

        ' Sized from the close count; if bPivotBars fails, the function returns its default False
        ' and the arrays stay zero.
        ReDim afLongIndicator(oDP.ArrClose.Length - 1), afShortIndicator(oDP.ArrClose.Length - 1)
        If bPivotBars(oDP, oIndicators, afLongIndicator, afShort, afDirection, afLongDist, afShortDist, Nothing, False) = False Then Exit Function
        ' Both outputs refer to the same array.
        afShortIndicator = afLongIndicator
        bSeperateArrays = False
        GetEntryFilterData = True
    End Function

    Private Function bPivotBars(ByRef oDP As CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef afDirection() As Single, ByRef afLongDist() As Single, ByRef afShortDist() As Single, ByRef oPlot As CallaRo.CSystemPlotExBase, ByVal bPlot As Boolean) As Boolean
        'This function uses Welles Wilder's True Range Volatility and WT Pivots

        Dim nStart As Integer, nEnd As Integer, nBarHighLow As Integer, i As Integer
        Dim bSensitive As Integer, fSensitivity As Single
        Dim nPivots As Integer
        Dim nVolatilityPeriods As Integer
        Dim af() As Single, afHigh() As Single, afLow() As Single, afClose() As Single
        Dim afWildersVolatility() As Single
        Dim nBarHigh As Integer, fPivotHigh As Single, nBarLow As Integer
        Dim afPivotHigh() As Single, anBarHigh() As Integer, afPivotLow() As Single, anBarLow() As Integer
        Dim bPivot As Boolean
        Dim afLastHLLH() As Single, anLastHLLHBar() As Integer, afLastTH1_Level() As Single, afLastLL1_Level() As Single, anLastLL1_Bar() As Integer
        Dim afLastLH1_Level() As Single, anLastLH1_Bar() As Integer, afLastTL1_Level() As Single, anLastTL1_Bar() As Integer

        nPivots = 3
        fSensitivity = ParameterValue(0)
        nVolatilityPeriods = ParameterValue(1)
        ReDim anBarHigh(nPivots), anBarLow(nPivots), afPivotHigh(nPivots), afPivotLow(nPivots)
        ReDim afWildersVolatility(oDP.NumRec - 1), afLastHLLH(nPivots), anLastHLLHBar(nPivots), afLastTH1_Level(nPivots), afLastLL1_Level(nPivots), anLastLL1_Bar(nPivots), afLastLH1_Level(nPivots), anLastLH1_Bar(nPivots), afLastTL1_Level(nPivots), anLastTL1_Bar(nPivots)

        ' 14 ATR periods give a warm-up of 29 bars, so at least 30 records are needed.
        nBarHighLow = 2 * CInt(ParameterValue(1)) + 1

        If nBarHighLow >= oDP.NumRec Then bPivotBars = False : Exit Function
        afHigh = oDP.ArrHigh : afLow = oDP.ArrLow : afClose = oDP.ArrClose
        If oIndicators.indWildersVolatility(0, oDP.NumRec, afHigh, afLow, afClose, ParameterValue(1), afWildersVolatility) = False Then Exit Function
        ' This sets up the pivot state that each indWTPivots call below updates, so it must come
        ' first.
        oIndicators.indInitializeWTPivots(afHigh, afLow, afClose, nBarHigh, fPivotHigh, nBarLow, anLastLL1_Bar, afLastLL1_Level, anLastTL1_Bar, afLastTL1_Level, bPivot, nPivots, nBarHighLow)
        For i = nBarHighLow To oDP.NumRec - 1
            oIndicators.indWTPivots(afHigh(i), afLow(i), afClose(i), afClose, i, nBarHigh, fPivotHigh, nBarLow, anLastLL1_Bar, afLastLL1_Level, anLastTL1_Bar, afLastTL1_Level, fSensitivity, bPivot, afWildersVolatility)
            If bPivot = True Then
                If bPlot = True Then oPlot.PlotPriceLine(anLastTL1_Bar(0), afLastTL1_Level(0), anLastLL1_Bar(0), afLastLL1_Level(0), ArrLineColor(0), ArrLineStyle(0), ArrLineWidth(0))
                ' nBarHigh = 1 writes -1 and nBarHigh = -1 writes +1; a pivot with any other
                ' nBarHigh leaves bar i at 0 and does not clear bPivot.
                If nBarHigh = 1 Then
                    afLongIndicator(i) = -1
                    bPivot = False
                ElseIf nBarHigh = -1 Then
                    afLongIndicator(i) = 1
                    bPivot = False
                End If
            Else
                ' Carries the previous bar forward; at i = nBarHighLow it reads the warm-up bar,
                ' which is still 0, so the state stays 0 until the first pivot.
                afLongIndicator(i) = afLongIndicator(i - 1)
            End If
        Next i
        bPivotBars = True
    End Function

End Class
