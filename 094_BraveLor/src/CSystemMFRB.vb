' Turns a Money Flow Index into buy-at-stop and sell-short-at-stop signals, and can also draw the
' index with its signals on a 0 to 100 panel. The constructor registers a single integer Periods
' parameter and its display and optimization settings with the base class. CreateSignals and
' CreatePlot both hand off to RunSignals, which reads the current Periods value from
' mafParamValue. CreateSignals scans only the requested records and draws nothing, while
' CreatePlot scans every record and then plots.
Imports System.Drawing
Imports CallaRo

''' <summary>
''' Money Flow Index system that signals when the index crosses the midpoint of 50 in either
''' direction.
''' </summary>
Public Class CSystemMFRB
    Inherits CallaRo.CSystemBase

    'Signal reversal point
    Private Const MFI_MIDPOINT As Single = 50

    Public Sub New()
        Dim sDescr As String = "Money Flow RSI is a measure of the flow of money into or out of a market.  Money Flow RSI indicator is a ratio of positive money flow to negative " & _
                               "money flow, normalized to a scale of zero to one hundred.  A value of 50 indicates a balance of money flowing into and out of a  market.  The MFR-B " & _
                               "system generates a signal when the Money Flow RSI indicator crosses 50 in either direction."
        Dim aoPltColors As Color() = {Color.Green}
        Dim aePltStyles(0) As enuLineStyle
        Dim asParmLbls As String() = {"Periods"}
        Dim aeParmTypes As enuParamType() = {enuParamType.lInteger}
        Dim afDefVals As Single() = {13}
        Dim afLVals As Single() = {5}
        Dim afHVals As Single() = {21}
        Dim afSVals As Single() = {4}
        Dim abOptFlags As Boolean() = {True}
        ' These limits go to InitializeParameterDisplaySettings and are wider than the 5 to 21
        ' range that InitializeOptimization receives.
        Dim afOptimizeLowerLimits As Single() = {5}
        Dim afOptimizeUpperLimits As Single() = {100}

        InitializeSystem(enuSystemClass.CyclicOld)
        InitializeDescription("Money Flow RSI Breakout", "MFR-B", sDescr)
        InitializeDisplaySettings(1, Nothing, aoPltColors, aePltStyles)
        InitializeParameters(1, asParmLbls, aeParmTypes, afDefVals)
        InitializeParameterDisplaySettings(afOptimizeLowerLimits, afOptimizeUpperLimits)
        InitializeOptimization(afLVals, afHVals, afSVals, abOptFlags)
    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' The Single is converted to Integer on return, so a largest Periods of 13 gives a warmup
        ' of 13 records.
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
        ' Covers the whole series, from record 0 to NumRec - 1, so the plot shows every signal,
        ' not just one window.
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
        Dim afWarningLevels(3) As Single
        Dim asWarningLevels(3) As String

        'Parameters
        nPeriods = mafParamValue(0)
        ' When lEndRec is before lStartRec this count is zero or negative, and the checks below
        ' exit before any indicator work.
        nNumRec = lEndRec - lStartRec + 1

        If lEndRec < lStartRec Then
            Exit Sub
        End If
        If nNumRec <= 0 Or nPeriods < 1 Then Exit Sub
        ' More records than periods are needed, otherwise nothing is computed.
        If nNumRec <= nPeriods Then
            Exit Sub
        End If

        ' A False result leaves no signals at all. afMFI is read by absolute record number, and
        ' the first bar tested is lStartRec + nPeriods + 1, so with a start of 0 and 13 periods
        ' bar 14 is compared with bar 13.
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
            ' The previous value must be strictly below 50, so 49, 50, 52 gives a single buy on
            ' the bar at 50.
            If afMFI(lRec - 1) < MFI_MIDPOINT And afMFI(lRec) >= MFI_MIDPOINT Then
                ' Buy markers sit at 45 and short markers at 55, five either side of the midpoint.
                oSignals.AddSignalToPlot(enuSignals.BuyAtStop, lRec, 45, enuPCDChartZone.tAboveMainZone)
            ElseIf afMFI(lRec - 1) > MFI_MIDPOINT And afMFI(lRec) <= MFI_MIDPOINT Then
                ' This mirrors the buy test: 52, 50, 48 gives one short on the bar at 50. Because
                ' of the ElseIf, a bar gets at most one signal.
                oSignals.AddSignalToPlot(enuSignals.SellShortAtStop, lRec, 55, enuPCDChartZone.tAboveMainZone)
            End If
        Next lRec

        'Plot indicator and lower and upper warning levels
        If bPlot Then
            Dim afMidPoint() As Single
            Dim afMaxY() As Single

            ' The scale runs from 0 to 100 on every bar in range, and entries before lStartRec
            ' stay zero.
            ReDim afMidPoint(lEndRec)
            ' Sizing to lEndRec gives indices 0 to lEndRec, so both arrays can be indexed by
            ' record number, the same way as afMFI.
            ReDim afMaxY(lEndRec)
            For lRec = lStartRec To lEndRec
                afMaxY(lRec) = 100
            Next lRec
            ' Three levels are drawn: 0, the midpoint and 100. The count of 3 passed below must
            ' match.
            afWarningLevels(0) = 0
            asWarningLevels(0) = "0"
            afWarningLevels(1) = MFI_MIDPOINT
            asWarningLevels(1) = CStr(MFI_MIDPOINT)
            afWarningLevels(2) = 100
            asWarningLevels(2) = "100"
            ' The offset from GetStartIndex is added to lStartRec, so the indicator line begins at
            ' that record rather than at lStartRec.
            nStartIndex = GetStartIndex(afMFI)
            ' The scale is drawn first, then the line and signals. Only the first three slots of
            ' the four-slot level arrays are passed.
            oPlot.PlotFullScaleCustom(3, afWarningLevels, asWarningLevels, afMidPoint, afMaxY, False, oPlot.Palette(enuPCDPalette.DarkBlue))
            oPlot.PlotFullIndicator(lStartRec + nStartIndex, lEndRec, afMFI, manLineColor(0), manLineStyle(0), manLineWidth(0), afMidPoint, afMaxY)
            ' This draws the signals added to oSignals by the loop above.
            oPlot.PlotFullSignals(oSignals, afMidPoint, afMaxY)
        End If
    End Sub
End Class
