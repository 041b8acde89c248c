' Implements a CCI divergence trading system on top of CSystemBase. The constructor registers
' three plots, three parameters and their optimization ranges with the base class. CreateSignals
' and CreatePlot both call RunSignals: CreateSignals passes the requested record range with no
' plot object, and CreatePlot passes every record with plotting on. RunSignals computes CCI, finds
' zigzag pivots on the CCI itself, and hands both to GenericDivergence together with closing
' prices. When plotting is on, it also draws CCI scaled between its own minimum and maximum.
Imports CallaRo
''' <summary>
''' CCI divergence system. Parameter 0 is the CCI period and parameters 1 and 2 are levels handed to
''' GenericDivergence.
''' </summary>
Public Class CSystemCCID
	Inherits CallaRo.CSystemBase

	Public Sub New()
		Const cDESCRIPTION As String = "The CCI-D system generates buy and sell signals when the Commodity Channel Index " &
		 "diverges from price.  Buy signals are generated when the price makes lower valleys while CCI makes " &
		 "higher valleys.  Sell signals are generated when the price makes higher peaks while CCI makes lower peaks."

		' One colour for each of the three plot names; plStyle is left at the default enum value
		' for every entry.
		Dim plColor() As Color = {Color.DarkGray, Color.DarkGray, Color.Cyan}
		Dim plStyle(2) As enuLineStyle
		Dim arrPlotNames() As String = {"CCI", "Pivot Points", "Divergence"}

		Dim asParamNames() As String = {"Periods", "Indicator Slope", "Price Slope"}
		Dim aeParamTypes() As enuParamType = {enuParamType.Periods, enuParamType.Slope, enuParamType.Slope}
		' These arrays line up by index with asParamNames, so only the period is optimized: 5 to
		' 21 in steps of 4 gives 5, 9, 13, 17 and 21, while both slopes stay at 0.
		Dim afDefaultValues() As Single = {13, 0, 0}
		Dim afMinValues() As Single = {5, 0, 0}
		Dim afStepValues() As Single = {4, 1, 1}
		Dim afMaxValues() As Single = {21, 1, 1}
		Dim abOptimize() As Boolean = {True, False, False}

		Call InitializeSystem(enuSystemClass.Divergence)
		Call InitializeDescription("Commodity Channel Index Divergence", "CCI-D", cDESCRIPTION)
		' The count 3 passed here and in the next call matches the length of each array above.
		Call InitializeDisplaySettings(3, arrPlotNames, plColor, plStyle)
		Call InitializeParameters(3, asParamNames, aeParamTypes, afDefaultValues)
		Call InitializeOptimization(afMinValues, afMaxValues, afStepValues, abOptimize)

	End Sub

	Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
		' Twice the largest CCI period; a maximum of 20 gives 40 bars.
		WarmupPeriod = CInt(afMaxParm(0)) * 2
	End Function

	Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase)
		' With no plot object and bPlot False, RunSignals skips its drawing branch.
		RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

	End Sub

	Public Overrides Sub CreatePlot(ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase)
		' Covers the whole series, from record 0 through NumRec - 1.
		RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
	End Sub

	Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase, ByVal bPlot As Boolean)
		Dim nCciPer As Integer
		Dim nLookbackPeriod As Integer
		Dim nStartIndex As Integer

		Dim level1 As Integer
		Dim level2 As Integer
		Dim nZigZagLev As Single
		Dim afCCI() As Single
		Dim afHILOpen() As Integer
		Dim afHILClose() As Integer

		Dim afData(2) As Single
		Dim astrLabel(2) As String
		Dim nMinValue As Single
		Dim nMaxValue As Single

		If lEndRec < lStartRec Then Exit Sub

		' The parameters are stored as Single, so CInt rounds them to whole numbers.
		nCciPer = CInt((mafParamValue(0)))
		level1 = CInt((mafParamValue(1)))
		level2 = CInt((mafParamValue(2)))
		' Counts the records inclusively, so records 100 through 199 give 100.
		nLookbackPeriod = (lEndRec - lStartRec + 1)

		' Fixed zigzag threshold in CCI units, not a parameter.
		nZigZagLev = 25

		' Chek range
		If nLookbackPeriod <= 0 Or nLookbackPeriod < nCciPer Or nCciPer < 1 Then
			' Exits without signals or plot when the period is below 1 or the window is shorter
			' than one period; with a period of 13, at least 13 records are needed.
			Exit Sub
		End If
		' afCCI is filled by this call, and a False return stops the run.
		If Not oIndicators.indCCI(lStartRec, nLookbackPeriod, oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), nCciPer, afCCI) Then
			Exit Sub
		End If

		'Zig-zag tops

		If Not oIndicators.indZigZagOld(lStartRec, nLookbackPeriod, afCCI, afCCI, nZigZagLev, afHILOpen, afHILClose) Then
			' The zigzag above passes afCCI as both of its input series, so its pivots depend on
			' CCI values only.
			Exit Sub
		End If
		' Signals for this system come from this call; this method adds none itself.
		GenericDivergence(lStartRec, lEndRec, level1, level2, afHILOpen, afHILClose, oDP.ArrClose(), afCCI, bPlot, afCCI, afCCI, manLineColor, manLineStyle, manLineWidth, 1, oDP, oSignals, oPlot)


		If bPlot Then

			' Count minimum index record
			nStartIndex = GetStartIndex(afCCI)

			'finding min max signal range
			nMinValue = oIndicators.indMin(lStartRec + nStartIndex, nLookbackPeriod - nStartIndex, afCCI)
			' The minimum skips the leading records counted by GetStartIndex, while the maximum
			' covers the whole window.
			nMaxValue = oIndicators.indMax(lStartRec, nLookbackPeriod, afCCI)


			'setting indicator levels
			afData(0) = nMinValue
			' Both scale lines are drawn at the CCI extremes with empty labels.
			astrLabel(0) = ""
			afData(1) = nMaxValue
			astrLabel(1) = ""

			'Draw lines
			oPlot.PlotFullScaleCustom(2, afData, astrLabel, afCCI, afCCI, True, oPlot.Palette(enuPCDPalette.npalINDICATOR))
			' Drawing starts after the skipped leading records, matching the range used for the
			' minimum.
			oPlot.PlotFullIndicator(lStartRec + nStartIndex, lEndRec, afCCI, manLineColor(0), manLineStyle(0), manLineWidth(0), afCCI, afCCI)
			' DirectCast raises InvalidCastException if oSignals is not a CSignalsExBase.
			oPlot.PlotFullSignals(DirectCast(oSignals, CSignalsExBase), afCCI, afCCI)

		End If


	End Sub


End Class
