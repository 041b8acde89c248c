' Builds a trading system that computes an accumulation-distribution series from high, low, close
' and volume. It then takes a short and a long simple moving average of that series and passes
' both, with the bound percentage and the volume array, to the base class's
' CrossoverSignalsWithBounds. The constructor registers the description, two plot lines, three
' parameters and the optimization ranges with the base class, which later fills the mafParamValue
' and line arrays read here. CreateSignals and CreatePlot both lead into RunSignals, and only
' CreatePlot covers every record and draws.
Imports System.Drawing
Imports CallaRo

Public Class CSystemACDC
    Inherits CallaRo.CSystemBase

    Public Sub New()
        Dim sDesc As String = "The Accumulation-Distribution Crossover system generates signals " & _
                              "based on the Accumulation-Distribution momentum indicator. " & _
                              "This indicator is a variation of the On Balance Volume indicator. " & _
                              "It attempts to validate price moves with accompanying increases in volume."
        ' Element 0 styles the shorter average and element 1 the longer, matching the manLineColor
        ' and manLineStyle indices RunSignals plots with.
        Dim aclrDefaultLineColor() As System.Drawing.Color = {Color.Green, Color.DarkGray}
        Dim aenuDefaultLineStyle() As enuLineStyle = {enuLineStyle.Solid, enuLineStyle.Dot}
        Dim asParamName() As String = {"Shorter Mov Avg Period", _
                                       "Longer Mov Avg Period", _
                                       "Upper/Lower Bound %"}
        Dim aenuParamType() As enuParamType = {enuParamType.PositiveInteger, _
                                               enuParamType.PositiveInteger, _
                                               enuParamType.None}
        ' Defaults and the optimization start, end and step values are parallel arrays indexed
        ' like asParamName. The short range 3..15 never reaches the long range 20..50, so
        ' optimization alone never trips the short >= long exit in RunSignals.
        Dim afDefaultValue() As Single = {9, 35, 50}
        Dim afOptStartValue() As Single = {3, 20, 30}
        Dim afOptEndValue() As Single = {15, 50, 60}
        Dim afOptStepValue() As Single = {3, 5, 10}
        Dim abUseParam() As Boolean = {True, True, True}

        InitializeSystem(enuSystemClass.VolumeSystem)

        Call InitializeDescription("Accumulation-Distribution Crossover", "ACD-C", sDesc)

        Call InitializeDisplaySettings(2, Nothing, aclrDefaultLineColor, aenuDefaultLineStyle, Nothing)

        Call InitializeParameters(3, asParamName, aenuParamType, afDefaultValue)

        Call InitializeOptimization(afOptStartValue, afOptEndValue, afOptStepValue, abUseParam)

    End Sub

    ''' <summary>
    ''' Returns the larger of the two average periods and ignores the bound percentage, so the
    ''' optimization maxima 15 and 50 give 50.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Return Math.Max(CInt(afMaxParm(0)), CInt(afMaxParm(1)))
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, _
                                       ByVal lEndRec As Integer, _
                                       ByVal oDP As CNSDPBase, _
                                       ByVal oSignals As CSignalsBase, _
                                       ByVal oIndicators As CIndicatorLibBase)

        Call RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, _
                                    ByVal oSignals As CSignalsBase, _
                                    ByVal oIndicators As CIndicatorLibBase, _
                                    ByVal oPlot As CSystemPlotBase)

        ' Because this starts at record 0, lStartRec is 0 inside RunSignals, and there the plot
        ' start lWarmupPeriod equals the signal start lStartRec + lWarmupPeriod.
        Call RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

    End Sub

    Private Sub RunSignals(ByVal lStartRec As Integer, _
                           ByVal lEndRec As Integer, _
                           ByVal oDP As CNSDPBase, _
                           ByVal oSignals As IOTSignals, _
                           ByVal oIndicators As CIndicatorLibBase, _
                           ByVal oPlot As IOTSystemPlot, _
                           ByVal bPlot As Boolean)

        Dim afIndData() As Single = Nothing
        Dim afIndData1() As Single = Nothing
        Dim afIndData2() As Single = Nothing
        Dim lWarmupPeriod As Integer
        Dim lRecCnt As Integer

        If (lEndRec < lStartRec) Then Exit Sub
        ' Stops with oSignals untouched when the shorter period is not below the longer one, for
        ' example 35 and 35.
        If mafParamValue(0) >= mafParamValue(1) Then Exit Sub

        ' Gives the same value as WarmupPeriod for the current parameters. With defaults 9 and 35
        ' and lStartRec 0, signals start at record 35, so the run needs an lEndRec of at least 35.
        lWarmupPeriod = Math.Max(CInt(mafParamValue(0)), CInt(mafParamValue(1)))
        lRecCnt = lEndRec - lStartRec + 1
        If (lStartRec + lWarmupPeriod > lEndRec) Then Exit Sub

        ' Each indicator call returns False on failure, and the method then exits with no signals.
        ' The call fills afIndData, which is why the arrays start as Nothing.
        If Not (oIndicators.indAccumDist(lStartRec, _
                                         lRecCnt, _
                                         oDP.ArrHigh(), _
                                         oDP.ArrLow(), _
                                         oDP.ArrClose(), _
                                         oDP.ArrVolume(), _
                                         afIndData)) Then Exit Sub
        ' Both averages read the same accumulation-distribution series over the same
        ' lStartRec/lRecCnt window and differ only in period.
        If Not (oIndicators.indSimpleMovAvg(lStartRec, lRecCnt, afIndData, CInt(mafParamValue(0)), afIndData1)) Then Exit Sub
        If Not (oIndicators.indSimpleMovAvg(lStartRec, lRecCnt, afIndData, CInt(mafParamValue(1)), afIndData2)) Then Exit Sub

        ' The third parameter, 50 by default, is passed as the bound percentage alongside the
        ' volume array.
        Call CrossoverSignalsWithBounds(lStartRec + lWarmupPeriod, lEndRec, mafParamValue(2), afIndData1, afIndData2, oDP.ArrVolume(), oSignals)

        If bPlot Then

            ' The per-record lower and upper envelopes of the two averages are shared by both
            ' lines and the signal markers, so all three draw on one scale.
            Dim afRng() As Single = oIndicators.indMinArray(lStartRec, lRecCnt, afIndData1, afIndData2)
            Dim afRng2() As Single = oIndicators.indMaxArray(lStartRec, lRecCnt, afIndData1, afIndData2)

            oPlot.PlotFullScaleAuto(afRng, afRng2)
            oPlot.PlotFullIndicator(lWarmupPeriod, lEndRec, _
                                    afIndData1, _
                                    manLineColor(0), manLineStyle(0), manLineWidth(0), _
                                    afRng, afRng2)
            oPlot.PlotFullIndicator(lWarmupPeriod, lEndRec, _
                                    afIndData2, _
                                    manLineColor(1), manLineStyle(1), manLineWidth(1), _
                                    afRng, afRng2)
            oPlot.PlotFullSignals(oSignals, afRng, afRng2)

        End If

    End Sub

End Class
