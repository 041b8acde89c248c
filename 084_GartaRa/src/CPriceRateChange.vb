' Plots the price rate of change of closes over a single period against a fixed three-mark scale,
' and returns the same series as the entry-filter input for both directions. Plot and
' GetEntryFilterData make the identical library call with parameter 0 as the period.
Imports CallaRo

Public NotInheritable Class CPriceRateChange
  Inherits CIndicatorBase


#Region "Indicator Initialization"
  ''' <summary>
  ''' The default period is 14 and the display range is 1 to 100. Optimization runs from 6 to 22 in
  ''' steps of 4, giving 6, 10, 14, 18 and 22.
  ''' </summary>
  Public Sub New()

    ' Initialize Indicator Properties
    InitializeIndicator(enuIndicatorType.Momentum)

    ' Initialize Indicator Description
    InitializeDescription("Price Rate of Change", "ROC", "")

    ' Initialize Display Settings
    InitializeDisplaySettings(1, {"Indicator"}, {Color.Orange})

    ' Initialize Parameters
    InitializeParameters(1, _
                         {"Periods"}, _
                         {enuParamType.Integer}, _
                         {14})

    ' Initialize Parameter Display Values
    InitializeParameterDisplaySettings({1.0F}, {100.0F}, Nothing, Nothing, Nothing, Nothing)

    ' Initialize Optimization Properties
    InitializeOptimization({6.0F}, {22.0F}, {4.0F}, {True})

  End Sub
#End Region

#Region "Indicator Drawing"
  Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)

    ' Draws the Indicator and/or Signal based on the defined parameters
    Dim afVTX() As Single
    ' Indexes 0 to 2 hold the three scale marks, filled lowest first below.
    Dim afScaleMajors(2) As Single
    Dim asScaleMajors(2) As String

    With oDP
      If oIndicators.indPriceRateOfChange(0, .NumRec, .ArrClose, mafParamValue(0), afVTX) = True Then

        oPlot.PlotFullIndicator(0, .NumRec - 1, afVTX, manLineColor(0), manLineStyle(0), manLineWidth(0), afVTX, afVTX)

        ' The marks are fixed at -10, 0 and 10 whatever the data holds, while afVTX is given as
        ' both the min and max bound arrays.
        afScaleMajors(2) = 10
        afScaleMajors(1) = 0
        afScaleMajors(0) = -10
        asScaleMajors(2) = "10"
        asScaleMajors(1) = "0"
        asScaleMajors(0) = "-10"
        oPlot.PlotFullScaleCustom(3, afScaleMajors, asScaleMajors, afVTX, afVTX, False, oPlot.Palette(enuPCDPalette.Analytic))

      End If
    End With

  End Sub
#End Region


#Region "Indicator Parameter Validation"
  ''' <summary>
  ''' Only the lower bound is checked: a period of 0 fails and 1 passes.
  ''' </summary>
  Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

    ' Check for Invalid Parameters
    If mafParamValue(0) < 1 Then
      sErrorDescription = "Periods cannot be less than one (1)."
      Return False
    End If

    Return True

  End Function
#End Region

#Region "Indicator Entry Filter Data"
  Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

    ' Returns the Long and Short Indicators Used for Entry Filters
    With oDP
      GetEntryFilterData = oIndicators.indPriceRateOfChange(0, .NumRec, .ArrClose, mafParamValue(0), afLongIndicator)
      If GetEntryFilterData = True Then
        ' One series serves both directions, so the short array is the same reference as the long
        ' one.
        afShortIndicator = afLongIndicator
      End If
      ' This is reported False on every path, even when the calculation fails.
      bSeperateArrays = False
    End With

  End Function
#End Region

End Class
