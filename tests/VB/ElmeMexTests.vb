Imports System.IO
Imports Xunit

' 002_ElmeMex: VWAP by week (boundary 2) with standard-deviation bands, the previous week's levels
' as pivots, the five band systems and the two band stops, run from the start on weekday bars
' (Monday 1 Jan 2024 on; High = Close + 1, Low = Close - 1, so the typical price is the close).
Public Class ElmeMexTests

    ' Week 1 (bars 0-4) has no earlier boundary, so its VWAP is 0; weeks 2 to 4 follow
    Private Shared ReadOnly mafWeeks() As Single = {100, 100, 100, 100, 100, 100, 102, 104, 106, 108, 104, 100, 96, 100, 104, 110, 114, 110, 104, 98}

    Private Shared Function RunOn(ByVal sClass As String, ByVal afClose() As Single, ByVal afVolume() As Single, ByVal ParamArray asParams() As String) As String()
        Dim sFile As String = Path.Combine(Path.GetTempPath(), "V" & Guid.NewGuid().ToString("N") & ".csv")
        Dim oLines As New List(Of String)
        For n As Integer = 0 To afClose.Length - 1
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{1},{4}", #1/1/2024#.AddDays((n \ 5) * 7 + n Mod 5), afClose(n), afClose(n) + 1, afClose(n) - 1, If(afVolume Is Nothing, 1000, afVolume(n))))
        Next
        File.WriteAllLines(sFile, oLines)
        Return StartTests.RunFile(sClass, sFile, asParams)
    End Function

    <Fact>
    Public Sub WeeklyVWAPAndItsBands()
        ' VWAP: the volume-weighted typical price since the week's Monday (bar 6: (100 + 3 * 102) / 4)
        Dim asVWAP() As String = RunOn("ElmeMex.CVWAPIndicator", mafWeeks, {1000, 1000, 1000, 1000, 1000, 1000, 3000, 1000, 1000, 1000, 1000, 1000, 1000, 1000, 1000, 1000, 1000, 1000, 1000, 1000}, "2", "1")
        Assert.Contains("5 2024-01-08 100", asVWAP)
        Assert.Contains("6 2024-01-09 101.5", asVWAP)
        Assert.Contains("10 2024-01-15 104", asVWAP)
        ' Bands (method 3: deviation of the last 5 closes 100 100 100 100 102 is 0.8): VWAP 101 -/+ 0.8
        Dim asBands() As String = RunOn("ElmeMex.CVWAPBandsIndicator", mafWeeks, Nothing, "2", "1", "3", "5", "1", "1")
        Assert.Equal({"6 2024-01-09 101", "6 2024-01-09 100.2", "6 2024-01-09 101.8"}, asBands.Where(Function(s) s.StartsWith("6 ")).ToArray())
        ' Periods of 0 give no VWAP
        Assert.Empty(RunOn("ElmeMex.CVWAPIndicator", mafWeeks, Nothing, "2", "0"))
    End Sub

    <Fact>
    Public Sub PivotsAreThePreviousWeeksLastLevels()
        ' Week 3 draws week 2's closing VWAP 104 and its -1/+1 bands; week 4 those of week 3
        Dim asLines() As String = RunOn("ElmeMex.CVWAPPivotsIndicator", mafWeeks, Nothing, "2", "1", "3", "5", "1", "4", "10")
        Assert.Contains("10 PlotPriceLine 10=104 to 15=104", asLines)
        Assert.Contains("10 PlotPriceLine 10=101.1716 to 15=101.1716", asLines)
        Assert.Contains("15 PlotPriceLine 15=100.8 to 19=100.8", asLines)
    End Sub

    <Fact>
    Public Sub MaxReversalCrossesTheThirdBands()
        ' Deviation factor 0.3: long where the close rises through VWAP - 3 sd (bar 15: 104 -> 110
        ' over 105.74), short where it falls through VWAP + 3 sd (bar 10: 108 -> 104 under 105.84)
        Assert.Equal({"6 2024-01-09 Long", "10 2024-01-15 Short", "13 2024-01-18 Long", "15 2024-01-22 Long"},
                     RunOn("ElmeMex.CSystemVWAPMaxReversal", mafWeeks, Nothing, "2", "1", "3", "5", "0.3", "1"))
    End Sub

    <Fact>
    Public Sub ReversalTradesThroughTheChosenBand()
        ' Band 1: the low goes under VWAP - 1 sd and the close ends above it (bar 11: 99 < 99.35 < 100)
        Assert.Equal({"11 2024-01-16 Long", "12 2024-01-17 Long"}, RunOn("ElmeMex.CSystemVWAPReversal", mafWeeks, Nothing, "2", "1", "3", "1", "5", "1", "1"))
        ' Band 2: the high goes over VWAP + 2 sd and the close ends below it (bar 6: 103 > 102.6 > 102)
        Assert.Equal({"6 2024-01-09 Short"}, RunOn("ElmeMex.CSystemVWAPReversal", mafWeeks, Nothing, "2", "1", "3", "2", "5", "1", "1"))
        ' A band outside 1 to 3 gives nothing
        Assert.Empty(RunOn("ElmeMex.CSystemVWAPReversal", mafWeeks, Nothing, "2", "1", "3", "0", "5", "1", "1"))
    End Sub

    <Fact>
    Public Sub PullBackWithTheShortWeightedPriceBeyondTheSecondBand()
        ' 2-bar weighted price under VWAP - 2 sd and a bar through VWAP - 1 sd: long (bar 15); the
        ' mirror at the upper bands gives the short (bar 10)
        Assert.Equal({"10 2024-01-15 Short", "13 2024-01-18 Long", "15 2024-01-22 Long"},
                     RunOn("ElmeMex.CSystemVWAPPullBack", mafWeeks, Nothing, "2", "1", "3", "5", "2", "0.2", "1"))
    End Sub

    <Fact>
    Public Sub BounceOffAFlatVWAP()
        ' Volume only on Mondays, so the VWAP stays at 100: price up to 106 (anchor), back to 100.5
        ' (ARM at 100 + 0.5 ATR), then a close of 103 over the trigger 100 + 0.5 ATR
        Dim afClose() As Single = {100, 100, 100, 100, 100, 100, 106, 104, 100.5, 103, 100, 100, 100, 100, 100}
        Dim afVolume() As Single = {1000, 1000, 1000, 1000, 1000, 1000, 0, 0, 0, 0, 1000, 1000, 1000, 1000, 1000}
        Assert.Equal({"9 2024-01-12 Long"}, RunOn("ElmeMex.CSystemVWAPBounce", afClose, afVolume, "2", "1", "0", "3", "5", "1", "10", "0.5", "1", "0.5", "5", "14", "1", "1"))
    End Sub

    <Fact>
    Public Sub PivotsBounceOffLastWeeksVWAP()
        ' Week 3's pivot is 100: from 107 down to a low of 99.5, then a close of 103 over the trigger
        Dim afClose() As Single = {100, 100, 100, 100, 100, 100, 100, 100, 100, 100, 106, 104, 100.5, 103, 106, 100, 100, 100, 95, 93.5}
        Assert.Equal({"13 2024-01-18 Long"}, RunOn("ElmeMex.CSystemVWAPPivotsBounce", afClose, Nothing, "2", "1", "0", "3", "5", "1", "10", "0.5", "1", "0.5", "5", "14", "1", "1"))
        ' The mirror: from 93 up to a high of 100.5, then a close of 97 under the trigger: short
        Assert.Equal({"13 2024-01-18 Short"}, RunOn("ElmeMex.CSystemVWAPPivotsBounce", afClose.Select(Function(f) 200 - f).ToArray(), Nothing, "2", "1", "0", "3", "5", "1", "10", "0.5", "1", "0.5", "5", "14", "1", "1"))
    End Sub

    <Fact>
    Public Sub FixedLossBeyondTheNextBand()
        ' Entry bar 17 (low 109) enters on the VWAP: the stop is the -1 band 106.37 less one ATR,
        ' held until the low of bar 19 (97) goes through it
        Assert.Equal({"17 2024-01-24 102.44", "18 2024-01-25 102.44", "19 2024-01-26 102.44 exit"},
                     RunOn("ElmeMex.CVWAPFixedLossStop", mafWeeks, Nothing, "2", "1", "3", "5", "1", "14", "1", "entry=17"))
        ' An entry on the first bar has no ATR before it, so no stop
        Assert.Equal("0 2024-01-01 0", RunOn("ElmeMex.CVWAPFixedLossStop", mafWeeks, Nothing, "2", "1", "3", "5", "1", "14", "1")(0))
    End Sub

    <Fact>
    Public Sub ProfitTargetFollowsTheBand()
        ' Long from bar 11: the +1 band less half an ATR each bar, reached by the high of bar 14 (105)
        Assert.Equal({"11 2024-01-16 103.34", "12 2024-01-17 102.89", "13 2024-01-18 102.58", "14 2024-01-19 102.22 exit"},
                     RunOn("ElmeMex.CVWAPProfitStop", mafWeeks, Nothing, "2", "1", "3", "1", "5", "1", "0.5", "14", "entry=11"))
    End Sub

End Class
