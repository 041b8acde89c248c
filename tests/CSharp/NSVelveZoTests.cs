using System;
using System.Linq;
using Xunit;

// 066_NSVelveZo: the MFLO money-flow indicator and the HIRLO ("Top Gun Higher Low") system.
public class NSVelveZoTests
{
    [Fact]
    public void MoneyFlowIsTheAverageCloseTimesTheAverageVolume()
    {
        // Periods 3, volume 1000: the 3-bar EMA of the close (from the first close, k = 1/2: 10,
        // 10.5, 11.25, 12.125) times 1000, unset before the averages' first values
        Assert.Equal(new[] { "PlotFullIndicator 1", "0 2024-01-01 -3.402823E+38", "1 2024-01-02 -3.402823E+38", "2 2024-01-03 11250", "3 2024-01-04 12125" },
            StartRun.Run("NSVelveZo.CMFLO", StartRun.Bars(new float[] { 10, 11, 12, 13 }), "3").Take(5));
    }

    [Fact]
    public void HigherLowSystemTakesTheReversalBarsOfARisingOrFallingSwing()
    {
        // Up and down bars in turn (an up bar closes 1 over its open, a down bar 1 under): rising
        // to bar 9, then falling. Periods 4, from bar 5. An up bar after a down bar whose close tops
        // the last such close in the window: Long; a down bar after an up bar under the last: Short
        var afBars = new float[20, 4];
        for (int n = 0; n < 20; n++)
        {
            bool bUp = n < 10 ? n % 2 == 0 : n % 2 == 1;
            float fClose = n < 10 ? (bUp ? 100 + n : 98.5f + n) : (bUp ? 119.5f - n : 118 - n);
            float fOpen = bUp ? fClose - 1 : fClose + 1;
            afBars[n, 0] = fOpen; afBars[n, 1] = Math.Max(fOpen, fClose) + 0.5f; afBars[n, 2] = Math.Min(fOpen, fClose) - 0.5f; afBars[n, 3] = fClose;
        }
        // Up bars close 102, 104, ... 108, then 108.5 (bar 11) over 108; down bars 107.5 (bar 9), 106
        // (bar 12), 104, 102, 100
        Assert.Equal(new[] { "6 2024-01-07 Long", "8 2024-01-09 Long", "11 2024-01-12 Long", "12 2024-01-13 Short", "14 2024-01-15 Short",
            "16 2024-01-17 Short", "18 2024-01-19 Short" }, StartRun.Run("NSVelveZo.CSystemHIRLO", afBars, "4"));
    }
}
