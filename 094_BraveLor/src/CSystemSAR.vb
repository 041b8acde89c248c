' Computes a parabolic stop-and-reverse line from the high and low series and posts a short-open
' or long-open signal at every reversal after the first. The constructor registers two parameters,
' step and maximum, with their defaults and optimization ranges in the base class. CreateSignals
' and CreatePlot both go through RunSignals, which reads the current parameter values from
' mafParamValue and hands the price arrays to the shared CalcStopAndReverse. Only the plot path
' passes a plot object and bPlot = True, so SAR segments are drawn as reversals are found.
Option Explicit On
Imports CallaRo

Public Class CSystemSAR
    Inherits CSystemBase

#Region " Initialize parameters "

    Public Sub New()

        Dim strDescription As String
        ' Each array is dimensioned (1), giving two slots, one per parameter or plotted line;
        ' slots not assigned below keep their default values (0 or False).
        Dim aclrLineColor(1) As System.Drawing.Color
        Dim anLineStyle(1) As enuLineStyle
        Dim astrParamName(1) As String
        Dim anParamType(1) As enuParamType
        Dim afParamStart(1) As Single
        Dim afParamStep(1) As Single
        Dim afParamStop(1) As Single
        Dim afParamDefault(1) As Single
        Dim abParamOnOff(1) As Boolean

        strDescription = "The (Parabolic) Stop and Reverse is by definition, always long or short, based on short term changes in trend.  SAR works by continually tightening a trailing stop until the stop level is crossed, at which point it reverses direction.  The two parameters for SAR, Step and Maximum can both be optimized.  Refer to the Systems Volume 3 & 4 manual for a definition of these parameters."

        ' CalcStopAndReverse draws segments that belonged to a long trend with color 0 and
        ' short-trend segments with color 1.
        aclrLineColor(0) = System.Drawing.Color.DarkRed
        aclrLineColor(1) = System.Drawing.Color.Purple

        astrParamName(0) = "SAR Step"
        astrParamName(1) = "SAR Maximum"

        afParamStart(0) = 0.01
        afParamStart(1) = 0.1
        afParamStep(0) = 0.03
        afParamStep(1) = 0.2
        afParamStop(0) = 0.05
        afParamStop(1) = 0.5
        ' RunSignals reads parameter 0 back as the acceleration step and parameter 1 as the cap on
        ' the acceleration factor.
        afParamDefault(0) = 0.02
        afParamDefault(1) = 0.2

        MyBase.InitializeSystem(enuSystemClass.CLASS_STOP_AND_REVERSE)
        MyBase.InitializeDescription("Stop and Reverse", "SAR-C", strDescription)

        MyBase.InitializeDisplaySettings(2, Nothing, aclrLineColor, anLineStyle, Nothing)

        MyBase.InitializeParameters(2, astrParamName, anParamType, afParamDefault)

        MyBase.InitializeOptimization(afParamStart, afParamStep, afParamStop, abParamOnOff)

    End Sub

#End Region

