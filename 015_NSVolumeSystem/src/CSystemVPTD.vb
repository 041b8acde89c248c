' Builds a trading system that computes the Volume Price Trend from close and volume, finds
' zig-zag pivots on that line, and passes both to a shared divergence routine that emits signals
' and can draw the divergence. The constructor registers the description, plot series, parameters
' and optimization ranges with the base class. CreateSignals and CreatePlot both run RunSignals,
' which reads the parameters by index from mafParamValue. Only the plot path passes a plot object,
' and it covers every record.
Imports System.Drawing
Imports CallaRo

''' <summary>
''' Divergence system comparing Volume Price Trend pivots with close prices.
''' </summary>
Public Class CSystemVPTD
    Inherits CallaRo.CSystemBase

    Public Sub New()
        Dim sDesc As String = "The Volume/Price Trend indicator is a momentum indicator, " & _
                              "with price change weighted by volume. " & _
                              "The VPT-D system fires in the direction of the indicator when " & _
                              "diverges from price direction."
        Dim asPlotSeries() As String = {"VPT", "Divergence", "Pivot Points"}
        Dim aclrDefaultLineColor() As System.Drawing.Color = {Color.Green, Color.Cyan, Color.DarkGray}
        ' Declares three elements, indices 0 to 2, which keep the enum's default value.
        Dim aenuDefaultLineStyle(2) As enuLineStyle
        Dim asParamName() As String = {"Indicator Period", _
                                       "Zig Zag Percentage", _
                                       "Zig Zag Periods (min.)"}
        ' Index 0 is the indicator period, 1 the zig-zag percentage, 2 the minimum periods between
        ' pivots.
        Dim aenuParamType() As enuParamType = {enuParamType.PositiveInteger, _
                                               enuParamType.None, _
                                               enuParamType.PositiveInteger}
        ' Defaults are period 51, zig-zag 25 and spacing 5, each inside its optimization range.
        Dim afDefaultValue() As Single = {51, 25, 5}
        Dim afOptStartValue() As Single = {31, 15, 5}
        ' The period is searched over 31, 41, 51 and 61, and the spacing over 5, 10 and 15.
        Dim afOptEndValue() As Single = {61, 35, 15}
        Dim afOptStepValue() As Single = {10, 5, 5}
        ' The zig-zag percentage is excluded from optimization and keeps its set value.
        Dim abUseParam() As Boolean = {True, False, True}

        Call InitializeSystem(enuSystemClass.EndSystem)

        Call InitializeDescription("Volume Price Trend - Divergence", "VPT-D", sDesc)

        ' The count 3 matches the three plot series, colors and styles above.
        Call InitializeDisplaySettings(3, asPlotSeries, aclrDefaultLineColor, aenuDefaultLineStyle, Nothing)

        ' The count 3 matches the three names, types and defaults.
        Call InitializeParameters(3, asParamName, aenuParamType, afDefaultValue)

        Call InitializeOptimization(afOptStartValue, afOptEndValue, afOptStepValue, abUseParam)

    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' The warmup is the indicator period alone; with the default it is 51.
        Return CInt(afMaxParm(0))
    End Function


    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, _
                                       ByVal lEndRec As Integer, _
                                       ByVal oDP As CNSDPBase, _
                                       ByVal oSignals As CSignalsBase, _
                                       ByVal oIndicators As CIndicatorLibBase)

        ' Passing Nothing with bPlot False skips the plotting block at the end of RunSignals.
        Call RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, _
                                    ByVal oSignals As CSignalsBase, _
                                    ByVal oIndicators As CIndicatorLibBase, _
                                    ByVal oPlot As CSystemPlotBase)

        ' Covers the full data set, records 0 through NumRec - 1.
        Call RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

    End Sub

    Private Sub RunSignals(ByVal lStartRec As Integer, _
                           ByVal lEndRec As Integer, _
                           ByVal oDP As CNSDPBase, _
                           ByVal oSignals As IOTSignals, _
                           ByVal oIndicators As CIndicatorLibBase, _
                           ByVal oPlot As IOTSystemPlot, _
                           ByVal bPlot As Boolean)

        ' These arrays start as Nothing and are read only after both indicator calls succeed.
        Dim afIndData() As Single = Nothing
        Dim alZig() As Integer = Nothing
        Dim alZag() As Integer = Nothing

        ' Exits on an empty range or a negative end record.
        If lStartRec > lEndRec Then Exit Sub
        ' Because the earlier check passed, a negative end means the whole range lies before the
        ' data.
        If (lEndRec < 0) Then Exit Sub
        ' The record count is lEndRec - lStartRec + 1, so records 10 to 19 give 10. If either
        ' indicator call returns False, the method ends without emitting any signal.
        If Not (oIndicators.indVolumePriceTrend(lStartRec, _
                                                 lEndRec - lStartRec + 1, _
                                                 oDP.ArrClose(), _
                                                 oDP.ArrVolume(), _
                                                 CInt(mafParamValue(0)), _
                                                 afIndData)) Then Exit Sub
        ' The single indicator line is used as both the high and the low input for the zig-zag.
        If Not (oIndicators.indZigZagOld(lStartRec, lEndRec - lStartRec + 1, afIndData, afIndData, mafParamValue(1), alZig, alZag)) Then Exit Sub

        ' ArrTBO requires oDP to be a COTDPBase; CType throws InvalidCastException otherwise.
        ' Index 2 gives the minimum pivot spacing.
        Call GenericDivergence(lStartRec, lEndRec, afIndData, _
                               oDP.ArrClose(), _
                               CType(oDP, COTDPBase).ArrTBO, _
                               0, 0, _
                               CInt(mafParamValue(2)), _
                               alZig, _
                               alZag, _
                               bPlot, _
                               afIndData, afIndData, _
                               oSignals, _
                               oPlot, _
                               manLineColor, _
                               manLineStyle, _
                               manLineWidth)

        ' oPlot is dereferenced only here, so the Nothing passed from CreateSignals is never used.
        If bPlot Then
            ' The indicator line serves as both scale arrays, so the axis fits the VPT values.
            oPlot.PlotFullScaleAuto(afIndData, afIndData)
            oPlot.PlotFullSignals(oSignals, afIndData, afIndData)
        End If

    End Sub

End Class
