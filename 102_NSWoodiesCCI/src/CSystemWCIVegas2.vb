' Defines a trading system that computes CCI over the price bars and emits Vegas signals when CCI,
' after crossing back inside an origin threshold, curves off an extreme and then breaks past it.
' The constructor registers three plot lines and four tunable parameters with display and
' optimization ranges. CreatePlot and CreateSignals both pass the current parameter values to the
' shared RunSignals routine: the first over every record with drawing on, the second over a
' requested range without a plot. RunSignals derives slope and curvature series from CCI, then
' walks the bars once, carrying window, extreme and curvature-run state from bar to bar.
Imports System.Drawing
Imports CallaRo

Public Class CSystemWCIVegas2
    Inherits CSystemBase

    Public Sub New()
        MyBase.New()

        InitializeSystem(enuSystemClass.customNS)

        InitializeDescription("Woodies Vegas", "WCI-Vegas", "The Vegas system generates signals upon a breakout from a rounding of the CCI.")

        Dim manLineColor() As Color = {Color.Black, Color.Green, Color.Red}
        Dim manLineStyle() As enuLineStyle = {0, 0, 0}
        Dim manLineWidth() As Short = {1, 1, 1}
        Dim manPlotType() As String = {"CCI", "Bullish Vegas", "Bearish Vegas"}
        InitializeDisplaySettings(3, manPlotType, manLineColor, manLineStyle, manLineWidth)

        Dim manParamName() As String = {"CCI Periods", "Origin Threshold", "Round Bars", "Lookback"}
        Dim menParamType() As enuParamType = {5, 0, 5, 5}
        ' Defaults in parameter order: 14 CCI periods, an origin threshold of 150, rounding runs
        ' longer than 3 bars, and a 15-bar window.
        Dim marDefaultValues() As Single = {14, 150, 3, 15}
        InitializeParameters(4, manParamName, menParamType, marDefaultValues)

        Dim marMinValue() As Single = {2, 2, 2, 2}
        Dim marMaxValue() As Single = {100, 300, 100, 100}
        InitializeParameterDisplaySettings(marMinValue, marMaxValue)

        Dim marMinValueOpt() As Single = {2, 2, 2, 2}
        Dim marMaxValueOpt() As Single = {100, 300, 100, 100}
        Dim marIncrementOpt() As Single = {1, 1, 1, 1}
        ' All four parameters start excluded from optimization.
        Dim manStatus() As Boolean = {False, False, False, False}
        InitializeOptimization(marMinValueOpt, marMaxValueOpt, marIncrementOpt, manStatus)
    End Sub

    Public Overrides Sub CreatePlot(oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase)
        ' Covers every record from 0 and draws. Parameter values are rounded to whole numbers with
        ' CInt, including the threshold.
        RunSignals(0, oDP.NumRec, CInt(ParameterValue(0)), CInt(ParameterValue(1)), CInt(ParameterValue(2)), CInt(ParameterValue(3)), oDP, oSignals, oIndicators, oPlot, True, manLineColor, manLineStyle, manLineWidth)
    End Sub

    Public Overrides Sub CreateSignals(nStartRec As Integer, nEndRec As Integer, oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase)
        ' Same computation without a plot. Signals are added only for bars from nStartRec + 2 ×
        ' CCI periods up to nEndRec - 1.
        RunSignals(nStartRec, nEndRec, CInt(ParameterValue(0)), CInt(ParameterValue(1)), CInt(ParameterValue(2)), CInt(ParameterValue(3)), oDP, oSignals, oIndicators, Nothing, False, manLineColor, manLineStyle, manLineWidth)
    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
        ' Warmup is the largest CCI period tried, narrowed from Single to Integer on return.
        Return afMaxParam(0)
    End Function

    ''' <summary>
    ''' Signals are checked at the top of each bar against state left by earlier bars, so a break is
    ''' measured against the extreme recorded before the current bar updates it.
    ''' </summary>
    Private Shared Sub RunSignals(nStartRec As Integer, nEndRec As Integer,
                                  nCCIPeriods As Integer, fOriginThreshold As Single, nRoundBars As Integer, nLookback As Integer,
                                  oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase,
                                  bPlot As Boolean,
                                  anColor() As Integer, anStyle() As enuLineStyle, anWidth() As Short)
        Dim fHighestHistMin(nEndRec) As Single
        Dim fLowestHistMin(nEndRec) As Single

        ' The ±threshold levels and their text labels for the custom scale lines; the labels come
        ' from implicit Single-to-String conversion.
        Dim naRoundingThreshold() As Single = {fOriginThreshold, -fOriginThreshold}
        Dim nsThresholdLabel() As String = {fOriginThreshold, -fOriginThreshold}

        Dim nTrendDuration As Integer
        Dim nRoundPriceBar As Integer

        Dim bOriginReached As Boolean

        Dim fWCI() As Single
        Dim fWCISlope(nEndRec) As Single
        Dim fWCIDivergence(nEndRec) As Single
        Dim nEndSignalSet As Integer

        Dim nRoundDuration As Integer
        Dim fRoundPrice As Single
        Dim nRoundBegin As Integer
        Dim nRoundEnd As Integer
        Dim nRoundPivot As Integer

        nEndSignalSet = nEndRec - nStartRec

        ' CCI is computed from nStartRec for nEndSignalSet records into fWCI; if the call fails,
        ' no signals or plot are produced.
        If oIndicators.indCCI(nStartRec, nEndSignalSet, oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), nCCIPeriods, fWCI) = False Then Exit Sub

        nTrendDuration = 0
        fRoundPrice = 0
        nRoundPriceBar = 0

        Dim pMin As Integer
        Dim pMax As Integer

        ' Skips two CCI lengths so both difference series have history. With nStartRec 0 and 14
        ' periods, analysis starts at bar 28.
        pMin = nStartRec + (2 * nCCIPeriods)

        ' Grows the arrays so the zeroing loop can index up to pMin - 1 even when the range is
        ' shorter than the warmup.
        If pMin > fWCI.GetLength(0) Then ReDim Preserve fWCI(pMin - 1)
        If pMin > fWCISlope.GetLength(0) Then ReDim Preserve fWCISlope(pMin - 1)
        If pMin > fWCIDivergence.GetLength(0) Then ReDim Preserve fWCIDivergence(pMin - 1)

        For pMax = 0 To (pMin - 1)
            fWCI(pMax) = 0.0
            fWCISlope(pMax) = 0
            fWCIDivergence(pMax) = 0
        Next

        ' Slope is the first difference of CCI and divergence the second difference, i.e.
        ' curvature. The high/low buffers every plot call receives are seeded at 300 and -300.
        For pMax = pMin To nEndRec - 1
            fLowestHistMin(pMax) = 300
            fHighestHistMin(pMax) = -300

            fWCISlope(pMax) = fWCI(pMax) - fWCI(pMax - 1)
            fWCIDivergence(pMax) = fWCISlope(pMax) - fWCISlope(pMax - 1)
        Next

        For pMax = pMin To nEndRec - 1
            Dim bRoundLong As Boolean
            Dim bRoundShort As Boolean

            ' The break must come after CCI has moved back off its extreme, after a curvature run
            ' longer than nRoundBars, and inside an open window. A break below the low of the window
            ' opened from +threshold is bearish, and a break above the high of the mirror window bullish.
            bRoundLong = (bOriginReached And nRoundDuration > nRoundBars) And (fWCI(pMax) < fRoundPrice) And (nTrendDuration > 0)
            bRoundShort = (bOriginReached And nRoundDuration > nRoundBars) And (fWCI(pMax) > fRoundPrice) And (nTrendDuration < 0)

            If bRoundLong = True Then
                ' A window opened from +threshold yields VegS, drawn in the third colour.
                ' Resetting nTrendDuration closes the window, so one crossing gives at most one
                ' signal.
                oSignals.AddSignal(enuSignals.VegS, pMax)
                If bPlot = True Then
                    oSignals.AddSignalToPlot(enuSignals.VegS, pMax, 0, enuPCDChartZone.czSystem)
                    ' Draws a level at the broken extreme from just before the start of the
                    ' longest curvature run to the signal bar.
                    oPlot.PlotFullLine(nRoundEnd - 1, fRoundPrice, pMax, fRoundPrice, anColor(2), anStyle(2), anWidth(2), fHighestHistMin, fLowestHistMin)
                End If
                nTrendDuration = 0
            ElseIf bRoundShort = True Then
                oSignals.AddSignal(enuSignals.VegB, pMax)
                If bPlot = True Then
                    oSignals.AddSignalToPlot(enuSignals.VegB, pMax, 0, enuPCDChartZone.czSystem)
                    oPlot.PlotFullLine(nRoundEnd - 1, fRoundPrice, pMax, fRoundPrice, anColor(1), anStyle(1), anWidth(1), fHighestHistMin, fLowestHistMin)
                End If
                nTrendDuration = 0
            End If

            ' A cross from above +threshold to below it opens a window of nLookback bars, with the
            ' extreme starting at the threshold and curvature counters cleared. The -threshold
            ' cross mirrors this with a negative count.
            If fWCI(pMax) < fOriginThreshold And fWCI(pMax - 1) > fOriginThreshold Then
                nTrendDuration = nLookback
                fRoundPrice = fOriginThreshold
                nRoundBegin = 0 : nRoundDuration = 0 : nRoundPivot = pMax
            ElseIf fWCI(pMax) > -fOriginThreshold And fWCI(pMax - 1) < -fOriginThreshold Then
                nTrendDuration = -nLookback
                fRoundPrice = -fOriginThreshold
                nRoundBegin = 0 : nRoundDuration = 0 : nRoundPivot = pMax
            ElseIf nTrendDuration > 0 And fWCI(pMax) < fOriginThreshold Then
                nTrendDuration = nTrendDuration - 1
            ElseIf nTrendDuration < 0 And fWCI(pMax) > -fOriginThreshold Then
                nTrendDuration = nTrendDuration + 1
            Else
                nTrendDuration = 0
            End If

            ' A curvature sign change between consecutive bars starts a new run here; a zero
            ' product continues the run. Example: after a flip at bar 40, same-sign bars 41 to 44
            ' bring nRoundBegin to 4, passing nRoundBars 3.
            If fWCIDivergence(pMax) * fWCIDivergence(pMax - 1) < 0 Then
                nRoundBegin = 0
                nRoundPivot = pMax
            Else
                nRoundBegin = nRoundBegin + 1
            End If

            ' nRoundDuration keeps the longest run since the window opened, and nRoundEnd the bar
            ' where that run began.
            If nRoundBegin > nRoundDuration Then
                nRoundDuration = nRoundBegin
                nRoundEnd = nRoundPivot
            End If

            ' fRoundPrice tracks the running CCI low in a positive window (high in a negative
            ' one). bOriginReached turns on once CCI moves back off that extreme, and off at a new
            ' extreme. Example with threshold 150: CCI 160 then 140 opens the window and sets the
            ' low to 140; 120 lowers it; 130 sets the flag; 110 then breaks 120 and signals if the
            ' run qualifies.
            If nTrendDuration > 0 Then
                If fWCI(pMax) > fRoundPrice Then bOriginReached = True
                If fWCI(pMax) < fRoundPrice Then
                    fRoundPrice = fWCI(pMax)
                    nRoundPriceBar = pMax
                    bOriginReached = False
                End If
            ElseIf nTrendDuration < 0 Then
                If fWCI(pMax) < fRoundPrice Then bOriginReached = True
                If fWCI(pMax) > fRoundPrice Then
                    fRoundPrice = fWCI(pMax)
                    nRoundPriceBar = pMax
                    bOriginReached = False
                End If
            End If

            ' Crossing the zero line ends the window early.
            If nTrendDuration > 0 And fWCI(pMax) < 0 Then nTrendDuration = 0
            If nTrendDuration < 0 And fWCI(pMax) > 0 Then nTrendDuration = 0

            ' A closed window carries no extreme or bar forward.
            If nTrendDuration = 0 Then
                fRoundPrice = 0
                nRoundPriceBar = 0
            End If
        Next

        If bPlot = True Then
            ' Clamping to ±300 happens only after the signal pass and only when plotting, so
            ' signals use unclamped CCI.
            For pMax = 0 To nEndRec - 1
                If fWCI(pMax) > 300 Then fWCI(pMax) = 300
                If fWCI(pMax) < -300 Then fWCI(pMax) = -300
            Next
            oPlot.PlotFullScaleAuto(fHighestHistMin, fLowestHistMin)
            oPlot.PlotFullScaleCustom(2, naRoundingThreshold, nsThresholdLabel, fHighestHistMin, fLowestHistMin, False, 3)
            oPlot.PlotFullSignals(oSignals, fHighestHistMin, fLowestHistMin)
            ' The CCI line starts at pMin, skipping the zeroed warmup bars.
            oPlot.PlotFullIndicator(pMin, oDP.NumRec - 1, fWCI, anColor(0), anStyle(0), anWidth(0), fHighestHistMin, fLowestHistMin)
        End If

    End Sub

End Class
