' Sets up the shared market-breadth indicator for the ARMSIndex series with both an exchange
' parameter and a Periods parameter. Because both exist, the base class smooths the series with a
' simple moving average before plotting.
Imports CallaRo

Public Class CMarketBreadthARMS
    Inherits CMarketBreadthBase

    Public Sub New()
        MyBase.New("ARMS Index - TRIN", _
                   "TRIN", _
                   CIndicatorLibBase.enuMarketBreadthIndicator.ARMSIndex, _
                   True, _
                   True)
    End Sub

    ''' <summary>
    ''' Draws a single labeled reference level at 1 over the data-driven bounds that the base
    ''' GetMinMax supplies.
    ''' </summary>
    Public Overrides Sub PlotScale(ByVal oPlot As CallaRo.CSystemPlotBase, _
                                    ByVal afMinIndicator() As Single, _
                                    ByVal afMaxIndicator() As Single)
        oPlot.PlotFullScaleCustom(1, _
                                   New Single() {1}, _
                                   New String() {"1"}, _
                                   afMinIndicator, _
                                   afMaxIndicator, _
                                   True, _
                                       oPlot.Palette(enuPCDPalette.Default))
    End Sub

    ''' <summary>
    ''' Each of these three capability properties answers False.
    ''' </summary>
    Public Overrides ReadOnly Property SupportsTimeframe() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property SupportsMarketVision() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property SupportsHeatmap() As Boolean
        Get
            Return False
        End Get
    End Property

End Class
