' Sets up a trailing-stop exit that inherits its behaviour from CStops_SimpleTrailingProfit and
' supplies only its own settings and fixed arguments. The constructor registers the description,
' one purple plot line, three parameters (cushion, ATR periods, time limit) with their defaults,
' and their display and optimization ranges. The exit, parameter and plot overrides each forward
' to the base class's extended routine. Both calculations pass True for the long flag.
Imports System.Drawing
Imports CallaRo
Imports NorriVo

Public Class CStops_UpTrailing : Inherits CStops_SimpleTrailingProfit
    Public Sub New()
        MyBase.InitializeStop(True, True, enuPriceUnit.cndDollars, True, True, True, CallaRo.INorriVo.enuEntryCalcOptions.cndEitherEntry, False, True, False)
        InitializeDescription("Up Trailing Stop", "Up Trailing Stop", TL("Signals an exit when price moves below a cushion relative to the highest price achieved."), "UT")
        InitializeDisplaySettings(1, Nothing, New Color() {Color.Purple}, New enuLineStyle() {Nothing}, Nothing, Nothing)
        ' Defaults are a cushion of 1.0, 14 ATR periods and a time limit of 0.
        InitializeParameters(3, New String() {"Cushion", "ATR Periods", "Time Limit"}, New enuParamType() {enuParamType.enuParamTypeFloat, enuParamType.cndLength, enuParamType.cndLength}, New Single() {1.0, 14.0, 0})

        ' Optimization sweeps the cushion over 1, 1.5, 2, 2.5 and 3, and the ATR periods over 6,
        ' 10, 14, 18 and 22.
        Dim fMinimum As Single() = New Single() {1, 6, 0}
        Dim fMaximum As Single() = New Single() {3, 22, 10}
        Dim fSteps As Single() = New Single() {0.5, 4, 1}

        ' The time limit keeps its 0 to 10 range but is left out of optimization.
        Dim bOptimize As Boolean() = New Boolean() {True, True, False}

        Dim fDisplayMin As Single() = New Single() {1, 6, 0}
        Dim fDisplayMax As Single() = New Single() {3, 22, 10}
        Dim bHasDefault As Boolean() = New Boolean() {True, False, False}

        InitializeParameterDisplaySettings(fDisplayMin, fDisplayMax, Nothing, Nothing, Nothing, Nothing)
        InitializeOptimization(fMinimum, fMaximum, fSteps, bOptimize)
    End Sub

    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As CallaRo.INorriVo.TypeExitInfo)
        ' The bLong argument is ignored, so the exit is always computed as for a long position.
        Me.CalculateExitEx(True, oDP, oIndicators, lEntryRec, fEntryValue, bCloseThruStop, anLongAdvisor, anShortAdvisor, tExitInfo)
    End Sub

    Public Overrides Sub CalculateParam(ByVal fEntryValue As Single, ByRef fStopLevel As Single, ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean)
        ' The caller's bLong is ignored here too, so the stop level matches the long-side exit
        ' above.
        Me.CalculateParamEx(fEntryValue, fStopLevel, oDP, oIndicators, lEntryRec, lEndRec, True)
    End Sub

    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)
        MyBase.PlotEx(oDP, oSignals, oIndicators, oPlot, anLongAdvisor, anShortAdvisor, False, True)
    End Sub

End Class
