/*
 * Produces long signals when a 2-bar RSI, computed by the class's own indStdRSI, has fallen on
 * three bars in a row from a level below 60 and then crosses under 10. CreateSignals and
 * CreatePlot both call RunSignals with a bar range. RunSignals validates the range, builds RSI
 * over bars 0 to the end bar, and tests each bar with three bars of look-back. indStdRSI smooths
 * up and down moves with running averages and fills one RSI value per bar after bar 0.
 */
using CallaRo;
using System;
using System.Drawing;

namespace QUATEVEX
{
    public class CSystemT3S2 : CSystemBase
    {
        private int mnPeriods = 2;

        public CSystemT3S2()
        {
            string sDescription = "System generates T3S2 signals";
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
                sShortName: "T3 S2",
                sName: "T3S2",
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
        /// Returns the period plus 3, which is 5; afMaxParm is not read.
        /// </summary>
        public override int WarmupPeriod(ref float[] afMaxParm)
        {
            return mnPeriods + 3;
        }

        public override void CreateSignals(
            int lStartRec, int lEndRec, CNSDPBase oDP, CSignalsBase oSignals,
            CIndicatorLibBase oIndicators)
        {
            RunSignals(lStartRec: lStartRec, lEndRec: lEndRec, oDP: oDP, oSignals: oSignals,
            oIndicators:  oIndicators, oPlot: null, bPlot: false);
        }

        public override void CreatePlot(CNSDPBase oDP, CSignalsBase oSignals, CIndicatorLibBase oIndicators, CSystemPlotBase oPlot)
        {
            RunSignals(lStartRec: 0, lEndRec: oDP.NumRec - 1, oDP: oDP, oSignals: oSignals, oIndicators: oIndicators, oPlot: oPlot,
            bPlot: true);
        }

        private void RunSignals(
            int lStartRec, int lEndRec, CNSDPBase oDP, CSignalsBase oSignals,
            CIndicatorLibBase oIndicators, CSystemPlotBase oPlot, bool bPlot) 
        {
            float[] afRSI = null;
            float[] afClose;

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
            // The RSI array covers bars 0 to lEndRec. The call fails when lEndRec is below the
            // period, for example a range ending at bar 1.
            if (!indStdRSI(lStartRec, nNumRecToProcess, afClose, mnPeriods, ref afRSI))
            {
                return;
            }

            int lRec;
            // Starts no earlier than bar 3 so that lRec - 3 stays in range: lStartRec 0 starts at
            // bar 3, and lStartRec 10 starts at bar 11.
            for (lRec = Math.Max(lStartRec + mnPeriods - 1, 3); lRec <= lEndRec; lRec++)
            {
                // RSI 55, 40, 20, 8 fires: each value is lower than the one before, 55 is under
                // 60, and the last step crosses from 20 to below 10. RSI 55, 40, 9, 8 does not
                // fire, because the previous bar is already below 10.
                if (
                    afRSI[lRec] < afRSI[lRec - 1]
                    && afRSI[lRec - 1] < afRSI[lRec - 2]
                    && afRSI[lRec - 2] < afRSI[lRec - 3]
                    && afRSI[lRec - 3] < 60.0f
                    && afRSI[lRec] < 10.0f
                    && afRSI[lRec - 1] >= 10.0f
                )
                {
                    // Plot opportunity signal
                    oSignals.AddSignalToPlot(enuSignals.LONG_SIGNAL, lRec, afClose[lRec],
                        enuPCDChartZone.TOP);
                }
            }

            if (bPlot)
            {

            }
        }

        /// <summary>
        /// Runs over every bar from 1 to nStartRec + nNumRec - 1, not only from nStartRec, and
        /// leaves index 0 at 0. It returns false for a non-positive count, a range past the end of
        /// afClose, or a period larger than the last bar index.
        /// </summary>
        private static bool indStdRSI(
            int nStartRec, int nNumRec, float[] afClose, int nPeriods,
        ref float[] afStdRSI)
        {
            float fDiff;
            float fPriceUp;
            float fPriceDwn;
            float fAverageUp = default;
            float fAverageDwn = default;
            float fRelStrength = default;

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

            if ((nPeriods > nStartRec + nNumRec - 1) | nPeriods <= 0)
            {
                return false;
            }

            afStdRSI = new float[nStartRec + nNumRec];
            
            int nRec;
            for (nRec = 1; nRec <= nStartRec + nNumRec - 1; nRec++)
            {
                fDiff = afClose[nRec] - afClose[nRec - 1];
                fPriceUp = fDiff > 0.0f ? fDiff : 0.0f;
                fPriceDwn = fDiff < 0.0f ? -fDiff : 0.0f;
                // Running averages weighted by 1/nPeriods, both seeded at 0. With period 2 and
                // closes 10, 12, 11: bar 1 gives up 1, down 0 and RSI 0; bar 2 gives up 0.5, down
                // 0.5, ratio 1 and RSI 50.
                fAverageUp = (fAverageUp * (nPeriods - 1) + fPriceUp) / nPeriods;
                fAverageDwn = (fAverageDwn * (nPeriods - 1) + fPriceDwn) / nPeriods;

                // When the down average is 0, the ratio keeps its last value, which is 0 until the
                // first down move. The division therefore never sees a zero divisor.
                if (!(fAverageDwn == 0.0f))
                {
                    fRelStrength = fAverageUp / fAverageDwn;
                }

                afStdRSI[nRec] = 100.0f - 100.0f / (1.0f + fRelStrength);
            }

            return true;

        }
    }
}
