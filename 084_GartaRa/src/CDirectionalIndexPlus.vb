Imports System.Drawing
Imports CallaRo

#Region "Description"
' Name: Directional Index (Plus)
'
' Inputs: Periods
'
' Calculation:
'
' DIPlus = 100 * Average(DIPlus(DayCount),Periods) / ATR(Periods)
' DIMinus = 100 * Average(DIMinus(DayCount),Periods) / ATR(Periods)
'
' Description: The Directional Index is a powerful component of the Average Directional Index.
' The DMI+ is a momentum oscillator. As with the DMI- the DMI+ compares one day's extreme
' has raced ahead of the previous day.  Whereas the DMI- indicates downswings with peaks,
' the DMI+ indicates upswings with troughs.
'
' Contributor: Unknown
#End Region 'Description

''' <summary>
''' Plots the plus directional index. It mirrors the minus study except for the library call, the
''' colour and the short name.
''' </summary>
Public Class CDirectionalIndexPlus
    Inherits CIndicatorBase


	Public Sub New()
		Dim sDesc As String = "DirectionalIndexPlus"

		'-----INDICATOR PLOT SETTINGS------
		Dim saPlotName() As String = New String() {"Indicator"}
		Dim alPlotColor() As Color = New Color() {Color.Red}
		Dim anLineStyle() As enuLineStyle = New enuLineStyle(0) {}
		Dim anLineWidth() As Short = New Short() {1}

		'-----ENTER STRING PARAMETER LIST HERE----
		Dim saParamList() As String = New String() _
				{"Periods"}

		'-----ENTER DATA TYPE HERE---
		Dim anParamType() As enuParamType = New enuParamType() _
				{enuParamType.Periods}

		'-----ENTER PARAMATER DEFAULT HERE---
		Dim afParamDefault() As Single = New Single() _
				{14}

		' Plot range 2 to 100 agrees with the minimum of two periods checked below.
		Dim afPlotStart() As Single = New Single() {2}

		Dim afPlotEnd() As Single = New Single() {100}

		'Optimization Settings

		Dim afOptStart() As Single = New Single() {2} 'PARAM1 START

		' Optimization tries Periods 2 through 22 in steps of 1.
		Dim afOptEnd() As Single = New Single() {22}   'PARAM1 END

		Dim afOptStep() As Single = New Single() {1}     'PARAM1 STEPS

		Dim anOptShouldOptimize() As Boolean = New Boolean() _
		   {True}

        InitializeIndicator(enuIndicatorType.Indicator)

		'-----INDICATOR DESCRIPTION-----
		InitializeDescription("DirectionalIndexPlus", "DMI_PLUS", sDesc)

		'-----CHART SETTINGS------
		InitializeDisplaySettings(1, saPlotName, alPlotColor, anLineStyle, anLineWidth)

		'-----PARAMETER SETTINGS-----
		InitializeParameters(1, saParamList, anParamType, afParamDefault)

		'-----PLOT SETTINGS-----
		InitializeParameterDisplaySettings( _
					afPlotStart, afPlotEnd)
        '-----Optimization Settings-----
        InitializeOptimization(afOptStart, afOptEnd, afOptStep, anOptShouldOptimize)
	End Sub

	' Purpose: verify the parameters of this indicator.
	Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
		' Periods below two are rejected. Both the display and optimization ranges start at 2.
		If ParameterValue(0) < 2 Then
			sErrorDescription = "Periods cannot be less than two."
			Return False
		End If
		Return True
	End Function

	Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, _
						   ByVal oIndicators As CallaRo.CIndicatorLibBase, _
						   ByVal oPlot As CallaRo.CSystemPlotExBase, _
						   ByVal oSignals As CallaRo.CVoteLineBase)
		Dim afRetArr() As Single
		' CInt rounds half to even, so a fractional Periods can move up or down by one.
		Dim nComplete As Integer = CInt(ParameterValue(0))
		With oDP
			' Calculated over every bar. The plot below starts at bar nComplete, leaving the first
			' Periods bars undrawn.
			If oIndicators.indDirectionalIndexPlus( _
												   0, _
												   .NumRec - 1, _
												   nComplete, _
												   .ArrHigh, _
												   .ArrLow, _
												   .ArrClose, _
												   afRetArr) Then
				' First Plot User Developed Indicators
				oPlot.PlotFullIndicator(nComplete, .NumRec - 1, _
										afRetArr, manLineColor(0), LineStyle(0), _
										LineWidth(0), afRetArr, afRetArr)
				oPlot.PlotFullScaleAuto(afRetArr, afRetArr)
			End If
		End With
	End Sub

	Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
		Dim nComplete As Integer = CInt(ParameterValue(0))

		Dim fRetVal As Boolean = oIndicators.indDirectionalIndexPlus(0,
																			oDP.NumRec - 1, nComplete, oDP.ArrHigh(),
																			oDP.ArrLow(), oDP.ArrClose(), afLongIndicator)
		' The short array is a separate copy of the long one, so later changes to either side do
		' not affect the other.
		afShortIndicator = CType(afLongIndicator.Clone(), Single())
		bSeperateArrays = False

		Return fRetVal
	End Function

End Class
