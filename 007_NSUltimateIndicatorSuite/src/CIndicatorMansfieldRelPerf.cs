/*
 * Computes a relative strength line of a security against an index chosen by symbol.
 * GetEntryFilterData divides each close by the index close on the same bar and averages that ratio
 * over the period with a simple moving average. It then reports, in percent, how far the ratio
 * sits above or below its own average. Plot calls it and draws the result on a scale fitted to the
 * values; the same array is returned as the long and the short output.
 */
using System;
using CallaRo;
using modUtilityMain = PelviLix.modUtilityMain;

namespace NSUltimateIndicatorSuite
{
    public class CIndicatorMansfieldRelPerf : CIndicatorBase
    {
        public CIndicatorMansfieldRelPerf()
        {
            string sDescription = "Mansfield Relative Strength Indicator";
            string[] arrLineDescription = new string[] { "Mansfield Relative Strength" };
            System.Drawing.Color[] arrLineColor =
            {
        System.Drawing.Color.Gray
    };
            enuLineStyle[] arrLineStyle =
            {
        enuLineStyle.lsSolid
    };
            short[] arrLineWidth =
            {
        (short)1
    };
            // Parameter 0 is the numeric period. Parameter 1 is a list parameter holding a symbol
            // string, registered separately through InitializeParametersString with ID 1 and
            // default "$SPX".
            string[] arrParamDescription = new string[] { "Period", "Symbol" };
            enuParamType[] arrParamType =
            {
        enuParamType.ptSequence,
        enuParamType.ptList
    };
            float[] arrParamDefault =
            {
        200.0f
    };
            float[] arrParamDisplayStep =
            {
        20.0f
    };
            float[] arrParamDisplayMax =
            {
        250.0f
    };
            float[] arrParamDisplayMin =
            {
        20.0f
    };
            float[] arrParamOptimizeMax =
            {
        250.0f
    };
            float[] arrParamOptimizeStep =
            {
        20.0f
    };
            bool[] arrParamOptimize =
            {
        false
    };
            bool[] arrParamDisplay =
            {
        false
    };
            int[] arrParamStringParmID =
            {
        1
    };
            string[] arrParamStringValue =
            {
        "$SPX"
    };
            SeparateArrays = false;
            InitializeIndicator(enuIndicatorType.MultiData);
            InitializeDescription("Mansfield Relative Strength", "MRS", sDescription);
            InitializeDisplaySettings(1, arrLineDescription, arrLineColor, arrLineStyle, arrLineWidth);
            InitializeParameters((short)arrParamDescription.Length, arrParamDescription, arrParamType, arrParamDefault);
            InitializeParametersString(arrParamStringParmID.Length, arrParamStringParmID, arrParamStringValue);
            InitializeParameterDisplaySettings(arrParamDisplayStep, arrParamDisplayMax, arrParamDisplay);
            InitializeOptimization(arrParamDisplayMin, arrParamOptimizeMax, arrParamOptimizeStep, arrParamOptimize);
        }

        public override bool ValidParameters(ref string sErrorDescription)
        {
            // The stored period is read directly; any value below 1 is rejected.
            if (mafParamValue[0] < 1.0f)
            {
                sErrorDescription = string.Format("Parameter must be greater than zero");
                return false;
            }
            else
            {
                return true;
            }
        }

        public override void Plot(CNSDPBase oDP, CIndicatorLibBase oIndicators, CSystemPlotExBase oPlot, CVoteLineBase oSignals)
        {
            bool bSeperateArrays = default;
            var afIndLine = new float[(oDP.NumRec - 1) + 1];
            var afIndLine2 = new float[(oDP.NumRec - 1) + 1];
            if (!GetEntryFilterData(oDP, oIndicators, ref afIndLine, ref afIndLine2, ref bSeperateArrays))
                return;
            // Drawing starts at bar period − 1, the first bar with a full moving-average window.
            // The line array is passed as its own low and high bounds, so the auto scale fits the
            // line itself.
            oPlot.PlotFullIndicator((int)(Math.Round(get_ParameterValue(0)) - 1.0), oDP.NumRec - 1, ref afIndLine, ArrLineColor[0], ArrLineStyle[0], ArrLineWidth[0], ref afIndLine, ref afIndLine);
            oPlot.PlotFullScaleAuto(ref afIndLine, ref afIndLine);
        }

        public override bool GetEntryFilterData(CNSDPBase oDP, CIndicatorLibBase oIndicators, ref float[] afLongIndicator, ref float[] afShortIndicator, ref bool bSeperateArrays)
        {
            bSeperateArrays = false;
            afLongIndicator = new float[(oDP.NumRec - 1) + 1];
            afShortIndicator = new float[(oDP.NumRec - 1) + 1];
            var afIndWork = new float[(oDP.NumRec - 1) + 1];
            var afStepTwo = new float[(oDP.NumRec - 1) + 1];
            int i;
            float[] afClose = oDP.ArrClose();
            // Index closes come from a shared cache, looked up by this chart, the symbol
            // parameter, the chart's country, the index symbol type and the close field. The loops
            // below read one value per bar of this chart from the result.
            float[] afCloseIndex = modUtilityMain.goDataArraysCache.GetData(oDP, get_ParameterValueString(1), oDP.Country, string.Empty, enuSymbolType.Index, PelviLix.CCustomDataCache.enuField.Close);


            // Bars where the index close is 0 leave the ratio at 0. Example: a close of 55 against
            // an index close of 50 gives 55 / 50 × 100 = 110.
            for (i = 0; i <= oDP.NumRec - 1; i++)
            {
                if (afCloseIndex[i] != 0f)
                    afIndWork[i] = afClose[i] / afCloseIndex[i] * 100f;
            }

            if (!oIndicators.indSimpleMovAvg(0, oDP.NumRec, ref afIndWork, (int)Math.Round(get_ParameterValue(0)), ref afStepTwo))
                return false;
            // From bar period − 1 on, the output is the percent gap between the ratio and its
            // average. A ratio of 110 over an average of 100 gives (1.1 − 1) × 100 = 10; a zero
            // average leaves the bar at 0.
            for (i = (int)Math.Round(get_ParameterValue(0)) - 1; i <= oDP.NumRec - 1; i++)
            {
                if (afStepTwo[i] != 0f)
                    afLongIndicator[i] = (afIndWork[i] / afStepTwo[i] - 1f) * 100f;
            }

            // Both outputs reference one array, which matches bSeperateArrays being set to false
            // at the start.
            afShortIndicator = afLongIndicator;
            return true;
        }
    }
}
