Public Class CSystemRSIX
    Inherits CallaRo.CSystemBase

    Public Sub New()
        MyBase.New()
        Dim sAbout As String
        Dim aColors(0) As System.Drawing.Color
        Dim aStyles(0) As CallaRo.enuLineStyle
        ' Int And float control parameters:
        Dim aParamNames(2) As String
        ' An upper bound of 2 gives three slots, matching the count of 3 passed to
        ' InitializeParameters: 0 is Periods, 1 is Low Level, 2 is High Level. Only slot 0 gets a
        ' type below; slots 1 and 2 keep the enum's zero value.
        Dim aParamTypes(2) As CallaRo.enuParamType
        Dim afDefaultValue(2) As Single
        Dim afMinValue(2) As Single
        Dim afMaxValue(2) As Single
        Dim afStepValue(2) As Single
        Dim abUseNext(2) As Boolean

        Dim afParamDisplayMinimum(2) As Single
        Dim afParamDisplayMaximum(2) As Single

        ' System verbal description.
        sAbout = "RSI Extreme system."

        ' Line color(s).
        aColors(0) = System.Drawing.Color.DarkOrchid

        ' Line style(s).
        aStyles(0) = CallaRo.enuLineStyle.eSolid

        ' Control parameter names.
        aParamNames(0) = "Periods" 'RSI period
        aParamNames(1) = "Low Level"
        aParamNames(2) = "High Level"

        ' Control parameter types.
        aParamTypes(0) = CallaRo.enuParamType.eLong

        ' Control parameter default values.
        afDefaultValue(0) = 3
        afDefaultValue(1) = 10
        afDefaultValue(2) = 90

        ' Control parameter lower limit values.
        afMinValue(0) = 2
        afMinValue(1) = 0
        afMinValue(2) = 0

        ' Control parameter upper limit values.
        afMaxValue(0) = 21
        afMaxValue(1) = 100
        afMaxValue(2) = 100

        ' Control parameter increment values.
        afStepValue(0) = 4
        ' Stepping the period from 2 by 4 under the 21 cap gives 2, 6, 10, 14, 18.
        afStepValue(1) = 5
        afStepValue(2) = 10

        ' Control parameter usage.
        abUseNext(0) = False
        abUseNext(1) = False
        abUseNext(2) = False

        ' Control parameter extended display minimum values.
        afParamDisplayMinimum(0) = 2
        afParamDisplayMinimum(1) = 0
        afParamDisplayMinimum(2) = 0

        ' Control parameter extended display maximum values.
        afParamDisplayMaximum(0) = 100
        afParamDisplayMaximum(1) = 100
        afParamDisplayMaximum(2) = 100

        ' System type.
        InitializeSystem(CallaRo.enuSystemClass.eLongTerm)
        ' System description.
        InitializeDescription("Relative Strength Index Extreme", "RSI-X", sAbout)
        ' System display settings.
        InitializeDisplaySettings(1, Nothing, aColors, aStyles, Nothing)
        ' Control parameters.
        InitializeParameters(3, aParamNames, aParamTypes, afDefaultValue)
        ' Extended (adaptive) parameter display settings.
        InitializeParameterDisplaySettings(afParamDisplayMinimum, afParamDisplayMaximum)
        ' Optimization parameters.
        InitializeOptimization(afMinValue, afMaxValue, afStepValue, abUseNext)

    End Sub

    Public Overrides ReadOnly Property AdvisorText As String
        Get
            Return "a RSI-X"
        End Get
    End Property

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' Slot 0 is Periods, so the warmup is one bar per RSI period.
        WarmupPeriod = CInt(afMaxParm(0))
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase)

        ' No plot object is passed, so nothing here may touch oPlot.
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase)

        ' Run signal detection logic and create signal plot for entire data range.
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

    End Sub
    ''' <summary>
    ''' Works over the inclusive range lStartRec to lEndRec. oPlot may be Nothing when bPlot is
    ''' False.
    ''' </summary>
    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase, ByVal bPlot As Boolean)
        Dim afRSI(), afLine1(), afLine2() As Single
        Dim i As Integer
        Dim lNumRec As Integer
        Dim fLowLevel As Single
        Dim fHighLevel As Single

        Dim lPeriod As Integer

        ' Store system parameters in local variables.
        lPeriod = CInt(mafParamValue(0))
        fLowLevel = mafParamValue(1)
        fHighLevel = mafParamValue(2)

        ' Determine number of records in specified range.
        lNumRec = lEndRec - lStartRec + 1

        ' Ensure that enough data exists for processing.
        If lNumRec <= 0 Or lNumRec <= lPeriod Then Exit Sub
        ' The range must hold more records than the period, e.g. period 3 needs at least 4. A
        ' period below 1 is rejected as well.
        If lNumRec <= 0 Or lPeriod < 1 Then Exit Sub

        ' Ensure that an end record is specified.
        If lEndRec < 0 Then Exit Sub
        ' Negative record numbers would index outside the price and RSI arrays.
        If lStartRec < 0 Then Exit Sub

        ' Force start/end record numbers in range.
        If lStartRec > (lEndRec) Then Exit Sub

        ' Assign working array to closing price array.
        Dim afClose() As Single = oDP.ArrClose

        ' get RSI index
        If Not oIndicators.indRelStrengthIndex(0, lStartRec + lNumRec, afClose, lPeriod, afRSI) Then Exit Sub

        ' Plot arrays.
        ReDim afLine1(lEndRec)
        ' Both bound arrays get lEndRec + 1 slots so they index by record number like afRSI. Bars
        ' before the first signal bar stay 0.
        ReDim afLine2(lEndRec)

        ' Run calculation loop and create signals for each bar.
        For i = lStartRec + lPeriod To lEndRec   ' the first RSI value
            ' Save system output.
            If afRSI(i) <= fLowLevel Then
                ' The low level is tested first, so a value meeting both levels gives a buy. The
                ' marker sits 10 above the RSI value.
                oSignals.AddSignalToPlot(CallaRo.enuSignals.eBuy, i, afRSI(i) + 10, CallaRo.enuPCDChartZone.eRSIZone)
            ElseIf afRSI(i) >= fHighLevel Then
                oSignals.AddSignalToPlot(CallaRo.enuSignals.eShort, i, afRSI(i) - 10, CallaRo.enuPCDChartZone.eRSIZone)
            End If

            ' Constant 0 and 100 bounds give the plot and auto scale the full RSI range.
            afLine2(i) = 0
            afLine1(i) = 100
        Next

        ' Create plot.
        If bPlot Then
            ' Plotting happens only on the CreatePlot path, where oPlot is supplied.
            oPlot.PlotFullIndicator(lStartRec, lEndRec, afRSI, ArrLineColor(0), LineStyle(0), LineWidth(0), afLine2, afLine1)
            oPlot.PlotFullScaleAuto(afLine2, afLine1)
            oPlot.PlotFullSignals(oSignals, afRSI, afRSI)
        End If

    End Sub

End Class
