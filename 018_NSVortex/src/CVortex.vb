Imports System.Drawing
Imports CallaRo

''' <summary>
''' Vortex indicator: average upward and downward movement, each divided by the average true range
''' over Periods bars.
''' </summary>
Public Class CVortex : Inherits CIndicatorBase

  Sub New()
    Const sDESCRIPTION As String = "Vortex indicator"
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
    afParamDefault(0) = 20

    afParamMin(0) = 4
    afParamMax(0) = 56
    afParamStep1(0) = 4
    afParamStep2(0) = 56
    afParamStepSize(0) = 4
    abParamOptEnable(0) = False

    InitializeIndicator(enuIndicatorType.StandardIndicator)
    InitializeDescription("Vortex", "Vortex", sDESCRIPTION)
    InitializeDisplaySettings(2, asLineNames, aenLineColor, aenLineStyle, aiLineWidth)
    InitializeParameters(1, asParamNames, aenParamTypes, afParamDefault)
    InitializeParameterDisplaySettings(afParamMin, afParamMax)
    InitializeOptimization(afParamStep1, afParamStep2, afParamStepSize, abParamOptEnable)
  End Sub

  'Indicator Specific Properties and Methods

  'Indicator Properties

  'Methods
  Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean 'Called when a user modifies a parameter to verify that it's valid
    ' Periods of 1 or less is rejected.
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
    ' Any failure in the calculation gives False, and the output arrays must not be used then.
    If Not CalculateIndicator(oDP, oIndicators, False, Nothing, afLongIndicator, afShortIndicator) Then Return False
    ' True tells callers that Plus and Minus are two distinct arrays.
    bSeperateArrays = True
    Return True
  End Function

  Private Function CalculateIndicator(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase,
                                      ByVal bPlot As Boolean, ByRef oPlot As CSystemPlotExBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single) As Boolean
    Dim iPeriod As Int32              'Period
    'Validate input parameters
    iPeriod = CInt(ParameterValue(0))

    'Indicator local variables
    Dim afHigh() As Single
    Dim afLow() As Single
    Dim afClose() As Single
    Dim i As Int32 'Record counter
    Dim fHighLow As Single          'High - Low
    Dim fAbsHiClose As Single       'abs(High - LastClose)
    Dim fAbsLowClose As Single      'abs(Low - LastClose)

    'Get data
    afHigh = oDP.ArrHigh
    afLow = oDP.ArrLow
    afClose = oDP.ArrClose
    'Redim arrays to match record count of DP arrays so as to match record numbers
    ReDim afLongIndicator(oDP.NumRec - 1)
    ReDim afShortIndicator(oDP.NumRec - 1)
    'LongIndicator and shortIndicator will be used for the Vortex Plus and Vortex Minus calculations
    Dim afLongVtx(oDP.NumRec - 1) As Single
    Dim afShortVtx(oDP.NumRec - 1) As Single
    'Storage for moving averages
    Dim afTR(oDP.NumRec - 1) As Single
    Dim afSumMovAvg(oDP.NumRec - 1) As Single

    'Create Indicator here
    For i = 1 To oDP.NumRec - 1
      'Vortex Plus
      afLongVtx(i) = Math.Abs(afHigh(i) - afLow(i - 1))
      'Vortex Minus
      afShortVtx(i) = Math.Abs(afLow(i) - afHigh(i - 1))

      'Value for Calculating True Range
      fHighLow = afHigh(i) - afLow(i)
      fAbsHiClose = Math.Abs(afHigh(i) - afClose(i - 1))
      fAbsLowClose = Math.Abs(afLow(i) - afClose(i - 1))
      'Moving Average for Vortex - Vortex Minus and maybe plus is normalized by the Moving Average of the range
      afTR(i) = fHighLow
      ' For example, a bar with high 12, low 10 and previous close 10.5 gives ranges of 2, 1.5 and
      ' 0.5, so the true range is 2.
      If fHighLow >= fAbsHiClose AndAlso fHighLow >= fAbsLowClose Then
        afTR(i) = fHighLow
      ElseIf (fHighLow >= fHighLow) AndAlso (fAbsHiClose >= fAbsLowClose) Then
        afTR(i) = fAbsHiClose
      ElseIf (fAbsLowClose >= fHighLow) AndAlso (fAbsLowClose >= fAbsHiClose) Then
        afTR(i) = fAbsLowClose
      End If
    Next i

    'Moving Average Calcs
    If Not oIndicators.indSimpleMovAvg(0, oDP.NumRec, afLongVtx, iPeriod, afLongIndicator) Then Return False
    If Not oIndicators.indSimpleMovAvg(0, oDP.NumRec, afShortVtx, iPeriod, afShortIndicator) Then Return False

    If Not oIndicators.indSimpleMovAvg(0, oDP.NumRec, afShortVtx, iPeriod, afShortIndicator) Then Return False

    'Summation of the Average True Range
    If Not oIndicators.indSimpleMovAvg(0, oDP.NumRec, afTR, iPeriod, afSumMovAvg) Then Return False

    For i = 1 To oDP.NumRec - 1
      ' A zero average range means no movement, and the average has no value (FLT_FLOOR) before
      ' its first full window, so both lines are set to 0 there instead of dividing.
      If afSumMovAvg(i) > 0 Then
        'Normalize the Vortex Plus by giving Plus indicator / TR average
        afLongIndicator(i) = afLongIndicator(i) / afSumMovAvg(i)
        'Normalize the Vortex Minus by giving Minus indicator / TR average
        afShortIndicator(i) = afShortIndicator(i) / afSumMovAvg(i)
      Else
        afLongIndicator(i) = 0
        afShortIndicator(i) = 0
      End If
    Next

    If bPlot Then
      oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afLongIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0), afLongIndicator, afLongIndicator)
      oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afShortIndicator, manLineColor(1), manLineStyle(1), manLineWidth(1), afShortIndicator, afShortIndicator)
    End If

    Return True

  End Function
End Class
