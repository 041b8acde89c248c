' Six trendline trading systems that differ only in their settings, each handing its work to the
' common GenerateTrendLineSignals routine. Each class fixes a trendline term (long, medium or
' short) and a mode flag. The TLN-B classes pass True to signal when price breaks out through the
' band. The TLN-R classes pass False to signal when price bounces back from the band.
' CreateSignals runs over the caller's record range without plotting, while CreatePlot runs over
' every record with plotting on; both go through RunSignals, which reads the single Band Width
' parameter, skips the term's warmup records and calls the generator. The warmup count is written
' twice in each class, once in WarmupPeriod and once as a literal in RunSignals, so the two must
' be changed together.
Option Strict On
Option Explicit On
Option Infer Off

Imports CallaRo
Imports PelviLix
Imports System.Drawing

''' <summary>
''' System of long long-term trendline breaks
''' </summary>

Public Class CSystemTLNBL
	Inherits CSystemBase

	''' <summary>
	''' Registers the system as a trendline system with three plot lines and one Band Width
	''' parameter. The calls below run in the same order in all six constructors.
	''' </summary>
	Public Sub New()

		Const sDescription As String = "Trendlines are formed by isolating pivot points in the data for the " & _
		"timeframe being considered.  The timeframe can be Short, Medium, or Long, making three Trendline " & _
		"Breakout systems.  The system generates buy and sell signals when price passes through the trendline " & _
		"and a given band width, breaking out of the current trend to the opposite side."

		' Colors and descriptions line up by index: 0 is the lower band, 1 the trendline and 2 the
		' upper band. The three-element arrays match the count of 3 passed to
		' InitializeDisplaySettings.
		Dim lLineColor() As Color = {Color.Green, Color.DarkGray, Color.Green}
		Dim sLineDescriptions() As String = {"Lower Band", "TrendLine", "Upper Band"}
		' Declares three elements, one per plot line, and leaves each at the enum's default value.
		Dim lLineStyles(2) As enuLineStyle

		' Every parameter array here has exactly one element, to match the count of 1 given to
		' InitializeParameters.
		Dim sParamDesc() As String = {"Band Width"}
		Dim eParamType(0) As enuParamType
		' Breakout bands default to 5.0 and are optimized from 0.1 to 10.1 in steps of 2.0. This
		' range is far wider than the reversal systems' 0.2 to 2.
		Dim fParamDef() As Single = {5.0}
		Dim fMinDef() As Single = {0.1}
		Dim fMaxDef() As Single = {10.1}
		Dim fStep() As Single = {2.0}
		Dim bCheckVal() As Boolean = {True}

		InitializeSystem(enuSystemClass.kTrendLine)
		InitializeDescription("Long Term Trend Line Breaks", "TLN-BL", sDescription)
		InitializeDisplaySettings(3, sLineDescriptions, lLineColor, lLineStyles, Nothing)
		InitializeParameters(1, sParamDesc, eParamType, fParamDef)
		' The min, max, step and check arrays follow the same single-parameter index as the
		' parameter arrays above.
		InitializeOptimization(fMinDef, fMaxDef, fStep, bCheckVal)

	End Sub

	''' <summary>
	''' All three breakout systems return the same phrase, so it does not say which term produced
	''' the signal.
	''' </summary>
	Public Overrides ReadOnly Property AdvisorText() As String
		Get
			AdvisorText = "a Trend Line Break"
		End Get
	End Property

	''' <summary>
	''' Ignores afMaxParm and returns a fixed count. RunSignals skips the same 64 records using its
	''' own literal, so the two values must stay equal.
	''' </summary>
	Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

		WarmupPeriod = 64

	End Function

	''' <summary>
	''' Signal-only run over the requested range. It passes Nothing as the plot and never uses
	''' oIndicators, because the trendline generator works from the data provider directly.
	''' </summary>
	Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

		RunSignals(lStartRec, lEndRec, oDP, oSignals, Nothing, False)

	End Sub

	''' <summary>
	''' Plot run over every record from 0 to NumRec - 1, so signals are rebuilt for the whole series
	''' whenever the chart is drawn.
	''' </summary>
	Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

		RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oPlot, True)

	End Sub

	''' <summary>
	''' Shared path for both entry points. bPlot decides whether the generator also draws the bands
	''' and trendline with the inherited line colors, styles and widths. The CType to COTDPBase
	''' throws InvalidCastException if oDP is a different CNSDPBase subclass.
	''' </summary>
	Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)

		Dim fCrossOverApproach, fWidth As Single
		Dim eTerm As enuTerm
		Dim bBreakout As Boolean

		'retrieve parameter values for the current run
		fWidth = mafParamValue(0)

		'set control values
		bBreakout = True        'signal at breakout or reversal
		' Long term combined with bBreakout = True selects breakout signals on long-term
		' trendlines.
		eTerm = enuTerm.kLong   'term for trendline
		' At least one record must remain after the 64-record warmup. With lStartRec = 0 and
		' lEndRec = 64, the test 64 > 64 is false, so the generator runs a single record, 64. With
		' lEndRec = 63 the sub exits and no signals are added.
		If lStartRec + 64 > lEndRec Then Exit Sub

		'call the long-term trendline generator for this system
		GenerateTrendLineSignals(lStartRec + 64, lEndRec, CType(oDP, COTDPBase), bBreakout, fWidth, eTerm, oSignals, oPlot, bPlot, manLineColor, manLineStyle, manLineWidth)

	End Sub

