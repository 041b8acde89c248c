' Trades crossings of SmoothD through its trigger line, both computed from closes by indSmoothD
' with Short, Long and Trigger Periods. CreateSignals works over a given record range and
' CreatePlot over every record, and both share RunSignals. RunSignals computes the two series and
' hands them to GenerateSignalsSmoothD, which adds Buy and Sell signals to oSignals. In plot mode
' it also draws both lines from the first valid SmoothD value, along with the signals.
Option Strict On
Option Explicit On

Imports CallaRo


Public Class CSystemSmoothD
	Inherits CSystemBase

	''' <summary>
	''' Constructor
	''' </summary>
	Public Sub New()
		Const sDescription As String = "This system buys when SmoothD crosses above its trigger line and sells when it crosses below.  " &
			"The periods of SmoothD and its trigger can be optimized."
		Dim aoLineColor() As System.Drawing.Color = {System.Drawing.Color.Blue, System.Drawing.Color.DarkOrange}
		Dim asDisplayBands() As String = {"Short Periods", "Long Periods", "Trigger Periods"}
		Dim aeDisplayType() As enuParamType = {enuParamType.TypeWholeNumber, enuParamType.TypeWholeNumber, enuParamType.TypeWholeNumber}
		' Starting values are 10, 30 and 5, the same defaults the CSmoothD indicator uses.
		Dim afMinParamValue() As Single = {10, 30, 5}
		Dim afMinOptValue() As Single = {2, 6, 2}
		Dim afMaxOptValue() As Single = {22, 100, 20}
		Dim afStepOptValue() As Single = {4, 8, 3}
		Dim abMaximizeOptimization() As Boolean = {False, False, False}
		' One style entry per line, left at the enumeration's default.
		Dim aiDisplayStyle(1) As enuLineStyle

		Call InitializeSystem(enuSystemClass.Directional)
		Call InitializeDescription("SmoothD System", "SmoothD", sDescription)
		Call InitializeDisplaySettings(2, Nothing, aoLineColor, aiDisplayStyle, Nothing)
		Call InitializeParameters(asDisplayBands.Length, asDisplayBands, aeDisplayType, afMinParamValue)
		' Display ranges: Short 1 to 100, Long 2 to 100, Trigger 1 to 50.
		Call InitializeParameterDisplaySettings(New Single() {1, 2, 1}, New Single() {100, 100, 50}, Nothing, Nothing, Nothing, Nothing)
		Call InitializeOptimization(afMinOptValue, afMaxOptValue, afStepOptValue, abMaximizeOptimization)
	End Sub

	''' <summary>
	''' text for the advisor
	''' </summary>
	Public Overrides ReadOnly Property AdvisorText() As String
		Get
			AdvisorText = "a SmoothD Signal"
		End Get
	End Property

	''' <summary>
	''' Warmup period
	''' </summary>
	Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
		' The larger of the first two maximum periods plus the maximum Trigger Periods, e.g. 10,
		' 30 and 5 give 35.
		Return CInt(Math.Max(afMaxParm(0), afMaxParm(1)) + afMaxParm(2))
	End Function

	''' <summary>
	''' check the validity of the system parameters
	''' </summary>
	Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

		If CInt(mafParamValue(0)) < 1 Then
			sErrorDescription = "Min Periods cannot be less than one (1)."
			Return False
		End If
		If CInt(mafParamValue(1)) < 2 Then
			sErrorDescription = "Max Periods cannot be less than two (2)."
			Return False
		End If
		' Short and Long are compared after rounding; for example, 10 and 30 pass, while 30 and 30
		' fail.
		If Not (CInt(mafParamValue(0)) < CInt(mafParamValue(1))) Then
			sErrorDescription = "Max Periods must be greater than Min Periods."
			Return False
		End If
		Return True
	End Function

	''' <summary>
	''' create signals for profit sweeps
	''' </summary>
	Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
						ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

		Call RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

	End Sub

	''' <summary>
	''' create plot output
	''' </summary>
	Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, _
					ByVal oSignals As CSignalsBase, _
					ByVal oIndicators As CIndicatorLibBase, _
					ByVal oPlot As CSystemPlotBase)

		Call RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

	End Sub


	Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
		ByVal oDP As CNSDPBase, _
		ByVal oSignals As CSignalsBase, _
		ByVal oIndicators As CIndicatorLibBase, _
		ByVal oPlot As CSystemPlotBase, _
		ByVal bPlot As Boolean)

		Dim oIndicatorLib As New CACT2IndicatorLib
		Dim lGoldMin As Integer
		Dim lGoldMax As Integer
		Dim lTrigger As Integer
		Dim lRecords As Integer
		Dim afBorders(3) As Single
		Dim asBorderString(3) As String
		Dim lWarmupPeriod As Integer
		Dim afSmoothD() As Single
		Dim afTrigger() As Single

		lGoldMin = CInt(mafParamValue(0))
		lGoldMax = CInt(mafParamValue(1))
		lTrigger = CInt(mafParamValue(2))
		lRecords = lEndRec - lStartRec + 1
		If lRecords <= 0 Then Exit Sub
		' An empty or reversed range, or a negative start, returns before anything is added.
		If lStartRec < 0 Then Exit Sub
		' Both series are read afterwards at absolute record indexes lStartRec to lEndRec. On
		' failure, no signal or plot is produced.
		If oIndicatorLib.indSmoothD(lStartRec, lRecords, lGoldMin, lGoldMax, lTrigger, oDP.ArrClose, afSmoothD, afTrigger) = False Then Exit Sub
		oIndicatorLib = Nothing
		' Returns the absolute index of the first valid SmoothD value, which equals the offset
		' when CreatePlot passes lStartRec 0.
		lWarmupPeriod = GenerateSignalsSmoothD(afSmoothD, afTrigger, oSignals, lStartRec, lEndRec)
		If bPlot Then
			' Both lines start at the same record.
			oPlot.PlotFullIndicator(lStartRec + lWarmupPeriod, lEndRec, afSmoothD, manLineColor(0), manLineStyle(0), manLineWidth(0), afSmoothD, afSmoothD)
			oPlot.PlotFullIndicator(lStartRec + lWarmupPeriod, lEndRec, afTrigger, manLineColor(1), manLineStyle(1), manLineWidth(1), afSmoothD, afSmoothD)
			oPlot.PlotFullSignals(CType(oSignals, CSignalsExBase), afSmoothD, afSmoothD)
		End If

	End Sub


	''' <summary>
	''' Generate signals for SmoothD
	''' </summary>
	Private Shared Function GenerateSignalsSmoothD(ByRef afData() As Single, ByRef afTrigger() As Single, ByVal oSignals As CSignalsBase, ByVal lStartRec As Integer, ByVal lEndRec As Integer) As Integer

		Dim lCount As Integer
		Dim lWarmupPeriod As Integer = 0

		'find first good data index
		For lCount = lStartRec To lEndRec
			' Only SmoothD is tested for Single.MinValue; the trigger array is not tested. If no
			' SmoothD value is valid, lCount ends past lEndRec and no signal is added.
			If afData(lCount) <> Single.MinValue Then
				Exit For
			End If
		Next lCount
		If lCount <= lEndRec Then
			lWarmupPeriod = lCount
			' Starting one past the first valid value keeps lCount - 1 on a valid SmoothD record.
			lCount += 1
		End If

		For lCount = lCount To lEndRec
			' Buy needs SmoothD at or below the trigger on the previous record and strictly above
			' it now, for example 0.50 against 0.60 and then 0.70 against 0.65. The signal is
			' placed at the trigger's current value.
			If afData(lCount - 1) <= afTrigger(lCount - 1) AndAlso afData(lCount) > afTrigger(lCount) Then
				Call oSignals.AddSignalToPlot(enuSignals.Buy, lCount, afTrigger(lCount), enuPCDChartZone.Indicator)
			ElseIf afData(lCount - 1) >= afTrigger(lCount - 1) AndAlso afData(lCount) < afTrigger(lCount) Then
				' Reached when SmoothD was at or above the trigger and is now strictly below it.
				' Lines that are equal on both records give neither signal.
				Call oSignals.AddSignalToPlot(enuSignals.Sell, lCount, afTrigger(lCount), enuPCDChartZone.Indicator)
			End If
		Next lCount
		'Return signal added to plot
		Return lWarmupPeriod

	End Function

End Class
