Imports CallaRo
Imports Xunit

' 068_NSSqueezeTrader: the Bollinger bandwidth, the Heikin-Ashi trend, the KB squeeze momentum,
' the classic and KB squeeze systems and the squeeze momentum stop.
Public Class NSSqueezeTraderTests

    ' Flat at 100 for 12 bars (a squeeze), then 103, 104, 100, 96
    Private Shared ReadOnly mafFlatThenBreak() As Single = {100, 100, 100, 100, 100, 100, 100, 100, 100, 100, 100, 100, 103, 104, 100, 96}

    <Fact>
    Public Sub BandwidthIsTheDistanceBetweenTheBands()
        ' Periods 3, 1 deviation: 2 standard deviations, from bar 3; e.g. 102, 104, 100 (sd 1.633)
        Assert.Equal({"PlotFullIndicator 1", "0 2024-01-01 0", "1 2024-01-02 0", "2 2024-01-03 0", "3 2024-01-04 3.265991", "4 2024-01-05 3.77124", "5 2024-01-06 5.65686"},
                     StartTests.RunOn("NSSqueezeTrader.CBBBandwidth", {100, 102, 104, 100, 100, 106}, "3", "1").Take(7))
    End Sub

    <Fact>
    Public Sub HeikinAshiTrendAgainstTheMidpointOfItsRange()
        ' Periods 3: the HA close (the close here) over the midpoint of the 3-bar HA high and low,
        ' e.g. 106 over (109 + 102.5) / 2 on bar 5, 104 under (109 + 103) / 2 on bar 6
        Dim asLines() As String = StartTests.RunOn("NSSqueezeTrader.CHATrend", {100, 102, 104, 106, 108, 106, 104, 102, 100}, "3")
        Assert.Equal({"0", "0", "0", "1", "1", "1", "-1", "-1", "-1"}, asLines.Skip(1).Take(9).Select(Function(s) s.Split(" "c)(2)))
    End Sub

    <Fact>
    Public Sub KBSqueezeHistogramIsTheMomentumAroundZero()
        ' Momentum(2) over 100, averaged over 1 bar, from the Keltner period (5): 0 while flat, 3 on
        ' bar 12 (103 / 100), 4, -2.91 (100 / 103), -7.69 (96 / 104)
        Dim asLines() As String = StartTests.RunOn("NSSqueezeTrader.CKBSqueeze", mafFlatThenBreak, "5", "2", "5", "3", "1", "2", "1")
        Assert.Equal({"5 2024-01-06 0", "11 2024-01-12 0", "12 2024-01-13 3", "13 2024-01-14 4", "14 2024-01-15 -2.912621", "15 2024-01-16 -7.692307"},
                     asLines.Where(Function(s) {"5", "11", "12", "13", "14", "15"}.Contains(s.Split(" "c)(0)) AndAlso Not s.Contains("Plot")).Select(Function(s) s.Split({" colour "}, StringSplitOptions.None)(0)))
    End Sub

    <Fact>
    Public Sub ClassicSqueezeSystemTakesTheBreakoutOfANarrowBand()
        ' BB 5/2, ATR 3 of the bar before, times 4, breakout channel 5: the bandwidth of bar 11 is 0
        ' (under 8) and 103 tops the 5-bar high 101: Long; 96 falls under the 5-bar low 99 with the
        ' bandwidth 6.5 under 4 ATRs: Short
        Assert.Equal({"12 2024-01-13 Long", "15 2024-01-16 Short"}, StartTests.RunOn("NSSqueezeTrader.CSystemClassicSqueeze", mafFlatThenBreak, "5", "2", "3", "1", "4", "5"))
        ' A level of 0 ATRs: no squeeze, no signal
        Assert.Empty(StartTests.RunOn("NSSqueezeTrader.CSystemClassicSqueeze", mafFlatThenBreak, "5", "2", "3", "1", "0", "5"))
    End Sub

    <Fact>
    Public Sub KBSqueezeSystemTradesTheReleaseWithTheMomentum()
        ' The Bollinger bands (5, 2) leave the Keltner channel (5, ATR 3, 1) on bar 13 with the
        ' momentum at 4: Long; they are back inside on bar 14 and leave again on bar 15 at -7.69: Short
        Assert.Equal({"13 2024-01-14 Long", "15 2024-01-16 Short"}, StartTests.RunOn("NSSqueezeTrader.CSystemKBSqueeze", mafFlatThenBreak, "5", "2", "5", "3", "1", "2", "1"))
        ' Asked from any later bar on, during a rise that keeps the bands outside the channel, it
        ' gives what the whole run gives from there: no release on the first bar asked for
        Dim oDP As CDP = StartTests.LoadBars({100, 100, 100, 100, 100, 100, 100, 100, 100, 100, 100, 100, 103, 106, 109, 112, 115})
        Dim asAll() As String = ValdeDorTests.SignalsIn("NSSqueezeTrader.CSystemKBSqueeze", oDP, 0, 16, 5, 2, 5, 3, 1, 2, 1)
        For n As Integer = 6 To 16
            Assert.Equal(asAll.Where(Function(s) CInt(s.Split(" "c)(0)) >= n), ValdeDorTests.SignalsIn("NSSqueezeTrader.CSystemKBSqueeze", oDP, n, 16, 5, 2, 5, 3, 1, 2, 1))
        Next
    End Sub

    <Fact>
    Public Sub StopExitsWhenTheMomentumTurnsForARunOfBars()
        ' Momentum(2) rises 103, 104.95, 106.8, 108.5 (bar 5), then falls 106.4, 102.6 (bars 6, 7)
        Dim afClose() As Single = {100, 101, 103, 106, 110, 115, 117, 118}
        ' Two bars against a long taken at bar 3: the second, bar 7
        Dim tLong As INorriVo.TypeExitInfo = NSSwing13Tests.ExitOf("NSSqueezeTrader.CStopSqueeze", afClose, True, 3, 2, 1, 0, 2)
        Assert.Equal(7, tLong.nExitBar)
        Assert.Equal(enuStops.KBSqueeze, tLong.nSigExit)
        ' One bar: bar 6; a short taken at bar 3 exits on the first rise, bar 4
        Assert.Equal(6, NSSwing13Tests.ExitOf("NSSqueezeTrader.CStopSqueeze", afClose, True, 3, 2, 1, 0, 1).nExitBar)
        Assert.Equal(4, NSSwing13Tests.ExitOf("NSSqueezeTrader.CStopSqueeze", afClose, False, 3, 2, 1, 0, 1).nExitBar)
        ' Only while the momentum is on the short side of 100: it stays over 100, so no exit
        Dim tShort As INorriVo.TypeExitInfo = NSSwing13Tests.ExitOf("NSSqueezeTrader.CStopSqueeze", afClose, False, 3, 2, 1, 1, 1)
        Assert.Equal(enuStops.enuStopNone, tShort.nSigExit)
        Assert.Equal(7, tShort.nExitBar)
    End Sub

End Class
