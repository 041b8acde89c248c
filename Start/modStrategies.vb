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

    ''' <summary>The strategy manager, set up as the platform's goVote: its profile, the bars' period</summary>
    Public Function StrategyManager(ByVal oDP As CDP) As Object
        Dim oVote As Object = modStart.CreateObject("NSVotingEngine.CStrategyManager")
        oVote.ProfilePath = ProfilePath()
        PelviLix.modUtilityMain.goVote = oVote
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
        Next
        If asFiles.Length = 1 Then
            oStrategy.Analyze(oDP, oDP.Periodicity, oDP.Compression, 0, oDP.NumRec, False, tSettings, oSymbol, Nothing, oSignals, Nothing, Nothing)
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

End Module
