/*
 * Plots a 0–100 strength line for a market index named by a string parameter, defaulting to
 * "$SPX", aligned to the chart symbol's bars. GetEntryFilterData loads the index in the chart
 * symbol's country at the same periodicity and compression. It runs the trend intensity routine on
 * the index closes with periods 30 and 15, then copies each rounded value to the chart bar with
 * the same date. Plot draws the result between fixed 0 and 100 lines labelled 100, 50 and 0.
 */
namespace NSSnapAnalyzer
{
    using System;
    using System.Drawing;
    using CallaRo;
    using PelviLix;

    public class CMarketStrength : CIndicatorBase
    {
        public CMarketStrength()
        {
            string Description = "SA Market Strength";
            string[] manLineDescription = { Description };
            System.Drawing.Color[] manLineColor = { Color.Brown };
            CallaRo.enuLineStyle[] manLineStyle = new CallaRo.enuLineStyle[1];
            short[] manLineWidth = { 1 };
            // The only parameter is a string, so its numeric value, range, step and resolution
            // entries are all zero and optimization is off.
            string[] manParamDescription = { "Market Symbol" };
            CallaRo.enuParamType[] manParamType = { CallaRo.enuParamType.mxdParamTypeString };
            float[] mafParamValue = { 0f };
            float[] mafParamStart = { 0f };
            float[] mafParamStep = { 0f };
            float[] mafParamEnd = { 0f };
            bool[] manParamOptimize = { false };
            float[] mafParamResolution = { 0f };
            float[] mafParamStepRel = { 0f };
            int[] manParamIntegerPlaces = { 0 };
            // Default symbol for parameter 0; manParamShow is false for it.
            string[] msParamValue = { "$SPX" };
            bool[] manParamShow = { false };
            InitializeIndicator(enuIndicatorType.mxdCIndicators);
            InitializeDescription(Description, "SMSTR", Description);
            InitializeDisplaySettings(1, manLineDescription, manLineColor, manLineStyle, manLineWidth);
            // The parameter count comes from the description array's length, here 1. The string
            // call takes its count from manParamIntegerPlaces, also 1, so these arrays must grow
            // together.
            InitializeParameters(manParamDescription.Length, manParamDescription, manParamType, mafParamValue);
            InitializeParametersString(manParamIntegerPlaces.Length, manParamIntegerPlaces, msParamValue);
            InitializeParameterDisplaySettings(mafParamResolution, mafParamStepRel, manParamShow);
            InitializeOptimization(mafParamStart, mafParamStep, mafParamEnd, manParamOptimize);
        }

        public override bool ValidParameters(ref string sErrorDescription)
        {
            return true;
        }

        public override void Plot(CallaRo.CNSDPBase oDP, CIndicatorLibBase oIndicators, CSystemPlotExBase oPlot, CallaRo.CVoteLineBase oSignals)
        {
            bool bSeperateArrays = default(bool);
            // Returns without drawing on missing data, intraday periodicity or a real-time
            // profile.
            if (oDP == null)
                return;
            if (oDP.Periodicity == CallaRo.enuPeriodicity.mxdPeriodicityIntraday)
                return;
            if (modUtilityMain.goProfile.IsRTProfile)
                return;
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
            if (oDP == null)
                return false;
            // This array is allocated before the remaining checks. Every later false return
            // therefore hands the caller a zeroed array of NumRec entries in place of the one it
            // passed in.
            afLongIndicator = new float[oDP.NumRec];
            if (oDP.Periodicity == CallaRo.enuPeriodicity.mxdPeriodicityIntraday)
                return false;
            if (modUtilityMain.goProfile.IsRTProfile)
                return false;
            if (modUtilityMain.goGlobals.goLSNSData == null)
                return false;
            CallaRo.CNSDPBase DP;
            // A null or empty parameter falls back to "$SPX", so a load is always attempted with
            // some symbol.
            string sSymbol = this.get_ParameterValueString(0);
            if ((sSymbol == null) || sSymbol.Length == 0)
                sSymbol = "$SPX";
            // Loaded as an index symbol type in oDP.Country; a null result returns false.
            DP = oDP.GetDPEx(sSymbol, oDP.Country, "", CallaRo.enuSymbolType.mxdSymbolTypeIndex, oDP.Periodicity, oDP.Compression);
            if (DP == null)
                return false;
            var TI30EMA = new float[DP.NumRec];
            var afClose = DP.ArrClose();
            if (!oIndicators.indTrendIntensityIndex(0, DP.NumRec, ref afClose, 30, 15, ref TI30EMA))
                return false;
            int I;
            var loopTo = oDP.NumRec - 1;
            for (I = 0; I <= loopTo; I++)
            {
                int R;
                // Index records are matched to chart bars by date, and bars with no index record
                // on that date (R < 0) stay 0. Math.Round uses its default to-even rule, so 49.5
                // becomes 50 and 48.5 becomes 48.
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
