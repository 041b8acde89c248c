Imports CallaRo.modLocalize
Imports System.Drawing

Imports CallaRo

''' <summary>
''' Exit stop with two phases. It waits until price gains the Threshold from the entry bar, then
''' exits when price crosses a trailing level kept Cushion away from the best price seen.
''' </summary>
Public Class CStopsNSP_TrailingProfit
  Inherits CStopBase

#Region " Initialization - This region contains all the initialization code for the stop. "
  ''' <summary>
  ''' The parameter arrays are parallel and their order fixes the mafParamValue indices used below:
  ''' 0 Threshold, 1 Cushion, 2 ATR Periods, 3 Time Limit.
  ''' </summary>
  Public Sub New()
    ' This function initializes all public facing properties of the stop,
    ' by calling the protected function Initialize with the proper data.

    'Let's create the description first.
    Dim sDescription As String
    sDescription = TL("Signals an exit when price moves to the gain side a specified threshold, and then moves to the loss side of a cushion relative to the greatest gain achieved.")

    ' Now we define the colors used to draw the curve.
    Dim anColors() As System.Drawing.Color = {Color.Purple, Color.DarkGray}

    ' Next we define the line style or styles
    Dim anStyles() As CallaRo.enuLineStyle = {enuLineStyle.Solid, enuLineStyle.Dotted}

    ' Then we define the parameters to be used:
    Dim asParamNames() As String = {"Threshold", "Cushion", "ATR Periods", "Time Limit"}
    Dim anParamTypes() As CallaRo.enuParamType = {enuParamType.Float, enuParamType.Float, enuParamType.Int, enuParamType.Int}
    ' A Time Limit of 0 means no bar limit, because CalculateExit and Plot only apply it when it
    ' is above 0.
    Dim afParamValues() As Single = {4, 2, 14, 0} 'Default values
    Dim afParamStarts() As Single = {2, 1, 6, 0} 'Optimization start values
    Dim afParamStops() As Single = {6, 3, 22, 10} 'Optimization stop values
    Dim afParamSteps() As Single = {1, 0.5, 4, 1} 'Optimization step values
    Dim abParamAdjustOptimizeStep() As Boolean = {True, True, True, False} 'True if we should adjust the optimize step with the optimization interval, false if not.

    'Other optimization variables
    Dim afEndValues() As Single = {2, 1, 6, 0} 'Final recommended values
    Dim afEndStops() As Single = {6, 3, 22, 10} 'Final optimization values
    Dim abCheckedByDefault() As Boolean = {False, True, False, False}

    'Initialize our ancestor object:
    InitializeStop(True, True, enuPriceUnit.ATR, True, True, True, enuEntryCalcOptions.EvalOnClose, True)
    InitializeDescription("NSP Trailing Profit Stop", "NSP Trailing Profit Stop", sDescription, "NSPTP")
    ' The line count of 2 must match the lengths of anColors and anStyles.
    InitializeDisplaySettings(2, Nothing, anColors, anStyles, Nothing, gofrmPictures.picTrailingProfit.Image)
    InitializeParameters(4, asParamNames, anParamTypes, afParamValues)
    InitializeParameterDisplaySettings(afEndValues, afEndStops, Nothing, Nothing, Nothing, Nothing)
    InitializeOptimization(afParamStarts, afParamStops, afParamSteps, abParamAdjustOptimizeStep)

  End Sub 'New
#End Region

#Region " Summary - This region contains the Summary property. "
  Public Overrides ReadOnly Property Summary() As String
    Get
      ' This function will return a string that summarizes the parameters used,
      ' and is used by the optimizer to display the parameters used in the back test.

      Dim sReturn As String

      ' Only the Threshold and the Cushion are reported, in the unit currently selected.
      Select Case mnUnit
        Case enuPriceUnit.Points
          sReturn = "Trailing Profit Stop with a threshold of " & mafParamValue(0).ToString & " points, and a stop of " & mafParamValue(1).ToString & " points."
        Case enuPriceUnit.Percent
          sReturn = "Trailing Profit Stop with a threshold of " & mafParamValue(0).ToString & " percent, and a stop of " & mafParamValue(1).ToString & " percent."
        Case enuPriceUnit.ATR
          sReturn = "Trailing Profit Stop with a threshold of " & mafParamValue(0).ToString & " ATR, and a stop of " & mafParamValue(1).ToString & " ATR."
        Case enuPriceUnit.PIP
          sReturn = "Trailing Profit Stop with a threshold of " & mafParamValue(0).ToString & " PIP, and a stop of " & mafParamValue(1).ToString & " PIP."
      End Select

      Return sReturn

    End Get
  End Property 'Summary
