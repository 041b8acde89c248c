' Draws floor pivot levels on a time-based chart. For each session it takes the previous session's
' highest high, lowest low and last close, and from them derives a pivot, bottom and top central
' values, and four resistance and four support levels. Each chosen level is drawn as a flat line
' across the session's bars. Plot and GetEntryFilterData walk the sessions the same way, stepping
' with FindSessionOpen and FindSessionEnd and keeping the previous session's first bar in
' mnPrevOpenBar, which GetRange reads. That field must be reset before each walk and updated after
' every session, or GetRange would measure the wrong bars.
Imports System.Drawing
Imports CallaRo

Public Class CFloorPivot
	Inherits CIndicatorBase

#Region " Enumerations "
	''' <summary>
	''' Values equal the 'Show Level' list values set in the constructor, so ParameterValue(0) casts
	''' straight to this enumeration; AllLevels is 6, outside the range of the single levels.
	''' </summary>
	Protected Enum enuFloorPivotLevel
		AllLevels = 6
		CenterPivot = 0
		BottomPivot = -1
		TopPivot = 1
		ResistLevel1 = 2
		ResistLevel2 = 3
		ResistLevel3 = 4
		ResistLevel4 = 5
		SupportLevel1 = -2
		SupportLevel2 = -3
		SupportLevel3 = -4
		SupportLevel4 = -5
	End Enum

#End Region

#Region " Constructor "
	Public Sub New()
		MyBase.New()

		Dim sAbout As String = "Displays Floor Pivot levels."

		' Plot order is R1 to R4, S1 to S4, P, B, T; Plot reads colour, style and width at these
		' same indices, so a change of order here must be matched there.
		Dim asPlotNames(10) As String : asPlotNames(0) = "R1" : asPlotNames(1) = "R2" : asPlotNames(2) = "R3" : asPlotNames(3) = "R4" : asPlotNames(4) = "S1" : asPlotNames(5) = "S2" : asPlotNames(6) = "S3" : asPlotNames(7) = "S4" : asPlotNames(8) = "P" : asPlotNames(9) = "B" : asPlotNames(10) = "T"
		Dim anPlotColors(10) As Color : anPlotColors(0) = Color.Blue : anPlotColors(1) = Color.Blue : anPlotColors(2) = Color.Blue : anPlotColors(3) = Color.Blue : anPlotColors(4) = Color.Blue : anPlotColors(5) = Color.Blue : anPlotColors(6) = Color.Blue : anPlotColors(7) = Color.Blue : anPlotColors(8) = Color.Fuchsia : anPlotColors(9) = Color.Fuchsia : anPlotColors(10) = Color.Fuchsia
		' Left at the enumeration's default value for all eleven plots.
		Dim aenuStyles(10) As enuLineStyle
		Dim anWidths() As Short = {1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1}

		Dim asParamNames() As String = {"Show Level", "Show Current Only"}
		Dim aenuParamTypes() As enuParamType = {enuParamType.List, enuParamType.YesNo}
		' Defaults show all levels and every session; the range -5 to 6 matches the enumeration
		' and the check in ValidParameters.
		Dim afDefaults() As Single = {6, 0}
		Dim afMins() As Single = {-5, 0}
		Dim afMaxs() As Single = {6, 1}
		Dim afSteps() As Single = {1, 1}
		Dim afParamIncs() As Single = {0, 0}
		Dim afParamAccels() As Single = {11, 1}
		Dim afOptimizeBy() As Boolean = {False, False}
		Dim abShowParams() As Boolean = {True, False}
		Dim anNumItemsInList() As Integer = {12, 0}
		Dim anListValues(1)() As Integer
		' Value order pairs one to one with the names in asListNames(0); the second parameter is
		' Yes/No, so its list entries are only placeholders.
		anListValues(0) = {6, 0, -1, 1, 2, 3, 4, 5, -2, -3, -4, -5} : anListValues(1) = New Integer(11) {}
		Dim asListNames(1)() As String
		asListNames(0) = {"All Levels", "Center Pivot", "Bottom Pivot", "Top Pivot", "Resist1", "Resist2", "Resist3", "Resist4", "Support1", "Support2", "Support3", "Support4"} : asListNames(1) = {"", "", "", "", "", "", "", "", "", "", "", ""}

		InitializeIndicator(enuIndicatorType.OVERLAY)
		InitializeDescription("Floor Pivot", "FloorPiv", sAbout)
		InitializeDisplaySettings(11, asPlotNames, anPlotColors, aenuStyles, anWidths)
		InitializeParameters(2, asParamNames, aenuParamTypes, afDefaults)
		InitializeParameterDisplaySettings(afParamIncs, afParamAccels, abShowParams, anNumItemsInList, anListValues, asListNames)
		InitializeOptimization(afMins, afMaxs, afSteps, afOptimizeBy)
	End Sub
