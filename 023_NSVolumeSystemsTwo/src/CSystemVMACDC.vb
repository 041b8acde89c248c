Option Strict Off
Option Explicit On

Imports System.Math
Imports CallaRo

''' <summary>
''' Crossover system between a Volume Weighted MACD and an EMA of it. Parameters 1 and 2 are the
''' MACD's short and long periods. Parameter 0 is the EMA period.
''' </summary>
Public Class CSystemVMACDC
    Inherits CSystemBase

    ''' <summary>
    ''' Three parameters as RunSignals reads them (EMA 9 of a 12/26 volume weighted MACD) and the
    ''' two lines it plots.
    ''' </summary>
    Public Sub New()
        Dim sDesc As String = "Crossover of the Volume Weighted MACD and its exponential moving average: " & _
                              "long when the MACD crosses above its average, short when it crosses below."
        Dim asLineNames() As String = {"VWMACD", "EMA"}
        Dim aclrLineColor() As Color = {Color.Orange, Color.DarkGray}
        Dim aenuLineStyle() As enuLineStyle = {enuLineStyle.Solid, enuLineStyle.Dash}
        Dim asParamName() As String = {"EMA Periods", "Short Periods", "Long Periods"}
        Dim aenuParamType() As enuParamType = {enuParamType.Int, enuParamType.Int, enuParamType.Int}
        Dim afDefaultValue() As Single = {9, 12, 26}
        Dim afOptStartValue() As Single = {3, 6, 14}
        Dim afOptEndValue() As Single = {21, 20, 50}
        Dim afOptStepValue() As Single = {2, 2, 4}
        Dim abUseParam(2) As Boolean

        InitializeSystem(enuSystemClass.Crossover)
        InitializeDescription("Volume Weighted MACD - Crossover", "VMACD-C", sDesc)
        InitializeDisplaySettings(2, asLineNames, aclrLineColor, aenuLineStyle, Nothing)
        InitializeParameters(3, asParamName, aenuParamType, afDefaultValue)
        InitializeOptimization(afOptStartValue, afOptEndValue, afOptStepValue, abUseParam)
    End Sub

    '**********************************************************************
    ' Purpose: Calculates the warmup period for data plotting
    '
    ' Comments:
    '
    ' Modification history:
    '
    ' 4/14/09 - Adjusted warmup period (copy & paste error)
    ' 5/19/09    Created
    '**********************************************************************
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' Same value RunSignals uses, plus one. Changing one formula without the other moves the
        ' first plotted and signalled record.
        WarmupPeriod = Max(CInt(ParameterValue(2)), Max(CInt(ParameterValue(0)), CInt(ParameterValue(1))))
    End Function
    '**********************************************************************
    ' CreateSignals - Run this system from the beginning
    '                 of the data until the last record (lEndRec)
    ' Parameters: lStartRec - First record to analyse
    '             lEndRec   - Last record to analysze
    ' Purpose: The system sub decides what type of flying that needs to be
    '          done given the users parameters, market data, and indicators
    '          Every time a pilot wants to fly, the system is there to analyze
    '          the situation and determine whether or not it is appropriate
    '          to fly.
    '
    ' Comments: Only override 1 of the combinations above.  The combination
    '           that you override depends on what your system requires.
    '           CreateSignals is overridden when you do not require a
    '           CSystemPlot object, but it can use one.  CreateSignalsEx is
    '           overridden when you need a CSystemPlot object.  If you create
    '           signals without it, they are not guaranteed to match what
    '           is displayed on the chart as the current bar may not be
    '           up to date.
    '
    '           lStartRec should be set to 0 when plot is not present.
    '           lEndRec should be set NumRec - 1 when plot is not present.
    '
    ' Modification history:
    '
    ' 05/19/09    Created
    '
    '**********************************************************************
    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, _
                              ByVal lEndRec As Integer, _
                              ByVal oDP As CNSDPBase, _
                              ByVal oSignals As CSignalsBase, _
                              ByVal oIndicators As CIndicatorLibBase)

        ' No plot object is passed and bPlot is False, so RunSignals never touches oPlot on this
        ' path.
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

    End Sub
    '**********************************************************************
    ' Purpose: Same as CreateSignals, only with a plot. Run this system from
    '          the beginning of the data until the last record (lEndRec)
    '          using the CSystemPlot to display the output.
    '
    ' Parameters: oDP - Price data, includes all DP information
    '             oSignals - Buy/sell signals and values not plotted on
    '                  chart.
    '             oIndicators - Library of technical indicators
    '
    ' Comments: This routine should always call CreateSignals to
    '           generate the buy/sell signals.  This routine also
    '           generates the data needed for plotting in the oPlot
    '           collection.
    '
    '**********************************************************************
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, _
                              ByVal oSignals As CSignalsBase, _
                              ByVal oIndicators As CIndicatorLibBase, _
                              ByVal oPlot As CSystemPlotBase)

        ' The plot path always covers the whole data set, records 0 to NumRec - 1.
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

    End Sub
    '***************************************************************************
    ' PURPOSE:  Calculate Buy/Sell Signals and plot (optional) values to
    '           choose best trading period
    ' if bPlot is true, the routine generates the values to be plotted
    '***************************************************************************
    Private Sub RunSignals(ByVal lStartRec As Integer, _
                        ByVal lEndRec As Integer, _
                        ByVal oDP As CNSDPBase, _
                        ByVal oSignals As IOTSignals, _
                        ByVal oIndicators As CIndicatorLibBase, _
                        ByVal oPlot As IOTSystemPlot, _
                        ByVal bPlot As Boolean)

        ' array declarations
        Dim afVWMACD() As Single        ' array of values
        Dim afEMA() As Single           ' array of values
        Dim afMinArray() As Single      ' used for plotting scalee
        Dim afMaxArray() As Single      ' used for plotting scalee
        Dim lNumRec As Integer          ' number of records to process

        ' other variable declarations
        Dim bValidDP As Boolean         ' used for calls to CEncap routines
        Dim lWarmupPeriod As Integer    ' warmup period
        Dim oVWMACD As CIndicatorBase

        If lEndRec < lStartRec Then
            Exit Sub
        End If

        ' Mirrors CVolWeightedMACD.ValidParameters, which requires short < long. Here a violation
        ' just returns with no signals.
        If mafParamValue(1) >= mafParamValue(2) Then
            ' Must have ShortTerm < Longterm
            Exit Sub
        End If

        ' there are 3 warm up periods
        lWarmupPeriod = Max(CInt(mafParamValue(2)), Max(CInt(mafParamValue(0)), _
                            CInt(mafParamValue(1)))) - 1

        ' Check all Start dates
        If lStartRec + lWarmupPeriod > lEndRec Then
            ' With 9, 12, 26 the offset is 25, so at least 26 records from lStartRec are needed.
            Exit Sub    ' no signals
        End If

        ' Inclusive count. Records 0 to 99 give 100.
        lNumRec = lEndRec - lStartRec + 1

        ' Calculate VWMACD
        oVWMACD = New CVolWeightedMACD
        ' System parameters 1 and 2 become the MACD's Short and Long Periods.
        oVWMACD.ParameterValue(0) = CInt(mafParamValue(1))
        oVWMACD.ParameterValue(1) = CInt(mafParamValue(2))
        ' The MACD is computed over all records, and one array receives the single series returned
        ' for both directions.
        If Not oVWMACD.GetEntryFilterData(oDP, oIndicators, afVWMACD, afVWMACD, bValidDP) Then
            Exit Sub
        End If


        ' Calculate EMA of VWMACD
        If Not oIndicators.indExpMovAvg(lStartRec, lNumRec, _
                afVWMACD, CInt(mafParamValue(0)), afEMA) Then
            ' The EMA is requested only for the window lStartRec to lEndRec, while the MACD covers
            ' all records.
            Exit Sub
        End If

        ' Find signals
        CrossoverSignals(lStartRec + lWarmupPeriod, lEndRec, afVWMACD, afEMA, oSignals)

        ' Plot arrays
        If bPlot Then
            ' Get min/max values for scale plot
            afMinArray = oIndicators.indMinArray(lStartRec, lNumRec, afEMA, afVWMACD)
            ' Min and max are taken across both lines, so they share one scale.
            afMaxArray = oIndicators.indMaxArray(lStartRec, lNumRec, afEMA, afVWMACD)

            ' Set scale on the plot
            oPlot.PlotFullScaleAuto(afMinArray, afMaxArray)

            ' Plot the indicators.
            oPlot.PlotFullIndicator(lStartRec + lWarmupPeriod, _
                 lEndRec, afVWMACD, manLineColor(0), manLineStyle(0), manLineWidth(0), _
                 afMinArray, afMaxArray)
            ' Both lines start at the warmup offset, the same record where signals start.
            oPlot.PlotFullIndicator(lStartRec + lWarmupPeriod, _
                 lEndRec, afEMA, manLineColor(1), manLineStyle(1), manLineWidth(1), _
                 afMinArray, afMaxArray)

            ' Plot the signals.
            oPlot.PlotFullSignals(oSignals, afMinArray, afMaxArray)
        End If

    End Sub
End Class
