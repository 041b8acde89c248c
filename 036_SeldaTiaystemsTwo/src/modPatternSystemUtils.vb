' Turns pattern-detection results into trading signals and chart drawings for the pattern systems.
' RunSignals fetches results from the pattern, has the pattern manager set their strengths and
' filters each one through IsSignal. It adds at most one signal per run of equal end records and
' returns the results that produced signals. PlotSignals takes that array, draws each pattern and
' then the signal markers. RunSystemMeasurements instead places one chosen measurement of each
' result into an array indexed by record.
Option Explicit On

Friend Module modPatternSystemUtils

    ''' <summary>
    ''' Short form: the empty pattern code, which IsSignal treats as matching any code, and the
    ''' AnyDuration term.
    ''' </summary>
    Public Function RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, _
            ByVal oDP As CallaRo.CNSDPBase, ByRef oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, _
            ByVal oPlot As CallaRo.CSystemPlotBase, ByVal bPlot As Boolean, ByVal oPattern As CallaRo.CPatternBase, _
            ByVal nPatternPower As CallaRo.enuPatternPower, ByVal nMinLength As Integer, ByVal nMaxLength As Integer) _
            As CallaRo.CPatternBase.TypePatternResult()

        RunSignals = modPatternSystemUtils.RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, oPlot, bPlot, oPattern, _
            nPatternPower, nMinLength, nMaxLength, "", JalmeRo.CPatternPlotManager.enuPatternTerm.AnyDuration)

    End Function

    Public Function RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, _
            ByVal oDP As CallaRo.CNSDPBase, ByRef oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, _
            ByVal oPlot As CallaRo.CSystemPlotBase, ByVal bPlot As Boolean, ByVal oPattern As CallaRo.CPatternBase, _
            ByVal nPatternPower As CallaRo.enuPatternPower, ByVal nMinLength As Integer, ByVal nMaxLength As Integer, _
            ByVal sPatternCode As String, ByVal nTerm As JalmeRo.CPatternPlotManager.enuPatternTerm) _
            As CallaRo.CPatternBase.TypePatternResult()

        Dim atPatternDirection() As CallaRo.CPatternBase.TypePatternResult, i As Integer, j As Integer, nResultCount As Integer
        Dim nSignal As CallaRo.enuSignals
        Dim nPatternEndRec As Integer
        Dim nLastSignalRec As Integer, bFlag As Boolean
        Dim nPatternStrength As CallaRo.enuPatternPower
        Dim oResults() As CallaRo.CPatternBase.TypePatternResult

        nLastSignalRec = -2
        ' If the pattern finds nothing, Nothing is returned, and PlotSignals then draws nothing.
        atPatternDirection = oPattern.FindPatterns(oDP, oIndicators, atPatternDirection, nStartRec, nEndRec)
        If atPatternDirection Is Nothing Then
            Return Nothing
        End If

        ' Set the pattern strengths
        JalmeRo.modMain.goPatternMgr.LoadSystemStrengths(oPattern, atPatternDirection)

        For i = 0 To UBound(atPatternDirection)
            ' nStartRec is overwritten with this pattern's own start record, so from here on it no
            ' longer holds the caller's range start.
            nStartRec = oDP.FindRecordByDate(atPatternDirection(i).dStartDate)
            ' Suggest that the trend is only held for System Purposes for the length +decay of the pattern (However long that is)
            nPatternStrength = atPatternDirection(i).nStrength
            nPatternEndRec = oDP.FindRecordByDate(atPatternDirection(i).dEndDate)
            If IsSignal(nStartRec, nPatternEndRec, nMinLength, nMaxLength, nPatternPower, atPatternDirection(i), oPattern, sPatternCode, nTerm) Then
                ' An upward pattern maps to Buy; any other direction maps to Sell.
                nSignal = IIf(atPatternDirection(i).nDirection = CallaRo.CPatternBase.enuSignalSign.Up, CallaRo.enuSignals.Buy, CallaRo.enuSignals.Sell)
                ' Requires the pattern to end no earlier than its own start and no later than the
                ' caller's nEndRec.
                If nPatternEndRec >= nStartRec And nPatternEndRec <= nEndRec Then
                    ' nLastSignalRec starts at -2 so the first signal always passes. Later results
                    ' that end on the same record as the previous signal are skipped.
                    If nPatternEndRec <> -1 And nPatternEndRec <> nLastSignalRec Then
                        nLastSignalRec = nPatternEndRec
                        If nSignal = CallaRo.enuSignals.Buy Then
                            Call oSignals.AddSignalToPlot(nSignal, nPatternEndRec, New CallaRo.TypePatternSystemInfo(oPattern.Name, nStartRec, nPatternStrength), oDP.Close(nPatternEndRec), CallaRo.enuPCDChartZone.chrInPlot)
                            ' The result array grows by one per signal, and stays Nothing if no
                            ' signal is added.
                            ReDim Preserve oResults(0 To nResultCount)
                            oResults(nResultCount) = atPatternDirection(i)
                            nResultCount += 1
                        Else
                            ' For sell we need to go and find another bullish details of the bullish pattern that was sitting underneath
                            ' This will replace the detail of our pattern.
                            bFlag = False ' Until we find another
                            ' A sell is replaced by a qualifying upward pattern among the
                            ' following results that end on the same record. For example, a down
                            ' pattern at i and a qualifying up pattern at i+1, both ending at
                            ' record 50, give a Buy at 50 with i+1's start and strength. The i+1
                            ' entry is then skipped as a duplicate.
                            j = i + 1
                            While j <= UBound(atPatternDirection) AndAlso _
                                    oDP.FindRecordByDate(atPatternDirection(j).dEndDate) = nPatternEndRec
                                nStartRec = oDP.FindRecordByDate(atPatternDirection(j).dStartDate)
                                nPatternStrength = atPatternDirection(j).nStrength
                                If atPatternDirection(j).nDirection = CallaRo.CPatternBase.enuSignalSign.Up And IsSignal(nStartRec, nPatternEndRec, nMinLength, nMaxLength, nPatternPower, atPatternDirection(j), oPattern, sPatternCode, nTerm) Then
                                    bFlag = True
                                    Exit While
                                End If
                                j += 1
                                ' Restores pattern i's start and strength after each candidate
                                ' that fails.
                                nStartRec = oDP.FindRecordByDate(atPatternDirection(i).dStartDate)
                                nPatternStrength = atPatternDirection(i).nStrength
                                bFlag = False
                            End While

                            If bFlag Then
                                nSignal = IIf(atPatternDirection(j).nDirection = CallaRo.CPatternBase.enuSignalSign.Up, CallaRo.enuSignals.Buy, CallaRo.enuSignals.Sell)
                            End If
                            Call oSignals.AddSignalToPlot(nSignal, nPatternEndRec, New CallaRo.TypePatternSystemInfo(oPattern.Name, nStartRec, nPatternStrength), oDP.Close(nPatternEndRec), CallaRo.enuPCDChartZone.chrInPlot)
                            ReDim Preserve oResults(0 To nResultCount)
                            ' The stored result is pattern i even when the signal used a later
                            ' pattern's details.
                            oResults(nResultCount) = atPatternDirection(i)
                            nResultCount += 1
                        End If
                    End If
                End If
            End If
        Next

        Return oResults

    End Function

    Private Function IsSignal(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal nMinLength As Integer, ByVal nMaxlength As Integer, _
            ByVal nPatternPower As CallaRo.enuPatternPower, ByVal tPattern As CallaRo.CPatternBase.TypePatternResult, _
            ByVal oPattern As CallaRo.CPatternBase, ByVal sPatternCode As String, ByVal nTerm As JalmeRo.CPatternPlotManager.enuPatternTerm) _
            As Boolean

        Dim nLength As Integer, bLength As Boolean, bPatternCode As Boolean, bTerm As Boolean

        ' Length in bars from start to end record. With the wrappers' limits of 0 to 100000, any
        ' end before the start fails.
        nLength = nEndRec - nStartRec
        bLength = nLength >= nMinLength And nLength <= nMaxlength
        ' An empty code accepts every pattern; otherwise the codes must match, ignoring case.
        bPatternCode = (sPatternCode.Length = 0) OrElse (String.Compare(oPattern.GetPatternCodeFromKey(tPattern.sPatternKey), sPatternCode, True) = 0)
        bTerm = JalmeRo.CPatternUtils.WithinTerm(nEndRec - nStartRec, nTerm)

        ' Only Stable patterns at or above the requested strength, with the right length and code,
        ' go on to the term test.
        If bLength AndAlso tPattern.nType = CallaRo.CPatternBase.enuPatternType.Stable AndAlso _
            tPattern.nStrength >= nPatternPower AndAlso bPatternCode Then
            IsSignal = bTerm
        Else
            IsSignal = False
        End If

    End Function

    ''' <summary>
    ''' Returns a Single for each record up to nEndRec+1, zero where no pattern ends. It places
    ''' measurement nIndex of each result at that result's end record.
    ''' </summary>
    Public Function RunSystemMeasurements(ByVal nStartRec As Integer, ByVal nEndRec As Integer, _
                                          ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase,
                                          ByVal oPattern As CallaRo.CPatternBase, ByVal nIndex As Integer) As Single()

        Dim atPatternDirection() As CallaRo.CPatternBase.TypePatternResult, i As Integer
        Dim nSignal As CallaRo.enuSignals, nEndPatternRec As Integer
        Dim afResults() As Single

        atPatternDirection = oPattern.FindPatterns(oDP, oIndicators, atPatternDirection, nStartRec, nEndRec)

        ' This should give you a variable length array.
        ' Might be easier to create the array to the length of the data and just fill out the gaps
        ' BUT you've  still got to make sure that your data is tuned to the right date!

        ReDim Preserve afResults(0 To nEndRec + 1)

        ' A later result with the same end record overwrites an earlier one, and results ending
        ' outside 0 to nEndRec+1 are dropped.
        If atPatternDirection IsNot Nothing Then
            For i = 0 To UBound(atPatternDirection)
                nSignal = IIf(atPatternDirection(i).nDirection = CallaRo.CPatternBase.enuSignalSign.Up, CallaRo.enuSignals.Buy, CallaRo.enuSignals.Sell)
                nEndPatternRec = oDP.FindRecordByDate(atPatternDirection(i).dEndDate)
                If nEndPatternRec >= 0 AndAlso nEndPatternRec <= nEndRec + 1 Then
                    afResults(nEndPatternRec) = atPatternDirection(i).afMeasurements(nIndex)
                End If
            Next
        End If

        Return afResults

    End Function

    Public Sub PlotSignals(ByVal atResults() As CallaRo.CPatternBase.TypePatternResult, _
            ByVal oDP As CallaRo.CNSDPBase, ByRef oSignals As CallaRo.CSignalsBase, _
            ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase, _
            ByVal bPlot As Boolean, ByVal oPattern As CallaRo.CPatternBase)

        Dim i As Integer, nStartRec As Integer, nEndRec As Integer, oPlotEx As CallaRo.CSystemPlotExBase, oSignalsEx As CallaRo.CSignalsExBase

        ' Stop at plotting if we have asked for it
        If oPlot Is Nothing Then Exit Sub

        ' atResults is the array RunSignals returned, so only patterns that produced signals get
        ' drawn.
        If atResults Is Nothing Then Exit Sub

        ' Plot the results
        For i = 0 To UBound(atResults)
            nStartRec = oDP.FindRecordByDate(atResults(i).dStartDate)
            nEndRec = oDP.FindRecordByDate(atResults(i).dEndDate)

            ' Patterns whose start or end date has no matching record are not drawn.
            If nStartRec >= 0 AndAlso nEndRec >= 0 Then
                Call oPattern.PlotSpecificPattern(oDP, oIndicators, oPlot, atResults(i), nStartRec, nEndRec)
            End If
        Next

        ' This is for the signal plotting code
        oPlotEx = oPlot
        ' These implicit conversions need oPlot and oSignals to be of the extended types. oSignals
        ' is passed ByRef and assigned back to the caller after the markers are drawn.
        oSignalsEx = oSignals
        Call oPlotEx.PlotPriceSignals(oSignalsEx)
        oSignals = oSignalsEx

    End Sub

End Module
