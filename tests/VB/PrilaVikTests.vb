Imports System.IO
Imports System.Net
Imports System.Net.Sockets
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

End Class
