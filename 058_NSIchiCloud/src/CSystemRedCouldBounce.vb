' Adds signals when price bounces off an ATR band around Span B. It buys while Span A is below
' Span B and sells while it is above, the opposite pairing to the Span A bounce. RunSignals reads
' both spans from CIchiCloud and builds the band from the bar's ATR times the multiple. It then
' records per bar how far the low sits above the band and the high below it. Look-back maxima of
' those distances feed the final scan, which also checks the previous and current bar.
Option Explicit On
Option Strict On
Imports CallaRo

Public Class CSystemRedCouldBounce
    Inherits CSystemBase

    ''' <summary>
    ''' The parameters and lines that RunSignals reads: 0 to 3 for CIchiCloud, 4 the ATR multiple of
    ''' the band, 5 the look-back; the two spans and the band's two edges.
    ''' </summary>
    Public Sub New()
        Dim sDescription As String = "The Ichimoku Red Cloud Bounce system fires when price bounces off Span B, with Span A below Span B for a buy and above it for a sell."
        Dim asDataSeriesNames() As String = {"Span A", "Span B", "Upper Band", "Lower Band"}
        Dim anColors() As System.Drawing.Color = {Drawing.Color.Green, Drawing.Color.Red, Drawing.Color.Gray, Drawing.Color.Gray}
        Dim anLineStyle(3) As CallaRo.enuLineStyle
        Dim anLineWidth() As Short = {1, 1, 1, 1}
        Dim asLabels() As String = {"Conversion Periods", "Base Periods", "Span B Periods", "Lead Shift", "ATR Multiple", "Look Back"}
        Dim alParamType() As enuParamType = {enuParamType.Integer, enuParamType.Integer, enuParamType.Integer, enuParamType.Integer, enuParamType.Numeric, enuParamType.Integer}
        Dim afDefault() As Single = {9, 26, 52, 26, 0.5, 5}
        Dim afMin() As Single = {1, 2, 2, 0, 0, 1}
        Dim afMax() As Single = {100, 100, 200, 100, 5, 50}
        Dim afStep() As Single = {1, 1, 1, 1, 0.25, 1}
        Dim abOptimize(5) As Boolean

        InitializeSystem(enuSystemClass.LongShortClass)
        InitializeDescription("ICM - Red Cloud Bounce", "IC-RB", sDescription)
        InitializeDisplaySettings(asDataSeriesNames.Length, asDataSeriesNames, anColors, anLineStyle, anLineWidth)
        InitializeParameters(asLabels.Length, asLabels, alParamType, afDefault)
        InitializeOptimization(afMin, afMax, afStep, abOptimize)
    End Sub

    ''' <summary>
    ''' The warm-up is the largest of the look-back and the four Ichimoku periods, 52 with the
    ''' defaults.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Return Math.Max(CInt(ParameterValue(5)), Math.Max(CInt(ParameterValue(0)), Math.Max(CInt(ParameterValue(1)), Math.Max(CInt(ParameterValue(2)), CInt(ParameterValue(3))))))
    End Function


    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        Call RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        Call RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
    End Sub

    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As IOTSignals, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As IOTSystemPlot, ByVal bPlot As Boolean)
        Dim lCnt As Integer
        Dim bNeedMoreData As Boolean
        Dim afMovAvg() As Single
        Dim aLow() As Single
        Dim aHigh() As Single
        Dim fATR As Single
        Dim oIchi As New CIchiCloud
        Dim afSpanA() As Single
        Dim afSpanB() As Single
        Dim afLowLimit() As Single
        Dim afHighLimit() As Single
        Dim afTop() As Single
        Dim afBot() As Single
        Dim afUpperCloudLimit() As Single
        Dim afLowerCloudLimit() As Single


        ' An inverted range, or one ending before bar 0, adds nothing.
        If lStartRec > lEndRec OrElse lEndRec < 0 Then Exit Sub

        oIchi.ParameterValue(0) = CInt(ParameterValue(0))
        oIchi.ParameterValue(1) = CInt(ParameterValue(1))
        oIchi.ParameterValue(2) = CInt(ParameterValue(2))
        oIchi.ParameterValue(3) = CInt(ParameterValue(3))

        ReDim afSpanA(oDP.NumRec - 1)
        ReDim afSpanB(oDP.NumRec - 1)
        ReDim afTop(oDP.NumRec - 1)
        ReDim afBot(oDP.NumRec - 1)
        ReDim afHighLimit(oDP.NumRec - 1)
        ReDim afLowLimit(oDP.NumRec - 1)
        ReDim afUpperCloudLimit(oDP.NumRec - 1)
        ReDim afLowerCloudLimit(oDP.NumRec - 1)

        ' The first output array is treated as Span A and the second as Span B; a failed
        ' calculation ends the run with no signals.
        If oIchi.GetEntryFilterData(oDP, oIndicators, afSpanA, afSpanB, bNeedMoreData) = False Then Exit Sub

        ' afMovAvg holds the close series, the price tested against the band.
        afMovAvg = oDP.ArrClose
        aLow = oDP.ArrLow
        aHigh = oDP.ArrHigh

        ' Filled from bar 0 so the look-back and the previous-bar tests have data. With Span B at
        ' 50, ATR 4 and multiple 0.5, the band is 48 to 52; a low of 53 gives afTop 1, and a high
        ' of 46 gives afBot 2.
        For lCnt = 0 To lEndRec
            fATR = oDP.ATR(lCnt) * ParameterValue(4)
            afHighLimit(lCnt) = afSpanB(lCnt) + fATR
            afLowLimit(lCnt) = afSpanB(lCnt) - fATR

            afTop(lCnt) = aLow(lCnt) - afHighLimit(lCnt)
            afBot(lCnt) = afLowLimit(lCnt) - aHigh(lCnt)
        Next

        If bPlot = True Then
            oPlot.PlotPriceIndicator(lStartRec, lEndRec, afSpanA, manLineColor(0), manLineStyle(0), manLineWidth(0))
            oPlot.PlotPriceIndicator(lStartRec, lEndRec, afSpanB, manLineColor(1), manLineStyle(1), manLineWidth(1))
            oPlot.PlotPriceIndicator(lStartRec, lEndRec, afHighLimit, manLineColor(2), manLineStyle(2), manLineWidth(2))
            oPlot.PlotPriceIndicator(lStartRec, lEndRec, afLowLimit, manLineColor(3), manLineStyle(3), manLineWidth(3))
        End If


        ' A positive highest afTop means at least one look-back bar had its low above the band; a
        ' positive highest afBot, that at least one had its high below it.
        If oIndicators.indHighestHigh(0, oDP.NumRec, afTop, CInt(ParameterValue(5)), afUpperCloudLimit) = False Then Exit Sub
        If oIndicators.indHighestHigh(0, oDP.NumRec, afBot, CInt(ParameterValue(5)), afLowerCloudLimit) = False Then Exit Sub

        ' Starts at bar 1 or later because each test reads the previous bar; this bar's ATR times
        ' the multiple is also applied to the previous bar's Span B.
        For lCnt = Math.Max(1, lStartRec) To lEndRec
            fATR = oDP.ATR(lCnt) * ParameterValue(4)
            ' A buy requires Span A below Span B and price rising out of the upper edge. Either
            ' price was recently above the band, the previous close was at or under the previous
            ' edge and the close is now over it; or the previous low was above the previous edge,
            ' this low dips to the edge, and the close stays above it. AndAlso binds before
            ' OrElse.
            If afSpanA(lCnt) < afSpanB(lCnt) Then
                If ((afUpperCloudLimit(lCnt) > 0) AndAlso (afMovAvg(lCnt - 1) <= (afSpanB(lCnt - 1) + fATR)) AndAlso (afMovAvg(lCnt) > afHighLimit(lCnt))) OrElse
                    (aLow(lCnt - 1) > (afSpanB(lCnt - 1) + fATR)) AndAlso (aLow(lCnt) <= afHighLimit(lCnt)) AndAlso (afMovAvg(lCnt) > afHighLimit(lCnt)) Then
                    ' Buys pass this bar's Span B as the signal value; sells below pass Span A.
                    oSignals.AddSignalToPlot(enuSignals.InsBuy, lCnt, afSpanB(lCnt), enuPCDChartZone.PriceZone)
                End If
            ElseIf afSpanA(lCnt) > afSpanB(lCnt) Then
                If ((afLowerCloudLimit(lCnt) > 0) AndAlso (afMovAvg(lCnt - 1) >= (afSpanB(lCnt - 1) - fATR)) AndAlso (afMovAvg(lCnt) < afLowLimit(lCnt))) OrElse
                    (aHigh(lCnt - 1) < (afSpanB(lCnt - 1) - fATR)) AndAlso (aHigh(lCnt) >= afLowLimit(lCnt)) AndAlso (afMovAvg(lCnt) < afLowLimit(lCnt)) Then
                    oSignals.AddSignalToPlot(enuSignals.InsSell, lCnt, afSpanA(lCnt), enuPCDChartZone.PriceZone)
                End If
            End If
        Next
    End Sub

End Class
