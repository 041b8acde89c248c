Imports System.IO
Imports CallaRo
Imports Xunit

' 078_CallaRo: the data profile, the error log, the text lookup and the system base's rules.
Public Class CallaRoTests

    ' Daily bars on weekdays from Monday 6 Jan 2020; bar n has High = 10 + n, Low = 8 + n, Close = 9 + n
    Friend Shared Function MakeDP(Optional ByVal nBars As Integer = 5) As CDP
        Dim afOpen(nBars - 1) As Single, afHigh(nBars - 1) As Single, afLow(nBars - 1) As Single
        Dim afClose(nBars - 1) As Single, afVolume(nBars - 1) As Single, adDate(nBars - 1) As Date
        For n As Integer = 0 To nBars - 1
            afOpen(n) = 9 + n : afHigh(n) = 10 + n : afLow(n) = 8 + n : afClose(n) = 9 + n
            afVolume(n) = 1000 : adDate(n) = #1/6/2020#.AddDays((n \ 5) * 7 + n Mod 5)
        Next
        Dim oDP As New CDP
        oDP.Initialize("TEST", "US", "", enuSymbolType.enuSymbolTypeStock, 0.01, Nothing, Nothing, Nothing, Nothing, Nothing, False)
        oDP.SetPriceArr(nBars, afOpen, afHigh, afLow, afClose, afVolume, adDate, Nothing)
        Return oDP
    End Function

    <Fact>
    Public Sub DataProfileHoldsTheBarsAndFindsDates()
        Dim oDP As CDP = MakeDP()
        Assert.Equal(5, oDP.NumRec)
        Assert.Equal(11.0F, oDP.Close(2))
        Assert.Equal(2, oDP.FindRecordByDate(#1/8/2020#))
        ' A date between bars gives the bar before it; a date before the first bar gives -1
        Assert.Equal(2, oDP.FindRecordByDate(#1/8/2020 3:00:00 PM#))
        Assert.Equal(-1, oDP.FindRecordByDate(#1/1/2020#))
        ' True range of every bar after the first is max(H, prevC) - min(L, prevC) = 2
        Assert.Equal(2.0F, oDP.ATREx(4, 3))
        Assert.Equal(2.0F, oDP.ATR(4))
        ' Consecutive trading days have consecutive time-bar offsets
        Assert.Equal(oDP.TBO(0) + 1, oDP.TBO(1))
    End Sub

    <Fact>
    Public Sub DataProfileAnswersThroughINSDP()
        Dim oDP As CDP = MakeDP()
        Dim oI As INSDP = oDP
        Assert.Equal(5, oI.NumRec)
        Assert.Equal("TEST", oI.Symbol)
        Assert.Equal(0.01, oI.TickSize)
        Assert.Equal(9.0F, oI.Open(0))
        ' The bar arrays are functions of the profile and properties of INSDP: the same array
        Assert.Same(oDP.ArrClose(), oI.ArrClose)
        Assert.Equal(11.0F, oDP.ArrClose(2))
    End Sub

    <Fact>
    Public Sub ChildProfileGathersBarsIntoWeeks()
        Dim oDP As CDP = MakeDP(10)
        Dim oWeekly As CNSDPBase = oDP.AddChildDP(enuPeriodicity.enuPeriodWeekly, 1, 0, False)
        Assert.Equal(2, oWeekly.NumRec)
        Assert.Equal(9.0F, oWeekly.Open(0))
        Assert.Equal(14.0F, oWeekly.High(0))
        Assert.Equal(13.0F, oWeekly.Close(0))
        Dim oFound As CNSDPBase = Nothing
        Assert.True(oDP.TryGetChildDP(enuPeriodicity.enuPeriodWeekly, 1, 0, oFound))
        Assert.Same(oWeekly, oFound)
    End Sub

    <Fact>
    Public Sub PivotPointsComeFromTheZigZagCalculation()
        ' The pivot calculation is the indicator engine's: load it as the start does
        Dim oEngine As Type = GetType(GartaRa.CIndicatorLib)
        ' Up 10 bars, down 10, up 10: the top at bar 9 is confirmed as a peak by the fall after it
        Dim nBars As Integer = 30
        Dim afClose(nBars - 1) As Single, afHigh(nBars - 1) As Single, afLow(nBars - 1) As Single, adDate(nBars - 1) As Date
        For n As Integer = 0 To nBars - 1
            afClose(n) = 100 + If(n < 10, n, If(n < 20, 18 - n, n - 20)) : afHigh(n) = afClose(n) + 0.5F : afLow(n) = afClose(n) - 0.5F
            adDate(n) = #1/6/2020#.AddDays(n)
        Next
        Dim oDP As New CDP
        oDP.Initialize("TEST", "US", "", enuSymbolType.enuSymbolTypeStock, 0.01, Nothing, Nothing, Nothing, Nothing, Nothing, False)
        oDP.SetPriceArr(nBars, afClose, afHigh, afLow, afClose, afClose, adDate, Nothing)
        Assert.Equal(-1, oDP.GetPivotPointForDate(adDate(5), enuPivotPointType.enuPeak))
        Assert.Equal(9, oDP.GetPivotPointForDate(adDate(29), enuPivotPointType.enuPeak))
    End Sub

    <Fact>
    Public Sub ErrorLogWritesToTheFileItNames()
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "CallaRoTests" & Guid.NewGuid().ToString("N"))
        modOTError.InitError(sPath, "OT.log")
        modOTError.Log("Loaded {0} bars", 5)
        modOTError.SilentReport = True
        modOTError.LogException(New InvalidOperationException("boom"))
        Dim sLog As String = File.ReadAllText(Path.Combine(sPath, "OT.log"))
        Assert.Contains("Loaded 5 bars", sLog)
        Assert.Contains("boom", sLog)
        Assert.True(modOTError.ErrorOccurred())
        ' Reading the flag resets it
        Assert.False(modOTError.ErrorOccurred())
        ' A filtered exception type only sets the flag
        modOTError.AddFilterException(GetType(ArgumentException).FullName)
        modOTError.LogException(New ArgumentException("filtered"))
        Assert.True(modOTError.ErrorOccurred())
        Assert.DoesNotContain("filtered", File.ReadAllText(Path.Combine(sPath, "OT.log")))
    End Sub

    <Fact>
    Public Sub TextLookupPutsInTheArguments()
        Assert.Equal("Loading: a.txt: 12", modLocalize.TL("Loading: %1: %2", "a.txt", 12))
        Assert.Equal("No arguments", modLocalize.TL("No arguments"))
    End Sub

    Private Class CountingSystem
        Inherits CSystemBase
        Public nCalls As Integer
        Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        End Sub
        Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
            nCalls += 1
        End Sub
    End Class

    <Fact>
    Public Sub SystemBaseSkipsAnEmptyRange()
        Dim oSystem As New CountingSystem
        Dim oIOTSystem As IOTSystem = oSystem
        oIOTSystem.CreateSignals(3, 2, MakeDP(), Nothing, Nothing)
        Assert.Equal(0, oSystem.nCalls)
        oIOTSystem.CreateSignals(0, 4, MakeDP(), Nothing, Nothing)
        Assert.Equal(1, oSystem.nCalls)
    End Sub

    <Fact>
    Public Sub RunDetailsKeepTheirEntryDetailsOnARoundTrip()
        ' A log pre-sized to 3 slots with 2 entries: the empty slot is not written
        Dim oRun As New CEquityRunDetails With {.aoEntryDetails = New CEntryDetails(2) {}}
        oRun.aoEntryDetails(0) = New CEntryDetails With {.Symbol = "AAA", .Shares = 100, .TransPrice = 20, .IsLong = True}
        oRun.aoEntryDetails(1) = New CEntryDetails With {.Symbol = "BBB", .Shares = -50, .TransPrice = 10}
        Dim oStream As New MemoryStream()
        oRun.ToBinary(New BinaryWriter(oStream))
        oStream.Position = 0
        Dim oBack As New CEquityRunDetails
        oBack.FromBinary(New BinaryReader(oStream))
        Assert.Equal(2, oBack.aoEntryDetails.Length)
        Assert.Equal("AAA", oBack.aoEntryDetails(0).Symbol)
        Assert.True(oBack.aoEntryDetails(0).IsLong)
        Assert.Equal(-50.0, oBack.aoEntryDetails(1).Shares)
        Assert.Equal(10.0F, oBack.aoEntryDetails(1).TransPrice)
        Assert.Equal(oStream.Length, oStream.Position)
    End Sub

    <Fact>
    Public Sub APatternResultWithADescriptionOver255CharactersIsSavedAndReadBack()
        Dim tResult As New CPatternBase.TypePatternResult With {.sPatternName = "Gap", .sPatternKey = "G1", .sDescription = New String("d"c, 300), .fWDD = 4.5}
        Dim oStream As New MemoryStream()
        tResult.InitializeBinaryWrite()
        tResult.ToBinary(New BinaryWriter(oStream))
        oStream.Position = 0
        Dim tBack As New CPatternBase.TypePatternResult
        tBack.FromBinary(New BinaryReader(oStream))
        ' The one-byte length prefix holds the first 255 characters
        Assert.Equal(New String("d"c, 255), tBack.sDescription)
        Assert.Equal(4.5, tBack.fWDD)
        Assert.Equal(oStream.Length, oStream.Position)
    End Sub

    <Fact>
    Public Sub EnumParameterSetByNameKeepsItsValue()
        ' The level list runs 6, 0, -1, 1, 2, 3, 4, 5, -2, -3, -4, -5: "Support2" is -3, at position 9
        Dim oIndicator As New GartaRa.CFloorPivotDaily
        oIndicator.ParameterValueEnum(0) = "Support2"
        Assert.Equal(-3.0F, oIndicator.ParameterValue(0))
        Assert.Equal("Support2", oIndicator.ParameterValueEnum(0))
    End Sub

End Class
