/*
 * Draws both legs of a pair on one chart and also supplies them as separate long and short filter
 * arrays. Plot and GetEntryFilterData both go through Calculate. Calculate cuts each leg to the
 * main provider's date range and scales the second leg by the absolute pair ratio. It then builds
 * min/max arrays shared by both lines. Lines and symbol labels are drawn only when a plot object
 * is passed, so the filter path gets its arrays without any graphics work.
 */
using System;
using System.Drawing;
using CallaRo;
using System.Runtime.CompilerServices;

namespace NSPairTrader
{
	[Serializable()]
	public class CPairTrader : CallaRo.CIndicatorBase
	{
		///-------------------------------------------------------------------------
		///  Constructors
		///-------------------------------------------------------------------------
		public CPairTrader()
		{

			// Line Studies functions names
			string[] asLST = new string[] {
				"Stock1",
				"Stock2"
			};

			// Indicator type
			this.InitializeIndicator(CallaRo.enuIndicatorType.MultiChartEx);

			// Description
			this.InitializeDescription("Pairs", "Pairs", "");

			// Line Studies display settings
			this.InitializeDisplaySettings(2, asLST, new Color[] {
				Color.Green,
				Color.Red
			});
		}

		public override bool GetEntryFilterData(CallaRo.CNSDPBase oDP, CallaRo.CIndicatorLibBase oIndicators, ref float[] afLongIndicator, ref float[] afShortIndicator, ref bool bSeperateArrays)
		{
			Calculate(oDP, oIndicators, null, ref afLongIndicator, ref afShortIndicator);
			bSeperateArrays = true;
			// Success depends only on both arrays having been assigned, and Calculate returns
			// before assigning them when the provider is not a pair or either leg has no records.
			return afLongIndicator != null && afShortIndicator != null;
		}

		public override void Plot(CallaRo.CNSDPBase oDP, CallaRo.CIndicatorLibBase oIndicators, CallaRo.CSystemPlotExBase oPlot, CallaRo.CVoteLineBase oSignals)
		{
			float[] pafStock1 = default;
			float[] pafStock2 = default;
			Calculate(oDP, oIndicators, oPlot, ref pafStock1, ref pafStock2);
		}

