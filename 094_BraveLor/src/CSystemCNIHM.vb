' Tests each bar for a single-candle shape plus one comparison with the previous close, and
' records BUY or SELL signals. The constructor registers the system class and names; unlike
' systems that set a colour, it does not call InitializeDisplaySettings. CreateSignals runs the
' shared RunSignals over the window it receives, and CreatePlot runs it over all records. Inside
' the loop, CandleMeasurements is called for bar lRec before any test, and the tests read the
' variables passed to it.
Option Strict On

Public Class CSystemCNIHM
    Inherits CallaRo.CSystemBase

    Public Sub New()

        ' *****************************************************************
        ' * This system checks for the Inverted Hammer Candle Pattern     *
        ' * with or without another criteria                              *
        ' *****************************************************************

        Const STR_DESCRIPTION As String = "The Inverted Hammer pattern is formed by a short body at lower end of a day's trading range, with a long tail above the body.  The Inverted Hammer pattern generates buy signals when found at the bottom of an intermediate downtrend, and sell signals when found at the top of intermediate uptrend."

        InitializeSystem(CallaRo.enuSystemClass.CandlePattern)
        InitializeDescription("Candle Pattern: Inverted Hammer", "CN-IHM", STR_DESCRIPTION)

    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Return "an Inverted Hammer Candle Pattern"
        End Get
    End Property

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' Matches the lStartRec + 4 loop start in RunSignals; the tests read back only to lRec -
        ' 1. afMaxParm is ignored.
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
    ''' Touches no instance state, so it is Shared. The first four bars of any window are never
    ''' tested.
    ''' </summary>
    Private Shared Sub RunSignals(ByVal lStartRec As Integer, _
                           ByVal lEndRec As Integer, _
                           ByVal oDP As CallaRo.CNSDPBase, _
                           ByVal oSignals As CallaRo.CSignalsBase)
        '*******************************************************************************
        '* Runs Signals for this system
        '* Signal Criteria: if the Inverted Hammer pattern appears in a trending market, it generates a BUY or SELL signal 
        '*******************************************************************************

        'if no data then exit
        If (lEndRec < lStartRec) Then
            ' An inverted window exits here. A window of four or fewer bars exits implicitly,
            ' because the loop start lies past lEndRec.
            Exit Sub
        End If

        'Loop through the DP and generate Signals
        Dim lRec As Integer
        ' Passed to CandleMeasurements each bar. The tests read fRealBody, fTopTail, fBodyBottom
        ' and fBodyTop; the rest are not read here.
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
            ' Runs before the tests on each iteration, so the measurements used belong to bar
            ' lRec.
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

            ' BUY needs a negative fRealBody. It also needs fBodyBottom above 3 times |fTopTail|,
            ' fBodyTop below half of |fTopTail|, and |fTopTail| below half of |fRealBody|.
            ' Example: fRealBody -4 and fTopTail 1 pass the last test (1 < 2); fBodyBottom must
            ' then exceed 3 and fBodyTop stay under 0.5. The previous close must exceed the
            ' current close when fTopTail > 0, or the current open otherwise. With fTopTail 0,
            ' fBodyTop must be negative to pass. SELL mirrors this with a positive fRealBody and a
            ' previous close below the chosen price. CSng converts IIf's Object result, as Option
            ' Strict requires.
            If (fRealBody < 0) AndAlso _
               ((fBodyBottom) > (3 * Math.Abs(fTopTail))) AndAlso _
               (fBodyTop < Math.Abs(fTopTail) / 2) AndAlso _
               (Math.Abs(fTopTail) < (Math.Abs(fRealBody)) / 2) AndAlso _
                (afClose(lRec - 1) > CSng(IIf(fTopTail > 0, afClose(lRec), afOpen(lRec)))) Then
                'Buy Signal
                oSignals.AddSignal(CallaRo.enuSignals.BUY, lRec)
            ElseIf (fRealBody > 0) AndAlso _
                   ((fBodyBottom) > (3 * Math.Abs(fTopTail))) AndAlso _
                   (fBodyTop < Math.Abs(fTopTail) / 2) AndAlso _
                   (Math.Abs(fTopTail) < (Math.Abs(fRealBody)) / 2) AndAlso _
                   (afClose(lRec - 1) < CSng(IIf(fTopTail < 0, afClose(lRec), afOpen(lRec)))) Then
                'Sell Signal
                oSignals.AddSignal(CallaRo.enuSignals.SELL, lRec)
            End If 'Buy/Sell Signal
        Next

    End Sub
    '*******************************************************************************
End Class
