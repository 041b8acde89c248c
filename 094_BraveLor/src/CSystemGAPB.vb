' Flags gap breakouts. A long entry comes when a bar's low clears the prior bar's high by a set
' percentage of that high, or by a multiple of the average true range series returned by
' indWildersVolatility. A short entry comes for the mirror gap below the prior low. The signal
' scan and the chart both go through RunSignals, which reads the three parameters and builds the
' volatility series. It then hands everything to the shared GenerateSignalsGAP loop, which also
' draws a rectangle over each gap when plotting.
Imports System.Drawing
Imports CallaRo
Imports CallaRo.modBaseFunctions
Public Class CSystemGAPB
    Inherits CSystemBase

    Public Sub New()

        Dim sDescription As String = "This system issues a long signal when price gaps up by a certain " & _
                     "percentage or multiple of ATR (average true range).  Similarly, it issues a short signal " & _
                     "when price gaps down by a specific amount, or more.  The gap percentage, ATR, and " & _
                     "ATR periods can be optimized."
        Dim lnumSystemLines As Integer = 1
        Dim alLineColor As Color() = {Color.Blue}
        Dim aenLineStyle As enuLineStyle() = New enuLineStyle(0) {}
        Dim lnumParameters As Integer = 3
        Dim asParameterLabels As String() = {"Percent", "ATRs", "ATR Periods"}
        Dim aenParameterTypes As enuParamType() = {enuParamType.Float, enuParamType.Float, enuParamType.Int}
        ' Percent is entered in whole percent, so 0.5 means half a percent; RunSignals divides it
        ' by 100 before any comparison.
        Dim afParameterValues As Single() = {0.5, 0.5, 8}
        Dim afOptimizeMinValues As Single() = {0.1, 0.1, 4}
        Dim afOptimizeMaxValues As Single() = {2, 1, 12}
        Dim afOptimizeIncrement As Single() = {0.5, 0.1, 2}
        ' Only the ATR multiple is flagged as optimizable, although ranges are listed for all
        ' three parameters.
        Dim abCanOptimize As Boolean() = {False, True, False}

        InitializeSystem(enuSystemClass.enuSystemClassOscillator)
        InitializeDescription("Gap Breakout", "GAP-B", sDescription)
        InitializeDisplaySettings(lnumSystemLines, Nothing, alLineColor, aenLineStyle, Nothing)
        InitializeParameters(lnumParameters, asParameterLabels, aenParameterTypes, afParameterValues)
        InitializeOptimization(afOptimizeMinValues, afOptimizeMaxValues, afOptimizeIncrement, abCanOptimize)

    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' The warmup equals the largest ATR period under test, because the scan begins that many
        ' bars after the start record.
        Return CInt(afMaxParm(2))
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        ' The plot path covers every record, from index 0 to the last one.
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
    End Sub

    Private Sub RunSignals(ByVal nStartRec As Integer, _
                           ByVal nEndRec As Integer, _
                           ByVal oDP As CNSDPBase, _
                           ByVal oSignals As CSignalsBase, _
                           ByVal oIndicators As CIndicatorLibBase, _
                           ByVal oPlot As CSystemPlotBase, _
                           ByVal bPlot As Boolean)
        Dim nLength As Integer
        Dim fPercent As Single
        Dim fATRMult As Single
        Dim lngDays As Integer
        Dim afAvgTR As Single()

        If nEndRec < nStartRec Then
            Exit Sub
        End If

        fPercent = mafParamValue(0)
        fATRMult = mafParamValue(1)
        lngDays = CInt(mafParamValue(2))
        nLength = nEndRec - nStartRec + 1
        ' Stops when the period is below 1 or the range holds fewer records than the ATR period.
        ' With exactly lngDays records the scan start lStartRec + lngDays is already past nEndRec,
        ' so no signals come out.
        If nLength <= 0 Or lngDays < 1 Or nLength < lngDays Then Exit Sub

        ' A False result from the volatility call ends the run without signals.
        If oIndicators.indWildersVolatility(nStartRec, nLength, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, lngDays, _
                               afAvgTR) = False Then Exit Sub

        ' Dividing by 100 turns 0.5 into 0.005, so a prior high of 100 requires a low of at least
        ' 100.5 for the percent test.
        Call GenerateSignalsGAP(lngDays, nStartRec, nEndRec, fPercent / 100, fATRMult, oDP.ArrHigh, oDP.ArrLow, afAvgTR, _
                                oSignals, oPlot, bPlot, manLineColor, manLineStyle, manLineWidth)

    End Sub
    Private Shared Sub GenerateSignalsGAP(ByVal lDaysToAVG As Integer, _
                        ByVal lStartRec As Integer, _
                        ByVal lEndRec As Integer, _
                        ByVal fPercent As Single, _
                        ByVal fATRMult As Single, _
                        ByVal afArrHigh() As Single, _
                        ByVal afArrLow() As Single, _
                        ByVal afAvgTR() As Single, _
                        ByVal oSignals As CSignalsBase, _
                        ByVal oPlot As CSystemPlotBase, _
                        ByVal bPlot As Boolean, _
                        ByVal anLineColor() As Integer, _
                        ByVal anLineStyle() As enuLineStyle, _
                        ByVal anLineWidth() As Short)
        '==========================================================
        ' PURPOSE: Generates buy and sell signals based on gap up/down
        ' by either the percentage gap or the ATR gap
        ' from the previous bar.
        ' PARAMETERS: lDaysToAvg - Number of days used to 
        '                 compute average
        '             lStartRec - first record gaps are plotted
        '             lEndRec - last record gaps are plotted
        '             fPercent - Percent gap
        '             fATRMult - Multiple of ATR
        '             afArrHigh - high price array
        '             afArrLow - low price array
        '             afAvgTR - average true range array
        '             oSignals - Signal collection class
        '             oPlot - Plot class
        '             bPlot - plot flag.
        '             anLineColor, anLineStyle, anLineWidth - plot line settings
        ' CALC METHODS:  If Low[i] - High[i-1] >= fPercent * High [i-1]
        '                   BUY signal at open of Day i
        '               If Low[i-1] - High[i] >= fPercent * Low [i-1]
        '                   SELL signal at open of Day i
        '              If Low[i] - High[i-1] >= fATRMult * ATR[i]
        '                   BUY signal at open of Day i
        '               If Low[i-1] - High[i] >= fATRMult * ATR[i]
        '                   SELL signal at open of Day i
        '
        '==========================================================
        Dim i As Integer
        Dim nStartBar As Integer

        ' Starting lDaysToAVG bars after lStartRec keeps i - 1 inside the range and skips bars
        ' before the average has its full period. lDaysToAVG is at least 1 here because RunSignals
        ' rejects smaller values.
        nStartBar = lStartRec + lDaysToAVG
        For i = nStartBar To lEndRec
            ' The ElseIf chain yields at most one signal per bar, tested in the order percent-up,
            ' ATR-up, percent-down, ATR-down. The tests use >=, so a gap exactly at the threshold
            ' counts, and with fPercent at zero a low equal to the prior high already signals
            ' long.
            If afArrLow(i) - afArrHigh(i - 1) >= fPercent * afArrHigh(i - 1) Then
                Call oSignals.AddSignal(enuSignals.EnterLongStop, i)
                If bPlot Then
                    ' The rectangle spans bars i - 1 and i, from the current high down to the
                    ' prior low, so it encloses both bars and the gap between them.
                    oPlot.PlotPriceEngulfRect(i - 1, i, afArrHigh(i), afArrLow(i - 1), anLineColor(0), anLineStyle(0), anLineWidth(0))
                End If
            ElseIf afArrLow(i) - afArrHigh(i - 1) >= fATRMult * afAvgTR(i) Then
                ' Reached only when the percent test fails; with an ATR of 2 at bar i and a
                ' multiple of 0.5, the gap must be at least 1 price unit.
                Call oSignals.AddSignal(enuSignals.EnterLongStop, i)
                If bPlot = True Then
                    oPlot.PlotPriceEngulfRect(i - 1, i, afArrHigh(i), afArrLow(i - 1), anLineColor(0), anLineStyle(0), anLineWidth(0))
                End If
            ElseIf afArrLow(i - 1) - afArrHigh(i) >= fPercent * afArrLow(i - 1) Then
                ' Short tests mirror the long ones: the gap is measured from the prior low down to
                ' the current high, and the percent threshold is scaled by the prior low.
                Call oSignals.AddSignal(enuSignals.EnterShortStop, i)
                If bPlot Then
                    oPlot.PlotPriceEngulfRect(i - 1, i, afArrHigh(i - 1), afArrLow(i), anLineColor(0), anLineStyle(0), anLineWidth(0))
                End If
            ElseIf afArrLow(i - 1) - afArrHigh(i) >= fATRMult * afAvgTR(i) Then
                Call oSignals.AddSignal(enuSignals.EnterShortStop, i)
                If bPlot = True Then
                    oPlot.PlotPriceEngulfRect(i - 1, i, afArrHigh(i - 1), afArrLow(i), anLineColor(0), anLineStyle(0), anLineWidth(0))
                End If
            End If
        Next i
    End Sub

End Class
