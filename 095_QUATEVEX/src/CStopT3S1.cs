/*
 * Defines a stop that ends a trade when the close crosses a 5-bar moving average. A long exits on
 * the first bar whose close is above the average, and a short exits on the first bar whose close
 * is below it. The constructor registers the stop with no parameters, signals or display entries.
 * CalculateExit reads the closes and gets the average through GetMovingAvg. It then scans from the
 * entry bar up to the incoming exit bar, moving that exit bar earlier when it finds a match.
 */
using CallaRo;
using System.Drawing;

namespace QUATEVEX
{
    public class CStopT3S1 : CStopBase
    {
        /// <summary>
        /// All parameter, signal and optimization arrays are empty, so each Initialize call
        /// registers zero entries and every Length passed is 0.
        /// </summary>
        public CStopT3S1()
        {
            string sDescription = "Signals an exit for the S1 strategy";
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

            // Declares a stop-loss type measured in point values, with average entry price and no
            // threshold; CalculateExit in this class reads none of these settings.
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
                sShortName: "T3 S1-Stop",
                sName: "T3 S1-Stop",
                sDescription: sDescription,
                sAbbreviation: "T3S1");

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
        /// tExitInfo.nExitBar must arrive holding the last bar the trade may run to, because it
        /// bounds the scan. It is overwritten with the first crossing bar. If no bar crosses,
        /// nExitBar stays as given but bActive is still set.
        /// </summary>
        public override void CalculateExit(
            bool bLong, CNSDPBase oDP, CIndicatorLibBase oIndicators,
            int lEntryRec, float fEntryPrice,
                bool bCloseThruStop, short[] anLongAdvisor,
                short[]  anShortAdvisor, ref INorriVo.TypeExitInfo tExitInfo)
        {
            // The period is fixed in code and is not exposed as a user parameter.
            int nPeriods = 5;

            // Returns without touching tExitInfo when there are no more bars than the period, for
            // example 5 bars or fewer.
            if (oDP.NumRec <= nPeriods)
            {
                return;
            }

            // An entry at bar 0 or below is ignored and tExitInfo is left unchanged.
            if (lEntryRec <= 0)
            {
                return;
            }

            float[] afMovAvg = null;
            float[] afClose = oDP.ArrClose();

            GetMovingAvg(oDP, nPeriods, ref afMovAvg);

            // The scan cannot start before the period: an entry at bar 2 with period 5 starts
            // scanning at bar 5.
            if (lEntryRec < nPeriods)
            {
                lEntryRec = nPeriods;
            }

            // This is set only after every early return, so an active stop means the scan ran.
            tExitInfo.bActive = true;

            if (bLong)
            {
                int lRec;
                // The upper bound is inclusive, so afClose and afMovAvg must both reach index
                // nExitBar.
                for (lRec = lEntryRec; lRec <= tExitInfo.nExitBar; lRec++)
                {
                    if (afClose[lRec] > afMovAvg[lRec])
                    {
                        // Records the first crossing bar and tags the exit as a user-defined stop.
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
                    if (afClose[lRec] < afMovAvg[lRec])
                    {
                        tExitInfo.nExitBar = lRec;
                        tExitInfo.nSigExit = enuStops.enuStopUserDefined;
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Asks the data provider for a short-term moving-average calculation using the period and
        /// a second fixed setting, then takes the first single-precision series from the result.
        /// oDP must be a COTDPBase at run time, or the cast throws InvalidCastException.
        /// </summary>
        private static void GetMovingAvg(CNSDPBase oDP, int nParam, ref float[] afMovAvg)
        {
            float[] afCalcParams = new float[]
            {
            nParam,
            4.0f
            };
            CCalculationsBase oCalc = ((COTDPBase)oDP).GetDPCalculation(enuDPCalculationType.MOVINGAVG, enuTerm.SHORT_TERM, ref afCalcParams);

            afMovAvg = oCalc.ArraySingleData(0);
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
                return "T3S1 Stop";
            }
        }

        #endregion
    }
}
