' Computes a squeeze indicator from Bollinger bands, a classic Keltner channel and a smoothed
' momentum of the closes. KBSqueeze is the single worker. It fills the band, channel and
' momentum-average arrays for its caller, colours one dot per bar by comparing the Bollinger bands
' with the channel, colours a momentum histogram by sign and direction, and draws both when asked.
' Plot calls it with drawing on. GetEntryFilterData calls it with drawing off and returns the
' momentum average as both long and short data. CSystemKBSqueeze creates its own instance and
' reads the band and channel arrays to find squeeze changes.
Option Explicit On
Option Strict On

Imports CallaRo.enuIndicatorType
Imports CallaRo.enuParamType
Imports CallaRo.enuLineStyle

Public Class CKBSqueeze
	Inherits CallaRo.CIndicatorBase

	Public Sub New()

		Dim sDescription As String
		Dim asLineName() As String
		Dim alLineColor() As System.Drawing.Color
		Dim aeLineType() As CallaRo.enuLineStyle
		Dim alLineWidth() As Short

		Dim asParamName() As String
		Dim aeParamType() As CallaRo.enuParamType
		Dim afDefault() As Single
		Dim afMin() As Single
		Dim afMax() As Single
		Dim afStep() As Single

		Dim bOptimized() As Boolean

		sDescription = "KB Squeeze indicator"

		' 0 and 1 colour the dots (squeeze on, off), 2 to 5 the momentum histogram (above zero
		' rising, falling; below zero rising, falling)
		asLineName = {"Squeeze On", "Squeeze Off", "Momentum Up Rising", "Momentum Up Falling", "Momentum Down Rising", "Momentum Down Falling"}
		alLineColor = {System.Drawing.Color.Red, System.Drawing.Color.Green, System.Drawing.Color.Lime, System.Drawing.Color.DarkGreen, System.Drawing.Color.Maroon, System.Drawing.Color.Red}
		aeLineType = {CallaRo.enuLineStyle.SolidLine, CallaRo.enuLineStyle.SolidLine, CallaRo.enuLineStyle.SolidLine, CallaRo.enuLineStyle.SolidLine, CallaRo.enuLineStyle.SolidLine, CallaRo.enuLineStyle.SolidLine}
		alLineWidth = {1, 1, 1, 1, 1, 1}

		' The values the formula language passes for the first five (20, 2, 20, 10, 2)
		asParamName = {"BB Periods", "BB Width", "KC Periods", "KC ATR Periods", "KC Width", "Momentum Periods", "Momentum SMA"}
		aeParamType = {CallaRo.enuParamType.Periods, CallaRo.enuParamType.General, CallaRo.enuParamType.Periods, CallaRo.enuParamType.Periods, CallaRo.enuParamType.General, CallaRo.enuParamType.Periods, CallaRo.enuParamType.Periods}
		afDefault = {20, 2, 20, 10, 2, 12, 3}
		afMin = {2, 0, 2, 1, 0, 1, 1}
		afMax = {100, 10, 100, 100, 10, 100, 100}
		' The min and max arrays also serve as the optimization range below, with afStep as the
		' increment for each parameter in the same order.
		afStep = {10, 1, 10, 5, 1, 5, 1}

		' bOptimized gets one entry per parameter, all left False.
		ReDim bOptimized(6)

		Me.SeparateArrays = False

		Me.InitializeIndicator(CallaRo.enuIndicatorType.CycleIndicator)
		Me.InitializeDescription("KB Squeeze", "KB Squeeze", sDescription)
		Me.InitializeDisplaySettings(asLineName.Length, asLineName, alLineColor, aeLineType, alLineWidth)
		Me.InitializeParameters(asParamName.Length, asParamName, aeParamType, afDefault)
		Me.InitializeParameterDisplaySettings(afMin, afMax)
		Me.InitializeOptimization(afMin, afMax, afStep, bOptimized)

	End Sub

	''' <summary>
	''' Only the lower limits are checked, so fractional periods pass here and are rounded by CInt
	''' where they are used.
	''' </summary>
	Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean 'parameters only

		If Me.ParameterValue(0) < 1 Then
			sErrorDescription = "Invalid BB Periods"
			Return False
		End If

		If Me.ParameterValue(1) < 0 Then
			sErrorDescription = "Invalid BB Width"
			Return False
		End If

		If Me.ParameterValue(2) < 1 Then
			sErrorDescription = "Invalid KC Periods"
			Return False
		End If

		If Me.ParameterValue(3) < 1 Then
			sErrorDescription = "Invalid KC ATR Periods"
			Return False
		End If

		If Me.ParameterValue(4) < 0 Then
			sErrorDescription = "Invalid KC Width"
			Return False
		End If

		If Me.ParameterValue(5) < 1 Then
			sErrorDescription = "Invalid Momentum Periods"
			Return False
		End If

		If Me.ParameterValue(6) < 1 Then
			sErrorDescription = "Invalid Momentum SMA"
			Return False
		End If

		Return True

	End Function

	Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotExBase, ByVal oSignals As CallaRo.CVoteLineBase)

		Dim afBolUp() As Single
		Dim afBolDown() As Single
		Dim afKCUp() As Single
		Dim afKCDown() As Single
		Dim afMomentumSMA() As Single

		' The band, channel and momentum arrays are only outputs of KBSqueeze and are discarded.
		' If KBSqueeze fails, it returns before its plotting step, so nothing is drawn.
		KBSqueeze(oDP, oIndicators, afBolUp, afBolDown, afKCUp, afKCDown, afMomentumSMA, oPlot, True)


	End Sub

	Public Overrides Function GetEntryFilterData(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean 'for long / short adv

		Dim afBolUp() As Single
		Dim afBolDown() As Single
		Dim afKCUp() As Single
		Dim afKCDown() As Single
		Dim afMomentumSMA() As Single

		bSeperateArrays = False

		' On failure False propagates and the caller's arrays are left unassigned.
		If Not KBSqueeze(oDP, oIndicators, afBolUp, afBolDown, afKCUp, afKCDown, afMomentumSMA, Nothing, False) Then Return False

		' KBSqueeze has already subtracted 100 from the average, so this filter data is centred on
		' zero.
		afLongIndicator = afMomentumSMA
		afShortIndicator = afMomentumSMA

		Return True

	End Function

	''' <summary>
	''' Returns False at the first library call that fails, leaving later outputs unset. The ByRef
	''' arrays are filled for the caller, and oPlot may be Nothing whenever bPlot is False.
	''' </summary>
	Public Function KBSqueeze(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByRef afBolUp() As Single, ByRef afBolDown() As Single, ByRef afKCUp() As Single, ByRef afKCDown() As Single, _
	 ByRef afMomentumSMA() As Single, ByVal oPlot As CallaRo.CSystemPlotExBase, ByVal bPlot As Boolean) As Boolean

		Dim afBolMid() As Single
		Dim afMomentum() As Single
		Dim afBolHist() As Single
		Dim afHistUp() As Single
		Dim afHistDown() As Single
		Dim aiColorsSqueeze() As Integer
		Dim aiColorsHist() As Integer
		Dim i As Integer
		Dim lKCPeriods As Integer
		Dim lMomentumMomPeriod As Integer
		Dim lMomentumMomSMAPeriod As Integer

		' afBolHist receives the library's extra Bollinger output, which is not used further in
		' this method.
		If Not oIndicators.indBollingerBands(0, oDP.NumRec, oDP.ArrClose, CInt(Me.ParameterValue(0)), Me.ParameterValue(1), afBolUp,
			afBolMid, afBolHist, afBolDown) Then Return False

		' The channel takes the KC periods, a separate ATR period and a width multiple, which
		' default to 20, 10 and 2.
		If Not oIndicators.indKeltnerChannelClassic(0, oDP.NumRec, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, CInt(Me.ParameterValue(2)),
		CInt(Me.ParameterValue(3)), Me.ParameterValue(4), afKCUp, afKCDown) Then Return False

		lKCPeriods = CInt(Me.ParameterValue(2))

		lMomentumMomPeriod = CInt(Me.ParameterValue(5))
		If Not oIndicators.indMomentum(0, oDP.NumRec, oDP.ArrClose, lMomentumMomPeriod, afMomentum) Then Return False

		lMomentumMomSMAPeriod = CInt(Me.ParameterValue(6))
		' The average starts at the first momentum bar and runs over the remaining NumRec minus
		' that many bars. With 12 and 3, the first full window ends at bar 12 + 3 - 1 = 14, which
		' is where the centring loop starts.
		If Not oIndicators.indSimpleMovAvg(lMomentumMomPeriod, oDP.NumRec - lMomentumMomPeriod, afMomentum, lMomentumMomSMAPeriod, afMomentumSMA) Then Return False

		' Colour and histogram arrays cover every bar. Colours for bars the loops below skip stay
		' 0.
		ReDim aiColorsSqueeze(oDP.NumRec - 1)
		ReDim aiColorsHist(oDP.NumRec - 1)
		ReDim afHistUp(oDP.NumRec - 1)
		ReDim afHistDown(oDP.NumRec - 1)
		' Momentum is treated as centred on 100 (the stop also compares with 100), so 102.5
		' becomes 2.5. Bars before the average's first full window are left as they are.
		For i = lMomentumMomPeriod + lMomentumMomSMAPeriod - 1 To oDP.NumRec - 1
			afMomentumSMA(i) = afMomentumSMA(i) - 100
		Next i
		' Starts at the KC period, so i - 1 stays valid while that period is at least 1. Bars
		' before it are not coloured.
		For i = lKCPeriods To oDP.NumRec - 1

			'colors for dots
			If afBolUp(i) < afKCUp(i) OrElse afBolDown(i) > afKCDown(i) Then
				' A dot gets the first colour when either Bollinger band is inside the channel.
				' For example, a Bollinger upper of 105 against a channel upper of 106 is enough.
				aiColorsSqueeze(i) = Me.ArrLineColor(0)
			Else
				aiColorsSqueeze(i) = Me.ArrLineColor(1)
			End If

			'colors for histogram
			If afMomentumSMA(i) >= 0 Then
				' The test uses >=, so a value unchanged from the prior bar is coloured as rising,
				' on either side of zero.
				If afMomentumSMA(i) >= afMomentumSMA(i - 1) Then
					aiColorsHist(i) = Me.ArrLineColor(2)
				Else
					aiColorsHist(i) = Me.ArrLineColor(3)
				End If
			Else
				If afMomentumSMA(i) >= afMomentumSMA(i - 1) Then
					aiColorsHist(i) = Me.ArrLineColor(4)
				Else
					aiColorsHist(i) = Me.ArrLineColor(5)
				End If
			End If
		Next i

		'histogram vals
		For i = 0 To oDP.NumRec - 1
			' Splitting the value into its negative and positive parts gives the histogram and the
			' autoscale a range that always includes zero. For example, 2.5 gives a down value of
			' 0 and an up value of 2.5.
			afHistDown(i) = Math.Min(0, afMomentumSMA(i))
			afHistUp(i) = Math.Max(0, afMomentumSMA(i))
		Next i

		'plot
		If bPlot Then
			oPlot.PlotFullHistogramWithColors(0, oDP.NumRec - 1, 0, afMomentumSMA, aiColorsHist, Me.LineStyle(2), Me.LineWidth(2), afHistDown, afHistUp)
			oPlot.PlotFullScaleAuto(afHistDown, afHistUp)

			'dots
			oPlot.PlotFullDotsWithColors(0, oDP.NumRec - 1, 0, aiColorsSqueeze, 1, afHistDown, afHistUp)
		End If


		Return True
	End Function

End Class
