Imports System.IO
Imports Xunit

' 077_NS12Days: the smoothed relative momentum against SPY, the basing breakout, the volatility
' breakout and the Keltner re-entry, run from the start (daily bars from 2024-01-01)
Public Class NS12DaysTests

    ' Flat bars at 20 (High 21, Low 19), as Open,High,Low,Close
    Private Shared Function Flat(ByVal nBars As Integer) As IEnumerable(Of String)
        Return Enumerable.Repeat("20,21,19,20", nBars)
    End Function

    <Fact>
    Public Sub RelativeMomentumAgainstSPYSmoothed()
        ' Over 2 bars: the close against SPY's (SPY.csv beside the bar file): bar 3 100 * (80 / 64 -
        ' 64 / 64) = 25, bar 4 100 * (96 / 64 - 72 / 64) = 37.5; smoothed over 3 bars (half the new
        ' value, half the old): 12.5, 25
        Dim sFolder As String = Path.Combine(Path.GetTempPath(), "R" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sFolder)
        StartTests.WriteBars(Path.Combine(sFolder, "SPY.csv"), {64, 64, 64, 64, 72})
        Assert.Equal({"PlotFullIndicator 1", "0 2024-01-01 -3.402823E+38", "1 2024-01-02 -3.402823E+38", "2 2024-01-03 0", "3 2024-01-04 12.5", "4 2024-01-05 25"},
                     StartTests.RunIn(sFolder, "NS12Days.CIndSRelMom", {64, 64, 64, 80, 96}, "2", "3").Take(6))
        Directory.Delete(sFolder, True)
    End Sub

    <Fact>
    Public Sub BasingBreakoutAfterARunBelowTheDepth()
        ' LookBack 4, Divisor 2, no smoothing: the close against the middle of the 4-bar range;
        ' bars 5 to 7 close at 14 under the middle 17 (-17.6 %), bar 8 at 22 over 18 (+22.2 %): it
        ' turns positive after a run that reached under -10 (Depth), but not under -20
        Dim asBars As IEnumerable(Of String) = Daily(Flat(5).Concat({"14,15,13,14", "14,15,13,14", "14,15,13,14", "22,23,21,22"}).ToArray())
        Assert.Equal({"8 2024-01-09 Long"}, RunOnBars("NS12Days.CSystemBBreakoutSys", asBars, "4", "2", "1", "10"))
        Assert.Empty(RunOnBars("NS12Days.CSystemBBreakoutSys", asBars, "4", "2", "1", "20"))
        ' A run whose deepest bar is its first (bar 5 at -17.6 %, bars 6 and 7 at -2.9 %): Long too
        Assert.Equal({"8 2024-01-09 Long"}, RunOnBars("NS12Days.CSystemBBreakoutSys", Daily(Flat(5).Concat({"14,15,13,14", "16.5,17,16,16.5", "16.5,17,16,16.5", "22,23,21,22"}).ToArray()), "4", "2", "1", "10"))
    End Sub

    <Fact>
    Public Sub VolatilityBreakoutBeyondTheTrigger()
        ' Wilder's volatility over 2 bars and the median price (open and close) over 2: bar 5 closes
        ' at 24, on the band 21 + 3, 0.2 * 3 / 3 = 0.2 over the Trigger 0.1; bar 7 at 20, 0.2 * (20 -
        ' 23) / 3.25 = -0.18 under -0.1; bar 6 (0.08) inside; with a Trigger of 0.5 nothing
        Dim asBars As IEnumerable(Of String) = Daily(Flat(5).Concat({"20,24,20,24", "24,25,23,24", "24,24,20,20"}).ToArray())
        Assert.Equal({"5 2024-01-06 Long", "7 2024-01-08 Short"}, RunOnBars("NS12Days.CSystemBreakoutSys", asBars, "2", "2", "0.1"))
        Assert.Empty(RunOnBars("NS12Days.CSystemBreakoutSys", asBars, "2", "2", "0.5"))
    End Sub

    <Fact>
    Public Sub KeltnerReEntryAfterADipUnderTheBand()
        ' Channel: 3-bar average close and true range, width 1 (20 - 2 = 18 on the flat bars); bar
        ' 6 dips to 17, under the band of bar 5, two bars before bar 7; bar 7 rises (close over open)
        ' with its low 18 back over its band (19.17 - 2.5): long. The down bar 6's high stays under
        ' the upper band but the 3-bar high (21) never passed 22: no short
        Assert.Equal({"7 2024-01-08 Long"}, RunOnBars("NS12Days.CSystemKeltner", Daily(Flat(6).Concat({"20,20.5,17,18", "18,20,18,19.5"}).ToArray()), "3", "3", "1"))
    End Sub

End Class
