' Shared signal routines for the volume systems. Each walks a record range, tests indicator values
' bar by bar and appends long or short signals to an IOTSignals object. Every signal is added
' twice through AddSignalToPlot: once with value 0 and once at the indicator value in the
' system-plot zone. Drawing happens only when bPlot is set, using min/max arrays from the caller.
' PeakSignalsUsingZigZag relies on the private NextPeakValley to walk forward to a confirming
' pivot, and GenericDivergence uses FLT_FLOOR to skip bars without a value.
Imports System.Drawing.Color
Imports CallaRo
Imports CallaRo.enuSignals
Imports CallaRo.enuPCDChartZone

Public Module modSystemSignals
    ' It is a general module for the whole System Library.
    ' It is private to the libraver, should not be used by other libraries.
    '
    ' A portion of commonly used code by 2 or more CSystemXXX to be placed here

    Public Const VOLUMELIBRARY As Short = 200
    Public Const VBTRACETXTFILE As String = "VolumeSystems.txt"
    ''' <summary>
    ''' Marker for a bar with no value; GenericDivergence starts its scan at the first bar whose
    ''' indicator differs from it.
    ''' </summary>
    Public Const FLT_FLOOR As Single = -Single.MaxValue

    Public Const DARKRED As Integer = &HFF
    Public Const BRIGHTRED As Integer = &H80FF
    Public Const BRIGHTPURPLE As Integer = &HFF60E0
    Public Const GREEN As Integer = &HC000
    Public Const WHITE As Integer = &HFFFFFF

#Region "CrossoverSignals"

    ''' <summary>
    ''' Emits a long on the bar where afData1 moves from at or below afData2 to above it, and a
    ''' short on the reverse move. Example: 4 vs 5 on the previous bar and 6 vs 5 now gives a long.
    ''' Bar lStartRec is only read as a previous bar, so both arrays must cover lStartRec through
    ''' lEndRec.
    ''' </summary>
    Public Sub CrossoverSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                                ByRef afData1() As Single, ByRef afData2() As Single, _
                                ByVal oSignals As CallaRo.IOTSignals)

        Dim l As Integer

        ' The afData1 crosses above afData2 --> Long
        For l = lStartRec + 1 To lEndRec

            ' A zero in either series on either bar counts as missing, so no crossing is judged
            ' there; a genuine value of exactly 0 is skipped as well.
            If afData1(l) = 0 OrElse afData2(l) = 0 OrElse afData1(l - 1) = 0 OrElse afData2(l - 1) = 0 Then
                'do nothing as either does not have a valid value to compare, with the associated bar date
            ElseIf afData1(l) > afData2(l) AndAlso afData1(l - 1) <= afData2(l - 1) Then
                oSignals.AddSignalToPlot(enuSignals.Long, l, 0)                  ' create a Legend for the signals
                oSignals.AddSignalToPlot(enuSignals.Long, l, afData1(l), enuPCDChartZone.enuChartZoneSystemPlot)     ' create the Signal, on the Indicator
            ElseIf afData1(l) < afData2(l) AndAlso afData1(l - 1) >= afData2(l - 1) Then
                oSignals.AddSignalToPlot(enuSignals.Short, l, 0)
                oSignals.AddSignalToPlot(enuSignals.Short, l, afData1(l), enuPCDChartZone.enuChartZoneSystemPlot)
            End If

        Next l

    End Sub

#End Region

