using System;
using System.Collections.Generic;
using System.Drawing;
using CallaRo;
using static CallaRo.INorriVo;

namespace NSOptionSupportFive
{
	/// <summary>
	/// Exit stop for option positions that fires once price has covered a set percentage of the
	/// distance from the entry price to the lowest strike (long) or highest strike (short).
	/// </summary>
	public class CStops_MinStrikeLoss : CStopBase
	{

		
		public CStops_MinStrikeLoss()
		{
			
			string sDescriptionLong = modLocalize.TL("Signals an exit when the price moves a given percentage towards the minimum strike price in the option position.");
			Color[] argcolDefColors = new Color[]{Color.Red};				
			string[] argasPlots = new string[] {"Strike Loss"};
			enuLineStyle[] arganPlotLineStyleDefaults = new enuLineStyle[1];
			short[] argalPlotLineWidthDefaults = new short[]{1};

			string[] argasParameterName = new string[] {"Loss Level"};
			enuParamType[] argaeParameterType = new enuParamType[1];
			float[] argafParameterDefaultValue = new float[] {50};
			float[] afParamMinValue = new float[]{10};
			float[] afParamMaxValue = new float[]{100};
			float[] afParamStepValue = new float[]{10};
			bool[] abParamAdjustable = new bool[1];
			float[] afParamDisplayMult = new float[]{1};
			float[] afParamDisplayOffset = new float[]{100};
			bool[] abParamDisplayAsPercent = new bool[]{false};
			
			InitializeStop(false, false, enuPriceUnit.puOption, false, true, false, enuEntryCalcOptions.ecoBasedOnOppositeMarketEntryPrice, false);


			InitializeDescription("Option Min Strike Loss Stop", "Option Min Strike Loss", sDescriptionLong, "OMSL");
			InitializeDisplaySettings(argcolDefColors.Length, argasPlots, argcolDefColors, arganPlotLineStyleDefaults, argalPlotLineWidthDefaults);
			InitializeParameters(argasParameterName.Length, argasParameterName, argaeParameterType, argafParameterDefaultValue);
			InitializeParameterDisplaySettings(afParamDisplayMult, afParamDisplayOffset, abParamDisplayAsPercent);
			InitializeOptimization(afParamMinValue, afParamMaxValue, afParamStepValue, abParamAdjustable);

			

		}

		public override string Summary
		{
			get
			{
				
				return "Option Min Strike Loss Stop with a stop of " + mafParamValue[0].ToString() + " percent.";
			}
		}

		[System.Runtime.CompilerServices.IndexerName("ParamAdjustable")]
		public override bool this[int nParamIndex]
		{
			get
			{
				if (nParamIndex == 0)
				{
					// Parameters, allows changes to be made to the stop parameters
					return true;
					
				}
				else
				{
					return false;
				}
			}
		}


		public override bool PositionBased
		{
			get
			{
				return true;
			}
		}

		/// <summary>
		/// The levels for each bar go into a scratch array that is then thrown away; only tExitInfo
		/// is returned to the caller.
		/// </summary>
		public override void CalculateExit(bool bLong, CNSDPBase oDP, CIndicatorLibBase oIndicators, int lEntryRec, float fEntryValue, bool bCloseThruStop, short[] anLongAdvisor, short[] anShortAdvisor, CPositionInfo[] aoPositions, ref TypeExitInfo tExitInfo)
		{
			float[] arrDummy = new float[oDP.NumRec];

			// Convert positions object to a list
			List<CPositionInfo> argcolPositions = null;
			if (aoPositions != null)
			{
				argcolPositions = new List<CPositionInfo>();
				foreach (CPositionInfo oPos in aoPositions)
					argcolPositions.Add(oPos);
			}

			CalculateExitEx(bLong, oDP, oIndicators, lEntryRec, fEntryValue, bCloseThruStop, anLongAdvisor, anShortAdvisor, argcolPositions, ref tExitInfo, ref arrDummy);
		}


