' Generates trading signals from price bars and indicator series, and optionally draws supporting
' graphics. GenericPeak finds turns of an indicator beyond fixed levels. GenericDivergence
' compares indicator and price slopes between successive peaks and valleys.
' GenerateTrendLineSignals finds closes that leave a band around precomputed trend lines.
' GenerateCandleSignals runs one of nine candlestick tests. Each routine walks a record range
' once, keeps its rolling state in locals, reports through the CSignalsBase it is given and draws
' through the CSystemPlotBase only when bPlot is True. The candlestick tests rely on the running
' seven-bar body average and the one- and two-bar lagged copies that GenerateCandleSignals keeps,
' which is why they wait seven to ten bars past the start record.
Option Strict On
Option Explicit On

Imports PelviLix
Imports CallaRo

''' <summary>
''' The module keeps nothing between calls apart from its constants; every routine receives its data
''' arrays, the signal sink and the plotter as parameters.
''' </summary>
Module modSystemSignals

    ''' <summary>
    ''' Most negative finite Single; indicator arrays use it to mark bars with no value yet, and
    ''' both GenericDivergence and GetStartIndex skip leading entries equal to it.
    ''' </summary>
    Public Const FLT_FLOOR As Single = -3.4028235E+38F

    ''' <summary>
    ''' Largest finite Single, the upper counterpart of FLT_FLOOR.
    ''' </summary>
    Public Const FLT_CEILING As Single = 3.4028235E+38F

    Public Const DEFAULT_DPZ As Single = 25

    ''' <summary>
    ''' Walks the indicator from lStartrec + 1 to lEndRec, comparing each value with the one before.
    ''' A fall through fLevelLow arms an up search and a rise through fLevelHigh arms a down search.
    ''' An armed search fires on the first reversal seen while the previous value is still beyond
    ''' its level. The signal goes on the reversal bar at the indicator value, in the volume-plot
    ''' zone. afIndicator must cover lStartrec to lEndRec; when lEndRec &lt;= lStartrec the loop
    ''' does nothing.
    ''' </summary>
    Public Sub GenericPeak(ByVal lStartrec As Integer, _
                           ByVal lEndRec As Integer, _
                           ByVal fLevelLow As Single, _
                           ByVal fLevelHigh As Single, _
                           ByVal afIndicator() As Single, _
                           ByVal oSignals As CSignalsBase)

        'Purpose of this sub is to generate signals based solely on preset
        'peak/valley tests (see test code for explanations of tests)

        Dim fValLast As Single
        ' Holds the kind of the last signal issued, or 0 after an arming step; the arming branches
        ' re-arm only when it equals the signal of their own side, or on the very first arming.
        Dim nLastSignal As Integer
        Dim lRec As Integer
        ' Cleared only when a TurnUp fires; set by a fall through fLevelLow or by a TurnDown.
        Dim bLookingForUp As Boolean
        ' Cleared only when a TurnDown fires; set by a rise through fLevelHigh or by a TurnUp.
        Dim bLookingForDown As Boolean
        ' True for the bar right after a signal, so two signals cannot come from consecutive bars;
        ' every branch that does not signal clears it again.
        Dim bGenerated As Boolean
        ' True until the first arming crossing, which lets that first crossing arm a search
        ' whatever nLastSignal holds.
        Dim bNewSignal As Boolean

        bNewSignal = True
        bLookingForUp = False 'after a valley below low range
        bLookingForDown = False 'after a peak above high range

        ' Seeds the previous value with the first record so that comparisons start at lStartrec +
        ' 1.
        fValLast = afIndicator(lStartrec)

        ' Example with levels 20 and 80 and values 25, 15, 12, 14. At 15 the value falls through
        ' 20 and, as the first crossing, arms the up search. At 12 the previous 15 is below 20 but
        ' 12 does not exceed it, so nothing fires. At 14 the previous 12 is below 20 and 14 > 12,
        ' so TurnUp is added at that bar and the down search is armed.
        For lRec = lStartrec + 1 To lEndRec

            '1. If one of the flags is set and a signal
            '   hasn't just been generated, check for it
            If (bGenerated = False) AndAlso (bLookingForUp = True) AndAlso _
                (fValLast < fLevelLow) AndAlso _
                (afIndicator(lRec) > fValLast) Then

                ' The up turn requires only that the previous value was under fLevelLow and the
                ' current one is higher; the current value itself may still be below the level.
                oSignals.AddSignalToPlot(enuSignals.TurnUp, _
                                                lRec, _
                                                afIndicator(lRec), _
                                                enuPCDChartZone.enuChartZoneVolumePlot)

                nLastSignal = enuSignals.TurnUp

                ' A TurnUp arms the down search at once, without waiting for a rise through
                ' fLevelHigh, so the next TurnDown only needs a fall from a value above
                ' fLevelHigh.
                bLookingForUp = False
                bLookingForDown = True
                bGenerated = True

            ElseIf (bGenerated = False) AndAlso (bLookingForDown = True) AndAlso _
                (fValLast > fLevelHigh) AndAlso _
                (afIndicator(lRec) < fValLast) Then

                ' Mirror of the up case: the previous value is above fLevelHigh and the current
                ' value is lower.
                oSignals.AddSignalToPlot(enuSignals.TurnDown, _
                                                lRec, _
                                                afIndicator(lRec), _
                                                enuPCDChartZone.enuChartZoneVolumePlot)

                nLastSignal = enuSignals.TurnDown

                ' A TurnDown arms the up search directly, just as a TurnUp arms the down search.
                bLookingForUp = True
                bLookingForDown = False
                bGenerated = True

                '2. Make sure if the flags are set, they aren't
                '   reset without a signal.
            ElseIf ((fValLast > fLevelLow) And _
                    (afIndicator(lRec) < fLevelLow)) Then
                ' A fall through fLevelLow (previous above, current below) re-arms the up search
                ' only after a TurnUp or on the first crossing; nLastSignal is reset to 0 and
                ' bNewSignal is spent.
                If (nLastSignal = enuSignals.TurnUp) Or bNewSignal = True Then
                    nLastSignal = 0
                    bLookingForUp = True
                    bNewSignal = False
                End If

                ' Any bar that does not produce a signal clears bGenerated, so the next bar may
                ' fire.
                bGenerated = False

            ElseIf ((fValLast < fLevelHigh) And _
                            (afIndicator(lRec) > fLevelHigh)) Then

                ' A rise through fLevelHigh is handled like the fall through fLevelLow, but for
                ' the down search.
                If (nLastSignal = enuSignals.TurnDown) Or bNewSignal = True Then
                    nLastSignal = 0
                    bLookingForDown = True
                    bNewSignal = False
                End If

                bGenerated = False

            Else
                bGenerated = False
            End If

            ' Shifts the current value into fValLast; every branch expects it to be the value of
            ' the bar just before lRec.
            fValLast = afIndicator(lRec)

        Next lRec

    End Sub

    ''' <summary>
    ''' Compares successive peaks of the indicator against price over the same bars, then does the
    ''' same for successive valleys. A new turning point is detected when the index stored in
    ''' anPeaks or anValleys changes from one bar to the next. When two such points are more than 5
    ''' anTBO units apart, and the indicator and price slopes between them point opposite ways
    ''' beyond the tolerances, a signal is added at the bar where the change was seen. With bPlot,
    ''' connector and divergence segments are collected in buffers and drawn in two batches at the
    ''' end.
    ''' </summary>
    Public Sub GenericDivergence(ByVal lStartRec As Integer, _
                                 ByVal lEndRec As Integer, _
                                 ByVal fSlopeTolIndic As Single, _
                                 ByVal fSlopeTolClose As Single, _
                                 ByRef anPeaks() As Integer, _
                                 ByRef anValleys() As Integer, _
                                 ByRef afPrice() As Single, _
                                 ByRef afIndicator() As Single, _
                                 ByVal bPlot As Boolean, _
                                 ByRef afMin() As Single, _
                                 ByRef afMax() As Single, _
                                 ByVal anLineColor() As Integer, _
                                 ByVal anLineStyle() As enuLineStyle, _
                                 ByVal anLineWidth() As Short, _
                                 ByVal nLineIndex As Short, _
                                 ByVal oDP As CNSDPBase, _
                                 ByVal oSignals As CSignalsBase, _
                                 ByVal oPlot As CSystemPlotBase)

        'Purpose of this sub is to generate signals based on divergence of the
        '"close" and "indicator" such that new highs/lows on the two series do
        'not come within "in synch" time windows.
        '
        'if the period of the divergence is too short, the significance of the
        'divergence is much less

        Dim fSlopeI As Single
        ' Slopes per unit of anTBO of the indicator (fSlopeI) and of price (fSlopeC) between the
        ' two latest peaks or the two latest valleys.
        Dim fSlopeC As Single
        ' Index of the current peak as read from anPeaks; -1 before any is known.
        Dim lPeaks As Integer
        ' Index of the peak before the current one; the slope test needs both.
        Dim lLastPeak As Integer
        Dim lValleys As Integer
        Dim lLastValley As Integer
        ' After the warm-up scan this holds the first bar with a real indicator value, and the
        ' main loop continues from there.
        Dim lRec As Integer
        ' Number of records in the range; also the capacity of each plot buffer.
        Dim lCount As Integer
        ' Time axis from the data provider; the slope denominators and the 5-unit spacing test use
        ' its differences, not bar counts.
        Dim anTBO() As Integer
        Dim afPricePlot(,) As Single
        Dim afIndicatorPlot(,) As Single
        ' Jagged pairs: element (0) holds segment start points and (1) end points, each indexed by
        ' segment number.
        Dim alPeakPriceX(1)() As Single
        Dim alPeakPriceY(1)() As Single
        Dim alPeakPriceColor() As Integer
        Dim alPeakPriceStyle() As Integer
        Dim alPeakPriceWidth() As Short
        ' Number of price-pane segments stored so far.
        Dim lPeakPriceCount As Integer
        ' Same layout for segments drawn with the indicator.
        Dim alPeakIndX(1)() As Single
        Dim alPeakIndY(1)() As Single
        Dim alPeakIndColor() As Integer
        Dim alPeakIndStyle() As Integer
        Dim alPeakIndWidth() As Short
        ' Number of indicator segments stored so far.
        Dim lPeakIndCount As Integer

        ' When set from the ini file, peaks and valleys swap roles and every signal direction is
        ' inverted.
        Dim bHideDiv As Boolean
        Dim sHiddenDivFile As String
        Dim anTempPeaks(), anTempValleys() As Integer

        ' The option is read from Hidden.ini under the user application path; a missing file
        ' leaves bHideDiv False.
        sHiddenDivFile = UserAppPath & "\Hidden.ini"
        If FileExists(sHiddenDivFile) = True Then
            bHideDiv = CIni.LoadStringBooleanFromIni(sHiddenDivFile, "HiddenDivergence", "Enable", False)
        End If

        If bHideDiv = True Then
            ' Swaps through temporaries so that the peak loop reads valley indexes and the valley
            ' loop reads peak indexes; the array references are exchanged, not their elements.
            anTempPeaks = anPeaks
            anTempValleys = anValleys
            anPeaks = anTempValleys
            anValleys = anTempPeaks
        End If

        ' -1 means no turning point is known yet; the plot and slope checks below test for >= 0.
        lPeaks = -1
        lLastPeak = -1
        lValleys = -1
        lLastValley = -1

        'split the slopes so they can be traded independently
        fSlopeTolIndic = Math.Abs(fSlopeTolIndic)
        ' Only magnitudes are used, because the sign of each test is fixed by the comparisons
        ' below, so a negative tolerance behaves like its positive value.
        fSlopeTolClose = Math.Abs(fSlopeTolClose)

        ' CType throws InvalidCastException when oDP is not a COTDPBase.
        anTBO = CType(oDP, COTDPBase).ArrTBO
        lCount = lEndRec - lStartRec + 1
        ' An empty or reversed range leaves nothing to do.
        If lCount < 1 Then Exit Sub

        'don't start systems until the NMA#1 has started varying
        'otherwise the system will generate a bunch of bogus peaks!

        If lCount < 6 Then Exit Sub

        ' Skips at least five bars past lStartRec, then any further bars whose indicator still
        ' equals FLT_FLOOR. If every bar remains at FLT_FLOOR, lRec ends at lEndRec + 1 and the
        ' main loop never runs.
        For lRec = lStartRec + 5 + 1 To lEndRec
            If afIndicator(lRec) <> FLT_FLOOR Then Exit For
        Next lRec

        ' Seeds the current peak and valley from the first valid bar, so turning points already
        ' known before it are not reported as new. The previous ones come from the entries of
        ' anPeaks and anValleys at those points' own indexes.
        If lRec <= lEndRec Then
            lPeaks = anPeaks(lRec)
            lValleys = anValleys(lRec)
            If lPeaks > -1 Then lLastPeak = anPeaks(lPeaks)
            If lValleys > -1 Then lLastValley = anValleys(lValleys)
        End If

        ' Buffers are allocated only when plotting, and each holds lCount segments.
        If bPlot = True Then
            ReDim alPeakPriceX(0)(lCount - 1)
            ReDim alPeakPriceY(0)(lCount - 1)
            ReDim alPeakPriceX(1)(lCount - 1)
            ReDim alPeakPriceY(1)(lCount - 1)

            ReDim alPeakPriceColor(lCount - 1)
            ReDim alPeakPriceStyle(lCount - 1)
            ReDim alPeakPriceWidth(lCount - 1)

            ReDim alPeakIndX(0)(lCount - 1)
            ReDim alPeakIndY(0)(lCount - 1)
            ReDim alPeakIndX(1)(lCount - 1)
            ReDim alPeakIndY(1)(lCount - 1)

            ReDim alPeakIndColor(lCount - 1)
            ReDim alPeakIndStyle(lCount - 1)
            ReDim alPeakIndWidth(lCount - 1)
        End If

        ' One pass per bar; peaks are processed before valleys, so on a bar where both change the
        ' peak segment is stored first.
        Do While lRec <= lEndRec

            '--------Process peaks first if there are any-----------
            'did you find a peak in window?
            If lPeaks <> anPeaks(lRec) Then        'did you find a peak
                ' A change in anPeaks(lRec) means a new peak is published at this bar, and the old
                ' one becomes the previous peak. The signal goes on lRec, where the change is
                ' seen, not on the peak bar itself.
                lLastPeak = lPeaks
                lPeaks = anPeaks(lRec)
                If lLastPeak >= 0 Then 'did you find the 2nd peak in window
                    If bPlot = True Then
                        If lValleys >= 0 Then
                            ' A zig-zag connector from the latest valley to the new peak is stored
                            ' only when both indicator values lie within ±1E+20, which keeps
                            ' FLT_FLOOR and similar extreme values out of the drawing.
                            If (afIndicator(lValleys) > -1.0E+20) And _
                               (afIndicator(lValleys) < 1.0E+20) And _
                               (afIndicator(lPeaks) > -1.0E+20) And _
                               (afIndicator(lPeaks) < 1.0E+20) Then

                                alPeakIndX(0)(lPeakIndCount) = lValleys
                                alPeakIndY(0)(lPeakIndCount) = afIndicator(lValleys)

                                alPeakIndX(1)(lPeakIndCount) = lPeaks
                                alPeakIndY(1)(lPeakIndCount) = afIndicator(lPeaks)

                                ' Ordinary connectors get style code 2 and width nLineIndex;
                                ' divergence segments below use nLineIndex + 1.
                                alPeakIndStyle(lPeakIndCount) = 2
                                alPeakIndWidth(lPeakIndCount) = nLineIndex
                                lPeakIndCount = lPeakIndCount + 1

                            End If
                        End If
                    End If

                    'Only then do we know if we can look for a pattern
                    'because both generating it and confirming it occur
                    'later in time
                    ' check for slope divergence
                    If anTBO(lPeaks) - anTBO(lLastPeak) > 5 Then 'check about 1 week at a time
                        ' The peaks must be more than 5 anTBO units apart, and the bearish case
                        ' needs a lower indicator peak, so fSlopeI is negative.
                        If afIndicator(lPeaks) < afIndicator(lLastPeak) Then
                            ' Example: earlier peak at anTBO 90 with indicator 70 and price 50,
                            ' new peak at anTBO 100 with indicator 60 and price 55. The spacing is
                            ' 10 > 5; fSlopeI = (60 - 70) / 10 = -1 and fSlopeC = (55 - 50) / 10 =
                            ' 0.5. With tolerances 0.5 and 0.2, -1 < -0.5 and 0.5 > 0.2, so a
                            ' signal is added.
                            fSlopeI = (afIndicator(lPeaks) - afIndicator(lLastPeak)) _
                                    / (anTBO(lPeaks) - anTBO(lLastPeak))
                            fSlopeC = (afPrice(lPeaks) - afPrice(lLastPeak)) _
                                    / (anTBO(lPeaks) - anTBO(lLastPeak))
                            If fSlopeI < -fSlopeTolIndic And fSlopeC > fSlopeTolClose Then

                                ' Normal mode reports TurnDown for a falling indicator against
                                ' rising price; in hidden mode, where this loop reads anValleys,
                                ' it reports TurnUp.
                                If bHideDiv = True Then
                                    Call oSignals.AddSignalToPlot(enuSignals.TurnUp, _
                                                              lRec, _
                                                              afIndicator(lPeaks), _
                                                              enuPCDChartZone.enuChartZoneVolumePlot)
                                Else

                                    Call oSignals.AddSignalToPlot(enuSignals.TurnDown, _
                                                              lRec, _
                                                              afIndicator(lPeaks), _
                                                              enuPCDChartZone.enuChartZoneVolumePlot)

                                End If

                                ' Stores the divergence as two segments joining the same two bars,
                                ' one among the indicator segments and one on the price pane.
                                If bPlot = True Then
                                    alPeakIndX(0)(lPeakIndCount) = lLastPeak
                                    alPeakIndY(0)(lPeakIndCount) = afIndicator(lLastPeak)

                                    alPeakIndX(1)(lPeakIndCount) = lPeaks
                                    alPeakIndY(1)(lPeakIndCount) = afIndicator(lPeaks)

                                    alPeakIndStyle(lPeakIndCount) = 2
                                    alPeakIndWidth(lPeakIndCount) = CShort(nLineIndex + 1)
                                    lPeakIndCount = lPeakIndCount + 1

                                    alPeakPriceX(0)(lPeakPriceCount) = lLastPeak
                                    alPeakPriceY(0)(lPeakPriceCount) = afPrice(lLastPeak)

                                    alPeakPriceX(1)(lPeakPriceCount) = lPeaks
                                    alPeakPriceY(1)(lPeakPriceCount) = afPrice(lPeaks)

                                    alPeakPriceStyle(lPeakPriceCount) = 2
                                    alPeakPriceWidth(lPeakPriceCount) = CShort(nLineIndex + 1)
                                    lPeakPriceCount = lPeakPriceCount + 1

                                End If
                            End If
                        End If
                    End If
                End If
            End If

            '--------Then process the valleys------------
            If lValleys <> anValleys(lRec) Then    'did you find a valley
                ' Valleys mirror the peak logic: a change in anValleys(lRec) marks a new valley,
                ' and a connector runs from the latest peak down to it.
                lLastValley = lValleys
                lValleys = anValleys(lRec)
                If lLastValley >= 0 Then  'did you find the 2nd valley in window
                    If bPlot = True Then
                        If lPeaks >= 0 Then
                            If (afIndicator(lValleys) > -1.0E+20) And _
                               (afIndicator(lValleys) < 1.0E+20) And _
                               (afIndicator(lPeaks) > -1.0E+20) And _
                               (afIndicator(lPeaks) < 1.0E+20) Then

                                alPeakIndX(0)(lPeakIndCount) = lPeaks
                                alPeakIndY(0)(lPeakIndCount) = afIndicator(lPeaks)

                                alPeakIndX(1)(lPeakIndCount) = lValleys
                                alPeakIndY(1)(lPeakIndCount) = afIndicator(lValleys)

                                alPeakIndStyle(lPeakIndCount) = 2
                                alPeakIndWidth(lPeakIndCount) = nLineIndex
                                lPeakIndCount = lPeakIndCount + 1

                            End If
                        End If
                    End If

                    'Only then do we know if we can look for a pattern
                    'because both generating it and confirming it occur
                    'later in time
                    ' check for slope divergence
                    If anTBO(lValleys) - anTBO(lLastValley) > 5 Then 'check about 1 week at a time

                        ' The bullish case needs a higher indicator valley whose slope exceeds
                        ' fSlopeTolIndic while price falls faster than -fSlopeTolClose.
                        If afIndicator(lValleys) > afIndicator(lLastValley) Then

                            fSlopeI = (afIndicator(lValleys) - afIndicator(lLastValley)) _
                                    / (anTBO(lValleys) - anTBO(lLastValley))
                            fSlopeC = (afPrice(lValleys) - afPrice(lLastValley)) _
                                    / (anTBO(lValleys) - anTBO(lLastValley))

                            ' Example: valleys at anTBO 40 and 48 with indicator 20 then 28 and
                            ' price 30 then 26. The spacing is 8, fSlopeI = 1 and fSlopeC = -0.5;
                            ' with both tolerances at 0.4 the test passes.
                            If fSlopeI > fSlopeTolIndic And fSlopeC < -fSlopeTolClose Then

                                ' The direction inverts again in hidden mode: TurnDown instead of
                                ' TurnUp.
                                If bHideDiv = True Then
                                    Call oSignals.AddSignalToPlot(enuSignals.TurnDown, _
                                                              lRec, _
                                                              afIndicator(lValleys), _
                                                              enuPCDChartZone.enuChartZoneVolumePlot)
                                Else

                                    Call oSignals.AddSignalToPlot(enuSignals.TurnUp, _
                                                          lRec, _
                                                          afIndicator(lValleys), _
                                                          enuPCDChartZone.enuChartZoneVolumePlot)

                                End If

                                If bPlot = True Then
                                    alPeakIndX(0)(lPeakIndCount) = lLastValley
                                    alPeakIndY(0)(lPeakIndCount) = afIndicator(lLastValley)

                                    alPeakIndX(1)(lPeakIndCount) = lValleys
                                    alPeakIndY(1)(lPeakIndCount) = afIndicator(lValleys)

                                    alPeakIndStyle(lPeakIndCount) = 2
                                    alPeakIndWidth(lPeakIndCount) = CShort(nLineIndex + 1)
                                    lPeakIndCount = lPeakIndCount + 1

                                    alPeakPriceX(0)(lPeakPriceCount) = lLastValley
                                    alPeakPriceY(0)(lPeakPriceCount) = afPrice(lLastValley)

                                    alPeakPriceX(1)(lPeakPriceCount) = lValleys
                                    alPeakPriceY(1)(lPeakPriceCount) = afPrice(lValleys)

                                    alPeakPriceStyle(lPeakPriceCount) = 2
                                    alPeakPriceWidth(lPeakPriceCount) = CShort(nLineIndex + 1)
                                    lPeakPriceCount = lPeakPriceCount + 1

                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' Incremented by hand because the loop starts wherever the warm-up scan stopped.
            lRec = lRec + 1
        Loop

        If bPlot = True Then

            ' Reshapes the jagged start/end buffers into two-column arrays: afPricePlot receives
            ' the X coordinates (bar indexes) of each segment's start and end, and afIndicatorPlot
            ' the matching Y values.
            If lPeakIndCount > 0 Then
                ReDim afPricePlot(lPeakIndCount, 1)
                ReDim afIndicatorPlot(lPeakIndCount, 1)

                For lRec = 0 To lPeakIndCount - 1
                    afPricePlot(lRec, 0) = alPeakIndX(0)(lRec)
                    afPricePlot(lRec, 1) = alPeakIndX(1)(lRec)

                    afIndicatorPlot(lRec, 0) = alPeakIndY(0)(lRec)
                    afIndicatorPlot(lRec, 1) = alPeakIndY(1)(lRec)
                Next lRec

                ' Trims the per-segment attribute arrays to the number of segments actually
                ' stored.
                ReDim Preserve alPeakIndColor(lPeakIndCount - 1)
                ReDim Preserve alPeakIndStyle(lPeakIndCount - 1)
                ReDim Preserve alPeakIndWidth(lPeakIndCount - 1)

                ' Indicator segments are drawn through PlotFullMultiPolyLine together with the
                ' caller's min and max arrays.
                Call oPlot.PlotFullMultiPolyLine(afPricePlot, _
                                               afIndicatorPlot, _
                                               alPeakIndColor, _
                                               alPeakIndStyle, _
                                               alPeakIndWidth, _
                                               lPeakIndCount, _
                                               anLineColor, _
                                               anLineStyle, _
                                               anLineWidth, _
                                               afMin, _
                                               afMax)
            End If

            ' Price-pane segments reuse the same two temporaries, redimensioned for their own
            ' count, and are drawn through PlotPriceMultiPolyLine.
            If lPeakPriceCount > 0 Then
                ReDim afPricePlot(lPeakPriceCount, 1)
                ReDim afIndicatorPlot(lPeakPriceCount, 1)

                For lRec = 0 To lPeakPriceCount - 1
                    afPricePlot(lRec, 0) = alPeakPriceX(0)(lRec)
                    afPricePlot(lRec, 1) = alPeakPriceX(1)(lRec)

                    afIndicatorPlot(lRec, 0) = alPeakPriceY(0)(lRec)
                    afIndicatorPlot(lRec, 1) = alPeakPriceY(1)(lRec)
                Next lRec

                ReDim Preserve alPeakPriceColor(lPeakPriceCount - 1)
                ReDim Preserve alPeakPriceStyle(lPeakPriceCount - 1)
                ReDim Preserve alPeakPriceWidth(lPeakPriceCount - 1)

                Call oPlot.PlotPriceMultiPolyLine(afPricePlot, _
                                                               afIndicatorPlot, _
                                                               alPeakPriceColor, _
                                                               alPeakPriceStyle, _
                                                               alPeakPriceWidth, _
                                                               lPeakPriceCount, _
                                                               anLineColor, _
                                                               anLineStyle, _
                                                               anLineWidth)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Uses trend lines that the data provider computes from peaks and valleys for the given term.
    ''' On each bar it picks up the current upper and lower line by ID. It then checks whether the
    ''' close leaves a band of fTBand percent of the line value, having been inside that band on the
    ''' previous bar. Only rising lower lines and falling upper lines are tested. bBreak False
    ''' signals a close that pulls away above a rising lower line or below a falling upper line;
    ''' True signals a close crossing to the other side. With bPlot, three parallel lines are drawn
    ''' for each pending signal when its line is replaced, or at the end.
    ''' </summary>
    Public Sub GenerateTrendLineSignals(ByVal lStartRec As Integer, _
                                               ByVal lEndRec As Integer, _
                                               ByRef oDP As COTDPBase, _
                                               ByVal bBreak As Boolean, _
                                               ByVal fTBand As Single, _
                                               ByVal enuTerm As enuTerm, _
                                               ByRef oSignals As CSignalsBase, _
                                               ByRef oPlot As CSystemPlotBase, _
                                               ByVal bPlot As Boolean, _
                                               ByVal anLineColor() As Integer, _
                                               ByVal anLineStyle() As enuLineStyle, _
                                               ByVal anLineWidth() As Short)
        ' Current upper line; replaced whenever anID changes.
        Dim oTLU As tTrendLine
        ' Current lower line; replaced whenever anID2 changes.
        Dim oTLL As tTrendLine
        ' Calculation object that supplies the per-bar line IDs and the line parameters.
        Dim oLeg As CCalculationsBase
        ' Line value at a bar: fSlope * anTBO + fIntercept.
        Dim fTL As Single
        ' Band half-width, fTBand percent of fTL; it is also the offset used when plotting, so the
        ' last value computed is the one drawn.
        Dim fTB As Single
        ' Distance between close and line, used first as an absolute gap and then as a signed one.
        Dim fSig As Single
        Dim lRec As Integer
        Dim anTBO() As Integer
        ' ID of the upper line currently loaded; -1 forces a load on the first bar.
        Dim lUpID As Integer
        Dim lLowID As Integer
        Dim anID() As Integer
        Dim anID2() As Integer
        Dim afHigh() As Single
        Dim afLow() As Single
        Dim afClose() As Single
        ' Set by a TurnDown signal; drawing it uses oTLL and the lows from oTLL.nStart to
        ' lStartRecL.
        Dim bUpLineExists As Boolean
        ' Set by a TurnUp signal; drawing it uses oTLU and the highs from oTLU.nStart to
        ' lStartRecU.
        Dim bDnLineExists As Boolean
        Dim lStartRecU As Integer
        Dim lStartRecL As Integer
        Dim afTemp(0) As Single

        anTBO = oDP.ArrTBO

        lUpID = -1
        lLowID = -1

        ' Fetches the line calculation for enuTerm; index 0 of its integer data holds, per bar,
        ' the ID passed to TrendLineData(True, ...), and index 1 the ID passed with False.
        oLeg = oDP.GetDPCalculation(enuDPCalculationType.PeakValleyLineCalculation, _
                                    enuTerm, _
                                    afTemp)

        anID = oLeg.ArrayIntegerData(0)
        anID2 = oLeg.ArrayIntegerData(1)

        afHigh = oDP.ArrHigh
        afLow = oDP.ArrLow
        afClose = oDP.ArrClose

        ' Starts one bar in so that lRec - 1 stays inside the range.
        For lRec = lStartRec + 1 To lEndRec

            'get information about trendlines
            If (anID IsNot Nothing) Then

                ' A new upper ID means the previous upper line is finished, so any pending lines
                ' for it are drawn before it is replaced.
                If (lUpID <> anID(lRec)) Then

                    If bDnLineExists = True Then
                        If bPlot = True Then
                            ' Draws three lines from the line's start bar to the signal bar: the
                            ' highs shifted down by fTB, the highs themselves, and the highs
                            ' shifted up by fTB. Each uses its own entry (0, 1, 2) of the color,
                            ' style and width arrays, so those arrays need at least three entries.
                            Call oPlot.PlotPriceLine(oTLU.nStart, _
                                                     afHigh(oTLU.nStart) - fTB, _
                                                     lStartRecU, _
                                                     afHigh(lStartRecU) - fTB, _
                                                     anLineColor(0), _
                                                     anLineStyle(0), _
                                                     anLineWidth(0))

                            Call oPlot.PlotPriceLine(oTLU.nStart, _
                                                     afHigh(oTLU.nStart), _
                                                     lStartRecU, _
                                                     afHigh(lStartRecU), _
                                                     anLineColor(1), _
                                                     anLineStyle(1), _
                                                     anLineWidth(1))

                            Call oPlot.PlotPriceLine(oTLU.nStart, _
                                                     afHigh(oTLU.nStart) + fTB, _
                                                     lStartRecU, _
                                                     afHigh(lStartRecU) + fTB, _
                                                     anLineColor(2), _
                                                     anLineStyle(2), _
                                                     anLineWidth(2))
                        End If

                        ' Cleared so that the same segment is not drawn again at the next ID
                        ' change or at the end.
                        bDnLineExists = False
                    End If

                    lUpID = anID(lRec)
                    ' TrendLineData(True, id) returns the structure whose nStart, fSlope and
                    ' fIntercept are read below.
                    oTLU = oLeg.TrendLineData(True, lUpID)
                End If
            End If

            If anID2 IsNot Nothing Then
                ' Same handling for the lower line, keyed by anID2, with the lows instead of the
                ' highs.
                If (lLowID <> anID2(lRec)) Then         'get the trend line information if necessary

                    If bUpLineExists = True Then
                        If bPlot = True Then
                            Call oPlot.PlotPriceLine(oTLL.nStart, _
                                                     afLow(oTLL.nStart) - fTB, _
                                                     lStartRecL, _
                                                     afLow(lStartRecL) - fTB, _
                                                     anLineColor(0), _
                                                     anLineStyle(0), _
                                                     anLineWidth(0))

                            Call oPlot.PlotPriceLine(oTLL.nStart, _
                                                     afLow(oTLL.nStart), _
                                                     lStartRecL, _
                                                     afLow(lStartRecL), _
                                                     anLineColor(1), _
                                                     anLineStyle(1), _
                                                     anLineWidth(1))

                            Call oPlot.PlotPriceLine(oTLL.nStart, _
                                                     afLow(oTLL.nStart) + fTB, _
                                                     lStartRecL, _
                                                     afLow(lStartRecL) + fTB, _
                                                     anLineColor(2), _
                                                     anLineStyle(2), _
                                                     anLineWidth(2))
                        End If

                        bUpLineExists = False
                    End If

                    lLowID = anID2(lRec)
                    oTLL = oLeg.TrendLineData(False, lLowID)
                End If
            End If

            '(anID2(lRec) - lRec = 0 indicates last valley was anID2(lRec) bars before, so
            'you need a new tl

            'look for breaks of trend line and put signals there

            If oTLL.nStart > lStartRec Then

                'make sure that you aren't generating too many signals

                'physical resistance
                'turn up signal
                If oTLL.fSlope > 0 Then
                    ' Checks the previous bar first: its close must lie within fTB of the line
                    ' there, so a signal fires only on the bar where the close leaves the band.
                    fTL = oTLL.fSlope * anTBO(lRec - 1) + oTLL.fIntercept
                    ' Example: fSlope 0.5, anTBO 100 and fIntercept 50 give fTL 100; with fTBand
                    ' 2, fTB = 2. A previous close of 101 is 1 away, inside the band.
                    fTB = fTL * fTBand / 100
                    fSig = fTL - afClose(lRec - 1)

                    ' Absolute value of the previous-bar gap.
                    If fSig < 0 Then fSig = fSig * (-1)

                    If fSig < fTB Then          'if you weren't breaking before

                        ' Recomputes line and band at the current bar, and fSig becomes signed,
                        ' positive above the line. Continuing the example at anTBO 101: fTL 100.5
                        ' and fTB 2.01, so a close of 103 gives fSig 2.5 > 2.01.
                        fTL = oTLL.fSlope * anTBO(lRec) + oTLL.fIntercept
                        fTB = fTL * fTBand / 100
                        fSig = afClose(lRec) - fTL


                        ' With bBreak False a close above the band gives TurnUp, marked fTB below
                        ' the bar's low; with bBreak True a close below the band gives TurnDown,
                        ' marked fTB above the high.
                        If bBreak = False Then
                            If fSig > fTB Then
                                oSignals.AddSignalToPlot(enuSignals.TurnUp, lRec, afLow(lRec) - fTB, enuPCDChartZone.cPrice)
                                ' Records this bar as the end point for the drawing made from oTLU
                                ' and flags that drawing as pending.
                                lStartRecU = lRec
                                bDnLineExists = True
                            End If
                        Else
                            If fSig < -fTB Then
                                oSignals.AddSignalToPlot(enuSignals.TurnDown, lRec, afHigh(lRec) + fTB, enuPCDChartZone.cPrice)
                                ' Records this bar as the end point for the drawing made from oTLL
                                ' and flags that drawing as pending.
                                lStartRecL = lRec
                                bUpLineExists = True
                            End If
                        End If

                    End If
                End If
            End If

            ' Only upper lines that start after lStartRec are tested, and only while they fall.
            If oTLU.nStart > lStartRec Then

                'make sure that you aren't generating too many signals

                'physical resistance
                'turn up signal
                If oTLU.fSlope < 0 Then
                    ' Same previous-bar band check as for the lower line.
                    fTL = oTLU.fSlope * anTBO(lRec - 1) + oTLU.fIntercept
                    fTB = fTL * fTBand / 100
                    fSig = fTL - afClose(lRec - 1)
                    If fSig < 0 Then fSig = fSig * (-1)

                    If fSig < fTB Then     'if you weren't breaking before

                        fTL = oTLU.fSlope * anTBO(lRec) + oTLU.fIntercept
                        fTB = fTL * fTBand / 100
                        fSig = afClose(lRec) - fTL
                        ' With bBreak False a close below the band gives TurnDown; with True a
                        ' close above it gives TurnUp. Each sets the same pending flag and end bar
                        ' as the matching signal from the lower line.
                        If bBreak = False Then
                            If fSig < -fTB Then
                                oSignals.AddSignalToPlot(enuSignals.TurnDown, lRec, afHigh(lRec) + fTB, enuPCDChartZone.cPrice)
                                lStartRecL = lRec
                                bUpLineExists = True
                            End If
                        Else
                            If fSig > fTB Then
                                oSignals.AddSignalToPlot(enuSignals.TurnUp, lRec, afLow(lRec) - fTB, enuPCDChartZone.cPrice)
                                lStartRecU = lRec
                                bDnLineExists = True
                            End If
                        End If
                    End If
                End If
            End If

        Next lRec

        'plot any remaining trend lines
        If bPlot = True Then
            ' After the last bar, draws whatever is still pending, using the lines loaded last and
            ' the last fTB computed.
            If bDnLineExists = True Then
                Call oPlot.PlotPriceLine(oTLU.nStart, _
                                         afHigh(oTLU.nStart) - fTB, _
                                         lStartRecU, _
                                         afHigh(lStartRecU) - fTB, _
                                         anLineColor(0), _
                                         anLineStyle(0), _
                                         anLineWidth(0))

                Call oPlot.PlotPriceLine(oTLU.nStart, _
                                         afHigh(oTLU.nStart), _
                                         lStartRecU, _
                                         afHigh(lStartRecU), _
                                         anLineColor(1), _
                                         anLineStyle(1), _
                                         anLineWidth(1))

                Call oPlot.PlotPriceLine(oTLU.nStart, _
                                         afHigh(oTLU.nStart) + fTB, _
                                         lStartRecU, _
                                         afHigh(lStartRecU) + fTB, _
                                         anLineColor(2), _
                                         anLineStyle(2), _
                                         anLineWidth(2))
            End If

            If bUpLineExists = True Then
                Call oPlot.PlotPriceLine(oTLL.nStart, _
                                         afLow(oTLL.nStart) - fTB, _
                                         lStartRecL, _
                                         afLow(lStartRecL) - fTB, _
                                         anLineColor(0), _
                                         anLineStyle(0), _
                                         anLineWidth(0))

                Call oPlot.PlotPriceLine(oTLL.nStart, _
                                         afLow(oTLL.nStart), _
                                         lStartRecL, _
                                         afLow(lStartRecL), _
                                         anLineColor(1), _
                                         anLineStyle(1), _
                                         anLineWidth(1))

                Call oPlot.PlotPriceLine(oTLL.nStart, _
                                         afLow(oTLL.nStart) + fTB, _
                                         lStartRecL, _
                                         afLow(lStartRecL) + fTB, _
                                         anLineColor(2), _
                                         anLineStyle(2), _
                                         anLineWidth(2))
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the index of the first element not equal to FLT_FLOOR. When every element equals it,
    ''' returns the last index. For an empty array the For leaves lRet at 0 and the clamp turns it
    ''' into -1.
    ''' </summary>
    Public Function GetStartIndex(ByRef afData() As Single) As Integer

        Dim lRet As Integer

        'Find first data point after correlation-runup
        For lRet = 0 To afData.Length - 1
            ' Exiting keeps lRet at the matching index; a completed loop leaves it one past the
            ' end, which the clamp below pulls back.
            If afData(lRet) <> FLT_FLOOR Then
                Exit For
            End If
        Next lRet

        If lRet > afData.Length - 1 Then
            lRet = afData.Length - 1
        End If

        GetStartIndex = lRet

    End Function

    ''' <summary>
    ''' Draws a box over the nCandleSize bars that end at lInd, from the highest high to the lowest
    ''' low among them. Example: lInd 10 and nCandleSize 3 cover bars 8 to 10. With nCandleSize 1
    ''' the loop is empty and the box covers only lInd. lInd - nCandleSize + 1 must not be negative.
    ''' </summary>
    Private Sub Draw_CN_Rectangle(ByVal lInd As Integer, _
                                    ByVal afHigh() As Single, _
                                    ByVal afLow() As Single, _
                                    ByVal nCandleSize As Integer, _
                                    ByVal oPlot As CSystemPlotBase, _
                                    ByVal nLineColor As Integer, _
                                    ByVal nLineStyle As enuLineStyle, _
                                    ByVal nLineWidth As Short)

        Dim lRec As Integer
        Dim fHigh As Single
        Dim fLow As Single

        ' Starts from the last bar and widens with the earlier ones.
        fHigh = afHigh(lInd)
        fLow = afLow(lInd)

        'find the rectangle min/max
        For lRec = (lInd - nCandleSize + 1) To (lInd - 1)
            If afHigh(lRec) > fHigh Then fHigh = afHigh(lRec)
            If afLow(lRec) < fLow Then fLow = afLow(lRec)
        Next lRec

        oPlot.PlotPriceEngulfRect(lInd - nCandleSize + 1, _
                             lInd, _
                             fHigh, _
                             fLow, _
                             nLineColor, _
                             nLineStyle, _
                             nLineWidth)
    End Sub

    ''' <summary>
    ''' Tests bar lInd for a body of at least a fifth of the average whose open and close both sit
    ''' in the top third of the bar's range. It then looks back lNHam bars: strictly rising highs
    ''' and lows give TurnDown, strictly falling ones give TurnUp. GenerateCandleSignals passes 2
    ''' for lNHam. Signals go through AddSignal, and the rectangle covers two bars.
    ''' </summary>
    Private Sub GenerateSignalsHAM(ByVal lStartRec As Integer, _
                                   ByVal lInd As Integer, _
                                   ByVal lNHam As Integer, _
                                   ByVal fBodySize As Single, _
                                   ByVal fAvgBody As Single, _
                                   ByVal fDif As Single, _
                                   ByRef afLow() As Single, _
                                   ByRef afHigh() As Single, _
                                   ByVal afOpen() As Single, _
                                   ByVal afClose() As Single, _
                                   ByRef oSignals As CSignalsBase, _
                                   ByVal oPlot As CSystemPlotBase, _
                                   ByVal bPlot As Boolean, _
                                   ByVal anLineColor() As Integer, _
                                   ByVal anLineStyle() As enuLineStyle, _
                                   ByVal anLineWidth() As Short)

        Dim lLoop As Integer
        Dim lCandleSize As Integer

        lCandleSize = 2

        'Hammer / hanging man
        If lInd >= lNHam Then
            ' lInd >= lNHam keeps lInd - lLoop - 1 non-negative, and lInd > lStartRec + 7 waits
            ' until GenerateCandleSignals has a seven-bar average body.
            If lInd > lStartRec + 7 Then
                ' For example, an average body of 5 requires a body of at least 1.
                If fBodySize >= fAvgBody / 5 Then
                    ' Both open and close must be above the high minus a third of the range: with
                    ' high 30 and low 24 the range is 6, so both must exceed 28.
                    If (afOpen(lInd) > afHigh(lInd) - fDif / 3) And _
                        (afClose(lInd) > afHigh(lInd) - fDif / 3) Then
                        'must find consecutive nHam days of uptrend
                        For lLoop = 0 To lNHam - 1
                            ' Any bar whose high or low does not rise above the bar before breaks
                            ' the run. Setting lLoop to lNHam + 1 ends the For early, and the Next
                            ' increment leaves lLoop above lNHam.
                            If (afHigh(lInd - lLoop) <= afHigh(lInd - lLoop - 1)) Or _
                                 (afLow(lInd - lLoop) <= afLow(lInd - lLoop - 1)) Then

                                lLoop = lNHam + 1
                            End If
                        Next
                        ' A completed loop leaves lLoop equal to lNHam, while an early exit leaves
                        ' it larger, so this test tells them apart. With lNHam 2 a full run ends
                        ' at 2, and a break at lLoop 0 ends at 4.
                        If lLoop = lNHam Then
                            'we have identified this a a potential sell sign
                            Call oSignals.AddSignal(enuSignals.TurnDown, lInd)

                            If bPlot = True Then
                                Call Draw_CN_Rectangle(lInd, _
                                                                                 afHigh, _
                                                                                 afLow, _
                                                                                 lCandleSize, _
                                                                                 oPlot, _
                                                                                 anLineColor(0), _
                                                                                 anLineStyle(0), _
                                                                                 anLineWidth(0))
                            End If
                        End If

                        'must find consecutive nHam days of downtrend
                        For lLoop = 0 To lNHam - 1
                            ' Mirror test for strictly falling highs and lows. It runs even after
                            ' a TurnDown, though both runs cannot hold on the same bars.
                            If (afHigh(lInd - lLoop) >= afHigh(lInd - lLoop - 1)) Or _
                              (afLow(lInd - lLoop) >= afLow(lInd - lLoop - 1)) Then

                                lLoop = lNHam + 1
                            End If
                        Next
                        If lLoop = lNHam Then
                            'we have identified this a a potential buy sign
                            Call oSignals.AddSignal(enuSignals.TurnUp, lInd)
                            If bPlot = True Then
                                Call Draw_CN_Rectangle(lInd, _
                                                                            afHigh, _
                                                                            afLow, _
                                                                            lCandleSize, _
                                                                            oPlot, _
                                                                            anLineColor(0), _
                                                                            anLineStyle(0), _
                                                                            anLineWidth(0))
                            End If
                        End If
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Two-bar test on lInd and lInd - 1. The current body is larger than the average body, has the
    ''' opposite color to the previous one and reaches at least from the previous close to the
    ''' previous open. White over black gives TurnUp; black over white gives TurnDown. Only lInd
    ''' &gt; 0 is checked, and fAvgBody from GenerateCandleSignals stays 0 for the first seven bars
    ''' of a range.
    ''' </summary>
    Private Sub GenerateSignalsEL(ByVal lInd As Integer, _
                                  ByVal fBodySize As Single, _
                                  ByVal fAvgBody As Single, _
                                  ByRef afLow() As Single, _
                                  ByRef afHigh() As Single, _
                                  ByVal afOpen() As Single, _
                                  ByVal afClose() As Single, _
                                  ByRef oSignals As CSignalsBase, _
                                  ByVal oPlot As CSystemPlotBase, _
                                  ByVal bPlot As Boolean, _
                                  ByVal anLineColor() As Integer, _
                                  ByVal anLineStyle() As enuLineStyle, _
                                  ByVal anLineWidth() As Short)

        Dim lCandleSize As Integer

        lCandleSize = 2

        'engulfing line uptrend
        If lInd > 0 Then
            ' Example: the previous bar opens 105 and closes 100, and the current one opens 99 and
            ' closes 106; 106 >= 105 and 99 <= 100, so the current body covers the previous one.
            If (afClose(lInd) > afOpen(lInd)) And _
                (fBodySize > fAvgBody) And _
                (afClose(lInd - 1) < afOpen(lInd - 1)) And _
                (afClose(lInd) >= afOpen(lInd - 1)) And _
                (afOpen(lInd) <= afClose(lInd - 1)) Then

                'i have found a buy sign
                ' now let's see how worthwhile it is
                Call oSignals.AddSignal(enuSignals.TurnUp, lInd)

                ' The rectangle spans both bars.
                If bPlot = True Then
                    Call Draw_CN_Rectangle(lInd, _
                                                                     afHigh, _
                                                                     afLow, _
                                                                     lCandleSize, _
                                                                     oPlot, _
                                                                     anLineColor(0), _
                                                                     anLineStyle(0), _
                                                                     anLineWidth(0))
                End If

                'engulfing line downtrend
            ElseIf (afClose(lInd) < afOpen(lInd)) And _
                    (fBodySize > fAvgBody) And _
                    (afClose(lInd - 1) > afOpen(lInd - 1)) And _
                    (afClose(lInd) <= afOpen(lInd - 1)) And _
                    (afOpen(lInd) >= afClose(lInd - 1)) Then

                'i have found a sell sign
                ' now let's see how worthwhile it is
                Call oSignals.AddSignal(enuSignals.TurnDown, lInd)
                If bPlot = True Then
                    Call Draw_CN_Rectangle(lInd, _
                                                                     afHigh, _
                                                                     afLow, _
                                                                     lCandleSize, _
                                                                     oPlot, _
                                                                     anLineColor(0), _
                                                                     anLineStyle(0), _
                                                                     anLineWidth(0))
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Three-bar test on lInd - 2, lInd - 1 and lInd. The first bar has a larger-than-average body.
    ''' The middle one has a body under half its average and lies wholly beyond the first body. The
    ''' current bar has the opposite color to the first and closes past the midpoint of the first
    ''' body. Below-then-up gives TurnUp; above-then-down gives TurnDown.
    ''' </summary>
    Private Sub GenerateSignalsMES(ByVal lStartRec As Integer, _
                                   ByVal lInd As Integer, _
                                   ByVal fP2BodySize As Single, _
                                   ByVal fP2AvgBody As Single, _
                                   ByVal fPBodySize As Single, _
                                   ByVal fPAvgBody As Single, _
                                   ByRef afLow() As Single, _
                                   ByRef afHigh() As Single, _
                                   ByVal afOpen() As Single, _
                                   ByVal afClose() As Single, _
                                   ByRef oSignals As CSignalsBase, _
                                   ByVal oPlot As CSystemPlotBase, _
                                   ByVal bPlot As Boolean, _
                                   ByVal anLineColor() As Integer, _
                                   ByVal anLineStyle() As enuLineStyle, _
                                   ByVal anLineWidth() As Short)

        Dim lCandleSize As Integer

        lCandleSize = 3

        'morning evening star uptrend
        ' identification criteria the same for both signals,
        ' except price trend direction
        '******PAR values*******
        If lInd > lStartRec + 9 Then
            ' fPAvgBody and fP2AvgBody both hold computed averages once lInd reaches lStartRec +
            ' 9, and this test starts one bar later. Example: a first bar opening 110 and closing
            ' 100 has midpoint 105; the middle bar must open and close below 100, and the current
            ' bar must close above 105.
            If (afClose(lInd) > afOpen(lInd)) And _
                (afClose(lInd - 2) < afOpen(lInd - 2)) And _
                (fP2BodySize > fP2AvgBody) And _
                (fPBodySize < fPAvgBody / 2) And _
                (afClose(lInd - 1) < afClose(lInd - 2)) And _
                (afClose(lInd - 1) < afOpen(lInd - 2)) And _
                (afOpen(lInd - 1) < afClose(lInd - 2)) And _
                (afOpen(lInd - 1) < afOpen(lInd - 2)) And _
                (afClose(lInd) > (afClose(lInd - 2) + afOpen(lInd - 2)) / 2) Then

                'i have found a buy sign
                Call oSignals.AddSignal(enuSignals.TurnUp, lInd)

                ' lCandleSize 3 makes the rectangle cover all three bars.
                If bPlot = True Then
                    Call Draw_CN_Rectangle(lInd, _
                                                                     afHigh, _
                                                                     afLow, _
                                                                     lCandleSize, _
                                                                     oPlot, _
                                                                     anLineColor(0), _
                                                                     anLineStyle(0), _
                                                                     anLineWidth(0))
                End If
                'morning evening star downtrend
                ' identification criteria the same for both signals,
                ' except price trend direction
            ElseIf (afClose(lInd) < afOpen(lInd)) And _
                   (afClose(lInd - 2) > afOpen(lInd - 2)) And _
                   (fP2BodySize > fP2AvgBody) And _
                   (fPBodySize < fPAvgBody / 2) And _
                   (afClose(lInd - 1) > afClose(lInd - 2)) And _
                   (afClose(lInd - 1) > afOpen(lInd - 2)) And _
                   (afOpen(lInd - 1) > afClose(lInd - 2)) And _
                   (afOpen(lInd - 1) > afOpen(lInd - 2)) And _
                   (afClose(lInd) < (afClose(lInd - 2) + afOpen(lInd - 2)) / 2) Then

                Call oSignals.AddSignal(enuSignals.TurnDown, lInd)

                If bPlot = True Then
                    Call Draw_CN_Rectangle(lInd, _
                                                                     afHigh, _
                                                                     afLow, _
                                                                     lCandleSize, _
                                                                     oPlot, _
                                                                     anLineColor(0), _
                                                                     anLineStyle(0), _
                                                                     anLineWidth(0))
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same three-bar test as GenerateSignalsMES, with two differences. The middle body must be
    ''' under a twentieth of its average. The current bar must open and close beyond both ends of
    ''' the middle body, instead of passing the midpoint of the first body.
    ''' </summary>
    Private Sub GenerateSignalsDS(ByVal lStartRec As Integer, _
                                  ByVal lInd As Integer, _
                                  ByVal fP2BodySize As Single, _
                                  ByVal fP2AvgBody As Single, _
                                  ByVal fPBodySize As Single, _
                                  ByVal fPAvgBody As Single, _
                                  ByVal afLow() As Single, _
                                  ByVal afHigh() As Single, _
                                  ByVal afOpen() As Single, _
                                  ByVal afClose() As Single, _
                                  ByRef oSignals As CSignalsBase, _
                                  ByVal oPlot As CSystemPlotBase, _
                                  ByVal bPlot As Boolean, _
                                  ByVal anLineColor() As Integer, _
                                  ByVal anLineStyle() As enuLineStyle, _
                                  ByVal anLineWidth() As Short)

        Dim lCandleSize As Integer

        lCandleSize = 3
        'doji star uptrend
        ' identification criteria the same for both signals,
        ' except price trend direction
        If lInd > lStartRec + 9 Then
            ' Example: with fPAvgBody 4 the middle body must be below 0.2.
            If (fP2BodySize > fP2AvgBody) And _
                (afClose(lInd) > afOpen(lInd)) And _
                (afClose(lInd - 2) < afOpen(lInd - 2)) And _
                (fPBodySize < fPAvgBody / 20) And _
                (afClose(lInd - 1) < afClose(lInd - 2)) And _
                (afClose(lInd - 1) < afOpen(lInd - 2)) And _
                (afOpen(lInd - 1) < afClose(lInd - 2)) And _
                (afOpen(lInd - 1) < afOpen(lInd - 2)) And _
                (afClose(lInd) > afClose(lInd - 1)) And _
                (afClose(lInd) > afOpen(lInd - 1)) And _
                (afOpen(lInd) > afClose(lInd - 1)) Then

                ' Extra test comparing the two opens. When the outer up test passed but this one
                ' fails, no signal is made and the down branch is not tried, because the ElseIf
                ' belongs to the outer test.
                If afOpen(lInd) > afOpen(lInd - 1) Then

                    'i have found a buy sign
                    ' now let's see how worthwhile it is
                    Call oSignals.AddSignal(enuSignals.TurnUp, lInd)

                    If bPlot = True Then
                        Call Draw_CN_Rectangle(lInd, _
                                                                        afHigh, _
                                                                        afLow, _
                                                                        lCandleSize, _
                                                                        oPlot, _
                                                                        anLineColor(0), _
                                                                        anLineStyle(0), _
                                                                        anLineWidth(0))
                    End If
                End If

                'doji star downtrend
                ' identification criteria the same for both signals,
                ' except price trend direction
            ElseIf (fP2BodySize > fP2AvgBody) And _
                   (afClose(lInd) < afOpen(lInd)) And _
                   (afClose(lInd - 2) > afOpen(lInd - 2)) And _
                   (fPBodySize < fPAvgBody / 20) And _
                   (afClose(lInd - 1) > afClose(lInd - 2)) And _
                   (afClose(lInd - 1) > afOpen(lInd - 2)) And _
                   (afOpen(lInd - 1) > afClose(lInd - 2)) And _
                   (afOpen(lInd - 1) > afOpen(lInd - 2)) And _
                   (afClose(lInd) < afClose(lInd - 1)) And _
                   (afClose(lInd) < afOpen(lInd - 1)) And _
                   (afOpen(lInd) < afClose(lInd - 1)) Then

                ' Mirror of the open comparison for the down case.
                If afOpen(lInd) < afOpen(lInd - 1) Then

                    Call oSignals.AddSignal(enuSignals.TurnDown, lInd)

                    If bPlot = True Then
                        Call Draw_CN_Rectangle(lInd, _
                                                                        afHigh, _
                                                                        afLow, _
                                                                        lCandleSize, _
                                                                        oPlot, _
                                                                        anLineColor(0), _
                                                                        anLineStyle(0), _
                                                                        anLineWidth(0))
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' One-bar test: a white bar opening exactly at its low, or a black bar opening exactly at its
    ''' high. The body must be at least a fifth of the average, and the gap from the close to the
    ''' far extreme must exceed a fifth of the average. The open is compared with exact Single
    ''' equality.
    ''' </summary>
    Private Sub GenerateSignalsBH(ByVal lStartRec As Integer, _
                                  ByVal lInd As Integer, _
                                  ByVal fBodySize As Single, _
                                  ByVal fAvgBody As Single, _
                                  ByVal afLow() As Single, _
                                  ByVal afHigh() As Single, _
                                  ByVal afOpen() As Single, _
                                  ByVal afClose() As Single, _
                                  ByRef oSignals As CSignalsBase, _
                                  ByVal oPlot As CSystemPlotBase, _
                                  ByVal bPlot As Boolean, _
                                  ByVal anLineColor() As Integer, _
                                  ByVal anLineStyle() As enuLineStyle, _
                                  ByVal anLineWidth() As Short)

        Dim lCandleSize As Integer

        lCandleSize = 1
        'bullish belthold uptrend
        If lInd > lStartRec + 7 Then
            ' lInd > lStartRec + 7 waits for the average; a bar with close equal to open takes
            ' neither branch.
            If afClose(lInd) > afOpen(lInd) Then

                If fBodySize >= fAvgBody / 5 Then
                    ' Example: an average body of 5 gives thresholds of 1; a bar with open = low =
                    ' 20, close 23 and high 25 has body 3 and sits 2 below its high, so it gives
                    ' TurnUp.
                    If (afOpen(lInd) = afLow(lInd)) And _
                        (afHigh(lInd) - afClose(lInd) > fAvgBody / 5) Then

                        'i have found a postential buy sign
                        'now let's see how worthwhile it is
                        Call oSignals.AddSignal(enuSignals.TurnUp, lInd)

                        ' lCandleSize 1 makes the rectangle cover only lInd.
                        If bPlot = True Then
                            Call Draw_CN_Rectangle(lInd, _
                                                                             afHigh, _
                                                                             afLow, _
                                                                             lCandleSize, _
                                                                             oPlot, _
                                                                             anLineColor(0), _
                                                                             anLineStyle(0), _
                                                                             anLineWidth(0))
                        End If
                        ' identification criteria the same for both signals,
                        ' except price trend direction
                    End If
                End If
                'bearish belthold downtrend
            ElseIf afClose(lInd) < afOpen(lInd) Then

                If fBodySize >= fAvgBody / 5 Then

                    'i have found a postential sell sign
                    If (afOpen(lInd) = afHigh(lInd)) And _
                        (afClose(lInd) - afLow(lInd) > fAvgBody / 5) Then

                        Call oSignals.AddSignal(enuSignals.TurnDown, lInd)
                        If bPlot = True Then
                            Call Draw_CN_Rectangle(lInd, _
                                                                                afHigh, _
                                                                                afLow, _
                                                                                lCandleSize, _
                                                                                oPlot, _
                                                                                anLineColor(0), _
                                                                                anLineStyle(0), _
                                                                                anLineWidth(0))
                        End If
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Two-bar test: both bodies are larger than their averages and of opposite colors, and the
    ''' current close lies within a twentieth of the previous body from the previous close. Black
    ''' then white gives TurnUp; white then black gives TurnDown.
    ''' </summary>
    Private Sub GenerateSignalsCA(ByVal lStartRec As Integer, _
                                  ByVal lInd As Integer, _
                                  ByVal fBodySize As Single, _
                                  ByVal fAvgBody As Single, _
                                  ByVal fPBodySize As Single, _
                                  ByVal fPAvgBody As Single, _
                                  ByVal afLow() As Single, _
                                  ByVal afHigh() As Single, _
                                  ByVal afOpen() As Single, _
                                  ByVal afClose() As Single, _
                                  ByRef oSignals As CSignalsBase, _
                                  ByVal oPlot As CSystemPlotBase, _
                                  ByVal bPlot As Boolean, _
                                  ByVal anLineColor() As Integer, _
                                  ByVal anLineStyle() As enuLineStyle, _
                                  ByVal anLineWidth() As Short)

        Dim lCandleSize As Integer

        lCandleSize = 2
        'cover attack line uptrend
        If lInd > lStartRec + 8 Then
            ' lInd > lStartRec + 8 ensures fPAvgBody is computed. Example: a previous body of 10
            ' and a previous close of 100 allow a current close from 99.5 to 100.5.
            If (afClose(lInd) > afOpen(lInd)) And _
                (fBodySize > fAvgBody) And _
                (afClose(lInd - 1) < afOpen(lInd - 1)) And _
                (fPBodySize > fPAvgBody) And _
                (afClose(lInd) >= afClose(lInd - 1) - fPBodySize / 20) And _
                (afClose(lInd) <= afClose(lInd - 1) + fPBodySize / 20) Then

                Call oSignals.AddSignal(enuSignals.TurnUp, lInd)

                If bPlot = True Then
                    Call Draw_CN_Rectangle(lInd, _
                                                                     afHigh, _
                                                                     afLow, _
                                                                     lCandleSize, _
                                                                     oPlot, _
                                                                     anLineColor(0), _
                                                                     anLineStyle(0), _
                                                                     anLineWidth(0))
                End If

                'cover attack line downtrend
            ElseIf (afClose(lInd) < afOpen(lInd)) And _
                    (fBodySize > fAvgBody) And _
                    (afClose(lInd - 1) > afOpen(lInd - 1)) And _
                    (fPBodySize > fPAvgBody) And _
                    (afClose(lInd) >= afClose(lInd - 1) - fPBodySize / 20) And _
                    (afClose(lInd) <= afClose(lInd - 1) + fPBodySize / 20) Then

                Call oSignals.AddSignal(enuSignals.TurnDown, lInd)

                If bPlot = True Then
                    Call Draw_CN_Rectangle(lInd, _
                                                                     afHigh, _
                                                                     afLow, _
                                                                     lCandleSize, _
                                                                     oPlot, _
                                                                     anLineColor(0), _
                                                                     anLineStyle(0), _
                                                                     anLineWidth(0))
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Two-bar test in which both bodies are above their averages and of opposite colors. The
    ''' current bar opens beyond the previous close and closes back inside the previous body,
    ''' between its close and its open.
    ''' </summary>
    Private Sub GenerateSignalsPL(ByVal lStartRec As Integer, _
                                  ByVal lInd As Integer, _
                                  ByVal fBodySize As Single, _
                                  ByVal fAvgBody As Single, _
                                  ByVal fPBodySize As Single, _
                                  ByVal fPAvgBody As Single, _
                                  ByVal afLow() As Single, _
                                  ByVal afHigh() As Single, _
                                  ByVal afOpen() As Single, _
                                  ByVal afClose() As Single, _
                                  ByRef oSignals As CSignalsBase, _
                                  ByVal oPlot As CSystemPlotBase, _
                                  ByVal bPlot As Boolean, _
                                  ByVal anLineColor() As Integer, _
                                  ByVal anLineStyle() As enuLineStyle, _
                                  ByVal anLineWidth() As Short)

        Dim lCandleSize As Integer

        lCandleSize = 2

        'in neck piercing line uptrend
        If lInd > lStartRec + 8 Then
            ' Up case example: the previous bar opens 110 and closes 100, so the current one must
            ' open below 100 and close between 100 and 110.
            If (afClose(lInd) > afOpen(lInd)) And _
                (fBodySize > fAvgBody) And _
                (afClose(lInd - 1) < afOpen(lInd - 1)) And _
                (fPBodySize > fPAvgBody) And _
                (afClose(lInd) < afOpen(lInd - 1)) And _
                (afClose(lInd) > afClose(lInd - 1)) And _
                (afOpen(lInd) < afClose(lInd - 1)) Then

                Call oSignals.AddSignal(enuSignals.TurnUp, lInd)

                If bPlot = True Then
                    Call Draw_CN_Rectangle(lInd, _
                                                                     afHigh, _
                                                                     afLow, _
                                                                     lCandleSize, _
                                                                     oPlot, _
                                                                     anLineColor(0), _
                                                                     anLineStyle(0), _
                                                                     anLineWidth(0))
                End If

                'in neck piercing line downtrend
            ElseIf (afClose(lInd) < afOpen(lInd)) And _
                    (fBodySize > fAvgBody) And _
                    (afClose(lInd - 1) > afOpen(lInd - 1)) And _
                    (fPBodySize > fPAvgBody) And _
                    (afOpen(lInd) > afClose(lInd - 1)) And _
                    (afClose(lInd) > afOpen(lInd - 1)) And _
                    (afClose(lInd) < afClose(lInd - 1)) Then

                Call oSignals.AddSignal(enuSignals.TurnDown, lInd)

                If bPlot = True Then
                    Call Draw_CN_Rectangle(lInd, _
                                                                     afHigh, _
                                                                     afLow, _
                                                                     lCandleSize, _
                                                                     oPlot, _
                                                                     anLineColor(0), _
                                                                     anLineStyle(0), _
                                                                     anLineWidth(0))
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' One-bar test in which open and close both lie in the bottom third of the range. Body size
    ''' alone picks the direction: at least a fifth of the average gives TurnUp, anything smaller
    ''' gives TurnDown.
    ''' </summary>
    Private Sub GenerateSignalsIHM(ByVal lStartRec As Integer, _
                                   ByVal lInd As Integer, _
                                   ByVal fBodySize As Single, _
                                   ByVal fAvgBody As Single, _
                                   ByVal fDif As Single, _
                                   ByVal afLow() As Single, _
                                   ByVal afHigh() As Single, _
                                   ByVal afOpen() As Single, _
                                   ByVal afClose() As Single, _
                                   ByRef oSignals As CSignalsBase, _
                                   ByVal oPlot As CSystemPlotBase, _
                                   ByVal bPlot As Boolean, _
                                   ByVal anLineColor() As Integer, _
                                   ByVal anLineStyle() As enuLineStyle, _
                                   ByVal anLineWidth() As Short)

        Dim lCandleSize As Integer

        lCandleSize = 2
        'in neck hanging man
        If lInd > lStartRec + 7 Then
            ' Example: low 50 and high 56 give a range of 6, so open and close must both be under
            ' 52; with an average body of 5 the split is at 1.
            If (fBodySize >= fAvgBody / 5) And _
                (afOpen(lInd) < afLow(lInd) + fDif / 3) And _
                (afClose(lInd) < afLow(lInd) + fDif / 3) Then

                Call oSignals.AddSignal(enuSignals.TurnUp, lInd)

                If bPlot = True Then
                    Call Draw_CN_Rectangle(lInd, _
                                                                     afHigh, _
                                                                     afLow, _
                                                                     lCandleSize, _
                                                                     oPlot, _
                                                                     anLineColor(0), _
                                                                     anLineStyle(0), _
                                                                     anLineWidth(0))
                End If

            ElseIf (fBodySize < fAvgBody / 5) And _
                    (afOpen(lInd) < afLow(lInd) + fDif / 3) And _
                    (afClose(lInd) < afLow(lInd) + fDif / 3) Then

                Call oSignals.AddSignal(enuSignals.TurnDown, lInd)

                If bPlot = True Then
                    Call Draw_CN_Rectangle(lInd, _
                                                                     afHigh, _
                                                                     afLow, _
                                                                     lCandleSize, _
                                                                     oPlot, _
                                                                     anLineColor(0), _
                                                                     anLineStyle(0), _
                                                                     anLineWidth(0))
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Two-bar test. The previous bar has a larger-than-average body, and the current one has a
    ''' body between a fifth of the average and the average, of opposite color, lying within the
    ''' previous body. Only lInd &gt; 0 is checked, and fPAvgBody is 0 until GenerateCandleSignals
    ''' reaches lStartRec + 8.
    ''' </summary>
    Private Sub GenerateSignalsHMR(ByVal lInd As Integer, _
                                   ByVal fBodySize As Single, _
                                   ByVal fAvgBody As Single, _
                                   ByVal fPBodySize As Single, _
                                   ByVal fPAvgBody As Single, _
                                   ByVal afLow() As Single, _
                                   ByVal afHigh() As Single, _
                                   ByVal afOpen() As Single, _
                                   ByVal afClose() As Single, _
                                   ByRef oSignals As CSignalsBase, _
                                   ByVal oPlot As CSystemPlotBase, _
                                   ByVal bPlot As Boolean, _
                                   ByVal anLineColor() As Integer, _
                                   ByVal anLineStyle() As enuLineStyle, _
                                   ByVal anLineWidth() As Short)

        Dim lCandleSize As Integer

        lCandleSize = 2
        'harami cross uptrend
        If lInd > 0 Then
            ' Up case example: the previous bar opens 110 and closes 100; a current bar opening
            ' 102 and closing 106 lies inside 100 to 110.
            If (afClose(lInd) > afOpen(lInd)) And _
                (fBodySize < fAvgBody) And _
                (fBodySize >= fAvgBody / 5) And _
                (afClose(lInd - 1) < afOpen(lInd - 1)) And _
                (fPBodySize > fPAvgBody) And _
                (afClose(lInd) <= afOpen(lInd - 1)) And _
                (afOpen(lInd) >= afClose(lInd - 1)) Then

                Call oSignals.AddSignal(enuSignals.TurnUp, lInd)

                If bPlot = True Then
                    Call Draw_CN_Rectangle(lInd, _
                                                                     afHigh, _
                                                                     afLow, _
                                                                     lCandleSize, _
                                                                     oPlot, _
                                                                     anLineColor(0), _
                                                                     anLineStyle(0), _
                                                                     anLineWidth(0))
                End If

                'harami cross downtrend
            ElseIf (afClose(lInd) < afOpen(lInd)) And _
                (fBodySize < fAvgBody) And _
                (fBodySize >= fAvgBody / 5) And _
                (afClose(lInd - 1) > afOpen(lInd - 1)) And _
                (fPBodySize > fPAvgBody) And _
                (afClose(lInd) >= afOpen(lInd - 1)) And _
                (afOpen(lInd) <= afClose(lInd - 1)) Then

                Call oSignals.AddSignal(enuSignals.TurnDown, lInd)

                If bPlot = True Then
                    Call Draw_CN_Rectangle(lInd, _
                                                                     afHigh, _
                                                                     afLow, _
                                                                     lCandleSize, _
                                                                     oPlot, _
                                                                     anLineColor(0), _
                                                                     anLineStyle(0), _
                                                                     anLineWidth(0))
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Fills signed bodies (close minus open, positive for white) for bars n - 4 to n, numbered One
    ''' at n up to Five at n - 4. It also fills upper and lower shadows for bars n - 2 to n. n must
    ''' be at least 4. A lower shadow runs from the lower of open and close down to the low; an
    ''' upper shadow runs from the high down to the higher of them.
    ''' </summary>
    Friend Sub CandleMeasurements( _
                                  ByVal afOpen() As Single, _
                                  ByVal afClose() As Single, _
                                  ByVal afHigh() As Single, _
                                  ByVal afLow() As Single, _
                                  ByRef fBodyOne As Single, _
                                  ByRef fBodyTwo As Single, _
                                  ByRef fBodyThree As Single, _
                                  ByRef fBodyFour As Single, _
                                  ByRef fBodyFive As Single, _
                                  ByRef fUpShadowOne As Single, _
                                  ByRef fUpShadowTwo As Single, _
                                  ByRef fUpShadowThree As Single, _
                                  ByRef fLoShadowOne As Single, _
                                  ByRef fLoShadowTwo As Single, _
                                  ByRef fLoShadowThree As Single, _
                                  ByVal n As Integer)

        fBodyFive = afClose(n - 4) - afOpen(n - 4)

        fBodyFour = afClose(n - 3) - afOpen(n - 3)

        fBodyThree = afClose(n - 2) - afOpen(n - 2)

        fBodyTwo = afClose(n - 1) - afOpen(n - 1)

        fBodyOne = afClose(n) - afOpen(n)

        ' Example: open 10, close 12, high 13 and low 9 give body 2, lower shadow 1 and upper
        ' shadow 1; when open equals close both branches yield the same value.
        If afClose(n - 2) > afOpen(n - 2) Then
            fLoShadowThree = afOpen(n - 2) - afLow(n - 2)
        Else
            fLoShadowThree = afClose(n - 2) - afLow(n - 2)
        End If

        If afClose(n - 2) < afOpen(n - 2) Then
            fUpShadowThree = afHigh(n - 2) - afOpen(n - 2)
        Else
            fUpShadowThree = afHigh(n - 2) - afClose(n - 2)
        End If

        If afClose(n - 1) > afOpen(n - 1) Then
            fLoShadowTwo = afOpen(n - 1) - afLow(n - 1)
        Else
            fLoShadowTwo = afClose(n - 1) - afLow(n - 1)
        End If

        If afClose(n - 1) < afOpen(n - 1) Then
            fUpShadowTwo = afHigh(n - 1) - afOpen(n - 1)
        Else
            fUpShadowTwo = afHigh(n - 1) - afClose(n - 1)
        End If

        If afClose(n) > afOpen(n) Then
            fLoShadowOne = afOpen(n) - afLow(n)
        Else
            fLoShadowOne = afClose(n) - afLow(n)
        End If

        If afClose(n) < afOpen(n) Then
            fUpShadowOne = afHigh(n) - afOpen(n)
        Else
            fUpShadowOne = afHigh(n) - afClose(n)
        End If

    End Sub

    ''' <summary>
    ''' Scans nStartRec to nEndRec once. It keeps a running average of the seven bodies before each
    ''' bar, plus the current body and range and the body sizes and averages lagged by one and two
    ''' bars. For every bar it calls the pattern test chosen by lPattern (1 to 9); other values scan
    ''' without signalling. Each test adds its own signals and rectangles.
    ''' </summary>
    Friend Sub GenerateCandleSignals(ByVal nStartRec As Integer, _
                                                               ByVal nEndRec As Integer, _
                                                               ByVal lPattern As Integer, _
                                                               ByVal afHigh() As Single, _
                                                               ByVal afLow() As Single, _
                                                               ByVal afClose() As Single, _
                                                               ByVal afOpen() As Single, _
                                                               ByRef oSignals As CSignalsBase, _
                                                               ByVal oPlot As CSystemPlotBase, _
                                                               ByVal bPlot As Boolean, _
                                                               ByVal anLineColor() As Integer, _
                                                               ByVal anLineStyle() As enuLineStyle, _
                                                               ByVal anLineWidth() As Short)
        Dim lRec As Integer
        ' Averages lagged by two and by one bar, passed alongside the matching lagged body sizes.
        Dim fP2AvgBody As Single
        Dim fPAvgBody As Single
        Dim fAvgBody As Single
        Dim fP2BodySize As Single
        Dim fPBodySize As Single
        Dim fBodySize As Single
        ' High minus low of the current bar.
        Dim fDif As Single
        Dim i As Integer
        Dim fSum As Single
        Dim nCandleSize As Integer

        'hammer hanging man and harami exec
        nCandleSize = 2 'standardize number of days to check for all patterns except morning star evening star
        ' Everything starts at 0, and the average stays 0 until lRec reaches nStartRec + 7, with
        ' the lagged copies following behind.
        fP2AvgBody = 0
        fPAvgBody = 0
        fAvgBody = 0
        fP2BodySize = 0
        fPBodySize = 0
        fBodySize = 0
        fDif = 0

        ' A negative start would index before the arrays.
        If nStartRec < 0 Then Exit Sub

        For lRec = nStartRec To nEndRec
            'to find average body

            If lRec = nStartRec + 7 Then
                ' First full window: the average of bars lRec - 7 to lRec - 1, which excludes the
                ' current bar. Example: bodies summing to 14 give 2. This happens only when
                ' nEndRec reaches nStartRec + 7.
                fAvgBody = 0
                For i = 7 To 1 Step -1
                    fSum = System.Math.Abs(afClose(lRec - i) - afOpen(lRec - i))
                    fAvgBody = fAvgBody + fSum
                Next i
                fAvgBody = fAvgBody / 7
            End If

            If lRec > nStartRec + 7 Then
                ' The averages shift before the update, so fPAvgBody is the average that was
                ' current at lRec - 1.
                fP2AvgBody = fPAvgBody
                fPAvgBody = fAvgBody
                ' Slides the window by one, adding the body of lRec - 1 and dropping the body of
                ' lRec - 8. Example: average 2 with an entering body of 5 and a leaving body of 1
                ' gives 2 + 4 / 7, about 2.571.
                fAvgBody = fAvgBody + (System.Math.Abs(afClose(lRec - 1) - afOpen(lRec - 1)) - System.Math.Abs(afClose(lRec - 8) - afOpen(lRec - 8))) / 7
            End If

            ' Body sizes shift the same way; on the first bar the lagged sizes are 0.
            fP2BodySize = fPBodySize
            fPBodySize = fBodySize
            fBodySize = System.Math.Abs(afClose(lRec) - afOpen(lRec))
            fDif = afHigh(lRec) - afLow(lRec)

            ' Dispatches by lPattern, and each test applies its own start guard.
            Select Case lPattern
                'Hammer
                Case 1
                    ' Only this test receives nCandleSize, as its look-back length.
                    GenerateSignalsHAM(nStartRec, _
                                            lRec, _
                                            nCandleSize, _
                                            fBodySize, _
                                            fAvgBody, _
                                            fDif, _
                                            afLow, _
                                            afHigh, _
                                            afOpen, _
                                            afClose, _
                                            oSignals, _
                                            oPlot, _
                                            bPlot, _
                                            anLineColor, _
                                            anLineStyle, _
                                            anLineWidth)
                    'Engulf
                Case 2
                    GenerateSignalsEL(lRec, _
                                             fBodySize, _
                                             fAvgBody, _
                                             afLow, _
                                             afHigh, _
                                             afOpen, _
                                             afClose, _
                                             oSignals, _
                                             oPlot, _
                                             bPlot, _
                                             anLineColor, _
                                             anLineStyle, _
                                             anLineWidth)
                    'Morning evening star
                Case 3
                    ' The three-bar tests receive the lagged body sizes and averages instead of
                    ' the current ones.
                    GenerateSignalsMES(nStartRec, _
                                               lRec, _
                                               fP2BodySize, _
                                               fP2AvgBody, _
                                               fPBodySize, _
                                               fPAvgBody, _
                                               afLow, _
                                               afHigh, _
                                               afOpen, _
                                               afClose, _
                                               oSignals, _
                                               oPlot, _
                                               bPlot, _
                                               anLineColor, _
                                               anLineStyle, _
                                               anLineWidth)
                    'Doji star
                Case 4
                    GenerateSignalsDS(nStartRec, _
                                              lRec, _
                                              fP2BodySize, _
                                              fP2AvgBody, _
                                              fPBodySize, _
                                              fPAvgBody, _
                                              afLow, _
                                              afHigh, _
                                              afOpen, _
                                              afClose, _
                                              oSignals, _
                                              oPlot, _
                                              bPlot, _
                                              anLineColor, _
                                              anLineStyle, _
                                              anLineWidth)
                    'Bullish belthold
                Case 5
                    GenerateSignalsBH(nStartRec, _
                                               lRec, _
                                               fBodySize, _
                                               fAvgBody, _
                                               afLow, _
                                               afHigh, _
                                               afOpen, _
                                               afClose, _
                                               oSignals, _
                                               oPlot, _
                                               bPlot, _
                                               anLineColor, _
                                               anLineStyle, _
                                               anLineWidth)
                    'Cover Attack
                Case 6
                    GenerateSignalsCA(nStartRec, _
                                              lRec, _
                                              fBodySize, _
                                              fAvgBody, _
                                              fPBodySize, _
                                              fPAvgBody, _
                                              afLow, _
                                              afHigh, _
                                              afOpen, _
                                              afClose, _
                                              oSignals, _
                                              oPlot, _
                                              bPlot, _
                                              anLineColor, _
                                              anLineStyle, _
                                              anLineWidth)
                Case 7
                    'Piercing Line
                    GenerateSignalsPL(nStartRec, _
                                               lRec, _
                                               fBodySize, _
                                               fAvgBody, _
                                               fPBodySize, _
                                               fPAvgBody, _
                                               afLow, _
                                               afHigh, _
                                               afOpen, _
                                               afClose, _
                                               oSignals, _
                                               oPlot, _
                                               bPlot, _
                                               anLineColor, _
                                               anLineStyle, _
                                               anLineWidth)
                Case 8
                    'In Neck Hanging Man
                    GenerateSignalsIHM(nStartRec, _
                                                lRec, _
                                                fBodySize, _
                                                fAvgBody, _
                                                fDif, _
                                                afLow, _
                                                afHigh, _
                                                afOpen, _
                                                afClose, _
                                                oSignals, _
                                                oPlot, _
                                                bPlot, _
                                                anLineColor, _
                                                anLineStyle, _
                                                anLineWidth)
                Case 9
                    'Harami Cross Exec

                    GenerateSignalsHMR(lRec, _
                                                fBodySize, _
                                                fAvgBody, _
                                                fPBodySize, _
                                                fPAvgBody, _
                                                afLow, _
                                                afHigh, _
                                                afOpen, _
                                                afClose, _
                                                oSignals, _
                                                oPlot, _
                                                bPlot, _
                                                anLineColor, _
                                                anLineStyle, _
                                                anLineWidth)
            End Select
        Next lRec
        Return
    End Sub

End Module
