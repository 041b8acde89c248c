/*
 * Two chart indicators are built on a trained NSVotingEngine.CTradeScope that is looked up by the
 * name held in a string parameter. Each one builds the scope and stops if Trained(false) is false.
 * Otherwise it calls InitializeIndicator and asks GetResultsHistorical for one result per bar,
 * then turns each bar's Probabilities array into plot values. The probability indicator draws two
 * lines: one probability picked above the middle of the array and one below it. The bias indicator
 * draws a histogram of the sell-side average minus the buy-side average, split around the result's
 * Anchor price. In both, Plot goes through GetEntryFilterData and draws nothing when it returns
 * false.
 */
using System;
using System.Drawing;
using CallaRo;

#pragma warning disable 219

namespace NSTradeScope
{
	public class CTradeScopeProbability : CIndicatorBase // TradeScope Probability indicator
	{
		// Written for this project (the class had no constructor, so it declared no name, lines or
		// parameters), in the form of CTradeScopeBias' below, from what Plot and GetEntryFilterData
		// read: parameter 0 the symbol flag, 1 the segments from the middle, 2 the TradeScope's name.
		public CTradeScopeProbability()
		{
			string sDescription = "TradeScope Probability Indicator";
			string[] sPlotOutput = new string[]{"Long Probability", "Short Probability"};
			Color[] kColor = new Color[]{Color.Green, Color.Red};
			enuLineStyle[] eLineType = new enuLineStyle[]{enuLineStyle.Solid, enuLineStyle.Solid};
			short[] iLineWidth = new short[]{1, 1};
			string[] sParameterNames = new string[]{"Symbol", "Segments", "TradeScope Name"};
			enuParamType[] eParamType = new enuParamType[]{enuParamType.Boolean, enuParamType.enuParamTypeInteger, enuParamType.Str};
			// Symbol defaults to 0, which GetEntryFilterData passes on as false, and Segments
			// defaults to 1, one step out from the middle probability.
			float[] defVal = new float[]{0, 1, 0};
			float[] minVal = new float[]{-1, 0, 0};
			float[] maxVal = new float[]{0, 10, 0};
			float[] maxOpt = new float[]{-1, 10, 0};
			float[] optStart = new float[]{0, 0, 0};
			float[] optStep = new float[]{1, 1, 1};
			bool[] optimize = new bool[]{false, false, false};
			bool[] hasSlider = new bool[]{false, false, false};
			int[] arrayLength = new int[]{2};
			string[] arrayVals = new string[]{"Breakout"};
			// Long and short are kept as two distinct arrays here, unlike the bias indicator;
			// GetEntryFilterData also reports this through bSeperateArrays.
			this.SeparateArrays = true;

			InitializeIndicator(enuIndicatorType.Line);
			InitializeDescription("TradeScope Probability", "TSP", sDescription);
			InitializeDisplaySettings(2, sPlotOutput, kColor, eLineType, iLineWidth);
			InitializeParameters(sParameterNames.Length, sParameterNames, eParamType, defVal);
			InitializeParametersString(arrayLength.Length, arrayLength, arrayVals);
			InitializeParameterDisplaySettings(minVal, maxVal, hasSlider);
			InitializeOptimization(maxOpt, optStart, optStep, optimize);
		}

		public override bool ValidParameters(ref string sErrorDescription)
		{
			string sName;
			NSVotingEngine.CTradeScope oTradeScope;
			
			// The scope name is parameter 2 in this class and parameter 1 in the bias class, so
			// the indexes must follow the constructor's parameter order.
			sName = this.get_ParameterValueString(2);
			oTradeScope = new NSVotingEngine.CTradeScope(sName, "", false);
			if (!(oTradeScope.Trained(false)))
			{
				sErrorDescription = string.Format("TradeScope {0} not available.", sName);
				return false;
			}
			
			return true;
		}
		
		public override void Plot(CNSDPBase oDP, CIndicatorLibBase oIndicators, CSystemPlotExBase oPlot, CVoteLineBase oSignals)
		{
			float[] afLongIndicator;
			float[] afShortIndicator;
			float[] afNaN;
			float[] afNull;
			int iBar;
			bool b0 = false;
			afLongIndicator = new float[oDP.NumRec];
			afShortIndicator = new float[oDP.NumRec];
			// GetEntryFilterData replaces both arrays through ref, so the allocations above are
			// only starting values; on false nothing is plotted.
			if (!(GetEntryFilterData(oDP, oIndicators, ref afLongIndicator, ref afShortIndicator, ref b0))) return;
			
			afNaN = new float[oDP.NumRec];
			afNull = new float[oDP.NumRec];
			for (iBar = 0; iBar <= oDP.NumRec - 1; iBar ++)
			{
				// Every bar gets 0 in afNaN and 100 in afNull, and both arrays go by ref to the
				// two line plots and to the scale call.
				afNaN[iBar] = 0f;
				afNull[iBar] = 100f;
			}
			
			oPlot.PlotFullIndicator(0, oDP.NumRec - 1, ref afLongIndicator, ArrLineColor[0], ArrLineStyle[0], ArrLineWidth[0], ref afNaN, ref afNull);
			oPlot.PlotFullIndicator(0, oDP.NumRec - 1, ref afShortIndicator, ArrLineColor[1], ArrLineStyle[1], ArrLineWidth[1], ref afNaN, ref afNull);
			oPlot.PlotFullScaleAuto(ref afNaN, ref afNull);
		}
		
