' Finds CCI swing highs and lows with a reversal threshold. It signals when the middle of the
' three newest lows, or highs, stands more than 30 points beyond both neighbours and the CCI
' breaks the line through the two newest pivots of the opposite kind. The constructor registers
' the CCI line, green and red pattern lines and four integer parameters. CreatePlot and
' CreateSignals pass those parameters in order to RunSignals, the first over all records with
' charting, the second over a given range without a plot. RunSignals keeps its pivot history in
' locals, so each call starts with no pivots.
Option Strict On
Option Explicit On
Option Infer Off
Imports System.Drawing

''' <summary>
''' Woodies Ghost system
''' </summary>
Public Class CSystemWCIGhost : Inherits CallaRo.CSystemBase

#Region "Constructors"
   ''' <summary>
   ''' Default constructor
   ''' </summary>
   Public Sub New()
      Const sDESC As String = "The Woodie's Ghost system generates signals( long) when the CCI makes a Head and Shoulders type pattern. "
      Dim asIndicatorNames() As String = {"CCI", "Bullish Ghost", "Bearish Ghost"}
      ' Parameter order is the order RunSignals receives them: periods, pivot sensitivity, then
      ' Exit Magnitude into fExitMagnitude and Inner Threshold into fInnerThreshold.
      Dim asParamNames() As String = {"CCI Periods", "Sensitivity", "Exit Magnitude", "Inner Threshold"}
      Dim aeLineColor() As Color = {Color.Black, Color.Green, Color.Red}
      ' Index 0 is the CCI line, 1 the bullish pattern lines and 2 the bearish ones, matching the
      ' anColor, anStyle and anWidth indexes used in RunSignals.
      Dim aeLineStyle(2) As CallaRo.enuLineStyle
      Dim aiThickness() As Short = {1S, 2S, 2S}
      Dim aeParamTypes() As CallaRo.enuParamType = {CallaRo.enuParamType.Integer, CallaRo.enuParamType.Integer, CallaRo.enuParamType.Integer, CallaRo.enuParamType.Integer}
      Dim afDefaults() As Single = {14.0F, 10.0F, 10.0F, 50.0F}
      Dim afDisplayLow() As Single = {2.0F, 10.0F, 2.0F, 0.0F}
      Dim afDisplayHigh() As Single = {100.0F, 300.0F, 100.0F, 100.0F}
      Dim afOptimStart() As Single = {2.0F, 2.0F, 2.0F, 2.0F}
      Dim afOptimStop() As Single = {100.0F, 300.0F, 100.0F, 100.0F}
      Dim afOptimStep() As Single = {1.0F, 1.0F, 1.0F, 1.0F}
      ' All four flags keep the Boolean default False, so no parameter is marked for optimization.
      Dim abOptimize(3) As Boolean

      Call InitializeSystem(CallaRo.enuSystemClass.Indicator)
      Call InitializeDescription("Woodies Ghost", "WCI-Ghost", sDESC)
      Call InitializeDisplaySettings(3, asIndicatorNames, aeLineColor, aeLineStyle, aiThickness)
      Call InitializeParameters(4, asParamNames, aeParamTypes, afDefaults)
      Call InitializeParameterDisplaySettings(afDisplayLow, afDisplayHigh)
      Call InitializeOptimization(afOptimStart, afOptimStop, afOptimStep, abOptimize)

   End Sub
