' Implements a trend-retracement trading system. The constructor registers four plotted series and
' four parameters with the base class, and both CreateSignals and CreatePlot go through
' RunSignals. RunSignals builds ADX, an exponential moving average and a standard-deviation band
' over the requested records. GenerateSignalsBOLT then walks the bars as a bit-flag state machine:
' it arms when ADX is above the level, picks a direction when ADX turns down, enters on a pullback
' to the EMA, and closes on band, EMA, break-even or swing-point tests. When plotting, the drawn
' lines reuse the same arrays the signals were taken from.
Option Strict On
Option Explicit On

Imports System.Drawing
Imports CallaRo
Public Class CSystemBOLT
	Inherits CallaRo.CSystemBase

	Public Sub New() 

		Const pcscDESC As String = "The BOL-T system was developed by Linda Bradford Raschke, who is " & _
						"featured in the book The New Market Wizards.  The system takes advantage of " & _
						"a retracement during a strong trend.  The entry occurs when price touches the " & _
						"exponential moving average after the ADX indicator has registered a value " & _
						"above 30.  The system-defined exit uses the moving average, Bollinger Bands " & _
						"and the previous swing point to close the trade."
		Const pcsNAME As String = "Bollinger Band w/ ADX Trend"
		Const pcsCODE As String = "BOL-T"

		Dim lNumSeries As Integer				' # of series to plot 
		Dim lNumParams As Integer				' # of modifiable parameters

		'NOTE that the constructor does not provide actual RUN parameter values!  Only GUI constraints and optimization constraints.
		Dim aclrSeries As Color()					'array of colors for plotting each series 
		Dim apstySeries As enuLineStyle()			'array of line styles for plotting each series
		Dim astrParamNames As String()			'array of parameter names
		Dim apmtParamTypes As enuParamType()		'array of parameter types
		Dim afParamValues As Single()			 	'array of parameter values



		'these are optimization constraints and should be set only once later - ie: not parameter dependant
		Dim afMinParm As Single()				'array of minimum values for min/max optimization 
		Dim afMaxParm As Single()				'array of maximum values for min/max optimization
		Dim afIncrement As Single()				'array of increment values for min/max optimization
		Dim abOptimizeProperty As Boolean()		'array of optimization enabled flags
		Const pcsADXPERIOD As String = "ADX Periods"
		Const pcsEMAPERIOD As String = "EMA Periods"
		Const pcsADXLEVEL As String = "ADX Level"
		Const pcsBNDWIDTH As String = "Band Width"



		' There are four series: index 0 is the ADX line, 1 the EMA, and 2 and 3 the upper and
		' lower bands, matching the manLineColor/Style/Width indexes used when plotting. The four
		' parameters are, in order, ADX period, EMA period (also used as the standard-deviation
		' period), ADX level and band-width multiplier; RunSignals reads them by these positions.
		lNumSeries = 4
		lNumParams = 4
		
		ReDim aclrSeries(lNumSeries - 1)
		ReDim apstySeries(lNumSeries - 1)

		ReDim astrParamNames(lNumParams - 1)
		ReDim apmtParamTypes(lNumParams - 1)
		ReDim afParamValues(lNumParams - 1)

		ReDim afMinParm(lNumParams - 1)
		ReDim afMaxParm(lNumParams - 1)
		ReDim afIncrement(lNumParams - 1)
		ReDim abOptimizeProperty(lNumParams - 1)

		aclrSeries(0) = Color.DarkGray
		aclrSeries(1) = Color.DarkGray
		aclrSeries(2) = Color.Green
		aclrSeries(3) = Color.Green

		astrParamNames(0) = pcsADXPERIOD
		astrParamNames(1) = pcsEMAPERIOD
		astrParamNames(2) = pcsADXLEVEL
		astrParamNames(3) = pcsBNDWIDTH

		' Only the two period parameters get an explicit type; entries 2 and 3 keep the enum's
		' zero value.
		apmtParamTypes(0) = enuParamType.nptPERIOD
		apmtParamTypes(1) = enuParamType.nptPERIOD

		' Defaults are a 14-bar ADX, a 20-bar EMA, an ADX threshold of 30 and bands at 2.4
		' standard deviations.
		afParamValues(0) = 14
		afParamValues(1) = 20
		afParamValues(2) = 30
		afParamValues(3) = 2.4F

		' Optimization ranges: for example, band width from 1.6 to 3.2 in steps of 0.4 gives five
		' values (1.6, 2.0, 2.4, 2.8, 3.2). All four parameters are registered with optimization
		' switched off.
		afMinParm(0) = 10
		afMinParm(1) = 12
		afMinParm(2) = 20
		afMinParm(3) = 1.6F


		afMaxParm(0) = 20
		afMaxParm(1) = 28
		afMaxParm(2) = 40
		afMaxParm(3) = 3.2F

		afIncrement(0) = 2
		afIncrement(1) = 4
		afIncrement(2) = 5
		afIncrement(3) = 0.4F

		abOptimizeProperty(0) = False
		abOptimizeProperty(1) = False
		abOptimizeProperty(2) = False
		abOptimizeProperty(3) = False

		InitializeSystem(enuSystemClass.nclsTRENDING)
		
		InitializeDescription(pcsNAME, pcsCODE, pcscDESC)

		' apstySeries is allocated but never filled, so every series is passed with default
		' line-style values.
		InitializeDisplaySettings(lNumSeries, Nothing, aclrSeries, apstySeries, Nothing)

		InitializeParameters(lNumParams, astrParamNames, apmtParamTypes, afParamValues)

		InitializeOptimization(afMinParm, afMaxParm, afIncrement, abOptimizeProperty)

	End Sub



	''' <summary>
	''' Sizes the warm-up from the largest optimizable periods. With maxima 20 and 28, 2 * 20 = 40
	''' &gt;= 28, so the result is 2 * 40 = 80. If the EMA maximum were 50 instead, the else branch
	''' would give 2 * 50 = 100.
	''' </summary>
	Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

		If 2 * afMaxParm(0) >= afMaxParm(1) Then
			WarmupPeriod = 2 * CInt(2 * afMaxParm(0))
		Else
			WarmupPeriod = 2 * CInt(afMaxParm(1))
		End If


	End Function


	Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase)

		' Signal-only path over the caller's range; passing Nothing for the plot is harmless
		' because bPlot is False and the plot object is never touched.
		RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

	End Sub

	Public Overrides Sub CreatePlot(ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase)

		' The plot path always evaluates the whole data set, from record 0 to the last record.
		RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

	End Sub


	''' <summary>
	''' Shared core for both signal creation and plotting: it reads the parameters, builds the
	''' indicators, scales the band, generates signals, and optionally draws.
	''' </summary>
	Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase, ByVal bPlot As Boolean)

		Dim anADX As Integer
		Dim anMov As Integer
		Dim aflevel As Single
		Dim afMul As Single

		Dim recs As Integer

		Dim adx As Single()
		Dim emap As Single()
		Dim bnd As Single()
		Dim afPDI As Single()
		Dim afMDI As Single()
		Dim afDX As Single()

		Dim afData(1) As Single
		Dim astrLABEL(1) As String

		Dim anStatsLookbackStart As Integer
		Dim afBndTop() As Single
		Dim afBndBottom() As Single
		Dim alindex() As Integer



		'period for average win/loss
		anADX = CInt(mafParamValue(0))
		anMov = CInt(mafParamValue(1))
		aflevel = mafParamValue(2)
		afMul = mafParamValue(3)


		' Empty or negative ranges add no signals; any failing indicator call below also abandons
		' the run with nothing added.
		recs = lEndRec - lStartRec + 1
		If recs <= 0 Then Exit Sub
		If lStartRec < 0 Or lEndRec < 0 Then Exit Sub

		If Not oIndicators.indADX(lStartRec, recs, oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), anADX, adx, afPDI, afMDI, afDX) Then Exit Sub
		If Not oIndicators.indExpMovAvg(lStartRec, recs, oDP.ArrClose(), anMov, emap) Then Exit Sub
		If Not oIndicators.indStdDev(lStartRec, recs, oDP.ArrClose(), anMov, bnd) Then Exit Sub

		' Turns the standard deviation into the band half-width. Entries before the first full
		' window (lStartRec + anMov - 1) are left unscaled.
		For i As Integer = lStartRec + anMov - 1 To lEndRec
			bnd(i) *= afMul
		Next

		' First bar evaluated. With defaults 14 and 20 this is lStartRec + max(28, 20) = lStartRec
		' + 28. This also keeps the lookback reads afADX(i - 1), afPriceA(i - nADXPer) and afEMA(i
		' - nEMAPer) at or after lStartRec.
		Dim nStart As Integer = lStartRec + Math.Max(anADX * 2, anMov)

		GenerateSignalsBOLT(nStart, lEndRec, anMov, anADX, aflevel, emap, bnd, adx, oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), oSignals)

		If bPlot Then

			' The arrays are sized to lEndRec so they can be indexed by absolute record number;
			' entries before lStartRec stay zero.
			ReDim afBndTop(lEndRec)
			ReDim afBndBottom(lEndRec)
			ReDim alindex(lEndRec)


			'setting indicator levels
			afData(0) = aflevel
			For i As Integer = lStartRec To lEndRec

				afBndTop(i) = emap(i) + bnd(i)
				afBndBottom(i) = emap(i) - bnd(i)
				alindex(i) = i

			Next

			'finding first valid index to plot from
			anStatsLookbackStart = modSystemSignals.GetStartIndex(adx)

			' ADX is drawn in the indicator pane, while the EMA and bands are drawn over price
			' with alindex as the x coordinate; a count of lEndRec + 1 points covers indexes 0
			' through lEndRec.
			oPlot.PlotFullScaleCustom(1, afData, astrLABEL, adx, adx, True, oPlot.Palette(enuPCDPalette.npalINDICATOR))
			oPlot.PlotFullIndicator(lStartRec + anStatsLookbackStart, lEndRec, adx, manLineColor(0), manLineStyle(0), manLineWidth(0), adx, adx)
			oPlot.PlotPricePolyLine(alindex, emap, lEndRec + 1, manLineColor(1), manLineStyle(1), manLineWidth(1))

			oPlot.PlotPricePolyLine(alindex, afBndTop, lEndRec + 1, manLineColor(2), manLineStyle(2), manLineWidth(2))
			oPlot.PlotPricePolyLine(alindex, afBndBottom, lEndRec + 1, manLineColor(3), manLineStyle(3), manLineWidth(3))
			' Signal markers are anchored to EMA values.
			oPlot.PlotFullSignals(DirectCast(oSignals, CSignalsExBase), emap, emap)
		End If

	End Sub


	''' <summary>
	''' Walks bars nStartRec to lEndRec, carrying all state in nFlags plus the direction, entry and
	''' swing values. nIdx is +1 for long and -1 for short. afPriceA is the trend-side price series
	''' and afPriceB the pullback-side series. Multiplying both sides of a comparison by nIdx flips
	''' the inequality for shorts, so one code path serves both directions.
	''' </summary>
	Private Shared Sub GenerateSignalsBOLT(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal nEMAPer As Integer, ByVal nADXPer As Integer, ByVal fADXlev As Single, ByVal afEMA() As Single, ByVal afBND() As Single, ByVal afADX() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal oSignals As CallaRo.CSignalsBase)
		Dim nIdx As Integer
		Dim nFlags As enuFlag
		Dim nADXidx As Integer
		Dim afPriceA() As Single = Nothing


		Dim afPriceB() As Single = Nothing
		Dim aSignal As enuSignals
		Dim nLoopIdx As Integer

		Dim bF1stTest As Boolean

		Dim bSwingTarget As Boolean = True
		Dim bBandTarget As Boolean = True
		Dim bBreakTarget As Boolean = True
		Dim bEMATarget As Boolean = True
		Dim bL1stTarget As Boolean = True
		Dim nADXperiod As Integer
		Dim nEntryPrice As Single
		Dim nSwingPoint As Single
		Dim nFibConst As Single

		'detecting initial bands width

		nADXperiod = 2 * nEMAPer

		For nLoopIdx = nStartRec To nEndRec
			aSignal = enuSignals.nNoSignal


			'Look for strong adx
			If afADX(nLoopIdx) > fADXlev Then
				nADXperiod = nLoopIdx
				nFlags = nFlags Or enuFlag.nLooking
			Else

				' Stop test ADX
				If Not Test_Flag(nFlags, enuFlag.nIn_trade) Then
					nFlags = nFlags And Not enuFlag.nLooking
					nFlags = nFlags And Not enuFlag.nFirst_turn
					nFlags = nFlags And Not enuFlag.nTouch_ema
					nFlags = nFlags And Not enuFlag.nTrade_finished
				End If
			End If

			' If not established trade then look for trade
			If Not Test_Flag(nFlags, enuFlag.nTrade_finished) Then


				If Test_Flag(nFlags, enuFlag.nLooking) OrElse Test_Flag(nFlags, enuFlag.nIn_trade) Then


					'================= Look for peak ================
					If Test_Flag(nFlags, enuFlag.nLooking) And Not Test_Flag(nFlags, enuFlag.nIn_trade) And Not Test_Flag(nFlags, enuFlag.nFirst_turn) Then
						' ADX dropping from the previous bar, after a strong reading, fixes the
						' direction. If the EMA is rising between the two points, the direction is
						' long, with highs as the trend side and lows as the pullback side;
						' otherwise it is short.
						If afADX(nLoopIdx - 1) > afADX(nLoopIdx) Then
							nFlags = nFlags Or enuFlag.nFirst_turn
							If afEMA(nADXperiod) > afEMA(nADXperiod - nEMAPer) Then
								nIdx = 1
								afPriceA = afHigh
								afPriceB = afLow

							Else
								nIdx = -1
								afPriceA = afLow
								afPriceB = afHigh


							End If
						End If
					End If


					'================= Look for touch ema ================
					If Test_Flag(nFlags, enuFlag.nFirst_turn) And Not Test_Flag(nFlags, enuFlag.nIn_trade) And Not Test_Flag(nFlags, enuFlag.nTouch_ema) Then
						' Entry when the pullback side crosses the EMA. Long: a low of 99 against
						' an EMA of 100 enters. Short: a high of 101 becomes -101 < -100, which
						' also enters.
						If nIdx * afPriceB(nLoopIdx) < nIdx * afEMA(nLoopIdx) Then
							nFlags = nFlags Or enuFlag.nTouch_ema
							nFlags = nFlags And Not enuFlag.nLooking
							If nIdx > 0 Then
								aSignal = enuSignals.nLongEntry
							Else
								aSignal = enuSignals.nShortEntry
							End If
							nFlags = nFlags Or enuFlag.nIn_trade
							nEntryPrice = afClose(nLoopIdx)
							nSwingPoint = afPriceA(nLoopIdx)
							' The swing point is the most extreme trend-side price (highest high
							' for a long, lowest low for a short) over the entry bar and the
							' nADXPer bars before it.
							For nADXidx = 1 To nADXPer
								If afPriceA(nLoopIdx - nADXidx) * nIdx > nSwingPoint * nIdx Then
									nSwingPoint = afPriceA(nLoopIdx - nADXidx)
								End If
							Next

							' Exit arming flags from any earlier trade are cleared so each trade
							' starts with only the band tests live.
							nFlags = nFlags And Not enuFlag.nBreak_even_test
							nFlags = nFlags And Not enuFlag.nSwing_test
							nFlags = nFlags And Not enuFlag.nEma_test
						End If
					End If

					' nTouch_ema clears once the pullback-side price is back on the trend side of
					' the EMA; until then, the nFirst_test check below is skipped.
					If Test_Flag(nFlags, enuFlag.nTouch_ema) Then
						If nIdx * afPriceB(nLoopIdx) > nIdx * afEMA(nLoopIdx) Then
							nFlags = nFlags And Not enuFlag.nTouch_ema
						End If
					End If

					'================= Test for close trade ================

					If Test_Flag(nFlags, enuFlag.nIn_trade) Then
						' Each exit test below can only set bF1stTest, so any single one firing
						' closes the trade on this bar.
						bF1stTest = False
						If Not Test_Flag(nFlags, enuFlag.nBreak_even_test) Then
							' Break-even arms once the pullback-side price clears the entry close,
							' for example a long whose low rises above the entry price.
							If nIdx * afPriceB(nLoopIdx) > nIdx * nEntryPrice Then
								nFlags = nFlags Or enuFlag.nBreak_even_test
							End If
						End If


						' The EMA exit arms in two steps: nFirst_test when price crosses back to
						' the far side of the EMA after the touch has cleared, then nEma_test once
						' it returns to the trend side. Because nFirst_test is read here before it
						' is set below, the two steps fall on separate bars.
						If Test_Flag(nFlags, enuFlag.nFirst_test) Then
							If nIdx * afPriceB(nLoopIdx) > nIdx * afEMA(nLoopIdx) Then
								nFlags = nFlags Or enuFlag.nEma_test
							End If
						End If


						If Test_Flag(nFlags, enuFlag.nIn_trade) And Not Test_Flag(nFlags, enuFlag.nTouch_ema) Then
							If nIdx * afPriceB(nLoopIdx) < nIdx * afEMA(nLoopIdx) Then
								nFlags = nFlags Or enuFlag.nFirst_test
							End If
						End If

						' swing optimizer
						If bSwingTarget Then
							' Band stop: for a long the level is EMA - band (the lower band), and
							' the trade closes when the low drops below it; for a short it is the
							' upper band, tested against the high.
							nFibConst = afEMA(nLoopIdx) - afBND(nLoopIdx) * nIdx
							If nFibConst * nIdx > afPriceB(nLoopIdx) * nIdx Then
								bF1stTest = True
							End If
						End If

						' break even optimizer
						If bBreakTarget Then
							If Test_Flag(nFlags, enuFlag.nBreak_even_test) Then
								nFibConst = nEntryPrice
								If nFibConst * nIdx > afPriceB(nLoopIdx) * nIdx Then
									bF1stTest = True
								End If
							End If
						End If

						' EMA optimiser
						If bEMATarget Then
							If Test_Flag(nFlags, enuFlag.nEma_test) Then
								nFibConst = afEMA(nLoopIdx)
								If nFibConst * nIdx > afPriceB(nLoopIdx) * nIdx Then
									bF1stTest = True
								End If
							End If
						End If

						' Swing Optimiser
						If bL1stTarget Then
							If Test_Flag(nFlags, enuFlag.nSwing_test) Then
								nFibConst = nSwingPoint
								If nFibConst * nIdx > afPriceB(nLoopIdx) * nIdx Then
									bF1stTest = True
								End If
							End If
						End If

						If bBandTarget Then
							' Band target on the trend side: a long closes when the high exceeds
							' EMA + band. For a short, -low > -EMA + band means the low fell below
							' EMA - band.
							If afPriceA(nLoopIdx) * nIdx > afEMA(nLoopIdx) * nIdx + afBND(nLoopIdx) Then
								bF1stTest = True
							End If
						End If

						' Closing zeroes nIdx, which turns the swing comparison below into 0 > 0,
						' so the swing flag cannot arm on the closing bar.
						If bF1stTest Then
							aSignal = enuSignals.nClose
							nIdx = 0
							nFlags = nFlags And Not enuFlag.nFirst_test
							nFlags = nFlags And Not enuFlag.nIn_trade
							nFlags = nFlags Or enuFlag.nTrade_finished
						End If


						' Swing Optimiser
						If afPriceB(nLoopIdx) * nIdx > nSwingPoint * nIdx Then
							nFlags = nFlags Or enuFlag.nSwing_test
							nFlags = nFlags And Not enuFlag.nBreak_even_test
						End If
					End If
				End If
			End If
			' At most one signal is recorded per bar, at that bar's record index.
			If aSignal <> enuSignals.nNoSignal Then oSignals.AddSignal(aSignal, nLoopIdx)
		Next


	End Sub


	
	''' <summary>
	''' Returns True if any bit of nVal is set in x; every caller passes a single flag.
	''' </summary>
	Private Shared Function Test_Flag(ByRef x As enuFlag, ByVal nVal As enuFlag) As Boolean
		Return (x And nVal) <> 0
	End Function

	''' <summary>
	''' Each state is a distinct bit, so all of them live together in the one nFlags value.
	''' </summary>
	Private Enum enuFlag As Integer
		nLooking = &H1
		nFirst_turn = &H2
		nIn_trade = &H4
		nBreak_even_test = &H8
		nSwing_test = &H10
		nEma_test = &H20
		nFirst_test = &H40
		nTrade_finished = &H80
		nTouch_ema = &H100
	End Enum

End Class
