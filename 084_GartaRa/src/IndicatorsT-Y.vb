' Defines chart indicators built on CIndicatorBase: a linear-regression line, a regression moving
' average, a regression slope and its histogram, lowest low, low price, MACD and MACD histogram, a
' moving-average crossover count, and four market-breadth variants built on CMarketBreadthBase.
' Each constructor registers names, colours, styles, parameter defaults, display ranges and
' optimisation settings with the base class. ValidParameters checks the parameter values. Plot and
' GetEntryFilterData pass a start index of 0, the bar count and a price array from the CNSDPBase
' source to a CIndicatorLibBase routine; that routine fills an output array through ByRef and
' reports success. Plot draws the result, while GetEntryFilterData hands it back as long and short
' filter arrays. Several classes route both paths through one private PlotIndicator, where a
' Nothing plot argument and a False bShouldPlot flag skip the drawing.
Imports System.Drawing
Imports CallaRo
Imports PelviLix
Public NotInheritable Class CLinearRegressionLine
	Inherits CIndicatorBase



#Region "Constructors etc.."
	''' <summary>
	''' Each one-element array lines up by index with the single line or the single Periods
	''' parameter; anDefaultLineStyle(0) is only dimensioned, so it holds the enum's zero value.
	''' </summary>
	Public Sub New()
		MyBase.New()

		Const ksNAME As String = "Linear Regression Line"

		Dim asLineName() As String = New String() {"Indicator"}
		Dim anLineColor() As Color = New Color() {Color.Orange}
		Dim anDefaultLineStyle(0) As enuLineStyle
		Dim anDefaultLineWidth() As Short = New Short() {1S}

		Dim sParamName() As String = New String() {"Periods"}
		Dim nParamType() As enuParamType = New enuParamType() {enuParamType.Def}
		Dim afDefault() As Single = New Single() {14}

		Dim afMin() As Single = New Single() {2}
		Dim afMax() As Single = New Single() {100}
		Dim afStep() As Single = New Single() {2}
		Dim afPSODefault() As Single = New Single() {22}
		Dim afGAStep() As Single = New Single() {1}
		Dim abIsUsedGA() As Boolean = New Boolean() {True}

		MyBase.InitializeIndicator(enuIndicatorType.Price)
		MyBase.InitializeDescription(ksNAME, "LNREG_LINE", ksNAME)
		MyBase.InitializeDisplaySettings(1, asLineName, anLineColor, anDefaultLineStyle, anDefaultLineWidth)
		' Passing sParamName.Length as the count keeps the parameter count tied to the name array.
		MyBase.InitializeParameters(sParamName.Length, sParamName, nParamType, afDefault)
		MyBase.InitializeParameterDisplaySettings(afMin, afMax)
		MyBase.InitializeOptimization(afStep, afPSODefault, afGAStep, abIsUsedGA)
	End Sub
#End Region

