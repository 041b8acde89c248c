Imports CallaRo
Imports CallaRo.CPatternBase
Imports JalmeRo
Imports SeldaTia

Module modPatternSystemUtils
    Public Function RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, _
                               ByVal oDP As CNSDPBase, _
                               ByRef oSignals As CSignalsBase, _
                               ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean, _
                               ByVal oPattern As CPatternBase, ByVal nPatternPower As enuPatternPower, _
                               ByVal nMinLength As Integer, ByVal nMaxLength As Integer) As TypePatternResult()
        ' An empty pattern code and all terms mean no filtering by code or by term.
        Return RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, oPlot, bPlot, oPattern, nPatternPower, _
                          nMinLength, nMaxLength, "", CPatternPlotManager.enuPatternTerm.am_AllTerms)
    End Function

    Public Function RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, _
                               ByVal oDP As CNSDPBase, _
                               ByRef oSignals As CSignalsBase, _
                               ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean, _
                               ByVal oPattern As CPatternBase, ByVal nPatternPower As enuPatternPower, _
                               ByVal nMinLength As Integer, ByVal nMaxLength As Integer, _
                               ByVal sPatternCode As String, ByVal nTerm As CPatternPlotManager.enuPatternTerm) As TypePatternResult()
        Dim atResults As TypePatternResult() = Nothing
        Dim lArrayPos As Integer
        Dim j As Integer
        Dim nNewSignal As enuSignals
        Dim lEndSignal As Integer
        ' -2 can never equal a bar index or the -1 tested below, so the first signal is never
        ' dropped.
        Dim lLastEndSignal As Integer = -2
        Dim lArraySize As Integer
        Dim bStrongerPatternPresent As Boolean
        Dim nCurrPower As enuPatternPower
        ' The array to be used for plotting
        Dim atResultsPlot As TypePatternResult() = Nothing
        '- First find all of the patterns

        atResults = oPattern.FindPatterns(oDP, oIndicators, atResults, nStartRec, nEndRec)

        ' No patterns gives Nothing, and PlotSignals exits on Nothing.
        If atResults Is Nothing Then Return Nothing

        '- Now that I found the patterns, lets load the strengths
        JalmeRo.modMain.goPatternMgr.LoadSystemStrengths(oPattern, atResults)

        '- Now cycle through and store all of the signals
        For lArrayPos = 0 To UBound(atResults)

            '- Calculate the start date from the start of the pattern
            nStartRec = oDP.FindRecordByDate(atResults(lArrayPos).dStartDate)
            ' nStartRec is overwritten with this pattern's start bar, so the range check below
            ' compares the end bar with the pattern start, not the requested start.
            nCurrPower = atResults(lArrayPos).nStrength

            '- Determine the end date
            lEndSignal = oDP.FindRecordByDate(atResults(lArrayPos).dEndDate)

            '- Test an isSignal function by search backwards in time for the same 
            '- type of pattern at this strength level.  
            '- Because it is important that we remove pattern in FindPatterns with redunant
            '- days patterns of the same type and same strength we will no longer look
            '- back during at this point.  
            '- No signal will be given if the pattern was already present

            '- Determine the signal
            If IsSignal(nStartRec, lEndSignal, nMinLength, nMaxLength, nPatternPower, atResults(lArrayPos), oPattern, sPatternCode, nTerm) = True Then

                ' Up gives a long; every other direction gives a short.
                nNewSignal = IIf(atResults(lArrayPos).nDirection = enuSignalSign.am_Up, enuSignals.am_Long, enuSignals.am_Short)
                '- Now lets send the buy or sell signal

                If lEndSignal >= nStartRec And lEndSignal <= nEndRec Then
                    ' Only compared with the last signal sent, so repeats on one end bar are
                    ' dropped only when those results sit next to each other.
                    If lEndSignal <> -1 And lEndSignal <> lLastEndSignal Then
                        lLastEndSignal = lEndSignal
                        If nNewSignal = enuSignals.am_Long Then
                            ' Signal price is the close of the pattern's end bar.
                            oSignals.AddSignalToPlot(nNewSignal, lEndSignal, New TypePatternSystemInfo(oPattern.Name, nStartRec, nCurrPower), oDP.Close(lEndSignal), enuPCDChartZone.am_PriceZone)
                            '- Create the array to be used for plotting
                            ReDim Preserve atResultsPlot(lArraySize)
                            ' The plot array keeps only results that produced a signal, in signal
                            ' order.
                            atResultsPlot(lArraySize) = atResults(lArrayPos)
                            lArraySize = lArraySize + 1
                        Else
                            '- Test to make sure there are no bullish patterns of the same type and strength at this point during the look back period
                            bStrongerPatternPresent = False
                            ' Scans the following results that end on the same bar. A bullish one
                            ' that also passes IsSignal turns this short into a long.
                            j = lArrayPos + 1
                            Do While j <= UBound(atResults) AndAlso oDP.FindRecordByDate(atResults(j).dEndDate) = lEndSignal
                                nStartRec = oDP.FindRecordByDate(atResults(j).dStartDate)
                                nCurrPower = atResults(j).nStrength
                                If atResults(j).nDirection = enuSignalSign.am_Up And _
                                    IsSignal(nStartRec, lEndSignal, nMinLength, nMaxLength, nPatternPower, atResults(j), oPattern, sPatternCode, nTerm) = True Then
                                    bStrongerPatternPresent = True
                                    Exit Do
                                End If
                                j = j + 1
                                ' After j moves on, the next result's start and strength are read,
                                ' when one remains, before the While test runs again.
                                If j <= UBound(atResults) Then
                                    nStartRec = oDP.FindRecordByDate(atResults(j).dStartDate)
                                    nCurrPower = atResults(j).nStrength
                                End If
                                bStrongerPatternPresent = False
                            Loop
                            If bStrongerPatternPresent = True Then
                                ' bStrongerPatternPresent is only True after Exit Do, so j still
                                ' points at the bullish result.
                                nNewSignal = IIf(atResults(j).nDirection = enuSignalSign.am_Up, enuSignals.am_Long, enuSignals.am_Short)
                            Else
                                nStartRec = oDP.FindRecordByDate(atResults(lArrayPos).dStartDate)
                                nCurrPower = atResults(lArrayPos).nStrength
                            End If
                            ' nStartRec and nCurrPower hold the bullish result's values when the
                            ' signal was switched to long, otherwise those of lArrayPos.
                            oSignals.AddSignalToPlot(nNewSignal, lEndSignal, New TypePatternSystemInfo(oPattern.Name, nStartRec, nCurrPower), oDP.Close(lEndSignal), enuPCDChartZone.am_PriceZone)
                            '- Create the array to be used for plotting
                            ReDim Preserve atResultsPlot(lArraySize)
                            ' Stores the original result even when the signal was switched to
                            ' long.
                            atResultsPlot(lArraySize) = atResults(lArrayPos)
                            lArraySize = lArraySize + 1
                        End If
                    End If
                End If
            End If
        Next lArrayPos

        ' Nothing when no result passed IsSignal and the range checks.
        Return atResultsPlot

    End Function

    ''' Determines if the pattern is in the term passed, the strength meets the minimum selected,
    ''' and the pattern matches the code passed.
    Private Function IsSignal(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal nMinLength As Integer, _
                            ByVal nMaxlength As Integer, _
                            ByVal nPatternPower As enuPatternPower, ByVal tPattern As TypePatternResult, _
                            ByVal oPattern As CPatternBase, ByVal sPatternCode As String, _
                            ByVal nTerm As CPatternPlotManager.enuPatternTerm) _
                            As Boolean
        Dim bLengthOK As Boolean
        Dim nLength As Integer
        Dim bPatternOK As Boolean
        Dim bTermOK As Boolean

        '- First check to See if the pattern match's any length or bar requirements

        nLength = nEndRec - nStartRec
        ' Length is end minus start. For example, start 100 and end 104 give 4, which is within 0
        ' to 250.
        bLengthOK = (nLength >= nMinLength And nLength <= nMaxlength)

        '- Now lets check to see if there is a signal.
        If sPatternCode.Length = 0 OrElse String.Compare(oPattern.GetPatternCodeFromKey(tPattern.sPatternKey), sPatternCode, True) = 0 Then
            ' An empty code accepts any pattern; otherwise codes are compared ignoring case.
            bPatternOK = True
        End If

        ' The term is judged on the same bar span as the length.
        bTermOK = CPatternUtils.WithinTerm(nEndRec - nStartRec, nTerm)

        ' Strength passes when its enum value is at least the selected power. Direction is not
        ' tested here.
        If bLengthOK = True And tPattern.nType = enuPatternType.am_CandlePattern And tPattern.nStrength >= nPatternPower And bPatternOK <> False Then
            '- Lets see if this is a fresh signal or if the pattern commenced on a previous day
            '- Note, that not test for whether the direction was bullish or bearish.  
            If bTermOK = True Then
                Return True
            End If
        End If
        Return False

    End Function

    Public Function RunSystemMeasurements(ByVal nStartRec As Integer, ByVal nEndRec As Integer, _
                                          ByVal oDP As CNSDPBase, _
                                          ByVal oIndicators As CIndicatorLibBase, _
                                          ByVal oPattern As CPatternBase, ByVal nIndex As Integer) As Single()
        Dim lArrayPos As Integer
        Dim nNewSignal As enuSignals
        Dim lEndSignal As Integer
        Dim afMeasure() As Single

        Dim atResults As TypePatternResult() = Nothing

        '- First find all of the patterns
        atResults = oPattern.FindPatterns(oDP, oIndicators, atResults, nStartRec, nEndRec)

        '- Now cycle through and store all of the signals
        ReDim Preserve afMeasure(nEndRec + 1)
        ' afMeasure has nEndRec + 2 entries, indices 0 to nEndRec + 1, all starting at 0. For
        ' example, nEndRec 99 gives 101 entries. Bars without a pattern stay 0.
        If atResults IsNot Nothing Then
            For lArrayPos = 0 To UBound(atResults)

                '- Determine the end date
                nNewSignal = IIf(atResults(lArrayPos).nDirection = enuSignalSign.am_Up, enuSignals.am_Long, enuSignals.am_Short)
                lEndSignal = oDP.FindRecordByDate(atResults(lArrayPos).dEndDate)

                '- Lets see if this is a fresh signal or if the pattern commenced on a previous day
                If lEndSignal >= 0 AndAlso lEndSignal <= nEndRec + 1 Then
                    ' A later result ending on the same bar overwrites the earlier value.
                    afMeasure(lEndSignal) = atResults(lArrayPos).afMeasurements(nIndex)
                End If
            Next lArrayPos
        End If
        Return afMeasure

    End Function

    Public Sub PlotSignals(ByVal atResults As TypePatternResult(), ByVal oDP As CNSDPBase, _
                            ByRef oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, _
                            ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean, _
                            ByVal oPattern As CPatternBase)
        Dim lBarEnd As Integer
        Dim lBarStart As Integer
        Dim ix As Integer

        ' Signals-only runs pass Nothing here and draw nothing.
        If oPlot Is Nothing Then Exit Sub

        ' Exit if there is nothing to be plotted
        If atResults Is Nothing Then Exit Sub

        ' Cycle through the patterns and plot them
        For ix = 0 To UBound(atResults)
            lBarStart = oDP.FindRecordByDate(atResults(ix).dStartDate)
            lBarEnd = oDP.FindRecordByDate(atResults(ix).dEndDate)
            ' Results whose start or end bar is not at or above 0 are not drawn.
            If (lBarStart >= 0) And (lBarEnd >= 0) Then
                oPattern.PlotSpecificPattern(oDP, oIndicators, oPlot, atResults(ix), lBarStart, lBarEnd)
            End If
        Next

        ' oPlot and oSignals must be the Ex types, or CType throws InvalidCastException.
        Dim oPlotEx As CSystemPlotExBase = CType(oPlot, CSystemPlotExBase)
        Dim oSignalsEx As CSignalsExBase = CType(oSignals, CSignalsExBase)

        oPlotEx.PlotPriceSignals(oSignalsEx)

        ' oSignals is ByRef, so the caller gets back the object that was plotted.
        oSignals = oSignalsEx

    End Sub
End Module
