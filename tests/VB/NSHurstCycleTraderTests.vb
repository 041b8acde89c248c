Imports Xunit

' 004_NSHurstCycleTrader: the valid trend-line calculator (CValidTrendLine), run through 003's
' VTL-B system from the start: a rising line fitted over the lows, broken by a close under the
' last low.
Public Class NSHurstCycleTraderTests

    ' A slow fall to bar 32, a rise of 2 a bar (the first step 2.8) to bar 40, then closes of 112 and down
    Private Shared ReadOnly mafRise() As Single = {116, 115.5, 115, 114.5, 114, 113.5, 113, 112.5, 112, 111.5, 111, 110.5, 110, 109.5, 109, 108.5,
        108, 107.5, 107, 106.5, 106, 105.5, 105, 104.5, 104, 103.5, 103, 102.5, 102, 101.5, 101, 100.5, 100, 102, 104.8, 106.8, 108.8, 110.8, 112.8, 114.8, 116.8, 112, 110, 108}

    <Fact>
    Public Sub BreakOfARisingLineIsShort()
        ' Bar 41 closes at 112 under bar 40's low 115.8
        Assert.Equal({"41 2024-02-11 Short"}, StartTests.RunOn("ValidTrendLine.CSystemVTLB", mafRise))
        ' One confirming bar: the signal waits for bar 42, which closes lower again
        Assert.Equal({"42 2024-02-12 Short"}, StartTests.RunOn("ValidTrendLine.CSystemVTLB", mafRise, "0", "0", "5", "0.95", "1"))
        ' A trend move of 20% is more than this rise of 16%: no signal
        Assert.Empty(StartTests.RunOn("ValidTrendLine.CSystemVTLB", mafRise, "0", "20", "5", "0.95", "0"))
    End Sub

End Class
