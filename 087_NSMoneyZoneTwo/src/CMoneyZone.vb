Imports CallaRo

''' <summary>
''' Money zone: the value area of each period's profile, its high on line 0 (the long array) and its
''' low on line 1 (the short array), recomputed at each boundary and held until the next. The three
''' systems read it through GetEntryFilterData and the profit stop, for the period around an entry,
''' through GetEntryFilterDataWithStartRec.
''' </summary>
Public Class CMoneyZone : Inherits CIndicatorBase

	Public Sub New()
		MyBase.New()
		InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceEnvelope)
		' The last parameter caps the number of zone segments drawn.
		InitializeMZPlottable(Me, "Money Zone", "MZ2", "High and low of each period's value area, held over the next period.", {"Money Zone Upper", "Money Zone Lower"}, {Drawing.Color.Green, Drawing.Color.Red}, _
			{"Boundary", "Max Lines"}, {enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeInteger}, {0, 100}, {0, 1}, {3, 1000})
	End Sub

	Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
		If ParameterValue(0) <= 0 Then
			sErrorDescription = "Size must be positive."
			Return False
		End If
		If ParameterValue(2) <= 0 OrElse ParameterValue(3) <= 0 Then
			sErrorDescription = "Lookback must be positive."
			Return False
		End If
		Return True
	End Function

	Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
		Dim afLong() As Single = Nothing, afShort() As Single = Nothing, bSeperateArrays As Boolean
		RunMZIndicator(oDP, oIndicators, oPlot, True, 0, False, afLong, afShort, bSeperateArrays, mafParamValue, manLineColor, manLineStyle, manLineWidth, True)
	End Sub

	Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
		Return RunMZIndicator(oDP, oIndicators, Nothing, False, 0, False, afLongIndicator, afShortIndicator, bSeperateArrays, mafParamValue, manLineColor, manLineStyle, manLineWidth, True)
	End Function

	''' <summary>
	''' The zone over the stop range around an order entered at bar nEntryRec only.
	''' </summary>
	Public Function GetEntryFilterDataWithStartRec(ByVal oDP As CNSDPBase, ByVal nEntryRec As Integer, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
		Return RunMZIndicator(oDP, oIndicators, Nothing, False, nEntryRec, True, afLongIndicator, afShortIndicator, bSeperateArrays, mafParamValue, manLineColor, manLineStyle, manLineWidth, True)
	End Function

End Class
