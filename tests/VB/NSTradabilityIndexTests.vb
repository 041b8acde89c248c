Imports Xunit

' 056_NSTradabilityIndex: price retracement, retracement between pivots (from the data profile's
' peaks and valleys) and the tradability index, on closes that the tests make (Open = Close,
' High = Close + 1, Low = Close - 1).
Public Class NSTradabilityIndexTests

    Private Const NO_VALUE As String = "-3.402823E+38"

    ' Closes that rise by nStep a bar for nHalf bars from 100, fall back as long, and so on
    Private Shared Function Triangle(ByVal nBars As Integer, ByVal nHalf As Integer, ByVal fStep As Single) As Single()
        Return Enumerable.Range(0, nBars).Select(Function(n) 100 + fStep * Math.Min(n Mod (2 * nHalf), 2 * nHalf - n Mod (2 * nHalf))).ToArray()
    End Function

    <Fact>
    Public Sub PriceRetracementIsTheLastMoveAsAPercentOfTheStepBefore()
        Dim afCloses() As Single = {100, 110, 105, 108, 108, 112}
        ' Point 1, closes: 100 * (105 - 110) / |100 - 110| = -50, 100 * 3 / 5 = 60, 0 / 3; none where the step before is flat
        Assert.Equal({"PlotFullIndicator 1", "0 2024-01-01 " & NO_VALUE, "1 2024-01-02 " & NO_VALUE, "2 2024-01-03 -50", "3 2024-01-04 60",
                      "4 2024-01-05 0", "5 2024-01-06 " & NO_VALUE, "0 PlotFullScaleAuto scale"},
                     StartTests.RunOn("NSTradabilityIndex.CPriceRetracement", afCloses))
        ' Point 2, highs (type 2): a bar later, 100 * (106 - 111) / |101 - 111| = -50 on bar 3
        Assert.Equal("3 2024-01-04 -50", StartTests.RunOn("NSTradabilityIndex.CPriceRetracement", afCloses, "2", "2")(4))
    End Sub

    <Fact>
    Public Sub RetracementPlacesTheCloseInTheLastSwing()
        ' Peaks on bars 10, 30, valleys on 20, 40 (closes 100 to 120 by 2); the medium-term zigzag
        ' confirms the peak of bar 10 on bar 27 and the valley of bar 20 on bar 37
        Dim asLines() As String = StartTests.RunOn("NSTradabilityIndex.CRetracement", Triangle(50, 10, 2))
        ' Before two pivots are known: no value
        Assert.Equal("36 2024-02-06 " & NO_VALUE, asLines(37))
        ' Bar 37: the swing from the valley of bar 20 (low 99) to the peak of bar 30 (high 121, a 5%
        ' rise over the close of 106): (106 - 121) / 22 = -68.18%
        Assert.Equal("37 2024-02-07 -68.18182", asLines(38))
        ' Bar 47: from the peak of bar 30 to the valley of bar 40 (low 99): (114 - 99) / 22 = 68.18%
        Assert.Equal("47 2024-02-17 68.18182", asLines(48))
    End Sub

    <Fact>
    Public Sub TradabilityIndexScoresTheSwingBeforeACrossover()
        ' Averages of 15 and 40 closes cross upward on bar 78, while the last confirmed peak is that
        ' of bar 30 (close 130, high 131) and no valley is confirmed: the long entries of bars 0 to
        ' 29 (close 100 + n) had no risk and a reward of 100 * (31 - n) / 131, 377.86 in all. Over a
        ' window of 20 bars with one crossover: sqrt(0 + (377.86 / 20)^2) * pi * 20 = 1187.09,
        ' on bars 78 to 97; 0 elsewhere (the crossover down on bar 48 has no pivots before it)
        Dim asLines() As String = StartTests.RunOn("NSTradabilityIndex.CTradabilityIndex", Triangle(100, 30, 1), "20", "15", "40", "70")
        ' The index from bar 20 (its window) on, then the histogram from bar 0
        Dim asIndex() As String = asLines.Skip(1).Take(80).ToArray()
        Assert.Equal({"PlotFullIndicator 1", "PlotFullHistogram 2"}, {asLines(0), asLines(81)})
        Assert.Equal(Enumerable.Range(78, 20).Select(Function(n) n.ToString()), asIndex.Where(Function(s) Not s.EndsWith(" 0")).Select(Function(s) s.Split(" "c)(0)))
        Assert.Equal("78 2024-03-19 1187.09", asIndex(58))
        ' The histogram shows what is above the level of 70, and the level line runs across
        Assert.Equal("78 2024-03-19 1187.09", asLines(82 + 78))
        Assert.Equal("98 2024-04-08 70", asLines(82 + 98))
        Assert.Equal("0 PlotFullLine 0=70 to 99=70", asLines.Last())
    End Sub

End Class
