' Plots a single-line R2V Ratio indicator whose values come entirely from the indicator library's
' indR2VRatio, driven by one Periods parameter. The constructor registers description, display,
' parameter and optimisation settings with the base class. Plot calls GetEntryFilterData, then
' draws and auto-scales the result. GetEntryFilterData hands the same array back as both the long
' and the short series.
Option Explicit On
Option Strict On

Imports System.Drawing
Imports CallaRo
Imports System.Math
Imports PelviLix

Public Class CR2VRatio
	Inherits CIndicatorBase

	''' <summary>
	''' Registers one blue line of weight 3 and one Periods parameter with a default of 60, a step
	''' of 1 and a maximum of 250. The parameter may be optimised between 2 and 250, but
	''' optimisation and display are both switched off.
	''' </summary>
	Public Sub New()
		Dim gsDescription As String = ""
		Dim gsPlotType() As String = {"Indicator"}
		Dim gaPlotColor() As System.Drawing.Color = {System.Drawing.Color.Blue}
		Dim enuLineStyle(0) As CallaRo.enuLineStyle
		Dim gnLineWeight() As Short = {3}
		Dim gsParamName() As String = {"Periods"}
		Dim genuParamType() As enuParamType = {enuParamType.Periods}
		Dim gfDefaultParamValue() As Single = {60}
		Dim gfParamIncrement() As Single = {1}
		Dim gfParamMax() As Single = {250}
		Dim gfOptimizeIncrement() As Single = {1}
		Dim gfOptimizeMax() As Single = {250}
		Dim gfOptimizeMin() As Single = {2}
		Dim gbParamOptimize() As Boolean = {False}
		Dim gbParamDisplay() As Boolean = {False}

		MakeProperietary()
		SeparateArrays = False

		InitializeIndicator(CType(0, enuIndicatorType))
		InitializeDescription("R2V Ratio", "R2V", gsDescription)
		InitializeDisplaySettings(gsPlotType.Length, gsPlotType, gaPlotColor, enuLineStyle, gnLineWeight)
		InitializeParameters(gsParamName.Length, gsParamName, genuParamType, gfDefaultParamValue)
		InitializeParameterDisplaySettings(gfParamIncrement, gfParamMax, gbParamDisplay)
		InitializeOptimization(gfOptimizeMin, gfOptimizeMax, gfOptimizeIncrement, gbParamOptimize)

	End Sub

	Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
		If ParameterValue(0) < 2 Then
			sErrorDescription = "Periods cannot be less than two."
			Return False
		Else
			Return True
		End If
	End Function

	Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
		Dim bSeperateArrays As Boolean
		Dim afLongIndicator() As Single = New Single(oDP.NumRec - 1) {}
		Dim afShortIndicator() As Single = New Single(oDP.NumRec - 1) {}

		If Not GetEntryFilterData(oDP, oIndicators, afLongIndicator, afShortIndicator, bSeperateArrays) Then Return

		' The indicator array is also passed as both range arrays, so the plotted range follows
		' the data itself.
		oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afLongIndicator, ArrLineColor(0), ArrLineStyle(0), ArrLineWidth(0), afLongIndicator, afLongIndicator)

		'<AutoScales indicator to visible range>
		oPlot.PlotFullScaleAuto(afLongIndicator, afLongIndicator)
	End Sub

	Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
		' CInt rounds a fractional Periods value to the nearest integer, sending halves to the
		' even number, and any failure of the library routine is passed straight back to the
		' caller.
		If Not oIndicators.indR2VRatio(oDP, CInt(ParameterValue(0)), afLongIndicator) Then
			GetEntryFilterData = False
			Exit Function
		End If

		' Plot the same indicator in short array as the long array
		afShortIndicator = afLongIndicator
		bSeperateArrays = False

		GetEntryFilterData = True
	End Function
End Class
