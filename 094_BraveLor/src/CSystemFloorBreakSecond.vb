Imports System.Drawing

''' <summary>
''' Trades breaks of the second floor levels, S2 and R2. The levels come from the previous session
''' of the chart's own bars, found by FindSessionOpen. Only plot slots 1 and 3 are drawn.
''' </summary>
Public Class CSystemFloorBreakSecond
    Inherits CallaRo.CSystemBase

    ''' <summary>
    ''' The open bar of the previous session, read by GetRange. It stays -1 until RunSignals has
    ''' passed one session.
    ''' </summary>
    Private mnPrevOpenBar As Integer = -1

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

        ' ParameterValue(0) becomes Percent and ParameterValue(1) becomes UsePercent, so this
        ' order is fixed.
        astrParameterNames = New String() {"Differential Percentage", "Use Differential Percentage"}
        anParameterType = New CallaRo.enuParamType() {CallaRo.enuParamType.FLOAT, CallaRo.enuParamType.BOOLEAN}
        afParameterDefValue = New Single() {2.0, 0}
        ReDim afParameterValue(1)
        afParameterMaxValue = New Single() {100.0, -1}
        afParameterMinValue = New Single() {0.0, -1}
        afParameterIncrement = New Single() {50.0, 0}
        afParameterStep = New Single() {0.1, 1}
        ReDim abParameterCreateDim(1)

        InitializeSystem(CallaRo.enuSystemClass.BREAK)
        InitializeDescription("Floor Break 2nd Level", "Floor-Break 2nd", strDesc)
        InitializeDisplaySettings(7, astrPlotNames, anColor, anStyle, anWidth)
        InitializeParameters(2, astrParameterNames, anParameterType, afParameterDefValue)
        InitializeParameterDisplaySettings(afParameterValue, afParameterMaxValue)
        InitializeOptimization(afParameterMinValue, afParameterIncrement, afParameterStep, abParameterCreateDim)
    End Sub


    Public Overrides Sub CreatePlot(ByVal oDP As CallaRo.CNSDPBase, _
                                        ByVal oSignals As CallaRo.CSignalsBase, _
                                        ByVal oIndicators As CallaRo.CIndicatorLibBase, _
                                        ByVal oPlot As CallaRo.CSystemPlotBase)
        ' nEndRec is NumRec, one past the last index. Session ends from FindSessionEnd are clamped
        ' to it before the scan.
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

        ' Walks the chart session by session. In the first session mnPrevOpenBar is -1, so
        ' GetRange fails. With the width filter on, the second session only records its band
        ' width, and breaks of S2 and R2 can be signalled from the third session on.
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

        ' Reset so a previous run's open bar does not become this run's range start.
        mnPrevOpenBar = -1
        fPrevRange = 0 

        'Get the first open for the specified period:
        nOpenBar = FindLastOpen(oDP, nStartRec)

        'If there is no previous session open, need to use the begining of the
        'the first trade day on the chart:
        If (nOpenBar = 0) Then nOpenBar = FindSessionOpen(oDP, nStartRec)

        Do

            'Get the fist open after the default trade period after 'oDP.Date(nOpenBar):
            nSessionEnd = FindSessionEnd(oDP, nOpenBar)

            'Now get the range of the previous session:
            If (GetRange(oDP, nOpenBar, fHighestHigh, fLowestLow, fClose) = True) Then

                'Calculate the floor pivot levels:
                FloorPivotLevels(fHighestHigh, fLowestLow, fClose, _
                                    nR1, nR2, nS1, nS2, nP, nB, nT)

                'Plot the lines:
                If (bPlot = True) Then
                    ' Drawn across the full session, before the clamp to nStartRec..nEndRec below.
                    oPlot.PlotPriceLineEx(nOpenBar, nS2, CallaRo.enuBarPos.OPEN, nSessionEnd, nS2, CallaRo.enuBarPos.CLOSE, anColor(1), anStyle(1), anWidth(1))
                    oPlot.PlotPriceLineEx(nOpenBar, nR2, CallaRo.enuBarPos.OPEN, nSessionEnd, nR2, CallaRo.enuBarPos.CLOSE, anColor(3), anStyle(3), anWidth(3))
                End If

                'Add these lines to the signal database so that optimal exits 
                'and entries can be calculated:
                If (nOpenBar < nStartRec) Then nOpenBar = nStartRec
                If (nSessionEnd > nEndRec) Then nSessionEnd = nEndRec

                If nB > nT Then
                    nTmp = nT
                    nT = nB
                    nB = nTmp
                End If

                'Check for signals:
                If Not bSeeded AndAlso UsePercent Then
                    fPrevRange = nT - nB
                    bSeeded = True
                    GoTo NextBar
                Else
                    fRange = fPrevRange
                    fPrevRange = nT - nB
                    ' Band width is |2C - H - L| / 3 and must fall below fRange * (1 - Percent /
                    ' 100). For example, a previous width of 3.0 with Percent 10 gives 2.7, so
                    ' 2.69 passes.
                    If (UsePercent = False) OrElse (fPrevRange < fRange - (fRange / 100 * Percent)) Then
                        ' Starting after the open keeps nBar - 1 inside the session, so a cross on
                        ' the open bar is not checked.
                        For nBar = nOpenBar + 1 To nSessionEnd
                            ' A close at or above S2 must be followed by one below it. ElseIf
                            ' allows one signal per bar.
                            If (oDP.Close(nBar - 1) >= nS2) And (oDP.Close(nBar) < nS2) Then
                                'Mark as a sell signal:
                                oSignals.AddSignal(CallaRo.enuSignals.SELL, nBar)
                            ElseIf (oDP.Close(nBar - 1) <= nR2) And (oDP.Close(nBar) > nR2) Then
                                'Mark as a buy signal:
                                oSignals.AddSignal(CallaRo.enuSignals.BUY, nBar)
                            End If
                        Next nBar
                    End If
                End If
            End If
