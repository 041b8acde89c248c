' Trading system that signals when the Vortex spread (the plus line minus the minus line from
' CVortex) crosses one of two user levels. The constructor registers one display line and three
' parameters with the base class. CreateSignals and CreatePlot both hand off to RunSignals; they
' differ only in the record range and in whether a plot object is given. RunSignals gets both
' lines from a CVortex set to the same Periods, computes the spread bar by bar and adds a signal
' at each level crossing.
Imports System.Drawing
Imports CallaRo
Public Class CSystemVortexSpread : Inherits CSystemBase
  Sub New()
    Const sDESCRIPTION As String = "Vortex Spread system."
    Dim asLineNames(0) As String
    Dim aenLineColor(0) As Color
    Dim aenLineStyle(0) As enuLineStyle
    Dim aiLineWidth(0) As Int16
    Const iNUM_PARAMS As Int32 = 3
    Dim asParamNames(2) As String            'Array of Param Names
    Dim aenParamTypes(2) As enuParamType     'Array of Param Types
    Dim afParamDefault(2) As Single          'Array of Default Values
    Dim afParamMin(2) As Single              'Array of Minimum Value
    Dim afParamMax(2) As Single              'Array of Maximum Value
    Dim afParamStep1(2) As Single            'Array of Step Values
    Dim afParamStep2(2) As Single
    Dim afParamStepSize(2) As Single
    Dim abParamOptEnable(2) As Boolean

    asLineNames(0) = "Vortex Spread"
    aenLineColor(0) = Color.DarkGray
    aenLineStyle(0) = 0
    aiLineWidth(0) = 1
    ' RunSignals reads index 0 as the period, 1 as the long level and 2 as the short level, so
    ' this order must be kept.
    asParamNames(0) = "Periods"
    asParamNames(1) = "LongLevel"
    asParamNames(2) = "ShortLevel"
    aenParamTypes(0) = enuParamType.enuParamTypeInteger
    afParamDefault(0) = 4
    afParamDefault(1) = -0.5
    afParamDefault(2) = 0.5
    afParamMin(0) = 1
    afParamMin(1) = -1
    afParamMin(2) = 0
    afParamMax(0) = 100
    afParamMax(1) = 0
    afParamMax(2) = 1
    afParamStep1(0) = 1
    afParamStep1(1) = -1
    afParamStep1(2) = 0
    afParamStep2(0) = 100
    afParamStep2(1) = 0
    afParamStep2(2) = 1
    afParamStepSize(0) = 25
    afParamStepSize(1) = 0.25
    afParamStepSize(2) = 0.25
    abParamOptEnable(0) = False
    abParamOptEnable(1) = False
    abParamOptEnable(2) = False

    InitializeSystem(enuSystemClass.NumericalSystem)
    InitializeDescription("VortexSpread", "VTX-S", sDESCRIPTION)
    InitializeDisplaySettings(1, asLineNames, aenLineColor, aenLineStyle, aiLineWidth)
    InitializeParameters(3, asParamNames, aenParamTypes, afParamDefault)
    InitializeParameterDisplaySettings(afParamMin, afParamMax)
    InitializeOptimization(afParamStep1, afParamStep2, afParamStepSize, abParamOptEnable)
  End Sub
  Public Overrides ReadOnly Property AdvisorText() As String
    Get
      Return "a VTX-S"
    End Get
  End Property
  ''' <summary>
  ''' Warmup is the largest Periods value being tested, rounded by CInt; e.g. 100 at the top of the
  ''' range.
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
    Dim afLongVtx() As Single
    Dim afShortVtx() As Single
    Dim iPeriod As Int32
    Dim lRecCount As Int32
    'Validate parameter values
    iPeriod = CInt(mafParamValue(0))                'Vortex periods
    Dim bSep As Boolean
    Dim fLevelLong As Single = ParameterValue(1)    'Entry level
    Dim fLevelShort As Single = ParameterValue(2)   'Entry level
    lRecCount = lEndRec - lStartRec + 1             'Record Dimension
    ' There must be more records than Periods: records 10 to 13 are 4 records, so Periods 4 exits
    ' here with no signals.
    If lRecCount <= 0 Or lRecCount <= iPeriod Then Exit Sub       'Too few records to process
    If Not (lRecCount > 0 And iPeriod >= 1) Then Exit Sub
    If Not (lEndRec >= 0) Then Exit Sub
    If Not (lStartRec >= 0) Then Exit Sub
    If Not (lStartRec <= lEndRec) Then Exit Sub
    '
    'Create vortex indicator object
    oVTX = New CVortex
    ' CVortex computes with its own parameter 0, so the period must be set before its data is
    ' fetched.
    oVTX.ParameterValue(0) = iPeriod
    '
    'Get Vortex VTX-X data
    If oVTX.GetEntryFilterData(oDP, oIndicators, afLongVtx, afShortVtx, bSep) = False Then Exit Sub
    ' Create Vortex Spread
    Dim afVortexSpread(lEndRec) As Single
    ' The spread array is sized lEndRec + 1 so that indices match record numbers. Bars before
    ' lStartRec + iPeriod - 1 stay 0; e.g. a start of 0 with Periods 4 computes from record 3.
    For iTod As Int32 = lStartRec + iPeriod - 1 To lEndRec
      afVortexSpread(iTod) = afLongVtx(iTod) - afShortVtx(iTod)
      ' Both tests are strict, so a spread landing exactly on a level gives nothing. With
      ' LongLevel -0.5, a previous value of -0.6 and a current -0.4 is bullish, marked at -0.5. On
      ' the first computed bar the previous entry is still 0. That 0 can pass neither test while
      ' LongLevel stays at or below 0 and ShortLevel at or above 0.
      If iTod > 0 AndAlso afVortexSpread(iTod - 1) < fLevelLong AndAlso afVortexSpread(iTod) > fLevelLong Then
        ' Bullish Crossover above levelLong
        oSignals.AddSignalToPlot(enuSignals.Bullish_Crossover, iTod, fLevelLong, (enuPCDChartZone.LastBarOfDay + 1) * -1)
      ElseIf iTod > 0 AndAlso afVortexSpread(iTod - 1) > fLevelShort AndAlso afVortexSpread(iTod) < fLevelShort Then
        ' Bearish Crossover below levelShort
        oSignals.AddSignalToPlot(enuSignals.Bearish_Crossover, iTod, fLevelShort, (enuPCDChartZone.LastBarOfDay + 1) * -1)
      End If
    Next iTod
    '
    If bPlot Then
      ' The spread fills both trailing array arguments because it is the only series, and signals
      ' are drawn after autoscaling.
      oPlot.PlotFullIndicator(lStartRec, lEndRec, afVortexSpread, ArrLineColor(0), LineStyle(0), LineWidth(0), afVortexSpread, afVortexSpread)
      oPlot.PlotFullScaleAuto(afVortexSpread, afVortexSpread)
      oPlot.PlotFullSignals(oSignals, afVortexSpread, afVortexSpread)
    End If
  End Sub
End Class