End Class

''' <summary>
''' System of Medium-term trendline breaks
''' </summary>

Public Class CSystemTLNBM
	Inherits CSystemBase

	''' <summary>
	''' Same setup as the long-term breakout system, including band width defaults and ranges; only
	''' the name and short code differ.
	''' </summary>
	Public Sub New()

		Const sDescription As String = "Trendlines are formed by isolating pivot points in the data for the " & _
		"timeframe being considered.  The timeframe can be Short, Medium, or Long, making three Trendline " & _
		"Breakout systems.  The system generates buy and sell signals when price passes through the trendline " & _
		"and a given band width, breaking out of the current trend to the opposite side."

		Dim lLineColor() As Color = {Color.Green, Color.DarkGray, Color.Green}
		Dim sLineDescriptions() As String = {"Lower Band", "TrendLine", "Upper Band"}
		Dim lLineStyles(2) As enuLineStyle

		Dim sParamDesc() As String = {"Band Width"}
		Dim eParamType(0) As enuParamType
		Dim fParamDef() As Single = {5.0}
		Dim fMinDef() As Single = {0.1}
		Dim fMaxDef() As Single = {10.1}
		Dim fStep() As Single = {2.0}
		Dim bCheckVal() As Boolean = {True}

		InitializeSystem(enuSystemClass.kTrendLine)
		InitializeDescription("Medium Term Trend Line Breaks", "TLN-BM", sDescription)
		InitializeDisplaySettings(3, sLineDescriptions, lLineColor, lLineStyles, Nothing)
		InitializeParameters(1, sParamDesc, eParamType, fParamDef)
		InitializeOptimization(fMinDef, fMaxDef, fStep, bCheckVal)

	End Sub

	Public Overrides ReadOnly Property AdvisorText() As String
		Get
			AdvisorText = "a Trend Line Break"
		End Get
	End Property

	''' <summary>
	''' Returns 32, half the long-term value. RunSignals repeats 32 as its own literal.
	''' </summary>
	Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

		WarmupPeriod = 32

	End Function

	''' <summary>
	''' Same signal-only path as the other systems: no plot, and the indicator library is not used.
	''' </summary>
	Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

		RunSignals(lStartRec, lEndRec, oDP, oSignals, Nothing, False)

	End Sub

	''' <summary>
	''' Covers the full series, with plotting enabled.
	''' </summary>
	Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

		RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oPlot, True)

	End Sub

	Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)

		Dim fCrossOverApproach, fWidth As Single
		Dim eTerm As enuTerm
		Dim bBreakout As Boolean

		'retrieve parameter values for the current run
		fWidth = mafParamValue(0)

		'set control values
		bBreakout = True        'signal at breakout or reversal
		' Medium term with breakout mode.
		eTerm = enuTerm.kMedium   'term for trendline
		' For example, with lStartRec = 100 the run needs lEndRec of at least 132, and signals can
		' start no earlier than record 132.
		If lStartRec + 32 > lEndRec Then Exit Sub

		'call the medium-term trendline generator for this system
		GenerateTrendLineSignals(lStartRec + 32, lEndRec, CType(oDP, COTDPBase), bBreakout, fWidth, eTerm, oSignals, oPlot, bPlot, manLineColor, manLineStyle, manLineWidth)

	End Sub

