/*
 * Defines an RSI stop with two user parameters, a period and a level. CalculateExit rounds the
 * period and computes RSI from closes only up to the incoming exit bar. It then scans from the
 * entry bar: a long exits at the first bar whose RSI is above 100 minus the level, and a short
 * exits at the first bar whose RSI is below the level. The constructor declares defaults, display
 * ranges and optimization ranges in matching two-element arrays and passes them to the Initialize
 * calls.
 */
using CallaRo;
using System;
using System.Drawing;

namespace QUATEVEX
{
    public class CStopT3S2 : CStopBase
    {
        public CStopT3S2()
        {
            string sDescription = "Signals an exit for the S2 strategy";
            string[] asSignals = new string[0];
            Color[] aclSignals = new Color[0];
            enuLineStyle[] aeSignalStyle = new enuLineStyle[0];
            short[] anSignalSize = new short[0];
            // Index 0 is the period and index 1 is the RSI level. Every array below uses the same
            // indexing, so adding a parameter means extending all of them together.
            string[] asParameterDescText = new[]
            {
            "Periods",
            "Offset"
            };
            // The second parameter's type code is the enum's default value.
            enuParamType[] anParameterTypeCodes = new[]
            {
            enuParamType.Integer,
            default(enuParamType)
            };
            // With the defaults, period 2 and level 30, a long exits above RSI 70 and a short
            // exits below RSI 30.
            float[] mafDefaultParameterValue = new[]
            {
            2.0f,
            30.0f
            };
            float[] mafParameterMinimum = new[]
            {
            1.0f,
            0.0f
            };
            float[] mafParameterMaximum = new[]
            {
            100.0f,
            100.0f
            };
            float[] mafOptimizeStepFrom = new[]
            {
            1.0f,
            0.0f
            };
            float[] mafOptimizeStepTo = new[]
            {
            100.0f,
            100.0f
            };
            float[] mafOptimizeStepStd = new[]
            {
            1.0f,
            1.0f
            };
            bool[] mabParameterSkipValue = new[]
            {
            false,
            false
            };
            bool[] mabOptimizeSelected = new[]
            {
            false,
            false
            };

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
                sShortName: "T3 S2-Stop",
                sName: "T3 S2-Stop",
                sDescription: sDescription,
                sAbbreviation: "T3S2");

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

        public override void CalculateExit(
            bool bLong, CNSDPBase oDP, CIndicatorLibBase oIndicators,
            int lEntryRec, float fEntryPrice,
                bool bCloseThruStop, short[] anLongAdvisor,
                short[] anShortAdvisor, ref INorriVo.TypeExitInfo tExitInfo)
        {
            // Math.Round rounds to even, so a stored 2.5 gives 2 and 3.5 gives 4.
            int nPeriods = (int)Math.Round(mafParamValue[0]);
            float fRSILevel = mafParamValue[1];

            // Leaves tExitInfo unchanged when the bar count does not exceed the period.
            if (oDP.NumRec <= nPeriods)
            {
                return;
            }

            if (lEntryRec <= 0)
            {
                return;
            }

            // Catches a period that rounds below 1, such as a stored 0.4.
            if (nPeriods < 1)
            {
                return;
            }

            float[] afRSI = null;
            float[] afClose = oDP.ArrClose();

            // Limits the RSI input to nExitBar + 1 bars, which is all the scan reads. With 500
            // bars and exit bar 120, RSI is computed for bars 0 to 120 only.
            int nRecordsAvailable = oDP.NumRec;
            if (tExitInfo.nExitBar + 1 < nRecordsAvailable)
            {
                nRecordsAvailable = tExitInfo.nExitBar + 1;
            }

            // The period is rounded again from the same parameter, so it matches nPeriods. If the
            // calculation fails, the method returns before bActive is set.
            if (!oIndicators.indRelStrengthIndex(0, nRecordsAvailable, ref afClose,
                    (int)Math.Round(mafParamValue[0]), ref afRSI))
            {
                return;
            }

            // The scan cannot start before the period: an entry at bar 1 with period 2 starts at
            // bar 2.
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
                    // With level 30 the long threshold is 70. A level of 50 puts the long and
                    // short thresholds both at 50.
                    if (afRSI[lRec] > 100.0f - fRSILevel)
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
                    if (afRSI[lRec] < fRSILevel)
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
                return "T3S2 Stop";
            }
        }

        #endregion
    }
}
