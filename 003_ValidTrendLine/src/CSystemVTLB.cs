using System;
using System.Drawing;
using CallaRo;

namespace ValidTrendLine
{
  /// <summary>
  /// Valid Trend Line Break system. Parameters are read back by their enuPARMS position, so the
  /// name, type, default, range and combo arrays below must all keep the same order.
  /// </summary>
  public class CSystemVTLB : CSystemBase
  {
    private enum enuPARMS
    {
      enuParmBreakMove, 
      enuParmTrendMove, 
      enuParmMinBars, 
      enuParmCorrelation, 
      enuParmConfirms, 
      enuParmAnnotate, 
      /// <summary>
      /// Always last: its value is the parameter count used to size the arrays below.
      /// </summary>
      enuNumParameters
    }

    // The constructor is where we initialize our system.
    //
    public CSystemVTLB()
    {
      // Description for the indicator:
      string lstrDesc = "The Valid Trend Line indicator is a trend line indicator, with " + 
                        "identifiable break points. The VTL-B system fires long when the " + 
                        "indicator crosses the trend in the downward direction, and it fires " + 
                        "short when the indicator crosses the trend in the upward direction.";

      // Default colors for the plotting:
      Color[] llngLineColors = new Color[2] { Color.DarkRed, Color.Green };
      // Left at the default style for both lines; index 0 is the down line and index 1 the up
      // line, matching the names and colours.
      enuLineStyle[] lenuLineStyles = new enuLineStyle[2];
      string[] lstrLineNames = new string[2] { "Down", "Up" };

      // All the informative parameters:
      const short lTOTAL_PARAMS = (short)enuPARMS.enuNumParameters;

      string[] lstrParamNames = new string[lTOTAL_PARAMS] { "Break Move Percent", 
                                                            "Trend Move Percent", 
                                                            "Minimum bars", 
                                                            "Correlation Coefficient", 
                                                            "Break Confirms", 
                                                            "Show all Lines / Annotate" };

      // Sized as 6 by hand, so it must grow with enuNumParameters if a parameter is added.
      enuParamType[] lenuParamTypes = new enuParamType[6] { enuParamType.enuParamInt,
                                                            enuParamType.enuParamInt,
                                                            enuParamType.enuParamLong, 
                                                            enuParamType.enuParamInt, 
                                                            enuParamType.enuParamInt, 
                                                            enuParamType.enuParamCombo };

      // These are the default parameter values:
      float[] lfParamValue = new float[] {0, 0, 5, 0.95f, 0, 0};

      //  These are the VAL Optimization Minimum Values, Maximum Values and Steps:
      float[] lfMinParamValue = new float[] {0, 0, 5, 0.95f, 0, 1};
      // Optimisation ranges: for example Break Move steps 0, 4, 8, 12, 16, 20, and Correlation
      // steps 0.95, 0.96, 0.97, 0.98.
      float[] lfMaxParamValue = new float[] {20, 20, 9, 0.98f, 2, 3};
      // A step of 0 for the annotate combo keeps the optimiser from stepping through its values.
      float[] lfStepParamValue = new float[] {4, 4, 1, 0.01f, 1, 0};
      bool[] lDummyVal = new bool[6];

      // These are the display Minimum Values and Maximum Values:
      float[] lfDispMinValue = new float[] {0, 0, 5, 0.95f, 0, 1};
      float[] lfDispMaxValue = new float[] {20, 20, 9, 0.98f, 2, 3};

      // These are used when the indicator is put on a chart and we have to 
      // assign a value to [ NS-Parameter-N ]
      //
      bool[] lbVisible = new bool[lTOTAL_PARAMS] { false, false, false, false, false, true };
      // Only the annotate parameter is visible, and 3 is given as its display setting.
      int[] loDispParm = new int[lTOTAL_PARAMS] { 0, 0, 0, 0, 0, 3 };
      // The combo values 1 to 3 pair by position with the three names on the next line.
      int[][] lavComboVals = new int[][] { new int[] {}, new int[] {}, new int[] {}, new int[] {}, new int[] {}, new int[] {1, 2, 3} };
      string[][] lasComboNames = new string[][] { new string[] {}, new string[] {}, new string[] {}, new string[] {}, new string[] {}, new string[] { "Do Not Show Lines", "Plot All Lines", "Plot And Annotate" } };

      // This is essential:
      InitializeSystem(enuSystemClass.enuSMALine);

      // Initialize the description of the indicator:
      InitializeDescription("Valid Trend Line Break", "VTL-B", lstrDesc);

      // Initialize the display settings.
      InitializeDisplaySettings(2, lstrLineNames, llngLineColors, lenuLineStyles, null);

      // Initialize the indicator's parameters and their default values
      InitializeParameters(lTOTAL_PARAMS, lstrParamNames, lenuParamTypes, lfParamValue);

      // Initialize display settings for the indicator's parameters.  This is used in the
      // Indicator Add Dialog in addition to the VAL Optimization routines.
      InitializeParameterDisplaySettings(lfDispMinValue, lfDispMaxValue, lDummyVal, loDispParm, lavComboVals, lasComboNames);

      // Initialize the min max values for VAL Optimization:
      InitializeOptimization(lfMinParamValue, lfMaxParamValue, lfStepParamValue, lDummyVal);
    }

