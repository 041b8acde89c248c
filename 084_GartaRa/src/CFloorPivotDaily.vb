' Draws and exports floor pivot levels for each chart session, computed from the high, low and
' close of the previous calendar month of daily bars. Plot and GetEntryFilterData walk the chart
' one session at a time. The session-boundary helpers give each session's bar range, GetRangeDaily
' pulls the prior month's range from a daily series, and FloorPivotLevels turns that range into P,
' B, T and four resistance and four support levels. Plot draws the levels chosen by the first
' parameter as horizontal lines across the session, while GetEntryFilterData copies one chosen
' level into per-bar arrays. Both methods return early on empty or non-time-based data.
Imports System.Drawing
Imports CallaRo

Public Class CFloorPivotDaily
  Inherits CIndicatorBase

  ''' <summary>
  ''' First bar of the previous session. GetRange reads it as the start of its high/low window and
  ''' returns False while it is negative; Plot sets it in its -1 branch and GetEntryFilterData
  ''' resets it to -1.
  ''' </summary>
  Protected mnPrevOpenBar As Integer = -1
  ''' <summary>
  ''' Open bar of the last session handled by the Plot and GetEntryFilterData loops; Plot resets it
  ''' to -1 before looping.
  ''' </summary>
  Private mnPrevOpenBarDaily As Integer = -1

  ''' <summary>
  ''' Level codes match the 'Show Level' list values in the constructor: positive codes are on the
  ''' resistance side, negative codes on the support side, and AllLevels (6) selects every level in
  ''' CheckFloorLevel.
  ''' </summary>
  Protected Enum enuFloorPivotLevel
    AllLevels = 6
    CenterPivot = 0
    BottomPivot = -1
    TopPivot = 1
    ResistLevel1 = 2
    ResistLevel2 = 3
    ResistLevel3 = 4
    ResistLevel4 = 5
    SupportLevel1 = -2
    SupportLevel2 = -3
    SupportLevel3 = -4
    SupportLevel4 = -5
  End Enum

  ''' <summary>
  ''' Registers eleven plot lines and two parameters, a level list and a Boolean. The order of the
  ''' plot lines (R1–R4, S1–S4, P, B, T) is the index each Plot call uses for color, style and
  ''' width.
  ''' </summary>
  Public Sub New()
    MyBase.New()

    Dim s As String
    Dim asPlotLines() As String
    Dim acolPlotLines() As color
    Dim anLineStyle() As enuLineStyle

    Dim anLineWidth() As Short

    Dim asParamList() As String
    Dim anParamType() As enuParamType
    Dim afDefault() As Single
    Dim afLowerLimit() As Single
    Dim afUpperLimit() As Single

    Dim afOptStep() As Single
    Dim abOptUse() As Boolean
    Dim afScaleLow() As Single
    Dim afScaleHigh() As Single
    Dim abScaleLog() As Boolean

    Dim anListSize() As Integer
    Dim anListValue()() As Integer
    Dim asList()() As String

    s = "Displays Floor Pivot levles."

    asPlotLines = {"R1", "R2", "R3", "R4", "S1", "S2", "S3", "S4", "P", "B", "T"}
    acolPlotLines = {color.Blue, color.Blue, color.Blue, color.Blue, color.Blue, color.Blue, color.Blue, color.Blue, color.Fuchsia, color.Fuchsia, color.Fuchsia}
    anLineStyle = {enuLineStyle.Solid, enuLineStyle.Solid, enuLineStyle.Solid, enuLineStyle.Solid, enuLineStyle.Solid, enuLineStyle.Solid, enuLineStyle.Solid, enuLineStyle.Solid, enuLineStyle.Solid, enuLineStyle.Solid, enuLineStyle.Solid}
    anLineWidth = {1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1}

    ' Show Level defaults to 6 (All Levels) and is limited to -5..6; Show Current Only defaults to
    ' 0.
    asParamList = {"Show Level", "Show Current Only"}
    anParamType = {enuParamType.List, enuParamType.Boolean}
    afDefault = {6, 0}
    afLowerLimit = {-5, 0}
    afUpperLimit = {6, 1}

    afOptStep = {1, 1}
    afScaleLow = New Single(1) {}
    afScaleHigh = {11, 1}
    abOptUse = {False, False}
    abScaleLog = {True, False}

    ReDim anListSize(1)
    anListSize(0) = 12
    anListSize(1) = 0

    ' The first list pairs each value with the label at the same position in asList, so 6 shows as
    ' All Levels and -5 as Support4; the second list holds empty entries for the Boolean
    ' parameter.
    anListValue = New Integer()() {New Integer() {6, 0, -1, 1, 2, 3, 4, 5, -2, -3, -4, -5}, New Integer(11) {}}
    asList = New String()() {New String() {"All Levels", "Center Pivot", "Bottom Pivot", "Top Pivot", "Resist1", "Resist2", "Resist3", "Resist4", "Support1", "Support2", "Support3", "Support4"}, New String() {"", "", "", "", "", "", "", "", "", "", "", ""}}

    InitializeIndicator(enuIndicatorType.Price)
    InitializeDescription("Floor Pivot Daily", "FloorPivD", s)
    InitializeDisplaySettings(11, asPlotLines, acolPlotLines, anLineStyle, anLineWidth)
    InitializeParameters(2, asParamList, anParamType, afDefault)
    InitializeParameterDisplaySettings(afScaleLow, afScaleHigh, abScaleLog, anListSize, anListValue, asList)
    InitializeOptimization(afLowerLimit, afUpperLimit, afOptStep, abOptUse)
  End Sub

  ''' <summary>
  ''' Rejects a Show Level outside -5..6 with an explanatory message. Otherwise it succeeds only if
  ''' the caller passed in an empty or Nothing description, because sErrorDescription is ByRef and
  ''' is not cleared here.
  ''' </summary>
  Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
    If mafParamValue(0) < -5 Or mafParamValue(0) > 6 Then
      sErrorDescription = "'Show Level' Field must be in:" + ControlChars.CrLf + ControlChars.Tab + "(0=Center Pivot, -1=Bottom Pivot, 1=Top Pivot" + ControlChars.CrLf + ControlChars.Tab + " 2=Resist1, 3=Resist2, 4=Resist3, 5=Resist4" + ControlChars.CrLf + ControlChars.Tab + "-2=Support1, -3=Support2, -4=Support3, -5=Support4)"
      Return False
    End If

    Return (sErrorDescription Is Nothing OrElse sErrorDescription = "")
  End Function

  ''' <summary>
  ''' Draws each selected level for every session from the start bar to the end of data, as a line
  ''' from the session's open bar center to its last bar's left edge. Sessions where GetRangeDaily
  ''' fails are skipped but still advance the loop.
  ''' </summary>
  Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
    Dim nLevels As enuFloorPivotLevel = CType(ParameterValue(0), enuFloorPivotLevel)
    If oDP.NumRec = 0 Then Return
    If oDP.Period.TimeBased = False Then Return
    mnPrevOpenBarDaily = -1


    Dim nSessionOpen, nSessionEnd As Integer
    ' A second parameter of -1 starts at the most recent session open, found from the last record,
    ' and stores the open before it in mnPrevOpenBar. Otherwise drawing starts at the first
    ' session boundary after bar 0, so earlier bars get no lines.
    If ParameterValue(1) = -1 Then
      nSessionOpen = FindLastOpenDaily(oDP, oDP.NumRec)
      mnPrevOpenBar = FindLastOpenDaily(oDP, nSessionOpen - 1)
    Else
      nSessionOpen = FindSessionOpenDaily(oDP, 0)
    End If

    Dim fPrevHigh, fPrevLow, fPrevClose As Single
    Dim fPrevR1, fPrevR2, fPrevR3, fPrevR4 As Single
    Dim fPrevS1, fPrevS2, fPrevS3, fPrevS4 As Single
    Dim fPrevP, fPrevB, fPrevT As Single

    Do
      ' nSessionEnd is the bar before the next session open, or the last record when there is no
      ' next open.
      nSessionEnd = FindSessionEndDaily(oDP, nSessionOpen)

      If GetRangeDaily(oDP, nSessionOpen, fPrevHigh, fPrevLow, fPrevClose) Then
        FloorPivotLevels(fPrevHigh, fPrevLow, fPrevClose, fPrevR1, fPrevR2, fPrevR3, fPrevR4, fPrevS1, fPrevS2, fPrevS3, fPrevS4, fPrevP, fPrevB, fPrevT)

        ' The color, style and width index follows the asPlotLines order: 0–3 are R1–R4, 4–7 are
        ' S1–S4, 8 is P, 9 is B and 10 is T.
        If CheckFloorLevel(nLevels, enuFloorPivotLevel.ResistLevel1) Then oPlot.PlotPriceLineEx(nSessionOpen, fPrevR1, enuBarPos.Center, nSessionEnd, fPrevR1, enuBarPos.LeftEdge, manLineColor(0), LineStyle(0), LineWidth(0))
        If CheckFloorLevel(nLevels, enuFloorPivotLevel.ResistLevel2) Then oPlot.PlotPriceLineEx(nSessionOpen, fPrevR2, enuBarPos.Center, nSessionEnd, fPrevR2, enuBarPos.LeftEdge, manLineColor(1), LineStyle(1), LineWidth(1))
        If CheckFloorLevel(nLevels, enuFloorPivotLevel.ResistLevel3) Then oPlot.PlotPriceLineEx(nSessionOpen, fPrevR3, enuBarPos.Center, nSessionEnd, fPrevR3, enuBarPos.LeftEdge, manLineColor(2), LineStyle(2), LineWidth(2))
        If CheckFloorLevel(nLevels, enuFloorPivotLevel.ResistLevel4) Then oPlot.PlotPriceLineEx(nSessionOpen, fPrevR4, enuBarPos.Center, nSessionEnd, fPrevR4, enuBarPos.LeftEdge, manLineColor(3), LineStyle(3), LineWidth(3))

        If CheckFloorLevel(nLevels, enuFloorPivotLevel.SupportLevel1) Then oPlot.PlotPriceLineEx(nSessionOpen, fPrevS1, enuBarPos.Center, nSessionEnd, fPrevS1, enuBarPos.LeftEdge, manLineColor(4), LineStyle(4), LineWidth(4))
        If CheckFloorLevel(nLevels, enuFloorPivotLevel.SupportLevel2) Then oPlot.PlotPriceLineEx(nSessionOpen, fPrevS2, enuBarPos.Center, nSessionEnd, fPrevS2, enuBarPos.LeftEdge, manLineColor(5), LineStyle(5), LineWidth(5))
        If CheckFloorLevel(nLevels, enuFloorPivotLevel.SupportLevel3) Then oPlot.PlotPriceLineEx(nSessionOpen, fPrevS3, enuBarPos.Center, nSessionEnd, fPrevS3, enuBarPos.LeftEdge, manLineColor(6), LineStyle(6), LineWidth(6))
        If CheckFloorLevel(nLevels, enuFloorPivotLevel.SupportLevel4) Then oPlot.PlotPriceLineEx(nSessionOpen, fPrevS4, enuBarPos.Center, nSessionEnd, fPrevS4, enuBarPos.LeftEdge, manLineColor(7), LineStyle(7), LineWidth(7))

        If CheckFloorLevel(nLevels, enuFloorPivotLevel.CenterPivot) Then oPlot.PlotPriceLineEx(nSessionOpen, fPrevP, enuBarPos.Center, nSessionEnd, fPrevP, enuBarPos.LeftEdge, manLineColor(8), LineStyle(8), LineWidth(8))
        If CheckFloorLevel(nLevels, enuFloorPivotLevel.BottomPivot) Then oPlot.PlotPriceLineEx(nSessionOpen, fPrevB, enuBarPos.Center, nSessionEnd, fPrevB, enuBarPos.LeftEdge, manLineColor(9), LineStyle(9), LineWidth(9))
        If CheckFloorLevel(nLevels, enuFloorPivotLevel.TopPivot) Then oPlot.PlotPriceLineEx(nSessionOpen, fPrevT, enuBarPos.Center, nSessionEnd, fPrevT, enuBarPos.LeftEdge, manLineColor(10), LineStyle(10), LineWidth(10))
      End If
      mnPrevOpenBarDaily = nSessionOpen
      ' Stepping past nSessionEnd ends the loop once a session reaches the last record.
      nSessionOpen = nSessionEnd + 1
    Loop While nSessionOpen < oDP.NumRec
  End Sub

  ''' <summary>
  ''' Fills both output arrays, one value per bar, with the single level that Show Level chooses for
  ''' each session. Bars before the first session open, and bars in sessions whose range lookup
  ''' fails, keep the 0 that ReDim leaves.
  ''' </summary>
  Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
    Dim nLevels As enuFloorPivotLevel = CType(ParameterValue(0), enuFloorPivotLevel)
    If oDP.NumRec = 0 Then Return Nothing
    If oDP.Period.TimeBased = False Then Return False
    ' The long and short arrays carry identical values, so callers are told not to treat them
    ' separately.
    bSeperateArrays = False

    ReDim afLongIndicator(oDP.NumRec - 1)
    ReDim afShortIndicator(oDP.NumRec - 1)

    mnPrevOpenBar = -1


    Dim nSessionOpen As Integer = FindSessionOpen(oDP, 0)
    Dim nSessionEnd As Integer

    Dim fCurrLevel As Single
    Dim i As Integer
    Dim fPrevHigh, fPrevLow, fPrevClose As Single
    Dim fPrevR1, fPrevR2, fPrevR3, fPrevR4 As Single
    Dim fPrevS1, fPrevS2, fPrevS3, fPrevS4 As Single
    Dim fPrevP, fPrevB, fPrevT As Single

    Do
      nSessionEnd = FindSessionEndDaily(oDP, nSessionOpen)

      If GetRangeDaily(oDP, nSessionOpen, fPrevHigh, fPrevLow, fPrevClose) Then
        FloorPivotLevels(fPrevHigh, fPrevLow, fPrevClose, fPrevR1, fPrevR2, fPrevR3, fPrevR4, fPrevS1, fPrevS2, fPrevS3, fPrevS4, fPrevP, fPrevB, fPrevT)

        For i = nSessionOpen To nSessionEnd
          ' AllLevels and any code not in the enum fall back to the center pivot P, because one
          ' array can hold only one level.
          Select Case nLevels
            Case enuFloorPivotLevel.AllLevels
              fCurrLevel = fPrevP
            Case enuFloorPivotLevel.CenterPivot
              fCurrLevel = fPrevP
            Case enuFloorPivotLevel.BottomPivot
              fCurrLevel = fPrevB
            Case enuFloorPivotLevel.TopPivot
              fCurrLevel = fPrevT
            Case enuFloorPivotLevel.ResistLevel1
              fCurrLevel = fPrevR1
            Case enuFloorPivotLevel.ResistLevel2
              fCurrLevel = fPrevR2
            Case enuFloorPivotLevel.ResistLevel3
              fCurrLevel = fPrevR3
            Case enuFloorPivotLevel.ResistLevel4
              fCurrLevel = fPrevR4

            Case enuFloorPivotLevel.SupportLevel1
              fCurrLevel = fPrevS1
            Case enuFloorPivotLevel.SupportLevel2
              fCurrLevel = fPrevS2
            Case enuFloorPivotLevel.SupportLevel3
              fCurrLevel = fPrevS3
            Case enuFloorPivotLevel.SupportLevel4
              fCurrLevel = fPrevS4
            Case Else
              fCurrLevel = fPrevP
          End Select

          afShortIndicator(i) = fCurrLevel
          afLongIndicator(i) = fCurrLevel
        Next
      End If
      mnPrevOpenBarDaily = nSessionOpen
      nSessionOpen = nSessionEnd + 1
    Loop While nSessionOpen < oDP.NumRec
    Return True
  End Function

  ''' <summary>
  ''' Timeframe, market vision and heatmap modes are all reported as unsupported.
  ''' </summary>
  Public Overrides ReadOnly Property SupportsTimeframe() As Boolean
    Get
      Return False
    End Get
  End Property

  Public Overrides ReadOnly Property SupportsMarketVision() As Boolean
    Get
      Return False
    End Get
  End Property

  Public Overrides ReadOnly Property SupportsHeatmap() As Boolean
    Get
      Return False
    End Get
  End Property


  ''' <summary>
  ''' True when the selected code is AllLevels or equals the level being tested; for example, a
  ''' selected 2 matches only ResistLevel1.
  ''' </summary>
  Protected Function CheckFloorLevel(ByVal nCurrLevel As enuFloorPivotLevel, ByVal nCheckLevel As enuFloorPivotLevel) As Boolean
    Return (nCurrLevel = enuFloorPivotLevel.AllLevels OrElse nCurrLevel = nCheckLevel)
  End Function

  ''' <summary>
  ''' Returns the first bar of the session after the one containing nStartRec. A session is the
  ''' trade period for intraday data, a calendar month for daily data and a calendar year for weekly
  ''' data. Returns 0 when no later bar exists, which FindSessionEnd and FindSessionEndDaily read as
  ''' a session running to the last record.
  ''' </summary>
  Protected Function FindSessionOpen(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer
    Dim nNextBar As Integer
    Dim dtNextSession As Date

    ' With zero or one record there is no later session. Starts below 0 are clamped to 0, and
    ' starts past the end return the last index.
    If oDP.NumRec <= 1 Then Return 0

    If nStartRec < 0 Then
      nStartRec = 0
    ElseIf nStartRec >= oDP.NumRec Then
      Return oDP.NumRec - 1
    End If

    dtNextSession = oDP.Date(nStartRec)
    Select Case oDP.Periodicity
      Case enuPeriodicity.Intraday
        dtNextSession = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeCloseDate(dtNextSession)

      ' Moves to the last second of the bar's month: day 17 becomes day 1, then day 1 of the next
      ' month, then one second before that.
      Case enuPeriodicity.Daily
        dtNextSession = dtNextSession.Date
        dtNextSession = dtNextSession.AddDays(-(dtNextSession.Day - 1))
        dtNextSession = dtNextSession.AddMonths(1)
        dtNextSession = dtNextSession.AddSeconds(-1)

      ' Same approach per year: back to the first day of the year, forward one year, then minus
      ' one second.
      Case enuPeriodicity.Weekly
        dtNextSession = dtNextSession.Date
        dtNextSession = dtNextSession.AddDays(-(dtNextSession.DayOfYear - 1))
        dtNextSession = dtNextSession.AddYears(1)
        dtNextSession = dtNextSession.AddSeconds(-1)
    End Select

    ' NextTradeDate gives the first trade time after that boundary. If FindRecordByDate's result
    ' lies before the target it is stepped forward one bar, and it wraps to 0 when that step would
    ' run past the last record.
    dtNextSession = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).NextTradeDate(dtNextSession)
    nNextBar = oDP.FindRecordByDate(dtNextSession)

    If oDP.Date(nNextBar) < dtNextSession Then
      If nNextBar = oDP.NumRec - 1 Then
        nNextBar = 0
      Else
        nNextBar += 1
      End If
    End If
    Return nNextBar

  End Function

  ''' <summary>
  ''' Finds the first bar at or after the open of the period containing nStartRec: the trade period
  ''' for intraday data, the first day of the month for daily data and the first day of the year for
  ''' weekly data. Returns 0 for tiny series or non-positive starts.
  ''' </summary>
  Protected Function FindLastOpen(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer
    Dim nNextBar As Integer
    Dim dtNextSession, dtPrevSession As Date

    If oDP.NumRec <= 1 Then Return 0
    If nStartRec <= 0 Then Return 0
    If nStartRec >= oDP.NumRec Then nStartRec = oDP.NumRec - 1


    dtNextSession = oDP.Date(nStartRec)
    Select Case oDP.Periodicity
      Case enuPeriodicity.Daily
        dtNextSession = dtNextSession.AddDays(-(dtNextSession.Day - 1))
      Case enuPeriodicity.Weekly
        dtNextSession = dtNextSession.AddDays(-(dtNextSession.DayOfYear - 1))
    End Select

    dtNextSession = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeOpenDate(dtNextSession)
    dtPrevSession = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).PrevTradeDate(dtNextSession)
    nNextBar = oDP.FindRecordByDate(dtNextSession)
    ' A -1 lookup, or a record earlier than the open date, is stepped to the next bar, so the
    ' result is the first bar at or after the open.
    If nNextBar < 0 OrElse dtNextSession > oDP.Date(nNextBar) Then nNextBar += 1
    Return nNextBar
  End Function

  ''' <summary>
  ''' Last bar of nStartRec's session: the bar before the next open, or the final record when
  ''' FindSessionOpen returns 0 to signal no next session.
  ''' </summary>
  Protected Function FindSessionEnd(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer
    Dim nNextOpen As Integer = FindSessionOpen(oDP, nStartRec)
    If nNextOpen = 0 Then
      nNextOpen = oDP.NumRec - 1
    Else
      nNextOpen -= 1
    End If
    Return nNextOpen
  End Function

  ''' <summary>
  ''' Returns the high, low and close of the bars from mnPrevOpenBar up to the bar before nStartBar,
  ''' and fails when nStartBar is 0 or mnPrevOpenBar is unset. A mnPrevOpenBar later than nStartBar
  ''' - 1 leaves no bars to read. Max and min come from sorting copies of the high and low slices
  ''' and reading the last and first entries.
  ''' </summary>
  Protected Function GetRange(ByVal oDP As CNSDPBase, ByVal nStartBar As Integer, ByRef fHighestHigh As Single, ByRef fLowestLow As Single, ByRef fClose As Single) As Boolean
    Dim afTemp() As Single


    nStartBar -= 1
    If nStartBar < 0 Then Return False
    If mnPrevOpenBar < 0 Then Return False

    fClose = oDP.Close(nStartBar)


    ReDim afTemp(nStartBar - mnPrevOpenBar)
    Array.Copy(oDP.ArrHigh, mnPrevOpenBar, afTemp, 0, afTemp.Length)
    Array.Sort(afTemp)
    fHighestHigh = afTemp(afTemp.Length - 1)

    ReDim afTemp(nStartBar - mnPrevOpenBar)
    Array.Copy(oDP.ArrLow, mnPrevOpenBar, afTemp, 0, afTemp.Length)
    Array.Sort(afTemp)
    fLowestLow = afTemp(0)
    Return True
  End Function

  ''' <summary>
  ''' Same session-boundary search as FindSessionOpen, including the wrap to 0 when no later bar
  ''' exists; Plot uses it to find its first session.
  ''' </summary>
  Public Function FindSessionOpenDaily(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer
    Dim nNextBar As Integer
    Dim dtNextSession As Date

    If oDP.NumRec <= 1 Then Return 0

    If nStartRec < 0 Then
      nStartRec = 0
    ElseIf nStartRec >= oDP.NumRec Then
      Return oDP.NumRec - 1
    End If

    dtNextSession = oDP.Date(nStartRec)
    Select Case oDP.Periodicity
      Case enuPeriodicity.Intraday
        dtNextSession = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeCloseDate(dtNextSession)

      Case enuPeriodicity.Daily
        dtNextSession = dtNextSession.Date
        dtNextSession = dtNextSession.AddDays(-(dtNextSession.Day - 1))
        dtNextSession = dtNextSession.AddMonths(1)
        dtNextSession = dtNextSession.AddSeconds(-1)

      Case enuPeriodicity.Weekly
        dtNextSession = dtNextSession.Date
        dtNextSession = dtNextSession.AddDays(-(dtNextSession.DayOfYear - 1))
        dtNextSession = dtNextSession.AddYears(1)
        dtNextSession = dtNextSession.AddSeconds(-1)
    End Select

    dtNextSession = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).NextTradeDate(dtNextSession)
    nNextBar = oDP.FindRecordByDate(dtNextSession)

    If oDP.Date(nNextBar) < dtNextSession Then
      If nNextBar = oDP.NumRec - 1 Then
        nNextBar = 0
      Else
        nNextBar += 1
      End If
    End If
    Return nNextBar
  End Function

  ''' <summary>
  ''' Same search as FindLastOpen. Plot calls it twice: first from NumRec for the latest session
  ''' open, then from the bar before that open for the previous one.
  ''' </summary>
  Friend Function FindLastOpenDaily(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer
    Dim nNextBar As Integer
    Dim dtNextSession, dtPrevSession As Date

    If oDP.NumRec <= 1 Then Return 0
    If nStartRec <= 0 Then Return 0
    If nStartRec >= oDP.NumRec Then nStartRec = oDP.NumRec - 1


    dtNextSession = oDP.Date(nStartRec)
    Select Case oDP.Periodicity
      Case enuPeriodicity.Daily
        dtNextSession = dtNextSession.AddDays(-(dtNextSession.Day - 1))
      Case enuPeriodicity.Weekly
        dtNextSession = dtNextSession.AddDays(-(dtNextSession.DayOfYear - 1))
    End Select

    dtNextSession = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeOpenDate(dtNextSession)
    dtPrevSession = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).PrevTradeDate(dtNextSession)
    nNextBar = oDP.FindRecordByDate(dtNextSession)
    If nNextBar < 0 OrElse dtNextSession > oDP.Date(nNextBar) Then nNextBar += 1
    Return nNextBar
  End Function

  ''' <summary>
  ''' Like FindSessionEnd, except that a next open equal to the last index is kept instead of
  ''' decremented, so the final record stays in the session. With 100 records, a next open of 0 or
  ''' 99 gives 99, while 40 gives 39.
  ''' </summary>
  Public Function FindSessionEndDaily(ByVal oDP As CNSDPBase, ByVal nStartBar As Integer) As Integer
    Dim nNextOpen As Integer = FindSessionOpen(oDP, nStartBar)
    If nNextOpen = 0 Then
      nNextOpen = oDP.NumRec - 1
    ElseIf nNextOpen <> oDP.NumRec - 1 Then
      nNextOpen -= 1
    End If
    Return nNextOpen
  End Function

  ''' <summary>
  ''' Uses a daily series rather than the chart's own bars for the range. It takes the date of
  ''' nStartBar, fetches the standard daily series, and returns the high, low and last close of the
  ''' daily bars in the calendar month before that date. Returns False when the date is the default
  ''' Date value, no daily series exists, or that month has no daily bars.
  ''' </summary>
  Public Function GetRangeDaily(ByVal oDP As CNSDPBase, ByVal nStartBar As Integer, ByRef fHighestHigh As Single, ByRef fLowestLow As Single, ByRef fClose As Single) As Boolean
    Dim oDPDaily As CNSDPBase
    Dim dtLast, dtStart As Date
    Dim nStart As Integer
    Dim afTemp() As Single

    oDPDaily = oDP.GetDP(enuDPConfirmation.Standard, enuPeriodicity.Daily, 1)
    dtLast = oDP.Date(nStartBar).Date
    If dtLast = Nothing OrElse oDPDaily Is Nothing Then Return False

    ' dtLast becomes the first day of the bar's month and dtStart the first day of the previous
    ' month; subtracting one second moves each to the last instant of the month before it.
    dtLast = dtLast.AddDays(-(dtLast.Day - 1))
    dtStart = dtLast.AddMonths(-1)

    dtLast = dtLast.AddSeconds(-1)


    dtStart = dtStart.AddSeconds(-1)
    ' On daily data FindSessionOpen jumps to the first bar of the month after the record found, so
    ' minus one gives the last bar of the previous month, whose close becomes fClose.
    nStartBar = oDPDaily.FindRecordByDate(dtLast)
    nStartBar = FindSessionOpen(oDPDaily, nStartBar) - 1
    If nStartBar < 0 Then Return False

    ' The record at the end of the month two months back, which FindSessionOpen pushes forward to
    ' the first bar of the previous month.
    nStart = oDPDaily.FindRecordByDate(dtStart)
    If nStart < 0 Then Return False
    nStart = FindSessionOpen(oDPDaily, nStart)

    ' fClose is written before the empty-window check, so a False return can still leave it
    ' changed.
    fClose = oDPDaily.Close(nStartBar)
    If nStart > nStartBar Then Return False

    ' The maximum and minimum come from sorting copies of the window's highs and lows.
    ReDim afTemp(nStartBar - nStart)
    Array.Copy(oDPDaily.ArrHigh, nStart, afTemp, 0, afTemp.Length)
    Array.Sort(afTemp)
    fHighestHigh = afTemp(afTemp.Length - 1)

    ReDim afTemp(nStartBar - nStart)
    Array.Copy(oDPDaily.ArrLow, nStart, afTemp, 0, afTemp.Length)
    Array.Sort(afTemp)
    fLowestLow = afTemp(0)
    Return True
  End Function

  ''' <summary>
  ''' P is the typical price, B the high/low midpoint and T the reflection of B about P, swapped if
  ''' needed so that B ≤ T. Each resistance and support level follows from P and the range. For
  ''' example, high 110, low 90 and close 106 give P 102, B 100, T 104, R1 114, S1 94, R2 122, S2
  ''' 82, R3 134, S3 74, R4 142 and S4 62.
  ''' </summary>
  Protected Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByRef fR1 As Single, ByRef fR2 As Single, ByRef fR3 As Single, ByRef fR4 As Single, ByRef fS1 As Single, ByRef fS2 As Single, ByRef fS3 As Single, ByRef fS4 As Single, ByRef fP As Single, ByRef fB As Single, ByRef fT As Single)
    Dim fTemp As Single

    fP = (fHigh + fLow + fClose) / 3.0!
    fB = (fHigh + fLow) / 2.0!
    fT = fP - fB + fP

    ' A close below the midpoint puts T under B. For example, close 94 gives P 98, B 100 and T 96,
    ' which the swap turns into B 96 and T 100.
    If fB > fT Then
      fTemp = fT
      fT = fB
      fB = fTemp
    End If

    fR1 = 2.0! * fP - fLow
    fS1 = 2.0! * fP - fHigh
    fR2 = fP - fS1 + fR1
    fS2 = fP - (fR1 - fS1)
    fR3 = 2.0! * (fP - fLow) + fHigh
    fS3 = fLow - 2.0! * (fHigh - fP)
    fR4 = fR2 - fR1 + fR3
    fS4 = fS3 - (fS1 - fS2)
  End Sub

  ''' <summary>
  ''' Overload that returns only three resistance and three support levels; P, B, T, R4 and S4 are
  ''' computed locally with the same formulas and discarded.
  ''' </summary>
  Protected Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByRef fR1 As Single, ByRef fR2 As Single, ByRef fR3 As Single, ByRef fS1 As Single, ByRef fS2 As Single, ByRef fS3 As Single)
    Dim fP As Single
    Dim fB As Single
    Dim fT As Single
    Dim fTemp As Single
    Dim fR4, fS4 As Single

    fP = (fHigh + fLow + fClose) / 3.0!
    fB = (fHigh + fLow) / 2.0!
    fT = fP - fB + fP

    If fB > fT Then
      fTemp = fT
      fT = fB
      fB = fTemp
    End If

    fR1 = 2.0! * fP - fLow
    fS1 = 2.0! * fP - fHigh
    fR2 = fP - fS1 + fR1
    fS2 = fP - (fR1 - fS1)
    fR3 = 2.0! * (fP - fLow) + fHigh
    fS3 = fLow - 2.0! * (fHigh - fP)
    fR4 = fR2 - fR1 + fR3
    fS4 = fS3 - (fS1 - fS2)
  End Sub

  ''' <summary>
  ''' Overload that returns four resistance and four support levels without exposing the pivots.
  ''' </summary>
  Protected Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByRef fR1 As Single, ByRef fR2 As Single, ByRef fR3 As Single, ByRef fR4 As Single, ByRef fS1 As Single, ByRef fS2 As Single, ByRef fS3 As Single, ByRef fS4 As Single)
    Dim fP As Single
    Dim fB As Single
    Dim fT As Single
    Dim fTemp As Single

    fP = (fHigh + fLow + fClose) / 3.0!
    fB = (fHigh + fLow) / 2.0!
    fT = fP - fB + fP

    If fB > fT Then
      fTemp = fT
      fT = fB
      fB = fTemp
    End If

    fR1 = 2.0! * fP - fLow
    fS1 = 2.0! * fP - fHigh
    fR2 = fP - fS1 + fR1
    fS2 = fP - (fR1 - fS1)
    fR3 = 2.0! * (fP - fLow) + fHigh
    fS3 = fLow - 2.0! * (fHigh - fP)
    fR4 = fR2 - fR1 + fR3
    fS4 = fS3 - (fS1 - fS2)
  End Sub

  ''' <summary>
  ''' Overload that returns two levels on each side plus P, B and T; the third and fourth levels are
  ''' computed and dropped.
  ''' </summary>
  Protected Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByRef fR1 As Single, ByRef fR2 As Single, ByRef fS1 As Single, ByRef fS2 As Single, ByRef fP As Single, ByRef fB As Single, ByRef fT As Single)
    Dim fTemp As Single
    Dim fR3, fR4, fS3, fS4 As Single

    fP = (fHigh + fLow + fClose) / 3.0!
    fB = (fHigh + fLow) / 2.0!
    fT = fP - fB + fP

    If fB > fT Then
      fTemp = fT
      fT = fB
      fB = fTemp
    End If

    fR1 = 2.0! * fP - fLow
    fS1 = 2.0! * fP - fHigh
    fR2 = fP - fS1 + fR1
    fS2 = fP - (fR1 - fS1)
    fR3 = 2.0! * (fP - fLow) + fHigh
    fS3 = fLow - 2.0! * (fHigh - fP)
    fR4 = fR2 - fR1 + fR3
    fS4 = fS3 - (fS1 - fS2)
  End Sub
End Class
