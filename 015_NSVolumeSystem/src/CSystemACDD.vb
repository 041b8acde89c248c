' Builds a divergence system on the accumulation-distribution series. It finds the series' zig-zag
' turning points, then passes the series, the closes, the provider's ArrTBO array and the zig and
' zag index arrays to the base class's GenericDivergence, which emits signals and draws when
' plotting. The provider must be a COTDPBase, because RunSignals casts it to reach ArrTBO.
' CreateSignals and CreatePlot share RunSignals and differ only in record range and the plot flag.
Imports System.Drawing
Imports CallaRo

Public Class CSystemACDD
    Inherits CallaRo.CSystemBase

    Public Sub New()
        Dim sDesc As String = "The Accumulation-Distribution Divergence system generates signals " & _
                              "based on the Accumulation-Distribution momentum indicator. " & _
                              "This indicator is a variation of the On Balance Volume indicator. " & _
                              "It attempts to validate price moves with accompanying increases in volume."
        ' The three named plot series line up with the three colours. The three-element style
        ' array is left at its default value.
        Dim asPlotSeries() As String = {"ACD", "Divergence", "Pivot Points"}
        Dim aclrDefaultLineColor() As System.Drawing.Color = {Color.Green, Color.Cyan, Color.DarkGray}
        Dim aenuDefaultLineStyle(2) As enuLineStyle
        Dim asParamName() As String = {"Zig Zag Percentage", _
                                       "Zig Zag Periods (min.)"}
        ' Both parameter types are left at their default value rather than being set per
        ' parameter.
        Dim aenuParamType(1) As enuParamType
        Dim afDefaultValue() As Single = {25, 5}
        Dim afOptStartValue() As Single = {15, 5}
        Dim afOptEndValue() As Single = {30, 11}
        Dim afOptStepValue() As Single = {5, 2}
        Dim abUseParam() As Boolean = {True, True}

        InitializeSystem(enuSystemClass.VolumeSystem)

        Call InitializeDescription("Accumulation-Distribution Divergence", "ACD-D", sDesc)

        Call InitializeDisplaySettings(3, asPlotSeries, aclrDefaultLineColor, aenuDefaultLineStyle, Nothing)

        Call InitializeParameters(2, asParamName, aenuParamType, afDefaultValue)

        Call InitializeOptimization(afOptStartValue, afOptEndValue, afOptStepValue, abUseParam)

    End Sub

    ''' <summary>
    ''' Returns the minimum zig-zag period plus one, ignoring the percentage. The default 5 gives 6,
    ''' and the optimization maximum 11 gives 12.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Return CInt(afMaxParm(1)) + 1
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
        Dim alZig() As Integer = Nothing
        Dim alZag() As Integer = Nothing

        ' Exits on an inverted range or a negative end. And evaluates both sides, which has no
        ' effect here because neither side does anything but compare.
        If Not ((lStartRec <= lEndRec) And lEndRec >= 0) Then Exit Sub
        If Not (oIndicators.indAccumDist(lStartRec, _
                                         lEndRec - lStartRec + 1, _
                                         oDP.ArrHigh(), _
                                         oDP.ArrLow(), _
                                         oDP.ArrClose(), _
                                         oDP.ArrVolume(), _
                                         afIndData)) Then Exit Sub
        ' The same series goes in as both inputs, with the first parameter (25 by default) as the
        ' percentage. alZig and alZag come back filled with the turning-point indices.
        If Not (oIndicators.indZigZagOld(lStartRec, _
                                         lEndRec - lStartRec + 1, _
                                         afIndData, _
                                         afIndData, _
                                         mafParamValue(0), _
                                         alZig, _
                                         alZag)) Then Exit Sub

        ' The two zeros and the minimum period (the second parameter) are positional arguments of
        ' GenericDivergence, and the series also serves as both range arrays. CType throws
        ' InvalidCastException if oDP is not a COTDPBase.
        Call GenericDivergence(lStartRec, lEndRec, afIndData, _
                               oDP.ArrClose(), _
                               CType(oDP, COTDPBase).ArrTBO, _
                               0, 0, _
                               CInt(mafParamValue(1)), _
                               alZig, _
                               alZag, _
                               bPlot, _
                               afIndData, afIndData, _
                               oSignals, _
                               oPlot, _
                               manLineColor, _
                               manLineStyle, _
                               manLineWidth)

        If bPlot Then
            ' The series itself is passed as both the lower and the upper range, so the scale
            ' follows the indicator values.
            oPlot.PlotFullScaleAuto(afIndData, afIndData)
            oPlot.PlotFullSignals(oSignals, afIndData, afIndData)
        End If

    End Sub

End Class