#Region "CIndicatorBase Implementation"

	''' <summary>
	''' Accepts a Periods value of 2 or more, matching the displayed minimum, since a regression
	''' needs at least two points. The unrounded Single is compared: 2 passes and 1.9 fails, even
	''' though CInt would later round 1.9 to 2.
	''' </summary>
	Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
		If MyBase.ParameterValue(0) >= 2 Then
			Return True
		Else
			sErrorDescription = "Periods cannot be less than two."
			Return False
		End If
	End Function

	Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
		' Nothing is passed for the ByRef output, so the computed array stays local to
		' PlotIndicator once drawing is done.
		PlotIndicator(oDP, Nothing, oIndicators, oPlot, True)
	End Sub

	''' <summary>
	''' Always returns False and leaves the ByRef arrays untouched, so this indicator supplies no
	''' entry-filter data.
	''' </summary>
	Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
		Return False
	End Function

	Private Function PlotIndicator(ByVal oDP As CNSDPBase, ByRef afIndicator() As Single, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bShouldPlot As Boolean) As Boolean
		' With two bars or fewer the library is never called and False is returned, so nothing is
		' drawn.
		If oDP.NumRec <= 2 Then Return False

		' CInt rounds the Single to the nearest integer and sends halves to the even value, e.g.
		' 14.5 becomes 14 and 15.5 becomes 16.
		Dim nPeriods As Integer = CInt(MyBase.ParameterValue(0))
		Dim bSucceeded As Boolean

		' Closing prices over bars 0 to NumRec go in; afIndicator is filled through ByRef, and the
		' Boolean result alone decides whether anything is drawn.
		bSucceeded = oIndicators.indLinearRegressionLine(0, oDP.NumRec, oDP.ArrClose(), nPeriods, afIndicator)

		If bSucceeded And bShouldPlot Then
			' The result array serves as its own lower and upper bound, so the vertical scale is
			' fitted to the regression values alone.
			oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afIndicator, MyBase.manLineColor(0), MyBase.manLineStyle(0), MyBase.manLineWidth(0), afIndicator, afIndicator)
			oPlot.PlotFullScaleAuto(afIndicator, afIndicator)
		End If

		Return bSucceeded
	End Function


	''' <summary>
	''' This property and the two below return False, so timeframe, market-vision and heatmap modes
	''' are not offered for this indicator.
	''' </summary>
	Public Overrides ReadOnly Property SupportsTimeframe() As Boolean
		Get
			Return False
		End Get
	End Property

	Public Overrides ReadOnly Property SupportsMarketVision() As Boolean
		Get
			Return False
		End Get
	End Property

	Public Overrides ReadOnly Property SupportsHeatmap() As Boolean
		Get
			Return False
		End Get
	End Property

#End Region

End Class


Public NotInheritable Class CLinearRegressionMA
	Inherits CIndicatorBase



	''' <summary>
	''' These constants give the positions of the two parameters in mafParamValue; ValidParameters
	''' and PlotIndicator index through them rather than through literals.
	''' </summary>
	Private Const mnPARAM_LR_PERIODS As Integer = 0
	Private Const mnPARAM_MOVING_AVERAGE_PERIODS As Integer = 1

#Region "CIndicatorBase Implementation"

	''' <summary>
	''' Defaults are 10 regression periods and 14 averaging periods, with display ranges of 2–100
	''' and 1–100 and an optimisation span of 3–22 in steps of 4 for both. No line-width array is
	''' passed to the display settings.
	''' </summary>
	Public Sub New()
		MyBase.New()
		Dim sName As String = "Linear Regresion Moving Average"

		Dim asLineName() As String = New String() {"Indicator"}
		Dim anLineColor() As Color = New Color() {Color.Orange}
		Dim anDefaultLineStyle(0) As enuLineStyle

		Dim sParamName() As String = New String() {"Regression Periods", "Moving Average Periods"}
		Dim nParamType() As enuParamType = New enuParamType() {enuParamType.Def, enuParamType.Def}
		Dim afDefault() As Single = New Single() {10, 14}
		Dim afGAMin() As Single = New Single() {3, 3}
		Dim afGAMax() As Single = New Single() {22, 22}
		Dim afGAStep() As Single = New Single() {4, 4}
		Dim abIsUsedGA() As Boolean = New Boolean() {True, True}
		Dim afMin() As Single = New Single() {2, 1}
		Dim afMax() As Single = New Single() {100, 100}

		InitializeIndicator(enuIndicatorType.Price)
		MyBase.InitializeDescription(sName, "LNREG_MA", "")
		MyBase.InitializeDisplaySettings(1, asLineName, anLineColor, anDefaultLineStyle)

		MyBase.InitializeParameters(sParamName.Length, sParamName, nParamType, afDefault)
		MyBase.InitializeParameterDisplaySettings(afMin, afMax)

		MyBase.InitializeOptimization(afGAMin, afGAMax, afGAStep, abIsUsedGA)
	End Sub

	Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
		' The checks run in order and the first failure sets the message. That branch has no
		' Return, so control reaches End Function and VB returns Boolean's default, False. For
		' example, (10, 0) fails on the average, and (1, 0) reports only the regression message.
		If Me.mafParamValue(CLinearRegressionMA.mnPARAM_LR_PERIODS) < 2 Then
			sErrorDescription = "Linear Regression Periods must be greater than 1."
		ElseIf Me.mafParamValue(CLinearRegressionMA.mnPARAM_MOVING_AVERAGE_PERIODS) < 1 Then
			sErrorDescription = "Moving Average Periods must be greater than 0."
		Else
			Return True
		End If
	End Function

	Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
		PlotIndicator(oDP, Nothing, oIndicators, oPlot, True)
	End Sub

	Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
		' This is set before the computation, so it is False even when the call fails.
		bSeperateArrays = False
		If (Not PlotIndicator(oDP, afLongIndicator, oIndicators, Nothing, False)) Then Return False

		' Arrays are reference types, so this gives both sides the same instance rather than a
		' copy; changing one changes the other.
		afShortIndicator = afLongIndicator
		Return True
	End Function

#End Region

	Private Function PlotIndicator(ByVal oDP As CNSDPBase, ByRef afIndicator() As Single, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bShouldPlot As Boolean) As Boolean
		' Both periods are rounded with CInt and passed with the closing prices over all NumRec
		' bars. Unlike CLinearRegressionLine, no bar-count guard runs first, so short data is
		' judged only by the library's return value.
		Dim bSuccessful As Boolean = oIndicators.indLinearRegressionMovingAverage(0, oDP.NumRec, oDP.ArrClose(), CInt(mafParamValue(CLinearRegressionMA.mnPARAM_LR_PERIODS)), CInt(mafParamValue(CLinearRegressionMA.mnPARAM_MOVING_AVERAGE_PERIODS)), afIndicator)

		If bSuccessful And bShouldPlot Then
			' The line is drawn with PlotPriceIndicator and no separate scale call, so it sits
			' with the price series.
			oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afIndicator, MyBase.manLineColor(0), MyBase.manLineStyle(0), MyBase.manLineWidth(0))
		End If
		Return bSuccessful
	End Function
