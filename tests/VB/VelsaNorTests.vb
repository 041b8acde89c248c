Imports System.IO
Imports System.Reflection
Imports CallaRo
Imports VelsaNor
Imports Xunit

' 085, the script language's runtime: its functions called as a compiled script calls them, in the
' data context that 099's script plottables push, on bars the start loads, with the plottables
' created through the delegate and the name lists that the start hands the libraries
Public Class VelsaNorTests

    ' 60 daily closes that swing up and down while they climb
    Private Shared ReadOnly mafClose() As Single = Enumerable.Range(0, 60).Select(Function(n) CSng(Math.Round(100 + 10 * Math.Sin(n / 4.0) + n * 0.3, 2))).ToArray()

    ' The bars as the start loads them, the language started as the IDE (099's CIDE) starts it
    Private Shared Function LoadBars(ByVal afClose() As Single) As CDP
        Dim oDP As CDP = StartTests.LoadBars(afClose)
        _modMain._Initialize(Nothing)
        _modIndicators._Initialize(New GartaRa.CIndicatorLib())
        Return oDP
    End Function

    ' Pushes the bars as 099's CVBAIndicator does for a script's values (no chart)
    Private Shared Function PushBars(ByVal afClose() As Single) As CDP
        Dim oDP As CDP = LoadBars(afClose)
        _modMain._PushObjects(enumVBAScriptType.eScriptType_Indicator, oDP, Nothing, Nothing, enuSignals.eNULL, -1, -1, 0.0F, Nothing, Nothing)
        Return oDP
    End Function

    ' The plottable class a language function names (its CProperty)
    Private Shared Function ClassOf(ByVal sFunction As String) As String
        Return GetType(_modIndicators).GetMethods().First(Function(m) m.Name = sFunction).GetCustomAttribute(Of Editor.CProperty)().sClassName
    End Function

    ' What a plottable draws on the bars, created through gdelCreatePlottable
    Private Shared Function Plotted(ByVal sProgID As String, ByVal oDP As CDP, ByVal ParamArray afParams() As Single) As SortedDictionary(Of Integer, Single)
        Dim oIndicator As CIndicatorBase = CType(modMain.gdelCreatePlottable(sProgID), CIndicatorBase)
        For n As Integer = 0 To afParams.Length - 1
            oIndicator.ParameterValue(n) = afParams(n)
        Next
        Dim oPlot As New ChartPlot.CChartPlot
        oPlot.Initialize(Nothing, oDP, oDP.Periodicity, oDP.Compression, oIndicator.Name, oIndicator.PlotType, enuPCDChartZone.enuChartZonePricePlot)
        oIndicator.Plot(oDP, New GartaRa.CIndicatorLib, oPlot, Nothing)
        Return oPlot.Lines(0).Values
    End Function

    ' The function's value at each bar where the plottable draws a value (Single.MinValue marks none)
    Private Shared Sub AssertValues(ByVal colExpected As SortedDictionary(Of Integer, Single), ByVal afActual() As Single)
        Assert.Equal(mafClose.Length, afActual.Length)
        Assert.Contains(colExpected.Values, Function(f) f > Single.MinValue)
        For Each oValue As KeyValuePair(Of Integer, Single) In colExpected.Where(Function(o) o.Value > Single.MinValue)
            Assert.Equal(oValue.Value, afActual(oValue.Key))
        Next
    End Sub

    <Fact>
    Public Sub IndicatorFunctionsGiveTheValuesTheirPlottablesDraw()
        Dim oDP As CDP = PushBars(mafClose)
        Try
            ' The indicator engine's classes, named as NSIndi.* (the platform's namespace) or GartaRa.*
            Assert.Equal("NSIndi.CSimpleMovAvg", ClassOf("Average"))
            AssertValues(Plotted(ClassOf("Average"), oDP, 10), _modIndicators.Average(10))
            AssertValues(Plotted(ClassOf("RelativeStrengthIndex"), oDP, 14), _modIndicators.RelativeStrengthIndex(14))
            AssertValues(Plotted(ClassOf("MovingAverageConvergenceDivergence"), oDP, 12, 26), _modIndicators.MovingAverageConvergenceDivergence(12, 26))
            ' A plug-in of the build, which the function finds by the name the start registered
            AssertValues(Plotted(ClassOf("HullMA"), oDP, 9), _modIndicators.HullMA(9))
            Assert.False(_modMain._GetVBAFailure())
        Finally
            _modMain._PopObjects()
        End Try
    End Sub

    <Fact>
    Public Sub ASystemAsIndicatorGivesItsSignalsPerBar()
        Dim sFile As String = StartTests.BarFile(mafClose)
        Dim oDP As CDP = PushBars(mafClose)
        Dim afSignals() As Single
        Try
            afSignals = _modIndicators.SystemAsIndicator("CCI-C", 0, 0, 0, 0, 0, 0, 0, 0, 0, 0)
        Finally
            _modMain._PopObjects()
        End Try
        ' The start runs the same system (Commodity Channel Index Crossover) on the same bars: 1 where it goes long,
        ' -1 where it goes short, 0 elsewhere
        Dim afExpected(mafClose.Length - 1) As Single
        For Each sLine As String In StartTests.RunFile("BraveLor.CSystemCCIC", sFile)
            Dim asField() As String = sLine.Split(" "c)
            afExpected(CInt(asField(0))) = If(asField(2) = "Long", 1, If(asField(2) = "Short", -1, 0))
        Next
        Assert.Contains(1.0F, afExpected)
        Assert.Equal(afExpected, afSignals)
    End Sub

    ' A consolidation pattern system of 11 parameters (none in the build) that keeps the anchor
    ' distance it is handed
    Private Class CConsolidationSystem
        Inherits CSystemBase
        Public Shared fAnchorDistance As Single
        Public Sub New()
            InitializeParameters(11, Enumerable.Range(1, 11).Select(Function(n) "P" & n).ToArray(), Enumerable.Repeat(enuParamType.Float, 11).ToArray(), New Single(10) {})
        End Sub
        Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        End Sub
        Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
            fAnchorDistance = ParameterValue(6)
        End Sub
    End Class

    <Fact>
    Public Sub TheConsolidationPatternGetsAFractionalAnchorDistanceAsGiven()
        PushBars(mafClose)
        Dim colSystems As Collections.SortedList = CType(GetType(CLanguageLib).GetField("mcolSystemsByShortName", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), Collections.SortedList)
        Dim delCreate As DelegateCreatePlottable = modMain.gdelCreatePlottable
        colSystems("PAT7-CNS") = "Test.CConsolidationSystem"
        modMain.gdelCreatePlottable = Function(s) If(s = "Test.CConsolidationSystem", New CConsolidationSystem, delCreate(s))
        Try
            _modIndicators.PatternConsolidation(0, 0, 1, 2, 5, 50, 1.5, 0.5, 2, 1, 1)
            Assert.Equal(1.5F, CConsolidationSystem.fAnchorDistance)
        Finally
            _modMain._PopObjects()
            modMain.gdelCreatePlottable = delCreate
            colSystems.Remove("PAT7-CNS")
        End Try
    End Sub

    <Fact>
    Public Sub APluginThatIsNotThereFlagsTheScriptAndGivesZeros()
        PushBars(mafClose)
        Try
            ' NSRhinoSuite is in no part of the build
            Assert.Equal(New Single(mafClose.Length - 1) {}, _modIndicators.RhinoHullMA(10))
            Assert.True(_modMain._GetVBAFailure())
        Finally
            _modMain._PopObjects()
        End Try
    End Sub

    <Fact>
    Public Sub TheDataContextIsAStackOfItsThread()
        Dim oOuter As CDP = PushBars(mafClose)
        Try
            ' A script run inside a script (a multi-timeframe indicator) pushes its own bars and records
            Dim oInner As CDP = StartTests.LoadBars(mafClose.Take(20).ToArray())
            _modMain._PushObjects(enumVBAScriptType.eScriptType_Indicator, oInner, 5, 15, Nothing, Nothing, enuSignals.eNULL, -1, -1, 0.0F, Nothing, Nothing)
            Assert.Same(oInner, _modMain.SymbolData)
            Assert.Equal({5, 15}, {_modMain.StartRec, _modMain.EndRec})
            Assert.Equal(20, _modIndicators.Average(3).Length)
            _modMain._SetVBAFailure(True)
            ' Another thread has no script context of its own
            Dim oError As Exception = Nothing
            Dim oThread As New Threading.Thread(Sub()
                                                    Try
                                                        Dim oDP As CNSDPBase = _modMain.SymbolData
                                                    Catch ex As Exception
                                                        oError = ex
                                                    End Try
                                                End Sub)
            oThread.Start()
            oThread.Join()
            Assert.NotNull(oError)
            _modMain._PopObjects()
            ' The outer script's bars, records and failure flag are back
            Assert.Same(oOuter, _modMain.SymbolData)
            Assert.Equal({0, 59}, {_modMain.StartRec, _modMain.EndRec})
            Assert.False(_modMain._GetVBAFailure())
        Finally
            _modMain._PopObjects()
        End Try
    End Sub

    <Fact>
    Public Sub APlotCallDrawsItsLineWhenTheScriptPlots()
        Dim oDP As CDP = LoadBars(mafClose)
        Dim afMid() As Single = mafClose.Select(Function(f) f - 5).ToArray()
        For Each bPlot As Boolean In {True, False}
            ' As 099's CVBAIndicator.Plot pushes it: the chart and the script's plottable (a plottable of three lines)
            Dim oPlot As New ChartPlot.CChartPlot
            oPlot.Initialize(Nothing, oDP, oDP.Periodicity, oDP.Compression, "Script", enuPlotType.enuPlotTypeIndicator, enuPCDChartZone.enuChartZonePricePlot)
            _modMain._PushObjects(enumVBAScriptType.eScriptType_Indicator, oDP, oPlot, Nothing, enuSignals.eNULL, -1, -1, 0.0F, modMain.gdelCreatePlottable("GartaRa.CBollingerBands"), Nothing, Nothing)
            Try
                ' The translated script pushes its plot flag around its body
                _modPlot.PushPlotFlag(bPlot)
                Try
                    _modPlot.Plot("Mid", afMid)
                    _modPlot.PlotPrice("Close", mafClose)
                Finally
                    _modPlot.PopPlotFlag()
                End Try
                Assert.Equal(bPlot, _modPlot._Plotted)
                _modPlot._PlotMultiple()
            Finally
                _modMain._PopObjects()
            End Try
            If bPlot Then
                Assert.Equal({"PlotFullIndicator 1", "PlotPriceIndicator 2"}, oPlot.Lines.Select(Function(o) o.Name))
                Assert.Equal(afMid, oPlot.Lines(0).Values.Values)
                Assert.Equal(mafClose, oPlot.Lines(1).Values.Values)
            Else
                Assert.Empty(oPlot.Lines)
            End If
        Next
    End Sub

    <Fact>
    Public Sub ASystemScriptsSignalsFallWithinItsRecords()
        Dim oDP As CDP = LoadBars(mafClose)
        Dim oSignals As New PelviLix.CSignals
        ' As 099's CVBASystem pushes it for the records 5 to 40
        _modMain._PushObjects(enumVBAScriptType.vbastSystem, oDP, Nothing, oSignals, enuSignals.all, 5, 40, 0.0F, Nothing, Nothing, Nothing)
        Try
            Signal.Type(3) = Signal.LongSignal
            Signal.Type(10) = Signal.LongSignal
            Signal.Type(25) = Signal.ExitSignal
            Signal.Type(45) = Signal.ShortSignal
        Finally
            _modMain._PopObjects()
        End Try
        Assert.Equal({10, 25}, oSignals.ArrRecordNumbers.Take(oSignals.NumberOfSignals))
        Assert.Equal(New enuSignals() {enuSignals.eEnterLong, enuSignals.eExit}, oSignals.ArrSignals.Take(oSignals.NumberOfSignals).ToArray())
    End Sub

    <Fact>
    Public Sub AStopScriptsFirstExitAndItsLevelsAreKeptForTheStop()
        Dim oDP As CDP = LoadBars(mafClose)
        ' As 099's CVBAStop pushes it: a long position entered at bar 5 at 101.5, scanned to bar 50
        _modMain._PushObjects(enumVBAScriptType.VBAStop, oDP, Nothing, Nothing, enuSignals.eLongEntry, 5, 50, 101.5F, Nothing, Nothing)
        Try
            Assert.Equal(enuSignals.eLongEntry, Signal.Type(0))
            Assert.Equal(101.5F, Signal.EntryPrice)
            For n As Integer = 5 To 50
                Signal.ExitLevel(n) = mafClose(n) - 3
            Next
            Signal.Type(3) = Signal.ExitSignal
            Signal.Type(30) = Signal.ExitSignal
            Signal.Type(40) = Signal.ExitSignal
            ' What CVBAStop.CalculateExit reads: the first exit after the entry, and the level there
            Assert.True(Signal._ExitSet)
            Assert.Equal({30, 30}, {Signal._StopExitRecord, Signal.ExitRecord})
            Assert.Equal(mafClose(30) - 3, Signal._StopLevel(30))
        Finally
            _modMain._PopObjects()
        End Try
    End Sub

    <Fact>
    Public Sub AnotherSymbolsClosesLineUpWithTheScriptsBars()
        ' The other symbol's bar file beside the script's (the start's data-profile manager reads
        ' <Symbol>.csv there); it lacks the script's bars 10 to 12
        Dim sSymbol As String = "R" & Guid.NewGuid().ToString("N")
        Dim afOther() As Single = mafClose.Select(Function(f) f * 2).ToArray()
        File.WriteAllLines(Path.Combine(Path.GetTempPath(), sSymbol & ".csv"), Enumerable.Range(0, 60).Where(Function(n) n < 10 OrElse n > 12).Select(Function(n) String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{1},{1},{1},1000", #1/1/2024#.AddDays(n), afOther(n))))
        PushBars(mafClose)
        Try
            Dim afClose() As Single = _modMain.GetClose(sSymbol)
            ' Where the other symbol has no bar, its last close before it carries on
            Assert.Equal(afOther.Select(Function(f, n) If(n >= 10 AndAlso n <= 12, afOther(9), f)), afClose)
        Finally
            _modMain._PopObjects()
            File.Delete(Path.Combine(Path.GetTempPath(), sSymbol & ".csv"))
        End Try
    End Sub

    ' A script that is no price study has no stop or profit levels: reading one gives 0
    <Fact>
    Public Sub AScriptWithoutExitLevelsReadsThemAsZero()
        Dim oDP As CDP = LoadBars(mafClose)
        _modMain._PushObjects(enumVBAScriptType.vbastSystem, oDP, Nothing, New PelviLix.CSignals, enuSignals.all, 5, 40, 0.0F, Nothing, Nothing, Nothing)
        Try
            Assert.Equal({0.0F, 0.0F}, {Signal._StopLevel(10), Signal._ProfitLevel(10)})
        Finally
            _modMain._PopObjects()
        End Try
    End Sub

    ' A line a script plots bar by bar (here every other bar) is drawn bridged over the bars it skipped
    <Fact>
    Public Sub ALinePlottedBarByBarIsBridgedOverItsGaps()
        Dim oDP As CDP = LoadBars(mafClose)
        Dim oPlot As New ChartPlot.CChartPlot
        oPlot.Initialize(Nothing, oDP, oDP.Periodicity, oDP.Compression, "Script", enuPlotType.enuPlotTypeIndicator, enuPCDChartZone.enuChartZonePricePlot)
        _modMain._PushObjects(enumVBAScriptType.eScriptType_Indicator, oDP, oPlot, Nothing, enuSignals.eNULL, -1, -1, 0.0F, modMain.gdelCreatePlottable("GartaRa.CBollingerBands"), Nothing, Nothing)
        Try
            _modPlot.PushPlotFlag(True)
            Try
                For n As Integer = 0 To 58 Step 2
                    _modPlot._Plot(n, "Even", n)
                Next
            Finally
                _modPlot.PopPlotFlag()
            End Try
            _modPlot._PlotMultiple()
        Finally
            _modMain._PopObjects()
        End Try
        Assert.Equal(Enumerable.Range(0, 59).Select(Function(n) CSng(n)), oPlot.Lines(0).Values.Values)
    End Sub

End Class
