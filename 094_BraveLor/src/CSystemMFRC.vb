' Computes the Money Flow Index from high, low, close and volume and signals when the index leaves
' an extreme zone. It adds a buy when the index climbs back up to the lower level and a sell short
' when it falls back down to the upper level. CreateSignals and CreatePlot both call RunSignals,
' which reads the period and the two levels from the current parameters. When plotting, it draws
' the index on a fixed 0 to 100 scale, with lines at both levels, the midpoint and the two ends.
Imports System.Drawing
Imports CallaRo

Public Class CSystemMFRC
    Inherits CallaRo.CSystemBase

    'Signal reversal point
    Private Const MFI_MIDPOINT As Single = 50

    Public Sub New()
        Dim sDescr As String = "Money Flow RSI measures flow of money into or out of a market by correlating volume and direction. " & _
                               "The Money Flow RSI  indicator is a ratio of positive money flow to negative money flow, normalized to a scale from zero to one hundred.  " & _
                               "A Money Flow RSI Breakout is signals a short when the indicator crosses from above some level, typically 80.  A long is signaled when the indicator crosses from below some level, typically 20.  " & _
                               "These levels are optimizable."
        Dim aoPltColors As Color() = {Color.Green}
        Dim aePltStyles(0) As enuLineStyle
        Dim asParmLbls As String() = {"Periods", "Lower Level", "Upper Level"}
        Dim aeParmTypes As enuParamType() = {enuParamType.lInteger, enuParamType.fAny, enuParamType.fAny}
        Dim afDefVals As Single() = {13, 20, 80}
        Dim afLVals As Single() = {5, 10, 60}
        Dim afHVals As Single() = {21, 40, 90}
        Dim afSVals As Single() = {4, 10, 10}
        Dim abOptFlags As Boolean() = {True, True, True}

        ' MFI_MIDPOINT splits the display limits: the lower level's limits run from 5 to 50 and
        ' the upper level's from 50 to 95.
        Dim afOptimizeLowerLimits As Single() = {5, 5, MFI_MIDPOINT}
        Dim afOptimizeUpperLimits As Single() = {100, MFI_MIDPOINT, 95}

        InitializeSystem(enuSystemClass.CyclicOld)
        InitializeDescription("Money Flow RSI Crossover", "MFR-C", sDescr)
        InitializeDisplaySettings(1, Nothing, aoPltColors, aePltStyles)
        InitializeParameters(3, asParmLbls, aeParmTypes, afDefVals)
        InitializeParameterDisplaySettings(afOptimizeLowerLimits, afOptimizeUpperLimits)
        InitializeOptimization(afLVals, afHVals, afSVals, abOptFlags)
    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Return afMaxParm(0)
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
        Dim lRec As Integer
        Dim nPeriods As Integer
        Dim nNumRec As Integer
        Dim nStartIndex As Integer
        Dim afMFI() As Single
        Dim afWarningLevels(5) As Single
        Dim asWarningLevels(5) As String
        Dim fLowerLevel As Single
        Dim fUpperLevel As Single

        'Parameters
        nPeriods = mafParamValue(0)
        fLowerLevel = mafParamValue(1)
        fUpperLevel = mafParamValue(2)

        nNumRec = lEndRec - lStartRec + 1

        ' There must be more records than the period; otherwise the run ends without signals or
        ' plot.
        If nNumRec <= 0 Or nPeriods < 1 Then Exit Sub
        If nNumRec <= nPeriods Then
            Exit Sub
        End If

        ' afMFI is filled by reference and read below by absolute record number.
        If Not oIndicators.indMoneyFlowIndex( _
           lStartRec, _
           nNumRec, _
           oDP.ArrHigh, _
           oDP.ArrLow, _
           oDP.ArrClose, _
           oDP.ArrVolume, _
           nPeriods, _
           afMFI) Then Exit Sub

        'Generate signals
        For lRec = lStartRec + nPeriods + 1 To lEndRec
            ' Each bar is compared with the previous one, starting one bar past lStartRec +
            ' nPeriods. Example with the lower level at 20: a move from 18 to 22 adds a buy, drawn
            ' at 15, five units below the level.
            If afMFI(lRec - 1) < fLowerLevel And afMFI(lRec) >= fLowerLevel Then
                oSignals.AddSignalToPlot(enuSignals.BuyAtStop, lRec, fLowerLevel - 5, enuPCDChartZone.tAboveMainZone)
            End If

            ' The sell test is separate from the buy test rather than an ElseIf. Reaching the
            ' level is enough: with an upper level of 80, a drop from 83 to 80 counts, and its
            ' marker sits at 85.
            If afMFI(lRec - 1) > fUpperLevel And afMFI(lRec) <= fUpperLevel Then
                oSignals.AddSignalToPlot(enuSignals.SellShortAtStop, lRec, fUpperLevel + 5, enuPCDChartZone.tAboveMainZone)
            End If
        Next lRec

        'Plot indicator and lower and upper warning levels
        If bPlot Then
            Dim afMidPoint() As Single
            Dim afMaxY() As Single

            ' afMidPoint stays all zeros and afMaxY holds 100 from lStartRec on. Together they
            ' give fixed lower and upper bounds for the scale, the line and the signals, rather
            ' than bounds taken from the data.
            ReDim afMidPoint(lEndRec)
            ReDim afMaxY(lEndRec)
            For lRec = lStartRec To lEndRec
                afMaxY(lRec) = 100
            Next lRec
            ' Five levels are filled (lower, midpoint, upper, 0 and 100) with their numbers as
            ' labels. The sixth slot is unused, since the count passed is 5.
            afWarningLevels(0) = fLowerLevel
            asWarningLevels(0) = CStr(fLowerLevel)
            afWarningLevels(1) = MFI_MIDPOINT
            asWarningLevels(1) = CStr(MFI_MIDPOINT)
            afWarningLevels(2) = fUpperLevel
            asWarningLevels(2) = CStr(fUpperLevel)
            afWarningLevels(3) = 0
            asWarningLevels(3) = CStr(0)
            afWarningLevels(4) = 100
            asWarningLevels(4) = CStr(100)
            nStartIndex = GetStartIndex(afMFI)
            oPlot.PlotFullScaleCustom(5, afWarningLevels, asWarningLevels, afMidPoint, afMaxY, False, oPlot.Palette(enuPCDPalette.DarkBlue))
            oPlot.PlotFullIndicator(lStartRec + nStartIndex, lEndRec, afMFI, manLineColor(0), manLineStyle(0), manLineWidth(0), afMidPoint, afMaxY)
            oPlot.PlotFullSignals(oSignals, afMidPoint, afMaxY)
        End If
    End Sub
End Class
