' Wraps the Trix momentum calculation from the close series as an oscillator with one integer
' period, defaulting to 12. Plot, ValidParameters and GetEntryFilterData follow the same pattern
' as the Trix wrapper. They differ only in the library call indTrixMomentum, the line colour and
' the oscillator type.
Option Strict Off
Option Explicit On
#Region "Imports"

Imports CallaRo
Imports PelviLix

#End Region

Public NotInheritable Class CTrixMomentum : Inherits CIndicatorBase

#Region "Constructors / Destructor"

	Public Sub New()
		' *******************************************************************************************************
		' INITIALIZE THIS INDICATOR DESCRIPTION
		' *******************************************************************************************************
		InitializeIndicator(enuIndicatorType.Oscillator)
		InitializeDescription("Trix Momentum", "TRIX_MOM", "")
		InitializeDisplaySettings(1, {"Indicator"}, {Color.DarkGreen})
		InitializeParameters(1, {"Periods"}, {enuParamType.Integer}, {12})
		InitializeParameterDisplaySettings({2}, {100})
		' Each array has one entry for the single Periods parameter.
		InitializeOptimization({4}, {20}, {4}, {True})
	End Sub

#End Region

#Region "Overridden Methods"

	Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
		Dim afTrixMomentum() As Single

		If oIndicators.indTrixMomentum(0, oDP.NumRec, oDP.ArrClose, CInt(mafParamValue(0)), afTrixMomentum) Then
			oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afTrixMomentum, manLineColor(0), manLineStyle(0), CShort(manLineWidth(0)), afTrixMomentum, afTrixMomentum)
			' With no custom levels, the scale is computed from the momentum values, which are
			' passed twice here.
			oPlot.PlotFullScaleAuto(afTrixMomentum, afTrixMomentum)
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
		' CALCULATE TRIX MOMENTUM
		'**********************************************************************************************
		GetEntryFilterData = oIndicators.indTrixMomentum(0, oDP.NumRec, oDP.ArrClose, CInt(mafParamValue(0)), afLongIndicator)

		If GetEntryFilterData Then
			' The short side reuses the long array rather than a separate calculation, which
			' matches bSeperateArrays = False below.
			afShortIndicator = afLongIndicator
		End If

		bSeperateArrays = False
	End Function

#End Region

End Class
