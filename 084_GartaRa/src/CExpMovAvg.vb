' Exposes an exponential moving average of closing prices with one period parameter, default 25.
' Plot and GetEntryFilterData make the same indExpMovAvg call from bar 0 over NumRec bars. Plot
' draws the result with PlotPriceIndicator, using the first line's color, style and width. The
' filter path hands the one array out for both sides.
Imports System.Drawing
Imports CallaRo

#Region "Description"
' Name: Exponential Moving Average
'
' Inputs: Periods
#End Region 'Description
Public NotInheritable Class CExpMovAvg
	Inherits CIndicatorBase

	Public Sub New()

		'-----ENTER STRING PARAMETER LIST HERE----
		Dim saParamList() As String = New String() {"Periods"}

		'-----ENTER DATA TYPE HERE---
		Dim anParamType() As enuParamType = New enuParamType() {enuParamType.Periods}

		'-----ENTER PARAMATER DEFAULT HERE---
		Dim afParamDefault() As Single = New Single() {25}

		'Optimization Settings
		Dim afOptStart() As Single = New Single() {15}   'PARAM1 Start
		' Optimization tries 15, 20, 25, 30 and 35, with the default of 25 in the middle.
		Dim afOptEnd() As Single = New Single() {35}   'PARAM1 End
		Dim afOptStep() As Single = New Single() {5}    'PARAM1 Step
		Dim anOptShouldOptimize() As Boolean = New Boolean() {True}

		'-----INDICATOR PLOT SETTINGS------
		Dim afPlotStart() As Single = New Single() {1}
		Dim afPlotEnd() As Single = New Single() {300}
		Dim saPlotName() As String = New String() {"Indicator"}
		Dim mlPlotColor() As Color = New Color() {Color.Orange}

		InitializeIndicator(enuIndicatorType.Indicator)

		'-----INDICATOR DESCRIPTION-----
		InitializeDescription("Moving Average (Exponential)", "EMA", "")

		'-----CHART SETTINGS------
		InitializeDisplaySettings(1, saPlotName, mlPlotColor)

		'-----PARAMETER SETTINGS-----
		InitializeParameters(1, saParamList, anParamType, afParamDefault)

		'-----PLOT SETTINGS-----
		InitializeParameterDisplaySettings(afPlotStart, afPlotEnd)

        '-----OPTIMIZATION SETTINGS-----
        InitializeOptimization(afOptStart, afOptEnd, afOptStep, _
                            anOptShouldOptimize)

	End Sub

	Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, _
						   ByVal oIndicators As CallaRo.CIndicatorLibBase, _
						   ByVal oPlot As CallaRo.CSystemPlotExBase, _
						   ByVal oSignals As CallaRo.CVoteLineBase)

		Dim afRetArr() As Single

		With oDP
			' CInt rounds the period to the nearest even integer on a half, so 24.5 becomes 24 and
			' 25.5 becomes 26.
			If oIndicators.indExpMovAvg(0, .NumRec, .ArrClose(), _
									   CInt(mafParamValue(0)), afRetArr) Then

				oPlot.PlotPriceIndicator(0, .NumRec - 1, afRetArr, _
										manLineColor(0), manLineStyle(0), manLineWidth(0))
			End If
		End With
	End Sub


	Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
		' Rejects periods below 1, for example 0 or 0.5.
		If mafParamValue(0) < 1 Then
			sErrorDescription = "Periods cannot be less than one (1)."
			Return False
		End If
		Return True
	End Function

	Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

		Dim bRetVal As Boolean = oIndicators.indExpMovAvg(0, oDP.NumRec, oDP.ArrClose(), _
					  CInt(mafParamValue(0)), afLongIndicator)

		' This is not a clone like the directional-index classes make, so long and short become
		' the same array object. It is also assigned even when the call returned False.
		afShortIndicator = afLongIndicator
		bSeperateArrays = False

		Return bRetVal
	End Function

End Class
