Imports System.IO
Imports Xunit

' 100's portfolio simulation run from the start (`portsim` without bar=: CEquity.RunSimulation over
' the bars' dates, Start\modStrategies.vb) on a strategy's orders on two symbols, AAA and BBB at
' half its prices, made as StrategiesTests make theirs.
Public Class SimulationTests
    Implements IDisposable

    Private ReadOnly moVote As Object = PelviLix.modUtilityMain.goVote
    Private ReadOnly moDPMgr As CallaRo.IOTDPMgr = CallaRo.modMain.goIOTDPMgr

    Public Sub Dispose() Implements IDisposable.Dispose
        PelviLix.modUtilityMain.goVote = moVote
        CallaRo.modMain.goIOTDPMgr = moDPMgr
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

End Class
