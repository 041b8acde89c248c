/*
 * Computes a relative minimum/maximum stop. A long trade's stop sits a cushion below the lowest
 * low (or close) of a look-back window ending one bar before a given bar, and a short trade's stop
 * sits the cushion above the highest high. GetStop is the single source of that level.
 * CalculateExit walks a trade bar by bar against it, GetPlotInfo turns it into stepped segments
 * for every trade, and CalculateParam inverts it to derive the cushion for a target stop. Each of
 * them first re-derives the entry value from the entry-calculation option, and all read the
 * parameters in the order Periods, Cushion, ATR Periods.
 */
using System;
using System.Drawing;
using Microsoft.VisualBasic;
using CallaRo;
using static CallaRo.INorriVo;
using static RMStop.modStopsUtils;

namespace RMStop
{
    public class CRMStop : CStopBase
    {
        /// <summary>
        /// Registers three parameters through parallel arrays indexed 0 Periods, 1 Cushion, 2 ATR
        /// Periods. Only Cushion and ATR Periods are flagged for optimization; for example, Cushion
        /// steps 0, 0.5, up to 2.
        /// </summary>
        public CRMStop() : base()
        {
            string sDescription = "Goes back in the data until a defined high/low point is detected over a given number of periods back.";
            Color[] aLineColors = new Color[] { Color.Red, Color.DarkGray };
            enuLineStyle[] aLineStyles = new enuLineStyle[] { enuLineStyle.Solid, enuLineStyle.Dot };
            string[] asParamNames = new string[] { "Periods", "Cushion", "ATR Periods" };
            enuParamType[] aParamTypes = new enuParamType[] { enuParamType.Integer, enuParamType.Float, enuParamType.Integer };
            float[] afDefaults = new float[] { 7f, 0f, 14f };
            float[] afOptMin = new float[] { 5f, 0f, 6f };
            float[] afOptMax = new float[] { 14f, 2f, 22f };
            float[] afOptStep = new float[] { 1f, 0.5f, 4f };
            bool[] abOptimize = new bool[] { false, true, true };
            float[] afDisplayMin = new float[] { 5f, 0f, 6f };
            float[] afDisplayMax = new float[] { 14f, 3f, 22f };

            // Passes Points as the starting price unit and EntryPrice as the starting entry
            // option, which mnUnit and mnEntryCalcOption later select on.
            base.InitializeStop(false, true, enuPriceUnit.Points, true, true, false, enuEntryCalcOptions.EntryPrice, false);
            InitializeDescription("Relative Minimum Stop", "Relative Minimum Stop", sDescription, "RM");
            InitializeDisplaySettings(2, null, aLineColors, aLineStyles, null);
            InitializeParameters(3, asParamNames, aParamTypes, afDefaults);
            InitializeParameterDisplaySettings(afDisplayMin, afDisplayMax, null, null, null, null);
            InitializeOptimization(afOptMin, afOptMax, afOptStep, abOptimize);
        }

        public override string Summary
        {
            get
            {
                // Return the summury sting
                string sSummary = null;
                // Only the four listed units produce text; any other unit leaves the summary null.
                switch (mnUnit)
                {
                    case enuPriceUnit.Points:
                        sSummary = "Relative Minimum Stop with a look back of " + Strings.Format(mafParamValue[0], "") + " periods, and a cushion of " + mafParamValue[1].ToString() + " points.";
                        break;
                    case enuPriceUnit.Percent:
                        sSummary = "Relative Minimum Stop with a look back of " + Strings.Format(mafParamValue[0], "") + " periods, and a cushion of " + mafParamValue[1].ToString() + " percent.";
                        break;
                    case enuPriceUnit.ATR:
                        sSummary = "Relative Minimum Stop with a look back of " + Strings.Format(mafParamValue[0], "") + " periods, and a cushion of " + mafParamValue[1].ToString() + " ATR.";
                        break;
                    case enuPriceUnit.Pip:
                        sSummary = "Relative Minimum Stop with a look back of " + Strings.Format(mafParamValue[0], "") + " periods, and a cushion of " + mafParamValue[1].ToString() + " PIP.";
                        break;
                }
                return sSummary;
            }
        }

