#Region " Imports "

Option Explicit On
Option Strict On

Imports System.Drawing
Imports CallaRo

#End Region

''' <summary>
''' Money-Flow Ratio Divergence: finds swings in MFI and hands them, with closing prices, to
''' GenericDivergence.
''' </summary>
Public Class CSystemMFRD
	Inherits CSystemBase

#Region " Constructor "

	Public Sub New()
		MyBase.New()

		Dim sDescription As String = "The MFR-D system generates buy and sell signals when the Money Flow RSI diverges from price.  Buy signals are generated when the price makes lower valleys while the indicator makes higher valleys.  Sell signals are generated when the price makes higher peaks while the indicator makes lower peaks."
		Dim lColors() As Color = {Color.Green, Color.DarkGray, Color.Cyan}
		Dim enuLineStyle(2) As CallaRo.enuLineStyle
		Dim sLineName() As String = {"MFR", "Pivot Points", "Divergence"}
		Dim sParameterName() As String = {"Periods", "Divergence Periods", "Min. Periods Apart"}
		Dim enuParameterTypes() As enuParamType = {enuParamType.IntegerType, enuParamType.IntegerType, enuParamType.IntegerType}

		'Optimization
		Dim afParamDefaultValues() As Single = {14, 5, 6}
		Dim afParamStartValues() As Single = {5, 5, 6}
		Dim afParamEndValues() As Single = {21, 5, 6}
		Dim afParamIncrements() As Single = {4, 1, 1}
		Dim abParamNoOptimizes() As Boolean = {True, False, False}

		InitializeSystem(enuSystemClass.Divergence)
		InitializeDescription("Money Flow RSI Divergence", "MFR-D", sDescription)
		InitializeDisplaySettings(3, sLineName, lColors, enuLineStyle, Nothing)
		InitializeParameters(3, sParameterName, enuParameterTypes, afParamDefaultValues)
		InitializeOptimization(afParamStartValues, afParamEndValues, afParamIncrements, abParamNoOptimizes)

	End Sub

#End Region

#Region " Indicator "

	'    Name:  Money-Flow Ratio Divergence       MFR-D
	' Version:  2.6
	'    Date:  10/24/2006

	'  Inputs:  Periods                  14
	'           Divergence Periods        5
	'           Min. Periods Apart        6

#Region " Change Log "

	' 1.0 - Initial release.

	' 1.1 - 06/22/2005
	'       Now uses GenericDivergence().

	' 1.2 - 08/18/2005
	'       Now uses ZigZagIndReversal() from indicators.dll.
	'       Leaving it (for now) debateable as to whether or not the
	'       midpoint of 50 should be forced.

	' 1.3 - 02/07/2006
	'       Variables SignalType renamed to DivergenceType.
	'       The usage of DivergenceType has also been fixed: 
	'       DivergenceType is no longer reset to 0 when signal conditions 
	'       haven't been met.

	' 2.0 - 10/08/2006
	'       Added the OPM to system and indicator.
	'       All loops on Long variables re-written to not use modulo (Mod) 4.
	'       All display arrays are set to MinValue.
	'       All short-circuit booleans now use If-AndAlso-Then or If-OrElse-Then.
	'       Signals are only evaluated over a valid data range.
	'       When creating the plot, plotting has been moved to the end, and
	'       the starting index is now determined from the resultant MFI array
	'       before plotting begins.

	' 2.1 - 10/11/2006
	'       GenericDivergence() modifications:
	'       1) Signal arrays are now returned as parameters, as the calling
	'          procedure now determines the hit rates and average profit (%). 
	'       2) Signal arrays returned have been defined as Integer (instead of Long).
	'          
	' 2.2 - 10/15/2006
	'       A bug was fixed in GenericDivergence (which had been used) that could 
	'       cause a pop-up box error message:
	'          "Run-time error '9': Subscript out of range."
	'       This was due to variable TroughIndexList which was used (in error); the 
	'       correct variable should have been CurrentIndexList. This error would only
	'       occur when the user created a plot.
	'          
	' 2.3 - 10/15/2006
	'       The IndicatorLibrary compiled to accept dependencies *.NET 2.0
	'       Modified code is no longer needed to inform user of the *.Net 2.0
	'       framework dependency.

	' 2.4 - 10/19/2006
	'       The CreatePlot sub's ZIGZAG-INDREVERSAL() call is changed to the 
	'       original v1.0 method using an absolute swing price (instead of 
	'       percentages as in v2.0).

	' 2.5 - 10/20/2006
	'       RunSignals() runs the ZZ-I/R indicator once per System parameter value,
	'       and not also once per Grid parameter value. This runtime improvement
	'       preserves the number of parameter values needed, by setting the Level2
	'       cycle to LOOP once instead of one more time than the number of values:
	'          m_afMaxCycles = New Single() {100, 0}
	'       The use of the Level2 cycle is only needed for certain systems that will
	'       trade from the opposite side if a "failed signal" occurs. Since MFRD 
	'       trades from only one side, only Level 1 is needed. Therefore, to avoid
	'       changing the number of parameter values (which would require the users
	'       to resubmit all past submissions), Level2 errors have been resolved.
	'          The underlying problem is that both Levels 1 & 2 run until their own
	'       maximum cycles have been reached. In the past, this had been set as a 
	'       single value of 100, preventing the maximum runs from being reached.
	'          The Level2 cycle parameter range is left as {100, 0}, (just like all 
	'       other systems whose parameters cycle over one number).
	'       
	' 2.6 - 10/24/2006
	'       Used the generic version of CreatePlot() instead of the custom one.

#End Region

#End Region

#Region " Private Member Variables "

	''' <summary>
	''' The midline tic of the 0 to 100 MFI plot.
	''' </summary>
	Private Const MFI_MIDPOINT As Single = 50

#End Region

#Region " Warmup Period "

	''' <summary>
	''' Warmup equals the largest Periods value.
	''' </summary>
	Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
		Return CInt(afMaxParm(0))
	End Function

#End Region

#Region " Create Signals "

	Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
		RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
	End Sub

