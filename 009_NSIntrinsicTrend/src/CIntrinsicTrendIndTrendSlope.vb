' Plots the per-bar percentage rate of change of the intrinsic trend's center line within the
' current trend, and offers the same series as an entry filter. Plot and GetEntryFilterData both
' call CIntrinsicTrendBase.CalculateIndicator with the pivot sense, then CalculateSlope with the
' center line, direction flags and Periods. CalculateSlope measures from the bar where direction
' last changed until more than Periods bars have passed, and after that over a trailing window of
' Periods bars. Plot sizes a symmetric range from the mean absolute slope and draws one colored
' line segment per same-direction run, with a black line at 0.
Imports CallaRo
Imports System.Drawing

Public Class CIntrinsicTrendIndTrendSlope
    Inherits CIndicatorBase

#Region "Initialization"
    ''' <summary>
    ''' Two parameters: pivot sense (default 5, up to 10) and an integer Periods (default 14, up to
    ''' 50), both stepped by 1; unset entries keep VB defaults.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        Const psNAME As String = "Intrinsic Trend Slope"
        Const psSHORT_DESC As String = "ITSL"
        Const psLONG_DESC As String = psNAME

        Const pnNUM_LINE_NAMES As Integer = 2
        Dim asLineNames(pnNUM_LINE_NAMES - 1) As String
        Dim apenuLineColors(pnNUM_LINE_NAMES - 1) As Color
        Dim apenuLineStyles(pnNUM_LINE_NAMES - 1) As enuLineStyle
        Dim anLineWidths(pnNUM_LINE_NAMES - 1) As Short

        Const pnNUM_PARAMS As Integer = 2
        Dim asParamNames(pnNUM_PARAMS - 1) As String
        Dim apenuParamTypes(pnNUM_PARAMS - 1) As enuParamType
        Dim afParamDefaultValues(pnNUM_PARAMS - 1) As Single
        Dim afParamCurrentValues(pnNUM_PARAMS - 1) As Single
        Dim afParamMinimumValues(pnNUM_PARAMS - 1) As Single
        Dim afParamMaximumValues(pnNUM_PARAMS - 1) As Single
        Dim afParamOptimizationMaximumValues(pnNUM_PARAMS - 1) As Single
        Dim afParamIncrements(pnNUM_PARAMS - 1) As Single
        Dim abParamAllowOptimization(pnNUM_PARAMS - 1) As Boolean

        asLineNames(0) = "Long Line"
        asLineNames(1) = "Short Line"

        apenuLineColors(0) = Pens.Green.Color
        apenuLineColors(1) = Pens.Red.Color

        anLineWidths(0) = 1
        anLineWidths(1) = 1

        asParamNames(0) = "Major Pivot Sense"
        asParamNames(1) = "Periods"

        apenuParamTypes(1) = enuParamType.Integer

        afParamDefaultValues(0) = 5
        afParamDefaultValues(1) = 14

        afParamOptimizationMaximumValues(0) = 10
        afParamOptimizationMaximumValues(1) = 50

        afParamMaximumValues(0) = 10
        afParamMaximumValues(1) = 50

        afParamIncrements(0) = 1
        afParamIncrements(1) = 1

        InitializeIndicator(enuIndicatorType.PlotIndicator)
        InitializeDescription(psNAME, psSHORT_DESC, psLONG_DESC)
        InitializeDisplaySettings(pnNUM_LINE_NAMES, asLineNames, apenuLineColors, apenuLineStyles, anLineWidths)
        InitializeParameters(pnNUM_PARAMS, asParamNames, apenuParamTypes, afParamDefaultValues)
        InitializeParameterDisplaySettings(afParamCurrentValues, afParamMaximumValues)
        InitializeOptimization(afParamMinimumValues, afParamOptimizationMaximumValues, afParamIncrements, abParamAllowOptimization)
    End Sub
#End Region

#Region "Overridden Methods"
    ''' <summary>
    ''' Both pivot sense and Periods must be above 0, so a Periods of 1 is accepted here, unlike the
    ''' minimum of 2 in the other trend indicators.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        If (ParameterValue(0) > 0 And ParameterValue(1) > 0) Then
            Return True
        End If

        sErrorDescription = "Parameters cannot be zero."
        Return False

    End Function

    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase,
                              ByVal oIndicators As CallaRo.CIndicatorLibBase,
                              ByVal oPlot As CallaRo.CSystemPlotExBase,
                              ByVal oSignals As CallaRo.CVoteLineBase)
        Dim nID As Integer

        'ITT
        Dim afCenter() As Single = Nothing
        Dim afUpper() As Single = Nothing
        Dim afLower() As Single = Nothing
        Dim abLong() As Boolean = Nothing
        Dim anPivotBar() As Integer = Nothing
        Dim afNonTriggerSlope() As Single = Nothing

        'Slope
        Dim nMax As Single = 0
        Dim nMin As Single = 0
        Dim afSlope() As Single = Nothing

        Dim anColor(oDP.NumRec - 1) As Integer
        Dim afUpperBand(oDP.NumRec - 1) As Single
        Dim afLowerBand(oDP.NumRec - 1) As Single
        ' Never written, so the reference line lies at 0 across all bars.
        Dim afZeroLine(oDP.NumRec - 1) As Single

        Dim nPivotSense As Single = ParameterValue(0)
        Dim nMinimumTrendLength As Single = 0
        Dim nPeriods As Integer = ParameterValue(1)
        Dim nAveSlope As Single = 0

        If Not (CIntrinsicTrendBase.CalculateIndicator(oDP, oIndicators, nPivotSense, nMinimumTrendLength, afCenter, afUpper, afLower, abLong, anPivotBar, afNonTriggerSlope)) Then
            Return
        End If

        ' A False result from either step ends Plot before drawing; afSlope must cover oDP.NumRec
        ' bars for the loops below.
        If Not (CalculateSlope(afCenter, abLong, nPeriods, afSlope)) Then
            Return
        End If

        'Plot slope
        'Plot upper and lower bands
        For nID = 0 To oDP.NumRec - 1
            ' Sums absolute slopes over every bar; bar 0 adds 0.
            nAveSlope += Math.Abs(afSlope(nID))
        Next nID

        ' The band is 10 times the mean absolute slope over bars 1 onward, since bar 0 is always
        ' 0. Example: 101 bars whose absolute slopes sum to 50 give a mean of 0.5 and bands at +5
        ' and -5. With a single bar the divisor is held at 1.
        nMax = 10 * nAveSlope / Math.Max(1, oDP.NumRec - 1)
        nMin = -nMax

        For nID = 0 To oDP.NumRec - 1
            afUpperBand(nID) = nMax
            afLowerBand(nID) = nMin
        Next nID

        Dim nStart As Integer = 0

        ' Same run splitting as the other trend indicators, but drawn as a line rather than a
        ' histogram.
        For nID = 1 To oDP.NumRec - 1
            anColor(nID) = IIf(abLong(nID), manLineColor(0), manLineColor(1))

            If (abLong(nID) <> abLong(nID - 1)) Then
                oPlot.PlotFullIndicatorWithColors(nStart, nID - 1, afSlope, anColor, manLineStyle(0), manLineWidth(0), afLowerBand, afUpperBand)
                nStart = nID
            End If

            If (nID = oDP.NumRec - 1) Then
                oPlot.PlotFullIndicatorWithColors(nStart, nID, afSlope, anColor, manLineStyle(0), manLineWidth(0), afLowerBand, afUpperBand)
            End If
        Next nID

        'Plot a zero line
        oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afZeroLine, Pens.Black.Color.ToArgb, enuLineStyle.Solid, 1, afUpperBand, afLowerBand)
    End Sub

    ''' <summary>
    ''' Repeats Plot's two steps without drawing; the slope series is cloned into both outputs and
    ''' bSeperateArrays is set False. No band values are computed here.
    ''' </summary>
    Public Overrides Function GetEntryFilterData(ByVal oDP As CallaRo.CNSDPBase,
                                                 ByVal oIndicators As CallaRo.CIndicatorLibBase,
                                                 ByRef afLongIndicator() As Single,
                                                 ByRef afShortIndicator() As Single,
                                                 ByRef bSeperateArrays As Boolean) As Boolean
        'ITT
        Dim afCenter() As Single = Nothing
        Dim afUpper() As Single = Nothing
        Dim afLower() As Single = Nothing
        Dim abLong() As Boolean = Nothing
        Dim anPivotBar() As Integer = Nothing
        Dim afNonTriggerSlope() As Single = Nothing

        'Slope
        Dim anColor(oDP.NumRec - 1) As Integer
        Dim nMax As Single = 0
        Dim nMin As Single = 0
        Dim afSlope() As Single = Nothing

        Dim nPivotSense As Single = ParameterValue(0)
        Dim nMinimumTrendLength As Single = 0
        Dim nPeriods As Integer = ParameterValue(1)
        Dim nAveSlope As Single = 0

        If Not (CIntrinsicTrendBase.CalculateIndicator(oDP, oIndicators, nPivotSense, nMinimumTrendLength, afCenter, afUpper, afLower, abLong, anPivotBar, afNonTriggerSlope)) Then
            Return False
        End If

        If Not (CalculateSlope(afCenter, abLong, nPeriods, afSlope)) Then
            Return False
        End If

        afLongIndicator = afSlope.Clone()
        afShortIndicator = afSlope.Clone()
        bSeperateArrays = False

        Return True
    End Function
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' The output is sized from afCenter, abLong must cover as many bars, bar 0 stays 0 and the
    ''' result is always True.
    ''' </summary>
    Private Function CalculateSlope(ByVal afCenter() As Single, _
                                    ByVal abLong() As Boolean, _
                                    ByVal nPeriods As Integer, _
                                    ByRef afSlope() As Single) As Boolean

        Dim bOK As Boolean
        Dim nID As Integer
        ' Bar index where the direction last changed; it starts at 0, so bars before the first
        ' change measure from bar 0.
        Dim nPivot As Integer
        Dim nNumRec As Integer = afCenter.Length - 1

        ReDim afSlope(nNumRec)

        'Get the slope
        For nID = 1 To nNumRec
            ' The change bar itself reads 0 and becomes the new reference point.
            If (abLong(nID) <> abLong(nID - 1)) Then
                nPivot = nID
                afSlope(nID) = 0
            ElseIf (nID - nPivot > nPeriods) Then
                afSlope(nID) = 100 * (afCenter(nID) - afCenter(nID - nPeriods)) / (CSng(nPeriods) * afCenter(nID - nPeriods))
            ElseIf (afCenter(nPivot) > 0) Then
                afSlope(nID) = 100 * (afCenter(nID) - afCenter(nPivot)) / (CSng(nID - nPivot) * afCenter(nPivot))
            Else
                ' A pivot center of 0 or below yields a slope of 0 instead.
                afSlope(nID) = 0
            End If
        Next nID

        bOK = True

        Return bOK
    End Function


#End Region

End Class
