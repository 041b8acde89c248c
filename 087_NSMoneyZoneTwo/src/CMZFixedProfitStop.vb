' Sets a profit target for each trade at the money zone level found at its entry bar, lowered for
' longs and raised for shorts by an ATR cushion. CalculateExit and Plot take the same path.
' GetMZLevels fills the zone arrays, GetStop picks the zone high or low by direction, and CalcStop
' applies the cushion and tick rounding. CalculateExit then scans forward from entry for the first
' bar that touches that level, while Plot draws the level across each trade's span.
Imports System.Math
Imports CallaRo

Public Class CMZFixedProfitStop : Inherits CStopBase

	Public Sub New()
		MyBase.New()
		' A profit stop whose cushion is counted in ATRs.
		InitializeStop(False, False, enuPriceUnit.ATR, False, True, False, INorriVo.enuEntryCalcOptions.enuEntry, False)
		' GetMZLevels hands parameters 0 to 3 and 6 to the money zone; GetStop reads 4 (the cushion
		' in ATRs) and 5 (the ATR period).
		InitializeMZPlottable(Me, "MZ Fixed Profit Stop", "MZ-FP", "Profit target at the money zone level found at entry, pulled back by an ATR cushion.", {"Profit Target"}, {Drawing.Color.Green}, _
			{"Cushion", "ATR Period", "Boundary"}, {enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeEnum}, {0.5F, 14, 0}, {0, 1, 0}, {10, 100, 3})
	End Sub

	'-------------------------------------------------------------------------------------
	Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As INorriVo.TypeExitInfo)
		'-----------------------------------------------------------------------------------
		Dim nRec As Integer, alArrPriceH() As Single, alArrPriceL() As Single, nLastRec As Integer
		Dim afMoneyZoneHigh() As Single, afMoneyZoneLow() As Single

		' An entry record of 0 or less gives no exit; this also keeps CalcStop's ATR read at
		' nEntryRec - 1 at index 0 or above.
		If lEntryRec <= 0 Then Exit Sub

		' With ATR units, a non-positive ATR period (parameter 5) turns the exit off before
		' anything is marked active.
		If mafParamValue(5) <= 0 AndAlso mnUnit = enuPriceUnit.ATR Then Exit Sub

		' If the zone levels cannot be found, the exit stays inactive and the profit level is left
		' untouched.
		If GetMZLevels(oDP, oIndicators, False, Nothing, lEntryRec, mafParamValue, afMoneyZoneHigh, afMoneyZoneLow) = False Then Exit Sub

		' The exit is marked active before GetStop runs; CalcStop always returns True, so a
		' successful GetMZLevels always leaves a profit level set.
		tExitInfo.bActive = True

		If GetStop(oDP, bLong, lEntryRec, afMoneyZoneHigh, afMoneyZoneLow, mafParamValue, tExitInfo.fCurrentProfitLevel) = False Then Exit Sub

		tExitInfo.fCurrentProfitLevel = tExitInfo.fCurrentProfitLevel

		' The scan ends at the last bar or at the exit bar already held in tExitInfo, whichever is
		' earlier, so this stop only claims an exit at or before it; NumRec 500 with nExitBar 120
		' scans up to bar 120.
		nLastRec = oDP.NumRec - 1
		If nLastRec > tExitInfo.nExitBar Then nLastRec = tExitInfo.nExitBar

		' With close-through, both directions test the close; otherwise longs test the high and
		' shorts the low.
		If bCloseThruStop = True Then
			alArrPriceH = oDP.ArrClose
			alArrPriceL = oDP.ArrClose
		Else
			alArrPriceH = oDP.ArrHigh
			alArrPriceL = oDP.ArrLow
		End If

		If bLong = True Then
			' The entry bar itself is tested, and the first bar whose high reaches the target
			' becomes the exit bar.
			For nRec = lEntryRec To nLastRec
				If (alArrPriceH(nRec) >= tExitInfo.fCurrentProfitLevel) Then
					tExitInfo.nExitBar = nRec
					tExitInfo.nSigExit = enuStops.FIXED_PROFIT_STOP_SIGNAL_EXIT
					Return
				End If
			Next nRec
		Else
			' With no hit in either direction, tExitInfo keeps its earlier exit bar and signal.
			For nRec = lEntryRec To nLastRec
				If (alArrPriceL(nRec) <= tExitInfo.fCurrentProfitLevel) Then
					tExitInfo.nExitBar = nRec
					tExitInfo.nSigExit = enuStops.FIXED_PROFIT_STOP_SIGNAL_EXIT
					Exit For
				End If
			Next nRec
		End If
	End Sub


	'-------------------------------------------------------------------------------------
	Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)
		'---------------------------------------------------------------------------------
		Dim nTradeNo As Integer, lEntryDate As Integer, fEntryPrice As Single
		Dim lExitDate As Integer, nExitBar As Integer, bGiveBack As Boolean
		Dim bSuccess As Boolean, fStop As Single
		Dim aptArrayUp(,) As Single, aptArrayDn(,) As Single, anNumPoints() As Integer, anGroup() As Int16
		Dim anLineColor() As Integer, nNumPoints As Integer, anLineWidth() As Integer, alineStyle() As enuLineStyle
		Dim anLineDotStyle() As Int16
		Dim afMoneyZoneHigh() As Single, afMoneyZoneLow() As Single

		If oDP.NumRec <= 0 Then Exit Sub

		If mafParamValue(5) <= 0 AndAlso mnUnit = enuPriceUnit.ATR Then Exit Sub

		' Each call passes the previous trade number and returns the next trade; the walk ends
		' when a call fails or the entry is 0 or less.
		bSuccess = oSignals.GetNextTrade(0, lEntryDate, lExitDate, nTradeNo, nExitBar, fEntryPrice, bGiveBack)

		Do While bSuccess And lEntryDate > 0
			' A failure here leaves the whole sub, so lines already gathered for earlier trades
			' are not drawn.
			If GetMZLevels(oDP, oIndicators, True, oPlot, lEntryDate, mafParamValue, afMoneyZoneHigh, afMoneyZoneLow) = False Then Exit Sub
			If GetStop(oDP, bGiveBack, lEntryDate, afMoneyZoneHigh, afMoneyZoneLow, mafParamValue, fStop) = False Then Exit Sub
			AddPlotLine(lEntryDate, lExitDate, fStop, aptArrayUp, aptArrayDn, Nothing, anNumPoints, anGroup, anLineColor, alineStyle, anLineDotStyle, nNumPoints, manLineColor(0), manLineStyle(0), manLineWidth(0), 1000)
			bSuccess = oSignals.GetNextTrade(nTradeNo, lEntryDate, lExitDate, nTradeNo, nExitBar, fEntryPrice, bGiveBack)
		Loop
		ReDim anLineWidth(0 To nNumPoints - 1)
		oPlot.PlotPriceMultiPolyLine(aptArrayUp, aptArrayDn, anLineWidth, anNumPoints, anGroup, nNumPoints, anLineColor, alineStyle, anLineDotStyle)
	End Sub

	'-------------------------------------------------------------------------------------
	Public Overrides ReadOnly Property Summary() As String
		'-----------------------------------------------------------------------------------
		Get
			' Parameter 0 is reported with a unit word chosen from mnUnit; any other unit gets no
			' word.
			Select Case mnUnit
				Case enuPriceUnit.POINTS
					Summary = "Fixed Profit Stop with a stop of " & mafParamValue(0).ToString & " points."
				Case enuPriceUnit.PERCENT
					Summary = "Fixed Profit Stop with a stop of " & mafParamValue(0).ToString & " percent."
				Case enuPriceUnit.ATR
					Summary = "Fixed Profit Stop with a stop of " & mafParamValue(0).ToString & " ATR."
				Case enuPriceUnit.PIP
					Summary = "Fixed Profit Stop with a stop of " & mafParamValue(0).ToString & " PIP."
				Case Else
					Summary = "Fixed Profit Stop with a stop of " & mafParamValue(0).ToString & "."
			End Select
		End Get
	End Property

