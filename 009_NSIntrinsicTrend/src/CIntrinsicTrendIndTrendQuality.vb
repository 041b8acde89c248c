' Rates from 0 to 100 how much of the close's averaged distance from a reference band lies on the
' side of the current trend, measuring from the lower band in a long trend and from the upper band
' in a short one, and offers that rating as an entry filter. Plot and GetEntryFilterData both call
' CIntrinsicTrendBase.CalculateIndicator with pivot sense and Bandwidth, then CalculateQuality
' with the bands, direction flags, closes and Periods. CalculateQuality keeps exponential averages
' of the distance above and below the band, restarting them at each change of direction. Plot
' draws colored histogram runs in a fixed 0 to 100 range with a black line at 50.
Imports CallaRo
Imports System.Drawing

Public Class CIntrinsicTrendIndTrendQuality
    Inherits CIndicatorBase

#Region "Initialization"
    ''' <summary>
    ''' Three parameters: pivot sense (default 5, up to 10), Bandwidth (default 2, up to 5) and an
    ''' integer Periods (default 14, up to 50), each stepped by 1; unset entries keep VB defaults.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        Const psNAME As String = "Intrinsic Trend Quality"
        Const psSHORT_DESC As String = "ITQ"
        Const psLONG_DESC As String = psNAME

        Const pnNUM_LINE_NAMES As Integer = 2
        Dim asLineNames(pnNUM_LINE_NAMES - 1) As String
        Dim apenuLineColors(pnNUM_LINE_NAMES - 1) As Color
        Dim apenuLineStyles(pnNUM_LINE_NAMES - 1) As enuLineStyle
        Dim anLineWidths(pnNUM_LINE_NAMES - 1) As Short

        Const pnNUM_PARAMS As Integer = 3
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
        asParamNames(1) = "Bandwidth"
        asParamNames(2) = "Periods"

        apenuParamTypes(2) = enuParamType.Integer

        afParamDefaultValues(0) = 5
        afParamDefaultValues(1) = 2
        afParamDefaultValues(2) = 14

        afParamOptimizationMaximumValues(0) = 10
        afParamOptimizationMaximumValues(1) = 5
        afParamOptimizationMaximumValues(2) = 50

        afParamMaximumValues(0) = 10
        afParamMaximumValues(1) = 5
        afParamMaximumValues(2) = 50

        afParamIncrements(0) = 1
        afParamIncrements(1) = 1
        afParamIncrements(2) = 1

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
    ''' Only Periods, at index 2, is held to the minimum of 2; pivot sense and Bandwidth pass
    ''' through unchecked.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        If (ParameterValue(2) >= 2) Then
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

        'TQ
        Dim afQuality() As Single = Nothing

        Dim anColor(oDP.NumRec - 1) As Integer
        Dim afUpperBand(oDP.NumRec - 1) As Single
        Dim afLowerBand(oDP.NumRec - 1) As Single
        Dim afZeroLine(oDP.NumRec - 1) As Single

        Dim nPivotSense As Single = ParameterValue(0)
        ' Unlike the other trend indicators, which pass 0 here, this passes the Bandwidth
        ' parameter as the minimum trend length argument.
        Dim nMinimumTrendLength As Single = ParameterValue(1)
        Dim nPeriods As Integer = ParameterValue(2)

        If Not (CIntrinsicTrendBase.CalculateIndicator(oDP, oIndicators, nPivotSense, nMinimumTrendLength, afCenter, afUpper, afLower, abLong, anPivotBar, afNonTriggerSlope)) Then
            Return
        End If

        ' Quality needs the upper and lower bands rather than the center line; a False result from
        ' either step ends Plot before drawing.
        If Not (CalculateQuality(afUpper, afLower, abLong, oDP.arrClose, nPeriods, afQuality)) Then
            Return
        End If

        'Plot quality
        'Plot upper and lower bands
        For nID = 0 To oDP.NumRec - 1
            ' Fixed range of 0 to 100; 50 is the reference level and the value each new run starts
            ' at.
            afUpperBand(nID) = 100
            afLowerBand(nID) = 0
            afZeroLine(nID) = 50
        Next nID

        Dim nStart As Integer = 0

        ' Same run splitting as the other trend indicators, drawn as histograms from the 50 level
        ' with the first line's style and width.
        For nID = 1 To oDP.NumRec - 1
            anColor(nID) = IIf(abLong(nID), manLineColor(0), manLineColor(1))

            If (abLong(nID) <> abLong(nID - 1)) Then
                oPlot.PlotFullHistogramWithColors(nStart, nID - 1, 50, afQuality, anColor, manLineStyle(0), manLineWidth(0), afUpperBand, afLowerBand)
                nStart = nID
            End If

            If (nID = oDP.NumRec - 1) Then
                oPlot.PlotFullHistogramWithColors(nStart, nID, 50, afQuality, anColor, manLineStyle(0), manLineWidth(0), afUpperBand, afLowerBand)
            End If
        Next nID

        'Plot a zero line
        oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afZeroLine, Pens.Black.Color.ToArgb, enuLineStyle.Solid, 1, afUpperBand, afLowerBand)
    End Sub

    ''' <summary>
    ''' Repeats Plot's two steps without drawing and returns clones of the quality series for both
    ''' long and short, with bSeperateArrays False.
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

        'TQ
        Dim anColor(oDP.NumRec - 1) As Integer
        Dim afQuality() As Single = Nothing

        Dim nPivotSense As Single = ParameterValue(0)
        Dim nMinimumTrendLength As Single = ParameterValue(1)
        Dim nPeriods As Integer = ParameterValue(2)

        If Not (CIntrinsicTrendBase.CalculateIndicator(oDP, oIndicators, nPivotSense, nMinimumTrendLength, afCenter, afUpper, afLower, abLong, anPivotBar, afNonTriggerSlope)) Then
            Return False
        End If

        If Not (CalculateQuality(afUpper, afLower, abLong, oDP.arrClose, nPeriods, afQuality)) Then
            Return False
        End If

        afLongIndicator = afQuality.Clone()
        afShortIndicator = afQuality.Clone()
        bSeperateArrays = False

        Return True
    End Function

