Imports CallaRo
Imports System.Math

''' <summary>
''' Fixed loss stop. The level comes from the band beyond the one the trade entered through, read at
''' the entry record and pushed outward by ATR times the cushion. It never trails. Parameters: 0
''' boundary, 1 boundary periods, 2 band method, 3 deviation period, 4 cushion, 5 ATR period, 6
''' deviation factor.
''' </summary>
Public Class CVWAPFixedLossStop
   Inherits CStopBase

   Public Sub New()
      ' 7 parameters in the order the methods below read them (mafParamValue(0) to
      ' mafParamValue(6)) and 1 plot lines in the order they read manLineColor.
      Dim asPlotLabel() As String = {"Loss Level"}
      Dim anLineColor() As System.Drawing.Color = {System.Drawing.Color.Red}
      Dim anLineStyle(0) As enuLineStyle
      Dim anLineWidth() As Short = {1}
      Dim asFieldDisplayLabel() As String = {"Boundary", "Boundary Periods", "Band Method", "Deviation Periods", "Cushion (ATR)", "ATR Periods", "Deviation Factor"}
      Dim anFieldType() As enuParamType = {enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat}
      Dim afParamDefault() As Single = {1, 1, 1, 20, 1, 14, 1}
      Dim afParamMin() As Single = {1, 1, 1, 2, 0, 1, 0.5F}
      Dim afParamMax() As Single = {4, 10, 3, 100, 5, 100, 3}
      Dim afParamIncrement() As Single = {1, 1, 1, 1, 0.25F, 1, 0.5F}
      Dim abIncludeInOptimization(6) As Boolean
      Dim anNumEnumValues(6) As Integer
      Dim anEnumValue(6)() As Integer
      Dim asFieldEnumLabel(6)() As String
      anNumEnumValues(0) = 4
      anEnumValue(0) = New Integer() {1, 2, 3, 4}
      asFieldEnumLabel(0) = New String() {"1 - Daily", "2 - Weekly", "3 - Monthly", "4 - Quarterly"}
      anNumEnumValues(2) = 3
      anEnumValue(2) = New Integer() {1, 2, 3}
      asFieldEnumLabel(2) = New String() {"1 - Abs. Difference VWAP-Close", "2 - Difference VWAP-Close", "3 - Close"}

      InitializeStop(False, True, enuPriceUnit.ATR, False, True, False, INorriVo.enuEntryCalcOptions.enuEntry, False)
      InitializeDescription("VWAP Fixed Loss Stop", "VWAP-FL", "Fixed loss beyond the VWAP band next to the entry band, with an ATR cushion")
      InitializeDisplaySettings(asPlotLabel.Length, asPlotLabel, anLineColor, anLineStyle, anLineWidth)
      InitializeParameters(asFieldDisplayLabel.Length, asFieldDisplayLabel, anFieldType, afParamDefault)
      InitializeParameterDisplaySettings(afParamMin, afParamMax, Nothing, anNumEnumValues, anEnumValue, asFieldEnumLabel)
      InitializeOptimization(afParamMin, afParamMax, afParamIncrement, abIncludeInOptimization)
   End Sub

