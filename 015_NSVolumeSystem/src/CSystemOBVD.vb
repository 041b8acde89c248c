' Builds a divergence system on on-balance volume. RunSignals computes the indicator from close
' and volume over the requested window and finds its zig-zag turning points. It then passes the
' series, the closes, the provider's ArrTBO array and the zig and zag indices to the base class's
' GenericDivergence, which emits signals and draws when plotting. The provider must be a COTDPBase
' because of the cast that reaches ArrTBO. CreatePlot runs all records with drawing, while
' CreateSignals runs only the requested range.
Imports System.Drawing
Imports CallaRo

Public Class CSystemOBVD
    Inherits CallaRo.CSystemBase

    Public Sub New()
        Dim sDesc As String = "The On Balance Volume indicator was developed by Joseph Granville. " & _
                              "It is a cumulative indicator that relates price to volume. " & _
                              "The OBV-D system fires in the direction of the indicator when " & _
                              "it diverges from price direction."
        Dim asPlotSeries() As String = {"OBV", "Divergence", "Pivot Points"}
        Dim aclrDefaultLineColor() As System.Drawing.Color = {Color.Green, Color.Cyan, Color.DarkGray}
        Dim aenuDefaultLineStyle(2) As enuLineStyle
        Dim asParamName() As String = {"Zig Zag Percentage", _
                                       "Zig Zag Periods (min.)"}
        Dim aenuParamType() As enuParamType = {enuParamType.None, _
                                               enuParamType.PositiveInteger}
        Dim afDefaultValue() As Single = {25, 5}
        Dim afOptStartValue() As Single = {15, 3}
        Dim afOptEndValue() As Single = {35, 7}
        Dim afOptStepValue() As Single = {5, 2}
        ' The percentage is marked not to be optimized, so only the minimum period varies, over 3,
        ' 5 and 7.
        Dim abUseParam() As Boolean = {False, True}

        InitializeSystem(enuSystemClass.TrendSystem)

        Call InitializeDescription("On Balance Volume - Divergence", "OBV-D", sDesc)

        Call InitializeDisplaySettings(3, asPlotSeries, aclrDefaultLineColor, aenuDefaultLineStyle, Nothing)

        Call InitializeParameters(2, asParamName, aenuParamType, afDefaultValue)

        Call InitializeOptimization(afOptStartValue, afOptEndValue, afOptStepValue, abUseParam)

    End Sub

    ''' <summary>
    ''' Returns the minimum zig-zag period alone, with no extra record added. The default 5 gives 5,
    ''' and the optimization maximum 7 gives 7.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Return CInt(afMaxParm(1))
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
        Dim lRecCnt As Integer

        ' Inverted or negative ranges exit before any indicator is computed.
        If lStartRec > lEndRec Then Exit Sub
        If (lEndRec < 0) Or (lStartRec < 0) Then Exit Sub
        lRecCnt = lEndRec - lStartRec + 1
        ' The series is computed over the window lStartRec..lEndRec only, not from record 0.
        If Not (oIndicators.indOnBalanceVol(lStartRec, _
                                             lRecCnt, _
                                             oDP.ArrClose(), _
                                             oDP.ArrVolume(), _
                                             afIndData)) Then Exit Sub
        ' The series goes in as both inputs, with the percentage parameter (25 by default). alZig
        ' and alZag return the turning-point indices that GenericDivergence reads next.
        If Not (oIndicators.indZigZagOld(lStartRec, lRecCnt, afIndData, afIndData, mafParamValue(0), alZig, alZag)) Then Exit Sub

        ' The zeros and the minimum period are positional arguments, and the series doubles as
        ' both range arrays. CType throws InvalidCastException if oDP is not a COTDPBase.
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
            ' The series itself is used as both the lower and the upper range for the scale.
            oPlot.PlotFullScaleAuto(afIndData, afIndData)
            oPlot.PlotFullSignals(oSignals, afIndData, afIndData)
        End If

    End Sub

End Class
