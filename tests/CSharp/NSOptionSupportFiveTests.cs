using System;
using CallaRo;
using Xunit;

namespace CSharpTests
{
	/// <summary>
	/// 037_NSOptionSupportFive: the option strike stops. The start creates them; the strategy engine
	/// asks a stop for the exit of a position with CalculateExit, handing it the position's legs.
	/// </summary>
	public class NSOptionSupportFiveTests
	{
		// Closes from entry at bar 1: 100, then 104, 108, 109.5, 112 (highs and lows 1 either side)
		static readonly float[] mafClose = { 100, 100, 104, 108, 109.5f, 112 };

		static CPositionInfo Option(bool bCall, float fStrike, DateTime dExpiration)
		{
			return new CPositionInfo(null, false) { SymbolType = enuSymbolType.stOption, Contract = new COption { Call = bCall, StrikePrice = fStrike, ExpirationDate = dExpiration } };
		}

		// The exit of a position entered at bar 1 at 100, with the stop's level of 50 percent
		static INorriVo.TypeExitInfo Exit(string sProgID, bool bLong, params CPositionInfo[] aoPositions)
		{
			StartRun.FindPlugins();
			CStopBase oStop = (CStopBase)Start.modStart.CreateObject(sProgID);
			CDP oDP = StartRun.LoadBars(mafClose);
			INorriVo.TypeExitInfo tExit = new INorriVo.TypeExitInfo { nExitBar = oDP.NumRec - 1 };
			oStop.CalculateExit(bLong, oDP, new GartaRa.CIndicatorLib(), 1, 100, false, null, null, aoPositions, ref tExit);
			return tExit;
		}

		static readonly DateTime mdLater = new DateTime(2024, 3, 1);

		[Fact]
		public void MaxStrikeProfitExitsHalfWayToTheHighestStrike()
		{
			// Long, calls at 110 and 120: the target is 100 + 50% of (120 - 100) = 110, first reached
			// by the high of bar 4 (110.5)
			INorriVo.TypeExitInfo tExit = Exit("NSOptionSupportFive.CStops_MaxStrikeProfit", true, Option(true, 110, mdLater), Option(true, 120, mdLater));
			Assert.Equal(4, tExit.nExitBar);
			Assert.Equal(110f, tExit.fCurrentProfitLevel);
			Assert.Equal(enuStops.sgMaxStrikeProfit, tExit.nSigExit);
			// Short, a put at 80: the target is 90, which no low reaches
			tExit = Exit("NSOptionSupportFive.CStops_MaxStrikeProfit", false, Option(false, 80, mdLater));
			Assert.Equal(5, tExit.nExitBar);
			Assert.Equal(90f, tExit.fCurrentProfitLevel);
		}

		[Fact]
		public void MinStrikeLossExitsHalfWayToTheStrikeAgainstThePosition()
		{
			// Short, calls at 104 and 110: the stop is 100 + 50% of (110 - 100) = 105 (for a short,
			// the highest strike), first reached by the high of bar 2 (105)
			INorriVo.TypeExitInfo tExit = Exit("NSOptionSupportFive.CStops_MinStrikeLoss", false, Option(true, 104, mdLater), Option(true, 110, mdLater));
			Assert.Equal(2, tExit.nExitBar);
			Assert.Equal(105f, tExit.fCurrentLossLevel);
			// Long, a put at 60: the stop is 80, which no low reaches
			tExit = Exit("NSOptionSupportFive.CStops_MinStrikeLoss", true, Option(false, 60, mdLater));
			Assert.Equal(5, tExit.nExitBar);
			Assert.Equal(80f, tExit.fCurrentLossLevel);
		}

		[Fact]
		public void StrikeStopsEndAtTheEarliestExpirationAndNeedAnOption()
		{
			// The call expires on bar 3 (before the target is reached on bar 4): no exit from the stop
			INorriVo.TypeExitInfo tExit = Exit("NSOptionSupportFive.CStops_MaxStrikeProfit", true, Option(true, 120, new DateTime(2024, 1, 4)));
			Assert.Equal(5, tExit.nExitBar);
			// A position without options: no level and no exit, the stop stays active
			tExit = Exit("NSOptionSupportFive.CStops_MinStrikeLoss", true, new CPositionInfo(null, false) { SymbolType = enuSymbolType.enuSymbolTypeStock });
			Assert.Equal(5, tExit.nExitBar);
			Assert.Equal(0f, tExit.fCurrentLossLevel);
			Assert.True(tExit.bActive);
			// An option position whose contract is not set is passed over: the call at 120 sets the target
			CPositionInfo oNoContract = new CPositionInfo(null, false) { SymbolType = enuSymbolType.stOption };
			Assert.Equal(4, Exit("NSOptionSupportFive.CStops_MaxStrikeProfit", true, oNoContract, Option(true, 120, mdLater)).nExitBar);
			Assert.Equal(2, Exit("NSOptionSupportFive.CStops_MinStrikeLoss", false, oNoContract, Option(true, 110, mdLater)).nExitBar);
		}
	}
}
