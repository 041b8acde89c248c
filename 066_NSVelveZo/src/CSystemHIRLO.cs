/*
 * Generates buy-at-close and sell-short-at-close signals from turns between up bars (close above
 * open) and down bars (close below open). For each record after a warm-up, RunSignals rescans the
 * last n + 1 bars, oldest first. During that scan it keeps the closes of the latest and the
 * previous up-turn (an up bar after a down bar) and down-turn (a down bar after an up bar). A buy
 * is added when the current bar is an up-turn that closes above the previous up-turn. A sell short
 * is added when the current bar is a down-turn that closes below the previous down-turn.
 * CreateSignals uses the requested range, and CreatePlot uses every record.
 */
using System;
using Microsoft.VisualBasic;
using System.Drawing;
using CallaRo;
using Microsoft.VisualBasic.CompilerServices;

namespace NSVelveZo
{
    public class CSystemHIRLO : CSystemBase
    {
        public CSystemHIRLO()
        {
            string sDesc = modLocalize.TL("HIRLO system for VelveZo.");
            Color[] colPlot = { Color.DarkGray, Color.DarkRed, Color.Purple };
            enuLineStyle[] enuStyle = new enuLineStyle[3];
            string[] asParamName = new string[] { "Periods" };
            enuParamType[] aenuParamType = new enuParamType[] { enuParamType.eLong };
            float[] afParamValue = new float[] { 14f };      // Warm up period.
            float[] afOptStart = new float[] { 5f };
            float[] afOptEnd = new float[] { 21f };
            float[] afOptStep = new float[] { 4f };
            bool[] abOptIncrement = new bool[] { false };
            float[] afMin = new float[] { 5f };
            float[] afMax = new float[] { 100f };

            base.InitializeSystem(enuSystemClass.eComplex);
            base.InitializeDescription("Top Gun Higher Low", "HIRLO", sDesc);
            // Three colours are passed with a three-element style array left at its default
            // values.
            base.InitializeDisplaySettings(3, null, colPlot, enuStyle, null);
            base.InitializeParameters(asParamName.Length, asParamName, aenuParamType, afParamValue);
            base.InitializeParameterDisplaySettings(afMin, afMax);
            base.InitializeOptimization(afOptStart, afOptEnd, afOptStep, abOptIncrement);
        }

        public override string AdvisorText
        {  
            get { return "a HIRLO signal"; }
        }

        public override int WarmupPeriod(ref float[] afMaxParm)
        {
            // The warm-up is the largest Periods value, rounded; for example, 100 gives 100 bars.
            return (int)System.Math.Round(afMaxParm[0]);
        }

        public override bool ValidParameters(ref string sErrorDescription)
        {
            // Rounding happens before the test, so 0.6 passes as 1, while 0.4 and 0.5 round to 0
            // and fail.
            if ((int)System.Math.Round(mafParamValue[0]) < 1)
            {
                sErrorDescription = "Periods cannot be less than one (1).";
                return false;
            }

            return true;
        }

        public override void CreateSignals(int lStartRec, int lEndRec, CNSDPBase oDP, CSignalsBase oSignals, CIndicatorLibBase oIndicators)
        {
            RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, null, false);
        }

        public override void CreatePlot(CNSDPBase oDP, CSignalsBase oSignals, CIndicatorLibBase oIndicators, CSystemPlotBase oPlot)
        {
            RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, true);
        }

        private void RunSignals(int nStartRec, int nEndRec, CNSDPBase oDP, CSignalsBase oSignals, CIndicatorLibBase oIndicators, CSystemPlotBase oPlot, bool bPlot)
        {
            int n = (int)System.Math.Round(mafParamValue[0]);
            int CntRecords = nEndRec - nStartRec + 1;
            // Empty ranges, periods below one and negative start records produce no signals.
            if (CntRecords > 0 && n >= 1 && nStartRec >= 0)
            {
                int i, j;
                // These four values are declared outside the outer loop. If a window holds fewer
                // than two turns, they keep values carried over from earlier scans, or their
                // starting value of zero.
                float PreviousHigh = 0f, CurrentHigh = 0f, PreviousLow = 0f, CurrentLow = 0f;
                float[] adClose = oDP.ArrClose();
                float[] adOpen = oDP.ArrOpen();
                
                // Starting at nStartRec + n + 1 keeps the earliest read, i - j - 1 with j = n, at
                // nStartRec. For example, with n = 14 and a start of 0, the first record checked
                // is 15, and the scan reaches back to index 0.
                for (i = nStartRec + n + 1; i <= nEndRec; i++)
                {
                    for (j = n; j >= 0; j += -1)
                    {
                        if (adClose[i - j] < adOpen[i - j] && adClose[i - j - 1] > adOpen[i - j - 1])
                        {
                            // Each newly found turn pushes the former latest close into the
                            // previous slot.
                            PreviousLow = CurrentLow;
                            CurrentLow = adClose[i - j];
                        }

                        if (adClose[i - j] > adOpen[i - j] && adClose[i - j - 1] < adOpen[i - j - 1])
                        {
                            PreviousHigh = CurrentHigh;
                            CurrentHigh = adClose[i - j];
                        }
                    }

                    // The scan ends with j = 0, which is the current bar. So when bar i is an
                    // up-turn, CurrentHigh already equals adClose[i], and the test becomes whether
                    // this close exceeds the previous up-turn close.
                    if (adClose[i] > adOpen[i] && (adClose[i - 1] < adOpen[i - 1]))
                        if (PreviousHigh < CurrentHigh)
                            oSignals.AddSignalToPlot(enuSignals.eBuyAtClose, i, adClose[i]);
                    // This mirrors the buy test: the current down-turn close must be lower than
                    // the previous down-turn close.
                    if (adClose[i] < adOpen[i] && (adClose[i - 1] > adOpen[i - 1]))
                        if (PreviousLow > CurrentLow)
                            oSignals.AddSignalToPlot(enuSignals.eSellShortAtClose, i, adClose[i]);
                }
            }
        }
    }
}
