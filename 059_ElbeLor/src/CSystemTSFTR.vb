Option Strict Off
Option Explicit On

Imports CallaRo

''' <summary>
''' Trend reversal system: MACD is applied to the Time Series Forecast and an EMA signal line is
''' applied to that MACD. Crossings are marked on the TSF only when the TSF confirms a lower peak or
''' a higher valley.
''' </summary>
Public Class CSystemTSFTR
    Inherits CSystemBase

    Public Sub New()
        Const strDESCRIPTION As String = "The Time Series Forecast Reversal system generates long and short signals at valleys and peaks, respectively, of the Time Series Forecast indicator.  For long signals, the previous valley must record a lower TSF value; for short signals, the previous peak must record a higher TSF value.  The MAC-M system is applied to the TSF  indicator to find the trend reversals."
        Dim acolLineColor() As System.Drawing.Color = {System.Drawing.Color.Green, System.Drawing.Color.Gray}
        Dim aenmLineStyle(1) As enuLineStyle
        Dim astrParamName() As String = {"TSF Periods", "MACD Periods", "1st Moving Avg. Periods", "2nd Moving Avg. Periods" _
                            , "Min. Bars Between Reversals"}
        Dim aenmParamType() As enuParamType = {enuParamType.INDICATOR_PARAM, enuParamType.INDICATOR_PARAM, enuParamType.INDICATOR_PARAM _
                                   , enuParamType.INDICATOR_PARAM, enuParamType.SIGNAL_BOUNDARY}
        ' Each array must keep the order of astrParamName: TSF, MACD signal, first average, second
        ' average, minimum bars.
        Dim afDefaultVal() As Single = {14, 3, 6, 12, 15}
        Dim afStartVal() As Single = {4, 1, 3, 6, 1}
        Dim afStopVal() As Single = {20, 15, 20, 34, 30}
        Dim afIncrement() As Single = {3, 4, 4, 4, 5}
        Dim abOptimize() As Boolean = {True, True, False, False, False}
        Dim afTickSize() As Single = {1, 1, 1, 1, 1}
        Dim afHistMax() As Single = {50, 50, 50, 50, 50}

        InitializeSystem(enuSystemClass.TREND_REVERSAL_SYSTEM)
        InitializeDescription("Time Series Forecast Trend Reversal", "TSF-TR", strDESCRIPTION)
        InitializeDisplaySettings(2, Nothing, acolLineColor, aenmLineStyle, Nothing)
        InitializeParameters(5, astrParamName, aenmParamType, afDefaultVal)
        InitializeParameterDisplaySettings(afTickSize, afHistMax, Nothing, Nothing, Nothing, Nothing)
        InitializeOptimization(afStartVal, afStopVal, afIncrement, abOptimize)
    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' Largest of the five parameters, including the minimum bar gap. With the defaults 14, 3,
        ' 6, 12, 15 this gives 15.
        WarmupPeriod = CInt(Math.Max(Math.Max(Math.Max(Math.Max(afMaxParm(0), afMaxParm(1)), afMaxParm(2)), afMaxParm(3)), afMaxParm(4)))
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
    End Sub

    Private Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)
        Dim afEMAMovAvg0() As Single, afEMA() As Single
        Dim afSig() As Single
        Dim nStartIdx As Integer
        Dim fPrevMov As Single
        Dim fPrevSig As Single
        Dim nPrevPeriod As Integer
        Dim nNumRec As Integer
        Dim fPrevVal As Single
        Dim nPrevPeriodVal As Integer
        Dim fPrevValVal As Single
        Dim afAreaHeight(2) As Single
        Dim astrHistFormat(2) As String
        Dim i As Integer
        Dim j As Integer
        Dim TSF_PERIOD As Integer = CInt(Me.mafParamValue(0))
        Dim MACD_9PERIOD As Integer = CInt(Me.mafParamValue(1))
        Dim MACD_PERIOD1 As Integer = CInt(Me.mafParamValue(2))
        Dim MACD_PERIOD2 As Integer = CInt(Me.mafParamValue(3))
        Dim MINIMUM_PERIODS_BETWEEN_REVERSALS As Integer = CInt(Me.mafParamValue(4))

        'Initialize the NumRec variable
        nNumRec = nEndRec - nStartRec + 1

        'VERY IMPORTANT: 'During optimization, the system may potentially be run with parameters that
        'make no sense.  In this case, we will avoid running the system altogether.
        If nNumRec <= 0 Or MACD_9PERIOD < 1 Then Exit Sub                 'No records or parameters don't make sense.

        'ALSO VERY IMPORTANT: 'During the Calculation Engine's automated run procedure from the
        'Explorer, the Engine first attempts to compute the warmup period (and the indicators will
        'attempt to run with invalid parameters).  For some reason, this only happens with 
        'Calculation Engine runs initiated from the Explorer.  We need to abort in this instance
        'to avoid generating an error.
        If nEndRec < 0 Then Exit Sub
        If nStartRec < 0 Then Exit Sub
        If nStartRec > nEndRec Then Exit Sub

        'Create the indicators from which the system is derived
        With oIndicators
            ' indTimeSeriesForecast takes an end record, while indMACD and indExpMovAvg take a
            ' record count. That is why nEndRec and nNumRec are both used.
            If Not .indTimeSeriesForecast(nStartRec, nEndRec, TSF_PERIOD, oDP.ArrClose(), afEMAMovAvg0) Then Exit Sub
            If Not .indMACD(nStartRec, nNumRec, afEMAMovAvg0, MACD_PERIOD1, MACD_PERIOD2, afEMA) Then Exit Sub
            If Not .indExpMovAvg(nStartRec, nNumRec, afEMA, MACD_9PERIOD, afSig) Then Exit Sub
        End With

        'Go through all possible records for system entry
        For i = nStartRec + WarmupPeriod(Me.mafParamValue) To nEndRec
            'Check for short entry
            If afEMA(i) < afSig(i) And fPrevMov > fPrevSig Then
                ' nPrevPeriod > 0 means the first bearish crossing only sets the reference and
                ' never signals. For example, with the previous reference at 40 and a gap of 15,
                ' the first possible signal is at bar 56.
                If i > nPrevPeriod + MINIMUM_PERIODS_BETWEEN_REVERSALS And nPrevPeriod > 0 And afEMAMovAvg0(i) < fPrevVal Then
                    oSignals.AddSignalToPlot(enuSignals.MAC_M_SHORT, i, afEMAMovAvg0(i), enuPCDChartZone.CURRENT_ZONE)
                End If

                'The current signal is the previous signal
                nPrevPeriod = Math.Max(0, i - 1)
                fPrevVal = afEMAMovAvg0(nPrevPeriod)

                'Check over the past periods to find the most appropriate signal
                For j = Math.Max(0, i - 1) To i
                    If afEMAMovAvg0(j) > afEMAMovAvg0(nPrevPeriod) Then
                        nPrevPeriod = j
                        fPrevVal = afEMAMovAvg0(j)
                    End If
                Next j

                'Check for long entry
            ElseIf afEMA(i) >= afSig(i) And fPrevMov <= fPrevSig Then
                ' Mirror of the short rule: the TSF must be above the last valley reference. The
                ' first bullish crossing only sets that reference.
                If i > nPrevPeriodVal + MINIMUM_PERIODS_BETWEEN_REVERSALS And nPrevPeriodVal > 0 And afEMAMovAvg0(i) > fPrevValVal Then
                    oSignals.AddSignalToPlot(enuSignals.MAC_M_LONG, i, afEMAMovAvg0(i), enuPCDChartZone.CURRENT_ZONE)
                End If

                'The current signal is the previous signal
                nPrevPeriodVal = Math.Max(0, i - 1)
                fPrevValVal = afEMAMovAvg0(nPrevPeriodVal)

                'Check over the past periods to find the most appropriate signal
                For j = Math.Max(0, i - 1) To i
                    If afEMAMovAvg0(j) < afEMAMovAvg0(nPrevPeriodVal) Then
                        nPrevPeriodVal = j
                        fPrevValVal = afEMAMovAvg0(j)
                    End If
                Next j
            End If

            'Save the current MACD relationship and value
            If afEMA(i) <> afSig(i) Then fPrevMov = afEMA(i) : fPrevSig = afSig(i)
        Next

        If bPlot Then
            nStartIdx = GetStartIndex(afEMAMovAvg0)
            ' Single.MinValue marks a TSF that was not calculated. In that case the TSF area, line
            ' and signals are not drawn.
            If afEMAMovAvg0(nStartIdx) <> Single.MinValue Then        'The indicator has been successfully calculated
                ' The minimum starts at the first valid TSF value, so leading empty values do not
                ' pull the scale down. The maximum uses the whole range.
                afAreaHeight(0) = oIndicators.indMin(nStartRec + nStartIdx, nNumRec - nStartIdx, afEMAMovAvg0)
                afAreaHeight(1) = oIndicators.indMax(nStartRec, nNumRec, afEMAMovAvg0)
                oPlot.PlotFullScaleCustom(2, afAreaHeight, astrHistFormat, afEMAMovAvg0, afEMAMovAvg0, True, _
                                          oPlot.Palette(enuPCDPalette.TSF_SHORT))
                oPlot.PlotFullIndicator(nStartRec + nStartIdx, nEndRec, afEMAMovAvg0, Me.manLineColor(0), _
                                        Me.manLineStyle(0), Me.manLineWidth(0), afEMAMovAvg0, afEMAMovAvg0)
                oPlot.PlotFullSignals(oSignals, afEMAMovAvg0, afEMAMovAvg0)
            End If
            nStartIdx = GetStartIndex(afEMA)
            ' Both arrays span 0..nEndRec. fArr stays all zeros, and fArr2 holds MACD minus signal
            ' for nStartRec..nEndRec.
            Dim fArr(nEndRec) As Single, fArr2(nEndRec) As Single
            For i = nStartRec To nEndRec
                fArr2(i) = afEMA(i) - afSig(i)
            Next i
            oPlot.PlotFullHistogram(nStartRec + nStartIdx, nEndRec, 0!, fArr2, _
                                    Me.manLineColor(1), Me.manLineStyle(1), Me.manLineWidth(1), fArr, fArr2)
        End If
    End Sub

    ''' <summary>
    ''' Returns the first index whose value is above 0 and below 1E+20. If none qualifies, it
    ''' returns the last index, or -1 for an empty array. Example: {0, -2, 5} returns 2.
    ''' </summary>
    Private Function GetStartIndex(ByVal afData() As Single) As Integer
        Dim nStartIdx As Integer
        'Calculate the optimal starting point for the plot
        For nStartIdx = 0 To afData.Length - 1
            If afData(nStartIdx) > 0 And afData(nStartIdx) < 1.0E+20 Then Exit For
        Next nStartIdx
        If nStartIdx > afData.Length - 1 Then nStartIdx = afData.Length - 1
        GetStartIndex = nStartIdx
    End Function

End Class
