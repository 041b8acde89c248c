' Signals Chaikin oscillator peaks and valleys beyond a symmetric level. A long fires on the first
' rise after a bar below -Level, and a short on the first fall after a bar above +Level, both
' marked at the oscillator value. RunSignals validates the range, computes the oscillator and
' passes it to GenerateSignalsCHAP, which keeps arm flags and a one-bar pause between signals.
' When plotting, the two levels, zero and the series range become scale lines.
Option Strict On
Option Explicit On

Imports System.Drawing
Imports CallaRo

Public Class CSystemCHAP
	Inherits CSystemBase

	Public Sub New()
		Const cDESCRIPTION As String = "The Chaikin oscillator combines price moves with volume to generate peaks " &
		"and valleys at points of extreme price moves on heavy volume.  The CHA-P system generates buy " &
		"and sell signals when the oscillator creates a peak or valley above and below a given threshold, " &
		"which is always above 500."
		Dim plColor(0) As Color
		plColor(0) = Color.DarkGray
		Dim plStyle(0) As enuLineStyle
		Dim asParamNames(0) As String
		asParamNames(0) = "Level"
		Dim aeParamTypes(0) As enuParamType
		' Level defaults to 2000 and optimizes from 500 to 3500 in steps of 500, which gives seven
		' values.
		Dim afDefaultValues() As Single = {2000.0F}
		Dim afMinValues() As Single = {500.0F}
		Dim afMaxValues() As Single = {3500.0F}
		Dim afStepValues() As Single = {500.0F}
		Dim abOptimize() As Boolean = {True}
		MyBase.InitializeSystem(enuSystemClass.Peakbreeder)
		Call MyBase.InitializeDescription("Chaikin Level Peaks", "CHA-P", cDESCRIPTION)
		Call MyBase.InitializeDisplaySettings(1, Nothing, plColor, plStyle)
		Call MyBase.InitializeParameters(1, asParamNames, aeParamTypes, afDefaultValues)
		Call MyBase.InitializeOptimization(afMinValues, afMaxValues, afStepValues, abOptimize)
	End Sub

	Public Overrides ReadOnly Property AdvisorText() As String
		Get
			Return "a Chaikin Level Peak"
		End Get
	End Property

	Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

		Return 25

	End Function

	Public Overrides Sub CreateSignals(lStartRec As Integer, lEndRec As Integer, oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As Callaro.CIndicatorLibBase)

		Call RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, bPlot:=False)

	End Sub

	Public Overrides Sub CreatePlot(oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase)

		Call RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, bPlot:=True)

	End Sub


	Private Sub RunSignals(lStartRec As Integer, lEndRec As Integer, oDP As CNSDPBase, oSignals As CSignalsBase,
	 oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase, bPlot As Boolean)

		Dim lNumRecs As Integer

		Dim lLevel1 As Single
		Dim lLevel2 As Single

		Dim afChaikin() As Single

		Dim lStartIndex As Integer

		Dim fMin As Single
		Dim fMax As Single

		Dim afPlotScaleValue(4) As Single
		Dim asPlotScaleLabel(4) As String

		' One Level parameter sets both thresholds. With 2000, longs need values below -2000 and
		' shorts need values above 2000.
		lLevel1 = (mafParamValue(0)) * -1.0F
		lLevel2 = mafParamValue(0)

		lNumRecs = lEndRec - lStartRec + 1

		' Each guard ends the run early, so an empty, reversed or negative range gives no signals.
		If lNumRecs <= 0 Then Exit Sub
		If lEndRec < 0 Then Exit Sub
		If lStartRec < 0 Then Exit Sub
		If lStartRec > lEndRec Then Exit Sub

		If Not (oIndicators.indChaikinOsc(lStartRec, lNumRecs, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, oDP.ArrVolume,
		 afChaikin)) Then Exit Sub

		Call GenerateSignalsCHAP(lStartRec, lEndRec, lLevel1, lLevel2, afChaikin, oSignals)

		If bPlot = True Then

			lStartIndex = modSystemSignals.GetStartIndex(afChaikin)

			fMin = oIndicators.indMin(lStartIndex, lNumRecs - lStartIndex, afChaikin)
			fMax = oIndicators.indMax(lStartRec, lNumRecs, afChaikin)

			' A flat series would give a scale of zero height, so it is widened by one each way.
			' For example, a constant 300 scales from 299 to 301.
			If fMin = fMax Then
				fMin = fMin - 1
				fMax = fMax + 1
			End If

			' The levels are labelled with their values, and the range lines carry no label.
			afPlotScaleValue(0) = lLevel1
			asPlotScaleLabel(0) = CStr(lLevel1)

			afPlotScaleValue(1) = 0.0F
			asPlotScaleLabel(1) = "0"

			afPlotScaleValue(2) = lLevel2
			asPlotScaleLabel(2) = CStr(lLevel2)

			afPlotScaleValue(3) = fMin
			asPlotScaleLabel(3) = ""

			afPlotScaleValue(4) = fMax
			asPlotScaleLabel(4) = ""

			Call oPlot.PlotFullScaleCustom(5, afPlotScaleValue, asPlotScaleLabel, afChaikin, afChaikin, True,
			 oPlot.Palette(enuPCDPalette.SystemPlot))

			Call oPlot.PlotFullIndicator(lStartRec, lEndRec, afChaikin, manLineColor(0),
			 manLineStyle(0), manLineWidth(0), afChaikin, afChaikin)

			Call oPlot.PlotFullSignals(CType(oSignals, CSignalsExBase), afChaikin, afChaikin)

		End If

	End Sub


	''' <summary>
	''' Reads afDest only and adds signals through oSignals. Arming and the one-bar pause follow the
	''' same rules as the CCI peak system.
	''' </summary>
	Private Shared Sub GenerateSignalsCHAP(lStartRec As Integer, lEndRec As Integer, fLevel1 As Single, fLevel2 As Single,
	 ByRef afDest() As Single, oSignals As CSignalsBase)

		Dim lRec As Integer

		Dim sPrev As Single

		Dim bLongArmed As Boolean
		Dim bShortArmed As Boolean
		Dim bSignalChartRec As Boolean
		Dim bSignalChartRecLast As Boolean
		Dim bValidCurrent As Boolean

		Dim lCurrentSignalType As Integer

		bValidCurrent = True
		bShortArmed = False
		bLongArmed = False
		bSignalChartRecLast = False
		bSignalChartRec = False
		lCurrentSignalType = 0

		' sPrev is seeded from lStartRec + 1, so the first bar compared is lStartRec + 2. A range
		' of fewer than three bars yields no signals.
		lRec = lStartRec + 1

		If lRec <= lEndRec Then
			sPrev = afDest(lRec)
			lRec = lRec + 1
		End If

		For lRec = lRec To lEndRec
			' Example with Level 2000: a long-armed series at -2300 then -2100 fires a long at
			' -2100 and arms the short side.
			If bSignalChartRecLast = False And bLongArmed = True And sPrev < fLevel1 And afDest(lRec) > sPrev Then
				bSignalChartRec = True
				Call oSignals.AddSignalToPlot(enuSignals.LongSig, lRec, afDest(lRec), enuPCDChartZone.None)
				lCurrentSignalType = +1
				bLongArmed = False
				bShortArmed = True
			ElseIf bSignalChartRecLast = False And bShortArmed = True And sPrev > fLevel2 And afDest(lRec) < sPrev Then
				bSignalChartRec = True
				Call oSignals.AddSignalToPlot(enuSignals.ShortSig, lRec, afDest(lRec), enuPCDChartZone.None)
				lCurrentSignalType = 2
				bShortArmed = False
				bLongArmed = True
			ElseIf sPrev > fLevel1 And afDest(lRec) < fLevel1 Then
				If lCurrentSignalType = +1 Or bValidCurrent = True Then
					lCurrentSignalType = 0
					bLongArmed = True
					bValidCurrent = False
				End If
			ElseIf sPrev < fLevel2 And afDest(lRec) > fLevel2 Then
				If lCurrentSignalType = 2 Or bValidCurrent = True Then
					lCurrentSignalType = 0
					bShortArmed = True
					bValidCurrent = False
				End If
			End If
			' The bar after a signal cannot signal, but arming still runs on it.
			If bSignalChartRec = True Then
				bSignalChartRecLast = True
				bSignalChartRec = False
			ElseIf bSignalChartRecLast = True Then
				bSignalChartRecLast = False
			End If
			sPrev = afDest(lRec)
		Next

	End Sub

End Class
