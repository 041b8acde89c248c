' Wraps the triangular moving average as a price overlay with one integer period, defaulting to
' 14. Plot draws the library result over price for all records. GetEntryFilterData hands the same
' calculation to the entry filter as one array shared by the long and short sides.
Option Strict Off
Option Explicit On
#Region "Imports"

Imports CallaRo
Imports PelviLix

#End Region

Public NotInheritable Class CTriangularMovingAverage : Inherits CIndicatorBase

#Region "Constructors / Destructor"

	Public Sub New()
		' *******************************************************************************************************
		' INITIALIZE THIS INDICATOR DESCRIPTION
		' *******************************************************************************************************
		InitializeIndicator(enuIndicatorType.Overlay)
		InitializeDescription("Moving Average (Triangular)", "TMA", "")
		InitializeDisplaySettings(1, {"Indicator"}, {Color.DarkMagenta})
		' Periods is parameter 0, read by both Plot and GetEntryFilterData through
		' mafParamValue(0).
		InitializeParameters(1, {"Periods"}, {enuParamType.Integer}, {14})
		InitializeParameterDisplaySettings({1}, {300})
		InitializeOptimization({6}, {22}, {4}, {True})
	End Sub

#End Region

#Region "Overridden Methods"

	Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
		Dim afTMAIndicator() As Single

		If oIndicators.indTriangularMovingAverage(0, oDP.NumRec, oDP.ArrClose, CInt(mafParamValue(0)), afTMAIndicator) Then
			' The last index is NumRec - 1 because the series is zero-based and holds NumRec
			' records.
			oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afTMAIndicator, manLineColor(0), manLineStyle(0), CShort(manLineWidth(0)))
		End If
	End Sub

	''' <summary>
	''' A period of 1 is accepted here, while the other indicators in this set require at least 2.
	''' Anything below 1 leaves the default False.
	''' </summary>
	Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
		' *************************************************************************************
		' TEST USER INPUTS
		' *************************************************************************************
		If mafParamValue(0) < 1 Then
			sErrorDescription = "Periods cannot be less than one (1)."
		Else
			ValidParameters = True
		End If
	End Function

	Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, _
			ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

		'**********************************************************************************************
		' CALCULATE TRIANGULAR MOVING AVERAGE
		'**********************************************************************************************
		GetEntryFilterData = oIndicators.indTriangularMovingAverage(0, oDP.NumRec, oDP.ArrClose, CInt(mafParamValue(0)), afLongIndicator)

		' This assignment runs whatever the calculation returned, so afShortIndicator refers to
		' the same array as afLongIndicator even when GetEntryFilterData is False.
		afShortIndicator = afLongIndicator

		bSeperateArrays = False
	End Function

#End Region

End Class
