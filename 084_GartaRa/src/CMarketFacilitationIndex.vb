' Computes the library's market facilitation index from each bar's high, low and volume over the
' whole data set and draws it with an automatically fitted scale. It has no parameters. Plot and
' GetEntryFilterData both go through the private PlotIndicator: the first draws, and the second
' only returns the series.
Imports CallaRo
Imports PelviLix

Public NotInheritable Class CMarketFacilitationIndex
    Inherits CIndicatorBase


    ''' <summary>
    ''' Registers one line and no parameters, so no parameter, display-range or optimization setup
    ''' follows.
    ''' </summary>
    Public Sub New()
        Dim anLineColor() As System.Drawing.Color = _
            New System.Drawing.Color() {System.Drawing.Color.Orange}
        Dim anLineStyle(0) As enuLineStyle   '//Initialize all to 0 - enuLineStyle.Dot
        Dim sLineDesc() As String = {"Indicator"}

        Me.InitializeIndicator(enuIndicatorType.price)
        Me.InitializeDescription("Market Facilitation Index", "MAFI", "")
        Me.InitializeDisplaySettings( _
                                     1, _
                                     sLineDesc, _
                                     anLineColor, _
                                     anLineStyle, _
                                     Nothing)
    End Sub

    ''' <summary>
    ''' With no parameters there is nothing to reject.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Return True
    End Function

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, _
                              ByVal oIndicators As CIndicatorLibBase, _
                              ByVal oPlot As CSystemPlotExBase, _
                              ByVal oSignals As CVoteLineBase)
        Dim afMFIData() As Single
        PlotIndicator(oDP, afMFIData, oIndicators, oPlot, True)
    End Sub

    ''' <summary>
    ''' Passes Nothing for the plot with plotting off, so the draw branch is skipped. Both outputs
    ''' share one array, and bSeperateArrays is False.
    ''' </summary>
    Public Overrides Function GetEntryFilterData(ByVal oDP As CallaRo.CNSDPBase, _
                                                   ByVal oIndicators As CIndicatorLibBase, _
                                                   ByRef afLongIndicator() As Single, _
                                                   ByRef afShortIndicator() As Single, _
                                                   ByRef bSeperateArrays As Boolean) As Boolean
        bSeperateArrays = False
        If Not PlotIndicator(oDP, afLongIndicator, oIndicators, Nothing, False) Then
            Return False
        Else
            afShortIndicator = afLongIndicator
            Return True
        End If

    End Function


    ''' <summary>
    ''' Returns False for an empty data set before calling the library. Otherwise the library's
    ''' result decides both whether the line and scale are drawn and what is returned.
    ''' </summary>
    Private Function PlotIndicator(ByVal oDP As CNSDPBase, _
                                      ByRef afIndicator() As Single, _
                                      ByVal oIndicators As CIndicatorLibBase, _
                                      ByVal oPlot As CSystemPlotBase, _
                                      ByVal bShouldPlot As Boolean) As Boolean
        If oDP.NumRec <= 0 Then Return False


        Dim bReturnCode As Boolean = False

        ' Calculate the indicator.
        bReturnCode = oIndicators.indMarketFacilitationIndex(0, oDP.NumRec, _
                                                            oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrVolume(), _
                                                            afIndicator)

        ' Plot the indicator.
        If bReturnCode And bShouldPlot Then
            ' Draws records 0 to NumRec - 1, with the series doubling as its own minimum and
            ' maximum bounds.
            oPlot.PlotFullIndicator(0, _
                                    oDP.NumRec() - 1, _
                                    afIndicator, _
                                    manLineColor(0), manLineStyle(0), manLineWidth(0), _
                                    afIndicator, _
                                    afIndicator)
            oPlot.PlotFullScaleAuto(afIndicator, afIndicator)
        End If

        Return bReturnCode

    End Function

End Class
