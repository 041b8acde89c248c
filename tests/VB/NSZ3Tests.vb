Imports System.Globalization
Imports System.IO
Imports Xunit

' 049_NSZ3: the four Z3 systems on a demand zone (and its mirror, a supply zone) that modiZonesUtils
' finds; parameters sensitivity 0.5, ATR 2, pivot tolerance 3, projection 12, excursion 3.
Public Class NSZ3Tests

    ' Falls to a low of 98 on bar 6 (open 100, close 99), rallies to 105, falls back to a close of
    ' 97.5 on bar 13 (low 97) and turns up. Open, High, Low, Close a bar.
    Friend Shared ReadOnly mafDemandBars(,) As Single = {
        {112, 112.5, 109.5, 110}, {110, 110.5, 107.5, 108}, {108, 108.5, 105.5, 106}, {106, 106.5, 103.5, 104},
        {104, 104.5, 101.5, 102}, {102, 102.5, 99.5, 100}, {100, 100.5, 98, 99}, {99, 101.5, 98.5, 101},
        {101, 103.5, 100.5, 103}, {103, 105.5, 102.5, 105}, {105, 105.5, 103.5, 104}, {104, 104.5, 101.5, 102},
        {102, 102.5, 100, 100.5}, {100.5, 101, 97, 97.5}, {97.5, 99.5, 97, 99}, {99, 101.5, 98.5, 101}}

    ' The same bars upside down (200 - price): a high of 102 on bar 6, a close of 102.5 on bar 13
    Friend Shared Function SupplyBars() As Single(,)
        Dim afBars(mafDemandBars.GetLength(0) - 1, 3) As Single
        For n As Integer = 0 To afBars.GetLength(0) - 1
            afBars(n, 0) = 200 - mafDemandBars(n, 0)
            afBars(n, 1) = 200 - mafDemandBars(n, 2)
            afBars(n, 2) = 200 - mafDemandBars(n, 1)
            afBars(n, 3) = 200 - mafDemandBars(n, 3)
        Next
        Return afBars
    End Function

    ' Finds the plug-ins once and writes the bars (daily from 2024-01-01) to a bar file
    Friend Shared Function WriteBars(ByVal afBars(,) As Single) As String
        StartTests.FindPlugins()
        Dim sFile As String = Path.Combine(Path.GetTempPath(), "T" & Guid.NewGuid().ToString("N") & ".csv")
        Dim oLines As New List(Of String)
        For n As Integer = 0 To afBars.GetLength(0) - 1
            oLines.Add(String.Format(CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{4},1000", #1/1/2024#.AddDays(n), afBars(n, 0), afBars(n, 1), afBars(n, 2), afBars(n, 3)))
        Next
        File.WriteAllLines(sFile, oLines)
        Return sFile
    End Function

    ' Runs the class on the bars through the start
    Friend Shared Function RunBars(ByVal sProgID As String, ByVal afBars(,) As Single, ByVal ParamArray asParams() As String) As String()
        Return StartTests.RunFile(sProgID, WriteBars(afBars), asParams)
    End Function

    ' Bar 7 confirms the low pivot of bar 6: demand level 98 (its low), rally high 100 (its open);
    ' bar 14 confirms the pivot of bar 13: level 97, rally high 100.5 (signals from bar 12, the warmup)
    <Fact>
    Public Sub DemandSystemsAtTheDemandLevelAndTheRallyHigh()
        ' Close 100.5 -> 97.5 falls to the level 98: Long; close 99 -> 101 rises above the rally high 100.5: Short
        Assert.Equal({"13 2024-01-14 Long", "15 2024-01-16 Short"}, RunBars("NSZ3.CSystemZ3DemandBottom", mafDemandBars, "0.5", "2", "3", "12", "3"))
        ' Around the rally high alone: 100.5 -> 97.5 falls through 100: Long; 99 -> 101 rises through 100.5: Short
        Assert.Equal({"13 2024-01-14 Long", "15 2024-01-16 Short"}, RunBars("NSZ3.CSystemZ3DemandTop", mafDemandBars, "0.5", "2", "3", "12", "3"))
    End Sub

    ' Mirrored: supply level 102 (the high of bar 6), base low 100 (its open); from bar 14 103 and 99.5
    <Fact>
    Public Sub SupplySystemsAtTheSupplyLevelAndTheBaseLow()
        ' Close 99.5 -> 102.5 rises above the base low 100: Short; 101 -> 99 falls below the supply level 103: Long
        Assert.Equal({"13 2024-01-14 Short", "15 2024-01-16 Long"}, RunBars("NSZ3.CSystemZ3SupplyBottom", SupplyBars(), "0.5", "2", "3", "12", "3"))
        ' Around the supply level alone: 99.5 -> 102.5 reaches 102 from below: Short; from bar 14 the closes stay below 103
        Assert.Equal({"13 2024-01-14 Short"}, RunBars("NSZ3.CSystemZ3SupplyTop", SupplyBars(), "0.5", "2", "3", "12", "3"))
    End Sub

    <Fact>
    Public Sub ZoneExpiresAfterTheProjectionAndNeedsAPivotWithinTheTolerance()
        ' Projection 6: the zone of bar 6 ends after bar 12, so bar 13 has no level; the zone of bar 13 still gives its Short
        Assert.Equal({"15 2024-01-16 Short"}, RunBars("NSZ3.CSystemZ3DemandBottom", mafDemandBars, "0.5", "2", "3", "6", "3"))
        ' Tolerance 0: each pivot is confirmed a bar after it, too late for a zone
        Assert.Empty(RunBars("NSZ3.CSystemZ3DemandBottom", mafDemandBars, "0.5", "2", "0", "12", "3"))
    End Sub

End Class
