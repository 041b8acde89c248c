' Finds divergences between closing price and a volume accumulation series, turns them into buy
' and sell signals, and can plot the series with its divergence lines. RunSignals computes the
' indicator and locates its turning points with a zigzag pass. It then hands the
' price-versus-indicator comparison, the signal creation and the divergence drawing to the
' inherited GenericDivergence. CreateSignals passes no plot object, while CreatePlot covers all
' records with plotting on. Three display lines are registered: the series, its pivot points and
' the divergence.
Imports CallaRo

Public Class CSystemVAPD2
	Inherits CSystemBase

	Public Sub New()

		Const cDESCRIPTION As String = _
			"The VAP-D system generates buy and sell signals when the Volume " & _
				"Accumulation indicator diverges from price.  A buy signal is " & _
				"generated when the price makes lower valleys while the indicator " & _
				"makes higher valleys, and a sell signal when the price makes " & _
				"higher peaks while the indicator makes lower peaks."

		Const cNUM_LINES As Short = 3
		Dim acLineColor() As Color = {Color.DarkGray, Color.DarkGray, Color.Cyan}
		Dim acLineNames() As String = {"VAP", "Pivot Points", "Divergence"}
		Dim aenLineStyle(cNUM_LINES - 1) As enuLineStyle

		Const cNUM_PARAMS As Short = 3
		Dim acParamNames() As String = {"Periods", "Indicator Slope", "Price Slope"}
		Dim aenParamTypes() As enuParamType = _
				{enuParamType.Integer, enuParamType.Slope, enuParamType.Slope}

		' Parameter default values, min values, and max values.
		Dim afParamDefaults() As Single = {13, 0, 0}
		Dim afMinDefaults() As Single = {5, 0, 0}
		Dim afMaxDefaults() As Single = {21, 1, 1}
		Dim afStepDefaults() As Single = {4, 1, 1}
		' The two slope parameters take only the values 0 and 1 and are excluded from
		' optimization, so only Periods is swept.
		Dim abOptimize() As Boolean = {True, False, False}

		' Initialize this system
		InitializeSystem(enuSystemClass.Divergence)
		InitializeDescription("Volume Accumulation Percent Divergence", "VAP-D", _
				cDESCRIPTION)
		InitializeDisplaySettings(cNUM_LINES, acLineNames, acLineColor, aenLineStyle)
		InitializeParameters(cNUM_PARAMS, acParamNames, aenParamTypes, _
				afParamDefaults)
		InitializeOptimization(afMinDefaults, afMaxDefaults, afStepDefaults, _
				abOptimize)
	End Sub

	''' <summary>
	''' Warm-up equals the largest Periods value, which is 21 at the optimization maximum.
	''' </summary>
	Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

		Return CInt(afMaxParm(0))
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
		Dim lPeriods As Integer
		Dim lDeviations As Integer
		Dim lPeriods2 As Integer
		Dim lCumulative As Integer
		Dim afVAPN() As Single
		Dim alLowK() As Integer
		Dim alHighK() As Integer
		Dim fThreshold As Single
		Dim lStartIndex As Integer
		Dim fMin As Single
		Dim fMax As Single
		Dim afX(2) As Single
		Dim afXStrings(2) As String

		' Negative or reversed ranges return without computing anything.
		If lEndRec < 0 Then Exit Sub
		If lStartRec < 0 Then Exit Sub
		If lStartRec > lEndRec Then Exit Sub

		lPeriods = mafParamValue(0)
		' The slope parameters are stored as Integer, so they reach GenericDivergence as whole
		' numbers.
		lDeviations = mafParamValue(1)
		lPeriods2 = mafParamValue(2)
		lCumulative = 1
		lNumRecs = lEndRec - lStartRec + 1

		' These defaults all assume autoscale charts.  If you change to a 
		' fixed scale chart, then set the various thresholds to 
		' represent the top and bottom percentage.
		fThreshold = 25

		If lNumRecs <= 0 Then
			Exit Sub
		End If

		' The indicator is computed from record 0 through lEndRec rather than from lStartRec. This
		' lets turning points before the requested range take part in the divergence search.
		If Not oIndicators.indVolAccumulation(0, lEndRec + 1, _
				oDP.ArrOpen, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, oDP.ArrVolume, _
				lPeriods, lCumulative, afVAPN) Then
			Exit Sub
		End If

		' The same series is given as both high and low input, with the fixed threshold of 25. The
		' resulting low and high integer arrays feed GenericDivergence.
		If Not oIndicators.indZigZagOld(0, lEndRec + 1, _
				afVAPN, afVAPN, fThreshold, alLowK, alHighK) Then
			Exit Sub
		End If

		' Closing prices are compared against the indicator, and the constant 1 and the line
		' setting arrays are passed through unchanged.
		GenericDivergence(lStartRec, lEndRec, lDeviations, lPeriods2, _
				alLowK, alHighK, oDP.ArrClose, afVAPN, bPlot, afVAPN, _
				afVAPN, manLineColor, manLineStyle, manLineWidth, 1, _
				oDP, oSignals, oPlot)

		If bPlot Then
			lStartIndex = GetStartIndex(afVAPN)

			fMin = oIndicators.indMin(lStartRec + lStartIndex, lNumRecs - lStartIndex, _
					afVAPN)
			fMax = oIndicators.indMax(lStartRec, lNumRecs, afVAPN)

			' The scale gets only two unlabelled ticks, at the series minimum and maximum, and no
			' zero tick.
			afX(0) = fMin
			afXStrings(0) = ""

			afX(1) = fMax
			afXStrings(1) = ""

			oPlot.PlotFullScaleCustom(2, afX, afXStrings, afVAPN, afVAPN, True, _
					oPlot.Palette(enuPCDPalette.Standard))

			oPlot.PlotFullIndicator(lStartRec + lStartIndex, lEndRec, _
					afVAPN, manLineColor(0), manLineStyle(0), manLineWidth(0), _
					afVAPN, afVAPN)

			oPlot.PlotFullSignals(oSignals, afVAPN, afVAPN)
		End If
	End Sub
End Class
