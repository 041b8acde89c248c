Imports Xunit

' 053_NSTrendBreak: the trend-break line and the reversal system on it, look back 2, on closes that
' rise by 2 to 110, fall to 101 and rise again (Open = Close, High = Close + 1, Low = Close - 1).
Public Class NSTrendBreakTests

    Private Shared ReadOnly mafCloses() As Single = {100, 102, 104, 106, 108, 110, 109, 107, 105, 103, 101, 103, 105, 107}

    <Fact>
    Public Sub LineFollowsTheLowestOpenAboveAndTheHighestOpenBelow()
        ' Seeded with the open of bar 1; while the closes are above the line it is the lowest open of
        ' the last 2 bars with a higher high (106 on bar 4: opens 108 and 106), once a close falls
        ' below it (107 < 108 on bar 7) the highest open of the last 2 bars with a lower low (109);
        ' an equal close (103 on bar 11) keeps it
        Dim asLines() As String = StartTests.RunOn("NSTrendBreak.CTBIndicator", mafCloses, "2")
        Assert.Equal("PlotPriceIndicator 1", asLines(0))
        Assert.Equal({"1 2024-01-02 102", "2 2024-01-03 104", "3 2024-01-04 106", "4 2024-01-05 106", "5 2024-01-06 108",
                      "6 2024-01-07 108", "7 2024-01-08 109", "8 2024-01-09 107", "9 2024-01-10 105", "10 2024-01-11 103",
                      "11 2024-01-12 103", "12 2024-01-13 103", "13 2024-01-14 105"}, asLines.Skip(2))
    End Sub

    <Fact>
    Public Sub SystemFlipsWhenTheCloseCrossesTheLine()
        ' 108 > 106 on bar 4, 107 < 109 on bar 7, 105 > 103 on bar 12 (closes equal to the line on bars 2 and 3 give nothing)
        Assert.Equal({"4 2024-01-05 Long", "7 2024-01-08 Short", "12 2024-01-13 Long"}, StartTests.RunOn("NSTrendBreak.CTBRSystem", mafCloses, "2"))
        ' A look back as long as the bars: no signal
        Assert.Empty(StartTests.RunOn("NSTrendBreak.CTBRSystem", mafCloses, "14"))
    End Sub

End Class
