' Draws the central floor pivot P and the band between B and T for each period of the chart's own
' data, and signals when price breaks out of that band. RunSignals steps through the periods with
' FindLastOpen, FindSessionOpen and FindSessionEnd. GetRange takes the previous period's high, low
' and last close from the bars between mnPrevOpenBar and the current open, so the first period
' only records where it started. FloorPivotLevels derives P, B and T. An optional filter lets a
' period fire only when its band is narrower than the last band by at least the chosen percent.
' mnPrevOpenBar is the only state shared between loop passes and helpers, and each RunSignals call
' resets it.
Imports System
Imports System.Drawing

Imports CallaRo

Public Class CSystemFloorBreakCentral
	Inherits CSystemBase

	''' <summary>
	''' Open bar of the period just processed. GetRange uses it as the start of the previous
	''' period's window, and -1 means no previous period yet.
	''' </summary>
	Private mnPrevOpenBar As Integer = -1

	Public Sub New()
		MyBase.New()

		Dim sDescription As String

		sDescription = "This system becomes active when todays range is X% tighter than yesterdays."

		' Initialize system components
		Dim asOutputName() As String = {"Support 1", "Support 2", "Resistance 1", "Resistance 2", "fP", "fB", "fT"}
		' RunSignals draws with indexes 4-6 of these display arrays, which are the fP, fB and fT
		' outputs.
		Dim anLineColor() As Color = New Color() {Color.Red, Color.Red, Color.Green, Color.Green, Color.Fuchsia, Color.Fuchsia, Color.Fuchsia}
		Dim ayLineType() As enuLineStyle = New enuLineStyle(6) {}
		Dim anLineWidth() As Short = New Short() {1, 1, 1, 1, 1, 1, 1}
		' Parameter 0 is the percent by which the band must narrow; parameter 1 switches that
		' filter on and defaults to 0, which is off.
		Dim asParamName() As String = New String() {"Differential Percentage", "Use Differential Percentage"}
		Dim aenParamType() As enuParamType = New enuParamType() {enuParamType.None, enuParamType.Boolean}
		Dim afDefault() As Single = New Single() {2, 0}
		Dim afLow() As Single = New Single() {0, 0}
		Dim afHigh() As Single = New Single() {100, -1}
		Dim afStep() As Single = New Single() {0, -1}
		Dim afOptFrom() As Single = New Single() {50, 0}
		Dim afOptTo() As Single = New Single() {0.1, 1}
		Dim aabOptimize() As Boolean = New Boolean() {False, False}

		' Initialize shared members
		MyBase.InitializeSystem(enuSystemClass.sysPlotting)
		MyBase.InitializeDescription("Floor Break Central", "Floor-Break-C", sDescription)

		MyBase.InitializeDisplaySettings(7, asOutputName, anLineColor, ayLineType, anLineWidth)
		MyBase.InitializeParameters(2, asParamName, aenParamType, afDefault)
		MyBase.InitializeParameterDisplaySettings(afLow, afHigh)
		' Initialize optimization settings
		MyBase.InitializeOptimization(afStep, afOptFrom, afOptTo, aabOptimize)
	End Sub

	Public Overrides Sub CreatePlot(ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase)
		' ParameterValue(0) becomes Percent, and ParameterValue(1), through Convert.ToBoolean,
		' becomes UsePercent.
		RunSignals(0, oDP.NumRec - 1, oDP, MyBase.ParameterValue(0), Convert.ToBoolean(MyBase.ParameterValue(1)), oSignals, oIndicators, oPlot, True, manLineColor, manLineStyle, manLineWidth)
	End Sub

	Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase)
		' Passes Nothing for the plot, which RunSignals only touches when bPlot is True.
		RunSignals(nStartRec, nEndRec, oDP, MyBase.ParameterValue(0), Convert.ToBoolean(MyBase.ParameterValue(1)), oSignals, oIndicators, Nothing, False, manLineColor, manLineStyle, manLineWidth)
	End Sub

	Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
		Return 500
	End Function

	Private Sub RunSignals(ByVal nStartRec As Integer, _
	  ByVal nEndRec As Integer, _
	  ByVal oDP As CallaRo.CNSDPBase, _
	  ByVal Percent As Single, _
	  ByVal UsePercent As Boolean, _
	  ByVal oSignals As CallaRo.CSignalsBase, _
	  ByVal oIndicators As CallaRo.CIndicatorLibBase, _
	  ByVal oPlot As CallaRo.CSystemPlotBase, _
	  ByVal bPlot As Boolean, _
	  ByVal anColor() As Integer, _
	  ByVal anStyle() As CallaRo.enuLineStyle, _
	  ByVal anWidth() As Short)


		' Weekly data and data that is not time based produce nothing.
		If oDP.Periodicity = enuPeriodicity.Week Then Return

		' only run for time based data
		If oDP.Period.TimeBased = False Then Return

		Dim nOpenBar As Integer
		Dim nCloseBar As Integer
		Dim nBar As Integer
		Dim fHighestHigh As Single
		Dim fLowestLow As Single
		Dim fClose As Single

		Dim fR1 As Single
		Dim fR2 As Single
		Dim fS1 As Single
		Dim fS2 As Single
		Dim fP As Single
		Dim fB As Single
		Dim fT As Single


		' Diff carries the last width across periods; bSeeded tells whether one has been
		' recorded yet.
		Dim PrevDiff As Single
		Dim Diff As Single
		Dim bSeeded As Boolean
		Dim temp As Single


		' Each run starts with no previous period, so GetRange fails for the first period and that
		' pass only records its open bar.
		mnPrevOpenBar = -1
		nOpenBar = FindLastOpen(oDP, nStartRec)
		' A 0 from FindLastOpen sends the scan to the first bar of the next period, or to bar 0
		' when there is none.
		If nOpenBar = 0 Then nOpenBar = FindSessionOpen(oDP, nStartRec)
		Do
			nCloseBar = FindSessionEnd(oDP, nOpenBar)
			' The range comes from this series' own bars of the previous period, not from a daily
			' series.
			If GetRange(oDP, nOpenBar, fHighestHigh, fLowestLow, fClose) Then

				' Uses the overload that returns R1, R2, S1, S2 together with P, B and T; only P,
				' B and T feed the signals.
				Call FloorPivotLevels(fHighestHigh, fLowestLow, fClose, fR1, fR2, fS1, fS2, fP, fB, fT)

				If bPlot Then
					' Lines are drawn across the period's full span, before that span is clamped.
					oPlot.PlotPriceLineEx(nOpenBar, fP, enuBarPos.Open, nCloseBar, fP, enuBarPos.Close, anColor(4), anStyle(4), anWidth(4))
					oPlot.PlotPriceLineEx(nOpenBar, fB, enuBarPos.Open, nCloseBar, fB, enuBarPos.Close, anColor(5), anStyle(5), anWidth(5))
					oPlot.PlotPriceLineEx(nOpenBar, fT, enuBarPos.Open, nCloseBar, fT, enuBarPos.Close, anColor(6), anStyle(6), anWidth(6))
				End If
				If nOpenBar < nStartRec Then nOpenBar = nStartRec
				If nCloseBar > nEndRec Then nCloseBar = nEndRec

				'---------check to see if floor is permitted days --------
				If fB > fT Then
					temp = fT
					fT = fB
					fB = temp
				End If

				' With the width filter on, the first period with levels only records its width
				' and fires nothing. A recorded width of exactly zero does not start this over.
				If Not bSeeded AndAlso UsePercent Then
					Diff = fT - fB
					bSeeded = True
				Else
					' Periods without a range skip this block, so Diff still holds the width of
					' the last period that had levels.
					PrevDiff = Diff
					Diff = fT - fB

					' Example: PrevDiff 4 and Percent 2 give a threshold of 4 - 0.08 = 3.92, so a
					' width of 3.9 fires and 3.95 does not. With the filter off, every period with
					' levels is scanned.
					If UsePercent = False OrElse Diff < PrevDiff - (PrevDiff / 100 * Percent) Then


						' Each bar fires at most one signal, tested in order. A dip below P that
						' closes above T buys, and a rise above P that closes below B sells. After
						' those, a close-to-close move from below B to above T buys, and from
						' above T to below B sells. Example: with P 102, B 100 and T 104, a bar
						' with low 101 and close 105 is a Buy.
						For nBar = nOpenBar To nCloseBar

							If (oDP.Low(nBar) < fP) And (oDP.Close(nBar) > fT) Then
								oSignals.AddSignal(enuSignals.Buy, nBar)
							ElseIf (oDP.High(nBar) > fP) And (oDP.Close(nBar) < fB) Then
								oSignals.AddSignal(enuSignals.Sell, nBar)

							ElseIf (nBar > nOpenBar) And (oDP.Close(nBar - 1) < fB And oDP.Close(nBar) > fT) Then ' Cross over
								oSignals.AddSignal(enuSignals.Buy, nBar)
							ElseIf (nBar > nOpenBar) And (oDP.Close(nBar - 1) > fT And oDP.Close(nBar) < fB) Then ' Cross Under
								oSignals.AddSignal(enuSignals.Sell, nBar)
							End If

						Next nBar

					End If
				End If
			End If
			' Recorded after the clamp, so GetRange on the next pass starts its window at this
			' bar.
			mnPrevOpenBar = nOpenBar
			nOpenBar = nCloseBar + 1
		Loop While nOpenBar <= nEndRec

	End Sub

	''' <summary>
	''' Returns the first bar of the next period, or 0 when there is none. For daily data a period
	''' is a calendar month, which ends at the last second of the month.
	''' </summary>
	Private Function FindSessionOpen(ByVal oDP As CallaRo.CNSDPBase, _
	 ByVal nStartRec As Integer) As Integer

		If oDP.NumRec <= 1 Then Return 0

		If nStartRec < 0 Then
			nStartRec = 0
		ElseIf nStartRec >= oDP.NumRec Then
			Return oDP.NumRec - 1
		End If

		Dim dtStart, dtNext As Date

		dtStart = oDP.Date(nStartRec)

		Select Case oDP.Periodicity
			Case enuPeriodicity.Minute
				dtStart = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeCloseDate(dtStart)
			Case enuPeriodicity.Day
				dtStart = dtStart.Date
				dtStart = dtStart.AddDays(-(dtStart.Day - 1))
				dtStart = dtStart.AddMonths(1)
				dtStart = dtStart.AddSeconds(-1)
			Case enuPeriodicity.Week
				dtStart = dtStart.Date
				dtStart = dtStart.AddDays(-(dtStart.DayOfYear - 1))
				dtStart = dtStart.AddYears(1)
				dtStart = dtStart.AddSeconds(-1)
		End Select

		' Get the start of the next period
		dtNext = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).NextTradeDate(dtStart)

		' Find the start of the next period
		Dim nFirstBarInPeriod As Integer
		nFirstBarInPeriod = oDP.FindRecordByDate(dtNext)
		If oDP.Date(nFirstBarInPeriod) < dtNext Then
			If nFirstBarInPeriod = oDP.NumRec - 1 Then Return 0
			nFirstBarInPeriod = nFirstBarInPeriod + 1
		End If

		Return nFirstBarInPeriod

	End Function

	''' <summary>
	''' Returns the first bar of the period holding nStartRec, or 0 for a single record or for
	''' nStartRec &lt;= 0.
	''' </summary>
	Private Function FindLastOpen(ByVal oDP As CallaRo.CNSDPBase, _
	 ByVal nStartRec As Integer) As Integer

		Dim nOpenBar As Integer
		If oDP.NumRec <= 1 Then Return 0
		If nStartRec <= 0 Then Return 0

		If nStartRec >= oDP.NumRec Then nStartRec = oDP.NumRec - 1

		Dim dtStart, dtPrev As Date

		dtStart = oDP.Date(nStartRec)
		Select Case oDP.Periodicity
			Case enuPeriodicity.Day
				dtStart = dtStart.AddDays(-(dtStart.Day - 1))
			Case enuPeriodicity.Week
				dtStart = dtStart.AddDays(-(dtStart.DayOfYear - 1))
		End Select
		dtStart = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeOpenDate(dtStart)

		' get start of the previous period
		dtPrev = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).PrevTradeDate(dtStart)

		nOpenBar = oDP.FindRecordByDate(dtStart)
		If nOpenBar < 0 OrElse dtStart > oDP.Date(nOpenBar) Then
			nOpenBar = nOpenBar + 1
		End If

		Return nOpenBar

	End Function

	''' <summary>
	''' Last bar of the period holding nStartRec, or the final record when FindSessionOpen reports
	''' no next period.
	''' </summary>
	Private Function FindSessionEnd(ByVal oDP As CallaRo.CNSDPBase, _
	 ByVal nStartRec As Integer) As Integer

		Dim nEndDay As Integer
		nEndDay = FindSessionOpen(oDP, nStartRec)
		If nEndDay = 0 Then
			nEndDay = oDP.NumRec - 1
		Else
			nEndDay = nEndDay - 1
		End If
		Return nEndDay

	End Function

	''' <summary>
	''' Gets the highest high and lowest low over bars mnPrevOpenBar through nStartBar - 1, and the
	''' close of nStartBar - 1. Returns False when nStartBar is 0, when no previous open is
	''' recorded, or when the window is empty.
	''' </summary>
	Private Function GetRange(ByVal oDP As CallaRo.CNSDPBase, ByVal nStartBar As Integer, _
	  ByRef fHighestHigh As Single, ByRef fLowestLow As Single, ByRef fClose As Single) As Boolean

		nStartBar = nStartBar - 1

		If nStartBar < 0 Then Return False

		Dim bNoPrev As Boolean

		bNoPrev = (mnPrevOpenBar < 0)
		If bNoPrev Then Return False

		fClose = oDP.Close(nStartBar)

		Dim afHigh() As Single
		Dim afLow() As Single

		ReDim afHigh(nStartBar - mnPrevOpenBar)
		ReDim afLow(nStartBar - mnPrevOpenBar)

		Array.Copy(oDP.ArrHigh(), mnPrevOpenBar, afHigh, 0, afHigh.Length)
		Array.Copy(oDP.ArrLow(), mnPrevOpenBar, afLow, 0, afLow.Length)
		Array.Sort(afHigh)
		Array.Sort(afLow)

		If afHigh.Length = 0 Then Return False
		fHighestHigh = afHigh(afHigh.Length - 1)
		fLowestLow = afLow(0)
		Return True

	End Function

	''' <summary>
	''' The four overloads share one arithmetic: P is the mean of high, low and close, B is their
	''' midpoint, and T is B mirrored about P, swapped so that B &lt;= T. This one returns every
	''' result.
	''' </summary>
	Private Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, _
	 ByRef fR1 As Single, ByRef fR2 As Single, ByRef fR3 As Single, ByRef fR4 As Single, _
	 ByRef fS1 As Single, ByRef fS2 As Single, ByRef fS3 As Single, ByRef fS4 As Single, _
	 ByRef fP As Single, ByRef fB As Single, ByRef fT As Single)

		fP = (fHigh + fLow + fClose) / 3
		fB = (fHigh + fLow) / 2
		fT = (fP - fB) + fP

		If fB > fT Then
			Dim f As Single
			f = fT
			fT = fB
			fB = f
		End If

		fR1 = (2 * fP) - fLow
		fS1 = (2 * fP) - fHigh
		fR2 = fP - fS1 + fR1
		fS2 = fP - (fR1 - fS1)
		fR3 = (2 * (fP - fLow)) + fHigh
		fS3 = fLow - (2 * (fHigh - fP))
		fR4 = fR2 - fR1 + fR3

		fS4 = fS3 - (fS1 - fS2)

	End Sub

	''' <summary>
	''' Returns the first three levels on each side; everything else stays local.
	''' </summary>
	Private Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, _
	 ByRef fR1 As Single, ByRef fR2 As Single, ByRef fR3 As Single, _
	 ByRef fS1 As Single, ByRef fS2 As Single, ByRef fS3 As Single)

		Dim fP, fB, fT, fR4, fS4 As Single

		fP = (fHigh + fLow + fClose) / 3
		fB = (fHigh + fLow) / 2
		fT = (fP - fB) + fP

		If fB > fT Then
			Dim f As Single
			f = fT
			fT = fB
			fB = f
		End If

		fR1 = (2 * fP) - fLow
		fS1 = (2 * fP) - fHigh
		fR2 = fP - fS1 + fR1
		fS2 = fP - (fR1 - fS1)
		fR3 = (2 * (fP - fLow)) + fHigh
		fS3 = fLow - (2 * (fHigh - fP))
		fR4 = fR2 - fR1 + fR3
		fS4 = fS3 - (fS1 - fS2)

	End Sub

	''' <summary>
	''' Returns all four levels on each side, with P, B and T kept local.
	''' </summary>
	Private Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, _
	 ByRef fR1 As Single, ByRef fR2 As Single, ByRef fR3 As Single, ByRef fR4 As Single, _
	 ByRef fS1 As Single, ByRef fS2 As Single, ByRef fS3 As Single, ByRef fS4 As Single)

		Dim fP, fB, fT As Single

		fP = (fHigh + fLow + fClose) / 3
		fB = (fHigh + fLow) / 2
		fT = (fP - fB) + fP

		If fB > fT Then
			Dim f As Single
			f = fT
			fT = fB
			fB = f
		End If

		fR1 = (2 * fP) - fLow
		fS1 = (2 * fP) - fHigh
		fR2 = fP - fS1 + fR1
		fS2 = fP - (fR1 - fS1)
		fR3 = (2 * (fP - fLow)) + fHigh
		fS3 = fLow - (2 * (fHigh - fP))
		fR4 = fR2 - fR1 + fR3
		fS4 = fS3 - (fS1 - fS2)

	End Sub

	''' <summary>
	''' The overload RunSignals calls: the first two levels on each side plus P and the ordered B
	''' and T.
	''' </summary>
	Private Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, _
	 ByRef fR1 As Single, ByRef fR2 As Single, _
	 ByRef fS1 As Single, ByRef fS2 As Single, _
	 ByRef fP As Single, ByRef fB As Single, ByRef fT As Single)

		Dim fR3, fR4, fS3, fS4 As Single

		fP = (fHigh + fLow + fClose) / 3
		fB = (fHigh + fLow) / 2
		fT = (fP - fB) + fP

		If fB > fT Then
			Dim f As Single
			f = fT
			fT = fB
			fB = f
		End If

		fR1 = (2 * fP) - fLow
		fS1 = (2 * fP) - fHigh
		fR2 = fP - fS1 + fR1
		fS2 = fP - (fR1 - fS1)
		fR3 = (2 * (fP - fLow)) + fHigh
		fS3 = fLow - (2 * (fHigh - fP))
		fR4 = fR2 - fR1 + fR3
		fS4 = fS3 - (fS1 - fS2)

	End Sub
End Class
