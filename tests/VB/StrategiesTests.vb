Imports System.IO
Imports CallaRo
Imports Xunit

' 100's strategies run from the start (the `strategy` command, Start\modStrategies.vb) on strategy
' files that the test makes with the engine's own calls: the voting tree saved, loaded into a
' CStrategyMain by the strategy manager, its blocks' parameters set as the strategy finder sets
' them (SetParameters) and the strategy saved.
Public Class StrategiesTests
    Implements IDisposable

    ' The strategy manager that the start set up as goVote goes with the test (its periods are the
    ' test's; the tests after it take the periods as CProfile.GetPeriod gives them without one)
    Public Sub Dispose() Implements IDisposable.Dispose
        PelviLix.modUtilityMain.goVote = Nothing
    End Sub

    Private Shared msSystems As String

    ' A strategy of blocks each connected to the one before it (the first is the last block), the
    ' blocks' parameters set: block ID -> parameter (or system) -> value (or its settings)
    Friend Shared Function NewStrategy(ByVal colParam As SortedList, ByVal ParamArray asProgIDs() As String) As String
        StartTests.FindPlugins()
        Dim sFile As String = Path.Combine(Path.GetTempPath(), "S" & Guid.NewGuid().ToString("N").Substring(0, 8) & ".ots")
        ' A Systems block's first load writes the tables of all the plug-ins' systems (20 s here):
        ' each strategy starts from a copy of a file where it has
        If msSystems Is Nothing AndAlso asProgIDs.Length > 1 Then msSystems = NewStrategy(New SortedList, "NSVotingEngine.CBlockSystemTesting")
        If msSystems IsNot Nothing Then File.Copy(msSystems, sFile)
        Dim oTree As NSVotingEngine.CVotingTree = Nothing, oLast As NSVotingEngine.CVotingTree = Nothing
        For n As Integer = 0 To asProgIDs.Length - 1
            Dim oBlock As CStrategyBlockBase = CType(Start.modStart.CreateObject(asProgIDs(n)), CStrategyBlockBase)
            Dim oNode As New NSVotingEngine.CVotingTree(oBlock, oBlock.Name().Replace(" ", "") & "1", If(n < asProgIDs.Length - 1, 1, 0))
            If oTree Is Nothing Then oTree = oNode Else oLast.maoTree(0) = oNode
            oLast = oNode
        Next
        oTree.Save(sFile, "_VotingTree")
        Dim oStrategy As NSVotingEngine.CStrategyMain = Start.modStrategies.StrategyManager(StartTests.LoadBars({100})).AddStrategy(sFile, True)
        oStrategy.SetParameters(colParam, False)
        oStrategy.SaveSettings(sFile, False)
        Return sFile
    End Function

    ' A system's settings as the strategy finder gives them
    Friend Shared Function Setting(ByVal ParamArray aoKeyValue() As Object) As SortedList
        Dim col As New SortedList
        For n As Integer = 0 To aoKeyValue.Length - 1 Step 2
            col.Add(aoKeyValue(n), aoKeyValue(n + 1))
        Next
        Return col
    End Function

    ' Closes that swing up and down (a period of 30 bars) round a slow rise
    Friend Shared Function Swings(ByVal nBars As Integer) As Single()
        Return Enumerable.Range(0, nBars).Select(Function(n) CSng(100 + n * 0.1 + 10 * Math.Sin(n * Math.PI / 15))).ToArray()
    End Function

    Friend Shared Function RunStrategies(ByVal afClose() As Single, ByVal ParamArray asFiles() As String) As String()
        Dim sBars As String = StartTests.BarFile(afClose)
        Dim oOut As New StringWriter
        Start.modStart.RunCommand({"strategy"}.Concat(asFiles).Concat({sBars}).ToArray(), oOut)
        File.Delete(sBars)
        Return oOut.ToString().Split(New String() {Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    Private Shared ReadOnly MV2C As SortedList = Setting("Systems1", Setting("MV2-C", Setting("Enabled", True, "Optimize", False)))
    Private Shared ReadOnly STOC As SortedList = Setting("Systems1", Setting("STO-C", Setting("Enabled", True, "Optimize", False)))
    Private Shared ReadOnly SYSTEMS As String() = {"NSVotingEngine.CBlockStops", "NSVotingEngine.CBlockClassicOTVoting", "NSVotingEngine.CBlockSystemTesting"}

    <Fact>
    Public Sub ASystemsStrategyVotesTheSystemsSignalsAndOrdersThem()
        Dim afClose() As Single = Swings(120)
        Dim asLines() As String = RunStrategies(afClose, NewStrategy(MV2C, SYSTEMS))
        Dim asSystem() As String = StartTests.RunOn("BraveLor.CSystemMV2C", afClose).Where(Function(s) s.EndsWith("Long") OrElse s.EndsWith("Short")).ToArray()
        Assert.Equal("Orders1", asLines(0))
        ' The system's signals, voted by its one vote; each entered at its bar's close (the order on
        ' the next bar), left at the open after the stop that ends it (Open = Close here)
        Assert.Equal(asSystem.Select(Function(s) s.ToUpper()), asLines.Where(Function(s) s.EndsWith(" LONG") OrElse s.EndsWith(" SHORT")))
        Dim asOrders() As String = asLines.Where(Function(s) s.StartsWith("order ")).ToArray()
        Assert.Equal(asSystem.Length, asOrders.Length)
        For n As Integer = 0 To asOrders.Length - 1
            Dim asPart() As String = asOrders(n).Split(" "c), nSignal As Integer = CInt(asSystem(n).Split(" "c)(0))
            Assert.Equal(asSystem(n).Split(" "c)(2), asPart(1))
            Assert.Equal(nSignal + 1, CInt(asPart(2)))
            Assert.Equal(afClose(nSignal), CSng(Val(asPart(4))), 3)
            Assert.Equal(afClose(CInt(asPart(6))), CSng(Val(asPart(8))), 3)
            Assert.Contains(asLines, Function(s) s.StartsWith(CInt(asPart(6)) - 1 & " ") AndAlso s.Contains(" EXIT: "))
        Next
    End Sub

    ' A system to optimise that has no optimum stored for the bars runs, on the plain analysis pass,
    ' on its defaults: as the same system not optimised
    <Fact>
    Public Sub ASystemToOptimiseWithNoStoredOptimumRunsOnItsDefaults()
        Dim afClose() As Single = Swings(120)
        Dim colOptimize As SortedList = Setting("Systems1", Setting("MV2-C", Setting("Enabled", True, "Optimize", True)))
        Assert.Equal(RunStrategies(afClose, NewStrategy(MV2C, SYSTEMS)), RunStrategies(afClose, NewStrategy(colOptimize, SYSTEMS)))
    End Sub

    <Fact>
    Public Sub TheManagerRunsEachStrategyAsAloneAndVotesThem()
        Dim afClose() As Single = Swings(120)
        Dim sMV2C As String = NewStrategy(MV2C, SYSTEMS), sSTOC As String = NewStrategy(STOC, SYSTEMS)
        Dim asLines() As String = RunStrategies(afClose, sMV2C, sSTOC)
        Dim asNames() As String = {"All Strategies", Path.GetFileNameWithoutExtension(sMV2C), Path.GetFileNameWithoutExtension(sSTOC)}
        ' The lines printed under each name (the strategies' in the order of their paths)
        Dim colSection As New Dictionary(Of String, List(Of String)), sName As String = Nothing
        For Each sLine As String In asLines
            If asNames.Contains(sLine) Then sName = sLine : colSection(sName) = New List(Of String) Else colSection(sName).Add(sLine)
        Next
        Assert.Equal("All Strategies", asLines(0))
        Assert.Equal(RunStrategies(afClose, sMV2C).Skip(1), colSection(asNames(1)))
        Assert.Equal(RunStrategies(afClose, sSTOC).Skip(1), colSection(asNames(2)))
        ' The vote's orders each enter with one of the strategies' orders
        Dim asVoted() As String = colSection(asNames(0)).Where(Function(s) s.StartsWith("order ")).Select(Function(s) s.Split(" "c)(1) & " " & s.Split(" "c)(2)).ToArray()
        Dim asOwn As IEnumerable(Of String) = colSection(asNames(1)).Concat(colSection(asNames(2))).Where(Function(s) s.StartsWith("order ")).Select(Function(s) s.Split(" "c)(1) & " " & s.Split(" "c)(2))
        Assert.NotEmpty(asVoted)
        Assert.Subset(New HashSet(Of String)(asOwn), New HashSet(Of String)(asVoted))
    End Sub

    ' The manager's vote with "all strategies" (acAll), outside the learning passes, runs every
    ' strategy as "all using" does: one child per strategy and the vote's signals
    <Fact>
    Public Sub TheManagerVotesEveryStrategyUnderAllStrategies()
        Dim sBars As String = StartTests.BarFile(Swings(120))
        Dim oDP As CDP = Start.modStrategies.LoadBars(sBars)
        File.Delete(sBars)
        Dim oVote As Object = Start.modStrategies.StrategyManager(oDP)
        Dim tSettings As TypeAnalyzeSettings = Start.modStrategies.AnalyzeSettings(oDP)
        Dim oSymbol As New PelviLix.CSymbol
        Dim oSignals As CVotingSignalsBase = Nothing
        oSymbol.Initialize(oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, "Start")
        oVote.AddStrategy(NewStrategy(MV2C, SYSTEMS), True)
        oVote.AddStrategy(NewStrategy(STOC, SYSTEMS), True)
        tSettings.nAnalyzedStrategies = enuAnalyzedStrategies.acAll
        oVote.Analyze(oDP, oDP.Periodicity, oDP.Compression, 0, oDP.NumRec, False, tSettings, oSymbol, Nothing, oSignals, Nothing)
        Assert.Equal(2, oSignals.NumChildSignals)
        Assert.True(oSignals.NumVotedSignals(oDP.Periodicity, oDP.Compression) > 0)
    End Sub

    ' A strategy enabled in the profile but not loaded by the manager is no AI strategy
    <Fact>
    Public Sub AnEnabledStrategyThatIsNotLoadedIsNoAIStrategy()
        Dim sName As String = "T" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim oVote As Object = Start.modStrategies.StrategyManager(StartTests.LoadBars({100}))
        oVote.EnableStrategy(sName)
        Try
            Assert.False(CBool(oVote.IsAIStrategy(sName)))
        Finally
            oVote.DisableStrategy(sName)
        End Try
    End Sub

    ' A strategy whose blocks have nothing to optimise ("Expectancy" alone) is saved non-optimised,
    ' and the manager reads it so from the file
    <Fact>
    Public Sub AStrategyWithNothingToOptimiseIsNonOptimized()
        Dim sFile As String = NewStrategy(New SortedList, "NSVotingEngine.CBlockExpectancy")
        Assert.True(CBool(Start.modStrategies.StrategyManager(StartTests.LoadBars({100})).IsNonOptimizedStrategy(sFile)))
    End Sub

    ' "Expectancy" on the orders: a trade is kept only where the hit rate of the trades before it
    ' reaches the minimum (in percent); the first trades, with none before them, go
    <Fact>
    Public Sub ExpectancyClearsTheTradesWhoseHitRateBeforeFallsShort()
        Dim afClose() As Single = Swings(120)
        Dim asBlocks() As String = {"NSVotingEngine.CBlockExpectancy"}.Concat(SYSTEMS).ToArray()
        Dim asAll() As String = RunStrategies(afClose, NewStrategy(MV2C, SYSTEMS)).Where(Function(s) s.StartsWith("order ")).ToArray()
        Dim colRule As SortedList = Setting("MinHitRateEnabled", True, "NumTradesHitRate", 1, "MinHitRate", 0)
        Dim colParam As SortedList = Setting("Expectancy1", colRule, "Systems1", MV2C("Systems1"))
        ' Any hit rate: only the first trade goes
        Assert.Equal(asAll.Skip(1), RunStrategies(afClose, NewStrategy(colParam, asBlocks)).Where(Function(s) s.StartsWith("order ")))
        ' All of 100%: only the trade after the one winner (the long from bar 92) is kept
        colRule("MinHitRate") = 100
        Assert.Equal(asAll.Skip(4), RunStrategies(afClose, NewStrategy(colParam, asBlocks)).Where(Function(s) s.StartsWith("order ")))
    End Sub

    ' The blocks behind a licence, which the licence service refuses: the composite "ARM2R2" votes
    ' nothing, the "ARM2R2KB" filter and "TradeScope" (its scope made on load, TradeScope2) leave
    ' the vote as it was; "Orders" with a stop to optimise (031's Fixed Loss, by COptimizator)
    ' needs RunAdvancedStrategies: refused, it clears the vote
    <Fact>
    Public Sub LicensedBlocksAnswerRefused()
        Dim afClose() As Single = Swings(120)
        Assert.Equal({"Orders1"}, RunStrategies(afClose, NewStrategy(MV2C, "NSVotingEngine.CBlockStops", "NSVotingEngine.CBlockClassicARM2R2Voting", "NSVotingEngine.CBlockSystemTesting")))
        Dim asVote() As String = RunStrategies(afClose, NewStrategy(MV2C, SYSTEMS))
        Assert.Equal(asVote, RunStrategies(afClose, NewStrategy(MV2C, "NSVotingEngine.CBlockStops", "NSVotingEngine.CBlockARM2R2", "NSVotingEngine.CBlockClassicOTVoting", "NSVotingEngine.CBlockSystemTesting")))
        Assert.Equal(asVote, RunStrategies(afClose, NewStrategy(MV2C, "NSVotingEngine.CBlockStops", "NSVotingEngine.CBlockTradeScope", "NSVotingEngine.CBlockClassicOTVoting", "NSVotingEngine.CBlockSystemTesting")))
        Assert.Equal({"Orders1"}, RunStrategies(afClose, NewStrategy(Setting("Orders1", Setting("Fixed Loss Stop", Setting("Enabled", True, "Optimize", True)), "Systems1", MV2C("Systems1")), SYSTEMS)))
    End Sub

    ' Blocks that with their default settings pass the vote on as it was: "Filter" (no filters),
    ' "SimpleConfirmation" (nothing to confirm with), "Seasonality", "RT Trading", "Performance",
    ' "Advisor Filtering", "Consensus" (no matrix: ARM4 refuses its training and scoring), "NN
    ' Score" (its own new tables; no inputs: ARM2 refuses its training and scoring) and "GA
    ' Signals" (untrained: ARM3 or ARM5 train it)
    <Fact>
    Public Sub BlocksWithTheirDefaultsPassTheVoteOn()
        Dim afClose() As Single = Swings(120)
        Dim asVote() As String = RunStrategies(afClose, NewStrategy(MV2C, SYSTEMS))
        For Each sBlock As String In {"Filter", "Confirmation", "Seasonality", "RTTrading", "SystemRanking", "AdvisorFiltering", "Consensus", "Scoring", "GASignals"}
            Assert.Equal(asVote, RunStrategies(afClose, NewStrategy(MV2C, {SYSTEMS(0), "NSVotingEngine.CBlock" & sBlock}.Concat(SYSTEMS.Skip(1)).ToArray())))
        Next
    End Sub

    ' "Fulcrum" works through the fulcrum manager the start hands the engine (096's, with the trade-plan
    ' manager): it loads and orders the vote through its fulcrum
    <Fact>
    Public Sub FulcrumOrdersThroughTheStartsFulcrumManager()
        Try
            Dim asLines() As String = RunStrategies(Swings(120), NewStrategy(MV2C, {"NSVotingEngine.CBlockFulcrum"}.Concat(SYSTEMS).ToArray()))
            Assert.Equal("Fulcrum1", asLines(0))
            Assert.NotEmpty(asLines.Where(Function(s) s.StartsWith("order ")))
        Finally
            ' Its position scripts ("Return C") land among the global project's systems (VBA\Systems),
            ' where they do not compile, and that project is built whole or not at all
            For Each sFile As String In Directory.GetFiles(Path.Combine(StartTests.AppFolder(), "VBA", "Systems"), "*__Fulcrum1__Position*")
                File.Delete(sFile)
            Next
        End Try
    End Sub

    ' "Confirm" (systems of its own confirming the vote below it) keeps the vote's signals that one
    ' of its systems' signals of the same side confirms, from the tolerance before to the bar
    <Fact>
    Public Sub ConfirmKeepsTheSignalsItsSystemsConfirmWithinTheTolerance()
        Dim afClose() As Single = Swings(120)
        Dim colConfirm As SortedList = Setting("STO-C", STOC("Systems1")("STO-C"), "ToleranceBefore", 5)
        Dim asLines() As String = RunStrategies(afClose, NewStrategy(Setting("Confirm1", colConfirm, "Systems1", MV2C("Systems1")), "NSVotingEngine.CBlockClassicConfirmation", "NSVotingEngine.CBlockClassicOTVoting", "NSVotingEngine.CBlockSystemTesting"))
        Dim asVote() As String = RunStrategies(afClose, NewStrategy(MV2C, SYSTEMS.Skip(1).ToArray())).Skip(1).ToArray()
        Dim asWith() As String = RunStrategies(afClose, NewStrategy(STOC, SYSTEMS.Skip(1).ToArray())).Skip(1).ToArray()
        Dim asKept() As String = asVote.Where(Function(v) asWith.Any(Function(w) w.Split(" "c)(2) = v.Split(" "c)(2) AndAlso CInt(w.Split(" "c)(0)) <= CInt(v.Split(" "c)(0)) AndAlso CInt(w.Split(" "c)(0)) >= CInt(v.Split(" "c)(0)) - 5)).ToArray()
        Assert.Equal("Confirm1", asLines(0))
        Assert.NotEmpty(asKept)
        Assert.NotEqual(asVote.Length, asKept.Length)
        Assert.Equal(asKept, asLines.Skip(1))
    End Sub

    ' Runs each step on the next form of its name that the start shows, in the dialogs' idle loop
    Private Shared Sub OnForms(ByVal ParamArray aoSteps() As Tuple(Of String, Action(Of Object)))
        Dim oSteps As New Queue(Of Tuple(Of String, Action(Of Object)))(aoSteps)
        Dim oIdle As EventHandler = Nothing
        oIdle = Sub(s, e)
                    If oSteps.Count = 0 Then RemoveHandler System.Windows.Forms.Application.Idle, oIdle : Exit Sub
                    Dim oForm As System.Windows.Forms.Form = System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form)().LastOrDefault(Function(f) f.Visible AndAlso f.GetType().Name = oSteps.Peek().Item1)
                    If oForm IsNot Nothing Then oSteps.Dequeue().Item2.Invoke(oForm)
                End Sub
        AddHandler System.Windows.Forms.Application.Idle, oIdle
    End Sub

    Private Shared Function FormControl(ByVal oForm As Object, ByVal sName As String) As Object
        Return CType(oForm, System.Windows.Forms.Control).Controls.Find(sName, True).First()
    End Function

    ' A strategy made by NewStrategy, in UserAppPath\Strategies where the start's screens open it
    Private Shared Function UserStrategy(ByVal colParam As SortedList, ByVal ParamArray asProgIDs() As String) As String
        Dim sFile As String = Path.Combine(StartTests.AppFolder(), "Strategies", "T" & Guid.NewGuid().ToString("N").Substring(0, 8) & ".ots")
        Directory.CreateDirectory(Path.GetDirectoryName(sFile))
        File.Copy(NewStrategy(colParam, asProgIDs), sFile)
        Return sFile
    End Function

    Private Shared Function FormControls(ByVal oControl As System.Windows.Forms.Control) As IEnumerable(Of System.Windows.Forms.Control)
        Return oControl.Controls.Cast(Of System.Windows.Forms.Control)().SelectMany(Function(o) {o}.Concat(FormControls(o)))
    End Function

    ' "Filter" on the vote, with a filter made in its form (show NSVotingEngine.frmBlockFilter
    ' Strategy Filter1): Add Filter, named in its input box, its long condition "Close > 111" and
    ' short "Close < 100" (scripts, compiled on OK); the vote's longs on bars closing above 111 and
    ' its shorts on bars closing below 100 are kept, the others removed
    <Fact>
    Public Sub FilterRemovesTheVotesItsConditionsReject()
        Dim afClose() As Single = Swings(120)
        Dim asVote() As String = RunStrategies(afClose, NewStrategy(MV2C, SYSTEMS.Skip(1).ToArray())).Skip(1).ToArray()
        Dim sFile As String = UserStrategy(MV2C, {"NSVotingEngine.CBlockFilter"}.Concat(SYSTEMS.Skip(1)).ToArray())
        Dim delCondition As Func(Of Object, String, System.Windows.Forms.Control) = Function(f, s) FormControls(f).First(Function(o) o.Text = s).Parent.Controls.OfType(Of System.Windows.Forms.TextBox)().First()
        OnForms(Tuple.Create("frmBlockFilter", New Action(Of Object)(Sub(f)
                                                                         FormControls(f).OfType(Of System.Windows.Forms.Button)().First(Function(o) o.Text = "Add Filter").PerformClick()
                                                                         delCondition(f, "Long condition:").Text = "Close > 111"
                                                                         delCondition(f, "Short condition:").Text = "Close < 100"
                                                                         FormControls(f).OfType(Of System.Windows.Forms.Button)().First(Function(o) o.Text = "&OK").PerformClick()
                                                                     End Sub)),
                Tuple.Create("Form", New Action(Of Object)(Sub(f)
                                                               FormControls(f).OfType(Of System.Windows.Forms.TextBox)().First().Text = "Level"
                                                               FormControls(f).OfType(Of System.Windows.Forms.Button)().First(Function(o) o.Text = "OK").PerformClick()
                                                           End Sub)))
        Start.modScreens.ShowStrategyScreen("NSVotingEngine.frmBlockFilter", {Path.GetFileNameWithoutExtension(sFile), "Filter1"})
        Dim asLines() As String = RunStrategies(afClose, sFile)
        File.Delete(sFile)
        Directory.Delete(Path.Combine(StartTests.AppFolder(), "VBA", "Strategies", Path.GetFileNameWithoutExtension(sFile)), True)
        Dim asKept() As String = asVote.Where(Function(v) If(v.EndsWith(" LONG"), afClose(CInt(v.Split(" "c)(0))) > 111, afClose(CInt(v.Split(" "c)(0))) < 100)).ToArray()
        Assert.Equal("Filter1", asLines(0))
        Assert.NotEqual(asVote.Length, asKept.Length)
        Assert.Equal(asKept, asLines.Skip(1))
    End Sub

    ' "Systems" with "Exit at the next pivot point" unchecked in its form (show
    ' NSVotingEngine.frmBlockSystemTesting Strategy Systems1) measures each system's trade to its
    ' reversing signal ("Exit on reversing signals", checked by default): the vote keeps all of
    ' MV2-C's signals, the opposite ones too
    <Fact>
    Public Sub SystemsExitingOnReversingSignalsKeepTheOppositeSignals()
        Dim afClose() As Single = Swings(120)
        Dim sFile As String = UserStrategy(MV2C, SYSTEMS)
        OnForms(Tuple.Create("frmBlockSystemTesting", New Action(Of Object)(Sub(f)
                                                                               FormControls(f).OfType(Of System.Windows.Forms.CheckBox)().First(Function(o) o.Text = "Exit at the next pivot point").Checked = False
                                                                               FormControl(f, "cmdOK").PerformClick()
                                                                           End Sub)))
        Start.modScreens.ShowStrategyScreen("NSVotingEngine.frmBlockSystemTesting", {Path.GetFileNameWithoutExtension(sFile), "Systems1"})
        Dim asLines() As String = RunStrategies(afClose, sFile)
        File.Delete(sFile)
        Dim asSystem() As String = StartTests.RunOn("BraveLor.CSystemMV2C", afClose).Where(Function(s) s.EndsWith("Long") OrElse s.EndsWith("Short")).ToArray()
        Assert.Equal(asSystem.Select(Function(s) s.ToUpper()), asLines.Where(Function(s) s.EndsWith(" LONG") OrElse s.EndsWith(" SHORT")))
    End Sub

    ' "Orders" with its re-entry set in its form (show NSVotingEngine.frmBlockStops Strategy
    ' Orders1): "Re-enter trades if stopped out", once (N-Times, 1 by default), at any loss (Max
    ' Loss 100000), while the stop's exit is within 10 bars of the signal that began the trade (Time
    ' Limit). The shorts, stopped by Fixed Loss 8 bars after their signals, are entered again on the
    ' bar after their exit at the exit bar's close, and the re-entry, stopped at once, is not; the
    ' longs, stopped by Rule of Eights 12 bars after theirs, are not
    <Fact>
    Public Sub OrdersReEntersTheTradesItsStopsEndByItsReEntryRule()
        Dim afClose() As Single = Swings(120)
        Dim sFile As String = UserStrategy(MV2C, SYSTEMS)
        Dim asBefore() As String = RunStrategies(afClose, sFile).Where(Function(s) s.StartsWith("order ")).ToArray()
        OnForms(Tuple.Create("frmBlockStops", New Action(Of Object)(Sub(f)
                                                                        FormControl(f, "optReentryReenter").Checked = True
                                                                        Dim oGrid As C1.Win.C1TrueDBGrid.C1TrueDBGrid = FormControl(f, "tdbReEntryParameters")
                                                                        oGrid.Row = 1
                                                                        oGrid.Columns("Default").Value = 100000.0F
                                                                        oGrid.Row = 2
                                                                        oGrid.Columns("Default").Value = 10.0F
                                                                        FormControl(f, "cmdOK").PerformClick()
                                                                    End Sub)))
        Start.modScreens.ShowStrategyScreen("NSVotingEngine.frmBlockStops", {Path.GetFileNameWithoutExtension(sFile), "Orders1"})
        Dim asAfter() As String = RunStrategies(afClose, sFile).Where(Function(s) s.StartsWith("order ")).ToArray()
        File.Delete(sFile)
        Dim asExpected As New List(Of String)
        For Each sOrder As String In asBefore
            Dim asPart() As String = sOrder.Split(" "c)
            asExpected.Add(asPart(1) & " " & asPart(2))
            If CInt(asPart(6)) - (CInt(asPart(2)) - 1) < 10 Then asExpected.Add(asPart(1) & " " & (CInt(asPart(6)) + 1))
        Next
        Assert.Equal({"Short", "Long", "Short", "Long", "Short"}, asBefore.Select(Function(s) s.Split(" "c)(1)))
        Assert.Equal(asExpected, asAfter.Select(Function(s) s.Split(" "c)(1) & " " & s.Split(" "c)(2)))
        For n As Integer = 1 To asAfter.Length - 1
            Dim asPart() As String = asAfter(n).Split(" "c), nExit As Integer = CInt(asAfter(n - 1).Split(" "c)(6))
            If CInt(asPart(2)) = nExit + 1 Then Assert.Equal(afClose(nExit), CSng(Val(asPart(4))), 3)
        Next
    End Sub

    ' "TradePlans" on the plan of the template that ships (096's Market, made by the template
    ' manager's New: a market entry leading to the plan's final step), the start's default: a new
    ' block takes it and keeps it in the strategy file. The first vote enters on the next bar at its
    ' open (the order's value signed by its side) and is held to the last bar
    <Fact>
    Public Sub TradePlansEntersTheVoteByItsTemplatesPlan()
        Dim sStrategy As String = NewStrategy(MV2C, {"NSVotingEngine.CBlockTradePlans"}.Concat(SYSTEMS.Skip(1)).ToArray())
        Dim afClose() As Single = Swings(120)
        Dim asLines() As String = RunStrategies(afClose, sStrategy)
        Dim asVote() As String = RunStrategies(afClose, NewStrategy(MV2C, SYSTEMS.Skip(1).ToArray())).Skip(1).First().Split(" "c)
        Dim nEntry As Integer = CInt(asVote(0)) + 1, fSide As Single = If(asVote(2) = "LONG", 1, -1)
        Assert.Equal({"TradePlans1", String.Join(" ", asVote), nEntry & " " & asLines(2).Split(" "c)(1) & " ORDER: Enter " & If(fSide > 0, "Long", "Short") & ";Trade Plan", "119 2024-04-29 EXIT: In Trade"}, asLines.Take(4))
        Dim asOrder() As String = asLines.Single(Function(s) s.StartsWith("order ")).Split(" "c)
        Assert.Equal({CStr(nEntry), "119"}, {asOrder(2), asOrder(6)})
        Assert.Equal(fSide * afClose(nEntry), CSng(Val(asOrder(4))), 3)
        Assert.Equal(afClose(119), CSng(Val(asOrder(8))), 3)
    End Sub

    ' The portfolio simulation of a strategy's orders on two symbols (AAA, and BBB at half its
    ' prices), to the bar where both enter (portsim bar=N): the simulation method sizes each entry
    Private Shared Function PortSim(ByVal sMethod As String) As String()
        Dim afClose() As Single = Swings(120), sFolder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Dim sStrategy As String = NewStrategy(MV2C, SYSTEMS)
        Dim asOrder() As String = RunStrategies(afClose, sStrategy).First(Function(s) s.StartsWith("order ")).Split(" "c)
        Directory.CreateDirectory(sFolder)
        StartTests.WriteBars(Path.Combine(sFolder, "AAA.csv"), afClose)
        StartTests.WriteBars(Path.Combine(sFolder, "BBB.csv"), afClose.Select(Function(f) f / 2).ToArray())
        Dim oOut As New StringWriter
        Start.modStart.RunCommand({"portsim", sMethod, sStrategy, Path.Combine(sFolder, "AAA.csv"), Path.Combine(sFolder, "BBB.csv"), "bar=" & asOrder(2)}, oOut)
        Directory.Delete(sFolder, True)
        Return {asOrder(4)}.Concat(oOut.ToString().Split(New String() {Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries).Where(Function(s) s.StartsWith("open ") OrElse s.StartsWith("equity "))).ToArray()
    End Function

    ' Fixed Trade Size: 100 shares of each symbol at its entry price, paid from the cash
    <Fact>
    Public Sub PortfolioSimulationSizesTheEntriesOfTheMarketDate()
        Dim asLines() As String = PortSim("NSVotingEngine.CSimulationFixedTradeSize")
        Dim fPrice As Single = CSng(Val(asLines(0)))
        Assert.Equal(4, asLines.Length)
        Assert.Equal({"open", "AAA", "100"}, asLines(1).Split(" "c).Where(Function(s, n) n <> 2).Take(3))
        Assert.Equal({"open", "BBB", "100"}, asLines(2).Split(" "c).Where(Function(s, n) n <> 2).Take(3))
        Dim afInvested() As Double = asLines.Skip(1).Take(2).Select(Function(s) Val(s.Split(" "c).Last())).ToArray()
        Assert.InRange(afInvested(0), 100 * fPrice - 0.5, 100 * fPrice + 0.5)
        Assert.InRange(afInvested(1), 50 * fPrice - 0.5, 50 * fPrice + 0.5)
        Assert.InRange(Val(asLines(3).Split(" "c)(3)), 99999.5 - afInvested.Sum(), 100000.5 - afInvested.Sum())
    End Sub

    ' % of Equity: each entry buys the whole shares that 10% of the equity pays for
    <Fact>
    Public Sub PercentOfEquitySizesByTheEquityNotByShares()
        Dim asLines() As String = PortSim("NSVotingEngine.CSimulationPercentOfEquity")
        Dim fPrice As Single = CSng(Val(asLines(0)))
        Assert.Equal(CStr(Math.Floor(10000 / fPrice)), asLines(1).Split(" "c)(3))
        Assert.Equal(CStr(Math.Floor(10000 / (fPrice / 2))), asLines(2).Split(" "c)(3))
    End Sub

End Class
