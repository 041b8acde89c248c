/*
 * Plots a 0–100 tradability score built from two library indicators on the chart symbol's own
 * prices: a gap counter over open, high, low and close, and an R2V ratio over 120 bars.
 * GetEntryFilterData combines them bar by bar. Plot draws the result between fixed 0 and 100 lines
 * labelled 100, 50 and 0. Unlike the strength indicators, it makes no periodicity or profile
 * checks.
 */
namespace NSSnapAnalyzer
{
    using System;
    using System.Drawing;
    using CallaRo;

    public class CSATradability : CIndicatorBase
    {
        public CSATradability()
        {
            string Description = "SA Tradability";
            string[] manLineDescription = { Description };
            System.Drawing.Color[] manLineColor = { Color.Violet };
            CallaRo.enuLineStyle[] manLineStyle = new CallaRo.enuLineStyle[1];
            short[] manLineWidth = { 1 };
            InitializeIndicator(enuIndicatorType.mxdCIndicators);
            InitializeDescription(Description, "SAT", Description);
            InitializeDisplaySettings(1, manLineDescription, manLineColor, manLineStyle, manLineWidth);
        }

        public override bool ValidParameters(ref string sErrorDescription)
        {
            return true;
        }

        public override void Plot(CallaRo.CNSDPBase oDP, CIndicatorLibBase oIndicators, CSystemPlotExBase oPlot, CallaRo.CVoteLineBase oSignals)
        {
            bool bSeperateArrays = default(bool);
            // These arrays are placeholders; GetEntryFilterData replaces the long one with a new
            // array.
            var afLongIndicator = new float[oDP.NumRec];
            var afShortIndicator = new float[oDP.NumRec];
            if (!GetEntryFilterData(oDP, oIndicators, ref afLongIndicator, ref afShortIndicator, ref bSeperateArrays))
                return;
            var afLines1 = new float[oDP.NumRec];
            var afLines2 = new float[oDP.NumRec];
            int I;
            var loopTo = oDP.NumRec - 1;
            for (I = 0; I <= loopTo; I++)
            {
                afLines1[I] = 0f;
                afLines2[I] = 100f;
            }

            oPlot.PlotFullIndicator(0, oDP.NumRec - 1, ref afLongIndicator, manLineColor[0], manLineStyle[0], manLineWidth[0], ref afLines1, ref afLines2);
            var afLabelLevels = new float[3];
            afLabelLevels[0] = 100.00F;
            afLabelLevels[1] = 50.00F;
            afLabelLevels[2] = 0.00F;
            var sLabelLevels = new string[3];
            sLabelLevels[0] = "100";
            sLabelLevels[1] = "50";
            sLabelLevels[2] = "0";
            oPlot.PlotFullScaleCustom(3, ref afLabelLevels, ref sLabelLevels, ref afLines1, ref afLines2, false, oPlot.get_Palette(enuPCDPalette.mxdPCDPaletteColor));
        }

        public override bool GetEntryFilterData(CallaRo.CNSDPBase oDP, CIndicatorLibBase oIndicators, ref float[] afLongIndicator, ref float[] afShortIndicator, ref bool bSeperateArrays)
        {
            int I;
            var R2VRatio = new float[oDP.NumRec];
            var GapCounter = new float[oDP.NumRec];
            afLongIndicator = new float[oDP.NumRec];
            var afOpen = oDP.ArrOpen();
            var afHigh = oDP.ArrHigh();
            var afLow = oDP.ArrLow();
            var afClose = oDP.ArrClose();
            // Called with 60 and 0.5 in price-amount units, a second 60 and two true flags. A
            // false result aborts the whole score.
            if (!oIndicators.indGapCounter(0, oDP.NumRec, ref afOpen, ref afHigh, ref afLow, ref afClose, 60, 0.5f, CallaRo.enuPriceUnit.mxdPriceUnitAmount, 60, true, true, ref GapCounter))
                return false;
            // Both inputs must succeed before any score is written.
            if (!oIndicators.indR2VRatio(oDP, 120, ref R2VRatio))
                return false;
            var loopTo = oDP.NumRec - 1;
            for (I = 0; I <= loopTo; I++)
                afLongIndicator[I] = (int)Math.Round(Math.Min(100f, Math.Max(0f, 10f * (R2VRatio[I] - GapCounter[I] - 5f))));
            // The short series is a separate copy of the long one, and bSeperateArrays is set
            // false to match.
            afShortIndicator = (float[])afLongIndicator.Clone();
            bSeperateArrays = false;
            return true;
        }
    }
}
