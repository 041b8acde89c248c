Imports Xunit

' 016_NSiZones: the demand and supply zone indicators and the four systems on them, on the bars of
' NSZ3Tests (zones found by 049's modiZonesUtils); sensitivity 0.5, ATR 2, pivot tolerance 3,
' projection 12, excursion 3 (and signal period 1 for the systems).
Public Class NSiZonesTests

    <Fact>
    Public Sub DemandZoneIsDrawnFromItsPivotToItsLastBar()
        ' Low pivot of bar 6: bottom 98 (its low), top 100 (the open of that bearish bar), from bar 7 to bar 13;
        ' the next zone (97 to 100.5, pivot of bar 13) starts on bar 14, right after it
        Assert.Equal({"6 PlotPriceLine 6=98 to 13=98", "6 PlotPriceLine 6=100 to 13=100", "13 PlotPriceLine 13=97 to 15=97", "13 PlotPriceLine 13=100.5 to 15=100.5"},
                     NSZ3Tests.RunBars("NSiZones.CIndDemand", NSZ3Tests.mafDemandBars, "0.5", "2", "3", "12", "3"))
    End Sub

    <Fact>
    Public Sub SupplyZoneIsDrawnFromItsPivotToItsLastBar()
        ' High pivot of bar 6: top 102 (its high), bottom 100 (the open of that bullish bar); then 103 and 99.5 from bar 14
        Assert.Equal({"6 PlotPriceLine 6=102 to 13=102", "6 PlotPriceLine 6=100 to 13=100", "13 PlotPriceLine 13=103 to 15=103", "13 PlotPriceLine 13=99.5 to 15=99.5"},
                     NSZ3Tests.RunBars("NSiZones.CIndSupply", NSZ3Tests.SupplyBars(), "0.5", "2", "3", "12", "3"))
    End Sub

    ' A system buys on a close above its zone line after the previous low reached it, and sells on
    ' a close below it after the previous high reached it (the line unchanged for a bar)
    <Fact>
    Public Sub SystemsEnterAtTheBottomOrTopOfTheZone()
        Dim asParams() As String = {"0.5", "2", "3", "12", "3", "1"}
        ' Bottom 98: close 97.5 after a high of 102.5 (Short); from bar 14 bottom 97: close 101 after a low of 97 (Long)
        Assert.Equal({"13 2024-01-14 Short", "15 2024-01-16 Long"}, NSZ3Tests.RunBars("NSiZones.CSystemDemandBottom", NSZ3Tests.mafDemandBars, asParams))
        ' Top 100, then 100.5: the same bars cross it
        Assert.Equal({"13 2024-01-14 Short", "15 2024-01-16 Long"}, NSZ3Tests.RunBars("NSiZones.CSystemDemandTop", NSZ3Tests.mafDemandBars, asParams))
        ' Supply bottom 100, then 99.5: close 102.5 after a low of 100 (Long); close 99 after a high of 103 (Short)
        Assert.Equal({"13 2024-01-14 Long", "15 2024-01-16 Short"}, NSZ3Tests.RunBars("NSiZones.CSystemSupplyBottom", NSZ3Tests.SupplyBars(), asParams))
        ' Supply top 102, then 103
        Assert.Equal({"13 2024-01-14 Long", "15 2024-01-16 Short"}, NSZ3Tests.RunBars("NSiZones.CSystemSupplyTop", NSZ3Tests.SupplyBars(), asParams))
    End Sub

    <Fact>
    Public Sub ZoneEndsWhereTheCloseBreaksItByTheExcursion()
        ' Excursion 0: the close of 97.5 on bar 13 is below the bottom 98, so the first zone ends at
        ' bar 12, a bar early; the next one (pivot of bar 13, confirmed on bar 14) follows
        Assert.Equal({"6 PlotPriceLine 6=98 to 12=98", "6 PlotPriceLine 6=100 to 12=100", "13 PlotPriceLine 13=97 to 15=97", "13 PlotPriceLine 13=100.5 to 15=100.5"},
                     NSZ3Tests.RunBars("NSiZones.CIndDemand", NSZ3Tests.mafDemandBars, "0.5", "2", "3", "12", "0"))
    End Sub

End Class