		public void Calculate(CallaRo.CNSDPBase oDP, CallaRo.CIndicatorLibBase oIndicators, CallaRo.CSystemPlotExBase oPlot, ref float[] afStock1, ref float[] afStock2)
		{
			CallaRo.CNSDPBase oDataProvider = oDP;

			if (!oDataProvider.IsPairTrader)
				return;

			// oGraph stays null on the filter path, and it is read only after the oPlot null check
			// further down.
			CallaRo.IOTPicture oGraph = oPlot == null ? null : (CallaRo.IOTPicture)oPlot.GraphManager;

			int nEndRec;
			int n;
			float[] pafMin;
			float[] pafMax;
			float mV;
			float MV;
			int lTimeShift;
			float fMinV;
			DateTime CreationSt;
			DateTime CreationEnd;

			if (oDataProvider.PairDP1.NumRec == 0 | oDataProvider.PairDP2.NumRec == 0)
				return;

			nEndRec = oDataProvider.NumRec - 1;
			CreationSt = oDataProvider.get_Date(0);
			CreationEnd = oDataProvider.get_Date(nEndRec);

			// Intraday means a pair symbol whose periodicity is neither daily nor tick. It changes
			// both the range times below and the date test in the ratio loop.
			bool bIntraday = oDataProvider.SymbolType == enuSymbolType.PairTrader & oDataProvider.Periodicity != enuPeriodicity.Daily & oDataProvider.Periodicity != enuPeriodicity.Tick;

			DateTime dtShift;
			if (bIntraday)
			{
				// The range keeps the main provider's first and last days, but both ends take the
				// time of day of whichever leg's first bar TIIf returns, so the two legs are cut
				// at the same clock time.
				dtShift = PelviLix.modUtility.TIIf(oDataProvider.PairDP1.get_Date(0).TimeOfDay > oDataProvider.PairDP2.get_Date(0).TimeOfDay, oDataProvider.PairDP1.get_Date(0), oDataProvider.PairDP2.get_Date(0));
				CreationSt = new DateTime(CreationSt.Year, CreationSt.Month, CreationSt.Day, dtShift.Hour, dtShift.Minute, dtShift.Second);
				CreationEnd = new DateTime(CreationEnd.Year, CreationEnd.Month, CreationEnd.Day, dtShift.Hour, dtShift.Minute, dtShift.Second);
			}

			PelviLix.CUtility.GetDataSetByDateRange(oDataProvider.PairDP1, CreationSt, CreationEnd, ref afStock1);
			PelviLix.CUtility.GetDataSetByDateRange(oDataProvider.PairDP2, CreationSt, CreationEnd, ref afStock2);

			masLineName[0] = oDataProvider.PairDP1.Symbol;
			masLineName[1] = oDataProvider.PairDP2.Symbol;

			// Legs of different lengths stop here, after the arrays are filled and the line names
			// set but before any scaling or plotting.
			if (afStock1.Length != afStock2.Length)
				return;

			// Only bars present in both the legs and the main provider are processed. With 120 leg
			// values and 100 records, 100 bars are used.
			lTimeShift = afStock1.Length;
			if (oDataProvider.NumRec < lTimeShift)
				lTimeShift = oDataProvider.NumRec;

			if (lTimeShift <= 0)
				return;

			n = 0;

			// n counts only the second leg's in-range bars, so the ratio index advances with those
			// bars, not with i. If bar 0 falls before the range and bars 1 and 2 fall inside it,
			// afStock2[1] is scaled by abs(pafRatio[0]) and afStock2[2] by abs(pafRatio[1]).
			float[] pafRatio = oDataProvider.ArrPairRatio();
			if (pafRatio != null)
				if (bIntraday)
				{
					for (int i = 0; i <= lTimeShift - 1; i++)
					{
						if (!(DateTime.Compare(oDataProvider.PairDP2.get_Date(i).Date, CreationSt.Date) < 0 | DateTime.Compare(oDataProvider.PairDP2.get_Date(i).Date, CreationEnd.Date) > 0))
						{
							afStock2[i] *= Math.Abs(pafRatio[n]);
							n++;
						}
					}
				}
				else
				{
					for (int i = 0; i <= lTimeShift - 1; i++)
					{
						if (!(DateTime.Compare(oDataProvider.PairDP2.get_Date(i), CreationSt) < 0 | DateTime.Compare(oDataProvider.PairDP2.get_Date(i), CreationEnd) > 0))
						{
							afStock2[i] *= Math.Abs(pafRatio[n]);
							n++;
						}
					}
				}

			// Per-bar min and max across both legs give one shared scale, so the two lines stay
			// comparable. fMinV puts the labels at the lowest value.
			pafMin = oIndicators.indMinArray(0, lTimeShift, ref afStock1, ref afStock2);
			pafMax = oIndicators.indMaxArray(0, lTimeShift, ref afStock1, ref afStock2);

			fMinV = oIndicators.indMin(0, lTimeShift, ref pafMin);
			MV = oIndicators.indMax(0, lTimeShift, ref pafMax);

			if (oPlot == null)
				return;

			CallaRo.CSystemPlotBase oBasePlot = oPlot;

			oBasePlot.PlotFullIndicator(0, lTimeShift - 1, ref afStock1, manLineColor[0], manLineStyle[0], manLineWidth[0], ref pafMin, ref pafMax);
			oBasePlot.PlotFullIndicator(0, lTimeShift - 1, ref afStock2, manLineColor[1], manLineStyle[1], manLineWidth[1], ref pafMin, ref pafMax);

			oBasePlot.PlotFullScaleAuto(ref pafMin, ref pafMax);

			object oBackColor = null;
			oBasePlot.PlotFullText(1, fMinV, "-" + oDataProvider.PairDP1.Symbol, ref pafMin, ref pafMax, oGraph.TextWidth("-" + oDataProvider.PairDP1.Symbol), oGraph.TextHeight("-" + oDataProvider.PairDP1.Symbol), manLineColor[0], ref oBackColor, enuTextFormat.Bottom);

			// The second label goes just right of the first, at 1 plus the first label's width.
			// With a width of 5 and 20 bars, 6 < 19, so it starts at bar 6.
			if (Math.Round(1 + oGraph.TextWidth("-" + oDataProvider.PairDP1.Symbol)) < lTimeShift - 1)
			{
				oBackColor = null;
				oBasePlot.PlotFullText((int)Math.Round(1 + oGraph.TextWidth("-" + oDataProvider.PairDP1.Symbol)), fMinV, "-" + oDataProvider.PairDP2.Symbol, ref pafMin, ref pafMax, oGraph.TextWidth("-" + oDataProvider.PairDP2.Symbol), oGraph.TextHeight("-" + oDataProvider.PairDP2.Symbol), manLineColor[1], ref oBackColor, enuTextFormat.Bottom);
			}
			else
			{
				// Otherwise the width is converted from device to chart units on the price chart
				// scale, measured from device position 1. The label is dropped if it would start
				// past the last bar.
				mV = oGraph.XDevToUser(oGraph.TextWidth("-" + oDataProvider.PairDP1.Symbol), oGraph.GetScale(enuPCDChartZone.PriceChart)) - oGraph.XDevToUser(1, oGraph.GetScale(enuPCDChartZone.PriceChart)) + 1;

				if (Math.Round(1 + mV) > lTimeShift - 1)
					return;
				oBackColor = null;
				oBasePlot.PlotFullText((int)Math.Round(1 + mV), fMinV, "-" + oDataProvider.PairDP2.Symbol, ref pafMin, ref pafMax, oGraph.TextWidth("-" + oDataProvider.PairDP2.Symbol), oGraph.TextHeight("-" + oDataProvider.PairDP2.Symbol), manLineColor[1], ref oBackColor, enuTextFormat.Bottom);
			}
		}
		public override bool SupportsTimeframe => false;

		public override bool SupportsMarketVision => false;

		public override bool SupportsHeatmap => false;
	}
}