#Region " Public Methods and functions "

    ''' <summary>
    ''' No records are needed before the start, because the SAR seeds itself from the first record's
    ''' high and low.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Return 0
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        ' Signals only, over the caller's range, with no plot object.
        RunSignals(lStartRec, lEndRec, oDP, oSignals, Nothing, False)

    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

        ' Plots cover the whole series, records 0 to NumRec - 1.
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oPlot, True)

    End Sub

#End Region

#Region " Private Methods and functions "

    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)

        Dim fSARStep As Single
        Dim fSARMax As Single
        Dim afSAR() As Single

        ' Negative bounds or an inverted range return without touching oSignals; an empty series
        ' gives NumRec - 1 = -1 and is caught by the first test.
        If lEndRec < 0 Then Exit Sub
        If lStartRec < 0 Then Exit Sub
        If lStartRec > lEndRec Then Exit Sub

        fSARStep = mafParamValue(0)
        fSARMax = mafParamValue(1)

        ' afSAR is sized inside the callee; the base class's per-line color, style and width
        ' arrays set the look of the long and short segments.
        CalcStopAndReverse(lStartRec, lEndRec, oDP.ArrHigh, oDP.ArrLow, afSAR, fSARStep, fSARMax, oSignals, bPlot, oPlot, manLineColor, manLineStyle, manLineWidth)

    End Sub

    ''' <summary>
    ''' Walks the records once, keeping the trend direction, the extreme point fEP, the acceleration
    ''' factor fAF and lCurrentTrend, the bar count within the current trend (0 on a trend's first
    ''' bar). fSAR carries the running extreme of the trend and becomes the first SAR value of the
    ''' next trend, so after a reversal the stop starts at the old trend's extreme. afSAR is
    ''' redimensioned to nEndRec + 1 entries; entries before nStartRec stay 0.
    ''' </summary>
    Private Overloads Shared Sub CalcStopAndReverse(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal afArrHigh() As Single, ByVal afArrLow() As Single, ByRef afSAR() As Single, ByVal fSARStep As Single, ByVal fSARMax As Single, ByVal oSignals As CSignalsBase, ByVal bPlot As Boolean, ByVal oPlot As CSystemPlotBase, ByVal anLineColor() As Integer, ByVal anLineStyle() As enuLineStyle, ByVal anLineWidth() As Short)

        Dim lTrendDirection As Integer
        Dim fSAR As Single
        Dim fEP As Single
        Dim fAF As Single
        Dim lCurrentTrend As Integer
        Dim lCurrentStart As Integer
        Dim nRec As Integer
        Dim bFirstCrossover As Boolean = True

        ' The trend starts as long with the stop at the first low; since low < low is false, the
        ' first record cannot reverse.
        fAF = 0.02
        lTrendDirection = 1
        fEP = afArrHigh(nStartRec)
        fSAR = afArrLow(nStartRec)

        ReDim afSAR(nEndRec)

        lCurrentStart = nStartRec
        For nRec = nStartRec To nEndRec
            ' On a trend's first bar the factor restarts at the fixed 0.02 rather than the step
            ' parameter, the bar's SAR is the carried extreme fSAR, and fEP restarts at this bar's
            ' high (long) or low (short).
            If lCurrentTrend = 0 Then
                fAF = 0.02
                afSAR(nRec) = fSAR
                If lTrendDirection = 1 Then
                    fEP = afArrHigh(nRec)
                Else
                    fEP = afArrLow(nRec)
                End If
            End If
            If lTrendDirection = 1 Then
                If lCurrentTrend > 0 Then
                    ' The stop moves toward the extreme by fAF of the gap, e.g. prior SAR 100, fEP
                    ' 110 and fAF 0.02 give 100.2.
                    afSAR(nRec) = afSAR(nRec - 1) + fAF * (fEP - afSAR(nRec - 1))
                    ' A stop above either of the two prior lows drops to the lower of them, e.g.
                    ' prior lows 100.1 and 101 turn 100.2 into 100.1; at record 1 only one prior
                    ' low exists to check.
                    If nRec > 1 Then
                        If (afSAR(nRec) > afArrLow(nRec - 1)) Or (afSAR(nRec) > afArrLow(nRec - 2)) Then
                            If afArrLow(nRec - 2) < afArrLow(nRec - 1) Then
                                afSAR(nRec) = afArrLow(nRec - 2)
                            Else
                                afSAR(nRec) = afArrLow(nRec - 1)
                            End If
                        End If
                    Else
                        If (afSAR(nRec) > afArrLow(nRec - 1)) Then
                            afSAR(nRec) = afArrLow(nRec - 1)
                        End If
                    End If
                    ' A new high raises the extreme and adds the step to fAF, capped at the
                    ' maximum; with step 0.02 and cap 0.2 the factor reaches 0.2 after nine new
                    ' highs.
                    If afArrHigh(nRec) > fEP Then
                        fEP = afArrHigh(nRec)
                        fAF = fAF + fSARStep
                        If fAF > fSARMax Then fAF = fSARMax
                    End If
                    ' fSAR follows the highest extreme so it can seed the stop of the following
                    ' short trend.
                    If fEP > fSAR Then fSAR = fEP
                End If
                ' A low under the stop reverses to short; lCurrentTrend is set to -1 so the
                ' increment at the loop's end makes it 0 and the next bar re-seeds. The first
                ' reversal only sets the direction; from the second on, a short-open signal is
                ' posted at the stop price and, when plotting, the finished long segment from
                ' lCurrentStart + 1 to this bar is drawn.
                If afArrLow(nRec) < afSAR(nRec) Then
                    lTrendDirection = -1
                    lCurrentTrend = -1
                    If Not bFirstCrossover Then
                        oSignals.AddSignalToPlot(enuSignals.SIGNAL_SHORT_OPEN, nRec, afSAR(nRec), CType(1, enuPCDChartZone))
                        If bPlot Then
                            oPlot.PlotPriceIndicator(lCurrentStart + 1, nRec, (afSAR), anLineColor(0), anLineStyle(0), anLineWidth(0))
                            lCurrentStart = nRec
                        End If
                    End If
                    bFirstCrossover = False
                End If
            Else
                If lCurrentTrend > 0 Then
                    ' Short mirrors the long case: the stop moves down toward the lowest low and
                    ' is raised to the higher of the two prior highs if it sits below either.
                    afSAR(nRec) = afSAR(nRec - 1) + fAF * (fEP - afSAR(nRec - 1))
                    If nRec > 1 Then
                        If (afSAR(nRec) < afArrHigh(nRec - 1)) Or (afSAR(nRec) < afArrHigh(nRec - 2)) Then
                            If afArrHigh(nRec - 2) > afArrHigh(nRec - 1) Then
                                afSAR(nRec) = afArrHigh(nRec - 2)
                            Else
                                afSAR(nRec) = afArrHigh(nRec - 1)
                            End If
                        End If
                    Else
                        If (afSAR(nRec) < afArrHigh(nRec - 1)) Then
                            afSAR(nRec) = afArrHigh(nRec - 1)
                        End If
                    End If
                    ' A new low lowers the extreme and accelerates the same way, capped at
                    ' fSARMax.
                    If afArrLow(nRec) < fEP Then
                        fEP = afArrLow(nRec)
                        fAF = fAF + fSARStep
                        If fAF > fSARMax Then fAF = fSARMax
                    End If
                    If fEP < fSAR Then fSAR = fEP
                End If
                ' A high above the stop reverses to long, posting a long-open signal and drawing
                ' the finished short segment in color 1, under the same first-reversal rule.
                If afArrHigh(nRec) > afSAR(nRec) Then
                    lTrendDirection = 1
                    lCurrentTrend = -1
                    If Not bFirstCrossover Then
                        oSignals.AddSignalToPlot(enuSignals.SIGNAL_LONG_OPEN, nRec, afSAR(nRec), CType(1, enuPCDChartZone))
                        If bPlot Then
                            oPlot.PlotPriceIndicator(lCurrentStart + 1, nRec, afSAR, anLineColor(1), anLineStyle(1), anLineWidth(1))
                            lCurrentStart = nRec
                        End If
                    End If
                    bFirstCrossover = False
                End If
            End If
            ' Advances the in-trend counter; a reversal's -1 becomes 0 here.
            lCurrentTrend = lCurrentTrend + 1
        Next nRec
        ' Draws the still-open last segment in the color of the final direction when lCurrentStart
        ' + 1 lies before nEndRec.
        If bPlot Then
            If lCurrentStart + 1 < nEndRec Then
                If Not lCurrentTrend < 0 Then
                    If lTrendDirection = 1 Then
                        oPlot.PlotPriceIndicator(lCurrentStart + 1, nEndRec, afSAR, anLineColor(0), anLineStyle(0), anLineWidth(0))
                    Else
                        oPlot.PlotPriceIndicator(lCurrentStart + 1, nEndRec, afSAR, anLineColor(1), anLineStyle(1), anLineWidth(1))
                    End If
                End If
            End If
        End If
    End Sub

#End Region

End Class
