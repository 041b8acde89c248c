' Emits buy or sell signals on strong-bodied bars. A bar qualifies when its body fills at least
' the Body Size fraction of its high-low range and also exceeds the simple moving average of
' absolute bodies over Bars back bars. Bullish bodies give buys and bearish bodies give sells.
' CreateSignals and CreatePlot share RunSignals and differ only in the bar range and whether the
' signals are then plotted.
Imports CallaRo

Public Class CSystemBLOK
	Inherits CallaRo.CSystemBase

	Sub New()
		MyBase.New()

		Dim sDescrip As String

		sDescrip = "This system fires on block bars."
		Dim asParamNames() As String = {"Body Size", "Bars back"}
		Dim anParamTypes() As enuParamType = {enuParamType.Numeric, enuParamType.Integer}
		Dim afDefault() As Single = {0.75, 5}
		Dim afMin() As Single = {0, 1}
		Dim afMax() As Single = {10, 50}
		Dim afStep() As Single = {0, 1}
		Dim afMaxDisp() As Single = {10, 50}
		Dim afMinDisp() As Single = {0.1, 1}
		Dim abMulitply(1) As Boolean

		MyBase.InitializeSystem(CallaRo.enuSystemClass.TrendFollowing)

		MyBase.InitializeDescription("Block System", "BLOK", sDescrip)

		MyBase.InitializeParameters(2, asParamNames, anParamTypes, afDefault)

		MyBase.InitializeParameterDisplaySettings(afMin, afMax)

		MyBase.InitializeOptimization(afStep, afMaxDisp, afMinDisp, abMulitply)

	End Sub

	''' <summary>
	''' The warmup equals the largest Bars back so the body average has full history.
	''' </summary>
	Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
		Return afMaxParm(1)
	End Function

	Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
		RunSignals(lStartRec, lEndRec, oSignals, oDP, oIndicators, Nothing, False, Me.ParameterValue(0), Me.ParameterValue(1))
	End Sub

	Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
		RunSignals(0, oDP.NumRec - 1, oSignals, oDP, oIndicators, oPlot, True, Me.ParameterValue(0), Me.ParameterValue(1))
	End Sub

	Private Shared Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oSignals As CSignalsBase, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As IOTSystemPlot, ByVal bPlot As Boolean, ByVal fBodySize As Single, ByVal nPeriod As Integer)
		If (nEndRec < nStartRec) Or (nStartRec < 0) Then
			Exit Sub
		End If

		Dim n As Integer

		Dim afClose(), afOpen(), afHigh(), afLow() As Single
		Dim afBod(), afSMA() As Single
		Dim afIF1(), afIF2() As Single


		afClose = oDP.ArrClose
		afOpen = oDP.ArrOpen
		afHigh = oDP.ArrHigh
		afLow = oDP.ArrLow

		' Bodies before nStartRec are filled first so the average at the first scanned bar has its
		' history.
		ReDim afBod(oDP.NumRec - 1)
		ReDim afSMA(oDP.NumRec - 1)

		For n = 0 To nStartRec - 1
			afBod(n) = Math.Abs(afClose(n) - afOpen(n))
		Next

		For n = nStartRec To nEndRec
			afBod(n) = Math.Abs(afClose(n) - afOpen(n))
			' The average is recomputed over the whole array for each bar; bars later than n are
			' still zero, but SMA(n) only reads bars up to n.
			If oIndicators.indSimpleMovAvg(0, oDP.NumRec, afBod, nPeriod, afSMA) Then
				' Example with Body Size 0.75: open 10, close 11, high 11.2, low 9.9 gives range
				' 1.3 and a required body of 0.975; a body of 1 buys if the average body is below
				' 1.
				If (afClose(n) - afOpen(n) >= fBodySize * (afHigh(n) - afLow(n))) And (afClose(n) - afOpen(n)) > afSMA(n) Then
					oSignals.AddSignal(enuSignals.BuySignal, n)
				ElseIf (afOpen(n) - afClose(n) >= fBodySize * (afHigh(n) - afLow(n))) And (afOpen(n) - afClose(n)) > afSMA(n) Then
					oSignals.AddSignal(enuSignals.SellSignal, n)
				End If
			End If

		Next

		If bPlot Then
			oPlot.PlotFullSignals(oSignals, afIF1, afIF2)
		End If
		
	End Sub

End Class
