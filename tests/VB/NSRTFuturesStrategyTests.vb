Imports Xunit

' 010_NSRTFuturesStrategy: the RT futures systems
Public Class NSRTFuturesStrategyTests

    <Fact>
    Public Sub EnergyGapBeyondTheATR()
        ' Flat at 100 (ATR 1), a gap up on bar 20 from the high of 100.5 to an open of 102 that
        ' closes above it, and a gap down on bar 25 from the low of 102 to 100.4 that closes back
        ' above it (102.2)
        Dim oRows As New List(Of Single())
        oRows.AddRange(Enumerable.Repeat(New Single() {100, 100.5F, 99.5F, 100, 1000}, 20))
        oRows.Add({102, 103, 101.8F, 102.5F, 1000})
        oRows.AddRange(Enumerable.Repeat(New Single() {102.5F, 103, 102, 102.5F, 1000}, 4))
        oRows.Add({100.4F, 102.5F, 100.2F, 102.2F, 1000})
        ' Gap Threshold 1 ATR: the gap up holds to the close: Long; the gap down does not
        Assert.Equal({"20 2024-01-21 Long"}, RunRows("NSRTFuturesStrategy.CSystemRTEnergy", oRows, "1", "0"))
        ' Aggressive: the gap alone is enough
        Assert.Equal({"20 2024-01-21 Long", "25 2024-01-26 Short"}, RunRows("NSRTFuturesStrategy.CSystemRTEnergy", oRows, "1", "-1"))
    End Sub

    <Fact>
    Public Sub MetalsChannelBreakoutWithTheTrend()
        ' After 100 bars of trend and 10 flat, the close of bar 110 leaves the 50-bar channel
        ' (long) or the 24-bar channel (short) in the trend's direction, with the EMA spread
        ' (25 against 50 and 100) beyond the 14-bar ATR
        Assert.Equal({"110 2024-04-20 Long"}, RunRows("NSRTFuturesStrategy.CSystemRTMetals", Trend(0.5F)))
        Assert.Equal({"110 2024-04-20 Short"}, RunRows("NSRTFuturesStrategy.CSystemRTMetals", Trend(-0.5F)))
        ' Fewer than 51 bars: nothing
        Assert.Empty(RunRows("NSRTFuturesStrategy.CSystemRTMetals", Trend(0.5F).Take(50)))
    End Sub

    Private Shared Function Trend(ByVal fStep As Single) As IEnumerable(Of Single())
        Dim afClose() As Single = Enumerable.Range(0, 100).Select(Function(n) 125 + fStep * (n - 50)).Concat(Enumerable.Repeat(125 + fStep * 49, 10)).Concat({125 + fStep * 54}).ToArray()
        Return Swing(afClose)
    End Function

    <Fact>
    Public Sub EMiniOscillatorCrossingsOnASwingingMarket()
        ' A 40-bar sine of 10 around 100: past its 87-bar warm-up the GMMA's standard score
        ' crosses -0.5 on the falling halves (bars 101, 141) and 0.5 on the rising one (121),
        ' with the RSI having swung past 70 and 30 within 20 bars; each crossing gives its bar
        ' and the three after
        Dim afClose() As Single = Enumerable.Range(0, 160).Select(Function(n) CSng(100 + 10 * Math.Sin(2 * Math.PI * n / 40))).ToArray()
        Dim asLines() As String = RunRows("NSRTFuturesStrategy.CSystemRTeMini", Swing(afClose))
        Assert.Equal(Enumerable.Range(101, 4).Select(Function(n) n & " Short").Concat(Enumerable.Range(121, 4).Select(Function(n) n & " Long")).Concat(Enumerable.Range(141, 4).Select(Function(n) n & " Short")),
                     asLines.Select(Function(s) s.Split(" "c)(0) & " " & s.Split(" "c)(2)))
    End Sub

    ' Bars on the closes, each 0.5 beyond its open and close
    Friend Shared Function Swing(ByVal afClose() As Single) As IEnumerable(Of Single())
        Return afClose.Select(Function(c, n) New Single() {If(n = 0, c, afClose(n - 1)), Math.Max(c, If(n = 0, c, afClose(n - 1))) + 0.5F, Math.Min(c, If(n = 0, c, afClose(n - 1))) - 0.5F, c, 1000})
    End Function

End Class
