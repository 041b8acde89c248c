''' <summary>
''' Draws the raw close price in the main price window; nothing is calculated.
''' </summary>
Public NotInheritable Class CClosePrice
    Inherits CallaRo.CIndicatorBase

    Public Sub New()

        Dim asIO() As String = {"Indicator"} 'Series Names
        Dim aColors() As System.Drawing.Color = {Color.Green} 'Series Colors
        'Initialization
        InitializeIndicator(CallaRo.enuIndicatorType.PriceData)  'Plot in main Price window
        InitializeDescription("Close Price", "CLOSE")                    'Set Indicator Full Name and Short Name
        InitializeDisplaySettings(1, asIO, aColors) 'Series output the indicator generates

    End Sub

    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotExBase, ByVal oSignals As CallaRo.CVoteLineBase)

        With oDP

            oPlot.PlotPriceIndicator(0, .NumRec - 1, oDP.ArrClose(), manLineColor(0), manLineStyle(0), manLineWidth(0))

        End With

    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        ' With no records, the function ends without a Return, so it yields False and leaves both
        ' arrays unassigned.
        If oDP.NumRec > 0 Then

            'Assign the raw close price output to the indicator structures
            afLongIndicator = oDP.ArrClose()
            ' ArrClose is fetched again for the short side rather than assigning the long array to
            ' it.
            afShortIndicator = oDP.ArrClose()
            bSeperateArrays = False
            Return True

        End If

    End Function

End Class