		public override bool GetEntryFilterData(CNSDPBase oDP, CIndicatorLibBase oIndicators, ref float[] afLongIndicator, ref float[] afShortIndicator, ref bool bSeperateArrays)
		{
			string sName;
			NSVotingEngine.CTradeScope oTradeScope;
			NSVotingEngine.CTradeScopeResult[] aoResults = null;
			NSVotingEngine.CTradeScopeResult oResult;
			int nProbabilities;
			int iIndex;
			int iBar;
			
			sName = this.get_ParameterValueString(2);
			oTradeScope = new NSVotingEngine.CTradeScope(sName, "", false);
			if (!(oTradeScope.Trained(false))) return false;
			oTradeScope.InitializeIndicator();
			
			afLongIndicator = new float[oDP.NumRec];
			afShortIndicator = new float[oDP.NumRec];
			// A nonzero Symbol parameter is passed as true; the results array is then read by bar
			// index up to NumRec - 1.
			if (!(oTradeScope.GetResultsHistorical((COTDPBase)oDP, !(mafParamValue[0] == 0f), ref aoResults))) return false;
			
			// Bars 0 and 1, and any bar whose result is null, keep the 0 they were created with.
			for (iBar = 2; iBar <= oDP.NumRec - 1; iBar ++)
			{
				oResult = aoResults[iBar];
				if (!(oResult is null))
				{
					nProbabilities = oResult.Probabilities.Length;
					// With 7 probabilities and Segments 1, the long index is floor(3) + 1 = 4 and
					// the short index is ceil(3) - 1 = 2. With 6 probabilities it is floor(2.5) +
					// 1 = 3 and ceil(2.5) - 1 = 2. An index outside the array leaves that bar at
					// 0: for example Segments 10 with 7 probabilities gives 13.
					iIndex = (int)(Math.Round(System.Math.Floor(System.Convert.ToDouble(nProbabilities - 1) / 2) + mafParamValue[1]));
					if (iIndex >= 0 && iIndex < nProbabilities) afLongIndicator[iBar] = oResult.Probabilities[iIndex];
					iIndex = (int)(Math.Round(System.Math.Ceiling(System.Convert.ToDouble(nProbabilities - 1) / 2) - mafParamValue[1]));
					if (iIndex >= 0 && iIndex < nProbabilities) afShortIndicator[iBar] = oResult.Probabilities[iIndex];
				}
			}
			
			bSeperateArrays = true;
			return true;
		}

		public override bool SupportsTimeframe
		{
			get
			{
				return false;
			}
		}

		public override bool SupportsMarketVision
		{
			get
			{
				return false;
			}
		}

		public override bool SupportsHeatmap
		{
			get
			{
				return false;
			}
		}
	} // CTradeScopeProbability
	
	public class CTradeScopeBias : CIndicatorBase // TradeScope Bias indicator
	{
		/// <summary>
		/// There is one histogram output drawn at width 3, and only two parameters, so the scope
		/// name is parameter 1.
		/// </summary>
		public CTradeScopeBias()
		{
			string sDescription = "TradeScope Bias Indicator";
			string[] sPlotOutput = new string[]{"TradeScope Bias"};
			Color[] kColor = new Color[]{Color.Blue};
			enuLineStyle[] eLineType = new enuLineStyle[]{enuLineStyle.Solid};
			short[] iLineWidth = new short[]{3};
			string[] sParameterNames = new string[]{"Symbol", "TradeScope Name"};
			enuParamType[] eParamType = new enuParamType[]{enuParamType.Boolean, enuParamType.Str};
			float[] defVal = new float[]{0};
			float[] minVal = new float[]{-1};
			float[] maxVal = new float[]{0};
			float[] maxOpt = new float[]{-1};
			float[] optStart = new float[]{0};
			float[] optStep = new float[]{1};
			bool[] optimize = new bool[]{false};
			bool[] hasSlider = new bool[]{false};
			int[] arrayLength = new int[]{1};
			string[] arrayVals = new string[]{"Breakout"};
			// Long and short share one series; GetEntryFilterData points both refs at the same
			// array.
			this.SeparateArrays = false;
			
			InitializeIndicator(enuIndicatorType.Line);
			InitializeDescription("TradeScope Bias", "TSB", sDescription);
			InitializeDisplaySettings(1, sPlotOutput, kColor, eLineType, iLineWidth);
			InitializeParameters(sParameterNames.Length, sParameterNames, eParamType, defVal);
			InitializeParametersString(arrayLength.Length, arrayLength, arrayVals);
			InitializeParameterDisplaySettings(minVal, maxVal, hasSlider);
			InitializeOptimization(maxOpt, optStart, optStep, optimize);
		}
		
