Imports Xunit

' 067_NSXLS19: RSI-X, the RSI at or below its low level: Long, at or above its high level: Short.
Public Class NSXLS19Tests

    <Fact>
    Public Sub RSIExtremeSystemFromTheRSIsFirstValue()
        ' RSI(3) on GR-1's bars: 0 on bar 3 (its first value), 91.2, 94.1, 96.1 on bars 9 to 11
        Assert.Equal({"3 2024-01-04 Long", "9 2024-01-10 Short", "10 2024-01-11 Short", "11 2024-01-12 Short"},
                     StartTests.RunOn("NSXLS19.CSystemRSIX", NSATMGroupRotationTests.mafDownUp))
        ' Levels 40 and 95 (periods 3): 33.3 on bar 4 too, only 96.1 above
        Assert.Equal({"3 2024-01-04 Long", "4 2024-01-05 Long", "11 2024-01-12 Short"},
                     StartTests.RunOn("NSXLS19.CSystemRSIX", NSATMGroupRotationTests.mafDownUp, "3", "40", "95"))
    End Sub

End Class
