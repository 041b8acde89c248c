' Compares each bar with the previous bar's open, low and high, and records BUY or SELL signals.
' The constructor registers only the system class and names. CreateSignals applies the shared
' RunSignals to the window it receives, and CreatePlot applies it to every record. Per bar,
' CandleMeasurements is called first. The tests then mix the variables passed to it with raw
' prices of the previous bar.
Option Strict On

Imports CallaRo

Public Class CSystemCNPL
    Inherits CallaRo.CSystemBase

    Public Sub New()

        ' *****************************************************************************
        ' * This system checks for Piercing Line Candle Pattern with or without      *
        ' * with a resistance condition or a Dark Cloud patterb                      *
        ' *****************************************************************************

        Const STR_DESCRIPTION As String = "The Piercing Line pattern forms when a market opens in the same direction as a move, often on a gap, and then pulls  back to close deep in the range of the prior day's candle, thereby piercing the prior day's range.  The Line generates signals whenever seen."

        InitializeSystem(CallaRo.enuSystemClass.CandlePattern)
        InitializeDescription("Candle Pattern: Piercing Line/Dark Cloud", "CN-PL", STR_DESCRIPTION)

    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Return "a Piercing Line/Dark Cloud Candle Pattern"
        End Get
    End Property

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' Matches the lStartRec + 4 loop start; the tests reach back only to lRec - 1. afMaxParm
        ' is ignored.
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
    ''' oPlot and oIndicators are not used; only oSignals receives output.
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
    ''' Shared, since it touches no instance members. The first four bars of a window are never
    ''' tested.
    ''' </summary>
    Private Shared Sub RunSignals(ByVal lStartRec As Integer, _
                           ByVal lEndRec As Integer, _
                           ByVal oDP As CallaRo.CNSDPBase, _
                           ByVal oSignals As CallaRo.CSignalsBase)
        '*******************************************************************************
        '* Runs Signals for this system
        '*******************************************************************************

        'if no data then exit
        If (lEndRec < lStartRec) Then
            ' An inverted window exits here; shorter-than-five-bar windows produce an empty loop
            ' instead.
            Exit Sub
        End If

        'Loop through the DP and generate Signals
        Dim lRec As Integer
        ' Passed to CandleMeasurements every bar. The tests read fRealBody, fTopTail, fBodyBottom
        ' and fBodyTop.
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
            ' Precedes the tests in each iteration so that fRealBody and the others describe bar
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

            ' BUY needs a negative fRealBody, a positive fTopTail and an open below the previous
            ' low. The close must land strictly between the previous open plus fRealBody/2 and the
            ' previous open. Example: previous open 20 with fRealBody -4 needs a close between 18
            ' and 20. fBodyBottom must also be under 0.3 times |fTopTail|; the Double literal
            ' makes that comparison run in Double. SELL needs an open above the previous high, and
            ' with fRealBody 4 the close must fall between 20 and 22. It tests fBodyTop instead of
            ' fBodyBottom.
            If (fRealBody < 0) AndAlso (fTopTail > 0) AndAlso _
               (afOpen(lRec) < afLow(lRec - 1)) AndAlso _
               (afClose(lRec) > (afOpen(lRec - 1) + (fRealBody) / 2)) AndAlso _
               (afClose(lRec) < afOpen(lRec - 1)) AndAlso _
               (fBodyBottom < 0.3 * Math.Abs(fTopTail)) Then
                'Buy Signal
                oSignals.AddSignal(CallaRo.enuSignals.BUY, lRec)
            ElseIf (fRealBody > 0) AndAlso (fTopTail < 0) AndAlso _
                   (afOpen(lRec) > afHigh(lRec - 1)) AndAlso _
                   (afClose(lRec) < (afOpen(lRec - 1) + (fRealBody) / 2)) AndAlso _
                   (afClose(lRec) > afOpen(lRec - 1)) AndAlso _
                   (fBodyTop < 0.3 * Math.Abs(fTopTail)) Then
                'Sell Signal
                oSignals.AddSignal(CallaRo.enuSignals.SELL, lRec)
            End If 'Buy/Sell Signals
        Next

    End Sub
    '*******************************************************************************
End Class
