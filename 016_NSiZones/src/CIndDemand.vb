' Wraps modiZonesUtils.Demand as a price-based indicator with five parameters and one display
' line. Plot and GetEntryFilterData each have Demand fill four per-bar arrays: two price levels
' and two start-bar indices. Plot draws each run of unchanged positive levels as two horizontal
' lines. GetEntryFilterData returns only the level arrays, which is how the iZones systems read
' the zone.
Imports CallaRo

Public Class CIndDemand
	Inherits CIndicatorBase

Public Sub New()
	Dim asParamName() As String = {"Sensitivity", "ATR Periods", "Pivot Tolerance", "Projection", "Excursion Tolerance"}
	Dim anParamType() As enuParamType = {enuParamType.enuParamTypeFloat, enuParamType.enuParamTypePeriod, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat}
	Dim afParamValue() As Single = {1.5F, 14, 3, 20, 2}

	Call MyBase.InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceBased)
	Call MyBase.InitializeDescription("iZones Demand", "iZD", "Demand zones: the low pivot and the rally high before it, kept for the projection bars")
	Call MyBase.InitializeDisplaySettings(1, New String() {"Demand Zone"})
	Call MyBase.InitializeParameters(5, asParamName, anParamType, afParamValue)
End Sub

''' <summary>
''' Zero fails the first four parameters but passes Excursion Tolerance. Only the first failing
''' check is described.
''' </summary>
Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
	If Me.ParameterValue(0) <= 0 Then
		sErrorDescription = "Sensitivity must be greater than zero."
		Return False
	End If
	If Me.ParameterValue(1) <= 0 Then
		sErrorDescription = "ATR Periods must be greater than zero."
		Return False
	End If
	If Me.ParameterValue(2) <= 0 Then
		sErrorDescription = "Pivot Tolerance must be greater than zero."
		Return False
	End If
	If Me.ParameterValue(3) <= 0 Then
		sErrorDescription = "Projection must be greater than zero."
		Return False
	End If
	If Me.ParameterValue(4) < 0 Then
		sErrorDescription = "Excursion Tolerance must be positive."
		Return False
	End If

	Return True
End Function

Public Overrides Sub Plot(oDP As CNSDPBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotExBase, oSignals As CVoteLineBase)
	Dim H As Integer

	' Plot reads these by position. aDB and aDT are the two levels per bar, drawn as fLo and fHi,
	' and a value above zero in aDB marks a zone. aLo and aHi hold the bars where those two lines
	' start.
	Dim aLo(0 To oDP.NumRec - 1) As Integer
	Dim aHi(0 To oDP.NumRec - 1) As Integer
	Dim aDB(0 To oDP.NumRec - 1) As Single
	Dim aDT(0 To oDP.NumRec - 1) As Single

	Dim IDX1 As Integer
	Dim lEndIDX As Integer

	Dim fLo As Single, fHi As Single

	Dim fSense As Single
	Dim iATR As Integer, iTol As Integer
	Dim iProj As Integer
	Dim fXTol As Single

	fSense = ParameterValue(0)
	' Assigning the stored Single to an Integer rounds to the nearest whole number, with halves
	' going to the even one.
	iATR = ParameterValue(1)
	iTol = ParameterValue(2)
	iProj = ParameterValue(3)
	fXTol = ParameterValue(4)

	If Not modiZonesUtils.Demand(fSense, iATR, iTol, iProj, fXTol, oDP, oIndicators, aDB, aDT, aLo, aHi) Then
		Return
	End If

	' Bar 0 is skipped. With levels 10/15 on bars 1-3 and 12/18 on bar 4, the inner loop exits at
	' H = 4 with lEndIDX = 3. Stepping H back to 3 lets Next start the new run at bar 4.
	For H = 1 To oDP.NumRec - 1
			If aDB(H) > 0 Then
				'find end bar
				IDX1 = H : lEndIDX = H : fLo = aDB(H) : fHi = aDT(H)
				H = H + 1
				Do While H < oDP.NumRec AndAlso aDB(H) = aDB(H - 1) AndAlso aDT(H) = aDT(H - 1)
					lEndIDX = H
					fLo = aDB(H)
					fHi = aDT(H)
					H += 1
				Loop
				H -= 1
				' A zone is drawn only when its run ends after both start bars. Both lines take
				' the first line's color, style and width.
				If lEndIDX > aLo(IDX1) AndAlso lEndIDX > aHi(IDX1) Then
					Call oPlot.PlotPriceLine(aLo(IDX1), fLo, lEndIDX, fLo, ArrLineColor(0), ArrLineStyle(0), ArrLineWidth(0))
					Call oPlot.PlotPriceLine(aHi(IDX1), fHi, lEndIDX, fHi, ArrLineColor(0), ArrLineStyle(0), ArrLineWidth(0))
				End If
			End If
	Next H
End Sub

Public Overrides Function GetEntryFilterData(oDP As CNSDPBase, oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
	Dim aLo(0 To oDP.NumRec - 1) As Integer
	Dim aHi(0 To oDP.NumRec - 1) As Integer

	Dim fSense As Single
	Dim iATR As Integer, iTol As Integer
	Dim iProj As Integer
	Dim fXTol As Single

	fSense = ParameterValue(0)
	iATR = ParameterValue(1)
	iTol = ParameterValue(2)
	iProj = ParameterValue(3)
	fXTol = ParameterValue(4)

	' The caller's arrays are replaced by series-length ones. Demand fills them in the order Plot
	' receives aDB and aDT, and the start indices are discarded.
	ReDim afLongIndicator(0 To oDP.NumRec - 1)
	ReDim afShortIndicator(0 To oDP.NumRec - 1)

	If Not modiZonesUtils.Demand(fSense, iATR, iTol, iProj, fXTol, oDP, oIndicators, afLongIndicator, afShortIndicator, aLo, aHi) Then
		Return False
	End If

	bSeperateArrays = True
	Return True
End Function

End Class
