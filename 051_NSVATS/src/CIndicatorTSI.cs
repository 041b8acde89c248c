using CallaRo;
using System;
using System.Drawing;
using System.Linq;

namespace NSVATS
{
    /// <summary>
    /// Indicator wrapper around modVATS.TrueStrengthIndex; both parameters are EMA lookbacks passed
    /// in order Periods 1, Periods 2.
    /// </summary>
    public class CIndicatorTSI : CIndicatorBase
    {
        /// <summary>
        /// Every settings array here is indexed by parameter or line position, so each must keep
        /// the same length as the counts passed to the Initialize calls.
        /// </summary>
        public CIndicatorTSI()
        {
            //descriptive information
            string sDescription = "True Strength Index indicator";

            //plot line identifiers
            string[] arrLineIDs = { "TSI" };

            //plot line color array
            Color[] arrLineColor = { Color.Orange };

            //plot line style array
            enuLineStyle[] arrLineStyle = new enuLineStyle[] { enuLineStyle.Solid };

            //plot line width array
            short[] arrLineWidth = { 1 };

            //parameter identifiers
            string[] arrParameterIDs = { "Periods 1", "Periods 2" };

            //parameter type array
            enuParamType[] arrParameterType = { enuParamType.LookBack, enuParamType.LookBack };

            //default parameter values
            float[] arrParameterDefault = { 10, 5 };

            //optimization start
            float[] arrParameterOptimizeStart = { 4, 2 };


            //optimization end
            float[] arrParameterOptimizeEnd = { 20, 12 };

            //optimization step
            float[] arrParameterOptimizeStep = { 2, 1 };

            //empty array
            bool[] arrParameterAllowAdvisorOpt = { false, false };

            //minimum value for trackbars
            float[] arrParameterMin = { 4, 2 };

            //maximum value for trackbars
            float[] arrParameterMax = { 20, 12 };

            //multiple color line flags
            bool[] arrMultipleColorLine = { false, false };


            //set parameter values
            //indicator init
            SeparateArrays = false;
            // bool indicators:
            InitializeIndicator(enuIndicatorType.BoolIndicator);
            //initialize description
            InitializeDescription("True Strength Index Indicator", "TSI", sDescription);

            //initialize indicator display settings
            InitializeDisplaySettings(1, arrLineIDs, arrLineColor, arrLineStyle, arrLineWidth);

            //initialize parameter settings
            InitializeParameters(2, arrParameterIDs, arrParameterType, arrParameterDefault);

            //initialize track settings
            InitializeParameterDisplaySettings(arrParameterMin, arrParameterMax, arrMultipleColorLine);

            //initialize optimization settings
            InitializeOptimization(arrParameterOptimizeStart, arrParameterOptimizeEnd, arrParameterOptimizeStep,
                arrParameterAllowAdvisorOpt);
        }

        /// <summary>
        /// Rejects lookbacks below 2, which are allowed by the float parameter type but not by this
        /// indicator.
        /// </summary>
        public override Boolean ValidParameters(ref string sErrorDescription)
        {
            //verify paramter 1 is greater
            //than one
            if (get_ParameterValue(0) < 2)
            {
                // The check is on the raw float, so a value like 1.5 passes here and is then
                // rounded to 2 when used.
                sErrorDescription = "Period 1 must be greater than one";
                return false;
            }

            //verify paramter 2 is greater
            //than one
            if (get_ParameterValue(1) < 2)
            {
                sErrorDescription = "Period 2 must be greater than one";
                return false;
            }

            //everything checks out, return true
            return true;
        }

        /// <summary>
        /// Plots the TSI as a single line scaled between its own minimum and maximum over all
        /// records.
        /// </summary>
        public override void Plot(CNSDPBase oDP, CIndicatorLibBase oIndicators, CSystemPlotExBase oPlot, CVoteLineBase oSignals)
        {
            // Required by GetEntryFilterData's signature; its value is not used afterwards.
            bool bReverseSignals = false;
            float[] afLongIndicator = new float[oDP.NumRec];
            float[] afShortIndicator = new float[oDP.NumRec];
            float[] afAllowableHigh = new float[oDP.NumRec];
            float[] afAllowableLow = new float[oDP.NumRec];

            //fill array with oscillator value
            if (GetEntryFilterData(oDP, oIndicators, ref afLongIndicator,
                        ref afShortIndicator, ref bReverseSignals) == false) return;

            // Starting both extremes at zero keeps zero inside the scale, e.g. values 5..40 scale
            // as 0..40.
            float fltHighestValue = 0.0f, fltLowestValue = 0.0f;

            //find max and min amplitude
            for (int i = 0; i < oDP.NumRec; ++i)
            {
                // Only the long array is scanned, which is enough because GetEntryFilterData
                // returns the same array for long and short.
                fltHighestValue = System.Math.Max(afLongIndicator[i], fltHighestValue);
                fltLowestValue = System.Math.Min(afLongIndicator[i], fltLowestValue);
            }

            //fill dynamically with those values
            for (int i = 0; i < oDP.NumRec; ++i)
            {
                // Every record gets the same bounds, so the scale is fixed across the whole chart
                // rather than per bar.
                afAllowableHigh[i] = fltHighestValue;
                afAllowableLow[i] = fltLowestValue;
            }

            //plot oscillator
            ((CSystemPlotBase)oPlot).PlotFullIndicator(0, oDP.NumRec - 1, ref afLongIndicator, ArrLineColor[0], ArrLineStyle[0], ArrLineWidth[0],
                                    ref afAllowableHigh, ref afAllowableLow);

            //plot scaling definitions
            ((CSystemPlotBase)oPlot).PlotFullScaleAuto(ref afAllowableHigh, ref afAllowableLow);
        }


        /// <summary>
        /// Fills both output arrays with one TSI array; returns false, leaving outputs untouched,
        /// if the TSI calculation fails.
        /// </summary>
        public override bool GetEntryFilterData(CNSDPBase oDP, CIndicatorLibBase oIndicators,
          ref float[] afLongIndicator,
      ref float[] afShortIndicator, ref bool bSeperateArrays)
        {

            float[] afWorkingIndicator = null;



            // Parameters are rounded to the nearest integer before use, so 10.4 becomes 10.
            if (modVATS.TrueStrengthIndex(oDP, (int)Math.Round(get_ParameterValue(0)), (int)Math.Round(get_ParameterValue(1)), oIndicators, ref afWorkingIndicator) == false) return false;

            afLongIndicator = afWorkingIndicator;

            // Long and short share one array instance, so a caller that modifies one modifies the
            // other.
            afShortIndicator = afWorkingIndicator;

            //do not reverse data
            bSeperateArrays = false;
            //everything worked
            return true;
        }
    }
}
