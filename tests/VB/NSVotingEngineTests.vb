Imports System.IO
Imports CallaRo
Imports Xunit

' 100's strategy engine as the start loads the plug-ins through it (FindPlugins: InitVotingEngine,
' WaitInitVotingEngine) and creates the plottables and blocks with it.
Public Class NSVotingEngineTests

    <Fact>
    Public Sub TheStartCreatesThePluginsAndBlocksThroughTheEngine()
        StartTests.FindPlugins()
        ' A strategy block of the engine's own file, and an indicator, which the engine hands out wrapped
        Dim oBlock As CStrategyBlockBase = CType(Start.modStart.CreateObject("NSVotingEngine.CBlockGASignals"), CStrategyBlockBase)
        Assert.Equal("GA Signals", oBlock.Name())
        Assert.IsType(Of VelsaNor.CIndicatorWrapper)(Start.modStart.CreateObject("GartaRa.CSimpleMovAvg"))
        ' The libraries and the language create plottables with the engine's CreatePlottableObject
        ' (InitSDK), under the language's names of the indicator engine's classes too
        Assert.IsType(Of VelsaNor.CIndicatorWrapper)(modMain.gdelCreatePlottable("NSIndi.CSimpleMovAvg"))
        Dim oOut As New StringWriter
        Start.modStart.RunCommand({"list"}, oOut)
        Assert.Contains("  Block NSVotingEngine.CBlockTradeScope ""TradeScope""", oOut.ToString())
    End Sub

    ' "Expectancy" keeps its settings date in the strategy: loaded after a save, it has the date of
    ' the save, not the time of the load
    <Fact>
    Public Sub ExpectancyKeepsTheSettingsDateOfItsSave()
        StartTests.FindPlugins()
        Dim sFile As String = Path.Combine(Path.GetTempPath(), "S" & Guid.NewGuid().ToString("N").Substring(0, 8) & ".ots")
        Dim oSaved As New NSVotingEngine.CBlockExpectancy With {.UniqueID = "Expectancy1"}
        oSaved.SaveSettings(sFile, False)
        Threading.Thread.Sleep(1500)
        Dim oLoaded As New NSVotingEngine.CBlockExpectancy With {.UniqueID = "Expectancy1"}
        oLoaded.LoadSettings(sFile, "", "", "")
        File.Delete(sFile)
        Assert.InRange((oLoaded.SettingsDate - oSaved.SettingsDate).TotalSeconds, -1.0, 1.0)
    End Sub

    ' The composite blocks copied through their own serialization (GetObjectData and the restoring
    ' constructor) keep their unique ID, which their two inner blocks share
    <Fact>
    Public Sub CompositeBlocksKeepTheirUniqueIDThroughSerialization()
        StartTests.FindPlugins()
        Dim oFormatter As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
        For Each oBlock As CStrategyBlockBase In {New NSVotingEngine.CBlockClassicARM2R2Voting, New NSVotingEngine.CBlockClassicARM2R3Voting, New NSVotingEngine.CBlockClassicOTVoting}
            oBlock.UniqueID = oBlock.Name() & "1"
            Using oStream As New MemoryStream
                oFormatter.Serialize(oStream, oBlock)
                oStream.Position = 0
                Assert.Equal(oBlock.Name() & "1", CType(oFormatter.Deserialize(oStream), CStrategyBlockBase).UniqueID)
            End Using
        Next
    End Sub

End Class
