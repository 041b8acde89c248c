Imports Xunit

' 030_NSGapTrader: the gap systems and indicators, each on bars whose gaps and opening ranges the
' test sets.
Public Class NSGapTraderTests

    ' Opens 102 over a close of 100 and closes lower; opens 99 under 101 and closes higher; no gap; opens 98 under 100.8 and closes lower
    Private Shared ReadOnly masGaps As IEnumerable(Of String) = Daily("100,101,99,100", "102,103,100,101", "99,101,98,100.5", "100.5,101,100,100.8", "98,99,96,97")

    ' Half-hour bars of three days, the first of which (no prior close) ends on a down bar
    Private Shared ReadOnly masIntraday() As String = {
        "2024-01-02 09:30,100,101,99,100.5", "2024-01-02 10:00,100.5,101.5,99.5,100",
        "2024-01-03 09:30,103,103.5,101.5,102", "2024-01-03 10:00,102,102.5,101.8,102.3", "2024-01-04 09:30,99,100.5,98.5,100"}

    <Fact>
    Public Sub GapOpenSellsADownBarAfterAGapUpAndBuysAnUpBarAfterAGapDown()
        ' Bar 4 gapped down but closed lower: no signal
        Assert.Equal({"1 2024-01-02 Short", "2 2024-01-03 Long"}, RunOnBars("NSGapTrader.CSystemOpenGap", masGaps))
    End Sub

    <Fact>
    Public Sub GapOpenOnIntradayBarsTakesTheDaysOpenFromItsFirstBar()
        ' Half-hour bars: the 3rd opens 103 over the close of 101 and closes lower, the 4th opens 99
        ' under 102.3 and closes higher (the day's open, not the day before's last bar's)
        Assert.Equal({"2 2024-01-03 Short", "4 2024-01-04 Long"}, RunOnBars("NSGapTrader.CSystemOpenGap", {
            "2024-01-02 09:30,100,101,99,100.5", "2024-01-02 10:00,100.5,101.5,100,101",
            "2024-01-03 09:30,103,103.5,101.5,102", "2024-01-03 10:00,102,102.5,101.8,102.3", "2024-01-04 09:30,99,100.5,98.5,100"}))
        ' Entries up to an hour after the open: the first day has no prior close, so its down bar is no short
        Assert.Equal({"2 2024-01-03 Short", "4 2024-01-04 Long"}, RunOnBars("NSGapTrader.CSystemOpenGap", masIntraday, "60"))
    End Sub

    <Fact>
    Public Sub GapDistanceIsTheCloseLessThePriorClose()
        Assert.Equal({"PlotFullIndicator 1", "0 2024-01-01 0", "1 2024-01-02 1", "2 2024-01-03 -0.5", "3 2024-01-04 0.3000031", "4 2024-01-05 -3.800003"},
                     RunOnBars("NSGapTrader.CIndicatorGapDistance", masGaps))
        ' The first day's bars have no prior close: 0
        Assert.Equal({"0 2024-01-02 0", "1 2024-01-02 0", "2 2024-01-03 2"}, RunOnBars("NSGapTrader.CIndicatorGapDistance", masIntraday).Skip(1).Take(3))
    End Sub

    <Fact>
    Public Sub GapSizeIsTheOpeningGapOverThePriorClose()
        Assert.Equal({"PlotFullIndicator 1", "0 2024-01-01 0", "1 2024-01-02 0.02", "2 2024-01-03 -0.01980198", "3 2024-01-04 0", "4 2024-01-05 -0.02777781"},
                     RunOnBars("NSGapTrader.CIndicatorGapSize", masGaps))
    End Sub

    ' Two sessions of half-hour bars; with After_Hour 1 the range is each session's first two bars
    Private Shared ReadOnly masSessions() As String = {
        "2024-01-02 09:30,100,101,99,100.5", "2024-01-02 10:00,100.5,102,100,101.5", "2024-01-02 10:30,101.5,101.8,100.5,101",
        "2024-01-02 11:00,101,103,101,102.5", "2024-01-02 11:30,102.5,102.6,101.5,102",
        "2024-01-03 09:30,100,100.5,98,99", "2024-01-03 10:00,99,99.5,97.5,98", "2024-01-03 10:30,98,98.5,97,97.2", "2024-01-03 11:00,97.2,97.6,96,96.5"}

    <Fact>
    Public Sub OpenRangeUpperHoldsTheRangesHighAfterIt()
        ' 102 over the first session's bars from 10:30, 100.5 over the second's
        Assert.Equal({"PlotPriceIndicator 1", "2 2024-01-02 102", "3 2024-01-02 102", "4 2024-01-02 102", "PlotPriceIndicator 2", "7 2024-01-03 100.5", "8 2024-01-03 100.5"},
                     RunOnBars("NSGapTrader.CIndicatorOpenRangeUpper", masSessions))
        ' Half an hour after the open: a one-bar range, 101 and 100.5
        Assert.Equal({"PlotPriceIndicator 1", "1 2024-01-02 101", "2 2024-01-02 101", "3 2024-01-02 101", "4 2024-01-02 101", "PlotPriceIndicator 2", "6 2024-01-03 100.5", "7 2024-01-03 100.5", "8 2024-01-03 100.5"},
                     RunOnBars("NSGapTrader.CIndicatorOpenRangeUpper", masSessions, "0", "30"))
    End Sub

    <Fact>
    Public Sub GapRangeBuysTheBarThatCrossesUpThroughTheRangeAndSellsTheOneThatCrossesDown()
        ' 11:00 trades from 101 to 103 through 102 and closes above; bars 7 and 8 trade above 97.5 and close below
        Assert.Equal({"3 2024-01-02 Long", "7 2024-01-03 Short", "8 2024-01-03 Short"}, RunOnBars("NSGapTrader.CSystemGapRange", masSessions))
    End Sub

    <Fact>
    Public Sub GapFillTargetIsThePriorClose()
        ' A short on bar 1's gap up from 100 reaches 100 on that bar; a long on bar 4's gap down from 100.8 never gets back to it
        Assert.Equal({"1 2024-01-02 100 exit"}, RunOnBars("NSGapTrader.CStopGapFillTarget", masGaps, "entry=1", "short"))
        Assert.Equal({"4 2024-01-05 100.8"}, RunOnBars("NSGapTrader.CStopGapFillTarget", masGaps, "entry=4"))
        ' A long in the first day, which has no prior close: no target
        Assert.Equal("4 2024-01-04 0", RunOnBars("NSGapTrader.CStopGapFillTarget", masIntraday, "entry=1").Last())
    End Sub

    <Fact>
    Public Sub AdjustedVolumeOnHourBarsDividesEachBarByItsSlotsShare()
        ' Five sessions of seven hour bars, the same volume profile times the day's number, then a
        ' day of eleven: with 2 periods the fourth session (bars 21 to 27) shows its mean, 800
        Dim asBars As New List(Of String)
        For nDay As Integer = 0 To 4
            For nBar As Integer = 0 To 6
                asBars.Add(String.Format("{0:yyyy-MM-dd} {1:00}:30,100,101,99,100,{2}", #1/2/2024#.AddDays(nDay), 9 + nBar, {300, 200, 100, 100, 100, 200, 400}(nBar) * (nDay + 1)))
            Next
        Next
        asBars.AddRange(Enumerable.Range(7, 11).Select(Function(h) String.Format("2024-01-08 {0:00}:30,100,101,99,100,100", h)))
        Dim asLines() As String = RunOnBars("NSGapTrader.CRTAdjustedVolume", asBars, "2")
        Assert.Equal({"21 2024-01-05 800", "27 2024-01-05 800", "44 2024-01-08 200"}, {asLines(22), asLines(28), asLines(45)})
    End Sub

End Class
