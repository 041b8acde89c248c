Imports System.IO
Imports System.Windows.Forms
Imports CallaRo
Imports Xunit

' 089_JalmeRo, the pattern engine: its analysis of a bar file as the start runs it (`patterns`), its
' settings through the settings form (saved and loaded back), a pattern disabled in that form, and
' the strengths that the pattern systems load. The licence service answers No, so the engine runs
' the built-in library's patterns (SeldaTia's, library 0) that are not CPRM3.
Public Class JalmeRoTests
    Implements IDisposable

    ' 20 bars rising to 100, an engulfing (short) bar and a morning star (long, ending at bar 22 at
    ' 101), then a rise to a top at 104 (bar 25) and a fall to 98
    Private Shared ReadOnly masBars() As String = SeldaTiaTests.AfterTrend(True, 20, 0.5, SeldaTiaTests.Candles("morningstar").Item2.Concat(
        {"101,102.1,100.9,102", "102,103.1,101.9,103", "103,104.1,102.9,104", "104,104.1,102.9,103", "103,103.1,101.9,102", "102,102.1,100.9,101", "101,101.1,99.9,100", "100,100.1,98.9,99", "99,99.1,97.9,98"}).ToArray()).ToArray()

    Private ReadOnly msFolder As String = Path.Combine(Path.GetTempPath(), "J" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        StartTests.FindPlugins()
        ' The engine loads its patterns from the app folder's Dlls, as in the program
        PelviLix.modAppUtils.AppPath = StartTests.AppFolder()
        ' A user folder of the test's own with the databases that the build lays out
        Directory.CreateDirectory(Path.Combine(msFolder, "Database"))
        For Each sFile As String In {"PatternSettings.otd", "Assistants.otd"}
            File.Copy(Path.Combine(StartTests.AppFolder(), "Database", sFile), Path.Combine(msFolder, "Database", sFile))
        Next
        PelviLix.modAppUtils.UserAppPath = msFolder
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If JalmeRo.modMain.goPatternMgr IsNot Nothing Then JalmeRo.modMain.goPatternMgr.Dispose()
        PelviLix.modAppUtils.AppPath = StartTests.AppFolder()
        PelviLix.modAppUtils.UserAppPath = StartTests.AppFolder()
    End Sub

    Private Function BarFile() As String
        Dim sFile As String = Path.Combine(msFolder, "MSTAR.csv")
        File.WriteAllLines(sFile, masBars.Select(Function(s) s & ",1000"))
        Return sFile
    End Function

    ' The lines that the start's `patterns` command prints
    Private Function Patterns(ByVal sFile As String) As String()
        Dim oOut As New StringWriter
        Start.modPatterns.Patterns(sFile, False, oOut)
        Return oOut.ToString().Split(New String() {Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    ' The engine as the start sets it going, on the test's user folder
    Private Shared Function NewEngine() As JalmeRo.CPatternManager
        If JalmeRo.modMain.goPatternMgr IsNot Nothing Then JalmeRo.modMain.goPatternMgr.Dispose()
        Start.modPatterns.StartPatternEngine()
        Return JalmeRo.modMain.goPatternMgr
    End Function

    ' Opens the engine's settings form (the form of this licence: frmPatternsCPRM3 without the
    ' CPRM3, CPRM4 and CPRM5 parts), does the work on it and closes it
    Private Shared Sub EditSettings(ByVal oEngine As JalmeRo.CPatternManager, ByVal oDP As CDP, ByVal oWork As Action(Of Form))
        Dim oTimer As New Timer With {.Interval = 100}
        AddHandler oTimer.Tick, Sub()
                                    Dim oForm As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Name = "frmPatternsCPRM3")
                                    If oForm Is Nothing Then Exit Sub
                                    oTimer.Stop()
                                    oWork(oForm)
                                    oForm.Close()
                                End Sub
        oTimer.Start()
        oEngine.EditSettings(oDP.Periodicity, oDP.Compression, {oDP}, New GartaRa.CIndicatorLib, False, False, Nothing)
        oTimer.Dispose()
    End Sub

    Private Shared Function Find(Of T As Control)(ByVal oForm As Form, ByVal sName As String) As T
        Return CType(oForm.Controls.Find(sName, True)(0), T)
    End Function

    <Fact>
    Public Sub TheStartsAnalysisFindsThePatternsWithTheirExitStatistics()
        ' Entry at the close of the pattern's last bar, exit at the next short-term pivot after it
        ' (the low of bar 21, the top of bar 25); profit in % of the stock's margin of 1, APR over
        ' the bars in trade (260 a year), drawdown in % of the entry price. The engulfing lines,
        ' short from 99, gain 0.4 to bar 21; the morning star, long from 101, 3 to bar 25, after a
        ' low of 100.9
        Assert.Equal({"19 2024-01-26 20 2024-01-29 CPatternCandle ""Engulfing Lines"" Short strength 0 profit 40% bars 1 APR 10400% drawdown 0%",
                      "20 2024-01-29 22 2024-01-31 CPatternCandle ""Morning Star"" Long strength 0 profit 300% bars 3 APR 26000% drawdown 0.1%"},
                     Patterns(BarFile()))
    End Sub

    <Fact>
    Public Sub SettingsChangedInTheSettingsFormAreSavedAndLoadedBack()
        Dim oDP As CDP = New Start.CBarFileDPMgr(msFolder).LoadBarFile(BarFile())
        Dim oEngine As JalmeRo.CPatternManager = NewEngine()
        EditSettings(oEngine, oDP, Sub(f)
                                       Find(Of TextBox)(f, "txtRightEdge").Text = "9"
                                       Find(Of RadioButton)(f, "optPatternVisibilityAll").Checked = True
                                   End Sub)

        oEngine = NewEngine()
        Assert.Equal(9, oEngine.RightEdge)
        ' Without the patterns or CPRM3 licence the visibility stays at the right edge
        Assert.Equal(JalmeRo.CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityRightEdge, oEngine.PatternVisibility)
    End Sub

    <Fact>
    Public Sub APatternDisabledInTheSettingsFormIsNoLongerAnalysed()
        Dim sFile As String = BarFile()
        Dim oDP As CDP = New Start.CBarFileDPMgr(msFolder).LoadBarFile(sFile)
        Dim oEngine As JalmeRo.CPatternManager = NewEngine()
        ' The first pattern (Candles) and its sub-pattern are selected when the form opens
        EditSettings(oEngine, oDP, Sub(f)
                                       GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Find(Of CheckBox)(f, "chkEnabled"), {EventArgs.Empty})
                                   End Sub)

        Assert.DoesNotContain(oEngine.GetEnabledPatternInfo(), Function(s) s.Pattern.Name = "Candles")
        Assert.Empty(Patterns(sFile))
    End Sub

    <Fact>
    Public Sub APatternDisabledInTheSettingsFormStaysDisabledWhenTheSettingsAreLoadedAgain()
        Dim oDP As CDP = New Start.CBarFileDPMgr(msFolder).LoadBarFile(BarFile())
        EditSettings(NewEngine(), oDP, Sub(f)
                                           GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Find(Of CheckBox)(f, "chkEnabled"), {EventArgs.Empty})
                                       End Sub)

        Dim oEngine As JalmeRo.CPatternManager = NewEngine()
        Assert.DoesNotContain(oEngine.GetEnabledPatternInfo(), Function(s) s.Pattern.Name = "Candles")
        ' and the form shows it unticked
        Dim bShown As Boolean = True
        EditSettings(oEngine, oDP, Sub(f) bShown = Find(Of CheckBox)(f, "chkEnabled").Checked)
        Assert.False(bShown)
    End Sub

    <Fact>
    Public Sub AnEmptyBarsToAnalyseBoxKeepsTheBarsToAnalyse()
        Dim oDP As CDP = New Start.CBarFileDPMgr(msFolder).LoadBarFile(BarFile())
        Dim oEngine As JalmeRo.CPatternManager = NewEngine()
        Dim nBars As Integer = oEngine.MaxBarsToRun
        EditSettings(oEngine, oDP, Sub(f) Find(Of TextBox)(f, "txtBarsToRun").Text = "")

        Assert.Equal(nBars, oEngine.MaxBarsToRun)
    End Sub

    ' The statistics form (the CPRM5 report button's) on patterns that have no results yet: OK
    ' hands the settings back as they were
    <Fact>
    Public Sub TheStatisticsFormWithoutResultsHandsTheSettingsBackOnOK()
        Dim atPatterns() As JalmeRo.CPatternSettings = NewEngine().GetEnabledPatternInfo()
        Dim oAssembly As Reflection.Assembly = GetType(JalmeRo.CPatternManager).Assembly
        Dim fnState As Func(Of JalmeRo.CPatternSettings(), String()) = Function(a) a.SelectMany(Function(t) t.colSubPatterns.Values).Select(Function(c) c.Name & " " & String.Join(" ", {"Enabled", "PatternTerm"}.Select(Function(s) GetType(JalmeRo.CSubPatternSettings).GetProperty(s, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(c)))).ToArray()
        Dim asBefore() As String = fnState(atPatterns)
        Assert.NotEmpty(asBefore)
        Using oForm As Form = CType(Activator.CreateInstance(oAssembly.GetType("JalmeRo.frmResults")), Form)
            Dim oResults As Object = Activator.CreateInstance(GetType(SortedList(Of ,)).MakeGenericType(GetType(String), oAssembly.GetType("JalmeRo.CPatternResults+TypePatternStatResults").MakeArrayType()))
            oForm.GetType().GetMethod("Initialize", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(oForm, {Path.Combine(msFolder, "Database", "PatternSettings.otd"), atPatterns, oResults})
            Dim aoArgs() As Object = {Nothing}
            oForm.GetType().GetMethod("GetValues").Invoke(oForm, aoArgs)
            Assert.Equal(asBefore, fnState(CType(aoArgs(0), JalmeRo.CPatternSettings())))
        End Using
    End Sub

    <Fact>
    Public Sub PatternSystemsGetTheirStrengthsFromTheClassificationsByThePatternsDefaults()
        ' The candles' defaults: hits 1, 3, 6, 8, 10 and profits 0, 1, 2, 4, 5 for the levels 1 to 5
        Dim oDB As dao.Database = PelviLix.modUtility.goDBEngine().OpenDatabase(Path.Combine(msFolder, "Database", "Assistants.otd"))
        oDB.Execute("INSERT INTO [Classifications] VALUES ('CPatternCandle', 'K1', 7, 3)")
        oDB.Execute("INSERT INTO [Classifications] VALUES ('CPatternCandle', 'K2', 10, 5)")
        oDB.Close()
        Dim oEngine As JalmeRo.CPatternManager = NewEngine()

        Dim atResults() As CPatternBase.TypePatternResult = {New CPatternBase.TypePatternResult With {.sPatternKey = "K1"}, New CPatternBase.TypePatternResult With {.sPatternKey = "K2"}, New CPatternBase.TypePatternResult With {.sPatternKey = "K3"}}
        oEngine.LoadSystemStrengths(New SeldaTia.CPatternCandle, atResults)
        Assert.Equal({enuPatternPower.Three, enuPatternPower.Five, enuPatternPower.enuPriceStrong}, atResults.Select(Function(t) t.nStrength).ToArray())
    End Sub

End Class
