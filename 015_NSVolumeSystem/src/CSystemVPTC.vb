' Builds a crossover system on the volume price trend. RunSignals computes that indicator from
' close and volume with its own period, then takes a short and a long simple moving average of it
' starting that many records later. It passes both averages to the base class's CrossoverSignals,
' with no bounds or volume. The warm-up therefore adds the indicator period to the longer average
' period. The constructor registers three parameters and two plot lines, and CreatePlot runs every
' record with drawing while CreateSignals runs the requested range.
Imports CallaRo

Public Class CSystemVPTC
    Inherits CallaRo.CSystemBase

    Public Sub New()
        Dim sDesc As String = "The Volume Price Trend Crossover system generates signals when the shorter " & _
                              "moving average of the Volume Price Trend indicator crosses its longer one."
        ' Index 0 is the shorter average, index 1 the longer, as RunSignals plots them.
        Dim aclrDefaultLineColor() As System.Drawing.Color = {Color.Green, Color.DarkGray}
        Dim aenuDefaultLineStyle() As enuLineStyle = {enuLineStyle.Solid, enuLineStyle.Dot}
        Dim asParamName() As String = {"Indicator Period", _
                                       "Shorter Mov Avg Period", _
                                       "Longer Mov Avg Period"}
        Dim aenuParamType() As enuParamType = {enuParamType.PositiveInteger, _
                                               enuParamType.PositiveInteger, _
                                               enuParamType.PositiveInteger}
        ' Parameter 0 is the indicator period, and parameters 1 and 2 are the shorter and longer
        ' averages. Their optimization ranges, 3..15 and 20..50, never overlap.
        Dim afDefaultValue() As Single = {10, 9, 35}
        Dim afOptStartValue() As Single = {5, 3, 20}
        Dim afOptEndValue() As Single = {20, 15, 50}
        Dim afOptStepValue() As Single = {5, 3, 5}
        Dim abUseParam() As Boolean = {True, True, True}

        InitializeSystem(enuSystemClass.VolumeSystem)
        Call InitializeDescription("Volume Price Trend - Crossover", "VPT-C", sDesc)
        Call InitializeDisplaySettings(2, Nothing, aclrDefaultLineColor, aenuDefaultLineStyle, Nothing)
        Call InitializeParameters(3, asParamName, aenuParamType, afDefaultValue)
        Call InitializeOptimization(afOptStartValue, afOptEndValue, afOptStepValue, abUseParam)
    End Sub

    ''' <summary>
    ''' Returns the longer average period plus the indicator period, so the optimization maxima 20,
    ''' 15 and 50 give 70. This is one more than the lWarmupPeriod that RunSignals computes for the
    ''' same values.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Return Math.Max(CInt(afMaxParm(1)), CInt(afMaxParm(2))) + CInt(afMaxParm(0))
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
        Dim afRng() As Single
        Dim afRng2() As Single
        Dim lWarmupPeriod As Integer
        Dim lRecCnt As Integer

        If (lEndRec < lStartRec) Then Exit Sub
        ' A shorter period that is not below the longer one, for example 35 and 35, produces no
        ' signals.
        If mafParamValue(1) >= mafParamValue(2) Then Exit Sub

        ' With defaults 10, 9 and 35 this is 35 + 10 - 1 = 44. From lStartRec 0, signals begin at
        ' record 44, so at least 45 records are needed.
        lWarmupPeriod = Math.Max(CInt(mafParamValue(1)), CInt(mafParamValue(2))) + CInt(mafParamValue(0)) - 1
        If (lStartRec + lWarmupPeriod > lEndRec) Then Exit Sub
        lRecCnt = (lEndRec - lStartRec) + 1
        If Not (oIndicators.indVolumePriceTrend(lStartRec, _
                                                 lRecCnt, _
                                                 oDP.ArrClose(), _
                                                 oDP.ArrVolume(), _
                                                 CInt(mafParamValue(0)), _
                                                 afIndData)) Then Exit Sub
        ' The averages skip the first indicator-period records, so start 0 and end 99 give records
        ' 10..99, which is 90 records. The guard above keeps this count at least the longer
        ' period, because lRecCnt is then at least the longer period plus the indicator period.
        If Not (oIndicators.indSimpleMovAvg(lStartRec + CInt(mafParamValue(0)), _
                                            lRecCnt - CInt(mafParamValue(0)), _
                                            afIndData, _
                                            CInt(mafParamValue(1)), _
                                            afIndData1)) Then Exit Sub
        If Not (oIndicators.indSimpleMovAvg(lStartRec + CInt(mafParamValue(0)), _
                                            lRecCnt - CInt(mafParamValue(0)), _
                                            afIndData, _
                                            CInt(mafParamValue(2)), _
                                            afIndData2)) Then Exit Sub

        ' A plain crossover: only the start record and the two averages are passed.
        Call CrossoverSignals(lStartRec + lWarmupPeriod, lEndRec, afIndData1, afIndData2, oSignals)

        If bPlot Then

            ' Envelopes over the whole window give one scale for both averages and the signals.
            afRng = oIndicators.indMinArray(lStartRec, lRecCnt, afIndData1, afIndData2)
            afRng2 = oIndicators.indMaxArray(lStartRec, lRecCnt, afIndData1, afIndData2)

            oPlot.PlotFullScaleAuto(afRng, afRng2)
            ' The lines draw from the signal start, the same record CrossoverSignals begins at.
            oPlot.PlotFullIndicator(lStartRec + lWarmupPeriod, lEndRec, _
                                    afIndData1, _
                                    manLineColor(0), manLineStyle(0), manLineWidth(0), _
                                    afRng, afRng2)
            oPlot.PlotFullIndicator(lStartRec + lWarmupPeriod, lEndRec, _
                                    afIndData2, _
                                    manLineColor(1), manLineStyle(1), manLineWidth(1), _
                                    afRng, afRng2)
            oPlot.PlotFullSignals(oSignals, afRng, afRng2)

        End If

    End Sub

End Class
