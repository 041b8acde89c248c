' Signals a hook in the CCI: a sell short when it drops sharply from above a positive extreme, a
' buy when it rises sharply from below the negative extreme. The constructor registers the CCI
' line, bullish and bearish mark lines and three parameters. CreatePlot and CreateSignals both
' hand off to RunSignals, the first over every record with charting, the second over a given range
' with no plot object. RunSignals builds the CCI and scans for hooks, using two re-arming flags.
' It then clamps the line and draws it with reference levels at ±fExtreme.
Option Strict On
Option Explicit On
Option Infer Off
Imports System.Drawing

''' <summary>
''' Woodies HFE Systems
''' </summary>
Public Class WoodiesHfeSystem : Inherits CallaRo.CSystemBase

#Region "Constructors"
   ''' <summary>
   ''' Default constructor
   ''' </summary>
   Public Sub New()
      Const sDESC As String = "The HFE system generates signals when the CCI pulls back from an extreme value"
      Dim asIndicatorNames() As String = {"CCI", "Bullish HFE", "Bearish HFE"}
      ' Parameter order is the order RunSignals receives them: periods, then Extreme Threshold as
      ' fExtreme and Hook Magnitude as fHookMagnitude.
      Dim asParamNames() As String = {"CCI Periods", "Extreme Threshold", "Hook Magnitude"}
      Dim aeLineColor() As Color = {Color.Black, Color.Green, Color.Red}
      Dim aeLineStyle(2) As CallaRo.enuLineStyle
      Dim aiThickness() As Short = {1S, 1S, 1S}
      Dim aeParamTypes() As CallaRo.enuParamType = {CallaRo.enuParamType.Integer, CallaRo.enuParamType.Single, CallaRo.enuParamType.Single}
      Dim afDefaults() As Single = {14.0F, 200.0F, 10.0F}
      Dim afDisplayLow() As Single = {2.0F, 50.0F, 2.0F}
      Dim afDisplayHigh() As Single = {100.0F, 300.0F, 100.0F}
      Dim afOptimStart() As Single = {2.0F, 2.0F, 2.0F}
      Dim afOptimStop() As Single = {100.0F, 300.0F, 100.0F}
      Dim afOptimStep() As Single = {1.0F, 1.0F, 1.0F}
      ' All flags keep the Boolean default False, so no parameter is marked for optimization.
      Dim abOptimize(2) As Boolean

      Call InitializeSystem(CallaRo.enuSystemClass.Indicator)
      Call InitializeDescription("Woodies HFE", "WCI-HFE", sDESC)
      Call InitializeDisplaySettings(3, asIndicatorNames, aeLineColor, aeLineStyle, aiThickness)
      Call InitializeParameters(3, asParamNames, aeParamTypes, afDefaults)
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

      ' Charting run over records 0 to NumRec - 1; index 0 of the line settings is the CCI, 1 the
      ' bullish marks and 2 the bearish marks.
      Call RunSignals(0, oDP.NumRec - 1, CInt(Me.ParameterValue(0)), CInt(Me.ParameterValue(1)), CInt(Me.ParameterValue(2)), oDP, oSignals, oIndicators, oPlot, True, manLineColor, manLineStyle, manLineWidth)

   End Sub

   ''' <summary>
   ''' CreateSignals method
   ''' </summary>
   Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, _
                                      ByVal nEndRec As Integer, _
                                      ByVal oDP As CallaRo.CNSDPBase, _
                                      ByVal oSignals As CallaRo.CSignalsBase, _
                                      ByVal oIndicators As CallaRo.CIndicatorLibBase)

      ' oPlot is Nothing here; RunSignals calls it only when bPlot is True.
      Call RunSignals(nStartRec, nEndRec, CInt(Me.ParameterValue(0)), CInt(Me.ParameterValue(1)), CInt(Me.ParameterValue(2)), oDP, oSignals, oIndicators, Nothing, False, manLineColor, manLineStyle, manLineWidth)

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
   ''' WCI HFE
   ''' </summary>
   ''' <param name="nStartRec">Starting Record</param>
   ''' <param name="nEndRec">Ending Record</param>
   Private Shared Sub RunSignals(ByVal nStartRec As Integer, _
                                 ByVal nEndRec As Integer, _
                                 ByVal nCCIPeriods As Integer, _
                                 ByVal fExtreme As Single, _
                                 ByVal fHookMagnitude As Single, _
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
      ' Level values and labels for the two reference lines at +fExtreme and -fExtreme; with the
      ' default of 200 they read 200 and -200.
      Dim afLineVals() As Single = {fExtreme, -fExtreme}
      Dim asLineText() As String = {CStr(fExtreme), CStr(-fExtreme)}
      '----------Iterative Variables----------
      Dim i As Integer
      Dim nArraySize As Integer
      Dim nRecFirst As Integer
      '----------Trading and Plotting Arrays----------
      Dim afLineHigh(nEndRec) As Single
      Dim afLineLow(nEndRec) As Single
      '----------Signals----------
      Dim bAllowBuy As Boolean
      ' Both flags start False. A sell short needs bAllowBuy and a buy needs bAllowSell, and each
      ' is set only by a later up or down bar, so one extreme cannot signal on every bar of its
      ' pullback.
      Dim bAllowSell As Boolean

      '----------Arraysize----------
      nArraySize = nEndRec - nStartRec + 1

      ' For nStartRec 0 and 14 periods, nRecFirst is 28 and the scan starts at bar 29, so i - 1
      ' never reaches the zeroed warm-up bars.
      nRecFirst = nStartRec + (2 * nCCIPeriods)

      ' At least one bar must follow nRecFirst, or nothing is signalled or drawn.
      If nRecFirst >= nEndRec Then Exit Sub

      '----------Create the indicator arrays----------
      If Not oIndicators.indCCI(nStartRec, nArraySize, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, nCCIPeriods, afCCI) Then Exit Sub

      '----------No inital value----------
      For i = 0 To nRecFirst - 1
         afCCI(i) = 0
      Next i

      '----------Initialize Arrays for charts----------
      For i = 0 To nEndRec
         afLineLow(i) = 300
         afLineHigh(i) = -300
      Next i

      '//----------Create the signals----------

      For i = nRecFirst + 1 To nEndRec
         ' Sell short when the previous bar was above fExtreme and the drop to this bar exceeds
         ' fHookMagnitude: with 200 and 10, a move from 230 to 215 drops 15 and signals, while 230
         ' to 225 does not.
         If ((afCCI(i - 1) > fExtreme) And ((afCCI(i - 1) - afCCI(i)) > fHookMagnitude)) And (bAllowBuy = True) Then
            Call oSignals.AddSignal(CallaRo.enuSignals.SellShortX, i)
            If bPlot = True Then
               Call oSignals.AddSignalToPlot(CallaRo.enuSignals.SellShortX, i, afCCI(i) + 20.0F, CallaRo.enuPCDChartZone.Indicator_1)
               ' Short bearish tick from 20 above the previous CCI down to the previous value,
               ' ending at bar i.
               Call oPlot.PlotFullLine(i - 1, afCCI(i - 1) + 20.0F, i, afCCI(i - 1), anColor(2), anStyle(2), anWidth(2), afLineHigh, afLineLow)
            End If
            ' No further sell shorts until a later bar's CCI rises above the one before it.
            bAllowBuy = False
         ElseIf ((afCCI(i - 1) < -fExtreme) And ((afCCI(i) - afCCI(i - 1)) > fHookMagnitude)) And (bAllowSell = True) Then
            ' The buy mirrors the sell: the previous bar is below -fExtreme and the rise to this
            ' bar exceeds fHookMagnitude.
            Call oSignals.AddSignal(CallaRo.enuSignals.BuyX, i)
            If bPlot = True Then
               Call oPlot.PlotFullLine(i - 1, afCCI(i - 1) - 20.0F, i, afCCI(i - 1), anColor(1), anStyle(1), anWidth(1), afLineHigh, afLineLow)
               Call oSignals.AddSignalToPlot(CallaRo.enuSignals.BuyX, i, afCCI(i) - 20.0F, CallaRo.enuPCDChartZone.Indicator_1)
            End If
            bAllowSell = False
         End If

         ' Re-arming runs after the checks, so the signal bar, which moved the other way, cannot
         ' re-arm its own flag; a bar equal to the one before changes neither flag.
         If afCCI(i) > afCCI(i - 1) Then
            bAllowBuy = True
         End If
         If afCCI(i) < afCCI(i - 1) Then
            bAllowSell = True
         End If

      Next i

      '----------Set the outlying data values to within the chart region----------'
      If bPlot = True Then
         ' Clamping runs after the scan, so hooks are tested on raw CCI values.
         For i = 0 To nEndRec
            If (afCCI(i) > 300) Then
               afCCI(i) = 300
            End If
            If (afCCI(i) < -300.0#) Then
               afCCI(i) = -300.0#
            End If
         Next i


         '----------Full Scale----------
         Call oPlot.PlotFullScaleAuto(afLineHigh, afLineLow)
         ' Adds the ±fExtreme reference levels and their labels on top of the automatic scale.
         Call oPlot.PlotFullScaleCustom(2S, afLineVals, asLineText, afLineHigh, afLineLow, False, 3)

         '----------Signals----------
         Call oPlot.PlotFullSignals(DirectCast(CObj(oSignals), CallaRo.CSignalsExBase), afLineHigh, afLineLow)

         '----------Indicators----------
         Call oPlot.PlotFullIndicator(nRecFirst, oDP.NumRec - 1, afCCI, anColor(0), anStyle(0), anWidth(0), afLineHigh, afLineLow)

      End If

   End Sub
#End Region

End Class
