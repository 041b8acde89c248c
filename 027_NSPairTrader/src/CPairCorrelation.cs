using System;
using System.Drawing;
using CallaRo;
using System.Runtime.CompilerServices;

namespace NSPairTrader
{
	[Serializable()]
	public sealed class CPairCorrelation : CallaRo.CIndicatorBase
	{
		///-------------------------------------------------------------------------
		///  Constructors
		///-------------------------------------------------------------------------
		public CPairCorrelation()
		{

			// Line Studies functions names
			string[] asLST = new string[] {
				"Correlation"
			};

			// Indicator type
			this.InitializeIndicator(CallaRo.enuIndicatorType.MultiChartEx);

			// Description
			this.InitializeDescription("Pair Correlation", "PT-CORR", "Calculate correlation between pair symbols");

			// Line Studies display settings
			this.InitializeDisplaySettings(asLST.Length, asLST, new Color[] {
				System.Drawing.Color.Green
			});

			//The following settings turn on the optimization functionality.  The optimizer is able to optimize all available indicators and systems.

			//Line Studies functions names, param type, default value, display settings for grid
			string[] asPS = new string[] {
				"Periods",
				"Normalized"
			};
			CallaRo.enuParamType[] aePT = new CallaRo.enuParamType[] {
				CallaRo.enuParamType.Numeric,
				CallaRo.enuParamType.Boolean
			};
			float[] afDV = new float[] {
				14,
				0
			};
			this.InitializeParameters(asPS.Length, asPS, aePT, afDV);

			//The value used for the lower bound of the optimization range (lower bound<=param value<=upper bound).
			//Default value is the system parameter value 
			float[] afDLB = new float[] {
				2,
				-1
			};

			//The value used for the upper bound of the optimization range (lower bound<=param value<=upper bound).
			//Default value is the system parameter value 
			float[] afDUB = new float[] {
				250,
				0
			};

			//The increment by which the parameter will be increased during the optimization process (linear optimization).
			//Default value is parameter value upper limit - parameter value lower limit / 25
			float[] afISt = new float[] {
				10,
				1
			};

			//When true, the parameter is not optimized.  i.e. maintains the system parameter value
			bool[] abFix = new bool[] {
				false,
				false
			};

			//Indicator parameter display settings
			float[] afAMin = new float[] {
				2,
				-1
			};

			float[] afAMax = new float[] {
				250,
				0
			};

			this.InitializeParameterDisplaySettings(afAMin, afAMax);

			//Optimization ranges
			this.InitializeOptimization(afDLB, afDUB, afISt, abFix);
		}

		public override bool ValidParameters(ref string sErrorDescription)
		{
			bool ValidParameters = default;
			// Fewer than two periods cannot give a correlation; PlotIndicator also refuses such a
			// period at run time.
			if (this.get_ParameterValue(0) < 2)
			{
				sErrorDescription = "Period must be greater than one (1).";
			}
			else
			{
				ValidParameters = true;
			}
			return ValidParameters;
		}

		public override void Plot(CallaRo.CNSDPBase oDP, CallaRo.CIndicatorLibBase oIndicators, CallaRo.CSystemPlotExBase oPlot, CallaRo.CVoteLineBase oSignals)
		{
			float[] pafIndicator = default;
			PlotIndicator(oDP, ref pafIndicator, oIndicators, oPlot, true);
		}

		public override bool GetEntryFilterData(CallaRo.CNSDPBase oDP, CallaRo.CIndicatorLibBase oIndicators, ref float[] afLongIndicator, ref float[] afShortIndicator, ref bool bSeperateArrays)
		{
			bSeperateArrays = false;
			if (!PlotIndicator(oDP, ref afLongIndicator, oIndicators, null, false))
				return false;
			// Long and short filters share one array, which matches bSeperateArrays being false.
			afShortIndicator = afLongIndicator;
			return true;
		}

		private bool PlotIndicator(CallaRo.CNSDPBase oDP, ref float[] afIndicator, CallaRo.CIndicatorLibBase oIndicators, CallaRo.CSystemPlotBase oPlot, bool bShouldPlot)
		{
			bool PlotIndicator;
			if (!oDP.IsPairTrader)
				return false;

			if (oDP.NumRec <= 0)
				return false;

			int lPeriod = (int)Math.Round(get_ParameterValue(0));
			// The period must be at least 2 and smaller than the record count, so one full window
			// fits; otherwise nothing is computed.
			if (lPeriod >= oDP.NumRec | lPeriod < 2)
				return false;

			int lNRec = oDP.NumRec;
			System.DateTime oBeginDate = oDP.get_Date(0);
			System.DateTime lEndDate = oDP.get_Date(lNRec - 1);

			// Both legs of the pair need data, since the correlation reads the close arrays of
			// each leg.
			if (oDP.PairDP1.NumRec == 0 | oDP.PairDP2.NumRec == 0)
				return false;

			int nStartRec = 0;
			// Any nonzero parameter value counts as true, so -1 and 1 both pick the normalized
			// form.
			if (get_ParameterValue(1) != 0)
			{
				PlotIndicator = oIndicators.indCorrelationNormalized(nStartRec, lNRec, oDP.PairDP1.ArrClose(), oDP.PairDP2.ArrClose(), lPeriod, ref afIndicator);
			}
			else
			{
				PlotIndicator = oIndicators.indCorrelation(nStartRec, lNRec, oDP.PairDP1.ArrClose(), oDP.PairDP2.ArrClose(), lPeriod, ref afIndicator);
			}

			if (PlotIndicator)
			{
				//Fill Out Array
				if (afIndicator.Length < oDP.NumRec)
				{
					afIndicator = (float[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray((Array)afIndicator, new float[oDP.NumRec]);
					// With nStartRec at 0 and lNRec equal to NumRec, this loop starts at NumRec
					// and never runs; only the resized tail would be touched.
					for (int i = nStartRec + lNRec; i <= oDP.NumRec - 1; i++)
					{
						afIndicator[i] = float.MinValue;

						if (i > 0)
							if ((i + 1) == oDP.NumRec)
								afIndicator[i] = afIndicator[i - 1];
					}
				}

				if (bShouldPlot & oPlot != null)
				{
					//Plotting Area
					float[] pafMinArray = new float[oDP.NumRec];
					float[] pafMaxArray = new float[oDP.NumRec];
					for (int i = 0; i <= oDP.NumRec - 1; i++)
					{
						pafMinArray[i] = -1;
						pafMaxArray[i] = 1;
					}
					// Plotting starts at nStartRec + lPeriod because earlier bars lack a full
					// window; with a period of 14, bar 14 is the first drawn.
					oPlot.PlotFullIndicator(nStartRec + lPeriod, lNRec + nStartRec - 1, ref afIndicator, manLineColor[0], manLineStyle[0], manLineWidth[0], ref pafMinArray, ref pafMaxArray);
					oPlot.PlotFullScaleAuto(ref pafMinArray, ref pafMaxArray);
				}
			}

			return PlotIndicator;
		}

		public override bool SupportsTimeframe => false;

		public override bool SupportsMarketVision => false;

		public override bool SupportsHeatmap => false;
	}
}
