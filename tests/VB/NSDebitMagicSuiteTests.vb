Imports Xunit

' 046_NSDebitMagicSuite: DM-1 (8-bar RSI at or below 20 / at or above 90), DM-2 (close crossing
' out of the classic Keltner channel), DM-3 (Ultimate Oscillator 2/4/9 at or below 20 / at or above 90).
Public Class NSDebitMagicSuiteTests

    <Fact>
    Public Sub DM1SellsOnAnRSIOf90AndBuysOnOneOf20()
        ' Nine rises of 1 (RSI 100 from bar 8, its first value), then falls of 1: the Wilder
        ' averages bring the RSI to 20 or below after 13 falls (bar 22)
        Dim afClose() As Single = NSDalnoTiaTests.Closes(25, Function(n) If(n <= 9, 100 + n, 118 - n))
        Assert.Equal({"8 2024-01-09 Short", "9 2024-01-10 Short", "22 2024-01-23 Long", "23 2024-01-24 Long", "24 2024-01-25 Long"},
                     StartTests.RunOn("NSDebitMagicSuite.CSystemDM1", afClose))
    End Sub

    <Fact>
    Public Sub DM2BuysBelowTheLowerBandAndSellsAboveTheUpper()
        ' Flat at 100 (band 100 -+ 2.5 x 2), a drop to 90 on bar 16 and a jump to 110 on bar 31
        Dim afClose() As Single = NSDalnoTiaTests.Closes(32, Function(n) If(n = 16, 90, If(n = 31, 110, 100)))
        Assert.Equal({"16 2024-01-17 Long", "31 2024-02-01 Short"}, StartTests.RunOn("NSDebitMagicSuite.CSystemDM2", afClose))
    End Sub

    <Fact>
    Public Sub DM3SellsOnAnOscillatorOf90AndBuysOnOneOf20()
        ' Rises of 10 a bar (buying pressure 10 of a true range 11) put the oscillator at about 91
        ' from bar 8; falls of 10 (pressure 1 of 11) bring it to 20 or below from bar 15
        Dim afClose() As Single = NSDalnoTiaTests.Closes(23, Function(n) If(n <= 11, 100 + 10 * n, 320 - 10 * n))
        Dim asOut() As String = StartTests.RunOn("NSDebitMagicSuite.CSystemDM3", afClose)
        Assert.Equal(Enumerable.Range(8, 4).Select(Function(n) n & " Short").Concat(Enumerable.Range(15, 8).Select(Function(n) n & " Long")),
                     asOut.Select(Function(s) s.Split(" "c)(0) & " " & s.Split(" "c)(2)))
    End Sub

End Class
