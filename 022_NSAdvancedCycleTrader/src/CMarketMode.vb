' Market mode oscillator. indMarketMode band-pass filters the bar midpoint around the middle of
' the min/max period range and tracks the filter's latest peak and trough. It then divides a
' moving average of the filter by the averaged peak or trough times the trend level, with optional
' final smoothing. Readings at or beyond +1 or -1 mean trend, and readings inside the band mean
' cycle. Plot draws the result with +1, -1 and zero lines, and GetEntryFilterData returns the same
' series for both sides.
Imports CallaRo

Public Class CMarketMode
    Inherits CIndicatorBase

    ''' <summary>
    ''' Four parameters as Plot and ValidParameters read them (the cycle range 6 to 50 of its
    ''' sibling ARSI, trend level 0.5, no smoothing) and the four lines Plot draws.
    ''' </summary>
    Public Sub New()
        Dim asParameters() As String = {"Min Periods", "Max Periods", "Trend Level", "Smoothing"}
        Dim aenuParameterTypes() As enuParamType = {enuParamType.Int, enuParamType.Int, enuParamType.enuParamTypeFloat, enuParamType.Int}
        Dim afDefaultParams() As Single = {6, 50, 0.5, 0}
        ' The optimization arrays pair by index with the four parameters; Trend Level moves in
        ' steps of 0.1.
        Dim afOptMin() As Single = {2, 6, 0.1, 0}
        Dim afOptMax() As Single = {22, 100, 2, 20}
        Dim afOptStep() As Single = {4, 8, 0.1, 2}
        ' abOptMin(3) declares four flags, one per parameter, and all are False.
        Dim abOptMin(3) As Boolean
        Dim afAutoOptMin() As Single = {2, 3, 0.1, 0}
        Dim afAutoOptMax() As Single = {100, 100, 5, 50}
        Dim asOutputNames() As String = {"Market Mode", "Trend Up", "Trend Down", "Zero"}
        Dim anLineColor() As Color = {Color.Blue, Color.Green, Color.Red, Color.DarkGray}

        InitializeIndicator(enuIndicatorType.Oscillator)
        InitializeDescription("Market Mode", "MMI", "Trend (at or beyond +1 or -1) or cycle (inside the band) mode of the market.")
        InitializeDisplaySettings(4, asOutputNames, anLineColor)
        InitializeParameters(asParameters.Length, asParameters, aenuParameterTypes, afDefaultParams)
        InitializeParameterDisplaySettings(afAutoOptMin, afAutoOptMax, Nothing, Nothing, Nothing, Nothing)
        InitializeOptimization(afOptMin, afOptMax, afOptStep, abOptMin)
    End Sub

    ''' <summary>
    ''' The function starts as False, so every failing branch returns False with its message; only
    ''' the final Else returns True.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ValidParameters = False
        If mafParamValue(0) < 2 Then
            sErrorDescription = "Min Periods cannot be less than two (2)."
        ElseIf mafParamValue(1) < 3 Then
            sErrorDescription = "Max Periods cannot be less than three (3)."
        ElseIf mafParamValue(1) <= mafParamValue(0) Then
            sErrorDescription = "Max Periods must be greater than Min Periods."
        ElseIf mafParamValue(2) <= 0 Then
            sErrorDescription = "Trend Level must be positive."
        ElseIf mafParamValue(3) < 0 Then
            sErrorDescription = "Smoothing cannot be less than zero."
        Else
            Return True
        End If
    End Function
    Public Overrides Sub Plot(oDP As CNSDPBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotExBase, oSignals As CVoteLineBase)
        ' Assigning the Single parameters to Integer rounds them, while Trend Level stays Single.
        Dim nMinPer As Integer = ParameterValue(0)
        Dim nMaxPer As Integer = ParameterValue(1)
        Dim fTrendCut As Single = ParameterValue(2)
        Dim nSmoothing As Integer = ParameterValue(3)
        Dim i As Integer
        Dim afN(oDP.NumRec - 1) As Single
        For i = 0 To oDP.NumRec - 1
            ' The filter runs on the bar midpoint; for example, high 12 and low 10 give 11.
            afN(i) = (oDP.ArrHigh()(i) + oDP.ArrLow()(i)) / 2
        Next
        Dim afMarketMode(oDP.NumRec - 1) As Single
        Dim afhlim(oDP.NumRec - 1) As Single
        Dim afllim(oDP.NumRec - 1) As Single
        Dim afTop(oDP.NumRec - 1) As Single
        Dim afBottom(oDP.NumRec - 1) As Single
        ' indMarketMode returns False for fewer than 50 bars or fewer than twice the mean period,
        ' and in that case nothing is drawn.
        If Not indMarketMode(oIndicators, 0, oDP.NumRec, nMinPer, nMaxPer, fTrendCut, nSmoothing, afN, afMarketMode) Then Exit Sub
        For i = 0 To oDP.NumRec - 1
            ' The limits follow the oscillator beyond ±1.25 but are held within -2..-1.25 and
            ' 1.25..2. A reading of 0.4 gives -1.25 and 1.25, and -3 gives -2.
            afhlim(i) = Math.Max(Math.Min(afMarketMode(i), CSng(-1.25)), CSng(-2))
            afllim(i) = Math.Min(Math.Max(afMarketMode(i), CSng(1.25)), CSng(2))
            afTop(i) = 1
            afBottom(i) = -1
        Next
        oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afMarketMode, manLineColor(0), manLineStyle(0), manLineWidth(0), afhlim, afllim)
        oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afTop, manLineColor(1), manLineStyle(1), manLineWidth(1), afhlim, afllim)
        oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afBottom, manLineColor(2), manLineStyle(2), manLineWidth(2), afhlim, afllim)
        oPlot.PlotFullLine(0, 0, oDP.NumRec - 1, 0, manLineColor(3), manLineStyle(3), manLineWidth(3), afhlim, afllim)
        oPlot.PlotFullScaleAuto(afhlim, afllim)
    End Sub
    Public Overrides Function GetEntryFilterData(oDP As CNSDPBase, oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim nMinPer As Integer = ParameterValue(0)
        Dim nMaxPer As Integer = ParameterValue(1)
        Dim fTrendCut As Single = ParameterValue(2)
        Dim nSmoothing As Integer = ParameterValue(3)
        Dim i As Integer
        Dim afN(oDP.NumRec - 1) As Single
        For i = 0 To oDP.NumRec - 1
            afN(i) = (oDP.ArrHigh()(i) + oDP.ArrLow()(i)) / 2
        Next
        Dim afhlim(oDP.NumRec - 1) As Single
        Dim afllim(oDP.NumRec - 1) As Single
        Dim afTop(oDP.NumRec - 1) As Single
        Dim afBottom(oDP.NumRec - 1) As Single
        If Not indMarketMode(oIndicators, 0, oDP.NumRec, nMinPer, nMaxPer, fTrendCut, nSmoothing, afN, afLongIndicator) Then
            Return False
        Else
            bSeperateArrays = False
            ' The long and short filters share one array.
            afShortIndicator = afLongIndicator
            Return True
        End If
    End Function
    Public Function indMarketMode(oIndicators As CIndicatorLibBase, lStartRec As Integer, lNumRec As Integer, nMinPer As Integer, nMaxPer As Integer, fTrendCut As Single, nSmoothing As Integer, ByRef afValues() As Single, ByRef afMarketMode() As Single) As Boolean
        ' The array is sized before the guards, so a False return still leaves a zeroed array.
        ReDim afMarketMode(lStartRec + lNumRec - 1)

        ' With the defaults 6 and 50: period is 28, delta is about 0.786, compRatio is about
        ' 0.975, ratio is about 1.066 and alpha is about 0.698.
        Dim period As Single = (nMinPer + nMaxPer) / 2
        Dim delta As Single = nMaxPer / period - 1
        Dim compRatio As Single = Math.Cos(6.28 / period)
        Dim ratio As Single = 1 / Math.Cos(12.56 * delta / period)
        Dim alpha As Single = ratio - Math.Sqrt(ratio * ratio - 1)

        Dim afEc(lStartRec + lNumRec - 1) As Single
        Dim afSsUp(lStartRec + lNumRec - 1) As Single
        Dim afSsDn(lStartRec + lNumRec - 1) As Single
        Dim afEcUp(lStartRec + lNumRec - 1) As Single
        Dim afEcDn(lStartRec + lNumRec - 1) As Single
        Dim afSmooth(lStartRec + lNumRec - 1) As Single
        Dim afSs2(lStartRec + lNumRec - 1) As Single

        ' The guards require at least 50 bars for the 50-bar averages and at least twice the mean
        ' period, which is 56 at the defaults.
        If lNumRec < 50 Then Return False
        If lNumRec < 2 * period Then Return False
        If nMinPer < 2 Then Return False
        If nMaxPer < 3 Then Return False

        Dim i As Integer
        ' The loop starts at 2 because each output uses the change from two bars back and the two
        ' previous outputs.
        For i = Math.Max(2, lStartRec) To lStartRec + lNumRec - 1
            afSs2(i) = 0.5 * (1 - alpha) * (afValues(i) - afValues(i - 2)) + compRatio * (1 + alpha) * afSs2(i - 1) - alpha * afSs2(i - 2)
            ' A fall after a rise or flat bar marks a peak at i - 1, which is stored in afEcUp. A
            ' rise after a fall or flat bar marks a trough, stored in afEcDn. Otherwise both
            ' levels carry forward, and each stays 0 until its first turn.
            If afSs2(i) < afSs2(i - 1) And afSs2(i - 1) >= afSs2(i - 2) Then
                afEcUp(i) = afSs2(i - 1)
                afEcDn(i) = afEcDn(i - 1)
            ElseIf afSs2(i) > afSs2(i - 1) And afSs2(i - 1) <= afSs2(i - 2) Then
                afEcDn(i) = afSs2(i - 1)
                afEcUp(i) = afEcUp(i - 1)
            Else
                afEcUp(i) = afEcUp(i - 1)
                afEcDn(i) = afEcDn(i - 1)
            End If
        Next

        ' afEc averages the filter over CInt(2 * period) bars, 56 at the defaults, while the peak
        ' and trough levels use 50 bars.
        Call oIndicators.indSimpleMovAvg(lStartRec, lNumRec, afSs2, CInt(2 * period), afEc)
        Call oIndicators.indSimpleMovAvg(lStartRec, lNumRec, afEcUp, 50, afSsUp)
        Call oIndicators.indSimpleMovAvg(lStartRec, lNumRec, afEcDn, 50, afSsDn)

        Dim n As Integer
        ' n is the first bar where every average is filled: the largest of lStartRec, 50, the max
        ' period, the smoothing length and 2 * period, so 56 at the defaults. Earlier bars stay 0.
        n = Math.Max(lStartRec, 50)
        n = Math.Max(n, Math.Max(nMinPer, nMaxPer))
        n = Math.Max(n, Math.Max(nSmoothing, CInt(2 * period)))

        For i = n To lStartRec + lNumRec - 1
            ' A ratio is computed only for same signs. afEc 0.3 over a peak average of 1.0 with
            ' level 0.5 gives 0.6; afEc -0.8 over a trough average of -1.0 gives -1.6. Mixed signs
            ' give 0.
            If afEc(i) > 0 And afSsUp(i) > 0 Then
                afMarketMode(i) = afEc(i) / (afSsUp(i) * fTrendCut)
            ElseIf afEc(i) < 0 And afSsDn(i) < 0 Then
                afMarketMode(i) = -afEc(i) / (afSsDn(i) * fTrendCut)
            Else
                afMarketMode(i) = 0
            End If
        Next

        ' On success the smoothed array replaces afMarketMode. On failure the unsmoothed values
        ' stay and False is returned.
        If nSmoothing > 0 Then
            If oIndicators.indSimpleMovAvg(lStartRec, lNumRec, afMarketMode, nSmoothing, afSmooth) = False Then Return False
            afMarketMode = afSmooth
            Return True
        Else
            Return True
        End If
    End Function
End Class
