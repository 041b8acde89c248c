''' <summary>
''' Wraps the library's CCI calculation on high, low and close as an indicator with one Periods
''' parameter, drawn in its own custom-scaled window. The constructor registers the series,
''' parameter default, editing limits and optimization range with the base class, and mafParamValue
''' reads the current period back from there. Plot runs the calculation over every record and draws
''' the line with fixed reference levels. GetEntryFilterData runs the same call and returns the
''' result as both the long and short series. ValidParameters rejects periods below two.
''' </summary>
Public NotInheritable Class CCCI
    Inherits CallaRo.CIndicatorBase

    Public Sub New()

        Dim asIO() As String = {"Indicator"} 'Series Names
        Dim aColors() As System.Drawing.Color = {Color.Green}     'Series Colors
        Dim aLineStyle(0) As CallaRo.enuLineStyle                   'Series Styles -shorter array results in 
        '                                                           'remaining series being filled with the
        '                                                           'first item within the array.
        'Parameter Names
        Dim asParamNames() As String = {"Periods"}
        'Parameter Types
        Dim anParamTypes() As CallaRo.enuParamType = {CallaRo.enuParamType.Period}
        'Default, Minimum, Maximum & Step size for optimization
        Dim afParam_Default() As Single = {14.0} 'Default
        ' The optimization range 6 to 22 in steps of 4 spans the five values 6, 10, 14, 18 and 22,
        ' and the default of 14 is one of them.
        Dim afParam_Min() As Single = {6.0} 'Minimum
        Dim afParam_Max() As Single = {22.0} 'Maximum
        Dim afParam_Step() As Single = {4.0} 'Optimization Step Size
        Dim abParam_Optimize() As Boolean = {True}
        Dim afParam_AmendStep() As Single = {2.0}
        Dim afParam_AmendMax() As Single = {100.0}

        'Initializations
        'Indicator type, description etc
        InitializeIndicator(CallaRo.enuIndicatorType.SeparateWindowCustomScale)
        InitializeDescription("CCI", "CCI")
        'Output & parameters
        InitializeDisplaySettings(1, asIO, aColors, aLineStyle)
        InitializeParameters(1, asParamNames, anParamTypes, afParam_Default)
        InitializeParameterDisplaySettings(afParam_AmendStep, afParam_AmendMax, Nothing, Nothing, Nothing, Nothing)
        InitializeOptimization(afParam_Min, afParam_Max, afParam_Step, abParam_Optimize)

    End Sub

    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotExBase, ByVal oSignals As CallaRo.CVoteLineBase)

        Dim afIndicator() As Single
        ' VB array bounds are upper indexes, so (2) gives three slots, 0 to 2, which matches the
        ' count of 3 passed to PlotFullScaleCustom.
        Dim afScaleValues(2) As Single
        Dim asScaleLabels(2) As String

        With oDP

            ' CInt rounds half to even, so a period of 14.5 is used as 14 and 15.5 as 16.
            If oIndicators.indCCI(0, .NumRec, .ArrHigh(), .ArrLow(), .ArrClose(), CInt(mafParamValue(0)), afIndicator) Then

                oPlot.PlotFullIndicator(0, .NumRec - 1, afIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0), afIndicator, afIndicator)

                'Fixed scale lines
                afScaleValues(0) = 100
                afScaleValues(1) = 0
                afScaleValues(2) = -100
                asScaleLabels(0) = "100"
                asScaleLabels(1) = "0"
                asScaleLabels(2) = "-100"
                oPlot.PlotFullScaleCustom(3, afScaleValues, asScaleLabels, afIndicator, afIndicator, False, oPlot.Palette(CallaRo.enuPCDPalette.ScaleLine))

            End If

        End With

    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        ' The error branch has no Return, so the function falls through to Boolean's default and
        ' reports False once the message is set.
        If mafParamValue(0) < 2 Then

            sErrorDescription = "Periods cannot be less than two (2)."

        Else

            Return True

        End If

    End Function

    Public Overrides Function GetEntryFilterData(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        Dim bResult As Boolean

        With oDP

            ' For a period of zero or less the calculation is skipped. bResult then keeps its
            ' default False, and the output arrays and bSeperateArrays stay as the caller passed
            ' them.
            If mafParamValue(0) > 0 Then

                bResult = oIndicators.indCCI(0, .NumRec, .ArrHigh(), .ArrLow(), .ArrClose(), CInt(mafParamValue(0)), afLongIndicator)
                ' Both outputs refer to the same array, so a caller that changes one also changes
                ' the other.
                If bResult Then afShortIndicator = afLongIndicator
                bSeperateArrays = False

            End If

        End With

        Return bResult

    End Function

End Class