#Region "Utility Functions"
	'--------------------------------------------------------------------------------------------------------------
	Private Function GetStop(ByVal oDp As CNSDPBase, ByVal bLong As Boolean, ByVal nEntryRec As Integer, ByVal afMoneyZoneHigh() As Single, ByRef afMoneyZoneLow() As Single, ByVal afParams() As Single, ByRef fStopLevel As Single) As Boolean
		'--------------------------------------------------------------------------------------------------------------
		Dim fMoneyZoneLevel As Single

		If bLong = True Then
			fMoneyZoneLevel = afMoneyZoneHigh(nEntryRec)
		Else
			fMoneyZoneLevel = afMoneyZoneLow(nEntryRec)
		End If

		' Parameter 5 is cast to Integer as the ATR period, and parameter 4 is the cushion
		' multiple.
		Return CalcStop(oDp, bLong, fMoneyZoneLevel, CInt(afParams(5)), afParams(4), nEntryRec, fStopLevel)

	End Function


	Private Function CalcStop(ByVal oDp As CNSDPBase, ByVal bLong As Boolean, ByVal fMoneyZoneLevel As Single, ByVal nATRPeriod As Integer, ByVal fCushionSize As Single, ByVal nEntryRec As Integer, ByRef fStopLevel As Single) As Boolean
		'--------------------------------------------------------------------------------------------------------------------------
		Dim fATR As Single, fCushion As Single

		' ATR is read at the bar before entry, so the cushion uses only bars completed before the
		' trade opened.
		fATR = oDp.ATREx(nEntryRec - 1, nATRPeriod)
		' An ATR at or beyond ±1.0E+38, or not above zero, falls back to a cushion of 1% of the
		' zone level: a level of 250 gives 2.5.
		If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then
			fCushion = fATR * fCushionSize
		Else
			fCushion = fMoneyZoneLevel * 0.01F
		End If

		' Zone high 100, ATR 2 and cushion 0.5 give 100 - 1 = 99 for a long (101 for a short at a
		' zone low of 100), then rounded to the tick size.
		fStopLevel = CStopBase.RoundLevel(fMoneyZoneLevel + CSng(IIf(bLong = True, -fCushion, fCushion)), oDp.TickSize)

		Return True
	End Function
#End Region

End Class
