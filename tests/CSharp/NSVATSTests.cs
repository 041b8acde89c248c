using System;
using System.Collections.Generic;
using System.Linq;
using Xunit;
using static StartRun;

// 051_NSVATS: the True Strength Index and the three VATS systems, run through the start on closes
// that the tests make (Open = Close, High = Close + 1, Low = Close - 1).
public class NSVATSTests
{
    // Up by 1 to 14, down to 9, up to 13
    private static readonly float[] mafTurns = { 10, 11, 12, 13, 14, 13, 12, 11, 10, 9, 10, 11, 12, 13 };

    [Fact]
    public void TrueStrengthIndexIsTheDoublySmoothedMomentumOverItsSize()
    {
        // Periods 2 and 2: 100 while the closes rise, from bar 2 (the first value of the second
        // average); 0 before it; then 100 * EMA(EMA(momentum)) / EMA(EMA(|momentum|)), e.g.
        // -49.03 on bar 6 (k = 2/3, seeded with the first value)
        string[] asLines = RunOn("NSVATS.CIndicatorTSI", mafTurns, "2", "2");
        Assert.Equal(new[] { "PlotFullIndicator 1", "0 2024-01-01 0", "1 2024-01-02 0", "2 2024-01-03 100", "3 2024-01-04 100",
            "4 2024-01-05 100", "5 2024-01-06 9.749304", "6 2024-01-07 -49.03404" }, asLines.Take(8));
        Assert.Equal("13 2024-01-14 91.01759", asLines[14]);
    }

    [Fact]
    public void PullbackSystemBuysTheDropThroughTheLongLevel()
    {
        // TSI 0 -> 100 rises through 35 (bar 2), 9.7 -> -49.0 drops through -40 (bar 6), -9.8 -> 48.7 rises through 35 (bar 11)
        Assert.Equal(new[] { "2 2024-01-03 Short", "6 2024-01-07 Long", "11 2024-01-12 Short" },
            RunOn("NSVATS.CSystemTSIP", mafTurns, "2", "2", "-40", "35"));
    }

    [Fact]
    public void CrossoverSystemBuysTheRiseThroughTheLongLevel()
    {
        // TSI 100 -> 9.7 falls through 50 (bar 5), -96.5 -> -9.8 rises through -50 (bar 10)
        Assert.Equal(new[] { "5 2024-01-06 Short", "10 2024-01-11 Long" },
            RunOn("NSVATS.CSystemTSIXOver", mafTurns, "2", "2", "-50", "50"));
    }

    [Fact]
    public void NewHighSystemBuysANewHighWhileTheRSIIsLow()
    {
        // Periods 2 and 4, levels 60 and 85. Down by 1 to 4, a jump to 9 on bar 7, then up by 1:
        // on bar 7 the 2-bar high 10 tops the 4-bar high of bar 5 (9) with RSI(5) 55.6; on bar 14
        // RSI(5) reaches 85.6
        float[] afCloses = { 10, 9, 8, 7, 6, 5, 4, 9, 10, 11, 12, 13, 14, 15, 16 };
        Assert.Equal(new[] { "7 2024-01-08 Long", "14 2024-01-15 Short" }, RunOn("NSVATS.CSystemVATS", afCloses, "2", "4", "60", "85"));
    }
}
