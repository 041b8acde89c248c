Imports Xunit

' 017_NSFVE: the FVE oscillator (volume of bars that close up, less that of bars that close down,
' over all volume in the period, in percent), its crossover and its divergence from price.
Public Class NSFVETests

    ' Six bars down, six up, six down, 1 a bar on volume 1000
    Private Shared ReadOnly moTurns As List(Of Single()) = Bars(Run(6, -1).Concat(Run(6, 1)).Concat(Run(6, -1)).ToArray())

    <Fact>
    Public Sub OscillatorOverThreeBars()
        Dim asLines() As String = RunRows("NSFVE.CFVEOscillator", moTurns, "3")
        ' From bar 4 (after the period): -100 in the fall, -33 and 33 across the turn, 100 in the rise
        Assert.Contains("3 2024-01-04 0", asLines)
        Assert.Contains("6 2024-01-07 -100", asLines)
        Assert.Contains("7 2024-01-08 -33.33334", asLines)
        Assert.Contains("8 2024-01-09 33.33334", asLines)
        Assert.Contains("9 2024-01-10 100", asLines)
    End Sub

    <Fact>
    Public Sub CrossoverOfShortAndLongFVE()
        ' FVE over 2 bars crosses FVE over 4 bars on the first bar of each turn
        Assert.Equal({"7 2024-01-08 Long", "13 2024-01-14 Short"}, RunRows("NSFVE.CFVECSystem", moTurns, "2", "4"))
        ' Without an oscillator (a period of 0, or one past the data) neither system signals
        Assert.Empty(RunRows("NSFVE.CFVECSystem", moTurns, "0", "4"))
        Assert.Empty(RunRows("NSFVE.CFVEDSystem", moTurns, "0", "3"))
        Assert.Empty(RunRows("NSFVE.CFVEDSystem", moTurns, "30", "3"))
    End Sub

    <Fact>
    Public Sub DivergenceFromPrice()
        ' Up 5, down 2 a bar for 3, then up 1 on three times the volume: the FVE's 3-bar slope turns
        ' up on bar 9 while the closes' slope still falls: Long; the mirror gives Short
        Dim afSteps() As Single = Run(5, 1).Concat(Run(3, -2)).Concat({1.0F}).ToArray()
        Dim afVolume() As Single = Run(8, 1000).Concat({3000.0F}).ToArray()
        Assert.Equal({"9 2024-01-10 Long"}, RunRows("NSFVE.CFVEDSystem", Bars(afSteps, afVolume), "3", "3"))
        Assert.Equal({"9 2024-01-10 Short"}, RunRows("NSFVE.CFVEDSystem", Bars(afSteps.Select(Function(f) -f).ToArray(), afVolume), "3", "3"))
        ' The same after 4850 flat bars: the slopes' sums over record numbers in the thousands still
        ' give Long
        Assert.Equal({"4859 2037-04-21 Long"}, RunRows("NSFVE.CFVEDSystem", Bars(Run(4850, 0).Concat(afSteps).ToArray(), Run(4850, 1000).Concat(afVolume).ToArray()), "3", "3"))
    End Sub

End Class