#End Region

#Region " CalculateExit - This region contains the methods to evaluate the exits. "
  Public Overrides Sub CalculateExit( _
    ByVal bLong As Boolean, _
    ByVal oDP As CNSDPBase, _
    ByVal oIndicators As CIndicatorLibBase, _
    ByVal lEntryRec As Integer, _
    ByVal fEntryValue As Single, _
    ByVal bCloseThruStop As Boolean, _
    ByVal anLongAdvisor() As Short, _
    ByVal anShortAdvisor() As Short, _
    ByRef tExitInfo As INorriVo.TypeExitInfo)

    '--- Make sure we should run, otherwise, return ---
    ' make sure there's at least one bar between the entry and the end of the data
    If lEntryRec <= 0 Then Exit Sub

    ' Make sure that there are enough records to run the stop.
    If mafParamValue(2) <= 0 And mnUnit = enuPriceUnit.ATR Then Exit Sub

    '--- Variable declarations ---
    Dim lMetExit As Integer 'Exit criteria met in bar
    Dim lEndRec As Integer 'The last bar to check

    '--- Determine mode of operation: ---
    tExitInfo.bActive = mbActive

    '--- Determine End Rec ---
    If mafParamValue(3) > 0 Then
      ' With a Time Limit of 5 and entry on bar 100, the last bar checked is 105, unless the
      ' caller's exit bar is earlier.
      If lEntryRec + mafParamValue(3) < tExitInfo.nExitBar Then
        lEndRec = lEntryRec + CInt(mafParamValue(3))
      Else
        lEndRec = tExitInfo.nExitBar
      End If
    Else
      lEndRec = tExitInfo.nExitBar
    End If

    '--- Get the correct arrays ---
    Dim afThresholdArray As Single()
    Dim afExitArray As Single()
    Dim afMetExitArray As Single()
    Dim afMetThresholdArray As Single()

    ' These arrays decide whether the exit is hit: only by closes, or also by intrabar extremes.
    If bCloseThruStop Then
      afMetExitArray = oDP.ArrClose()
      afMetThresholdArray = oDP.ArrClose()
    Else
      afMetExitArray = oDP.ArrHigh()
      afMetThresholdArray = oDP.ArrLow()
    End If

    ' These arrays set where the threshold and trailing levels are measured from.
    If mbUseClosePrice Then
      afThresholdArray = oDP.ArrClose()
      afExitArray = oDP.ArrClose()
    Else
      afThresholdArray = oDP.ArrHigh()
      afExitArray = oDP.ArrLow()
    End If

    ' Get the correct price for the entry
    Select Case mnEntryCalcOption
      Case enuEntryCalcOptions.EvalOnClose
        ' everything's fine, do nothing
      Case enuEntryCalcOptions.EvalOnNextOpen
        ' The entry options that read bar lEntryRec - 1 rely on the guard above that keeps
        ' lEntryRec at 1 or more.
        fEntryValue = oDP.Open(lEntryRec)  ' entry on the current day's open
      Case enuEntryCalcOptions.EvalOnThreshold
        fEntryValue = oDP.Close(lEntryRec - 1)  ' entry on threshold
      Case enuEntryCalcOptions.EvalOnSignalClose
        If bLong Then
          fEntryValue = oDP.Low(lEntryRec - 1)
        Else
          fEntryValue = oDP.High(lEntryRec - 1)
        End If
    End Select 'mnEntryCalcOption

    Dim fStop As Single
    Dim fExitLevel As Single

    ' The cushion is priced once at entry and stays fixed for the whole trade.
    fStop = GetStop(oDP, lEntryRec, fEntryValue, mafParamValue(1))

    If bLong Then

      ' For example, with 4 ATR and an ATR of 1.5, the threshold is 6 above the entry bar's value,
      ' rounded to the tick size.
      tExitInfo.fThreshold = RoundLevel(afThresholdArray(lEntryRec) + GetStop(oDP, lEntryRec, fEntryValue, mafParamValue(0)), oDP.TickSize)

      fExitLevel = afExitArray(lEntryRec) - fStop
      tExitInfo.fCurrentLossLevel = RoundLevel(fExitLevel, oDP.TickSize)
      tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel

      For lMetExit = lEntryRec + 1 To lEndRec

        ' A level raised on one bar takes effect only from the next bar, so a bar is never tested
        ' against a level built from its own price.
        tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel

        If tExitInfo.bActive Then
          ' A bar that activates the stop is not tested for an exit on that same bar, because
          ' activation sits in the ElseIf branch.
          If afMetThresholdArray(lMetExit) <= tExitInfo.fCurrentLossLevel Then
            tExitInfo.nExitBar = lMetExit
            tExitInfo.nSigExit = enuStops.TrailingProfitStop
            Exit Sub
          End If
        ElseIf Not tExitInfo.bActive Then
          tExitInfo.bActive = afThresholdArray(lMetExit) >= tExitInfo.fThreshold
          If tExitInfo.bActive Then
            tExitInfo.nActiveBar = lMetExit
          End If
        End If
        ' The trail is updated even before activation, and for longs it only ever moves up.
        fExitLevel = afExitArray(lMetExit) - fStop
        If fExitLevel > tExitInfo.fCurrentLossLevel Then
          tExitInfo.fNextLossLevel = RoundLevel(fExitLevel, oDP.TickSize)
        End If
      Next 'lMetExit
    Else
      ' For shorts the mirror rules apply: the threshold lies below, and the loss level sits above
      ' and only moves down.
      tExitInfo.fThreshold = RoundLevel(afExitArray(lEntryRec) - GetStop(oDP, lEntryRec, fEntryValue, mafParamValue(0)), oDP.TickSize)

      fExitLevel = afThresholdArray(lEntryRec) + fStop
      tExitInfo.fCurrentLossLevel = RoundLevel(fExitLevel, oDP.TickSize)
      tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel

      For lMetExit = lEntryRec + 1 To lEndRec

        tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel

        If tExitInfo.bActive Then
          If afMetExitArray(lMetExit) >= tExitInfo.fCurrentLossLevel Then
            tExitInfo.nExitBar = lMetExit
            tExitInfo.nSigExit = enuStops.TrailingProfitStop
            ' Leaving the loop here has the same effect as Exit Sub on the long side, because
            ' nothing follows the loop.
            Exit For
          End If
        ElseIf Not tExitInfo.bActive Then
          tExitInfo.bActive = afExitArray(lMetExit) <= tExitInfo.fThreshold
          If tExitInfo.bActive Then
            tExitInfo.nActiveBar = lMetExit
          End If
        End If

        fExitLevel = afThresholdArray(lMetExit) + fStop
        If fExitLevel < tExitInfo.fCurrentLossLevel Then
          tExitInfo.fNextLossLevel = RoundLevel(fExitLevel, oDP.TickSize)
        End If
      Next 'lMetExit
    End If 'bLong

  End Sub 'CalculateExit
