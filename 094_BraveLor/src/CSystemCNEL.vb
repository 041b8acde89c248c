' Finds a two-bar engulfing pattern in open and close prices and records BUY or SELL signals in
' the signal collection it is given. The constructor registers the system class, names and a
' single-colour display setup with the base class. CreateSignals scans the record window it
' receives, and CreatePlot scans every record from 0 to NumRec - 1. Both use the same shared
' RunSignals, so live signals and plotted history follow identical rules. Each bar is compared
' only with the bar before it, which is why the warmup is one bar.
Option Strict On

Imports System.Drawing

Public Class CSystemCNEL
    Inherits CallaRo.CSystemBase

    Public Sub New()

        ' *******************************************************
        ' * This system checks for the Engulfing Candle Pattern *
        ' * with or without another criteria                    *
        ' *******************************************************

        Const STR_DESCRIPTION As String = "The Engulfing Line pattern is formed by a long body appearing after a short body, meaning its range engulfs the range of the smaller body.  The color of the two bodies must be different.  The CN-EL system generates buy signals when the engulfing second day's candle is hollow, and sell signals when it is solid. "

        ' One colour and a one-element line-style array give one display series. UBound(alColor) +
        ' 1 evaluates to 1, so adding a colour here also changes the count passed to the base
        ' class.
        Dim alColor() As Color = {Color.Green}
        ' Declared with upper bound 0, so it holds a single element left at its default value,
        ' matching the single colour.
        Dim aiLineStyle(0) As CallaRo.enuLineStyle
        InitializeSystem(CallaRo.enuSystemClass.CandlePattern)
        InitializeDescription("Candle Pattern: Engulfing Lines", "CN-EL", STR_DESCRIPTION)
        InitializeDisplaySettings(UBound(alColor) + 1, Nothing, alColor, aiLineStyle, Nothing)

    End Sub
    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Return "an Engulfing Lines Candle Pattern"
        End Get
    End Property

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' One bar of history is enough because RunSignals never reads further back than lRec - 1.
        ' afMaxParm is ignored.
        Return 1
    End Function
    ''' <summary>
    ''' The oIndicators argument is not used by this system.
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
    ''' oPlot and oIndicators are not used here; only oSignals receives output.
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

    '******************************************************************************
    ' Static Function RunSignals                                                 
    ' Signal rules
    '    BUY when a hollow body engulfs the previous solid body
    '    SELL when a solid body engulfs the previous hollow body
    '******************************************************************************
    Private Shared Sub RunSignals(ByVal lStartRec As Integer, _
                                    ByVal lEndRec As Integer, _
                                    ByVal oDP As CallaRo.CNSDPBase, _
                                    ByVal oSignals As CallaRo.CSignalsBase)

        ' An inverted window adds nothing. When lEndRec equals lStartRec the loop below also runs
        ' zero times, because the first bar tested is lStartRec + 1.
        If (lEndRec < lStartRec) Then
            Exit Sub
        End If

        'Get Price array    
        Dim lRec As Integer
        ' The price arrays are only read by index. Bar lStartRec itself is read only as the
        ' previous bar and is never tested.
        Dim afClose As Single() = oDP.ArrClose
        Dim afOpen As Single() = oDP.ArrOpen

        'Run for the recent bar starting from warm up period lStartRec
        For lRec = lStartRec + 1 To lEndRec
            ' BUY needs a rising bar (close above open) after a falling bar, with the current body
            ' reaching strictly past the previous body at both ends. Example: previous open 10 and
            ' close 9, current open 8.5 and close 10.5, gives 10 < 10.5 and 9 > 8.5. Equal prices
            ' at either edge fail the strict comparisons, and a bar whose open equals its close
            ' matches neither branch. The ElseIf mirrors every comparison, so one bar never gets
            ' both signals.
            If (afClose(lRec) > afOpen(lRec)) AndAlso _
                (afOpen(lRec - 1) > afClose(lRec - 1)) AndAlso _
                (afOpen(lRec - 1) < afClose(lRec)) AndAlso _
                (afClose(lRec - 1) > afOpen(lRec)) Then
                'Buy Signal
                oSignals.AddSignal(CallaRo.enuSignals.BUY, lRec)
            ElseIf (afClose(lRec) < afOpen(lRec)) AndAlso _
                    (afOpen(lRec - 1) < afClose(lRec - 1)) AndAlso _
                    (afOpen(lRec - 1) > afClose(lRec)) AndAlso _
                    (afClose(lRec - 1) < afOpen(lRec)) Then
                'Sell Signal
                oSignals.AddSignal(CallaRo.enuSignals.SELL, lRec)
            End If
        Next lRec

    End Sub
    '*******************************************************************************
End Class
