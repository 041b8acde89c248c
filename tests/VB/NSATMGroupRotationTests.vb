Imports Xunit

' 063_NSATMGroupRotation: GR-1 (RSI(3) at 5 or below: Long, at 95 or above: Short), GR-2 (three
' bars of Bollinger %b under 0.2 with trend intensity over 80: Long, the mirror: Short) and GR-3
' (Ultimate Oscillator(2, 4, 6) at 16 or below: Long, at 90 or above: Short).
Public Class NSATMGroupRotationTests

    ' Down 1 a bar to 97 on bar 3, then up 1 a bar to 105
    Friend Shared ReadOnly mafDownUp() As Single = {100, 99, 98, 97, 98, 99, 100, 101, 102, 103, 104, 105}

    <Fact>
    Public Sub RSIRotationSystemFromTheRSIsFirstValue()
        ' RSI(3): 0 on bar 3 (its first value; bar 2 has none), then 33.3, 55.6, 70.4, 80.2, 86.8,
        ' 91.2, 94.1 and 96.1 on bar 11
        Assert.Equal({"3 2024-01-04 Long", "11 2024-01-12 Short"}, StartTests.RunOn("NSATMGroupRotation.CSystemRSIX", mafDownUp))
    End Sub

    <Fact>
    Public Sub BollingerTrendSystemFromTheTrendIntensitysFirstValue()
        ' Up 0.5 a bar for 96 bars (%b 0.91 while the trend intensity, worked out from bar 90, is 0
        ' before it), then a dip: %b 0.24, 0.18, 0.14, 0.18 on bars 96 to 99 with the index at 100
        Dim afRise() As Single = Enumerable.Range(0, 96).Select(Function(n) 100 + 0.5F * n).Concat({140, 139.5F, 139, 139.5F, 150}).ToArray()
        Assert.Equal({"99 2024-04-09 Long"}, StartTests.RunOn("NSATMGroupRotation.BollingerTrendRotationSystem", afRise))
        ' The mirror: down 0.5 a bar, a spike of %b over 0.8 on bars 97 to 99 with the index at 0
        Dim afFall() As Single = afRise.Select(Function(f) 300 - f).ToArray()
        Assert.Equal({"99 2024-04-09 Short"}, StartTests.RunOn("NSATMGroupRotation.BollingerTrendRotationSystem", afFall))
        ' Fewer than 91 bars: no trend intensity, no signal
        Assert.Empty(StartTests.RunOn("NSATMGroupRotation.BollingerTrendRotationSystem", afRise.Take(90).ToArray()))
    End Sub

    <Fact>
    Public Sub UltimateOscillatorSystemAtItsLevels()
        ' Up 1 a bar closing at the high (buying pressure = true range: 100) to bar 7, then down 1
        ' a bar closing at the low: 61.9, 23.8, 14.3 (bar 10), 4.8, 2.4, 0 (bars 13 to 15)
        Dim afBars(15, 3) As Single
        For n As Integer = 0 To 15
            Dim fClose As Single = If(n <= 7, 100 + n, 107 - (n - 7))
            afBars(n, 0) = fClose
            afBars(n, 1) = If(n <= 7, fClose, fClose + 2)
            afBars(n, 2) = If(n <= 7, fClose - 2, fClose)
            afBars(n, 3) = fClose
        Next
        ' From bar 5, the oscillator's first value (0 before it)
        Assert.Equal({"5 2024-01-06 Short", "6 2024-01-07 Short", "7 2024-01-08 Short", "10 2024-01-11 Long", "11 2024-01-12 Long",
                      "12 2024-01-13 Long", "13 2024-01-14 Long", "14 2024-01-15 Long", "15 2024-01-16 Long"}, NSZ3Tests.RunBars("NSATMGroupRotation.CSystemULTX", afBars))
    End Sub

End Class