#End Region

#Region " Variables "
	''' <summary>
	''' First bar of the session before the one being processed; -1 means none is known yet, which
	''' makes GetRange return False.
	''' </summary>
	Protected mnPrevOpenBar As Integer = -1
#End Region

#Region " Indi Properties & Methods  "
	Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
		' When out of range the error text is set and the function ends without a Return, so it
		' yields False, the Boolean default.
		If mafParamValue(0) < -5 Or mafParamValue(0) > 6 Then
			sErrorDescription = "'Show Level' Field must be in:" & vbCrLf & _
														vbTab & "(0=Center Pivot, -1=Bottom Pivot, 1=Top Pivot" & vbCrLf & _
														vbTab & " 2=Resist1, 3=Resist2, 4=Resist3, 5=Resist4" & vbCrLf & _
														vbTab & "-2=Support1, -3=Support2, -4=Support3, -5=Support4)"
		Else
			' Valid only if no earlier step left an error description.
			Return (sErrorDescription Is Nothing OrElse sErrorDescription = "")
		End If
	End Function
	Public Overrides Sub Plot(oDP As CNSDPBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotExBase, oSignals As CVoteLineBase)
		Dim enuShowLevel As enuFloorPivotLevel = CType(ParameterValue(0), enuFloorPivotLevel)

		' Only time-based bars can be split into sessions, so nothing is drawn otherwise.
		If oDP.Period.TimeBased = False Then Exit Sub

		mnPrevOpenBar = -1

		Dim nSessionOpen, nSessionEnd As Integer

		' At -1 only the last session is drawn: nSessionOpen is the first bar of the final session
		' and mnPrevOpenBar the first bar of the session before it. Otherwise the walk starts at
		' the first session open after bar 0; since mnPrevOpenBar is still -1, that session gets
		' no lines and only serves as the reference for the next.
		If ParameterValue(1) = -1 Then
			nSessionOpen = FindLastOpen(oDP, oDP.NumRec)
			mnPrevOpenBar = FindLastOpen(oDP, nSessionOpen - 1)
		Else
			nSessionOpen = FindSessionOpen(oDP, 0)
		End If
		
		Dim fHH, fLL, fC, fR1, fR2, fR3, fR4, fS1, fS2, fS3, fS4, fP, fB, fT As Single
		While True
			nSessionEnd = FindSessionEnd(oDP, nSessionOpen)

			' A False result skips drawing for this session, but the walk still advances.
			If GetRange(oDP, nSessionOpen, fHH, fLL, fC) = True Then
				FloorPivotLevels(fHH, fLL, fC, fR1, fR2, fR3, fR4, fS1, fS2, fS3, fS4, fP, fB, fT)

				' Each line runs at one price from the session's first bar to its last.
				If CheckFloorLevel(enuShowLevel, enuFloorPivotLevel.ResistLevel1) = True Then oPlot.PlotPriceLineEx(nSessionOpen, fR1, enuBarPos.OpenPlusHalfGap, nSessionEnd, fR1, enuBarPos.ClosePlusHalfGap, manLineColor(0), LineStyle(0), LineWidth(0))
				If CheckFloorLevel(enuShowLevel, enuFloorPivotLevel.ResistLevel2) = True Then oPlot.PlotPriceLineEx(nSessionOpen, fR2, enuBarPos.OpenPlusHalfGap, nSessionEnd, fR2, enuBarPos.ClosePlusHalfGap, manLineColor(1), LineStyle(1), LineWidth(1))
				If CheckFloorLevel(enuShowLevel, enuFloorPivotLevel.ResistLevel3) = True Then oPlot.PlotPriceLineEx(nSessionOpen, fR3, enuBarPos.OpenPlusHalfGap, nSessionEnd, fR3, enuBarPos.ClosePlusHalfGap, manLineColor(2), LineStyle(2), LineWidth(2))
				If CheckFloorLevel(enuShowLevel, enuFloorPivotLevel.ResistLevel4) = True Then oPlot.PlotPriceLineEx(nSessionOpen, fR4, enuBarPos.OpenPlusHalfGap, nSessionEnd, fR4, enuBarPos.ClosePlusHalfGap, manLineColor(3), LineStyle(3), LineWidth(3))

				If CheckFloorLevel(enuShowLevel, enuFloorPivotLevel.SupportLevel1) = True Then oPlot.PlotPriceLineEx(nSessionOpen, fS1, enuBarPos.OpenPlusHalfGap, nSessionEnd, fS1, enuBarPos.ClosePlusHalfGap, manLineColor(4), LineStyle(4), LineWidth(4))
				If CheckFloorLevel(enuShowLevel, enuFloorPivotLevel.SupportLevel2) = True Then oPlot.PlotPriceLineEx(nSessionOpen, fS2, enuBarPos.OpenPlusHalfGap, nSessionEnd, fS2, enuBarPos.ClosePlusHalfGap, manLineColor(5), LineStyle(5), LineWidth(5))
				If CheckFloorLevel(enuShowLevel, enuFloorPivotLevel.SupportLevel3) = True Then oPlot.PlotPriceLineEx(nSessionOpen, fS3, enuBarPos.OpenPlusHalfGap, nSessionEnd, fS3, enuBarPos.ClosePlusHalfGap, manLineColor(6), LineStyle(6), LineWidth(6))
				If CheckFloorLevel(enuShowLevel, enuFloorPivotLevel.SupportLevel4) = True Then oPlot.PlotPriceLineEx(nSessionOpen, fS4, enuBarPos.OpenPlusHalfGap, nSessionEnd, fS4, enuBarPos.ClosePlusHalfGap, manLineColor(7), LineStyle(7), LineWidth(7))

				If CheckFloorLevel(enuShowLevel, enuFloorPivotLevel.CenterPivot) = True Then oPlot.PlotPriceLineEx(nSessionOpen, fP, enuBarPos.OpenPlusHalfGap, nSessionEnd, fP, enuBarPos.ClosePlusHalfGap, manLineColor(8), LineStyle(8), LineWidth(8))
				If CheckFloorLevel(enuShowLevel, enuFloorPivotLevel.BottomPivot) = True Then oPlot.PlotPriceLineEx(nSessionOpen, fB, enuBarPos.OpenPlusHalfGap, nSessionEnd, fB, enuBarPos.ClosePlusHalfGap, manLineColor(9), LineStyle(9), LineWidth(9))
				If CheckFloorLevel(enuShowLevel, enuFloorPivotLevel.TopPivot) = True Then oPlot.PlotPriceLineEx(nSessionOpen, fT, enuBarPos.OpenPlusHalfGap, nSessionEnd, fT, enuBarPos.ClosePlusHalfGap, manLineColor(10), LineStyle(10), LineWidth(10))
			End If

			mnPrevOpenBar = nSessionOpen
			' When FindSessionEnd returned the last record, the next open equals NumRec and the
			' loop ends.
			nSessionOpen = nSessionEnd + 1
			If nSessionOpen >= oDP.NumRec Then Exit Sub
		End While
	End Sub
	''' <summary>
	''' Writes the chosen level into both arrays for every bar of each session that has a previous
	''' session; bars without one keep the zero from ReDim.
	''' </summary>
	Public Overrides Function GetEntryFilterData(oDP As CNSDPBase, oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
		Dim enuShowLevel As enuFloorPivotLevel = CType(ParameterValue(0), enuFloorPivotLevel)
		Dim nBar As Integer

		If oDP.Period.TimeBased = False Then Return False

		bSeperateArrays = False
		ReDim afLongIndicator(oDP.NumRec - 1)
		ReDim afShortIndicator(oDP.NumRec - 1)

		mnPrevOpenBar = -1

		Dim nSessionOpen, nSessionEnd As Integer

		Dim fHH, fLL, fC, fR1, fR2, fR3, fR4, fS1, fS2, fS3, fS4, fP, fB, fT As Single
		nSessionOpen = FindSessionOpen(oDP, 0)
		While True
			nSessionEnd = FindSessionEnd(oDP, nSessionOpen)

			' Do calcs
			If GetRange(oDP, nSessionOpen, fHH, fLL, fC) = True Then
				FloorPivotLevels(fHH, fLL, fC, fR1, fR2, fR3, fR4, fS1, fS2, fS3, fS4, fP, fB, fT)

				Dim fValue As Single
				For nBar = nSessionOpen To nSessionEnd
					Select Case enuShowLevel
						' All levels cannot give one value, so the pivot is used, as for any value
						' not listed.
						Case enuFloorPivotLevel.AllLevels
							fValue = fP
						Case enuFloorPivotLevel.CenterPivot
							fValue = fP
						Case enuFloorPivotLevel.BottomPivot
							fValue = fB
						Case enuFloorPivotLevel.TopPivot
							fValue = fT
						Case enuFloorPivotLevel.ResistLevel1
							fValue = fR1
						Case enuFloorPivotLevel.ResistLevel2
							fValue = fR2
						Case enuFloorPivotLevel.ResistLevel3
							fValue = fR3
						Case enuFloorPivotLevel.ResistLevel4
							fValue = fR4
						Case enuFloorPivotLevel.SupportLevel1
							fValue = fS1
						Case enuFloorPivotLevel.SupportLevel2
							fValue = fS2
						Case enuFloorPivotLevel.SupportLevel3
							fValue = fS3
						Case enuFloorPivotLevel.SupportLevel4
							fValue = fS4
						Case Else
							fValue = fP
					End Select
					afShortIndicator(nBar) = fValue
					afLongIndicator(nBar) = fValue
				Next
			End If

			' Same stepping as Plot, so GetRange always sees the session just finished.
			mnPrevOpenBar = nSessionOpen
			nSessionOpen = nSessionEnd + 1
			If nSessionOpen >= oDP.NumRec Then Return True
		End While

		Return True
	End Function
	''' <summary>
	''' This indicator declines timeframe, market vision and heatmap use.
	''' </summary>
	Public Overrides ReadOnly Property SupportsTimeframe As Boolean
		Get
			Return False
		End Get
	End Property
	Public Overrides ReadOnly Property SupportsMarketVision As Boolean
		Get
			Return False
		End Get
	End Property
	Public Overrides ReadOnly Property SupportsHeatmap As Boolean
		Get
			Return False
		End Get
	End Property
#End Region

#Region " Protected Methods "
	Protected Function CheckFloorLevel(nCurrLevel As enuFloorPivotLevel, nCheckLevel As enuFloorPivotLevel) As Boolean
		' AllLevels matches every level, so all eleven lines pass.
		Return (nCurrLevel = enuFloorPivotLevel.AllLevels OrElse nCurrLevel = nCheckLevel)
	End Function

	''' <summary>
	''' Returns the first bar of the session after the one holding nStartRec, or 0 when no later bar
	''' exists. For monthly data a bar on the 17th becomes day 1, then day 1 of the next month, then
	''' one second earlier, the last second of its own month; NextTradeDate then steps to the next
	''' period.
	''' </summary>
	Protected Function FindSessionOpen(oDP As CNSDPBase, nStartRec As Integer) As Integer
		Dim dMark As Date
		' With one record or none there is no next session.
		If oDP.NumRec <= 1 Then Return 0

		If nStartRec < 0 Then
			nStartRec = 0
		ElseIf nStartRec >= oDP.NumRec Then
			Return oDP.NumRec - 1
		End If

		dMark = oDP.Date(nStartRec)

		' Handles the strange scenario where the first record 
		' occurred in the middle of a time period.
		Select Case oDP.Periodicity
			Case enuPeriodicity.Intraday
				dMark = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeCloseDate(dMark)

			Case enuPeriodicity.Monthly
				dMark = dMark.Date
				dMark = dMark.AddDays(-(dMark.Day - 1))
				dMark = dMark.AddMonths(1)
				dMark = dMark.AddSeconds(-1)

			Case enuPeriodicity.Yearly
				dMark = dMark.Date
				dMark = dMark.AddDays(-(dMark.DayOfYear - 1))
				dMark = dMark.AddYears(1)
				dMark = dMark.AddSeconds(-1)
		End Select

		Dim dNextDate As Date = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).NextTradeDate(dMark)
		Dim nBar As Integer = oDP.FindRecordByDate(dNextDate)

		' find nearest bar if no exact match
		If oDP.Date(nBar) < dNextDate Then
			' No bar at or after the next date: 0 signals the end, which FindSessionEnd turns into
			' the last record.
			If nBar = oDP.NumRec - 1 Then
				nBar = 0
			Else
				nBar = nBar + 1
			End If
		End If
		Return nBar
	End Function
	''' <summary>
	''' Returns the first bar of the session holding nStartRec, clamped to the last record.
	''' </summary>
	Protected Function FindLastOpen(oDP As CNSDPBase, nStartRec As Integer) As Integer
		Dim dSessionOpen As Date

		If oDP.NumRec <= 1 Then Return 0
		If nStartRec <= 0 Then Return 0
		If nStartRec >= oDP.NumRec Then nStartRec = oDP.NumRec - 1

		' Handles the strange scenario where the first record 
		' occurred in the middle of a time period.
		dSessionOpen = oDP.Date(nStartRec)
		Select Case oDP.Periodicity
			Case enuPeriodicity.Monthly
				' Moves to day 1 of the month, or of the year, keeping the time of day, before
				' MakeOpenDate.
				dSessionOpen = dSessionOpen.AddDays(-(dSessionOpen.Day - 1))

			Case enuPeriodicity.Yearly
				dSessionOpen = dSessionOpen.AddDays(-(dSessionOpen.DayOfYear - 1))
		End Select

		dSessionOpen = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeOpenDate(dSessionOpen)

		Dim dPrevDate As Date = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).PrevTradeDate(dSessionOpen)
		Dim nBar As Integer = oDP.FindRecordByDate(dSessionOpen)

		' find nearest bar if no exact match
		If nBar < 0 OrElse dSessionOpen > oDP.Date(nBar) Then
			nBar = nBar + 1
		End If
		Return nBar
	End Function
	Protected Function FindSessionEnd(oDP As CNSDPBase, nStartRec As Integer) As Integer
		Dim nSessionEnd As Integer = FindSessionOpen(oDP, nStartRec)
		' 0 means FindSessionOpen found no later session, so this one runs to the last record.
		If nSessionEnd = 0 Then
			nSessionEnd = oDP.NumRec - 1
		Else
			nSessionEnd = nSessionEnd - 1
		End If
		Return nSessionEnd
	End Function

	''' <summary>
	''' Returns the previous Intraday Session's highest high, lowest low and close
	''' </summary>
	Protected Function GetRange(oDP As CNSDPBase, nStartBar As Integer, ByRef fHighestHigh As Single, ByRef fLowestLow As Single, ByRef fClose As Single) As Boolean
		' The bar before the session open is the previous session's last bar, whose close is used;
		' the range spans mnPrevOpenBar to that bar. Example: previous open 10 and current open 20
		' give an upper bound of 9, ten elements, bars 10 to 19. When both opens are equal the
		' upper bound is -1, the arrays are empty and the result is False.
		nStartBar = nStartBar - 1
		If nStartBar < 0 Then Return False
		If mnPrevOpenBar < 0 Then Return False

		' Calculate
		fClose = oDP.Close(nStartBar)

		Dim afHigh(nStartBar - mnPrevOpenBar) As Single
		Dim afLow(nStartBar - mnPrevOpenBar) As Single
		Array.Copy(oDP.ArrHigh, mnPrevOpenBar, afHigh, 0, afHigh.Length)
		Array.Copy(oDP.ArrLow, mnPrevOpenBar, afLow, 0, afLow.Length)

		' After sorting the highest high is last and the lowest low first.
		Array.Sort(afHigh)
		Array.Sort(afLow)

		If afHigh Is Nothing OrElse afHigh.Length = 0 Then Return False

		If afLow Is Nothing OrElse afLow.Length = 0 Then Return False

		fHighestHigh = afHigh(afHigh.Length - 1)
		fLowestLow = afLow(0)

		Return True
	End Function

	Protected Sub FloorPivotLevels(fHigh As Single, fLow As Single, fClose As Single, _
																 ByRef fR1 As Single, ByRef fR2 As Single, ByRef fR3 As Single, ByRef fR4 As Single, _
																 ByRef fS1 As Single, ByRef fS2 As Single, ByRef fS3 As Single, ByRef fS4 As Single, _
																 ByRef fP As Single, ByRef fB As Single, ByRef fT As Single)
		' P
		fP = (fHigh + fLow + fClose) / 3
		' BC
		fB = (fHigh + fLow) / 2
		' TC
		fT = fP - fB + fP

		' Keeps the bottom value at or below the top. Example: H=110, L=90, C=94 give P=98, B=100,
		' T=96, so after the swap B=96 and T=100.
		If fB > fT Then
			Dim ftemp As Single = fT
			fT = fB
			fB = ftemp
		End If

		' Example: H=110, L=90, C=106 give P=102, B=100, T=104, R1=114, S1=94, R2=122, S2=82,
		' R3=134, S3=74, R4=142 and S4=62; R2 and S2 sit one full range (H-L) from P.
		fR1 = 2 * fP - fLow
		fS1 = 2 * fP - fHigh
		fR2 = fP - fS1 + fR1
		fS2 = fP - (fR1 - fS1)
		fR3 = 2 * (fP - fLow) + fHigh
		fS3 = fLow - 2 * (fHigh - fP)

		' R4 adds the R1 to R2 step to R3, and S4 subtracts the S1 to S2 step from S3.
		fR4 = fR2 - fR1 + fR3
		fS4 = fS3 - (fS1 - fS2)
	End Sub

	''' <summary>
	''' Overload for callers needing only three levels each side; the other outputs are computed and
	''' discarded.
	''' </summary>
	Protected Sub FloorPivotLevels(fHigh As Single, fLow As Single, fClose As Single, _
																 ByRef fR1 As Single, ByRef fR2 As Single, ByRef fR3 As Single, _
																 ByRef fS1 As Single, ByRef fS2 As Single, ByRef fS3 As Single)
		Dim fP, fB, fT As Single
		Dim fR4, fS4 As Single

		FloorPivotLevels(fHigh, fLow, fClose, fR1, fR2, fR3, fR4, fS1, fS2, fS3, fS4, fP, fB, fT)
	End Sub

	''' <summary>
	''' Overload for all four levels each side without the pivot values.
	''' </summary>
	Protected Sub FloorPivotLevels(fHigh As Single, fLow As Single, fClose As Single, _
																 ByRef fR1 As Single, ByRef fR2 As Single, ByRef fR3 As Single, ByRef fR4 As Single, _
																 ByRef fS1 As Single, ByRef fS2 As Single, ByRef fS3 As Single, ByRef fS4 As Single)
		Dim fP, fB, fT As Single

		FloorPivotLevels(fHigh, fLow, fClose, fR1, fR2, fR3, fR4, fS1, fS2, fS3, fS4, fP, fB, fT)
	End Sub

	''' <summary>
	''' Overload for two levels each side plus the pivot values.
	''' </summary>
	Protected Sub FloorPivotLevels(fHigh As Single, fLow As Single, fClose As Single, _
																 ByRef fR1 As Single, ByRef fR2 As Single, _
																 ByRef fS1 As Single, ByRef fS2 As Single, _
																 ByRef fP As Single, ByRef fB As Single, ByRef fT As Single)
		Dim fR3, fS3, fR4, fS4 As Single

		FloorPivotLevels(fHigh, fLow, fClose, fR1, fR2, fR3, fR4, fS1, fS2, fS3, fS4, fP, fB, fT)
	End Sub
#End Region

End Class
