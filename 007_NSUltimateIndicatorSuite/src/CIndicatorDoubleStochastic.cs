/*
 * Computes and draws a double-smoothed stochastic of closing prices. The constructor registers two
 * output lines and two period parameters with the base class. GetEntryFilterData takes a
 * stochastic of closes over the range window and smooths it with an EMA. It then takes a
 * stochastic of that smoothed series over the same window and smooths that with an EMA too. Plot
 * calls GetEntryFilterData and draws both returned arrays on a fixed 0 to 100 scale, so the
 * parameters must be set before either method runs.
 */
using System;
using CallaRo;

namespace NSUltimateIndicatorSuite
{
    public class CIndicatorDoubleStochastic : CIndicatorBase
    {
        public CIndicatorDoubleStochastic()
        {
            string sDescription = "Double Stochastic indicator";
            string[] arrLineDescription = new string[] { "Double Stochastic", "Trigger" };
            System.Drawing.Color[] arrLineColor =
            {
        System.Drawing.Color.Red,
        System.Drawing.Color.Blue
    };
            enuLineStyle[] arrLineStyle =
            {
        enuLineStyle.lsSolid,
        enuLineStyle.lsDash
    };
            short[] arrLineWidth =
            {
        (short)1,
        (short)1
    };
            string[] arrParamDescription = new string[] { "Range Periods", "EMA Periods" };
            enuParamType[] arrParamType =
            {
        enuParamType.ptSequence,
        enuParamType.ptSequence
    };
            float[] arrParamDefault =
            {
        8.0f,
        13.0f
    };
            float[] arrParamDisplayStep =
            {
        2.0f,
        2.0f 
    };
            float[] arrParamDisplayMax =
            {
        100.0f,
        100.0f 
    };
            float[] arrParamDisplayMin =
            {
        1.0f,
        1.0f 
    };
            float[] arrParamOptimizeMax =
            {
        250.0f,
        250.0f 
    };
            float[] arrParamOptimizeStep =
            {
        4.0f,
        4.0f 
    };
            bool[] arrParamOptimize =
            {
        false,
        false 
    };
            bool[] arrParamDisplay =
            {
        false,
        false 
    };
            // The long and short outputs are different arrays, which matches GetEntryFilterData
            // setting bSeperateArrays to true.
            SeparateArrays = true;
            InitializeIndicator(enuIndicatorType.Long);
            InitializeDescription("Double Stochastic", "DStoch", sDescription);
            InitializeDisplaySettings(arrLineDescription.Length, arrLineDescription, arrLineColor, arrLineStyle, arrLineWidth);
            InitializeParameters(arrParamDescription.Length, arrParamDescription, arrParamType, arrParamDefault);
            InitializeParameterDisplaySettings(arrParamDisplayStep, arrParamDisplayMax, arrParamDisplay);
            InitializeOptimization(arrParamDisplayMin, arrParamOptimizeMax, arrParamOptimizeStep, arrParamOptimize);
        }

        public override bool ValidParameters(ref string sErrorDescription)
        {
            // Both periods are used as window lengths, so each must be at least 1; one message
            // covers either failure.
            if (get_ParameterValue(0) >= 1f & get_ParameterValue(1) >= 1f)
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
            var afIndLongLine = new float[(oDP.NumRec - 1) + 1];
            var afIndShortLine = new float[(oDP.NumRec - 1) + 1];
            // Lows and Levels give every bar a floor of 0 and a ceiling of 100, so the scale stays
            // fixed whatever the data does.
            var Lows = new float[(oDP.NumRec - 1) + 1];
            var Levels = new float[(oDP.NumRec - 1) + 1];
            // The arrays allocated above are replaced through ref by the ones GetEntryFilterData
            // returns; if it fails, nothing is drawn.
            if (!GetEntryFilterData(oDP, oIndicators, ref afIndLongLine, ref afIndShortLine, ref bSeperateArrays))
                return;
            for (int i = 0, loopTo = oDP.NumRec - 1; i <= loopTo; i++)
            {
                Lows[i] = 0.0f;
                Levels[i] = 100.0f;
            }

            // The long array is the double-smoothed line and uses the first line's style. The next
            // call draws the once-smoothed array as the dashed trigger line.
            oPlot.PlotFullIndicator(0, oDP.NumRec - 1, ref afIndLongLine, ArrLineColor[0], ArrLineStyle[0], ArrLineWidth[0], ref Lows, ref Levels);
            oPlot.PlotFullIndicator(0, oDP.NumRec - 1, ref afIndShortLine, ArrLineColor[1], ArrLineStyle[1], ArrLineWidth[1], ref Lows, ref Levels);
            float[] afTickMarks;
            string[] asTickLabels;
            afTickMarks = new float[4];
            asTickLabels = new string[4];
            // Ticks at 0, 20, 80 and 100 mark the scale ends and the two usual crossing levels,
            // stored in ascending order.
            afTickMarks[3] = 100f;
            afTickMarks[2] = 80f;
            afTickMarks[1] = 20f;
            afTickMarks[0] = 0f;
            asTickLabels[3] = "100";
            asTickLabels[2] = "80";
            asTickLabels[1] = "20";
            asTickLabels[0] = "0";
            oPlot.PlotFullScaleCustom(4, ref afTickMarks, ref asTickLabels, ref Lows, ref Levels, false, oPlot.get_Palette(enuPCDPalette.White));
        }

