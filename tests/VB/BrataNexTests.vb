Imports System.Globalization
Imports Xunit

' 050_BrataNex: the trendline and support/resistance patterns (compiled into 090's SeldaTia.dll,
' where the pattern engine loads them) and the RT Stocks systems, each from the start on bars made
' to hold its pattern (SeldaTiaTests' bars). A pattern prints as: start bar and date, end bar and
' date, code-slope-time, term, direction, type; a signal as: bar, date, signal.
Public Class BrataNexTests

    ' Lows rising along a line through 105, 110, 115, 120 and 125 at bars 20 to 100, then a fall
    ' from 129 at bar 105 that first closes under the line at bar 107
    Private Const TRENDLINE As String = "0:100,10:108,20:105,30:113,40:110,50:118,60:115,70:123,80:120,90:128,100:125,105:129,115:112,125:110"

    <Fact>
    Public Sub ARisingTrendlineClosedUnderIsAShortBreak()
        ' Find Reversals 0 (stop at the break): the line from the first pivot (bar 21), and from the
        ' second, breaks at 107, each with its expired copy the bar before
        Assert.Equal({"21 2024-01-30 101 2024-05-21 EXP-P8-5+ TermShort None PatternExpired",
                      "21 2024-01-30 106 2024-05-28 EXP-P8-5+ TermShort None PatternExpired",
                      "21 2024-01-30 107 2024-05-29 TLB-P8-5+ TermShort Short PatternFormed",
                      "21 2024-01-30 108 2024-05-30 TLB-P8-5+ TermShort Short PatternFormed",
                      "41 2024-02-27 107 2024-05-29 EXP-P8-5+ TermShort None PatternExpired",
                      "41 2024-02-27 108 2024-05-30 TLB-P8-5+ TermShort Short PatternFormed"},
                     RunOnBars("SeldaTia.CPatternTrendlines", SeldaTiaTests.Wave(TRENDLINE), "7", "0"))
    End Sub

    <Fact>
    Public Sub ByDefaultATrendlineKeepsItsReversalsAndNotItsBreak()
        ' Find Reversals 2 (stop at a bounce): the turns up off the line are long reversals
        Dim asFound() As String = RunOnBars("SeldaTia.CPatternTrendlines", SeldaTiaTests.Wave(TRENDLINE))
        Assert.Contains("21 2024-01-30 82 2024-04-24 TLR-P8-4 TermShort Long PatternFormed", asFound)
        Assert.DoesNotContain(asFound, Function(s) s.Contains("TLB"))
    End Sub

    ' Support at 100: touched at bars 10, 30 and 50 and turned up from, then closed through at 65
    Private Const SUPPORT As String = "0:110,10:100,20:108,30:100,40:107,50:100,60:106,70:92,80:95"
    Private Const SUPPORT_BREAK As String = "10 2024-01-15 65 2024-04-01 SB-6-2 TermMedium Short PatternFormed"

    <Fact>
    Public Sub SupportIsTurnedFromThenBroken()
        Assert.Equal({"10 2024-01-15 32 2024-02-14 SR-2-1 TermMedium Long PatternFormed", "10 2024-01-15 52 2024-03-13 SR-4-2 TermMedium Long PatternFormed", SUPPORT_BREAK},
                     RunOnBars("SeldaTia.CPatternSupportResistance", SeldaTiaTests.Wave(SUPPORT)))
        ' Find Reversals 0 stops at the break: breaks only
        Assert.Equal({SUPPORT_BREAK}, RunOnBars("SeldaTia.CPatternSupportResistance", SeldaTiaTests.Wave(SUPPORT), "7", "0"))
    End Sub

    ' Six swings of six bars two wide between 100 and 104 (support at 100, or resistance at 104),
    ' then two bars closing through the level from bar 36
    Private Shared Function RangeThenBreak(ByVal bUp As Boolean) As IEnumerable(Of String)
        Dim afSwing() As Double = If(bUp, {103, 102.3, 101.6, 101, 101.7, 102.4}, {101, 101.7, 102.4, 103, 102.3, 101.6})
        Dim colBars As New List(Of String)
        Dim fOpen As Double = afSwing(5)
        For n As Integer = 0 To 35
            colBars.Add(String.Format(CultureInfo.InvariantCulture, "{0},{1},{2},{3}", fOpen, afSwing(n Mod 6) + 1, afSwing(n Mod 6) - 1, afSwing(n Mod 6)))
            fOpen = afSwing(n Mod 6)
        Next
        colBars.AddRange(If(bUp, {"102.4,105.7,102.3,105.5", "105.5,106.8,105.2,106.5"}, {"101.6,101.7,98.3,98.5", "98.5,98.8,97.2,97.5"}))
        Return SeldaTiaTests.WeekDays(colBars)
    End Function

    <Theory>
    <InlineData(False, "36 2024-02-20 Short")>
    <InlineData(True, "36 2024-02-20 Long")>
    Public Sub RTBreakawayTradesTheBreakOfATightRange(ByVal bUp As Boolean, ByVal sSignal As String)
        ' The 12-bar range is twice the average bar: under Range Size 2.5
        Assert.Equal({sSignal}, RunOnBars("BrataNex.CSystemRTBreakaway", RangeThenBreak(bUp)))
        ' Range Size 1.5: the range is too wide for a breakaway
        Assert.Empty(RunOnBars("BrataNex.CSystemRTBreakaway", RangeThenBreak(bUp), "1.5"))
    End Sub

    ' Six bars up and down by 1 about 100, a fall of 0.75 a bar to 92 at bar 30, then a rise
    Private Const SNAPBACK As String = "0:100,6:101,12:100,18:101,30:92,36:95"

    <Fact>
    Public Sub RTSnapbackTakesTheRSICrossingAfterAWideRun()
        ' RSI(9) gives a short at 19, in the narrow range, and a long at 34, after the fall: the
        ' 12 bars to 33 span 7.8 average bars, over Range Size 6
        Assert.Equal({"34 2024-02-16 Long"}, RunOnBars("BrataNex.CSystemRTSnapback", SeldaTiaTests.Wave(SNAPBACK)))
        Assert.Empty(RunOnBars("BrataNex.CSystemRTSnapback", SeldaTiaTests.Wave(SNAPBACK), "8"))
    End Sub

    <Fact>
    Public Sub RTSnapbackTakesNoSignalWithinTwelveBarsOfAGap()
        ' The same bars from bar 25 on 3 lower: bar 25 opens 3 (over twice the ATR) under the close
        ' before it, and the long at 34 goes
        Dim asBars() As String = SeldaTiaTests.Wave(SNAPBACK).Select(Function(s, n) If(n < 25, s, String.Join(",", s.Split(","c).Select(Function(x, i) If(i = 0, x, (Double.Parse(x, CultureInfo.InvariantCulture) - 3).ToString(CultureInfo.InvariantCulture)))))).ToArray()
        Assert.Empty(RunOnBars("BrataNex.CSystemRTSnapback", asBars))
    End Sub

End Class
