' Builds a trading system that draws first support and first resistance from the previous
' session's bars and signals when the close crosses either one. CreatePlot and CreateSignals share
' RunSignals, which walks sessions with FindLastOpen, FindSessionOpen and FindSessionEnd. The only
' state carried from one session to the next is mnPrevOpenBar. Each pass stores the current
' session's first bar there, and GetRange reads it on the following pass to span the session just
' finished. For that reason RunSignals resets it to -1 before the loop, and a session gets levels
' only after an earlier one has been visited.
Imports System.Drawing
Imports CallaRo

Public Class CSystemFloorBreakFirst
  Inherits CSystemBase

  ''' <summary>
  ''' First bar of the session visited last; -1 means there is none yet, so GetRange returns False.
  ''' </summary>
  Private mnPrevOpenBar As Integer = -1

  Public Sub New()
    Const cTXT01 As String = "This system becomes active when todays range is X% tighter than yesterdays."

    ' Seven display entries; this class draws only position 0, Support 1, and position 2,
    ' Resistance 1.
    Dim aTXT02() As String = {"Support 1", "Support 2", "Resistance 1", "Resistance 2", _
                              "fP", "fB", "fT"}

    Dim anCOLOR() As Color = {Color.Red, Color.Red, Color.Green, Color.Green, _
                              Color.Fuchsia, Color.Fuchsia, Color.Fuchsia}

    Dim aanSTYLE(6) As enuLineStyle

    Dim anWIDTH() As Short = {1, 1, 1, 1, 1, 1, 1}

    Const cTXT04 = "Differential Percentage"
    Const cTXT05 = "Use Differential Percentage"
    Dim aTXT() As String = {cTXT04, cTXT05}

    Dim aeTYPE() As enuParamType = {enuParamType.ntInteger, enuParamType.ntBoolean}

    ' Defaults to 2 percent with the filter off; Convert.ToBoolean turns any nonzero second value
    ' on.
    Dim adDEFAULTVALUE() As Single = {2, 0}

    Dim aMIN(1) As Single

    Dim aMAX() As Single = {100, -1}

    Dim aSTART() As Single = {0, -1}

    Dim aSTEP() As Single = {50, 0}

    Dim acRES() As Single = {0.1F, 1}

    Dim abFLAG(1) As Boolean

    InitializeSystem(enuSystemClass.scBoth)

    InitializeDescription("Floor Break 1st level", "Floor-Break 1st", cTXT01)
    InitializeDisplaySettings(7, aTXT02, anCOLOR, aanSTYLE, anWIDTH)
    InitializeParameters(2, aTXT, aeTYPE, adDEFAULTVALUE)
    InitializeParameterDisplaySettings(aMIN, aMAX)
    InitializeOptimization(aSTART, aSTEP, acRES, abFLAG)
  End Sub

  Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
    ' The end passed here is NumRec, not NumRec - 1; session ends never pass NumRec - 1 anyway.
    RunSignals(0, oDP.NumRec, oDP, ParameterValue(0), Convert.ToBoolean(ParameterValue(1)), oSignals, oIndicators, oPlot, True, manLineColor, manLineStyle, manLineWidth)
  End Sub

  Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
    ' Same pass over the requested bars, without plotting.
    RunSignals(nStartRec, nEndRec, oDP, ParameterValue(0), Convert.ToBoolean(ParameterValue(1)), oSignals, oIndicators, Nothing, False, manLineColor, manLineStyle, manLineWidth)
  End Sub

  Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
    Return 500

  End Function

#Region "Support Methods"
  ''' <summary>
  ''' Each session's range is the session before it, so the first session never signals: it has no
  ''' previous open. With the width filter on, the second only seeds the band width.
  ''' </summary>
  Private Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal Percent As Single, ByVal UsePercent As Boolean, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean, ByVal anColor() As Integer, ByVal anStyle() As enuLineStyle, ByVal anWidth() As Short)
    If oDP.Periodicity = enuPeriodicity.Yearly Then Exit Sub
    If Not oDP.Period.TimeBased Then Exit Sub
    mnPrevOpenBar = -1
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

    ' A 0 from FindLastOpen, from a start of 0, a one-bar chart or a session at bar 0, falls back
    ' to the next session's first bar.
    nSess = FindLastOpen(oDP, nStartRec)
    If nSess = 0 Then nSess = FindSessionOpen(oDP, nStartRec)

    Do
      nSessEnd = FindSessionEnd(oDP, nSess)
      ' The range covers bars mnPrevOpenBar to nSess - 1, that is, the session visited before this
      ' one.
      If GetRange(oDP, nSess, fHigh, fLow, fClose) Then
        ' Example: previous high 110, low 90, close 106 give fP 102, S1 94 and R1 114.
        FloorPivotLevels(fHigh, fLow, fClose, fR1, fR2, fS1, fS2, fP, fB, fT)
        If bPlot Then
          'Plot
          oPlot.PlotPriceLineEx(nSess, fS1, enuBarPos.bpLeft, nSessEnd, fS1, enuBarPos.bpRight, anColor(0), anStyle(0), anWidth(0))
          oPlot.PlotPriceLineEx(nSess, fR1, enuBarPos.bpLeft, nSessEnd, fR1, enuBarPos.bpRight, anColor(2), anStyle(2), anWidth(2))
        End If
        ' The clamp runs after the plot. The clamped nSess is what goes into mnPrevOpenBar, so
        ' when this session was cut, the next range starts at nStartRec.
        If nSess < nStartRec Then nSess = nStartRec
        If nSessEnd > nEndRec Then nSessEnd = nEndRec
        If fB > fT Then
          fV1 = fT
          fT = fB
          fB = fV1
        End If
        If Not bSeeded AndAlso UsePercent Then
          fCurrRange = fT - fB
          bSeeded = True
        Else
          fPrevRange = fCurrRange
          fCurrRange = fT - fB
          ' Example: previous width 3.0 and Percent 50 need a width below 1.5. A session that
          ' fails the test still becomes the reference for the next one.
          If Not UsePercent OrElse fCurrRange < fPrevRange - fPrevRange / 100 * Percent Then

            ' Starts at nSess + 1 so that Close(i - 1) stays inside the session. A close moving
            ' from at or above fS1 to below it sells short, and one moving from at or below fR1 to
            ' above it buys.
            For i As Integer = nSess + 1 To nSessEnd
              If oDP.Close(i - 1) >= fS1 And oDP.Close(i) < fS1 Then
                oSignals.AddSignal(enuSignals.SellShortAtPrice, i)
              ElseIf oDP.Close(i - 1) <= fR1 And oDP.Close(i) > fR1 Then
                oSignals.AddSignal(enuSignals.BuyAtPrice, i)
              End If
            Next i
          End If
        End If
      End If
      mnPrevOpenBar = nSess

      'Next session
      nSess = nSessEnd + 1
    Loop While nSess < nEndRec
  End Sub

  ''' <summary>
  ''' Returns the first bar of the next session, or 0 when the search reaches the last bar without
  ''' one; FindSessionEnd turns that 0 into the last bar. A negative start counts as bar 0, and a
  ''' start past the end returns the last bar.
  ''' </summary>
  Private Function FindSessionOpen(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer
    Dim dDate As Date

    If oDP.NumRec <= 1 Then Return 0

    If nStartRec < 0 Then
      nStartRec = 0
    ElseIf nStartRec >= oDP.NumRec Then
      Return oDP.NumRec - 1
    End If

    dDate = oDP.Date(nStartRec)

    ' Each date moves to the end of its period before NextTradeDate is called. For yearly data it
    ' goes back to day 1 of the year, forward one year, then back one second, to the last second
    ' of its own year.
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
    ' A record dated before d2 steps one bar on, except at the last bar, which returns 0.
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
  ''' Returns the bar that opens the period holding nStartRec: d2 comes from MakeOpenDate, and the
  ''' lookup moves one bar on when its index is negative or its record is dated before d2. Starts of
  ''' 0 or less, and charts of one bar or fewer, return 0.
  ''' </summary>
  Private Function FindLastOpen(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer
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
  ''' Example: next open at bar 40 ends this session at 39; a 0 means the session runs to the last
  ''' bar.
  ''' </summary>
  Private Function FindSessionEnd(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer
    Dim nLastOpenDate As Integer
    nLastOpenDate = FindSessionOpen(oDP, nStartRec)
    If nLastOpenDate = 0 Then
      Return oDP.NumRec - 1
    Else
      Return nLastOpenDate - 1
    End If
  End Function

  ''' <summary>
  ''' Example: mnPrevOpenBar 10 and nStartBar 20 copy bars 10 to 19 and return the close of bar 19.
  ''' The copies are sorted, so the last element is the highest high and the first is the lowest
  ''' low.
  ''' </summary>
  Private Function GetRange(ByVal oDP As CNSDPBase, ByVal nStartBar As Integer, ByRef fHighestHigh As Single, ByRef fLowestLow As Single, ByRef fClose As Single) As Boolean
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

    ' Equal mnPrevOpenBar and nStartBar give upper bound -1, an empty array, and so False.
    If aHigh.Length = 0 Then Return False

    fHighestHigh = aHigh(aHigh.Length - 1)
    fLowestLow = aLow(0)
    Return True
  End Function

  ''' <summary>
  ''' Example: 110, 90, 106 give fP 102, R1 114, S1 94, R2 122, S2 82, R3 134, S3 74, R4 142, S4 62.
  ''' </summary>
  Private Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByRef fR1 As Single, ByRef fR2 As Single, ByRef fR3 As Single, ByRef fR4 As Single, ByRef fS1 As Single, ByRef fS2 As Single, ByRef fS3 As Single, ByRef fS4 As Single, ByRef fP As Single, ByRef fB As Single, ByRef fT As Single)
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
  ''' Only R1 to R3 and S1 to S3 go back to the caller; everything else stays local.
  ''' </summary>
  Private Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByRef fR1 As Single, ByRef fR2 As Single, ByRef fR3 As Single, ByRef fS1 As Single, ByRef fS2 As Single, ByRef fS3 As Single)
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

    Dim fR4 As Single
    Dim fS4 As Single
    fR4 = fR2 - fR1 + fR3
    fS4 = fS3 - (fS1 - fS2)

  End Sub

  ''' <summary>
  ''' R1 to R4 and S1 to S4 go back to the caller; the band in fV1 and fV2 stays local.
  ''' </summary>
  Private Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByRef fR1 As Single, ByRef fR2 As Single, ByRef fR3 As Single, ByRef fR4 As Single, ByRef fS1 As Single, ByRef fS2 As Single, ByRef fS3 As Single, ByRef fS4 As Single)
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
  ''' This is the overload RunSignals calls. fB and fT are swapped so that fB &lt;= fT, and R2 and
  ''' S2 lie one full high-low range above and below fP.
  ''' </summary>
  Private Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByRef fR1 As Single, ByRef fR2 As Single, ByRef fS1 As Single, ByRef fS2 As Single, ByRef fP As Single, ByRef fB As Single, ByRef fT As Single)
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