        public override void CalculateExit(bool bLong, CNSDPBase oDP, CIndicatorLibBase oIndicators, int lEntryRec, float fEntryValue, bool bCloseThruStop, short[] anLongAdvisor, short[] anShortAdvisor, ref TypeExitInfo tExitInfo)
        {
            // The look-back window starts at the bar before entry, so an entry on bar 0 has no
            // history and leaves tExitInfo untouched.
            if (lEntryRec <= 0) return;
            // An ATR cushion needs a positive ATR period count; otherwise nothing is computed.
            if (mafParamValue[2] <= 0f && mnUnit == enuPriceUnit.ATR) return;

            // Replaces the passed entry value according to the option. PriorClose and
            // PriorBarExtreme read bar lEntryRec - 1, which the guard above keeps at 0 or more.
            // For PriorBarExtreme, a long takes the prior low and a short the prior high.
            switch (mnEntryCalcOption)
            {
                case enuEntryCalcOptions.EntryPrice:
                    break;
                case enuEntryCalcOptions.EntryOpen:
                    fEntryValue = oDP.get_Open(lEntryRec);
                    break;
                case enuEntryCalcOptions.PriorClose:
                    fEntryValue = oDP.get_Close(lEntryRec - 1);
                    break;
                case enuEntryCalcOptions.PriorBarExtreme:
                    if (bLong)
                        fEntryValue = oDP.get_Low(lEntryRec - 1);
                    else
                        fEntryValue = oDP.get_High(lEntryRec - 1);
                    break;
            }

            tExitInfo.bActive = true;
            float[] afHigh, afLow;
            float fCushion = 0f;
            // The first level uses only bars before entry. fCushion receives the cushion in price
            // units but is not used further here.
            tExitInfo.fCurrentLossLevel = GetStop(oDP, oIndicators, bLong, lEntryRec, fEntryValue, ref fCushion);
            tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel;

            // With close-through-stop only closes count as a touch, so both arrays point at the
            // close series.
            if (bCloseThruStop)
            {
                afHigh = oDP.ArrClose();
                afLow = oDP.ArrClose();
            }
            else
            {
                afHigh = oDP.ArrHigh();
                afLow = oDP.ArrLow();
            }

            // nExitBar arrives holding the last bar to check. It is overwritten only when the stop
            // is hit; otherwise the caller's exit bar stands.
            int lExitBar = tExitInfo.nExitBar;
            if (bLong)
            {
                for (int lRec = lEntryRec; lRec <= lExitBar; lRec++)
                {
                    // Each bar is tested against the level built on the previous pass, so the
                    // level computed at bar lRec first applies to bar lRec + 1. At lRec =
                    // lEntryRec this is the initial level.
                    tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel;
                    // A low at or below the stop ends a long; for example, a stop of 97.5 and a
                    // low of 97.4 exit on this bar.
                    if (afLow[lRec] <= tExitInfo.fCurrentLossLevel)
                    {
                        tExitInfo.nExitBar = lRec;
                        tExitInfo.nSigExit = enuStops.RelativeMinimum;
                        return;
                    }
                    // GetStop at lRec looks back from lRec - 1. Nothing holds the new level at or
                    // above the previous one, so the stop can fall as well as rise.
                    tExitInfo.fNextLossLevel = GetStop(oDP, oIndicators, bLong, lRec, fEntryValue, ref fCushion);
                }
            }
            else
            {
                for (int lRec = lEntryRec; lRec <= lExitBar; lRec++)
                {
                    tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel;
                    // Mirror of the long case: a high at or above the stop ends a short.
                    if (afHigh[lRec] >= tExitInfo.fCurrentLossLevel)
                    {
                        tExitInfo.nExitBar = lRec;
                        tExitInfo.nSigExit = enuStops.RelativeMinimum;
                        return;
                    }
                    tExitInfo.fNextLossLevel = GetStop(oDP, oIndicators, bLong, lRec, fEntryValue, ref fCushion);
                }
            }
        }

