using System;
using Microsoft.VisualBasic;
using CallaRo;

namespace NSUltimateIndicatorSuite
{
    // By inheriting CSystemBase class you will now have access to all the methods in the CSystemBase class
    public class CSystemDSTOC : CSystemBase
    {
        /// <summary>
        /// The lowest finite float value.
        /// </summary>
        public const float FLT_FLOOR = -3.4028235E+38f;

        public CSystemDSTOC()
        {
            // Initialize Params
            string sDescription = "This system trades when the Double Stochastics indicator crosses +80 to the downside (short) and +20 to the upside (long).";
            // Initialize line attributes
            System.Drawing.Color[] arrLineColor =
            {
        System.Drawing.Color.DarkGray,
        System.Drawing.Color.Purple
    };
            enuLineStyle[] arrLineStyle =
            {
        enuLineStyle.lsSolid,
        enuLineStyle.lsSolid
    };
            // Names of the parameters that the user must enter to customize the system
            string[] arrParamDescription = new string[] { "Range Periods", "EMA Periods", "Low Level", "High Level" };
            // Type of parameters that the user will enter
            enuParamType[] arrParamType =
            {
        enuParamType.ptSequence,
        enuParamType.ptSequence,
        enuParamType.ptNumber,
        enuParamType.ptNumber
    };
            // What do you want the value of the parameter to default on when the strategy is first loaded
            float[] arrParamDefault =
            {
        5.0f,
        3.0f,
        20.0f,
        80.0f
    };
            float[] arrParamDisplayMin =
            {
        5.0f,
        3.0f,
        5.0f,
        80.0f
    };
            float[] arrParamOptimizeMax =
            {
        21.0f,
        12.0f,
        20.0f,
        95.0f
    };
            float[] arrParamOptimizeStep =
            {
        4.0f,
        0.0f,
        0.0f,
        0.0f
    };
            bool[] arrParamOptimize =
            {
        false,
        false,
        false,
        false
    };
            float[] arrParamDisplayStep =
            {
        3.0f,
        3.0f,
        5.0f,
        60.0f
    };
            float[] arrParamDisplayMax =
            {
        50.0f,
        30.0f,
        40.0f,
        95.0f
    };
            // Registered as a long-only system.
            InitializeSystem(enuSystemClass.Long);
            // Description of system
            InitializeDescription("Double Stochastic Crossover", "DSTO-C", sDescription);
            InitializeDisplaySettings(2, null, arrLineColor, arrLineStyle, null);
            // Intializes the settings for the input parameters
            InitializeParameters((short)arrParamDescription.Length, arrParamDescription, arrParamType, arrParamDefault);
            InitializeParameterDisplaySettings(arrParamDisplayStep, arrParamDisplayMax, null, null, null, null);
            // This is what allows the optimizer to optimize the chosen parameters at the optimize step.
            InitializeOptimization(arrParamDisplayMin, arrParamOptimizeMax, arrParamOptimizeStep, arrParamOptimize);
        }
        // Warmup period lets the program know when to start calculating your formula to give enough room for the formula to process
        public override int WarmupPeriod(ref float[] afMaxParm)
        {
            // Warmup is the sum of the two periods, e.g. 21 + 12 = 33 bars at the optimize
            // maximum.
            return (int)Math.Round(afMaxParm[0]) + (int)Math.Round(afMaxParm[1]);
        }
        // This is called during the CreateSignal search
        public override void CreateSignals(int lStartRec, int lEndRec, CNSDPBase oDP, CSignalsBase oSignals, CIndicatorLibBase oIndicators)
        {
            // Finds signals without plotting.
            RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, null, false);
        }
        // This is called during the CreatePlot function, this is what actually displays the signal arrows and tick marks so you can see your system
        // on the graph. 
        public override void CreatePlot(CNSDPBase oDP, CSignalsBase oSignals, CIndicatorLibBase oIndicators, CSystemPlotBase oPlot)
        {
            // Plots over all records, not just a requested window.
            RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, // plot whole data
            true);
            // plot the signals
        }
        // This function does all the hard work in finding and plotting the signals.
        private void RunSignals(int lStartRec, int lEndRec, CNSDPBase oDP, CSignalsBase oSignals, CIndicatorLibBase oIndicators, CSystemPlotBase oPlot, bool bPlot)
        {
            float[] afIndOut1 = default, afIndOut2 = default;
            int lRecs1 = lEndRec - lStartRec + 1;
            float fLevel1 = mafParamValue[2];
            float flevel2 = mafParamValue[3];
            // Empty or reversed ranges produce nothing.
            if (lRecs1 <= 0)
                return;

            // Ensure valid range parameters
            if (!((int)Math.Round(mafParamValue[0]) > 0))
                return;
            if (!((int)Math.Round(mafParamValue[1]) > 0))
                return;
            // Needs at least range + EMA bars, and the range period must be at least the EMA
            // period, or nothing happens.
            if (lRecs1 < (int)Math.Round(mafParamValue[0]) + (int)Math.Round(mafParamValue[1]) | (int)Math.Round(mafParamValue[0]) < (int)Math.Round(mafParamValue[1]))
                return;

            // Retrieve data vectors from the Double Stochastic indicator
            CIndicatorDoubleStochastic oStochasticIndicator = new CIndicatorDoubleStochastic();
            // A fresh indicator instance is given the rounded periods so its output matches this
            // system's settings.
            oStochasticIndicator.set_ParameterValue(0, (float)(int)Math.Round(mafParamValue[0]));
            oStochasticIndicator.set_ParameterValue(1, (float)(int)Math.Round(mafParamValue[1]));
            bool bStorage = default;
            if (!oStochasticIndicator.GetEntryFilterData(oDP, oIndicators, ref afIndOut1, ref afIndOut2, ref bStorage))
                return;
            // Signals use only the double-smoothed line; the trigger line is just plotted.
            GenerateSignalsSTOC(flevel2, fLevel1, (int)Math.Round(mafParamValue[0]), ref afIndOut1, oSignals, lStartRec, lEndRec);
            if (bPlot)
            {
                // afTicks stays all zero as the scale low while afLevels sets 100 as the high
                // across the plotted range.
                var afTicks = new float[(lEndRec) + 1];
                var afLevels = new float[(lEndRec) + 1];
                for (int lStart = lStartRec, loopTo = lEndRec; lStart <= loopTo; lStart++)
                    afLevels[lStart] = 100.0f;


                float[] afTickPositions = { fLevel1, flevel2 };
                var afTickLabels = new string[2];
                // Tick labels show levels rounded to whole numbers.
                afTickLabels[0] = Strings.Format(fLevel1, "0");
                afTickLabels[1] = Strings.Format(flevel2, "0");
                oPlot.PlotFullScaleCustom(2, ref afTickPositions, ref afTickLabels, ref afTicks, ref afLevels, true, oPlot.get_Palette(enuPCDPalette.White));
                oPlot.PlotFullIndicator(lStartRec, lEndRec, ref afIndOut1, manLineColor[0], manLineStyle[0], manLineWidth[0], ref afTicks, ref afLevels);
                oPlot.PlotFullIndicator(lStartRec, lEndRec, ref afIndOut2, manLineColor[1], manLineStyle[1], manLineWidth[1], ref afTicks, ref afLevels);
                oPlot.PlotFullSignals((CSignalsExBase)oSignals, ref afTicks, ref afLevels);
            }
        }
        // Generate Signals
        private void GenerateSignalsSTOC(float fLevel1, float flevel2, int lKPeriods, ref float[] afData, CSignalsBase oSignals, int lStartRec, int lEndRec)
        {
            int i;
            // Starts at least at bar 1 so i - 1 is valid, and skips the first range window.
            int lStart = Math.Max(1, lStartRec + lKPeriods - 1);
            for (i = lStart; i <= lEndRec; i++)
            {
                // Falling through the first level marks a sell at that level; else rising through
                // the second marks a buy. One bar gets at most one signal.
                if (afData[i] <= fLevel1 && afData[i - 1] > fLevel1)
                    oSignals.AddSignalToPlot(enuSignals.SELL, i, fLevel1, enuPCDChartZone.IndicatorZone);
                else if (afData[i] >= flevel2 && afData[i - 1] < flevel2)
                    oSignals.AddSignalToPlot(enuSignals.BUY, i, flevel2, enuPCDChartZone.IndicatorZone);
            }
        }
    }
}