End Class


Public Class CLinearRegressionSlope
	Inherits CallaRo.CIndicatorBase


#Region "CIndicatorBase Implementation"


	''' <summary>
	''' Shares CLinearRegressionLine's parameter setup (Periods of 2–100, default 14) but draws in
	''' green.
	''' </summary>
	Public Sub New()
		MyBase.New()

		Const ksNAME As String = "Linear Regression Slope"

		Dim asLineName() As String = New String() {"Indicator"}
		Dim anLineColor() As Color = New Color() {Color.Green}
		Dim anDefaultLineStyle(0) As enuLineStyle
		Dim anDefaultLineWidth() As Short = New Short() {1S}

		Dim sParamName() As String = New String() {"Periods"}
		Dim nParamType() As enuParamType = New enuParamType() {enuParamType.Def}
		Dim afDefault() As Single = New Single() {14}

		Dim afMin() As Single = New Single() {2}
		Dim afMax() As Single = New Single() {100}
		Dim afStep() As Single = New Single() {2}
		Dim afPSODefault() As Single = New Single() {22}
		Dim afGAStep() As Single = New Single() {1}
		Dim abIsUsedGA() As Boolean = New Boolean() {True}

		MyBase.InitializeIndicator(enuIndicatorType.Price)
		MyBase.InitializeDescription(ksNAME, "LNREG_SLOPE", ksNAME)
		MyBase.InitializeDisplaySettings(1, asLineName, anLineColor, anDefaultLineStyle, anDefaultLineWidth)
		MyBase.InitializeParameters(sParamName.Length, sParamName, nParamType, afDefault)
		MyBase.InitializeParameterDisplaySettings(afMin, afMax)
		MyBase.InitializeOptimization(afStep, afPSODefault, afGAStep, abIsUsedGA)
	End Sub

	''' <summary>
	''' The rule is the same as CLinearRegressionLine's: a Periods value below 2 is rejected before
	''' rounding.
	''' </summary>
	Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
		If MyBase.ParameterValue(0) >= 2 Then
			Return True
		Else
			sErrorDescription = "Periods cannot be less than two."
			Return False
		End If
	End Function

	Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
		Dim nPeriods As Integer = CInt(MyBase.ParameterValue(0))
		Dim afLineStrength(), afSlope() As Single

		With oDP
			' This call takes the period before the price array, unlike the other regression
			' routines here. It fills both a slope array and a line-strength array, and only the
			' slope is drawn, with the slope itself as both scale bounds.
			If (oIndicators.indLinearRegressionSlope(0, .NumRec, nPeriods, .ArrClose(), afSlope, afLineStrength)) Then
				oPlot.PlotFullIndicator(0, .NumRec - 1, afSlope, MyBase.manLineColor(0), MyBase.LineStyle(0), MyBase.LineWidth(0), afSlope, afSlope)
				oPlot.PlotFullScaleAuto(afSlope, afSlope)
			End If
		End With

	End Sub

	Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
		Dim nPeriods As Integer = CInt(MyBase.ParameterValue(0))
		Dim afLineStrength(), afSlope() As Single
		Dim bSucceeded As Boolean

		With oDP
			bSucceeded = oIndicators.indLinearRegressionSlope(0, .NumRec, nPeriods, .ArrClose(), afSlope, afLineStrength)
		End With

		' Each side gets its own Clone, so the long and short arrays are independent even though
		' bSeperateArrays reports False. On failure both ByRef arrays keep whatever the caller
		' passed in.
		If bSucceeded Then afLongIndicator = CType(afSlope.Clone(), Single())
		If bSucceeded Then afShortIndicator = CType(afSlope.Clone(), Single())
		bSeperateArrays = False

		Return bSucceeded
	End Function

#End Region


End Class

Public NotInheritable Class CLinearRegressionSlopeHist
	Inherits CIndicatorBase



	''' <summary>
	''' These constants give the positions of the regression period and the two averaging periods in
	''' mafParamValue.
	''' </summary>
	Private Const mnPARAM_LR_PERIODS As Integer = 0
	Private Const mnPARAM_MA_PERIODS1 As Integer = 1
	Private Const mnPARAM_MA_PERIODS2 As Integer = 2

	' The regression curve over 14 periods (as its siblings' 14), then an exponential average over
	' 12 periods less that average's own over 26, the periods of MACD whose input this is
	Public Sub New()
		MyBase.New()

		Dim sParamName() As String = New String() {"Linear Regression Periods", "Moving Average Periods 1", "Moving Average Periods 2"}
		Dim nParamType() As enuParamType = New enuParamType() {enuParamType.Def, enuParamType.Def, enuParamType.Def}

		' The indicator is registered as Technical rather than Price, and this constructor makes
		' no InitializeOptimization call.
		MyBase.InitializeIndicator(enuIndicatorType.Technical)
		MyBase.InitializeDescription("Linear Regression Slope Histogram", "LNREG_HIST", "")
		MyBase.InitializeDisplaySettings(1, New String() {"Histogram"}, New Color() {Color.Green})
		MyBase.InitializeParameters(sParamName.Length, sParamName, nParamType, New Single() {14, 12, 26})
		' The displayed minimums of 2, 1 and 2 match the lower bounds that ValidParameters
		' enforces; every maximum is 100.
		MyBase.InitializeParameterDisplaySettings(New Single() {2, 1, 2}, New Single() {100, 100, 100})
	End Sub


