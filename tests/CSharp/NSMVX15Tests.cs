using System;
using System.Collections.Generic;
using System.Linq;
using Xunit;
using static StartRun;

namespace CSharpTests
{
    // 019_NSMVX15: the MVX-15 line (+1 where the close is above its 5-bar average without jumping
    // by Sensitivity percent, else -1) and the system on the 6-bar RSI.
    public class NSMVX15Tests
    {
        [Fact]
        public void IndicatorIsPlusOneAboveTheAverageWithoutAJump()
        {
            // Bar 4: 10 is not above its average 10; bar 5: 11 above 10.33, a rise of 10%; bar 6:
            // 15 above 11.9 but a rise of 36% (over 20%); bar 7: 9 below the average
            string[] asLines = RunOn("NSMVX15.CMVX15Indicator", new float[] { 10, 10, 10, 10, 10, 11, 15, 9 });
            Assert.Equal(new[] { "4 2024-01-05 -1", "5 2024-01-06 1", "6 2024-01-07 -1", "7 2024-01-08 -1" }, asLines.Skip(5).Take(4));
        }

        [Fact]
        public void SystemSignalsWhereTheRSIIsBeyondItsThresholds()
        {
            // RSI over 6 bars: 100 on bar 6 (over 80: Short), 45, 27.5, then 23.7 on bar 9 (under
            // 25: Long), 29.5
            Assert.Equal(new[] { "6 2024-01-07 Short", "9 2024-01-10 Long" },
                RunOn("NSMVX15.CMVX15System", new float[] { 10, 11, 12, 13, 14, 15, 16, 10, 4, 2, 3 }, "25", "80"));
        }
    }
}