#Region "CrossoverSignalsWithBounds"

    ''' <summary>
    ''' Works like CrossoverSignals, except that a crossover only arms a pending signal. It fires on
    ''' the first bar, the crossing bar included, where the gap between the series exceeds fBound
    ''' percent of afVol. Example: fBound 5 and afVol 1,000 give a threshold of 50, so a gap of 60
    ''' after an up-cross fires a long. A later opposite crossover replaces a pending one, and after
    ''' firing nothing more fires until the next crossover.
    ''' </summary>
    Public Sub CrossoverSignalsWithBounds(ByVal lStartRec As Integer, ByVal lEndRec As Integer,
                                          ByVal fBound As Single, ByVal afData1() As Single,
                                          ByVal afData2() As Single, ByVal afVol() As Single,
                                          ByVal oSignals As CallaRo.IOTSignals)
        ' The bound will be volume average
        Dim l As Integer
        ' 0 = nothing pending, 1 = up-cross waiting for the long threshold, 2 = down-cross waiting
        ' for the short threshold.
        Dim nXovrDirection As Short

        nXovrDirection = 0

        ' fBound is passed ByVal, so turning the percentage into a fraction does not change the
        ' caller's value.
        fBound = fBound / 100.0F

        ' The afData1 crosses above afData2 --> Long
        For l = lStartRec + 1 To lEndRec

            If afData1(l) > afData2(l) AndAlso afData1(l - 1) <= afData2(l - 1) Then
                nXovrDirection = 1
            ElseIf afData1(l) < afData2(l) AndAlso afData1(l - 1) >= afData2(l - 1) Then
                nXovrDirection = 2
            End If

            If nXovrDirection = 1 Then
                If (afData1(l) - afData2(l)) > (afVol(l) * fBound) Then
                    oSignals.AddSignalToPlot(enuSignals.Long, l, 0)  ' create a Legend for the signals
                    oSignals.AddSignalToPlot(enuSignals.Long, l, afData1(l), enuPCDChartZone.enuChartZoneSystemPlot)  ' create the Signal, on the Indicator
                    ' Disarm so each crossover yields at most one signal.
                    nXovrDirection = 0
                End If
            ElseIf nXovrDirection = 2 Then
                If (afData1(l) - afData2(l)) < (-afVol(l) * fBound) Then
                    oSignals.AddSignalToPlot(enuSignals.Short, l, 0)
                    oSignals.AddSignalToPlot(enuSignals.Short, l, afData1(l), enuPCDChartZone.enuChartZoneSystemPlot)
                    nXovrDirection = 0
                End If
            End If

        Next l

    End Sub

#End Region

#Region "Generic Divergence"

    ''' <summary>
    ''' Finds divergence between indicator and price at successive zigzag pivots. A lower indicator
    ''' peak with a rising price gives a short; a higher indicator valley with a falling price gives
    ''' a long. anPeaks and anValleys hold, per bar, the bar index of a pivot, negative for none. A
    ''' change in that value marks a new pivot, and the signal goes on the bar where the change is
    ''' seen. The two pivots must be more than lMinDays apart in alTBO units. Line entries 0, 1 and
    ''' 2 are the indicator, the divergence links and the zigzag legs.
    ''' </summary>
    Public Sub GenericDivergence(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                                 ByRef afIndicator() As Single, ByRef afPrice() As Single, _
                                 ByRef alTBO() As Integer, ByVal fSlopeTolIndic As Single, _
                                 ByVal fSlopeTolClose As Single, ByVal lMinDays As Integer, _
                                 ByRef anPeaks() As Integer, ByRef anValleys() As Integer, _
                                 ByVal bPlot As Boolean, ByRef afMin() As Single, ByRef afMax() As Single, _
                                 ByVal oSignals As CallaRo.IOTSignals, ByVal oPlot As CallaRo.IOTSystemPlot, _
                                 ByVal anLineColor() As Integer, _
                                 ByVal anLineStyle() As CallaRo.enuLineStyle, ByVal anLineWidth() As Short)

        Dim l As Integer
        Dim lNumRec As Integer
        Dim fSlopeIndic As Single
        Dim fSlopePrice As Single
        Dim lCurrValley As Integer
        Dim lPrevValley As Integer
        Dim lCurrPeak As Integer
        Dim lPrevPeak As Integer

        If bPlot Then
            oPlot.PlotFullIndicator(lStartRec, lEndRec,
                                    afIndicator, anLineColor(0),
                                    anLineStyle(0), anLineWidth(0),
                                    afIndicator, afIndicator)
        End If

        lCurrPeak = -1
        lPrevPeak = -1
        lCurrValley = -1
        lPrevValley = -1
        lNumRec = lEndRec - lStartRec + 1

        ' Too few bars to fit lMinDays between pivots means no signals at all.
        If lNumRec < 1 Then Exit Sub
        If (lNumRec) < lMinDays + 1 Then Exit Sub

        ' Skip bars still at FLT_FLOOR; if every bar is, the For leaves l at lEndRec + 1 and the
        ' main loop does not run.
        For l = lStartRec + lMinDays + 1 To lEndRec
            If afIndicator(l) <> FLT_FLOOR Then Exit For
        Next l

        If l <= lEndRec Then
            ' Seeding from the first valid bar keeps its existing pivots from counting as new;
            ' anPeaks read at the current peak's own bar is taken as the previous peak.
            lCurrPeak = anPeaks(l)
            lCurrValley = anValleys(l)
            If lCurrPeak > -1 Then lPrevPeak = anPeaks(lCurrPeak)
            If lCurrValley > -1 Then lPrevValley = anValleys(lCurrValley)
        End If

        Do While l <= lEndRec

            If lCurrPeak <> anPeaks(l) Then
                ' we get to a new Peak
                lPrevPeak = lCurrPeak
                lCurrPeak = anPeaks(l)
                If lPrevPeak >= 0 Then
                    If bPlot Then
                        If lCurrValley >= 0 Then
                            ' The ±1.0E+20 window keeps FLT_FLOOR and other out-of-range values
                            ' from being drawn.
                            If afIndicator(lCurrValley) > -1.0E+20 AndAlso afIndicator(lCurrValley) < 1.0E+20 AndAlso
                                            afIndicator(lCurrPeak) > -1.0E+20 AndAlso afIndicator(lCurrPeak) < 1.0E+20 Then
                                oPlot.PlotFullLine(lCurrValley, afIndicator(lCurrValley), lCurrPeak, afIndicator(lCurrPeak), anLineColor(2), anLineStyle(2), anLineWidth(2), afMin, afMax)
                            End If
                        End If
                    End If

                    ' When lMinDays is zero or more, this gap check also keeps the divisor in the
                    ' slopes below positive.
                    If alTBO(lCurrPeak) - alTBO(lPrevPeak) > lMinDays Then
                        If afIndicator(lCurrPeak) < afIndicator(lPrevPeak) Then
                            ' Slopes are per alTBO unit. Example: indicator 50 -> 40 over 10 units
                            ' gives -1, price 20 -> 25 gives 0.5, and with tolerances 0.5 and 0.2
                            ' this fires a short.
                            fSlopeIndic = (afIndicator(lCurrPeak) - afIndicator(lPrevPeak)) / (alTBO(lCurrPeak) - alTBO(lPrevPeak))
                            fSlopePrice = (afPrice(lCurrPeak) - afPrice(lPrevPeak)) / (alTBO(lCurrPeak) - alTBO(lPrevPeak))
                            If fSlopeIndic < -fSlopeTolIndic Then
                                If fSlopePrice > fSlopeTolClose Then
                                    oSignals.AddSignalToPlot(enuSignals.Short, l, 0)
                                    oSignals.AddSignalToPlot(enuSignals.Short, l, afIndicator(l), enuPCDChartZone.enuChartZoneSystemPlot)
                                    If bPlot Then
                                        oPlot.PlotFullLine(lPrevPeak, afIndicator(lPrevPeak), lCurrPeak, afIndicator(lCurrPeak), anLineColor(1), anLineStyle(1), anLineWidth(1), afMin, afMax)
                                        oPlot.PlotPriceLine(lPrevPeak, afPrice(lPrevPeak), lCurrPeak, afPrice(lCurrPeak), anLineColor(1), anLineStyle(1), anLineWidth(1))
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            If lCurrValley <> anValleys(l) Then
                ' we get to a new Valley
                lPrevValley = lCurrValley
                lCurrValley = anValleys(l)
                If lPrevValley >= 0 Then
                    If bPlot Then
                        If lCurrPeak >= 0 Then
                            If afIndicator(lCurrValley) > -1.0E+20 AndAlso afIndicator(lCurrValley) < 1.0E+20 AndAlso
                                            afIndicator(lCurrPeak) > -1.0E+20 AndAlso afIndicator(lCurrPeak) < 1.0E+20 Then
                                oPlot.PlotFullLine(lCurrPeak, afIndicator(lCurrPeak), lCurrValley, afIndicator(lCurrValley), anLineColor(2), anLineStyle(2), anLineWidth(2), afMin, afMax)
                            End If
                        End If
                    End If

                    ' Mirror of the peak case: a rising indicator valley against a falling price
                    ' gives a long.
                    If alTBO(lCurrValley) - alTBO(lPrevValley) > lMinDays Then

                        If afIndicator(lCurrValley) > afIndicator(lPrevValley) Then
                            fSlopeIndic = (afIndicator(lCurrValley) - afIndicator(lPrevValley)) / (alTBO(lCurrValley) - alTBO(lPrevValley))
                            fSlopePrice = (afPrice(lCurrValley) - afPrice(lPrevValley)) / (alTBO(lCurrValley) - alTBO(lPrevValley))
                            If fSlopeIndic > fSlopeTolIndic Then
                                If fSlopePrice < -fSlopeTolClose Then
                                    oSignals.AddSignalToPlot(enuSignals.Long, l, 0)
                                    oSignals.AddSignalToPlot(enuSignals.Long, l, afIndicator(l), enuPCDChartZone.enuChartZoneSystemPlot)
                                    If bPlot Then
                                        oPlot.PlotFullLine(lPrevValley, afIndicator(lPrevValley), lCurrValley, afIndicator(lCurrValley), anLineColor(1), anLineStyle(1), anLineWidth(1), afMin, afMax)
                                        oPlot.PlotPriceLine(lPrevValley, afPrice(lPrevValley), lCurrValley, afPrice(lCurrValley), anLineColor(1), anLineStyle(1), anLineWidth(1))
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            l = l + 1
        Loop

    End Sub

#End Region

#Region "NextPeakValley"

    ''' <summary>
    ''' Tells PeakSignalsUsingZigZag whether to keep stepping forward from bar n. It returns True
    ''' while n is out of range; while no pivot has appeared yet, when there was none before; or
    ''' while the pivot at n is still lLastPeakValley or lies no more than lMinDays alTBO units
    ''' after it. Example: with the last pivot at alTBO 100 and lMinDays 5, a new pivot at 104 keeps
    ''' the walk going and one at 106 stops it.
    ''' </summary>
    Private Function NextPeakValley(ByVal lLastPeakValley As Integer, ByRef anPeakValleys() As Integer, _
                                    ByVal n As Integer, ByVal lEndRec As Integer, ByRef alTBO() As Integer, _
                                    ByVal lMinDays As Integer) As Boolean

        If n < 0 OrElse n > lEndRec Then
            NextPeakValley = True
        ElseIf lLastPeakValley < 0 Then ' dealing w/ first valley or peak
            NextPeakValley = (anPeakValleys(n) < 0)
        Else
            NextPeakValley = (lLastPeakValley = (anPeakValleys(n)) Or
                              (alTBO(anPeakValleys(n)) - alTBO(lLastPeakValley)) <= lMinDays)
        End If

    End Function