#End Region

#Region " Create Plot "

	Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
		' The plot path always runs over every record, while CreateSignals uses the range it
		' is given.
		RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
	End Sub

#End Region

#Region " Run Signals "

	Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)

		Dim lPeriods As Integer
		Dim lDivPeriods As Integer
		Dim lBarsApart As Integer
		Dim lRecords As Integer

		Dim afMoneyFlowIndex() As Single
		Dim alPriceSwingIndex() As Integer
		Dim alPriceSwingDir() As Integer

		Dim afPlotValue(3) As Single			'  3 scale tics
		Dim asPlotLabel(3) As String			'  3 scale tics

		Dim afPlotMin() As Single
		Dim afPlotMax() As Single
		Dim i As Integer

		'  Validate dates.
		If lEndRec < lStartRec Then
			Exit Sub
		End If

		'  Initialize variables.
		lPeriods = CInt(mafParamValue(0))
		lDivPeriods = CInt(mafParamValue(1))
		lBarsApart = CInt(mafParamValue(2))
		lRecords = lEndRec - lStartRec + 1

		'  Verify enough (valid) data.
		Dim fMinRetPercent As Single = 25
		' More records than periods are required. Periods 14 needs at least 15 records.
		If lRecords <= 0 Or lPeriods < 1 Or lRecords <= lPeriods Then
			Exit Sub
		End If

		If Not (oIndicators.indMoneyFlowIndex(lStartRec, lRecords, oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), oDP.ArrVolume(), lPeriods, afMoneyFlowIndex)) Then
			Exit Sub
		End If
		' The zigzag uses MFI for both the high and low series, over bars lStartRec to
		' lEndRec, the same range MFI was computed over.
		If Not (oIndicators.indZigZagOld(lStartRec, lRecords, afMoneyFlowIndex, afMoneyFlowIndex, fMinRetPercent, alPriceSwingIndex, alPriceSwingDir)) Then
			Exit Sub
		End If

		If bPlot Then
			' The upper bound lEndRec gives lEndRec + 1 elements, indexed by absolute bar.
			' Only lStartRec to lEndRec get a maximum of 100, and every minimum stays 0. When
			' bPlot is False, these arrays stay Nothing.
			ReDim afPlotMin(lEndRec)
			ReDim afPlotMax(lEndRec)
			For i = lStartRec To lEndRec
				afPlotMax(i) = 100
			Next
		End If

		' GenericDivergence compares closing prices with MFI at the swing points. It receives
		' Nothing for afPlotMin and afPlotMax when not plotting.
		GenericDivergence(lStartRec, lEndRec, lDivPeriods, lBarsApart, alPriceSwingIndex, alPriceSwingDir, oDP.ArrClose(), afMoneyFlowIndex, bPlot, afPlotMin, afPlotMax, manLineColor, manLineStyle, manLineWidth, 1, oDP, oSignals, oPlot)

		If bPlot Then
			afPlotValue(0) = 0
			asPlotLabel(0) = "0"
			afPlotValue(1) = MFI_MIDPOINT
			asPlotLabel(1) = CStr(MFI_MIDPOINT)
			afPlotValue(2) = 100
			asPlotLabel(2) = "100"

			' i is reused here as the offset of the first MFI value to draw, so the line
			' starts at lStartRec + i.
			i = GetStartIndex(afMoneyFlowIndex)

			' The scale is fixed at 0, 50 and 100, matching the MFI range.
			oPlot.PlotFullScaleCustom(3, afPlotValue, asPlotLabel, afPlotMin, afPlotMax, False, oPlot.Palette(enuPCDPalette.Oscillator))
			oPlot.PlotFullIndicator(lStartRec + i, lEndRec, afMoneyFlowIndex, manLineColor(0), manLineStyle(0), manLineWidth(0), afPlotMin, afPlotMax)
			oPlot.PlotFullSignals(CType(oSignals, CSignalsExBase), afMoneyFlowIndex, afMoneyFlowIndex)
		End If

	End Sub

#End Region

End Class

