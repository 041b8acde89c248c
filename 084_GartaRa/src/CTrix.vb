' Wraps the Trix calculation from the indicator library as a single line on its own auto-sized
' scale, with one integer period defaulting to 12. Plot and GetEntryFilterData make the same
' indTrix call over all close prices: one result is drawn and the other feeds the entry filter.
Option Strict Off
Option Explicit On
#Region "Imports"

Imports CallaRo
Imports PelviLix

#End Region

Public NotInheritable Class CTrix : Inherits CIndicatorBase

#Region "Member Variables"

	Private mnChartZone As enuPCDChartZone

#End Region

#Region "Constructors / Destructor"

	Public Sub New()
		' *******************************************************************************************************
		' INITIALIZE THIS INDICATOR DESCRIPTION
		' *******************************************************************************************************
		InitializeIndicator(enuIndicatorType.Custom)
		InitializeDescription("Trix", "TRIX", "")
		InitializeDisplaySettings(1, {"Indicator"}, {Color.DarkMagenta})
		' This is a single parameter at index 0, and ValidParameters enforces its lower bound of
		' 2.
		InitializeParameters(1, {"Periods"}, {enuParamType.Integer}, {12})
		InitializeParameterDisplaySettings({2}, {100})
		InitializeOptimization({4}, {20}, {4}, {True})
	End Sub

#End Region

#Region "Overridden Methods"

	Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
		Dim afTrixIndicator() As Single

		If oIndicators.indTrix(0, oDP.NumRec, oDP.ArrClose, CInt(mafParamValue(0)), afTrixIndicator) Then
			' The indicator array is passed again for both extra arrays, so the plot and the
			' automatic scale below are driven by the Trix values themselves rather than by
			' constant arrays.
			oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afTrixIndicator, manLineColor(0), manLineStyle(0), CShort(manLineWidth(0)), afTrixIndicator, afTrixIndicator)
			oPlot.PlotFullScaleAuto(afTrixIndicator, afTrixIndicator)
		End If
	End Sub

	Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
		' *************************************************************************************
		' TEST USER INPUTS
		' *************************************************************************************
		If mafParamValue(0) < 2 Then
			sErrorDescription = "Periods cannot be less than two (2)."
		Else
			ValidParameters = True
		End If
	End Function

	Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, _
			ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

		'**********************************************************************************************
		' CALCULATE TRIX
		'**********************************************************************************************
		GetEntryFilterData = oIndicators.indTrix(0, oDP.NumRec, oDP.ArrClose, CInt(mafParamValue(0)), afLongIndicator)

		' Only on success is the short array pointed at the long one. On failure, afShortIndicator
		' is left as the caller passed it.
		If GetEntryFilterData Then
			afShortIndicator = afLongIndicator
		End If

		bSeperateArrays = False
	End Function

#End Region

End Class
