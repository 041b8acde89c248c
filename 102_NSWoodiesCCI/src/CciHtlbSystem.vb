' Generates buy and sell signals when the CCI crosses a horizontal line formed by several earlier
' CCI highs or lows of similar height, and draws that line when plotting. CreatePlot and
' CreateSignals both pass the five parameters by index into RunSignals. RunSignals tracks
' alternating pivots confirmed by a pivot-sensitivity reversal and pushes them into histories of
' 2n+1 highs and 2n+1 lows, newest in slot 1, where n is Pivots on Line. Each bar is tested
' against those histories before the tracker updates.
Imports System.Drawing
Imports System.Math
Imports CallaRo

Public Class CciHtlbSystem
	Inherits CSystemBase

	'------------------------------------------------------------------------
	Sub New()

		Const csDESCRIPTION = "The HTLB system generates signals( long) when the CCI crosses a Horizontal Trendline. "

		Dim asDISPLAY_NAME() As String = {"CCI", "Bullish HTLB", "Bearish HTLB"}
		Dim acolor() As Color = {Color.Black, Color.Green, Color.Red}
		Dim astyle(2) As enuLineStyle
		Dim awidth() As Short = {1, 1, 1}

		' The order is fixed by index. Cushion and Inner Threshold reach RunSignals through CInt,
		' so they arrive as whole numbers.
		Dim asPARAM_NAMES() As String = {"CCI Periods", "Pivot Sensitivity", "Cushion", "Inner Threshold", "Pivots on Line"}
		Dim anPARAM_TYPES() As enuParamType = {enuParamType.FLOAT, enuParamType.INT, enuParamType.FLOAT, enuParamType.FLOAT, enuParamType.INT}
		Dim afDefaults() As Single = {14, 30, 10, 50, 2}

		Dim afDISPLAY_INC() As Single = {2, 10, 2, 0, 2}
		Dim afDISPLAY_MAX() As Single = {100, 300, 100, 100, 10}

		Dim afDefaultStart() As Single = {2, 2, 2, 2, 2}
		Dim afDefaultMax() As Single = {100, 300, 100, 100, 10}
		Dim afDefaultIncrement() As Single = {1, 1, 1, 1, 1}
		Dim abDefaultOptFlag(4) As Boolean

		InitializeSystem(enuSystemClass.PATTERN)
		InitializeDescription("Woodies Horizontal Trendline Break", "WCI-HTLB", csDESCRIPTION)
		InitializeDisplaySettings(3, asDISPLAY_NAME, acolor, astyle, awidth)
		InitializeParameters(5, asPARAM_NAMES, anPARAM_TYPES, afDefaults)
		InitializeParameterDisplaySettings(afDISPLAY_INC, afDISPLAY_MAX)
		InitializeOptimization(afDefaultStart, afDefaultMax, afDefaultIncrement, abDefaultOptFlag)

	End Sub

	'------------------------------------------------------------------------
	Public Overrides Sub CreatePlot(oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase)

		RunSignals(0, oDP.NumRec - 1, CInt(ParameterValue(0)), CInt(ParameterValue(1)), CInt(ParameterValue(2)), CInt(ParameterValue(3)), oDP, CInt(ParameterValue(4)), oSignals, oIndicators, oPlot, True, manLineColor, manLineStyle, manLineWidth)

	End Sub

	'------------------------------------------------------------------------
	Public Overrides Sub CreateSignals(nStartRec As Integer, nEndRec As Integer, oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase)

		RunSignals(nStartRec, nEndRec, CInt(ParameterValue(0)), CInt(ParameterValue(1)), CInt(ParameterValue(2)), CInt(ParameterValue(3)), oDP, CInt(ParameterValue(4)), oSignals, oIndicators, Nothing, False, manLineColor, manLineStyle, manLineWidth)

	End Sub

	'------------------------------------------------------------------------
	Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer

		' Uses the first entry of afMaxParam, the CCI Periods slot, as the warm-up length.
		Return CInt(afMaxParam(0))

	End Function

	'------------------------------------------------------------------------
	Private Shared Sub RunSignals(nStartRec As Integer, nEndRec As Integer, nCCIPeriods As Integer, nPivotSense As Integer,
																	fCushion As Single, fInnerThreshold As Single, oDP As CNSDPBase, nBumpCount As Integer, oSignals As CSignalsBase,
																	oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase, bPlot As Boolean, ByVal anColor() As Integer,
																	ByVal anStyle() As enuLineStyle, ByVal anWidth() As Short)

		Dim nStartCalcRec, nNumRec, nTrueRange, i, nJ, nPoint2Breaks As Integer
		Dim bTL, bBL As Boolean
		Dim bTLTrigger, bBLTrigger As Boolean
		Dim nIndex, nMaxBumpCount As Integer

		Dim nBearAvgRange, nBullAvgRange As Integer
		Dim fPoint2Breaks As Single

		Dim fMax, fMin As Single
		Dim afMin() As Single
		Dim afMax() As Single

		Dim afCCI() As Single

		Dim fHTLBValue As Single

		Dim afBullBumpHeight() As Single
		Dim anBullBumpDate() As Integer
		Dim afBearBumpHeight() As Single
		Dim anBearBumpDate() As Integer

		ReDim afMax(nEndRec)
		ReDim afMin(nEndRec)
		' Slots 1 to 2n+1 hold pivots, newest first. Slot 0 is never written, and unfilled slots
		' read as height 0 and date 0.
		ReDim afBullBumpHeight(nBumpCount * 2 + 1)
		ReDim anBullBumpDate(nBumpCount * 2 + 1)
		ReDim afBearBumpHeight(nBumpCount * 2 + 1)
		ReDim anBearBumpDate(nBumpCount * 2 + 1)

		nNumRec = nEndRec - nStartRec + 1
		nStartCalcRec = nStartRec + 2 * nCCIPeriods
		' Warm-up covers two CCI periods past the start; a shorter range produces nothing.
		If nStartCalcRec >= nEndRec Then Exit Sub

		If oIndicators.indCCI(nStartRec, nNumRec, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, nCCIPeriods, afCCI) = False Then Exit Sub

		For i = 0 To nStartCalcRec - 1

			afCCI(i) = 0.0#

		Next

		For i = 0 To nEndRec

			afMin(i) = 300.0
			afMax(i) = -300.0

		Next

		If afCCI(nStartCalcRec) > afCCI(nStartCalcRec - 1) Then

			nIndex = 1

			' Seed a synthetic low 30 under the previous bar, or in the Else branch a high 30
			' above it. Its date is not after nStartCalcRec, so the counting step ignores it.
			anBearBumpDate(1) = nStartCalcRec - 1
			afBearBumpHeight(1) = afCCI(nStartCalcRec - 1) - 30.0

			fPoint2Breaks = afCCI(nStartCalcRec)
			nPoint2Breaks = nStartCalcRec

		Else            'high pivots on line

			nIndex = -1

			anBullBumpDate(1) = nStartCalcRec - 1
			afBullBumpHeight(1) = afCCI(nStartCalcRec - 1) + 30.0

			fPoint2Breaks = afCCI(nStartCalcRec)
			nPoint2Breaks = nStartCalcRec

		End If

		For nTrueRange = nStartCalcRec To nEndRec

			bTL = False
			bBL = False

			' A buy is tested only on a rising bar above the latest high while armed by a new low
			' since the last buy. Falling bars below the latest low go to the mirrored sell
			' branch.
			If afCCI(nTrueRange) > afCCI(nTrueRange - 1) And afCCI(nTrueRange) > afBullBumpHeight(1) And bTLTrigger Then

				fMax = afBullBumpHeight(1)
				nMaxBumpCount = nBumpCount * 2 + 1

				' Walk older highs until one exceeds the current CCI. fMax is the highest high
				' passed, and nMaxBumpCount is where the walk stopped, or 2n+1 if no high is higher.
				For nJ = 2 To nBumpCount * 2

					If afCCI(nTrueRange) < afBullBumpHeight(nJ) Then

						nMaxBumpCount = nJ
						Exit For

					Else

						fMax = Max(fMax, afBullBumpHeight(nJ))

					End If

				Next

				' Count the highs up to the one before the stop that lie within Cushion of fMax. A
				' high counts only when the low in slot nJ+1 is dated after nStartCalcRec.
				nBullAvgRange = 0

				If nMaxBumpCount > 1 Then

					For nJ = 1 To Min(nBumpCount * 2, nMaxBumpCount - 1)

						If afBullBumpHeight(nJ) >= fMax - fCushion And anBearBumpDate(nJ + 1) > nStartCalcRec Then

							nBullAvgRange = nBullAvgRange + 1

						End If

					Next

				End If

				' The line sits half a cushion under fMax. Example with n 2 and Cushion 10: highs
				' 30, 35, 80 newest first, with CCI rising from 33 to 38, stop the walk at slot 3
				' with fMax 35 and a count of 2 (given dated lows). The line is then at 30, inside
				' the default 50 band, and a buy fires because CCI crossed 35 on this bar.
				fHTLBValue = (2.0 * fMax - fCushion) / 2.0
				bTL = nBullAvgRange >= nBumpCount And afCCI(nTrueRange) > fMax And fMax > afCCI(nTrueRange - 1) And bTLTrigger
				bTL = bTL And fHTLBValue < fInnerThreshold And fHTLBValue > -fInnerThreshold

			ElseIf afCCI(nTrueRange) < afCCI(nTrueRange - 1) And afCCI(nTrueRange) < afBearBumpHeight(1) And bBLTrigger Then

				' Mirror: walk the lows until one is below CCI and keep the lowest passed. Then
				' count the lows within Cushion above it; the line sits half a cushion above fMin.
				fMin = afBearBumpHeight(1)

				nMaxBumpCount = nBumpCount * 2 + 1

				For nJ = 2 To nBumpCount * 2

					If afCCI(nTrueRange) > afBearBumpHeight(nJ) Then

						nMaxBumpCount = nJ
						Exit For

					Else

						fMin = Min(fMin, afBearBumpHeight(nJ))

					End If

				Next

				nBearAvgRange = 0

				If nMaxBumpCount > 1 Then

					For nJ = 1 To Min(nBumpCount * 2, nMaxBumpCount - 1)

						If afBearBumpHeight(nJ) <= fMin + fCushion And anBullBumpDate(nJ + 1) > nStartCalcRec Then

							nBearAvgRange = nBearAvgRange + 1

						End If

					Next

				End If

				fHTLBValue = (2.0 * fMin + fCushion) / 2.0
				bBL = nBearAvgRange >= nBumpCount And afCCI(nTrueRange) < fMin And fMin < afCCI(nTrueRange - 1) And bBLTrigger
				bBL = bBL And fHTLBValue < fInnerThreshold And fHTLBValue > -fInnerThreshold

			End If

			' At most one signal per bar. Firing disarms its trigger until the tracker makes a new
			' low (for buys) or a new high (for sells).
			If bTL Then

				bTLTrigger = False

				Call oSignals.AddSignal(enuSignals.BUY, nTrueRange)

				If bPlot = True Then

					Call oSignals.AddSignalToPlot(enuSignals.BUY, nTrueRange, afCCI(nTrueRange) - 20.0, enuPCDChartZone.BELOW_CHART)
					' Draw the line from the oldest high the walk passed to the signal bar.
					Call oPlot.PlotFullLine(anBullBumpDate(nMaxBumpCount - 1), fHTLBValue, nTrueRange, fHTLBValue, anColor(1), anStyle(1), anWidth(1), afMax, afMin)

				End If

			ElseIf bBL Then

				bBLTrigger = False

				Call oSignals.AddSignal(enuSignals.SELL, nTrueRange)

				If bPlot = True Then

					Call oSignals.AddSignalToPlot(enuSignals.SELL, nTrueRange, afCCI(nTrueRange) + 20.0, enuPCDChartZone.BELOW_CHART)
					Call oPlot.PlotFullLine(anBearBumpDate(nMaxBumpCount - 1), fHTLBValue, nTrueRange, fHTLBValue, anColor(2), anStyle(2), anWidth(2), afMax, afMin)

				End If

			End If

			' In an uptrend, new highs extend the running high and arm sells. A fall of more than
			' Pivot Sensitivity below it pushes that high into the history, dropping the oldest,
			' and starts tracking a low.
			If nIndex > 0 Then

				'current is a resistance

				If afCCI(nTrueRange) > fPoint2Breaks Then      'may have new high

					fPoint2Breaks = afCCI(nTrueRange)
					nPoint2Breaks = nTrueRange
					bBLTrigger = True           'activate short trigger breaking support

				ElseIf afCCI(nTrueRange) < fPoint2Breaks - nPivotSense Then       'new low pivot, lock old high

					' Shift from the oldest slot down so each entry moves one place older before
					' slot 1 is overwritten.
					For nJ = nBumpCount * 2 + 1 To 1 Step -1

						afBullBumpHeight(nJ) = afBullBumpHeight(nJ - 1)
						anBullBumpDate(nJ) = anBullBumpDate(nJ - 1)

					Next

					afBullBumpHeight(1) = fPoint2Breaks
					anBullBumpDate(1) = nPoint2Breaks

					fPoint2Breaks = afCCI(nTrueRange)
					nPoint2Breaks = nTrueRange

					nIndex = -1             'new min

				End If

			ElseIf nIndex < 0 Then        'current is a support

				If afCCI(nTrueRange) < fPoint2Breaks Then             'may have new low

					fPoint2Breaks = afCCI(nTrueRange)
					nPoint2Breaks = nTrueRange
					bTLTrigger = True              'activate long trigger breaking resistance

				ElseIf afCCI(nTrueRange) > fPoint2Breaks + nPivotSense Then       'new high pivot, lock old low

					For nJ = nBumpCount * 2 + 1 To 1 Step -1

						afBearBumpHeight(nJ) = afBearBumpHeight(nJ - 1)
						anBearBumpDate(nJ) = anBearBumpDate(nJ - 1)

					Next

					afBearBumpHeight(1) = fPoint2Breaks
					anBearBumpDate(1) = nPoint2Breaks

					fPoint2Breaks = afCCI(nTrueRange)
					nPoint2Breaks = nTrueRange

					nIndex = 1              'new high pivot

				End If

			End If

		Next

		If bPlot Then

			' Clamp to +/-300 for display only, after every signal is decided.
			For i = 0 To nEndRec

				If afCCI(i) > 300.0 Then

					afCCI(i) = 300.0

				Else

					If afCCI(i) < -300.0 Then

						afCCI(i) = -300.0

					End If

				End If

			Next

			Call oPlot.PlotFullScaleAuto(afMax, afMin)
			Call oPlot.PlotFullIndicator(nStartCalcRec, oDP.NumRec - 1, afCCI, anColor(0), anStyle(0), anWidth(0), afMax, afMin)

		End If

	End Sub

End Class
