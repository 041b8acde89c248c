Imports System.IO
Imports Xunit

' 022_NSAdvancedCycleTrader: the systems and indicators whose periods follow the measured
' dominant cycle, run from the start with short cycle limits (Min 2, Max 3 unless said).
Public Class NSAdvancedCycleTraderTests

    ' Steady rises, a crash on bar 7, small rises, a leap on bar 10, small rises, a crash on bar 13
    Private Shared ReadOnly mafShocks() As Single = {100, 101, 102, 103, 104, 105, 106, 50, 51, 52, 200, 201, 202, 100, 101, 102}
    ' Flat, a crash on bar 12 and small rises, a leap on bar 17 and small falls
    Private Shared ReadOnly mafCCI() As Single = {100, 100, 100, 100, 100, 100, 100, 100, 100, 100, 100, 100, 50, 45, 46, 47, 48, 150, 152, 151, 150}

    Private Shared Function Closes(ByVal nBars As Integer, ByVal fnClose As Func(Of Integer, Single)) As Single()
        Return Enumerable.Range(0, nBars).Select(fnClose).ToArray()
    End Function

    <Fact>
    Public Sub AdaptiveBollingerSignalsAReturnInsideABand()
        ' Bar 6's high pierces the upper band and bar 7's is back inside (Short); bar 7's low
        ' pierces the lower band and bar 8's is back inside (Long); the same on bars 10/11 and 13/14
        Assert.Equal({"7 2024-01-08 Short", "8 2024-01-09 Long", "11 2024-01-12 Short", "14 2024-01-15 Long"},
                     StartTests.RunOn("NSAdvancedCycleTrader.CSystemAdaptBOLC", mafShocks, "2", "3", "1"))
    End Sub

    <Fact>
    Public Sub AdaptiveCCICrossoverSignalsTheWayBackThroughHundred()
        ' The CCI falls through -100 on bar 12 and comes back above it on bar 13 (Long); it leaps
        ' above +100 on bar 17 and falls back below it on bar 18 (Short)
        Assert.Equal({"13 2024-01-14 Long", "18 2024-01-19 Short"}, StartTests.RunOn("NSAdvancedCycleTrader.CSystemAdaptCCIC", mafCCI, "3", "6"))
    End Sub

    <Fact>
    Public Sub AdaptiveCCIPeaksSignalTheTurnBeyondHundred()
        ' Search from bar 2 x 6 - 1: the CCI turns up from below -100 on bar 13 and down from above
        ' +100 on bar 18
        Assert.Equal({"13 2024-01-14 Long", "18 2024-01-19 Short"}, StartTests.RunOn("NSAdvancedCycleTrader.CSystemAdaptCCIP", mafCCI, "3", "6"))
    End Sub

    <Fact>
    Public Sub AdaptiveRSICrossoverSignalsCrossingsOfItsLevels()
        ' The crash on bar 7 takes the RSI from 100 below 30 (arming the long side); the leap on
        ' bar 10 takes it back above 30 (Long) and the crash on bar 13 below 70 (Short)
        Assert.Equal({"10 2024-01-11 Long", "13 2024-01-14 Short"}, StartTests.RunOn("NSAdvancedCycleTrader.CSystemAdaptRSIC", mafShocks, "2", "3", "30", "70"))
    End Sub

    <Fact>
    Public Sub AdaptiveRSIPeaksSignalTurnsBeyondItsLevels()
        ' Below 30 from bar 7, it turns up on bar 8 (Long); above 70 from bar 10, it turns down on
        ' bar 13 (Short); below 30 again, it turns up on bar 15 (Long; bar 14 follows a signal)
        Assert.Equal({"8 2024-01-09 Long", "13 2024-01-14 Short", "15 2024-01-16 Long"},
                     StartTests.RunOn("NSAdvancedCycleTrader.CSystemAdaptRSIP", mafShocks, "2", "3", "30", "70"))
    End Sub

    <Fact>
    Public Sub AdaptiveADXSignalsTheDirectionalLineOnTopWhenADXFallsThroughItsLevel()
        ' A climb of ten bars, then bars up and down: the ADX falls through 50 on bars 12, 14 and
        ' 16, each a down bar where -DI leads (Short); the mirror image gives Long on the same bars
        Dim afUpThenChop() As Single = {100, 101, 102, 103, 104, 105, 106, 107, 108, 109, 109, 111, 110, 112, 111, 113, 112, 111, 110, 109, 108}
        Assert.Equal({"12 2024-01-13 Short", "14 2024-01-15 Short", "16 2024-01-17 Short"}, StartTests.RunOn("NSAdvancedCycleTrader.CSystemAdaptADX", afUpThenChop, "2", "3", "50"))
        Assert.Equal({"12 2024-01-13 Long", "14 2024-01-15 Long", "16 2024-01-17 Long"}, StartTests.RunOn("NSAdvancedCycleTrader.CSystemAdaptADX", afUpThenChop.Select(Function(f) 200 - f).ToArray(), "2", "3", "50"))
    End Sub

    <Fact>
    Public Sub AdaptiveRSIIndicatorPlotsTheShareOfUpMoves()
        Dim oARSI As Dictionary(Of Integer, Single) = NSVortexTests.LineValues(StartTests.RunOn("NSAdvancedCycleTrader.CAdaptRelStrengthIndex", mafShocks, "2", "3"), 1)
        ' Only rises up to bar 6: 100; the crash leaves it near 0 and the leap near 100
        Assert.Equal(100, oARSI(6))
        Assert.InRange(oARSI(7), 0, 5)
        Assert.InRange(oARSI(10), 95, 100)
    End Sub

    <Fact>
    Public Sub MarketModeIsBeyondOneInATrendAndInsideInACycle()
        ' Defaults (cycle 6 to 50): the first value falls on bar 2 x 28 = 56
        Dim oTrend As Dictionary(Of Integer, Single) = NSVortexTests.LineValues(StartTests.RunOn("NSAdvancedCycleTrader.CMarketMode", Closes(60, Function(n) 100 + n)), 1)
        Assert.Equal(0, oTrend(55))
        Assert.True(Enumerable.Range(56, 4).All(Function(n) oTrend(n) > 1))
        Dim oCycle As Dictionary(Of Integer, Single) = NSVortexTests.LineValues(StartTests.RunOn("NSAdvancedCycleTrader.CMarketMode", Closes(60, Function(n) CSng(100 + 10 * Math.Sin(2 * Math.PI * n / 10)))), 1)
        Assert.True(Enumerable.Range(56, 4).All(Function(n) Math.Abs(oCycle(n)) < 1))
        ' Fewer than 50 bars: nothing plotted
        Assert.Empty(NSVortexTests.LineValues(StartTests.RunOn("NSAdvancedCycleTrader.CMarketMode", Closes(40, Function(n) 100 + n)), 1))
    End Sub

    <Fact>
    Public Sub SpectrumFindsTheDominantCycle()
        ' From the start: one heat-map row for each of the 100 trial periods from 6 up to Max Cycles
        Dim asLines() As String = StartTests.RunOn("NSAdvancedCycleTrader.CSpectrumIndicator", Closes(50, Function(n) CSng(100 + 10 * Math.Sin(2 * Math.PI * n / 8))), "20", "12")
        Assert.Equal(100, asLines.Count(Function(s) s.StartsWith("PlotFullHeatmap")))
        Assert.StartsWith("0 2024-01-01 6 colour", asLines(1))
        Assert.StartsWith("0 2024-01-01 11.94 colour", asLines(Array.FindLastIndex(asLines, Function(s) s.StartsWith("PlotFullHeatmap")) + 1))
        ' Its entry-filter series: the strongest period per bar, here the sine's 8 bars
        Dim sFile As String = StartTests.BarFile(Closes(50, Function(n) CSng(100 + 10 * Math.Sin(2 * Math.PI * n / 8))))
        Dim oSpectrum As New NSAdvancedCycleTrader.CSpectrumIndicator
        oSpectrum.ParameterValue(0) = 20
        oSpectrum.ParameterValue(1) = 12
        Dim afPeriod() As Single = Nothing, afSame() As Single = Nothing
        Assert.True(oSpectrum.GetEntryFilterData(New Start.CBarFileDPMgr(Path.GetTempPath()).LoadBarFile(sFile), Nothing, afPeriod, afSame, False))
        Assert.InRange(afPeriod(49), 7.5, 8.5)
    End Sub

    <Fact>
    Public Sub SpectrumTakesEveryFittedCoefficient()
        ' A sine of 9 bars, window 20, 10 coefficients: the strongest of the trial periods 6, 6.04 ... 9.96 is 9
        Dim oSpectrum As New NSAdvancedCycleTrader.CSpectrumIndicator
        oSpectrum.ParameterValue(0) = 20
        oSpectrum.ParameterValue(1) = 10
        Dim afPeriod() As Single = Nothing, afSame() As Single = Nothing
        Assert.True(oSpectrum.GetEntryFilterData(StartTests.LoadBars(Closes(40, Function(n) CSng(100 + 10 * Math.Sin(2 * Math.PI * n / 9)))), Nothing, afPeriod, afSame, False))
        Assert.Equal(9, afPeriod(39), 2)
    End Sub

    <Fact>
    Public Sub SpectrumFitsOnlyWeightedClosesAndAShortWindow()
        ' A window of 19 bars for 20 parameters leaves the fit singular: it is lifted as a near
        ' singular one is, so every bar still gets a colour
        Dim afClose() As Single = Closes(80, Function(n) 100 + ((n * 37 + 11) Mod 23) / 2.0F)
        Assert.Equal(100, StartTests.RunOn("NSAdvancedCycleTrader.CSpectrumIndicator", afClose.Take(50).ToArray(), "19", "20").Count(Function(s) s.Contains("PlotFullHeatmap")))
        ' The first bar whose 50 rows of 20 lagged values read weighted closes alone (from bar 3) is
        ' bar 72; bar 71 has no period
        Dim afPeriod()() As Single = modPluginBars.FilterOnBars("NSAdvancedCycleTrader.CSpectrumIndicator", modPluginBars.Daily(afClose.Select(Function(f) String.Format(Globalization.CultureInfo.InvariantCulture, "{0},{1},{2},{0}", f, f + 1, f - 1)).ToArray()), 50, 20)
        Assert.Equal(0, afPeriod(0)(71))
        Assert.InRange(afPeriod(0)(72), 6, 20)
    End Sub

End Class
