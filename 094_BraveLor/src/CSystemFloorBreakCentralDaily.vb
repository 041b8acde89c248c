' Builds a trading system that takes a pivot band from monthly bars of a second data series and
' scans the chart session by session for breaks of that band. The constructor registers seven
' display lines and two parameters. CreatePlot and CreateSignals both hand off to RunSignals: the
' first covers the whole chart and plots, the second covers a requested range and does not.
' RunSignals finds sessions with FindLastOpenDaily, FindSessionOpenDaily and FindSessionEndDaily,
' reads high, low and close from GetRangeDaily, turns them into levels with FloorPivotLevels, and
' skips sessions whose band did not narrow enough.
Imports System.Drawing
Imports CallaRo

Public Class CSystemFloorBreakCentralDaily
  Inherits CSystemBase

  ''' <summary>
  ''' First bar of the range GetRange reads; while it is still -1, GetRange returns False. It is
  ''' Protected, so derived classes can set it.
  ''' </summary>
  Protected mnPrevOpenBar As Integer = -1
  ''' <summary>
  ''' Reset to -1 at the start of each RunSignals pass, then set to each session's first bar after
  ''' any clamp to nStartRec.
  ''' </summary>
  Private mnPrevOpenBarDaily As Integer = -1

  Public Sub New()
    Const cTXT01 As String = "This system becomes active when todays range is X% tighter than yesterdays."

    ' InitializeDisplaySettings is told there are 7 entries, so the names, colors, styles and
    ' widths each carry seven entries in the same order; this class draws only positions 4 to 6.
    Dim aTXT02() As String = {"Support 1", "Support 2", "Resistance 1", "Resistance 2", _
                              "fP", "fB", "fT"}

    Dim anCOLOR() As Color = {Color.Red, Color.Red, Color.Green, Color.Green, _
                              Color.Fuchsia, Color.Fuchsia, Color.Fuchsia}

    ' Upper bound 6 gives seven entries, each holding the enum's default value.
    Dim aanSTYLE(6) As enuLineStyle

    Dim anWIDTH() As Short = {1, 1, 1, 1, 1, 1, 1}

    Const cTXT04 = "Differential Percentage"
    Const cTXT05 = "Use Differential Percentage"
    ' The parameter arrays below are parallel: index 0 is the integer percentage, index 1 the
    ' switch for the width filter.
    Dim aTXT() As String = {cTXT04, cTXT05}

    Dim aeTYPE() As enuParamType = {enuParamType.ntInteger, enuParamType.ntBoolean}

    ' The filter is off by default because CreatePlot and CreateSignals turn 0 into False with
    ' Convert.ToBoolean; any nonzero value turns it on.
    Dim adDEFAULTVALUE() As Single = {2, 0}

    Dim aMIN(1) As Single

    Dim aMAX() As Single = {100, -1}

    Dim aSTART() As Single = {0, -1}

    Dim aSTEP() As Single = {50, 0}

    Dim acRES() As Single = {0.1F, 1}

    Dim abFLAG(1) As Boolean

    InitializeSystem(enuSystemClass.scBoth)

    InitializeDescription("Floor Daily Break Central", "Floor-Break-C-D", cTXT01)
    InitializeDisplaySettings(7, aTXT02, anCOLOR, aanSTYLE, anWIDTH)
    InitializeParameters(2, aTXT, aeTYPE, adDEFAULTVALUE)
    InitializeParameterDisplaySettings(aMIN, aMAX)
    InitializeOptimization(aSTART, aSTEP, acRES, abFLAG)
  End Sub

  Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
    ' Covers bars 0 to NumRec - 1 and draws the band; both parameters are read again on every
    ' call.
    RunSignals(0, oDP.NumRec - 1, oDP, ParameterValue(0), Convert.ToBoolean(ParameterValue(1)), oSignals, oIndicators, oPlot, True, manLineColor, manLineStyle, manLineWidth)
  End Sub

  Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
    ' Same pass as CreatePlot, limited to the requested bars and given no plot object, so bPlot
    ' has to stay False here.
    RunSignals(nStartRec, nEndRec, oDP, ParameterValue(0), Convert.ToBoolean(ParameterValue(1)), oSignals, oIndicators, Nothing, False, manLineColor, manLineStyle, manLineWidth)
  End Sub

  Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
    ' Fixed at 500 bars, whatever afMaxParam holds.
    Return 500

  End Function

