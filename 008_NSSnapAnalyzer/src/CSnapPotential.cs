/*
 * Plots a −100 to +100 line from a 5-period CCI on the chart symbol's high, low and close.
 * GetEntryFilterData divides the CCI by 1.5, clamps it and flips its sign, so strongly negative
 * CCI readings show as high values. Plot draws the result between fixed −100 and 100 lines
 * labelled 100, 0 and −100.
 */
namespace NSSnapAnalyzer
{
    using System;
    using System.Drawing;
    using CallaRo;

    public class CSnapPotential : CIndicatorBase
    {
        public CSnapPotential()
        {
            string Description = "Snap Potential";
            string[] manLineDescription = { Description };
            System.Drawing.Color[] manLineColor = { Color.Blue };
            CallaRo.enuLineStyle[] manLineStyle = new CallaRo.enuLineStyle[1];
            short[] manLineWidth = { 1 };
            InitializeIndicator(enuIndicatorType.mxdCIndicators);
            InitializeDescription(Description, "SNAP", Description);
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
                // The bounds are −100 and 100 because this series is signed, unlike the 0–100
                // indicators beside it.
                afLines1[I] = -100f;
                afLines2[I] = 100f;
            }

            oPlot.PlotFullIndicator(0, oDP.NumRec - 1, ref afLongIndicator, manLineColor[0], manLineStyle[0], manLineWidth[0], ref afLines1, ref afLines2);
            var afLabelLevels = new float[3];
            afLabelLevels[0] = 100.00F;
            afLabelLevels[1] = 0.00F;
            afLabelLevels[2] = -100.00F;
            var sLabelLevels = new string[3];
            sLabelLevels[0] = "100";
            sLabelLevels[1] = "0";
            sLabelLevels[2] = "-100";
            oPlot.PlotFullScaleCustom(3, ref afLabelLevels, ref sLabelLevels, ref afLines1, ref afLines2, false, oPlot.get_Palette(enuPCDPalette.mxdPCDPaletteColor));
        }

        public override bool GetEntryFilterData(CallaRo.CNSDPBase oDP, CIndicatorLibBase oIndicators, ref float[] afLongIndicator, ref float[] afShortIndicator, ref bool bSeperateArrays)
        {
            int I;
            var CCI = new float[oDP.NumRec];
            var afHigh = oDP.ArrHigh();
            var afLow = oDP.ArrLow();
            var afClose = oDP.ArrClose();
            // A failed CCI call returns before afLongIndicator is replaced, so the caller keeps
            // its own array.
            if (!oIndicators.indCCI(0, oDP.NumRec, ref afHigh, ref afLow, ref afClose, 5, ref CCI))
                return false;
            afLongIndicator = new float[oDP.NumRec];
            var loopTo = oDP.NumRec - 1;
            // The loop starts at bar 5, so bars 0–4 stay 0. Each value is round(−clamp(CCI / 1.5,
            // −100, 100)). A CCI of 90 gives 60, shown as −60. A CCI of −200 gives −133.3, which
            // is clamped to −100 and shown as 100.
            for (I = 5; I <= loopTo; I++)
                afLongIndicator[I] = (int)Math.Round(-1f * (float)Math.Min(100.0, Math.Max(-100.0, CCI[I] / 1.5)));
            // The short series is a separate copy of the long one, and bSeperateArrays is set
            // false to match.
            afShortIndicator = (float[])afLongIndicator.Clone();
            bSeperateArrays = false;
            return true;
        }
    }
}
