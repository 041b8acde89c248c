Imports Xunit

' 058_NSIchiCloud: the Ichimoku lines and cloud, the conversion/base cross, the two cloud bounces
' and the cloud's trailing stop, run from the start (bars from StartTests: High = Close + 1,
' Low = Close - 1, Open = Close, unless written out)
Public Class NSIchiCloudTests

    Private Shared ReadOnly mafClose() As Single = {10, 12, 11, 15, 14}

    <Fact>
    Public Sub BaseLineIsTheMidpointOfTheRange()
        ' Over 3 bars: bar 3's highs 13, 12, 16 and lows 11, 10, 14 give (16 + 10) / 2
        Assert.Equal({"PlotPriceIndicator 1", "0 2024-01-01 10", "1 2024-01-02 11", "2 2024-01-03 11", "3 2024-01-04 13", "4 2024-01-05 13"},
                     StartTests.RunOn("NSIchiCloud.CBaseLine", mafClose, "3"))
    End Sub

    <Fact>
    Public Sub LaggingSpanIsTheCloseMovedBack()
        ' Lag 2: bar 0 holds bar 2's close; the last two bars are not drawn
        Assert.Equal({"PlotPriceIndicator 1", "0 2024-01-01 11", "1 2024-01-02 15", "2 2024-01-03 14"},
                     StartTests.RunOn("NSIchiCloud.CLaggingSpan", mafClose, "2"))
    End Sub

    <Fact>
    Public Sub CloudSpansAreLedForward()
        ' Conversion 1 bar (the bar's midpoint, its close), base 2, span B 3, led 2 bars: span A at
        ' bar 4 is bar 2's (11 + 11.5) / 2, at the second bar past the last (14 + 14.5) / 2
        Assert.Equal({"PlotPriceIndicator 1", "2 2024-01-03 10", "3 2024-01-04 11.5", "4 2024-01-05 11.25", "5 +1 14", "6 +2 14.25",
                      "PlotPriceIndicator 2", "2 2024-01-03 10", "3 2024-01-04 11", "4 2024-01-05 11", "5 +1 13", "6 +2 13"},
                     StartTests.RunOn("NSIchiCloud.CIchiCloud", mafClose, "1", "2", "3", "2"))
    End Sub

    <Fact>
    Public Sub CrossOfConversionAndBaseLine()
        ' Conversion 1 bar (the close), base 3: the close falls under the base on bar 3 (8 < 9,
        ' after 10 = 10), rises over it on bar 5 (12 > 10 after 8 < 9) and falls under it on bar 7;
        ' equal lines give nothing, nor does staying on one side (bars 4, 6)
        Assert.Equal({"3 2024-01-04 Short", "5 2024-01-06 Long", "7 2024-01-08 Short"},
                     StartTests.RunOn("NSIchiCloud.CSystemCBCross", {10, 10, 10, 8, 8, 12, 12, 7}, "1", "3"))
    End Sub

    ' Conversion 1, base 2, span B 4 (8 for the red cloud), led 2 bars, no ATR band, look-back 3
    <Fact>
    Public Sub BounceOffSpanA()
        ' A first bar at 60, then a rise: with span B over 4 bars span A lies above it (bar 11: 25.5
        ' over 23); bar 10's low 27 lay above span A (23.5), bar 11's low 25 touches it and its close
        ' 26 stays above: a buy. Over 12 bars the 60 holds span B (35) above span A: no buy
        Dim afClose() As Single = {60, 10, 12, 14, 16, 18, 20, 22, 24, 26, 28, 26}
        Assert.Equal({"11 2024-01-12 Long"}, StartTests.RunOn("NSIchiCloud.CSystemCouldBounce", afClose, "1", "2", "4", "2", "0", "3"))
        Assert.Empty(StartTests.RunOn("NSIchiCloud.CSystemCouldBounce", afClose, "1", "2", "12", "2", "0", "3"))
        ' A fall puts span A under span B; bar 10's high 21 lay under span A (24.5), and bar 11's
        ' close 24, over span A (22.5) but under span B (25), falls on bar 12 to 19, under span A
        ' (20.5): a sell
        Assert.Equal({"12 2024-01-13 Short"}, StartTests.RunOn("NSIchiCloud.CSystemCouldBounce", {40, 38, 36, 34, 32, 30, 28, 26, 24, 22, 20, 24, 19}, "1", "2", "4", "2", "0", "3"))
    End Sub

    <Fact>
    Public Sub BounceOffSpanB()
        ' After a fall span A lies under span B (bar 10: 20.5 under 22); bar 9's close 28 rises
        ' through span B (23) from bar 8's 22 under it, with its low 27 above it; bar 10's low 21.5
        ' touches it and its close 22.5 stays above
        Assert.Equal({"9 2024-01-10 Long", "10 2024-01-11 Long"},
                     StartTests.RunOn("NSIchiCloud.CSystemRedCouldBounce", {30, 28, 26, 24, 22, 20, 18, 16, 22, 28, 22.5}, "1", "2", "8", "2", "0", "3"))
    End Sub

    ' Bars of range 2 with no gap (an ATR of 2), as Open,High,Low,Close
    Private Shared ReadOnly masBars() As String = {"10,11,9,10", "10,11,9,10", "10,12,10,11.5", "11.5,12.5,10.5,11", "11,12,10,11.8",
                                                   "11.8,12.8,10.8,12.6", "12.6,13,11,11.2", "11.2,11.5,9.5,9.6", "9.6,10,8,8.5"}

    <Fact>
    Public Sub TrailingStopFollowsTheDownBars()
        ' Long at bar 1's close 10: 1 ATR (2) under it, 8; it trails the closes of the down bars:
        ' bar 3's (11) moves it to 9 from bar 4 on, bar 6's (11.2) to 9.2 from bar 7; bar 7's (9.6)
        ' does not lower it, and its low 9.5 stays above; bar 8's low 8 reaches it
        Assert.Equal({"1 2024-01-02 8", "2 2024-01-03 8", "3 2024-01-04 8", "4 2024-01-05 9", "5 2024-01-06 9", "6 2024-01-07 9",
                      "7 2024-01-08 9.2", "8 2024-01-09 9.2 exit"},
                     RunOnBars("NSIchiCloud.CStopIchiCloud", Daily(masBars), "1", "14", "entry=1"))
    End Sub

    <Fact>
    Public Sub ShortStopIsArmedByTheFirstUpBar()
        ' Short at bar 1's close 10: 1 ATR above it, 12; bar 2's high 12 reaches it before any up
        ' bar has armed it, no exit; the up bar 2 arms it (its close + 2, 13.5, does not raise it),
        ' and bar 3's high 12.5 reaches it
        Assert.Equal({"1 2024-01-02 12", "2 2024-01-03 12", "3 2024-01-04 12 exit"},
                     RunOnBars("NSIchiCloud.CStopIchiCloud", Daily(masBars), "1", "14", "entry=1", "short"))
    End Sub

End Class
