Imports System.Drawing

''' <summary>
''' Trades breaks of the first floor levels, S1 and R1. The levels come from the previous calendar
''' month of daily bars. Plot slots follow astrPlotNames, so only slots 0 (Support 1) and 2
''' (Resistance 1) are drawn here.
''' </summary>
Public Class CSystemFloorBreakFirstDaily
    Inherits CallaRo.CSystemBase

    ''' <summary>
    ''' GetRange reads this as the first bar of the previous session. While it is -1, GetRange
    ''' returns False.
    ''' </summary>
    Protected mnPrevOpenBar As Integer = -1
    ''' <summary>
    ''' RunSignals resets this to -1 at the start of each run and sets it to each session's open bar
    ''' as it advances.
    ''' </summary>
    Private mnPrevOpenBarDaily As Integer = -1

    Public Sub New()
        Dim strDesc As String
        Dim astrPlotNames() As String
        Dim anColor() As Color
        Dim anStyle() As CallaRo.enuLineStyle
        Dim anWidth() As Int16
        Dim astrParameterNames() As String
        Dim anParameterType() As CallaRo.enuParamType
        Dim afParameterDefValue() As Single
        Dim afParameterValue() As Single
        Dim afParameterMaxValue() As Single
        Dim afParameterMinValue() As Single
        Dim afParameterIncrement() As Single
        Dim afParameterStep() As Single
        Dim abParameterCreateDim() As Boolean

        strDesc = "This system becomes active when todays range is X% tighter than yesterdays."

        astrPlotNames = New String() {"Support 1", "Support 2", "Resistance 1", "Resistance 2", "fP", "fB", "fT"}
        anColor = New Color() {Color.Red, Color.Red, Color.Green, Color.Green, Color.Fuchsia, Color.Fuchsia, Color.Fuchsia}
        anStyle = New CallaRo.enuLineStyle() {0, 0, 0, 0, 0, 0, 0}
        anWidth = New Int16() {1, 1, 1, 1, 1, 1, 1}

        ' The order is fixed: RunSignals receives ParameterValue(0) as Percent and
        ' ParameterValue(1) as UsePercent.
        astrParameterNames = New String() {"Differential Percentage", "Use Differential Percentage"}
        anParameterType = New CallaRo.enuParamType() {CallaRo.enuParamType.FLOAT, CallaRo.enuParamType.BOOLEAN}
        ' The percentage defaults to 2, and the band test is off by default (0).
        afParameterDefValue = New Single() {2.0, 0}
        ReDim afParameterValue(1)
        afParameterMaxValue = New Single() {100.0, -1}
        afParameterMinValue = New Single() {0.0, -1}
        afParameterIncrement = New Single() {50.0, 0}
        afParameterStep = New Single() {0.1, 1}
        ReDim abParameterCreateDim(1)

        InitializeSystem(CallaRo.enuSystemClass.BREAK)
        InitializeDescription("Floor Daily Break 1st level", "Floor-Break 1st-D", strDesc)
        ' The count 7 must match the length of each of the four plot arrays above.
        InitializeDisplaySettings(7, astrPlotNames, anColor, anStyle, anWidth)
        InitializeParameters(2, astrParameterNames, anParameterType, afParameterDefValue)
        InitializeParameterDisplaySettings(afParameterValue, afParameterMaxValue)
        InitializeOptimization(afParameterMinValue, afParameterIncrement, afParameterStep, abParameterCreateDim)
    End Sub


    Public Overrides Sub CreatePlot(ByVal oDP As CallaRo.CNSDPBase, _
                                        ByVal oSignals As CallaRo.CSignalsBase, _
                                        ByVal oIndicators As CallaRo.CIndicatorLibBase, _
                                        ByVal oPlot As CallaRo.CSystemPlotBase)
        ' Runs over the whole chart and draws lines. nEndRec is NumRec, one past the last index,
        ' but FindSessionEndDaily never returns more than NumRec - 1.
        RunSignals(0, oDP.NumRec, oDP, ParameterValue(0), ParameterValue(1), oSignals, oIndicators, oPlot, True, manLineColor, manLineStyle, manLineWidth)
    End Sub

    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, _
                                        ByVal nEndRec As Integer, _
                                        ByVal oDP As CallaRo.CNSDPBase, _
                                        ByVal oSignals As CallaRo.CSignalsBase, _
                                        ByVal oIndicators As CallaRo.CIndicatorLibBase)
        RunSignals(nStartRec, nEndRec, oDP, ParameterValue(0), ParameterValue(1), oSignals, oIndicators, Nothing, False, manLineColor, manLineStyle, manLineWidth)
    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
        ' Fixed, whatever the parameter values.
        Return 500
    End Function

    'Run Signals:
    Private Sub RunSignals(ByVal nStartRec As Integer, _
                ByVal nEndRec As Integer, _
                ByVal oDP As CallaRo.CNSDPBase, _
                ByVal Percent As Single, _
                ByVal UsePercent As Boolean, _
                ByVal oSignals As CallaRo.CSignalsBase, _
                ByVal oIndicators As CallaRo.CIndicatorLibBase, _
                ByVal oPlot As CallaRo.CSystemPlotBase, _
                ByVal bPlot As Boolean, _
                ByVal anColor() As Integer, _
                ByVal anStyle() As CallaRo.enuLineStyle, _
                ByVal anWidth() As Short)

        ' Walks the chart one session at a time from nStartRec. For each session it builds pivot
        ' levels from the prior month's daily bars and draws S1 and R1. It then scans closes for
        ' breaks once the pivot band has narrowed enough. Monthly and non-time-based charts are
        ' left untouched.
        Dim nR1, nR2, nS1, nS2, nP, nB, nT As Single
        Dim nOpenBar As Integer
        Dim fHighestHigh, fLowestLow, fClose As Single
        Dim nSessionEnd As Integer
        Dim nBar As Integer
        Dim fPrevRange, fRange As Single
        Dim bSeeded As Boolean
        Dim nTmp As Single

        If oDP.Periodicity = CallaRo.enuPeriodicity.MONTHLY Then Exit Sub
        If oDP.Period.TimeBased = False Then Exit Sub

        ' Reset so an earlier run's state does not carry into this one.
        mnPrevOpenBarDaily = -1

        ' No band width is recorded yet, so the first session with a range only stores its width.
        fPrevRange = 0

        'Get the first open for the specified period:
        nOpenBar = FindLastOpenDaily(oDP, nStartRec)

        'If there is no previous session open, need to use the begining of the
        'the first trade day on the chart:
        If (nOpenBar = 0) Then nOpenBar = FindSessionOpenDaily(oDP, nStartRec)

        Do

            'Get the fist open after the default trade period after 'oDP.Date(nOpenBar):
            nSessionEnd = FindSessionEndDaily(oDP, nOpenBar)

            'Now get the range of the previous session:
            If (GetRangeDaily(oDP, nOpenBar, fHighestHigh, fLowestLow, fClose) = True) Then

                'Calculate the floor pivot levels:
                FloorPivotLevels(fHighestHigh, fLowestLow, fClose, _
                                    nR1, nR2, nS1, nS2, nP, nB, nT)

                'Plot the lines:
                If (bPlot = True) Then
                    ' Lines span the full session because they are drawn before the bounds are
                    ' clamped to the requested window below.
                    oPlot.PlotPriceLineEx(nOpenBar, nS1, CallaRo.enuBarPos.OPEN, nSessionEnd, nS1, CallaRo.enuBarPos.CLOSE, anColor(0), anStyle(0), anWidth(0))
                    oPlot.PlotPriceLineEx(nOpenBar, nR1, CallaRo.enuBarPos.OPEN, nSessionEnd, nR1, CallaRo.enuBarPos.CLOSE, anColor(2), anStyle(2), anWidth(2))
                End If

                'Add these lines to the signal database so that optimal exits 
                'and entries can be calculated:
                If (nOpenBar < nStartRec) Then nOpenBar = nStartRec - 1
                ' Clamping limits the scan to nStartRec..nEndRec. A clamped end also stops the
                ' loop, since the next open becomes nEndRec + 1.
                If (nSessionEnd > nEndRec) Then nSessionEnd = nEndRec

                ' Keeps nT - nB non-negative so that band widths compare as sizes.
                If nB > nT Then
                    nTmp = nT
                    nT = nB
                    nB = nTmp
                End If

                'Check for signals:
                If Not bSeeded AndAlso UsePercent Then
                    ' With the filter on, only the first session with a range seeds the width. A
                    ' zero-width band, where the close sits exactly at the midpoint of high and
                    ' low, does not seed it again.
                    fPrevRange = nT - nB
                    bSeeded = True
                    GoTo NextBar
                Else
                    fRange = fPrevRange
                    fPrevRange = nT - nB
                    ' Band width is |2C - H - L| / 3. It must shrink by more than Percent of the
                    ' previous width. For example, a previous width of 2.0 with Percent 2 gives a
                    ' limit of 1.96, so 1.95 passes and 1.96 does not. With UsePercent off, every
                    ' session is scanned.
                    If (UsePercent = False) OrElse (fPrevRange < fRange - (fRange / 100 * Percent)) Then
                        ' Starting one bar after the open keeps nBar - 1 inside the session. As a
                        ' result, a cross on the open bar itself, measured from the prior
                        ' session's close, is never signalled.
                        For nBar = nOpenBar + 1 To nSessionEnd
                            ' A close at or above S1 must be followed by a close below it. ElseIf
                            ' gives at most one signal per bar, with the sell checked first.
                            If (oDP.Close(nBar - 1) >= nS1) And (oDP.Close(nBar) < nS1) Then
                                'Mark as a sell signal:
                                oSignals.AddSignal(CallaRo.enuSignals.SELL, nBar)
                            ElseIf (oDP.Close(nBar - 1) <= nR1) And (oDP.Close(nBar) > nR1) Then
                                'Mark as a buy signal:
                                oSignals.AddSignal(CallaRo.enuSignals.BUY, nBar)
                            End If
                        Next nBar
                    End If
                End If
            End If
NextBar:
            ' Holds the open after any clamp to nStartRec - 1.
            mnPrevOpenBarDaily = nOpenBar
            nOpenBar = nSessionEnd + 1

        Loop While (nOpenBar < nEndRec)

    End Sub

    'Find the session open for MIN/HOUR/DAY charts:
    Protected Function FindSessionOpen(ByVal oDP As CallaRo.CNSDPBase, ByVal nStartRec As Integer) As Integer
        Dim nOpenBar As Integer
        Dim dtDate As DateTime
        Dim dtOpen As DateTime
        Dim dtPrevOpen As DateTime

        ' With one bar or none, this returns 0, which callers read as no open found.
        If (oDP.NumRec <= 1) Then Return (0)

        'Make sure we're in a valid range:
        If (nStartRec < 0) Then
            nStartRec = 0
        ElseIf (nStartRec >= oDP.NumRec) Then
            Return (oDP.NumRec - 1)
        End If

        'Get the date of the open bar:
        dtDate = oDP.Date(nStartRec)
        ' Moves the date to the end of the current period before NextTradeDate. Minute bars use
        ' MakeCloseDate. Daily bars go to the last second of the month: day 15 goes to day 1, then
        ' to the first of the next month, then one second back. Monthly bars go to the last second
        ' of the year. Other periodicities keep the bar's date.
        Select Case oDP.Periodicity
            Case CallaRo.enuPeriodicity.MINUTE    'Get the date of the first minute of the day or weekly time period:
                dtDate = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeCloseDate(dtDate)
            Case CallaRo.enuPeriodicity.DAILY    'Get the date of the first day of the monthly period if not weekly:
                dtDate = dtDate.Date
                dtDate = dtDate.AddDays(-(dtDate.Day - 1))
                dtDate = dtDate.AddMonths(1)
                dtDate = dtDate.AddSeconds(-1)
            Case CallaRo.enuPeriodicity.MONTHLY    'Get the date of the first day of the yearly period if not weekly:
                dtDate = dtDate.Date
                dtDate = dtDate.AddDays(-(dtDate.DayOfYear - 1))
                dtDate = dtDate.AddYears(1)
                dtDate = dtDate.AddSeconds(-1)
        End Select
        'Get the date of the open bar:
        dtOpen = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).NextTradeDate(dtDate)

        nOpenBar = oDP.FindRecordByDate(dtOpen)

        ' The record found lies before the open, so the open is the next bar. If there is no next
        ' bar, 0 is returned to mean no later session on the chart.
        If (oDP.Date(nOpenBar) < dtOpen) Then
            If (nOpenBar = oDP.NumRec - 1) Then
                nOpenBar = 0
            Else
                nOpenBar = nOpenBar + 1
            End If
        End If

        Return (nOpenBar)

    End Function

    'Finds the bar that was the last open for the current period as defined by oDP.periodicity:
    Protected Function FindLastOpen(ByVal oDP As CallaRo.CNSDPBase, ByVal nStartRec As Integer) As Integer
        ' Returns the bar where the period holding nStartRec opened. It returns 0 when nStartRec
        ' <= 0 or the chart has at most one bar.
        Dim nOpenBar As Integer
        Dim dtDate As DateTime
        Dim dtOpen As DateTime
        Dim dtPrevOpen As DateTime

        If (oDP.NumRec <= 1) Then Return (0)

        If (nStartRec <= 0) Then Return (0)

        'Make sure we're in a valid range:
        If (nStartRec >= oDP.NumRec) Then nStartRec = oDP.NumRec - 1

        dtDate = oDP.Date(nStartRec)
        Select Case oDP.Periodicity
            Case CallaRo.enuPeriodicity.DAILY    'Get the date of the first day of the monthly period if not weekly:
                dtDate = dtDate.AddDays(-(dtDate.Day - 1))
            Case CallaRo.enuPeriodicity.MONTHLY    'Get the date of the first day of the yearly period if not weekly:
                dtDate = dtDate.AddDays(-(dtDate.DayOfYear - 1))
        End Select
        dtOpen = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeOpenDate(dtDate)
        dtPrevOpen = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).PrevTradeDate(dtOpen)

        nOpenBar = oDP.FindRecordByDate(dtOpen)
        ' A not-found result or a record dated before the open moves forward one bar, so -1
        ' becomes 0 and reads as no previous open.
        If (nOpenBar < 0) OrElse (dtOpen > oDP.Date(nOpenBar)) Then
            nOpenBar = nOpenBar + 1
        End If

        Return (nOpenBar)

    End Function

    'Finds the next session open:
    Protected Function FindSessionEnd(ByVal oDP As CallaRo.CNSDPBase, ByVal nStartRec As Integer) As Integer
        Dim nEndRec As Integer

        nEndRec = FindSessionOpen(oDP, nStartRec)
        ' 0 means no next open, so the session runs to the last bar. Otherwise it ends one bar
        ' before the next open.
        If (nEndRec = 0) Then
            nEndRec = oDP.NumRec - 1
        Else
            nEndRec = nEndRec - 1
        End If
        Return (nEndRec)
    End Function

    ''' <summary>
    ''' Covers bars mnPrevOpenBar through nStartBar - 1 inclusive, using the close of the bar just
    ''' before nStartBar. Returns False when nStartBar is 0 or mnPrevOpenBar is -1.
    ''' </summary>
    Protected Function GetRange(ByVal oDP As CallaRo.CNSDPBase, ByVal nStartBar As Integer, ByRef fHighestHigh As Single, ByRef fLowestLow As Single, ByRef fClose As Single) As Boolean
        'Find the prev bar that is the start of the session and its open
        'and then set the end date to be just before the next open:
        Dim afHigh(), afLow() As Single

        nStartBar = nStartBar - 1
        If (nStartBar < 0) Then Return (False)

        If (mnPrevOpenBar < 0) Then Return (False)

        fClose = oDP.Close(nStartBar)

        'Get the highes high and lowest low between:
        ReDim afHigh(nStartBar - mnPrevOpenBar)
        ReDim afLow(nStartBar - mnPrevOpenBar)

        Array.Copy(oDP.ArrHigh(), mnPrevOpenBar, afHigh, 0, afHigh.Length)
        Array.Copy(oDP.ArrLow(), mnPrevOpenBar, afLow, 0, afLow.Length)

        ' The highs and lows are sorted separately, so they no longer line up by bar; only the
        ' last high and the first low are used.
        Array.Sort(afHigh)
        Array.Sort(afLow)

        If afHigh.Length = 0 Then Return (False)
        fHighestHigh = afHigh(afHigh.Length - 1)
        fLowestLow = afLow(0)

        Return (True)
    End Function

    ''' <summary>
    ''' Same steps and results as FindSessionOpen.
    ''' </summary>
    Public Function FindSessionOpenDaily(ByVal oDP As CallaRo.CNSDPBase, ByVal nStartRec As Integer) As Integer
        Dim nOpenBar As Integer
        Dim dtDate As DateTime
        Dim dtOpen As DateTime
        Dim dtPrevOpen As DateTime

        If (oDP.NumRec <= 1) Then Return (0)

        'Make sure we're in a valid range:
        If (nStartRec < 0) Then
            nStartRec = 0
        ElseIf (nStartRec >= oDP.NumRec) Then
            Return (oDP.NumRec - 1)
        End If

        'Get the date of the open bar:
        dtDate = oDP.Date(nStartRec)
        Select Case oDP.Periodicity
            Case CallaRo.enuPeriodicity.MINUTE    'Get the date of the first minute of the day or weekly time period:
                dtDate = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeCloseDate(dtDate)
            Case CallaRo.enuPeriodicity.DAILY    'Get the date of the first day of the monthly period if not weekly:
                dtDate = dtDate.Date
                dtDate = dtDate.AddDays(-(dtDate.Day - 1))
                dtDate = dtDate.AddMonths(1)
                dtDate = dtDate.AddSeconds(-1)
            Case CallaRo.enuPeriodicity.MONTHLY    'Get the date of the first day of the yearly period if not weekly:
                dtDate = dtDate.Date
                dtDate = dtDate.AddDays(-(dtDate.DayOfYear - 1))
                dtDate = dtDate.AddYears(1)
                dtDate = dtDate.AddSeconds(-1)
        End Select
        'Get the date of the open bar:
        dtOpen = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).NextTradeDate(dtDate)

        nOpenBar = oDP.FindRecordByDate(dtOpen)

        If (oDP.Date(nOpenBar) < dtOpen) Then
            If (nOpenBar = oDP.NumRec - 1) Then
                nOpenBar = 0
            Else
                nOpenBar = nOpenBar + 1
            End If
        End If

        Return (nOpenBar)

    End Function

    ''' <summary>
    ''' Same steps and results as FindLastOpen.
    ''' </summary>
    Friend Function FindLastOpenDaily(ByVal oDP As CallaRo.CNSDPBase, ByVal nStartRec As Integer) As Integer
        Dim nOpenBar As Integer
        Dim dtDate As DateTime
        Dim dtOpen As DateTime
        Dim dtPrevOpen As DateTime

        If (oDP.NumRec <= 1) Then Return (0)

        If (nStartRec <= 0) Then Return (0)

        'Make sure we're in a valid range:
        If (nStartRec >= oDP.NumRec) Then nStartRec = oDP.NumRec - 1

        dtDate = oDP.Date(nStartRec)
        Select Case oDP.Periodicity
            Case CallaRo.enuPeriodicity.DAILY    'Get the date of the first day of the monthly period if not weekly:
                dtDate = dtDate.AddDays(-(dtDate.Day - 1))
            Case CallaRo.enuPeriodicity.MONTHLY    'Get the date of the first day of the yearly period if not weekly:
                dtDate = dtDate.AddDays(-(dtDate.DayOfYear - 1))
        End Select
        dtOpen = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeOpenDate(dtDate)
        dtPrevOpen = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).PrevTradeDate(dtOpen)

        nOpenBar = oDP.FindRecordByDate(dtOpen)
        If (nOpenBar < 0) OrElse (dtOpen > oDP.Date(nOpenBar)) Then
            nOpenBar = nOpenBar + 1
        End If

        Return (nOpenBar)

    End Function

    Public Function FindSessionEndDaily(ByVal oDP As CallaRo.CNSDPBase, ByVal nStartBar As Integer) As Integer
        Dim nEndBar As Integer

        ' As in FindSessionEnd, the session ends one bar before the next open. A start past the
        ' last bar keeps the last bar as the end.
        nEndBar = FindSessionOpen(oDP, nStartBar)
        If (nEndBar = 0) Then
            nEndBar = oDP.NumRec - 1
        ElseIf (nStartBar < oDP.NumRec) Then
            nEndBar = nEndBar - 1
        End If

        Return (nEndBar)

    End Function

    ''' <summary>
    ''' Reads the calendar month before the month of oDP.Date(nStartBar) from the daily series.
    ''' Returns the highest high, the lowest low and the close of that month's last daily bar.
    ''' Returns False with no daily series, a MinValue date, or a month bound that cannot be found.
    ''' </summary>
    Public Function GetRangeDaily(ByVal oDP As CallaRo.CNSDPBase, ByVal nStartBar As Integer, ByRef fHighestHigh As Single, ByRef fLowestLow As Single, ByRef fClose As Single) As Boolean
        Dim afHigh(), afLow() As Single
        Dim dtStart As DateTime
        Dim dtEnd As DateTime
        Dim nEndRec As Integer
        Dim oDP1 As CallaRo.CNSDPBase

        'Get the Daily dp:
        oDP1 = oDP.GetDP(CallaRo.enuDPConfirmation.UNCONFIRMED, CallaRo.enuPeriodicity.DAILY, 1)

        dtEnd = oDP.Date(nStartBar).Date
        If dtEnd = DateTime.MinValue OrElse (oDP1 Is Nothing) Then Return False

        'Get the start and end date for the previous month range:
        dtEnd = dtEnd.AddDays(-(dtEnd.Day - 1))
        dtStart = dtEnd.AddMonths(-1)
        dtEnd = dtEnd.AddSeconds(-1)

        dtStart = dtStart.AddSeconds(-1)

        nStartBar = oDP1.FindRecordByDate(dtEnd)
        ' The bar just before the open found after dtEnd. If FindSessionOpen returns 0, this gives
        ' -1 and the call returns False.
        nStartBar = FindSessionOpen(oDP1, nStartBar) - 1
        If (nStartBar < 0) Then Return (False)

        nEndRec = oDP1.FindRecordByDate(dtStart)
        If (nEndRec < 0) Then Return (False)
        nEndRec = FindSessionOpen(oDP1, nEndRec)

        fClose = oDP1.Close(nStartBar)

        'Get the highes high and lowest low between:
        ReDim afHigh(nStartBar - nEndRec)
        ReDim afLow(nStartBar - nEndRec)


        Array.Copy(oDP1.ArrHigh(), nEndRec, afHigh, 0, afHigh.Length)
        Array.Copy(oDP1.ArrLow(), nEndRec, afLow, 0, afLow.Length)

        Array.Sort(afHigh)
        Array.Sort(afLow)

        If afHigh.Length = 0 Then Return (False)
        fHighestHigh = afHigh(afHigh.Length - 1)
        fLowestLow = afLow(0)

        Return (True)
    End Function


    'Calculates all 7 levels.These levels are those used by metastock:
    Protected Sub FloorPivotLevels(ByVal fHigh As Single, _
                                ByVal fLow As Single, _
                                ByVal fClose As Single, _
                                ByRef fR1 As Single, _
                                ByRef fR2 As Single, _
                                ByRef fR3 As Single, _
                                ByRef fR4 As Single, _
                                ByRef fS1 As Single, _
                                ByRef fS2 As Single, _
                                ByRef fS3 As Single, _
                                ByRef fS4 As Single, _
                                ByRef fP As Single, _
                                ByRef fB As Single, _
                                ByRef fT As Single)

        ' fP is the average of high, low and close, and fB is the midpoint of high and low. fT
        ' mirrors fB around fP, and the swap keeps fB <= fT. With H 110, L 90, C 104: fP is
        ' 101.333, fB is 100 and fT is 102.667.
        fP = (fHigh + fLow + fClose) / 3

        fB = (fHigh + fLow) / 2
        fT = fP - fB + fP

        If fB > fT Then
            Dim nTmp As Single

            nTmp = fT
            fT = fB
            fB = nTmp
        End If

        ' For the same example, R1 is 112.667 and S1 is 92.667. R2 and S2 are fP ± (H - L):
        ' 121.333 and 81.333. R3 = H + 2(fP - L) = 132.667 and S3 = L - 2(H - fP) = 72.667. R4 =
        ' R3 + (H - fP) = 141.333 and S4 = S3 - (fP - L) = 61.333.
        fR1 = (2 * fP) - fLow
        fS1 = (2 * fP) - fHigh
        fR2 = fP - fS1 + fR1
        fS2 = fP - (fR1 - fS1)

        fR3 = 2 * (fP - fLow) + fHigh

        fS3 = fLow - 2 * (fHigh - fP)

        fR4 = ((fR2 - fR1) + fR3)
        fS4 = ((fS3 - (fS1 - fS2)))

    End Sub

    'Calculates all the 6 support and resistance levels:
    Protected Sub FloorPivotLevels(ByVal fHigh As Single, _
                                ByVal fLow As Single, _
                                ByVal fClose As Single, _
                                ByRef fR1 As Single, _
                                ByRef fR2 As Single, _
                                ByRef fR3 As Single, _
                                ByRef fS1 As Single, _
                                ByRef fS2 As Single, _
                                ByRef fS3 As Single)
        ' Returns only R1 to R3 and S1 to S3. The pivot, band and fourth levels stay local.
        Dim fP, fB, fT, fR4, fS4 As Single

        fP = (fHigh + fLow + fClose) / 3
        fB = (fHigh + fLow) / 2
        fT = fP - fB + fP

        If fB > fT Then
            Dim nTmp As Single

            nTmp = fT
            fT = fB
            fB = nTmp
        End If

        fR1 = (2 * fP) - fLow
        fS1 = (2 * fP) - fHigh
        fR2 = fP - fS1 + fR1
        fS2 = fP - (fR1 - fS1)

        fR3 = 2 * (fP - fLow) + fHigh

        fS3 = fLow - 2 * (fHigh - fP)

        fR4 = ((fR2 - fR1) + fR3)
        fS4 = fS3 - (fS1 - fS2)

    End Sub

    'Calculates the first 4 support and resistance levels:
    Protected Sub FloorPivotLevels(ByVal fHigh As Single, _
                                ByVal fLow As Single, _
                                ByVal fClose As Single, _
                                ByRef fR1 As Single, _
                                ByRef fR2 As Single, _
                                ByRef fR3 As Single, _
                                ByRef fR4 As Single, _
                                ByRef fS1 As Single, _
                                ByRef fS2 As Single, _
                                ByRef fS3 As Single, _
                                ByRef fS4 As Single)
        ' Returns only R1 to R4 and S1 to S4. The pivot and band stay local.
        Dim fP, fB, fT As Single

        fP = (fHigh + fLow + fClose) / 3
        fB = (fHigh + fLow) / 2
        fT = fP - fB + fP

        If fB > fT Then
            Dim nTmp As Single

            nTmp = fT
            fT = fB
            fB = nTmp
        End If

        fR1 = (2 * fP) - fLow
        fS1 = (2 * fP) - fHigh
        fR2 = fP - fS1 + fR1
        fS2 = fP - (fR1 - fS1)

        fR3 = 2 * (fP - fLow) + fHigh

        fS3 = fLow - 2 * (fHigh - fP)

        fR4 = ((fR2 - fR1) + fR3)
        fS4 = ((fS3 - (fS1 - fS2)))

    End Sub

    'Calculates all 6 levels.These levels are those used by metastock:
    Protected Sub FloorPivotLevels(ByVal fHigh As Single, _
                                ByVal fLow As Single, _
                                ByVal fClose As Single, _
                                ByRef fR1 As Single, _
                                ByRef fR2 As Single, _
                                ByRef fS1 As Single, _
                                ByRef fS2 As Single, _
                                ByRef fP As Single, _
                                ByRef fB As Single, _
                                ByRef fT As Single)
        ' RunSignals uses this overload. Its arguments bind by position: R1, R2, S1, S2, then fP,
        ' fB, fT. The call passes nR1, nR2, nS1, nS2, nP, nB, nT in that order, so reordering
        ' these parameters would swap the returned levels. All arithmetic is in Single.
        Dim fR3, fR4, fS3, fS4 As Single

        fP = (fHigh + fLow + fClose) / 3

        fB = (fHigh + fLow) / 2
        fT = fP - fB + fP

        If fB > fT Then
            Dim nTmp As Single

            nTmp = fT
            fT = fB
            fB = nTmp
        End If

        fR1 = (2 * fP) - fLow
        fS1 = (2 * fP) - fHigh
        fR2 = fP - fS1 + fR1
        fS2 = fP - (fR1 - fS1)

        fR3 = 2 * (fP - fLow) + fHigh

        fS3 = fLow - 2 * (fHigh - fP)

        fR4 = ((fR2 - fR1) + fR3)
        fS4 = ((fS3 - (fS1 - fS2)))

    End Sub




End Class
