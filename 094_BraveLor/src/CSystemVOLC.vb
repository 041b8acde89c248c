' Detects volume climaxes and turns them into reversal signals. A climax is a bar whose volume
' rises, relative to its moving average, by more than a set fraction while the close moves. It
' must be followed by a sharp volume drop with the close reversing, and then by a number of
' further bars that confirm the reversal. RunSignals turns the percent parameter into a fraction
' and averages volume over the chosen period. GenerateSignalsVOLC then scans closes and volumes,
' adds signals in the volume zone and, when plotting, draws marker lines. Afterwards RunSignals
' draws the signals on the volume chart.
Imports System.Drawing
Imports CallaRo

Public Class CSystemVOLC
	Inherits CSystemBase
	Public Sub New()
		Const cDESCRIPTION As String = _
			"A Volume Climax occurs when volume increases with the trend, " & _
				"then reverses, also coincident with the trend.  " & _
				"The VOL-C system generates a buy signal when a climax " & _
				"coincides with the end of a downtrend, and generates " & _
				"a sell signal at the end of an uptrend."


		Const cNUM_LINES As Short = 1
		Dim acLineColor() As Color = {Color.Cyan}
		Dim aenLineStyle(cNUM_LINES - 1) As enuLineStyle

		Const cNUM_PARAMS As Short = 3
		' The three parameters become the climax fraction (percent / 100), the number of
		' confirming bars (Delay) and the volume average length.
		Dim acParamNames() As String = {"Percent Volume Change", "Delay", _
				"Volume Average Period"}
		Dim aenParamTypes() As enuParamType = _
				{enuParamType.Numeric, enuParamType.Numeric, _
				enuParamType.Integer}

		' Parameter default values, min values, and max values.
		Dim afParamDefaults() As Single = {15, 1, 7}
		Dim afMinDefaults() As Single = {5, 0, 3}
		Dim afMaxDefaults() As Single = {20, 3, 9}
		Dim afStepDefaults() As Single = {5, 1, 2}
		Dim abOptimize() As Boolean = {True, True, False}
		Dim afDisplayMin() As Single = {1, 0, 3}
		Dim afDisplayMax() As Single = {100, 5, 100}

		' Initialize this system
		InitializeSystem(enuSystemClass.Volume)
		InitializeDescription("Volume Climax", "VOL-C", cDESCRIPTION)
		InitializeDisplaySettings(cNUM_LINES, Nothing, acLineColor, aenLineStyle)
		InitializeParameters(cNUM_PARAMS, acParamNames, aenParamTypes, _
				afParamDefaults)
		InitializeParameterDisplaySettings(afDisplayMin, afDisplayMax)
		InitializeOptimization(afMinDefaults, afMaxDefaults, afStepDefaults, _
				abOptimize)
	End Sub

	''' <summary>
	''' Warm-up is Delay plus the averaging period, which is 12 bars at the maxima 3 and 9.
	''' </summary>
	Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

		Return CInt(afMaxParm(1)) + CInt(afMaxParm(2))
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

		Dim fTol As Single
		Dim afAverage() As Single

		' For example, 15 becomes 0.15, so volume must change by more than 15% of its average.
		fTol = mafParamValue(0) / 100
		Dim lCSB As Integer = mafParamValue(1)
		Dim lVM1 As Integer = mafParamValue(2)

		Dim lNumRecs As Integer = lEndRec - lStartRec + 1
		' There must be more records than the average length plus Delay; with 7 and 1, that means
		' at least 9.
		If lNumRecs <= 0 Or lNumRecs <= lVM1 + lCSB Then Exit Sub

		If Not oIndicators.indSimpleMovAvg(lStartRec, lNumRecs, oDP.ArrVolume, lVM1,
				afAverage) Then
			Exit Sub
		End If

		GenerateSignalsVOLC(lVM1, lCSB, fTol, lStartRec, lEndRec, oDP.ArrClose,
				oDP.ArrVolume, afAverage, oSignals, oPlot, bPlot,
				manLineColor, manLineStyle, manLineWidth)

		If bPlot Then
			' Only the plotting path draws here, since CreateSignals passes Nothing for oPlot.
			oPlot.PlotVolumeSignals(oSignals)

		End If
	End Sub

	'-----------------------------------------------------------------
	' NAME:	GenerateSignalsVOLC()
	' DESC:	Volume Climax system
	'-----------------------------------------------------------------
	Private Shared Sub GenerateSignalsVOLC(lVM1 As Integer, lCSB As Integer,
			fTol As Single, lStartRec As Integer, lEndRec As Integer,
			afClose() As Single, afVolume() As Single, afAverage() As Single,
			oSignals As CSignalsBase, oPlot As CSystemPlotBase, bPlot As Boolean,
			anLineColor() As Integer, aenLineStyle() As enuLineStyle, anLineWidth() As Short)

		Dim lUpTrending As Integer
		Dim lDwnTrending As Integer
		Dim lTrendDir As Integer
		Dim lCount As Integer
		Dim fHighestVol As Single

		' The scan starts once the average exists and stops Delay + 1 bars before the end, leaving
		' room for the reversal and confirming bars. With an average of 1000 and a fraction of
		' 0.15, a volume rise from 900 to 1100 gives 0.2 and counts as a climax.
		For x As Integer = lStartRec + lVM1 To lEndRec - lCSB - 1
			'climax occurred
			If (afVolume(x) - afVolume(x - 1)) / afAverage(x) > fTol Then

				'if price was moving up in n-bar trend, then price should be
				'	moving down in the n bars
				lUpTrending = -(afClose(x) - afClose(x - 1) > 0)
				' Negating a Boolean gives 1 for True, because True converts to -1. lTrendDir is
				' therefore 1 after a rising close, -1 after a falling one and 0 when unchanged,
				' and 0 skips the climax.
				lDwnTrending = -(afClose(x) - afClose(x - 1) < 0)

				lTrendDir = lUpTrending - lDwnTrending

				If lTrendDir Then   'n-bar trend existed
					' Changes to x inside the body carry over to Next, so scanning resumes after
					' the bars this pattern examined.
					x += 1
					If x > lEndRec Then
						Exit Sub
					End If

					' The next bar must cut volume by more than the fraction of average and move
					' the close against lTrendDir; the product is negative only for an opposite
					' move.
					If (afVolume(x) - afVolume(x - 1)) / afAverage(x) < -fTol Then
						If (afClose(x) - afClose(x - 1)) * lTrendDir < 0 Then
							x += 1
							lCount = 0
							If x <= lEndRec Then
								' This counts up to Delay further bars on which volume keeps
								' falling and the close keeps moving against the trend. It stops
								' at the first bar that fails or at the end of the data.
								Do While lCount < lCSB AndAlso
										afVolume(x) < afVolume(x - 1) AndAlso
										(afClose(x) - afClose(x - 1)) * lTrendDir < 0

									x += 1
									lCount += 1
									If x > lEndRec Then
										Exit Do
									End If
								Loop
							End If

							' Only a full run of Delay bars signals, placed at the last confirming
							' bar x - 1. With Delay 1 and a climax at bar c, the reversal is c +
							' 1, the confirming bar is c + 2 and the signal lands on c + 2. With
							' Delay 0 it lands on the reversal bar.
							If lCount = lCSB Then
								' A prior rise yields a sell and a prior fall a buy; either marker
								' is placed at the average volume.
								If lTrendDir = 1 Then
									oSignals.AddSignalToPlot(enuSignals.Sell, x - 1,
											afAverage(x - 1), enuPCDChartZone.Volume)

								Else
									oSignals.AddSignalToPlot(enuSignals.Buy, x - 1,
											afAverage(x - 1), enuPCDChartZone.Volume)

								End If

								If bPlot Then
									' x - 3 - lCount is the bar before the climax and x - 2 -
									' lCount is the climax bar. Two segments run from the bar
									' before up to the climax volume and back to the last
									' confirming bar, with both outer ends at the higher of those
									' two outer volumes.
									fHighestVol = afVolume(x - 3 - lCount)
									If fHighestVol < afVolume(x - 1) Then
										fHighestVol = afVolume(x - 1)
									End If
									oPlot.PlotVolumeLine(x - 3 - lCount, fHighestVol, _
											x - 2 - lCount, afVolume(x - 2 - lCount), _
											anLineColor(0), aenLineStyle(0), anLineWidth(0))
									oPlot.PlotVolumeLine(x - 2 - lCount, afVolume(x - 2 - lCount), _
											x - 1, fHighestVol, _
											anLineColor(0), aenLineStyle(0), anLineWidth(0))
								End If
							End If
						End If
					End If
				End If
			End If
		Next x
	End Sub
End Class
