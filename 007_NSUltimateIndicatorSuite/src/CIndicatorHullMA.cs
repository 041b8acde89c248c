/*
 * Computes a Hull moving average of closes in four steps. It takes a weighted average over n bars
 * and another over half of n, forms 2 × half − full, and takes a final weighted average of that
 * series over the square root of n. GetEntryFilterData returns the same array as both the long and
 * the short output. Plot runs it and draws the single line through the price-indicator call.
 */
using System;
using CallaRo;

namespace NSUltimateIndicatorSuite
{
    public class CIndicatorHullMA : CIndicatorBase
    {
        public CIndicatorHullMA()
        {
            string sDescription = "Hull Moving Average indicator";
            string[] arrLineDescription = new string[] { "Indicator" };
            System.Drawing.Color[] arrLineColor =
            {
        System.Drawing.Color.Blue
    };
            enuLineStyle[] arrLineStyle =
            {
        enuLineStyle.lsSolid
    };
            short[] arrLineWidth =
            {
        (short)1
    };
            string[] arrParamDescription = new string[] { "Periods" };
            enuParamType[] arrParamType =
            {
        enuParamType.ptSequence
    };
            float[] arrParamDefault =
            {
        14.0f
    };
            float[] arrParamDisplayStep =
            {
        2.0f
    };
            float[] arrParamDisplayMax =
            {
        36.0f
    };
            float[] arrParamDisplayMin =
            {
        1.0f
    };
            float[] arrParamOptimizeMax =
            {
        250.0f
    };
            float[] arrParamOptimizeStep =
            {
        4.0f
    };
            bool[] arrParamOptimize =
            {
        false
    };
            bool[] arrParamDisplay =
            {
        false
    };
            // One output array serves both sides, so SeparateArrays is false.
            SeparateArrays = false;
            InitializeIndicator(enuIndicatorType.Long);
            InitializeDescription("Hull Moving Average", "HullMA", sDescription);
            InitializeDisplaySettings((short)arrLineDescription.Length, arrLineDescription, arrLineColor, arrLineStyle, arrLineWidth);
            InitializeParameters((short)arrParamDescription.Length, arrParamDescription, arrParamType, arrParamDefault);
            InitializeParameterDisplaySettings(arrParamDisplayStep, arrParamDisplayMax, arrParamDisplay);
            InitializeOptimization(arrParamDisplayMin, arrParamOptimizeMax, arrParamOptimizeStep, arrParamOptimize);
        }

        public override bool ValidParameters(ref string sErrorDescription)
        {
            // The period must be at least 1; it is rounded to whole bars where it is used.
            if (get_ParameterValue(0) >= 1.0f)
            {
                return true;
            }
            else
            {
                sErrorDescription = "Parameter value cannot be less than one.";
                return false;
            }
        }

        public override void Plot(CNSDPBase oDP, CIndicatorLibBase oIndicators, CSystemPlotExBase oPlot, CVoteLineBase oSignals)
        {
            bool bSeperateArrays = default;
            var afIndLine = new float[(oDP.NumRec - 1) + 1];
            var afIndLine2 = new float[(oDP.NumRec - 1) + 1];
            if (!GetEntryFilterData(oDP, oIndicators, ref afIndLine, ref afIndLine2, ref bSeperateArrays))
                return;
            // Drawing starts at bar 2n, which is bar 28 for the default of 14. That leaves room
            // for the stacked warm-up windows of the three averages.
            oPlot.PlotPriceIndicator(2 * (int)Math.Round(get_ParameterValue(0)), oDP.NumRec - 1, ref afIndLine, ArrLineColor[0], ArrLineStyle[0], ArrLineWidth[0]);
        }

        public override bool GetEntryFilterData(CNSDPBase oDP, CIndicatorLibBase oIndicators, ref float[] afLongIndicator, ref float[] afShortIndicator, ref bool bSeperateArrays)
        {
            int lEndRec = oDP.NumRec - 1;
            int lPeriods = (int)Math.Round(get_ParameterValue(0));
            float[] afClose = oDP.ArrClose();
            var afIndFLMA = new float[(lEndRec) + 1];
            var afIndHLMA = new float[(lEndRec) + 1];
            var afIndSHMA = new float[(lEndRec) + 1];
            var afWMA = new float[(lEndRec) + 1];
            // Evaluate intermediate WMA
            if (!oIndicators.indWeightedMovAvg(0, oDP.NumRec, ref afClose, lPeriods, ref afIndFLMA))
                return false;
            // The half length uses Math.Round on n / 2, which rounds halves to even: 14 gives 7, 5
            // gives 2 and 7 gives 4.
            if (!oIndicators.indWeightedMovAvg(0, oDP.NumRec, ref afClose, (int)Math.Round(lPeriods / 2d), ref afIndHLMA))
                return false;
            // Now get terms 2 * WMA(n/2) - WMA(n)
            for (int i = lPeriods - 1, loopTo = lEndRec; i <= loopTo; i++)
                afWMA[i] = 2.0f * afIndHLMA[i] - afIndFLMA[i];
            // Evaluate square root of n
            if (!oIndicators.indWeightedMovAvg(0, oDP.NumRec, ref afWMA, (int)Math.Round(Math.Sqrt(lPeriods)), ref afIndSHMA))
                return false;
            // afIndSHMA is the Hull line, the last weighted average over round(sqrt(n)) bars. For
            // 14, the square root is about 3.74, so the window is 4. The same reference goes to
            // both outputs.
            afLongIndicator = afIndSHMA;
            afShortIndicator = afIndSHMA;
            bSeperateArrays = false;
            return true;
        }
    }
}
