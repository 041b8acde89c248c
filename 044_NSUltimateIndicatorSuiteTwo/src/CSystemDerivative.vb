' Trades on the Derivative Oscillator: it buys when the oscillator goes from below zero to above
' and sells when it goes from above zero to below. RunSignals builds a fresh CIndicatorDerivative
' with this system's four parameters, takes its entry filter data and scans for those crossings.
' CreateSignals runs it over a given range without drawing. CreatePlot runs it over all records
' and draws the oscillator, the signals and the scale.
Imports System.Drawing

'*******************************************************************************
' Derivative
'*******************************************************************************
Public Class CSystemDerivative
    Inherits CallaRo.CSystemBase


#Region " New "
    ''' <summary>
    ''' The parameters are those of CIndicatorDerivative, handed on to it in RunSignals.
    ''' </summary>
    Public Sub New()

        ' Initialize System
        MyBase.InitializeSystem(CallaRo.enuSystemClass.enuSystemClassOscillator)

        ' Initialize Description
        MyBase.InitializeDescription("Derivative Oscillator System", "DER", "Buys when the Derivative Oscillator crosses above zero and sells when it crosses below.")

        ' Initialize Display Settings
        MyBase.InitializeDisplaySettings(1, New String(0) {"Derivative"}, New Color(0) {Color.Purple}, New CallaRo.enuLineStyle(0) {}, New Short(0) {1})

        ' Initialize Parameters
        MyBase.InitializeParameters(4, New String(3) {"RSI Periods", "EMA Periods One", "EMA Periods Two", "SMA Periods"}, New CallaRo.enuParamType(3) {CallaRo.enuParamType.eInteger, CallaRo.enuParamType.eInteger, CallaRo.enuParamType.eInteger, CallaRo.enuParamType.eInteger}, New Single(3) {14, 5, 3, 9})
        ' Initialize parameter Display Settings
        MyBase.InitializeParameterDisplaySettings(New Single(3) {1, 1, 1, 1}, New Single(3) {250, 250, 250, 250}, Nothing, Nothing, Nothing, Nothing)

        ' Initialize Optimization
        MyBase.InitializeOptimization(New Single(3) {2, 2, 2, 2}, New Single(3) {250, 250, 250, 250}, New Single(3) {4, 4, 4, 4}, New Boolean(3) {})

    End Sub
#End Region

#Region " WarmupPeriod "
    ''' <summary>
    ''' Returns the largest of the four parameter maxima, so optimization maxima of 250 for each
    ''' parameter give 250.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

        ' Set Lookback Periods
        Return CInt(Math.Max(Math.Max(afMaxParm(0), afMaxParm(1)), Math.Max(afMaxParm(2), afMaxParm(3))))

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
    ''' The steps are: copy the parameters, check the range, check the periods, compute the
    ''' oscillator, add signals, then plot if asked. Any failed check or library call returns with
    ''' no signals and no plot. Scanning begins at the larger of lStartRec and the largest period,
    ''' so with the defaults 14, 5, 3 and 9 the first bar tested is 14, compared with bar 13. The
    ''' crossing tests are strict, so a bar exactly at zero on either side gives no signal.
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

        ' Create New Indicators
        Dim odp2 As CIndicatorDerivative = New CIndicatorDerivative

        ' Set Indicator Parameters
        odp2.ParameterValue(0) = Me.mafParamValue(0)
        odp2.ParameterValue(1) = Me.mafParamValue(1)
        odp2.ParameterValue(2) = Me.mafParamValue(2)
        ' A new indicator is built and given these values on every run, so it never keeps settings
        ' from an earlier run.
        odp2.ParameterValue(3) = Me.mafParamValue(3)

        ' Create Indicators
        Dim afLongIndicator As Single()
        Dim afShortIndicator As Single()
        Dim lCurrent As Integer

        ' Get Total Records
        Dim lTotalRecs As Integer = lEndRec - lStartRec + 1

        ' Warmup period 
        If (lTotalRecs <= 0) Then Return

        ' Validate Parameters
        If (CInt(Me.mafParamValue(0)) <= 1) Then Return
        If (CInt(Me.mafParamValue(1)) <= 1) Then Return
        If (CInt(Me.mafParamValue(2)) <= 1) Then Return
        ' Each period must be above one after CInt rounding: 1.4 becomes 1 and ends the run, while
        ' 1.5 becomes 2 and passes.
        If (CInt(Me.mafParamValue(3)) <= 1) Then Return

        Dim bDummy As Boolean

        ' Get Entry Filter Data
        If Not odp2.GetEntryFilterData(oDP, oIndicators, afLongIndicator, afShortIndicator, bDummy) Then
            Return
        End If

        ' Create Signals
        For lCurrent = Math.Max(lStartRec, CInt(Math.Max(Math.Max(Me.mafParamValue(0), Me.mafParamValue(1)), Math.Max(Me.mafParamValue(2), Me.mafParamValue(3))))) To lEndRec

            ' If Derivative Crosses Zero Line Then 
            If ((afLongIndicator(lCurrent) > 0) AndAlso (afLongIndicator(lCurrent - 1) < 0)) Then

                ' Add Buy Signal
                oSignals.AddSignalToPlot(CallaRo.enuSignals.eBuy, lCurrent, afLongIndicator(lCurrent), CallaRo.enuPCDChartZone.ePriceChart)

            ElseIf ((afLongIndicator(lCurrent) < 0) AndAlso (afLongIndicator(lCurrent - 1) > 0)) Then

                ' Add Sell Short Signal
                oSignals.AddSignalToPlot(CallaRo.enuSignals.eSell, lCurrent, afLongIndicator(lCurrent), CallaRo.enuPCDChartZone.ePriceChart)

            End If
        Next lCurrent

        ' Only CreatePlot sets this flag, and CreateSignals passes oPlot as Nothing.
        If (bPlot) Then

            ' Display Indicator
            oPlot.PlotFullIndicator(lStartRec, lEndRec, afLongIndicator, Me.manLineColor(0), Me.manLineStyle(0), Me.manLineWidth(0), afLongIndicator, afLongIndicator)

            ' Plot Vote Lines
            oPlot.PlotFullSignals(oSignals, afLongIndicator, afLongIndicator)

            ' Auto Scale Graph
            oPlot.PlotFullScaleAuto(afLongIndicator, afLongIndicator)

        End If


    End Sub
#End Region

End Class
