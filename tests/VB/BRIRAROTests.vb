Imports System.IO
Imports Xunit

' 069_BRIRARO: the NSP33 filters and system, run from the start on daily bars from 2024-01-01
' (each bar opens at the close before, unless it gaps)
Public Class BRIRAROTests

    ' Bars of the given opens and closes, High and Low fWick beyond them, as Date,Open,High,Low,Close
    Private Shared Function Bars(ByVal afOpen As IList(Of Single), ByVal afClose As IList(Of Single), ByVal fWick As Single) As IEnumerable(Of String)
        Return afClose.Select(Function(c, n) String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{4}",
                              #1/1/2024#.AddDays(n), afOpen(n), Math.Max(afOpen(n), c) + fWick, Math.Min(afOpen(n), c) - fWick, c))
    End Function

    ' Closes rising by fStep a bar from fStart, each bar opening at the close before
    Private Shared Function Rise(ByVal nBars As Integer, ByVal fStart As Single, ByVal fStep As Single, ByVal fWick As Single) As IEnumerable(Of String)
        Dim afClose() As Single = Enumerable.Range(1, nBars).Select(Function(n) fStart + n * fStep).ToArray()
        Return Bars(afClose.Select(Function(c) c - fStep).ToArray(), afClose, fWick)
    End Function

    ' The lines that run prints for signals on the given bars
    Private Shared Function Signals(ByVal anRec As IEnumerable(Of Integer), ByVal sSignal As String) As String()
        Return anRec.Select(Function(n) String.Format("{0} {1:yyyy-MM-dd} {2}", n, #1/1/2024#.AddDays(n), sSignal)).ToArray()
    End Function

    <Fact>
    Public Sub DailyLongInAQuietChannelButNotOnAGap()
        ' A rise of 0.5 a bar: the 40-bar channel is many times the bar's range, the opens do not
        ' gap, the 10-bar volatility/price ratio is not above the 100-bar one, no pivots: long from
        ' the warm-up (105 bars) on, but on bar 115, which opens 3 over the close before (more
        ' than the 20-bar volatility)
        Dim afClose As New List(Of Single), afOpen As New List(Of Single)
        Dim fClose As Single = 50
        For n As Integer = 0 To 129
            afOpen.Add(If(n = 115, fClose + 3, fClose))
            fClose = afOpen(n) + 0.5F
            afClose.Add(fClose)
        Next
        Assert.Equal(Signals(Enumerable.Range(105, 25).Where(Function(n) n <> 115), "Long"), RunOnBars("BRIRARO.CNSP33LongFilterSystem", Bars(afOpen, afClose, 0.25F)))
    End Sub

    <Fact>
    Public Sub DailyShortOnAStepUpInAFall()
        ' A fall of 0.5 a bar with a step up of 0.6 (opening 0.1 above) every 10th bar: the close
        ' stays under its 40-bar average (trend intensity 0, not rising), and on the step and the
        ' bar after it the low stays above the lowest low of the 10 bars before; from bar 65 on
        Dim afClose As New List(Of Single), afOpen As New List(Of Single)
        Dim fClose As Single = 100
        For n As Integer = 0 To 89
            afOpen.Add(If(n Mod 10 = 9, fClose + 0.1F, fClose))
            fClose += If(n Mod 10 = 9, 0.6F, -0.5F)
            afClose.Add(fClose)
        Next
        Assert.Equal(Signals({69, 70, 79, 80, 89}, "Short"), RunOnBars("BRIRARO.CNSP33ShortFilterSystem", Bars(afOpen, afClose, 0.2F)))
    End Sub

    <Fact>
    Public Sub MonthlyLongFromTheFirstMonthAfterTheWarmUpWithVolume()
        ' A quiet rise of 0.1 a bar: the 60-bar channel is many times the bar's range now and 60 to
        ' 360 bars back, no wide swing; judged on the first bar of a month after the 435 bars of
        ' warm-up (bar 456, 2025-04-01) and kept all month; only with a 60-bar volume over 100000
        Dim asBars() As String = Rise(500, 20, 0.1F, 0.05F).ToArray()
        Dim sFile As String = Path.Combine(Path.GetTempPath(), "T" & Guid.NewGuid().ToString("N") & ".csv")
        File.WriteAllLines(sFile, asBars.Select(Function(s) s & ",200000"))
        Assert.Equal(Signals(Enumerable.Range(456, 44), "Long"), StartTests.RunFile("BRIRARO.CNSP33LongMFilterSystem", sFile))
        Assert.Empty(RunOnBars("BRIRARO.CNSP33LongMFilterSystem", asBars))
    End Sub

    <Fact>
    Public Sub MonthlyShortFromTheFirstMonthAfterTheWarmUp()
        ' The same rise: the channel test now and 60 and 120 bars back, no wide swing in 60 bars;
        ' from the first bar of a month after the 200 bars of warm-up (bar 213, 2024-08-01) on
        Assert.Equal(Signals(Enumerable.Range(213, 87), "Short"), RunOnBars("BRIRARO.CNSP33ShortMFilterSystem", Rise(300, 20, 0.1F, 0.05F)))
    End Sub

    <Fact>
    Public Sub NNDailyLongWhileTheShortVolatilityIsNotHigh()
        ' A quiet rise: the 10-bar volatility/price ratio stays under 1.25 times the 100-bar one,
        ' long from the warm-up (105 bars) on; a bar 10 wider (bar 110) lifts the 10-bar ratio (a
        ' 5-bar average) over it from the bar after, until the wide bar has worn off
        Dim colBars As List(Of String) = Rise(130, 50, 0.5F, 0.25F).ToList()
        Assert.Equal(Signals(Enumerable.Range(105, 25), "Long"), RunOnBars("BRIRARO.CNSP33NNLongFilterSystem", colBars))
        colBars(110) = colBars(110).Replace(",105.75,104.75,", ",110.75,99.75,")
        Dim asOut() As String = RunOnBars("BRIRARO.CNSP33NNLongFilterSystem", colBars)
        Assert.Equal(Signals(Enumerable.Range(105, 6), "Long"), asOut.Take(6))
        Assert.DoesNotContain(asOut, Function(s) s.StartsWith("111 "))
        Assert.Equal(Signals({129}, "Long"), asOut.Skip(asOut.Length - 1))
    End Sub

    <Fact>
    Public Sub SystemOnAHigherLowAfterALowerLow()
        ' A zig-zag of 8 bars a leg, 1 a bar, its lows on bars 8, 24 ... 168 at 50, 46, 49, 45, 48,
        ' 44, 47, 43, 46, 42, 45: each higher low after a lower one (bars 40, 72, 104, 136) is
        ' confirmed when the close has risen a 10-bar volatility from it; after the 100 bars of
        ' warm-up, bars 107 and 139
        Dim afLow() As Single = {50, 46, 49, 45, 48, 44, 47, 43, 46, 42, 45}
        Dim afPoint() As Single = afLow.SelectMany(Function(f) {f + 8, f}).ToArray()
        Dim afClose As New List(Of Single) From {afPoint(0)}
        For n As Integer = 1 To afPoint.Length - 1
            For k As Integer = 1 To 8
                afClose.Add(afPoint(n - 1) + (afPoint(n) - afPoint(n - 1)) * k / 8)
            Next
        Next
        Dim afOpen As List(Of Single) = afClose.Select(Function(c, n) afClose(Math.Max(n - 1, 0))).ToList()
        Assert.Equal(Signals({107, 139}, "Long"), RunOnBars("BRIRARO.CNSP33System", Bars(afOpen, afClose, 0.2F)))
    End Sub

End Class
