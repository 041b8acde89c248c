Imports Xunit

' 087_NSMoneyZoneTwo: the money-zone systems, profit stop and indicators. A January of bars
' around 100 (High 101, Low 99) makes the money zone over February's bars: about 101 to 99.4.
Public Class NSMoneyZoneTwoTests

    ' January's weekdays, then February's bars from the 1st on ("Open,High,Low,Close")
    Private Shared Function JanuaryThen(ByVal ParamArray asFebruary() As String) As IEnumerable(Of String)
        Dim asBars As New List(Of String)
        For Each dDay As Date In Enumerable.Range(0, 31).Select(Function(n) #1/1/2024#.AddDays(n)).Where(Function(d) d.DayOfWeek <> DayOfWeek.Saturday AndAlso d.DayOfWeek <> DayOfWeek.Sunday)
            asBars.Add(String.Format("{0:yyyy-MM-dd},100,101,99,100", dDay))
        Next
        Dim dFeb As Date = #2/1/2024#
        For Each sBar As String In asFebruary
            If dFeb.DayOfWeek = DayOfWeek.Saturday Then dFeb = dFeb.AddDays(2)
            asBars.Add(String.Format("{0:yyyy-MM-dd},{1}", dFeb, sBar))
            dFeb = dFeb.AddDays(1)
        Next
        Return asBars
    End Function

    ' Above the anchor (107), down through the ARM on bar 26 and not under the cushion, then a close over the trigger on bar 27
    Private Shared ReadOnly masBounce As IEnumerable(Of String) = JanuaryThen("104,105,103,104", "106,107,105,106", "106,107,105,106", "105,106,101.5,103", "103,105,102.6,104.5", "104.5,106,104,105.5")

    <Fact>
    Public Sub BounceBuysAReturnUpFromTheZoneHigh()
        Assert.Equal({"27 2024-02-07 Long"}, RunOnBars("NSMoneyZoneTwo.CSystemMZBounce", masBounce))
    End Sub

    ' From under the zone (low 97.5), up through the ARM on bar 24, a close over the trigger on bar 25
    Private Shared ReadOnly masBreakout As IEnumerable(Of String) = JanuaryThen("99,99.5,97.5,99", "99.5,101,100,100.5", "100.5,104,100.2,103.8", "103.8,104.5,103,104")

    <Fact>
    Public Sub BreakoutBuysAClimbThroughTheZoneHigh()
        Assert.Equal({"25 2024-02-05 Long"}, RunOnBars("NSMoneyZoneTwo.CSystemMZBreakout2", masBreakout))
    End Sub

    ' From above (high 104), down through the zone low's ARM on bar 25, back over the trigger on bar 26
    Private Shared ReadOnly masReversal As IEnumerable(Of String) = JanuaryThen("103,104,102.5,103.5", "103.5,104,101,101.5", "101.5,102,99.5,100", "100,102.5,99.8,102.2", "102.2,103,101.5,102.5")

    <Fact>
    Public Sub ReversalBuysATurnUpAtTheZoneLow()
        Assert.Equal({"26 2024-02-06 Long"}, RunOnBars("NSMoneyZoneTwo.CSystemMZReversal2", masReversal))
    End Sub

    <Fact>
    Public Sub ProfitStopOfAShortIsTheZoneLowPlusHalfAnATR()
        ' Zone low 99.4 at entry, ATR 2.14 on the bar before: 100.47, reached by bar 25's low
        Assert.Equal({"24 2024-02-02 100.47", "25 2024-02-05 100.47 exit"}, RunOnBars("NSMoneyZoneTwo.CMZFixedProfitStop", masReversal, "entry=24", "short"))
        ' Unit 0 (none) is a unit too: its zone low 99 gives 100.07
        Assert.Equal({"24 2024-02-02 100.07", "25 2024-02-05 100.07 exit"}, RunOnBars("NSMoneyZoneTwo.CMZFixedProfitStop", masReversal, "10", "0", "entry=24", "short"))
    End Sub

    <Fact>
    Public Sub VolumeAtPriceDrawsThePeriodsVolumeProfile()
        ' Rows of 1 (size 1 in price units) from 99 to 105, each drawn from the period's first bar for its share of
        ' the period's volume: January's rows 99 to 101 two bars long, the others under a bar; the value line 0 over January, 99 after it
        Assert.Equal({"PlotPriceMultiPolyLine 1", "0 2024-01-01 0 colour FF0000", "22 2024-01-31 0 colour FF0000", "PlotPriceMultiPolyLine 2", "22 2024-01-31 99 colour FF0000", "28 2024-02-08 99 colour FF0000", "23 PlotPriceLine 23=99 to 25=99", "23 PlotPriceLine 23=100 to 25=100", "23 PlotPriceLine 23=101 to 25=101",
                      "23 PlotPriceLine 23=102 to 23=102", "23 PlotPriceLine 23=103 to 23=103", "23 PlotPriceLine 23=104 to 23=104", "23 PlotPriceLine 23=105 to 23=105"},
                     Drawn("NSMoneyZoneTwo.CVolumeAtPrice", masBounce, 1, 2))
    End Sub

    ' Weekdays from Monday 2024-01-01: three weeks at 100 (High 101, Low 99), then 99, 98, 97, 96, 95
    Friend Shared ReadOnly masWeeks As IEnumerable(Of String) = Enumerable.Range(0, 20).Select(
        Function(n) String.Format("{0:yyyy-MM-dd},{1},{2},{3},{1}", #1/1/2024#.AddDays((n \ 5) * 7 + n Mod 5), Math.Min(100, 114 - n), Math.Min(100, 114 - n) + 1, Math.Min(100, 114 - n) - 1))

    <Fact>
    Public Sub ValueLineIsEachWeeksPointOfControlFromItsBoundary()
        ' Weekly periods of 5 days: 100 from the first Monday (bar 5); the week that falls to 99 moves it to 99 on bar 15
        Dim afValue()() As Single = Filtered("NSMoneyZoneTwo.CValueLine", masWeeks, 1, 2, 5, 1, 1)
        Assert.Equal({0, 100, 100, 99}, {afValue(0)(4), afValue(0)(5), afValue(0)(14), afValue(0)(15)})
    End Sub

    ' The strategy engine (100) leaves Money Zone 2's indicators out while the licence service
    ' refuses Money Zone 2 (as it does here), so the start does not find them; they are created
    ' from the plug-in itself, given the bars as the start gives them
    Private Shared Function Indicator(ByVal sProgID As String, ByVal afParams() As Single) As CallaRo.CIndicatorBase
        StartTests.FindPlugins()
        Assert.Throws(Of ArgumentException)(Function() Start.modStart.CreateObject(sProgID))
        Dim oIndicator As CallaRo.CIndicatorBase = CType(Activator.CreateInstanceFrom(IO.Path.Combine(StartTests.AppFolder(), "Plugins", "NSMoneyZoneTwo.nsl.dll"), sProgID).Unwrap(), CallaRo.CIndicatorBase)
        For n As Integer = 0 To afParams.Length - 1
            oIndicator.ParameterValue(n) = afParams(n)
        Next
        Return oIndicator
    End Function

    Private Shared Function Bars(ByVal asBars As IEnumerable(Of String)) As CallaRo.CDP
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "P" & Guid.NewGuid().ToString("N") & ".csv")
        IO.File.WriteAllLines(sFile, asBars.Select(Function(s) s & ",1000"))
        Dim oMgr As New Start.CBarFileDPMgr(IO.Path.GetTempPath())
        CallaRo.modMain.goIOTDPMgr = oMgr
        Return oMgr.LoadBarFile(sFile)
    End Function

    ' What the indicator draws, in the lines the start's run prints
    Private Shared Function Drawn(ByVal sProgID As String, ByVal asBars As IEnumerable(Of String), ByVal ParamArray afParams() As Single) As String()
        Dim oIndicator As CallaRo.CIndicatorBase = Indicator(sProgID, afParams)
        Dim oDP As CallaRo.CDP = Bars(asBars)
        Dim oPlot As New ChartPlot.CChartPlot
        Dim asLines As New List(Of String)
        oPlot.Initialize(Nothing, oDP, oDP.Periodicity, oDP.Compression, oIndicator.Name, oIndicator.PlotType, CallaRo.enuPCDChartZone.enuChartZonePricePlot)
        oIndicator.Plot(oDP, New GartaRa.CIndicatorLib, oPlot, Nothing)
        For Each oLine As ChartPlot.CChartPlot.CLine In oPlot.Lines
            asLines.Add(oLine.Name)
            For Each oValue As KeyValuePair(Of Integer, Single) In oLine.Values
                Dim nColor As Integer
                asLines.Add(String.Format("{0} {1:yyyy-MM-dd} {2}{3}", oValue.Key, oDP.Date(oValue.Key), oValue.Value, If(oLine.Colors.TryGetValue(oValue.Key, nColor), " colour " & Hex(nColor), "")))
            Next
        Next
        For Each oMark As ChartPlot.CChartPlot.CMark In oPlot.Marks
            asLines.Add(String.Format("{0} {1} {2}", oMark.Record, oMark.Name, oMark.Text))
        Next
        Return asLines.ToArray()
    End Function

    ' The indicator's long and short values per bar (GetEntryFilterData)
    Private Shared Function Filtered(ByVal sProgID As String, ByVal asBars As IEnumerable(Of String), ByVal ParamArray afParams() As Single) As Single()()
        Dim oIndicator As CallaRo.CIndicatorBase = Indicator(sProgID, afParams)
        Dim afLong() As Single = Nothing, afShort() As Single = Nothing
        Assert.True(oIndicator.GetEntryFilterData(Bars(asBars), New GartaRa.CIndicatorLib, afLong, afShort, False))
        Return {afLong, afShort}
    End Function

End Class
