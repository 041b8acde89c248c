' Builds a one-line money flow subgraph from the bar closes and volumes. The only parameter is the
' period count. Plot and GetEntryFilterData each ask the indicator library's indCalculateMoneyFlow
' for that array. Plot scales the chart to the array and draws it. GetEntryFilterData hands the
' same array back as both the long and the short filter data.
Imports CallaRo
Imports PelviLix

Public Class CIndMoneyFlow
    Inherits CIndicatorBase

    Public Sub New()
        Dim sDescription As String = "Money Flow Indicator"
        Dim asShortName() As String = New String() {"MF"}
        Dim aclrLineColors() As System.Drawing.Color = New Drawing.Color() {Drawing.Color.Blue}
        Dim aenuLineStyles(0) As enuLineStyle
        Dim anLineWidths() As Short = New Short() {1}
        Dim asParamName() As String = New String() {"Periods"}
        Dim aenuParamTypes() As enuParamType = New enuParamType() {enuParamType.Numeric}
        Dim afValue() As Single = New Single() {1.0F}
        Dim afIncrement() As Single = New Single() {1.0F}
        Dim afUpperLimit() As Single = New Single() {100.0F}
        Dim afLowerLimit() As Single = New Single() {1.0F}
        Dim afStep() As Single = New Single() {20.0F}
        Dim afDefaultOptStep() As Single = New Single() {1.0F}
        Dim abDefaultOptSelected() As Boolean = New Boolean() {True}

        Call InitializeIndicator(enuIndicatorType.Subgraph)
        Call InitializeDescription("Money Flow", "MF", sDescription) 'note: same short name used for all indicators of the same type
        Call InitializeDisplaySettings(1, asShortName, aclrLineColors, aenuLineStyles, anLineWidths)
        Call InitializeParameters(1, asParamName, aenuParamTypes, afValue)
        Call InitializeParameterDisplaySettings(afIncrement, afUpperLimit)
        Call InitializeOptimization(afLowerLimit, afStep, afDefaultOptStep, abDefaultOptSelected)
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        ' Only periods above zero pass. Otherwise the error text is set and the function falls off
        ' its end, so it returns the default False.
        If Me.ParameterValue(0) > 0.0 Then Return True
        sErrorDescription = "Periods must be greater than 0."
    End Function

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim afIndicator() As Single = Nothing
        ' CInt rounds to the nearest integer, with halves going to the even one. A stored 14.6
        ' becomes 15 and 2.5 becomes 2.
        Dim nPeriods As Integer = CInt(Me.ParameterValue(0))
        With oIndicators
            If .indCalculateMoneyFlow(0, oDP.NumRec, oDP.ArrClose(), oDP.ArrVolume(), nPeriods, afIndicator) Then
                ' The indicator array is passed as both the lower and the upper scale bound, so
                ' the subgraph fits the line's own range.
                oPlot.PlotFullScaleAuto(afIndicator, afIndicator)
                oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afIndicator, Drawing.ColorTranslator.ToWin32(Me.LineColor(0)), Me.LineStyle(0), Me.LineWidth(0), afIndicator, afIndicator)
            End If
        End With
    End Sub


    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim afIndicator() As Single = Nothing
        Dim nPeriods As Integer = CInt(Me.ParameterValue(0))

        With oIndicators
            ' The result is written straight into the caller's long array. bSeperateArrays is left
            ' as the caller passed it.
            Dim bValid As Boolean = .indCalculateMoneyFlow(0, oDP.NumRec, oDP.ArrClose(), oDP.ArrVolume(), nPeriods, afLongIndicator)

            ' Both ByRef arguments now point to the one array, so a change made through either
            ' shows in both.
            afShortIndicator = afLongIndicator
            Return bValid
        End With
    End Function



End Class
