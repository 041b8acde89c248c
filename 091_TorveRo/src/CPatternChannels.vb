''' <summary>
''' Channels (in no folder: written for this project from its caller, the pattern engine 089, and the
''' parameters the language's PatternChannel (085) names in this order). The resistance line through
''' the last two peaks and the support line through the last two troughs found, parallel (their gap
''' at the channel's first bar and at its last within a quarter of the wider of the two), the gap at
''' most Max Width percent of the price, Min Length to Max Length bars from the first of the four
''' pivots, every close between them within the lines: a close above the resistance, held for Confirm
''' Bars closes, is a long break, one below the support a short.
''' </summary>
Public Class CPatternChannels
    Inherits CPatternChart

    Private Const PARALLEL As Single = 0.25

    Public Sub New()
        InitializePattern("Channels", "CHN", "Channels are trends held between parallel support and resistance lines; the break of either line confirms a move out of them.",
                          {"Max Width", "Min Length", "Max Length", "Confirm Bars"},
                          {enuParamType.Float, enuParamType.Integer, enuParamType.Integer, enuParamType.Integer},
                          {10, 20, 100, 1}, {0, 3, 3, 1}, {100, 500, 500, 20},
                          {"CU", "CD"}, {"Channel Break Up", "Channel Break Down"}, {"Length", "Width"})
    End Sub

    ''' <summary>Breaks both ways are looked for on the bars as they are.</summary>
    Protected Overrides ReadOnly Property Mirrored As Boolean
        Get
            Return False
        End Get
    End Property

    Protected Overrides Sub Scan(ByVal oSide As CSide)
        Dim nPeak As Integer = -1, nTrough As Integer = -1
        For nRec As Integer = 1 To oSide.NumRec - 1
            ' The last two peaks and troughs found before this bar
            While nPeak + 1 < oSide.anPeaks.Length AndAlso oSide.anPeaksFoundAt(nPeak + 1) < nRec
                nPeak += 1
            End While
            While nTrough + 1 < oSide.anTroughs.Length AndAlso oSide.anTroughsFoundAt(nTrough + 1) < nRec
                nTrough += 1
            End While
            If nPeak < 1 OrElse nTrough < 1 Then Continue For
            Dim nP1 As Integer = oSide.anPeaks(nPeak - 1), nP2 As Integer = oSide.anPeaks(nPeak)
            Dim nT1 As Integer = oSide.anTroughs(nTrough - 1), nT2 As Integer = oSide.anTroughs(nTrough)
            Dim nStart As Integer = Math.Min(nP1, nT1), nLast As Integer = nRec - 1
            If nLast - nStart + 1 < mafParamValue(1) OrElse nLast - nStart + 1 > mafParamValue(2) Then Continue For

            Dim fUpA As Double, fUpB As Double, fLoA As Double, fLoB As Double
            CLeastSquares.PointSlope(nP1, oSide.afHigh(nP1), nP2, oSide.afHigh(nP2), fUpA, fUpB)
            CLeastSquares.PointSlope(nT1, oSide.afLow(nT1), nT2, oSide.afLow(nT2), fLoA, fLoB)
            Dim fnUp As Func(Of Integer, Double) = Function(n) CLeastSquares.Value(fUpA, fUpB, n)
            Dim fnLo As Func(Of Integer, Double) = Function(n) CLeastSquares.Value(fLoA, fLoB, n)
            Dim fGapStart As Double = fnUp(nStart) - fnLo(nStart), fGapEnd As Double = fnUp(nLast) - fnLo(nLast)
            If fGapStart <= 0 OrElse fGapEnd <= 0 OrElse Math.Abs(fGapStart - fGapEnd) > PARALLEL * Math.Max(fGapStart, fGapEnd) OrElse
               fGapEnd > mafParamValue(0) / 100 * oSide.afClose(nLast) OrElse
               Enumerable.Range(nStart, nLast - nStart + 1).Any(Function(n) oSide.afClose(n) > fnUp(n) OrElse oSide.afClose(n) < fnLo(n)) Then Continue For

            Dim nDirection As Integer = If(oSide.afClose(nRec) > fnUp(nRec), 1, If(oSide.afClose(nRec) < fnLo(nRec), -1, 0))
            If nDirection = 0 Then Continue For
            Dim nEnd As Integer = Confirmed(oSide, nRec, CInt(mafParamValue(3)), If(nDirection > 0, fnUp, fnLo), nDirection)
            If nEnd < 0 Then Continue For
            ' Drawn as the channel's two lines from its first bar to the break
            AddPattern(oSide, If(nDirection > 0, "CU", "CD"), nStart, nLast, nEnd, nDirection, {nStart, nRec, nRec, nStart},
                       {CSng(fnUp(nStart)), CSng(fnUp(nRec)), CSng(fnLo(nRec)), CSng(fnLo(nStart))}, nEnd - nStart, CSng(fGapEnd))
        Next
    End Sub

End Class
