Imports CallaRo

''' <summary>
''' 090's consolidations as a CPRM3 pattern, whose results are flagged bCPRM3 (as
''' CPatternSupportResistance3's): in no folder, written for this project from the pattern engine
''' (089) that creates it.
''' </summary>
Public Class CPatternConsolidations3
    Inherits CPatternConsolidations

    Public Sub New()
        CPRM3 = True
    End Sub

    Public Overrides Function FindPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, atResults() As TypePatternResult, nStartRec As Integer, nEndRec As Integer) As TypePatternResult()
        Dim atR As TypePatternResult() = MyBase.FindPatterns(oDP, oIndicatorLib, atResults, nStartRec, nEndRec)
        If atR IsNot Nothing Then
            For n As Integer = 0 To atR.Length - 1
                atR(n).bCPRM3 = True
            Next
        End If
        Return atR
    End Function

End Class
