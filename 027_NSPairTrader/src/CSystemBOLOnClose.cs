/*
 * Trading system that computes Bollinger Bands on closing prices and signals when the close moves
 * back inside a band. CreateSignals runs the shared routine over the requested range without
 * drawing. CreatePlot runs it over every record and also draws both bands, the scale and the
 * signals. A SELL comes when the close leaves the upper band downward, and a BUY when it leaves
 * the lower band upward.
 */
using System;
using System.Drawing;
using CallaRo;
using System.Runtime.CompilerServices;

namespace NSPairTrader
{
	[Serializable()]
	public class CSystemBOLOnClose : CallaRo.CSystemBase
	{
		///-------------------------------------------------------------------------
		///  Constructors
		///-------------------------------------------------------------------------
		public CSystemBOLOnClose()
		{
			//1. STEP
			//Initialize system class (evaluation system/normal)
			InitializeSystem(enuSystemClass.Normal);

			//2. STEP
			//Line studies functions names, line colors, line styles, line widths
			string[] lineStudiesName = new string[] { "Upper Band", "Lower Band" };
			Color[] lineStudiesColor = new Color[] { Color.Beige, Color.Beige };
			enuLineStyle[] lineStudiesLineStyle = new enuLineStyle[] { default(enuLineStyle), default(enuLineStyle) };
			short[] lineStudiesLineWidth = new short[] { 1, 1 };

			//Parameter sttings for user

			string[] paramName = new string[] { "Periods", "Bandwidth" };
			enuParamType[] paramType = new enuParamType[] { enuParamType.Numeric, default(enuParamType) };
			float[] paramDefault = new float[] { 14, 2 };

			//Value for the lower optimization bound of the optimization range (LBound<=paramvalue<=UBound)
			float[] optParamLBound = new float[] { 1, 0 };

			//Value for the upper optimization bound of the optimization range (LBound<=paramvalue<=UBound)
			float[] optParamUBound = new float[] { 250, 10 };

			//The increment by which we step in the linear search parameter optimization.
			float[] optParamStep = new float[] { 10, 2 };

			//When true, the parameter is not optimized.  i.e. maintains the system parameter value
			bool[] optParamFixed = new bool[] { false, false };

			//Indicator parameter display settings
			float[] paramMin = new float[] { 1, 0 };
			float[] paramMax = new float[] { 250, 10 };

			//3. STEP
			InitializeDescription("Bollinger Bands on Close", "BOLC", "Bollinger Bands on Close");
			InitializeDisplaySettings(lineStudiesName.Length, lineStudiesName, lineStudiesColor, lineStudiesLineStyle, lineStudiesLineWidth);
			InitializeParameters(paramName.Length, paramName, paramType, paramDefault);
			InitializeParameterDisplaySettings(paramMin, paramMax);
			InitializeOptimization(optParamLBound, optParamUBound, optParamStep, optParamFixed);
		}

		public override int WarmupPeriod(ref float[] afMaxParm)
		{
			// Warmup equals the rounded Periods value, so the default of 14 gives 14 bars.
			int WarmupPeriod = Convert.ToInt32(Math.Round(get_ParameterValue(0)));

			return WarmupPeriod;
		}

		public override void CreateSignals(int lStartRec, int lEndRec, CallaRo.CNSDPBase oDP, CallaRo.CSignalsBase oSignals, CallaRo.CIndicatorLibBase oIndicators)
		{
			RunPTBOL(lStartRec, lEndRec, oDP, oSignals, oIndicators, null, false);
		}

		public override void CreatePlot(CallaRo.CNSDPBase oDP, CallaRo.CSignalsBase oSignals, CallaRo.CIndicatorLibBase oIndicators, CallaRo.CSystemPlotBase oPlot)
		{
			RunPTBOL(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, true);
		}

		private void RunPTBOL(int nStartRec, int nEndRec, CallaRo.CNSDPBase oDP, CallaRo.CSignalsBase oSignals, CallaRo.CIndicatorLibBase oIndicators, CallaRo.CSystemPlotBase oPlot, bool bPlot)
		{
			int i;
			float[] UBand = default;
			float[] LBand = default;
			int Period = (int) Math.Round(get_ParameterValue(0));
			// Bandwidth is rounded to a whole number before use, so 2.4 becomes 2.
			float Bandwidth = (int) Math.Round(get_ParameterValue(1));

			int nN = nEndRec - nStartRec + 1;

			// Empty, negative or reversed ranges return before any data is read or any signal is
			// added.
			if (!(nN > 0))
				return;

			if (nEndRec < 0)
				return;

			if (nStartRec < 0)
				return;

			if (nStartRec > nEndRec)
				return;

			float[] h = oDP.ArrHigh();
			float[] l = oDP.ArrLow();
			float[] c = oDP.ArrClose();

			float[] afS1 = default;
			float[] afS2 = default;

			// A failed band calculation ends the run with no plot and no signals.
			if (!oIndicators.indBollingerBands(nStartRec, (nEndRec - nStartRec + 1), ref c, Period, Bandwidth, ref UBand, ref afS1, ref afS2, ref LBand))
				return;

			if (bPlot)
			{
				// Both bands are drawn with the lower and upper bands as the scale limits, so the
				// scale spans the band envelope.
				oPlot.PlotFullIndicator(nStartRec, nEndRec, ref UBand, manLineColor[0], manLineStyle[0], manLineWidth[0], ref LBand, ref UBand);
				oPlot.PlotFullIndicator(nStartRec, nEndRec, ref LBand, manLineColor[1], manLineStyle[1], manLineWidth[1], ref LBand, ref UBand);
			}

			// The loop starts at bar 1 or later because each test reads the previous bar.
			for (i = Math.Max(1, nStartRec); i <= nEndRec; i++)
			{
				//Crossover above
				if (c[i - 1] >= UBand[i - 1] && c[i] < UBand[i])
				{
					// Each signal is added twice, once at the bar's high on the price chart and
					// once at the band value in the indicator zone. For example, a close of 105
					// against an upper band of 104, then 103 against 104.5, gives a SELL.
					oSignals.AddSignalToPlot(enuSignals.SELL, i, h[i], enuPCDChartZone.PriceChart);
					oSignals.AddSignalToPlot(enuSignals.SELL, i, UBand[i], enuPCDChartZone.ChartZone);
					//Crossover below
				}
				else if (c[i - 1] <= LBand[i - 1] && c[i] > LBand[i])
				{
					// BUY mirrors SELL on the lower band and is marked at the bar's low. The
					// else-if means a bar gets at most one signal.
					oSignals.AddSignalToPlot(enuSignals.BUY, i, l[i], enuPCDChartZone.PriceChart);
					oSignals.AddSignalToPlot(enuSignals.BUY, i, LBand[i], enuPCDChartZone.ChartZone);
				}
			}

			if (bPlot)
			{
				oPlot.PlotFullScaleAuto(ref LBand, ref UBand);

				// Signals are drawn after the scale is set, against the same band limits, and the
				// cast requires the signals object to be a CSignalsExBase.
				oPlot.PlotFullSignals((CSignalsExBase)oSignals, ref LBand, ref UBand);
			}
		}
	}
}
