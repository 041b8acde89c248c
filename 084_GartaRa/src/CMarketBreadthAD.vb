' Sets up the shared market-breadth indicator for the AdvanceDeclineLine series, chosen per
' exchange, unsmoothed and auto-scaled.
Imports CallaRo

Public Class CMarketBreadthAD
    Inherits CMarketBreadthBase

    Public Sub New()
        MyBase.New("Advance-Decline Line", _
                   "AD", _
                   CIndicatorLibBase.enuMarketBreadthIndicator.AdvanceDeclineLine, _
                   True, _
                   False)
    End Sub
End Class
