Imports System.IO
Imports Xunit

' The start: finds the plug-ins laid out in the app folder and runs a plottable on a bar file.
Public Class StartTests

    Private Shared mbFound As Boolean

    ' The app folder that the build lays out (out\ beside the solution)
    Friend Shared Function AppFolder() As String
        Dim sDir As String = AppDomain.CurrentDomain.BaseDirectory
        While Not File.Exists(Path.Combine(sDir, "TradingPlatform.sln"))
            sDir = Path.GetDirectoryName(sDir.TrimEnd(Path.DirectorySeparatorChar))
        End While
        Return Path.Combine(sDir, "out")
    End Function

    ' Opens the start's profile and finds the plug-ins in the app folder, once
    Friend Shared Sub FindPlugins()
        If Not mbFound Then
            Start.modStart.OpenProfile(AppFolder())
            Start.modStart.FindPlugins(AppFolder())
            mbFound = True
        End If
    End Sub

    ' Writes the closes as daily bars (High = Close + 1, Low = Close - 1) and runs the class on them
    Friend Shared Function RunOn(ByVal sProgID As String, ByVal afClose() As Single, ByVal ParamArray asParams() As String) As String()
        Return RunIn(Path.GetTempPath(), sProgID, afClose, asParams)
    End Function

    ' The same with the bar file in the given folder, where other symbols' bar files may lie
    Friend Shared Function RunIn(ByVal sFolder As String, ByVal sProgID As String, ByVal afClose() As Single, ByVal ParamArray asParams() As String) As String()
        Dim sFile As String = Path.Combine(sFolder, "T" & Guid.NewGuid().ToString("N") & ".csv")
        WriteBars(sFile, afClose)
        Return RunFile(sProgID, sFile, asParams)
    End Function

    ' Runs the class from the start on a bar file, then deletes the file: the lines it prints
    Friend Shared Function RunFile(ByVal sProgID As String, ByVal sFile As String, ByVal ParamArray asParams() As String) As String()
        FindPlugins()
        Dim oOut As New StringWriter
        Start.modStart.Run(sProgID, sFile, asParams, oOut)
        File.Delete(sFile)
        Return oOut.ToString().Split(New String() {Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    Friend Shared Sub WriteBars(ByVal sFile As String, ByVal afClose() As Single)
        Dim oLines As New List(Of String)
        For n As Integer = 0 To afClose.Length - 1
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{1},1000", #1/1/2024#.AddDays(n), afClose(n), afClose(n) + 1, afClose(n) - 1))
        Next
        File.WriteAllLines(sFile, oLines)
    End Sub

    ' The closes as daily bars in a new bar file in the temp folder
    Friend Shared Function BarFile(ByVal afClose() As Single) As String
        Dim sFile As String = Path.Combine(Path.GetTempPath(), "T" & Guid.NewGuid().ToString("N") & ".csv")
        WriteBars(sFile, afClose)
        Return sFile
    End Function

    ' The closes as daily bars, as the start loads them (the plug-ins found)
    Friend Shared Function LoadBars(ByVal afClose() As Single) As CallaRo.CDP
        FindPlugins()
        Dim sFile As String = BarFile(afClose)
        Dim oDP As CallaRo.CDP = New Start.CBarFileDPMgr(Path.GetTempPath()).LoadBarFile(sFile)
        File.Delete(sFile)
        Return oDP
    End Function

    <Fact>
    Public Sub UnknownClassAndBadBarLineEndWithAnError()
        Assert.Throws(Of ArgumentException)(Function() RunOn("NSXSuite.NoSuchSystem", New Single() {1, 2, 3}))
        Dim sFile As String = Path.Combine(Path.GetTempPath(), "Bad" & Guid.NewGuid().ToString("N") & ".csv")
        File.WriteAllLines(sFile, {"Date,Open,High,Low,Close,Volume", "2024-01-01,1,2,0,1,100", "2024-01-02,1,x,0,1,100"})
        Dim oError As Exception = Assert.Throws(Of FormatException)(Sub() Start.modStart.Run("NSXSuite.CSystemPRCX", sFile, {}, New StringWriter))
        Assert.Contains("line 3", oError.Message)
        ' From the command line: a message and a non-zero exit code. Main opens the profile of its
        ' own folder (the test host's), so the start's is opened again for the tests that follow
        Try
            Assert.Equal(1, Start.modStart.Main({"run", "NSXSuite.CSystemPRCX", sFile}))
        Finally
            Start.modStart.OpenProfile(AppFolder())
        End Try
    End Sub

    <Fact>
    Public Sub ProfileAndGlobalsAreSetForThePlugins()
        ' 008's market strength reads the profile (not real-time) and the globals (no symbol database: no plot)
        Assert.Empty(RunOn("NSSnapAnalyzer.CMarketStrength", New Single() {1, 2, 3, 4, 5}))
        Assert.True(PelviLix.modUtilityMain.goProfile.IsEODProfile)
    End Sub

    <Fact>
    Public Sub BuiltInSystemsRunFromBraveLor()
        ' RSI(3) climbs above 70 on the rise to 11 and falls back under it at bar 12 (RSI 60.8)
        Assert.Equal({"12 2024-01-13 Short"}, RunOn("BraveLor.CSystemRSIC", New Single() {10, 9, 8, 7, 6, 5, 6, 7, 8, 9, 10, 11, 10, 9, 8}, "3"))
    End Sub

    <Fact>
    Public Sub ParametersAreCheckedBeforeTheRun()
        Dim afClose() As Single = {1, 2, 3, 4, 5}
        Assert.Equal("Invalid periods value: 0", Assert.Throws(Of ArgumentException)(Function() RunOn("GartaRa.CPivotPoints", afClose, "0")).Message)
        Assert.Contains("not a number", Assert.Throws(Of ArgumentException)(Function() RunOn("GartaRa.CPivotPoints", afClose, "x")).Message)
        Assert.Contains("takes 1 parameters", Assert.Throws(Of ArgumentException)(Function() RunOn("GartaRa.CPivotPoints", afClose, "7", "7")).Message)
    End Sub

    <Fact>
    Public Sub MonthlySessionStartsOnTheFirstTradeDate()
        ' Friday 2023-03-31, April's 20 weekdays (closes 70-74), then May 1-3: May opens at bar 21
        ' (Monday, after a Sunday month end), its R1 from April's bars: P = (75 + 69 + 74) / 3, R1 = 2P - 69
        Dim adDates() As Date = Enumerable.Range(0, 34).Select(Function(n) #3/31/2023#.AddDays(n)).Where(Function(d) d.DayOfWeek <> DayOfWeek.Saturday AndAlso d.DayOfWeek <> DayOfWeek.Sunday).ToArray()
        Dim afClose() As Single = New Single() {70}.Concat(Enumerable.Range(0, 20).Select(Function(n) CSng(70 + n Mod 5))).Concat({90, 85, 80}).ToArray()
        Dim asBars As IEnumerable(Of String) = adDates.Select(Function(d, n) String.Format("{0:yyyy-MM-dd},{1},{2},{3},{1}", d, afClose(n), afClose(n) + 1, afClose(n) - 1))
        Assert.Equal({"21 PlotPriceLineEx 21=76.33333 to 23=76.33333"}, RunOnBars("GartaRa.CFloorPivotDaily", asBars, "2"))
    End Sub

    <Fact>
    Public Sub IntradayBarsRunAsMinutes()
        ' 60-minute bars, seven a day (9:30 to 15:30): each day's volumes over the mean of the two
        ' days before are the seasonal factors (the first day is skipped), so from the fourth day
        ' each bar adjusts to 200
        Dim anVolume() As Integer = {300, 100, 200, 200, 100, 300, 200}
        Dim sFile As String = Path.Combine(Path.GetTempPath(), "M" & Guid.NewGuid().ToString("N") & ".csv")
        File.WriteAllLines(sFile, Enumerable.Range(0, 35).Select(Function(n) String.Format("{0:yyyy-MM-dd HH:mm},100,101,99,100,{1}", #1/2/2024 9:30:00 AM#.AddDays(n \ 7).AddHours(n Mod 7), anVolume(n Mod 7))))
        Dim asLines() As String = RunFile("NSGapTrader.CRTAdjustedVolume", sFile, "2")
        Assert.Contains("20 2024-01-04 0", asLines)
        Assert.Equal(Enumerable.Range(21, 7).Select(Function(n) n & " 2024-01-05 200"), asLines.Skip(22).Take(7))
    End Sub

End Class
