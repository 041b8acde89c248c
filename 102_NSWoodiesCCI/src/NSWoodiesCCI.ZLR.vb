Imports System.Drawing
Imports CallaRo
Public Class CSystemWCIZLR
	Inherits CSystemBase


#Region " Code Start - Do Not Edit "

	Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
		RunSignals(0, oDP.NumRec - 1, CInt(ParameterValue(0)), CInt(ParameterValue(1)), CInt(ParameterValue(2)), CInt(ParameterValue(3)), CInt(ParameterValue(4)), oDP, oSignals, oIndicators, oPlot, True, manLineColor, manLineStyle, manLineWidth)
	End Sub

	Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
		RunSignals(nStartRec, nEndRec, CInt(ParameterValue(0)), CInt(ParameterValue(1)), CInt(ParameterValue(2)), CInt(ParameterValue(3)), CInt(ParameterValue(4)), oDP, oSignals, oIndicators, Nothing, False, manLineColor, manLineStyle, manLineWidth)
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
		Const sSYSTEM_DESC As String = "The WCI-ZLR system generates signals upon a  ZLR on the CCI."

		' Settings arrays.
		Dim asLineLabel() As String
		Dim afLineColor() As Color
		Dim aenumLineStyle(2) As enuLineStyle
		Dim anLineWidth() As Short = {1, 1, 1}

		ReDim asLineLabel(2)

		' Initialize the system.
		InitializeSystem(enuSystemClass.Woodies)

		' Initialize general settings and display attributes.
		InitializeDescription("Woodies Zero Line Reject", _
		 "WCI-ZLR", sSYSTEM_DESC)
		asLineLabel(0) = "CCI"
		asLineLabel(1) = "Bullish ZLR"
		asLineLabel(2) = "Bearish ZLR"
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
		ReDim mastrParamName(4)
		ReDim maenumParamType(4)
		ReDim mafParamDefault(4)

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
		mastrParamName(3) = "Lookback"
		maenumParamType(3) = enuParamType.Periods
		mafParamDefault(3) = 15
		mastrParamName(4) = "Origin Threshold"
		maenumParamType(4) = enuParamType.General
		mafParamDefault(4) = 120

		' Send them off.
		InitializeParameters(5, mastrParamName, maenumParamType, mafParamDefault)

		''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
		' Parameter display arrays.
		''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

		' Parameter display settings.
		Dim mafParamIncrement() As Single
		Dim mafParamMaxViewConst() As Single

		' Initialize the parameters.
		ReDim mafParamIncrement(4)
		ReDim mafParamMaxViewConst(4)

		' Initialize parameter display settings.
		mafParamIncrement(0) = 2 : mafParamMaxViewConst(0) = 100
		mafParamIncrement(1) = 2 : mafParamMaxViewConst(1) = 100
		mafParamIncrement(2) = 2 : mafParamMaxViewConst(2) = 100
		mafParamIncrement(3) = 1 : mafParamMaxViewConst(3) = 20
		mafParamIncrement(4) = 0 : mafParamMaxViewConst(4) = 300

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

		ReDim mafOptIncrement(4)
		ReDim mafOptMaxViewConst(4)
		ReDim mafOptNoSinglesFlag(4)
		ReDim mabOptReversible(4)

		' Initialize optimization parameters.
		mafOptIncrement(0) = 2 : mafOptMaxViewConst(0) = 100 : mafOptNoSinglesFlag(0) = 1
		mafOptIncrement(1) = 2 : mafOptMaxViewConst(1) = 100 : mafOptNoSinglesFlag(1) = 1
		mafOptIncrement(2) = 2 : mafOptMaxViewConst(2) = 100 : mafOptNoSinglesFlag(2) = 1
		mafOptIncrement(3) = 1 : mafOptMaxViewConst(3) = 10 : mafOptNoSinglesFlag(3) = 1
		mafOptIncrement(4) = 0 : mafOptMaxViewConst(4) = 300 : mafOptNoSinglesFlag(4) = 1

		mabOptReversible(0) = False
		mabOptReversible(1) = False
		mabOptReversible(2) = False
		mabOptReversible(3) = False
		mabOptReversible(4) = False

		' Send them off.
		InitializeOptimization(mafOptIncrement, mafOptMaxViewConst, mafOptNoSinglesFlag, mabOptReversible)
	End Sub

	Private Shared Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, _
	 ByVal nCCIPeriods As Integer, ByVal fInnerThreshold As Single, _
	 ByVal fRejectMagnitude As Single, ByVal nLookback As Integer, _
	 ByVal fOriginThreshold As Single, _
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

		Dim nNotableIndex As Integer
		Dim fNotableAmplitude As Single
		Dim nNotableFollowThrough As Integer
		Dim nRec As Integer
		Dim bBelowInnerThreshold(nEndRec) As Boolean
		Dim afCCIBasedValues(3) As Single
		Dim asCCIBasedValues(3) As String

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

			nNotableFollowThrough = 0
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
					nNotableFollowThrough = nLookback
					fNotableAmplitude = afCCI1(nRec)
					nNotableIndex = nRec
				ElseIf afCCI1(nRec) > -fOriginThreshold And afCCI1(nRec - 1) < -fOriginThreshold Then
					nNotableFollowThrough = -nLookback
					fNotableAmplitude = afCCI1(nRec)
					nNotableIndex = nRec
				ElseIf nNotableFollowThrough > 0 Then
					nNotableFollowThrough = nNotableFollowThrough - 1
				ElseIf nNotableFollowThrough < 0 Then
					nNotableFollowThrough = nNotableFollowThrough + 1
				Else
					nNotableFollowThrough = 0
				End If
				bBelowInnerThreshold(nRec) = afCCI1(nRec) < fInnerThreshold And _
				 afCCI1(nRec) > -fInnerThreshold
				If nNotableFollowThrough > 0 And bBelowInnerThreshold(nRec) And _
				 afCCI1(nRec - 1) > fInnerThreshold Then
					fNotableAmplitude = afCCI1(nRec)
					nNotableIndex = nRec
				ElseIf nNotableFollowThrough > 0 And bBelowInnerThreshold(nRec) And _
				 afCCI1(nRec) < fNotableAmplitude Then
					fNotableAmplitude = afCCI1(nRec)
					nNotableIndex = nRec
				ElseIf nNotableFollowThrough > 0 And bBelowInnerThreshold(nRec - 1) And _
				 afCCI1(nRec) - fNotableAmplitude > fRejectMagnitude Then
					oSignals.AddSignal(enuSignals.Bullish, nRec)
					If bPlot Then _
					 oSignals.AddSignalToPlot(enuSignals.Bullish, nRec, 0, _
					 enuPCDChartZone.ChartZone)
					If bPlot Then
						oPlot.PlotFullLine(nNotableIndex - 1, fNotableAmplitude - 10, nNotableIndex + 1, fNotableAmplitude - 10, _
						 anColor(1), anStyle(1), anWidth(1), afPlotMax, afPlotMin)
					End If
					nNotableFollowThrough = 0
				ElseIf nNotableFollowThrough < 0 And bBelowInnerThreshold(nRec) And _
				 afCCI1(nRec - 1) < -fInnerThreshold Then
					fNotableAmplitude = afCCI1(nRec)
					nNotableIndex = nRec
				ElseIf nNotableFollowThrough < 0 And bBelowInnerThreshold(nRec) And _
				 afCCI1(nRec) > fNotableAmplitude Then
					fNotableAmplitude = afCCI1(nRec)
					nNotableIndex = nRec
				ElseIf nNotableFollowThrough < 0 And bBelowInnerThreshold(nRec - 1) And _
				 fNotableAmplitude - afCCI1(nRec) > fRejectMagnitude Then
					oSignals.AddSignal(enuSignals.Bearish, nRec)
					If bPlot Then _
					 oSignals.AddSignalToPlot(enuSignals.Bearish, nRec, 0, _
					 enuPCDChartZone.ChartZone)
					If bPlot Then
						oPlot.PlotFullLine(nNotableIndex - 1, fNotableAmplitude + 10, nNotableIndex + 1, fNotableAmplitude + 10, _
						 anColor(2), anStyle(2), anWidth(2), afPlotMax, afPlotMin)
					End If
					nNotableFollowThrough = 0
				ElseIf nNotableFollowThrough <> 0 And bBelowInnerThreshold(nRec - 1) And _
				 Not bBelowInnerThreshold(nRec) Then
					nNotableFollowThrough = 0
				End If
				If nNotableFollowThrough = 0 Then
					fNotableAmplitude = 0
					nNotableIndex = 0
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
