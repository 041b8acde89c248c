' Registers a trend-type indicator with a name, the short code TSA and one blue legend entry, but
' computes nothing. Its plot body is empty, validation always passes, and it never returns
' entry-filter data.
Imports CallaRo

Public NotInheritable Class CDynamicTrend
	Inherits CIndicatorBase

	Public Sub New()
		MyBase.New()

		' No parameters are read and nothing is drawn: a name and one line for the legend
		InitializeIndicator(enuIndicatorType.Trend)
		InitializeDescription("Dynamic Trend", "TSA", "")
		InitializeDisplaySettings(1, New String() {"Indicator"}, New Color() {Color.Blue})
	End Sub

	''' <summary>
	''' Reports failure and leaves all three ByRef outputs untouched.
	''' </summary>
	Public Overrides Function GetEntryFilterData(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
		Return False
	End Function

	Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotExBase, ByVal oSignals As CallaRo.CVoteLineBase)

	End Sub

	Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
		Return True
	End Function

	''' <summary>
	''' All three Supports properties return False for this indicator.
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
End Class
