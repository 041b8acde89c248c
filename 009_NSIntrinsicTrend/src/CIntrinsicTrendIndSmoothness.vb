' Plots the intrinsic trend's non-trigger slope as a histogram scaled by 100 and signed by trend
' direction, and offers the same series as an entry filter. Plot and GetEntryFilterData both call
' CIntrinsicTrendBase.CalculateIndicator with the pivot-sense parameter, then CalculateStability
' on the slope and direction arrays it fills. Plot fixes its range at -100 to 100 and draws one
' colored histogram segment per run of same-direction bars, followed by a black line at 0.
Imports CallaRo
Imports System.Drawing

Public Class CIntrinsicTrendIndSmoothness
    Inherits CIndicatorBase

#Region "Initialization"
    ''' <summary>
    ''' Same metadata layout as CIntrinsicTrendIndLength: two direction-colored lines and one
    ''' pivot-sense parameter with default 5, step 1 and maximum 10. Unset entries keep VB defaults,
    ''' so optimization stays off.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        Const psNAME As String = "Intrinsic Trend Smoothness"
        Const psSHORT_DESC As String = "ITSM"
        Const psLONG_DESC As String = psNAME

        Const pnNUM_LINE_NAMES As Integer = 2
        Dim asLineNames(pnNUM_LINE_NAMES - 1) As String
        Dim apenuLineColors(pnNUM_LINE_NAMES - 1) As Color
        Dim apenuLineStyles(pnNUM_LINE_NAMES - 1) As enuLineStyle
        Dim anLineWidths(pnNUM_LINE_NAMES - 1) As Short

        Const pnNUM_PARAMS As Integer = 1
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

        afParamDefaultValues(0) = 5

        afParamOptimizationMaximumValues(0) = 10

        afParamMaximumValues(0) = 10

        afParamIncrements(0) = 1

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
    ''' Accepts the pivot-sense value only when it is at least 2; on rejection it sets
    ''' sErrorDescription and returns False.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        If (ParameterValue(0) >= 2) Then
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

        'Smoothness
        Dim afSmoothness() As Single = Nothing

        Dim anColor(oDP.NumRec - 1) As Integer
        ' Never written, so every entry stays 0 and the reference line lies at zero.
        Dim afZeroLine(oDP.NumRec - 1) As Single
        Dim afUpperBand(oDP.NumRec - 1) As Single
        Dim afLowerBand(oDP.NumRec - 1) As Single

        Dim nPivotSense As Single = ParameterValue(0)
        Dim nMinimumTrendLength As Single = 0

        ' The range is fixed before any calculation, so it does not depend on the data; readings
        ' beyond plus or minus 100 exceed it.
        For nID = 0 To oDP.NumRec - 1
            afLowerBand(nID) = -100
            afUpperBand(nID) = 100
        Next nID

        ' A False result from either calculation ends Plot without drawing; the loop below indexes
        ' abLong and afSmoothness up to oDP.NumRec - 1.
        If Not (CIntrinsicTrendBase.CalculateIndicator(oDP, oIndicators, nPivotSense, nMinimumTrendLength, afCenter, afUpper, afLower, abLong, anPivotBar, afNonTriggerSlope)) Then
            Return
        End If

        If Not (CalculateStability(afNonTriggerSlope, abLong, afSmoothness)) Then
            Return
        End If

        'Plot smoothness
        Dim nStart As Integer = 0

        ' Same run splitting as in CIntrinsicTrendIndLength: each change of abLong closes the
        ' previous run at the bar before it, and the last bar closes the final run. This passes 0
        ' where the Strength and Quality indicators pass 50, the level each draws its reference
        ' line at; style and width come from the first line.
        For nID = 1 To oDP.NumRec - 1
            anColor(nID) = IIf(abLong(nID), manLineColor(0), manLineColor(1))

            If (abLong(nID) <> abLong(nID - 1)) Then
                oPlot.PlotFullHistogramWithColors(nStart, nID - 1, 0, afSmoothness, anColor, manLineStyle(0), manLineWidth(0), afLowerBand, afUpperBand)
                nStart = nID
            End If

            If (nID = oDP.NumRec - 1) Then
                oPlot.PlotFullHistogramWithColors(nStart, nID, 0, afSmoothness, anColor, manLineStyle(0), manLineWidth(0), afLowerBand, afUpperBand)
            End If
        Next nID

        'Plot a zero line
        oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afZeroLine, Pens.Black.Color.ToArgb, enuLineStyle.Solid, 1, afLowerBand, afUpperBand)
    End Sub

    ''' <summary>
    ''' Runs the same two steps as Plot without drawing and returns the scaled slope as both the
    ''' long and short filter, each a separate clone, with bSeperateArrays False.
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

        'Smoothness
        Dim anColor(oDP.NumRec - 1) As Integer
        Dim afSmoothness() As Single = Nothing

        Dim nPivotSense As Single = ParameterValue(0)
        Dim nMinimumTrendLength As Single = 0

        If Not (CIntrinsicTrendBase.CalculateIndicator(oDP, oIndicators, nPivotSense, nMinimumTrendLength, afCenter, afUpper, afLower, abLong, anPivotBar, afNonTriggerSlope)) Then
            Return False
        End If

        If Not (CalculateStability(afNonTriggerSlope, abLong, afSmoothness)) Then
            Return False
        End If

        afLongIndicator = afSmoothness.Clone()
        afShortIndicator = afSmoothness.Clone()
        bSeperateArrays = False
        Return True
    End Function
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Multiplies each bar's input by 100 on long bars and by -100 on short bars, so 0.8 gives 80
    ''' in a long trend and -80 in a short one, while a negative input in a short trend turns
    ''' positive. The output is sized from afR, abLong must be at least as long, bar 0 stays 0 and
    ''' the result is always True.
    ''' </summary>
    Private Function CalculateStability(ByVal afR() As Single, ByVal abLong() As Boolean, ByRef afStability() As Single) As Boolean
        Dim bOK As Boolean
        Dim nID As Integer
        Dim nNumRec As Integer = afR.Length - 1

        ReDim afStability(nNumRec)

        For nID = 1 To nNumRec
            If (abLong(nID)) Then
                afStability(nID) = 100 * afR(nID)
            Else
                afStability(nID) = -100 * afR(nID)
            End If
        Next nID

        bOK = True

        Return bOK
    End Function

#End Region

End Class
