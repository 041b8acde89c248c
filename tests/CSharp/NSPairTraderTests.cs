using System;
using System.IO;
using System.Linq;
using Xunit;
using static StartRun;

namespace CSharpTests
{
    // 027_NSPairTrader: the pair's correlation, chart and price ratio, run from the start on a pair
    // AAA-BBB (its own bars in AAA-BBB.csv, its legs in AAA.csv and BBB.csv beside it), and the
    // Bollinger Bands on Close system
    public class NSPairTraderTests
    {
        // Writes the legs' closes and the pair's (leg 1 less leg 2) in a new folder and runs the
        // class on the pair from the start: the lines it prints
        private static string[] RunOnPair(string sProgID, string sLeg1, float[] afLeg1, string sLeg2, float[] afLeg2, params string[] asParams)
        {
            string sFolder = Path.Combine(Path.GetTempPath(), "P" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(sFolder);
            WriteBars(Path.Combine(sFolder, sLeg1 + ".csv"), Bars(afLeg1));
            WriteBars(Path.Combine(sFolder, sLeg2 + ".csv"), Bars(afLeg2));
            WriteBars(Path.Combine(sFolder, sLeg1 + "-" + sLeg2 + ".csv"), Bars(afLeg1.Select((f, n) => f - afLeg2[n]).ToArray()));
            FindPlugins();
            var oOut = new StringWriter();
            Start.modStart.Run(sProgID, Path.Combine(sFolder, sLeg1 + "-" + sLeg2 + ".csv"), asParams, oOut);
            Directory.Delete(sFolder, true);
            return oOut.ToString().Split(new[] { Environment.NewLine }, StringSplitOptions.RemoveEmptyEntries);
        }

        private static readonly float[] mafAAA = { 4, 8, 6, 10, 12, 8, 16 };

        [Fact]
        public void CorrelationOfTheLegs()
        {
            // Over 3 bars, from bar 3: BBB half of AAA moves with it (1), CCC 20 less AAA against it (-1)
            Assert.Equal(new[] { "PlotFullIndicator 1", "3 2024-01-04 1", "4 2024-01-05 1", "5 2024-01-06 1", "6 2024-01-07 1" },
                RunOnPair("NSPairTrader.CPairCorrelation", "AAA", mafAAA, "BBB", mafAAA.Select(f => f / 2).ToArray(), "3").Take(5));
            Assert.Equal(new[] { "3 2024-01-04 -1", "4 2024-01-05 -1", "5 2024-01-06 -1", "6 2024-01-07 -1" },
                RunOnPair("NSPairTrader.CPairCorrelation", "AAA", mafAAA, "CCC", mafAAA.Select(f => 20 - f).ToArray(), "3").Skip(1).Take(4));
            // A profile that is no pair has no correlation
            Assert.Empty(RunOn("NSPairTrader.CPairCorrelation", mafAAA, "3"));
        }

        [Fact]
        public void PriceRatioOfTheLegs()
        {
            // AAA's close over CCC's (20 less AAA's) at each bar: 4 / 16, 8 / 12 ...
            Assert.Equal(new[] { "PlotFullIndicator 1", "0 2024-01-01 0.25", "1 2024-01-02 0.6666667", "2 2024-01-03 0.4285714", "3 2024-01-04 1",
                                 "4 2024-01-05 1.5", "5 2024-01-06 0.6666667", "6 2024-01-07 4" },
                RunOnPair("NSPairTrader.CPairTraderRatio", "AAA", mafAAA, "CCC", mafAAA.Select(f => 20 - f).ToArray()).Take(8));
        }

        [Fact]
        public void PairsChartDrawsBothLegsOnOneScale()
        {
            // 40 bars: AAA and BBB (a quarter of AAA) scaled by their price ratio (4) onto AAA's
            // scale, each labelled with its symbol at the lowest value (10)
            float[] afAAA = Enumerable.Range(0, 40).Select(n => 10f + n % 7).ToArray();
            string[] asOut = RunOnPair("NSPairTrader.CPairTrader", "AAA", afAAA, "BBB", afAAA.Select(f => f / 4).ToArray());
            string[] asLine = afAAA.Select((f, n) => string.Format("{0} {1:yyyy-MM-dd} {2}", n, new DateTime(2024, 1, 1).AddDays(n), f)).ToArray();
            Assert.Equal(new[] { "PlotFullIndicator 1" }.Concat(asLine).Concat(new[] { "PlotFullIndicator 2" }).Concat(asLine), asOut.Take(82));
            Assert.Equal("1 PlotFullText -AAA at 10", asOut[83]);
            Assert.Matches("^[0-9]+ PlotFullText -BBB at 10$", asOut[84]);
        }

        [Fact]
        public void BollingerBandsOnCloseCrossings()
        {
            // Bands of 3 bars, 1 deviation wide (on flat closes both at the close): the close drops
            // under the upper band from on it (bar 5: Short), rises over the lower band from under
            // it (bar 6: Long), drops back under the upper one after 11 (bar 9); each signal is
            // added for the price chart and the system's zone
            Assert.Equal(new[] { "5 2024-01-06 Short", "5 2024-01-06 Short", "6 2024-01-07 Long", "6 2024-01-07 Long", "9 2024-01-10 Short", "9 2024-01-10 Short" },
                RunOn("NSPairTrader.CSystemBOLOnClose", new float[] { 10, 10, 10, 10, 10, 9, 10, 10, 11, 10 }, "3", "1"));
        }
    }
}
