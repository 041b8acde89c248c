' Produces a per-bar trend flag from Heikin-Ashi style candles. The flag is +1 when the smoothed
' close is above the midpoint of the highest HA high and lowest HA low over the chosen periods, -1
' when it is at or below that midpoint, and 0 before the periods are reached. GetEntryFilterData
' does all the work and returns the one array as both long and short data. Plot calls it and draws
' the flags against a fixed band from -1 to 1. On weekly data the raw bars are used as they are,
' without conversion.
Option Strict On
Option Explicit On

Imports CallaRo.enuIndicatorType
Imports CallaRo.enuParamType
Imports CallaRo.enuLineStyle

Public Class CHATrend
	Inherits CallaRo.CIndicatorBase

	Public Sub New()

		Dim sDescription As String
		Dim asLineName() As String
		Dim alLineColor() As System.Drawing.Color
		Dim aeLineType() As CallaRo.enuLineStyle
		Dim alLineWidth() As Short

		Dim asParamName() As String
		Dim aeParamType() As CallaRo.enuParamType
		Dim afDefault() As Single
		Dim afMin() As Single
		Dim afMax() As Single
		Dim afOptMin() As Single
		Dim afOptMax() As Single
		Dim afOptStep() As Single

		Dim bOptimized() As Boolean
		Dim bNonOptimizableParameters() As Boolean

		sDescription = "Heiken Ashi Trend indicator"

		'lines
		ReDim asLineName(0)
		ReDim alLineColor(0)
		ReDim aeLineType(0)
		ReDim alLineWidth(0)

		asLineName(0) = "HA Trend"
		alLineColor(0) = System.Drawing.Color.Black

		aeLineType(0) = CallaRo.enuLineStyle.SolidLine
		alLineWidth(0) = 1

		'parameters
		ReDim asParamName(0)
		ReDim aeParamType(0)
		ReDim afDefault(0)
		ReDim afMin(0)
		ReDim afMax(0)
		ReDim afOptMin(0)
		ReDim afOptMax(0)
		ReDim afOptStep(0)
		ReDim bNonOptimizableParameters(0)

		asParamName(0) = "Periods"
		aeParamType(0) = CallaRo.enuParamType.Periods
		' The display range here is 2 to 36, while InitializeOptimization receives the separate 1
		' to 250 range with step 4 set on the next line.
		afDefault(0) = 14 : afMin(0) = 2 : afMax(0) = 36
		afOptMin(0) = 1 : afOptMax(0) = 250 : afOptStep(0) = 4
		bNonOptimizableParameters(0) = False

		'parameters optimization
		ReDim bOptimized(0)

		Me.SeparateArrays = False

		Me.InitializeIndicator(CallaRo.enuIndicatorType.TrendIndicator)
		Me.InitializeDescription("HA Trend", "HA Trend", sDescription)
		Me.InitializeDisplaySettings(asLineName.Length, asLineName, alLineColor, aeLineType, alLineWidth)
		Me.InitializeParameters(asParamName.Length, asParamName, aeParamType, afDefault)
		Me.InitializeParameterDisplaySettings(afMin, afMax, bNonOptimizableParameters)
		Me.InitializeOptimization(afOptMin, afOptMax, afOptStep, bOptimized)

	End Sub

	Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

		If Me.ParameterValue(0) < 1 Then
			sErrorDescription = "Invalid period"
			Return False
		End If

		Return True

	End Function

	Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotExBase, ByVal oSignals As CallaRo.CVoteLineBase)

		'NOTE: this plots purely this indicator on a seperate chart

		'for indicator (dots)
		Dim afPlot() As Single

		'for background
		Dim afLower() As Single
		Dim afUpper() As Single
		Dim i As Integer
		Dim bSep As Boolean

		'for plot
		ReDim afPlot(oDP.NumRec - 1)
		' The array allocated for afPlot is replaced by the one GetEntryFilterData hands back. The
		' two band arrays exist only to give the chart its fixed scale.
		ReDim afLower(oDP.NumRec - 1)
		ReDim afUpper(oDP.NumRec - 1)

		'get data entry filter data
		If Not GetEntryFilterData(oDP, oIndicators, afPlot, Nothing, bSep) Then Exit Sub

		'for background
		For i = 0 To oDP.NumRec - 1
			' The constant -1 and +1 bands match the only non-zero values the flag can take.
			afLower(i) = -1
			afUpper(i) = 1
		Next i

		'plot
		oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afPlot, Me.ArrLineColor(0), Me.ArrLineStyle(0), Me.ArrLineWidth(0), afLower, afUpper)
		oPlot.PlotFullScaleAuto(afLower, afUpper)

	End Sub

	Public Overrides Function GetEntryFilterData(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean 'for long / short adv

		' lRec is the last bar index. Every work array is sized to it, so indices line up with the
		' data provider's arrays.
		Dim lRec As Integer : lRec = oDP.NumRec - 1
		Dim afClose() As Single
		Dim afOpen() As Single
		Dim afHigh() As Single
		Dim afLow() As Single
		Dim lPeriods As Integer
		Dim i As Integer
		Dim afHAHigh() As Single
		Dim afHALow() As Single
		Dim afHAClose() As Single
		Dim fPrevHAOpen As Single
		Dim fPrevHAClose As Single
		Dim fHAClose As Single
		Dim fHAOpen As Single
		Dim aiColor() As Single
		Dim afMax() As Single
		Dim afMin() As Single
		Dim bWeekly As Boolean

		bWeekly = (oDP.Periodicity = CallaRo.enuPeriodicity.WeeklyPeriod)

		'initialize new arrays
		ReDim aiColor(lRec)
		ReDim afHAHigh(lRec)
		ReDim afHALow(lRec)
		ReDim afHAClose(lRec)

		'get data arrays
		afClose = oDP.ArrClose()
		afOpen = oDP.ArrOpen()
		afHigh = oDP.ArrHigh()
		afLow = oDP.ArrLow()

		'warmupperiod
		lPeriods = CInt(Me.ParameterValue(0))

		'weekly is already heinkin ashi for best looking candles, so skip all this and just use same values from dp
		If bWeekly Then

			' These assignments share the provider's arrays rather than copying them, so the range
			' and colour steps read the raw highs, lows and closes.
			afHAHigh = afHigh
			afHALow = afLow
			afHAClose = afClose

		Else

			'get HA data
			For i = 1 To lRec

				'get the current bar HA close and open
				fHAClose = (afClose(i) + afOpen(i) + afHigh(i) + afLow(i)) / 4
				' On the first pass both previous values are still 0, so they are seeded from the
				' prior raw bar's open and close.
				If fPrevHAOpen = 0 Then fPrevHAOpen = afOpen(i - 1)
				If fPrevHAClose = 0 Then fPrevHAClose = afClose(i - 1)
				' The HA open is the mean of the previous HA open and close. For example, a prior
				' HA open of 10 and HA close of 12 give 11.
				fHAOpen = (fPrevHAOpen + fPrevHAClose) / 2

				'highest high & lowest low
				afHAHigh(i) = Math.Max(afHigh(i), Math.Max(fHAOpen, fHAClose))
				afHALow(i) = Math.Min(afLow(i), Math.Min(fHAOpen, fHAClose))
				' Bar 0 is never visited by this loop, so its HA high, low and close stay 0
				' outside weekly mode.
				afHAClose(i) = fHAClose

				'pass previous values forward
				fPrevHAClose = fHAClose
				fPrevHAOpen = fHAOpen

			Next i

		End If


		'get HigestHigh
		If Not oIndicators.indHighestHigh(0, oDP.NumRec, afHAHigh, lPeriods, afMax) Then Return False

		'get LowestLow 
		If Not oIndicators.indLowestLow(0, oDP.NumRec, afHALow, lPeriods, afMin) Then Return False

		'get colors
		For i = lPeriods To lRec
			' Example: a highest value of 110 and a lowest of 90 give a midpoint of 100. An HA
			' close of 101 then yields 1, and a close of exactly 100 yields -1. Bars before
			' lPeriods keep the 0 from the ReDim.
			aiColor(i) = CInt(IIf(afHAClose(i) > (afMax(i) + afMin(i)) / 2, 1, -1))
		Next i

		'copy to data array for indicator data
		afLongIndicator = aiColor
		' Both outputs reference the same flag array.
		afShortIndicator = aiColor
		bSeperateArrays = False

		'done
		Return True

	End Function


End Class