#End Region

#Region " CalculateParam - This region contains the methods to return the parameters from an existing exit. "
  ''' <summary>
  ''' Works backwards from a given stop level to the Cushion, and overwrites mafParamValue(1) in the
  ''' current unit.
  ''' </summary>
  Public Overrides Sub CalculateParam( _
    ByVal fEntryValue As Single, ByRef fStopLevel As Single, _
    ByVal oDP As CNSDPBase, _
    ByVal oIndicators As CIndicatorLibBase, _
    ByVal lEntryRec As Integer, _
    ByVal lEndRec As Integer, _
    ByVal bLong As Boolean)

    ' This function calculates the parameters used given a specific fStopLevel price.
    ' for example, returning the number of points or percent used in this trade, making it suitable for optimization.

    '--- Make sure we should run, otherwise, return ---
    If lEntryRec <= 0 Then Exit Sub

    If fStopLevel <= 0 Then Exit Sub

    'Check for sufficient number of bars
    If mafParamValue(2) <= 0 And mnUnit = enuPriceUnit.ATR Then Exit Sub

    '--- Declare our local variables ---
    Dim fCushion, fATR As Single

    '--- Get Arrays ---
    Dim afArrLow() As Single
    Dim afArrHigh() As Single

    If mbUseClosePrice Then
      afArrHigh = oDP.ArrClose
      afArrLow = oDP.ArrClose
    Else
      afArrHigh = oDP.ArrHigh
      afArrLow = oDP.ArrLow
    End If

    ' Get the correct price for the entry
    Select Case mnEntryCalcOption
      Case enuEntryCalcOptions.EvalOnClose
        ' everything's fine, do nothing
      Case enuEntryCalcOptions.EvalOnNextOpen
        fEntryValue = oDP.Open(lEntryRec)  ' entry on the current day's open
      Case enuEntryCalcOptions.EvalOnThreshold
        fEntryValue = oDP.Close(lEntryRec - 1)  ' entry on threshold
      Case enuEntryCalcOptions.EvalOnSignalClose
        If bLong Then
          fEntryValue = oDP.Low(lEntryRec - 1)
        Else
          fEntryValue = oDP.High(lEntryRec - 1)
        End If
    End Select 'mnEntryCalcOption

    ' Get the cushion.
    If bLong Then
      ' For a long with a low of 100 at entry, a stop of 97 and an ATR of 1.5, the cushion is 3
      ' and the parameter becomes 2.
      fCushion = GetCushion(lEntryRec, lEndRec, afArrLow, fStopLevel, bLong)
    Else
      fCushion = GetCushion(lEntryRec, lEndRec, afArrHigh, fStopLevel, bLong)
    End If

    If mnUnit = enuPriceUnit.ATR Then
      fATR = oDP.ATREx(lEntryRec, mafParamValue(2))
      ' If the ATR is not a finite positive number, the parameter is left unchanged.
      If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then
        mafParamValue(1) = fCushion / fATR
      End If
    ElseIf mnUnit = enuPriceUnit.Percent Then
      mafParamValue(1) = 100 * fCushion / fEntryValue
    ElseIf mnUnit = enuPriceUnit.PIP Then
      If oDP.SymbolType = enuSymbolType.Forex Then
        ' Only Forex symbols are scaled by pip size, so other symbols keep raw price units.
        mafParamValue(1) = fCushion / CSng(oDP.ProfitData.Pip)
      Else
        mafParamValue(1) = fCushion
      End If
    Else
      mafParamValue(1) = fCushion
    End If

  End Sub 'CalculateParam

  ''' <summary>
  ''' Works backwards from a given level to the Threshold, and overwrites mafParamValue(0). The
  ''' distance is measured from the entry value, not from the entry bar's high or low.
  ''' </summary>
  Public Overrides Sub CalculateThreshold(ByVal fEntryValue As Single, ByRef fStopLevel As Single, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean)
    '--- Make sure we should run, otherwise, return ---
    If lEntryRec <= 0 Then Exit Sub
    If fStopLevel <= 0 Then Exit Sub

    If mafParamValue(2) <= 0 And mnUnit = enuPriceUnit.ATR Then Exit Sub

    ' Get the correct price for the entry
    Select Case mnEntryCalcOption
      Case enuEntryCalcOptions.EvalOnClose
        ' everything's fine, do nothing
      Case enuEntryCalcOptions.EvalOnNextOpen
        fEntryValue = oDP.Open(lEntryRec)  ' entry on the current day's open
      Case enuEntryCalcOptions.EvalOnThreshold
        fEntryValue = oDP.Close(lEntryRec - 1)  ' entry on threshold
      Case enuEntryCalcOptions.EvalOnSignalClose
        If bLong Then
          fEntryValue = oDP.Low(lEntryRec - 1)
        Else
          fEntryValue = oDP.High(lEntryRec - 1)
        End If
    End Select 'mnEntryCalcOption

    Dim fStop As Single
    Dim fATR As Single

    ' For a long entered at 50 with a level of 53, this gives 3, which is 6 percent in Percent
    ' mode.
    fStop = IIf(bLong, fStopLevel - fEntryValue, fEntryValue - fStopLevel)

    If mnUnit = enuPriceUnit.ATR Then
      fATR = oDP.ATREx(lEntryRec, mafParamValue(2))
      If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then
        mafParamValue(0) = fStop / fATR
      End If
    ElseIf mnUnit = enuPriceUnit.Percent Then
      mafParamValue(0) = 100 * fStop / fEntryValue
    ElseIf mnUnit = enuPriceUnit.PIP Then
      If oDP.SymbolType = enuSymbolType.Forex Then
        mafParamValue(0) = fStop / CSng(oDP.ProfitData.Pip)
      Else
        mafParamValue(0) = fStop
      End If
    Else
      mafParamValue(0) = fStop
    End If

  End Sub 'CalculateThreshold

  Private Function GetCushion(ByVal lEntry As Integer, ByVal lEnd As Integer, ByRef afArray() As Single, _
    ByVal fStopLevel As Single, ByVal bLong As Boolean) As Single

    ' The result is positive when the stop lies on the loss side of the entry bar's value.
    Return IIf(bLong, afArray(lEntry) - fStopLevel, fStopLevel - afArray(lEntry))
  End Function 'GetCushion

  ''' <summary>
  ''' Converts a parameter value in the current unit into a price distance.
  ''' </summary>
  Private Function GetStop( _
    ByVal oDP As CNSDPBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, _
    ByVal fValue As Single) As Single

    Dim fATR As Single, fReturn As Single
    If mnUnit = enuPriceUnit.ATR Then
      fATR = oDP.ATREx(lEntryRec, mafParamValue(2))
      If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then
        fReturn = fValue * fATR
      Else
        ' If the ATR is not a finite positive number, 1 percent of the entry value is used
        ' instead, so an entry of 50 gives 0.5.
        fReturn = fEntryValue * 0.01F
      End If
    ElseIf mnUnit = enuPriceUnit.Percent Then
      fReturn = fEntryValue * fValue / 100
    ElseIf mnUnit = enuPriceUnit.PIP Then
      If oDP.SymbolType = enuSymbolType.Forex Then
        fReturn = fValue * CSng(oDP.ProfitData.Pip)
      Else
        fReturn = fValue
      End If
    Else
      fReturn = fValue
    End If
    Return fReturn
  End Function 'GetStop

#End Region

#Region " Plot - This region contains code to draw the curves on the price rather than on a subchart. "
  ''' <summary>
  ''' Rebuilds the stop for every trade from the signals and draws it as polylines.
  ''' </summary>
  Public Overrides Sub Plot( _
    ByVal oDP As CNSDPBase, _
      ByVal oSignals As CSignalsBase, _
      ByVal oIndicators As CIndicatorLibBase, _
      ByVal oPlot As CSystemPlotBase, _
      ByVal anLongAdvisor() As Short, _
      ByVal anShortAdvisor() As Short)

    '--- Make sure we should run, otherwise, return ---
    ' Make sure there are records
    If oDP.NumRec <= 0 Then Exit Sub

    If mafParamValue(2) <= 0 And mnUnit = enuPriceUnit.ATR Then Exit Sub

    '--- Get the correct arrays ---
    Dim afMetArrayHigh() As Single
    Dim afMetArrayLow() As Single
    If mbUseClosePrice Then
      afMetArrayHigh = oDP.ArrClose
      afMetArrayLow = oDP.ArrClose
    Else
      afMetArrayHigh = oDP.ArrHigh
      afMetArrayLow = oDP.ArrLow
    End If

    '--- Set-up our local variables ---
    Dim bLong As Boolean
    Dim fArrayStop(oDP.NumRec - 1) As Single
    Dim fArrayExit(oDP.NumRec - 1) As Single
    Dim fExitLevel As Single, fStopLevel As Single
    Dim fThresholdLevel As Single, fStop As Single

    'Tracking variables
    Dim lEntry As Integer, lExit As Integer
    Dim fEntryValue As Single
    Dim lEnterTradeBar As Integer, lMetThresholdBar As Integer, lExitTradeBar As Integer

    Dim lCheckBar As Integer

    'Poly line data
    Dim aafPolyX()() As Single, aafPolyY()() As Single
    Dim anPolyCount() As Integer
    Dim anPolyLine() As Short
    Dim nPolyLines As Integer

    'Calculate initial signals
    Dim bGetTradeOK As Boolean = oSignals.GetNextTrade(0, lEnterTradeBar, lExitTradeBar, lEntry, lExit, fEntryValue, bLong)

    Do While bGetTradeOK And (lEnterTradeBar > 0)

      lMetThresholdBar = 0

      'A trade that runs past the time limit is drawn up to the limit
      If mafParamValue(3) > 0 AndAlso lExitTradeBar > lEnterTradeBar + mafParamValue(3) Then lExitTradeBar = lEnterTradeBar + CInt(mafParamValue(3))

      'Calculate entry value as necessary
      Select Case mnEntryCalcOption

        Case enuEntryCalcOptions.EvalOnClose
          ' everything's fine, do nothing

        Case enuEntryCalcOptions.EvalOnNextOpen
          fEntryValue = oDP.Open(lEnterTradeBar)  ' entry on the current day's open

        Case enuEntryCalcOptions.EvalOnThreshold
          fEntryValue = oDP.Close(lEnterTradeBar - 1)  ' entry on threshold

        Case enuEntryCalcOptions.EvalOnSignalClose
          If bLong Then
            fEntryValue = oDP.Low(lEnterTradeBar - 1) '  entry on the prior day's low
          Else
            fEntryValue = oDP.High(lEnterTradeBar - 1) ' entry on the prior day's high
          End If

      End Select
      fStop = GetStop(oDP, lEnterTradeBar, fEntryValue, mafParamValue(1))

      'Store the first entry in the exiting arrays
      fThresholdLevel = IIf(bLong, afMetArrayHigh(lEnterTradeBar) + GetStop(oDP, lEnterTradeBar, fEntryValue, mafParamValue(0)), afMetArrayLow(lEnterTradeBar) - GetStop(oDP, lEnterTradeBar, fEntryValue, mafParamValue(0)))
      fExitLevel = IIf(bLong, afMetArrayLow(lEnterTradeBar) - fStop, afMetArrayHigh(lEnterTradeBar) + fStop)
      fStopLevel = RoundLevel(fExitLevel, oDP.TickSize)

      fArrayExit(lEnterTradeBar) = fStopLevel

      For lCheckBar = lEnterTradeBar + 1 To lExitTradeBar

        ' Only the first qualifying bar is recorded. When mbActive is set, the first bar after
        ' entry counts as met.
        If ((bLong And afMetArrayHigh(lCheckBar) >= fThresholdLevel) Or (Not bLong And afMetArrayLow(lCheckBar) <= fThresholdLevel) Or mbActive) And lMetThresholdBar <= 0 Then
          lMetThresholdBar = lCheckBar
        End If

        ' Each bar shows the level built up to the bar before it, matching the one-bar lag in
        ' CalculateExit.
        If lMetThresholdBar > 0 Then fArrayStop(lCheckBar) = fStopLevel
        fArrayExit(lCheckBar) = fStopLevel

        fExitLevel = RoundLevel(IIf(bLong, afMetArrayLow(lCheckBar) - fStop, afMetArrayHigh(lCheckBar) + fStop), oDP.TickSize)
        If (bLong And fExitLevel > fStopLevel) Or (Not bLong And fExitLevel < fStopLevel) Or lCheckBar = lEnterTradeBar Then fStopLevel = fExitLevel

      Next 'lCheckBar

      ' If the threshold is never met, the pre-activation line covers the whole trade.
      If lMetThresholdBar = 0 Then lMetThresholdBar = lExitTradeBar

      PlotPolyLine(lEnterTradeBar, lMetThresholdBar, fArrayExit, 1, aafPolyX, aafPolyY, anPolyCount, anPolyLine, nPolyLines)

      If lMetThresholdBar > 0 Then
        PlotPolyLine(lMetThresholdBar, lExitTradeBar, fArrayStop, 0, aafPolyX, aafPolyY, anPolyCount, anPolyLine, nPolyLines)
      End If

      'Get the next entry
      bGetTradeOK = oSignals.GetNextTrade(lEntry, lEnterTradeBar, lExitTradeBar, lEntry, lExit, fEntryValue, bLong)
    Loop

    PlotPriceMultiPolyLine(oPlot, 0, oDP.NumRec - 1, aafPolyX, aafPolyY, anPolyCount, anPolyLine, nPolyLines, manLineColor, manLineStyle, manLineWidth)

  End Sub 'Plot
#End Region

#Region " Properties - This region contains the properties of the exit. "
  Public Overloads Overrides ReadOnly Property ParamAdjustable(ByVal nParamIndex As Integer) As Boolean
    Get
      Select Case nParamIndex
        Case 1
          Return True
        Case Else
          Return False
      End Select 'nParamIndex
    End Get
  End Property 'ParamAdjustable

#End Region

End Class 'CStopsNSP_TrailingProfit
