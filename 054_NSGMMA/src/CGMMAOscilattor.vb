' Computes a GMMA oscillator from the closing price. For each bar it takes the sum of six short
' exponential averages (3 to 15) and subtracts the sum of six long ones (30 to 60). It also
' computes a signal line, which is an exponential average of that oscillator using the Period
' parameter. Plot and GetEntryFilterData both get the oscillator from the shared indGMMAOscillator
' function. The constructor registers one optimizable Period with default 9, allowed range 3 to
' 100, and optimization from 3 to 15 in steps of 3.
Imports System.Drawing
Imports CallaRo

#Region "Class: CGMMAOscilattor"
''' -----------------------------------------------------------------------------
''' Class:	CGMMAOscilattor
''' ----------------------------------------------------------------------------- 
Public Class CGMMAOscilattor
	Inherits CIndicatorBase

	Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
				ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)

		Dim adGMMAOsc() As Single
		Dim adSMAGMMAOsc() As Single

		If oDP.NumRec <= 0 Then Exit Sub
		' The series must have at least Period records; for example, with Period 9 and only 5
		' records, nothing is drawn.
		If oDP.NumRec < mafParamValue(0) Then Exit Sub

		'----------------------------------------
		' Calculate
		'----------------------------------------
		If (indGMMAOscillator(oIndicators, 0, oDP.NumRec, oDP.ArrClose, adGMMAOsc)) Then

			' CInt turns the Single parameter into a whole period, for example 9.0 becomes 9; the
			' smoothing input includes the leading zero entries that indGMMAOscillator leaves
			' before bar 60.
			If (oIndicators.indExpMovAvg(0, oDP.NumRec, adGMMAOsc, CInt(mafParamValue(0)), adSMAGMMAOsc)) Then

				oPlot.PlotFullIndicator(0, oDP.NumRec - 1, adGMMAOsc, manLineColor(0), manLineStyle(0), manLineWidth(0), adGMMAOsc, adGMMAOsc)
				oPlot.PlotFullIndicator(0, oDP.NumRec - 1, adSMAGMMAOsc, manLineColor(1), manLineStyle(1), manLineWidth(1), adGMMAOsc, adGMMAOsc)

				' The oscillator array is passed here, and in the trailing arguments of both plot
				' calls, so the scaling follows the oscillator rather than the signal line.
				oPlot.PlotFullScaleAuto(adGMMAOsc, adGMMAOsc)
			End If
		End If

	End Sub


	Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
					ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

		If oDP.NumRec <= 0 Then Return False

		' On success the long and short outputs refer to one shared array object, because
		' assigning an array copies only the reference.
		GetEntryFilterData = indGMMAOscillator(oIndicators, 0, oDP.NumRec, oDP.ArrClose, afLongIndicator)
		If GetEntryFilterData Then
			afShortIndicator = afLongIndicator
		End If

		' The flag is set to False even when the calculation fails.
		bSeperateArrays = False

	End Function

	''' <summary>
	''' Returns False by default on every early exit. The output array is resized before the
	''' averages are computed, so a failed average leaves a zero-filled array.
	''' </summary>
	Friend Shared Function indGMMAOscillator(ByVal oIndicators As CIndicatorLibBase, _
							ByVal lStartRec As Int32, _
							ByVal lNumRec As Int32, _
							ByRef afClose() As Single, _
							ByRef afGMMAOsc() As Single) As Boolean
		Dim adAvg3() As Single
		Dim adAvg5() As Single
		Dim adAvg8() As Single
		Dim adAvg10() As Single
		Dim adAvg12() As Single
		Dim adAvg15() As Single

		Dim adAvg30() As Single
		Dim adAvg35() As Single
		Dim adAvg40() As Single
		Dim adAvg45() As Single
		Dim adAvg50() As Single
		Dim adAvg60() As Single

		Dim lRec As Int32

		Dim fVal1 As Single ' Avg3 through Avg15,  short term moving average
		Dim fVal2 As Single ' Avg30 through Avg60, longer term moving average

		' A negative start or a count of zero or less exits before afGMMAOsc is touched.
		If lStartRec < 0 Or lNumRec <= 0 Then Exit Function

		' The last index must fit in afClose; for example, start 0 with 100 records needs
		' UBound(afClose) of at least 99.
		If lStartRec + lNumRec - 1 < 0 Or lStartRec + lNumRec - 1 > UBound(afClose) Then Exit Function
		ReDim afGMMAOsc(lStartRec + lNumRec - 1)

		'Existing indicators are not used as they are getting complex and diverging from the approach they should be taking
		If Not oIndicators.indExpMovAvg(lStartRec, lNumRec, afClose, 60, adAvg60) Then Exit Function
		If Not oIndicators.indExpMovAvg(lStartRec, lNumRec, afClose, 3, adAvg3) Then Exit Function
		If Not oIndicators.indExpMovAvg(lStartRec, lNumRec, afClose, 5, adAvg5) Then Exit Function

		If Not oIndicators.indExpMovAvg(lStartRec, lNumRec, afClose, 8, adAvg8) Then Exit Function
		If Not oIndicators.indExpMovAvg(lStartRec, lNumRec, afClose, 10, adAvg10) Then Exit Function
		If Not oIndicators.indExpMovAvg(lStartRec, lNumRec, afClose, 12, adAvg12) Then Exit Function

		If Not oIndicators.indExpMovAvg(lStartRec, lNumRec, afClose, 15, adAvg15) Then Exit Function
		If Not oIndicators.indExpMovAvg(lStartRec, lNumRec, afClose, 30, adAvg30) Then Exit Function
		If Not oIndicators.indExpMovAvg(lStartRec, lNumRec, afClose, 35, adAvg35) Then Exit Function

		If Not oIndicators.indExpMovAvg(lStartRec, lNumRec, afClose, 40, adAvg40) Then Exit Function
		If Not oIndicators.indExpMovAvg(lStartRec, lNumRec, afClose, 45, adAvg45) Then Exit Function
		If Not oIndicators.indExpMovAvg(lStartRec, lNumRec, afClose, 50, adAvg50) Then Exit Function

		' The loop fills only from index lStartRec+60; when lNumRec is 60 or less it does not run,
		' and the function still returns True with all zeros.
		For lRec = lStartRec + 60 To lStartRec + lNumRec - 1
			fVal1 = adAvg3(lRec) + adAvg5(lRec) + adAvg8(lRec) + adAvg10(lRec) + adAvg12(lRec) + adAvg15(lRec)
			fVal2 = adAvg30(lRec) + adAvg35(lRec) + adAvg40(lRec) + adAvg45(lRec) + adAvg50(lRec) + adAvg60(lRec)
			' For example, a short sum of 612.0 and a long sum of 600.0 give 12.0; the value is
			' positive when the short group's total is above the long group's.
			afGMMAOsc(lRec) = fVal1 - fVal2
		Next

		indGMMAOscillator = True

	End Function

	''' <summary>
	''' Each parameter array has one element to match the count of 1 given to InitializeParameters,
	''' and the two display slots are blue for the oscillator and red for the signal line.
	''' </summary>
	Public Sub New()
		Dim avColors() As Color = {Color.Blue, Color.Red}
		Dim aLineStyle(1) As enuLineStyle
		Dim asParamNames() As String = {"Period"}
		Dim aParamTypes() As enuParamType = {enuParamType.Period}
		Dim afParamValues() As Single = {9.0F}
		Dim afOptMin() As Single = {3.0F}
		Dim afOptMax() As Single = {15.0F}
		Dim afOptStep() As Single = {3.0F}
		Dim abOptimize() As Boolean = {True}
		Dim afMinValues() As Single = {3.0F}
		Dim afMaxValues() As Single = {100.0F}

		MyBase.InitializeIndicator(enuIndicatorType.BinaryLibrary)

		MyBase.InitializeDescription("GMMA Oscillator", "GMMAOsc", "")

		MyBase.InitializeDisplaySettings(2, Nothing, avColors, aLineStyle, Nothing)

		MyBase.InitializeParameters(1, asParamNames, aParamTypes, afParamValues)

		MyBase.InitializeParameterDisplaySettings(afMinValues, afMaxValues, Nothing, Nothing, Nothing, Nothing)

		MyBase.InitializeOptimization(afOptMin, afOptMax, afOptStep, abOptimize)

	End Sub

End Class
#End Region
