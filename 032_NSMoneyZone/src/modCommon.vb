''' <summary>
''' Computes money-zone period boundaries, volume-profile histograms, a long/short signal system and
''' several per-bar indicator series from a bar data provider and an indicator library. The five
''' indicator routines, RunMZIndicator and the four after it, walk bars forward and ask
''' BoundaryCrossed whether bar i opens a new period. At each boundary they get a record range from
''' indDetermineMoneyZoneRecordRange2, scale price levels with indMoneyZoneScale and read a level
''' from indMoneyZoneData or indMoneyZoneVolumeData, then hold that value until the next boundary.
''' Plot segments are collected through AddPlotLine into parallel arrays, which
''' PlotPriceMultiPolyLine draws at the end. The two confluence routines also keep lists of
''' MonitoredLevel and ConfluenceLevel objects, updated at every boundary in a fixed order:
''' UpdateMonitoredLevels, UpdateExpiringConfluence, ParseLevelsforConfluence, then
''' UpdateUpperLowerLevels.
''' </summary>
Friend Module modCommon
    ''' <summary>
    ''' Starting value of the upper band in UpdateUpperLowerLevels. When no confirmed confluence
    ''' level lies above the close, the long series of the confluence routines reports this figure.
    ''' </summary>
    Private Const LargestSingle As Single = 10000000.0#
    ''' <summary>
    ''' First month of each calendar quarter, indexed by the quarter number 0 to 3 that
    ''' BoundaryCrossed derives from a month.
    ''' </summary>
    Private anQuarterStartMonth() As Integer = {1, 4, 7, 10}

    ''' <summary>
    ''' Decides whether bar nRec starts a new period of type nBoundary by comparing it with bar nRec
    ''' - 1, so nRec must be at least 1. Daily and Month read only those two dates. Week also needs
    ''' the dates to differ and either a Monday now or a Friday before. Quarter also reads the
    ''' reference bar Math.Abs(nStartRec), and a negative nStartRec means the caller is scanning
    ''' backwards. nStartRec is ignored for every other boundary type.
    ''' </summary>
    Public Function BoundaryCrossed(adDate() As Date, nRec As Integer, nPeriodicity As CallaRo.enuPeriodicity, nBoundary As _
        CallaRo.enuMoneyZoneBoundaries, nStartRec As Integer) As Boolean
        Dim nQuarter As Integer
        Dim bBackwards As Boolean
        If nBoundary = CallaRo.enuMoneyZoneBoundaries.Daily Then
            If nPeriodicity < CallaRo.enuPeriodicity.Daily Then
                ' Intraday bars: a lower hour than the previous bar marks a new session, e.g.
                ' 16:00 followed by 09:00 gives True. Bars within one session must therefore have
                ' non-decreasing hours.
                BoundaryCrossed = (adDate(nRec).Hour < adDate(nRec - 1).Hour)
            Else
                ' Daily or longer bars: a drop in day of month means a new month began, e.g. the
                ' 31st then the 1st gives True. Consecutive days in one month never trigger, so at
                ' these periodicities the Daily boundary acts monthly.
                BoundaryCrossed = (adDate(nRec).Day < adDate(nRec - 1).Day)
            End If
        Else
            Select Case nBoundary
                Case CallaRo.enuMoneyZoneBoundaries.Week
                    ' Example: Friday then Monday is True. Friday then Tuesday, with Monday
                    ' missing, is still True through the Friday test. Thursday then Tuesday is
                    ' False. Intraday bars on the same date never trigger, so only the first bar
                    ' after the date change can.
                    BoundaryCrossed = (adDate(nRec).Date <> adDate(nRec - 1).Date) AndAlso (adDate(nRec).DayOfWeek = _
                        DayOfWeek.Monday OrElse adDate(nRec - 1).DayOfWeek = DayOfWeek.Friday)
                Case CallaRo.enuMoneyZoneBoundaries.Month
                    ' Same day-of-month drop test as the Daily branch for longer bars, e.g. the
                    ' 28th then the 2nd gives True.
                    BoundaryCrossed = (adDate(nRec).Day < adDate(nRec - 1).Day)
                Case CallaRo.enuMoneyZoneBoundaries.Quarter
                    ' A negative reference means a backward scan; the quarter is still taken from
                    ' the absolute record number.
                    If nStartRec < 0 Then
                        bBackwards = True
                    End If
                    ' Dividing by 3.1 and flooring maps months to quarters: 3/3.1 floors to 0,
                    ' 4/3.1 and 6/3.1 to 1, 7/3.1 to 2, and 10/3.1 and 12/3.1 to 3. The Double
                    ' result is narrowed to Integer on assignment.
                    nQuarter = Math.Floor(adDate(Math.Abs(nStartRec)).Month / 3.1)
                    If bBackwards Then
                        ' Backwards: True when the previous bar lies in the month just before the
                        ' reference bar's quarter start. For quarter 0 that is December, otherwise
                        ' the start month minus one, e.g. a reference bar in August (quarter 2)
                        ' tests for June. Only adDate(nRec - 1) is read here.
                        If nQuarter = 0 Then
                            If adDate(nRec - 1).Month = 12 Then
                                BoundaryCrossed = True
                            End If
                        ElseIf adDate(nRec - 1).Month = anQuarterStartMonth(nQuarter) - 1 Then
                            BoundaryCrossed = True
                        End If
                    Else
                        ' Forwards: True when bar nRec falls in the first month of the quarter
                        ' after the reference bar's quarter, wrapping from quarter 3 to January.
                        ' Every bar of that month matches, not just the first, so callers pass a
                        ' reference that moves forward after each hit.
                        If nQuarter = anQuarterStartMonth.Length - 1 Then
                            If adDate(nRec).Month = anQuarterStartMonth(0) Then
                                BoundaryCrossed = True
                            End If
                        Else
                            If adDate(nRec).Month = anQuarterStartMonth(nQuarter + 1) Then
                                BoundaryCrossed = True
                            End If
                        End If
                    End If
            End Select
        End If
    End Function

    ''' <summary>
    ''' Draws horizontal volume-at-price histograms, one line per price level. Each line starts at a
    ''' boundary bar and extends right in proportion to that level's share of the period's volume.
    ''' Historical mode scans back from the last bar and draws up to nNumHistograms periods.
    ''' Developing mode draws only the period that contains the last bar. The period's bar count
    ''' sets the full scale of the histogram.
    ''' </summary>
    Public Sub PlotVolumeProfile(oDP As CallaRo.CNSDPBase, oPlot As CallaRo.CSystemPlotExBase, _
        oIndicators As CallaRo.CIndicatorLibBase, fTPOIncrement As Single, nUnit As CallaRo.enuMoneyZoneUnit, nLookback As _
        Integer, nNumHistograms As Integer, nLineColor As Integer, nLineStyle As CallaRo.enuLineStyle, nWidth As Short, bDeveloping As _
        Boolean, nBoundary As CallaRo.enuMoneyZoneBoundaries)
        Dim i As Integer
        Dim j As Integer
        Dim nStartRec As Integer
        Dim nEndRec As Integer
        Dim fLargestVolume As Single
        Dim afMoneyZone() As Single
        Dim afVolumeAtLevel() As Single
        Dim fTotalVolume As Single
        Dim nTotalVolumeRec As Integer
        Dim nRightboundary As Integer
        Dim nLookbackBars As Integer
        Dim nCount As Integer
        Dim nCurRec As Integer
        Dim nBars As Integer
        Dim nDeveloping As CallaRo.enuMoneyZoneHistorical
        ' Index of the last bar, not the bar count.
        Dim nNumRec As Integer = oDP.NumRec - 1

        ' With no histograms requested, nothing is drawn and no arrays are allocated.
        If nNumHistograms = 0 Then
            Exit Sub
        End If
        ' Buffers for the scaled price levels and their volumes, sized to one slot per bar before
        ' the library fills them.
        ReDim afMoneyZone(nNumRec)
        ReDim afVolumeAtLevel(nNumRec)

        Dim adDate() As Date = oDP.ArrDate
        'Get the number of bars included in current money zone.  This is needed to plot 
        'The width of the money zone on the chart.
        If bDeveloping Then
            ' With no lookback the current period alone is used, otherwise the developing mode;
            ' either value is passed to the range routine below.
            nDeveloping = IIf(nLookback = 0, CallaRo.enuMoneyZoneHistorical.Current, CallaRo.enuMoneyZoneHistorical.Developing)
            ' Walks back from the second-to-last bar to the most recent boundary. On exit nBars is
            ' the boundary bar and nLookbackBars the bar count from it to the last bar, e.g.
            ' nNumRec 100 with a boundary at 95 gives 95 and 5. With no boundary the loop ends at
            ' bar 1, with nLookbackBars equal to nNumRec - 1.
            For nCurRec = nNumRec - 1 To 1 Step -1
                nBars = nCurRec 'Set it in case we need it during plotting below.
                nLookbackBars = nNumRec - nCurRec
                ' Reference -1 makes the Quarter test run backwards, using bar 1's quarter.
                If BoundaryCrossed(adDate, nCurRec, oDP.Periodicity, nBoundary, -1) Then
                    Exit For
                End If
            Next
        Else
            nDeveloping = CallaRo.enuMoneyZoneHistorical.None
        End If
        For i = nNumRec To 1 Step -1
            ' The negative reference keeps the Quarter test in backward mode. It uses the last bar
            ' until nBars is set, then nBars - 1. In developing mode the last bar is always
            ' processed, so the live period gets a histogram even without a boundary there.
            If BoundaryCrossed(adDate, i, oDP.Periodicity, nBoundary, IIf(nBars = 0, -nNumRec, -(nBars - 1))) OrElse _
                (bDeveloping AndAlso i = nNumRec) Then
                ' Asks for the period that begins at i + 1; nStartRec and nEndRec are read back
                ' and validated on the next line.
                oIndicators.indDetermineMoneyZoneRecordRange2(oDP, nLookback, nDeveloping, i + 1, nBoundary, nStartRec, nEndRec)
                ' A reversed or negative range skips this boundary without drawing.
                If nStartRec <= nEndRec AndAlso nStartRec >= 0 AndAlso nEndRec >= 0 Then
                    If Not bDeveloping Then
                        ' Historical mode measures the period forward from i + 1 to the next
                        ' boundary. nLookbackBars ends as the bar count to that boundary, or to
                        ' the last bar if none is found, and the histogram's left edge is pinned
                        ' to boundary bar i.
                        For j = i + 1 To oDP.NumRec - 1
                            nLookbackBars = j - i
                            ' The forward Quarter test uses the first bar after the boundary as
                            ' its reference.
                            If BoundaryCrossed(adDate, j, oDP.Periodicity, nBoundary, i + 1) Then
                                Exit For
                            End If
                        Next
                        nBars = i
                    End If
                    ' Periods of 3 bars or fewer are not drawn. In developing mode only the pass
                    ' at the last bar draws. IIf evaluates both branches, which here are plain
                    ' comparisons.
                    If nLookbackBars > 3 AndAlso IIf(bDeveloping, i = nNumRec, True) Then
                        ' The scale call fills afMoneyZone with price levels. The volume call then
                        ' fills afVolumeAtLevel and the total used as the divisor below.
                        If oIndicators.indMoneyZoneScale(oDP, nStartRec, nEndRec, fTPOIncrement, nUnit, afMoneyZone) Then
                            If oIndicators.indMoneyZoneVolumeData(oDP, nStartRec, nEndRec, afMoneyZone, afVolumeAtLevel, fLargestVolume, nTotalVolumeRec, fTotalVolume) Then
                                ' A zero total would divide by zero in the width formula, so such
                                ' a period is skipped.
                                If fTotalVolume > 0 Then
                                    For j = 0 To afMoneyZone.Length - 1
                                        ' Right edge = nBars + (level volume / total / 2) x
                                        ' nLookbackBars, capped at the last bar. Example: 200 of
                                        ' 1000 over 20 bars gives 0.2 / 2 x 20 = 2, so the line
                                        ' spans nBars to nBars + 2. A level holding all the volume
                                        ' reaches half the period width.
                                        nRightboundary = Math.Min(nBars + CInt(afVolumeAtLevel(j) / fTotalVolume / 2 * nLookbackBars), oDP.NumRec - 1)
                                        ' One line per entry of afMoneyZone, from the boundary
                                        ' bar, at that level's price.
                                        oPlot.PlotPriceLine(nBars, afMoneyZone(j), nRightboundary, afMoneyZone(j), nLineColor, nLineStyle, nWidth)
                                    Next
                                    ' Developing mode stops after its single histogram. Historical
                                    ' mode stops once nNumHistograms have been drawn, counting
                                    ' only periods that passed every check.
                                    If bDeveloping Then
                                        Exit Sub
                                    Else
                                        nCount = nCount + 1
                                        If nCount >= nNumHistograms Then
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Appends one horizontal two-point segment, from nStartRec to nEndRec at height fValue, to a
    ''' set of parallel arrays later handed to PlotPriceMultiPolyLine. nLineIndex is both the next
    ''' free slot and the segment count, so each array set needs its own counter starting at 0. Once
    ''' more than nNumLevels segments arrive, the oldest coordinates roll off and the newest
    ''' nNumLevels remain.
    ''' </summary>
    Public Sub AddPlotLine(nStartRec As Integer, nEndRec As Integer, fValue As Single, ByRef afX(,) As Single, ByRef afY(,) As _
        Single, ByRef anBox() As Integer, ByRef anNumPoints() As Integer, ByRef anStyleIndex() As Short, ByRef anLineColor() As _
        Integer, ByRef anLineStyle() As CallaRo.enuLineStyle, ByRef anLineWidth() As Short, ByRef nLineIndex As Integer, _
        nLineColor As Integer, nLineStyle As CallaRo.enuLineStyle, nLineWidth As Short, nNumLevels As Integer)
        Dim i As Integer
        Dim nLimit As Integer
        If nLineIndex = 0 Then

            ' A zero counter reallocates every array and discards prior content. The first call
            ' therefore sizes the set, and resetting the counter starts a fresh set.
            ReDim afX(0 To nNumLevels - 1, 0 To 1)
            ReDim afY(0 To nNumLevels - 1, 0 To 1)
            ReDim anBox(0 To nNumLevels - 1)
            ReDim anNumPoints(0 To nNumLevels - 1)
            ReDim anStyleIndex(0 To nNumLevels - 1)
            ReDim anLineColor(0 To nNumLevels - 1)
            ReDim anLineStyle(0 To nNumLevels - 1)
            ReDim anLineWidth(0 To nNumLevels - 1)

        End If
        ' Once the counter reaches nNumLevels, coordinates shift down one slot, dropping slot
        ' 0, and the new line goes in the last slot.
        If nLineIndex >= nNumLevels Then
            ' Full set: the last slot receives the new segment. Only coordinates shift; colour,
            ' style and width stay with their slots.
            nLimit = nNumLevels - 1
            For i = 1 To nLimit
                afX(i - 1, 0) = afX(i, 0)
                afX(i - 1, 1) = afX(i, 1)
                afY(i - 1, 0) = afY(i, 0)
                afY(i - 1, 1) = afY(i, 1)
            Next
        Else
            ' While the set is not full, the counter itself is the target slot.
            nLimit = nLineIndex
        End If
        ' nLimit is negative only when nNumLevels is 0 or less. For example, nNumLevels 0
        ' allocates empty arrays, then nLimit becomes -1 and nothing is stored.
        If nLimit < 0 Then
            Exit Sub
        End If
        ' X holds record numbers as Single. Both Y ends share fValue, so the segment is
        ' horizontal.
        afX(nLimit, 0) = nStartRec
        afX(nLimit, 1) = nEndRec
        afY(nLimit, 0) = fValue
        afY(nLimit, 1) = fValue
        If Not anBox Is Nothing Then
            anBox(nLimit) = 0
        End If
        anNumPoints(nLimit) = 2
        If Not anStyleIndex Is Nothing Then
            ' Each slot's style index is its own slot number.
            anStyleIndex(nLimit) = CShort(nLimit)
        End If
        If Not anLineColor Is Nothing Then
            anLineColor(nLimit) = nLineColor
        End If
        If Not anLineStyle Is Nothing Then
            anLineStyle(nLimit) = nLineStyle
        End If
        If Not anLineWidth Is Nothing Then
            anLineWidth(nLimit) = nLineWidth
        End If
        ' The counter stops at nNumLevels. After 150 calls with nNumLevels 100 it reads 100, and
        ' the slots hold the latest 100 segments.
        If nLineIndex <= nNumLevels - 1 Then
            nLineIndex = nLineIndex + 1
        End If

    End Sub

    ''' <summary>
    ''' Splits a per-bar series of money-zone levels into runs of one unchanged non-zero level and
    ''' tests each run with TestMoneyZoneLevel. It posts a long or short signal at every signal bar,
    ''' priced at that bar's close. With bPlot it also collects three line sets and then draws them:
    ''' dashed cushion lines and solid trigger lines from ARM bar to signal bar, and a dashed ARM
    ''' line spanning each run.
    ''' </summary>
    Public Sub RunSystemSignal(bLong As Boolean, afMoneyZoneLevels() As Single, oDP As CallaRo.CNSDPBase, oSignals As _
        CallaRo.CSignalsBase, oPlot As CallaRo.IOTSystemPlot, bPlot As Boolean, fCushionSize As Single, fTriggerDistance As Single, _
        fAnchorSize As Single, nAnchorLookback As Integer, nTriggerTime As Integer, nATRPeriod As Integer, nLineColor As Integer, _
        bBreakOutSystem As Boolean, fARMLevel As Single, bReversalSystem As Boolean)
        Dim fPrevLevel As Single
        Dim nEndRec As Integer
        Dim nPrevRec As Integer
        Dim anARMRec() As Integer = Nothing
        Dim anSignalRec() As Integer = Nothing
        Dim afNewSystemLevels() As Single = Nothing
        Dim afCushionValue() As Single = Nothing
        Dim i As Integer
        Dim j As Integer
        Dim fSystemLevel As Single
        Dim nArrowLine As Integer
        Dim nSupportResistanceLine As Integer
        Dim nARMLine As Integer
        Dim afSignalX(,) As Single
        Dim afSupResX(,) As Single
        Dim afArrowX(,) As Single
        Dim afARMX(,) As Single
        Dim afCushionX(,) As Single
        Dim afTriggerX(,) As Single
        Dim anARMBox() As Integer
        Dim anArrowBox() As Integer
        Dim anSupResBox() As Integer
        Dim anARMNumPoints() As Integer
        Dim anSupResNumPoints() As Integer
        Dim anArrowNumPoints() As Integer
        Dim anARMStyleIndex() As Short
        Dim anSupResStyleIndex() As Short
        Dim anArrowStyleIndex() As Short
        Dim anARMLineColor() As Integer
        Dim anArrowLineColor() As Integer
        Dim anSupResLineColor() As Integer
        Dim anARMLineStyle() As CallaRo.enuLineStyle
        Dim anArrowLineStyle() As CallaRo.enuLineStyle
        Dim anSupResLineStyle() As CallaRo.enuLineStyle
        Dim anARMLineWidth() As Short
        Dim anSupResLineWidth() As Short
        Dim anArrowLineWidth() As Short
        ' Each line set keeps at most 100 segments; older ones roll off inside AddPlotLine.
        Dim nNumtoPlot As Integer = 100

        ' fPrevLevel is the current run's level and nPrevRec its first bar. Example: levels 0, 0,
        ' 5, 5, 6 give a run of 5 over bars 2 to 3, then a final run of 6 over bar 4.
        fPrevLevel = afMoneyZoneLevels(0)
        nPrevRec = 0
        For i = 1 To afMoneyZoneLevels.Length - 1
            ' A zero level is not a run: the next value starts a run without any test.
            If fPrevLevel = 0 Then
                fPrevLevel = afMoneyZoneLevels(i)
                nPrevRec = i
                Continue For
            ElseIf fPrevLevel = afMoneyZoneLevels(i) Then
                Continue For
            End If
            ' The level changed at bar i, so the run just closed ends at i - 1.
            nEndRec = i - 1
            If TestMoneyZoneLevel(bLong, fPrevLevel, oDP, fCushionSize, fTriggerDistance, fAnchorSize, nAnchorLookback, _
                nTriggerTime, nATRPeriod, bBreakOutSystem, fARMLevel, nPrevRec, nEndRec, anARMRec, anSignalRec, afNewSystemLevels, _
                afCushionValue, fSystemLevel, bReversalSystem) Then
                ' TestMoneyZoneLevel trims its output arrays to the signal count, so their length
                ' bounds this loop.
                For j = 0 To anARMRec.Length - 1
                    If bLong Then
                        oSignals.AddSignalToPlot(CallaRo.enuSignals.Long, anSignalRec(j), oDP.Close(anSignalRec(j)), CallaRo.enuPCDChartZone.PriceZone)
                    Else
                        oSignals.AddSignalToPlot(CallaRo.enuSignals.Short, anSignalRec(j), oDP.Close(anSignalRec(j)), CallaRo.enuPCDChartZone.PriceZone)
                    End If
                    If bPlot Then
                        ' The cushion line and the trigger line share the ARM-to-signal span; each
                        ' set keeps its own counter.
                        AddPlotLine(anARMRec(j), anSignalRec(j), afCushionValue(j), afSupResX, afSignalX, anSupResBox, _
                        anSupResNumPoints, anSupResStyleIndex, anSupResLineColor, anSupResLineStyle, anSupResLineWidth, nSupportResistanceLine, _
                        nLineColor, CallaRo.enuLineStyle.Dash, 1, nNumtoPlot)
                        AddPlotLine(anARMRec(j), anSignalRec(j), afNewSystemLevels(j), afArrowX, afTriggerX, anArrowBox, _
                        anArrowNumPoints, anArrowStyleIndex, anArrowLineColor, anArrowLineStyle, anArrowLineWidth, nArrowLine, _
                        nLineColor, CallaRo.enuLineStyle.Solid, 1, nNumtoPlot)
                    End If
                Next
            End If
            If bPlot Then
                ' The ARM line covers the run from one bar before its start, at fSystemLevel. That
                ' is the last ARM value TestMoneyZoneLevel returned through its ByRef argument,
                ' and the line is drawn whether or not signals were found.
                AddPlotLine(nPrevRec - 1, nEndRec, fSystemLevel, afARMX, afCushionX, anARMBox, anARMNumPoints, _
                    anARMStyleIndex, anARMLineColor, anARMLineStyle, anARMLineWidth, nARMLine, nLineColor, CallaRo.enuLineStyle.Dash, 1, nNumtoPlot)
            End If
            fPrevLevel = afMoneyZoneLevels(i)
            nPrevRec = i
        Next

        ' The run still open at the end of the series closes at the last element and is tested the
        ' same way.
        nEndRec = afMoneyZoneLevels.Length - 1
        If TestMoneyZoneLevel(bLong, fPrevLevel, oDP, fCushionSize, fTriggerDistance, fAnchorSize, nAnchorLookback, _
                nTriggerTime, nATRPeriod, bBreakOutSystem, fARMLevel, nPrevRec, nEndRec, anARMRec, anSignalRec, _
                afNewSystemLevels, afCushionValue, fSystemLevel, bReversalSystem) Then
            For j = 0 To anARMRec.Length - 1
                If bLong Then
                    oSignals.AddSignalToPlot(CallaRo.enuSignals.Long, anSignalRec(j), oDP.Close(anSignalRec(j)), CallaRo.enuPCDChartZone.PriceZone)
                Else
                    oSignals.AddSignalToPlot(CallaRo.enuSignals.Short, anSignalRec(j), oDP.Close(anSignalRec(j)), CallaRo.enuPCDChartZone.PriceZone)
                End If
                If bPlot Then
                    AddPlotLine(anARMRec(j), anSignalRec(j), afCushionValue(j), afSupResX, afSignalX, anSupResBox, _
                    anSupResNumPoints, anSupResStyleIndex, anSupResLineColor, anSupResLineStyle, anSupResLineWidth, nSupportResistanceLine, _
                    nLineColor, CallaRo.enuLineStyle.Dash, 1, nNumtoPlot)
                    AddPlotLine(anARMRec(j), anSignalRec(j), afNewSystemLevels(j), afArrowX, afTriggerX, anArrowBox, _
                    anArrowNumPoints, anArrowStyleIndex, anArrowLineColor, anArrowLineStyle, anArrowLineWidth, nArrowLine, _
                    nLineColor, CallaRo.enuLineStyle.Solid, 1, nNumtoPlot)
                End If
            Next
        End If

        If bPlot Then
            AddPlotLine(nPrevRec - 1, nEndRec, fSystemLevel, afARMX, afCushionX, anARMBox, anARMNumPoints, anARMStyleIndex, _
                anARMLineColor, anARMLineStyle, anARMLineWidth, nARMLine, nLineColor, CallaRo.enuLineStyle.Dash, 1, nNumtoPlot)
            ' The ARM set always holds at least the segment just added. The other two sets are
            ' drawn only when they received segments, since their arrays stay unallocated until
            ' their first AddPlotLine.
            oPlot.PlotPriceMultiPolyLine(afARMX, afCushionX, anARMBox, anARMNumPoints, anARMStyleIndex, nARMLine, anARMLineColor, anARMLineStyle, anARMLineWidth)
            If nSupportResistanceLine > 0 Then
                oPlot.PlotPriceMultiPolyLine(afSupResX, afSignalX, anSupResBox, anSupResNumPoints, anSupResStyleIndex, nSupportResistanceLine, anSupResLineColor, anSupResLineStyle, anSupResLineWidth)
            End If
            If nArrowLine > 0 Then
                oPlot.PlotPriceMultiPolyLine(afArrowX, afTriggerX, anArrowBox, anArrowNumPoints, anArrowStyleIndex, nArrowLine, anArrowLineColor, anArrowLineStyle, anArrowLineWidth)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Scans bars nStartRec to nEndRec of one level's run for ARM crossings. A crossing is kept if
    ''' it passes IsValidPenetration, IsValidAnchor and IsPriceAcrossTrigger, checked in that order.
    ''' Each kept signal records ARM bar, signal bar, trigger and cushion in four parallel ByRef
    ''' arrays, and fARMValue returns the last ARM level computed. Returns True when at least one
    ''' signal was found.
    ''' </summary>
    Friend Function TestMoneyZoneLevel(bLong As Boolean, fMoneyZoneLevel As Single, oDP As CallaRo.CNSDPBase, fCushionSize As _
        Single, fTriggerDistance As Single, fAnchorSize As Single, nAnchorLookback As Integer, nTriggerTime As Integer, nATRPeriod As _
        Integer, bBreakOutSystem As Boolean, fARMLevel As Single, nStartRec As Integer, nEndRec As Integer, ByRef anARMRec() As _
        Integer, ByRef anSignalRec() As Integer, ByRef afTrigger() As Single, ByRef afCushionValue() As Single, ByRef fARMValue As _
        Single, bReversalSystem As Boolean) As Boolean
        ' The outputs start with 11 slots each and grow when full.
        ReDim anARMRec(10)
        ReDim anSignalRec(10)
        ReDim afTrigger(10)
        ReDim afCushionValue(10)

        Dim i As Integer
        Dim bNewARM As Boolean
        Dim fATR As Single
        Dim nSensorVariable As Single
        ' The ARM offset uses the ATREx value at the run's first bar for the whole run. Cushion,
        ' trigger and anchor use the value at the crossing bar instead.
        Dim fATREX As Single = oDP.ATREx(nStartRec, nATRPeriod)
        Dim nSignalIndex As Integer
        Dim nSignal As Integer
        Dim fTrigger As Single
        Dim fCushionValue As Single

        For i = nStartRec To nEndRec
            If bLong Then
                ' Long reversal places the ARM above the level and fires when a low dips below it
                ' after the previous low was at or above it. Long breakout places it below and
                ' fires when a high rises above it. Example: level 100, fARMLevel 0.5 and ATREx 2
                ' give ARM 101 for reversal and 99 for breakout.
                fARMValue = fMoneyZoneLevel + fARMLevel * fATREX * IIf(bBreakOutSystem, -1, 1)
                If bBreakOutSystem Then
                    ' i > nStartRec keeps the previous-bar read inside the run.
                    bNewARM = (i > nStartRec) AndAlso ((oDP.High(i) - fARMValue) > 0) AndAlso _
                        (oDP.High(i - 1) <= fARMValue)
                Else
                    bNewARM = (i > nStartRec) AndAlso ((oDP.Low(i) - fARMValue) < 0) AndAlso _
                        (oDP.Low(i - 1) >= fARMValue)
                End If
            Else
                ' Short mirrors long. With the same numbers, reversal gives ARM 99, crossed by a
                ' rising high, and breakout gives ARM 101, crossed by a falling low.
                fARMValue = fMoneyZoneLevel - fARMLevel * fATREX * IIf(bBreakOutSystem, -1, 1)
                If bBreakOutSystem Then
                    bNewARM = (i > nStartRec) AndAlso ((oDP.Low(i) - fARMValue) < 0) AndAlso _
                        (oDP.Low(i - 1) >= fARMValue)
                Else
                    bNewARM = (i > nStartRec) AndAlso ((oDP.High(i) - fARMValue) > 0) AndAlso _
                       (oDP.High(i - 1) <= fARMValue)
                End If
            End If
            If bNewARM Then
                If IsValidPenetration(bLong, oDP, nStartRec, i, nAnchorLookback, fARMValue, bReversalSystem) Then
                    fATR = oDP.ATREx(i, nATRPeriod)
                    ' The cushion sits beyond the level against the trade, the trigger beyond it
                    ' with the trade. Example, long with level 100, cushion 1, trigger 0.5 and
                    ' ATREx 2: cushion 98 and trigger 101. Short gives 102 and 99.
                    fCushionValue = fMoneyZoneLevel - fCushionSize * fATR * IIf(bLong, 1, -1)
                    fTrigger = fMoneyZoneLevel + fTriggerDistance * fATR * IIf(bLong, 1, -1)
                    ' The anchor level lies on the trade side of the level for reversals and on
                    ' the other side for breakouts. With anchor size 1.5 and ATREx 2, long
                    ' reversal gives 103 and long breakout gives 97.
                    nSensorVariable = fMoneyZoneLevel + fAnchorSize * fATR * IIf(bLong, 1, -1) * IIf(bBreakOutSystem, -1, 1)
                    If IsValidAnchor(bLong, nSensorVariable, oDP, nAnchorLookback, nStartRec, i, bBreakOutSystem) Then
                        If IsPriceAcrossTrigger(bLong, fTrigger, oDP, fCushionValue, nTriggerTime, i, nEndRec, bBreakOutSystem, _
                            nSignal) Then
                            ' Slot nSignalIndex holds this signal, and the four arrays stay
                            ' index-aligned.
                            anSignalRec(nSignalIndex) = nSignal
                            anARMRec(nSignalIndex) = i
                            afTrigger(nSignalIndex) = fTrigger
                            afCushionValue(nSignalIndex) = fCushionValue
                            nSignalIndex = nSignalIndex + 1
                            ' When the arrays are full they grow to twice the signal count plus one.
                            If nSignalIndex = anARMRec.Length Then
                                ReDim Preserve anARMRec(2 * nSignalIndex)
                                ReDim Preserve anSignalRec(2 * nSignalIndex)
                                ReDim Preserve afTrigger(2 * nSignalIndex)
                                ReDim Preserve afCushionValue(2 * nSignalIndex)
                            End If
                            ' Moving the loop variable makes the next pass start at nSignal + 1,
                            ' so bars inside an accepted trigger window cannot start another ARM.
                            i = nSignal 'Look for new ARM starting with bar after trigger symbol.
                        End If
                    End If
                End If
            End If
        Next
        ' With no signals the arrays keep their 11 zero slots, so callers must check the result
        ' before reading them.
        If nSignalIndex = 0 Then
            Return False
        End If
        ' Unless already full, the arrays are trimmed to the signal count, which callers use
        ' as their loop bound.
        If nSignalIndex < anARMRec.Length Then
            ReDim Preserve anARMRec(0 To nSignalIndex - 1)
            ReDim Preserve anSignalRec(0 To nSignalIndex - 1)
            ReDim Preserve afTrigger(0 To nSignalIndex - 1)
            ReDim Preserve afCushionValue(0 To nSignalIndex - 1)
        End If
        Return True

    End Function

    ''' <summary>
    ''' Reversal systems only: rejects the crossing if any bar in the lookback window before nCurRec
    ''' already crossed the ARM. For long that is a low below it, for short a high above it.
    ''' Non-reversal systems always pass.
    ''' </summary>
    Private Function IsValidPenetration(bLong As Boolean, oDP As CallaRo.CNSDPBase, nStartRec As Integer, nCurRec As Integer, nLookBack As Integer, fARMValue As Single, _
        bReversalSystem As Boolean) As Boolean
        Dim i As Integer

        If bReversalSystem = False Then
            Return True
        End If
        ' The window is the last nLookBack bars before nCurRec, but never earlier than nStartRec.
        ' For example, nCurRec 50, nLookBack 10 and nStartRec 30 give bars 40 to 49.
        If nCurRec - nLookBack > nStartRec Then
            nStartRec = nCurRec - nLookBack
        End If
        If bLong Then
            For i = nStartRec To nCurRec - 1
                ' Long: a low under the ARM anywhere in the window means price had already crossed
                ' it.
                If oDP.Low(i) - fARMValue < 0 Then
                    Return False
                End If
            Next
        Else
            For i = nStartRec To nCurRec - 1
                If oDP.High(i) - fARMValue > 0 Then
                    Return False
                End If
            Next
        End If
        Return True

    End Function

    ''' <summary>
    ''' Requires price to have reached the anchor level within the same clipped window, before the
    ''' crossing bar. Breakout long needs the lowest low at or below the anchor, and breakout short
    ''' the highest high at or above it. Reversal long needs the highest high at or above it, and
    ''' reversal short the lowest low at or below it.
    ''' </summary>
    Friend Function IsValidAnchor(bLong As Boolean, fAnchor As Single, oDP As CallaRo.CNSDPBase, nAnchorLookback As Integer, nStartRec As Integer, nCurRec As Integer, _
        bBreakOutSystem As Boolean) As Boolean
        Dim i As Integer
        Dim fMostExtreme As Single

        If nCurRec - nAnchorLookback > nStartRec Then
            nStartRec = nCurRec - nAnchorLookback
        End If
        If bBreakOutSystem Then
            If bLong Then
                ' A minimum search starts at Single.MaxValue. A maximum search starts at the
                ' default 0, which works as a floor for positive prices. An empty window leaves
                ' these starting values, which fail a positive anchor.
                fMostExtreme = Single.MaxValue
            End If
            For i = nStartRec To nCurRec - 1
                If bLong Then
                    If fMostExtreme > oDP.Low(i) Then
                        fMostExtreme = oDP.Low(i)
                    End If
                Else
                    If fMostExtreme < oDP.High(i) Then
                        fMostExtreme = oDP.High(i)
                    End If
                End If
            Next
            If Not bLong Then
                Return (fMostExtreme >= fAnchor)
            Else
                Return (fMostExtreme <= fAnchor)
            End If
        Else
            If Not bLong Then
                ' Reversal branch: same starting values, with the minimum search used for short.
                fMostExtreme = Single.MaxValue
            End If
            For i = nStartRec To nCurRec - 1
                If Not bLong Then
                    If fMostExtreme > oDP.Low(i) Then
                        fMostExtreme = oDP.Low(i)
                    End If
                Else
                    If fMostExtreme < oDP.High(i) Then
                        fMostExtreme = oDP.High(i)
                    End If
                End If
            Next
            If bLong Then
                Return (fMostExtreme >= fAnchor)
            Else
                Return (fMostExtreme <= fAnchor)
            End If
        End If

    End Function

    ''' <summary>
    ''' Checks from the ARM bar forward, for at most nTriggerTime bars and never beyond nEndRec,
    ''' whether a close crosses the trigger before price breaches the cushion. Long fails on the
    ''' first low below the cushion and succeeds on the first close above the trigger; short mirrors
    ''' this. The signal bar is returned in nSignalRec.
    ''' </summary>
    Friend Function IsPriceAcrossTrigger(bLong As Boolean, fTrigger As Single, oDP As CallaRo.CNSDPBase, fcushionValue As _
        Single, nTriggerTime As Integer, nCurRec As Integer, nEndRec As Integer, bBreakOutSystem As Boolean, ByRef nSignalRec As Integer) As Boolean
        Dim i As Integer

        ' Example: nCurRec 40, nTriggerTime 5 and nEndRec 60 scan bars 40 to 45.
        If nCurRec + nTriggerTime < nEndRec Then
            nEndRec = nCurRec + nTriggerTime
        End If
        For i = nCurRec To nEndRec
            If bLong Then
                ' The cushion test runs first, so a bar that breaches the cushion and also closes
                ' beyond the trigger counts as a failure.
                If oDP.Low(i) - fcushionValue < 0 Then
                    Return False
                End If
                ' The close must be strictly beyond the trigger; an equal close keeps scanning.
                If oDP.Close(i) > fTrigger Then
                    nSignalRec = i
                    Return True
                End If
            Else
                If oDP.High(i) - fcushionValue > 0 Then
                    Return False
                End If
                If oDP.Close(i) < fTrigger Then
                    nSignalRec = i
                    Return True
                End If
            End If
        Next
        Return False

    End Function

    ''' <summary>
    ''' Finds the first boundary at or after nOrderEntryRec. It sets nStopEndRec to the bar before
    ''' that boundary and nStopStartRec to the record found for a date one span earlier. Returns
    ''' False only for a boundary type with no case here. If no boundary is found it returns True
    ''' with both ByRef values unchanged.
    ''' </summary>
    Private Function GetStopRecordRange(adDate() As Date, nPeriodicity As CallaRo.enuPeriodicity, oDp As CallaRo.CNSDPBase, nOrderEntryRec As _
        Integer, nBoundary As CallaRo.enuMoneyZoneBoundaries, ByRef nStopStartRec As Integer, ByRef nStopEndRec As Integer) As Boolean
        Dim dtEnd As Date
        Dim i As Integer
        Dim nEndRec As Integer = oDp.NumRec - 1
        Dim nOffset As Integer

        For i = nOrderEntryRec To nEndRec
            If BoundaryCrossed(adDate, i, nPeriodicity, nBoundary, nOrderEntryRec) Then
                Select Case nBoundary
                    Case CallaRo.enuMoneyZoneBoundaries.Daily
                        If nPeriodicity < CallaRo.enuPeriodicity.Daily Then
                            ' Intraday Daily: steps back one day at a time from the boundary bar's
                            ' date until it falls before the order-entry bar's date. Example:
                            ' order entry on Wednesday, boundary on Thursday 09:00. Wednesday is
                            ' not earlier, so Tuesday 09:00 is looked up.
                            dtEnd = adDate(i).AddDays(-1)
                            Do While dtEnd.Date >= adDate(nOrderEntryRec).Date
                                dtEnd = dtEnd.AddDays(-1)
                            Loop
                            nStopStartRec = oDp.FindRecordByDate(dtEnd)
                            nStopEndRec = i - 1
                        Else
                            ' Longer bars: goes one month back, then steps any day from 2 to 9
                            ' back to the 1st. For example, March 5 gives February 5 and then
                            ' February 1, while day 1 and days from 10 on stay as they are.
                            ' MakeTradeDate of the daily trade period then adjusts the date before
                            ' the lookup.
                            dtEnd = adDate(i).AddMonths(-1)
                            Do While dtEnd.Day < 10 AndAlso dtEnd.Day > 1
                                dtEnd = dtEnd.AddDays(-1)
                            Loop
                            dtEnd = oDp.TradePeriod(CallaRo.enuPeriodicity.Daily, 1).MakeTradeDate(dtEnd)
                            nStopStartRec = oDp.FindRecordByDate(dtEnd)
                            nStopEndRec = i - 1
                        End If
                    Case CallaRo.enuMoneyZoneBoundaries.Month
                        dtEnd = adDate(i).AddMonths(-1)
                        Do While dtEnd.Day < 10 AndAlso dtEnd.Day > 1
                            dtEnd = dtEnd.AddDays(-1)
                        Loop
                        dtEnd = oDp.TradePeriod(CallaRo.enuPeriodicity.Daily, 1).MakeTradeDate(dtEnd)
                        nStopStartRec = oDp.FindRecordByDate(dtEnd)
                        nStopEndRec = i - 1
                    Case CallaRo.enuMoneyZoneBoundaries.Quarter
                        ' Quarter uses a six-month span with the same day adjustment.
                        dtEnd = adDate(i).AddMonths(-6)
                        Do While dtEnd.Day < 10 AndAlso dtEnd.Day > 1
                            dtEnd = dtEnd.AddDays(-1)
                        Loop
                        dtEnd = oDp.TradePeriod(CallaRo.enuPeriodicity.Daily, 1).MakeTradeDate(dtEnd)
                        nStopStartRec = oDp.FindRecordByDate(dtEnd)
                        nStopEndRec = i - 1
                    Case CallaRo.enuMoneyZoneBoundaries.Week
                        ' Looks back up to 7 bars for a Monday, or for a Tuesday whose previous
                        ' bar is a Friday. AndAlso binds tighter than OrElse, so a Monday alone is
                        ' enough. With no match, nStopStartRec keeps its incoming value.
                        For nOffset = 1 To 7
                            If adDate(i - nOffset).DayOfWeek = DayOfWeek.Monday OrElse adDate(i - nOffset).DayOfWeek = _
                                DayOfWeek.Tuesday AndAlso adDate(i - nOffset - 1).DayOfWeek = DayOfWeek.Friday Then
                                nStopStartRec = i - nOffset
                                Exit For
                            End If
                        Next
                        nStopEndRec = i - 1
                    Case Else
                        Return False
                End Select
                ' The start is raised to at least 1, the first record the indicator scans use.
                If nStopStartRec <= 0 Then
                    nStopStartRec = 1
                End If
                Exit For
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Builds long and short per-bar series from indMoneyZoneData at each boundary, each held until
    ''' the next boundary. afLongIndicator gets the fMoneyZone output and afShortIndicator the short
    ''' output. bForStop limits the scan to the period range around nOrderEntryRec. afParams holds
    ''' the scale argument at 0, the unit at 1, lookbacks at 2 (daily or longer) and 3 (intraday),
    ''' the boundary at 4 for MZ2, and the segment limit last.
    ''' </summary>
    Friend Function RunMZIndicator(oDP As CallaRo.CNSDPBase, oIndicators As CallaRo.CIndicatorLibBase, oPlot As CallaRo.CSystemPlotExBase, bPlot As _
        Boolean, nOrderEntryRec As Integer, bForStop As Boolean, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As _
        Boolean, afParams() As Single, alLineColor() As Integer, anLineStyle() As CallaRo.enuLineStyle, anLineWidth() As Short, bMZ2 As Boolean) As Boolean

        Dim i As Integer
        Dim nLineIndex1 As Integer
        Dim nLineIndex2 As Integer
        Dim nLineIndex3 As Integer
        Dim nStartRec As Integer
        Dim nEndRec As Integer
        Dim nLastRec As Integer
        Dim fMoneyZoneLevel As Single
        Dim fMoneyZone As Single
        Dim fShortIndicator As Single
        Dim fLongIndicator As Single
        Dim nNumMZLevels As Integer
        Dim nMZLevels As Integer
        Dim nMaxNumMZLevels As Integer
        Dim afMoneyZoneLevels() As Single
        Dim afVolumeAtLevel() As Single
        Dim nLookbackPeriods As Integer
        Dim nPeriodicity As Integer
        Dim nMZUnit As CallaRo.enuMoneyZoneUnit
        Dim dtDate() As Date
        Dim nStartTodateRec As Integer
        Dim nEndToDateRec As Integer
        Dim nBoundary As CallaRo.enuMoneyZoneBoundaries
        Dim anLongIndicatorBox() As Integer = Nothing
        Dim anShortIndicatorBox() As Integer = Nothing
        Dim afLongIndicatorX(,) As Single = Nothing
        Dim afShortIndicatorX(,) As Single = Nothing
        Dim afLongIndicatorY(,) As Single = Nothing
        Dim afShortIndicatorY(,) As Single = Nothing
        Dim anLongIndicatorNumPoints() As Integer = Nothing
        Dim anShortIndicatorNumPoints() As Integer = Nothing
        Dim anLongIndicatorStyleIndex() As Short = Nothing
        Dim anShortIndicatorStyleIndex() As Short = Nothing
        Dim anLongIndicatorLineColor() As Integer = Nothing
        Dim anShortIndicatorLineColor() As Integer = Nothing
        Dim anLongIndicatorLineStyle() As CallaRo.enuLineStyle = Nothing
        Dim anShortIndicatorLineStyle() As CallaRo.enuLineStyle = Nothing
        Dim anLongIndicatorLineWidth() As Short = Nothing
        Dim anShortIndicatorLineWidth() As Short = Nothing


        fMoneyZoneLevel = afParams(0)
        nMZUnit = CInt(afParams(1))
        nMaxNumMZLevels = afParams(afParams.Length - 1)
        nEndRec = oDP.NumRec - 1
        ' The outputs are sized before the TimeBased test, so a False return still leaves
        ' zero-filled arrays.
        ReDim afMoneyZoneLevels(nEndRec)
        ReDim afVolumeAtLevel(nEndRec)
        ReDim afLongIndicator(nEndRec)
        ReDim afShortIndicator(nEndRec)
        If Not oDP.Period.TimeBased Then
            Return False
        End If
        If oDP.Periodicity < CallaRo.enuPeriodicity.Daily Then
            ' Intraday series take their lookback from parameter 3.
            nLookbackPeriods = afParams(3)
        Else
            nLookbackPeriods = afParams(2)
        End If
        dtDate = oDP.ArrDate
        nEndRec = oDP.NumRec - 1
        If Not bMZ2 Then
            nBoundary = CallaRo.enuMoneyZoneBoundaries.Daily
        Else
            nBoundary = afParams(4)
        End If

        nStartRec = 1
        nLastRec = nEndRec
        ' Stop mode narrows the scan to GetStopRecordRange's result, widened to include the
        ' order-entry bar. A False result restores the whole series.
        If bForStop Then
            If GetStopRecordRange(dtDate, oDP.Periodicity, oDP, nOrderEntryRec, nBoundary, nStartRec, nLastRec) Then
                If nLastRec < nOrderEntryRec Then
                    nLastRec = nOrderEntryRec
                End If
                If nStartRec > nOrderEntryRec Then
                    nStartRec = nOrderEntryRec
                End If
            Else
                nStartRec = 1
                nLastRec = nEndRec
            End If
        End If

        For i = nStartRec To nLastRec
            ' The Quarter reference is one past the last range end once that passes nStartRec,
            ' otherwise nStartRec. nEndToDateRec starts at 0.
            If BoundaryCrossed(dtDate, i, oDP.Periodicity, nBoundary, IIf(nEndToDateRec > nStartRec, nEndToDateRec + 1, nStartRec)) Then
                oIndicators.indDetermineMoneyZoneRecordRange2(oDP, nLookbackPeriods, CallaRo.enuMoneyZoneHistorical.None, i + 1, nBoundary, nStartTodateRec, nEndToDateRec)
                If nStartTodateRec <= nEndToDateRec AndAlso nStartTodateRec >= 0 AndAlso nEndToDateRec >= 0 Then
                    If bPlot Then
                        ' Before the new values are computed, the previous period's values are
                        ' drawn from the last boundary to i - 1. On the first boundary this draws
                        ' a segment at price zero from record 0. Long and short lines use separate
                        ' counters, nLineIndex3 and nLineIndex2.
                        AddPlotLine(nLineIndex1, i - 1, fMoneyZone, afLongIndicatorX, afLongIndicatorY, anLongIndicatorBox, anLongIndicatorNumPoints, _
                                    anLongIndicatorStyleIndex, anLongIndicatorLineColor, anLongIndicatorLineStyle, anLongIndicatorLineWidth, nLineIndex3, _
                                    alLineColor(0), anLineStyle(0), anLineWidth(0), nMaxNumMZLevels)
                        AddPlotLine(nLineIndex1, i - 1, fShortIndicator, afShortIndicatorX, afShortIndicatorY, anShortIndicatorBox, anShortIndicatorNumPoints, _
                                    anShortIndicatorStyleIndex, anShortIndicatorLineColor, anShortIndicatorLineStyle, anShortIndicatorLineWidth, nLineIndex2, _
                                    alLineColor(1), anLineStyle(1), anLineWidth(1), nMaxNumMZLevels)

                        ' nLineIndex1 is a record number, the left edge of the next segment, not a
                        ' slot counter.
                        nLineIndex1 = i - 1
                    End If
                    If oIndicators.indMoneyZoneScale(oDP, nStartTodateRec, nEndToDateRec, fMoneyZoneLevel, nMZUnit, afMoneyZoneLevels) Then
                        If oIndicators.indMoneyZoneData(oDP, nStartTodateRec, nEndToDateRec, afMoneyZoneLevels, afVolumeAtLevel, fShortIndicator, fLongIndicator, fMoneyZone, nPeriodicity, nNumMZLevels, nMZLevels) Then
                            ' When the range is invalid or the scale or data call fails, bar i
                            ' keeps its zero default rather than the previous value.
                            afLongIndicator(i) = fMoneyZone
                            afShortIndicator(i) = fShortIndicator
                        End If
                    End If
                End If
            Else
                ' Between boundaries both series repeat the previous bar.
                afLongIndicator(i) = afLongIndicator(i - 1)
                afShortIndicator(i) = afShortIndicator(i - 1)
            End If
        Next
        bSeperateArrays = False
        If bPlot Then
            ' The last period's segment runs from the last boundary to the final bar.
            AddPlotLine(nLineIndex1, nEndRec, fMoneyZone, afLongIndicatorX, afLongIndicatorY, anLongIndicatorBox, anLongIndicatorNumPoints, _
                        anLongIndicatorStyleIndex, anLongIndicatorLineColor, anLongIndicatorLineStyle, anLongIndicatorLineWidth, nLineIndex3, _
                        alLineColor(0), anLineStyle(0), anLineWidth(0), nMaxNumMZLevels)
            AddPlotLine(nLineIndex1, nEndRec, fShortIndicator, afShortIndicatorX, afShortIndicatorY, anShortIndicatorBox, anShortIndicatorNumPoints, _
                        anShortIndicatorStyleIndex, anShortIndicatorLineColor, anShortIndicatorLineStyle, anShortIndicatorLineWidth, nLineIndex2, _
                        alLineColor(1), anLineStyle(1), anLineWidth(1), nMaxNumMZLevels)
            oPlot.PlotPriceMultiPolyLine(afLongIndicatorX, afLongIndicatorY, anLongIndicatorBox, anLongIndicatorNumPoints, _
            anLongIndicatorStyleIndex, nLineIndex3, anLongIndicatorLineColor, anLongIndicatorLineStyle, anLongIndicatorLineWidth)
            oPlot.PlotPriceMultiPolyLine(afShortIndicatorX, afShortIndicatorY, anShortIndicatorBox, anShortIndicatorNumPoints, _
            anShortIndicatorStyleIndex, nLineIndex2, anShortIndicatorLineColor, anShortIndicatorLineStyle, anShortIndicatorLineWidth)
        End If
        Return True

    End Function

    ''' <summary>
    ''' Works like RunMZIndicator, but the per-bar value is the level returned by
    ''' indMoneyZoneVolumeData, and both series receive the same value. A single line set, capped at
    ''' 1000 segments, draws a step line of that level.
    ''' </summary>
    Friend Function RunVolumeAtPriceIndicator(oDP As CallaRo.CNSDPBase, oIndicators As CallaRo.CIndicatorLibBase, oPlot As CallaRo.CSystemPlotExBase, bPlot As _
        Boolean, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As _
        Boolean, afParam() As Single, alLineColor() As Integer, anLineStyle() As CallaRo.enuLineStyle, anLineWidth() As Short, bMZ2 As Boolean) As Boolean

        Dim i As Integer
        Dim nBoundsStart As Integer
        Dim nBoundsEnd As Integer
        Dim fMoneyZone As Single
        Dim fMoneyZoneLevel As Single
        Dim nMZUnit As CallaRo.enuMoneyZoneUnit
        Dim nEndPriceRec As Integer
        Dim fTotalVolume As Single
        Dim nLookbackPeriods As Integer
        Dim afMZLevels() As Single
        Dim afTPOAtLevel() As Single
        Dim afVolumeAtLevel() As Single = Nothing
        Dim nNumRec As Integer = oDP.NumRec - 1
        Dim nLineIndex As Integer
        Dim nPrevBoundSeparatorRec As Integer
        Dim anBoxIndex() As Integer = Nothing
        Dim afVolumeAtPriceX(,) As Single = Nothing
        Dim afVolumeAtPriceY(,) As Single = Nothing
        Dim anVolumeAtPriceNumPoints() As Integer = Nothing
        Dim anVolumeAtPriceLineColor() As Integer = Nothing
        Dim anVolumeAtPriceLineStyle() As CallaRo.enuLineStyle = Nothing
        Dim anVolumeAtPriceStyleIndex() As Short = Nothing
        Dim anVolumeAtPriceLineWidth() As Short = Nothing
        Dim nBoundary As CallaRo.enuMoneyZoneBoundaries
        Dim dtDate() As Date


        fMoneyZone = afParam(0)
        nMZUnit = afParam(1)

        ' Non-time-based data returns False before the outputs are resized.
        If Not oDP.Period.TimeBased Then
            Return False
        End If
        ReDim afMZLevels(nNumRec)
        ReDim afTPOAtLevel(nNumRec)
        ReDim afLongIndicator(nNumRec)
        ReDim afShortIndicator(nNumRec)

        If oDP.Periodicity < CallaRo.enuPeriodicity.Daily Then
            nLookbackPeriods = afParam(3)
        Else
            nLookbackPeriods = afParam(2)
        End If
        If Not bMZ2 Then
            nBoundary = CallaRo.enuMoneyZoneBoundaries.Daily
        Else
            nBoundary = afParam(4)
        End If

        dtDate = oDP.ArrDate
        For i = 1 To nNumRec
            ' The Quarter reference is one past the previous separator once that exceeds 1,
            ' otherwise bar 1.
            If BoundaryCrossed(dtDate, i, oDP.Periodicity, nBoundary, IIf(nPrevBoundSeparatorRec > 1, nPrevBoundSeparatorRec + 1, 1)) Then
                oIndicators.indDetermineMoneyZoneRecordRange2(oDP, nLookbackPeriods, CallaRo.enuMoneyZoneHistorical.None, i + 1, nBoundary, _
                    nBoundsStart, nBoundsEnd)
                If nBoundsStart <= nBoundsEnd AndAlso nBoundsStart >= 0 AndAlso nBoundsEnd >= 0 Then
                    If bPlot Then
                        ' The step drawn here carries the previous period's level; the first one
                        ' sits at price zero from record 0.
                        AddPlotLine(nPrevBoundSeparatorRec, i - 1, fMoneyZoneLevel, afVolumeAtPriceX, afVolumeAtPriceY, anBoxIndex, _
                        anVolumeAtPriceNumPoints, anVolumeAtPriceStyleIndex, anVolumeAtPriceLineColor, anVolumeAtPriceLineStyle, anVolumeAtPriceLineWidth, _
                         nLineIndex, alLineColor(0), anLineStyle(0), anLineWidth(0), 1000)
                    End If
                    ' The separator is the bar before this boundary, which becomes the left edge
                    ' of the next step.
                    nPrevBoundSeparatorRec = i - 1

                    If oIndicators.indMoneyZoneScale(oDP, nBoundsStart, nBoundsEnd, fMoneyZone, nMZUnit, afMZLevels) Then
                        If oIndicators.indMoneyZoneVolumeData(oDP, nBoundsStart, nBoundsEnd, afMZLevels, afVolumeAtLevel, fMoneyZoneLevel, nEndPriceRec, fTotalVolume) Then
                            afLongIndicator(i) = fMoneyZoneLevel
                            afShortIndicator(i) = fMoneyZoneLevel
                        End If
                    End If
                End If
            Else
                afLongIndicator(i) = afLongIndicator(i - 1)
                afShortIndicator(i) = afShortIndicator(i - 1)
            End If
        Next
        bSeperateArrays = False
        If bPlot Then
            AddPlotLine(nPrevBoundSeparatorRec, nNumRec, fMoneyZoneLevel, afVolumeAtPriceX, afVolumeAtPriceY, anBoxIndex, _
                        anVolumeAtPriceNumPoints, anVolumeAtPriceStyleIndex, anVolumeAtPriceLineColor, anVolumeAtPriceLineStyle, anVolumeAtPriceLineWidth, _
                         nLineIndex, alLineColor(0), anLineStyle(0), anLineWidth(0), 1000)
            oPlot.PlotPriceMultiPolyLine(afVolumeAtPriceX, afVolumeAtPriceY, anBoxIndex, anVolumeAtPriceNumPoints, anVolumeAtPriceStyleIndex, nLineIndex, _
                                             anVolumeAtPriceLineColor, anVolumeAtPriceLineStyle, anVolumeAtPriceLineWidth)
        End If
        Return True

    End Function
    ''' <summary>
    ''' Same boundary pattern as RunVolumeAtPriceIndicator, but the value is the long output of
    ''' indMoneyZoneData, written to both series. The step line is capped by the last parameter.
    ''' </summary>
    Friend Function RunValueLineIndicator(oDP As CallaRo.CNSDPBase, oIndicators As CallaRo.CIndicatorLibBase, oPlot As CallaRo.CSystemPlotExBase, bPlot As _
           Boolean, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As _
           Boolean, afParam() As Single, alLineColorParam() As Integer, anLineStyleParam() As CallaRo.enuLineStyle, anLineWidthParam() As Short, bMZ2 As Boolean) As Boolean
        Dim i As Integer
        Dim nBoundsStart As Integer
        Dim nBoundsEnd As Integer
        Dim fMoneyZone As Single
        Dim fMoneyZoneLevel As Single
        Dim nMZUnit As CallaRo.enuMoneyZoneUnit
        Dim nNumMZLevels As Integer
        Dim nMZLevels As Integer
        Dim nEndRec As Integer = oDP.NumRec - 1
        Dim nLookbackPeriods As Integer
        Dim nPeriodicity As Integer
        Dim afMZLevels() As Single
        Dim afTPOAtLevel() As Single
        Dim nBoundary As CallaRo.enuMoneyZoneBoundaries
        Dim dtDate() As Date
        Dim fLongIndicator As Single
        Dim fShortIndicator As Single
        Dim nLineIndex1 As Integer
        Dim nMaxNumMZLevels As Integer
        Dim nPrevBoundSeparatorRec As Integer
        Dim anBoxIndex() As Integer = Nothing
        Dim afValueLineX(,) As Single = Nothing
        Dim afValueLineY(,) As Single = Nothing
        Dim anValueLineNumPoints() As Integer = Nothing
        Dim anValueLineLineColor() As Integer = Nothing
        Dim anValueLineLineStyle() As CallaRo.enuLineStyle = Nothing
        Dim anValueLineStyleIndex() As Short = Nothing
        Dim anValueLineLineWidth() As Short = Nothing

        fMoneyZone = afParam(0)
        nMZUnit = CInt(afParam(1))
        nMaxNumMZLevels = afParam(afParam.Length - 1)
        ReDim afMZLevels(nEndRec)
        ReDim afTPOAtLevel(nEndRec)
        ReDim afLongIndicator(nEndRec)
        ReDim afShortIndicator(nEndRec)

        If oDP.Periodicity < CallaRo.enuPeriodicity.Daily Then
            nLookbackPeriods = afParam(3)
        Else
            nLookbackPeriods = afParam(2)
        End If
        If Not bMZ2 Then
            nBoundary = CallaRo.enuMoneyZoneBoundaries.Daily
        Else
            nBoundary = afParam(4)
        End If

        dtDate = oDP.ArrDate
        For i = 1 To nEndRec
            If BoundaryCrossed(dtDate, i, oDP.Periodicity, nBoundary, IIf(nPrevBoundSeparatorRec > 1, nPrevBoundSeparatorRec + 1, 1)) Then
                oIndicators.indDetermineMoneyZoneRecordRange2(oDP, nLookbackPeriods, CallaRo.enuMoneyZoneHistorical.None, i + 1, nBoundary, _
                    nBoundsStart, nBoundsEnd)
                If nBoundsStart <= nBoundsEnd AndAlso nBoundsStart >= 0 AndAlso nBoundsEnd >= 0 Then
                    If bPlot Then
                        ' The step carries the long value from the previous period.
                        AddPlotLine(nPrevBoundSeparatorRec, i - 1, fLongIndicator, afValueLineX, afValueLineY, anBoxIndex, anValueLineNumPoints, _
                                    anValueLineStyleIndex, anValueLineLineColor, anValueLineLineStyle, anValueLineLineWidth, nLineIndex1, alLineColorParam(0), anLineStyleParam(0), anLineWidthParam(0), nMaxNumMZLevels)
                    End If
                    nPrevBoundSeparatorRec = i - 1
                    If oIndicators.indMoneyZoneScale(oDP, nBoundsStart, nBoundsEnd, fMoneyZone, nMZUnit, afMZLevels) Then
                        If oIndicators.indMoneyZoneData(oDP, nBoundsStart, nBoundsEnd, afMZLevels, afTPOAtLevel, fShortIndicator, _
                            fLongIndicator, fMoneyZoneLevel, nPeriodicity, nNumMZLevels, nMZLevels) Then
                            ' Both series receive the long output.
                            afLongIndicator(i) = fLongIndicator
                            afShortIndicator(i) = fLongIndicator
                        End If
                    End If
                End If
            Else
                afLongIndicator(i) = afLongIndicator(i - 1)
                afShortIndicator(i) = afShortIndicator(i - 1)
            End If
        Next
        bSeperateArrays = False
        If bPlot Then
            AddPlotLine(nPrevBoundSeparatorRec, nEndRec, fLongIndicator, afValueLineX, afValueLineY, anBoxIndex, anValueLineNumPoints, _
            anValueLineStyleIndex, anValueLineLineColor, anValueLineLineStyle, anValueLineLineWidth, nLineIndex1, alLineColorParam(0), anLineStyleParam(0), anLineWidthParam(0), nMaxNumMZLevels)
            oPlot.PlotPriceMultiPolyLine(afValueLineX, afValueLineY, anBoxIndex, anValueLineNumPoints, anValueLineStyleIndex, nLineIndex1, _
                anValueLineLineColor, anValueLineLineStyle, anValueLineLineWidth)
        End If
        Return True
    End Function

    ''' <summary>
    ''' At each boundary, adds the period's volume level to a list of monitored levels and groups
    ''' levels lying within a volatility-based cushion of each other into confluence levels. The
    ''' long series is set to the nearest confirmed confluence above the close, and the short series
    ''' to the nearest at or below it. Parameters 5 to 9 are volatility smoothing, monitored-level
    ''' lookback, cushion multiplier, minimum levels per confluence and confluence expiration.
    ''' </summary>
    Friend Function RunVolumeAtPriceConfluence(oDP As CallaRo.CNSDPBase, oIndicators As CallaRo.CIndicatorLibBase, oPlot As CallaRo.CSystemPlotExBase, bPlot As _
      Boolean, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As _
      Boolean, afParam() As Single, alLineColor() As Integer, anLineStyle() As CallaRo.enuLineStyle, anLineWidth() As Short, bMZ2 As Boolean) As Boolean
        Dim i As Integer
        Dim nBoundsStart As Integer
        Dim nBoundsEnd As Integer
        Dim fMoneyZone As Single
        Dim nMZUnit As CallaRo.enuMoneyZoneUnit
        Dim nEndPriceRec As Integer
        Dim fTotalVolume As Single
        Dim nLookbackPeriods As Integer
        Dim afMZLevels() As Single
        Dim afTPOAtLevel() As Single
        Dim afVolumeAtLevel() As Single = Nothing
        Dim nNumRec As Integer = oDP.NumRec - 1
        Dim nPrevBoundSeparatorRec As Integer
        Dim nBoundary As CallaRo.enuMoneyZoneBoundaries
        Dim dtDate() As Date
        Dim anVolumeAtPriceBoxIndex() As Integer = Nothing
        Dim afVolumeAtPriceX(,) As Single = Nothing
        Dim afVolumeAtPriceY(,) As Single = Nothing
        Dim anVolumeAtPriceNumPoints() As Integer = Nothing
        Dim anVolumeAtPriceLineColor() As Integer = Nothing
        Dim anVolumeAtPriceLineStyle() As CallaRo.enuLineStyle = Nothing
        Dim anVolumeAtPriceStyleIndex() As Short = Nothing
        Dim anVolumeAtPriceLineWidth() As Short = Nothing
        Dim fMoneyZoneLevel As Single
        Dim nLineIndex1 As Integer
        Dim oMonitoredLevels As New List(Of MonitoredLevel)
        Dim oConfluentLevels As New List(Of ConfluenceLevel)
        Dim oConfluentLevelsPast As New List(Of ConfluenceLevel)
        Dim oNotTouching As New List(Of MonitoredLevel)
        Dim nSmoothing As Integer
        Dim nConfluenceExpiration As Integer
        Dim fRangeMultiplier As Single
        Dim nLookback As Integer
        Dim nNumLevelstoIncludeBox As Integer

        nMZUnit = CInt(afParam(1))
        fMoneyZone = afParam(0)

        nSmoothing = afParam(5)
        nLookBack = afParam(6)
        fRangeMultiplier = afParam(7)
        nNumLevelstoIncludeBox = afParam(8)
        nConfluenceExpiration = afParam(9)
        Dim afATR() As Single
        Dim fPrevUpper As Single = 0
        Dim fPrevLower As Single = 0
        ' Wilder's volatility over all bars. At each boundary the cushion is fRangeMultiplier
        ' times its value at that bar.
        If Not oIndicators.indWildersVolatility(0, oDP.NumRec, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, nSmoothing, afATR) Then Return False

        If Not oDP.Period.TimeBased Then
            Return False
        End If
        ReDim afMZLevels(nNumRec)
        ReDim afTPOAtLevel(nNumRec)
        ReDim afLongIndicator(nNumRec)
        ReDim afShortIndicator(nNumRec)

        If oDP.Periodicity < CallaRo.enuPeriodicity.Daily Then
            nLookbackPeriods = afParam(3)
        Else
            nLookbackPeriods = afParam(2)
        End If
        If Not bMZ2 Then
            nBoundary = CallaRo.enuMoneyZoneBoundaries.Daily
        Else
            nBoundary = afParam(4)
        End If
        dtDate = oDP.ArrDate


        For i = 1 To nNumRec
            ' Every bar first takes the previous upper and lower values, so an update made at bar
            ' i shows from bar i + 1.
            afLongIndicator(i) = fPrevUpper
            afShortIndicator(i) = fPrevLower
            If BoundaryCrossed(dtDate, i, oDP.Periodicity, nBoundary, IIf(nPrevBoundSeparatorRec > 1, nPrevBoundSeparatorRec + 1, 1)) Then
                oIndicators.indDetermineMoneyZoneRecordRange2(oDP, nLookbackPeriods, CallaRo.enuMoneyZoneHistorical.None, i + 1, nBoundary, _
                     nBoundsStart, nBoundsEnd)
                If nBoundsStart <= nBoundsEnd AndAlso nBoundsStart >= 0 AndAlso nBoundsEnd >= 0 Then

                    If bPlot Then
                        ' Colour slot 3 draws the volume-level step. Slot 2 draws the levels
                        ' absorbed into a confluence at the previous boundary, before
                        ' ParseLevelsforConfluence replaces that list.
                        AddPlotLine(nPrevBoundSeparatorRec, i - 1, fMoneyZoneLevel, afVolumeAtPriceX, afVolumeAtPriceY, _
                            anVolumeAtPriceBoxIndex, anVolumeAtPriceNumPoints, anVolumeAtPriceStyleIndex, anVolumeAtPriceLineColor, _
                            anVolumeAtPriceLineStyle, anVolumeAtPriceLineWidth, nLineIndex1, alLineColor(3), anLineStyle(3), _
                            anLineWidth(3), 1000)

                        For j As Integer = 0 To oNotTouching.Count - 1
                            With oNotTouching.Item(j)
                                ' EndRec is set once a level has aged one boundary; until then its
                                ' segment ends at i - 1.
                                If .EndRec > 0 Then
                                    AddPlotLine(.StartRec - 1, .EndRec, .Level, afVolumeAtPriceX, afVolumeAtPriceY, _
                                                 anVolumeAtPriceBoxIndex, anVolumeAtPriceNumPoints, anVolumeAtPriceStyleIndex, anVolumeAtPriceLineColor, _
                                                 anVolumeAtPriceLineStyle, anVolumeAtPriceLineWidth, nLineIndex1, alLineColor(2), anLineStyle(2), _
                                                 anLineWidth(2), 1000)
                                Else
                                    AddPlotLine(.StartRec - 1, i - 1, .Level, afVolumeAtPriceX, afVolumeAtPriceY, _
                                                anVolumeAtPriceBoxIndex, anVolumeAtPriceNumPoints, anVolumeAtPriceStyleIndex, anVolumeAtPriceLineColor, _
                                                anVolumeAtPriceLineStyle, anVolumeAtPriceLineWidth, nLineIndex1, alLineColor(2), anLineStyle(2), _
                                                anLineWidth(2), 1000)
                                End If
                            End With
                        Next
                    End If
                    nPrevBoundSeparatorRec = i - 1

                    If oIndicators.indMoneyZoneScale(oDP, nBoundsStart, nBoundsEnd, fMoneyZone, nMZUnit, afMZLevels) Then
                        If oIndicators.indMoneyZoneVolumeData(oDP, nBoundsStart, nBoundsEnd, afMZLevels, afVolumeAtLevel, fMoneyZoneLevel, nEndPriceRec, fTotalVolume) Then

                        End If
                    End If

                End If
                ' The four updates run in this order even when the range was invalid, in which
                ' case they use the last computed level. The cushion for the newly added level
                ' comes from volatility at bar i.
                UpdateMonitoredLevels(fMoneyZoneLevel, i, nLookBack, fRangeMultiplier * afATR(i), oMonitoredLevels)
                UpdateExpiringConfluence(i, oConfluentLevels, oConfluentLevelsPast, nConfluenceExpiration)
                ParseLevelsforConfluence(i, nNumLevelstoIncludeBox, oMonitoredLevels, oConfluentLevels, oNotTouching)
                UpdateUpperLowerLevels(i, oDP.Close(i), fPrevUpper, fPrevLower, oConfluentLevels)
            Else
                ' Between boundaries the band is recomputed only when the close leaves it. For
                ' example, with a band of 95 to 105 a close of 106 recomputes, and 105 then
                ' becomes the lower value if confirmed.
                If oDP.Close(i) > fPrevUpper Or oDP.Close(i) < fPrevLower Then
                    UpdateUpperLowerLevels(i, oDP.Close(i), fPrevUpper, fPrevLower, oConfluentLevels)
                End If
            End If
        Next
        bSeperateArrays = True
        If bPlot Then
            AddPlotLine(nPrevBoundSeparatorRec, nNumRec, fMoneyZoneLevel, afVolumeAtPriceX, afVolumeAtPriceY, _
                         anVolumeAtPriceBoxIndex, anVolumeAtPriceNumPoints, anVolumeAtPriceStyleIndex, anVolumeAtPriceLineColor, _
                         anVolumeAtPriceLineStyle, anVolumeAtPriceLineWidth, nLineIndex1, alLineColor(3), anLineStyle(3), _
                         anLineWidth(3), 1000)
            ' Expired confluences are drawn in colour 0 from start to confirmation and colour 1
            ' from confirmation to expiry. The touch count is printed one bar before the end, a
            ' quarter of the volatility below the level.
            If oConfluentLevelsPast.Count > 0 Then
                For i = 0 To oConfluentLevelsPast.Count - 1
                    AddPlotLine(oConfluentLevelsPast.Item(i).StartRec, oConfluentLevelsPast.Item(i).ConfirmedRec, oConfluentLevelsPast.Item(i).Level, _
                            afVolumeAtPriceX, afVolumeAtPriceY, anVolumeAtPriceBoxIndex, anVolumeAtPriceNumPoints, anVolumeAtPriceStyleIndex, _
                            anVolumeAtPriceLineColor, anVolumeAtPriceLineStyle, anVolumeAtPriceLineWidth, nLineIndex1, alLineColor(0), _
                            anLineStyle(0), anLineWidth(0), 1000)
                    AddPlotLine(oConfluentLevelsPast.Item(i).ConfirmedRec, oConfluentLevelsPast.Item(i).EndRec, oConfluentLevelsPast.Item(i).Level, _
                            afVolumeAtPriceX, afVolumeAtPriceY, anVolumeAtPriceBoxIndex, anVolumeAtPriceNumPoints, anVolumeAtPriceStyleIndex, _
                            anVolumeAtPriceLineColor, anVolumeAtPriceLineStyle, anVolumeAtPriceLineWidth, nLineIndex1, alLineColor(1), _
                            anLineStyle(1), anLineWidth(1), 1000)
                    oPlot.PlotPriceText(oConfluentLevelsPast.Item(i).EndRec - 1, oConfluentLevelsPast.Item(i).Level - 0.25 * afATR(oConfluentLevelsPast.Item(i).EndRec), oConfluentLevelsPast.Item(i).TouchCount)
                Next
            End If
            ' Levels absorbed at the final boundary, extended to the last bar when not yet aged.
            For i = 0 To oNotTouching.Count - 1
                With oNotTouching.Item(i)
                    If .EndRec > 0 Then
                        AddPlotLine(.StartRec - 1, .EndRec, .Level, afVolumeAtPriceX, afVolumeAtPriceY, anVolumeAtPriceBoxIndex, anVolumeAtPriceNumPoints, _
                                     anVolumeAtPriceStyleIndex, anVolumeAtPriceLineColor, anVolumeAtPriceLineStyle, anVolumeAtPriceLineWidth, nLineIndex1, alLineColor(2), _
                                     anLineStyle(2), anLineWidth(2), 1000)
                    Else
                        AddPlotLine(.StartRec - 1, nNumRec, .Level, afVolumeAtPriceX, afVolumeAtPriceY, anVolumeAtPriceBoxIndex, anVolumeAtPriceNumPoints, _
                                         anVolumeAtPriceStyleIndex, anVolumeAtPriceLineColor, anVolumeAtPriceLineStyle, anVolumeAtPriceLineWidth, nLineIndex1, alLineColor(2), _
                                         anLineStyle(2), anLineWidth(2), 1000)
                    End If
                End With
            Next
            ' Live confluences run to the last bar, with the touch count printed one bar before
            ' it.
            If oConfluentLevels.Count > 0 Then
                For i = 0 To oConfluentLevels.Count - 1
                    AddPlotLine(oConfluentLevels.Item(i).StartRec, oConfluentLevels.Item(i).ConfirmedRec, oConfluentLevels.Item(i).Level, _
                            afVolumeAtPriceX, afVolumeAtPriceY, anVolumeAtPriceBoxIndex, anVolumeAtPriceNumPoints, anVolumeAtPriceStyleIndex, _
                            anVolumeAtPriceLineColor, anVolumeAtPriceLineStyle, anVolumeAtPriceLineWidth, nLineIndex1, alLineColor(0), _
                            anLineStyle(0), anLineWidth(0), 1000)
                    AddPlotLine(oConfluentLevels.Item(i).ConfirmedRec, nNumRec, oConfluentLevels.Item(i).Level, _
                            afVolumeAtPriceX, afVolumeAtPriceY, anVolumeAtPriceBoxIndex, anVolumeAtPriceNumPoints, anVolumeAtPriceStyleIndex, _
                            anVolumeAtPriceLineColor, anVolumeAtPriceLineStyle, anVolumeAtPriceLineWidth, nLineIndex1, alLineColor(1), _
                            anLineStyle(1), anLineWidth(1), 1000)
                    oPlot.PlotPriceText(nNumRec - 1, oConfluentLevels.Item(i).Level - 0.25 * afATR(oConfluentLevels.Item(i).EndRec), oConfluentLevels.Item(i).TouchCount)
                Next
            End If
            oPlot.PlotPriceMultiPolyLine(afVolumeAtPriceX, afVolumeAtPriceY, anVolumeAtPriceBoxIndex, anVolumeAtPriceNumPoints, anVolumeAtPriceStyleIndex, nLineIndex1, anVolumeAtPriceLineColor, anVolumeAtPriceLineStyle, anVolumeAtPriceLineWidth)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Same confluence process as RunVolumeAtPriceConfluence, but the level monitored at each
    ''' boundary is the long output of indMoneyZoneData, and the step line follows that value.
    ''' </summary>
    Friend Function RunValueLineConfluence(oDP As CallaRo.CNSDPBase, oIndicators As CallaRo.CIndicatorLibBase, oPlot As CallaRo.CSystemPlotExBase, bPlot As _
        Boolean, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As _
        Boolean, afParam() As Single, alLineColorParam() As Integer, anLineStyleParam() As CallaRo.enuLineStyle, anLineWidthParam() As Short, bMZ2 As Boolean) As Boolean
        Dim i As Integer
        Dim nBoundsStart As Integer
        Dim nBoundsEnd As Integer
        Dim fMoneyZone As Single
        Dim nMZUnit As CallaRo.enuMoneyZoneUnit
        Dim nNumMZLevels As Integer
        Dim nMZLevels As Integer
        Dim nEndRec As Integer = oDP.NumRec - 1
        Dim nLookbackPeriods As Integer
        Dim nPeriodicity As Integer
        Dim afMZLevels() As Single
        Dim afTPOAtLevel() As Single
        Dim nBoundary As CallaRo.enuMoneyZoneBoundaries
        Dim dtDate() As Date
        Dim fLongIndicator As Single
        Dim fShortIndicator As Single
        Dim nLineIndex1 As Integer
        Dim nPrevBoundSeparatorRec As Integer
        Dim anBoxIndex() As Integer = Nothing
        Dim afValueLineX(,) As Single = Nothing
        Dim afValueLineY(,) As Single = Nothing
        Dim anValueLineNumPoints() As Integer = Nothing
        Dim anValueLineLineColor() As Integer = Nothing
        Dim anValueLineLineStyle() As CallaRo.enuLineStyle = Nothing
        Dim anValueLineStyleIndex() As Short = Nothing
        Dim anValueLineLineWidth() As Short = Nothing
        Dim fMoneyZoneLevel As Single
        Dim oMonitoredLevels As New List(Of MonitoredLevel)
        Dim oConfluentLevels As New List(Of ConfluenceLevel)
        Dim oConfluentLevelsPast As New List(Of ConfluenceLevel)
        Dim oNotTouching As New List(Of MonitoredLevel)
        Dim nSmoothing As Integer
        Dim nLookBack As Integer
        Dim fRangeMultiplier As Single
        Dim nConfluenceExpiration As Integer
        Dim afVolatility() As Single
        Dim fPrevUpper As Single = 0
        Dim fPrevLower As Single = 0
        Dim nNumLevelstoIncludeBox As Integer

        fMoneyZone = afParam(0)
        nMZUnit = CInt(afParam(1))

        nSmoothing = afParam(5)
        nLookBack = afParam(6)
        fRangeMultiplier = afParam(7)
        nNumLevelstoIncludeBox = afParam(8)
        nConfluenceExpiration = afParam(9)


        ' Volatility is computed over all bars before the output arrays are sized, so a failure
        ' here leaves the outputs as passed in.
        If Not oIndicators.indWildersVolatility(0, oDP.NumRec, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, nSmoothing, afVolatility) Then Return False

        ReDim afMZLevels(0 To nEndRec)
        ReDim afTPOAtLevel(0 To nEndRec)
        ReDim afLongIndicator(0 To nEndRec)
        ReDim afShortIndicator(0 To nEndRec)


        If oDP.Periodicity < CallaRo.enuPeriodicity.Daily Then
            nLookbackPeriods = afParam(3)
        Else
            nLookbackPeriods = afParam(2)
        End If
        If Not bMZ2 Then
            nBoundary = CallaRo.enuMoneyZoneBoundaries.Daily
        Else
            nBoundary = afParam(4)
        End If

        dtDate = oDP.ArrDate

        For i = 1 To nEndRec
            ' Values updated at a boundary take effect from the next bar, since each bar first
            ' receives the previous band.
            afLongIndicator(i) = fPrevUpper
            afShortIndicator(i) = fPrevLower

            If BoundaryCrossed(dtDate, i, oDP.Periodicity, nBoundary, IIf(nPrevBoundSeparatorRec > 1, nPrevBoundSeparatorRec + 1, 1)) Then
                oIndicators.indDetermineMoneyZoneRecordRange2(oDP, nLookbackPeriods, CallaRo.enuMoneyZoneHistorical.None, i + 1, nBoundary, _
                    nBoundsStart, nBoundsEnd)
                If nBoundsStart <= nBoundsEnd AndAlso nBoundsStart >= 0 AndAlso nBoundsEnd >= 0 Then


                    If bPlot Then
                        ' Draws the step for the previous period's long value, then the levels
                        ' absorbed at the previous boundary.
                        AddPlotLine(nPrevBoundSeparatorRec, i - 1, fLongIndicator, afValueLineX, afValueLineY, anBoxIndex, _
                                anValueLineNumPoints, anValueLineStyleIndex, anValueLineLineColor, anValueLineLineStyle, _
                                anValueLineLineWidth, nLineIndex1, alLineColorParam(3), anLineStyleParam(3), anLineWidthParam(3), _
                                1000)

                        For j As Integer = 0 To oNotTouching.Count - 1
                            With oNotTouching.Item(j)
                                If .EndRec > 0 Then
                                    AddPlotLine(.StartRec - 1, .EndRec, .Level, afValueLineX, afValueLineY, anBoxIndex, _
                                            anValueLineNumPoints, anValueLineStyleIndex, anValueLineLineColor, anValueLineLineStyle, _
                                            anValueLineLineWidth, nLineIndex1, alLineColorParam(2), anLineStyleParam(2), anLineWidthParam(2), _
                                            1000)
                                Else
                                    AddPlotLine(.StartRec - 1, i - 1, .Level, afValueLineX, afValueLineY, anBoxIndex, _
                                                anValueLineNumPoints, anValueLineStyleIndex, anValueLineLineColor, anValueLineLineStyle, _
                                                anValueLineLineWidth, nLineIndex1, alLineColorParam(2), anLineStyleParam(2), anLineWidthParam(2), _
                                                1000)
                                End If
                            End With
                        Next
                    End If
                    nPrevBoundSeparatorRec = i - 1

                    If oIndicators.indMoneyZoneScale(oDP, nBoundsStart, nBoundsEnd, fMoneyZone, nMZUnit, afMZLevels) Then
                        If oIndicators.indMoneyZoneData(oDP, nBoundsStart, nBoundsEnd, afMZLevels, afTPOAtLevel, fShortIndicator, _
                            fLongIndicator, fMoneyZoneLevel, nPeriodicity, nNumMZLevels, nMZLevels) Then
                        End If
                    End If
                End If
                ' Fed with the long output, which keeps its last value if this boundary's calls
                ' failed or its range was invalid.
                UpdateMonitoredLevels(fLongIndicator, i, nLookBack, fRangeMultiplier * afVolatility(i), oMonitoredLevels)
                UpdateExpiringConfluence(i, oConfluentLevels, oConfluentLevelsPast, nConfluenceExpiration)
                ParseLevelsforConfluence(i, nNumLevelstoIncludeBox, oMonitoredLevels, oConfluentLevels, oNotTouching)
                UpdateUpperLowerLevels(i, oDP.Close(i), fPrevUpper, fPrevLower, oConfluentLevels)
            Else
                ' The band is recomputed only when the close leaves it.
                If oDP.Close(i) > fPrevUpper Or oDP.Close(i) < fPrevLower Then
                    UpdateUpperLowerLevels(i, oDP.Close(i), fPrevUpper, fPrevLower, oConfluentLevels)
                End If
            End If
        Next
        bSeperateArrays = True
        If bPlot Then
            ' Closes the step line at the last bar with the final long value.
            AddPlotLine(nPrevBoundSeparatorRec, nEndRec, fLongIndicator, afValueLineX, afValueLineY, anBoxIndex, _
                            anValueLineNumPoints, anValueLineStyleIndex, anValueLineLineColor, anValueLineLineStyle, _
                            anValueLineLineWidth, nLineIndex1, alLineColorParam(3), anLineStyleParam(3), anLineWidthParam(3), _
                            1000)
            ' Expired confluences are drawn in two colours split at their confirmation bar and
            ' labelled with their touch count.
            If oConfluentLevelsPast.Count > 0 Then
                For i = 0 To oConfluentLevelsPast.Count - 1
                    AddPlotLine(oConfluentLevelsPast.Item(i).StartRec, oConfluentLevelsPast.Item(i).ConfirmedRec, oConfluentLevelsPast.Item(i).Level, _
                            afValueLineX, afValueLineY, anBoxIndex, anValueLineNumPoints, anValueLineStyleIndex, anValueLineLineColor, _
                            anValueLineLineStyle, anValueLineLineWidth, nLineIndex1, alLineColorParam(0), anLineStyleParam(0), _
                            anLineWidthParam(0), 1000)
                    AddPlotLine(oConfluentLevelsPast.Item(i).ConfirmedRec, oConfluentLevelsPast.Item(i).EndRec, oConfluentLevelsPast.Item(i).Level, _
                            afValueLineX, afValueLineY, anBoxIndex, anValueLineNumPoints, anValueLineStyleIndex, anValueLineLineColor, _
                            anValueLineLineStyle, anValueLineLineWidth, nLineIndex1, alLineColorParam(1), anLineStyleParam(1), _
                            anLineWidthParam(1), 1000)
                    oPlot.PlotPriceText(oConfluentLevelsPast.Item(i).EndRec - 1, oConfluentLevelsPast.Item(i).Level - 0.25 * afVolatility(oConfluentLevelsPast.Item(i).EndRec), oConfluentLevelsPast.Item(i).TouchCount)
                Next
            End If
            For i = 0 To oNotTouching.Count - 1
                With oNotTouching.Item(i)
                    If .EndRec > 0 Then
                        AddPlotLine(.StartRec - 1, .EndRec, .Level, afValueLineX, afValueLineY, anBoxIndex, _
                                        anValueLineNumPoints, anValueLineStyleIndex, anValueLineLineColor, anValueLineLineStyle, _
                                        anValueLineLineWidth, nLineIndex1, alLineColorParam(2), anLineStyleParam(2), anLineWidthParam(2), _
                                        1000)
                    Else
                        AddPlotLine(.StartRec - 1, nEndRec, .Level, afValueLineX, afValueLineY, anBoxIndex, _
                                        anValueLineNumPoints, anValueLineStyleIndex, anValueLineLineColor, anValueLineLineStyle, _
                                        anValueLineLineWidth, nLineIndex1, alLineColorParam(2), anLineStyleParam(2), anLineWidthParam(2), _
                                        1000)
                    End If
                End With
            Next

            ' Confluences still alive extend to the last bar.
            If oConfluentLevels.Count > 0 Then
                For i = 0 To oConfluentLevels.Count - 1
                    AddPlotLine(oConfluentLevels.Item(i).StartRec, oConfluentLevels.Item(i).ConfirmedRec, oConfluentLevels.Item(i).Level, _
                            afValueLineX, afValueLineY, anBoxIndex, anValueLineNumPoints, anValueLineStyleIndex, anValueLineLineColor, _
                            anValueLineLineStyle, anValueLineLineWidth, nLineIndex1, alLineColorParam(0), anLineStyleParam(0), anLineWidthParam(0), 1000)
                    AddPlotLine(oConfluentLevels.Item(i).ConfirmedRec, nEndRec, oConfluentLevels.Item(i).Level, _
                            afValueLineX, afValueLineY, anBoxIndex, anValueLineNumPoints, anValueLineStyleIndex, anValueLineLineColor, _
                            anValueLineLineStyle, anValueLineLineWidth, nLineIndex1, alLineColorParam(1), anLineStyleParam(1), anLineWidthParam(1), 1000)
                    oPlot.PlotPriceText(nEndRec - 1, oConfluentLevels.Item(i).Level - 0.25 * afVolatility(oConfluentLevels.Item(i).EndRec), oConfluentLevels.Item(i).TouchCount)
                Next
            End If


            oPlot.PlotPriceMultiPolyLine(afValueLineX, afValueLineY, anBoxIndex, anValueLineNumPoints, anValueLineStyleIndex, nLineIndex1, _
                    anValueLineLineColor, anValueLineLineStyle, anValueLineLineWidth)
        End If
        ' Forces a full garbage collection and waits for finalizers before returning, so every
        ' call pays that pause.
        GC.Collect()
        GC.WaitForPendingFinalizers()
        Return True
    End Function

    ''' <summary>
    ''' Ages every monitored level by one boundary and stamps EndRec with this boundary when a level
    ''' first ages. It then drops levels aged nLookback or more and appends the new level. Example
    ''' with nLookback 3: a level added at boundary A reaches counter 3 at boundary D and is removed
    ''' there.
    ''' </summary>
    Private Function UpdateMonitoredLevels(fLevel As Single, nRec As Integer, nLookback As Integer, fCushion As Single, _
                                            ByRef oMonitoredLevels As List(Of MonitoredLevel)) As Boolean
        Dim i As Integer
        Dim oMonitoredLevel As MonitoredLevel
        For j As Integer = 0 To oMonitoredLevels.Count - 1
            oMonitoredLevels(j).ExpirationCounter += 1
            If oMonitoredLevels(j).ExpirationCounter = 1 Then
                oMonitoredLevels(j).EndRec = nRec
            End If
        Next
        ' The index advances only when nothing was removed, so the item shifted into place is not
        ' skipped.
        Do While i < oMonitoredLevels.Count
            If oMonitoredLevels(i).ExpirationCounter >= nLookback Then
                oMonitoredLevels.RemoveAt(i)
            Else
                i += 1
            End If
        Loop

        oMonitoredLevel = New MonitoredLevel
        oMonitoredLevel.Level = fLevel
        oMonitoredLevel.StartRec = nRec
        oMonitoredLevel.EndRec = 0
        oMonitoredLevel.ExpirationCounter = 0
        ' A zero cushion falls back to 1% of the level, e.g. 2.5 for a level of 250.
        oMonitoredLevel.Cushion = IIf(fCushion = 0, 0.01 * fLevel, fCushion)
        oMonitoredLevels.Add(oMonitoredLevel)
        Return True
    End Function

    ''' <summary>
    ''' Ages every live confluence by one boundary. Those whose counter exceeds nTimetoExpiration
    ''' get EndRec stamped with this boundary and move to oExpiredLevels; for example, expiration 5
    ''' retires a confluence at counter 6. ParseLevelsforConfluence can lower a confluence's counter
    ''' on each touch, which keeps it alive longer.
    ''' </summary>
    Private Function UpdateExpiringConfluence(nRec As Integer, ByRef oConfluenceLevels As List(Of ConfluenceLevel), ByRef _
                               oExpiredLevels As List(Of ConfluenceLevel), nTimetoExpiration As Integer) As Boolean
        Dim i As Integer
        ' Same remove-or-advance pattern as the monitored-level loop, so no confluence is skipped
        ' after a removal.
        Do While i < oConfluenceLevels.Count
            With oConfluenceLevels(i)
                .ExpirationCounter += 1
                If .ExpirationCounter > nTimetoExpiration Then
                    .EndRec = nRec
                    oExpiredLevels.Add(oConfluenceLevels(i))
                    oConfluenceLevels.RemoveAt(i)
                Else
                    i += 1
                End If
            End With
        Loop
        Return True
    End Function


    ''' <summary>
    ''' Makes two passes over the monitored levels. First, each level within an existing
    ''' confluence's cushion is absorbed by that confluence. Then any group of at least nMinLevels
    ''' nearby levels forms a new confluence at their average. Absorbed levels leave
    ''' oMonitoredLevels and go to oContributingLevels.
    ''' </summary>
    Private Function ParseLevelsforConfluence(nRec As Integer, nMinLevels As Integer, oMonitoredLevels As List(Of _
        MonitoredLevel), ByRef oConfluenceLevels As List(Of ConfluenceLevel), ByRef oContributingLevels As List(Of MonitoredLevel)) _
                              As Boolean
        Dim oMonitoredLevelAveraging As New List(Of MonitoredLevel)
        Dim fConfluence As Single
        Dim bFoundMatch As Boolean
        Dim i As Integer
        Dim fMaxCushion As Single
        Dim oConfluence As ConfluenceLevel

        ' The contributing list is rebuilt on each call, so it holds only the levels absorbed at
        ' this boundary.
        oContributingLevels.Clear()

        Do While i < oMonitoredLevels.Count
            bFoundMatch = False
            For j As Integer = 0 To oConfluenceLevels.Count - 1
                ' The comparison is strict: with a confluence at 100 and cushion 2, a level at
                ' 101.5 is absorbed but one at 102 is not. A touch moves EndRec to the level's
                ' StartRec, adds one touch, and lowers the confluence counter to the level's
                ' counter if that is smaller.
                If Math.Abs(oMonitoredLevels(i).Level - oConfluenceLevels(j).Level) < (oConfluenceLevels(j).Cushion) Then
                    oConfluenceLevels(j).EndRec = oMonitoredLevels(i).StartRec
                    oConfluenceLevels(j).ExpirationCounter = Math.Min(oConfluenceLevels(j).ExpirationCounter, oMonitoredLevels(i).ExpirationCounter)
                    oConfluenceLevels(j).TouchCount += 1
                    oContributingLevels.Add(oMonitoredLevels(i))
                    oMonitoredLevels.RemoveAt(i)
                    bFoundMatch = True
                    Exit For
                End If
            Next
            If Not bFoundMatch Then
                i += 1
            End If
        Loop

        'Check for confluent levels for new confluence locations.
        i = 0
        Do While i < oMonitoredLevels.Count
            oMonitoredLevelAveraging.Clear()
            bFoundMatch = False
            fConfluence = 0
            fMaxCushion = 0
            For j As Integer = 0 To oMonitoredLevels.Count - 1
                ' Group membership uses the i-th level's cushion and includes level i itself.
                ' Example: nMinLevels 3 and levels 100, 101, 103 and 100.5, each with cushion 2.
                ' Starting from 100, the matches are 100, 101 and 100.5, which average 100.5.
                If Math.Abs(oMonitoredLevels(i).Level - oMonitoredLevels(j).Level) < (oMonitoredLevels(i).Cushion) Then
                    oMonitoredLevelAveraging.Add(oMonitoredLevels(j))
                    fConfluence += oMonitoredLevels(j).Level
                    fMaxCushion = Math.Max(fMaxCushion, oMonitoredLevels(j).Cushion)
                    ' The group closes as soon as it reaches nMinLevels, so the average uses only
                    ' the first matches found in list order.
                    If oMonitoredLevelAveraging.Count >= nMinLevels Then
                        fConfluence = fConfluence / oMonitoredLevelAveraging.Count
                        oConfluence = New ConfluenceLevel
                        oConfluence.Level = fConfluence
                        ' The list keeps insertion order, so the first match is the oldest level
                        ' in the group and supplies the start bar and starting counter.
                        oConfluence.StartRec = oMonitoredLevelAveraging.Item(0).StartRec
                        oConfluence.ExpirationCounter = oMonitoredLevelAveraging.Item(0).ExpirationCounter
                        oConfluence.Cushion = fMaxCushion
                        oConfluence.ConfirmedRec = nRec
                        oConfluence.TouchCount = 0
                        ' Every level within the widest cushion of the average is absorbed,
                        ' including the ones just averaged. In the example, 100, 101 and 100.5 go,
                        ' giving touch count 3, while 103 stays because it is 2.5 away.
                        Dim k As Integer = 0
                        Do While k < oMonitoredLevels.Count
                            If Math.Abs(fConfluence - oMonitoredLevels(k).Level) < fMaxCushion Then
                                oConfluence.EndRec = oMonitoredLevels(k).StartRec
                                oConfluence.Cushion = Math.Max(oConfluence.Cushion, oMonitoredLevels(k).Cushion)
                                oConfluence.ExpirationCounter = Math.Min(oConfluence.ExpirationCounter, oMonitoredLevels(k).ExpirationCounter)
                                oConfluence.TouchCount += 1
                                oContributingLevels.Add(oMonitoredLevels(k))
                                oMonitoredLevels.RemoveAt(k)
                            Else
                                k += 1
                            End If
                        Loop
                        oConfluenceLevels.Add(oConfluence)
                        bFoundMatch = True
                        Exit For
                    End If
                End If
            Next

            ' After a new confluence forms the list has shrunk, so position i is checked again.
            If Not bFoundMatch Then
                i += 1
            End If
        Loop

        Return True

    End Function

    ''' <summary>
    ''' Recomputes the band from confluences confirmed at or before nRec: fUpper is the lowest level
    ''' above the close and fLower the highest level at or below it. Example: levels 95, 102 and 108
    ''' with a close of 100 give 102 and 95. With no level above, fUpper stays at LargestSingle;
    ''' with none below, fLower stays 0.
    ''' </summary>
    Private Function UpdateUpperLowerLevels(nRec As Integer, fClose As Single, ByRef fUpper As Single, ByRef fLower As Single, _
                    ByRef oConfluenceLevels As List(Of ConfluenceLevel)) As Boolean
        Dim i As Integer
        fUpper = LargestSingle
        fLower = 0

        For i = 0 To oConfluenceLevels.Count - 1
            If nRec >= oConfluenceLevels(i).ConfirmedRec Then
                If oConfluenceLevels(i).Level > fClose Then
                    fUpper = Math.Min(fUpper, oConfluenceLevels(i).Level)
                Else
                    fLower = Math.Max(fLower, oConfluenceLevels(i).Level)
                End If
            End If
        Next
        Return True

    End Function

    ''' <summary>
    ''' A level recorded at one boundary and watched for confluence until it ages out or is
    ''' absorbed.
    ''' </summary>
    Private Class MonitoredLevel
        Public StartRec As Integer
        ''' <summary>
        ''' Boundary bar at which the level first aged; 0 until then.
        ''' </summary>
        Public EndRec As Integer
        Public Level As Single
        ''' <summary>
        ''' Number of boundaries since the level was added.
        ''' </summary>
        Public ExpirationCounter As Integer
        ''' <summary>
        ''' Matching width for this level, taken from the volatility cushion or 1% of the level.
        ''' </summary>
        Public Cushion As Single
    End Class

    ''' <summary>
    ''' A price level formed by nearby monitored levels, tracked from its confirmation until it
    ''' expires.
    ''' </summary>
    Private Class ConfluenceLevel
        Public StartRec As Integer
        ''' <summary>
        ''' StartRec of the last absorbed level, or the bar at which the confluence expired.
        ''' </summary>
        Public EndRec As Integer
        ''' <summary>
        ''' Boundary bar at which the confluence was formed; the band ignores it before this bar.
        ''' </summary>
        Public ConfirmedRec As Integer
        Public Level As Single
        ''' <summary>
        ''' Aging counter, lowered to a touching level's counter on each touch.
        ''' </summary>
        Public ExpirationCounter As Integer
        Public Cushion As Single
        ''' <summary>
        ''' Number of monitored levels absorbed, printed on the chart.
        ''' </summary>
        Public TouchCount As Integer
    End Class

End Module
