' Looks for two alternative multi-bar arrangements ending at each bar and records BUY or SELL
' signals. The constructor registers only the system class and names. CreateSignals runs the
' shared RunSignals over the window it receives, and CreatePlot runs it over every record. For
' each bar, CandleMeasurements is called first. The BUY test then reads closes and a low from up
' to four bars back, while the SELL test reaches only to lRec - 2.
Option Strict On

Imports CallaRo

Public Class CSystemCNSSS
    Inherits CallaRo.CSystemBase

    Public Sub New()

        ' ****************************************************************
        ' * This system checks for Stick Sandwich or                     *
        ' * Side by Side White Lines Candle Pattern with or without     *
        ' * another condition                                            *
        ' ****************************************************************

        Const STR_DESCRIPTION As String = "The Stick Sandwich is a bullish reversal pattern that entails three consecutive days of higher opens, indicating that the market is finding a new support price.  The Side by Side White Lines is a bearish continuation pattern.  In a downtrend, two white bars are gapped below a first black bar, meaning that the shorts are covering their positions."

        InitializeSystem(CallaRo.enuSystemClass.CandlePattern)
        InitializeDescription("Candle Pattern: Stick Sandwich/Side by Side White Lines", "CN-SSS", STR_DESCRIPTION)

    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Return "a Stick Sandwich/Side by Side White Lines Candle Pattern"
        End Get
    End Property

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' Four is exactly the deepest look-back: the BUY test reads afClose(lRec - 4), which the
        ' lStartRec + 4 loop start keeps at or above lStartRec. afMaxParm is ignored.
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
    ''' Shared because it depends only on its arguments. With the + 4 start, the lowest index read
    ''' is lStartRec.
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
        ' Passed to CandleMeasurements every bar. Only fTopTail, fRealBody and fBottomTail are
        ' read by the tests.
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
            ' Must run first in each iteration so the tests use bar lRec's measurements.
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

            ' BUY needs fTopTail and fBottomTail negative, fRealBody positive, a lower close at
            ' lRec - 3 than at lRec - 4, and a low at lRec - 1 above the close at lRec - 2. The
            ' closes at lRec - 2 and lRec must also differ by less than one eighth of the larger
            ' of |fBottomTail| and |fTopTail|; for example, magnitudes 8 and 4 give a tolerance of
            ' 1, so closes 50 and 50.6 pass. SELL takes the larger of fTopTail and fRealBody, both
            ' positive there, divided by 5 as the tolerance. Each must be under twice the other: 5
            ' and 4 give a tolerance of 1.
            If (fTopTail < 0) AndAlso _
               (fRealBody > 0) AndAlso _
               (fBottomTail < 0) AndAlso _
               (afClose(lRec - 3) < afClose(lRec - 4)) AndAlso _
               (afLow(lRec - 1) > afClose(lRec - 2)) AndAlso _
               (Math.Abs(afClose(lRec - 2) - afClose(lRec)) < CSng(IIf(Math.Abs(fBottomTail) > Math.Abs(fTopTail), Math.Abs(fBottomTail), Math.Abs(fTopTail))) / 8) Then
                'Buy Signal
                oSignals.AddSignal(CallaRo.enuSignals.BUY, lRec)
            ElseIf (fTopTail > 0) AndAlso _
                   (fRealBody > 0) AndAlso _
                   (afClose(lRec - 2) > afClose(lRec - 1)) AndAlso _
                   (Math.Abs(afClose(lRec) - afClose(lRec - 1)) < CSng(IIf(fTopTail > fRealBody, fTopTail, fRealBody)) / 5) AndAlso _
                   (fTopTail < (2 * fRealBody)) AndAlso _
                   (fRealBody < (2 * fTopTail)) Then
                'Sell Signal
                oSignals.AddSignal(CallaRo.enuSignals.SELL, lRec)
            End If 'Buy/Sell Signal
        Next

    End Sub
    '*******************************************************************************
End Class
