' Tests each bar against the two preceding bars and records BUY or SELL signals. The constructor
' registers only the system class and names. CreateSignals runs the shared RunSignals over the
' window it receives, and CreatePlot runs it over all records. In each iteration,
' CandleMeasurements is called first. The tests then combine the variables passed to it with opens
' and closes of bars lRec - 2 and lRec - 1, plus the current close.
Option Strict On

Imports CallaRo

Public Class CSystemCNTI
    Inherits CallaRo.CSystemBase

    Public Sub New()

        ' *******************************************************************
        ' * This system checks for the Three Inside with or without an     *
        ' * additional condition       Candle Pattern                       *
        ' *******************************************************************

        Const STR_DESCRIPTION As String = "The Three Inside is an extension of the Harami pattern.  A third bar is awaited for and used as confirmation of the actual reversal."

        InitializeSystem(CallaRo.enuSystemClass.CandlePattern)
        InitializeDescription("Candle Pattern: Three Inside", "CN-TI", STR_DESCRIPTION)

    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Return "a Three Inside Candle Pattern"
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
    ''' Shared, using only its arguments. Bars before lStartRec + 4 are never tested.
    ''' </summary>
    Private Shared Sub RunSignals(ByVal lStartRec As Integer, _
                           ByVal lEndRec As Integer, _
                           ByVal oDP As CallaRo.CNSDPBase, _
                           ByVal oSignals As CallaRo.CSignalsBase)
        '*******************************************************************************
        '* Runs Signals for this system
        '* Signal Criteria: If the second day is inside then the main criteria is complete 
        '                   which generates a BUY or SELL signal if the additional criteria is met 
        '*******************************************************************************

        'if no data then exit
        If (lEndRec < lStartRec) Then
            ' An inverted window exits here; a window of four or fewer bars produces an empty
            ' loop.
            Exit Sub
        End If

        'Loop through the DP and generate Signals
        Dim lRec As Integer
        ' Passed to CandleMeasurements every bar. Only fBottomTail, fRealBody and fTopTail are
        ' read below.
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
            ' Runs before the tests in each iteration so the sign checks use bar lRec.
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

            ' BUY needs a negative fBottomTail and positive fRealBody and fTopTail. Bar lRec - 1
            ' must lie inside bar lRec - 2 in the sense that the older open exceeds the newer
            ' close and the older close is below the newer open, and the current close must exceed
            ' the close at lRec - 1. Example: lRec - 2 opens 20 and closes 15, lRec - 1 opens 16
            ' and closes 18, and lRec closes 19: then 20 > 18, 15 < 16 and 19 > 18 give BUY. SELL
            ' reverses every sign and comparison; equal prices fail both.
            If (fBottomTail < 0) AndAlso (fRealBody > 0) AndAlso (fTopTail > 0) _
               AndAlso (afOpen(lRec - 2) > afClose(lRec - 1)) AndAlso _
               (afClose(lRec - 2) < afOpen(lRec - 1)) AndAlso _
               (afClose(lRec) > afClose(lRec - 1)) Then
                'Buy Signal
                oSignals.AddSignal(CallaRo.enuSignals.BUY, lRec)
            ElseIf (fBottomTail > 0) AndAlso (fRealBody < 0) AndAlso (fTopTail < 0) _
                   AndAlso (afOpen(lRec - 2) < afClose(lRec - 1)) AndAlso _
                   (afClose(lRec - 2) > afOpen(lRec - 1)) AndAlso _
                   (afClose(lRec) < afClose(lRec - 1)) Then
                'Sell Signal
                oSignals.AddSignal(CallaRo.enuSignals.SELL, lRec)
            End If 'Buy/Sell Signal
        Next

    End Sub
    '*******************************************************************************
End Class
