' Checks each bar for a one-candle shape combined with the direction of the opening move from the
' previous bar, and records BUY or SELL signals. The constructor registers only the system class
' and names, without display settings. CreateSignals applies the shared RunSignals to the window
' it receives, and CreatePlot applies it to all records. For each bar, CandleMeasurements is
' called first, and the tests then read the variables passed to it, along with the current and
' previous opens.
Option Strict On

Public Class CSystemCNKCK
    Inherits CallaRo.CSystemBase

    Public Sub New()

        ' *****************************************************************
        ' * This system checks for the Kicking Candle Pattern with or     *
        ' * without any other criteria                                    *
        ' *****************************************************************

        Const STR_DESCRIPTION As String = "The Kicking Pattern is characterized by an evident gap and it is a strong sign of enhanced momentum in market movement.  The previous market direction is not as important with this pattern as with most other candle patterns."

        InitializeSystem(CallaRo.enuSystemClass.CandlePattern)
        InitializeDescription("Candle Pattern: Kicking", "CN-KCK", STR_DESCRIPTION)

    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Return "a Kicking Candle Pattern"
        End Get
    End Property

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' Matches the lStartRec + 4 loop start; the tests themselves reach back only to lRec - 1.
        ' afMaxParm is ignored.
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
    ''' oPlot and oIndicators are not used; results go only to oSignals.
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
    ''' Shared because it uses only its arguments. Bars lStartRec to lStartRec + 3 are never tested.
    ''' </summary>
    Private Shared Sub RunSignals(ByVal lStartRec As Integer, _
                           ByVal lEndRec As Integer, _
                           ByVal oDP As CallaRo.CNSDPBase, _
                           ByVal oSignals As CallaRo.CSignalsBase)
        '*******************************************************************************
        '* Runs Signals for this system
        '* Signal Criteria: if the Kicking Candle Pattern is found in a trending market it generate BUY or SELL signal
        '*******************************************************************************

        'if no data then exit
        If (lEndRec < lStartRec) Then
            ' An inverted window exits here. A window shorter than five bars yields nothing,
            ' because the loop then runs zero times.
            Exit Sub
        End If

        'Loop through the DP and generate Signals
        Dim lRec As Integer
        ' Passed to CandleMeasurements every bar. The tests read fRealBody, fTopTail, fBodyBottom,
        ' fBodyTop, fTailAvg and fBodyAvg.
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
            ' Must precede the tests in each iteration, so the values compared are those for bar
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

            ' BUY needs a negative fRealBody and a positive fTopTail, with fBodyBottom and
            ' fBodyTop both below fTopTail. The current open must be above the previous open, and
            ' fTailAvg and fBodyAvg must both be under |fRealBody|. Example: fRealBody -5,
            ' fTopTail 3, fBodyBottom 1, fBodyTop 2, opens 101 after 100, fTailAvg 2, fBodyAvg 4
            ' gives BUY. SELL flips both signs and requires a lower open. It compares fRealBody
            ' directly because it is positive there, and uses |fTopTail| because fTopTail is
            ' negative. Equal opens fail both branches.
            If (fRealBody < 0) AndAlso (fTopTail > 0) AndAlso _
               (fBodyBottom < fTopTail) AndAlso _
               (fBodyTop < fTopTail) AndAlso _
               (afOpen(lRec) - afOpen(lRec - 1) > 0) AndAlso _
               (fTailAvg < Math.Abs(fRealBody)) AndAlso _
               (fBodyAvg < Math.Abs(fRealBody)) Then
                'Buy Signal
                oSignals.AddSignal(CallaRo.enuSignals.BUY, lRec)
            ElseIf (fRealBody > 0) AndAlso (fTopTail < 0) AndAlso _
                   (fTailAvg < fRealBody) AndAlso _
                   (fBodyAvg < fRealBody) AndAlso _
                   (afOpen(lRec) - afOpen(lRec - 1) < 0) AndAlso _
                   (fBodyBottom < Math.Abs(fTopTail)) AndAlso _
                   (fBodyTop < Math.Abs(fTopTail)) Then
                'Sell Signal
                oSignals.AddSignal(CallaRo.enuSignals.SELL, lRec)
            End If 'Buy/Sell Signal
        Next

    End Sub
    '*******************************************************************************
End Class
