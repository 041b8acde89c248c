' Plots the Forecast Oscillator and its trigger line for closing prices through the indicator
' library, and scales the chart using bounds built from both lines. Two period parameters,
' defaulting to 14 and 3, are registered with display and optimization settings, and only the
' first is range-checked. GetEntryFilterData exports the oscillator line alone as both filter
' arrays.
Imports System.Drawing
Imports CallaRo

Public Class CForecastOscillator
  Inherits CallaRo.CIndicatorBase

  ''' <summary>
  ''' Equal to the negative of the largest Single value.
  ''' </summary>
  Public Const FLT_FLOOR As Single = -3.4028235E+38

  Public Sub New()
    MyBase.New()


    Dim s As String = "Forecast Oscillator"
    Dim asPlotLines() As String = {"Indicator", "Trigger"}
    Dim acolPlotLines() As Color = {Color.Green, Color.Blue}
    Dim anLineStyle() As CallaRo.enuLineStyle = {CallaRo.enuLineStyle.Solid, CallaRo.enuLineStyle.Dotted}
    Dim anLineWidth() As Short = {1, 1}
    Dim asParamList() As String = {"Forecast Oscillator Period", "Trigger Period"}
    Dim anParamType() As CallaRo.enuParamType = {CallaRo.enuParamType.Period, CallaRo.enuParamType.Period}
    Dim afDefault() As Single = {14, 3}
    Dim afOptStart() As Single = {2, 2}
    Dim afOptStep() As Single = {100, 100}
    Dim afOptStop() As Single = {2, 2}
    Dim afOptDefault() As Single = {22, 22}
    Dim afOptDefaultStep() As Single = {2, 2}
    Dim abOptUse() As Boolean = {True, True}


    MyBase.InitializeIndicator(CallaRo.enuIndicatorType.Oscillator)
    MyBase.InitializeDescription("Forecast Oscillator", "FOSC", s)
    MyBase.InitializeDisplaySettings(2, asPlotLines, acolPlotLines, anLineStyle, anLineWidth)
    MyBase.InitializeParameters(2, asParamList, anParamType, afDefault)
    MyBase.InitializeParameterDisplaySettings(afOptStart, afOptStep)
    MyBase.InitializeOptimization(afOptStop, afOptDefault, afOptDefaultStep, abOptUse)
  End Sub


  ''' <summary>
  ''' Only the oscillator period is checked, and any value below 2 is rejected.
  ''' </summary>
  Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
    If ParameterValue(0) < 2 Then
      sErrorDescription = "Periods cannot be less than two."
      Return False
    End If

    Return True
  End Function

  Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
    Dim nPeriods1 As Integer
    Dim nPeriods2 As Integer
    Dim afIndicator() As Single
    Dim afTrigger() As Single

    Dim afClose() As Single = oDP.ArrClose
    Dim afMin(), afMax() As Single

    nPeriods1 = CType(ParameterValue(0), Integer)
    nPeriods2 = CType(ParameterValue(1), Integer)

    With oDP
      ' Drawing starts where each line has data: the oscillator at bar nPeriods1 and the trigger
      ' at nPeriods1 + nPeriods2 - 1, which is 14 and 16 for the defaults.
      If oIndicators.indForecastOscillator(0, .NumRec - 1, nPeriods1, nPeriods2, afClose, afIndicator, afTrigger) Then
        ' These scale bounds are built from both lines and shared by the two plots and the auto
        ' scale.
        afMin = oIndicators.indMinArray(0, oDP.NumRec, afIndicator, afTrigger)
        afMax = oIndicators.indMaxArray(0, oDP.NumRec, afIndicator, afTrigger)

        oPlot.PlotFullIndicator(nPeriods1, .NumRec - 1, afIndicator, manLineColor(0), LineStyle(0), LineWidth(0), afMin, afMax)
        oPlot.PlotFullIndicator(nPeriods1 + nPeriods2 - 1, .NumRec - 1, afTrigger, manLineColor(1), LineStyle(1), LineWidth(1), afMin, afMax)
        oPlot.PlotFullScaleAuto(afMin, afMax)
      End If
    End With
  End Sub

  Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
    Dim nPeriods1 As Integer
    Dim nPeriods2 As Integer
    Dim afIndicator() As Single
    Dim afTrigger() As Single
    Dim bRet As Boolean

    nPeriods1 = CType(ParameterValue(0), Integer)
    nPeriods2 = CType(ParameterValue(0), Integer)

    With oDP
      bRet = oIndicators.indForecastOscillator(0, .NumRec - 1, nPeriods1, nPeriods2, .ArrClose, afIndicator, afTrigger)
    End With

    ' Clone gives each output its own copy, so changing one array does not affect the other; the
    ' trigger line is not exported.
    afLongIndicator = afIndicator.Clone
    afShortIndicator = afIndicator.Clone
    bSeperateArrays = False

    Return bRet
  End Function
End Class
