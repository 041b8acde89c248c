Imports Xunit

' 020_NSWelvovex: the KST turning-point system, the smoothed RSI crossing its own average, and the
' KST of CIndicators2Lib that the first rests on.
Public Class NSWelvovexTests

    <Fact>
    Public Sub KnowSureThingSystemSignalsTurnsOnTheWrongSideOfZero()
        ' All periods 1: KST = 10 x the one-bar rate of change. It falls while above zero on bar 2
        ' (Short), falls further below zero on bars 3 and 4, and turns up below zero on bar 5 (Long)
        Assert.Equal({"2 2024-01-03 Short", "5 2024-01-06 Long"},
                     StartTests.RunOn("NSWelvovex.CSystemKST_R", {10, 11, 12, 11.5, 11, 10.9}, "1", "1", "1", "1", "1", "1"))
    End Sub

    <Fact>
    Public Sub KnowSureThingWeighsItsFourAveragedRatesOfChange()
        ' Rates of change of 10% over one bar and 21% over two: 1, 2 and 3 times the first three
        ' (one-bar) averages plus 4 times the last (two-bar) one
        Dim afClose() As Single = {100, 110, 121, 133.1}
        Dim afKST() As Single = Nothing
        Assert.True(New NSWelvovex.CIndicators2Lib().indKnowSureThing(0, 4, afClose, 1, 1, 1, 2, 1, 1, afKST, New GartaRa.CIndicatorLib))
        Assert.Equal({0.0F, 0.0F}, {afKST(0), afKST(1)})
        Assert.Equal(6 * 10 + 4 * 21, afKST(3), 2)
        ' A rate of change and its average longer than the bars: no KST
        Assert.False(New NSWelvovex.CIndicators2Lib().indKnowSureThing(0, 4, afClose, 1, 1, 1, 3, 1, 2, afKST, New GartaRa.CIndicatorLib))
    End Sub

    <Fact>
    Public Sub SmoothedRSISystemSignalsCrossingsOfItsAverage()
        ' RSI 2 (as its 1-bar average) against its 2-bar average: 25 below 37.5 on bar 4, 62.5 above
        ' 43.75 on bar 5 (Long); 90.6 above 85.9 on bar 7, 45.3 below 68 on bar 8 (Short)
        Dim afClose() As Single = {10, 11, 12, 11, 10, 11, 12, 13, 12, 11}
        Assert.Equal({"5 2024-01-06 Long", "8 2024-01-09 Short"}, StartTests.RunOn("NSWelvovex.CSystemRSM_C", afClose, "2", "1", "2"))
        ' Fewer bars than the RSI and its average need: no signals
        Assert.Empty(StartTests.RunOn("NSWelvovex.CSystemRSM_C", {10, 11}, "2", "1", "2"))
    End Sub

End Class
