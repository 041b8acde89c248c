' Trades on the bands of CIndicatorLinearRegressionForecast: it sells when the high breaks up
' through the upper band and buys when the low breaks down through the lower band. RunSignals sets
' the indicator's four parameters from this system's and takes its entry filter data, with the
' upper band in the long array and the lower band in the short array. It then scans the bars, and
' each signal is both plotted at the breaking price and added to the signal list. CreateSignals
' runs it over a given range without drawing; CreatePlot runs it over all records and draws both
' bands on the price chart.
Imports System.Drawing

'*******************************************************************************
' Linear Regression Forecast
'*******************************************************************************
Public Class CSystemLinearRegressionForecast
    Inherits CallaRo.CSystemBase


#Region " New "
    ''' <summary>
    ''' The parameters are those of CIndicatorLinearRegressionForecast, handed on to it in RunSignals;
    ''' lines 0 and 1 are the upper and lower bands.
    ''' </summary>
    Public Sub New()

        ' Initialize System
        MyBase.InitializeSystem(CallaRo.enuSystemClass.enuSystemClassOscillator)

        ' Initialize Description
        MyBase.InitializeDescription("Linear Regression Forecast System", "LRF", "Sells when the high crosses above the upper forecast band and buys when the low crosses below the lower band.")

        ' Initialize Display Settings
        MyBase.InitializeDisplaySettings(2, New String(1) {"Upper Band", "Lower Band"}, New Color(1) {Color.Blue, Color.Red}, New CallaRo.enuLineStyle(1) {}, New Short(1) {1, 1})

        ' Initialize Parameters
        MyBase.InitializeParameters(4, New String(3) {"SMA Periods", "Regression Periods", "Forecast Periods", "Band Multiplier"}, New CallaRo.enuParamType(3) {CallaRo.enuParamType.eInteger, CallaRo.enuParamType.eInteger, CallaRo.enuParamType.eInteger, CallaRo.enuParamType.eSingle}, New Single(3) {14, 11, 1, 2})
        ' Initialize parameter Display Settings
        MyBase.InitializeParameterDisplaySettings(New Single(3) {1, 1, 0, 0}, New Single(3) {250, 250, 50, 10}, Nothing, Nothing, Nothing, Nothing)

        ' Initialize Optimization
        MyBase.InitializeOptimization(New Single(3) {3, 3, 0, 0}, New Single(3) {250, 250, 50, 10}, New Single(3) {4, 4, 1, 0.5}, New Boolean(3) {})

    End Sub
#End Region

#Region " WarmupPeriod "
    ''' <summary>
    ''' The band multiplier is left out and only the first three parameter maxima count, so 250, 250
    ''' and 50 give 250.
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
    ''' <summary>
    ''' Scanning starts at the larger of lStartRec and the largest of the first three parameters,
    ''' which is 14 with the defaults; earlier bars of both bands are zero.
    ''' </summary>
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
        ' The high and low arrays come straight from the data provider and are compared with the
        ' bands bar by bar.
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
            ' These checks run on CInt-rounded values, so a period of 0.6 rounds to 1 and passes;
            ' the lower bounds are the same as in the indicator's ValidParameters.
            If (CInt(Me.mafParamValue(3)) < 0) Then Return

            Dim bDummy As Boolean

            ' Get Entry Filter Data
            If Not .GetEntryFilterData(oDP, oIndicators, afLongIndicator, afShortIndicator, bDummy) Then
                Return
            End If

            ' Create Arrows
            For lCurrent = Math.Max(lStartRec, CInt(Math.Max(Math.Max(Me.mafParamValue(0), Me.mafParamValue(1)), Me.mafParamValue(2)))) To lEndRec

                ' Find Next Short Or Long
                If (afHigh(lCurrent) > afLongIndicator(lCurrent) AndAlso afHigh(lCurrent - 1) < afLongIndicator(lCurrent)) Then

                    ' A sell needs the current high above this bar's upper band while the previous
                    ' high was below that same band value. With an upper band of 104.5, a previous
                    ' high of 103 and a high of 105, a sell is marked at 105.
                    oSignals.AddSignalToPlot(CallaRo.enuSignals.eSell, lCurrent, afHigh(lCurrent), CallaRo.enuPCDChartZone.ePriceChart)
                    ' Unlike the Coppock and Derivative systems, each signal here also goes into
                    ' the signal list and not only onto the plot.
                    oSignals.AddSignal(CallaRo.enuSignals.eSell, lCurrent)

                ElseIf (afLow(lCurrent) < afShortIndicator(lCurrent) AndAlso afLow(lCurrent - 1) > afShortIndicator(lCurrent)) Then
                    ' This is the mirror case: with a lower band of 96.5, a previous low of 98 and
                    ' a low of 96, a buy is marked at 96.
                    oSignals.AddSignalToPlot(CallaRo.enuSignals.eBuy, lCurrent, afLow(lCurrent), CallaRo.enuPCDChartZone.ePriceChart)
                    oSignals.AddSignal(CallaRo.enuSignals.eBuy, lCurrent)

                End If
            Next lCurrent

            If (bPlot) Then

                ' Display The Linear Regression Forecast
                oPlot.PlotPriceIndicator(lStartRec, lEndRec, afLongIndicator, Me.manLineColor(0), Me.manLineStyle(0), Me.manLineWidth(0))
                oPlot.PlotPriceIndicator(lStartRec, lEndRec, afShortIndicator, Me.manLineColor(1), Me.manLineStyle(1), Me.manLineWidth(1))

            End If
        End With

    End Sub
#End Region

End Class
