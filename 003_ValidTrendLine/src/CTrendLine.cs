/*
 * Fits least-squares straight lines and quadratics to growing windows of a float series and keeps,
 * for every window length, the coefficients, explained and residual variance and R² of each fit.
 * Create sizes the per-length tables; ForwardFit or ReverseFit then fill them through FitTrends,
 * walking forward or backward from a start index with x = 1 at that index. Zero data points count
 * as missing. Value, Slope, IsGoodFit, BestR2 and the accessors read one table row, chosen by fit
 * order and window length. When Monotonic is set, each fit ends with Monotonize, which rewrites
 * the quadratic rows whose turning point falls inside their window.
 */
using System;

namespace ValidTrendLine
{
  // CLASS:         CTrendLine
  //
  // PURPOSE:       Determines the correlation coefficient for the data
  //                over the time periods.  Uses 1st and 2nd order polys.
  //                to determine the best curve fit and the r-square value.

  public class CTrendLine
  {
    /// <summary>
    /// The enum values are the first index into every coefficient table, so row 0 of those tables
    /// is never filled.
    /// </summary>
    public enum enuPolyOrder
    {
      enuLINE = 1,
      enuQUAD = 2
    }
    /// <summary>
    /// Absolute tolerance used by IsZero for every near-zero test on sums, denominators and slopes.
    /// </summary>
    private const double mfALMOST_ZERO = 0.000001;
    /// <summary>
    /// Correlation coefficient applied at construction; the RSquared setter squares it to 0.9025.
    /// </summary>
    private const double mfDEFAULT_R2 = 0.95;
    /// <summary>
    /// Largest window length; the tables are indexed by window length from 1 to this value.
    /// </summary>
    private int mlSize;
    private bool mbMonotonize;
    private bool mbMonoAtZero;
    private double[,] madblCoefA0;
    private double[,] madblCoefB1;
    private double[,] madblCoefB2;
    private double[,] madblCoefR2;
    /// <summary>
    /// Explained variance per data point of each fit, for example cov(x,y)·B1 for the line.
    /// </summary>
    private double[,] madblCoefS2;
    /// <summary>
    /// Residual variance per data point, the variance of the data minus S2.
    /// </summary>
    private double[,] madblCoefE2;
    /// <summary>
    /// Per window: [1] cov(x,y), [2] cov(x²,y), [3] var(y), all averaged over the non-missing
    /// points.
    /// </summary>
    private double[,] madblDvarys;
    /// <summary>
    /// Per window: [1] var(x), [2] cov(x,x²), [3] var(x²), the moments of the positions 1..i.
    /// </summary>
    private double[,] madblXvarys;
    private double mfRSquared;

    /// <summary>
    /// The setter stores the square of the value it is given, and the getter returns that stored
    /// square, so assigning RSquared to itself squares it again.
    /// </summary>
    public double RSquared
    {
      set
      {
        mfRSquared = Math.Pow(value, 2);
      }
      get
      {
        return mfRSquared;
      }
    }

    /// <summary>
    /// When true, FitTrends ends by calling Monotonize.
    /// </summary>
    public bool Monotonic
    {
      set
      {
        mbMonotonize = value;
      }
    }

    /// <summary>
    /// Intercept A0 of the fit of the given order over a window of lBars points.
    /// </summary>
    [System.Runtime.CompilerServices.IndexerName("CoefA0")]
    public double this[enuPolyOrder nOrder, int lBars]
    {
      get
      {
        return madblCoefA0[(int)nOrder, lBars];
      }
    }

    public double get_CoefB1(enuPolyOrder nOrder, int lBars)
    {
      return madblCoefB1[(int)nOrder, lBars];
    }

    public double get_CoefB2(enuPolyOrder nOrder, int lBars)
    {
      return madblCoefB2[(int)nOrder, lBars];
    }

    public double get_CoefR2(enuPolyOrder nOrder, int lBars)
    {
      return madblCoefR2[(int)nOrder, lBars];
    }

