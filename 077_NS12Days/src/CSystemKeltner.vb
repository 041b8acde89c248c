' Generates long and short signals for an oscillator-class system around a Keltner channel.
' indKeltnerChannelClassic builds upper and lower bands from high, low and close using the
' Periods, ATRPeriods and ChannelWidth values. Three-bar lowest-low and highest-high series are
' also built from the lows and highs. A bullish bar gives a long signal at its low when its low is
' above the lower band and the three-bar low has dipped below the band from two bars earlier. The
' mirror case on a bearish bar gives a short signal at the high, and CreateSignals and CreatePlot
' differ only in the record range they pass to RunSignals.
Imports System.Drawing
Imports CallaRo

Public Class CSystemKeltner
    Inherits CSystemBase

    Public Sub New()

        MyBase.New()

        Const csThis As String = "CSystemKeltner.New"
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

        InitializeSystem(enuSystemClass.Oscillator)

        sDescription = "Keltner System"
        InitializeDescription(sDescription, "KeltnerSys", sDescription)

        asPlotLineDescs(0) = "Keltner System"
        alPlotLineColors(0) = Color.Green
        alPlotLineStyles(0) = enuLineStyle.Solid
        alPlotLineWidths(0) = 1
        alPlotLineWidths(1) = 1

        InitializeDisplaySettings(asPlotLineDescs.Length, asPlotLineDescs, alPlotLineColors, alPlotLineStyles, alPlotLineWidths)

        asParamLabels(0) = "Periods"
        aiParamTypes(0) = enuParamType.Lookback
        afParamValues(0) = 12
        afParamJumpSizes(0) = 1
        afParamMaximums(0) = 500
        afOptJumpSizes(0) = 1
        afOptMaximums(0) = 500
        afOptMinimums(0) = 1


        asParamLabels(1) = "ATRPeriods"
        aiParamTypes(1) = enuParamType.Lookback
        afParamValues(1) = 14
        afParamJumpSizes(1) = 1
        afParamMaximums(1) = 500
        afOptJumpSizes(1) = 1
        afOptMaximums(1) = 500
        afOptMinimums(1) = 1

        ' ChannelWidth is a fractional value passed straight to the channel calculation, stepping
        ' by 0.1 between 0.1 and 10.
        asParamLabels(2) = "ChannelWidth"
        aiParamTypes(2) = enuParamType.Custom
        afParamValues(2) = 1.3
        afParamJumpSizes(2) = 0.1
        afParamMaximums(2) = 10
        afOptJumpSizes(2) = 0.1
        afOptMaximums(2) = 10
        afOptMinimums(2) = 0.1


        InitializeParameters(asParamLabels.Length, asParamLabels, aiParamTypes, afParamValues)
        InitializeParameterDisplaySettings(afParamJumpSizes, afParamMaximums)
        InitializeOptimization(afOptJumpSizes, afOptMaximums, afOptMinimums, abOptimize)

    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Return "KeltnerSys"
        End Get

    End Property

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

        Const csThis As String = "CSystemKeltner.WarmupPeriod"

        ' The warmup is the larger of Periods and ATRPeriods, 14 with the defaults, and RunSignals
        ' raises it to at least 3.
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

    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                             ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, _
                             ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)

        Const csThis As String = "CSystemKeltner.RunSignals"
        Dim lRec As Integer
        Dim lTotalRecs As Integer
        Dim lBBHistory As Integer
        Dim fHistory As Single

        Dim afOpen() As Single
        Dim afHigh() As Single
        Dim afLow() As Single
        Dim afClose() As Single

        Dim afLowestLow() As Single
        Dim afHighestHigh() As Single
        Dim afKCLow() As Single
        Dim afKCHigh() As Single

        lBBHistory = WarmupPeriod(mafParamValue)

        'History Requirements
        fHistory = 3
        ' The three-bar windows and the reads at lRec - 2 need earlier bars, so a smaller warmup
        ' is raised to 3.
        If lBBHistory < fHistory Then lBBHistory = CInt(fHistory)

        lTotalRecs = lEndRec - lStartRec + 1
        ' The range must hold more records than the warmup, for example at least 15 with the
        ' defaults.
        If lTotalRecs <= 0 Or lTotalRecs <= lBBHistory Then
            Exit Sub
        End If

        'Nothing to do 
        If lTotalRecs <= 0 Or lBBHistory < 1 Then Exit Sub

        'Prevent invalid input
        If lEndRec < 0 Then Exit Sub
        If lStartRec < 0 Then Exit Sub
        If lStartRec > lEndRec Then Exit Sub

        afOpen = oDP.ArrOpen
        afHigh = oDP.ArrHigh
        afLow = oDP.ArrLow
        afClose = oDP.ArrClose

        ' The band arrays, like the window series below, cover all NumRec records from index 0, so
        ' lRec indexes them directly. Periods and ATRPeriods are rounded by CInt.
        If oIndicators.indKeltnerChannelClassic(0, oDP.NumRec, afHigh, afLow, afClose, CInt(ParameterValue(0)), _
                                                CInt(ParameterValue(1)), ParameterValue(2), afKCHigh, _
                                                afKCLow) = False Then
            Exit Sub
        End If

        ' The 3-bar window comes from fHistory and is not a parameter.
        If oIndicators.indLowestLow(0, oDP.NumRec, afLow, CInt(fHistory), afLowestLow) = False Then
            Exit Sub
        End If

        If oIndicators.indHighestHigh(0, oDP.NumRec, afHigh, CInt(fHistory), afHighestHigh) = False Then
            Exit Sub
        End If

        ' Starting at lStartRec plus a warmup of at least 3 keeps lRec - 2 at 1 or more.
        For lRec = lStartRec + lBBHistory To lEndRec


            ' Bars whose close equals their open produce no signal.
            If afClose(lRec) > afOpen(lRec) Then
                '*Open Long Position
                If afLow(lRec) > afKCLow(lRec) Then
                    ' Example: lower band two bars ago 100, three-bar lowest low 99.5, current low
                    ' 101 above the current lower band 100.4, and close above open, giving a long
                    ' signal at 101.
                    If afLowestLow(lRec) < afKCLow(lRec - 2) Then
                        oSignals.AddSignalToPlot(enuSignals.Long, lRec, afLow(lRec), enuPCDChartZone.Price)
                    End If
                End If

            ElseIf afClose(lRec) < afOpen(lRec) Then
                '* Open Short Position
                If afHigh(lRec) < afKCHigh(lRec) Then
                    ' Mirrors the long test: the three-bar highest high must have reached above
                    ' the upper band of two bars earlier while the current high sits under the
                    ' current band.
                    If afHighestHigh(lRec) > afKCHigh(lRec - 2) Then
                        oSignals.AddSignalToPlot(enuSignals.Short, lRec, afHigh(lRec), enuPCDChartZone.Price)
                    End If
                End If

            End If
        Next lRec

    End Sub

End Class
