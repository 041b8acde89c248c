' Generates Belt Hold candle pattern signals by passing the bar arrays to the shared candle
' routine with pattern code 5. CreateSignals passes no plot object and sets bPlot to False.
' CreatePlot covers every record and lets the routine draw with this system's line settings.
Option Strict On
Option Explicit On

Imports CallaRo

Public Class CSystemCNBH
	Inherits CSystemBase

	Public Sub New()
		MyBase.New()
		Const cDESCRIPTION As String = "A Belt-Hold Line is formed by a large body connected to a tail that moves " &
		"in the direction of the range for the day.  The pattern is formed if a market opens low, moves " &
		"higher, then retraces slightly before the end of the day.  In Quorvex's implementation, the " &
		"Belt-Hold generates signals when it is seen, regardless of apparent trend direction."
		Dim plColor(0) As Drawing.Color
		plColor(0) = Drawing.Color.Green
		Dim plStyle(0) As enuLineStyle
		Call MyBase.InitializeSystem(enuSystemClass.Candle)
		Call MyBase.InitializeDescription("Candle Pattern: Belt Hold", "CN-BH", cDESCRIPTION)
		' No parameters are registered, only one green display line.
		Call MyBase.InitializeDisplaySettings(1, Nothing, plColor, plStyle)
	End Sub

	Public Overrides ReadOnly Property AdvisorText() As String
		Get
			Return "a Belt Hold Candle Pattern"
		End Get
	End Property

	Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

		' A fixed lookback of 8 bars, independent of any parameter.
		Return 8

	End Function

	Public Overrides Sub CreateSignals(lStartRec As Integer, lEndRec As Integer, oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As Callaro.CIndicatorLibBase)

		Call RunSignals(lStartRec, lEndRec, oDP, oSignals, Nothing, bPlot:=False)

	End Sub

	Public Overrides Sub CreatePlot(oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase)

		Call RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oPlot, bPlot:=True)

	End Sub


	Private Sub RunSignals(lStartRec As Integer, lEndRec As Integer,
	 oDP As CNSDPBase, oSignals As CSignalsBase, oPlot As CSystemPlotBase, bPlot As Boolean)

		Const lPgm As Integer = 5

		' A reversed range is ignored. Otherwise the routine gets the range unchanged.
		If lEndRec < lStartRec Then Exit Sub
		Call modSystemSignals.GenerateCandleSignals(lStartRec, lEndRec, lPgm,
			oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, oDP.ArrOpen, oSignals, oPlot, bPlot, manLineColor, manLineStyle, manLineWidth)
	End Sub

End Class
