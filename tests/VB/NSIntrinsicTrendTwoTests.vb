Imports Xunit

' 072_NSIntrinsicTrendTwo: IT-BP, against the channel (a least-squares line on the typical price
' from the last swing point, bands at 2 RMS residuals) once the swing is more than Warmup bars back.
Public Class NSIntrinsicTrendTwoTests

    ' Down 2 a bar to a low at bar 5 (confirmed on bar 6), then up 1 a bar by 0.3 either side; bar
    ' 20 drops 6 under the line. Bars 0.1 either side of the close.
    Private Shared Function Bars(ByVal bUp As Boolean) As Single(,)
        Dim afBars(26, 3) As Single
        For n As Integer = 0 To 26
            Dim fClose As Single = If(n <= 5, 110 - 2 * n, 100 + (n - 5) + If((n - 5) Mod 2 = 1, 0.3F, -0.3F))
            If n = 20 Then fClose -= 6
            If Not bUp Then fClose = 220 - fClose
            afBars(n, 0) = fClose
            afBars(n, 1) = fClose + 0.1F
            afBars(n, 2) = fClose - 0.1F
            afBars(n, 3) = fClose
        Next
        Return afBars
    End Function

    <Fact>
    Public Sub BandPierceSignalsAgainstTheChannelAfterTheWarmup()
        ' Sense 5, bandwidth 2, warmup 10: bar 20 (15 bars after the swing low) breaks below the
        ' lower band of the rising channel: Short (crosses down)
        Assert.Equal({"20 2024-01-21 Short"}, NSZ3Tests.RunBars("NSIntrinsicTrendTwo.CIntrinsicTrendSysBandPierce", Bars(True), "5", "2", "10"))
        ' Upside down: the high breaks above the upper band of the falling channel: Long (crosses up)
        Assert.Equal({"20 2024-01-21 Long"}, NSZ3Tests.RunBars("NSIntrinsicTrendTwo.CIntrinsicTrendSysBandPierce", Bars(False), "5", "2", "10"))
        ' Warmup 15: bar 20 is not more than 15 bars after the swing
        Assert.Empty(NSZ3Tests.RunBars("NSIntrinsicTrendTwo.CIntrinsicTrendSysBandPierce", Bars(True), "5", "2", "15"))
    End Sub

End Class