''' <summary>
''' Momentum Peaks: trades turns of momentum after it crosses the 100 line.
''' </summary>
Public Class CSystemMOMP
	Inherits CSystemBase

#Region " Constructor "

	Public Sub New()
		MyBase.New()

		'local variable(s) to hold property value(s)
		Dim sDescription As String = "Momentum is the price difference between today and " & "m days ago, measuring how far the market has moved.  The MOM-P " & "system generates buy and sell signals when the oscillator reaches a " & "peak or valley."
		Dim lColors() As Color = {Color.DarkGray}
		Dim enuLineStyle(0) As CallaRo.enuLineStyle
		Dim sParameterName() As String = {"Periods"}
		Dim enuParameterTypes() As enuParamType = {enuParamType.IntegerType}

		'Optimization
		Dim afParamDefaultValues() As Single = {13}
		Dim afParamStartValues() As Single = {5}
		Dim afParamEndValues() As Single = {21}
		Dim afParamIncrements() As Single = {4}
		Dim abParamNoOptimizes() As Boolean = {True}

		'Parameter Display
		Dim afDefaultScaledParam() As Single = {5}
		Dim afMaxScaledParam() As Single = {100}

		InitializeSystem(enuSystemClass.Valley)
		InitializeDescription("Momentum Peaks", "MOM-P", sDescription)
		InitializeDisplaySettings(1, Nothing, lColors, enuLineStyle, Nothing)
		InitializeParameters(1, sParameterName, enuParameterTypes, afParamDefaultValues)
		InitializeParameterDisplaySettings(afDefaultScaledParam, afMaxScaledParam, Nothing, Nothing, Nothing, Nothing)
		InitializeOptimization(afParamStartValues, afParamEndValues, afParamIncrements, abParamNoOptimizes)

	End Sub

#End Region

#Region " Properties "

	Public Overrides ReadOnly Property AdvisorText() As String
		Get
			Return "a Momentum Peak"
		End Get
	End Property

#End Region

#Region " Warmup Period "

	Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
		Return CInt(afMaxParm(0))	 '(lPeriods)
	End Function


#End Region

#Region " Create Signals "

	Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
		RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
	End Sub

#End Region

#Region " Create Plot "

	Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
		RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
	End Sub

#End Region

#Region " Run Signals "

	Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)

		Dim lPeriods As Integer
		Dim lRecords As Integer
		Dim afMOM() As Single
		Dim lStartIndex As Integer

		Dim afPlotValue(2) As Single
		Dim asPlotLabel(2) As String

		Dim flMinValue As Single
		Dim flMaxValue As Single

		lPeriods = CInt(mafParamValue(0))

		lRecords = lEndRec - lStartRec + 1
		If lRecords <= 0 Or lPeriods < 1 Or lRecords <= lPeriods Then Exit Sub

		If Not oIndicators.indMomentum(lStartRec, lRecords, oDP.ArrClose, lPeriods, afMOM) Then
			Exit Sub
		End If

		' Signals start one full period into the window. With lStartRec 0 and Periods 13, the
		' seed is read at bar 13 and the first possible signal is at bar 14.
		GenerateSignalsMOMP(lStartRec + lPeriods, lEndRec, afMOM, oSignals)

		If bPlot Then
			lStartIndex = GetStartIndex(afMOM)
			' The minimum is taken from the GetStartIndex offset onward, while the maximum
			' spans the whole window.
			flMinValue = oIndicators.indMin(lStartRec + lStartIndex, lRecords - lStartIndex, afMOM)
			flMaxValue = oIndicators.indMax(lStartRec, lRecords, afMOM)

			' Only the 100 tic is labelled. The minimum and maximum tics set the extent.
			afPlotValue(0) = flMinValue : asPlotLabel(0) = ""
			afPlotValue(1) = 100 : asPlotLabel(1) = CStr(100)
			afPlotValue(2) = flMaxValue : asPlotLabel(2) = ""
			oPlot.PlotFullScaleCustom(3, afPlotValue, asPlotLabel, afMOM, afMOM, True, oPlot.Palette(enuPCDPalette.Oscillator))

			oPlot.PlotFullIndicator(lStartRec + lStartIndex, lEndRec, afMOM, manLineColor(0), manLineStyle(0), manLineWidth(0), afMOM, afMOM)
			oPlot.PlotFullSignals(CType(oSignals, CSignalsExBase), afMOM, afMOM)
		End If

	End Sub

#End Region

#Region " Generate Signals "

	''' <summary>
	''' This is the same two-step machine around the 100 line. A fall through 100 arms the bear
	''' side, and the first upturn from below 100 signals long. A rise through 100 arms the bull
	''' side, and the first downturn from above 100 signals short. Example: 102, 98 arms the
	''' bear side, then 95, 97 gives a long at the 97 bar.
	''' </summary>
	Private Shared Sub GenerateSignalsMOMP(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afDest() As Single, ByVal oSignals As CSignalsBase)

		'Generate Signals - momentum peaks and valleys

		Dim flPreviousMOM As Single
		Dim l As Integer
		Dim lStatus As Integer

		Dim bBearPosition As Boolean
		Dim bBullPosition As Boolean
		Dim bSkipSignal As Boolean
		' Before any signal, lStatus matches neither side, so this flag lets the first
		' crossing of 100 arm a side. After that, a crossing arms only against the last
		' signal.
		Dim bFirstCross As Boolean = True

		bBearPosition = False
		bBullPosition = False

		l = lStartRec
		' Seeds the previous value from afDest(lStartRec), so the first comparison is at
		' lStartRec + 1. A value of exactly 100 counts as neither above nor below.
		flPreviousMOM = afDest(l)
		l += 1
		Do Until l > lEndRec
			If Not bSkipSignal And afDest(l) > flPreviousMOM And flPreviousMOM < 100 AndAlso bBearPosition Then
				oSignals.AddSignalToPlot(enuSignals.Long, l, afDest(l), enuPCDChartZone.OSCOverZone)
				lStatus = SignalSide.Long
				bBearPosition = False
				bBullPosition = True
			ElseIf Not bSkipSignal And afDest(l) < flPreviousMOM And flPreviousMOM > 100 AndAlso bBullPosition Then
				oSignals.AddSignalToPlot(enuSignals.Short, l, afDest(l), enuPCDChartZone.OSCOverZone)
				lStatus = SignalSide.Short
				bBearPosition = True
				bBullPosition = False
			Else
				' Check currently long case
				If flPreviousMOM > 100 AndAlso afDest(l) < 100 Then
					If lStatus = SignalSide.Long OrElse bFirstCross Then
						lStatus = SignalSide.None
						bBearPosition = True
						bFirstCross = False
					End If
					' Check currently short case
				ElseIf flPreviousMOM < 100 AndAlso afDest(l) > 100 Then
					If lStatus = SignalSide.Short OrElse bFirstCross Then
						lStatus = SignalSide.None
						bBullPosition = True
						bFirstCross = False
					End If
				End If
			End If
			flPreviousMOM = afDest(l)
			l += 1
		Loop
	End Sub

#End Region

End Class

''' <summary>
''' Two Moving Average Crossovers. The averages come from indExpMovAvg.
''' </summary>
Public Class CSystemMV2C
	Inherits CSystemBase

