/*
 * Plots a 0–100 strength line for the chart symbol itself. It uses the same trend intensity call,
 * with periods 30 and 15 on closes, that the group and market indicators apply to other series.
 * GetEntryFilterData rounds each value, and Plot draws it between fixed 0 and 100 lines labelled
 * 100, 50 and 0. No periodicity or profile checks are made.
 */
namespace NSSnapAnalyzer
{
    using System;
    using System.Drawing;
    using CallaRo;

    public class CStrength : CIndicatorBase
    {
        public CStrength()
        {
            string Description = "SA Strength";
            string[] manLineDescription = { Description };
            System.Drawing.Color[] manLineColor = { Color.Teal };
            CallaRo.enuLineStyle[] manLineStyle = new CallaRo.enuLineStyle[1];
            short[] manLineWidth = { 1 };
            InitializeIndicator(enuIndicatorType.mxdCIndicators);
            InitializeDescription(Description, "SSTR", Description);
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
            afLongIndicator = new float[oDP.NumRec];
            var afClose = oDP.ArrClose();
            // The routine writes straight into the freshly allocated afLongIndicator. On failure,
            // the caller is left with that array instead of its own.
            if (!oIndicators.indTrendIntensityIndex(0, oDP.NumRec, ref afClose, 30, 15, ref afLongIndicator))
                return false;
            var loopTo = afLongIndicator.Length - 1;
            // Rounds in place over the whole array with Math.Round's to-even rule, so 62.5 becomes
            // 62 and 63.5 becomes 64.
            for (I = 0; I <= loopTo; I++)
                afLongIndicator[I] = (int)Math.Round(afLongIndicator[I]);
            // The short series is a separate copy of the long one, and bSeperateArrays is set
            // false to match.
            afShortIndicator = (float[])afLongIndicator.Clone();
            bSeperateArrays = false;
            return true;
        }
    }
}
