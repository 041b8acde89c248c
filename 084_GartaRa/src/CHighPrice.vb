' Shows the raw bar highs over the price chart and passes the same highs to entry filtering, with
' no parameters and no calculation.
Imports System.Drawing
Imports CallaRo
Public NotInheritable Class CHighPrice
    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()
        InitializeIndicator(enuIndicatorType.enuLongShort)
        InitializeDescription("High Price", "HIGH", "")
        'Displaysettings
        InitializeDisplaySettings(1, _
                                 New String() {"Indicator"}, _
                                 New Color() {Color.Green})
    End Sub

    'Ploting
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        With oDP
            oPlot.PlotPriceIndicator(0, .NumRec - 1, oDP.ArrHigh, manLineColor(0), manLineStyle(0), manLineWidth(0))
        End With
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ' With no parameters there is nothing to reject.
        Return True
    End Function

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        With oDP
            afLongIndicator = oDP.ArrHigh
            afShortIndicator = oDP.ArrHigh

            bSeperateArrays = False
            ' Reports success unconditionally, even when the provider holds no records. Both sides
            ' read ArrHigh, so long and short data match.
            Return True
        End With
    End Function

End Class
