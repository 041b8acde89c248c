using Microsoft.VisualBasic.CompilerServices;
using CallaRo;

namespace NSOptionSupportFive
{
	internal static class modPlotting
	{

		// *******************
		// Plotting
		// *******************

		// Adds a lines consisting of a series of segments onto a store of polylines that can be displayed later

		public static void PlotPolyLine(int nStartRec,
		int nEndRec,
		float[] afValues,
		short nStyleIndex,
		ref float[][] afX,
		ref float[][] afY,
		ref int[] anNumPoints,
		ref short[] anStyleIndex,
		ref int nNumLines)
		{
			
			int lArraySize;
			int lRecsToPlot = nEndRec - nStartRec + 1;
			
			// Size must be more than 1
			if (lRecsToPlot > 1)
			{


				// Get current store arrary size
				if (nNumLines == 0)
					lArraySize = 0;
				else
					lArraySize = anNumPoints.Length;
				
				// Increae size of array if need be
				if (nNumLines + 1 > lArraySize)
				{
					// The stores grow eight lines at a time, and Utils.CopyArray keeps the lines
					// already stored.
					lArraySize = lArraySize + 8;
					afX = (float[][]) Utils.CopyArray(afX, new float[lArraySize][]);
					afY = (float[][]) Utils.CopyArray(afY, new float[lArraySize][]);
					anNumPoints = (int[]) Utils.CopyArray(anNumPoints, new int[lArraySize]);
					anStyleIndex = (short[]) Utils.CopyArray(anStyleIndex, new short[lArraySize]);
				}
				
				
				afX[nNumLines] = (float[]) Utils.CopyArray(afX[nNumLines], new float[lRecsToPlot]);
				afY[nNumLines] = (float[]) Utils.CopyArray(afY[nNumLines], new float[lRecsToPlot]);
				
				for (int y = 0; y <= lRecsToPlot - 1; y++)
				{
					// X holds bar indexes, and Y is read from afValues at the same indexes, so
					// afValues must cover nEndRec.
					afX[nNumLines][y] = nStartRec + y;
					afY[nNumLines][y] = afValues[nStartRec + y];
				}
				
				
				anNumPoints[nNumLines] = lRecsToPlot;
				anStyleIndex[nNumLines] = nStyleIndex;
				nNumLines++;
				
			}
		}



		// Plot stored lines onto the current plotter system object
		// Else No stored lines to plot
		// Change array sizes to suit number of actual points

		public static void PlotPriceMultiPolyLine(CSystemPlotBase oPlot,
		int nStartRec,
		int nEndRec,
		float[][] afX,
		float[][] afY,
		int[] anNumPoints,
		short[] anStyleIndex,
		int nNumLines,
		int[] anLineColor,
		enuLineStyle[] anLineStyle,
		short[] anLineWidth)
		{
			float[,] afRealValues;
			float[,] afRealX;
			int[] anRealNumPoints = null;

            
			int lMaxPoints = -1;
			if (nNumLines > 0)
			{
				// Get max points
				
				for (int i = 0; i <= nNumLines - 1; i++)
					if (anNumPoints[i] > lMaxPoints)
						lMaxPoints = anNumPoints[i];
				

				// Realign verticies so they form 2d array of actual number of points
				afRealValues = new float[nNumLines + 1, lMaxPoints + 1];
				afRealX = new float[nNumLines + 1, lMaxPoints + 1];
				for (int j = 0; j <= nNumLines - 1; j++)
				{
					for (int y = 0; y <= anNumPoints[j]-1; y++)
					{
						afRealX[j, y] = afX[j][y];
						afRealValues[j, y] = afY[j][y];
					}
				}


				// anRealNumPoints ends up all zeros, while the true point counts go in
				// anNumPoints, trimmed to nNumLines entries.
				anRealNumPoints = (int[]) Utils.CopyArray(anRealNumPoints, new int[nNumLines]);
				anNumPoints = (int[]) Utils.CopyArray(anNumPoints, new int[nNumLines]);
				anStyleIndex = (short[]) Utils.CopyArray(anStyleIndex, new short[nNumLines]);
				
				oPlot.PlotPriceMultiPolyLine(ref afRealX, ref afRealValues, ref anRealNumPoints, ref anNumPoints, ref anStyleIndex, nNumLines, ref anLineColor, ref anLineStyle, ref anLineWidth);            
			}
            
		}
	}
}
