Imports System.Drawing
Imports CallaRo
Imports GartaRa
Public Class CSystemWCITLB
 Inherits CSystemBase

#Region " Shared Variables "
	Private mnSystemParms As Integer
	Private mnSystemLines As Integer

	Private mnNumSystemParms As Integer
	Private mnNumSystemLines As Integer

	Private Const mfLOWEST_VALUE As Single = -100
	Private Const mfCENTER_VALUE As Single = 0
	Private Const mfHIGHEST_VALUE As Single = 100

	Private Const mfINCREMENT_VALUE As Single = 20

	Private Const mfSHORT_ABOVE As Single = 80
	Private Const mfLONG_BELOW As Single = -80

	Private moInd As New CCCI
	Private moTrendlines As New CPatternTrendlines
#End Region

	Public Sub New()
		MyBase.New()

		Dim istrParms As modTLBSystemUtils.structParms
		Dim istrLines As modTLBSystemUtils.structLines
		Dim nNumParms As Integer
		Dim nNumLines As Integer
		Dim strParams() As String
		Dim aenumParamType() As enuParamType
		Dim afParamValue() As Single
		Dim afParamMin() As Single
		Dim afParamMax() As Single
		Dim abParamDriver() As Boolean
		Dim abOptReversible() As Boolean
		Dim afParamStep() As Single
		Dim aastrDrivenNames()() As String
		Dim aanDrivenParams()() As Integer
		Dim anParamDriversLoc() As Integer
		Dim astrLineName() As String
		Dim aacolColor() As Color
		Dim aenumLineStyle() As enuLineStyle

		' Prepare TLB Parameter structures.
		modTLBSystemUtils.PrepTLBParms(mfCENTER_VALUE, mfLOWEST_VALUE, mfHIGHEST_VALUE, _
		 mfINCREMENT_VALUE, mfSHORT_ABOVE, mfLONG_BELOW, _
		 mnNumSystemParms, mnNumSystemLines, istrParms, istrLines)

		' Parameterize the trendlines.
		modTLBSystemUtils.OverrideEditableParameters(moTrendlines)

		' Count base-class parameters.
		nNumParms = moInd.NumParameters + moTrendlines.NumUserParms + mnNumSystemParms

		' Initialize arrays.
		ReDim strParams(nNumParms - 1), aenumParamType(nNumParms - 1), afParamValue(nNumParms - 1), _
		 afParamMin(nNumParms - 1), afParamMax(nNumParms - 1), abParamDriver(nNumParms - 1), _
		 abOptReversible(nNumParms - 1), afParamStep(nNumParms - 1), aastrDrivenNames(nNumParms - 1), _
		 aanDrivenParams(nNumParms - 1), anParamDriversLoc(nNumParms - 1)
		nNumLines = moInd.NumLines + moTrendlines.NumLines + mnNumSystemLines
		ReDim astrLineName(nNumLines - 1), aacolColor(nNumLines - 1), aenumLineStyle(nNumLines - 1)

		' Store the offset for system parameters.
		mnSystemParms = nNumParms - mnNumSystemParms

		' Store the system lines offset.
		mnSystemLines = nNumLines - mnNumSystemLines

		' Load indicator, Trendline and System parameters.
		modTLBSystemUtils.LoadParameters(moInd, moTrendlines, nNumParms, _
		 strParams, aenumParamType, afParamValue, afParamMin, afParamMax, abParamDriver, _
		 abOptReversible, afParamStep, aastrDrivenNames, aanDrivenParams, anParamDriversLoc, istrParms)

		' Load indicator, Trendline, and System Display Lines.
		modTLBSystemUtils.LoadLines(moInd, moTrendlines, nNumLines, astrLineName, aacolColor, aenumLineStyle, istrLines)

		' Beautify CCI Display Parameters.
		afParamMin(0) = 6
		afParamMin(1) = 1
		afParamMin(2) = 2
		afParamMin(3) = 0
		afParamMin(4) = mfLOWEST_VALUE
		afParamMax(0) = 38
		afParamMax(1) = 7
		afParamMax(2) = 4
		afParamMax(3) = mfHIGHEST_VALUE
		afParamMax(4) = 0
		afParamValue(0) = 14
		afParamValue(1) = 7
		afParamValue(2) = 2
		afParamValue(3) = mfSHORT_ABOVE
		afParamValue(4) = mfLONG_BELOW
		abOptReversible(0) = True
		abOptReversible(1) = False
		abOptReversible(2) = False
		abOptReversible(3) = False
		abOptReversible(4) = False
		afParamStep(0) = 4
		afParamStep(1) = 1
		afParamStep(2) = 1
		afParamStep(3) = mfINCREMENT_VALUE
		afParamStep(4) = mfINCREMENT_VALUE

		' Publish general system description information.
		Dim strSystemName As String = "Woodies " & moInd.Name & "-" & moTrendlines.Name
		Dim strShortName As String = "WCI-TLB"
		Dim strDesc As String = "Woodies " & IIf(moInd.Description = "", moInd.Name, moInd.Description) & _
		 " - " & moTrendlines.Description
		InitializeDescription(strSystemName, strShortName, strDesc)

		' Initialize general system settings.
		InitializeParameters(nNumParms, strParams, aenumParamType, afParamValue)
		InitializeDisplaySettings(nNumLines, astrLineName, aacolColor, aenumLineStyle, Nothing)
		InitializeParameterDisplaySettings(afParamMin, afParamMax, abParamDriver, anParamDriversLoc, aanDrivenParams, aastrDrivenNames)
		InitializeOptimization(afParamMin, afParamMax, afParamStep, abOptReversible)
	End Sub

