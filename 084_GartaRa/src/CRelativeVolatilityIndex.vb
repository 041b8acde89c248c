' Computes a relative volatility index from closing prices using a main period and a standard
' deviation period, and draws it scaled to its own range. The constructor sets up one line and two
' parameters with display limits and optimization settings. Plot and GetEntryFilterData each call
' indRelativeVolatilityIndex directly over all records with the same arguments. Plot draws the
' result, while GetEntryFilterData returns it as one shared filter array.
Option Strict off
Option Explicit On


Public NotInheritable Class CRelativeVolatilityIndex : Inherits CallaRo.CIndicatorBase

    Public Sub New()
        Dim asVoteLine() As String = New String() {"Indicator"}
        Dim aclrVoteLine() As Drawing.Color = New Drawing.Color() {Drawing.Color.Orange}
        Dim asParamName() As String = {"Periods", "Standard Deviation Periods"}
        Dim aeParamType() As CallaRo.enuParamType = New CallaRo.enuParamType() {CallaRo.enuParamType.INPUT_TEXT_POSITIVE, CallaRo.enuParamType.INPUT_TEXT_POSITIVE}

        Dim afParamDefaultValue() As Single = New Single() {14, 2}
        Dim afOptimizeStart() As Single = New Single() {6, 2}
        Dim afOptimizeStop() As Single = New Single() {22, 4}
        Dim afOptimizeStep() As Single = New Single() {4, 1}
        ' Only Periods is marked for optimization. Standard Deviation Periods has optimization
        ' ranges but is excluded.
        Dim abCanRunOptimization() As Boolean = New Boolean() {True, False}
        Dim afMinValues() As Single = New Single() {2, 2}
        Dim afMaxValues() As Single = New Single() {100, 25}

        ' Basic Info
        InitializeIndicator(CallaRo.enuIndicatorType.indTECHNICAL)

        InitializeDescription("Relative Volatility Index", "RVI", "")

        ' VoteLines
        InitializeDisplaySettings(UBound(asVoteLine) + 1, asVoteLine, aclrVoteLine)

        ' Parameters
        InitializeParameters(UBound(asParamName) + 1, asParamName, aeParamType, afParamDefaultValue)

        '// Display Characteristics
        InitializeParameterDisplaySettings(afMinValues, afMaxValues)

        ' Optimization
        InitializeOptimization(afOptimizeStart, afOptimizeStop, afOptimizeStep, abCanRunOptimization)

    End Sub

    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotExBase, ByVal oSignals As CallaRo.CVoteLineBase)
        Dim afIndicator() As Single

        With oDP
            ' There are no record-count or parameter checks here. The outcome rests wholly on the
            ' return value of indRelativeVolatilityIndex, and nothing is drawn when it returns
            ' False.
            If (oIndicators.indRelativeVolatilityIndex(0, .NumRec, .ArrClose, CInt(mafParamValue(0)), CInt(mafParamValue(1)), afIndicator)) Then
                oPlot.PlotFullIndicator(0, .NumRec - 1, afIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0), afIndicator, afIndicator)
                oPlot.PlotFullScaleAuto(afIndicator, afIndicator)
            End If
        End With
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Dim bValidParameters As Boolean

        ' Both parameters must be at least 2, and the first failure found sets the message.
        If mafParamValue(0) < 2 Then
            sErrorDescription = "Periods cannot be less than two (2)."
        ElseIf mafParamValue(1) < 2 Then
            sErrorDescription = "Standard Deviation Periods cannot be less than two (2)."
        Else
            bValidParameters = True
        End If

        Return bValidParameters

    End Function
    Public Overrides Function GetEntryFilterData(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim bIndicatorExists As Boolean

        With oDP
            bIndicatorExists = oIndicators.indRelativeVolatilityIndex(0, .NumRec, .ArrClose, CInt(mafParamValue(0)), CInt(mafParamValue(1)), afLongIndicator)

            If (bIndicatorExists) Then
                ' The long and short outputs share one array, and bSeperateArrays is set to False
                ' below to match.
                afShortIndicator = afLongIndicator
            End If
        End With

        bSeperateArrays = False
        Return bIndicatorExists
    End Function

End Class
