''' <summary>
''' Scallops (in no folder: written for this project from its callers, the pattern engine 089 and the
''' SCL systems of 057 and 060, and the parameters the language's PatternScallop (085) names in this
''' order). Two peaks in a row, Min Length to Max Length bars apart, the right one (the lip) at least
''' Anchor Distance percent above the left (the anchor), the dip between them at most Max Width
''' percent of the lip deep: a close above the lip, held for Confirm Bars closes, makes the rising
''' scallop, a long; a low under the dip first ends the wait. Mirrored, the falling scallop, a short.
''' </summary>
Public Class CPatternScallops
    Inherits CPatternChart

    Public Sub New()
        InitializePattern("Scallops", "SCL", "Scallops are rounded dips whose right lip stands above the left; the break above the lip confirms the trend.",
                          {"Max Width", "Min Length", "Max Length", "Anchor Distance", "Confirm Bars"},
                          {enuParamType.Float, enuParamType.Integer, enuParamType.Integer, enuParamType.Float, enuParamType.Integer},
                          {15, 10, 100, 1, 1}, {0, 3, 3, 0, 1}, {100, 500, 500, 100, 20},
                          {"SU", "SD"}, {"Rising Scallop", "Falling Scallop"}, {"Length", "Depth", "Rise"})
    End Sub

    Protected Overrides Sub Scan(ByVal oSide As CSide)
        Dim anPeaks() As Integer = oSide.anPeaks
        For j As Integer = 1 To anPeaks.Length - 1
            Dim nAnchor As Integer = anPeaks(j - 1), nLip As Integer = anPeaks(j)
            Dim fAnchor As Single = oSide.afHigh(nAnchor), fLip As Single = oSide.afHigh(nLip)
            Dim nBottom As Integer = oSide.Lowest(nAnchor, nLip)
            If nLip - nAnchor < mafParamValue(1) OrElse nLip - nAnchor > mafParamValue(2) OrElse fLip - fAnchor < mafParamValue(3) / 100 * Math.Abs(fAnchor) OrElse
               fLip - oSide.afLow(nBottom) > mafParamValue(0) / 100 * Math.Abs(fLip) Then Continue For
            For nRec As Integer = Math.Max(nLip + 1, oSide.anPeaksFoundAt(j)) To oSide.NumRec - 1
                If oSide.afLow(nRec) < oSide.afLow(nBottom) Then Exit For
                If oSide.afClose(nRec) > fLip Then
                    Dim nEnd As Integer = Confirmed(oSide, nRec, CInt(mafParamValue(4)), Function(n) fLip, 1)
                    If nEnd >= 0 Then
                        AddPattern(oSide, If(oSide.nSign > 0, "SU", "SD"), nAnchor, nLip, nEnd, 1, {nAnchor, nBottom, nLip, nEnd},
                                   {fAnchor, oSide.afLow(nBottom), fLip, oSide.afClose(nEnd)}, nEnd - nAnchor, fLip - oSide.afLow(nBottom), fLip - fAnchor)
                    End If
                    Exit For
                End If
            Next
        Next
    End Sub

End Class