End Class

''' <summary>
''' System of short short-term trendline breaks
''' </summary>

Public Class CSystemTLNBS
	Inherits CSystemBase

	''' <summary>
	''' Same setup as the other breakout systems; only the name and short code differ.
	''' </summary>
	Public Sub New()

		Const sDescription As String = "Trendlines are formed by isolating pivot points in the data for the " & _
		"timeframe being considered.  The timeframe can be Short, Medium, or Long, making three Trendline " & _
		"Breakout systems.  The system generates buy and sell signals when price passes through the trendline " & _
		"and a given band width, breaking out of the current trend to the opposite side."

		Dim lLineColor() As Color = {Color.Green, Color.DarkGray, Color.Green}
		Dim sLineDescriptions() As String = {"Lower Band", "TrendLine", "Upper Band"}
		Dim lLineStyles(2) As enuLineStyle

		Dim sParamDesc() As String = {"Band Width"}
		Dim eParamType(0) As enuParamType
		Dim fParamDef() As Single = {5.0}
		Dim fMinDef() As Single = {0.1}
		Dim fMaxDef() As Single = {10.1}
		Dim fStep() As Single = {2.0}
		Dim bCheckVal() As Boolean = {True}

		InitializeSystem(enuSystemClass.kTrendLine)
		InitializeDescription("Short Term Trend Line Breaks", "TLN-BS", sDescription)
		InitializeDisplaySettings(3, sLineDescriptions, lLineColor, lLineStyles, Nothing)
		InitializeParameters(1, sParamDesc, eParamType, fParamDef)
		InitializeOptimization(fMinDef, fMaxDef, fStep, bCheckVal)

	End Sub

	Public Overrides ReadOnly Property AdvisorText() As String
		Get
			AdvisorText = "a Trend Line Break"
		End Get
	End Property

	Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

		' Sixteen warmup records, the shortest of the three terms. RunSignals repeats the value.
		WarmupPeriod = 16

	End Function

	Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

		RunSignals(lStartRec, lEndRec, oDP, oSignals, Nothing, False)

	End Sub

	Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

		' Full-series plot run, like the other systems.
		RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oPlot, True)

	End Sub

	Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)

		Dim fCrossOverApproach, fWidth As Single
		Dim eTerm As enuTerm
		Dim bBreakout As Boolean

		'retrieve parameter values for the current run
		fWidth = mafParamValue(0)

		'set control values
		bBreakout = True        'signal at breakout or reversal
		' Short term with breakout mode.
		eTerm = enuTerm.kShort   'term for trendline
		' Exits unless at least one record lies past lStartRec + 16. For example, lStartRec = 0
		' with lEndRec = 15 adds no signals.
		If lStartRec + 16 > lEndRec Then Exit Sub

		'call the short-term trendline generator for this system
		GenerateTrendLineSignals(lStartRec + 16, lEndRec, CType(oDP, COTDPBase), bBreakout, fWidth, eTerm, oSignals, oPlot, bPlot, manLineColor, manLineStyle, manLineWidth)

	End Sub

End Class