#Region "CIndicatorBase Implementation"

	Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
		' A failed check sets the message and falls through to End Function, giving False. For
		' example, (14, 12, 1) fails on the third check, because the second average needs at least
		' 2 while the first needs only 1.
		If Me.mafParamValue(CLinearRegressionSlopeHist.mnPARAM_LR_PERIODS) < 2 Then
			sErrorDescription = "Linear Regression Periods must be greater than one."
		ElseIf Me.mafParamValue(CLinearRegressionSlopeHist.mnPARAM_MA_PERIODS1) < 1 Then
			sErrorDescription = "Moving Average Periods 1 must be greater than 0."
		ElseIf Me.mafParamValue(CLinearRegressionSlopeHist.mnPARAM_MA_PERIODS2) < 2 Then
			sErrorDescription = "Moving Average Periods 2 must be greater than 1."
		Else
			Return True
		End If
	End Function

	Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
		PlotIndicator(oDP, Nothing, oIndicators, oPlot, True)
	End Sub

	Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
		bSeperateArrays = False
		' Nothing as the plot object and False as the flag make PlotIndicator compute without
		' drawing; on success the filled array is shared by both sides.
		If (Not PlotIndicator(oDP, afLongIndicator, oIndicators, Nothing, False)) Then Return False

		afShortIndicator = afLongIndicator
		Return True
	End Function


	Private Function PlotIndicator(ByVal oDP As CNSDPBase, ByRef afIndicator() As Single, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bShouldPlot As Boolean) As Boolean
		' All three periods are rounded with CInt and passed to one library call that returns the
		' finished series.
		Dim bSuccessful As Boolean = oIndicators.indLinearRegressionSlopeHistogram(0, oDP.NumRec, oDP.ArrClose(), CInt(mafParamValue(CLinearRegressionSlopeHist.mnPARAM_LR_PERIODS)), CInt(mafParamValue(CLinearRegressionSlopeHist.mnPARAM_MA_PERIODS1)), CInt(mafParamValue(CLinearRegressionSlopeHist.mnPARAM_MA_PERIODS2)), afIndicator)
		Dim afHistogramBottom() As Single

		If bSuccessful And bShouldPlot Then
			' ReDim gives NumRec zero-valued elements, so each bar runs from zero to its value.
			' The same zero array is the lower input to the scale, so the baseline is always part
			' of the fitted range.
			ReDim afHistogramBottom(oDP.NumRec - 1)
			oPlot.PlotFullHistogram(0, oDP.NumRec - 1, 0, afIndicator, Me.manLineColor(0), Me.manLineStyle(0), Me.manLineWidth(0), afHistogramBottom, afIndicator)
			oPlot.PlotFullScaleAuto(afHistogramBottom, afIndicator)
		End If

		Return bSuccessful
	End Function

#End Region

End Class


