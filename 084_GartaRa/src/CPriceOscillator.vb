' Plots a price oscillator that the indicator library computes from closing prices with a short
' and a long period, and returns that same series for entry filters. Plot and GetEntryFilterData
' make the identical library call, using parameter 0 as the short period and parameter 1 as the
' long. ValidParameters requires both periods to be at least 1 and the short period to be strictly
' below the long.
Imports CallaRo

Public NotInheritable Class CPriceOscillator
  Inherits CIndicatorBase


#Region "Indicator Initialization"
  ''' <summary>
  ''' Defaults are 1 short and 25 long periods, with display ranges of 1 to 100 for both.
  ''' Optimization sweeps the short period from 1 to 5 in steps of 1 and the long period from 5 to
  ''' 35 in steps of 5.
  ''' </summary>
  Public Sub New()

    ' Initialize Indicator Properties
    InitializeIndicator(enuIndicatorType.Volatility)

    ' Initialize Indicator Description
    InitializeDescription("Price Oscillator", "PRO", "")

    ' Initialize Display Settings
    InitializeDisplaySettings(1, {"Indicator"}, {Color.Orange})

    ' Initialize Parameters
    InitializeParameters(2, _
                         {"Short Periods", "Long Periods"}, _
                         {enuParamType.Integer, enuParamType.Integer}, _
                         {1, 25})

    ' Initialize Parameter Display Values
    InitializeParameterDisplaySettings({1.0F, 1.0F}, {100.0F, 100.0F}, Nothing, Nothing, Nothing, Nothing)

    ' Initialize Optimization Properties
    InitializeOptimization({1.0F, 5.0F}, {5.0F, 35.0F}, {1.0F, 5.0F}, {True, True})

  End Sub
#End Region

#Region "Indicator Drawing"
  Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)

    ' Draws the Indicator and/or Signal based on the defined parameters
    With oDP
      Dim afPrice() As Single
      ' The library's result decides everything: on False nothing is drawn. On True the same array
      ' serves as the line and as both scale-bound arrays for auto scaling.
      If oIndicators.indPriceOscillator(0, .NumRec, .ArrClose, mafParamValue(0), mafParamValue(1), afPrice) = True Then
        oPlot.PlotFullIndicator(0, .NumRec - 1, afPrice, manLineColor(0), manLineStyle(0), manLineWidth(0), afPrice, afPrice)
        oPlot.PlotFullScaleAuto(afPrice, afPrice)
      End If
    End With

  End Sub
#End Region

#Region "Indicator Parameter Validation"
  Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

    ' Check for Invalid Parameters
    If mafParamValue(0) < 1 Then
      sErrorDescription = "Short Periods cannot be less than one (1)."
      Return False
    End If
    If mafParamValue(1) < 1 Then
      sErrorDescription = "Long Periods cannot be less than one (1)."
      Return False
    End If
    ' Equal periods are rejected too, so 10 and 10 fail while 9 and 10 pass.
    If mafParamValue(0) >= mafParamValue(1) Then
      sErrorDescription = "Short Periods cannot equal or be greater than Long Periods."
      Return False
    End If

    Return True

  End Function
#End Region

#Region "Indicator Entry Filter Data"
  Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

    ' Returns the Long and Short Indicators Used for Entry Filters
    With oDP

      ' Get the Long Indicator Only
      GetEntryFilterData = oIndicators.indPriceOscillator(0, .NumRec, .ArrClose, mafParamValue(0), mafParamValue(1), afLongIndicator)
      If GetEntryFilterData = True Then
        ' The short filter receives the same array reference as the long one rather than a
        ' separate series.
        afShortIndicator = afLongIndicator
      End If
      ' This is set on every path, including when the calculation fails.
      bSeperateArrays = False

    End With

  End Function
#End Region

End Class
