Imports Xunit

' 009_NSIntrinsicTrend: pivots (Major Pivot Sense 2 ATRs) start a least-squares line over the
' typical prices since the pivot; the read-outs and both bounce systems work from it.
Public Class NSIntrinsicTrendTests

    ' Flat to bar 15, up to a high at bar 23, down to a low at bar 29, up again with a dip at bar 37
    Private Shared ReadOnly mafTrend() As Single = {100, 100, 100, 100, 100, 100, 100, 100, 100, 100, 100, 100, 100, 100, 100, 100,
        102, 104, 106, 108, 110, 112, 114, 116, 113, 110, 107, 104, 101, 98, 101, 104, 107, 110, 113, 116, 119, 116, 121, 124}

    ' The value printed for bar n (the first line that has it)
    Private Shared Function ValueAt(ByVal asLines() As String, ByVal nBar As Integer) As String
        Return asLines.First(Function(s) s.StartsWith(nBar & " ")).Split(" "c)(2)
    End Function

    <Fact>
    Public Sub TrendLineAndBands()
        ' The high at bar 23 is confirmed at bar 25 (high 111 under 117 - 2 ATR): the line runs from
        ' bar 23 through the straight fall (centre = close), and bar 30's 101 bends it to
        ' 115 - 2.5 * 7 = 97.5, with bands at the root-mean-square residual sqrt(3.5^2 / 8)
        Dim asLines() As String = StartTests.RunOn("NSIntrinsicTrend.CIntrinsicTrendIndLine", mafTrend, "2", "1", "1")
        Assert.Equal({"27 2024-01-28 104", "27 2024-01-28 104", "27 2024-01-28 104"}, asLines.Where(Function(s) s.StartsWith("27 ")).ToArray())
        Assert.Equal({"30 2024-01-31 97.5", "30 2024-01-31 96.26257", "30 2024-01-31 98.73743"}, asLines.Where(Function(s) s.StartsWith("30 ")).ToArray())
    End Sub

    <Fact>
    Public Sub ReadOuts()
        ' Length: bars since the pivot bar 23; slope: % a bar from the centre where the trend turned
        ' (bar 25: 110 -> 107); smoothness: -100 x the correlation in a down trend (a straight fall: 100)
        Assert.Equal("4", ValueAt(StartTests.RunOn("NSIntrinsicTrend.CIntrinsicTrendIndLength", mafTrend, "2"), 27))
        Assert.Equal("-2.727273", ValueAt(StartTests.RunOn("NSIntrinsicTrend.CIntrinsicTrendIndTrendSlope", mafTrend, "2"), 26))
        Dim asSmooth() As String = StartTests.RunOn("NSIntrinsicTrend.CIntrinsicTrendIndSmoothness", mafTrend, "2")
        Assert.Equal("100", ValueAt(asSmooth, 28))
        Assert.Equal("96.22504", ValueAt(asSmooth, 30))
    End Sub

    <Fact>
    Public Sub LineBounce()
        ' Warmup 3: short where the close ends on or under the line after the high went over it,
        ' from bar 27 (23 + 4); long from bar 33 (pivot low 29 + 4); not on bars 37-39, which close
        ' under the line
        Dim asLines() As String = StartTests.RunOn("NSIntrinsicTrend.CIntrinsicTrendSysTrendLineBounce", mafTrend, "2", "3")
        Assert.Equal({"27 2024-01-28 Short", "28 2024-01-29 Short", "29 2024-01-30 Short", "33 2024-02-03 Long", "34 2024-02-04 Long", "35 2024-02-05 Long", "36 2024-02-06 Long"},
                     asLines.Where(Function(s) CInt(s.Split(" "c)(0)) > 15).ToArray())
    End Sub

    <Fact>
    Public Sub BandBounce()
        ' Bandwidth 1: the same, and bars 38 and 39 close back over the lower band (120.66, 123.11)
        ' after closing or trading under it
        Dim asLines() As String = StartTests.RunOn("NSIntrinsicTrend.CIntrinsicTrendSysBandBounce", mafTrend, "2", "1", "3")
        Assert.Equal({"27 2024-01-28 Short", "28 2024-01-29 Short", "29 2024-01-30 Short", "33 2024-02-03 Long", "34 2024-02-04 Long", "35 2024-02-05 Long", "36 2024-02-06 Long", "38 2024-02-08 Long", "39 2024-02-09 Long"},
                     asLines.Where(Function(s) CInt(s.Split(" "c)(0)) > 15).ToArray())
    End Sub

End Class
