Imports CallaRo


''' <summary>
''' Trend indicator that draws pivot points as one zigzag polyline on the price pane. It has no
''' entry filter and no timeframe, market vision or heatmap support.
''' </summary>
Public NotInheritable Class CPivotPoints
  Inherits CIndicatorBase


#Region "Indicator Initialization"
  ''' <summary>
  ''' One integer "Periods" parameter: default 7, display range 3 to 128, optimized from 3 to 64
  ''' in steps of 1.
  ''' </summary>
  Public Sub New()

    ' Initialize Indicator Properties
    InitializeIndicator(enuIndicatorType.Trend)

    ' Initialize Indicator Description
    InitializeDescription("Pivot Points", "PIVOTS", "")

    ' Initialize Display Settings
    InitializeDisplaySettings(1, {"Indicator"}, {Color.FromArgb(0, 0, 192)}, New enuLineStyle(0) {}, Nothing)

    ' Initialize Parameters
    InitializeParameters(1, {"Periods"}, {enuParamType.Integer}, {7})

    ' Initialize Parameter Display Settings
    InitializeParameterDisplaySettings({3.0F}, {128.0F}, Nothing, Nothing, Nothing, Nothing)

    ' Initialize Optimization Settings
    InitializeOptimization({3.0F}, {64.0F}, {1.0F}, {True})

  End Sub
#End Region


#Region "Indicator Drawing"
  Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)

    ' Draws the Indicator and/or Signal based on the defined parameters
    Dim anX() As Integer
    Dim afY() As Single
    Dim nNumPoints As Integer
    ' Nothing is drawn when no pivot is found or when no point is kept after scaling.
    If GetPivotPoints(oDP, anX, afY, nNumPoints) = False Then Exit Sub
    ' CShort throws an OverflowException if there are more than 32767 points.
    oPlot.PlotPricePolyLine(anX, afY, CShort(nNumPoints), manLineColor(0), manLineStyle(0), manLineWidth(0))

  End Sub
#End Region


