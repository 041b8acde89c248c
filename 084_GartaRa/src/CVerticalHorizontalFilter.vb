' Registers a price-type indicator with one numeric Periods parameter and one line, then computes
' its series through the indicator library's indVerticalHorizontalFilter over closing prices. The
' constructor's Initialize calls fix the order that mafParamValue and the line style arrays are
' indexed by: index 0 is Periods and the single line. Plot draws the series with an automatic
' scale, and GetEntryFilterData hands that same series to the caller as both its long and its
' short filter.
Option Strict On
Option Explicit On

Public NotInheritable Class CVerticalHorizontalFilter
    Inherits CallaRo.CIndicatorBase

    Public Sub New()
        Call MyBase.InitializeIndicator(CallaRo.enuIndicatorType.iPrice)
        Call MyBase.InitializeDescription( _
            "Vertical Horizontal Filter", _
            "VHF", _
            "")
        Call InitializeDisplaySettings( _
            1, _
            New String() {"Indicator"}, _
            New Color() {Color.DarkGreen})
        ' Periods defaults to 28, and the display settings below bound it to 2 through 100.
        Call MyBase.InitializeParameters( _
            1, _
            New String() {"Periods"}, _
            New CallaRo.enuParamType() {CallaRo.enuParamType.FldNumeric}, _
            New Single() {28})
        Call MyBase.InitializeParameterDisplaySettings( _
            New Single() {2}, _
            New Single() {100}, _
            Nothing, Nothing, Nothing, Nothing)
        ' Optimization runs Periods from 12 to 36 in steps of 8, which gives 12, 20, 28 and 36.
        Call MyBase.InitializeOptimization( _
            New Single() {12}, _
            New Single() {36}, _
            New Single() {8}, _
            New Boolean() {True})
    End Sub

    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotExBase, ByVal oSignals As CallaRo.CVoteLineBase)
        Dim afIND() As Single
        With oDP
             ' The library call fills afIND and returns whether it succeeded; on failure nothing
             ' is drawn. CInt rounds the Single parameter, so 28.4 becomes 28.
             If oIndicators.indVerticalHorizontalFilter(0, .NumRec, _
                .ArrClose, CInt(mafParamValue(0)), afIND) Then
                Call oPlot.PlotFullIndicator(0, .NumRec - 1, afIND, _
                    manLineColor(0), manLineStyle(0), manLineWidth(0), _
                    afIND, afIND)
                Call oPlot.PlotFullScaleAuto(afIND, afIND)
            End If
        End With
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ' The result stays False unless the Else branch runs, so a value such as 1.9 is rejected
        ' while 2 passes.
        If mafParamValue(0) < 2 Then
            sErrorDescription = "Periods cannot be less than two (2)."
        Else
            ValidParameters = True
        End If
    End Function

    Public Overrides Function GetEntryFilterData(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        With oDP
            GetEntryFilterData = oIndicators.indVerticalHorizontalFilter(0, .NumRec, .ArrClose, CInt(mafParamValue(0)), afLongIndicator)
            If GetEntryFilterData = True Then
                ' Both outputs refer to one array, and bSeperateArrays = False marks them as one
                ' shared series.
                afShortIndicator = afLongIndicator
            End If
            bSeperateArrays = False
        End With
    End Function

End Class
