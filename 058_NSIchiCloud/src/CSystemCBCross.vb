' Adds long and short signals when the conversion line and the base line change places. RunSignals
' computes both lines through CConversionLine and CBaseLine with this system's two periods,
' optionally plots them, and then scans bars for the crossing. CreateSignals scans the requested
' range without drawing; CreatePlot scans and draws every record.
Imports CallaRo

Public Class CSystemCBCross
    Inherits CSystemBase

    Public Sub New()
        Dim sDescription As String = "The Ichimoku Cross system fires when the Conversion Line Crosses the Base Line."
        Dim asDataSeriesNames() As String = {"Conversion Line", "Base Line"}
        Dim anColors() As System.Drawing.Color = {Drawing.Color.Blue, Drawing.Color.DarkRed}
        Dim anLineStyle(1) As CallaRo.enuLineStyle
        Dim anLineWidth() As Short = {1, 1}
        Dim asLabels() As String = {"Conversion Periods", "Base Periods"}
        Dim alParamType() As enuParamType = {enuParamType.Integer, enuParamType.Integer}
        Dim afDefault() As Single = {9, 26}
        Dim afMin() As Single = {1, 2}
        Dim afMax() As Single = {100, 100}
        Dim afStep() As Single = {1, 1}
        Dim abOptimize(1) As Boolean

        InitializeSystem(enuSystemClass.LongShortClass)
        InitializeDescription("ICM - CB Cross", "IC-X", sDescription)
        InitializeDisplaySettings(asDataSeriesNames.Length, asDataSeriesNames, anColors, anLineStyle, anLineWidth)
        InitializeParameters(asLabels.Length, asLabels, alParamType, afDefault)
        InitializeOptimization(afMin, afMax, afStep, abOptimize)
    End Sub

    ''' <summary>
    ''' The warm-up is the longer of the two periods: 26 with the defaults of 9 and 26.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Return Math.Max(CInt(ParameterValue(0)), CInt(ParameterValue(1)))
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
        Dim oConversionLine As New CConversionLine
        Dim oBaseLine As New CBaseLine
        Dim afConversionLine() As Single
        Dim afBaseLine() As Single


        ' An inverted range, or one ending before bar 0, adds nothing.
        If lStartRec > lEndRec OrElse lEndRec < 0 Then Exit Sub

        oConversionLine.ParameterValue(0) = CInt(ParameterValue(0))
        oBaseLine.ParameterValue(0) = CInt(ParameterValue(1))

        ReDim afConversionLine(oDP.NumRec - 1)
        ReDim afBaseLine(oDP.NumRec - 1)

        ' Each line object fills one array, passed as both output arguments; if either calculation
        ' fails, no signals are added.
        If oConversionLine.GetEntryFilterData(oDP, oIndicators, afConversionLine, afConversionLine, bNeedMoreData) = False Then Exit Sub
        If oBaseLine.GetEntryFilterData(oDP, oIndicators, afBaseLine, afBaseLine, bNeedMoreData) = False Then Exit Sub

        If bPlot = True Then
            oPlot.PlotPriceIndicator(lStartRec, lEndRec, afConversionLine, manLineColor(0), manLineStyle(0), manLineWidth(0))
            oPlot.PlotPriceIndicator(lStartRec, lEndRec, afBaseLine, manLineColor(1), manLineStyle(1), manLineWidth(1))
        End If

        ' The scan starts at bar 1 or later because each test reads the previous bar. A buy needs
        ' the conversion line strictly above the base line now and at or below it before; a sell
        ' needs the reverse. Lines that touch and then separate count as a crossing; lines that
        ' stay tied add nothing.
        For lCnt = Math.Max(1, lStartRec) To lEndRec
            If afConversionLine(lCnt) > afBaseLine(lCnt) AndAlso afConversionLine(lCnt - 1) <= afBaseLine(lCnt - 1) Then
                ' The value passed is the previous bar's base line for a buy and the previous
                ' bar's conversion line for a sell.
                oSignals.AddSignalToPlot(enuSignals.InsBuy, lCnt, afBaseLine(lCnt - 1), enuPCDChartZone.PriceZone)
            ElseIf afConversionLine(lCnt) < afBaseLine(lCnt) AndAlso afConversionLine(lCnt - 1) >= afBaseLine(lCnt - 1) Then
                oSignals.AddSignalToPlot(enuSignals.InsSell, lCnt, afConversionLine(lCnt - 1), enuPCDChartZone.PriceZone)
            End If
        Next
    End Sub

End Class