''' <summary>
''' System of long-term trendline Reversals
''' </summary>

Public Class CSystemTLNRL
	Inherits CSystemBase

	''' <summary>
	''' Reversal setup. The band defaults to 0.5 and is optimized from 0.2 to 2 in steps of 0.2,
	''' much narrower than the breakout systems' range.
	''' </summary>
	Public Sub New()

		Const sDescription As String = "Trendlines are formed by isolating pivot points in the data for the " & _
		"timeframe being considered.  The timeframe can be Short, Medium, or Long, making three Trendline " & _
		"Reversal systems.  The system generates buy and sell signals when price approaches the trendline, " & _
		"within a given band width, then bounces back to continue the trend."

		Dim lLineColor() As Color = {Color.Green, Color.DarkGray, Color.Green}
		Dim sLineDescriptions() As String = {"Lower Band", "TrendLine", "Upper Band"}
		Dim lLineStyles(2) As enuLineStyle

		Dim sParamDesc() As String = {"Band Width"}
		Dim eParamType(0) As enuParamType
		' A narrow default keeps the band close to the trendline, where the description expects
		' price to come near it and bounce.
		Dim fParamDef() As Single = {0.5}
		Dim fMinDef() As Single = {0.2}
		Dim fMaxDef() As Single = {2}
		Dim fStep() As Single = {0.2}
		Dim bCheckVal() As Boolean = {True}

		InitializeSystem(enuSystemClass.kTrendLine)
		InitializeDescription("Long Term Trend Line Reversals", "TLN-RL", sDescription)
		InitializeDisplaySettings(3, sLineDescriptions, lLineColor, lLineStyles, Nothing)
		InitializeParameters(1, sParamDesc, eParamType, fParamDef)
		InitializeOptimization(fMinDef, fMaxDef, fStep, bCheckVal)

	End Sub

	Public Overrides ReadOnly Property AdvisorText() As String
		Get
			' All three reversal systems share this phrase.
			AdvisorText = "a Trend Line Reversal"
		End Get
	End Property

	Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

		' Same 64-record warmup as the long-term breakout system, and likewise repeated in
		' RunSignals.
		WarmupPeriod = 64

	End Function

	Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

		RunSignals(lStartRec, lEndRec, oDP, oSignals, Nothing, False)

	End Sub

	Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

		' Full-series plot run.
		RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oPlot, True)

	End Sub

	Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)

		Dim fCrossOverApproach, fWidth As Single
		Dim eTerm As enuTerm
		Dim bBreakout As Boolean

		'retrieve parameter values for the current run
		fWidth = mafParamValue(0)

		'set control values
		bBreakout = False        'signal at breakout or reversal
		' Combined with bBreakout = False above, this selects reversal signals on long-term
		' trendlines.
		eTerm = enuTerm.kLong   'term for trendline
		' The guard matches WarmupPeriod: at least one record must remain after skipping 64.
		If lStartRec + 64 > lEndRec Then Exit Sub

		'call the long-term trendline generator for this system
		GenerateTrendLineSignals(lStartRec + 64, lEndRec, CType(oDP, COTDPBase), bBreakout, fWidth, eTerm, oSignals, oPlot, bPlot, manLineColor, manLineStyle, manLineWidth)

	End Sub

End Class

''' <summary>
''' System of medium-term trendline Reversals
''' </summary>

Public Class CSystemTLNRM
	Inherits CSystemBase

	''' <summary>
	''' Identical to the long-term reversal setup except that the optimization maximum is 1 rather
	''' than 2.
	''' </summary>
	Public Sub New()

		Const sDescription As String = "Trendlines are formed by isolating pivot points in the data for the " & _
		"timeframe being considered.  The timeframe can be Short, Medium, or Long, making three Trendline " & _
		"Reversal systems. The system generates buy and sell signals when price approaches the trendline, " & _
		"within a given band width, then bounces back to continue the trend."

		Dim lLineColor() As Color = {Color.Green, Color.DarkGray, Color.Green}
		Dim sLineDescriptions() As String = {"Lower Band", "TrendLine", "Upper Band"}
		Dim lLineStyles(2) As enuLineStyle

		Dim sParamDesc() As String = {"Band Width"}
		Dim eParamType(0) As enuParamType
		Dim fParamDef() As Single = {0.5}
		Dim fMinDef() As Single = {0.2}
		' Upper optimization bound of 1, so with a step of 0.2 the band stays between 0.2 and 1.
		Dim fMaxDef() As Single = {1}
		Dim fStep() As Single = {0.2}
		Dim bCheckVal() As Boolean = {True}

		InitializeSystem(enuSystemClass.kTrendLine)
		InitializeDescription("Medium Term Trend Line Reversals", "TLN-RM", sDescription)
		InitializeDisplaySettings(3, sLineDescriptions, lLineColor, lLineStyles, Nothing)
		InitializeParameters(1, sParamDesc, eParamType, fParamDef)
		InitializeOptimization(fMinDef, fMaxDef, fStep, bCheckVal)

	End Sub

	Public Overrides ReadOnly Property AdvisorText() As String
		Get
			AdvisorText = "a Trend Line Reversal"
		End Get
	End Property

	Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

		' Returns 32, which RunSignals repeats as its literal.
		WarmupPeriod = 32

	End Function

	Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

		RunSignals(lStartRec, lEndRec, oDP, oSignals, Nothing, False)

	End Sub

	Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

		RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oPlot, True)

	End Sub

	Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)

		Dim fCrossOverApproach, fWidth As Single
		Dim eTerm As enuTerm
		Dim bBreakout As Boolean

		'retrieve parameter values for the current run
		fWidth = mafParamValue(0)

		'set control values
		bBreakout = False        'signal at breakout or reversal
		' Medium term with reversal mode.
		eTerm = enuTerm.kMedium   'term for trendline
		' For example, lStartRec = 10 needs lEndRec of at least 42.
		If lStartRec + 32 > lEndRec Then Exit Sub

		'call the medium-term trendline generator for this system
		GenerateTrendLineSignals(lStartRec + 32, lEndRec, CType(oDP, COTDPBase), bBreakout, fWidth, eTerm, oSignals, oPlot, bPlot, manLineColor, manLineStyle, manLineWidth)

	End Sub

