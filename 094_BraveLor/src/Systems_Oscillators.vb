Option Strict On
Option Explicit On
Option Infer Off

Imports System
Imports System.Drawing
Imports CallaRo
Imports PelviLix

''' <summary>
''' Signals when the series from indTrendIntensityIndex crosses up through High Level, which buys,
''' or down through Low Level, which sells.
''' </summary>
Public Class CSystemTRII
	Inherits CSystemBase

	Public Sub New()

		Const sDescription As String = "The TRII system generates buy and sell signals when the TRII " & _
		 "indicator crosses a high and low level, respectively."

		Dim sLineDesc() As String = {"TRII"}
		Dim lLineColor() As Color = {Color.Green}
		Dim lLineStyles(0) As enuLineStyle

		Dim sParamDescriptions() As String = {"Long Periods", "Short Periods", "High Level", "Low Level"}
		Dim eParamTypes() As enuParamType = {enuParamType.kPeriod, enuParamType.kPeriod, enuParamType.kFlat, enuParamType.kFlat}
		' Long periods 4 to 100 by 4 gives 25 values. Short periods from 3 by 10 stops at 93. Both
		' levels step by 5. High stays at or above 50 and Low at or below 50, so Low never exceeds
		' High within these ranges.
		Dim fParamDef() As Single = {30, 15, 80, 20}
		Dim fMin() As Single = {4, 3, 50, 0}
		Dim fMax() As Single = {100, 100, 100, 50}
		Dim fStep() As Single = {4, 10, 5, 5}
		Dim bCheckVal() As Boolean = {False, False, False, False}
		Dim fDisplayMin() As Single = {4, 3, 50, 0}
		Dim fDisplayMax() As Single = {100, 100, 100, 50}

		InitializeSystem(enuSystemClass.kIndicator)
		InitializeDescription("TRII System", "TRII", sDescription)
		InitializeDisplaySettings(1, sLineDesc, lLineColor, lLineStyles, Nothing)
		InitializeParameters(sParamDescriptions.Length, sParamDescriptions, eParamTypes, fParamDef)
		InitializeParameterDisplaySettings(fDisplayMin, fDisplayMax, Nothing, Nothing, Nothing, Nothing)
		InitializeOptimization(fMin, fMax, fStep, bCheckVal)

	End Sub


	''' <summary>
	''' Reads only the first element, which RunSignals uses as Long Periods.
	''' </summary>
	Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

		WarmupPeriod = CInt(afMaxParm(0))

	End Function

	Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

		RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

	End Sub

	Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

		RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

	End Sub

	Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)

		Dim nLongPeriods, nShortPeriods As Integer
		Dim fHigh, fLow As Single
		Dim fTRII() As Single
		Dim fMins(2) As Single
		Dim lLength As Integer
		Dim sPen(2) As String
		Dim rec As Integer
		Dim recStart As Integer

		If lEndRec < lStartRec Then Exit Sub

		'retrieve parameter values for indicator function
		nLongPeriods = CInt(mafParamValue(0))
		' CInt rounds a half to even, so 14.5 becomes 14 and 15.5 becomes 16.
		nShortPeriods = CInt(mafParamValue(1))
		fHigh = mafParamValue(2)
		fLow = mafParamValue(3)

		'identify the length of the array
		lLength = lEndRec - lStartRec + 1

		'make sure there are enough records
		If lLength <= 0 Then Exit Sub
		' The range must be longer than both period counts, and each count must be at least 1, or
		' no signals are made.
		If lLength <= nLongPeriods Then Exit Sub
		If nLongPeriods < 1 Then Exit Sub
		If lLength <= nShortPeriods Then Exit Sub
		If nShortPeriods < 1 Then Exit Sub

		'create the indicator
		If Not oIndicators.indTrendIntensityIndex(lStartRec, lLength, oDP.ArrClose(), nLongPeriods, nShortPeriods, fTRII) Then Exit Sub

		'identify warmup record
		recStart = lStartRec + Math.Max(1, nLongPeriods)

		'because the indicator uses data from a previous period in the main
		'loop, I'll start the loop one period later, then use the indicator's
		'original warmup period

		'generate the signals
		For rec = recStart To lEndRec
			' recStart is at least 1, so rec - 1 stays in bounds. Crossings are strict: with High
			' 80, a move from 79 to 81 buys, but a move from exactly 80 to 81 does not.
			If fTRII(rec) > fHigh AndAlso fTRII(rec - 1) < fHigh Then
				Call oSignals.AddSignal(enuSignals.kBuy, rec)
			ElseIf fTRII(rec) < fLow AndAlso fTRII(rec - 1) > fLow Then
				Call oSignals.AddSignal(enuSignals.kSell, rec)
			End If
		Next rec

		'make sure the signals are plotted
		If bPlot Then

			'scale the plot for the indicator using the max and min values for the full length of the data
			recStart = GetStartIndex(fTRII)
			' The minimum skips the first recStart records of the range, while the maximum covers
			' all of it.
			fMins(0) = oIndicators.indMin(lStartRec + recStart, lLength - recStart, fTRII)
			fMins(1) = oIndicators.indMax(lStartRec, lLength, fTRII)
			sPen(0) = "" : sPen(1) = ""
			Call oPlot.PlotFullScaleCustom(CShort(2), fMins, sPen, fTRII, fTRII, True, oPlot.Palette(enuPCDPalette.kFullScaleCustom))

			'call the plot function for the main plot parameters
			Call oPlot.PlotFullIndicator(lStartRec + recStart, lEndRec, fTRII, manLineColor(0), manLineStyle(0), manLineWidth(0), fTRII, fTRII)

			'call the plot function for the signal markers
			Call oPlot.PlotFullSignals(CType(oSignals, CSignalsExBase), fTRII, fTRII)

		End If

	End Sub

End Class

Public Class CSystemTRXD
	Inherits CSystemBase

	Public Sub New()

		Const sDescription As String = "The TRX-D system generates buy and sell signals when the Trix " & _
		 "indicator diverges from price: buys when the price makes lower valleys while Trix makes higher " & _
		 "valleys, sells when the price makes higher peaks while Trix makes lower peaks."

		Dim sLineDesc() As String = {"TRIX", "Pivot Points", "Divergence"}
		Dim lLineColor() As Color = {Color.Green, Color.DarkGray, Color.Cyan}
		Dim lLineStyles(2) As enuLineStyle

		Dim sParamDescriptions() As String = {"Periods", "Indicator Slope", "Price Slope"}
		Dim eParamTypes() As enuParamType = {enuParamType.kPeriod, enuParamType.Slope, enuParamType.Slope}
		Dim fParamDef() As Single = {13, 0, 0}
		Dim fMin() As Single = {5, 0, 0}
		Dim fMax() As Single = {21, 1, 1}
		Dim fStep() As Single = {4, 1, 1}
		Dim bCheckVal() As Boolean = {True, False, False}

		InitializeSystem(enuSystemClass.Divergence)
		InitializeDescription("Trix Divergence", "TRX-D", sDescription)
		InitializeDisplaySettings(3, sLineDesc, lLineColor, lLineStyles, Nothing)
		InitializeParameters(sParamDescriptions.Length, sParamDescriptions, eParamTypes, fParamDef)
		InitializeOptimization(fMin, fMax, fStep, bCheckVal)

	End Sub


	''' <summary>
	''' Only the first parameter, read as nDays in RunSignals, sets the warmup.
	''' </summary>
	Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

		WarmupPeriod = CInt(afMaxParm(0))

	End Function

	Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

		RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

	End Sub

	Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

		RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

	End Sub

	Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)

		Dim nDays, nShortPeriods, nLongPeriods As Integer
		Dim lLength As Integer
		Dim fTRIX() As Single
		Dim fMins(2) As Single
		Dim sPen(2) As String
		Dim nTurningPoint(), nTurningIndex() As Integer
		Dim nWarmupPeriod As Integer
		Dim fMin As Single
		Dim fMax As Single

		If lEndRec < lStartRec Then Exit Sub

		'retrieve parameter values for indicator function
		nDays = CInt(mafParamValue(0))
		nLongPeriods = CInt(mafParamValue(1))
		nShortPeriods = CInt(mafParamValue(2))

		'identify the length of the array
		lLength = lEndRec - lStartRec + 1

		' This is a fixed value, not read from the system parameters, so optimization never varies
		' it.
		Dim fTurningDiff As Single = 25

		'make sure there are enough records
		If lLength <= 0 Then Exit Sub
		' Only nDays is checked against the range length here.
		If lLength <= nDays Then Exit Sub
		If nDays < 1 Then Exit Sub

		'create the indicator
		If Not oIndicators.indTrix(lStartRec, lLength, oDP.ArrClose(), nDays, fTRIX) Then Exit Sub

		'identify the turning points in the indicator
		If Not oIndicators.indZigZagOld(lStartRec, lLength, fTRIX, fTRIX, fTurningDiff, nTurningPoint, nTurningIndex) Then Exit Sub

		' All signals for this system come from this call, and nLongPeriods and nShortPeriods are
		' used only here.
		Call GenericDivergence(lStartRec, lEndRec, nLongPeriods, nShortPeriods, nTurningPoint, nTurningIndex, oDP.ArrClose(), fTRIX, bPlot, fTRIX, fTRIX, manLineColor, manLineStyle, manLineWidth, 1, oDP, oSignals, oPlot)

		'make sure the signals are plotted
		If bPlot Then

			'identify the start of the plot
			nWarmupPeriod = GetStartIndex(fTRIX)

			'scale the plot for the indicator using the max and min values for the full length of the data
			fMin = oIndicators.indMin(lStartRec + nWarmupPeriod, lLength - nWarmupPeriod, fTRIX)
			' The maximum spans the whole range, while the minimum above skips the first
			' nWarmupPeriod records.
			fMax = oIndicators.indMax(lStartRec, lLength, fTRIX)
			fMins(0) = fMin : sPen(0) = ""
			fMins(1) = fMax : sPen(1) = ""
			Call oPlot.PlotFullScaleCustom(CShort(2), fMins, sPen, fTRIX, fTRIX, True, oPlot.Palette(enuPCDPalette.kFullScaleCustom))

			'call the plot function for the main plot parameters
			Call oPlot.PlotFullIndicator(lStartRec + nWarmupPeriod, lEndRec, fTRIX, manLineColor(0), manLineStyle(0), manLineWidth(0), fTRIX, fTRIX)

			'call the plot function for the signal markers
			Call oPlot.PlotFullSignals(CType(oSignals, CSignalsExBase), fTRIX, fTRIX)

		End If

	End Sub

