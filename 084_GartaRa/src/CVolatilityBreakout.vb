' Plots an oscillator that the indicator library builds from each bar's open, high, low and close,
' using a volatility period and a median period. Plot draws the series, then sets a custom scale
' of five levels: the series maximum, 0.5, 0, -0.5 and the series minimum, with text labels only
' on the three fixed levels. GetEntryFilterData returns the same library output as one series
' shared by long and short. ValidParameters requires both periods to be at least 2.
Option Strict On
Option Explicit On

Public NotInheritable Class CVolatilityBreakout
    Inherits CallaRo.CIndicatorBase

    Public Sub New()
        Call MyBase.InitializeIndicator(CallaRo.enuIndicatorType.iOscillator)
        Call MyBase.InitializeDescription( _
            "Volatility Breakout", _
            "VTY-BREAK", _
            "")
        Call MyBase.InitializeDisplaySettings( _
            1, _
            New String() {"Indicator"}, _
            New Color() {Color.DarkGray}, _
            New CallaRo.enuLineStyle(0) {}, _
            Nothing)
        ' Volatility Periods defaults to 14 and Median Periods to 5; the display ranges below cap
        ' them at 100 and 11.
        Call MyBase.InitializeParameters( _
            2, _
            New String() {"Volatility Periods", "Median Periods"}, _
            New CallaRo.enuParamType() {CallaRo.enuParamType.FldNumeric, CallaRo.enuParamType.FldNumeric}, _
            New Single() {14, 5})
        Call MyBase.InitializeParameterDisplaySettings( _
            New Single() {2, 2}, _
            New Single() {100, 11}, _
            Nothing, Nothing, Nothing, Nothing)
        ' Optimization sweeps Volatility Periods through 6, 10, 14, 18 and 22, and Median Periods
        ' through 3 to 7.
        Call MyBase.InitializeOptimization( _
            New Single() {6, 3}, _
            New Single() {22, 7}, _
            New Single() {4, 1}, _
            New Boolean() {True, True})
    End Sub

    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotExBase, ByVal oSignals As CallaRo.CVoteLineBase)
        Dim afIND() As Single
        Dim afLevel(4) As Single
        Dim asLevel(4) As String

        With oDP
            If oIndicators.indVolatilityBreakout(0, .NumRec, .ArrOpen(), .ArrHigh, .ArrLow, .ArrClose, _
                CInt(mafParamValue(0)), CInt(mafParamValue(1)), afIND) Then
                Call oPlot.PlotFullIndicator(0, .NumRec - 1, afIND, _
                    manLineColor(0), manLineStyle(0), manLineWidth(0), _
                    afIND, afIND)
                ' The outer levels come from the computed series itself, so for values spanning
                ' -0.8 to 1.2 the scale levels are 1.2, 0.5, 0, -0.5 and -0.8.
                Dim fMin As Single = oIndicators.indMin(0, .NumRec, afIND)
                Dim fMax As Single = oIndicators.indMax(0, .NumRec, afIND)
                afLevel(0) = fMax
                afLevel(1) = 0.5
                afLevel(2) = 0
                afLevel(3) = -0.5
                afLevel(4) = fMin
                ' Labels at indexes 0 and 4 stay Nothing, so the data-driven extremes get no text;
                ' CStr formats with the current culture, so 0.5 may read as 0,5.
                asLevel(1) = CStr(0.5)
                asLevel(2) = CStr(0)
                asLevel(3) = CStr(-0.5)
                ' The count 5 must match the lengths of afLevel and asLevel, which are dimensioned
                ' 0 to 4.
                Call oPlot.PlotFullScaleCustom(5, afLevel, asLevel, afIND, afIND,
                    False, oPlot.Palette(CallaRo.enuPCDPalette.enuPalGridlines))
            End If
        End With
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        If mafParamValue(0) < 2 Then
            sErrorDescription = "ATR Periods cannot be less than two (2)."
        Else
            ' This is checked only after the first parameter passes, so each call reports at most
            ' one message.
            If mafParamValue(1) < 2 Then
                sErrorDescription = "Median Periods cannot be less than two (2)."
            Else
                ValidParameters = True
            End If
        End If
    End Function

    Public Overrides Function GetEntryFilterData(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        With oDP
            GetEntryFilterData = oIndicators.indVolatilityBreakout(0, .NumRec, .ArrOpen, _
                 .ArrHigh, .ArrLow, .ArrClose, _
                 CInt(mafParamValue(0)), CInt(mafParamValue(1)), afLongIndicator)
            If GetEntryFilterData = True Then
                afShortIndicator = afLongIndicator
            End If
            bSeperateArrays = False
        End With
    End Function

End Class
