' Signals CCI peaks and valleys beyond ±100: a long when the CCI turns up while below -100, and a
' short when it turns down while above +100. Each signal is placed at the CCI value on the turning
' bar. CreateSignals and CreatePlot both use RunSignals, which computes the CCI and starts
' GenerateSignalsCCIP two periods in. Arming flags and a one-bar pause after each signal govern
' which turn may fire. Plotting adds scale lines at the levels, at zero and at the series range.
Option Strict On
Option Explicit On

Imports System.Drawing
Imports CallaRo
Imports PelviLix

Public Class CSystemCCIP
	Inherits CSystemBase

	Public Sub New()
		Const cDESCRIPTION As String = "The Commodity Channel Index is an oscillator based on the average price " &
		 "over n periods.  The CCI-P system generates buy and sell signals when the CCI oscillator " &
		 "moves above 100 and below -100, then reverses to form a pk."

		Dim plColor(0) As Color
		plColor(0) = Color.DarkGray

		Dim plStyle(0) As enuLineStyle

		Dim asParamNames(0) As String
		asParamNames(0) = "Periods"

		Dim aeParamTypes(0) As enuParamType
		aeParamTypes(0) = enuParamType.Periods

		Dim afDefaultValues(0) As Single
		afDefaultValues(0) = 13.0F

		Dim afMinValues(0) As Single
		afMinValues(0) = 5.0F
		Dim afStepValues(0) As Single
		afStepValues(0) = 4.0F
		Dim afMaxValues(0) As Single
		' Optimization covers periods 5, 9, 13, 17 and 21.
		afMaxValues(0) = 21.0F

		Dim abOptimize(0) As Boolean
		abOptimize(0) = True

		Dim afScaleMinValue(0) As Single
		afScaleMinValue(0) = 5.0F
		Dim afScaleMaxValue(0) As Single
		afScaleMaxValue(0) = 100.0F

		Call InitializeSystem(enuSystemClass.Peakbreeder)
		Call InitializeDescription("Commodity Channel Index Peaks", "CCI-P", cDESCRIPTION)
		Call InitializeDisplaySettings(1, Nothing, plColor, plStyle)
		Call InitializeParameters(1, asParamNames, aeParamTypes, afDefaultValues)
		Call InitializeParameterDisplaySettings(afScaleMinValue, afScaleMaxValue)
		Call InitializeOptimization(afMinValues, afMaxValues, afStepValues, abOptimize)

	End Sub

	Public Overrides ReadOnly Property AdvisorText() As String
		Get
			Return "a Commodity Channel Index Peak"
		End Get
	End Property

	Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

		' Two full periods, so the largest period of 21 gives 42 bars. This is the same two-period
		' span RunSignals skips before scanning.
		Return CInt(afMaxParm(0)) * 2

	End Function

	Public Overrides Sub CreateSignals(lStartRec As Integer, lEndRec As Integer, oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase)

		Call RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, bPlot:=False)

	End Sub

	Public Overrides Sub CreatePlot(oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase)

		Call RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, bPlot:=True)

	End Sub


	Private Sub RunSignals(lStartRec As Integer, lEndRec As Integer, oDP As CNSDPBase, oSignals As CSignalsBase,
	 oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase, bPlot As Boolean)

		Dim lCciPeriods As Integer
		Dim lNumRecs As Integer

		Dim lLevel1 As Integer
		Dim lLevel2 As Integer

		Dim afCCI() As Single

		Dim lStartIndex As Integer

		Dim fMin As Single
		Dim fMax As Single

		Dim afPlotScaleValue(4) As Single
		Dim asPlotScaleLabel(4) As String

		lCciPeriods = CInt(mafParamValue(0))

		lNumRecs = lEndRec - lStartRec + 1

		' The period must be at least 1, and the range must reach two periods past its start. With
		' lStartRec 0 and 13 periods, lEndRec must be at least 25, the record where the scan seeds
		' sPrev.
		If lNumRecs <= 0 Or lCciPeriods < 1 Or lStartRec + (lCciPeriods * 2) - 1 > lEndRec Then Exit Sub

		lLevel1 = -100
		lLevel2 = +100

		If Not (oIndicators.indCCI(lStartRec, lNumRecs, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, lCciPeriods, afCCI)) Then Exit Sub

		' Because the scan starts at lStartRec + 2*periods - 1, earlier CCI values are never
		' tested for signals.
		Call GenerateSignalsCCIP(lStartRec + (lCciPeriods * 2) - 1, lEndRec, lLevel1, lLevel2, afCCI, oSignals)

		If bPlot = True Then

			' The minimum is taken from the start index onward, while the maximum spans the whole
			' range. Both become unlabelled scale lines beside the labelled -100, 0 and +100.
			lStartIndex = modSystemSignals.GetStartIndex(afCCI)

			fMin = oIndicators.indMin(lStartRec + lStartIndex, lNumRecs - lStartIndex, afCCI)
			fMax = oIndicators.indMax(lStartRec, lNumRecs, afCCI)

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

			Call oPlot.PlotFullScaleCustom(5, afPlotScaleValue, asPlotScaleLabel, afCCI, afCCI, True,
			 oPlot.Palette(enuPCDPalette.SystemPlot))

			Call oPlot.PlotFullIndicator(lStartRec + lStartIndex, lEndRec, afCCI, manLineColor(0),
			 manLineStyle(0), manLineWidth(0), afCCI, afCCI)

			Call oPlot.PlotFullSignals(CType(oSignals, CSignalsExBase), afCCI, afCCI)

		End If

	End Sub


	''' <summary>
	''' Compares each bar with the previous one from lStartRec + 1 to lEndRec. afDest is only read
	''' here.
	''' </summary>
	Private Shared Sub GenerateSignalsCCIP(lStartRec As Integer, lEndRec As Integer, lLevel1 As Integer, lLevel2 As Integer,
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

		sPrev = afDest(lStartRec)

		For lRec = lStartRec + 1 To lEndRec
			' A long fires on the first rise after a bar below lLevel1, but only while longs are
			' armed. Example: -130 then -115 gives a long at -115 and arms the short side.
			If bSignalChartRecLast = False And afDest(lRec) > sPrev And sPrev < lLevel1 And bLongArmed = True Then
				bSignalChartRec = True
				Call oSignals.AddSignalToPlot(enuSignals.LongSig, lRec, afDest(lRec), enuPCDChartZone.None)
				lCurrentSignalType = +1
				bLongArmed = False
				bShortArmed = True
			ElseIf bSignalChartRecLast = False And afDest(lRec) < sPrev And sPrev > lLevel2 And bShortArmed = True Then
				bSignalChartRec = True
				Call oSignals.AddSignalToPlot(enuSignals.ShortSig, lRec, afDest(lRec), enuPCDChartZone.None)
				lCurrentSignalType = 2
				bShortArmed = False
				bLongArmed = True
			ElseIf sPrev > lLevel1 And afDest(lRec) < lLevel1 Then
				If lCurrentSignalType = +1 Or bValidCurrent = True Then
					lCurrentSignalType = 0
					bLongArmed = True
					bValidCurrent = False
				End If
			ElseIf sPrev < lLevel2 And afDest(lRec) > lLevel2 Then
				If lCurrentSignalType = 2 Or bValidCurrent = True Then
					lCurrentSignalType = 0
					bShortArmed = True
					bValidCurrent = False
				End If
			End If
			' The bar after a signal cannot signal again, though arming still updates on that bar.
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
