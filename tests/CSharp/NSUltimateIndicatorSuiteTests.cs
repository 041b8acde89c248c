using System;
using System.IO;
using System.Linq;
using Xunit;

namespace CSharpTests
{
    // 007_NSUltimateIndicatorSuite: double stochastic, Hull moving average, Mansfield relative
    // strength against an index, and the double-stochastic crossover system.
    public class NSUltimateIndicatorSuiteTests
    {
        // Daily bars from 1 Jan 2024 (High = Close + 1, Low = Close - 1) in a folder of their own,
        // with the index $SPX beside them when given, run from the start
        static string[] RunOn(string sProgID, float[] afClose, float[] afIndex, params string[] asParams)
        {
            string sDir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "T" + Guid.NewGuid().ToString("N"))).FullName;
            if (afIndex != null) StartRun.WriteBars(Path.Combine(sDir, "$SPX.csv"), StartRun.Bars(afIndex));
            return StartRun.RunIn(sDir, sProgID, afClose, asParams);
        }

        static float[] Rising(int nBars) => Enumerable.Range(0, nBars).Select(n => 100f + n).ToArray();

        [Fact]
        public void DoubleStochastic()
        {
            // Range 5, EMA 3 on a steady rise: both stochastics are 100 from bar 4, so the
            // EMA (weight 1/2, from 0) gives 50, 75, 87.5 ...
            string[] asLines = RunOn("NSUltimateIndicatorSuite.CIndicatorDoubleStochastic", Rising(12), null, "5", "3");
            Assert.Equal(new[] { "3 2024-01-04 0", "4 2024-01-05 50", "5 2024-01-06 75", "6 2024-01-07 87.5" }, asLines.Skip(4).Take(4));
            // Range 2, EMA 2 (weight 2/3): %K 0, 0, 100, 100, 0, its EMA 0, 0, 66.7, 88.9, 29.6 from
            // bar 1; the second %K over that EMA from bar 2 (its first full window): 100, 100, 0,
            // bar 1 keeping the first 0; their EMA is the same line
            Assert.Equal(new[] { "1 2024-01-02 0", "2 2024-01-03 66.66666", "3 2024-01-04 88.88889", "4 2024-01-05 29.62963" },
                RunOn("NSUltimateIndicatorSuite.CIndicatorDoubleStochastic", new float[] { 12, 10, 11, 13, 12 }, null, "2", "2").Skip(2).Take(4));
        }

        [Fact]
        public void HullAverageHasNoLagOnAStraightLine()
        {
            // 2 * WMA(2) - WMA(4), then WMA(2): on a straight line, the close itself, from bar 2 * 4
            Assert.Equal(new[] { "PlotPriceIndicator 1", "8 2024-01-09 108", "9 2024-01-10 109", "10 2024-01-11 110", "11 2024-01-12 111" },
                RunOn("NSUltimateIndicatorSuite.CIndicatorHullMA", Rising(12), null, "4"));
        }

        [Fact]
        public void MansfieldRelativeStrength()
        {
            // Stock / index x 100 is 200, then 220: 220 over its 3-bar average 206.67 is 6.45% up
            float[] afIndex = { 100, 100, 100, 100, 100, 100 };
            Assert.Equal(new[] { "2 2024-01-03 0", "3 2024-01-04 0", "4 2024-01-05 6.451607", "5 2024-01-06 3.125" },
                RunOn("NSUltimateIndicatorSuite.CIndicatorMansfieldRelPerf", new float[] { 200, 200, 200, 200, 220, 220 }, afIndex, "3").Skip(1).Take(4));
        }

        [Fact]
        public void CrossoverSystem()
        {
            // Double stochastic (5, 3): up through 20 on bar 4 (0 -> 50), down through 80 on bar 10
            // (98.4 -> 64.7) after the turn, up through 20 again on bar 18 (0.5 -> 50.3)
            float[] afClose = { 100, 102, 104, 106, 108, 110, 112, 114, 116, 118, 117, 115, 112, 108, 104, 100, 98, 97, 98, 100, 103, 107, 111, 115 };
            Assert.Equal(new[] { "4 2024-01-05 Long", "10 2024-01-11 Short", "18 2024-01-19 Long" },
                RunOn("NSUltimateIndicatorSuite.CSystemDSTOC", afClose, null));
        }
    }
}
