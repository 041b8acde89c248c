' Computes and draws a trailing stop that arms once price moves a threshold distance in the
' trade's favour, unless mbActive starts it armed, and then trails price by a cushion scaled by a
' per-bar advisor score. GetStop turns a parameter value into a price distance in the chosen unit,
' first reshaping the cushion linearly from the score. CalculateExit walks the bars from entry to
' find the exit bar, and Plot replays the same trailing rule for each trade to draw it.
' CalculateParam turns a given stop level back into the mid-cushion parameter. Every method reads
' mafParamValue by index: 0 threshold, 1 mid cushion, 2 ATR periods, 3 time limit, 4 max cushion.
Imports CallaRo

''' <summary> Neural Network Modulated Profit Trailing Stop </summary>
Public Class CStopsNSP_NNTrailingProfit
	Inherits CStopBase

	Sub New()
		MyBase.New()

		Dim sDescrip As String

		sDescrip = "Works as an NSP Trailing Profit stop, with a cushion that varies linearly with the NN Score value at the current bar."
		Dim anLineColor() As Color = {Color.Purple, Color.DarkGray}
		Dim anLineStyle() As enuLineStyle = {enuLineStyle.solidline, enuLineStyle.ticks}
		' Parameter order here fixes the mafParamValue indexes used throughout; a time limit of 0
		' means no limit.
		Dim asParamNames() As String = {"Threshold", "Mid Cushion (NN = 50)", "ATR Periods", "Time Limit", "Max Cushion (NN = 100)"}
		Dim anParamTypes() As enuParamType = {enuParamType.Numeric, enuParamType.Numeric, enuParamType.Periods, enuParamType.Periods, enuParamType.Numeric}
		' With the defaults mid 2 and max 1, the cushion runs from 3 ATR at score 0, through 2 at
		' score 50, down to 1 at score 100.
		Dim afDefault() As Single = {4, 2, 14, 0, 1}
		Dim afMin() As Single = {2, 1, 6, 0, 0}
		Dim afMax() As Single = {6, 3, 22, 10, 10}
		Dim afStep() As Single = {1, 0.5, 4, 1, 0.25}
		Dim abLog() As Boolean = {True, True, True, False, False}

		Dim afParamDifSt() As Single = {2, 1, 6, 0, 0}
		Dim afParamDifFin() As Single = {6, 3, 22, 10, 10}
		Dim abLogDisp() As Boolean = {False, True, False, False, False}

		Me.InitializeStop(True, True, enuPriceUnit.ATR, True, True, True, ,)

		Me.InitializeDescription("NN NSP Trailing Profit Stop", "NN NSP Trailing Profit Stop", sDescrip, "NNNSPTP")

		Me.InitializeDisplaySettings(2, Nothing, anLineColor, anLineStyle, Nothing, modStops.gofrmPictures.picTrailingProfit.Image)

		Me.InitializeParameters(5, asParamNames, anParamTypes, afDefault)

		Me.InitializeParameterDisplaySettings(afParamDifSt, afParamDifFin)

		Me.InitializeOptimization(afMin, afMax, afStep, abLog)

	End Sub

	''' <summary>
	''' Reports the threshold and the unmodulated mid cushion in the current unit; a unit outside
	''' the four cases falls through and returns Nothing.
	''' </summary>
	Public Overrides ReadOnly Property Summary() As String
		Get
			Select Case mnUnit
				Case enuPriceUnit.Points
					Return "Trailing Profit Stop with a threshold of " & mafParamValue(0).ToString & " points, and a stop of " & mafParamValue(1).ToString & " points."
				Case enuPriceUnit.Percent
					Return "Trailing Profit Stop with a threshold of " & mafParamValue(0).ToString & " percent, and a stop of " & mafParamValue(1).ToString & " percent."
				Case enuPriceUnit.ATR
					Return "Trailing Profit Stop with a threshold of " & mafParamValue(0).ToString & " ATR, and a stop of " & mafParamValue(1).ToString & " ATR."
				Case enuPriceUnit.PIP
					Return "Trailing Profit Stop with a threshold of " & mafParamValue(0).ToString & " PIP, and a stop of " & mafParamValue(1).ToString & " PIP."
			End Select
		End Get
	End Property

	''' <summary>
	''' Scans bars from entry+1 to the exit bar already in tExitInfo, or to entry plus the time
	''' limit if that is earlier. It sets nExitBar and nSigExit only when the trailing level is hit;
	''' otherwise the incoming exit bar stands.
	''' </summary>
	Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As INorriVo.TypeExitInfo)

		Dim afEval(), afArray(), afVolToClose(), afVolToCheck() As Single
		Dim fStopAmt, fNewStopAmt As Single
		Dim lRecNum, lEndRec As Integer

		If lEntryRec <= 0 Then
			Exit Sub
		End If

		' When mbActive is set the threshold is never checked and the stop can be hit from the
		' first bar after entry.
		tExitInfo.bActive = mbActive

		If mafParamValue(3) > 0 Then
			If lEntryRec + mafParamValue(3) < tExitInfo.nExitBar Then
				lEndRec = lEntryRec + CInt(mafParamValue(3))
			Else
				lEndRec = tExitInfo.nExitBar
			End If
		Else
			lEndRec = tExitInfo.nExitBar
		End If

		' The hit test reads closes when bCloseThruStop is set; otherwise a long is tested against
		' lows and a short against highs.
		If bCloseThruStop Then
			afVolToClose = oDP.ArrClose
			afVolToCheck = oDP.ArrClose
		Else
			afVolToClose = oDP.ArrHigh
			afVolToCheck = oDP.ArrLow
		End If

		' afEval is the favourable extreme for a long (high) and afArray the adverse one (low), or
		' both are closes.
		If mbUseClosePrice Then
			afEval = oDP.ArrClose
			afArray = oDP.ArrClose
		Else
			afEval = oDP.ArrHigh
			afArray = oDP.ArrLow
		End If

		' With no advisor array the score stays 0, so the cushion becomes 2 × mid − max.
		Dim nScore As Short
		If bLong Then
			If anLongAdvisor IsNot Nothing Then nScore = anLongAdvisor(lEntryRec)
		Else
			If anShortAdvisor IsNot Nothing Then nScore = anShortAdvisor(lEntryRec)
		End If

		fNewStopAmt = GetStop(oDP, lEntryRec, fEntryValue, mafParamValue(1), nScore, True)

		If bLong Then

			' The threshold distance skips score modulation (bCushion False), so it depends only
			' on parameter 0 and the unit.
			tExitInfo.fThreshold = afEval(lEntryRec) + GetStop(oDP, lEntryRec, fEntryValue, mafParamValue(0), nScore, False)

			fStopAmt = afArray(lEntryRec) - fNewStopAmt
			tExitInfo.fCurrentLossLevel = CStopBase.RoundLevel(fStopAmt, oDP.TickSize)
			tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel

			For lRecNum = lEntryRec + 1 To lEndRec
				' The level raised at the end of the previous bar only takes effect now, so a bar
				' never tests the stop it just produced.
				tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel

				If tExitInfo.bActive = True Then
					If afVolToCheck(lRecNum) <= tExitInfo.fCurrentLossLevel Then
						tExitInfo.nExitBar = lRecNum
						tExitInfo.nSigExit = enuStops.TimeWinProfit
						Exit Sub
					End If
				ElseIf Not tExitInfo.bActive Then
					' On the bar where the stop arms there is no hit test; the first test happens
					' on the next bar.
					tExitInfo.bActive = afEval(lRecNum) >= tExitInfo.fThreshold
					If tExitInfo.bActive Then
						tExitInfo.nActiveBar = lRecNum
					End If
				End If
				If anLongAdvisor IsNot Nothing Then nScore = anLongAdvisor(lRecNum)
				' Here the bar's own low is passed as the reference price, so a percent cushion is
				' taken from the current bar rather than the entry.
				fNewStopAmt = GetStop(oDP, lRecNum, afArray(lRecNum), mafParamValue(1), nScore, True)
				fStopAmt = afArray(lRecNum) - fNewStopAmt
				' The level only ratchets toward price; a wider cushion from a lower score never
				' loosens it.
				If fStopAmt > tExitInfo.fCurrentLossLevel Then
					tExitInfo.fNextLossLevel = CStopBase.RoundLevel(fStopAmt, oDP.TickSize)
				End If
			Next

		Else

			' Mirror of the long case: the threshold lies below the entry bar's low and the stop
			' sits above its high.
			tExitInfo.fThreshold = afArray(lEntryRec) - GetStop(oDP, lEntryRec, fEntryValue, mafParamValue(0), nScore, False)

			fStopAmt = afEval(lEntryRec) + fNewStopAmt
			tExitInfo.fCurrentLossLevel = CStopBase.RoundLevel(fStopAmt, oDP.TickSize)
			tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel

			For lRecNum = lEntryRec + 1 To lEndRec
				tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel
				If tExitInfo.bActive = True Then
					' A short is tested against afVolToClose, the highs unless closes are
					' selected.
					If afVolToClose(lRecNum) >= tExitInfo.fCurrentLossLevel Then
						tExitInfo.nExitBar = lRecNum
						tExitInfo.nSigExit = enuStops.TimeWinProfit
						' Leaves the scan; nothing follows the loop, so this ends the method just
						' as the long branch does.
						Exit For
					End If
				ElseIf Not tExitInfo.bActive Then
					tExitInfo.bActive = afArray(lRecNum) <= tExitInfo.fThreshold
					If tExitInfo.bActive Then
						tExitInfo.nActiveBar = lRecNum
					End If
				End If
				If anShortAdvisor IsNot Nothing Then nScore = anShortAdvisor(lRecNum)
				fNewStopAmt = GetStop(oDP, lRecNum, afEval(lRecNum), mafParamValue(1), nScore, True)
				fStopAmt = afEval(lRecNum) + fNewStopAmt
				' For a short the level only moves down.
				If fStopAmt < tExitInfo.fCurrentLossLevel Then
					tExitInfo.fNextLossLevel = CStopBase.RoundLevel(fStopAmt, oDP.TickSize)
				End If
			Next
		End If

	End Sub

	''' <summary>
	''' Turns fStopLevel into a mid-cushion value in the current unit and writes it into
	''' mafParamValue(1); zero or negative inputs and a non-positive entry record leave it
	''' unchanged.
	''' </summary>
	Public Overrides Sub CalculateParam(ByVal fEntryValue As Single, ByRef fStopLevel As Single, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean)
		Dim fStopAmt, fATR As Single
		Dim afEval(), afArray() As Single

		If lEntryRec <= 0 Then
			Exit Sub
		ElseIf fStopLevel <= 0 Then
			Exit Sub
		End If

		If mbUseClosePrice Then
			afEval = oDP.ArrClose
			afArray = oDP.ArrClose
		Else
			afEval = oDP.ArrHigh
			afArray = oDP.ArrLow
		End If

		If bLong Then
			' A score of 50 makes GetCushion's reshaping formula return fStopLevel unchanged.
			fStopAmt = GetCushion(lEntryRec, lEndRec, afArray, fStopLevel, bLong, 50)
		Else
			fStopAmt = GetCushion(lEntryRec, lEndRec, afEval, fStopLevel, bLong, 50)
		End If
		If mnUnit = enuPriceUnit.ATR Then
			fATR = oDP.ATREx(lEntryRec, mafParamValue(2))
			' These comparisons are all false for NaN, so infinite, NaN and non-positive ATR leave
			' the parameter as it was.
			If (fATR > CDbl(-Single.MaxValue)) And (fATR < Single.MaxValue) And (fATR > 0) Then
				mafParamValue(1) = fStopAmt / fATR
			End If
		ElseIf mnUnit = enuPriceUnit.Percent Then
			mafParamValue(1) = (100 * fStopAmt) / fEntryValue
		ElseIf mnUnit = enuPriceUnit.PIP AndAlso oDP.SymbolType = enuSymbolType.CURRENCIES Then
			mafParamValue(1) = fStopAmt / CSng(oDP.ProfitData.Pip)
		Else
			mafParamValue(1) = fStopAmt
		End If

	End Sub

	''' <summary>
	''' Trails a level fStopLevel below the series. Example for a long with fStopLevel 2 and prices
	''' 10, 13, 12: the start is 8; at 13, 13−8=5 &gt; 2, so it rises to 11; at 12, 12−11=1 is not
	''' &gt; 2, so 11 is returned.
	''' </summary>
	Private Function GetCushion(ByVal lEntry As Integer, ByVal lEnd As Integer, ByRef afArray() As Single, ByVal fStopLevel As Single, ByVal bLong As Boolean, ByVal nScore As Short) As Single

		' Linear in the score: the result equals fStopLevel at 50, equals mafParamValue(4) at 100,
		' and is clamped at 0 below.
		fStopLevel = (nScore / 50) * (mafParamValue(4) - fStopLevel) + 2 * fStopLevel - mafParamValue(4)
		fStopLevel = Math.Max(fStopLevel, 0)

		Dim fTempHigh As Single = IIf(bLong, afArray(lEntry) - fStopLevel, fStopLevel - afArray(lEntry))

		For n As Integer = lEntry + 1 To lEnd

			Dim bComparisonOK As Boolean

			If bLong Then
				bComparisonOK = (afArray(n) - fTempHigh) > fStopLevel
			Else
				bComparisonOK = (afArray(n) + fTempHigh) < fStopLevel
			End If

			If bComparisonOK Then
				Dim fTempAmt As Single = IIf(bLong, afArray(n) - fStopLevel, fStopLevel - afArray(n))
				If fTempAmt > fTempHigh Then
					fTempHigh = fTempAmt
				End If
			End If

		Next

		Return fTempHigh

	End Function

	''' <summary>
	''' Returns a price distance. With bCushion the value is first reshaped by the score; for
	''' example, mid 2, max 1 and score 75 give 1.5 × (1−2) + 4 − 1 = 1.5.
	''' </summary>
	Private Function GetStop(ByVal oDP As CNSDPBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal fValue As Single, ByVal nScore As Short, ByVal bCushion As Boolean) As Single
		Dim fATR, fStopAmt As Single

		If bCushion Then
			fValue = (nScore / 50) * (mafParamValue(4) - fValue) + 2 * fValue - mafParamValue(4)
			fValue = Math.Max(fValue, 0)
		End If

		If mnUnit = enuPriceUnit.ATR Then
			fATR = oDP.ATREx(lEntryRec, mafParamValue(2))
			If (fATR > CDbl(-Single.MaxValue)) And (fATR < Single.MaxValue) And (fATR > 0) Then
				fStopAmt = (fValue * fATR)
			Else
				' When ATR is unusable the fallback is 1% of the reference price, whatever fValue
				' is.
				fStopAmt = (fEntryValue * 0.01)
			End If
		ElseIf mnUnit = enuPriceUnit.Percent Then
			fStopAmt = fEntryValue * fValue / 100
		ElseIf mnUnit = enuPriceUnit.PIP AndAlso oDP.SymbolType = enuSymbolType.CURRENCIES Then
			fStopAmt = fValue * oDP.ProfitData.Pip
		Else
			fStopAmt = fValue
		End If

		Return fStopAmt

	End Function

	''' <summary>
	''' For each trade from oSignals, rebuilds the stop path and adds a pre-activation segment from
	''' afStoplevel and an armed segment from anStrategy to shared polyline buffers, then draws them
	''' all in one call.
	''' </summary>
	Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)
		Dim x As Integer
		Dim nSig As Integer
		Dim lEntryRec, lExitRec As Integer
		Dim fEntryVal As Single

		Dim fTPAmt, fNewStopAmt, fNewStopLevel, fStopLevel, fStopAmt As Single

		Dim afEval(), afArray() As Single
		Dim anStrategy(oDP.NumRec - 1) As Single
		Dim afStoplevel(oDP.NumRec - 1) As Single
		Dim bLong As Boolean
		Dim bLoop As Boolean

		Dim anLineColor() As Integer
		Dim aanStartRec()() As Single
		Dim aanEndRec()() As Single
		Dim anLineWidth() As Short
		Dim lStartRec As Integer
		Dim lNumPoints As Integer
		Dim nScore As Short

		If oDP.NumRec <= 0 Then
			Exit Sub
		End If

		If mbUseClosePrice Then
			afEval = oDP.ArrClose
			afArray = oDP.ArrClose
		Else
			afEval = oDP.ArrHigh
			afArray = oDP.ArrLow
		End If

		bLoop = oSignals.GetNextTrade(0, lEntryRec, lExitRec, nSig, lNumPoints, fEntryVal, bLong)

		Do While bLoop And (lEntryRec > 0)

			lStartRec = 0

			' A trade that outlasts the time limit is plotted only up to the limit.
			If (mafParamValue(3) > 0) AndAlso (lExitRec > (lEntryRec + mafParamValue(3))) Then
				lExitRec = lEntryRec + CInt(mafParamValue(3))
			End If

			If bLong Then
				If anLongAdvisor IsNot Nothing Then
					' The score is read from the bar before entry, while CalculateExit uses the
					' entry bar itself.
					nScore = anLongAdvisor(lEntryRec - 1)
				End If

				fNewStopAmt = GetStop(oDP, lEntryRec, fEntryVal, mafParamValue(1), nScore, True)

				fTPAmt = afEval(lEntryRec) + GetStop(oDP, lEntryRec, fEntryVal, mafParamValue(0), nScore, False)

				fStopAmt = afArray(lEntryRec) - fNewStopAmt
			Else
				If anShortAdvisor IsNot Nothing Then
					nScore = anShortAdvisor(lEntryRec - 1)
				End If

				fNewStopAmt = GetStop(oDP, lEntryRec, fEntryVal, mafParamValue(1), nScore, True)

				fTPAmt = afArray(lEntryRec) - GetStop(oDP, lEntryRec, fEntryVal, mafParamValue(0), nScore, False)

				fStopAmt = afEval(lEntryRec) + fNewStopAmt
			End If
			fStopLevel = CStopBase.RoundLevel(fStopAmt, oDP.TickSize)
			afStoplevel(lEntryRec) = fStopLevel

			For lRecNum As Integer = lEntryRec + 1 To lExitRec
				' lStartRec records the first bar where the threshold is reached, or entry+1 when
				' mbActive is set, and is never moved after that.
				If ((bLong AndAlso (afEval(lRecNum) >= fTPAmt)) OrElse (Not bLong AndAlso (afArray(lRecNum) <= fTPAmt)) OrElse mbActive) AndAlso lStartRec <= 0 Then
					lStartRec = lRecNum
				End If

				If lStartRec > 0 Then
					anStrategy(lRecNum) = fStopLevel
				End If
				' Written before the new level is computed, so each bar shows the level carried
				' from the previous bar, the same lag as in CalculateExit.
				afStoplevel(lRecNum) = fStopLevel

				If bLong Then
					If anLongAdvisor IsNot Nothing Then
						nScore = anLongAdvisor(lRecNum)
					End If
					' The cushion is based on the trade's entry value here, so percent units stay
					' tied to entry rather than to the current bar.
					fNewStopAmt = GetStop(oDP, lRecNum, fEntryVal, mafParamValue(1), nScore, True)
					fNewStopLevel = CStopBase.RoundLevel(afArray(lRecNum) - fNewStopAmt, oDP.TickSize)
				Else
					If anShortAdvisor IsNot Nothing Then
						nScore = anShortAdvisor(lRecNum)
					End If
					fNewStopAmt = GetStop(oDP, lRecNum, fEntryVal, mafParamValue(1), nScore, True)
					fNewStopLevel = CStopBase.RoundLevel(afEval(lRecNum) + fNewStopAmt, oDP.TickSize)
				End If

				If ((bLong AndAlso (fNewStopLevel > fStopLevel)) OrElse (Not bLong AndAlso (fNewStopLevel < fStopLevel)) OrElse (lRecNum = lEntryRec)) Then
					fStopLevel = fNewStopLevel
				End If

			Next

			' A stop that never arms is drawn in its pre-activation form across the whole trade.
			If lStartRec = 0 Then
				lStartRec = lExitRec
			End If

			' The segments are tagged 1 (before arming) and 0 (armed); x counts the segments
			' gathered so far.
			modStops.PlotPolyLine(lEntryRec, lStartRec, afStoplevel, 1, aanStartRec, aanEndRec, anLineColor, anLineWidth, x)

			If lStartRec > 0 Then
				modStops.PlotPolyLine(lStartRec, lExitRec, anStrategy, 0, aanStartRec, aanEndRec, anLineColor, anLineWidth, x)
			End If

			' The nSig returned by the previous call is passed back so the next trade is fetched.
			bLoop = oSignals.GetNextTrade(nSig, lEntryRec, lExitRec, nSig, lNumPoints, fEntryVal, bLong)

		Loop

		modStops.PlotPriceMultiPolyLine(oPlot, 0, oDP.NumRec - 1, aanStartRec, aanEndRec, anLineColor, anLineWidth, x, manLineColor, manLineStyle, manLineWidth)
	End Sub

	''' <summary>
	''' Only the mid cushion is reported as adjustable.
	''' </summary>
	Public Overrides ReadOnly Property ParamAdjustable(ByVal nParamIndex As Integer) As Boolean
		Get
			Return (nParamIndex = 1)
		End Get
	End Property

End Class
