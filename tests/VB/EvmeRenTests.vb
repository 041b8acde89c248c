Imports System.IO
Imports CallaRo
Imports CrystalDecisions.CrystalReports.Engine
Imports EvmeRen
Imports Xunit

' 093_EvmeRen: the orders of a strategy in the results database (saved as 100's strategies save them,
' loaded back, converted, deleted), their statistics against a hand computation, and the reports on them.
Public Class EvmeRenTests
    Implements IDisposable

    Private ReadOnly msFolder As String = Path.Combine(Path.GetTempPath(), "EvmeRenTests" & Guid.NewGuid().ToString("N"))
    Private ReadOnly msUserAppPath As String
    Private ReadOnly moDB As dao.Database
    Private mtSettings As New TypeAnalyzeSettings With {.nLenBT = 100, .nLenFT = 50}

    Public Sub New()
        ' The globals and the profile, as the start sets them; report windows keep their place in the folder's OT.otd
        StartTests.FindPlugins()
        Directory.CreateDirectory(msFolder)
        msUserAppPath = PelviLix.modAppUtils.UserAppPath
        PelviLix.modAppUtils.UserAppPath = msFolder
        moDB = PelviLix.modUtility.goDBEngine().CreateDatabase(Path.Combine(msFolder, "Results.otr"), "")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        moDB.Close()
        PelviLix.modAppUtils.UserAppPath = msUserAppPath
        Directory.Delete(msFolder, True)
    End Sub

    Private Shared Function Plan(ByVal nStep As Integer, ByVal nBar As Integer, ByVal fQuantity As Single, ByVal fPrice As Single) As COrderTradePlan
        Return New COrderTradePlan With {.nLegID = 0, .nStep = nStep, .nTBO = nBar, .dDate = #1/1/2024#.AddDays(nBar), .fQuantity = fQuantity, .fPrice = fPrice,
                                         .bMainSymbol = True, .nSymbolType = enuSymbolType.enuSymbolTypeStock}
    End Function

    ' One executed trade from bar nEntry to bar nExit: its trade plan buys (or sells short) the shares and closes them
    Private Shared Function Order(ByVal bLong As Boolean, ByVal nEntry As Integer, ByVal nExit As Integer, ByVal fShares As Single, ByVal fEntry As Single, ByVal fExit As Single, ByVal fHigh As Single, ByVal fLow As Single) As COrderStrategy
        Dim fQuantity As Single = If(bLong, fShares, -fShares)
        Return New COrderStrategy With {.bLong = bLong, .nEntryRec = nEntry, .nExitRec = nExit, .nEntryExecution = 1, .nExitExecution = 1,
                                        .fEntryValue = fEntry, .fExitValue = fExit, .fHighestHigh = fHigh, .fLowestLow = fLow, .nADV = 70, .sSource = "Advisor",
                                        .aoOrderTradePlan = {Plan(0, nEntry, fQuantity, fEntry), Plan(1, nExit, -fQuantity, fExit)}}
    End Function

    ' The orders of the hand computation (back test bars 0-99, forward test 100-149, 252 bars a year), saved for the strategy:
    '   MSFT back test: long 100 at 10 -> 12 (+200 $, +20 %, 5 bars, low 9: drawdown 10 %), short 100 at 50 -> 45 (+500 $, +10 %,
    '        4 bars, high 52: 4 %), long 100 at 20 -> 19 (-100 $, -5 %, 10 bars, low 17: 15 %); forward test: long 100 at 30 -> 33 (+10 %, 10 bars)
    '   IBM back test: long 10 at 100 -> 98 (-20 $, -2 %, 2 bars, low 97: 3 %)
    Private Sub SaveOrders(ByVal sStrategy As String)
        Dim oProfitData As New PelviLix.CProfitData With {.PriceFactor = 1}
        Dim tStats As New TSTATS With {.BarsPerYear = 252}
        Dim oOrders As New COrders(moDB)

        oOrders.Initialize(sStrategy, "MSFT", "US", "NASDAQ", enuSymbolType.enuSymbolTypeStock, enuPeriodicity.Daily, 1, mtSettings, "")
        oOrders.SaveOrders(Nothing, "MSFT", "US", "NASDAQ", enuSymbolType.enuSymbolTypeStock, oProfitData, 0, 100, 100, 50,
                           {Order(True, 10, 15, 100, 10, 12, 13, 9), Order(False, 20, 24, 100, 50, 45, 52, 44), Order(True, 40, 50, 100, 20, 19, 21, 17),
                            Order(True, 110, 120, 100, 30, 33, 34, 29)}, tStats, mtSettings, False)
        oOrders.Initialize(sStrategy, "IBM", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, enuPeriodicity.Daily, 1, mtSettings, "")
        oOrders.SaveOrders(Nothing, "IBM", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, oProfitData, 0, 100, 100, 50,
                           {Order(True, 50, 52, 10, 100, 98, 101, 97)}, tStats, mtSettings, False)
        oOrders.Dispose()
    End Sub

    Private Function LoadOrders(ByVal sStrategy As String) As COrders
        Dim oOrders As New COrders(moDB)
        oOrders.Initialize(sStrategy, mtSettings, "")
        oOrders.LoadOrders(enuPeriodicity.Daily, 1)
        Return oOrders
    End Function

    <Fact>
    Public Sub OrdersAreSavedAndLoadedBackWithTheirStatistics()
        SaveOrders("S1")
        Dim oOrders As COrders = LoadOrders("S1")
        Const BT As enuTestPeriod = enuTestPeriod.BACKTEST, BOTH As enuTradeTypes = enuTradeTypes.Both

        ' Each symbol's orders came back from their blob
        Assert.Equal(2, oOrders.OrderData.Length)
        Dim oShort As COrderRecord = oOrders.OrderData(0).aoOrders(1)
        Assert.Equal({False, True}, {oShort.IsLong, oShort.aoOrderTradePlan(1).bMainSymbol})
        Assert.Equal({70, 2}, {oShort.nADV, oShort.nNumOrderTradePlan})
        Assert.Equal("Advisor", oShort.sSource)
        Assert.Equal(45.0F, oShort.aoOrderTradePlan(1).fPrice)
        Assert.Equal(#1/21/2024#, oShort.dEntryDate)

        Assert.Equal(4, oOrders.NumberofTrades("", BT, BOTH))
        Assert.Equal(2, oOrders.ProfitableTrades("", BT, BOTH))
        Assert.Equal(50.0F, oOrders.AverageHitRate("", BT, BOTH))
        ' (200 + 500 - 100 - 20) / 4 $ and (20 + 10 - 5 - 2) / 4 %, and per symbol 23 / 2 %
        Assert.Equal(145.0F, oOrders.AverageNetProfit("", BT, BOTH))
        Assert.Equal(5.75F, oOrders.AverageNetProfitPct("", BT, BOTH))
        Assert.Equal(11.5F, oOrders.AverageNetProfitPctSymbol("", BT, BOTH))
        ' (5 + 4 + 10 + 2) / 4 bars; each trade's APR % / bars * 252 weighted by its bars: 252 * 23 / 21
        Assert.Equal(5.25F, oOrders.AverageTradeLength("", BT, BOTH))
        Assert.Equal({10, 2}, {oOrders.LongestTrade("", BT, BOTH), oOrders.ShortestTrade("", BT, BOTH)})
        Assert.Equal(276.0, oOrders.AverageAPR("", BT, BOTH), 3)
        ' Drawdowns 10, 4, 15 and 3 %
        Assert.Equal(15.0, oOrders.WorstWDD("", BT, BOTH), 4)
        Assert.Equal(8.0F, oOrders.AverageWDD("", BT, BOTH))
        ' Won, won, lost (MSFT), lost (IBM)
        Assert.Equal({2, 2}, {oOrders.ConsecutiveWins("", BT, BOTH), oOrders.ConsecutiveLosses("", BT, BOTH)})
        ' Deviations from 5.75: 14.25, 4.25, -10.75, -7.75; sqrt(396.75 / 3)
        Assert.Equal(11.5F, oOrders.StandardDeviation("", BT, BOTH))
        oOrders.Dispose()
    End Sub

    <Fact>
    Public Sub StatisticsFollowDirectionTestPeriodAndSymbol()
        SaveOrders("S1")
        Dim oOrders As COrders = LoadOrders("S1")

        ' Longs: +20, -5, -2 %
        Assert.Equal(3, oOrders.NumberofTrades("", enuTestPeriod.BACKTEST, enuTradeTypes.Long))
        Assert.Equal(33.333, oOrders.AverageHitRate("", enuTestPeriod.BACKTEST, enuTradeTypes.Long), 3)
        Assert.Equal(4.333, oOrders.AverageNetProfitPct("", enuTestPeriod.BACKTEST, enuTradeTypes.Long), 3)
        Assert.Equal(10.0F, oOrders.AverageNetProfitPct("", enuTestPeriod.BACKTEST, enuTradeTypes.Short))
        ' The forward test holds the one trade of +10 %
        Assert.Equal(1, oOrders.NumberofTrades("", enuTestPeriod.FORWARDTEST, enuTradeTypes.Both))
        Assert.Equal(10.0F, oOrders.AverageNetProfitPct("", enuTestPeriod.FORWARDTEST, enuTradeTypes.Both))
        ' MSFT alone, and a list of symbols
        Assert.Equal(3, oOrders.NumberofTrades("MSFT", enuTestPeriod.BACKTEST, enuTradeTypes.Both))
        Assert.Equal(8.333, oOrders.AverageNetProfitPct("MSFT", enuTestPeriod.BACKTEST, enuTradeTypes.Both), 3)
        Assert.Equal(1, oOrders.NumberofTrades("|IBM|AAPL|", enuTestPeriod.BACKTEST, enuTradeTypes.Both))
        Assert.Equal(0, oOrders.NumberofTrades("MSF", enuTestPeriod.BACKTEST, enuTradeTypes.Both))
        oOrders.Dispose()
    End Sub

    <Fact>
    Public Sub OrdersAreConvertedIntoTheirTestPeriods()
        Dim oUnexecuted As COrderStrategy = Order(True, 30, 35, 100, 10, 11, 12, 9)
        oUnexecuted.nEntryExecution = 0
        Dim aoOrders() As COrderStrategy = {Order(True, 10, 15, 100, 10, 12, 13, 9), oUnexecuted, Order(True, 40, 38, 100, 10, 11, 12, 9),
                                            Order(False, 110, 120, 100, 30, 33, 34, 29), Order(True, 160, 170, 100, 30, 33, 34, 29)}
        Dim oOrders As New COrders()
        Dim oProfitData As New PelviLix.CProfitData With {.PriceFactor = 1}

        Dim oData As COrderData = oOrders.ConvertOrders(Nothing, "MSFT", "US", "NASDAQ", enuSymbolType.enuSymbolTypeStock, oProfitData, 0, 100, 100, 50,
                                                        aoOrders, New TSTATS With {.BarsPerYear = 252}, mtSettings, False)
        ' Not entered, or leaving before it entered: dropped; past the forward test: simulation
        Assert.Equal({enuTestPeriod.BACKTEST, enuTestPeriod.FORWARDTEST, enuTestPeriod.SIMULATION}, oData.aoOrders.Select(Function(o) o.nTestPeriod).ToArray())
        Assert.Equal({#1/11/2024#, #4/20/2024#}, {oData.aoOrders(0).dEntryDate, oData.aoOrders(1).dEntryDate})
        Assert.Equal({"MSFT", "252"}, {oData.sSymbol, CStr(oData.nNumBarsPerYear)})
        ' Saved up to the right edge, the last order (still open) is left out
        oData = oOrders.ConvertOrders(Nothing, "MSFT", "US", "NASDAQ", enuSymbolType.enuSymbolTypeStock, oProfitData, 0, 100, 100, 50,
                                      aoOrders, New TSTATS, mtSettings, True)
        Assert.Equal(2, oData.aoOrders.Length)
    End Sub

    <Fact>
    Public Sub OrdersSavedUpToTheRightEdgeAreForwardTestToTheLastBar()
        ' The forward test runs on from the back test to the right edge: past its 50 bars, no simulation
        Dim aoOrders() As COrderStrategy = {Order(True, 10, 15, 100, 10, 12, 13, 9), Order(True, 160, 170, 100, 30, 33, 34, 29), Order(True, 180, 185, 100, 30, 33, 34, 29)}
        Dim oData As COrderData = New COrders().ConvertOrders(Nothing, "MSFT", "US", "NASDAQ", enuSymbolType.enuSymbolTypeStock, New PelviLix.CProfitData With {.PriceFactor = 1}, 0, 100, 100, 50,
                                                              aoOrders, New TSTATS, mtSettings, True)
        Assert.Equal({enuTestPeriod.BACKTEST, enuTestPeriod.FORWARDTEST}, oData.aoOrders.Select(Function(o) o.nTestPeriod).ToArray())
    End Sub

    <Fact>
    Public Sub OrdersAreDeletedBySymbolAndAll()
        SaveOrders("S1")
        Dim oOrders As COrders = LoadOrders("S1")
        Assert.Equal({"IBM", "MSFT"}, oOrders.GetSymbols(enuPeriodicity.Daily, 1))

        oOrders.DeleteSymbolOrders("IBM", "US", enuSymbolType.enuSymbolTypeStock)
        oOrders.LoadOrders(enuPeriodicity.Daily, 1)
        Assert.Equal({"MSFT"}, oOrders.GetSymbols(enuPeriodicity.Daily, 1))
        Assert.Equal(3, oOrders.NumberofTrades("", enuTestPeriod.BACKTEST, enuTradeTypes.Both))

        oOrders.DeleteAllOrders()
        Assert.False(PelviLix.modDBUtils.DAOTableExists(moDB, "Orders_S1"))
        oOrders.Dispose()
    End Sub

    <Fact>
    Public Sub PerformanceDetailGivesTheStatisticsAsReportData()
        SaveOrders("S1")
        Dim oDetail As New CPerformanceDetail(moDB)
        Dim oData As New CSFData

        Assert.True(oDetail.Initialize("Start", "S1", enuPeriodicity.Daily, 1, mtSettings))
        oDetail.GetReportData(oData)
        Dim oBoth As SortedList = oData.GetReportData()("BT Both")
        Assert.Equal({4, 2, 10, 2, 2}, {oBoth("NumberofTrades"), oBoth("NumProfitableTrades"), oBoth("LongestTrade"), oBoth("ConsecutiveWins"), oBoth("ConsecutiveLosses")})
        Assert.Equal({50.0F, 11.5F, 5.75F}, {oBoth("AvgHitRate"), oBoth("AvgNetProfitSymbol"), oBoth("AvgNetProfitTrade")})
        Assert.Equal(15.0, oBoth("WorstDrawDown"), 4)
        Assert.Equal(1, oData.GetReportData()("FT Longs")("NumberofTrades"))
        Assert.Equal(0, oData.GetReportData()("FT Short")("NumberofTrades"))
        oDetail.Dispose()
    End Sub

    ' Runs a call that opens report windows: each report window is read (its report) and closed; a symbol
    ' window gets its first symbol viewed, then is closed
    Private Shared Function ReportsShown(ByVal oCall As Action) As List(Of ReportDocument)
        Dim oReports As New List(Of ReportDocument)
        Dim bViewed As Boolean
        Dim oTimer As New System.Windows.Forms.Timer With {.Interval = 200}
        AddHandler oTimer.Tick,
            Sub()
                Dim oForm As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault()
                If oForm Is Nothing Then Return
                Dim aoControls() As Control = Controls(oForm).ToArray()
                If TypeOf oForm Is frmSymbolReport AndAlso Not bViewed Then
                    bViewed = True
                    Dim oView As Button = aoControls.OfType(Of Button)().First(Function(o) o.Text = "View")
                    oForm.BeginInvoke(New Action(AddressOf oView.PerformClick))
                    Return
                End If
                For Each oViewer As CrystalDecisions.Windows.Forms.CrystalReportViewer In aoControls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)()
                    oReports.Add(CType(oViewer.ReportSource, ReportDocument))
                Next
                oForm.Close()
            End Sub
        oTimer.Start()
        Try
            oCall()
        Finally
            oTimer.Dispose()
        End Try
        Return oReports
    End Function

    Private Shared Iterator Function Controls(ByVal oParent As Control) As IEnumerable(Of Control)
        For Each oControl As Control In oParent.Controls
            Yield oControl
            For Each oChild As Control In Controls(oControl)
                Yield oChild
            Next
        Next
    End Function

    Private Shared Function Parameter(ByVal oReport As ReportDocument, ByVal sName As String) As Object
        Return oReport.ParameterFields.Cast(Of CrystalDecisions.Shared.ParameterField)().First(Function(o) o.Name = sName).CurrentValues
    End Function

    <Fact>
    Public Sub PerformanceSummaryReportShowsEachStrategysFigures()
        Dim oSummary As New CPerformanceSummary(moDB)
        Dim asStrategies() As String = {"S1"}
        ' No strategy has orders yet: no report
        Assert.False(oSummary.Initialize("Start", asStrategies, "", enuPeriodicity.Daily, 1, mtSettings))
        SaveOrders("S1")
        SaveOrders("All Strategies")
        Assert.True(oSummary.Initialize("Start", asStrategies, "", enuPeriodicity.Daily, 1, mtSettings))

        Dim oReports As List(Of ReportDocument) = ReportsShown(Sub() oSummary.GenerateReport(False, enuReportTypes.enuStrategyReport))
        Dim oReport As ReportDocument = Assert.Single(oReports)
        Assert.Equal("Performance Summary Report", Parameter(oReport, "REPORT_TITLE"))
        Assert.Equal("ALL SYMBOLS", Parameter(oReport, "SYMBOL"))
        Dim oTable As DataTable = oReport.DataSource.Tables("Perf_Summ_Both")
        Assert.Equal({"All Strategies", "S1"}, oTable.Rows.Cast(Of DataRow)().Select(Function(o) CStr(o("Item"))).ToArray())
        Dim oRow As DataRow = oTable.Rows(1)
        Assert.Equal({4, 2, 1}, {oRow("BTTotalTrades"), oRow("BTProfitableTrades"), oRow("FTTotalTrades")})
        Assert.Equal({50.0F, 11.5F, 5.75F, 5.25F, 10.0F}, {oRow("BTAvgHitRate"), oRow("BTAvgNetProfitSymbol"), oRow("BTAvgNetProfitTrade"), oRow("BTAvgTradeLength"), oRow("FTAvgNetProfitTrade")})
        Assert.Equal(1, oReport.DataSource.Tables("Perf_Summ_Shorts").Rows(1)("BTTotalTrades"))
    End Sub

    <Fact>
    Public Sub SymbolReportShowsTheChosenSymbolsFigures()
        SaveOrders("S1")
        SaveOrders("All Strategies")
        Dim oDetail As New CPerformanceDetail(moDB)
        Assert.True(oDetail.Initialize("Start", "S1", enuPeriodicity.Daily, 1, mtSettings))

        ' The symbol window lists IBM first
        Dim oReport As ReportDocument = Assert.Single(ReportsShown(Sub() oDetail.GenerateReport(False, enuReportTypes.SymbolPerformance)))
        Assert.Equal("IBM", Parameter(oReport, "SYMBOL"))
        Dim oRow As DataRow = oReport.DataSource.Tables("BT_Perf_Detail_Both").Rows.Cast(Of DataRow)().Single()
        Assert.Equal({1, 0, 2}, {oRow("NumberofTrades"), oRow("NumProfitableTrades"), oRow("LongestTrade")})
        Assert.Equal({-2.0F, 3.0F}, {oRow("AvgNetProfitTrade"), oRow("WorstDrawDown")})
        oDetail.Dispose()
    End Sub

    <Fact>
    Public Sub ReportDataAfterASymbolReportIsForAllSymbols()
        SaveOrders("S1")
        Dim oDetail As New CPerformanceDetail(moDB)
        Assert.True(oDetail.Initialize("Start", "S1", enuPeriodicity.Daily, 1, mtSettings))
        ReportsShown(Sub() oDetail.GenerateReport(False, enuReportTypes.SymbolPerformance))

        ' The four trades of both symbols, not IBM's one
        Dim oData As New CSFData
        oDetail.GetReportData(oData)
        Assert.Equal(4, oData.GetReportData()("BT Both")("NumberofTrades"))
        oDetail.Dispose()
    End Sub

    <Fact>
    Public Sub VotelineReportShowsTheVoteDatabase()
        Dim sAppPath As String = PelviLix.modAppUtils.AppPath
        Dim oVotes As dao.Database = PelviLix.modUtility.goDBEngine().CreateDatabase(Path.Combine(msFolder, "voterept.mdb"), "")
        oVotes.Execute("CREATE TABLE [Voteline] ([Symbol] TEXT(20), [Votes] INT)")
        oVotes.Execute("INSERT INTO [Voteline] ([Symbol], [Votes]) VALUES ('MSFT', 3)")
        oVotes.Close()
        Dim oReports As List(Of ReportDocument)
        PelviLix.modAppUtils.AppPath = msFolder
        Try
            oReports = ReportsShown(Sub() Call New CVoteline().GenerateReport(enuReportTypes.VOTELINE, False))
        Finally
            PelviLix.modAppUtils.AppPath = sAppPath
        End Try

        Dim oRow As DataRow = Assert.Single(Assert.Single(oReports).DataSource.Tables("Voteline").Rows.Cast(Of DataRow)())
        Assert.Equal({"MSFT", "3"}, {CStr(oRow("Symbol")), CStr(oRow("Votes"))})
    End Sub

End Class
