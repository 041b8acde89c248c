' Combines a volume accumulation series with price bands built from a moving average of closes
' plus and minus a multiple of their standard deviation. A buy needs the series to cross above
' zero on a bar whose high-low range straddles the lower band. A sell needs a cross below zero on
' a bar straddling the upper band. RunSignals computes the series, the average and the deviation,
' then GenerateSignalsVAPTB2 builds both bands in arrays it allocates itself and scans for
' signals. When plotting, the average and bands go on the price chart and the series goes in the
' lower pane.
Imports System.Drawing
Imports CallaRo

Public Class CSystemVAPTB2
	Inherits CSystemBase

	Public Sub New()

		Const cDESCRIPTION As String = _
			"For sell signals, the indicator must be negative and decreasing."

		Const cNUM_LINES As Short = 4
		Dim acLineColor() As Color = {Color.DarkGray, Color.Green, Color.Green, _
				Color.DarkGray}
		Dim aenLineStyle(cNUM_LINES - 1) As enuLineStyle

		Const cNUM_PARAMS As Short = 3
		' Periods sizes the average and the deviation, Percent is the band multiplier, and VAP
		' Periods sizes the volume accumulation.
		Dim acParamNames() As String = {"Periods", "Percent", "VAP Periods"}
		Dim aenParamTypes() As enuParamType = _
				{enuParamType.Integer, enuParamType.Numeric, _
				enuParamType.Integer}

		' Parameter default values, min values, and max values.
		Dim afParamDefaults() As Single = {13, 3, 13}
		Dim afMinDefaults() As Single = {5, 2, 5}
		Dim afMaxDefaults() As Single = {21, 4, 21}
		Dim afStepDefaults() As Single = {4, 1, 4}
		Dim abOptimize() As Boolean = {True, False, True}
		Dim afDisplayMin() As Single = {3, 2, 3}
		Dim afDisplayMax() As Single = {100, 5, 100}

		' Initialize this system
		InitializeSystem(enuSystemClass.VolumeBO)
		InitializeDescription("VA Percent with Band Crossover", "VAP-C", _
				cDESCRIPTION)
		InitializeDisplaySettings(cNUM_LINES, Nothing, acLineColor, aenLineStyle)
		InitializeParameters(cNUM_PARAMS, acParamNames, aenParamTypes, _
				afParamDefaults)
		InitializeParameterDisplaySettings(afDisplayMin, afDisplayMax)
		InitializeOptimization(afMinDefaults, afMaxDefaults, afStepDefaults, _
				abOptimize)
	End Sub

	''' <summary>
	''' Warm-up is the larger of the two period maxima, which is 21 with the ranges set here.
	''' </summary>
	Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

		Return Math.Max(CInt(afMaxParm(0)), CInt(afMaxParm(2)))
	End Function

	Public Overrides Sub CreateSignals(lStartRec As Integer, lEndRec As Integer,
			oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase)

		RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
	End Sub

	Public Overrides Sub CreatePlot(oDP As CNSDPBase, oSignals As CSignalsBase,
			oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase)

		RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
	End Sub

	Private Sub RunSignals(lStartRec As Integer, lEndRec As Integer,
			oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase,
			oPlot As CSystemPlotBase, bPlot As Boolean)

		Dim lNumRecs As Integer
		Dim lStartIndex As Integer
		Dim lPeriods As Integer
		Dim fDeviations As Single
		Dim lDeviations As Integer
		Dim lCumulative As Integer
		Dim afMovAvg() As Single
		Dim afStdDev() As Single
		Dim afBandLower() As Single
		Dim afBandUpper() As Single
		Dim afVAPD2() As Single
		Dim fMin As Single
		Dim fMax As Single
		Dim afX(2) As Single
		Dim afXStrings(2) As String

		If lEndRec < lStartRec Then Exit Sub

		lPeriods = mafParamValue(0)
		' Percent stays a Single, so fractional multipliers are kept, while the VAP period is
		' converted to Integer.
		fDeviations = mafParamValue(1)
		lDeviations = mafParamValue(2)
		lCumulative = 1
		lNumRecs = lEndRec - lStartRec + 1
		' Both periods must be at least 1 and each smaller than the record count; 13 records with
		' Periods 13 return at once.
		If lNumRecs <= 0 Or lPeriods < 1 Or lNumRecs <= lPeriods Or _
				lNumRecs <= lDeviations Or lDeviations < 1 Then Exit Sub

		If Not oIndicators.indVolAccumulation(lStartRec, lNumRecs, _
				oDP.ArrOpen, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, oDP.ArrVolume, _
				lDeviations, lCumulative, afVAPD2) Then
			Exit Sub
		End If

		If Not oIndicators.indSimpleMovAvg(lStartRec, lNumRecs, oDP.ArrClose, _
				lPeriods, afMovAvg) Then
			Exit Sub
		End If

		If Not oIndicators.indStdDev(lStartRec, lNumRecs, oDP.ArrClose, _
				lPeriods, afStdDev) Then
			Exit Sub
		End If

		' Store averages and band lines in newly allocated arrays.
		GenerateSignalsVAPTB2(lPeriods, lStartRec, lEndRec, _
				fDeviations, afMovAvg, afStdDev, afBandUpper, afBandLower, _
				afVAPD2, oDP.ArrHigh, oDP.ArrLow, oSignals)

		If bPlot Then
			' fMin skips the series' leading start offset, while fMax spans the whole range.
			lStartIndex = GetStartIndex(afVAPD2)
			fMin = oIndicators.indMin(lStartRec + lStartIndex, lNumRecs - lStartIndex, _
					afVAPD2)
			fMax = oIndicators.indMax(lStartRec, lNumRecs, afVAPD2)
			If fMin = fMax Then
				fMin = fMin - 1
				fMax = fMax + 1
			End If

			afX(0) = 0
			afXStrings(0) = CStr(0)

			afX(1) = fMin
			afXStrings(1) = ""

			afX(2) = fMax
			afXStrings(2) = ""

			' Each line is drawn from its own start offset: colors 0 to 2 on the price chart, and
			' color 3 for the series in the lower pane.
			lStartIndex = GetStartIndex(afMovAvg)
			oPlot.PlotPriceIndicator(lStartRec + lStartIndex, lEndRec, _
					afMovAvg, manLineColor(0), manLineStyle(0), manLineWidth(0))

			lStartIndex = GetStartIndex(afBandUpper)
			oPlot.PlotPriceIndicator(lStartRec + lStartIndex, lEndRec, _
					afBandUpper, manLineColor(1), manLineStyle(1), manLineWidth(1))

			lStartIndex = GetStartIndex(afBandLower)
			oPlot.PlotPriceIndicator(lStartRec + lStartIndex, lEndRec, _
					afBandLower, manLineColor(2), manLineStyle(2), manLineWidth(2))

			oPlot.PlotFullScaleCustom(3, afX, afXStrings, afVAPD2, afVAPD2, True, _
					oPlot.Palette(enuPCDPalette.Standard))

			lStartIndex = GetStartIndex(afVAPD2)

			oPlot.PlotFullIndicator(lStartRec + lStartIndex, lEndRec, _
					afVAPD2, manLineColor(3), manLineStyle(3), manLineWidth(3), _
					afVAPD2, afVAPD2)

			oPlot.PlotFullSignals(oSignals, afVAPD2, afVAPD2)
		End If
	End Sub

	'-------------------------------------------------------------------------------
	' NAME:	GenerateSignalsVAPTB2
	' DESC:	Detect zero crossings of the volume accumulation indicator that
	'				coincide with a bar crossing the deviation bands.
	'-------------------------------------------------------------------------------
	Private Shared Sub GenerateSignalsVAPTB2(lPeriods As Integer, lStartRec As Integer,
			lEndRec As Integer, fDeviations As Single, afDest1() As Single,
			afDest2() As Single, ByRef afDest3() As Single, ByRef afDest4() As Single,
			afVAPDest() As Single, afHigh() As Single, afLow() As Single,
			oSignals As CSignalsBase)

		Dim x As Integer

		' afDest3 and afDest4 are ByRef because they are reallocated here. Without ByRef, the
		' caller's afBandUpper and afBandLower would stay unset for plotting. Both are sized to
		' lEndRec and indexed by absolute record.
		ReDim afDest3(lEndRec)
		ReDim afDest4(lEndRec)

		'Fill the early part of the two destination arrays.
		For x = lStartRec To lEndRec
			' Bars before lStartRec + lPeriods - 1 are set to Single.MinValue, the same marker the
			' band loop below writes when an input is missing.
			If Not (x < lStartRec + lPeriods - 1) Then Exit For
			afDest3(x) = Single.MinValue
			afDest4(x) = Single.MinValue
		Next x

		For x = lStartRec + lPeriods - 1 To lEndRec
			If afDest2(x) = Single.MinValue Or afDest1(x) = Single.MinValue Then
				afDest3(x) = Single.MinValue
				afDest4(x) = Single.MinValue
			Else
				' afDest3 is the upper band and afDest4 the lower: an average of 100, a deviation
				' of 2 and Percent 3 give 106 and 94.
				afDest3(x) = afDest1(x) + fDeviations * afDest2(x)
				afDest4(x) = afDest1(x) - fDeviations * afDest2(x)
			End If
		Next x

		' This leaves x at the first bar with a valid lower band, or at lEndRec + 1 when there is
		' none, in which case the scan below does nothing.
		For x = lStartRec + lPeriods - 1 To lEndRec
			If Not (x > lEndRec) Then
				'afDest4(x) CONTAINED A VALID VALUE => BREAK OUT OF LOOP
				If afDest4(x) <> Single.MinValue Then Exit For
			End If
		Next x

		Do While x <= lEndRec
			' BREAKOUT TO THE UPSIDE
			If (afVAPDest(x) > 0 AndAlso afVAPDest(x - 1) <= 0) AndAlso
					(afLow(x) < afDest4(x) AndAlso afHigh(x) > afDest4(x)) Then

				' For example, a buy fires when the series moves from -0.5 to 1.2 on a bar with
				' low 93 and high 95 around a lower band of 94. Each signal is passed to both
				' AddSignalToPlot and AddSignal.
				oSignals.AddSignalToPlot(enuSignals.Buy, x, afVAPDest(x), _
						enuPCDChartZone.LowerIndicator0)
				oSignals.AddSignal(enuSignals.Buy, x)

				' BREAKOUT TO THE DOWNSIDE
			ElseIf (afVAPDest(x) < 0 AndAlso afVAPDest(x - 1) >= 0) AndAlso
					(afLow(x) < afDest3(x) AndAlso afHigh(x) > afDest3(x)) Then

				' A sell mirrors this: the series moves from 0 or above to below zero while the
				' bar straddles the upper band.
				oSignals.AddSignalToPlot(enuSignals.Sell, x, _
						afVAPDest(x), enuPCDChartZone.LowerIndicator0)
				oSignals.AddSignal(enuSignals.Sell, x)
			End If
			x = x + 1
		Loop
	End Sub
End Class
