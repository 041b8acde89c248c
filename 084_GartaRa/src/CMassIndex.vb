' Computes the library's mass index from high and low prices using two lookback lengths, a
' moving-average period and a mass-index period, and plots it with an automatic scale. The two
' parameter positions are named constants shared by the constructor arrays, the validation and the
' library call. Plot and GetEntryFilterData both use the private PlotIndicator. PlotIndicator
' repeats the validation, so the filter path cannot run with periods below 2.
Imports CallaRo

Public NotInheritable Class CMassIndex
    Inherits CIndicatorBase

    '//Indicator parameters
    Private Const mnPARAM_MA_PERIODS As Integer = 0
    ''' <summary>
    ''' Positions in mafParamValue. They must match the order of the constructor's parameter arrays,
    ''' where index 0 defaults to 9 and index 1 to 25.
    ''' </summary>
    Private Const mnPARAM_MI_PERIODS As Integer = 1

    '//New
    '//Initializes the Indicator object
    Public Sub New()

        '//Initialize the Line
        Dim sLineDesc() As String = {"Indicator"}

        Dim anLineColor() As System.Drawing.Color = _
            New System.Drawing.Color() {System.Drawing.Color.Orange}
        Dim anLineStyle(0) As enuLineStyle   '//Initialize all to 0 - enuLineStyle.Dot

        '//Initialize the Indicator
        Dim sParamName() As String = {"Moving Average Periods", "Mass Index Periods"}
        Dim anParamType() As enuParamType = {enuParamType.ptLookbackPeriods, _
                                             enuParamType.ptLookbackPeriods}
        Dim anParamDefault() As Single = {9, 25}

        ' Optimization runs each parameter from start to stop by step. The first goes 3, 6, up to
        ' 21, since the next step, 24, passes 22. The second goes 5, 10, 15, 20, 25. Both are
        ' flagged for optimization.
        Dim anParamOptStart() As Single = {3, 5}
        Dim anParamOptStop() As Single = {22, 25}
        Dim anParamOptStep() As Single = {3, 5}
        Dim abParamOptimize() As Boolean = {True, True}
        ' Display limits are 1 to 100 for the moving-average period and 1 to 50 for the mass-index
        ' period.
        Dim anParamDisplayMin() As Single = {1, 1}
        Dim anParamDisplayMax() As Single = {100, 50}

        Me.InitializeIndicator(enuIndicatorType.price)
        Me.InitializeDescription("Mass Index", "MASSI", "")
        Me.InitializeDisplaySettings(1, _
                                      sLineDesc, _
                                      anLineColor, _
                                      anLineStyle, _
                                      Nothing)
        Me.InitializeParameters(sParamName.Length, _
                                 sParamName, _
                                 anParamType, _
                                 anParamDefault)
        ' Only display limits are given; the other four settings are Nothing.
        Me.InitializeParameterDisplaySettings(anParamDisplayMin, anParamDisplayMax, Nothing, Nothing, Nothing, Nothing)
        Me.InitializeOptimization(anParamOptStart, anParamOptStop, anParamOptStep, abParamOptimize)
    End Sub

    '//ValidParameters
    '//Validates whether or not the parameters fall withing the boundaries
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ' Both periods must be at least 2. The moving-average period is checked first, and the
        ' check stops at the first bad value with that value's own message.
        If mafParamValue(mnPARAM_MA_PERIODS) < 2 Then
            sErrorDescription = "Moving Average Periods must be greater than one (1)"
            Return False
        End If

        If mafParamValue(mnPARAM_MI_PERIODS) < 2 Then
            sErrorDescription = "Mass Index Periods must be greater than one (1)"
            Return False
        End If

        Return True
    End Function

    '//Plot
    '//Plots the indicator results
    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, _
                              ByVal oIndicators As CIndicatorLibBase, _
                              ByVal oPlot As CallaRo.CSystemPlotExBase, _
                              ByVal oSignals As CallaRo.CVoteLineBase)
        Dim afMassIndex() As Single
        PlotIndicator(oDP, afMassIndex, oIndicators, oPlot, True)
    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As CallaRo.CNSDPBase, _
                                                  ByVal oIndicators As CIndicatorLibBase, _
                                                  ByRef afLongIndicator() As Single, _
                                                  ByRef afShortIndicator() As Single, _
                                                  ByRef bSeperateArrays As Boolean) As Boolean

        bSeperateArrays = False
        If Not PlotIndicator(oDP, afLongIndicator, oIndicators, Nothing, False) Then
            Return False
        Else
            afShortIndicator = afLongIndicator
            Return True
        End If

    End Function


    ''' <summary>
    ''' Validation is repeated here because GetEntryFilterData calls this without going through
    ''' ValidParameters. A bad period returns False with no library call.
    ''' </summary>
    Private Function PlotIndicator(ByVal oDP As CallaRo.CNSDPBase, _
                                      ByRef afIndicator() As Single, _
                                      ByVal oIndicators As CIndicatorLibBase, _
                                      ByVal oPlot As CallaRo.CSystemPlotBase, _
                                      ByVal bShouldPlot As Boolean) As Boolean

        If mafParamValue(mnPARAM_MA_PERIODS) < 2 Then Return False
        If mafParamValue(mnPARAM_MI_PERIODS) < 2 Then Return False

        Dim bReturnCode As Boolean
        ' CInt rounds fractional settings to the nearest integer with ties to even, so 9.5 becomes
        ' 10 and 8.5 becomes 8.
        bReturnCode = oIndicators.indMassIndex(0, _
                                                    oDP.NumRec, _
                                                    oDP.ArrHigh(), _
                                                    oDP.ArrLow(), _
                                                    CInt(mafParamValue(mnPARAM_MA_PERIODS)), _
                                                    CInt(mafParamValue(mnPARAM_MI_PERIODS)), _
                                                    afIndicator)

        '//Plot the database and the indicator
        If bReturnCode And bShouldPlot Then
            ' Draws records 0 to NumRec - 1 with the series as its own bounds, then fits the scale
            ' to the same series.
            oPlot.PlotFullIndicator(0, _
                                       oDP.NumRec() - 1, _
                                       afIndicator, _
                                       manLineColor(mnPARAM_MA_PERIODS), _
                                       manLineStyle(mnPARAM_MA_PERIODS), _
                                       manLineWidth(mnPARAM_MA_PERIODS), _
                                       afIndicator, _
                                       afIndicator)

            oPlot.PlotFullScaleAuto(afIndicator, _
                                    afIndicator)
        End If

        Return bReturnCode
    End Function

End Class