#Region " Constructor "

	Public Sub New()
		MyBase.New()

		'local variable(s) to hold property value(s)
		Dim sDescription As String = "A Moving Average is the average closing price over the last n periods.  The MV2-C system generates buy and sell signals when the Moving Averages for two different periods cross -- when the faster Moving Average crosses the slower one."
		Dim lColors() As Color = {Color.DarkGray, Color.Purple}
		Dim enuLineStyle(1) As CallaRo.enuLineStyle
		Dim sParameterName() As String = {"1st Moving Avg. Periods", "2nd Moving Avg. Periods"}
		Dim enuParameterTypes() As enuParamType = {enuParamType.IntegerType, enuParamType.IntegerType}

		'Optimization
		Dim afParamDefaultValues() As Single = {10, 40}
		Dim afParamStartValues() As Single = {3, 20}
		Dim afParamEndValues() As Single = {15, 45}
		Dim afParamIncrements() As Single = {3, 5}
		Dim abParamNoOptimizes() As Boolean = {True, True}

		'Parameter Display
		Dim afDefaultScaledParam() As Single = {1, 1}
		Dim afMaxScaledParam() As Single = {200, 200}

		InitializeSystem(enuSystemClass.Channel)
		InitializeDescription("Two Moving Average Crossovers", "MV2-C", sDescription)
		InitializeDisplaySettings(2, Nothing, lColors, enuLineStyle, Nothing)
		InitializeParameters(2, sParameterName, enuParameterTypes, afParamDefaultValues)
		InitializeParameterDisplaySettings(afDefaultScaledParam, afMaxScaledParam, Nothing, Nothing, Nothing, Nothing)
		InitializeOptimization(afParamStartValues, afParamEndValues, afParamIncrements, abParamNoOptimizes)

	End Sub

#End Region

