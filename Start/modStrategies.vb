Option Strict Off
Option Explicit On

Imports System.IO
Imports CallaRo

''' <summary>
''' The strategy engine's runs for a symbol, as the platform ran them: the strategy manager (100's
''' CStrategyManager, the program's goVote) set up on the start's profile, the bar file's period and
''' the profile's results database; each strategy file added to it (a CStrategyMain, whose settings
''' it loads with the profile's and the results database's paths); then one strategy analysed on the
''' bars, or the manager's vote over several. The engine is late bound, as the start loads it.
''' </summary>
Public Module modStrategies

    ''' <summary>The strategy manager, set up as the platform's goVote: its profile, the bars' period, the trade-plan manager</summary>
    Public Function StrategyManager(ByVal oDP As CDP) As Object
        Dim oVote As Object = modStart.CreateObject("NSVotingEngine.CStrategyManager")
        oVote.ProfilePath = ProfilePath()
        PelviLix.modUtilityMain.goVote = oVote
        modStart.TradePlanManager()
        oVote.LoadSettings("", ProfilePath(), ResultsPath(), "")
        oVote.AddPeriod(New PelviLix.CPeriod(oDP.Periodicity, oDP.Compression))
        Return oVote
    End Function

    ''' <summary>The start's profile, and the results database the strategies' results go to</summary>
    Public Function ProfilePath() As String
        Return Path.Combine(PelviLix.modAppUtils.UserAppPath, "PROFILES", "Start.otp")
    End Function

    Public Function ResultsPath() As String
        Return Path.Combine(PelviLix.modAppUtils.UserAppPath, "Results", "Start.otr")
    End Function

    ''' <summary>The bars of a file with their profit data, as the platform's data manager gave them</summary>
    Public Function LoadBars(ByVal sBarFile As String) As CDP
        Dim oMgr As New CBarFileDPMgr(Path.GetDirectoryName(Path.GetFullPath(sBarFile)))
        modMain.goIOTDPMgr = oMgr
        Dim oDP As CDP = oMgr.LoadBarFile(sBarFile)
        oDP.ProfitData = PelviLix.CProfitData.GetProfitData(Nothing, oDP)
        Return oDP
    End Function

    ''' <summary>The profile's analysis settings for the bars' period</summary>
    Public Function AnalyzeSettings(ByVal oDP As CDP) As TypeAnalyzeSettings
        Dim tSettings As TypeAnalyzeSettings = Nothing
        PelviLix.modUtilityMain.goProfile.LoadAnalysisSettings()
        PelviLix.modUtilityMain.goProfile.LoadTestSettings()
        PelviLix.modUtilityMain.goProfile.GetAnalyzeSettings(Nothing, oDP.Periodicity, oDP.Compression, tSettings)
        Return tSettings
    End Function

    ''' <summary>
    ''' Runs the strategy files on the bars: one through its CStrategyMain, several through the
    ''' manager's vote (each strategy's signals then follow the manager's); prints the voted signals
    ''' and the orders
    ''' </summary>
    Public Function Strategy(ByVal asFiles() As String, ByVal sBarFile As String, ByVal oOut As TextWriter) As CVotingSignalsBase
        Dim oDP As CDP = LoadBars(sBarFile)
        Dim oVote As Object = StrategyManager(oDP)
        Dim tSettings As TypeAnalyzeSettings = AnalyzeSettings(oDP)
        Dim oSymbol As New PelviLix.CSymbol
        Dim oSignals As CVotingSignalsBase = Nothing
        Dim oStrategy As Object = Nothing
        oSymbol.Initialize(oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, "Start")
        For Each sFile As String In asFiles
            oStrategy = oVote.AddStrategy(Path.GetFullPath(sFile), True)
            ' Its scripts (a Filter's conditions ...) compiled where out of date, as the manager's load compiled them (LoadVerifyCompileStrategy)
            Dim sName As String = Path.GetFileNameWithoutExtension(sFile)
            If CALMEVIA.CIDE.GetInstance().MustCompileProject(sName, enuVBACompileProject.Strategy, True, PelviLix.modDBUtils.RoundDateToSeconds(oStrategy.SettingsDate), New List(Of String)) Then oStrategy.CompileStrategy(sName, True, False)
        Next
        If asFiles.Length = 1 Then
            oStrategy.Analyze(oDP, oDP.Periodicity, oDP.Compression, 0, oDP.NumRec, False, tSettings, oSymbol, Nothing, oSignals, Nothing, Nothing)
            ' Its statistics, as the manager's analysis takes them after each strategy's (CalcVotedStatistics
            ' over the settings' test ranges): the orders saved from them carry their bars per year
            Dim nBegBT, nLenBT, nBegFT, nLenFT As Integer
            PelviLix.CStrategyBlockUtils.GetOptimizationIntervals(oDP, tSettings, nBegBT, nLenBT, nBegFT, nLenFT)
            oSignals.CalcVotedStatistics(oDP, oDP.TradePeriodPC.NumBarsPerYear, oSymbol, oDP.ProfitData, oDP.Periodicity, oDP.Compression, If(tSettings.bStatsAtLastBar, oDP.NumRec - 1, oDP.FindRecordByDate(tSettings.dStatsDate)), nBegBT, nLenBT, nBegFT, nLenFT, False, tSettings)
            PrintSignals(oSignals, oDP, oOut)
        Else
            tSettings.nAnalyzedStrategies = enuAnalyzedStrategies.acAllUsing
            oVote.Analyze(oDP, oDP.Periodicity, oDP.Compression, 0, oDP.NumRec, False, tSettings, oSymbol, Nothing, oSignals, Nothing)
            PrintSignals(oSignals, oDP, oOut)
            For n As Integer = 0 To oSignals.NumChildSignals - 1
                PrintSignals(oSignals(n), oDP, oOut)
            Next
        End If
        Return oSignals
    End Function

    ''' <summary>
    ''' The signals' name (a strategy's, or "All Strategies" for the manager's vote), each voted
    ''' signal (bar, date, its parts as the engine names them) and each order: direction, entry bar,
    ''' date and price, exit bar, date and price, and the stops active at the exit with their levels
    ''' </summary>
    Private Sub PrintSignals(ByVal oSignals As CVotingSignalsBase, ByVal oDP As CDP, ByVal oOut As TextWriter)
        Dim anSig() As Integer = Nothing, anRec() As Integer = Nothing
        Dim atInfo() As TypePatternSystemInfo = Nothing, anLong() As Short = Nothing, anShort() As Short = Nothing
        Dim aoOrders() As COrderStrategy = Nothing
        oOut.WriteLine(If(oSignals.UniqueId = "", "All Strategies", oSignals.UniqueId))
        For n As Integer = 0 To oSignals.VotedSignals(oDP.Periodicity, oDP.Compression, anSig, anRec, atInfo, anLong, anShort) - 1
            oOut.WriteLine("{0} {1:yyyy-MM-dd} {2}", anRec(n), oDP.Date(anRec(n)), PelviLix.modSignals.SigMaskToString(anSig(n)).TrimEnd(","c))
        Next
        For n As Integer = 0 To oSignals.GetOrders(oDP.Periodicity, oDP.Compression, aoOrders) - 1
            With aoOrders(n)
                oOut.Write(String.Format(Globalization.CultureInfo.InvariantCulture, "order {0} {1} {2:yyyy-MM-dd} {3} exit {4} {5:yyyy-MM-dd} {6}", If(.bLong, "Long", "Short"), .nEntryRec, oDP.Date(.nEntryRec), .fEntryValue, .nExitRec, oDP.Date(.nExitRec), .fExitValue))
                If .asStops IsNot Nothing Then
                    For nStop As Integer = 0 To .asStops.Length - 1
                        If .abStopActive(nStop) Then oOut.Write(String.Format(Globalization.CultureInfo.InvariantCulture, " {0} {1}", .asStops(nStop), .afStopLevels(nStop)))
                    Next
                End If
                oOut.WriteLine()
            End With
        Next
    End Sub

    ''' <summary>
    ''' The portfolio simulation (100's CEquity) of a strategy's orders on the bars of several
    ''' symbols, as the engine's right-edge run starts it (CEquity.RunMethodOnRightEdge, without the
    ''' broker's account and positions): the strategy run on each bar file and its orders saved to
    ''' the results database (the signals' SaveOrders); the ITS method of that name (CITSManager's),
    ''' else a method of one market state that trades the strategy with the simulation method named
    ''' (one of CITSManager.AllocationMethods); with nBar -1 the run over the bars' dates
    ''' (SimulationRun), else the method's last run set to the first bar, so the run goes from there
    ''' to the market date (bar nBar's; RunMethodRightEdgeEx) on the starting equity. Prints its
    ''' log, the opening orders (the entries of the market date, sized by the simulation method) and
    ''' the ending equity, cash and invested.
    ''' </summary>
    Public Function PortfolioSimulation(ByVal sAllocation As String, ByVal sFile As String, ByVal asBarFiles() As String, ByVal nBar As Integer, ByVal dEquity As Decimal, ByVal oOut As TextWriter) As String
        Dim oDP As CDP = Nothing, oSignals As CVotingSignalsBase = Nothing
        PelviLix.modUtility.OpenDBResults(ResultsPath())
        Directory.CreateDirectory(Path.Combine(PelviLix.modAppUtils.UserAppPath, "ITS", "Log"))
        PelviLix.modUtilityMain.goGlobals.gdbProfile = New PelviLix.CADOConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & PelviLix.modUtilityMain.goProfile.ProfileDatabase)
        For Each sBarFile As String In asBarFiles
            oSignals = Strategy({sFile}, sBarFile, TextWriter.Null)
            ' The strategy's orders of earlier runs (other symbols' too) cleared before this run's are saved
            If sBarFile Is asBarFiles(0) Then PelviLix.modUtilityMain.goVote.DeleteStrategyOrders(PelviLix.modUtilityMain.goProfile.Name, oSignals.UniqueId)
            oDP = LoadBars(sBarFile)
            oSignals.SaveOrders(oDP, PelviLix.modUtilityMain.goProfile.Name, oDP.Periodicity, oDP.Compression, AnalyzeSettings(oDP))
        Next
        Dim oEngine As Reflection.Assembly = PelviLix.modUtilityMain.goVote.GetType().Assembly
        Dim oITS As Object = oEngine.GetType("NSVotingEngine.CITSManager").GetProperty("Instance").GetValue(Nothing)
        Dim oMethodType As Type = oEngine.GetType("NSVotingEngine.CITSMethod")
        Dim oMethod As Object = Nothing
        If Not oITS.TryGetMethod(sAllocation, oMethod) Then
            oMethod = Activator.CreateInstance(oMethodType, "Start", [Enum].ToObject(oMethodType.GetNestedType("enuITSMethodType"), 1))
            Dim oAllocation As CSimulationMethodBase = CType(oITS.AllocationMethods, IEnumerable(Of CSimulationMethodBase)).First(Function(o) o.GetType().FullName = sAllocation)
            Dim oState As Object = Activator.CreateInstance(oEngine.GetType("NSVotingEngine.CITSMarketState"), "Default", oMethod, oAllocation.Clone(True))
            oState.StrategiesMethod = 2
            oState.Strategies.Add(Activator.CreateInstance(oEngine.GetType("NSVotingEngine.CITSMarketState+CStrategyRecord"), oSignals.UniqueId, True, True))
            oMethod.AddMarketState(oState)
        End If
        Dim oEquity As Object = Activator.CreateInstance(oEngine.GetType("NSVotingEngine.CEquity"), PelviLix.modUtility.goDBResults())
        If nBar < 0 Then Return SimulationRun(oEquity, oMethod, oDP, dEquity, oOut)
        PelviLix.modUtilityMain.goProfileIni.SaveData("AutoTrade", oMethod.Name & "_LastMarketStateDate", oDP.Date(0))
        Dim listClosing As Object = Nothing, listOpening As Object = Nothing, sbLog As Text.StringBuilder = Nothing
        Dim dEndingEquity As Decimal, dEndingCash As Decimal, dEndingInvested As Decimal, fLeverage As Single
        oEquity.RunMethodRightEdgeEx(oMethod, modMain.goIOTDPMgr, Nothing, oDP.Date(If(nBar < 0, oDP.NumRec - 1, nBar)), oDP.Periodicity, oDP.Compression, oDP.Periodicity, oDP.Compression, False, True, True,
                                     dEquity, dEquity, 0D, True, 1.0F, CSng(dEquity), Activator.CreateInstance(GetType(Dictionary(Of,)).MakeGenericType(GetType(String), oEngine.GetType("NSVotingEngine.CEquity+CGenericPositionInfo"))),
                                     listClosing, listOpening, dEndingEquity, dEndingCash, dEndingInvested, fLeverage, sbLog)
        oOut.Write(sbLog.ToString())
        For Each oOrder As Object In listOpening
            oOut.WriteLine(String.Format(Globalization.CultureInfo.InvariantCulture, "open {0} {1} {2} at {3:0.00} investment {4:0.00}", oOrder.Symbol, oOrder.Legs(0).Action, oOrder.Legs(0).Shares, oOrder.Legs(0).Price, oOrder.Investment))
        Next
        oOut.WriteLine(String.Format(Globalization.CultureInfo.InvariantCulture, "equity {0} cash {1} invested {2}", dEndingEquity, dEndingCash, dEndingInvested))
        Return sbLog.ToString()
    End Function

    ''' <summary>
    ''' The portfolio simulation over the bars' dates (CEquity.RunSimulation) on the profile's
    ''' equity parameters, from dEquity without leverage: prints each entry and exit (date, symbol,
    ''' action, shares, price, investment, net profit, equity), the ending equity and cash and the
    ''' run's statistics.
    ''' </summary>
    Private Function SimulationRun(ByVal oEquity As Object, ByVal oMethod As Object, ByVal oDP As CDP, ByVal dEquity As Decimal, ByVal oOut As TextWriter) As String
        Dim oParameters As CEquityParameters, aoStats() As CEquityStatistics = Nothing
        Using oIni As New PelviLix.CIni(PelviLix.modUtilityMain.goGlobals.gdbProfile.Name, "INI")
            oParameters = oEquity.LoadEquityParameters(oIni, "EquityParameters", Nothing)
        End Using
        With oParameters
            .dblStartingBalance = dEquity : .dblMaxAmount = dEquity : .fLeverage = 1 : .nTestPeriod = enuSimulationPeriod.enuDateRange : .sList = ""
            .nPeriodicity = oDP.Periodicity : .nBasePeriodicity = oDP.Periodicity : .nCompression = oDP.Compression : .nBaseCompression = oDP.Compression
            .dStartDate = oDP.Date(0) : .dEndDate = oDP.Date(oDP.NumRec - 1)
        End With
        oMethod.Enabled = True
        Dim colMethods As Object = Activator.CreateInstance(GetType(List(Of)).MakeGenericType(oMethod.GetType()))
        colMethods.Add(oMethod)
        Dim oRun As CEquityRunDetails = oEquity.RunSimulation(colMethods, oParameters, modMain.goIOTDPMgr, Nothing, aoStats)(0)
        For Each oEntry As CEntryDetails In oRun.aoEntryDetails.Where(Function(o) o IsNot Nothing)
            oOut.WriteLine(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd} {1} {2} {3} at {4:0.00} investment {5:0.00} profit {6:0.00} equity {7:0.00}",
                                         oEntry.TransDate, oEntry.Symbol, oEntry.Action, oEntry.Shares, oEntry.TransPrice, oEntry.Investment, oEntry.NetProfit, oEntry.CurrentEquity))
        Next
        With aoStats(0)
            oOut.WriteLine(String.Format(Globalization.CultureInfo.InvariantCulture, "equity {0:0.00} cash {1:0.00} net profit {2:0.00} ROI {3:0.00}% trades {4} hit rate {5:0.00} max drawdown {6:0.00}%",
                                         .dblEndingEquity, .dblEndingCash, .dblNetProfit, .fROI, .nNumberOfTrades, .dblHR, .fMaxDrawDownPercent))
        End With
        Return String.Empty
    End Function

    ''' <summary>
    ''' The DSS signal ranks and market filters on a strategy's signals: the ranks of
    ''' UserAppPath\DSS\SignalRanks (*.sr.txt) and the filters of DSS\MarketBalance (*.mf.txt),
    ''' loaded and their scripts compiled through 099 as the DSS settings load them (100's
    ''' CDSSSignalRankManager, CDSSMarketFilterManager); the strategy run on the bars as `strategy`
    ''' runs it; then each rank's value at each long and short signal (its longs' or shorts'
    ''' function), the signals in the rank's order, and each market filter's value there (on the
    ''' bars of its symbol beside the bar file, else on these) with its limits.
    ''' </summary>
    Public Sub DSS(ByVal sFile As String, ByVal sBarFile As String, ByVal oOut As TextWriter)
        Dim oSignals As CVotingSignalsBase = Strategy({sFile}, sBarFile, oOut), oDP As CDP = LoadBars(sBarFile)
        Dim oEngine As Reflection.Assembly = PelviLix.modUtilityMain.goVote.GetType().Assembly
        Dim oRanks As Object = oEngine.GetType("NSVotingEngine.CDSSSignalRankManager").GetProperty("Instance").GetValue(Nothing)
        Dim oFilters As Object = oEngine.GetType("NSVotingEngine.CDSSMarketFilterManager").GetProperty("Instance").GetValue(Nothing)
        oRanks.Load(PelviLix.modAppUtils.UserAppPath & "\DSS\SignalRanks")
        oFilters.Load(PelviLix.modAppUtils.UserAppPath & "\DSS\MarketBalance")
        Dim anSig() As Integer = Nothing, anRec() As Integer = Nothing, atInfo() As TypePatternSystemInfo = Nothing, anLong() As Short = Nothing, anShort() As Short = Nothing
        Dim nSignals As Integer = oSignals.VotedSignals(oDP.Periodicity, oDP.Compression, anSig, anRec, atInfo, anLong, anShort)
        Dim listSignals As List(Of Tuple(Of Integer, String)) = Enumerable.Range(0, nSignals).Select(Function(n) Tuple.Create(anRec(n), PelviLix.modSignals.SigMaskToString(anSig(n)).TrimEnd(","c))).Where(Function(t) t.Item2 = "LONG" OrElse t.Item2 = "SHORT").ToList()
        For Each oRank As Object In oRanks.SignalRanks
            For Each sSide As String In {"LONG", "SHORT"}
                Dim afValue() As Single = Values(If(sSide = "LONG", oRank.LongsFunctionInstance, oRank.ShortsFunctionInstance), oDP)
                Dim nOrder As Integer = If(If(sSide = "LONG", oRank.SortingOrderLongsAscending, oRank.SortingOrderShortsAscending), 1, -1)
                For Each t As Tuple(Of Integer, String) In listSignals.Where(Function(o) o.Item2 = sSide).OrderBy(Function(o) nOrder * afValue(o.Item1))
                    oOut.WriteLine(String.Format(Globalization.CultureInfo.InvariantCulture, "rank {0} {1} {2:yyyy-MM-dd} {3} {4}", oRank.Name, t.Item1, oDP.Date(t.Item1), sSide, afValue(t.Item1)))
                Next
            Next
        Next
        For Each oFilter As Object In oFilters.MarketFilters
            Dim oFilterDP As CDP = If(oFilter.Symbol = "", oDP, LoadBars(Path.Combine(Path.GetDirectoryName(Path.GetFullPath(sBarFile)), oFilter.Symbol & ".csv")))
            Dim afValue() As Single = Values(oFilter.FunctionInstance, oFilterDP)
            For Each t As Tuple(Of Integer, String) In listSignals
                oOut.WriteLine(String.Format(Globalization.CultureInfo.InvariantCulture, "filter {0} {1} {2:yyyy-MM-dd} {3} {4} max longs {5} max shorts {6}", oFilter.Name, t.Item1, oDP.Date(t.Item1), t.Item2,
                                             afValue(oFilterDP.FindRecordByDate(oDP.Date(t.Item1))), oFilter.MaxLongs, oFilter.MaxShorts))
            Next
        Next
    End Sub

    ' A DSS script's values on the bars (its compiled function, an indicator)
    Private Function Values(ByVal oFunction As CIndicatorBase, ByVal oDP As CDP) As Single()
        Dim afLong() As Single = Nothing, afShort() As Single = Nothing
        oFunction.GetEntryFilterData(oDP, New GartaRa.CIndicatorLib, afLong, afShort, False)
        Return afLong
    End Function

End Module