    public double get_CoefS2(enuPolyOrder nOrder, int lBars)
    {
      return madblCoefS2[(int)nOrder, lBars];
    }

    public double get_CoefE2(enuPolyOrder nOrder, int lBars)
    {
      return madblCoefE2[(int)nOrder, lBars];
    }

    /// <summary>
    /// Squared residual of fData at position lPoint, divided by S2+E2; for fits made by FitTrends
    /// that sum equals the variance of the window's data.
    /// </summary>
    public double get_Error_Renamed(enuPolyOrder nOrder, int lBars, int lPoint, float fData)
    {
      return (Math.Pow(Value(nOrder, lBars, lPoint) - fData, 2.0) / (madblCoefS2[(int)nOrder, lBars] + madblCoefE2[(int)nOrder, lBars]));
    }

    /// <summary>
    /// Evaluates A0 + B1·x + B2·x² at x = lPoint; B2 is 0 for line fits.
    /// </summary>
    public double Value(enuPolyOrder nOrder, int lBars, int lPoint)
    {
      return madblCoefA0[(int)nOrder, lBars] + ((madblCoefB1[(int)nOrder, lBars] * lPoint) + (madblCoefB2[(int)nOrder, lBars] * lPoint * lPoint));
    }

    public double Slope(enuPolyOrder nOrder, int lBars, int lPoint)
    {
      double lfTemp1;
      double lfTemp2;
      double lfSlope = 0;

      // Point 0 gives the relative change across the whole window: for A0=8, B1=2, lBars=3,
      // Value(1)=10 and Value(3)=14, so the slope is 2·4/24 ≈ 0.333.
      if (lPoint == 0)
      {
        lfTemp1 = Value(nOrder, lBars, 1);
        lfTemp2 = Value(nOrder, lBars, lBars);
        if (!IsZero(lfTemp2 + lfTemp1))
        {
          lfSlope = (2.0 * (lfTemp2 - lfTemp1)) / (lfTemp2 + lfTemp1);
        }
      }
      else
      {
        // Any other point gives the derivative B1 + 2·B2·x divided by the fitted value; for the
        // same line at x=2 that is 2/12 ≈ 0.167.
        lfTemp2 = Value(nOrder, lBars, lPoint);
        lfTemp1 = madblCoefB1[(int)nOrder, lBars] + (2 * madblCoefB2[(int)nOrder, lBars] * lPoint);
        if (!IsZero(lfTemp2))
        {
          lfSlope = lfTemp1 / lfTemp2;
        }
      }

      // Near-zero slopes, including the case where the divisor was near zero, come back as exactly
      // 0.
      if (IsZero(lfSlope))
      {
        lfSlope = 0.0;
      }

      return lfSlope;
    }

    /// <summary>
    /// Compares the fit's R² with the squared threshold held by RSquared.
    /// </summary>
    public bool IsGoodFit(enuPolyOrder nOrder, int lBars)
    {
      return madblCoefR2[(int)nOrder, lBars] >= mfRSquared;
    }

    // Returns 0 if no value found
    public int BestR2(enuPolyOrder nOrder, int nMin, int nMax)
    {
      // Scans window lengths nMin..nMax and keeps the first one with the highest R²; ties keep the
      // shorter window, and 0 is returned when no R² is above 0.
      int lBest = 0;
      int i;
      double lfBest = 0;
      int loopTo = nMax;
      for (i = nMin; i <= loopTo; i++)
      {
        if (lfBest < madblCoefR2[(int)nOrder, i])
        {
          lfBest = madblCoefR2[(int)nOrder, i];
          lBest = i;
        }
      }

      return lBest;
    }

