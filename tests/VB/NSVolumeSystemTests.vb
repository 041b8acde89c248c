Imports System.IO
Imports Xunit

' Bars that the tests of 010-045's plug-ins make, run from the start
Friend Module StepBars

    ' One bar a close change, from a first bar at 100 (99.5-100.5): each opens at the previous
    ' close and spans open to close, so an up bar closes at its high and a down bar at its low.
    Friend Function Bars(ByVal afSteps() As Single, Optional ByVal afVolume() As Single = Nothing) As List(Of Single())
        Dim oRows As New List(Of Single()) From {New Single() {100, 100.5F, 99.5F, 100, 1000}}
        For n As Integer = 0 To afSteps.Length - 1
            Dim fOpen As Single = oRows(n)(3), fClose As Single = fOpen + afSteps(n)
            oRows.Add({fOpen, Math.Max(fOpen, fClose), Math.Min(fOpen, fClose), fClose, If(afVolume Is Nothing, 1000, afVolume(n))})
        Next
        Return oRows
    End Function

    ' n steps of the same size
    Friend Function Run(ByVal nCount As Integer, ByVal fStep As Single) As IEnumerable(Of Single)
        Return Enumerable.Repeat(fStep, nCount)
    End Function

    ' Writes Open, High, Low, Close, Volume rows as daily bars from 2024-01-01 and runs the class
    ' on them; the lines it prints, a line repeated on the next once
    Friend Function RunRows(ByVal sProgID As String, ByVal oRows As IEnumerable(Of Single()), ByVal ParamArray asParams() As String) As String()
        Dim sFile As String = Path.Combine(Path.GetTempPath(), "T" & Guid.NewGuid().ToString("N") & ".csv")
        File.WriteAllLines(sFile, oRows.Select(Function(a, n) String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{4},{5}", #1/1/2024#.AddDays(n), a(0), a(1), a(2), a(3), a(4))))
        ' (a volume system adds each signal twice: for the price chart and on its indicator)
        Dim asLines() As String = StartTests.RunFile(sProgID, sFile, asParams)
        Return asLines.Where(Function(s, n) n = 0 OrElse s <> asLines(n - 1)).ToArray()
    End Function

End Module

' 015_NSVolumeSystem: crossover, divergence, peak and trend systems on accumulation-distribution,
' on-balance volume and volume-price trend.
Public Class NSVolumeSystemTests

    ' Six bars down, six up, six down (1 a bar, volume 1000): accumulation-distribution and
    ' on-balance volume fall 1000 a bar, then rise, then fall
    Private Shared ReadOnly moTurns As List(Of Single()) = Bars(Run(6, -1).Concat(Run(6, 1)).Concat(Run(6, -1)).ToArray())

    ' Up 5 on volume 1000, down 5 on 600, up 5 higher (1.3 a bar) on 500, down 3: price makes a
    ' higher peak (bar 15) while the indicator makes a lower one (4500 against 5000)
    Private Shared ReadOnly mafDivergence() As Single = Run(5, 1).Concat(Run(5, -1)).Concat(Run(5, 1.3F)).Concat(Run(3, -1)).ToArray()
    Private Shared ReadOnly mafDivergenceVolume() As Single = Run(5, 1000).Concat(Run(5, 600)).Concat(Run(5, 500)).Concat(Run(3, 600)).ToArray()

    <Fact>
    Public Sub AccumulationDistributionCrossoverWaitsForItsBound()
        ' Averages 2 and 4: the short one crosses above a bar after the turn up (bar 8), below a
        ' bar after the turn down (bar 14)
        Assert.Equal({"8 2024-01-09 Long", "14 2024-01-15 Short"}, RunRows("NSVolumeSystem.CSystemACDC", moTurns, "2", "4", "0"))
        ' A bound of 50% of volume: the gap (500 on the crossing bar, 1000 after) must pass 500
        Assert.Equal({"9 2024-01-10 Long", "15 2024-01-16 Short"}, RunRows("NSVolumeSystem.CSystemACDC", moTurns, "2", "4", "50"))
    End Sub

    <Fact>
    Public Sub OnBalanceVolumeCrossover()
        ' OBV crosses its 3-bar average on the first bar of each turn
        Assert.Equal({"7 2024-01-08 Long", "13 2024-01-14 Short"}, RunRows("NSVolumeSystem.CSystemOBVC", moTurns, "3", "0"))
    End Sub

    <Fact>
    Public Sub AccumulationDistributionDivergence()
        ' The lower second peak is confirmed on bar 18, when the indicator has fallen 25% of its
        ' range below it: Short
        Assert.Equal({"18 2024-01-19 Short"}, RunRows("NSVolumeSystem.CSystemACDD", Bars(mafDivergence, mafDivergenceVolume)))
    End Sub

    <Fact>
    Public Sub OnBalanceVolumeDivergence()
        ' The mirror: price makes a lower valley, OBV a higher one (-4500 against -5000): Long
        Dim afDown() As Single = mafDivergence.Select(Function(f) -f).ToArray()
        Assert.Equal({"18 2024-01-19 Long"}, RunRows("NSVolumeSystem.CSystemOBVD", Bars(afDown, mafDivergenceVolume)))
    End Sub

    <Fact>
    Public Sub VolumePriceTrendCrossoverAndTrend()
        ' VPT over 3 bars: -3000 in the fall, then -1000, 1000, 3000 from the first bar up
        Assert.Equal({"7 2024-01-08 Long", "13 2024-01-14 Short"}, RunRows("NSVolumeSystem.CSystemVPTC", moTurns, "3", "2", "4"))
        ' The zero line is crossed on bars 8 (to 1000) and 14 (to -1000), beyond a band of 5% of
        ' the 2-bar volume average; a band of 150% (1500) lets neither through
        Assert.Equal({"8 2024-01-09 Long", "14 2024-01-15 Short"}, RunRows("NSVolumeSystem.CSystemVPTT", moTurns, "3", "2", "5"))
        Assert.Empty(RunRows("NSVolumeSystem.CSystemVPTT", moTurns, "3", "2", "150"))
    End Sub

    <Fact>
    Public Sub VolumePriceTrendDivergence()
        ' VPT over 1 bar: 1000 on the first rise, 650 on the higher second one; the lower peak
        ' (bar 11) is confirmed on bar 16
        Assert.Equal({"16 2024-01-17 Short"}, RunRows("NSVolumeSystem.CSystemVPTD", Bars(mafDivergence, mafDivergenceVolume), "1", "25", "5"))
    End Sub

    <Fact>
    Public Sub VolumePriceTrendPeaks()
        ' Close changes 1, 2, 3, 2, 1, -1, -2, -3, -2, -1 four times: VPT (1 bar) peaks at 3000
        ' on bars 3, 13, 23, 33 and bottoms on 8, 18, 28, 38, each confirmed by the zig-zag two
        ' bars later. From bar 21 (the 20-bar volume average) each peak above the band gives a
        ' Short where it is confirmed, each valley below it a Long.
        Dim afWave() As Single = Enumerable.Repeat(New Single() {1, 2, 3, 2, 1, -1, -2, -3, -2, -1}, 4).SelectMany(Function(a) a).ToArray()
        Assert.Equal({"25 2024-01-26 Short", "30 2024-01-31 Long", "35 2024-02-05 Short", "40 2024-02-10 Long"}, RunRows("NSVolumeSystem.CSystemVPTP", Bars(afWave), "1", "20"))
    End Sub

End Class
