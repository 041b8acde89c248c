' Bollinger band breakout system built on CSystemBase. The constructor registers three plotted
' lines and two parameters, Periods and Bandwidth. CreatePlot and CreateSignals both pass the
' current parameter values to the shared RunSignals: CreatePlot covers every record and draws,
' while CreateSignals covers a given range without drawing. RunSignals builds bands at the moving
' average plus and minus Bandwidth standard deviations of closes. It signals long when the close
' breaks above the upper band and short when it breaks below the lower band.
Imports System.Drawing
Imports CallaRo

Public Class CTurtleBollingerBreak
    Inherits CSystemBase

    Public Sub New()

        Const STR_DESCRIPTION As String = "This system generates signals based on an Bollinger Band Breakout. "
        Dim asName(2) As String
        ' anStyle is never assigned, so each line style keeps the default enuLineStyle value.
        Dim anColor(2) As Color, anStyle(2) As enuLineStyle, anWidth(2) As Short
        Dim astrParameterNames(1) As String, aetParameterTypes(1) As enuParamType
        Dim afParamValue(1) As Single, afParamIncr(1) As Single, afParamStart(1) As Single
        Dim afOptParamIncr(1) As Single, afOptParamStart(1) As Single, afOptParamStop(1) As Single
        Dim abActiveOptParams(1) As Boolean

        asName(0) = "Simple Moving Average" : asName(1) = "Upper Band" : asName(2) = "Lower Band"
        anColor(0) = Color.Black : anColor(1) = Color.Blue : anColor(2) = Color.Blue
        anWidth(0) = 1 : anWidth(1) = 1 : anWidth(2) = 1
        astrParameterNames(0) = "Periods" : astrParameterNames(1) = "Bandwidth"
        aetParameterTypes(0) = enuParamType.UINT : aetParameterTypes(1) = enuParamType.FLOAT
        ' Defaults are a 350-bar window and bands 2.5 deviations from the average.
        afParamValue(0) = 350 : afParamValue(1) = 2.5
        afParamIncr(0) = 1 : afParamIncr(1) = 0
        afParamStart(0) = 500 : afParamStart(1) = 10
        afOptParamIncr(0) = 1 : afOptParamIncr(1) = 0
        afOptParamStart(0) = 500 : afOptParamStart(1) = 10
        afOptParamStop(0) = 10 : afOptParamStop(1) = 2

        InitializeSystem(enuSystemClass.CYCLE)
        InitializeDescription("Turtle Bollinger Breakout", "TT-BB", STR_DESCRIPTION)
        InitializeDisplaySettings(3, asName, anColor, anStyle, anWidth)
        InitializeParameters(2, astrParameterNames, aetParameterTypes, afParamValue)
        InitializeParameterDisplaySettings(afParamIncr, afParamStart)
        InitializeOptimization(afOptParamIncr, afOptParamStart, afOptParamStop, abActiveOptParams)

    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

        ' Records 0 to NumRec - 1 cover the whole series, and oPlot is passed so the bands are
        ' drawn.
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True, manLineColor, manLineStyle, manLineWidth, ParameterValue(0), ParameterValue(1))

    End Sub

    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, Nothing, False, manLineColor, manLineStyle, manLineWidth, ParameterValue(0), ParameterValue(1))

    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer

        ' Only the Periods maximum sets warm-up; Bandwidth does not change how many bars the
        ' indicators need.
        Return afMaxParam(0)

    End Function

    Private Shared Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean, ByVal anColor() As Integer, ByVal anStyle() As enuLineStyle, ByVal anWidth() As Short, ByVal nPeriods As Integer, ByVal fBandWidth As Single)

        Dim nNumRec As Integer, nStartDataRec As Integer
        Dim nRec As Integer

        nNumRec = nEndRec - nStartRec + 1
        ' nStartDataRec is an absolute record index, independent of nStartRec; with 350 periods
        ' the first tested bar is 351.
        nStartDataRec = nPeriods + 1
        ' A range shorter than Periods + 1 bars yields no signals and no plot.
        If nNumRec < nStartDataRec Then Exit Sub

        ' Arrays are indexed by absolute record number, so they must reach nEndRec + 1.
        Dim afMA(nEndRec + 1) As Single, afStdDev(nEndRec + 1) As Single, afUpperBand(nEndRec + 1) As Single, afLowerBand(nEndRec + 1) As Single

        ' If either indicator call returns False, the method ends with no signals added.
        If Not (oIndicators.indStdDev(nStartRec, nNumRec, oDP.ArrClose, nPeriods, afStdDev)) Then Exit Sub
        If Not (oIndicators.indSimpleMovAvg(nStartRec, nNumRec, oDP.ArrClose, nPeriods, afMA)) Then Exit Sub

        ' The bar before the first tested bar needs its bands for the previous-bar test.
        afUpperBand(nStartDataRec - 1) = afMA(nStartDataRec - 1) + (fBandWidth * afStdDev(nStartDataRec - 1))
        afLowerBand(nStartDataRec - 1) = afMA(nStartDataRec - 1) - (fBandWidth * afStdDev(nStartDataRec - 1))
        For nRec = nStartDataRec To nEndRec
            afUpperBand(nRec) = afMA(nRec) + (fBandWidth * afStdDev(nRec))
            afLowerBand(nRec) = afMA(nRec) - (fBandWidth * afStdDev(nRec))
            ' The previous-bar test fires once per breakout, not on every bar that stays above the
            ' band. Example: an average of 100 and a deviation of 2 with Bandwidth 2.5 give an
            ' upper band of 105. A close of 106 after a prior close at or below the prior upper
            ' band adds GOLONG.
            If (oDP.ArrClose(nRec) > afUpperBand(nRec)) And (oDP.ArrClose(nRec - 1) <= afUpperBand(nRec - 1)) Then
                oSignals.AddSignal(enuSignals.GOLONG, nRec)
            ElseIf (oDP.ArrClose(nRec) < afLowerBand(nRec)) And (oDP.ArrClose(nRec - 1) >= afLowerBand(nRec - 1)) Then
                oSignals.AddSignal(enuSignals.GOSHORT, nRec)
            End If
        Next nRec

        ' Drawing starts at nStartDataRec, so bars before a full window are not drawn.
        If bPlot Then
            oPlot.PlotPriceIndicator(nStartDataRec, nEndRec, afMA, anColor(0), anStyle(0), anWidth(0))
            oPlot.PlotPriceIndicator(nStartDataRec, nEndRec, afUpperBand, anColor(1), anStyle(1), anWidth(1))
            oPlot.PlotPriceIndicator(nStartDataRec, nEndRec, afLowerBand, anColor(2), anStyle(2), anWidth(2))
        End If

    End Sub

End Class
