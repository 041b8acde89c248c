Imports System.Drawing

'*******************************************************************************
' Linear Regression Forecast
'*******************************************************************************
Public Class CSystemLinearRegressionForecast
    Inherits CallaRo.CSystemBase


#Region " WarmupPeriod "
    ''' <summary>
    ''' The warmup includes the forecast offset ParameterValue(2) but not the band multiplier
    ''' ParameterValue(3).
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

        ' Set Lookback Periods
        Return CInt(Math.Max(Math.Max(afMaxParm(0), afMaxParm(1)), afMaxParm(2)))

    End Function
#End Region

#Region " CreateSignals "
    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase)
        ' Create Signals
        Me.RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
    End Sub
#End Region

#Region " CreatePlot "
    Public Overrides Sub CreatePlot(ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase)

        ' Create Signals And Plots
        Me.RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
    End Sub
#End Region

#Region " RunSignals "
    Private Sub RunSignals( _
                ByVal lStartRec As Integer, _
                ByVal lEndRec As Integer, _
                ByVal oDP As CallaRo.CNSDPBase, _
                ByVal oSignals As CallaRo.CSignalsBase, _
                ByVal oIndicators As CallaRo.CIndicatorLibBase, _
                ByVal oPlot As CallaRo.CSystemPlotBase, _
                ByVal bPlot As Boolean _
                                                )

        ' Get Price Data
        Dim lCurrent As Integer
        Dim afLongIndicator As Single()
        Dim afShortIndicator As Single()
        ' High and low are tested against the bands, not the close.
        Dim afHigh As Single() = oDP.ArrHigh
        Dim afLow As Single() = oDP.ArrLow

        ' Create New Indicators
        With (New CIndicatorLinearRegressionForecast)

            ' Set Indicator Parameters
            .ParameterValue(0) = Me.mafParamValue(0)
            .ParameterValue(1) = Me.mafParamValue(1)
            .ParameterValue(2) = Me.mafParamValue(2)
            .ParameterValue(3) = Me.mafParamValue(3)

            ' Get Total Records
            Dim lTotalRecs As Integer = lEndRec - lStartRec + 1

            ' Warmup period 
            If (lTotalRecs <= 0) Then Return

            ' Validate Parameters
            If (CInt(Me.mafParamValue(0)) < 1) Then Return
            If (CInt(Me.mafParamValue(1)) < 1) Then Return
            If (CInt(Me.mafParamValue(2)) < 0) Then Return
            If (CInt(Me.mafParamValue(3)) < 0) Then Return

            Dim bDummy As Boolean

            ' Get Entry Filter Data
            If Not .GetEntryFilterData(oDP, oIndicators, afLongIndicator, afShortIndicator, bDummy) Then
                Return
            End If

            ' Create Arrows
            For lCurrent = CInt(Math.Max(Math.Max(Me.mafParamValue(0), Me.mafParamValue(1)), Me.mafParamValue(2))) To lEndRec

                ' Find Next Short Or Long
                If (afHigh(lCurrent) > afLongIndicator(lCurrent) AndAlso afHigh(lCurrent - 1) < afLongIndicator(lCurrent)) Then

                    ' Each signal is both drawn on the price chart and recorded through AddSignal.
                    oSignals.AddSignalToPlot(CallaRo.enuSignals.eSell, lCurrent, afHigh(lCurrent), CallaRo.enuPCDChartZone.ePriceChart)
                    oSignals.AddSignal(CallaRo.enuSignals.eSell, lCurrent)

                ElseIf (afLow(lCurrent) < afShortIndicator(lCurrent) AndAlso afLow(lCurrent - 1) > afShortIndicator(lCurrent)) Then
                    oSignals.AddSignalToPlot(CallaRo.enuSignals.eBuy, lCurrent, afLow(lCurrent), CallaRo.enuPCDChartZone.ePriceChart)
                    oSignals.AddSignal(CallaRo.enuSignals.eBuy, lCurrent)

                End If
            Next lCurrent

            ' Only the two bands are drawn here, not the centre forecast.
            If (bPlot) Then

                ' Display The Linear Regression Forecast
                oPlot.PlotPriceIndicator(lStartRec, lEndRec, afLongIndicator, Me.manLineColor(0), Me.manLineStyle(0), Me.manLineWidth(0))
                oPlot.PlotPriceIndicator(lStartRec, lEndRec, afShortIndicator, Me.manLineColor(1), Me.manLineStyle(1), Me.manLineWidth(1))

            End If
        End With

    End Sub
#End Region

End Class
