Imports System.Globalization
Imports System.IO
Imports Xunit

' 091_TorveRo: the chart patterns (tops and bottoms, head and shoulders, cup and handle, channels,
' scallops, ranges), each from the start on weekday bars made to hold it (SeldaTiaTests.Wave: closes
' in straight lines between the turns "bar:close"), and on the same bars turned upside down.
Public Class TorveRoTests

    ' Tops at 100 and 100.2 (bars 15, 35) over a low of 94 (bar 25), then a fall through it
    Private Const DOUBLE_TOP As String = "0:90,15:100,25:94,35:100.2,45:93,50:92"
    ' Shoulders at 97 and 97.2 (bars 10, 50), the head at 102, lows of 94 and 94.3 between, then a fall
    Private Const HEAD_SHOULDERS As String = "0:90,10:97,20:94,30:102,40:94.3,50:97.2,70:90"
    ' Rims at 110 and 110.2 (bars 5, 45), the bottom at 96, a handle down to 106, then a rise above the rims
    Private Const CUP_HANDLE As String = "0:95,5:110,25:96,45:110.2,52:106,60:113"
    ' A dip from 106 (bar 10) to 101 and a rise to a lip at 110 (bar 40), a dip to 107 and a rise above the lip
    Private Const SCALLOP As String = "0:100,10:106,25:101,40:110,48:107,55:113"
    ' Closes between 99.5 and 101 to bar 24, then a rise out of the band
    Private Const RANGE As String = "0:100,3:101,6:99.5,9:101,12:99.5,15:101,18:99.6,21:101,24:99.5,27:104"

    ' The turns upside down: each close c becomes 200 - c
    Private Shared Function Mirror(ByVal sTurns As String) As String
        Return String.Join(",", sTurns.Split(","c).Select(Function(s) s.Split(":"c)(0) & ":" & (200 - Double.Parse(s.Split(":"c)(1), CultureInfo.InvariantCulture)).ToString(CultureInfo.InvariantCulture)))
    End Function

    Private Shared Function Run(ByVal sClass As String, ByVal sTurns As String, ByVal ParamArray asParams() As String) As String()
        Return RunOnBars("TorveRo." & sClass, SeldaTiaTests.Wave(sTurns), asParams)
    End Function

    <Theory>
    <InlineData("CPatternTopBottom", DOUBLE_TOP, "0 2024-01-01 44 2024-03-01 DT-4-1 TermLong Short", "0 2024-01-01 44 2024-03-01 DB-4-1 TermLong Long")>
    <InlineData("CPatternHeadShoulders", HEAD_SHOULDERS, "0 2024-01-01 59 2024-03-22 HS-6-1 TermLong Short", "0 2024-01-01 59 2024-03-22 IHS-6-1 TermLong Long")>
    <InlineData("CPatternCupHandle", CUP_HANDLE, "5 2024-01-08 57 2024-03-20 CH-5-1 TermLong Long", "5 2024-01-08 57 2024-03-20 ICH-5-1 TermLong Short")>
    <InlineData("CPatternScallops", SCALLOP, "10 2024-01-15 52 2024-03-13 SU-4-1 TermLong Long", "10 2024-01-15 52 2024-03-13 SD-4-1 TermLong Short")>
    <InlineData("CPatternChannels", "0:100,10:104,20:102,30:106,40:104,50:108,60:106,70:110,80:103", "30 2024-02-12 74 2024-04-12 CD-4-0 TermLong Short", "30 2024-02-12 74 2024-04-12 CU-4-0 TermLong Long")>
    <InlineData("CPatternRanges", RANGE, "0 2024-01-01 26 2024-02-06 RU-3-0 TermMedium Long", "0 2024-01-01 26 2024-02-06 RD-3-0 TermMedium Short")>
    Public Sub EachPatternIsFoundWhereMadeAndMirroredOnTheOtherSide(ByVal sClass As String, ByVal sTurns As String, ByVal sFound As String, ByVal sMirrored As String)
        Assert.Equal({sFound & " PatternFormed"}, Run(sClass, sTurns))
        Assert.Equal({sMirrored & " PatternFormed"}, Run(sClass, Mirror(sTurns)))
        ' And nothing on a steady rise
        Assert.Empty(Run(sClass, "0:90,60:120"))
    End Sub

    <Fact>
    Public Sub ThreeTopsAtTheLevelAreATripleTopNotADouble()
        Assert.Equal({"0 2024-01-01 63 2024-03-28 TT-6-1 TermLong Short PatternFormed"}, Run("CPatternTopBottom", "0:90,15:100,25:94,35:100.2,45:94.2,55:99.9,65:92"))
    End Sub

    <Fact>
    Public Sub TopsFurtherApartThanThePivotWidthAreNoTop()
        ' The tops 0.2 apart, about a quarter of the ATR: within 1 ATR, not within 0.1
        Assert.Empty(Run("CPatternTopBottom", DOUBLE_TOP, "0", "2", "3", "2", "0.1"))
    End Sub

    <Fact>
    Public Sub TheBreakConfirmsOnlyBeyondCrossCenterAndHeldForConfirmBars()
        ' 2 ATRs below the low between the tops; three closes below it
        Assert.Equal({"0 2024-01-01 49 2024-03-08 DT-5-1 TermLong Short PatternFormed"}, Run("CPatternTopBottom", DOUBLE_TOP, "0", "2", "3", "2", "1", "14", "2"))
        Assert.Equal({"0 2024-01-01 46 2024-03-05 DT-5-1 TermLong Short PatternFormed"}, Run("CPatternTopBottom", DOUBLE_TOP, "0", "2", "3", "2", "1", "14", "0", "3"))
        ' A close through the low that the next one takes back: a top with one close, none with two
        Const RETAKEN As String = "0:90,15:100,25:94,35:100.2,44:93.7,46:95,50:94.5"
        Assert.NotEmpty(Run("CPatternTopBottom", RETAKEN))
        Assert.Empty(Run("CPatternTopBottom", RETAKEN, "0", "2", "3", "2", "1", "14", "0", "2"))
    End Sub

    <Fact>
    Public Sub TheNecklineRunsThroughTheTroughsOrLevelAtTheLower()
        ' Level at the lower trough (94 - 0.1): broken a bar later than the line rising to 94.3
        Assert.Equal({"0 2024-01-01 60 2024-03-25 HS-6-1 TermLong Short PatternFormed"}, Run("CPatternHeadShoulders", HEAD_SHOULDERS, "0", "1", "2", "2", "1.5", "14", "0"))
        ' Troughs 0.3 apart: a line through them steeper than 0.1 ATRs is no neckline
        Assert.Empty(Run("CPatternHeadShoulders", HEAD_SHOULDERS, "0", "1", "0.1"))
        ' A head less than 10 ATRs above the shoulders is no head
        Assert.Empty(Run("CPatternHeadShoulders", HEAD_SHOULDERS, "0", "10"))
    End Sub

    <Fact>
    Public Sub TheHandleLiesBetweenItsLeastAndMostDepth()
        ' The handle is 4.4 of the cup's 14.2 (31 percent)
        Assert.Empty(Run("CPatternCupHandle", CUP_HANDLE, "3", "20", "150", "40"))
        Assert.Empty(Run("CPatternCupHandle", CUP_HANDLE, "3", "20", "150", "10", "20"))
    End Sub

    <Fact>
    Public Sub ALipTooLowABandTooWideOrLinesNotParallelAreNoPattern()
        ' The lip 4 above the anchor, 3.8 percent: not 5
        Assert.Empty(Run("CPatternScallops", SCALLOP, "15", "10", "100", "5"))
        ' The band 1.7 wide, 1.7 percent: not within 1
        Assert.Empty(Run("CPatternRanges", RANGE, "1"))
        ' Peaks falling and troughs rising: a triangle, no channel
        Assert.Empty(Run("CPatternChannels", "0:100,10:110,20:101,30:108,40:102,50:106,60:103,70:105,75:100"))
    End Sub

    <Fact>
    Public Sub ResultsAreFormedCPRM3PatternsOfTheirCodeEndingInTheRangeAsked()
        ' As the engine and the systems ask for them: FindPatterns over a range of bars
        StartTests.FindPlugins()
        Dim sFile As String = Path.Combine(Path.GetTempPath(), "P" & Guid.NewGuid().ToString("N") & ".csv")
        File.WriteAllLines(sFile, SeldaTiaTests.Wave(DOUBLE_TOP).Select(Function(s) s & ",1000"))
        Dim oDP As CallaRo.CDP = New Start.CBarFileDPMgr(Path.GetTempPath()).LoadBarFile(sFile)
        File.Delete(sFile)
        Dim oPattern As CallaRo.CPatternBase = CType(Start.modStart.CreateObject("TorveRo.CPatternTopBottom"), CallaRo.CPatternBase)
        Dim tResult As CallaRo.CPatternBase.TypePatternResult = Assert.Single(oPattern.FindPatterns(oDP, New GartaRa.CIndicatorLib, Nothing, 40, 44))
        Assert.Equal({"L-DT-4-1", "Double Top", "DT"}, {tResult.sPatternKey, tResult.sDescription, oPattern.GetPatternCodeFromKey(tResult.sPatternKey)})
        Assert.True(tResult.bCPRM3 AndAlso tResult.nType = CallaRo.CPatternBase.enuPatternType.Stable)
        Assert.Contains("DT", oPattern.GetAllPatternCodes())
        Assert.Null(oPattern.FindPatterns(oDP, New GartaRa.CIndicatorLib, Nothing, 45, oDP.NumRec - 1))
        ' Drawn from the anchor through the tops and the low between to the break
        Dim oPlot As New ChartPlot.CChartPlot
        oPlot.Initialize(Nothing, oDP, oDP.Periodicity, oDP.Compression, oPattern.Name, oPattern.PlotType, CallaRo.enuPCDChartZone.enuChartZonePricePlot)
        oPattern.PlotSpecificPattern(oDP, New GartaRa.CIndicatorLib, oPlot, tResult, 0, 44)
        Assert.Equal({0, 15, 25, 35, 44}, oPlot.Lines.Single().Values.Keys)
    End Sub

End Class
