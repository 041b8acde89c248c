' Implements a trailing profit stop: a stop that arms once price has moved a threshold distance in
' the trade's favour, then exits when price falls back by a cushion from the best level reached,
' trailing bar by bar. Parameter 0 is the threshold, 1 the cushion, 2 the ATR period used when
' distances are ATR multiples, and 3 an optional bar limit. GetStop turns a parameter into a price
' distance. CalculateExit and GetPlotInfo both use that distance to walk each trade's bars with
' the same one-bar-lagged ratchet. CalculateParam and CalculateThreshold run the conversion
' backwards, writing a chosen price level into parameters 1 and 0, and all of these resolve the
' entry price through the same entry calculation option switch.
Imports System.Drawing
Imports CallaRo
Imports CallaRo.modLocalize
Imports CallaRo.enuLineStyle
Imports CallaRo.enuParamType
Imports CallaRo.enuStops
Imports CallaRo.enuPriceUnit
Imports CallaRo.enuSymbolType

Public Class CStops_TrailingProfit
    Inherits CStopBase

    ''' <summary>
    ''' Sets up the stop's four parameters with index-aligned arrays: position n in each array
    ''' belongs to parameter n, so an added parameter needs an entry in every array and a matching
    ''' count in InitializeParameters.
    ''' </summary>
    Sub New()
        Dim sDescription As String = TL("Signals an exit when price moves to the gain side a specified threshold, and then moves to the loss side of " & _
        "a cushion relative to the greatest gain achieved.")
        Dim anLineColor() As Color = {Color.Purple, Color.DarkGray}
        Dim anLineStyle() As enuLineStyle = {enuLineStyle.SolidLine, enuLineStyle.DashLine}
        Dim asParamName() As String = {"Threshold", "Cushion", "ATR Periods", "Time Limit"}
        Dim anParamType() As enuParamType = {enuParamType.PriceUnits, enuParamType.PriceUnits, enuParamType.Integer, enuParamType.Integer}
        ' A time limit of 0 turns the limit off, because CalculateExit and GetPlotInfo apply it
        ' only when it is above 0.
        Dim afDefault() As Single = {1, 1, 14, 0}
        Dim afStart() As Single = {1, 1, 6, 0}
        Dim afEnd() As Single = {6, 3, 22, 10}
        ' With these ranges the optimizer steps the threshold from 1 to 6 by 1, the cushion from 1
        ' to 3 by 0.5 and the ATR period from 6 to 22 by 4; the time limit is kept out by
        ' abOptimize.
        Dim afStep() As Single = {1, 0.5, 4, 1}
        Dim abOptimize() As Boolean = {True, True, True, False}
        Dim afDefaultDisplay() As Single = {1, 1, 6, 0}
        Dim afMaxDisplay() As Single = {6, 3, 22, 10}
        Dim abDisplayAsPercent() As Boolean = {False, True, False, False}

        Call InitializeStop(True, True, enuPriceUnit.ATRMultiple, True, True, True, enuEntryCalcOptions.IncludeEntryPrice, True)
        Call InitializeDescription("Trailing Profit Stop", "Trailing Profit Stop", sDescription, "TP")
        Call InitializeDisplaySettings(2, Nothing, anLineColor, anLineStyle, Nothing, gofrmPictures.picTrailingProfit.Image)
        Call InitializeParameters(4, asParamName, anParamType, afDefault)
        Call InitializeParameterDisplaySettings(afDefaultDisplay, afMaxDisplay, Nothing, Nothing, Nothing, Nothing)
        Call InitializeOptimization(afStart, afEnd, afStep, abOptimize)
    End Sub

    ''' <summary>
    ''' Builds a one-sentence description from the threshold and cushion values, with the unit word
    ''' chosen from mnUnit; an unknown unit trips the debug assertion and falls back to text without
    ''' a unit.
    ''' </summary>
    Public Overrides ReadOnly Property Summary() As String
        Get
            Select Case mnUnit
                Case enuPriceUnit.Points
                    Return "Trailing Profit Stop with a threshold of " & mafParamValue(0).ToString & _
                           " points, and a stop of " & mafParamValue(1).ToString & " points."
                Case enuPriceUnit.Percent
                    Return "Trailing Profit Stop with a threshold of " & mafParamValue(0).ToString & _
                           " percent, and a stop of " & mafParamValue(1).ToString & " percent."
                Case enuPriceUnit.ATRMultiple
                    Return "Trailing Profit Stop with a threshold of " & mafParamValue(0).ToString & _
                           " ATR, and a stop of " & mafParamValue(1).ToString & " ATR."
                Case enuPriceUnit.Pips
                    Return "Trailing Profit Stop with a threshold of " & mafParamValue(0).ToString & _
                           " PIPs, and a stop of " & mafParamValue(1).ToString & " PIPs."
                Case Else
                    Debug.Assert(False, "")
                    Return "Trailing Profit Stop with a threshold of " & mafParamValue(0).ToString & _
                           ", and a stop of " & mafParamValue(1).ToString & "."
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Walks the bars of one trade from the entry record and fills tExitInfo with the threshold,
    ''' the trailing loss levels and the bar where the stop armed. If the stop is hit, it also
    ''' records the exit bar and StopLevel as the exit signal. tExitInfo.nExitBar comes in as the
    ''' last bar to scan and is overwritten only when this stop fires.
    ''' </summary>
    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, _
                                       ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, _
                                       ByVal anShortAdvisor() As Short, ByRef tExitInfo As TypeExitInfo)
        Dim afHigh() As Single
        Dim afLow() As Single
        Dim afExitHigh() As Single
        Dim afExitLow() As Single
        Dim fLevel As Single
        Dim fStopValue As Single
        Dim lBar As Integer
        Dim lLastExitBar As Integer

        ' Entry records of 0 or less are skipped because the entry options and the ATR read the
        ' bar before entry; an ATR-based stop with a non-positive period has no distance to work
        ' with.
        If lEntryRec <= 0 Then Exit Sub
        If mafParamValue(2) <= 0 AndAlso mnUnit = enuPriceUnit.ATRMultiple Then Exit Sub

        ' When mbActive is set the stop is armed from the entry bar on, without waiting for the
        ' threshold.
        tExitInfo.bActive = mbActive

        ' With a time limit the scan stops that many bars after entry if that comes before the
        ' incoming exit bar; for example entry 100, limit 5 and exit bar 120 give a last bar of
        ' 105, while an exit bar of 103 keeps 103.
        If mafParamValue(3) > 0 AndAlso (lEntryRec + mafParamValue(3) < tExitInfo.nExitBar) Then
            lLastExitBar = lEntryRec + CInt(mafParamValue(3))
        Else
            lLastExitBar = tExitInfo.nExitBar
        End If

        ' Hit testing uses either closes only or the bar's full range, depending on whether a
        ' close through the stop is required.
        If bCloseThruStop Then
            afExitHigh = oDP.ArrClose
            afExitLow = oDP.ArrClose
        Else
            afExitHigh = oDP.ArrHigh
            afExitLow = oDP.ArrLow
        End If

        ' These separate arrays drive arming and trailing, so mbUseClosePrice can make the stop
        ' follow closes while exits still test highs and lows.
        If mbUseClosePrice Then
            afHigh = oDP.ArrClose
            afLow = oDP.ArrClose
        Else
            afHigh = oDP.ArrHigh
            afLow = oDP.ArrLow
        End If

        ' Chooses the entry price the distances are measured from: the upstream value, the entry
        ' bar's open, the previous close, or the previous bar's low for longs and high for shorts.
        Select Case mnEntryCalcOption
            Case enuEntryCalcOptions.IncludeEntryPrice
                ' fEntryValue set upstream
            Case enuEntryCalcOptions.SameDayOpen
                fEntryValue = oDP.Open(lEntryRec)
            Case enuEntryCalcOptions.enuClose
                fEntryValue = oDP.Close(lEntryRec - 1)
            Case enuEntryCalcOptions.WorstCase ' worst case
                If bLong Then
                    fEntryValue = oDP.Low(lEntryRec - 1)
                Else
                    fEntryValue = oDP.High(lEntryRec - 1)
                End If
            Case Else
                Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
        End Select

        ' fStopValue is the cushion as a price distance and stays fixed for the whole trade, even
        ' when ATR sets it.
        fStopValue = GetStop(oDP, lEntryRec, fEntryValue, mafParamValue(1))

        If bLong Then
            ' For a long trade the threshold sits above entry and the first loss level below it;
            ' in points with entry 50, threshold 1 and cushion 1 they are 51 and 49, both rounded
            ' to the tick size.
            tExitInfo.fThreshold = RoundLevel(fEntryValue + GetStop(oDP, lEntryRec, fEntryValue, mafParamValue(0)), oDP.TickSize)
            fLevel = fEntryValue - fStopValue
            tExitInfo.fCurrentLossLevel = RoundLevel(fLevel, oDP.TickSize)
            tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel

            For lBar = lEntryRec To lLastExitBar

                ' The level tested on a bar is the one set by earlier bars, so a bar's own low
                ' never moves the stop it is tested against.
                tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel

                ' The If/ElseIf means the bar that arms the stop is not tested for an exit;
                ' testing starts on the next bar.
                If tExitInfo.bActive Then
                    If afExitLow(lBar) <= tExitInfo.fCurrentLossLevel Then
                        tExitInfo.nExitBar = lBar
                        tExitInfo.nSigExit = enuStops.StopLevel
                        Exit Sub
                    End If
                ElseIf Not tExitInfo.bActive Then
                    ' Arming compares the high with the threshold, so with the example above any
                    ' bar reaching 51 arms the stop.
                    tExitInfo.bActive = afHigh(lBar) >= tExitInfo.fThreshold
                    If tExitInfo.bActive Then
                        tExitInfo.nActiveBar = lBar
                    End If
                End If

                ' Trailing runs before and after arming, so an armed stop starts from the highest
                ' level reached so far. A low of 50.5 in the example gives 49.5, which replaces 49
                ' and is tested on the next bar; lower candidates are ignored, so the level only
                ' rises.
                fLevel = afLow(lBar) - fStopValue

                If fLevel > tExitInfo.fCurrentLossLevel Then
                    tExitInfo.fNextLossLevel = RoundLevel(fLevel, oDP.TickSize)
                End If
            Next lBar
        Else
            ' The short side mirrors the long: threshold below entry, loss level above it, exit
            ' when the high reaches the level, and a level that only falls. Exit For ends the scan
            ' just as Exit Sub does on the long side, since nothing follows the loop.
            tExitInfo.fThreshold = RoundLevel(fEntryValue - GetStop(oDP, lEntryRec, fEntryValue, mafParamValue(0)), oDP.TickSize)
            fLevel = fEntryValue + fStopValue
            tExitInfo.fCurrentLossLevel = RoundLevel(fLevel, oDP.TickSize)
            tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel

            For lBar = lEntryRec To lLastExitBar

                tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel

                If tExitInfo.bActive Then
                    If afExitHigh(lBar) >= tExitInfo.fCurrentLossLevel Then
                        tExitInfo.nExitBar = lBar
                        tExitInfo.nSigExit = enuStops.StopLevel
                        Exit For
                    End If
                ElseIf Not tExitInfo.bActive Then
                    tExitInfo.bActive = afLow(lBar) <= tExitInfo.fThreshold
                    If tExitInfo.bActive Then
                        tExitInfo.nActiveBar = lBar
                    End If
                End If

                fLevel = afHigh(lBar) + fStopValue

                If fLevel < tExitInfo.fCurrentLossLevel Then
                    tExitInfo.fNextLossLevel = RoundLevel(fLevel, oDP.TickSize)
                End If
            Next lBar
        End If
    End Sub

    ''' <summary>
    ''' Converts a chosen stop price back into the cushion parameter (index 1) in the current unit,
    ''' the reverse of GetStop. For a long entry of 100 and a stop level of 98 the cushion is 2,
    ''' which becomes 2 points, 2 percent, or 0.5 with an ATR of 4.
    ''' </summary>
    Public Overloads Overrides Sub CalculateParam(ByVal fEntryValue As Single, ByRef fStopLevel As Single, ByVal oDP As CNSDPBase, _
                                                  ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, _
                                                  ByVal lEndRec As Integer, ByVal bLong As Boolean)
        Dim fCushion As Single
        Dim fATR As Single

        If lEntryRec <= 0 Then Exit Sub
        If mafParamValue(2) <= 0 AndAlso mnUnit = enuPriceUnit.ATRMultiple Then Exit Sub

        Select Case mnEntryCalcOption
            Case enuEntryCalcOptions.IncludeEntryPrice
                ' fEntryValue set upstream
            Case enuEntryCalcOptions.SameDayOpen
                fEntryValue = oDP.Open(lEntryRec)
            Case enuEntryCalcOptions.enuClose
                fEntryValue = oDP.Close(lEntryRec - 1)
            Case enuEntryCalcOptions.WorstCase ' worst case
                If bLong Then
                    fEntryValue = oDP.Low(lEntryRec - 1)
                Else
                    fEntryValue = oDP.High(lEntryRec - 1)
                End If
            Case Else
                Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
        End Select

        ' Both branches make the same call; GetCushion itself flips the sign by direction, so the
        ' cushion comes out positive when the stop is on the loss side.
        If bLong Then
            fCushion = GetCushion(lEntryRec, lEndRec, fEntryValue, fStopLevel, bLong)
        Else
            fCushion = GetCushion(lEntryRec, lEndRec, fEntryValue, fStopLevel, bLong)
        End If

        If mnUnit = enuPriceUnit.ATRMultiple Then
            fATR = oDP.ATREx(lEntryRec - 1, CInt(mafParamValue(2)))
            ' The ATR is used only when it is positive and below 1.0E+38; otherwise parameter 1
            ' keeps its old value.
            If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then
                mafParamValue(1) = fCushion / fATR
            End If
        ElseIf mnUnit = enuPriceUnit.Percent Then
            mafParamValue(1) = 100 * fCushion / fEntryValue
        ElseIf mnUnit = enuPriceUnit.Pips AndAlso oDP.SymbolType = enuSymbolType.FXSpot Then
            mafParamValue(1) = fCushion / CSng(oDP.ProfitData.Pip)
        Else
            mafParamValue(1) = fCushion
        End If
    End Sub

    ''' <summary>
    ''' Converts a chosen threshold price into parameter 0 in the current unit. A long entry of 100
    ''' with a level of 103 gives 3 points or 3 percent, and a short entry of 100 with a level of 97
    ''' also gives 3. A level of 0 or less is ignored.
    ''' </summary>
    Public Overloads Overrides Sub CalculateThreshold(ByVal fEntryValue As Single, ByRef fStopLevel As Single, ByVal oDP As CNSDPBase, _
                                                      ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, _
                                                      ByVal lEndRec As Integer, ByVal bLong As Boolean)
        Dim fStop As Single, fATR As Single

        If lEntryRec <= 0 Then Exit Sub
        If fStopLevel <= 0 Then Exit Sub
        If mafParamValue(2) <= 0 AndAlso mnUnit = enuPriceUnit.ATRMultiple Then Exit Sub

        Select Case mnEntryCalcOption
            Case enuEntryCalcOptions.IncludeEntryPrice
                ' fEntryValue set upstream
            Case enuEntryCalcOptions.SameDayOpen
                fEntryValue = oDP.Open(lEntryRec)
            Case enuEntryCalcOptions.enuClose
                fEntryValue = oDP.Close(lEntryRec - 1)
            Case enuEntryCalcOptions.WorstCase ' worst case
                If bLong Then
                    fEntryValue = oDP.Low(lEntryRec - 1)
                Else
                    fEntryValue = oDP.High(lEntryRec - 1)
                End If
            Case Else
                Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
        End Select

        ' The distance is positive when the level lies on the profit side: above entry for a long,
        ' below it for a short.
        fStop = IIf(bLong, fStopLevel - fEntryValue, fEntryValue - fStopLevel)

        If mnUnit = enuPriceUnit.ATRMultiple Then
            fATR = oDP.ATREx(lEntryRec - 1, CInt(mafParamValue(2)))
            If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then
                mafParamValue(0) = fStop / fATR
            End If
        ElseIf mnUnit = enuPriceUnit.Percent Then
            mafParamValue(0) = 100 * fStop / fEntryValue
        ElseIf mnUnit = enuPriceUnit.Pips AndAlso oDP.SymbolType = enuSymbolType.FXSpot Then
            mafParamValue(0) = fStop / CSng(oDP.ProfitData.Pip)
        Else
            mafParamValue(0) = fStop
        End If
    End Sub

    ''' <summary>
    ''' Returns the distance from entry to the stop level, positive when the level is below entry
    ''' for a long or above it for a short.
    ''' </summary>
    Private Function GetCushion(ByVal lEntry As Integer, ByVal lEnd As Integer, ByRef fEntryValue As Single, _
                                ByVal fStopLevel As Single, ByVal bLong As Boolean) As Single
        Return IIf(bLong, fEntryValue - fStopLevel, fStopLevel - fEntryValue)
    End Function

    ''' <summary>
    ''' Turns a parameter value into a price distance from entry: times the ATR of the bar before
    ''' entry for ATR multiples, a percentage of the entry price, pips times the pip size for FX
    ''' spot, or the raw value otherwise. If the ATR is not positive or is out of range, the
    ''' distance falls back to 1% of the entry price, for example 0.5 on an entry of 50.
    ''' </summary>
    Private Function GetStop(ByVal oDP As CNSDPBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal fValue As Single) As Single
        Dim fATR As Single

        If mnUnit = enuPriceUnit.ATRMultiple Then
            fATR = oDP.ATREx(lEntryRec - 1, CInt(mafParamValue(2)))
            If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then
                GetStop = fValue * fATR
            Else
                GetStop = fEntryValue * 0.01F
            End If
        ElseIf mnUnit = enuPriceUnit.Percent Then
            GetStop = fEntryValue * fValue / 100
        ElseIf mnUnit = enuPriceUnit.Pips AndAlso oDP.SymbolType = enuSymbolType.FXSpot Then
            GetStop = fValue * CSng(oDP.ProfitData.Pip)
        Else
            GetStop = fValue
        End If
    End Function

    ''' <summary>
    ''' Draws the stop lines that GetPlotInfo builds across all records, using the stop's configured
    ''' colors, styles and widths.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, _
                              ByVal oPlot As CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)
        Dim nNumPoints As Integer
        Dim afX()() As Single
        Dim afY()() As Single
        Dim anStyleIndex() As Short
        Dim anNumPoints() As Integer

        nNumPoints = GetPlotInfo(oDP, oSignals, oIndicators, anLongAdvisor, anShortAdvisor, _
                                    afX, afY, anStyleIndex, anNumPoints)
        Call PlotPriceMultiPolyLine(oPlot, 0, oDP.NumRec - 1, afX, afY, anNumPoints, anStyleIndex, nNumPoints, _
                            manLineColor, manLineStyle, manLineWidth)
    End Sub

    ''' <summary>
    ''' Rebuilds the stop's path for every trade in oSignals so it can be drawn, using the same
    ''' arming and one-bar-lagged trailing as CalculateExit but without exit testing; each trade
    ''' runs from its entry to lTrendRec. The line before arming uses style 1 and the armed line
    ''' style 0. The function's own return value is handed to each PlotPolyLine call and is what
    ''' Plot receives as the number of lines.
    ''' </summary>
    Public Overrides Function GetPlotInfo(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, _
                                          ByVal oIndicators As CIndicatorLibBase, _
                                          ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, _
                                          ByRef afX()() As Single, ByRef afY()() As Single, ByRef anStyleIndex() As Short, _
                                          ByRef anNumPoints() As Integer) As Integer
        Dim afHigh() As Single
        Dim afLow() As Single
        Dim afStopHi() As Single
        Dim afStopLo() As Single
        Dim lExitBar As Integer
        Dim lActiveBar As Integer
        Dim l As Integer
        Dim lEntryRec As Integer, lTrendRec As Integer, lEndRec As Integer
        Dim fEntryValue As Single
        Dim bLongEntry As Boolean
        Dim bHavePosition As Boolean
        Dim fStopLevel As Single, fThresholdLevel As Single, fStopValue As Single
        Dim fLevel As Single

        If oDP.NumRec <= 0 Then Exit Function

        If mafParamValue(2) <= 0 AndAlso mnUnit = enuPriceUnit.ATRMultiple Then Exit Function

        If mbUseClosePrice Then
            afHigh = oDP.ArrClose
            afLow = oDP.ArrClose
        Else
            afHigh = oDP.ArrHigh
            afLow = oDP.ArrLow
        End If

        ' Both arrays span every record so trade bars can be indexed directly; bars outside any
        ' trade keep 0.
        ReDim afStopHi(oDP.NumRec - 1)
        ReDim afStopLo(oDP.NumRec - 1)

        ' Trades are read one after another, each search starting from the end record of the
        ' previous trade, until none is left or a trade has no entry record after bar 0.
        bHavePosition = oSignals.GetNextTrade(0, lEntryRec, lTrendRec, lEndRec, lExitBar, fEntryValue, bLongEntry)

        Do While bHavePosition And lEntryRec > 0
            lActiveBar = 0

            If mafParamValue(3) > 0 Then
                ' A trade over the limit is drawn only up to the limit, as CalculateExit
                ' scans no further.
                If lTrendRec > (lEntryRec + mafParamValue(3)) Then
                    lTrendRec = lEntryRec + CInt(mafParamValue(3))
                End If
            End If

            Select Case mnEntryCalcOption
                Case enuEntryCalcOptions.IncludeEntryPrice
                    ' fEntryValue set upstream
                Case enuEntryCalcOptions.SameDayOpen
                    fEntryValue = oDP.Open(lEntryRec)
                Case enuEntryCalcOptions.enuClose
                    fEntryValue = oDP.Close(lEntryRec - 1)
                Case enuEntryCalcOptions.WorstCase   ' worst case
                    If bLongEntry Then
                        fEntryValue = oDP.Low(lEntryRec - 1)
                    Else
                        fEntryValue = oDP.High(lEntryRec - 1)
                    End If
                Case Else
                    Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
            End Select

            fStopValue = GetStop(oDP, lEntryRec, fEntryValue, mafParamValue(1))
            fThresholdLevel = IIf(bLongEntry, fEntryValue + GetStop(oDP, lEntryRec, fEntryValue, mafParamValue(0)), _
                                              fEntryValue - GetStop(oDP, lEntryRec, fEntryValue, mafParamValue(0)))
            fLevel = IIf(bLongEntry, fEntryValue - fStopValue, fEntryValue + fStopValue)

            fStopLevel = RoundLevel(fLevel, oDP.TickSize)
            afStopLo(lEntryRec) = fStopLevel

            For l = lEntryRec To lTrendRec
                ' And binds tighter than Or here, so this reads as (long and the high reaches the
                ' threshold) or (short and the low reaches it) or mbActive, and it applies only
                ' while no arming bar has been found.
                If (bLongEntry And afHigh(l) >= fThresholdLevel Or Not bLongEntry And afLow(l) <= fThresholdLevel Or mbActive) And lActiveBar <= 0 Then
                    lActiveBar = l
                End If

                ' stop high
                If lActiveBar > 0 Then
                    afStopHi(l) = fStopLevel
                End If

                ' Each bar stores the level before the update below, matching the one-bar lag used
                ' in CalculateExit.
                afStopLo(l) = fStopLevel

                fLevel = RoundLevel(IIf(bLongEntry, afLow(l) - fStopValue, afHigh(l) + fStopValue), oDP.TickSize)

                If (bLongEntry And fLevel > fStopLevel Or Not bLongEntry And fLevel < fStopLevel) Then
                    fStopLevel = fLevel
                End If
            Next l

            ' When the stop never arms, the whole trade is drawn as the unarmed line up to
            ' lTrendRec.
            If lActiveBar = 0 Then lActiveBar = lTrendRec

            PlotPolyLine(lEntryRec, lActiveBar, afStopLo, 1, afX, afY, anNumPoints, anStyleIndex, GetPlotInfo)

            If lActiveBar > 0 Then PlotPolyLine(lActiveBar, lTrendRec, afStopHi, 0, afX, afY, anNumPoints, anStyleIndex, GetPlotInfo)

            bHavePosition = oSignals.GetNextTrade(lEndRec, lEntryRec, lTrendRec, lEndRec, lExitBar, fEntryValue, bLongEntry)
        Loop
    End Function

#Region "Parameter properties"
    ''' <summary>
    ''' Only the threshold (index 0) reports as adjustable; every other index returns False.
    ''' </summary>
    Default Public Overrides ReadOnly Property ParamAdjustable(ByVal nParamIndex As Integer) As Boolean
        Get
            Select Case nParamIndex
                Case 0 : Return True
                Case Else : Return False
            End Select
        End Get
    End Property
#End Region

End Class
