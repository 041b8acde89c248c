' Implements a break-even exit on top of CStopBase: once price has moved a threshold distance in
' the trade's favour, the stop becomes active, and an exit is signalled when price comes back to a
' stop level measured from the entry price. The constructor registers four parameters (threshold,
' stop level, ATR periods, time limit) with the base class, and every calculation reads them back
' from mafParamValue by index. GetStop turns the threshold and stop parameters into absolute
' prices for the current unit, and CalculateExit scans bars against those prices. CalculateParam
' and CalculateThreshold do the reverse, turning a price level back into a parameter value.
' GetPlotInfo repeats the same level math for each trade to build the lines that Plot draws.
Imports System.Drawing
Imports CallaRo

Public Class CStops_BreakEven
    Inherits CStopBase

    ''' <summary>
    ''' All the per-parameter arrays are parallel and indexed 0 threshold, 1 stop level, 2 ATR
    ''' periods, 3 time limit. They must keep four entries in that order to match the count passed
    ''' to InitializeParameters and the mafParamValue indexes used throughout the class.
    ''' </summary>
    Public Sub New()
        Dim strSummary As String = TL("Signals an exit when price moves to the gain side a specified " & _
           "threshold, and then retraces to a specified stop level relative to the entry price.")
        ' The two colours and two styles line up with the line count of 2 given to
        ' InitializeDisplaySettings.
        Dim anLineColor() As Color = {Color.Purple, Color.DarkGray}
        Dim anLineStyle() As enuLineStyle = {enuLineStyle.Solid, enuLineStyle.Dashed}
        Dim astrParamName() As String = {"Threshold", "Stop Level", "ATR Periods", "Time Limit"}
        Dim anParamType() As enuParamType = {enuParamType.Double, enuParamType.Double, _
           enuParamType.Integer, enuParamType.Integer}
        ' A time limit of 0 is treated by CalculateExit and GetPlotInfo as no limit, because both
        ' apply it only when it is above zero.
        Dim lParamInitValue() As Single = {2, 1, 14, 0}
        Dim lMinStep() As Single = {1, 0.5, 6, 0}
        Dim lMaxStep() As Single = {3, 1.5, 22, 10}
        Dim lParamJumpSize() As Single = {0.5, 0.25, 4, 1}
        Dim bParamScreened() As Boolean = {True, True, True, False}
        Dim lOptimParamInitValue() As Single = {1, 0.5, 6, 0}
        Dim lOptimParamStep() As Single = {3, 1.5, 22, 10}
        Dim bOptimParamEnabled() As Boolean = {True, True, False, False}

        InitializeStop(False, True, enuPriceUnit.ATR, True, True, True, _
           INorriVo.enuEntryCalcOptions.IntrabarPrice, True)
        InitializeDescription("Break Even Stop", "Break Even Stop", strSummary, "BE")
        InitializeDisplaySettings(2, Nothing, anLineColor, anLineStyle, Nothing, _
           gofrmPictures.picBreakEven.Image)
        InitializeParameters(4, astrParamName, anParamType, lParamInitValue)
        InitializeParameterDisplaySettings(lOptimParamInitValue, lOptimParamStep, _
           bOptimParamEnabled, Nothing, Nothing, Nothing)
        InitializeOptimization(lMinStep, lMaxStep, lParamJumpSize, bParamScreened)
    End Sub

    ''' <summary>
    ''' The unit wording is chosen from mnUnit. An unexpected unit fails the assertion in debug
    ''' builds and otherwise produces the summary without unit names.
    ''' </summary>
    Public Overrides ReadOnly Property Summary() As String
        Get
            Dim strSummary As String

            Select Case mnUnit
                Case 3
                    strSummary = "Break Even Stop with a threshold of " & _
                        mafParamValue(0).ToString & " points, and a stop of " & mafParamValue(1).ToString & " points."
                Case 2
                    strSummary = "Break Even Stop with a threshold of " & _
                        mafParamValue(0).ToString & " percent, and a stop of " & mafParamValue(1).ToString & " percent."
                Case 1 ' ATR
                    strSummary = "Break Even Stop with a threshold of " & _
                        mafParamValue(0).ToString & " ATR, and a stop of " & mafParamValue(1).ToString & " ATR."
                Case 4 ' Atr and Pips 
                    strSummary = "Break Even Stop with a threshold of " & _
                        mafParamValue(0).ToString & " ATR, and a stop of " & mafParamValue(1).ToString & " PIPs."
                Case Else
                    Debug.Assert(False, "")
                    strSummary = "Break Even Stop with a threshold of " & _
                        mafParamValue(0).ToString & ", and a stop of " & mafParamValue(1).ToString & "."
            End Select

            Return strSummary
        End Get
    End Property

    ''' <summary>
    ''' Scans from the entry bar to the last allowed bar, first waiting for price to reach the
    ''' threshold and then, once active, for price to cross the stop level. On a hit it writes the
    ''' exit bar and the break-even signal into tExitInfo; otherwise nExitBar stays as it was passed
    ''' in.
    ''' </summary>
    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, _
       ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, _
       ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, _
       ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, _
       ByRef tExitInfo As INorriVo.TypeExitInfo)
        Dim afAdverseMove() As Single, afFavorMove() As Single
        Dim afAdverseLevel() As Single, afFavorLevel() As Single
        Dim lRec As Integer, lEndRec As Integer

        ' With no valid entry bar, or ATR units but no ATR period to compute with, tExitInfo is
        ' left untouched.
        If lEntryRec <= 0 Then Exit Sub
        If mafParamValue(2) <= 0 And mnUnit = 1 Then Exit Sub
        ' Seeding bActive from mbActive makes the stop live from the entry bar without waiting for
        ' the threshold.
        tExitInfo.bActive = mbActive

        ' A positive time limit can only shorten the scan. With entry 100, limit 5 and a current
        ' exit at 120, the scan ends at 105; a current exit at 103 is kept because it is earlier.
        If mafParamValue(3) > 0 Then
            If lEntryRec + mafParamValue(3) < tExitInfo.nExitBar Then
                lEndRec = lEntryRec + CInt(mafParamValue(3))
            Else
                lEndRec = tExitInfo.nExitBar
            End If
        Else
            lEndRec = tExitInfo.nExitBar
        End If

        ' Closing through the stop tests closes only. Otherwise a long is tested against the Low
        ' and a short against the High, so an intrabar touch counts.
        If bCloseThruStop = True Then
            afAdverseMove = oDP.ArrClose
            afAdverseLevel = oDP.ArrClose
        Else
            afAdverseMove = oDP.ArrHigh
            afAdverseLevel = oDP.ArrLow
        End If

        ' mbUseClosePrice plays the same role for reaching the threshold: a long activates on the
        ' High and a short on the Low, unless closes are chosen.
        If mbUseClosePrice = True Then
            afFavorMove = oDP.ArrClose
            afFavorLevel = oDP.ArrClose
        Else
            afFavorMove = oDP.ArrHigh
            afFavorLevel = oDP.ArrLow
        End If

        ' IntrabarPrice keeps the value passed in. The other options replace it with the entry
        ' bar's open, or with a price from the bar before entry, exactly as the other methods of
        ' this class do, so all of them place the levels at the same prices.
        Select Case mnEntryCalcOption
            Case INorriVo.enuEntryCalcOptions.IntrabarPrice
                'fall thru.
            Case INorriVo.enuEntryCalcOptions.OpenNextBar
                fEntryValue = oDP.Open(lEntryRec)
            Case INorriVo.enuEntryCalcOptions.Close
                fEntryValue = oDP.Close(lEntryRec - 1)
            Case INorriVo.enuEntryCalcOptions.ExitPrice
                If bLong = True Then
                    fEntryValue = oDP.High(lEntryRec - 1)
                Else
                    fEntryValue = oDP.Low(lEntryRec - 1)
                End If
            Case Else
                Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
        End Select

        ' GetStop fills fThreshold by reference with the activation price. The stop does not move,
        ' so the next loss level equals the current one.
        tExitInfo.fCurrentLossLevel = GetStop(oDP, oIndicators, bLong, _
           lEntryRec, fEntryValue, tExitInfo.fThreshold)
        tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel

        If bLong = True Then ' long audited 12/26/2008
            ' On the bar that activates the stop, only the else branch runs, so the stop is first
            ' tested on the following bar. Example: long entry 100 with threshold 104 and stop
            ' 102; a bar with High 105 activates, and a later bar with Low 101 exits there.
            For lRec = lEntryRec To lEndRec
                If tExitInfo.bActive = True Then
                    If afAdverseLevel(lRec) <= tExitInfo.fCurrentLossLevel Then
                        tExitInfo.nExitBar = lRec
                        tExitInfo.nSigExit = enuStops.BreakEvenStop
                        Exit Sub
                    End If
                Else
                    If tExitInfo.bActive = False Then
                        tExitInfo.bActive = afFavorMove(lRec) >= tExitInfo.fThreshold
                        If tExitInfo.bActive = True Then tExitInfo.nActiveBar = lRec
                    End If
                End If
            Next lRec
        Else
            For lRec = lEntryRec To lEndRec
                If tExitInfo.bActive = True Then
                    ' For a short, the stop sits below the entry, so a High or Close at or above
                    ' it exits.
                    If afAdverseMove(lRec) >= tExitInfo.fCurrentLossLevel Then
                        tExitInfo.nExitBar = lRec
                        tExitInfo.nSigExit = enuStops.BreakEvenStop
                        ' Leaving the loop ends the method, just as Exit Sub does on the long
                        ' side, because nothing follows the loop.
                        Exit For
                    End If
                Else
                    If tExitInfo.bActive = False Then
                        ' A short activates when its Low, or Close, reaches the threshold price
                        ' below the entry.
                        tExitInfo.bActive = afFavorLevel(lRec) <= tExitInfo.fThreshold
                        If tExitInfo.bActive = True Then tExitInfo.nActiveBar = lRec
                    End If
                End If
            Next lRec
        End If
    End Sub

    ''' <summary>
    ''' Reverse of GetStop for the stop level: it takes a stop price and stores its distance from
    ''' entry, in the current unit, as mafParamValue(1). The distance is positive on the gain side.
    ''' For example, a long entry of 50 with a stop of 51 gives 1 point, 2 percent, or 0.5 with an
    ''' ATR of 2. fStopLevel is read but not changed.
    ''' </summary>
    Public Overrides Sub CalculateParam(ByVal fEntryValue As Single, _
       ByRef fStopLevel As Single, ByVal oDP As CNSDPBase, _
       ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, _
       ByVal lEndRec As Integer, ByVal bLong As Boolean)
        Dim fATR As Single, fIndicatorValue As Single

        If lEntryRec <= 0 Then Exit Sub
        If mafParamValue(2) <= 0 And mnUnit = 1 Then Exit Sub

        Select Case mnEntryCalcOption
            Case INorriVo.enuEntryCalcOptions.IntrabarPrice
                'fall thru.
            Case INorriVo.enuEntryCalcOptions.OpenNextBar
                fEntryValue = oDP.Open(lEntryRec)
            Case INorriVo.enuEntryCalcOptions.Close
                fEntryValue = oDP.Close(lEntryRec - 1)
            Case INorriVo.enuEntryCalcOptions.ExitPrice
                If bLong = True Then
                    fEntryValue = oDP.High(lEntryRec - 1)
                Else
                    fEntryValue = oDP.Low(lEntryRec - 1)
                End If
            Case Else
                Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
        End Select

        If bLong = True Then ' audited 12/26/2008
            fIndicatorValue = fStopLevel - fEntryValue
        Else
            fIndicatorValue = fEntryValue - fStopLevel
        End If

        If mnUnit = 1 Then 'ATR
            fATR = oDP.ATREx(lEntryRec - 1, mafParamValue(2))
            ' An ATR that is not positive and below 1E+38 leaves the parameter at its old value.
            If fATR > -1E+38 And fATR < 1E+38 And fATR > 0 Then mafParamValue(1) = fIndicatorValue / fATR
        ElseIf mnUnit = 2 Then
            mafParamValue(1) = 100 * fIndicatorValue / fEntryValue
        ElseIf mnUnit = enuPriceUnit.Pips AndAlso oDP.SymbolType = enuSymbolType.Forex Then
            mafParamValue(1) = fIndicatorValue / CSng(oDP.ProfitData.Pip)
        Else
            mafParamValue(1) = fIndicatorValue
        End If
    End Sub

    ''' <summary>
    ''' Same conversion as CalculateParam, but for the threshold, writing mafParamValue(0). A stop
    ''' level of zero or below is ignored before anything is changed.
    ''' </summary>
    Public Overrides Sub CalculateThreshold(ByVal fEntryValue As Single, _
       ByRef fStopLevel As Single, ByVal oDP As CNSDPBase, _
       ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, _
       ByVal lEndRec As Integer, ByVal bLong As Boolean)
        Dim fATR As Single, fIndicatorValue As Single

        If lEntryRec <= 0 Then Exit Sub
        If fStopLevel <= 0 Then Exit Sub
        If mafParamValue(2) <= 0 And mnUnit = 1 Then Exit Sub

        Select Case mnEntryCalcOption
            Case INorriVo.enuEntryCalcOptions.IntrabarPrice
                'fall thru.
            Case INorriVo.enuEntryCalcOptions.OpenNextBar
                fEntryValue = oDP.Open(lEntryRec)
            Case INorriVo.enuEntryCalcOptions.Close
                fEntryValue = oDP.Close(lEntryRec - 1)
            Case INorriVo.enuEntryCalcOptions.ExitPrice
                If bLong = True Then
                    fEntryValue = oDP.High(lEntryRec - 1)
                Else
                    fEntryValue = oDP.Low(lEntryRec - 1)
                End If
            Case Else
                Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
        End Select

        ' IIf evaluates both expressions and returns an Object, which is converted back to Single
        ' on assignment.
        fIndicatorValue = IIf(bLong = True, fStopLevel - fEntryValue, fEntryValue - _
           fStopLevel)

        If mnUnit = 1 Then 'ATR
            fATR = oDP.ATREx(lEntryRec - 1, mafParamValue(2))
            If fATR > -1E+38 And fATR < 1E+38 And fATR > 0 Then mafParamValue(0) = fIndicatorValue / fATR
        ElseIf mnUnit = 2 Then
            mafParamValue(0) = 100 * fIndicatorValue / fEntryValue
        ElseIf mnUnit = enuPriceUnit.Pips AndAlso oDP.SymbolType = enuSymbolType.Forex Then
            mafParamValue(0) = fIndicatorValue / CSng(oDP.ProfitData.Pip)
        Else
            mafParamValue(0) = fIndicatorValue
        End If
    End Sub

    ''' <summary>
    ''' Converts the threshold and stop parameters into price distances for the current unit. It
    ''' then places both on the gain side of the entry price and passes them through RoundLevel with
    ''' the tick size. The threshold price goes out through fThresHold and the stop price is the
    ''' return value. Example in ATR units with ATR 2, threshold 2 and stop 1: entry 100 gives 104
    ''' and 102 for a long, and 96 and 98 for a short, before rounding.
    ''' </summary>
    Private Function GetStop(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
       ByVal bLong As Boolean, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, _
       ByRef fThresHold As Single) As Single
        Dim fStopValue As Single, fATR As Single

        If mnUnit = 1 Then
            fATR = oDP.ATREx(lEntryRec - 1, mafParamValue(2))
            If fATR > -1E+38 And fATR < 1E+38 And fATR > 0 Then
                fThresHold = mafParamValue(0) * fATR
                fStopValue = mafParamValue(1) * fATR
            Else
                ' Without a usable ATR, the distances fall back to 20 percent and 1 percent of the
                ' entry price.
                fThresHold = fEntryValue * 0.2F
                fStopValue = fEntryValue * 0.01F
            End If
        ElseIf mnUnit = 2 Then
            fThresHold = fEntryValue * mafParamValue(0) / 100
            fStopValue = fEntryValue * mafParamValue(1) / 100
        ElseIf mnUnit = enuPriceUnit.Pips AndAlso oDP.SymbolType = enuSymbolType.Forex Then
            fThresHold = mafParamValue(0) * CSng(oDP.ProfitData.Pip)
            fStopValue = mafParamValue(1) * CSng(oDP.ProfitData.Pip)
        Else
            fThresHold = mafParamValue(0)
            fStopValue = mafParamValue(1)
        End If

        ' Both distances are added for a long and subtracted for a short.
        fThresHold = RoundLevel(fEntryValue + CSng(IIf(bLong = True, _
           fThresHold, -fThresHold)), oDP.TickSize)

        Return RoundLevel(fEntryValue + CSng(IIf(bLong = True, _
           fStopValue, -fStopValue)), oDP.TickSize)
    End Function

    ''' <summary>
    ''' Builds the line segments with GetPlotInfo and draws them across every record, using the
    ''' colours, styles and widths held in the base-class arrays.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, _
       ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, _
       ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)
        Dim nNumLines As Integer, afX()() As Single, afY()() As Single
        Dim anStyleIndex() As Short, anNumPoints() As Integer

        nNumLines = GetPlotInfo(oDP, oSignals, oIndicators, anLongAdvisor, anShortAdvisor, _
           afX, afY, anStyleIndex, anNumPoints)

        Call PlotPriceMultiLine(oPlot, 0, oDP.NumRec - 1, afX, afY, anNumPoints, _
           anStyleIndex, nNumLines, manLineColor, manLineStyle, manLineWidth)
    End Sub
    ''' <summary>
    ''' Walks every trade from oSignals and adds four segments for each one: a vertical marker at
    ''' entry, the threshold and stop lines up to the activation bar, and the stop line from there
    ''' to the exit. It returns nCurrentLineIndex as left by the PlotLine calls, or 0 when there is
    ''' no data or ATR units have no period.
    ''' </summary>
    Public Overrides Function GetPlotInfo(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, _
       ByVal oIndicators As CIndicatorLibBase, ByVal anLongAdvisor() As Short, _
       ByVal anShortAdvisor() As Short, ByRef afX()() As Single, ByRef afY()() As Single, _
       ByRef anStyleIndex() As Short, ByRef anNumPoints() As Integer) As Integer

        Dim afAdverseMove() As Single, afFavorMove() As Single
        Dim fEntryValue As Single, fStopLevel As Single
        Dim fFavorThresHold As Single, fMinValue As Single, fMaxValue As Single
        Dim lEntryRec As Integer, lExitRec As Integer, bLong As Boolean
        Dim lNextRec As Integer, lNextExitRec As Integer
        Dim lRec As Integer, lStopRec As Integer
        Dim bTradeExists As Boolean, nCurrentLineIndex As Integer

        nCurrentLineIndex = 0

        If oDP.NumRec <= 0 Then
            Return 0
        End If

        If mafParamValue(2) <= 0 And mnUnit = 1 Then
            Return 0
        End If

        ' Unlike CalculateExit, the price choice here depends only on mbUseClosePrice. Without
        ' closes, afAdverseMove holds Highs and afFavorMove holds Lows, whatever their names
        ' suggest.
        If mbUseClosePrice = True Then
            afAdverseMove = oDP.ArrClose
            afFavorMove = oDP.ArrClose
        Else
            afAdverseMove = oDP.ArrHigh
            afFavorMove = oDP.ArrLow
        End If

        ' The first call searches from record 0, and each later call starts from the lNextRec
        ' returned before. A missing trade or a non-positive entry record ends the loop.
        bTradeExists = oSignals.GetNextTrade(0, lEntryRec, lExitRec, lNextRec, lNextExitRec, _
           fEntryValue, bLong)

        ' A trade held longer than the time limit is drawn up to the limit, where CalculateExit
        ' stops.
        Do While bTradeExists = True And lEntryRec > 0
            If mafParamValue(3) > 0 Then
                If lExitRec > lEntryRec + mafParamValue(3) Then
                    lExitRec = lEntryRec + CInt(mafParamValue(3))
                End If
            End If
            Select Case mnEntryCalcOption
                Case INorriVo.enuEntryCalcOptions.IntrabarPrice
                    'fall thru
                Case INorriVo.enuEntryCalcOptions.OpenNextBar
                    fEntryValue = oDP.Open(lEntryRec)
                Case INorriVo.enuEntryCalcOptions.Close
                    fEntryValue = oDP.Close(lEntryRec - 1)
                Case INorriVo.enuEntryCalcOptions.ExitPrice
                    If bLong Then
                        fEntryValue = oDP.High(lEntryRec - 1)
                    Else
                        fEntryValue = oDP.Low(lEntryRec - 1)
                    End If
                Case Else
                    Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
            End Select
            ' fFavorThresHold receives the activation price by reference and fStopLevel the stop
            ' price, exactly as CalculateExit gets them.
            fStopLevel = GetStop(oDP, oIndicators, bLong, lEntryRec, fEntryValue, fFavorThresHold)
            'find exit point
            lStopRec = lExitRec
            For lRec = lEntryRec To lExitRec
                ' And binds tighter than Or, so this reads: long with High at or above the
                ' threshold, or short with Low at or below it, or mbActive. When mbActive is set,
                ' the entry bar itself counts as the activation bar. If no bar matches, lStopRec
                ' stays at the exit, so the threshold and stop lines run to the exit and the final
                ' segment has zero length.
                If bLong = True And afAdverseMove(lRec) >= fFavorThresHold Or _
                   bLong = False And afFavorMove(lRec) <= fFavorThresHold Or _
                   mbActive Then
                    lStopRec = lRec
                    Exit For
                End If
            Next lRec
            'plot thresh line
            fMinValue = IIf(bLong, afAdverseMove(lEntryRec), afFavorMove(lEntryRec))
            fMinValue = IIf(fMinValue < fFavorThresHold, fMinValue, fFavorThresHold)
            fMinValue = IIf(fMinValue < fStopLevel, fMinValue, fStopLevel)

            fMaxValue = IIf(bLong, afAdverseMove(lEntryRec), afFavorMove(lEntryRec))
            fMaxValue = IIf(fMaxValue > fFavorThresHold, fMaxValue, fFavorThresHold)
            fMaxValue = IIf(fMaxValue > fStopLevel, fMaxValue, fStopLevel)

            Call PlotLine(lEntryRec, fMinValue, lEntryRec, fMaxValue, 1, afX, afY, anNumPoints, _
               anStyleIndex, nCurrentLineIndex)
            'plot active level line
            Call PlotLine(lEntryRec, fFavorThresHold, lStopRec, fFavorThresHold, 1, afX, _
               afY, anNumPoints, anStyleIndex, nCurrentLineIndex)
            'plot loss line
            Call PlotLine(lEntryRec, fStopLevel, lStopRec, fStopLevel, 1, afX, afY, anNumPoints, _
                anStyleIndex, nCurrentLineIndex)
            'plot sell line
            Call PlotLine(lStopRec, fStopLevel, lExitRec, fStopLevel, 0, afX, afY, anNumPoints, _
               anStyleIndex, nCurrentLineIndex)
            'get next trade
            bTradeExists = oSignals.GetNextTrade(lNextRec, lEntryRec, lExitRec, lNextRec, _
               lNextExitRec, fEntryValue, bLong)
        Loop
        Return nCurrentLineIndex
    End Function

    ''' <summary>
    ''' Only index 1, the stop level, is reported as adjustable. Every other index, including
    ''' out-of-range ones, returns False.
    ''' </summary>
    Default Public Overrides ReadOnly Property ParamAdjustable(ByVal nParamIndex As Integer) As Boolean
        Get
            If nParamIndex = 1 Then Return True

            Return False
        End Get
    End Property

End Class
