' Exposes an ease-of-movement oscillator with one moving-average period, default 14. Plot and
' GetEntryFilterData both pass bar highs, lows, volumes and the period to indEaseOfMovement, then
' use its single output array. Plot draws that array across every bar and scales the axis from it.
' The filter path returns the same array for long and short use alike.
Imports System.Drawing
Imports CallaRo
Public NotInheritable Class CEaseofMovement
	Inherits CIndicatorBase

	Public Sub New()

		'-----ENTER STRING PARAMETER LIST HERE----
		Dim saParamList() As String = New String() {"Moving Average Periods"}

		'-----ENTER DATA TYPE HERE---
		Dim anParamType() As enuParamType = New enuParamType() {enuParamType.Periods}

		'-----ENTER PARAMATER DEFAULT HERE---
		Dim afParamDefault() As Single = New Single() {14}

		'Optimization Settings
		Dim afOptStart() As Single = New Single() {6}   'PARAM1 Start
		' Optimization tries 6, 10, 14, 18 and 22.
		Dim afOptEnd() As Single = New Single() {22}   'PARAM1 End
		Dim afOptStep() As Single = New Single() {4}    'PARAM1 Step
		Dim anOptShouldOptimize() As Boolean = New Boolean() {True}

		'-----INDICATOR PLOT SETTINGS------
		Dim afPlotStart() As Single = New Single() {1}
		Dim afPlotEnd() As Single = New Single() {300}
		Dim saPlotName() As String = New String() {"Indicator"}
		Dim mlPlotColor() As Color = New Color() {Color.Red}

		InitializeIndicator(enuIndicatorType.Oscillator)

        '-----INDICATOR DESCRIPTION-----
        InitializeDescription("Ease of Movement", "EOM", "")

		'-----CHART SETTINGS------
		InitializeDisplaySettings(1, saPlotName, mlPlotColor)

		'-----PARAMETER SETTINGS-----
		InitializeParameters(1, saParamList, anParamType, afParamDefault)

		'-----PLOT SETTINGS-----
		InitializeParameterDisplaySettings(afPlotStart, afPlotEnd)
		'-----OPTIMIZATION SETTINGS-----
		InitializeOptimization(afOptStart, afOptEnd, afOptStep, anOptShouldOptimize)

	End Sub

	Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, _
						 ByVal oIndicators As CallaRo.CIndicatorLibBase, _
						 ByVal oPlot As CallaRo.CSystemPlotExBase, _
						 ByVal oSignals As CallaRo.CVoteLineBase)
		' Slot 0 holds the only parameter, and ValidParameters and GetEntryFilterData read that
		' same slot.
		Const PARAM_MOVAVG_PERIODS As Integer = 0
		Dim afRetArr() As Single
		With oDP
			' Nothing is drawn when the library call returns False.
			If oIndicators.indEaseOfMovement(0, .NumRec, .ArrHigh(), .ArrLow(), _
												   .ArrVolume, CInt(ParameterValue( _
													PARAM_MOVAVG_PERIODS)), afRetArr) Then
				oPlot.PlotFullIndicator(0, .NumRec - 1, afRetArr, _
										manLineColor(0), manLineStyle(0), manLineWidth(0), _
										afRetArr, afRetArr)
				oPlot.PlotFullScaleAuto(afRetArr, afRetArr)
			End If
		End With
	End Sub

	Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
		Const PARAM_MOVAVG_PERIODS As Integer = 0

		' Rejects any period below 1, such as 0 or 0.5. An accepted value is later rounded by
		' CInt, so 1.4 runs as 1.
		If ParameterValue(PARAM_MOVAVG_PERIODS) < 1 Then
			sErrorDescription = "Periods cannot be less than one (1)."
			Return False
		End If
		Return True
	End Function

	Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

		Dim bRetVal As Boolean = oIndicators.indEaseOfMovement(0, oDP.NumRec, oDP.ArrHigh(),
															  oDP.ArrLow(), oDP.ArrVolume(),
															  CInt(ParameterValue(0)),
															  afLongIndicator)

		' The short output is the same array object as the long one, not a copy. It is assigned
		' only when the call succeeds; on failure it keeps whatever the caller passed in.
		If bRetVal Then afShortIndicator = afLongIndicator
		bSeperateArrays = False

		Return bRetVal
	End Function

End Class
