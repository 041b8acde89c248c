''' <summary>
''' Ranges (in no folder: written for this project from its callers, the pattern engine 089 and the
''' RNG systems of 057 and 060, and the parameters the language's PatternRange (085) names in this
''' order). The longest run of bars before a bar, Min Length to Max Length bars, whose highest high and
''' lowest low lie at most Max Width percent of their middle apart: a close above that band, held for
''' Confirm Bars closes, is a long break, one below it a short. A range starts after the last break.
''' </summary>
Public Class CPatternRanges
    Inherits CPatternChart

    Public Sub New()
        InitializePattern("Ranges", "RNG", "Ranges are stretches where the price holds within a narrow horizontal band; the close outside it confirms a move out of the range.",
                          {"Max Width", "Min Length", "Max Length", "Confirm Bars"},
                          {enuParamType.Float, enuParamType.Integer, enuParamType.Integer, enuParamType.Integer},
                          {3, 10, 100, 1}, {0, 2, 2, 1}, {100, 500, 500, 20},
                          {"RU", "RD"}, {"Range Break Up", "Range Break Down"}, {"Length", "Width"})
    End Sub

    ''' <summary>Breaks both ways are looked for on the bars as they are.</summary>
    Protected Overrides ReadOnly Property Mirrored As Boolean
        Get
            Return False
        End Get
    End Property

    Protected Overrides Sub Scan(ByVal oSide As CSide)
        Dim nLastBreak As Integer = -1
        For nRec As Integer = 1 To oSide.NumRec - 1
            Dim nStart As Integer = nRec - 1
            Dim fHigh As Single = oSide.afHigh(nStart), fLow As Single = oSide.afLow(nStart)
            While nStart - 1 > nLastBreak AndAlso nRec - nStart < mafParamValue(2) AndAlso
                  Math.Max(fHigh, oSide.afHigh(nStart - 1)) - Math.Min(fLow, oSide.afLow(nStart - 1)) <= mafParamValue(0) / 100 * (Math.Max(fHigh, oSide.afHigh(nStart - 1)) + Math.Min(fLow, oSide.afLow(nStart - 1))) / 2
                nStart -= 1
                fHigh = Math.Max(fHigh, oSide.afHigh(nStart))
                fLow = Math.Min(fLow, oSide.afLow(nStart))
            End While
            If nRec - nStart < mafParamValue(1) OrElse fHigh - fLow > mafParamValue(0) / 100 * (fHigh + fLow) / 2 Then Continue For
            Dim nDirection As Integer = If(oSide.afClose(nRec) > fHigh, 1, If(oSide.afClose(nRec) < fLow, -1, 0))
            If nDirection = 0 Then Continue For
            Dim fLevel As Single = If(nDirection > 0, fHigh, fLow)
            Dim nEnd As Integer = Confirmed(oSide, nRec, CInt(mafParamValue(3)), Function(n) fLevel, nDirection)
            If nEnd < 0 Then Continue For
            ' Drawn as the band from its first bar to the break
            AddPattern(oSide, If(nDirection > 0, "RU", "RD"), nStart, nRec - 1, nEnd, nDirection, {nStart, nRec, nRec, nStart}, {fHigh, fHigh, fLow, fLow}, nEnd - nStart, fHigh - fLow)
            nLastBreak = nRec
        Next
    End Sub

End Class