        public override bool GetEntryFilterData(CNSDPBase oDP, CIndicatorLibBase oIndicators, ref float[] afLongIndicator, ref float[] afShortIndicator, ref bool bSeperateArrays)
        {
            int lEndRec = oDP.NumRec - 1;
            int lK = (int)Math.Round(get_ParameterValue(0));
            int lEMA = (int)Math.Round(get_ParameterValue(1));
            float[] afClose = oDP.ArrClose();
            int i;
            var afIndK = new float[(lEndRec) + 1];
            var afHigh = new float[(lEndRec) + 1];
            var afLow = new float[(lEndRec) + 1];
            var afLOBuffer = new float[(lEndRec) + 1];
            var afOBuffer = new float[(lEndRec) + 1];
            // Evaluate double stochastics
            if (!oIndicators.indLowestLow(0, oDP.NumRec, ref afClose, lK, ref afLow))
                return false;
            // Both window extremes are taken from closes, not from bar highs and lows, so the
            // oscillator shows where a close sits within the recent range of closes.
            if (!oIndicators.indHighestHigh(0, oDP.NumRec, ref afClose, lK, ref afHigh))
                return false;
            // The loop starts at lK - 1, the first bar whose window holds lK closes; with 8 that
            // is bar 7. A flat window, where highest equals lowest, is skipped and keeps 0, which
            // avoids a division by zero. Example: a close of 15 in a range from 10 to 20 gives (15
            // - 10) / (20 - 10) * 100 = 50.
            for (i = lK - 1; i <= lEndRec; i++)
            {
                if (afHigh[i] != afLow[i])
                    afIndK[i] = (afClose[i] - afLow[i]) / (afHigh[i] - afLow[i]) * 100f;
            }

            // afIndK evaluated
            if (!oIndicators.indExpMovAvg(0, oDP.NumRec, ref afIndK, lEMA, ref afOBuffer))
                return false;
            // Now compute the second part of the indicator which is just the same but we apply EMA to afIndK
            if (!oIndicators.indLowestLow(0, oDP.NumRec, ref afOBuffer, lK, ref afLow))
                return false;
            // afLow and afHigh are reused and now hold the extremes of the smoothed series
            // afOBuffer over the same lK window.
            if (!oIndicators.indHighestHigh(0, oDP.NumRec, ref afOBuffer, lK, ref afHigh))
                return false;
            // The second pass starts only once its lK window holds EMA values, which begin at
            // bar lEMA - 1; for 8 and 13 that is bar 19.
            for (i = lEMA + lK - 2; i <= lEndRec; i++)
            {
                // The second-pass stochastic is written into afIndK in place; flat windows again
                // leave the slot untouched.
                if (afHigh[i] != afLow[i])
                    afIndK[i] = (afOBuffer[i] - afLow[i]) / (afHigh[i] - afLow[i]) * 100f;
            }

            // The second EMA uses the same lEMA length, which yields the double-smoothed line.
            if (!oIndicators.indExpMovAvg(0, oDP.NumRec, ref afIndK, lEMA, ref afLOBuffer))
                return false;
            // The long output is the double-smoothed line and the short output is the
            // once-smoothed afOBuffer.
            afLongIndicator = afLOBuffer;
            afShortIndicator = afOBuffer;
            bSeperateArrays = true;
            return true;
        }
    }
}
