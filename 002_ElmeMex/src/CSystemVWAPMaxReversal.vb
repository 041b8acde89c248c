Imports CallaRo

''' <summary>
''' Signals when the close crosses the outermost band or oscillator level.
''' </summary>
Public Class CSystemVWAPMaxReversal
    Inherits CSystemBase
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Return CInt(mafParamValue(3))
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
    End Sub
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
    End Sub
    Private Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As IOTSignals, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As IOTSystemPlot, ByVal bPlot As Boolean)
        Dim afVWAPBand As Single() = Nothing
        Dim aafVWAPBandLevels(3)() As Single
        Dim aafOscilatorLevels(3)() As Single
        Dim anCrossovers As Integer()
        Dim nVWAPOption As enuPeriodicity = CType(mafParamValue(0) + 1, enuPeriodicity)
        ' The band outputs come back in reverse order (2, 1, 0). If the bands cannot be built,
        ' nothing is signalled or drawn.
        If Not CVWAPBandsIndicator.indVWAPBands(oDP, oIndicators, nStartRec, nEndRec - nStartRec + 1, nVWAPOption, CInt(mafParamValue(1)), CInt(mafParamValue(2)), CInt(mafParamValue(3)), mafParamValue(4), oDP.ArrDate(), oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), oDP.ArrVolume(), aafVWAPBandLevels(2), aafVWAPBandLevels(1), aafVWAPBandLevels(0), afVWAPBand, aafOscilatorLevels(0), aafOscilatorLevels(1), aafOscilatorLevels(2), anCrossovers) Then Exit Sub
        ' Starts one bar in, because each test reads the previous close.
        For i As Integer = nStartRec + 1 To nEndRec
            ' The crossings are strict: a close exactly on the level, on either bar, gives no
            ' signal. The long test wins if both match.
            If oDP.Close(i - 1) < aafVWAPBandLevels(2)(i) AndAlso oDP.Close(i) > aafVWAPBandLevels(2)(i) Then
                oSignals.AddSignal(enuSignals.Long, i)
            ElseIf oDP.Close(i - 1) > aafOscilatorLevels(2)(i) AndAlso oDP.Close(i) < aafOscilatorLevels(2)(i) Then
                oSignals.AddSignal(enuSignals.Short, i)
            End If
        Next

        ' Signals are added before this point, so CreatePlot also produces them.
        If Not bPlot Then Return

        CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, nVWAPOption, oDP.NumRec, afVWAPBand, anCrossovers, manLineColor(0), manLineStyle(0), manLineWidth(0))

        If mafParamValue(5) <> 0 Then
            CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, nVWAPOption, oDP.NumRec, aafVWAPBandLevels(2), anCrossovers, manLineColor(3), manLineStyle(3), manLineWidth(3))
            CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, nVWAPOption, oDP.NumRec, aafOscilatorLevels(2), anCrossovers, manLineColor(6), manLineStyle(6), manLineWidth(6))
        End If
    End Sub

End Class