    public bool IsMonotonic(int lBars)
    {
      bool IsMonotonic_functionReturnValue;
      // no 2nd order component, eh?
      if (IsZero(madblCoefB2[(int)enuPolyOrder.enuQUAD, lBars]))
      {
        return true;

      }

      double fTest;
      // Position of the parabola's turning point, -B1/(2·B2); the fit counts as monotonic only
      // when this lies outside the window's positions.
      fTest = -1 * madblCoefB1[(int)enuPolyOrder.enuQUAD, lBars] / (2.0 * madblCoefB2[(int)enuPolyOrder.enuQUAD, lBars]);
      if (mbMonoAtZero)
      {
        // mbMonoAtZero is set false at construction and nowhere changed in this class, so the else
        // branch, with bounds 1 and lBars, is the one that runs.
        IsMonotonic_functionReturnValue = fTest <= 0 | fTest >= lBars + 1;
      }
      else
      {
        IsMonotonic_functionReturnValue = fTest <= 1 | fTest >= lBars;
      }
      return IsMonotonic_functionReturnValue;

    }

    public void Monotonize()
    {
      int i;
      double lfWeightLine;
      double lfWeightQuad;
      double lfDenominator;

      // Windows of 2 to 4 points take the line fit as their quadratic fit.
      for (i = 2; i <= 4; i++)
      {
        madblCoefA0[(int)enuPolyOrder.enuQUAD, i] = madblCoefA0[(int)enuPolyOrder.enuLINE, i];
        madblCoefB1[(int)enuPolyOrder.enuQUAD, i] = madblCoefB1[(int)enuPolyOrder.enuLINE, i];
        madblCoefB2[(int)enuPolyOrder.enuQUAD, i] = madblCoefB2[(int)enuPolyOrder.enuLINE, i];
        madblCoefR2[(int)enuPolyOrder.enuQUAD, i] = madblCoefR2[(int)enuPolyOrder.enuLINE, i];
        madblCoefS2[(int)enuPolyOrder.enuQUAD, i] = madblCoefS2[(int)enuPolyOrder.enuLINE, i];
        madblCoefE2[(int)enuPolyOrder.enuQUAD, i] = madblCoefE2[(int)enuPolyOrder.enuLINE, i];
      }
      int i_loopTo = mlSize;
      for (i = 5; i <= i_loopTo; i++)
      {
        if (!IsMonotonic(i))
        {
          // take line + quad/2 + quad/2, when zero is the extreme
          if (mbMonoAtZero)
          {
            // For points with B1_line/den positive, these weights put the blended curve's turning
            // point exactly on the window edge: its derivative at x=1 is B1_line − wq·den, which
            // is 0 when wq = B1_line/den.
            lfDenominator = (madblCoefB1[(int)enuPolyOrder.enuLINE, i] - madblCoefB1[(int)enuPolyOrder.enuQUAD, i]);
          }
          else
          {
            lfDenominator = (madblCoefB1[(int)enuPolyOrder.enuLINE, i] - madblCoefB1[(int)enuPolyOrder.enuQUAD, i] - 2.0 * madblCoefB2[(int)enuPolyOrder.enuQUAD, i]);
          }

          if (lfDenominator == 0)
          {
            // A zero denominator falls back to the pure line.
            lfWeightQuad = 0.0;
            lfWeightLine = 1.0;

          }
          else
          {
            lfWeightQuad = Math.Abs(get_CoefB1(enuPolyOrder.enuLINE, i) / lfDenominator);
            lfWeightLine = 1.0 - lfWeightQuad;
          }

          lfWeightLine = 1.0 - lfWeightQuad;

          madblCoefA0[(int)enuPolyOrder.enuQUAD, i] = lfWeightQuad * madblCoefA0[(int)enuPolyOrder.enuQUAD, i] + lfWeightLine * madblCoefA0[(int)enuPolyOrder.enuLINE, i];
          madblCoefB1[(int)enuPolyOrder.enuQUAD, i] = lfWeightQuad * madblCoefB1[(int)enuPolyOrder.enuQUAD, i] + lfWeightLine * madblCoefB1[(int)enuPolyOrder.enuLINE, i];
          madblCoefB2[(int)enuPolyOrder.enuQUAD, i] = lfWeightQuad * madblCoefB2[(int)enuPolyOrder.enuQUAD, i] + lfWeightLine * madblCoefB2[(int)enuPolyOrder.enuLINE, i];
          // Recomputes explained variance from the blended coefficients and the stored
          // covariances.
          madblCoefS2[(int)enuPolyOrder.enuQUAD, i] = madblCoefB1[(int)enuPolyOrder.enuQUAD, i] * madblDvarys[(int)enuPolyOrder.enuLINE, i] + madblCoefB2[(int)enuPolyOrder.enuQUAD, i] * madblDvarys[2, i];
          // Variance of the blended fitted values; R² becomes cov(fit,y)² over var(fit)·var(y),
          // the squared correlation of curve and data, and stays unchanged when this product is
          // near zero.
          lfDenominator = (madblCoefB1[(int)enuPolyOrder.enuQUAD, i] * madblCoefB1[(int)enuPolyOrder.enuQUAD, i] * madblXvarys[(int)enuPolyOrder.enuLINE, i] + 2.0 * madblCoefB1[(int)enuPolyOrder.enuQUAD, i] * madblCoefB2[(int)enuPolyOrder.enuQUAD, i] * madblXvarys[2, i] + madblCoefB2[(int)enuPolyOrder.enuQUAD, i] * madblCoefB2[(int)enuPolyOrder.enuQUAD, i] * madblXvarys[3, i]);
          lfDenominator *= madblDvarys[3, i];

          if (!IsZero(lfDenominator))
          {
            madblCoefR2[(int)enuPolyOrder.enuQUAD, i] = Math.Pow(madblCoefS2[(int)enuPolyOrder.enuQUAD, i], 2.0) / lfDenominator;
          }
        }
      }
    }

