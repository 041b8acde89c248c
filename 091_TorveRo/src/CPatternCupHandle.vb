''' <summary>
''' Cup with handle (in no folder: written for this project from its caller, the pattern engine 089,
''' and the parameters the language's PatternCupAndHandle (085) names in this order). Two peaks (the
''' rims) Min Length to Max Length bars apart, within Max Width percent of each other and higher than
''' every bar between them, the lowest low between them the cup's bottom; after the right rim a dip
''' (the handle) of Min Handle Size to Max Handle Size percent of the cup's depth, then a close above
''' both rims, held for Confirm Bars closes: a long. A handle deeper than its most ends the wait.
''' Mirrored, an upside-down cup, a short.
''' </summary>
Public Class CPatternCupHandle
    Inherits CPatternChart

    Public Sub New()
        InitializePattern("Cup and Handle", "CH", "A cup with handle is a rounded dip between two rims at one level and a smaller dip after the right one; the break above the rims confirms the rise.",
                          {"Max Width", "Min Length", "Max Length", "Min Handle Size", "Max Handle Size", "Confirm Bars"},
                          {enuParamType.Float, enuParamType.Integer, enuParamType.Integer, enuParamType.Float, enuParamType.Float, enuParamType.Integer},
                          {3, 20, 150, 10, 50, 1}, {0, 3, 3, 0, 1, 1}, {50, 500, 500, 100, 100, 20},
                          {"CH", "ICH"}, {"Cup and Handle", "Inverted Cup and Handle"}, {"Length", "Depth", "Handle"})
    End Sub

    Protected Overrides Sub Scan(ByVal oSide As CSide)
        Dim anPeaks() As Integer = oSide.anPeaks
        For j As Integer = 1 To anPeaks.Length - 1
            Dim nRight As Integer = anPeaks(j)
            ' The nearest left rim that holds
            For i As Integer = j - 1 To 0 Step -1
                Dim nLeft As Integer = anPeaks(i)
                Dim fLeft As Single = oSide.afHigh(nLeft), fRight As Single = oSide.afHigh(nRight)
                If nRight - nLeft > mafParamValue(2) Then Exit For
                If nRight - nLeft < mafParamValue(1) OrElse Math.Abs(fRight - fLeft) > mafParamValue(0) / 100 * Math.Abs(fLeft) OrElse
                   oSide.afHigh(oSide.Highest(nLeft + 1, nRight - 1)) > Math.Min(fLeft, fRight) Then Continue For
                Dim nBottom As Integer = oSide.Lowest(nLeft, nRight)
                Dim fDepth As Single = Math.Min(fLeft, fRight) - oSide.afLow(nBottom)
                Dim fRim As Single = Math.Max(fLeft, fRight)
                Dim fHandle As Single = fRight
                For nRec As Integer = nRight + 1 To oSide.NumRec - 1
                    If oSide.afClose(nRec) > fRim AndAlso nRec >= oSide.anPeaksFoundAt(j) Then
                        Dim nEnd As Integer = If(fRight - fHandle >= mafParamValue(3) / 100 * fDepth, Confirmed(oSide, nRec, CInt(mafParamValue(5)), Function(n) fRim, 1), -1)
                        If nEnd >= 0 Then
                            Dim nHandle As Integer = oSide.Lowest(nRight, nRec - 1)
                            AddPattern(oSide, If(oSide.nSign > 0, "CH", "ICH"), nLeft, nRight, nEnd, 1, {nLeft, nBottom, nRight, nHandle, nEnd},
                                       {fLeft, oSide.afLow(nBottom), fRight, fHandle, oSide.afClose(nEnd)}, nEnd - nLeft, fDepth, fRight - fHandle)
                        End If
                        Exit For
                    End If
                    fHandle = Math.Min(fHandle, oSide.afLow(nRec))
                    If fRight - fHandle > mafParamValue(4) / 100 * fDepth Then Exit For
                Next
                Exit For
            Next
        Next
    End Sub

End Class
