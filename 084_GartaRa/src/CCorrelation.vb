' Computes the rolling correlation of closing prices between the charted symbol and a reference
' symbol over Periods bars. Plot and GetEntryFilterData both call PlotIndicator. It loads the
' reference series at the chart's periodicity and compression, aligns the two close arrays, runs
' indCorrelation and pads the result to the chart's bar count. When drawing, it plots on a fixed
' -1 to 1 envelope.
Imports System.Drawing
Imports CallaRo

Public NotInheritable Class CCorrelation
    Inherits CIndicatorBase
    ''' <summary>
    ''' There is no explicit MyBase.New call; Visual Basic runs the base class's parameterless
    ''' constructor implicitly.
    ''' </summary>
    Public Sub New()
        ' Initialize indicator parameters...
        Dim ParameterNames() As String = New String() {"Periods", _
                                                       "Reference Symbol"}
        Dim ParameterTypes() As enuParamType = New enuParamType() {enuParamType.Integer, _
                                                                   enuParamType.Symbol}
        ' Parameter 1 is the reference symbol: its numeric default is 0 and its text comes from
        ' the string parameters. ParameterOptimize holds two default False entries, so neither
        ' parameter is optimized.
        Dim ParameterDefaultValues() As Single = New Single() {50, 0}
        Dim ParameterOptimizeBegin() As Single = New Single() {2, 0}
        Dim ParameterOptimizeEnd() As Single = New Single() {250, 0}
        Dim ParameterOptimizeStep() As Single = New Single() {50, 0}
        Dim ParameterOptimize() As Boolean = New Boolean(1) {}
        Dim DisplayMinValue() As Single = New Single() {2, 0}
        Dim DisplayMaxValue() As Single = New Single() {250, 0}

        ' Ties the string parameter to parameter index 1, the reference symbol, with $SPX as its
        ' default.
        Dim ParameterValueString() As Integer = New Integer() {1}
        Dim DefaultValueString() As String = New String() {"$SPX"}

        Dim DisplayLineNames() As String = New String() {"Indicator"}
        Dim DisplayLineDefaultColors() As Color = New Color() {Color.Green}

        InitializeIndicator(enuIndicatorType.Generic)
        InitializeDescription("Correlation", _
                              "CORR", _
                              "Calculate correlation between current symbol and reference symbol")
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
        ' A window needs at least two bars. PlotIndicator also rejects Periods at or above the
        ' chart's bar count.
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
        ' The computed array is discarded here, and a False result simply draws nothing.
        Dim afIndicator() As Single
        PlotIndicator(oDP, afIndicator, oIndicators, oPlot, True)
    End Sub
    Public Overrides Function GetEntryFilterData(oDP As CNSDPBase, _
                                                 oIndicators As CIndicatorLibBase, _
                                                 ByRef afLongIndicator() As Single, _
                                                 ByRef afShortIndicator() As Single, _
                                                 ByRef bSeperateArrays As Boolean) As Boolean
        bSeperateArrays = False
        ' Passing Nothing and False skips drawing, so the call only fills the array.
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
        ' With 100 bars, the largest accepted Periods is 99.
        If nPeriods >= oDP.NumRec OrElse nPeriods < 2 Then Return False

        Dim sRefSymbol As String = ParameterValueString(1)
        ' Loading the reference at the chart's own periodicity and compression keeps its bars
        ' comparable. A missing or empty reference ends with False.
        Dim oRefDP As CNSDPBase = oDP.GetDPEx(sRefSymbol, "", "", enuSymbolType.Unknown, oDP.Periodicity, oDP.Compression)
        If oRefDP Is Nothing OrElse oRefDP.NumRec <= 0 Then Return False

        ' nNumRec starts as the chart's bar count and is passed ByRef with nRefStartBar into
        ' GetCloseArrays. indCorrelation then uses that start bar and count.
        Dim nNumRec As Integer = oDP.NumRec
        Dim afRefDP() As Single
        Dim nRefStartBar As Integer
        If Not CIndicatorLib.GetCloseArrays(oDP, oRefDP, afRefDP, nRefStartBar, nNumRec) Then Return False

        Dim bReturn As Boolean = oIndicators.indCorrelation(nRefStartBar, nNumRec, oDP.ArrClose, afRefDP, nPeriods, afIndicator)
        ' Bars after the computed range get Single.MinValue, except the last, which copies the bar
        ' before it. With 100 bars, start 0 and count 99, index 99 takes index 98's value. With
        ' count 97, indexes 97 to 99 all end up as Single.MinValue.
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
        ' The padding above runs first, so afIndicator is resized even when the calculation
        ' failed.
        If Not bReturn Then Return False

        If bReturn And bShouldPlot And oPlot IsNot Nothing Then
            ' Constant -1 and 1 per bar fix the envelope to the full correlation range, whatever
            ' the data.
            Dim afMin(oDP.NumRec - 1) As Single
            Dim afMax(oDP.NumRec - 1) As Single
            For i As Integer = 0 To oDP.NumRec - 1
                afMin(i) = -1
                afMax(i) = 1
            Next
            ' Drawing starts nPeriods bars after the aligned start and ends at the last aligned
            ' bar, so padded bars are not drawn.
            oPlot.PlotFullIndicator(nRefStartBar + nPeriods, nNumRec + nRefStartBar - 1, _
                                    afIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0), afMin, afMax)
            oPlot.PlotFullScaleAuto(afMin, afMax)
        End If

        Return bReturn
    End Function
End Class 'CCorrelation