NextBar:
            ' Set even when GetRange failed, which lets the next session find its range. It holds
            ' the open after any clamp to nStartRec.
            mnPrevOpenBar = nOpenBar
            nOpenBar = nSessionEnd + 1

        Loop While (nOpenBar < nEndRec)

    End Sub

    'Find the session open for MIN/HOUR/DAY charts:
    Private Function FindSessionOpen(ByVal oDP As CallaRo.CNSDPBase, ByVal nStartRec As Integer) As Integer
        ' Returns the bar at or after the trade date that follows the end of nStartRec's period.
        ' Returns 0 when no such bar exists.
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
        ' Moves the date to the end of the current period before NextTradeDate. Daily bars go to
        ' the last second of the month and monthly bars to the last second of the year.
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

        ' The record found lies before the open, so this steps to the next bar. On the last bar, 0
        ' is returned to mean no later session.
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
    Private Function FindLastOpen(ByVal oDP As CallaRo.CNSDPBase, ByVal nStartRec As Integer) As Integer
        ' Returns the opening bar of the period holding nStartRec. A result of 0 makes RunSignals
        ' fall back to FindSessionOpen.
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
        ' A not-found result or a record dated before the open moves forward one bar.
        If (nOpenBar < 0) OrElse (dtOpen > oDP.Date(nOpenBar)) Then
            nOpenBar = nOpenBar + 1
        End If

        Return (nOpenBar)

    End Function

    'Finds the next session open:
    Private Function FindSessionEnd(ByVal oDP As CallaRo.CNSDPBase, ByVal nStartRec As Integer) As Integer
        Dim nEndRec As Integer

        nEndRec = FindSessionOpen(oDP, nStartRec)
        ' 0 means no next open, so the session runs to the last bar.
        If (nEndRec = 0) Then
            nEndRec = oDP.NumRec - 1
        Else
            nEndRec = nEndRec - 1
        End If
        Return (nEndRec)
    End Function

    ''' <summary>
    ''' Returns the highest high and lowest low over mnPrevOpenBar..nStartBar - 1, plus the close
    ''' just before nStartBar.
    ''' </summary>
    Private Function GetRange(ByVal oDP As CallaRo.CNSDPBase, ByVal nStartBar As Integer, ByRef fHighestHigh As Single, ByRef fLowestLow As Single, ByRef fClose As Single) As Boolean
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

        ' The separate sorts break the pairing of highs and lows by bar; only the extremes are
        ' used.
        Array.Sort(afHigh)
        Array.Sort(afLow)

        If afHigh.Length = 0 Then Return (False)
        fHighestHigh = afHigh(afHigh.Length - 1)
        fLowestLow = afLow(0)

        Return (True)
    End Function


    'Calculates all 7 levels.These levels are those used by metastock:
    Private Sub FloorPivotLevels(ByVal fHigh As Single, _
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

        ' fP is the average of high, low and close, fB is the midpoint and fT = 2fP - fB. The swap
        ' keeps fB <= fT.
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

    'Calculates all the 6 support and resistance levels:
    Private Sub FloorPivotLevels(ByVal fHigh As Single, _
                                ByVal fLow As Single, _
                                ByVal fClose As Single, _
                                ByRef fR1 As Single, _
                                ByRef fR2 As Single, _
                                ByRef fR3 As Single, _
                                ByRef fS1 As Single, _
                                ByRef fS2 As Single, _
                                ByRef fS3 As Single)
        ' Outputs only R1 to R3 and S1 to S3.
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
    Private Sub FloorPivotLevels(ByVal fHigh As Single, _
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
        ' Outputs only R1 to R4 and S1 to S4.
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
    Private Sub FloorPivotLevels(ByVal fHigh As Single, _
                                ByVal fLow As Single, _
                                ByVal fClose As Single, _
                                ByRef fR1 As Single, _
                                ByRef fR2 As Single, _
                                ByRef fS1 As Single, _
                                ByRef fS2 As Single, _
                                ByRef fP As Single, _
                                ByRef fB As Single, _
                                ByRef fT As Single)
        ' RunSignals uses this overload, with arguments matched by position: R1, R2, S1, S2, fP,
        ' fB, fT. Reordering them would swap the returned levels.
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
