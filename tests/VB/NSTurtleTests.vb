Imports Xunit

' 034_NSTurtle: the two turtle systems on closes that break out of a flat run and fall back.
Public Class NSTurtleTests

    <Fact>
    Public Sub BollingerBreakoutGoesLongAboveTheUpperBandAndShortBelowTheLower()
        ' Periods 3, bandwidth 1: 110 after 100s closes over the upper band (about 108), 90 after 110s under the lower (about 94)
        Assert.Equal({"5 2024-01-06 Long", "8 2024-01-09 Short"},
                     StartTests.RunOn("NSTurtle.CTurtleBollingerBreak", New Single() {100, 100, 100, 100, 100, 110, 110, 110, 90, 90}, "3", "1"))
        ' 12 on bar 3 already lies under the lower band (about 13.6), so 5 under it on bar 4, the
        ' first bar tested, is no new break
        Assert.Empty(StartTests.RunOn("NSTurtle.CTurtleBollingerBreak", New Single() {20, 20, 20, 12, 5, 5}, "3", "1"))
    End Sub

    <Fact>
    Public Sub DualSMAFollowsTheFastAverageAcrossTheSlowOne()
        ' 2 and 4 bars: 102 over 101 on bar 5; 104 under 105 on bar 8
        Assert.Equal({"5 2024-01-06 Long", "8 2024-01-09 Short"},
                     StartTests.RunOn("NSTurtle.CTurtleDualSMA", New Single() {100, 100, 100, 100, 100, 104, 108, 108, 100, 96, 92, 92}, "2", "4"))
    End Sub

    <Fact>
    Public Sub TurtleStopOfALongTrailsTheLowestLowOfTheLastBars()
        ' 3 bars: 99 (lows before entry on bar 6), 103 once bars 5 to 7 lie over it; bar 8's low of 99 hits it
        Assert.Equal({"6 2024-01-07 99", "7 2024-01-08 99", "8 2024-01-09 103 exit"},
                     StartTests.RunOn("NSTurtle.CTurtleStop", New Single() {100, 100, 100, 100, 100, 104, 108, 108, 100, 96, 92, 92}, "3", "entry=6"))
    End Sub

End Class
