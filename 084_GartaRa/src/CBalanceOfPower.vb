''' <summary>
''' Balance of Power: each bar's (close - open) / (high - low), averaged over a moving-average
''' period, one line about zero. Written for this project from its callers (011's BOP-TLB system,
''' 085's BalanceOfPower, NSIndi.CBalanceOfPower) on the engine's indBalanceOfPower.
''' </summary>
Public NotInheritable Class CBalanceOfPower
    Inherits CallaRo.CIndicatorBase

    Sub New()
        MyBase.New()

        InitializeIndicator(CallaRo.enuIndicatorType.enuIndicatorTypeZeroBased)

        Me.InitializeDescription("Balance of Power", "BOP", "")

        Me.InitializeDisplaySettings(1, _
                                     New String() {"Indicator"}, _
                                     New Color() {Color.Green})

        Me.InitializeParameters(1, _
                                New String() {"Moving Average Periods"}, _
                                New CallaRo.enuParamType() {CallaRo.enuParamType.INTEGER}, _
                                New Single() {14.0F})

        Me.InitializeParameterDisplaySettings(New Single() {1.0F}, _
                                              New Single() {100.0F})

        Me.InitializeOptimization(New Single() {6.0F}, _
                                  New Single() {22.0F}, _
                                  New Single() {4.0F}, _
                                  New Boolean() {True})
    End Sub

    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotExBase, ByVal oSignals As CallaRo.CVoteLineBase)
        Dim afBOP() As Single

        If (oIndicators.indBalanceOfPower(0, oDP.NumRec, oDP.ArrOpen(), oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(),
                                          CInt(mafParamValue(0)), afBOP)) Then

            oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afBOP, Me.manLineColor(0), Me.manLineStyle(0), Me.manLineWidth(0), afBOP, afBOP)
            oPlot.PlotFullScaleAuto(afBOP, afBOP)

        End If
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        If ((mafParamValue(0)) < 1) Then
            sErrorDescription = "Periods cannot be less than one (1)."
            Return False
        End If

        Return True
    End Function

    Public Overrides Function GetEntryFilterData(oDP As CallaRo.CNSDPBase, oIndicators As CallaRo.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim bReturn As Boolean = oIndicators.indBalanceOfPower(0, oDP.NumRec, oDP.ArrOpen(), oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(),
                                      CInt(mafParamValue(0)), afLongIndicator)
        If bReturn Then
            afShortIndicator = afLongIndicator
        End If
        bSeperateArrays = False

        Return bReturn
    End Function

End Class
