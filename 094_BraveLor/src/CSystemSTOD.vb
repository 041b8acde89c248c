' Looks for divergence between closing price and stochastic %K. RunSignals computes %K and %D with
' indStochastic, finds swing points on %K with indZigZagOld, and passes those pivots, the closes,
' %K and the two slope parameters to GenericDivergence, which also receives the plot bounds and
' display settings. CreateSignals runs this over the caller's range without a plot object;
' CreatePlot runs it over every record and then draws the scale, %K, %D and the signals.
Option Explicit On
Imports CallaRo

Public Class CSystemSTOD
    Inherits CSystemBase

    Public Sub New()
        Dim sDescr As String = "The STO-D system generates buy and sell signals when %K diverges from price.  " & _
                               "Buy signals are generated when the price makes lower valleys while %K makes higher valleys.  " & _
                               "Sell signals are generated when the price makes higher peaks while %K makes lower peaks."
        ' Four display slots, for %K, %D, pivot points and divergence lines; GenericDivergence
        ' receives all of the per-line color, style and width arrays.
        Dim aoPltColors As Color() = {Color.Green, Color.Red, Color.DarkGray, Color.Cyan}
        Dim aePltStyles(3) As enuLineStyle
        Dim asPltNames As String() = {"%K", "%D", "Pivot Points", "Divergence"}
        Dim asParmLbls As String() = {"%K Periods", "%D Periods", "Slowing", "Indicator Slope", "Price Slope"}
        Dim aeParmTypes As enuParamType() = {enuParamType.lInteger, enuParamType.lInteger, enuParamType.lInteger, enuParamType.Slope, enuParamType.Slope}
        ' Parameters 3 and 4 are slope settings passed to GenericDivergence unchanged; only %K
        ' Periods is flagged for optimization.
        Dim afDefVals As Single() = {14, 3, 3, 0, 0}
        Dim afLVals As Single() = {5, 3, 3, 0, 0}
        Dim afHVals As Single() = {21, 3, 3, 1, 1}
        Dim afSVals As Single() = {4, 1, 1, 1, 1}
        Dim abOptFlags As Boolean() = {True, False, False, False, False}

        InitializeSystem(enuSystemClass.Divergence)
        InitializeDescription("Stochastic Divergence", "STO-D", sDescr)
        InitializeDisplaySettings(4, asPltNames, aoPltColors, aePltStyles)
        InitializeParameters(5, asParmLbls, aeParmTypes, afDefVals)
        InitializeOptimization(afLVals, afHVals, afSVals, abOptFlags)
    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' Warmup is %K + %D + slowing, 20 records at the defaults.
        Return CInt(afMaxParm(0)) + CInt(afMaxParm(1)) + CInt(afMaxParm(2))
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

    End Sub

    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)

        Dim nSlowKPeriods As Integer
        Dim nDPeriods As Integer
        Dim nSmoothPeriods As Integer
        Dim fLevel1 As Single
        Dim fLevel2 As Single
        Dim pafDataK() As Single '%K
        Dim pafDataD() As Single
        Dim pafMin() As Single
        Dim pafMax() As Single
        Dim nDataLength As Integer
        Dim pafParam(2) As Single
        Dim pastrDescription(2) As String
        Dim pafLo() As Integer
        Dim pafHi() As Integer
        Dim nRec As Integer
        Dim fMinLevel As Single
        Dim fMaxLevel As Single
        Dim fPercentChangeMin As Single = 25

        nSlowKPeriods = mafParamValue(0)
        nDPeriods = mafParamValue(1)
        nSmoothPeriods = mafParamValue(2)
        fLevel1 = mafParamValue(3)
        fLevel2 = mafParamValue(4)

        nDataLength = lEndRec - lStartRec + 1

        If nDataLength <= 0 Then Exit Sub
        ' Each period must be at least 1, the range must cover %K + slowing + %D records and %K
        ' may not be shorter than %D; indStochastic and indZigZagOld must both return True, or
        ' nothing is produced.
        If (nSlowKPeriods < 1) Or (nSmoothPeriods < 1) Or (nDPeriods < 1) Then Exit Sub
        If nDataLength < nSlowKPeriods + nSmoothPeriods + nDPeriods Then Exit Sub
        If nSlowKPeriods < nDPeriods Then Exit Sub

        If Not oIndicators.indStochastic(lStartRec, nDataLength, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, nSlowKPeriods, nSmoothPeriods, nDPeriods, pafDataK, pafDataD) Then Exit Sub

        ' Swings are found on %K itself, passed as both the high and the low series. The search
        ' covers records lStartRec to lEndRec, the range %K was computed over, and needs a 25
        ' percent change to count.
        If Not oIndicators.indZigZagOld(lStartRec, nDataLength, pafDataK, pafDataK, fPercentChangeMin, pafLo, pafHi) Then Exit Sub

        If bPlot Then
            ' Scale bounds start at 0 and 100 over the range and are then passed with %K to
            ' indMinArray and indMaxArray, whose results replace them. They must exist before
            ' GenericDivergence, which receives them; when not plotting they stay Nothing.
            ReDim pafMin(lEndRec)
            ReDim pafMax(lEndRec)
            For nRec = lStartRec To lEndRec
                pafMax(nRec) = 100
            Next nRec
            pafMin = oIndicators.indMinArray(lStartRec, nDataLength, pafMin, pafDataK)
            pafMax = oIndicators.indMaxArray(lStartRec, nDataLength, pafMax, pafDataK)
        End If

        ' Needs pafLo and pafHi from the zigzag step, so that step must run first.
        GenericDivergence(lStartRec, lEndRec, mafParamValue(3), mafParamValue(4), pafLo, pafHi, oDP.ArrClose, pafDataK, bPlot, pafMin, pafMax, manLineColor, manLineStyle, manLineWidth, 2, oDP, oSignals, oPlot)

        If bPlot Then
            ' nRec is the offset returned by GetStartIndex for %K; the lowest bound from there on
            ' and the highest bound overall become the two scale lines, with empty captions.
            nRec = GetStartIndex(pafDataK)
            fMinLevel = oIndicators.indMin(lStartRec + nRec, nDataLength - nRec, pafMin)
            fMaxLevel = oIndicators.indMax(lStartRec, nDataLength, pafMax)
            pafParam(0) = fMinLevel
            pastrDescription(0) = ""
            pafParam(1) = fMaxLevel
            pastrDescription(1) = ""
            oPlot.PlotFullScaleCustom(2, pafParam, pastrDescription, pafMin, pafMax, True, oPlot.Palette(CType(2, enuPCDPalette)))
            oPlot.PlotFullIndicator(lStartRec + nRec, lEndRec, pafDataK, manLineColor(0), manLineStyle(0), manLineWidth(0), pafMin, pafMax)
            oPlot.PlotFullIndicator(lStartRec + nRec, lEndRec, pafDataD, manLineColor(1), manLineStyle(1), manLineWidth(1), pafMin, pafMax)
            oPlot.PlotFullSignals(oSignals, pafMin, pafMax)
        End If

    End Sub

End Class
