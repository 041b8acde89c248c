' Adds a buy signal on every bar in the requested range, with no parameters and no warmup.
' CreatePlot runs the same loop over all records and then plots the signals.
Imports CallaRo

Public Class CSystemFRL
	Inherits CallaRo.CSystemBase

	Sub New()
		MyBase.New()

		Dim sDescrip As String

		sDescrip = "This system fires a long signal at every bar."

		MyBase.InitializeSystem(CallaRo.enuSystemClass.TrendFollowing)

		MyBase.InitializeDescription("Fire Longs System", "AllLongs", sDescrip)

	End Sub

	Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
		Return 0
	End Function

	Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
		RunSignals(lStartRec, lEndRec, oSignals, Nothing, False)
	End Sub

	Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
		RunSignals(0, oDP.NumRec - 1, oSignals, oPlot, True)
	End Sub

	Private Shared Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oSignals As CSignalsBase, ByVal oPlot As IOTSystemPlot, ByVal bPlot As Boolean)
		If nEndRec < nStartRec Then
			Exit Sub
		End If

		Dim n As Integer


		' No filter is applied, so the signal count equals nEndRec − nStartRec + 1.
		For n = nStartRec To nEndRec
			oSignals.AddSignal(enuSignals.BuySignal, n)
		Next

		If bPlot Then
			Dim afIF1() As Single = Nothing, afIF2() As Single = Nothing
			oPlot.PlotFullSignals(oSignals, afIF1, afIF2)
		End If

	End Sub
End Class
