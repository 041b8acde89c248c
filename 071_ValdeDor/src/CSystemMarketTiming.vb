' Turns a price series into short and buy signals using bands set a multiple of the standard
' deviation above and below a simple moving average. The constructor registers four plot lines and
' two parameters, Periods and Bandwidth, which are read later as ParameterValue(0) and
' ParameterValue(1). CreateSignals and CreatePlot both go through RunSignals, which gets data from
' CMarketIndicator, computes the average and deviation, builds the bands and emits signals; only
' CreatePlot draws.
Imports System.Drawing
Imports CallaRo

Public Class CSystemMarketTiming : Inherits CSystemBase

    ''' <summary>
    ''' RunSignals starts its loop no earlier than this record, so arrClose(i - 1) always has a
    ''' prior bar. WarmupPeriod returns it, or the largest Periods value if that is greater.
    ''' </summary>
    Private Const MINPERIOD As Integer = 28

    Public Sub New()
        Const sDescription As String = "This system fires signals based on the market timing indicator."

        Const nNumLines As Integer = 4
        ' Line settings are read back by index in RunSignals, so this order fixes the pairing: 0
        ' the market series, 1 the average, 2 the upper band, 3 the lower band.
        Dim arrLineDescriptions As String() = {"Market Timing", "Moving Average", "Upper Band", "Lower Band"}
        Dim arrLineColors As Color() = {Color.Blue, Color.Gray, Color.Red, Color.Green}
        ' Left unfilled, so every line gets the enum's default style.
        Dim arrLineStyles(nNumLines - 1) As enuLineStyle
        Dim arrLineWidths As Short() = {1, 1, 1, 1}

        Const nNumParams As Integer = 2
        Dim arrParamNames As String() = {"Periods", "Bandwidth"}
        Dim arrParamTypes As enuParamType() = {enuParamType.PositiveInteger, enuParamType.Real}
        Dim arrDefaultParamValues As Single() = {100, 1.5}
        Dim arrOptMinsValues As Single() = {1, 0}
        Dim arrOptMaxesValues As Single() = {250, 5}
        Dim arrOptMinsValuesALL As Single() = {1, 0}
        Dim arrOptMaxesValuesALL As Single() = {250, 5}
        Dim arrOptMinsValuesDEVIATION As Single() = {10, 0.25}
        Dim arrOptAllowOptimization(nNumParams - 1) As Boolean

        Call InitializeSystem(enuSystemClass.Trending)
        Call InitializeDescription("Market Timing System", "MTS", sDescription)

        Call InitializeDisplaySettings(nNumLines, arrLineDescriptions, arrLineColors, arrLineStyles, arrLineWidths)
        Call InitializeParameters(nNumParams, arrParamNames, arrParamTypes, arrDefaultParamValues)
        Call InitializeParameterDisplaySettings(arrOptMinsValues, arrOptMaxesValues)
        Call InitializeOptimization(arrOptMinsValuesALL, arrOptMaxesValuesALL, arrOptMinsValuesDEVIATION, arrOptAllowOptimization)

        Return

    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

        ' Uses the highest Periods value under test, so the warm-up covers the longest average; a
        ' maximum of 250 gives 250, while 10 still gives 28.
        Return Math.Max(MINPERIOD, CInt(afMaxParm(0)))

    End Function

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        If ParameterValue(0) >= 1 And ParameterValue(1) >= 0 Then
            ValidParameters = True
        Else
            ' Periods is tested first, so when both values are bad only the Periods message is
            ' returned.
            If ParameterValue(0) < 1 Then
                sErrorDescription = "Periods cannot be less than one."
            Else
                sErrorDescription = "Bandwidth cannot be less than zero."
            End If
            ValidParameters = False
        End If

    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        RunSignals(oDP, lStartRec, lEndRec, oSignals, oIndicators, Nothing, False)

    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

        ' Always spans the whole data set from record 0, whatever range signals were last created
        ' for.
        RunSignals(oDP, 0, oDP.NumRec - 1, oSignals, oIndicators, oPlot, True)

    End Sub


    Private Sub RunSignals(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As IOTSystemPlot, ByVal bPlot As Boolean)

        Dim i As Integer
        Dim T As Integer = CInt(ParameterValue(0))
        Dim W As Single = ParameterValue(1)

        Dim blnSignal As Boolean
        Dim arrClose As Single()
        Dim arrMA As Single()
        Dim arrMTU As Single()
        Dim arrMTL As Single()
        Dim arrStdDev As Single()
        Dim arrPlotMin As Single()
        Dim arrPlotMax As Single()

        If nEndRec < nStartRec Then Exit Sub

        Dim oTM As New CMarketIndicator
        ' If the market data cannot be obtained, the routine leaves before sizing any arrays, so
        ' nothing is signalled or drawn.
        If oTM.GetEntryFilterData(oDP, oIndicators, arrClose, arrClose, blnSignal) = False Then GoTo ExitRoutine
        oTM = Nothing

        ' Sized for indices 0 through nEndRec, so a record number is used directly as an index;
        ' entries start at zero.
        ReDim arrMA(nEndRec)
        ReDim arrMTU(nEndRec)
        ReDim arrMTL(nEndRec)
        ReDim arrStdDev(nEndRec)
        ReDim arrPlotMin(nEndRec)
        ReDim arrPlotMax(nEndRec)

        ' A failed average or deviation computation also ends the routine with no signals.
        If oIndicators.indSimpleMovAvg(nStartRec, nEndRec + 1, arrClose, T, arrMA) = False Then GoTo ExitRoutine

        If oIndicators.indStdDev(nStartRec, nEndRec + 1, arrClose, T, arrStdDev) = False Then GoTo ExitRoutine

        ' With nStartRec 0 and T 100 the first bar is 100, and with T 10 it is 28. Earlier bars
        ' keep zero band values, and the plot still draws those zeros.
        For i = Math.Max(nStartRec, Math.Max(MINPERIOD, T)) To nEndRec
            ' Average 50, deviation 4 and W 1.5 give bands of 56 and 44; W 0 puts both bands on
            ' the average.
            arrMTU(i) = arrMA(i) + arrStdDev(i) * W
            arrMTL(i) = arrMA(i) - arrStdDev(i) * W
            ' Uses the previous close against the current bar's bands: short when it was above the
            ' upper band and price then fell, buy when it was below the lower band and price then
            ' rose. ElseIf allows at most one signal per bar.
            If arrClose(i - 1) > arrMTU(i) And arrClose(i) < arrClose(i - 1) Then
                oSignals.AddSignal(enuSignals.SHORT, i)
                oSignals.AddSignalToPlot(enuSignals.SHORT, i, arrClose(i), enuPCDChartZone.Automatic)
            ElseIf arrClose(i - 1) < arrMTL(i) And arrClose(i) > arrClose(i - 1) Then
                oSignals.AddSignal(enuSignals.BUY, i)
                oSignals.AddSignalToPlot(enuSignals.BUY, i, arrClose(i), enuPCDChartZone.Automatic)
            End If
        Next

        If bPlot = True Then

            For i = nStartRec To nEndRec
                ' Every drawn line shares these 0 and 100 bounds over the drawn range.
                arrPlotMin(i) = 0
                arrPlotMax(i) = 100
            Next

            oPlot.PlotFullScaleAuto(arrPlotMin, arrPlotMax)
            With oPlot
                .PlotFullIndicator(nStartRec, nEndRec, arrClose, ArrLineColor(0), ArrLineStyle(0), ArrLineWidth(0), arrPlotMin, arrPlotMax)
                .PlotFullIndicator(nStartRec, nEndRec, arrMTU, ArrLineColor(2), ArrLineStyle(2), ArrLineWidth(2), arrPlotMin, arrPlotMax)
                .PlotFullIndicator(nStartRec, nEndRec, arrMTL, ArrLineColor(3), ArrLineStyle(3), ArrLineWidth(3), arrPlotMin, arrPlotMax)
                .PlotFullIndicator(nStartRec, nEndRec, arrMA, ArrLineColor(1), ArrLineStyle(1), ArrLineWidth(1), arrPlotMin, arrPlotMax)
                .PlotFullSignals(oSignals, arrPlotMin, arrPlotMax)
            End With

        End If

ExitRoutine:
        Return

    End Sub
End Class
