/*
 * Generates crossover trade signals from the True Strength Index returned by
 * modVATS.TrueStrengthIndex. A buy is signalled when the index rises through the long level, and a
 * short sale when it falls through the short level. Parameter positions are fixed by the
 * constructor: 0 and 1 are the TSI periods, and 2 and 3 are the long and short levels.
 * CreateSignals computes signals for a requested record range without drawing. CreatePlot runs the
 * same routine over every record and also draws the line, its range and the signals.
 */
using CallaRo;
using System;
using System.Drawing;
using System.Linq;

namespace NSVATS
{
    public class CSystemTSIXOver : CSystemBase
    {
        //chart zone used for plotted signals
        private const enuPCDChartZone SIGNAL_CHART_ZONE = (enuPCDChartZone)(-2);

        /// <summary>
        /// The defaults 6 and 3 set the two smoothing periods, and -50 and 50 set the long and
        /// short levels. The optimization and trackbar limits keep the long level between -50 and
        /// -20 and the short level between 20 and 60.
        /// </summary>
        public CSystemTSIXOver()
        {
            //descriptive information
            string sDescription = "TSI Crossover system";

            //indicator parameters
            string[] arrIndicatorIDs = { "TSI" };
            Color[] arrIndicatorColor = { Color.DarkBlue };
            enuLineStyle[] arrIndicatorStyle = new enuLineStyle[] { enuLineStyle.Solid };

            //parameter identifiers
            string[] arrParameterIDs = { "Periods 1", "Periods 2", "Long Level", "Short Level" };

            //parameter type array
            enuParamType[] arrParameterType = { enuParamType.LookBack, enuParamType.LookBack, enuParamType.Normal,
            enuParamType.Normal};

            //default parameter values
            float[] arrParameterDefault = { 6, 3, -50, 50 };

            //optimization start
            float[] arrParameterOptimizeStart = { 4, 2, -50, 20 };


            //optimization end
            float[] arrParameterOptimizeEnd = { 20, 12, -20, 60 };

            //optimization step
            float[] arrParameterOptimizeStep = { 2, 1, 5, 5 };

            //empty array
            bool[] arrParameterAllowAdvisorOpt = { false, false, false, false };

            //minimum value for trackbars
            float[] arrParameterMin = { 4, 2, -50, 20 };

            //maximum value for trackbars
            float[] arrParameterMax = { 20, 12, -20, 60 };

            //initialize system
            InitializeSystem(enuSystemClass.Stop_and_Go);

            //initialize description
            InitializeDescription("TSI Crossover System", "TSI-X", sDescription);

            //initialize indicator display settings
            InitializeDisplaySettings(1, arrIndicatorIDs, arrIndicatorColor, arrIndicatorStyle);

            //initialize parameter settings
            InitializeParameters(4, arrParameterIDs, arrParameterType, arrParameterDefault);

            //initialize track settings
            InitializeParameterDisplaySettings(arrParameterMin, arrParameterMax);

            //initialize optimization settings
            InitializeOptimization(arrParameterOptimizeStart, arrParameterOptimizeEnd, arrParameterOptimizeStep,
                arrParameterAllowAdvisorOpt);
        }

        public override string AdvisorText
        {
            get { return "a TSI-X"; }
        }

        /// <summary>
        /// afMaxParm is ignored, and only the larger rounded period counts; the defaults 6 and 3
        /// give a warmup of 6 bars.
        /// </summary>
        public override int WarmupPeriod(ref float[] afMaxParm)
        {
            //return the maximum lookback period
            return (System.Math.Max((int)Math.Round(get_ParameterValue(0)), (int)Math.Round(get_ParameterValue(1))));
        }

        public override void CreateSignals(int lStartRec, int lEndRec, CNSDPBase oDP,
        CSignalsBase oSignals, CIndicatorLibBase oIndicators)
        {
            // Passing null for the plot is only valid together with bPlot false, since RunSignals
            // reads oPlot inside that branch alone.
            RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, null, false);
        }

        public override void CreatePlot(CNSDPBase oDP, CSignalsBase oSignals,
        CIndicatorLibBase oIndicators, CSystemPlotBase oPlot)
        {
            RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, true);
        }

        private void RunSignals(int lStartRec, int lEndRec, CNSDPBase oDP, CSignalsBase oSignals, CIndicatorLibBase oIndicators, CSystemPlotBase oPlot, bool bPlot)
        {

            int lRecords;
            // The levels are taken unrounded from mafParamValue, while the periods below go
            // through get_ParameterValue and Math.Round.
            float fltLongLevel = mafParamValue[2];
            float fltShortLevel = mafParamValue[3];

            //get records
            lRecords = lEndRec - lStartRec + 1;

            //verify arguments
            if (lRecords <= 0)
                return;
            // Negative bounds would make the loop or the array sizing below go out of range, so
            // they stop the run early.
            if (lEndRec < 0)
                return;
            if (lStartRec < 0)
                return;
            if (lStartRec > lEndRec)
                return;

            float[] afTSI = null;

            // The TSI array always spans every record in oDP, not just the requested range, so it
            // can be indexed by absolute record number.
            if (modVATS.TrueStrengthIndex(oDP, (int)Math.Round(get_ParameterValue(0)), (int)Math.Round(get_ParameterValue(1))
                , oIndicators, ref afTSI) == false)
                return;

            float[] afDisplayHigh;
            float[] afDisplayLow;

            // The display arrays use length lEndRec + 1 so that index i lines up with record i in
            // afTSI.
            afDisplayHigh = new float[lEndRec + 1];
            afDisplayLow = new float[lEndRec + 1];



            // The loop starts no lower than 1 because each test reads afTSI[i - 1]. Example with a
            // long level of -50: a previous value of -55 and a current value of -48 give a buy. A
            // previous value equal to -50 gives nothing, because the comparisons are strict. The
            // short test is only reached when the buy test fails.
            for (int i = Math.Max(1, lStartRec); i <= lEndRec; ++i)
            {

                //enter a long when TSI crosses above the long level
                if (afTSI[i] > fltLongLevel && afTSI[i - 1] < fltLongLevel)
                    oSignals.AddSignalToPlot(enuSignals.BuySignal, i, afTSI[i], SIGNAL_CHART_ZONE);

                //enter a short when TSI crosses below the short level
                else if (afTSI[i] < fltShortLevel && afTSI[i - 1] > fltShortLevel)
                    oSignals.AddSignalToPlot(enuSignals.SellShortSignal, i, afTSI[i], SIGNAL_CHART_ZONE);

                //fixed display range
                afDisplayLow[i] = -100f;
                afDisplayHigh[i] = 100f;
            }

            //plot signals if plotting is enabled
            if (bPlot)
            {
                //plot indicators
                oPlot.PlotFullIndicator(lStartRec, lEndRec, ref afTSI, ArrLineColor[0], get_LineStyle(0)
                    , get_LineWidth(0), ref afDisplayLow, ref afDisplayHigh);

                // The scale receives the same constant -100 to 100 arrays used for the indicator
                // line.
                oPlot.PlotFullScaleAuto(ref afDisplayLow, ref afDisplayHigh);
                //add signals to plot
                oPlot.PlotFullSignals((CSignalsExBase)oSignals, ref afTSI, ref afTSI);
            }
        }
    }
}
