' Sets up the shared market-breadth indicator for VIXIndex, unsmoothed, with its exchange choices
' labeled by the index-list names.
Imports CallaRo

Public Class CMarketBreadthVIX
    Inherits CMarketBreadthBase

    Public Sub New()
        MyBase.New("VIX Index", _
                   "VIX", _
                   CIndicatorLibBase.enuMarketBreadthIndicator.VIXIndex, _
                   True, _
                   False, _
                   True)
    End Sub

End Class
