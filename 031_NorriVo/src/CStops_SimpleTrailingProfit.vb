Imports CallaRo

''' <summary>
''' The Simple Trailing Profit Stop that trails profit based on maximum gain achieved.
''' </summary>
''' <remarks>
''' </remarks>
Public Class CStops_SimpleTrailingProfit
  Inherits CStopBase

  Sub New()
    Dim sDesc As String

    Dim anColor() As Color = {Color.Purple}
    Dim anLineStyle(0) As enuLineStyle

    sDesc = TL("Signals an exit when price moves to the loss side of a cushion relative to the greatest gain achieved.")
    InitializeStop(True, True, enuPriceUnit.eptDollar, True, True, True, INorriVo.enuEntryCalcOptions.eceLastOpen, False)

    InitializeDescription("Simple Trailing Profit Stop", "Simple Trailing Profit Stop", sDesc, "TP")
    InitializeDisplaySettings(1, Nothing, anColor, anLineStyle, Nothing, Nothing)

    ' Parameter order is fixed: 0 is the cushion, 1 the ATR periods, 2 the time limit in bars. The
    ' rest of the class reads mafParamValue by these positions. A time limit of 0 means no limit.
    Dim sParamNames() As String = {"Cushion", "ATR Periods", "Time Limit"}
    Dim aenParamTypes() As enuParamType = {enuParamType.eptNumeric, enuParamType.eptInteger, enuParamType.eptInteger}

    Dim afParamDefaultValues() As Single = {1, 14, 0}
    Dim afParamOptMinValues() As Single = {1, 6, 0}
    Dim afParamOptMaxValues() As Single = {3, 22, 10}
    Dim afParamOptIncrements() As Single = {0.5, 4, 1}
    ' Cushion and ATR periods are optimized. The time limit keeps its set value.
    Dim abParamOptSelected() As Boolean = {True, True, False}
    InitializeParameters(3, sParamNames, aenParamTypes, afParamDefaultValues)

    Dim afParamDisplayMinValues() As Single = {1, 6, 0}
    Dim afParamDisplayMaxValues() As Single = {3, 22, 10}
    Dim abParamSelected() As Boolean = {True, False, False}
    InitializeParameterDisplaySettings(afParamDisplayMinValues, afParamDisplayMaxValues, Nothing, Nothing, Nothing, Nothing)
    InitializeOptimization(afParamOptMinValues, afParamOptMaxValues, afParamOptIncrements, abParamOptSelected)

  End Sub

#Region " Inherited Methods "

  ''' <summary>
  ''' Provides a summary of the stop values and settings.
  ''' </summary>
  ''' <value>A string that provides a summary of the stop values and settings.</value>
  ''' <remarks>
  ''' </remarks>
  Public Overrides ReadOnly Property Summary() As String
    Get
      Dim sSummary As String
      ' The wording follows the unit the cushion is expressed in.
      Select Case mnUnit
        Case enuPriceUnit.eptDollar
          sSummary = msName & " with a stop of " & mafParamValue(0).ToString & " points."
        Case enuPriceUnit.eptPercent
          sSummary = msName & " with a stop of " & mafParamValue(0).ToString & " percent."
        Case enuPriceUnit.eptATR
          sSummary = msName & " with a stop of " & mafParamValue(0).ToString & " ATR."
        Case enuPriceUnit.eptPIP
          sSummary = msName & " with a stop of " & mafParamValue(0).ToString & " PIPs."
        ' An unknown unit asserts in debug builds. Release builds still return a summary, just
        ' without a unit name.
        Case Else
          Debug.Assert(False, "")
          sSummary = msName & " with a stop of " & mafParamValue(0).ToString & "."
      End Select

      Return sSummary
    End Get
  End Property

  ''' <summary>Calculates whether a stop is triggered.  Returns the latest stop loss level based on conditions.</summary>
  ''' <param name="bLong">Boolean indicating whether the evaluation is for a long position or not.</param>
  ''' <param name="oDP">A CNSDP object that provides access to the data array.</param>
  ''' <param name="oIndicators">A CIndicatorLibBase object that provides access to the Indicator library.</param>
  ''' <param name="lEntryRec">Long value indicating the record on which the entry occured.</param>
  ''' <param name="fEntryValue">Single value indicating the value of the entry.</param>
  ''' <param name="bCloseThruStop">Boolean value indicating whether the stop loss level can be exceeded on a closing price.</param>
  ''' <param name="anLongAdvisor">Integer array that shows Stop Advisor decision affect for each bar that any long position is held.
  ''' 0 = No affect.
  ''' 1 = Force immediate exit (used for StopLimit orders and long trades that exhibit a gap-open).
  ''' -1 = Disable stop loss effect on trade (used for target-stop trades that have exceeded their target level, trades that exit by means other than stop loss, and trades that have exceeded their MaxLoss value).</param>
  ''' <param name="anShortAdvisor">Integer array that shows Stop Advisor decision affect for each bar that any short position is held.
  ''' 0 = No affect.
  ''' 1 = Force immediate exit (used for StopLimit orders and short trades that exhibit a gap-open).
  ''' -1 = Disable stop loss effect on trade (used for target-stop trades that have exceeded their target level, trades that exit by means other than stop loss, and trades that have exceeded their MaxLoss value).</param>
  ''' <param name="tExitInfo">TypeExitInfo structure that provides the following stop exit information fields.
  ''' bActive - Boolean indicating whether the stop is actively being traded or not.
  ''' fCurrentLossLevel - Single value showing the current level at which the position will exit based on this stop's calculations.
  ''' fNextLossLevel - Single value showing the next level at which the stop has determined that the loss level will be reset once triggered.
  ''' nExitBar - Integer (Long) value indicating the bar at which the stop was triggered.
  ''' nSigExit - enuStops enumeration value that identifies which stop triggered the exit.</param>
  ''' <remarks>Calculates 'Greatest Gain' based on bars since entry, subtracts cushion, and sets stop loss level.  This comprises "Trailing Profit" since the stop level progresses based on relative profit achieved.</remarks>
  Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As INorriVo.TypeExitInfo)
    CalculateExitEx(bLong, oDP, oIndicators, lEntryRec, fEntryValue, bCloseThruStop, anLongAdvisor, anShortAdvisor, tExitInfo)
  End Sub

  ''' <summary>
  ''' Calculates (optionally) the optimizable numeric parameter value(s) based on a manually established stop level.
  ''' </summary>
  ''' <param name="fEntryValue">Single value indicating the value at which the entry is performed.</param>
  ''' <param name="fStopLevel">Single value returned by user and adjusted to the correct stop level.</param>
  ''' <param name="oDP">CNSDP  object that provides access to the data array.</param>
  ''' <param name="oIndicators">CIndicatorLibBase object that provides access to the Indicator library.</param>
  ''' <param name="lEntryRec">Long value indicating the record on which the entry occured.</param>
  ''' <param name="lEndRec">Long value providing the record for which the stop must be recalculated.</param>
  ''' <param name="bLong">Boolean value indicating whether the position is long.</param>
  ''' <remarks>
  ''' This method back-calculates and optionally determines the "real world" values of each of the stop's numeric parameters based on the fStopLevel, fEntryValue, and/or
  ''' other parameters necessary.  This method allows a manually established stop price level to set parameters.
  ''' </remarks>
  Public Overrides Sub CalculateParam(ByVal fEntryValue As Single, ByRef fStopLevel As Single, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean)
    CalculateParamEx(fEntryValue, fStopLevel, oDP, oIndicators, lEntryRec, lEndRec, bLong)
  End Sub

  ''' <summary>
  ''' Distance from entry to a manual stop level, positive when the level is on the loss side. For
  ''' example, a long entry of 100 with a stop of 97 gives 3. A level on the profit side gives a
  ''' negative cushion.
  ''' </summary>
  Private Function GetCushion(ByVal lEntry As Integer, ByVal lEnd As Integer, ByRef fEntryValue As Single, ByVal fStopLevel As Single, ByVal bLong As Boolean) As Single
    Return IIf(bLong, fEntryValue - fStopLevel, fStopLevel - fEntryValue)
  End Function

  ''' <summary>
  ''' Converts the cushion parameter into a price distance in the stop's unit.
  ''' </summary>
  Private Function GetStop(ByVal oDP As CNSDPBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal fValue As Single) As Single
    Dim fATRValue As Single
    Dim fStop As Single

    If mnUnit = enuPriceUnit.eptATR Then
      ' ATR is read at the bar before entry, over the period in parameter 1. CalculateParamEx
      ' reads the same bar, so the two conversions invert each other.
      fATRValue = oDP.ATREx(lEntryRec - 1, mafParamValue(1))
      ' Only a finite, positive ATR is used. For example, a cushion of 2 with an ATR of 1.5 gives
      ' 3. Otherwise the distance falls back to 1% of the entry value, so an entry of 50 gives
      ' 0.5.
      If fATRValue > -1.0E+38 And fATRValue < 1.0E+38 And fATRValue > 0 Then
        fStop = fValue * fATRValue
      Else
        fStop = fEntryValue * 0.01F
      End If
    ElseIf mnUnit = enuPriceUnit.eptPercent Then
      ' For example, an entry of 50 with a 2 percent cushion gives a distance of 1.
      fStop = fEntryValue * fValue / 100
    ElseIf mnUnit = enuPriceUnit.eptPIP Then
      fStop = fValue * CSng(oDP.ProfitData.Pip)
    Else
      fStop = fValue
    End If

    Return fStop
  End Function

  ''' <summary>
  ''' Plots the stop values that are acceptable graphically based on entry value and position.
  ''' </summary>
  ''' <param name="oDP">A CNSDP object that provides access to the data array.</param>
  ''' <param name="oSignals">A CSignals object that provides system signal information.</param>
  ''' <param name="oIndicators"></param>
  ''' <param name="oPlot">A CSystemPlot object for the System.</param>
  ''' <param name="anLongAdvisor">Integer array that shows Stop Advisor decision affect for each bar that any long position is held.
  ''' 0 = No affect.
  ''' 1 = Force immediate exit (used for StopLimit orders and long trades that exhibit a gap-open).
  ''' -1 = Disable stop loss effect on trade (used for target-stop trades that have exceeded their target level, trades that exit by means other than stop loss, and trades that have exceeded their MaxLoss value).</param>
  ''' <param name="anShortAdvisor">Integer array that shows Stop Advisor decision affect for each bar that any short position is held.
  ''' 0 = No affect.
  ''' 1 = Force immediate exit (used for StopLimit orders and short trades that exhibit a gap-open).
  ''' -1 = Disable stop loss effect on trade (used for target-stop trades that have exceeded their target level, trades that exit by means other than stop loss, and trades that have exceeded their MaxLoss value).</param>
  ''' <remarks>
  ''' </remarks>
  Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)
    ' Passing False for both flags lets each trade's own side decide whether the line sits below
    ' or above price.
    PlotEx(oDP, oSignals, oIndicators, oPlot, anLongAdvisor, anShortAdvisor, False, False)
  End Sub

