Imports Xunit

' 060_SeldaTiaystemsFive: the "CPS5" pattern systems (a pattern code, 0 all; for some the term
' switches; a strength) and the "CPS3" ones (the pattern's parameters and a strength), each from the
' start on bars made to hold its pattern (as SeldaTiaystemsSevenTests). A signal prints as: bar, date,
' signal. The engine (089) knows no hits for these patterns, so each is of strength 1.
Public Class SeldaTiaystemsFiveTests

    Private Const DOUBLE_TOP As String = "0:90,15:100,25:94,35:100.2,45:93,50:92"
    Private Const HEAD_SHOULDERS As String = "0:90,10:97,20:94,30:102,40:94.3,50:97.2,70:90"
    Private Const SCALLOP As String = "0:100,10:106,25:101,40:110,48:107,55:113"
    Private Const RANGE As String = "0:100,3:101,6:99.5,9:101,12:99.5,15:101,18:99.6,21:101,24:99.5,27:104"

    <Theory>
    <InlineData("CSystemPATDM3", DOUBLE_TOP, "44 2024-03-01 Short")>
    <InlineData("CSystemPATTBM3", DOUBLE_TOP, "44 2024-03-01 Short")>
    <InlineData("CSystemPATTBM5", DOUBLE_TOP, "44 2024-03-01 Short")>
    <InlineData("CSystemPATHNS3", HEAD_SHOULDERS, "59 2024-03-22 Short")>
    <InlineData("CSystemPATHNS5", HEAD_SHOULDERS, "59 2024-03-22 Short")>
    <InlineData("CSystemPATSCL3", SCALLOP, "52 2024-03-13 Long")>
    <InlineData("CSystemPATSCL5", SCALLOP, "52 2024-03-13 Long")>
    <InlineData("CSystemPATRNG3", RANGE, "26 2024-02-06 Long")>
    <InlineData("CSystemPATRNG5", RANGE, "26 2024-02-06 Long")>
    <InlineData("CSystemPATFIB5", SeldaTiaystemsSevenTests.FIBONACCI, "46 2024-03-05 Short")>
    <InlineData("CSystemPATSAU5", SeldaTiaystemsSevenTests.SAUCER, "95 2024-05-13 Long")>
    <InlineData("CSystemPATTDL5", SeldaTiaystemsSevenTests.TRENDLINE, "67 2024-04-03 Short")>
    Public Sub EachSystemSignalsWhereItsPatternIsConfirmedInItsDirection(ByVal sClass As String, ByVal sTurns As String, ByVal sSignal As String)
        Assert.Equal({sSignal}, RunOnBars("SeldaTiaystemsFive." & sClass, SeldaTiaTests.Wave(sTurns)))
    End Sub

    <Fact>
    Public Sub TheGapVolumeAndSupportSystemsSignalAtTheBarsThatConfirmTheirPatterns()
        Assert.Equal({"96 2024-05-14 Long"}, RunOnBars("SeldaTiaystemsFive.CSystemPATGAP5", SeldaTiaTests.GapBars(True, "102.4,102.9,102.3,102.8")))
        Assert.Equal({"98 2024-05-16 Long"}, RunOnBars("SeldaTiaystemsFive.CSystemPATVOL5", SeldaTiaystemsSevenTests.VolumeBars()))
        Assert.Equal({"42 2024-02-28 Long", "62 2024-03-27 Short", "52 2024-03-13 Short"}, RunOnBars("SeldaTiaystemsFive.CSystemPATSAR5", SeldaTiaTests.Wave(SeldaTiaystemsSevenTests.SUPPORT)))
    End Sub

    <Fact>
    Public Sub ThePatternParameterKeepsOnlyThePatternOfThatCode()
        ' The top's codes are DT, DB, TT, TB: 1 keeps double tops, 2 double bottoms
        Assert.Equal({"44 2024-03-01 Short"}, RunOnBars("SeldaTiaystemsFive.CSystemPATTBM5", SeldaTiaTests.Wave(DOUBLE_TOP), "1"))
        Assert.Empty(RunOnBars("SeldaTiaystemsFive.CSystemPATTBM5", SeldaTiaTests.Wave(DOUBLE_TOP), "2"))
    End Sub

    <Fact>
    Public Sub TheTermSwitchesKeepThePatternsOfTheTermsSwitchedOn()
        ' The support reversals are 22 bars long (medium term, 17 to 32), the break 42 (long, 33 on)
        Dim asSupport() As String = SeldaTiaTests.Wave(SeldaTiaystemsSevenTests.SUPPORT).ToArray()
        Assert.Equal({"42 2024-02-28 Long", "52 2024-03-13 Short"}, RunOnBars("SeldaTiaystemsFive.CSystemPATSAR5", asSupport, "0", "0", "1", "0"))
        Assert.Equal({"62 2024-03-27 Short"}, RunOnBars("SeldaTiaystemsFive.CSystemPATSAR5", asSupport, "0", "0", "0", "1"))
        Assert.Empty(RunOnBars("SeldaTiaystemsFive.CSystemPATSAR5", asSupport, "0", "1", "0", "0"))
        ' The retracement is 31 bars long: medium
        Dim asFibonacci() As String = SeldaTiaTests.Wave(SeldaTiaystemsSevenTests.FIBONACCI).ToArray()
        Assert.Equal({"46 2024-03-05 Short"}, RunOnBars("SeldaTiaystemsFive.CSystemPATFIB5", asFibonacci, "0", "0", "1", "0"))
        Assert.Empty(RunOnBars("SeldaTiaystemsFive.CSystemPATFIB5", asFibonacci, "0", "1", "0", "1"))
    End Sub

    <Fact>
    Public Sub StrengthAboveThePatternsKeepsNoneAndTheThreeSystemsHandTheirParametersOn()
        Dim asTop() As String = SeldaTiaTests.Wave(DOUBLE_TOP).ToArray()
        Assert.Empty(RunOnBars("SeldaTiaystemsFive.CSystemPATSAR5", SeldaTiaTests.Wave(SeldaTiaystemsSevenTests.SUPPORT), "0", "1", "1", "1", "2"))
        Assert.Empty(RunOnBars("SeldaTiaystemsFive.CSystemPATTBM5", asTop, "0", "2"))
        Assert.Empty(RunOnBars("SeldaTiaystemsFive.CSystemPATTBM3", asTop, "0", "2", "3", "2", "1", "14", "0", "1", "2"))
        ' Confirm Bars 3 (the top's eighth parameter): the break is confirmed two bars later
        Assert.Equal({"46 2024-03-05 Short"}, RunOnBars("SeldaTiaystemsFive.CSystemPATDM3", asTop, "0", "2", "3", "2", "1", "14", "0", "3"))
    End Sub

End Class
