''' <summary>
''' Double and triple tops and bottoms (in no folder: written for this project from its callers, the
''' pattern engine 089 and the DM and TBM systems of 036, 057 and 060, whose parameters the language's
''' PatternDoubleTopAndBottom and PatternTripleTopAndBottom (085) name in this order). Two or three
''' peaks of the pivot term at one level, within Pivot Width ATRs of each other, at least Shape
''' Sensitivity ATRs above the lowest low between them (the center), the gaps between them no more
''' than Center Symmetry times apart, after a rise of Anchor ATRs to the first: a close Cross Center
''' ATRs below the center, held for Confirm Bars closes, makes the top, a short. Mirrored, a bottom, a
''' long. A new high above the level's band ends the wait for the break, and so does a further peak
''' at the level (it makes the pattern a triple).
''' </summary>
Public Class CPatternTopBottom
    Inherits CPatternChart

    Public Sub New()
        InitializePattern("Tops and Bottoms", "TBM", "Double and triple tops and bottoms are two or three turns at one price level; the break of the level between them (the center) confirms the reversal.",
                          {"Pivot Term", "Shape Sensitivity", "Center Symmetry", "Anchor", "Pivot Width", "ATR Periods", "Cross Center", "Confirm Bars"},
                          {enuParamType.Integer, enuParamType.Float, enuParamType.Float, enuParamType.Float, enuParamType.Float, enuParamType.Integer, enuParamType.Float, enuParamType.Integer},
                          {enuTerm.enuTermShort, 2, 3, 2, 1, 14, 0, 1}, {0, 0, 1, 0, 0, 2, 0, 1}, {2, 20, 10, 20, 10, 100, 10, 20},
                          {"DT", "DB", "TT", "TB"}, {"Double Top", "Double Bottom", "Triple Top", "Triple Bottom"}, {"Length", "Height", "Turns"})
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
        For k As Integer = 1 To anPeaks.Length - 1
            Dim fATR As Single = oSide.ATR(anPeaks(k))
            If fATR <= 0 Then Continue For
            Dim fBand As Single = mafParamValue(4) * fATR
            ' A triple where the three peaks hold the level, else a double
            Dim nTurns As Integer = If(k >= 2 AndAlso AtLevel(oSide, k - 2, k, fBand), 3, If(AtLevel(oSide, k - 1, k, fBand), 2, 0))
            If nTurns = 0 Then Continue For
            Dim nFirst As Integer = k - nTurns + 1
            Dim fLevel As Single = Enumerable.Range(nFirst, nTurns).Min(Function(i) oSide.afHigh(anPeaks(i)))
            Dim nCenter As Integer = oSide.Lowest(anPeaks(nFirst), anPeaks(k))
            Dim fCenter As Single = oSide.afLow(nCenter)
            Dim anGaps() As Integer = Enumerable.Range(nFirst, nTurns - 1).Select(Function(i) anPeaks(i + 1) - anPeaks(i)).ToArray()
            Dim nAnchor As Integer = oSide.Lowest(If(nFirst > 0, anPeaks(nFirst - 1), 0), anPeaks(nFirst))
            If fLevel - fCenter < mafParamValue(1) * fATR OrElse anGaps.Max() > mafParamValue(2) * anGaps.Min() OrElse fLevel - oSide.afLow(nAnchor) < mafParamValue(3) * fATR Then Continue For

            Dim fBreak As Double = fCenter - mafParamValue(6) * fATR
            For nRec As Integer = Math.Max(anPeaks(k) + 1, oSide.anPeaksFoundAt(k)) To oSide.NumRec - 1
                If oSide.afHigh(nRec) > fLevel + fBand OrElse (k + 1 < anPeaks.Length AndAlso nRec >= oSide.anPeaksFoundAt(k + 1) AndAlso AtLevel(oSide, nFirst, k + 1, fBand)) Then Exit For
                If oSide.afClose(nRec) < fBreak Then
                    Dim nEnd As Integer = Confirmed(oSide, nRec, CInt(mafParamValue(7)), Function(n) fBreak, -1)
                    If nEnd >= 0 Then
                        ' Drawn from the anchor through each peak and the low between, to the break
                        Dim anX As New List(Of Integer) From {nAnchor}
                        For i As Integer = nFirst To k - 1
                            anX.Add(anPeaks(i))
                            anX.Add(oSide.Lowest(anPeaks(i), anPeaks(i + 1)))
                        Next
                        anX.AddRange({anPeaks(k), nEnd})
                        Dim afY() As Single = anX.Select(Function(n, i) If(n = nEnd, oSide.afClose(n), If(i Mod 2 = 0, oSide.afLow(n), oSide.afHigh(n)))).ToArray()
                        AddPattern(oSide, If(oSide.nSign > 0, If(nTurns = 2, "DT", "TT"), If(nTurns = 2, "DB", "TB")), nAnchor, anPeaks(k), nEnd, -1, anX.ToArray(), afY,
                                   nEnd - nAnchor, (fLevel - fCenter) / fATR, nTurns)
                    End If
                    Exit For
                End If
            Next
        Next
    End Sub

    ''' <summary>Whether peaks nFrom to nTo lie within fBand of each other.</summary>
    Private Function AtLevel(ByVal oSide As CSide, ByVal nFrom As Integer, ByVal nTo As Integer, ByVal fBand As Single) As Boolean
        Dim afLevels() As Single = Enumerable.Range(nFrom, nTo - nFrom + 1).Select(Function(i) oSide.afHigh(oSide.anPeaks(i))).ToArray()
        Return afLevels.Max() - afLevels.Min() <= fBand
    End Function

End Class
