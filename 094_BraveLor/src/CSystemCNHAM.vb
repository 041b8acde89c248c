' Scans bars for a two-bar pattern and records BUY or SELL signals in the signal collection it is
' given. The constructor registers the system class, names and one display colour with the base
' class. CreateSignals runs over the window it receives and CreatePlot over all records, both
' through one shared RunSignals. On each bar, CandleMeasurements is called first. The tests then
' read the variables handed to it, together with the open and close of the current and previous
' bars.
Option Strict On

Imports System.Drawing

Public Class CSystemCNHAM
    Inherits CallaRo.CSystemBase

    Public Sub New()

        ' **********************************************************
        ' * This system checks for the Harami Candle Pattern and   *
        ' * generates the signalds as per the Candle Pattern rules *
        ' **********************************************************

        Const STR_DESCRIPTION As String = "Harami means pregnant in Japanese.  The pattern is formed when a small body is found within the range of the previous day's body.  The colors are usually different.  The CN-HAM pattern generates a buy signal when the larger body is solid, and a sell signal when the larger body is hollow."

        ' A single colour and a one-element line-style array; UBound(alColor) + 1 passes a series
        ' count of 1.
        Dim alColor() As Color = {Color.Green}
        Dim aiLineStyle(0) As CallaRo.enuLineStyle
        InitializeSystem(CallaRo.enuSystemClass.CandlePattern)
        InitializeDescription("Candle Pattern: Harami", "CN-HAM", STR_DESCRIPTION)
        InitializeDisplaySettings(UBound(alColor) + 1, Nothing, alColor, aiLineStyle, Nothing)

    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Return "a Harami Candle Pattern"
        End Get
    End Property

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' Four matches the lStartRec + 4 loop start in RunSignals, although the tests here reach
        ' back only to lRec - 1. afMaxParm is ignored.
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
    ''' Uses no instance state, so it is Shared. Bars lStartRec through lStartRec + 3 are never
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
            ' An inverted window returns at once. A window shorter than five bars also produces
            ' nothing, because the loop start then lies past lEndRec.
            Exit Sub
        End If

        'Loop through the DP and generate Signals
        Dim lRec As Integer
        ' All eleven locals are passed to CandleMeasurements on every bar, but only fRealBody and
        ' fTopTail are read by the tests below.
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
            ' Called before the tests on every iteration, so the values they read belong to bar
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

            ' BUY needs a negative fRealBody, and |fTopTail| under one eighth of |fRealBody|. For
            ' example, fRealBody -8 allows |fTopTail| only below 1. The previous open must also
            ' lie above, and the previous close below, current prices chosen by IIf from
            ' fTopTail's sign. With fTopTail exactly 0, BUY compares previous open > current open
            ' and previous close < current close. SELL mirrors this with a positive fRealBody.
            ' CSng is needed because IIf returns Object and Option Strict forbids implicit
            ' narrowing. IIf evaluates both branches, which are plain array reads here.
            If (fRealBody < 0) AndAlso _
                (Math.Abs(fTopTail) < (Math.Abs(fRealBody)) / 8) AndAlso _
                (afOpen(lRec - 1) > CSng(IIf(fTopTail > 0, afClose(lRec), afOpen(lRec)))) AndAlso _
                (afClose(lRec - 1) < CSng(IIf(fTopTail > 0, afOpen(lRec), afClose(lRec)))) Then
                'Buy Signal
                oSignals.AddSignal(CallaRo.enuSignals.BUY, lRec)
            ElseIf (fRealBody > 0) AndAlso _
                   (Math.Abs(fTopTail) < (Math.Abs(fRealBody)) / 8) AndAlso _
                   (afOpen(lRec - 1) < CSng(IIf(fTopTail < 0, afClose(lRec), afOpen(lRec)))) AndAlso _
                   (afClose(lRec - 1) > CSng(IIf(fTopTail < 0, afOpen(lRec), afClose(lRec)))) Then
                'Sell Signal
                oSignals.AddSignal(CallaRo.enuSignals.SELL, lRec)
            End If 'Buy/Sell Signal
        Next
        '*******************************************************************************

        '*******************************************************************************
    End Sub
End Class