    // This function should return the indicator's warmup period:
    public override int WarmupPeriod(ref float[] afMaxParm)
    {
      // Fixed at 32, the same fit length passed to SetTrendLineParameters, so enough bars exist
      // before the first full-length fit.
      return (32);
    }

    // Use this function to add signals to a chart.  The core code in
    // VAL grabs the market data and then calls this function which will
    // calculate the indicator and store the values in the signal handler.
    public override void CreateSignals(int lStartRec, int lEndRec, CNSDPBase oDP, CSignalsBase oSignals, CIndicatorLibBase oIndicators)
    {
      RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, null);
    }

    public override void CreatePlot(CNSDPBase oDP, CSignalsBase oSignals, CIndicatorLibBase oIndicators, CSystemPlotBase oPlot)
    {
      // A plot always covers every record, from 0 to NumRec - 1.
      RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot);
    }

    /// <summary>
    /// Shared by signal and plot creation; a new CValidTrendLine is built each call, so no state
    /// carries over between runs.
    /// </summary>
    private void RunSignals(int lStartRec, int lEndRec, CNSDPBase oDP, IOTSignals oSignals, CIndicatorLibBase oIndicators, IOTSystemPlot oPlot)
    {
      CValidTrendLine lCValidTrendLine = new CValidTrendLine();

      // Float parameters are rounded before the Int16 conversion, so a minimum-bars value of 6.6
      // becomes 7 rather than being truncated; 32 is the fit length.
      lCValidTrendLine.SetTrendLineParameters(Convert.ToInt16(Math.Round(mafParamValue[(int)enuPARMS.enuParmMinBars])), 32, mafParamValue[(int)enuPARMS.enuParmCorrelation]);
      lCValidTrendLine.SetSignalParameters(Convert.ToInt16(Math.Round(mafParamValue[(int)enuPARMS.enuParmConfirms])), mafParamValue[(int)enuPARMS.enuParmTrendMove], mafParamValue[(int)enuPARMS.enuParmBreakMove]);
      lCValidTrendLine.SetAnnotate(Convert.ToInt16(Math.Round(mafParamValue[(int)enuPARMS.enuParmAnnotate])));

      // Colours, widths and styles at index 0 go to the down line and index 1 to the up line.
      lCValidTrendLine.CalcTrendline(lStartRec, lEndRec, oDP, oSignals, oPlot, false, null, null, manLineColor[0], manLineWidth[0], manLineStyle[0], manLineColor[1], manLineWidth[1], manLineStyle[1]);
    }

  }

}
