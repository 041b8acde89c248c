Imports Xunit

' 024_NSRTM7: the RTM7 system on a long steady rise (trend intensity 100) that pulls back hard.
Public Class NSRTM7Tests

    ' 100 bars up by 1 (High and Low 1 off the close), five bars down by 6, then a wide bar up by 1
    ' that closes low in its range, and a slow rise
    Private Shared Function Pullback() As IEnumerable(Of String)
        Dim asBars As New List(Of String)
        For n As Integer = 0 To 99
            asBars.Add(String.Format("{0},{1},{2},{0}", 100 + n, 101 + n, 99 + n))
        Next
        For n As Integer = 0 To 4
            asBars.Add(String.Format("{0},{1},{2},{3}", 200 - 6 * n, 200.5 - 6 * n, 193.5 - 6 * n, 194 - 6 * n))
        Next
        asBars.AddRange({"170,174,169.5,171", "171,172,170,171.5", "171.5,172.5,170.5,172"})
        Return Daily(asBars.ToArray())
    End Function

    <Fact>
    Public Sub BuySetupWhereTheSixBarRSITurnsUpUnder15InAStrongTrend()
        ' The RSI falls under 15 in the pullback and turns up on bar 105
        Assert.Equal({"105 2024-04-15 Long"}, RunOnBars("NSRTM7.CSystemRTM7", Pullback()))
    End Sub

    <Fact>
    Public Sub RTM7StopExitsAShortAtTheFirstCloseUnderTheFiveBarAverage()
        ' Bars 6 and 7 close over their averages (102.4, 104); bar 8 closes at 100 under 104
        ' (the stop has no level of its own)
        Assert.Equal({"6 2024-01-07 0", "7 2024-01-08 0", "8 2024-01-09 0 exit"},
                     StartTests.RunOn("NSRTM7.CStopRTM7", New Single() {100, 100, 100, 100, 100, 104, 108, 108, 100, 96}, "entry=6", "short"))
    End Sub

End Class