End Class

Public Class CSystemTXMFP
	Inherits CSystemBase

	''' <summary>
	''' No parameters or optimization ranges are set, because the TRIX lengths 8, 13 and 21 are
	''' fixed in RunSignals.
	''' </summary>
	Public Sub New()

		Const sDescription As String = "The Fibonacci Composite is formed by averaging 8, 13 and 21 periods " & _
			"of the Triple-Smoothed Exponential Moving Average, creating one composite oscillator.  Momentum " & _
			"is derived by subtracting yesterday's average TRIX value from today's average TRIX value.  The " & _
			"TXM-FP system generates buy and sell signals when the composite oscillator generates peaks and " & _
			"valleys above and below zero."

		Dim lLineColor() As Color = {Color.DarkGray}
		Dim lLineStyles(0) As enuLineStyle

		InitializeSystem(enuSystemClass.kOscillator)
		InitializeDescription("Trix Momentum Fibonnaci Peaks", "TXM-FP", sDescription)
		InitializeDisplaySettings(1, Nothing, lLineColor, lLineStyles, Nothing)

	End Sub

	Public Overrides ReadOnly Property AdvisorText() As String
		Get
			AdvisorText = "a Trix-Momentum Fibonacci Peak"
		End Get
	End Property

	Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

		' This value is fixed and ignores afMaxParm. RunSignals uses it both as the minimum length
		' and as the signal offset.
		WarmupPeriod = 23

	End Function

	Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

		RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

	End Sub

	Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

		RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

	End Sub

	Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)

		Dim f8MomAvg(), f13MomAvg(), f21MomAvg() As Single
		Dim fAvg(), fMin, fMax As Single
		Dim fMins(2) As Single
		Dim sPen(2) As String
		Dim lRec, lLength, nWarmupPeriod As Integer

		' Passing Nothing works because this override never reads the array.
		nWarmupPeriod = Me.WarmupPeriod(Nothing)

		'get the length of the array
		lLength = lEndRec - lStartRec + 1
		' At least 23 records are required.
		If lLength < Me.WarmupPeriod(Nothing) Then Exit Sub
		If lEndRec < 0 Then Exit Sub
		If lStartRec < 0 Then Exit Sub
		If lStartRec > lEndRec Then Exit Sub

		'get the three indicators required for this system
		If Not oIndicators.indTrixMomentum(lStartRec, lLength, oDP.ArrClose(), 8, f8MomAvg) Then Exit Sub
		If Not oIndicators.indTrixMomentum(lStartRec, lLength, oDP.ArrClose(), 13, f13MomAvg) Then Exit Sub
		If Not oIndicators.indTrixMomentum(lStartRec, lLength, oDP.ArrClose(), 21, f21MomAvg) Then Exit Sub

		'generate the average of the three indicator values for comparison
		ReDim fAvg(lEndRec)
		' fAvg is sized to lEndRec and indexed by absolute record, so entries before lStartRec
		' stay 0. The warmup slots are marked with Single.MinValue.
		For lRec = lStartRec To lStartRec + nWarmupPeriod - 1
			fAvg(lRec) = Single.MinValue
		Next lRec
		' This loop starts one record before the warmup ends and overwrites that last marker,
		' because the first signal record is compared with the one before it. With lStartRec 0,
		' the markers sit at 0 to 21, averages start at 22 and signals at 23. For example, 0.3,
		' 0.6 and 0.9 average to 0.6.
		For lRec = lStartRec + nWarmupPeriod - 1 To lEndRec
			fAvg(lRec) = (f8MomAvg(lRec) + f13MomAvg(lRec) + f21MomAvg(lRec)) / 3
		Next lRec

		'call the signal generator for the averaged indicator
		Call GenerateSignalsTXMFP(lStartRec + nWarmupPeriod, lEndRec, fAvg, oSignals)

		'make sure the signals are plotted
		If bPlot Then

			lRec = nWarmupPeriod

			'scale the plot for the indicator using the max and min values for the full length of the data
			fMin = oIndicators.indMin(lStartRec + lRec, lLength - lRec, fAvg)
			' The minimum starts after the warmup so the Single.MinValue markers do not set the
			' scale.
			fMax = oIndicators.indMax(lStartRec, lLength, fAvg)
			'force the indicator to 0 and change the scaling by a set percentage, so the up and down
			'peaks on either side are equal
			If fMin = fMax Then
				' A flat series would give a zero-height scale. Widening by 1 on each side turns a
				' constant 0.5 into -0.5 to 1.5.
				fMin -= 1 : fMax += 1    'this sets the signals in the center of the plot
			End If
			' Three scale levels are passed: 0, labelled "0", which peaks and valleys are read
			' against, then the unlabelled min and max.
			fMins(0) = 0 : sPen(0) = CStr(0)
			fMins(1) = fMin : sPen(1) = ""
			fMins(2) = fMax : sPen(2) = ""
			Call oPlot.PlotFullScaleCustom(CShort(3), fMins, sPen, fAvg, fAvg, True, oPlot.Palette(enuPCDPalette.kFullScaleCustom))

			'call the plot function for the main plot parameters
			Call oPlot.PlotFullIndicator(lStartRec + lRec, lEndRec, fAvg, manLineColor(0), manLineStyle(0), manLineWidth(0), fAvg, fAvg)

			'call the plot function for the signal markers
			Call oPlot.PlotFullSignals(CType(oSignals, CSignalsExBase), fAvg, fAvg)

		End If

	End Sub

	''' <summary>
	''' nStartRec must be at least 1 because each record is compared with the one before it. Signals
	''' alternate, so after a buy only a sell can follow and the reverse; the first signal may be
	''' either.
	''' </summary>
	Private Shared Sub GenerateSignalsTXMFP(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal afAvg() As Single, ByVal oSignals As CSignalsBase)

		Dim nLastSig, lRec As Integer
		Dim bPeak As Boolean

		'loop through each record of the difference array to generate signals
		For lRec = nStartRec To nEndRec

			'check for an existing signal
			If bPeak Then
				' The record right after a signal is always skipped, so two signals never fall on
				' adjacent records.
				bPeak = False
				GoTo Skip
			End If

			'identify the record where the previous record is lower than the current record.
			'identify the last peak as down and choose the next up
			If nLastSig <> 1 Then
				' Buys on the first rise while the previous value is below zero, e.g. -0.4 then
				' -0.3. A previous value of exactly 0 gives neither signal.
				If afAvg(lRec - 1) < 0 Then
					If afAvg(lRec) > afAvg(lRec - 1) Then
						bPeak = True
						oSignals.AddSignalToPlot(enuSignals.kBuy, lRec, afAvg(lRec), enuPCDChartZone.kDefault)
						nLastSig = 1
					End If
				End If
			End If

			'identify the last peak as up and choose the next down
			If nLastSig <> -1 Then
				' This mirrors the buy test. It cannot fire on the same record as a buy, since a
				' buy needs the previous value below zero.
				If afAvg(lRec - 1) > 0 Then
					If afAvg(lRec) < afAvg(lRec - 1) Then
						bPeak = True
						oSignals.AddSignalToPlot(enuSignals.kSell, lRec, afAvg(lRec), enuPCDChartZone.kDefault)
						nLastSig = -1
					End If
				End If
			End If

Skip:
		Next lRec

	End Sub

End Class
