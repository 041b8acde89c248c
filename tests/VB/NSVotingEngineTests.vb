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

    ' Saved voted signals read back on data that lacks one of their bars keep each remaining
    ' signal's source (the strategy it came from), not the source of the signal at its index
    <Fact>
    Public Sub SavedSignalsKeepTheirSourcesWhenABarIsMissing()
        Dim oDP As CallaRo.CDP = StartTests.LoadBars({1, 2, 3, 4, 5, 6, 7, 8, 9, 10})
        Dim oSaved As New NSVotingEngine.CVotingSignals("S", True, False, False, 0)
        oSaved.SetVoteLine(oDP.Periodicity, oDP.Compression, 10, 3, {1, 2, 1}, {2, 5, 8}, Nothing, Nothing, Nothing)
        oSaved.SetVoteLineSource(oDP.Periodicity, oDP.Compression, 3, {"A", "B", "C"})
        Using oStream As New MemoryStream
            oSaved.ToBinary(New BinaryWriter(oStream), oDP, True, False, False, False, False, 0, Nothing)
            oStream.Position = 0
            ' The bars without bar 2, where signal A was
            Dim adActual() As Date = Enumerable.Range(0, 10).Where(Function(n) n <> 2).Select(Function(n) oDP.Date(n)).ToArray()
            Dim oLoaded As New NSVotingEngine.CVotingSignals(New BinaryReader(oStream), adActual, Nothing)
            Dim asSource() As String = Nothing
            Assert.Equal(2, oLoaded.VotedSignalsSource(oDP.Periodicity, oDP.Compression, asSource))
            Assert.Equal({"B", "C"}, asSource)
        End Using
    End Sub

    ' A filter block of a strategy in the 2005 layout is converted on its load: a filter whose type
    ' is no indicator here gets conditions on its own type, not on the filter's before it
    <Fact>
    Public Sub AConvertedFilterOfAnUnknownTypeKeepsItsOwnName()
        StartTests.FindPlugins()
        Dim sFile As String = Path.Combine(Path.GetTempPath(), "S" & Guid.NewGuid().ToString("N").Substring(0, 8) & ".ots")
        Using oIni As New PelviLix.CIni(sFile, "Filter1")
            oIni.SaveData("General", "StrategyVersion", "2005 R2E")
        End Using
        Using oConn As New PelviLix.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Data Source=" & sFile)
            oConn.Open()
            oConn.ExecuteNonQuery("CREATE TABLE [Filter1_Filters] ([Name] TEXT(255) NOT NULL, [Filter] TEXT(255) NOT NULL, [Enabled] BIT NOT NULL, [Optimize] BIT NOT NULL, Primary Key ([Name]))")
            oConn.ExecuteNonQuery("CREATE TABLE [Filter1_Parameters] ([Name] TEXT(255) NOT NULL, [ParameterName] TEXT(255) NOT NULL, [Parameter] INT NOT NULL, [Optimize] BIT NOT NULL, [MinValue] SINGLE NOT NULL, [MaxValue] SINGLE NOT NULL, [Increment] SINGLE NOT NULL, [DefaultValue] SINGLE NOT NULL)")
            oConn.ExecuteNonQuery("CREATE TABLE [Filter1_Conditions] ([Name] TEXT(255) NOT NULL, [ConditionNum] INT NOT NULL, [bLong] BIT NOT NULL, [Indicator] TEXT(255) NOT NULL, [IndicatorFloat] SINGLE NOT NULL, [Operator] TEXT(255) NOT NULL, [Value] TEXT(255) NOT NULL, [ValueFloat] SINGLE NOT NULL, [NumBarsAgo] INT NOT NULL)")
            For Each asFilter As String() In {New String() {"A", "Relative Strength Index", "Periods", "14"}, New String() {"B", "Gone", "Length", "5"}}
                oConn.ExecuteNonQuery(String.Format("INSERT INTO [Filter1_Filters] VALUES ('{0}', '{1}', True, False)", asFilter(0), asFilter(1)))
                oConn.ExecuteNonQuery(String.Format("INSERT INTO [Filter1_Parameters] VALUES ('{0}', '{1}', 0, False, 1, 50, 1, {2})", asFilter(0), asFilter(2), asFilter(3)))
                oConn.ExecuteNonQuery(String.Format("INSERT INTO [Filter1_Conditions] VALUES ('{0}', 0, True, 'Indicator', 0, '>', 'Float', 50, 0)", asFilter(0)))
            Next
        End Using
        Dim oBlock As New NSVotingEngine.CBlockFilter With {.UniqueID = "Filter1"}
        oBlock.LoadSettings(sFile, "", "", "")
        Using oConn As New PelviLix.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Data Source=" & sFile)
            oConn.Open()
            Assert.Equal("Gone(Length) > 50", CStr(oConn.GetDataTable("SELECT * FROM [Filter1_Conditions06] WHERE Name = 'B'", "C").Rows(0).Item("Expression")))
        End Using
        File.Delete(sFile)
    End Sub

End Class
