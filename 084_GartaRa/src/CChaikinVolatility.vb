''' <summary>
''' Computes Chaikin Volatility from high and low prices with one moving-average period and plots it
''' in a separate, auto-scaled window. The constructor registers the period's default, editing
''' limits and optimization range along with one series. Plot and GetEntryFilterData both run the
''' same library call across every record with the current period. Plot draws the result, and
''' GetEntryFilterData returns it as a shared long and short entry filter.
''' </summary>
Public NotInheritable Class CChaikinVolatility
    Inherits CallaRo.CIndicatorBase

    Public Sub New()

        'Parameter Names
        Dim asParamNames() As String = {"Moving Average Periods"}
        'Parameter Types
        Dim anParamTypes() As CallaRo.enuParamType = {CallaRo.enuParamType.Period}
        'Default, Minimum, Maximum & Step size for optimization
        Dim afParam_Default() As Single = {10.0} 'Default
        ' The optimization range 6 to 22 in steps of 4 gives the values 6, 10, 14, 18 and 22, and
        ' the default of 10 is among them.
        Dim afParam_Min() As Single = {6.0} 'Minimum
        Dim afParam_Max() As Single = {22.0} 'Maximum
        Dim afParam_Step() As Single = {4.0} 'Optimization Step Size
        Dim abParam_Optimize() As Boolean = {True}
        Dim afParam_AmendStep() As Single = {1.0}
        Dim afParam_AmendMax() As Single = {100.0}
        'Output titles
        Dim asIO() As String = {"Indicator"} 'Series Names
        'Output colors
        Dim aColors() As System.Drawing.Color = {Color.Green}     'Series Colors

        'Initializations
        'Indicator type, description etc
        InitializeIndicator(CallaRo.enuIndicatorType.SeparateWindow)
        InitializeDescription("Chaikin Volatility", "CHVTY")
        InitializeDisplaySettings(1, asIO, aColors)
        InitializeParameters(1, asParamNames, anParamTypes, afParam_Default)
        InitializeParameterDisplaySettings(afParam_AmendStep, afParam_AmendMax, Nothing, Nothing, Nothing, Nothing)
        InitializeOptimization(afParam_Min, afParam_Max, afParam_Step, abParam_Optimize)

    End Sub

    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotExBase, ByVal oSignals As CallaRo.CVoteLineBase)

        Dim afChaikinVolatility() As Single

        With oDP

            ' CInt rounds half to even, so a period of 10.5 is used as 10.
            If oIndicators.indChaikinVolatility(0, .NumRec, .ArrHigh, .ArrLow, CInt(mafParamValue(0)), afChaikinVolatility) Then

                oPlot.PlotFullIndicator(0, .NumRec - 1, afChaikinVolatility, manLineColor(0), manLineStyle(0), manLineWidth(0), afChaikinVolatility, afChaikinVolatility)
                oPlot.PlotFullScaleAuto(arrHigh:=afChaikinVolatility, arrLow:=afChaikinVolatility)

            End If

        End With

    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        ' Any period of one or more passes. The error branch has no Return, so the function ends
        ' with Boolean's default False after setting the message.
        If mafParamValue(0) < 1 Then

            sErrorDescription = "Periods cannot be less than one (1)."

        Else

            Return True

        End If

    End Function

    Public Overrides Function GetEntryFilterData(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        Dim bResult As Boolean

        With oDP
            bResult = oIndicators.indChaikinVolatility(0, .NumRec, .ArrHigh, .ArrLow, CInt(mafParamValue(0)), afLongIndicator)
            ' The short series is the same array as the long one, not a copy.
            If bResult Then afShortIndicator = afLongIndicator
            bSeperateArrays = False
        End With

        Return bResult

    End Function

End Class
