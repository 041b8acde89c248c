' Tests each bar against prices up to three bars back and records BUY or SELL signals. The
' constructor registers only the system class and names. CreateSignals runs the shared RunSignals
' over its window, and CreatePlot over all records. On each bar, CandleMeasurements is called
' first. The tests then require the variables passed to it to have fixed signs and bounded sizes,
' together with comparisons of closes at lRec - 1 and lRec - 3 and the previous open.
Option Strict On

Public Class CSystemCNTM
    Inherits CallaRo.CSystemBase

    Public Sub New()

        ' *****************************************************************
        ' * This system checks for the Three Methods Candle Pattern       *
        ' * with or without another condition                             *
        ' *****************************************************************

        Const STR_DESCRIPTION As String = "The Three Methods is a five-bar continuation pattern.  The pattern’s three middle bars identify a small temporary reversal in trend, revealing that investors are taking a break, while the last bar indicates that the initial trend is expected to resume.  The CN-TM system generates signals whenever seen."

        InitializeSystem(CallaRo.enuSystemClass.CandlePattern)
        InitializeDescription("Candle Pattern: Three Methods", "CN-TM", STR_DESCRIPTION)

    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Return "a Three Methods Candle Pattern"
        End Get
    End Property

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' Matches the lStartRec + 4 loop start; the tests reach back to lRec - 3. afMaxParm is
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
    ''' Shared because it uses only its arguments. The first four bars of a window are skipped.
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
            ' An inverted window exits here; windows under five bars give an empty loop.
            Exit Sub
        End If

        'Loop through the DP and generate Signals
        Dim lRec As Integer
        ' Passed to CandleMeasurements every bar. The tests read fTopTail, fRealBody, fBottomTail,
        ' fTotTail and fTotLength.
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
            ' Must precede the tests in each iteration so every value compared is for bar lRec.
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

            ' BUY needs fTopTail and fTotLength positive and fRealBody, fBottomTail and fTotTail
            ' negative. The magnitudes of fTotTail, fBottomTail and fRealBody must each be under
            ' half of fTotLength; for example, fTotLength 10 allows each below 5. The close at
            ' lRec - 1 must be under the close at lRec - 3, and the current close above the
            ' previous open. SELL reverses the signs and uses |fTotLength|, because fTotLength is
            ' negative there, while the other three are positive and are compared directly. A zero
            ' fTotLength fails both branches on the strict sign tests.
            If (fTopTail > 0) AndAlso (fRealBody < 0) AndAlso (fBottomTail < 0) AndAlso _
               (fTotTail < 0) AndAlso (fTotLength > 0) AndAlso _
               (Math.Abs(fTotTail) < (fTotLength / 2)) AndAlso _
               (Math.Abs(fBottomTail) < (fTotLength / 2)) AndAlso _
               (Math.Abs(fRealBody) < (fTotLength / 2)) AndAlso _
               (afClose(lRec - 1) < afClose(lRec - 3)) AndAlso _
               (afClose(lRec) > afOpen(lRec - 1)) Then
                'Buy Signal
                oSignals.AddSignal(CallaRo.enuSignals.BUY, lRec)
            ElseIf (fTopTail < 0) AndAlso (fRealBody > 0) AndAlso (fBottomTail > 0) AndAlso _
                   (fTotTail > 0) AndAlso (fTotLength < 0) AndAlso _
                   (fTotTail < Math.Abs(fTotLength) / 2) AndAlso _
                   (fBottomTail < Math.Abs(fTotLength) / 2) AndAlso _
                   (fRealBody < Math.Abs(fTotLength) / 2) AndAlso _
                   (afClose(lRec - 1) > afClose(lRec - 3)) AndAlso _
                   (afClose(lRec) < afOpen(lRec - 1)) Then
                'Signal Sell
                oSignals.AddSignal(CallaRo.enuSignals.SELL, lRec)
            End If
        Next

    End Sub
    '*******************************************************************************
End Class
