' Declares the abstract contract for plottable functions that fill a Single array from a data
' object and an indicator library, with or without explicit parameters.
Option Strict On
Option Explicit On 

Public MustInherit Class CFloatFunctionBase
    Inherits CPlottableBase

    ' Returns the data of the float function
    Public MustOverride Function GetFloatData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afData() As Single) As Boolean
    Public MustOverride Function GetFloatDataWithParameters(ByVal oDP As CNSDPBase, ByVal afParams() As Single, ByVal oIndicators As CIndicatorLibBase, ByRef afData() As Single) As Boolean

End Class
