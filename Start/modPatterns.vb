Option Strict Off
Option Explicit On

Imports System.IO
Imports CallaRo

''' <summary>
''' The start's pattern engine (089), set going as the platform's signals engine (076) did: its
''' licence check (JalmeRo.CSecurity), then the engine with the user's pattern settings
''' (UserAppPath\Database\PatternSettings.otd). The start opens no results database, so the engine
''' keeps its results in memory (its MemoryDatabase).
''' </summary>
Public Module modPatterns

    ''' <summary>Sets the engine going once (JalmeRo.modMain.goPatternMgr)</summary>
    Public Sub StartPatternEngine()
        If JalmeRo.modMain.goPatternMgr IsNot Nothing Then Exit Sub
        ' The process status and mouse that the host hands the libraries (CBaseLib.InitError)
        Dim oBusy As New PelviLix.CBusy
        If modMain.goProcess Is Nothing Then modMain.goProcess = oBusy
        If modMain.goMouse Is Nothing Then modMain.goMouse = oBusy
        Dim oSecurity As New JalmeRo.CSecurity   ' the engine's licence check (goSecurity)
        Dim oEngine As New JalmeRo.CPatternManager
        oEngine.Initialize()
        oEngine.MemoryDatabase = True
        oEngine.LoadSettings(PelviLix.modAppUtils.UserAppPath & "\Database\PatternSettings.otd")
        oEngine.WaitLoadSettingsDeferred()
    End Sub

    ''' <summary>
    ''' Analyses the symbol of a bar file with the engine (after its settings form, with "edit") and
    ''' prints each pattern found with its statistics
    ''' </summary>
    Public Sub Patterns(ByVal sBarFile As String, ByVal bEdit As Boolean, ByVal oOut As TextWriter)
        Dim oMgr As New CBarFileDPMgr(Path.GetDirectoryName(Path.GetFullPath(sBarFile)))
        modMain.goIOTDPMgr = oMgr
        Dim oDP As CDP = oMgr.LoadBarFile(sBarFile)
        ' The symbol's profit data, which the platform's data manager (076) gave a symbol's bars
        oDP.ProfitData = PelviLix.CProfitData.GetProfitData(Nothing, oDP)
        Dim oIndicators As New GartaRa.CIndicatorLib
        StartPatternEngine()
        If bEdit Then JalmeRo.modMain.goPatternMgr.EditSettings(oDP.Periodicity, oDP.Compression, {oDP}, oIndicators, False, False, Nothing)
        JalmeRo.modMain.goPatternMgr.AnalyzePatterns("Start", oDP, oIndicators, New JalmeRo.CPatternInfo)
        Dim atResults() As CPatternBase.TypePatternResult = JalmeRo.modMain.goPatternMgr.LoadResults(oDP.Date(0), oDP.Date(oDP.NumRec - 1), enuPatternPower.enuPatternPowerOff, oDP)
        If atResults Is Nothing Then Exit Sub
        For Each t As CPatternBase.TypePatternResult In atResults
            oOut.WriteLine(String.Format(Globalization.CultureInfo.InvariantCulture, "{0} {1:yyyy-MM-dd} {2} {3:yyyy-MM-dd} {4} ""{5}"" {6} strength {7} profit {8:0.##}% bars {9} APR {10:0.##}% drawdown {11:0.##}%",
                oDP.FindRecordByDate(t.dStartDate), t.dStartDate, oDP.FindRecordByDate(t.dEndDate), t.dEndDate, t.sPatternName, t.sDescription, If(t.nDirection > 0, "Long", If(t.nDirection < 0, "Short", "None")), CInt(t.nStrength), t.fProfit, t.nBarsInTrade, t.fAPR, t.fWDD))
        Next
    End Sub

End Module