    /// <summary>
    /// Walks backward from lStart to as far as index 0, so at most lStart+1 points, capped at
    /// mlSize.
    /// </summary>
    public void ReverseFit(int lData, int lStart, ref float[] afData)
    {
      int lCount;

      lCount = lStart + 1;
      if (lCount > mlSize)
      {
        lCount = mlSize;
      }

      FitTrends(lCount, lStart, -1, ref afData);
    }

    /// <summary>
    /// lData is the series length; walks forward from lStart to lData−1, capped at mlSize points.
    /// </summary>
    public void ForwardFit(int lData, int lStart, ref float[] afData)
    {
      int lCount;

      lCount = lData - lStart;
      if (lCount > mlSize)
      {
        lCount = mlSize;
      }
      FitTrends(lCount, lStart, 1, ref afData);
    }

    /// <summary>
    /// Builds running sums of x..x⁴, y, y², x·y and x²·y, and after each step stores the fits for
    /// the window of the first i steps at index i.
    /// </summary>
    private void FitTrends(int lCount, int lStart, int lStep, ref float[] afData)
    {
      double[] adblSumX = new double[5];
      double[] adblSumY = new double[5];
      double[] adblSumXX = new double[4];
      double[] adblSumYY = new double[3];
      double[] adblSumXY = new double[3];
      double[] adblSumXbarX = new double[3];
      double[] adblSumXH = new double[4];
      double[] adblSumYH = new double[3];
      double lfDenominator;
      double lfDenominatorReciprocal;
      double q = 0;
      double lD;
      int i;
      int lData;

      // Clears the previous fit's A0, B1, B2, R² and moment tables before summing.
      ZeroData();

      lData = lStart;
      int loopTo = lCount;
      for (i = 1; i <= loopTo; i++)
      {
        // Bypass this data point if it is deemed missing
        if (afData[lData] != 0.0f)
        {
          // q counts only non-missing points, so the means below divide by q while x keeps its
          // step position i.
          q = q + 1;
          lD = i;
          lfDenominator = lD * lD;

          adblSumX[1] = adblSumX[1] + lD;
          adblSumX[2] = adblSumX[2] + lfDenominator;
          adblSumX[3] = adblSumX[3] + (i * lfDenominator);
          adblSumX[4] = adblSumX[4] + (lfDenominator * lfDenominator);

          adblSumYY[1] = adblSumYY[1] + afData[lData];
          adblSumYY[2] = adblSumYY[2] + Math.Pow(Convert.ToDouble(afData[lData]), 2.0);

          adblSumXY[1] = adblSumXY[1] + (afData[lData] * lD);
          adblSumXY[2] = adblSumXY[2] + (afData[lData] * lfDenominator);
        }

        // The table entry for window i is written even when point i itself was missing, using the
        // sums so far.
        lData = lData + lStep;
        if (q != 0.0)
        {

          lfDenominatorReciprocal = 1 / q;

          adblSumY[1] = adblSumX[1] * lfDenominatorReciprocal;
          adblSumY[2] = adblSumX[2] * lfDenominatorReciprocal;
          adblSumY[3] = adblSumX[3] * lfDenominatorReciprocal;
          adblSumY[4] = adblSumX[4] * lfDenominatorReciprocal;

          adblSumYH[1] = adblSumYY[1] * lfDenominatorReciprocal;
          adblSumYH[2] = adblSumYY[2] * lfDenominatorReciprocal;
          adblSumXbarX[1] = adblSumXY[1] * lfDenominatorReciprocal;
          adblSumXbarX[2] = adblSumXY[2] * lfDenominatorReciprocal;

          // Central moments: var(x), cov(x,x²), var(x²), then cov(x,y), cov(x²,y) and var(y).
          adblSumXX[1] = adblSumY[2] - (adblSumY[1] * adblSumY[1]);
          adblSumXX[2] = adblSumY[3] - (adblSumY[1] * adblSumY[2]);
          adblSumXX[3] = adblSumY[4] - (adblSumY[2] * adblSumY[2]);
          adblSumXH[1] = adblSumXbarX[1] - (adblSumY[1] * adblSumYH[1]);
          adblSumXH[2] = adblSumXbarX[2] - (adblSumY[2] * adblSumYH[1]);
          adblSumXH[3] = adblSumYH[2] - (adblSumYH[1] * adblSumYH[1]);

          madblDvarys[(int)enuPolyOrder.enuLINE, i] = adblSumXH[1];
          madblXvarys[(int)enuPolyOrder.enuLINE, i] = adblSumXX[1];
          madblDvarys[2, i] = adblSumXH[2];
          madblXvarys[2, i] = adblSumXX[2];
          madblDvarys[3, i] = adblSumXH[3];
          madblXvarys[3, i] = adblSumXX[3];

          // Flat data or a single point skips both fits, leaving that window's coefficients as
          // cleared.
          if (!IsZero(adblSumXH[3]) & !IsZero(adblSumXX[1]))
          {
            // Line
            // START:   Change Required to match VALTA code.
            madblCoefB2[(int)enuPolyOrder.enuLINE, i] = 0.0;
            // Example: data 10, 12, 14 gives var x = 2/3, cov = 4/3, so B1 = 2, A0 = 12 − 2·2 = 8,
            // S2 = 8/3 = var y and R² = 1.
            madblCoefB1[(int)enuPolyOrder.enuLINE, i] = adblSumXH[1] / adblSumXX[1];
            madblCoefA0[(int)enuPolyOrder.enuLINE, i] = adblSumYH[1] - (adblSumY[1] * madblCoefB1[(int)enuPolyOrder.enuLINE, i]);
            madblCoefS2[(int)enuPolyOrder.enuLINE, i] = adblSumXH[1] * madblCoefB1[(int)enuPolyOrder.enuLINE, i];
            madblCoefR2[(int)enuPolyOrder.enuLINE, i] = madblCoefS2[(int)enuPolyOrder.enuLINE, i] / adblSumXH[3];
            // SS2 = B1*SCY1+B2*SCY2
            // RR2 = SS2/SYBC
            madblCoefE2[(int)enuPolyOrder.enuLINE, i] = adblSumXH[3] - madblCoefS2[(int)enuPolyOrder.enuLINE, i];
            // END:     Change
            // Quad
            lfDenominator = adblSumXX[2] * adblSumXX[2] - adblSumXX[1] * adblSumXX[3];
            // With two points this is 0.75² − 0.25·2.25 = 0, so a window of two gets no quadratic.
            if (!IsZero(lfDenominator))
            {
              // Solves the two normal equations for B1 and B2 by Cramer's rule.
              madblCoefB2[(int)enuPolyOrder.enuQUAD, i] = (adblSumXH[1] * adblSumXX[2] - adblSumXH[2] * adblSumXX[1]) / lfDenominator;
              madblCoefB1[(int)enuPolyOrder.enuQUAD, i] = (adblSumXH[2] * adblSumXX[2] - adblSumXH[1] * adblSumXX[3]) / lfDenominator;
              madblCoefA0[(int)enuPolyOrder.enuQUAD, i] = (adblSumYH[1] - (adblSumY[1] * madblCoefB1[(int)enuPolyOrder.enuQUAD, i]) - (adblSumY[2] * madblCoefB2[(int)enuPolyOrder.enuQUAD, i]));

              // ss2 = xh1 * b1 + xh2 * b2  
              // rr2 = ss2 / yh          
              madblCoefS2[(int)enuPolyOrder.enuQUAD, i] = adblSumXH[1] * madblCoefB1[(int)enuPolyOrder.enuQUAD, i] + adblSumXH[2] * madblCoefB2[(int)enuPolyOrder.enuQUAD, i];
              madblCoefR2[(int)enuPolyOrder.enuQUAD, i] = madblCoefS2[(int)enuPolyOrder.enuQUAD, i] / adblSumXH[3];

              madblCoefE2[(int)enuPolyOrder.enuQUAD, i] = adblSumXH[3] - madblCoefS2[(int)enuPolyOrder.enuQUAD, i];
            }
          }
        }
      }


      // Trend will be monotonic
      if (mbMonotonize)
      {
        Monotonize();
      }
    }

