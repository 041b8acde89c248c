Imports Xunit

' 052_NSMoneyZoneThree: confluences of weekly levels (periods of 5 days, levels 1 apart, two levels
' make a confluence), over three flat weeks at 100 and a falling fourth.
Public Class NSMoneyZoneThreeTests

    <Fact>
    Public Sub ValueLineConfluenceBandsTheCloseWithTheNearestConfluences()
        ' The value lines of the first two Mondays (100) meet on bar 10: the band under the close from bar 11,
        ' over it once the close falls under 100; none above before (10000000) and none under after (0)
        Dim afBand()() As Single = FilterOnBars("NSMoneyZoneThree.CValueLineConfluence", NSMoneyZoneTwoTests.masWeeks, 1, 2, 5, 1, 1)
        Assert.Equal({10000000, 10000000, 10000000, 100}, {afBand(0)(10), afBand(0)(11), afBand(0)(15), afBand(0)(16)})
        Assert.Equal({0, 100, 100, 0}, {afBand(1)(10), afBand(1)(11), afBand(1)(15), afBand(1)(16)})
    End Sub

    <Fact>
    Public Sub VolumeAtPriceConfluenceBandsTheCloseWithTheNearestConfluences()
        ' Each flat week's greatest volume is at its lowest row, 99: a confluence at 99 from bar 11, over the close from bar 17
        Dim afBand()() As Single = FilterOnBars("NSMoneyZoneThree.CVolumeAtPriceConfluence", NSMoneyZoneTwoTests.masWeeks, 1, 2, 5, 1, 1)
        Assert.Equal({0, 99, 99, 0}, {afBand(1)(10), afBand(1)(11), afBand(1)(16), afBand(1)(17)})
        Assert.Equal(99, afBand(0)(17))
    End Sub

End Class
