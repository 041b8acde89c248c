' Adaptive RSI indicator. The constructor registers two integer parameters, Min Periods and Max
' Periods, and one output line. Plot and GetEntryFilterData both pass the full close series of oDP
' to CAdaptiveIndicatorLib.indAdaptRelStrengthIndex, which varies the RSI length between the two
' periods. ValidParameters applies the same lower bounds, 2 and 3, that the library's period
' estimator rejects, and also requires Max to be above Min.
Imports System.Drawing
Imports System.Math
Imports CallaRo
Imports PelviLix

Public NotInheritable Class CAdaptRelStrengthIndex 'Adaptive RSI
    Inherits CIndicatorBase
    Public Sub New()
        Dim asParameters() As String = {"Min Periods", "Max Periods"}
        Dim aenuParameterTypes() As enuParamType = {enuParamType.Int, enuParamType.Int}
        ' The defaults 6 and 50 pass every check in ValidParameters.
        Dim afDefaultParams() As Single = {6, 50}
        ' The optimization arrays pair by index: Min Periods steps from 2 to 22 by 4 and Max
        ' Periods from 6 to 100 by 8, so ValidParameters rejects some pairs, such as 22 with 6.
        Dim afOptMin() As Single = {2, 6}
        Dim afOptMax() As Single = {22, 100}
        Dim afOptStep() As Single = {4, 8}
        Dim abOptMin(1) As Boolean
        Dim afAutoOptMin() As Single = {2, 3}
        Dim afAutoOptMax() As Single = {100, 100}
        Dim asOutputNames() As String = {"Adaptive RSI"}
        Dim anLineColor() As Color = {Color.Orange}

        InitializeIndicator(enuIndicatorType.Momentum)
        InitializeDescription("Adaptive RSI", "ARSI", "")
        InitializeDisplaySettings(1, asOutputNames, anLineColor)
        InitializeParameters(asParameters.Length, asParameters, aenuParameterTypes, afDefaultParams)
        InitializeParameterDisplaySettings(afAutoOptMin, afAutoOptMax, Nothing, Nothing, Nothing, Nothing)
        InitializeOptimization(afOptMin, afOptMax, afOptStep, abOptMin)
    End Sub
    Public Overrides Sub Plot(oDP As CNSDPBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotExBase, oSignals As CVoteLineBase)
        ' Both periods must lie in 1..NumRec, and if any guard fails nothing is drawn.
        If Me.ParameterValue(0) <= 0 Or Me.ParameterValue(0) > oDP.NumRec Then Exit Sub
        If Me.ParameterValue(1) <= 0 Or Me.ParameterValue(1) > oDP.NumRec Then Exit Sub
        If oDP.NumRec <= 0 Then Exit Sub

        Dim i As Integer

        Dim afARSI() As Single
        Dim oAID As New CAdaptiveIndicatorLib()
        ' CInt rounds the periods to Integer. The library allocates afARSI itself and returns
        ' False, which skips the plot, for fewer than seven bars or for periods below 2 and 3.
        If Not oAID.indAdaptRelStrengthIndex(0, oDP.NumRec, CInt(Me.mafParamValue(0)), CInt(Me.mafParamValue(1)), oDP.ArrClose(), afARSI) Then Exit Sub

        ' afBottom stays all zeros and afTop starts at 100 on every bar, framing values that the
        ' RSI ratio keeps between 0 and 100.
        Dim afTop(oDP.NumRec - 1) As Single
        Dim afBottom(oDP.NumRec - 1) As Single
        For i = 0 To oDP.NumRec - 1
            afTop(i) = 100
        Next
        afTop = oIndicators.indMaxArray(0, oDP.NumRec, afTop, afARSI)
        oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afARSI, Me.manLineColor(0), Me.manLineStyle(0), Me.manLineWidth(0), afBottom, afTop)

        ' These are reference levels at 70, 50 and 30, and the count 3 must match the length of
        ' both arrays.
        Dim afRange As Single() = {70, 50, 30}
        Dim asLabels As String() = {"70", "50", "30"}
        oPlot.PlotFullScaleCustom(3, afRange, asLabels, afBottom, afTop, False, oPlot.Palette(enuPCDPalette.xcSeparatePane))
    End Sub
    ''' <summary>
    ''' The checks run in order and the first failure sets the message, so Min 10 with Max 10 gets
    ''' the third message.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Dim bErrorFree As Boolean

        If Me.mafParamValue(0) < 2 Then
            sErrorDescription = "Min Periods cannot be less than two (2)."
            bErrorFree = False
        ElseIf Me.mafParamValue(1) < 3 Then
            sErrorDescription = "Max Periods cannot be less than three (3)."
            bErrorFree = False

        ElseIf Me.mafParamValue(1) <= Me.mafParamValue(0) Then
            sErrorDescription = "Max Periods must be greater than Min Periods."
            bErrorFree = False
        Else
            bErrorFree = True
        End If

        Return bErrorFree
    End Function
    Public Overrides Function GetEntryFilterData(oDP As CNSDPBase, oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        If Me.ParameterValue(0) <= 0 Or Me.ParameterValue(0) > oDP.NumRec Then
            Return False
        ElseIf Me.ParameterValue(1) <= 0 Or Me.ParameterValue(1) > oDP.NumRec Then
            Return False
        ElseIf oDP.NumRec <= 0 Then
            Return False
        Else
            Dim oAID As New CAdaptiveIndicatorLib()
            Dim bResult As Boolean = oAID.indAdaptRelStrengthIndex(0, oDP.NumRec, CInt(Me.mafParamValue(0)), CInt(Me.mafParamValue(1)), oDP.ArrClose(), afLongIndicator)
            ' On success the short filter is the same array object as the long one, and
            ' bSeperateArrays is set False to mark that both sides share one series.
            If bResult Then afShortIndicator = afLongIndicator
            bSeperateArrays = False
            Return bResult
        End If
    End Function
End Class
