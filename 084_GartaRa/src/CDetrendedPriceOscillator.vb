' Wraps the library's detrended price oscillator on closing prices as a one-line oscillator with a
' single Periods parameter. Plot and GetEntryFilterData each call indDetrendedPriceOscillator over
' all bars from bar 0. Plot draws the result and autoscales to it, while the filter returns one
' array for both long and short sides. The period is read through mafParamValue in every method.
Imports System.Drawing
Imports CallaRo

Public NotInheritable Class CDetrendedPriceOscillator
    Inherits CIndicatorBase
    Public Sub New()
        MyBase.New()

        ' Initialize indicator parameters...
        Dim ParameterNames() As String = New String() {"Periods"}

        Dim ParameterTypes() As enuParamType = New enuParamType() {enuParamType.Integer}

        ' Periods defaults to 20. Optimization runs from 12 toward 28 in steps of 4, and the
        ' display range is 1 to 100.
        Dim ParameterDefaultValues() As Single = New Single() {20}
        Dim ParameterOptimizeBegin() As Single = New Single() {12}
        Dim ParameterOptimizeEnd() As Single = New Single() {28}
        Dim ParameterOptimizeStep() As Single = New Single() {4}
        Dim ParameterOptimize() As Boolean = New Boolean() {True}
        Dim DisplayMinValue() As Single = New Single() {1}
        Dim DisplayMaxValue() As Single = New Single() {100}

        Dim DisplayLineNames() As String = New String() {"Indicator"}
        Dim DisplayLineDefaultColors() As Color = New Color() {Color.Red}

        ' Registered as a price-based oscillator rather than fundamental data.
        InitializeIndicator(enuIndicatorType.PriceBasedOscillator)
        InitializeDescription("Detrended Price Oscillator", _
                              "DPO", _
                              "")
        InitializeDisplaySettings(1, _
                                  DisplayLineNames, _
                                  DisplayLineDefaultColors)
        InitializeParameters(ParameterNames.Length, _
                             ParameterNames, _
                             ParameterTypes, _
                             ParameterDefaultValues)
        InitializeParameterDisplaySettings(DisplayMinValue, _
                                           DisplayMaxValue, _
                                           Nothing, _
                                           Nothing, _
                                           Nothing, _
                                           Nothing)
        InitializeOptimization(ParameterOptimizeBegin, _
                               ParameterOptimizeEnd, _
                               ParameterOptimizeStep, _
                               ParameterOptimize)

    End Sub
    Public Overrides Sub Plot(oDP As CallaRo.CNSDPBase, _
                              oIndicators As CallaRo.CIndicatorLibBase, _
                              oPlot As CallaRo.CSystemPlotExBase, _
                              oSignals As CallaRo.CVoteLineBase)

        Dim afIndicator() As Single

        With oDP
            ' Start 0 with the full bar count means every close is used. CInt rounds a fractional
            ' period to the nearest integer.
            If oIndicators.indDetrendedPriceOscillator(0, .NumRec, .ArrClose, CInt(mafParamValue(0)), afIndicator) Then
                oPlot.PlotFullIndicator(0, .NumRec - 1, _
                                        afIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0), afIndicator, afIndicator)
                ' Passing the indicator as both min and max lets the scale follow the oscillator's
                ' own range.
                oPlot.PlotFullScaleAuto(afIndicator, afIndicator)
            End If
        End With
    End Sub
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ' Only the lower bound is checked. A period longer than the data is not rejected here.
        If mafParamValue(0) < 1 Then
            sErrorDescription = "Periods cannot be less than one (1)."
            Return False
        Else
            Return True
        End If
    End Function
    Public Overrides Function GetEntryFilterData(oDP As CNSDPBase, _
                                                 oIndicators As CIndicatorLibBase, _
                                                 ByRef afLongIndicator() As Single, _
                                                 ByRef afShortIndicator() As Single, _
                                                 ByRef bSeperateArrays As Boolean) As Boolean

        With oDP
            ' afShortIndicator is assigned only on success. bSeperateArrays is False because both
            ' sides share one array.
            Dim bRetVal As Boolean = oIndicators.indDetrendedPriceOscillator(0, .NumRec, .ArrClose, CInt(mafParamValue(0)), afLongIndicator)
            If bRetVal Then afShortIndicator = afLongIndicator
            bSeperateArrays = False
            Return bRetVal
        End With
    End Function
End Class
