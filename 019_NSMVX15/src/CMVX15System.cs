/*
 * Generates trading signals from a 6-period RSI of the closing prices. A bar whose RSI is below
 * Long Threshold (default 20) gets BuyAtMarket, and one above Short Threshold (default 80) gets
 * SellAtMarket, both priced at that bar's close on the main chart. CreateSignals covers a given
 * record range, and CreatePlot applies the same rule to every record.
 */
using System;
using System.Linq;

namespace NSMVX15
{
    public class CMVX15System : CallaRo.CSystemBase
    {
        public CMVX15System() : base()
        {
            string[] asParamNames;
            CallaRo.enuParamType[] aParamTypes;
            float[] adParamDefault;
            float[] adParamMin;
            float[] adParamMax;
            float[] adOptimStep;
            bool[] abActive;
            float[] adParamDisplayMin;
            float[] adParamDisplayMax;

            InitializeSystem(CallaRo.enuSystemClass.SignalGenerator);

            InitializeDescription("MVX-15 System", "MVX-15", "MVX-15 System");

            asParamNames = new string[] { "Long Threshold", "Short Threshold" };
            // aParamTypes holds the enum's zero value for both parameters, and the minimums
            // default to 0.
            aParamTypes = new CallaRo.enuParamType[2];
            adParamDefault = new float[] { 20, 80 };
            adParamMin = new float[2];
            adParamMax = new float[] { 100, 100 };
            adOptimStep = new float[] { 10, 10 };
            abActive = new bool[2];
            adParamDisplayMin = new float[2];
            adParamDisplayMax = new float[] { 100, 100 };

            InitializeParameters(asParamNames.Length, asParamNames, aParamTypes, adParamDefault);
            InitializeParameterDisplaySettings(adParamDisplayMin, adParamDisplayMax);
            InitializeOptimization(adParamMin, adParamMax, adOptimStep, abActive);
        }

        /// <summary>
        /// Six bars, matching the RSI period; afMaxParm is not read.
        /// </summary>
        public override int WarmupPeriod(ref float[] afMaxParm)
        {
            return 6;
        }

        public override void CreateSignals(int lStartRec, int lEndRec, CallaRo.CNSDPBase oDP, CallaRo.CSignalsBase oSignals, CallaRo.CIndicatorLibBase oIndicators)
        {
            int i;
            float[] afRSI = null;
            float[] afClose = oDP.ArrClose();
            // RSI is requested from lStartRec for lEndRec - lStartRec + 1 records. If the call
            // fails, no signals are added.
            if (!oIndicators.indRelStrengthIndex(lStartRec, lEndRec - lStartRec + 1, ref afClose, 6, ref afRSI)) return;

            // Bars before index 6 are skipped: with lStartRec 2 the loop starts at 6, and with
            // lStartRec 10 it starts at 10.
            for (i = Math.Max(6, lStartRec); i <= lEndRec; i++)
            {
                // Buy is tested first, so it wins if the thresholds overlap. With the defaults,
                // RSI 15 buys, RSI 85 sells and RSI 50 adds nothing.
                if (afRSI[i] < mafParamValue[0])
                    oSignals.AddSignalToPlot(CallaRo.enuSignals.BuyAtMarket, i, oDP.get_Close(i), CallaRo.enuPCDChartZone.MainChart);
                else if (afRSI[i] > mafParamValue[1])
                    oSignals.AddSignalToPlot(CallaRo.enuSignals.SellAtMarket, i, oDP.get_Close(i), CallaRo.enuPCDChartZone.MainChart);
            }
        }

        public override void CreatePlot(CallaRo.CNSDPBase oDP, CallaRo.CSignalsBase oSignals, CallaRo.CIndicatorLibBase oIndicators, CallaRo.CSystemPlotBase oPlot)
        {
            int i;
            float[] afRSI = null;
            float[] afClose = oDP.ArrClose();
            // Applies the same rule as CreateSignals, but the RSI spans all NumRec records from 0.
            if (!oIndicators.indRelStrengthIndex(0, oDP.NumRec, ref afClose, 6, ref afRSI)) return;

            for (i = 6; i <= oDP.NumRec - 1; i++)
            {
                if (afRSI[i] < mafParamValue[0])
                    oSignals.AddSignalToPlot(CallaRo.enuSignals.BuyAtMarket, i, oDP.get_Close(i), CallaRo.enuPCDChartZone.MainChart);
                else if (afRSI[i] > mafParamValue[1])
                    oSignals.AddSignalToPlot(CallaRo.enuSignals.SellAtMarket, i, oDP.get_Close(i), CallaRo.enuPCDChartZone.MainChart);
            }
        }
    }
}
