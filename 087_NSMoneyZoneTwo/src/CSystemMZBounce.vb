' Trades bounces off the money zone. RunSignals builds a fresh money zone indicator from this
' system's settings and takes its high and low lines. It passes the high to RunSystemSignal for
' longs and the low for shorts. CreateSignals runs this without drawing, and CreatePlot runs it
' over every bar and also draws the zone.
Imports CallaRo

Public Class CSystemMZBounce : Inherits CSystemBase

	Public Sub New()
		MyBase.New()
		InitializeSystem(enuSystemClass.enuSystemClassOscillator)
		InitializeMZSystem(Me, "MZ Bounce", "MZ-BNC", "Long when price dips into the money zone high and turns back up through its trigger; short the mirror at the zone low.")
	End Sub

	Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
		' No warmup bars are requested.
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

		' Only an empty range (end before start) is rejected; the start and end records are not
		' passed on below.
		Dim i As Integer
		Dim oIndicator As CIndicatorBase = New CMoneyZone
		Dim afLongHigh() As Single, afLongLow() As Single
		Dim bSeperateArray As Boolean

		' The indicator's last parameter is set to 100, and its parameters 0 to 4 are copied from
		' this system. The loop needs the indicator's line arrays to be at least as long as this
		' system's.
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

		' The fourteenth argument is False for this system, and so is the last; colour 0 goes with
		' the long side and colour 1 with the short side.
		RunSystemSignal(True, afLongHigh, oDP, oSignals, oPlot, bPlot, mafParamValue(8), mafParamValue(9), mafParamValue(5),
			  CInt(mafParamValue(6)), CInt(mafParamValue(10)), CInt(mafParamValue(11)), Me.ArrLineColor(0), False, mafParamValue(7), False)
		RunSystemSignal(False, afLongLow, oDP, oSignals, oPlot, bPlot, mafParamValue(8), mafParamValue(9), mafParamValue(5),
			  CInt(mafParamValue(6)), CInt(mafParamValue(10)), CInt(mafParamValue(11)), Me.ArrLineColor(1), False, mafParamValue(7), False)
	End Sub
End Class
