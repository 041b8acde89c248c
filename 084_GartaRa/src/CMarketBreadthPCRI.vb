' Sets up the shared market-breadth indicator for PutCallRatioIndexes with no exchange parameter,
' smoothed over a Periods setting.
Imports CallaRo

Public Class CMarketBreadthPCRI
    Inherits CMarketBreadthBase

    Public Sub New()
        MyBase.New("Put-Call Ratio Indexes", _
                   "PCRI", _
                   CIndicatorLibBase.enuMarketBreadthIndicator.PutCallRatioIndexes, _
                   False, _
                   True)
    End Sub
End Class
