' Computes and draws a two-line random walk indicator, a high line and a low line, from each
' record's high, low and close prices. The constructor registers two line names and two parameters
' with their limits and optimization ranges, and marks the output as separate arrays. Plot and
' GetEntryFilterData both go through the private PlotIndicator. PlotIndicator checks the parameter
' values and the record count before calling the library's indRandomWalk, and only Plot asks it to
' draw.
Option Strict off
Option Explicit On

Public NotInheritable Class CRandomWalk : Inherits CallaRo.CIndicatorBase
'    Proprietary Parameters
    Private Const mnPARAM_MIN_PERIODS As Integer = 0
    Private Const mnPARAM_MAX_PERIODS As Integer = 1


    Public Sub New()
        Dim asVoteLine() As String = New String() {"High", "Low"}
        Dim aclrVoteLine() As Drawing.Color = New Drawing.Color() {Drawing.Color.Orange, Drawing.Color.Orange}
        ' Two elements, one per line, both left at the enum's default value.
        Dim aeLineStyle(1) As CallaRo.enuLineStyle

        Dim asParamName() As String = {"Min Periods", "Max Periods"}
        Dim aeParamType() As CallaRo.enuParamType = New CallaRo.enuParamType() {CallaRo.enuParamType.INPUT_TEXT_POSITIVE, CallaRo.enuParamType.INPUT_TEXT_POSITIVE}

        Dim afParamDefaultValue() As Single = New Single() {9, 14}
        Dim afOptimizeStart() As Single = New Single() {3, 3}
        Dim afOptimizeStop() As Single = New Single() {22, 22}
        Dim afOptimizeStep() As Single = New Single() {3, 3}
        Dim abCanRunOptimization() As Boolean = New Boolean() {True, True}

        Dim afMinValues() As Single = New Single() {3, 3}
        Dim afMaxValues() As Single = New Single() {22, 22}

        ' Tells the base class that the high and low lines are distinct arrays rather than one
        ' shared series.
        SeparateArrays = True

        ' Basic Info
        InitializeIndicator(CallaRo.enuIndicatorType.indDIRECT_TREND)

        InitializeDescription("Random Walk", "RWI", "")

        ' VoteLines
        InitializeDisplaySettings(UBound(asVoteLine) + 1, asVoteLine, aclrVoteLine, aeLineStyle)

        ' Parameters
        InitializeParameters(UBound(asParamName) + 1, asParamName, aeParamType, afParamDefaultValue)

        '// Display Characteristics
        InitializeParameterDisplaySettings(afMinValues, afMaxValues)

        ' Optimization
        InitializeOptimization(afOptimizeStart, afOptimizeStop, afOptimizeStep, abCanRunOptimization)
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Dim bValidParameters As Boolean
        ' Any value below 2 is rejected and 2 itself passes, which matches the "greater than one"
        ' wording. sErrorDescription is written only on failure; on success it is left untouched
        ' and the function returns True.
        If mafParamValue(mnPARAM_MIN_PERIODS) < 2 Then
            sErrorDescription = "Min Periods must be greater than one (1)."
        ElseIf mafParamValue(mnPARAM_MAX_PERIODS) < 2 Then
            sErrorDescription = "Max Periods must be greater than one (1)."
        Else
            bValidParameters = True
        End If
        Return bValidParameters
    End Function

    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotExBase, ByVal oSignals As CallaRo.CVoteLineBase)
        Dim aiRWIHigh() As Single
        Dim aiRWILow() As Single

        ' Both arrays start as Nothing and PlotIndicator fills them ByRef. Its boolean result is
        ' ignored here because nothing is drawn on failure anyway.
        PlotIndicator(oDP, aiRWIHigh, aiRWILow, oIndicators, oPlot, True)
    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        ' The high line becomes the long filter and the low line the short filter. No plot object
        ' is passed and drawing is switched off.
        bSeperateArrays = True
        Return (PlotIndicator(oDP, afLongIndicator, afShortIndicator, oIndicators, Nothing, False))
    End Function

    Private Function PlotIndicator(ByVal oDP As CallaRo.CNSDPBase, ByRef afRWIHigh() As Single, ByRef afRWILow() As Single, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase, ByVal bShouldPlot As Boolean) As Boolean
        Dim bIndicatorExists As Boolean

        If (oDP.NumRec < 0) Then Return False
        If mafParamValue(mnPARAM_MIN_PERIODS) < 2 Then Return False
        If mafParamValue(mnPARAM_MAX_PERIODS) < 2 Then Return False
        ' Both periods must fit inside the data. With the defaults 9 and 14, the larger is 14, so
        ' NumRec must be at least 15; with 10 records, 14 > 9 and the function returns False. This
        ' check also catches NumRec of 0, since 2 > -1.
        If Math.Max(mafParamValue(mnPARAM_MIN_PERIODS), mafParamValue(mnPARAM_MAX_PERIODS)) > oDP.NumRec - 1 Then Return False
        With oIndicators
            bIndicatorExists = .indRandomWalk(0, oDP.NumRec, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, CInt(mafParamValue(mnPARAM_MIN_PERIODS)), CInt(mafParamValue(mnPARAM_MAX_PERIODS)), afRWIHigh, afRWILow, Nothing)
        End With
        If (bIndicatorExists And bShouldPlot) Then
            With oPlot
                ' Each line is drawn across every record with the low array as floor and the high
                ' array as ceiling, so both lines share one vertical scale.
                .PlotFullIndicator(0, oDP.NumRec - 1, afRWIHigh, manLineColor(0), manLineStyle(0), manLineWidth(0), afRWILow, afRWIHigh)
                .PlotFullIndicator(0, oDP.NumRec - 1, afRWILow, manLineColor(1), manLineStyle(1), manLineWidth(1), afRWILow, afRWIHigh)
                .PlotFullScaleAuto(afRWILow, afRWIHigh)
            End With
        End If
        Return (bIndicatorExists)

    End Function


End Class