        /// <summary>
        /// Draws every trade's stop segments, as built by GetPlotInfo, across the whole record
        /// range using the configured colors, styles and widths.
        /// </summary>
        public override void Plot(CNSDPBase oDP, CSignalsBase oSignals, CIndicatorLibBase oIndicators, CSystemPlotBase oPlot, short[] anLongAdvisor, short[] anShortAdvisor)
        {
            float[][] afX = null, afY = null;
            short[] anStyleIndex = null;
            int[] anNumPoints = null;
            int nLines = GetPlotInfo(oDP, oSignals, oIndicators, anLongAdvisor, anShortAdvisor, ref afX, ref afY, ref anStyleIndex, ref anNumPoints);
            modStopsUtils.PlotPriceMultiLine(oPlot, 0, oDP.NumRec - 1, afX, afY, anNumPoints, anStyleIndex, nLines, manLineColor, manLineStyle, manLineWidth);
        }

        /// <summary>
        /// Returns the segment count and fills the parallel coordinate and style arrays through the
        /// ref arguments handed on to PlotLine.
        /// </summary>
        public override int GetPlotInfo(CNSDPBase oDP, CSignalsBase oSignals, CIndicatorLibBase oIndicators, short[] anLongAdvisor, short[] anShortAdvisor, ref float[][] afX, ref float[][] afY, ref short[] anStyleIndex, ref int[] anNumPoints)
        {
            int lEntryRec = 0, lExitRec = 0, lNextRec = 0, lSignal = 0;
            float fEntryValue = 0f, fCushion = 0f, fStop, fPrevStop = 0f;
            bool bLong = false, bFound;
            int nLines = 0;

            // No data, or an ATR cushion with no ATR period count, yields no lines.
            if (oDP.NumRec <= 0) return 0;
            if (mafParamValue[2] <= 0f && mnUnit == enuPriceUnit.ATR) return 0;

            // Trades are read in order, each call starting from the previous call's lNextRec. The
            // walk stops at the first missing trade or at one entered on bar 0.
            bFound = oSignals.GetNextTrade(0, ref lEntryRec, ref lExitRec, ref lNextRec, ref lSignal, ref fEntryValue, ref bLong);
            while (bFound && lEntryRec > 0)
            {
                switch (mnEntryCalcOption)
                {
                    case enuEntryCalcOptions.EntryPrice:
                        break;
                    case enuEntryCalcOptions.EntryOpen:
                        fEntryValue = oDP.get_Open(lEntryRec);
                        break;
                    case enuEntryCalcOptions.PriorClose:
                        fEntryValue = oDP.get_Close(lEntryRec - 1);
                        break;
                    case enuEntryCalcOptions.PriorBarExtreme:
                        if (bLong)
                            fEntryValue = oDP.get_Low(lEntryRec - 1);
                        else
                            fEntryValue = oDP.get_High(lEntryRec - 1);
                        break;
                }

                // Seeds fStop with the entry level, so the first loop pass, which rebuilds the
                // same level, draws nothing yet.
                fStop = GetStop(oDP, oIndicators, bLong, lEntryRec, fEntryValue, ref fCushion);
                int lLineStart = lEntryRec;
                for (int lRec = lEntryRec; lRec <= lExitRec; lRec++)
                {
                    fPrevStop = fStop;
                    fStop = GetStop(oDP, oIndicators, bLong, lRec, fEntryValue, ref fCushion);
                    // A change closes the current horizontal segment at the old level up to this
                    // bar. For example, 97.5 from entry through entry+3 and then 98 gives a solid
                    // line from entry to entry+4 at 97.5 and a dotted riser at entry+4 from 97.5
                    // to 98.
                    if (fPrevStop != fStop)
                    {
                        modStopsUtils.PlotLine(lLineStart, fPrevStop, lRec, fPrevStop, 0, ref afX, ref afY, ref anNumPoints, ref anStyleIndex, ref nLines);
                        // No riser is drawn on the exit bar; the horizontal segment just drawn
                        // already reaches it.
                        if (lRec != lExitRec)
                        {
                            modStopsUtils.PlotLine(lRec, fPrevStop, lRec, fStop, 1, ref afX, ref afY, ref anNumPoints, ref anStyleIndex, ref nLines);
                            lLineStart = lRec;
                            // Resetting fPrevStop marks the new level as open, so the check after
                            // the loop draws its tail.
                            fPrevStop = fStop;
                        }
                    }
                }
                // Draws the last open level out to the exit bar. When the level changed on the
                // exit bar itself the two values differ and this is skipped.
                if (fPrevStop == fStop)
                    modStopsUtils.PlotLine(lLineStart, fStop, lExitRec, fStop, 0, ref afX, ref afY, ref anNumPoints, ref anStyleIndex, ref nLines);

                bFound = oSignals.GetNextTrade(lNextRec, ref lEntryRec, ref lExitRec, ref lNextRec, ref lSignal, ref fEntryValue, ref bLong);
            }
            return nLines;
        }

