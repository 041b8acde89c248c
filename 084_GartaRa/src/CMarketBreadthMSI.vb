' Sets up the shared market-breadth indicator for the McClellanSummationIndex series, chosen per
' exchange, unsmoothed and auto-scaled.
Imports CallaRo

Public Class CMarketBreadthMSI
    Inherits CMarketBreadthBase

    Public Sub New()
        MyBase.New("McClellan Summation Index", _
                   "MSI", _
                   CIndicatorLibBase.enuMarketBreadthIndicator.McClellanSummationIndex, _
                   True, _
                   False)
    End Sub
End Class
