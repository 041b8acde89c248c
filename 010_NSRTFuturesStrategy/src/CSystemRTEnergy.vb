Option Explicit On
Option Strict On

Public Class CSystemRTEnergy
    Inherits CallaRo.CSystemBase

#Region " CSystemRTEnergy (Public Methods) "

    Public Sub New()
        ' These nine arrays are parallel. Index 0 is Gap Threshold and index 1 is Aggressive, so
        ' every array needs the same length and order.
        Dim SZPARAMETERNAME() As String = {"Gap Threshold", "Aggressive"}
        Dim EPARAMETERTYPE() As CallaRo.enuParamType = {CallaRo.enuParamType.Number, CallaRo.enuParamType.TrueFalse}
        ' The TrueFalse parameter uses -1 for True and 0 for False. Stepping by 1 from -1 to 0
        ' covers both values.
        Dim AFSTARTVALUE() As Single = {0.5F, -1}
        Dim AFSTOPVALUE() As Single = {3, 0}
        Dim AFSTEPVALUE() As Single = {0.5F, 1}
        Dim ABOPTIMIZED() As Boolean = {False, False}
        Dim SFMAXVALUE() As Single = {0.5F, -1}
        Dim SFMINVALUE() As Single = {3, 0}
        Dim SFDEFAULTVALUE() As Single = {1.5F, 0}

        Call InitializeSystem(CallaRo.enuSystemClass.Futures)
        Call InitializeDescription("RT Energy",
                                   "RTE",
                                   "RT Energy")

        ' The parameter count comes from the name array, so a new parameter must be added to every
        ' array above.
        Call InitializeParameters(SZPARAMETERNAME.Length, SZPARAMETERNAME, EPARAMETERTYPE, SFDEFAULTVALUE)
        Call InitializeParameterDisplaySettings(SFMAXVALUE, SFMINVALUE)
        Call InitializeOptimization(AFSTARTVALUE, AFSTOPVALUE, AFSTEPVALUE, ABOPTIMIZED)
    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Const CTIMEOUT As Integer = 200
        ' This is a fixed 200 bars and does not depend on afMaxParm.
        WarmupPeriod = CTIMEOUT
    End Function

    Public Overrides Sub CreatePlot(ByVal oDP As CallaRo.CNSDPBase, _
                                    ByVal oSignals As CallaRo.CSignalsBase, _
                                    ByVal oIndicators As CallaRo.CIndicatorLibBase, _
                                    ByVal oPlot As CallaRo.CSystemPlotBase)

        If oPlot Is Nothing Then Exit Sub
        ' The whole series is processed, from record 0 to NumRec - 1. Nothing is drawn when oPlot
        ' is Nothing.
        Call CreateSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators)
    End Sub

#End Region

#Region " CSystemRTEnergy (Private Methods) "

    ''' <summary>
    ''' The class carried no CreateSignals, which CSystemBase requires and CreatePlot calls; this
    ''' one is written for this project from the parameters the constructor declares. A long
    ''' fires when a bar opens above the prior high by at least Gap Threshold times the prior
    ''' bar's 14-bar ATR, a short when it opens that far below the prior low. Unless Aggressive is
    ''' set, the gap must also hold to the close (close above the prior high, below the prior low).
    ''' </summary>
    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, _
                                       ByVal lEndRec As Integer, _
                                       ByVal oDP As CallaRo.CNSDPBase, _
                                       ByVal oSignals As CallaRo.CSignalsBase, _
                                       ByVal oIndicators As CallaRo.CIndicatorLibBase)

        Dim fThreshold As Single = mafParamValue(0)
        Dim bAggressive As Boolean = mafParamValue(1) <> 0
        Dim fGap As Single
        Dim i As Integer

        For i = System.Math.Max(lStartRec, 0) + 1 To lEndRec
            fGap = fThreshold * oDP.ATREx(i - 1, 14)
            If oDP.Open(i) - oDP.High(i - 1) >= fGap Then
                If bAggressive Or oDP.Close(i) > oDP.High(i - 1) Then
                    Call oSignals.AddSignalToPlot(CallaRo.enuSignals.Long, i, 0.0F, CallaRo.enuPCDChartZone.eLeft)
                End If
            ElseIf oDP.Low(i - 1) - oDP.Open(i) >= fGap Then
                If bAggressive Or oDP.Close(i) < oDP.Low(i - 1) Then
                    Call oSignals.AddSignalToPlot(CallaRo.enuSignals.Short, i, 0.0F, CallaRo.enuPCDChartZone.eLeft)
                End If
            End If
        Next i
    End Sub

#End Region

End Class
