Imports Xunit

' 057_SeldaTiaystemsSeven: the "CPS7" pattern systems, each from the start on bars made to hold its
' pattern (TorveRoTests' shapes, SeldaTiaTests' and SeldaTiaThreeTests' bars). A signal prints as:
' bar, date, signal, at the bar where the pattern ends (confirms its break), in its direction. The
' engine (089) knows no hits for these patterns, so each is of strength 1.
Public Class SeldaTiaystemsSevenTests

    Friend Const SAUCER As String = "0:140,20:120,40:140,60:100,64:104,68:97,72:101,76:96,80:100,84:98,88:102,92:101,96:105,104:112"
    Friend Const FIBONACCI As String = "0:100,5:103,10:101,15:110,35:100,45:105,46:104.8,49:106"
    ' Support at 100 turned from at bars 20 and 40 and broken after 60; resistance at 104 between
    Friend Const SUPPORT As String = "0:108,20:100,30:104,40:100,50:104,60:100.2,66:97,68:96.5"
    ' Lows rising through 100, 102 and 104 (bars 10, 30, 50), then a fall through that line
    Friend Const TRENDLINE As String = "0:110,10:100,20:106,30:102,40:108,50:104,60:110,65:107,70:101,75:100"

    Friend Shared Function VolumeBars() As IEnumerable(Of String)
        Return SeldaTiaTests.AfterTrend(True, 95, 0.3, "100,100.4,99.9,100.3,1500", "100.3,100.7,100.2,100.6,4000", "100.6,100.8,100.5,100.7", "100.7,101,100.6,100.9", "100.9,101,100.7,100.8")
    End Function

    <Theory>
    <InlineData("CSystemPATTBM7", "0:90,15:100,25:94,35:100.2,45:93,50:92", "44 2024-03-01 Short")>
    <InlineData("CSystemPATTBM7", "0:110,15:100,25:106,35:99.8,45:107,50:108", "44 2024-03-01 Long")>
    <InlineData("CSystemPATHNS7", "0:90,10:97,20:94,30:102,40:94.3,50:97.2,70:90", "59 2024-03-22 Short")>
    <InlineData("CSystemPATSCL7", "0:100,10:106,25:101,40:110,48:107,55:113", "52 2024-03-13 Long")>
    <InlineData("CSystemPATRNG7", "0:100,3:101,6:99.5,9:101,12:99.5,15:101,18:99.6,21:101,24:99.5,27:104", "26 2024-02-06 Long")>
    <InlineData("CSystemPATFIB7", FIBONACCI, "46 2024-03-05 Short")>
    <InlineData("CSystemPATSAU7", SAUCER, "95 2024-05-13 Long")>
    Public Sub EachSystemSignalsWhereItsPatternIsConfirmedInItsDirection(ByVal sClass As String, ByVal sTurns As String, ByVal sSignal As String)
        Assert.Equal({sSignal}, RunOnBars("SeldaTiaystemsSeven." & sClass, SeldaTiaTests.Wave(sTurns)))
    End Sub

    <Fact>
    Public Sub TheGapAndVolumeSystemsSignalAtTheBarThatConfirmsTheirPattern()
        Assert.Equal({"96 2024-05-14 Long"}, RunOnBars("SeldaTiaystemsSeven.CSystemPATGAP7", SeldaTiaTests.GapBars(True, "102.4,102.9,102.3,102.8")))
        Assert.Equal({"98 2024-05-16 Long"}, RunOnBars("SeldaTiaystemsSeven.CSystemPATVOL7", VolumeBars()))
    End Sub

    <Fact>
    Public Sub TheSupportAndTrendlineSystemsKeepPatternsOfTheirMinAndMaxLength()
        ' The support reversal (bars 20 to 42), its break (20 to 62) and the resistance reversal (30 to 52)
        Dim asSupport() As String = SeldaTiaTests.Wave(SUPPORT).ToArray()
        Assert.Equal({"42 2024-02-28 Long", "62 2024-03-27 Short", "52 2024-03-13 Short"}, RunOnBars("SeldaTiaystemsSeven.CSystemPATSAR7", asSupport))
        ' Min Length (the system's fourth parameter) 30: the reversals of 22 bars give none
        Assert.Equal({"62 2024-03-27 Short"}, RunOnBars("SeldaTiaystemsSeven.CSystemPATSAR7", asSupport, "3", "1", "0.9", "30"))
        ' The line broken at bar 67 runs from bar 11: 56 bars, under the default Min Length of 70
        Dim asLine() As String = SeldaTiaTests.Wave(TRENDLINE).ToArray()
        Assert.Empty(RunOnBars("SeldaTiaystemsSeven.CSystemPATTDL7", asLine))
        Assert.Equal({"67 2024-04-03 Short"}, RunOnBars("SeldaTiaystemsSeven.CSystemPATTDL7", asLine, "3", "1", "3", "10"))
    End Sub

    <Fact>
    Public Sub TheSystemsHandTheirParametersToThePatternAndTakeStrengthLast()
        Dim asGap() As String = SeldaTiaTests.GapBars(True, "102.4,102.9,102.3,102.8").ToArray()
        ' The gap's Type (the system's ninth parameter) 2, measured gaps only: the breakaway goes
        Assert.Empty(RunOnBars("SeldaTiaystemsSeven.CSystemPATGAP7", asGap, "3", "5", "10", "1", "1", "90", "0.2", "3", "2"))
        ' Strength 2, the last parameter after the pattern's eleven (nine for volume), asks for more
        ' than the pattern's strength
        Assert.Empty(RunOnBars("SeldaTiaystemsSeven.CSystemPATGAP7", asGap, "3", "5", "10", "1", "1", "90", "0.2", "3", "0", "1", "10", "2"))
        Assert.Empty(RunOnBars("SeldaTiaystemsSeven.CSystemPATVOL7", VolumeBars(), "5", "5", "1", "90", "1", "3", "0", "2.5", "20", "2"))
        ' Confirm Bars 3 (the top's eighth parameter): the break is confirmed two bars later
        Assert.Equal({"46 2024-03-05 Short"}, RunOnBars("SeldaTiaystemsSeven.CSystemPATTBM7", SeldaTiaTests.Wave("0:90,15:100,25:94,35:100.2,45:93,50:92"), "0", "2", "3", "2", "1", "14", "0", "3"))
    End Sub

End Class