Public NotInheritable Class CLowestLow
	Inherits CIndicatorBase


	''' <summary>
	''' There is one parameter, the lookback in bars, defaulting to 5. Users may set 1–100, while
	''' the optimiser spans 3–7 in steps of 1.
	''' </summary>
	Public Sub New()
		MyBase.New()

		Dim asLineName() As String = New String() {"Indicator"}
		Dim anLineColor() As Color = New Color() {Color.DarkRed}
		Dim anDefaultLineStyle(0) As enuLineStyle

		Dim sParamName() As String = New String() {"Periods Back"}
		Dim nParamType() As enuParamType = New enuParamType() {enuParamType.Def}
		Dim afDefault() As Single = New Single() {5}
		Dim afGAMin() As Single = New Single() {3}
		Dim afGAMax() As Single = New Single() {7}
		Dim afGAStep() As Single = New Single() {1}
		Dim abIsUsedGA() As Boolean = New Boolean() {True}
		Dim afMin() As Single = New Single() {1}
		Dim afMax() As Single = New Single() {100}

		InitializeIndicator(enuIndicatorType.Price)
		MyBase.InitializeDescription("Lowest Low Price", "LLV", "")
		MyBase.InitializeDisplaySettings(1, asLineName, anLineColor, anDefaultLineStyle)

		MyBase.InitializeParameters(sParamName.Length, sParamName, nParamType, afDefault)
		MyBase.InitializeParameterDisplaySettings(afMin, afMax)

		MyBase.InitializeOptimization(afGAMin, afGAMax, afGAStep, abIsUsedGA)
	End Sub

	Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
		Dim afIndicator() As Single

		With oDP
			' This reads the low series rather than closes, and draws the result over the price
			' chart only when the library reports success.
			If (oIndicators.indLowestLow(0, .NumRec, .ArrLow(), CInt(mafParamValue(0)), afIndicator)) Then
				oPlot.PlotPriceIndicator(0, .NumRec - 1, afIndicator, MyBase.manLineColor(0), MyBase.manLineStyle(0), MyBase.manLineWidth(0))
			End If
		End With
	End Sub

	Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
		' The unrounded Single is checked: 0.6 passes here, and CInt later turns it into 1.
		If mafParamValue(0) < 1 Then
			sErrorDescription = "Number of periods needs to be at least 1."
			Return False
		Else
			Return True
		End If
	End Function

	Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
		Dim bSuccessful As Boolean
		With oDP
			bSuccessful = (oIndicators.indLowestLow(0, .NumRec, .ArrLow(), CInt(mafParamValue(0)), afLongIndicator))
		End With

		' A Clone gives the short side its own copy; bSeperateArrays is False whether or not the
		' call succeeded.
		If bSuccessful Then afShortIndicator = CType(afLongIndicator.Clone, Single())
		bSeperateArrays = False
		Return bSuccessful
	End Function
End Class

Public NotInheritable Class CLowPrice
	Inherits CIndicatorBase

	''' <summary>
	''' No parameters are registered, because the indicator is the raw low series.
	''' </summary>
	Public Sub New()
		MyBase.New()

		Dim asLineName() As String = New String() {"Indicator"}
		Dim anLineColor() As Color = New Color() {Color.Blue}

		MyBase.InitializeIndicator(enuIndicatorType.Price)
		MyBase.InitializeDescription("Low Price", "LOW", "")
		MyBase.InitializeDisplaySettings(1, asLineName, anLineColor)
	End Sub

	Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
		With oDP
			' No library routine runs; the low array from the data source is drawn directly over
			' bars 0 to NumRec - 1.
			oPlot.PlotPriceIndicator(0, .NumRec - 1, oDP.ArrLow(), MyBase.manLineColor(0), MyBase.manLineStyle(0), MyBase.manLineWidth(0))
		End With
	End Sub

	Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
		Return True
	End Function

	''' <summary>
	''' Always returns True, filling both sides from ArrLow without any computation.
	''' </summary>
	Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
		With oDP
			afLongIndicator = oDP.ArrLow()
			afShortIndicator = oDP.ArrLow()
			bSeperateArrays = False

			Return True
		End With
	End Function
End Class


