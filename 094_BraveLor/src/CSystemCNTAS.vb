' Checks each bar for a price gap between the two preceding bars and a current bar that opens
' inside the previous body, and records BUY or SELL signals. The constructor registers only the
' system class and names. CreateSignals applies the shared RunSignals to its window, and
' CreatePlot applies it to all records. For each bar, CandleMeasurements is called first. The
' tests then compare the variables passed to it with highs, lows, opens and closes of bars lRec -
' 1 and lRec - 2.
Option Strict On

Public Class CSystemCNTAS
    Inherits CallaRo.CSystemBase

    Public Sub New()

        ' *****************************************************************
        ' * This system checks for the Tasuki Window Candle Pattern       *
        ' * with or without another condition                             *
        ' *****************************************************************

        Const STR_DESCRIPTION As String = "The Tasuki Gaps are continuation patterns.  Upside Tasuki Gaps occur in an uptrend: a gap is observed after the first bar, followed by a black bar caused by temporary profit taking.  The uptrend is expected to continue.  Similarly, a Downside Tasuki Gap is the result of investors taking advantage of the low buying price and should confirm an ongoing downtrend.  The CN-TAS system generates signals whenever seen."

        InitializeSystem(CallaRo.enuSystemClass.CandlePattern)
        InitializeDescription("Candle Pattern: Tasuki", "CN-TAS", STR_DESCRIPTION)

    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Return "a Tasuki Candle Pattern"
        End Get
    End Property

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' Matches the lStartRec + 4 loop start; the tests reach back to lRec - 2. afMaxParm is
        ' ignored.
        Return 4
    End Function
    ''' <summary>
    ''' oIndicators is not used by this system.
    ''' </summary>
    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, _
                                ByVal lEndRec As Integer, _
                                ByVal oDP As CallaRo.CNSDPBase, _
                                ByVal oSignals As CallaRo.CSignalsBase, _
                                ByVal oIndicators As CallaRo.CIndicatorLibBase)
        '*******************************************************************************
        '* Run Signals
        '*
        '* Parameters:
        '*     Same as IComponents
        '*******************************************************************************

        'Run Signals for the recent bar
        RunSignals(lStartRec, lEndRec, oDP, oSignals)
        '*******************************************************************************

    End Sub
    ''' <summary>
    ''' oPlot and oIndicators are not used; output goes only to oSignals.
    ''' </summary>
    Public Overrides Sub CreatePlot(ByVal oDP As CallaRo.CNSDPBase, _
                                ByVal oSignals As CallaRo.CSignalsBase, _
                                ByVal oIndicators As CallaRo.CIndicatorLibBase, _
                                ByVal oPlot As CallaRo.CSystemPlotBase)
        '*******************************************************************************
        '* Run Signals
        '*
        '* Parameters:
        '*     Same as IComponents
        '*******************************************************************************

        'Run Signals for the whole data range.
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals)
        '*******************************************************************************

    End Sub

    ''' <summary>
    ''' Shared since it uses only its arguments. The first four bars of a window are never tested.
    ''' </summary>
    Private Shared Sub RunSignals(ByVal lStartRec As Integer, _
                           ByVal lEndRec As Integer, _
                           ByVal oDP As CallaRo.CNSDPBase, _
                           ByVal oSignals As CallaRo.CSignalsBase)
        '*******************************************************************************
        '* Runs Signals for this system
        '* Signal Criteria: if the gap exists then generate a BUY or SELL signal
        '*******************************************************************************

        'if no data then exit
        If (lEndRec < lStartRec) Then
            ' An inverted window exits here; short windows give an empty loop.
            Exit Sub
        End If

        'Loop through the DP and generate Signals
        Dim lRec As Integer
        ' Passed to CandleMeasurements each bar. The tests read fBottomTail, fRealBody and
        ' fTopTail.
        Dim fRealBody As Single
        Dim fTopTail As Single
        Dim fBottomTail As Single
        Dim fTotTail As Single
        Dim fTotLength As Single
        Dim fBodyTail As Single
        Dim fCandleAvg As Single
        Dim fBodyAvg As Single
        Dim fTailAvg As Single
        Dim fBodyTop As Single
        Dim fBodyBottom As Single
        Dim afClose As Single() = oDP.ArrClose
        Dim afOpen As Single() = oDP.ArrOpen
        Dim afHigh As Single() = oDP.ArrHigh
        Dim afLow As Single() = oDP.ArrLow

        'Run for the recent bar starting from warm up period lStartRec
        For lRec = lStartRec + 4 To lEndRec
            ' Called ahead of the tests in every iteration so the sign checks apply to bar lRec.
            Call CandleMeasurements(afOpen, afClose, afHigh, afLow, _
                                    fTopTail, _
                                    fRealBody, _
                                    fBottomTail, _
                                    fTotTail, _
                                    fTotLength, _
                                    fBodyBottom, _
                                    fTailAvg, _
                                    fCandleAvg, _
                                    fBodyTop, _
                                    fBodyAvg, _
                                    fBodyTail, _
                                    lRec)

            ' Uses And rather than AndAlso, so every operand is evaluated on every bar; the result
            ' is the same because all operands are Booleans from in-range reads. BUY needs
            ' positive fBottomTail and fRealBody, a negative fTopTail, and a high at lRec - 2
            ' below the low at lRec - 1. The open must sit between the previous open and close,
            ' and the close must fall under the previous low. Example: high 10, then low 11 with
            ' open 11.5 and close 12.5, then open 12 and close 10.8 gives BUY. SELL mirrors every
            ' sign and comparison.
            If (fBottomTail > 0) And (fRealBody > 0) And (fTopTail < 0) _
               And (afHigh(lRec - 2) < afLow(lRec - 1)) _
               And (afOpen(lRec) > afOpen(lRec - 1)) And (afOpen(lRec) < afClose(lRec - 1)) _
               And (afClose(lRec) < afLow(lRec - 1)) Then
                'Buy Signal
                oSignals.AddSignal(CallaRo.enuSignals.BUY, lRec)
            ElseIf (fBottomTail < 0) And (fRealBody < 0) And (fTopTail > 0) _
                   And (afLow(lRec - 2) > afHigh(lRec - 1)) _
                   And (afOpen(lRec) < afOpen(lRec - 1)) And (afOpen(lRec) > afClose(lRec - 1)) _
                   And (afClose(lRec) > afHigh(lRec - 1)) Then
                'Sell Signal
                oSignals.AddSignal(CallaRo.enuSignals.SELL, lRec)
            End If 'Buy/Sell Signal
        Next

    End Sub
    '*******************************************************************************
End Class
