' Generates buy and sell-short signals when the CCI changes sign from one bar to the next, and can
' chart them. The constructor registers one CCI line and one integer period parameter with the
' base class. CreatePlot and CreateSignals both read that parameter and hand it to the shared
' RunSignals: the first covers every record with charting on, the second covers a caller-chosen
' range with no plot object. RunSignals builds the CCI through the indicator library, zeroes its
' warm-up bars, scans for crossings, then clamps the line and draws it.
Option Strict On
Option Explicit On
Option Infer Off
Imports System.Drawing

''' <summary>
''' WoodieCCI ZLC System
''' </summary>
Public Class CSystemCCIZLC : Inherits CallaRo.CSystemBase
#Region "Constructors"
   ''' <summary>
   ''' Default constructor
   ''' </summary>
   Public Sub New()
      Const sDESC As String = "The CCI Zero Line Crossover system generates signals when the CCI crosses the Zero Line"
      ' The arrays below are index-aligned: element 0 describes the single CCI line or the single
      ' parameter, and the counts of 1 passed to the Initialize calls match their lengths.
      Dim asIndicatorNames() As String = {"CCI"}
      Dim asParamNames() As String = {"CCI Periods"}
      Dim aeLineColor() As Color = {Color.Black}
      Dim aeLineStyle(0) As CallaRo.enuLineStyle
      Dim aiThickness() As Short = {1S}
      Dim aeParamTypes() As CallaRo.enuParamType = {CallaRo.enuParamType.Integer}
      Dim afDefaults() As Single = {14.0F}
      Dim afDisplayLow() As Single = {2.0F}
      Dim afDisplayHigh() As Single = {100.0F}
      Dim afOptimStart() As Single = {2.0F}
      Dim afOptimStop() As Single = {100.0F}
      Dim afOptimStep() As Single = {1.0F}
      ' Left at the Boolean default False, so the period is not marked for optimization even
      ' though start, stop and step are set.
      Dim abOptimize(0) As Boolean

      Call InitializeSystem(CallaRo.enuSystemClass.Indicator)
      Call InitializeDescription("CCI Zero Line Crossover", "CCI-ZLC", sDESC)
      Call InitializeDisplaySettings(1, asIndicatorNames, aeLineColor, aeLineStyle, aiThickness)
      Call InitializeParameters(1, asParamNames, aeParamTypes, afDefaults)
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

      ' Covers records 0 to NumRec - 1; index 0 of the base-class colour, style and width arrays
      ' holds the CCI line's settings.
      Call RunSignals(0, oDP.NumRec - 1, CInt(Me.ParameterValue(0)), oDP, oSignals, oIndicators, oPlot, True, manLineColor, manLineStyle, manLineWidth)

   End Sub

   ''' <summary>
   ''' CreateSignals method
   ''' </summary>
   Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, _
                                      ByVal nEndRec As Integer, _
                                      ByVal oDP As CallaRo.CNSDPBase, _
                                      ByVal oSignals As CallaRo.CSignalsBase, _
                                      ByVal oIndicators As CallaRo.CIndicatorLibBase)

      ' oPlot is Nothing here; RunSignals touches it only inside bPlot blocks, so plotting code
      ' must stay behind that flag.
      Call RunSignals(nStartRec, nEndRec, CInt(Me.ParameterValue(0)), oDP, oSignals, oIndicators, Nothing, False, manLineColor, manLineStyle, manLineWidth)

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
   ''' WCI ZLC
   ''' </summary>
   ''' <param name="nStartRec">Starting Record</param>
   ''' <param name="nEndRec">Ending Record</param>
   Private Shared Sub RunSignals(ByVal nStartRec As Integer, _
                                 ByVal nEndRec As Integer, _
                                 ByVal nCCIPeriods As Integer, _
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
      Dim nRecFirst As Integer
      Dim nArraySize As Integer
      '----------Trading and Plotting Arrays----------
      Dim afLineHigh(nEndRec) As Single
      Dim afLineLow(nEndRec) As Single


         '----------Arraysize----------
      nArraySize = nEndRec - nStartRec + 1

      ' Signals start only after twice the CCI period: for nStartRec 0 and 14 periods, nRecFirst
      ' is 28 and the first bar tested is 29, so i - 1 never reaches a zeroed bar.
      nRecFirst = nStartRec + (2 * nCCIPeriods)

      ' At least one bar must follow nRecFirst, or the call returns with no signals and no plot.
      If nRecFirst >= nEndRec Then Exit Sub

      '----------Create the indicator arrays----------
      If Not oIndicators.indCCI(nStartRec, nArraySize, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, nCCIPeriods, afCCI) Then Exit Sub

      '----------No inital value----------
      For i = 0 To nRecFirst - 1
         ' Zeroes every entry before nRecFirst, the bars where the CCI has not settled.
         afCCI(i) = 0
      Next i

      '----------Initialize Arrays for charts----------
      For i = 0 To nEndRec
         ' Each bar's plot range starts at low 300 and high -300, the same band the CCI is clamped
         ' to; the plot calls below receive both arrays.
         afLineLow(i) = 300
         afLineHigh(i) = -300
      Next i

      '//----------Create the signals----------

      For i = nRecFirst + 1 To nEndRec
         '----------Zero line crosses down----------
         If (afCCI(i - 1) > 0) And (afCCI(i) < 0) Then
            ' Both comparisons are strict, so a bar sitting exactly on zero blocks the cross: the
            ' values 5, 0, -3 give no signal on either step.
            Call oSignals.AddSignal(CallaRo.enuSignals.SellShortX, i)
            If bPlot = True Then
               ' The sell marker sits 20 points above the CCI in the first indicator zone; the buy
               ' marker below sits 20 points under it.
               Call oSignals.AddSignalToPlot(CallaRo.enuSignals.SellShortX, i, afCCI(i) + 20.0F, CallaRo.enuPCDChartZone.Indicator_1)
            End If
         ElseIf (afCCI(i - 1) < 0) And (afCCI(i) > 0) Then
            Call oSignals.AddSignal(CallaRo.enuSignals.BuyX, i)
            If bPlot = True Then
               Call oSignals.AddSignalToPlot(CallaRo.enuSignals.BuyX, i, afCCI(i) - 20.0F, CallaRo.enuPCDChartZone.Indicator_1)
            End If
         End If
      Next i

      '----------Set the outlying data values to within the chart region----------'
      If bPlot = True Then
         For i = 0 To nEndRec
            ' Clamping runs after the signal loop, so signals use the raw CCI and only the drawn
            ' line is held to ±300.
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
         Call oPlot.PlotFullIndicator(nRecFirst, oDP.NumRec - 1, afCCI, anColor(0), anStyle(0), anWidth(0), afLineHigh, afLineLow)

      End If

   End Sub

#End Region

End Class
