Imports System.Drawing
Imports System.IO
Imports CallaRo
Imports PelviLix
Imports Xunit

' A plug-in system as the libraries write them: an abstract base of the library and a concrete system with two parameters.
Public MustInherit Class CTestSystemBase
    Inherits CSystemBase
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
    End Sub
    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
    End Sub
End Class

Public Class CTestCrossSystem
    Inherits CTestSystemBase
    Public Sub New()
        MyBase.InitializeSystem(enuSystemClass.Standard)
        MyBase.InitializeDescription("Test Cross System", "TCS", "Fast average crosses the slow one")
        MyBase.InitializeDisplaySettings(1, Nothing, New Color() {Color.Green}, New enuLineStyle() {enuLineStyle.eztLSSolid}, Nothing)
        MyBase.InitializeParameters(2, New String() {"Fast Periods", "Slow Periods"}, New enuParamType() {enuParamType.Period, enuParamType.Period}, New Single() {5, 20})
        MyBase.InitializeParameterDisplaySettings(New Single() {1, 1}, New Single() {50, 200}, Nothing, Nothing, Nothing, Nothing)
    End Sub
End Class

' CPrintText's page body, printed onto a bitmap instead of a printer.
Public Class CTestPrintText
    Inherits CPrintText
    Public Function PrintBodyPage(ByVal sText As String, ByRef bMorePages As Boolean) As Integer
        masLines = Split(sText, vbCrLf)
        mnLine = 0
        Using oBitmap As New Bitmap(200, 200), g As Graphics = Graphics.FromImage(oBitmap)
            Dim e As New Printing.PrintPageEventArgs(g, New Rectangle(10, 10, 180, 180), New Rectangle(0, 0, 200, 200), Nothing)
            PrintBody(10, 10, e)
            bMorePages = e.HasMorePages
        End Using
        Return mnLine
    End Function
End Class

