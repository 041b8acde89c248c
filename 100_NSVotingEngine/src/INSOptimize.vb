' Declares a contract that exposes parameters in named groups of three kinds: ranges, and two
' kinds of value lists. It also has setters for plain and optimized values.
Option Strict On
Option Explicit On

Friend Interface INSOptimize
    Sub Reset()
    Function GetRangeGroups(ByRef asGroup() As String) As Integer
    Function GetValueOrGroups(ByRef asGroup() As String) As Integer
    Function GetValueAndGroups(ByRef asGroup() As String) As Integer

    ''' <summary>
    ''' Each parameter in a range group is described across four parallel ByRef arrays, matched by
    ''' index: identifier, minimum, maximum and increment.
    ''' </summary>
    Function GetRangeParam(ByVal sGroup As String, ByRef aoParamId() As Object, ByRef afMinValue() As Single, _
                                        ByRef afMaxValue() As Single, ByRef afIncrement() As Single) As Integer
    Function GetValueOrParam(ByVal sGroup As String, ByRef aoParamId() As Object, ByRef aoValue() As Object) As Integer
    Function GetValueAndParam(ByVal sGroup As String, ByRef aoParamId() As Object, ByRef aoValue() As Object) As Integer
    Sub SetParam(ByVal sGroup As String, ByVal oParamId As Object, ByVal oValue As Object)
    Sub SetOptParam(ByVal sGroup As String, ByVal oParamId As Object, ByVal oValue As Object)
End Interface
