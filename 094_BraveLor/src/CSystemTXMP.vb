' Generates buy and sell signals from a TRIX momentum series and, when asked, plots that series
' with its signals in the lower indicator pane. The constructor registers one integer Periods
' parameter on the base class, together with its default, optimization range and display range.
' CreateSignals and CreatePlot both call RunSignals. RunSignals reads the current period from
' mafParamValue, computes the indicator through the supplied library and scans it bar by bar. It
' draws only when the plot flag is set. Arrays are indexed by absolute record number, so lStartRec
' offsets every index.
Imports System.Drawing
Imports CallaRo
Public Class CSystemTXMP
	Inherits CSystemBase

	Public Sub New()

		Const cDESCRIPTION As String = _
			"The Triple-Smoothed Exponential Moving Average is derived " & _
				"by taking three successive moving averages (a moving average " & _
				"of a moving average of a moving average) of price.  " & _
				"The TRIX Momentum oscillator determines when TRIX is " & _
				"increasing and decreasing.  The TXM-P systems generates " & _
				"buy and sell signals when the momentum oscillator " & _
				"generates peaks and valleys above and below zero."

		Const cNUM_LINES As Short = 1
		Dim acLineColor() As Color = {Color.DarkGray}
		Dim aenLineStyle(cNUM_LINES - 1) As enuLineStyle

		Const cNUM_PARAMS As Short = 1
		Dim acParamNames() As String = {"Periods"}
		Dim aenParamTypes() As enuParamType = {enuParamType.Integer}

		' Parameter default values, min values, and max values.
		Dim afParamDefaults() As Single = {13}
		Dim afMinDefaults() As Single = {5}
		Dim afMaxDefaults() As Single = {21}
		Dim afStepDefaults() As Single = {4}
		Dim abOptimize() As Boolean = {True}
		Dim afDisplayMin() As Single = {3}
		Dim afDisplayMax() As Single = {100}

		' Initialize this system
		InitializeSystem(enuSystemClass.Momentum)
		InitializeDescription("Trix Momentum Peaks", "TXM-P", cDESCRIPTION)
		InitializeDisplaySettings(cNUM_LINES, Nothing, acLineColor, aenLineStyle)
		InitializeParameters(cNUM_PARAMS, acParamNames, aenParamTypes, _
				afParamDefaults)
		InitializeParameterDisplaySettings(afDisplayMin, afDisplayMax)
		InitializeOptimization(afMinDefaults, afMaxDefaults, afStepDefaults, _
				abOptimize)
	End Sub

	Public Overrides ReadOnly Property AdvisorText As String
		Get
			Return "a Trix-Momentum Peak"
		End Get
	End Property

	''' <summary>
	''' Warm-up is twice the largest Periods value tried, so the optimization maximum of 21 gives 42
	''' bars; the Single product is converted implicitly to Integer on return.
	''' </summary>
	Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

		Return afMaxParm(0) * 2
	End Function

	Public Overrides Sub CreateSignals(lStartRec As Integer, lEndRec As Integer,
			oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase)

		' Passing Nothing for the plot works because RunSignals touches oPlot only when bPlot is
		' True.
		RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
	End Sub

	''' <summary>
	''' Plotting reruns the whole data set, from record 0 to NumRec - 1, so the drawn signals cover
	''' every bar regardless of the range last given to CreateSignals.
	''' </summary>
	Public Overrides Sub CreatePlot(oDP As CNSDPBase, oSignals As CSignalsBase,
			oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase)

		RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
	End Sub

	Private Sub RunSignals(lStartRec As Integer, lEndRec As Integer,
			oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase,
			oPlot As CSystemPlotBase, bPlot As Boolean)

		Dim lPeriods As Integer
		Dim lNumRecs As Integer
		Dim lStartIndex As Integer
		Dim afDI() As Single
		Dim fMin As Single
		Dim fMax As Single
		Dim lEndIndex As Integer
		Dim fPrevValue As Single
		Dim lLastSig As Integer
		Dim bSignalGenerated As Boolean
		Dim afX(2) As Single
		Dim afXStrings(2) As String

		lPeriods = mafParamValue(0)

		lNumRecs = lEndRec - lStartRec + 1
		' At least Periods + 1 records are needed; with Periods 13, a range of 13 bars returns
		' without signals.
		If lNumRecs <= 0 Or lNumRecs <= lPeriods Then Exit Sub

		If Not oIndicators.indTrixMomentum(lStartRec, lNumRecs, oDP.ArrClose, _
				lPeriods, afDI) Then
			Exit Sub
		End If

		' The value just before the first scanned bar seeds the comparison, so bar lStartRec +
		' lPeriods is compared with its predecessor.
		fPrevValue = afDI(lStartRec + lPeriods - 1)
		' Starting at 1 blocks any buy until a sell has occurred, so the first signal produced is
		' always a sell.
		lLastSig = 1
		lEndIndex = lStartRec + lPeriods

		For x As Integer = lEndIndex To lEndRec
			' After a signal, the following bar is skipped outright, including the fPrevValue
			' update. The bar after that is therefore compared with the signal bar: a buy at bar
			' 40 means bar 41 is ignored and bar 42 is compared with bar 40.
			If bSignalGenerated Then
				bSignalGenerated = False
				GoTo GetNext
			End If

			'there was a valley and a new higher peak present
			If fPrevValue < 0 AndAlso afDI(x) > fPrevValue AndAlso
					fPrevValue <> Single.MinValue Then

				' A buy needs the previous value below zero and the current one higher. It is
				' added only if the last signal was a sell, so buys and sells alternate.
				If lLastSig <> 1 Then
					bSignalGenerated = True
					oSignals.AddSignalToPlot(enuSignals.Buy, x, afDI(x), _
							enuPCDChartZone.LowerIndicator0)
					lLastSig = 1
				End If

				'there was a peak and a new lower valley occurred
			ElseIf fPrevValue > 0 AndAlso afDI(x) < fPrevValue AndAlso _
					fPrevValue <> Single.MaxValue Then

				' A sell mirrors this: the previous value is above zero, the current one is lower
				' and the last signal was a buy.
				If lLastSig <> -1 Then
					bSignalGenerated = True
					oSignals.AddSignalToPlot(enuSignals.Sell, x, afDI(x), _
							enuPCDChartZone.LowerIndicator0)
					lLastSig = -1
				End If
			End If

			fPrevValue = afDI(x)
