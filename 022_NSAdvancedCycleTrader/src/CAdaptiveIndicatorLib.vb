' Adaptive indicators whose smoothing length changes bar by bar. The private CalculatePeriod
' estimates a cycle length per bar from a price series and clamps it to the min/max range. Each
' public ind* function turns that length into an EMA factor alpha = 2 / (period + 1) and applies
' it recursively. Each public function returns False for a non-positive count or when
' CalculatePeriod rejects its input, and sizes its outputs to indices 0..lStartRec + lNumRec - 1;
' entries before the point where its loop starts stay zero.
Imports System.Math

Public Class CAdaptiveIndicatorLib
    ''' <summary>
    ''' Writes a cycle length into afPer for each bar from lStartRec to lStartRec + lNumRec - 1,
    ''' clamped to nMinPeriods..nMaxPeriods.
    ''' </summary>
    Private Shared Function CalculatePeriod(afData() As Single, nMinPeriods As Integer, nMaxPeriods As Integer, lStartRec As Integer, lNumRec As Integer, ByRef afPer() As Single) As Boolean
        Dim lEnd As Integer = lStartRec + lNumRec - 1

        Dim afS(0 To lEnd) As Double 'smoothed price array 1st stage
        Dim afSs(0 To lEnd) As Double 'smoothed price array 2nd stage
        Dim afPd1(0 To lEnd) As Double 'in-phase components1
        Dim afQd1(0 To lEnd) As Double 'out-of-phase component1
        Dim afPd2(0 To lEnd) As Double 'in-phase components2
        Dim afQd2(0 To lEnd) As Double 'out-of-phase component2
        Dim adSN(0 To lEnd) As Double 'in-phase (co-sine) component (smoothed)
        Dim adPD(0 To lEnd) As Double 'out-of-phase (sine) component (smoothed)
        Dim dAreal As Double, dAimg As Double 'temp. vars.
        Dim dReal(0 To lEnd) As Double 'real component (co-sine)
        Dim dImg(0 To lEnd) As Double 'imaginary component (sine)
        Dim dPeriod(0 To lEnd) As Double 'temp. period variable

        ' afPer is resized before the guards, so a caller that gets False still holds a zeroed
        ' array of full length.
        ReDim afPer(0 To lEnd)
        If nMinPeriods < 2 Then Return False
        If nMaxPeriods < 3 Then Return False
        ' The filters reach six bars back, so index 6 must exist.
        If lEnd < 6 Then Return False
        Dim i As Integer
        ' Bars up to index 6 get a fixed period of 6, which is not clamped to the min/max range;
        ' the loop then overwrites afPer(6).
        If lStartRec < 6 Then
            For i = lStartRec To 6
                afPer(i) = 6
            Next
        End If

        ' All work arrays start at zero, so any term reaching before index 6 or before lStartRec
        ' reads 0 rather than an earlier result.
        For i = Math.Max(lStartRec, 6) To lEnd
            'discard noise with smooth
            afS(i) = (4 * afData(i) + 3 * afData(i - 1) + 2 * afData(i - 2) + afData(i - 3)) / 10
            'apply Hilbert transformer to 2nd smoothing
            afSs(i) = (0.25 * afS(i) + 0.75 * afS(i - 2) - 0.75 * afS(i - 4) - 0.25 * afS(i - 6)) * (0.046 * dPeriod(i - 1) + 0.332)
            'measure in-phase and out-of-phase CCs
            afPd1(i) = afSs(i - 3)
            adSN(i) = 0.25 * afPd1(i) + 0.75 * afPd1(i - 2) - 0.75 * afPd1(i - 4) - 0.25 * afPd1(i - 6)
            afQd1(i) = (0.25 * afSs(i) + 0.75 * afSs(i - 2) - 0.75 * afSs(i - 4) - 0.25 * afSs(i - 6)) * (0.046 * dPeriod(i - 1) + 0.332)
            adPD(i) = 0.25 * afQd1(i) + 0.75 * afQd1(i - 2) - 0.75 * afQd1(i - 4) - 0.25 * afQd1(i - 6)
            afPd2(i) = afPd1(i) - adPD(i)
            afQd2(i) = afQd1(i) + adSN(i)
            'Smooth the CC components 
            afPd2(i) = 0.15 * afPd2(i) + 0.85 * afPd2(i - 1)
            afQd2(i) = 0.15 * afQd2(i) + 0.85 * afQd2(i - 1)
            'Calculate period between successive real peaks
            dAreal = afPd2(i) * afPd2(i - 1) + afQd2(i) * afQd2(i - 1)
            dAimg = afPd2(i) * afQd2(i - 1) - afQd2(i) * afPd2(i - 1)
            dReal(i) = 0.2 * dAreal + 0.8 * dReal(i - 1)
            dImg(i) = 0.2 * dAimg + 0.8 * dImg(i - 1)
            ' Math.Atan gives the phase change per bar in radians, so 6.28 divided by it is bars
            ' per cycle; for example, 0.314 gives 20. If either component is 0, dPeriod(i) stays 0
            ' and the clamps below lift it.
            If dImg(i) <> 0 And dReal(i) <> 0 Then dPeriod(i) = 6.28 / Math.Atan(dImg(i) / dReal(i))

            ' Before the min/max clamp, the new estimate may move at most 50% above or 33% below
            ' the previous one.
            If dPeriod(i) > 1.5 * dPeriod(i - 1) Then dPeriod(i) = 1.5 * dPeriod(i - 1)
            If dPeriod(i) < 0.67 * dPeriod(i - 1) Then dPeriod(i) = 0.67 * dPeriod(i - 1)
            If dPeriod(i) < nMinPeriods Then dPeriod(i) = nMinPeriods
            If dPeriod(i) > nMaxPeriods Then dPeriod(i) = nMaxPeriods
            ' Trace with min 6 at i = 6: the previous value is 0, so the 50% cap forces 0, the min
            ' clamp makes it 6, and smoothing gives 1.2. At i = 7 the estimate is raised to 6
            ' again and smooths to 2.16. This internal value therefore climbs toward the range
            ' over several bars, while afPer below is clamped back to 6.
            dPeriod(i) = 0.2 * dPeriod(i) + 0.8 * dPeriod(i - 1)
            afPer(i) = Math.Min(nMaxPeriods, Math.Max(nMinPeriods, dPeriod(i)))
        Next
        CalculatePeriod = True
    End Function
    Public Function indAdaptADX(lStartRec As Integer, lNumRec As Integer, nMinPer As Integer, nMaxPer As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afAdaptADX() As Single, ByRef afAdaptADXR() As Single, ByRef afAdaptPlusDIp() As Single, ByRef afAdaptMinusDIp() As Single) As Boolean
        Dim i As Integer, fAlpha As Single
        Dim fPlusDM As Single, fMinusDM As Single, afPeriod() As Single
        Dim dPlusDM As Double, dMinusDM As Double, dATR As Double, dADX As Double
        Dim dLastPlusDM As Double = 0, dLastMinusDM As Double = 0, dLastATR As Double = 0, dLastADX As Double = 0

        If lNumRec <= 0 Then Return False

        ReDim afAdaptADX(0 To lStartRec + lNumRec - 1)
        ReDim afAdaptPlusDIp(0 To lStartRec + lNumRec - 1)
        ReDim afAdaptMinusDIp(0 To lStartRec + lNumRec - 1)
        ReDim afAdaptADXR(0 To lStartRec + lNumRec - 1)

        If CalculatePeriod(afClose, nMinPer, nMaxPer, lStartRec, lNumRec, afPeriod) = False Then Return False

        For i = Math.Max(lStartRec, 1) To lStartRec + lNumRec - 1
            ' A longer period gives slower smoothing: period 6 gives alpha 2/7, about 0.29, and
            ' period 50 gives about 0.039.
            fAlpha = 2 / (afPeriod(i) + 1)
            ' Only the larger of the rise in highs and the fall in lows counts, floored at 0; on a
            ' tie the plus side is zeroed.
            fPlusDM = afHigh(i) - afHigh(i - 1)
            fMinusDM = afLow(i - 1) - afLow(i)
            If fPlusDM > fMinusDM Then
                fMinusDM = 0
                fPlusDM = Math.Max(fPlusDM, 0)
            Else
                fPlusDM = 0
                fMinusDM = Math.Max(fMinusDM, 0)
            End If
            ' The running values start at 0, so early readings ramp up from zero.
            dPlusDM = fAlpha * fPlusDM + (1 - fAlpha) * dLastPlusDM
            dMinusDM = fAlpha * fMinusDM + (1 - fAlpha) * dLastMinusDM
            dATR = fAlpha * (Math.Max(afHigh(i), afClose(i - 1)) - Math.Min(afLow(i), afClose(i - 1))) + (1 - fAlpha) * dLastATR
            If dPlusDM + dMinusDM > 0 Then
                ' When both smoothed movements are 0, the ADX value is carried forward.
                dADX = fAlpha * (Math.Abs(dPlusDM - dMinusDM) / (dPlusDM + dMinusDM)) + (1 - fAlpha) * dLastADX
            Else
                dADX = dLastADX
            End If
            If dATR > 0 Then
                afAdaptMinusDIp(i) = 100 * CSng(dMinusDM / dATR)
                afAdaptPlusDIp(i) = 100 * CSng(dPlusDM / dATR)
            Else
                afAdaptMinusDIp(i) = 0
                afAdaptPlusDIp(i) = 0
            End If
            afAdaptADX(i) = 100 * CSng(dADX)
            ' ADXR averages the current ADX with the ADX about one period back. For example, i =
            ' 25 with period 10.4 reads index 15 after CInt; the index is floored at 0.
            afAdaptADXR(i) = CSng(0.5 * (afAdaptADX(i) + afAdaptADX(Math.Max(i - CInt(afPeriod(i)), 0))))
            dLastADX = dADX
            dLastPlusDM = dPlusDM
            dLastMinusDM = dMinusDM
            dLastATR = dATR
        Next
        Return True
    End Function
    Public Function indAdaptCCI(lStartRec As Integer, lNumRec As Integer, nMinPer As Integer, nMaxPer As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afAdaptCCI() As Single) As Boolean
        ' Commodity Channel Index indicator
        Dim i As Integer, dPrice As Double
        Dim fAlpha As Single, dSMA As Double, dMD As Double
        Dim dLastSMA As Double = 0
        Dim dLastMD As Double = 0
        Dim afPeriods() As Single

        If lNumRec <= 0 Then Return False

        ReDim afAdaptCCI(0 To lStartRec + lNumRec - 1)
        If CalculatePeriod(afClose, nMinPer, nMaxPer, lStartRec, lNumRec, afPeriods) = False Then Return False

        For i = lStartRec To lStartRec + lNumRec - 1
            fAlpha = 2 / (afPeriods(i) + 1)
            dPrice = (afHigh(i) + afLow(i) + afClose(i)) / 3
            ' The mean and the deviation both start at 0, so the first reading is 1 / (0.015 *
            ' alpha) for any positive price, about 233 when alpha is 2/7.
            dSMA = fAlpha * dPrice + (1 - fAlpha) * dLastSMA
            dMD = fAlpha * Math.Abs(dPrice - dSMA) + (1 - fAlpha) * dLastMD
            If dMD > 0 Then
                ' A zero deviation gives 0 instead of a division by zero.
                afAdaptCCI(i) = CSng((dPrice - dSMA) / (0.015 * dMD))
            Else
                afAdaptCCI(i) = 0
            End If
            dLastSMA = dSMA
            dLastMD = dMD
        Next
        Return True
    End Function
    Public Function indAdaptExpMovAvg(lStartRec As Integer, lNumRec As Integer, nMinPer As Integer, nMaxPer As Integer, ByRef afData() As Single, ByRef afAdaptExpMovAvg() As Single) As Boolean
        ' Adaptive Exponential Moving Average

        Dim i As Integer, fAlpha As Single, dEMA As Double
        Dim dLastEMA As Double
        Dim afPeriods() As Single

        If lNumRec <= 0 Then Return False

        ReDim afAdaptExpMovAvg(0 To lStartRec + lNumRec - 1)

        ' Seeding with the first value makes the first output equal to afData(lStartRec), because
        ' alpha * x + (1 - alpha) * x = x.
        dLastEMA = afData(lStartRec)

        If CalculatePeriod(afData, nMinPer, nMaxPer, lStartRec, lNumRec, afPeriods) = False Then Return False

        For i = lStartRec To lStartRec + lNumRec - 1
            fAlpha = 2 / (afPeriods(i) + 1)
            dEMA = fAlpha * afData(i) + (1 - fAlpha) * dLastEMA
            afAdaptExpMovAvg(i) = CSng(dEMA)
            dLastEMA = dEMA
        Next
        Return True
    End Function
    Public Function indAdaptDev(nStartRec As Integer, nNumRec As Integer, ByRef afData() As Single, ByRef afEMA() As Single, nMinPer As Integer, nMaxPer As Integer, ByRef afStdDev() As Single) As Boolean
        Dim i As Integer, fAlpha As Single, dStdDev As Double
        Dim dLastDev As Double
        Dim afPeriods() As Single

        If nNumRec <= 0 Then Return False

        ReDim afStdDev(0 To nStartRec + nNumRec - 1)

        ' The deviation is seeded with the first absolute gap. Periods come from afData, not
        ' afEMA, and afEMA must cover the same index range.
        dLastDev = CSng(Math.Abs(afData(nStartRec) - afEMA(nStartRec)))

        If CalculatePeriod(afData, nMinPer, nMaxPer, nStartRec, nNumRec, afPeriods) = False Then Return False

        For i = nStartRec To nStartRec + nNumRec - 1
            fAlpha = 2 / (afPeriods(i) + 1)
            dStdDev = fAlpha * Math.Abs(afData(i) - afEMA(i)) + (1 - fAlpha) * dLastDev
            afStdDev(i) = CSng(dStdDev)
            dLastDev = Math.Abs(dStdDev)
        Next
        Return True
    End Function
    Public Function indAdaptRelStrengthIndex(lStartRec As Integer, lNumRec As Integer, nMinPer As Integer, nMaxPer As Integer, ByRef afClose() As Single, ByRef afAdaptRSI() As Single) As Boolean
        Dim i As Integer, fAlpha As Single
        Dim dSumUp As Double, dSumDn As Double
        Dim dLastSumUp As Double = 0, dLastSumDn As Double = 0
        Dim afPeriods() As Single

        If lNumRec <= 0 Then Return False

        ReDim afAdaptRSI(0 To lStartRec + lNumRec - 1)

        If CalculatePeriod(afClose, nMinPer, nMaxPer, lStartRec, lNumRec, afPeriods) = False Then Return False

        ' The loop starts at index 1 or later because each bar compares its close with the
        ' previous close.
        For i = Math.Max(lStartRec, 1) To lStartRec + lNumRec - 1
            fAlpha = 2 / (afPeriods(i) + 1)
            dSumUp = fAlpha * Math.Max(afClose(i) - afClose(i - 1), 0) + (1 - fAlpha) * dLastSumUp
            dSumDn = fAlpha * Math.Max(afClose(i - 1) - afClose(i), 0) + (1 - fAlpha) * dLastSumDn
            If dSumUp + dSumDn > 0 Then
                ' For example, a smoothed up move of 0.6 and a smoothed down move of 0.2 give 75.
                afAdaptRSI(i) = CSng((100 * dSumUp) / (dSumUp + dSumDn))
            Else
                ' With no movement yet, the previous value is repeated, which is 0 at the start.
                afAdaptRSI(i) = afAdaptRSI(i - 1)
            End If
            dLastSumUp = dSumUp
            dLastSumDn = dSumDn
        Next
        Return True
    End Function
    Public Function indAdaptTrix(lStartRec As Integer, lNumRec As Integer, nMinPer As Integer, nMaxPer As Integer, ByRef afClose() As Single, ByRef afTrix() As Single) As Boolean
        Dim i As Integer, fAlpha As Single
        Dim dPriceEMA As Double, dDblEMA As Double, dTplEMA As Double
        Dim afPeriods() As Single

        If lNumRec <= 0 Then Return False

        ReDim afTrix(0 To lStartRec + lNumRec - 1)

        ' All three EMA stages are seeded with the first close, so the first bar's triple EMA
        ' equals that close and its Trix is 0.
        Dim dLastPriceEMA As Double = afClose(lStartRec), dLastDblEMA As Double = afClose(lStartRec), dLastTplEMA As Double = afClose(lStartRec)

        If CalculatePeriod(afClose, nMinPer, nMaxPer, lStartRec, lNumRec, afPeriods) = False Then Return False

        For i = lStartRec To lStartRec + lNumRec - 1
            fAlpha = 2 / (afPeriods(i) + 1)
            dPriceEMA = fAlpha * afClose(i) + (1 - fAlpha) * dLastPriceEMA
            dDblEMA = fAlpha * dPriceEMA + (1 - fAlpha) * dLastDblEMA
            dTplEMA = fAlpha * dDblEMA + (1 - fAlpha) * dLastTplEMA
            ' This is the percent change of the triple EMA from the previous bar, so 100 to 101
            ' gives 1; a non-positive previous value gives 0.
            If dLastTplEMA > 0 Then
                afTrix(i) = 100 * CSng(dTplEMA / dLastTplEMA - 1)
            Else
                afTrix(i) = 0
            End If
            dLastPriceEMA = dPriceEMA
            dLastDblEMA = dDblEMA
            dLastTplEMA = dTplEMA
        Next
        Return True
    End Function
End Class