        /// <summary>
        /// Inverts GetStop: given a target stop fStopLevel at lEndRec, writes into the Cushion
        /// parameter the distance from the look-back extreme, expressed in the current unit.
        /// </summary>
        public override void CalculateParam(float fEntryValue, ref float fStopLevel, CNSDPBase oDP, CIndicatorLibBase oIndicators, int lEntryRec, int lEndRec, bool bLong)
        {
            if (lEntryRec <= 0) return;
            // A zero or negative target is ignored and the Cushion parameter keeps its value.
            if (fStopLevel <= 0f) return;
            if (mafParamValue[2] <= 0f && mnUnit == enuPriceUnit.ATR) return;

            switch (mnEntryCalcOption)
            {
                case enuEntryCalcOptions.EntryPrice:
                    break;
                case enuEntryCalcOptions.EntryOpen:
                    fEntryValue = oDP.get_Open(lEntryRec);
                    break;
                case enuEntryCalcOptions.PriorClose:
                    fEntryValue = oDP.get_Close(lEntryRec - 1);
                    break;
                case enuEntryCalcOptions.PriorBarExtreme:
                    if (bLong)
                        fEntryValue = oDP.get_Low(lEntryRec - 1);
                    else
                        fEntryValue = oDP.get_High(lEntryRec - 1);
                    break;
            }

            float fLevel, fDistance, fCushion = 0f;
            // GetStop subtracts (long) or adds (short) the cushion; adding it back here leaves the
            // extreme as rounded by RoundLevel.
            fLevel = GetStop(oDP, oIndicators, bLong, lEndRec, fEntryValue, ref fCushion);
            fLevel += bLong ? fCushion : -fCushion;
            // Positive when the target lies beyond the extreme on the loss side; for example, a
            // long with extreme 100 and target 97 gives 3.
            fDistance = bLong ? fLevel - fStopLevel : fStopLevel - fLevel;

            // Unit conversion mirrors GetStop. For example, Percent with distance 3 and entry
            // value 105 sets Cushion to about 2.857. Pip applies only to Forex symbols; other
            // symbols fall through to raw points.
            if (mnUnit == enuPriceUnit.ATR)
            {
                // Uses the ATR at lEndRec - 1 with the same period count GetStop uses. If that ATR
                // is out of range or not positive, Cushion keeps its old value rather than using
                // GetStop's fallback.
                float fATR = oDP.get_ATREx(lEndRec - 1, (int)Math.Round(mafParamValue[2]));
                if (fATR > -1e38f && fATR < 1e38f && fATR > 0f) mafParamValue[1] = fDistance / fATR;
            }
            else if (mnUnit == enuPriceUnit.Percent)
                mafParamValue[1] = 100f * fDistance / fEntryValue;
            else if (mnUnit == enuPriceUnit.Pip && oDP.SymbolType == enuSymbolType.Forex)
                mafParamValue[1] = fDistance / (float)oDP.ProfitData.Pip;
            else
                mafParamValue[1] = fDistance;
        }

