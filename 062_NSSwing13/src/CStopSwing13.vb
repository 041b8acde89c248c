' Computes the exit for an open Swing-13 position by comparing each bar's close with a 5-period
' moving average taken from the data provider's calculations. CalculateExit gets the closes and
' the average through GetMovingAvg. It then scans from the entry bar up to the exit bar already
' held in tExitInfo, and moves that exit earlier to the first crossing. The constructor registers
' the stop with empty parameter, display and optimization arrays, so it has no user settings, and
' Plot draws nothing.
Option Strict On
Option Explicit On

Imports System.Drawing
Imports CallaRo

Public Class CStopSwing13 : Inherits CStopBase

	'**********************************************************************************
	'	CStopSwing13.New
	'___________________________________________________________________________________
	'
	'	Description:	Set basic properties
	'**********************************************************************************
	Public Sub New()
		Const sHELP_TEXT As String = "Signals an exit for the Swing-13 strategy"
		' Each array has upper bound -1 and so length zero, which makes every Length count passed
		' below 0.
		Dim asDefParamsName(-1) As String
		Dim acolDefLineColor(-1) As Color
		Dim aenumLineStyle(-1) As enuLineStyle
		Dim anLineWidth(-1) As Short
		Dim asParamsName(-1) As String
		Dim aenumParamType(-1) As enuParamType
		Dim afDefParm(-1) As Single
		Dim afMinParm(-1) As Single
		Dim afMaxParm(-1) As Single
		Dim afOptMinParm(-1) As Single
		Dim afOptMaxParm(-1) As Single
		Dim afStepParm(-1) As Single
		Dim abOptParamFix(-1) As Boolean
		Dim abShowParam(-1) As Boolean

		Call InitializeStop(False, True, enuPriceUnit.enuPriceUnitATR, False, False, False, INorriVo.enuEntryCalcOptions.enuEntry, False)
		Call InitializeDescription("Swing-13 Stop", "Swing-13 Stop", sHELP_TEXT, "Swing-13")
		Call InitializeDisplaySettings(asDefParamsName.Length, asDefParamsName, acolDefLineColor, aenumLineStyle, anLineWidth)
		Call InitializeParameters(asParamsName.Length, asParamsName, aenumParamType, afDefParm)
		Call InitializeParameterDisplaySettings(afMinParm, afMaxParm, abShowParam)
		Call InitializeOptimization(afOptMinParm, afOptMaxParm, afStepParm, abOptParamFix)

	End Sub

	'**********************************************************************************
	'	CStopSwing13.CalculateExit
	'___________________________________________________________________________________
	'
	'	Description:	Calculates the exit of a position for CStopSwing13
	'**********************************************************************************
	Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, _
											  ByVal oIndicators As CIndicatorLibBase, _
											  ByVal lEntryRec As Int32, _
											  ByVal fEntryPrice As Single, _
											  ByVal bCloseThruStop As Boolean, _
											  ByVal anLongAdvisor() As Int16, ByVal anShortAdvisor() As Int16, _
											  ByRef tExitInfo As INorriVo.TypeExitInfo)

		' Moving average periods
		Const nMovPeriods As Int32 = 5

		Dim afClose() As Single
		Dim afMovAvg() As Single
		' The guards below need more than 5 records: 6 proceed, while 5 return with tExitInfo
		' untouched. An entry record of 0 or less also returns before bActive is set.
		Dim lBar As Int32

		'	Do not process when not enough data exists
		If oDP.NumRec <= nMovPeriods Then Exit Sub

		'	Do not process when no entry and reversal is in effect
		If lEntryRec <= 0 Then Exit Sub

		'Get close array
		afClose = oDP.ArrClose

		' Get average
		Call GetMovingAvg(oDP, nMovPeriods, afMovAvg)

		'	Adjust entry to cover position continuation scenarios
		If lEntryRec < nMovPeriods Then lEntryRec = nMovPeriods

		'	Set flag 
		tExitInfo.bActive = True

		' The scan ends at the exit bar already in tExitInfo, so a hit can only move the exit
		' earlier. An entry after that bar changes nothing but bActive. An entry below 5 has been
		' raised to 5.
		If (bLong) Then

			'Process Long Exits

			For lBar = lEntryRec To tExitInfo.nExitBar

				' A long position exits on the first bar whose close is strictly above the
				' average; equal values do not trigger.
				If (afClose(lBar) > afMovAvg(lBar)) Then

					' Recording the bar and leaving the loop at once keeps the earliest qualifying
					' bar, tagged as a user-defined stop.
					tExitInfo.nExitBar = lBar

					tExitInfo.nSigExit = enuStops.enuStopUserDefined

					Exit For

				End If

			Next lBar

		Else

			'Process Short Exits

			For lBar = lEntryRec To tExitInfo.nExitBar

				' The short side mirrors the long test and exits on the first close strictly below
				' the average.
				If (afClose(lBar) < afMovAvg(lBar)) Then

					tExitInfo.nExitBar = lBar

					tExitInfo.nSigExit = enuStops.enuStopUserDefined

					Exit For

				End If

			Next lBar

		End If

	End Sub

	''' <summary>
	''' Casts the data provider to COTDPBase and requests the moving average for the entry term,
	''' with the period count as the first parameter value. It returns the first single array of the
	''' result, which CalculateExit indexes by the same bar number as the closes.
	''' </summary>
	Private Shared Sub GetMovingAvg(ByVal oDP As CNSDPBase, ByVal nParam As Int32, ByRef afMovAvg() As Single)
		Dim ocSMA As CCalculationsBase

		ocSMA = CType(oDP, COTDPBase).GetDPCalculation(enuDPCalculationType.ecsCalcMovingAvg, enuTerm.ecsTermEntry, New Single() {nParam, 4})
		afMovAvg = ocSMA.ArraySingleData(0)

	End Sub

	'**********************************************************************************
	'	CStopSwing13.Plot
	'___________________________________________________________________________________
	'
	'	Description:	Draw indicators on the chart
	'**********************************************************************************
	Public Overrides Sub Plot(ByVal oDP As CNSDPBase, _
									  ByVal oSignals As CSignalsBase, _
									  ByVal oIndicators As CIndicatorLibBase, _
									  ByVal oPlot As CSystemPlotBase, _
									  ByVal anLongAdvisor() As Int16, ByVal anShortAdvisor() As Int16)

	End Sub

	'******************************************************************************************
	'	CStopSwing13.Summary
	'__________________________________________________________________________________________
	'
	'	Description:	Returns a description of the indicator settings
	'**********************************************************************************
	Public Overrides ReadOnly Property Summary() As String
		Get
			' The text is fixed because the stop has no parameters to report.
			Return "Swing-13 Stop"

		End Get
	End Property

End Class
