' Generates buy and sell signals from a CCI swing pattern and, when plotting, draws the CCI with
' the swing legs behind each signal. CreatePlot runs the shared RunSignals over every record with
' drawing on. CreateSignals runs it over a caller-given range with drawing off. RunSignals tracks
' alternating CCI peaks and troughs, each confirmed by a pivot-sensitivity reversal, and keeps the
' last three of each. Each bar is tested against those pivots before the tracker updates.
Imports System.Drawing
Imports System.Math
Imports CallaRo

Public Class CSystemWCIRD
	Inherits CSystemBase

	'------------------------------------------------------------------------
	Sub New()

		Const csDESCRIPTION = "The RD system generates signals( long) when the CCI makes two consecutively lower bumps. "

		Dim asDISPLAY_NAME() As String = {"CCI", "Bullish RD", "Bearish RD"}
		Dim acolor() As Color = {Color.Black, Color.Green, Color.Red}
		Dim astyle(2) As enuLineStyle
		Dim awidth() As Short = {1, 1, 1}

		' RunSignals takes these by index in this exact order. CreatePlot and CreateSignals pass
		' indices 2 and 3 through CInt, so Exit Magnitude and Inner Threshold are rounded to whole
		' numbers before use.
		Dim asPARAM_NAMES() As String = {"CCI Periods", "Pivot Sensitivity", "Exit Magnitude", "Inner Threshold", "Origin Threshold", "Lookback"}
		Dim anPARAM_TYPES() As enuParamType = {enuParamType.FLOAT, enuParamType.INT, enuParamType.FLOAT, enuParamType.FLOAT, enuParamType.FLOAT, enuParamType.FLOAT}
		Dim afDefaults() As Single = {14, 30, 10, 50, 120, 15}

		Dim afDISPLAY_INC() As Single = {2, 10, 2, 0, 1, 5}
		Dim afDISPLAY_MAX() As Single = {100, 300, 100, 100, 300, 30}

		Dim afDefaultStart() As Single = {2, 2, 2, 2, 2, 2}
		Dim afDefaultMax() As Single = {100, 300, 100, 100, 300, 30}
		Dim afDefaultIncrement() As Single = {1, 1, 1, 1, 1, 1}
		Dim abDefaultOptFlag(5) As Boolean

		InitializeSystem(enuSystemClass.PATTERN)
		InitializeDescription("Woodies RD", "WCI-RD", csDESCRIPTION)
		InitializeDisplaySettings(3, asDISPLAY_NAME, acolor, astyle, awidth)
		InitializeParameters(6, asPARAM_NAMES, anPARAM_TYPES, afDefaults)
		InitializeParameterDisplaySettings(afDISPLAY_INC, afDISPLAY_MAX)
		InitializeOptimization(afDefaultStart, afDefaultMax, afDefaultIncrement, abDefaultOptFlag)

	End Sub

	'------------------------------------------------------------------------
	Public Overrides Sub CreatePlot(oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase)

		RunSignals(0, oDP.NumRec - 1, CInt(ParameterValue(0)), CInt(ParameterValue(1)), CInt(ParameterValue(2)), CInt(ParameterValue(3)), oDP, ParameterValue(4), CInt(ParameterValue(5)), oSignals, oIndicators, oPlot, True, manLineColor, manLineStyle, manLineWidth)

	End Sub

	'------------------------------------------------------------------------
	Public Overrides Sub CreateSignals(nStartRec As Integer, nEndRec As Integer, oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase)

		RunSignals(nStartRec, nEndRec, CInt(ParameterValue(0)), CInt(ParameterValue(1)), CInt(ParameterValue(2)), CInt(ParameterValue(3)), oDP, ParameterValue(4), CInt(ParameterValue(5)), oSignals, oIndicators, Nothing, False, manLineColor, manLineStyle, manLineWidth)

	End Sub

	'------------------------------------------------------------------------
	Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer

		' Uses the first entry of afMaxParam, the CCI Periods slot, as the warm-up length.
		Return CInt(afMaxParam(0))

	End Function

	'------------------------------------------------------------------------
	Private Shared Sub RunSignals(nStartRec As Integer, nEndRec As Integer, nCCIPeriods As Integer, nPivotSense As Integer,
																	fExitMagnitude As Single, fInnerThreshold As Single, oDP As CNSDPBase, fOriginThreshold As Single,
																	nLookback As Integer, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase,
																	bPlot As Boolean, ByVal anColor() As Integer, ByVal anStyle() As enuLineStyle, ByVal anWidth() As Short)

		Dim nStartCalcRec, nNumRec, i, nPoint2Breaks, nInZone As Integer
		Dim bLongArmed, bBuy1, bBuy2, bShortArmed, bSell1, bSell2 As Boolean
		Dim nIndex As Integer

		Dim fInMidBrk As Single

		Dim afMin() As Single
		Dim afMax() As Single

		Dim afCCI() As Single

		' Sized to cover every record up to nEndRec and reset to -300 and 300 below. Every
		' PlotFullLine call receives these, and PlotFullScaleAuto gets them last.
		ReDim afMax(nEndRec)
		ReDim afMin(nEndRec)

		' Peaks start at -300 and troughs at 300, so until real pivots shift in, tests such as
		' fPeak2 > fOriginThreshold (120 by default) fail.
		Dim fPeak1 As Single = -300
		Dim fPeak2 As Single = -300
		Dim fPeak3 As Single = -300
		Dim fTrough1 As Single = 300
		Dim fTrough2 As Single = 300
		Dim fTrough3 As Single = 300
		Dim nPeak1 As Integer = 0
		Dim nPeak2 As Integer = 0
		Dim nPeak3 As Integer = 0
		Dim nTrough1 As Integer = 0
		Dim nTrough2 As Integer = 0
		Dim nTrough3 As Integer = 0

		nNumRec = nEndRec - nStartRec + 1
		' Two CCI periods past the start are warm-up: their CCI is zeroed below and no pivot or
		' signal is tested there. With 14 periods and nStartRec 0, testing starts at bar 28.
		nStartCalcRec = nStartRec + 2 * nCCIPeriods
		If nStartCalcRec >= nEndRec Then Exit Sub

		If oIndicators.indCCI(nStartRec, nNumRec, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, nCCIPeriods, afCCI) = False Then Exit Sub

		For i = 0 To nStartCalcRec - 1

			afCCI(i) = 0.0#

		Next

		For i = 0 To nEndRec

			afMin(i) = 300.0
			afMax(i) = -300.0

		Next

		'determine initial trend
		If afCCI(nStartCalcRec) > afCCI(nStartCalcRec - 1) Then          'bullish
			nIndex = 1

			' Seed a synthetic trough 30 under the previous bar so the first swing has an opposite
			' pivot, and start the running high at this bar.
			nTrough1 = nStartCalcRec - 1
			fTrough1 = afCCI(nStartCalcRec - 1) - 30.0

			fInMidBrk = afCCI(nStartCalcRec)
			nPoint2Breaks = nStartCalcRec
		Else            'high pivots on line
			nIndex = -1

			nPeak1 = nStartCalcRec - 1
			' Mirror case: a synthetic peak 30 above, with fInMidBrk tracking the running low.
			fPeak1 = afCCI(nStartCalcRec - 1) + 30.0

			fInMidBrk = afCCI(nStartCalcRec)
			nPoint2Breaks = nStartCalcRec
		End If

		' Signals use only pivots confirmed before this bar, because the tracker updates after the
		' tests. A reversal confirmed here first counts on the next bar.
		For nInZone = nStartCalcRec To nEndRec

			' Buy1 fires in an uptrend after the pivot sequence Peak2, Trough2, Peak1, Trough1. It
			' needs Trough1 below Trough2 with both inside the Inner Threshold band, and Peak2
			' above Origin Threshold within Lookback bars. CCI must be more than Exit Magnitude
			' above Trough1, with longs armed by a new low since the last buy.
			bBuy1 = nIndex = 1 And fTrough1 < fTrough2 And afCCI(nInZone) - fExitMagnitude > fTrough1 And fTrough1 > -fInnerThreshold And fTrough2 > -fInnerThreshold And bLongArmed And fPeak2 > fOriginThreshold And fTrough1 < fInnerThreshold And fTrough2 < fInnerThreshold And nInZone - nPeak2 < nLookback
			' Buy2 fires one step earlier, still in the downtrend: the unconfirmed running low
			' stands in for Trough1, and Trough1 for Trough2. With defaults, a rise of more than
			' 10 off the low signals before the 30-point Pivot Sensitivity confirms it.
			bBuy2 = nIndex = -1 And fInMidBrk < fTrough1 And afCCI(nInZone) - fExitMagnitude > fInMidBrk And fInMidBrk > -fInnerThreshold And fTrough1 > -fInnerThreshold And bLongArmed And fPeak2 > fOriginThreshold And fTrough1 < fInnerThreshold And fInMidBrk < fInnerThreshold And nInZone - nPeak2 < nLookback

			' Both buys also need CCI rising on this bar and Peak2 dated after the start bar.
			bBuy1 = bBuy1 And afCCI(nInZone) > afCCI(nInZone - 1) And nPeak2 > nStartCalcRec
			bBuy2 = bBuy2 And afCCI(nInZone) > afCCI(nInZone - 1) And nPeak2 > nStartCalcRec

			' Sells mirror the buys. The peaks must be rising inside the band, and Trough2 must
			' sit below minus Origin Threshold within Lookback bars. CCI must be more than Exit
			' Magnitude under the peak, with shorts armed.
			bSell1 = nIndex = -1 And fPeak1 > fPeak2 And afCCI(nInZone) + fExitMagnitude < fPeak1 And fPeak1 < fInnerThreshold And fPeak2 < fInnerThreshold And bShortArmed And fTrough2 < -fOriginThreshold And fPeak1 > -fInnerThreshold And fPeak2 > -fInnerThreshold And nInZone - nTrough2 < nLookback
			bSell2 = nIndex = 1 And fInMidBrk > fPeak1 And afCCI(nInZone) + fExitMagnitude < fInMidBrk And fInMidBrk < fInnerThreshold And fPeak1 < fInnerThreshold And bShortArmed And fTrough2 < -fOriginThreshold And fPeak1 > -fInnerThreshold And fInMidBrk > -fInnerThreshold And nInZone - nTrough2 < nLookback

			bSell1 = bSell1 And afCCI(nInZone) < afCCI(nInZone - 1) And nTrough2 > nStartCalcRec
			bSell2 = bSell2 And afCCI(nInZone) < afCCI(nInZone - 1) And nTrough2 > nStartCalcRec

			' The ElseIf chain allows at most one signal per bar, in the order Buy1, Buy2, Sell1,
			' Sell2. Each signal disarms its side until the tracker sets a fresh extreme.
			If bBuy1 = True Then

				bLongArmed = False

				Call oSignals.AddSignal(enuSignals.BUY, nInZone)

				If bPlot = True Then

					Call oSignals.AddSignalToPlot(enuSignals.BUY, nInZone, afCCI(nInZone) - 20.0, enuPCDChartZone.BELOW_CHART)
					' Draw the four legs from Peak2 through Trough2, Peak1 and Trough1 to the
					' signal bar.
					Call oPlot.PlotFullLine(nTrough1, fTrough1, nInZone, afCCI(nInZone), anColor(1), anStyle(1), anWidth(1), afMax, afMin)
					Call oPlot.PlotFullLine(nPeak1, fPeak1, nTrough1, fTrough1, anColor(1), anStyle(1), anWidth(1), afMax, afMin)
					Call oPlot.PlotFullLine(nTrough2, fTrough2, nPeak1, fPeak1, anColor(1), anStyle(1), anWidth(1), afMax, afMin)
					Call oPlot.PlotFullLine(nPeak2, fPeak2, nTrough2, fTrough2, anColor(1), anStyle(1), anWidth(1), afMax, afMin)

				End If

			ElseIf bBuy2 = True Then

				bLongArmed = False

				Call oSignals.AddSignal(enuSignals.BUY, nInZone)

				If bPlot = True Then

					Call oSignals.AddSignalToPlot(enuSignals.BUY, nInZone, afCCI(nInZone) - 20.0, enuPCDChartZone.BELOW_CHART)
					Call oPlot.PlotFullLine(nPoint2Breaks, fInMidBrk, nInZone, afCCI(nInZone), anColor(1), anStyle(1), anWidth(1), afMax, afMin)
					Call oPlot.PlotFullLine(nPeak1, fPeak1, nPoint2Breaks, fInMidBrk, anColor(1), anStyle(1), anWidth(1), afMax, afMin)
					Call oPlot.PlotFullLine(nTrough1, fTrough1, nPeak1, fPeak1, anColor(1), anStyle(1), anWidth(1), afMax, afMin)
					Call oPlot.PlotFullLine(nPeak2, fPeak2, nTrough1, fTrough1, anColor(1), anStyle(1), anWidth(1), afMax, afMin)

				End If

			ElseIf bSell1 = True Then

				bShortArmed = False
				Call oSignals.AddSignal(enuSignals.SELL, nInZone)

				If bPlot = True Then

					Call oSignals.AddSignalToPlot(enuSignals.SELL, nInZone, afCCI(nInZone) + 20.0, enuPCDChartZone.BELOW_CHART)
					Call oPlot.PlotFullLine(nPeak1, fPeak1, nInZone, afCCI(nInZone), anColor(2), anStyle(2), anWidth(2), afMax, afMin)
					Call oPlot.PlotFullLine(nTrough1, fTrough1, nPeak1, fPeak1, anColor(2), anStyle(2), anWidth(2), afMax, afMin)
					Call oPlot.PlotFullLine(nPeak2, fPeak2, nTrough1, fTrough1, anColor(2), anStyle(2), anWidth(2), afMax, afMin)
					Call oPlot.PlotFullLine(nTrough2, fTrough2, nPeak2, fPeak2, anColor(2), anStyle(2), anWidth(2), afMax, afMin)

				End If

			ElseIf bSell2 = True Then

				bShortArmed = False

				Call oSignals.AddSignal(enuSignals.SELL, nInZone)

				If bPlot = True Then

					Call oSignals.AddSignalToPlot(enuSignals.SELL, nInZone, afCCI(nInZone) + 20.0, enuPCDChartZone.BELOW_CHART)
					Call oPlot.PlotFullLine(nPoint2Breaks, fInMidBrk, nInZone, afCCI(nInZone), anColor(2), anStyle(2), anWidth(2), afMax, afMin)
					Call oPlot.PlotFullLine(nTrough1, fTrough1, nPoint2Breaks, fInMidBrk, anColor(2), anStyle(2), anWidth(2), afMax, afMin)
					Call oPlot.PlotFullLine(nPeak1, fPeak1, nTrough1, fTrough1, anColor(2), anStyle(2), anWidth(2), afMax, afMin)
					Call oPlot.PlotFullLine(nTrough2, fTrough2, nPeak1, fPeak1, anColor(2), anStyle(2), anWidth(2), afMax, afMin)

				End If

			End If

			' following is to buy as soon as possible the 2nd lower bump(right after bottomless bump)
			If nIndex > 0 Then      'current trend zone(if there is) is a uptrend

				' A new high moves the running extreme and arms shorts. A drop of more than Pivot
				' Sensitivity confirms that high as Peak1, ages the older peaks, and starts
				' tracking a low. Example: high 80, sensitivity 30, a reading of 49 confirms the
				' peak.
				If afCCI(nInZone) > fInMidBrk Then            'may have a new high zone

					fInMidBrk = afCCI(nInZone)
					nPoint2Breaks = nInZone
					bShortArmed = True

				ElseIf afCCI(nInZone) < fInMidBrk - nPivotSense Then         'to determine(probably) begin of a new trend zone(downtrend)

					fPeak3 = fPeak2
					fPeak2 = fPeak1
					fPeak1 = fInMidBrk

					nPeak3 = nPeak2
					nPeak2 = nPeak1
					nPeak1 = nPoint2Breaks

					nIndex = -1

					fInMidBrk = afCCI(nInZone)
					nPoint2Breaks = nInZone

				End If

			ElseIf nIndex < 0 Then        'current trendzone(if there is) is a downtrend

				' Mirror branch: new lows arm longs, and a rise more than Pivot Sensitivity above
				' the low confirms it as Trough1.
				If afCCI(nInZone) < fInMidBrk Then             'may have a new low

					fInMidBrk = afCCI(nInZone)
					nPoint2Breaks = nInZone
					bLongArmed = True

				ElseIf afCCI(nInZone) > fInMidBrk + nPivotSense Then        'end of a trend zone(downtrend), start of a new uptrend

					fTrough3 = fTrough2
					fTrough2 = fTrough1
					fTrough1 = fInMidBrk

					nTrough3 = nTrough2
					nTrough2 = nTrough1
					nTrough1 = nPoint2Breaks

					nIndex = 1              'new high pivot

					fInMidBrk = afCCI(nInZone)
					nPoint2Breaks = nInZone

				End If

			End If

		Next

		If bPlot Then

			' Clamp to +/-300 for display only; signals already used the raw values.
			For i = 0 To nEndRec

				If afCCI(i) > 300.0 Then

					afCCI(i) = 300.0

				Else

					If afCCI(i) < -300.0 Then

						afCCI(i) = -300.0

					End If

				End If

			Next

			' Scale from the extents gathered by the line plots, then draw signals and CCI from
			' the first tested bar.
			Call oPlot.PlotFullScaleAuto(afMax, afMin)
			Call oPlot.PlotFullSignals(oSignals, afMax, afMin)
			Call oPlot.PlotFullIndicator(nStartCalcRec, oDP.NumRec - 1, afCCI, anColor(0), anStyle(0), anWidth(0), afMax, afMin)

		End If

	End Sub

End Class