#Region " Warmup Period "

	''' <summary>
	''' Warmup covers the longer of the two maximum periods. Maxima of 15 and 45 give 45.
	''' </summary>
	Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
		If afMaxParm(0) >= afMaxParm(1) Then Return CInt(afMaxParm(0))
		Return CInt(afMaxParm(1))
	End Function

#End Region

#Region " Create Signals "

	Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
		RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
	End Sub

#End Region

#Region " Create Plot "

	Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
		RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
	End Sub

#End Region

#Region " Run Signals "

	Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)

		'Description:   RunSignals executes the indicator component
		'               of the study Study, followed by the signal
		'               generation.

		Dim afAvg1() As Single
		Dim afAvg2() As Single
		Dim lPeriod1 As Integer = CInt(mafParamValue(0))
		Dim lPeriod2 As Integer = CInt(mafParamValue(1))
		Dim lMaxPeriod As Integer

		Dim fLastAvg1 As Single
		Dim fLastAvg2 As Single

		Dim lRecords As Integer = lEndRec - lStartRec + 1
		' Unlike the oscillator systems, the periods are not compared with lRecords here.
		If lRecords <= 0 Or lPeriod1 < 1 Or lPeriod2 < 1 Then Exit Sub
		If lEndRec < 0 Then Exit Sub
		If lStartRec < 0 Then Exit Sub
		If lStartRec > lEndRec Then Exit Sub

		Dim l As Integer

		If Not oIndicators.indExpMovAvg(lStartRec, lRecords, oDP.ArrClose(), lPeriod1, afAvg1) Then Exit Sub
		If Not oIndicators.indExpMovAvg(lStartRec, lRecords, oDP.ArrClose(), lPeriod2, afAvg2) Then Exit Sub

		' Periods 10 and 40 give 40.
		If lPeriod1 > lPeriod2 Then
			lMaxPeriod = lPeriod1
		Else
			lMaxPeriod = lPeriod2
		End If

		' Starts at the first bar where the longer window is full. Periods 10 and 40 from bar
		' 0 start at bar 39. On that bar fLastAvg1 and fLastAvg2 are both still 0, so neither
		' comparison holds and no signal can fire.
		For l = lStartRec + lMaxPeriod - 1 To lEndRec
			' A long fires when the first-parameter average moves above the second. Nothing
			' here orders the periods, so which average is the faster one depends on the
			' parameter values. The long marker sits on afAvg1 and the short marker on afAvg2.
			If fLastAvg1 < fLastAvg2 AndAlso afAvg1(l) > afAvg2(l) Then
				oSignals.AddSignalToPlot(enuSignals.Long, l, afAvg1(l), enuPCDChartZone.MainPrice)
			ElseIf fLastAvg1 > fLastAvg2 AndAlso afAvg1(l) < afAvg2(l) Then
				oSignals.AddSignalToPlot(enuSignals.Short, l, afAvg2(l), enuPCDChartZone.MainPrice)
			End If
			' Bars where the averages are equal keep the last known relation. A touch followed
			' by a return adds no signal. Below, equal, then above signals on the bar that
			' moves above.
			If afAvg1(l) <> afAvg2(l) Then
				fLastAvg1 = afAvg1(l)
				fLastAvg2 = afAvg2(l)
			End If
		Next

		If bPlot Then
			' Each average is drawn from its own first valid index.
			l = GetStartIndex(afAvg1)
			oPlot.PlotPriceIndicator(lStartRec + l, lEndRec, afAvg1, manLineColor(0), manLineStyle(0), manLineWidth(0))

			l = GetStartIndex(afAvg2)
			oPlot.PlotPriceIndicator(lStartRec + l, lEndRec, afAvg2, manLineColor(1), manLineStyle(1), manLineWidth(1))
		End If

	End Sub

#End Region

End Class

''' <summary>
''' Price Rate of Change Crossover: trades valleys below -Level and peaks above +Level after the
''' oscillator crosses those levels.
''' </summary>
Public Class CSystemROCC
	Inherits CSystemBase

#Region " Constructor "

	Public Sub New()
		MyBase.New()

		'local variable(s) to hold property value(s)
		Dim sDescription As String = "Price Rate of Change measures the rate the price is moving up or down, expressed as a percentage over n periods.  The ROC-C system generates buy and sell signals when the ROC oscillator crosses a given percentage threshold."
		Dim lColors() As Color = {Color.DarkGray}
		Dim enuLineStyle(0) As CallaRo.enuLineStyle
		Dim sParameterName() As String = {"Periods", "Level"}
		Dim enuParameterTypes() As enuParamType = {enuParamType.IntegerType, enuParamType.SingleType}

		'Optimization
		Dim afParamDefaultValues() As Single = {13, 6}
		Dim afParamStartValues() As Single = {5, 5}
		Dim afParamEndValues() As Single = {21, 7}
		Dim afParamIncrements() As Single = {4, 1}
		Dim abParamNoOptimizes() As Boolean = {True, False}

		'Parameter Display
		Dim afDefaultScaledParam() As Single = {3, 2}
		Dim afMaxScaledParam() As Single = {100, 10}

		InitializeSystem(enuSystemClass.Valley)
		InitializeDescription("Price Rate of Change Crossover", "ROC-C", sDescription)
		InitializeDisplaySettings(1, Nothing, lColors, enuLineStyle, Nothing)
		InitializeParameters(2, sParameterName, enuParameterTypes, afParamDefaultValues)
		InitializeParameterDisplaySettings(afDefaultScaledParam, afMaxScaledParam, Nothing, Nothing, Nothing, Nothing)
		InitializeOptimization(afParamStartValues, afParamEndValues, afParamIncrements, abParamNoOptimizes)

	End Sub

#End Region

	'    Name:  Price Rate of Change Crossover    ROC-C
	' Version:  2.8
	'    Date:  2/15/2006

	'  Inputs:  Periods                  13
	'           Level                     6%

#Region " Change Log "

	'1.0 - Initial release.
	'
	'1.1 - 08/29/2005
	'      Removed options for Any and Both-Signals "Traded"
	'      since these don't apply to ROC-C.
	'      
	' 1.2 - 02/15/2006
	'       Changed GetMax() to here IndMax
	'
	' 2.0 - 10/04/2006
	'       Update for constant field vChartZone.DispOpen to 
	'       ChartZoneDispType.Open; to 2.0

	' 2.1 - 10/10/2006
	'       Code changed to accommodate COPM.

	' 2.2 - 10/18/2006
	'       Codes merged with the changes dated 10/16/2006.
	'       CPlotBase added and use functions -
	'       OSCPeakValleyPrevPeriodsPlot and OPMZoneThresholdNoUpdate 
	'       Add comments that explain the modification.
	'       And comment out all the unnecessary arrays.
	'       System color list changed from pink to DarkGray and from - 
	'             Purple to DarkGray
	'
	' 2.3 - 10/19/2006
	'       Minor bugs fix caused by merging version 2.2.
	'
	' 2.4 - 10/20/2006
	'       Reimplement the codes according to development guideline.
	'
	' 2.5 - 10/25/2006
	'       Variables laBull and laBear are changed to be updated in
	'       GenerateSignalsROCC only
	'       Plot arrays are set to the lesser of Integer.MinValue or the
	'       minimum value in afROC() if there is not enough data to plot

	' 2.6 - 01/09/2007
	'       Change GenerateSignalsROCC code to make all array field 
	'       initialization to float.MinValue
	'
	' 2.7 - 04/05/2007
	'       Enable 'lBullIndex' and 'lBearIndex' to equal the longest of the required 
	'       periods (either ZZ or MFI)
	'       Change GenerateSignalsROCC, pass 'lBullIndex' and 'lBearIndex'
	'
	' 2.8 - 02/05/2008
	'       Re-submit with 2.7 lost bug fix as it was not submitted and updated
	'       in April 2007

#End Region

#Region " Warmup Period "

	Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
		Return CInt(afMaxParm(0))
	End Function

#End Region

#Region " Create Signals "

	Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
		RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
	End Sub

#End Region

#Region " Create Plot "

	Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
		RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
	End Sub

#End Region

#Region " Run Signals "

	Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)

		Dim lPeriods As Integer
		Dim lRecords As Integer
		Dim fLevel1 As Single
		Dim fLevel2 As Single
		Dim afROC() As Single

		Dim afPlotValue(4) As Single
		Dim asPlotLabel(4) As String

		Dim lStartIndex As Integer
		Dim flMinValue As Single
		Dim flMaxValue As Single

		lPeriods = CInt(mafParamValue(0))
		' The levels are symmetric. Level 6 gives -6 and +6.
		fLevel1 = mafParamValue(1) * -1
		fLevel2 = mafParamValue(1)

		'Verify enough (valid) data.
		lRecords = lEndRec - lStartRec + 1
		If lRecords <= 0 Or lPeriods < 1 Or lRecords <= lPeriods Then
			Exit Sub
		End If

		'Run indicator.
		If Not (oIndicators.indPriceRateOfChange(lStartRec, lRecords, oDP.ArrClose(), lPeriods, afROC)) Then
			Exit Sub
		End If

		'Get Bullish and Bearish reversal from max and min positions 
		'(starting from the start date)
		GenerateSignalsROCC(lPeriods, lStartRec, lEndRec, fLevel1, fLevel2, afROC, oSignals)

		If bPlot Then
			lStartIndex = GetStartIndex(afROC)
			flMinValue = oIndicators.indMin(lStartRec + lStartIndex, lRecords - lStartIndex, afROC)
			' On the plot path the first lPeriods entries hold Single.MinValue from
			' GenerateSignalsROCC. The minimum starts at the GetStartIndex offset, while the
			' maximum spans the whole window.
			flMaxValue = oIndicators.indMax(lStartRec, lRecords, afROC)

			'Expanded lowest and highest values to not have bottom being the same as top.
			If flMinValue = flMaxValue Then
				flMinValue -= 1 : flMaxValue += 1
			End If
			afPlotValue(0) = fLevel1 : asPlotLabel(0) = fLevel1.ToString()
			afPlotValue(1) = 0 : asPlotLabel(1) = "0"
			afPlotValue(2) = fLevel2 : asPlotLabel(2) = fLevel2.ToString()
			' The minimum and maximum tics have no label set, so their labels stay Nothing.
			afPlotValue(3) = flMinValue
			afPlotValue(4) = flMaxValue

			oPlot.PlotFullScaleCustom(5, afPlotValue, asPlotLabel, afROC, afROC, True, oPlot.Palette(enuPCDPalette.Oscillator))
			oPlot.PlotFullIndicator(lStartRec + lStartIndex, lEndRec, afROC, manLineColor(0), manLineStyle(0), manLineWidth(0), afROC, afROC)
			oPlot.PlotFullSignals(CType(oSignals, CSignalsExBase), afROC, afROC)
		End If

	End Sub

#End Region

#Region " Generate Signals "

	''' <summary>
	''' Signals come from a two-step state machine. A fall through fLevel1 arms the bear side,
	''' and the next upturn while the previous value is still below fLevel1 gives a long at a
	''' valley. A rise through fLevel2 arms the bull side, and the next downturn above fLevel2
	''' gives a short at a peak. With Level 6, the sequence -3, -7 arms the bear side, then -9,
	''' -8 gives a long at the -8 bar.
	''' </summary>
	Private Shared Sub GenerateSignalsROCC(ByVal lPeriods As Integer, ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal fLevel1 As Single, ByRef fLevel2 As Single, ByRef afDest() As Single, ByVal oSignals As CSignalsBase)

		Dim flPreviousROC As Single
		Dim lStatus As Integer
		Dim l As Integer

		Dim bBearPosition As Boolean
		Dim bBullPosition As Boolean
		Dim bFirstCross As Boolean = True

		bBearPosition = False
		bBullPosition = False

		' Writes Single.MinValue into afDest from absolute index lStartRec up to
		' lStartRec + lPeriods - 1, so those bars fail the search below. On the plot path
		' lStartRec is 0, so this covers the first lPeriods bars.
		For l = lStartRec To lStartRec + lPeriods - 1
			afDest(l) = Single.MinValue
		Next

		'Find the search start index
		For l = (lStartRec + lPeriods - 1) To lEndRec
			If afDest(l) <> Single.MinValue Then Exit For
		Next

		If l <= lEndRec Then
			flPreviousROC = afDest(l)
			l += 1
		End If

		Do Until l > lEndRec
			If bBearPosition AndAlso flPreviousROC < fLevel1 AndAlso afDest(l) > flPreviousROC Then
				oSignals.AddSignalToPlot(enuSignals.Long, l, afDest(l), enuPCDChartZone.OSCOverZone)
				lStatus = SignalSide.Long
				' Setting bBullPosition here means the next short needs only a downturn from
				' above fLevel2, with no separate upward crossing first.
				bBearPosition = False
				bBullPosition = True
			ElseIf bBullPosition AndAlso flPreviousROC > fLevel2 AndAlso afDest(l) < flPreviousROC Then
				oSignals.AddSignalToPlot(enuSignals.Short, l, afDest(l), enuPCDChartZone.OSCOverZone)
				lStatus = SignalSide.Short
				bBearPosition = True
				bBullPosition = False
			Else
				' Check currently long case
				If flPreviousROC > fLevel1 AndAlso afDest(l) < fLevel1 Then
					' A crossing arms a side only while the last signal was on the opposite
					' side, or for the very first crossing. Arming resets lStatus to None, so
					' later crossings the same way add nothing until a signal fires.
					If lStatus = SignalSide.Long OrElse bFirstCross Then
						lStatus = SignalSide.None
						bBearPosition = True
						bFirstCross = False
					End If
					' Check currently short case
				ElseIf flPreviousROC < fLevel2 AndAlso afDest(l) > fLevel2 Then
					If lStatus = SignalSide.Short OrElse bFirstCross Then
						lStatus = SignalSide.None
						bBullPosition = True
						bFirstCross = False
					End If
				End If
			End If
			flPreviousROC = afDest(l)
			l += 1
		Loop
	End Sub