Public NotInheritable Class CMACD
	Inherits CIndicatorBase

	''' <summary>
	''' Two lines are set up, a solid MACD line and a dotted trigger. Short and long default to 12
	''' and 26, with optimisation spans of 4–20 and 18–34 in steps of 4.
	''' </summary>
	Public Sub New()
		MyBase.New()

		Dim asLineName() As String = New String() {"Indicator", "Trigger"}
		Dim anLineColor() As Color = New Color() {Color.Green, Color.Red}
		Dim anDefaultLineStyle() As enuLineStyle = New enuLineStyle() {enuLineStyle.Solid, enuLineStyle.Dot}

		Dim sParamName() As String = New String() {"Short Periods", "Long Periods"}
		Dim nParamType() As enuParamType = New enuParamType() {enuParamType.Def, enuParamType.Def}
		Dim afDefault() As Single = New Single() {12, 26}
		Dim afGAMin() As Single = New Single() {4, 18}
		Dim afGAMax() As Single = New Single() {20, 34}
		Dim afGAStep() As Single = New Single() {4, 4}
		Dim abIsUsedGA() As Boolean = New Boolean() {True, True}
		Dim afMin() As Single = New Single() {1, 1}
		Dim afMax() As Single = New Single() {300, 300}

		MyBase.InitializeIndicator(enuIndicatorType.Technical)
		MyBase.InitializeDescription("MACD", "MACD", "")
		MyBase.InitializeDisplaySettings(2, asLineName, anLineColor, anDefaultLineStyle)
		MyBase.InitializeParameters(sParamName.Length, sParamName, nParamType, afDefault)
		MyBase.InitializeParameterDisplaySettings(afMin, afMax)
		MyBase.InitializeOptimization(afGAMin, afGAMax, afGAStep, abIsUsedGA)
	End Sub

	Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
		Dim afIndicator(), afTrigger() As Single
		Dim afMinIndicator(), afMaxIndicator() As Single

		With oDP
			If (oIndicators.indMACD(0, .NumRec, .ArrClose(), CInt(mafParamValue(0)), CInt(mafParamValue(1)), afIndicator)) Then
				' The trigger is an exponential average of the MACD values over a fixed 9 periods
				' and is not a user parameter. If either call fails, nothing is drawn.
				If (oIndicators.indExpMovAvg(0, oDP.NumRec, afIndicator, 9, afTrigger)) Then
					' The bounds come from MACD and trigger together, and both lines and the scale
					' use them, so the two lines share one vertical axis.
					afMinIndicator = oIndicators.indMinArray(0, oDP.NumRec, afIndicator, afTrigger)
					afMaxIndicator = oIndicators.indMaxArray(0, oDP.NumRec, afIndicator, afTrigger)

					oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afIndicator, MyBase.manLineColor(0), MyBase.manLineStyle(0), MyBase.manLineWidth(0), afMinIndicator, afMaxIndicator)
					oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afTrigger, MyBase.manLineColor(1), MyBase.manLineStyle(1), MyBase.manLineWidth(1), afMinIndicator, afMaxIndicator)
					oPlot.PlotFullScaleAuto(afMinIndicator, afMaxIndicator)
				End If
			End If
		End With
	End Sub

	Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
		' Each period must be at least 1, and Short must be strictly below Long: (12, 26) passes,
		' while (26, 26) and (30, 26) fail on the last check. A failing branch only sets the
		' message, and the function returns False at End Function.
		If (Me.mafParamValue(0) < 1) Then
			sErrorDescription = "Short Periods cannot be less than one (1)."
		ElseIf (Me.mafParamValue(1) < 1) Then
			sErrorDescription = "Long Periods cannot be less than one (1)."
		ElseIf (Me.mafParamValue(0) >= Me.mafParamValue(1)) Then
			sErrorDescription = "Short Periods cannot equal or be greater than Long Periods."
		Else
			Return True
		End If
	End Function

	''' <summary>
	''' Only the MACD line is returned, without the trigger, and both sides refer to the same array
	''' instance.
	''' </summary>
	Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
		Dim bSuccessful As Boolean

		With oDP
			bSuccessful = (oIndicators.indMACD(0, .NumRec, .ArrClose(), CInt(mafParamValue(0)), CInt(mafParamValue(1)), afLongIndicator))
		End With

		If (bSuccessful) Then
			afShortIndicator = afLongIndicator
		End If
		bSeperateArrays = False

		Return bSuccessful
	End Function
End Class

Public NotInheritable Class CMACDHistogram
	Inherits CIndicatorBase

	' The standard MACD periods: 12, 26 and a trigger line over 9
	Public Sub New()
		MyBase.New()

		Dim sParamName() As String = New String() {"Short Periods", "Long Periods", "Trigger Line Periods"}
		Dim nParamType() As enuParamType = New enuParamType() {enuParamType.Def, enuParamType.Def, enuParamType.Def}

		MyBase.InitializeIndicator(enuIndicatorType.Technical)
		MyBase.InitializeDescription("MACD Histogram", "MACD_HIST", "")
		MyBase.InitializeDisplaySettings(1, New String() {"Histogram"}, New Color() {Color.Green})
		MyBase.InitializeParameters(sParamName.Length, sParamName, nParamType, New Single() {12, 26, 9})
		' The display ranges allow 2–300 for both averages and 2–100 for the trigger. The
		' optimisation arrays, in the same order as CMACD's, span 4–20 and 18–34 in steps of 4,
		' and 5–13 in steps of 2 for the trigger.
		MyBase.InitializeParameterDisplaySettings(New Single() {2, 2, 2}, New Single() {300, 300, 100})
		MyBase.InitializeOptimization(New Single() {4, 18, 5}, New Single() {20, 34, 13}, New Single() {4, 4, 2}, New Boolean() {True, True, True})
	End Sub


#Region "CIndicatorBase Implementation"

	Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
		Dim afIndicator() As Single
		Dim afHistogramBottom() As Single

		With oDP
			' One library call takes all three periods and returns a single series. It is drawn as
			' bars from a zero-filled baseline of NumRec elements, and that baseline is also the
			' lower scale input.
			If (oIndicators.indMACDHistogram(0, .NumRec, .ArrClose(), CInt(mafParamValue(0)), CInt(mafParamValue(1)), CInt(mafParamValue(2)), afIndicator)) Then
				ReDim afHistogramBottom(.NumRec - 1)
				oPlot.PlotFullHistogram(0, .NumRec - 1, 0, afIndicator, Me.manLineColor(0), Me.manLineStyle(0), Me.manLineWidth(0), afHistogramBottom, afIndicator)
				oPlot.PlotFullScaleAuto(afHistogramBottom, afIndicator)
			End If
		End With
	End Sub

	Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
		' Every period must be at least 2, and Short must be below Long. The first failure wins:
		' (12, 26, 1) reports the trigger message and (26, 12, 9) the ordering one.
		If (Me.mafParamValue(0) < 2) Then
			sErrorDescription = "Short Periods cannot be less than two (2)."
		ElseIf (Me.mafParamValue(1) < 2) Then
			sErrorDescription = "Long Periods cannot be less than two (2)."
		ElseIf (Me.mafParamValue(2) < 2) Then
			sErrorDescription = "Trigger Line Periods cannot be less than two (2)."
		ElseIf (Me.mafParamValue(0) >= Me.mafParamValue(1)) Then
			sErrorDescription = "Short Periods cannot equal or be greater than Long Periods."
		Else
			Return True
		End If
	End Function

	''' <summary>
	''' Both sides share the histogram array instance; bSeperateArrays is False even when the
	''' library call fails.
	''' </summary>
	Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
		Dim bSuccessful As Boolean
		With oDP
			bSuccessful = oIndicators.indMACDHistogram(0, .NumRec, .ArrClose(), CInt(mafParamValue(0)), CInt(mafParamValue(1)), CInt(mafParamValue(2)), afLongIndicator)
		End With

		If bSuccessful Then
			afShortIndicator = afLongIndicator
		End If
		bSeperateArrays = False

		Return bSuccessful
	End Function

