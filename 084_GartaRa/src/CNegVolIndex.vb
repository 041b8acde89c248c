' Draws the negative volume index as a full-pane line and also supplies it as entry-filter data.
' The indicator library computes the index from closing prices and volume.
Option Strict On
Option Explicit On

Imports System.Drawing
Imports CallaRo


Public NotInheritable Class CNegVolIndex
    Inherits CIndicatorBase

    Public Sub New()
        InitializeIndicator(enuIndicatorType.CAT_VOLUME)
    
        InitializeDescription("Negative Volume Index", "NVI", "")

        InitializeDisplaySettings(	1, 
							    New String(){"Indicator"}, 
							    New Color(){Color.Green})
    End Sub

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)

        Dim afArray() As Single = Nothing

        ' Nothing is drawn when the library call returns False. On success, the same result array
        ' fills every array argument of both the full-pane plot and the auto-scale call.
        If(	oIndicators.indNegVolumeIndex(0, oDP.NumRec, oDP.ArrClose, oDP.ArrVolume, afArray) = True)Then
  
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

    ''' <summary>
    ''' The indicator has no parameters, so any setting is accepted.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        return True
    End Function

    Public Overrides Function GetEntryFilterData(
                                                ByVal oDP As CNSDPBase, 
                                                ByVal oIndicators As CIndicatorLibBase, 
                                                ByRef afLongIndicator() As Single, 
                                                ByRef afShortIndicator() As Single, 
                                                ByRef bSeperateArrays As Boolean
                                                ) As Boolean

        Dim nRetVal As Boolean

        nRetVal = oIndicators.indNegVolumeIndex(0, 
                                            oDP.NumRec, 
                                            oDP.ArrClose, 
                                            oDP.ArrVolume, 
                                            afLongIndicator)
  
        ' On failure, afShortIndicator is left as the caller passed it. On success, both sides
        ' share one array, which is why bSeperateArrays is False.
        If nRetVal = True Then
            afShortIndicator = afLongIndicator
        End If
  
        bSeperateArrays = False

        return nRetVal

    End Function
End Class
