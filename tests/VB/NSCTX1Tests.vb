Imports System.IO
Imports CallaRo
Imports Xunit

' 061_NSCTX1: the CTX-1 system and its exit stop, on bars that the tests make (each bar opens at
' the close before it, High and Low 0.3 beyond the body).
Public Class NSCTX1Tests

    ' Bars from the closes, each opening at the close before it
    Private Shared Function Bars(ByVal afCloses() As Single) As Single(,)
        Dim afBars(afCloses.Length - 1, 3) As Single
        For n As Integer = 0 To afCloses.Length - 1
            Dim fOpen As Single = If(n = 0, afCloses(0), afCloses(n - 1))
            afBars(n, 0) = fOpen
            afBars(n, 1) = Math.Max(fOpen, afCloses(n)) + 0.3F
            afBars(n, 2) = Math.Min(fOpen, afCloses(n)) - 0.3F
            afBars(n, 3) = afCloses(n)
        Next
        Return afBars
    End Function

    <Fact>
    Public Sub SystemBuysTheTurnOfAPullbackInAStrongTrend()
        ' Up 0.5 a bar to 155 on bar 109, down 6 and 2 (CCI(11) from 122 to -76 and -200), up 1 on
        ' bar 112 (CCI -155, turning up below -100), then up 0.5 a bar
        Dim afCloses(119) As Single
        For n As Integer = 0 To 119
            afCloses(n) = 100.5F + 0.5F * n - If(n >= 110, 6.5F, 0) - If(n >= 111, 2.5F, 0) + If(n >= 112, 0.5F, 0)
        Next
        Dim afBars(,) As Single = Bars(afCloses)
        ' On bar 112 the close must lie a quarter of the 2-bar ATR below the high
        afBars(112, 1) = 150
        ' Its low is far below the 5-bar high (155.3) less the 14-bar ATR, the closes of the last 30
        ' bars lie above their 60-bar average (trend intensity 100), and no bar gaps past the ATR
        Assert.Equal({"112 2024-04-22 Long"}, NSZ3Tests.RunBars("NSCTX1.CSystemCTX1", afBars))
        ' With the close at the high the filter holds the entry back
        afBars(112, 1) = 148.3F
        Assert.Empty(NSZ3Tests.RunBars("NSCTX1.CSystemCTX1", afBars))
    End Sub

    ' The start creates the stop; the platform asks it for the exit of a position taken at bar 2
    ' (the start's run shows stop levels, and this stop gives an exit bar, not a level)
    Private Shared Function ExitOf(ByVal bLong As Boolean, ByVal afCloses() As Single) As INorriVo.TypeExitInfo
        Dim sFile As String = NSZ3Tests.WriteBars(Bars(afCloses))
        Dim oDP As CDP = New Start.CBarFileDPMgr(Path.GetDirectoryName(sFile)).LoadBarFile(sFile)
        File.Delete(sFile)
        Dim oStop As CStopBase = CType(Start.modStart.CreateObject("NSCTX1.CStopCTX1"), CStopBase)
        Dim tExit As New INorriVo.TypeExitInfo With {.nExitBar = oDP.NumRec - 1}
        oStop.CalculateExit(bLong, oDP, New GartaRa.CIndicatorLib, 2, oDP.Close(2), False, Nothing, Nothing, tExit)
        Return tExit
    End Function

    <Fact>
    Public Sub StopExitsWhenTheTwoBarRSIReachesAnExtreme()
        ' RSI(2): 0, 0, 50, 75, 87.5 on bars 2 to 6 (the bars are dated 2024, outside today's session)
        Dim afCloses() As Single = {100, 99, 98, 97, 98, 99, 100}
        Dim tLong As INorriVo.TypeExitInfo = ExitOf(True, afCloses)
        ' A long exits on the first bar above 70, a short on the first below 30
        Assert.Equal({5, 2}, {tLong.nExitBar, ExitOf(False, afCloses).nExitBar})
        Assert.Equal(enuStops.CTX1, tLong.nSigExit)
        Assert.True(tLong.bActive)
        ' No extreme after the entry: active, the exit bar left as it was
        Dim tNone As INorriVo.TypeExitInfo = ExitOf(True, {100, 99, 98, 99, 98, 99, 98})
        Assert.Equal(6, tNone.nExitBar)
        Assert.True(tNone.bActive)
    End Sub

End Class
