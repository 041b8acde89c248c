Imports System.IO
Imports Xunit

' 100's portfolio simulation run from the start (`portsim` without bar=: CEquity.RunSimulation over
' the bars' dates, Start\modStrategies.vb) on a strategy's orders on two symbols, AAA and BBB at
' half its prices, made as StrategiesTests make theirs.
Public Class SimulationTests
    Implements IDisposable

    Private ReadOnly moVote As Object = PelviLix.modUtilityMain.goVote
    Private ReadOnly moDPMgr As CallaRo.IOTDPMgr = CallaRo.modMain.goIOTDPMgr
    Private ReadOnly moGlobals As PelviLix.CGlobals = PelviLix.modUtilityMain.goGlobals
    Private ReadOnly moProfileDB As PelviLix.CADOConnection = If(moGlobals Is Nothing, Nothing, moGlobals.gdbProfile)

    Public Sub Dispose() Implements IDisposable.Dispose
        PelviLix.modUtilityMain.goVote = moVote
        CallaRo.modMain.goIOTDPMgr = moDPMgr
        If moGlobals IsNot Nothing Then moGlobals.gdbProfile = moProfileDB
    End Sub

    Private Shared msStrategy As String
    Private Shared ReadOnly MV2C As SortedList = StrategiesTests.Setting("Systems1", StrategiesTests.Setting("MV2-C", StrategiesTests.Setting("Enabled", True, "Optimize", False)))

    ' The strategy's orders on AAA's and on BBB's closes (each: direction, entry bar, entry price,
    ' exit bar, exit price) and the lines portsim prints for the method on AAA and BBB
    Friend Shared Function PortSim(ByVal sMethod As String, ByRef aasOrders()() As String) As String()
        Dim afClose() As Single = StrategiesTests.Swings(120), sFolder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        If msStrategy Is Nothing Then msStrategy = StrategiesTests.NewStrategy(MV2C, "NSVotingEngine.CBlockStops", "NSVotingEngine.CBlockClassicOTVoting", "NSVotingEngine.CBlockSystemTesting")
        aasOrders = {afClose, afClose.Select(Function(f) f / 2).ToArray()}.Select(Function(a) StrategiesTests.RunStrategies(a, msStrategy).Where(Function(s) s.StartsWith("order ")).ToArray()).ToArray()
        Directory.CreateDirectory(sFolder)
        StartTests.WriteBars(Path.Combine(sFolder, "AAA.csv"), afClose)
        StartTests.WriteBars(Path.Combine(sFolder, "BBB.csv"), afClose.Select(Function(f) f / 2).ToArray())
        Dim oOut As New StringWriter
        Start.modStart.RunCommand({"portsim", sMethod, msStrategy, Path.Combine(sFolder, "AAA.csv"), Path.Combine(sFolder, "BBB.csv")}, oOut)
        Directory.Delete(sFolder, True)
        Return oOut.ToString().Split(New String() {Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    ' The ending equity by hand: each saved order (all but the strategy's last, which the results
    ' keep open) of both symbols (they enter together, each exits before the next entries), the
    ' shares the method's rule gives for the entry price and the equity, and its profit at the exit
    Private Shared Function HandEquity(ByVal aasOrders()() As String, ByVal fnShares As Func(Of Double, Double, Double)) As Double
        Dim dEquity As Double = 100000
        For nOrder As Integer = 0 To aasOrders(0).Length - 2
            Dim dProfit As Double = 0
            For Each asOrders As String() In aasOrders
                Dim asPart() As String = asOrders(nOrder).Split(" "c), dEntry As Double = CSng(Val(asPart(4))), dExit As Double = CSng(Val(asPart(8)))
                dProfit += fnShares(dEntry, dEquity) * (dExit - dEntry) * If(asPart(1) = "Long", 1, -1)
            Next
            dEquity += dProfit
        Next
        Return dEquity
    End Function

    ' Fixed Trade Size (100 shares), Fixed $ Amount ($2500) and % of Equity (10%) size each entry of
    ' the history by their rule; the run ends at the equity the trades' profits give
    <Fact>
    Public Sub SimulationMethodsSizeTheTradesOfTheHistory()
        Dim aasOrders()() As String = Nothing
        For Each oCase In {Tuple.Create("FixedTradeSize", New Func(Of Double, Double, Double)(Function(p, e) 100)),
                           Tuple.Create("FixedDollarAmount", New Func(Of Double, Double, Double)(Function(p, e) Math.Floor(2500 / p))),
                           Tuple.Create("PercentOfEquity", New Func(Of Double, Double, Double)(Function(p, e) Math.Floor(e / 10 / p)))}
            Dim asLines() As String = PortSim("NSVotingEngine.CSimulation" & oCase.Item1, aasOrders)
            Dim asFirst() As String = asLines.First(Function(s) s.Contains(" AAA ")).Split(" "c)
            Assert.Equal(oCase.Item2(CSng(Val(aasOrders(0)(0).Split(" "c)(4))), 100000).ToString(), asFirst(Array.IndexOf(asFirst, "at") - 1))
            Assert.Equal(2 * (aasOrders(0).Length - 1), asLines.Count(Function(s) s.Contains(" 0 at ")))
            Assert.InRange(Val(asLines.Last().Split(" "c)(1)), HandEquity(aasOrders, oCase.Item2) - 0.05, HandEquity(aasOrders, oCase.Item2) + 0.05)
        Next
    End Sub

    ' The orders that portsim saves carry the bars a year of the engine's statistics (the bars' trade
    ' period's), so that 093's report gives their return a year: the trades' net profit % over their bars
    <Fact>
    Public Sub SavedOrdersReportTheirReturnAYear()
        Dim aasOrders()() As String = Nothing, oData As New CallaRo.CSFData
        PortSim("NSVotingEngine.CSimulationFixedTradeSize", aasOrders)
        Dim oDP As CallaRo.CDP = StartTests.LoadBars(StrategiesTests.Swings(120))
        Dim oDetail As New EvmeRen.CPerformanceDetail(PelviLix.modUtility.goDBResults())
        Assert.True(oDetail.Initialize("Start", "Orders1", oDP.Periodicity, oDP.Compression, Start.modStrategies.AnalyzeSettings(oDP)))
        oDetail.GetReportData(oData)
        Dim oBoth As SortedList = oData.GetReportData()("BT Both")
        ' 260 weekdays a year: the trades' net profit % a trade times their number, over their bars
        Assert.Equal(8, oBoth("NumberofTrades"))
        Assert.Equal(260 * CSng(oBoth("AvgNetProfitTrade")) * 8 / CInt(oBoth("TotalTradeLength")), CSng(oBoth("AvgTradeAPR")), 2)
        oDetail.Dispose()
    End Sub

    ' An ITS method of two market states (Fixed Trade Size, then % of Equity) saved by the engine and
    ' loaded as the manager loads the ITS folder's methods: the licence service refuses ITS, so the
    ' method keeps its first state only, and its Fixed Trade Size sizes the run's trades
    <Fact>
    Public Sub ITSMethodRunsItsFirstMarketStateOnly()
        StartTests.FindPlugins()
        Dim oMethod As New NSVotingEngine.CITSMethod("TwoStates", NSVotingEngine.CITSMethod.enuITSMethodType.enuITS), aasOrders()() As String = Nothing
        For Each sState As String In {"First:FixedTradeSize", "Second:PercentOfEquity"}
            Dim oState As New NSVotingEngine.CITSMarketState(sState.Split(":"c)(0), oMethod, NSVotingEngine.CITSManager.Instance.AllocationMethods.First(Function(o) o.GetType().Name = "CSimulation" & sState.Split(":"c)(1)).Clone(True))
            oState.StrategiesMethod = NSVotingEngine.CITSMarketState.enuITSStrategiesMethod.enuUserSelection
            oState.Strategies.Add(New NSVotingEngine.CITSMarketState.CStrategyRecord("Orders1", True, True))
            oMethod.AddMarketState(oState)
        Next
        Directory.CreateDirectory(NSVotingEngine.CITSManager.Instance.ITSPath)
        oMethod.Save(True, True)
        Dim oLoaded As New NSVotingEngine.CITSMethod
        Assert.True(oLoaded.Load(oMethod.FileName))
        NSVotingEngine.CITSManager.Instance.AddMethod(oLoaded)
        Try
            Assert.Equal({"First"}, oLoaded.MarketStates.Select(Function(o) o.Name))
            Dim asLines() As String = PortSim("TwoStates", aasOrders)
            Dim asTrades() As String = asLines.Where(Function(s) s.Contains(" at ")).ToArray()
            Assert.Equal(4 * (aasOrders(0).Length - 1), asTrades.Length)
            Assert.All(asTrades, Sub(s) Assert.True(s.Contains(" 100 at ") OrElse s.Contains(" 0 at "), s))
        Finally
            NSVotingEngine.CITSManager.Instance.RemoveMethod("TwoStates")
        End Try
    End Sub

    ' The method editor's Delete of the first of two market states (named here in other letters,
    ' "first"): the method keeps the second state alone, first in its list, and that state's
    ' parameters alone, under the state's prefix
    <Fact>
    Public Sub DeletingAMarketStateLeavesTheMethodTheOtherStateAndItsParameters()
        StartTests.FindPlugins()
        Dim oMethod As New NSVotingEngine.CITSMethod("T" & Guid.NewGuid().ToString("N").Substring(0, 8), NSVotingEngine.CITSMethod.enuITSMethodType.enuITS)
        For Each sState As String In {"First:FixedTradeSize", "Second:PercentOfEquity"}
            oMethod.AddMarketState(New NSVotingEngine.CITSMarketState(sState.Split(":"c)(0), oMethod, NSVotingEngine.CITSManager.Instance.AllocationMethods.First(Function(o) o.GetType().Name = "CSimulation" & sState.Split(":"c)(1)).Clone(True)))
        Next
        oMethod.DeleteMarketState("first")
        Dim oSecond As NSVotingEngine.CITSMarketState = oMethod.MarketStates.Single()
        Assert.Null(oMethod.GetMarketState("First"))
        Assert.Equal(0, oSecond.Index)
        Assert.Equal(Enumerable.Range(0, oSecond.NumParameters).Select(Function(n) "Second-" & oSecond.ParameterName(n)), Enumerable.Range(0, oMethod.NumParameters).Select(Function(n) oMethod.ParameterName(n)))
    End Sub

    ' A sub-ranker with a short formula alone, on a parameter of its own: the short script that it
    ' saves for its method declares the parameter ahead of the formula
    <Fact>
    Public Sub ASubRankersShortScriptDeclaresItsParameters()
        StartTests.FindPlugins()
        Dim sMethod As String = "T" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim oRanker As New NSVotingEngine.CITSSubRanker("Rank", sMethod) With {.ShortsFormula = "Close * Length"}
        oRanker.AddParam("Length")
        Assert.True(oRanker.SaveScript(sMethod, "Default"))
        Dim sScript As String = File.ReadAllText(CALMEVIA.CIDE.GetScriptFile(CallaRo.enumVBAScriptType.enuITSSubRankCondition, sMethod, oRanker.ShortsFunctionName))
        CALMEVIA.CIDE.DeleteProject(CallaRo.enuVBACompileProject.enuITSMethod, sMethod)
        Assert.Contains("#Param ""Length"", 12", sScript)
    End Sub

    ' A new method as the ITS editor's Add Method makes it (frmITSAddMethod: one market state "Default"
    ' of Fixed Trade Size, its strategies the portfolio simulation's settings, All Strategies by
    ' default) trades the strategy it is run with, 100 shares each
    <Fact>
    Public Sub ANewITSMethodTradesTheStrategyOfThePortfolioSimulationsSettings()
        StartTests.FindPlugins()
        Dim sName As String = "T" & Guid.NewGuid().ToString("N").Substring(0, 8), aasOrders()() As String = Nothing
        Dim oMethod As New NSVotingEngine.CITSMethod(sName, NSVotingEngine.CITSMethod.enuITSMethodType.enuITS)
        oMethod.AddMarketState(New NSVotingEngine.CITSMarketState("Default", oMethod, NSVotingEngine.CITSManager.Instance.AllocationMethods.First(Function(o) o.GetType().Name = "CSimulationFixedTradeSize").Clone(True)))
        NSVotingEngine.CITSManager.Instance.AddMethod(oMethod)
        Try
            Dim asTrades() As String = PortSim(sName, aasOrders).Where(Function(s) s.Contains(" at ")).ToArray()
            Assert.Equal(4 * (aasOrders(0).Length - 1), asTrades.Length)
            Assert.All(asTrades, Sub(s) Assert.True(s.Contains(" 100 at ") OrElse s.Contains(" 0 at "), s))
        Finally
            NSVotingEngine.CITSManager.Instance.RemoveMethod(sName)
        End Try
    End Sub

    ' A DSS signal rank (longs: twice the close, descending) and a market filter (the close), made
    ' and compiled as the DSS settings add them, run from the start (`dss`) on the strategy's
    ' signals: the rank gives each long signal its value at the signal's bar, highest first, and the
    ' filter its value there with its limits
    <Fact>
    Public Sub DSSRankAndFilterRunOnTheStrategysSignals()
        StartTests.FindPlugins()
        Dim sName As String = "T" & Guid.NewGuid().ToString("N").Substring(0, 8), afClose() As Single = StrategiesTests.Swings(120)
        Dim oRanks As NSVotingEngine.CDSSSignalRankManager = NSVotingEngine.CDSSSignalRankManager.Instance, oFilters As NSVotingEngine.CDSSMarketFilterManager = NSVotingEngine.CDSSMarketFilterManager.Instance
        oRanks.Load(PelviLix.modAppUtils.UserAppPath & "\DSS\SignalRanks")
        oFilters.Load(PelviLix.modAppUtils.UserAppPath & "\DSS\MarketBalance")
        Dim oRank As New NSVotingEngine.CDSSSignalRank(sName) With {.LongsFormula = "Close * 2", .ShortsFormula = "Close", .SortingOrderLongsAscending = False}
        oRank.Save(oRanks.GetSignalRankFileName(sName))
        oRanks.AddSignalRank(oRank)
        Dim oFilter As New NSVotingEngine.CDSSMarketFilter(sName) With {.Formula = "Close", .MaxLongs = 2, .Symbol = ""}
        oFilter.Save(oFilters.GetMarketFilterFileName(sName))
        oFilters.AddMarketFilter(oFilter)
        Try
            Assert.True(oRanks.Compile() AndAlso oFilters.Compile())
            If msStrategy Is Nothing Then msStrategy = StrategiesTests.NewStrategy(MV2C, "NSVotingEngine.CBlockStops", "NSVotingEngine.CBlockClassicOTVoting", "NSVotingEngine.CBlockSystemTesting")
            Dim sBars As String = StartTests.BarFile(afClose), oOut As New StringWriter
            Start.modStart.RunCommand({"dss", msStrategy, sBars}, oOut)
            File.Delete(sBars)
            Dim asLines() As String = oOut.ToString().Split(New String() {Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
            Dim anLongs() As Integer = asLines.Where(Function(s) s.EndsWith(" LONG")).Select(Function(s) CInt(s.Split(" "c)(0))).ToArray()
            Dim asRanked() As String = asLines.Where(Function(s) s.StartsWith("rank " & sName & " ") AndAlso s.Contains(" LONG ")).ToArray()
            Assert.NotEmpty(anLongs)
            Assert.Equal(anLongs.OrderByDescending(Function(n) afClose(n)).Select(Function(n) n.ToString()), asRanked.Select(Function(s) s.Split(" "c)(2)))
            Assert.All(asRanked, Sub(s) Assert.Equal(2 * afClose(CInt(s.Split(" "c)(2))), CSng(Val(s.Split(" "c)(5))), 3))
            Dim asFiltered() As String = asLines.Where(Function(s) s.StartsWith("filter " & sName & " ") AndAlso s.Contains(" LONG ")).ToArray()
            Assert.Equal(anLongs.Select(Function(n) String.Format(Globalization.CultureInfo.InvariantCulture, "{0} max longs 2 max shorts 0", afClose(n))), asFiltered.Select(Function(s) String.Join(" ", s.Split(" "c).Skip(5))))
        Finally
            oRanks.RemoveSignalRank(sName)
            oFilters.RemoveMarketFilter(sName)
            For Each sScript As String In Directory.GetFiles(Path.Combine(StartTests.AppFolder(), "VBA"), "__" & sName & "*", SearchOption.AllDirectories)
                File.Delete(sScript)
            Next
        End Try
    End Sub

    ' NN % of Equity gives each entry its score's share of the equity, with no cap (more than half of
    ' it here); the entries of one bar together are held to the buying power (the cash left)
    <Fact>
    Public Sub EntriesOfABarStayWithinTheBuyingPower()
        Dim aasOrders()() As String = Nothing
        Dim asEntries() As String = PortSim("NSVotingEngine.CSimulationNNPercentOfEquity", aasOrders).Where(Function(s) s.Contains(" at ") AndAlso Not s.Contains(" 0 at ")).ToArray()
        Assert.Equal(2 * (aasOrders(0).Length - 1), asEntries.Length)
        For Each oBar As IGrouping(Of String, String) In asEntries.GroupBy(Function(s) s.Split(" "c)(0))
            Dim adInvested() As Double = oBar.Select(Function(s) Val(s.Split(" "c)(Array.IndexOf(s.Split(" "c), "investment") + 1))).ToArray()
            Dim dEquity As Double = Val(oBar.First().Split(" "c).Last())
            Assert.InRange(adInvested(0), dEquity / 2, dEquity)
            Assert.InRange(adInvested.Sum(), 0, dEquity)
        Next
    End Sub

    ' A run trades the strategy's orders on the bar files named: after a run on AAA and BBB, a run on
    ' AAA alone (BBB's bars beside it) trades AAA's orders only, the strategy's earlier ones cleared
    <Fact>
    Public Sub ARunTradesTheOrdersOfItsBarFilesOnly()
        Dim aasOrders()() As String = Nothing, sFolder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N")), oOut As New StringWriter
        PortSim("NSVotingEngine.CSimulationFixedTradeSize", aasOrders)
        Directory.CreateDirectory(sFolder)
        StartTests.WriteBars(Path.Combine(sFolder, "AAA.csv"), StrategiesTests.Swings(120))
        StartTests.WriteBars(Path.Combine(sFolder, "BBB.csv"), StrategiesTests.Swings(120).Select(Function(f) f / 2).ToArray())
        Start.modStart.RunCommand({"portsim", "NSVotingEngine.CSimulationFixedTradeSize", msStrategy, Path.Combine(sFolder, "AAA.csv")}, oOut)
        Directory.Delete(sFolder, True)
        Dim asTrades() As String = oOut.ToString().Split(New String() {Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries).Where(Function(s) s.Contains(" at ")).ToArray()
        Assert.Equal(2 * (aasOrders(0).Length - 1), asTrades.Length)
        Assert.All(asTrades, Sub(s) Assert.Contains(" AAA ", s))
    End Sub

    ' An ITS method trading two strategies, run on CCC's bars in a folder of its own: the other
    ' strategy's orders (an earlier run's, on AAA and BBB) are on symbols without bars there, which
    ' the run asks of the data manager it is handed (none found), and it ends with its equity
    <Fact>
    Public Sub OrdersOnSymbolsWithoutBarsDoNotEndTheRun()
        StartTests.FindPlugins()
        Dim aasOrders()() As String = Nothing, sFolder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N")), oOut As New StringWriter
        Dim sName As String = "T" & Guid.NewGuid().ToString("N").Substring(0, 8), sOther As String = StrategiesTests.NewStrategy(MV2C, "NSVotingEngine.CBlockClassicOTVoting", "NSVotingEngine.CBlockSystemTesting")
        PortSim("NSVotingEngine.CSimulationFixedTradeSize", aasOrders)
        Dim oMethod As New NSVotingEngine.CITSMethod(sName, NSVotingEngine.CITSMethod.enuITSMethodType.enuITS)
        Dim oState As New NSVotingEngine.CITSMarketState("Default", oMethod, NSVotingEngine.CITSManager.Instance.AllocationMethods.First(Function(o) o.GetType().Name = "CSimulationFixedTradeSize").Clone(True))
        oState.StrategiesMethod = NSVotingEngine.CITSMarketState.enuITSStrategiesMethod.enuUserSelection
        oState.Strategies.Add(New NSVotingEngine.CITSMarketState.CStrategyRecord("Orders1", True, True))
        oState.Strategies.Add(New NSVotingEngine.CITSMarketState.CStrategyRecord(StrategiesTests.RunStrategies(StrategiesTests.Swings(120), sOther)(0), True, True))
        oMethod.AddMarketState(oState)
        NSVotingEngine.CITSManager.Instance.AddMethod(oMethod)
        Directory.CreateDirectory(sFolder)
        StartTests.WriteBars(Path.Combine(sFolder, "CCC.csv"), StrategiesTests.Swings(120))
        Try
            Start.modStart.RunCommand({"portsim", sName, sOther, Path.Combine(sFolder, "CCC.csv")}, oOut)
            Assert.StartsWith("equity ", oOut.ToString().Split(New String() {Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries).Last())
        Finally
            NSVotingEngine.CITSManager.Instance.RemoveMethod(sName)
            Directory.Delete(sFolder, True)
        End Try
    End Sub

End Class