#End Region

#Region "PeakSignalsUsingZigZag"

    ''' <summary>
    ''' Signals a short when the indicator stays above the upper bound for three bars with a local
    ''' high on the middle one. It signals a long when the indicator stays below the lower bound
    ''' with a local low in the middle. Either one waits until the zigzag shows a newer pivot more
    ''' than lMinDays alTBO units after the current one, and the signal sits on that confirming bar.
    ''' When plotting, zigzag legs use entry nLineIndex and the confirming peak-to-peak or
    ''' valley-to-valley link uses entry nLineIndex + 1.
    ''' </summary>
    Public Sub PeakSignalsUsingZigZag(ByVal lStartRec As Integer, ByVal lEndRec As Integer,
                                      ByRef afIndicator() As Single, ByRef alTBO() As Integer,
                                      ByRef afPRV_UBound() As Single, ByRef afPRV_LBound() As Single,
                                      ByVal lMinDays As Integer, ByRef anPeaks() As Integer,
                                      ByRef anValleys() As Integer, ByVal oSignals As CallaRo.IOTSignals,
                                      ByVal bPlot As Boolean, ByVal oPlot As CallaRo.IOTSystemPlot,
                                      ByRef afMin() As Single, ByRef afMax() As Single,
                                      ByVal anLineColor() As Integer, ByVal anLineStyle() As CallaRo.enuLineStyle,
                                      ByVal anLineWidth() As Short, ByVal nLineIndex As Short)
        'Common Peak signals subroutine...
        Dim l As Integer
        Dim lLastPeak As Integer
        Dim lLastValley As Integer

        ' Three bars (l - 2 to l) are compared, so scanning starts two bars in.
        l = lStartRec + 2
        If l > lEndRec Then Exit Sub
        If bPlot Then
            'Link Last peak(valley) with this peak (valley)
            lLastPeak = anPeaks(lStartRec)
            lLastValley = anValleys(lStartRec)
            Do While l <= lEndRec

                If anPeaks(l) > lLastPeak Then
                    lLastPeak = anPeaks(l)
                    If lLastPeak >= 0 And lLastValley > 0 Then
                        oPlot.PlotFullLine(lLastValley, afIndicator(lLastValley),
                                           lLastPeak, afIndicator(lLastPeak),
                                           anLineColor(nLineIndex),
                                           anLineStyle(nLineIndex), anLineWidth(nLineIndex),
                                           afMin, afMax)
                    End If
                End If

                If anValleys(l) > lLastValley Then
                    lLastValley = anValleys(l)
                    If lLastPeak >= 0 And lLastValley > 0 Then
                        oPlot.PlotFullLine(lLastPeak, afIndicator(lLastPeak),
                                           lLastValley, afIndicator(lLastValley),
                                           anLineColor(nLineIndex),
                                           anLineStyle(nLineIndex), anLineWidth(nLineIndex),
                                           afMin, afMax)
                    End If
                End If

                l = l + 1
            Loop
        End If

        l = lStartRec + 2
        Do While l <= lEndRec

            ' A 0 in the indicator or the upper bound marks a bar not yet computed; the lower
            ' bound is not tested, and in the VPT-P caller it is zero exactly when the upper bound
            ' is.
            If afIndicator(l) <> 0 AndAlso                                  'check if current data is valid
               afIndicator(l - 1) <> 0 AndAlso                              'check if prev. data is valid
               afIndicator(l - 2) <> 0 AndAlso                              'check if prev. prev. data is valid
               afPRV_UBound(l) <> 0 AndAlso afPRV_UBound(l - 1) <> 0 AndAlso
               afPRV_UBound(l - 2) <> 0 Then
                If afIndicator(l) > afPRV_UBound(l) AndAlso                 'Determine if current data crossed above Upper bound
                afIndicator(l - 1) > afPRV_UBound(l - 1) AndAlso
                afIndicator(l - 2) > afPRV_UBound(l - 2) Then
                    ' Example: 30, 45, 40 above a bound of 20 makes the middle bar a local high.
                    If afIndicator(l) < afIndicator(l - 1) AndAlso          'Determine if prev is Peak
                    afIndicator(l - 1) > afIndicator(l - 2) Then
                        ' Remember the zigzag peak current at this bar, then step forward until a
                        ' newer peak more than lMinDays later appears or the data runs out.
                        lLastPeak = anPeaks(l)
                        Do While l <= lEndRec AndAlso                       'end of data, or reached lMinDays condition
                        NextPeakValley(lLastPeak, anPeaks, l, lEndRec, alTBO, lMinDays)
                            l = l + 1
                        Loop
                        If l <= lEndRec Then
                            ' A signal needs a newer peak and two real pivots, since -1 means
                            ' none.
                            If anPeaks(l) > lLastPeak AndAlso               'Number of periods between peaks is exceeded
                            anPeaks(l) > -1 AndAlso lLastPeak > -1 Then
                                If bPlot Then
                                    oPlot.PlotFullLine(lLastPeak, afIndicator(lLastPeak), anPeaks(l), afIndicator(anPeaks(l)), anLineColor(nLineIndex + 1), anLineStyle(nLineIndex + 1), anLineWidth(nLineIndex + 1), afMin, afMax)
                                End If
                                oSignals.AddSignalToPlot(enuSignals.Short, l, 0)
                                oSignals.AddSignalToPlot(enuSignals.Short, l, afIndicator(l), enuPCDChartZone.enuChartZoneSystemPlot)
                            End If
                        End If
                    End If
                ElseIf afIndicator(l) < afPRV_LBound(l) AndAlso             'Determine if current data crossed below Lower bound
                afIndicator(l - 1) < afPRV_LBound(l - 1) AndAlso
                afIndicator(l - 2) < afPRV_LBound(l - 2) Then
                    If afIndicator(l) > afIndicator(l - 1) AndAlso          'Determine if prev is Valley
                    afIndicator(l - 1) < afIndicator(l - 2) Then
                        ' Mirror for the lower bound: remember the current valley and walk to the
                        ' next qualifying one.
                        lLastValley = anValleys(l)
                        Do While l <= lEndRec AndAlso                       'end of data, or reached lMinDays condition
                        NextPeakValley(lLastValley, anValleys, l, lEndRec, alTBO, lMinDays)
                            l = l + 1
                        Loop
                        If l <= lEndRec Then
                            If anValleys(l) > lLastValley AndAlso anValleys(l) > -1 AndAlso lLastValley > -1 Then
                                If bPlot Then
                                    oPlot.PlotFullLine(lLastValley, afIndicator(lLastValley), anValleys(l), afIndicator(anValleys(l)), anLineColor(nLineIndex + 1), anLineStyle(nLineIndex + 1), anLineWidth(nLineIndex + 1), afMin, afMax)
                                End If
                                oSignals.AddSignalToPlot(enuSignals.Long, l, 0)
                                oSignals.AddSignalToPlot(enuSignals.Long, l, afIndicator(l), enuPCDChartZone.enuChartZoneSystemPlot)
                            End If
                        End If
                    End If
                End If
            End If
            ' After a walk, scanning resumes on the bar after the one where the walk stopped.
            l = l + 1
        Loop

    End Sub

