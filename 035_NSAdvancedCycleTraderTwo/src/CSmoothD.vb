' Computes and displays SmoothD and its trigger line from closing prices by calling
' CACT2IndicatorLib.indSmoothD with the three integer parameters held in mafParamValue. Plot draws
' both lines over every record plus a zero band. GetEntryFilterData returns the SmoothD series as
' the entry filter for both the long and short sides. Each method builds its own library object,
' so the parameter array is the only state they share.
Option Strict On
Option Explicit On

Imports CallaRo


Public NotInheritable Class CSmoothD
	Inherits CIndicatorBase

	''' <summary>
	''' Constructor: Short, Long and Trigger Periods, the two OptiSmooth lengths and the trigger's
	''' (10, 30 and 5 as the system's warm-up counts them); two lines, SmoothD and its trigger.
	''' </summary>
	Public Sub New()
		Dim asParamNames() As String = {"Short Periods", "Long Periods", "Trigger Periods"}
		Dim aenuParamTypes() As enuParamType = {enuParamType.Integer, enuParamType.Integer, enuParamType.Integer}
		' Defaults, optimizer bounds and steps are parallel arrays indexed by parameter position;
		' Short Periods, for example, would step through 2, 6, 10, 14, 18 and 22.
		Dim afDefaultValues() As Single = {10, 30, 5}
		Dim afMinValues() As Single = {2, 6, 2}
		Dim afMaxValues() As Single = {22, 100, 20}
		Dim afStepValues() As Single = {4, 8, 3}
		Dim abOptimize() As Boolean = {False, False, False}
		Dim LineNames() As String = {"SmoothD", "Trigger"}
		Dim Colors() As System.Drawing.Color = {System.Drawing.Color.Blue, System.Drawing.Color.DarkOrange}

		InitializeIndicator(enuIndicatorType.Indicator)
		InitializeDescription("SmoothD", "SmoothD", "SmoothD")
		InitializeDisplaySettings(2, LineNames, Colors)
		InitializeParameters(asParamNames.Length, asParamNames, aenuParamTypes, afDefaultValues)
		' Display ranges per parameter, lower bounds first: Short 2 to 100, Long 3 to 100, Trigger
		' 2 to 50.
		InitializeParameterDisplaySettings(New Single() {2, 3, 2}, New Single() {100, 100, 50})
		InitializeOptimization(afMinValues, afMaxValues, afStepValues, abOptimize)
	End Sub


	''' <summary>
	''' plot SmoothD
	''' </summary>
	Public Overrides Sub Plot(ByVal oDP As CNSDPBase, _
						ByVal oIndicators As CIndicatorLibBase, _
						ByVal oPlot As CSystemPlotExBase, _
						ByVal oSignals As CVoteLineBase)

		Dim oIndicatorLib As New CACT2IndicatorLib
		Dim afSmoothD() As Single
		Dim afTrigger() As Single
		Dim asBands(0) As Single
		Dim asBorderLabel(0) As String

		With oDP
			' Covers records 0 to NumRec - 1, and CInt rounds each Single parameter to the nearest
			' integer. Nothing is plotted when indSmoothD returns False.
			If oIndicatorLib.indSmoothD(0, .NumRec, CInt(mafParamValue(0)), CInt(mafParamValue(1)), CInt(mafParamValue(2)), .ArrClose, afSmoothD, afTrigger) Then
				oPlot.PlotFullIndicator(0, .NumRec - 1, afSmoothD, manLineColor(0), manLineStyle(0), manLineWidth(0), afSmoothD, afSmoothD)
				oPlot.PlotFullIndicator(0, .NumRec - 1, afTrigger, manLineColor(1), manLineStyle(1), manLineWidth(1), afSmoothD, afSmoothD)
				' One reference band at zero, labelled 0.
				asBands(0) = 0.0
				asBorderLabel(0) = "0"
				oPlot.PlotFullScaleCustom(1, asBands, asBorderLabel, afSmoothD, afSmoothD, False, oPlot.Palette(enuPCDPalette.RSI))
			End If
		End With
		oIndicatorLib = Nothing

	End Sub

	''' <summary>
	''' return True if the parameters are valid
	''' </summary>
	Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

		If mafParamValue(0) < 2 Then
			sErrorDescription = "Short Periods cannot be less than two (2)."
			Return False
		End If
		If mafParamValue(1) < 3 Then
			sErrorDescription = "Long Periods cannot be less than three (3)."
			Return False
		End If
		' Checks run in order and the first failure sets the message; Long must be strictly
		' greater than Short, so 10 and 10 fail.
		If mafParamValue(1) <= mafParamValue(0) Then
			sErrorDescription = "Long Periods must be greater than Short Periods."
			Return False
		End If
		If mafParamValue(2) < 2 Then
			sErrorDescription = "Trigger Periods cannot be less than two (2)."
			Return False
		End If
		Return True

	End Function

	''' <summary>
	''' Supply entry filter data
	''' </summary>
	Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, _
										ByVal oIndicators As CIndicatorLibBase, _
										ByRef afLongIndicator() As Single, _
										ByRef afShortIndicator() As Single, _
										ByRef bSeperateArrays As Boolean) As Boolean

		Dim oIndicatorLib As New CACT2IndicatorLib
		Dim afTrigger() As Single

		With oDP
			' When Short Periods is not above zero, the function returns its default False and
			' leaves the output arrays as they were.
			If mafParamValue(0) > 0 Then
				GetEntryFilterData = oIndicatorLib.indSmoothD(0, .NumRec, CInt(mafParamValue(0)), CInt(mafParamValue(1)), CInt(mafParamValue(2)), .ArrClose, afLongIndicator, afTrigger)
				' Both outputs refer to the same array, and the trigger series is discarded.
				' bSeperateArrays is set to False whether or not the computation succeeded.
				If GetEntryFilterData Then afShortIndicator = afLongIndicator
				bSeperateArrays = False
			End If
		End With
		oIndicatorLib = Nothing

	End Function

End Class
