' Sets up the shared market-breadth indicator for the McClellanOscillator series, chosen per
' exchange, unsmoothed and auto-scaled.
Imports CallaRo

Public Class CMarketBreadthMCO
    Inherits CMarketBreadthBase

    Public Sub New()
        MyBase.New("McClellan Oscillator", _
                   "MCO", _
                   CIndicatorLibBase.enuMarketBreadthIndicator.McClellanOscillator, _
                   True, _
                   False)
    End Sub
End Class
