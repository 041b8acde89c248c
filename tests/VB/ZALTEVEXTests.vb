Imports System.Globalization
Imports Xunit

' 088_ZALTEVEX: the NSP-31 system (a CCI trend-line break) and the NSP break-even and trailing
' profit stops, run from the start. A signal prints as: bar, date, signal; a stop's exit as: bar,
' date, level, exit.
Public Class ZALTEVEXTests

    <Fact>
    Public Sub NSP31TradesTheBreakOfTheCCIsLine()
        ' ElbeLorTests' rallies fading from 1.1 to 0.85: the line of the CCI's highs from 14 (bar
        ' 15) is -11 at bar 111, where the CCI is 73: from over zero to under its Long Below, 0
        Assert.Equal({"111 2024-04-21 Long"}, RunOnBars("ZALTEVEX.CSystemNSP31", ElbeLorTests.Rallies(1.1, 0.85)))
    End Sub

    ' 20 bars at 100 (0.5 either side: the ATR is 1), then 8 bars up 0.5 to 104 and down 0.5 a bar,
    ' those bars 0.2 beyond their open and close; the position is taken at the close of bar 20, 100
    Private Shared Function RiseAndFall() As IEnumerable(Of String)
        Dim colBars As New List(Of String)
        Dim fClose As Double = 100
        For n As Integer = 0 To 39
            Dim fOpen As Double = fClose
            fClose += If(n <= 20, 0, If(n <= 28, 0.5, -0.5))
            Dim fWick As Double = If(n <= 20, 0.5, 0.2)
            colBars.Add(String.Format(CultureInfo.InvariantCulture, "{0:0.###},{1:0.###},{2:0.###},{3:0.###}", fOpen, Math.Max(fOpen, fClose) + fWick, Math.Min(fOpen, fClose) - fWick, fClose))
        Next
        Return Daily(colBars.ToArray())
    End Function

    <Fact>
    Public Sub BreakEvenStopExitsBackAtItsLevelOnceArmed()
        ' Threshold 2 ATR (102, reached by the high of bar 24), Stop Level 1 ATR (101): the low of
        ' bar 34 (100.8) is back at it
        Assert.Equal("34 2024-02-04 101 exit", RunOnBars("ZALTEVEX.CStopsNSP_BreakEven", RiseAndFall(), "entry=20").Last())
        ' Threshold 5 ATR (105): never reached, so the fall through 101 ends nothing
        Assert.DoesNotContain(RunOnBars("ZALTEVEX.CStopsNSP_BreakEven", RiseAndFall(), "5", "entry=20"), Function(s) s.EndsWith("exit"))
    End Sub

    <Fact>
    Public Sub TrailingProfitStopTrailsTheBestCloseOnceArmed()
        ' Threshold 4 ATR: the close of bar 28 reaches 104, and the level trails it by the Cushion,
        ' 2 ATR, at 102 from bar 29; the low of bar 32 (101.8) is under it
        Assert.Equal("32 2024-02-02 102 exit", RunOnBars("ZALTEVEX.CStopsNSP_TrailingProfit", RiseAndFall(), "entry=20").Last())
        ' Threshold 5 ATR: no close reaches 105, so the stop trails but never exits
        Assert.DoesNotContain(RunOnBars("ZALTEVEX.CStopsNSP_TrailingProfit", RiseAndFall(), "5", "entry=20"), Function(s) s.EndsWith("exit"))
    End Sub

End Class
