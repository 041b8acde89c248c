''' <summary>
''' CTechnicalFormulaBase Implement this Class to create custom Scripts.
''' </summary>
Public MustInherit Class CTechnicalFormulaBase
    ''' <summary>
    ''' bVBAErrors is ByRef, so an implementation can set it for the caller.
    ''' </summary>
    Public MustOverride Function Evaluate(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oIndicators As CIndicatorLibBase, ByRef bVBAErrors As Boolean) As Boolean

End Class
