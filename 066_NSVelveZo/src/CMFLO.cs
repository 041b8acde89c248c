/*
 * Builds an indicator series by multiplying, bar by bar, the indExpMovAvg result over closing
 * prices with the indExpMovAvg result over volume, both using the same rounded period, and then
 * plots it. The constructor registers one long parameter (default 14, allowed 1 to 300, optimized
 * from 4 to 50 in steps of 5) and one orange plot line with the base class. Plot gets its data
 * from GetEntryFilterData, and ValidParameters rejects periods below one.
 */
using System;
using Microsoft.VisualBasic;
using System.Drawing;
using CallaRo;
using Microsoft.VisualBasic.CompilerServices;

namespace NSVelveZo
{
    public sealed class CMFLO : CIndicatorBase
    {
        public CMFLO()
        {
            // Money Flow
            string[] asParamName = new string[] { "Periods" };
            enuParamType[] aenuParamType = new enuParamType[] { enuParamType.eLong };
            float[] afParamValue = new float[] { 14f };
            float[] afOptStart = new float[] { 4f };
            float[] afOptEnd = new float[] { 50f };
            float[] afOptStep = new float[] { 5f };
            bool[] abOptIncrement = new bool[] { false };
            float[] afMin = new float[] { 1f };
            float[] afMax = new float[] { 300f };
            string[] asPlotName = new string[] { "Money Flow" };
            Color[] acolPlotColor = new Color[] { Color.Orange };
            
            base.InitializeIndicator(enuIndicatorType.eBoth);
            base.InitializeDescription("MFLO", "MFLO", "");
            base.InitializeDisplaySettings(1, asPlotName, acolPlotColor);
            // GetUpperBound(0) + 1 is the array length, so one parameter is registered here.
            base.InitializeParameters(asParamName.GetUpperBound(0) + 1, asParamName, aenuParamType, afParamValue);
            base.InitializeParameterDisplaySettings(afMin, afMax);
            base.InitializeOptimization(afOptStart, afOptEnd, afOptStep, abOptIncrement);
        }

        public override void Plot(CNSDPBase oDP, CIndicatorLibBase oIndicators, CSystemPlotExBase oPlot, CVoteLineBase oSignals)
        {
            float[] afSnk = null;
            bool bSepArray = false;
            
            // The same array is passed for both the long and the short output. After the call it
            // holds the combined series, because both outputs are set to one array. If either
            // average fails, nothing is drawn.
            if(!GetEntryFilterData(oDP, oIndicators, ref afSnk, ref afSnk, ref bSepArray))
                return;

            // Draws every record, from the first to NumRec - 1, using the line settings of plot 0.
            oPlot.PlotFullIndicator(0, oDP.NumRec - 1, ref afSnk, this.manLineColor[0], this.manLineStyle[0], this.manLineWidth[0], ref afSnk, ref afSnk);
            oPlot.PlotFullScaleAuto(ref afSnk, ref afSnk);
        }
        
        public override bool ValidParameters(ref string sErrorDescription)
        {
            bool argValidParameters = false;
            // This tests the raw float before any rounding. For example, 0.9 is rejected, while
            // 1.4 is accepted and later rounds to a period of 1.
            if (this.mafParamValue[0] < 1f)
            {
                sErrorDescription = "Periods cannot be less than one (1).";
            }
            else
            {
                argValidParameters = true;
            }

            return argValidParameters;
        }

        public override bool GetEntryFilterData(CNSDPBase oDP, CIndicatorLibBase oIndicators, ref float[] afLongIndicator, ref float[] afShortIndicator, ref bool bSeperateArrays)
        {
            float[] afA = null, afB = null;
            float[] afSource = oDP.ArrClose();
            // Math.Round uses banker's rounding by default, so a period of 14.5 becomes 14 and
            // 15.5 becomes 16.
            if (!oIndicators.indExpMovAvg(0, oDP.NumRec, ref afSource, (int)System.Math.Round(mafParamValue[0]), ref afA))
                return false;
            // afSource is reused for volume. afA already holds the close average, so reassigning
            // the source does not change it.
            afSource = oDP.ArrVolume();
            if (!oIndicators.indExpMovAvg(0, oDP.NumRec, ref afSource, (int)System.Math.Round(mafParamValue[0]), ref afB))
                return false;
            
            afLongIndicator = new float[oDP.NumRec];
            for (int i = 0; i <= oDP.NumRec - 1; i++)
                afLongIndicator[i] = afA[i] == float.MinValue ? float.MinValue : afA[i] * afB[i];   // unset until the averages are
            // Both outputs refer to one array, and bSeperateArrays = false tells the caller they
            // are not separate.
            afShortIndicator = afLongIndicator;
            bSeperateArrays = false;
            return true;
        }
    }
}
