Imports System.IO
Imports Xunit

' 023_NSVolumeSystemsTwo: the volume-weighted average and MACD, the Volume Flow Oscillator and heat,
' and the two crossover systems, on bars whose volume alternates 1 and 2.
Public Class NSVolumeSystemsTwoTests

    ' A climb to 20 on bar 4, a fall to 7 on bar 8, a climb to 17
    Private Shared ReadOnly mafClose() As Single = {10, 11, 13, 16, 20, 19, 16, 12, 7, 8, 10, 13, 17}

    Private Shared Function BarFile() As String
        Dim sFile As String = Path.Combine(Path.GetTempPath(), "V" & Guid.NewGuid().ToString("N") & ".csv")
        File.WriteAllLines(sFile, mafClose.Select(Function(f, n) String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{1},{4}", #1/1/2024#.AddDays(n), f, f + 1, f - 1, 1 + n Mod 2)))
        Return sFile
    End Function

    ' Runs the class from the start on the bars (each signal once: 015's CrossoverSignals adds it
    ' for the legend and again on the indicator)
    Private Shared Function RunOn(ByVal sProgID As String, ByVal ParamArray asParams() As String) As String()
        Return StartTests.RunFile(sProgID, BarFile(), asParams).Distinct().ToArray()
    End Function

    <Fact>
    Public Sub VolumeWeightedAverageWeighsEachCloseByItsVolume()
        Dim oVWMA As Dictionary(Of Integer, Single) = NSVortexTests.LineValues(RunOn("NSVolumeSystemsTwo.CVolWeightedMA", "2"), 1)
        ' (11 x 2 + 13 x 1) / 3 on bar 2, (13 x 1 + 16 x 2) / 3 on bar 3
        Assert.Equal(35 / 3, oVWMA(2), 4)
        Assert.Equal(15, oVWMA(3), 4)
        ' More Periods than bars: nothing plotted
        Assert.Empty(NSVortexTests.LineValues(RunOn("NSVolumeSystemsTwo.CVolWeightedMA", "20"), 1))
    End Sub

    <Fact>
    Public Sub VolumeWeightedMACDIsTheShortLessTheLongAverage()
        Dim oMACD As Dictionary(Of Integer, Single) = NSVortexTests.LineValues(RunOn("NSVolumeSystemsTwo.CVolWeightedMACD", "1", "2"), 1)
        ' 16 - 15 on bar 3, 19 - 58 / 3 on bar 5
        Assert.Equal(1, oMACD(3), 4)
        Assert.Equal(-1 / 3, oMACD(5), 4)
    End Sub

    <Fact>
    Public Sub VolumeMACDSystemSignalsCrossingsOfItsAverage()
        ' The MACD (closes less their 2-bar weighted average) falls below its 2-bar EMA on bar 5
        ' and rises above it on bar 9
        Assert.Equal({"5 2024-01-06 Short", "9 2024-01-10 Long"}, RunOn("NSVolumeSystemsTwo.CSystemVMACDC", "2", "1", "2"))
        ' Short Periods not below Long Periods: no signals
        Assert.Empty(RunOn("NSVolumeSystemsTwo.CSystemVMACDC", "2", "2", "2"))
    End Sub

    <Fact>
    Public Sub VolumeFlowOscillatorScalesTheWeightedChangeByItsDeviation()
        ' Periods 3: the weighted mean of the last three one-bar changes x sqrt 3 / their deviation,
        ' from bar 5 (0 before); smoothed over 2 bars on the second line
        Dim asLines() As String = RunOn("NSVolumeSystemsTwo.CVolumeFlowOscillator", "3", "2")
        Assert.Equal(0, NSVortexTests.LineValues(asLines, 1)(4))
        Assert.Equal(1.545, NSVortexTests.LineValues(asLines, 1)(5), 3)
        Assert.Equal(-3.212, NSVortexTests.LineValues(asLines, 1)(7), 3)
        Assert.Equal((1.545 - 0.0198) / 2, NSVortexTests.LineValues(asLines, 2)(6), 3)
    End Sub

    <Fact>
    Public Sub VolumeFlowSystemSignalsCrossingsOfItsTwoSmoothings()
        ' Unsmoothed against smoothed over 2 bars: below on bar 6 (Short), above on bar 9 (Long)
        Assert.Equal({"6 2024-01-07 Short", "9 2024-01-10 Long"}, RunOn("NSVolumeSystemsTwo.VolumeFlowSystem", "3", "1", "2"))
    End Sub

    <Fact>
    Public Sub VolumeHeatColoursTheStrengthUpToItsBandwidth()
        Dim oHeat As New NSVolumeSystemsTwo.CVolumeHeatIndicator
        For n As Integer = 0 To 3
            oHeat.ParameterValue(n) = {3, 0, 2, 0}(n)
        Next
        Dim afHeat() As Single = Nothing, afSame() As Single = Nothing
        Assert.True(oHeat.GetEntryFilterData(New Start.CBarFileDPMgr(Path.GetTempPath()).LoadBarFile(BarFile()), New GartaRa.CIndicatorLib, afHeat, afSame, False))
        ' Strength over Bandwidth 2, within -1 and 1: 1.545 / 2 on bar 5, -3.2 and 19.6 clipped
        Assert.Equal(1.545 / 2, afHeat(5), 2)
        Assert.Equal({-1.0F, 1.0F}, {afHeat(7), afHeat(12)})
        ' Full strength up is green, down blue, over a grey of 0
        Assert.Equal(Color.FromArgb(0, 255, 0).ToArgb(), oHeat.GetColor(1))
        Assert.Equal(Color.FromArgb(0, 0, 255).ToArgb(), oHeat.GetColor(-1))
    End Sub

End Class
