' Computes a profit-target exit projected from the last zigzag pivot known before entry. For a
' long trade that is the pivot high plus the average swing of up to four recent pivot pairs, less
' a cushion; for a short trade it is the pivot low minus the swing, plus the cushion. The cushion
' is in points, percent, ATR or pips, and the level is rounded to tick size. GetStop does the
' projection and is shared by CalculateExit, CalculateParam and Plot. CalculateExit scans bars up
' to the current exit or a time limit; CalculateParam back-solves the cushion from a stop level;
' Plot draws pivot, projection and stop segments per trade. CalculateParam switches the stop's
' unit to Points on the instance, and that setting stays for later calls.
Option Strict Off
Option Explicit On

Imports CallaRo
Imports CallaRo.modLocalize
Imports System.Math

Imports CallaRo.enuDPCalculationType
Imports CallaRo.enuLineStyle
Imports CallaRo.enuParamType

Public Class CStops_ProfitPivotPoint
    Inherits CStopBase

    Public Sub New()
        MyBase.New()
        Dim sDescription As String
        Dim agLineColor() As System.Drawing.Color
        Dim anLineStyle() As enuLineStyle
        Dim asParamNames() As String
        Dim anParamType() As enuParamType
        Dim afParamDefault() As Single
        Dim afParamMin() As Single
        Dim afParamMax() As Single
        Dim afParamStep() As Single
        Dim anParamOptSign() As Boolean
        Dim afParamValue() As Single
        Dim afParamMaxValue() As Single
        Dim abParamAdjustable() As Boolean
        Dim picBmp As System.Drawing.Bitmap

        sDescription = "Signals an exit when price moves to the gain side " & _
            "of the next predicted pivot-point and a cushion."

        agLineColor = New Color() {Color.Green, Color.DarkGray}
        anLineStyle = New enuLineStyle() {enuLineStyle.Solid, enuLineStyle.Dashed}

        ' Parameter 0 is the cushion, 1 the ATR period count and 2 a time limit in bars; 0 for the
        ' time limit means no limit in CalculateExit and Plot.
        asParamNames = New String() {"Cushion", "ATR Periods", "Time Limit"}
        anParamType = New enuParamType() {enuParamType.Point, enuParamType.GreaterThanOne, enuParamType.GreaterThanOne}
        afParamDefault = New Single() {2, 14, 0}
        afParamMin = New Single() {1, 6, 0}
        afParamMax = New Single() {3, 22, 10}
        afParamStep = New Single() {0.5, 4, 1}
        anParamOptSign = New Boolean() {True, True, False}

        ' These values and maxima go to the display settings, separately from the defaults passed
        ' to InitializeParameters.
        afParamValue = New Single() {1, 6, 0}
        afParamMaxValue = New Single() {3, 22, 10}
        ' Only the cushion is flagged adjustable, which matches the ParamAdjustable override at
        ' the end of the class.
        abParamAdjustable = New Boolean() {True, False, False}

        MyBase.InitializeStop(False, False, _
            enuPriceUnit.ATR, _
            enuTerm.Medium, _
            False, _
            True, _
            False, _
            enuEntryCalcOptions.Touch, _
            False)
        MyBase.InitializeDescription("Profit Pivot Point", "Profit Pivot Point", sDescription, "PP")
        picBmp = modStops.gofrmPictures.picProfitPivotPoint.Image
        ' Two display lines, green solid and dark gray dashed; names and widths are left as
        ' Nothing.
        MyBase.InitializeDisplaySettings(2, Nothing, agLineColor, anLineStyle, Nothing, picBmp)
        MyBase.InitializeParameters(3, asParamNames, anParamType, afParamDefault)
        MyBase.InitializeParameterDisplaySettings(afParamValue, afParamMaxValue, abParamAdjustable, Nothing, Nothing, Nothing)
        MyBase.InitializeOptimization(afParamMin, afParamMax, afParamStep, anParamOptSign)

    End Sub

    Public Overrides ReadOnly Property Summary() As String
        Get
            Dim sSummary As String
            Dim sTerm As String

            Select Case MyBase.mnTerm
                Case enuTerm.Short
                    sTerm = "short Term"
                Case enuTerm.Medium
                    sTerm = "medium Term"
                Case enuTerm.Long
                    sTerm = "long Term"
                Case Else
                    sTerm = "? term"
            End Select

            ' The cushion value from parameter 0 is printed with a unit word; unlike the other
            ' stops here, Pips has its own wording.
            Select Case MyBase.mnUnit
                Case enuPriceUnit.Points
                    sSummary = "Profit Pivot Point (" & sTerm & ") with a cushion of " & MyBase.mafParamValue(0).ToString & " points."
                Case enuPriceUnit.Percent
                    sSummary = "Profit Pivot Point (" & sTerm & ") with a cushion of " & MyBase.mafParamValue(0).ToString & " percent."
                Case enuPriceUnit.ATR
                    sSummary = "Profit Pivot Point (" & sTerm & ") with a cushion of " & MyBase.mafParamValue(0).ToString & " ATR."
                Case enuPriceUnit.Pips
                    sSummary = "Profit Pivot Point (" & sTerm & ") with a cushion of " & MyBase.mafParamValue(0).ToString & " PIPs."
                Case Else
                    Debug.Assert(False)
                    sSummary = "Profit Pivot Point (" & sTerm & ") with a cushion of " & MyBase.mafParamValue(0).ToString & "."
            End Select

            Return sSummary
        End Get
    End Property

    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, _
        ByVal oDP As CNSDPBase, _
        ByVal oIndicators As CIndicatorLibBase, _
        ByVal lEntryRec As Integer, _
        ByVal fEntryValue As Single, _
        ByVal bCloseThruStop As Boolean, _
        ByVal anLongAdvisor() As Short, _
        ByVal anShortAdvisor() As Short, _
        ByRef tExitInfo As TypeExitInfo)
        Dim afHigh() As Single
        Dim afLow() As Single
        Dim nEndRec As Integer
        Dim nRec As Integer
        Dim nPP As Integer
        Dim fPP As Single
        Dim fPPAvgMove As Single
        Dim bOK As Boolean

        ' GetStop reads the record before entry, so entry must be at record 1 or later.
        If lEntryRec <= 0 Then Exit Sub
        ' Exits whenever the ATR period count is not positive, whatever the unit, so every unit
        ' needs a positive period count here.
        If Me.ParameterValue(1) <= 0 Then Exit Sub
        If (MyBase.mafParamValue(1) <= 0 And MyBase.mnUnit = enuPriceUnit.ATR) Then Exit Sub

        ' This picks the reference price that the Percent cushion and the ATR fallback in GetStop
        ' read. Touch keeps the price passed in, Open takes the entry bar's open, and Close or
        ' HighLow take the bar before entry.
        Select Case MyBase.mnEntryCalcOption
            Case enuEntryCalcOptions.Touch
                ' nothing to do here
            Case enuEntryCalcOptions.Open
                fEntryValue = oDP.Open(lEntryRec)
            Case enuEntryCalcOptions.Close
                fEntryValue = oDP.Close(lEntryRec - 1)
            Case enuEntryCalcOptions.HighLow
                If bLong Then
                    fEntryValue = oDP.High(lEntryRec - 1)
                Else
                    fEntryValue = oDP.Low(lEntryRec - 1)
                End If
            Case Else
                Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
        End Select

        ' The levels are assigned before bOK is checked. When no pivot precedes entry, GetStop
        ' returns without assigning its result, so both levels become 0 while bActive stays True.
        tExitInfo.bActive = True
        tExitInfo.fCurrentProfitLevel = GetStop(oDP, oIndicators, bLong, lEntryRec, fEntryValue, nPP, fPP, fPPAvgMove, bOK)
        tExitInfo.fNextProfitLevel = tExitInfo.fCurrentProfitLevel
        If Not bOK Then Exit Sub

        ' Example: entry 100 and a limit of 5 with the current exit at 120 gives nEndRec 105; with
        ' the current exit at 103 it gives 103.
        If MyBase.mafParamValue(2) > 0 Then
            If lEntryRec + MyBase.mafParamValue(2) < tExitInfo.nExitBar Then
                nEndRec = lEntryRec + CInt(MyBase.mafParamValue(2))
            Else
                nEndRec = tExitInfo.nExitBar
            End If
        Else
            nEndRec = tExitInfo.nExitBar
        End If

        ' With close-through, closes stand in for both highs and lows, so only a close can reach
        ' the level.
        If bCloseThruStop Then
            afHigh = oDP.ArrClose
            afLow = oDP.ArrClose
        Else
            afHigh = oDP.ArrHigh
            afLow = oDP.ArrLow
        End If

        ' A long trade exits at the first bar from entry whose high reaches the level; a short
        ' trade at the first low at or below it. The entry bar itself is included.
        If bLong Then
            For nRec = lEntryRec To nEndRec
                If afHigh(nRec) >= tExitInfo.fCurrentProfitLevel Then
                    tExitInfo.nExitBar = nRec
                    tExitInfo.nSigExit = enuStops.enuStopProfitPivot
                    Exit Sub
                End If
            Next nRec
        Else
            For nRec = lEntryRec To nEndRec
                If afLow(nRec) <= tExitInfo.fCurrentProfitLevel Then
                    tExitInfo.nExitBar = nRec
                    tExitInfo.nSigExit = enuStops.enuStopProfitPivot
                    Exit For
                End If
            Next nRec

        End If

    End Sub

    ''' <summary>
    ''' Back-solves the cushion from a given stop level. GetStop's projection fPPAvgMove does not
    ''' depend on the cushion, so the cushion is the distance from that projection to fStopLevel.
    ''' Example: long, pivot high 50 and average swing 4 give a projection of 54; fStopLevel 52.5
    ''' gives a cushion of 1.5.
    ''' </summary>
    Public Overrides Sub CalculateParam(ByVal fEntryValue As Single, _
        ByRef fStopLevel As Single, _
        ByVal oDP As CNSDPBase, _
        ByVal oIndicators As CIndicatorLibBase, _
        ByVal lEntryRec As Integer, _
        ByVal lEndRec As Integer, _
        ByVal bLong As Boolean)
        Dim fPPlevel As Single
        Dim fAvgMove As Single
        Dim fPP As Single
        Dim fPPAvgMove As Single
        Dim nPP As Integer
        Dim bOK As Boolean

        If lEntryRec <= 0 Then Exit Sub
        ' Unlike CalculateExit, this guard only stops when the unit is ATR.
        If (MyBase.mafParamValue(1) <= 0 And MyBase.mnUnit = enuPriceUnit.ATR) Then Exit Sub

        Select Case MyBase.mnEntryCalcOption
            Case enuEntryCalcOptions.Touch
                ' nothing to do here
            Case enuEntryCalcOptions.Open
                fEntryValue = oDP.Open(lEntryRec)
            Case enuEntryCalcOptions.Close
                fEntryValue = oDP.Close(lEntryRec - 1)
            Case enuEntryCalcOptions.HighLow
                If bLong Then
                    fEntryValue = oDP.High(lEntryRec - 1)
                Else
                    fEntryValue = oDP.Low(lEntryRec - 1)
                End If
            Case Else
                Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
        End Select

        ' The unit is forced to Points on the instance before solving, so the stored cushion is a
        ' price distance. Summary, CalculateExit and Plot then treat it as points from here on.
        MyBase.mnUnit = enuPriceUnit.Points
        fPPlevel = GetStop(oDP, oIndicators, bLong, lEntryRec, fEntryValue, nPP, fPP, fPPAvgMove, bOK)
        ' Without a pivot before entry the cushion is left unchanged, though the unit has already
        ' been switched.
        If nPP < 0 Then Exit Sub

        If bLong Then
            fAvgMove = fPPAvgMove - fStopLevel
        Else
            fAvgMove = fStopLevel - fPPAvgMove
        End If

        ' The result is not range-checked; a stop beyond the projection yields a negative cushion.
        MyBase.mafParamValue(0) = fAvgMove

    End Sub

    ''' <summary>
    ''' Returns the rounded profit level and, by reference, the pivot record, the pivot price and
    ''' the unrounded projection. bOK is True only when a pivot was found.
    ''' </summary>
    Private Function GetStop(ByVal oDP As CNSDPBase, _
        ByVal oIndicators As CIndicatorLibBase, _
        ByVal bLong As Boolean, _
        ByVal lEntryRec As Integer, _
        ByVal fEntryValue As Single, _
        ByRef nPP As Integer, _
        ByRef fPP As Single, _
        ByRef fPPAvgMove As Single, _
        ByRef bOK As Boolean) As Single
        Dim oZZ As CCalculationsBase
        Dim oOTDP As COTDPBase
        Dim afCalcParam() As Single = {1}
        Dim fPPcushion As Single
        Dim fATR As Single
        Dim fAvgMove As Single

        bOK = False
        oOTDP = oDP
        oZZ = oOTDP.GetDPCalculation(enuDPCalculationType.ZigZagBars, MyBase.mnTerm, afCalcParam)

        ' Array 0 (high pivots) is used for long trades and array 1 (low pivots) for short ones.
        ' It is read at the record before entry, so only pivots known before entry count.
        nPP = oZZ.IntegerData(CShort(IIf(bLong, 0, 1)), lEntryRec - 1)
        ' A negative index means no pivot: bOK stays False, nPP stays negative for callers, and
        ' the function returns its default 0.
        If nPP < 0 Then Exit Function

        bOK = True

        ' ATR unit: the cushion times the ATR over parameter 1 periods at the bar before entry,
        ' e.g. 2 × 1.5 = 3. An ATR that is not positive or lies outside ±1e38 falls back to 1% of
        ' the entry price. Percent: entry 200 with cushion 2 gives 4.
        If MyBase.mnUnit = enuPriceUnit.ATR Then
            fATR = oDP.ATREx(lEntryRec - 1, CInt(MyBase.mafParamValue(1)))
            If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then
                fPPcushion = MyBase.mafParamValue(0) * fATR
            Else
                fPPcushion = fEntryValue * 0.01!
            End If
        ElseIf MyBase.mnUnit = enuPriceUnit.Percent Then
            fPPcushion = fEntryValue * MyBase.mafParamValue(0) / 100
        ElseIf MyBase.mnUnit = enuPriceUnit.Pips AndAlso oDP.SymbolType = enuSymbolType.Currency Then
            fPPcushion = MyBase.mafParamValue(0) * CType(oDP.ProfitData.Pip, Single)
        Else
            fPPcushion = MyBase.mafParamValue(0)
        End If

        ' GetAvgMove starts from the pivots recorded at the entry record, while the pivot itself
        ' was read at the record before entry.
        fAvgMove = GetAvgMove(oDP, oZZ, lEntryRec)

        ' Example: long, pivot high 100, average swing 6 and cushion 2 give a projection of 106
        ' and a level of 104. Short, pivot low 100 gives 94 and 96. Both are rounded to tick size.
        If bLong Then
            fPP = oDP.High(nPP)
            fPPAvgMove = fPP + fAvgMove
            GetStop = CStopBase.RoundLevel(fPPAvgMove - fPPcushion, oDP.TickSize)
        Else
            fPP = oDP.Low(nPP)
            fPPAvgMove = fPP - fAvgMove
            GetStop = CStopBase.RoundLevel(fPPAvgMove + fPPcushion, oDP.TickSize)
        End If

    End Function

    '       Utility function to calculate the average move between pivots for the indicated record and the previous few
    Private Function GetAvgMove(ByVal oDP As CNSDPBase, _
        ByVal oZZ As CCalculationsBase, _
        ByVal lEntryRec As Integer) As Single
        Dim nCompCnt As Integer
        Dim anHigh() As Integer
        Dim anLow() As Integer
        Dim nPHRec As Integer
        Dim nPLRec As Integer
        Dim nCnt As Integer
        Dim nRec As Integer
        Dim fCumPHLPrice As Single

        ' These arrays come from the same ZigZagBars calculation that GetStop fetched.
        anHigh = oZZ.ArrayIntegerData(0)
        anLow = oZZ.ArrayIntegerData(1)

        ' start with the pivots known at the entry record
        nPHRec = anHigh(lEntryRec)
        nPLRec = anLow(lEntryRec)

        ' scan back through the records to get pivots, counting up to four pivot changes
        nRec = lEntryRec
        ' Walks back from the entry record down to record 1; record 0 is never examined. Each
        ' change in the high/low pivot pair closes the previous pair, which counts only if both of
        ' its indices are valid. The pair still held when the loop ends is not counted, and with
        ' no completed pair the function returns 0, so the projection equals the pivot price.
        ' Example: swings of 5, 7 and 6 average to 6.
        Do While nRec > 0 And nCompCnt < 4
            If nPHRec <> anHigh(nRec) Or nPLRec <> anLow(nRec) Then
                ' a pivot happened
                If nPHRec >= 0 And nPLRec >= 0 Then
                    ' accumulate average move for the above pivot
                    nCompCnt = nCompCnt + 1
                    ' The swing is the absolute gap between the high at the high-pivot record and
                    ' the low at the low-pivot record, whichever comes first.
                    fCumPHLPrice = fCumPHLPrice + Abs(oDP.High(nPHRec) - oDP.Low(nPLRec))
                End If

                ' initialize pivots for the next accumulation
                nPHRec = anHigh(nRec)
                nPLRec = anLow(nRec)
            End If
            nRec = nRec - 1
        Loop

        ' average the previous moves
        If nCompCnt > 0 Then GetAvgMove = fCumPHLPrice / nCompCnt
    End Function

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, _
        ByVal oSignals As CSignalsBase, _
        ByVal oIndicators As CIndicatorLibBase, _
        ByVal oPlot As CSystemPlotBase, _
        ByVal anLongAdvisor() As Short, _
        ByVal anShortAdvisor() As Short)
        Dim bFound As Boolean
        Dim nSeriesID As Integer
        Dim nEntryRec As Integer
        Dim nExitRec As Integer
        Dim nEntryType As Integer
        Dim bLong As Boolean
        Dim fEntryValue As Single
        Dim bOK As Boolean
        Dim nPP As Integer
        Dim fPP As Single
        Dim fPPAvgMove As Single
        Dim fStopLevel As Single
        Dim afStart()(), afEnd()() As Single
        Dim anStartType() As Integer
        Dim anEndType() As Short
        Dim nBound As Integer
        Dim nPlotExitRec As Integer

        ' Same ATR-unit guard as CalculateParam.
        If oDP.NumRec <= 0 Then Exit Sub
        If (MyBase.mafParamValue(1) <= 0 And MyBase.mnUnit = enuPriceUnit.ATR) Then Exit Sub

        ' draw a line from the pivot to the projected level, a line from there to the
        ' stop level at entry and a line holding that level until the exit

        bFound = oSignals.GetNextTrade(0, _
            nEntryRec, _
            nExitRec, _
            nSeriesID, _
            nEntryType, _
            fEntryValue, _
            bLong)

        ' A trade entering at record 0 ends the loop, so no later trades are drawn either.
        Do While bFound And nEntryRec > 0
            nPlotExitRec = nExitRec
            If MyBase.mafParamValue(2) > 0 Then
                ' A trade whose exit lies beyond the time limit is drawn only up to the limit.
                If nExitRec > nEntryRec + MyBase.mafParamValue(2) Then nPlotExitRec = nEntryRec + CInt(MyBase.mafParamValue(2))
            End If

            ' These are the same entry-price rules as CalculateExit, so the drawn level matches
            ' the computed exit level.
            Select Case MyBase.mnEntryCalcOption
                Case enuEntryCalcOptions.Touch
                    ' nothing to do here
                Case enuEntryCalcOptions.Open
                    fEntryValue = oDP.Open(nEntryRec)
                Case enuEntryCalcOptions.Close
                    fEntryValue = oDP.Close(nEntryRec - 1)
                Case enuEntryCalcOptions.HighLow
                    If bLong Then
                        fEntryValue = oDP.High(nEntryRec - 1)
                    Else
                        fEntryValue = oDP.Low(nEntryRec - 1)
                    End If
                Case Else
                    Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
            End Select

            fStopLevel = GetStop(oDP, oIndicators, bLong, nEntryRec, fEntryValue, nPP, fPP, fPPAvgMove, bOK)
            If bOK Then
                ' The segments run from the pivot price up or down to the projection at the
                ' pivot bar, then to the stop at the entry bar, then hold the stop until the
                ' exit bar or the time limit. The segments are drawn only when a pivot was found.
                modStops.PlotLine(nPP, fPP, nPP, _
                    fPPAvgMove, 1, afStart, afEnd, anStartType, anEndType, nBound)
                ' The projection-to-stop segment is diagonal, from the pivot bar to the entry bar.
                modStops.PlotLine(nPP, fPPAvgMove, nEntryRec, fStopLevel, 1, afStart, afEnd, anStartType, anEndType, nBound)
                modStops.PlotLine(nEntryRec, fStopLevel, nPlotExitRec, fStopLevel, 0, afStart, afEnd, anStartType, anEndType, nBound)
            End If

            ' The search for the next trade starts from the previous trade's exit record.
            bFound = oSignals.GetNextTrade(nExitRec, _
                nEntryRec, _
                nExitRec, _
                nSeriesID, _
                nEntryType, _
                fEntryValue, _
                bLong)
        Loop

        ' draw lines
        modStops.PlotPriceMultiLine(oPlot, 0, oDP.NumRec - 1, afStart, afEnd, anStartType, anEndType, nBound, _
            MyBase.manLineColor, MyBase.manLineStyle, MyBase.manLineWidth)

    End Sub

    ''' <summary>
    ''' Only parameter 0, the cushion, reports as adjustable.
    ''' </summary>
    Default Public Overloads Overrides ReadOnly Property ParamAdjustable(ByVal nParamIndex As Integer) As Boolean
        Get
            ' The second '=' is a comparison, so only index 0 reports True; every other index,
            ' negative ones included, reports False.
            ParamAdjustable = nParamIndex = 0
        End Get
    End Property

End Class
