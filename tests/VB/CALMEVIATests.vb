Imports System.IO
Imports Xunit

' 099_CALMEVIA: the user's scripts, compiled by CIDE (048's parser, Roslyn's compiler) and run as
' plottables from the start: the scripts that ship in out\VBA, and scripts a test writes into a
' script project of its own there.
Public Class CALMEVIATests

    Private Const PROJECT As String = "CALMEVIATests"

    ' The start's plug-ins and scripts, and its profile in the app folder (which another test may
    ' have moved: StartTests runs the start's Main from the test's own folder)
    Public Sub New()
        StartTests.FindPlugins()
        Start.modStart.OpenProfile(StartTests.AppFolder())
    End Sub

    <Fact>
    Public Sub AScriptIndicatorGivesItsValues()
        ' MidAverage: the 3-bar average of (High + Low) / 2, here of the closes (High and Low 1 either side)
        Assert.Equal({"PlotPriceIndicator 1", "2 2024-01-03 11", "3 2024-01-04 13", "4 2024-01-05 16"},
                     StartTests.RunOn("VBAIndicator.MidAverage", New Single() {10, 11, 12, 16, 20}))
    End Sub

    <Fact>
    Public Sub AScriptSystemGivesItsSignals()
        ' TwoBarTrend: long on a second rising close, short on a second falling close
        Assert.Equal({"2 2024-01-03 Long", "4 2024-01-05 Short", "5 2024-01-06 Short"},
                     StartTests.RunOn("VBASystem.TwoBarTrend", New Single() {10, 11, 12, 11, 10, 9, 10}))
    End Sub

    <Fact>
    Public Sub AScriptStopGivesItsLevelsAndExits()
        ' PointStop: 2 points under the close before, out on a low under it (Low is Close - 1)
        Assert.Equal({"1 2024-01-02 8", "2 2024-01-03 9", "3 2024-01-04 10", "4 2024-01-05 11 exit"},
                     StartTests.RunOn("VBAStop.PointStop", New Single() {10, 11, 12, 13, 11, 10}, "entry=1"))
        ' A short one: 2 points over the close before, out on a high over it
        Assert.Equal({"1 2024-01-02 12", "2 2024-01-03 11", "3 2024-01-04 12 exit"},
                     StartTests.RunOn("VBAStop.PointStop", New Single() {10, 9, 10, 12}, "entry=1", "short"))
    End Sub

    <Fact>
    Public Sub AScriptThatDoesNotCompileEndsTheRunWithItsLineAndError()
        ' Examples\BadIndicator multiplies by a Factor that it never declares, on its line 4
        Dim oError As Exception = Assert.Throws(Of ArgumentException)(Function() StartTests.RunOn("VBAIndicator.BadIndicator", New Single() {1, 2, 3}))
        Assert.Equal("Script: BadIndicator.txt;  Line Num : 4;  Description: 'Factor' is not declared. It may be inaccessible due to its protection level.", oError.Message)
    End Sub

    <Fact>
    Public Sub ARecompileRebindsTheScriptAndAFailedOneKeepsTheLastGoodDll()
        Dim sScript As String = WriteScript("Doubled", "#Indicator" & vbCrLf & "Return Close * 2")
        Try
            Assert.Empty(Errors("Doubled.txt"))
            Dim oIndicator As New CALMEVIA.CVBAIndicator(sScript, False, False)
            Assert.Equal({2.0F, 4.0F, 6.0F}, Values(oIndicator))
            ' Changed and compiled again: the same plottable gives the new values
            WriteScript("Doubled", "#Indicator" & vbCrLf & "Return Close * 3")
            Assert.Empty(Errors("Doubled.txt"))
            Assert.Equal({3.0F, 6.0F, 9.0F}, Values(oIndicator))
            ' A change that does not compile is reported with its line, and the last good DLL stays
            WriteScript("Doubled", "#Indicator" & vbCrLf & "Return Close * Four")
            Assert.Equal({"Doubled.txt 2 'Four' is not declared. It may be inaccessible due to its protection level. "}, Errors("Doubled.txt"))
            Assert.Equal({3.0F, 6.0F, 9.0F}, Values(oIndicator))
        Finally
            DeleteProject()
        End Try
    End Sub

    <Fact>
    Public Sub ACompileOfItsScriptProjectRebindsAScriptStop()
        Dim sScript As String = WriteScript("Under", "#Stop" & vbCrLf & "ExitLevel = Close - 1")
        Try
            Assert.Empty(Errors("Under.txt"))
            Dim oStop As New CALMEVIA.CVBAStop(sScript)
            Assert.Equal(2.0F, Level(oStop))
            ' Changed and its project compiled again (the all-stops compile): the same stop gives the new level
            WriteScript("Under", "#Stop" & vbCrLf & "ExitLevel = Close - 2")
            CALMEVIA.CIDE.GetInstance().Compile(CallaRo.enuVBACompileProject.enuCustom, PROJECT, False, False, False, True, Nothing, Nothing)
            Assert.Equal(1.0F, Level(oStop))
        Finally
            DeleteProject()
        End Try
    End Sub

    <Fact>
    Public Sub AParseErrorIsReportedWithItsLine()
        WriteScript("Unclosed", "#Indicator" & vbCrLf & "Dim x As Single" & vbCrLf & "If Close > 1 Then" & vbCrLf & "x = 1" & vbCrLf & "Return x")
        Try
            ' 048's parser finds the If without its End If; the script is left out of the compile
            Assert.Equal({"Unclosed.txt 3 'If' must end with a matching 'End If'. "}, Errors("Unclosed.txt"))
        Finally
            DeleteProject()
        End Try
    End Sub

    <Fact>
    Public Sub AnUndeclaredNameInAnAssignmentIsReportedOnItsLine()
        ' 048 moves the name into a temporary, whose generated line is followed by one of the same script line
        WriteScript("Product", "#Indicator" & vbCrLf & "Dim K As Single" & vbCrLf & "K = Close * Mystery" & vbCrLf & "Return K")
        Try
            Assert.Equal({"Product.txt 3 'Mystery' is not declared. It may be inaccessible due to its protection level. "}, Errors("Product.txt"))
        Finally
            DeleteProject()
        End Try
    End Sub

    <Fact>
    Public Sub AGoodScriptBesideABrokenOneEndsTheRunWithItsProjectsErrors()
        ' A project is built whole or not at all: Good has no build while Broken does not compile
        WriteScript("Broken", "#Indicator" & vbCrLf & "Return Close * Four")
        WriteScript("Good", "#Indicator" & vbCrLf & "Return Close")
        Try
            Start.modStart.FindPlugins(StartTests.AppFolder())
            Dim oError As Exception = Assert.Throws(Of ArgumentException)(Function() StartTests.RunOn("VBAIndicator.Good", New Single() {1, 2, 3}))
            Assert.Equal("Script: Broken.txt;  Line Num : 2;  Description: 'Four' is not declared. It may be inaccessible due to its protection level.", oError.Message)
        Finally
            DeleteProject()
            Start.modStart.FindPlugins(StartTests.AppFolder())
        End Try
    End Sub

    <Fact>
    Public Sub TheIDEOpensWithItsBuildingBlocksAndItsCompileListsAScriptsErrors()
        WriteScript("Broken", "#Indicator" & vbCrLf & "Return Close * Four")
        Dim asBlocks() As String = Nothing, sBuild As String = Nothing
        ' Once the IDE shows: its building blocks, its Compile's Build tab, then closed (hidden), which ends the show
        Dim oIdle As EventHandler = Sub()
                                        RemoveHandler Windows.Forms.Application.Idle, oIdle
                                        Dim oIDE As Windows.Forms.Form = Windows.Forms.Application.OpenForms.OfType(Of CALMEVIA.frmIDE)().First()
                                        asBlocks = CType(oIDE.Controls.Find("lvBlocks", True)(0), Windows.Forms.ListView).Items.Cast(Of Windows.Forms.ListViewItem)().Select(Function(o) o.Text).ToArray()
                                        CType(oIDE.Controls.Find("cmdCompile", True)(0), Windows.Forms.Button).PerformClick()
                                        sBuild = oIDE.Controls.Find("txtBuild", True)(0).Text
                                        oIDE.Hide()
                                    End Sub
        AddHandler Windows.Forms.Application.Idle, oIdle
        Try
            Start.modStart.RunCommand({"show", "CALMEVIA.frmIDE"}, New StringWriter)
            ' 042's TradeScope Bias among them, whose parameters' defaults the blocks write
            Assert.Contains("TSB", asBlocks)
            Assert.Contains("FileName: Broken.txt; Line: 2;", sBuild)
        Finally
            RemoveHandler Windows.Forms.Application.Idle, oIdle
            DeleteProject()
        End Try
    End Sub

    ' Writes a script into this test's script project under the start's VBA folder: its path
    Private Shared Function WriteScript(ByVal sName As String, ByVal sScript As String) As String
        Dim sFile As String = Path.Combine(StartTests.AppFolder(), "VBA", PROJECT, sName & ".txt")
        Directory.CreateDirectory(Path.GetDirectoryName(sFile))
        File.WriteAllText(sFile, sScript)
        Return sFile
    End Function

    ' Compiles the global and the script projects as the start does: the errors of one script, as
    ' CIDE reads them from the compile's log (VBAErrorMsg: file, line, text)
    Private Shared Function Errors(ByVal sScript As String) As IEnumerable(Of String)
        Dim sErrors As String = Nothing
        CALMEVIA.CIDE.GetInstance().Compile(CallaRo.enuVBACompileProject.enuGlobalAndCustom, "", False, False, False, False, Nothing, sErrors)
        Return CALMEVIA.CIDE.GetFailedFileVBAErrorMsg(sErrors).Where(Function(t) t.sName = sScript).Select(Function(t) t.sName & " " & t.nLine & " " & t.sDescription).ToArray()
    End Function

    ' The indicator's values on the closes 1, 2, 3
    Private Shared Function Values(ByVal oIndicator As CallaRo.CIndicatorBase) As Single()
        Dim afLong() As Single = Nothing, afShort() As Single = Nothing
        Assert.True(oIndicator.GetEntryFilterData(StartTests.LoadBars(New Single() {1, 2, 3}), New GartaRa.CIndicatorLib, afLong, afShort, False))
        Return afLong
    End Function

    ' The long stop's level at bar 2 of the closes 1, 2, 3, entered at bar 1
    Private Shared Function Level(ByVal oStop As CallaRo.CStopBase) As Single
        Dim tExit As New CallaRo.INorriVo.TypeExitInfo With {.nExitBar = 2}
        oStop.CalculateExit(True, StartTests.LoadBars(New Single() {1, 2, 3}), New GartaRa.CIndicatorLib, 1, 2, False, Nothing, Nothing, tExit)
        Return tExit.fCurrentLossLevel
    End Function

    Private Shared Sub DeleteProject()
        Directory.Delete(Path.Combine(StartTests.AppFolder(), "VBA", PROJECT), True)
    End Sub

End Class
