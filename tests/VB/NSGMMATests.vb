Imports Xunit

' 054_NSGMMA: the Guppy averages and their oscillator on 60 closes at 100 and a jump to 112 on bar
' 60, where an exponential average of p periods moves by 12 * 2 / (p + 1).
Public Class NSGMMATests

    Private Shared ReadOnly mafJump() As Single = Enumerable.Repeat(100.0F, 60).Concat({112.0F}).ToArray()
    Private Shared ReadOnly manShort() As Integer = {3, 5, 8, 10, 12, 15}
    Private Shared ReadOnly manLong() As Integer = {30, 35, 40, 45, 50, 60}

    ' The value that each plotted line has at the bar
    Private Shared Function ValuesAt(ByVal asLines() As String, ByVal nBar As Integer) As Single()
        Return asLines.Where(Function(s) s.StartsWith(nBar & " ")).Select(Function(s) Single.Parse(s.Split(" "c)(2), Globalization.CultureInfo.InvariantCulture)).ToArray()
    End Function

    Private Shared Function Moved(ByVal anPeriods() As Integer) As Single
        Return anPeriods.Sum(Function(p) 24.0F / (p + 1))
    End Function

    <Fact>
    Public Sub TwelveAveragesShortGroupFirst()
        Dim asLines() As String = StartTests.RunOn("NSGMMA.CGMMAInd", mafJump)
        Assert.Equal(12, asLines.Count(Function(s) s.StartsWith("PlotPriceIndicator")))
        Dim afAt60() As Single = ValuesAt(asLines, 60)
        Dim anPeriods() As Integer = manShort.Concat(manLong).ToArray()
        For n As Integer = 0 To 11
            Assert.Equal(100 + 24.0F / (anPeriods(n) + 1), afAt60(n), 3)
        Next
        ' Each line starts at its average's first value: the 60-bar one on bar 59
        Assert.Equal(100.0F, ValuesAt(asLines, 59)(11))
        Assert.Equal(-3.402823E+38F, ValuesAt(asLines, 58)(11), 0)
    End Sub

    <Fact>
    Public Sub OscillatorIsTheShortGroupLessTheLongGroupFromBar60()
        ' Sum of the six short averages less the six long ones: 18.195 - 3.412 = 14.783; its
        ' 9-bar average moves a fifth of that from 0
        Dim asLines() As String = StartTests.RunOn("NSGMMA.CGMMAOscilattor", mafJump)
        Assert.Equal({"PlotFullIndicator 1", "PlotFullIndicator 2"}, asLines.Where(Function(s) s.StartsWith("Plot")))
        Dim fOsc As Single = Moved(manShort) - Moved(manLong)
        Assert.Equal({0, 0}, ValuesAt(asLines, 59))
        Assert.Equal(fOsc, ValuesAt(asLines, 60)(0), 3)
        Assert.Equal(fOsc / 5, ValuesAt(asLines, 60)(1), 3)
    End Sub

End Class
