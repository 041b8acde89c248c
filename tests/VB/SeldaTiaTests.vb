Imports System.Globalization
Imports Xunit

' 090_SeldaTia: the pattern finders (candles, gaps, volume, Fibonacci retracements, consolidations),
' each from the start on weekday bars made to hold its pattern. A pattern prints as: start bar and
' date, end bar and date, code-slope-time, term, direction, type.
Public Class SeldaTiaTests

    ' The candle patterns after 20 bars rising (True) or falling by 0.5 to a close of 100, each bar
    ' "Open,High,Low,Close"
    Friend Shared ReadOnly Candles As New Dictionary(Of String, Tuple(Of Boolean, String())) From {
        {"hammer", Tuple.Create(True, {"100.2,100.55,99.5,100.5"})},
        {"hangingman", Tuple.Create(False, {"99.8,99.85,98.8,99.5"})},
        {"piercing", Tuple.Create(True, {"100,100.1,97.8,98", "97.5,99.55,97.4,99.5"})},
        {"darkcloud", Tuple.Create(False, {"100,102.2,99.9,102", "102.5,102.6,100.45,100.5"})},
        {"engulfbull", Tuple.Create(True, {"100,100.1,98.9,99", "98.8,100.6,98.7,100.5"})},
        {"engulfbear", Tuple.Create(False, {"100,101.1,99.9,101", "101.2,101.3,99.4,99.5"})},
        {"haramibull", Tuple.Create(True, {"102,102.1,97.9,98", "99.9,100.1,99.8,100"})},
        {"haramibear", Tuple.Create(False, {"98,102.1,97.9,102", "100.1,100.2,99.9,100"})},
        {"invhammer", Tuple.Create(True, {"100.06,100.1,99.99,100", "99.98,100.05,99.978,99.99"})},
        {"shootingstar", Tuple.Create(False, {"99.94,100.01,99.9,100", "100.02,100.1,100.012,100.01"})},
        {"dojibull", Tuple.Create(True, {"100,101.1,99.9,101", "101.1,101.2,101.05,101.1"})},
        {"dojibear", Tuple.Create(False, {"100,100.1,98.9,99", "98.9,98.95,98.8,98.9"})},
        {"counterbull", Tuple.Create(True, {"100.1,100.15,99.95,100", "99,100.05,98.95,100.01"})},
        {"counterbear", Tuple.Create(False, {"99.9,100.05,99.85,100", "101,101.05,99.95,99.99"})},
        {"kickbull", Tuple.Create(True, {"100,100.1,98.9,99", "100.2,101.3,100.1,101.2"})},
        {"kickbear", Tuple.Create(False, {"100,101.1,99.9,101", "99.8,99.9,98.7,98.8"})},
        {"morningstar", Tuple.Create(True, {"102,102.1,98.9,99", "98.5,98.7,98.4,98.6", "99,101.1,98.9,101"})},
        {"eveningstar", Tuple.Create(False, {"98,101.1,97.9,101", "101.5,101.6,101.3,101.4", "101,101.1,98.9,99"})},
        {"insideup", Tuple.Create(True, {"100.1,100.15,99.95,99.98", "100,100.07,99.99,100.05", "100.05,100.6,100,100.5"})},
        {"insidedown", Tuple.Create(False, {"99.9,100.05,99.85,100.02", "100,100.01,99.93,99.95", "99.95,100,99.4,99.5"})},
        {"outsideup", Tuple.Create(True, {"100.05,100.1,99.95,99.98", "99.9,100.25,99.85,100.2", "100.2,100.65,100.15,100.6"})},
        {"outsidedown", Tuple.Create(False, {"99.95,100.05,99.9,100.02", "100.1,100.15,99.75,99.8", "99.8,99.85,99.35,99.4"})},
        {"beltbull", Tuple.Create(True, {"100,103.1,100,103"})},
        {"beltbear", Tuple.Create(False, {"100,100,96.9,97"})},
        {"soldiers", Tuple.Create(True, {"99,100.1,98.9,100", "99.5,101.1,99.4,101", "100.5,102.1,100.4,102"})},
        {"crows", Tuple.Create(False, {"101,101.1,99.9,100", "100.5,100.6,98.9,99", "99.5,99.6,97.9,98"})},
        {"tasukibull", Tuple.Create(False, {"99,99.6,98.9,99.5", "100,101.1,99.9,101", "100.5,100.6,99.7,99.8"})},
        {"tasukibear", Tuple.Create(False, {"100,100.1,99.4,99.5", "99,99.1,97.9,98", "98.5,99.4,98.4,99.3"})},
        {"sidebyside", Tuple.Create(False, {"101.5,101.6,100.9,101", "100.5,100.6,99.9,100", "98.5,99.6,98.4,99.5", "98.6,99.6,98.5,99.55"})},
        {"sandwich", Tuple.Create(False, {"100,100.1,98.9,99", "99.5,100.6,99.4,100.5", "100.4,100.5,98.9,99.02"})},
        {"methodsbull", Tuple.Create(False, {"99,100.2,98.9,100.1", "100.1,100.15,99.95,100", "100,100.05,99.85,99.9", "99.9,99.95,99.75,99.8", "99.8,100.6,99.7,100.5"})},
        {"methodsbear", Tuple.Create(True, {"101,101.1,99.8,99.9", "99.9,100.05,99.85,100", "100,100.15,99.95,100.1", "100.1,100.25,100.05,100.2", "100.2,100.3,99.4,99.5"})}}

    ' Weekday bars from 2024-01-01, "Date,Open,High,Low,Close[,Volume]"
    Friend Shared Function WeekDays(ByVal asBars As IEnumerable(Of String)) As IEnumerable(Of String)
        Dim dDate As Date = #1/1/2024#
        Dim colLines As New List(Of String)
        For Each sBar As String In asBars
            While dDate.DayOfWeek = DayOfWeek.Saturday OrElse dDate.DayOfWeek = DayOfWeek.Sunday
                dDate = dDate.AddDays(1)
            End While
            colLines.Add(dDate.ToString("yyyy-MM-dd") & "," & sBar)
            dDate = dDate.AddDays(1)
        Next
        Return colLines
    End Function

    ' nLead bars rising (or falling) by fStep to a close of 100, then the given bars
    Friend Shared Function AfterTrend(ByVal bUp As Boolean, ByVal nLead As Integer, ByVal fStep As Double, ByVal ParamArray asBars() As String) As IEnumerable(Of String)
        Dim colBars As New List(Of String)
        Dim fClose As Double = 100 + If(bUp, -1, 1) * fStep * nLead
        For n As Integer = 1 To nLead
            colBars.Add(Bar(fClose, fClose + If(bUp, fStep, -fStep)))
            fClose += If(bUp, fStep, -fStep)
        Next
        Return WeekDays(colBars.Concat(asBars))
    End Function

    ' Bars whose closes run in straight lines between the turns ("bar:close,bar:close,..."), each
    ' opening at the close before it
    Friend Shared Function Wave(ByVal sTurns As String) As IEnumerable(Of String)
        Dim atTurns = sTurns.Split(","c).Select(Function(s) s.Split(":"c).Select(Function(x) Double.Parse(x, CultureInfo.InvariantCulture)).ToArray()).ToArray()
        Dim colBars As New List(Of String)
        Dim fPrev As Double = atTurns(0)(1)
        For n As Integer = 0 To CInt(atTurns.Last()(0))
            Dim nBar As Integer = n
            Dim nTurn As Integer = Math.Max(0, Array.FindLastIndex(atTurns, Function(t) t(0) <= nBar))
            Dim t0() As Double = atTurns(nTurn), t1() As Double = atTurns(Math.Min(nTurn + 1, atTurns.Length - 1))
            Dim fClose As Double = If(t1(0) = t0(0), t0(1), t0(1) + (t1(1) - t0(1)) * (n - t0(0)) / (t1(0) - t0(0)))
            colBars.Add(Bar(fPrev, fClose))
            fPrev = fClose
        Next
        Return WeekDays(colBars)
    End Function

    ' A bar from fOpen to fClose, its high and low 0.1 beyond them
    Private Shared Function Bar(ByVal fOpen As Double, ByVal fClose As Double) As String
        Return String.Format(CultureInfo.InvariantCulture, "{0:0.###},{1:0.###},{2:0.###},{3:0.###}", fOpen, Math.Max(fOpen, fClose) + 0.1, Math.Min(fOpen, fClose) - 0.1, fClose)
    End Function

    Friend Shared Function CandleBars(ByVal sName As String) As IEnumerable(Of String)
        Return AfterTrend(Candles(sName).Item1, 20, 0.5, Candles(sName).Item2)
    End Function

    <Theory>
    <InlineData("CPatternCandleBH", "beltbull", "20 2024-01-29 20 2024-01-29 BL1-7-109 TermMedium Long PatternFormed")>
    <InlineData("CPatternCandleBH", "beltbear", "20 2024-01-29 20 2024-01-29 BS1-3-11 TermMedium Short PatternFormed")>
    <InlineData("CPatternCandleCA", "counterbull", "20 2024-01-29 21 2024-01-30 CL2-1110-11225 TermMedium Long PatternFormed")>
    <InlineData("CPatternCandleCA", "counterbear", "20 2024-01-29 21 2024-01-30 CS2-1011-11225 TermMedium Short PatternFormed")>
    <InlineData("CPatternCandleDS", "dojibull", "20 2024-01-29 21 2024-01-30 JL2-911-2147483647116 TermMedium Long PatternFormed")>
    <InlineData("CPatternCandleDS", "dojibear", "20 2024-01-29 21 2024-01-30 JS2-910-2147483647114 TermMedium Short PatternFormed")>
    <InlineData("CPatternCandleEL", "engulfbull", "20 2024-01-29 21 2024-01-30 EL2-1110-11118 TermMedium Long PatternFormed")>
    <InlineData("CPatternCandleEL", "engulfbear", "20 2024-01-29 21 2024-01-30 ES2-1011-11112 TermMedium Short PatternFormed")>
    <InlineData("CPatternCandleKCK", "kickbull", "20 2024-01-29 21 2024-01-30 KL2-1110-11118 TermMedium Long PatternFormed")>
    <InlineData("CPatternCandleKCK", "kickbear", "20 2024-01-29 21 2024-01-30 KS2-1011-11112 TermMedium Short PatternFormed")>
    <InlineData("CPatternCandleMES", "morningstar", "20 2024-01-29 22 2024-01-31 ML3-111110-932 TermMedium Long PatternFormed")>
    <InlineData("CPatternCandleMES", "eveningstar", "20 2024-01-29 22 2024-01-31 MS3-101011-178 TermMedium Short PatternFormed")>
    <InlineData("CPatternCandlePL", "piercing", "20 2024-01-29 21 2024-01-30 PL2-1110-1118 TermMedium Long PatternFormed")>
    <InlineData("CPatternCandlePL", "darkcloud", "20 2024-01-29 21 2024-01-30 PS2-1011-10112 TermMedium Short PatternFormed")>
    <InlineData("CPatternCandleSSS", "sandwich", "20 2024-01-29 22 2024-01-31 SL3-101110-282 TermMedium Long PatternFormed")>
    <InlineData("CPatternCandleSSS", "sidebyside", "21 2024-01-30 23 2024-02-01 SS3-111110-622 TermMedium Short PatternFormed")>
    <InlineData("CPatternCandleTAS", "tasukibull", "20 2024-01-29 22 2024-01-31 TL3-101111-282 TermMedium Long PatternFormed")>
    <InlineData("CPatternCandleTAS", "tasukibear", "20 2024-01-29 22 2024-01-31 TS3-111010-822 TermMedium Short PatternFormed")>
    <InlineData("CPatternCandleTI", "insideup", "20 2024-01-29 22 2024-01-31 UL3-111110-765 TermMedium Long PatternFormed")>
    <InlineData("CPatternCandleTI", "insidedown", "20 2024-01-29 22 2024-01-31 US3-101011-345 TermMedium Short PatternFormed")>
    <InlineData("CPatternCandleTM", "methodsbull", "20 2024-01-29 24 2024-02-02 DL5-111010-84446 TermMedium Long PatternFormed")>
    <InlineData("CPatternCandleTM", "methodsbear", "20 2024-01-29 24 2024-02-02 DS5-101111-26664 TermMedium Short PatternFormed")>
    <InlineData("CPatternCandleTO", "outsideup", "20 2024-01-29 22 2024-01-31 OL3-111110-775 TermMedium Long PatternFormed")>
    <InlineData("CPatternCandleTO", "outsidedown", "20 2024-01-29 22 2024-01-31 OS3-101011-335 TermMedium Short PatternFormed")>
    <InlineData("CPatternCandleTSC", "soldiers", "20 2024-01-29 22 2024-01-31 3L3-111111-885 TermMedium Long PatternFormed")>
    <InlineData("CPatternCandleTSC", "crows", "20 2024-01-29 22 2024-01-31 3S3-101010-225 TermMedium Short PatternFormed")>
    <InlineData("CPatternCandleHAM", "haramibull", "20 2024-01-29 21 2024-01-30 RL2-1110-2208 TermMedium Long PatternFormed")>
    <InlineData("CPatternCandleHAM", "haramibear", "20 2024-01-29 21 2024-01-30 RS2-1011-2202 TermMedium Short PatternFormed")>
    <InlineData("CPatternCandleHMR", "hammer", "20 2024-01-29 20 2024-01-29 HL1-11-128 TermMedium Long PatternFormed")>
    <InlineData("CPatternCandleHMR", "hangingman", "20 2024-01-29 20 2024-01-29 HS1-10-122 TermMedium Short PatternFormed")>
    <InlineData("CPatternCandleIHM", "invhammer", "21 2024-01-30 21 2024-01-30 IL1-11-315 TermMedium Long PatternFormed")>
    <InlineData("CPatternCandleIHM", "shootingstar", "21 2024-01-30 21 2024-01-30 IS1-10-315 TermMedium Short PatternFormed")>
    Public Sub EachCandleFinderFindsItsPatternLongInARiseAndShortInAFall(ByVal sClass As String, ByVal sBars As String, ByVal sPattern As String)
        Assert.Equal({sPattern}, RunOnBars("SeldaTia." & sClass, CandleBars(sBars)))
    End Sub

    <Fact>
    Public Sub AllCandlesFindsEveryCandleType()
        ' One to five bar patterns alike; the morning star's first bar also engulfs the bar before it
        For Each sName As String In Candles.Keys
            Assert.NotEmpty(RunOnBars("SeldaTia.CPatternCandle", CandleBars(sName)))
        Next
        Assert.Equal({"19 2024-01-26 20 2024-01-29 ES2-1011-11112 TermMedium Short PatternFormed", "20 2024-01-29 22 2024-01-31 ML3-111110-932 TermMedium Long PatternFormed"},
                     RunOnBars("SeldaTia.CPatternCandle", CandleBars("morningstar")))
    End Sub

    <Fact>
    Public Sub EachCandleFinderFindsOnlyItsOwnTypes()
        Assert.Empty(RunOnBars("SeldaTia.CPatternCandleEL", CandleBars("hammer")))
        Assert.Empty(RunOnBars("SeldaTia.CPatternCandleHMR", CandleBars("engulfbull")))
    End Sub

    ' 95 overlapping bars of 0.1 rising (or falling) to 100, a bar gapping up by 2% from 100.1 to 101.9, then the confirmation bar
    Friend Shared Function GapBars(ByVal bUp As Boolean, ByVal sConfirm As String) As IEnumerable(Of String)
        Return AfterTrend(bUp, 95, 0.1, "102,102.5,101.9,102.4", sConfirm)
    End Function

    <Theory>
    <InlineData(True, "102.4,102.9,102.3,102.8", "G-B94-9 TermMedium Long")>
    <InlineData(False, "102.4,102.9,102.3,102.8", "G-M93-9 TermMedium Long")>
    <InlineData(False, "102,102.4,101.5,101.6", "G-E93-9 TermMedium Short")>
    <InlineData(True, "102.3,102.4,102,102.2", "G-C94-9 TermMedium Long")>
    Public Sub AGapIsBreakawayInTheTrendItLeavesMeasuredOrExhaustionAgainstItElseCommon(ByVal bUp As Boolean, ByVal sConfirm As String, ByVal sPattern As String)
        ' Up gaps: after a rise with a higher high breakaway, after a fall measured (higher high) or
        ' exhaustion (lower low, a short), else common
        Assert.Equal({"94 2024-05-10 96 2024-05-14 " & sPattern & " PatternFormed"}, RunOnBars("SeldaTia.CPatternGap", GapBars(bUp, sConfirm)))
    End Sub

    <Fact>
    Public Sub AGapDownAfterAFallIsAShortBreakawayAndTheTypeParameterFiltersGaps()
        Assert.Equal({"94 2024-05-10 96 2024-05-14 G-B94-9 TermMedium Short PatternFormed"},
                     RunOnBars("SeldaTia.CPatternGap", AfterTrend(False, 95, 0.1, "98,98.1,97.5,97.6", "97.6,97.7,97.1,97.2")))
        ' Type 2, measured gaps only: the breakaway goes
        Assert.Empty(RunOnBars("SeldaTia.CPatternGap", GapBars(True, "102.4,102.9,102.3,102.8"), "3", "5", "10", "1", "1", "90", "0.2", "3", "2"))
    End Sub

    <Fact>
    Public Sub AVolumeSpikeIsAClimaxWithTheTrendAndATrendAgainstIt()
        ' Volume 1500 then 4000 over 1000 a bar, the high after it higher: a climax after a rise, a trend after a fall
        Assert.Equal({"94 2024-05-10 98 2024-05-16 V-C99-1 TermNone Long PatternFormed"}, RunOnBars("SeldaTia.CPatternVolume",
            AfterTrend(True, 95, 0.3, "100,100.4,99.9,100.3,1500", "100.3,100.7,100.2,100.6,4000", "100.6,100.8,100.5,100.7", "100.7,101,100.6,100.9", "100.9,101,100.7,100.8")))
        Assert.Equal({"94 2024-05-10 98 2024-05-16 V-T99-1 TermNone Long PatternFormed"}, RunOnBars("SeldaTia.CPatternVolume",
            AfterTrend(False, 95, 0.3, "100,100.1,99.6,99.7,1500", "99.7,99.8,99.3,99.4,4000", "99.4,99.5,99.1,99.2", "99.2,99.9,99.1,99.8", "99.8,99.9,99.6,99.7")))
    End Sub

    <Theory>
    <InlineData("0:100,5:103,10:101,15:110,35:100,45:105,46:104.8,49:106", "Short")>
    <InlineData("0:100,5:97,10:99,15:90,35:100,45:95,46:95.2,49:94", "Long")>
    Public Sub AFiftyPercentRetracementIsAShortInAFallAndALongInARise(ByVal sTurns As String, ByVal sDirection As String)
        ' 110 to 100 and back to 105 (or 90 to 100 and back to 95), confirmed by the next close
        ' against it: found at the box sizes whose columns make 1:2
        Dim asFound() As String = RunOnBars("SeldaTia.CPatternFibonacci", Wave(sTurns))
        Assert.NotEmpty(asFound)
        Assert.All(asFound, Sub(s) Assert.Matches("^15 2024-01-22 46 2024-03-05 FM-\d+-19 TermMedium " & sDirection & " PatternFormed$", s))
        ' Ratio 1: 38% retracements only
        Assert.Empty(RunOnBars("SeldaTia.CPatternFibonacci", Wave(sTurns), "3", "4", "5", "3", "1", "0.1", "3", "1"))
    End Sub

    <Fact>
    Public Sub RatioZeroTakesRetracementsOfEveryRatio()
        ' Ratio 0, all: the 50% retracements found as with ratio 2, the default
        Dim sTurns As String = "0:100,5:103,10:101,15:110,35:100,45:105,46:104.8,49:106"
        Assert.Equal(RunOnBars("SeldaTia.CPatternFibonacci", Wave(sTurns)), RunOnBars("SeldaTia.CPatternFibonacci", Wave(sTurns), "3", "4", "5", "3", "1", "0.1", "3", "0"))
    End Sub

    ' Waves, a fall to 80 at bar 85, a rise to 110 at bar 115, a flag falling between two parallel
    ' lines to bar 143 and a break up through its upper line
    Friend Const FLAG As String = "0:100,20:92,40:100,60:92,85:80,115:110,119:106,123:109.5,127:105.5,131:109,135:105,139:108.5,143:104.5,150:112,155:113"

    <Fact>
    Public Sub AFlagIsAConsolidationBrokenUpward()
        ' From the lead-in's start to the break: parallel lines (P), on the short-term pivots
        Assert.Equal({"85 2024-04-29 147 2024-07-24 MMPM-C-47 TermShort Long PatternFormed"}, RunOnBars("SeldaTia.CPatternConsolidations", Wave(FLAG)))
        ' Pivot terms 2 and 3 (medium and long) only: none
        Assert.Empty(RunOnBars("SeldaTia.CPatternConsolidations", Wave(FLAG), "6"))
    End Sub

    <Fact>
    Public Sub ASaucerAfterALongTermTopIsBrokenUpward()
        ' A long-term valley at 120 and peak at 140, a fall to 100, then four short-term valleys (97,
        ' 96, 98, 101) with peaks of 101, 100 and 102 between them: the saucer ends on the bar that
        ' confirms the last valley, closing above those peaks
        Assert.Equal({"68 2024-04-04 95 2024-05-13 S-13-9 TermMedium Long PatternFormed"},
                     RunOnBars("SeldaTia.CPatternSaucer", Wave("0:140,20:120,40:140,60:100,64:104,68:97,72:101,76:96,80:100,84:98,88:102,92:101,96:105,104:112")))
    End Sub

    ' FindPatterns from bar nStart to the last bar, as the engine asks for the bars it has not scanned
    Private Shared Function FindFrom(ByVal sClass As String, ByVal asBars As IEnumerable(Of String), ByVal nStart As Integer) As CallaRo.CPatternBase.TypePatternResult()
        StartTests.FindPlugins()
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "P" & Guid.NewGuid().ToString("N") & ".csv")
        IO.File.WriteAllLines(sFile, asBars.Select(Function(s) s & ",1000"))
        Dim oDP As CallaRo.CDP = New Start.CBarFileDPMgr(IO.Path.GetTempPath()).LoadBarFile(sFile)
        IO.File.Delete(sFile)
        Dim oPattern As CallaRo.CPatternBase = CType(Start.modStart.CreateObject("SeldaTia." & sClass), CallaRo.CPatternBase)
        Return oPattern.FindPatterns(oDP, New GartaRa.CIndicatorLib, Nothing, nStart, oDP.NumRec - 1)
    End Function

    <Fact>
    Public Sub AScanFromALaterBarReadsTheAveragesAndTheTrendBeforeIt()
        ' The volume spike at bar 96 against the average volume before it: the climax ending on bar 98
        Dim tClimax As CallaRo.CPatternBase.TypePatternResult = Assert.Single(FindFrom("CPatternVolume",
            AfterTrend(True, 95, 0.3, "100,100.4,99.9,100.3,1500", "100.3,100.7,100.2,100.6,4000", "100.6,100.8,100.5,100.7", "100.7,101,100.6,100.9", "100.9,101,100.7,100.8"), 98))
        Assert.Equal(#5/16/2024#, tClimax.dEndDate.Date)
        ' Bars each gapping up by 0.6 over the high before, a smaller share of the price each time:
        ' no gap is above the average gap before it
        Dim asGaps As IEnumerable(Of String) = Enumerable.Range(0, 110).Select(Function(n) String.Format(CultureInfo.InvariantCulture, "{0},{1:0.0},{2:0.0},{0}", 100 + n, 100.2 + n, 99.8 + n))
        Assert.Empty(FindFrom("CPatternGap", WeekDays(asGaps), 100))
        ' The breakaway gap from its confirmation bar on, read against the rise before it
        Assert.Equal("M-G-B94-9", Assert.Single(FindFrom("CPatternGap", GapBars(True, "102.4,102.9,102.3,102.8"), 96)).sPatternKey)
    End Sub

    <Fact>
    Public Sub ThreeBlackCrowsReadTheLowerShadowsOfTheSecondAndThirdBars()
        ' Crows whose middle bar has a lower shadow of 0.6 (over a third of its body: none), two rising
        ' bars, then crows whose middle bar has an upper shadow of 0.6 and a lower one of 0.05 (crows)
        Assert.Equal({"25 2024-02-05 27 2024-02-07 3S3-101010-222 TermMedium Short PatternFormed"}, RunOnBars("SeldaTia.CPatternCandleTSC",
            AfterTrend(False, 20, 0.5, "101,101.1,99.9,100", "100.5,100.6,98.9,99.5", "100,100.1,98.9,99", "99,100.1,98.9,100", "100,101.1,99.9,101", "101,101.1,99.9,100", "100.5,101.1,99.45,99.5", "100,100.1,98.9,99")))
    End Sub

End Class
