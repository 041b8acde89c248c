' Plots, for each bar, how many bars separate it from the pivot bar that the intrinsic-trend
' calculation reports, and offers the same series as an entry filter. Plot and GetEntryFilterData
' both call CIntrinsicTrendBase.CalculateIndicator with the pivot-sense parameter, then
' CalculateLength on the pivot-bar array it fills. Plot then passes bands of 0 and the longest
' count to the plotter and draws the series one same-direction run at a time, colored by
' direction.
Imports CallaRo
Imports System.Drawing

Public Class CIntrinsicTrendIndLength
    Inherits CIndicatorBase

#Region "Initialization"
    ''' <summary>
    ''' Fills local metadata arrays and passes them to the base initializers. Entries never set keep
    ''' VB defaults: both line styles take the enum's zero value, the parameter minimum is 0 and
    ''' optimization is left False. The single parameter defaults to 5 and steps by 1 up to 10.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        Const psNAME As String = "Intrinsic Trend Length"
        Const psSHORT_DESC As String = "IT-Len"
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
    ''' Rejects a pivot-sense value below 2 and writes sErrorDescription only in that case.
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

        'Length
        Dim afLength() As Single = Nothing

        Dim anColor(oDP.NumRec - 1) As Integer
        Dim afUpperBand(oDP.NumRec - 1) As Single
        Dim afLowerBand(oDP.NumRec - 1) As Single
        ' Starts at 0, so the upper band is the largest value in afLength and is never negative.
        Dim nMaxLength As Integer

        Dim nPivotSense As Single = ParameterValue(0)
        Dim nMinimumTrendLength As Single = 0

        ' Fills the direction flags and the pivot-bar array by reference; a False result ends Plot
        ' before anything is drawn. The loops below index these arrays up to oDP.NumRec - 1.
        If Not (CIntrinsicTrendBase.CalculateIndicator(oDP, oIndicators, nPivotSense, nMinimumTrendLength, afCenter, afUpper, afLower, abLong, anPivotBar, afNonTriggerSlope)) Then
            Return
        End If

        If Not (CalculateLength(anPivotBar, afLength)) Then
            Return
        End If

        'Plot length
        'Plot upper and lower bands
        For nID = 0 To oDP.NumRec - 1
            ' CInt is exact here, since each length is a difference of two integers.
            If (afLength(nID) > nMaxLength) Then nMaxLength = CInt(afLength(nID))
        Next nID

        ' Constant bands, 0 below and the longest length above, passed to every plot call.
        For nID = 0 To oDP.NumRec - 1
            afLowerBand(nID) = 0
            afUpperBand(nID) = nMaxLength
        Next nID

        Dim nStart As Integer = 0

        ' Draws each run of equal direction with one call. Example, five bars flagged long, long,
        ' short, short, short: at bar 2 the flag changes, so bars 0..1 are drawn and nStart
        ' becomes 2; at bar 4, the last, bars 2..4 are drawn. A change on the last bar fires both
        ' calls and draws that bar alone.
        For nID = 1 To oDP.NumRec - 1
            ' Color is picked per bar from the two line colors, while style and width always come
            ' from the first line. Bar 0 keeps color value 0.
            anColor(nID) = IIf(abLong(nID), manLineColor(0), manLineColor(1))

            If (abLong(nID) <> abLong(nID - 1)) Then
                oPlot.PlotFullIndicatorWithColors(nStart, nID - 1, afLength, anColor, manLineStyle(0), manLineWidth(0), afLowerBand, afUpperBand)
                nStart = nID
            End If

            If (nID = oDP.NumRec - 1) Then
                oPlot.PlotFullIndicatorWithColors(nStart, nID, afLength, anColor, manLineStyle(0), manLineWidth(0), afLowerBand, afUpperBand)
            End If
        Next nID

        'Plot a zero line
        oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afLowerBand, Pens.Black.Color.ToArgb, enuLineStyle.Solid, 1, afLowerBand, afUpperBand)
    End Sub

    ''' <summary>
    ''' Runs the same two steps as Plot without drawing and returns the length series as both
    ''' filters, each its own clone, with bSeperateArrays False. A failed step returns False and
    ''' leaves the ByRef arguments untouched.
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

        'Length
        Dim anColor(oDP.NumRec - 1) As Integer
        Dim afLength() As Single = Nothing

        Dim nPivotSense As Single = ParameterValue(0)
        Dim nMinimumTrendLength As Single = 0

        If Not (CIntrinsicTrendBase.CalculateIndicator(oDP, oIndicators, nPivotSense, nMinimumTrendLength, afCenter, afUpper, afLower, abLong, anPivotBar, afNonTriggerSlope)) Then
            Return False
        End If

        If Not (CalculateLength(anPivotBar, afLength)) Then
            Return False
        End If

        afLongIndicator = afLength.Clone()
        afShortIndicator = afLength.Clone()
        bSeperateArrays = False
        Return True
    End Function

#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Each bar's value is its index minus anPivotBar at that index, so a pivot at bar 40 gives 7
    ''' at bar 47 and 0 on bar 40. The output is sized from anPivotBar, bar 0 is skipped and stays
    ''' 0, and the result is always True.
    ''' </summary>
    Private Function CalculateLength(ByVal anPivotBar() As Integer, ByRef afLength() As Single) As Boolean
        Dim bOK As Boolean
        Dim nID As Integer
        Dim nNumRec As Integer = anPivotBar.Length - 1

        ReDim afLength(nNumRec)

        For nID = 1 To nNumRec
            afLength(nID) = nID - anPivotBar(nID)
        Next nID

        bOK = True

        Return bOK
    End Function

#End Region

End Class