        /// <summary>
        /// Builds the stop for a trade as of bar lEntryRec from the bars before it, and returns the
        /// cushion in price units through fCushion.
        /// </summary>
        private float GetStop(INSDP oDP, INSIndicatorLib oIndicators, bool bLong, int lEntryRec, float fEntryValue, ref float fCushion)
        {
            int nPeriods = (int)Math.Round(mafParamValue[0]);
            float[] afLow = null, afHigh = null;
            float fLowest = 0f, fHighest = 0f, fExtreme, fATR;
            int lPrevRec = lEntryRec - 1;

            // Shortens the window near the start of data so the loop never reads below bar 0; for
            // example, bar 5 with 7 periods gives lPrevRec 4 and a window of bars 4 down to 0.
            if (lPrevRec - nPeriods <= 0) nPeriods = lPrevRec;

            // mbUseClosePrice swaps lows or highs for closes, and only the array for the trade's
            // side is loaded.
            if (bLong && !mbUseClosePrice)
                afLow = oDP.ArrLow;
            else if (!bLong && !mbUseClosePrice)
                afHigh = oDP.ArrHigh;
            else
            {
                if (bLong) afLow = oDP.ArrClose;
                if (!bLong) afHigh = oDP.ArrClose;
            }

            if (bLong) fLowest = afLow[lPrevRec];
            if (!bLong) fHighest = afHigh[lPrevRec];

            // The window is inclusive and spans nPeriods + 1 bars: with 7 periods and lEntryRec 20
            // it covers bars 19 down to 12.
            for (int lRec = lPrevRec; lRec >= lPrevRec - nPeriods; lRec--)
            {
                if (bLong)
                {
                    if (afLow[lRec] < fLowest) fLowest = afLow[lRec];
                }
                else
                {
                    if (afHigh[lRec] > fHighest) fHighest = afHigh[lRec];
                }
            }

            fExtreme = bLong ? fLowest : fHighest;

            // The ATR cushion uses the ATR at the bar before lEntryRec. An out-of-range or
            // non-positive ATR falls back to 1 percent of the entry value.
            if (mnUnit == enuPriceUnit.ATR)
            {
                fATR = oDP.get_ATREx(lEntryRec - 1, (int)Math.Round(mafParamValue[2]));
                if (fATR > -1e38f && fATR < 1e38f && fATR > 0f)
                    fCushion = mafParamValue[1] * fATR;
                else
                    fCushion = fEntryValue * 0.01f;
            }
            else if (mnUnit == enuPriceUnit.Percent)
                fCushion = fEntryValue * mafParamValue[1] / 100f;
            else if (mnUnit == enuPriceUnit.Pip && oDP.SymbolType == enuSymbolType.Forex)
                fCushion = mafParamValue[1] * (float)oDP.ProfitData.Pip;
            else
                fCushion = mafParamValue[1];

            // Long stops sit below the extreme and short stops above it; for example, a long with
            // lowest 98.5 and cushion 1 gives 97.5 before RoundLevel applies the tick size.
            return RoundLevel(fExtreme + (bLong ? -fCushion : fCushion), oDP.TickSize);
        }

        /// <summary>
        /// Reports true only for index 1, Cushion, which is also the only parameter CalculateParam
        /// writes.
        /// </summary>
        public override bool this[int nParamIndex]
        {
            get { return nParamIndex == 1; }
        }
    }
}