#Region "Methods"
   ''' <summary>--- CalculateExit ---------------------------------------------------------
   ''' 	<para>Determine the maximum close permitted in a long, minimum close
   '''   permitted in a short.</para>
   ''' </summary>
   ''' <param name="bLong">If True exit for long, otherwise short</param>
   ''' <param name="oDP">The data provider</param>
   ''' <param name="oIndicators">The indicator library</param>
   ''' <param name="lEntryRec">The entry record</param>
   ''' <param name="fEntryValue">The price for the entry</param>
   ''' <param name="bCloseThruStop">If True then exit only when a close thru the stop
   '''   is detected; otherwise exit as soon as there is a thru of the stop, even if
   '''   the close did not close below (long) or above (short) the stop.</param>
   ''' <param name="tExitInfo">The exit array structure</param>
   ''' --- End of Comments ------------------------------------------------------
   Public Overrides Sub CalculateExit(ByVal bLong As Boolean, _
                             ByVal oDP As CNSDPBase, _
                             ByVal oIndicators As CIndicatorLibBase, _
                             ByVal lEntryRec As Integer, _
                             ByVal fEntryValue As Single, _
                             ByVal bCloseThruStop As Boolean, _
                             ByVal anLongAdvisor() As Short, _
                             ByVal anShortAdvisor() As Short, _
                             ByRef tExitInfo As INorriVo.TypeExitInfo)

      Dim afHigh() As Single
      Dim afLow() As Single
      Dim nRec As Integer
      Dim nEndRec As Integer
      Dim afVWAPBandLevel() As Single = Nothing
      Dim afStopLevel() As Single = Nothing
      ' afBands holds L3, L2, L1, VWAP, H1, H2, H3 in that order. GetVWAPBands relies on the
      ' values rising from index 0, which holds while the deviation and factor are not negative.
      Dim afBands(6)() As Single

      ' CalcStop reads ATR at the record before entry, so an entry at record 0 gets no stop.
      If lEntryRec <= 0 Then Exit Sub
      ' Parameter 5 is also the ATR period. With Percent units, a value of zero or less means
      ' there is no stop.
      If mafParamValue(5) <= 0 AndAlso mnUnit = enuPriceUnit.Percent Then Exit Sub

      'Generate the band data
      If Not CVWAPBandsIndicator.indVWAPBands(oDP, oIndicators, 0, oDP.NumRec, _
         CType(mafParamValue(0) + 1, enuPeriodicity), _
         CInt(mafParamValue(1)), CInt(mafParamValue(2)), _
         CInt(mafParamValue(3)), mafParamValue(6), _
         oDP.ArrDate(), oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), oDP.ArrVolume(), _
         afBands(0), afBands(1), afBands(2), afBands(3), afBands(4), afBands(5), afBands(6), Nothing) Then
         Exit Sub
      End If

      ' When no band qualifies, the trade is closed on its entry bar.
      If Not GetVWAPBands(bLong, lEntryRec, oDP, afBands, afVWAPBandLevel, afStopLevel) Then
         'No new band above / below the close at entry
         tExitInfo.nExitBar = lEntryRec
         tExitInfo.nSigExit = enuStops.VWAPBands
         Exit Sub
      End If

      GetStop(oDP, bLong, lEntryRec, afStopLevel, mafParamValue, tExitInfo.fCurrentLossLevel)

      ' The next level equals the current one, so the loss level stays fixed for the whole trade.
      tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel
      tExitInfo.bActive = True

      'Scan for an exit on stop.  If none you will exit when profit target level is met.
      nEndRec = oDP.NumRec - 1
      ' The scan ends at the earlier of the last record and any exit bar already set in tExitInfo.
      ' With no hit, that exit bar is kept.
      If nEndRec > tExitInfo.nExitBar Then nEndRec = tExitInfo.nExitBar

      ' With close-through, both arrays point at closes, so only a close past the level exits.
      If bCloseThruStop Then
         afHigh = oDP.ArrClose
         afLow = oDP.ArrClose
      Else
         afHigh = oDP.ArrHigh
         afLow = oDP.ArrLow
      End If

      If bLong Then

         ' The entry bar itself is tested, so its own range can stop the trade out at once. A long
         ' exits at or below the level, a short at or above it.
         For nRec = lEntryRec To nEndRec

            If afLow(nRec) <= tExitInfo.fCurrentLossLevel Then
               tExitInfo.nExitBar = nRec
               tExitInfo.nSigExit = enuStops.VWAPBands
               Exit Sub
            End If

         Next nRec

      Else

         For nRec = lEntryRec To nEndRec

            If afHigh(nRec) >= tExitInfo.fCurrentLossLevel Then
               tExitInfo.nExitBar = nRec
               tExitInfo.nSigExit = enuStops.VWAPBands
               Exit For
            End If

         Next nRec

      End If

   End Sub

   ''' <summary>--- Plot ----------------------------------------------------------------
   '''   <para>Determine the value of the VWAP bands at trade entry, including the
   '''   value of the last preceding band below (long) or above (short) the close
   '''   at trade entry. Plotting is not done if the close does not open and close
   '''   on opposite sides of the reference band (the band below (above) for a long
   '''   (short)). </para>
   '''   <para>Plot the VWAP band value at trade entry as the initial loss level,
   '''   with this value extended until a new trade entry or until the trade exits
   '''   by due to the fixed loss value.</para>
   '''   <para>Note there is no plotting of a profit target because this is
   '''   impossible due to the asymmetric nature of VWAP bands at trade entry.</para>
   ''' </summary>
   ''' <param name="oDP">Data provider</param>
   ''' <param name="oSignals">Trading signals object</param>
   ''' <param name="oIndicators">The indicator library</param>
   ''' <param name="oPlot">The system plotting object</param>
   ''' <param name="anLongAdvisor">The long advisor array (not used in this function)</param>
   ''' <param name="anShortAdvisor">The short advisor array (not used in this function)</param>
   ''' --- End of Comments ------------------------------------------------------
   Public Overrides Sub Plot(ByVal oDP As CNSDPBase, _
                             ByVal oSignals As CSignalsBase, _
                             ByVal oIndicators As CIndicatorLibBase, _
                             ByVal oPlot As CSystemPlotBase, _
                             ByVal anLongAdvisor() As Short, _
                             ByVal anShortAdvisor() As Short)

      Dim nLongDC As Integer
      Dim nShortDC As Integer
      Dim nExitRec As Integer
      Dim nEntryRec As Integer
      Dim fLossLevel As Single
      Dim bLongPosition As Boolean
      Dim bNextTrade As Boolean
      Dim fStopLevel As Single
      Dim afEntryBand() As Single = Nothing
      Dim afStopBand() As Single = Nothing
      Dim afBands(6)() As Single
      Dim anBoundary() As Integer = Nothing

      If oDP.NumRec <= 0 Then Exit Sub

      'Nothing is plotted if there is no stop
      If mafParamValue(5) <= 0 AndAlso mnUnit = enuPriceUnit.Percent Then Exit Sub

      If Not CVWAPBandsIndicator.indVWAPBands(oDP, oIndicators, 0, oDP.NumRec, _
         CType(mafParamValue(0) + 1, enuPeriodicity), _
         CInt(mafParamValue(1)), CInt(mafParamValue(2)), _
         CInt(mafParamValue(3)), mafParamValue(6), _
         oDP.ArrDate(), oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), oDP.ArrVolume(), _
         afBands(0), afBands(1), afBands(2), afBands(3), afBands(4), afBands(5), afBands(6), anBoundary) Then
         'Unable to generate the indicator data
         Exit Sub
      End If

      'Trading record retrieval
      bNextTrade = oSignals.GetNextTrade(0, nEntryRec, nExitRec, nLongDC, nShortDC, _
                                                fLossLevel, bLongPosition)

      ' A trade with entry record 0 is skipped, since CalcStop needs the record before entry.
      Do While bNextTrade
         If nEntryRec <= 0 Then GoTo NextTrade

         'Determine the VWAP bands used for entry and stop
         If Not GetVWAPBands(bLongPosition, nEntryRec, oDP, afBands, afEntryBand, afStopBand) Then
            'No new band above / below the close at entry
            GoTo NextTrade
         End If

         'Skip if the trade is entered and exited on the same bar
         If nEntryRec = nExitRec Then
            GoTo NextTrade
         End If

         'Get the stop value
         GetStop(oDP, bLongPosition, nEntryRec, afStopBand, mafParamValue, fStopLevel)

         'Plot the stop line
         oPlot.PlotPriceLine(nEntryRec, fStopLevel, nExitRec, fStopLevel, manLineColor(0), _
                             manLineStyle(0), manLineWidth(0))

NextTrade:
         'Get a new trade signal
         bNextTrade = oSignals.GetNextTrade(nLongDC, nEntryRec, nExitRec, nLongDC, nShortDC, _
                                                   fLossLevel, bLongPosition)

      Loop

   End Sub
#End Region

#Region "Support Code"
   ''' <summary>
   ''' Returns the human readable form of the stop, which is appended to the text of the system summary.
   ''' </summary>
   Public Overrides ReadOnly Property Summary() As String
      Get
         Select Case mnUnit
            Case enuPriceUnit.Dollars
               Return "Fixed Loss Stop based on VWAP bands"
            Case enuPriceUnit.MonetaryUnit
               Return "Fixed Loss Stop based on VWAP bands"
            Case enuPriceUnit.Percent
               Return "Fixed Loss Stop based on VWAP bands"
            Case enuPriceUnit.Pips
               Return "Fixed Loss Stop based on VWAP bands"
            Case Else
               Return "Fixed Loss Stop based on VWAP bands"
         End Select
      End Get
   End Property

   ''' <summary>--- GetStop --------------------=-----------------------------------------
   '''   <para>Determine the VWAP band level containing the close at trade entry,
   '''     and call a routine to calculate the stop from the band.</para>
   ''' </summary>
   ''' <param name="oDP">The data provider</param>
   ''' <param name="bLong">True for long trade; False for short trade</param>
   ''' <param name="nEntryRec">The entry record</param>
   ''' <param name="afVWAPBand">The VWAP band level containing the close at entry; 
   '''   this value should be extended for display to the principal pane price bounds.</param>
   ''' <param name="afParams">The parameter array</param>
   ''' <param name="fStopLevel">The loss limit. For a long, this value will be the highest 
   '''   close permitted before exit; for a short, the lowest close permitted before exit.</param>
   ''' --- End of Comments ------------------------------------------------------
   Private Sub GetStop(ByVal oDp As CNSDPBase, _
                             ByVal bLong As Boolean, _
                             ByVal nEntryRec As Integer, _
                             ByVal afVWAPBand() As Single, _
                             ByVal afParams() As Single, _
                             ByRef fStopLevel As Single)

      Dim fVWAPBandLevel As Single

      ' Only the band value at the entry record counts. Later moves of the band do not shift the
      ' stop.
      fVWAPBandLevel = afVWAPBand(nEntryRec)

      'Calculate the stop level
      CalcStop(oDp, bLong, fVWAPBandLevel, CInt(afParams(5)), afParams(4), nEntryRec, fStopLevel)

   End Sub

   ''' <summary>--- CalcStop --------------------=-----------------------------------------
   '''   <para>Calculate the stop value based on the VWAP band level, the cushion value,
   '''     and a function of the ATR.</para>
   ''' </summary>
   ''' <param name="oDp">The data provider</param>
   ''' <param name="bLong">True for long trade; False for short trade</param>
   ''' <param name="fVWAPBandLevel">The VWAP band level</param>
   ''' <param name="nATRPeriod">The ATR period number</param>
   ''' <param name="fCushionSize">The cushion size</param>
   ''' <param name="nEntryRec">The entry record</param>
   ''' <param name="fStopLevel">The loss limit. For a long, this value will be the highest 
   '''   close permitted before exit; for a short, the lowest close permitted before exit.</param>
   ''' --- End of Comments ------------------------------------------------------
   Private Sub CalcStop(ByVal oDp As CNSDPBase, _
                        ByVal bLong As Boolean, _
                        ByVal fVWAPBandLevel As Single, _
                        ByVal nATRPeriod As Integer, _
                        ByVal fCushionSize As Single, _
                        ByVal nEntryRec As Integer, _
                        ByRef fStopLevel As Single)

      Dim fATR As Single
      Dim fOffset As Single


      'Calculate the stop level
      fATR = oDp.ATREx(nEntryRec - 1, nATRPeriod)
      ' Only a positive ATR below 1E+38 is used. Any other value falls back to 1% of the band
      ' level and ignores the cushion. Example: band 200, ATR 1.5 and cushion 2 give an offset of
      ' 3 and a long stop near 197; with no ATR the offset is 2.
      If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then
         fOffset = fATR * fCushionSize
      Else
         fOffset = fVWAPBandLevel * 0.01F 'If ATR is missing use a 1% ATR proxy for missing data
      End If

      ' Long stops sit below the band and short stops above it, and the result is rounded to the
      ' tick size.
      fStopLevel = RoundLevel(fVWAPBandLevel + IIf(bLong, -fOffset, fOffset), oDp.TickSize)

   End Sub

   ''' <summary>--- GetVWAPBands --------------------=----------------------------------------
   '''   <para>Get the VWAP band levels for entry and stop, given the trading signal is
   '''   long / short.</para>
   '''   <para>Entry band for a long:
   '''         Start at the lowest band, and find the first band higher than the low of 
   '''         the entry bar. This is the band used for entry.
   '''         If the low of the entry bar is higher than all bands, signal no entry.</para>
   '''   <para>Stop band for a long:
   '''         The next band below, and closest to, the entry band. For instance,
   '''         if VWAP 1, VWAP 2, and VWAP 3 cross the entry bar, and the entry band
   '''         if VWAP 2, then the stop band is VWAP 1.</para>
   '''   <para> Entry and stop bands for a short are symmetric.</para>
   ''' </summary>
   ''' <param name="bLong">True for long trade; False for short trade</param>
   ''' <param name="nEntryRec">The entry record</param>
   ''' <param name="oDP">The data provider</param>
   ''' <param name="afBands">The band values object</param>
   ''' <param name="afEntryBand">The band to be used for trade entry</param>
   ''' <param name="afStopBand">The band to be used for the loss limit</param>
   ''' <returns>True if a valid entry band was found, false if no entry band was
   ''' available</returns>
   ''' --- End of Comments ------------------------------------------------------
   Private Function GetVWAPBands(ByVal bLong As Boolean, _
                                 ByVal nEntryRec As Integer, _
                                 ByVal oDP As CNSDPBase, _
                                 ByVal afBands()() As Single, _
                                 ByRef afEntryBand() As Single, _
                                 ByRef afStopBand() As Single) As Boolean

      Dim nIndex As Integer
      Dim nBand As Integer
      Dim fInc As Single

      ' The comparisons are strict, so a low or high exactly on a band does not select that band.
      If bLong Then
         'For a long, find the lowest band above the low of the entry bar, then
         'assign this to the entry and the next band below to the stop.
         For nBand = 0 To afBands.Length - 1
            If oDP.Low(nEntryRec) < afBands(nBand)(nEntryRec) Then
               'Found the lowest band above the low of the entry bar, so assign
               'it to the entry and the next band below to the stop and exit.
               nIndex = nBand - 1
               If nIndex >= 0 Then
                  afEntryBand = afBands(nBand)
                  afStopBand = afBands(nIndex)
                  Return True
               Else
                  'For the lowest (3-sigma -) VWAP band the stop band has to be computed
                  afEntryBand = afBands(nBand)
                  ReDim afStopBand(afBands(nBand).Length - 1)
                  ' For an entry on L3, the stop band is built one step lower by subtracting the
                  ' L2 minus L3 gap at the entry record from every record. Example: L3 94 and L2
                  ' 96 give a stop band of 92 at entry. With zero deviation all bands coincide and
                  ' the stop band equals the entry band.
                  fInc = afBands(nBand + 1)(nEntryRec) - afBands(nBand)(nEntryRec)
                  For nIndex = 0 To afStopBand.Length - 1
                     afStopBand(nIndex) = afEntryBand(nIndex) - fInc
                  Next nIndex
                  Return True
               End If
            End If
         Next nBand

      Else
         'For a short, find the highest band below the high of the entry bar, then
         'assign this to the entry and the next band up to the stop.
         For nBand = afBands.Length - 1 To 0 Step -1
            If oDP.High(nEntryRec) > afBands(nBand)(nEntryRec) Then
               'Found the highest band below the high of the entry bar, so assign
               'it to the entry and the next band above to the stop and exit.
               nIndex = nBand + 1
               If nIndex < afBands.Length Then
                  afEntryBand = afBands(nBand)
                  afStopBand = afBands(nIndex)
                  Return True
               Else
                  'For the highest (3-sigma +) VWAP band the stop band has to be computed
                  afEntryBand = afBands(nBand)
                  ReDim afStopBand(afBands(nBand).Length - 1)
                  ' Mirror case for H3: the H3 minus H2 gap at entry is added. Example: H2 104 and
                  ' H3 106 give 108.
                  fInc = afBands(nBand)(nEntryRec) - afBands(nBand - 1)(nEntryRec)
                  For nIndex = 0 To afStopBand.Length - 1
                     afStopBand(nIndex) = afEntryBand(nIndex) + fInc
                  Next nIndex
                  Return True
               End If
            End If
         Next nBand

      End If

      ' When no band qualifies, both outputs stay as passed in. The result is False only if
      ' afEntryBand arrived as Nothing, so a caller that reuses the arrays gets True with the
      ' earlier bands.
      Return Not afEntryBand Is Nothing

   End Function

#End Region

End Class
