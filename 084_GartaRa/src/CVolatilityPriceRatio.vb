' Computes a volatility-to-price oscillator from high, low and close through the indicator
' library, using a volatility period and a smoothing period. Both periods are stored in the order
' declared by InitializeParameters and read back as mafParamValue(0) and mafParamValue(1). Each is
' rounded with CInt before every library call. Plot draws the single result with automatic
' scaling, GetEntryFilterData passes it back as one series for both directions, and
' ValidParameters requires each period to be at least 2.
Option Strict On
Option Explicit On

Public NotInheritable Class CVolatilityPriceRatio
    Inherits CallaRo.CIndicatorBase

    Public Sub New()
        Call InitializeIndicator(CallaRo.enuIndicatorType.iOscillator)
        Call MyBase.InitializeDescription( _
            "Volatility Price Ratio", _
            "VTY_PRICE", _
            "")
        Call InitializeDisplaySettings( _
            1, _
            New String() {"Indicator"}, _
            New Color() {Color.DarkGray})
        ' Defaults are 14 volatility and 5 smoothing periods; the display bounds below allow up to
        ' 100 and 300.
        Call MyBase.InitializeParameters( _
            2, _
            New String() {"Volatility Periods", "Smoothing Periods"}, _
            New CallaRo.enuParamType() {CallaRo.enuParamType.FldNumeric, CallaRo.enuParamType.FldNumeric}, _
            New Single() {14, 5})
        Call MyBase.InitializeParameterDisplaySettings( _
            New Single() {2, 2}, _
            New Single() {100, 300}, _
            Nothing, Nothing, Nothing, Nothing)
        ' Optimization sweeps volatility from 6 to 22 in steps of 4 and smoothing from 3 to 7 in
        ' steps of 1.
        Call MyBase.InitializeOptimization( _
            New Single() {6, 3}, _
            New Single() {22, 7}, _
            New Single() {4, 1}, _
            New Boolean() {True, True})
    End Sub


    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotExBase, ByVal oSignals As CallaRo.CVoteLineBase)
        Dim afIND() As Single
        With oDP
            ' A False return leaves afIND unset and skips both plot calls.
            If oIndicators.indVolatilityPriceRatio(0, .NumRec, _
                .ArrHigh, .ArrLow, .ArrClose, CInt(mafParamValue(0)), _
                CInt(mafParamValue(1)), afIND) Then
                Call oPlot.PlotFullIndicator(0, .NumRec - 1, afIND, _
                    manLineColor(0), manLineStyle(0), manLineWidth(0), _
                    afIND, afIND)
                Call oPlot.PlotFullScaleAuto(afIND, afIND)
            End If
        End With
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        If mafParamValue(0) < 2 Then
            sErrorDescription = "Volatility Periods cannot be less than two (2)."
        Else
            ' The checks are ordered, so when both periods are below 2 only the Volatility Periods
            ' message is returned.
            If mafParamValue(1) < 2 Then
                sErrorDescription = "Smoothing Periods cannot be less than two (2)."
            Else
                ValidParameters = True
            End If
        End If
    End Function
    Public Overrides Function GetEntryFilterData(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        With oDP
            GetEntryFilterData = (oIndicators.indVolatilityPriceRatio( _
                0, .NumRec, .ArrHigh, .ArrLow, .ArrClose, CInt(mafParamValue(0)), _
                CInt(mafParamValue(1)), afLongIndicator))
            If GetEntryFilterData = True Then
                ' The same array serves both sides, flagged as shared by bSeperateArrays = False.
                afShortIndicator = afLongIndicator
            End If
            bSeperateArrays = False
        End With
    End Function
End Class
