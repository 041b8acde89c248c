' Generates breakout signals from a volume accumulation series and can plot the series against
' fixed reference levels at -50, 0 and +50. A buy comes when the series rises above +50 after a
' long absence, and a sell when it falls below -50 after a long absence. The constructor registers
' two integer parameters: the indicator period and the Peak Periods gap that a breakout must
' follow. CreateSignals and CreatePlot both call RunSignals, which computes the indicator and
' passes it to the shared GenerateSignalsVAPB for the scan. Only when plotting does it build the
' scale ticks and plot bounds.
Imports System.Drawing
Imports CallaRo

Public Class CSystemVAPB
	Inherits CSystemBase
	''' <summary>
	''' This level is used both in the signal tests, as +50 and -50, and for the fixed reference
	''' bands and tick marks.
	''' </summary>
	Private Const BREAKOUT_LEVEL As Integer = 50

	Public Sub New()
		Const cDESCRIPTION As String = _
			"The VAP-B system generates a buy signal when the Volume " & _
				"Accumulation indicator makes a movement of historical " & _
				"significance.  A buy signal is generated when the " & _
				"indicator moves above 50 for the first time in many " & _
				"periods, and a sell signal is generated when the " & _
				"indicator moves below 50 for the first time in many periods."


		Const cNUM_LINES As Short = 1
		Dim acLineColor() As Color = {Color.DarkGray}
		Dim aenLineStyle(cNUM_LINES - 1) As enuLineStyle

		Const cNUM_PARAMS As Short = 2
		Dim acParamNames() As String = {"Periods", "Peak Periods"}
		Dim aenParamTypes() As enuParamType = _
				{enuParamType.Integer, enuParamType.Integer}

		' Parameter default values, min values, and max values.
		Dim afParamDefaults() As Single = {13, 100}
		Dim afMinDefaults() As Single = {5, 25}
		Dim afMaxDefaults() As Single = {13, 125}
		Dim afStepDefaults() As Single = {4, 25}
		Dim abOptimize() As Boolean = {True, True}
		Dim afDisplayMin() As Single = {3, 10}
		Dim afDisplayMax() As Single = {100, 150}

		' Initialize this system
		InitializeSystem(enuSystemClass.VolumeBO)
		InitializeDescription("Volume Accumulation Percent Breakout", "VAP-B", _
				cDESCRIPTION)
		InitializeDisplaySettings(cNUM_LINES, Nothing, acLineColor, aenLineStyle)
		InitializeParameters(cNUM_PARAMS, acParamNames, aenParamTypes, _
				afParamDefaults)
		InitializeParameterDisplaySettings(afDisplayMin, afDisplayMax)
		InitializeOptimization(afMinDefaults, afMaxDefaults, afStepDefaults, _
				abOptimize)
	End Sub

	''' <summary>
	''' Warm-up is the larger of the two maxima; with the optimization maxima 13 and 125 that is 125
	''' bars.
	''' </summary>
	Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

		Return Math.Max(CInt(afMaxParm(0)), CInt(afMaxParm(1)))
	End Function

	Public Overrides Sub CreateSignals(lStartRec As Integer, lEndRec As Integer,
			oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase)

		RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
	End Sub

	Public Overrides Sub CreatePlot(oDP As CNSDPBase, oSignals As CSignalsBase,
			oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase)

		' Plotting always recomputes over every record, from 0 to NumRec - 1.
		RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
	End Sub

	Private Sub RunSignals(lStartRec As Integer, lEndRec As Integer,
			oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase,
			oPlot As CSystemPlotBase, bPlot As Boolean)

		Dim lPeriods As Integer
		Dim lDays As Integer
		Dim lCumulative As Integer
		Dim afVAPB() As Single
		Dim lNumRecs As Integer
		Dim lIndex As Integer
		Dim fMin As Single
		Dim fMax As Single
		Dim afX() As Single
		Dim afLower() As Single
		Dim afUpper() As Single
		Dim afXStrings() As String

		lPeriods = mafParamValue(0)
		lDays = mafParamValue(1)
		lCumulative = 1

		lNumRecs = lEndRec - lStartRec + 1
		' Periods must be at least 1 and smaller than the record count; for example, Periods 13
		' with 13 records returns at once.
		If lNumRecs <= 0 Or lPeriods < 1 Or lNumRecs <= lPeriods Then Exit Sub

		' There are five tick slots: the fixed levels at indices 0 to 2 and the extended minimum
		' and maximum at 3 and 4.
		ReDim afXStrings(4)
		ReDim afX(4)

		If Not oIndicators.indVolAccumulation(lStartRec, lNumRecs, oDP.ArrOpen,
				oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, oDP.ArrVolume, lPeriods, _
				lCumulative, afVAPB) Then
			Exit Sub
		End If

		GenerateSignalsVAPB(lPeriods, lStartRec, lEndRec, lDays, afVAPB, oSignals)

		If bPlot Then
			' The band arrays are sized to lEndRec so they can be indexed by absolute record;
			' entries before lStartRec stay 0.
			ReDim afLower(lEndRec)
			ReDim afUpper(lEndRec)

			For lIndex = lStartRec To lEndRec
				afLower(lIndex) = -BREAKOUT_LEVEL
				afUpper(lIndex) = BREAKOUT_LEVEL
			Next

			' The returned arrays replace the constant bands. They are then passed as the lower
			' and upper bounds to the scale, indicator and signal plots.
			afLower = oIndicators.indMinArray(lStartRec + lPeriods, _
					lNumRecs - lPeriods, afLower, afVAPB)
			afUpper = oIndicators.indMaxArray(lStartRec + lPeriods, _
					lNumRecs - lPeriods, afUpper, afVAPB)

			' Minimum and maximum skip the first Periods bars of the range, matching where the
			' indicator line starts to be drawn.
			fMin = oIndicators.indMin(lStartRec + lPeriods, _
					lNumRecs - lPeriods, afVAPB)
			fMax = oIndicators.indMax(lStartRec + lPeriods, _
					lNumRecs - lPeriods, afVAPB)
			If fMin = fMax Then
				' Not allow Min = Max, or tick marks won't be created.
				fMin = fMin - 1
				fMax = fMax + 1
			End If

			' Load up fixed tick marks along the left axis.

			afX(0) = -BREAKOUT_LEVEL + 0
			afXStrings(0) = CStr(-BREAKOUT_LEVEL + 0)

			afX(1) = 0
			afXStrings(1) = CStr(0)

			afX(2) = BREAKOUT_LEVEL
			afXStrings(2) = CStr(BREAKOUT_LEVEL)

			' Also reflect Min and Max, unless Min/Max outside range of fixed
			' values.
			If fMin > afX(0) Then
				afX(3) = afX(0)
			Else
				afX(3) = fMin
			End If

			If fMax < afX(2) Then
				afX(4) = afX(2)
			Else
				afX(4) = fMax
			End If

			oPlot.PlotFullScaleCustom(5, afX, afXStrings, afLower, afUpper, True, _
					oPlot.Palette(enuPCDPalette.Standard))

			oPlot.PlotFullIndicator(lStartRec + lPeriods, lEndRec, afVAPB, _
					manLineColor(0), manLineStyle(0), manLineWidth(0), afLower, afUpper)

			oPlot.PlotFullSignals(oSignals, afLower, afUpper)
		End If
	End Sub

	'-------------------------------------------------------------------
	' NAME:	GenerateSignalsVAPB
	' DESC:	Volume Accumulation Percent B breakout
	'-------------------------------------------------------------------
	Private Shared Sub GenerateSignalsVAPB(lPeriods As Integer, lStartRec As Integer,
			lEndRec As Integer, lDays As Integer, ByRef afVAPB() As Single,
			oSignals As CSignalsBase)

		Dim x As Integer
		Dim lUpBars As Integer
		Dim lDownBars As Integer

		x = lStartRec + lPeriods
		' Both counters start at the first scanned index and rise by one per bar, so until the
		' first breakout each equals the absolute bar number. With lDays 100, a first move above
		' +50 at bar 80 gives no buy, but one at bar 120 does.
		lUpBars = x
		lDownBars = x

		Do While x <= lEndRec
			' Every bar above +50 resets the up counter, so a run of such bars yields at most one
			' buy, on its first bar. That buy comes only if the previous bar above +50 was more
			' than lDays bars earlier: after bar 200, bar 301 gives 101 > 100 and a buy, while bar
			' 300 gives 100 and none.
			If afVAPB(x) > BREAKOUT_LEVEL Then
				If lUpBars > lDays Then
					oSignals.AddSignalToPlot(enuSignals.Buy, x, afVAPB(x), _
							enuPCDChartZone.LowerIndicator0)
				End If
				lUpBars = 0
			ElseIf afVAPB(x) < -BREAKOUT_LEVEL Then
				' Sells mirror this with -50 and their own counter; a bar between the two levels
				' resets neither counter.
				If lDownBars > lDays Then
					oSignals.AddSignalToPlot(enuSignals.Sell, x, afVAPB(x), _
							enuPCDChartZone.LowerIndicator0)
				End If
				lDownBars = 0
			End If
			' Both counters advance on every bar, including one just reset to 0, so that counter
			' reads 1 on the next bar.
			lUpBars += 1
			lDownBars += 1
			x += 1
		Loop
	End Sub
End Class
