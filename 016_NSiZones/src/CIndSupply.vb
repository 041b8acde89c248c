' Wraps modiZonesUtils.Supply as a price-based indicator with five parameters and one display
' line. Supply fills two per-bar price arrays and two start-bar index arrays. Plot draws each
' steady run of positive prices as two horizontal lines, and GetEntryFilterData returns only the
' price arrays.
Imports CallaRo

Public Class CIndSupply
	Inherits CIndicatorBase

Public Sub New()
	Dim asParamName() As String = {"Sensitivity", "ATR Periods", "Pivot Tolerance", "Projection", "Excursion Tolerance"}
	Dim anParamType() As enuParamType = {enuParamType.enuParamTypeFloat, enuParamType.enuParamTypePeriod, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat}
	Dim afParamValue() As Single = {1.5F, 14, 3, 20, 2}

	Call MyBase.InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceBased)
	Call MyBase.InitializeDescription("iZones Supply", "iZS", "Supply zones: the high pivot and the base low before it, kept for the projection bars")
	Call MyBase.InitializeDisplaySettings(1, New String() {"Supply Zone"})
	Call MyBase.InitializeParameters(5, asParamName, anParamType, afParamValue)
End Sub

''' <summary>
''' Excursion Tolerance alone may be zero; the other four must exceed zero. Checking stops at the
''' first failure.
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

    ' Unlike the demand indicator, the price arrays come first here. aLo and aHi are the two
    ' levels per bar, with aLo above zero marking a zone, and aSB and aST are the bars where their
    ' lines begin.
    Dim aLo(0 To oDP.NumRec - 1) As Single
    Dim aHi(0 To oDP.NumRec - 1) As Single
    Dim aSB(0 To oDP.NumRec - 1) As Integer
    Dim aST(0 To oDP.NumRec - 1) As Integer

    Dim IDX1 As Integer
    Dim lEndIDX As Integer

    Dim fLo As Single, fHi As Single

    Dim fSense As Single
    Dim iATR As Integer, iTol As Integer
    Dim iProj As Integer
    Dim fXTol As Single

    fSense = ParameterValue(0)
    ' Assigning a Single to these Integers rounds to the nearest whole number with halves to even,
    ' so a Projection of 20.5 becomes 20.
    iATR = ParameterValue(1)
    iTol = ParameterValue(2)
    iProj = ParameterValue(3)
    fXTol = ParameterValue(4)

    If Not modiZonesUtils.Supply(fSense, iATR, iTol, iProj, fXTol, oDP, oIndicators, aLo, aHi, aSB, aST) Then
        Return
    End If

    ' The inner loop moves H past every bar that repeats the previous pair and records the last of
    ' them in lEndIDX. Stepping H back one lets Next land on the first differing bar.
    For H = 1 To oDP.NumRec - 1
        If aLo(H) > 0 Then
            'find end bar
            IDX1 = H : fLo = aLo(H) : fHi = aHi(H)
            lEndIDX = IDX1
            H = H + 1
            Do While H < oDP.NumRec AndAlso aLo(H) = aLo(H - 1) AndAlso aHi(H) = aHi(H - 1)
                lEndIDX = H
                fLo = aLo(H)
                fHi = aHi(H)
                H += 1
            Loop
            H -= 1
            ' Skipped unless the run outlasts both start bars, so no line is drawn backwards or
            ' with zero length.
            If lEndIDX > aSB(IDX1) AndAlso lEndIDX > aST(IDX1) Then
                Call oPlot.PlotPriceLine(aSB(IDX1), fLo, lEndIDX, fLo, ArrLineColor(0), ArrLineStyle(0), ArrLineWidth(0))
                Call oPlot.PlotPriceLine(aST(IDX1), fHi, lEndIDX, fHi, ArrLineColor(0), ArrLineStyle(0), ArrLineWidth(0))
            End If
        End If
    Next H
End Sub

Public Overrides Function GetEntryFilterData(oDP As CNSDPBase, oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
    Dim aSB(0 To oDP.NumRec - 1) As Integer
    Dim aST(0 To oDP.NumRec - 1) As Integer

    Dim fSense As Single
    Dim iATR As Integer, iTol As Integer
    Dim iProj As Integer
    Dim fXTol As Single

    fSense = ParameterValue(0)
    iATR = ParameterValue(1)
    iTol = ParameterValue(2)
    iProj = ParameterValue(3)
    fXTol = ParameterValue(4)

    ' Both outputs are reallocated to the series length. Supply then writes into them what Plot
    ' receives as aLo and aHi, in that order.
    ReDim afLongIndicator(0 To oDP.NumRec - 1)
    ReDim afShortIndicator(0 To oDP.NumRec - 1)

    If Not modiZonesUtils.Supply(fSense, iATR, iTol, iProj, fXTol, oDP, oIndicators, afLongIndicator, afShortIndicator, aSB, aST) Then
        Return False
    End If

    bSeperateArrays = True
    Return True
End Function

End Class
