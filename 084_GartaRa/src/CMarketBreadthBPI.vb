' Configures the shared market-breadth indicator for the BullishPercentIndex series. The exchange
' is chosen by a parameter, there is no smoothing, and the vertical scale is pinned to a fixed 0
' to 100 range.
Imports CallaRo

Public Class CMarketBreadthBPI
    Inherits CMarketBreadthBase

    Public Sub New()
        MyBase.New("Bullish Percent Index", _
                   "BPI", _
                   CIndicatorLibBase.enuMarketBreadthIndicator.BullishPercentIndex, _
                   True, _
                   False)
    End Sub

    ''' <summary>
    ''' Draws five labeled reference levels at 0, 30, 50, 70 and 100. The value and label arrays
    ''' must both keep five entries to match the count 5.
    ''' </summary>
    Public Overrides Sub PlotScale(ByVal oPlot As CallaRo.CSystemPlotBase, _
                                    ByVal afMinIndicator() As Single, _
                                    ByVal afMaxIndicator() As Single)
        oPlot.PlotFullScaleCustom(5, _
                                   New Single() {0, 30, 50, 70, 100}, _
                                   New String() {"0", "30", "50", "70", "100"}, _
                                   afMinIndicator, _
                                   afMaxIndicator, _
                                   False, _
                                       oPlot.Palette(enuPCDPalette.Default))
    End Sub

    ''' <summary>
    ''' Overrides the data-driven bounds: every bar gets a minimum of 0 from ReDim's zero fill and a
    ''' maximum of 100, so the scale stays fixed whatever the series holds.
    ''' </summary>
    Public Overrides Sub GetMinMax(ByVal afIndicator() As Single, _
                                    ByRef afMinIndicator() As Single, _
                                    ByRef afMaxIndicator() As Single)

        ReDim afMinIndicator(afIndicator.Length - 1)
        ReDim afMaxIndicator(afIndicator.Length - 1)

        For nIndex = 0 To afMaxIndicator.Length - 1
            afMaxIndicator(nIndex) = 100
        Next

    End Sub
End Class
