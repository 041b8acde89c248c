' Plots the Klinger oscillator and its trigger line in a subgraph from high, low, close and
' volume. The single parameter is the trigger's period count. Plot builds per-bar minimum and
' maximum arrays across both lines, so they share one scale. It draws the main line from bar 55
' and the trigger from bar 55 plus the period count. GetEntryFilterData keeps only the main line
' and copies it into the short array.
Imports CallaRo
'Klinger Oscillator
Public Class CKlingerOscillator
    Inherits CallaRo.CIndicatorBase
    'ADD_INDICATOR: klingeroscillator kvo
    Public Sub New()
        Dim sDescription As String = "Klinger Oscillator"
        Dim asShortName() As String = New String() {"Indicator", "Trigger"}
        Dim aclrLineColors() As System.Drawing.Color = New Drawing.Color() {Drawing.Color.Green, Drawing.Color.Blue}
        Dim aenuLineStyles() As enuLineStyle = New enuLineStyle() {enuLineStyle.Line, enuLineStyle.Dash}
        Dim anLineWidths() As Short = New Short() {1, 1}
        Dim asParamName() As String = New String() {"Periods"}
        Dim aenuParamTypes() As enuParamType = New enuParamType() {enuParamType.Numeric}
        Dim afValue() As Single = New Single() {13.0F}
        Dim afIncrement() As Single = New Single() {2.0F}
        Dim afUpperLimit() As Single = New Single() {100.0F}
        Dim afLowerLimit() As Single = New Single() {2.0F}
        Dim afStep() As Single = New Single() {20.0F}
        Dim afDefaultOptLowerLimit() As Single = New Single() {1.0F}
        Dim abDefaultOptSelected() As Boolean = New Boolean() {True}

        Call InitializeIndicator(enuIndicatorType.Subgraph)
        Call InitializeDescription("Klinger Oscillator", "KVO", sDescription) 'note: same short name used for all indicators of the same type
        Call InitializeDisplaySettings(2, asShortName, aclrLineColors, aenuLineStyles, anLineWidths)
        Call InitializeParameters(1, asParamName, aenuParamTypes, afValue)
        Call InitializeParameterDisplaySettings(afIncrement, afUpperLimit)
        Call InitializeOptimization(afLowerLimit, afStep, afDefaultOptLowerLimit, abDefaultOptSelected)
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        ' Two or more passes. Otherwise the error text is set and the function returns the default
        ' False.
        If Me.ParameterValue(0) >= 2 Then Return True
        sErrorDescription = "Periods cannot be less than two."
    End Function


    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim nPeriodsTrigger As Integer = CInt(Me.ParameterValue(0))
        Dim afLongIndicator() As Single = Nothing
        Dim afShortIndicator() As Single = Nothing
        Dim afHigh() As Single = oDP.ArrHigh
        Dim afLow() As Single = oDP.ArrLow
        Dim afClose() As Single = oDP.ArrClose
        Dim afVolume() As Single = oDP.ArrVolume

        With oDP
            ' Here the library receives NumRec - 1 rather than NumRec as its second argument.
            If oIndicators.indKlingerOscillator(0, .NumRec - 1, nPeriodsTrigger, afHigh, afLow, afClose, afVolume, afLongIndicator, afShortIndicator) Then
                ' Per-bar minimum and maximum across the two lines serve as shared scale bounds.
                Dim afValueMin() As Single = oIndicators.indMinArray(0, oDP.NumRec, afLongIndicator, afShortIndicator)
                Dim afValueMax() As Single = oIndicators.indMaxArray(0, oDP.NumRec, afLongIndicator, afShortIndicator)
                ' Drawing begins at bar 55. With the default 13 periods, the trigger below begins
                ' at bar 68.
                oPlot.PlotFullIndicator(55, .NumRec - 1, afLongIndicator, Me.manLineColor(0), LineStyle(0), LineWidth(0), afValueMin, afValueMax)

                oPlot.PlotFullIndicator(55 + nPeriodsTrigger, .NumRec - 1, afShortIndicator, Me.manLineColor(1), LineStyle(1), LineWidth(1), afValueMin, afValueMax)

                oPlot.PlotFullScaleAuto(afValueMin, afValueMax)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Equal to the negative of Single.MaxValue, the lowest finite Single.
    ''' </summary>
    Public Const FLT_FLOOR As Single = -3.4028235E+38F

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim afValue3() As Single = Nothing
        Dim nPeriodsTrigger As Integer = CInt(Me.ParameterValue(0))
        Dim afHigh() As Single = oDP.ArrHigh
        Dim afLow() As Single = oDP.ArrLow
        Dim afClose() As Single = oDP.ArrClose
        Dim bValid As Boolean
        Dim afVolume() As Single = oDP.ArrVolume

        With oDP
            ' The trigger line lands in afValue3 and is not used.
            bValid = oIndicators.indKlingerOscillator(0, .NumRec - 1, nPeriodsTrigger, afHigh, afLow, afClose, afVolume, afLongIndicator, afValue3)
            ' Clone gives the short array its own copy, so changing it does not alter the long
            ' array.
            afShortIndicator = afLongIndicator.Clone
            bSeperateArrays = False
        End With
        Return bValid
    End Function
End Class
