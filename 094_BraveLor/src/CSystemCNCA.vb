' Detects the Counter Attack candle pattern with its own loop instead of the shared candle
' routine. For each bar it reads measurements from CandleMeasurements. It signals when the top
' tail and body have opposite signs, the close nearly matches the previous close, and the tail
' outweighs the body. CreatePlot runs the same detection over all records and draws nothing
' itself.
Option Strict On
Option Explicit On

Imports CallaRo

Public Class CSystemCNCA
	Inherits CSystemBase

	Public Sub New()
		MyBase.New()
		Const cDESCRIPTION As String = "The Counter-Attack Line forms when a market opens in the same direction " &
		"of as a move, often on a gap, then pulls back to the approximate level of the prior day's " &
		"close.  The market is said to be counter attacking the previous move.  The two candles are " &
		"different colors.  The CN-CA system generates signals whenever seen."
		Dim plColor(0) As Drawing.Color
		plColor(0) = Drawing.Color.Green
		Dim plStyle(0) As enuLineStyle
		Call MyBase.InitializeSystem(enuSystemClass.Candle)
		Call MyBase.InitializeDescription("Candle Pattern: Counter Attack", "CN-CA", cDESCRIPTION)
		Call MyBase.InitializeDisplaySettings(1, Nothing, plColor, plStyle)
	End Sub

	Public Overrides ReadOnly Property AdvisorText() As String
		Get
			Return "a Counter Attack Candle Pattern"
		End Get
	End Property

	Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

		Return 9

	End Function

	Public Overrides Sub CreateSignals(lStartRec As Integer, lEndRec As Integer, oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase)

		Call RunSignals(lStartRec, lEndRec, oDP, oSignals)

	End Sub

	Public Overrides Sub CreatePlot(oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase)

		Call RunSignals(0, oDP.NumRec - 1, oDP, oSignals)

	End Sub


	''' <summary>
	''' Shared, with no instance state, so both entry points give identical signals for the same
	''' range.
	''' </summary>
	Private Shared Sub RunSignals(lStartRec As Integer, lEndRec As Integer,
	 oDP As CNSDPBase, oSignals As CSignalsBase)

		Dim lRec As Integer

		Dim sBodyTop As Single
		Dim sBodyBottom As Single
		Dim sTopTail As Single
		Dim sLength As Single
		Dim sBodyCenter As Single
		Dim sBottomTail As Single
		Dim sTrendRange As Single
		Dim sTrendCenter As Single
		Dim fTrendTopRange As Single
		Dim fTrendBottomRange As Single
		Dim sExtra As Single

		If lEndRec < lStartRec Then Exit Sub

		Dim afClose() As Single = oDP.ArrClose
		Dim afOpen() As Single = oDP.ArrOpen
		Dim afHigh() As Single = oDP.ArrHigh
		Dim afLow() As Single = oDP.ArrLow

		' Scanning starts four bars in, so the previous close read at lRec - 1 lies inside the
		' range.
		For lRec = lStartRec + 4 To lEndRec
			Call CandleMeasurements(afOpen, afClose, afHigh, afLow, sTopTail, sBodyTop, sBodyBottom,
				sLength, sBodyCenter, sBottomTail, fTrendTopRange, fTrendBottomRange, sTrendRange, sTrendCenter, sExtra, lRec)
			' Long case: negative sBodyTop with positive sTopTail. Example: sTopTail 8, sBodyTop
			' -3 and closes 0.5 apart all pass, since 0.5 is under 8/8 = 1 and 8 exceeds 3.
			If (sBodyTop < 0.0F And sTopTail > 0.0F) Then
				If (Math.Abs(afClose(lRec) - afClose(lRec - 1)) < (sTopTail / 8.0F)) Then
					If (sTopTail > System.Math.Abs(sBodyTop)) Then
						Call oSignals.AddSignal(enuSignals.LongSig, lRec)
					End If
				End If
			ElseIf (sBodyTop > 0.0F And sTopTail < 0.0F) Then
				If (Math.Abs(afClose(lRec) - afClose(lRec - 1)) < Math.Abs(sTopTail) / 8.0F) Then
					If (Math.Abs(sTopTail) > sBodyTop) Then
						Call oSignals.AddSignal(enuSignals.ShortSig, lRec)
					End If
				End If
			End If
		Next

	End Sub

End Class
