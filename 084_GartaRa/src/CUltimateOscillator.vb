' Wraps the ultimate oscillator, which the library builds from high, low and close over three
' integer periods defaulting to 7, 14 and 28. Plot draws the line with a single labelled reference
' level at 50. GetEntryFilterData feeds the same calculation to the entry filter as one array
' shared by both sides. ValidParameters checks each period on its own before the values reach the
' library call.
Option Strict Off
Option Explicit On
#Region "Imports"

Imports System.Math
Imports CallaRo
Imports PelviLix

#End Region

Public NotInheritable Class CUltimateOscillator : Inherits CIndicatorBase

#Region "Constructors / Destructor"

	Public Sub New()
		' *******************************************************************************************************
		' INITIALIZE THIS INDICATOR DESCRIPTION
		' *******************************************************************************************************
		InitializeIndicator(enuIndicatorType.Oscillator)
		InitializeDescription("Ultimate Oscillator", "UO", "")
		InitializeDisplaySettings(1, {"Indicator"}, {Color.DarkMagenta})
		' The parameter order Short, Medium, Long maps to mafParamValue indexes 0, 1 and 2 in both
		' library calls.
		InitializeParameters(3, {"Short Periods", "Medium Periods", "Long Periods"}, {enuParamType.Integer, enuParamType.Integer, enuParamType.Integer}, {7, 14, 28})
		InitializeParameterDisplaySettings({2, 2, 2}, {100, 100, 100})
		InitializeOptimization({4, 4, 4}, {20, 20, 80}, {4, 4, 4}, {True, True, True})
	End Sub

#End Region

#Region "Overridden Procedures"

	Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
		Dim UltimateOscillator() As Single
		Dim asYAxisScale(0 To 0) As String, afYAxisScale(0 To 0) As Single

		If oIndicators.indUltimateOscillator(0, oDP.NumRec, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, CInt(mafParamValue(0)), CInt(mafParamValue(1)), CInt(mafParamValue(2)), UltimateOscillator) Then
			oPlot.PlotFullIndicator(0, oDP.NumRec - 1, UltimateOscillator, manLineColor(0), manLineStyle(0), manLineWidth(0), UltimateOscillator, UltimateOscillator)

			' There is one level only. The arrays are sized 0 To 0 and the count passed below is
			' 1, so the label and the value share index 0.
			asYAxisScale(0) = "50"

			afYAxisScale(0) = 50
			oPlot.PlotFullScaleCustom(1, afYAxisScale, asYAxisScale, UltimateOscillator, UltimateOscillator, True, oPlot.Palette(enuPCDPalette.Description))
		End If
	End Sub

	''' <summary>
	''' Each period is checked only against the minimum of 2, and no order between them is enforced,
	''' so Short 28 with Long 7 is accepted. The first failing check sets the message, and the
	''' result stays False.
	''' </summary>
	Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
		' *************************************************************************************
		' TEST USER INPUTS
		' *************************************************************************************
		If mafParamValue(0) < 2 Then
			sErrorDescription = "Short Periods cannot be less than two (2)."
		ElseIf mafParamValue(1) < 2 Then
			sErrorDescription = "Medium Periods cannot be less than two (2)."
		ElseIf mafParamValue(2) < 2 Then
			sErrorDescription = "Long Periods cannot be less than two (2)."
		Else
			ValidParameters = True
		End If
	End Function

	Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, _
			ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

		'**********************************************************************************************
		' CALCULATE ULTIMATE OSCILLATOR
		'**********************************************************************************************
		GetEntryFilterData = oIndicators.indUltimateOscillator(0, oDP.NumRec, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, CInt(mafParamValue(0)), CInt(mafParamValue(1)), CInt(mafParamValue(2)), afLongIndicator)

		If GetEntryFilterData Then
			' On success both outputs point at one array, so bSeperateArrays is False.
			afShortIndicator = afLongIndicator
		End If

		bSeperateArrays = False
	End Function

#End Region

End Class
