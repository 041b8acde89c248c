Imports System.IO
Imports CallaRo
Imports Xunit

' 031_NorriVo: the built-in stops, found by the start in Dlls\NorriVo.dll and run on daily bars of
' closes one point apart (High = Close + 1, Low = Close - 1, so the 14-bar ATR is 2).
Public Class NorriVoTests

    ' Closes: nFlat bars at 100, then each leg one point a bar up (positive) or down (negative)
    Private Shared Function Walk(ByVal nFlat As Integer, ByVal ParamArray anLegs() As Integer) As Single()
        Dim afClose As New List(Of Single)(Enumerable.Repeat(100.0F, nFlat))
        For Each nLeg As Integer In anLegs
            For n As Integer = 1 To Math.Abs(nLeg)
                afClose.Add(afClose.Last() + Math.Sign(nLeg))
            Next
        Next
        Return afClose.ToArray()
    End Function

    ' Swings of 10 up and 8 down, rising (valleys 101, 103, 105 on bars 18, 36, 54, known on bars
    ' 27, 45, 63; peaks 111, 113, 115 on bars 10, 28, 46), then a fall of 20
    Private Shared ReadOnly mafRise() As Single = Walk(1, 10, -8, 10, -8, 10, -8, 10, -20)
    Private Shared ReadOnly mafFall() As Single = mafRise.Select(Function(f) 200 - f).ToArray()

    ' The start's lines for the stop, without the dates: "bar level[ exit]"
    Private Shared Function Run(ByVal sProgID As String, ByVal afClose() As Single, ByVal ParamArray asParams() As String) As String()
        Return StartTests.RunOn("NorriVo." & sProgID, afClose, asParams).Select(Function(s) s.Remove(s.IndexOf(" "c), 11)).ToArray()
    End Function

    ' The first line, each line where the level moves, and the last
    Private Shared Function Steps(ByVal asLines() As String) As String()
        Return asLines.Where(Function(s, n) n = 0 OrElse n = asLines.Length - 1 OrElse s.Split(" "c)(1) <> asLines(n - 1).Split(" "c)(1)).ToArray()
    End Function

    <Fact>
    Public Sub FixedLossAndProfitAreSetAtEntry()
        ' One ATR (2) from the entry close of 100: the long's loss at 98 is touched by the low of
        ' bar 16; the short's at 102 by the high of bar 16 on the rise
        Assert.Equal({"15 98", "16 98 exit"}, Run("CStops_FixedLoss", Walk(16, -10), "entry=15"))
        Assert.Equal({"15 102", "16 102 exit"}, Run("CStops_FixedLoss", Walk(16, 10), "entry=15", "short"))
        ' 3 ATRs (94) is reached on bar 20, past a time limit of 2 bars: no exit
        Assert.DoesNotContain(Run("CStops_FixedLoss", Walk(16, -10), "3", "14", "2", "entry=15"), Function(s) s.EndsWith("exit"))
        ' The profit target of one ATR
        Assert.Equal({"15 102", "16 102 exit"}, Run("CStops_FixedProfit", Walk(16, 10), "entry=15"))
        Assert.Equal({"15 98", "16 98 exit"}, Run("CStops_FixedProfit", Walk(16, -10), "entry=15", "short"))
    End Sub

    <Fact>
    Public Sub BreakEvenArmsAtTheThresholdAndExitsOnTheRetrace()
        ' Threshold 2 ATRs (104, reached on bar 18), stop 1 ATR on the gain side (102): hit on the
        ' way back by the low of bar 28
        Assert.Equal("28 102 exit", Run("CStops_BreakEven", Walk(16, 8, -8), "entry=15").Last())
        Assert.Equal("28 98 exit", Run("CStops_BreakEven", Walk(16, -8, 8), "entry=15", "short").Last())
        ' Never armed: no exit though the price falls through the level
        Assert.DoesNotContain(Run("CStops_BreakEven", Walk(16, 1, -8), "entry=15"), Function(s) s.EndsWith("exit"))
    End Sub

    <Fact>
    Public Sub TrailingProfitStopsTrailTheCloseByTheCushion()
        ' The trailing profit stop: a cushion of 1 ATR (2) under the close, moved up a bar later,
        ' armed at the threshold (102); the low of bar 24 meets the 106 left by the close of 108
        Dim asLines() As String = Run("CStops_TrailingProfit", Walk(16, 8, -8), "entry=15")
        Assert.Equal({"15 98", "17 99", "18 100", "24 106 exit"}, Steps(asLines).Take(3).Concat({asLines.Last()}))
        Assert.Equal("24 94 exit", Run("CStops_TrailingProfit", Walk(16, -8, 8), "entry=15", "short").Last())
        ' The simple one: 2 points from the entry bar's open, trailing from the entry bar on
        asLines = Run("CStops_SimpleTrailingProfit", Walk(16, 8, -8), "2", "entry=15")
        Assert.Equal({"15 98", "17 99", "18 100", "24 106 exit"}, Steps(asLines).Take(3).Concat({asLines.Last()}))
        Assert.Equal("24 94 exit", Run("CStops_SimpleTrailingProfit", Walk(16, -8, 8), "2", "entry=15", "short").Last())
    End Sub

    <Fact>
    Public Sub EightsStepsABandAtATime()
        ' Bands of 1.5 ATRs (3): the stop starts at 97, moves to 100 when a low clears 103 (bar
        ' 20) and to 103 when one clears 106 (bar 23); the low of bar 27 meets it
        Assert.Equal({"15 97", "21 100", "24 103", "27 103 exit"}, Steps(Run("CStops_Eights", Walk(16, 8, -8), "entry=15")))
        Assert.Equal({"15 103", "20 100", "23 97", "27 97 exit"}, Steps(Run("CStops_Eights", Walk(16, -8, 8), "entry=15", "short")))
    End Sub

    <Fact>
    Public Sub PivotPointStopsStandOffTheZigZagPivots()
        ' Entry on bar 30, when the last valley known is the low of 101 (bar 18), the last peak
        ' the high of 111 (bar 10); a cushion of 0.5 ATR (1)
        ' Fixed: 100, until the fall reaches it on bar 79
        Assert.Equal({"30 100", "79 100 exit"}, Steps(Run("CStops_FixedLossPivotPoint", mafRise, "0.5", "entry=30")))
        Assert.Equal({"30 100", "79 100 exit"}, Steps(Run("CStops_FixedLossPivotPoint", mafFall, "0.5", "entry=30", "short")))
        ' Trailing: up to each new valley a bar after it is known (103 - 1 on bar 46, 105 - 1 on
        ' bar 64), until the fall reaches 104 on bar 75
        Assert.Equal({"30 100", "46 102", "64 104", "75 104 exit"}, Steps(Run("CStops_TrailingPivotPoint", mafRise, "0.5", "entry=30")))
        Assert.Equal({"30 100", "46 98", "64 96", "75 96 exit"}, Steps(Run("CStops_TrailingPivotPoint", mafFall, "0.5", "entry=30", "short")))
        ' A short entered before any peak is known has no level (0), and no exit, until the first
        Assert.Equal({"5 0", "28 100", "46 98", "64 96", "75 96 exit"}, Steps(Run("CStops_TrailingPivotPoint", mafFall, "0.5", "entry=5", "short")))
        ' Profit: the last peak plus the average swing (10) less 3 ATRs: 115, reached on bar 46
        Assert.Equal({"30 115", "46 115 exit"}, Steps(Run("CStops_ProfitPivotPoint", mafRise, "3", "entry=30")))
        Assert.Equal({"30 85", "46 85 exit"}, Steps(Run("CStops_ProfitPivotPoint", mafFall, "3", "entry=30", "short")))
        ' Next: the trade ends on the bar of the first pivot after entry, peak or valley
        Assert.Equal("10 0 exit", Run("CStops_NextPivotPoint", mafRise, "entry=5").Last())
        Assert.Equal("18 0 exit", Run("CStops_NextPivotPoint", mafRise, "entry=12", "short").Last())
    End Sub

    <Fact>
    Public Sub MovingAverageStopsFollowTheAverage()
        ' Crossover: the 3-bar average of the bar before; the low of 106 on bar 24 meets 107
        Assert.Equal({"17 100.33", "18 101", "24 107 exit"}, Steps(Run("CStops_MovingAvg", Walk(16, 8, -8), "3", "entry=17")).Take(2).Concat({"24 107 exit"}))
        Assert.Equal("24 93 exit", Run("CStops_MovingAvg", Walk(16, -8, 8), "3", "entry=17", "short").Last())
        ' Two averages: the 3-bar average, armed once the 6-bar one stops rising (bar 26)
        Assert.Equal("27 106 exit", Run("CStops_2MovingAvg", Walk(16, 8, -8), "6", "3", "entry=17").Last())
        Assert.Equal("27 94 exit", Run("CStops_2MovingAvg", Walk(16, -8, 8), "6", "3", "entry=17", "short").Last())
        ' Profit target on the first close beyond the 3-bar average: above it for a long, below for
        ' a short
        Assert.Equal("24 0 exit", Run("CStops_SMAProfitTarget", Walk(16, -8, 8), "3", "entry=17").Last())
        Assert.Equal("24 0 exit", Run("CStops_SMAProfitTarget", Walk(16, 8, -8), "3", "entry=17", "short").Last())
    End Sub

    <Fact>
    Public Sub TimeStopsCountBarsFromEntry()
        ' N-bar: 3 bars after entry
        Assert.Equal("18 0 exit", Run("CStops_NBar", Walk(16, 10), "3", "entry=15").Last())
        ' Inactivity: a gain of 3 ATRs (106) not made within 3 bars; a gain of 1 ATR is made on bar 16
        Assert.Equal("18 0 exit", Run("CStops_Inactivity", Walk(16, 10), "3", "3", "entry=15").Last())
        Assert.DoesNotContain(Run("CStops_Inactivity", Walk(16, 10), "3", "1", "entry=15"), Function(s) s.EndsWith("exit"))
        ' No exit of their own: reversing signals, and the session boundary on daily bars
        Assert.DoesNotContain(Run("CStops_ReversingSignals", Walk(16, 10), "entry=15"), Function(s) s.EndsWith("exit"))
        Assert.DoesNotContain(Run("CStops_TimeBoundary", Walk(16, 10), "entry=15"), Function(s) s.EndsWith("exit"))
    End Sub

    ' The stop made as the start makes it, with these parameters and unit, on these bars (a
    ' currency with a pip of 0.1 where bForex), scanned over the entry bar of a long
    Private Shared Function ExitOn(ByVal oStop As CStopBase, ByVal oDP As CDP, ByVal nEntry As Integer, ByVal bLong As Boolean) As INorriVo.TypeExitInfo
        Dim tExit As New INorriVo.TypeExitInfo With {.nExitBar = nEntry}
        oStop.CalculateExit(bLong, oDP, New GartaRa.CIndicatorLib, nEntry, oDP.Close(nEntry), False, Nothing, Nothing, tExit)
        Return tExit
    End Function

    Private Shared Function MakeStop(ByVal sProgID As String, ByVal sParams As String, ByVal nUnit As enuPriceUnit) As CStopBase
        Dim oStop As CStopBase = CType(Start.modStart.CreateObject("NorriVo." & sProgID), CStopBase)
        Dim asParams() As String = sParams.Split(" "c)
        For n As Integer = 0 To asParams.Length - 1
            oStop.ParameterValue(n) = Single.Parse(asParams(n), Globalization.CultureInfo.InvariantCulture)
        Next
        oStop.Unit = nUnit
        Return oStop
    End Function

    ' Long from bar 15 of flat bars at 100 (or bar 30 of the rising swings, entry close 110):
    ' the first level with the distance in ATRs, points, percent of the entry and pips of a
    ' currency (a pip of 0.1; on a stock pips are points, where the stop asks for a currency); the
    ' stop's CalculateParam gives the distance back from the level (parameter nAdjust)
    <Theory>
    <InlineData("CStops_FixedLoss", "2", False, 96.0F, 98.0F, 98.0F, 99.8F, True, 0)>
    <InlineData("CStops_FixedProfit", "2", False, 104.0F, 102.0F, 102.0F, 100.2F, True, 0)>
    <InlineData("CStops_BreakEven", "3 2", False, 104.0F, 102.0F, 102.0F, 100.2F, True, 1)>
    <InlineData("CStops_Eights", "2", False, 96.0F, 98.0F, 98.0F, 99.8F, True, -1)>
    <InlineData("CStops_SimpleTrailingProfit", "2", False, 96.0F, 98.0F, 98.0F, 99.8F, False, 0)>
    <InlineData("CStops_TrailingProfit", "1 2", False, 96.0F, 98.0F, 98.0F, 99.8F, True, 1)>
    <InlineData("CStops_MovingAvg", "3 0 2", False, 96.0F, 98.0F, 98.0F, 99.8F, True, -1)>
    <InlineData("CStops_2MovingAvg", "6 3 0 2", False, 96.0F, 98.0F, 98.0F, 99.8F, True, -1)>
    <InlineData("CStops_FixedLossPivotPoint", "2", True, 97.0F, 99.0F, 98.8F, 100.8F, True, -1)>
    <InlineData("CStops_TrailingPivotPoint", "2", True, 97.0F, 99.0F, 98.8F, 100.8F, True, -1)>
    <InlineData("CStops_ProfitPivotPoint", "2", True, 117.0F, 119.0F, 118.8F, 120.8F, True, -1)>
    Public Sub DistanceInEachUnit(ByVal sProgID As String, ByVal sParams As String, ByVal bSwings As Boolean, ByVal fATR As Single, ByVal fPoints As Single, ByVal fPercent As Single, ByVal fPips As Single, ByVal bPipsOfCurrency As Boolean, ByVal nAdjust As Integer)
        Dim nEntry As Integer = If(bSwings, 30, 15)
        Dim afClose() As Single = If(bSwings, mafRise, Walk(30))
        Dim afExpected() As Single = {fATR, fPoints, fPercent, fPips}
        Dim anUnit() As enuPriceUnit = {enuPriceUnit.ATR, enuPriceUnit.Points, enuPriceUnit.Percent, enuPriceUnit.Pip}
        For n As Integer = 0 To 3
            Dim oDP As CDP = StartTests.LoadBars(afClose)
            If n = 3 Then
                oDP.SetSymbol("EURUSD", "", "", enuSymbolType.Forex)
                oDP.ProfitData = New PelviLix.CProfitData With {.Pip = 0.1}
            End If
            Dim oStop As CStopBase = MakeStop(sProgID, sParams, anUnit(n))
            Dim tExit As INorriVo.TypeExitInfo = ExitOn(oStop, oDP, nEntry, True)
            Dim fLevel As Single = If(tExit.fCurrentLossLevel <> 0, tExit.fCurrentLossLevel, tExit.fCurrentProfitLevel)
            Assert.Equal(afExpected(n), fLevel, 3)
            If nAdjust >= 0 Then
                Dim fParam As Single = oStop.ParameterValue(nAdjust)
                oStop.ParameterValue(nAdjust) = 0
                oStop.CalculateParam(oDP.Close(nEntry), fLevel, oDP, New GartaRa.CIndicatorLib, nEntry, nEntry, True)
                Assert.Equal(fParam, oStop.ParameterValue(nAdjust), 3)
            End If
        Next
        If bPipsOfCurrency Then
            Dim tStock As INorriVo.TypeExitInfo = ExitOn(MakeStop(sProgID, sParams, enuPriceUnit.Pip), StartTests.LoadBars(afClose), nEntry, True)
            Assert.Equal(fPoints, If(tStock.fCurrentLossLevel <> 0, tStock.fCurrentLossLevel, tStock.fCurrentProfitLevel), 3)
        End If
    End Sub

    ' Bars 0 to 3; the entry is bar 2 (close 103, open 101), the bar before closes at 102 within 97 to 103
    Private Shared Function OhlcBars() As CDP
        Dim sFile As String = Path.Combine(Path.GetTempPath(), "N" & Guid.NewGuid().ToString("N") & ".csv")
        File.WriteAllLines(sFile, Daily("100,101,99,100", "100,103,97,102", "101,104,100,103", "103,105,102,104").Select(Function(s) s & ",1000"))
        Dim oDP As CDP = New Start.CBarFileDPMgr(Path.GetTempPath()).LoadBarFile(sFile)
        File.Delete(sFile)
        Return oDP
    End Function

    <Fact>
    Public Sub EntryValueByTheEntryCalculationOption()
        StartTests.FindPlugins()
        ' A fixed loss of 1 point from the entry price (103), the entry bar's open (101), the close
        ' before it (102), the low before it (97; for a short the high, 103)
        Dim oStop As CStopBase = MakeStop("CStops_FixedLoss", "1", enuPriceUnit.Points)
        Dim anOption() As INorriVo.enuEntryCalcOptions = {INorriVo.enuEntryCalcOptions.enuEntry, INorriVo.enuEntryCalcOptions.enuOpen, INorriVo.enuEntryCalcOptions.enuClose, INorriVo.enuEntryCalcOptions.enuHighLow}
        Dim afLevel() As Single = {102, 100, 101, 96}
        For n As Integer = 0 To 3
            oStop.EntryCalcOption = anOption(n)
            Assert.Equal(afLevel(n), ExitOn(oStop, OhlcBars(), 2, True).fCurrentLossLevel, 3)
        Next
        Assert.Equal(104.0F, ExitOn(oStop, OhlcBars(), 2, False).fCurrentLossLevel, 3)
        ' The eights stop from the open: a band of 1 point under it
        Dim oEights As CStopBase = MakeStop("CStops_Eights", "1", enuPriceUnit.Points)
        oEights.EntryCalcOption = INorriVo.enuEntryCalcOptions.enuOpen
        Assert.Equal(100.0F, ExitOn(oEights, OhlcBars(), 2, True).fCurrentLossLevel, 3)
    End Sub

End Class
