' Builds a VWAP band system. It asks an external band routine for the VWAP, three lower levels and
' three upper levels. It then marks a long when the close crosses up through the outermost lower
' band, and a short when it crosses down through the outermost upper level. The constructor
' registers six parameters and seven plot lines, and RunSignals later reads both by index through
' mafParamValue and the manLine arrays. CreateSignals and CreatePlot both call RunSignals; the
' plotting path covers every record and adds signals before drawing.
Imports CallaRo

''' <summary>
''' Signals when the close crosses the outermost band or oscillator level.
''' </summary>
Public Class CSystemVWAPMaxReversal
    Inherits CSystemBase

    Public Sub New()
        ' 6 parameters in the order the methods below read them (mafParamValue(0) to
        ' mafParamValue(5)) and 7 plot lines in the order they read manLineColor.
        Dim asPlotLabel() As String = {"VWAP", "VWAP -1", "VWAP -2", "VWAP -3", "VWAP +1", "VWAP +2", "VWAP +3"}
        Dim anLineColor() As System.Drawing.Color = {System.Drawing.Color.Blue, System.Drawing.Color.Green, System.Drawing.Color.Green, System.Drawing.Color.Green, System.Drawing.Color.Red, System.Drawing.Color.Red, System.Drawing.Color.Red}
        ' Never filled, so each of the seven lines gets the enumeration's default style.
        Dim anLineStyle(6) As enuLineStyle
        Dim anLineWidth() As Short = {1, 1, 1, 1, 1, 1, 1}
        Dim asFieldDisplayLabel() As String = {"Boundary", "Boundary Periods", "Band Method", "Deviation Periods", "Deviation Factor", "Plot Bands"}
        Dim anFieldType() As enuParamType = {enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeBoolean}
        ' Defaults follow the label order: daily boundary, one boundary period, band method 1, 20
        ' deviation periods, factor 1, bands plotted.
        Dim afParamDefault() As Single = {1, 1, 1, 20, 1, 1}
        Dim afParamMin() As Single = {1, 1, 1, 2, 0.5F, 0}
        Dim afParamMax() As Single = {4, 10, 3, 100, 3, 1}
        Dim afParamIncrement() As Single = {1, 1, 1, 1, 0.5F, 1}
        ' Never set, so all six entries stay False and no parameter is flagged for optimization.
        Dim abIncludeInOptimization(5) As Boolean
        Dim anNumEnumValues(5) As Integer
        Dim anEnumValue(5)() As Integer
        Dim asFieldEnumLabel(5)() As String
        ' Only the two enum parameters, 0 and 2, get value lists; the other slots keep a zero
        ' count and Nothing arrays.
        anNumEnumValues(0) = 4
        anEnumValue(0) = New Integer() {1, 2, 3, 4}
        asFieldEnumLabel(0) = New String() {"1 - Daily", "2 - Weekly", "3 - Monthly", "4 - Quarterly"}
        anNumEnumValues(2) = 3
        anEnumValue(2) = New Integer() {1, 2, 3}
        asFieldEnumLabel(2) = New String() {"1 - Abs. Difference VWAP-Close", "2 - Difference VWAP-Close", "3 - Close"}

        InitializeSystem(enuSystemClass.enuSystemClassOscillator)
        InitializeDescription("VWAP Max Reversal", "VWAP-MR", "Long when the close crosses above the outermost lower band, short when it crosses below the outermost upper band")
        InitializeDisplaySettings(asPlotLabel.Length, asPlotLabel, anLineColor, anLineStyle, anLineWidth)
        InitializeParameters(asFieldDisplayLabel.Length, asFieldDisplayLabel, anFieldType, afParamDefault)
        InitializeParameterDisplaySettings(afParamMin, afParamMax, Nothing, anNumEnumValues, anEnumValue, asFieldEnumLabel)
        InitializeOptimization(afParamMin, afParamMax, afParamIncrement, abIncludeInOptimization)
    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' Warmup is the largest Deviation Periods value, rounded by CInt; at the maximum of 100 it
        ' asks for 100 bars.
        Return CInt(afMaxParm(3))
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
    End Sub
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        ' Plotting always spans every record from 0 to NumRec - 1, whatever range CreateSignals
        ' may be given.
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
    End Sub
    Private Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As IOTSignals, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As IOTSystemPlot, ByVal bPlot As Boolean)
        Dim afVWAPBand As Single() = Nothing
        Dim aafVWAPBandLevels(3)() As Single
        Dim aafOscilatorLevels(3)() As Single
        Dim anCrossovers As Integer()
        ' The Boundary choice is shifted by one before the cast, so a stored 2 (Weekly) becomes
        ' enuPeriodicity value 3.
        Dim nVWAPOption As enuPeriodicity = CType(mafParamValue(0) + 1, enuPeriodicity)
        ' The band outputs come back in reverse order (2, 1, 0). If the bands cannot be built,
        ' nothing is signalled or drawn.
        If Not CVWAPBandsIndicator.indVWAPBands(oDP, oIndicators, nStartRec, nEndRec - nStartRec + 1, nVWAPOption, CInt(mafParamValue(1)), CInt(mafParamValue(2)), CInt(mafParamValue(3)), mafParamValue(4), oDP.ArrDate(), oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), oDP.ArrVolume(), aafVWAPBandLevels(2), aafVWAPBandLevels(1), aafVWAPBandLevels(0), afVWAPBand, aafOscilatorLevels(0), aafOscilatorLevels(1), aafOscilatorLevels(2), anCrossovers) Then Exit Sub
        ' Starts one bar in, because each test reads the previous close.
        For i As Integer = nStartRec + 1 To nEndRec
            ' The crossings are strict: a close exactly on the level, on either bar, gives no
            ' signal. The long test wins if both match.
            If oDP.Close(i - 1) < aafVWAPBandLevels(2)(i) AndAlso oDP.Close(i) > aafVWAPBandLevels(2)(i) Then
                ' Index 2 of the band array is the level drawn below with the "VWAP -3" line
                ' settings.
                oSignals.AddSignal(enuSignals.Long, i)
            ElseIf oDP.Close(i - 1) > aafOscilatorLevels(2)(i) AndAlso oDP.Close(i) < aafOscilatorLevels(2)(i) Then
                ' Example: closes of 105 then 99 against a level of 100 give a short; 100 then 99
                ' gives none.
                oSignals.AddSignal(enuSignals.Short, i)
            End If
        Next

        ' Signals are added before this point, so CreatePlot also produces them.
        If Not bPlot Then Return

        ' The VWAP line uses plot slot 0 and is passed the same anCrossovers array as the band
        ' lines.
        CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, nVWAPOption, oDP.NumRec, afVWAPBand, anCrossovers, manLineColor(0), manLineStyle(0), manLineWidth(0))

        ' Any nonzero Plot Bands value draws only the two outermost lines, using slots 3 and 6 so
        ' they match the "VWAP -3" and "VWAP +3" labels.
        If mafParamValue(5) <> 0 Then
            CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, nVWAPOption, oDP.NumRec, aafVWAPBandLevels(2), anCrossovers, manLineColor(3), manLineStyle(3), manLineWidth(3))
            CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, nVWAPOption, oDP.NumRec, aafOscilatorLevels(2), anCrossovers, manLineColor(6), manLineStyle(6), manLineWidth(6))
        End If
    End Sub

End Class
