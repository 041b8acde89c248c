' Describes one time zone by identifier and bias values and converts dates to or from another
' zone. A flag on each conversion decides whether daylight saving applies.
Option Strict On
<System.Runtime.InteropServices.Guid("056E1BAC-6BC4-48D7-B6FE-FAE151400CA7")> _
Public Interface INSTimeZone
  ReadOnly Property Id() As enuNSTimeZone
  Function DateInDaylightRange(ByVal dDate As Date) As Boolean
  ReadOnly Property Bias() As Double
  ReadOnly Property StandardBias() As Double
  ReadOnly Property DaylightBias() As Double
  ReadOnly Property DiffGMT() As Double
  Function ConvertDateFrom(ByVal dDate As Date, ByVal oTimeZoneFrom As INSTimeZone, ByVal bUseDST As Boolean) As Date
  Function ConvertDateTo(ByVal dDate As Date, ByVal oTimeZoneTo As INSTimeZone, ByVal bUseDST As Boolean) As Date
End Interface
