' Tests each bar against the two bars before it and records BUY or SELL signals in the collection
' it is given. The constructor registers only the system class and names. CreateSignals runs the
' shared RunSignals over its window, and CreatePlot runs it over all records. On each bar,
' CandleMeasurements is called first. The tests then combine the variables passed to it with
' closes and opens from lRec - 1 and lRec - 2, so each decision spans three consecutive bars.
Option Strict On

Imports CallaRo

Public Class CSystemCNMES
    Inherits CallaRo.CSystemBase

    Public Sub New()

        ' *************************************************************
        ' * This system checks for the Morning and                    *
        ' * Evining Star Candle Pattern with or without another      *
        ' * criteria                                                  *
        ' *************************************************************

        Const STR_DESCRIPTION As String = "The Morning Star is a bullish pattern formed when a small body is located below two surrounding candles.  The Evening Star is a bearish pattern formed when a small body is located above two surrounding candles.  These patterns generate signals regardless of trend direction."

        InitializeSystem(CallaRo.enuSystemClass.CandlePattern)
        InitializeDescription("Candle Pattern: Morning/Evening Star", "CN-MES", STR_DESCRIPTION)

    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Return "a Morning/Evening Star Candle Pattern"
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
    ''' Uses only its arguments, so it is Shared. The first four bars of any window are skipped.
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
            ' An inverted window exits here; a window of four or fewer bars exits implicitly
            ' through an empty loop.
            Exit Sub
        End If

        'Loop through the DP and generate Signals
        Dim lRec As Integer
        ' Passed to CandleMeasurements each bar. Only fBottomTail, fTopTail and fRealBody are read
        ' by the tests.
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
            ' Called before the tests every iteration so the values they read are for bar lRec.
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

            ' BUY needs a negative fBottomTail and a positive fTopTail, and the close two bars
            ' back must be above a price of bar lRec - 1: its close when fRealBody > 0, otherwise
            ' its open. In addition, |fRealBody| must be under a third of |fBottomTail|, and the
            ' current close must exceed the close at lRec - 2 by more than half of |fBottomTail|.
            ' Example: fBottomTail -6 allows |fRealBody| below 2 and, with a close of 50 at lRec -
            ' 2, needs a current close above 53. SELL mirrors the signs and subtracts instead.
            ' CSng converts IIf's Object result for Option Strict.
            If (fBottomTail < 0) AndAlso (fTopTail > 0) AndAlso _
               (afClose(lRec - 2) > (CSng(IIf(fRealBody > 0, afClose(lRec - 1), afOpen(lRec - 1))))) AndAlso _
               (Math.Abs(fRealBody) < (Math.Abs(fBottomTail) / 3)) AndAlso _
               (afClose(lRec) > (afClose(lRec - 2) + (Math.Abs(fBottomTail) / 2))) Then
                'Buy Signal
                oSignals.AddSignal(CallaRo.enuSignals.BUY, lRec)
            ElseIf (fBottomTail > 0) AndAlso (fTopTail < 0) AndAlso _
                   (afClose(lRec - 2) < (CSng(IIf(fRealBody < 0, afClose(lRec - 1), afOpen(lRec - 1))))) AndAlso _
                   (Math.Abs(fRealBody) < (Math.Abs(fBottomTail) / 3)) AndAlso _
                   (afClose(lRec) < (afClose(lRec - 2) - (Math.Abs(fBottomTail) / 2))) Then
                'Sell Signal
                oSignals.AddSignal(CallaRo.enuSignals.SELL, lRec)
            End If 'Buy/Sell
        Next

    End Sub
    '*******************************************************************************
End Class
