Imports System.IO
Imports Xunit

' 038_NSDalnoTia: the WT pivots' last high and last low, the zig-zag state line, and the
' higher-low / lower-high systems (any day, and both pivots on the same day).
Public Class NSDalnoTiaTests

    ' Writes bars (High = Close + 1, Low = Close - 1 unless given) at the given times and runs the
    ' class on them from the start, as StartTests.RunOn does with daily bars
    Friend Shared Function RunBars(ByVal sProgID As String, ByVal adDate() As Date, ByVal afClose() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal ParamArray asParams() As String) As String()
        Dim sFile As String = Path.Combine(Path.GetTempPath(), "T" & Guid.NewGuid().ToString("N") & ".csv")
        Dim oLines As New List(Of String)
        For n As Integer = 0 To afClose.Length - 1
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd HH:mm},{1},{2},{3},{1},1000", adDate(n), afClose(n),
                                     If(afHigh Is Nothing, afClose(n) + 1, afHigh(n)), If(afLow Is Nothing, afClose(n) - 1, afLow(n))))
        Next
        File.WriteAllLines(sFile, oLines)
        Return StartTests.RunFile(sProgID, sFile, asParams)
    End Function

    ' The values of each plotted line, by bar (marks are left out)
    Friend Shared Function PlotLines(ByVal asOut() As String) As List(Of Dictionary(Of Integer, Single))
        Dim oLines As New List(Of Dictionary(Of Integer, Single))
        For Each sLine As String In asOut
            Dim asPart() As String = sLine.Split(" "c)
            If sLine.StartsWith("Plot") Then
                oLines.Add(New Dictionary(Of Integer, Single))
            ElseIf asPart.Length = 3 AndAlso Not asPart(1).StartsWith("Plot") Then
                oLines(oLines.Count - 1)(CInt(asPart(0))) = Single.Parse(asPart(2), Globalization.CultureInfo.InvariantCulture)
            End If
        Next
        Return oLines
    End Function

    Friend Shared Function Closes(ByVal nCount As Integer, ByVal oClose As Func(Of Integer, Double)) As Single()
        Return Enumerable.Range(0, nCount).Select(Function(n) CSng(Math.Round(oClose(n), 2))).ToArray()
    End Function

    ' A wave of period 31 bars: highs near bars 8, 39; lows near bars 24, 55
    Private Shared ReadOnly mafWave() As Single = Closes(70, Function(n) 100 + 10 * Math.Sin(n / 5))

    <Fact>
    Public Sub LastHighHoldsThePivotHighUntilTheNext()
        ' Sensitivity 1, ATR 3: the high of bar 8 (111) is a pivot from bar 12, that of bar 39 from bar 43
        Dim oLine As Dictionary(Of Integer, Single) = PlotLines(StartTests.RunOn("NSDalnoTia.CDevLastHigh", mafWave, "1", "3"))(0)
        Assert.Equal({0.0F, 111.0F, 111.0F, 110.99F, 110.99F}, {oLine(11), oLine(12), oLine(42), oLine(43), oLine(69)})
    End Sub

    <Fact>
    Public Sub LastLowHoldsThePivotLowUntilTheNext()
        ' The low of bar 24 (89.04) is a pivot from bar 27, that of bar 55 (89) from bar 59
        Dim oLine As Dictionary(Of Integer, Single) = PlotLines(StartTests.RunOn("NSDalnoTia.CDevLastLow", mafWave, "1", "3"))(0)
        Assert.Equal({89.04F, 89.04F, 89.0F}, {oLine(27), oLine(58), oLine(59)})
        Assert.NotEqual(89.04F, oLine(26))
    End Sub

    <Fact>
    Public Sub ZigZagFlipsAtEachPivot()
        ' +1 from the high pivot's bar 12, -1 from the low's bar 27, and so on
        Dim oLine As Dictionary(Of Integer, Single) = PlotLines(StartTests.RunOn("NSDalnoTia.CWTZigZag", mafWave, "1", "3"))(0)
        Dim anFlips As New List(Of Integer)
        For n As Integer = 1 To 69
            If oLine(n) <> oLine(n - 1) Then anFlips.Add(n * CInt(oLine(n)))
        Next
        Assert.Equal({12, -27, 43, -59}, anFlips)
    End Sub

    ' The wave on a rising (fTrend > 0) or falling trend, 130 bars
    Private Shared Function TrendWave(ByVal fTrend As Double) As Single()
        Return Closes(130, Function(n) 100 + 10 * Math.Sin(n / 5) + fTrend * n)
    End Function

    Private Shared Function Minutes(ByVal nCount As Integer, ByVal nPerDay As Integer) As Date()
        Return Enumerable.Range(0, nCount).Select(Function(n) #1/2/2024 9:30:00 AM#.AddDays(n \ nPerDay).AddMinutes(n Mod nPerDay)).ToArray()
    End Function

    <Fact>
    Public Sub HigherLowBuysAndLowerHighSells()
        ' Lookback 40, hump 0.5: on the rise the low of bar 117 is above that of bar 86 (confirmed at
        ' bar 121); on the fall the high of bar 102 is below that of bar 70 (confirmed at 105). The
        ' earlier ones fall before bar 100, where the system starts.
        Assert.Equal({"121 2024-05-01 Long"}, StartTests.RunOn("NSDalnoTia.CDevHLLHSystem", TrendWave(0.15), "1", "3", "0", "40", "0.5"))
        Assert.Equal({"105 2024-04-15 Short"}, StartTests.RunOn("NSDalnoTia.CDevHLLHSystem", TrendWave(-0.15), "1", "3", "0", "40", "0.5"))
        ' A lookback that the earlier pivot lies outside votes nothing
        Assert.Empty(StartTests.RunOn("NSDalnoTia.CDevHLLHSystem", TrendWave(0.15), "1", "3", "0", "30", "0.5"))
    End Sub

    <Fact>
    Public Sub SameDayHigherLowNeedsBothPivotsOnOneDay()
        Dim afClose() As Single = TrendWave(0.15)
        ' Minute bars of one day: the higher low of bar 121 counts; with the day changing at bar 100
        ' (between the lows of bars 86 and 117) it does not
        Assert.Equal({"121 2024-01-02 Long"}, RunBars("NSDalnoTia.CDevRTHLLHSystem", Minutes(130, 200), afClose, Nothing, Nothing, "1", "3", "0", "40", "0.5"))
        Assert.Empty(RunBars("NSDalnoTia.CDevRTHLLHSystem", Minutes(130, 100), afClose, Nothing, Nothing, "1", "3", "0", "40", "0.5"))
    End Sub

End Class
