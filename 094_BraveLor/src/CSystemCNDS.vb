' Generates Doji Star candle pattern signals through the shared candle routine with pattern code
' 4. CreateSignals passes no plot object and sets bPlot to False. CreatePlot covers every record
' so the routine can draw with this system's line settings.
Option Strict On
Option Explicit On

Imports CallaRo

Public Class CSystemCNDS
	Inherits CSystemBase

	Public Sub New()
		MyBase.New()
		Const cDESCRIPTION As String = "A Doji Star occurs when the close is appoximately equal to the open, " &
		"creating the star pattern.  Stars appearing at the ends of a trend can indicate indecision in " &
		"the market.  The Star pattern generates a buy signal when it appears above a previous day's " &
		"candle after an intermediate uptrend, and a sell sigal when it appears below the previous day's " &
		"candle after an intermediate downtrend."
		Dim plColor(0) As Drawing.Color
		plColor(0) = Drawing.Color.Green
		Dim plStyle(0) As enuLineStyle
		' Registered as a candle system with no parameters and one green display line.
		Call MyBase.InitializeSystem(enuSystemClass.Candle)
		Call MyBase.InitializeDescription("Candle Pattern: Doji Star", "CN-DS", cDESCRIPTION)
		Call MyBase.InitializeDisplaySettings(1, Nothing, plColor, plStyle)
	End Sub

	Public Overrides ReadOnly Property AdvisorText() As String
		Get
			Return "a Doji Star Candle Pattern"
		End Get
	End Property

	Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

		' A fixed lookback of 10 bars, two more than the Belt Hold system.
		Return 10

	End Function

	Public Overrides Sub CreateSignals(lStartRec As Integer, lEndRec As Integer, oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase)

		Call RunSignals(lStartRec, lEndRec, oDP, oSignals, Nothing, bPlot:=False)

	End Sub

	Public Overrides Sub CreatePlot(oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase)

		Call RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oPlot, bPlot:=True)

	End Sub


	Private Sub RunSignals(lStartRec As Integer, lEndRec As Integer,
	 oDP As CNSDPBase, oSignals As CSignalsBase, oPlot As CSystemPlotBase, bPlot As Boolean)

		Const lPgm As Integer = 4

		' A reversed range is ignored. Otherwise the range is passed on unchanged.
		If lEndRec < lStartRec Then Exit Sub

		Call modSystemSignals.GenerateCandleSignals(lStartRec, lEndRec, lPgm,
			oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, oDP.ArrOpen, oSignals, oPlot, bPlot, manLineColor, manLineStyle, manLineWidth)

	End Sub

End Class