    private bool IsZero(double fArg)
    {
      return Math.Abs(fArg) < mfALMOST_ZERO;
    }

    private bool IsGoodIndex(int lBars)
    {
      return lBars >= 1 & lBars <= mlSize;
    }

    private void ZeroData()
    {
      int i, j;
      int i_loopTo = mlSize;
      for (i = 1; i <= i_loopTo; i++)
      {
        j = (int)enuPolyOrder.enuLINE;
        do
        {
          madblCoefA0[j, i] = 0.0;
          madblCoefB1[j, i] = 0.0;
          madblCoefB2[j, i] = 0.0;
          madblCoefR2[j, i] = 0;
          j++;
        }
        while (j <= 2);

        madblDvarys[(int)enuPolyOrder.enuLINE, i] = 0;
        madblDvarys[2, i] = 0;
        madblDvarys[3, i] = 0;
        madblXvarys[(int)enuPolyOrder.enuLINE, i] = 0;
        madblXvarys[2, i] = 0;
        madblXvarys[3, i] = 0;
      }
    }

    private void Class_Initialize_Renamed()
    {
      mlSize = 0;
      mbMonotonize = false;
      mbMonoAtZero = false;
      RSquared = mfDEFAULT_R2;
    }

    public CTrendLine()
    {
      Class_Initialize_Renamed();
    }

    /// <summary>
    /// Must run before any fit or read, since the tables are allocated only here; rows are sized to
    /// nSize+1 so window length indexes them directly.
    /// </summary>
    public void Create(int nSize)
    {
      mlSize = nSize;
      madblCoefA0 = new double[3, mlSize + 1];
      madblCoefB1 = new double[3, mlSize + 1];
      madblCoefB2 = new double[3, mlSize + 1];
      madblCoefR2 = new double[3, mlSize + 1];
      madblCoefE2 = new double[3, mlSize + 1];
      madblCoefS2 = new double[3, mlSize + 1];
      madblDvarys = new double[4, mlSize + 1];
      madblXvarys = new double[4, mlSize + 1];
    }
  }
}