		/// <summary>
		/// afStopLevels must hold at least tExitInfo.nExitBar + 1 entries, because the level for
		/// each bar from lEntryRec up to the exit bar is written into it.
		/// </summary>
		private void CalculateExitEx(bool bLong,
								   CNSDPBase oDP,
								   CIndicatorLibBase oIndicators,
								   int lEntryRec,
								   float fEntryValue,
								   bool bCloseThruStop,
								   short[] anLongAdvisor,
								   short[] anShortAdvisor,
								   List<CPositionInfo> colPositions,
								   ref TypeExitInfo tExitInfo,
								   ref float[] afStopLevels)
		{

			// This is set before any early return, so the stop counts as active even when no level
			// can be worked out.
			tExitInfo.bActive = true;

			
			// No positions
			if (colPositions == null) return;
			if (colPositions.Count <= 0) return;


			// No bar before the entry bar, so the stop cannot be calculated
			if (lEntryRec <= 0) return;

			if (oDP == null) return;

			// Symbol not priced during calculation, so exit
			if (oDP.get_Close(lEntryRec-1) < 0) return;


			// ** Get price arrays
			
			// Prices for intra bar exits
			float[] afOverallHigh;
			float[] afOverallLow;


			// Make intrabar the same as close
			if (bCloseThruStop)
			{
				afOverallHigh = oDP.ArrClose();
				afOverallLow = oDP.ArrClose();
			}
			else
			{
				afOverallHigh = oDP.ArrHigh();
				afOverallLow = oDP.ArrLow();
			}


			// ** Calculate expiry


			float fNextLossLevel;
			int lBarNum;
			
			// Find earliest option expiry, this is when this stop will close
			DateTime expire = oDP.get_Date(oDP.NumRec - 1).AddDays(1);

			// Positions given so check for positions that expire before end of Data
			for (int i = 0; i <= colPositions.Count - 1; i++)
			{
				if (colPositions[i].SymbolType == enuSymbolType.stOption && colPositions[i].Contract != null)
				{
					// Option positions without a Contract are skipped, as in MinStrike.
					if (DateTime.Compare(colPositions[i].Contract.ExpirationDate, expire) < 0)
						expire = colPositions[i].Contract.ExpirationDate;
				}
			}


			// ** Get Principle Option Contract Strike Price from existing holding

			float fMinStrike = 0;

			// Gets min strike price for long positions or max strike price for short positions
			// Returns true if holding contains at least one option
			if (!MinStrike(colPositions, bLong, ref fMinStrike)) return;

			// ** Calculate initial stop

			// Initial stop level is based upon entry price (trade open price)
			float fStopEntryLevel = fEntryValue;


			// Long based
			if (bLong)
				fNextLossLevel = RoundLevel(fStopEntryLevel - (this.mafParamValue[0] / 100.0f) * (fStopEntryLevel - fMinStrike), oDP.TickSize);				
			
			// Short based
			else
				fNextLossLevel = RoundLevel(fStopEntryLevel + (this.mafParamValue[0] / 100.0f) * (fMinStrike - fStopEntryLevel), oDP.TickSize);


			// ** Set Initial Stop Levels

			// Sets initial stop to be used on bar where opening order is filled
			tExitInfo.fNextLossLevel = fNextLossLevel;

			// Set current stop to be the same as the next stop
			tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel;

			// ** Check for signals on subsequent bars until expiry or exit triggered

			lBarNum = tExitInfo.nExitBar;		
			for (int j = lEntryRec; j <= lBarNum; j++)
			{

				// If expiry is less than bar date then exit
				if (DateTime.Compare(oDP.get_Date(j), expire) >= 0) return;


				// Stop is next one
				tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel;


				// Store stop level
				afStopLevels[j] = tExitInfo.fCurrentLossLevel;
				
				// Set direction of stop
				tExitInfo.bDirection = bLong;
				
				// Check for exit
				if (bLong)
				{
					// A long trade exits on a low at or below the stop. With bCloseThruStop only
					// the close is tested.
					if (afOverallLow[j] <= tExitInfo.fCurrentLossLevel)
					{
						tExitInfo.nExitBar = j;
						tExitInfo.nSigExit = enuStops.sgMaxStrikeProfit;

						break;
					}
				}
				else
				{
					if (afOverallHigh[j] >= tExitInfo.fCurrentLossLevel)
					{
						tExitInfo.nExitBar = j;
						tExitInfo.nSigExit = enuStops.sgMaxStrikeProfit;
						break;
					}
				}


				// The stop for the next bar stays at the initial level
				tExitInfo.fNextLossLevel = fNextLossLevel;

			}

		}


