' Runs a VWAP band reversal trading system. RunSignals gets the VWAP and three pairs of deviation
' bands from CVWAPBandsIndicator.indVWAPBands. It then adds a buy-at-stop on any bar that trades
' below the chosen lower band but closes above it, and a sell-at-stop for the mirror case at the
' upper band. CreateSignals and CreatePlot both delegate to RunSignals; they differ only in the
' record range and in whether lines are drawn. Every setting is read by index from mafParamValue,
' so the parameter arrays built in the constructor must keep the order RunSignals relies on.
Imports CallaRo

Public Class CSystemVWAPReversal
   Inherits CSystemBase

   Public Sub New()
      ' 7 parameters in the order the methods below read them (mafParamValue(0) to
      ' mafParamValue(6)) and 7 plot lines in the order they read manLineColor.
      Dim asPlotLabel() As String = {"VWAP", "VWAP -1", "VWAP -2", "VWAP -3", "VWAP +1", "VWAP +2", "VWAP +3"}
      ' Indices 1 to 3 are the lower bands and 4 to 6 the upper bands, so band k's pair sits at
      ' indices k and k + 3 in RunSignals.
      Dim anLineColor() As System.Drawing.Color = {System.Drawing.Color.Blue, System.Drawing.Color.Green, System.Drawing.Color.Green, System.Drawing.Color.Green, System.Drawing.Color.Red, System.Drawing.Color.Red, System.Drawing.Color.Red}
      Dim anLineStyle(6) As enuLineStyle
      Dim anLineWidth() As Short = {1, 1, 1, 1, 1, 1, 1}
      Dim asFieldDisplayLabel() As String = {"Boundary", "Boundary Periods", "Band Method", "Band", "Deviation Periods", "Deviation Factor", "Plot Bands"}
      Dim anFieldType() As enuParamType = {enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeBoolean}
      ' Deviation Periods (index 4) defaults to 20. indVWAPBands rejects a value above the number
      ' of records or not positive, and then returns no bands.
      Dim afParamDefault() As Single = {1, 1, 1, 1, 20, 1, 1}
      Dim afParamMin() As Single = {1, 1, 1, 1, 2, 0.5F, 0}
      Dim afParamMax() As Single = {4, 10, 3, 3, 100, 3, 1}
      Dim afParamIncrement() As Single = {1, 1, 1, 1, 1, 0.5F, 1}
      Dim abIncludeInOptimization(6) As Boolean
      Dim anNumEnumValues(6) As Integer
      Dim anEnumValue(6)() As Integer
      Dim asFieldEnumLabel(6)() As String
      ' Only the enum parameters get value lists; slots 1 and 4 to 6 stay empty.
      anNumEnumValues(0) = 4
      anEnumValue(0) = New Integer() {1, 2, 3, 4}
      asFieldEnumLabel(0) = New String() {"1 - Daily", "2 - Weekly", "3 - Monthly", "4 - Quarterly"}
      anNumEnumValues(2) = 3
      anEnumValue(2) = New Integer() {1, 2, 3}
      asFieldEnumLabel(2) = New String() {"1 - Abs. Difference VWAP-Close", "2 - Difference VWAP-Close", "3 - Close"}
      anNumEnumValues(3) = 3
      anEnumValue(3) = New Integer() {1, 2, 3}
      asFieldEnumLabel(3) = New String() {"1 - VWAP +/-1", "2 - VWAP +/-2", "3 - VWAP +/-3"}

      ' The system is registered as an oscillator class.
      InitializeSystem(enuSystemClass.enuSystemClassOscillator)
      InitializeDescription("VWAP Reversal", "VWAP-R", "Long when a bar trades below the chosen lower band and closes back above it, short on the mirror case at the upper band")
      InitializeDisplaySettings(asPlotLabel.Length, asPlotLabel, anLineColor, anLineStyle, anLineWidth)
      InitializeParameters(asFieldDisplayLabel.Length, asFieldDisplayLabel, anFieldType, afParamDefault)
      InitializeParameterDisplaySettings(afParamMin, afParamMax, Nothing, anNumEnumValues, anEnumValue, asFieldEnumLabel)
      InitializeOptimization(afParamMin, afParamMax, afParamIncrement, abIncludeInOptimization)
   End Sub