' 098_PelviLix: signals, ini files and their database, periods, plug-in discovery, options and profit maths, the plottable editor.
Public Class PelviLixTests

    Private Shared Function TempFile(ByVal sExtension As String) As String
        Return Path.Combine(Path.GetTempPath(), "PelviLixTests" & Guid.NewGuid().ToString("N") & sExtension)
    End Function

    <Fact>
    Public Sub SignalsRecordWhatASystemWrites()
        Dim oSignals As New CSignals
        oSignals.Reset()
        oSignals.AddSignal(enuSignals.Long, 2)
        oSignals.AddSignal(enuSignals.Short, 5)
        Assert.Equal(2, oSignals.NumberOfSignals)
        Assert.Equal(New enuSignals() {enuSignals.Long, enuSignals.Short}, oSignals.ArrSignals)
        Assert.Equal(New Integer() {2, 5}, oSignals.ArrRecordNumbers)
        Assert.Equal(enuSignals.Short, oSignals.LastSignal)
    End Sub

    <Fact>
    Public Sub SignalsGiveTradesAndKeepOnlyAcceptedDirections()
        Dim oSignals As New CSignals
        oSignals.Reset()
        oSignals.AcceptableSignals = CSignalsBase.enumAcceptableSignals.LongOnly
        oSignals.AddSignal(enuSignals.Long, 10.5F, 2)
        oSignals.AddSignal(enuSignals.Short, 3)
        oSignals.AddSignal(enuSignals.GetOutAtMarket, 4)
        Assert.Equal(2, oSignals.NumberOfSignals)
        ' The exit closes the long trade: entry 2 at the execution value, exit 4
        Dim nEntry, nExit, nNextEntry, nLastExit As Integer, fEntryValue As Single, bLong As Boolean
        Assert.True(oSignals.GetNextTrade(0, nEntry, nExit, nNextEntry, nLastExit, fEntryValue, bLong))
        Assert.Equal({2, 4, 3}, {nEntry, nExit, nNextEntry})
        Assert.Equal(10.5F, fEntryValue)
        Assert.True(bLong)
        Assert.False(oSignals.GetNextTrade(0, nEntry, nExit, nNextEntry, nLastExit, fEntryValue, bLong))
    End Sub

    <Fact>
    Public Sub IniFileIsWrittenAndRead()
        Dim sPath As String = TempFile(".ini")
        CIni.SaveStringToIni(sPath, "Chart", "Template", "Default")
        Assert.Equal("Default", CIni.LoadStringFromIni(sPath, "Chart", "Template", ""))
        Assert.Contains("[Chart]", File.ReadAllText(sPath))
        ' A missing key, section or file gives the default
        Assert.Equal("none", CIni.LoadStringFromIni(sPath, "Chart", "Missing", "none"))
        Assert.Equal("none", CIni.LoadStringFromIni(sPath, "Missing", "Template", "none"))
        Assert.True(CIni.LoadStringBooleanFromIni(TempFile(".ini"), "Chart", "Grid", True))
        CIni.SaveStringToIni(sPath, "Data", "Path", "C:\Data")
        Assert.Equal({"Chart", "Data"}, CIni.LoadSectionNamesFromIni(sPath).ToArray())
    End Sub

    <Fact>
    Public Sub IniDatabaseKeepsTypedSettingsThroughDAO()
        Dim sPath As String = TempFile(".mdb")
        Using oIni As New CIni(sPath, "INI")
            oIni.SaveData("General", "Profile", "Stocks")
            oIni.SaveData("General", "Bars", 500)
            oIni.SaveData("General", "Start", #1/6/2020#)
        End Using
        Using oIni As New CIni(sPath, "INI")
            Assert.Equal("Stocks", oIni.LoadData("General", "Profile", ""))
            Assert.Equal(500, oIni.LoadData("General", "Bars", 0))
            Assert.Equal(#1/6/2020#, oIni.LoadData("General", "Start", Date.MinValue))
            Assert.Equal(42, oIni.LoadData("General", "Missing", 42))
            ' A new table starts with its version row
            Assert.Equal("2005 R1", oIni.LoadData("Default", "Version", ""))
        End Using
    End Sub

    <Fact>
    Public Sub PeriodDescribesItsPeriodicity()
        Dim oPeriod As New CPeriod(enuPeriodicity.enuPeriodMinutes, 5, enuPeriodicity.enuPeriodMinutes, 5, "")
        Assert.Equal("5 MINUTES", oPeriod.Description)
        Assert.Equal("5 M", oPeriod.ShortDescription)
        Assert.True(oPeriod.Intraday)
        Dim oWeekly As New CPeriod(enuPeriodicity.enuPeriodWeekly, 2, enuPeriodicity.enuPeriodWeekly, 2, "")
        Assert.Equal("2 WK", oWeekly.ShortDescription)
        Assert.False(oWeekly.Intraday)
        ' A description parses back into the periodicity and compression
        Dim oParsed As New CPeriod
        oParsed.Description = "5 MINUTES"
        Assert.Equal(enuPeriodicity.enuPeriodMinutes, oParsed.Periodicity)
        Assert.Equal(5S, oParsed.Compression)
    End Sub

    <Fact>
    Public Sub PeriodOfCalculatedBarsParsesBackFromItsDescriptions()
        ' A range of 2 points on 5-minute bars
        Dim sParameters As String = CPeriod.BuildPeriodParamsString(2, enuPriceUnit.ABSOLUTE, 14, 0, True)
        Dim oRange As New CPeriod(enuPeriodicity.enuPeriodRange, CPeriod.CodeCompression(enuPriceUnit.ABSOLUTE, 2), enuPeriodicity.enuPeriodMinutes, 5, sParameters)
        Dim oParsed As New CPeriod
        oParsed.ShortDescription = oRange.ShortDescription
        Assert.Equal({enuPeriodicity.enuPeriodRange, enuPeriodicity.enuPeriodMinutes}, {oParsed.Periodicity, oParsed.BasePeriodicity})
        Assert.Equal(sParameters, oParsed.Parameters)
        oParsed.Description = oRange.Description
        Assert.Equal(sParameters, oParsed.Parameters)
        ' Three-line-break bars on daily bars
        oParsed.Description = New CPeriod(enuPeriodicity.enuPeriodThreeLineBreak, CPeriod.CodeCompression(enuPeriodicity.enuPeriodDaily, 1S), enuPeriodicity.enuPeriodDaily, 1, "").Description
        Assert.Equal({enuPeriodicity.enuPeriodThreeLineBreak, enuPeriodicity.enuPeriodDaily}, {oParsed.Periodicity, oParsed.BasePeriodicity})
    End Sub

    <Fact>
    Public Sub PrintedTextKeepsItsLastLineAndGoesPastAnOverlongLine()
        Dim oPrint As New CTestPrintText, bMorePages As Boolean
        ' A single line without a line break is printed
        Assert.Equal(1, oPrint.PrintBodyPage("Sub Main()", bMorePages))
        Assert.False(bMorePages)
        ' A line too long for the page is printed clipped, and the next page goes on after it
        Assert.Equal(1, oPrint.PrintBodyPage(New String("x"c, 5000) & vbCrLf & "End Sub", bMorePages))
        Assert.True(bMorePages)
    End Sub

    <Fact>
    Public Sub PlugInDiscoveryFindsTheSystemsOfAnAssembly()
        Dim asNames() As String = Nothing, nCount As Short
        Assert.True(modTypeLibUtils.GetObjectsByBaseTypeNET(GetType(CTestCrossSystem).Assembly.Location, GetType(CSystemBase), asNames, nCount))
        ' Indirect subclasses count; abstract and non-public ones do not
        Assert.Equal(1, nCount)
        Assert.Equal("Tests.CTestCrossSystem", asNames(0))
        Assert.True(modTypeLibUtils.GetObjectsByBaseTypeNET(GetType(CTestCrossSystem).Assembly.Location, GetType(CIndicatorBase), asNames, nCount))
        Assert.Equal(0, nCount)
    End Sub

    <Fact>
    Public Sub BlackScholesPriceGivesBackItsVolatility()
        Dim dStart As Date = #1/6/2020#, dExpiration As Date = #4/5/2020#
        Dim fCall, fPut, fTheo, fVega As Single, nIterations As Integer
        Dim dYears As Double = (dExpiration - dStart).TotalDays / 360
        Assert.True(modOptionsUtils.CalculateOptionValue(True, 100, 100, 0.05, 0.3, dStart, dExpiration, fCall))
        Assert.InRange(fCall, 6.4F, 6.8F)
        Dim dSeed As Double = modOptionsUtils.SeedCall(fCall, 100, 100, 0.05, dYears)
        Assert.Equal(0.3, modOptionsUtils.ImpliedVolatility(dSeed, True, fCall, 100, 100, 0.05, dStart, dExpiration, dYears, fTheo, fVega, nIterations), 2)
        ' Put-call parity: C - P = S - K e^(-rT)
        Assert.True(modOptionsUtils.CalculateOptionValue(False, 100, 100, 0.05, 0.3, dStart, dExpiration, fPut))
        Assert.Equal(100 - 100 * Math.Exp(-0.05 * dYears), fCall - fPut, 2)
    End Sub

    <Fact>
    Public Sub ProfitOfALongAndAShortTrade()
        Dim oProfitData As CProfitData = CProfitData.GetProfitData(Nothing, CallaRoTests.MakeDP())
        Dim tProfit As New modProfit.TypeProfit
        ' Long from 9 to 12 with 1 of commissions
        tProfit.Calculate(3, 252, oProfitData, 1.0, modSignals.enuSigSign.enuLong, 0, 9, 3, 12)
        Assert.Equal(3.0, tProfit.fGross)
        Assert.Equal(2.0, tProfit.fNet)
        ' Short from 12 to 9
        tProfit.Calculate(3, 252, oProfitData, 1.0, modSignals.enuSigSign.enuShort, 0, 12, 3, 9)
        Assert.Equal(3.0, tProfit.fGross)
        ' No direction, no profit
        tProfit.Calculate(3, 252, oProfitData, 1.0, modSignals.enuSigSign.enuNone, 0, 12, 3, 9)
        Assert.Equal(0.0, tProfit.fNet)
    End Sub

    <Fact>
    Public Sub SignificanceRatingOfSevenWinnersInTen()
        Assert.Equal(70.0, modProfit.TypeProfitStats.SignificanceRating(10, 7))
    End Sub

    <Fact>
    Public Sub ExpirationRuleCountsTheFirstAndLastWeekdayOfTheMonth()
        ' 1 Mar 2024 is a Friday
        Assert.Equal(#3/1/2024#, modFuturesUtils.CalcDateByRule("1 FR C", #3/10/2024#, Nothing))
        Assert.Equal(#2/23/2024#, modFuturesUtils.CalcDateByRule("LAST FR C", #2/10/2024#, Nothing))
    End Sub

    <Fact>
    Public Sub StockMarginCountsEachShareOnce()
        Dim oStock As New CPositionInfo(Nothing, True)
        oStock.SymbolType = enuSymbolType.kStock : oStock.Quantity = 100 : oStock.EntryPrice = 10
        Assert.Equal(1000.0, CTradeStats.Margin(New List(Of CPositionInfo) From {oStock}, 1))
    End Sub

    <Fact>
    Public Sub PlottableEditorShowsTheParameters()
        Using oForm As New frmPlottable
            oForm.Initialize(New CTestCrossSystem, enuPeriodicity.enuPeriodDaily, 1, True, False, True, Nothing)
            oForm.Show()
            Application.DoEvents()
            Dim colShown As New List(Of String), colControls As New Stack(Of Control)
            colControls.Push(oForm)
            While colControls.Count > 0
                Dim oControl As Control = colControls.Pop()
                If oControl.Visible AndAlso (TypeOf oControl Is Label OrElse TypeOf oControl Is TextBox) Then colShown.Add(oControl.Text)
                For Each oChild As Control In oControl.Controls
                    colControls.Push(oChild)
                Next
            End While
            Assert.Equal("Edit System Properties", oForm.Text)
            Assert.Contains("Fast Periods:", colShown)
            Assert.Contains("Slow Periods:", colShown)
            Assert.Contains("5", colShown)
            Assert.Contains("20", colShown)
            oForm.Close()
        End Using
    End Sub

    <Fact>
    Public Sub ProfileKeepsADescriptionSetBeforeItsSettingsAreRead()
        If modUtilityMain.goGlobals Is Nothing Then modUtilityMain.goGlobals = New CGlobals
        Using oProfile As New CProfile With {.ProfileDatabase = TempFile(".otp")}
            oProfile.Description = "Swing stocks"
            Assert.Equal("Swing stocks", oProfile.Description)
        End Using
    End Sub

    <Fact>
    Public Sub ProfileKeepsItsPortfolioSimulationSetting()
        If modUtilityMain.goGlobals Is Nothing Then modUtilityMain.goGlobals = New CGlobals
        Using oProfile As New CProfile With {.ProfileDatabase = TempFile(".otp")}
            ' Reading the description opens the profile's ini
            Assert.Equal("", oProfile.Description)
            oProfile.RunPortfolioSimulation = False
            Assert.False(oProfile.RunPortfolioSimulation)
        End Using
    End Sub

    <Fact>
    Public Sub PeriodBoxListsOnlyAnalyzedPeriodsUnlessShowAll()
        Using oBox As New ctlCmbPC
            oBox.Add(New CPeriod(enuPeriodicity.enuPeriodMinutes, 5), True)
            oBox.Add(New CPeriod(enuPeriodicity.enuPeriodMinutes, 15), False)
            Assert.Equal({"5 MINUTES"}, oBox.Items.Cast(Of String)())
            oBox.ShowAll = True
            Assert.Equal(2, oBox.Items.Count)
            oBox.ShowAll = False
            Assert.Equal(1, oBox.Items.Count)
        End Using
    End Sub

    <Fact>
    Public Sub PlotTemplateNamesItsCurrentProgram()
        Dim oTemplate As New CPlotTemplate(enuPlotType.enuPlotPattern)
        oTemplate.ProgID = "Patterns.CDoubleTop"
        Assert.Equal("CDoubleTop", oTemplate.ProgName)
        oTemplate.ProgID = "Patterns.CHeadAndShoulders"
        Assert.Equal("CHeadAndShoulders", oTemplate.ProgName)
    End Sub

    <Fact>
    Public Sub FilteredCopyGoesIntoSubfolders()
        Dim sSrc As String = TempFile(""), sDst As String = TempFile("")
        Directory.CreateDirectory(Path.Combine(sSrc, "Daily"))
        File.WriteAllText(Path.Combine(sSrc, "Daily", "MSFT.csv"), "1")
        File.WriteAllText(Path.Combine(sSrc, "Daily", "notes.txt"), "1")
        modFileUtils.CopyDirectory(sSrc, True, sDst, False, True, modFileUtils.enuOverwriteMode.enuAlwaysOverwrite, ".csv")
        Assert.True(File.Exists(Path.Combine(sDst, "Daily", "MSFT.csv")))
        Assert.False(File.Exists(Path.Combine(sDst, "Daily", "notes.txt")))
    End Sub

End Class
