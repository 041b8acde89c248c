' Sets up the shared market-breadth indicator for PutCallRatioTotal with no exchange parameter,
' smoothed over a Periods setting.
Imports CallaRo

Public Class CMarketBreadthPCRT
    Inherits CMarketBreadthBase

    Public Sub New()
        MyBase.New("Put-Call Ratio Total", _
                   "PCRT", _
                   CIndicatorLibBase.enuMarketBreadthIndicator.PutCallRatioTotal, _
                   False, _
                   True)
    End Sub
End Class