#End Region

End Class

Public NotInheritable Class CMACrossoverCount
	Inherits CIndicatorBase


#Region "CIndicatorBase Implementation"

	Public Sub New()
		MyBase.New()
		Const ksNAME As String = "Moving Average Crossover Count"

		Dim asLineName() As String = New String() {"Indicator"}
		Dim anLineColor() As Color = New Color() {Color.Green}
		Dim anDefaultLineStyle(0) As enuLineStyle
		Dim anDefaultLineWidth() As Short = New Short() {1S}

		Dim sParamName() As String = New String() {"Periods", "Lookback"}
		' Lookback is registered with the Int parameter type, while Periods uses Def.
		Dim nParamType() As enuParamType = New enuParamType() {enuParamType.Def, enuParamType.Int}
		Dim afDefault() As Single = New Single() {14, 100}
		Dim afMin() As Single = New Single() {2, 2}
		Dim afMax() As Single = New Single() {100, 250}
		Dim afStep() As Single = New Single() {2, 2}
		Dim afPSODefault() As Single = New Single() {50, 150}
		Dim afGAStep() As Single = New Single() {5, 10}
		' New Boolean(1) {} creates two elements that are both False, so neither parameter is
		' marked for the genetic optimiser, although step and PSO defaults are still registered.
		Dim abIsUsedGA() As Boolean = New Boolean(1) {}

		MyBase.InitializeIndicator(enuIndicatorType.Rank)
		MyBase.InitializeDescription("MACrossoverCount", "MACrossoverCount", ksNAME)
		MyBase.InitializeDisplaySettings(1, asLineName, anLineColor, anDefaultLineStyle, anDefaultLineWidth)
		MyBase.InitializeParameters(sParamName.Length, sParamName, nParamType, afDefault)
		MyBase.InitializeParameterDisplaySettings(afMin, afMax)
		MyBase.InitializeOptimization(afStep, afPSODefault, afGAStep, abIsUsedGA)
	End Sub

	Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
		' Both parameters must be at least 2. When both are too small, only the Periods message is
		' reported, because Periods is checked first.
		If (MyBase.ParameterValue(0) >= 2) And (MyBase.ParameterValue(1) >= 2) Then
			Return True
		Else
			If (MyBase.ParameterValue(0) < 2) Then
				sErrorDescription = "Periods cannot be less than two."
			Else
				sErrorDescription = "Lookback cannot be less than two."
			End If
			Return False
		End If
	End Function

	Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
		Dim bSuccessful As Boolean
		Dim afIndicator() As Single

		bSuccessful = oIndicators.indMACrossOverCount(0, oDP.NumRec, oDP.ArrClose, CInt(mafParamValue(0)), CInt(mafParamValue(1)), afIndicator)

		If Not bSuccessful Then Return
		' Drawing starts at bar index Periods rather than 0: with the default 14, bars 0 to 13 are
		' not drawn.
		oPlot.PlotFullIndicator(CInt(MyBase.ParameterValue(0)), oDP.NumRec - 1, afIndicator, MyBase.manLineColor(0), MyBase.LineStyle(0), MyBase.LineWidth(0), afIndicator, afIndicator)

		oPlot.PlotFullScaleAuto(afIndicator, afIndicator)

		' A VB array bound is the upper index, so this holds NumRec + 1 slots. The loop fills 0 to
		' NumRec - 1 with 100, and only that span is drawn, as a flat gray reference line from the
		' same start bar, bounded by the indicator's own values.
		Dim afNewIndicator(oDP.NumRec) As Single
		Dim i As Integer
		For i = 0 To oDP.NumRec - 1
			afNewIndicator(i) = 100
		Next
		oPlot.PlotFullIndicator(CInt(MyBase.ParameterValue(0)), oDP.NumRec - 1, afNewIndicator, Color.Gray.ToArgb(), enuLineStyle.Solid, 1S, afIndicator, afIndicator)
	End Sub

	''' <summary>
	''' Unlike Plot, no start offset is applied here: the caller receives the full array, shared by
	''' the long and short sides.
	''' </summary>
	Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
		Dim bSuccessful As Boolean
		With oDP
			bSuccessful = oIndicators.indMACrossOverCount(0, .NumRec, .ArrClose(), CInt(mafParamValue(0)), CInt(mafParamValue(1)), afLongIndicator)
		End With

		If bSuccessful Then
			afShortIndicator = afLongIndicator
		End If
		bSeperateArrays = False

		Return bSuccessful
	End Function

