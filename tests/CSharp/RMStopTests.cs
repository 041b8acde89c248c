using System;
using System.Collections.Generic;
using System.Linq;
using CallaRo;
using Xunit;
using static StartRun;

namespace CSharpTests
{
    // 064_RMStop: the relative minimum stop, run from the start (Plugins\RMStop.nsl.dll) on daily
    // bars of closes one point apart (High = Close + 1, Low = Close - 1).
    public class RMStopTests
    {
        // Closes: nFlat bars at 100, then each leg one point a bar up (positive) or down (negative)
        static float[] Walk(int nFlat, params int[] anLegs)
        {
            var afClose = new List<float>(Enumerable.Repeat(100f, nFlat));
            foreach (int nLeg in anLegs)
                for (int n = 0; n < Math.Abs(nLeg); n++)
                    afClose.Add(afClose.Last() + Math.Sign(nLeg));
            return afClose.ToArray();
        }

        // The first line, each line where the level moves, and the last, without the dates
        static string[] Steps(string[] asLines)
        {
            asLines = asLines.Select(s => s.Remove(s.IndexOf(' '), 11)).ToArray();
            return asLines.Where((s, n) => n == 0 || n == asLines.Length - 1 || s.Split(' ')[1] != asLines[n - 1].Split(' ')[1]).ToArray();
        }

        // Swings of 3 up and 2 down from 100 (103 on bar 8), then a fall of 6
        static readonly float[] mafSwings = Walk(6, 3, -2, 3, -2, 3, -2, 3, -6);

        [Fact]
        public void StopIsTheLowestLowOfTheBarsBeforeLessTheCushion()
        {
            // 3 periods back from the bar before (4 bars), half a point under the lowest low: 99 on
            // entry (bar 8); each bar takes the window of the bar before it, so the low of 100 on
            // bar 9 moves it on bar 11; the low of 102 on bar 26 meets 102.5
            Assert.Equal(new[] { "8 98.5", "11 99.5", "16 100.5", "21 101.5", "26 102.5 exit" }, Steps(RunOn("RMStop.CRMStop", mafSwings, "3", "0.5", "entry=8")));
            float[] afMirror = mafSwings.Select(f => 200 - f).ToArray();
            Assert.Equal(new[] { "8 101.5", "11 100.5", "16 99.5", "21 98.5", "26 97.5 exit" }, Steps(RunOn("RMStop.CRMStop", afMirror, "3", "0.5", "entry=8", "short")));
        }

        // The stop with these parameters and unit, scanned over the entry bar of a long
        static INorriVo.TypeExitInfo FirstLevel(CStopBase oStop, CDP oDP, int nEntry)
        {
            var tExit = new INorriVo.TypeExitInfo { nExitBar = nEntry };
            oStop.CalculateExit(true, oDP, new GartaRa.CIndicatorLib(), nEntry, oDP.get_Close(nEntry), false, null, null, ref tExit);
            return tExit;
        }

        static CStopBase MakeStop(enuPriceUnit nUnit, params float[] afParams)
        {
            var oStop = (CStopBase)Start.modStart.CreateObject("RMStop.CRMStop");
            for (int n = 0; n < afParams.Length; n++)
                oStop.set_ParameterValue(n, afParams[n]);
            oStop.Unit = nUnit;
            return oStop;
        }

        // Long from bar 19 (close 104), the lowest low of bars 15 to 18 99: a cushion of 3 in points
        // (a pip of a stock is a point), percent of the entry close, or 14-bar ATRs (2); the stop's
        // CalculateParam gives the cushion back from the level
        [Theory]
        [InlineData(enuPriceUnit.enuPriceUnitPoints, 96f)]
        [InlineData(enuPriceUnit.enuPriceUnitPip, 96f)]
        [InlineData(enuPriceUnit.enuPriceUnitPercent, 95.88f)]
        [InlineData(enuPriceUnit.enuPriceUnitATR, 93f)]
        public void CushionIsInTheStopsUnit(enuPriceUnit nUnit, float fLevel)
        {
            CDP oDP = LoadBars(Walk(16, 4));
            CStopBase oStop = MakeStop(nUnit, 3, 3, 14);
            Assert.Equal(fLevel, FirstLevel(oStop, oDP, 19).fCurrentLossLevel, 3);
            oStop.set_ParameterValue(1, 0);
            oStop.CalculateParam(oDP.get_Close(19), ref fLevel, oDP, new GartaRa.CIndicatorLib(), 19, 19, true);
            Assert.Equal(3f, oStop.get_ParameterValue(1), 3);
        }

        [Fact]
        public void StopNeedsABarBeforeEntryAndAnATRPeriod()
        {
            CDP oDP = LoadBars(Walk(16, 4));
            // The window is cut at the first bar: from bar 2, bars 1 and 0 (99) for 7 periods
            Assert.Equal(99f, FirstLevel(MakeStop(enuPriceUnit.enuPriceUnitPoints, 7, 0, 14), oDP, 2).fCurrentLossLevel);
            // No stop on the first bar, nor in ATRs over no bars
            Assert.False(FirstLevel(MakeStop(enuPriceUnit.enuPriceUnitPoints, 7, 0, 14), oDP, 0).bActive);
            Assert.False(FirstLevel(MakeStop(enuPriceUnit.enuPriceUnitATR, 7, 1, 0), oDP, 19).bActive);
        }

        [Fact]
        public void CushionInATRsIsSolvedWithTheATRAtTheLevelsBar()
        {
            // A jump to 110 after entry on bar 19 widens the ATR; the level on bar 25 lies 3 of its
            // ATRs under the lows of 109 before it
            CDP oDP = LoadBars(Walk(16, 4).Concat(Enumerable.Repeat(110f, 6)).ToArray());
            CStopBase oStop = MakeStop(enuPriceUnit.enuPriceUnitATR, 3, 0, 14);
            float fLevel = 109 - 3 * oDP.get_ATREx(24, 14);
            oStop.CalculateParam(oDP.get_Close(19), ref fLevel, oDP, new GartaRa.CIndicatorLib(), 19, 25, true);
            Assert.Equal(3f, oStop.get_ParameterValue(1), 1);
        }
    }
}
