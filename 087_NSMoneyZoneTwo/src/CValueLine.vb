' Declares the value line indicator and sends both drawing and entry filtering through
' RunValueLineIndicator, with this indicator's parameters and line settings. Plot sizes its own
' long and short arrays to the bar count and asks for drawing. GetEntryFilterData passes the
' caller's arrays with no plot target, so only values come back. Timeframe, market vision and
' heatmap support are turned off.
Imports CallaRo

Public Class CValueLine : Inherits CIndicatorBase

	Public Sub New()
		MyBase.New()
		InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceBased)
		' The last parameter caps the number of value-line segments drawn.
		InitializeMZPlottable(Me, "Value Line", "VL2", "Point of control of each period's profile, held over the next period.", {"Value Line"}, {Drawing.Color.Blue}, {"Boundary", "Max Lines"}, {enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeInteger}, {0, 100}, {0, 1}, {3, 1000})
	End Sub

	'--------------------------------------------------------------------------------------
	Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
		'----------------------------------------------------------------------------------
		If ParameterValue(0) <= 0 Then
			' Zero or any negative value in parameter 0 is refused.
			sErrorDescription = "Size must be positive."
			Return False
		End If

		If ParameterValue(2) <= 0 OrElse
		   ParameterValue(3) <= 0 Then
			' Parameters 2 and 3 must both be above zero, and either one failing gives this single
			' message.
			sErrorDescription = "Lookback must be positive."
			Return False
		End If

		Return True
	End Function

	'-------------------------------------------------------------------------------------------------------------------------------
	Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
		'---------------------------------------------------------------------------------------------------------------------------
		Dim afLongMain() As Single, afShortMain() As Single, bSeperateArrays As Boolean

		' Both arrays get one slot per bar; with zero bars they are empty.
		ReDim afLongMain(0 To oDP.NumRec - 1)
		ReDim afShortMain(0 To oDP.NumRec - 1)
		' Drawing goes to oPlot; the filled arrays stay local and are dropped on return.
		RunValueLineIndicator(oDP, oIndicators, oPlot, True, afLongMain, afShortMain, bSeperateArrays, mafParamValue, manLineColor, manLineStyle, manLineWidth, True)
	End Sub

	'---------------------------------------------------------------------------------------
	Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
		'-----------------------------------------------------------------------------------------------------------------------------
		Return RunValueLineIndicator(oDP, oIndicators, Nothing, False, afLongIndicator, afShortIndicator, bSeperateArrays, mafParamValue, manLineColor, manLineStyle, manLineWidth, True)
	End Function

	Public Overrides ReadOnly Property SupportsTimeframe() As Boolean
		Get
			SupportsTimeframe = False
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