#End Region

#Region " Inherited Properties "

  Default Public Overrides ReadOnly Property ParamAdjustable(ByVal nParamIndex As Integer) As Boolean
    Get
      ' Only the cushion can be set from a manual stop level, which matches CalculateParamEx
      ' writing only parameter 0.
      Return nParamIndex = 0
    End Get
  End Property

#End Region

#Region " Local Methods "

  ''' <summary>Calculates whether a stop is triggered.  Returns the latest stop loss level based on conditions.</summary>
  ''' <param name="bLong">Boolean indicating whether the evaluation is for a long position or not.</param>
  ''' <param name="oDP">A CNSDP object that provides access to the data array.</param>
  ''' <param name="oIndicators">A CIndicatorLibBase object that provides access to the Indicator library.</param>
  ''' <param name="lEntryRec">Long value indicating the record on which the entry occured.</param>
  ''' <param name="fEntryValue">Single value indicating the value of the entry.</param>
  ''' <param name="bCloseThruStop">Boolean value indicating whether the stop loss level can be exceeded on a closing price.</param>
  ''' <param name="anLongAdvisor">Integer array that shows Stop Advisor decision affect for each bar that any long position is held.
  ''' 0 = No affect.
  ''' 1 = Force immediate exit (used for StopLimit orders and long trades that exhibit a gap-open).
  ''' -1 = Disable stop loss effect on trade (used for target-stop trades that have exceeded their target level, trades that exit by means other than stop loss, and trades that have exceeded their MaxLoss value).</param>
  ''' <param name="anShortAdvisor">Integer array that shows Stop Advisor decision affect for each bar that any short position is held.
  ''' 0 = No affect.
  ''' 1 = Force immediate exit (used for StopLimit orders and short trades that exhibit a gap-open).
  ''' -1 = Disable stop loss effect on trade (used for target-stop trades that have exceeded their target level, trades that exit by means other than stop loss, and trades that have exceeded their MaxLoss value).</param>
  ''' <param name="tExitInfo">TypeExitInfo structure that provides the following stop exit information fields.
  ''' bActive - Boolean indicating whether the stop is actively being traded or not.
  ''' fCurrentLossLevel - Single value showing the current level at which the position will exit based on this stop's calculations.
  ''' fNextLossLevel - Single value showing the next level at which the stop has determined that the loss level will be reset once triggered.
  ''' nExitBar - Integer (Long) value indicating the bar at which the stop was triggered.
  ''' nSigExit - enuStops enumeration value that identifies which stop triggered the exit.</param>
  ''' <remarks>Calculates 'Greatest Gain' based on bars since entry, subtracts cushion, and sets stop loss level.  This comprises "Trailing Profit" since the stop level progresses based on relative profit achieved.</remarks>
  Public Sub CalculateExitEx(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As INorriVo.TypeExitInfo)

    Dim afInPriceArray() As Single
    Dim afOutPriceArray() As Single
    Dim afHighArray() As Single
    Dim afLowArray() As Single
    Dim fStop As Single
    Dim fStopLevel As Single
    Dim nInPri As Integer
    Dim nOutPri As Integer

    ' Some entry options read the bar before entry, so a record of 0 or below is rejected before
    ' tExitInfo is touched. bActive then keeps the value the caller passed.
    If lEntryRec <= 0 Then
      Exit Sub
    End If
    ' An ATR cushion needs a positive period. Other units ignore parameter 1.
    If mafParamValue(1) <= 0 Then
      If mnUnit = enuPriceUnit.eptATR Then
        Exit Sub
      End If
    End If

    tExitInfo.bActive = True

    If mafParamValue(2) > 0 Then
      ' tExitInfo.nExitBar arrives as the last bar to scan. With a time limit, the scan ends at
      ' whichever comes first. For example, entry 100, limit 5 and nExitBar 120 scan bars 100 to
      ' 105.
      If lEntryRec + mafParamValue(2) < tExitInfo.nExitBar Then
        ' CInt rounds a fractional limit to the nearest whole bar.
        nOutPri = lEntryRec + CInt(mafParamValue(2))
      Else
        nOutPri = tExitInfo.nExitBar
      End If
    Else
      nOutPri = tExitInfo.nExitBar
    End If

    ' These arrays decide whether the level is hit. Without bCloseThruStop, an intrabar low (long)
    ' or high (short) reaching the level is enough.
    If bCloseThruStop Then
      afInPriceArray = oDP.ArrClose()
      afOutPriceArray = oDP.ArrClose()
    Else
      afInPriceArray = oDP.ArrHigh()
      afOutPriceArray = oDP.ArrLow()
    End If

    ' These arrays decide what the level trails from. They are chosen independently of the trigger
    ' prices.
    If mbUseClosePrice Then
      afHighArray = oDP.ArrClose()
      afLowArray = oDP.ArrClose()
    Else
      afHighArray = oDP.ArrHigh()
      afLowArray = oDP.ArrLow()
    End If

    ' Every option except eceStopLimit replaces the passed fEntryValue. eceLastOpen uses the entry
    ' bar itself; the others use the bar before it. An unknown option asserts in debug builds and
    ' keeps the passed value.
    Select Case mnEntryCalcOption
      Case INorriVo.enuEntryCalcOptions.eceStopLimit
      Case INorriVo.enuEntryCalcOptions.eceLastOpen
        fEntryValue = oDP.Open(lEntryRec)
      Case INorriVo.enuEntryCalcOptions.eceLastClose
        fEntryValue = oDP.Close(lEntryRec - 1)
      Case INorriVo.enuEntryCalcOptions.eceLastLow
        If bLong Then
          fEntryValue = oDP.Low(lEntryRec - 1)
        Else
          fEntryValue = oDP.High(lEntryRec - 1)
        End If
      Case Else
        ' Undefined entry calculation option!
        Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
    End Select

    fStop = GetStop(oDP, lEntryRec, fEntryValue, mafParamValue(0))

    If bLong Then

      ' The starting level sits one cushion below entry and is rounded to the tick size before any
      ' comparison.
      fStopLevel = fEntryValue - fStop
      tExitInfo.fCurrentLossLevel = CStopBase.RoundLevel(fStopLevel, oDP.TickSize)
      ' Seeding the next level with the starting one makes the first bar test against entry minus
      ' cushion.
      tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel

      ' The level is copied from fNextLossLevel at the top of each bar, so a level raised on bar N
      ' is first tested on bar N+1. The bar that lifts the stop cannot also trigger it. If no bar
      ' reaches the level, nExitBar and nSigExit stay as passed. If nOutPri is below lEntryRec,
      ' the loop does not run and both levels stay at the starting level.
      For nInPri = lEntryRec To nOutPri
        tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel
        ' On a hit, the bar and signal are recorded and the scan stops, leaving fCurrentLossLevel
        ' at the level that was hit.
        If afOutPriceArray(nInPri) <= tExitInfo.fCurrentLossLevel Then
          tExitInfo.nExitBar = nInPri
          tExitInfo.nSigExit = enuStops.ensTrailingProfit
          Exit For
        Else
          ' The candidate trails the bar's low (or close) by the cushion, and the level only
          ' ratchets upward. For example, entry 100 with a cushion of 2 starts at 98; a low of 103
          ' lifts the next level to 101.
          fStopLevel = afLowArray(nInPri) - fStop
          If fStopLevel > tExitInfo.fCurrentLossLevel Then
            tExitInfo.fNextLossLevel = CStopBase.RoundLevel(fStopLevel, oDP.TickSize)
          End If
        End If
      Next nInPri

    Else      ' This is a short position

      ' Mirror of the long side: the starting level sits one cushion above entry, rounded to the
      ' tick size.
      fStopLevel = fEntryValue + fStop
      tExitInfo.fCurrentLossLevel = CStopBase.RoundLevel(fStopLevel, oDP.TickSize)
      ' Added because sometimes the first bar of the trade would be an exit!
      tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel

      For nInPri = lEntryRec To nOutPri
        tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel
        ' The close, or otherwise the bar high, at or above the level exits the short.
        If afInPriceArray(nInPri) >= tExitInfo.fCurrentLossLevel Then
          tExitInfo.nExitBar = nInPri
          tExitInfo.nSigExit = enuStops.ensTrailingProfit
          Exit For
        Else
          ' This should not occur for a shortstop, but is added to allow tighter stops to be used instead.
          fStopLevel = afHighArray(nInPri) + fStop
          ' The short level only ever moves down.
          If fStopLevel < tExitInfo.fCurrentLossLevel Then
            tExitInfo.fNextLossLevel = CStopBase.RoundLevel(fStopLevel, oDP.TickSize)
          End If
        End If
      Next nInPri

    End If

  End Sub

  ''' <summary>
  ''' Calculates (optionally) the optimizable numeric parameter value(s) based on a manually established stop level.
  ''' </summary>
  ''' <param name="fEntryValue">Single value indicating the value at which the entry is performed.</param>
  ''' <param name="fStopLevel">Single value returned by user and adjusted to the correct stop level.</param>
  ''' <param name="oDP">CNSDP  object that provides access to the data array.</param>
  ''' <param name="oIndicators">CIndicatorLibBase object that provides access to the Indicator library.</param>
  ''' <param name="lEntryRec">Long value indicating the record on which the entry occured.</param>
  ''' <param name="lEndRec">Long value providing the record for which the stop must be recalculated.</param>
  ''' <param name="bLong">Boolean value indicating whether the position is long.</param>
  ''' <remarks>
  ''' This method back-calculates and optionally determines the "real world" values of each of the stop's numeric parameters based on the fStopLevel, fEntryValue, and/or
  ''' other parameters necessary.  This method allows a manually established stop price level to set parameters.
  ''' </remarks>
  Public Sub CalculateParamEx(ByVal fEntryValue As Single, ByRef fStopLevel As Single, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean)
    Dim fStop As Single
    Dim fATRValue As Single

    If lEntryRec <= 0 Then
      Exit Sub
    End If
    If mafParamValue(1) <= 0 Then
      If mnUnit = enuPriceUnit.eptATR Then
        Exit Sub
      End If
    End If

    ' The same entry rule as CalculateExitEx must apply here, or the back-calculated cushion would
    ' not reproduce the manual level.
    Select Case mnEntryCalcOption
      Case INorriVo.enuEntryCalcOptions.eceStopLimit
      Case INorriVo.enuEntryCalcOptions.eceLastOpen
        fEntryValue = oDP.Open(lEntryRec)
      Case INorriVo.enuEntryCalcOptions.eceLastClose
        fEntryValue = oDP.Close(lEntryRec - 1)
      Case INorriVo.enuEntryCalcOptions.eceLastLow
        If bLong Then
          fEntryValue = oDP.Low(lEntryRec - 1)
        Else
          fEntryValue = oDP.High(lEntryRec - 1)
        End If
      Case Else
        ' Undefined entry calculation option!
        Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
    End Select

    ' GetCushion handles the direction itself, so both branches make the same call.
    If bLong Then
      fStop = GetCushion(lEntryRec, lEndRec, fEntryValue, fStopLevel, bLong)
    Else
      fStop = GetCushion(lEntryRec, lEndRec, fEntryValue, fStopLevel, bLong)
    End If

    ' This is the inverse of GetStop. Only parameter 0 is written, and fStopLevel is read but not
    ' changed.
    If mnUnit = enuPriceUnit.eptATR Then
      fATRValue = oDP.ATREx(lEntryRec - 1, mafParamValue(1))
      ' Without a valid ATR, the cushion parameter keeps its previous value.
      If fATRValue > -1.0E+38 And fATRValue < 1.0E+38 And fATRValue > 0 Then
        mafParamValue(0) = fStop / fATRValue
      End If
    ElseIf mnUnit = enuPriceUnit.eptPercent Then
      ' For example, a long entry of 50 with a stop of 49 gives 2 percent. A zero entry value
      ' yields a non-finite Single rather than an error.
      mafParamValue(0) = 100 * fStop / fEntryValue
    ElseIf mnUnit = enuPriceUnit.eptPIP Then
      ' For example, a distance of 0.003 with a pip of 0.0001 gives 30.
      mafParamValue(0) = fStop / CSng(oDP.ProfitData.Pip)
    Else
      mafParamValue(0) = fStop
    End If

  End Sub

  ''' <summary>
  ''' Plots the stop values that are acceptable graphically based on entry value and position.
  ''' </summary>
  ''' <param name="oDP">A CNSDP object that provides access to the data array.</param>
  ''' <param name="oSignals">A CSignals object that provides system signal information.</param>
  ''' <param name="oIndicators"></param>
  ''' <param name="oPlot">A CSystemPlot object for the System.</param>
  ''' <param name="anLongAdvisor">Integer array that shows Stop Advisor decision affect for each bar that any long position is held.
  ''' 0 = No affect.
  ''' 1 = Force immediate exit (used for StopLimit orders and long trades that exhibit a gap-open).
  ''' -1 = Disable stop loss effect on trade (used for target-stop trades that have exceeded their target level, trades that exit by means other than stop loss, and trades that have exceeded their MaxLoss value).</param>
  ''' <param name="anShortAdvisor">Integer array that shows Stop Advisor decision affect for each bar that any short position is held.
  ''' 0 = No affect.
  ''' 1 = Force immediate exit (used for StopLimit orders and short trades that exhibit a gap-open).
  ''' -1 = Disable stop loss effect on trade (used for target-stop trades that have exceeded their target level, trades that exit by means other than stop loss, and trades that have exceeded their MaxLoss value).</param>
  ''' <remarks>
  ''' </remarks>
  Public Sub PlotEx(ByVal oDP As CNSDPBase, _
                    ByVal oSignals As CSignalsBase, _
                    ByVal oIndicators As CIndicatorLibBase, _
                    ByVal oPlot As CSystemPlotBase, _
                    ByVal anLongAdvisor() As Short, _
                    ByVal anShortAdvisor() As Short, _
                    ByVal bAlwaysAbove As Boolean, _
                    ByVal bAlwaysBelow As Boolean)
    Dim fPosStop As Single
    Dim fNegStop As Single
    Dim fPriceStop As Single
    Dim afInPriceArray() As Single
    Dim afOutPriceArray() As Single
    Dim afPlotValues() As Single
    Dim fStopLevel As Single
    Dim lCurrent As Integer
    Dim lEnd As Integer
    Dim lBroker As Integer
    Dim lNextEntry As Integer
    Dim lSide As Integer
    Dim fEntry As Single
    Dim bLong As Boolean
    Dim bFound As Boolean
    Dim fStop As Single
    Dim aafPriceArrayX()() As Single
    Dim aafPriceArrayY()() As Single
    Dim anArrayPointCount() As Integer
    Dim anArrayColorValue() As Short
    Dim nArraySize As Integer

    ' Nothing is drawn without records. An ATR cushion needs a positive period, as in
    ' CalculateExitEx.
    If oDP.NumRec <= 0 Then
      Exit Sub
    ElseIf mafParamValue(1) <= 0 Then
      If mnUnit = enuPriceUnit.eptATR Then
        Exit Sub
      End If
    End If

    ' Here mbUseClosePrice picks what the line trails from: lows for a long, highs for a short.
    If mbUseClosePrice Then
      afInPriceArray = oDP.ArrClose()
      afOutPriceArray = oDP.ArrClose()
    Else
      afInPriceArray = oDP.ArrHigh()
      afOutPriceArray = oDP.ArrLow()
    End If

    ' Indexed by record number, one slot per bar.
    ReDim afPlotValues(oDP.NumRec - 1)

    ' The first lookup starts from 0. Later lookups pass lBroker back as the starting point.
    bFound = oSignals.GetNextTrade(0, lCurrent, lEnd, lBroker, lSide, fEntry, bLong)
    If bAlwaysAbove Then
      bLong = False
    End If

    ' If both flags are set, bAlwaysBelow wins because it is applied second.
    If bAlwaysBelow Then
      bLong = True
    End If

    ' The entry can be assigned here by creating a variable for each calculation type
    ' (Yesterday's Close, Next Day Open, etc) and layering them for each day.
    While bFound And lCurrent > 0

      If mafParamValue(2) > 0 Then
        If lEnd > lCurrent + mafParamValue(2) Then
          lEnd = lCurrent + CInt(mafParamValue(2))
        End If
      End If

      ' This uses the same entry rule as CalculateExitEx, so the drawn level matches the computed
      ' exit level.
      Select Case mnEntryCalcOption
        Case INorriVo.enuEntryCalcOptions.eceStopLimit
        Case INorriVo.enuEntryCalcOptions.eceLastOpen
          fEntry = oDP.Open(lCurrent)
        Case INorriVo.enuEntryCalcOptions.eceLastClose
          fEntry = oDP.Close(lCurrent - 1)
        Case INorriVo.enuEntryCalcOptions.eceLastLow
          If bLong Then
            fEntry = oDP.Low(lCurrent - 1)
          Else
            fEntry = oDP.High(lCurrent - 1)
          End If
        Case Else
          ' Undefined entry calculation option!
          Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
      End Select

      fStop = GetStop(oDP, lCurrent, fEntry, mafParamValue(0))

      fPosStop = IIf(bLong, fEntry + GetStop(oDP, lCurrent, fEntry, mafParamValue(0)), fEntry - GetStop(oDP, lCurrent, fEntry, mafParamValue(0)))
      fNegStop = IIf(bLong, fEntry - fStop, fEntry + fStop)
      fPriceStop = CStopBase.RoundLevel(fNegStop, oDP.TickSize)

      ' StopLevel is the earliest loss level
      afPlotValues(lCurrent) = fPriceStop

      ' Each bar is drawn with the level built from earlier bars, then updated from its own price,
      ' matching the one-bar lag in CalculateExitEx. The line runs to the trade end from oSignals,
      ' not to the bar where the stop would be hit.
      For lNextEntry = lCurrent To lEnd

        afPlotValues(lNextEntry) = fPriceStop

        fNegStop = CStopBase.RoundLevel(IIf(bLong, afOutPriceArray(lNextEntry) - fStop, afInPriceArray(lNextEntry) + fStop), oDP.TickSize)
        ' The level only ratchets toward price: up for a long, down for a short.
        If (bLong And fNegStop > fPriceStop) Or (Not bLong And fNegStop < fPriceStop) Then
          fPriceStop = fNegStop
        End If

      Next lNextEntry

      ' Common plot section
      modStops.PlotPolyLine(lCurrent, lEnd, afPlotValues, 0, aafPriceArrayX, aafPriceArrayY, anArrayPointCount, anArrayColorValue, nArraySize)

      bFound = oSignals.GetNextTrade(lBroker, lCurrent, lEnd, lBroker, lSide, fEntry, bLong)

      If bAlwaysAbove Then
        bLong = False
      End If

      If bAlwaysBelow Then
        bLong = True
      End If

    End While

    ' Segments gathered for every trade are drawn together in one call over the whole record
    ' range.
    modStops.PlotPriceMultiPolyLine(oPlot, 0, oDP.NumRec - 1, aafPriceArrayX, aafPriceArrayY, anArrayPointCount, anArrayColorValue, nArraySize, manLineColor, manLineStyle, manLineWidth)

  End Sub

#End Region

End Class
