' Two simple moving average crossover system built on CSystemBase. The constructor registers a
' fast and a slow average line and their two period parameters. CreatePlot runs the shared
' RunSignals over every record with drawing, while CreateSignals runs it over a given range
' without drawing. RunSignals computes both averages of closes and adds a long signal on the bar
' where the fast average moves above the slow one, and a short signal where it moves below.
Imports System.Drawing
Imports CallaRo

Public Class CTurtleDualSMA
    Inherits CSystemBase

    Public Sub New()

        Const STR_DESCRIPTION As String = "This system generates signals based on a two (simple) moving average crossover"
        Dim asName(1) As String, anColor(1) As Color, anStyle(1) As enuLineStyle, anWidth(1) As Short
        Dim astrParameterNames(1) As String, aetParameterTypes(1) As enuParamType
        Dim afParamValue(1) As Single, afParamIncr(1) As Single, afParamStart(1) As Single
        Dim afOptParamIncr(1) As Single, afOptParamStart(1) As Single, afOptParamStop(1) As Single
        Dim abActiveOptParams(1) As Boolean

        asName(0) = "FastSMA" : asName(1) = "SlowSMA"
        anColor(0) = Color.Blue : anColor(1) = Color.Red
        anWidth(0) = 1 : anWidth(1) = 1
        astrParameterNames(0) = "Fast Periods" : astrParameterNames(1) = "Slow Periods"
        aetParameterTypes(0) = enuParamType.UINT : aetParameterTypes(1) = enuParamType.UINT
        ' Defaults are 150 bars for the fast average and 250 for the slow.
        afParamValue(0) = 150 : afParamValue(1) = 250
        afParamIncr(0) = 2 : afParamIncr(1) = 2
        afParamStart(0) = 500 : afParamStart(1) = 500
        afOptParamIncr(0) = 2 : afOptParamIncr(1) = 2
        afOptParamStart(0) = 500 : afOptParamStart(1) = 500
        afOptParamStop(0) = 10 : afOptParamStop(1) = 10

        InitializeSystem(enuSystemClass.CYCLE)
        InitializeDescription("Turtle Dual SMA", "TT-2SMA", STR_DESCRIPTION)
        InitializeDisplaySettings(2, asName, anColor, anStyle, anWidth)
        InitializeParameters(2, astrParameterNames, aetParameterTypes, afParamValue)
        InitializeParameterDisplaySettings(afParamIncr, afParamStart)
        InitializeOptimization(afOptParamIncr, afOptParamStart, afOptParamStop, abActiveOptParams)

    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True, manLineColor, manLineStyle, manLineWidth, ParameterValue(0), ParameterValue(1))

    End Sub

    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        ' Nothing is passed for the plot with bPlot False, so only signals are added.
        RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, Nothing, False, manLineColor, manLineStyle, manLineWidth, ParameterValue(0), ParameterValue(1))

    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer

        ' Returns the largest value of either parameter, Fast Periods or Slow Periods.
        Return Math.Max(afMaxParam(0), afMaxParam(1))

    End Function

    Private Shared Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean, ByVal anColor() As Integer, ByVal anStyle() As enuLineStyle, ByVal anWidth() As Short, ByVal nFPeriods As Integer, ByVal nSPeriods As Integer)

        Dim nNumRec As Integer, nStartDataRec As Integer
        Dim nRec As Integer

        nNumRec = nEndRec - nStartRec + 1
        ' The first tested bar depends only on Slow Periods; with 250 it is bar 251, and bar 250
        ' is also read as its previous bar.
        nStartDataRec = nSPeriods + 1
        If nNumRec < nStartDataRec Then Exit Sub

        ' Both arrays are indexed by absolute record number up to nEndRec + 1.
        Dim afFastMA(nEndRec + 1) As Single, afSlowMA(nEndRec + 1) As Single

        ' A False return from either average call ends the method with no signals.
        If Not (oIndicators.indSimpleMovAvg(nStartRec, nNumRec, oDP.ArrClose, nFPeriods, afFastMA)) Then Exit Sub
        If Not (oIndicators.indSimpleMovAvg(nStartRec, nNumRec, oDP.ArrClose, nSPeriods, afSlowMA)) Then Exit Sub

        For nRec = nStartDataRec To nEndRec
            ' The fast average must have been at or below the slow one on the prior bar, so each
            ' crossover fires once. Example: fast 101 over slow 100, after fast 99 and slow 100 on
            ' the prior bar, adds GOLONG.
            If (afFastMA(nRec) > afSlowMA(nRec)) And (afFastMA(nRec - 1) <= afSlowMA(nRec - 1)) Then
                oSignals.AddSignal(enuSignals.GOLONG, nRec)
            ElseIf (afFastMA(nRec) < afSlowMA(nRec)) And (afFastMA(nRec - 1) >= afSlowMA(nRec - 1)) Then
                oSignals.AddSignal(enuSignals.GOSHORT, nRec)
            End If
        Next nRec

        ' Only CreatePlot sets bPlot, and drawing starts at the first tested bar.
        If bPlot Then
            oPlot.PlotPriceIndicator(nStartDataRec, nEndRec, afFastMA, anColor(0), anStyle(0), anWidth(0))
            oPlot.PlotPriceIndicator(nStartDataRec, nEndRec, afSlowMA, anColor(1), anStyle(1), anWidth(1))
        End If

    End Sub

End Class
