' Looks for divergence between the Chaikin oscillator and closing price, and plots the oscillator.
' RunSignals computes the oscillator and finds its pivots with a 25 percent zigzag. It then hands
' the pivots, closes and both slope thresholds to GenericDivergence, which adds the signals.
' GenericDivergence also receives the plot settings and plot object along with bPlot. The scale
' lines drawn afterwards are only the oscillator's minimum and maximum.
Option Strict On
Option Explicit On

Imports CallaRo
Imports PelviLix
Imports System.Drawing

Public Class CSystemCHAD
	Inherits CSystemBase

	Public Sub New()
		Const cDESCRIPTION As String = "The CHA-D system generates buy and sell signals when the Chaikin oscillator " &
		"diverges from price.  Buy signals are generated when the price makes lower valleys while the " &
		"oscillator makes higher valleys.  Sell signals are generated when the price makes higher peaks " &
		"while the oscillator makes lower peaks."

		Dim plColor(2) As Color
		plColor(0) = Color.Green
		plColor(1) = Color.DarkGray
		plColor(2) = Color.Cyan

		Dim plStyle(2) As enuLineStyle

		Dim arrPlotNames(2) As String
		arrPlotNames(0) = "CHA"
		arrPlotNames(1) = "Pivot Points"
		arrPlotNames(2) = "Divergence"

		Dim asParamNames(1) As String
		asParamNames(0) = "Indicator Slope"
		asParamNames(1) = "Price Slope"

		Dim aeParamTypes(1) As enuParamType
		aeParamTypes(0) = enuParamType.Slope
		aeParamTypes(1) = enuParamType.Slope

		' Both slope parameters default to 0 and range from 0 to 1 in steps of 1. Neither is
		' flagged for optimization.
		Dim afDefaultValues(1) As Single

		Dim afMinValues(1) As Single
		Dim afStepValues(1) As Single
		afStepValues(0) = 1.0F
		afStepValues(1) = 1.0F
		Dim afMaxValues(1) As Single
		afMaxValues(0) = 1.0F
		afMaxValues(1) = 1.0F

		Dim abOptimize(1) As Boolean

		Call InitializeSystem(enuSystemClass.Position)
		Call InitializeDescription("Chaikin Level Divergence", "CHA-D", cDESCRIPTION)
		Call InitializeDisplaySettings(3, arrPlotNames, plColor, plStyle)
		Call InitializeParameters(2, asParamNames, aeParamTypes, afDefaultValues)
		Call InitializeOptimization(afMinValues, afMaxValues, afStepValues, abOptimize)

	End Sub

	Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

		' A fixed 32 bars, whatever the slope parameters are.
		Return 32

	End Function

	Public Overrides Sub CreateSignals(lStartRec As Integer, lEndRec As Integer, oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase)

		Call RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, bPlot:=False)

	End Sub

	Public Overrides Sub CreatePlot(oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase)

		Call RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, bPlot:=True)

	End Sub


	Private Sub RunSignals(lStartRec As Integer, lEndRec As Integer, oDP As CNSDPBase, oSignals As CSignalsBase,
	 oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase, bPlot As Boolean)

		Dim lNumRecs As Integer
		Dim lPriceSlopeThreshold As Integer
		Dim lIndSlopeThreshold As Integer

		Dim afChaikin() As Single
		Dim alPivot() As Integer
		Dim abHighPivot() As Integer

		Const fZigzagPercent As Single = 25.0F

		Dim lStartIndex As Integer
		Dim fMax, fMin As Single

		Dim afPlotScaleValue(2) As Single
		Dim asPlotScaleLabel(2) As String

		lNumRecs = lEndRec - lStartRec + 1

		' Nothing is done for an empty or reversed range or a negative end.
		If lNumRecs <= 0 Or lEndRec < 0 Or lEndRec < lStartRec Then Exit Sub

		' CInt rounds the slope parameters to whole numbers before they are used as thresholds.
		lIndSlopeThreshold = CInt(mafParamValue(0))
		lPriceSlopeThreshold = CInt(mafParamValue(1))

		If Not (oIndicators.indChaikinOsc(lStartRec, lNumRecs, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, oDP.ArrVolume, afChaikin)) Then Exit Sub

		' The oscillator is passed for both zigzag series, so pivots come from the oscillator
		' alone. The call fills alPivot and abHighPivot for GenericDivergence.
		If Not (oIndicators.indZigZagOld(lStartRec, lNumRecs, afChaikin, afChaikin, fZigzagPercent, alPivot, abHighPivot)) Then Exit Sub

		Call GenericDivergence(lStartRec, lEndRec, lIndSlopeThreshold, lPriceSlopeThreshold, alPivot, abHighPivot, oDP.ArrClose, afChaikin,
		 bPlot, afChaikin, afChaikin, manLineColor, manLineStyle, manLineWidth, 1, oDP, oSignals, oPlot)

		If bPlot Then

			lStartIndex = modSystemSignals.GetStartIndex(afChaikin)

			' The minimum starts at the first valid index, while the maximum covers the whole
			' range. Neither line is labelled.
			fMin = oIndicators.indMin(lStartRec + lStartIndex, lNumRecs - lStartIndex, afChaikin)
			fMax = oIndicators.indMax(lStartRec, lNumRecs, afChaikin)

			afPlotScaleValue(0) = fMin
			asPlotScaleLabel(0) = ""

			afPlotScaleValue(1) = fMax
			asPlotScaleLabel(1) = ""

			Call oPlot.PlotFullScaleCustom(2, afPlotScaleValue, asPlotScaleLabel, afChaikin, afChaikin, True,
			 oPlot.Palette(enuPCDPalette.SystemPlot))

			Call oPlot.PlotFullIndicator(lStartRec + lStartIndex, lEndRec, afChaikin, manLineColor(0),
			 manLineStyle(0), manLineWidth(0), afChaikin, afChaikin)

			Call oPlot.PlotFullSignals(CType(oSignals, CSignalsExBase), afChaikin, afChaikin)

		End If

	End Sub

End Class
