Option Strict Off
Option Explicit On

Imports System.IO

''' <summary>
''' The strategy engine's screens (100) opened as the platform opened them, on a strategy of
''' UserAppPath\Strategies that the engine's strategy manager loads for the start's profile:
'''   show NSVotingEngine.frmStrategyMain Name        the strategy editor (CStrategyMain.EditSettings)
'''   show NSVotingEngine.frmBlockX Name Block        a block's settings (its EditSettings); what
'''                                                   its OK changed is saved to the strategy file
'''   show NSVotingEngine.frmBlockXAssistant Name Block  the block's assistant (its ClickVote, a plain click)
'''   show NSVotingEngine.frmBlockXProbe Name Block [bar]  the block's vote probe on a run of the strategy
'''   show NSVotingEngine.frmVotingAdvisor Name [bar]        the voting advisor on a run of the strategy
''' </summary>
Public Module modScreens

    Public Sub ShowStrategyScreen(ByVal sClass As String, ByVal asArgs() As String)
        Dim sAppPath As String = PelviLix.modAppUtils.UserAppPath
        InitSettings()
        Dim sName As String = Path.GetFileNameWithoutExtension(asArgs(0))
        Dim sPath As String = sAppPath & "\Strategies\" & sName & ".ots"
        ' A new strategy: its file made as CIni makes a settings database where it is missing
        If Not File.Exists(sPath) Then Call New PelviLix.CIni(sPath, "INI").Dispose()
        ' A vote probe (and GA Signals' scatter, from its probe) and the voting advisor open on a run's
        ' signals as a click on a vote in the chart opened them: the strategy run on the start's bars
        ' as the strategy command runs it, then the strategy manager's ClickVote at the bar given (else
        ' the last), a shift-click on the block's vote, a plain click on the strategies' vote (advisor)
        If sClass.EndsWith("Probe") OrElse sClass.EndsWith("Scatter") OrElse sClass.EndsWith("Advisor") Then
            Dim sBars As String = Path.Combine(PelviLix.modAppUtils.AppPath, "bars.csv")
            Dim oSignals As CallaRo.CVotingSignalsBase = modStrategies.Strategy({sPath}, sBars, TextWriter.Null)
            Dim oDP As CallaRo.CDP = modStrategies.LoadBars(sBars)
            Dim sBlock As String = If(sClass.EndsWith("Advisor"), "", asArgs(1))
            CObj(PelviLix.modUtilityMain.goVote).ClickVote(1S, If(sBlock = "", 0S, 1S), sName, sBlock, oDP, Nothing, oSignals, modStrategies.AnalyzeSettings(oDP), Nothing, oDP.Periodicity, oDP.Compression, If(IsNumeric(asArgs.Last()), CInt(asArgs.Last()), oDP.NumRec - 1), sPath)
            Return
        End If
        Dim oStrategy As Object = NewStrategyManager().AddStrategy(sPath, True)
        If String.Equals(sClass, "NSVotingEngine.frmStrategyMain", StringComparison.OrdinalIgnoreCase) Then
            oStrategy.EditSettings("Start", sPath, Nothing)
            Return
        End If
        If asArgs.Length < 2 Then Throw New ArgumentException("usage: show " & sClass & " Strategy Block")
        Dim oBlock As Object = oStrategy.GetVotingTree().GetStrategies()(asArgs(1))
        If oBlock Is Nothing Then Throw New ArgumentException("the strategy '" & sName & "' has no block '" & asArgs(1) & "'")
        ' A block's assistant opens as a plain click on the block's vote in a chart opened it
        If sClass.EndsWith("Assistant") Then oBlock.ClickVote(1S, 0S, sName, asArgs(1), Nothing, Nothing, Nothing, New CallaRo.TypeAnalyzeSettings, Nothing, CallaRo.enuPeriodicity.Daily, 1S, 0, sPath) : Return
        If oBlock.EditSettings("Start", sPath, Nothing) Then oStrategy.SaveSettings(sPath, False)
    End Sub

    ''' <summary>
    ''' The program's settings (form positions, grid layouts) that the engine's screens keep through
    ''' goGlobals.goIni, which the shell set: here the start's profile settings
    ''' </summary>
    Public Sub InitSettings()
        If PelviLix.modUtilityMain.goGlobals.goIni Is Nothing Then PelviLix.modUtilityMain.goGlobals.goIni = PelviLix.modUtilityMain.goProfileIni
        If PelviLix.modUtilityMain.goVote Is Nothing Then NewStrategyManager()
        ' The user's folders of strategies and trading methods, as the install laid them out
        Directory.CreateDirectory(Path.Combine(PelviLix.modAppUtils.UserAppPath, "Strategies"))
        Directory.CreateDirectory(Path.Combine(PelviLix.modAppUtils.UserAppPath, "ITS"))
    End Sub

    ' The strategy manager, set up as the platform's goVote on the start's profile and its results database
    Private Function NewStrategyManager() As Object
        Dim sProfilePath As String = Path.Combine(PelviLix.modAppUtils.AppPath, "PROFILES", "Start.otp")
        Dim oManager As Object = Activator.CreateInstance(EngineType("NSVotingEngine.CStrategyManager"))
        oManager.ProfilePath = sProfilePath
        PelviLix.modUtilityMain.goVote = oManager
        oManager.LoadSettings("", sProfilePath, Path.Combine(PelviLix.modAppUtils.UserAppPath, "Results", "Start.otr"), "")
        Return oManager
    End Function

    Private Function EngineType(ByVal sName As String) As Type
        Return AppDomain.CurrentDomain.GetAssemblies().Select(Function(a) a.GetType(sName)).First(Function(t) t IsNot Nothing)
    End Function

End Module