#Region "Indicator Parameter Validation"
  ''' <summary>
  ''' Only zero or negative periods are rejected, so fractional values pass.
  ''' </summary>
  Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

    ' Check for Invalid Parameters
    If mafParamValue(0) <= 0.0F Then
      sErrorDescription = "Invalid periods value: " & mafParamValue(0)
      Return False
    End If

    Return True

  End Function
#End Region


#Region "Indicator Entry Filter Data"
  Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

    ' Does Not Support Signal Filters
    Return False

  End Function
#End Region

#Region "Indicator Optimization Properties"
  Public Overrides ReadOnly Property SupportsTimeframe As Boolean
    Get
      Return False
    End Get
  End Property

  Public Overrides ReadOnly Property SupportsMarketVision As Boolean
    Get
      Return False
    End Get
  End Property
#End Region

#Region "Indicator Heatmap Properties"
  Public Overrides ReadOnly Property SupportsHeatmap As Boolean
    Get
      Return False
    End Get
  End Property

#End Region


#Region "Private Methods"
  ''' <summary>
  ''' The calculation's first integer array is used as the peak bar indices and its second as the
  ''' valley bar indices.
  ''' </summary>
  Private Function GetPivotPoints(ByVal oDP As COTDPBase, ByRef anX() As Integer, ByRef afY() As Single, ByRef nNumPoints As Integer) As Boolean

    ' Get the Calculation
    Dim afTempParamValue() As Single = {mafParamValue(0)}
    Dim oCalc As CCalculationsBase
    oCalc = oDP.GetDPCalculation(enuDPCalculationType.PivotPoints, enuTerm.Bars, afTempParamValue)

    ' Convert the Calculation to ZigZag Data
    Dim anPeaks() As Integer = oCalc.ArrayIntegerData(0)
    Dim nNumPeaks As Integer = oCalc.ArrayNumRec(0)
    Dim anValleys() As Integer = oCalc.ArrayIntegerData(1)
    Dim nNumValleys As Integer = oCalc.ArrayNumRec(1)
    ' Fails only when both lists are empty. One empty list still goes on to scaling.
    If nNumPeaks = 0 And nNumValleys = 0 Then Return False

    ' Convert the ZigZag Data to Drawing Data
    ScalePivotPoints(oDP, anPeaks, anValleys, nNumValleys, anX, afY, nNumPoints)

    ' Succeeds only if at least one point was kept.
    Return (nNumPoints > 0)
  End Function

  ''' <summary>
  ''' Walks the peak and valley lists from the last entry back to the first, merging them by bar
  ''' index from later to earlier bars. A negative index ends a list. The result is reversed so X
  ''' ascends.
  ''' </summary>
  Private Shared Sub ScalePivotPoints(ByVal oDP As CNSDPBase, ByRef anPeaks() As Integer, ByRef anValleys() As Integer, ByVal nNumZZ As Integer, ByRef anX() As Integer, ByRef afY() As Single, ByRef nNumPoints As Long)
    Dim nPeak As Integer
    Dim nValley As Integer
    Dim nNdx As Integer
    Dim nPeakNdx As Integer
    Dim nValleyNdx As Integer
    Dim fpHigh As Single
    Dim fpLow As Single
    Dim bHigh As Boolean

    ' Initialize Method Variables
    nNumPoints = 0
    ' With a zero count, nNumPoints stays 0 and the arrays are left as they were.
    If nNumZZ = 0 Then Exit Sub

    ' Allocate Space for the Scaled Points
    ReDim anX(nNumZZ - 1)
    ReDim afY(nNumZZ - 1)

    ' Initialize Local Variables for the First Peak / Valley Pair
    nPeakNdx = nNumZZ - 1
    nValleyNdx = nNumZZ - 1
    nPeak = anPeaks(nPeakNdx)
    nValley = anValleys(nValleyNdx)

    ' Set the First Point to Be Drawn
    If (nPeak >= 0) Or (nValley >= 0) Then
      If nPeak > nValley Then

        ' Set the First Point
        fpHigh = oDP.High(nPeak)
        ' The opposite extreme is seeded one price unit away so the first comparison in the loop
        ' has a value. For example, a first high of 50 gives fpLow 49.
        fpLow = fpHigh - 1
        nNdx = nPeak
        anX(nNumPoints) = nNdx
        afY(nNumPoints) = fpHigh
        nNumPoints = nNumPoints + 1

        ' Advance Peak to the Next Unique Peak
        Do
          nPeakNdx = nPeakNdx - 1
        Loop While (nPeak = anPeaks(nPeakNdx))
        nPeak = anPeaks(nPeakNdx)
        bHigh = True
      Else

        ' Set the First Point With A Valley
        fpLow = oDP.Low(nValley)
        fpHigh = fpLow + 1
        nNdx = nValley
        anX(nNumPoints) = nNdx
        afY(nNumPoints) = fpLow
        nNumPoints = nNumPoints + 1

        ' Advance Valley to the Next Unique Valley
        Do
          nValleyNdx = nValleyNdx - 1
        Loop While (nValley = anValleys(nValleyNdx))
        nValley = anValleys(nValleyNdx)
        bHigh = False
      End If
    End If

    ' Begin Scaling the Peaks and Valleys
    Do While (nPeak >= 0) Or (nValley >= 0)

      ' A peak is taken when it lies at a later bar, or at the same bar when the previous point
      ' was a valley. This keeps tied pivots alternating.
      If (nPeak > nValley) Or ((nPeak = nValley) And (Not bHigh)) Then

        ' Calculate the Next Peak High
        fpHigh = oDP.High(nPeak)
        nNdx = nPeak
        bHigh = True
        ' A peak is kept only above the last valley low examined. That low is updated even when
        ' the valley was not drawn, and the walk advances either way.
        If fpHigh > fpLow Then

          ' Add This Peak High
          anX(nNumPoints) = nNdx
          afY(nNumPoints) = fpHigh
          nNumPoints = nNumPoints + 1
        End If

        ' Advance Peak to the Next Unique Peak
        Do
          nPeakNdx = nPeakNdx - 1
        Loop While (nPeak = anPeaks(nPeakNdx))
        nPeak = anPeaks(nPeakNdx)
      Else

        ' Calculate the Next Valley Low
        fpLow = oDP.Low(nValley)
        nNdx = nValley
        bHigh = False
        ' A valley is kept only below the last peak high examined.
        If fpLow < fpHigh Then

          ' Add This Valley Low
          anX(nNumPoints) = nNdx
          afY(nNumPoints) = fpLow
          nNumPoints = nNumPoints + 1
        End If

        ' Advance Valley to the Next Unique Valley
        Do
          nValleyNdx = nValleyNdx - 1
        Loop While (nValley = anValleys(nValleyNdx))
        nValley = anValleys(nValleyNdx)
      End If
    Loop

    ' Remove Superfluous Points
    If nNumPoints > 0 Then
      ' The arrays are trimmed to the points used, then reversed so the polyline runs from the
      ' earliest bar to the latest.
      ReDim Preserve anX(nNumPoints - 1)
      ReDim Preserve afY(nNumPoints - 1)
      Array.Reverse(anX)
      Array.Reverse(afY)
    Else
      ' With no points both arrays become Nothing.
      anX = Nothing
      afY = Nothing
    End If

  End Sub
#End Region

End Class
