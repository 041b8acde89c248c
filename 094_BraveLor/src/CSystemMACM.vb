' Signals when the MACD of closing prices crosses an exponential moving average of itself:
' buy-at-stop on an upward cross and sell-short-at-stop on a downward one. RunSignals, shared by
' CreateSignals and CreatePlot, computes the MACD and smooths it into the signal line. It then
' scans bars from the end of the warm-up, carrying the last unequal pair of values to detect each
' crossing. On the plot path it also draws both lines over a scale built from the two series.
Imports CallaRo

Public Class CSystemMACM
    Inherits CallaRo.CSystemBase

    Public Sub New()
        Dim sDescr As String = "The MAC-M system generates a buy signal when the MACD crosses above its signal line, " & _
                               "an exponential moving average of the MACD, and a sell signal when it crosses below it."
        Dim aoPltColors As Color() = {Color.Green, Color.Red}
        Dim aePltStyles(1) As enuLineStyle
        Dim asPltNames As String() = {"MACD", "Signal"}
        ' Parameter order is signal periods first, then fast and slow, and RunSignals reads them
        ' in this order.
        Dim asParmLbls As String() = {"Signal Periods", "Fast Periods", "Slow Periods"}
        Dim aeParmTypes As enuParamType() = {enuParamType.lInteger, enuParamType.lInteger, enuParamType.lInteger}
        Dim afDefVals As Single() = {9, 12, 26}
        Dim afLVals As Single() = {5, 4, 18}
        Dim afHVals As Single() = {13, 20, 34}
        Dim afSVals As Single() = {4, 4, 4}
        Dim abOptFlags As Boolean() = {True, True, True}

        InitializeSystem(enuSystemClass.Crossover)
        InitializeDescription("MACD Moving Average Crossover", "MAC-M", sDescr)
        InitializeDisplaySettings(2, asPltNames, aoPltColors, aePltStyles)
        InitializeParameters(3, asParmLbls, aeParmTypes, afDefVals)
        InitializeOptimization(afLVals, afHVals, afSVals, abOptFlags)
    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Return Math.Max(Math.Max(afMaxParm(0), afMaxParm(1)), afMaxParm(2))
    End Function

    Public Overrides Sub CreateSignals(lStartRec As Integer, _
                                       lEndRec As Integer, _
                                       oDP As CallaRo.CNSDPBase, _
                                       oSignals As CallaRo.CSignalsBase, _
                                       oIndicators As CallaRo.CIndicatorLibBase)
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
    End Sub

    Public Overrides Sub CreatePlot(oDP As CallaRo.CNSDPBase, _
                                    oSignals As CallaRo.CSignalsBase, _
                                    oIndicators As CallaRo.CIndicatorLibBase, _
                                    oPlot As CallaRo.CSystemPlotBase)
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
    End Sub

    Private Sub RunSignals(lStartRec As Integer, _
                           lEndRec As Integer, _
                           oDP As CallaRo.CNSDPBase, _
                           oSignals As CallaRo.CSignalsBase, _
                           oIndicators As CallaRo.CIndicatorLibBase, _
                           oPlot As CallaRo.CSystemPlotBase, _
                           bPlot As Boolean)
        Dim nFastPeriods As Integer                             'Number of MACD fast periods
        Dim nSlowPeriods As Integer                             'Number of MACD slow periods
        Dim nSigPeriods As Integer
        Dim nNumRec As Integer
        Dim afMacd() As Single = Nothing
        Dim afSig() As Single = Nothing
        Dim lRec As Integer
        Dim lLastMacdPeriod As Integer
        Dim fLastMacd As Single
        Dim fLastSig As Single
        Dim nStartIndex As Integer
        Dim afWarningLevels(2) As Single
        Dim asWarningLevels(2) As String

        nSigPeriods = mafParamValue(0)
        nFastPeriods = mafParamValue(1)
        nSlowPeriods = mafParamValue(2)

        nNumRec = lEndRec - lStartRec + 1

        ' Only the signal period is checked here; the fast and slow periods go straight to
        ' indMACD.
        If nNumRec <= 0 Or nSigPeriods < 1 Then Exit Sub

        If lEndRec < 0 Then Exit Sub
        If lStartRec < 0 Then Exit Sub
        If lStartRec > lEndRec Then Exit Sub

        If Not oIndicators.indMACD(lStartRec, nNumRec, oDP.ArrClose, nFastPeriods, nSlowPeriods, afMacd) Then Exit Sub

        ' The signal line is an exponential moving average of the MACD array itself, over the same
        ' record range.
        If Not oIndicators.indExpMovAvg(lStartRec, nNumRec, afMacd, nSigPeriods, afSig) Then Exit Sub

        ' Scanning starts after the longest of the three current periods. With defaults 9, 12 and
        ' 26 and lStartRec 0, it starts at record 26.
        lLastMacdPeriod = lStartRec + WarmupPeriod(mafParamValue)

        'Generate signals
        For lRec = lLastMacdPeriod To lEndRec
            ' A bar where the MACD or its signal line has no value (Single.MinValue) takes no part
            ' in a crossing
            If afMacd(lRec) = Single.MinValue Or afSig(lRec) = Single.MinValue Then Continue For
            ' fLastMacd and fLastSig both start at 0, so the first usable bar cannot signal:
            ' neither strict comparison holds on equal previous values.
            If afMacd(lRec) > afSig(lRec) And fLastMacd < fLastSig Then
                oSignals.AddSignalToPlot(enuSignals.BuyAtStop, lRec, afMacd(lRec), enuPCDChartZone.tAboveMainZone)
            ElseIf afMacd(lRec) < afSig(lRec) And fLastMacd > fLastSig Then
                oSignals.AddSignalToPlot(enuSignals.SellShortAtStop, lRec, afMacd(lRec), enuPCDChartZone.tAboveMainZone)
            End If

            ' Equal values are not stored, so a cross that passes through a tie is still caught.
            ' Example: MACD 1 below signal 2, then both 1.5, then MACD 2 above signal 1.8. The
            ' last bar still compares against 1 and 2 and adds a buy.
            If Not afMacd(lRec) = afSig(lRec) Then
                fLastMacd = afMacd(lRec)
                fLastSig = afSig(lRec)
            End If
        Next lRec

        If bPlot Then
            Dim fMinArr() As Single
            Dim fMaxArr() As Single
            Dim fMinY As Single
            Dim fMaxY As Single

            nStartIndex = GetStartIndex(afMacd)

            ' The plot is drawn only when the MACD element at the start index holds a value and
            ' that index differs from nNumRec; otherwise nothing is plotted.
            If afMacd(nStartIndex) <> Single.MinValue Then
                'Plot indicator windows scale
                If nNumRec <> nStartIndex Then
                    fMinY = oIndicators.indMin(lStartRec + nStartIndex, nNumRec - nStartIndex, afMacd)
                    ' fMinArr and fMaxArr are built from both the MACD and signal series. They are
                    ' passed to the scale and to each plotted line, so both lines share one set of
                    ' bounds.
                    fMinArr = oIndicators.indMinArray(lStartRec, nNumRec, afMacd, afSig)
                    fMaxArr = oIndicators.indMaxArray(lStartRec, nNumRec, afMacd, afSig)
                    fMaxY = oIndicators.indMax(lStartRec, nNumRec, afMacd)

                    ' Only the first two of the three warning-level slots are filled and their
                    ' labels stay Nothing; the count of 2 limits the scale to them.
                    afWarningLevels(0) = fMinY
                    afWarningLevels(1) = fMaxY
                    oPlot.PlotFullScaleCustom(2, afWarningLevels, asWarningLevels, fMinArr, fMaxArr, True, oPlot.Palette(enuPCDPalette.DarkBlue))

                    'Plot indicator
                    oPlot.PlotFullIndicator(lStartRec + nStartIndex, lEndRec, afMacd, manLineColor(0), manLineStyle(0), manLineWidth(0), fMinArr, fMaxArr)
                    oPlot.PlotFullIndicator(lStartRec + (GetStartIndex(afSig)), lEndRec, afSig, manLineColor(1), manLineStyle(1), manLineWidth(1), fMinArr, fMaxArr)

                    'Show signals
                    oPlot.PlotFullSignals(oSignals, fMinArr, fMaxArr)
                End If
            End If
        End If
    End Sub

End Class
