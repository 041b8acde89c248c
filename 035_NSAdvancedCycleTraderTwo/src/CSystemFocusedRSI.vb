' Trades a focused RSI computed from closes by indFocusedRelStrengthIndex, using Min Periods, Max
' Periods and two levels. CreateSignals and CreatePlot both go through RunSignals, which needs
' more records than Max Periods, computes the RSI and passes it to GenerateSignalsRSI. That
' function overwrites the first Max Periods - 1 values in place with Single.MinValue. It then adds
' a Buy when the RSI falls below Low Level and a Sell when it rises above High Level. Plot mode
' afterwards draws the level bands, the altered RSI line and the signals.
Option Strict On
Option Explicit On 

Imports System.Drawing
Imports CallaRo


Public Class CSystemFocusedRSI
	Inherits CSystemBase


	''' <summary>
	''' Constructor
	''' </summary>
	Public Sub New()
		Const sDescription As String = "This system trades when the Adaptive Relative Strength Indicator " &
			"crosses through +30 to the upside (long) and +70 to the downside (short).  The levels and periods for the Adaptive RSI calculation can be optimized."
		Dim aoLineColor() As Color = {Color.DarkOrange}
		Dim asDisplayBands() As String = {"Min Periods", "Max Periods", "Low Level", "High Level"}
		Dim aeDisplayType() As enuParamType = {enuParamType.TypeWholeNumber, enuParamType.TypeWholeNumber, enuParamType.TypeRealNumber, enuParamType.TypeRealNumber}
		' Starting values: periods 6 and 50, levels 30 and 70.
		Dim afMinParamValue() As Single = {6, 50, 30, 70}
		Dim afMinOptValue() As Single = {5, 10, 1, 1}
		' With these bounds, Low Level would be tried at 1, 6, ..., 26 and High Level at 1, 11,
		' ..., 61.
		Dim afMaxOptValue() As Single = {21, 100, 30, 70}
		Dim afStepOptValue() As Single = {4, 8, 5, 10}
		Dim abMaximizeOptimization() As Boolean = {False, False, False, False}
		Dim aiDisplayStyle(0) As enuLineStyle

		Call InitializeSystem(enuSystemClass.Directional)
		Call InitializeDescription("Focused Relative Strength Index System", "FRSI", sDescription)
		Call InitializeDisplaySettings(1, Nothing, aoLineColor, aiDisplayStyle, Nothing)
		Call InitializeParameters(asDisplayBands.Length, asDisplayBands, aeDisplayType, afMinParamValue)
		Call InitializeParameterDisplaySettings(New Single() {1, 2, 5, 60}, New Single() {100, 100, 40, 95}, Nothing, Nothing, Nothing, Nothing)
		Call InitializeOptimization(afMinOptValue, afMaxOptValue, afStepOptValue, abMaximizeOptimization)
	End Sub

	''' <summary>
	''' text for the advisor
	''' </summary>
	Public Overrides ReadOnly Property AdvisorText() As String
		Get
			AdvisorText = "a Focused RSI Signal"
		End Get
	End Property

	''' <summary>
	''' Warmup period
	''' </summary>
	Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
		' The warm-up equals the largest Max Periods; for example, 100 gives 100.
		Return CInt(afMaxParm(1))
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
		' Only the periods are checked, after rounding; for example, 6 and 50 pass while 50 and 50
		' fail.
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
		Dim lCount As Integer
		Dim lGoldMin As Integer
		Dim lGoldMax As Integer
		Dim lRecords As Integer
		Dim lLow As Single
		Dim lHigh As Single
		Dim afBorders(2) As Single
		Dim asBorderString(2) As String
		Dim afRSI() As Single
		Dim lWarmupPeriod As Integer
		Dim afLine80() As Single
		Dim afLine20() As Single

		lGoldMin = CInt(mafParamValue(0))
		lGoldMax = CInt(mafParamValue(1))
		lLow = mafParamValue(2)
		lHigh = mafParamValue(3)
		lRecords = lEndRec - lStartRec + 1
		If lRecords <= 0 Then Exit Sub
		' At least Max Periods + 1 records are required, for example 51 for Max Periods 50. This
		' also keeps the search start in GenerateSignalsRSI inside the range.
		If lRecords <= lGoldMax Then Exit Sub
		If oIndicatorLib.indFocusedRelStrengthIndex(lStartRec, lRecords, lGoldMin, lGoldMax, oDP.ArrClose(), afRSI) = False Then Exit Sub
		' afRSI is changed by this call, so the plot below sees the blanked warm-up values.
		lWarmupPeriod = GenerateSignalsRSI(lLow, lHigh, afRSI, oSignals, lStartRec, lEndRec, lGoldMax)
		'Call plot if required

		If bPlot Then
			' Builds fixed series for the scale and the line: afLine80 stays at zero and afLine20
			' is 100 from lStartRec on. These replace the RSI values that the CCI and SmoothD
			' systems pass in the same places.
			ReDim afLine80(lEndRec)
			ReDim afLine20(lEndRec)
			For lCount = lStartRec To lEndRec
				afLine20(lCount) = 100
			Next lCount
			afBorders(0) = lLow
			' Labels show the level as entered; for example, 30.5 shows as 30.5, unlike the
			' rounded CCI labels.
			asBorderString(0) = lLow.ToString()
			afBorders(1) = lHigh
			asBorderString(1) = lHigh.ToString()
			Call oPlot.PlotFullScaleCustom(2, afBorders, asBorderString, afLine80, afLine20, False, oPlot.Palette(enuPCDPalette.RSI))
			Call oPlot.PlotFullIndicator(lStartRec + lWarmupPeriod, lEndRec, afRSI, manLineColor(0), manLineStyle(0), manLineWidth(0), afLine80, afLine20)
			Call oPlot.PlotFullSignals(CType(oSignals, CSignalsExBase), afRSI, afRSI)
		End If

	End Sub

	''' <summary>
	''' Generate signals for RSI
	''' </summary>
	Private Shared Function GenerateSignalsRSI(ByVal lLevel1 As Single, ByVal lLevel2 As Single, ByRef afData() As Single, ByVal oSignals As CSignalsBase, ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer) As Integer

		Dim lCount As Integer
		Dim lWarmupPeriod As Integer = 0

		' Blanks records lStartRec to lStartRec + lPeriods - 2; for example, start 0 and 50
		' periods blank records 0 to 48.
		For lCount = lStartRec To lEndRec
			If lCount >= lStartRec + lPeriods - 1 Then Exit For
			afData(lCount) = Single.MinValue
		Next lCount

		'find first good data index
		For lCount = lStartRec + lPeriods - 1 To lEndRec
			' The search begins at the first unblanked record, 49 in that example. Any later
			' values still at Single.MinValue are skipped too.
			If afData(lCount) <> Single.MinValue Then
				Exit For
			End If
		Next lCount
		If lCount <= lEndRec Then
			lWarmupPeriod = lCount
			' Starts one past the first valid value so the first comparison has a valid previous
			' record.
			lCount += 1
		End If

		For lCount = lCount To lEndRec
			' And evaluates both sides, and both indexes lie in range. For example, with Low Level
			' 30, a move from 31 to 29 gives Buy, and so does a move from 30 to 29.
			If afData(lCount) < lLevel1 And afData(lCount - 1) >= lLevel1 Then
				Call oSignals.AddSignalToPlot(enuSignals.Buy, lCount, lLevel1, enuPCDChartZone.Indicator)
			ElseIf afData(lCount) > lLevel2 And afData(lCount - 1) <= lLevel2 Then
				' Mirror case of the Buy test; for example, with High Level 70, a move from 69 to
				' 72 or from 70 to 71 gives Sell.
				Call oSignals.AddSignalToPlot(enuSignals.Sell, lCount, lLevel2, enuPCDChartZone.Indicator)
			End If
		Next lCount

		'Return signal added to plot
		Return lWarmupPeriod

	End Function


End Class
