' Wraps the library's focused RSI as a chart indicator with Min Periods and Max Periods
' parameters. Plot and GetEntryFilterData run the same guards: both parameters must be above zero
' and no larger than the record count. They then compute the FRSI from the closes starting at
' record 0. Plot draws it with reference levels at 70, 50 and 30, and GetEntryFilterData returns
' one array for both long and short.
Option Strict Off
Option Explicit On


Imports CallaRo
Public NotInheritable Class CFocusedRelStrengthIndex
    Inherits CIndicatorBase

    Public Sub New()

        Dim asParamNames() As String = {"Min Periods", "Max Periods"}
        Dim aenuParamTypes() As enuParamType = {enuParamType.Integer, enuParamType.Integer}
        Dim afDefaultValues() As Single = {6, 50}
        Dim afMinValues() As Single = {2, 6}
        Dim afMaxValues() As Single = {22, 100}
        Dim afStepValues() As Single = {4, 8}
        ' Declared with upper bound 1, so it holds two False values and neither parameter is
        ' optimized.
        Dim abOptimize(1) As Boolean
        Dim afDecimals() As Single = {2, 3}
        Dim afScaleMax() As Single = {100, 100}
        Dim LineNames() As String = {"Focused RSI"}
        Dim Colors() As System.Drawing.Color = {System.Drawing.Color.Orange}

        InitializeIndicator(enuIndicatorType.Indicator)
        InitializeDescription("Focused RSI", "FRSI", "Focused RSI")
        InitializeDisplaySettings(1, LineNames, Colors)

        InitializeParameters(asParamNames.Length, asParamNames, aenuParamTypes, afDefaultValues)
        InitializeParameterDisplaySettings(afDecimals, afScaleMax)
        InitializeOptimization(afMinValues, afMaxValues, afStepValues, abOptimize)

    End Sub

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)

        Dim afFRSI() As Single
        Dim afHiLine() As Single
        Dim afHiLineData() As Single
        Dim Scales() As Single = {70, 50, 30}
        Dim ScalesText() As String = {"70", "50", "30"}
        Dim nRecNum As Integer

        Dim oData As New CACT2IndicatorLib

        ' A parameter outside the range above zero up to NumRec ends Plot before anything is
        ' computed or drawn.
        If Me.ParameterValue(0) <= 0 Or Me.ParameterValue(0) > oDP.NumRec Then Return
        If Me.ParameterValue(1) <= 0 Or Me.ParameterValue(1) > oDP.NumRec Then Return
        If oDP.NumRec <= 0 Then Return

        With oDP
            If oData.indFocusedRelStrengthIndex(0, .NumRec, mafParamValue(0), mafParamValue(1), .ArrClose, afFRSI) Then
                ' afHiLine stays all zero. afHiLineData starts at 100 everywhere and is then
                ' replaced by the array oIndicators.indMaxArray returns for it and afFRSI. Both
                ' plot calls receive these two arrays.
                ReDim afHiLine(.NumRec - 1)
                ReDim afHiLineData(.NumRec - 1)
                For nRecNum = 0 To .NumRec - 1
                    afHiLineData(nRecNum) = 100
                Next
                afHiLineData = oIndicators.indMaxArray(0, .NumRec, afHiLineData, afFRSI)
                oPlot.PlotFullIndicator(0, .NumRec - 1, afFRSI, manLineColor(0), manLineStyle(0), manLineWidth(0), afHiLine, afHiLineData)
                oPlot.PlotFullScaleCustom(3, Scales, ScalesText, afHiLine, afHiLineData, False, oPlot.Palette(enuPCDPalette.RSI))
            End If
        End With

        oData = Nothing

    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        Dim bReturn As Boolean

        If mafParamValue(0) < 2 Then
            sErrorDescription = "Min Periods cannot be less than two (2)."
        ElseIf mafParamValue(1) < 3 Then
            sErrorDescription = "Max Periods cannot be less than three (3)."
        ElseIf mafParamValue(1) <= mafParamValue(0) Then
            sErrorDescription = "Max Periods must be greater than Min Periods."
        Else
            bReturn = True
        End If

        Return bReturn

    End Function

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, _
        ByRef bSeperateArrays As Boolean) As Boolean

        Dim oData As CACT2IndicatorLib
        Dim bReturn As Boolean

        ' Same guards as Plot; a failing guard returns False without touching the output arrays or
        ' bSeperateArrays.
        If Me.ParameterValue(0) <= 0 Or Me.ParameterValue(0) > oDP.NumRec Then
            bReturn = False
        ElseIf Me.ParameterValue(1) <= 0 Or Me.ParameterValue(1) > oDP.NumRec Then
            bReturn = False
        ElseIf oDP.NumRec <= 0 Then
            bReturn = False
        Else
            oData = New CACT2IndicatorLib
            With oDP
                bReturn = oData.indFocusedRelStrengthIndex(0, .NumRec, mafParamValue(0), mafParamValue(1), .ArrClose, afLongIndicator)

                If bReturn Then
                    ' Arrays are reference types, so the long and short outputs refer to one
                    ' array, matching bSeperateArrays = False.
                    afShortIndicator = afLongIndicator
                End If
                bSeperateArrays = False

            End With

        End If

        Return bReturn

    End Function


End Class
