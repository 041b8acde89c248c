' Swing-13 system that takes a 6-period price rate of change of the closes and marks exit-long and
' exit-short signals when it turns back from beyond the levels -9 and 9. CreateSignals runs
' RunSignals over a given range without plotting, and CreatePlot runs it over all records with
' plotting. RunSignals computes the indicator and hands it to GenerateSignalsROCC, which also
' overwrites the first values with Single.MinValue markers. When plotting, RunSignals uses
' GetStartIndex to begin drawing after those markers.
Option Strict On
Option Explicit On

Imports System.Drawing
Imports CallaRo

Public Class CSystemSwing13 : Inherits CSystemBase

	'**********************************************************************************
	'	CSystemSwing13.New
	'___________________________________________________________________________________
	'
	'	Description:	Set basic properties
	'**********************************************************************************
	Public Sub New()
		Const sHELP_TEXT As String = "Swing-13 system."
		' A single dark gray line and one default style element, matching the line count of 1
		' passed below.
		Dim acolDefLineColor() As Color = {Color.DarkGray}
		Dim aenumLineStyle(0) As enuLineStyle

		'	Set system class
		Call InitializeSystem(enuSystemClass.ecsTwoSidedSystem)

		'	Set description options
		Call InitializeDescription("Swing-13", "SWING-13", sHELP_TEXT)

		' Initialize display
		'	Max number of indicator lines to plot
		'	a default line color array
		'	a default line style array
		Call InitializeDisplaySettings(1, Nothing, acolDefLineColor, aenumLineStyle, Nothing)

	End Sub

	Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

		' Matches the 6-period rate of change in RunSignals; afMaxParm is not read.
		Return 6

	End Function

	'******************************************************************************************
	'	CSystemSwing13.CreateSignals
	'__________________________________________________________________________________________
	'
	'	Description:	Calculate system conditions and mark buy/sell signals in signal pool
	'******************************************************************************************
	Public Overrides Sub CreateSignals(ByVal lStartRec As Int32, ByVal lEndRec As Int32, _
												  ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, _
												  ByVal oIndicators As CIndicatorLibBase)

		RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

	End Sub

	'**********************************************************************************
	'	CSystemSwing13.CreatePlot
	'___________________________________________________________________________________
	'
	'	Description:	Calculate system conditions and draw indicator on the chart
	'**********************************************************************************
	Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, _
												ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

		Call RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

	End Sub

	'**********************************************************************************
	'	CSystemSwing13.RunSignals
	'___________________________________________________________________________________
	'
	'	Description:	Calculate system conditions and create the signals or plot the indicator
	'**********************************************************************************
	Private Sub RunSignals(ByVal lStartRec As Int32, ByVal lEndRec As Int32, _
			 ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, _
			 ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, _
			 ByVal bPlot As Boolean)

		Dim afROCC() As Single
		Dim fLevel1, fLevel2 As Single
		Dim afY(4) As Single
		Dim asY(4) As String
		Dim lNumRec As Int32

		' Indicator Parameters
		Const lPeriods As Int32 = 6

		' Set the signal levels
		fLevel1 = -9
		fLevel2 = 9

		'	Do not process without enough records
		lNumRec = (lEndRec - lStartRec) + 1
		' More records than periods are needed: start 0 and end 6 give 7 records and proceed,
		' while end 5 gives 6 and returns with no signals.
		If lNumRec <= 0 Or lPeriods < 1 Or lNumRec <= lPeriods Then Exit Sub

		'	Calculate indicators
		If Not oIndicators.indPriceRateOfChange(lStartRec, lNumRec, oDP.ArrClose, lPeriods, afROCC) Then Exit Sub

		'	Generate signals
		Call GenerateSignalsROCC(lPeriods, lStartRec, lEndRec, fLevel1, fLevel2, afROCC, oSignals)

		' Draw ROCC indicator
		If bPlot Then

			Dim lStartCalcRec As Int32
			Dim fMin As Single, fMax As Single

			' Skipping the Single.MinValue markers starts the minimum and the drawn line at the
			' first real value. The maximum can span the full range because those markers never
			' raise it.
			lStartCalcRec = GetStartIndex(afROCC)

			fMin = oIndicators.indMin(lStartRec + lStartCalcRec, lNumRec - lStartCalcRec, afROCC)
			fMax = oIndicators.indMax(lStartRec, lNumRec, afROCC)

			' A flat series would give a zero-height scale, so it is widened by 1 each way; for
			' example 3 and 3 become 2 and 4.
			If fMin = fMax Then
				fMin -= 1.0F
				fMax += 1.0F
			End If

			' Of the five scale values, the two signal levels and zero carry labels, while the min
			' and max entries have no label text.
			afY(0) = fLevel1 : asY(0) = fLevel1.ToString
			afY(1) = 0.0F : asY(1) = "0"
			afY(2) = fLevel2 : asY(2) = fLevel2.ToString
			afY(3) = fMin
			afY(4) = fMax

			Call oPlot.PlotFullScaleCustom(CShort(UBound(afY) + 1), afY, asY, _
													 Nothing, Nothing, True, oPlot.Palette(enuPCDPalette.ecsIndicatorPalette))

			Call oPlot.PlotFullIndicator(lStartRec + lStartCalcRec, lEndRec, afROCC, _
													manLineColor(0), manLineStyle(0), manLineWidth(0), Nothing, Nothing)
			Call oPlot.PlotFullSignals(CType(oSignals, CSignalsExBase), Nothing, Nothing)

		End If

	End Sub
	'**********************************************************************************
	'	CSystemSwing13.GenerateSignalsROCC
	'___________________________________________________________________________________
	'
	'	Description:	Generates signals from ROCC
	'	Usage:			Call GenerateSignalsROCC(lLookback, lStartRec, lEndRec, fLevel1, fLevel2, _
	'												  afROCC, oSignals)
	'**********************************************************************************
	Private Shared Sub GenerateSignalsROCC(ByVal lPeriods As Int32, ByVal lStartRec As Int32, _
													  ByVal lEndRec As Int32, ByVal fLevel1 As Single, _
													  ByRef fLevel2 As Single, ByRef afDest() As Single, _
													  ByVal oSignals As CSignalsBase)

		' bRule1 waits for the indicator to turn up from below fLevel1 and emits exit long. bRule2
		' waits for a turn down from above fLevel2 and emits exit short. Each emission arms the
		' opposite rule. A crossing below fLevel1 or above fLevel2 arms its rule only on the first
		' crossing or after the matching exit.
		Dim fPrevValue As Single
		Dim nPrevSignal As Int32
		Dim lRec As Int32
		Dim bTransition As Boolean
		Dim bRule1 As Boolean
		Dim bRule2 As Boolean

		bTransition = True
		bRule1 = False
		bRule2 = False

		' Marks records lStartRec through lStartRec + lPeriods - 1 as unset by writing Single.MinValue into
		' the indicator array itself. GetStartIndex later skips these values when plotting.
		For lRec = lStartRec To lStartRec + lPeriods - 1

			afDest(lRec) = Single.MinValue

		Next lRec

		' The last marked record was just set to Single.MinValue, so the search always moves past
		' it. If no value is set, lRec ends past lEndRec and no signals are made.
		For lRec = lStartRec + lPeriods - 1 To lEndRec

			' Get initial value that is set
			If Not afDest(lRec) = Single.MinValue Then Exit For

		Next lRec

		If Not lRec > lEndRec Then
			fPrevValue = afDest(lRec)
			lRec += 1
		End If

		While lRec <= lEndRec

			' Only one branch runs per record, so an armed rule's turn test beats a new crossing
			' on the same bar. For example, -5, -10, -12, -11 arms bRule1 at -10, skips -12 while
			' it is still falling, and emits exit long at -11.
			If (bRule1 = True) AndAlso (fPrevValue < fLevel1) AndAlso (afDest(lRec) > fPrevValue) Then
				Call oSignals.AddSignalToPlot(enuSignals.ecsExitLong, lRec, afDest(lRec), enuPCDChartZone.enuChartZoneSystemPlot)
				nPrevSignal = enuSignals.ecsExitLong
				bRule1 = False
				bRule2 = True
			ElseIf (bRule2 = True) AndAlso (fPrevValue > fLevel2) AndAlso (afDest(lRec) < fPrevValue) Then
				Call oSignals.AddSignalToPlot(enuSignals.ecsExitShort, lRec, afDest(lRec), enuPCDChartZone.enuChartZoneSystemPlot)
				nPrevSignal = enuSignals.ecsExitShort
				bRule1 = True
				bRule2 = False
			ElseIf (fPrevValue > fLevel1) AndAlso (afDest(lRec) < fLevel1) Then
				If nPrevSignal = enuSignals.ecsExitLong OrElse bTransition = True Then
					' Clearing nPrevSignal stops later crossings from re-arming the rule until a
					' matching exit signal occurs again.
					nPrevSignal = 0
					bRule1 = True
					bTransition = False
				End If
			ElseIf (fPrevValue < fLevel2) AndAlso (afDest(lRec) > fLevel2) Then
				If nPrevSignal = enuSignals.ecsExitShort OrElse bTransition = True Then
					nPrevSignal = 0
					bRule2 = True
					bTransition = False
				End If
			End If

			fPrevValue = afDest(lRec)
			lRec += 1

		End While

	End Sub

	Private Function GetStartIndex(ByVal afData() As Single) As Int32
		Dim lStartIndex As Int32

		For lStartIndex = 0 To afData.Length - 1
			' Only values strictly between -1e20 and 1e20 count as set, so the Single.MinValue
			' markers are skipped.
			If afData(lStartIndex) > -1.0E+20 And afData(lStartIndex) < 1.0E+20 Then
				Exit For
			End If
		Next

		' If no value qualifies, the loop leaves the index at Length, so it is clamped to the last
		' element.
		If lStartIndex > (afData.Length - 1) Then lStartIndex = afData.Length - 1
		Return lStartIndex
	End Function

End Class