		public override bool ValidParameters(ref string sErrorDescription)
		{
			string sName;
			NSVotingEngine.CTradeScope oTradeScope;
			
			sName = get_ParameterValueString(1);
			oTradeScope = new NSVotingEngine.CTradeScope(sName, "", false);
			if (!(oTradeScope.Trained(false)))
			{
				sErrorDescription = string.Format("TradeScope {0} not available.", sName);
				return false;
			}
			
			return true;
		}
		
		public override void Plot(CNSDPBase oDP, CIndicatorLibBase oIndicators, CSystemPlotExBase oPlot, CVoteLineBase oSignals)
		{
			float[] afSignalLine;
			bool b0 = false;
			afSignalLine = new float[oDP.NumRec];
			// The same array is passed as both long and short, and after the call it refers to the
			// computed bias line.
			if (!(GetEntryFilterData(oDP, oIndicators, ref afSignalLine, ref afSignalLine, ref b0))) return;

			oPlot.PlotFullHistogram(0, oDP.NumRec - 1, 0, ref afSignalLine, ArrLineColor[0], ArrLineStyle[0], ArrLineWidth[0], ref afSignalLine, ref afSignalLine);
			oPlot.PlotFullScaleAuto(ref afSignalLine, ref afSignalLine);
		}
		
		public override bool GetEntryFilterData(CNSDPBase oDP, CIndicatorLibBase oIndicators, ref float[] afLongIndicator, ref float[] afShortIndicator, ref bool bSeperateArrays)
		{
			string sName;
			NSVotingEngine.CTradeScope oTradeScope;
			float[] afSignalLine;
			NSVotingEngine.CTradeScopeResult oResult;
			NSVotingEngine.CTradeScopeResult[] aoResults = null;
			int nCount;
			int iBar;
			float fAverageXSell;
			float fAverageXBuy;
			int nCountBuy;
			int nCountSell;
			bool bFound;
			int iProbability;
			
			sName = this.get_ParameterValueString(1);
			oTradeScope = new NSVotingEngine.CTradeScope(sName, "", false);
			if (!(oTradeScope.Trained(false))) return false;
			oTradeScope.InitializeIndicator();
			
			afSignalLine = new float[oDP.NumRec];
			if (!(oTradeScope.GetResultsHistorical((COTDPBase)oDP, !(mafParamValue[0] == 0f), ref aoResults))) return false;
			
			for (iBar = 2; iBar <= oDP.NumRec - 1; iBar ++)
			{
				oResult = aoResults[iBar];
				if (!(oResult is null))
				{
					nCount = oResult.Probabilities.Length;
					fAverageXSell = 0f;
					fAverageXBuy = 0f;
					nCountBuy = 0;
					nCountSell = 0;
					// An interior bucket whose boundaries i-1 and i enclose Anchor is skipped. Any
					// other bucket, and always the last one, goes to the sell sum when Anchor <=
					// PriceBoundaries[i], and to the buy sum otherwise. Example: boundaries 10,
					// 20, 30, 40 with Anchor 25 put buckets 0 and 1 in buy, skip bucket 2, and put
					// buckets 3 and 4 in sell.
					for (iProbability = 0; iProbability <= nCount - 1; iProbability ++)
					{
						bFound = false;
						if (iProbability > 0 && iProbability < (nCount - 1)) bFound = oResult.Anchor >= oResult.PriceBoundaries[iProbability - 1] && oResult.Anchor <= oResult.PriceBoundaries[iProbability];
						if (!bFound) if (iProbability == nCount - 1 || oResult.Anchor <= oResult.PriceBoundaries[iProbability])
						{
							fAverageXSell = fAverageXSell + oResult.Probabilities[iProbability];
							nCountSell = nCountSell + 1;
						}
						else
						{
							fAverageXBuy = fAverageXBuy + oResult.Probabilities[iProbability];
							nCountBuy = nCountBuy + 1;
						}
					}
					// The bias is set only when both sides have at least one bucket, which keeps
					// both divisions defined. If Anchor lies below every boundary, all buckets
					// fall to sell, nCountBuy stays 0 and the bar keeps 0.
					if ((nCountBuy * nCountSell) != 0) afSignalLine[iBar] = fAverageXSell / nCountSell - fAverageXBuy / nCountBuy;
				}
			}
			
			// Both out arrays refer to one array, matching the single series declared in the
			// constructor.
			afLongIndicator = afSignalLine;
			afShortIndicator = afLongIndicator;
			bSeperateArrays = false;
			return true;
		}

		public override bool SupportsTimeframe
		{
			get
			{
				return false;
			}
		}

		public override bool SupportsMarketVision
		{
			get
			{
				return false;
			}
		}

		/// <summary>
		/// As in the probability class, all three capability properties return false.
		/// </summary>
		public override bool SupportsHeatmap
		{
			get
			{
				return false;
			}
		}
	} // CTradeScopeBias
}
