' Ends a trade when the smoothed momentum of the closes moves against it for a run of bars.
' CalculateExit rebuilds the momentum and its simple average, then scans from the bar after entry
' up to the current exit bar. It counts consecutive bars where the average falls for a long or
' rises for a short, optionally only while the average is still on the trade's side of 100. When
' the run reaches the Bars parameter, it moves the exit to that bar and tags it with the squeeze
' stop code. Plot draws nothing.
Option Explicit On

Public Class CStopSqueeze
	Inherits CallaRo.CStopBase

	Public Sub New()

		Dim sDescription As String
		Dim asParamName() As String
		Dim aeParamType() As CallaRo.enuParamType
		Dim afDefault() As Single
		Dim afMin() As Single
		Dim afMax() As Single
		Dim afStep() As Single
		Dim bOptimized() As Boolean

		sDescription = "Signals an exit when the squeeze momentum turns against the trade"

		' The momentum of the KB Squeeze indicator (12, 3); 2 is a flag; 3 the run of bars
		asParamName = {"Momentum Periods", "Momentum SMA", "Momentum On Trade Side", "Bars"}
		aeParamType = {CallaRo.enuParamType.Periods, CallaRo.enuParamType.Periods, CallaRo.enuParamType.enuParamTypeBoolean, CallaRo.enuParamType.Periods}
		afDefault = {12, 3, 0, 2}
		afMin = {1, 1, 0, 1}
		afMax = {100, 100, 1, 20}
		afStep = {5, 1, 1, 1}
		ReDim bOptimized(3)

		Me.InitializeStop(False, True, CallaRo.enuPriceUnit.ATR, False, False, False, CallaRo.INorriVo.enuEntryCalcOptions.enuEntry, False)
		Me.InitializeDescription("KB Squeeze Stop", "KB Squeeze Stop", sDescription)
		' The stop registers zero display lines and has nothing of its own to draw.
		Me.InitializeDisplaySettings(0, New String() {}, New System.Drawing.Color() {}, New CallaRo.enuLineStyle() {}, New Short() {})
		Me.InitializeParameters(asParamName.Length, asParamName, aeParamType, afDefault)
		Me.InitializeParameterDisplaySettings(afMin, afMax)
		Me.InitializeOptimization(afMin, afMax, afStep, bOptimized)

	End Sub

	Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryPrice As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As CallaRo.INorriVo.TypeExitInfo)

		Dim afMomentum() As Single
		Dim afMomentumSMA() As Single
		Dim i As Integer
		Dim lCount As Integer
		Dim afClose() As Single
		Dim bNeedsTurn As Boolean
		Dim lMomentumMomPeriod As Integer
		Dim lMomentumMomSMAPeriod As Integer
		Dim lBarsToLook As Integer

		lMomentumMomPeriod = CInt(ParameterValue(0))
		If Not oIndicators.indMomentum(0, oDP.NumRec, oDP.ArrClose, lMomentumMomPeriod, afMomentum) Then Exit Sub
		lMomentumMomSMAPeriod = CInt(ParameterValue(1))
		If Not oIndicators.indSimpleMovAvg(lMomentumMomPeriod, oDP.NumRec - lMomentumMomPeriod, afMomentum, lMomentumMomSMAPeriod, afMomentumSMA) Then Exit Sub
		' Any non-zero value of the flag parameter turns on the side-of-100 test.
		bNeedsTurn = (ParameterValue(2) <> 0)
		afClose = oDP.ArrClose
		lBarsToLook = CInt(ParameterValue(3))

		' An entry at bar 0 or earlier leaves tExitInfo untouched, including bActive.
		If lEntryRec <= 0 Then Exit Sub

		'now get exit bar
		afClose = oDP.ArrClose
		tExitInfo.bActive = True
		' The scan only reaches the exit bar already in tExitInfo, so this stop can bring the exit
		' earlier but never later.
		For i = lEntryRec + 1 To tExitInfo.nExitBar
			' Example for a long with Bars 2 and the flag on: averages of 104, 103 and 102 give
			' falling bars at 103 and 102, both above 100. The count reaches 2 on the second of
			' these, and the trade exits there. Any bar that fails the test resets the count to 0.
			If CBool(IIf(bLong, afMomentumSMA(i) < afMomentumSMA(i - 1), afMomentumSMA(i) > afMomentumSMA(i - 1))) AndAlso CBool(IIf(bNeedsTurn, CBool(IIf(bLong, afMomentumSMA(i) > 100, afMomentumSMA(i) < 100)), True)) Then
				lCount += 1
				' This exits once lCount is at least lBarsToLook, so Bars 1 exits on the first
				' qualifying bar.
				If Not (lCount < lBarsToLook) Then
					tExitInfo.nExitBar = i
					tExitInfo.nSigExit = CallaRo.enuStops.KBSqueeze
					Exit For
				End If
			Else
				lCount = 0
			End If
		Next i

	End Sub

	Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)


	End Sub

	Public Overrides ReadOnly Property Summary() As String
		Get
			Summary = "KB Squeeze Stop"
		End Get
	End Property

End Class
