' Hands pattern detection to GenerateCandleSignals, passing a pattern code, the four price arrays,
' the signal collection, an optional plot and the line settings. The constructor registers the
' system class, names and one display colour. CreateSignals runs the detection over the window it
' receives, with no plot object and bPlot False. CreatePlot runs it over every record with the
' plot object and bPlot True. RunSignals is not Shared, and it passes manLineColor, manLineStyle
' and manLineWidth, which this class does not declare.
Option Strict On

Imports System.Drawing
Imports CallaRo

Public Class CSystemCNHMR
    Inherits CallaRo.CSystemBase

    Public Sub New()

        ' *****************************************************************
        ' * This system checks for the Hammer Candle Pattern with or      *
        ' * without another criteria                                      *
        ' *****************************************************************

        Const STR_DESCRIPTION As String = "The Hammer pattern is formed by a short body at the top of a long tail.  The Hammer pattern generates buy signals when found at the bottom of an intermediate downtrend, and sell signals when found at the top of inter."

        ' One colour and a one-element line-style array; UBound(alColor) + 1 gives a series count
        ' of 1.
        Dim alColor() As Color = {Color.Green}
        Dim aiLineStyle(0) As CallaRo.enuLineStyle
        InitializeSystem(CallaRo.enuSystemClass.CandlePattern)
        InitializeDescription("Candle Pattern: Hammer/Hanging Man", "CN-HMR", STR_DESCRIPTION)
        InitializeDisplaySettings(UBound(alColor) + 1, Nothing, alColor, aiLineStyle, Nothing)

    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Return "a Hammer/Hanging Man Candle Pattern"
        End Get
    End Property

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' The warmup reported is eight bars. This class reads no earlier bars itself; all bar
        ' access happens inside GenerateCandleSignals.
        Return 8
    End Function
    ''' <summary>
    ''' Passes Nothing for the plot and False for bPlot, so only signals are requested on this path.
    ''' oIndicators is not used.
    ''' </summary>
    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, _
                                ByVal lEndRec As Integer, _
                                ByVal oDP As CallaRo.CNSDPBase, _
                                ByVal oSignals As CallaRo.CSignalsBase, _
                                ByVal oIndicators As CallaRo.CIndicatorLibBase)
        '*******************************************************************************
        '* Run Signals
        '*
        '* Parameters:
        '*     Same as IComponents
        '*******************************************************************************

        'Run Signals for the recent bar
        RunSignals(lStartRec, lEndRec, oDP, oSignals, Nothing, False)
        '*******************************************************************************

    End Sub
    ''' <summary>
    ''' Passes the plot object and True, so the same call both adds signals and receives the plot.
    ''' oIndicators is not used.
    ''' </summary>
    Public Overrides Sub CreatePlot(ByVal oDP As CallaRo.CNSDPBase, _
                                ByVal oSignals As CallaRo.CSignalsBase, _
                                ByVal oIndicators As CallaRo.CIndicatorLibBase, _
                                ByVal oPlot As CallaRo.CSystemPlotBase)
        '*******************************************************************************
        '* Run Signals
        '*
        '* Parameters:
        '*     Same as IComponents
        '*******************************************************************************

        'Run Signals for the whole data range.
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oPlot, True)
        '*******************************************************************************

    End Sub

    Private Sub RunSignals(ByVal lStartRec As Integer, _
                           ByVal lEndRec As Integer, _
                           ByVal oDP As CallaRo.CNSDPBase, _
                           ByVal oSignals As CallaRo.CSignalsBase, _
                           ByVal oPlot As CallaRo.CSystemPlotBase, _
                           ByVal bPlot As Boolean)
        '*******************************************************************************
        '* Runs Signals for this system
        '*******************************************************************************

        'if no data then exit
        If (lEndRec < lStartRec) Then
            ' An empty or inverted window returns before GenerateCandleSignals is reached.
            Exit Sub
        End If

        ' Pattern selector passed unchanged to GenerateCandleSignals; this class gives it no other
        ' use.
        Dim iCandlePattern As Integer = 1

        ' The arrays go in the order High, Low, Close, Open. This differs from the Open, Close,
        ' High, Low order that other systems pass to CandleMeasurements, so reordering them would
        ' silently swap prices.
        GenerateCandleSignals(lStartRec, lEndRec, iCandlePattern, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, oDP.ArrOpen, oSignals, oPlot, bPlot, manLineColor, manLineStyle, manLineWidth)
        '*******************************************************************************

    End Sub
    '*******************************************************************************
End Class