		/// <summary>
		/// Back-solves the percentage by inverting the CalculateExit formula. Example: entry 10,
		/// strike 4, level 7 gives (7 - 10) / (4 - 10) * 100 = 50. Division by zero occurs when the
		/// strike equals the entry price.
		/// </summary>
		public override void CalculateParam(float fEntryValue, ref float fStopLevel, CNSDPBase oDP, CIndicatorLibBase oIndicators, int lEntryRec, int lEndRec, bool bLong, CPositionInfo[] aoPositions)		
		{
	






			// ** Convert positions object to a list

			List<CPositionInfo> argcolPositions = null;
			if (aoPositions != null)
			{
				argcolPositions = new List<CPositionInfo>();
				foreach (CPositionInfo oPos in aoPositions)
					argcolPositions.Add(oPos);
			}

			

			// ** Get Principle Option Contract Strike Price from existing holding

			float fStrikeStop = 0;
			// Gets min strike price for long positions or max strike price for short positions
			// Returns true if holding contains at least one option

			if (!MinStrike(argcolPositions, bLong, ref fStrikeStop)) return;


			// Reverse the exact calculation from CalculateExit function

			float fStopEntryLevel = fEntryValue;

			mafParamValue[0] = ((fStopLevel - fStopEntryLevel) / (fStrikeStop - fStopEntryLevel)) * 100.0F;

		}


		public override void Plot(CNSDPBase oDP, CSignalsBase oSignals, CIndicatorLibBase oIndicators, CSystemPlotBase oPlot, short[] anLongAdvisor, short[] anShortAdvisor)
		{
			// ** Declarations

			// Holds position info for any open positions on this symbol
			CPositionInfo[] aoPositions = null;


			// Plotting
			float[][] afX = null;
			float[][] afY = null;
			int[] anNumPoints = null;
			short[] anStyleIndex = null;


			float[] arrStopLevels = new float[oDP.NumRec];

			// Used with trade signal object GetNext
			TypeExitInfo argtExitInfo;
			int argnEntryBar = 0;
			int argnExitBar = 0;
			int argnTradeIndex = 0;
			int argnRange = 0;
			int argnTradeNumber = 0;
			float argfTrade = 0;
			bool argbLongTrade = false;
			


			// Get first trade
			bool blnMoreToGo = oSignals.GetNextTrade(0, ref argnEntryBar, ref argnExitBar, ref argnTradeIndex, ref argnTradeNumber, ref argfTrade, ref argbLongTrade, ref aoPositions);



			// This is declared outside the loop, so a trade with null positions reuses the
			// previous trade's list.
			List<CPositionInfo> colPositions = null; // Convert positions object to a list

			// For each trade signal
			while (blnMoreToGo && argnEntryBar > 0)
			{


				// ** Reset Object

				argtExitInfo = default(TypeExitInfo);

				// Get exit bar index
				argtExitInfo.nExitBar = argnExitBar;


				// ** Convert positions object to a list

				
				if (aoPositions != null)
				{
					colPositions = new List<CPositionInfo>();
					foreach (CPositionInfo oPos in aoPositions)
						colPositions.Add(oPos);
				}


				// Calculate stops
				CalculateExitEx(argbLongTrade, oDP, oIndicators, argnEntryBar, argfTrade, false, anLongAdvisor, anShortAdvisor, colPositions, ref argtExitInfo, ref arrStopLevels);


				// Plot stop levels
				modPlotting.PlotPolyLine(argnEntryBar, argnExitBar, arrStopLevels, 0, ref afX, ref afY, ref anNumPoints, ref anStyleIndex, ref argnRange);
				
				// Get next trade
				blnMoreToGo = oSignals.GetNextTrade(argnTradeIndex, ref argnEntryBar, ref argnExitBar, ref argnTradeIndex, ref argnTradeNumber, ref argfTrade, ref argbLongTrade, ref aoPositions);
					
			}
			
			
			// Plot stops onto plotter
			modPlotting.PlotPriceMultiPolyLine(oPlot, 0, oDP.NumRec - 1, afX, afY, anNumPoints, anStyleIndex, argnRange, manLineColor, manLineStyle, manLineWidth);
			
		}


		
		/// <summary>
		/// Returns the lowest option strike for long trades and the highest for short trades. It
		/// returns false when there are no options with a contract.
		/// </summary>
		private bool MinStrike(List<CPositionInfo> colPositions, bool bLong, ref float fMinStrike)
		{

			// Long positions start from the highest value so the lowest strike is found
			if (bLong) fMinStrike = float.MaxValue;
			
			// No positions to check
			if (colPositions == null) return false;
			
			// For each option on this holding
			bool blnReturnValue = false;
			foreach (CPositionInfo objPos in colPositions)
			{
				// Is this position in the holding an option and it actually is an option?
				if (objPos.SymbolType == enuSymbolType.stOption && objPos.Contract != null)
				{
					// Check for lower option strike
					if (bLong)
						fMinStrike = Math.Min(fMinStrike, objPos.Contract.StrikePrice);
					else
						fMinStrike = Math.Max(fMinStrike, objPos.Contract.StrikePrice);

					blnReturnValue = true;
				}
			}
			
			
			return blnReturnValue;
			
		}
		
	}
}
