' Builds the VPT-T trend timing system: a volume/price trend indicator with a band of plus or
' minus a percentage of a volume moving average. It signals when the indicator crosses the zero
' line far enough to clear the band on that bar. CreateSignals and CreatePlot both run RunSignals,
' the first over a given range without drawing, the second over all records with plotting.
' RunSignals builds the indicator, then the volume average, then the band. It passes only the
' upper band to TrendSignalsWithBounds, which mirrors it for the short side. Option Strict is on,
' so every numeric narrowing is written out.
Option Explicit On
Option Strict On

Imports System.Drawing
Imports CallaRo

Public Class CSystemVPTT

    Inherits CallaRo.CSystemBase

#Region "InitializeSystem"

    Public Sub New()

        Const SYSTEM_NOTES As String = _
            "The Volume/Price Trend indicator is a momentum indicator," _
            & " with price change weighted by volume." _
            & " The VPT-T system fires long when the indicator exceeds the bounded area" _
            & " and is above the zero line, and it fires short when the indicator" _
            & " exceeds the bounded area and is below the zero line."

        Dim anLineColor() As System.Drawing.Color = New System.Drawing.Color() {Color.Green, Color.Green, Color.Green}
        ' Solid thick for the indicator, dashed for the two band lines.
        Dim anLineStyle() As CallaRo.enuLineStyle = New enuLineStyle() {enuLineStyle.SolidThick, enuLineStyle.Dashed, enuLineStyle.Dashed}

        Const NUMPARAMS As Short = 3
        Dim asParamNames() As String = _
            New String() {"Indicator Period", "Volume Mov Avg periods", "Boundary (Volume MA %)"}
        Dim aenuParamTypes() As enuParamType = _
            New enuParamType() {enuParamType.Integer, enuParamType.Integer, enuParamType.Float}
        ' Defaults are a 51-bar indicator, a 40-bar volume average and a band of 5 percent.
        Dim afParamValue() As Single = New Single() {51, 40, 5}

        ' Optimisation steps give periods 31 to 61 by 10, volume averages 20 to 60 by 10, and a
        ' band of 5 or 10 percent.
        Dim afOptiParamMinValue() As Single = New Single() {31, 20, 5}
        Dim afOptiParamMaxValue() As Single = New Single() {61, 60, 10}
        Dim afOptiParamStepValue() As Single = New Single() {10, 10, 5}
        Dim abOptimizeParam() As Boolean = New Boolean() {True, True, True}

        InitializeSystem(enuSystemClass.TimingSystem)
        InitializeDescription("Volume Price Trend", "VPT-T", SYSTEM_NOTES)
        ' The three lines get no names.
        InitializeDisplaySettings(3, Nothing, anLineColor, anLineStyle)
        InitializeParameters(NUMPARAMS, asParamNames, aenuParamTypes, afParamValue)
        InitializeOptimization(afOptiParamMinValue, afOptiParamMaxValue, afOptiParamStepValue, abOptimizeParam)

    End Sub

#End Region

#Region "WarmupPeriod"

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

        ' Warm-up is the longest period plus the longest volume average, e.g. 61 + 60 = 121.
        Return CInt(afMaxParm(0)) + CInt(afMaxParm(1))

    End Function

#End Region

#Region "CreateSignals"

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

    End Sub

#End Region

#Region "CreatePlot"

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

    End Sub

#End Region

#Region "RunSignals"

    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                           ByVal oDP As CNSDPBase, ByVal oSignals As CallaRo.IOTSignals, _
                           ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CallaRo.IOTSystemPlot, _
                           ByVal bPlot As Boolean)

        Dim l As Integer
        Dim afVPT() As Single
        Dim afVolMovAvg() As Single
        Dim afPRV_UBound() As Single
        Dim afPRV_LBound() As Single
        Dim lStartPlot As Integer
        Dim aafMax() As Single
        Dim aafMin() As Single
        Dim lNumRec As Integer
        Dim lPeriods As Integer
        Dim fBoundPct As Single
        Dim lVolMovAvgPeriods As Integer

        lPeriods = CInt(mafParamValue(0))
        lVolMovAvgPeriods = CInt(mafParamValue(1))
        fBoundPct = mafParamValue(2) / 100
        If lEndRec < lStartRec Then Exit Sub

        ' First bar with a full indicator and volume average, e.g. 0 + 51 + 40 - 1 = 90; if it
        ' lies past lEndRec, the band loop and the signal loop run zero times.
        lStartPlot = lStartRec + lPeriods + lVolMovAvgPeriods - 1
        lNumRec = lEndRec - lStartRec + 1

        'Create indicator(s)
        If Not oIndicators.indVolumePriceTrend(lStartRec, lEndRec - lStartRec + 1, oDP.ArrClose, oDP.ArrVolume, lPeriods, afVPT) Then Exit Sub
        ' The volume average starts once the indicator period has passed and covers the rest of
        ' the range.
        If Not oIndicators.indSimpleMovAvg(lStartRec + lPeriods, lEndRec - lStartRec - lPeriods + 1, oDP.ArrVolume, lVolMovAvgPeriods, afVolMovAvg) Then Exit Sub

        ' Zero-filled before lStartPlot; TrendSignalsWithBounds skips any bar whose bound is 0.
        ReDim afPRV_UBound(lEndRec)
        ReDim afPRV_LBound(lEndRec)
        For l = lStartPlot To lEndRec
            ' Example: an average of 80,000 at 0.05 gives +4,000 / -4,000; no absolute value is
            ' taken, so the bound keeps the sign of the average.
            afPRV_UBound(l) = CSng(afVolMovAvg(l) * fBoundPct)
            afPRV_LBound(l) = CSng(-afVolMovAvg(l) * fBoundPct)
        Next l

        'Create Signals
        TrendSignalsWithBounds(lStartPlot, lEndRec, afPRV_UBound, afVPT, oSignals)

        ' The plot scale covers indicator and band over the whole range and is set before any line
        ' is drawn; the signals were already added above, so PlotFullSignals can show them.
        If bPlot Then 'Is Plot Indicator?

            'Calculate Min-Max values
            aafMin = oIndicators.indMinArray(lStartRec, lNumRec, afVPT, afPRV_LBound)
            aafMax = oIndicators.indMaxArray(lStartRec, lNumRec, afVPT, afPRV_UBound)

            oPlot.PlotFullScaleAuto(aafMin, aafMax)
            oPlot.PlotFullIndicator(lStartPlot, lEndRec, afVPT, manLineColor(0), manLineStyle(0), manLineWidth(0), aafMin, aafMax)
            oPlot.PlotFullIndicator(lStartPlot, lEndRec, afPRV_UBound, manLineColor(1), manLineStyle(1), manLineWidth(1), aafMin, aafMax)
            oPlot.PlotFullIndicator(lStartPlot, lEndRec, afPRV_LBound, manLineColor(2), manLineStyle(2), manLineWidth(2), aafMin, aafMax)
            oPlot.PlotFullSignals(oSignals, aafMin, aafMax)

        End If

    End Sub

#End Region

End Class
