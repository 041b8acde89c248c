Option Strict Off
Option Explicit On

Imports System.Math
Imports CallaRo

''' <summary>
''' Crossover system on two Volume Flow Oscillators. Parameter 0 is the oscillator's Periods for
''' both lines. Parameter 1 is the short line's Smoothing and parameter 2 is the long line's
''' Smoothing.
''' </summary>
Public Class VolumeFlowSystem
    Inherits CSystemBase

    ''' <summary>
    ''' Three parameters as RunSignals reads them (a 20-period Volume Flow Oscillator smoothed over
    ''' 5 and over 10) and the two lines it plots.
    ''' </summary>
    Public Sub New()
        Dim sDesc As String = "Crossover of two Volume Flow Oscillators of the same periods: long when the " & _
                              "short-smoothed line crosses above the long-smoothed one, short when it crosses below."
        Dim asLineNames() As String = {"Short Smoothed", "Long Smoothed"}
        Dim aclrLineColor() As Color = {Color.Blue, Color.Aqua}
        Dim aenuLineStyle() As enuLineStyle = {enuLineStyle.Solid, enuLineStyle.Solid}
        Dim asParamName() As String = {"Periods", "Short Smoothing", "Long Smoothing"}
        Dim aenuParamType() As enuParamType = {enuParamType.Int, enuParamType.Int, enuParamType.Int}
        Dim afDefaultValue() As Single = {20, 5, 10}
        Dim afOptStartValue() As Single = {10, 2, 6}
        Dim afOptEndValue() As Single = {50, 10, 30}
        Dim afOptStepValue() As Single = {5, 1, 2}
        Dim abUseParam(2) As Boolean

        InitializeSystem(enuSystemClass.Crossover)
        InitializeDescription("Volume Flow - Crossover", "VFC-C", sDesc)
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
' 5/19/09    Created
'**********************************************************************
Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

    ' Largest of the three parameters. For example 20, 5, 10 gives 20. RunSignals uses one less
    ' than this as its first signal offset.
    WarmupPeriod = Max(CInt(ParameterValue(2)), Max(CInt(ParameterValue(0)), CInt(ParameterValue(1))))

    End Function

'END_FUNCTION_MARKER

'BEGIN_SUB_MARKER
'**********************************************************************
' CreateSignals - Run this system from the beginning
'                 of the data until the last record (lEndRec)
' Parameters: lStartRec - First record to analyse
'             lEndRec   - Last record to analysze
' Purpose: The system sub decides what type of flying that needs to be
'          done given the users parameters, market data, and indicators
'          Every time a pilot wants to fly, the system is there to analyze
'          the situation and determine whether or not it is appropriate
'          to fly.  In this case, VFCC.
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

    ' No plot object is passed and bPlot is False, so RunSignals never touches oPlot on this path.
    RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

    End Sub
'END_SUB_MARKER

'BEGIN_SUB_MARKER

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

'END_SUB_MARKER

'***************************************************************************
' PURPOSE:  Calculate Buy/Sell Signals and plot (optional) values to
'           choose best trading period
' if bPlot is true, the routine generates the values to be plotted
'**************************************************************************
Private Sub RunSignals(ByVal lStartRec As Integer, _
                       ByVal lEndRec As Integer, _
                       ByVal oDP As CNSDPBase, _
                       ByVal oSignals As IOTSignals, _
                       ByVal oIndicators As CIndicatorLibBase, _
                       ByVal oPlot As IOTSystemPlot, _
                       ByVal bPlot As Boolean)

    Dim afShort() As Single         ' Array of ShortTerm Dual VFC
    Dim afLong() As Single          ' Array of LongTerm Dual VFC
    Dim afMinArray() As Single      ' Used for plotting scalie only
    Dim afMaxArray() As Single      ' Used for plotting scalie only
    Dim lNumRec As Integer          ' Number of records to process

    Dim bValidDP As Boolean
    Dim oDVFC As CIndicatorBase
    Dim lWarmupPeriod As Integer

    ' Do basic validations
    If lEndRec < lStartRec Then
        Exit Sub
    End If

    ' Short smoothing must be strictly less than long smoothing. Equal or reversed values return
    ' quietly with no signals and no plot.
    If mafParamValue(1) >= mafParamValue(2) Then
        ' Must have ShortTerm < Longterm
        Exit Sub
    End If

    ' there are 3 warm up periods
    lWarmupPeriod = Max(CInt(mafParamValue(2)), Max(CInt(mafParamValue(0)), CInt(mafParamValue(1)))) - 1

    ' Check all Start dates
    If lStartRec + lWarmupPeriod > lEndRec Then
        ' With 20, 5, 10 the offset is 19, so at least 20 records from lStartRec are needed. Fewer
        ' leaves oSignals untouched.
        Exit Sub    ' no signals
    End If

    ' Inclusive count. Records 0 to 99 give 100.
    lNumRec = lEndRec - lStartRec + 1

    ' Calculate Short term
    oDVFC = New CVolumeFlowOscillator
    ' CInt rounds the Single parameters to whole periods before they reach the oscillator.
    oDVFC.ParameterValue(0) = CInt(mafParamValue(0))
    oDVFC.ParameterValue(1) = CInt(mafParamValue(1))
    ' The oscillator returns one smoothed series for both directions, so one array receives it. It
    ' is computed over all records, not just lStartRec to lEndRec.
    If Not oDVFC.GetEntryFilterData(oDP, oIndicators, afShort, afShort, bValidDP) Then
        Exit Sub
    End If

    ' Calculate Long term
    oDVFC.ParameterValue(1) = CInt(mafParamValue(2))
    ' The same oscillator object is reused. Only Smoothing changes here, and Periods keeps
    ' parameter 0 from above.
    If Not oDVFC.GetEntryFilterData(oDP, oIndicators, afLong, afLong, bValidDP) Then
        Exit Sub
    End If

    ' Find signals
    CrossoverSignals(lStartRec + lWarmupPeriod, lEndRec, afShort, afLong, oSignals)

    ' Plot arrays
    If bPlot Then
        ' Get min/max values for scale plot
        afMinArray = oIndicators.indMinArray(lStartRec, lNumRec, afShort, afLong)
        ' Min and max are taken across both lines, so they share one scale.
        afMaxArray = oIndicators.indMaxArray(lStartRec, lNumRec, afShort, afLong)

        ' Set scale on the plot
        oPlot.PlotFullScaleAuto(afMinArray, afMaxArray)

        ' do we need to plot vales
        oPlot.PlotFullIndicator(lStartRec + lWarmupPeriod, _
         lEndRec, afShort, manLineColor(0), manLineStyle(0), manLineWidth(0), _
         afMinArray, afMaxArray)
        ' Both lines start at the warmup offset, the same record where signals start, so values
        ' before it are not drawn.
        oPlot.PlotFullIndicator(lStartRec + lWarmupPeriod, _
         lEndRec, afLong, manLineColor(1), manLineStyle(1), manLineWidth(1), _
         afMinArray, afMaxArray)

        ' Plot the signals.
        oPlot.PlotFullSignals(oSignals, afMinArray, afMaxArray)
    End If

    End Sub
End Class
