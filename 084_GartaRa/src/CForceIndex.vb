' Plots the Force Index volume indicator, which the indicator library computes from closing prices
' and volume, and supplies the same series as an entry filter.
Imports System.Drawing
Imports CallaRo

Public NotInheritable Class CForceIndex
  Inherits CIndicatorBase


  Public Sub New()
    MyBase.New()


    Dim asPlotLines() As String = {"Indicator"}
    Dim acolPlotLines() As color = {color.Green}

    InitializeIndicator(enuIndicatorType.Volume)
    InitializeDescription("Force Index", "FORCE", "")
    InitializeDisplaySettings(1, asPlotLines, acolPlotLines)


  End Sub

  Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)

    Dim afTemp() As Single

    With oDP
      ' The indicator line is drawn over every record and is also passed as its own lower and
      ' upper scale bound.
      If oIndicators.indForceIndex(0, .NumRec, .ArrClose, .ArrVolume, afTemp) Then

        oPlot.PlotFullIndicator(0, .NumRec - 1, afTemp, manLineColor(0), manLineStyle(0), manLineWidth(0), afTemp, afTemp)
        oPlot.PlotFullScaleAuto(afTemp, afTemp)
      End If
    End With
  End Sub

  Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
    Return True
  End Function

  Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
    Dim bRet As Boolean

    With oDP
      bRet = oIndicators.indForceIndex(0, .NumRec, .ArrClose, .ArrVolume, afLongIndicator)
      ' The short output receives the same array reference as the long output, not a copy, so both
      ' share storage.
      If bRet Then afShortIndicator = afLongIndicator
    End With

    bSeperateArrays = False
    Return bRet
  End Function
End Class
