/*
 * Plots a 0–100 strength line for the group symbol recorded for the chart symbol, instead of for
 * the symbol itself. GetEntryFilterData does the work. It reads the symbol's group and loads that
 * group's series at the chart's periodicity and compression. It then runs the library's trend
 * intensity routine on the group's closes and copies each value onto the chart bar with the same
 * date. Plot calls it and draws the result between fixed 0 and 100 lines, with labels at 100, 50
 * and 0.
 */
namespace NSSnapAnalyzer
{
    using System;
    using System.Drawing;
    using CallaRo;
    using PelviLix;

    public class CGroupStrength : CIndicatorBase
    {
        public CGroupStrength()
        {
            string Description = "SA Group Strength";
            string[] manLineDescription = { Description };
            System.Drawing.Color[] manLineColor = { Color.Orange };
            CallaRo.enuLineStyle[] manLineStyle = new CallaRo.enuLineStyle[1];
            short[] manLineWidth = { 1 };
            InitializeIndicator(enuIndicatorType.mxdCIndicators);
            InitializeDescription(Description, "SGSTR", Description);
            InitializeDisplaySettings(1, manLineDescription, manLineColor, manLineStyle, manLineWidth);
        }

        public override bool ValidParameters(ref string sErrorDescription)
        {
            return true;
        }

        public override void Plot(CallaRo.CNSDPBase oDP, CIndicatorLibBase oIndicators, CSystemPlotExBase oPlot, CallaRo.CVoteLineBase oSignals)
        {
            // Intraday charts and real-time profiles get no plot. GetEntryFilterData repeats these
            // checks, but Plot returns before allocating anything.
            if (oDP.Periodicity == CallaRo.enuPeriodicity.mxdPeriodicityIntraday)
                return;
            if (modUtilityMain.goProfile.IsRTProfile)
                return;
            var SGS = new float[oDP.NumRec];
            var SGSr = new float[oDP.NumRec];
            bool bSeperateArrays = default(bool);
            // A false result means no group series could be built, so nothing is drawn.
            if (!GetEntryFilterData(oDP, oIndicators, ref SGS, ref SGSr, ref bSeperateArrays))
                return;
            var afLines1 = new float[oDP.NumRec];
            var afLines2 = new float[oDP.NumRec];
            int I;
            var loopTo = oDP.NumRec - 1;
            // Per-bar constant arrays of 0 and 100, passed to both plot calls beside the series.
            for (I = 0; I <= loopTo; I++)
            {
                afLines1[I] = 0f;
                afLines2[I] = 100f;
            }

            oPlot.PlotFullIndicator(0, oDP.NumRec - 1, ref SGS, manLineColor[0], manLineStyle[0], manLineWidth[0], ref afLines1, ref afLines2);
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
            CallaRo.TypeSymbolInfo type = default(CallaRo.TypeSymbolInfo);
            if (oDP.Periodicity == CallaRo.enuPeriodicity.mxdPeriodicityIntraday)
                return false;
            if (modUtilityMain.goProfile.IsRTProfile)
                return false;
            if (modUtilityMain.goGlobals.goLSNSData == null)
                return false;

            afLongIndicator = new float[oDP.NumRec];
            // Fills type from the symbol-info store. A null or empty sGroup returns false, and the
            // caller is then left with the zeroed array allocated just above.
            modUtilityMain.goGlobals.goLSNSData.GetSymbolInfo("", oDP.Symbol, ref type);
            string Group = type.sGroup;
            if ((Group == null) || Group.Length == 0)
                return false;
            // Country is fixed to "US" here, whereas CMarketStrength uses oDP.Country.
            CallaRo.CNSDPBase DP = oDP.GetDPEx(Group, "US", "", CallaRo.enuSymbolType.mxdSymbolTypeGroup, oDP.Periodicity, oDP.Compression);
            if (DP == null)
                return false;
            var TI30EMA = new float[DP.NumRec];
            var afClose = DP.ArrClose();
            // Periods 30 and 15 are applied to the group closes. The output is indexed by group
            // record, not by chart bar.
            if (!oIndicators.indTrendIntensityIndex(0, DP.NumRec, ref afClose, 30, 15, ref TI30EMA))
                return false;
            int I;
            var loopTo = oDP.NumRec - 1;
            for (I = 0; I <= loopTo; I++)
            {
                int R;
                // Alignment is by date. If chart bar 10 has the same date as group record 42, it
                // takes round(TI30EMA[42]). A bar with no matching date (R < 0) stays 0.
                R = DP.FindRecordByDate(oDP.get_Date(I));
                if (R >= 0)
                    afLongIndicator[I] = (int)Math.Round(TI30EMA[R]);
            }

            // The short series is a separate copy of the long one, and bSeperateArrays is set
            // false to match.
            afShortIndicator = (float[])afLongIndicator.Clone();
            bSeperateArrays = false;
            return true;
        }
    }
}
