' Generates long-only signals for a trend system from a basing series that
' CIndBasingInd.CalcIndicatorValue builds from all four parameter values. RunSignals scans that
' series for a run of negative values that ends with a positive bar. At each such break it takes
' the lowest-low series of the basing values with a window equal to the run length. When that
' series at the previous bar is below minus Depth, a signal is placed at the bar's low. Lowest-low
' series are cached per window length in a dictionary that lives for one RunSignals call, and
' CreateSignals and CreatePlot differ only in the record range they pass.
Imports System.Drawing
Imports CallaRo

Public Class CSystemBBreakoutSys
    Inherits CSystemBase

    Public Sub New()
        MyBase.New()

        Const csThis As String = "CSystemBBreakoutSys.New"

        Dim asPlotLineDescs(0) As String
        Dim alPlotLineColors(0) As Color
        Dim alPlotLineStyles(0) As enuLineStyle
        Dim alPlotLineWidths(0) As Short
        Dim asParamLabels(3) As String
        Dim aiParamTypes(3) As enuParamType
        Dim afParamValues(3) As Single
        Dim afParamJumpSizes(3) As Single
        Dim afParamMaximums(3) As Single
        Dim afOptJumpSizes(3) As Single
        Dim afOptMaximums(3) As Single
        Dim afOptMinimums(3) As Single
        Dim abOptimize(3) As Boolean
        Dim abDisplayWithOptimize(3) As Boolean
        Dim sDescription As String

        InitializeSystem(enuSystemClass.Trend)

        sDescription = "BBreakout System"
        InitializeDescription(sDescription, "BBreakoutSys", sDescription)

        asPlotLineDescs(0) = "BBreakout System"
        alPlotLineColors(0) = Color.Green
        alPlotLineStyles(0) = enuLineStyle.Solid
        alPlotLineWidths(0) = 1

        InitializeDisplaySettings(asPlotLineDescs.Length, asPlotLineDescs, alPlotLineColors, alPlotLineStyles, alPlotLineWidths)

        asParamLabels(0) = "LookBack"
        aiParamTypes(0) = enuParamType.Lookback
        afParamValues(0) = 250
        afParamJumpSizes(0) = 1
        afParamMaximums(0) = 500
        afOptJumpSizes(0) = 1
        afOptMaximums(0) = 500
        afOptMinimums(0) = 1

        asParamLabels(1) = "Divisor"
        aiParamTypes(1) = enuParamType.Custom
        afParamValues(1) = 2
        afParamJumpSizes(1) = 1
        afParamMaximums(1) = 30
        afOptJumpSizes(1) = 1
        afOptMaximums(1) = 30
        afOptMinimums(1) = 1

        asParamLabels(2) = "Smoothing"
        aiParamTypes(2) = enuParamType.Lookback
        afParamValues(2) = 14
        afParamJumpSizes(2) = 1
        afParamMaximums(2) = 500
        afOptJumpSizes(2) = 1
        afOptMaximums(2) = 500
        afOptMinimums(2) = 1

        ' Depth is used in RunSignals as a negative threshold, so the default 10 means the basing
        ' low must fall below -10.
        asParamLabels(3) = "Depth"
        aiParamTypes(3) = enuParamType.Custom
        afParamValues(3) = 10
        afParamJumpSizes(3) = 1
        afParamMaximums(3) = 100
        afOptJumpSizes(3) = 1
        afOptMaximums(3) = 100
        afOptMinimums(3) = 1

        InitializeParameters(asParamLabels.Length, asParamLabels, aiParamTypes, afParamValues)
        InitializeParameterDisplaySettings(afParamJumpSizes, afParamMaximums)
        InitializeOptimization(afOptJumpSizes, afOptMaximums, afOptMinimums, abOptimize)

    End Sub

    Public Overrides ReadOnly Property AdvisorText As String
        Get
            Return "BBreakoutSys"
        End Get
    End Property

    ''' <summary>
    ''' Only LookBack and Smoothing set the history, so Divisor and Depth add none. With the
    ''' defaults 250 and 14 the warmup is 250.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Const csThis As String = "CSystemBBreakoutSys.WarmupPeriod"

        Return Math.Max(CInt(afMaxParm(0)), CInt(afMaxParm(2)))

    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                                        ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, _
                                        ByVal oIndicators As CIndicatorLibBase)
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, _
     ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        ' Plotting covers every record from 0 to NumRec - 1.
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
    End Sub

    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                             ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, _
                             ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)
        Const csThis As String = "CSystemBBreakoutSys.RunSignals"
        Dim lRec As Integer
        Dim lTotalRecs As Integer
        Dim lBasingHistory As Integer
        Dim lLenBase As Integer
        Dim afLow() As Single
        Dim afBasing() As Single
        Dim afSave() As Single
        ' Keyed by run length, so each window length is computed at most once per call and reused
        ' for later bases of the same length.
        Dim afStorage As New Dictionary(Of Integer, Single())

        lBasingHistory = WarmupPeriod(mafParamValue)

        lTotalRecs = lEndRec - lStartRec + 1
        ' The range must be longer than the warmup, for example 251 or more records with the
        ' default LookBack of 250.
        If lTotalRecs <= 0 Or lTotalRecs <= lBasingHistory Then
            Exit Sub
        End If

        ' A warmup below 1, such as LookBack and Smoothing both 0, ends the run before any
        ' indicator work.
        If lTotalRecs <= 0 Or lBasingHistory < 1 Then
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

        If CIndBasingInd.CalcIndicatorValue(oDP, oIndicators, mafParamValue, afBasing) = False Then
            Exit Sub
        End If

        afLow = oDP.ArrLow

        ' Starts one bar past the warmup because each bar also reads the basing value of the
        ' previous bar.
        For lRec = lStartRec + lBasingHistory + 1 To lEndRec

            ' lLenBase counts consecutive negative basing values ending at the previous bar. A
            ' zero or positive value resets it, so a break is seen only on the first positive bar
            ' after a run.
            If afBasing(lRec - 1) < 0 Then
                lLenBase += 1
            Else
                lLenBase = 0
            End If

            If lLenBase > 0 Then
                ' Example: basing values -3, -8, -12 followed by +1 give lLenBase = 3 at the
                ' positive bar, and the window-3 lowest-low series is read at the previous bar.
                If afBasing(lRec) > 0 Then
                    If afStorage.TryGetValue(lLenBase, afSave) = False Then
                        ' On failure the bar is skipped and nothing is stored, so the same length
                        ' is tried again at the next break.
                        If oIndicators.indLowestLow(0, oDP.NumRec, afBasing, lLenBase, afSave) = False Then
                            Continue For
                        Else
                            afStorage.Add(lLenBase, afSave)
                        End If

                    End If

                    ' With Depth 10, a value of -12 gives a long signal at this bar's low, while
                    ' -8 gives none.
                    If afSave(lRec - 1) < -mafParamValue(3) Then
                        oSignals.AddSignalToPlot(enuSignals.Long, lRec, afLow(lRec), enuPCDChartZone.Price)
                    End If
                End If
            End If

        Next lRec


    End Sub

End Class
