' Trailing exit for a group of positions, measured in position value and armed from the entry bar,
' with no threshold. CalculateExit and Plot copy a trade's positions into a list and call
' CalculateExitEx. CalculateExitEx turns a cushion below the best position value so far into a
' price of the charted series on each bar and exits when price crosses it. CalculateOffset turns
' the cushion into a value amount by unit, and CalculateParamFromOffset reverses that for
' CalculateParam. Parameters sit in mafParamValue as 0 cushion, 1 ATR periods and 2 time limit.
Option Strict On
Imports System.Drawing
Imports CallaRo
Imports CallaRo.CStopBase
Imports PelviLix

Public Class CStops_SimplePositionTrailingProfit
  Inherits CallaRo.CStopBase

  Public Sub New()
    Dim sDesc As String = modLocalize.TL("Signals an exit when price moves to the loss side of a cushion relative to the greatest gain achieved based on position value.")

    Dim clrDefault() As Color = {Color.Purple}
    ' A single display line, whose style is left at the enum's default value.
    Dim nDefButtonLS(0) As enuLineStyle

    'parameter definition
    Dim marrParamName() As String = {"Cushion", "ATR Periods", "Time Limit"}
    Dim marrParamType() As enuParamType = {enuParamType.RealValue, enuParamType.Integer, enuParamType.Integer}
    ' Defaults are a cushion of 25 in the current unit, 14 ATR periods, and a time limit of 0,
    ' which CalculateExitEx treats as no limit.
    Dim marrParamValue() As Single = {25, 14, 0}
    ' Optimization ranges: cushion 10 to 100 in steps of 10, ATR periods 6 to 22 in steps of 4,
    ' time limit 0 to 10 in steps of 1.
    Dim marrIncreaseFromValue() As Single = {10, 6, 0}
    Dim marrIncreaseToValue() As Single = {100, 22, 10}
    Dim marrIncreaseByValue() As Single = {10, 4, 1}
    Dim marrIncIsMultiplied() As Boolean = {True, True, False}
    ' The cushion can be set down to 1 in the spinner, below its optimization start of 10.
    Dim marrMinSpinValue() As Single = {1, 6, 0}
    Dim marrMaxSpinValue() As Single = {100, 22, 10}
    Dim marrIncrementValue() As Boolean = {True, False, False}

    'Initialization methods
    InitializeStop(False, True, enuPriceUnit.Percent, True, True, True, enuEntryCalcOptions.PositionValue, True)
    InitializeDescription("Simple Position Trailing Profit Stop", "Simple Position Trailing Profit", sDesc, "PTP")
    InitializeDisplaySettings(clrDefault.Length, Nothing, clrDefault, nDefButtonLS, Nothing, Nothing)
    InitializeParameters(marrParamName.Length, marrParamName, marrParamType, marrParamValue)
    InitializeParameterDisplaySettings(marrMinSpinValue, marrMaxSpinValue, Nothing, Nothing, Nothing, Nothing)
    InitializeOptimization(marrIncreaseFromValue, marrIncreaseToValue, marrIncreaseByValue, marrIncIsMultiplied)
  End Sub

  ''' <summary>
  ''' The cushion is the only figure shown, after the stored name; any unit not listed leaves it
  ''' without a unit word.
  ''' </summary>
  Public Overrides ReadOnly Property Summary() As String
    Get
      Select Case mnUnit
        Case enuPriceUnit.Pts
          Return msName & " with  a stop of " & mafParamValue(0).ToString() & " points."
        Case enuPriceUnit.Percent
          Return msName & " with  a stop of " & mafParamValue(0).ToString() & " percent."
        Case enuPriceUnit.ATR
          Return msName & " with  a stop of " & mafParamValue(0).ToString() & " ATR."
        Case enuPriceUnit.PIP
          Return msName & " with  a stop of " & mafParamValue(0).ToString() & " PIP."
        Case Else
          Return msName & " with  a stop of " & mafParamValue(0).ToString() & "."
      End Select
    End Get
  End Property

  Public Overrides ReadOnly Property PositionBased() As Boolean
    Get
      Return True
    End Get
  End Property

  ''' <summary>
  ''' Only index 0, the cushion, is adjustable.
  ''' </summary>
  Default Public Overrides ReadOnly Property ParamAdjustable(nParamIndex As Integer) As Boolean
    Get
      Return nParamIndex = 0
    End Get
  End Property

  ''' <summary>
  ''' Runs CalculateExitEx for one trade. A Nothing array stays Nothing and makes CalculateExitEx
  ''' return at once. The stop-level buffer is scratch, so only tExitInfo carries results back.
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
  ''' Replays every trade from oSignals, reruns the stop for each one, and gathers the segments into
  ''' shared buffers drawn in one call at the end.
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
    ' The walk ends on a failed lookup or on an entry bar that is not positive; later lookups
    ' resume from the previous lExitIndex.
    While bSucceeded And lEntry > 0
      'initialize variables
      Dim tExitInfo As New TypeExitInfo()
      ' Seeding nExitBar with the recorded exit makes CalculateExitEx stop at that trade's end.
      tExitInfo.nExitBar = lExit
      Dim colPositions As List(Of CPositionInfo) = Nothing
      If Not aoPositions Is Nothing Then
        colPositions = New List(Of CPositionInfo)
        For Each oPosition In aoPositions
          colPositions.Add(oPosition)
        Next
      End If

      ' Plotted hits use highs and lows. When the guards pass, CalculateExitEx sets nActiveBar to
      ' lEntry, so the first plot call below gets the span lEntry to lEntry and the trade is drawn
      ' with line index 0. When a guard returns early, nActiveBar is still 0, is reset to lExit,
      ' and the whole trade goes to index 1.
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

  Private Sub CalculateExitEx(bLong As Boolean, oDP As CNSDPBase, oIndicators As CIndicatorLibBase,
                              lEntryRec As Integer, fEntryValue As Single, bCloseThruStop As Boolean,
                              anLongAdvisor() As Short, anShortAdvisor() As Short,
                              colPositions As List(Of CPositionInfo), ByRef tExitInfo As TypeExitInfo,
                              ByRef afStopLevels() As Single)
    ' No positions, an entry on bar 0, a negative close before entry, or ATR units with no ATR
    ' periods all leave tExitInfo untouched.
    If colPositions Is Nothing OrElse colPositions.Count <= 0 Then Exit Sub
    If lEntryRec <= 0 Then Exit Sub
    If oDP Is Nothing OrElse oDP.Close(lEntryRec - 1) < 0 Then Exit Sub
    If mafParamValue(1) <= 0 AndAlso mnUnit = enuPriceUnit.ATR Then Exit Sub

    'initialize variables
    tExitInfo.bActive = True
    ' Always armed from the entry bar; no threshold is priced, and the mbActive flag plays no
    ' part.
    tExitInfo.nActiveBar = lEntryRec

    'Loop variables
    Dim afHigh() As Single
    Dim afLow() As Single
    Dim afHighStop() As Single
    Dim afLowStop() As Single
    Dim dPositionValueAtEntry As Double
    Dim fOffsetAbove As Single
    Dim fNextLossLevelReference As Single
    Dim fOffsetBelow As Single
    Dim fCurrentLossLevel As Single
    Dim bLongDirection As Boolean

    'calculate max bar to consider, input is bar, not number of bars to the side
    'if a time limit is specified, take the earlier of the exit bar or the max bar
    Dim lMaxBar As Integer
    ' The limit is added as a bar count, and the loop bound is inclusive. Example: with entry 100
    ' and limit 5, an exit of 120 gives lMaxBar 105, while an exit of 103 keeps 103.
    If mafParamValue(2) > 0 Then
      If lEntryRec + mafParamValue(2) < tExitInfo.nExitBar Then
        lMaxBar = lEntryRec + CInt(mafParamValue(2))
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

    ' Example in Percent units: margin 2000 and cushion 25 give an offset of 500; with an entry
    ' value of 3000, the first stop reference is 2500.
    dPositionValueAtEntry = CTradeStats.PositionValueAtEntry(colPositions)
    fOffsetBelow = CalculateOffset(colPositions, oDP, lEntryRec, mafParamValue(0))
    fOffsetAbove = CSng(dPositionValueAtEntry - fOffsetBelow)
    ' A reference within 0.001 of zero is pushed out to 0.001 with its sign kept, and an exact
    ' zero goes positive.
    If Math.Abs(fOffsetAbove) <= 0.001F Then
      fOffsetAbove = 0.001F * TIIf(fOffsetAbove < 0, -1.0F, 1.0F)
    End If
    fNextLossLevelReference = fOffsetAbove

    'convert the stop position value to a price
    If lEntryRec = oDP.NumRec - 1 Then
      ' On the final record the entry bar's own close prices the initial stop; otherwise the bar
      ' before entry does. bLongDirection is only passed to these conversions before use, so the
      ' hit direction comes from them, not from bLong.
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
      ' Each bar is tested against the level computed at the previous bar's close, so a bar's own
      ' prices never move the level it is tested against.
      tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel
      afStopLevels(lIndex) = tExitInfo.fCurrentLossLevel

      'was the stop hit?
      If (bLongDirection AndAlso afLowStop(lIndex) <= tExitInfo.fCurrentLossLevel) OrElse
         (Not bLongDirection AndAlso afHighStop(lIndex) >= tExitInfo.fCurrentLossLevel) Then
        ' A hit records the exit bar, the stop type and the direction, then leaves the loop; with
        ' no hit, nExitBar keeps its incoming value.
        tExitInfo.nExitBar = lIndex
        tExitInfo.nSigExit = enuStops.PositionTrailingProfit
        tExitInfo.bDirection = bLongDirection
        Exit For
      End If

      'calculate the next stop level from the greatest position value
      dPositionValueAtEntry = CTradeStats.PositionValue(colPositions, oDP, lIndex)
      ' The reference only ratchets upward from the position value at this bar. Example with a
      ' cushion of 500: values of 3000, 3600 and 3300 give references of 2500, 3100 and 3100.
      fOffsetAbove = CSng(dPositionValueAtEntry - fOffsetBelow)
      If fOffsetAbove > fNextLossLevelReference Then fNextLossLevelReference = fOffsetAbove
      ' Each bar's close prices the level that the next bar will be tested against.
      If Not PositionValueToPrice(fNextLossLevelReference, colPositions, oDP, lIndex, oDP.Close(lIndex), True, fCurrentLossLevel, bLongDirection) Then
        Exit Sub
      End If
      tExitInfo.fNextLossLevel = CStopBase.RoundLevel(fCurrentLossLevel, oDP.TickSize)
    Next
  End Sub

  ''' <summary>
  ''' Back-solves the cushion: entry value minus the value of the positions on lEndRec's date given
  ''' fStopLevel. Example in Percent units: entry 3000, value at the stop 2500 and margin 2000 give
  ''' 25.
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
    mafParamValue(0) = CalculateParamFromOffset(colPositions, oDP, lEntryRec, fOffset)
  End Sub

  ''' <summary>
  ''' Percent takes that share of the margin (margin 2000 and 25 give 500). ATR multiplies by the
  ''' ATR on the bar before entry over parameter 1 periods. PIP scales by pip size only for forex.
  ''' Any unit not listed returns 0.
  ''' </summary>
  Private Function CalculateOffset(colPositions As List(Of CPositionInfo), oDP As CNSDPBase,
                                   lEntryRec As Integer, ByVal fParamValue As Single) As Single
    Select Case mnUnit
      Case enuPriceUnit.Percent
        Return CSng((CTradeStats.Margin(colPositions, 1) * fParamValue * 0.01))
      Case enuPriceUnit.Pts
        Return fParamValue
      Case enuPriceUnit.ATR
        Dim fATRValue As Single = CSng(oDP.ATREx(lEntryRec - 1, CInt(mafParamValue(1))))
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
  ''' Inverse of CalculateOffset. A zero margin, or an ATR that is not above zero and below 1E+38,
  ''' returns the current cushion unchanged rather than dividing.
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
        Dim fATRValue As Single = CSng(oDP.ATREx(lEntryRec - 1, CInt(mafParamValue(1))))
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