#End Region

End Class

Public Class CMarketBreadth150
	Inherits CMarketBreadthBase


#Region "CIndicatorBase Implementation"

	Public Sub New()
		' The base constructor receives the display name, the short code, the library's
		' Over150DayMA breadth selector and two flags, True and False.
		MyBase.New("Stocks above 150 day MA", "150.N", CIndicatorLibBase.enuMarketBreadthIndicator.Over150DayMA, True, False)
	End Sub

	Public Overrides Sub PlotScale(ByVal oPlot As CSystemPlotBase, ByVal afMinIndicator() As Single, ByVal afMaxIndicator() As Single)
		' Exactly three labelled ticks are drawn, at 0, 50 and 100, in the black-and-gray palette,
		' matching the fixed range that GetMinMax sets.
		oPlot.PlotFullScaleCustom(3S, New Single() {0, 50, 100}, New String() {"0", "50", "100"}, afMinIndicator, afMaxIndicator, False, oPlot.Palette(enuPCDPalette.Black_and_Gray))
	End Sub

	''' <summary>
	''' Only the length of the indicator is used, not its values. ReDim zero-fills the minimum array
	''' and the loop sets every maximum to 100, pinning each bar's range to 0–100. An empty input
	''' yields empty arrays, and Nothing would throw on .Length.
	''' </summary>
	Public Overrides Sub GetMinMax(ByVal afIndicator() As Single, ByRef afMinIndicator() As Single, ByRef afMaxIndicator() As Single)
		Dim i As Integer
		ReDim afMinIndicator(afIndicator.Length - 1)
		ReDim afMaxIndicator(afIndicator.Length - 1)
		For i = 0 To afMaxIndicator.Length - 1
			afMaxIndicator(i) = 100
		Next
	End Sub

#End Region

End Class

Public Class CMarketBreadth200
	Inherits CMarketBreadthBase

#Region "CIndicatorBase Implementation"

	Public Sub New()
		' Same setup as the 150-day version, but the base receives the Over200DayMA selector.
		MyBase.New("Stocks above 200 day MA", "200.N", CIndicatorLibBase.enuMarketBreadthIndicator.Over200DayMA, True, False)
	End Sub

	Public Overrides Sub PlotScale(ByVal oPlot As CSystemPlotBase, ByVal afMinIndicator() As Single, ByVal afMaxIndicator() As Single)
		oPlot.PlotFullScaleCustom(3S, New Single() {0, 50, 100}, New String() {"0", "50", "100"}, afMinIndicator, afMaxIndicator, False, oPlot.Palette(enuPCDPalette.Black_and_Gray))
	End Sub

	''' <summary>
	''' The range is fixed at 0–100 per bar in the same way: zeroed minimums from ReDim and every
	''' maximum set to 100.
	''' </summary>
	Public Overrides Sub GetMinMax(ByVal afIndicator() As Single, ByRef afMinIndicator() As Single, ByRef afMaxIndicator() As Single)
		Dim i As Integer
		ReDim afMinIndicator(afIndicator.Length - 1)
		ReDim afMaxIndicator(afIndicator.Length - 1)
		For i = 0 To afMaxIndicator.Length - 1
			afMaxIndicator(i) = 100
		Next
	End Sub
#End Region

End Class

Public Class CMarketBreadth2W
	Inherits CMarketBreadthBase


#Region "CIndicatorBase Implementation"

	Public Sub New()
		' Only the constructor is overridden, so scaling and range come from CMarketBreadthBase;
		' the selector is the two-week new high/low ratio.
		MyBase.New("New High Low Ratio 2 Week", "HL2", CIndicatorLibBase.enuMarketBreadthIndicator.HiLoRatio2W, True, False)
	End Sub

#End Region

End Class

Public Class CMarketBreadth4W
	Inherits CMarketBreadthBase

#Region "CIndicatorBase Implementation"
	Public Sub New()
		' As in the two-week class, only the breadth selector differs, here the four-week new
		' high/low ratio.
		MyBase.New("New High Low Ratio 4 Week", "HL4", CIndicatorLibBase.enuMarketBreadthIndicator.HiLoRatio4W, True, False)
	End Sub

#End Region

End Class
