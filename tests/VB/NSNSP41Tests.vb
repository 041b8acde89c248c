Imports CallaRo
Imports Xunit

' 047_NSNSP41: the NSP-41 system (200- and 5-bar SMAs, 14-bar Wilder volatility, WT pivots from
' bar 200) and its exit stop (the first close back across the 5-bar average).
Public Class NSNSP41Tests

    ' A wave of period 31 bars on a trend of fTrend a bar, 240 bars
    Private Shared Function TrendWave(ByVal fStart As Double, ByVal fTrend As Double) As Single()
        Return NSDalnoTiaTests.Closes(240, Function(n) fStart + fTrend * n + 10 * Math.Sin(n / 5))
    End Function

    <Fact>
    Public Sub SystemSellsPullbacksInARiseAndBuysRalliesInAFall()
        ' Rising: from bar 204 the close is 3 volatilities under the high pivot of bar ~200, still
        ' above the 200-bar average, under the 5-bar one, with falling highs and lows
        Dim asRise() As String = StartTests.RunOn("NSNSP41.CNSP41System", TrendWave(100, 0.1))
        Assert.Equal(Enumerable.Range(204, 9).Concat(Enumerable.Range(234, 6)).Select(Function(n) n & " Short"), asRise.Select(Function(s) s.Split(" "c)(0) & " " & s.Split(" "c)(2)))
        ' Falling: the mirror, over the low pivot, under the 200-bar average
        Dim asFall() As String = StartTests.RunOn("NSNSP41.CNSP41System", TrendWave(130, -0.1))
        Assert.Equal(Enumerable.Range(219, 10).Select(Function(n) n & " Long"), asFall.Select(Function(s) s.Split(" "c)(0) & " " & s.Split(" "c)(2)))
        ' No signal before the 200-bar average exists
        Assert.Empty(StartTests.RunOn("NSNSP41.CNSP41System", TrendWave(100, 0.1).Take(200).ToArray()))
    End Sub

    <Fact>
    Public Sub StopExitsOnTheFirstCloseBackAcrossTheFiveBarAverage()
        ' The start creates the stop; the strategy engine asks it for the exit of a position with
        ' CalculateExit. Closes fall 1 a bar to 100 on bar 10, jump to 105 on bar 11 (over its 5-bar
        ' average 102.2), fall again to 95 on bar 12 (under its average 101.4)
        StartTests.FindPlugins()
        Dim oStop As CStopBase = CType(Start.modStart.CreateObject("NSNSP41.CStopNSP41"), CStopBase)
        Dim afClose() As Single = NSDalnoTiaTests.Closes(14, Function(n) If(n <= 10, 110 - n, If(n = 11, 105, 95)))
        Dim oDP As CDP = StartTests.LoadBars(afClose)
        Dim tLong As New INorriVo.TypeExitInfo With {.nExitBar = 13}
        oStop.CalculateExit(True, oDP, New GartaRa.CIndicatorLib, 6, oDP.Close(6), False, Nothing, Nothing, tLong)
        Assert.Equal(11, tLong.nExitBar)
        Assert.Equal(enuStops.S_PCT_EX_L, tLong.nSigExit)
        Dim tShort As New INorriVo.TypeExitInfo With {.nExitBar = 13}
        oStop.CalculateExit(False, oDP, New GartaRa.CIndicatorLib, 11, oDP.Close(11), False, Nothing, Nothing, tShort)
        Assert.Equal(12, tShort.nExitBar)
        ' An entry on the first bar has no exit
        Dim tFirst As New INorriVo.TypeExitInfo With {.nExitBar = 13}
        oStop.CalculateExit(True, oDP, New GartaRa.CIndicatorLib, 0, oDP.Close(0), False, Nothing, Nothing, tFirst)
        Assert.Equal(13, tFirst.nExitBar)
    End Sub

End Class
