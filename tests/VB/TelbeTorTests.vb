Imports Xunit

' 014_TelbeTor: Darvas boxes (a top, then lower highs, the last two with higher lows, confirm a
' box on closes), their lines, the breakout system and the two box stops.
Public Class TelbeTorTests

    ' High, Low, Close: a top of 105 (bar 2), a box 105/101 confirmed on bar 6, a close above it on
    ' bar 8, a second box 108/104 confirmed on bar 13 and a close below it on bar 14
    Private Shared ReadOnly mafHLC() As Single = {
        101, 99, 100, 103, 101, 102, 105, 103, 104, 104, 102, 103, 104, 101, 102, 103.5, 101.5, 102.5,
        103.5, 102, 103, 104.5, 103, 104, 106.5, 104, 106, 108, 105, 107, 107.5, 105, 106, 107, 104, 104.5,
        106.5, 104.5, 104.8, 106, 105, 105.5, 105, 103, 103.5, 104, 102, 102.5}
    Private Shared ReadOnly moBars As IEnumerable(Of Single()) = Enumerable.Range(0, 16).Select(Function(n) New Single() {If(n = 0, 100, mafHLC(3 * n - 1)), mafHLC(3 * n), mafHLC(3 * n + 1), mafHLC(3 * n + 2), 1000})

    <Fact>
    Public Sub BoxLinesWithWarningLines()
        ' Top and bottom from bar 6 (105/101, then 108/104 from bar 13); at 25% warning lines a
        ' quarter of the box inside each side
        Dim asLines() As String = RunRows("TelbeTor.CDSRInd", moBars, "25")
        Assert.Equal(4, asLines.Count(Function(s) s.StartsWith("PlotPriceIndicator")))
        Assert.Equal({"5 2024-01-06 0", "5 2024-01-06 0", "5 2024-01-06 0", "5 2024-01-06 0"}, asLines.Where(Function(s) s.StartsWith("5 ")))
        Assert.Equal({"6 2024-01-07 105", "6 2024-01-07 101", "6 2024-01-07 104", "6 2024-01-07 102"}, asLines.Where(Function(s) s.StartsWith("6 ")))
        Assert.Equal({"13 2024-01-14 108", "13 2024-01-14 104", "13 2024-01-14 107", "13 2024-01-14 105"}, asLines.Where(Function(s) s.StartsWith("13 ")))
    End Sub

    <Fact>
    Public Sub SupportAndResistanceLines()
        Assert.Equal({"6 2024-01-07 101", "13 2024-01-14 104"}, RunRows("TelbeTor.CDSRIndSupport", moBars).Where(Function(s) s.StartsWith("6 ") Or s.StartsWith("13 ")))
        Assert.Equal({"6 2024-01-07 105", "13 2024-01-14 108"}, RunRows("TelbeTor.CDSRIndResistance", moBars).Where(Function(s) s.StartsWith("6 ") Or s.StartsWith("13 ")))
    End Sub

    <Fact>
    Public Sub BreakoutSystem()
        ' Long on the close above the first box, Short on the close below the second
        Assert.Equal({"8 2024-01-09 Long", "14 2024-01-15 Short"}, RunRows("TelbeTor.CDSRSystem", moBars))
    End Sub

    <Fact>
    Public Sub ClassicStopACushionBeyondThePriorBarsBox()
        ' Long from bar 7 with a cushion of 0.5: under the first box's bottom, then under the
        ' second's (from the bar after it stands at bar 14); the low never crosses it from above
        Dim asLong() As String = RunRows("TelbeTor.CDBStop", moBars, "0.5", "entry=7")
        Assert.Equal({"7 2024-01-08 100.5", "14 2024-01-15 100.5", "15 2024-01-16 103.5"}, asLong.Where(Function(s, n) n = 0 Or n >= 7))
        ' Short from bar 7: over the top (105.5), crossed by bar 8's high
        Assert.Equal({"7 2024-01-08 105.5", "8 2024-01-09 105.5 exit"}, RunRows("TelbeTor.CDBStop", moBars, "0.5", "entry=7", "short"))
    End Sub

    <Fact>
    Public Sub TrailingStopFromTheLatestCompletedBox()
        ' Long from bar 9: the box closed above on bar 8 (101-105), 50% up it: 103, hit on bar 14
        Assert.Equal({"9 2024-01-10 103", "10 2024-01-11 103", "11 2024-01-12 103", "12 2024-01-13 103", "13 2024-01-14 103", "14 2024-01-15 103 exit"},
                     RunRows("TelbeTor.CDBTrailingStop", moBars, "entry=9"))
        ' Before a completed box there is no level, long or short
        Assert.Equal("3 2024-01-04 0", RunRows("TelbeTor.CDBTrailingStop", moBars, "entry=3")(0))
        Assert.Equal({"3 2024-01-04 0", "4 2024-01-05 0"}, RunRows("TelbeTor.CDBTrailingStop", moBars, "entry=3", "short").Take(2))
    End Sub

End Class
