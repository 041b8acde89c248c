' Counter-trend trading system that signals when price pierces the intrinsic trend band against
' the current regime. In a long regime that is a low crossing below the lower band; in a short
' regime, a high crossing above the upper band. CreatePlot and CreateSignals both go through
' RunSignals, which calls CIntrinsicTrendBase.CalculateIndicator with the user's sensitivity and
' bandwidth and then scans the requested bars. Only the plot path draws the bands.
Option Explicit On
Option Strict On

Imports System.Drawing
Imports CallaRo

Public Class CIntrinsicTrendSysBandPierce
    Inherits CSystemBase

    ''' <summary>
    ''' Parameters are parallel arrays indexed 0 = pivot sensitivity, 1 = band width in residual
    ''' standard deviations, 2 = bars to wait after a pivot; minimums default to 0 and no parameter
    ''' is marked for optimization.
    ''' </summary>
    Public Sub New()
        Dim sDescription = "Intrinsic Trend Band Pierce"

        Dim asLinePrompts() As String = {"Long Line", "Short Line"}
        Dim acolLineColors() As Color = {Color.Green, Color.Red}
        Dim aeLineStyle(1) As enuLineStyle
        Dim anLineWidth() As Short = {1, 1}

        'Parameters
        Dim asParamNames() As String = {"Major Pivot Sense", "Bandwidth", "Warmup"}
        Dim aenParamTypes() As enuParamType = {enuParamType.Float, enuParamType.Float, enuParamType.Int}
        Dim afParam() As Single = {5, 2, 50}
        Dim afParamMin(2) As Single
        Dim afParamMax() As Single = {10, 5, 100}
        Dim afOptParamMin(2) As Single
        Dim afOptParamMax() As Single = {10, 5, 100}
        Dim afParamStep() As Single = {1, 1, 10}
        Dim abOptimizeParameter(2) As Boolean

        MyBase.InitializeSystem(enuSystemClass.CounterTrend)
        MyBase.InitializeDescription("Intrinsic Trend Band Pierce", "IT-BP", sDescription)

        MyBase.InitializeDisplaySettings(asLinePrompts.Length, asLinePrompts, acolLineColors, aeLineStyle, anLineWidth)
        MyBase.InitializeParameters(asParamNames.Length, asParamNames, aenParamTypes, afParam)
        MyBase.InitializeParameterDisplaySettings(afParamMin, afParamMax)
        MyBase.InitializeOptimization(afOptParamMin, afOptParamMax, afParamStep, abOptimizeParameter)

    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        Call RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
    End Sub

    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        Call RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, Nothing, False)
    End Sub

    ''' <summary>
    ''' Warm-up covers the larger of the maximum sensitivity and the maximum delay; with the default
    ''' maxima {10, 5, 100} it is 100.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer

        Return Math.Max(CInt(afMaxParam(0)), CInt(afMaxParam(2)))
    End Function

    Private Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)
        Dim nRec As Integer
        Dim afCenter() As Single = Nothing
        Dim afBandUp() As Single = Nothing
        Dim afBandDown() As Single = Nothing
        Dim abLong() As Boolean = Nothing
        Dim anPivotBar() As Integer = Nothing
        Dim afR() As Single = Nothing
        Dim nDelayBars As Integer
        Dim nLastSignal(oDP.NumRec - 1) As Integer

        ' The indicator is computed over every bar, even when only nStartRec..nEndRec need
        ' signals, because its regression sums build up from the first bar.
        If CIntrinsicTrendBase.CalculateIndicator(oDP, oIndicators, ParameterValue(0), ParameterValue(1), afCenter, afBandUp, _
                    afBandDown, abLong, anPivotBar, afR) = False Then
            Exit Sub
        End If
        Dim afHigh() As Single = oDP.ArrHigh
        Dim afLow() As Single = oDP.ArrLow
        Dim afClose() As Single = oDP.ArrClose

        nDelayBars = CInt(ParameterValue(2))
        ' Starts no earlier than bar 1 because each test compares with the previous bar.
        For nRec = Math.Max(1, nStartRec) To nEndRec
            ' In a long regime, a signal fires when the low crosses from above to below the lower
            ' band, but only once more than nDelayBars bars have passed since the anchoring pivot;
            ' e.g. a pivot at bar 40 with delay 50 allows bar 91 onward.
            If abLong(nRec) And nRec - anPivotBar(nRec) > nDelayBars Then
                If afLow(nRec - 1) > afBandDown(nRec - 1) Then
                    If afLow(nRec) < afBandDown(nRec) Then
                        oSignals.AddSignalToPlot(enuSignals.CrossesIndicatorValueDown, nRec, afLow(nRec), enuPCDChartZone.PriceChart)
                    End If
                End If
            ElseIf Not abLong(nRec) And nRec - anPivotBar(nRec) > nDelayBars Then
                If afHigh(nRec - 1) < afBandUp(nRec - 1) Then
                    If afHigh(nRec) > afBandUp(nRec) Then
                        oSignals.AddSignalToPlot(enuSignals.CrossesIndicatorValueUp, nRec, afHigh(nRec), enuPCDChartZone.PriceChart)
                    End If
                End If
            End If
        Next

        ' Bands are drawn only when called from CreatePlot; CreateSignals passes Nothing for
        ' oPlot.
        If bPlot = True Then
            oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afBandDown, manLineColor(0), manLineStyle(0), manLineWidth(0))
            oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afBandUp, manLineColor(1), manLineStyle(1), manLineWidth(1))
        End If

    End Sub

End Class
