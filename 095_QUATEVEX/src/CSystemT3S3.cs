/*
 * Produces long signals when a cumulative 2-bar RSI is under 15 while the close is below its 5-bar
 * exponential average. RunSignals is reached from CreateSignals with the caller's range or from
 * CreatePlot with the whole series. It builds the EMA with the indicator library and the
 * cumulative RSI with indCumRSI, then tests each bar after the warm-up. indCumRSI computes a
 * smoothed RSI itself, averages it over two bars with the library's simple moving average, and
 * scales that average back into a sum.
 */
using CallaRo;
using System.Drawing;

namespace QUATEVEX
{
    public class CSystemT3S3 : CSystemBase
    {
        /// <summary>
        /// RSI period used for the smoothing inside indCumRSI.
        /// </summary>
        private int mnPeriodsCumRSI = 2;
        /// <summary>
        /// Number of recent RSI values that are summed into the cumulative value.
        /// </summary>
        private int mnPeriodsCumRSIAvg = 2;
        /// <summary>
        /// EMA period used for the close-below-average filter.
        /// </summary>
        private int mnPeriodsEMA = 5;
        
        public CSystemT3S3()
        {
            string sDescription = "System generates T3S3 signals";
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
                sShortName: "T3 S3",
                sName: "T3S3",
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
        /// Returns the larger of the EMA period and the two RSI periods added together: max(5, 2 +
        /// 2) = 5. afMaxParm is not read.
        /// </summary>
        public override int WarmupPeriod(ref float[] afMaxParm)
        {
            if (mnPeriodsEMA > mnPeriodsCumRSI + mnPeriodsCumRSIAvg)
            {
                return mnPeriodsEMA;
            }
            else
            {
                return mnPeriodsCumRSI + mnPeriodsCumRSIAvg;
            }
        }

        public override void CreateSignals(
            int lStartRec, int lEndRec, CNSDPBase oDP, CSignalsBase oSignals,
            CIndicatorLibBase oIndicators)
        {

            RunSignals(lStartRec: lStartRec, lEndRec: lEndRec, oDP: oDP,
            oSignals: oSignals, oIndicators: oIndicators, oPlot: null, bPlot: false);
        }

        public override void CreatePlot(
            CNSDPBase oDP, CSignalsBase oSignals,
            CIndicatorLibBase oIndicators, CSystemPlotBase oPlot)
        {

            RunSignals(lStartRec: 0, lEndRec: oDP.NumRec - 1, oDP: oDP, oSignals: oSignals,
            oIndicators: oIndicators, oPlot: oPlot, bPlot: true);
        }

        private void RunSignals(
            int lStartRec, int lEndRec, CNSDPBase oDP,
            CSignalsBase oSignals, CIndicatorLibBase oIndicators,
            CSystemPlotBase oPlot, bool bPlot)
        {
            float[] afCumRSI = null;
            float[] afEMA = null;
            float[] afClose;

            // The count is inclusive: bars 0 to 99 give 100. All three periods must be at least 1.
            int nNumRecToProcess = lEndRec - lStartRec + 1;
            if (nNumRecToProcess <= 0 | mnPeriodsCumRSI < 1 | mnPeriodsCumRSIAvg < 1 | mnPeriodsEMA < 1)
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
            // Both indicators are computed from bar 0 to lEndRec, so bars before lStartRec are
            // part of their input.
            if (!oIndicators.indExpMovAvg(0, lStartRec + nNumRecToProcess, ref afClose, mnPeriodsEMA,
                ref afEMA))
            {
                return;
            }

            if (!indCumRSI(oIndicators, 0, lStartRec + nNumRecToProcess, afClose, mnPeriodsCumRSI,
            mnPeriodsCumRSIAvg, ref afCumRSI))
            {
                return;
            }

            // WarmupPeriod takes the array by ref, so it is read from ArrParameterValue and
            // assigned back after the call.
            float[] afParamValues = this.ArrParameterValue;
            int nWarmup = this.WarmupPeriod(ref afParamValues);
            this.ArrParameterValue = afParamValues;

            int lRec;
            // The first tested bar is lStartRec + warm-up - 1, which is bar 4 for a range starting
            // at 0.
            for (lRec = lStartRec + nWarmup - 1; lRec <= lEndRec; lRec++)
            {
                // Both tests are evaluated with the non-short-circuit &. If the RSI values 6 and 8
                // sum to 14, which is under 15, a close below the EMA on that bar gives a signal.
                if (afCumRSI[lRec] < 15.0f & afClose[lRec] < afEMA[lRec])
                {
                    // Draw opportunity signal
                    oSignals.AddSignalToPlot(enuSignals.LONG_SIGNAL, lRec,
                        afClose[lRec], enuPCDChartZone.TOP);
                }
            }

            if (bPlot)
            {

            }
        }

        /// <summary>
        /// Fills afCumRSI for bars 0 to nStartRec + nNumRec - 1. It returns false on a bad range, a
        /// period above the last bar index, or a failed average. The RSI part works like indStdRSI
        /// in CSystemT3S2: index 0 stays 0, and the ratio carries over while the down average is 0.
        /// </summary>
        private static bool indCumRSI(
            CIndicatorLibBase oIndicators,
            int nStartRec, int nNumRec, float[] afClose,
            int nPeriods, int nPeriodsCum, 
            ref float[] afCumRSI)
        {
            float[] afRSI;
            float fDiff;
            float fPriceUp;
            float fPriceDwn;
            float fAverageUp = default;
            float fAverageDwn = default;
            float fRelStrength = default;
            int nRec;

            if (nNumRec <= 0)
            {
                return false;
            }
            if (nStartRec + nNumRec - 1 < 0)
            {
                return false;
            }

            if (nStartRec + nNumRec > afClose.Length)
            {
                return false;
            }

            if (nPeriods > nStartRec + nNumRec - 1 || nPeriods <= 0)
            {
                return false;
            }

            afRSI = new float[nStartRec + nNumRec];
            // Allocated here, then passed by ref to indSimpleMovAvg; the scaling loop works on
            // whatever array that call leaves in it.
            afCumRSI = new float[nStartRec + nNumRec];

            for (nRec = 1; nRec <= nStartRec + nNumRec - 1; nRec++)
            {
                fDiff = afClose[nRec] - afClose[nRec - 1];
                fPriceUp = fDiff > 0.0f ? fDiff : 0.0f;
                fPriceDwn = fDiff < 0.0f ? -fDiff : 0.0f;
                fAverageUp = (fAverageUp * (nPeriods - 1) + fPriceUp) / nPeriods;
                fAverageDwn = (fAverageDwn * (nPeriods - 1) + fPriceDwn) / nPeriods;

                if (!(fAverageDwn == 0.0f))
                {
                    fRelStrength = fAverageUp / fAverageDwn;
                }

                afRSI[nRec] = 100.0f - 100.0f / (1.0f + fRelStrength);
            }

            // A simple average over nPeriodsCum bars: with period 2 and RSI values 6 then 8, the
            // average is 7.
            if (!oIndicators.indSimpleMovAvg(0, nStartRec + nNumRec, ref afRSI, nPeriodsCum, ref afCumRSI))
            {
                return false;
            }

            int nArrayRec;
            var loopTo2 = nStartRec + nNumRec - 1;
            for (nArrayRec = 0; nArrayRec <= loopTo2; nArrayRec++)
            {
                // Multiplying by the period turns the average into a sum: 7 × 2 = 14, which is
                // what RunSignals compares with 15.
                afCumRSI[nArrayRec] = afCumRSI[nArrayRec] * nPeriodsCum;
            }

            return true;
        }
    }
}
