' Sets up the shared market-breadth indicator for PutCallRatioEquities with no exchange parameter,
' smoothed over a Periods setting.
Imports CallaRo

Public Class CMarketBreadthPCRE
    Inherits CMarketBreadthBase

    Public Sub New()
        MyBase.New("Put-Call Ratio Equities", _
                   "PCRE", _
                   CIndicatorLibBase.enuMarketBreadthIndicator.PutCallRatioEquities, _
                   False, _
                   True)
    End Sub

End Class
