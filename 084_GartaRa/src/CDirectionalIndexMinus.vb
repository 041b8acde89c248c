Imports System.Drawing
Imports CallaRo

#Region "Description"
' Name: Directional Index (Minus)
'
' Inputs: Periods
'
' Calculation:
'
' DIPlus = 100 * Average(DIPlus(DayCount),Periods) / ATR(Periods)
' DIMinus = 100 * Average(DIMinus(DayCount),Periods) / ATR(Periods)
'
' Description: The Directional Index is a powerful component of the Average Directional Index.
' The DMI- is a momentum oscillator. As with the DMI+ the DMI- value compares one day's
' has raced ahead of the previous day. Whereas the DMI+ indicates upswings with peaks, the
' DMI- indicates downswings with troughs.
'
' Contributor: Unknown
#End Region 'Description

''' <summary>
''' Plots the minus directional index from the indicator library. One line serves both the long and
''' short filters.
''' </summary>
Public Class CDirectionalIndexMinus
    Inherits CIndicatorBase


	Public Sub New()
		Dim sDesc As String = "DirectionalIndexMinus"

		'-----INDICATOR PLOT SETTINGS------
		Dim saPlotName() As String = New String() {"Indicator"}
		Dim alPlotColor() As Color = New Color() {Color.Green}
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

		' The display range starts at 2, the same minimum that ValidParameters enforces.
		Dim afPlotStart() As Single = New Single() {2}

		Dim afPlotEnd() As Single = New Single() {100}

		'Optimization Settings

		Dim afOptStart() As Single = New Single() {2} 'PARAM1 START

		' Steps Periods from 2 to 22 by 1, which gives 21 optimization runs.
		Dim afOptEnd() As Single = New Single() {22}   'PARAM1 END

		Dim afOptStep() As Single = New Single() {1}     'PARAM1 STEPS

		Dim anOptShouldOptimize() As Boolean = New Boolean() _
				{True}

		InitializeIndicator(enuIndicatorType.Indicator)

        '-----INDICATOR DESCRIPTION-----
        InitializeDescription("DirectionalIndexMinus", "DMI_MINUS", sDesc)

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
        ' Fewer than two periods is rejected. The plot and optimization ranges both start at 2, so
        ' they always pass.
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
		' CInt rounds instead of truncating. For example, 14.5 becomes 14 and 15.5 becomes 16.
		Dim nComplete As Integer = CInt(ParameterValue(0))
		With oDP
			' The whole series is computed, but drawing starts at bar nComplete, so the first
			' Periods bars are not plotted.
			If oIndicators.indDirectionalIndexMinus( _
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
				' The same array is given as both scale inputs, so the axis fits this one line.
				oPlot.PlotFullScaleAuto(afRetArr, afRetArr)
			End If
		End With
	End Sub

	Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim nComplete As Integer = CInt(ParameterValue(0))

		Dim fRetVal As Boolean = oIndicators.indDirectionalIndexMinus(0,
																			oDP.NumRec - 1, nComplete, oDP.ArrHigh(),
																			oDP.ArrLow(), oDP.ArrClose(), afLongIndicator)
		' Clone gives the short side an independent copy. bSeperateArrays False tells the caller
		' both sides hold the same values.
		afShortIndicator = CType(afLongIndicator.Clone(), Single())
		bSeperateArrays = False

		Return fRetVal
	End Function

End Class
