' Defines a slow stochastic oscillator indicator that registers three period parameters and their
' defaults. It checks them in ValidParameters and uses them to draw %K and %D or to feed entry
' filters. Plot and GetEntryFilterData both pass the same parameter values, rounded by CInt, to
' indStochastic and work from its output arrays. Both do nothing further when that call returns
' False.
Imports CallaRo

''' <summary>
''' Stochastic oscillator with %K and %D lines. Parameter indexes 0, 1 and 2 hold KPeriods,
''' KSPeriods and DPeriods, as named in ValidParameters.
''' </summary>
Public NotInheritable Class CStochastics
    Inherits CIndicatorBase

    ' The standard slow stochastics: %K over 14 periods slowed over 3, %D over 3
    Public Sub New()
        MyBase.New()

        Dim asParamName() As String = {"KPeriods", "KSPeriods", "DPeriods"}
        Dim anParamType() As enuParamType = {enuParamType.Period, enuParamType.Period, enuParamType.Period}

        InitializeIndicator(enuIndicatorType.Oscillator)
        InitializeDescription("Stochastics", "STO", "")
        InitializeDisplaySettings(2, New String() {"%K", "%D"}, New Color() {Color.Green, Color.Red}, New enuLineStyle() {enuLineStyle.Solid, enuLineStyle.Dot})
        ' The name, type, default, display and optimization arrays all line up by index, so slot 0
        ' is KPeriods with default 14.
        InitializeParameters(asParamName.Length, asParamName, anParamType, New Single() {14, 3, 3})
        InitializeParameterDisplaySettings(New Single() {2, 2, 2}, New Single() {100, 50, 50})
        InitializeOptimization(New Single() {6, 2, 2}, New Single() {22, 5, 5}, New Single() {4, 1, 1}, New Boolean() {True, False, True})
    End Sub

    Public Overrides Sub Plot(oDP As CNSDPBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotExBase, oSignals As CVoteLineBase)

        Dim afMin() As Single
        Dim afMax() As Single
        Dim afK() As Single = Nothing
        Dim afD() As Single = Nothing
        Dim afScaleValues(3) As Single
        Dim asScaleLabels(3) As String

        ' afK and afD start as Nothing and are filled by indStochastic through its ByRef
        ' arguments; CInt uses banker's rounding, so 14.5 becomes 14.
        If oIndicators.indStochastic(0, oDP.NumRec, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, CInt(mafParamValue(0)), CInt(mafParamValue(1)), CInt(mafParamValue(2)), afK, afD) = True Then
            ' The per-bar minimum and maximum across both lines give %K and %D one shared
            ' vertical scale.
            afMin = oIndicators.indMinArray(0, oDP.NumRec, afK, afD)
            afMax = oIndicators.indMaxArray(0, oDP.NumRec, afK, afD)

            ' Both lines span bars 0 to NumRec - 1 and share the same afMin and afMax, so equal
            ' values plot at the same height.
            oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afK, manLineColor(0), manLineStyle(0), manLineWidth(0), afMin, afMax)
            oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afD, manLineColor(1), manLineStyle(1), manLineWidth(1), afMin, afMax)

            ' setup the scale lines
            afScaleValues(3) = 100
            afScaleValues(2) = 80
            afScaleValues(1) = 20
            afScaleValues(0) = 0
            asScaleLabels(3) = "100"
            asScaleLabels(2) = "80"
            asScaleLabels(1) = "20"
            asScaleLabels(0) = "0"
            ' The count of 4 matches the four filled slots, ordered from 0 up to 100.
            oPlot.PlotFullScaleCustom(4, afScaleValues, asScaleLabels, afMin, afMax, False, oPlot.Palette(enuPCDPalette.pcdGridLines))
        End If

    End Sub


    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        ' Checks run in order, and only the first failure's message is kept. A failure falls
        ' through to the implicit False return, while success leaves sErrorDescription untouched.
        If mafParamValue(0) < 2 Then
            sErrorDescription = "KPeriods cannot be less than two (2)."
        ElseIf mafParamValue(1) < 2 Then
            sErrorDescription = "KSPeriods cannot be less than two (2)."
        ElseIf mafParamValue(2) < 2 Then
            sErrorDescription = "DPeriods cannot be less than two (2)."
        ElseIf mafParamValue(0) - mafParamValue(1) = 0 Then
            sErrorDescription = "KPeriods and KSPeriods cannot equal each other."
        ElseIf mafParamValue(1) > mafParamValue(0) Then
            sErrorDescription = "KSPeriods cannot be greater then KPeriods."
        Else
            Return (True)
        End If

    End Function


    Public Overloads Overrides Function GetEntryFilterData(oDP As CNSDPBase, oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        Dim afD() As Single = Nothing

        ' Only %K feeds the filters. %D is computed and then dropped, and the short side
        ' shares the %K array.
        GetEntryFilterData = oIndicators.indStochastic(0, oDP.NumRec, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, CInt(mafParamValue(0)), CInt(mafParamValue(1)), CInt(mafParamValue(2)), afLongIndicator, afD)
        If GetEntryFilterData = True Then
            ' Arrays are reference types, so both outputs point to one array, and a change through
            ' either one shows in the other.
            afShortIndicator = afLongIndicator
        End If
        ' This is set even when indStochastic fails.
        bSeperateArrays = False

    End Function

End Class
