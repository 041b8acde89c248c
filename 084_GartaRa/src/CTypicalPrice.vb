' Wraps the typical price calculation from high, low and close as a price overlay with no
' parameters. Plot draws it over price for all records. GetEntryFilterData passes the same values
' to the entry filter as one shared array.
Option Strict Off
Option Explicit On
#Region "Imports"

Imports CallaRo
Imports PelviLix

#End Region

Public NotInheritable Class CTypicalPrice : Inherits CIndicatorBase

#Region "Constructors / Destructor"

	Public Sub New()
		' *******************************************************************************************************
		' INITIALIZE THIS INDICATOR DESCRIPTION
		' *******************************************************************************************************
		InitializeIndicator(enuIndicatorType.Overlay)
		InitializeDescription("Typical Price", "TYPICAL", "")
		' No InitializeParameters call is made, so the indicator has no user inputs and nothing
		' reads mafParamValue.
		InitializeDisplaySettings(1, {"Indicator"}, {Color.DarkGreen})
	End Sub

#End Region

#Region "Overridden Procedures"

	Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
		Dim afTypicalPriceIndicator() As Single

		If oIndicators.indTypicalPrice(0, oDP.NumRec, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, afTypicalPriceIndicator) Then
			' manLineWidth(0) is passed without CShort. With Option Strict Off, any narrowing the
			' call needs is done implicitly.
			oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afTypicalPriceIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0))
		End If
	End Sub

	Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
		' With no parameters there is nothing to validate, so every setting is accepted and
		' sErrorDescription is left untouched.
		ValidParameters = True
	End Function

	Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, _
			ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

		'**********************************************************************************************
		' CALCULATE TYPICAL PRICE
		'**********************************************************************************************
		GetEntryFilterData = oIndicators.indTypicalPrice(0, oDP.NumRec, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, afLongIndicator)

		If GetEntryFilterData Then
			afShortIndicator = afLongIndicator
		End If

		bSeperateArrays = False
	End Function

#End Region

End Class
