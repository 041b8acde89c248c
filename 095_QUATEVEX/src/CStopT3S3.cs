/*
 * Defines a stop with no user parameters that closes a trade on a fixed 2-bar RSI. A long exits at
 * the first bar from entry whose RSI is above 65, and a short at the first bar below 35.
 * CalculateExit computes RSI from closes only up to the incoming exit bar. It then scans forward
 * from the entry bar and shortens tExitInfo.nExitBar to the first matching bar. The constructor
 * registers empty parameter, signal and optimization arrays.
 */
using CallaRo;
using System.Drawing;

namespace QUATEVEX
{
    public class CStopT3S3 : CStopBase
    {
        public CStopT3S3()
        {
            string sDescription = "Signals an exit for the S3 strategy";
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
            float[] mafOptimizeStepStd = new float[0];
            bool[] mabParameterSkipValue = new bool[0];
            bool[] mabOptimizeSelected = new bool[0];

            InitializeStop(
                bUseClosePrice: false,
                bStopLossType: true,
                nUnit: enuPriceUnit.PointValue,
                bUseCalcOption: false,
                bPriceBased: false,
                bUseActiveOption: false,
                nEntryCalcOption: INorriVo.enuEntryCalcOptions.AveragePrice,
                bHasThreshold: false);

            InitializeDescription(
                sShortName: "T3 S3-Stop",
                sName: "T3 S3-Stop",
                sDescription: sDescription,
                sAbbreviation: "T3S3");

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
                afMaxDisplayValue: mafParameterMaximum,
                abParamUsesUnit: mabParameterSkipValue);

            InitializeOptimization(
                afParamMinValue: mafOptimizeStepFrom,
                afParamMaxValue: mafOptimizeStepTo,
                afParamIncValue: mafOptimizeStepStd,
                abParamOptimized: mabOptimizeSelected);
        }

        /// <summary>
        /// nExitBar must hold the last allowed bar on entry, because it both bounds the scan and
        /// limits the RSI input. When no bar passes its level, the exit bar stays as given but
        /// bActive is still set.
        /// </summary>
        public override void CalculateExit(
            bool bLong, CNSDPBase oDP, CIndicatorLibBase oIndicators,
            int lEntryRec, float fEntryPrice,
                bool bCloseThruStop, short[] anLongAdvisor,
                short[] anShortAdvisor, ref INorriVo.TypeExitInfo tExitInfo)
        {
            // Because the period is fixed at 2, the bar-count check below needs at least 3 bars to
            // continue.
            int nPeriods = 2;

            if (oDP.NumRec <= nPeriods)
            {
                return;
            }

            // An entry at bar 0 or earlier returns without marking the stop active.
            if (lEntryRec <= 0)
            {
                return;
            }

            if (nPeriods < 1)
            {
                return;
            }

            float[] afRSI = null;
            float[] afClose = oDP.ArrClose();

            // Limits the RSI input to the bars the scan can reach: for 300 bars and exit bar 40,
            // only 41 bars are passed.
            int nRecordsAvailable = oDP.NumRec;
            if (tExitInfo.nExitBar + 1 < nRecordsAvailable)
            {
                nRecordsAvailable = tExitInfo.nExitBar + 1;
            }

            // If the calculation fails, tExitInfo is left untouched.
            if (!oIndicators.indRelStrengthIndex(0, nRecordsAvailable, ref afClose,
                    nPeriods, ref afRSI))
            {
                return;
            }

            // An entry before bar 2 is moved to bar 2, so an entry at bar 1 starts scanning at bar
            // 2.
            if (lEntryRec < nPeriods)
            {
                lEntryRec = nPeriods;
            }

            tExitInfo.bActive = true;

            if (bLong)
            {
                int lRec;
                for (lRec = lEntryRec; lRec <= tExitInfo.nExitBar; lRec++)
                {
                    // RSI must be strictly above 65, so a value of exactly 65.0 does not trigger
                    // an exit.
                    if (afRSI[lRec] > 65.0f)
                    {
                        tExitInfo.nExitBar = lRec;
                        tExitInfo.nSigExit = enuStops.enuStopUserDefined;
                        break;
                    }
                }
            }
            else
            {
                int lRec;
                for (lRec = lEntryRec; lRec <= tExitInfo.nExitBar; lRec++)
                {
                    // Short positions close on the first bar whose RSI is below 35, the mirror of
                    // the long level.
                    if (afRSI[lRec] < 35.0f)
                    {
                        tExitInfo.nExitBar = lRec;
                        tExitInfo.nSigExit = enuStops.enuStopUserDefined;
                        break;
                    }
                }
            }
        }

        #region Plot

        public override void Plot(
            CNSDPBase oDP,
            CSignalsBase oSignals,
            CIndicatorLibBase oIndicators, CSystemPlotBase oPlot, short[] anLongAdvisor,
                short[] anShortAdvisor)
        {

        }

        public override string Summary
        {
            get
            {
                return "T3S3 Stop";
            }
        }

        #endregion
    }
}
