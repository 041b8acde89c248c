/*
 * Produces long signals on bars where a 5-bar RSI of the close falls below 10. CreateSignals
 * passes the caller's bar range to RunSignals, and CreatePlot passes the whole series. RunSignals
 * checks the range and computes RSI for bars 0 through the end bar with the indicator library. It
 * then adds a signal at the close price for each qualifying bar. No parameters are exposed; the
 * period is held in a field.
 */
using CallaRo;
using System.Drawing;
namespace QUATEVEX
{
    public class CSystemT3S1 : CSystemBase
    {
        /// <summary>
        /// Fixed RSI period, also returned as the warm-up length.
        /// </summary>
        private int mnPeriods = 5;
        public CSystemT3S1()
        {

            string sDescription = "System generates T3S1 signals";
            string[] asSignals = new string[0];
            Color[] aclSignals = new Color[0];
            enuLineStyle[] aeSignalStyle = new enuLineStyle[0];
            short[] anSignalSize = new short[0];
            string[] asParameterDescText = new string[0];
            enuParamType[] anParameterTypeCodes = new enuParamType[0];
            float[] mafDefaultParameterValue = new float[0];
            float[] mafParameterMinimum = new float[0];
            float[] mafParameterMaximum = new float[0];
            float[] mafOptimizeStepFrom = new float[0];
            float[] mafOptimizeStepTo = new float[0];
            bool[] mabOptimizeSelected = new bool[0];
            float[] mafOptimizeStepStd = new float[0];

            InitializeSystem(enuSystemClass.INDICATOR);
            InitializeDescription(
                sShortName: "T3 S1",
                sName: "T3S1",
                sDescription: sDescription);
            InitializeDisplaySettings(
                aeSignalStyle.Length,
                asSignals,
                aclSignals,
                aeSignalStyle,
                anSignalSize);

            InitializeParameters(
                asParameterDescText.Length,
                asParamName: asParameterDescText,
                anParamType: anParameterTypeCodes,
                afParamFixValue: mafDefaultParameterValue);

            InitializeParameterDisplaySettings(
                afMinDisplayValue: mafParameterMinimum,
                afMaxDisplayValue: mafParameterMaximum);

            InitializeOptimization(
                afParamMinValue: mafOptimizeStepFrom,
                afParamMaxValue: mafOptimizeStepTo,
                afParamIncValue: mafOptimizeStepStd,
                abParamOptimized: mabOptimizeSelected);
        }

        /// <summary>
        /// Ignores afMaxParm and returns 5.
        /// </summary>
        public override int WarmupPeriod(ref float[] afMaxParm)
        {
            return mnPeriods;
        }

        public override void CreateSignals(
            int lStartRec, int lEndRec, CNSDPBase oDP, CSignalsBase oSignals,
            CIndicatorLibBase oIndicators)
        {
            RunSignals(lStartRec: lStartRec, lEndRec: lEndRec, oDP: oDP, oSignals: oSignals,
            oIndicators: oIndicators, oPlot: null, bPlot: false);
        }

        /// <summary>
        /// Covers bars 0 to NumRec - 1. With an empty series the end bar is -1 and RunSignals
        /// returns at once.
        /// </summary>
        public override void CreatePlot(CNSDPBase oDP, CSignalsBase oSignals, CIndicatorLibBase oIndicators, CSystemPlotBase oPlot)
        {
            RunSignals(lStartRec: 0, lEndRec: oDP.NumRec - 1,  oDP: oDP, oSignals: oSignals, oIndicators: oIndicators, oPlot: oPlot,
            bPlot: true);
        }

        private void RunSignals(
            int lStartRec, int lEndRec, CNSDPBase oDP,
            CSignalsBase oSignals,
            CIndicatorLibBase oIndicators, CSystemPlotBase oPlot, bool bPlot)
        {
            float[] afRSI = null; 
            float[] afClose;

            // The count is inclusive: bars 10 to 14 give 5.
            int nNumRecToProcess = lEndRec - lStartRec + 1;
            if (nNumRecToProcess <= 0 | mnPeriods < 1)
            {
                return;
            }

            if (lEndRec < 0)
            {
                return;
            }

            if (lStartRec < 0)
            {
                return;
            }

            if (lStartRec > lEndRec)
            {
                return;
            }

            afClose = oDP.ArrClose();
            // lStartRec + nNumRecToProcess equals lEndRec + 1, so RSI always covers bars 0 through
            // lEndRec. Values before lStartRec therefore stay part of the input even for a partial
            // range.
            if (!oIndicators.indRelStrengthIndex(0, lStartRec + nNumRecToProcess, 
                ref afClose, mnPeriods, ref afRSI))
            {
                return;
            }

            int lRec;

            // Starts at the RSI's first value, lStartRec plus period; for period 5 and lStartRec 0
            // the first bar tested is 5.
            for (lRec = lStartRec + mnPeriods; lRec <= lEndRec; lRec++)
            {
                // The test is strictly below 10, and every qualifying bar gets its own signal,
                // consecutive ones included.
                if (afRSI[lRec] < 10.0f)
                {
                    // Draw opportunity signal
                    oSignals.AddSignalToPlot(enuSignals.LONG_SIGNAL, lRec, afClose[lRec],
                        enuPCDChartZone.TOP);
                }
            }

            if (bPlot)
            {

            }
        }
    }
}
