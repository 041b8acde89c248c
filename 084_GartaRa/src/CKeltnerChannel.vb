' Draws Keltner channel bands over the price chart. The upper and lower bands come from the
' library's indKeltnerChannel on high, low and close with one period count. Plot draws the two
' bands as separate price lines with their own colors, styles and widths. GetEntryFilterData
' returns the upper band as long data and the lower band as short data, and flags the two arrays
' as separate.
Imports CallaRo

Public NotInheritable Class CKeltnerChannel
    Inherits CIndicatorBase

    'ADD_INDICATOR: keltnerchannel klt

    Public Sub New()
        Dim asShortName() As String = New String() {"Upper", "Lower"}
        Dim aclrLineColors() As System.Drawing.Color = New Drawing.Color() {Drawing.Color.Red, Drawing.Color.Red}
        ' Two styles are held, one per band. Each keeps the enum's default value.
        Dim aenuLineStyles(1) As enuLineStyle
        Dim asParamName() As String = New String() {"Periods"}
        Dim aenuParamTypes() As enuParamType = New enuParamType() {enuParamType.Numeric}
        Dim afValue() As Single = New Single() {14.0F}
        Dim afIncrement() As Single = New Single() {1.0F}
        Dim afUpperLimit() As Single = New Single() {100.0F}
        Dim afLowerLimit() As Single = New Single() {6.0F}
        Dim afStep() As Single = New Single() {4.0F}
        Dim afDefaultOptLowerLimit() As Single = New Single() {22.0F}
        Dim abDefaultOptSelected() As Boolean = New Boolean() {True}

        Call InitializeIndicator(enuIndicatorType.Overlay)
        Call InitializeDescription("Keltner Channel", "KLT")
        Call InitializeDisplaySettings(2, asShortName, aclrLineColors, aenuLineStyles)
        Call InitializeParameters(1, asParamName, aenuParamTypes, afValue)
        Call InitializeParameterDisplaySettings(afIncrement, afUpperLimit)
        Call InitializeOptimization(afLowerLimit, afDefaultOptLowerLimit, afStep, abDefaultOptSelected)
    End Sub


    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim afKeltnerChannelLower() As Single
        Dim afKeltnerChannelUpper() As Single

        With oDP
            ' The period is rounded with CInt. Nothing is drawn if the library reports failure.
            If oIndicators.indKeltnerChannel(0, .NumRec, .ArrHigh(), .ArrLow(), .ArrClose, CInt(mafParamValue(0)), afKeltnerChannelUpper, afKeltnerChannelLower) Then
                oPlot.PlotPriceIndicator(0, .NumRec - 1, afKeltnerChannelUpper, manLineColor(0), manLineStyle(0), manLineWidth(0))
                oPlot.PlotPriceIndicator(0, .NumRec - 1, afKeltnerChannelLower, manLineColor(1), manLineStyle(1), manLineWidth(1))
            End If
        End With

    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ' Only values below 1 are rejected; the return otherwise keeps its default False.
        If mafParamValue(0) < 1 Then
            sErrorDescription = "Periods cannot be less than one (1)."
        Else
            ValidParameters = True
        End If
    End Function

    Public Overrides Function GetEntryFilterData(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        With oDP
            ' The upper band goes into afLongIndicator and the lower band into afShortIndicator,
            ' as ordered in the call.
            GetEntryFilterData = oIndicators.indKeltnerChannel(0, .NumRec, .ArrHigh(), .ArrLow(), .ArrClose, CInt(mafParamValue(0)), afLongIndicator, afShortIndicator)
            ' This is set even when the library call fails.
            bSeperateArrays = True

        End With
    End Function


End Class
