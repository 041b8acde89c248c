Imports CallaRo


''' <summary>
''' Positive volume index built from close and volume. It has no parameters, so validation always
''' passes.
''' </summary>
Public NotInheritable Class CPosVolIndex
  Inherits CIndicatorBase


#Region "Indicator Initialization"
  Public Sub New()

    ' Initialize Indicator Properties
    InitializeIndicator(enuIndicatorType.Volatility)

    ' Initialize Indicator Description
    InitializeDescription("Positive Volume Index", "PVI", "")

    ' Initialize Display Settings
    InitializeDisplaySettings(1, {"Indicator"}, {Color.Orange})

  End Sub
#End Region

#Region "Indicator Drawing"
  Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)

    ' Draws the Indicator and/or Signal based on the defined parameters
    With oDP
      Dim afPosVIndex() As Single
      If oIndicators.indPosVolumeIndex(0, .NumRec, .ArrClose, .ArrVolume, afPosVIndex) = True Then
        ' The indicator array itself is given as both scale minimum and maximum.
        oPlot.PlotFullIndicator(0, .NumRec - 1, afPosVIndex, manLineColor(0), manLineStyle(0), manLineWidth(0), afPosVIndex, afPosVIndex)
        oPlot.PlotFullScaleAuto(afPosVIndex, afPosVIndex)
      End If
    End With

  End Sub
#End Region


#Region "Indicator Parameter Validation"
  Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

    ' Check for Invalid Parameters
    Return True

  End Function
#End Region


#Region "Indicator Entry Filter Data"
  Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

    ' Returns the Long and Short Indicators Used for Entry Filters
    With oDP

      ' Get the Long Indicator Only
      GetEntryFilterData = oIndicators.indPosVolumeIndex(0, .NumRec, .ArrClose, .ArrVolume, afLongIndicator)
      If GetEntryFilterData = True Then
        ' Long and short refer to the same array, and bSeperateArrays False marks one series
        ' serving both sides.
        afShortIndicator = afLongIndicator
      End If
      bSeperateArrays = False

    End With

  End Function
#End Region


End Class
