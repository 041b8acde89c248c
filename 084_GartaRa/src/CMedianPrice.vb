' Computes each bar's median price from its high and low through the library and draws it on the
' price chart rather than in its own scaled panel. It has no parameters, so validation always
' passes. Plot and GetEntryFilterData each call the library directly instead of sharing a helper.
Imports CallaRo

Public NotInheritable Class CMedianPrice
    Inherits CIndicatorBase

    Public Sub New()
        Dim asLineDesc() As String = {"Indicator"}
        Dim anLineColor() As System.Drawing.Color = _
            New System.Drawing.Color() {System.Drawing.Color.Brown}

        '   Initialize the Indicator
        Me.InitializeIndicator(enuIndicatorType.price)
        Me.InitializeDescription("Median Price", "MP", "")
        ' Uses the three-argument display setup, giving only the line count, description and
        ' colour.
        Me.InitializeDisplaySettings(1, asLineDesc, anLineColor)
    End Sub

    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, _
                             ByVal oIndicators As CIndicatorLibBase, _
                             ByVal oPlot As CallaRo.CSystemPlotExBase, _
                             ByVal oSignals As CallaRo.CVoteLineBase)

        Dim afMedianPrice() As Single
        With oDP

            ' If the library call fails, nothing is drawn; Plot reports no result.
            If oIndicators.indMedianPrice(0, _
                                           .NumRec, _
                                           .ArrHigh(), _
                                           .ArrLow(), _
                                           afMedianPrice) Then
                oPlot.PlotPriceIndicator(0, _
                                         .NumRec - 1, _
                                         afMedianPrice, _
                                         manLineColor(0), manLineStyle(0), manLineWidth(0))
            End If
        End With
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        'Validated in the UI
        Return True

    End Function

    ''' <summary>
    ''' Returns the same series Plot computes, without drawing. When the library call fails it
    ''' returns False and leaves the short output unassigned.
    ''' </summary>
    Public Overrides Function GetEntryFilterData(ByVal oDP As CallaRo.CNSDPBase, _
                                                  ByVal oIndicators As CIndicatorLibBase, _
                                                  ByRef afLongIndicator() As Single, _
                                                  ByRef afShortIndicator() As Single, _
                                                  ByRef bSeperateArrays As Boolean) As Boolean

        With oDP

            bSeperateArrays = False
            If Not oIndicators.indMedianPrice(0, _
                                                      .NumRec, _
                                                      .ArrHigh(), _
                                                      .ArrLow(), _
                                                              afLongIndicator) Then
                Return False
            End If

            '//This is also the Short version
            afShortIndicator = afLongIndicator

            Return True

        End With

    End Function

End Class
