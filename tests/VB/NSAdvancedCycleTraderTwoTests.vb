Imports Xunit

' 035_NSAdvancedCycleTraderTwo: the focused CCI and RSI (a high-pass "focus" that cancels level and
' straight trend, then an adaptive period), the OptiSmooth filter, SmoothD, and their systems.
Public Class NSAdvancedCycleTraderTwoTests

    ' Flat at 100 for three bars, up 1 a bar to 111 on bar 13, then down 1 a bar
    Private Shared ReadOnly mafBend() As Single = NSDalnoTiaTests.Closes(25, Function(n) If(n < 3, 100, If(n <= 13, 98 + n, 124 - n)))

    Private Shared Function Line(ByVal sProgID As String, ByVal afClose() As Single, ByVal nLine As Integer, ByVal ParamArray asParams() As String) As Dictionary(Of Integer, Single)
        Return NSDalnoTiaTests.PlotLines(StartTests.RunOn(sProgID, afClose, asParams))(nLine)
    End Function

    <Fact>
    Public Sub FocusedCCIRisesAtTheFirstBend()
        ' Flat and straight stretches focus to 0; at the first bend (bar 3) the CCI is
        ' (1 - a) / (0.015 a (1 - a)) with a = 2 / (6 + 1), the period still at its minimum 6
        Dim oCCI As Dictionary(Of Integer, Single) = Line("NSAdvancedCycleTraderTwo.CFocusedCCI", mafBend, 0)
        Assert.Equal({0.0F, 0.0F, 0.0F}, {oCCI(0), oCCI(1), oCCI(2)})
        Assert.Equal(233.333, oCCI(3), 2)
        Assert.True(oCCI(4) < oCCI(3))
    End Sub

    <Fact>
    Public Sub FocusedRSIIsAllUpOnTheRiseAndFallsAfterTheTop()
        ' Periods 6 to 20: only up moves from bar 3 until the focus turns after the top
        Dim oRSI As Dictionary(Of Integer, Single) = Line("NSAdvancedCycleTraderTwo.CFocusedRelStrengthIndex", mafBend, 0, "6", "20")
        Assert.Equal(0.0F, oRSI(2))
        Assert.All(Enumerable.Range(3, 7), Sub(n) Assert.Equal(100.0F, oRSI(n)))
        Assert.InRange(oRSI(10), 1.0F, 99.0F)
        ' Max Periods (default 50) beyond the bars: nothing is drawn
        Assert.Empty(StartTests.RunOn("NSAdvancedCycleTraderTwo.CFocusedRelStrengthIndex", mafBend))
    End Sub

    <Fact>
    Public Sub OptiSmoothSettlesOnAFlatPrice()
        ' Periods 10: the filter starts from 0, its first value is c0 x price with
        ' c0 = 1 - b1 - b2 (a1 = e^(-4.4422 / 10), b1 = 2 a1 cos(2.2211 / 10), b2 = -a1^2), and it
        ' settles on the price
        Dim a1 As Double = Math.Exp(-4.44220826 / 10)
        Dim c0 As Double = 1 - 2 * a1 * Math.Cos(2.22110413 / 10) + a1 * a1
        Dim oOSF As Dictionary(Of Integer, Single) = Line("NSAdvancedCycleTraderTwo.COptiSmooth", Enumerable.Repeat(100.0F, 40).ToArray(), 0)
        Assert.Equal({0.0F, 0.0F}, {oOSF(0), oOSF(1)})
        Assert.Equal(100 * c0, oOSF(2), 3)
        Assert.Equal(100.0, oOSF(39), 2)
    End Sub

    <Fact>
    Public Sub SmoothDIsTheShortLessTheLongSmoothingWithItsTrigger()
        ' On a flat price the short (2) smoothing rises faster than the long (4), then both
        ' settle: SmoothD and its trigger end at 0
        Dim oOut() As String = StartTests.RunOn("NSAdvancedCycleTraderTwo.CSmoothD", Enumerable.Repeat(100.0F, 40).ToArray(), "2", "4", "2")
        Dim oLines As List(Of Dictionary(Of Integer, Single)) = NSDalnoTiaTests.PlotLines(oOut)
        Assert.Equal(2, oLines.Count)
        Assert.True(oLines(0)(2) > 0 AndAlso oLines(1)(2) > 0)
        Assert.Equal(0.0, oLines(0)(39), 3)
        Assert.Equal(0.0, oLines(1)(39), 3)
    End Sub

    <Fact>
    Public Sub FocusedCCISystemSellsUpThroughLevelAndBuysDownThroughMinusLevel()
        ' The CCI crosses above +100 on bar 3 and below -100 on bar 16 (after the top)
        Assert.Equal({"3 2024-01-04 Short", "16 2024-01-17 Long"}, StartTests.RunOn("NSAdvancedCycleTraderTwo.CSystemFocusedCCI", mafBend))
    End Sub

    <Fact>
    Public Sub FocusedRSISystemBuysDownThroughLowAndSellsUpThroughHigh()
        ' Periods 2 to 5, levels 30 and 70: after the 4-bar warm-up the RSI falls through 30 on
        ' bar 6 and rises through 70 on bar 17
        Assert.Equal({"6 2024-01-07 Long", "17 2024-01-18 Short"}, StartTests.RunOn("NSAdvancedCycleTraderTwo.CSystemFocusedRSI", mafBend, "2", "5", "30", "70"))
    End Sub

    <Fact>
    Public Sub SmoothDSystemTradesTheCrossingsOfItsTrigger()
        ' Periods 2, 4, trigger 2 on a wave of period 19 bars: SmoothD crosses above its trigger on
        ' bar 12 and below on bar 21 (bars 2 and 3 are the filters' start from 0)
        Dim afWave() As Single = NSDalnoTiaTests.Closes(30, Function(n) 100 + 10 * Math.Sin(n / 3))
        Assert.Equal({"12 2024-01-13 Long", "21 2024-01-22 Short"}, StartTests.RunOn("NSAdvancedCycleTraderTwo.CSystemSmoothD", afWave, "2", "4", "2").Skip(2))
    End Sub

End Class
