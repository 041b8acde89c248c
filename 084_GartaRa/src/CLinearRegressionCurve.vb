' Overlays a linear regression curve of the closes on the price chart. Its single period parameter
' is read through the mnPARAM_PERIODS index. Plot and GetEntryFilterData both go through the
' private PlotIndicator. That method checks the bar count and the period before calling
' indLinearRegressionCurve, and it draws only when asked. The entry filter returns the curve as
' long data and a cloned copy as short data.
Imports CallaRo

Public NotInheritable Class CLinearRegressionCurve
    Inherits CIndicatorBase

    'ADD_INDICATOR: linearregressioncurve lnreg

    Private Const mnPARAM_PERIODS As Integer = 0

    Public Sub New()
        Dim asShortName() As String = New String() {"Indicator"}
        Dim aclrLineColors() As System.Drawing.Color = New Drawing.Color() {Drawing.Color.Orange}
        Dim aenuLineStyles(0) As enuLineStyle
        Dim asParamName() As String = New String() {"Periods"}
        Dim aenuParamTypes() As enuParamType = New enuParamType() {enuParamType.Numeric}
        Dim afValue() As Single = New Single() {10.0F}
        Dim afIncrement() As Single = New Single() {3.0F}
        Dim afUpperLimit() As Single = New Single() {22.0F}
        Dim afLowerLimit() As Single = New Single() {2.0F}
        Dim afStep() As Single = New Single() {2.0F}
        Dim afDefaultOptUpperLimit() As Single = New Single() {100.0F}
        Dim abDefaultOptSelected() As Boolean = New Boolean() {True}

        Call InitializeIndicator(enuIndicatorType.PriceOverlay)
        Call InitializeDescription("Linear Regression Curve", "LNREG")
        Call InitializeDisplaySettings(1, asShortName, aclrLineColors, aenuLineStyles)
        Call InitializeParameters(1, asParamName, aenuParamTypes, afValue)
        Call InitializeParameterDisplaySettings(afLowerLimit, afDefaultOptUpperLimit)
        Call InitializeOptimization(afIncrement, afUpperLimit, afStep, abDefaultOptSelected)
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ' Periods of 2 or more pass; otherwise the default False is returned.
        If mafParamValue(0) < 2 Then
            sErrorDescription = "Periods must be greater than 1."
        Else
            ValidParameters = True
        End If
    End Function

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim afIndicator() As Single
        ' afIndicator is filled ByRef and discarded after drawing.
        PlotIndicator(oDP, afIndicator, oIndicators, oPlot, True)
    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        bSeperateArrays = False
        If Not PlotIndicator(oDP, afLongIndicator, oIndicators, Nothing, False) Then Return False
        ' A cloned copy keeps the short array independent of the long one.
        afShortIndicator = afLongIndicator.Clone
        Return True
    End Function

    Private Function PlotIndicator(ByVal oDP As CNSDPBase, ByRef afIndicator() As Single, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bShouldPlot As Boolean) As Boolean

        ' The method returns False with no data, with fewer bars than periods (such as 8 bars for
        ' 10 periods), or with periods below 2. VB's Or evaluates all three tests.
        If oDP.NumRec <= 0 Or oDP.NumRec < mafParamValue(mnPARAM_PERIODS) Or mafParamValue(mnPARAM_PERIODS) < 2 Then Return False

        With oIndicators
            ' The stored period is rounded with CInt before the library call.
            PlotIndicator = .indLinearRegressionCurve(0, oDP.NumRec, oDP.ArrClose, CInt(mafParamValue(mnPARAM_PERIODS)), afIndicator)
            ' oPlot is used only when the calculation succeeded and drawing was requested, so a
            ' Nothing plot with bShouldPlot False is never touched.
            If PlotIndicator And bShouldPlot Then oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0))
        End With
    End Function

End Class
