' Builds the VPT-P peak timing system from three parts: a volume/price trend indicator, a band of
' plus or minus a percentage of a 20-bar volume moving average, and zigzag pivots of the
' indicator. CreateSignals and CreatePlot both hand off to RunSignals. The first passes a given
' record range and draws nothing; the second passes every record and turns plotting on. RunSignals
' builds its arrays in a fixed order: indicator, zigzag, volume average, band. It then leaves
' signal creation to PeakSignalsUsingZigZag, so the band must be filled before that call.
' Parameter values are read from mafParamValue, which the constructor sets up through the base
' class.
Imports System.Drawing
Imports CallaRo

Public Class CSystemVPTP

    Inherits CallaRo.CSystemBase

#Region "declerations"

    ''' <summary>
    ''' Length of the volume moving average behind the band; it also adds to the warm-up and the
    ''' plot start, and serves as both the default and the optimisation minimum of the boundary
    ''' percentage.
    ''' </summary>
    Const VOLMOVAVGPERIODS As Short = 20
    ''' <summary>
    ''' Passed as lMinDays to PeakSignalsUsingZigZag: a later pivot only confirms a signal when its
    ''' alTBO value is more than this many units after the current one.
    ''' </summary>
    Const ZZMINPERIODS As Short = 5
    ''' <summary>
    ''' Reversal percentage handed to indZigZagOld when finding the indicator's pivots.
    ''' </summary>
    Const ZZPERCENTAGE As Short = 25

#End Region

#Region "InitializeSystem"

    Public Sub New()

        Const SYSTEM_NOTES As String = _
            "The Volume/Price Trend indicator is a momentum indicator," _
            & " with price change weighted by volume." _
            & " The VPT-P system is a peak system, firing short when the indicator exceeds the bounded area" _
            & " and forms a peak above the zero line." _
            & " It fires long when the indicator exceeds the bounded area and forms a peak below the zero line. "

        ' Five plot lines: RunSignals draws the first three itself, while PeakSignalsUsingZigZag,
        ' given line index 3, draws pivot legs with entry 3 and peak-to-peak links with entry 4.
        Dim sLineID() As String = New String() {"VPT", "Boundary Up", "Boundary Down", "Pivot Points", "Divergence"}
        Dim anLineColor() As System.Drawing.Color = New System.Drawing.Color() {Color.Green, Color.Green, Color.Green, Color.DarkGray, Color.Cyan}
        ' An upper bound of 4 gives five entries, one per line, all left at the enumeration's
        ' default value.
        Dim anLineStyle(4) As CallaRo.enuLineStyle

        Const NUMPARAMS As Short = 2
        Dim asParamNames() As String = _
            New String() {"Indicator Period", "Boundary (Volume MA %)"}
        Dim aenuParamTypes() As enuParamType = _
            New enuParamType() {enuParamType.Integer, enuParamType.Float}
        ' Defaults are a 51-bar indicator and a band of 20 percent of the volume average.
        Dim afParamValue() As Single = New Single() {51, VOLMOVAVGPERIODS}

        ' Optimisation steps give periods 31, 41, 51 and 61 and boundaries of 20, 25 and 30
        ' percent.
        Dim afOptiParamMinValue() As Single = New Single() {31, VOLMOVAVGPERIODS}
        Dim afOptiParamMaxValue() As Single = New Single() {61, 30}
        Dim afOptiParamStepValue() As Single = New Single() {10, 5}
        Dim abOptimizeParam() As Boolean = New Boolean() {True, True}

        InitializeSystem(enuSystemClass.TimingSystem)
        InitializeDescription("Volume Price Trend - Peaks", "VPT-P", SYSTEM_NOTES)
        InitializeDisplaySettings(5, sLineID, anLineColor, anLineStyle)
        InitializeParameters(NUMPARAMS, asParamNames, aenuParamTypes, afParamValue)
        InitializeOptimization(afOptiParamMinValue, afOptiParamMaxValue, afOptiParamStepValue, abOptimizeParam)

    End Sub

#End Region

#Region "WarmupPeriod"

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' With afMaxParm(0) = 61 this is 61 + 20 + 3 = 84 bars.
        Return CInt(afMaxParm(0)) + VOLMOVAVGPERIODS + 3
    End Function

#End Region

#Region "CreateSignals"

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        ' Signals only: with no plot object, every drawing branch in RunSignals stays off.
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

    End Sub

#End Region

#Region "CreatePlot"

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

        ' Plotting covers every record, from 0 to NumRec - 1.
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

    End Sub

#End Region

