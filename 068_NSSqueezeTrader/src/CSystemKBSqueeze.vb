' Generates signals when the KB Squeeze indicator's band state changes. RunSignals creates a
' CKBSqueeze, copies all seven parameters and six line settings into it, and lets it compute the
' bands, channel and centred momentum average; for CreatePlot it also draws them. It then walks
' from the warmup or lStartRec to lEndRec, tracking whether both Bollinger bands were on or
' outside the channel on the previous bar. On the first bar where that becomes true, it signals
' long if the momentum average is above zero and short otherwise. CreateSignals and CreatePlot
' differ only in range and drawing.
Option Explicit On
Option Strict On

Imports CallaRo.enuSignals
Imports CallaRo.enuPCDChartZone

Public Class CSystemKBSqueeze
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

		sDescription = "System generates KB Squeeze signals"

		' The squeeze indicator's parameters and lines, which RunSignals hands on to it
		asParamName = {"BB Periods", "BB Width", "KC Periods", "KC ATR Periods", "KC Width", "Momentum Periods", "Momentum SMA"}
		aeParamType = {CallaRo.enuParamType.Periods, CallaRo.enuParamType.General, CallaRo.enuParamType.Periods, CallaRo.enuParamType.Periods, CallaRo.enuParamType.General, CallaRo.enuParamType.Periods, CallaRo.enuParamType.Periods}
		afDefault = {20, 2, 20, 10, 2, 12, 3}
		afMin = {2, 0, 2, 1, 0, 1, 1}
		afMax = {100, 10, 100, 100, 10, 100, 100}
		afStep = {10, 1, 10, 5, 1, 5, 1}
		ReDim bOptimized(6)

		Me.InitializeSystem(CallaRo.enuSystemClass.BreakOut)
		Me.InitializeDescription("KB Squeeze", "KB Squeeze", sDescription)
		' These are the same six lines, in the same order, as CKBSqueeze's, since RunSignals
		' copies indices 0 to 5 straight across.
		Me.InitializeDisplaySettings(6, {"Squeeze On", "Squeeze Off", "Momentum Up Rising", "Momentum Up Falling", "Momentum Down Rising", "Momentum Down Falling"},
			{System.Drawing.Color.Red, System.Drawing.Color.Green, System.Drawing.Color.Lime, System.Drawing.Color.DarkGreen, System.Drawing.Color.Maroon, System.Drawing.Color.Red},
			New CallaRo.enuLineStyle() {CallaRo.enuLineStyle.SolidLine, CallaRo.enuLineStyle.SolidLine, CallaRo.enuLineStyle.SolidLine, CallaRo.enuLineStyle.SolidLine, CallaRo.enuLineStyle.SolidLine, CallaRo.enuLineStyle.SolidLine}, New Short() {1, 1, 1, 1, 1, 1})
		Me.InitializeParameters(asParamName.Length, asParamName, aeParamType, afDefault)
		Me.InitializeParameterDisplaySettings(afMin, afMax)
		Me.InitializeOptimization(afMin, afMax, afStep, bOptimized)

	End Sub

	Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
		' The warmup is the largest of period parameters 0, 2, 3, 5 and 6, which is 20 with the
		' defaults. The first full momentum average, at bar 12 + 3 - 1 = 14, falls before that.
		Return CInt(Math.Max(Me.ParameterValue(0), Math.Max(Math.Max(Me.ParameterValue(2), Me.ParameterValue(3)), Math.Max(Me.ParameterValue(5), Me.ParameterValue(6)))))
	End Function

	Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase)
		RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
	End Sub


	Public Overrides Sub CreatePlot(ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase)
		RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
	End Sub

	Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase, ByVal bPlot As Boolean)

		Dim oSqueeze As CKBSqueeze
		Dim afBolUp() As Single
		Dim afBolDown() As Single
		Dim afKCUp() As Single
		Dim afKCDown() As Single
		Dim afMomentumSMA() As Single
		Dim i As Integer
		Dim bHasSqueeze As Boolean
		Dim bHadSqueeze As Boolean
		Dim afClose() As Single

		oSqueeze = New CKBSqueeze
		oSqueeze.ParameterValue(0) = ParameterValue(0)
		oSqueeze.ParameterValue(1) = ParameterValue(1)
		oSqueeze.ParameterValue(2) = ParameterValue(2)
		oSqueeze.ParameterValue(3) = ParameterValue(3)
		oSqueeze.ParameterValue(4) = ParameterValue(4)
		oSqueeze.ParameterValue(5) = ParameterValue(5)
		oSqueeze.ParameterValue(6) = ParameterValue(6)
		' Indices 0 to 5 must exist on both sides, because CKBSqueeze takes its dot and histogram
		' colours from them.
		For i = 0 To 5
			oSqueeze.ArrLineStyle(i) = ArrLineStyle(i)
			oSqueeze.ArrLineColor(i) = ArrLineColor(i)
			oSqueeze.ArrLineWidth(i) = ArrLineWidth(i)
		Next i

		' If the indicator fails, no signals are added for this range.
		If Not oSqueeze.KBSqueeze(oDP, oIndicators, afBolUp, afBolDown, afKCUp, afKCDown, afMomentumSMA, CType(oPlot, CallaRo.CSystemPlotExBase), bPlot) Then Exit Sub

		afClose = oDP.ArrClose()

		' The loop never starts before the warmup. bHadSqueeze is taken from the bar before the
		' range when that bar is past the warmup; otherwise it starts False, so if the first bar
		' is already released it signals at once.
		If lStartRec > WarmupPeriod(Nothing) Then
			bHadSqueeze = (afBolUp(lStartRec - 1) >= afKCUp(lStartRec - 1) AndAlso afBolDown(lStartRec - 1) <= afKCDown(lStartRec - 1))
		End If
		For i = Math.Max(WarmupPeriod(Nothing), lStartRec) To lEndRec

			'has squeeze
			bHasSqueeze = (afBolUp(i) >= afKCUp(i) AndAlso afBolDown(i) <= afKCDown(i))

			'squeeze release
			If bHasSqueeze AndAlso Not bHadSqueeze Then

				' A momentum average of exactly 0 goes short.
				If afMomentumSMA(i) > 0 Then
					oSignals.AddSignalToPlot(enuLong, i, afClose(i), enuChartZonePricePlot)
				Else
					oSignals.AddSignalToPlot(enuShort, i, afClose(i), enuChartZonePricePlot)
				End If
			End If

			' The state is carried forward so the next bar compares against this one.
			bHadSqueeze = bHasSqueeze

		Next i
	End Sub

End Class
