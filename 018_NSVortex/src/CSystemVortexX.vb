' Trading system that signals when the Vortex plus line crosses the Vortex minus line. The
' constructor registers two display lines and one Periods parameter. CreateSignals and CreatePlot
' both hand off to RunSignals, passing either the requested range or the full record range with a
' plot object. RunSignals gets both lines from a CVortex set to the same period, scans for
' crossovers, and when plotting draws the lines and then the signals.
Imports System.Drawing
Imports CallaRo
Public Class CSystemVortexX : Inherits CSystemBase
  Sub New()
    Const sDESCRIPTION As String = "VortexX system."
    Dim asLineNames(1) As String
    Dim aenLineColor(1) As Color
    Dim aenLineStyle(1) As enuLineStyle
    Dim aiLineWidth(1) As Int16
    Const iNUM_PARAMS As Int32 = 1
    Dim asParamNames(0) As String            'Array of Param Names
    Dim aenParamTypes(0) As enuParamType     'Array of Param Types
    Dim afParamDefault(0) As Single          'Array of Default Values
    Dim afParamMin(0) As Single              'Array of Minimum Value
    Dim afParamMax(0) As Single              'Array of Maximum Value
    Dim afParamStep1(0) As Single            'Array of Step Values
    Dim afParamStep2(0) As Single
    Dim afParamStepSize(0) As Single
    Dim abParamOptEnable(0) As Boolean

    asLineNames(0) = "Vortex Plus"
    asLineNames(1) = "Vortex Minus"
    aenLineColor(0) = Color.Green
    aenLineColor(1) = Color.Red
    aenLineStyle(0) = 0
    aenLineStyle(1) = 0
    aiLineWidth(0) = 1
    aiLineWidth(1) = 1
    asParamNames(0) = "Periods"
    aenParamTypes(0) = enuParamType.enuParamTypeInteger
    ' The default is 20, within 4 to 56 in steps of 4, and optimization is off for it.
    afParamDefault(0) = 20
    afParamMin(0) = 4
    afParamMax(0) = 56
    afParamStep1(0) = 4
    afParamStep2(0) = 56
    afParamStepSize(0) = 4
    abParamOptEnable(0) = False

    InitializeSystem(enuSystemClass.NumericalSystem)
    InitializeDescription("VortexX", "VTX-X", sDESCRIPTION)
    InitializeDisplaySettings(2, asLineNames, aenLineColor, aenLineStyle, aiLineWidth)
    InitializeParameters(1, asParamNames, aenParamTypes, afParamDefault)
    InitializeParameterDisplaySettings(afParamMin, afParamMax)
    InitializeOptimization(afParamStep1, afParamStep2, afParamStepSize, abParamOptEnable)
  End Sub
  Public Overrides ReadOnly Property AdvisorText() As String
    Get
      Return "a VTX-X"
    End Get
  End Property
  ''' <summary>
  ''' Warmup equals the largest Periods value being tested, e.g. 56 at the top of the range.
  ''' </summary>
  Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Int32
    Return CInt(afMaxParm(0))
  End Function
  Public Overrides Sub CreateSignals(ByVal lStartRec As Int32, ByVal lEndRec As Int32, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
    'If generating a plot, call DynamicSystems.CreatePlot, else
    'just create the signals for the designated date range.
    RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
  End Sub
  Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
    'If generating a plot, call DynamicSystems.CreatePlot, else
    'just create the signals for the designated date range.
    RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
  End Sub
  Private Sub RunSignals(ByVal lStartRec As Int32, ByVal lEndRec As Int32, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)
    Dim oVTX As CVortex
    Dim afLongIndicator() As Single
    Dim afShortIndicator() As Single
    Dim iPeriod As Int32
    Dim lRecCount As Int32
    'Validate parameter values
    iPeriod = CInt(mafParamValue(0))                'Vortex periods
    lRecCount = lEndRec - lStartRec + 1             'Record Dimension
    ' Exits unless there are more records than Periods; e.g. records 0 to 19 with Periods 20 are
    ' 20 records and produce nothing.
    If lRecCount <= 0 Or lRecCount <= iPeriod Then Exit Sub       'Too few records to process
    If Not (lRecCount > 0 And iPeriod >= 1) Then Exit Sub
    If Not (lEndRec >= 0) Then Exit Sub
    If Not (lStartRec >= 0) Then Exit Sub
    If Not (lStartRec <= lEndRec) Then Exit Sub
    '
    'Create vortex indicator object
    oVTX = New CVortex
    oVTX.ParameterValue(0) = iPeriod
    '
    'Get Vortex VTX-X data
    Dim bSep As Boolean
    ' A failed Vortex calculation exits before any signal is added.
    If oVTX.GetEntryFilterData(oDP, oIndicators, afLongIndicator, afShortIndicator, bSep) = False Then Exit Sub
    '
    'Loop through data looking for entry signals
    For iTod As Int32 = lStartRec + iPeriod - 1 To lEndRec
      ' A crossover needs the order of the lines to flip strictly between consecutive bars. Plus
      ' 0.9 below minus 1.0, then plus 1.05 above minus 0.95, is bullish and is marked at the
      ' minus value 0.95. If the lines are equal on either bar, that pair raises no signal.
      If afLongIndicator(iTod - 1) < afShortIndicator(iTod - 1) _
        AndAlso afLongIndicator(iTod) > afShortIndicator(iTod) Then 'Crossover bullish
        oSignals.AddSignalToPlot(enuSignals.Bullish_Crossover, iTod, afShortIndicator(iTod), (enuPCDChartZone.LastBarOfDay + 1) * -1)
      ElseIf afLongIndicator(iTod - 1) > afShortIndicator(iTod - 1) _
        AndAlso afLongIndicator(iTod) < afShortIndicator(iTod) Then
        ' Bearish signals are marked at the plus line's value, which is the lower line after the
        ' cross.
        oSignals.AddSignalToPlot(enuSignals.Bearish_Crossover, iTod, afLongIndicator(iTod), (enuPCDChartZone.LastBarOfDay + 1) * -1)
      End If
    Next iTod
    '
    If bPlot Then
      ' Each line is drawn with its own display settings, but both calls pass minus and plus as
      ' the trailing pair, the same pair used below for autoscaling and signals.
      oPlot.PlotFullIndicator(lStartRec, lEndRec, afLongIndicator, ArrLineColor(0), LineStyle(0), LineWidth(0), afShortIndicator, afLongIndicator)
      oPlot.PlotFullIndicator(lStartRec, lEndRec, afShortIndicator, ArrLineColor(1), LineStyle(1), LineWidth(1), afShortIndicator, afLongIndicator)
      oPlot.PlotFullScaleAuto(afShortIndicator, afLongIndicator)
      oPlot.PlotFullSignals(oSignals, afShortIndicator, afLongIndicator)
    End If
  End Sub
End Class
