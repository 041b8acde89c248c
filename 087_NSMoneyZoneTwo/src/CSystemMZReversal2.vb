' Trades reversals at the money zone with the zone lines swapped. RunSignals builds a money zone
' indicator from this system's settings and reads its high and low lines. The long side runs on
' the zone low and the short side on the zone high through RunSystemSignal. CreatePlot also draws
' the zone over all bars, while CreateSignals draws nothing.
Imports CallaRo

Public Class CSystemMZReversal2 : Inherits CSystemBase

	Public Sub New()
		MyBase.New()
		InitializeSystem(enuSystemClass.enuSystemClassOscillator)
		InitializeMZSystem(Me, "MZ Reversal 2", "MZ-REV2", "Long when price drops through the money zone low and reverses up beyond its trigger; short the mirror at the zone high.")
	End Sub

	Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
		' This system asks for no warmup bars.
		Return 0
	End Function

	Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

		RunSignals(oDP, oIndicators, lStartRec, lEndRec, oSignals, Nothing, False)
	End Sub

	Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

		RunSignals(oDP, oIndicators, 0, oDP.NumRec - 1, oSignals, oPlot, True)
	End Sub

	'----------------------------------------------------------------------------------------------------
	Private Sub RunSignals(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oSignals As CSignalsBase, ByVal oPlot As IOTSystemPlot, ByVal bPlot As Boolean)
		'----------------------------------------------------------------------------------------------------
		If nEndRec < nStartRec Then Exit Sub

		' A range whose end comes before its start stops here; otherwise the range plays no
		' further part.
		Dim i As Integer
		Dim oIndicator As CIndicatorBase = New CMoneyZone
		Dim afLongHigh() As Single, afLongLow() As Single
		Dim bSeperateArray As Boolean

		' The indicator gets 100 in its last parameter and this system's parameters 0 to 4. Its
		' line arrays must be at least as long as this system's for the copy loop.
		oIndicator.ParameterValue(oIndicator.NumParameters - 1) = 100
		For i = 0 To ArrLineStyle.Length - 1
			oIndicator.ArrLineWidth(i) = ArrLineWidth(i)
			oIndicator.ArrLineStyle(i) = ArrLineStyle(i)
			oIndicator.ArrLineColor(i) = ArrLineColor(i)
		Next i
		oIndicator.ParameterValue(0) = ParameterValue(0)
		oIndicator.ParameterValue(1) = ParameterValue(1)
		oIndicator.ParameterValue(2) = ParameterValue(2)
		oIndicator.ParameterValue(3) = ParameterValue(3)
		oIndicator.ParameterValue(4) = mafParamValue(4)

		If oIndicator.GetEntryFilterData(oDP, oIndicators, afLongHigh, afLongLow, bSeperateArray) = False Then Exit Sub
		If bPlot = True Then oIndicator.Plot(oDP, oIndicators, CType(oPlot, CSystemPlotExBase), Nothing)
		oIndicator = Nothing

		' Unlike Bounce and Breakout2, the long call takes the zone low with colour 1 and the
		' short call the zone high with colour 0. The last argument here is True.
		RunSystemSignal(True, afLongLow, oDP, oSignals, oPlot, bPlot, mafParamValue(8), mafParamValue(9), mafParamValue(5),
			  CInt(mafParamValue(6)), CInt(mafParamValue(10)), CInt(mafParamValue(11)), Me.ArrLineColor(1), False, mafParamValue(7), True)
		RunSystemSignal(False, afLongHigh, oDP, oSignals, oPlot, bPlot, mafParamValue(8), mafParamValue(9), mafParamValue(5),
			  CInt(mafParamValue(6)), CInt(mafParamValue(10)), CInt(mafParamValue(11)), Me.ArrLineColor(0), False, mafParamValue(7), True)
	End Sub
End Class
