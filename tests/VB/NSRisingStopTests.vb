Imports CallaRo
Imports Xunit

' 070_NSRisingStop: a stop Level ATRs from the entry close that moves Step Size ATRs a bar towards
' the price, hit when the bar's low (a short's high) passes the level of the bar before.
Public Class NSRisingStopTests

    <Fact>
    Public Sub StopRisesAFractionOfAnATRABarUntilHit()
        ' Flat at 100 (true range 2): a long taken at bar 2 starts at 98 and rises 0.5 a bar; the
        ' low of 99 passes the 99.5 of bar 5 on bar 6
        Dim afFlat() As Single = Enumerable.Repeat(100.0F, 10).ToArray()
        Dim tLong As INorriVo.TypeExitInfo = NSSwing13Tests.ExitOf("NSRisingStop.CRisingStop", afFlat, True, 2, 1, 0.25, 3)
        Assert.True(tLong.bActive)
        Assert.Equal(6, tLong.nExitBar)
        Assert.Equal(enuStops.enuStopUserDefined, tLong.nSigExit)
        ' A short: 102 falling 0.5 a bar, the high of 101 passes 100.5 on bar 6
        Assert.Equal(6, NSSwing13Tests.ExitOf("NSRisingStop.CRisingStop", afFlat, False, 2, 1, 0.25, 3).nExitBar)
        ' No ATR periods: the stop stays out
        Assert.False(NSSwing13Tests.ExitOf("NSRisingStop.CRisingStop", afFlat, True, 2, 1, 0.25, 0).bActive)
    End Sub

End Class
