' Written for this project from its callers (CVBAFilter, CVBAFuncBool; 100's CITSFilter): the base of
' a plottable that gives one True/False value per bar, beside CallaRo's CFloatFunctionBase.
Public MustInherit Class CBoolFunctionBase
    Inherits CallaRo.CPlottableBase

    ' Returns the values of the function from nStartRec to nEndRec, with the plottable's parameters or with afParams
    Public MustOverride Function GetBooleanData(ByVal oDP As CallaRo.CNSDPBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal anLongScore() As Short, ByVal anShortScore() As Short, ByRef abData() As Boolean) As Boolean
    Public MustOverride Function GetBooleanDataWithParameters(ByVal oDP As CallaRo.CNSDPBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal afParams() As Single, ByVal anLongScore() As Short, ByVal anShortScore() As Short, ByRef abData() As Boolean) As Boolean
    Public MustOverride Sub Plot(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase, ByVal anLongScore() As Short, ByVal anShortScore() As Short)

End Class
