' Builds a crossover system on on-balance volume. RunSignals computes the raw indicator from close
' and volume and takes one simple moving average of it. It passes the raw line, the average, the
' bound percentage and the volume to the base class's CrossoverSignalsWithBounds, so here the raw
' indicator itself is one of the two crossing lines. The constructor registers the parameters and
' two plot lines with the base class, which fills mafParamValue and the line arrays. CreatePlot
' runs the full record range with drawing, while CreateSignals runs only the requested range.
Imports System.Drawing
Imports CallaRo

Public Class CSystemOBVC
    Inherits CallaRo.CSystemBase

    Public Sub New()
        Dim sDesc As String = "The On Balance Volume indicator was developed by Joseph Granville. " & _
                              "It is a cumulative indicator that relates price to volume. " & _
                              "The OBV-C system fires when the indicator penetrates it's moving " & _
                              "average and exceeds the volume bound percentage."
        ' Index 0 draws the raw indicator and index 1 its moving average.
        Dim aclrDefaultLineColor() As System.Drawing.Color = {Color.Green, Color.DarkGray}
        Dim aenuDefaultLineStyle() As enuLineStyle = {enuLineStyle.Solid, enuLineStyle.Dot}
        Dim asParamName() As String = {"Mov Avg Periods", _
                                       "Upper/Lower Bound %"}
        Dim aenuParamType() As enuParamType = {enuParamType.PositiveInteger, _
                                               enuParamType.None}
        ' The second parameter is a bound percentage, 200 by default. Its optimization range of
        ' 150..200 in steps of 10 tries six values.
        Dim afDefaultValue() As Single = {35, 200}
        Dim afOptStartValue() As Single = {20, 150}
        Dim afOptEndValue() As Single = {55, 200}
        Dim afOptStepValue() As Single = {5, 10}
        Dim abUseParam() As Boolean = {True, True}

        InitializeSystem(enuSystemClass.TrendSystem)

        Call InitializeDescription("On Balance Volume - Crossover", "OBV-C", sDesc)

        Call InitializeDisplaySettings(2, Nothing, aclrDefaultLineColor, aenuDefaultLineStyle, Nothing)

        Call InitializeParameters(2, asParamName, aenuParamType, afDefaultValue)

        Call InitializeOptimization(afOptStartValue, afOptEndValue, afOptStepValue, abUseParam)

    End Sub

    ''' <summary>
    ''' Only the average period counts, so the optimization maximum 55 gives 55.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Return CInt(afMaxParm(0))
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
        Dim afIndData1() As Single = Nothing
        Dim afIndData2() As Single = Nothing
        Dim lStartTrade As Integer
        Dim lRecCnt As Integer

        ' Negative indices or an inverted range end the run with no signals.
        If (lEndRec < 0) Or (lStartRec < 0) Then Exit Sub
        If lEndRec < lStartRec Then Exit Sub
        ' The first tradable record is the average period past lStartRec, where the average is
        ' built from. With period 35 and start 0, it is 35.
        lStartTrade = lStartRec + CInt(mafParamValue(0))
        ' Nothing is computed unless the window holds more records than one full average period.
        If lStartTrade > lEndRec Then Exit Sub
        lRecCnt = (lEndRec - lStartRec) + 1
        ' Computed from record 0 through lEndRec, a count of lEndRec + 1, whatever lStartRec is.
        ' For example, lStartRec 100 and lEndRec 199 still process 200 records.
        If Not (oIndicators.indOnBalanceVol(0, _
                                            lEndRec + 1, _
                                            oDP.ArrClose(), _
                                            oDP.ArrVolume(), _
                                            afIndData)) Then Exit Sub
        ' The average covers only the requested window, lRecCnt records starting at lStartRec.
        If Not (oIndicators.indSimpleMovAvg(lStartRec, lRecCnt, afIndData, CInt(mafParamValue(0)), afIndData1)) Then Exit Sub

        ' The raw line is the first series and its average the second, and signals start at
        ' lStartTrade.
        Call CrossoverSignalsWithBounds(lStartTrade, _
                                        lEndRec, _
                                        mafParamValue(1), _
                                        afIndData, _
                                        afIndData1, _
                                        oDP.ArrVolume(), _
                                        oSignals)

        If bPlot Then

            ' Envelopes of the raw line and its average give one shared scale for both lines and
            ' the signals.
            Dim afRng() As Single = oIndicators.indMinArray(lStartRec, lRecCnt, afIndData, afIndData1)
            Dim afRng2() As Single = oIndicators.indMaxArray(lStartRec, lRecCnt, afIndData, afIndData1)

            oPlot.PlotFullScaleAuto(afRng, afRng2)
            ' Both lines start at lStartTrade, the same record the signals start from.
            oPlot.PlotFullIndicator(lStartTrade, lEndRec, _
                                    afIndData, _
                                    manLineColor(0), manLineStyle(0), manLineWidth(0), _
                                    afRng, afRng2)
            oPlot.PlotFullIndicator(lStartTrade, lEndRec, _
                                    afIndData1, _
                                    manLineColor(1), manLineStyle(1), manLineWidth(1), _
                                    afRng, afRng2)
            oPlot.PlotFullSignals(oSignals, afRng, afRng2)

        End If

    End Sub

End Class