#Region "RunSignals"

    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                           ByVal oDP As CNSDPBase, ByVal oSignals As CallaRo.IOTSignals, _
                           ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CallaRo.IOTSystemPlot, _
                           ByVal bPlot As Boolean)

        Dim l As Integer
        Dim lStartPlot As Integer
        Dim afVPT() As Single
        Dim afPRV_UBound() As Single
        Dim afPRV_LBound() As Single
        Dim aafMax() As Single
        Dim aafMin() As Single
        Dim afVolMovAvg() As Single
        Dim lNumRec As Integer
        Dim lPeriods As Integer
        Dim aln() As Integer
        Dim alZZ() As Integer
        Dim fBoundPct As Single

        ' The Single parameter is converted implicitly to a whole number of bars.
        lPeriods = mafParamValue(0)
        ' The percentage becomes a fraction, e.g. 20 -> 0.2.
        fBoundPct = mafParamValue(1) / 100

        lNumRec = lEndRec - lStartRec + 1
        If lNumRec <= 0 Then Exit Sub
        ' First bar that has both the indicator period and the volume average behind it, e.g. 0 +
        ' 51 + 20 = 71; a range too short to reach it produces nothing.
        lStartPlot = lStartRec + lPeriods + VOLMOVAVGPERIODS
        If lStartPlot > lEndRec Then Exit Sub

        'create indicator(s)
        If Not oIndicators.indVolumePriceTrend(lStartRec, lNumRec, oDP.ArrClose, oDP.ArrVolume, lPeriods, afVPT) Then Exit Sub

        'create zigzag pivot 
        If Not oIndicators.indZigZagOld(lStartRec, lNumRec, afVPT, afVPT, ZZPERCENTAGE, aln, alZZ) Then Exit Sub

        'Need to caculate Volume Mov Avg so that we can create Indicator Bands
        If Not oIndicators.indSimpleMovAvg(lStartRec + lPeriods - 1, lNumRec - lPeriods + 1, oDP.ArrVolume, VOLMOVAVGPERIODS, afVolMovAvg) Then Exit Sub
        ' Sized to lEndRec so the arrays can be indexed by record number; bars before lStartPlot
        ' stay 0, and PeakSignalsUsingZigZag treats a 0 bound as no data, so its first two scanned
        ' bars never qualify.
        ReDim afPRV_UBound(lEndRec)
        ReDim afPRV_LBound(lEndRec)
        For l = lStartPlot To lEndRec
            ' Example: a volume average of 50,000 at 0.2 gives a band of +10,000 / -10,000.
            afPRV_UBound(l) = Math.Abs(afVolMovAvg(l)) * fBoundPct
            afPRV_LBound(l) = -afPRV_UBound(l)
        Next l

        ' When plotting, scale limits are built first from the indicator and the band; otherwise
        ' aafMin and aafMax stay Nothing and are used only by drawing calls.
        If bPlot Then
            'Calculate Min-Max values
            aafMin = oIndicators.indMinArray(lStartPlot, lEndRec - lStartPlot + 1, afVPT, afPRV_LBound)
            aafMax = oIndicators.indMaxArray(lStartPlot, lEndRec - lStartPlot + 1, afVPT, afPRV_UBound)

            oPlot.PlotFullIndicator(lStartPlot, lEndRec, afVPT, manLineColor(0), manLineStyle(0), manLineWidth(0), aafMin, aafMax)
            oPlot.PlotFullIndicator(lStartPlot, lEndRec, afPRV_UBound, manLineColor(1), manLineStyle(1), manLineWidth(1), aafMin, aafMax)
            oPlot.PlotFullIndicator(lStartPlot, lEndRec, afPRV_LBound, manLineColor(2), manLineStyle(2), manLineWidth(2), aafMin, aafMax)

        End If

        ' aln and alZZ serve as the peak and valley index arrays. The cast requires oDP to be a
        ' COTDPBase at run time, otherwise an InvalidCastException is thrown.
        PeakSignalsUsingZigZag(lStartPlot, lEndRec, afVPT, CType(oDP, COTDPBase).ArrTBO, afPRV_UBound, afPRV_LBound, ZZMINPERIODS, aln, alZZ, oSignals, bPlot, oPlot, aafMin, aafMax, manLineColor, manLineStyle, manLineWidth, 3)

        If bPlot Then
            ' Scale and signal markers use the indicator array for both limits.
            oPlot.PlotFullScaleAuto(afVPT, afVPT)
            oPlot.PlotFullSignals(oSignals, afVPT, afVPT)
        End If

    End Sub

#End Region

End Class
