' Computes a smoothed relative momentum series. A fresh CIndRelativeMomentum is given this
' indicator's Periods value and the fixed string "SPY" as its second parameter, and its
' entry-filter output is smoothed by an exponential moving average of Smoothing periods. Plot and
' GetEntryFilterData both go through the private CalcIndicatorValue, so each call recomputes the
' whole series from the data provider. Only one array is produced, and it serves as both the long
' and the short filter.
Imports System.Drawing
Imports CallaRo

Public Class CIndSRelMom
    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()
        Const csThis As String = "CIndSRelMom.New"

        Dim sDescription As String
        Dim asPlotLineDescs(0) As String
        Dim alPlotLineColors(0) As Color
        Dim alPlotLineStyles(0) As enuLineStyle
        Dim alPlotLineWidths(0) As Short
        Dim asParamLabels(1) As String
        Dim aiParamTypes(1) As enuParamType
        Dim afParamValues(1) As Single
        Dim afParamJumpSizes(1) As Single
        Dim afParamMaximums(1) As Single
        Dim afOptJumpSizes(1) As Single
        Dim afOptMaximums(1) As Single
        Dim afOptMinimums(1) As Single
        Dim abOptimize(1) As Boolean
        Dim abDisplayWithOptimize(1) As Boolean

        ' One array serves both the long and the short filter, matching bSeperateArrays = False in
        ' GetEntryFilterData.
        SeparateArrays = False

        InitializeIndicator(enuIndicatorType.Normal)

        sDescription = "Smoothed Relative Momentum Indicator"
        InitializeDescription(sDescription, "SRelMomInd", sDescription)

        asPlotLineDescs(0) = "Smoothed Relative Momentum"
        alPlotLineColors(0) = Color.Red
        alPlotLineStyles(0) = enuLineStyle.Solid
        alPlotLineWidths(0) = 1

        InitializeDisplaySettings(1, asPlotLineDescs, alPlotLineColors, alPlotLineStyles, alPlotLineWidths)

        asParamLabels(0) = "Periods"
        aiParamTypes(0) = enuParamType.Lookback
        afParamValues(0) = 20
        afParamJumpSizes(0) = 1
        afParamMaximums(0) = 500
        afOptJumpSizes(0) = 1
        afOptMaximums(0) = 500
        afOptMinimums(0) = 1


        asParamLabels(1) = "Smoothing"
        aiParamTypes(1) = enuParamType.Lookback
        afParamValues(1) = 3
        afParamJumpSizes(1) = 1
        afParamMaximums(1) = 500
        afOptJumpSizes(1) = 1
        afOptMaximums(1) = 500
        afOptMinimums(1) = 1

        ' Parameters are registered before their display and optimization settings, whose arrays
        ' have the same two-element length. abDisplayWithOptimize and abOptimize keep their
        ' default False entries.
        InitializeParameters(asParamLabels.Length, asParamLabels, aiParamTypes, afParamValues)
        InitializeParameterDisplaySettings(afParamJumpSizes, afParamMaximums, abDisplayWithOptimize)
        InitializeOptimization(afOptJumpSizes, afOptMaximums, afOptMinimums, abOptimize)

    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        Const csThis As String = "CIndSRelMom.ValidParameters"

        ' Both lookbacks must be at least 2. For example, Periods = 1 sets the message and returns
        ' False before Smoothing is checked.
        If ParameterValue(0) <= 1 Then
            sErrorDescription = "Periods must be greater than 1."
            Return False
        End If

        If ParameterValue(1) <= 1 Then
            sErrorDescription = "Smoothing Periods must be greater than 1."
            Return False
        End If

        Return True

    End Function

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, _
               ByVal oIndicators As CIndicatorLibBase, _
               ByVal oPlot As CSystemPlotExBase, _
               ByVal oSignals As CVoteLineBase)

        Const csThis As String = "CSrelmomInd.Plot"

        Dim afIndicatorValues() As Single

        If CalcIndicatorValue(oDP, oIndicators, afIndicatorValues) = False Then
            Exit Sub
        End If

        ' Draws every record, 0 to NumRec - 1, passing the same array as the values and as both
        ' bound arrays.
        oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afIndicatorValues, _
                                manLineColor(0), manLineStyle(0), manLineWidth(0), _
                                afIndicatorValues, afIndicatorValues)

        ' The scale is taken from the same array for both bounds, so the axis follows the
        ' indicator's own range.
        oPlot.PlotFullScaleAuto(afIndicatorValues, afIndicatorValues)

    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, _
                                                 ByVal oIndicators As CIndicatorLibBase, _
                                                     ByRef afLongIndicator() As Single, _
                                                     ByRef afShortIndicator() As Single, _
                                                     ByRef bSeperateArrays As Boolean) As Boolean
        Const csThis As String = "CSrelmomInd.GetEntryFilterData"


        If CalcIndicatorValue(oDP, oIndicators, afLongIndicator) = False Then
            Return False
        Else
            ' Arrays are reference types, so both ByRef outputs point at one array and a change
            ' through either is seen by the other.
            afShortIndicator = afLongIndicator
            bSeperateArrays = False
            Return True
        End If

    End Function

    ''' <summary>
    ''' Builds the raw momentum into a temporary array, then smooths it into afIndicator, returning
    ''' False as soon as either step fails.
    ''' </summary>
    Private Function CalcIndicatorValue(ByVal oDP As CNSDPBase, _
                                        ByVal oIndicators As CIndicatorLibBase, _
                                         ByRef afIndicator() As Single) As Boolean
        Const csThis As String = "CSrelmomInd.CalcIndicatorValue"

        Dim afTempIndicator() As Single
        ' A new instance per call means nothing is shared or cached between Plot and
        ' GetEntryFilterData.
        Dim oRelMom As New CIndRelativeMomentum

        oRelMom.ParameterValue(0) = ParameterValue(0)
        ' The second parameter is fixed here rather than exposed as a setting of this indicator.
        oRelMom.ParameterValueString(1) = "SPY"

        ' Nothing is passed for the short array and the separate-arrays flag; only the long output
        ' afTempIndicator is used.
        If oRelMom.GetEntryFilterData(oDP, oIndicators, afTempIndicator, Nothing, Nothing) = False Then
            Return False
        End If

        ' Smooths all NumRec records from index 0 with period Smoothing, 3 by default.
        If oIndicators.indExpMovAvg(0, oDP.NumRec, afTempIndicator, ParameterValue(1), afIndicator) = False Then
            Return False
        End If

        Return True

    End Function

End Class