#End Region

End Class

''' <summary>
''' Price Rate of Change Divergence: swings of ROC compared with closing prices through
''' GenericDivergence.
''' </summary>
Public Class CSystemROCD
	Inherits CSystemBase

#Region " Constructor "

	Public Sub New()
		MyBase.New()

		Dim sDescription As String = "Price Rate of Change measures the rate the price is moving up or down, expressed as a percentage over n periods.  The ROC-D system generates buy and sell signals when the ROC oscillator diverges from price: long when the price makes lower valleys while ROC makes higher valleys, short when the price makes higher peaks while ROC makes lower peaks."
		Dim lColors() As Color = {Color.DarkGray, Color.DarkGray, Color.Cyan}
		Dim enuLineStyle(2) As CallaRo.enuLineStyle
		Dim sLineName() As String = {"ROC", "Pivot Points", "Divergence"}
		Dim sParameterName() As String = {"Periods", "Divergence Periods", "Min. Bars Apart"}
		Dim enuParameterTypes() As enuParamType = {enuParamType.IntegerType, enuParamType.IntegerType, enuParamType.IntegerType}

		'Optimization
		Dim afParamDefaultValues() As Single = {13, 5, 6}
		Dim afParamStartValues() As Single = {5, 5, 6}
		Dim afParamEndValues() As Single = {21, 5, 6}
		Dim afParamIncrements() As Single = {4, 1, 1}
		Dim abParamNoOptimizes() As Boolean = {True, False, False}

		InitializeSystem(enuSystemClass.Divergence)
		InitializeDescription("Price Rate of Change Divergence", "ROC-D", sDescription)
		InitializeDisplaySettings(3, sLineName, lColors, enuLineStyle, Nothing)
		InitializeParameters(3, sParameterName, enuParameterTypes, afParamDefaultValues)
		InitializeOptimization(afParamStartValues, afParamEndValues, afParamIncrements, abParamNoOptimizes)

	End Sub

#End Region

	'    Name:  Price Rate of Change Divergence   ROC-D
	' Version:  2.5
	'    Date:  10/20/2006

	'  Inputs:  Periods                  13
	'           Divergence Periods        5 
	'           Min. Bars Apart           6

