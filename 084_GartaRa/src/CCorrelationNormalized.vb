Imports System.Drawing
Imports CallaRo

''' <summary>
''' Computes a normalized rolling correlation between the chart symbol's closes and a reference
''' symbol's closes over Periods bars. The arithmetic is left to indCorrelationNormalized.
''' PlotIndicator is the single path for Plot and GetEntryFilterData: it checks the period, fetches
''' and aligns the reference closes, computes, pads to the chart length and optionally draws with a
''' fixed -1 to 1 envelope. The filter gets one array for both long and short sides.
''' </summary>
Public NotInheritable Class CCorrelationNormalized
    Inherits CIndicatorBase
    ''' <summary>
    ''' Without an explicit MyBase.New, Visual Basic calls the base parameterless constructor
    ''' implicitly.
    ''' </summary>
    Public Sub New()
        ' Initialize indicator parameters...
        Dim ParameterNames() As String = New String() {"Periods", _
                                                       "Reference Symbol"}
        Dim ParameterTypes() As enuParamType = New enuParamType() {enuParamType.Integer, _
                                                                   enuParamType.Symbol}
        ' The reference symbol's numeric default is 0 because its value is text. Both
        ' ParameterOptimize entries default to False, which turns optimization off.
        Dim ParameterDefaultValues() As Single = New Single() {50, 0}
        Dim ParameterOptimizeBegin() As Single = New Single() {2, 0}
        Dim ParameterOptimizeEnd() As Single = New Single() {250, 0}
        Dim ParameterOptimizeStep() As Single = New Single() {50, 0}
        Dim ParameterOptimize() As Boolean = New Boolean(1) {}
        Dim DisplayMinValue() As Single = New Single() {2, 0}
        Dim DisplayMaxValue() As Single = New Single() {250, 0}

        ' String parameter mapping: parameter index 1 takes its text from here, defaulting to
        ' $SPX.
        Dim ParameterValueString() As Integer = New Integer() {1}
        Dim DefaultValueString() As String = New String() {"$SPX"}

        Dim DisplayLineNames() As String = New String() {"Indicator"}
        Dim DisplayLineDefaultColors() As Color = New Color() {Color.Green}

        InitializeIndicator(enuIndicatorType.Generic)
        InitializeDescription("Correlation Normalized", _
                              "CORRNORM", _
                              "Calculate normalized correlation between current symbol and reference symbol")
        InitializeDisplaySettings(DisplayLineNames.Length, _
                                  DisplayLineNames, _
                                  DisplayLineDefaultColors)
        InitializeParameters(ParameterNames.Length, _
                             ParameterNames, _
                             ParameterTypes, _
                             ParameterDefaultValues)
        InitializeParametersString(ParameterValueString.Length, _
                                   ParameterValueString, _
                                   DefaultValueString)
        InitializeParameterDisplaySettings(DisplayMinValue, _
                                           DisplayMaxValue)
        InitializeOptimization(ParameterOptimizeBegin, _
                               ParameterOptimizeEnd, _
                               ParameterOptimizeStep, _
                               ParameterOptimize)
    End Sub
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ' At least two bars per window are required. PlotIndicator separately rejects Periods that
        ' reach the chart's bar count.
        If ParameterValue(0) < 2 Then
            sErrorDescription = "Period must be greater than one (1)."
            Return False
        End If

        Return True
    End Function
    Public Overrides Sub Plot(oDP As CNSDPBase, _
                              oIndicators As CIndicatorLibBase, _
                              oPlot As CSystemPlotExBase, _
                              oSignals As CVoteLineBase)
        ' Only drawing matters here, so the array and the Boolean result are both dropped.
        Dim afIndicator() As Single
        PlotIndicator(oDP, afIndicator, oIndicators, oPlot, True)
    End Sub
    Public Overrides Function GetEntryFilterData(oDP As CNSDPBase, _
                                                 oIndicators As CIndicatorLibBase, _
                                                 ByRef afLongIndicator() As Single, _
                                                 ByRef afShortIndicator() As Single, _
                                                 ByRef bSeperateArrays As Boolean) As Boolean
        bSeperateArrays = False
        ' Nothing and False suppress drawing, so the call only computes.
        If Not PlotIndicator(oDP, afLongIndicator, oIndicators, Nothing, False) Then Return False
        afShortIndicator = afLongIndicator 'copy the indicator data to the short array.
        Return True
    End Function
    Private Function PlotIndicator(oDP As CNSDPBase, _
                                   ByRef afIndicator() As Single, _
                                   oIndicators As CIndicatorLibBase, _
                                   oPlot As CSystemPlotBase, _
                                   bShouldPlot As Boolean) As Boolean
        If oDP.NumRec <= 0 Then Return False

        Dim nPeriods As Integer = CInt(ParameterValue(0))
        ' Periods must be below the bar count: 50 bars allow at most 49.
        If nPeriods >= oDP.NumRec OrElse nPeriods < 2 Then Return False

        Dim sRefSymbol As String = ParameterValueString(1)
        ' A reference symbol at the chart's periodicity and compression is required; if it is
        ' absent or has no bars, the method returns False.
        Dim oRefDP As CNSDPBase = oDP.GetDPEx(sRefSymbol, "", "", enuSymbolType.Unknown, oDP.Periodicity, oDP.Compression)
        If oRefDP Is Nothing OrElse oRefDP.NumRec <= 0 Then Return False

        ' GetCloseArrays receives the chart's bar count in nNumRec by reference, along with
        ' nRefStartBar. Both then define the range passed to indCorrelationNormalized.
        Dim nNumRec As Integer = oDP.NumRec
        Dim afRefDP() As Single
        Dim nRefStartBar As Integer
        If Not CIndicatorLib.GetCloseArrays(oDP, oRefDP, afRefDP, nRefStartBar, nNumRec) Then Return False

        Dim bReturn As Boolean = oIndicators.indCorrelationNormalized(nRefStartBar, nNumRec, oDP.ArrClose, afRefDP, nPeriods, afIndicator)
        ' Padding fills bars after the computed range with Single.MinValue, and the final bar
        ' copies its predecessor. For 60 bars, start 0 and count 59, bar 59 repeats bar 58. For
        ' count 57, bars 57 to 59 are all Single.MinValue.
        If afIndicator.Length < oDP.NumRec Then
            ReDim Preserve afIndicator(oDP.NumRec - 1)
            Dim i As Integer
            For i = nRefStartBar + nNumRec To oDP.NumRec - 1
                afIndicator(i) = Single.MinValue
                If i > 0 AndAlso i + 1 = oDP.NumRec Then
                    afIndicator(i) = afIndicator(i - 1)
                End If
            Next i
        End If
        ' The array is already padded by this point, even on failure.
        If Not bReturn Then Return False

        If bReturn And bShouldPlot And oPlot IsNot Nothing Then
            ' Every bar gets -1 and 1, giving a fixed envelope rather than one derived from the
            ' data.
            Dim afMin(oDP.NumRec - 1) As Single
            Dim afMax(oDP.NumRec - 1) As Single
            For i As Integer = 0 To oDP.NumRec - 1
                afMin(i) = -1
                afMax(i) = 1
            Next
            ' Drawing spans from nPeriods bars past the aligned start to the last aligned bar,
            ' leaving padded bars undrawn.
            oPlot.PlotFullIndicator(nRefStartBar + nPeriods, nNumRec + nRefStartBar - 1, _
                                    afIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0), afMin, afMax)
            oPlot.PlotFullScaleAuto(afMin, afMax)
        End If

        Return bReturn
    End Function
End Class 'CCorrelationNormalized
