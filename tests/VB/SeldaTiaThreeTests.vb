Imports System.IO
Imports Xunit

' 092_SeldaTiaThree: support and resistance lines, trendlines, and the "3" patterns (090's patterns
' as CPRM3 patterns), each from the start on bars made to hold it (SeldaTiaTests' bars).
Public Class SeldaTiaThreeTests

    ' Support near 100: touched at bars 20 and 40 and turned up from, then touched at 60 and broken
    Private Const SUPPORT As String = "0:108,20:100,30:104,40:100,50:104,60:100.2,66:97,68:96.5"
    Private Const SUPPORT_REVERSAL As String = "20 2024-01-29 42 2024-02-28 SR-2-1 TermMedium Long PatternFormed"
    Private Const SUPPORT_BREAK As String = "20 2024-01-29 62 2024-03-27 SB-4-2 TermMedium Short PatternFormed"
    Private Const RESISTANCE_REVERSAL As String = "30 2024-02-12 52 2024-03-13 RR-2-1 TermMedium Short PatternFormed"

    <Fact>
    Public Sub SupportIsTurnedFromThenBrokenAndTheHighBetweenIsResistance()
        Assert.Equal({SUPPORT_REVERSAL, SUPPORT_BREAK, RESISTANCE_REVERSAL}, RunOnBars("SeldaTiaThree.CPatternSupportResistance3", SeldaTiaTests.Wave(SUPPORT)))
    End Sub

    <Fact>
    Public Sub FindReversalsKeepsReversalsOnlyOrBreaksOnly()
        ' 2 stops at a bounce: reversals only; 0 stops at a break: breaks only
        Assert.Equal({SUPPORT_REVERSAL, RESISTANCE_REVERSAL}, RunOnBars("SeldaTiaThree.CPatternSupportResistance3", SeldaTiaTests.Wave(SUPPORT), "7", "3", "2"))
        Assert.Equal({SUPPORT_BREAK}, RunOnBars("SeldaTiaThree.CPatternSupportResistance3", SeldaTiaTests.Wave(SUPPORT), "7", "3", "0"))
    End Sub

    ' Lows rising through 100, 102 and 104 at bars 10, 30 and 50, then a fall through that line from bar 65
    Private Const TRENDLINE As String = "0:110,10:100,20:106,30:102,40:108,50:104,60:110,65:107,70:101,75:100"

    <Fact>
    Public Sub ARisingTrendlineBrokenDownIsAShortBreakThatEndsTheLine()
        ' The line as it stood before the break bar, expired, and the break confirmed the bar after
        Assert.Equal({"11 2024-01-16 66 2024-04-02 EXP-P4-4 TermLong None PatternExpired", "11 2024-01-16 67 2024-04-03 TLB-P4-4 TermLong Short PatternFormed"},
                     RunOnBars("SeldaTiaThree.CPatternTrendlines3", SeldaTiaTests.Wave(TRENDLINE)))
        ' Reversals only: no break
        Assert.Empty(RunOnBars("SeldaTiaThree.CPatternTrendlines3", SeldaTiaTests.Wave(TRENDLINE), "7", "3", "2"))
    End Sub

    Private Shared Function Bars(ByVal sName As String) As IEnumerable(Of String)
        Select Case sName
            Case "gap" : Return SeldaTiaTests.GapBars(True, "102.4,102.9,102.3,102.8")
            Case "volume" : Return SeldaTiaTests.AfterTrend(True, 95, 0.3, "100,100.4,99.9,100.3,1500", "100.3,100.7,100.2,100.6,4000", "100.6,100.8,100.5,100.7", "100.7,101,100.6,100.9", "100.9,101,100.7,100.8")
            Case "fibonacci" : Return SeldaTiaTests.Wave("0:100,5:103,10:101,15:110,35:100,45:105,46:104.8,49:106")
            Case Else : Return SeldaTiaTests.Wave(SeldaTiaTests.FLAG)
        End Select
    End Function

    <Theory>
    <InlineData("Gap", "gap")>
    <InlineData("Volume", "volume")>
    <InlineData("Fibonacci", "fibonacci")>
    <InlineData("Consolidations", "flag")>
    Public Sub AThreePatternFindsWhatItsOriginalFinds(ByVal sPattern As String, ByVal sBars As String)
        Dim asFound() As String = RunOnBars("SeldaTiaThree.CPattern" & sPattern & "3", Bars(sBars))
        Assert.NotEmpty(asFound)
        Assert.Equal(RunOnBars("SeldaTia.CPattern" & sPattern, Bars(sBars)), asFound)
    End Sub

    <Fact>
    Public Sub CandleThreeCodesCarryTheDirectionInThePatternCode()
        ' The hammer: HL1 with the candle classes after it in 090's code, HL with L1 before them here
        Assert.Equal({"20 2024-01-29 20 2024-01-29 HL-L111-128 TermMedium Long PatternFormed"}, RunOnBars("SeldaTiaThree.CPatternCandle3", SeldaTiaTests.CandleBars("hammer")))
    End Sub

    <Fact>
    Public Sub ThreePatternResultsAreFlaggedCPRM3()
        ' As the pattern engine asks for them, FindPatterns over all the bars
        StartTests.FindPlugins()
        Dim sFile As String = Path.Combine(Path.GetTempPath(), "P" & Guid.NewGuid().ToString("N") & ".csv")
        File.WriteAllLines(sFile, Bars("gap").Select(Function(s) s & ",1000"))
        Dim oDP As CallaRo.CDP = New Start.CBarFileDPMgr(Path.GetTempPath()).LoadBarFile(sFile)
        File.Delete(sFile)
        For Each sClass As String In {"SeldaTia.CPatternGap", "SeldaTiaThree.CPatternGap3"}
            Dim oPattern As CallaRo.CPatternBase = CType(Start.modStart.CreateObject(sClass), CallaRo.CPatternBase)
            Dim atResults() As CallaRo.CPatternBase.TypePatternResult = oPattern.FindPatterns(oDP, New GartaRa.CIndicatorLib, Nothing, 0, oDP.NumRec - 1)
            Assert.Equal("Breakaway Gap", Assert.Single(atResults).sDescription)
            Assert.Equal(sClass.EndsWith("3"), atResults(0).bCPRM3)
            Assert.Equal(sClass.EndsWith("3"), oPattern.CPRM3)
        Next
    End Sub

End Class