#Region " Change Log "

	' 1.0 - Initial release.

	' 1.1 - 6/22/2005
	'       Now runs version 3.0 of the Generic Divergence algorithm.

	' 1.2 - 6/23/2005
	'       Signals enum -1 reserved for covered calls.

	' 1.3 - 6/30/2005 
	'       Always create both sides of the divergence.

	' 1.4 - 8/11/2005
	'       Replaced CalcZigZag() with new call to ZigZagIndReversal()
	'       from indicators.dll

	' 1.5 - 8/16/2005
	'       Moderated the divergence in RunSignals. The ZigZagVB sub's
	'       update of the trailing min or max price was commented out. The 
	'       divergence is already being modelled by the ZZ-I/R indicator;
	'       its use here is obsolete, and it has no computational effect.

	' 1.6 - 8/23/2005
	'       Removed obsolete code references due to 1.5 change:
	'       modGlobalNSUtil.lMinPriceBarIndex
	'       modGlobalNSUtil.lMaxPriceBarIndex
	'       modGlobalNSUtil.fMinPrice
	'       modGlobalNSUtil.fMaxPrice

	' 1.7 - 9/21/2005
	'       Corrected the optimization table's default value for the
	'       Divergence Periods parameter from 7 to 5.

	' 1.8 - 2/07/2006
	'       Replaced all references to Signals arrays with
	'       references to Divergence arrays.

	' 2.0 - 10/06/2006
	'       Added the OPM to system and indicators.
	'       Short-circuit booleans changed to If-AndAlso_Then or
	'       If-OrElse-Then. All loops on Long variables were
	'       re-written to not use modulo 4. Signals are only
	'       evaluated over a valid data range.

	' 2.1 - 10/09/2006
	'       Restored OPM commands to IndicatorBB.Indicator and its Included() 
	'       Functions. Corrected version numbering to 2.1 (since it had been 
	'       released with 1.8). Enhanced thesystem description.

	' 2.2 - 10/17/2006
	'       Removed the middle (unused) parameter from the GenerateSignalsROC
	'       procedure call.
	'       Hard-coded 0 into ROC array from lStartRec forward, so that array 
	'       initialization is not misinterpreted as an optimum value when the
	'       array is used in calling procedures.

	' 2.3 - 10/19/2006
	'       Made code change to correct for a change in where the ZigZag indicator 
	'       array returns its default values of 1. Prior versions assumed that values 
	'       from -SHRT_MAX to SHRT_MAX to simply be 0; this corresponded to the older 
	'       default return values of 0 for non-high/low-valued bars.  The ZigZag 
	'       indicator has been updated to return these default to a minimum value of 1. 
	'       This makes the ZigZag indicator consistent with the other indicators 
	'       by reserving the zero value for no indication (null), whereas any non-zero
	'       value truly indicates a value.
	'       This minimum value of 1 is the new default value set by InitArray().
	'       The updated IndicatorZZ returns its default values as 1, rather than SHRT_MAX 
	'       or SHRT_MIN; These values are not assumed to be an extremum. [RunSignals()]
	'       Note: 1 is considered to be an infinitesimally small jump in price. Vals < 1, 
	'       being non-zero, would normally indicate a valid value elsewhere.
	'       The constant LONG_VERY_MIN is replaced with lOPM_LIMIT, and is a pre-defined
	'       constant value of 1. Thus, algorithms reliant upon a non-valued ZigZag 
	'       indicator array should be referencing this constant (or simply 1).

	' 2.4 - 10/20/2006
	'       Replaced setting of display arrays to their absolute minimums with range
	'       checking and parameter-based minimums.

	' 2.5 - 10/24/2006
	'       Used the generic version of CreatePlot() instead of the custom one.

#End Region

#Region " Warmup Period "

	Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
		Return CInt(afMaxParm(0))
	End Function

#End Region

#Region " Create Signals "

	Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
		RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
	End Sub

#End Region

#Region " Create Plot "

	Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
		RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
	End Sub

#End Region

#Region " Run Signals "

	Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)

		Dim lPeriods As Integer
		Dim lDivPeriods As Integer
		Dim lBarsApart As Integer
		Dim lRecords As Integer

		Dim afROC() As Single
		Dim alPriceSwingIndex() As Integer
		Dim aiPriceSwingDir() As Integer

		Dim afPlotValue(2) As Single			'  oscillator scale tics
		Dim asPlotLabel(2) As String			'  oscillator scale labels

		Dim lStartIndex As Integer

		'  Initialize variables.
		lPeriods = CInt(mafParamValue(0))
		lDivPeriods = CInt(mafParamValue(1))
		lBarsApart = CInt(mafParamValue(2))
		lRecords = lEndRec - lStartRec + 1

		Dim fMinRetPercent As Single = 25

		'  Validate dates.
		If lEndRec < lStartRec Then
			Exit Sub
		End If

		'  Verify enough data.
		If lRecords <= 0 Or lPeriods < 1 Or lRecords <= lPeriods Then
			Exit Sub
		End If

		'  Measure overbought / oversold conditions w/ current market price.
		If Not (oIndicators.indPriceRateOfChange(0, lEndRec + 1, oDP.ArrClose(), lPeriods, afROC)) Then
			Exit Sub
		End If

		'  Get swing highs/lows. Default values should be minimum plausible value, 1.
		If Not (oIndicators.indZigZagOld(0, lEndRec + 1, afROC, afROC, fMinRetPercent, alPriceSwingIndex, aiPriceSwingDir)) Then
			Exit Sub
		End If

		'  Create any divergences.
		GenericDivergence(lStartRec, lEndRec, lDivPeriods, lBarsApart, alPriceSwingIndex, aiPriceSwingDir, oDP.ArrClose(), afROC, bPlot, afROC, afROC, manLineColor, manLineStyle, manLineWidth, 1, oDP, oSignals, oPlot)

		If bPlot Then
			lStartIndex = GetStartIndex(afROC)

			' Display oscillator vs. zero line.
			' Use same plot color as divergences.
			'  ROC-D is a special case due to the low- and midpoint values based on actual data.

			afPlotValue(0) = oIndicators.indMin(lStartRec + lStartIndex, lRecords - lStartIndex, afROC)
			asPlotLabel(0) = ""
			afPlotValue(1) = oIndicators.indMax(lStartRec, lRecords, afROC)
			asPlotLabel(1) = ""
			oPlot.PlotFullScaleCustom(2, afPlotValue, asPlotLabel, afROC, afROC, True, oPlot.Palette(enuPCDPalette.Oscillator))
			oPlot.PlotFullIndicator(lStartRec + lStartIndex, lEndRec, afROC, manLineColor(0), manLineStyle(0), manLineWidth(0), afROC, afROC)
			oPlot.PlotFullSignals(CType(oSignals, CSignalsExBase), afROC, afROC)
		End If

	End Sub

