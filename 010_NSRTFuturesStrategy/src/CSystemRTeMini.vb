' Produces eMini futures signals from two passes that write into the same signal list. The first
' pass posts a signal when the standardized GMMA oscillator from GAMSOscillator crosses plus or
' minus 0.5, provided the 30-bar price range and the extremes of the 9-bar RSI show a wide swing.
' The second pass runs BraveLor.CSystemVTYB into a scratch list and keeps its signals only when
' the close breaks a 20-bar channel within a few bars. GMMAOscillator feeds StandardScore through
' GAMSOscillator, and their 60- and 25-bar offsets put the first score at lStartRec + 85, before
' the scan's first read at lStartRec + 86.
Option Explicit On
Option Strict On

Public Class CSystemRTeMini
    Inherits CallaRo.CSystemBase

#Region " CSystemRTeMini (Public Methods) "

    Public Sub New()

        Call InitializeSystem(CallaRo.enuSystemClass.Futures)
        Call InitializeDescription("RT eMini", _
                                   "RTEM", _
                                   "RT eMini")

    End Sub

    ''' <summary>
    ''' Returns the same 87 that CreateSignals needs as its minimum record count, regardless of the
    ''' parameter maxima.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Const CTIMEOUT As Integer = 87
        Return CTIMEOUT
    End Function

#End Region

#Region " CSystemRTeMini (Private Methods) "

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, _
                                       ByVal lEndRec As Integer, _
                                       ByVal oDP As CallaRo.CNSDPBase, _
                                       ByVal oSignals As CallaRo.CSignalsBase, _
                                       ByVal oIndicators As CallaRo.CIndicatorLibBase)


        'GAMS Oscillator and channel breakout strategy.

        Dim VTSig As New BraveLor.CSystemVTYB
        Dim afGAMS() As Single
        ' afHH and afLL hold 30-bar channels during the first pass and are overwritten with 20-bar
        ' channels before the second pass, so the two passes must stay in this order.
        Dim afHH() As Single
        Dim afLL() As Single
        Dim afRSI() As Single
        Dim afRSIHH() As Single
        Dim afRSILL() As Single
        Dim TempSignals As CallaRo.CSignalsExBase
        Dim nThreshold As Single

        Const lTHRESHHOLD As Integer = 87
        Dim n As Integer, l As Integer, j As Integer, k As Integer, lRecordToCheck As Integer

        '----- Specify thresholds
        nThreshold = 0.5F

        '----- Check for valid parameters
        n = lEndRec - lStartRec + 1
        ' Fewer than 87 records gives no signals. At 87 or more, the lNumRec - 60 passed to
        ' StandardScore is at least 27.
        If n < lTHRESHHOLD Then Exit Sub

        '----- Get signal from GAMS Oscillator with 0.5 threshold
        If GAMSOscillator(oIndicators, lStartRec, n, oDP.ArrClose(), afGAMS) = False Then Exit Sub

        If oIndicators.indHighestHigh(lStartRec, n, oDP.ArrHigh(), 30, afHH) = False Then Exit Sub
        If oIndicators.indLowestLow(lStartRec, n, oDP.ArrLow(), 30, afLL) = False Then Exit Sub
        If oIndicators.indRelStrengthIndex(lStartRec, n, oDP.ArrClose(), 9, afRSI) = False Then Exit Sub
        '----- Detect RSI Divergence with HighestHigh and LowestLow
        If oIndicators.indHighestHigh(lStartRec, n, afRSI, 20, afRSIHH) = False Then Exit Sub
        If oIndicators.indLowestLow(lStartRec, n, afRSI, 20, afRSILL) = False Then Exit Sub

        ' Each GAMS crossing at bar l is checked against bars l to l + 3, so one crossing can post
        ' up to four signals, one at each bar j where the range and RSI filter holds. Bars past
        ' lEndRec are skipped.
        For l = lStartRec + lTHRESHHOLD To lEndRec
            For j = l To l + 3
                If j > lEndRec Then Continue For
                '----- RSI Divergent
                If (((afHH(j) - afLL(j)) > (0.005 * afHH(j))) AndAlso (afRSIHH(j) > 70.0F)) And (afRSILL(j) < 30.0F) Then
                    '----- Long signal when indicator values cross threshold
                    If afGAMS(l - 1) < nThreshold AndAlso afGAMS(l) >= nThreshold Then
                        ' Example: GAMS values of 0.3 at l - 1 and 0.6 at l cross 0.5 upward and
                        ' give a long. A 30-bar high of 100 with a low of 99.6 would block it,
                        ' because the range of 0.4 is not above 0.5.
                        Call oSignals.AddSignalToPlot(CallaRo.enuSignals.Long, j, 0.0F, CallaRo.enuPCDChartZone.eLeft)
                        '----- Short signal when indicator values cross threshold
                    ElseIf afGAMS(l - 1) > -nThreshold AndAlso afGAMS(l) <= -nThreshold Then
                        Call oSignals.AddSignalToPlot(CallaRo.enuSignals.Short, j, 0.0F, CallaRo.enuPCDChartZone.eLeft)
                    End If
                End If
            Next
        Next

        ' Scratch list for the BraveLor.CSystemVTYB signals. They are only read below and reach
        ' oSignals only through the channel filter.
        TempSignals = New PelviLix.CSignals()

        VTSig.ParameterValue(0) = 4
        VTSig.ParameterValue(1) = 120
        VTSig.CreateSignals(lStartRec, lEndRec, oDP, TempSignals, oIndicators)

        ' When that system gives no signals, the second pass and its 20-bar channel recalculation
        ' are skipped.
        If TempSignals.NumberOfSignals <= 0 Then Exit Sub
        '----- Calculate channel using 20 bar
        If oIndicators.indHighestHigh(lStartRec, n, oDP.ArrHigh(), 20, afHH) = False Then Exit Sub
        If oIndicators.indLowestLow(lStartRec, n, oDP.ArrLow(), 20, afLL) = False Then Exit Sub

        ' For each scratch signal, the loop checks bars from its record up to three bars later,
        ' stopping before the next scratch signal's record. A long is confirmed when the close
        ' beats the previous bar's 20-bar high, and a short when it falls below the previous bar's
        ' 20-bar low.
        For k = 0 To TempSignals.NumberOfSignals - 1
            lRecordToCheck = TempSignals.ArrRecordNumbers(k)
            ' Records below 1 are skipped because the channel is read at l - 1.
            If lRecordToCheck < 1 Then Continue For
            For l = lRecordToCheck To lRecordToCheck + 3
                '----- ensure no signals are plotted beyond the last record
                If l > lEndRec Then Continue For
                If k < TempSignals.NumberOfSignals - 1 Then
                    If l >= TempSignals.ArrRecordNumbers(k + 1) Then Exit For
                End If

                If TempSignals.ArrSignals(k) = CallaRo.enuSignals.Long Then
                    ' Example: with a scratch long at record 200 and the next scratch signal at
                    ' 202, only bars 200 and 201 are tested. A close of 105 at bar 201, above
                    ' afHH(200) of 104, posts a long at 201.
                    If oDP.ArrClose(l) > afHH(l - 1) Then oSignals.AddSignalToPlot(CallaRo.enuSignals.Long, l, 0.0F, CallaRo.enuPCDChartZone.eLeft)
                ElseIf TempSignals.ArrSignals(k) = CallaRo.enuSignals.Short Then
                    If oDP.ArrClose(l) < afLL(l - 1) Then oSignals.AddSignalToPlot(CallaRo.enuSignals.Short, l, 0.0F, CallaRo.enuPCDChartZone.eLeft)
                End If
            Next
        Next


    End Sub


    Public Overrides Sub CreatePlot(ByVal oDP As CallaRo.CNSDPBase, _
                                    ByVal oSignals As CallaRo.CSignalsBase, _
                                    ByVal oIndicators As CallaRo.CIndicatorLibBase, _
                                    ByVal oPlot As CallaRo.CSystemPlotBase)

        If oPlot Is Nothing Then Exit Sub
        Call CreateSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators)
    End Sub
    
    'GAMS oscillator for Futures
    Private Function GAMSOscillator(ByVal oIndicators As CallaRo.CIndicatorLibBase, _
                                    ByVal lStartRec As Integer, _
                                    ByVal lNumRec As Integer, _
                                    ByVal afClose() As Single, _
                                    ByRef afGAMSOsc() As Single) As Boolean

        Dim afGMMAOsc() As Single

        ' Rejects a negative start, an empty count, or a range past the end of afClose before
        ' doing any work.
        If lStartRec < 0 Or lNumRec <= 0 Then Exit Function
        If (lStartRec + lNumRec - 1) < 0 Then Exit Function
        If (lStartRec + lNumRec - 1) > UBound(afClose) Then Exit Function
        If GMMAOscillator(oIndicators, lStartRec, lNumRec, afClose, afGMMAOsc) = False Then Exit Function
        ' Scoring starts 60 records in, where GMMAOscillator's values begin, with a 25-bar window.
        If StandardScore(oIndicators, lStartRec + 60, lNumRec - 60, afGMMAOsc, 25, afGAMSOsc) = False Then Exit Function

        GAMSOscillator = True

    End Function

    '----- GMMA Decomposition
    '----- GMMA consists of two sets of EMAs - Long Term EMAs and Short Term EMAs
    '----- Long Term EMA: [30], [35], [40], [45], [50], [60]
    '----- Short Term EMA: [3], [5], [8], [10], [12], [15]

    Private Function StandardScore(ByVal oIndicators As CallaRo.CIndicatorLibBase, _
                                   ByVal lStartRec As Integer, _
                                   ByVal lNumRec As Integer, _
                                   ByVal afData() As Single, _
                                   ByVal nPeriods As Integer, _
                                   ByRef afScore() As Single) As Boolean

        Dim afSMA() As Single
        Dim afStdDev() As Single
        Dim l As Integer

        ' Bar l is scored against the moving average and standard deviation as of bar l - 1.
        ' Example: a value of 12 with a prior average of 10 and a prior deviation of 2 gives a
        ' score of 1.
        If nPeriods < 1 Then Exit Function
        If oIndicators.indSimpleMovAvg(lStartRec, lNumRec, afData, nPeriods, afSMA) = False Then Exit Function
        If oIndicators.indStdDev(lStartRec, lNumRec, afData, nPeriods, afStdDev) = False Then Exit Function

        ReDim afScore(lStartRec + lNumRec - 1)
        For l = lStartRec + nPeriods To lStartRec + lNumRec - 1
            If afStdDev(l - 1) <> 0.0F Then
                afScore(l) = (afData(l) - afSMA(l - 1)) / afStdDev(l - 1)
            Else
                ' A zero deviation would divide by zero, so the previous score carries forward. At
                ' the first scored bar that previous entry is still 0 from the ReDim.
                afScore(l) = afScore(l - 1)
            End If
        Next l
        StandardScore = True

    End Function

    ''' <summary>
    ''' Output starts at lStartRec + 60, the longest EMA period, and earlier entries stay 0 from the
    ''' ReDim. Example: fast EMAs all at 101 and slow EMAs all at 100 give 606 - 600 = 6.
    ''' </summary>
    Private Function GMMAOscillator(ByVal oIndicators As CallaRo.CIndicatorLibBase, _
                                    ByVal lStartRec As Integer, _
                                    ByVal lNumRec As Integer, _
                                    ByRef afClose() As Single, _
                                    ByRef afGMMAOsc() As Single) As Boolean

        Dim afEMA03() As Single
        Dim afEMA05() As Single
        Dim afEMA08() As Single
        Dim afEMA10() As Single
        Dim afEMA12() As Single
        Dim afEMA15() As Single
        Dim afEMA30() As Single
        Dim afEMA35() As Single
        Dim afEMA40() As Single
        Dim afEMA45() As Single
        Dim afEMA50() As Single
        Dim afEMA60() As Single
        Dim l As Integer
        Dim nFast As Single
        Dim nSlow As Single

        If lStartRec < 0 Or lNumRec <= 0 Then Exit Function
        If (lStartRec + lNumRec - 1) < 0 Then Exit Function
        If (lStartRec + lNumRec - 1) > UBound(afClose) Then Exit Function

        ReDim afGMMAOsc(lStartRec + lNumRec - 1)

        If oIndicators.indExpMovAvg(lStartRec, lNumRec, afClose, 60, afEMA60) = False Then Exit Function
        If oIndicators.indExpMovAvg(lStartRec, lNumRec, afClose, 3, afEMA03) = False Then Exit Function
        If oIndicators.indExpMovAvg(lStartRec, lNumRec, afClose, 5, afEMA05) = False Then Exit Function
        If oIndicators.indExpMovAvg(lStartRec, lNumRec, afClose, 8, afEMA08) = False Then Exit Function
        If oIndicators.indExpMovAvg(lStartRec, lNumRec, afClose, 10, afEMA10) = False Then Exit Function
        If oIndicators.indExpMovAvg(lStartRec, lNumRec, afClose, 12, afEMA12) = False Then Exit Function
        If oIndicators.indExpMovAvg(lStartRec, lNumRec, afClose, 15, afEMA15) = False Then Exit Function
        If oIndicators.indExpMovAvg(lStartRec, lNumRec, afClose, 30, afEMA30) = False Then Exit Function
        If oIndicators.indExpMovAvg(lStartRec, lNumRec, afClose, 35, afEMA35) = False Then Exit Function
        If oIndicators.indExpMovAvg(lStartRec, lNumRec, afClose, 40, afEMA40) = False Then Exit Function
        If oIndicators.indExpMovAvg(lStartRec, lNumRec, afClose, 45, afEMA45) = False Then Exit Function
        If oIndicators.indExpMovAvg(lStartRec, lNumRec, afClose, 50, afEMA50) = False Then Exit Function

        '----- Calculate the GMMA oscillator
        For l = lStartRec + 60 To lStartRec + lNumRec - 1
            nFast = afEMA03(l) + afEMA05(l) + afEMA08(l) + afEMA10(l) + afEMA12(l) + afEMA15(l)
            nSlow = afEMA30(l) + afEMA35(l) + afEMA40(l) + afEMA45(l) + afEMA50(l) + afEMA60(l)
            afGMMAOsc(l) = nFast - nSlow
        Next

        GMMAOscillator = True
    End Function

#End Region

End Class
