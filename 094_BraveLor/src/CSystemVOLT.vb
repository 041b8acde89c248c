' Turns closes and volumes into long and short trend-following signals. The constructor registers
' three parameters with the base class. CreateSignals and CreatePlot both go through RunSignals,
' which reads the current parameter values and builds a simple moving average of volume. It hands
' that average and the closes to GenerateSignalsVOLT. That shared routine walks the bars once,
' keeping the armed direction and a count of qualifying bars in local variables, and adds each
' signal to oSignals. In plot mode it draws a volume line for each signal, and RunSignals then
' plots the collected signals.
Option Strict Off
Option Explicit On

'********************************************************************************
' System: Volume based Trend Following
'********************************************************************************
''' <summary>
''' Volume trend system for long and short trend following. A two-bar turn in the close arms a
''' trend, and a run of bars with rising volume in that direction confirms it.
''' </summary>
Public Class CSystemVOLT
    Inherits CallaRo.CSystemBase


    ''' <summary>
    ''' Index 0 is the percent volume change, index 1 the number of extra qualifying bars, and index
    ''' 2 the volume average length. RunSignals reads them back through mafParamValue in that order.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        Dim sDescription As String
        Dim alLColor(0) As System.Drawing.Color
        Dim alLStyle(0) As CallaRo.enuLineStyle
        Dim astrLName(2) As String
        Dim aenmLParam(2) As CallaRo.enuParamType
        Dim alLParamInitial(2), alLParamStart(2), alLParamLimit(2), alLParamIncrem(2) As Single
        Dim abLParamEnabled(2) As Boolean
        Dim alDisplayParamStart(2), alDisplayParamLimit(2) As Single

        sDescription = "The Volume Trend system measures volume increasing with trend after a relative minimum of price, confirming that a reversal is in progress.  The VOL-T system generates a buy signal when a volume-supported uptrend is underway, and a sell signal when a volume-supported downtrend is underway."

        ' Colors
        alLColor(0) = System.Drawing.Color.Cyan

        ' Parameter Names
        astrLName(0) = "Percent Volume Change"
        astrLName(1) = "Delay"
        astrLName(2) = "Volume Average Period"

        ' Parameters
        aenmLParam(2) = CallaRo.enuParamType.LENGTH

        ' Percent volume change defaults to 5, which RunSignals turns into a ratio of 0.05.
        ' Optimization steps it from 1 to 10, while the display range goes up to 100.
        alLParamInitial(0) = 5
        alLParamStart(0) = 1
        alLParamLimit(0) = 10
        alLParamIncrem(0) = 1
        abLParamEnabled(0) = True

        ' Delay is optimized from 0 to 3. At 0 the first qualifying bar already signals.
        alLParamInitial(1) = 1
        alLParamStart(1) = 0
        alLParamLimit(1) = 3
        alLParamIncrem(1) = 1
        abLParamEnabled(1) = True

        ' The average length would be optimized over 3, 5, 7 and 9, but its enabled flag is False.
        ' It also sets the warmup and the first bar that GenerateSignalsVOLT examines.
        alLParamInitial(2) = 7
        alLParamStart(2) = 3
        alLParamLimit(2) = 9
        alLParamIncrem(2) = 2
        abLParamEnabled(2) = False

        alDisplayParamStart(0) = 1
        alDisplayParamStart(1) = 0
        alDisplayParamStart(2) = 3

        alDisplayParamLimit(0) = 100
        alDisplayParamLimit(1) = 5
        alDisplayParamLimit(2) = 100

        InitializeSystem(CallaRo.enuSystemClass.TREND_FOL_LONG_SHORT)
        InitializeDescription("Volume Trend", "VOL-T", sDescription)
        InitializeDisplaySettings(1, Nothing, alLColor, alLStyle, Nothing)
        ' The count 3 matches the parameter arrays above, which are all dimensioned (2).
        InitializeParameters(3, astrLName, aenmLParam, alLParamInitial)
        InitializeParameterDisplaySettings(alDisplayParamStart, alDisplayParamLimit, Nothing, Nothing, Nothing, Nothing)
        InitializeOptimization(alLParamStart, alLParamLimit, alLParamIncrem, abLParamEnabled)

    End Sub


    ''' <summary>
    ''' The warmup equals the largest volume average length, which is the same offset
    ''' GenerateSignalsVOLT adds to lStartRec before its first bar.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

        Return CInt(afMaxParm(2))

    End Function


    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase)

        ' In the signal-only pass oPlot is Nothing and bPlot is False, so GenerateSignalsVOLT
        ' never touches oPlot.
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

    End Sub


    Public Overrides Sub CreatePlot(ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase)

        ' The plot pass always covers every record from 0 to NumRec - 1, whatever range was used
        ' for signals.
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

    End Sub


    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase, ByVal bPlot As Boolean)

        Dim fTol As Single
        Dim lDelay, lAveragePeriod, lLookbackPeriod As Integer
        Dim alAverage() As Single
        Dim alArray(3) As Single
        Dim astrLabel(3) As String

        ' The default of 5 gives fTol = 0.05, the smallest per-bar rise in volume, measured
        ' against the average, that counts.
        fTol = mafParamValue(0) / 100
        lDelay = CInt(mafParamValue(1))
        lAveragePeriod = CInt(mafParamValue(2))

        ' An empty or reversed range gives a count of zero or less and stops before any indicator
        ' work.
        lLookbackPeriod = lEndRec - lStartRec + 1
        If lLookbackPeriod <= 0 Then
            Exit Sub
        End If

        ' If the average cannot be built, no signals are made and nothing is plotted.
        If Not oIndicators.indSimpleMovAvg(lStartRec, lLookbackPeriod, oDP.ArrVolume, lAveragePeriod, alAverage) Then
            Exit Sub
        End If

        '** Run Volume trader
        GenerateSignalsVOLT(lAveragePeriod, fTol, lDelay, lStartRec, lEndRec, oDP.ArrClose, oDP.ArrVolume, alAverage, oSignals, oPlot, bPlot, manLineColor, manLineStyle, manLineWidth)
        If bPlot Then
            '* Plot Volume Line
            alArray(0) = 0 : astrLabel(0) = CStr(0)
            ' Volume lines were already drawn inside GenerateSignalsVOLT as signals fired. This
            ' plots the signals after all bars are done.
            oPlot.PlotVolumeSignals(oSignals)
        End If


    End Sub
    ''' <summary>
    ''' Runs a single forward pass with a small state machine. A close peak or valley at the
    ''' previous bar arms a down or up trend and resets the count. Later bars extend the count,
    ''' reset it or disarm the trend. The peak and valley tests come first, so a new one replaces
    ''' the armed direction even on a bar that would otherwise have counted. Every examined bar
    ''' divides by afAverage, so it must hold values from lStartRec + lVM1 onward.
    ''' </summary>
    Private Shared Sub GenerateSignalsVOLT(ByVal lVM1 As Integer, ByVal fTol As Single, ByVal lTSB As Integer, ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal afClose() As Single, ByVal afVolume() As Single, ByRef afAverage() As Single, ByVal oSignals As CallaRo.CSignalsBase, ByVal oPlot As CallaRo.CSystemPlotBase, ByVal bPlot As Boolean, ByVal anLineColor() As Integer, ByVal anLineStyle() As CallaRo.enuLineStyle, ByVal anLineWidth() As Short)

        '********************************************************************************
        '* Purpose: Generates the volume trend signals
        '*
        '* Inputs:
        '*          lVM1 - number of previous days to use for simple moving average (Length)
        '*          fTol - precentage of change in volume over previous day (Variable)
        '*          lTSB - number filters / delay (Delay)
        '*          afClose() - price to compare volume trend with
        '*          afVolume - volume array
        '********************************************************************************

        Dim bInUpTrend As Boolean
        Dim bInDownTrend As Boolean
        ' Counts consecutive bars in the armed direction whose volume rise qualified. A
        ' weak-volume bar or a new peak or valley resets it.
        Dim lCount As Integer
        Dim lCurrRec As Integer

        '** Loop through the market data
        For lCurrRec = lStartRec + lVM1 To lEndRec

            '* Check for new trend
            If (afClose(lCurrRec - 2) < afClose(lCurrRec - 1)) AndAlso (afClose(lCurrRec) < afClose(lCurrRec - 1)) Then
                '* New Downtrend
                bInDownTrend = True : bInUpTrend = False : lCount = 0

            ElseIf (afClose(lCurrRec - 2) > afClose(lCurrRec - 1)) AndAlso (afClose(lCurrRec) > afClose(lCurrRec - 1)) Then
                '* New Uptrend
                bInUpTrend = True : bInDownTrend = False : lCount = 0

                '* Check for downtrend signal
            ElseIf bInDownTrend Then
                ' A rising close ends the downtrend without a signal, and it stays off until the
                ' next close peak arms it again.
                If afClose(lCurrRec - 1) > afClose(lCurrRec) Then
                    ' The volume change is scaled by this bar's average, not by the previous
                    ' volume. Example: volume going from 1000 to 1100 with an average of 1500
                    ' gives 100 / 1500 = 0.067, which is above 0.05, so the bar counts.
                    If ((afVolume(lCurrRec) - afVolume(lCurrRec - 1)) / afAverage(lCurrRec)) > fTol Then
                        lCount += 1
                        ' The sell fires once lCount exceeds lTSB. So a delay of 1 needs two
                        ' qualifying bars.
                        If lCount > lTSB Then
                            ' The sell is placed at the average volume level in the volume zone.
                            ' Disarming right after means at most one sell per armed downtrend.
                            oSignals.AddSignalToPlot(CallaRo.enuSignals.SELL, lCurrRec, afAverage(lCurrRec), CallaRo.enuPCDChartZone.VOLUME_COMPARISON)
                            bInDownTrend = False
                            If bPlot Then ' Plot volume line
                                ' The line joins the previous and current bar volumes, marking the
                                ' rise that triggered the signal.
                                oPlot.PlotVolumeLine(lCurrRec - 1, afVolume(lCurrRec - 1), lCurrRec, afVolume(lCurrRec), anLineColor(0), anLineStyle(0), anLineWidth(0))
                            End If
                        End If
                    Else
                        ' A falling close with too little volume rise restarts the count but keeps
                        ' the downtrend armed.
                        lCount = 0
                    End If
                Else
                    bInDownTrend = False
                End If

                '* Check for uptrend signal
            ElseIf bInUpTrend Then
                ' Mirrors the downtrend branch: a rising close can extend the uptrend, and a
                ' falling close disarms it.
                If afClose(lCurrRec - 1) < afClose(lCurrRec) Then
                    If ((afVolume(lCurrRec) - afVolume(lCurrRec - 1)) / afAverage(lCurrRec)) > fTol Then
                        lCount += 1
                        ' The buy needs lCount to exceed lTSB, the same as the sell. A delay
                        ' of 1 needs two qualifying bars.
                        If lCount > lTSB Then
                            oSignals.AddSignalToPlot(CallaRo.enuSignals.BUY, lCurrRec, afAverage(lCurrRec), CallaRo.enuPCDChartZone.VOLUME_COMPARISON)
                            ' Only one buy is made per armed uptrend. A new close valley is needed
                            ' to arm it again.
                            bInUpTrend = False
                            If bPlot Then ' Volume line
                                oPlot.PlotVolumeLine(lCurrRec - 1, afVolume(lCurrRec - 1), lCurrRec, afVolume(lCurrRec), anLineColor(0), anLineStyle(0), anLineWidth(0))
                            End If
                        End If
                    Else
                        ' Weak volume on a rising close restarts the count while the uptrend stays
                        ' armed.
                        lCount = 0
                    End If
                Else
                    bInUpTrend = False
                End If
            End If
        Next lCurrRec

    End Sub

End Class
