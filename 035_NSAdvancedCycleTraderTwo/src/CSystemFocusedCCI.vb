' Trades a focused CCI computed from highs, lows and closes by indFocusedCCI, using Min Periods,
' Max Periods and a Level parameter. CreateSignals works over a given record range and CreatePlot
' over every record, and both go through RunSignals. RunSignals computes the CCI, lets
' GenerateSignalsCCI add crossing signals to oSignals, and in plot mode draws the level bands, the
' CCI line and the signals. A fall through -Level yields Buy and a rise through +Level yields
' Sell.
Option Strict On
Option Explicit On 

Imports System.Drawing
Imports CallaRo


Public Class CSystemFocusedCCI
	Inherits CSystemBase


	''' <summary>
	''' Constructor
	''' </summary>
	Public Sub New()
		Const sDescription As String = "Crossings from above +100 to the downside " &
			"constitute a short and " &
			"crossings from below -100 to the upside constitute a long.  The period used for Adaptive CCI and " &
			"crossover levels can be optimized."
		Dim aoLineColor() As Color = {Color.Blue, Color.DarkOrange}
		Dim asDisplayBands() As String = {"Min Periods", "Max Periods", "Level"}
		Dim aeDisplayType() As enuParamType = {enuParamType.TypeWholeNumber, enuParamType.TypeWholeNumber, enuParamType.TypeRealNumber}
		' Passed to InitializeParameters as the starting values: 6, 50 and 100.
		Dim afMinParamValue() As Single = {6, 50, 100}
		Dim afMinOptValue() As Single = {2, 6, 0}
		Dim afMaxOptValue() As Single = {22, 100, 400}
		' With these bounds, Level would be tried from 0 to 400 in steps of 10, which is 41
		' values.
		Dim afStepOptValue() As Single = {4, 8, 10}
		Dim abMaximizeOptimization() As Boolean = {False, False, False}

		' Two style entries, one per line colour, left at the enumeration's default.
		Dim aiDisplayStyle(1) As enuLineStyle

		Call InitializeSystem(enuSystemClass.Directional)
		Call InitializeDescription("Focused Commodity Channel Index System", "FCCI", sDescription)
		Call InitializeDisplaySettings(2, Nothing, aoLineColor, aiDisplayStyle, Nothing)
		Call InitializeParameters(asDisplayBands.Length, asDisplayBands, aeDisplayType, afMinParamValue)
		Call InitializeParameterDisplaySettings(New Single() {1, 2, 0}, New Single() {100, 100, 300}, Nothing, Nothing, Nothing, Nothing)
		Call InitializeOptimization(afMinOptValue, afMaxOptValue, afStepOptValue, abMaximizeOptimization)
	End Sub

	''' <summary>
	''' text for the advisor
	''' </summary>
	Public Overrides ReadOnly Property AdvisorText() As String
		Get
			AdvisorText = "a Focused CCI Signal"
		End Get
	End Property

	''' <summary>
	''' Warmup period
	''' </summary>
	Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
		' Twice the largest Max Periods plus one; for example, 100 gives 201.
		Return CInt(afMaxParm(1)) * 2 + 1
	End Function

	''' <summary>
	''' check the validity of the system parameters
	''' </summary>
	Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

		If CInt(mafParamValue(0)) < 1 Then
			sErrorDescription = "Min Periods cannot be less than one (1)."
			Return False
		End If
		If CInt(mafParamValue(1)) < 2 Then
			sErrorDescription = "Max Periods cannot be less than two (2)."
			Return False
		End If
		' Compares the rounded values, so 5.6 and 6.4 both become 6 and fail.
		If Not (CInt(mafParamValue(0)) < CInt(mafParamValue(1))) Then
			sErrorDescription = "Max Periods must be greater than Min Periods."
			Return False
		End If
		Return True

	End Function

	''' <summary>
	''' create signals for profit sweeps
	''' </summary>
	Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
						ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
		' No plot object is needed here because bPlot is False.
		RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
	End Sub

	''' <summary>
	''' create plot output
	''' </summary>
	Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, _
					ByVal oSignals As CSignalsBase, _
					ByVal oIndicators As CIndicatorLibBase, _
					ByVal oPlot As CSystemPlotBase)

		RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
	End Sub


	Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
		ByVal oDP As CNSDPBase, _
		ByVal oSignals As CSignalsBase, _
		ByVal oIndicators As CIndicatorLibBase, _
		ByVal oPlot As CSystemPlotBase, _
		ByVal bPlot As Boolean)

		Dim oIndicatorLib As New CACT2IndicatorLib
		Dim lGoldMin As Integer
		Dim lGoldMax As Integer
		Dim lRecords As Integer
		Dim fLevel1 As Single
		Dim fLevel2 As Single
		Dim afBorders(3) As Single
		Dim asBorderString(3) As String
		Dim afCCI() As Single
		Dim lWarmupPeriod As Integer

		lGoldMin = CInt(mafParamValue(0))
		lGoldMax = CInt(mafParamValue(1))
		lRecords = lEndRec - lStartRec + 1
		' An empty or reversed range, or a negative start, returns before any signal is added.
		If lRecords <= 0 Then Exit Sub
		If lStartRec < 0 Then Exit Sub
		' The two levels mirror each other around zero; for example, Level 100 gives -100 and
		' +100.
		fLevel1 = -mafParamValue(2)
		fLevel2 = mafParamValue(2)
		' afCCI is then read at absolute record indexes lStartRec to lEndRec. On failure, nothing
		' is signalled or plotted.
		If oIndicatorLib.indFocusedCCI(lStartRec, lRecords, lGoldMin, lGoldMax, oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), afCCI) = False Then Exit Sub
		oIndicatorLib = Nothing
		' The returned value is the absolute index of the first valid CCI value, so with lStartRec
		' 0 from CreatePlot the line starts there.
		lWarmupPeriod = GenerateSignalsCCI(fLevel1, fLevel2, afCCI, oSignals, lStartRec, lEndRec)
		If bPlot Then
			afBorders(0) = fLevel1
			afBorders(1) = fLevel2
			' Labels are rounded to whole numbers; for example, a level of 99.6 shows as 100.
			asBorderString(0) = Math.Round(fLevel1).ToString()
			asBorderString(1) = Math.Round(fLevel2).ToString()
			afBorders(2) = 0.0
			asBorderString(2) = CStr(0)
			' Three borders are passed: -Level, +Level and zero.
			oPlot.PlotFullScaleCustom(3, afBorders, asBorderString, afCCI, afCCI, True, oPlot.Palette(enuPCDPalette.RSI))
			oPlot.PlotFullIndicator(lStartRec + lWarmupPeriod, lEndRec, afCCI, manLineColor(0), manLineStyle(0), manLineWidth(0), afCCI, afCCI)
			oPlot.PlotFullSignals(CType(oSignals, CSignalsExBase), afCCI, afCCI)
		End If

	End Sub

	''' <summary>
	''' Generate signals for CCI.
	''' A signal of the first kind when the data crosses below level1,
	''' a signal of the second kind when the data crosses above level2.
	''' </summary>
	Private Shared Function GenerateSignalsCCI(ByVal fLevel1 As Single, ByVal flevel2 As Single, ByRef afData() As Single, ByVal oSignals As CSignalsBase, ByVal lStartRec As Integer, ByVal lEndRec As Integer) As Integer

		Dim lCount As Integer
		Dim lWarmupPeriod As Integer = 0

		'find first good data index
		For lCount = lStartRec To lEndRec
			' Single.MinValue marks records with no value. If every record carries it, lCount ends
			' past lEndRec, the warm-up stays 0 and the crossing loop never runs.
			If afData(lCount) <> Single.MinValue Then
				Exit For
			End If
		Next lCount
		If lCount <= lEndRec Then
			lWarmupPeriod = lCount
			' Starting one past the first valid value keeps lCount - 1 on a valid record for the
			' first comparison.
			lCount += 1
		End If

		For lCount = lCount To lEndRec
			' Touching the level counts as being above it; for example, with level -100, a move
			' from -100 to -101 gives Buy.
			If afData(lCount - 1) >= fLevel1 AndAlso afData(lCount) < fLevel1 Then
				Call oSignals.AddSignalToPlot(enuSignals.Buy, lCount, fLevel1, enuPCDChartZone.Indicator)
			ElseIf afData(lCount - 1) <= flevel2 AndAlso afData(lCount) > flevel2 Then
				' Mirror case of the Buy test; for example, with level 100, a move from 98 to 103
				' or from 100 to 101 gives Sell.
				Call oSignals.AddSignalToPlot(enuSignals.Sell, lCount, flevel2, enuPCDChartZone.Indicator)
			End If
		Next lCount
		'Return signal added to plot
		Return lWarmupPeriod

	End Function

End Class
