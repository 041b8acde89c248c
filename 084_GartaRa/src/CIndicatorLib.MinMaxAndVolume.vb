Imports System.Runtime.InteropServices

Partial Public Class CIndicatorLib
    Inherits CallaRo.CIndicatorLibBase

    ''' <summary>
    ''' Computes the covariance of two time series
    ''' for the specified number of periods
    ''' </summary>
    ''' <param name="nStartRec">First index to be calculated</param>
    ''' <param name="nNumRec">Number of indices to be calculated; nStartRec + nNumRec - 1
    ''' must be less than the number of data available ( &gt; in C - based arrays)</param>
    ''' <param name="afData1">Series 1 array (between -2^96 and 2^96)</param>
    ''' <param name="afData2">Series 2 array (between -2^96 and 2^96)</param>
    ''' <param name="nPeriods">Number of periods to consider (&gt; 0)</param>
    ''' <param name="afCoVariance">Out: array of computed values;
    ''' not specified indices set to 0</param>
    ''' <returns>True - success, False - failure</returns>
    ''' <remarks>Cov(f, g) = 1/n sum((f(i) - mean(f)) * (g(i) - mean(g)))
    ''' </remarks>
    Public Overrides Function indCoVariance(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal afData1 As Single(), ByVal afData2 As Single(), ByVal nPeriods As Integer, ByRef afCoVariance As Single()) As Boolean

        Dim nEnd As Integer
        Dim sumxy As Double
        Dim sumx As Double
        Dim sumy As Double
        Dim nIndex As Integer

        ' Both guards return False before the output array is resized.
        If nNumRec <= 0 Then Return False

        If nPeriods < 1 Then Return False

        ' allocate memory if necessary:
        ReDim Preserve afCoVariance(nStartRec + nNumRec - 1)

        ' computation is done:
        ' 1. for the first window: sum up the values
        '    this is needed to get the initial sums
        ' 2. for the following records:
        '    add the information from the next record and
        '    subtract the information of the record that leaves the window

        nEnd = Math.Min(nStartRec + nNumRec - 1, nStartRec + nPeriods - 1)
        ' Warm-up: sum the first window and mark its records with FLT_FLOOR. nEnd stops at the
        ' last requested record, so a range shorter than nPeriods yields only FLT_FLOOR and still
        ' returns True.
        For nIndex = nStartRec To nEnd
            sumx = sumx + afData1(nIndex)
            sumy = sumy + afData2(nIndex)
            sumxy = sumxy + afData1(nIndex) * afData2(nIndex)
            ' set the values from nStartRec to nStartRec + nPeriods - 2 to
            ' FLT_FLOOR
            afCoVariance(nIndex) = FLT_FLOOR
        Next

        ' This is population covariance from running sums, (sumxy - sumx * sumy / n) / n. For f =
        ' 1, 2, 3 and g = 2, 4, 6 with n = 3: (28 - 6 * 12 / 3) / 3 = 4 / 3.
        If (nStartRec + nPeriods - 1) <= (nStartRec + nNumRec - 1) Then afCoVariance(nStartRec + nPeriods - 1) = _
          (sumxy - sumx * sumy / nPeriods) / nPeriods

        ' over the rest
        For nIndex = nStartRec + nPeriods To nStartRec + nNumRec - 1
            ' Slide the window one record by dropping the record nPeriods back and adding the new
            ' one. The sums are Double, so repeated add and subtract of Single products keeps more
            ' precision than Single sums would.
            sumx -= afData1(nIndex - nPeriods)
            sumx += afData1(nIndex)
            sumy -= afData2(nIndex - nPeriods)
            sumy += afData2(nIndex)
            sumxy -= afData1(nIndex - nPeriods) * afData2(nIndex - nPeriods)
            sumxy += afData1(nIndex) * afData2(nIndex)
            afCoVariance(nIndex) = (sumxy - sumx * sumy / nPeriods) / nPeriods

        Next nIndex

        Return True

    End Function   ' CoVariance

    ''' <summary>
    ''' Accumulates volume for the specified range
    ''' </summary>
    ''' <param name="lStartRec">starting index</param>
    ''' <param name="lNumRec">number of indices to be modified</param>
    ''' <param name="afOpen">open prices</param>
    ''' <param name="afHigh">high prices</param>
    ''' <param name="afLow">low prices</param>
    ''' <param name="afClose">close prices</param>
    ''' <param name="afVolume">volume</param>
    ''' <param name="nPeriods">range for which the volume has to be accumulated</param>
    ''' <param name="nType">type of accumulation:
    ''' 0 - from the highest top
    ''' 1 - from highest close
    ''' 2 - from highest open
    ''' </param>
    ''' <param name="afVolAccumulation">accumulated volumes</param>
    ''' <returns>True - success, False - failure</returns>
    Public Overrides Function indVolAccumulation(lStartRec As Integer, _
                                                 lNumRec As Integer, _
                                                 ByRef afOpen As Single(), _
                                                 ByRef afHigh As Single(), _
                                                 ByRef afLow As Single(), _
                                                 ByRef afClose As Single(), _
                                                 ByRef afVolume As Single(), _
                                                 nPeriods As Integer, _
                                                 nType As Integer, _
                                                 ByRef afVolAccumulation As Single()) As Boolean

        ' Exit Function leaves the Boolean result False.
        If lNumRec <= 0 Then
            ' num rec is less 1 (has to be greater 0):
            Exit Function
        End If

        ' Must run before afVolAccumulation(lStartRec) is taken below so that element exists.
        ' Preserve keeps values outside the range.
        ReDim Preserve afVolAccumulation(lStartRec + lNumRec - 1)

        ' Each array is passed from its lStartRec element together with lNumRec. The argument
        ' order is open, close, high, low, which differs from this method's parameter order.
        indVolAccumulation = indVolAccumulationCPP(afOpen(lStartRec), _
                                                   afClose(lStartRec), _
                                                   afHigh(lStartRec), _
                                                   afLow(lStartRec), _
                                                   afVolume(lStartRec), _
                                                   nPeriods, _
                                                   afVolAccumulation(lStartRec), _
                                                   lNumRec, _
                                                   nType)

    End Function   ' VolAccumulation

    Public Overrides Function indVolOsc(ByVal lStartRec As Integer, _
                               ByVal lNumRec As Integer, _
                               ByRef afVolume As Single(), _
                               nPeriods1 As Integer, _
                               nPeriods2 As Integer, _
                               ByRef afVolOsc As Single()) As Boolean

        If lNumRec <= 0 Then
            ' num rec is less 1 (has to be greater 0):
            Exit Function
        End If

        ReDim Preserve afVolOsc(lStartRec + lNumRec - 1)

        ' Output is sized first, then the arrays are passed from lStartRec with the record count
        ' last.
        indVolOsc = indVolOscCPP(afVolume(lStartRec), nPeriods1, nPeriods2, afVolOsc(lStartRec), lNumRec)

    End Function   ' indVolOsc

    Public Overrides Function indWeightedMovAvg(ByVal lStartRec As Integer, _
                                                ByVal lNumRec As Integer, _
                                                ByRef afData As Single(), _
                                                nPeriods As Integer, _
                                                ByRef afWeightedMovAvg As Single()) As Boolean

        If lNumRec <= 0 Then
            ' num rec is less 1 (has to be greater 0):
            Exit Function
        End If

        ReDim Preserve afWeightedMovAvg(lStartRec + lNumRec - 1)

        ' Same pattern: the output element at lStartRec must exist before it is passed.
        indWeightedMovAvg = indWeightedMovAvgCPP(afData(lStartRec), nPeriods, afWeightedMovAvg(lStartRec), lNumRec)

    End Function   ' WeightedMovAvg

    Public Overrides Function indWillR(ByVal lStartRec As Integer, _
                              ByVal lNumRec As Integer, _
                              ByRef afHigh As Single(), _
                              ByRef afLow As Single(), _
                              ByRef afClose As Single(), _
                              nPeriods As Integer, _
                              ByRef afWILLR As Single()) As Boolean

        Dim lIndex As Integer

        If lNumRec <= 0 Then
            ' num rec is less 1 (has to be greater 0):
            Exit Function
        End If

        ReDim Preserve afWILLR(lStartRec + lNumRec - 1)

        indWillR = indWILLRCPP(afHigh(lStartRec), afLow(lStartRec), afClose(lStartRec), nPeriods, afWILLR(lStartRec), lNumRec)

        ' original version multiplies by -100; here returning 0 ..1,
        ' but the behaviour is as in original:
        For lIndex = lStartRec To lStartRec + lNumRec - 1

            ' Every output in the range is negated, also when the native call reports failure.
            afWILLR(lIndex) = -(afWILLR(lIndex))

        Next lIndex

    End Function   ' WillR

    Public Overrides Function indMin(ByVal nStartRec As Integer, _
                                     ByVal nNumRec As Integer, _
                                     ByRef afValues As Single()) As Single

        Dim fMin As Single  ' min so far
        Dim nIndex As Integer

        ' An empty range returns 0, the default Single.
        If nNumRec <= 0 Then
            ' num rec is less 1 (has to be greater 0):
            Exit Function
        End If

        ' initialize min to the first value
        fMin = afValues(nStartRec)

        ' the rest:
        ' minimum (Min(A1,A2,... An)
        For nIndex = nStartRec + 1 To nStartRec + nNumRec - 1

            If afValues(nIndex) < fMin Then

                ' we have a new min:
                fMin = afValues(nIndex)

            End If

        Next nIndex

        Return fMin

    End Function ' indMin()

    Public Overrides Function indMinArray(ByVal lStartRec As Integer, _
                                    ByVal lNumRec As Integer, _
                                    ByRef afValues1 As Single(), _
                                    ByRef afValues2 As Single()) As Single()

        Dim lIndex As Integer
        Dim afMin As Single()

        ' An empty range returns Nothing. The result is a new array sized to the last index, and
        ' entries before lStartRec are 0.
        If lNumRec <= 0 Then

            ' num rec is less 1 (has to be greater 0):
            Exit Function

        End If

        ReDim afMin(lStartRec + lNumRec - 1)

        For lIndex = lStartRec To lStartRec + lNumRec - 1

            If afValues1(lIndex) < afValues2(lIndex) Then

                afMin(lIndex) = afValues1(lIndex)

            Else

                afMin(lIndex) = afValues2(lIndex)

            End If

        Next lIndex

        indMinArray = afMin

    End Function ' indMinArray()

    Public Overrides Function indMax(ByVal nStartRec As Integer, _
                            ByVal nNumRec As Integer, _
                            ByRef afValues As Single()) As Single

        Dim fMax As Single  ' max so far
        Dim nIndex As Integer

        If nNumRec <= 0 Then
            ' num rec is less 1 (has to be greater 0):
            Exit Function
        End If

        ' initialize max to the first value
        fMax = afValues(nStartRec)

        ' the rest:
        ' maximum (Max(A1,A2,... An)
        For nIndex = nStartRec + 1 To nStartRec + nNumRec - 1

            If afValues(nIndex) > fMax Then

                ' we have a new max:
                fMax = afValues(nIndex)

            End If

        Next nIndex

        Return fMax

    End Function ' indMax()

    Public Overrides Function indMaxArray(ByVal lStartRec As Integer, _
                                    ByVal lNumRec As Integer, _
                                    ByRef afValues1 As Single(), _
                                    ByRef afValues2 As Single()) As Single()

        Dim lIndex As Integer
        Dim afMax As Single()

        ' Same rules as indMinArray; on equal values either array's value is the same.
        If lNumRec <= 0 Then

            ' num rec is less 1 (has to be greater 0):
            Exit Function

        End If

        ReDim afMax(lStartRec + lNumRec - 1)

        For lIndex = lStartRec To lStartRec + lNumRec - 1

            If afValues1(lIndex) > afValues2(lIndex) Then

                afMax(lIndex) = afValues1(lIndex)

            Else

                afMax(lIndex) = afValues2(lIndex)

            End If

        Next lIndex

        indMaxArray = afMax

    End Function ' indMaxArray()

    Public Overrides Function indMovingMaximum(ByVal lStartRec As Integer, _
                                               ByVal lNumRec As Integer, _
                                               ByVal nPeriods As Integer, _
                                               ByRef afValues As Single()) As Single()

        Dim afValuesRet As Single()


        ' Returns Nothing when indHighestHigh fails. Here nPeriods comes before the values, while
        ' indHighestHigh takes them the other way round.
        If indHighestHigh(lStartRec, lNumRec, afValues, nPeriods, afValuesRet) Then
            ' all is OK
            indMovingMaximum = afValuesRet
        End If

    End Function ' indMovingMaximum()

    Public Overrides Function indMovingMinimum(ByVal lStartRec As Integer, _
                                               ByVal lNumRec As Integer, _
                                               ByVal nPeriods As Integer, _
                                               ByRef afValues As Single()) As Single()

        Dim afValuesRet As Single()


        If indLowestLow(lStartRec, lNumRec, afValues, nPeriods, afValuesRet) Then
            ' all is OK
            indMovingMinimum = afValuesRet
        End If

    End Function ' indMovingMinimum()

    ''' <summary>
    ''' Finds the peaks and valleys in the series based on difference
    ''' between the last and current
    ''' peaks/valleys
    ''' </summary>
    ''' <param name="nStartRec">The first record to be calculated</param>
    ''' <param name="nNumRec">Number of records available; the arrays of peaks and valleys
    ''' get this size</param>
    ''' <param name="afHigh">Array of high prices</param>
    ''' <param name="afLow">Array of low prices</param>
    ''' <param name="nPeriods">Number of periods (&gt;= 0) to consider</param>
    ''' <param name="anPeaks">Output: array with indexes of the last confirmed peak
    ''' (-1 indicates no peak encountered yet); allocated here</param>
    ''' <param name="anValleys">Output: array with indexes of the last confirmed valley
    ''' (-1 indicates no valley encountered yet); allocated here</param>
    ''' <remarks>A high (low) becomes the candidate peak (valley) when it has not been
    ''' exceeded for nPeriods records; the candidate is confirmed when an opposite
    ''' extreme of the same strength appears, and the trend direction switches then.
    ''' A run of equal extremes is decided by the next record.
    ''' </remarks>
    Public Overrides Function indZigZag(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nPeriods As Integer, ByRef anPeaks() As Integer, ByRef anValleys() As Integer) As Boolean

        Dim nIndex As Integer
        Dim anSuperHigh() As Integer
        Dim anSuperLow() As Integer
        Dim nIndex2 As Integer
        Dim nIndexBack As Integer
        Dim nLastValleyIndex As Integer
        Dim nLastPeakIndex As Integer
        Dim nThisPeakIndex As Integer
        Dim nThisValleyIndex As Integer
        Dim nTrendDirection As Integer
        Dim nFlatIndex As Integer
        Dim bCandidate As Boolean
        Dim bFlatPending As Boolean
        Dim bAllEqual As Boolean

        ' start code:
        If nNumRec = 0 Then

            ' num rec is less 1 (has to be greater 0):
            Exit Function

        End If

        ' With 0 periods, nIndexBack equals nIndex and the walk-back loops never run. The strength
        ' test then always starts a flat run, and the next record decides it.
        If nPeriods <= 0 Then

            ' just changing the default since 0 and 1 should both
            ' find everything
            nPeriods = 0

        End If

        nIndex = nStartRec
        nLastValleyIndex = -1
        nLastPeakIndex = -1
        nThisPeakIndex = -1
        nThisValleyIndex = -1
        nTrendDirection = 1     ' 1 up trend, -1 down trend
        bCandidate = True
        bAllEqual = True

        ' All four arrays are sized nNumRec, and both loops run while nIndex < nNumRec. So nNumRec
        ' is the total record count, not a count after nStartRec. Entries before nStartRec stay 0
        ' from ReDim, not -1.
        ReDim anSuperHigh(nNumRec - 1)
        ReDim anSuperLow(nNumRec - 1)
        ReDim anPeaks(nNumRec - 1)
        ReDim anValleys(nNumRec - 1)

        GetSuper(afHigh, 1, anSuperHigh, nNumRec)
        GetSuper(afLow, -1, anSuperLow, nNumRec)

        ' this loop creates the lag periods
        While nIndex < nNumRec And nIndex2 < (2 * nPeriods)
            anPeaks(nIndex) = -1
            anValleys(nIndex) = -1
            nIndex += 1
            nIndex2 += 1
        End While

        If nIndex >= nNumRec Or nNumRec = 0 Then

            ' nothing left to compute
            Return True

        End If

        anPeaks(nIndex) = -1
        anValleys(nIndex) = -1

        ' the record nPeriods back is checked for an extreme
        nIndexBack = nIndex - nPeriods

        ' here the program starts making up the peaks and valleys
        While nIndex < nNumRec

            Dim bTurn As Boolean

            ' nTrendDirection is 1 or -1. In an up trend only a valley can confirm the candidate
            ' peak, and only a high can become the new candidate. The down branch mirrors this
            ' with highs and lows swapped.
            If 1 = nTrendDirection Then

                ' up trend: a valley confirms the current peak
                bTurn = False

                If bCandidate Then

                    ' A pending flat run is settled against the previous low. A higher low
                    ' confirms the valley at nFlatIndex, a lower one drops the run, and an equal
                    ' one keeps waiting.
                    If bFlatPending Then

                        ' equal lows: the next low decides
                        If afLow(nIndex) > afLow(nIndex - 1) Then

                            bFlatPending = False
                            bTurn = True
                            nThisValleyIndex = nFlatIndex

                        ElseIf afLow(nIndex) < afLow(nIndex - 1) Then

                            bFlatPending = False

                        End If

                    ElseIf anSuperLow(nIndexBack) >= nPeriods Then

                        bAllEqual = True
                        nIndex2 = nIndex

                        ' Each step jumps back anSuperLow(nIndex2) + 1 records. Landing exactly on
                        ' nIndexBack is what lets the low there become a valley; overshooting it
                        ' gives no turn. bAllEqual survives only while every step has anSuperLow 0
                        ' and a low equal to the one before it, so a flat stretch back to
                        ' nIndexBack defers the decision.
                        While nIndex2 > nIndexBack

                            If bAllEqual Then

                                If anSuperLow(nIndex2) = 0 Then

                                    bAllEqual = (afLow(nIndex2) = afLow(nIndex2 - anSuperLow(nIndex2) - 1))

                                Else

                                    bAllEqual = False

                                End If

                            End If

                            nIndex2 = nIndex2 - (anSuperLow(nIndex2) + 1)

                        End While

                        If (nIndex2 = nIndexBack) And bAllEqual Then

                            bFlatPending = True
                            nFlatIndex = nIndexBack

                        ElseIf (nIndex2 = nIndexBack) And Not bAllEqual Then

                            bFlatPending = False
                            bTurn = True
                            nThisValleyIndex = nIndexBack

                        End If

                    End If

                    If bTurn Then

                        ' the peak is confirmed; switch to down trend
                        nLastPeakIndex = nThisPeakIndex
                        nTrendDirection = -1
                        nIndex2 = nIndex

                        ' The same walk runs over the highs from nIndex. If it skips over
                        ' nThisPeakIndex, the trend reverts to up and bCandidate is cleared, so
                        ' the next candidate peak is taken without comparison.
                        While nIndex2 > nThisPeakIndex

                            nIndex2 -= (anSuperHigh(nIndex2) + 1)

                        End While

                        If nIndex2 <> nThisPeakIndex Then

                            ' the peak has been exceeded since
                            nLastValleyIndex = nThisValleyIndex
                            nThisPeakIndex = -1
                            nTrendDirection = 1
                            bCandidate = False

                        End If

                    End If

                    ' nIndex > 0 guards the read of the previous record. The walk over lows tests
                    ' whether the last confirmed valley still stands; if it was skipped, the trend
                    ' turns down without confirming a peak.
                    If Not bTurn And nIndex > 0 Then

                        If anValleys(nIndex - 1) <> -1 Then

                            nIndex2 = nIndex

                            While nIndex2 > anValleys(nIndex - 1)

                                nIndex2 -= (anSuperLow(nIndex2) + 1)

                            End While

                            If nIndex2 <> anValleys(nIndex - 1) Then

                                ' the last valley has been undercut
                                bFlatPending = False
                                nLastPeakIndex = nThisPeakIndex
                                nThisValleyIndex = -1
                                nTrendDirection = -1
                                bCandidate = False

                            End If

                        End If

                    End If

                End If

                ' look for a new candidate peak
                If nTrendDirection = 1 And anSuperHigh(nIndexBack) >= nPeriods Then

                    nIndex2 = nIndex

                    While nIndex2 > nIndexBack

                        nIndex2 -= (anSuperHigh(nIndex2) + 1)

                    End While

                    If nIndex2 = nIndexBack Then

                        ' The candidate moves to nIndexBack when there is none, when bCandidate is
                        ' off, or when nIndexBack - anSuperHigh(nIndexBack) is at or before the
                        ' current candidate. Otherwise the older candidate is kept.
                        If nTrendDirection = -1 Or nIndex2 - anSuperHigh(nIndex2) <= nThisPeakIndex Or nThisPeakIndex = -1 Or Not bCandidate Then

                            nThisPeakIndex = nIndexBack

                            ' A candidate at or after the start of a pending flat run supersedes
                            ' that run.
                            If bFlatPending And nThisPeakIndex >= nFlatIndex Then bFlatPending = False

                        End If

                        ' bCandidate is set even when the old candidate is kept, because the high
                        ' at nIndexBack passed the walk.
                        bCandidate = True

                    End If

                End If

            Else

                ' down trend: a peak confirms the current valley
                bTurn = False

                If bCandidate Then

                    If bFlatPending Then

                        ' equal highs: the next high decides
                        If afHigh(nIndex) < afHigh(nIndex - 1) Then

                            bFlatPending = False
                            bTurn = True
                            nThisPeakIndex = nFlatIndex

                        ElseIf afHigh(nIndex) > afHigh(nIndex - 1) Then

                            bFlatPending = False

                        End If

                    ElseIf anSuperHigh(nIndexBack) >= nPeriods Then

                        bAllEqual = True
                        nIndex2 = nIndex

                        While nIndex2 > nIndexBack

                            If bAllEqual Then

                                If anSuperHigh(nIndex2) = 0 Then

                                    bAllEqual = (afHigh(nIndex2) = afHigh(nIndex2 - anSuperHigh(nIndex2) - 1))

                                Else

                                    bAllEqual = False

                                End If

                            End If

                            nIndex2 -= (anSuperHigh(nIndex2) + 1)

                        End While

                        ' Same flat-run and turn rules as the up branch, with highs in place of
                        ' lows.
                        If (nIndex2 = nIndexBack) And bAllEqual Then

                            bFlatPending = True
                            nFlatIndex = nIndexBack

                        ElseIf (nIndex2 = nIndexBack) And Not bAllEqual Then

                            bTurn = True
                            nThisPeakIndex = nIndexBack

                        End If

                    End If

                    If bTurn Then

                        ' the valley is confirmed; switch to up trend
                        nLastValleyIndex = nThisValleyIndex
                        nTrendDirection = 1
                        nIndex2 = nIndex

                        While nIndex2 > nThisValleyIndex

                            nIndex2 -= (anSuperLow(nIndex2) + 1)

                        End While

                        If nIndex2 <> nThisValleyIndex Then

                            ' the valley has been undercut since
                            nLastPeakIndex = nThisPeakIndex
                            nThisValleyIndex = -1
                            nTrendDirection = -1
                            bCandidate = False

                        End If

                    End If

                    If Not bTurn And nIndex > 0 Then

                        If anPeaks(nIndex - 1) <> -1 Then

                            nIndex2 = nIndex

                            While nIndex2 > anPeaks(nIndex - 1)

                                nIndex2 -= (anSuperHigh(nIndex2) + 1)

                            End While

                            If nIndex2 <> anPeaks(nIndex - 1) Then

                                ' the last peak has been exceeded
                                nLastValleyIndex = nThisValleyIndex
                                nThisPeakIndex = -1
                                nTrendDirection = 1
                                bCandidate = False

                            End If

                        End If

                    End If

                End If

                ' look for a new candidate valley
                If nTrendDirection <> 1 And anSuperLow(nIndexBack) >= nPeriods Then

                    nIndex2 = nIndex

                    While nIndex2 > nIndexBack

                        nIndex2 -= (anSuperLow(nIndex2) + 1)

                    End While

                    If nIndex2 = nIndexBack Then

                        ' Mirror of the peak rule: a valley reaching back to or past the current
                        ' candidate, or no candidate, or bCandidate off, replaces it.
                        If nTrendDirection = 1 Or nIndex2 - anSuperLow(nIndex2) <= nThisValleyIndex Or nThisValleyIndex = -1 Or Not bCandidate Then

                            nThisValleyIndex = nIndex2

                            If bFlatPending And nThisValleyIndex >= nFlatIndex Then bFlatPending = False

                        End If

                        bCandidate = True

                    End If

                End If

            End If

            ' this is setting up peaks
            anPeaks(nIndex) = nLastPeakIndex
            anValleys(nIndex) = nLastValleyIndex
            nIndex += 1
            nIndexBack += 1
        End While

        Return True

    End Function ' indZigZag

    Public Overrides Function indZigZagOld(ByVal lStartRec As Integer, _
                                 ByVal lNumRec As Integer, _
                                 ByRef afHigh As Single(), _
                                 ByRef afLow As Single(), _
                                 ByVal fPercentAdjusted As Single, _
                                 ByRef anPeaks As Integer(), _
                                 ByRef anValleys As Integer()) As Boolean

        Dim lIndex As Integer

        If lNumRec <= 0 Then
            ' num rec is less 1 (has to be greater 0):
            Exit Function
        End If

        ReDim Preserve anPeaks(lStartRec + lNumRec - 1)
        ReDim Preserve anValleys(lStartRec + lNumRec - 1)


        ' The native routine receives the arrays from lStartRec on, so the indexes it writes are
        ' relative to lStartRec.
        indZigZagOld = indZigZagOldCPP(afHigh(lStartRec), _
                                    afLow(lStartRec), _
                                     fPercentAdjusted, _
                                     anPeaks(lStartRec), _
                                     anValleys(lStartRec), _
                                     lNumRec)

        ' adjust the pointers
        If indZigZagOld = True And lStartRec <> 0 Then
            ' adjust the peaks and valleys pointers
            ' the C++ function allocates array from lStart

            For lIndex = lStartRec To lStartRec + lNumRec - 1

                ' Only real indexes are shifted; -1 marks no peak or valley and keeps that
                ' meaning. With lStartRec 2, a relative 5 becomes 7.
                If anPeaks(lIndex) <> -1 And anPeaks(lIndex) <> FLT_FLOOR Then

                    anPeaks(lIndex) += lStartRec

                End If
                ' if

                If anValleys(lIndex) <> -1 And anValleys(lIndex) <> FLT_FLOOR Then

                    anValleys(lIndex) += lStartRec

                End If
                '  if

            Next lIndex

        End If
        ' if
    End Function   ' ZidZagOld

    Public Overrides Function indEaseOfMovement(ByVal lStartRec As Integer, _
                                                ByVal lNumRec As Integer, _
                                                ByRef afHigh As Single(), _
                                                ByRef afLow As Single(), _
                                                ByRef afVol As Single(), _
                                                ByVal lPeriods As Integer, _
                                                ByRef afEOM As Single()) As Boolean

        Dim lIndex As Integer
        Dim lStartRecEM As Integer
        Dim fMidPriceDiff As Single
        Dim fBoxRatio As Single
        Dim afHoldEMV As Single()


        If lNumRec <= 0 Then
            ' num rec is less 1 (has to be greater 0):
            Exit Function
        End If

        If lPeriods <= 0 Then
            ' num periods is less 1 (has to be greater 0):
            Exit Function
        End If

        ReDim Preserve afHoldEMV(lStartRec + lNumRec - 1)
        ReDim Preserve afEOM(lStartRec + lNumRec - 1)

        ' start of ease of movement:
        ' get ease of movement
        ' calculation: (today' s ((high + low)/2 )-  yesterday' s ((high + low)/2))/
        ' (volume /(today' s high - today' s low)) * 10000
        ' hold it in the array afHoldEMV

        ' loop through all records:
        ' start with lStartRec or with 1 if lStartRec == 0
        If lStartRec >= 1 Then
            lStartRecEM = lStartRec
        Else
            ' Record 0 has no previous record, so the loop starts at 1 and afHoldEMV(0) stays 0.
            lStartRecEM = 1
        End If


        For lIndex = lStartRecEM To lStartRec + lNumRec - 1

            ' A zero range or zero volume would divide by zero in the box ratio, so those records
            ' get 0.
            If (afHigh(lIndex) = afLow(lIndex)) Or (afVol(lIndex) = 0) Then

                afHoldEMV(lIndex) = 0

            Else

                ' as lIndex can't be LT lStartRecEM, lIndex - 1 is at least 0
                fMidPriceDiff = (afHigh(lIndex) + afLow(lIndex)) / 2 - (afHigh(lIndex - 1) + afLow(lIndex - 1)) / 2

                ' Example: high 12, low 10, previous high 11, low 9, volume 1000. The mid
                ' difference is 1 and the box ratio 500, so 1 / 500 * 10000 = 20.
                fBoxRatio = afVol(lIndex) / (afHigh(lIndex) - afLow(lIndex))

                afHoldEMV(lIndex) = fMidPriceDiff / fBoxRatio
                afHoldEMV(lIndex) = 10000 * afHoldEMV(lIndex)

            End If

        Next lIndex

        ' calculate exponential moving average:
        indEaseOfMovement = indExpMovAvg(lStartRec, lNumRec, afHoldEMV, lPeriods, afEOM)

    End Function ' indEaseOfMovement

    Public Overrides Function indNegVolumeIndex(ByVal lStartRec As Integer, _
                                      ByVal lNumRec As Integer, _
                                      ByRef afClose As Single(), _
                                      ByRef afVol As Single(), _
                                      ByRef afVI As Single()) As Boolean

        Dim lIndex As Integer
        Dim lStartRecVI As Integer


        If lNumRec <= 0 Then
            ' num rec is less 1 (has to be greater 0):
            Exit Function
        End If

        ReDim Preserve afVI(lStartRec + lNumRec - 1)

        ' start of negative volume index:

        ' need to start one previous and then calculate
        ' starting with 2nd unless start rec is the first record
        If lStartRec >= 1 Then
            lStartRecVI = lStartRec
        Else
            lStartRecVI = 1
        End If


        ' Each value builds on afVI(lIndex - 1) as found in the array, and ReDim Preserve keeps
        ' it. The value before lStartRec, or afVI(0) when starting at 0, seeds the index.
        For lIndex = lStartRecVI To lStartRec + lNumRec - 1

            ' Only a drop in volume moves this index; equal volume carries it. Example: previous
            ' 1.0 and close 50 to 51 give 1.0 + 1 / 50 = 1.02.
            If afVol(lIndex) < afVol(lIndex - 1) Then

                ' A zero previous close would divide by zero. The index is set to 0 there, so
                ' later records build from 0.
                If (afClose(lIndex - 1) = 0) Then
                    afVI(lIndex) = 0
                Else
                    afVI(lIndex) = afVI(lIndex - 1) + ((afClose(lIndex) - afClose(lIndex - 1)) / afClose(lIndex - 1))
                End If

            Else
                afVI(lIndex) = afVI(lIndex - 1)

            End If

        Next lIndex

        indNegVolumeIndex = True

    End Function ' indNegVolumeIndex

    Public Overrides Function indPosVolumeIndex(ByVal lStartRec As Integer, _
                                      ByVal lNumRec As Integer, _
                                      ByRef afClose As Single(), _
                                      ByRef afVol As Single(), _
                                      ByRef afVI As Single()) As Boolean

        Dim lIndex As Integer
        Dim lStartRecVI As Integer

        If lNumRec <= 0 Then
            ' num rec is less 1 (has to be greater 0):
            Exit Function
        End If

        ReDim Preserve afVI(lStartRec + lNumRec - 1)

        ' start of positive volume index:

        ' need to start one previous and then calculate
        ' starting with 2nd unless start rec is the first record
        If lStartRec >= 1 Then
            lStartRecVI = lStartRec
        Else
            lStartRecVI = 1
        End If


        For lIndex = lStartRecVI To lStartRec + lNumRec - 1

            ' Mirror of the negative index: only a rise in volume moves it, with the same
            ' zero-close rule.
            If (afVol(lIndex) > afVol(lIndex - 1)) Then

                If (afClose(lIndex - 1) = 0) Then
                    afVI(lIndex) = 0
                Else
                    afVI(lIndex) = afVI(lIndex - 1) + ((afClose(lIndex) - afClose(lIndex - 1)) / afClose(lIndex - 1))
                End If

            Else
                afVI(lIndex) = afVI(lIndex - 1)

            End If

        Next lIndex

        indPosVolumeIndex = True

    End Function ' indPosVolumeIndex

    Public Overrides Function indVolumePriceTrend(ByVal lStartRec As Integer, _
                           ByVal lNumRec As Integer, _
                           ByRef afClose As Single(), _
                           ByRef afVol As Single(), _
                           ByVal lNumPeriods As Integer, _
                           ByRef afPRV As Single()) As Boolean

        Dim lIndex As Integer
        Dim afHoldPVT() As Single

        If lNumRec <= 0 Then
            ' num rec is less 1 (has to be greater 0):
            Exit Function
        End If

        ReDim Preserve afHoldPVT(lStartRec + lNumRec - 1)

        ' start of Price Trend Volume:

        ' loop through all records:
        ' start with lStartRec + 1:
        For lIndex = lStartRec + 1 To lStartRec + lNumRec - 1

            ' afHoldPVT(lStartRec) is never written and stays 0, because the first change needs
            ' the previous close. A close equal to FLT_FLOOR counts as no data and gives 0.
            If afClose(lIndex) = FLT_FLOOR Then

                afHoldPVT(lIndex) = 0

            Else

                ' If indSimpleMovAvg divides by lNumPeriods, this factor cancels it and each
                ' output is a windowed sum of volume-weighted price changes.
                afHoldPVT(lIndex) = (afClose(lIndex) - afClose(lIndex - 1)) * afVol(lIndex) * lNumPeriods

            End If

        Next lIndex

        ' perform simple moving average with data:
        indVolumePriceTrend = indSimpleMovAvg(lStartRec, lNumRec, afHoldPVT, lNumPeriods, afPRV)

    End Function ' indVolumePriceTrend

    Public Overrides Function indWeightedClose(ByVal nStartRec As Integer, _
                                           ByVal nNumRec As Integer, _
                                           ByRef afHigh As Single(), _
                                           ByRef afLow As Single(), _
                                           ByRef afClose As Single(), _
                                           ByRef afWeightedClose As Single()) As Boolean

        Dim nIndex As Integer

        If nNumRec <= 0 Then
            ' num rec is less 1 (has to be greater 0):
            Exit Function
        End If

        ReDim Preserve afWeightedClose(nStartRec + nNumRec - 1)

        ' Example: close 10, high 12, low 8 gives (20 + 12 + 8) / 4 = 10.
        For nIndex = nStartRec To nStartRec + nNumRec - 1
            ' formula: (Close * 2 + High + Low) / 4
            afWeightedClose(nIndex) = (afClose(nIndex) * 2 + afHigh(nIndex) + afLow(nIndex)) / 4
        Next

        Return True

    End Function ' indWeightedClose


    Public Overrides Function indVolatilityBreakout(ByVal lStartRec As Integer, _
                                                ByVal lNumRec As Integer, _
                                                ByRef afOpen As Single(), _
                                                ByRef afHigh As Single(), _
                                                ByRef afLow As Single(), _
                                                ByRef afClose As Single(), _
                                                ByVal lPeriodsATR As Integer, _
                                                ByVal lPeriodsMedian As Integer, _
                                                ByRef afVolatilityBreak As Single()) As Boolean

        Dim lIndex As Integer
        Dim afATR() As Single
        Dim afMP() As Single
        Dim afSMAMP() As Single

        If lNumRec <= 0 Then
            ' num rec is less 1 (has to be greater 0):
            Exit Function
        End If

        If lPeriodsATR <= 0 Then
            ' num periods ATR is less 1 (has to be greater 0):
            Exit Function
        End If

        If lPeriodsMedian <= 0 Then
            ' num periods median is less 1 (has to be greater 0):
            Exit Function
        End If

        ' compute ATR:
        If Not indWildersVolatility(lStartRec, _
                                    lNumRec, _
                                    afHigh, _
                                    afLow, _
                                    afClose, _
                                    lPeriodsATR, _
                                    afATR) Then Exit Function

        ' compute the median price:
        If Not indMedianPrice(lStartRec, _
                                lNumRec, _
                                afOpen, _
                                afClose, _
                                afMP) Then Exit Function

        ' compute simple moving average of median price:
        If Not indSimpleMovAvg(lStartRec, _
                                lNumRec, _
                                afMP, _
                                lPeriodsMedian, _
                                afSMAMP) Then Exit Function

        ' Sized only after all three helpers succeed, so on failure the caller's array is left
        ' unchanged.
        ReDim Preserve afVolatilityBreak(lStartRec + lNumRec - 1)

        ' compute the volatility breakout
        For lIndex = lStartRec To lStartRec + lNumRec - 1

            'check division by 0 condition
            If (Math.Abs(afATR(lIndex))) < (0.00000000000000000001) Or _
               lIndex < lStartRec + lPeriodsMedian - 1 Then

                ' Records before the first full window of the median average also get 0.
                afVolatilityBreak(lIndex) = 0

            ElseIf afClose(lIndex) >= afSMAMP(lIndex) + afATR(lIndex) Then

                ' Beyond the upper band, the excess adds 0.8 per ATR, so the value is continuous
                ' at the band. Example: average 100, ATR 2, close 104: 0.2 * 4 / 2 + 0.8 * 2 / 2 =
                ' 1.2.
                afVolatilityBreak(lIndex) = _
                    0.2F * (afClose(lIndex) - afSMAMP(lIndex)) / afATR(lIndex) + _
                    0.8F * (afClose(lIndex) - (afSMAMP(lIndex) + afATR(lIndex))) / afATR(lIndex)

            ElseIf afClose(lIndex) <= afSMAMP(lIndex) - afATR(lIndex) Then

                afVolatilityBreak(lIndex) = _
                    0.2F * (afClose(lIndex) - afSMAMP(lIndex)) / afATR(lIndex) + _
                    0.8F * (afClose(lIndex) - (afSMAMP(lIndex) - afATR(lIndex))) / afATR(lIndex)

            Else

                ' Inside the band only the scaled distance counts. Close 101 with average 100 and
                ' ATR 2 gives 0.2 * 1 / 2 = 0.1.
                afVolatilityBreak(lIndex) = _
                        0.2F * (afClose(lIndex) - afSMAMP(lIndex)) / afATR(lIndex)

            End If

        Next    ' lIndex

        Return True

    End Function    ' indVolatilityBreak

    Public Overrides Function indVolatilityBreakoutRange(ByVal nStartRec As Integer, _
                               ByVal nNumRec As Integer, _
                               ByRef afHigh As Single(), _
                               ByRef afLow As Single(), _
                               ByRef afClose As Single(), _
                               ByVal nPeriods As Integer, _
                               ByVal fRange As Single, _
                               ByRef afUpper As Single(), _
                               ByRef afLower As Single(), _
                               ByRef afATR As Single()) As Boolean

        Dim fATRSum As Single

        Dim fMovingAverage As Single

        ' for counting variables
        Dim nIndex As Integer
        Dim nIndex2 As Integer
        Dim nLastIndex As Integer

        If nNumRec <= 0 Then
            ' num rec is less 1 (has to be greater 0):
            Exit Function
        End If

        nLastIndex = nStartRec + nNumRec - 1

        ' nPeriods must leave at least one record after the warm-up. The test is against the last
        ' index, not the record count.
        If nPeriods >= nLastIndex Or nPeriods <= 0 Then
            ' num periods is invalid:
            Exit Function
        End If

        ' Plain ReDim replaces all three outputs with zeros and discards the caller's contents.
        ReDim afUpper(nLastIndex)

        ReDim afLower(nLastIndex)

        ReDim afATR(nLastIndex)

        ' correct range:
        fRange = fRange / 100

        ' need data points enough to get the moving average:
        fATRSum = 0

        afUpper(nStartRec) = FLT_FLOOR
        afLower(nStartRec) = FLT_FLOOR

        ' ATR needs the previous close, so afATR(nStartRec) stays 0. The warm-up sums nPeriods - 1
        ' values but divides by nPeriods, and that zero is the oldest entry the first slide
        ' removes.
        For nIndex = nStartRec + 1 To nStartRec + nPeriods - 1

            afATR(nIndex) = ATR(afHigh(nIndex), afLow(nIndex), afClose(nIndex - 1))

            fATRSum = fATRSum + afATR(nIndex)

            afUpper(nIndex) = FLT_FLOOR

            afLower(nIndex) = FLT_FLOOR

        Next nIndex

        ' Bands at each record use the previous close and the average from before that record's
        ' ATR is added, so only earlier records count. fRange is a percent turned into a fraction.
        ' Example: close 100, average 2, range 50: upper 101, lower 99.
        fMovingAverage = fATRSum / nPeriods

        ' compute values
        For nIndex2 = nStartRec + nPeriods To nLastIndex

            ' get upper and lower:
            afUpper(nIndex2) = afClose(nIndex2 - 1) + fMovingAverage * fRange

            afLower(nIndex2) = afClose(nIndex2 - 1) - fMovingAverage * fRange

            ' compute ATR:
            afATR(nIndex2) = ATR(afHigh(nIndex2), afLow(nIndex2), afClose(nIndex2 - 1))

            ' sliding window: add the new ATR value and
            ' subtract the oldest one on each step
            fMovingAverage = fMovingAverage + ((afATR(nIndex2) - afATR(nIndex2 - nPeriods)) / nPeriods)

        Next nIndex2

        Return True

    End Function ' indVolatilityBreakRange

    ''' <summary>
    ''' compute the Accumulation Swing Index for the specified range
    ''' </summary>
    ''' <param name="lStartRec"></param>
    ''' <param name="lNumRec"></param>
    ''' <param name="afOpen"></param>
    ''' <param name="afHigh"></param>
    ''' <param name="afLow"></param>
    ''' <param name="afClose"></param>
    ''' <param name="lPeriods">ASI of last lPeriods values</param>
    ''' <param name="fLimitMove">Max value allowed for ASI</param>
    ''' <param name="afAccSwingIndex">ASI array</param>
    ''' <returns>True - success,False - failure</returns>
    ''' <remarks>Detail: Kahler's modification to Wilder's SI; see Wilder
    ''' </remarks>
    Public Overrides Function indAccumulationSwingIndex(ByVal lStartRec As Integer, _
                                                        ByVal lNumRec As Integer, _
                                                        ByRef afOpen As Single(), _
                                                        ByRef afHigh As Single(), _
                                                        ByRef afLow As Single(), _
                                                        ByRef afClose As Single(), _
                                                        ByVal lPeriods As Integer, _
                                                        ByVal fLimitMove As Single, _
                                                        ByRef afAccSwingIndex As Single()) As Boolean


        Dim lLastIndex As Integer
        Dim lIndex As Integer
        Dim lIndex2 As Integer
        Dim afSwingIndex As Single()
        Dim fSum As Single
        Dim bSuccess As Boolean

        If lNumRec <= 0 Then
            Exit Function
        End If

        ' Zero is accepted; only a negative limit fails.
        If fLimitMove < 0 Then ' a positive  number required (min, not max)
            Exit Function
        End If

        If lPeriods <= 0 Then ' positive number required
            Exit Function
        End If

        ' lPeriods must not exceed the last index, so at least one full window can exist.
        If lPeriods > lStartRec + lNumRec - 1 Then
            Exit Function
        End If

        lLastIndex = lStartRec + lNumRec - 1

        If lLastIndex < 0 Then ' some problem - invalid to compute
            Exit Function
        End If

        ' The output is replaced by zeros before the bounds check, so an out-of-range call returns
        ' False with a zeroed array.
        ReDim afAccSwingIndex(lLastIndex)

        If (lLastIndex > UBound(afOpen)) Or _
            (lLastIndex > UBound(afClose)) Or _
            (lLastIndex > UBound(afHigh)) Or _
            (lLastIndex > UBound(afLow)) Then

            ' out of bounds:
            Exit Function
        End If

        ReDim afSwingIndex(lLastIndex)

        bSuccess = indSwingIndex(lStartRec, _
                                 lNumRec, _
                                 afOpen, _
                                 afHigh, _
                                 afLow, _
                                 afClose, _
                                 fLimitMove, _
                                 afSwingIndex)

        ' sum of the swing index over the last lPeriods records;
        ' records before lPeriods - 1 get 0
        If bSuccess Then

            For lIndex = lStartRec To lStartRec + lNumRec - 1

                fSum = 0

                ' Windows use absolute indexes and may reach below lStartRec into entries of
                ' afSwingIndex that began as 0. Example: lPeriods 3 and swing index 10, -4, 6 at
                ' records 5 to 7 give 12 at record 7.
                If lIndex >= lPeriods - 1 Then

                    For lIndex2 = lIndex - lPeriods + 1 To lIndex

                        fSum = fSum + afSwingIndex(lIndex2)

                    Next lIndex2

                End If
                ' if

                afAccSwingIndex(lIndex) = fSum

            Next lIndex
            ' for

            Return True

        End If
        ' if

    End Function    ' indAccumulationSwingIndex

    Public Overrides Function indAroonOscillator(ByVal lStartRec As Integer, _
                                                ByVal lNumRec As Integer, _
                                                ByRef afClose As Single(), _
                                                ByVal lPeriods As Integer, _
                                                ByRef afAroonUp As Single(), _
                                                ByRef afAroonDown As Single(), _
                                                ByRef afAroonOsc As Single()) As Boolean

        Dim lIndex As Integer
        Dim lIndex2 As Integer
        Dim lArrIndUp As Integer
        Dim lArrIndDown As Integer
        Dim fValHighCurr As Single
        Dim fValLowCurr As Single
        Dim lLastIndex As Integer

        If lNumRec <= 0 Then
            Exit Function
        End If

        lLastIndex = lStartRec + lNumRec - 1

        If lLastIndex < 0 Then
            Exit Function
        End If

        If lLastIndex > UBound(afClose) Then
            Exit Function
        End If

        If (lPeriods > lLastIndex) Or (lPeriods <= 0) Then
            Exit Function
        End If

        ReDim afAroonUp(lLastIndex)
        ReDim afAroonDown(lLastIndex)
        ReDim afAroonOsc(lLastIndex)

        For lIndex = lStartRec To lLastIndex

            ' The scan covers lPeriods + 1 records, from lIndex - lPeriods to lIndex. The extreme
            ' can be up to lPeriods records old, so each score runs from 0 to 100.
            If lIndex >= lPeriods Then
                ' algorithm is cut off search by one day further, or else you may find the value
                ' in the same day
                lArrIndUp = lIndex - lPeriods
                lArrIndDown = lIndex - lPeriods

                fValHighCurr = afClose(lArrIndUp)
                fValLowCurr = afClose(lArrIndDown)

                For lIndex2 = lArrIndUp To lIndex

                    ' Strict comparisons keep the earliest of equal closes, which gives the lower
                    ' score. A record that sets a new high is not also tested as a new low.
                    If afClose(lIndex2) > fValHighCurr Then
                        lArrIndUp = lIndex2
                        fValHighCurr = afClose(lIndex2)

                    ElseIf afClose(lIndex2) < fValLowCurr Then
                        lArrIndDown = lIndex2
                        fValLowCurr = afClose(lIndex2)

                    End If

                Next lIndex2

                ' convert to range 0..100
                afAroonUp(lIndex) = ((lPeriods) - (lIndex - lArrIndUp)) / lPeriods * 100
                ' Example: lPeriods 10 with the highest close 3 records ago gives (10 - 3) / 10 *
                ' 100 = 70. VB / divides in floating point, so nothing truncates. The oscillator
                ' spans -100 to 100.
                afAroonDown(lIndex) = ((lPeriods) - (lIndex - lArrIndDown)) / lPeriods * 100
                afAroonOsc(lIndex) = afAroonUp(lIndex) - afAroonDown(lIndex)

            Else

                ' Records with fewer than lPeriods earlier closes get FLT_FLOOR.
                afAroonUp(lIndex) = FLT_FLOOR
                afAroonDown(lIndex) = FLT_FLOOR
                afAroonOsc(lIndex) = FLT_FLOOR

            End If
            ' if

        Next lIndex
        ' for

        Return True

    End Function ' indAroonOscillator

    Public Overrides Function indBalanceOfPower(ByVal lStartRec As Integer, _
                                                ByVal lNumRec As Integer, _
                                                ByRef afOpen As Single(), _
                                                ByRef afHigh As Single(), _
                                                ByRef afLow As Single(), _
                                                ByRef afClose As Single(), _
                                                ByVal lPeriods As Integer, _
                                                ByRef afBOP As Single()) As Boolean

        Dim lIndex As Integer
        Dim lLastIndex As Integer
        Dim afOscBOP As Single()
        Dim bSuccess As Boolean

        If lNumRec <= 0 Then
            Exit Function
        End If

        lLastIndex = lStartRec + lNumRec - 1

        If lPeriods > lLastIndex Or lPeriods <= 0 Then
            Exit Function
        End If

        If lLastIndex < 0 Then
            Exit Function
        End If

        ' Replaced by zeros before the bounds checks, so those failures return False with a zeroed
        ' array.
        ReDim afBOP(lLastIndex)

        If lLastIndex > UBound(afOpen) Then
            Exit Function
        End If

        If lLastIndex > UBound(afClose) Then
            Exit Function
        End If

        If lLastIndex > UBound(afHigh) Then
            Exit Function
        End If

        If lLastIndex > UBound(afLow) Then
            Exit Function
        End If

        ReDim afOscBOP(lLastIndex)

        ' array of oscillated BOP:
        For lIndex = lStartRec To lLastIndex

            ' A zero range would divide by zero and gives 0. Example: open 10, close 12, high 13,
            ' low 9: 2 / 4 = 0.5.
            If (afHigh(lIndex) - afLow(lIndex)) = 0 Then
                afOscBOP(lIndex) = 0
            Else
                afOscBOP(lIndex) = (afClose(lIndex) - afOpen(lIndex)) / (afHigh(lIndex) - afLow(lIndex))

            End If
            '     if

        Next lIndex
        ' for

        bSuccess = indSimpleMovAvg(lStartRec, _
                                lNumRec, _
                                afOscBOP, _
                                lPeriods, _
                                afBOP)

        ' When the average fails, control falls through and the result is False.
        If bSuccess Then

            Return True

        End If
        ' if

    End Function    ' indBalanceOfPower

    Public Overrides Function indChaikinVolatility(ByVal lStartRec As Integer, _
                                                   ByVal lNumRec As Integer, _
                                                   ByRef afHigh As Single(), _
                                                   ByRef afLow As Single(), _
                                                   ByVal lPeriods As Integer, _
                                                   ByRef afChaikinVolatility As Single()) As Boolean

        Dim bSuccess As Boolean
        Dim lIndex As Integer
        Dim lLastIndex As Integer
        Dim afHoldHiMinusLo As Single()
        Dim afHoldExpMovAvg As Single()

        ' start code:
        If lNumRec <= 0 Then
            Exit Function
        End If

        lLastIndex = lStartRec + lNumRec - 1

        If lLastIndex < 0 Then
            Exit Function
        End If

        ' Replaced by zeros before the remaining checks, so those failures return False with a
        ' zeroed array.
        ReDim afChaikinVolatility(lLastIndex)

        If lLastIndex > UBound(afHigh) Then
            Exit Function
        End If

        If lLastIndex > UBound(afLow) Then
            Exit Function
        End If

        If (lPeriods <= 0) Or (lPeriods > lLastIndex) Then
            Exit Function
        End If

        ReDim afHoldHiMinusLo(lLastIndex)
        ReDim afHoldExpMovAvg(lLastIndex)

        For lIndex = lStartRec To lLastIndex

            afHoldHiMinusLo(lIndex) = afHigh(lIndex) - afLow(lIndex)

        Next lIndex
        ' for

        ' apply exponential movement to this array:
        bSuccess = indExpMovAvg(lStartRec, _
                                lNumRec, _
                                afHoldHiMinusLo, _
                                lPeriods, _
                                afHoldExpMovAvg)

        If bSuccess = True Then

            ' loop now through afHoldExpMovAvg to calculate the
            ' Chaikin volatility indicator:
            ' compare current ExpMovAvg with the lPeriods-back index - if not 0,
            ' compute the percent difference
            For lIndex = lStartRec To lLastIndex

                afChaikinVolatility(lIndex) = 0

                ' This is the percent change of the smoothed range over lPeriods records. Records
                ' without lPeriods history, or with an earlier average of 0 or none yet (FLT_FLOOR),
                ' stay 0. Example: 2.2 now and 2.0 lPeriods back give 10.
                If lIndex >= lPeriods Then

                    If afHoldExpMovAvg(lIndex - lPeriods) <> 0 AndAlso afHoldExpMovAvg(lIndex - lPeriods) <> FLT_FLOOR Then

                        afChaikinVolatility(lIndex) = ((afHoldExpMovAvg(lIndex) - _
                                                        afHoldExpMovAvg(lIndex - lPeriods)) / _
                                                        afHoldExpMovAvg(lIndex - lPeriods)) * 100

                    End If
                    ' if

                End If
                ' if

            Next lIndex
            ' for

            Return True

        End If
        ' if

    End Function    ' indChaikinVolatility

End Class
