Option Strict Off
Option Explicit On

Imports NSFormula
Imports PelviLix.CUtility
Imports NSEnums.EnumIndicatorsPara
Imports NSEnums.EnumMovingAvgType
Imports CallaRo

Partial Public Class CIndicatorLib
    Inherits CIndicatorLibBase

#Region "Members"
#End Region

    Public Overrides Function indPercentageVolumeOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afVolume() As Single, ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, ByRef afPercentageVolOsc() As Single) As Boolean

        '--------------------------------------------------------------------------------
        ' Percentage Volume Oscillator
        ' 7/29/1998 - Library Begun
        ' 7/1/2000 - Code fix, moving average logic
        '
        ' Input:    lStartRec
        '           lNumRec
        '           afVolume()
        '           lPeriod1
        '           lPeriod2
        '
        ' Output:   afPercentageVolOsc()
        '
        ' Returns:  True for success
        '           False for failure
        '
        '--------------------------------------------------------------------------------
        If (lNumRec <= 0) Then Exit Function

        If ((lPeriod1 <= 0) Or (lPeriod2 <= 0)) Then Exit Function
        If ((lNumRec < lPeriod1) Or (lNumRec < lPeriod2)) Then Exit Function

        If (lStartRec + lNumRec - 1 < 0) Then Exit Function
        If (lStartRec + lNumRec - 1 > UBound(afVolume)) Then Exit Function
        ' Periods are compared with the last absolute index, so a long period passes only once
        ' that index reaches it.
        If ((lPeriod1 > lStartRec + lNumRec - 1) Or (lPeriod2 > lStartRec + lNumRec - 1)) Then Exit Function

        Dim bCheck1 As Boolean
        Dim bCheck2 As Boolean
        Dim afTemp1(lStartRec + lNumRec - 1) As Single
        Dim afTemp2(lStartRec + lNumRec - 1) As Single
        Dim lIndex As Integer

        ' Resized before the averages. If either average fails, the caller gets a zeroed array and
        ' False.
        ReDim afPercentageVolOsc(lStartRec + lNumRec - 1)

        ' Exponential moving average with the period 1 on the volume
        bCheck1 = indExpMovAvg(lStartRec, lNumRec, afVolume, lPeriod1, afTemp1)

        ' Exponential moving average with the period 2 on the volume
        bCheck2 = indExpMovAvg(lStartRec, lNumRec, afVolume, lPeriod2, afTemp2)

        If (bCheck1 And bCheck2) Then
            For lIndex = lStartRec To lStartRec + lNumRec - 1
                ' 0 also while either average has no value yet (FLT_FLOOR)
                If afTemp1(lIndex) = 0 OrElse afTemp1(lIndex) = FLT_FLOOR OrElse afTemp2(lIndex) = FLT_FLOOR Then
                    afPercentageVolOsc(lIndex) = 0
                Else
                    ' Divides by the period-1 average: 200 against 150 gives 25. A zero period-1
                    ' average gives 0.
                    afPercentageVolOsc(lIndex) = ((afTemp1(lIndex) - afTemp2(lIndex)) / afTemp1(lIndex)) * 100
                End If
            Next lIndex
            indPercentageVolumeOscillator = True
        End If

    End Function

    Public Overrides Function indPriceOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriodsShort As Integer, ByVal lPeriodsLong As Integer, ByRef afPriceOscillator() As Single) As Boolean

        '--------------------------------------------------------------------------------
        ' Calculates the price oscillator for a given period
        ' 7/29/1998 - Library Begun
        ' 7/1/2000 - Code fix, limit
        '
        ' Input:    lStartRec
        '           lNumRec
        '           afClose()
        '           lPeriodsShort
        '           lPeriodsLong
        '
        ' Output:   afPriceOscillator()
        '
        ' Returns:  True for success
        '           False for failure
        '--------------------------------------------------------------------------------
        If (lNumRec <= 0) Then Exit Function

        If (lStartRec + lNumRec - 1 < 0) Then Exit Function
        If (lStartRec + lNumRec - 1 > UBound(afClose)) Then Exit Function
        If ((lPeriodsShort <= 0) Or (lPeriodsLong <= 0)) Then Exit Function
        If (lPeriodsShort > lPeriodsLong) Then Exit Function
        If ((lPeriodsShort > lStartRec + lNumRec - 1) Or (lPeriodsLong > lStartRec + lNumRec - 1)) Then Exit Function

        Dim lIndex As Integer, bCheck As Boolean, lLimit As Integer
        Dim afTempShort(lStartRec + lNumRec - 1) As Single
        Dim afTempLong(lStartRec + lNumRec - 1) As Single

        ' The price oscillator is calculated as the difference between a short-term
        '  and a long-term moving average
        ReDim afPriceOscillator(lStartRec + lNumRec - 1)

        ' The output is already resized, so a failed average returns False with zeroed output.
        bCheck = indSimpleMovAvg(lStartRec, lNumRec, afClose, lPeriodsShort, afTempShort)
        If Not bCheck Then Exit Function

        bCheck = indSimpleMovAvg(lStartRec, lNumRec, afClose, lPeriodsLong, afTempLong)
        If Not bCheck Then Exit Function


        ' Start allowing for the initial period, at start of moving average calc
        If lPeriodsLong > lPeriodsShort Then
            ' After the lPeriodsShort > lPeriodsLong guard this is always lPeriodsLong.
            lLimit = lPeriodsLong
        Else
            lLimit = lPeriodsShort
        End If

        For lIndex = lStartRec To lStartRec + lNumRec - 1
            ' Combine both simple moving averages
            afPriceOscillator(lIndex) = 0

            ' Counted from lStartRec here. Records before lStartRec + lLimit - 1 stay 0.
            If lIndex >= lStartRec + lLimit - 1 Then
                ' Percentage of the short average: short 102 and long 100 give about 1.96. A zero
                ' short average gives 0.
                If Not afTempShort(lIndex) = 0 Then afPriceOscillator(lIndex) = ((afTempShort(lIndex) - afTempLong(lIndex)) * 100) / afTempShort(lIndex)
            End If
        Next lIndex

        indPriceOscillator = True

    End Function
    Public Overrides Function indRelativeVolatilityIndex(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afClose() As Single, ByVal nPeriods As Integer, ByVal nStdDevPeriods As Integer, ByRef afRVI() As Single) As Boolean

        '--------------------------------------------------------------------------------
        ' Relative Volatility Index - does for standard deviation what the RSI
        '  does for prices
        ' 01/20/00 - Begun
        ' 9/22/2007 - Code fix
        '
        ' Input:    nStartRec
        '           nNumRec
        '           afClose()
        '           nPeriods
        '           nStdDevPeriods
        '
        ' Output:   afRVI()
        '
        ' Returns:  True for success
        '           False for failure
        '--------------------------------------------------------------------------------
        If (nNumRec <= 0) Then Exit Function

        If (nPeriods <= 0) Then Exit Function

        If (nStdDevPeriods <= 0) Then Exit Function

        ' Redim the target array to own size
        ReDim Preserve afRVI(nStartRec + nNumRec - 1)

        ' Get the stdev
        Dim afStdev(nStartRec + nNumRec - 1) As Single

        Dim bCheckFlag As Boolean

        bCheckFlag = indStdDev(nStartRec, nNumRec, afClose, nStdDevPeriods, afStdev)
        If Not bCheckFlag Then Exit Function

        ' Initialize leading output
        Dim nIndex As Integer

        ' Min keeps the fill inside the array when nStdDevPeriods exceeds the record count. The
        ' main loop then runs zero times.
        For nIndex = nStartRec To System.Math.Min(nStartRec + nStdDevPeriods - 1, _
           nStartRec + nNumRec - 1)

            afRVI(nIndex) = FLT_FLOOR

        Next nIndex

        ' Now apply standard smoothing to the stdev
        Dim nMultiplier As Single
        Dim sgSmoothedDown As Single
        Dim sgSmoothedUp As Single

        ' VB's / is floating-point division, so 14 periods gives 13 / 14 ≈ 0.9286, not integer 0.
        nMultiplier = CSng((nPeriods - 1) / nPeriods)

        ' Now apply the spreads against the closing prices
        For nIndex = nStartRec + nStdDevPeriods To nStartRec + nNumRec - 1

            If (afClose(nIndex) < afClose(nIndex - 1)) Then
                ' Both sums decay by the multiplier every record. Only the side matching the
                ' close's direction adds the current standard deviation, and an unchanged close
                ' decays both. The sums start at 0 on every call.
                sgSmoothedDown = ((sgSmoothedDown * nMultiplier) + afStdev(nIndex))
                sgSmoothedUp *= nMultiplier
            ElseIf (afClose(nIndex) > afClose(nIndex - 1)) Then
                sgSmoothedDown *= nMultiplier
                sgSmoothedUp = ((sgSmoothedUp * nMultiplier) + afStdev(nIndex))
            Else
                sgSmoothedDown *= nMultiplier
                sgSmoothedUp *= nMultiplier
            End If

            ' Get the relative stdev index
            If (sgSmoothedUp + sgSmoothedDown) = 0 Then
                ' When both sums are 0 the previous value is carried. At the first computed record
                ' that is the FLT_FLOOR set above.
                afRVI(nIndex) = afRVI(nIndex - 1)
            Else
                ' Only the ratio is used, so the scale of the undivided sums cancels: up 3 and
                ' down 1 give 75.
                afRVI(nIndex) = 100 * (sgSmoothedUp / (sgSmoothedUp + sgSmoothedDown))
            End If

        Next nIndex

        ' Done
        indRelativeVolatilityIndex = True

    End Function

    Public Overrides Function indSwingIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal fLimitMove As Single, ByRef afSwingIndex() As Single) As Boolean

        '---------------------------------------------------------------------------------
        ' Calculates the swing index and accumulative swing index
        ' (Technical Trading Systems, Wilder)
        ' 7/29/1998
        '
        ' Input:    lStartRec
        '           lNumRec
        '           afOpen()
        '           afHigh()
        '           afLow()
        '           afClose()
        '           fLimitMove
        '
        ' Output:   afSwingIndex()
        '
        ' Returns:  True for success
        '           False for failure
        '---------------------------------------------------------------------------------

        If Not lNumRec > 0 Then Exit Function

        Dim lLastIndex As Integer
        lLastIndex = lStartRec + lNumRec - 1

        If lLastIndex < 0 Then Exit Function

        ' The output is resized and zeroed before the fLimitMove and bounds checks. A False return
        ' from those checks still leaves the caller a zeroed array of the new size.
        ReDim afSwingIndex(lLastIndex)

        If fLimitMove < 0 Then Exit Function

        If (lLastIndex > UBound(afOpen) Or lLastIndex > UBound(afClose) Or lLastIndex > UBound(afHigh) Or lLastIndex > UBound(afLow)) Then Exit Function

        Dim lIndex As Integer
        Dim AC As Single
        Dim k As Single
        Dim R As Single
        Dim abs1 As Single
        Dim abs2 As Single
        Dim abs3 As Single
        Dim lStrt As Integer

        ' Each record reads the previous close and open, so work begins at record 1 at least, and
        ' record 0 then stays 0.
        If lStartRec < 1 Then
            lStrt = 1
        Else
            lStrt = lStartRec
        End If

        For lIndex = lStrt To lLastIndex

            ' Take the larger of the high and low distances to the previous close
            If Math.Abs(afHigh(lIndex) - afClose(lIndex - 1)) > Math.Abs(afLow(lIndex) - afClose(lIndex - 1)) Then
                AC = Math.Abs(afHigh(lIndex) - afClose(lIndex - 1))
            Else
                AC = Math.Abs(afLow(lIndex) - afClose(lIndex - 1))
            End If

            abs1 = Math.Abs(afHigh(lIndex) - afClose(lIndex - 1))

            abs2 = Math.Abs(afLow(lIndex) - afClose(lIndex - 1))

            abs3 = Math.Abs(afHigh(lIndex) - afLow(lIndex))

            ' The comparisons are strict, so a tie takes the high-low branch. High 11.5, low 10
            ' and previous close 10 give abs1 = abs3 = 1.5, so R = 1.5 + 0.25 * |previous close -
            ' previous open|.
            If abs1 > abs2 And abs1 > abs3 Then
                R = abs1 - (0.5F * abs2) + (0.25F * Math.Abs(afClose(lIndex - 1) - afOpen(lIndex - 1)))
            ElseIf abs2 > abs1 And abs2 > abs3 Then
                R = abs2 - (0.5F * abs1) + (0.25F * Math.Abs(afClose(lIndex - 1) - afOpen(lIndex - 1)))
            Else
                R = Math.Abs(afHigh(lIndex) - afLow(lIndex)) + (0.25F * Math.Abs(afClose(lIndex - 1) - afOpen(lIndex - 1)))
            End If

            ' Get value for the swing index
            If R = 0 Or fLimitMove = 0 Or afClose(lIndex) = FLT_FLOOR Then
                afSwingIndex(lIndex) = 0
            Else
                ' Evaluated left to right as ((50 * move) / R) * AC / fLimitMove, so AC multiplies
                ' the result rather than dividing it.
                afSwingIndex(lIndex) = (50 * (afClose(lIndex) - afClose(lIndex - 1) + (0.5F * (afClose(lIndex) - afOpen(lIndex))) + (0.25F * (afClose(lIndex - 1) - afOpen(lIndex - 1)))) / R * AC) / fLimitMove
            End If

        Next lIndex

        indSwingIndex = True

    End Function

    Public Overrides Function indTradingChannelIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, ByRef afTCI() As Single) As Boolean

        '--------------------------------------------------------------------------------
        ' Calculates the trading channel index (TCI) (Trading Systems, Internet)
        ' 7/29/1998 - Basic Library
        '
        ' Input:    lStartRec
        '           lNumRec
        '           afHigh()
        '           afLow()
        '           afClose()
        '           lPeriod1
        '           lPeriod2
        '
        ' Output:   afTCI()
        '
        ' Returns:  True for success
        '           False for failure
        '--------------------------------------------------------------------------------
        If (lNumRec <= 0) Then Exit Function

        If ((lPeriod1 <= 0) Or (lPeriod2 <= 0)) Then Exit Function
        If (lPeriod1 > lStartRec + lNumRec - 1) Or (lPeriod2 > lStartRec + lNumRec - 1) Then Exit Function

        If (lStartRec + lNumRec - 1 < 0) Then Exit Function
        If (lStartRec + lNumRec - 1 > UBound(afClose) Or lStartRec + lNumRec - 1 > UBound(afHigh) Or lStartRec + lNumRec - 1 > UBound(afLow)) Then Exit Function

        Dim lIndex As Integer
        Dim bCheck As Boolean
        Dim afMovingAvg1(lStartRec + lNumRec - 1) As Single
        Dim afDeviation(lStartRec + lNumRec - 1) As Single
        Dim afPosDeviationsAddedTogether(lStartRec + lNumRec - 1) As Single
        Dim afNegDeviationsAddedTogether(lStartRec + lNumRec - 1) As Single
        Dim afTCIMovingAvgPriceNeg(lStartRec + lNumRec - 1) As Single
        Dim afTCIRawMoneyFlowIndexValue(lStartRec + lNumRec - 1) As Single
        Dim afSumOfPositiveDeviations(lStartRec + lNumRec - 1) As Single
        Dim afSumOfNegativeDeviations(lStartRec + lNumRec - 1) As Single

        ' Resized before the intermediate calculations, so a failure in any of them returns False
        ' with a zeroed output.
        ReDim afTCI(lStartRec + lNumRec - 1)

        ' Get the typical price
        bCheck = indTypicalPrice(lStartRec, lNumRec, afClose, afHigh, afLow, afMovingAvg1)
        ' The call above passes close, high, low into the high, low, close parameters. The typical
        ' price is the three summed and divided by 3, so the swap only reorders the addition.
        If Not bCheck Then Exit Function

        ' Calculate the moving average
        bCheck = indExpMovAvg(lStartRec, lNumRec, afMovingAvg1, lPeriod1, afPosDeviationsAddedTogether)
        If Not bCheck Then Exit Function

        ' Sum the moving average over two records
        For lIndex = lStartRec + 1 To lStartRec + lNumRec - 1
            ' lIndex is compared with lPeriod1 as an absolute index, not relative to lStartRec.
            ' Below it the sum is 0, so the deviation there equals the typical price.
            If (lIndex >= lPeriod1) Then
                ' Sum of the EMA at this record and the one before. These loops start at lStartRec
                ' + 1 because of the lIndex - 1 read, so record lStartRec stays 0 in every work
                ' array and in afTCI.
                afSumOfPositiveDeviations(lIndex) = afPosDeviationsAddedTogether(lIndex) + afPosDeviationsAddedTogether(lIndex - 1)
            Else
                afSumOfPositiveDeviations(lIndex) = 0
            End If
        Next lIndex

        ' Get the deviation of each
        For lIndex = lStartRec + 1 To lStartRec + lNumRec - 1
            afDeviation(lIndex) = afMovingAvg1(lIndex) - afSumOfPositiveDeviations(lIndex)
        Next lIndex

        ' Get the smoothed moving average of the deviation
        bCheck = indExpMovAvg(lStartRec + 1, lNumRec - 1, afDeviation, lPeriod1, afNegDeviationsAddedTogether)
        If Not bCheck Then Exit Function

        ' Sum the smoothed deviation over two records
        For lIndex = lStartRec + 1 To lStartRec + lNumRec - 1
            If (lIndex >= lPeriod1) Then
                afSumOfNegativeDeviations(lIndex) = afNegDeviationsAddedTogether(lIndex) + afNegDeviationsAddedTogether(lIndex - 1)

            Else
                afSumOfNegativeDeviations(lIndex) = 0
            End If
        Next lIndex

        For lIndex = lStartRec + 1 To lStartRec + lNumRec - 1
            If (afSumOfNegativeDeviations(lIndex) = 0) Then
                afTCIRawMoneyFlowIndexValue(lIndex) = 0
            Else
                ' The 0.015 factor scales the denominator. A deviation of 0.3 over a summed
                ' smoothed deviation of 2 gives 0.3 / 0.03 = 10. A zero sum gives 0.
                afTCIRawMoneyFlowIndexValue(lIndex) = (afMovingAvg1(lIndex) - afSumOfPositiveDeviations(lIndex)) / (0.015 * afSumOfNegativeDeviations(lIndex))
            End If
        Next lIndex

        ' Smooth the raw index
        bCheck = indExpMovAvg(lStartRec + 1, lNumRec - 1, afTCIRawMoneyFlowIndexValue, lPeriod2, afTCIMovingAvgPriceNeg)
        If Not bCheck Then Exit Function

        ' Sum the smoothed index over two records
        For lIndex = lStartRec + 1 To lStartRec + lNumRec - 1
            If (lIndex >= lPeriod2) Then
                ' The output is the sum of two consecutive smoothed values. It stays 0 while the
                ' absolute index is below lPeriod2.
                afTCI(lIndex) = afTCIMovingAvgPriceNeg(lIndex) + afTCIMovingAvgPriceNeg(lIndex - 1)
            Else
                afTCI(lIndex) = 0
            End If
        Next lIndex

        indTradingChannelIndex = True

    End Function
    Public Overrides Function indTradingRange(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afTradingRange() As Single) As Boolean

        '--------------------------------------------------------------------------------
        ' Returns the trading range
        ' 5/11/00 - Begun
        '
        ' Input:    nStartRec
        '           nNumRec
        '           afHigh()
        '           afLow()
        '
        ' Output:   afTradingRange()
        '
        ' Returns:  True for success
        '           False for failure
        '-------------------------------------------------------------------------------
        If (nNumRec <= 1) Then Exit Function

        Dim nIndex As Integer

        ReDim afTradingRange(nStartRec + nNumRec - 1)

        ' Writes FLT_FLOOR into records 0 through nStartRec + 1. The nNumRec > 1 guard keeps
        ' nStartRec + 1 inside the array.
        For nIndex = 0 To nStartRec + 1
            afTradingRange(nIndex) = FLT_FLOOR
        Next nIndex

        For nIndex = nStartRec + 1 To nStartRec + nNumRec - 1
            ' A zero previous range skips the record, so it keeps FLT_FLOOR at nStartRec + 1 and
            ' stays 0 further on.
            If Not (afHigh(nIndex - 1) - afLow(nIndex - 1) = 0) Then
                ' Today's range as a percentage of yesterday's: 3 against 2 gives 150.
                afTradingRange(nIndex) = 100 * ((afHigh(nIndex) - afLow(nIndex)) / (afHigh(nIndex - 1) - afLow(nIndex - 1)))
            End If
        Next nIndex

        indTradingRange = True

    End Function

    Public Overrides Function indTradingRangeToClose(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afTradingRange() As Single) As Boolean

        '--------------------------------------------------------------------------------
        ' Returns the trading range to close as a percentage
        ' 07/23/00 - Begun
        '
        ' Input:    nStartRec
        '           nNumRec
        '           afHigh()
        '           afLow()
        '           afClose()
        '
        ' Output:   afTradingRange()
        '
        ' Returns:  True for success
        '           False for failure
        '-------------------------------------------------------------------------------
        Dim lIndex As Integer

        ReDim afTradingRange(nStartRec + nNumRec - 1)

        ' Starts after nStartRec, so that record stays 0, as do records whose high equals their
        ' low.
        For lIndex = nStartRec + 1 To nStartRec + nNumRec - 1
            If (afHigh(lIndex) - afLow(lIndex) = 0) Then Continue For

            ' Measures the close down from the high: high 12, low 10, close 11.5 give 25. A close
            ' at the high gives 0 and a close at the low gives 100.
            afTradingRange(lIndex) = 100 * ((afHigh(lIndex) - afClose(lIndex)) / (afHigh(lIndex) - afLow(lIndex)))
        Next lIndex

        indTradingRangeToClose = True

    End Function

    Public Overrides Function indTrendIntensityIndex(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afClose() As Single, ByVal nMajorPeriod As Integer, ByVal nMinorPeriod As Integer, ByRef afTII() As Single) As Boolean

        '--------------------------------------------------------------------------------
        ' Trend Intensity Index; compares the deviations of the closes above the
        ' major moving average with those below it over the minor period
        '
        ' Calculates a moving average and plots a subset of the deviations
        ' 8/23/99 - Begun
        '
        ' Input:    nStartRec
        '           nNumRec
        '           afClose()
        '           nMajorPeriod
        '           nMinorPeriod
        '
        ' Output:   afTII()
        '
        ' Returns:  True for success
        '           False for failure
        '--------------------------------------------------------------------------------
        If (nNumRec <= nMajorPeriod + nMinorPeriod) Then Exit Function

        If (nMinorPeriod <= 0) Or (nMajorPeriod <= 0) Then Exit Function

        Dim nIndex As Integer
        Dim bCheckFlag As Boolean
        Dim afMovingAvg(nStartRec + nNumRec - 1) As Single
        Dim dblDeviationsAboveAvg As Double
        Dim dblDeviationsBelowAvg As Double

        ' Get the moving average of the records
        bCheckFlag = indSimpleMovAvg(nStartRec, nNumRec, afClose, nMajorPeriod, afMovingAvg)
        If Not bCheckFlag Then Exit Function

        ' Resized only after the moving average succeeds, so a failure there leaves the caller's
        ' array untouched. Records before nStartRec + nMajorPeriod + nMinorPeriod stay 0.
        ReDim afTII(nStartRec + nNumRec - 1)

        ' Analyze the deviation patterns over the minor period
        '   sum all closes greater than MA, and less than MA
        For nIndex = nStartRec + nMajorPeriod To nStartRec + nMajorPeriod + nMinorPeriod - 1

            ' Sum deviants above and below average
            If afClose(nIndex) > afMovingAvg(nIndex) Then
                ' The first window covers nMinorPeriod records right after the first major period.
                ' Double sums limit drift from the repeated add and subtract. A close equal to the
                ' average counts as below and adds 0.
                dblDeviationsAboveAvg += (afClose(nIndex) - afMovingAvg(nIndex))
            Else
                dblDeviationsBelowAvg += (afMovingAvg(nIndex) - afClose(nIndex))
            End If

        Next

        ' For each further record add the new deviant over the minor period,
        '  and subtract the deviant left behind
        For nIndex = nStartRec + nMajorPeriod + nMinorPeriod To nStartRec + nNumRec - 1

            ' Subtract deviant left behind
            If (afClose(nIndex - nMinorPeriod) > afMovingAvg(nIndex - nMinorPeriod)) Then
                ' The leaving record is classified from the same close and average it entered
                ' with, so each sum loses exactly what it once gained.
                dblDeviationsAboveAvg -= (afClose(nIndex - nMinorPeriod) - afMovingAvg(nIndex - nMinorPeriod))
            Else
                dblDeviationsBelowAvg -= (afMovingAvg(nIndex - nMinorPeriod) - afClose(nIndex - nMinorPeriod))
            End If

            ' Add new deviant
            If (afClose(nIndex) > afMovingAvg(nIndex)) Then
                dblDeviationsAboveAvg += (afClose(nIndex) - afMovingAvg(nIndex))
            Else
                dblDeviationsBelowAvg += (afMovingAvg(nIndex) - afClose(nIndex))
            End If

            If (dblDeviationsAboveAvg + dblDeviationsBelowAvg = 0) Then
                ' Before the first computed record afTII is 0, so a zero total at the start
                ' carries 0.
                afTII(nIndex) = afTII(nIndex - 1) ' Restore the last value
            Else
                ' Above 6 and below 2 give 75.
                afTII(nIndex) = 100 * (dblDeviationsAboveAvg / (dblDeviationsAboveAvg + dblDeviationsBelowAvg))
            End If

        Next nIndex

        indTrendIntensityIndex = True

    End Function

    Public Overrides Function indTriangularMovingAverage(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afPrice() As Single, ByVal lPeriods As Integer, ByRef afTMA() As Single) As Boolean

        '--------------------------------------------------------------------------------
        ' Triangular Moving Average -- a simple moving average smoothed again
        '  according to the length of the period
        ' Price() is input
        ' 7/29/1998 - Begun Library
        '
        ' Input:    lStartRec
        '           lNumRec
        '           afPrice()
        '           lPeriods
        '
        ' Output:   afTMA
        '
        ' Returns:  True for success
        '           False for failure
        '--------------------------------------------------------------------------------
        If (lNumRec <= 0) Then Exit Function

        If (lPeriods <= 0) Then Exit Function

        If (lPeriods > lStartRec + lNumRec - 1) Then Exit Function

        If lStartRec + lNumRec - 1 < 0 Then Exit Function
        If lStartRec + lNumRec - 1 > UBound(afPrice) Then Exit Function

        Dim bCheckFlag As Boolean
        Dim lIndex As Integer
        Dim lMALength As Integer
        Dim mftemp(lStartRec + lNumRec - 1) As Single

        ' The triangular moving average receives an initial smoothing
        ' Value from a simple moving average prior to smoothing
        ReDim afTMA(lStartRec + lNumRec - 1)

        ' Half length of the period
        lMALength = CInt(Int(lPeriods / 2)) + 1

        ' Perform preliminary smoothing on temporary simple moving average array
        '   if the period is odd, use the half length, else the adjusted half length
        If (lPeriods Mod 2 = 1) Then
            ' lMALength is floor(lPeriods / 2) + 1. Nine periods use 5 in both passes. Ten use 5
            ' in the first pass and 6 in the second.
            bCheckFlag = indSimpleMovAvg(lStartRec, lNumRec, afPrice, lMALength, mftemp)
            If Not bCheckFlag Then Exit Function
        Else
            bCheckFlag = indSimpleMovAvg(lStartRec, lNumRec, afPrice, lMALength - 1, mftemp)
            If Not bCheckFlag Then Exit Function
        End If

        ' Then smooth the moving average
        bCheckFlag = indSimpleMovAvg(lStartRec + lMALength, lNumRec - lMALength, mftemp, lMALength, afTMA)
        ' The second pass starts lMALength records later with that many fewer records, so it ends
        ' on the same last record.
        If Not bCheckFlag Then Exit Function

        ' Strip out the starting points
        For lIndex = lStartRec To lPeriods
            ' Works up to the absolute index lPeriods, which the guard keeps inside the array.
            ' Every value up to the first positive one, including a computed zero or negative,
            ' becomes FLT_FLOOR.
            If (afTMA(lIndex) > 0) Then Exit For
            afTMA(lIndex) = FLT_FLOOR
        Next lIndex

        indTriangularMovingAverage = True

    End Function
    Public Overrides Function indTypicalPrice(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afTypicalPrice() As Single) As Boolean

        '--------------------------------------------------------------------------------
        ' Calculates the typical price and puts it into an array
        ' 5/18/99 - Library Translation Begun
        '
        '
        ' Input:    lStartRec
        '           lNumRec
        '           afHigh()
        '           afLow()
        '           afClose()
        '
        ' Output:   afTypicalPrice()
        '
        ' Returns:  True for success
        '           False for failure
        '--------------------------------------------------------------------------------
        If lNumRec <= 0 Then Exit Function

        Dim lStopRec As Integer
        Dim lIndex As Integer

        lStopRec = lStartRec + lNumRec - 1
        If lStopRec < 0 Then Exit Function

        ' Changing the size of the pass array
        ReDim afTypicalPrice(lStopRec)

        ' This check comes after the ReDim, so an out-of-range request returns False with a zeroed
        ' output already sized.
        If lStopRec > UBound(afClose) Or lStopRec > UBound(afHigh) Or lStopRec > UBound(afLow) Then Exit Function

        ' High 12, low 9, close 10.5 give 10.5. Records before lStartRec stay 0.
        For lIndex = lStartRec To lStopRec
            ' Average of high, low and close
            afTypicalPrice(lIndex) = (afHigh(lIndex) + afLow(lIndex) + afClose(lIndex)) / 3

        Next lIndex

        indTypicalPrice = True

    End Function
    Public Overrides Function indUltimateOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, ByVal lPeriod3 As Integer, ByRef afUltimateOsc() As Single) As Boolean

        '--------------------------------------------------------------------------------
        ' Ultimate oscillator
        ' 7/30/1998 - Begun
        '
        ' Input:    lStartRec
        '           lNumRec
        '           afHigh()
        '           afLow()
        '           afClose()
        '           lPeriod1 (i.e. 7  - raw oscillator weighted by 4)
        '           lPeriod2 (i.e. 14 - raw oscillator weighted by 2)
        '           lPeriod3 (i.e. 28 - raw oscillator weighted by 1)
        '
        ' Output:   afUltimateOsc()
        '
        ' Returns:  True for success
        '           False for failure
        '--------------------------------------------------------------------------------
        If lNumRec <= 0 Then Exit Function

        If (lPeriod1 <= 0) Or (lPeriod2 <= 0) Or (lPeriod3 <= 0) Then Exit Function

        Dim lStopRec As Integer
        Dim lIndex As Integer
        Dim lSummationIndex As Integer
        Dim fConstant1 As Single
        Dim fConstant2 As Single
        Dim fConstant3 As Single
        Dim fPeriod1Denominator As Single
        Dim fPeriod2Denominator As Single
        Dim fPeriod3Denominator As Single

        lStopRec = lStartRec + lNumRec - 1
        If lStopRec < 0 Then Exit Function

        ReDim afUltimateOsc(lStopRec)

        If (lStopRec > UBound(afClose)) Or (lStopRec > UBound(afHigh)) Or (lStopRec > UBound(afLow)) Then Exit Function

        If (lPeriod1 > lStopRec) Or (lPeriod2 > lStopRec) Or (lPeriod3 > lStopRec) Then Exit Function

        Dim afBuyingPressure(lStopRec) As Single
        Dim afTrueRange(lStopRec) As Single

        ' Determine the true range of each period and the true low,
        '  which is the lower of the present low and the previous period's close
        afTrueRange(0) = Math.Abs(afHigh(0) - afLow(0))
        ' This array holds the true low, the lower of the low and the previous close. Close minus
        ' it is the buying pressure summed below.
        afBuyingPressure(0) = afLow(0)

        ' Built from record 0 whatever lStartRec is, because the windows reach back before
        ' lStartRec. Record 0 has no previous close, so its range is high minus low and its true
        ' low is its low.
        For lSummationIndex = 1 To lStopRec
            afTrueRange(lSummationIndex) = ATR(afHigh(lSummationIndex), afLow(lSummationIndex), afClose(lSummationIndex - 1))
            If (afLow(lSummationIndex) < afClose(lSummationIndex - 1)) Then
                afBuyingPressure(lSummationIndex) = afLow(lSummationIndex)
            Else
                afBuyingPressure(lSummationIndex) = afClose(lSummationIndex - 1)
            End If
        Next lSummationIndex

        ' Apply the moving averages to the buying pressure and true range
        ' to get the three raw oscillators, then get the ultimate oscillator
        For lIndex = lStartRec To lStopRec
            fConstant1 = 0
            fPeriod1Denominator = 0
            fConstant2 = 0
            fPeriod2Denominator = 0
            fConstant3 = 0
            fPeriod3Denominator = 0

            ' Get the first raw oscillator
            If (lIndex >= lPeriod1 - 1) Then
                ' Windows are tested on the absolute index. A window not yet full leaves its
                ' denominator 0, so the output stays 0 until the longest period fills.
                For lSummationIndex = lIndex - lPeriod1 + 1 To lIndex
                    fConstant1 = fConstant1 + (afClose(lSummationIndex) - afBuyingPressure(lSummationIndex))
                    fPeriod1Denominator = fPeriod1Denominator + (afTrueRange(lSummationIndex))
                Next lSummationIndex
                ' Both sums are divided by the same period, which cancels in the ratio below.
                fConstant1 = fConstant1 / lPeriod1
                fPeriod1Denominator = fPeriod1Denominator / lPeriod1
            End If

            ' Get the second raw oscillator
            If (lIndex >= lPeriod2 - 1) Then
                For lSummationIndex = lIndex - lPeriod2 + 1 To lIndex
                    fConstant2 = fConstant2 + (afClose(lSummationIndex) - afBuyingPressure(lSummationIndex))
                    fPeriod2Denominator = fPeriod2Denominator + (afTrueRange(lSummationIndex))
                Next lSummationIndex
                fConstant2 /= lPeriod2
                fPeriod2Denominator /= lPeriod2
            End If

            ' Get third raw oscillator
            If (lIndex >= lPeriod3 - 1) Then
                For lSummationIndex = lIndex - lPeriod3 + 1 To lIndex
                    fConstant3 = fConstant3 + (afClose(lSummationIndex) - afBuyingPressure(lSummationIndex))
                    fPeriod3Denominator = fPeriod3Denominator + afTrueRange(lSummationIndex)
                Next lSummationIndex
                fConstant3 /= lPeriod3
                fPeriod3Denominator /= lPeriod3
            End If

            ' Filter exceptions
            If ((fPeriod1Denominator = 0) Or (fPeriod2Denominator = 0) Or (fPeriod3Denominator = 0)) Then
                ' Any zero denominator gives 0. Otherwise the ratios are weighted 4:2:1 over 7:
                ' ratios 0.6, 0.5 and 0.4 give (2.4 + 1.0 + 0.4) / 7 * 100 ≈ 54.29.
                afUltimateOsc(lIndex) = 0
            Else
                ' Combine the raw oscillators to get the ultimate oscillator
                afUltimateOsc(lIndex) = (((fConstant1 / fPeriod1Denominator) * 4) + ((fConstant2 / fPeriod2Denominator) * 2) + (fConstant3 / fPeriod3Denominator)) / 7 * 100
            End If

        Next lIndex

        indUltimateOscillator = True

    End Function

    Public Overrides Function indVerticalHorizontalFilter(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afClose() As Single, ByVal nPeriods As Integer, ByRef afVHF() As Single) As Boolean

        '--------------------------------------------------------------------------------
        ' Vertical Horizontal Filter
        ' 10/17/2007 - Begun
        '
        ' Input:    nStartRec
        '           nNumRec
        '           afClose()
        '           nPeriods
        '
        ' Output:   afVHF()
        '
        ' Returns:  True for success
        '           False for failure
        '--------------------------------------------------------------------------------

        If (nNumRec <= 0) Then Exit Function

        If (nPeriods <= 1) Then Exit Function

        ' Preserve keeps earlier values. The first carry below reads record nStartRec + nPeriods -
        ' 1, which this function never writes, so it gets whatever was kept there, or 0.
        ReDim Preserve afVHF(nStartRec + nNumRec - 1)

        Dim afHighestClose(nStartRec + nNumRec - 1) As Single
        Dim afLowestClose(nStartRec + nNumRec - 1) As Single
        Dim afPriceDiffAbs(nStartRec + nNumRec - 1) As Single
        Dim afSumPriceDiffAbs(nStartRec + nNumRec - 1) As Single
        Dim bCheck As Boolean
        Dim nIndex As Integer

        bCheck = indHighestHigh(nStartRec, nNumRec, afClose, nPeriods, afHighestClose)
        If Not bCheck Then Exit Function

        bCheck = indLowestLow(nStartRec, nNumRec, afClose, nPeriods, afLowestClose)
        If Not bCheck Then Exit Function

        ' Starts at nStartRec + 1 because of the previous close, so the change at nStartRec stays
        ' 0 inside the moving sum.
        For nIndex = nStartRec + 1 To nStartRec + nNumRec - 1
            afPriceDiffAbs(nIndex) = Math.Abs(afClose(nIndex) - afClose(nIndex - 1))
        Next nIndex

        bCheck = indMovingSum(nStartRec, nNumRec, afPriceDiffAbs, nPeriods, afSumPriceDiffAbs)
        If Not bCheck Then Exit Function

        For nIndex = nStartRec + nPeriods To nStartRec + nNumRec - 1
            ' Tests the current change, not the sum. A zero change carries the previous value
            ' forward.
            If (Not afPriceDiffAbs(nIndex) = 0) Then
                ' Net range over total path: highest 110, lowest 100 and changes summing to 25
                ' give 0.4.
                afVHF(nIndex) = (afHighestClose(nIndex) - afLowestClose(nIndex)) / afSumPriceDiffAbs(nIndex)
            Else
                afVHF(nIndex) = afVHF(nIndex - 1)
            End If
        Next nIndex

        indVerticalHorizontalFilter = True

    End Function
    Public Overrides Function indVolatilityRatio(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afVolatilityRatio() As Single) As Boolean

        '--------------------------------------------------------------------------------
        ' Calculates volatility ratio
        ' 05/26/00 - Begun
        '
        ' Input:    lStartRec
        '           lNumRec
        '           afHigh()
        '           afLow()
        '           afClose()
        '           lPeriods
        '
        ' Output:   afVolatilityRatio()
        '
        ' Returns:  True for success
        '           False for failure
        '--------------------------------------------------------------------------------
        If (lNumRec <= 0) Then Exit Function

        Dim lStopRec As Integer
        Dim lIndex As Integer
        Dim lIndex2 As Integer
        Dim fAverageTrueRange As Single

        lStopRec = lStartRec + lNumRec - 1
        If lStopRec < 0 Then Exit Function

        ReDim afVolatilityRatio(lStopRec)

        If (lStopRec > UBound(afClose) Or lStopRec > UBound(afHigh) Or lStopRec > UBound(afLow)) Then Exit Function
        If (lPeriods <= 0 Or lPeriods > lStopRec) Then Exit Function

        Dim afTrueRange(lStopRec) As Single

        ' Set the true range of the 0th record to its high-low range
        afTrueRange(0) = Math.Abs(afHigh(0) - afLow(0))

        ' True ranges are built from record 0 so windows can reach before lStartRec. Record 0 uses
        ' high minus low.
        For lIndex = 1 To lStopRec
            ' Loop to get the true range array
            afTrueRange(lIndex) = ATR(afHigh(lIndex), afLow(lIndex), afClose(lIndex - 1))
        Next lIndex

        For lIndex = lStartRec To lStopRec
            ' Perform smoothing on the true range array to get the average true range
            '   at that point
            afVolatilityRatio(lIndex) = FLT_FLOOR

            ' Absolute index test: records before lPeriods - 1 keep FLT_FLOOR. True range 3
            ' against an average of 2 gives 1.5.
            If (lIndex >= lPeriods - 1) Then
                fAverageTrueRange = 0

                For lIndex2 = lIndex - lPeriods + 1 To lIndex
                    fAverageTrueRange = fAverageTrueRange + afTrueRange(lIndex2)
                Next lIndex2

                fAverageTrueRange = fAverageTrueRange / lPeriods
                ' Skips the store, so a zero average leaves FLT_FLOOR in place.
                If (fAverageTrueRange = 0) Then Continue For


                ' Put the result into the output array
                afVolatilityRatio(lIndex) = afTrueRange(lIndex) / fAverageTrueRange
            End If
        Next lIndex

        indVolatilityRatio = True

    End Function

    Public Overrides Function indVolatilityPriceRatio(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lVolPeriods As Integer, ByVal lMAPeriods As Integer, ByRef afVolatilityPriceRatio() As Single) As Boolean

        '-------------------------------------------------------------------------------
        ' Wilder's volatility, the ratio of that volatility to the closing price
        '     of each day, and then a simple moving average of that ratio
        ' 7/29/1998 - Library Begun
        '
        ' Input:    lStartRec
        '           lNumRec
        '           afHigh()
        '           afLow()
        '           afClose()
        '           lVolPeriods
        '           lMAPeriods
        '
        ' Output:   afVolatilityPriceRatio()
        '
        ' Returns:  True for success
        '           False for failure
        '-------------------------------------------------------------------------------
        If lNumRec <= 0 Then Exit Function

        Dim bCheck As Boolean
        Dim lStopRec As Integer
        Dim lIndex As Integer
        ' Left unsized here. indWildersVolatility resizes it through ByRef.
        Dim afVolatility() As Single

        lStopRec = lStartRec + lNumRec - 1

        ReDim afVolatilityPriceRatio(lStopRec)

        Dim afVolPriceRat(lStopRec) As Single

        bCheck = indWildersVolatility(lStartRec, lNumRec, afHigh, afLow, afClose, lVolPeriods, afVolatility)
        If Not bCheck Then Exit Function
        ' Get the ratio of the volatility to the closing price
        For lIndex = lStartRec To lStopRec
            ' Non-positive closes give 0 instead of a negative or infinite ratio. Volatility 2 on
            ' close 50 gives 0.04.
            If afClose(lIndex) > 0 Then
                afVolPriceRat(lIndex) = afVolatility(lIndex) / afClose(lIndex)
            Else
                afVolPriceRat(lIndex) = 0
            End If
        Next lIndex

        ' Add the moving average to the array
        bCheck = indSimpleMovAvg(lStartRec, lNumRec, afVolPriceRat, lMAPeriods, afVolatilityPriceRatio)
        ' lMAPeriods is checked only inside indSimpleMovAvg. On failure the output is already
        ' resized and zeroed.
        If Not bCheck Then Exit Function

        indVolatilityPriceRatio = True
    End Function

    Public Overrides Function indWildersVolatility(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afWVI() As Single) As Boolean

        '--------------------------------------------------------------------------------
        ' Wilder's volatility - measure of the degree of price fluctuation.
        ' Value is calculated using true range
        ' 7/29/1998
        '
        ' Input:    lStartRec
        '           lNumRec
        '           afHigh()
        '           afLow()
        '           afClose()
        '           lPeriods
        '
        ' Output:   afWVI()
        '
        ' Returns:  True for success
        '           False for failure
        '--------------------------------------------------------------------------------
        Dim lStopRec As Integer
        Dim lIndex As Integer
        Dim fValue As Single
        Dim afTrueRange() As Single

        If (lNumRec <= 0) Then Exit Function

        lStopRec = lStartRec + lNumRec - 1
        If (lStopRec < 0) Then Exit Function

        ReDim afTrueRange(lStopRec)
        ReDim afWVI(lStopRec)

        If (lStopRec > UBound(afClose) Or lStopRec > UBound(afHigh) Or lStopRec > UBound(afLow)) Then Exit Function

        ' lPeriods <= lStopRec keeps the seed index and the loop start inside the array.
        If (lPeriods <= 0 Or lPeriods > lStopRec) Then Exit Function

        afTrueRange(0) = Math.Abs(afHigh(0) - afLow(0))
        fValue = afTrueRange(0)

        ' Get the average of the ranges and store in the output array for just
        '   beyond the initial condition
        For lIndex = 1 To lPeriods - 1
            'This generates the afTrueRange
            afTrueRange(lIndex) = ATR(afHigh(lIndex), afLow(lIndex), afClose(lIndex - 1))
            fValue += afTrueRange(lIndex)
        Next lIndex

        ' The seed is the plain average of the first lPeriods true ranges from record 0, whatever
        ' lStartRec is. Records below lPeriods - 1 stay 0.
        afWVI(lPeriods - 1) = fValue / lPeriods

        ' Smooth the true range data and set the output array
        ' 30 lPeriods, result for 31st is (29 * previous value + last atr value)/30
        For lIndex = lPeriods To lStopRec
            ' With 14 periods, a previous value of 2.0 and a true range of 3.0 give (13 * 2.0 +
            ' 3.0) / 14 ≈ 2.071.
            afTrueRange(lIndex) = ATR(afHigh(lIndex), afLow(lIndex), afClose(lIndex - 1))

            'Volatility results
            afWVI(lIndex) = (((lPeriods - 1) * (afWVI(lIndex - 1))) + afTrueRange(lIndex)) / lPeriods

        Next lIndex


        indWildersVolatility = True

    End Function

    Public Overrides Function indZeroLagExponentialMovingAverage(ByVal lStartRec As Integer,
        ByVal lNumRec As Integer,
        ByRef afPrice() As Single,
        ByVal lPeriods As Integer,
        ByRef afZEMA() As Single) As Boolean

        '--------------------------------------------------------------------------------
        ' Zero Lag EMA by John Ehlers
        ' 8/23/99 - Begun
        '
        ' Input:    lStartRec
        '           lNumRec
        '           afPrice()
        '           lPeriods
        ' 
        ' Output:   afZEMA()
        ' 
        ' Returns:  True for success
        '           False for failure
        '--------------------------------------------------------------------------------
        If (lNumRec <= 0) Then Exit Function

        If (lPeriods <= 0) Then Exit Function
        If (lPeriods > lStartRec + lNumRec - 1) Then Exit Function

        If (lStartRec + lNumRec - 1 < 0) Then Exit Function
        If (lStartRec + lNumRec - 1 > UBound(afPrice)) Then Exit Function

        Dim fWeighting As Single
        Dim lLag As Integer
        Dim lIndex As Integer
        Dim lFirst As Integer
        Dim bFlag As Boolean
        Dim afLast(lStartRec + lNumRec - 1) As Single ' Last day price internal

        ReDim afZEMA(lStartRec + lNumRec - 1)

        ' The formula reads afLast(lIndex - 1), so work starts at record 1 at least, and record 0
        ' is marked as having no value.
        If lStartRec < 1 Then
            lFirst = 1
            afZEMA(0) = FLT_FLOOR
        Else
            lFirst = lStartRec
        End If

        ' step 1, get the weight
        fWeighting = (2 / (lPeriods + 1))

        ' step 2, find lag
        lLag = (lPeriods - 1) / 2
        ' lLag always ends up even. The line above rounds (lPeriods - 1) / 2 to the nearest even
        ' integer under Option Strict Off. So 10 periods gives 4.5 -> 4, 8 gives 3.5 -> 4, 6 gives
        ' 2.5 -> 2, and 7 gives 3, which this step bumps to 4.
        If (lLag Mod 2 = 1) Then lLag += 1

        ' Get the exponential moving average for price, store in temp array
        bFlag = indExpMovAvg(lStartRec, lNumRec, afPrice, lPeriods, afLast)
        If (bFlag = True) Then

            ' Compute for result
            For lIndex = lFirst To lStartRec + lNumRec - 1

                afZEMA(lIndex) = FLT_FLOOR
                ' The test uses the absolute index, not lStartRec. Records up to lPeriods - 1
                ' keep FLT_FLOOR, as the EMA read at the previous record has no value before it.
                If (lIndex >= lPeriods) Then
                    ' Adds 2 * price minus the price lLag records back, and blends it with the EMA
                    ' at the previous record. With 9 periods the weight is 0.2 and lLag is 4. lLag
                    ' never exceeds lPeriods - 1 and lIndex is at least lPeriods - 1, so lIndex -
                    ' lLag never drops below 0.
                    afZEMA(lIndex) = (fWeighting * ((2 * afPrice(lIndex)) - afPrice(lIndex - lLag))) + ((1 - fWeighting) * (afLast(lIndex - 1)))
                End If

            Next lIndex

            indZeroLagExponentialMovingAverage = True
        End If

    End Function

End Class
