''' <summary>
''' Head and shoulders (in no folder: written for this project from its callers, the pattern engine
''' 089 and the HNS systems of 036, 057 and 060, whose parameters the language's
''' PatternHeadAndShoulders (085) names in this order). Three peaks of the pivot term in a row, the
''' middle one (the head) at least Shape Sensitivity ATRs above both shoulders, the shoulders within
''' Pivot Width ATRs of each other, after a rise of Anchor ATRs to the left shoulder. The neckline
''' runs through the lows between them (Trendline 1, its two troughs at most Max Slope ATRs apart) or
''' level at the lower of them (Trendline 0): a close below it, held for Confirm Bars closes, makes
''' the top, a short; a high above the head first ends the wait. Mirrored, the inverse pattern, a long.
''' </summary>
Public Class CPatternHeadShoulders
    Inherits CPatternChart

    Public Sub New()
        InitializePattern("Head and Shoulders", "HNS", "Head and shoulders are three peaks, the middle one highest; the break of the neckline through the lows between them confirms the reversal.",
                          {"Pivot Term", "Shape Sensitivity", "Max Slope", "Anchor", "Pivot Width", "ATR Periods", "Trendline", "Confirm Bars"},
                          {enuParamType.Integer, enuParamType.Float, enuParamType.Float, enuParamType.Float, enuParamType.Float, enuParamType.Integer, enuParamType.Integer, enuParamType.Integer},
                          {enuTerm.enuTermShort, 1, 2, 2, 1.5, 14, 1, 1}, {0, 0, 0, 0, 0, 2, 0, 1}, {2, 20, 20, 20, 10, 100, 1, 20},
                          {"HS", "IHS"}, {"Head and Shoulders Top", "Inverse Head and Shoulders"}, {"Length", "Height"})
    End Sub

    Protected Overrides ReadOnly Property PivotTerm As enuTerm
        Get
            Return CType(CInt(mafParamValue(0)), enuTerm)
        End Get
    End Property

    Protected Overrides ReadOnly Property ATRPeriods As Integer
        Get
            Return CInt(mafParamValue(5))
        End Get
    End Property

    Protected Overrides Sub Scan(ByVal oSide As CSide)
        Dim anPeaks() As Integer = oSide.anPeaks
        For k As Integer = 2 To anPeaks.Length - 1
            Dim nLeft As Integer = anPeaks(k - 2), nHead As Integer = anPeaks(k - 1), nRight As Integer = anPeaks(k)
            Dim fATR As Single = oSide.ATR(nRight)
            If fATR <= 0 Then Continue For
            Dim fHead As Single = oSide.afHigh(nHead)
            Dim nTrough1 As Integer = oSide.Lowest(nLeft, nHead), nTrough2 As Integer = oSide.Lowest(nHead, nRight)
            Dim nAnchor As Integer = oSide.Lowest(If(k > 2, anPeaks(k - 3), 0), nLeft)
            If fHead - Math.Max(oSide.afHigh(nLeft), oSide.afHigh(nRight)) < mafParamValue(1) * fATR OrElse
               Math.Abs(oSide.afHigh(nLeft) - oSide.afHigh(nRight)) > mafParamValue(4) * fATR OrElse
               oSide.afHigh(nLeft) - oSide.afLow(nAnchor) < mafParamValue(3) * fATR Then Continue For

            ' The neckline: through the two troughs, or level at the lower
            Dim fCoefA As Double, fCoefB As Double
            If mafParamValue(6) <> 0 Then
                If Math.Abs(oSide.afLow(nTrough2) - oSide.afLow(nTrough1)) > mafParamValue(2) * fATR Then Continue For
                CLeastSquares.PointSlope(nTrough1, oSide.afLow(nTrough1), nTrough2, oSide.afLow(nTrough2), fCoefA, fCoefB)
            Else
                fCoefA = Math.Min(oSide.afLow(nTrough1), oSide.afLow(nTrough2))
            End If
            Dim fnNeck As Func(Of Integer, Double) = Function(n) CLeastSquares.Value(fCoefA, fCoefB, n)

            For nRec As Integer = Math.Max(nRight + 1, oSide.anPeaksFoundAt(k)) To oSide.NumRec - 1
                If oSide.afHigh(nRec) > fHead Then Exit For
                If oSide.afClose(nRec) < fnNeck(nRec) Then
                    Dim nEnd As Integer = Confirmed(oSide, nRec, CInt(mafParamValue(7)), fnNeck, -1)
                    If nEnd >= 0 Then
                        Dim anX() As Integer = {nAnchor, nLeft, nTrough1, nHead, nTrough2, nRight, nEnd}
                        Dim afY() As Single = {oSide.afLow(nAnchor), oSide.afHigh(nLeft), oSide.afLow(nTrough1), fHead, oSide.afLow(nTrough2), oSide.afHigh(nRight), oSide.afClose(nEnd)}
                        AddPattern(oSide, If(oSide.nSign > 0, "HS", "IHS"), nAnchor, nRight, nEnd, -1, anX, afY, nEnd - nAnchor, (fHead - CSng(fnNeck(nHead))) / fATR)
                    End If
                    Exit For
                End If
            Next
        Next
    End Sub

End Class
