' Computes a loss stop placed opposite a pivot-projected target, a chosen ratio of the
' entry-to-target distance away from entry. CalculateExit and Plot share the same steps: map scale
' and step (or a raw percent) to a target percent and get per-bar target arrays from
' CalculatePivotTarget. Each reads the target at the entry bar and mirrors it through the entry
' price, scaled by the ratio. When no target lies beyond entry, a contingency level is used.
' CalculateExit then finds the first bar that breaches the level; Summary reports only the ratio.
Imports CallaRo

Public Class CStopRatioLoss
  Inherits CStopBase

  ''' <summary>
  ''' Parameters as the methods read them: 0-5 as in CPredictedTarget (scale 0 takes the target
  ''' percent from parameter 8), 6 the ratio, 7 the contingency level in the stop's unit.
  ''' </summary>
  Public Sub New()
    ' Units are ATR and the default entry is the trade point; the second flag differs from the
    ' target stop's constructor.
    InitializeStop(False, True, enuPriceUnit.enuPriceUnitATR, False, True, False, INorriVo.enuEntryCalcOptions.ecoTradePoint, False)
    InitializeDescription("Ratio Loss Stop", "Ratio Loss Stop", "Signals an exit when price falls the chosen ratio of the distance to the predicted target away from entry.", "RL")
    InitializeDisplaySettings(1, Nothing, New System.Drawing.Color() {System.Drawing.Color.Red}, New enuLineStyle(0) {}, Nothing)
    ' Parameter 8 is used only when the scale is 0. Its default of 50 matches the 50 percent that
    ' scale 1 at level 2 gives.
    InitializeParameters(9, New String() {"Sensitivity", "ATR Periods", "Cycles", "All Cycles", "Target Scale", "Target Level", "Ratio", "Contingency Level", "Target Percent"}, _
      New enuParamType() {enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeBoolean, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat}, _
      New Single() {2, 14, 3, 0, 1, 2, 1, 2, 50})
    ' The arrays align by index with the nine parameters; the scale range starts at 0 here so the
    ' raw-percent mode can be chosen.
    InitializeOptimization(New Single() {1, 6, 1, -1, 0, 1, 0.5F, 1, 25}, New Single() {4, 22, 6, 0, 3, 5, 3, 4, 150}, New Single() {0.5F, 4, 1, 1, 1, 1, 0.5F, 0.5F, 25}, New Boolean() {True, True, True, False, False, True, True, True, False})
  End Sub

  Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, _
                ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, _
            ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, _
            ByRef tExitInfo As INorriVo.TypeExitInfo)

    'Ratio Loss Floating Target stop
    'Description: Ratio Loss that is stepped  off a Trailing target stop .

    Dim fLoss As Single
    Dim bStopHit As Boolean
    Dim lLoop As Integer

    Dim pArray() As Single
    Dim pArray1() As Single
    Dim fLoss1 As Single
    Dim fRatio As Single
    Dim fTargetPercent As Single

    fRatio = ParameterValue(6)

    ' Bar 0 is refused because some entry options read bar lEntryRec - 1, and a non-positive ATR
    ' period disables the stop.
    If lEntryRec <= 0 Then Exit Sub
    If lEntryRec >= oDP.NumRec Then Exit Sub
    If ParameterValue(1) <= 0 Then Exit Sub

    Select Case mnEntryCalcOption
      ' High/low mode takes the prior bar's low for a long and its high for a short, the opposite
      ' extremes from the target stop.
      Case INorriVo.enuEntryCalcOptions.ecoHighLowPoint
        If bLong = True Then
          fEntryValue = oDP.Low(lEntryRec - 1)
        Else
          fEntryValue = oDP.High(lEntryRec - 1)
        End If
      Case INorriVo.enuEntryCalcOptions.ecoClosePoint
        fEntryValue = oDP.Close(lEntryRec - 1)
      Case INorriVo.enuEntryCalcOptions.ecoOpenPoint
        fEntryValue = oDP.Open(lEntryRec)
      Case INorriVo.enuEntryCalcOptions.ecoTradeOrLimitPoint
      Case INorriVo.enuEntryCalcOptions.ecoTradePoint

    End Select

    Select Case ParameterValue(4)
      Case 0
        ' Dividing by 100 here is undone by the 100 * fTargetPercent below, so parameter 8 reaches
        ' CalculatePivotTarget unchanged (50 stays 50).
        fTargetPercent = ParameterValue(8) / 100
      Case 1
        fTargetPercent = 0.26 + (ParameterValue(5) * 0.12)
      Case 2
        fTargetPercent = 0.16 + (ParameterValue(5) * 0.17)
      Case 3
        fTargetPercent = IIf(ParameterValue(5) = 1, 1, 1.14 + (ParameterValue(5) * 0.12))
    End Select

    ' Set before the pivot call, so a failed call leaves the stop active with no level written.
    tExitInfo.bActive = True

    ' Same call as the target stop. A long passes False, the array Plot also uses for longs, and a
    ' nonzero parameter 3 passes True.
    If CalculatePivotTarget(ParameterValue(0), CInt(ParameterValue(1)), CInt(ParameterValue(2)), Not (CBool(ParameterValue(3) = 0)), 100 * fTargetPercent, oDP, Not (bLong), pArray1, Nothing) = False Then Exit Sub

    fLoss1 = pArray1(lEntryRec)


    ' The target is rounded to ticks before it is tested and before it is used in the ratio
    ' formula.
    fLoss = RoundLevel(fLoss1, oDP.TickSize)

    ' The target must be positive and beyond entry on the profit side before it can be mirrored
    ' into a loss level.
    If bLong = True Then
      bStopHit = fLoss > 0 And fLoss > fEntryValue
    Else
      bStopHit = fLoss > 0 And fLoss < fEntryValue
    End If

    If bStopHit = True Then
      ' Mirrors the target through entry, scaled by the ratio: entry 100, target 110, ratio 1
      ' gives 200 - 110 = 90; ratio 2 gives 300 - 220 = 80. For a short, target 90 gives 110.
      tExitInfo.fCurrentLossLevel = RoundLevel(((fRatio + 1) * fEntryValue) - (fRatio * fLoss), oDP.TickSize)
    Else
      ' Fallback when no usable target exists: parameter 7 in the stop's unit from the entry,
      ' passing True where the target stop passes False.
      tExitInfo.fCurrentLossLevel = GetContingencyLevel(lEntryRec, bLong, _
                                                        mnUnit, _
                                                        ParameterValue(7), _
                                                        fEntryValue, _
                                                        CInt(ParameterValue(1)), _
                                                        True, _
                                                        oDP)
    End If

    'Update all exit info items needed for stops
    tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel

    'Check to see if stop has been hit
    If bLong = True Then
      ' A long is stopped when the low (or only the close, with mbUseClosePrice) falls to the
      ' level.
      If mbUseClosePrice = True Then
        pArray = oDP.ArrClose
      Else
        pArray = oDP.ArrLow
      End If
      ' The scan is bounded by the exit bar already in tExitInfo, so this stop can only move the
      ' exit earlier, to the first bar breaching the level.
      For lLoop = lEntryRec To tExitInfo.nExitBar
        If pArray(lLoop) <= tExitInfo.fCurrentLossLevel Then
          tExitInfo.nExitBar = lLoop
          tExitInfo.nSigExit = enuStops.enuStopFixedLoss
          Exit Sub
        End If
      Next lLoop
    Else
      If mbUseClosePrice = True Then
        pArray = oDP.ArrClose
      Else
        ' A short is stopped when the high (or close) rises to the level.
        pArray = oDP.ArrHigh
      End If
      For lLoop = lEntryRec To tExitInfo.nExitBar
        If pArray(lLoop) >= tExitInfo.fCurrentLossLevel Then
          tExitInfo.nExitBar = lLoop
          tExitInfo.nSigExit = enuStops.enuStopFixedLoss
          Exit For
        End If
      Next lLoop
    End If

  End Sub

  ''' <summary>
  ''' Draws each trade's loss level as a flat line, rebuilt with the same rounding and ratio steps
  ''' as CalculateExit.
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
    Dim fRatio As Single

    fRatio = ParameterValue(6)

    If oDP.NumRec <= 0 Then Exit Sub
    If ParameterValue(1) <= 0 Then Exit Sub

    Select Case ParameterValue(4)
      Case 0
        fTargetPercent = ParameterValue(8) / 100
      Case 1
        fTargetPercent = 0.26 + (ParameterValue(5) * 0.12)
      Case 2
        fTargetPercent = 0.16 + (ParameterValue(5) * 0.17)
      Case 3
        fTargetPercent = IIf(ParameterValue(5) = 1, 1, 1.14 + (ParameterValue(5) * 0.12))
    End Select

    ' Long and short target arrays are built once; a failure of either call ends plotting before
    ' any line is drawn.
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

    ' A zero signal entry from the first lookup means there are no trades to plot.
    If lSigEnt = 0 Then GoTo PlotExit

    While bActual = True
      Select Case mnEntryCalcOption
        Case INorriVo.enuEntryCalcOptions.ecoHighLowPoint
          If bLong = True Then
            fEntryPoint = oDP.Low(lSigEnt - 1)
          Else
            fEntryPoint = oDP.High(lSigEnt - 1)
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

        ' The target is rounded before the profit-side test, as in CalculateExit, and then rounded
        ' again after the ratio is applied.
        fLevel = RoundLevel(pArray1(lSigEnt), oDP.TickSize)
        bStopHit = fLevel > 0 And fLevel > fEntryPoint
      Else
        fLevel = RoundLevel(pArray2(lSigEnt), oDP.TickSize)
        bStopHit = fLevel > 0 And fLevel < fEntryPoint
      End If
      If bStopHit = True Then
        ' Same mirror as CalculateExit: entry 50, target 54, ratio 0.5 gives 1.5 * 50 - 0.5 * 54 =
        ' 48.
        fLevel = RoundLevel(((fRatio + 1) * fEntryPoint) - (fRatio * fLevel), oDP.TickSize)
      Else
        fLevel = GetContingencyLevel(lSigEnt, bLong, mnUnit, _
                                     ParameterValue(7), _
                                     fEntryPoint, _
                                     CInt(ParameterValue(1)), _
                                     True, _
                                     oDP)
      End If
      oPlot.PlotPriceLine(lSigEnt, fLevel, lSigExit, fLevel, manLineColor(0), LineStyle(0), LineWidth(0))
      ' The search resumes from this trade's exit bar, so trades are drawn in sequence until
      ' GetNextTrade reports no more.
      bActual = oSignals.GetNextTrade(lSigExit, lSigEnt, lSigExit, lActualEnt, lActualExit, fEntryPoint, bLong)
    End While

PlotExit:
    Exit Sub

  End Sub

  ''' <summary>
  ''' Only the ratio is reported; the target scale and percent that set the distance are not shown.
  ''' </summary>
  Public Overrides ReadOnly Property Summary() As String
    Get
      Dim sSummary As String
      Dim tRatioLoss As Single

      sSummary = ""

      tRatioLoss = ParameterValue(6)


      ' A ratio of 1.5 reads as "Ratio of 1.5 : 1", the loss distance relative to the target
      ' distance.
      sSummary = "Ratio Loss Stop with a Ratio of " & Format(tRatioLoss) & " : 1"

      Summary = sSummary

    End Get
  End Property

End Class
