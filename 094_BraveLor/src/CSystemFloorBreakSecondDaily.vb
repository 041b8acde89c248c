Imports System.Drawing
Imports CallaRo
Imports CallaRo.modBaseFunctions
''' <summary>
''' Breakout system on monthly floor pivots. Each calendar month's levels come from the previous
''' month's daily high, low and close, and a close that crosses S2 or R2 inside the month gives an
''' entry.
''' </summary>
Public Class CSystemFloorBreakSecondDaily
    Inherits CSystemBase
    ''' <summary>
    ''' GetRange measures from this bar and returns False while it is negative.
    ''' </summary>
    Protected mnPrevOpenBar As Integer = -1
    Private mnPrevOpenBarDaily As Integer = -1

    Public Sub New()

        Dim sDescription As String = "This system becomes active when todays range is X% tighter than yesterdays."
        Dim lnumSystemLines As Integer = 7
        Dim asLineLabel As String() = {"Support 1", "Support 2", "Resistance 1", "Resistance 2", "fP", "fB", "fT"}
        Dim alLineColor As Color() = {Color.Red, Color.Red, Color.Green, Color.Green, Color.Fuchsia, Color.Fuchsia, Color.Fuchsia}
        ' Seven line styles left at the enum's default value. The index order follows asLineLabel,
        ' and RunSignals draws only index 1 (S2) and index 3 (R2).
        Dim aenLineStyle As enuLineStyle() = New enuLineStyle(6) {}
        Dim anLineWidth As Short() = {1, 1, 1, 1, 1, 1, 1}
        Dim lnumParameters As Integer = 2
        Dim asParameterLabels As String() = {"Differential Percentage", "Use Differential Percentage"}
        Dim aenParameterTypes As enuParamType() = {enuParamType.Float, enuParamType.Bool}
        ' Parameter 1 is a Bool carried as a Single. 0 leaves the width filter off; any nonzero
        ' value becomes True when it is passed as UsePercent.
        Dim afParameterValues As Single() = {2.0, 0.0}
        Dim afParameterMinValues As Single() = {0.0, 0.0}
        Dim afParameterMaxValues As Single() = {100.0, -1}
        Dim afOptimizeMinValues As Single() = {0.0, -1}
        Dim afOptimizeMaxValues As Single() = {50.0, 0.0}
        Dim afOptimizeIncrement As Single() = {0.1, 1.0}
        Dim abCanOptimize As Boolean() = {False, False}

        InitializeSystem(enuSystemClass.BreakOut)
        InitializeDescription("Floor Daily Break 2nd Level", "Floor-Break 2nd-D", sDescription)
        InitializeDisplaySettings(lnumSystemLines, asLineLabel, alLineColor, aenLineStyle, anLineWidth)
        InitializeParameters(lnumParameters, asParameterLabels, aenParameterTypes, afParameterValues)
        InitializeParameterDisplaySettings(afParameterMinValues, afParameterMaxValues)
        InitializeOptimization(afOptimizeMinValues, afOptimizeMaxValues, afOptimizeIncrement, abCanOptimize)
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, _
                             ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        Call RunSignals(0, oDP.NumRec, oDP, ParameterValue(0), ParameterValue(1), oSignals, oIndicators, oPlot, True, _
                        manLineColor, manLineStyle, manLineWidth)
    End Sub

    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, _
                                      ByVal oSignals As Global.CallaRo.CSignalsBase, ByVal oIndicators As Global.CallaRo.CIndicatorLibBase)
        Call RunSignals(nStartRec, nEndRec, oDP, ParameterValue(0), ParameterValue(1), oSignals, oIndicators, Nothing, False, _
                        manLineColor, manLineStyle, manLineWidth)
    End Sub

    ''' <summary>
    ''' Fixed at 500 bars whatever the parameters are.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
        ' use this function to return the number of records needed to create a nonzero, non-missing point 
        ' on all system signals.
        Return 500
    End Function

    Private Sub RunSignals( _
               ByVal nStartRec As Integer, ByVal nEndRec As Integer, _
               ByVal oDP As Global.CallaRo.CNSDPBase, _
               ByVal Percent As Single, _
               ByVal UsePercent As Boolean, _
                ByVal oSignals As Global.CallaRo.CSignalsBase, _
                ByVal oIndicators As Global.CallaRo.CIndicatorLibBase, _
                ByVal oPlot As Global.CallaRo.CSystemPlotBase, _
                ByVal bPlot As Boolean, _
                ByVal anColor() As Integer, _
                ByVal anStyle() As enuLineStyle, _
                ByVal anWidth() As Short)
        ' On weekly bars a session is a whole calendar year, so monthly pivots do not apply and no
        ' signals are made.
        If oDP.Periodicity = enuPeriodicity.Weekly Then
            Exit Sub
        End If
        ' Sessions are found from bar dates, so periods that are not time based get no signals.
        If oDP.Period.TimeBased = False Then
            Exit Sub
        End If

        ' variables needed for call to Pivot Routine
        Dim fR1 As Single
        Dim fR2 As Single
        Dim fS1 As Single
        Dim fS2 As Single
        Dim fP As Single
        Dim fB As Single
        Dim fT As Single
        Dim nBar As Integer
        Dim nOpenBar As Integer
        Dim nEndBar As Integer
        Dim fPrevHigh As Single
        Dim fPrevLow As Single
        Dim fPrevClose As Single
        Dim fDiffTmp As Single
        Dim fPrevDiff As Single
        Dim bSeeded As Boolean
        Dim fTmp As Single


        ' create the plot and signals
        ' the long entry on the break of the high, you sell on the first Sell Setup
        ' the short entry on the break of the low, you cover on the first Buy setup
        mnPrevOpenBarDaily = -1  '  reset the first bar because data may have gapped
        ' A result of 0 is read as no earlier month open, and the first bar of the next month is
        ' used instead.
        nOpenBar = Me.FindLastOpenDaily(oDP, nStartRec)
        If nOpenBar = 0 Then
            nOpenBar = Me.FindSessionOpenDaily(oDP, nStartRec)
        End If

        ' Each pass handles one month, bars nOpenBar to nEndBar, with pivots from the previous
        ' calendar month of daily data. The body runs at least once, even for a one-bar range.
        Do
            ' keep iterating until the end of the data
            nEndBar = FindSessionEndDaily(oDP, nOpenBar)

            'get the range of the previous month for pivot caclulations
            If GetRangeDaily(oDP, nOpenBar, fPrevHigh, fPrevLow, fPrevClose) Then
                ' calculate the pivot numbers
                FloorPivotLevels(fPrevHigh, fPrevLow, fPrevClose, _
                    fR1, fR2, fS1, fS2, fP, fB, fT)
                ' Lines are drawn before the clamp below, so they span the whole month even when
                ' only part of it is in the requested range.
                If bPlot = True Then
                    oPlot.PlotPriceLineEx(nOpenBar, fS2, enuBarPos.yValue, nEndBar, fS2, CType(2, enuBarPos), _
                        anColor(1), anStyle(1), anWidth(1))
                    oPlot.PlotPriceLineEx(nOpenBar, fR2, enuBarPos.yValue, nEndBar, fR2, CType(2, enuBarPos), _
                    anColor(3), anStyle(3), anWidth(3))
                End If

                ' The clamp applies only to the signal scan, keeping it inside nStartRec to
                ' nEndRec: the scan starts one bar after nOpenBar.
                If nOpenBar < nStartRec Then nOpenBar = nStartRec - 1
                If nEndBar > nEndRec Then nEndBar = nEndRec

                ' put the FT and FB levels in order
                If fB > fT Then
                    fTmp = fT
                    fT = fB
                    fB = fTmp
                End If

                'compare the width between fT and fB with the one of the previous period
                If Not bSeeded AndAlso UsePercent Then
                    ' With the width filter on, the first month with a range only stores its
                    ' fT - fB width and gives no signals. The width equals |2*Close - High - Low| / 3. A month whose close
                    ' sits exactly at the middle of its range stores 0, which does not make the
                    ' next month the first again.
                    fPrevDiff = fT - fB
                    bSeeded = True
                Else
                    fDiffTmp = fPrevDiff
                    fPrevDiff = fT - fB
                    ' fDiffTmp is the last stored width; months where GetRangeDaily failed do not
                    ' update it. With the filter on, the new width must shrink by more than
                    ' Percent percent: a previous width of 4.0 with Percent 2 needs a width below
                    ' 3.92.
                    If UsePercent = False OrElse fPrevDiff < fDiffTmp - fDiffTmp / 100 * Percent Then
                        'create the signals for the period
                        For nBar = nOpenBar + 1 To nEndBar
                            ' Short Signal
                            If oDP.Close(nBar - 1) >= fS2 And oDP.Close(nBar) < fS2 Then
                                ' A cross needs the prior close at or beyond the level and the
                                ' current close strictly past it. S2 lies below R2 whenever High
                                ' >= Low, so only one branch can fire on a bar.
                                Call oSignals.AddSignal(enuSignals.EnterShortStop, nBar)
                                ' Long Signal
                            ElseIf oDP.Close(nBar - 1) <= fR2 And oDP.Close(nBar) > fR2 Then
                                Call oSignals.AddSignal(enuSignals.EnterLongStop, nBar)
                            End If
                        Next nBar
                    End If
                End If

            End If
            ' mark the open bar
            mnPrevOpenBarDaily = nOpenBar

            ' A month that starts at nEndRec or later ends the loop and is not scanned.
            nOpenBar = nEndBar + 1
        Loop Until nOpenBar >= nEndRec

    End Sub
    ''' <summary>
    ''' Returns the first bar of the session after the one that holds nStartRec. On daily bars a
    ''' session is a calendar month, on weekly bars a calendar year. A start past the data returns
    ''' NumRec - 1.
    ''' </summary>
    Protected Function FindSessionOpen(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer
        Dim lNewRec As Integer
        Dim dtStartTest As Date
        Dim dtOpenDate As Date

        ' returns the bar of the begining of the Trade Session
        ' for trading sessions that span 2 or more days, this function will return when the last session higan
        If oDP.NumRec <= 1 Then
            ' cannot do this with less that 2 bar of data
            Return 0
        End If

        If nStartRec < 0 Then
            nStartRec = 0
        ElseIf nStartRec >= oDP.NumRec Then
            Return oDP.NumRec - 1
        End If

        ' get the open time for the session by adjusting the date to handle Daily, Monthly, and Yearly
        dtStartTest = oDP.Date(nStartRec)
        Select Case oDP.Periodicity
            Case enuPeriodicity.Intraday
                dtStartTest = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeCloseDate(dtStartTest)
            Case enuPeriodicity.Daily
                dtStartTest = dtStartTest.Date  ' clear the time values
                ' Day 17 becomes day 1, then day 1 of the next month, then the last second of the
                ' current month, so NextTradeDate lands on the next month's first trading date.
                dtStartTest = dtStartTest.AddDays(-(dtStartTest.Day - 1))      ' move to first day of month
                dtStartTest = dtStartTest.AddMonths(1)      ' move to beginning of next month
                dtStartTest = dtStartTest.AddSeconds(-1)    ' move to end of current month
            Case enuPeriodicity.Weekly
                dtStartTest = dtStartTest.Date
                dtStartTest = dtStartTest.AddDays(-(dtStartTest.DayOfYear - 1))
                dtStartTest = dtStartTest.AddYears(1)
                dtStartTest = dtStartTest.AddSeconds(-1)    ' move to end of current year
        End Select

        ' get the next trade session
        dtOpenDate = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).NextTradeDate(dtStartTest)
        lNewRec = oDP.FindRecordByDate(dtOpenDate)

        ' If the found bar is dated before the open, step forward one bar. When that bar is
        ' already the last one, 0 is returned, and FindSessionEnd reads 0 as no later session.
        If oDP.Date(lNewRec) < dtOpenDate Then
            ' this should always be true
            If lNewRec = oDP.NumRec - 1 Then
                lNewRec = 0 ' the first open is record 0
            Else
                lNewRec = lNewRec + 1  ' increment to the next record
            End If
        End If

        Return lNewRec

    End Function

    ''' <summary>
    ''' Returns the first bar of the session that holds nStartRec, and 0 for a start at or before
    ''' the first bar.
    ''' </summary>
    Protected Function FindLastOpen(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer

        Dim lNewRec As Integer
        Dim dtStartTest As Date
        Dim dtCloseDate As Date

        ' returns the bar of the begining of the Trade Session
        ' for trading sessions that span 2 or more days, this function will return when the last session higan
        If oDP.NumRec <= 1 Then
            ' cannot do this with less that 2 bar of data
            Return 0
        ElseIf nStartRec <= 0 Then
            Return 0
        ElseIf nStartRec >= oDP.NumRec Then
            nStartRec = oDP.NumRec - 1
        End If

        ' get the open time for the session by adjusting the date to handle Monthly and Yearly
        dtStartTest = oDP.Date(nStartRec)

        Select Case oDP.Periodicity
            Case enuPeriodicity.Daily
                dtStartTest = dtStartTest.AddDays(-(dtStartTest.Day - 1))  ' set the date to the first day of the month
            Case enuPeriodicity.Weekly
                dtStartTest = dtStartTest.AddDays(-(dtStartTest.DayOfYear - 1))  ' set date to first day of the year
        End Select

        ' get the open of a trade session starting from the date passed in
        dtStartTest = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeOpenDate(dtStartTest)

        ' get the session close on any open date fall into the trade session even
        ' if the date is still in the previous session
        dtCloseDate = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).PrevTradeDate(dtStartTest)

        ' get the record prior to the MakeOpenDate
        lNewRec = oDP.FindRecordByDate(dtStartTest)

        ' OrElse keeps Date(-1) from being read, and -1 becomes 0. Otherwise a bar dated before
        ' the open moves forward to the first bar inside the session.
        If lNewRec < 0 OrElse dtStartTest > oDP.Date(lNewRec) Then   ' this should only happen if the first record is past the starttest date
            lNewRec = lNewRec + 1
        End If
        Return lNewRec
    End Function

    ''' <summary>
    ''' The last bar of a session is the bar before the next session's open. An open of 0 means none
    ''' was found, so the session runs to the last bar.
    ''' </summary>
    Protected Function FindSessionEnd(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer
        Dim n As Integer
        ' returns the last bar of the current target bar
        n = Me.FindSessionOpen(oDP, nStartRec)
        If n = 0 Then   ' if the open is record 0 then return the end of the data range
            n = oDP.NumRec - 1
        Else
            n = n - 1   ' return the bar prior to the open (end of the prior day)
        End If
        Return n

    End Function

    ''' <summary>
    ''' Needs mnPrevOpenBar set to the previous session's first bar. The range covers mnPrevOpenBar
    ''' through nStartBar - 1.
    ''' </summary>
    Protected Function GetRange(ByVal oDP As CNSDPBase, ByVal nStartBar As Integer, ByRef fHighestHigh As Single, ByRef fLowestLow As Single, ByRef fClose As Single) As Boolean
        ' returns the range of the session, it is expected that the start bar is the beginning of the session
        Dim afHigh As Single()
        Dim afLow As Single()

        ' gets the close and the low and high of the previous session
        nStartBar = nStartBar - 1
        If nStartBar < 0 Then
            Return False
        ElseIf mnPrevOpenBar < 0 Then
            ' no previous open bar is known yet
            Return False
        End If
        fClose = oDP.Close(nStartBar)
        ' ReDim takes an upper bound, so this holds nStartBar - mnPrevOpenBar + 1 bars; 5 and 2
        ' give 4 elements.
        ReDim afHigh(nStartBar - mnPrevOpenBar)
        ReDim afLow(nStartBar - mnPrevOpenBar)

        Array.Copy(oDP.ArrHigh(), mnPrevOpenBar, afHigh, 0, afHigh.Length)
        Array.Copy(oDP.ArrLow(), mnPrevOpenBar, afLow, 0, afLow.Length)
        ' Sorting the copies puts the highest high last and the lowest low first, and leaves the
        ' price arrays untouched.
        Array.Sort(afHigh)
        Array.Sort(afLow)
        If afHigh.Length = 0 Then Return False
        fHighestHigh = afHigh(afHigh.Length - 1)
        fLowestLow = afLow(0)
        Return True
    End Function
    ' Additional functions for the breaks of the 2nd level
    Public Function FindSessionOpenDaily(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer
        Dim lNewRec As Integer
        Dim dtStartTest As Date
        Dim dtOpenDate As Date

        ' returns the bar of the begining of the Trade Session
        ' for trading sessions that span 2 or more days, this function will return when the last session higan
        If oDP.NumRec <= 1 Then
            ' cannot do this with less that 2 bar of data
            Return 0
        End If

        If nStartRec < 0 Then
            nStartRec = 0
        ElseIf nStartRec >= oDP.NumRec Then
            Return oDP.NumRec - 1
        End If

        ' get the open time for the session by adjusting the date to handle Daily, Monthly, and Yearly
        dtStartTest = oDP.Date(nStartRec)
        Select Case oDP.Periodicity
            Case enuPeriodicity.Intraday
                dtStartTest = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeCloseDate(dtStartTest)
            Case enuPeriodicity.Daily
                dtStartTest = dtStartTest.Date  ' clear the time values
                dtStartTest = dtStartTest.AddDays(-(dtStartTest.Day - 1))      ' move to first day of month
                dtStartTest = dtStartTest.AddMonths(1)      ' move to beginning of next month
                dtStartTest = dtStartTest.AddSeconds(-1)    ' move to end of current month
            Case enuPeriodicity.Weekly
                dtStartTest = dtStartTest.Date
                dtStartTest = dtStartTest.AddDays(-(dtStartTest.DayOfYear - 1))
                dtStartTest = dtStartTest.AddYears(1)
                dtStartTest = dtStartTest.AddSeconds(-1)    ' move to end of current year
        End Select

        ' get the next trade session
        dtOpenDate = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).NextTradeDate(dtStartTest)
        lNewRec = oDP.FindRecordByDate(dtOpenDate)

        If oDP.Date(lNewRec) < dtOpenDate Then
            ' this should always be true
            If lNewRec = oDP.NumRec - 1 Then
                lNewRec = 0 ' the first open is record 0
            Else
                lNewRec = lNewRec + 1  ' increment to the next record
            End If
        End If

        Return lNewRec

    End Function

    Friend Function FindLastOpenDaily(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer

        Dim lNewRec As Integer
        Dim dtStartTest As Date
        Dim dtCloseDate As Date

        ' returns the bar of the begining of the Trade Session
        ' for trading sessions that span 2 or more days, this function will return when the last session higan
        If oDP.NumRec <= 1 Then
            ' cannot do this with less that 2 bar of data
            Return 0
        ElseIf nStartRec <= 0 Then
            Return 0
        ElseIf nStartRec >= oDP.NumRec Then
            nStartRec = oDP.NumRec - 1
        End If

        ' get the open time for the session by adjusting the date to handle Monthly and Yearly
        dtStartTest = oDP.Date(nStartRec)

        Select Case oDP.Periodicity
            Case enuPeriodicity.Daily
                dtStartTest = dtStartTest.AddDays(-(dtStartTest.Day - 1))  ' set the date to the first day of the month
            Case enuPeriodicity.Weekly
                dtStartTest = dtStartTest.AddDays(-(dtStartTest.DayOfYear - 1))  ' set date to first day of the year
        End Select

        ' get the open of a trade session starting from the date passed in
        dtStartTest = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeOpenDate(dtStartTest)

        ' get the session close on any open date fall into the trade session even
        ' if the date is still in the previous session
        dtCloseDate = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).PrevTradeDate(dtStartTest)

        ' get the record prior to the MakeOpenDate
        lNewRec = oDP.FindRecordByDate(dtStartTest)

        If lNewRec < 0 OrElse dtStartTest > oDP.Date(lNewRec) Then   ' this should only happen if the first record is past the starttest date
            lNewRec = lNewRec + 1
        End If
        Return lNewRec
    End Function

    ''' <summary>
    ''' As in FindSessionEnd, the month ends one bar before the next open. A start past the last
    ''' record keeps the last record as the end.
    ''' </summary>
    Public Function FindSessionEndDaily(ByVal oDP As CNSDPBase, ByVal nStartBar As Integer) As Integer
        Dim n As Integer
        ' returns the last bar of the current target bar
        n = Me.FindSessionOpen(oDP, nStartBar)
        If n = 0 Then   ' if the open is record 0 then return the end of the data range
            n = oDP.NumRec - 1
        ElseIf nStartBar < oDP.NumRec Then
            n = n - 1   ' return the bar prior to the open (end of the prior day)
        End If
        Return n

    End Function

    ''' <summary>
    ''' Reads the previous calendar month from a daily series obtained through GetDP, whatever the
    ''' chart periodicity. Returns False when that series, the bar date or either month boundary is
    ''' missing.
    ''' </summary>
    Public Function GetRangeDaily(ByVal oDP As CNSDPBase, ByVal nStartBar As Integer, ByRef fHighestHigh As Single, ByRef fLowestLow As Single, ByRef fClose As Single) As Boolean
        ' rturns the range of the previous month, it is expected that the start bar is the begining of the session
        Dim dtTmp As Date
        Dim dtTmp2 As Date
        Dim afHigh As Single()
        Dim afLow As Single()
        Dim oDP2 As CNSDPBase
        Dim nBarDaily As Integer

        oDP2 = oDP.GetDP(enuDPConfirmation.Intraday, enuPeriodicity.Daily, 1)
        ' gets the close and the low and high of the previous session
        dtTmp = oDP.Date(nStartBar).Date ' make date from time 0 so that whole day is effected
        ' A Date compared with Nothing tests for DateTime.MinValue.
        If dtTmp = Nothing Then Return False

        If oDP2 Is Nothing Then Return False

        ' For a bar on day 17 of a month, dtTmp ends as the last second of the previous month and
        ' dtTmp2 as the last second of the month before that.
        dtTmp = dtTmp.AddDays(-(dtTmp.Day - 1))  ' set date to the 1st day of the month
        dtTmp2 = dtTmp.AddMonths(-1)
        dtTmp = dtTmp.AddSeconds(-1) ' set the date to midnight of the previous day (end of last month)
        dtTmp2 = dtTmp2.AddSeconds(-1)
        ' find the daily bar on the date preceeding this bar
        nBarDaily = oDP2.FindRecordByDate(dtTmp)
        ' get the begining of the previous Combined (confirm TargetPeriod) session
        nBarDaily = Me.FindSessionOpen(oDP2, nBarDaily) - 1 ' go back to the last bar of the previous month
        If nBarDaily < 0 Then
            Return False
        Else
            nStartBar = oDP2.FindRecordByDate(dtTmp2)
            If nStartBar < 0 Then
                Return False
            Else
                ' First daily bar of the previous month, found from the bar at the end of the
                ' month before it.
                nStartBar = Me.FindSessionOpen(oDP2, nStartBar)

            End If
        End If
        ' get the close of that bar
        fClose = oDP2.Close(nBarDaily)

        ' Inclusive count, from the first to the last daily bar of the previous month.
        ReDim afHigh(nBarDaily - nStartBar)
        ReDim afLow(nBarDaily - nStartBar)

        Array.Copy(oDP2.ArrHigh(), nStartBar, afHigh, 0, afHigh.Length)
        Array.Copy(oDP2.ArrLow(), nStartBar, afLow, 0, afLow.Length)
        Array.Sort(afHigh)
        Array.Sort(afLow)
        If afHigh.Length = 0 Then Return False
        fHighestHigh = afHigh(afHigh.Length - 1)
        fLowestLow = afLow(0)
        Return True
    End Function

    ' overloaded pivot function to accomodate consolidated calculations for weekly, monthly, bars
    Protected Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, _
                                ByRef fR1 As Single, _
                                ByRef fR2 As Single, _
                                ByRef fR3 As Single, ByRef fR4 As Single, _
                                ByRef fS1 As Single, ByRef fS2 As Single, ByRef fS3 As Single, ByRef fS4 As Single, _
                                ByRef fP As Single, ByRef fB As Single, ByRef fT As Single)
        Dim fTmp As Single
        ' P is the typical price and B the midpoint of the range; T mirrors B around P, and the
        ' swap keeps fB <= fT. R2 and S2 sit one full range (High - Low) above and below P. For
        ' High 110, Low 90, Close 105: P 101.667, B 100, T 103.333, R1 113.333, S1 93.333, R2
        ' 121.667, S2 81.667, R3 133.333, S3 73.333, R4 141.667, S4 61.667.
        fP = (fHigh + fLow + fClose) / 3
        fB = (fHigh + fLow) / 2
        fT = fP - fB + fP
        If fB > fT Then
            ' swap the numbers
            fTmp = fT
            fT = fB
            fB = fTmp
        End If

        fR1 = 2 * fP - fLow
        fS1 = 2 * fP - fHigh
        fR2 = fP - fS1 + fR1
        fS2 = fP - (fR1 - fS1)
        fR3 = 2 * (fP - fLow) + fHigh
        fS3 = fLow - 2 * (fHigh - fP)
        fR4 = fR2 - fR1 + fR3
        fS4 = fS3 - (fS1 - fS2)

    End Sub

    ''' <summary>
    ''' Same calculation as the other overloads; only R1 to R3 and S1 to S3 are returned.
    ''' </summary>
    Protected Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, _
                            ByRef fR1 As Single, _
                            ByRef fR2 As Single, _
                            ByRef fR3 As Single, _
                            ByRef fS1 As Single, ByRef fS2 As Single, ByRef fS3 As Single)
        Dim fTmp As Single
        Dim fP As Single
        Dim fB As Single
        Dim fT As Single
        Dim fR4 As Single
        Dim fS4 As Single
        fP = (fHigh + fLow + fClose) / 3
        fB = (fHigh + fLow) / 2
        fT = fP - fB + fP
        If fB > fT Then
            ' swap the numbers
            fTmp = fT
            fT = fB
            fB = fTmp
        End If

        fR1 = 2 * fP - fLow
        fS1 = 2 * fP - fHigh
        fR2 = fP - fS1 + fR1
        fS2 = fP - (fR1 - fS1)
        fR3 = 2 * (fP - fLow) + fHigh
        fS3 = fLow - 2 * (fHigh - fP)
        fR4 = fR2 - fR1 + fR3
        fS4 = fS3 - (fS1 - fS2)

    End Sub
    
    ''' <summary>
    ''' Returns R1 to R4 and S1 to S4; the pivot and band values stay local.
    ''' </summary>
    Protected Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, _
                                ByRef fR1 As Single, _
                                ByRef fR2 As Single, _
                                ByRef fR3 As Single, ByRef fR4 As Single, _
                                ByRef fS1 As Single, ByRef fS2 As Single, ByRef fS3 As Single, ByRef fS4 As Single)
        Dim fP As Single
        Dim fB As Single
        Dim fT As Single
        Dim fTmp As Single
        fP = (fHigh + fLow + fClose) / 3
        fB = (fHigh + fLow) / 2
        fT = fP - fB + fP
        If fB > fT Then
            ' swap the numbers
            fTmp = fT
            fT = fB
            fB = fTmp
        End If

        fR1 = 2 * fP - fLow
        fS1 = 2 * fP - fHigh
        fR2 = fP - fS1 + fR1
        fS2 = fP - (fR1 - fS1)
        fR3 = 2 * (fP - fLow) + fHigh
        fS3 = fLow - 2 * (fHigh - fP)
        fR4 = fR2 - fR1 + fR3
        fS4 = fS3 - (fS1 - fS2)

    End Sub

    ''' <summary>
    ''' RunSignals calls this overload, which is chosen by its seven output arguments.
    ''' </summary>
    Protected Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, _
                            ByRef fR1 As Single, _
                            ByRef fR2 As Single, _
                            ByRef fS1 As Single, ByRef fS2 As Single, _
                            ByRef fP As Single, ByRef fB As Single, ByRef fT As Single)
        Dim fTmp As Single
        Dim fR3 As Single
        Dim fR4 As Single
        Dim fS3 As Single
        Dim fS4 As Single
        fP = (fHigh + fLow + fClose) / 3
        fB = (fHigh + fLow) / 2
        fT = fP - fB + fP
        If fB > fT Then
            ' swap the numbers
            fTmp = fT
            fT = fB
            fB = fTmp
        End If

        fR1 = 2 * fP - fLow
        fS1 = 2 * fP - fHigh
        fR2 = fP - fS1 + fR1
        fS2 = fP - (fR1 - fS1)
        fR3 = 2 * (fP - fLow) + fHigh
        fS3 = fLow - 2 * (fHigh - fP)
        fR4 = fR2 - fR1 + fR3
        fS4 = fS3 - (fS1 - fS2)

    End Sub
End Class
