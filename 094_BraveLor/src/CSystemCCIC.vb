' Turns a Commodity Channel Index series into long and short signals when the CCI crosses back
' through fixed levels of -100 and +100, and draws the CCI with those levels when plotting.
' CreateSignals and CreatePlot both go through RunSignals, which gets the CCI from the indicator
' library and passes it to GenerateSignalsCCI. That function runs a small state machine whose arm
' flags decide which crossing may fire next. It returns the first valid bar so the plot can start
' there.
Option Strict On
Option Explicit On

Imports CallaRo
Imports PelviLix

Public Class CSystemCCIC
	Inherits CSystemBase

	Public Sub New()
		Const cDESCRIPTION As String = "Crossings from above +100 to the downside constitute a short and crossings " &
		 "from below -100 to the upside constitute a long.  The period used for CCI and crossover levels " &
		 "can be optimized."

		Dim plColor(2) As Drawing.Color
		plColor(0) = Drawing.Color.DarkGray
		plColor(1) = Drawing.Color.DarkGray
		plColor(2) = Drawing.Color.DarkGray

		Dim plStyle(2) As enuLineStyle

		Dim asParamNames(0) As String
		asParamNames(0) = "Periods"

		Dim aeParamTypes(0) As enuParamType
		aeParamTypes(0) = enuParamType.Periods

		Dim afDefaultValues(0) As Single
		afDefaultValues(0) = 13.0F

		' The period optimizes from 5 to 21 in steps of 4, giving 5, 9, 13, 17 and 21. The default
		' of 13 is one of those steps.
		Dim afMinValues(0) As Single
		afMinValues(0) = 5.0F
		Dim afStepValues(0) As Single
		afStepValues(0) = 4.0F
		Dim afMaxValues(0) As Single
		afMaxValues(0) = 21.0F

		Dim abOptimize(0) As Boolean
		abOptimize(0) = True

		Dim afScaleMinValue(0) As Single
		afScaleMinValue(0) = 5.0F
		Dim afScaleMaxValue(0) As Single
		afScaleMaxValue(0) = 100.0F

		Call InitializeSystem(enuSystemClass.Peakbreeder)
		Call InitializeDescription("Commodity Channel Index Crossover", "CCI-C", cDESCRIPTION)
		Call InitializeDisplaySettings(1, Nothing, plColor, plStyle)
		Call InitializeParameters(1, asParamNames, aeParamTypes, afDefaultValues)
		Call InitializeParameterDisplaySettings(afScaleMinValue, afScaleMaxValue)
		Call InitializeOptimization(afMinValues, afMaxValues, afStepValues, abOptimize)

	End Sub

	Public Overrides ReadOnly Property AdvisorText() As String
		Get
			Return "a CCI Crossover"
		End Get
	End Property

	Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

		' Two full periods plus one bar, so at the largest period of 21 this asks for 43 bars.
		Return CInt(afMaxParm(0)) * 2 + 1

	End Function

	Public Overrides Sub CreateSignals(lStartRec As Integer, lEndRec As Integer, oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase)

		' Signal runs cover only the requested range and pass no plot object, while CreatePlot
		' covers every record from 0.
		Call RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, bPlot:=False)

	End Sub

	Public Overrides Sub CreatePlot(oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase)

		Call RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, bPlot:=True)

	End Sub


	Private Sub RunSignals(lStartRec As Integer, lEndRec As Integer, oDP As CNSDPBase, oSignals As CSignalsBase,
	 oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase, bPlot As Boolean)

		Dim lCciPeriods As Integer
		Dim lNumRecs As Integer
		Dim lLevel1 As Single
		Dim lLevel2 As Single

		Dim afCCI() As Single

		Dim lStartIndex As Integer

		Dim afPlotScaleValue(3) As Single
		Dim asPlotScaleLabel(3) As String

		lCciPeriods = CInt(mafParamValue(0))

		lNumRecs = lEndRec - lStartRec + 1

		' An empty or reversed range, or a negative start, produces no signals.
		If lNumRecs <= 0 Or lStartRec < 0 Then Exit Sub

		lLevel1 = -100.0F
		lLevel2 = +100.0F

		' If the library cannot compute the CCI, nothing is signalled or drawn.
		If Not (oIndicators.indCCI(lStartRec, lNumRecs, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, lCciPeriods, afCCI)) Then Exit Sub

		' The returned value is the record of the first valid CCI. CreatePlot starts at 0, so
		' adding lStartRec still points at that record.
		lStartIndex = GenerateSignalsCCI(lLevel1, lLevel2, afCCI, oSignals, lStartRec, lEndRec)

		If bPlot = True Then

			' Scale lines sit at both trigger levels and at zero, each labelled with its rounded
			' value.
			afPlotScaleValue(0) = lLevel1
			afPlotScaleValue(1) = lLevel2

			asPlotScaleLabel(0) = Math.Round(lLevel1).ToString
			asPlotScaleLabel(1) = Math.Round(lLevel2).ToString

			afPlotScaleValue(2) = 0.0F
			asPlotScaleLabel(2) = CStr(0)

			Call oPlot.PlotFullScaleCustom(3, afPlotScaleValue, asPlotScaleLabel, afCCI, afCCI, True,
			 oPlot.Palette(enuPCDPalette.SystemPlot))

			Call oPlot.PlotFullIndicator(lStartRec + lStartIndex, lEndRec, afCCI, manLineColor(0),
			 manLineStyle(0), manLineWidth(0), afCCI, afCCI)

			Call oPlot.PlotFullSignals(CType(oSignals, CSignalsExBase), afCCI, afCCI)

		End If

	End Sub


	''' <summary>
	''' Adds a signal each time an armed crossing completes between lStartRec and lEndRec. A long is
	''' placed at fLevel1 and a short at flevel2, not at the CCI value.
	''' </summary>
	Private Shared Function GenerateSignalsCCI(fLevel1 As Single, flevel2 As Single, ByRef afData() As Single,
	 oSignals As CSignalsBase, lStartRec As Integer, lEndRec As Integer) As Integer

		Dim lRec As Integer

		Dim sPrev As Single

		Dim bLongArmed As Boolean
		Dim bShortArmed As Boolean
		Dim bSignalChartRecLast As Boolean
		Dim bSignalChartRec As Boolean
		Dim bValidCurrent As Boolean

		Dim lCurrentSignalType As Integer
		Dim lStartBar As Integer

		bValidCurrent = True
		bShortArmed = False
		bLongArmed = False
		bSignalChartRecLast = False
		bSignalChartRec = False
		lCurrentSignalType = 0
		sPrev = 0.0F
		lStartBar = 0

		' Leading records equal to Single.MinValue hold no CCI yet and are skipped. If every
		' record is skipped, the main loop never runs and 0 is returned.
		For lRec = lStartRec To lEndRec
			If afData(lRec) <> Single.MinValue Then Exit For
		Next

		If lRec <= lEndRec Then
			sPrev = afData(lRec)
			lStartBar = lRec
			lRec = lRec + 1
		End If

		For lRec = lRec To lEndRec
			' A long needs the long side armed, the previous bar at or below fLevel1 and this bar
			' above it. Example: after -120 the CCI rises to -90, so a long is posted and the
			' short side is armed.
			If bSignalChartRecLast = False And bLongArmed = True And sPrev <= fLevel1 And afData(lRec) > fLevel1 Then
				bSignalChartRec = True
				Call oSignals.AddSignalToPlot(enuSignals.LongSig, lRec, fLevel1, enuPCDChartZone.None)
				lCurrentSignalType = +1
				bLongArmed = False
				bShortArmed = True
			ElseIf bSignalChartRecLast = False And bShortArmed = True And sPrev >= flevel2 And afData(lRec) < flevel2 Then
				bSignalChartRec = True
				Call oSignals.AddSignalToPlot(enuSignals.ShortSig, lRec, flevel2, enuPCDChartZone.None)
				lCurrentSignalType = 2
				bShortArmed = False
				bLongArmed = True
			ElseIf sPrev >= fLevel1 And afData(lRec) < fLevel1 Then
				If lCurrentSignalType = +1 Or bValidCurrent = True Then
					lCurrentSignalType = 0
					bLongArmed = True
					bValidCurrent = False
				End If
			ElseIf sPrev <= flevel2 And afData(lRec) > flevel2 Then
				If lCurrentSignalType = 2 Or bValidCurrent = True Then
					lCurrentSignalType = 0
					bShortArmed = True
					bValidCurrent = False
				End If
			End If
			' The bar after a signal cannot signal, because bSignalChartRecLast blocks both signal
			' branches for one bar. The arming branches still run on that bar.
			If bSignalChartRec = True Then
				bSignalChartRecLast = True
				bSignalChartRec = False
			ElseIf bSignalChartRecLast = True Then
				bSignalChartRecLast = False
			End If
			sPrev = afData(lRec)
		Next

		Return lStartBar

	End Function

End Class
