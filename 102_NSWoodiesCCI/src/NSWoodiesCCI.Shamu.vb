Imports System.Drawing
Imports CallaRo
Imports GartaRa

Public Class CSystemWCIShamu
	Inherits CSystemBase


#Region " Code Start - Do Not Edit "

	Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
		RunSignals(0, oDP.NumRec - 1, CInt(ParameterValue(0)), CInt(ParameterValue(1)), CInt(ParameterValue(2)), CInt(ParameterValue(3)), CInt(ParameterValue(4)), CInt(ParameterValue(5)), oDP, oSignals, oIndicators, oPlot, True, manLineColor, manLineStyle, manLineWidth)
	End Sub

	Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
		RunSignals(nStartRec, nEndRec, CInt(ParameterValue(0)), CInt(ParameterValue(1)), CInt(ParameterValue(2)), CInt(ParameterValue(3)), CInt(ParameterValue(4)), CInt(ParameterValue(5)), oDP, oSignals, oIndicators, Nothing, False, manLineColor, manLineStyle, manLineWidth)
	End Sub

	Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
		Return afMaxParam(0)
	End Function

#End Region

	Public Sub New()
		' Instantiate base-class contents.
		MyBase.New()

		''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
		' General system description and settings.
		''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
		Const sSYSTEM_DESC As String = "The Shamu system generates signals upon a ZigZag near the Zero Line of the CCI."

		' Settings arrays.
		Dim asLineLabel() As String
		Dim afLineColor() As Color
		Dim aenumLineStyle(2) As enuLineStyle
		Dim anLineWidth() As Short = {1, 1, 1}

		ReDim asLineLabel(2)

		' Initialize the system.
		InitializeSystem(enuSystemClass.Woodies)

		' Initialize general settings and display attributes.
		InitializeDescription("Woodies Shamu", _
		 "WCI-Shamu", sSYSTEM_DESC)
		ReDim asLineLabel(2)
		asLineLabel(0) = "CCI"
		asLineLabel(1) = "Bullish Shamu"
		asLineLabel(2) = "Bearish Shamu"
		ReDim afLineColor(2)
		afLineColor(0) = Color.Black
		afLineColor(1) = Color.Green
		afLineColor(2) = Color.Red
		InitializeDisplaySettings(3, asLineLabel, afLineColor, aenumLineStyle, anLineWidth)

		''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
		' Output parameters.
		''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

		' Parameter settings arrays.
		Dim mastrParamName() As String
		Dim maenumParamType() As enuParamType
		Dim mafParamDefault() As Single

		' Initialize the parameters.
		ReDim mastrParamName(5)
		ReDim maenumParamType(5)
		ReDim mafParamDefault(5)

		' Initialize the parameter settings.
		mastrParamName(0) = "CCI Periods"
		maenumParamType(0) = enuParamType.Periods
		mafParamDefault(0) = 14
		mastrParamName(1) = "Inner Threshold"
		maenumParamType(1) = enuParamType.General
		mafParamDefault(1) = 50
		mastrParamName(2) = "Reject Magnitude"
		maenumParamType(2) = enuParamType.General
		mafParamDefault(2) = 10
		mastrParamName(3) = "Exit Magnitude"
		maenumParamType(3) = enuParamType.General
		mafParamDefault(3) = 10
		mastrParamName(4) = "Lookback"
		maenumParamType(4) = enuParamType.Periods
		mafParamDefault(4) = 15
		mastrParamName(5) = "Origin Threshold"
		maenumParamType(5) = enuParamType.General
		mafParamDefault(5) = 120

		' Send them off.
		InitializeParameters(6, mastrParamName, maenumParamType, mafParamDefault)

		''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
		' Parameter display arrays.
		''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

		' Parameter display settings.
		Dim mafParamIncrement() As Single
		Dim mafParamMaxViewConst() As Single

		' Initialize the parameters.
		ReDim mafParamIncrement(5)
		ReDim mafParamMaxViewConst(5)

		' Initialize parameter display settings.
		mafParamIncrement(0) = 2 : mafParamMaxViewConst(0) = 100
		mafParamIncrement(1) = 2 : mafParamMaxViewConst(1) = 100
		mafParamIncrement(2) = 2 : mafParamMaxViewConst(2) = 100
		mafParamIncrement(3) = 2 : mafParamMaxViewConst(3) = 100
		mafParamIncrement(4) = 1 : mafParamMaxViewConst(4) = 20
		mafParamIncrement(5) = 0 : mafParamMaxViewConst(5) = 300

		' Send them off.
		InitializeParameterDisplaySettings(mafParamIncrement, mafParamMaxViewConst)

		''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
		' Optimization arrays.
		''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

		' Optimization settings.
		Dim mafOptIncrement() As Single
		Dim mafOptMaxViewConst() As Single
		Dim mafOptNoSinglesFlag() As Single
		Dim mabOptReversible() As Boolean

		ReDim mafOptIncrement(5)
		ReDim mafOptMaxViewConst(5)
		ReDim mafOptNoSinglesFlag(5)
		ReDim mabOptReversible(5)

		' Initialize optimization parameters.
		mafOptIncrement(0) = 2 : mafOptMaxViewConst(0) = 100 : mafOptNoSinglesFlag(0) = 1
		mafOptIncrement(1) = 2 : mafOptMaxViewConst(1) = 100 : mafOptNoSinglesFlag(1) = 1
		mafOptIncrement(2) = 2 : mafOptMaxViewConst(2) = 100 : mafOptNoSinglesFlag(2) = 1
		mafOptIncrement(3) = 2 : mafOptMaxViewConst(3) = 100 : mafOptNoSinglesFlag(3) = 1
		mafOptIncrement(4) = 1 : mafOptMaxViewConst(4) = 20 : mafOptNoSinglesFlag(4) = 1
		mafOptIncrement(5) = 0 : mafOptMaxViewConst(5) = 300 : mafOptNoSinglesFlag(5) = 1

		mabOptReversible(0) = False
		mabOptReversible(1) = False
		mabOptReversible(2) = False
		mabOptReversible(3) = False
		mabOptReversible(4) = False
		mabOptReversible(5) = False

		' Send them off.
		InitializeOptimization(mafOptIncrement, mafOptMaxViewConst, mafOptNoSinglesFlag, mabOptReversible)
	End Sub

	Private Shared Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, _
	 ByVal nCCIPeriods As Integer, ByVal fInnerThreshold As Single, _
	 ByVal fRejectMagnitude As Single, ByVal fExitMagnitude As Single, _
	 ByVal nLookback As Integer, ByVal fOriginThreshold As Single, _
	 ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, _
	 ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean, _
	 ByVal anColor() As Integer, ByVal anStyle() As enuLineStyle, ByVal anWidth() As Short)
		' Set the calculate range;
		Dim nCalcRange As Integer
		Dim nNumRec As Integer
		Dim afCCI1() As Single

		'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
		' Analyzed indicators and generated series and shared vars
		' (writable) used in signal detection.
		Dim afPlotMax(nEndRec) As Single
		Dim afPlotMin(nEndRec) As Single

		'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

		Dim fChangeSinceZigLow As Single
		Dim fChangeSinceZigHigh As Single
		Dim nZigLowIndex As Integer
		Dim nZigHighIndex As Integer
		Dim nFollowThrough As Integer
		Dim nRec As Integer
		Dim bBelowInnerThreshold(nEndRec) As Boolean
		Dim bZigHighSignal As Boolean
		Dim bZigLowSignal As Boolean
		Dim afCCIBasedValues(3) As Single
		Dim asCCIBasedValues(3) As String
		Dim bHighReady As Boolean
		Dim bLowReady As Boolean

		asCCIBasedValues(0) = fOriginThreshold
		asCCIBasedValues(1) = -fOriginThreshold
		asCCIBasedValues(2) = fInnerThreshold
		asCCIBasedValues(3) = -fInnerThreshold
		afCCIBasedValues(0) = fOriginThreshold
		afCCIBasedValues(1) = -fOriginThreshold
		afCCIBasedValues(2) = fInnerThreshold
		afCCIBasedValues(3) = -fInnerThreshold
		nNumRec = nEndRec - nStartRec + 1
		nCalcRange = nStartRec + 2 * nCCIPeriods
		If nCalcRange < nEndRec Then
			' Calculate required Interest Detector CCI.
			If Not oIndicators.indCCI(nStartRec, nNumRec, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, nCCIPeriods, afCCI1) _
			 Then Exit Sub

			nFollowThrough = 0
			fChangeSinceZigLow = 0
			nZigLowIndex = 0
			fChangeSinceZigHigh = 0
			nZigHighIndex = 0
			For nRec = 0 To nCalcRange - 1
				afCCI1(nRec) = 0
			Next
			For nRec = 0 To nEndRec
				afPlotMin(nRec) = 300
				afPlotMax(nRec) = -300
				bBelowInnerThreshold(nRec) = False
			Next

			' Detect all signals.
			For nRec = nCalcRange To nEndRec
				If afCCI1(nRec) < fOriginThreshold And afCCI1(nRec - 1) > fOriginThreshold Then
					nFollowThrough = nLookback
					fChangeSinceZigHigh = -300
					bHighReady = False
				ElseIf afCCI1(nRec) > -fOriginThreshold And afCCI1(nRec - 1) < -fOriginThreshold Then
					nFollowThrough = -nLookback
					fChangeSinceZigHigh = 300
					bLowReady = False
				ElseIf nFollowThrough > 0 Then
					nFollowThrough -= 1
				ElseIf nFollowThrough < 0 Then
					nFollowThrough += 1
				Else
					nFollowThrough = 0
				End If
				bZigHighSignal = bZigHighSignal Or ((fChangeSinceZigHigh - fChangeSinceZigLow > fRejectMagnitude) And _
				 (fChangeSinceZigHigh - afCCI1(nRec) > fExitMagnitude))
				bZigLowSignal = bZigLowSignal Or ((fChangeSinceZigLow - fChangeSinceZigHigh > fRejectMagnitude) And _
				 (afCCI1(nRec) - fChangeSinceZigHigh > fExitMagnitude))
				bZigHighSignal = bZigHighSignal And bHighReady And (Math.Abs(fChangeSinceZigLow) < fInnerThreshold) And _
				 (Math.Abs(fChangeSinceZigHigh) < fInnerThreshold)
				bZigHighSignal = bZigHighSignal And (nFollowThrough > 0)
				bZigLowSignal = bZigLowSignal And bLowReady And (Math.Abs(fChangeSinceZigLow) < fInnerThreshold) And _
				 (Math.Abs(fChangeSinceZigHigh) < fInnerThreshold)
				bZigLowSignal = bZigLowSignal And (nFollowThrough < 0)

				' Fire the signals.
				If bZigHighSignal Then
					oSignals.AddSignal(enuSignals.Bearish, nRec)
					If bPlot Then
						oSignals.AddSignalToPlot(enuSignals.Bearish, nRec, 0, _
						 enuPCDChartZone.ChartZone)
						oPlot.PlotFullLine(nZigLowIndex, fChangeSinceZigLow, nZigHighIndex, fChangeSinceZigHigh, _
						 anColor(2), anStyle(2), anWidth(2), afPlotMax, afPlotMin)
					End If
					nFollowThrough = 0
				ElseIf bZigLowSignal Then
					oSignals.AddSignal(enuSignals.Bullish, nRec)
					If bPlot Then
						oSignals.AddSignalToPlot(enuSignals.Bullish, nRec, 0, _
						 enuPCDChartZone.ChartZone)
						oPlot.PlotFullLine(nZigLowIndex, fChangeSinceZigLow, nZigHighIndex, fChangeSinceZigHigh, _
						 anColor(1), anStyle(1), anWidth(1), afPlotMax, afPlotMin)
					End If
					nFollowThrough = 0
				End If

				bBelowInnerThreshold(nRec) = afCCI1(nRec) < fInnerThreshold And (afCCI1(nRec) > -fInnerThreshold)
				If nFollowThrough > 0 And bBelowInnerThreshold(nRec) Then
					If Not bBelowInnerThreshold(nRec - 1) Or afCCI1(nRec) < fChangeSinceZigLow Then
						fChangeSinceZigLow = afCCI1(nRec)
						nZigLowIndex = nRec
					ElseIf afCCI1(nRec) > fChangeSinceZigHigh Then
						fChangeSinceZigHigh = afCCI1(nRec)
						nZigHighIndex = nRec
						If fChangeSinceZigHigh - fChangeSinceZigLow > fRejectMagnitude Then
							bHighReady = True
						End If
					End If
				ElseIf nFollowThrough < 0 And bBelowInnerThreshold(nRec) Then
					If Not bBelowInnerThreshold(nRec - 1) Or afCCI1(nRec) > fChangeSinceZigLow Then
						fChangeSinceZigLow = afCCI1(nRec)
						nZigLowIndex = nRec
					ElseIf afCCI1(nRec) < fChangeSinceZigHigh Then
						fChangeSinceZigHigh = afCCI1(nRec)
						nZigHighIndex = nRec
						If fChangeSinceZigLow - fChangeSinceZigHigh > fRejectMagnitude Then
							bLowReady = True
						End If
					End If
				End If
				If bBelowInnerThreshold(nRec - 1) And Not bBelowInnerThreshold(nRec) Then
					nFollowThrough = 0
				End If
				If nFollowThrough = 0 Then
					fChangeSinceZigLow = 0
					nZigLowIndex = 0
					fChangeSinceZigHigh = 0
					nZigHighIndex = 0
				End If
			Next

			' Load plot arrays.
			If bPlot Then
				For nRec = 0 To nEndRec
					If afCCI1(nRec) > 300 Then afCCI1(nRec) = 300
					If afCCI1(nRec) < -300 Then afCCI1(nRec) = -300
				Next nRec
				' Set PMIN, PMAX, PCFY.
				oPlot.PlotFullScaleAuto(afPlotMax, afPlotMin)
				oPlot.PlotFullScaleCustom(4, afCCIBasedValues, asCCIBasedValues, afPlotMax, afPlotMin, False, 3)
				oPlot.PlotFullSignals(oSignals, afPlotMax, afPlotMin)
				oPlot.PlotFullIndicator(nCalcRange, oDP.NumRec - 1, afCCI1, anColor(0), anStyle(0), _
				 anWidth(0), afPlotMax, afPlotMin)
			End If
		End If
	End Sub

End Class
