Imports CallaRo

Public Class CVolumeAtPrice : Inherits CIndicatorBase

	Public Sub New()
		MyBase.New()
		InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceBased)
		' The last parameter is the number of volume profiles drawn; line 1 draws them.
		InitializeMZPlottable(Me, "Volume At Price", "VAP2", "Price of the greatest volume in each period's profile, held over the next period.", {"Volume At Price", "Volume Profile"}, {Drawing.Color.Blue, Drawing.Color.Gray}, {"Boundary", "Histograms"}, {enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeInteger}, {0, 1}, {0, 0}, {3, 100})
	End Sub

	'--------------------------------------------------------------------------------------
	Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
		'--------------------------------------------------------------------------------------
		If ParameterValue(0) <= 0 Then
			' Parameter 0 has to be above zero.
			sErrorDescription = "Size must be positive."
			Return False
		End If

		If ParameterValue(2) <= 0 OrElse
		   ParameterValue(3) <= 0 Then
			' A single message covers parameter 2 or parameter 3 being zero or negative.
			sErrorDescription = "Lookback must be positive."
			Return False
		End If

		Return True
	End Function

	'-------------------------------------------------------------------------------------------------------------------------------
	Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
		'---------------------------------------------------------------------------------------------------------------------------
		Dim afLongMain() As Single, afShortMain() As Single, bSeperateArrays As Boolean
		Dim fZoneSize As Single, nZoneUnit As enuMoneyZoneUnit, nZones As Integer, nLookback As Integer

		' One slot per bar; zero bars leave both arrays empty.
		ReDim afLongMain(0 To oDP.NumRec - 1)
		ReDim afShortMain(0 To oDP.NumRec - 1)
		' Zone size and unit come from parameters 0 and 1, and the profile count comes from the
		' last parameter.
		fZoneSize = ParameterValue(0)
		nZoneUnit = CType(CInt(ParameterValue(1)), enuMoneyZoneUnit)
		nZones = CInt(ParameterValue(NumParameters - 1))

		' A periodicity above 1 takes the lookback from parameter 2, and any other periodicity
		' takes it from parameter 3; periodicity 5 uses parameter 2, periodicity 1 uses parameter
		' 3.
		If oDP.Periodicity > 1 Then
			nLookback = CInt(ParameterValue(2))
		Else
			nLookback = CInt(ParameterValue(3))
		End If
		' The main line is drawn before the count check, so a count of 0 still draws the line and
		' only skips the profiles.
		RunVolumeAtPriceIndicator(oDP, oIndicators, oPlot, True, afLongMain, afShortMain, bSeperateArrays, mafParamValue, manLineColor, manLineStyle, manLineWidth, True)
		If nZones <= 0 Then Exit Sub
		' Parameter 4 is converted to Integer and then to enuMoneyZoneBoundaries before being
		' handed on.
		PlotVolumeProfile(oDP, oPlot, oIndicators, fZoneSize, nZoneUnit, nLookback, nZones, Me.ArrLineColor(1), Me.ArrLineStyle(1), Me.ArrLineWidth(1), False, CType(CInt(mafParamValue(4)), enuMoneyZoneBoundaries))
	End Sub

	'---------------------------------------------------------------------------------------
	Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
		'---------------------------------------------------------------------------------------
		Return RunVolumeAtPriceIndicator(oDP, oIndicators, Nothing, False, afLongIndicator, afShortIndicator, bSeperateArrays, mafParamValue, manLineColor, manLineStyle, manLineWidth, True)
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
