Imports Xunit

' 013_NSRTX3: the three RTX-3 systems, on a 40-bar sine of 10 around 100 (troughs on bars 30, 70,
' 110 ..., peaks on 10, 50, 90 ...)
Public Class NSRTX3Tests

    Private Shared ReadOnly moSine As IEnumerable(Of Single()) = NSRTFuturesStrategyTests.Swing(Enumerable.Range(0, 100).Select(Function(n) CSng(100 + 10 * Math.Sin(2 * Math.PI * n / 40))).ToArray())

    ' The bars and signals of the lines
    Private Shared Function Signals(ByVal sProgID As String) As String()
        Return RunRows(sProgID, moSine).Select(Function(s) s.Split(" "c)(0) & " " & s.Split(" "c)(2)).ToArray()
    End Function

    <Fact>
    Public Sub RTX3AFromTwoRSIPeakSystems()
        ' RSI 6 (levels 20/80) and RSI 4 (5/95) each turn back from beyond their levels a bar
        ' after each trough (Long) and peak (Short)
        Dim asOne() As String = {"31 Long", "51 Short", "71 Long", "91 Short"}
        Assert.Equal(asOne.Concat(asOne), Signals("NSRTX3.CSystemRTX3A"))
    End Sub

    <Fact>
    Public Sub RTX3BOnTheCCIsZeroLine()
        ' CCI 9 changes sign half its window (4 bars) after each trough (Long) and peak (Short),
        ' from bar 19 on
        Assert.Equal({"34 Long", "54 Short", "74 Long", "94 Short"}, Signals("NSRTX3.CSystemRTX3B"))
    End Sub

    <Fact>
    Public Sub RTX3CFromFourSources()
        Dim asLines() As String = Signals("NSRTX3.CSystemRTX3C")
        ' RSI 9 crossing back over 25/75, RSI 4 over 5/95, Trix momentum 11 peaks, and the low
        ' (high) back inside the 5-bar channel after touching it, closing clear of its bottom
        ' (top) tenth
        Assert.Equal({"34 Long", "54 Short", "74 Long", "94 Short"}, asLines.Take(4))
        Assert.Equal({"31 Long", "51 Short", "71 Long", "91 Short"}, asLines.Skip(4).Take(4))
        Assert.Contains("44 Short", asLines.Skip(8))
        Assert.Equal({"2 Long", "12 Short", "32 Long", "52 Short", "72 Long", "92 Short"}, asLines.Skip(asLines.Length - 6))
    End Sub

End Class
