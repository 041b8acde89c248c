' Turns the results of a pattern search into trading signals, per-bar measurement arrays and chart
' drawings. RunSignals asks the pattern object for every match in a record range, keeps those that
' IsSignal accepts by length, type, strength, pattern code and term, and adds a Buy or Sell signal
' at each kept match's end bar. RunSystemMeasurements runs the same search but returns one chosen
' measurement per end bar instead. PlotSignals draws each match and then the price signals held by
' the signals object, which RunSignals fills through AddSignalToPlot.
Imports CallaRo
Module modPatternSystemUtils
	Public Function RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByRef oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean, ByVal oPattern As CPatternBase, ByVal nPatternPower As CallaRo.enuPatternPower, ByVal nMinLength As Integer, ByVal nMaxLength As Integer) As CPatternBase.TypePatternResult()

		' An empty pattern code turns off the code filter in IsSignal, and the term is passed as
		' _All.
		Return RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, oPlot, bPlot, oPattern, nPatternPower, nMinLength, nMaxLength, "", JalmeRo.CPatternPlotManager.enuPatternTerm._All)
    End Function

    Public Function RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByRef oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean, ByVal oPattern As CPatternBase, ByVal nPatternPower As CallaRo.enuPatternPower, ByVal nMinLength As Integer, ByVal nMaxLength As Integer, ByVal sPatternCode As String, ByVal nTerm As JalmeRo.CPatternPlotManager.enuPatternTerm) As CPatternBase.TypePatternResult()
		Dim atResults() As CPatternBase.TypePatternResult = Nothing
		Dim lCtrA As Integer
        Dim lCtrB As Integer
        Dim lCount As Integer
        Dim nSignal As enuSignals
		Dim lExitRecord As Integer
		' Last end bar that received a signal; it starts at -2 so the first accepted result is not
		' blocked.
		Dim mlLastSelectedPoint As Integer = -2
		Dim bFound As Boolean
		Dim nPatternPowerLoc As enuPatternPower
		Dim atSortedResults() As CPatternBase.TypePatternResult = Nothing


		atResults = oPattern.FindPatterns(oDP, oIndicators, atResults, nStartRec, nEndRec)
        ' With no matches, nothing is added to the signals and Nothing is returned.
        If atResults Is Nothing Then Return Nothing

        JalmeRo.modMain.goPatternMgr.LoadSystemStrengths(oPattern, atResults)

        For lCtrA = 0 To UBound(atResults)
			' nStartRec is reused for this result's start bar, so the range check below compares
			' the end bar with the pattern's own start rather than the caller's range start; only
			' nEndRec still bounds the range.
			nStartRec = oDP.FindRecordByDate(atResults(lCtrA).dStartDate)
			nPatternPowerLoc = atResults(lCtrA).nStrength

			lExitRecord = oDP.FindRecordByDate(atResults(lCtrA).dEndDate)

			If IsSignal(nStartRec, lExitRecord, nMinLength, nMaxLength, nPatternPower, atResults(lCtrA), oPattern, sPatternCode, nTerm) = True Then
				' Bullish results become Buy, every other direction Sell.
				nSignal = IIf(atResults(lCtrA).nDirection = CPatternBase.enuSignalSign.Bullish, enuSignals.Buy, enuSignals.Sell)

                If lExitRecord >= nStartRec And lExitRecord <= nEndRec Then
					' One signal per end bar: a result ending on the same bar as the last signal
					' is dropped, so two matches in a row ending at bar 250 give one signal.
					If lExitRecord <> -1 And lExitRecord <> mlLastSelectedPoint Then
						mlLastSelectedPoint = lExitRecord
						If nSignal = enuSignals.Buy Then
							oSignals.AddSignalToPlot(nSignal, lExitRecord, New TypePatternSystemInfo(oPattern.Name, nStartRec, nPatternPowerLoc), oDP.Close(lExitRecord), enuPCDChartZone.Price)

                            ' Accepted results are gathered in the order found; the array stays
                            ' Nothing if none pass, and that is what is returned.
                            ReDim Preserve atSortedResults(lCount)
							atSortedResults(lCount) = atResults(lCtrA)
							lCount = lCount + 1

						Else
							'There are patterns with multiple signals, but only the first is modeled
							'For instance the gAAR has three bearish signals and one bullish.
							'For these signals we want to find the bullish (if any) in between the
							'Bearish signals. So if there is a bull signal in between, we want to
							'use that.
							bFound = False
							' The scan looks only at following results that end on the same bar,
							' and runs through the last array element.
							lCtrB = lCtrA + 1
                            'Find first bullish signal...
                            While lCtrB <= UBound(atResults) AndAlso (oDP.FindRecordByDate(atResults(lCtrB).dEndDate) = lExitRecord)
                                ' Start bar and strength come from the candidate so IsSignal
                                ' judges it on its own length; each failed pass resets them to the
                                ' current result's values.
                                nStartRec = oDP.FindRecordByDate(atResults(lCtrB).dStartDate)
                                nPatternPowerLoc = atResults(lCtrB).nStrength

                                If atResults(lCtrB).nDirection = CPatternBase.enuSignalSign.Bullish And
                        IsSignal(nStartRec, lExitRecord, nMinLength, nMaxLength, nPatternPower, atResults(lCtrB), oPattern, sPatternCode, nTerm) Then
                                    ' On a hit the loop exits before the reset, so the signal
                                    ' below carries the bullish result's start bar and strength.
                                    bFound = True

                                    Exit While
                                End If
                                lCtrB = lCtrB + 1
                                nStartRec = oDP.FindRecordByDate(atResults(lCtrA).dStartDate)
                                nPatternPowerLoc = atResults(lCtrA).nStrength
                                bFound = False
                            End While
                            ' With a bullish partner the signal flips to Buy; otherwise it stays
                            ' Sell with the current result's start bar. The partner later reaches
                            ' the outer loop with the same end bar and is skipped by the end-bar
                            ' check.
                            If bFound Then nSignal = IIf(atResults(lCtrB).nDirection = CPatternBase.enuSignalSign.Bullish, enuSignals.Buy, enuSignals.Sell)

                            oSignals.AddSignalToPlot(nSignal, lExitRecord, New TypePatternSystemInfo(oPattern.Name, nStartRec, nPatternPowerLoc), oDP.Close(lExitRecord), enuPCDChartZone.Price)

                            ReDim Preserve atSortedResults(lCount)
                            ' The stored result is the current one even when the signal came from
                            ' the bullish partner.
                            atSortedResults(lCount) = atResults(lCtrA)
                            lCount = lCount + 1

                        End If
                    End If
				End If
			End If
		Next
		Return atSortedResults

	End Function

	Private Function IsSignal(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal nMinLength As Integer, ByVal nMaxlength As Integer, ByVal nPatternPower As enuPatternPower, ByVal tPattern As CPatternBase.TypePatternResult, ByVal oPattern As CPatternBase, ByVal sPatternCode As String, ByVal nTerm As JalmeRo.CPatternPlotManager.enuPatternTerm) As Boolean
		Dim lLenDef As Integer
		Dim bSignal1 As Boolean
		Dim bSignal2 As Boolean
		Dim bSignal3 As Boolean

		' Length in bars: start 100 and end 112 give 12, which passes when nMinLength is 5 and
		' nMaxLength is 20; both bounds are inclusive.
		lLenDef = nEndRec - nStartRec
		bSignal1 = lLenDef >= nMinLength And lLenDef <= nMaxlength
		' An empty code accepts every pattern; otherwise the code taken from the result's key must
		' match, ignoring case.
		bSignal2 = sPatternCode.Length = 0 OrElse String.Compare(oPattern.GetPatternCodeFromKey(tPattern.sPatternKey), sPatternCode, True) = 0
		bSignal3 = JalmeRo.CPatternUtils.WithinTerm(nEndRec - nStartRec, nTerm)

        ' Only entry patterns at or above the requested power pass; AndAlso stops at the first
        ' failed test.
        Return bSignal1 AndAlso tPattern.nType = CPatternBase.enuPatternType.EntryPattern AndAlso tPattern.nStrength >= nPatternPower AndAlso bSignal2 AndAlso bSignal3

	End Function


	Public Function RunSystemMeasurements(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPattern As CPatternBase, ByVal nIndex As Integer) As Single()
		Dim atResults() As CPatternBase.TypePatternResult = Nothing
		Dim lCtrA As Integer
		Dim nSignal As enuSignals
		Dim lExitRecord As Integer
		Dim afSignals() As Single = Nothing


		atResults = oPattern.FindPatterns(oDP, oIndicators, atResults, nStartRec, nEndRec)

		' Sized nEndRec + 2 so indices 0 to nEndRec + 1 are valid; bars with no match ending on
		' them keep 0, and the array is returned even when no pattern is found.
		ReDim Preserve afSignals(nEndRec + 1)

		If Not atResults Is Nothing Then
			For lCtrA = 0 To UBound(atResults)
				nSignal = IIf(atResults(lCtrA).nDirection = CPatternBase.enuSignalSign.Bullish, enuSignals.Buy, enuSignals.Sell)

				lExitRecord = oDP.FindRecordByDate(atResults(lCtrA).dEndDate)
				' End bars outside the array are ignored; when several matches end on one bar, the
				' last one's measurement wins.
				If lExitRecord >= 0 AndAlso lExitRecord <= nEndRec + 1 Then _
				afSignals(lExitRecord) = atResults(lCtrA).afMeasurements(nIndex)
			Next
		End If
		Return afSignals

	End Function

	Public Sub PlotSignals(ByVal atResults() As CPatternBase.TypePatternResult, ByVal oDP As CNSDPBase, ByRef oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean, ByVal oPattern As CPatternBase)
		Dim lCtrA As Integer
		Dim lStartRecord As Integer
		Dim lEndRecord As Integer

		' Without a plot or results nothing is drawn, not even the price signals.
		If oPlot Is Nothing Then Return
		If atResults Is Nothing Then Return

		For lCtrA = 0 To UBound(atResults)
			lStartRecord = oDP.FindRecordByDate(atResults(lCtrA).dStartDate)
			lEndRecord = oDP.FindRecordByDate(atResults(lCtrA).dEndDate)
			' A match is drawn only when both of its dates map to records that are not negative.
			If lStartRecord >= 0 AndAlso lEndRecord >= 0 Then
				oPattern.PlotSpecificPattern(oDP, oIndicators, oPlot, atResults(lCtrA), lStartRecord, lEndRecord)
			End If
		Next
		' Implicit conversions to the extended plot and signals types; they fail at run time if
		' the objects are not of those types.
		Dim oPlotEx As CSystemPlotExBase = oPlot
		Dim oSignalsEx As CSignalsExBase = oSignals
		oPlotEx.PlotPriceSignals(oSignalsEx)
		' Writes the signals object back to the caller's ByRef variable; it refers to the same
		' object that was passed in.
		oSignals = oSignalsEx
	End Sub

End Module
