using System;
using CallaRo;

namespace RMStop
{
    /// <summary>
    /// The stop-line helpers that CRMStop calls (in no folder of the project as a C# module): the
    /// two routines of the stops' drawing module (028's and 100's modStops), written here for this
    /// project from its callers. Each line is a two-point segment: afX[0]/afY[0] hold the starts
    /// and afX[1]/afY[1] the ends, one column a line.
    /// </summary>
    public static class modStopsUtils
    {
        /// <summary>Appends one segment, growing the arrays 16 lines at a time</summary>
        public static void PlotLine(int nX1, float fY1, int nX2, float fY2, short nStyleIndex, ref float[][] afX, ref float[][] afY, ref int[] anNumPoints, ref short[] anStyleIndex, ref int nNumLines)
        {
            int nNumPoints;
            if (nNumLines == 0)
            {
                afX = new float[2][];
                afY = new float[2][];
                nNumPoints = 0;
            }
            else
                nNumPoints = anNumPoints.Length;

            if (nNumLines + 1 > nNumPoints)
            {
                nNumPoints += 16;
                for (int n = 0; n <= 1; n++)
                {
                    Array.Resize(ref afX[n], nNumPoints);
                    Array.Resize(ref afY[n], nNumPoints);
                }
                Array.Resize(ref anNumPoints, nNumPoints);
                Array.Resize(ref anStyleIndex, nNumPoints);
            }

            afX[0][nNumLines] = nX1;
            afY[0][nNumLines] = fY1;
            afX[1][nNumLines] = nX2;
            afY[1][nNumLines] = fY2;
            anNumPoints[nNumLines] = 2;
            anStyleIndex[nNumLines] = nStyleIndex;
            nNumLines++;
        }

        /// <summary>Draws the segments in one call, each in the colour, style and width of its style index</summary>
        public static void PlotPriceMultiLine(CSystemPlotBase oPlot, int nStartRec, int nEndRec, float[][] afX, float[][] afY, int[] anNumPoints, short[] anStyleIndex, int nNumLines, int[] anLineColor, enuLineStyle[] anLineStyle, short[] anLineWidth)
        {
            if (nNumLines == 0) return;

            float[,] afFinalX = new float[nNumLines + 1, 2];
            float[,] afFinalY = new float[nNumLines + 1, 2];
            for (int nLine = 0; nLine < nNumLines; nLine++)
            {
                afFinalX[nLine, 0] = afX[0][nLine];
                afFinalX[nLine, 1] = afX[1][nLine];
                afFinalY[nLine, 0] = afY[0][nLine];
                afFinalY[nLine, 1] = afY[1][nLine];
            }
            Array.Resize(ref anNumPoints, nNumLines);
            Array.Resize(ref anStyleIndex, nNumLines);
            int[] anScreenX = new int[nNumLines];
            oPlot.PlotPriceMultiPolyLine(ref afFinalX, ref afFinalY, ref anScreenX, ref anNumPoints, ref anStyleIndex, nNumLines, ref anLineColor, ref anLineStyle, ref anLineWidth);
        }
    }
}
