Imports Xunit

' 045_NSDynamicTarget: a profit target and a loss stop from the pivots of the bars (turns of
' Sensitivity x ATR) and the last swing.
Public Class NSDynamicTargetTests

    ' Closes 100 to 110, down to 104, up to 110 (each bar 0.5 either side): pivots at the low 99.5,
    ' the high 110.5 and the low 103.5 (confirmed on bar 17); the last swing is 7
    Private Shared ReadOnly moBars As IEnumerable(Of Single()) =
        Enumerable.Range(0, 11).Concat(Enumerable.Range(0, 6).Select(Function(n) 9 - n)).Concat(Enumerable.Range(5, 6)).
        Select(Function(n) New Single() {100 + n, 100.5F + n, 99.5F + n, 100 + n, 1000})

    ' Sensitivity 1, ATR 3, the last cycle, the Tirone scale at step 2 (50%), contingency 2 ATRs
    Private Shared ReadOnly masPivots() As String = {"1", "3", "1", "0", "2", "2"}

    <Fact>
    Public Sub PredictedTargetHalfTheSwingAboveTheLowPivot()
        ' Long from bar 18 (close 106): 103.5 + 50% of 7 = 107, reached by bar 19's high
        Assert.Equal({"18 2024-01-19 107", "19 2024-01-20 107 exit"}, RunRows("NSDynamicTarget.CPredictedTarget", moBars, masPivots.Concat({"2", "entry=18"}).ToArray()))
        ' From bar 21 (close 109) the target is behind: the contingency, 2 ATRs (1.5) above, 112
        Assert.Equal("21 2024-01-22 112", RunRows("NSDynamicTarget.CPredictedTarget", moBars, masPivots.Concat({"2", "entry=21"}).ToArray())(0))
    End Sub

    <Fact>
    Public Sub PredictedTargetExitIsAProfitExit()
        ' Closes 100 up 1 a bar, long from bar 5 (105): no target ahead, the contingency 2 ATRs (of 2) above, 109, reached on bar 8
        Dim tExit As CallaRo.INorriVo.TypeExitInfo = NSSwing13Tests.ExitOf("NSDynamicTarget.CPredictedTarget", Enumerable.Range(100, 12).Select(Function(n) CSng(n)).ToArray(), True, 5, 1, 3, 1, 0, 2, 2, 2)
        Assert.Equal(8, tExit.nExitBar)
        Assert.Equal(CallaRo.enuStops.enuStopFixedProfit, tExit.nSigExit)
    End Sub

    <Fact>
    Public Sub RatioLossOppositeTheTarget()
        ' Ratio 1: as far below the entry (106) as the target (107) is above it, 105, not reached
        Dim asLines() As String = RunRows("NSDynamicTarget.CStopRatioLoss", moBars, masPivots.Concat({"1", "2", "entry=18"}).ToArray())
        Assert.Equal(5, asLines.Length)
        Assert.All(asLines, Sub(s) Assert.EndsWith(" 105", s))
    End Sub

End Class
