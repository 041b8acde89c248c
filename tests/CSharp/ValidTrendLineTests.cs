using System;
using System.Linq;
using Xunit;
using static StartRun;

namespace CSharpTests
{
    // 003_ValidTrendLine: the VTL-B system fits a trend line over the highs of a fall (or the lows of
    // a rise) and signals long on a close above a falling line, short on a close below a rising one.
    public class ValidTrendLineTests
    {
        // A slow rise to bar 32, a fall of 2 a bar (the first step 2.8) to bar 40, then 104, 106, 108
        static readonly float[] mafFall = { 100, 100.5f, 101, 101.5f, 102, 102.5f, 103, 103.5f, 104, 104.5f, 105, 105.5f, 106, 106.5f, 107, 107.5f,
            108, 108.5f, 109, 109.5f, 110, 110.5f, 111, 111.5f, 112, 112.5f, 113, 113.5f, 114, 114.5f, 115, 115.5f, 116,
            114, 111.2f, 109.2f, 107.2f, 105.2f, 103.2f, 101.2f, 99.2f, 104, 106, 108 };

        [Fact]
        public void BreakOfAFallingLineIsLong()
        {
            // Bar 41 closes at 104 over bar 40's high 100.2
            Assert.Equal(new[] { "41 2024-02-11 Long" }, RunOn("ValidTrendLine.CSystemVTLB", mafFall));
            // A break move of 5% asks for 4.96 over the high; 3.8 is not enough
            Assert.Empty(RunOn("ValidTrendLine.CSystemVTLB", mafFall, "5", "0", "5", "0.95", "0"));
        }
    }
}
