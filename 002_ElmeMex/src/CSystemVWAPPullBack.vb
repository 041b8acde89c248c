' Defines a trend trading system that buys or shorts when a bar pulls back through a VWAP band
' line. The constructor registers seven parameters and seven plot lines with the base class.
' CreateSignals and CreatePlot both route into RunSignals. RunSignals builds the VWAP with three
' upper and three lower bands, then a short volume-weighted average close from two summations, and
' tests each record against both. Signals are added to oSignals on both routes, but only the plot
' route draws lines.
Imports CallaRo

Public Class CSystemVWAPPullBack
    Inherits CSystemBase

    Public Sub New()
        ' 7 parameters in the order the methods below read them (mafParamValue(0) to
        ' mafParamValue(6)) and 7 plot lines in the order they read manLineColor.
        Dim asPlotLabel() As String = {"VWAP", "VWAP -1", "VWAP -2", "VWAP -3", "VWAP +1", "VWAP +2", "VWAP +3"}
        Dim anLineColor() As System.Drawing.Color = {System.Drawing.Color.Blue, System.Drawing.Color.Green, System.Drawing.Color.Green, System.Drawing.Color.Green, System.Drawing.Color.Red, System.Drawing.Color.Red, System.Drawing.Color.Red}
        Dim anLineStyle(6) As enuLineStyle
        Dim anLineWidth() As Short = {1, 1, 1, 1, 1, 1, 1}
        Dim asFieldDisplayLabel() As String = {"Boundary", "Boundary Periods", "Band Method", "Deviation Periods", "WAP Periods", "Deviation Factor", "Plot Bands"}
        Dim anFieldType() As enuParamType = {enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeBoolean}
        ' Defaults are a daily boundary of one period, band method 1, 20 deviation periods, 5 WAP
        ' periods, a factor of 1 and bands shown; this Single array also carries the enum and
        ' Boolean values.
        Dim afParamDefault() As Single = {1, 1, 1, 20, 5, 1, 1}
        Dim afParamMin() As Single = {1, 1, 1, 2, 1, 0.5F, 0}
        Dim afParamMax() As Single = {4, 10, 3, 100, 50, 3, 1}
        Dim afParamIncrement() As Single = {1, 1, 1, 1, 1, 0.5F, 1}
        ' This is left at its default of all False, so no parameter is passed to
        ' InitializeOptimization as included.
        Dim abIncludeInOptimization(6) As Boolean
        Dim anNumEnumValues(6) As Integer
        Dim anEnumValue(6)() As Integer
        Dim asFieldEnumLabel(6)() As String
        ' Only Boundary and Band Method are enumerations, so only slots 0 and 2 get values and
        ' labels; the other slots keep a count of zero and Nothing arrays.
        anNumEnumValues(0) = 4
        anEnumValue(0) = New Integer() {1, 2, 3, 4}
        asFieldEnumLabel(0) = New String() {"1 - Daily", "2 - Weekly", "3 - Monthly", "4 - Quarterly"}
        anNumEnumValues(2) = 3
        anEnumValue(2) = New Integer() {1, 2, 3}
        asFieldEnumLabel(2) = New String() {"1 - Abs. Difference VWAP-Close", "2 - Difference VWAP-Close", "3 - Close"}

        InitializeSystem(enuSystemClass.enuSystemClassTrend)
        InitializeDescription("VWAP Pull Back", "VWAP-PLB", "Enters on a pull-back through a VWAP band while the short volume weighted price stays inside the second band")
        InitializeDisplaySettings(asPlotLabel.Length, asPlotLabel, anLineColor, anLineStyle, anLineWidth)
        InitializeParameters(asFieldDisplayLabel.Length, asFieldDisplayLabel, anFieldType, afParamDefault)
        InitializeParameterDisplaySettings(afParamMin, afParamMax, Nothing, anNumEnumValues, anEnumValue, asFieldEnumLabel)
        InitializeOptimization(afParamMin, afParamMax, afParamIncrement, abIncludeInOptimization)
    End Sub

    ''' <summary>
    ''' If afMaxParm holds the declared maxima of 100 and 50, the warm-up is 150 records.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' Warm-up adds the band length and the summation length because the two are computed one
        ' after the other.
        Return CInt(afMaxParm(3) + afMaxParm(4))
    End Function

    ''' <summary>
    ''' This route passes no plot object and bPlot False, so RunSignals stops after the signal loop.
    ''' </summary>
    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase)
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase)
        ' Plotting recomputes every record, not only the requested range.
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
    End Sub

    ''' <summary>
    ''' All arrays read in the loop are indexed by absolute record number from nStartRec to nEndRec,
    ''' and parameters are read by position from mafParamValue.
    ''' </summary>
    Private Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.IOTSignals, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.IOTSystemPlot, ByVal bPlot As Boolean)
        ' declare variables
        Dim afVWAP() As Single = Nothing
        Dim afUpperBand1() As Single = Nothing
        Dim afUpperBand2() As Single = Nothing
        Dim afUpperBand3() As Single = Nothing
        Dim afLowerBand1() As Single = Nothing
        Dim afLowerBand2() As Single = Nothing
        Dim afLowerBand3() As Single = Nothing
        Dim afWeightedAvg() As Single = Nothing
        Dim afVolumeCumSum() As Single = Nothing
        Dim afVWAPValue() As Single
        Dim afVolPrice() As Single
        Dim anSSB() As Integer = Nothing
        Dim tPeriodicity As enuPeriodicity
        Dim nRec As Integer

        ' Create band lines
        tPeriodicity = mafParamValue(0) + 1
        ' The Boundary choice 1–4 is shifted up by one before it is used as the periodicity, so 3
        ' - Monthly becomes 4. The band call fills the outputs from upper band 3 down to lower
        ' band 3, plus anSSB; a False return exits with no signals and nothing plotted.
        If CVWAPBandsIndicator.indVWAPBands(oDP, oIndicators, nStartRec, nEndRec - nStartRec + 1, tPeriodicity, mafParamValue(1), mafParamValue(2), mafParamValue(3), mafParamValue(5), oDP.ArrDate, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, oDP.ArrVolume, afUpperBand3, afUpperBand2, afUpperBand1, afVWAP, afLowerBand1, afLowerBand2, afLowerBand3, anSSB) = False Then Exit Sub

        ' The array is sized by absolute record number so indexes match the data arrays. Entries
        ' before nStartRec stay zero.
        ReDim afVolPrice(nEndRec)
        For nRec = nStartRec To nEndRec
            afVolPrice(nRec) = oDP.Close(nRec) * oDP.Volume(nRec)
        Next

        ' Create WAP line
        If oIndicators.indSummation(nStartRec, nEndRec, mafParamValue(4), afVolPrice, afWeightedAvg) = False Then Exit Sub
        ' Both summations use WAP Periods, and the loop divides the first by the second to get a
        ' volume-weighted close. For bars with close 10, volume 100 and close 12, volume 300, the
        ' sums 4600 and 400 give 11.5.
        If oIndicators.indSummation(nStartRec, nEndRec, mafParamValue(4), oDP.ArrVolume, afVolumeCumSum) = False Then Exit Sub

        ' Calculate WAP line
        ReDim afVWAPValue(nEndRec)
        ' Each bar is tested against the band values of the same record, so a signal never looks
        ' ahead.
        For nRec = nStartRec To nEndRec
            ' A zero volume sum leaves the value at zero and produces no signal on that bar.
            If Not afVolumeCumSum(nRec) = 0 Then
                ' Calculate WAP
                afVWAPValue(nRec) = afWeightedAvg(nRec) / afVolumeCumSum(nRec)

                ' Run your signals
                ' buy signals
                If (afVWAPValue(nRec) < afUpperBand2(nRec)) AndAlso ((oDP.Low(nRec) < afUpperBand1(nRec)) AndAlso (oDP.Close(nRec) > afUpperBand1(nRec))) Or _
                    (afVWAPValue(nRec) < afUpperBand2(nRec)) AndAlso ((oDP.Low(nRec) < afVWAP(nRec)) AndAlso (oDP.Close(nRec) > afVWAP(nRec))) Then
                    ' A buy is reached when the short WAP is below upper band 2 and the bar's low
                    ' trades under, while its close ends above, either upper band 1 or the VWAP.
                    ' Because And binds tighter than Or, the WAP test applies to both
                    ' alternatives. Example: VWAP 100, upper band 1 at 102, upper band 2 at 104,
                    ' WAP 101, low 99.5 and close 100.5 meets the VWAP alternative.
                    oSignals.AddSignal(enuSignals.BuySignal, nRec)
                    ' short signal
                ElseIf (afVWAPValue(nRec) > afLowerBand2(nRec)) AndAlso ((oDP.High(nRec) > afLowerBand1(nRec)) AndAlso (oDP.Close(nRec) < afLowerBand1(nRec))) Or _
                    (afVWAPValue(nRec) > afLowerBand2(nRec)) AndAlso ((oDP.High(nRec) > afVWAP(nRec)) AndAlso (oDP.Close(nRec) < afVWAP(nRec))) Then
                    ' This mirrors the buy rule on the lower bands: the WAP is above lower band 2
                    ' and the high is above, while the close is below, lower band 1 or the VWAP.
                    ' Because it is an ElseIf, a bar meeting both rules gets only the buy.
                    oSignals.AddSignal(enuSignals.Short, nRec)
                End If
            Else
                afVWAPValue(nRec) = 0
            End If
        Next

        ' Only the plot route reaches here; the short WAP line drives signals but is not drawn.
        ' Each PlotBand call gets the full record count and the anSSB array from the band call.
        If bPlot Then
            ' Plot VWAP line
            CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, tPeriodicity, oDP.NumRec, afVWAP, anSSB, manLineColor(0), manLineStyle(0), manLineWidth(0))

            ' Plot Additional Bands if any
            If Not mafParamValue(6) = 0.0F Then
                ' Any nonzero Plot Bands value draws all six bands, using line settings 1 to 3 for
                ' upper bands 1 to 3 and settings 4 to 6 for lower bands 1 to 3.
                CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, tPeriodicity, oDP.NumRec, afUpperBand1, anSSB, manLineColor(1), manLineStyle(1), manLineWidth(1))
                CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, tPeriodicity, oDP.NumRec, afUpperBand2, anSSB, manLineColor(2), manLineStyle(2), manLineWidth(2))
                CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, tPeriodicity, oDP.NumRec, afUpperBand3, anSSB, manLineColor(3), manLineStyle(3), manLineWidth(3))
                CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, tPeriodicity, oDP.NumRec, afLowerBand1, anSSB, manLineColor(4), manLineStyle(4), manLineWidth(4))
                CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, tPeriodicity, oDP.NumRec, afLowerBand2, anSSB, manLineColor(5), manLineStyle(5), manLineWidth(5))
                CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, tPeriodicity, oDP.NumRec, afLowerBand3, anSSB, manLineColor(6), manLineStyle(6), manLineWidth(6))
            End If
        End If
    End Sub

End Class
