Imports CallaRo
Imports Xunit

' 074_BraleTec: the Fibonacci level and harmonic retracement indicators, the Fibonacci touch and
' harmonic pattern systems, and the Fibonacci MA profit target stop. Pivots are confirmed when
' price turns back Sensitivity ATRs (or breaks the last opposite pivot).
Public Class BraleTecTests

    ' Up 2 a bar to 110 (bar 5), down to 104, up to 112, down to 106, up to 114, down to 110
    Private Shared ReadOnly mafZigZag() As Single = {100, 102, 104, 106, 108, 110, 108, 106, 104, 106, 108, 110, 112, 110, 108, 106, 108, 110, 112, 114, 112, 110}

    ' X (high 120, bar 4), A (low 100, bar 8), B (high 112.36, bar 11), C (low 106.18, bar 13),
    ' D (high 115.72, bar 16): XB 0.618, AC 0.5, XD 0.786, BD 1.54: a Gartley
    Private Shared ReadOnly mafGartley() As Single = {105, 109, 113, 117, 119, 112, 108, 104, 101, 104, 108, 111.36, 109, 107.18, 110, 113, 114.72, 112.5, 110}

    <Fact>
    Public Sub FibLevelProjectsTheLastSwingByTheRatio()
        ' Sensitivity 1, ATR 3, level 1.618, from the third pivot: the low of bar 8 (103) confirmed on
        ' bar 10: 103 + 1.618 * (111 - 103); the high of bar 12 on bar 14: 113 - 1.618 * (113 - 103);
        ' the low of bar 15 on bar 17: 105 + 1.618 * 8; the high of bar 19 on bar 21: 115 - 1.618 * 10
        Dim asLines() As String = StartTests.RunOn("BraleTec.CIndFibLevel", mafZigZag, "1", "3", "1.618")
        Assert.Equal({"9 2024-01-10 0", "10 2024-01-11 115.944", "13 2024-01-14 115.944", "14 2024-01-15 96.82", "17 2024-01-18 117.944", "21 2024-01-22 98.82"},
                     {asLines(10), asLines(11), asLines(14), asLines(15), asLines(18), asLines(22)})
    End Sub

    <Fact>
    Public Sub HarmonicRetracementLabelsEachSwingWithTheNearestRatio()
        ' Sensitivity 1, ATR 3, no minor ratios, no final lines: from the fourth pivot, B retraces
        ' 0.618 of XA, C 0.5 of AB, D extends 1.54 of BC (nearest 1.618); a line at the ratio's level
        Dim asGartley() As String = StartTests.RunOn("BraleTec.CIndHarmonicRetracement", mafGartley, "1", "3", "0", "0")
        Assert.Equal({"0.618", "0.5", "1.618"}, asGartley.Where(Function(s) s.Contains("Text")).Select(Function(s) s.Split(" "c)(2)))
        Assert.Contains("10 PlotPriceLine 10=112.36 to 12=112.36", asGartley)
        ' With the final lines: the last swing (the high 115 of bar 19 down to the low 105 of bar 15
        ' on the zigzag) measured down from the high, each ratio labelled on the last bar
        Dim asLines() As String = StartTests.RunOn("BraleTec.CIndHarmonicRetracement", mafZigZag, "1", "3", "0", "1")
        Assert.Equal({"21 PlotPriceText 0 at 115", "21 PlotPriceText 1 at 105", "21 PlotPriceText 0.38 at 111.2", "21 PlotPriceText 0.5 at 110", "21 PlotPriceText 0.618 at 108.82"},
                     asLines.Where(Function(s) s.StartsWith("21 PlotPriceText")).Take(5))
    End Sub

    <Fact>
    Public Sub FibTouchSignalsTheMoveAwayFromATouchedLevel()
        ' Sensitivity 1, ATR 3, level 0.5, 0.25 ATR: after the high of bar 12 (confirmed on bar 14)
        ' the level is 113 - 0.5 * 10 = 108; the 2-bar low reaches it and the 2-bar high (109) is
        ' over 108.75 on bars 15 and 16
        Assert.Equal({"15 2024-01-16 Long", "16 2024-01-17 Long"}, StartTests.RunOn("BraleTec.CSysFibTouch", mafZigZag, "1", "3", "0.5", "0.25"))
        ' Upside down: Short
        Assert.Equal({"15 2024-01-16 Short", "16 2024-01-17 Short"}, StartTests.RunOn("BraleTec.CSysFibTouch", mafZigZag.Select(Function(f) 220 - f).ToArray(), "1", "3", "0.5", "0.25"))
        ' Asked for bars 0 to 15 only
        Assert.Equal({"15 Long"}, ValdeDorTests.SignalsIn("BraleTec.CSysFibTouch", StartTests.LoadBars(mafZigZag), 0, 15, 1, 3, 0.5, 0.25))
    End Sub

    <Fact>
    Public Sub HarmonicPatternsSignalTheMoveAwayFromD()
        ' Sensitivity 1, ATR 3, 0.5 ATR: bar 17 closes 112.5, under D (115.72) less 0.5 ATR, before
        ' D is confirmed: Short
        Assert.Equal({"17 2024-01-18 Short"}, StartTests.RunOn("BraleTec.CSysHarmonicPatterns", mafGartley, "1", "3", "0.5"))
        ' Asked for bars 0 to 16 only: none
        Assert.Empty(ValdeDorTests.SignalsIn("BraleTec.CSysHarmonicPatterns", StartTests.LoadBars(mafGartley), 0, 16, 1, 3, 0.5))
        ' Upside down (a bullish Gartley): Long
        Assert.Equal({"17 2024-01-18 Long"}, StartTests.RunOn("BraleTec.CSysHarmonicPatterns", mafGartley.Select(Function(f) 220 - f).ToArray(), "1", "3", "0.5"))
        ' With the Gartley switched off no other pattern fits
        Assert.Empty(StartTests.RunOn("BraleTec.CSysHarmonicPatterns", mafGartley, "1", "3", "0.5", "1", "1", "1", "1", "0", "1"))
    End Sub

    <Fact>
    Public Sub FibonacciMAStopExitsOnTheFirstCloseAcrossTheAverage()
        ' 5-bar averages 97, 96, 95.4, 95.4, 95.4, 95.2 on bars 5 to 10: a long taken at bar 2 exits
        ' on bar 8 (97), a short taken at bar 8 on bar 10 (93)
        Dim afClose() As Single = {100, 99, 98, 97, 96, 95, 94, 95, 97, 96, 93}
        Dim tLong As INorriVo.TypeExitInfo = NSSwing13Tests.ExitOf("BraleTec.CFibonacciMATargetStop", afClose, True, 2)
        Assert.Equal(8, tLong.nExitBar)
        Assert.Equal(enuStops.enuStopFixedProfit, tLong.nSigExit)
        Assert.Equal(10, NSSwing13Tests.ExitOf("BraleTec.CFibonacciMATargetStop", afClose, False, 8).nExitBar)
    End Sub

End Class
