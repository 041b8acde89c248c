' Configures the shared market-breadth indicator for the PercentStocksAbove50dayMA series. The
' exchange is chosen by a parameter, there is no smoothing, and the vertical scale is pinned to a
' fixed 0 to 100 range.
Imports CallaRo

Public Class CMarketBreadth50
    Inherits CMarketBreadthBase

    Public Sub New()
        MyBase.New("Stocks above  50 day MA", _
                   "50.N", _
                   CIndicatorLibBase.enuMarketBreadthIndicator.PercentStocksAbove50dayMA, _
                   True, _
                   False)
    End Sub

    ''' <summary>
    ''' Draws three labeled reference levels at 0, 50 and 100 in place of the base class's automatic
    ''' scale. The value and label arrays must keep the same length as the count 3.
    ''' </summary>
    Public Overrides Sub PlotScale(ByVal oPlot As CallaRo.CSystemPlotBase, _
                                    ByVal afMinIndicator() As Single, _
                                    ByVal afMaxIndicator() As Single)
        oPlot.PlotFullScaleCustom(3, _
                                   New Single() {0, 50, 100}, _
                                   New String() {"0", "50", "100"}, _
                                   afMinIndicator, _
                                   afMaxIndicator, _
                                   False, _
                                       oPlot.Palette(enuPCDPalette.Default))
    End Sub

    ''' <summary>
    ''' Replaces the base behavior of using the data as its own bounds. Each bar gets a minimum of 0
    ''' from ReDim's zero fill and a maximum of 100, so the plot never rescales to the data.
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