GetNext:
		Next x

		If bPlot Then
			lStartIndex = GetStartIndex(afDI)

			fMin = oIndicators.indMin(lStartRec + lStartIndex, _
					lNumRecs - lStartIndex, afDI)
			fMax = oIndicators.indMax(lStartRec, lNumRecs, afDI)
			' A flat series, for example every value 0, is widened to -1 and 1 so the scale's
			' minimum and maximum differ.
			If fMin = fMax Then
				fMin = fMin - 1
				fMax = fMax + 1
			End If

			' The scale gets three ticks: zero labelled "0" and unlabelled ticks at the minimum
			' and maximum. The indicator array doubles as both lower and upper bound in the plot
			' calls.
			afX(0) = 0
			afXStrings(0) = CStr(0)

			afX(1) = fMin
			afXStrings(1) = ""

			afX(2) = fMax
			afXStrings(2) = ""

			oPlot.PlotFullScaleCustom(3, afX, afXStrings, afDI, afDI, True, _
					oPlot.Palette(enuPCDPalette.Standard))

			oPlot.PlotFullIndicator(lStartRec + lStartIndex, lEndRec, afDI, _
					manLineColor(0), manLineStyle(0), manLineWidth(0), afDI, afDI)

			oPlot.PlotFullSignals(oSignals, afDI, afDI)
		End If
	End Sub

End Class
