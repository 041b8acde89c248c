' Computes a profit-target exit for each trade and draws that target as a flat line over each
' trade. The constructor declares seven parameters. CalculateExit and Plot both map the scale and
' step parameters to a percent and ask CalculatePivotTarget for a per-bar target array. Each then
' reads that array at the entry bar. A target that is zero or not beyond the entry price is
' replaced by a contingency level. CalculateExit then scans the bars for the first one that
' touches the level; Summary only reports the chosen percent.
Imports CallaRo

Public Class CPredictedTarget
  Inherits CStopBase

  ''' <summary>
  ''' Parameters as the methods read them: 0-3 the pivots (sensitivity in ATRs, ATR periods,
  ''' cycles, all cycles), 4 the target scale (1 Fibonacci, 2 Tirone, 3 Fibonacci extension),
  ''' 5 the step on that scale, 6 the contingency level in the stop's unit.
  ''' </summary>
  Public Sub New()
    ' Stop levels are measured in ATR units (mnUnit), and the entry price defaults to the trade
    ' point unless mnEntryCalcOption says otherwise.
    InitializeStop(False, False, enuPriceUnit.enuPriceUnitATR, False, True, False, INorriVo.enuEntryCalcOptions.ecoTradePoint, False)
    InitializeDescription("Predicted Target", "Predicted Target", "Signals an exit when price reaches the target projected from the last pivot by the chosen ratio of the recent swings.", "PT")
    InitializeDisplaySettings(1, Nothing, New System.Drawing.Color() {System.Drawing.Color.Green}, New enuLineStyle(0) {}, Nothing)
    ' With the defaults, scale 1 at level 2 gives a 50 percent target (0.26 + 2 * 0.12), a 14-bar
    ' ATR and a contingency of 2 ATRs.
    InitializeParameters(7, New String() {"Sensitivity", "ATR Periods", "Cycles", "All Cycles", "Target Scale", "Target Level", "Contingency Level"}, _
      New enuParamType() {enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeBoolean, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat}, _
      New Single() {2, 14, 3, 0, 1, 2, 2})
    ' Each of the three Single arrays and the Boolean array lines up by index with the seven
    ' parameters above.
    InitializeOptimization(New Single() {1, 6, 1, -1, 1, 1, 1}, New Single() {4, 22, 6, 0, 3, 5, 4}, New Single() {0.5F, 4, 1, 1, 1, 1, 0.5F}, New Boolean() {True, True, True, False, False, True, True})
  End Sub

  Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CNSDPBase,
                ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, _
            ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, _
            ByRef tExitInfo As INorriVo.TypeExitInfo)

    'Trailing Floating Target stop
    'Description: Pivot Trailing target stop in which trails the price action using pivots.

    Dim fTarget As Single
    Dim bStopHit As Boolean
    Dim lLoop As Integer

    Dim pArray() As Single
    Dim pArray1() As Single

    Dim fTargetPercent As Single

    ' Entry must be after bar 0 because some entry options read bar lEntryRec - 1, and it must lie
    ' inside the data; a non-positive ATR period disables the stop.
    If lEntryRec <= 0 Then Exit Sub
    If lEntryRec >= oDP.NumRec Then Exit Sub
    If ParameterValue(1) <= 0 Then Exit Sub

    Select Case mnEntryCalcOption
      Case INorriVo.enuEntryCalcOptions.ecoHighLowPoint
        If bLong = True Then
          fEntryValue = oDP.High(lEntryRec - 1)
        Else
          fEntryValue = oDP.Low(lEntryRec - 1)
        End If
      Case INorriVo.enuEntryCalcOptions.ecoClosePoint
        fEntryValue = oDP.Close(lEntryRec - 1)
      Case INorriVo.enuEntryCalcOptions.ecoOpenPoint
        fEntryValue = oDP.Open(lEntryRec)
      Case INorriVo.enuEntryCalcOptions.ecoTradeOrLimitPoint
      ' Trade point and trade-or-limit leave fEntryValue as the caller passed it.
      Case INorriVo.enuEntryCalcOptions.ecoTradePoint
    End Select

    ' Scale 1 at level 3 gives 0.62, scale 2 at level 3 gives 0.67, and scale 3 gives 1.0 at level
    ' 1 and 1.38 at level 2. Any other scale value leaves the percent at 0.
    Select Case ParameterValue(4)
      Case 1
        fTargetPercent = 0.26 + (ParameterValue(5) * 0.12)
      Case 2
        fTargetPercent = 0.16 + (ParameterValue(5) * 0.17)
      Case 3
        fTargetPercent = IIf(ParameterValue(5) = 1, 1, 1.14 + (ParameterValue(5) * 0.12))
    End Select

    ' Marked active before the pivot call, so the stop stays active even when that call fails and
    ' the sub returns with no level set.
    tExitInfo.bActive = True

    ' A long trade passes False (Not bLong), matching the False array Plot uses for longs. A
    ' nonzero parameter 3 passes True, and the percent goes in hundreds, e.g. 0.5 becomes 50.
    If CalculatePivotTarget(ParameterValue(0), CInt(ParameterValue(1)), CInt(ParameterValue(2)), Not (CBool(ParameterValue(3) = 0)), 100 * fTargetPercent, oDP, Not (bLong), pArray1, Nothing) = False Then Exit Sub

    ' Only the value at the entry bar is used, so the target stays fixed for the whole trade
    ' rather than following later pivots.
    fTarget = pArray1(lEntryRec)


    ' A target counts only if it is positive and lies on the profit side of entry: above it for a
    ' long, below it for a short.
    If bLong = True Then
      bStopHit = fTarget > 0 And fTarget > fEntryValue
    Else
      bStopHit = fTarget > 0 And fTarget < fEntryValue
    End If

    If bStopHit = True Then
      tExitInfo.fCurrentProfitLevel = RoundLevel(fTarget, oDP.TickSize)
    Else
      ' Fallback when no usable target exists. The contingency is placed from the entry price
      ' using parameter 6 in the stop's unit, with the ATR period from parameter 1.
      tExitInfo.fCurrentProfitLevel = GetContingencyLevel(lEntryRec, bLong, _
                                                          mnUnit, _
                                                          ParameterValue(6), _
                                                          fEntryValue, _
                                                          CInt(ParameterValue(1)), _
                                                          False, _
                                                          oDP)
    End If

    'Update all exit info items needed for stops
    tExitInfo.fNextProfitLevel = tExitInfo.fCurrentProfitLevel

    'Check to see if stop has been hit
    If bLong = True Then
            ' With mbUseClosePrice set, only closes can trigger the exit; otherwise an intrabar
            ' high reaching the level does.
            If mbUseClosePrice = True Then
                pArray = oDP.ArrClose
            Else
                pArray = oDP.ArrHigh
            End If
      ' The scan runs only up to the exit bar already held in tExitInfo. This stop can therefore
      ' pull the exit earlier but never push it later, and the first qualifying bar wins.
      For lLoop = lEntryRec To tExitInfo.nExitBar
        If pArray(lLoop) >= tExitInfo.fCurrentProfitLevel Then
          tExitInfo.nExitBar = lLoop
          tExitInfo.nSigExit = enuStops.enuStopFixedProfit
          Exit Sub
        End If
      Next lLoop
    Else
            ' For a short, the bar's low (or close) must fall to the target.
            If mbUseClosePrice = True Then
                pArray = oDP.ArrClose
            Else
                pArray = oDP.ArrLow
            End If
      For lLoop = lEntryRec To tExitInfo.nExitBar
        If pArray(lLoop) <= tExitInfo.fCurrentProfitLevel Then
          tExitInfo.nExitBar = lLoop
          tExitInfo.nSigExit = enuStops.enuStopFixedProfit
          Exit For
        End If
      Next lLoop
    End If

  End Sub

  ''' <summary>
  ''' Draws one horizontal target line per trade, recomputing the level the same way CalculateExit
  ''' does for each trade's signal entry.
  ''' </summary>
  Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, _
         ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, _
         ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)

    Dim bLong As Boolean
    Dim bActual As Boolean
    Dim fLevel As Single
    Dim bStopHit As Boolean
    Dim lSigEnt As Integer
    Dim lSigExit As Integer
    Dim lActualEnt As Integer
    Dim lActualExit As Integer
    Dim fEntryPoint As Single


    Dim pArray1() As Single
    Dim pArray2() As Single
    Dim pLow() As Single
    Dim pHigh() As Single

    Dim fTargetPercent As Single

    If oDP.NumRec <= 0 Then Exit Sub
    If ParameterValue(1) <= 0 Then Exit Sub

    Select Case ParameterValue(4)
      Case 1
        fTargetPercent = 0.26 + (ParameterValue(5) * 0.12)
      Case 2
        fTargetPercent = 0.16 + (ParameterValue(5) * 0.17)
      Case 3
        fTargetPercent = IIf(ParameterValue(5) = 1, 1, 1.14 + (ParameterValue(5) * 0.12))
    End Select


    ' Both directions are computed once up front: pArray1 (False) serves longs and pArray2 (True)
    ' serves shorts. If either call fails, nothing is drawn.
    If CalculatePivotTarget(ParameterValue(0), CInt(ParameterValue(1)), CInt(ParameterValue(2)), Not (CBool(ParameterValue(3) = 0)), 100 * fTargetPercent, oDP, False, pArray1, Nothing) = False Then Exit Sub
    If CalculatePivotTarget(ParameterValue(0), CInt(ParameterValue(1)), CInt(ParameterValue(2)), Not (CBool(ParameterValue(3) = 0)), 100 * fTargetPercent, oDP, True, pArray2, Nothing) = False Then Exit Sub

    If mbUseClosePrice = True Then
      pHigh = oDP.ArrClose
      pLow = oDP.ArrClose
    Else
      pHigh = oDP.ArrHigh
      pLow = oDP.ArrLow
    End If

    'Get first trade
    bActual = oSignals.GetNextTrade(0, lSigEnt, lSigExit, lActualEnt, lActualExit, fEntryPoint, bLong)

    ' A zero signal entry from the first lookup means there is no trade to plot.
    If lSigEnt = 0 Then GoTo PlotExit

    While bActual = True
      ' The same entry-price adjustment as CalculateExit, applied to the signal entry bar of each
      ' trade.
      Select Case mnEntryCalcOption
        Case INorriVo.enuEntryCalcOptions.ecoHighLowPoint
          If bLong = True Then
            fEntryPoint = oDP.High(lSigEnt - 1)
          Else
            fEntryPoint = oDP.Low(lSigEnt - 1)
          End If
        Case INorriVo.enuEntryCalcOptions.ecoClosePoint
          fEntryPoint = oDP.Close(lSigEnt - 1)
        Case INorriVo.enuEntryCalcOptions.ecoOpenPoint
          fEntryPoint = oDP.Open(lSigEnt)
        Case INorriVo.enuEntryCalcOptions.ecoTradeOrLimitPoint
        Case INorriVo.enuEntryCalcOptions.ecoTradePoint
      End Select
      'CalculateStop
      If bLong = True Then
        fLevel = pArray1(lSigEnt)
        bStopHit = fLevel > 0 And fLevel > fEntryPoint
      Else
        fLevel = pArray2(lSigEnt)
        bStopHit = fLevel > 0 And fLevel < fEntryPoint
      End If
      If bStopHit = True Then
        ' The level is rounded to the tick size here, matching the value CalculateExit stores.
        fLevel = RoundLevel(fLevel, oDP.TickSize)
      Else
        fLevel = GetContingencyLevel(lSigEnt, bLong, mnUnit, _
                                     ParameterValue(6), _
                                     fEntryPoint, _
                                     CInt(ParameterValue(1)), _
                                     False, _
                                     oDP)
      End If

      ' The line runs flat from the signal entry to the signal exit at the one fixed level.
      oPlot.PlotPriceLine(lSigEnt, fLevel, lSigExit, fLevel, manLineColor(0), LineStyle(0), LineWidth(0))
      ' The next search starts from this trade's exit bar, so trades are walked in order until
      ' GetNextTrade returns False.
      bActual = oSignals.GetNextTrade(lSigExit, lSigEnt, lSigExit, lActualEnt, lActualExit, fEntryPoint, bLong)
    End While

PlotExit:
    Exit Sub

  End Sub

  ''' <summary>
  ''' Reports the same percent that CalculateExit uses. A scale outside 1 to 3 yields an empty
  ''' string.
  ''' </summary>
  Public Overrides ReadOnly Property Summary() As String
    Get
      Dim sSummary As String
      Dim tRatioLoss As Single

      sSummary = ""
      Select Case ParameterValue(4)
        Case 1
          tRatioLoss = 0.26 + (ParameterValue(5) * 0.12)
          sSummary = "Target stop set at the  " & Format(100 * tRatioLoss) & "" & "% Fibonacci Level."
        Case 2
          tRatioLoss = 0.16 + (ParameterValue(5) * 0.17)
          sSummary = "Target stop set at the  " & Format(100 * tRatioLoss) & "" & "% Tirone Level."
        Case 3
          tRatioLoss = IIf(ParameterValue(5) = 1, 1, 1.14 + (ParameterValue(5) * 0.12))
          sSummary = "Target stop set at the  " & Format(100 * tRatioLoss) & "" & "% Fibonacci Extension Level."
      End Select

      Summary = sSummary

    End Get
  End Property

End Class
