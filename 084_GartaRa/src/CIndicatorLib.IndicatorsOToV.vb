Option Strict Off
Option Explicit On

Imports CallaRo.Constants
Imports CallaRo.Trace
Imports PelviLix.Common

Partial Public Class CIndicatorLib
    Inherits CallaRo.CIndicatorLibBase

    ' **** On Balance Volume Indicator ****
    ' typically 75 points recommended
    ' This routine calculates the On Balance Volume Indicator
    'This routine assumes that array indexing to a data array goes as follows:
    '  1st.        2nd.            3rd.
    '  close   previous close      volume
    '
    ' Input variables:
    '  long    lStartRec       Starting record number in data array
    '  long    lNumRec         No. of records to process
    '  array   afClose         Array of closing prices
    '  array   afVolume        Array of volume for each period
    Public Overrides Function indOnBalanceVol(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                               ByRef afClose() As Single, ByRef afVolume() As Single, _
                                               ByRef afOBVolume() As Single) As Boolean

        If lNumRec <= 0 Then
            Exit Function
        End If

        ' The output array must reach the last record before its element at lStartRec is passed
        ' along with lNumRec. Preserve keeps values below lStartRec.
        ReDim Preserve afOBVolume(lStartRec + lNumRec - 1)
        indOnBalanceVol = indOnBalanceVolCPP(afClose(lStartRec), afVolume(lStartRec), _
                          afOBVolume(lStartRec), _
                          lNumRec)
    End Function


    ' ** Parabolic SAR Indicator **
        ' 150 points recommended
        ' Developed by Welles Wilder.  Applies to any time frame; but, does not
        '  apply to across time frames.
        '
        'This routine assumes that array indexing to a data array goes as follows:
        '  1st.        2nd.        3rd.
        '  high        low        close
        '
        ' Input variables:
        '  integer nStartRec         Starting record number in data array
        '  integer nNumRec           No. of records to process
        '  array   afHigh            Array of high prices
        '  array   afLow             Array of low prices
        '  array   afClose           Array of closing prices
        '  single  fSARStep          Step factor (i.e., 0.02)
        '  single  fSARMax           Maximum value (i.e., 0.2)
        '
        ' Output variables:
        '  array   afParabolicSAR    Array of parabolic SAR values
    Public Overrides Function indParabolicSAR(ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
                                               ByRef afHigh() As Single, ByRef afLow() As Single, _
                                               ByRef afClose() As Single, ByVal fSARStep As Single, _
                                               ByVal fSARMax As Single, ByRef afParabolicSAR() As Single) As Boolean
    Dim fEP, _
        fSAR, _
        fAF As Single
    Dim i As Integer
    Dim nCount, _
        nTrend As Integer

        If nNumRec <= 0 Then
            Exit Function 'INDFAILED
        End If

        ' Records before nStartRec are left at zero by the non-preserving ReDim.
        ReDim afParabolicSAR(nStartRec + nNumRec - 1)
        fAF = 0.02
        nTrend = 1
        ' Starts in an uptrend, so the first SAR is the first bar's low.
        fEP = afHigh(nStartRec)
        fSAR = afLow(nStartRec)
        For i = nStartRec To nStartRec + nNumRec - 1
            ' On a trend's first bar the SAR is the stored fSAR. The acceleration restarts at 0.02
            ' whatever fSARStep is, and the extreme point restarts from this bar's high or low.
            If nCount = 0 Then
                fAF = 0.02
                afParabolicSAR(i) = fSAR
                If nTrend = 1 Then
                    fEP = afHigh(i)
                Else
                    fEP = afLow(i)
                End If
            End If

            If nTrend = 1 Then 'Uptrend:
                If nCount > 0 Then
                    ' Moves the SAR toward the extreme point by fAF of the gap. For example, prior
                    ' SAR 10, EP 12 and fAF 0.04 give 10.08.
                    afParabolicSAR(i) = afParabolicSAR(i - 1) + fAF * (fEP - afParabolicSAR(i - 1))
                    If i > 1 Then
                        ' In an uptrend the SAR may not rise above either of the two prior lows;
                        ' it is pulled down to the lower of them. These prior bars can lie before
                        ' nStartRec.
                        If afParabolicSAR(i) > afLow(i - 1) Or afParabolicSAR(i) > afLow(i - 2) Then
                            If afLow(i - 2) < afLow(i - 1) Then
                                afParabolicSAR(i) = afLow(i - 2)
                            Else
                                afParabolicSAR(i) = afLow(i - 1)
                            End If
                        End If
                    Else
                        ' Only one prior low is checked when i is 1, as index i - 2 would be
                        ' negative.
                        If afParabolicSAR(i) > afLow(i - 1) Then
                            afParabolicSAR(i) = afLow(i - 1)
                        End If
                    End If

                    ' Each new high raises fAF by fSARStep, capped at fSARMax.
                    If afHigh(i) > fEP Then
                        fEP = afHigh(i)
                        fAF = fAF + fSARStep
                        If fAF > fSARMax Then
                            fAF = fSARMax
                        End If
                    End If
                    ' fSAR keeps the highest extreme of the uptrend, so after a reversal the
                    ' downtrend's first SAR is that high.
                    If fEP > fSAR Then
                        fSAR = fEP
                    End If
                End If
                ' The reversal test also runs on a trend's first bar, so a trend can last a single
                ' bar.
                If afLow(i) < afParabolicSAR(i) Then 'do trend reversal
                    nTrend = -1
                    nCount = -1
                End If
            Else 'Downtrend:
                If nCount > 0 Then
                    afParabolicSAR(i) = afParabolicSAR(i - 1) + fAF * (fEP - afParabolicSAR(i - 1))
                    If i > 1 Then
                        ' This mirrors the uptrend rule: the SAR may not fall below either of the
                        ' two prior highs.
                        If afParabolicSAR(i) < afHigh(i - 1) Or afParabolicSAR(i) < afHigh(i - 2) Then
                            If afHigh(i - 2) > afHigh(i - 1) Then
                                afParabolicSAR(i) = afHigh(i - 2)
                            Else
                                afParabolicSAR(i) = afHigh(i - 1)
                            End If
                        End If
                    Else
                        If afParabolicSAR(i) < afHigh(i - 1) Then
                            afParabolicSAR(i) = afHigh(i - 1)
                        End If
                    End If

                    If afLow(i) < fEP Then
                        fEP = afLow(i)
                        fAF = fAF + fSARStep
                        If fAF > fSARMax Then
                            fAF = fSARMax
                        End If
                    End If
                    ' fSAR keeps the lowest extreme of the downtrend, which becomes the first SAR
                    ' after the next reversal.
                    If fEP < fSAR Then
                        fSAR = fEP
                    End If
                End If
                If afHigh(i) > afParabolicSAR(i) Then 'do trend reversal
                    nTrend = 1
                    nCount = -1
                End If
            End If
            ' nCount is 0 on the first bar of every trend. A reversal sets it to -1, so this
            ' increment brings it back to 0 for the next bar.
            nCount += 1
        Next i
        Return True

    End Function


    ' ** Price Rate of Change Indicator **
        ' Same as Momentum or Roc Volume.  50 points recommended.
        '
        'This routine assumes that array indexing to a data array goes as follows:
        '  1st.        2nd.        3rd.       nth record
        '  close   previous close  close  ...   close
        '
        ' Input variables:
        '  integer lStartRec       Starting record number in data array
        '  integer lNumRec         No. of records to process
        '  array   afClose         Array of closing prices
        '  integer nPeriods        Number of periods to calc. Momentum
        '
        ' Output variables:
        '  array   afROC           Array of momentum values
    Public Overrides Function indPriceRateOfChange(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                                    ByRef afClose() As Single, ByVal nPeriods As Integer, _
                                                    ByRef afROC() As Single) As Boolean

        If lNumRec <= 0 Then
            Exit Function
        End If
        ' nPeriods must be positive and no larger than the last index.
        If nPeriods > lStartRec + lNumRec - 1 Or nPeriods <= 0 Then
            Exit Function 'INDFAILED
        End If

        ReDim Preserve afROC(lStartRec + lNumRec - 1)
        indPriceRateOfChange = indPriceRateOfChangeCPP(afClose(lStartRec), nPeriods, _
                               afROC(lStartRec), lNumRec)

    End Function

    ' **** Random Walk Index ****
        'This routine calculates the Random Walk Index.  When the RWIlow is greather
        'than 1, then the market is seen as being in a downtrend.  When the RWIhigh
        'is greater than 1, then the market is in an uptrend.  In a random "walk"
        'market, the RWIhigh is approximately equal to the RWIlow, both being less
        'than 1 (non-trending market).  The RWIsum is equal to RWIhigh - RWIlow and
        'can be used for generating buy/sell signals.
        '
        'This routine assumes that array indexing to a data array goes as follows:
        '  1st.        2nd.         3rd.        4th.
        '  close   previousClose    high        low
        '
        ' Input variables:
        '  integer nStartRec         Starting record number in data array
        '  integer nNumRec           No. of records to process
        '  array   afHigh            Array of high prices
        '  array   afLow             Array of low prices
        '  array   afClose           Array of closing prices
        '  integer nLBMin            Minimum number of the look back (Min 2)
        '  integer nLBMax            Maximum number of periods, should be
        '                                      somewhere around 5-7 days.
        '
        ' Output variables:
        '  array   afRWIHigh           Array of RWIhigh values
        '  array   afRWILow            Array of RWIlow values
        '  array   afRWISum            Array of RWIsum values
        '
    Public Overrides Function indRandomWalk(ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
                                             ByRef afHigh() As Single, ByRef afLow() As Single, _
                                             ByRef afClose() As Single, ByVal nLBMin As Integer, _
                                             ByVal nLBMax As Integer, ByRef afRWIHigh() As Single, _
                                             ByRef afRWILow() As Single, ByRef afRWISum() As Single) As Boolean
    Dim afTR() As Single
    Dim afMA() As Single
    Dim nMA As Integer
    Dim fRWIH1, _
        fRWIL1, _
        fSum1, _
        fDiv1, _
        fDiv2 As Single
    Dim bRet As Boolean
    Dim nSub1, _
        nSub2, _
        nI As Integer

        'Do some ERROR CHECKING:
        If Math.Max(nLBMin, nLBMax) > nNumRec Then
            Exit Function 'INDFAILED
        End If

        ' Needs at least max(nLBMin, nLBMax) records. Outputs before nStartRec + nLBMax stay at
        ' zero.
        ReDim afRWIHigh(nStartRec + nNumRec - 1)
        ReDim afRWILow(nStartRec + nNumRec - 1)
        ReDim afRWISum(nStartRec + nNumRec - 1)
        ReDim afTR(nStartRec + nNumRec - 1)
        ReDim afMA(nLBMax - 1)

        For nI = 0 To nLBMax - 1
            afMA(nI) = 0.0#
        Next nI
        For nI = nStartRec To nStartRec + nNumRec - 1
            afRWIHigh(nI) = 0.0#
            afRWILow(nI) = 0.0#
        Next nI

        ' Calculate the True Range
        bRet = indTrueRange(nStartRec, nNumRec, afHigh, afLow, afClose, afTR)
        ' The true range fills afTR, and a failure there ends the whole calculation.
        If Not bRet Then
            indRandomWalk = False
            Exit Function
        End If

        ' Calculate the moving averages of the True Range
        For nI = nLBMax To 1 Step -1
            ' afMA(k - 1) averages the last k true ranges at indices nStartRec through nStartRec +
            ' nLBMax - 1. With nStartRec = 0 and nLBMax = 3: afMA(0) = TR(2), afMA(1) = (TR(1) +
            ' TR(2)) / 2, and afMA(2) = (TR(0) + TR(1) + TR(2)) / 3.
            For nSub1 = nStartRec + nLBMax - 1 To nStartRec + nLBMax - nI Step -1
                afMA(nI - 1) = afMA(nI - 1) + afTR(nSub1)
            Next nSub1
            afMA(nI - 1) = afMA(nI - 1) / nI
        Next nI

        ' Calculate the Random Walk Index
        For nI = nStartRec + nLBMax To nStartRec + nNumRec - 1
            ' For each record the lookbacks n run from nLBMax down to nLBMin + 2, and nSub1 equals
            ' n, the distance from nSub2 to nI. With nLBMin = 2 and nLBMax = 7 the lookbacks are
            ' 7, 6, 5 and 4.
            fRWIH1 = 0#
            fRWIL1 = 0#
            fDiv1 = 0#
            fSum1 = 0#
            nSub1 = nLBMax
            For nSub2 = nI - nLBMax To nI - (nLBMin + 1) - 1
                ' The divisor is the n-bar average true range times the square root of n. For
                ' example, an average of 2 over 4 bars gives 4.
                fDiv2 = afMA(nSub1 - 1) * CSng(Math.Sqrt(Math.Abs(nSub1)))
                ' When the divisor is zero, the ratios from the previous lookback are kept rather
                ' than reset.
                If fDiv2 <> 0 Then
                    fDiv1 = (afHigh(nI) - afLow(nSub2)) / fDiv2
                    fSum1 = (afHigh(nSub2) - afLow(nI)) / fDiv2
                End If
                If fDiv1 > fRWIH1 Then fRWIH1 = fDiv1
                If fSum1 > fRWIL1 Then fRWIL1 = fSum1
                nSub1 -= 1
            Next nSub2
            afRWIHigh(nI) = fRWIH1
            ' The low index is stored negated; the sum below uses the positive value.
            afRWILow(nI) = -fRWIL1
            ' Only the part of each index above 1 counts toward the sum. For example, high 1.4 and
            ' low 0.8 give a sum of 0.4.
            If fRWIH1 > 1.0# Then
                fRWIH1 = fRWIH1 - 1.0#
            Else
                fRWIH1 = 0.0#
            End If
            If fRWIL1 > 1.0# Then
                fRWIL1 = fRWIL1 - 1.0#
            Else
                fRWIL1 = 0.0#
            End If
            afRWISum(nI) = fRWIH1 - fRWIL1

            ' Recalculation for the moving averages of the TRs
            For nMA = 0 To nLBMax - 1
                ' Slides each k-bar average one bar forward: it turns the average back into a sum,
                ' adds the true range at nI and drops the one k bars back. This must follow the
                ' index calculation so that the next record sees averages ending at nI. Because it
                ' repeats in Single precision, rounding accumulates over long series.
                afMA(nMA) = afMA(nMA) * (nMA + 1)
                afMA(nMA) = afMA(nMA) + afTR(nI)
                afMA(nMA) = afMA(nMA) - afTR(nI - (nMA + 1))
                afMA(nMA) = afMA(nMA) / (nMA + 1)
            Next nMA
        Next nI

        ' bRet can only be True here, since failures returned earlier.
        Return bRet

    End Function

    ' *** LINEAR REGRESSION INDICATOR FUNCTIONS ***

    ' ** Least Squares Fit Indicator **
        ' typically 100 points recommended.
        ' This gives a straight line fit from what ever number of previous points you use to
        ' the current point.
        '
        ' If the x values are not known, then they can be set to sequential integers
        '  beginning with 0.
        '
        ' Input variables:
        '  integer nStartRec           Starting record number in data array
        '  integer nNumRec             No. of records to process
        '  array   anX                 Array of x-axis values
        '  array   afData              Array of data values
        '  integer nPeriods            Number of periods in each regression
        '
        ' Output variables:
        '  array   afSlope             Array of slopes
        '  array   afIntercept         Array of y-axis intercepts
    Public Overrides Function indLeastSquaresFit(ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
                                                  ByRef anX() As Integer, ByRef afData() As Single, _
                                                  ByVal nPeriods As Integer, ByRef afSlope() As Single, _
                                                  ByRef afIntercept() As Single) As Boolean
    Dim dSumX, _
        dSumXY, _
        dSumYVals, _
        dSumXSqr, _
        dDenominator As Double
    Dim nI As Integer

        If nNumRec <= 1 Then
            Exit Function 'INDFAILED
        End If
        ' nPeriods may not exceed the highest index plus one.
        If nPeriods > nStartRec + nNumRec Or nPeriods <= 0 Then
            Exit Function 'INDFAILED
        End If

        ' Preserve keeps any values below nStartRec, which the previous-slope fallback can read.
        ReDim Preserve afSlope(nStartRec + nNumRec - 1)
        ReDim Preserve afIntercept(nStartRec + nNumRec - 1)

        ' If the x values aren't known, then they can be set to be sequential integers
        '  beginning with 0.
        If anX Is Nothing Then
            ' With no x values, x is set to the record index. anX is ByRef, so the caller receives
            ' this array, with zeros before nStartRec.
            ReDim anX(nStartRec + nNumRec - 1)
            For nI = nStartRec To nStartRec + nNumRec - 1
                anX(nI) = nI
            Next nI
        End If


        'Calculate slopes:
        For nI = nStartRec To nStartRec + nNumRec - 1
            ' Keeps running sums of x, y, x squared and x times y over the last nPeriods records,
            ' dropping the oldest once the window is full.
            If nI >= nStartRec + nPeriods Then
                dSumX = dSumX - anX(nI - nPeriods)
                dSumYVals = dSumYVals - afData(nI - nPeriods)
                dSumXSqr = dSumXSqr - anX(nI - nPeriods) * anX(nI - nPeriods)
                dSumXY = dSumXY - anX(nI - nPeriods) * afData(nI - nPeriods)
            End If
            dSumX = dSumX + anX(nI)
            dSumYVals = dSumYVals + afData(nI)
            dSumXSqr = dSumXSqr + anX(nI) * anX(nI)
            dSumXY = dSumXY + anX(nI) * afData(nI)

            ' Slope is (n*Sxy - Sx*Sy) / (n*Sxx - Sx^2). For x = 0, 1, 2 and y = 1, 3, 5: Sx = 3,
            ' Sy = 9, Sxx = 5 and Sxy = 13, so slope = (39 - 27) / 6 = 2 and intercept = (9 - 6) /
            ' 3 = 1.
            dDenominator = nPeriods * dSumXSqr - dSumX * dSumX
            ' With Option Strict Off the Double is tested as a Boolean, which is true when
            ' non-zero. A zero denominator occurs when all x in the window are equal; it keeps the
            ' previous slope, or 0 at index 0.
            If dDenominator Then
                afSlope(nI) = (nPeriods * dSumXY - dSumX * dSumYVals) / dDenominator
            Else
                If nI > 0 Then
                    afSlope(nI) = afSlope(nI - 1)
                Else
                    afSlope(nI) = 0.0#
                End If
            End If
            ' The intercept at nStartRec is afterwards replaced by that record's own data value.
            afIntercept(nI) = (dSumYVals - afSlope(nI) * dSumX) / nPeriods
        Next nI

        'Set the first one (s/b no intercept):
        afIntercept(nStartRec) = afData(nStartRec)

        Return True

    End Function


    ' ** Relative Strength Indicator **
        ' 200 points recommended
        '
        'This routine assumes that array indexing to a data array goes as follows:
        '  1st.        2nd.        3rd.       nth record
        '  close   previous close  open   ...   close
        '
        ' Input variables:
        '  integer nStartRec         Starting record number in data array
        '  integer nNumRec           No. of records to process
        '  integer nPeriods          No. of periods to process
        '  integer nUnitType         False means prices are used in calculating the
        '                                indicator.  True means that any values used
        '                                must be divided by the first price in the
        '                                in the sample.
        '  array   afTargetClose     Array of closing prices for the target security
        '  array   afReferenceClose  Array of closing prices for the reference index
        '
        ' Output variables:
        '  array   afRelativeStrength  Array of relative strength values
    Public Overrides Function indRelativeStrength(ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
                                                   ByVal nPeriods As Integer, ByVal nUnitType As CallaRo.enuUnitType, _
                                                   ByRef afTargetClose() As Single, ByRef afReferenceClose() As Single, _
                                                   ByRef afRelativeStrength() As Single) As Boolean
    Dim afNumerator() As Single
    Dim afDenominator() As Single
    Dim afRelStr() As Single
    Dim i As Integer

        If nNumRec <= 0 Then
            Exit Function 'INDFAILED
        End If

        indRelativeStrength = False
        ReDim afNumerator(nStartRec + nNumRec - 1)
        ReDim afDenominator(nStartRec + nNumRec - 1)
        ReDim afRelStr(nStartRec + nNumRec - 1)
        ReDim afRelativeStrength(nStartRec + nNumRec - 1)

        ' Units mode takes the per-record ratio of target to reference close and smooths it with
        ' an exponential average over nPeriods. A reference at the marker or zero gives a ratio of
        ' 0.
        If nUnitType = 1 Then 'RS is based on units matrix
            ' This loop starts at index 0, not nStartRec, so both arrays must cover every index up
            ' to the last record.
            For i = 0 To nStartRec + nNumRec - 1
                If Not afReferenceClose(i) = FLT_FLOOR And Not afReferenceClose(i) = 0.0# Then
                    afNumerator(i) = afTargetClose(i) / afReferenceClose(i)
                Else
                    afNumerator(i) = 0.0#
                End If
            Next
            indRelativeStrength = indExpMovAvg(nStartRec, nNumRec, afNumerator, nPeriods, afRelativeStrength)
        Else 'RS is based on a percent comparison
            ' Percent mode compares each series' change over nPeriods. Target 100 to 110 gives
            ' 1.10, reference 50 to 52.5 gives 1.05, and the result is about 1.048. Records below
            ' nPeriods stay 0. A negative nPeriods is raised to 0, which compares each close with
            ' itself.
            nPeriods = Math.Max(nPeriods, 0)
            For i = nPeriods To nStartRec + nNumRec - 1
                If Not afTargetClose(i) = FLT_FLOOR And Not afTargetClose(i - nPeriods) = 0.0# Then
                    afNumerator(i) = afTargetClose(i) / afTargetClose(i - nPeriods)
                Else
                    afNumerator(i) = 0.0#
                End If
                If Not afReferenceClose(i) = FLT_FLOOR And Not afReferenceClose(i - nPeriods) = 0.0# Then
                    afDenominator(i) = afReferenceClose(i) / afReferenceClose(i - nPeriods)
                Else
                    afDenominator(i) = 0.0#
                End If
                ' A zero denominator from a missing or zero reference gives 0 instead of a
                ' division.
                If Not afDenominator(i) = 0.0# Then
                    afRelativeStrength(i) = afNumerator(i) / afDenominator(i)
                Else
                    afRelativeStrength(i) = 0.0#
                End If
            Next
            indRelativeStrength = True
        End If

    End Function


    ' ** Relative Strength Index Indicator **
        ' Typically 50 days recommended.
        '
        'This routine assumes that array indexing to a data array goes as follows:
        '  1st.        2nd.        3rd.       nth record
        '  close   previous close  open   ...   close
        '
        ' Input variables:
        '  long    lStartRec       Starting record number in data array
        '  long    lNumRec         No. of records to process
        '  array   afClose         Array of closing prices
        '  integer nPeriods        No. of periods to use (typically 30)
        '
        ' Output variables:
        '  array   afRSI           Array of RSI values
    Public Overrides Function indRelStrengthIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                                   ByRef afClose() As Single, ByVal nPeriods As Integer, _
                                                   ByRef afRSI() As Single) As Boolean

        If lNumRec <= 0 Then
            Exit Function 'INDFAILED
        End If
        ' nPeriods must be positive and no larger than the last index.
        If nPeriods > lStartRec + lNumRec - 1 Or nPeriods <= 0 Then
            Exit Function 'INDFAILED
        End If

        ReDim Preserve afRSI(lStartRec + lNumRec - 1)
        indRelStrengthIndex = indRelStrengthIndexCPP(afClose(lStartRec), nPeriods, _
                              afRSI(lStartRec), lNumRec)
    End Function

    ' ** Running Average Price Indicator **
        '
        'This routine assumes that array indexing to a data array goes as follows:
        '  1st.        2nd.         nth record
        '  close       close   ...   close
        '
        ' Input variables:
        '  integer nStartRec       Starting record number in data array
        '  integer nNumRec         No. of records to process
        '  array   afClose         Array of closing prices
        '
        ' Output variables:
        '  array   afRunAvgPrice   Array of running average price values
    Public Overrides Function indRunningAveragePrice(ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
                                                      ByRef afClose() As Single, ByRef afRunAvgPrice() As Single) As Boolean
    Dim nI, nPeriods As Integer
    Dim RunSum As Single

        ' Validate inputs:
        If nNumRec < 1 Then Return False

        ReDim Preserve afRunAvgPrice(nStartRec + nNumRec - 1) 'make sure array is appropriately dimensioned
        nPeriods = 1
        ' Cumulative mean of all closes from nStartRec. For example, 10, 20, 30 give 10, 15, 20.
        For nI = nStartRec To nStartRec + nNumRec - 1 'calculate running average price
            RunSum += afClose(nI)
            afRunAvgPrice(nI) = RunSum / nPeriods
            nPeriods += 1
        Next
        Return True

    End Function

    ' ** Simple Moving Average Indicator **
    'This routine assumes that array indexing to a data array goes as follows:
    '  1st.        2nd.         3rd.       nth record
    '  close   previous close  close  ...   close
    '
    ' Input variables:
    '  integer lStartRec       Starting record number in data array
    '  integer lNumRec         No. of records to process
    '  array   afData          Array of data values
    '  integer nPeriods        Number of periods to average
    '
    ' Output variables:
    '  array   afMovAvg        Array of moving averages
    Public Overrides Function indSimpleMovAvg(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                               ByRef afData() As Single, ByVal nPeriods As Integer, _
                                               ByRef afMovAvg() As Single) As Boolean
    Dim afTmpBuff() As Single
    Dim bRet As Boolean

        If lNumRec <= 0 Then
            Exit Function 'INDFAILED
        End If
        If nPeriods > lStartRec + lNumRec Or nPeriods <= 0 Then
            Exit Function 'INDFAILED
        End If
        ' afData must reach the last requested record.
        If lStartRec + lNumRec > afData.Length Then
            Exit Function 'INDFAILED
        End If

        ' NOTE: have to use temporary buffer since indSimpleMovAvgCPP() algorithm
        '  uses the output buffer as scratchpad.
        ReDim Preserve afMovAvg(lStartRec + lNumRec - 1)
        ' When lStartRec is 0 the routine writes straight into afMovAvg. Otherwise it writes to a
        ' full-length scratch array, and only results from lStartRec + nPeriods - 1 on are copied,
        ' so earlier slots keep what afMovAvg held before.
        If lStartRec <= 0 Then 'use position afData as incoming moving avg values
            bRet = indSimpleMovAvgCPP(afData(lStartRec), nPeriods, afMovAvg(lStartRec), _
                                      lNumRec) 'output is position of destination buffer
        Else 'need some validation
            ReDim afTmpBuff(lStartRec + lNumRec - 1)
            bRet = indSimpleMovAvgCPP(afData(lStartRec), nPeriods, afTmpBuff(lStartRec), _
                                      lNumRec) 'output is position of destination buffer
            If bRet Then 'set values to temp buffer values
                For i As Integer = lStartRec + nPeriods - 1 To lStartRec + lNumRec - 1
                    afMovAvg(i) = afTmpBuff(i)
                Next
            End If
        End If
        Return bRet

    End Function

    ' *** STATISTICAL FUNCTIONS ***

    ' ** Standard Error Bands Indicator **
    '  typically 50-100 points recommended
    Public Overrides Function indStandardErrorBands(ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
                                                     ByRef afPrice() As Single, ByVal nLRPeriods As Integer, _
                                                     ByVal nSmoothingP As Integer, ByVal nOffset As Integer, _
                                                     ByRef afLower() As Single, ByRef afMid() As Single, _
                                                     ByRef afUpper() As Single) As Boolean
    Dim afBottomRaw(), afTopRaw(), afStdError(), afLinReg() As Single
    Dim bRet As Boolean
    Dim i As Integer
    Dim fsdf As Single

        If nNumRec <= 0 Then
            indStandardErrorBands = False ' INDFAILED
            Exit Function
        End If
        If nLRPeriods <= 1 Then
            indStandardErrorBands = False ' INDFAILED
            Exit Function
        End If
        If nSmoothingP <= 0 Then
            indStandardErrorBands = False ' INDFAILED
            Exit Function
        End If
        If nOffset < 0 Then
            indStandardErrorBands = False ' INDFAILED
            Exit Function
        End If

        ' Calculate the standard deviation, LR curve in two steps
        bRet = indLinearRegressionCurve(nStartRec, nNumRec, afPrice, nLRPeriods, afLinReg) 'linear regression
        ' The regression and the deviation use the same nLRPeriods window.
        If bRet = False Then 'INDFAILED
            Return False
        End If
        ' Exit Function returns the default False.
        bRet = indStdDev(nStartRec, nNumRec, afPrice, nLRPeriods, afStdError) : If bRet = False Then Exit Function 'INDFAILED

        ' Calculate and smooth the bands
        ReDim afBottomRaw(nStartRec + nNumRec - 1)
        ReDim afTopRaw(nStartRec + nNumRec - 1)
        ' The first nLRPeriods - 1 records have no deviation yet, so both bands equal the
        ' regression value. The fallback below also reads these records.
        For i = nStartRec To nStartRec + nLRPeriods - 2
            afTopRaw(i) = afLinReg(i)
            afBottomRaw(i) = afLinReg(i)
        Next
        For i = nStartRec + nLRPeriods - 1 To nStartRec + nNumRec - 1
            ' The bands lie at the regression plus or minus twice the deviation over the square
            ' root of the regression value. Regression 100 and deviation 5 give 101 and 99.
            If afLinReg(i) > 0 Then
                fsdf = Math.Sqrt(afLinReg(i))
                afTopRaw(i) = afLinReg(i) + 2 * (afStdError(i) / fsdf)
                afBottomRaw(i) = afLinReg(i) - 2 * (afStdError(i) / fsdf)
            Else
                ' A zero or negative regression value has no usable square root, so the previous
                ' record's bands are repeated.
                afTopRaw(i) = afTopRaw(i - 1)
                afBottomRaw(i) = afBottomRaw(i - 1)
            End If
        Next
        bRet = indSimpleMovAvg(nStartRec, nNumRec, afBottomRaw, nSmoothingP, afLower) : If bRet = False Then Exit Function 'INDFAILED
        ' The middle band is the smoothed regression, not the raw curve.
        bRet = indSimpleMovAvg(nStartRec, nNumRec, afLinReg, nSmoothingP, afMid) : If bRet = False Then Exit Function 'INDFAILED
        bRet = indSimpleMovAvg(nStartRec, nNumRec, afTopRaw, nSmoothingP, afUpper) : If bRet = False Then Exit Function 'INDFAILED

        ' Apply offsets
        If nOffset > 0 Then
            ' Shifts the bands nOffset records later, walking from the end so each source is read
            ' before it is overwritten. The first nOffset records become the marker.
            For i = nStartRec + nNumRec - 1 To nStartRec + nOffset Step -1
                afLower(i) = afLower(i - nOffset)
                afMid(i) = afMid(i - nOffset)
                afUpper(i) = afUpper(i - nOffset)
            Next
            For i = nStartRec To nStartRec + nOffset - 1
                afLower(i) = FLT_FLOOR
                afMid(i) = FLT_FLOOR
                afUpper(i) = FLT_FLOOR
            Next
        End If

        Return bRet

    End Function


    ' ** Standard Deviation Indicator **
    Public Overrides Function indStdDev(ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
                                         ByRef afData() As Single, ByVal nPeriods As Integer, _
                                         ByRef afStdDev() As Single) As Boolean
    Dim nMaxRec As Integer
        Dim afTmp As Single()
        Dim bRet As Boolean

        bRet = indVariance(nStartRec, nNumRec, afData, nPeriods, afTmp)
        If Not bRet Then Return False

        ReDim Preserve afStdDev(nStartRec + nNumRec - 1)
        ' Warm-up slots are set to the marker directly, because the square root of the variance's
        ' marker would be NaN. The Min keeps the loop inside the array when nNumRec is below
        ' nPeriods.
        nMaxRec = Math.Min(nStartRec + nPeriods - 2, nStartRec + nNumRec - 1)
        For i As Integer = nStartRec To nMaxRec
            afStdDev(i) = FLT_FLOOR
        Next
        For i As Integer = nStartRec + nPeriods - 1 To nStartRec + nNumRec - 1
            afStdDev(i) = Math.Sqrt(afTmp(i))
        Next
        Return True

    End Function

    ' ** Sample Standard Deviation Indicator **
    Public Overrides Function indStdDevSample(ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
                                               ByRef afData() As Single, ByVal nPeriods As Integer, _
                                               ByRef afStdDev() As Single) As Boolean
    Dim nMaxRec As Integer
    Dim afTmp As Single()
    Dim bRet As Boolean

        ' Rejects one period or fewer, because the rescale divides by nPeriods - 1.
        If nPeriods <= 1 Then
            indStdDevSample = False 'INDFAILED
            Exit Function
        End If
        bRet = indVariance(nStartRec, nNumRec, afData, nPeriods, afTmp)
        If Not bRet Then Return False

        ' Calculate standard deviation
        ReDim Preserve afStdDev(nStartRec + nNumRec - 1)
        nMaxRec = System.Math.Min(nStartRec + nPeriods - 2, nStartRec + nNumRec - 1)
        For i As Integer = nStartRec To nMaxRec
            afStdDev(i) = FLT_FLOOR
        Next
        For i As Integer = nStartRec + nPeriods - 1 To nStartRec + nNumRec - 1
            ' Rescales population variance to sample variance by n / (n - 1). For example,
            ' variance 4 over 5 periods gives sqrt(5), about 2.236.
            afStdDev(i) = Math.Sqrt(afTmp(i) * nPeriods / (nPeriods - 1))
        Next
        Return True

    End Function

    ' ** Standard Error of Regression Indicator ** (should be STDEVp of the Linear Regression)
        ' typically 100 points recommended
        '
        'This routine assumes that array indexing to a data array goes as follows:
        '  1st.        2nd.         3rd.       nth record
        '  close   previous close  close  ...   close
        '
        ' Input variables:
        '  integer lStartRec       Starting record number in data array
        '  integer lNumRec         No. of records to process
        '  array   afData          Array of data values
        '  integer nPeriods        Number of periods to average
        '
        ' Output variables:
        '  array   afStdError      Array of standard error values
    Public Overrides Function indStdErrReg(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                            ByRef afData() As Single, ByVal nPeriods As Integer, _
                                            ByRef afStdErr() As Single) As Boolean

        If lNumRec <= 0 Then
            Exit Function 'INDFAILED
        End If
        ' nPeriods must be positive and no larger than the last index.
        If nPeriods > lStartRec + lNumRec - 1 Or nPeriods <= 0 Then
            Exit Function 'INDFAILED
        End If

        ReDim Preserve afStdErr(lStartRec + lNumRec - 1)
        indStdErrReg = indStdErrRegCPP(afData(lStartRec), nPeriods, _
                       afStdErr(lStartRec), lNumRec)

    End Function


    ' ** Correlation Coefficient **
    'Non-parametric statistical measurement of co-movement of the
    '  two input array data over the same interval.
    Public Overrides Function indCorrelation(ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
                                              ByVal afData1() As Single, ByVal afData2() As Single, _
                                              ByVal nPeriods As Integer, ByRef afCorrelation() As Single) As Boolean
    Dim afCov(), afStdDev1(), _
        afStdDev2() As Single
    Dim bRet As Boolean
    Dim i As Integer

        ' Error checking
        If nStartRec + nNumRec > afData1.Length Then
            Return False
        End If
        If nStartRec + nNumRec > afData2.Length Then
            Return False
        End If
        If nPeriods > afData1.Length OrElse nPeriods > afData2.Length Then
            Return False
        End If

        ' Correlation is the covariance over the product of the two standard deviations, all taken
        ' over nPeriods.
        bRet = indCoVariance(nStartRec, nNumRec, afData1, afData2, nPeriods, afCov)
        If Not bRet Then Return False
        bRet = indStdDev(nStartRec, nNumRec, afData1, nPeriods, afStdDev1)
        If Not bRet Then Return False
        bRet = indStdDev(nStartRec, nNumRec, afData2, nPeriods, afStdDev2)
        If Not bRet Then Return False

        ReDim afCorrelation(nStartRec + nNumRec - 1)
        For i = nStartRec To nStartRec + nNumRec - 1
            ' Records below index nPeriods, and records where either series is flat over the
            ' window, get 0.
            If i >= nPeriods AndAlso afStdDev1(i) <> 0 AndAlso afStdDev2(i) <> 0 Then
                afCorrelation(i) = afCov(i) / (afStdDev1(i) * afStdDev2(i))
            Else
                afCorrelation(i) = 0.0#
            End If
            ' Clamped to [-1, 1] because Single rounding can push the ratio just outside that
            ' range.
            If afCorrelation(i) > 1.0# Then afCorrelation(i) = 1.0#
            If afCorrelation(i) < -1.0# Then afCorrelation(i) = -1.0#
        Next
        Return True

    End Function

    ' ** Normalized with Price Rate of Change Indicator **
    ' 100 points recommended
    Public Overrides Function indCorrelationNormalized(ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
                                                        ByVal afTargetClose() As Single, ByVal afReferenceClose() As Single, _
                                                        ByVal nPeriods As Integer, ByRef afCorrelation() As Single) As Boolean
    Dim afTPriceROC(), afRPriceROC() As Single
    Dim bRet As Boolean
    Dim i As Integer

        ' Validate input parameters
        If nNumRec <= 0 Then Return False
        ' Both series must exist and have the same length.
        If afTargetClose Is Nothing OrElse afReferenceClose Is Nothing OrElse afTargetClose.Length <> afReferenceClose.Length Then Return False

        ' Correlates one-period rates of change instead of raw prices.
        bRet = indPriceRateOfChange(nStartRec, nNumRec, afTargetClose, 1, afTPriceROC)
        If Not bRet Then Return False
        bRet = indPriceRateOfChange(nStartRec, nNumRec, afReferenceClose, 1, afRPriceROC)
        If Not bRet Then Return False

        For i = nStartRec To nNumRec - 1
            ' Marker values in the rate-of-change output are zeroed so they do not enter the
            ' covariance.
            If afTPriceROC(i) = FLT_FLOOR Then afTPriceROC(i) = 0.0#
            If afRPriceROC(i) = FLT_FLOOR Then afRPriceROC(i) = 0.0#
        Next
        ' Starts one record later with one fewer record, as the first rate of change has no prior
        ' close.
        indCorrelationNormalized = indCorrelation(nStartRec + 1, nNumRec - 1, afTPriceROC, afRPriceROC, nPeriods, afCorrelation)

    End Function


    ' *** OSCILLATORS ***

    ' ** Stochastic Oscillator Indicator **
    ' Typically K% = 5 days.
    ' Typically D% = 3 days.
    ' typically K% = 3 days and D% = 3 days produces slower trades
    ' This routine assumes that array indexing to a data array goes as follows:
    '  1st.        2nd.        3rd.
    '  high        low         close
    '
    ' Input variables:
    '  long    lStartRec       Starting record number in data array
    '  long    lNumRec         No. of records to process
    '  array   afHigh          Array of high prices
    '  array   afLow           Array of low prices
    '  array   afClose         Array of closing prices
    '  integer nPeriodK        No. of %K periods
    '  integer nPeriodKslow    No. of %K periods for slow oscillator
    '  integer nPeriodD        No. of %D periods
    '
    ' Output variables:
    '  array   afKPerc         Array of fast % K values
    '  array   afDPerc         Array of slow % K values
    Public Overrides Function indStochastic(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                             ByRef afHigh() As Single, ByRef afLow() As Single, _
                                             ByRef afClose() As Single, ByVal nPeriodK As Integer, _
                                             ByVal nPeriodKslow As Integer, ByVal nPeriodD As Integer, _
                                             ByRef afKPerc() As Single, _
                                             ByRef afDPerc() As Single) As Boolean

        If lNumRec <= 0 Then
            Exit Function 'INDFAILED
        End If
        ' Each of the three periods must be positive and no larger than the last index.
        If nPeriodK > lStartRec + lNumRec - 1 Or nPeriodK <= 0 Then
            Exit Function 'INDFAILED
        End If
        If nPeriodKslow > lStartRec + lNumRec - 1 Or nPeriodKslow <= 0 Then
            Exit Function 'INDFAILED
        End If
        If nPeriodD > lStartRec + lNumRec - 1 Or nPeriodD <= 0 Then
            Exit Function 'INDFAILED
        End If

        ReDim Preserve afKPerc(lStartRec + lNumRec - 1)
        ReDim Preserve afDPerc(lStartRec + lNumRec - 1)
        indStochastic = indStochasticCPP(afHigh(lStartRec), afLow(lStartRec), _
                        afClose(lStartRec), nPeriodK, nPeriodKslow, nPeriodD, _
                        afKPerc(lStartRec), afDPerc(lStartRec), lNumRec)

    End Function


    ' ** Trix Indicator **
    ' typically 25 points recommended.
    ' Uses incoming data array to build an output Trix type array.
    '
    ' Trix = EMA((EMA(Close) - EMA(Close(last)))/EMA(Close(last)))
    '
    'This routine assumes that array indexing to a data array goes as follows:
    '  1st.        2nd.
    '  close       previousClose
    '
    ' Input variables:
    '  integer lStartRec             Starting record number in data array
    '  integer lNumRec               No. of records to process
    '  array   afClose               Array of closing prices
    '  integer nPeriods              Number of periods to average
    '
    ' Output variables:
    '  single  afTrix                Array of Trix values
    Public Overrides Function indTrix(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                       ByRef afClose() As Single, ByVal nPeriods As Integer, _
                                       ByRef afTrix() As Single) As Boolean

        If lNumRec <= 0 Then
            Exit Function 'INDFAILED
        End If

        ReDim Preserve afTrix(lStartRec + lNumRec - 1)
        indTrix = indTrixCPP(afClose(lStartRec), nPeriods, afTrix(lStartRec), lNumRec)

    End Function

    ' ** Trix Momentum Indicator **
        ' typically 60 points recommended.
        ' Uses incoming data array to build an output Trix type array.
        '
        ' Trix = EMA((EMA(Close) - EMA(Close(last)))/EMA(Close(last)))
        ' Trix Momentum = Trix(close)- Some periods previous close
        '
        'This routine assumes that array indexing to a data array goes as follows:
        '  1st.        2nd.
        '  close       previousClose
        '
        ' Input variables:
        '  integer lStartRec             Starting record number in data array
        '  integer lNumRec               No. of records to process
        '  array   afClose               Array of closing prices
        '  integer nPeriods              Number of periods to average
        '
        ' Output variables:
        '  single  afTrixMomentum        Array of Trix Momentum values
    Public Overrides Function indTrixMomentum(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                               ByRef afClose() As Single, ByVal nPeriods As Integer, _
                                               ByRef afTrixMomentum() As Single) As Boolean

        If lNumRec <= 0 Then
            Exit Function 'INDFAILED
        End If
        ' nPeriods must be positive and no larger than the last index.
        If nPeriods > lStartRec + lNumRec - 1 Or nPeriods <= 0 Then
            Exit Function 'INDFAILED
        End If

        ReDim Preserve afTrixMomentum(lStartRec + lNumRec - 1)
        indTrixMomentum = indTrixMomentumCPP(afClose(lStartRec), nPeriods, _
                          afTrixMomentum(lStartRec), lNumRec)

    End Function


    ' ** True Range **
        ' Look up Average True Range, 14 days recommended by Welles.
        '
        'This routine assumes that array indexing to a data array goes as follows:
        '  1st.        2nd.        3rd.
        '  high        low         close
        '
        ' Input variables:
        '  integer nStartRec         Starting record number in data array
        '  integer nNumRec           No. of records to process
        '  array   afHigh            Array of high prices
        '  array   afLow             Array of low prices
        '  array   afClose           Array of closing prices
        '
        ' Output variables:
        '  array   afTrueRange       Array of true range values
    Public Overrides Function indTrueRange(ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
                                            ByRef afHigh() As Single, ByRef afLow() As Single, _
                                            ByRef afClose() As Single, ByRef afTrueRange() As Single) As Boolean
    Dim i As Integer

        If nNumRec <= 0 Then
            Exit Function 'INDFAILED
        End If

        ReDim Preserve afTrueRange(nStartRec + nNumRec - 1)
        ' The first record has no prior close, so its true range is high minus low.
        afTrueRange(nStartRec) = afHigh(nStartRec) - afLow(nStartRec)
        For i = nStartRec + 1 To nStartRec + nNumRec - 1
            ' A gap from the previous close widens the range to include it. Previous close 10,
            ' high 12 and low 11 give 2; the result equals max(high, prior close) minus min(low,
            ' prior close).
            If afClose(i - 1) < afLow(i) Then
                afTrueRange(i) = afHigh(i) - afClose(i - 1)
            ElseIf afClose(i - 1) > afHigh(i) Then
                afTrueRange(i) = afClose(i - 1) - afLow(i)
            Else
                afTrueRange(i) = afHigh(i) - afLow(i)
            End If
        Next i
        Return True

    End Function


    ' ** Variance Indicator **
    Public Overrides Function indVariance(ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
                                           ByRef afData() As Single, ByVal nPeriods As Integer, _
                                           ByRef afVariance() As Single) As Boolean
    Dim dSum, dSumSquares As Double
        Dim nMaxRec As Integer
        Dim i As Integer

        If nNumRec <= 0 Then Return False
        If nPeriods < 1 Then Return False

        ReDim Preserve afVariance(nStartRec + nNumRec - 1)
        ' The first nPeriods records only build the sums; every slot up to the first full window
        ' is set to the marker.
        nMaxRec = Math.Min(nStartRec + nNumRec - 1, nStartRec + nPeriods - 1)
        For i = nStartRec To nMaxRec
            dSum = dSum + CType(afData(i), Double)
            dSumSquares = dSumSquares + afData(i) * afData(i)
            afVariance(i) = FLT_FLOOR
        Next
        ' Skipped when there are fewer records than periods, leaving every slot at the marker.
        If nStartRec + nPeriods - 1 <= nStartRec + nNumRec - 1 Then
            ' Population variance from running sums is (Sxx - Sx^2 / n) / n. For 2, 4, 6 this is
            ' (56 - 144 / 3) / 3 = 2.667.
            afVariance(nStartRec + nPeriods - 1) = CType((dSumSquares - dSum * dSum / nPeriods) / nPeriods, Single)
            ' Subtracting two close sums can leave a tiny negative in floating point. Clamping
            ' keeps the square root taken by the standard deviation routines defined.
            If afVariance(nStartRec + nPeriods - 1) < 0.0# Then afVariance(nStartRec + nPeriods - 1) = 0.0#
        End If
        ' Slides the window by removing the value nPeriods back and adding the new one.
        For i = nStartRec + nPeriods To nStartRec + nNumRec - 1
            dSum = dSum - afData(i - nPeriods) + afData(i)
            dSumSquares = dSumSquares - afData(i - nPeriods) * afData(i - nPeriods) + afData(i) * afData(i)
            afVariance(i) = (dSumSquares - dSum * dSum / nPeriods) / nPeriods
            If afVariance(i) < 0.0# Then afVariance(i) = 0.0#
        Next
        Return True

    End Function

End Class
