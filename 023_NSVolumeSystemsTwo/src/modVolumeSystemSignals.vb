' Computes a volume-weighted strength oscillator from bar-to-bar close changes, finds swing peaks
' and valleys in price or in that oscillator, and flags divergences between the two. GetStrength
' fills the oscillator. GetWTPivots, on price or on a single series depending on a flag, produces
' per-bar arrays holding the index of the latest confirmed peak and valley.
' VolumeSystemsDivergence takes one such pair for price and one for the indicator, compares each
' new price extreme with the indicator pivots, and posts signals and optional lines. Pivots is its
' helper for recovering the last three distinct pivots as of a bar; all arrays are indexed by
' record number.
Option Explicit On
Imports CallaRo

Module modVolumeSystemSignals
    ''' <summary>
    ''' Strength is the volume-weighted average of fractional close changes over nPeriods, scaled by
    ''' the square root of nPeriods and divided by their standard deviation, then optionally
    ''' smoothed. Returns False when any library calculation fails. afStrength must already hold at
    ''' least NumRec elements because it is written by index.
    ''' </summary>
    Friend Function GetStrength(ByVal oDP As CNSDPBase, _
                                ByVal oIndicators As CIndicatorLibBase, _
                                ByVal nPeriods As Integer, _
                                ByVal nSmoothing As Integer, _
                                ByRef afIndicator As Single(), _
                                ByRef afStrength As Single()) As Boolean

        Dim afPVT As Single() = New Single(0 To oDP.NumRec - 1) {}
        Dim afDiff As Single() = New Single(0 To oDP.NumRec - 1) {}
        Dim afStDev As Single() = New Single(0 To oDP.NumRec - 1) {}
        Dim i As Integer

        ' Starts at 1 because each change needs the previous close. afDiff(0), and any bar whose
        ' previous close is zero or negative, stays 0, which avoids dividing by zero. Example:
        ' closes 50 then 51 give 0.02.
        For i = 1 To oDP.NumRec - 1
            If oDP.ArrClose()(i - 1) > 0.0F Then
                afDiff(i) = oDP.ArrClose()(i) / oDP.ArrClose()(i - 1) - 1.0F
            End If
        Next

        If CVolWeightedMA.CalculateVolumeWeightedAverage(0, oDP.NumRec, afDiff, oDP.ArrVolume(), nPeriods, afPVT) = False Then
            GetStrength = False
            Exit Function
        End If

        If (oIndicators.indStdDev(0, oDP.NumRec, afDiff, nPeriods, afStDev) = False) Then
            GetStrength = False
            Exit Function
        End If

        ' Example: with nPeriods 16, an average change of 0.002 and a deviation of 0.01, strength
        ' is 0.002 × 4 / 0.01 = 0.8. The first nPeriods + 2 bars, and any bar with zero deviation,
        ' are set to 0.
        For i = 0 To oDP.NumRec - 1
            If (afStDev(i) <> 0.0F) And (i > nPeriods + 1) Then
                afStrength(i) = CSng(afPVT(i) * System.Math.Sqrt(nPeriods) / afStDev(i))
            Else
                afStrength(i) = 0.0F
            End If
        Next

        ' With a smoothing length of 0, afIndicator refers to the same array as afStrength, so
        ' later writes through either name show in both.
        If nSmoothing <> 0 Then
            If Not oIndicators.indSimpleMovAvg(0, oDP.NumRec, afStrength, nSmoothing, afIndicator) Then
                GetStrength = False
                Exit Function
            End If
        Else
            afIndicator = afStrength
        End If

        GetStrength = True
    End Function
    ''' <summary>
    ''' Runs the library pivot tracker bar by bar from nCalculationStart. For each bar it records
    ''' the index of the latest valley and peak, carrying the previous values forward between
    ''' pivots. Uses price high/low/close when bPrice is set, otherwise the one indicator series,
    ''' and can draw each new swing. anPeaks and anValleys must already hold NumRec elements.
    ''' </summary>
    Friend Function GetWTPivots(ByVal oDP As CNSDPBase, _
                                ByVal afIndicator As Single(), _
                                ByVal oIndicators As CIndicatorLibBase, _
                                ByVal fPivotSense As Single, _
                                ByVal nPeriod As Integer, _
                                ByRef anPeaks As Integer(), _
                                ByRef anValleys As Integer(), _
                                ByVal bPrice As Boolean, _
                                ByVal oPlot As IOTSystemPlot, _
                                ByVal bPlot As Boolean, _
                                ByVal nLineColor As Integer, _
                                ByVal nLineStyle As enuLineStyle, _
                                ByVal nLineWidth As Short) As Boolean

        Dim nRec As Integer

        Dim nTickDir As Integer
        Dim nRecHighLow As Integer
        Dim fHighLow As Single
        Dim bNewPivot As Boolean

        ' The buffers have an inclusive upper bound, so each holds four entries. They are the
        ' tracker's memory between the initializer and every per-bar call, so they must not be
        ' reset inside the loop.
        Const nBufferSize As Integer = 3
        Dim anExtremePoint As Integer() = New Integer(0 To nBufferSize) {}
        Dim anIndex As Integer() = New Integer(0 To nBufferSize) {}
        '1ST ELEMENT: MOST RECENT PEAK/VALLEY INDEX (MOVES BACK IN HISTORY)
        '2ND ELEMENT: SUBSEQUENT PEAK/VALLEY INDEX TOWARD THIS PEAK/VALLEY
        '3RD ELEMENT: SUBSEQUENT PEAK/VALLEY ALONG THE PATH TOWARD NEWEST VALUE
        Dim afExtremePoint As Single() = New Single(0 To nBufferSize) {}
        Dim afIntervening As Single() = New Single(0 To nBufferSize) {}
        Dim bValley As Boolean

        Dim afIndicatorHigh As Single(), afIndicatorLow As Single(), afIndicatorClose As Single()
        Dim afSubIndicatorWildersVolatility As Single() = New Single(0 To oDP.NumRec - 1) {}
        Dim afZeros As Single() = New Single(0 To oDP.NumRec - 1) {}


        ' In indicator mode one series serves as high, low and close, so each bar has no range.
        If bPrice Then
            afIndicatorHigh = oDP.ArrHigh()
            afIndicatorLow = oDP.ArrLow()
            afIndicatorClose = oDP.ArrClose()
        Else
            afIndicatorHigh = afIndicator
            afIndicatorLow = afIndicator
            afIndicatorClose = afIndicator
        End If

        ' Example: nPeriod 10 starts tracking at bar 21, so at least 22 records are needed or the
        ' function returns False.
        Dim nCalculationStart As Integer = 2 * nPeriod + 1
        If nCalculationStart >= oDP.NumRec Then
            GetWTPivots = False
            Exit Function
        End If

        ' In price mode volatility is computed once for all bars. On failure, Exit Function
        ' returns the default value False.
        If bPrice Then
            If oIndicators.indWildersVolatility(0, oDP.NumRec, afIndicatorHigh, afIndicatorLow, afIndicatorClose, nPeriod, afSubIndicatorWildersVolatility) = False Then
                Exit Function
            End If
        End If

        ' nTickDir and the other tracker variables are set only by these library calls, so this
        ' seeding must come before the loop.
        Call oIndicators.indInitializeWTPivots(afIndicatorHigh, _
                                                afIndicatorLow, _
                                                afIndicatorClose, _
                                                nTickDir, _
                                                fHighLow, _
                                                nRecHighLow, _
                                                anExtremePoint, _
                                                afExtremePoint, _
                                                anIndex, _
                                                afIntervening, _
                                                bValley, _
                                                nBufferSize, _
                                                nCalculationStart)
        For nRec = nCalculationStart To oDP.NumRec - 1
            ' -1 marks no pivot. The carry-forward below reads record nRec - 1, so on the first
            ' pass it takes whatever the caller left at nCalculationStart - 1.
            anPeaks(nRec) = -1 : anValleys(nRec) = -1 'Peaks/Valleys with no tolerance -1
            ' Indicator-mode volatility sums the absolute changes over nPeriod + 1 steps and
            ' divides by nPeriod. Example: nPeriod 3 at bar 10 adds the changes at bars 7 to 10,
            ' then divides by 3.
            If bPrice = False Then
                afSubIndicatorWildersVolatility(nRec) = 0.0F
                If (nRec > nPeriod + 1) And (nPeriod > 0) Then
                    For i As Integer = (nRec - nPeriod) To nRec
                        afSubIndicatorWildersVolatility(nRec) += Math.Abs(afIndicatorClose(i) - afIndicatorClose(i - 1))
                    Next
                    afSubIndicatorWildersVolatility(nRec) /= nPeriod
                End If
            End If

            'COMPUTE NEXT PIVOT PT ---- C POINTER AND RECORD OFFSET
            Call oIndicators.indWTPivots(afIndicatorHigh(nRec), _
                                         afIndicatorLow(nRec), _
                                         afIndicatorClose(nRec), _
                                         afIndicatorClose, _
                                         nRec, _
                                         nTickDir, _
                                         fHighLow, _
                                         nRecHighLow, _
                                         anExtremePoint, _
                                         afExtremePoint, _
                                         anIndex, _
                                         afIntervening, _
                                         fPivotSense, _
                                         bNewPivot, _
                                         afSubIndicatorWildersVolatility)


            ' Each drawn line runs from the intervening point to the newest extreme, both taken
            ' from slot 0 of the buffers.
            If bNewPivot = True Then
                If bPlot Then
                    If bPrice Then
                        oPlot.PlotPriceLine(anIndex(0), _
                                            afIntervening(0), _
                                            anExtremePoint(0), _
                                            afExtremePoint(0), _
                                            nLineColor, _
                                            nLineStyle, _
                                            nLineWidth)
                    Else
                        oPlot.PlotFullLine(anIndex(0), _
                                            afIntervening(0), _
                                            anExtremePoint(0), _
                                            afExtremePoint(0), _
                                            nLineColor, _
                                            nLineStyle, _
                                            nLineWidth, _
                                            afIndicatorClose, _
                                            afIndicatorClose)
                    End If
                End If

                ' When rising, the new extreme is stored as the latest valley; when falling,
                ' anIndex(0) is stored as the latest peak. The other array carries forward, and
                ' any other direction carries both.
                If nTickDir = 1 Then
                    'Bullish trend
                    anValleys(nRec) = anExtremePoint(0)
                    anPeaks(nRec) = anPeaks(nRec - 1)
                    bNewPivot = False
                ElseIf nTickDir = -1 Then
                    'Bearish trend
                    anPeaks(nRec) = anIndex(0)
                    anValleys(nRec) = anValleys(nRec - 1)
                    bNewPivot = False
                Else
                    anValleys(nRec) = anValleys(nRec - 1)
                    anPeaks(nRec) = anPeaks(nRec - 1)
                End If
            Else
                ' With no new pivot both arrays repeat the previous bar, so each entry holds the
                ' latest pivot known at that bar.
                anValleys(nRec) = anValleys(nRec - 1)
                anPeaks(nRec) = anPeaks(nRec - 1)
            End If
        Next

        GetWTPivots = True
    End Function
    ''' <summary>
    ''' For each record where the price peak or valley pivot changes, tests for a divergence. At a
    ''' peak, price makes a higher peak while the paired indicator peak is lower; at a valley, price
    ''' makes a lower valley while the paired indicator valley is higher. Pivots are paired by their
    ''' alTBO values within nTolerance, and the last three price pivots must also confirm. A hit
    ''' posts signals in both chart zones and can draw lines.
    ''' </summary>
    Friend Sub VolumeSystemsDivergence(ByVal lStartRec As Integer, _
                                       ByVal lEndRec As Integer, _
                                       ByRef afIndicator As Single(), _
                                       ByVal afHigh As Single(), _
                                       ByVal afLow As Single(), _
                                       ByRef alTBO As Integer(), _
                                       ByVal nTolerance As Integer, _
                                       ByRef anPeaks As Integer(), _
                                       ByRef anValleys As Integer(), _
                                       ByRef anPricePeaks As Integer(), _
                                       ByRef anPriceValleys As Integer(), _
                                       ByVal bPlot As Boolean, _
                                       ByRef afMin As Single(), _
                                       ByRef afMax As Single(), _
                                       ByVal oSignals As IOTSignals, _
                                       ByVal oPlot As IOTSystemPlot, _
                                       ByVal anLineColor As Integer(), _
                                       ByVal anLineStyle As enuLineStyle(), _
                                       ByVal anLineWidth As Short(), _
                                       ByVal bHidden As Boolean)
        ' Hidden mode swaps the indicator peak and valley arrays and reverses the signal types.
        ' Since both parameters are ByRef, the caller's variables stay swapped after return.
        If bHidden = True Then
            Dim anLow As Integer() = anPeaks
            Dim anHigh As Integer() = anValleys

            anPeaks = anHigh
            anValleys = anLow
        End If


        Dim nPriceInitRecRecord As Integer, nPriceDemoirRecRecord As Integer
        Dim lThisPeak As Integer, lLastPeak As Integer, lPrevPeak As Integer
        Dim lThisValley As Integer, lLastValley As Integer, lPrevValley As Integer
        Dim nPriceRec As Integer
        Dim lIndicatorRec As Integer

        Dim lIndicatorInitRec As Integer

        Dim nEndRec As Integer, bSignalFound As Boolean

        lThisPeak = -1 : lLastPeak = -1
        lThisValley = -1 : lLastValley = -1
        ' An empty or reversed range returns at once.
        nEndRec = lEndRec - lStartRec + 1

        If nEndRec < 1 Then Exit Sub

        ' Single.MinValue in high or low marks a record with no data. If every record lacks data,
        ' nPriceRec ends at lEndRec + 1 and the main loop is skipped.
        For nPriceRec = (lStartRec + 1) To lEndRec
            If (afHigh(nPriceRec) <> System.Single.MinValue) And (afLow(nPriceRec) <> System.Single.MinValue) Then Exit For
        Next

        ' Seeds the current pivots so the loop reacts only to a pivot that changes later.
        If nPriceRec <= lEndRec Then
            lThisPeak = anPricePeaks(nPriceRec)
            lThisValley = anPriceValleys(nPriceRec)
            If lThisPeak > -1 Then lLastPeak = anPricePeaks(lThisPeak)
            If lThisValley > -1 Then lLastValley = anPriceValleys(lThisValley)
        End If

        While nPriceRec <= lEndRec
            bSignalFound = False

            ' Peak changes take precedence: a valley change on the same record is not examined.
            If lThisPeak <> anPricePeaks(nPriceRec) Then
                'PRICE NEW HIGH---------------------------------------------------------------
                Call Pivots(nPriceRec, anPriceValleys, anPricePeaks, lThisValley, lLastValley, lPrevValley, lThisPeak, lLastPeak, lPrevPeak)

                ' A negative index means there are fewer than three distinct pivots to compare.
                If lPrevValley < 0 Or lPrevPeak < 0 Then
                    nPriceRec += 1
                    Continue While
                End If

                ' The backward walk finds the indicator peak before the one now in effect: the
                ' first earlier record whose stored peak differs.
                If afHigh(lThisPeak) > afHigh(lLastPeak) Then
                    lIndicatorRec = anPeaks(nPriceRec)

                    For lIndicatorInitRec = nPriceRec To 0 Step -1
                        nPriceInitRecRecord = anPeaks(lIndicatorInitRec)
                        If (nPriceInitRecRecord <> lIndicatorRec) Then Exit For
                    Next

                    ' VB binds AndAlso tighter than OrElse, so a negative nTolerance skips the
                    ' indicator test. Otherwise the newer indicator peak must be lower, and each
                    ' indicator peak's alTBO must be within nTolerance of its price peak's.
                    ' Example: nTolerance 2 passes 50 against 52 but fails 53. The next statement
                    ' requires the last peak above the one before it and the current valley above
                    ' the last valley.
                    If nPriceInitRecRecord >= 0 Then
                        'Check CONFIRMATION BOTH AT PRICE AND INDICATOR PEAK
                        'No size tolerance between peaks
                        bSignalFound = nTolerance < 0 OrElse (afIndicator(lIndicatorRec) < afIndicator(nPriceInitRecRecord) AndAlso _
                                (Math.Abs(alTBO(lIndicatorRec) - alTBO(lThisPeak)) <= nTolerance) AndAlso _
                                (Math.Abs(alTBO(nPriceInitRecRecord) - alTBO(lLastPeak)) <= nTolerance)) AndAlso lIndicatorRec <= nPriceRec
                        'price should make highest peak and lowest valley 
                        bSignalFound = bSignalFound And (afHigh(lLastPeak) > afHigh(lPrevPeak)) AndAlso (afLow(lThisValley) > afLow(lLastValley))

                        'FIND HIGHER PEAK IN SECONDARY INDICATOR
                        If Not bSignalFound Then
                            ' The fallback scans up to nTolerance records past the price peak for
                            ' the next indicator peak. With a negative nTolerance nothing can
                            ' pass, since an absolute difference is never below zero.
                            nPriceInitRecRecord = lIndicatorRec
                            nPriceDemoirRecRecord = Math.Min(lThisPeak + nTolerance, lEndRec)

                            For lIndicatorInitRec = nPriceRec To nPriceDemoirRecRecord
                                ' The first later peak that passes the indicator test ends the
                                ' search, whether or not the price test then holds.
                                If anPeaks(lIndicatorInitRec) = anPeaks(nPriceRec) Then Continue For

                                lIndicatorRec = anPeaks(lIndicatorInitRec)

                                bSignalFound = (afIndicator(anPeaks(lIndicatorInitRec)) < afIndicator(nPriceInitRecRecord)) _
                                AndAlso (Math.Abs(alTBO(anPeaks(lIndicatorInitRec)) - alTBO(lThisPeak)) <= nTolerance) _
                                AndAlso (Math.Abs(alTBO(nPriceInitRecRecord) - alTBO(lLastPeak)) <= nTolerance)

                                lThisValley = anPriceValleys(nPriceRec)

                                If bSignalFound Then
                                    Call Pivots(lIndicatorInitRec, anPriceValleys, anPricePeaks, lThisValley, lLastValley, lPrevValley, lThisPeak, lLastPeak, lPrevPeak)

                                    'Check CONFIRMATION BOTH AT PRICE AND INDICATOR PEAK
                                    bSignalFound = bSignalFound And (afHigh(lLastPeak) > afHigh(lPrevPeak)) AndAlso (afLow(lThisValley) > afLow(lLastValley))

                                    ' Moving nPriceRec places the signal at the candidate and
                                    ' resumes scanning after it.
                                    If bSignalFound Then nPriceRec = lIndicatorInitRec

                                    Exit For
                                End If
                            Next
                        End If

                        ' Each zone gets a signal at the record's high or indicator value.
                        If bSignalFound Then
                            If bHidden Then
                                Call oSignals.AddSignalToPlot(enuSignals.AvalancheDown, nPriceRec, afHigh(nPriceRec), enuPCDChartZone.PriceZone)
                                Call oSignals.AddSignalToPlot(enuSignals.AvalancheDown, nPriceRec, afIndicator(nPriceRec), enuPCDChartZone.IndicatorZoneOne)
                            Else
                                Call oSignals.AddSignalToPlot(enuSignals.AvalancheUp, nPriceRec, afHigh(nPriceRec), enuPCDChartZone.PriceZone)
                                Call oSignals.AddSignalToPlot(enuSignals.AvalancheUp, nPriceRec, afIndicator(nPriceRec), enuPCDChartZone.IndicatorZoneOne)
                            End If

                            ' The indicator line is drawn only for a positive nTolerance, bounded
                            ' by afMin and afMax. The price line joins the last and current peaks.
                            If bPlot Then
                                If nTolerance > 0 Then
                                    Call oPlot.PlotFullLine(nPriceInitRecRecord, _
                                                    afIndicator(nPriceInitRecRecord), _
                                                    lIndicatorRec, _
                                                    afIndicator(lIndicatorRec), _
                                                    anLineColor(1), _
                                                    anLineStyle(1), _
                                                    anLineWidth(1), _
                                                    afMin, afMax)
                                End If

                                Call oPlot.PlotPriceLine(lLastPeak, afHigh(lLastPeak), lThisPeak, afHigh(lThisPeak), anLineColor(1), anLineStyle(1), anLineWidth(1))
                            End If
                        End If
                    End If
                End If
            ElseIf lThisValley <> anPriceValleys(nPriceRec) Then
                'PRICE NEW LOW----------------------------------------------------------------
                Call Pivots(nPriceRec, anPriceValleys, anPricePeaks, lThisValley, lLastValley, lPrevValley, lThisPeak, lLastPeak, lPrevPeak)
                If lPrevValley < 0 Or lPrevPeak < 0 Then
                    nPriceRec += 1
                    Continue While
                End If

                ' Mirrors the peak branch for a lower price valley.
                If afLow(lThisValley) < afLow(lLastValley) Then
                    lIndicatorRec = anValleys(nPriceRec)

                    For lIndicatorInitRec = nPriceRec To 0 Step -1
                        nPriceInitRecRecord = anValleys(lIndicatorInitRec)

                        If anValleys(nPriceRec) <> nPriceInitRecRecord Then Exit For
                    Next

                    ' The indicator valley must be higher. Price must show the last valley below
                    ' the one before it and the current peak below the last peak.
                    If nPriceInitRecRecord >= 0 Then

                        'Check CONFIRMATIOM BOTH AT PRICE AND INDICATOR LOW
                        'No size toleranace for lows
                        bSignalFound = nTolerance < 0 OrElse (afIndicator(lIndicatorRec) > afIndicator(nPriceInitRecRecord) AndAlso _
                                (Math.Abs(alTBO(lIndicatorRec) - alTBO(lThisValley)) <= nTolerance) AndAlso _
                                (Math.Abs(alTBO(nPriceInitRecRecord) - alTBO(lLastValley)) <= nTolerance)) AndAlso (anValleys(nPriceRec) <= nPriceRec)

                        bSignalFound = bSignalFound And (afLow(lLastValley) < afLow(lPrevValley)) AndAlso (afHigh(lThisPeak) < afHigh(lLastPeak))

                        If Not bSignalFound Then
                            nPriceInitRecRecord = lIndicatorRec
                            nPriceDemoirRecRecord = Math.Min(lThisValley + nTolerance, lEndRec)

                            For lIndicatorInitRec = nPriceRec To nPriceDemoirRecRecord
                                If anValleys(lIndicatorInitRec) = anValleys(nPriceRec) Then Continue For

                                lIndicatorRec = anValleys(lIndicatorInitRec)
                                bSignalFound = (afIndicator(anValleys(lIndicatorInitRec)) > afIndicator(nPriceInitRecRecord)) _
                                   AndAlso (Math.Abs(alTBO(anValleys(lIndicatorInitRec)) - alTBO(lThisValley)) <= nTolerance) _
                                   AndAlso (Math.Abs(alTBO(nPriceInitRecRecord) - alTBO(lLastValley)) <= nTolerance)

                                If bSignalFound Then
                                    Call Pivots(lIndicatorInitRec, anPriceValleys, anPricePeaks, lThisValley, lLastValley, lPrevValley, lThisPeak, lLastPeak, lPrevPeak)

                                    'Check CONFIRMATION BOTH AT PRICE AND INDICATOR VALLEYS
                                    bSignalFound = bSignalFound And (afLow(lLastValley) < afLow(lPrevValley)) AndAlso (afHigh(lThisPeak) < afHigh(lLastPeak))

                                    If bSignalFound Then nPriceRec = lIndicatorInitRec
                                    Exit For
                                End If
                            Next
                        End If

                        ' The signal types are the reverse of the peak branch, and signals are
                        ' placed at the low.
                        If bSignalFound Then
                            If bHidden Then
                                Call oSignals.AddSignalToPlot(enuSignals.AvalancheUp, nPriceRec, afLow(nPriceRec), enuPCDChartZone.PriceZone)
                                Call oSignals.AddSignalToPlot(enuSignals.AvalancheUp, nPriceRec, afIndicator(nPriceRec), enuPCDChartZone.IndicatorZoneOne)
                            Else
                                Call oSignals.AddSignalToPlot(enuSignals.AvalancheDown, nPriceRec, afLow(nPriceRec), enuPCDChartZone.PriceZone)
                                Call oSignals.AddSignalToPlot(enuSignals.AvalancheDown, nPriceRec, afIndicator(nPriceRec), enuPCDChartZone.IndicatorZoneOne)
                            End If

                            If bPlot Then
                                If nTolerance > 0 Then
                                    Call oPlot.PlotFullLine(nPriceInitRecRecord, _
                                                            afIndicator(nPriceInitRecRecord), _
                                                            lIndicatorRec, _
                                                            afIndicator(lIndicatorRec), _
                                                            anLineColor(1), _
                                                            anLineStyle(1), _
                                                            anLineWidth(1), _
                                                            afMin, afMax)
                                End If

                                Call oPlot.PlotPriceLine(lLastValley, afLow(lLastValley), lThisValley, afLow(lThisValley), anLineColor(1), anLineStyle(1), anLineWidth(1))
                            End If
                        End If
                    End If
                End If
            End If

            ' A record whose pivots are unchanged produces no signal.
            nPriceRec += 1
        End While

    End Sub
    ''' <summary>
    ''' Walks back from nRec until a smaller index appears, treating a smaller index as an earlier
    ''' pivot. Example: valleys [-1, -1, 2, 2, 5, 5, 9] at nRec 6 give this 9, last 5, prev 2. If no
    ''' smaller value appears, the result is the value at record 0.
    ''' </summary>
    Private Sub Pivots(ByVal nRec As Integer, _
                       ByVal anPriceValleys As Integer(), _
                       ByVal anPricePeaks As Integer(), _
                       ByRef lThisValley As Integer, _
                       ByRef lLastValley As Integer, _
                       ByRef lPrevValley As Integer, _
                       ByRef lThisPeak As Integer, _
                       ByRef lLastPeak As Integer, _
                       ByRef lPrevPeak As Integer)

        lThisValley = anPriceValleys(nRec)
        Dim nIndex As Integer

        For nIndex = nRec To 0 Step -1
            lLastValley = anPriceValleys(nIndex)
            If lLastValley < lThisValley Then Exit For
        Next

        For nIndex = nRec To 0 Step -1
            lPrevValley = anPriceValleys(nIndex)
            If lPrevValley < lLastValley Then Exit For
        Next

        ' Peaks are resolved the same way, independently of valleys.
        lThisPeak = anPricePeaks(nRec)

        For nIndex = nRec To 0 Step -1
            lLastPeak = anPricePeaks(nIndex)
            If lLastPeak < lThisPeak Then Exit For
        Next

        For nIndex = nRec To 0 Step -1
            lPrevPeak = anPricePeaks(nIndex)
            If lPrevPeak < lLastPeak Then Exit For
        Next
    End Sub

End Module