End Class

''' <summary>
''' System of short-term trendline Reversals
''' </summary>

Public Class CSystemTLNRS
	Inherits CSystemBase

	''' <summary>
	''' Same as the medium-term reversal system, including the band range of 0.2 to 1; only the name
	''' and short code differ.
	''' </summary>
	Public Sub New()

		Const sDescription As String = "Trendlines are formed by isolating pivot points in the data for the " & _
		"timeframe being considered.  The timeframe can be Short, Medium, or Long, making three Trendline " & _
		"Reversal systems.  The system generates buy and sell signals when price approaches the trendline, " & _
		"within a given band width, then bounces back to continue the trend."

		Dim lLineColor() As Color = {Color.Green, Color.DarkGray, Color.Green}
		Dim sLineDescriptions() As String = {"Lower Band", "TrendLine", "Upper Band"}
		Dim lLineStyles(2) As enuLineStyle

		Dim sParamDesc() As String = {"Band Width"}
		Dim eParamType(0) As enuParamType
		Dim fParamDef() As Single = {0.5}
		Dim fMinDef() As Single = {0.2}
		Dim fMaxDef() As Single = {1}
		Dim fStep() As Single = {0.2}
		Dim bCheckVal() As Boolean = {True}

		InitializeSystem(enuSystemClass.kTrendLine)
		InitializeDescription("Short Term Trend Line Reversals", "TLN-RS", sDescription)
		InitializeDisplaySettings(3, sLineDescriptions, lLineColor, lLineStyles, Nothing)
		InitializeParameters(1, sParamDesc, eParamType, fParamDef)
		InitializeOptimization(fMinDef, fMaxDef, fStep, bCheckVal)

	End Sub

	Public Overrides ReadOnly Property AdvisorText() As String
		Get
			AdvisorText = "a Trend Line Reversal"
		End Get
	End Property

	Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

		' Sixteen warmup records, matched by the literal in RunSignals.
		WarmupPeriod = 16

	End Function

	Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

		RunSignals(lStartRec, lEndRec, oDP, oSignals, Nothing, False)

	End Sub

	Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

		' Full-series plot run.
		RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oPlot, True)

	End Sub

	Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)

		Dim fCrossOverApproach, fWidth As Single
		Dim eTerm As enuTerm
		Dim bBreakout As Boolean

		'retrieve parameter values for the current run
		fWidth = mafParamValue(0)

		'set control values
		bBreakout = False        'signal at breakout or reversal
		' Short term with reversal mode.
		eTerm = enuTerm.kShort   'term for trendline
		' Exits unless at least one record lies past lStartRec + 16. Signals start at lStartRec +
		' 16.
		If lStartRec + 16 > lEndRec Then Exit Sub

		'call the short-term trendline generator for this system
		GenerateTrendLineSignals(lStartRec + 16, lEndRec, CType(oDP, COTDPBase), bBreakout, fWidth, eTerm, oSignals, oPlot, bPlot, manLineColor, manLineStyle, manLineWidth)

	End Sub

End Class
