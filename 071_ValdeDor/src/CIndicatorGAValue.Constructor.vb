Imports CallaRo

' Written for this project: GA Value's constructor (the class had none, so it declared no name,
' lines or parameters), in the form of GA Rules' beside it, from what the class reads: parameter 0
' the statistic (the GA Signals block's, -1 to 11), 1 the calculation (mean, median, maximum,
' minimum of the matching rules' statistics), 2 the GA Signals ID, 3 the strategy's name.
Partial Public Class CIndicatorGAValue

    Sub New()
        MyBase.New()

        Dim asDisplayNames() As String = {"Long Value", "Short Value"}
        Dim alDisplayColors() As System.Drawing.Color = {System.Drawing.Color.Green, System.Drawing.Color.Red}
        Dim aeDisplayTypes(1) As CallaRo.enuLineStyle
        Dim alLineWidth() As Int16 = {1, 1}
        Dim asParamNames() As String = {"Statistic", "Calculation", "GA Signals ID", "Strategy"}
        Dim aeParamTypes() As CallaRo.enuParamType = {enuParamType.ptInteger, enuParamType.ptInteger, enuParamType.ptInteger, enuParamType.ptString}
        Dim afParamValue(2) As Single
        Dim afParamMin() As Single = {-1, 0, 0}
        Dim afParamMax() As Single = {11, 3, 5}
        Dim afParamIncrement(2) As Single
        Dim afParamStep() As Single = {1, 1, 1}
        Dim afParamPriorDayValue() As Single = {1, 1, 1}
        Dim abUseParam(2) As Boolean
        Dim abDisplayParam(2) As Boolean
        Dim alParamDigits() As Integer = {3}
        Dim asParamValue() As String = {""}

        SeparateArrays = True
        MyBase.InitializeIndicator(enuIndicatorType.ChartIndicator)
        MyBase.InitializeDescription("GA Value", "GAV", "GA Value Indicator")
        MyBase.InitializeDisplaySettings(2, asDisplayNames, alDisplayColors, aeDisplayTypes, alLineWidth)
        MyBase.InitializeParameters(asParamNames.Length, asParamNames, aeParamTypes, afParamValue)
        MyBase.InitializeParametersString(alParamDigits.Length, alParamDigits, asParamValue)
        MyBase.InitializeParameterDisplaySettings(afParamMin, afParamMax, abDisplayParam)
        MyBase.InitializeOptimization(afParamIncrement, afParamStep, afParamPriorDayValue, abUseParam)
    End Sub

End Class
