' Draws floor pivot support and resistance levels for each period and adds bounce signals.
' RunSignals walks the data one period at a time. FindLastOpenDaily, or FindSessionOpenDaily as a
' fallback, picks the first opening bar, and FindSessionEndDaily finds where each period ends.
' GetRangeDaily takes the high, low and last close of the calendar month before the period's open
' from the confirmed daily series. FloorPivotLevels turns those into four resistance and four
' support levels. The levels are drawn across the period when plotting, and each bar is tested for
' piercing a level and closing back across it, which adds a Sell or Buy. CreatePlot runs this over
' every record with drawing; CreateSignals runs it over the requested range without.
Imports System
Imports System.Drawing

Imports CallaRo

Public Class CSystemFloorBounceDaily
	Inherits CSystemBase

	''' <summary>
	''' Open bar of the previous period, which GetRange uses as the start of its window; a value
	''' below 0 makes GetRange report no range.
	''' </summary>
	Protected mnPrevOpenBar As Integer = -1
	''' <summary>
	''' Reset to -1 at the start of each RunSignals call and then set to each period's open bar
	''' after that bar is clamped to nStartRec.
	''' </summary>
	Private mnPrevOpenBarDaily As Integer = -1

	Public Sub New()
		MyBase.New()

		Dim sDescription As String

		sDescription = "Using the Floor Pivots levels this system will fire signals when the high/low violates a support/resistance level and " & _
		  "the next bar closes below that level."
		' Initialize system components
		Dim anLineColor() As Color = New Color() {Color.Green, Color.Green, Color.Green, Color.Green, Color.Red, Color.Red, Color.Red, Color.Red}
		' Indexes 0-3 of each display array style the four supports and 4-7 the four resistances,
		' matching asOutputName and the anColor, anStyle and anWidth indexes read in RunSignals;
		' the styles keep enuLineStyle's default value.
		Dim ayLineType() As enuLineStyle = New enuLineStyle(7) {}
		Dim anLineWidth() As Short = New Short() {1, 1, 1, 1, 1, 1, 1, 1}
		' The system takes no user parameters: every parameter and optimization array is empty,
		' and InitializeParameters is given a count of 0.
		Dim asParamName() As String = New String() {}
		Dim aenParamType() As enuParamType = New enuParamType() {}
		Dim afDefault() As Single = New Single() {}
		Dim afLow() As Single = New Single() {}
		Dim afHigh() As Single = New Single() {}
		Dim afStep() As Single = New Single() {}
		Dim afOptFrom() As Single = New Single() {}
		Dim afOptTo() As Single = New Single() {}
		Dim aabOptimize() As Boolean = New Boolean() {}
		Dim asOutputName() As String = {"Support 1", "Support 2", "Support 3", "Support 4", "Resistance 1", "Resistance 2", _
		 "Resistance 3", "Resistance 4"}

		' Initialize shared members
		MyBase.InitializeSystem(enuSystemClass.sysPlotting)
		MyBase.InitializeDescription("Floor Daily Bounce", "Floor-Bounce-D", sDescription)

		' The count of 8 matches the eight output names and the indexes 0-7 that RunSignals reads
		' from the display arrays.
		MyBase.InitializeDisplaySettings(8, asOutputName, anLineColor, ayLineType, anLineWidth)
		MyBase.InitializeParameters(0, asParamName, aenParamType, afDefault)
		MyBase.InitializeParameterDisplaySettings(afLow, afHigh)
		' Initialize optimization settings
		MyBase.InitializeOptimization(afStep, afOptFrom, afOptTo, aabOptimize)
	End Sub

	Public Overrides Sub CreatePlot(ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase)
		' Covers every record from 0 to NumRec - 1, and signals are still added to oSignals while
		' drawing.
		RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True, manLineColor, manLineStyle, manLineWidth)
	End Sub

	Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase)
		' Passes Nothing for the plot, which RunSignals only touches when bPlot is True.
		RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, Nothing, False, manLineColor, manLineStyle, manLineWidth)
	End Sub

	Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
		' A fixed warm-up that ignores afMaxParam, since the system has no parameters.
		Return 500
	End Function

	''' <summary>
	''' Shared by CreatePlot and CreateSignals. Signals are only added for bars in
	''' nStartRec..nEndRec, while a period's lines are drawn across its whole span.
	''' </summary>
	Private Sub RunSignals(ByVal nStartRec As Integer, _
     ByVal nEndRec As Integer, _
     ByVal oDP As CallaRo.CNSDPBase, _
     ByVal oSignals As CallaRo.CSignalsBase, _
     ByVal oIndicators As CallaRo.CIndicatorLibBase, _
     ByVal oPlot As CallaRo.CSystemPlotBase, _
     ByVal bPlot As Boolean, _
     ByVal anColor() As Integer, _
     ByVal anStyle() As CallaRo.enuLineStyle, _
     ByVal anWidth() As Short)

		Dim nBar As Integer
		Dim nOpenBarDaily As Integer
		Dim nCloseBarDaily As Integer
		Dim fPrevClose As Single

		Dim fR1 As Single
		Dim fR2 As Single
		Dim fR3 As Single
		Dim fR4 As Single
		Dim fS1 As Single
		Dim fS2 As Single
		Dim fS3 As Single
		Dim fS4 As Single

		Dim fDailyHigh As Single
		Dim fDailyLow As Single

		' Weekly data returns at once, so the helpers' Week branches are not reached from here.
		If oDP.Periodicity = enuPeriodicity.Week Then Return

		' only run for time based data
		If oDP.Period.TimeBased = False Then Return

		' Reset so that each run starts without the previous run's value.
		mnPrevOpenBarDaily = -1
		nOpenBarDaily = FindLastOpenDaily(oDP, nStartRec)
		' FindLastOpenDaily returns 0 both for a real open at bar 0 and for its early exits (one
		' record, or nStartRec <= 0). In that case the scan starts at the first bar of the next
		' period instead, or at bar 0 if FindSessionOpenDaily finds no next period.
		If nOpenBarDaily = 0 Then nOpenBarDaily = FindSessionOpenDaily(oDP, nStartRec)
		Do
			' One bar before the next period's first bar, or the last record when no later period
			' exists.
			nCloseBarDaily = FindSessionEndDaily(oDP, nOpenBarDaily)
			' The levels come from the calendar month before this period's open bar. A period for
			' which no such month can be found gets no lines and no signals.
			If GetRangeDaily(oDP, nOpenBarDaily, fDailyHigh, fDailyLow, fPrevClose) Then
				' Uses the overload that returns all four levels on each side.
				Call FloorPivotLevels(fDailyHigh, fDailyLow, fPrevClose, fR1, fR2, fR3, fR4, fS1, fS2, fS3, fS4)

				' Plot the bar if plotting it
				If bPlot Then
					' Lines run from the open of the period's first bar to the close of its last
					' bar, using the span as it was before clamping.
					oPlot.PlotPriceLineEx(nOpenBarDaily, fS1, enuBarPos.Open, nCloseBarDaily, fS1, enuBarPos.Close, anColor(0), anStyle(0), anWidth(0))
					oPlot.PlotPriceLineEx(nOpenBarDaily, fS2, enuBarPos.Open, nCloseBarDaily, fS2, enuBarPos.Close, anColor(1), anStyle(1), anWidth(1))

					oPlot.PlotPriceLineEx(nOpenBarDaily, fS3, enuBarPos.Open, nCloseBarDaily, fS3, enuBarPos.Close, anColor(2), anStyle(2), anWidth(2))
					oPlot.PlotPriceLineEx(nOpenBarDaily, fS4, enuBarPos.Open, nCloseBarDaily, fS4, enuBarPos.Close, anColor(3), anStyle(3), anWidth(3))

					oPlot.PlotPriceLineEx(nOpenBarDaily, fR1, enuBarPos.Open, nCloseBarDaily, fR1, enuBarPos.Close, anColor(4), anStyle(4), anWidth(4))
					oPlot.PlotPriceLineEx(nOpenBarDaily, fR2, enuBarPos.Open, nCloseBarDaily, fR2, enuBarPos.Close, anColor(5), anStyle(5), anWidth(5))

					oPlot.PlotPriceLineEx(nOpenBarDaily, fR3, enuBarPos.Open, nCloseBarDaily, fR3, enuBarPos.Close, anColor(6), anStyle(6), anWidth(6))
					oPlot.PlotPriceLineEx(nOpenBarDaily, fR4, enuBarPos.Open, nCloseBarDaily, fR4, enuBarPos.Close, anColor(7), anStyle(7), anWidth(7))

				End If

				' Only the signal scan is clamped; the lines above already used the full period.
				If nOpenBarDaily < nStartRec Then nOpenBarDaily = nStartRec
				If nCloseBarDaily > nEndRec Then nCloseBarDaily = nEndRec

				' Each bar gets at most one signal. Resistance tests run before support tests,
				' each side starting with the nearest level. Example: with R1 114 and R2 122, a
				' bar with high 124 and close 118 fails the R1 test because its close is not below
				' 114, then fires Sell on R2.
				For nBar = nOpenBarDaily To nCloseBarDaily
					If (oDP.High(nBar) > fR1) And (oDP.Close(nBar) < fR1) Then
						oSignals.AddSignal(enuSignals.Sell, nBar)
					ElseIf (oDP.High(nBar) > fR2) And (oDP.Close(nBar) < fR2) Then
						oSignals.AddSignal(enuSignals.Sell, nBar)
					ElseIf (oDP.High(nBar) > fR3) And (oDP.Close(nBar) < fR3) Then
						oSignals.AddSignal(enuSignals.Sell, nBar)
					ElseIf (oDP.High(nBar) > fR4) And (oDP.Close(nBar) < fR4) Then
						oSignals.AddSignal(enuSignals.Sell, nBar)
					ElseIf (oDP.Low(nBar) < fS1) And (oDP.Close(nBar) > fS1) Then
						oSignals.AddSignal(enuSignals.Buy, nBar)
					ElseIf (oDP.Low(nBar) < fS2) And (oDP.Close(nBar) > fS2) Then
						oSignals.AddSignal(enuSignals.Buy, nBar)
					ElseIf (oDP.Low(nBar) < fS3) And (oDP.Close(nBar) > fS3) Then
						oSignals.AddSignal(enuSignals.Buy, nBar)
					ElseIf (oDP.Low(nBar) < fS4) And (oDP.Close(nBar) > fS4) Then
						oSignals.AddSignal(enuSignals.Buy, nBar)
					End If
				Next nBar
			End If
			' This holds the clamped open, so on the first pass it can be nStartRec rather than
			' the period's real first bar.
			mnPrevOpenBarDaily = nOpenBarDaily
			' The next period starts on the bar after this one's close; the loop stops once
			' that passes nEndRec.
			nOpenBarDaily = nCloseBarDaily + 1

		Loop While nOpenBarDaily <= nEndRec

	End Sub

	''' <summary>
	''' Returns the first bar of the period after the one holding nStartRec, with 0 meaning there is
	''' none. For daily data a period is a calendar month and for weekly data a calendar year: the
	''' date is moved to the last second of its month or year before NextTradeDate. Example: a daily
	''' bar on 15 March becomes 1 March, then 1 April, then 31 March 23:59:59.
	''' </summary>
	Protected Function FindSessionOpen(ByVal oDP As CallaRo.CNSDPBase, _
	 ByVal nStartRec As Integer) As Integer

		' With one record or none there is no next period to find.
		If oDP.NumRec <= 1 Then Return 0

		If nStartRec < 0 Then
			nStartRec = 0
		ElseIf nStartRec >= oDP.NumRec Then
			' A start past the end returns the last record rather than 0.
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
		' When the record found is dated before dtNext, the next period starts one bar later. If
		' that record is already the last one, 0 signals that there is no next period.
		If oDP.Date(nFirstBarInPeriod) < dtNext Then
			If nFirstBarInPeriod = oDP.NumRec - 1 Then Return 0
			nFirstBarInPeriod = nFirstBarInPeriod + 1
		End If

		Return nFirstBarInPeriod

	End Function

	''' <summary>
	''' Returns the first bar of the period holding nStartRec. Daily dates move back to the 1st of
	''' their month and weekly dates to 1 January before MakeOpenDate. Returns 0 for a single record
	''' or for nStartRec &lt;= 0.
	''' </summary>
	Protected Function FindLastOpen(ByVal oDP As CallaRo.CNSDPBase, _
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
		' If no record was found (a negative index) or the found record is dated before the
		' period's opening date, the open is the following bar.
		If nOpenBar < 0 OrElse dtStart > oDP.Date(nOpenBar) Then
			nOpenBar = nOpenBar + 1
		End If

		Return nOpenBar

	End Function

	''' <summary>
	''' Last bar of the period holding nStartRec: one before the next period's first bar, or the
	''' final record when FindSessionOpen reports no next period with 0.
	''' </summary>
	Protected Function FindSessionEnd(ByVal oDP As CallaRo.CNSDPBase, _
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
	''' Gets the high, low and close of the previous period, meaning the bars from mnPrevOpenBar
	''' through the bar just before nStartBar. Example: mnPrevOpenBar 10 and nStartBar 20 give bars
	''' 10 to 19 (ReDim(9) makes ten elements) and the close of bar 19. Returns False for nStartBar
	''' 0 or when no previous open has been recorded.
	''' </summary>
	Protected Function GetRange(ByVal oDP As CallaRo.CNSDPBase, ByVal nStartBar As Integer,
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

		' The window is copied into new arrays and only those copies are sorted; after sorting,
		' the last element is the highest high and the first is the lowest low.
		Array.Copy(oDP.ArrHigh(), mnPrevOpenBar, afHigh, 0, afHigh.Length)
		Array.Copy(oDP.ArrLow(), mnPrevOpenBar, afLow, 0, afLow.Length)
		Array.Sort(afHigh)
		Array.Sort(afLow)

		' If nStartBar equals mnPrevOpenBar, ReDim(-1) gives zero elements and no range is
		' reported.
		If afHigh.Length = 0 Then Return False
		fHighestHigh = afHigh(afHigh.Length - 1)
		fLowestLow = afLow(0)
		Return True

	End Function

	''' <summary>
	''' Runs the same steps as FindSessionOpen. RunSignals uses it to choose the first period when
	''' FindLastOpenDaily gives 0.
	''' </summary>
	Public Function FindSessionOpenDaily(ByVal oDP As CallaRo.CNSDPBase, _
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
	''' Runs the same steps as FindLastOpen. RunSignals uses it to find the open of the period
	''' holding nStartRec.
	''' </summary>
	Friend Function FindLastOpenDaily(ByVal oDP As CallaRo.CNSDPBase, _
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
	''' As in FindSessionEnd, the period ends one bar before the next open. A start past the last
	''' record keeps the last record as the end.
	''' </summary>
	Public Function FindSessionEndDaily(ByVal oDP As CallaRo.CNSDPBase, _
	 ByVal nStartBar As Integer) As Integer

		Dim nEndDay As Integer
		' Calls FindSessionOpen rather than FindSessionOpenDaily; the two run the same steps.
		nEndDay = FindSessionOpen(oDP, nStartBar)
		If nEndDay = 0 Then
			nEndDay = oDP.NumRec - 1
		ElseIf nStartBar >= oDP.NumRec Then
			' do nothing
		Else
			nEndDay = nEndDay - 1
		End If
		Return nEndDay

	End Function

	''' <summary>
	''' Gets the high, low and final close of the calendar month before the date of nStartBar, taken
	''' from the confirmed daily series. Example: a bar on 10 April sets dtOpen to 31 March 23:59:59
	''' and dtPrev to the last second of February, so the range covers March's daily bars.
	''' </summary>
	Public Function GetRangeDaily(ByVal oDP As CallaRo.CNSDPBase, _
	 ByVal nStartBar As Integer, _
	 ByRef fHighestHigh As Single, _
	 ByRef fLowestLow As Single, _
	 ByRef fClose As Single) As Boolean

		Dim oDaily As CallaRo.CNSDPBase
		Dim dtOpen As Date
		Dim dtPrev As Date
		Dim nOpen As Integer
		Dim nPrevOpen As Integer

		oDaily = oDP.GetDP(enuDPConfirmation.Confirmed, enuPeriodicity.Day, 1)
		dtOpen = oDP.Date(nStartBar).Date
		' Nothing is Date's default value. Either that date or a missing daily series gives no
		' range.
		If dtOpen = Nothing OrElse oDaily Is Nothing Then
			Return False
		End If

		dtOpen = dtOpen.AddDays(-(dtOpen.Day - 1))
		dtPrev = dtOpen.AddMonths(-1)
		dtOpen = dtOpen.AddSeconds(-1)
		dtPrev = dtPrev.AddSeconds(-1)

		' FindSessionOpen on the daily series returns the first daily bar of the month after the
		' one holding that record, so one less is that month's last daily bar. A result of 0,
		' meaning no later month, makes nOpen -1 and the call fails.
		nOpen = oDaily.FindRecordByDate(dtOpen)
		nOpen = FindSessionOpen(oDaily, nOpen) - 1

		If nOpen < 0 Then Return False

		nPrevOpen = oDaily.FindRecordByDate(dtPrev)
		If nPrevOpen < 0 Then Return False

		' From a record in the earlier month, this gives the first daily bar of the following
		' month, so nPrevOpen..nOpen spans the month that nOpen closes.
		nPrevOpen = FindSessionOpen(oDaily, nPrevOpen)
		' The close used for the pivot is the close of that month's last daily bar.
		fClose = oDaily.Close(nOpen)

		Dim afHigh() As Single
		Dim afLow() As Single

		ReDim afHigh(nOpen - nPrevOpen)
		ReDim afLow(nOpen - nPrevOpen)

		Array.Copy(oDaily.ArrHigh(), nPrevOpen, afHigh, 0, afHigh.Length)
		Array.Copy(oDaily.ArrLow(), nPrevOpen, afLow, 0, afLow.Length)
		Array.Sort(afHigh)
		Array.Sort(afLow)

		If afHigh.Length = 0 Then Return False
		fHighestHigh = afHigh(afHigh.Length - 1)
		fLowestLow = afLow(0)
		Return True

	End Function

	''' <summary>
	''' The four overloads run the same arithmetic and differ only in which results they return. P
	''' is the mean of high, low and close, B is the midpoint of high and low, and T is B mirrored
	''' about P; the swap keeps B &lt;= T. Example: H 110, L 90, C 94 give P 98, B 100 and T 96,
	''' which swap to B 96 and T 100.
	''' </summary>
	Protected Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByRef fR1 As Single, ByRef fR2 As Single, ByRef fR3 As Single, ByRef fR4 As Single, ByRef fS1 As Single, ByRef fS2 As Single, ByRef fS3 As Single, ByRef fS4 As Single, ByRef fP As Single, ByRef fB As Single, ByRef fT As Single)

		fP = (fHigh + fLow + fClose) / 3
		fB = (fHigh + fLow) / 2
		fT = (fP - fB) + fP

		If fB > fT Then
			Dim f As Single
			f = fT
			fT = fB
			fB = f
		End If

		' Example: H 110, L 90, C 106 give P 102, R1 114, S1 94, R2 122, S2 82, R3 134, S3 74, R4
		' 142 and S4 62. When the close lies between the low and the high, as it does for the
		' ranges built here, each R is at least the one before it and each S at most.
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
	''' Returns only the first three levels on each side; P, B, T, R4 and S4 are computed locally
	''' and dropped.
	''' </summary>
	Protected Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByRef fR1 As Single, ByRef fR2 As Single, ByRef fR3 As Single, ByRef fS1 As Single, ByRef fS2 As Single, ByRef fS3 As Single)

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
	''' The overload RunSignals calls: all four levels on each side, with P, B and T kept local.
	''' </summary>
	Protected Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByRef fR1 As Single, ByRef fR2 As Single, ByRef fR3 As Single, ByRef fR4 As Single, ByRef fS1 As Single, ByRef fS2 As Single, ByRef fS3 As Single, ByRef fS4 As Single)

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
	''' Returns the first two levels on each side together with P and the ordered B and T.
	''' </summary>
	Protected Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByRef fR1 As Single, ByRef fR2 As Single, ByRef fS1 As Single, ByRef fS2 As Single, ByRef fP As Single, ByRef fB As Single, ByRef fT As Single)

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