#End Region

End Class

''' <summary>
''' ROC crossing system: a long when ROC climbs back to -Level, a short when it falls back to
''' +Level.
''' </summary>
Public Class CSystemROCX
	Inherits CSystemBase

#Region " Constructor "

	Public Sub New()
		MyBase.New()

		'local variable(s) to hold property value(s)
		Dim sDescription As String = "This system trades when the oscillator moves through +6% " & "to the downside (short) and -6% to the upside (long).  The period for " & "ROC and the percentage level can both be optimized."
		Dim lColors() As Color = {Color.DarkGray}
		Dim enuLineStyle(0) As CallaRo.enuLineStyle
		Dim sParameterName() As String = {"Periods", "Level"}
		Dim enuParameterTypes() As enuParamType = {enuParamType.IntegerType, enuParamType.SingleType}

		'Optimization
		Dim afParamDefaultValues() As Single = {13, 6}
		Dim afParamStartValues() As Single = {5, 5}
		Dim afParamEndValues() As Single = {21, 7}
		Dim afParamIncrements() As Single = {4, 1}
		Dim abParamNoOptimizes() As Boolean = {True, False}

		'Parameter Display
		Dim afDefaultScaledParam() As Single = {3, 2}
		Dim afMaxScaledParam() As Single = {100, 10}

		InitializeSystem(enuSystemClass.Valley)
		InitializeDescription("Price Rate of Change Crossover", "ROC-X", sDescription)
		InitializeDisplaySettings(1, Nothing, lColors, enuLineStyle, Nothing)
		InitializeParameters(2, sParameterName, enuParameterTypes, afParamDefaultValues)
		InitializeParameterDisplaySettings(afDefaultScaledParam, afMaxScaledParam, Nothing, Nothing, Nothing, Nothing)
		InitializeOptimization(afParamStartValues, afParamEndValues, afParamIncrements, abParamNoOptimizes)

	End Sub

#End Region

#Region " Warmup Period "

	Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
		Return CInt(afMaxParm(0))	 '(lPeriods)
	End Function

#End Region

#Region " Create Signals "

	Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
		RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
	End Sub

#End Region

#Region " Create Plot "

	Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
		RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
	End Sub

#End Region

#Region " Run Signals "

	Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)

		Dim afROC() As Single
		Dim lRecords As Integer
		Dim lPeriods As Integer
		Dim flLevel1 As Single						  'lower limit
		Dim flLevel2 As Single						  'upper limit

		Dim afPlotValue(3) As Single
		Dim asPlotLabel(3) As String

		Dim lLastSignal As Integer

		lPeriods = CInt(mafParamValue(0))
		' Level 6 gives -6 as the lower limit and +6 as the upper limit.
		flLevel1 = -mafParamValue(1)
		flLevel2 = mafParamValue(1)

		lRecords = lEndRec - lStartRec + 1
		If lRecords <= 0 Or lRecords <= lPeriods Then Exit Sub

		If Not oIndicators.indPriceRateOfChange(lStartRec, lRecords, oDP.ArrClose(), lPeriods, afROC) Then
			Exit Sub
		End If

		lLastSignal = GenerateSignalsROC(flLevel1, flLevel2, afROC, oSignals, lStartRec, lEndRec, lPeriods)

		If bPlot Then

			' Both levels are labelled from their values, with zero as the middle tic.
			afPlotValue(0) = flLevel1
			afPlotValue(1) = flLevel2
			asPlotLabel(0) = flLevel1.ToString
			asPlotLabel(1) = flLevel2.ToString
			afPlotValue(2) = 0 : asPlotLabel(2) = CStr(0)

			oPlot.PlotFullScaleCustom(3, afPlotValue, asPlotLabel, afROC, afROC, True, oPlot.Palette(enuPCDPalette.Oscillator))
			' lLastSignal is already an absolute index. The plot path passes lStartRec 0, so
			' the line starts at the first valid ROC bar.
			oPlot.PlotFullIndicator(lStartRec + lLastSignal, lEndRec, afROC, manLineColor(0), manLineStyle(0), manLineWidth(0), afROC, afROC)
			oPlot.PlotFullSignals(CType(oSignals, CSignalsExBase), afROC, afROC)
		End If

	End Sub

#End Region

#Region " Generate Signals "

	''' <summary>
	''' Returns the absolute index of the first value found after the warmup, or 0 when none is
	''' found. Signals here keep no state. Every move from below fLevel1 to at or above it is a
	''' long, and every move from above flevel2 to at or below it is a short. A value that keeps
	''' crossing a level therefore signals on each crossing.
	''' </summary>
	Private Shared Function GenerateSignalsROC(ByVal fLevel1 As Single, ByVal flevel2 As Single, ByRef afData() As Single, ByVal oSignals As CSignalsBase, ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer) As Integer
		'Generate Signals - rate of change system

		Dim l As Integer
		Dim lLastSignal As Integer = 0

		For l = lStartRec To lStartRec + lPeriods - 1
			afData(l) = Single.MinValue
		Next

		'Find initial last signal index
		For l = lStartRec + lPeriods - 1 To lEndRec
			If afData(l) <> Single.MinValue Then Exit For
		Next

		' When nothing is found, l is lEndRec + 1, the loop is skipped and 0 is returned.
		If l <= lEndRec Then
			lLastSignal = l
			l += 1
		End If

		Do Until l > lEndRec
			' The marker is drawn at the level crossed, not at the ROC value. The previous bar
			' is always at or after the first valid bar, because l begins one past it.
			If afData(l - 1) < fLevel1 AndAlso afData(l) >= fLevel1 Then oSignals.AddSignalToPlot(enuSignals.Long, l, fLevel1, enuPCDChartZone.OSCOverZone)
			If afData(l - 1) > flevel2 AndAlso afData(l) <= flevel2 Then oSignals.AddSignalToPlot(enuSignals.Short, l, flevel2, enuPCDChartZone.OSCOverZone)
			l += 1
		Loop

		Return lLastSignal

	End Function

#End Region

End Class
