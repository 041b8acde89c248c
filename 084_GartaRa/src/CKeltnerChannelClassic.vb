' Draws the classic Keltner channel over price. Its upper and lower bands come from
' indKeltnerChannelClassic. The call uses a period count, an ATR period count and a band width.
' The two period counts are rounded to integers; the width is passed as a Single without rounding.
' Plot draws both bands on the price pane. GetEntryFilterData returns upper as long and lower as
' short data in separate arrays.
Imports CallaRo

Public NotInheritable Class CKeltnerChannelClassic
    Inherits CIndicatorBase

    'ADD_INDICATOR: keltnerchannelclassic kltc

    Public Sub New()
        Dim asShortName() As String = New String() {"Upper", "Lower"}
        Dim aclrLineColors() As System.Drawing.Color = New Drawing.Color() {Drawing.Color.Purple, Drawing.Color.Purple}
        Dim aenuLineStyles(1) As enuLineStyle
        Dim asParamName() As String = New String() {"Periods", "ATR Periods", "Width"}
        ' The Width parameter's type is Nothing, which in VB is the enum's zero value.
        Dim aenuParamTypes() As enuParamType = New enuParamType() {enuParamType.Numeric, enuParamType.Numeric, Nothing}
        ' Defaults are 14 periods, 10 ATR periods and a width of 2.
        Dim afValue() As Single = New Single() {14.0F, 10.0F, 2.0F}
        Dim afIncrement() As Single = New Single() {1.0F, 1.0F, 0.0F}
        Dim afUpperLimit() As Single = New Single() {100.0F, 100.0F, 10.0F}
        Dim afLowerLimit() As Single = New Single() {6.0F, 2.0F, 0.0F}
        Dim afStep() As Single = New Single() {4.0F, 4.0F, 1.0F}
        Dim afDefaultOptUpperLimit() As Single = New Single() {22.0F, 22.0F, 10.0F}
        Dim abDefaultOptSelected() As Boolean = New Boolean() {True, False, False}

        Call InitializeIndicator(enuIndicatorType.Overlay)
        Call InitializeDescription("Keltner Channel Classic", "KLTC")
        Call InitializeDisplaySettings(2, asShortName, aclrLineColors, aenuLineStyles)
        Call InitializeParameters(3, asParamName, aenuParamTypes, afValue)
        Call InitializeParameterDisplaySettings(afIncrement, afUpperLimit)
        Call InitializeOptimization(afLowerLimit, afDefaultOptUpperLimit, afStep, abDefaultOptSelected)
    End Sub


    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim afKeltnerChannelLower() As Single
        Dim afKeltnerChannelUpper() As Single

        With oDP
            ' Width goes through unrounded, so a value such as 2.5 keeps its fraction.
            If oIndicators.indKeltnerChannelClassic(0, .NumRec, .ArrHigh, .ArrLow, .ArrClose, CInt(mafParamValue(0)), CInt(mafParamValue(1)), mafParamValue(2), afKeltnerChannelUpper, afKeltnerChannelLower) Then
                oPlot.PlotPriceIndicator(0, .NumRec - 1, afKeltnerChannelUpper, manLineColor(0), manLineStyle(0), manLineWidth(0))
                oPlot.PlotPriceIndicator(0, .NumRec - 1, afKeltnerChannelLower, manLineColor(1), manLineStyle(1), manLineWidth(1))
            End If
        End With

    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ' Only the first period is checked. ATR Periods and Width pass whatever their value.
        If mafParamValue(0) < 1 Then
            sErrorDescription = "Periods cannot be less than one (1)."
        Else
            ValidParameters = True
        End If
    End Function


    Public Overrides Function GetEntryFilterData(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        With oDP
            ' The upper band fills the long array and the lower band the short array.
            GetEntryFilterData = oIndicators.indKeltnerChannelClassic(0, .NumRec, .ArrHigh(), .ArrLow(), .ArrClose, CInt(mafParamValue(0)), CInt(mafParamValue(1)), mafParamValue(2), afLongIndicator, afShortIndicator)
            bSeperateArrays = True

        End With
    End Function
End Class
