Imports System.IO
Imports Xunit

' 094_BraveLor: the built-in systems, from the start (out\Dlls\BraveLor.dll)
Public Class BraveLorTests

    ' Flat (1 up, 1 down) for 20 bars, up 2 a bar to 116, down 2 to 108, then up 2.4 and down 1.3 in
    ' turn to 117 on bar 45, down 2 a bar: price makes a higher second peak (bar 45 against bar 28)
    ' on a weaker, choppy rally, so the oscillators make a lower one. Each bar spans its open and
    ' close and 1 more each way.
    Private Shared ReadOnly mafSteps() As Single = Enumerable.Repeat(New Single() {1, -1}, 10).SelectMany(Function(a) a) _
        .Concat(Run(8, 2)).Concat(Run(4, -2)).Concat(Enumerable.Repeat(New Single() {2.4F, -1.3F}, 7).SelectMany(Function(a) a)).Concat(Run(6, -2)).ToArray()

    Private Shared Function Divergence(ByVal fSign As Single) As IEnumerable(Of Single())
        Return Bars(mafSteps.Select(Function(f) f * fSign).ToArray()).Select(Function(a, n) If(n = 0, a, {a(0), a(1) + 1, a(2) - 1, a(3), a(4)}))
    End Function

    ' The second peak is confirmed on bar 48 (47 for %R), when the indicator has fallen a quarter of
    ' its range from it: Short; the mirror (a lower second valley of price) gives Long. The slopes
    ' of MFR-D and ROC-D (Divergence Periods, Min. Bars Apart) are set to 0; MACD and Trix are
    ' shortened to follow the swings, RSI to reach its second peak late in the rally.
    <Theory>
    <InlineData("CSystemCCID", "", 48)>
    <InlineData("CSystemRSID", "7 0 0", 48)>
    <InlineData("CSystemSTOD", "", 48)>
    <InlineData("CSystemWLRD", "", 47)>
    <InlineData("CSystemVAPD2", "", 48)>
    <InlineData("CSystemROCD", "13 0 0", 48)>
    <InlineData("CSystemMFRD", "5 0 0", 48)>
    <InlineData("CSystemMACD", "3 6 0 0", 48)>
    <InlineData("CSystemTRXD", "3 0 0", 48)>
    Public Sub DivergenceSystemsSignalTheSecondPeakAndValley(ByVal sClass As String, ByVal sParams As String, ByVal nBar As Integer)
        Dim asParams() As String = sParams.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
        Dim sBar As String = String.Format("{0} {1:yyyy-MM-dd} ", nBar, #1/1/2024#.AddDays(nBar))
        Assert.Equal({sBar & "Short"}, RunRows("BraveLor." & sClass, Divergence(1), asParams))
        Assert.Equal({sBar & "Long"}, RunRows("BraveLor." & sClass, Divergence(-1), asParams))
    End Sub

    ' Closes down 1 a bar from 120 to 100, up 2 to 124 (bar 32), down 2 to 100 (bar 44), up 2
    Private Shared Function Closes() As Single()
        Dim afClose(56) As Single
        afClose(0) = 120
        For n As Integer = 1 To 56
            afClose(n) = afClose(n - 1) + If(n <= 20, -1, If(n <= 32, 2, If(n <= 44, -2, 2)))
        Next
        Return afClose
    End Function

    ' Stochastic 14/3/3 and levels 20/80: %K passes 80 on bar 26 (which arms STO-C's short), turns
    ' down from 95.8 on bar 33 (STO-P; %K under %D there: STO-M), falls back under 80 on bar 35
    ' (STO-C); the mirror at the bottom. MACD 12/26 falls under its 9-bar signal line on bar 38 and
    ' climbs over it on bar 50.
    <Theory>
    <InlineData("CSystemSTOC", 35, 47)>
    <InlineData("CSystemSTOM", 33, 45)>
    <InlineData("CSystemSTOP", 33, 45)>
    <InlineData("CSystemMACM", 38, 50)>
    Public Sub CrossingAndPeakSystemsSignalAtTheTurns(ByVal sClass As String, ByVal nShort As Integer, ByVal nLong As Integer)
        Assert.Equal({String.Format("{0} {1:yyyy-MM-dd} Short", nShort, #1/1/2024#.AddDays(nShort)), String.Format("{0} {1:yyyy-MM-dd} Long", nLong, #1/1/2024#.AddDays(nLong))},
                     StartTests.RunOn("BraveLor." & sClass, Closes()))
    End Sub

    <Fact>
    Public Sub MACMTakesNoCrossingFromBarsWithoutASignalLine()
        ' 240 bars of a sine wave (40 bars a turn): the signal line has its first value on bar 33,
        ' over the MACD, which climbs over it on bar 35
        Dim afClose() As Single = Enumerable.Range(0, 240).Select(Function(n) CSng(100 + 10 * Math.Sin(n * Math.PI / 20))).ToArray()
        Assert.Equal("35 2024-02-05 Long", StartTests.RunOn("BraveLor.CSystemMACM", afClose)(0))
    End Sub

    <Fact>
    Public Sub STOMTakesNoCrossingFromBarsWithoutAPercentD()
        ' Up 1 a bar to 116, then from 110 up 0.5 a bar: %D (14/3/3) has its first value on bar 17,
        ' where %K falls from over 80; the short comes on bar 34
        Dim afClose() As Single = Enumerable.Range(0, 57).Select(Function(n) If(n < 17, CSng(100 + n), 110 + 0.5F * (n - 17))).ToArray()
        Assert.Equal({"34 2024-02-04 Short"}, StartTests.RunOn("BraveLor.CSystemSTOM", afClose))
    End Sub

    <Fact>
    Public Sub MoneyFlowSystemsTakeNoCrossingFromTheWarmup()
        ' Up 1 a bar: the 13-bar MFI is 100 from its first value (bar 13) on, which crosses nothing
        Dim afClose() As Single = Enumerable.Range(0, 80).Select(Function(n) CSng(100 + n)).ToArray()
        Assert.Empty(StartTests.RunOn("BraveLor.CSystemMFRB", afClose))
        Assert.Empty(StartTests.RunOn("BraveLor.CSystemMFRC", afClose))
    End Sub

    <Fact>
    Public Sub RWITestsItsShortestLookbacks()
        ' Up 1 a bar, lookbacks 44 and 45: every bar from 45 on breaks out upward
        Dim afClose() As Single = Enumerable.Range(0, 80).Select(Function(n) CSng(100 + n)).ToArray()
        Assert.Equal(Enumerable.Range(45, 35).Select(Function(n) String.Format("{0} {1:yyyy-MM-dd} Long", n, #1/1/2024#.AddDays(n))), StartTests.RunOn("BraveLor.CSystemRWI", afClose, "44", "45"))
    End Sub

    <Fact>
    Public Sub SystemsAskedForLaterBarsSignalAsTheWholeRunPastTheirWarmup()
        ' 240 bars of a sine wave (40 bars a turn), asked from bar 60 on: Bull/Bear Power (20 bars)
        ' from bar 80 and RWI (lookbacks 7 to 45) from bar 105 give the signals of the whole run
        Dim oDP As CallaRo.CDP = StartTests.LoadBars(Enumerable.Range(0, 240).Select(Function(n) CSng(100 + 10 * Math.Sin(n * Math.PI / 20))).ToArray())
        For Each t As Tuple(Of String, Integer) In {Tuple.Create("BraveLor.CSystemBullBear", 80), Tuple.Create("BraveLor.CSystemRWI", 105)}
            Assert.Equal(ValdeDorTests.SignalsIn(t.Item1, oDP, 0, oDP.NumRec - 1).Where(Function(s) CInt(s.Split(" "c)(0)) >= t.Item2), ValdeDorTests.SignalsIn(t.Item1, oDP, 60, oDP.NumRec - 1))
        Next
    End Sub

    <Fact>
    Public Sub StochasticSystemsSmoothByTheirDPeriodsAndSlowing()
        ' %D Periods 3 and Slowing 1: %K unslowed falls under 80 a bar earlier (bar 34, 19 / 24 of the
        ' 14-bar range) and climbs over 20 on bar 46; %D is its 3-bar average, so %K crosses it
        Assert.Equal({"34 2024-02-04 Short", "46 2024-02-16 Long"}, StartTests.RunOn("BraveLor.CSystemSTOC", Closes(), "14", "3", "1", "20", "80"))
        Assert.Equal({"33 2024-02-03 Short", "45 2024-02-15 Long"}, StartTests.RunOn("BraveLor.CSystemSTOM", Closes(), "14", "3", "1", "20", "80"))
    End Sub

    <Fact>
    Public Sub EverySystemOfTheLibraryDeclaresAName()
        StartTests.FindPlugins()
        Dim oOut As New StringWriter
        Start.modStart.RunCommand({"list"}, oOut)
        Dim asSystems() As String = oOut.ToString().Split({Environment.NewLine}, StringSplitOptions.None).Where(Function(s) s.StartsWith("  System BraveLor.")).ToArray()
        Assert.Equal(76, asSystems.Length)
        ' "  System BraveLor.CSystemCCID "CCI-D" (Commodity Channel Index Divergence)"
        Assert.All(asSystems, Sub(s) Assert.Matches("^  System BraveLor\.\w+ ""[^""]+"" \(.+\)$", s))
    End Sub

End Class
