using System;
using System.Linq;
using Xunit;
using static StartRun;

namespace CSharpTests
{
    // 008_NSSnapAnalyzer: trend intensity (30/15), tradability (range over volatility less gaps)
    // and snap potential (negated 5-bar CCI), each rounded to whole numbers.
    public class NSSnapAnalyzerTests
    {
        // The value drawn for bar n
        static string ValueAt(string[] asLines, int nBar) => asLines.First(s => s.StartsWith(nBar + " ")).Split(' ')[2];

        [Fact]
        public void StrengthIsTheShareOfDeviationsAboveTheAverage()
        {
            // 45 rising bars: each close 14.5 over its 30-bar average; bar 45 drops to 101, 28 under
            // it: 100 * 203 / 231 = 88, then 77; nothing before bar 45
            float[] afClose = Enumerable.Range(0, 45).Select(n => 100f + n).Concat(new float[] { 101, 101 }).ToArray();
            string[] asLines = RunOn("NSSnapAnalyzer.CStrength", afClose);
            Assert.Equal(new[] { "0", "88", "77" }, new[] { 44, 45, 46 }.Select(n => ValueAt(asLines, n)));
            // Too few bars for 30 + 15: nothing drawn
            Assert.Empty(RunOn("NSSnapAnalyzer.CStrength", afClose.Take(40).ToArray()));
        }

        [Fact]
        public void TradabilityIsRangeOverVolatilityLessGaps()
        {
            // Closes between 100 and 118 by steps of 1: 120-bar range 20 over an average bar range
            // of 2 is 10, and 10 * (10 - 0 gaps - 5) = 50 from bar 119; a step of 2 down on bar 101
            // opens under the last low: one gap, 40
            Func<bool, float[]> Triangle = bGap =>
            {
                var af = new float[122];
                float fX = 100, fStep = 1;
                for (int n = 0; n < af.Length; n++)
                {
                    af[n] = fX;
                    if (fX >= 118) fStep = -1;
                    if (fX <= 100) fStep = 1;
                    fX += fStep * (bGap && n == 100 ? 2 : 1);
                }
                return af;
            };
            Assert.Equal("50", ValueAt(RunOn("NSSnapAnalyzer.CSATradability", Triangle(false)), 119));
            Assert.Equal("40", ValueAt(RunOn("NSSnapAnalyzer.CSATradability", Triangle(true)), 119));
            Assert.Equal("0", ValueAt(RunOn("NSSnapAnalyzer.CSATradability", Triangle(true)), 118));
        }

        [Fact]
        public void SnapPotentialIsTheNegatedCCI()
        {
            // A steady rise: CCI(5) = 2 / (0.015 * 1.2) = 111.1, / 1.5 = 74 and negated, from bar 5
            string[] asLines = RunOn("NSSnapAnalyzer.CSnapPotential", Enumerable.Range(0, 8).Select(n => 100f + n).ToArray());
            Assert.Equal(new[] { "0", "-74", "-74" }, new[] { 4, 5, 7 }.Select(n => ValueAt(asLines, n)));
        }
    }
}
