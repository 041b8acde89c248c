' Indicator that produces one series, the Vortex plus line minus the minus line, by running a
' CVortex with the same Periods and subtracting bar by bar. Plot and GetEntryFilterData both go
' through CalculateIndicator: Plot turns drawing on, and GetEntryFilterData returns the arrays.
' Both output arrays end up as the same array, which GetEntryFilterData reports by setting the
' separate-arrays flag to False.
Imports System.Drawing
Imports CallaRo

Public Class CVortexSpread : Inherits CIndicatorBase

  Sub New()
    Const sDESCRIPTION As String = "Vortex Spread indicator"
    Dim asLineNames(0) As String
    Dim aenLineColor(0) As Color
    Dim aenLineStyle(0) As enuLineStyle
    Dim aiLineWidth(0) As Int16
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

    asLineNames(0) = "Vortex Spread"
    aenLineColor(0) = Color.Gray
    aenLineStyle(0) = 0
    aiLineWidth(0) = 1

    asParamNames(0) = "Periods"
    aenParamTypes(0) = enuParamType.enuParamTypeInteger
    afParamDefault(0) = 4

    afParamMin(0) = 1
    afParamMax(0) = 100
    afParamStep1(0) = 1
    afParamStep2(0) = 100
    afParamStepSize(0) = 25
    abParamOptEnable(0) = False

    InitializeIndicator(enuIndicatorType.Time_SeriesMovement)
    InitializeDescription("VortexSpread", "VortexSpread", sDESCRIPTION)
    InitializeDisplaySettings(1, asLineNames, aenLineColor, aenLineStyle, aiLineWidth)
    InitializeParameters(1, asParamNames, aenParamTypes, afParamDefault)
    InitializeParameterDisplaySettings(afParamMin, afParamMax)
    InitializeOptimization(afParamStep1, afParamStep2, afParamStepSize, abParamOptEnable)
  End Sub

  'Indicator Specific Properties and Methods

  'Indicator Properties

  'Methods
  Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean 'Called when a user modifies a parameter to verify that it's valid
    ' The smallest accepted Periods is therefore 2; e.g. a value of 1 sets the message and returns
    ' False.
    If ParameterValue(0) <= 1 Then
      sErrorDescription = "Periods must be greater than one"
      Return False
    End If
    Return True
  End Function

  Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
    Dim afLongIndicator() As Single
    Dim afShortIndicator() As Single
    CalculateIndicator(oDP, oIndicators, True, oPlot, afLongIndicator, afShortIndicator)
  End Sub
  Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase,
     ByVal oIndicators As CIndicatorLibBase,
     ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single,
     ByRef bSeperateArrays As Boolean) As Boolean
    If Not CalculateIndicator(oDP, oIndicators, False, Nothing, afLongIndicator, afShortIndicator) Then Return False
    ' The flag is False because both outputs are the same spread array, whereas CVortex sets True
    ' for its two distinct lines.
    bSeperateArrays = False
    Return True
  End Function

  Private Function CalculateIndicator(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase,
                                      ByVal bPlot As Boolean, ByRef oPlot As CSystemPlotExBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single) As Boolean
    Dim iPeriod As Int32              'Period
    'Validate input parameters
    iPeriod = CInt(ParameterValue(0))
    'Redim arrays to match record count of DP arrays so as to match record numbers
    ReDim afLongIndicator(oDP.NumRec - 1)
    ReDim afShortIndicator(oDP.NumRec - 1)

    Dim oVTX As New CVortex
    Dim afLongVtx() As Single
    Dim afShortVtx() As Single
    Dim bSep As Boolean
    oVTX.ParameterValue(0) = iPeriod
    ' A failed Vortex calculation is passed up as False, which leaves the outputs as the
    ' zero-filled arrays from ReDim.
    If Not oVTX.GetEntryFilterData(oDP, oIndicators, afLongVtx, afShortVtx, bSep) Then Return False
    Dim i As Int32
    ' The loop starts at 1, so record 0 keeps its zero from ReDim; e.g. plus 1.1 and minus 0.8
    ' give a spread of 0.3.
    For i = 1 To oDP.NumRec - 1
      afLongIndicator(i) = afLongVtx(i) - afShortVtx(i)
    Next i
    ' Array assignment copies the reference, so from here both output names point to one array and
    ' a write through either one is seen by both.
    afShortIndicator = afLongIndicator

    If bPlot Then
      oPlot.PlotFullScaleAuto(afLongIndicator, afLongIndicator)
      oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afLongIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0), afLongIndicator, afLongIndicator)
    End If

    Return True

  End Function
End Class
