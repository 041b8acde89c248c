Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Windows.Forms
Imports CallaRo
Imports Xunit

' 082's data jobs as the start joins them: the data library set going as the start sets it going,
' the vendor's servers' stand-in (stubs/OmniDataServer) started on a free local port with bar files
' of the test's own, OTWeb.INI's [OmniData] in a UserAppPath of the test's own pointing the client at it.
Public Class PrilaVikTests
    Implements IDisposable

    Private ReadOnly moServer As TcpListener
    Private ReadOnly msFolder As String = Path.Combine(Path.GetTempPath(), "PrilaVikTests" & Guid.NewGuid().ToString("N"))
    Private ReadOnly msSymbol As String = "T" & Guid.NewGuid().ToString("N").Substring(0, 8).ToUpperInvariant()
    Private ReadOnly moDataLib As PrilaVik.CNSDataLib

    Public Sub New()
        StartTests.FindPlugins()
        Dim oPort As New TcpListener(IPAddress.Loopback, 0)
        oPort.Start()
        Dim nPort As Integer = CType(oPort.LocalEndpoint, IPEndPoint).Port
        oPort.Stop()
        Directory.CreateDirectory(Path.Combine(msFolder, "Database"))
        ' Five bars of the symbol on the server: closes 10, 11, 12, 13, 14
        StartTests.WriteBars(Path.Combine(msFolder, msSymbol & ".csv"), {10, 11, 12, 13, 14})
        moServer = OmniDataServer.modOmniDataServer.Start(msFolder, nPort)
        File.WriteAllText(Path.Combine(msFolder, "Database", "OTWeb.INI"), "[OmniData]" & vbCrLf & "EODSymbol1=127.0.0.1:" & nPort & vbCrLf)
        PelviLix.modAppUtils.UserAppPath = msFolder
        moDataLib = Start.modStart.InitDataLibrary(StartTests.AppFolder())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CType(PelviLix.modUtilityMain.goOmniScans, PrilaVik.COmniScans).Terminate()
        PelviLix.modUtilityMain.goGlobals.goLSNSData = Nothing
        moDataLib.Terminate()
        moServer.Stop()
        PelviLix.modAppUtils.UserAppPath = StartTests.AppFolder()
        Directory.Delete(msFolder, True)
    End Sub

    ' The start's download of a list of symbols fills the local database from the server, which
    ' grants no entitlement, and run takes the symbol's bars back from there
    <Fact>
    Public Sub DownloadedSymbolRunsFromTheLocalDatabase()
        Dim sList As String = Path.Combine(msFolder, "symbols.txt")
        File.WriteAllLines(sList, {msSymbol, "NOSUCH"})
        Dim oOut As New StringWriter
        Start.modStart.RunCommand({"download", sList}, oOut)
        Assert.Equal({msSymbol & " downloaded", "NOSUCH not downloaded"}, oOut.ToString().Split(New String() {Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries))
        Assert.False(PelviLix.modUtilityMain.goGlobals.EntitledForOptions)
        oOut = New StringWriter
        Start.modStart.Run("GartaRa.CSimpleMovAvg", Path.Combine(StartTests.AppFolder(), "OmniData", msSymbol), {"3"}, oOut)
        Dim asLines() As String = oOut.ToString().Split(New String() {Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
        ' The 3-bar average of the closes loaded back: (12 + 13 + 14) / 3 on the last bar, 2024-01-05
        Assert.Equal("4 2024-01-05 13", asLines.Last())
    End Sub

    ' An index of the list (a leading $) is downloaded as the stocks are, its type set for the partial
    ' batch download too, and runs from the local database
    <Fact>
    Public Sub DownloadedIndexRunsFromTheLocalDatabase()
        Dim sIndex As String = "$" & msSymbol, sList As String = Path.Combine(msFolder, "symbols.txt")
        StartTests.WriteBars(Path.Combine(msFolder, sIndex & ".csv"), {20, 22, 24, 26, 28})
        File.WriteAllLines(sList, {sIndex, msSymbol})
        Dim oOut As New StringWriter
        Start.modStart.RunCommand({"download", sList}, oOut)
        Assert.Equal({sIndex & " downloaded", msSymbol & " downloaded"}, oOut.ToString().Split(New String() {Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries))
        oOut = New StringWriter
        Start.modStart.Run("GartaRa.CSimpleMovAvg", Path.Combine(StartTests.AppFolder(), "OmniData", sIndex), {"3"}, oOut)
        ' (24 + 26 + 28) / 3 on the last bar
        Assert.Equal("4 2024-01-05 26", oOut.ToString().Split(New String() {Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries).Last())
    End Sub

    ' A downloaded symbol's profile has its options data from the library; the server grants no
    ' options entitlement, so the library's optionable holds no volatilities and the theoretical
    ' call prices at 0 on every bar (without the data it draws nothing)
    <Fact>
    Public Sub OptionDataOfADownloadedSymbolComesFromTheLibrary()
        Dim sList As String = Path.Combine(msFolder, "symbols.txt")
        File.WriteAllLines(sList, {msSymbol})
        Start.modStart.RunCommand({"download", sList}, New StringWriter)
        Dim oOut As New StringWriter
        Start.modStart.Run("NSOptionSupportTwo.CTheoreticalCall", Path.Combine(StartTests.AppFolder(), "OmniData", msSymbol), {"10"}, oOut)
        Dim asLines() As String = oOut.ToString().Split(New String() {Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
        Assert.Equal({"0 2024-01-01 0", "1 2024-01-02 0", "2 2024-01-03 0", "3 2024-01-04 0", "4 2024-01-05 0"}, asLines.Skip(1).Take(5))
    End Sub

    ' 008's group strength asks the library's reader (the globals' goLSNSData) for the symbol's group
    ' in its symbols database (Morningstar's MG_IG2 12, as the vendor's symbol update sets it) and
    ' reads the group's bars beside the bar file (MG12.csv), the market strength $SPX.csv: 50 rising
    ' bars give each a trend intensity of 100 on the last bar, where the symbol's own falls
    <Fact>
    Public Sub GroupAndMarketStrengthReadTheGroupsAndTheIndexsBars()
        Dim sList As String = Path.Combine(msFolder, "symbols.txt"), sSQL As String = Path.Combine(msFolder, "group.sql"), sBars As String = Path.Combine(msFolder, "Bars")
        File.WriteAllLines(sList, {msSymbol})
        Start.modStart.RunCommand({"download", sList}, New StringWriter)
        File.WriteAllLines(sSQL, {"UPDATE [Symbols] SET [MG_IG2] = 12 WHERE [Symbol] = '" & msSymbol & "'"})
        PrilaVik.modDataGlobal.goDBCD.GetSymbolsDatabase("US", enuSymbolType.enuSymbolTypeStock).ProcessSQLCommands(sSQL)
        Directory.CreateDirectory(sBars)
        Dim afRise() As Single = Enumerable.Range(0, 50).Select(Function(n) CSng(100 + n)).ToArray()
        StartTests.WriteBars(Path.Combine(sBars, "MG12.csv"), afRise)
        StartTests.WriteBars(Path.Combine(sBars, "$SPX.csv"), afRise)
        StartTests.WriteBars(Path.Combine(sBars, msSymbol & ".csv"), afRise.Reverse().ToArray())
        For Each sClass As String In {"NSSnapAnalyzer.CGroupStrength", "NSSnapAnalyzer.CMarketStrength"}
            Dim oOut As New StringWriter
            Start.modStart.Run(sClass, Path.Combine(sBars, msSymbol & ".csv"), {}, oOut)
            Assert.Contains("49 2024-02-19 100", oOut.ToString().Split(New String() {Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries))
        Next
    End Sub

    ' The library's self-tests ask no server; their OmniScan setup check stops at the OmniScan
    ' entitlement, which the stand-in server's login grants no one: the smoke tests count the setup
    ' test, skip the start-list form test, and throw where failures are to be raised
    <Fact>
    Public Sub SelfTestsStopAtTheOmniScanEntitlement()
        Dim nNumTests, nNumFailed As Integer
        Dim oTesting As New PrilaVik.CTesting
        oTesting.RunAllPrilaVikSmokeTests(False, nNumTests, nNumFailed)
        Assert.Equal(2, nNumTests)
        Dim ex As Exception = Assert.Throws(Of Exception)(Sub() oTesting.RunOmniScanFullTests(True, nNumTests, nNumFailed))
        Assert.Equal("TestOmniScanSetup Failed: OmniScan is not entitled for the current user.", ex.Message)
    End Sub

    ' A quote of a day is the bar of that day, or the last one before it; a symbol with no bars is none
    <Fact>
    Public Sub QuoteIsTheBarOfTheDay()
        Dim oDownload As IOmniDataDownload = New PrilaVik.CEODNSData
        oDownload.Initialize("OMNIDATA_USER", "OMNIDATA_PASSWORD", 15, 1, 1)
        Dim fOpen, fHigh, fLow, fClose, fVolume, fOpenInt, fBid, fAsk As Single
        Assert.True(oDownload.DownloadQuote(msSymbol, "US", "", enuSymbolType.STOCK, #1/4/2024#, fOpen, fHigh, fLow, fClose, fVolume, fOpenInt, fBid, fAsk))
        Assert.Equal({13.0F, 14.0F, 12.0F, 13.0F, 1000.0F}, {fOpen, fHigh, fLow, fClose, fVolume})
        Assert.True(oDownload.DownloadQuote(msSymbol, "US", "", enuSymbolType.STOCK, #1/20/2024#, fOpen, fHigh, fLow, fClose, fVolume, fOpenInt, fBid, fAsk))
        Assert.Equal(14.0F, fClose)
        Assert.False(oDownload.DownloadQuote("NOSUCH", "US", "", enuSymbolType.STOCK, #1/4/2024#, fOpen, fHigh, fLow, fClose, fVolume, fOpenInt, fBid, fAsk))
        oDownload.Disconnect()
    End Sub

    ' The data manager gives the profile the fundamentals of the data library's database: a field's
    ' value at each date is the latest one recorded on or before it, none before the first
    <Fact>
    Public Sub FundamentalsComeFromTheLocalDatabase()
        Dim oClientDB As PrilaVik.CClientDatabase = PrilaVik.modDataGlobal.goDBCD.GetSymbolsDatabase("US", enuSymbolType.STOCK)
        oClientDB.ExecuteNonQuery("INSERT INTO [ZacksRanking] (Symbol, [Date], ZacksRank) VALUES ('" & msSymbol & "', #1/2/2024#, 3)")
        oClientDB.ExecuteNonQuery("INSERT INTO [ZacksRanking] (Symbol, [Date], ZacksRank) VALUES ('" & msSymbol & "', #1/4/2024#, 1)")
        Dim oMgr As New Start.CBarFileDPMgr(msFolder)
        Dim afRank() As Single = oMgr.GetFundamentalsSingle(msSymbol, "US", "", enuSymbolType.STOCK, enuFundamentalHistoricalField.ZacksRank, {#1/1/2024#, #1/3/2024#, #1/4/2024#, #1/9/2024#}, 4)
        Assert.Equal({Single.MinValue, 3.0F, 1.0F, 1.0F}, afRank)
    End Sub

    ' OmniScans' lists as ctlOmniScans' handlers make them through the symbol-list manager: a folder
    ' and a scan list made and renamed, the list cloned with its rules and symbols and moved, the
    ' custom lists backed up, the clone deleted and the backup restored, which brings it back
    <Fact>
    Public Sub ListsAndFoldersAreMadeClonedAndRestored()
        Dim oMgr As PrilaVik.CSymbolListManager = PrilaVik.modPrilaVikMain.goSymbolListManager
        Dim oFolder As PrilaVik.CSymbolListFolder = oMgr.AddFolder(Nothing)
        Dim oOther As PrilaVik.CSymbolListFolder = oMgr.AddFolder(Nothing)
        Try
            Assert.True(oMgr.RenameFolder(oFolder, msSymbol))
            Dim oList As PrilaVik.CSymbolList = ScanList(oFolder, "B36M", 1D, 2D)
            Assert.True(oMgr.RenameList(oList, msSymbol & " scan"))
            Dim oClone As PrilaVik.CSymbolList = oMgr.CloneList(oList, oList.ListType, oFolder)
            Assert.Equal("Copy of " & msSymbol & " scan", oClone.ListName)
            Assert.Equal(1, oClone.CriteriaRules.Count)
            Assert.Equal(ListSymbols(oList), ListSymbols(oClone))
            Assert.True(oMgr.MoveList(oClone, oOther.FolderID))
            Assert.Equal({oClone.ListID}, oOther.Lists.Cast(Of PrilaVik.CSymbolList).Select(Function(o) o.ListID))
            Assert.True(oMgr.BackupOmniScan(True))
            Assert.True(oMgr.DeleteList(oClone, True))
            Assert.Null(oMgr.FindListByID(oMgr.Folders, oClone.ListID))
            Assert.True(oMgr.RestoreFromBackup(True, True, True, False, True, False))
            Dim oRestored As PrilaVik.CSymbolList = oMgr.FindListByID(oMgr.Folders, oClone.ListID)
            Assert.Equal("Copy of " & msSymbol & " scan", oRestored.ListName)
            Assert.Equal(oOther.FolderID, oRestored.FolderID)
        Finally
            For Each oDelete As PrilaVik.CSymbolListFolder In oMgr.Folders.Cast(Of PrilaVik.CSymbolListFolder).Where(Function(o) o.FolderID = oFolder.FolderID OrElse o.FolderID = oOther.FolderID).ToList()
                oMgr.DeleteFolder(oDelete, True)
            Next
        End Try
    End Sub

    ' A list backed up as not editable comes back from the backup not editable, and still deletable
    <Fact>
    Public Sub RestoredListKeepsItsFlags()
        Dim oMgr As PrilaVik.CSymbolListManager = PrilaVik.modPrilaVikMain.goSymbolListManager
        Dim oFolder As PrilaVik.CSymbolListFolder = oMgr.AddFolder(Nothing)
        Try
            Dim oList As PrilaVik.CSymbolList = NewScanList(oFolder)
            oList.IsEditable = False
            Assert.True(oMgr.BackupOmniScan(True))
            Assert.True(oMgr.RestoreFromBackup(True, True, True, False, True, False))
            Dim oRestored As PrilaVik.CSymbolList = oMgr.FindListByID(oMgr.Folders, oList.ListID)
            Assert.Equal({False, True}, {oRestored.IsEditable, oRestored.IsDeletable})
        Finally
            oMgr.DeleteFolder(oFolder, True)
        End Try
    End Sub

    ' A list added while a profile is open is marked analyzed in the profile too, so it stays
    ' analyzed when the flags are read back from the profile
    <Fact>
    Public Sub NewListStaysAnalyzedInTheProfile()
        Dim oMgr As PrilaVik.CSymbolListManager = PrilaVik.modPrilaVikMain.goSymbolListManager
        Dim oFolder As PrilaVik.CSymbolListFolder = oMgr.AddFolder(Nothing)
        Try
            Dim oList As PrilaVik.CSymbolList = oMgr.AddSymbolList(oFolder, IOmniScansList.enuListType.nsCustList, "")
            oMgr.SetListsAnalyzedFlag()
            Assert.True(oList.IsAnalyzed)
        Finally
            oMgr.DeleteFolder(oFolder, True)
        End Try
    End Sub

    ' A fundamental range rule over the symbols database: of all stocks, those whose 36-month beta
    ' lies within 1 to 2 pass
    <Fact>
    Public Sub FundamentalRangeScanPassesTheSymbolsInRange()
        Dim oClientDB As PrilaVik.CClientDatabase = PrilaVik.modDataGlobal.goDBCD.GetSymbolsDatabase("US", enuSymbolType.STOCK)
        Dim asSymbol() As String = {msSymbol & "A", msSymbol & "B", msSymbol & "C"}
        Dim afBeta() As Single = {1.5F, 3.0F, 0.5F}
        Dim oFolder As PrilaVik.CSymbolListFolder = PrilaVik.modPrilaVikMain.goSymbolListManager.AddFolder(Nothing)
        Try
            For n As Integer = 0 To 2
                oClientDB.CheckAddSymbol(New PrilaVik.TypeSymbol(asSymbol(n), "US", "", enuSymbolType.STOCK), False, 0)
                oClientDB.ExecuteNonQuery(String.Format(Globalization.CultureInfo.InvariantCulture, "UPDATE [Symbols] SET [B36M] = {0} WHERE [Symbol] = '{1}'", afBeta(n), asSymbol(n)))
            Next
            Assert.Equal({msSymbol & "A"}, ListSymbols(ScanList(oFolder, "B36M", 1D, 2D)))
        Finally
            PrilaVik.modPrilaVikMain.goSymbolListManager.DeleteFolder(oFolder, True)
            For Each sSymbol As String In asSymbol
                oClientDB.DeleteSymbol(New PrilaVik.TypeSymbol(sSymbol, "US", "", enuSymbolType.STOCK))
            Next
        End Try
    End Sub

    ' A technical rule, a formula that 099 compiles, over the bars downloaded into the local
    ' database (the scans' cache built anew from it): the symbols whose last close is above 150 pass
    <Fact>
    Public Sub TechnicalScanPassesTheSymbolsTheFormulaHolds()
        Dim sList As String = Path.Combine(msFolder, "symbols.txt")
        File.WriteAllLines(sList, New String() {})
        Start.modStart.RunCommand({"download", sList}, New StringWriter)
        ' Bars up to the database's last date that the scans take: closes rising to 159, falling to 130
        Dim oClientDB As PrilaVik.CClientDatabase = PrilaVik.modDataGlobal.goDBCD.GetSymbolsDatabase("US", enuSymbolType.STOCK)
        Dim dLast As Date = oClientDB.LastOmniScanEntitledDate.Date
        For Each oBars In {Tuple.Create("U", 140.0F, 1.0F), Tuple.Create("D", 149.0F, -1.0F)}
            File.WriteAllLines(Path.Combine(msFolder, msSymbol & oBars.Item1 & ".csv"), Enumerable.Range(0, 20).Select(Function(n) String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{1},1000", dLast.AddDays(n - 19), oBars.Item2 + oBars.Item3 * n, oBars.Item2 + oBars.Item3 * n + 1, oBars.Item2 + oBars.Item3 * n - 1)))
        Next
        File.WriteAllLines(sList, {msSymbol & "U", msSymbol & "D"})
        Start.modStart.RunCommand({"download", sList}, New StringWriter)
        File.Delete(Path.Combine(StartTests.AppFolder(), "OmniData", "US", "Stocks.osd"))
        Dim oFolder As PrilaVik.CSymbolListFolder = PrilaVik.modPrilaVikMain.goSymbolListManager.AddFolder(Nothing)
        Try
            Dim oList As PrilaVik.CSymbolList = ScanList(oFolder, "C > 150", 0D, 0D)
            Assert.Equal({msSymbol & "U"}, ListSymbols(oList))
        Finally
            PrilaVik.modPrilaVikMain.goSymbolListManager.DeleteFolder(oFolder, True)
            oClientDB.DeleteSymbol(New PrilaVik.TypeSymbol(msSymbol & "U", "US", "", enuSymbolType.STOCK))
            oClientDB.DeleteSymbol(New PrilaVik.TypeSymbol(msSymbol & "D", "US", "", enuSymbolType.STOCK))
        End Try
    End Sub

    ' The same rule with no data manager to make the scans' profile: no symbol passes, and the scan
    ' ends without a null reference
    <Fact>
    Public Sub TechnicalScanWithNoDataManagerPassesNoSymbol()
        Dim sList As String = Path.Combine(msFolder, "symbols.txt"), oDPMgr As IOTDPMgr = PrilaVik.modPrilaVikMain.goDPMgr
        File.WriteAllLines(sList, New String() {})
        Start.modStart.RunCommand({"download", sList}, New StringWriter)
        ' Bars up to the database's last date that the scans take, closes rising to 159
        Dim oClientDB As PrilaVik.CClientDatabase = PrilaVik.modDataGlobal.goDBCD.GetSymbolsDatabase("US", enuSymbolType.STOCK)
        Dim dLast As Date = oClientDB.LastOmniScanEntitledDate.Date
        File.WriteAllLines(Path.Combine(msFolder, msSymbol & "U.csv"), Enumerable.Range(0, 20).Select(Function(n) String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{1},1000", dLast.AddDays(n - 19), 140 + n, 141 + n, 139 + n)))
        File.WriteAllLines(sList, {msSymbol & "U"})
        Start.modStart.RunCommand({"download", sList}, New StringWriter)
        File.Delete(Path.Combine(StartTests.AppFolder(), "OmniData", "US", "Stocks.osd"))
        Dim oFolder As PrilaVik.CSymbolListFolder = PrilaVik.modPrilaVikMain.goSymbolListManager.AddFolder(Nothing)
        PrilaVik.modPrilaVikMain.goDPMgr = Nothing
        Try
            Assert.Empty(ListSymbols(ScanList(oFolder, "C > 150", 0D, 0D)))
        Finally
            PrilaVik.modPrilaVikMain.goDPMgr = oDPMgr
            PrilaVik.modPrilaVikMain.goSymbolListManager.DeleteFolder(oFolder, True)
            oClientDB.DeleteSymbol(New PrilaVik.TypeSymbol(msSymbol & "U", "US", "", enuSymbolType.STOCK))
        End Try
    End Sub

    ' A list exported to the file typed into the save dialog, and imported from it through the
    ' open dialog, comes back as another list of the folder with its rule
    <Fact>
    Public Sub ExportedListIsImportedWithItsRule()
        Dim oMgr As PrilaVik.CSymbolListManager = PrilaVik.modPrilaVikMain.goSymbolListManager
        Dim oFolder As PrilaVik.CSymbolListFolder = oMgr.AddFolder(Nothing)
        Dim sFile As String = Path.Combine(msFolder, "list.otl")
        ' The file dialog, once open, is given the file's path in its focused name box and accepted
        Dim oTimer As New Windows.Forms.Timer With {.Interval = 300}
        AddHandler oTimer.Tick, Sub()
                                    Dim oDialog As Windows.Forms.Form = Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form)().FirstOrDefault(Function(o) o.Modal)
                                    If oDialog Is Nothing OrElse oDialog.ActiveControl Is Nothing Then Exit Sub
                                    oDialog.ActiveControl.Text = sFile
                                    oDialog.AcceptButton.PerformClick()
                                End Sub
        oTimer.Start()
        Try
            Dim oList As PrilaVik.CSymbolList = ScanList(oFolder, "B36M", 1D, 2D)
            Assert.True(oMgr.ExportList(oList))
            Dim oImported As PrilaVik.CSymbolList = oMgr.ImportList(oFolder)
            Assert.NotEqual(oList.ListID, oImported.ListID)
            Assert.Equal({oList.ListID, oImported.ListID}, oFolder.Lists.Cast(Of PrilaVik.CSymbolList).Select(Function(o) o.ListID))
            Dim oRule As PrilaVik.CCriteriaRule = oImported.CriteriaRules.Item(0)
            Assert.Equal({"B36M", "1", "2"}, {oRule.FieldShortName, CStr(oRule.LowerValue), CStr(oRule.UpperValue)})
        Finally
            oTimer.Dispose()
            oMgr.DeleteFolder(oFolder, True)
        End Try
    End Sub

    ' A technical rule added on OmniScans' screen (Add Rule, Technical Formula, the formula typed into
    ' its box) is the list's rule and the list is scanned; its sort stays as it was
    <Fact>
    Public Sub TechnicalRuleAddedOnTheScreenIsScannedNotSorted()
        Dim oFolder As PrilaVik.CSymbolListFolder = PrilaVik.modPrilaVikMain.goSymbolListManager.AddFolder(Nothing)
        Dim oCtl As PrilaVik.ctlOmniScans = ShowOmniScans(NewScanList(oFolder))
        Dim nScans As Integer
        AddHandler oCtl.ListRecalculated, Sub(s) nScans += 1
        Dim sSort As String = oCtl.SelectedList.SortCriteria.RuleText
        Try
            Using Answer(Of Windows.Forms.Form)(Sub(f)
                                                    f.ActiveControl.Text = "C > 150"
                                                    f.AcceptButton.PerformClick()
                                                End Sub)
                ClickMenu(oCtl, "mnuAddTechFormulaRule")
            End Using
            Assert.Equal({"C > 150"}, oCtl.SelectedList.CriteriaRules.Cast(Of PrilaVik.CCriteriaRule).Select(Function(o) o.RuleText))
            Assert.Equal(1, nScans)
            Assert.Equal(sSort, oCtl.SelectedList.SortCriteria.RuleText)
        Finally
            oCtl.FindForm().Dispose()
            PrilaVik.modPrilaVikMain.goSymbolListManager.DeleteFolder(oFolder, True)
        End Try
    End Sub

    ' A fundamental range rule made in the editor that Add Rule, Fundamental Range opens (the 36-month
    ' beta between 1 and 2, OK) is saved and scanned: of all stocks, the one within the range passes,
    ' and the screen is enabled again
    <Fact>
    Public Sub FundamentalRuleMadeInTheEditorIsSavedAndScanned()
        Dim asSymbol() As String = SymbolsWithBetas(0.5F, 1.5F, 3.0F)
        Dim oFolder As PrilaVik.CSymbolListFolder = PrilaVik.modPrilaVikMain.goSymbolListManager.AddFolder(Nothing)
        Dim oCtl As PrilaVik.ctlOmniScans = ShowOmniScans(NewScanList(oFolder))
        Try
            Using Answer(Of PrilaVik.frmFundamentalRuleEditor)(Sub(f)
                                                                  Dim oRange As Object = Member(f, "ctlFundamentalRange")
                                                                  Member(oRange, "cboField").SetSelectedField("B36M", True)
                                                                  Member(oRange, "chkPercent").Checked = False
                                                                  oRange.LowerValue = 1D
                                                                  oRange.UpperValue = 2D
                                                                  Member(f, "cmdOK").PerformClick()
                                                              End Sub)
                ClickMenu(oCtl, "mnuAddFundamentalRangeRule")
            End Using
            Assert.Equal({asSymbol(1)}, ListSymbols(oCtl.SelectedList))
            Assert.Contains("Beta (36 months) 1 To 2</CriteriaRule>", oCtl.SelectedList.Script)
            Assert.True(oCtl.FindForm().Enabled)
        Finally
            oCtl.FindForm().Dispose()
            PrilaVik.modPrilaVikMain.goSymbolListManager.DeleteFolder(oFolder, True)
            DeleteSymbols(asSymbol)
        End Try
    End Sub

    ' A list shown on OmniScans' screen shows its start list and its rules; the second rule selected
    ' and deleted there, the list is scanned again on the first alone
    <Fact>
    Public Sub ListShowsItsStartListsAndRulesAndARuleIsDeletedThere()
        Dim asSymbol() As String = SymbolsWithBetas(1.2F, 1.5F, 3.0F)
        Dim oMgr As PrilaVik.CSymbolListManager = PrilaVik.modPrilaVikMain.goSymbolListManager
        Dim oFolder As PrilaVik.CSymbolListFolder = oMgr.AddFolder(Nothing)
        Dim oList As PrilaVik.CSymbolList = ScanList(oFolder, "B36M", 1D, 2D)
        oMgr.UpdateRule_Range(oMgr.AddBlankRule(oList), PrilaVik.enuCriteriaRuleType.enuFundamentalRangeBoth, "B36M", "B36M", 1.4D, 4D)
        Assert.True(oMgr.AnalyzeList(oList, True, True, False, ""))
        Assert.Equal({asSymbol(1)}, ListSymbols(oList))
        Dim oCtl As PrilaVik.ctlOmniScans = ShowOmniScans(oList)
        Try
            Dim lvStartLists As ListView = Member(oCtl, "lvStartLists"), lvCriteriaRules As ListView = Member(oCtl, "lvCriteriaRules")
            Assert.Equal({"All Stocks"}, lvStartLists.Items.Cast(Of ListViewItem).Select(Function(o) o.Text))
            Assert.Equal({"B36M 1 To 2", "B36M 1.4 To 4"}, lvCriteriaRules.Items.Cast(Of ListViewItem).Select(Function(o) o.Text))
            lvCriteriaRules.Items(1).Selected = True
            ClickMenu(oCtl, "mnuDeleteCriteriaRule")
            Assert.Equal({"B36M 1 To 2"}, lvCriteriaRules.Items.Cast(Of ListViewItem).Select(Function(o) o.Text))
            Assert.Equal({asSymbol(0), asSymbol(1)}, ListSymbols(oList))
        Finally
            oCtl.FindForm().Dispose()
            oMgr.DeleteFolder(oFolder, True)
            DeleteSymbols(asSymbol)
        End Try
    End Sub

    ' A technical rule added on the screen whose formula does not compile (a parenthesis left open)
    ' is not saved silently: the compiler's errors of that rule go to the host's message box
    <Fact>
    Public Sub TechnicalRuleThatDoesNotCompileShowsItsErrors()
        Dim oFolder As PrilaVik.CSymbolListFolder = PrilaVik.modPrilaVikMain.goSymbolListManager.AddFolder(Nothing)
        Dim oCtl As PrilaVik.ctlOmniScans = ShowOmniScans(NewScanList(oFolder))
        Dim sShown As String = ""
        AddHandler oCtl.MessageBox, Sub(sMessage As String, nButtons As Integer, sTitle As String, ByRef nResult As Integer) sShown = sTitle & ": " & sMessage
        Try
            Using Answer(Of Form)(Sub(f)
                                      f.ActiveControl.Text = "NOSUCHFN(C"
                                      f.AcceptButton.PerformClick()
                                  End Sub)
                ClickMenu(oCtl, "mnuAddTechFormulaRule")
            End Using
            Assert.Contains("The current Criteria Rule:" & vbCrLf & vbTab & "Line: 2; Missing closing parenthesis ')'.", sShown)
            Assert.StartsWith("Scan Errors: ", sShown)
        Finally
            oCtl.FindForm().Dispose()
            PrilaVik.modPrilaVikMain.goSymbolListManager.DeleteFolder(oFolder, True)
        End Try
    End Sub

    ' A start list added on the screen (Add Start List, All Stocks chosen) is saved and the list is
    ' scanned over it at once: of the stocks, the one within the rule's beta range passes
    <Fact>
    Public Sub StartListAddedOnTheScreenIsScanned()
        Dim asSymbol() As String = SymbolsWithBetas(0.5F, 1.5F, 3.0F)
        Dim oMgr As PrilaVik.CSymbolListManager = PrilaVik.modPrilaVikMain.goSymbolListManager
        Dim oFolder As PrilaVik.CSymbolListFolder = oMgr.AddFolder(Nothing)
        Dim oList As PrilaVik.CSymbolList = oMgr.AddSymbolList(oFolder, IOmniScansList.enuListType.nsCustList, "")
        oMgr.UpdateRule_Range(oMgr.AddBlankRule(oList), PrilaVik.enuCriteriaRuleType.enuFundamentalRangeBoth, "B36M", "B36M", 1D, 2D)
        Dim oCtl As PrilaVik.ctlOmniScans = ShowOmniScans(oList)
        Try
            Using Answer(Of PrilaVik.frmSelectSymbolList)(Sub(f)
                                                             Dim lstLists As ListBox = f.Controls.OfType(Of ListBox).First()
                                                             lstLists.SelectedIndex = lstLists.FindStringExact("Summary \ All Stocks")
                                                             f.AcceptButton.PerformClick()
                                                         End Sub)
                ClickMenu(oCtl, "mnuAddStartList")
            End Using
            Assert.Equal({asSymbol(1)}, ListSymbols(oList))
        Finally
            oCtl.FindForm().Dispose()
            oMgr.DeleteFolder(oFolder, True)
            DeleteSymbols(asSymbol)
        End Try
    End Sub

    ' A list shown on the screen shows its own sort in the Sort pane: a new list's formula, top 30
    ' and descending order
    <Fact>
    Public Sub ListShowsItsSortInTheSortPane()
        Dim oFolder As PrilaVik.CSymbolListFolder = PrilaVik.modPrilaVikMain.goSymbolListManager.AddFolder(Nothing)
        Dim oCtl As PrilaVik.ctlOmniScans = ShowOmniScans(NewScanList(oFolder))
        Try
            Assert.Equal({"AVG(C,10)*AVG(V,10)", "30", "Descending"}, {CType(Member(oCtl, "txtSortCriteria"), Control).Text, CStr(Member(oCtl, "numTopMembers").Value), CStr(Member(oCtl, "cmbSortOrder").Text)})
        Finally
            oCtl.FindForm().Dispose()
            PrilaVik.modPrilaVikMain.goSymbolListManager.DeleteFolder(oFolder, True)
        End Try
    End Sub

    ' A scan list in the folder over all stocks with one rule, analysed: a fundamental range of the
    ' field, or a technical formula where the field is a formula (the bounds then unused)
    Private Function ScanList(ByVal oFolder As PrilaVik.CSymbolListFolder, ByVal sField As String, ByVal decLower As Decimal, ByVal decUpper As Decimal) As PrilaVik.CSymbolList
        Dim oMgr As PrilaVik.CSymbolListManager = PrilaVik.modPrilaVikMain.goSymbolListManager
        Dim oList As PrilaVik.CSymbolList = oMgr.AddSymbolList(oFolder, IOmniScansList.enuListType.nsCustList, "")
        Assert.True(oMgr.AddStartList(oList, "3"))
        Dim oRule As PrilaVik.CCriteriaRule = oMgr.AddBlankRule(oList)
        If sField.Contains(" ") Then
            oMgr.UpdateRule_Text(oRule, PrilaVik.enuCriteriaRuleType.enuTechnicalFormula, sField)
        Else
            oMgr.UpdateRule_Range(oRule, PrilaVik.enuCriteriaRuleType.enuFundamentalRangeBoth, sField, sField, decLower, decUpper)
        End If
        Dim sErrors As String = ""
        Assert.True(oMgr.AnalyzeList(oList, True, True, False, sErrors), sErrors)
        Return oList
    End Function

    ' A scan list in the folder over all stocks, with no rule yet
    Private Function NewScanList(ByVal oFolder As PrilaVik.CSymbolListFolder) As PrilaVik.CSymbolList
        Dim oList As PrilaVik.CSymbolList = PrilaVik.modPrilaVikMain.goSymbolListManager.AddSymbolList(oFolder, IOmniScansList.enuListType.nsCustList, "")
        Assert.True(PrilaVik.modPrilaVikMain.goSymbolListManager.AddStartList(oList, "3"))
        Return oList
    End Function

    ' OmniScans' screen as the start shows it (the control on a plain form, set going by its host),
    ' with the list selected
    Private Function ShowOmniScans(ByVal oList As PrilaVik.CSymbolList) As PrilaVik.ctlOmniScans
        Dim oCtl As New PrilaVik.ctlOmniScans With {.Dock = DockStyle.Fill}
        Dim oForm As New Form
        oForm.Controls.Add(oCtl)
        oForm.Show()
        oCtl.Initialize(IntPtr.Zero)
        oCtl.SetSelectedList(oList.ListID, False)
        Return oCtl
    End Function

    ' A menu item of the screen clicked
    Private Sub ClickMenu(ByVal oCtl As PrilaVik.ctlOmniScans, ByVal sMenu As String)
        CType(Member(oCtl, sMenu), MenuItem).PerformClick()
    End Sub

    ' A member of the form or control that its own code reads
    Private Function Member(ByVal o As Object, ByVal sName As String) As Object
        Return o.GetType().GetProperty(sName, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(o)
    End Function

    ' The dialog of the type that opens next, answered by the action once it is shown
    Private Function Answer(Of T As Form)(ByVal oAction As Action(Of T)) As Windows.Forms.Timer
        Dim oTimer As New Windows.Forms.Timer With {.Interval = 300}
        AddHandler oTimer.Tick, Sub()
                                    Dim oDialog As T = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(o) o.Modal)
                                    If oDialog Is Nothing OrElse oDialog.ActiveControl Is Nothing Then Exit Sub
                                    oTimer.Stop()
                                    oAction(oDialog)
                                End Sub
        oTimer.Start()
        Return oTimer
    End Function

    ' Stocks of the symbols database that this test makes, with their 36-month betas
    Private Function SymbolsWithBetas(ByVal ParamArray afBeta() As Single) As String()
        Dim oClientDB As PrilaVik.CClientDatabase = PrilaVik.modDataGlobal.goDBCD.GetSymbolsDatabase("US", enuSymbolType.STOCK)
        Dim asSymbol() As String = afBeta.Select(Function(f, n) msSymbol & Chr(65 + n)).ToArray()
        For n As Integer = 0 To afBeta.Length - 1
            oClientDB.CheckAddSymbol(New PrilaVik.TypeSymbol(asSymbol(n), "US", "", enuSymbolType.STOCK), False, 0)
            oClientDB.ExecuteNonQuery(String.Format(Globalization.CultureInfo.InvariantCulture, "UPDATE [Symbols] SET [B36M] = {0} WHERE [Symbol] = '{1}'", afBeta(n), asSymbol(n)))
        Next
        Return asSymbol
    End Function

    Private Sub DeleteSymbols(ByVal asSymbol() As String)
        For Each sSymbol As String In asSymbol
            PrilaVik.modDataGlobal.goDBCD.GetSymbolsDatabase("US", enuSymbolType.STOCK).DeleteSymbol(New PrilaVik.TypeSymbol(sSymbol, "US", "", enuSymbolType.STOCK))
        Next
    End Sub

    ' The list's symbols that this test made
    Private Function ListSymbols(ByVal oList As PrilaVik.CSymbolList) As String()
        Dim atSymbol() As PrilaVik.TypeSymbol = Nothing
        Dim nNumSymbols As Integer
        oList.GetSymbols(atSymbol, nNumSymbols, False)
        Return atSymbol.Take(nNumSymbols).Select(Function(t) t.sSymbol).Where(Function(s) s.StartsWith(msSymbol)).OrderBy(Function(s) s).ToArray()
    End Function

    ' Days to Earnings run from the start: the whole days from each bar (in UTC at 05:00, as the
    ' import brings it) to the earnings date that the fundamentals history of the local database (its
    ' EarningsDate column, one column a field) holds for the symbol on that day, none before its first row
    <Fact>
    Public Sub DaysToEarningsCountTheDaysToTheEarningsDates()
        Dim oClientDB As PrilaVik.CClientDatabase = PrilaVik.modDataGlobal.goDBCD.GetSymbolsDatabase("US", enuSymbolType.STOCK), oOut As New StringWriter, bField As Boolean
        Using oReader As Data.OleDb.OleDbDataReader = oClientDB.GetDataReader("SELECT * FROM [FundamentalsHistory]")
            bField = Enumerable.Range(0, oReader.FieldCount).Any(Function(n) oReader.GetName(n) = "EarningsDate")
        End Using
        If Not bField Then oClientDB.ExecuteNonQuery("ALTER TABLE [FundamentalsHistory] ADD COLUMN [EarningsDate] DATE")
        oClientDB.ExecuteNonQuery("INSERT INTO [FundamentalsHistory] (Symbol, [Date], EarningsDate) VALUES ('" & msSymbol & "', #1/2/2024#, #1/4/2024#)")
        oClientDB.ExecuteNonQuery("INSERT INTO [FundamentalsHistory] (Symbol, [Date], EarningsDate) VALUES ('" & msSymbol & "', #1/5/2024#, #1/8/2024#)")
        Start.modStart.Run("GartaRa.CDaysToEarnings", Path.Combine(msFolder, msSymbol & ".csv"), {}, oOut)
        Assert.Equal({"1 2024-01-02 1", "2 2024-01-03 0", "3 2024-01-04 0", "4 2024-01-05 2"}, oOut.ToString().Split(New String() {Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries).Skip(2))
    End Sub

    ' Bars of a date range from the local database: an end date between two bars ends the range at
    ' the bar before it, and a start after the end gives no bars
    <Fact>
    Public Sub HistoryOfADateRangeEndsAtTheLastBarOnOrBeforeTheEndDate()
        Dim sList As String = Path.Combine(msFolder, "symbols.txt"), tSymbol As New PrilaVik.TypeSymbol(msSymbol, "US", "", enuSymbolType.STOCK)
        File.WriteAllLines(sList, {msSymbol})
        Start.modStart.RunCommand({"download", sList}, New StringWriter)
        Dim oDB As PrilaVik.CFileDatabase = If(PrilaVik.modDataGlobal.goDBCD.HistoryExists(tSymbol), PrilaVik.modDataGlobal.goDBCD, PrilaVik.modDataGlobal.goDBUpdates)
        Dim atAll() As PrilaVik.TypeBar = Nothing, atBars() As PrilaVik.TypeBar = Nothing, nNumBars As Integer
        Assert.True(oDB.LoadHistory(tSymbol, atAll, nNumBars))
        Assert.True(oDB.LoadHistory(tSymbol, atAll(1).dDate, atAll(3).dDate.AddSeconds(-1), atBars, nNumBars))
        Assert.Equal({11.0F, 12.0F}, atBars.Take(nNumBars).Select(Function(t) t.tQuote.fClose))
        Assert.False(oDB.LoadHistory(tSymbol, atAll(4).dDate, atAll(1).dDate.AddSeconds(1), atBars, nNumBars))
    End Sub

    ' A split table whose only split is removed holds none, removes nothing more and copies as an
    ' empty table; a new correction table removes nothing and copies as an empty one
    <Fact>
    Public Sub SplitAndCorrectionTablesWithNoneLeftRemoveNothingAndCopyEmpty()
        Dim oSplits As New PrilaVik.CSymbolSplit(msSymbol, "US", "", enuSymbolType.STOCK), oSplitCopy As New PrilaVik.CSymbolSplit
        Assert.True(oSplits.Add(#1/2/2024#, #1/3/2024#, 0.5F))
        Assert.True(oSplits.Remove(#1/2/2024#, #1/3/2024#, 0.5F))
        Assert.False(oSplits.Contains(#1/3/2024#))
        Assert.False(oSplits.Remove(#1/2/2024#, #1/3/2024#, 0.5F))
        oSplits.CopyTo(oSplitCopy)
        Dim oCorrections As New PrilaVik.CSymbolCorrection(msSymbol, "US", "", enuSymbolType.STOCK), oCorrectionCopy As New PrilaVik.CSymbolCorrection
        Assert.False(oCorrections.Remove(#1/2/2024#, #1/3/2024#, 10, 11, 9, 10, 1000))
        oCorrections.CopyTo(oCorrectionCopy)
        Assert.Equal({0, 0, 0, 0}, {oSplits.nNumSplits, oSplitCopy.nNumSplits, oCorrections.nNumCorrections, oCorrectionCopy.nNumCorrections})
    End Sub

    ' Split ratios written as text: 4:1, 8:3 and 5:3 as such, as ParseRatio reads them, not as 3:1 or 3:2
    <Fact>
    Public Sub SplitRatiosAreWrittenAsTheirOwnLabels()
        Dim oRatioToString As Reflection.MethodInfo = GetType(PrilaVik.CNSDataLib).Assembly.GetType("PrilaVik.modSplitUtils").GetMethod("RatioToString")
        Assert.Equal({"4:1", "8:3", "5:3", "3:1", "3:2"}, {0.25F, 0.375F, 0.6F, 0.33333334F, 0.6666667F}.Select(Function(f) CStr(oRatioToString.Invoke(Nothing, {f}))))
    End Sub

    ' The file database reads a date from a file name of eight digits (yyyyMMdd) and none from a
    ' shorter or undated name, which listings skip
    <Fact>
    Public Sub FileNameGivesItsDateOnlyFromEightDigits()
        Assert.Equal(#1/5/2024#, PrilaVik.CFileDatabase.FileToDate("20240105.qts"))
        Assert.Equal(Date.MinValue, PrilaVik.CFileDatabase.FileToDate("123.his"))
        Assert.Equal(Date.MinValue, PrilaVik.CFileDatabase.FileToDate("2024A105.qts"))
    End Sub

    ' A packet that declares 7 bytes, its header alone, but holds an Int section after them is
    ' refused as malformed, for it would be written back into a buffer of the declared size
    <Fact>
    Public Sub PacketWhoseSectionsRunPastItsDeclaredLengthIsRefused()
        Dim aby() As Byte = {7, 0, 0, 0, 1, 4, 0, 1, 1, 5, 0, 0, 0}
        Assert.Throws(Of ArgumentException)(Function() New PrilaVik.CBinaryData(aby, 0))
    End Sub

    ' Export to MetaStock writes a downloaded symbol's bars into the MetaStock folder of its first
    ' letter, and run takes them back from there: the closes 10 to 14 that the server gave
    <Fact>
    Public Sub ExportedSymbolRunsFromItsMetaStockFolder()
        Dim sList As String = Path.Combine(msFolder, "symbols.txt"), sExport As String = Path.Combine(msFolder, "MetaStock"), oOut As New StringWriter
        File.WriteAllLines(sList, {msSymbol})
        Start.modStart.RunCommand({"download", sList}, New StringWriter)
        Dim oBatch As New PrilaVik.CBatchDownload
        oBatch.Initialize(Path.Combine(StartTests.AppFolder(), "OmniData"), "OMNIDATA_USER", "OMNIDATA_PASSWORD", False)
        Dim tSymbol As New tSymbol With {.sSymbol = msSymbol, .sCountry = "US", .sExchange = "", .nSymbolType = enuSymbolType.STOCK, .sName = "Test Corp"}
        oBatch.ExportDataToMetastock(IntPtr.Zero, sExport, enuProfileMode.enuEOD, {enuSymbolType.STOCK}, 1, False, {tSymbol}, 1)
        Start.modStart.Run("GartaRa.CSimpleMovAvg", Path.Combine(sExport, msSymbol.Substring(0, 1), msSymbol), {"3"}, oOut)
        Assert.Equal("4 2024-01-05 13", oOut.ToString().Split(New String() {Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries).Last())
    End Sub

    ' The file database names a day's file commands and its SQL commands apart: the file commands
    ' by their own extension, the one their listing looks for
    <Fact>
    Public Sub FileAndSQLCommandsOfADayHaveFilesOfTheirOwn()
        Dim oDB As PrilaVik.CFileDatabase = PrilaVik.modDataGlobal.goDBCD
        Dim sFileCommands As String = oDB.GetFileName(PrilaVik.enuFileType.enuFileCommands, "US", enuSymbolType.STOCK, #1/5/2024#, False)
        Assert.NotEqual(oDB.GetFileName(PrilaVik.enuFileType.enuSQLCommands, "US", enuSymbolType.STOCK, #1/5/2024#, False), sFileCommands)
        Assert.EndsWith(PrilaVik.CFileDatabase.FILECMD_EXT, sFileCommands)
    End Sub

    ' A thread made by its name alone has no thread to start yet: the pool takes it as it is
    <Fact>
    Public Sub ThreadMadeByNameAloneIsAddedToThePool()
        Dim oThread As New PrilaVik.CThread("", "Named only", False)
        Assert.Null(Record.Exception(Sub() PrilaVik.CThreadPool.AddThread(oThread)))
        Assert.Null(oThread.Thread)
    End Sub

    ' A packet too short to hold its length leaves the object empty: it writes nothing back
    <Fact>
    Public Sub PacketTooShortForItsLengthWritesNothingBack()
        Dim aby() As Byte = {7, 0, 0, 0}
        Assert.Null(New PrilaVik.CBinaryData(aby, 0).ToBinary())
    End Sub

    ' A day's fundamentals file, saved, is reported loaded by the file-type loader
    <Fact>
    Public Sub SavedFundamentalsOfADayAreLoaded()
        Dim oDB As PrilaVik.CFileDatabase = PrilaVik.modDataGlobal.goDBCD, sFile As String = oDB.GetFundamentalsFileName("US", enuSymbolType.STOCK, #1/2/1990#)
        Directory.CreateDirectory(Path.GetDirectoryName(sFile))
        oDB.SaveFundamentals("US", enuSymbolType.STOCK, #1/2/1990#, msSymbol & ",1")
        Try
            Assert.True(oDB.LoadData(PrilaVik.enuFileType.enuFundamental, "US", enuSymbolType.STOCK, #1/2/1990#, False, False, Nothing))
        Finally
            File.Delete(sFile)
        End Try
    End Sub

    ' A day's corporate actions leave out the excepted columns alone: DATE stays beside the
    ' excepted DATEPOSTED, in the header and in the record
    <Fact>
    Public Sub CorporateActionsKeepAColumnNamedWithinAnExceptedOne()
        Dim oDB As PrilaVik.CFileDatabase = PrilaVik.modDataGlobal.goDBCD, sFile As String = oDB.GetCorporateActionsFileName("US", enuSymbolType.STOCK, #1/2/1990#), sData As String = Nothing
        Dim oTable As New System.Data.DataTable
        oTable.Columns.Add("SYMBOL", GetType(String))
        oTable.Columns.Add("DATE", GetType(Date))
        oTable.Columns.Add("DATEPOSTED", GetType(Date))
        oTable.Rows.Add(msSymbol, #1/2/1990#, #1/3/1990#)
        oDB.SaveCorporateActionsRecord("US", enuSymbolType.STOCK, #1/2/1990#, oTable.Rows(0), "ID,DATEPOSTED")
        Try
            Assert.True(oDB.LoadCorporateActions("US", enuSymbolType.STOCK, #1/2/1990#, sData))
            Assert.Equal({"Version=2005.1", "SYMBOL:S:-1|DATE:D", msSymbol & "|01/02/1990"}, sData.Split(New String() {vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries))
        Finally
            File.Delete(sFile)
        End Try
    End Sub

    ' A range bound above 100 or below 0 reads the field's last or first data point
    <Fact>
    Public Sub RangeBoundOutsideZeroToHundredReadsTheEndPoint()
        Dim adPoints() As Double = Enumerable.Range(0, 101).Select(Function(n) n * 2.0).ToArray()
        Dim oMgr As PrilaVik.CSymbolListManager = PrilaVik.modPrilaVikMain.goSymbolListManager
        Assert.Equal({200.0, 0.0}, {oMgr.GetDataPointValue(adPoints, 150D), oMgr.GetDataPointValue(adPoints, -5D)})
    End Sub

    ' A click on the range finder moves a bound and updates the range once
    <Fact>
    Public Sub ClickOnTheRangeFinderUpdatesTheRangeOnce()
        Dim oFinder As New PrilaVik.ctlRangeFinder, nUpdates As Integer
        oFinder.Initialize()
        AddHandler oFinder.RangeUpdated, Sub() nUpdates += 1
        GetType(Control).GetMethod("OnMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(oFinder, {New MouseEventArgs(MouseButtons.Left, 1, 10, 10, 0)})
        Assert.Equal(1, nUpdates)
    End Sub

End Class
