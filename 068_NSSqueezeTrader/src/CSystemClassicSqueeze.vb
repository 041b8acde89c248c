' Generates breakout signals after a spell of narrow Bollinger bands. RunSignals builds a
' CBBBandwidth with this system's first two parameters and line settings, gets the bandwidth
' (drawn only when plotting), and computes highest-high and lowest-low channels over the breakout
' period. Each bar from the warmup or lStartRec to lEndRec is considered only if the previous
' bar's bandwidth is below the ATR multiple times the ATREx value. A close above the prior channel
' high then signals long, and a close below the prior channel low signals short. CreateSignals and
' CreatePlot share this path, the latter over all bars with drawing on.
Option Explicit On
Option Strict On

Imports CallaRo.enuSignals
Imports CallaRo.enuPCDChartZone

Public Class CSystemClassicSqueeze
	Inherits CallaRo.CSystemBase

	Public Sub New()

		Dim sDescription As String
		Dim asParamName() As String
		Dim aeParamType() As CallaRo.enuParamType
		Dim afDefault() As Single
		Dim afMin() As Single
		Dim afMax() As Single
		Dim afStep() As Single
		Dim bOptimized() As Boolean

		sDescription = "System generates Classic Squeeze signals"

		' 0, 1 the Bollinger bandwidth; 2 to 4 the squeeze level (multiple 4 of the ATR of bar
		' i - 1: the width of a Keltner channel of 2 ATRs); 5 the breakout channel
		asParamName = {"BB Periods", "BB Width", "ATR Periods", "ATR Offset", "ATR Multiple", "Breakout Periods"}
		aeParamType = {CallaRo.enuParamType.Periods, CallaRo.enuParamType.General, CallaRo.enuParamType.Periods, CallaRo.enuParamType.Periods, CallaRo.enuParamType.General, CallaRo.enuParamType.Periods}
		afDefault = {20, 2, 10, 1, 4, 20}
		afMin = {2, 0, 1, 0, 0, 1}
		afMax = {100, 10, 100, 10, 20, 100}
		afStep = {10, 1, 5, 1, 1, 5}
		ReDim bOptimized(5)

		Me.InitializeSystem(CallaRo.enuSystemClass.BreakOut)
		Me.InitializeDescription("Classic Squeeze", "Classic Squeeze", sDescription)
		' The bandwidth line, which RunSignals hands on to CBBBandwidth
		Me.InitializeDisplaySettings(1, {"BB Bandwidth"}, {System.Drawing.Color.Violet}, {CallaRo.enuLineStyle.SolidLine}, New Short() {1})
		Me.InitializeParameters(asParamName.Length, asParamName, aeParamType, afDefault)
		Me.InitializeParameterDisplaySettings(afMin, afMax)
		Me.InitializeOptimization(afMin, afMax, afStep, bOptimized)

	End Sub

	Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
		' The warmup is the largest of BB periods, ATR periods, ATR offset and breakout periods,
		' which is 20 with the defaults 20, 10, 1 and 20. BB width and ATR multiple are scale
		' factors, not bar counts, so they are left out.
		Return CInt(Math.Max(Math.Max(Me.ParameterValue(0), Me.ParameterValue(2)), Math.Max(Me.ParameterValue(3), Me.ParameterValue(5))))
	End Function

	Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase)
		RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
	End Sub

	Public Overrides Sub CreatePlot(ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase)
		RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
	End Sub

	Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase, ByVal bPlot As Boolean)

		Dim oBandwidth As CBBBandwidth
		Dim afBandwidth() As Single
		Dim afClose() As Single
		Dim afHighest() As Single
		Dim afLowest() As Single
		Dim i As Integer

		oBandwidth = New CBBBandwidth()
		oBandwidth.ParameterValue(0) = Me.ParameterValue(0)
		oBandwidth.ParameterValue(1) = Me.ParameterValue(1)
		oBandwidth.ArrLineStyle(0) = Me.ArrLineStyle(0)
		oBandwidth.ArrLineColor(0) = Me.ArrLineColor(0)
		oBandwidth.ArrLineWidth(0) = Me.ArrLineWidth(0)
		' CType of Nothing stays Nothing when not plotting. When plotting, the bandwidth line is
		' drawn inside BBBandwidth.
		If Not oBandwidth.BBBandwidth(oDP, oIndicators, afBandwidth, CType(oPlot, CallaRo.CSystemPlotExBase), bPlot) Then Exit Sub

		afClose = oDP.ArrClose()
		If Not oIndicators.indHighestHigh(0, oDP.NumRec, oDP.ArrHigh(), CInt(Me.ParameterValue(5)), afHighest) Then Exit Sub
		If Not oIndicators.indLowestLow(0, oDP.NumRec, oDP.ArrLow(), CInt(Me.ParameterValue(5)), afLowest) Then Exit Sub
		For i = Math.Max(WarmupPeriod(Nothing), lStartRec) To lEndRec
			' Example with the defaults: a bandwidth of 3.5 on bar i - 1, against 4 times an ATREx
			' value of 1, passes the test, so the bar is checked for a breakout.
			If afBandwidth(i - 1) < Me.ParameterValue(4) * oDP.ATREx(i - CInt(Me.ParameterValue(3)), CInt(Me.ParameterValue(2))) Then
				' Comparing with the channel of bar i - 1 keeps the current bar's own high out of
				' the breakout level. A close exactly equal to that level gives no signal.
				If afClose(i) > afHighest(i - 1) Then
					oSignals.AddSignalToPlot(enuLong, i, afClose(i), enuChartZonePricePlot)
				ElseIf afClose(i) < afLowest(i - 1) Then
					oSignals.AddSignalToPlot(enuShort, i, afClose(i), enuChartZonePricePlot)
				End If
			End If
		Next i
	End Sub

End Class