#Region " Code Start - Do Not Edit "
	Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase)
		Dim afAllIndi() As Single
		Dim aResults() As CPatternBase.TypePatternResult
		Dim bExtLines As Boolean = False
		Dim fInnerThreshold As Single
		Dim fExitMagnitude As Single
		Dim bFilterExit As Boolean = True

		' Publish our settings.
		modTLBSystemUtils.WriteParametersBack(Me, moInd, moTrendlines)

		' Extract our parameters.
		Dim nCCIPeriods As Integer = moInd.ParameterValue(0)
		fInnerThreshold = Me.ParameterValue(mnSystemParms + 0)
		fExitMagnitude = Me.ParameterValue(mnSystemParms + 1)

		' Calculate all indicators.
		If Not oIndicators.indCCI(0, oDP.NumRec, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, mafParamValue(0), afAllIndi) Then _
		 Exit Sub

		' Run the signals.
		aResults = modTLBSystemUtils.RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, Nothing, False, moTrendlines, moInd, afAllIndi)
		aResults = modTLBSystemUtils.FilterSignals(nStartRec, nEndRec, fInnerThreshold, fExitMagnitude, 0, bFilterExit, oDP, afAllIndi, aResults)

		' Record the signals.
		modTLBSystemUtils.RecordSignals(aResults, oDP, oSignals, afAllIndi)
	End Sub

	Public Overrides Sub CreatePlot(ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase)
		Dim afAllIndi() As Single
		Dim aResults() As CPatternBase.TypePatternResult
		Dim bExtLines As Boolean = False
		Dim fInnerThreshold As Single
		Dim fExitMagnitude As Single
		Dim bFilterExit As Boolean = True
		Dim afPlotMin() As Single
		Dim afPlotMax() As Single

		' Publish our settings.
		modTLBSystemUtils.WriteParametersBack(Me, moInd, moTrendlines)
		modTLBSystemUtils.WriteLinesBack(Me, moInd, moTrendlines)

		' Extract our parameters.
		Dim nCCIPeriods As Integer = moInd.ParameterValue(0)
		fInnerThreshold = Me.ParameterValue(mnSystemParms + 0)
		fExitMagnitude = Me.ParameterValue(mnSystemParms + 1)

		' Verify that we have at least one chart point in the DP arrays and
		' that indicator parameters are within range.
		If moInd.ParameterValue(0) <= 0 Or moInd.ParameterValue(0) > oDP.NumRec Then Exit Sub
		If oDP.NumRec <= 0 Then Exit Sub
		' Calculate all indicators.

		If Not oIndicators.indCCI(0, oDP.NumRec, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, mafParamValue(0), afAllIndi) Then _
		 Exit Sub

		' Set the plot arrays.
		afPlotMin = afAllIndi
		afPlotMax = afAllIndi

		' Run the signals.
		aResults = modTLBSystemUtils.RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True, moTrendlines, moInd, afAllIndi)
		aResults = modTLBSystemUtils.FilterSignals(0, oDP.NumRec - 1, fInnerThreshold, fExitMagnitude, 0, bFilterExit, oDP, afAllIndi, aResults)

		' Record the signals.
		modTLBSystemUtils.RecordSignals(aResults, oDP, oSignals, afAllIndi)

		' Plot the indicator.
		moInd.Plot(oDP, oIndicators, oPlot, Nothing)

		' Plot the signals and its significant events.
		modTLBSystemUtils.PlotSignals(aResults, oDP, oSignals, oIndicators, oPlot, True, moTrendlines, moInd, afAllIndi, afPlotMin, afPlotMax, False)

		' Plot the optimizable lines.
		If bExtLines Then modTLBSystemUtils.PlotPivots(afAllIndi, moTrendlines.ParameterValue(0), mnSystemLines, mnSystemLines, oPlot, oDP, manLineColor, manLineStyle, manLineWidth, afPlotMin, afPlotMax, oIndicators)
	End Sub
#End Region
End Class
