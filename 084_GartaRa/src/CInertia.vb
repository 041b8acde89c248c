' Defines an inertia oscillator computed by the library's indInertia from bar highs and lows. It
' takes three period parameters, defaulting to 14, 10 and 20. Plot and GetEntryFilterData both go
' through the private PlotIndicator. That method rounds the parameters, calls the library and,
' when asked, draws the line and autoscales. The entry filter uses one array for long and short.
Option Explicit On
Imports CallaRo
Public NotInheritable Class CInertia
    'ADD_INDICATOR: inertia inerti
    Inherits CallaRo.CIndicatorBase

    ' RVI of 14 periods on 10-period standard deviations, averaged over 20 periods
    Public Sub New()
        MyBase.New()

        Dim asParamName() As String = {"RVI Periods", "Standard Deviation Periods", "Moving Average Periods"}
        Dim anParamType() As enuParamType = {enuParamType.Period, enuParamType.Period, enuParamType.Period}

        InitializeIndicator(enuIndicatorType.Oscillator)
        InitializeDescription("Inertia", "INERTIA", "")
        InitializeDisplaySettings(1, New String() {"Indicator"}, New Color() {Color.Green})
        InitializeParameters(asParamName.Length, asParamName, anParamType, New Single() {14, 10, 20})
        InitializeParameterDisplaySettings(New Single() {2, 2, 1}, New Single() {100, 100, 100})
        InitializeOptimization(New Single() {6, 6, 10}, New Single() {22, 14, 30}, New Single() {4, 2, 5}, New Boolean() {True, False, True})
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ' Checks run in order and only the first failure's message is kept. Equal RVI and standard
        ' deviation periods pass. A failure leaves the return at its default False.
        If mafParamValue(0) < 2 Then
            sErrorDescription = "RVI Periods must be greater than one."
        ElseIf mafParamValue(1) < 2 Then
            sErrorDescription = "Standard Deviation Periods must be greater than one."
        ElseIf mafParamValue(2) < 1 Then
            sErrorDescription = "MovingAverage Periods must be greater than zero."
        ElseIf mafParamValue(1) > mafParamValue(0) Then
            sErrorDescription = "Standard Deviation Periods must be less than RVI periods."
        Else
            ValidParameters = True
        End If
    End Function

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim afIndicator() As Single
        ' afIndicator starts unassigned and is filled ByRef by PlotIndicator.
        PlotIndicator(oDP, afIndicator, oIndicators, oPlot, True)
    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        bSeperateArrays = False
        ' oPlot is Nothing here, which works only because bShouldPlot False keeps PlotIndicator
        ' from touching it.
        If Not PlotIndicator(oDP, afLongIndicator, oIndicators, Nothing, False) Then Return False
        afShortIndicator = afLongIndicator
        Return True
    End Function

    Private Function PlotIndicator(ByVal oDP As CNSDPBase, ByRef afIndicator() As Single, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bShouldPlot As Boolean) As Boolean
        ' The three values are rounded with CInt. Any that end up below 1 make PlotIndicator
        ' return its default False without calling the library.
        Dim nRVIPeriods As Integer = CInt(mafParamValue(0))
        Dim nSDPeriods As Integer = CInt(mafParamValue(1))
        Dim nMAPeriods As Integer = CInt(mafParamValue(2))
        'Inertia

        If nRVIPeriods < 1 Then Exit Function
        If nMAPeriods < 1 Then Exit Function
        If nSDPeriods < 1 Then Exit Function

        With oIndicators
            If Not .indInertia(0, oDP.NumRec, oDP.ArrHigh, oDP.ArrLow, nRVIPeriods, nSDPeriods, nMAPeriods, afIndicator) Then
                PlotIndicator = False
            Else
                If bShouldPlot Then
                    ' The drawn line's own values serve as both scale bounds.
                    oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0), afIndicator, afIndicator)
                    oPlot.PlotFullScaleAuto(afIndicator, afIndicator)
                End If
                PlotIndicator = True
            End If
        End With
    End Function

End Class
