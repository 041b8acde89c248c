' Scans each bar's open and close and emits buy-at-stop or sell-short-at-stop reversal signals. A
' signal fires when a bar's body is larger than a multiple of Wilder's volatility and it follows a
' run of opposite-direction bars. CreateSignals and CreatePlot both pass the three parameter
' values (Bars, Size, ATR Periods) into one shared RunSignals, which keeps no state between calls.
' CreatePlot simply covers every record. No plot lines are configured, so the only output is the
' signals added to oSignals.
Imports System.Drawing
Imports CallaRo

Public Class CSystemHeikenAshiReversal
    Inherits CallaRo.CSystemBase

    Sub New()
        Dim sDescr As String = "Heiken Ashi Signal Generator"
        Dim asPltHdrLbls As String() = {}
        Dim aoPltColors As Color() = {}
        Dim aePltStyles As enuLineStyle() = {}
        Dim anPltWidths As Int16() = {}
        ' The parameter arrays below are parallel: index 0 is Bars, 1 is Size (the body multiple
        ' of volatility) and 2 is ATR Periods.
        Dim asParmLbls As String() = {"Bars", "Size", "ATR Periods"}
        Dim aeParmTypes As enuParamType() = {enuParamType.lInteger, enuParamType.fAny, enuParamType.lInteger}
        Dim afDefVals As Single() = {3, 0.5, 14}
        Dim afDispLVals As Single() = {1, 0, 2}
        Dim afHVals As Single() = {20, 5, 50}
        Dim afSVals As Single() = {1, 0, 2}
        Dim afLVals As Single() = {20, 5, 50}
        Dim afIVals As Single() = {1, 1, 1}
        Dim abOptFlags As Boolean() = New Boolean(2) {}

        InitializeSystem(enuSystemClass.Reversal)
        InitializeDescription("Heiken Ashi Reversal", "HAT-B", sDescr)
        InitializeDisplaySettings(0, asPltHdrLbls, aoPltColors, aePltStyles, anPltWidths)
        InitializeParameters(3, asParmLbls, aeParmTypes, afDefVals)
        InitializeParameterDisplaySettings(afDispLVals, afHVals)
        InitializeOptimization(afSVals, afLVals, afIVals, abOptFlags)
    End Sub

    Public Overrides Sub CreatePlot(oDP As CallaRo.CNSDPBase, oSignals As CallaRo.CSignalsBase, oIndicators As CallaRo.CIndicatorLibBase, oPlot As CallaRo.CSystemPlotBase)
        RunSignals(0, oDP.NumRec - 1, ParameterValue(0), ParameterValue(1), ParameterValue(2), oDP, oSignals, oIndicators, oPlot, True)
    End Sub

    Public Overrides Sub CreateSignals(nStartRec As Integer, nEndRec As Integer, oDP As CallaRo.CNSDPBase, oSignals As CallaRo.CSignalsBase, oIndicators As CallaRo.CIndicatorLibBase)
        RunSignals(nStartRec, nEndRec, ParameterValue(0), ParameterValue(1), ParameterValue(2), oDP, oSignals, oIndicators, Nothing, False)
    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
        Return Math.Max(afMaxParam(0), afMaxParam(2))
    End Function

    Private Shared Sub RunSignals(
       nStartRec As Integer, nEndRec As Integer, nBars As Integer, fSize As Single, nATRPeriods As Integer,
       oDP As CallaRo.CNSDPBase, oSignals As CallaRo.CSignalsBase, oIndicators As CallaRo.CIndicatorLibBase, oPlot As CallaRo.CSystemPlotBase,
       bPlot As Boolean)

        Dim nNumRec As Integer
        Dim nBull As Integer = 0
        Dim nBear As Integer = 0
        Dim nRec As Integer
        Dim afATR() As Single = Nothing
        Dim afClose() As Single = oDP.ArrClose
        Dim afOpen() As Single = oDP.ArrOpen

        nNumRec = nEndRec - nStartRec + 1
        ' Every threshold test needs the volatility series, so nothing is signalled if the
        ' indicator cannot be computed.
        If Not oIndicators.indWildersVolatility(nStartRec, nNumRec, oDP.ArrHigh, oDP.ArrLow, afClose, nATRPeriods, afATR) Then Exit Sub

        ' nBull and nBear count up-close and down-close bars since the last large opposite bar
        ' reset them. Bars whose close equals their open count toward neither.
        For nRec = nStartRec To nEndRec
            If (afClose(nRec) > afOpen(nRec)) Then
                nBull = nBull + 1
            ElseIf afOpen(nRec) > afClose(nRec) Then
                nBear = nBear + 1
            End If

            ' Example: ATR 2 and Size 0.5 give a threshold of 1.0. A bar closing 1.2 above its
            ' open, with nBear at 4 and Bars at 3, adds a buy. nBear is reset whether or not a
            ' signal fired.
            If (afClose(nRec) - afOpen(nRec)) > (afATR(nRec) * fSize) Then
                If Not nBear <= nBars Then
                    oSignals.AddSignal(enuSignals.BuyAtStop, nRec)
                End If
                nBear = 0
            ElseIf (afOpen(nRec) - afClose(nRec)) > (afATR(nRec) * fSize) Then
                If Not nBull <= nBars Then
                    oSignals.AddSignal(enuSignals.SellShortAtStop, nRec)
                End If
                nBull = 0
            End If
        Next nRec
    End Sub
End Class
