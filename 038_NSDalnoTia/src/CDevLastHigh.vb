' Draws and supplies a step line holding the level of one recent WT pivot high. bPivotBars runs
' the same pivot engine as the HL/LH systems and, on every completed pivot, copies the high level
' from slot Count, holding it until the next pivot. Plot draws the pivot segments plus that line
' on the price chart. GetEntryFilterData hands the same line back as a single array for both long
' and short filtering. Count also sets how many pivot slots the engine keeps.
Option Strict Off
Option Explicit On

Imports CallaRo.modOTError
Imports CallaRo

Public Class CDevLastHigh
    Inherits CallaRo.CIndicatorBase

    Public Sub New()
        MyBase.New()
        Dim sDescription As String
        Dim sarrPlotInputs(1) As String
        Dim narrColors(1) As System.Drawing.Color
        Dim naLineStyles(1) As enuLineStyle
        Dim naLineWidth(1) As Short
        Dim sarrParamLabels(2) As String
        Dim naParamType(2) As enuParamType
        Dim faParamDefault(2) As Single
        Dim faParamMin(2) As Single
        Dim faParamMax(2) As Single
        Dim faOptMin(2) As Single
        Dim faOptMax(2) As Single
        Dim faParamIncrement(2) As Single
        Dim fOptimize(2) As Boolean
        Dim bParamProperties(2) As Boolean

        sDescription = "Detects Higher Low and Lower High Patterns"
        sarrPlotInputs(0) = "Pivots" : sarrPlotInputs(1) = "Indicator"
        narrColors(0) = System.Drawing.Color.FromArgb(255, 128, 64, 64) : narrColors(1) = System.Drawing.Color.Blue
        naLineWidth(0) = 1 : naLineWidth(1) = 1
        sarrParamLabels(0) = "Sensitivity" : sarrParamLabels(1) = "ATR Periods" : sarrParamLabels(2) = "Count"
        naParamType(0) = enuParamType.SingleValue : naParamType(1) = enuParamType.Integer : naParamType(2) = enuParamType.Integer
        faParamDefault(0) = 1 : faParamDefault(1) = 14 : faParamDefault(2) = 0
        faParamMin(0) = 0 : faParamMin(1) = 1 : faParamMin(2) = 0
        faParamMax(0) = 5 : faParamMax(1) = 500 : faParamMax(2) = 10
        faOptMin(0) = 0 : faOptMin(1) = 1 : faOptMin(2) = 0
        faOptMax(0) = 5 : faOptMax(1) = 5000 : faOptMax(2) = 10
        faParamIncrement(0) = 1 : faParamIncrement(1) = 1 : faParamIncrement(2) = 1
        ' All False, so no parameter is optimized by default.
        fOptimize(0) = False : fOptimize(1) = False : fOptimize(2) = False
        ' GetEntryFilterData returns one array shared by both sides.
        SeparateArrays = False
        InitializeIndicator(enuIndicatorType.PriceIndicator)
        InitializeDescription(218, "DalnoTia Last High", "WT_LH", sDescription)
        InitializeDisplaySettings(2, sarrPlotInputs, narrColors, naLineStyles, naLineWidth)
        InitializeParameters(3, sarrParamLabels, naParamType, faParamDefault)
        InitializeParameterDisplaySettings(faParamMin, faParamMax, bParamProperties)
        InitializeOptimization(faOptMin, faOptMax, faParamIncrement, fOptimize)
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ' Count may be 0, which reports slot 0; Sensitivity must be above 0 and ATR Periods above
        ' 1.
        If ParameterValue(0) > 0 And ParameterValue(1) > 1 And ParameterValue(2) >= 0 Then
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
        Dim fLastHigh(oDP.NumRec - 1) As Single

        ' The short array is passed in, but bPivotBars never writes it.
        If bPivotBars(oDP, oIndicators, afLongIndicator, afShortIndicator, True, oPlot) = False Then Exit Sub

        'Pick one of the arrays for data:
        fLastHigh = afLongIndicator

        ' Plots from bar 0, so bars before the warm-up and before the first pivot show 0.
        CType(oPlot, CallaRo.CSystemPlotBase).PlotPriceIndicator(0, oDP.NumRec - 1, fLastHigh, ArrLineColor(1), ArrLineStyle(1), ArrLineWidth(1))


    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim fLastLow(oDP.NumRec - 1) As Single

        ' Sized from the close count; bPivotBars fills the long array from the warm-up bar onward.
        ReDim afLongIndicator(oDP.ArrClose.Length - 1), afShortIndicator(oDP.ArrClose.Length - 1)
        ' If pivots cannot be computed, the function returns its default False and the arrays stay
        ' zero-filled.
        If bPivotBars(oDP, oIndicators, afLongIndicator, fLastLow, False, Nothing) = False Then Exit Function
        ' Array assignment copies the reference, so both outputs are the same array.
        afShortIndicator = afLongIndicator
        bSeperateArrays = False
        GetEntryFilterData = True
    End Function

    Private Function bPivotBars(ByRef oDP As CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByVal bPlot As Boolean, ByVal oPlot As CallaRo.CSystemPlotExBase) As Boolean
        'This function uses Welles Wilder's True Range Volatility and WT Pivots
        '
        '   Outputs: afLongIndicator holds the last high.

        Dim nStart As Integer, nEnd As Integer, nBarHighLow As Integer, i As Integer
        Dim bSensitive As Integer, fSensitivity As Single
        Dim nPivots As Integer
        Dim nPeriods As Integer


        Dim nVolatilityPeriods As Integer
        Dim af() As Single, afHigh() As Single, afLow() As Single, afClose() As Single
        Dim afWildersVolatility() As Single
        Dim nBarHigh As Integer, fPivotHigh As Single, nBarLow As Integer
        Dim afPivotHigh() As Single, anBarHigh() As Integer, afPivotLow() As Single, anBarLow() As Integer
        Dim bPivot As Boolean
        Dim afLastHLLH() As Single, anLastHLLHBar() As Integer, afLastTH1_Level() As Single, afLastLL1_Level() As Single, anLastLL1_Bar() As Integer
        Dim afLastLH1_Level() As Single, anLastLH1_Bar() As Integer, afLastTL1_Level() As Single, anLastTL1_Bar() As Integer
        Dim fLastHigh As Single

        fSensitivity = ParameterValue(0)
        nPeriods = ParameterValue(2)
        ' A negative Count exits with False before any array is sized.
        If nPeriods < 0 Then bPivotBars = False : Exit Function
        nPivots = nPeriods
        nVolatilityPeriods = ParameterValue(1)
        ' Slots 0 to Count+1 are kept, so index Count, read below, is in range; with Count = 2
        ' there are slots 0 to 3.
        ReDim anBarHigh(nPivots + 1), anBarLow(nPivots + 1), afPivotHigh(nPivots + 1), afPivotLow(nPivots + 1)
        ReDim afWildersVolatility(oDP.NumRec - 1), afLastHLLH(nPivots + 1), anLastHLLHBar(nPivots + 1), afLastTH1_Level(nPivots + 1), afLastLL1_Level(nPivots + 1), anLastLL1_Bar(nPivots + 1), afLastLH1_Level(nPivots + 1), anLastLH1_Bar(nPivots + 1), afLastTL1_Level(nPivots + 1), anLastTL1_Bar(nPivots + 1)

        ' The warm-up is twice the ATR period plus one: 14 gives bar 29, so at least 30 records
        ' are needed.
        nBarHighLow = 2 * CInt(ParameterValue(1)) + 1

        If nBarHighLow > oDP.NumRec - 1 Then bPivotBars = False : Exit Function
        afHigh = oDP.ArrHigh : afLow = oDP.ArrLow : afClose = oDP.ArrClose
        ' ParameterValue(1) is passed directly as the period; on failure the function returns its
        ' default False.
        If oIndicators.indWildersVolatility(0, oDP.NumRec, afHigh, afLow, afClose, ParameterValue(1), afWildersVolatility) = False Then Exit Function
        ' nPivots = Count tells the initializer how many slots to track, and it must run before
        ' the per-bar loop.
        oIndicators.indInitializeWTPivots(afHigh, afLow, afClose, nBarHigh, fPivotHigh, nBarLow, anLastLL1_Bar, afLastLL1_Level, anLastTL1_Bar, afLastTL1_Level, bPivot, nPivots, nBarHighLow)
        For i = nBarHighLow To oDP.NumRec - 1
            oIndicators.indWTPivots(afHigh(i), afLow(i), afClose(i), afClose, i, nBarHigh, fPivotHigh, nBarLow, anLastLL1_Bar, afLastLL1_Level, anLastTL1_Bar, afLastTL1_Level, fSensitivity, bPivot, afWildersVolatility)
            If bPivot = True Then
                If bPlot = True Then oPlot.PlotPriceLine(anLastTL1_Bar(0), afLastTL1_Level(0), anLastLL1_Bar(0), afLastLL1_Level(0), ArrLineColor(0), ArrLineStyle(0), ArrLineWidth(0))
                ' Only the pivot high is read; Count = 0 takes slot 0, the same slot the plotted
                ' segment starts from.
                fLastHigh = afLastTL1_Level(nPeriods)
                bPivot = False
            End If
            ' This is written on every bar, so the value carries forward between pivots; before
            ' the first pivot, fLastHigh is still 0.
            afLongIndicator(i) = fLastHigh
        Next i
        bPivotBars = True
    End Function

End Class
