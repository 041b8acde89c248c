/*
 * Produces buy and short-sale signals by combining a period-1 highest high, a period-2 highest
 * high and a 5-period RSI of closes. A buy needs the short-window high to exceed the longer-window
 * high from period-1 bars back, with RSI under the long level. A short sale needs RSI above the
 * short level on any bar where the buy test fails. CreatePlot and CreateSignals both route through
 * RunSignals, which adds signals with AddSignal and never calls the plot object.
 */
using CallaRo;
using System;
using System.Drawing;
using System.Linq;

namespace NSVATS
{
    public class CSystemVATS : CSystemBase
    {
        /// <summary>
        /// The parameters are ordered period 1, period 2, long level and short level, with defaults
        /// 5, 250, 20 and 85. RunSignals relies on that order when it reads the levels from
        /// positions 2 and 3.
        /// </summary>
        public CSystemVATS()
        {
            //descriptive information
            string sDescription = "VATS New High system";

            //indicator parameters
            string[] arrIndicatorIDs = {"VATS"};
            Color[] arrIndicatorColor = {Color.Green};
            enuLineStyle[] arrIndicatorStyle = new enuLineStyle[] {enuLineStyle.Solid};

            //parameter identifiers
            string[] arrParameterIDs = {"Periods 1", "Periods 2", "Long Level", "Short Level" };

            //parameter type array
            enuParamType[] arrParameterType = { enuParamType.LookBack, enuParamType.LookBack, enuParamType.Normal, 
            enuParamType.Normal};

            //default parameter values
            float[] arrParameterDefault = {5, 250, 20, 85 };

            //optimization start
            float[] arrParameterOptimizeStart = {1, 50, 2, 80 };


            //optimization end
            float[] arrParameterOptimizeEnd = {20, 500, 20, 99 };

            //optimization step
            float[] arrParameterOptimizeStep = {1, 25, 2, 1 };

            //empty array
            bool[] arrParameterAllowAdvisorOpt = {false, false, false, false };

            //minimum value for trackbars
            float[] arrParameterMin = { 1, 50, 2, 80 };

            //maximum value for trackbars
            float[] arrParameterMax = { 20, 500, 20, 99 };

            //initialize system
            InitializeSystem(enuSystemClass.Stop_and_Go);
            
            //initialize description
            InitializeDescription("VATS New High System", "VATS", sDescription);
            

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
            get { return "a VATS"; }
        }

        /// <summary>
        /// afMaxParm is not used; with the defaults 5 and 250 the warmup is 250 bars.
        /// </summary>
        public override int WarmupPeriod(ref float[] afMaxParm)
        {
            //return the maximum lookback period
            return (System.Math.Max((int)Math.Round(get_ParameterValue(0)), (int)Math.Round(get_ParameterValue(1))));
        }

        public override void CreateSignals(int lStartRec, int lEndRec, CNSDPBase oDP,
        CSignalsBase oSignals, CIndicatorLibBase oIndicators)
        {
            // oPlot is null here, and RunSignals never reads oPlot, so this is harmless.
            RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, null, false);
        }

        public override void CreatePlot(CNSDPBase oDP, CSignalsBase oSignals,
        CIndicatorLibBase oIndicators, CSystemPlotBase oPlot)
        {
            RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, true);
        }

        private void RunSignals(int lStartRec, int lEndRec, CNSDPBase oDP, CSignalsBase oSignals,
        CIndicatorLibBase oIndicators, CSystemPlotBase oPlot, bool bPlot)
        {

            int lRecords;
            // Both levels are compared against RSI values, and they are read from mafParamValue
            // without rounding.
            float fltLongLevel = mafParamValue[2];
            float fltShortLevel = mafParamValue[3];

            //get records
            lRecords = lEndRec - lStartRec + 1;

            //verify arguments
            if (lRecords <= 0)
                return;
            if (lEndRec < 0)
                return;
            if (lStartRec < 0)
                return;
            if (lStartRec > lEndRec)
                return;

            float[] afLow = null;
            float[] afHigh = null;
            float[] afRSI = null;
            float[] afData;

            afData = oDP.ArrClose();
            // RSI is computed over every record with a fixed period of 5, whatever the parameters
            // are.
            if (!oIndicators.indRelStrengthIndex(0, oDP.NumRec, ref afData, 5, ref afRSI))
                return;

            //obtain indicator data
            afData = oDP.ArrHigh();
            // afHigh holds the highest high over the rounded period 1 for every record.
            if (!oIndicators.indHighestHigh(0, oDP.NumRec, ref afData, (int)Math.Round(get_ParameterValue(0)), ref afHigh))
                return;

            afData = oDP.ArrHigh();
            // afLow also takes the highest high of the highs array, but over the rounded period 2.
            if (!oIndicators.indHighestHigh(0, oDP.NumRec, ref afData, (int)Math.Round(get_ParameterValue(1)), ref afLow))
                return;

            //enter a long on a new high while RSI is below the long level
            for (int i = Math.Max((int)Math.Round(get_ParameterValue(0)), lStartRec); i <= lEndRec; ++i)
            {
                // The loop starts at period 1 or later, so i - period 1 never goes negative.
                // Example with the defaults at i = 300: afHigh[300] is compared with afLow[295],
                // and a buy also needs RSI below 20. Otherwise, RSI above 85 produces a short
                // sale, so each bar yields at most one signal.
                if (afHigh[i] > afLow[i - (int)Math.Round(get_ParameterValue(0))] && afRSI[i] < fltLongLevel)
                    oSignals.AddSignal(enuSignals.BuySignal, i);
                else if (afRSI[i] > fltShortLevel)
                    oSignals.AddSignal(enuSignals.SellShortSignal, i);
            }
        }
    }
}
