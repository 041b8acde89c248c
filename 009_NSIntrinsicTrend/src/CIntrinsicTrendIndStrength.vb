' Rates from 0 to 100 how much of the close's averaged distance from the intrinsic trend's center
' line lies on the side of the current trend direction, and offers that rating as an entry filter.
' Plot and GetEntryFilterData both call CIntrinsicTrendBase.CalculateIndicator with the pivot
' sense, then CalculateStrength with the center line, direction flags, closes and the Periods
' parameter. CalculateStrength keeps exponential averages of the distance above and below the
' center and restarts them at each change of direction. Plot draws colored histogram runs in a
' fixed 0 to 100 range with a black line at 50.
Imports CallaRo
Imports System.Drawing

Public Class CIntrinsicTrendIndStrength
    Inherits CIndicatorBase

#Region "Initialization"
    ''' <summary>
    ''' Two parameters: index 0 is the pivot sense (default 5, up to 10) and index 1 is an integer
    ''' Periods (default 14, up to 50), both stepped by 1; unset entries keep VB defaults.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        Const psNAME As String = "Intrinsic Trend Strength"
        Const psSHORT_DESC As String = "ITST"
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
    ''' Only Periods is checked; a value of at least 2 keeps the smoothing weight 2 / (Periods + 1)
    ''' at or below 2/3. The pivot sense passes unchecked.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        If (ParameterValue(1) >= 2) Then
            Return True
        End If

        sErrorDescription = "Periods cannot be less than two."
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

        'Strength
        Dim afStrength() As Single = Nothing

        Dim anColor(oDP.NumRec - 1) As Integer
        Dim afUpperBand(oDP.NumRec - 1) As Single
        Dim afLowerBand(oDP.NumRec - 1) As Single
        Dim afZeroLine(oDP.NumRec - 1) As Single

        Dim nPivotSense As Single = ParameterValue(0)
        Dim nMinimumTrendLength As Single = 0
        Dim nPeriods As Integer = ParameterValue(1)

        If Not (CIntrinsicTrendBase.CalculateIndicator(oDP, oIndicators, nPivotSense, nMinimumTrendLength, afCenter, afUpper, afLower, abLong, anPivotBar, afNonTriggerSlope)) Then
            Return
        End If

        ' Strength is built from the center line and the bar closes; a False result from either
        ' step ends Plot before drawing.
        If Not (CalculateStrength(afCenter, abLong, oDP.arrClose, nPeriods, afStrength)) Then
            Return
        End If

        'Plot Strength
        'Plot upper and lower bands
        For nID = 0 To oDP.NumRec - 1
            ' Fixed range of 0 to 100, with the reference line at 50, the value every new run
            ' starts from.
            afUpperBand(nID) = 100
            afLowerBand(nID) = 0
            afZeroLine(nID) = 50
        Next nID

        Dim nStart As Integer = 0

        ' Runs are split as in the other trend indicators, here drawn as histograms with 50 passed
        ' as the same level as the reference line.
        For nID = 1 To oDP.NumRec - 1
            anColor(nID) = IIf(abLong(nID), manLineColor(0), manLineColor(1))

            If (abLong(nID) <> abLong(nID - 1)) Then
                oPlot.PlotFullHistogramWithColors(nStart, nID - 1, 50, afStrength, anColor, manLineStyle(0), manLineWidth(0), afUpperBand, afLowerBand)
                nStart = nID
            End If

            If (nID = oDP.NumRec - 1) Then
                oPlot.PlotFullHistogramWithColors(nStart, nID, 50, afStrength, anColor, manLineStyle(0), manLineWidth(0), afUpperBand, afLowerBand)
            End If
        Next nID

        'Plot a zero line
        oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afZeroLine, Pens.Black.Color.ToArgb, enuLineStyle.Solid, 1, afUpperBand, afLowerBand)
    End Sub

    ''' <summary>
    ''' Same two steps as Plot without drawing; the strength series is cloned into both the long and
    ''' short outputs and bSeperateArrays is set False.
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

        'Strength
        Dim anColor(oDP.NumRec - 1) As Integer
        Dim afStrength() As Single = Nothing

        Dim nPivotSense As Single = ParameterValue(0)
        Dim nMinimumTrendLength As Single = 0
        Dim nPeriods As Integer = ParameterValue(1)

        If Not (CIntrinsicTrendBase.CalculateIndicator(oDP, oIndicators, nPivotSense, nMinimumTrendLength, afCenter, afUpper, afLower, abLong, anPivotBar, afNonTriggerSlope)) Then
            Return False
        End If

        If Not (CalculateStrength(afCenter, abLong, oDP.arrClose, nPeriods, afStrength)) Then
            Return False
        End If

        afLongIndicator = afStrength.Clone()
        afShortIndicator = afStrength.Clone()
        bSeperateArrays = False

        Return True
    End Function
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Returns one reading per bar between 0 and 100. The output is sized from afCenter, abLong and
    ''' afClose must cover as many bars, bar 0 stays 0 and the result is always True.
    ''' </summary>
    Private Function CalculateStrength(ByVal afCenter() As Single, _
                                       ByVal abLong() As Boolean, _
                                       ByVal afClose() As Single, _
                                       ByVal nPeriods As Integer, _
                                       ByRef afStrength() As Single) As Boolean
        Dim bOK As Boolean
        Dim nID As Integer
        Dim nNumRec As Integer = afCenter.Length - 1
        Dim fWeighing As Single

        ReDim afStrength(nNumRec)

        ' Exponential weight; the default of 14 periods gives 2/15, about 0.133.
        fWeighing = 2 / (nPeriods + 1)

        ' These averages carry over from bar to bar and start at 0, so bars before the first
        ' direction change average up from zero.
        Dim fDistanceUp As Single
        Dim fDistanceDown As Single

        'Get the distance up and down
        For nID = 1 To nNumRec
            ' On a change of direction both averages restart from this bar's raw distances and the
            ' reading is set to a neutral 50, whatever those distances are.
            If (abLong(nID) <> abLong(nID - 1)) Then
                fDistanceUp = Math.Max(0, (afClose(nID) - afCenter(nID)))
                fDistanceDown = Math.Max(0, (afCenter(nID) - afClose(nID)))

                afStrength(nID) = 50
            ElseIf (abLong(nID)) Then
                fDistanceUp = fWeighing * Math.Max(0, (afClose(nID) - afCenter(nID))) + (1 - fWeighing) * (fDistanceUp)
                fDistanceDown = fWeighing * Math.Max(0, (afCenter(nID) - afClose(nID))) + (1 - fWeighing) * (fDistanceDown)

                afStrength(nID) = 100 * fDistanceUp / (fDistanceDown + fDistanceUp)
            Else
                ' Short bars update the same averages but report the downside share, so closes
                ' that stay below the center push the reading toward 100.
                fDistanceUp = fWeighing * Math.Max(0, (afClose(nID) - afCenter(nID))) + (1 - fWeighing) * (fDistanceUp)
                fDistanceDown = fWeighing * Math.Max(0, (afCenter(nID) - afClose(nID))) + (1 - fWeighing) * (fDistanceDown)

                afStrength(nID) = 100 * fDistanceDown / (fDistanceDown + fDistanceUp)
            End If
        Next nID

        bOK = True

        Return bOK
    End Function
#End Region

End Class
