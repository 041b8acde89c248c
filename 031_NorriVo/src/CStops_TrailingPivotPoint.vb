' Implements a trailing stop that moves the exit level to each new loss-side zigzag pivot formed
' after entry, offset by a cushion measured in ATR, percent, points or PIPs. CalculateExit walks
' the bars from entry to the exit or time-limit bar. It gets pivots through GetPivot, pivot prices
' through GetPrice and the cushion distance through GetStop, and records the first bar whose price
' crosses the active level. CalculateParam works the other way, turning a given stop level into
' the Cushion parameter through GetCushion. Plot draws the zigzag and, for each trade in the
' signal set, the stepped stop levels through PlotPivotPoints. All of them read the inherited
' term, unit, entry-option and parameter fields.
Option Explicit On
Imports System.Diagnostics
Imports System.Drawing
Imports CallaRo

Public Class CStops_TrailingPivotPoint
    Inherits CStopBase

    ''' <summary>
    ''' Registers the stop's defaults with the base class: three parameters, Cushion (default 2),
    ''' ATR Periods (default 14) and Time Limit (default 0, which CalculateExit treats as no limit),
    ''' plus three plot lines.
    ''' </summary>
    Sub New()
        'Used to initialize basic functionality of class
        InitializeStop(False, True, enuPriceUnit.ATR, enuTerm.Medium, True, True, False, INorriVo.enuEntryCalcOptions.ActualFill, False)
        InitializeDescription("Trailing Pivot Point", "Trailing Pivot Point", _
            "Signals an exit when prices moves to the loss side of the trailing loss-side pivot points, formed after entry, and a cushion.", "TV")
        ' Line slot 0 (solid red) draws the stop levels, slot 1 (dotted gray) draws the vertical
        ' steps between levels, and slot 2 (dashed gray) draws the zigzag, as PlotPivotPoints and
        ' Plot index them.
        InitializeDisplaySettings(3, Nothing, _
                                  New Color() {Color.Red, Color.DarkGray, Color.DarkGray}, _
                                  New enuLineStyle() {enuLineStyle.Solid, enuLineStyle.Dotted, enuLineStyle.Dashed}, _
                                  Nothing, gofrmPictures.picTrailingPivotPoint.Image)

        InitializeParameters(3, New String() {"Cushion", "ATR Periods", "Time Limit"}, _
                             New enuParamType() {enuParamType.SingleValue, enuParamType.IntegerValue, enuParamType.IntegerValue}, _
                             New Single() {2, 14, 0})

        InitializeParameterDisplaySettings(New Single() {1, 6, 0}, New Single() {3, 22, 10}, Nothing, Nothing, Nothing, Nothing)

        ' Each array holds one entry per parameter in the order Cushion, ATR Periods, Time Limit;
        ' Time Limit's flag is False here, and ParamAdjustable narrows the optimizer further to
        ' Cushion alone.
        InitializeOptimization(New Single() {1, 6, 0}, _
                               New Single() {3, 22, 10}, _
                               New Single() {0.5, 4, 1}, _
                               New Boolean() {True, True, False})
    End Sub

    '***Required For All Stops***
    '**Summary Property**
    'Description: returns a brief description of the trading rule, including the stop values
    'Remarks: Include significant parameter values
    'Overrides: CStopBase
    'Called By: frmStopMain.txtSummary
    'Calls: NA
    Public Overrides ReadOnly Property Summary() As String
        Get
            Dim sTerm As String

            Select Case mnTerm
                Case enuTerm.Short
                    sTerm = "short Term"
                Case enuTerm.Medium
                    sTerm = "medium Term"
                Case enuTerm.Long
                    sTerm = "long Term"
                Case Else
                    sTerm = "? Term"
            End Select

            ' Example: with the medium term, a cushion of 2 and the ATR unit, the text reads
            ' "Trailing Pivot Point (medium Term) with a cushion of 2 ATR."
            Summary = "Trailing Pivot Point (" & sTerm & _
                ") with a cushion of " & mafParamValue(0).ToString

            Select Case mnUnit
                Case enuPriceUnit.Points
                    Summary &= " points."
                Case enuPriceUnit.Percent
                    Summary &= " percent."
                Case enuPriceUnit.ATR
                    Summary &= " ATR."
                Case enuPriceUnit.PIPs
                    Summary &= " PIPs."
                Case Else
                    Debug.Assert(False, "")
                    Summary &= "."
            End Select
        End Get
    End Property

    '***Required For All Stops***
    '**Calculate Method**
    'Description: calculate exit
    'Remarks: adjustable stop sent after entry and incorporates initial entry calculation options
    'Overrides: CStopBase
    'Called By: frmBackTest.GetBackTestingStopSignalsLong and frmBackTest.GetBackTestingStopSignalsShort during back tests
    'Calls: GetPivot, GetPrice, GetStop, and RoundLevel
    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
         ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, _
         ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As INorriVo.TypeExitInfo)
        'Common Declarations
        Dim alZigZag() As Integer
        Dim fStopUnit As Single

        'Specific Declarations
        Dim afEffectiveDP() As Single
        Dim afAdverseDP() As Single
        Dim afLevel() As Single
        Dim fNewLevel As Single
        Dim l As Integer
        Dim lExitRec As Integer

        ' The pivot and ATR lookups below read lEntryRec - 1, so an entry on or before bar 0
        ' leaves tExitInfo untouched; an ATR unit with a nonpositive period also returns early
        ' because no ATR period is available to size the cushion.
        If lEntryRec <= 0 Then
            Exit Sub
        ElseIf mafParamValue(1) <= 0 AndAlso mnUnit = enuPriceUnit.ATR Then
            'No ATR
            Exit Sub
        End If

        ' Re-bases the entry price that GetStop uses (for the percent unit and the ATR fallback)
        ' according to the entry option; ActualFill keeps the caller's fill price.
        Select Case mnEntryCalcOption
            Case INorriVo.enuEntryCalcOptions.ActualFill
                'Do nothing because takes precedence over calc option
            Case INorriVo.enuEntryCalcOptions.OpenBar
                fEntryValue = oDP.Open(lEntryRec)
            Case INorriVo.enuEntryCalcOptions.CloseBarBefore
                fEntryValue = oDP.Close(lEntryRec - 1)
            Case INorriVo.enuEntryCalcOptions.SignalBar
                If bLong Then
                    fEntryValue = oDP.Low(lEntryRec - 1)
                Else
                    fEntryValue = oDP.High(lEntryRec - 1)
                End If
            Case Else
                Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
        End Select

        'Assume no stop
        tExitInfo.bActive = True
        ' Both levels start at zero, which is what the caller sees if the routine leaves before
        ' any pivot level is set.
        tExitInfo.fCurrentLossLevel = 0
        tExitInfo.fNextLossLevel = 0

        ' Bar index of the newest pivot already turned into a level; -1 lets the first post-entry
        ' pivot qualify.
        Dim nHighestPivot As Integer = -1
        afEffectiveDP = oDP.ArrClose
        'Get ZigZags
        GetPivot(oDP, alZigZag, bLong)

        'Time limit
        If mafParamValue(2) > 0 Then
            ' Example: entry at bar 50 with a limit of 10 and a caller exit bar of 80 gives 60 <
            ' 80, so the scan stops at bar 60; a limit that reaches past the caller's exit bar
            ' keeps that bar.
            If (lEntryRec + mafParamValue(2) < tExitInfo.nExitBar) Then
                'Shorten lookahead
                lExitRec = lEntryRec + CInt(mafParamValue(2))
            Else
                lExitRec = tExitInfo.nExitBar
            End If
        Else
            'Infinite loop back
            lExitRec = tExitInfo.nExitBar
        End If

        'Closes Above/Below?
        If bCloseThruStop Then
            ' bCloseThruStop picks the price tested against the level: closes only, or the bar's
            ' low (long) and high (short), so an intrabar touch counts.
            afAdverseDP = oDP.ArrClose
            afEffectiveDP = oDP.ArrClose
        Else
            afAdverseDP = oDP.ArrHigh
            afEffectiveDP = oDP.ArrLow
        End If

        'Cushion
        fStopUnit = GetStop(oDP, lEntryRec, fEntryValue)

        ' Long side: the level sits below pivot lows minus the cushion and only moves up.
        If bLong Then
            afLevel = oDP.ArrLow
            ' A pivot recorded at the entry bar seeds the first level from the pivot seen on the
            ' bar before entry; with no pivot the level stays 0, which no positive price reaches
            ' in the <= tests below.
            If alZigZag(lEntryRec) <> -1 Then
                tExitInfo.fCurrentLossLevel = GetPrice(oDP, alZigZag(lEntryRec - 1), True)

                ' GetPrice returns 0 for a missing pivot, so a nonpositive price ends the routine
                ' with both levels still 0.
                If tExitInfo.fCurrentLossLevel > 0 Then
                    ' Example: a pivot low of 100 with a cushion of 3 (2 x ATR 1.5) gives 97 after
                    ' rounding to the tick size.
                    tExitInfo.fCurrentLossLevel = RoundLevel(tExitInfo.fCurrentLossLevel - fStopUnit, oDP.TickSize)
                Else
                    'Negative stops not tracked, maximum risk threshold
                    Exit Sub
                End If
            End If
            tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel

            For l = lEntryRec To lExitRec
                ' A level found on a bar only applies from the following bar, because
                ' fNextLossLevel is promoted here at the top of each pass; a pivot confirmed on
                ' bar l cannot stop the trade on that same bar.
                tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel
                ' alZigZag holds, for each bar, the bar index of the latest pivot, so a value
                ' larger than at entry means a pivot formed after entry.
                If alZigZag(l) > alZigZag(lEntryRec) Then
                    ' The exit test runs before any move of the level; the first bar whose tested
                    ' price is at or below the current level becomes nExitBar.
                    If afEffectiveDP(l) <= tExitInfo.fCurrentLossLevel Then
                        tExitInfo.nExitBar = l
                        tExitInfo.nSigExit = enuStops.TrailingPivotPoint
                        Exit Sub
                    ElseIf alZigZag(l) > nHighestPivot Then
                        'New pivot
                        fNewLevel = GetPrice(oDP, alZigZag(l), True) - fStopUnit

                        ' Only a level at or above the current one is accepted, so the stop never
                        ' loosens; a lower pivot is skipped and nHighestPivot stays put. Example:
                        ' with a current level of 97, a new pivot low of 104 and a cushion of 3
                        ' gives 101, which takes effect from the next bar.
                        If fNewLevel >= tExitInfo.fCurrentLossLevel Then
                            'New level higher than last level
                            'Set next stop level
                            tExitInfo.fNextLossLevel = RoundLevel(fNewLevel, oDP.TickSize)
                            'Is new highest pivot
                            nHighestPivot = alZigZag(l)
                        End If
                    End If
                Else
                    ' Before any post-entry pivot appears, the seeded level is still tested on
                    ' every bar.
                    If afEffectiveDP(l) <= tExitInfo.fCurrentLossLevel Then
                        tExitInfo.nExitBar = l
                        tExitInfo.nSigExit = enuStops.TrailingPivotPoint
                        Exit Sub
                    End If
                End If
            Next l
        Else
            'Short
            afLevel = oDP.ArrHigh
            ' Short side mirrors the long side: levels sit above pivot highs plus the cushion and
            ' only move down.
            If alZigZag(lEntryRec) <> -1 Then
                tExitInfo.fCurrentLossLevel = GetPrice(oDP, alZigZag(lEntryRec - 1), False)

                If tExitInfo.fCurrentLossLevel > 0 Then
                    tExitInfo.fCurrentLossLevel = RoundLevel(tExitInfo.fCurrentLossLevel + fStopUnit, oDP.TickSize)
                Else
                    'Negative stops not tracked, maximum risk threshold
                    Exit Sub
                End If
            End If
            tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel

            For l = lEntryRec To lExitRec
                tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel
                If alZigZag(l) > alZigZag(lEntryRec) Then
                    ' The > 0 guard keeps a zero level from being crossed by every positive high;
                    ' Exit For ends the scan as Exit Sub does on the long side.
                    If tExitInfo.fCurrentLossLevel > 0 AndAlso afAdverseDP(l) >= tExitInfo.fCurrentLossLevel Then
                        tExitInfo.nExitBar = l
                        tExitInfo.nSigExit = enuStops.TrailingPivotPoint
                        Exit For
                    ElseIf alZigZag(l) > nHighestPivot Then
                        'New pivot
                        fNewLevel = GetPrice(oDP, alZigZag(l), False) + fStopUnit

                        ' A zero current level accepts any pivot as the first level; after that
                        ' only equal or lower levels are kept. Example: with a current level of
                        ' 110, a pivot high of 105 and a cushion of 3 gives 108.
                        If fNewLevel <= tExitInfo.fCurrentLossLevel OrElse tExitInfo.fCurrentLossLevel = 0 Then
                            'New level lower than last level
                            'Set next stop level
                            tExitInfo.fNextLossLevel = RoundLevel(fNewLevel, oDP.TickSize)
                            'Is new highest pivot
                            nHighestPivot = alZigZag(l)
                        End If
                    End If
                Else
                    If tExitInfo.fCurrentLossLevel > 0 AndAlso afAdverseDP(l) >= tExitInfo.fCurrentLossLevel Then
                        tExitInfo.nExitBar = l
                        tExitInfo.nSigExit = enuStops.TrailingPivotPoint
                        Exit For
                    End If
                End If
            Next l
        End If
    End Sub

    ''' <summary>
    ''' Fetches the zigzag pivot-reversal calculation for the stop's term and returns its integer
    ''' series, channel 1 for longs and 0 for shorts; each element is a pivot's bar index, or
    ''' negative when there is none.
    ''' </summary>
    Private Sub GetPivot(ByVal oDP As CNSDPBase, ByRef anZZ() As Integer, ByVal bLong As Boolean)
        Dim oIDP As COTDPBase
        Dim oCalc As CCalculationsBase
        Dim afAdx(0) As Single

        oIDP = oDP
        oCalc = oIDP.GetDPCalculation(enuDPCalculationType.ZigZagPricePointReversal, mnTerm, afAdx)
        anZZ = oCalc.ArrayIntegerData(CShort(IIf(bLong, 1, 0)))
        Return
    End Sub

    ''' <summary>
    ''' Returns the price at pivot bar nZZ: the low (long) or high (short), or the close for both
    ''' when mbUseClosePrice is set; a negative index yields 0, which callers read as no pivot. IIf
    ''' evaluates both branches, so both arrays are indexed either way.
    ''' </summary>
    Private Function GetPrice(ByVal oDP As CNSDPBase, ByVal nZZ As Integer, ByVal bLong As Boolean) As Single
        Dim afAdverseDP() As Single
        Dim afEffectiveDP() As Single

        'No pivot
        If nZZ < 0 Then
            Return 0
        End If

        If mbUseClosePrice Then
            afAdverseDP = oDP.ArrClose
            afEffectiveDP = oDP.ArrClose
        Else
            afAdverseDP = oDP.ArrHigh
            afEffectiveDP = oDP.ArrLow
        End If
        Return IIf(bLong, afEffectiveDP(nZZ), afAdverseDP(nZZ))
    End Function

    '***Required For All Stops***
    '**Optimization Method**
    'Description: determines stop value
    'Overrides: CStopBase
    'Calls: GetPivot and GetCushion
    'Called By: CMA.cmdOptimize(), PrepareParameterTypeStops, MAEMFE and WalkForward
    Public Overrides Sub CalculateParam(ByVal fEntryValue As Single, _
        ByRef fStopLevel As Single, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
        ByVal lEntryRec As Integer, _
        ByVal lEndRec As Integer, ByVal bLong As Boolean)

        Dim anZZ() As Integer
        Dim fCushion As Single
        Dim fATR As Single

        If lEntryRec <= 0 Then
            Exit Sub
        ElseIf mafParamValue(1) <= 0 AndAlso mnUnit = enuPriceUnit.ATR Then
            'No ATR
            Exit Sub
        End If

        'Get ZigZags
        GetPivot(oDP, anZZ, bLong)

        'If no pivot, exit
        If anZZ(lEntryRec - 1) < 0 Then
            ' Checks the pivot on the bar before entry, which is the one GetCushion starts from;
            ' without it no cushion can be derived and parameter 0 stays as it was.
            Exit Sub
        End If

        Select Case mnEntryCalcOption
            Case INorriVo.enuEntryCalcOptions.ActualFill
                'Do nothing because takes precedence over calc option
            Case INorriVo.enuEntryCalcOptions.OpenBar
                fEntryValue = oDP.Open(lEntryRec)
            Case INorriVo.enuEntryCalcOptions.CloseBarBefore
                fEntryValue = oDP.Close(lEntryRec - 1)
            Case INorriVo.enuEntryCalcOptions.SignalBar
                If bLong Then
                    fEntryValue = oDP.Low(lEntryRec - 1)
                Else
                    fEntryValue = oDP.High(lEntryRec - 1)
                End If
            Case Else
                Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
        End Select

        'Get cushion from best pivot after entry
        fCushion = GetCushion(oDP, anZZ, fStopLevel, lEntryRec, lEndRec, bLong)

        ' Converts the price-distance cushion back into parameter 0 in the configured unit, the
        ' inverse of GetStop. Example: a cushion of 8 with an ATR of 2 stores 4; with the percent
        ' unit and an entry of 200 it also stores 4. An ATR outside 0 to 1E+38 leaves the
        ' parameter unchanged.
        If mnUnit = enuPriceUnit.ATR Then
            fATR = oDP.ATREx(lEntryRec - 1, mafParamValue(1))
            If fATR > -1E+38 And fATR < 1E+38 And fATR > 0 Then
                mafParamValue(0) = fCushion / fATR
            End If
        ElseIf mnUnit = enuPriceUnit.Percent Then
            mafParamValue(0) = 100 * fCushion / fEntryValue
        ElseIf mnUnit = enuPriceUnit.PIPs AndAlso oDP.SymbolType = enuSymbolType.Forex Then
            mafParamValue(0) = fCushion / CSng(oDP.ProfitData.Pip)
        Else
            mafParamValue(0) = fCushion
        End If
    End Sub

    ''' <summary>
    ''' Returns the largest distance between fStopLevel and a pivot price, starting with the
    ''' pre-entry pivot and then trying each post-entry pivot; with no pre-entry pivot it returns 0.
    ''' Example, long with a stop of 95: a pre-entry pivot low of 100 gives 5, and a later pivot low
    ''' of 103 gives 8, so 8 is returned.
    ''' </summary>
    Private Function GetCushion(ByVal oDP As CNSDPBase, ByVal anZZ() As Integer, ByVal fStopLevel As Single, ByVal lEntry As Integer, _
                            ByVal lEnd As Integer, ByVal bLong As Boolean) As Single
        Dim lBestPivot As Integer
        Dim fBestPrice As Single
        Dim lPivot As Integer
        Dim fNewPrice As Single
        Dim fNewCushion As Single

        'Get cushion from best pivot after entry
        fBestPrice = GetPrice(oDP, anZZ(lEntry - 1), bLong)
        If fBestPrice <= 0 Then
            'No pivot
            Return 0
        End If
        'Start with cushion from the pivot before entry
        GetCushion = IIf(bLong, fBestPrice - fStopLevel, fStopLevel - fBestPrice)

        For lPivot = lEntry To lEnd
            ' A pivot counts only if it is newer than the one at entry and newer than the last
            ' pivot that widened the cushion; lBestPivot starts at 0 until a best pivot is
            ' recorded.
            If anZZ(lPivot) > anZZ(lEntry) And anZZ(lPivot) > lBestPivot Then
                'Pivot from after entry and pivot is after to last better one
                fNewPrice = GetPrice(oDP, anZZ(lPivot), bLong)
                fNewCushion = IIf(bLong, fNewPrice - fStopLevel, fStopLevel - fNewPrice)
                If fNewCushion > GetCushion Then
                    'Record cushion and new best pivot price
                    GetCushion = fNewCushion
                    lBestPivot = anZZ(lPivot)
                End If
            End If
        Next lPivot
    End Function

    ''' <summary>
    ''' Turns parameter 0 into a price distance. The ATR unit multiplies by the ATR over the ATR
    ''' Periods parameter on the bar before entry, falling back to 1% of the entry value when that
    ''' ATR is not between 0 and 1E+38. Percent takes that share of the entry value, PIPs multiply
    ''' by the pip size only for forex, and everything else uses the value as points. Example: 2 x
    ''' ATR 1.5 gives 3; 2 percent of 50 gives 1.
    ''' </summary>
    Private Function GetStop(ByVal oDP As CNSDPBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single) As Single
        Dim fATR As Single

        If mnUnit = enuPriceUnit.ATR Then
            fATR = oDP.ATREx(lEntryRec - 1, mafParamValue(1))
            If fATR > -1E+38 And fATR < 1E+38 And fATR > 0 Then
                Return mafParamValue(0) * fATR
            Else
                Return fEntryValue * 0.01F
            End If
        ElseIf mnUnit = enuPriceUnit.Percent Then
            Return fEntryValue * mafParamValue(0) / 100
        ElseIf mnUnit = enuPriceUnit.PIPs AndAlso oDP.SymbolType = enuSymbolType.Forex Then
            Return mafParamValue(0) * CSng(oDP.ProfitData.Pip)
        Else
            Return mafParamValue(0)
        End If
    End Function

    '***Required For All Stops***
    '**Plot Method**
    'Description: plots trading rule on the main DP
    'Overrides: CStopBase
    'Calls: PlotPriceZigZag and PlotPivotPoints
    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)
        Dim alZigZagLong() As Integer, alZigZagShort() As Integer
        Dim afDPClose() As Single
        Dim afDPHigh() As Single, afDPLow() As Single
        Dim oCalc As CCalculationsBase

        'Options
        Dim afEffectiveDP() As Single, afAdverseDP() As Single

        Dim oIDP As COTDPBase

        Dim nEntryRec As Integer, nExitRec As Integer, nExitBarUsed As Integer, nExitSignal As Integer
        Dim fEntryPrice As Single
        Dim bLong As Boolean
        Dim afADX(0) As Single

        ' Nothing is drawn without bars, and the ATR unit needs a positive period.
        If oDP.NumRec <= 0 Then
            'Can't plot anything
            Exit Sub
        ElseIf mafParamValue(1) <= 0 AndAlso mnUnit = enuPriceUnit.ATR Then
            'No ATR
            Exit Sub
        End If

        'Get ZigZags
        oIDP = oDP
        ' Both the long (1) and short (0) pivot series are fetched once, so each trade picks its
        ' side without another lookup.
        oCalc = oIDP.GetDPCalculation(enuDPCalculationType.ZigZagPricePointReversal, mnTerm, afADX)
        alZigZagLong = oCalc.ArrayIntegerData(1)
        alZigZagShort = oCalc.ArrayIntegerData(0)

        afDPClose = oDP.ArrClose
        afDPHigh = oDP.ArrHigh
        afDPLow = oDP.ArrLow

        'Closes Above/Below?
        If mbUseClosePrice Then
            afAdverseDP = oDP.ArrClose
            afEffectiveDP = oDP.ArrClose
        Else
            afAdverseDP = oDP.ArrHigh
            afEffectiveDP = oDP.ArrLow
        End If

        'Plot zigzag to main DP
        PlotPriceZigZag(oDP, oIndicators, oPlot, mnTerm, 0, 0, oDP.NumRec - 1, manLineColor(2), manLineStyle(2), manLineWidth(2))

        'Get next signal
        If oSignals.GetNextTrade(0, nEntryRec, nExitRec, nExitBarUsed, nExitSignal, fEntryPrice, bLong) Then
            ' Trades are walked in order, each GetNextTrade call starting from the previous
            ' trade's exit bar; the loop ends when no further trade is returned or the entry bar
            ' is 0.
            Do While nEntryRec > 0
                ' With a time limit, the first trade whose exit falls beyond entry plus the limit
                ' ends the whole plot, so later trades are not drawn either. Example: a limit of
                ' 10, entry at 50 and exit at 65 stop here.
                If mafParamValue(2) > 0 Then
                    'Is current trade past time span?
                    If nExitRec > nEntryRec + mafParamValue(2) Then
                        'Can't draw further
                        Exit Sub
                    End If
                End If
                'Plot one entry
                Select Case mnEntryCalcOption
                    ' Uses the same entry-price options as CalculateExit, so GetStop sizes the
                    ' cushion from the same entry price.
                    Case INorriVo.enuEntryCalcOptions.ActualFill
                    Case INorriVo.enuEntryCalcOptions.OpenBar
                        fEntryPrice = oDP.Open(nEntryRec)
                    Case INorriVo.enuEntryCalcOptions.CloseBarBefore
                        fEntryPrice = oDP.Close(nEntryRec - 1)
                    Case INorriVo.enuEntryCalcOptions.SignalBar
                        If bLong Then
                            fEntryPrice = oDP.Low(nEntryRec - 1)
                        Else
                            fEntryPrice = oDP.High(nEntryRec - 1)
                        End If
                    Case Else
                        Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
                End Select
                If bLong Then
                    'Use longs
                    PlotPivotPoints(oDP, oIndicators, oPlot, alZigZagLong, afDPClose, afDPHigh, afDPLow, bLong, nEntryRec, fEntryPrice, nExitRec)
                Else
                    'Use shorts
                    PlotPivotPoints(oDP, oIndicators, oPlot, alZigZagShort, afDPClose, afDPHigh, afDPLow, bLong, nEntryRec, fEntryPrice, nExitRec)
                End If

                'Get next trade
                If oSignals.GetNextTrade(nExitBarUsed, nEntryRec, nExitRec, nExitBarUsed, nExitSignal, fEntryPrice, bLong) = False Then
                    Exit Sub
                End If
            Loop
        End If
    End Sub

    ''' <summary>
    ''' Buffers the stepped stop for one trade as line segments and plots them in one
    ''' PlotPriceMultiLine call. Levels always come from the pivot bar's low (long) or high (short),
    ''' minus or plus the cushion, rounded to ticks. After the scan the last accepted level is
    ''' extended to the exit bar; if no step was drawn, the first post-entry level, or else the
    ''' entry-bar level, is drawn flat from entry to exit.
    ''' </summary>
    Private Sub PlotPivotPoints(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByRef anZZ() As Integer, _
        ByRef afDPClose() As Single, ByRef afDPHigh() As Single, ByRef afDPLow() As Single, _
        ByVal bLong As Boolean, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal lExitRec As Integer)
        'Paints a horizontal line at each trailing stop level and a vertical step up (long) or down (short) to each better level
        Dim fOldPrice As Single, fNewPrice As Single
        Dim lLineStart As Integer
        Dim l As Integer

        Dim bFirstLine As Boolean
        Dim fOldEntryWithOffset As Single, fLowerLine As Single

        'Line buffers
        Dim afLineX()() As Single, afLineY()() As Single
        Dim anLineRec() As Integer
        Dim anLineStyle() As Short
        Dim nLineCount As Integer

        lLineStart = lEntryRec

        ' With a pivot already known at entry, the starting level comes from it; otherwise
        ' fOldPrice stays 0 and the first later pivot supplies it.
        If anZZ(lLineStart) > -1 Then
            'Line start at entry point
            If bLong Then
                fOldPrice = RoundLevel(afDPLow(anZZ(lLineStart)) - GetStop(oDP, lEntryRec, fEntryValue), oDP.TickSize)
            Else
                fOldPrice = RoundLevel(afDPHigh(anZZ(lLineStart)) + GetStop(oDP, lEntryRec, fEntryValue), oDP.TickSize)
            End If
        End If

        ' The cushion is computed once per trade and reused for every later level.
        fOldEntryWithOffset = GetStop(oDP, lEntryRec, fEntryValue)
        For l = lEntryRec + 1 To lExitRec
            ' anZZ(lLineStart) moves to each accepted pivot, so only pivots newer than the last
            ' step are compared; a worse pivot leaves lLineStart unchanged and is checked again on
            ' the following bars.
            If anZZ(l) > anZZ(lLineStart) Then
                If bLong Then
                    fNewPrice = RoundLevel(afDPLow(anZZ(l)) - fOldEntryWithOffset, oDP.TickSize)
                Else
                    fNewPrice = RoundLevel(afDPHigh(anZZ(l)) + fOldEntryWithOffset, oDP.TickSize)
                End If
                If fOldPrice = 0 Then
                    fOldPrice = fNewPrice
                End If
                ' fLowerLine keeps the first post-entry level as the fallback drawn when no step
                ' is ever accepted.
                If fLowerLine = 0 Then
                    fLowerLine = fNewPrice
                End If

                ' Example, long: an old level of 97 and a new one of 101 accept the step, drawing
                ' a flat segment at 97 up to bar l and a vertical segment from 97 to 101 at l; a
                ' new level of 95 is ignored.
                If (bLong And fNewPrice >= fOldPrice) Or (Not bLong And fNewPrice <= fOldPrice) Then

                    'Draw horizonal line
                    If anZZ(lLineStart) > -1 Then
                        ' Segments are drawn only when the previous level came from a real pivot;
                        ' when the trade began without one, the first accepted pivot only sets the
                        ' starting level.
                        PlotLine(IIf(lLineStart < lEntryRec, lEntryRec, lLineStart), fOldPrice, l, fOldPrice, 0, afLineX, afLineY, anLineRec, anLineStyle, nLineCount)

                        PlotLine(l, fOldPrice, l, fNewPrice, 1, afLineX, afLineY, anLineRec, anLineStyle, nLineCount)
                        bFirstLine = True
                    End If

                    'Prepare for next
                    fOldPrice = fNewPrice
                    lLineStart = l
                End If
            End If
        Next l

        'Plot last line
        If bFirstLine Then
            'Draw horizonal line
            PlotLine(IIf(lLineStart < lEntryRec, lEntryRec, lLineStart), fOldPrice, lExitRec, fOldPrice, 0, afLineX, afLineY, anLineRec, anLineStyle, nLineCount)
        ElseIf fLowerLine <> 0 Then
            'Draw horizonal line
            PlotLine(lEntryRec, fLowerLine, lExitRec, fLowerLine, 0, afLineX, afLineY, anLineRec, anLineStyle, nLineCount)
        ElseIf fOldPrice <> 0 Then
            'Draw horizonal line
            PlotLine(lEntryRec, fOldPrice, lExitRec, fOldPrice, 0, afLineX, afLineY, anLineRec, anLineStyle, nLineCount)
        End If

        'If plotted, plot lines
        PlotPriceMultiLine(oPlot, 0, oDP.NumRec - 1, afLineX, afLineY, anLineRec, anLineStyle, nLineCount, manLineColor, manLineStyle, manLineWidth)
    End Sub

    '***Required For All Stops***
    '**ParamAdjustable Property**
    '**Optimization Methods**
    'Description: Returns True if the optimizer can use the parameter
    'Remarks: alter ParamAdjustable if not all of the parameters are used during optimization
    'Overrides: CStopBase
    'Called By: Wherever optimization is used, e.g., PrepareParameterTypeStops, MAFMFE, WalkForward, and cmdOptimize
    'Calls: NA
    Public Overrides ReadOnly Property ParamAdjustable(ByVal nParamIndex As Integer) As Boolean
        Get
            ' Only Cushion (index 0) is exposed to the optimizer, matching CalculateParam, which
            ' derives nothing but parameter 0.
            Return nParamIndex = 0
        End Get
    End Property
End Class
