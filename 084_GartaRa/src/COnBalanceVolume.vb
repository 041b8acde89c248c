' Draws on-balance volume as a full-pane line and returns the same series as entry-filter data.
' The indicator library computes it from closing prices and volume. There are no parameters, so
' validation always passes and both paths make the same library call.
Option Strict On
Option Explicit On

Imports System.Drawing
Imports CallaRo


Public NotInheritable Class COnBalanceVolume
    Inherits CIndicatorBase

    Public Sub New()
        InitializeIndicator(enuIndicatorType.CAT_VOLUME)
    
        InitializeDescription("On Balance Volume", "OBV", "")

        InitializeDisplaySettings(1, 
    						New String(){"Indicator"}, 
    						New Color(){Color.Orange}) 
    End Sub

    Public Overrides Sub Plot(
    									ByVal oDP As CNSDPBase,
    									ByVal oIndicators As CIndicatorLibBase,
    									ByVal oPlot As CSystemPlotExBase,
    									ByVal oSignals As CVoteLineBase)

        Dim afArray() As Single = Nothing

        ' Drawing and auto-scaling happen only when the library reports success, and the result
        ' array is passed for each array argument of both plot calls.
        If(	oIndicators.indOnBalanceVol(	0, 
    								oDP.NumRec, 
    								oDP.ArrClose, 
    								oDP.ArrVolume, afArray))Then
  
            oPlot.PlotFullIndicator(0,
    										  oDP.NumRec - 1,
    										  afArray, 
    										  manLineColor(0),
    										  manLineStyle(0),
    										  manLineWidth(0),
    										  afArray, afArray)

            oPlot.PlotFullScaleAuto(afArray, afArray)

        End If

    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Return True
    End Function

    Public Overrides Function GetEntryFilterData(
                                                ByVal oDP As CNSDPBase, 
                                                ByVal oIndicators As CIndicatorLibBase, 
                                                ByRef afLongIndicator() As Single, 
                                                ByRef afShortIndicator() As Single, 
                                                ByRef bSeperateArrays As Boolean) As Boolean

        Dim bRetVal As Boolean

        bRetVal = oIndicators.indOnBalanceVol(0, 
                                    oDP.NumRec, 
                                    oDP.ArrClose, 
                                    oDP.ArrVolume, afLongIndicator)

        ' The short side is set only on success. It then refers to the same array as the long
        ' side, so a change to one shows in the other.
        If bRetVal Then
            afShortIndicator = afLongIndicator
        End If

        bSeperateArrays = False

        Return bRetVal

    End Function
End Class