#Region "Support Methods"
  ''' <summary>
  ''' Walks the chart session by session from the one holding nStartRec. With the width filter
  ''' on, the first session with a usable range only seeds fCurrRange, so signals start from the
  ''' next one.
  ''' </summary>
  Private Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal Percent As Single, ByVal UsePercent As Boolean, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean, ByVal anColor() As Integer, ByVal anStyle() As enuLineStyle, ByVal anWidth() As Short)
    ' Yearly charts and periods that are not time-based get no levels and no signals.
    If oDP.Periodicity = enuPeriodicity.Yearly Then Exit Sub
    If Not oDP.Period.TimeBased Then Exit Sub
    mnPrevOpenBarDaily = -1
    Dim fR1 As Single
    Dim fR2 As Single
    Dim fS1 As Single
    Dim fS2 As Single
    Dim fP As Single
    Dim fB As Single
    Dim fT As Single 'trade calculated Pivot Points
    Dim fV1 As Single
    Dim nSess As Integer

    Dim fCurrRange As Single
    Dim fPrevRange As Single
    Dim bSeeded As Boolean

    Dim fHigh As Single
    Dim fLow As Single
    Dim fClose As Single
    Dim nSessEnd As Integer

    ' Starts at the first bar of the session holding nStartRec. A result of 0 can come from a
    ' start of 0, a one-bar chart or a session that begins at bar 0, and each of these falls back
    ' to the next session's first bar, or to 0 when there is none.
    nSess = FindLastOpenDaily(oDP, nStartRec)
    If nSess = 0 Then nSess = FindSessionOpenDaily(oDP, nStartRec)

    Do
      ' The session ends one bar before the next open, or at the last bar when there is no later
      ' open.
      nSessEnd = FindSessionEndDaily(oDP, nSess)
      ' A session with no usable monthly range is skipped, but the loop still advances past it.
      If GetRangeDaily(oDP, nSess, fHigh, fLow, fClose) Then
        ' Example: high 110, low 90, close 106 give fP 102, fB 100 and fT 104, a band 4 wide, and
        ' R1 114, S1 94, R2 122, S2 82.
        FloorPivotLevels(fHigh, fLow, fClose, fR1, fR2, fS1, fS2, fP, fB, fT)
        If bPlot Then
          'Plot
          oPlot.PlotPriceLineEx(nSess, fP, enuBarPos.bpLeft, nSessEnd, fP, enuBarPos.bpRight, anColor(4), anStyle(4), anWidth(4))
          oPlot.PlotPriceLineEx(nSess, fB, enuBarPos.bpLeft, nSessEnd, fB, enuBarPos.bpRight, anColor(5), anStyle(5), anWidth(5))
          oPlot.PlotPriceLineEx(nSess, fT, enuBarPos.bpLeft, nSessEnd, fT, enuBarPos.bpRight, anColor(6), anStyle(6), anWidth(6))
        End If
        ' The clamp keeps signals inside the requested range. When nSessEnd is cut to nEndRec, the
        ' next start lies past it and the loop ends.
        If nSess < nStartRec Then nSess = nStartRec
        If nSessEnd > nEndRec Then nSessEnd = nEndRec
        If fB > fT Then
          fV1 = fT
          fT = fB
          fB = fV1
        End If
        ' With the filter on, the first session with a band only seeds its width. A band of zero
        ' width, with the close exactly at mid-range, does not seed again.
        If Not bSeeded AndAlso UsePercent Then
          fCurrRange = fT - fB
          bSeeded = True
        Else
          fPrevRange = fCurrRange
          fCurrRange = fT - fB
          ' Example: previous width 5.0 and Percent 2 give 5.0 - 5.0 / 100 * 2 = 4.9, so the band
          ' must be narrower than 4.9. With the filter off every session is tested.
          If Not UsePercent OrElse fCurrRange < fPrevRange - fPrevRange / 100 * Percent Then
            ' The rules are tested in order and the first match wins. A bar that dips below fP and
            ' closes above fT buys, and one that rises above fP and closes below fB sells short.
            ' From the session's second bar on, a close that jumps from below fB to above fT in
            ' one bar buys, and the reverse sells short.
            For i As Integer = nSess To nSessEnd
              If oDP.Low(i) < fP And oDP.Close(i) > fT Then
                oSignals.AddSignal(enuSignals.BuyAtPrice, i)
              ElseIf oDP.High(i) > fP And oDP.Close(i) < fB Then
                oSignals.AddSignal(enuSignals.SellShortAtPrice, i)
              ElseIf i > nSess And (oDP.Close(i - 1) < fB And oDP.Close(i) > fT) Then
                oSignals.AddSignal(enuSignals.BuyAtPrice, i)
              ElseIf i > nSess And (oDP.Close(i - 1) > fT And oDP.Close(i) < fB) Then
                oSignals.AddSignal(enuSignals.SellShortAtPrice, i)
              End If
            Next i
          End If
        End If
      End If
      mnPrevOpenBarDaily = nSess

      'Next session
      nSess = nSessEnd + 1
    Loop While nSess <= nEndRec
  End Sub

  ''' <summary>
  ''' Returns the first bar of the session after the one holding nStartRec. It returns 0 when there
  ''' is no later session or the chart has one bar or fewer, and callers read that 0 as "no later
  ''' open". A negative start counts as bar 0, and a start past the end gives the last bar.
  ''' </summary>
  Protected Function FindSessionOpen(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer
    Dim dDate As Date

    If oDP.NumRec <= 1 Then Return 0

    If nStartRec < 0 Then
      nStartRec = 0
    ElseIf nStartRec >= oDP.NumRec Then
      Return oDP.NumRec - 1
    End If

    dDate = oDP.Date(nStartRec)

    ' Moves dDate to the end of its period so that NextTradeDate lands in the following one.
    ' Intraday dates go to their session close. For monthly data, a bar on day 15 goes back 14
    ' days to day 1, forward one month, then back one second, to the last second of its own month.
    ' Weekly and daily dates stay as they are.
    Select Case oDP.Periodicity
      Case enuPeriodicity.Intraday
        dDate = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeCloseDate(dDate)
      Case enuPeriodicity.Weekly
      Case enuPeriodicity.Monthly
        dDate = dDate.Date
        dDate = dDate.AddDays(-(dDate.Day - 1))
        dDate = dDate.AddMonths(1)
        dDate = dDate.AddSeconds(-1)
      Case enuPeriodicity.Yearly
        dDate = dDate.Date
        dDate = dDate.AddDays(-(dDate.DayOfYear - 1))
        dDate = dDate.AddYears(1)
        dDate = dDate.AddSeconds(-1)
    End Select
    Dim d2 As Date = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).NextTradeDate(dDate)
    Dim i As Integer = oDP.FindRecordByDate(d2)
    ' If the record found is dated before d2, the next bar is taken; if that record is already the
    ' last bar, 0 is returned instead.
    If oDP.Date(i) < d2 Then
      If i = oDP.NumRec - 1 Then
        i = 0
      Else
        i += 1
      End If
    End If
    Return i
  End Function
  ''' <summary>
  ''' Returns the bar that opens the period holding nStartRec. Monthly dates move to day 1 of their
  ''' month and yearly dates to day 1 of their year, keeping the time of day, and MakeOpenDate then
  ''' gives d2. Starts of 0 or less, and charts of one bar or fewer, return 0.
  ''' </summary>
  Protected Function FindLastOpen(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer
    Dim dDate As Date

    If oDP.NumRec <= 1 Then Return 0

    If nStartRec <= 0 Then Return 0

    If nStartRec >= oDP.NumRec Then nStartRec = oDP.NumRec - 1
    dDate = oDP.Date(nStartRec)
    Select Case oDP.Periodicity
      Case enuPeriodicity.Weekly
      Case enuPeriodicity.Monthly
        dDate = dDate.AddDays(-(dDate.Day - 1))
      Case enuPeriodicity.Yearly
        dDate = dDate.AddDays(-(dDate.DayOfYear - 1))
    End Select
    Dim d2 As Date = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeOpenDate(dDate)
    Dim d1 As Date = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).PrevTradeDate(d2)
    Dim i As Integer = oDP.FindRecordByDate(d2)
    ' A negative index, or a record dated before d2, moves one bar forward.
    If i < 0 OrElse d2 > oDP.Date(i) Then i += 1
    Return i
  End Function

  ''' <summary>
  ''' Example: if the next session opens at bar 40, this one ends at bar 39. A 0 from
  ''' FindSessionOpen means there is no later open, so the session runs to the last bar.
  ''' </summary>
  Protected Function FindSessionEnd(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer
    Dim nLastOpenDate As Integer
    nLastOpenDate = FindSessionOpen(oDP, nStartRec)
    If nLastOpenDate = 0 Then
      Return oDP.NumRec - 1
    Else
      Return nLastOpenDate - 1
    End If
  End Function

  ''' <summary>
  ''' Gives the high and low of the bars from mnPrevOpenBar to nStartBar - 1, and the close of the
  ''' last of those bars. Example: mnPrevOpenBar 10 and nStartBar 20 copy bars 10 to 19, ten values,
  ''' and return the close of bar 19. The copies are sorted, so the last element is the highest high
  ''' and the first is the lowest low.
  ''' </summary>
  Protected Function GetRange(ByVal oDP As CNSDPBase, ByVal nStartBar As Integer, ByRef fHighestHigh As Single, ByRef fLowestLow As Single, ByRef fClose As Single) As Boolean
    Dim aHigh() As Single
    Dim aLow() As Single
    nStartBar -= 1
    If nStartBar < 0 Then Return False

    If mnPrevOpenBar < 0 Then Return False

    fClose = oDP.Close(nStartBar)
    ReDim aHigh(nStartBar - mnPrevOpenBar)
    ReDim aLow(nStartBar - mnPrevOpenBar)
    Array.Copy(oDP.ArrHigh, mnPrevOpenBar, aHigh, 0, aHigh.Length)
    Array.Copy(oDP.ArrLow, mnPrevOpenBar, aLow, 0, aLow.Length)
    Array.Sort(aHigh)
    Array.Sort(aLow)

    ' When mnPrevOpenBar equals nStartBar, the upper bound is -1, so the array is empty and the
    ' result is False.
    If aHigh.Length = 0 Then Return False

    fHighestHigh = aHigh(aHigh.Length - 1)
    fLowestLow = aLow(0)
    Return True
  End Function
  ''' <summary>
  ''' Same search as FindSessionOpen; RunSignals uses it to choose the first session when
  ''' FindLastOpenDaily gives 0.
  ''' </summary>
  Public Function FindSessionOpenDaily(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer
    Dim dDate As Date

    If oDP.NumRec <= 1 Then Return 0

    If nStartRec < 0 Then
      nStartRec = 0
    ElseIf nStartRec >= oDP.NumRec Then
      Return oDP.NumRec - 1
    End If

    dDate = oDP.Date(nStartRec)

    Select Case oDP.Periodicity
      Case enuPeriodicity.Intraday
        dDate = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeCloseDate(dDate)
      Case enuPeriodicity.Weekly
      Case enuPeriodicity.Monthly
        dDate = dDate.Date
        dDate = dDate.AddDays(-(dDate.Day - 1))
        dDate = dDate.AddMonths(1)
        dDate = dDate.AddSeconds(-1)
      Case enuPeriodicity.Yearly
        dDate = dDate.Date
        dDate = dDate.AddDays(-(dDate.DayOfYear - 1))
        dDate = dDate.AddYears(1)
        dDate = dDate.AddSeconds(-1)
    End Select
    Dim d2 As Date = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).NextTradeDate(dDate)
    Dim i As Integer = oDP.FindRecordByDate(d2)
    If oDP.Date(i) < d2 Then
      If i = oDP.NumRec - 1 Then
        i = 0
      Else
        i += 1
      End If
    End If
    Return i
  End Function
  ''' <summary>
  ''' Same search as FindLastOpen; RunSignals uses it to find the opening bar of the session holding
  ''' nStartRec.
  ''' </summary>
  Friend Function FindLastOpenDaily(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer
    Dim dDate As Date

    If oDP.NumRec <= 1 Then Return 0

    If nStartRec <= 0 Then Return 0

    If nStartRec >= oDP.NumRec Then nStartRec = oDP.NumRec - 1
    dDate = oDP.Date(nStartRec)
    Select Case oDP.Periodicity
      Case enuPeriodicity.Weekly
      Case enuPeriodicity.Monthly
        dDate = dDate.AddDays(-(dDate.Day - 1))
      Case enuPeriodicity.Yearly
        dDate = dDate.AddDays(-(dDate.DayOfYear - 1))
    End Select
    Dim d2 As Date = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeOpenDate(dDate)
    Dim d1 As Date = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).PrevTradeDate(d2)
    Dim i As Integer = oDP.FindRecordByDate(d2)
    If i < 0 OrElse d2 > oDP.Date(i) Then i += 1
    Return i
  End Function

  ''' <summary>
  ''' As in FindSessionEnd, the session ends one bar before the next open. A start past the last
  ''' bar keeps the last bar as the end.
  ''' </summary>
  Public Function FindSessionEndDaily(ByVal oDP As CNSDPBase, ByVal nStartBar As Integer) As Integer
    Dim nLastOpenDate As Integer
    nLastOpenDate = FindSessionOpen(oDP, nStartBar)
    If nLastOpenDate = 0 Then
      Return oDP.NumRec - 1
    ElseIf nStartBar < oDP.NumRec Then
      Return nLastOpenDate - 1
    End If
    Return nLastOpenDate
  End Function

  ''' <summary>
  ''' Takes high, low and close from a monthly series fetched with GetDP rather than from the chart,
  ''' so every chart bar in one month maps to the same window. The window runs from the open after
  ''' the record found for d2 up to the bar before the open after the record found for d1. fClose is
  ''' the close of that last bar.
  ''' </summary>
  Public Function GetRangeDaily(ByVal oDP As CNSDPBase, ByVal nStartBar As Integer, ByRef fHighestHigh As Single, ByRef fLowestLow As Single, ByRef fClose As Single) As Boolean
    Dim aHigh() As Single
    Dim aLow() As Single
    Dim oDD As CNSDPBase
    Dim d1 As Date
    Dim d2 As Date
    Dim nEndBar As Integer
    oDD = oDP.GetDP(enuDPConfirmation.Historical, enuPeriodicity.Monthly, 1)
    d1 = oDP.Date(nStartBar).Date
    ' A chart bar with no date, or no monthly series, gives no range.
    If d1 = Date.MinValue OrElse oDD Is Nothing Then Return False

    ' Example for a bar on day 15: d1 goes to day 1 of its month and d2 to day 1 of the month
    ' before. Taking one second off each makes them the last second of the previous month and of
    ' the month before that.
    d1 = d1.AddDays(-(d1.Day - 1))

    d2 = d1.AddMonths(-1)
    d1 = d1.AddSeconds(-1) 'In case that instPeriod = daily
    d2 = d2.AddSeconds(-1) 'In case that instPeriod = daily
    nStartBar = oDD.FindRecordByDate(d1)

    nStartBar = FindSessionOpen(oDD, nStartBar)
    nStartBar -= 1
    ' False when the window would end before the first monthly bar.
    If nStartBar < 0 Then Return False
    nEndBar = oDD.FindRecordByDate(d2)
    ' A negative index for d2 gives no range.
    If nEndBar < 0 Then Return False
    nEndBar = FindSessionOpen(oDD, nEndBar)

    fClose = oDD.Close(nStartBar)
    ReDim aHigh(nStartBar - nEndBar)
    ReDim aLow(nStartBar - nEndBar)
    Array.Copy(oDD.ArrHigh, nEndBar, aHigh, 0, aHigh.Length)
    Array.Copy(oDD.ArrLow, nEndBar, aLow, 0, aLow.Length)
    Array.Sort(aHigh)
    Array.Sort(aLow)
    ' A window that ends one bar before it starts has upper bound -1, so it is empty and the
    ' result is False.
    If aHigh.Length = 0 Then Return False
    fHighestHigh = aHigh(aHigh.Length - 1)
    fLowestLow = aLow(0)
    Return True
  End Function

  ''' <summary>
  ''' fP is the mean of high, low and close, fB is the mid-range, and fT mirrors fB about fP; the
  ''' swap keeps fB &lt;= fT. The band is two thirds of the distance between the close and
  ''' mid-range. R3 = 2(fP - low) + high and S3 = low - 2(high - fP). Example: 110, 90, 106 give R3
  ''' 134, S3 74, R4 142 and S4 62.
  ''' </summary>
  Protected Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByRef fR1 As Single, ByRef fR2 As Single, ByRef fR3 As Single, ByRef fR4 As Single, ByRef fS1 As Single, ByRef fS2 As Single, ByRef fS3 As Single, ByRef fS4 As Single, ByRef fP As Single, ByRef fB As Single, ByRef fT As Single)
    '-----------------------------------------------------
    'Purpose: Calculate Pivot Levels and Points
    '-----------------------------------------------------

    Dim fV1 As Single

    fP = (fHigh + fLow + fClose) / 3 '  Calculate pivot levels
    fB = (fHigh + fLow) / 2
    fT = fP - fB + fP
    If fB > fT Then ' new high and swap top-bottom
      fV1 = fT
      fT = fB
      fB = fV1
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
  ''' Returns only R1 to R3 and S1 to S3; fP, the band, R4 and S4 stay in locals.
  ''' </summary>
  Protected Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByRef fR1 As Single, ByRef fR2 As Single, ByRef fR3 As Single, ByRef fS1 As Single, ByRef fS2 As Single, ByRef fS3 As Single)
    '-----------------------------------------------------
    'Purpose: Calculate Pivot Levels
    '-----------------------------------------------------
    Dim fP As Single

    Dim fR4 As Single
    Dim fS4 As Single
    Dim fB As Single
    Dim fT As Single
    fP = (fHigh + fLow + fClose) / 3 '  Calculate pivot levels
    Dim fV1 As Single
    fB = (fHigh + fLow) / 2
    fT = fP - fB + fP
    If fB > fT Then ' new high and swap top-bottom
      fV1 = fT
      fT = fB
      fB = fV1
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
  ''' Returns R1 to R4 and S1 to S4; the band is worked out in fV1 and fV2 and stays local.
  ''' </summary>
  Protected Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByRef fR1 As Single, ByRef fR2 As Single, ByRef fR3 As Single, ByRef fR4 As Single, ByRef fS1 As Single, ByRef fS2 As Single, ByRef fS3 As Single, ByRef fS4 As Single)
    '-----------------------------------------------------
    'Purpose: Calculate Pivot Levels
    '-----------------------------------------------------
    Dim fP As Single

    fP = (fHigh + fLow + fClose) / 3 '  Calculate pivot levels
    Dim fV1, fV2 As Single

    fV2 = (fHigh + fLow) / 2
    fV1 = fP - fV2 + fP
    If fV2 > fV1 Then ' new high and swap top-bottom
      Dim fV3 As Single
      fV3 = fV1
      fV1 = fV2
      fV2 = fV3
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
  ''' This is the overload RunSignals calls. Since R1 - S1 equals high - low, R2 is fP plus the full
  ''' range and S2 is fP minus it.
  ''' </summary>
  Protected Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByRef fR1 As Single, ByRef fR2 As Single, ByRef fS1 As Single, ByRef fS2 As Single, ByRef fP As Single, ByRef fB As Single, ByRef fT As Single)
    '-----------------------------------------------------
    'Purpose: Calculate Pivot Levels and Points
    '-----------------------------------------------------

    Dim fV1 As Single

    fP = (fHigh + fLow + fClose) / 3 '  Calculate pivot levels
    fB = (fHigh + fLow) / 2

    fT = fP - fB + fP
    If fB > fT Then ' new high and swap top-bottom
      fV1 = fT
      fT = fB
      fB = fV1
    End If

    fR1 = 2 * fP - fLow
    fS1 = 2 * fP - fHigh
    fR2 = fP - fS1 + fR1
    fS2 = fP - (fR1 - fS1)

  End Sub
#End Region

End Class
