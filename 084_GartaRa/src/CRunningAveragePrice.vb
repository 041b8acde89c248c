' Calculates a running average of closing prices with no parameters and draws it on a scale taken
' from its own values. The constructor registers only the description and a single line, so
' ValidParameters has nothing to check and accepts everything. Plot and GetEntryFilterData share
' PlotIndicator, which calls indRunningAveragePrice over all records and draws only when asked.
Option Strict off
Option Explicit On


Public NotInheritable Class CRunningAveragePrice : Inherits CallaRo.CIndicatorBase

    ' *******************************************************************************
    ' * prarmeter modifications/improvements made here.
    ' * This function now doesn't need any parameters as input.  It is an improved
    ' * mofication of the standard running average indicator.  It takes better care of
    ' * the end of the array.
    ' * Note: dependencies on this function as an indicator must be modified
    ' *******************************************************************************

    Public Sub New()
        Dim asVoteLine() As String = New String() {"Indicator"}
        Dim aclrVoteLine() As Drawing.Color = New Drawing.Color() {Drawing.Color.Orange}
        ' One line style, left at the enum's default value.
        Dim aeLineStyle(0) As CallaRo.enuLineStyle


        ' Basic Info
        InitializeIndicator(CallaRo.enuIndicatorType.indDIRECT_TREND)

        InitializeDescription("Running Average Price", "RAP", "")

        ' VoteLines
        InitializeDisplaySettings(UBound(asVoteLine) + 1, asVoteLine, aclrVoteLine, aeLineStyle)

    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Return True
    End Function

    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotExBase, ByVal oSignals As CallaRo.CVoteLineBase)
        Dim afIndicator() As Single

        PlotIndicator(oDP, afIndicator, oIndicators, oPlot, True)

    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        bSeperateArrays = False

        ' Passes no plot object and turns drawing off. oPlot is used only inside the If in
        ' PlotIndicator, so it is never touched on this path.
        If (PlotIndicator(oDP, afLongIndicator, oIndicators, Nothing, False)) Then
            afShortIndicator = afLongIndicator
            Return True
        End If
        Return False
    End Function

    Private Function PlotIndicator(ByVal oDP As CallaRo.CNSDPBase, ByRef afIndicator() As Single, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase, ByVal bShouldPlot As Boolean) As Boolean
        Dim bIndicatorExists As Boolean
        With oIndicators
            ' Runs over NumRec records starting at record 0. NumRec is not checked before the
            ' call, so empty data is left to the library's return value.
            bIndicatorExists = .indRunningAveragePrice(0, oDP.NumRec, oDP.ArrClose, afIndicator)
        End With
        If (bIndicatorExists And bShouldPlot) Then
            With oPlot
                .PlotFullIndicator(0, oDP.NumRec - 1, afIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0), afIndicator, afIndicator)
                ' The indicator is passed as its own floor and ceiling, so the scale follows the
                ' line's range.
                .PlotFullScaleAuto(afIndicator, afIndicator)
            End With
        End If

        Return bIndicatorExists

    End Function

End Class
