Imports System.Globalization
Imports System.IO
Imports Xunit

' 011, 055 and 059, the trend-line-break ("TLB") libraries that share the root namespace ElbeLor:
' each system run from the start on Rallies, bars whose indicator's highs fall along a line that a
' rally breaks. A system trades the break where the line, from its first pivot to the break bar,
' runs from one side of the system's centre to the other and ends past its level (Long Below,
' Short Above). A signal prints as: bar, date, signal.
Public Class ElbeLorTests

    ' Twelve-bar swings (4 bars up, 8 down 0.9 a bar, each bar 0.5 beyond its open and close) whose
    ' rises fade from fFrom to fTo a bar over 110 bars, then 12 bars up 2.5 from bar 110. Mirrored,
    ' each price is 200 less it (high and low swapped): the highs' line turns into a line of rising
    ' lows that the fall breaks. The volume is fVolume (the start's run reads the 1000 after it as
    ' the open interest).
    Friend Shared Function Rallies(ByVal fFrom As Double, ByVal fTo As Double, Optional ByVal bMirror As Boolean = False, Optional ByVal fVolume As Double = 1000) As IEnumerable(Of String)
        Dim colBars As New List(Of String)
        Dim fClose As Double = 100
        For n As Integer = 0 To 121
            Dim fOpen As Double = fClose
            fClose += If(n >= 110, 2.5, If(n Mod 12 < 4, fFrom + (fTo - fFrom) * n / 110, -0.9))
            Dim afBar() As Double = {fOpen, Math.Max(fOpen, fClose) + 0.5, Math.Min(fOpen, fClose) - 0.5, fClose}
            If bMirror Then afBar = {200 - afBar(0), 200 - afBar(2), 200 - afBar(1), 200 - afBar(3)}
            colBars.Add(String.Format(CultureInfo.InvariantCulture, "{0:0.###},{1:0.###},{2:0.###},{3:0.###},{4}", afBar(0), afBar(1), afBar(2), afBar(3), fVolume))
        Next
        Return Daily(colBars.ToArray())
    End Function

    Private Shared Function RunTLB(ByVal sSystem As String, ByVal fFrom As Double, ByVal fTo As Double, ByVal bMirror As Boolean, ByVal sParams As String, Optional ByVal fVolume As Double = 1000) As String()
        Return RunOnBars("ElbeLor." & sSystem, Rallies(fFrom, fTo, bMirror, fVolume), sParams.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries))
    End Function

    <Fact>
    Public Sub EachLibraryIsListedWithItsOwnSystems()
        StartTests.FindPlugins()
        Dim oOut As New StringWriter
        Start.modStart.RunCommand({"list"}, oOut)
        Dim asLines() As String = oOut.ToString().Split(New String() {Environment.NewLine}, StringSplitOptions.None)
        For Each asLibrary() As String In {
                New String() {"TLBSystemsTwo.nsl.dll", "209 ""TLB Systems 2""", "CSystemBOPTLB", "LinearRegressionHistogramTrendlineSystem"},
                New String() {"TLBSystemsThree.nsl.dll", "229 ""TLB Systems 3""", "CSystemBEARTLB", "CSystemVACCTLB"},
                New String() {"TLBSystems.nsl.dll", "207 ""TLB Systems""", "CSystemCCITLB", "CSystemTSFTR"}}
            Dim asFile() As String = asLines.SkipWhile(Function(s) s <> asLibrary(0)).Skip(1).TakeWhile(Function(s) s.StartsWith(" ")).ToArray()
            Assert.Equal("  Library " & asLibrary(1) & " (ElbeLor.CSystemsLib)", asFile(0))
            Assert.Equal(1, asFile.Count(Function(s) s.StartsWith("  Library ")))
            Assert.Contains(asFile, Function(s) s.StartsWith("  System ElbeLor." & asLibrary(2) & " "))
            Assert.Contains(asFile, Function(s) s.StartsWith("  System ElbeLor." & asLibrary(3) & " "))
        Next
    End Sub

    ' 011, "TLB Systems 2", with their defaults (levels at the centre, 0; MFI: 50, its levels 0
    ' and 100). BOP: the line of its highs from 0.008 (bar 31) is -0.055 at bar 113, where BOP is
    ' 0.030; MACD histogram: from 0.27 (bar 40), the line is 0.004 at bar 111, still over zero (no
    ' trade), and -0.014 at bar 114, where the histogram is 1.4; MFI: from 50.8 (bar 28) to 49.9,
    ' the MFI 50.3; linear regression slope histogram: from 1.9 (bar 56) to -3.1, the histogram
    ' -2.7. Mirrored, BOP's rising lows from -0.008 to 0.055, broken at -0.030: a short
    <Theory>
    <InlineData("CSystemBOPTLB", 3.2, 0.5, False, "113 2024-04-23 Long")>
    <InlineData("CSystemMACDHTLB", 2.6, 0.5, False, "114 2024-04-24 Long")>
    <InlineData("CSystemMFITLB", 3.2, 0.5, False, "113 2024-04-23 Long")>
    <InlineData("LinearRegressionHistogramTrendlineSystem", 3.2, 0.5, False, "113 2024-04-23 Long")>
    <InlineData("CSystemBOPTLB", 3.2, 0.5, True, "113 2024-04-23 Short")>
    Public Sub TLBSystems2TradeTheBreak(ByVal sSystem As String, ByVal fFrom As Double, ByVal fTo As Double, ByVal bMirror As Boolean, ByVal sSignal As String)
        Assert.Equal({sSignal}, RunTLB(sSystem, fFrom, fTo, bMirror, ""))
    End Sub

    <Fact>
    Public Sub TLBSystems2TakeOnlyALineUnderLongBelow()
        ' BOP's line is -0.055 at its break (bar 113): under a Long Below of -0.05, not of -0.06;
        ' the line from bar 43 starts under zero (-0.001) and is never traded
        Assert.Equal({"113 2024-04-23 Long"}, RunTLB("CSystemBOPTLB", 3.2, 0.5, False, "20 7 2 0 -0.05"))
        Assert.Empty(RunTLB("CSystemBOPTLB", 3.2, 0.5, False, "20 7 2 0 -0.06"))
    End Sub

    ' 055, "TLB Systems 3", with their defaults. Bear Power: the line of its highs from 2.4 (bar 16)
    ' is -1.9 at bar 111, where it is -0.6; Bull Power: from 4.8 (bar 15) to -0.08, Bull Power 0.76;
    ' linear regression curve: from 97.3 (bar 29) to 77.2, the curve 77.8, the line falling 0.12
    ' ATR a bar; MA (Type 1, simple): from 103.4 (bar 32) to 97.0, the average 98.8; Volume
    ' Accumulation (8 bars, volume 1): from 0.04 (bar 19) to -0.43, the indicator 0.21. Mirrored,
    ' Bear Power is Bull Power turned over: its lows rise from -4.8 to 0.08, broken at -0.76
    <Theory>
    <InlineData("CSystemBEARTLB", 2.2, 0.5, False, "", "111 2024-04-21 Long")>
    <InlineData("CSystemBULLTLB", 2.2, 0.5, False, "", "110 2024-04-20 Long")>
    <InlineData("CSystemLNREGTLB", 1.2, 0.85, False, "", "113 2024-04-23 Long")>
    <InlineData("CSystemMATLB", 1.8, 1.0, False, "", "121 2024-05-01 Long")>
    <InlineData("CSystemVACCTLB", 1.0, 0.5, False, "8", "111 2024-04-21 Long")>
    <InlineData("CSystemBEARTLB", 2.2, 0.5, True, "", "110 2024-04-20 Short")>
    Public Sub TLBSystems3TradeTheBreak(ByVal sSystem As String, ByVal fFrom As Double, ByVal fTo As Double, ByVal bMirror As Boolean, ByVal sParams As String, ByVal sSignal As String)
        Assert.Equal({sSignal}, RunTLB(sSystem, fFrom, fTo, bMirror, sParams, If(sSystem = "CSystemVACCTLB", 1, 1000)))
    End Sub

    <Fact>
    Public Sub LinearRegressionTakesOnlyALineSteeperThanItsLevel()
        ' The lines from bars 29 and 41 fall 0.118 and 0.124 ATR a bar to their break at 113: a
        ' Long Below of -0.12 takes the steeper, -0.13 neither
        Assert.Equal({"113 2024-04-23 Long"}, RunTLB("CSystemLNREGTLB", 1.2, 0.85, False, "20 7 2 0 -0.12"))
        Assert.Empty(RunTLB("CSystemLNREGTLB", 1.2, 0.85, False, "20 7 2 0 -0.13"))
    End Sub

    <Fact>
    Public Sub MovingAverageTypeChoosesTheAverage()
        ' Type 0, exponential: the line of its highs from 103.4 (bar 30) is 97.7 at bar 119, where
        ' the quicker average is 99.7, two bars before the simple one's break
        Assert.Equal({"119 2024-04-29 Long"}, RunTLB("CSystemMATLB", 1.8, 1.0, False, "20 7 2 0 0 0"))
    End Sub

    <Fact>
    Public Sub VolumeAccumulationTakesOnlyALineUnderLongBelow()
        ' Its line is -0.43 at the break: not under -0.5
        Assert.Empty(RunTLB("CSystemVACCTLB", 1.0, 0.5, False, "8 7 3 0 -0.5", 1))
    End Sub

    ' 059, "TLB Systems", with their defaults but CCI (Long Below -5 for -80). CCI: the line of its
    ' highs from 14 (bar 15) is -11 at bar 111, where the CCI is 73; DPO: from 3.2 (bar 39) to -5.8,
    ' the DPO -4.7; MACD (of the highs): from 0.43 (bar 42) to -2.2, the MACD -2.0; Momentum, about
    ' 100: from 104.3 (bar 25) to 96.6, the momentum 98.3; Stochastics %K, about 50: from 53.4 (bar
    ' 16) to 34.2, %K 53.8; Ultimate Oscillator, about 50: from 58.8 (bar 39) to 48.2, the
    ' oscillator 55.9; Williams %R, about -50: from -38.4 (bar 15) to -59.3, %R -46.2. Mirrored,
    ' the momentum's lows rise from 95.5 to 103.3, broken at 101.5
    <Theory>
    <InlineData("CSystemCCITLB", 1.1, 0.85, False, "14 7 2 80 -5", "111 2024-04-21 Long")>
    <InlineData("CSystemDPOTLB", 2.2, 0.5, False, "", "110 2024-04-20 Long")>
    <InlineData("CSystemMACDTLB", 2.2, 0.5, False, "", "111 2024-04-21 Long")>
    <InlineData("CSystemMOMTLB", 2.2, 0.5, False, "", "110 2024-04-20 Long")>
    <InlineData("CSystemStochasticsTLB", 1.2, 0.7, False, "", "111 2024-04-21 Long")>
    <InlineData("CSystemULTOTLB", 2.2, 0.5, False, "", "111 2024-04-21 Long")>
    <InlineData("CSystemWILLRTLB", 1.2, 0.7, False, "", "110 2024-04-20 Long")>
    <InlineData("CSystemMOMTLB", 2.2, 0.5, True, "", "110 2024-04-20 Short")>
    Public Sub TLBSystemsTradeTheBreak(ByVal sSystem As String, ByVal fFrom As Double, ByVal fTo As Double, ByVal bMirror As Boolean, ByVal sParams As String, ByVal sSignal As String)
        Assert.Equal({sSignal}, RunTLB(sSystem, fFrom, fTo, bMirror, sParams))
    End Sub

    <Fact>
    Public Sub TLBSystemsTakeOnlyALineAcrossTheirCentre()
        ' The CCI's line is -11 at its break: not under the default Long Below, -80
        Assert.Empty(RunTLB("CSystemCCITLB", 1.1, 0.85, False, ""))
        ' Rises fading from 2.2 to 1.4: the momentum's line of highs falls from 105.2 to 101.5,
        ' staying over 100, so no level lets its break through
        Assert.Empty(RunTLB("CSystemMOMTLB", 2.2, 1.4, False, "14 7 2 -1000 1000"))
    End Sub

    ' 30-bar waves of 5 about a line that moves fDrift a bar: 150 daily bars
    Private Shared Function Waves(ByVal fDrift As Double) As IEnumerable(Of String)
        Dim colBars As New List(Of String)
        Dim fClose As Double = 100
        For n As Integer = 0 To 149
            Dim fOpen As Double = fClose
            fClose = 100 + 5 * Math.Sin(2 * Math.PI * n / 30) + fDrift * n
            colBars.Add(String.Format(CultureInfo.InvariantCulture, "{0:0.###},{1:0.###},{2:0.###},{3:0.###}", fOpen, Math.Max(fOpen, fClose) + 0.5, Math.Min(fOpen, fClose) - 0.5, fClose))
        Next
        Return Daily(colBars.ToArray())
    End Function

    <Fact>
    Public Sub TimeSeriesForecastReversalMarksLowerPeaksAndHigherValleys()
        ' Falling waves: the MACD of the forecast crosses under its signal line at bars 18 (out of
        ' the forecast's first bars), 70, 100 and 130, the forecast at 99.9, 96.9 and 93.9 from 70 on,
        ' and each cross is 30 bars from the last: at 100 and 130 under the higher of the two bars
        ' at the cross before (100.2, 97.2), shorts; at 70 over the 97.2 of bar 17. The valleys
        ' fall: no long
        Assert.Equal({"100 2024-04-10 Short", "130 2024-05-10 Short"}, RunOnBars("ElbeLor.CSystemTSFTR", Waves(-0.1)))
        ' Rising waves: the crosses over the signal line at 85, 115 and 145 find higher valleys
        Assert.Equal({"85 2024-03-26 Long", "115 2024-04-25 Long", "145 2024-05-25 Long"}, RunOnBars("ElbeLor.CSystemTSFTR", Waves(0.1)))
        ' More than 31 bars between reversals: the crosses 30 bars apart are too near
        Assert.Empty(RunOnBars("ElbeLor.CSystemTSFTR", Waves(-0.1), "14", "3", "6", "12", "31"))
    End Sub

End Class
