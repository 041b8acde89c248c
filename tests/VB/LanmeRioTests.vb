Imports Xunit

' 040_LanmeRio: the Guppy stops, run from the start (Plugins\LanmeRio.nsl.dll) on daily bars of
' closes one point apart (High = Close + 1, Low = Close - 1).
Public Class LanmeRioTests

    ' Closes: nFlat bars at 100, then each leg one point a bar up (positive) or down (negative)
    Private Shared Function Walk(ByVal nFlat As Integer, ByVal ParamArray anLegs() As Integer) As Single()
        Dim afClose As New List(Of Single)(Enumerable.Repeat(100.0F, nFlat))
        For Each nLeg As Integer In anLegs
            For n As Integer = 1 To Math.Abs(nLeg)
                afClose.Add(afClose.Last() + Math.Sign(nLeg))
            Next
        Next
        Return afClose.ToArray()
    End Function

    Private Shared Function Mirror(ByVal afClose() As Single) As Single()
        Return afClose.Select(Function(f) 200 - f).ToArray()
    End Function

    ' The start's lines for the stop, without the dates: "bar level[ exit]"
    Private Shared Function Run(ByVal sClass As String, ByVal afClose() As Single, ByVal ParamArray asParams() As String) As String()
        Return StartTests.RunOn("LanmeRio." & sClass, afClose, asParams).Select(Function(s) s.Remove(s.IndexOf(" "c), 11)).ToArray()
    End Function

    ' The first line, each line where the level moves, and the last
    Private Shared Function Steps(ByVal asLines() As String) As String()
        Return asLines.Where(Function(s, n) n = 0 OrElse n = asLines.Length - 1 OrElse s.Split(" "c)(1) <> asLines(n - 1).Split(" "c)(1)).ToArray()
    End Function

    ' Swings of 3 up and 2 down from 100 (101 on bar 6, 103 on bar 12), then a fall of 6
    Private Shared ReadOnly mafSwings() As Single = Walk(6, 3, -2, 3, -2, 3, -2, 3, -6)

    <Fact>
    Public Sub FixedCBLCountsBackFromTheEntryBar()
        ' From the low of 102 on bar 12 back to two lower lows, 101 and 100: the level of 100 holds
        ' until the low of bar 28 meets it
        Assert.Equal({"12 100", "28 100 exit"}, Steps(Run("CGuppyFixedCBLStop", mafSwings, "entry=12")))
        Assert.Equal({"12 100", "28 100 exit"}, Steps(Run("CGuppyFixedCBLStop", Mirror(mafSwings), "entry=12", "short")))
        ' A count of 1 is the entry bar's own low (102), met on bar 14
        Assert.Equal({"12 102", "14 102 exit"}, Steps(Run("CGuppyFixedCBLStop", mafSwings, "1", "entry=12")))
    End Sub

    <Fact>
    Public Sub TrailingCBLMovesUpOnNewHighs()
        ' Up 3, back 1: each new high lifts the stop to the low two lower lows back (the entry's
        ' countback is 99, as no third lower low is there), never down; the low of 104 on bar 18
        ' meets it
        Dim afSteps() As Single = Walk(6, 3, -1, 3, -1, 3, -6)
        Assert.Equal({"6 99", "8 100", "11 101", "12 102", "15 103", "16 104", "18 104 exit"}, Steps(Run("CGuppyTrailingCBLStop", afSteps, "entry=6")))
        Assert.Equal({"6 101", "8 100", "11 99", "12 98", "15 97", "16 96", "18 96 exit"}, Steps(Run("CGuppyTrailingCBLStop", Mirror(afSteps), "entry=6", "short")))
        ' With a count of 1 a new high lifts the stop to its own low, which meets it on that bar
        Assert.Equal({"6 100", "7 101 exit"}, Run("CGuppyTrailingCBLStop", afSteps, "1", "entry=6"))
    End Sub

    <Fact>
    Public Sub TVLTrailsTheFastEMAOnceItLeadsTheSlowOne()
        ' EMAs of 2 and 4 bars: the level starts at the entry close (101) and from bar 12 follows
        ' the 2-bar EMA of the bar before (101.56 = 100.67 + 2/3 of 1.33); the low of 107 on bar 18
        ' meets the 107.5 left by bar 17
        Dim asLines() As String = Run("CGuppyTVLStop", Walk(10, 8, -8), "2", "4", "entry=10")
        Assert.Equal({"10 101", "12 101.56", "13 102.52"}, Steps(asLines).Take(3))
        Assert.Equal("18 107.5 exit", asLines.Last())
        Assert.Equal("18 92.5 exit", Run("CGuppyTVLStop", Mirror(Walk(10, 8, -8)), "2", "4", "entry=10", "short").Last())
        ' Before the EMAs move it the level is not active: a long falling through its entry price
        ' is not stopped out
        Assert.DoesNotContain(Run("CGuppyTVLStop", Walk(10, -8), "2", "4", "entry=10"), Function(s) s.EndsWith("exit"))
    End Sub

End Class
