' Produces a volatility ratio oscillator from high, low and close with one Periods parameter,
' computed by the indicator library. The constructor registers one red line and the parameter.
' Plot and GetEntryFilterData pass the same inputs to indVolatilityRatio, so the plotted line and
' the entry filter series agree for the same data and Periods, and Plot scales the line
' automatically.
Option Strict On
Option Explicit On

Public NotInheritable Class CVolatilityRatio
    Inherits CallaRo.CIndicatorBase

    Public Sub New()
        Call MyBase.InitializeIndicator(CallaRo.enuIndicatorType.iOscillator)
        Call MyBase.InitializeDescription( _
            "Volatility Ratio", _
            "VTY_RATIO", _
            "")
        Call MyBase.InitializeDisplaySettings( _
            1, _
            New String() {"Indicator"}, _
            New Color() {Color.Red}, _
            New CallaRo.enuLineStyle(0) {}, _
            Nothing)
        ' Periods defaults to 14 and is displayed within 2 to 100.
        Call MyBase.InitializeParameters( _
            1, _
            New String() {"Periods"}, _
            New CallaRo.enuParamType() {CallaRo.enuParamType.FldNumeric}, _
            New Single() {14})
        Call MyBase.InitializeParameterDisplaySettings( _
            New Single() {2}, _
            New Single() {100}, _
            Nothing, Nothing, Nothing, Nothing)
        ' Optimization steps through 6, 10, 14, 18 and 22.
        Call MyBase.InitializeOptimization( _
            New Single() {6}, _
            New Single() {22}, _
            New Single() {4}, _
            New Boolean() {True})
    End Sub


    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotExBase, ByVal oSignals As CallaRo.CVoteLineBase)
        Dim afIND() As Single
        With oDP
            ' Drawing happens only when the library call returns True.
            If oIndicators.indVolatilityRatio(0, .NumRec, .ArrHigh, _
                .ArrLow, .ArrClose, CInt(mafParamValue(0)), afIND) Then
                Call oPlot.PlotFullIndicator(0, .NumRec - 1, afIND, _
                    manLineColor(0), manLineStyle(0), manLineWidth(0), _
                    afIND, afIND)
                Call oPlot.PlotFullScaleAuto(afIND, afIND)
            End If
        End With
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ' A failing value sets only the message; the return value keeps its default of False.
        If mafParamValue(0) < 2 Then
            sErrorDescription = "Periods cannot be less than two (2)."
        Else
            ValidParameters = True
        End If
    End Function
    Public Overrides Function GetEntryFilterData(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        With oDP
            GetEntryFilterData = (oIndicators.indVolatilityRatio(0, .NumRec, _
                .ArrHigh, .ArrLow, .ArrClose, CInt(mafParamValue(0)), afLongIndicator))
            ' Here the flag is set before the result is checked, so it is False whether or not the
            ' call succeeded; on success the short side reuses the long array.
            bSeperateArrays = False
            If GetEntryFilterData = True Then
                afShortIndicator = afLongIndicator
            End If
        End With
    End Function

End Class
