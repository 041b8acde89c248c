' Computes Bollinger bandwidth, the gap between the upper and lower bands of the closes, and
' exposes it as a single indicator line. The constructor registers one violet line and two
' parameters, Periods and Deviations, with the base class. ValidParameters rejects periods under 1
' and negative deviations. Plot and GetEntryFilterData both go through BBBandwidth: the first
' draws the line, and the second returns the same array as both long and short data.
' CSystemClassicSqueeze also builds its own instance, copies its parameters in and calls
' BBBandwidth directly.
Option Strict On
Option Explicit On

Imports CallaRo.enuIndicatorType
Imports CallaRo.enuParamType
Imports CallaRo.enuLineStyle

Public Class CBBBandwidth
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
		Dim afStep() As Single

		Dim bOptimized() As Boolean

		sDescription = "BB Bandwidth indicator"

		'lines
		ReDim asLineName(0)
		ReDim alLineColor(0)
		ReDim aeLineType(0)
		ReDim alLineWidth(0)

		asLineName(0) = "BB Bandwidth"
		alLineColor(0) = System.Drawing.Color.Violet

		aeLineType(0) = CallaRo.enuLineStyle.SolidLine
		alLineWidth(0) = 1

		'parameters
		ReDim asParamName(1)
		ReDim aeParamType(1)
		ReDim afDefault(1)
		ReDim afMin(1)
		ReDim afMax(1)
		ReDim afStep(1)

		asParamName(0) = "Periods"
		aeParamType(0) = CallaRo.enuParamType.Periods
		' Periods default to 20 and range from 2 to 100 in steps of 10. The same min and max
		' arrays are reused below as the optimization range.
		afDefault(0) = 20 : afMin(0) = 2 : afMax(0) = 100 : afStep(0) = 10

		asParamName(1) = "Deviations"
		aeParamType(1) = CallaRo.enuParamType.General
		afDefault(1) = 2 : afMin(1) = 0 : afMax(1) = 10 : afStep(1) = 1

		'parameters optimization
		ReDim bOptimized(1)

		Me.SeparateArrays = False

		' The Initialize calls take their counts from the lengths of asLineName and asParamName,
		' so every line and parameter array must stay the same length as those names.
		Me.InitializeIndicator(CallaRo.enuIndicatorType.CycleIndicator)
		Me.InitializeDescription("BB Bandwidth", "BB Bandwidth", sDescription)
		Me.InitializeDisplaySettings(asLineName.Length, asLineName, alLineColor, aeLineType, alLineWidth)
		Me.InitializeParameters(asParamName.Length, asParamName, aeParamType, afDefault)
		Me.InitializeParameterDisplaySettings(afMin, afMax)
		Me.InitializeOptimization(afMin, afMax, afStep, bOptimized)

	End Sub

	Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

		If Me.ParameterValue(0) < 1 Then
			sErrorDescription = "Invalid Periods"
			Return False
		End If

		If Me.ParameterValue(1) < 0 Then
			sErrorDescription = "Invalid Bandwidth"
			Return False
		End If

		Return True

	End Function

	Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotExBase, ByVal oSignals As CallaRo.CVoteLineBase)

		'NOTE: this plots purely this indicator on a seperate chart

		BBBandwidth(oDP, oIndicators, Nothing, oPlot, True)

	End Sub


	Public Overrides Function GetEntryFilterData(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean 'for long / short adv

		Dim afBandwidth() As Single

		' This is set before the calculation, so the caller sees False even when BBBandwidth fails
		' and the function returns early.
		bSeperateArrays = False

		'get main array
		If Not BBBandwidth(oDP, oIndicators, afBandwidth, Nothing, False) Then Return False

		'for entry filter array
		afLongIndicator = afBandwidth
		' Both outputs are assigned the same array reference, so a change made through one is seen
		' through the other.
		afShortIndicator = afBandwidth

		Return True

	End Function

	''' <summary>
	''' Returns False as soon as the Bollinger call fails, before afBandwidth is reallocated.
	''' Otherwise afBandwidth is resized to NumRec entries. oPlot is only touched when bPlot is
	''' True, so callers that do not draw pass Nothing.
	''' </summary>
	Public Function BBBandwidth(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByRef afBandwidth() As Single, ByVal oPlot As CallaRo.CSystemPlotExBase, ByVal bPlot As Boolean) As Boolean

		Dim i As Integer
		Dim afBandUp() As Single
		Dim afBandDown() As Single
		Dim afMiddleBand() As Single

		'get main arrays
		If Not oIndicators.indBollingerBands(0, oDP.NumRec, oDP.ArrClose, CInt(Me.ParameterValue(0)), Me.ParameterValue(1), afBandUp, afMiddleBand, Nothing, afBandDown) Then Return False

		'calculate bandwidth
		ReDim afBandwidth(oDP.NumRec - 1)
		' Bars before the period count stay 0 from the ReDim. With Periods 20 and 100 records,
		' only bars 20 to 99 are filled. Each value is the raw band gap in price units, not
		' divided by the middle band.
		For i = CInt(Me.ParameterValue(0)) To oDP.NumRec - 1
			afBandwidth(i) = afBandUp(i) - afBandDown(i)
		Next i

		'plot
		If bPlot Then
			' The bandwidth array is passed as its own lower and upper bound, and the same pair
			' drives the autoscale, so the scale follows the line itself.
			oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afBandwidth, Me.ArrLineColor(0), Me.LineStyle(0), Me.LineWidth(0), afBandwidth, afBandwidth)
			oPlot.PlotFullScaleAuto(afBandwidth, afBandwidth)
		End If

		Return True

	End Function

End Class
