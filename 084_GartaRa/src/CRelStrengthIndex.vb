' Computes the relative strength index of closing prices over one period parameter. It draws the
' result between a floor of zero and a ceiling built from 100, with reference lines at 70, 50 and
' 30. The constructor sets up one line and one Periods parameter with its range and optimization
' settings. Plot calculates and draws directly, while GetEntryFilterData makes the same library
' call without drawing and returns one array for both the long and the short filter.
Option Strict off
Option Explicit On

Public NotInheritable Class CRelStrengthIndex : Inherits CallaRo.CIndicatorBase

    Public Sub New()
        Dim asVoteLine() As String = New String() {"Indicator"}
        Dim aclrVoteLine() As Drawing.Color = New Drawing.Color() {Drawing.Color.Orange}
        Dim asParamName() As String = {"Periods"}
        Dim aeParamType() As CallaRo.enuParamType = New CallaRo.enuParamType() {CallaRo.enuParamType.INPUT_TEXT_POSITIVE}

        Dim afParamDefaultValue() As Single = New Single() {14}
        Dim afOptimizeStart() As Single = New Single() {4}
        Dim afOptimizeStop() As Single = New Single() {22}
        Dim afOptimizeStep() As Single = New Single() {4}
        Dim abCanRunOptimization() As Boolean = New Boolean() {True}
        Dim afMinValues() As Single = New Single() {2}
        Dim afMaxValues() As Single = New Single() {100}


        ' Basic Info
        InitializeIndicator(CallaRo.enuIndicatorType.indTECHNICAL)

        InitializeDescription("Relative Strength Index", "RSI", "")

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
        Dim alReferenceLineValue() As Single
        Dim lIndex As Integer
        Dim asReferenceLine() As String
        Dim afFloor() As Single
        Dim afCeiling() As Single

        ' Values and labels pair up by position, and the count 3 passed to PlotFullScaleCustom
        ' must match their length.
        alReferenceLineValue = New Single() {70, 50, 30}
        asReferenceLine = {"70", "50", "30"}

        ' Periods must be positive and no larger than the record count. With the default 14 and
        ' only 10 records the sub leaves without drawing, while 14 records pass.
        If (Me.ParameterValue(0) <= 0) Or (Me.ParameterValue(0) > oDP.NumRec) Then Exit Sub

        With oDP
            If .NumRec <= 0 Then Exit Sub
            If oIndicators.indRelStrengthIndex(0, .NumRec, .ArrClose, CInt(mafParamValue(0)), afIndicator) Then
                ' ReDim leaves every element of afFloor at zero, and that zero is the floor for
                ' the whole plot.
                ReDim afFloor(.NumRec - 1)
                ReDim afCeiling(.NumRec - 1)
                ' set reference lines so that they are relative to given periods
                For lIndex = 0 To .NumRec - 1
                    afCeiling(lIndex) = 100
                Next
                ' The ceiling starts at 100 on every record and is then replaced by whatever
                ' indMaxArray returns from it and the indicator values.
                afCeiling = oIndicators.indMaxArray(0, .NumRec, afCeiling, afIndicator)


                oPlot.PlotFullIndicator(0, .NumRec - 1, afIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0), afFloor, afCeiling)

                ' plot scale with reference pivot lines
                oPlot.PlotFullScaleCustom(3, alReferenceLineValue, asReferenceLine, afFloor, afCeiling, False, oPlot.Palette(CallaRo.enuPCDPalette.pcdStrategyDIRECTIONAL))
            End If

        End With
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Dim bValidParameters As Boolean

        ' Rejects anything below 2. Plot and GetEntryFilterData apply their own looser check,
        ' requiring only a positive value no larger than the record count.
        If mafParamValue(0) < 2 Then
            sErrorDescription = "Periods cannot be less than two (2)."
        Else
            bValidParameters = True
        End If

        Return bValidParameters

    End Function
    Public Overrides Function GetEntryFilterData(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim bIndicatorExists As Boolean

        If (Me.ParameterValue(0) <= 0) Or (Me.ParameterValue(0) > oDP.NumRec) Then
            bIndicatorExists = False
        ElseIf (oDP.NumRec <= 0) Then
            bIndicatorExists = False
        Else
            With oDP
                bIndicatorExists = oIndicators.indRelStrengthIndex(0, .NumRec, .ArrClose, CInt(mafParamValue(0)), afLongIndicator)
                If (bIndicatorExists) Then
                    ' Both outputs refer to the same array, and bSeperateArrays is set to False
                    ' below so callers treat it as one series.
                    afShortIndicator = afLongIndicator
                End If
            End With
        End If

        bSeperateArrays = False
        Return bIndicatorExists
    End Function

End Class
