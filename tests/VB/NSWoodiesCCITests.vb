Imports System.Globalization
Imports Xunit

' 102_NSWoodiesCCI: the Woodies CCI indicator, systems and stops, each run from the start on bars
' that give the CCI (14 bars) a shape. CciBars: 28 bars alternating 100 and 101, then one bar a
' turn-list point (bar:CCI, point 0 on bar 28, straight between turns), each bar at the one price
' whose CCI is that value. A signal prints as: bar, date, signal; a stop's exit as: bar, date,
' level, exit.
Public Class NSWoodiesCCITests

    Private Shared Function CciBars(ByVal sTurns As String) As IEnumerable(Of String)
        Dim colPrices As New List(Of Double)(Enumerable.Range(0, 28).Select(Function(n) 100.0 + n Mod 2))
        Dim atTurns = sTurns.Split(","c).Select(Function(s) s.Split(":"c).Select(Function(x) Double.Parse(x, CultureInfo.InvariantCulture)).ToArray()).ToArray()
        For nTurn As Integer = 1 To atTurns.Length - 1
            For n As Double = atTurns(nTurn - 1)(0) To atTurns(nTurn)(0) - If(nTurn < atTurns.Length - 1, 1, 0)
                Dim fTarget As Double = atTurns(nTurn - 1)(1) + (atTurns(nTurn)(1) - atTurns(nTurn - 1)(1)) * (n - atTurns(nTurn - 1)(0)) / (atTurns(nTurn)(0) - atTurns(nTurn - 1)(0))
                Dim fLow As Double = colPrices.Last() - 1000, fHigh As Double = colPrices.Last() + 1000
                For nStep As Integer = 1 To 60
                    colPrices.Add((fLow + fHigh) / 2)
                    Dim afWindow() As Double = colPrices.Skip(colPrices.Count - 14).ToArray()
                    Dim fMean As Double = afWindow.Average(), fDev As Double = afWindow.Average(Function(f) Math.Abs(f - fMean))
                    If (afWindow(13) - fMean) / (0.015 * fDev) < fTarget Then fLow = colPrices.Last() Else fHigh = colPrices.Last()
                    colPrices.RemoveAt(colPrices.Count - 1)
                Next
                colPrices.Add(Math.Round((fLow + fHigh) / 2, 3))
            Next
        Next
        Return Daily(colPrices.Select(Function(f) String.Join(",", Enumerable.Repeat(f.ToString("0.###", CultureInfo.InvariantCulture), 4))).ToArray())
    End Function

    ' Twelve-bar swings (4 bars up, 8 down 0.9 a bar, each bar 0.5 beyond its open and close) whose
    ' rises fade from fFrom to fTo a bar over 110 bars, then 12 bars up 2.5: the CCI's highs, every
    ' 12 bars from bar 15, fall along a line, which the rally breaks at bar 111
    Private Shared Function FadingRallies(ByVal fFrom As Double, ByVal fTo As Double) As IEnumerable(Of String)
        Dim colBars As New List(Of String)
        Dim fClose As Double = 100
        For n As Integer = 0 To 121
            Dim fOpen As Double = fClose
            fClose += If(n >= 110, 2.5, If(n Mod 12 < 4, fFrom + (fTo - fFrom) * n / 110, -0.9))
            colBars.Add(String.Format(CultureInfo.InvariantCulture, "{0:0.###},{1:0.###},{2:0.###},{3:0.###}", fOpen, Math.Max(fOpen, fClose) + 0.5, Math.Min(fOpen, fClose) - 0.5, fClose))
        Next
        Return Daily(colBars.ToArray())
    End Function

    ' Up from 0 to 250 (bar 33), a hook to 235, down to -250 (bar 40), a hook to -235, back to 0
    Private Const HOOKS As String = "0:0,5:250,6:235,12:-250,13:-235,18:0"

    <Fact>
    Public Sub ZeroLineCrossover()
        ' -4 to 10 at bar 32, 11 to -2 at bar 37
        Assert.Equal({"32 2024-02-02 Long", "37 2024-02-07 Short"}, RunOnBars("NSWoodiesCCI.CSystemCCIZLC", CciBars("0:-50,6:40,12:-45,16:-45")))
    End Sub

    <Fact>
    Public Sub HookFromExtreme()
        ' 250 then 235: over 200 and down more than 10; -250 then -235 the long
        Assert.Equal({"34 2024-02-04 Short", "41 2024-02-11 Long"}, RunOnBars("NSWoodiesCCI.WoodiesHfeSystem", CciBars(HOOKS)))
    End Sub

    <Fact>
    Public Sub GhostCrossesTheNecklineOfThreeLows()
        ' Lows -60, -150, -60 (the head 30 and more under both shoulders) between highs 20, 20, 10
        ' under the inner 50: the line through the last two highs is at 1.25 on bar 55, which the
        ' CCI rising from the right shoulder crosses (-13 to 10)
        Assert.Equal({"55 2024-02-25 Long"}, RunOnBars("NSWoodiesCCI.CSystemWCIGhost", CciBars("0:-30,4:20,8:-60,12:20,16:-150,20:10,24:-60,30:80")))
    End Sub

    <Fact>
    Public Sub RDBuysTheSecondLowerTroughAfterAnExtreme()
        ' From a high of 150 (over the origin 120): troughs -20 and -35 inside the inner 50, and the
        ' CCI 10 up from the second (-16 on bar 43, 11 bars after the high) while it rises
        Assert.Equal({"43 2024-02-13 Long"}, RunOnBars("NSWoodiesCCI.CSystemWCIRD", CciBars("0:0,4:150,8:-20,11:30,14:-35,18:40,25:0")))
    End Sub

    <Fact>
    Public Sub RDTakesNoOriginFromTheSeededPivot()
        ' Origin Threshold 20, under the 30 seeded on bar 27 for a start at -10: a trough of -30, a
        ' high of 10 and a lower low of -40, then the rise of 2 off it, is no buy, for the only peak
        ' before them (the origin) is the seeded one
        Assert.Empty(RunOnBars("NSWoodiesCCI.CSystemWCIRD", CciBars("0:-10,2:-30,4:0,5:10,8:-40,11:-25,14:-25"), "14", "10", "2", "50", "20", "30"))
    End Sub

    <Fact>
    Public Sub HorizontalTrendlineBreak()
        ' Highs 30 and 28 (within the cushion 10 of each other, under the inner 50): the CCI rises
        ' over the higher, 30, on bar 63 (20 to 40)
        Assert.Equal({"63 2024-03-04 Long"}, RunOnBars("NSWoodiesCCI.CciHtlbSystem", CciBars("0:-60,5:0,10:-60,15:30,20:-60,25:28,30:-60,36:60")))
    End Sub

    <Fact>
    Public Sub HorizontalTrendlineBreakCountsTheOldestHighPassed()
        ' Pivots on Line 1: highs 20 (bar 33) and -10 (bar 37) between lows of -60, -70 and -65; the
        ' CCI leaps from -25 over both to 25 on bar 41, breaking the line under the older, 20
        Assert.Equal({"41 2024-02-11 Long"}, RunOnBars("NSWoodiesCCI.CciHtlbSystem", CciBars("0:-40,2:-60,4:-20,5:20,6:-25,7:-70,8:-30,9:-10,10:-50,11:-65,12:-25,13:25,15:20"), "14", "30", "10", "50", "1"))
    End Sub

    <Fact>
    Public Sub ShamuAndZeroLineRejectAfterAFallFromAnExtreme()
        ' Down through 120 from 150 to 10: Shamu sells the zigzag near zero, a rise to 30 and a fall
        ' of 15 from it (bar 41); the zero line reject buys the rise of 15 off the low (bar 39)
        Assert.Equal({"41 2024-02-11 Short"}, RunOnBars("NSWoodiesCCI.CSystemWCIShamu", CciBars("0:0,5:150,10:10,12:30,14:0,20:0")))
        Assert.Equal({"39 2024-02-09 Long"}, RunOnBars("NSWoodiesCCI.CSystemWCIZLR", CciBars("0:0,5:150,10:10,12:40,16:40")))
    End Sub

    <Fact>
    Public Sub VegasSellsTheFallBelowARoundedLow()
        ' Down through 150, rounding (each step 5 less steep) to a low of 65 and up to 80, then 50:
        ' under the low after more than 3 bars of rounding, a bearish break; the mirror a bullish one
        Assert.Equal({"43 2024-02-13 Short"}, RunOnBars("NSWoodiesCCI.CSystemWCIVegas2", CciBars("0:0,1:50,2:100,3:155,4:200,5:170,6:140,7:115,8:95,9:80,10:70,11:65,12:65,13:70,14:80,15:50,16:40")))
        Assert.Equal({"43 2024-02-13 Long"}, RunOnBars("NSWoodiesCCI.CSystemWCIVegas2", CciBars("0:0,1:-50,2:-100,3:-155,4:-200,5:-170,6:-140,7:-115,8:-95,9:-80,10:-70,11:-65,12:-65,13:-70,14:-80,15:-50,16:-40")))
    End Sub

    <Fact>
    Public Sub CCITrendlineBreakPassesTheLongLevel()
        ' The CCI's highs fall from 14 (bar 15) to -8 (bar 99); the line through them is about -11
        ' at bar 111, where the CCI closes at 73 over it: a long break, its line from above zero to
        ' below. The default Long Below, -80, takes no line that high; -5 does
        Assert.Empty(RunOnBars("NSWoodiesCCI.CSystemWCITLB", FadingRallies(1.1, 0.85)))
        Assert.Equal({"111 2024-04-21 Long"}, RunOnBars("NSWoodiesCCI.CSystemWCITLB", FadingRallies(1.1, 0.85), "14", "7", "2", "80", "-5"))
        ' With no level in the way the break is all: the CCI's turns down off the line before it are
        ' reversals, which these systems do not trade
        Assert.Equal({"111 2024-04-21 Long"}, RunOnBars("NSWoodiesCCI.CSystemWCITLB", FadingRallies(1.1, 0.85), "14", "7", "2", "-300", "300"))
    End Sub

    <Fact>
    Public Sub TrendlineBreaksNeedALineAcrossZeroAndItsPivots()
        ' Rises fading from 1.6: the line of highs stays above zero (74 to 52), so its break at 111
        ' crosses no centre
        Assert.Empty(RunOnBars("NSWoodiesCCI.CSystemWCITLB", FadingRallies(1.6, 1.35), "14", "7", "2", "-300", "300"))
        ' Pivot Term 4 (long-term pivots only) reaches the trendlines: no 12-bar high is one
        Assert.Empty(RunOnBars("NSWoodiesCCI.CSystemWCITLB", FadingRallies(1.1, 0.85), "14", "4", "2", "80", "-5"))
    End Sub

    <Fact>
    Public Sub WoodiesCCIColoursTheHistogramByTrend()
        ' Trend Periods 5: the fifth bar over zero (bar 33) is the yellow time bar, then green while
        ' the trend holds; the bars back under zero are grey until the fifth (bar 41), then red
        Dim asLines() As String = RunOnBars("NSWoodiesCCI.CWoodiesCCI", CciBars(HOOKS))
        Assert.Equal({"808080", "FFFF", "8000", "8000", "8000", "808080", "808080", "808080", "808080", "FFFF", "FF"},
                     asLines.Skip(1 + 32).Take(11).Select(Function(s) s.Split(" "c).Last()))
    End Sub

    <Theory>
    <InlineData("CStops_WCIHFEStop", "30", False, "34 2024-02-04 0 exit")>
    <InlineData("CStops_WCIHFEStop", "36", True, "41 2024-02-11 0 exit")>
    <InlineData("CStops_WCIHook", "36", True, "41 2024-02-11 0 exit")>
    <InlineData("CStops_WCIZLCross", "30", False, "37 2024-02-07 0 exit")>
    <InlineData("CStops_WCITCCIintoCCI", "30", False, "31 2024-02-01 0 exit")>
    <InlineData("CStops_WCITCCIintoCCI", "37", True, "39 2024-02-09 0 exit")>
    <InlineData("CStops_WCILSMA", "30", False, "37 2024-02-07 0 exit")>
    <InlineData("CStops_WCILSMA", "40", True, "46 2024-02-16 0 exit")>
    Public Sub StopsExitOnTheirCCIRule(ByVal sStop As String, ByVal sEntry As String, ByVal bShort As Boolean, ByVal sExit As String)
        ' HFE: a hook of 10 from beyond 200 (234 after 249; -234 after -249); Hook: 10 back from the
        ' trade's extreme; ZL cross: the CCI at or under zero (-7); TCCI into CCI: the 6-bar CCI
        ' crossing the 14-bar (132 under 150; -128 over -169); LSMA: the close through its 25-bar
        ' linear regression
        Dim asLines() As String = RunOnBars("NSWoodiesCCI." & sStop, CciBars(HOOKS), If(bShort, {"entry=" & sEntry, "short"}, {"entry=" & sEntry}))
        Assert.Equal(sExit, asLines.Last())
    End Sub

    <Fact>
    Public Sub FlatStopExitsWhenTheCCIStopsMoving()
        ' Duration 5, Cushion 5: the CCI holds at -44 to -45 from bar 40; bars 40 to 44 span 1
        Assert.Equal("44 2024-02-14 0 exit", RunOnBars("NSWoodiesCCI.CStops_WCIFlat", CciBars("0:-50,6:40,12:-45,16:-45"), "entry=30").Last())
    End Sub

End Class
