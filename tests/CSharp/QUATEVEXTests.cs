using System.Linq;
using CallaRo;
using Xunit;

// 095_QUATEVEX: the T3 entry systems S1 to S3 and their exit stops.
public class QUATEVEXTests
{
    [Fact]
    public void S1BuysWhereTheFiveBarRSIIsUnderTen()
    {
        // Down 1 a bar: RSI(5) 0 on bars 5 and 6 (its first values; bar 4 has none), 33 after the
        // rise of bar 7
        Assert.Equal(new[] { "5 2024-01-06 Long", "6 2024-01-07 Long" },
            StartRun.Run("QUATEVEX.CSystemT3S1", StartRun.Bars(new float[] { 100, 99, 98, 97, 96, 95, 94, 96, 98, 100 })));
    }

    [Fact]
    public void S1StopExitsOnTheFirstCloseAcrossTheFiveBarAverage()
    {
        // 5-bar averages 97, 96, 95.4, 95.4, 95.4, 95.2 on bars 5 to 10: a long taken at bar 2 is
        // scanned from bar 5 and exits on bar 8 (97), a short taken at bar 8 on bar 10 (93)
        float[] afClose = { 100, 99, 98, 97, 96, 95, 94, 95, 97, 96, 93 };
        INorriVo.TypeExitInfo tLong = StartRun.ExitOf("QUATEVEX.CStopT3S1", afClose, true, 2);
        Assert.Equal(8, tLong.nExitBar);
        Assert.Equal(enuStops.enuStopUserDefined, tLong.nSigExit);
        Assert.Equal(10, StartRun.ExitOf("QUATEVEX.CStopT3S1", afClose, false, 8).nExitBar);
    }

    [Fact]
    public void S2BuysTheThirdFallOfTheTwoBarRSIUnderTenFromUnderSixty()
    {
        // Its own RSI(2): 50 (bar 4), 27.8, 19.2, 6.8 (bar 7)
        Assert.Equal(new[] { "7 2024-01-08 Long" },
            StartRun.Run("QUATEVEX.CSystemT3S2", StartRun.Bars(new float[] { 100, 102, 101, 103, 102, 101, 100.5f, 99, 99.5f })));
        // From 90 (bar 4): 26.5, 21.4, 5.8 falls under 10, but not from under 60
        Assert.Empty(StartRun.Run("QUATEVEX.CSystemT3S2", StartRun.Bars(new float[] { 100, 102, 101, 103, 104, 101, 100.5f, 97, 98 })));
    }

    [Fact]
    public void S2StopExitsWhenTheRSIPassesTheOffsetLevel()
    {
        // RSI(2): 0, 0, 50, 75, 87.5 on bars 2 to 6
        float[] afClose = { 100, 99, 98, 97, 98, 99, 100 };
        // Offset 30: a long exits over 70 (bar 5), a short under 30 (bar 2)
        Assert.Equal(5, StartRun.ExitOf("QUATEVEX.CStopT3S2", afClose, true, 2, 2, 30).nExitBar);
        Assert.Equal(2, StartRun.ExitOf("QUATEVEX.CStopT3S2", afClose, false, 2, 2, 30).nExitBar);
        // Offset 20: over 80 (bar 6)
        Assert.Equal(6, StartRun.ExitOf("QUATEVEX.CStopT3S2", afClose, true, 2, 2, 20).nExitBar);
    }

    [Fact]
    public void S3BuysALowCumulativeRSIUnderTheFiveBarAverage()
    {
        // Down 2 a bar to 90 (bar 5), then 95, 100: the cumulative 2-bar RSI is 0 while falling,
        // the close under its 5-bar EMA (95.2, 93.5) on bars 4 and 5, over it (94.0) on bar 6
        Assert.Equal(new[] { "4 2024-01-05 Long", "5 2024-01-06 Long" },
            StartRun.Run("QUATEVEX.CSystemT3S3", StartRun.Bars(new float[] { 100, 98, 96, 94, 92, 90, 95, 100 })));
    }

    [Fact]
    public void S3StopExitsWhenTheTwoBarRSIIsOver65()
    {
        // RSI(2): 50 on bar 4, 75 on bar 5
        float[] afClose = { 100, 99, 98, 97, 98, 99, 100 };
        Assert.Equal(5, StartRun.ExitOf("QUATEVEX.CStopT3S3", afClose, true, 2).nExitBar);
        // A short, the mirror, exits under 35: RSI(2) 100, 100, then 50 on bar 4 and 25 on bar 5
        Assert.Equal(5, StartRun.ExitOf("QUATEVEX.CStopT3S3", new float[] { 100, 101, 102, 103, 102, 101, 100 }, false, 2).nExitBar);
    }
}
