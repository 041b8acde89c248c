' Generates long and short signals for a trend system from a volatility-breakout series.
' indVolatilityBreakout runs once over all records with the open, high, low and close arrays and
' the Periods and Median values. Each bar in range is then compared with the symmetric Trigger
' threshold. CreateSignals uses the caller's range and CreatePlot the full record range, both
' through RunSignals. Long signals are placed at the bar's low and short signals at its high.
Imports System.Drawing
Imports CallaRo

Public Class CSystemBreakoutSys
    Inherits CSystemBase

    Public Sub New()
        MyBase.New()
        Const csThis As String = "CSystemBreakoutSys.new"

        Dim sDescription As String
        Dim asPlotLineDescs(0) As String
        Dim alPlotLineColors(0) As Color
        Dim alPlotLineStyles(0) As enuLineStyle
        Dim alPlotLineWidths(1) As Short


        Dim asParamLabels(2) As String
        Dim aiParamTypes(2) As enuParamType
        Dim afParamValues(2) As Single
        Dim afParamJumpSizes(2) As Single
        Dim afParamMaximums(2) As Single
        Dim afOptJumpSizes(2) As Single
        Dim afOptMaximums(2) As Single
        Dim afOptMinimums(2) As Single
        Dim abOptimize(2) As Boolean
        Dim abDisplayWithOptimize(2) As Boolean

        InitializeSystem(enuSystemClass.Trend)

        sDescription = "Breakout System"
        InitializeDescription(sDescription, "BreakoutSys", sDescription)

        asPlotLineDescs(0) = "Breakout System"
        alPlotLineColors(0) = Color.Green
        alPlotLineStyles(0) = enuLineStyle.Solid
        alPlotLineWidths(0) = 1
        alPlotLineWidths(1) = 1

        InitializeDisplaySettings(asPlotLineDescs.Length, asPlotLineDescs, alPlotLineColors, alPlotLineStyles, alPlotLineWidths)

        asParamLabels(0) = "Periods"
        aiParamTypes(0) = enuParamType.Lookback
        afParamValues(0) = 14
        afParamJumpSizes(0) = 1
        afParamMaximums(0) = 500
        afOptJumpSizes(0) = 1
        afOptMaximums(0) = 500
        afOptMinimums(0) = 1

        asParamLabels(1) = "Median"
        aiParamTypes(1) = enuParamType.Lookback
        afParamValues(1) = 5
        afParamJumpSizes(1) = 1
        afParamMaximums(1) = 500
        afOptJumpSizes(1) = 1
        afOptMaximums(1) = 500
        afOptMinimums(1) = 1

        ' Trigger is a positive threshold used both ways: values above it give a long signal and
        ' values below its negative give a short one.
        asParamLabels(2) = "Trigger"
        aiParamTypes(2) = enuParamType.Custom
        afParamValues(2) = 0.5
        afParamJumpSizes(2) = 0.1
        afParamMaximums(2) = 10
        afOptJumpSizes(2) = 0.1
        afOptMaximums(2) = 10
        afOptMinimums(2) = 0.1

        InitializeParameters(asParamLabels.Length, asParamLabels, aiParamTypes, afParamValues)
        InitializeParameterDisplaySettings(afParamJumpSizes, afParamMaximums)


        InitializeOptimization(afOptJumpSizes, afOptMaximums, afOptMinimums, abOptimize)
    End Sub

    Public Overrides ReadOnly Property AdvisorText As String
        Get
            Return "BreakoutSys"
        End Get
    End Property

    ''' <summary>
    ''' The warmup is the larger of Periods and Median, 14 with the defaults, and Trigger adds no
    ''' history.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Const csThis As String = "CSystemBreakoutSys.WarmupPeriod"

        Return Math.Max(CInt(afMaxParm(0)), CInt(afMaxParm(1)))

    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                                        ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, _
                                        ByVal oIndicators As CIndicatorLibBase)
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, _
     ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
    End Sub

    Private Sub RunSignals(ByVal lStartRec As Integer, _
                                ByVal lEndRec As Integer, _
                                ByVal oDP As CNSDPBase, _
                                ByVal oSignals As CSignalsBase, _
                                ByVal oIndicators As CIndicatorLibBase, _
                                ByVal oPlot As CSystemPlotBase, _
                                ByVal bPlot As Boolean)
        Const csThis As String = "CSystemBreakoutSys.RunSignals"
        Dim lRec As Integer
        Dim lTotalRecs As Integer
        Dim lBBHistory As Integer
        Dim afOpen() As Single
        Dim afHigh() As Single
        Dim afLow() As Single
        Dim afClose() As Single
        Dim afSystem() As Single

        lBBHistory = WarmupPeriod(mafParamValue)

        lTotalRecs = lEndRec - lStartRec + 1
        ' The range must hold more records than the warmup, for example at least 15 with the
        ' defaults.
        If lTotalRecs <= 0 Or lTotalRecs <= lBBHistory Then
            Exit Sub
        End If

        ' A warmup below 1 stops the run before any indicator work.
        If lTotalRecs <= 0 Or lBBHistory < 1 Then
            Exit Sub
        End If

        If lEndRec < 0 Then
            Exit Sub
        End If

        If lStartRec < 0 Then
            Exit Sub
        End If

        If lStartRec > lEndRec Then
            Exit Sub
        End If

        afOpen = oDP.ArrOpen
        afHigh = oDP.ArrHigh
        afLow = oDP.ArrLow
        afClose = oDP.ArrClose

        ' Periods and Median are rounded to Integer with CInt before the call. The series covers
        ' all NumRec records from index 0, not only the requested range, so lRec indexes it
        ' directly.
        If oIndicators.indVolatilityBreakout(0, oDP.NumRec, afOpen, afHigh, afLow, afClose, _
            CInt(mafParamValue(0)), CInt(mafParamValue(1)), afSystem) = False Then

            Exit Sub

        End If

        ' Signals start at lStartRec plus the warmup, so with the defaults and lStartRec 0 the
        ' first bar checked is 14.
        For lRec = lStartRec + lBBHistory To lEndRec

            ' Example with Trigger 0.5: 0.7 gives a long signal and -0.6 a short one, while
            ' anything from -0.5 to 0.5 inclusive gives no signal.
            If afSystem(lRec) > mafParamValue(2) Then
                oSignals.AddSignalToPlot(enuSignals.Long, lRec, afLow(lRec), enuPCDChartZone.Price)
            ElseIf afSystem(lRec) < -mafParamValue(2) Then
                oSignals.AddSignalToPlot(enuSignals.Short, lRec, afHigh(lRec), enuPCDChartZone.Price)
            End If

        Next lRec


    End Sub


End Class
