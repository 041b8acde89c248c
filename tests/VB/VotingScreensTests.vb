Imports System.IO
Imports System.Windows.Forms
Imports Xunit

' 100's screens as the start opens them (show NSVotingEngine.X Strategy [Block], modScreens): each
' test answers the dialogs as a user would, through the forms' own handlers, and reads back what the
' code saved.
Public Class VotingScreensTests
    Implements IDisposable

    ' The strategy manager that the start set up as goVote goes with the test (its periods are the
    ' test's; the tests after it take the periods as CProfile.GetPeriod gives them without one)
    Public Sub Dispose() Implements IDisposable.Dispose
        PelviLix.modUtilityMain.goVote = Nothing
    End Sub

    ' Runs each step on the next form of its name that is shown, while the start's dialogs run
    Private Shared Sub OnForms(ByVal ParamArray aoSteps() As Tuple(Of String, Action(Of Object)))
        Dim oSteps As New Queue(Of Tuple(Of String, Action(Of Object)))(aoSteps)
        Dim oIdle As EventHandler = Nothing
        oIdle = Sub(s, e)
                    If oSteps.Count = 0 Then RemoveHandler Application.Idle, oIdle : Exit Sub
                    Dim oForm As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Visible AndAlso f.GetType().Name = oSteps.Peek().Item1)
                    If oForm IsNot Nothing Then oSteps.Dequeue().Item2.Invoke(oForm)
                End Sub
        AddHandler Application.Idle, oIdle
    End Sub

    Private Shared Function [Step](ByVal sForm As String, ByVal delStep As Action(Of Object)) As Tuple(Of String, Action(Of Object))
        Return Tuple.Create(sForm, delStep)
    End Function

    Private Shared Function Control(ByVal oForm As Object, ByVal sName As String) As Object
        Return CType(oForm, Control).Controls.Find(sName, True).First()
    End Function

    Private Shared Function AllControls(ByVal oControl As Control) As IEnumerable(Of Control)
        Return oControl.Controls.Cast(Of Control)().SelectMany(Function(o) {o}.Concat(AllControls(o)))
    End Function

    Private Shared Function StrategyFile(ByVal sName As String) As String
        Return Path.Combine(StartTests.AppFolder(), "Strategies", sName & ".ots")
    End Function

    ' The editor adds Orders, then Systems and Filter each connected to the block selected before
    ' (the block just added), then moves Filter to feed Orders; OK saves the tree. Opened again, the
    ' chart lays the last block out at the bottom and the two that feed it side by side above it.
    <Fact>
    Public Sub TheEditorSavesTheBlocksItAddsConnectsAndMovesAndLaysThemOutAgain()
        Dim sName As String = "T" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim aoLabels() As Control = Nothing
        StartTests.FindPlugins()
        OnForms([Step]("frmStrategyMain", Sub(f)
                                                 f.TestAddingBlock("NSVotingEngine.CBlockStops")
                                                 f.TestAddingBlock("NSVotingEngine.CBlockSystemTesting")
                                                 f.TestAddingBlock("NSVotingEngine.CBlockFilter")
                                                 f.TestMovingBlock("Filter1", "", "", "", "Orders1")
                                                 Control(f, "cmdOK").PerformClick()
                                             End Sub))
        Start.modScreens.ShowStrategyScreen("NSVotingEngine.frmStrategyMain", {sName})

        Using oIni As New PelviLix.CIni(StrategyFile(sName), "_VotingTree")
            Assert.Equal("Orders1", oIni.LoadData("Start", "Section", ""))
            Assert.Equal(2, CInt(oIni.LoadData("Orders1", "NumConnections", 0)))
            Assert.Equal("Systems1", oIni.LoadData("Orders1", "Link_0", ""))
            Assert.Equal("Filter1", oIni.LoadData("Orders1", "Link_1", ""))
            Assert.Equal("NSVotingEngine.CBlockFilter", oIni.LoadData("Filter1", "ProgID", ""))
        End Using

        OnForms([Step]("frmStrategyMain", Sub(f)
                                                 aoLabels = CType(Control(f, "pnlFlowChart"), Control).Controls.Cast(Of Control)().OrderBy(Function(o) o.Name).ToArray()
                                                 Control(f, "cmdCancel").PerformClick()
                                             End Sub))
        Start.modScreens.ShowStrategyScreen("NSVotingEngine.frmStrategyMain", {sName})
        Assert.Equal({"Filter1", "Orders1", "Systems1"}, aoLabels.Select(Function(o) o.Name))
        Assert.Equal(aoLabels(0).Top, aoLabels(2).Top)
        Assert.True(aoLabels(1).Top > aoLabels(0).Bottom)
        Assert.True(aoLabels(2).Left < aoLabels(1).Left AndAlso aoLabels(1).Left < aoLabels(0).Left)
        File.Delete(StrategyFile(sName))
    End Sub

    ' A block's settings form (show ... Strategy Block): the Expectancy block's minimum hit rate
    ' switched on at 55 %, OK; the strategy file then holds the block's new settings (55 % as 0.55)
    <Fact>
    Public Sub ABlocksFormAppliesItsValuesToTheBlockAndTheStrategyFileKeepsThem()
        Dim sName As String = "T" & Guid.NewGuid().ToString("N").Substring(0, 8)
        StartTests.FindPlugins()
        OnForms([Step]("frmStrategyMain", Sub(f)
                                                 f.TestAddingBlock("NSVotingEngine.CBlockStops")
                                                 f.TestAddingBlock("NSVotingEngine.CBlockExpectancy")
                                                 Control(f, "cmdOK").PerformClick()
                                             End Sub))
        Start.modScreens.ShowStrategyScreen("NSVotingEngine.frmStrategyMain", {sName})
        OnForms([Step]("frmBlockExpectancy", Sub(f)
                                                    Control(f, "chkMinHitRate").Checked = True
                                                    Control(f, "numMinHitRate").Value = 55D
                                                    Control(f, "cmdOk").PerformClick()
                                                End Sub))
        Start.modScreens.ShowStrategyScreen("NSVotingEngine.frmBlockExpectancy", {sName, "Expectancy1"})

        Using oIni As New PelviLix.CIni(StrategyFile(sName), "Expectancy1")
            Assert.True(CBool(oIni.LoadData("General", "MinHitRateEnabled", False)))
            Assert.Equal(0.55F, CSng(oIni.LoadData("General", "MinHitRate", 0.0F)), 3)
        End Using
        File.Delete(StrategyFile(sName))
    End Sub

    ' The Orders block's form (show ... Strategy Orders1): on its Exits page the first stop enabled
    ' in the stops' grid, its first parameter's default set to 7 in the parameters' grid and exits
    ' by Stop market, OK; the strategy file then holds the stop enabled, its parameter's new
    ' default and the exit execution (Stop market, 2)
    <Fact>
    Public Sub TheOrdersFormAppliesItsGridsAndExecutionToTheBlockAndTheStrategyFileKeepsThem()
        Dim sName As String = "T" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim sStop As String = Nothing, sParameter As String = Nothing
        StartTests.FindPlugins()
        OnForms([Step]("frmStrategyMain", Sub(f)
                                                 f.TestAddingBlock("NSVotingEngine.CBlockStops")
                                                 Control(f, "cmdOK").PerformClick()
                                             End Sub))
        Start.modScreens.ShowStrategyScreen("NSVotingEngine.frmStrategyMain", {sName})
        OnForms([Step]("frmBlockStops", Sub(f)
                                               Dim oStops As C1.Win.C1TrueDBGrid.C1TrueDBGrid = Control(f, "tdbStops")
                                               Dim oParameters As C1.Win.C1TrueDBGrid.C1TrueDBGrid = Control(f, "tdbParameters")
                                               sStop = oStops.Columns("Stop").Value
                                               oStops.Columns("Enabled").Value = True
                                               oParameters.Row = 0
                                               sParameter = oParameters.Columns("Parameter").Value
                                               oParameters.Columns("Default").Value = 7.0F
                                               AllControls(f).OfType(Of RadioButton)().First(Function(o) o.Text = "Stop market").Checked = True
                                               Control(f, "cmdOK").PerformClick()
                                           End Sub))
        Start.modScreens.ShowStrategyScreen("NSVotingEngine.frmBlockStops", {sName, "Orders1"})

        Using oIni As New PelviLix.CIni(StrategyFile(sName), "Orders1")
            Assert.Equal(2, CInt(oIni.LoadData("Execution", "ExitExecution", 0)))
        End Using
        Using oConn As New PelviLix.CADOConnection(PelviLix.CADOConnection.FormatDSNJET(StrategyFile(sName)))
            Assert.True(CBool(oConn.GetDataTable("SELECT * FROM [Orders1_Stops]", "Stops").Select("Stop = '" & sStop & "'").Single()("Enabled")))
            Assert.Equal(7.0F, CSng(oConn.GetDataTable("SELECT * FROM [Orders1_Parameters]", "Parameters").Select("Stop = '" & sStop & "' AND ParameterName = '" & sParameter & "'").Single()("DefaultValue")))
        End Using
        File.Delete(StrategyFile(sName))
    End Sub

    ' A vote probe (show ... Strategy Block bar) on a run of the start's sample strategy on its bars:
    ' at bar 31 the vote block's probe counts its two systems as sources and the one that voted, a
    ' long (RSI-C's, the strategy's long signal of that bar)
    <Fact>
    Public Sub TheVoteProbeCountsTheVotesOfTheRunAtItsBar()
        Dim sName As String = "T" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim asCounts() As String = Nothing
        StartTests.FindPlugins()
        File.Copy(StrategyFile("Sample"), StrategyFile(sName))
        OnForms([Step]("frmBlockClassicOTVotingProbe", Sub(f)
                                                              asCounts = {"lblNumSignals", "lblNumLongs", "lblNumShorts", "LblNumSources"}.Select(Function(s) CStr(Control(f, s).Text)).ToArray()
                                                              Control(f, "cmdOK").PerformClick()
                                                          End Sub))
        Start.modScreens.ShowStrategyScreen("NSVotingEngine.frmBlockClassicOTVotingProbe", {sName, "Vote1", "31"})
        File.Delete(StrategyFile(sName))
        Assert.Equal({"# of Signals: 1", "# of Long Signals: 1", "# of Short Signals: 0", "# of Sources: 2"}, asCounts)
    End Sub

    ' The Classic Confirmation probe (show ... Strategy Confirm1 bar) on a run of Orders, Confirm,
    ' Vote and Systems on the start's bars: at bar 31 the vote below (Systems' RSI-C) brings a long
    ' that the block's own systems confirm within its tolerance (a bar before): RSI-C's long at the
    ' bar counts, MV2-C, silent in the window, is listed as a source without a vote; the result long
    <Fact>
    Public Sub TheConfirmationProbeCountsTheSourcesThatConfirmTheVoteWithinTheTolerance()
        Dim sName As String = "T" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim asLabels() As String = Nothing, aoRows()() As Object = Nothing
        Dim colParam As SortedList = StrategiesTests.Setting("Systems1", StrategiesTests.Setting("RSI-C", StrategiesTests.Setting("Enabled", True, "Optimize", False)),
                                                             "Confirm1", StrategiesTests.Setting("RSI-C", StrategiesTests.Setting("Enabled", True, "Optimize", False), "MV2-C", StrategiesTests.Setting("Enabled", True, "Optimize", False)))
        Dim sFile As String = StrategiesTests.NewStrategy(colParam, "NSVotingEngine.CBlockStops", "NSVotingEngine.CBlockClassicConfirmation", "NSVotingEngine.CBlockClassicOTVoting", "NSVotingEngine.CBlockSystemTesting")
        File.Move(sFile, StrategyFile(sName))
        OnForms([Step]("frmBlockClassicConfirmationProbe", Sub(f)
                                                                  asLabels = {"lblToleranceBefore", "lblLongs", "lblShorts"}.Select(Function(s) CStr(Control(f, s).Text)).ToArray()
                                                                  aoRows = CType(Control(f, "tdbConfirm").DataSource, DataTable).Rows.Cast(Of DataRow)().Select(Function(o) o.ItemArray).ToArray()
                                                                  Control(f, "cmdOK").PerformClick()
                                                              End Sub))
        Start.modScreens.ShowStrategyScreen("NSVotingEngine.frmBlockClassicConfirmationProbe", {sName, "Confirm1", "31"})
        File.Delete(StrategyFile(sName))
        Assert.Equal({"Before Signal: 1", "# of Longs: 1", "# of Shorts: 0"}, asLabels)
        Assert.Equal({"MV2-C-D|", "Result|1", "RSI-C-D|1", "Signal|1"}, aoRows.Select(Function(a) a(0) & "|" & a(2).ToString()).OrderBy(Function(s) s))
    End Sub

    ' The ITS editor's new method (show NSVotingEngine.frmITSEditor, New, a name and the first
    ' allocation method): in the method editor the default market state's first allocation ratio
    ' (Max Positions) gets the default 10, Save; the method's file keeps it with the state's ratios
    <Fact>
    Public Sub TheITSMethodEditorAppliesTheAllocationParametersAndTheMethodFileKeepsThem()
        Dim sName As String = "T" & Guid.NewGuid().ToString("N").Substring(0, 8)
        StartTests.FindPlugins()
        OnForms([Step]("frmITSEditor", Sub(f)
                                              Control(f, "cmdNewMethod").PerformClick()
                                              f.Close()
                                          End Sub),
                [Step]("frmITSAddMethod", Sub(f)
                                                 Control(f, "txtName").Text = sName
                                                 Control(f, "cmbAllocationMethods").SelectedIndex = 0
                                                 Control(f, "cmdSave").PerformClick()
                                             End Sub),
                [Step]("frmITSMethodEditor", Sub(f)
                                                    Dim oGrid As C1.Win.C1TrueDBGrid.C1TrueDBGrid = Control(f, "tdbAllocationParameters")
                                                    oGrid.Row = 0
                                                    oGrid.Columns("Default").Value = 10.0F
                                                    Control(f, "cmdSave").PerformClick()
                                                End Sub))
        Start.modStart.Show("NSVotingEngine.frmITSEditor")

        Dim sFile As String = Directory.GetFiles(Path.Combine(StartTests.AppFolder(), "ITS"), sName & ".*").Single()
        Dim oRatio As XElement = XDocument.Load(sFile).Descendants("AllocationRatios").Single().Descendants("Parameter").First()
        File.Delete(sFile)
        Assert.Equal("Max Positions", oRatio.Attribute("Name").Value)
        Assert.Equal("10", oRatio.Attribute("Def").Value)
    End Sub

    ' The ITS editor's New with an empty name: Save warns and the dialog stays open (its Cancel then
    ' closes it), and no method is opened
    <Fact>
    Public Sub AddMethodWithAnEmptyNameStaysOpenAndOpensNoMethod()
        Dim sWarning As String = Nothing
        StartTests.FindPlugins()
        OnForms([Step]("frmITSEditor", Sub(f)
                                              Control(f, "cmdNewMethod").PerformClick()
                                              f.Close()
                                          End Sub),
                [Step]("frmITSAddMethod", Sub(f) Control(f, "cmdSave").PerformClick()),
                [Step]("frmITSAddMethod", Sub(f)
                                                 sWarning = Control(f, "lblWarning").Text
                                                 Control(f, "cmdClose").PerformClick()
                                             End Sub))
        Start.modStart.Show("NSVotingEngine.frmITSEditor")
        Assert.Equal("Please enter a name.", sWarning)
    End Sub

    ' BrivaNo's settings dialog given a profile that the service's list lacks (none selected), OK:
    ' its values are no profile (an empty name) and the train box as it was set
    <Fact>
    Public Sub TheBrivaNoDialogWithNoProfileSelectedGivesAnEmptyProfile()
        Dim aoValues() As Object = Nothing
        StartTests.FindPlugins()
        OnForms([Step]("frmBlockBrivaNo", Sub(f)
                                                 Dim sProfile As String = Nothing, bTrain As Boolean
                                                 f.Initialize({"A", "B"}, "C", True)
                                                 Try
                                                     f.GetValues(sProfile, bTrain)
                                                     aoValues = {sProfile, bTrain}
                                                 Catch ex As Exception
                                                     aoValues = {ex.GetType().Name}
                                                 End Try
                                                 Control(f, "cmdOk").PerformClick()
                                             End Sub))
        Start.modStart.Show("NSVotingEngine.frmBlockBrivaNo")
        Assert.Equal({"", True}, aoValues)
    End Sub

    ' The indicator selection asked to leave price indicators out (Initialize's False) lists the
    ' engine's indicators (CCI among them) but not those of the price (Close Price)
    <Fact>
    Public Sub TheIndicatorSelectionWithoutPriceIndicatorsListsNoPriceIndicator()
        Dim asListed() As String = Nothing
        StartTests.FindPlugins()
        OnForms([Step]("frmIndicatorSelection", Sub(f)
                                                       f.Initialize(Nothing, False, "Indicator", "Name:", "")
                                                       asListed = CType(Control(f, "cmbIndicators"), ComboBox).Items.Cast(Of Object)().Select(Function(o) CStr(o)).ToArray()
                                                       Control(f, "cmdCancel").PerformClick()
                                                   End Sub))
        Start.modStart.Show("NSVotingEngine.frmIndicatorSelection")
        Assert.Contains("CCI", asListed)
        Assert.DoesNotContain("Close Price", asListed)
    End Sub

    ' The market balance form on a stored filter, Save with a formula that does not compile (the
    ' compile error answered), then Cancel: the market filters are compiled again from the stored
    ' ones, so their project compiles
    <Fact>
    Public Sub CancelAfterAFailedSaveRestoresTheMarketFilters()
        Dim sName As String = "T" & Guid.NewGuid().ToString("N").Substring(0, 8), sErrors As String = Nothing
        StartTests.FindPlugins()
        NSVotingEngine.CDSSSignalRankManager.Instance.Load(PelviLix.modAppUtils.UserAppPath & "\DSS\SignalRanks")
        Dim oFilters As NSVotingEngine.CDSSMarketFilterManager = NSVotingEngine.CDSSMarketFilterManager.Instance
        oFilters.Load(PelviLix.modAppUtils.UserAppPath & "\DSS\MarketBalance")
        Dim oFilter As New NSVotingEngine.CDSSMarketFilter(sName) With {.Formula = "Close", .MaxLongs = 2, .Symbol = ""}
        oFilter.Save(oFilters.GetMarketFilterFileName(sName))
        oFilters.AddMarketFilter(oFilter)
        Try
            OnForms([Step]("frmDSSMarketFilter", Sub(f)
                                                        Control(f, "txtName").Text = sName
                                                        Control(f, "txtSymbol").Text = "X"
                                                        Control(f, "txtMaxLongs").Text = "1"
                                                        Control(f, "txtMaxShorts").Text = "1"
                                                        CType(Control(f, "pnlVBAFormula"), Control).Controls(0).Text = "Close +"
                                                        Control(f, "btnOK").PerformClick()
                                                        Control(f, "btnCancel").PerformClick()
                                                        f.Close()
                                                    End Sub),
                    [Step]("MessageBoxForm", Sub(f) f.Close()))
            Start.modStart.Show("NSVotingEngine.frmDSSMarketFilter")
            Assert.True(CALMEVIA.CIDE.GetInstance.Compile(CallaRo.enuVBACompileProject.ProjectMarketFilters, "", False, False, False, False, Now, sErrors), sErrors)
        Finally
            oFilters.RemoveMarketFilter(sName)
            For Each sScript As String In Directory.GetFiles(Path.Combine(StartTests.AppFolder(), "VBA"), "__" & sName & "*", SearchOption.AllDirectories)
                File.Delete(sScript)
            Next
            oFilters.Compile()
        End Try
    End Sub

End Class