#Region "Methods"
   '''******************************************************************************
   ' Determines the warmup period for the system prior to trading 
   ' 
   '******************************************************************************/
   Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
      ' The warmup is the largest Deviation Periods value, read from index 4.
      WarmupPeriod = CInt(afMaxParm(4))
   End Function

   '''******************************************************************************
   ' Run the VWAP reversal system over the given historical range. 
   ' 
   '******************************************************************************/
   Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, _
                                    ByVal lEndRec As Integer, _
                                    ByVal oDP As CNSDPBase, _
                                    ByVal oSignals As CSignalsBase, _
                                    ByVal oIndicators As CIndicatorLibBase)
      ' Backtest path: no plot object, and plotting is off.
      RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

   End Sub

   Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, _
                                   ByVal oSignals As CSignalsBase, _
                                   ByVal oIndicators As CIndicatorLibBase, _
                                   ByVal oPlot As CSystemPlotBase)
      ' The plot path always covers the whole series.
      RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
   End Sub

   Private Sub RunSignals(ByVal nStartRec As Integer, _
                          ByVal nEndRec As Integer, _
                          ByVal oDP As CNSDPBase, _
                          ByVal oSignals As IOTSignals, _
                          ByVal oIndicators As CIndicatorLibBase, _
                          ByVal oPlot As IOTSystemPlot, _
                          ByVal bPlot As Boolean)

      Dim afVWAP() As Single = Nothing
      Dim afStdL2() As Single = Nothing
      Dim afStdL1() As Single = Nothing
      Dim afStdH1() As Single = Nothing
      Dim afStdH2() As Single = Nothing
      Dim afStdH3() As Single = Nothing
      Dim afStdL3() As Single = Nothing
      ' The Band parameter picks which band pair (1, 2 or 3) both the signals and the optional
      ' band plot use.
      Dim nSignalType As Integer = CInt(mafParamValue(3))
      Dim anBoundary() As Integer = Nothing
      ' Boundary enum values 1 to 4 are shifted by one before the cast to enuPeriodicity, so Daily
      ' (1) becomes 2.
      Dim nTimeframe As enuPeriodicity = CType(mafParamValue(0) + 1, enuPeriodicity)

      ' The record count is nEndRec - nStartRec + 1, so the returned arrays reach index nEndRec
      ' and are indexed by absolute record. If the call fails, nothing is signalled or plotted.
      If CVWAPBandsIndicator.indVWAPBands(oDP, oIndicators, nStartRec, nEndRec - nStartRec + 1, nTimeframe, CInt(mafParamValue(1)), CInt(mafParamValue(2)), CInt(mafParamValue(4)), mafParamValue(5), oDP.ArrDate(), oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), oDP.ArrVolume(), afStdL3, afStdL2, afStdL1, afVWAP, afStdH1, afStdH2, afStdH3, anBoundary) Then

         ' The loop starts one past nStartRec because indVWAP always stores a zero VWAP at its
         ' first record.
         For lRec As Integer = nStartRec + 1 To nEndRec
            If nSignalType = 1 Then
               ' Both tests are strict. With a lower band of 100, a low of 99.5 and a close of
               ' 100.2 give a buy, but a close of exactly 100 gives nothing. Because the short
               ' test is an ElseIf, a bar that qualifies both ways only buys.
               If oDP.Low(lRec) < afStdL1(lRec) AndAlso oDP.Close(lRec) > afStdL1(lRec) Then
                  oSignals.AddSignal(enuSignals.BuyAtStop, lRec)
               ElseIf oDP.High(lRec) > afStdH1(lRec) AndAlso oDP.Close(lRec) < afStdH1(lRec) Then
                  oSignals.AddSignal(enuSignals.SellAtStop, lRec)
               End If
            ElseIf nSignalType = 2 Then
               If oDP.Low(lRec) < afStdL2(lRec) AndAlso oDP.Close(lRec) > afStdL2(lRec) Then
                  oSignals.AddSignal(enuSignals.BuyAtStop, lRec)
               ElseIf oDP.High(lRec) > afStdH2(lRec) AndAlso oDP.Close(lRec) < afStdH2(lRec) Then
                  oSignals.AddSignal(enuSignals.SellAtStop, lRec)
               End If
            ElseIf nSignalType = 3 Then
               If oDP.Low(lRec) < afStdL3(lRec) AndAlso oDP.Close(lRec) > afStdL3(lRec) Then
                  oSignals.AddSignal(enuSignals.BuyAtStop, lRec)
               ElseIf oDP.High(lRec) > afStdH3(lRec) AndAlso oDP.Close(lRec) < afStdH3(lRec) Then
                  oSignals.AddSignal(enuSignals.SellAtStop, lRec)
               End If
            Else
               ' A Band value outside 1 to 3 leaves the loop on its first record, so no signals
               ' are added.
               Exit For
            End If
         Next

         ' Only CreatePlot sets bPlot.
         If bPlot Then
            ' Plot the Indicator lines
            CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, nTimeframe, oDP.NumRec, afVWAP, anBoundary, manLineColor(0), manLineStyle(0), manLineWidth(0))

            ' Plot Bands (index 6) is a Boolean stored as a Single, and any nonzero value draws
            ' only the selected pair.
            If mafParamValue(6) <> 0 Then
               If nSignalType = 1 Then
                  CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, nTimeframe, oDP.NumRec, afStdL1, anBoundary, manLineColor(1), manLineStyle(1), manLineWidth(1))
                  CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, nTimeframe, oDP.NumRec, afStdH1, anBoundary, manLineColor(4), manLineStyle(4), manLineWidth(4))
               ElseIf nSignalType = 2 Then
                  CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, nTimeframe, oDP.NumRec, afStdL2, anBoundary, manLineColor(2), manLineStyle(2), manLineWidth(2))
                  CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, nTimeframe, oDP.NumRec, afStdH2, anBoundary, manLineColor(5), manLineStyle(5), manLineWidth(5))
               ElseIf nSignalType = 3 Then
                  CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, nTimeframe, oDP.NumRec, afStdL3, anBoundary, manLineColor(3), manLineStyle(3), manLineWidth(3))
                  CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, nTimeframe, oDP.NumRec, afStdH3, anBoundary, manLineColor(6), manLineStyle(6), manLineWidth(6))
               Else
               End If
            End If
         End If

      End If

   End Sub
#End Region

End Class
