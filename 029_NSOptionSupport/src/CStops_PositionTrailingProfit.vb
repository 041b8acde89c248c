' Trailing exit for a group of positions (option legs included), measured in position value rather
' than in the price of one contract. CalculateExit and Plot both copy a trade's positions into a
' list and hand it to CalculateExitEx. CalculateExitEx turns a gain threshold and a cushion below
' the best position value into price levels of the charted series bar by bar. It arms once price
' reaches the threshold and exits when price crosses the trailing level. CalculateOffset turns
' parameters into value amounts by unit, and CalculateParamFromOffset reverses that so
' CalculateThreshold and CalculateParam can back-solve parameters from a stop price.
Option Strict On
Imports System.Drawing
Imports CallaRo
Imports CallaRo.CStopBase
Imports PelviLix

Public Class CStops_PositionTrailingProfit
  Inherits CallaRo.CStopBase

  Public Sub New()
    Dim sDesc As String = modLocalize.TL("Signals an exit when price moves to the gain side a specified threshold, and then moves to the loss side of a cushion relative to the greatest gain achieved based on position value.")

    Dim clrDefault() As Color = {Color.Purple, Color.DarkGray}
    Dim nDefButtonLS() As enuLineStyle = {enuLineStyle.Solid, enuLineStyle.Dash}

    'parameter definition
    Dim marrParamName() As String = {"Threshold", "Cushion", "ATR Periods", "Time Limit"}
    Dim marrParamType() As enuParamType = {enuParamType.RealValue, enuParamType.RealValue, enuParamType.Integer, enuParamType.Integer}
    ' Defaults in parameter order are threshold 50 and cushion 25 in the current unit, 14 ATR
    ' periods, and a time limit of 0, which CalculateExitEx treats as no limit; the code reads
    ' them back as mafParamValue(0) to (3).
    Dim marrParamValue() As Single = {50, 25, 14, 0}
    ' Optimization ranges per parameter: threshold and cushion run 10 to 100 in steps of 10, ATR
    ' periods 6 to 22 in steps of 4, and the time limit 0 to 10 in steps of 1.
    Dim marrIncreaseFromValue() As Single = {10, 10, 6, 0}
    Dim marrIncreaseToValue() As Single = {100, 100, 22, 10}
    Dim marrIncreaseByValue() As Single = {10, 10, 4, 1}
    Dim marrIncIsMultiplied() As Boolean = {True, True, True, False}
    ' Spin limits match the optimization end points except at the low end, where threshold and
    ' cushion can be set down to 1.
    Dim marrMinSpinValue() As Single = {1, 1, 6, 0}
    Dim marrMaxSpinValue() As Single = {100, 100, 22, 10}
    Dim marrIncrementValue() As Boolean = {True, True, False, False}

    'Initialization methods
    InitializeStop(False, True, enuPriceUnit.Percent, True, True, True, enuEntryCalcOptions.PositionValue, True)
    InitializeDescription("Position Trailing Profit Stop", "Position Trailing Profit", sDesc, "PTP")
    InitializeDisplaySettings(clrDefault.Length, Nothing, clrDefault, nDefButtonLS, Nothing, Nothing)
    InitializeParameters(marrParamName.Length, marrParamName, marrParamType, marrParamValue)
    InitializeParameterDisplaySettings(marrMinSpinValue, marrMaxSpinValue, Nothing, Nothing, Nothing, Nothing)
    InitializeOptimization(marrIncreaseFromValue, marrIncreaseToValue, marrIncreaseByValue, marrIncIsMultiplied)
  End Sub

  ''' <summary>
  ''' Only the unit changes the wording; any unit not listed leaves both numbers without a unit
  ''' word.
  ''' </summary>
  Public Overrides ReadOnly Property Summary() As String
    Get
      Select Case mnUnit
        Case enuPriceUnit.Pts
          Return "Position Trailing Profit Stop with a threshold of " & mafParamValue(0).ToString() & " points, and a stop of " & mafParamValue(1).ToString() & " points."
        Case enuPriceUnit.Percent
          Return "Position Trailing Profit Stop with a threshold of " & mafParamValue(0).ToString() & " percent, and a stop of " & mafParamValue(1).ToString() & " percent."
        Case enuPriceUnit.ATR
          Return "Position Trailing Profit Stop with a threshold of " & mafParamValue(0).ToString() & " ATR, and a stop of " & mafParamValue(1).ToString() & " ATR."
        Case enuPriceUnit.PIP
          Return "Position Trailing Profit Stop with a threshold of " & mafParamValue(0).ToString() & " PIP, and a stop of " & mafParamValue(1).ToString() & " PIP."
        Case Else
          Return "Position Trailing Profit Stop with a threshold of " & mafParamValue(0).ToString() & ", and a stop of " & mafParamValue(1).ToString() & "."
      End Select
    End Get
  End Property

  Public Overrides ReadOnly Property PositionBased() As Boolean
    Get
      Return True
    End Get
  End Property

  ''' <summary>
  ''' Only index 0, the threshold, is reported as adjustable; cushion, ATR periods and time limit
  ''' are not.
  ''' </summary>
  Default Public Overrides ReadOnly Property ParamAdjustable(nParamIndex As Integer) As Boolean
    Get
      Return nParamIndex = 0
    End Get
  End Property

  ''' <summary>
  ''' Runs CalculateExitEx for one trade. A Nothing array stays Nothing, which makes CalculateExitEx
  ''' return at once. The stop-level buffer is scratch and is dropped afterwards, so only tExitInfo
  ''' carries results back.
  ''' </summary>
  Public Overrides Sub CalculateExit(bLong As Boolean, oDP As CNSDPBase, oIndicators As CIndicatorLibBase,
                                     lEntryRec As Integer, fEntryValue As Single, bCloseThruStop As Boolean,
                                     anLongAdvisor() As Short, anShortAdvisor() As Short, aoPositions() As CPositionInfo,
                                     ByRef tExitInfo As TypeExitInfo)
    Dim afStopLevels() As Single = New Single(oDP.NumRec - 1) {}
    Dim colPositions As List(Of CPositionInfo) = Nothing
    If Not aoPositions Is Nothing Then
      colPositions = New List(Of CPositionInfo)
      For Each oPosition In aoPositions
        colPositions.Add(oPosition)
      Next
    End If
    CalculateExitEx(bLong, oDP, oIndicators, lEntryRec, fEntryValue, bCloseThruStop, anLongAdvisor, anShortAdvisor,
                    colPositions, tExitInfo, afStopLevels)
  End Sub

  ''' <summary>
  ''' Replays every trade from oSignals and reruns the stop for each one, collecting all segments
  ''' into shared point buffers that are drawn in a single call at the end.
  ''' </summary>
  Public Overrides Sub Plot(oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase,
                            oPlot As CSystemPlotBase, anLongAdvisor() As Short, anShortAdvisor() As Short)
    Dim afStopLevels() As Single = New Single(oDP.NumRec - 1) {}
    Dim afXPoints()() As Single, afYPoints()() As Single
    Dim lRecordCount As Integer
    Dim anSegmentCounts() As Integer
    Dim anPixelXPositions() As Short

    'initialize loop variables
    Dim aoPositions() As CPositionInfo
    Dim lEntry As Integer, lSignal As Integer, lExit As Integer, lExitIndex As Integer, bDirection As Boolean
    Dim fEntryPrice As Single

    'Loop to retrieve data on position trades
    Dim bSucceeded As Boolean = oSignals.GetNextTrade(0, lEntry, lExit, lExitIndex, lSignal, fEntryPrice, bDirection, aoPositions)
    ' The walk ends on a failed lookup or on an entry bar that is not positive; each later lookup
    ' resumes from the previous trade's lExitIndex.
    While bSucceeded And lEntry > 0
      'initialize variables
      Dim tExitInfo As New TypeExitInfo()
      ' Seeding nExitBar with the trade's recorded exit makes CalculateExitEx stop its loop at
      ' that trade's end.
      tExitInfo.nExitBar = lExit
      Dim colPositions As List(Of CPositionInfo) = Nothing
      If Not aoPositions Is Nothing Then
        colPositions = New List(Of CPositionInfo)
        For Each oPosition In aoPositions
          colPositions.Add(oPosition)
        Next
      End If

      ' Close-through-stop is forced off here, so plotted hits test highs and lows. afStopLevels
      ' is shared across trades, and each call writes only the bars it walks.
      CalculateExitEx(bDirection, oDP, oIndicators, lEntry, fEntryPrice, False, anLongAdvisor, anShortAdvisor,
                      colPositions, tExitInfo, afStopLevels)

      'if active is still 0, it means bActive has never been set to true
      If tExitInfo.nActiveBar = 0 Then tExitInfo.nActiveBar = lExit
      'two separate lines, one for expanding stop, one for declining
      'plot stop levels from position entry to activation bar
      PlotPolyLine(lEntry, tExitInfo.nActiveBar, afStopLevels, 1, afXPoints, afYPoints, anSegmentCounts, anPixelXPositions, lRecordCount)
      'plot stop levels from activation bar to exit bar
      PlotPolyLine(tExitInfo.nActiveBar, lExit, afStopLevels, 0, afXPoints, afYPoints, anSegmentCounts, anPixelXPositions, lRecordCount)

      bSucceeded = oSignals.GetNextTrade(lExitIndex, lEntry, lExit, lExitIndex, lSignal, fEntryPrice, bDirection, aoPositions)
    End While

    'output results
    PlotPriceMultiPolyLine(oPlot, 0, oDP.NumRec - 1, afXPoints, afYPoints, anSegmentCounts, anPixelXPositions, lRecordCount, manLineColor, manLineStyle, manLineWidth)
  End Sub

  ''' <summary>
  ''' Keeps two levels in tExitInfo. fCurrentLossLevel is tested on the current bar, and
  ''' fNextLossLevel is computed at that bar's close for use on the following bar. It fills
  ''' afStopLevels for each bar walked. On a hit it sets nExitBar, nSigExit and bDirection. A failed
  ''' price conversion or reaching the first option expiration ends it early, leaving tExitInfo as
  ''' far as it got.
  ''' </summary>
  Private Sub CalculateExitEx(bLong As Boolean, oDP As CNSDPBase, oIndicators As CIndicatorLibBase,
                              lEntryRec As Integer, fEntryValue As Single, bCloseThruStop As Boolean,
                              anLongAdvisor() As Short, anShortAdvisor() As Short,
                              colPositions As List(Of CPositionInfo), ByRef tExitInfo As TypeExitInfo,
                              ByRef afStopLevels() As Single)
    ' No positions, an entry on bar 0, a negative close before entry, or ATR units with no ATR
    ' periods all leave tExitInfo as the caller passed it.
    If colPositions Is Nothing OrElse colPositions.Count <= 0 Then Exit Sub
    If lEntryRec <= 0 Then Exit Sub
    If oDP Is Nothing OrElse oDP.Close(lEntryRec - 1) < 0 Then Exit Sub
    ' ATR periods are read from index 2 here because index 0 and 1 hold threshold and cushion.
    If mafParamValue(2) <= 0 AndAlso mnUnit = enuPriceUnit.ATR Then Exit Sub

    'initialize variables
    tExitInfo.bActive = mbActive
    ' When the base-class flag starts the stop armed, the threshold conversions below are skipped
    ' and activation is dated at the entry bar.
    If mbActive Then tExitInfo.nActiveBar = lEntryRec

    'Loop variables
    Dim afHigh() As Single
    Dim afLow() As Single
    Dim afHighStop() As Single
    Dim afLowStop() As Single
    Dim dPositionValueAtEntry As Double
    Dim fOffsetAbove As Single
    Dim fOffsetBelow As Single
    Dim fThreshold As Single
    Dim fNextLossLevelReference As Single
    Dim fCurrentLossLevel As Single
    Dim fTestValues As Single
    Dim bLongDirection As Boolean

    'calculate max bar to consider, input is bar, not number of bars to the side
    'if a time limit is specified, take the earlier of the exit bar or the max bar
    Dim lMaxBar As Integer
    ' The limit is added as a bar count and the loop bound is inclusive. Example: with entry 100
    ' and limit 5, an exit bar of 120 gives lMaxBar 105, while an exit bar of 103 keeps 103.
    If mafParamValue(3) > 0 Then
      If lEntryRec + mafParamValue(3) < tExitInfo.nExitBar Then
        lMaxBar = lEntryRec + CInt(mafParamValue(3))
      Else
        lMaxBar = tExitInfo.nExitBar
      End If
    Else
      lMaxBar = tExitInfo.nExitBar
    End If

    'determine values to use based on close thru stops
    If bCloseThruStop Then
      ' With close-through-stop both hit tests use closes; otherwise a long tests lows and a short
      ' tests highs.
      afHighStop = oDP.ArrClose()
      afLowStop = oDP.ArrClose()
    Else
      afHighStop = oDP.ArrHigh()
      afLowStop = oDP.ArrLow()
    End If

    'determine values to use based on the close price setting
    If mbUseClosePrice Then
      ' These arrays drive only threshold activation, separately from the stop-hit arrays above.
      afHigh = oDP.ArrClose()
      afLow = oDP.ArrClose()
    Else
      afHigh = oDP.ArrHigh()
      afLow = oDP.ArrLow()
    End If

    'determine min expiration occurring in future
    Dim dFirstExpiration As Date = oDP.Date(oDP.NumRec - 1).AddDays(1)
    For i As Integer = 0 To colPositions.Count - 1
      If colPositions(i).SymbolType = enuSymbolType.OptionType AndAlso colPositions(i).Contract.ExpirationDate < dFirstExpiration Then
        dFirstExpiration = colPositions(i).Contract.ExpirationDate
      End If
    Next

    ' Everything here is in position value. Example in Percent units: margin 2000, threshold 50
    ' and cushion 25 give offsets 1000 and 500. With an entry value of 3000, the threshold value
    ' is 4000 and the first stop reference is 2500.
    dPositionValueAtEntry = CTradeStats.PositionValueAtEntry(colPositions)
    fOffsetBelow = CalculateOffset(colPositions, oDP, lEntryRec, mafParamValue(1))
    fThreshold = CSng(dPositionValueAtEntry + CalculateOffset(colPositions, oDP, lEntryRec, mafParamValue(0)))
    fOffsetAbove = CSng(dPositionValueAtEntry - fOffsetBelow)
    ' A reference within 0.001 of zero is pushed out to 0.001 with its sign kept, and an exact
    ' zero goes positive; for example, -0.0004 becomes -0.001.
    If Math.Abs(fOffsetAbove) <= 0.001F Then
      fOffsetAbove = 0.001F * TIIf(fOffsetAbove < 0, -1.0F, 1.0F)
    End If
    fNextLossLevelReference = fOffsetAbove

    'convert the threshold and the stop position values to prices
    If Not tExitInfo.bActive Then
      ' Prices the threshold at the bar before entry using its close. bLongDirection is only
      ' passed to these conversions before use, so the direction for activation and hit tests
      ' comes from them, not from bLong.
      If Not PositionValueToPrice(fThreshold, colPositions, oDP, lEntryRec - 1, oDP.Close(lEntryRec - 1), True, fTestValues, bLongDirection) Then
        Exit Sub
      Else
        tExitInfo.fThreshold = CStopBase.RoundLevel(fTestValues, oDP.TickSize)
      End If
    End If
    ' When entry falls on the final record, that bar's own close prices the initial stop;
    ' otherwise the bar before entry does, as for the threshold.
    If lEntryRec = oDP.NumRec - 1 Then
      If Not PositionValueToPrice(fNextLossLevelReference, colPositions, oDP, lEntryRec, oDP.Close(lEntryRec), True, fCurrentLossLevel, bLongDirection) Then
        Exit Sub
      End If
    Else
      If Not PositionValueToPrice(fNextLossLevelReference, colPositions, oDP, lEntryRec - 1, oDP.Close(lEntryRec - 1), True, fCurrentLossLevel, bLongDirection) Then
        Exit Sub
      End If
    End If
    tExitInfo.fCurrentLossLevel = CStopBase.RoundLevel(fCurrentLossLevel, oDP.TickSize)
    ' Setting next equal to current makes the first loop pass copy the initial level unchanged.
    tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel

    'loop thru all bars from entry to exit calc orders
    For lIndex As Integer = lEntryRec To lMaxBar
      'stop if past the first expiration date
      If oDP.Date(lIndex) >= dFirstExpiration Then Exit Sub
      ' Each bar is tested against the level computed from the previous bar's close, so a bar's
      ' own prices never move the level it is tested against.
      tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel
      afStopLevels(lIndex) = tExitInfo.fCurrentLossLevel

      'if active, was the stop hit?  Else, was the threshold reached?
      If tExitInfo.bActive Then
        ' A hit records the exit bar, the stop type and the direction, then leaves the loop; if no
        ' bar hits, nExitBar keeps the value it came in with.
        If (bLongDirection AndAlso afLowStop(lIndex) <= tExitInfo.fCurrentLossLevel) OrElse
           (Not bLongDirection AndAlso afHighStop(lIndex) >= tExitInfo.fCurrentLossLevel) Then
          tExitInfo.nExitBar = lIndex
          tExitInfo.nSigExit = enuStops.PositionTrailingProfit
          tExitInfo.bDirection = bLongDirection
          Exit For
        End If
      Else
        If Not tExitInfo.bActive Then
          ' Activation here affects hit testing only from the next bar, since this pass already
          ' took the branch that skips the hit test.
          tExitInfo.bActive = (bLongDirection AndAlso afHigh(lIndex) >= tExitInfo.fThreshold) OrElse
            (Not bLongDirection AndAlso afLow(lIndex) <= tExitInfo.fThreshold)
          If tExitInfo.bActive Then tExitInfo.nActiveBar = lIndex
        End If
      End If

      'Calculate the next stop level based on whether its still before activation (fThreshold) or after
      dPositionValueAtEntry = CTradeStats.PositionValue(colPositions, oDP, lIndex)
      ' The reference only ratchets upward from the position value at this bar. Example with a
      ' cushion of 500: values of 3000, 3600 and 3300 give references of 2500, 3100 and 3100.
      fOffsetAbove = CSng(dPositionValueAtEntry - fOffsetBelow)
      If fOffsetAbove > fNextLossLevelReference Then fNextLossLevelReference = fOffsetAbove
      If Not tExitInfo.bActive Then
        ' Until the stop is armed, the threshold price is recomputed from each bar's close, so it
        ' can move while the target value stays fixed.
        If Not PositionValueToPrice(fThreshold, colPositions, oDP, lIndex, oDP.Close(lIndex), True, fTestValues, bLongDirection) Then
          Exit Sub
        Else
          tExitInfo.fThreshold = CStopBase.RoundLevel(fTestValues, oDP.TickSize)
        End If
      End If
      If Not PositionValueToPrice(fNextLossLevelReference, colPositions, oDP, lIndex, oDP.Close(lIndex), True, fCurrentLossLevel, bLongDirection) Then
        Exit Sub
      End If
      ' This level is applied to the next bar at the top of the loop.
      tExitInfo.fNextLossLevel = CStopBase.RoundLevel(fCurrentLossLevel, oDP.TickSize)
    Next
  End Sub

  ''' <summary>
  ''' Back-solves the threshold from a stop price. It values the positions on lEndRec's date given
  ''' fStopLevel, takes the gain over entry value as the offset, and converts that into parameter 0.
  ''' Example in points: entry value 3000 and value at the stop 4000 give a threshold of 1000.
  ''' </summary>
  Public Overrides Sub CalculateThreshold(fEntryValue As Single, ByRef fStopLevel As Single, oDP As CNSDPBase,
                                          oIndicators As CIndicatorLibBase, lEntryRec As Integer, lEndRec As Integer, bLong As Boolean,
                                          aoPositions() As CPositionInfo)
    If aoPositions Is Nothing Then Exit Sub
    Dim colPositions As New List(Of CPositionInfo)
    For Each oPosition In aoPositions
      colPositions.Add(oPosition)
    Next
    Dim dPositionValueAtExit As Double = CTradeStats.PositionValue(colPositions, oDP, oDP.Date(lEndRec), oDP.Date(lEndRec), fStopLevel)
    Dim fOffset As Single = CSng(dPositionValueAtExit - CTradeStats.PositionValueAtEntry(colPositions))
    mafParamValue(0) = CalculateParamFromOffset(colPositions, oDP, lEntryRec, fOffset)
  End Sub

  ''' <summary>
  ''' Back-solves the cushion on the loss side: entry value minus the value at fStopLevel. Example
  ''' in Percent units: entry 3000, value at the stop 2500 and margin 2000 give a cushion of 25.
  ''' </summary>
  Public Overrides Sub CalculateParam(fEntryValue As Single, ByRef fStopLevel As Single, oDP As CNSDPBase,
                                      oIndicators As CIndicatorLibBase, lEntryRec As Integer, lEndRec As Integer, bLong As Boolean,
                                      aoPositions() As CPositionInfo)
    If lEntryRec <= 0 Then Exit Sub
    If aoPositions Is Nothing Then Exit Sub
    Dim colPositions As New List(Of CPositionInfo)
    For Each oPosition In aoPositions
      colPositions.Add(oPosition)
    Next
    Dim dPositionValueAtExit As Double = CTradeStats.PositionValue(colPositions, oDP, oDP.Date(lEndRec), oDP.Date(lEndRec), fStopLevel)
    Dim fOffset As Single = CSng(CTradeStats.PositionValueAtEntry(colPositions) - dPositionValueAtExit)
    ' The helper falls back to index 0, so index 0 holds the cushion while it runs.
    Dim fSavedThreshold As Single = mafParamValue(0)
    mafParamValue(0) = mafParamValue(1)
    mafParamValue(1) = CalculateParamFromOffset(colPositions, oDP, lEntryRec, fOffset)
    mafParamValue(0) = fSavedThreshold
  End Sub

  ''' <summary>
  ''' Turns a parameter into a position-value amount. Percent takes that share of the margin (margin
  ''' 2000 and 25 give 500). ATR multiplies by the ATR on the bar before entry over parameter 2
  ''' periods. PIP scales by pip size only for forex. Any unit not listed returns 0.
  ''' </summary>
  Private Function CalculateOffset(colPositions As List(Of CPositionInfo), oDP As CNSDPBase,
                                   lEntryRec As Integer, ByVal fParamValue As Single) As Single
    Select Case mnUnit
      Case enuPriceUnit.Percent
        Return CSng((CTradeStats.Margin(colPositions, 1) * fParamValue * 0.01))
      Case enuPriceUnit.Pts
        Return fParamValue
      Case enuPriceUnit.ATR
        Dim fATRValue As Single = CSng(oDP.ATREx(lEntryRec - 1, CInt(mafParamValue(2))))
        Return CSng(fATRValue * fParamValue)
      Case enuPriceUnit.PIP
        If oDP.SymbolType = enuSymbolType.Forex Then
          Return CSng(oDP.ProfitData.Pip * fParamValue)
        Else
          Return fParamValue
        End If
      Case enuPriceUnit.NA
        Return 0
    End Select
  End Function

  ''' <summary>
  ''' Inverse of CalculateOffset; example in ATR units: an offset of 6 with an ATR of 2 gives 3. A
  ''' zero margin, or an ATR that is not above zero and below 1E+38, returns the current parameter 0
  ''' rather than dividing.
  ''' </summary>
  Private Function CalculateParamFromOffset(colPositions As List(Of CPositionInfo), oDP As CNSDPBase, lEntryRec As Integer, ByVal fOffset As Single) As Single
    Select Case mnUnit
      Case enuPriceUnit.Percent
        Dim dMargin As Double = CTradeStats.Margin(colPositions, 1)
        If dMargin <> 0 Then
          Return CSng(fOffset * 100 / dMargin)
        Else
          Return mafParamValue(0)
        End If
      Case enuPriceUnit.Pts
        Return fOffset
      Case enuPriceUnit.ATR
        Dim fATRValue As Single = CSng(oDP.ATREx(lEntryRec - 1, CInt(mafParamValue(2))))
        If fATRValue > -1.0E+38 And fATRValue < 1.0E+38 And fATRValue > 0 Then
          Return fOffset / fATRValue
        Else
          Return mafParamValue(0)
        End If
      Case enuPriceUnit.PIP
        If oDP.SymbolType = enuSymbolType.Forex Then
          Return fOffset / CSng(oDP.ProfitData.Pip)
        Else
          Return fOffset
        End If
      Case enuPriceUnit.NA
        Return 0
    End Select
  End Function

End Class