#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Returns one rating per bar, sized from afUpper; afLower, abLong and afClose must cover as
    ''' many bars. Bar 0 stays 0 and the result is always True.
    ''' </summary>
    Private Function CalculateQuality(ByVal afUpper() As Single, _
                                      ByVal afLower() As Single, _
                                      ByVal abLong() As Boolean, _
                                      ByVal afClose() As Single, _
                                      ByVal nPeriods As Integer, _
                                      ByRef afQuality() As Single) As Boolean
        Dim bOK As Boolean
        Dim nID As Integer
        Dim nNumRec As Integer = afUpper.Length - 1
        Dim fWeighing As Single

        ReDim afQuality(nNumRec)

        fWeighing = 2 / (nPeriods + 1)

        ' The averages persist across bars and start at 0, so bars before the first direction
        ' change average up from zero.
        Dim fDistanceUp As Single
        Dim fDistanceDown As Single

        'Get the distance up and down
        For nID = 1 To nNumRec
            ' A switch to long restarts both averages from the close's distance to the lower band,
            ' and a switch to short from its distance to the upper band; either way the reading is
            ' a neutral 50. Testing the two directions separately lets each switch pick its own
            ' band.
            If (abLong(nID) And Not abLong(nID - 1)) Then
                fDistanceUp = Math.Max(0, (afClose(nID) - afLower(nID)))
                fDistanceDown = Math.Max(0, (afLower(nID) - afClose(nID)))

                afQuality(nID) = 50
            ElseIf (Not abLong(nID) And abLong(nID - 1)) Then
                fDistanceUp = Math.Max(0, (afClose(nID) - afUpper(nID)))
                fDistanceDown = Math.Max(0, (afUpper(nID) - afClose(nID)))

                afQuality(nID) = 50
            ElseIf (abLong(nID)) Then
                fDistanceUp = fWeighing * Math.Max(0, (afClose(nID) - afLower(nID))) + (1 - fWeighing) * (fDistanceUp)
                fDistanceDown = fWeighing * Math.Max(0, (afLower(nID) - afClose(nID))) + (1 - fWeighing) * (fDistanceDown)

                ' If both averages are 0, as when the close has sat exactly on the band since the
                ' switch, the Single division gives NaN instead of an error.
                afQuality(nID) = 100 * fDistanceUp / (fDistanceDown + fDistanceUp)
            Else
                ' Short bars measure against the upper band and report the downside share, so
                ' closes held below the upper band push the reading toward 100.
                fDistanceUp = fWeighing * Math.Max(0, (afClose(nID) - afUpper(nID))) + (1 - fWeighing) * (fDistanceUp)
                fDistanceDown = fWeighing * Math.Max(0, (afUpper(nID) - afClose(nID))) + (1 - fWeighing) * (fDistanceDown)

                afQuality(nID) = 100 * fDistanceDown / (fDistanceUp + fDistanceDown)
            End If
        Next nID

        bOK = True

        Return bOK
    End Function

#End Region

End Class
