' Generates futures long and short signals when the close breaks out of a Donchian channel,
' confirmed by a trend-separation value built from three exponential moving averages of the close.
' CreatePlot runs CreateSignals over every record. CreateSignals first builds a 50-bar and a
' 24-bar channel, then calls GASepIndicator, and only after that scans the bars. If any indicator
' call returns False, the scan stops and no signals are added.
Option Explicit On
Option Strict On


Public Class CSystemRTMetals
    Inherits CallaRo.CSystemBase

#Region " CSystemRTMetals (Public Methods) "

    Public Sub New()
        Call InitializeSystem(CallaRo.enuSystemClass.Futures)
        Call InitializeDescription("RT Metals", _
                                   "RTM", _
                                   "RT Metals")
    End Sub

    ''' <summary>
    ''' Returns a fixed 100 bars whatever parameter maxima are passed in, which matches the longest
    ''' EMA that GASepIndicator uses.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Const CTIMEOUT As Integer = 100
        WarmupPeriod = CTIMEOUT
    End Function

#End Region

#Region " CSystemRTMetals (Private Methods) "

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, _
                                        ByVal lEndRec As Integer, _
                                        ByVal oDP As CallaRo.CNSDPBase, _
                                        ByVal oSignals As CallaRo.CSignalsBase, _
                                        ByVal oIndicators As CallaRo.CIndicatorLibBase)

        Dim lNumRec As Integer
        ' Minimum record count for a scan; as the scan's start index it also keeps the i - 2
        ' channel lookup in range.
        Const nWARMUPLEN As Integer = 51
        Const lLONGCHANNEL As Integer = 50
        Const lSHORTCHANNEL As Integer = 24
        ' The channel is read at i - 1 and i - 2, so the close of bar i is compared with the
        ' channel as it stood before that bar.
        Dim afTopLongChannel(lEndRec + 1) As Single
        Dim afBottomLongChannel(lEndRec + 1) As Single
        Dim afTopShortChannel(lEndRec + 1) As Single
        Dim afBottomShortChannel(lEndRec + 1) As Single
        Dim afGASepInd(lEndRec + 1) As Single
        Dim i As Integer

        '----- Check for valid parameters
        lNumRec = lEndRec - lStartRec + 1
        If lNumRec < nWARMUPLEN Then Exit Sub

        '----- Calculate the breakout channels
        If oIndicators.indDonchianChannels(lStartRec, lNumRec, oDP.ArrHigh(), oDP.ArrLow(), lLONGCHANNEL, 0, _
                                            afTopLongChannel, afBottomLongChannel) = False Then Exit Sub

        If oIndicators.indDonchianChannels(lStartRec, lNumRec, oDP.ArrHigh(), oDP.ArrLow(), lSHORTCHANNEL, 0, _
                                            afTopShortChannel, afBottomShortChannel) = False Then Exit Sub

        '----- GASepIndicator: positive and negative direction. 

        If GASepIndicator(oIndicators, lStartRec, lNumRec, oDP.ArrClose(), afGASepInd) = False Then Exit Sub

        '----- Create signals
        For i = nWARMUPLEN To lEndRec
            '----- Find out break out for long position
            If (oDP.ArrClose(i) > afTopLongChannel(i - 1)) And (oDP.ArrClose(i - 1) <= afTopLongChannel(i - 2)) Then
                '----- Use ATR to validate the trend
                If afGASepInd(i) > oDP.ATREx(i, 14) Then
                    ' A long needs a fresh cross and enough separation. Example: tops of 110 and
                    ' then 111, closes of 109 and then 112, and a separation of 3 against an ATR
                    ' of 2 give a long at i.
                    Call oSignals.AddSignalToPlot(CallaRo.enuSignals.Long, i, 0.0F, CallaRo.enuPCDChartZone.eLeft)
                End If
                'Find out break out for short position
            ElseIf (oDP.ArrClose(i) < afBottomShortChannel(i - 1)) And (oDP.ArrClose(i - 1) >= afBottomShortChannel(i - 2)) Then
                ' Shorts use the faster 24-bar bottom channel and need the separation below minus
                ' the ATR, mirroring the long test.
                If afGASepInd(i) < -1 * oDP.ATREx(i, 14) Then
                    Call oSignals.AddSignalToPlot(CallaRo.enuSignals.Short, i, 0.0F, CallaRo.enuPCDChartZone.eLeft)
                End If
            End If
        Next i

    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CallaRo.CNSDPBase, _
                                    ByVal oSignals As CallaRo.CSignalsBase, _
                                    ByVal oIndicators As CallaRo.CIndicatorLibBase, _
                                    ByVal oPlot As CallaRo.CSystemPlotBase)

        If oPlot Is Nothing Then Exit Sub
        Call CreateSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators)
    End Sub

    ''' <summary>
    ''' Returns True only when every check and EMA call passes. The ReDim comes after all early
    ''' exits, so on failure the caller's array is left as it was passed.
    ''' </summary>
    Private Function GASepIndicator(ByVal oIndicators As CallaRo.CIndicatorLibBase, _
                                     ByVal lStartRec As Integer, _
                                     ByVal lNumRec As Integer, _
                                     ByVal afClose() As Single, _
                                     ByRef afGASepInd() As Single) As Boolean

        Dim afPEMA() As Single
        Dim afSEMA() As Single
        Dim afLEMA() As Single
        Dim l As Integer
        Dim lWarmupLength As Integer

        'With period of 25, 50 & 100
        Const PERIOD_PEMA As Integer = 25
        Const PERIOD_SEMA As Integer = 50
        Const PERIOD_LEMA As Integer = 100

        '----- Check for valid parameters
        If lStartRec < 0 Or lNumRec <= 0 Then Exit Function
        If (lStartRec + lNumRec - 1) < 0 Then Exit Function
        If (lStartRec + lNumRec - 1) > UBound(afClose) Then Exit Function
        If lNumRec <= PERIOD_SEMA Or lNumRec <= PERIOD_SEMA Or lNumRec <= PERIOD_PEMA Then Exit Function

        '----- Calculate the three EMAs
        If oIndicators.indExpMovAvg(lStartRec, lNumRec, afClose, PERIOD_PEMA, afPEMA) = False Then Exit Function
        If oIndicators.indExpMovAvg(lStartRec, lNumRec, afClose, PERIOD_SEMA, afSEMA) = False Then Exit Function
        If oIndicators.indExpMovAvg(lStartRec, lNumRec, afClose, PERIOD_LEMA, afLEMA) = False Then Exit Function

        ' Evaluates to 100; entries before lStartRec + 100 stay zero from the ReDim below.
        lWarmupLength = System.Math.Max(System.Math.Max(PERIOD_PEMA, PERIOD_SEMA), PERIOD_LEMA)

        '----- Create the plotting array
        ReDim afGASepInd(lStartRec + lNumRec - 1)

        '----- Calculate the distance between the lines.
        For l = lStartRec + lWarmupLength To lStartRec + lNumRec - 1
            ' Example: EMAs of 10, 9 and 8 give (10 - 9) + (10 - 8) = 3. The value is positive
            ' when the 25-bar EMA sits above both longer ones.
            afGASepInd(l) = afPEMA(l) - afSEMA(l) + (afPEMA(l) - afLEMA(l))
        Next l

        GASepIndicator = True
    End Function

#End Region

End Class
