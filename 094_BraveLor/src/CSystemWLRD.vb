'********************************************************************************
' System: Williams %R Divergence
'********************************************************************************
''' <summary>
''' Williams %R divergence system. It compares zigzag peaks and valleys of %R against the close.
''' Parameter 0 is the %R length; parameters 1 and 2 go straight to GenericDivergence.
''' </summary>
Public Class CSystemWLRD
    Inherits CallaRo.CSystemBase

    ''' <summary>
    ''' Builds its arrays with initializers and names three display lines. Parameters 1 and 2 are
    ''' slope settings limited to 0 or 1, and they go to GenericDivergence as integers.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        Dim sDescription As String = "This system trades when the Williams %R oscillator diverges from price: long when the price makes lower valleys while %R makes higher valleys, short when the price makes higher peaks while %R makes lower peaks."
        Dim alLColor() As System.Drawing.Color = {System.Drawing.Color.DarkGray, System.Drawing.Color.DarkGray, System.Drawing.Color.Cyan}
        Dim alLStyle(2) As CallaRo.enuLineStyle
        Dim astrLineName() As String = {"%R", "Pivot Points", "Divergence"}
        Dim astrLName() As String = {"Periods", "Indicator Slope", "Price Slope"}
        Dim aenmLParam() As CallaRo.enuParamType = {CallaRo.enuParamType.LENGTH, CallaRo.enuParamType.Slope, CallaRo.enuParamType.Slope}
        ' The defaults are 13 bars for %R and 0 for both slope settings.
        Dim alLParamInitial() As Single = {13, 0, 0}
        Dim alLParamStart() As Single = {5, 0, 0}
        ' Only the period is enabled for optimization, over 5, 9, 13, 17 and 21.
        Dim alLParamLimit() As Single = {21, 1, 1}
        Dim alLParamIncrem() As Single = {4, 1, 1}
        Dim abLParamEnabled() As Boolean = {True, False, False}

        InitializeSystem(CallaRo.enuSystemClass.Divergence)
        InitializeDescription("Williams %R Divergence", "WLR-D", sDescription)
        InitializeDisplaySettings(3, astrLineName, alLColor, alLStyle, Nothing)
        InitializeParameters(3, astrLName, aenmLParam, alLParamInitial)
        InitializeOptimization(alLParamStart, alLParamLimit, alLParamIncrem, abLParamEnabled)

    End Sub

    ''' <summary>
    ''' The warmup equals the longest %R period.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

        Return CInt(afMaxParm(0))

    End Function


    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase)

        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

    End Sub


    Public Overrides Sub CreatePlot(ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase)

        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

    End Sub


    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase, ByVal bPlot As Boolean)

        Dim lLookbackPeriod, lPeriods, lParam1, lParam2, lCurrRec As Integer
        Dim alPeaks(), alValleys() As Integer
        Dim afArray(2) As Single
        Dim astrLabel(2) As String

        lPeriods = CInt(mafParamValue(0))
        ' CInt rounds the slope settings before they reach GenericDivergence.
        lParam1 = CInt(mafParamValue(1))
        lParam2 = CInt(mafParamValue(2))
        lLookbackPeriod = lEndRec - lStartRec + 1

        Dim fMin, fMax As Single
        ' This fixed reversal size for the zigzag on the %R series is not a parameter.
        Dim fZigZag As Single = 25

        ' The run exits with no signals when the range is empty or reversed, the period is below
        ' 1, or either bound is negative.
        If lLookbackPeriod <= 0 Or lPeriods < 1 Then Exit Sub
        If lEndRec < 0 Then Exit Sub
        If lStartRec < 0 Then Exit Sub
        If lStartRec > lEndRec Then Exit Sub

        Dim afWR(), afScaleMin(), afScaleMax() As Single

        '** Create Williams %R
        If Not oIndicators.indWillR(lStartRec, lLookbackPeriod, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, lPeriods, afWR) Then Exit Sub

        '** Find peaks and valleys
        If Not oIndicators.indZigZagOld(lStartRec, lLookbackPeriod, afWR, afWR, fZigZag, alPeaks, alValleys) Then Exit Sub

        ' Scale arrays are made only when plotting. The minimum array is filled with -100 across
        ' the range, and the maximum array starts at zero from ReDim. Both go to GenericDivergence
        ' before the scale is read back.
        If bPlot Then
            ReDim afScaleMin(lEndRec)
            ReDim afScaleMax(lEndRec)
            For lCurrRec = lStartRec To lEndRec
                afScaleMin(lCurrRec) = -100
            Next lCurrRec
        End If

        '** Generate divergence signals
        GenericDivergence(lStartRec, lEndRec, lParam1, lParam2, alPeaks, alValleys, oDP.ArrClose, afWR, bPlot, afScaleMin, afScaleMax, manLineColor, manLineStyle, manLineWidth, 1, oDP, oSignals, oPlot)

        If bPlot Then
            ' The minimum and maximum skip the warmup and cover lLookbackPeriod - lPeriods bars,
            ' so whatever the arrays hold after GenericDivergence sets the plotted scale limits.
            fMin = oIndicators.indMin(lStartRec + lPeriods, lLookbackPeriod - lPeriods, afScaleMin)
            fMax = oIndicators.indMax(lStartRec + lPeriods, lLookbackPeriod - lPeriods, afScaleMax)
            ' The labels are empty, so the two scale lines are drawn without text.
            afArray(0) = fMin : astrLabel(0) = ""
            afArray(1) = fMax : astrLabel(1) = ""

            oPlot.PlotFullScaleCustom(2, afArray, astrLabel, afScaleMin, afScaleMax, True, oPlot.Palette(CallaRo.enuPCDPalette.RESISTANCE_SUPPORT))
            '* Plot Williams' %R
            oPlot.PlotFullIndicator(lStartRec + lPeriods, lEndRec, afWR, manLineColor(0), manLineStyle(0), manLineWidth(0), afScaleMin, afScaleMax)

            '* Plot signals
            oPlot.PlotFullSignals(oSignals, afScaleMin, afScaleMax)
        End If

    End Sub

End Class