#End Region

#Region "TrendSignalsWithBounds"

    ''' <summary>
    ''' Fires only when the data crosses the zero line and clears the band on that same bar. A move
    ''' from below 0 to above fBound(l) gives a long; a move from above 0 to below -fBound(l) gives
    ''' a short. Example: -100 then 300 with a bound of 250 fires a long; with a bound of 350
    ''' nothing fires, and the next bar cannot fire for this crossing because its previous value is
    ''' already positive. afData(l - 1) is read, so lStartRec must be at least 1.
    ''' </summary>
    Public Sub TrendSignalsWithBounds(ByVal lStartRec As Integer, ByVal lEndRec As Integer,
                                      ByRef fBound() As Single, ByRef afData() As Single, ByVal oSignals As CallaRo.IOTSignals)
        ' Generate Up Down Durrent Signals Helper function
        Dim l As Integer

        For l = lStartRec To lEndRec

            If afData(l) > 0 AndAlso afData(l - 1) < 0 Then
                If afData(l) > fBound(l) Then
                    ' Bars with a zero bound are ones the caller never filled, so they are
                    ' skipped.
                    If fBound(l) <> 0 Then ' an indicator cannot have 0 as Boundary
                        oSignals.AddSignalToPlot(enuSignals.Long, l, 0)  ' create a Legend for the signals
                        oSignals.AddSignalToPlot(enuSignals.Long, l, afData(l), enuPCDChartZone.enuChartZoneSystemPlot)  ' create the Signal, on the Indicator
                    End If
                End If
            ElseIf afData(l) < 0 AndAlso afData(l - 1) > 0 Then
                If afData(l) < -fBound(l) Then
                    If -fBound(l) <> 0 Then ' an indicator cannot have 0 as Boundary
                        oSignals.AddSignalToPlot(enuSignals.Short, l, 0)  'Generate Short Signal
                        oSignals.AddSignalToPlot(enuSignals.Short, l, afData(l), enuPCDChartZone.enuChartZoneSystemPlot)
                    End If
                End If
            End If

        Next l

    End Sub

#End Region

End Module
