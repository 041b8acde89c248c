' Plots the highest volume over a lookback window and supplies it as entry-filter data. It reuses
' the library's indHighestHigh but feeds it the volume array instead of highs, so the same window
' logic runs over volume. Plot and GetEntryFilterData share the single period parameter, default
' 5, which can be set from 1 to 100 and is optimized over 3 to 7.
Imports System.Drawing
Imports CallaRo
Public NotInheritable Class CHighestVolume
    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()
        InitializeIndicator(enuIndicatorType.enuLongShort)
        InitializeDescription("Highest Volume", "HIGHEST-VOLUME", "")
        'Displaysettings
        InitializeDisplaySettings(1, _
                                 New String() {"Indicator"}, _
                                 New Color() {Color.DarkGreen}, _
                                 New enuLineStyle(0) {}, _
                                 Nothing)
        'Parameters
        InitializeParameters(1, _
                             New String() {"Periods"}, _
                             New enuParamType() {enuParamType.enuNumPeriods}, _
                             New Single() {5})
        'Parameter Limits
        InitializeParameterDisplaySettings(New Single() {1}, _
                                           New Single() {100}, _
                                           Nothing, Nothing, Nothing, Nothing)
        'Optimization
        InitializeOptimization(New Single() {3}, New Single() {7}, New Single() {1}, New Boolean() {True})
    End Sub

    'Ploting
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        With oDP
            Dim afValues() As Single
            ' indHighestHigh receives ArrVolume here, so the result is the library's highest-value
            ' series taken over volume rather than price.
            If (oIndicators.indHighestHigh(0, .NumRec, .ArrVolume, _
                                            CInt(mafParamValue(0)), afValues) = True) Then
                ' Drawn with PlotFullIndicator rather than over prices. The scale call follows the
                ' line and gets the result as both of its arrays.
                oPlot.PlotFullIndicator(0, .NumRec - 1, afValues, manLineColor(0), manLineStyle(0), manLineWidth(0), afValues, afValues)
                oPlot.PlotFullScaleAuto(afValues, afValues)
            End If
        End With
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ' Only the lower bound of 1 is enforced, so a value above the display maximum of 100
        ' passes this check.
        If (mafParamValue(0) < 1) Then
            sErrorDescription = "Number of periods needs to be at least 1."
            Return False
        Else
            Return True
        End If
    End Function

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim bSuccess As Boolean
        With oDP
            bSuccess = oIndicators.indHighestHigh(0, .NumRec, .ArrVolume, _
                                                   CInt(mafParamValue(0)), afLongIndicator)
            ' Cloned so long and short data are independent copies. If the call fails, the short
            ' array is left unassigned.
            If (bSuccess = True) Then afShortIndicator = afLongIndicator.Clone
            bSeperateArrays = False
            Return bSuccess
        End With
    End Function


End Class
