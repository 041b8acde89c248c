/*
 * Builds a one-line chart indicator with a single Sensitivity parameter. GetEntryFilterData
 * computes a 5-period exponential moving average of the closes and scores each bar 1 or -1. Plot
 * calls it and draws the result only when it succeeds. The same array is returned as both the long
 * and the short output.
 */
using System.Drawing;

namespace NSMVX15
{
    public class CMVX15Indicator : CallaRo.CIndicatorBase
    {
        public CMVX15Indicator() : base()
        {
            string sDescription;
            string[] asSeriesNames = new string[] { "MVX-15" };
            Color[] aColors = new Color[] { Color.DarkSlateGray };
            // The zero-initialised arrays here and below give the default line style, minimums of
            // 0 and false flags.
            var aLineSty = new CallaRo.enuLineStyle[1];
            short[] aLineWidth = new short[] { 1 };
            string[] asParamNames = new string[] { "Sensitivity" };
            CallaRo.enuParamType[] aParamTypes = new CallaRo.enuParamType[] { CallaRo.enuParamType.Indicator };
            float[] adParamValue = new float[] { 20f };
            float[] adParamDisplayMin = new float[1];
            float[] adParamDisplayMax = new float[] { 50f };
            float[] adOptimMin = new float[1];
            float[] adOptimMax = new float[] { 50f };
            float[] adOptimStep = new float[] { 5f };
            bool[] abActive = new bool[1];
            bool[] abVisible = new bool[1];
            sDescription = "MVX-15 Indicator";
            SeparateArrays = false;
            InitializeIndicator(CallaRo.enuIndicatorType.Optional);
            InitializeDescription(sDescription, "MVX-15", sDescription);
            InitializeDisplaySettings(asSeriesNames.Length, asSeriesNames, aColors, aLineSty, aLineWidth);
            InitializeParameters(asParamNames.Length, asParamNames, aParamTypes, adParamValue);
            InitializeParameterDisplaySettings(adParamDisplayMin, adParamDisplayMax);
            InitializeOptimization(adOptimMin, adOptimMax, adOptimStep, abActive);
        }

        public override bool ValidParameters(ref string sErrorDescription)
        {
            return true;
        }

        public override void Plot(CallaRo.CNSDPBase oDP, CallaRo.CIndicatorLibBase oIndicators, CallaRo.CSystemPlotExBase oPlot, CallaRo.CVoteLineBase oSignals)
        {
            float[] afLongIndicator = new float[oDP.NumRec];
            float[] afShortIndicator = new float[oDP.NumRec];
            bool bSeparateArrays = false;
            // GetEntryFilterData replaces the NumRec-long array with one of NumRec+1 elements.
            // Only the long array is drawn, and it is passed for all three series arguments.
            if (GetEntryFilterData(oDP, oIndicators, ref afLongIndicator, ref afShortIndicator, ref bSeparateArrays))
                oPlot.PlotFullIndicator(0, oDP.NumRec - 1, ref afLongIndicator, ArrLineColor[0], ArrLineStyle[0], ArrLineWidth[0], ref afLongIndicator, ref afLongIndicator);
        }

        public override bool GetEntryFilterData(CallaRo.CNSDPBase oDP, CallaRo.CIndicatorLibBase oIndicators, ref float[] afLongIndicator, ref float[] afShortIndicator, ref bool bSeperateArrays)
        {
            int i;
            float[] afClose = oDP.ArrClose();
            float[] ExpMovAvg = null;
            // If the EMA call fails this returns false, so Plot draws nothing.
            if (!oIndicators.indExpMovAvg(0, oDP.NumRec, ref afClose, 5, ref ExpMovAvg)) return false;
            afLongIndicator = new float[oDP.NumRec + 1];
            // Starts at 1 because each bar is compared with the previous close. Bar 0, and any bar
            // after a zero close, stays 0, which also avoids dividing by zero. Example with
            // Sensitivity 20: a close going from 100 to 110 gives 0.10 - 0.20 < 0, so the bar gets
            // 1 if 110 is above the EMA. A close going from 100 to 130 gives 0.30, so the bar gets
            // -1.
            for (i = 1; i <= oDP.NumRec - 1; i++)
                if (afClose[i - 1] != 0f)
                    if (afClose[i] > ExpMovAvg[i]
                        && ((afClose[i] - afClose[i - 1]) / afClose[i - 1] - mafParamValue[0] / 100f) < 0f)
                    {
                        afLongIndicator[i] = 1f;
                    }
                    else
                    {
                        afLongIndicator[i] = -1f;
                    }
            afShortIndicator = afLongIndicator;
            return true;
        }
    }
}
