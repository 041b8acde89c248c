' Draws an upper and a lower envelope around the bars' highs and lows, and returns the same two
' series as separate long and short entry-filter inputs. Plot and GetEntryFilterData both go
' through PlotIndicator. PlotIndicator checks the bar count against the period and asks the
' indicator library for the bands. It draws them only when asked. The upper band always fills the
' long array and the lower band the short array. Parameter slot 0 holds the period and slot 1 the
' percent span.
Imports CallaRo


Public NotInheritable Class CPriceEnvelopes
  Inherits CIndicatorBase


  Private Const mnPARAM_PERIODS As Integer = 0
  Private Const mnPARAM_PERCENT As Integer = 1


#Region "Indicator Initialization"
  ''' <summary>
  ''' SeparateArrays is set to True, matching the bSeperateArrays value that GetEntryFilterData
  ''' reports. The arrays passed to the parameter and optimization setup run in parameter order:
  ''' periods first, then percent span.
  ''' </summary>
  Public Sub New()

    ' Default Setup
    SeparateArrays = True

    ' Initialize Indicator Properties
    InitializeIndicator(enuIndicatorType.Trend)

    ' Initialize Indicator Description
    InitializeDescription("Price Envelopes (Trading Bands)", "TB", "")

    ' Initialize Display Settings
    InitializeDisplaySettings(2, {"Upper", "Lower"}, {Color.Orange, Color.Orange}, New enuLineStyle(1) {}, Nothing)

    ' Initialize Parameters
    InitializeParameters(2, _
                         {"Periods", "Percent Span"}, _
                         {enuParamType.Integer, enuParamType.Percentage}, _
                         {14, 5})

    ' Initialize Parameter Display Settings
    InitializeParameterDisplaySettings({2.0F, 0.0F}, {22.0F, 25.0F}, Nothing, Nothing, Nothing, Nothing)

    ' Initialize Optimization Settings
    InitializeOptimization({2.0F, 0.0F}, {22.0F, 100.0F}, {4.0F, 5.0F}, {True, True})

  End Sub
#End Region


#Region "Indicator Parameter Validation"
  ''' <summary>
  ''' Periods of 1 or less are rejected here, so 1 fails and 2 passes. The percent span is not
  ''' checked.
  ''' </summary>
  Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

    ' Check for Invalid Parameters
    If mafParamValue(0) < 2 Then
      sErrorDescription = "Periods Must be greater than one (1)"
      Return False
    End If

    Return True

  End Function
#End Region


#Region "Indicator Drawing"
  Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)

    ' Draws the Indicator and/or Signal based on the defined parameters
    PlotIndicator(oDP, Nothing, Nothing, oIndicators, oPlot, True)

  End Sub
#End Region


#Region "Indicator Entry Filter Data"
  Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

    ' Returns the Long and Short Indicators Used for Entry Filters
    bSeperateArrays = True
    ' Passing Nothing as the plot and False for drawing makes PlotIndicator only fill the two
    ' ByRef arrays: the upper band goes into afLongIndicator and the lower into afShortIndicator.
    Return PlotIndicator(oDP, afLongIndicator, afShortIndicator, oIndicators, Nothing, False)

  End Function
#End Region


#Region "Indicator EasyLanguage Data"
#End Region


#Region "Private Methods"
  ''' <summary>
  ''' Returns False without calling the library when there are no bars or fewer bars than the
  ''' period, for example 10 bars with the default 14 periods. Otherwise the result follows
  ''' indPriceEnvelopes.
  ''' </summary>
  Private Function PlotIndicator(ByVal oDP As CNSDPBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bShouldPlot As Boolean) As Boolean

    ' Verify Input Parameters
    If oDP.NumRec <= 0 Or oDP.NumRec < mafParamValue(0) Or mafParamValue(0) < 1 Then Return False

    ' Calculate the Trading Bands
    Dim bOK As Boolean
    ' Highs and lows, not closes, are handed to the library together with the period and percent
    ' span. The two ByRef arrays receive the bands.
    bOK = oIndicators.indPriceEnvelopes(0, _
                                        oDP.NumRec, _
                                        oDP.ArrHigh, _
                                        oDP.ArrLow, _
                                        mafParamValue(0), _
                                        mafParamValue(1), _
                                        afLongIndicator, _
                                        afShortIndicator)

    ' Draw the Upper and Lower Lines
    If bOK = False Then Return False
    ' oPlot is used only inside this branch, so a caller passing Nothing for it must also pass
    ' False here, as GetEntryFilterData does.
    If bShouldPlot = True Then
      oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afLongIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0))
      oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afShortIndicator, manLineColor(1), manLineStyle(1), manLineWidth(1))
    End If

    ' Exit Gracefully 
    Return True

  End Function
#End Region


End Class
