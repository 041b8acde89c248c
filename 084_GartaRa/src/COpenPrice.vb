' Overlays the raw opening prices on the price chart and returns them as entry-filter data, with
' no parameters and no library calculation.
Option Strict On
Option Explicit On

Imports System.Drawing
Imports CallaRo

Public NotInheritable Class COpenPrice
    Inherits CIndicatorBase

    Public Sub New()
        InitializeIndicator(enuIndicatorType.CAT_PRICE_OVERLAY)
    
        InitializeDescription("Open Price", "OPEN", "")

        InitializeDisplaySettings(1, New String() {"Indicator"}, New Color() {Color.Orange}) 
    End Sub

    Public Overrides Sub Plot(
                ByVal oDP As CNSDPBase,
                ByVal oIndicators As CIndicatorLibBase,
                ByVal oPlot As CSystemPlotExBase,
                ByVal oSignals As CVoteLineBase)
        ' Draws records 0 through NumRec - 1 straight from the data provider's open array.
        oPlot.PlotPriceIndicator(0, 
    		  oDP.NumRec - 1, 
    		  oDP.ArrOpen, 
    		  manLineColor(0),
    		  manLineStyle(0),
    		  manLineWidth(0))
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        return True
    End Function

    Public Overrides Function GetEntryFilterData(
        ByVal oDP As CNSDPBase, 
        ByVal oIndicators As CIndicatorLibBase, 
        ByRef afLongIndicator() As Single, 
        ByRef afShortIndicator() As Single, 
        ByRef bSeperateArrays As Boolean) As Boolean

        afLongIndicator = oDP.ArrOpen
  
        ' The short array is a clone, so changing one side's values leaves the other side
        ' untouched.
        afShortIndicator = CType(afLongIndicator.Clone, Single())

        bSeperateArrays = False

        Return True

    End Function
End Class