#End Region

   ''' <summary>
   ''' CreatePlot method
   ''' </summary>
   ''' <param name="oDP">Data</param>
   ''' <param name="oSignals">Signals</param>
   ''' <param name="oIndicators">Indicators</param>
   ''' <param name="oPlot">Plot</param>
   Public Overrides Sub CreatePlot(ByVal oDP As CallaRo.CNSDPBase, _
                                   ByVal oSignals As CallaRo.CSignalsBase, _
                                   ByVal oIndicators As CallaRo.CIndicatorLibBase, _
                                   ByVal oPlot As CallaRo.CSystemPlotBase)

      ' CInt converts each stored Single parameter; oPlot with bPlot True turns on charting over
      ' records 0 to NumRec - 1.
      Call RunSignals(0, oDP.NumRec - 1, CInt(Me.ParameterValue(0)), CInt(Me.ParameterValue(1)), CInt(Me.ParameterValue(2)), CInt(Me.ParameterValue(3)), oDP, oSignals, oIndicators, oPlot, True, manLineColor, manLineStyle, manLineWidth)

   End Sub

   ''' <summary>
   ''' CreateSignals method
   ''' </summary>
   Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, _
                                      ByVal nEndRec As Integer, _
                                      ByVal oDP As CallaRo.CNSDPBase, _
                                      ByVal oSignals As CallaRo.CSignalsBase, _
                                      ByVal oIndicators As CallaRo.CIndicatorLibBase)

      ' Passes Nothing for oPlot; every oPlot call in RunSignals sits behind bPlot.
      Call RunSignals(nStartRec, nEndRec, CInt(Me.ParameterValue(0)), CInt(Me.ParameterValue(1)), CInt(Me.ParameterValue(2)), CInt(Me.ParameterValue(3)), oDP, oSignals, oIndicators, Nothing, False, manLineColor, manLineStyle, manLineWidth)

   End Sub

   ''' <summary>
   ''' WarmupPeriod method
   ''' </summary>
   Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
      ' Warm-up equals the largest CCI period offered in afMaxParam(0).
      Return CInt(afMaxParam(0))
   End Function


#Region "Run Signals"
   ''' <summary>
   ''' WCI Ghost
   ''' </summary>
   ''' <param name="nStartRec">Starting Record</param>
   ''' <param name="nEndRec">Ending Record</param>
   ''' <param name="nPivotSense">Sensitivity</param>
   Private Shared Sub RunSignals(ByVal nStartRec As Integer, _
                                 ByVal nEndRec As Integer, _
                                 ByVal nCCIPeriods As Integer, _
                                 ByVal nPivotSense As Integer, _
                                 ByVal fExitMagnitude As Single, _
                                 ByVal fInnerThreshold As Single, _
                                 ByVal oDP As CallaRo.CNSDPBase, _
                                 ByVal oSignals As CallaRo.CSignalsBase, _
                                 ByVal oIndicators As CallaRo.CIndicatorLibBase, _
                                 ByVal oPlot As CallaRo.CSystemPlotBase, _
                                 ByVal bPlot As Boolean, _
                                 ByVal anColor() As Integer, _
                                 ByVal anStyle() As CallaRo.enuLineStyle, _
                                 ByVal anWidth() As Short)

      '----------------------------------------------------------------------------------
      'Local Variables
      '----------------------------------------------------------------------------------
      '----------Time-Series Variables----------
      Dim afCCI() As Single
      '----------Iterative Variables----------
      Dim i As Integer
      Dim nArraySize As Integer
      Dim nRecFirst As Integer
      '----------Trading and Plotting Arrays----------
      Dim afLineHigh(nEndRec) As Single
      Dim afLineLow(nEndRec) As Single

      '----------Pivot Detection Variables----------'
      Dim nDirection As Integer
      ' Pivot candidate: while nDirection is 1 it tracks the highest CCI since the last confirmed
      ' low, and while -1 the lowest since the last confirmed high.
      Dim nPvtCurrentRec As Integer
      Dim fPvtCurrent As Single
      ' Three confirmed highs and three confirmed lows, newest first; each confirmation shifts the
      ' older ones down one slot and drops the oldest.
      Dim nPvtHighRec As Integer
      Dim fPvtHigh As Single
      Dim nPvtLowRec As Integer
      Dim fPvtLow As Single
      Dim nPvtPrevHighRec As Integer
      Dim fPvtPrevHigh As Single
      Dim nPvtPrevLowRec As Integer
      Dim fPvtPrevLow As Single
      Dim nPvtPrevPrevHighRec As Integer
      Dim fPvtPrevPrevHigh As Single
      Dim nPvtPrevPrevLowRec As Integer
      Dim fPvtPrevPrevLow As Single
      '----------Pivot Trend Lines----------'
      Dim fLowLine As Single
      ' Values at bar i of the straight lines through the two newest lows and the two newest
      ' highs, or 0 when those two pivots share a record.
      Dim fHighLine As Single

      '----------Initialize Pivot Points----------
      nPvtHighRec = 0
      ' Unconfirmed highs read -300 and unconfirmed lows 300, all at record 0; the PrevPrev record
      ' tests below require three confirmed pivots of one kind before a signal.
      fPvtHigh = -300.0#
      nPvtPrevHighRec = 0
      fPvtPrevHigh = -300.0#
      nPvtPrevPrevHighRec = 0
      fPvtPrevPrevHigh = -300.0#
      nPvtLowRec = 0
      fPvtLow = 300.0#
      nPvtPrevLowRec = 0
      fPvtPrevLow = 300.0#
      nPvtPrevPrevLowRec = 0
      fPvtPrevPrevLow = 300.0#

         '----------Min-records and arraysize----------
      nArraySize = nEndRec - nStartRec + 1
      ' For nStartRec 0 and 14 periods, nRecFirst is 28; the exit below needs at least one bar
      ' after it.
      nRecFirst = nStartRec + (2 * nCCIPeriods)
      If nRecFirst >= nEndRec Then Exit Sub

      '----------Create the indicator array----------
      If Not oIndicators.indCCI(nStartRec, nArraySize, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, nCCIPeriods, afCCI) Then Exit Sub

      '----------No inital value----------
      For i = nStartRec To nRecFirst - 1
         ' Zeroes the warm-up bars, including nRecFirst - 1, which seeds the first pivot and is
         ' read as the previous bar on the first loop pass.
         afCCI(i) = 0
      Next i

      '----------Initialize Arrays for charts----------
      For i = nRecFirst To nEndRec
         ' Plot ranges start at low 300 and high -300 for each bar from nRecFirst on; the line and
         ' scale calls receive these arrays.
         afLineLow(i) = 300
         afLineHigh(i) = -300
      Next i

      '//----------Initiate the Pivot Search----------
      If afCCI(nRecFirst) > afCCI(nRecFirst - 1) Then
         ' If the CCI is rising, this seeds a low 30 below the previous bar; if falling, a high 30
         ' above it. The search then starts with a direction and a candidate at nRecFirst.
         nDirection = 1
         nPvtLowRec = nRecFirst - 1
         fPvtLow = afCCI(nRecFirst - 1) - 30.0F
         fPvtCurrent = afCCI(nRecFirst)
         nPvtCurrentRec = nRecFirst
      Else
         nDirection = -1
         nPvtHighRec = nRecFirst - 1
         fPvtHigh = afCCI(nRecFirst - 1) + 30.0F
         fPvtCurrent = afCCI(nRecFirst)
         nPvtCurrentRec = nRecFirst
      End If

      '----------Find pivot points and Add Signals----------
      For i = nRecFirst To nEndRec
         '----------Find the current pivot trend lines----------
         '----------Low pivot line----------
         If (nPvtLowRec - nPvtPrevLowRec) > 0 Then
            ' Extrapolates the line through the two newest lows to bar i: lows of -80 at 100 and
            ' -40 at 110 give a slope of 4, so at bar 115 the line is -80 + 40 × 15 / 10 = -20.
            fLowLine = (((fPvtLow - fPvtPrevLow) * (i - nPvtPrevLowRec)) / (nPvtLowRec - nPvtPrevLowRec)) + fPvtPrevLow
         Else
            ' Without two distinct low records, for example before any low is confirmed, the line
            ' is 0.
            fLowLine = 0
         End If

         '----------High pivot line----------
         If (nPvtHighRec - nPvtPrevHighRec) > 0 Then
            ' Same extrapolation for the two newest highs: highs of 120 at 100 and 80 at 110 put
            ' the line at 60 on bar 115.
            fHighLine = (((fPvtHigh - fPvtPrevHigh) * (i - nPvtPrevHighRec)) / (nPvtHighRec - nPvtPrevHighRec)) + fPvtPrevHigh
         Else
            fHighLine = 0
         End If


         '----------Setup for Ghost check----------
         Dim bMidHighCheck As Boolean = (((nDirection = 1) And (fPvtLow > fPvtPrevLow + 30.0F) And (fPvtPrevPrevLow > fPvtPrevLow + 30.0F)) Or ((nDirection = -1) And (fPvtCurrent > fPvtLow + 30.0F) And (fPvtPrevLow > fPvtLow + 30.0F)))
         ' Mirror test on the highs for a middle peak more than 30 above both neighbours; while
         ' rising, the forming fPvtCurrent is the newest high.
         Dim bMidLowCheck As Boolean = (((nDirection = 1) And (fPvtCurrent < fPvtHigh - 30.0F) And (fPvtPrevHigh < fPvtHigh - 30.0F)) Or ((nDirection = -1) And (fPvtHigh < fPvtPrevHigh - 30.0F) And (fPvtPrevPrevHigh < fPvtPrevHigh - 30.0F)))
         ' Both newest lows must stay above -fInnerThreshold, which is -50 by default. The oldest
         ' low must lie after nRecFirst, so all three low slots hold confirmed pivots, not the
         ' seed or the placeholders.
         Dim bOuterLowCheck As Boolean = ((fPvtLow > -fInnerThreshold) And (fPvtPrevLow > -fInnerThreshold) And (nPvtPrevPrevLowRec > nRecFirst))
         ' Mirror for highs: both newest highs must be below fInnerThreshold, and three highs must
         ' be confirmed.
         Dim bOuterHighCheck As Boolean = ((fPvtHigh < fInnerThreshold) And (fPvtPrevHigh < fInnerThreshold) And (nPvtPrevPrevHighRec > nRecFirst))
         ' Buy test: a trough pattern in the lows, highs held under the threshold, and the CCI
         ' crossing up through fHighLine between bars i - 1 and i.
         Dim bLowerHighCheck As Boolean = bMidHighCheck And bOuterHighCheck And (afCCI(i) > fHighLine) And (afCCI(i - 1) < fHighLine)
         ' Sell test: a peak pattern in the highs, lows held above -fInnerThreshold, and the CCI
         ' crossing down through fLowLine.
         Dim bHigherLowCheck As Boolean = bMidLowCheck And bOuterLowCheck And (afCCI(i) < fLowLine) And (afCCI(i - 1) > fLowLine)

         '----------Buy and sell conditions----------
         If bLowerHighCheck And (nDirection = 1) Then
            Call oSignals.AddSignal(CallaRo.enuSignals.BuyX, i)
            If bPlot = True Then
               Call oSignals.AddSignalToPlot(CallaRo.enuSignals.BuyX, i, afCCI(i) - 20.0F, CallaRo.enuPCDChartZone.Indicator_1)
               ' Draws the pattern in the bullish style, newest leg first: from fPvtLow to the
               ' current bar, back through each stored pivot, then the high trend line from
               ' fPvtPrevHigh to its value at bar i.
               Call oPlot.PlotFullLine(nPvtLowRec, fPvtLow, i, afCCI(i), anColor(1), anStyle(1), anWidth(1), afLineHigh, afLineLow)
               Call oPlot.PlotFullLine(nPvtHighRec, fPvtHigh, nPvtLowRec, fPvtLow, anColor(1), anStyle(1), anWidth(1), afLineHigh, afLineLow)
               Call oPlot.PlotFullLine(nPvtPrevLowRec, fPvtPrevLow, nPvtHighRec, fPvtHigh, anColor(1), anStyle(1), anWidth(1), afLineHigh, afLineLow)
               Call oPlot.PlotFullLine(nPvtPrevHighRec, fPvtPrevHigh, nPvtPrevLowRec, fPvtPrevLow, anColor(1), anStyle(1), anWidth(1), afLineHigh, afLineLow)
               Call oPlot.PlotFullLine(nPvtPrevPrevLowRec, fPvtPrevPrevLow, nPvtPrevHighRec, fPvtPrevHigh, anColor(1), anStyle(1), anWidth(1), afLineHigh, afLineLow)
               Call oPlot.PlotFullLine(nPvtPrevPrevHighRec, fPvtPrevPrevHigh, nPvtPrevPrevLowRec, fPvtPrevPrevLow, anColor(1), anStyle(1), anWidth(1), afLineHigh, afLineLow)
               Call oPlot.PlotFullLine(nPvtPrevHighRec, fPvtPrevHigh, i, fHighLine, anColor(1), anStyle(1), anWidth(1), afLineHigh, afLineLow)
            End If
         ElseIf bLowerHighCheck And (nDirection = -1) Then
            Call oSignals.AddSignal(CallaRo.enuSignals.BuyX, i)
            If bPlot = True Then
               Call oSignals.AddSignalToPlot(CallaRo.enuSignals.BuyX, i, afCCI(i) - 20.0F, CallaRo.enuPCDChartZone.Indicator_1)
               ' While falling, the forming low at nPvtCurrentRec is the newest point, so the
               ' zigzag starts there and the oldest low drops out of the drawing.
               Call oPlot.PlotFullLine(nPvtCurrentRec, fPvtCurrent, i, afCCI(i), anColor(1), anStyle(1), anWidth(1), afLineHigh, afLineLow)
               Call oPlot.PlotFullLine(nPvtHighRec, fPvtHigh, nPvtCurrentRec, fPvtCurrent, anColor(1), anStyle(1), anWidth(1), afLineHigh, afLineLow)
               Call oPlot.PlotFullLine(nPvtLowRec, fPvtLow, nPvtHighRec, fPvtHigh, anColor(1), anStyle(1), anWidth(1), afLineHigh, afLineLow)
               Call oPlot.PlotFullLine(nPvtPrevHighRec, fPvtPrevHigh, nPvtLowRec, fPvtLow, anColor(1), anStyle(1), anWidth(1), afLineHigh, afLineLow)
               Call oPlot.PlotFullLine(nPvtPrevLowRec, fPvtPrevLow, nPvtPrevHighRec, fPvtPrevHigh, anColor(1), anStyle(1), anWidth(1), afLineHigh, afLineLow)
               Call oPlot.PlotFullLine(nPvtPrevPrevHighRec, fPvtPrevPrevHigh, nPvtPrevLowRec, fPvtPrevLow, anColor(1), anStyle(1), anWidth(1), afLineHigh, afLineLow)
               Call oPlot.PlotFullLine(nPvtPrevHighRec, fPvtPrevHigh, i, fHighLine, anColor(1), anStyle(1), anWidth(1), afLineHigh, afLineLow)
            End If
         ElseIf bHigherLowCheck And (nDirection = -1) Then
            ' The sell side draws the same zigzag in the bearish style and ends with the low trend
            ' line from fPvtPrevLow to fLowLine at bar i.
            Call oSignals.AddSignal(CallaRo.enuSignals.SellShortX, i)
            If bPlot = True Then
               Call oSignals.AddSignalToPlot(CallaRo.enuSignals.SellShortX, i, afCCI(i) + 20.0F, CallaRo.enuPCDChartZone.Indicator_1)
               Call oPlot.PlotFullLine(nPvtHighRec, fPvtHigh, i, afCCI(i), anColor(2), anStyle(2), anWidth(2), afLineHigh, afLineLow)
               Call oPlot.PlotFullLine(nPvtLowRec, fPvtLow, nPvtHighRec, fPvtHigh, anColor(2), anStyle(2), anWidth(2), afLineHigh, afLineLow)
               Call oPlot.PlotFullLine(nPvtPrevHighRec, fPvtPrevHigh, nPvtLowRec, fPvtLow, anColor(2), anStyle(2), anWidth(2), afLineHigh, afLineLow)
               Call oPlot.PlotFullLine(nPvtPrevLowRec, fPvtPrevLow, nPvtPrevHighRec, fPvtPrevHigh, anColor(2), anStyle(2), anWidth(2), afLineHigh, afLineLow)
               Call oPlot.PlotFullLine(nPvtPrevPrevHighRec, fPvtPrevPrevHigh, nPvtPrevLowRec, fPvtPrevLow, anColor(2), anStyle(2), anWidth(2), afLineHigh, afLineLow)
               Call oPlot.PlotFullLine(nPvtPrevPrevLowRec, fPvtPrevPrevLow, nPvtPrevPrevHighRec, fPvtPrevPrevHigh, anColor(2), anStyle(2), anWidth(2), afLineHigh, afLineLow)
               Call oPlot.PlotFullLine(nPvtPrevLowRec, fPvtPrevLow, i, fLowLine, anColor(2), anStyle(2), anWidth(2), afLineHigh, afLineLow)
            End If
         ElseIf bHigherLowCheck And (nDirection = 1) Then
            Call oSignals.AddSignal(CallaRo.enuSignals.SellShortX, i)
            If bPlot = True Then
               Call oSignals.AddSignalToPlot(CallaRo.enuSignals.SellShortX, i, afCCI(i) + 20.0F, CallaRo.enuPCDChartZone.Indicator_1)
               ' While rising, the forming high at nPvtCurrentRec starts the zigzag and the oldest
               ' high drops out.
               Call oPlot.PlotFullLine(nPvtCurrentRec, fPvtCurrent, i, afCCI(i), anColor(2), anStyle(2), anWidth(2), afLineHigh, afLineLow)
               Call oPlot.PlotFullLine(nPvtLowRec, fPvtLow, nPvtCurrentRec, fPvtCurrent, anColor(2), anStyle(2), anWidth(2), afLineHigh, afLineLow)
               Call oPlot.PlotFullLine(nPvtHighRec, fPvtHigh, nPvtLowRec, fPvtLow, anColor(2), anStyle(2), anWidth(2), afLineHigh, afLineLow)
               Call oPlot.PlotFullLine(nPvtPrevLowRec, fPvtPrevLow, nPvtHighRec, fPvtHigh, anColor(2), anStyle(2), anWidth(2), afLineHigh, afLineLow)
               Call oPlot.PlotFullLine(nPvtPrevHighRec, fPvtPrevHigh, nPvtPrevLowRec, fPvtPrevLow, anColor(2), anStyle(2), anWidth(2), afLineHigh, afLineLow)
               Call oPlot.PlotFullLine(nPvtPrevPrevLowRec, fPvtPrevPrevLow, nPvtPrevHighRec, fPvtPrevHigh, anColor(2), anStyle(2), anWidth(2), afLineHigh, afLineLow)
               Call oPlot.PlotFullLine(nPvtPrevLowRec, fPvtPrevLow, i, fLowLine, anColor(2), anStyle(2), anWidth(2), afLineHigh, afLineLow)
            End If
         End If


         '----------Find New High or New Low----------

         If nDirection > 0 Then
            '----------High check----------
            If afCCI(i) > fPvtCurrent Then
               ' A new extreme in the current direction only moves the candidate; it is not yet a
               ' pivot.
               fPvtCurrent = afCCI(i)
               nPvtCurrentRec = i
            ElseIf afCCI(i) < (fPvtCurrent - nPivotSense) Then
               ' A reversal of more than nPivotSense confirms the candidate as the newest high.
               ' With sensitivity 10 and a candidate of 120, a bar at 105 confirms 120, turns the
               ' direction down and starts a low candidate at 105.
               fPvtPrevPrevHigh = fPvtPrevHigh
               fPvtPrevHigh = fPvtHigh
               fPvtHigh = fPvtCurrent
               nPvtPrevPrevHighRec = nPvtPrevHighRec
               nPvtPrevHighRec = nPvtHighRec
               nPvtHighRec = nPvtCurrentRec
               nDirection = -1
               fPvtCurrent = afCCI(i)
               nPvtCurrentRec = i
            End If

         ElseIf nDirection < 0 Then
            '----------Low check----------
            If afCCI(i) < fPvtCurrent Then
               fPvtCurrent = afCCI(i)
               nPvtCurrentRec = i
            ElseIf afCCI(i) > (fPvtCurrent + nPivotSense) Then
               ' Mirror: a rise of more than nPivotSense above the low candidate confirms it as
               ' the newest low and turns the search up.
               fPvtPrevPrevLow = fPvtPrevLow
               fPvtPrevLow = fPvtLow
               fPvtLow = fPvtCurrent
               nPvtPrevPrevLowRec = nPvtPrevLowRec
               nPvtPrevLowRec = nPvtLowRec
               nPvtLowRec = nPvtCurrentRec
               nDirection = 1
               fPvtCurrent = afCCI(i)
               nPvtCurrentRec = i
            End If
         End If

      Next i

      '----------Set the outlying data values to within the chart region----------
      If bPlot = True Then

         ' Clamping to ±300 runs after the pivot loop, so pivots and signals see the raw CCI and
         ' only the drawn line is held to the band.
         For i = nStartRec To nEndRec
            If (afCCI(i) > 300) Then
               afCCI(i) = 300
            End If
            If (afCCI(i) < -300.0#) Then
               afCCI(i) = -300.0#
            End If
         Next i

         '----------Full Scale----------
         Call oPlot.PlotFullScaleAuto(afLineHigh, afLineLow)

         '----------Signals----------
         Call oPlot.PlotFullSignals(DirectCast(CObj(oSignals), CallaRo.CSignalsExBase), afLineHigh, afLineLow)

         '----------Indicators----------
         Call oPlot.PlotFullIndicator(nRecFirst, nEndRec, afCCI, anColor(0), anStyle(0), anWidth(0), afLineHigh, afLineLow)

      End If

   End Sub

#End Region

End Class
