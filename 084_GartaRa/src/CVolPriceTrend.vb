' Computes a single series from closing prices and volume through the indicator library's
' indVolumePriceTrend, driven by one Periods parameter. The constructor registers it as a
' price-type indicator with one red line and the Periods parameter. That parameter's position 0 in
' mafParamValue is what Plot, ValidParameters and GetEntryFilterData read. Plot draws the series
' auto-scaled when the library call succeeds, and the entry filter returns it as one series for
' both sides.
Option Strict On
Option Explicit On

Public NotInheritable Class CVolPriceTrend
    Inherits CallaRo.CIndicatorBase

    Public Sub New()
        Call InitializeIndicator(CallaRo.enuIndicatorType.iPrice)
        Call InitializeDescription("Volume Price Trend", "VPTR", "")
        Call InitializeDisplaySettings( _
            1, _
            New String() {"Indicator"}, _
            New Color() {Color.Red})
        ' Periods defaults to 51 and is shown within 2 to 100.
        Call InitializeParameters( _
            1, _
            New String() {"Periods"}, _
            New CallaRo.enuParamType() {CallaRo.enuParamType.FldNumeric}, _
            New Single() {51})
        Call InitializeParameterDisplaySettings( _
            New Single() {2}, _
            New Single() {100}, _
            Nothing, Nothing, Nothing, Nothing)
        ' Optimization tries 31, 41, 51, 61 and 71, so the default sits in the middle of the
        ' sweep.
        Call InitializeOptimization( _
            New Single() {31}, _
            New Single() {71}, _
            New Single() {10}, _
            New Boolean() {True})
    End Sub


    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotExBase, ByVal oSignals As CallaRo.CVoteLineBase)
        Dim afIND() As Single
        With oDP
            ' If the library reports failure, afIND stays unassigned and no drawing happens.
            If oIndicators.indVolumePriceTrend(0, .NumRec, .ArrClose, .arrVolume, CInt(mafParamValue(0)), afIND) Then
                Call oPlot.PlotFullIndicator(0, .NumRec - 1, afIND, _
                    manLineColor(0), manLineStyle(0), manLineWidth(0), _
                    afIND, afIND)
                Call oPlot.PlotFullScaleAuto(afIND, afIND)
            End If
        End With
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ' The comparison is on the raw Single, so 1.5 fails even though CInt would round it to 2.
        If mafParamValue(0) < 2 Then
            sErrorDescription = "Periods cannot be less than two (2)."
        Else
            ValidParameters = True
        End If
    End Function

    Public Overrides Function GetEntryFilterData(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        With oDP
            GetEntryFilterData = oIndicators.indVolumePriceTrend( _
                0, .NumRec, .ArrClose, .arrVolume, CInt(mafParamValue(0)), afLongIndicator)
            If GetEntryFilterData = True Then
                ' The long array doubles as the short one, and bSeperateArrays = False marks them
                ' as the same data.
                afShortIndicator = afLongIndicator
            End If
            bSeperateArrays = False
        End With
    End Function

End Class
