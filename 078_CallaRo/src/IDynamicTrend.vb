' Declares a dynamic trend: a named formula, optionally run on another symbol, evaluated over a
' timeframe and a number of segments, and drawn on a low, middle and high color scale using
' automatic or fixed minimum and maximum values.
Imports System.Drawing
Imports System.Runtime.InteropServices

<Guid("04426DAF-64A3-4533-BF34-B50FC7192D69")> _
Public Interface IDynamicTrend
  Property Name() As String
  Property Formula() As String
  Property UseSymbol() As Boolean
  Property Symbol() As String
  Property Timeframe() As Integer
  Property Segments() As Integer
  Property SegmentTimeframe() As Integer
  Property Method() As CIndicatorLibBase.enuDynamicTrendMethod
  Property LowColor() As Color
  Property MiddleColor() As Color
  Property HighColor() As Color
  Property SegmentsToDisplay() As Integer
  Property SegmentsToSortOn() As Integer
  Property DisplayNumericValues() As Boolean
  Property AutomaticScaling() As Boolean
  Property AutomaticBars() As Integer
  Property MinimumValue() As Single
  Property MaximumValue() As Single
  ''' <summary>
  ''' Takes a main series and a segment series, and passes back the colors encoded in one string
  ''' along with a Single sort value.
  ''' </summary>
  Function GetColors(ByVal oDP As CNSDPBase, ByVal oSegmentDP As CNSDPBase, _
                     ByRef sColors As String, ByRef fSortValue As Single) As Boolean
  ''' <summary>
  ''' Maps an Integer value array to a color array that is returned by reference.
  ''' </summary>
  Function ConvertValuesToColors(ByVal anValues() As Integer, _
                                 ByRef anColors() As Integer) As Boolean
End Interface
