/*
 * Shows the provider's pair ratio as a single line and hands that same array to the entry filter
 * as both long and short data. Plot reuses GetEntryFilterData to fetch the ratio, and PlotRatio
 * draws it with a thin scale band around each point.
 */
using System;
using System.Drawing;
using CallaRo;
using System.Runtime.CompilerServices;

namespace NSPairTrader
{
	[Serializable()]
	public class CPairTraderRatio : CallaRo.CIndicatorBase
	{
		///-------------------------------------------------------------------------
		///  Constructors
		///-------------------------------------------------------------------------
		public CPairTraderRatio()
		{

			// Line Studies functions names
			string[] asLST = new string[] {
				"Price Ratio"
			};
						
			// Indicator type
			this.InitializeIndicator(CallaRo.enuIndicatorType.MultiChartEx);
		
			// Description
			this.InitializeDescription("Price Ratio", "Price Ratio", "");
			
			// Line Studies display settings
			this.InitializeDisplaySettings(asLST.Length, asLST, new Color[] {
				Color.Green
			});
		}

        public override bool GetEntryFilterData(CallaRo.CNSDPBase oDP, CallaRo.CIndicatorLibBase oIndicators, ref float[] afLongIndicator, ref float[] afShortIndicator, ref bool bSeperateArrays)
        {
            if (!oDP.IsPairTrader)
                return false;

            float[] pafRatio = oDP.ArrPairRatio();
            // A missing or empty ratio gives false, as a non-pair provider does, and Plot then
            // draws nothing.
            if (pafRatio == null || pafRatio.Length == 0)
                return false;
            afLongIndicator = pafRatio;
            afShortIndicator = pafRatio;
            bSeperateArrays = false;
            return true;
        }

        public override void Plot(CallaRo.CNSDPBase oDP, CallaRo.CIndicatorLibBase oIndicators, CallaRo.CSystemPlotExBase oPlot, CallaRo.CVoteLineBase oSignals)
		{
            float[] pafRatio = default;
            bool bSepArray = default;
            // The same variable is passed for both outputs, and either way it ends up holding the
            // ratio array.
            if (GetEntryFilterData(oDP, oIndicators, ref pafRatio, ref pafRatio, ref bSepArray))
                PlotRatio(pafRatio, oIndicators, oPlot);
        }

		public void PlotRatio(float[] afRatio, CallaRo.CIndicatorLibBase oIndicators, CallaRo.CSystemPlotExBase oPlot)
		{
			if (afRatio == null)
				return;

			float[] pafMin = new float[afRatio.Length];
			float[] pafMax = new float[afRatio.Length];

			// Each point gets a band of 0.001% on either side, so a flat, non-zero ratio still has
			// a vertical range. A ratio of 2.0 gives a min of 1.99998 and a max of 2.00002.
			for (int i = 0; i <= afRatio.Length - 1; i++)
			{
				pafMax[i] = (float)(afRatio[i] * 1.00001);
				pafMin[i] = (float)(afRatio[i] * 0.99999);
			}

			CallaRo.CSystemPlotBase oBasePlot = oPlot;
			oBasePlot.PlotFullIndicator(0, afRatio.Length - 1, ref afRatio, manLineColor[0], manLineStyle[0], manLineWidth[0], ref pafMin, ref pafMax);
			oBasePlot.PlotFullScaleAuto(ref pafMin, ref pafMax);
		}
		public override bool SupportsTimeframe => false;

		public override bool SupportsMarketVision => false;

		public override bool SupportsHeatmap => false;
	}
}
