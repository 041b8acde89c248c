' Draws a Woodies-style CCI panel and supplies an entry filter built from the same CCI trend
' state. The constructor registers eight colour slots, four integer parameters and optimiser
' ranges with the base class, and the other members read those parameters back by position through
' ParameterValue. Plot and GetEntryFilterData both call WoodiesTrend, which walks the CCI bar by
' bar and writes a trend code per bar. Plot turns those codes into colour-slot indices, while
' GetEntryFilterData turns them into +1, -1 or 0.
Option Strict On
Option Explicit On

Imports System.Drawing
Imports CallaRo

Public Class CWoodiesCCI : Inherits CIndicatorBase
  'CCI with 2 period and MA filters: Trend Strength & Forecast of future turn

  Public Sub New()
    Const DESCRIPTION As String = "Woodies CCI Charting Indicator"
    ' The slot indices set below double as trend codes: WoodiesTrend's values 2 to 5 select slots
    ' 2 (CCI Histogram), 3 (Time Bar), 4 (CCI Up) and 5 (CCI Down). Reordering the slots changes
    ' what those codes draw.
    Dim asColorKey(7) As String
    Dim anColorValue(7) As Color
    Dim anLineStyles(7) As enuLineStyle
    Dim anLineWidths(7) As Short
    Dim asParameterNames() As String = {"CCI Periods", "Trend Periods", "LSMA Periods", "TCCI Periods"}
    Dim aenuParameterTypes() As enuParamType = {enuParamType.Integer, enuParamType.Integer, enuParamType.Integer, enuParamType.Integer}
    ' Defaults are 14 CCI, 5 trend, 25 LSMA and 6 turbo CCI bars. Plot and WoodiesTrend read them
    ' by index 0 to 3, so this order must match asParameterNames.
    Dim afDefaultValues() As Single = {14, 5, 25, 6}
    Dim afMinimumValues() As Single = {2, 2, 2, 2}
    Dim afMaximumValues() As Single = {100, 50, 100, 100}
    Dim afIncrement() As Single = {2, 2, 2, 2}
    Dim afFinalMaxvalues() As Single = {100, 100, 100, 100}
    Dim afFinalMinValues() As Single = {10, 10, 10, 10}
    ' All four entries keep the Boolean default False when passed to InitializeOptimization.
    Dim abEnableOptimization(0 To 3) As Boolean

    '*********************************************************************
    '  Initialize Indicator
    '*********************************************************************
    Call InitializeIndicator(enuIndicatorType.enuTechnical)
    Call InitializeDescription("Woodies CCI", "WoodiesCCI", DESCRIPTION)

    '*********************************************************************
    '  Initialize Display Settings
    '**********************************************************************
    asColorKey(0) = "Zero-Line Up"
    anColorValue(0) = Color.Green
    anLineStyles(0) = enuLineStyle.enuHistogram
    anLineWidths(0) = 2
    asColorKey(1) = "Zero-Line Down"
    anColorValue(1) = Color.Red
    anLineStyles(1) = enuLineStyle.enuSolid
    anLineWidths(1) = 0
    asColorKey(2) = "CCI Histogram"
    anColorValue(2) = Color.Gray
    anLineStyles(2) = enuLineStyle.enuSolid
    anLineWidths(2) = 3
    asColorKey(3) = "Time Bar"
    anColorValue(3) = Color.Yellow
    anLineStyles(3) = enuLineStyle.enuSolid
    anLineWidths(3) = 0
    asColorKey(4) = "CCI Up"
    anColorValue(4) = Color.Green
    anLineStyles(4) = enuLineStyle.enuSolid
    anLineWidths(4) = 0
    asColorKey(5) = "CCI Down"
    anColorValue(5) = Color.Red
    anLineStyles(5) = enuLineStyle.enuSolid
    anLineWidths(5) = 0
    asColorKey(6) = "CCI Line"
    anColorValue(6) = Color.Black
    anLineStyles(6) = enuLineStyle.enuSolid
    anLineWidths(6) = 2
    asColorKey(7) = "Turbo CCI"
    anColorValue(7) = Color.Yellow
    anLineStyles(7) = enuLineStyle.enuSolid
    anLineWidths(7) = 1
    Call InitializeDisplaySettings(8, asColorKey, anColorValue, _
                                   anLineStyles, anLineWidths)

    '*********************************************************************
    'Set Parameters
    '*********************************************************************
    Call InitializeParameters(4, asParameterNames, aenuParameterTypes, afDefaultValues)

    '*********************************************************************
    'INITIALIZE THE PARAMETER DISPLAY SETTINGS
    '*********************************************************************
    Call InitializeParameterDisplaySettings(afMinimumValues, afMaximumValues)

    '*********************************************************************
    ' OPTIMIZER SETTINGS
    '*********************************************************************
    Call InitializeOptimization(afIncrement, afFinalMaxvalues, _
                                afFinalMinValues, abEnableOptimization)

  End Sub

  Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
    Return True
  End Function

  Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotExBase, ByVal oSignals As CallaRo.CVoteLineBase)
    Dim i As Integer
    'Parameters
    Dim nCCIPeriods As Integer
    Dim nTrendPeriods As Integer
    Dim nLSMAPeriods As Integer
    Dim nTCCIPeriods As Integer = CInt(ParameterValue(3))
    'Dimension Arrays
    Dim afCCI() As Single = Nothing
    Dim afTCCI() As Single = Nothing

    Dim afLS() As Single = Nothing
    ' Sized to one slot per record, because WoodiesTrend fills anTrend in place by bar index.
    Dim anTrend(0 To oDP.NumRec - 1) As Integer
    Dim anTrendColorKeys(0 To oDP.NumRec - 1) As Integer
    Dim afHi(0 To oDP.NumRec - 1) As Single
    Dim afLo(0 To oDP.NumRec - 1) As Single

    Dim anCCIColorKeys(0 To oDP.NumRec - 1) As Integer
    Dim afTimeColorIntensity(0 To oDP.NumRec - 1) As Single

    nCCIPeriods = CInt(ParameterValue(0))
    nTrendPeriods = CInt(ParameterValue(1))
    nLSMAPeriods = CInt(ParameterValue(2))
    Dim afClose() As Single = oDP.ArrClose()
    Dim afHigh() As Single = oDP.ArrHigh()
    Dim afLow() As Single = oDP.ArrLow()
    ' The LSMA is used only for the zero-line strip colour below, where each bar's close is
    ' compared with it. With no LSMA array the sub returns before anything is drawn.
    oIndicators.indLinearRegressionMovingAverage(0, oDP.NumRec, afClose, nLSMAPeriods, nLSMAPeriods, afLS)
    If afLS Is Nothing Then Exit Sub
    oIndicators.indCCI(0, oDP.NumRec, afHigh, afLow, afClose, nCCIPeriods, afCCI)
    ' The same CCI routine run with the turbo period. Its result is drawn as a separate line and
    ' takes no part in the trend codes.
    oIndicators.indCCI(0, oDP.NumRec, afHigh, afLow, afClose, nTCCIPeriods, afTCCI)
    Call WoodiesTrend(oDP, oIndicators, anTrend)

    For i = 0 To oDP.NumRec - 1
      afHi(i) = -250
      afLo(i) = 250
      afTimeColorIntensity(i) = 0
      ' The trend code is used directly as a colour-slot index: 0 on bars before any code is set,
      ' 2 neutral, 3 time bar, 4 up, 5 down.
      anCCIColorKeys(i) = manLineColor(anTrend(i))
      ' A bar whose CCI sits on the wrong side of zero for its trend is greyed with slot 2. For
      ' example, code 4 with a CCI of -20 is drawn grey.
      If (afCCI(i) < 0.0# And anTrend(i) = 4) Or (afCCI(i) > 0.0# And anTrend(i) = 5) Then
        anCCIColorKeys(i) = manLineColor(2)
      End If

      ' A close at or below the LSMA picks slot 1 (red), and a close above it picks slot 0
      ' (green). A close exactly equal to the LSMA therefore counts as down.
      If (afLS(i) >= oDP.Close(i)) Then
        anTrendColorKeys(i) = manLineColor(1)
      Else
        anTrendColorKeys(i) = manLineColor(0)
      End If
    Next i

    '*********************************************************************
    'PLOT THE INDICATOR
    '*********************************************************************
    Call oPlot.PlotFullHistogramWithColors(0, oDP.NumRec - 1, 0, afCCI, anCCIColorKeys, Me.LineStyle(2), Me.LineWidth(2), afHi, afLo)
    ' After the coloured histogram come the CCI line, the turbo CCI line and finally the
    ' zero-height strip coloured per bar.
    Call oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afCCI, manLineColor(6), Me.LineStyle(6), Me.LineWidth(6), afHi, afLo)
    Call oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afTCCI, manLineColor(7), Me.LineStyle(7), Me.LineWidth(7), afHi, afLo)
    Call oPlot.PlotFullIndicatorWithColors(0, oDP.NumRec - 1, afTimeColorIntensity, anTrendColorKeys, Me.LineStyle(0), Me.LineWidth(0), afHi, afLo)

    Dim afYValues(0 To 4) As Single
    Dim asScale(0 To 4) As String
    afYValues(0) = 0
    asScale(0) = CStr(0)
    afYValues(1) = 100
    asScale(1) = CStr(100)
    afYValues(2) = -100
    asScale(2) = CStr(-100)
    afYValues(3) = 200
    asScale(3) = CStr(200)
    afYValues(4) = -200
    asScale(4) = CStr(-200)

    Call oPlot.PlotFullScaleCustom(5, afYValues, asScale, afHi, afLo, False, oPlot.Palette(enuPCDPalette.enuDarkWhite))
  End Sub

  ''' <summary>
  ''' Runs the chart's trend classification and maps code 4 to +1, code 5 to -1 and codes 2 and 3 to
  ''' 0. It returns the status of the CCI calculation.
  ''' </summary>
  Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
    Dim i As Integer
    Dim anIndicator(0 To oDP.NumRec - 1) As Integer

    Dim bStat As Boolean = WoodiesTrend(oDP, oIndicators, anIndicator)

    ReDim afLongIndicator(0 To oDP.NumRec - 1)
    ReDim afShortIndicator(0 To oDP.NumRec - 1)

    ' Code 0, which WoodiesTrend leaves on bars before the first code is set, matches no case and
    ' keeps the 0 from ReDim.
    For i = 0 To oDP.NumRec - 1
      Select Case anIndicator(i)
        Case 2, 3 : afLongIndicator(i) = 0
        Case 4 : afLongIndicator(i) = 1
        Case 5 : afLongIndicator(i) = -1
      End Select
    Next i
    ' Array assignment copies the reference, so both outputs are the same array. bSeperateArrays
    ' is left as the caller passed it.
    afShortIndicator = afLongIndicator

    Return bStat
  End Function

  ''' <summary>
  ''' nCount tracks how many consecutive bars the CCI has stayed above zero (positive) or below zero
  ''' (negative). Each bar's code depends on that count and on the previous bar's code. CCIHistColor
  ''' must already hold one element per record, and element 0 is never written.
  ''' </summary>
  Private Function WoodiesTrend(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef CCIHistColor() As Integer) As Boolean
    Dim nCounter As Integer
    Dim nCount As Integer = 0
    Dim nTrendPeriods As Integer
    Dim nCCIPeriods As Integer
    Dim afCCI() As Single = Nothing
    Dim afClose() As Single
    Dim afHigh() As Single
    Dim afLow() As Single
    afClose = oDP.ArrClose()
    afHigh = oDP.ArrHigh()
    afLow = oDP.ArrLow()

    '=================================================================================
    ' Retrieve the parameters, then calculate the CCI
    '=================================================================================
    nCCIPeriods = CInt(ParameterValue(0))
    nTrendPeriods = CInt(ParameterValue(1))
    Dim bStat As Boolean = oIndicators.indCCI(0, oDP.NumRec, afHigh, afLow, afClose, nCCIPeriods, afCCI)

    '=================================================================================
    ' Assign the Appropriate color codes depending on the current trend status.
    '=================================================================================
    For nCounter = 0 To oDP.NumRec - 1
      ' Bar 0 is skipped because every branch reads the previous bar. A CCI of exactly zero
      ' matches none of the count branches, so nCount stays unchanged on that bar.
      If nCounter > 0 Then
        '=================================================================================
        'Update the trend count: start counting trend periods with +1 or -1
        'when the CCI crosses zero, otherwise keep counting
        '=================================================================================
        If (afCCI(nCounter - 1) <= 0.0# And afCCI(nCounter) > 0.0#) Then
          'Crossed above zero, so start counting an uptrend
          nCount = 1
        ElseIf afCCI(nCounter) > 0.0# Then
          '=================================================================================
          ' Keep counting upwards
          '=================================================================================
          nCount = nCount + 1
        ElseIf (afCCI(nCounter - 1) >= 0.0# And afCCI(nCounter) < 0.0#) Then
          'Crossed below zero, so start counting a downtrend
          nCount = -1
        ElseIf afCCI(nCounter) < 0.0# Then
          '=================================================================================
          ' Keep counting downwards
          '=================================================================================
          nCount = nCount - 1
        End If
        ' Take trend periods 5 with a cross above zero on bar k, so counts run 1 to 5 over bars k
        ' to k+4. Bar k+4 gets code 3 unless the previous bar is already 4, and bars from k+5 on
        ' get code 4. If the CCI dips below zero and back up while still coded 4, count 5 falls
        ' through to the copy branch and the bar stays 4.
        If (nCount = nTrendPeriods And CCIHistColor(nCounter - 1) <> 4) _
        Or (nCount = -nTrendPeriods And CCIHistColor(nCounter - 1) <> 5) Then
          CCIHistColor(nCounter) = 3
        ElseIf nCount > nTrendPeriods Then
          CCIHistColor(nCounter) = 4
        ElseIf nCount < -nTrendPeriods Then
          CCIHistColor(nCounter) = 5
        Else
          ' Counts between the thresholds inherit the previous code, but a 3 is never carried
          ' forward. For example, the bar after a time bar whose CCI crosses back below zero
          ' becomes 2.
          If CCIHistColor(nCounter - 1) <> 3 Then
            CCIHistColor(nCounter) = CCIHistColor(nCounter - 1)
          Else
            CCIHistColor(nCounter) = 2
          End If
        End If
      End If
    Next nCounter

    Return bStat

  End Function

  Public Overrides ReadOnly Property SupportsTimeframe() As Boolean
    Get
      Return False
    End Get
  End Property
End Class
