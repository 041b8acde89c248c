' Computes MACD from closing prices, finds its peaks and troughs with a zigzag indicator, and
' passes those pivots with the closes to GenericDivergence. GenericDivergence compares the two
' series and adds signals. CreateSignals and CreatePlot both call RunSignals. Only the plot path
' (bPlot True) also draws a scale, the MACD line and the signals in the indicator window.
' Parameters are read from mafParamValue on every call, and all series are local to the call.
Imports CallaRo

Public Class CSystemMACD
    Inherits CallaRo.CSystemBase

    Public Sub New()
        Dim sDescr As String = "The MAC-D system generates buy and sell signals when the MACD diverges from price.  " & _
                               "Buy signals are generated when the price makes lower valleys while the MACD makes higher valleys.  " & _
                               "Sell signals are generated when the price makes higher peaks while the MACD makes lower peaks."
        Dim aoPltColors As Color() = {Color.DarkGray, Color.DarkGray, Color.Cyan}
        Dim aePltStyles(2) As enuLineStyle
        Dim asPltNames As String() = {"MACD", "Pivot Points", "Divergence"}
        Dim asParmLbls As String() = {"Fast Periods", "Slow Periods", "Indicator Slope", "Price Slope"}
        Dim aeParmTypes As enuParamType() = {enuParamType.lInteger, enuParamType.lInteger, enuParamType.Slope, enuParamType.Slope}
        Dim afDefVals As Single() = {12, 26, 0, 0}
        Dim afLVals As Single() = {4, 18, 0, 0}
        Dim afHVals As Single() = {20, 34, 1, 1}
        Dim afSVals As Single() = {4, 4, 1, 1}
        ' Only the fast and slow periods are optimized; the two slope parameters stay fixed and
        ' range only over 0 and 1.
        Dim abOptFlags As Boolean() = {True, True, False, False}

        InitializeSystem(enuSystemClass.Divergence)
        InitializeDescription("MACD Divergence", "MAC-D", sDescr)
        InitializeDisplaySettings(3, asPltNames, aoPltColors, aePltStyles)
        InitializeParameters(4, asParmLbls, aeParmTypes, afDefVals)
        InitializeOptimization(afLVals, afHVals, afSVals, abOptFlags)
    End Sub

    ''' <summary>
    ''' Warm-up is the larger of the maximum fast and slow periods; the slope parameters do not add
    ''' to it.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        If afMaxParm(0) >= afMaxParm(1) Then
            Return afMaxParm(0)
        Else
            Return afMaxParm(1)
        End If
    End Function

    Public Overrides Sub CreateSignals(lStartRec As Integer, _
                                       lEndRec As Integer, _
                                       oDP As CallaRo.CNSDPBase, _
                                       oSignals As CallaRo.CSignalsBase, _
                                       oIndicators As CallaRo.CIndicatorLibBase)
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
    End Sub

    Public Overrides Sub CreatePlot(oDP As CallaRo.CNSDPBase, _
                                    oSignals As CallaRo.CSignalsBase, _
                                    oIndicators As CallaRo.CIndicatorLibBase, _
                                    oPlot As CallaRo.CSystemPlotBase)
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
    End Sub

    Private Sub RunSignals(lStartRec As Integer, _
                           lEndRec As Integer, _
                           oDP As CallaRo.CNSDPBase, _
                           oSignals As CallaRo.CSignalsBase, _
                           oIndicators As CallaRo.CIndicatorLibBase, _
                           oPlot As CallaRo.CSystemPlotBase, _
                           bPlot As Boolean)
        Dim nFastPeriods As Integer                             'Number of MACD fast periods
        Dim nSlowPeriods As Integer                             'Number of MACD slow periods
        Dim nDiPeriods As Integer                               'Number of divergence peaks/troughs
        Dim nDivPeriods As Integer                              'Number of periods in the divergence
        Dim nNumRec As Integer
        Dim afIndic() As Single = Nothing
        Dim anPeaks() As Integer = Nothing
        Dim anTroughs() As Integer = Nothing
        Dim afPeakVal(3) As Single
        Dim asPeakLabel(3) As String
        Dim fBoost As Single
        Dim fMaxY As Single

        ' Parameter order is Fast Periods, Slow Periods, Indicator Slope, Price Slope, matching
        ' the constructor's labels.
        nFastPeriods = mafParamValue(0)
        nSlowPeriods = mafParamValue(1)
        nDiPeriods = mafParamValue(2)
        nDivPeriods = mafParamValue(3)

        nNumRec = lEndRec - lStartRec + 1
        fBoost = 25          'Add 25% to how much a peak/trough must exceed any previous peak/trough in order to be registered with the ZigZag indicator

        ' An empty range or a period below 1 returns before any indicator is computed, leaving no
        ' signals and no plot.
        If nNumRec <= 0 Or nFastPeriods < 1 Or nSlowPeriods < 1 Then Exit Sub

        If lEndRec < 0 Then Exit Sub
        If lStartRec < 0 Then Exit Sub
        If lStartRec > lEndRec Then Exit Sub

        ' afIndic is filled by reference; a failed computation ends the run with no signals.
        If Not oIndicators.indMACD(lStartRec, nNumRec, oDP.ArrClose, nFastPeriods, nSlowPeriods, afIndic) Then Exit Sub

        ' The zigzag runs over lStartRec to lEndRec, the range the MACD was computed over. The
        ' same array is passed as both input series.
        If Not oIndicators.indZigZagOld(lStartRec, nNumRec, afIndic, afIndic, fBoost, anPeaks, anTroughs) Then Exit Sub

        ' GenericDivergence receives the close and MACD series, the pivot index arrays and the
        ' line color, style and width arrays, and adds signals to oSignals. The plotting flag and
        ' oPlot are forwarded with them.
        GenericDivergence(lStartRec, lEndRec, nDiPeriods, nDivPeriods, anPeaks, anTroughs, oDP.ArrClose, afIndic, bPlot, Nothing, Nothing, manLineColor, manLineStyle, manLineWidth, 1, oDP, oSignals, oPlot)

        If bPlot Then
            Dim fMin As Single
            Dim nIndexShift As Integer

            ' The minimum is taken from the first valid MACD record onward, while the maximum
            ' scans the whole range. The two become the bottom and top of the scale, with blank
            ' labels.
            nIndexShift = GetStartIndex(afIndic)

            'Plot indicator windows scale

            fMin = oIndicators.indMin(lStartRec + nIndexShift, nNumRec - nIndexShift, afIndic)
            fMaxY = oIndicators.indMax(lStartRec, nNumRec, afIndic)

            afPeakVal(0) = fMin
            asPeakLabel(0) = ""
            afPeakVal(1) = fMaxY
            asPeakLabel(1) = ""

            ' Only the first two entries of afPeakVal and asPeakLabel are used, as the count
            ' passed here is 2.
            oPlot.PlotFullScaleCustom(2, afPeakVal, asPeakLabel, Nothing, Nothing, True, oPlot.Palette(enuPCDPalette.DarkBlue))

            'Plot indicator
            oPlot.PlotFullIndicator(lStartRec + nIndexShift, lEndRec, afIndic, manLineColor(0), manLineStyle(0), manLineWidth(0), Nothing, Nothing)

            'Show signals
            oPlot.PlotFullSignals(oSignals, Nothing, Nothing)
        End If
    End Sub

End Class
