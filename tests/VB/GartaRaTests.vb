Imports System.IO
Imports CallaRo
Imports GartaRa
Imports Xunit

' 084_GartaRa: the indicator engine (CIndicatorLib, partly through libOSIndi.so), a market-breadth
' indicator and a calculation object, on bars made here; values worked out by hand.
Public Class GartaRaTests

    Private Const FLT_FLOOR As Single = -3.402823466E+38
    Private ReadOnly moLib As New CIndicatorLib
    ' Five bars: true ranges 2, 2, 2, 2, 3
    Private ReadOnly mafHigh() As Single = {10, 11, 12, 11, 13}
    Private ReadOnly mafLow() As Single = {8, 9, 10, 9, 10}
    Private ReadOnly mafClose() As Single = {9, 10, 11, 10, 13}

    Private Shared Sub AssertValues(ByVal afExpected() As Single, ByVal afActual() As Single)
        Assert.Equal(afExpected.Length, afActual.Length)
        For n As Integer = 0 To afExpected.Length - 1
            Assert.Equal(afExpected(n), afActual(n), 3)
        Next
    End Sub

    <Fact>
    Public Sub SimpleAndExponentialMovingAverages()
        Dim afSMA() As Single = Nothing, afEMA() As Single = Nothing
        Assert.True(moLib.indSimpleMovAvg(0, 5, mafClose, 3, afSMA))
        AssertValues({FLT_FLOOR, FLT_FLOOR, 10, 31 / 3.0F, 34 / 3.0F}, afSMA)
        ' k = 2 / (3 + 1) = 0.5 from the first close: 9, 9.5, 10.25, 10.125, 11.5625
        Assert.True(moLib.indExpMovAvg(0, 5, mafClose, 3, afEMA))
        AssertValues({FLT_FLOOR, FLT_FLOOR, 10.25, 10.125, 11.5625}, afEMA)
    End Sub

    <Fact>
    Public Sub RelativeStrengthIndexSmoothsGainsAndLossesTheWilderWay()
        ' Changes +1 +1 -1 +2 -1; over 3: gain 2/3, loss 1/3 -> 66.67; then gain 10/9, loss 2/9
        ' -> 83.33; then gain 20/27, loss 13/27 -> 60.61
        Dim afRSI() As Single = Nothing
        Assert.True(moLib.indRelStrengthIndex(0, 6, New Single() {10, 11, 12, 11, 13, 12}, 3, afRSI))
        AssertValues({FLT_FLOOR, FLT_FLOOR, FLT_FLOOR, 200 / 3.0F, 250 / 3.0F, 2000 / 33.0F}, afRSI)
    End Sub

    <Fact>
    Public Sub MACDIsTheFastLessTheSlowExponentialAverage()
        ' EMA(2) = 1, 5/3, 29/9, 173/27; EMA(3) = 1, 3/2, 11/4, 43/8
        Dim afMACD() As Single = Nothing
        Assert.True(moLib.indMACD(0, 4, New Single() {1, 2, 4, 8}, 2, 3, afMACD))
        AssertValues({FLT_FLOOR, FLT_FLOOR, 29 / 9.0F - 11 / 4.0F, 173 / 27.0F - 43 / 8.0F}, afMACD)
    End Sub

    <Fact>
    Public Sub BollingerBandsLieTwoDeviationsAroundTheAverage()
        ' Windows {1,2,3}, {2,3,4}, {3,4,6}: means 2, 3, 13/3; deviations sqrt(2/3), sqrt(2/3), sqrt(14/9)
        Dim afUpper() As Single = Nothing, afDev() As Single = Nothing, afMid() As Single = Nothing, afLower() As Single = Nothing
        Assert.True(moLib.indBollingerBands(0, 5, New Single() {1, 2, 3, 4, 6}, 3, 2, afUpper, afDev, afMid, afLower))
        Dim fDev As Single = CSng(Math.Sqrt(2 / 3)), fDev4 As Single = CSng(Math.Sqrt(14 / 9))
        AssertValues({FLT_FLOOR, FLT_FLOOR, 2, 3, 13 / 3.0F}, afMid)
        AssertValues({FLT_FLOOR, FLT_FLOOR, 2 + 2 * fDev, 3 + 2 * fDev, 13 / 3.0F + 2 * fDev4}, afUpper)
        AssertValues({FLT_FLOOR, FLT_FLOOR, 2 - 2 * fDev, 3 - 2 * fDev, 13 / 3.0F - 2 * fDev4}, afLower)
    End Sub

    <Fact>
    Public Sub WildersVolatilitySmoothsTheTrueRange()
        ' Seed: mean of the first 3 true ranges = 2; then (2 * 2 + 2) / 3 = 2, (2 * 2 + 3) / 3 = 7/3
        Dim afWVI() As Single = Nothing
        Assert.True(moLib.indWildersVolatility(0, 5, mafHigh, mafLow, mafClose, 3, afWVI))
        AssertValues({0, 0, 2, 2, 7 / 3.0F}, afWVI)
    End Sub

    <Fact>
    Public Sub StochasticsThroughTheNativeLibrary()
        ' Raw %K over 3 bars: 75, 100/3, 100; %K slowed over 2: 325/6, 200/3; %D over 2: 725/12
        Dim afK() As Single = Nothing, afD() As Single = Nothing
        Assert.True(File.Exists(Path.Combine(Path.GetDirectoryName(GetType(CIndicatorLib).Assembly.Location), "libOSIndi.so")))
        Assert.True(moLib.indStochastic(0, 5, mafHigh, mafLow, mafClose, 3, 2, 2, afK, afD))
        AssertValues({FLT_FLOOR, FLT_FLOOR, FLT_FLOOR, 325 / 6.0F, 200 / 3.0F}, afK)
        AssertValues({FLT_FLOOR, FLT_FLOOR, FLT_FLOOR, FLT_FLOOR, 725 / 12.0F}, afD)
    End Sub

    <Fact>
    Public Sub ZigZagConfirmsEachTurnByTheNextOne()
        ' Highs climb to bar 4, fall to bar 8, climb to bar 12 and fall; lows lie 1 below. With a
        ' strength of 2 bars, the peak at 4 stands once the valley at 8 has two higher lows after
        ' it (bar 10), and the valley at 8 once the peak at 12 has two lower highs (bar 14).
        Dim afHigh() As Single = {2, 3, 4, 5, 6, 5, 4, 3, 2, 3, 4, 5, 6, 5, 4}
        Dim afLow(14) As Single, anPeaks() As Integer = Nothing, anValleys() As Integer = Nothing
        For n As Integer = 0 To 14
            afLow(n) = afHigh(n) - 1
        Next
        Assert.True(moLib.indZigZag(0, 15, afHigh, afLow, 2, anPeaks, anValleys))
        Assert.Equal({-1, -1, -1, -1, -1, -1, -1, -1, -1, -1, 4, 4, 4, 4, 4}, anPeaks)
        Assert.Equal({-1, -1, -1, -1, -1, -1, -1, -1, -1, -1, -1, -1, -1, -1, 8}, anValleys)
    End Sub

    <Fact>
    Public Sub SwingIndexFollowsTheMoveOfTheClose()
        ' Bar 1 closes 2 up and 2 above its open: N = 2 + 0.5 x 2 + 0.25 x 0 = 3, R = 2 (high -
        ' low), K = 2 (high - previous close), so 50 x 3 / 2 x 2 / 3 (limit move) = 50
        Dim afSI() As Single = Nothing
        Assert.True(moLib.indSwingIndex(0, 2, New Single() {10, 10}, New Single() {11, 12}, New Single() {9, 10}, New Single() {10, 12}, 3, afSI))
        AssertValues({0, 50}, afSI)
    End Sub

    <Fact>
    Public Sub UpperTrendLineJoinsTheFallingPeaksUntilAHighBreaksIt()
        ' Short-term peaks at 16 (bar 3), 15 (bar 8) and 14 (bar 13), lows 2 below the highs: the
        ' line through the first two falls 0.2 a bar, holds at bar 13 (14) and is broken by the
        ' high of 14 on bar 19, where it stands at 12.8
        Dim afHigh() As Single = {10, 12, 14, 16, 14, 12, 10, 12, 15, 13, 11, 9, 11, 14, 12, 10, 8, 10, 12, 14, 16, 18}
        Dim oDP As CDP = CallaRoTests.MakeDP(22)
        oDP.SetPriceArr(22, afHigh.Select(Function(f) f - 1).ToArray(), afHigh, afHigh.Select(Function(f) f - 2).ToArray(), afHigh.Select(Function(f) f - 1).ToArray(), New Single(21) {}, oDP.ArrDate, Nothing)
        Dim oCalc As CCalculationsBase = oDP.GetDPCalculation(enuDPCalculationType.PeakValleyLineCalculation, enuTerm.enuTermShort, Nothing)
        Assert.Equal(22, oCalc.ArrayNumRec(0))
        Dim tLine As tTrendLine = oCalc.TrendLineDataByRecord(True, 15)
        Assert.Equal(3, tLine.nStart)
        Assert.Equal(16, tLine.fSlope * oDP.TBO(3) + tLine.fIntercept, 2)
        Assert.Equal(15, tLine.fSlope * oDP.TBO(8) + tLine.fIntercept, 2)
        Assert.Equal(19, tLine.nBroken)
    End Sub

    ' The data manager hands out one breadth series for whatever symbol is asked, and keeps the name
    Private Class CBreadthData
        Implements IOTDPMgr
        Public sAsked As String
        Public Function GetDPExEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bUselDP As Boolean, ByVal bKeepReference As Boolean) As IOTDP Implements IOTDPMgr.GetDPExEx
            sAsked = sSymbol
            Dim oDP As CDP = CallaRoTests.MakeDP(5)
            oDP.SetPriceArr(5, New Single(4) {}, New Single(4) {}, New Single(4) {}, New Single() {100, 150, 120, 90, 200}, New Single(4) {}, oDP.ArrDate, Nothing)
            Return oDP
        End Function
        Public Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bUselDP As Boolean) As IOTDP Implements IOTDPMgr.GetDPEx
            Return GetDPExEx(sSymbol, sCountry, sExchange, nSymbolType, tDPSymbol, nPeriodicity, nCompression, bUselDP, False)
        End Function
        Public Function GetDataReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bUselDP As Boolean, ByRef oRTData As IOTRTData) As IOTDP Implements IOTDPMgr.GetDataReference
            Return Nothing
        End Function
        Public Sub FreeDataReference(ByVal oRTData As IOTRTData) Implements IOTDPMgr.FreeDataReference
        End Sub
        Public Function GetTradePeriod(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC Implements IOTDPMgr.GetTradePeriod
            Return Nothing
        End Function
        Public Sub GetConfirmingSymbolOT(ByVal nType As enuDPConfirmation, ByVal sDPSymbol As String, ByVal sDPCountry As String, ByVal sDPExchange As String, ByVal nDPSymbolType As enuSymbolType, ByRef sSymbol As String, ByRef sCountry As String, ByRef sExchange As String, ByRef nSymbolType As enuSymbolType) Implements IOTDPMgr.GetConfirmingSymbolOT
        End Sub
        Public Function GetSymbolObject(ByVal oDP As IOTDP) As LandeBex Implements IOTDPMgr.GetSymbolObject
            Return Nothing
        End Function
        Public Function CreateDP(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oTimeframe As IPeriod) As IOTDP Implements IOTDPMgr.CreateDP
            Return Nothing
        End Function
        Public Function ResolveSymbol(ByRef tSymbolToResolve As tSymbol, ByRef tRefSymbol As tSymbol, ByRef tSymbolResolved As tSymbol) As Boolean Implements IOTDPMgr.ResolveSymbol
            Return False
        End Function
        Public Function InList(ByVal sList As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean Implements IOTDPMgr.InList
            Return False
        End Function
        Public Function GetFundamentalsSingle(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nFundamental As enuFundamentalHistoricalField, ByVal adDates() As Date, ByVal nNumRec As Integer) As Single() Implements IOTDPMgr.GetFundamentalsSingle
            Return Nothing
        End Function
        Public Function GetFundamentalsDate(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nFundamental As enuFundamentalHistoricalField, ByVal adDates() As Date, ByVal nNumRec As Integer) As Date() Implements IOTDPMgr.GetFundamentalsDate
            Return Nothing
        End Function
    End Class

    <Fact>
    Public Sub MarketBreadthReadsTheSeriesOfTheChosenExchange()
        Dim oData As New CBreadthData, oDP As CDP = CallaRoTests.MakeDP(5)
        oDP.Initialize("TEST", "US", "", enuSymbolType.enuSymbolTypeStock, 0.01, Nothing, Nothing, oData, Nothing, Nothing, False)
        Dim oAD As New CMarketBreadthAD, afLong() As Single = Nothing, afShort() As Single = Nothing
        oAD.ParameterValue(0) = 1 ' Exchange: NYSE
        Assert.True(oAD.GetEntryFilterData(oDP, moLib, afLong, afShort, False))
        Assert.Equal("$NYAD.N", oData.sAsked)
        AssertValues({100, 150, 120, 90, 200}, afLong)
        oAD.ParameterValue(0) = 2 ' NASDAQ
        Assert.True(oAD.GetEntryFilterData(oDP, moLib, afLong, afShort, False))
        Assert.Equal("$NQAD.N", oData.sAsked)
    End Sub

    <Fact>
    Public Sub DataProfileMakesTheMovingAverageCalculation()
        Dim oDP As CDP = CallaRoTests.MakeDP(5)
        Dim oCalc As CCalculationsBase = oDP.GetDPCalculation(enuDPCalculationType.enuDPCalculationTypeSimpleMovAvg, enuTerm.Bars, New Single() {3, enuPrice.enuHigh})
        Assert.IsType(Of CCalc_SimpleMovAvg)(oCalc)
        ' Highs 10 .. 14 averaged over 3
        AssertValues({FLT_FLOOR, FLT_FLOOR, 11, 12, 13}, oCalc.ArraySingleData(0))
    End Sub

    <Fact>
    Public Sub TooFewBarsForThePeriodFail()
        Dim afOut() As Single = Nothing, afD() As Single = Nothing
        Assert.False(moLib.indSimpleMovAvg(0, 5, mafClose, 6, afOut))
        Assert.False(moLib.indExpMovAvg(0, 5, mafClose, 5, afOut))
        Assert.False(moLib.indRelStrengthIndex(0, 5, mafClose, 5, afOut))
        Assert.False(moLib.indBollingerBands(0, 5, mafClose, 5, 2, afOut, afOut, afOut, afOut))
        Assert.False(moLib.indWildersVolatility(0, 5, mafHigh, mafLow, mafClose, 5, afOut))
        Assert.False(moLib.indStochastic(0, 5, mafHigh, mafLow, mafClose, 5, 2, 2, afOut, afD))
        ' Closes shorter than the bars asked for: their average fails, and so do the powers
        Assert.False(moLib.indBearPower(0, 5, mafLow, New Single() {9, 10, 11}, 2, afOut))
        Assert.False(moLib.indBullPower(0, 5, mafHigh, New Single() {9, 10, 11}, 2, afOut))
    End Sub

    <Fact>
    Public Sub NoLicenceIsGrantedSoTheLicensedRoutineRefuses()
        ' The platform's licence service is not there: nothing answers the Authorize events
        Dim afTSI() As Single = Nothing
        Assert.Equal(0, moLib.CustomerNumber)
        moLib.Initialize()
        Assert.False(moLib.indTSA(CallaRoTests.MakeDP(5), mafClose, 0, 4, 0, True, 5, 0, 0, 0, afTSI))
        Assert.Null(afTSI)
    End Sub

    ' The values per bar of each line that a class plots when run from the start (FLT_FLOOR where
    ' it plots none)
    Private Shared Function Plotted(ByVal asOutput() As String, ByVal nNumRec As Integer) As List(Of Single())
        Dim colLines As New List(Of Single())
        Dim dDate As Date
        For Each sLine As String In asOutput
            Dim asField() As String = sLine.Split(" "c)
            If asField.Length = 2 AndAlso Not Char.IsDigit(sLine(0)) Then
                colLines.Add(Enumerable.Repeat(FLT_FLOOR, nNumRec).ToArray())
            ElseIf asField.Length = 3 AndAlso Date.TryParse(asField(1), dDate) Then
                Dim fValue As Single = Single.Parse(asField(2))
                colLines.Last()(CInt(asField(0))) = If(fValue < -1.0E+38, FLT_FLOOR, fValue)
            End If
        Next
        Return colLines
    End Function

    Private Shared Function Plotted(ByVal sClass As String, ByVal afClose() As Single, ByVal ParamArray asParams() As String) As List(Of Single())
        Return Plotted(StartTests.RunOn("GartaRa." & sClass, afClose, asParams), afClose.Length)
    End Function

    <Fact>
    Public Sub StochasticsPlotsTheSlowedKAndItsAverage()
        ' Bars lie 1 above and below the close. Raw %K over 3 bars: (11-9)/(13-9) = 50,
        ' (14-10)/(15-10) = 80, (13-10)/(15-10) = 60; slowed over 2: 65, 70; %D over 2: 67.5
        Dim colLines As List(Of Single()) = Plotted("CStochastics", {10, 12, 11, 14, 13}, "3", "2", "2")
        Assert.Equal(2, colLines.Count)
        AssertValues({FLT_FLOOR, FLT_FLOOR, FLT_FLOOR, 65, 70}, colLines(0))
        AssertValues({FLT_FLOOR, FLT_FLOOR, FLT_FLOOR, FLT_FLOOR, 67.5}, colLines(1))
    End Sub

    <Fact>
    Public Sub HistogramsAreAnAverageLessItsSlowerAverage()
        ' MACD(2, 3) of 1, 2, 4, 8, 16 from bar 2: 17/36, 223/216, 2741/1296; its signal, the
        ' average over 2, from bar 3 (k = 2/3): the histogram is a third of MACD less the signal
        ' before: 121/648, 1645/3888
        AssertValues({FLT_FLOOR, FLT_FLOOR, FLT_FLOOR, 121 / 648.0F, 1645 / 3888.0F}, Plotted("CMACDHistogram", {1, 2, 4, 8, 16}, "2", "3", "2")(0))
        ' The regression over 2 bars runs through the closes; its average over 1 bar is the close
        ' from bar 1; that average's own over 2 starts at bar 2 (8 + 2/3 * 4 = 20/3 at bar 3,
        ' 20/3 + 2/3 * (16 - 20/3) = 116/9 at bar 4): 8 - 20/3, 16 - 116/9
        AssertValues({FLT_FLOOR, FLT_FLOOR, FLT_FLOOR, 4 / 3.0F, 28 / 9.0F}, Plotted("CLinearRegressionSlopeHist", {1, 2, 4, 8, 16}, "2", "1", "2")(0))
    End Sub

    <Fact>
    Public Sub AveragesOfTheChosenPriceFieldLieOverThePrice()
        ' Adaptive average of the closes, efficiency over 2 bars, fast 2 (2/3), slow 3 (1/2),
        ' seeded with the close of bar 1. Bar 2: efficiency (13-10)/(1+2) = 1, constant
        ' (2/3)^2, 11 + 4/9 * 2 = 107/9; bars 3, 4: efficiency 1/3, constant (5/9)^2
        AssertValues({FLT_FLOOR, 11, 107 / 9.0F, 8692 / 729.0F, 741902 / 59049.0F}, Plotted("CMovingAverageAdaptive", {10, 11, 13, 12, 14}, "3", "2", "2", "3")(0))
        ' The same closes turned over (24 less each) fall just as efficiently: the average turns over too
        Dim afAMA() As Single = Nothing
        Assert.True(moLib.indMovingAverageAdaptive(0, 5, New Single() {14, 13, 11, 12, 10}, 2, 3, 2, afAMA))
        AssertValues({FLT_FLOOR, 13, 24 - 107 / 9.0F, 24 - 8692 / 729.0F, 24 - 741902 / 59049.0F}, afAMA)
        ' Envelope of the highs and the lows averaged over 2, 10 % out, moved on by 1 bar: the highs'
        ' averages 11.5, 13, 13.5 and the lows' 9.5, 11, 11.5 from bar 2
        Dim colLines As List(Of Single()) = Plotted("CMovingAverageEnvelope", {10, 11, 13, 12, 14}, "1", "2", "2", "10", "10", "1")
        AssertValues({FLT_FLOOR, FLT_FLOOR, 12.65, 14.3, 14.85}, colLines(0))
        AssertValues({FLT_FLOOR, FLT_FLOOR, 8.55, 9.9, 10.35}, colLines(1))
    End Sub

    <Fact>
    Public Sub InertiaAveragesTheRelativeVolatilityOfHighsAndLows()
        ' Highs and lows move with the close, so both RVIs are the closes'. Over 2 bars the
        ' deviations follow the changes +2, -1, +2, +1; smoothed by halves: up 2, down 0 -> 100;
        ' up 1, down 1 -> 50; up 2.5, down 0.5 -> 250/3; up 2.25, down 0.25 -> 90. Averaged over
        ' 2 from bar 3 (the RVI's 2 + 1 bars on; bars before a first average stay 0):
        ' (50 + 250/3) / 2, (250/3 + 90) / 2
        AssertValues({0, 0, 0, 0, 200 / 3.0F, 260 / 3.0F}, Plotted("CInertia", {10, 11, 13, 12, 14, 15}, "2", "2", "2")(0))
    End Sub

    <Fact>
    Public Sub GapCounterCountsTheGapsOfTheLastPeriods()
        ' Bar 2 opens 15, above the high 11 by more than 1 point; bar 4 opens 9, below the low 14
        ' by more than 1. Counted over 2 bars from bar 3, either way, then up only.
        Dim afClose() As Single = {10, 10, 15, 15, 9, 9, 9}
        AssertValues({0, 0, 0, 1, 1, 1, 0}, Plotted("CGapCounter", afClose, "2", "1", "3", "1", "2")(0))
        AssertValues({0, 0, 0, 1, 0, 0, 0}, Plotted("CGapCounter", afClose, "2", "1", "3", "1", "0")(0))
    End Sub

    <Fact>
    Public Sub RelativeStrengthComparesWithTheReferenceSymbolsBars()
        ' $SPX.csv beside the bar file. In percent: (12/10)/(11/10), (13/11)/(11/10), (14/12)/(10/11);
        ' in price: the ratio of the closes averaged over 2 (k = 2/3) from 1
        Dim sFolder As String = Path.Combine(Path.GetTempPath(), "RS" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sFolder)
        StartTests.WriteBars(Path.Combine(sFolder, "$SPX.csv"), {10, 10, 11, 11, 10})
        Dim afClose() As Single = {10, 11, 12, 13, 14}
        AssertValues({FLT_FLOOR, FLT_FLOOR, 12 / 11.0F, 130 / 121.0F, 77 / 60.0F}, Plotted(StartTests.RunIn(sFolder, "GartaRa.CRelativeStrength", afClose, "2", "$SPX", "2"), 5)(0))
        AssertValues({FLT_FLOOR, FLT_FLOOR, 536 / 495.0F, 1706 / 1485.0F, 5864 / 4455.0F}, Plotted(StartTests.RunIn(sFolder, "GartaRa.CRelativeStrength", afClose, "2", "$SPX", "1"), 5)(0))
    End Sub

    <Fact>
    Public Sub PointAndFigureDrawsAColumnOfXsThenOneOfOs()
        ' Box n is priced 0.001 n^2 (box size 30, the most it takes, on daily bars: 30 / 210 of
        ' 0.007 n^2). The closes climb from 7/7 (box 32) to 10/7 (box 37) and fall to 8/7 (box 34,
        ' a reversal of 3) and 7/7 (box 32). Two columns over 6 bars lie 2 bars wide from bar 2,
        ' each drawn at its middle bar.
        Dim asMarks() As String = StartTests.RunOn("GartaRa.CPointAndFigure", New Single() {7, 8, 9, 10, 8, 7}.Select(Function(f) f / 7).ToArray(), "2", "30").Where(Function(s) s.Contains("PlotFullText")).ToArray()
        Assert.Equal({"3 PlotFullText X at 32.5", "3 PlotFullText X at 33.5", "3 PlotFullText X at 34.5", "3 PlotFullText X at 35.5", "3 PlotFullText X at 36.5", "3 PlotFullText X at 37.5",
                      "5 PlotFullText O at 36.5", "5 PlotFullText O at 35.5", "5 PlotFullText O at 34.5", "5 PlotFullText O at 33.5", "5 PlotFullText O at 32.5"}, asMarks)
    End Sub

    ' The lines a class plots from the start on bars given as "Open,High,Low,Close"
    Private Shared Function PlottedBars(ByVal sClass As String, ByVal asOHLC() As String, ByVal ParamArray asParams() As String) As List(Of Single())
        Return Plotted(modPluginBars.RunOnBars("GartaRa." & sClass, modPluginBars.Daily(asOHLC), asParams), asOHLC.Length)
    End Function

    <Fact>
    Public Sub AveragesWithoutAValueYetGiveNoneDownstream()
        ' Ranges 2, 2, 2, 4 averaged over 2 (k = 2/3): 2 from bar 1, then 10/3; the volatility is
        ' 0 until the average 2 bars back has a value (bar 3: (10/3 - 2) / 2)
        AssertValues({0, 0, 0, 200 / 3.0F}, PlottedBars("CChaikinVolatility", {"10,11,9,10", "10,11,9,10", "10,11,9,10", "10,12,8,10"}, "2")(0))
        ' Keltner over 1 bar with true ranges averaged over 4 (2, 2, 3, 2, 3): no band before the
        ' average has a value (bar 3: 12 +/- 2 * 9/4)
        Dim colKeltner As List(Of Single()) = Plotted("CKeltnerChannelClassic", {10, 11, 13, 12, 14}, "1", "4", "2")
        AssertValues({FLT_FLOOR, FLT_FLOOR, FLT_FLOOR, 16.5, 19}, colKeltner(0))
        AssertValues({FLT_FLOOR, FLT_FLOOR, FLT_FLOOR, 7.5, 9}, colKeltner(1))
        ' Zero lag over 3 (weight 1/2, lag 2) reads the average of the bar before: none before bar 3,
        ' then (2 * 12 - 11) / 2 + 11.75 / 2
        Assert.Equal({"2 2024-01-03 -3.402823E+38", "3 2024-01-04 12.375", "4 2024-01-05 13.4375"}, StartTests.RunOn("GartaRa.CZeroLagExpMovAvg", {10, 11, 13, 12, 14}, "3").Skip(3))
        ' Mass index 2, 3 on even ranges: the ratio of the averages is 0 until the double average
        ' has a value (bar 2), then 1; summed over 3 bars
        AssertValues({0, 0, 1, 2, 3, 3}, Plotted("CMassIndex", {10, 10, 10, 10, 10, 10}, "2", "3")(0))
    End Sub

    <Fact>
    Public Sub CrossingsAreCountedOnlyWhereTheAverageHasAValue()
        ' A falling close under its 3-bar average (k = 1/2, from bar 2) crosses it only at bar 6
        ' (18 over 16.98) and bar 7 (13 under 14.99); over a lookback of 4: 50 * 3 / 4 a crossing
        AssertValues({FLT_FLOOR, FLT_FLOOR, FLT_FLOOR, 0, 0, 0, 37.5, 75, 75, 75}, Plotted("CMACrossoverCount", {20, 19, 18, 17, 16, 15, 18, 13, 12, 11}, "3", "4")(0))
    End Sub

    <Fact>
    Public Sub KlingerTriggerAveragesTheOscillatorFromItsFirstValue()
        ' The oscillator (34- less 55-bar average of the volume force) has its first value at bar 55;
        ' the trigger over 2 bars (k = 2/3) starts from it and is drawn from bar 57
        Dim afClose(59) As Single
        For n As Integer = 0 To 59
            afClose(n) = 100 + (n Mod 7) - 2 * (n Mod 3)
        Next
        Dim colLines As List(Of Single()) = Plotted("CKlingerOscillator", afClose, "2")
        Dim fTrigger As Single = colLines(0)(55)
        For n As Integer = 56 To 59
            fTrigger += 2 / 3.0F * (colLines(0)(n) - fTrigger)
            If n >= 57 Then Assert.Equal(1.0, colLines(1)(n) / fTrigger, 4)
        Next
    End Sub

    <Fact>
    Public Sub CommoditySelectionIndexHasNoValueBeforeTheADXR()
        ' ADXR over 2 bars has its first value at bar 4; the index is its product with the average
        ' true range, the price factor over the root of the margin and 100 / (150 + commission)
        Dim afHigh() As Single = {10, 12, 13, 12, 15, 16}, afLow() As Single = {8, 9, 11, 10, 12, 14}, afClose() As Single = {9, 11, 12, 11, 14, 15}
        Dim afCSI() As Single = Nothing, afADX() As Single = Nothing, afADXR() As Single = Nothing, afP() As Single = Nothing, afM() As Single = Nothing, afTR() As Single = Nothing, afATR() As Single = Nothing
        Assert.True(moLib.indCommoditySelectionIndex(0, 6, afHigh, afLow, afClose, 2500, 50, 2, 0, afCSI))
        Assert.True(moLib.indADX(0, 6, afHigh, afLow, afClose, 2, afADX, afADXR, afP, afM))
        Assert.True(moLib.indTrueRange(0, 6, afHigh, afLow, afClose, afTR) AndAlso moLib.indSimpleMovAvg(0, 6, afTR, 2, afATR))
        AssertValues({FLT_FLOOR, FLT_FLOOR, FLT_FLOOR, FLT_FLOOR, afADXR(4) * afATR(4) * 2 / 3.0F, afADXR(5) * afATR(5) * 2 / 3.0F}, afCSI)
    End Sub

    <Fact>
    Public Sub BreadthAveragedFromWhereItsDataStart()
        ' The put-call ratio file starts at bar 2: averaged over 2 bars, no value before bar 3
        Dim sFolder As String = Path.Combine(Path.GetTempPath(), "MB" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sFolder)
        File.WriteAllLines(Path.Combine(sFolder, "$PCRE.N.csv"), {"2024-01-03,1,1,1,1,1000", "2024-01-04,3,3,3,3,1000", "2024-01-05,2,2,2,2,1000"})
        AssertValues({FLT_FLOOR, FLT_FLOOR, FLT_FLOOR, 2, 2.5}, Plotted(StartTests.RunIn(sFolder, "GartaRa.CMarketBreadthPCRE", {10, 11, 12, 13, 14}, "2"), 5)(0))
    End Sub

    <Fact>
    Public Sub PriceFieldsAndRangesByTheirRules()
        ' Weighted close (2 C + H + L) / 4
        AssertValues({39 / 4.0F}, PlottedBars("CWeightedClose", {"10,13,8,9"})(0))
        ' Choppiness over 3 bars on flat closes: the true ranges sum to the range, 100 * log(3) / log(3)
        AssertValues({0, 0, 0, 0, 100, 100}, Plotted("CChoppiness", {10, 10, 10, 10, 10, 10}, "3")(0))
        ' Money flow over 2 bars (multipliers 0.5, 0 for the flat bar, -0.5, 1; equal volumes)
        AssertValues({FLT_FLOOR, FLT_FLOOR, -0.25, 0.25}, PlottedBars("CChaikinMoneyFlow", {"10,11,9,10.5", "10,10,10,10", "10,11,9,9.5", "10,11,9,11"}, "2")(0))
    End Sub

    <Fact>
    Public Sub RegressionCurveStartsAtItsFirstFullWindow()
        ' Over 3 bars: (0,10) (1,11) (2,13) fit 9.833 + 1.5 x, 12.833 at bar 2; then 12.5, 13.5
        AssertValues({FLT_FLOOR, FLT_FLOOR, 77 / 6.0F, 12.5, 13.5}, Plotted("CLinearRegressionCurve", {10, 11, 13, 12, 14}, "3")(0))
        ' Its average over 2 bars from bar 3
        AssertValues({FLT_FLOOR, FLT_FLOOR, FLT_FLOOR, 38 / 3.0F, 13}, Plotted("CLinearRegressionMA", {10, 11, 13, 12, 14}, "3", "2")(0))
    End Sub

    <Fact>
    Public Sub RelativeMomentumIsZeroWithoutReferenceBars()
        ' SPY.csv (flat 50) starts at bar 3, so bars 20 to 22 have no base 20 bars back; bar 23
        ' compares the close's 5-, 10- and 20-bar change with the index's none (daily full scale 0.5)
        Dim sFolder As String = Path.Combine(Path.GetTempPath(), "RM" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sFolder)
        Dim afClose() As Single = Enumerable.Range(0, 24).Select(Function(n) 10.0F + n).ToArray()
        AssertValues(New Single(23) {}, Plotted(StartTests.RunIn(sFolder, "GartaRa.CIndRelativeMomentum", afClose), 24)(0))
        File.WriteAllLines(Path.Combine(sFolder, "SPY.csv"), Enumerable.Range(3, 21).Select(Function(n) String.Format("{0:yyyy-MM-dd},50,51,49,50,1000", #1/1/2024#.AddDays(n))))
        Dim afRM() As Single = Plotted(StartTests.RunIn(sFolder, "GartaRa.CIndRelativeMomentum", afClose), 24)(0)
        AssertValues({0, 0, 0, 200 * ((33 / 28.0F - 1) / 2.24F + (33 / 23.0F - 1) / 3.16F + (33 / 13.0F - 1) / 4.47F)}, afRM.Skip(20).ToArray())
    End Sub

    <Fact>
    Public Sub ForecastOscillatorFromALaterStartBar()
        ' Over 2 bars the forecast is the line through the last two closes led on a bar, 2 C - C
        ' before; from bar 2, the first forecast is at bar 3 (11) and the oscillator at bar 4
        Dim afFO() As Single = Nothing, afTrigger() As Single = Nothing
        Assert.True(moLib.indForecastOscillator(2, 6, 2, 2, New Single() {10, 11, 13, 12, 14, 15, 17}, afFO, afTrigger))
        AssertValues({0, 0, 0, 0, 300 / 14.0F, -100 / 15.0F, 100 / 17.0F}, afFO)
    End Sub

    <Fact>
    Public Sub VolatilityPriceRatioIsAnOscillatorNotAVolumeIndicator()
        Assert.Equal(enuIndicatorType.enuIndicatorTypeOscillator, New CVolatilityPriceRatio().IndicatorType)
    End Sub

    <Fact>
    Public Sub PivotPointsOfOneBarFindEveryTurn()
        ' Periods 1 (which the check lets through) is a count of bars, the calculation's Bars term:
        ' each turn of the highs and lows, confirmed by the next bar (the last, bar 4's low)
        Assert.Equal({"PlotPricePolyLine 1", "1 2024-01-02 13", "2 2024-01-03 10", "3 2024-01-04 15", "4 2024-01-05 12"},
                     StartTests.RunOn("GartaRa.CPivotPoints", {10, 12, 11, 14, 13, 15, 12}, "1"))
    End Sub

    <Fact>
    Public Sub COTIndexPlacesEachReportInTheRangeOfTheLastPeriods()
        ' Daily bars from 29 Dec 2023; weekly reports from 1 Jan (bar 3), nets 10, 50, 30, 40 (the
        ' last date only ends the week before). Over 2 reports: 0 (no range), 100, then 30 in
        ' 30..50 and 40 in 30..40, each held through its week; none before the first report
        Dim sFile As String = Path.Combine(Path.GetTempPath(), "COT" & Guid.NewGuid().ToString("N") & ".csv")
        File.WriteAllLines(sFile, Enumerable.Range(0, 32).Select(Function(n) String.Format("{0:yyyy-MM-dd},10,11,9,10,1000", #12/29/2023#.AddDays(n))))
        ' The reports in the symbol's COT file beside its bars (date and six figures a line), which the data manager reads
        File.WriteAllLines(Path.ChangeExtension(sFile, ".cot"), {"2024-01-01,10,0,0,0,0,0", "2024-01-08,50,0,0,0,0,0", "2024-01-15,30,0,0,0,0,0", "2024-01-22,40,0,0,0,0,0", "2024-01-29,0,0,0,0,0,0"})
        Dim oDP As CDP = New Start.CBarFileDPMgr(Path.GetTempPath()).LoadBarFile(sFile)
        File.Delete(Path.ChangeExtension(sFile, ".cot"))
        Dim oCOT As New CCOTIndex, afLong() As Single = Nothing, afShort() As Single = Nothing
        oCOT.ParameterValue(0) = 2
        Assert.True(oCOT.GetEntryFilterData(oDP, moLib, afLong, afShort, False))
        Dim afWeeks() As Single = {0, 100, 0, 100}
        AssertValues(Enumerable.Range(0, 31).Select(Function(n) If(n < 3 OrElse n > 24, 0, afWeeks((n - 3) \ 7))).ToArray(), afLong)
    End Sub

    <Fact>
    Public Sub COTFileWithAHeaderLineGivesTheSameCOTIndex()
        ' The COT file with the header line that the README writes, and without it: the same values
        StartTests.FindPlugins()
        Dim sFile As String = Path.Combine(Path.GetTempPath(), "COT" & Guid.NewGuid().ToString("N") & ".csv")
        File.WriteAllLines(sFile, Enumerable.Range(0, 16).Select(Function(n) String.Format("{0:yyyy-MM-dd},10,11,9,10,1000", #12/29/2023#.AddDays(n))))
        Dim asReports() As String = {"2024-01-01,10,0,0,0,0,0", "2024-01-08,50,0,0,0,0,0", "2024-01-15,30,0,0,0,0,0"}
        Dim aafLong As New List(Of Single())
        For Each asLines As String() In {asReports, {"Date,CommercialLong,CommercialShort,NonCommercialLong,NonCommercialShort,UnreportableLong,UnreportableShort"}.Concat(asReports).ToArray()}
            File.WriteAllLines(Path.ChangeExtension(sFile, ".cot"), asLines)
            Dim oCOT As New CCOTIndex, afLong() As Single = Nothing, afShort() As Single = Nothing
            oCOT.ParameterValue(0) = 2
            Assert.True(oCOT.GetEntryFilterData(New Start.CBarFileDPMgr(Path.GetTempPath()).LoadBarFile(sFile), moLib, afLong, afShort, False))
            aafLong.Add(afLong)
        Next
        File.Delete(Path.ChangeExtension(sFile, ".cot"))
        Assert.Contains(100.0F, aafLong(0))
        AssertValues(aafLong(0), aafLong(1))
    End Sub

    <Fact>
    Public Sub CommoditySelectionIndexTakesTheMarginAndPriceFactorOfTheFutureInTheSymbolsDatabase()
        ' The symbol command adds the future with margin 2500 and price factor 50: over 3 periods the
        ' index is the library's for those (ADXR x average true range x 50 / sqrt(2500) / 151 x 100)
        Dim sSymbol As String = "F" & Guid.NewGuid().ToString("N")
        Dim sFile As String = Path.Combine(Path.GetTempPath(), sSymbol & ".csv")
        Dim afClose() As Single = {10, 11, 13, 12, 14, 15, 14, 16, 18, 17, 19, 20}
        StartTests.WriteBars(sFile, afClose)
        StartTests.FindPlugins()
        Start.modStart.RunCommand({"symbol", sSymbol, "Future", "Margin=2500", "PFactor=50"}, New StringWriter)
        Dim afCSI() As Single = Plotted(StartTests.RunFile("GartaRa.CCommoditySelectionIndex", sFile, "3"), afClose.Length)(0)
        Dim afExpected() As Single = Nothing
        Assert.True(moLib.indCommoditySelectionIndex(0, afClose.Length, afClose.Select(Function(f) f + 1).ToArray(), afClose.Select(Function(f) f - 1).ToArray(), afClose, 2500, 50, 3, 1, afExpected))
        Assert.Contains(afExpected, Function(f) f > 0)
        AssertValues(afExpected, afCSI)
        ' The symbols database given back as found
        With PelviLix.modUtilityMain.goGlobals.gdbSymbols.OpenRecordset("Futures")
            .Index = "PrimaryKey"
            .Seek("=", sSymbol)
            .Delete()
        End With
    End Sub

    <Fact>
    Public Sub SeasonalityGivesTheGridValueAtEachBarsDayOfTheYear()
        ' The grid file beside the bars (Symbol.grd), 367 values 0, 0.5, 1 ... a line: in 2024 (a
        ' leap year) day d of the year is line d (d / 366 x 366), bars from 1 Jan
        Dim sFile As String = StartTests.BarFile({10, 11, 12, 13, 14})
        File.WriteAllLines(Path.ChangeExtension(sFile, ".grd"), Enumerable.Range(0, 367).Select(Function(n) (n / 2).ToString(Globalization.CultureInfo.InvariantCulture)))
        Dim asOutput() As String = StartTests.RunFile("GartaRa.CSeasonalityIndicator", sFile)
        File.Delete(Path.ChangeExtension(sFile, ".grd"))
        AssertValues({0.5, 1, 1.5, 2, 2.5}, Plotted(asOutput, 5)(0))
    End Sub

    ' Bars over two year ends whose Dec 31 is no bar, closes 100 | 125 150 75 | 150 75 90 45: changes
    ' +25 +20 -50 in 2025, +100 -50 +20 -50 in 2026
    Private Shared Function YearEndBars() As CDP
        StartTests.FindPlugins()
        Dim sFile As String = Path.Combine(Path.GetTempPath(), "Y" & Guid.NewGuid().ToString("N") & ".csv")
        Dim afClose() As Single = {100, 125, 150, 75, 150, 75, 90, 45}
        File.WriteAllLines(sFile, {"2024-12-30", "2025-01-02", "2025-06-02", "2025-12-30", "2026-01-02", "2026-01-05", "2026-01-06", "2026-01-07"}.Select(Function(s, n) String.Format("{0},{1},{1},{1},{1},1000", s, afClose(n))))
        Dim oDP As CDP = New Start.CBarFileDPMgr(Path.GetTempPath()).LoadBarFile(sFile)
        File.Delete(sFile)
        Return oDP
    End Function

    <Fact>
    Public Sub SeasonalityPerDayTakesOnlyTheYearsOwnBars()
        Dim afPerDay() As Single = Nothing
        Assert.True(moLib.SeasonalityPerDay(YearEndBars(), 2025, 2025, afPerDay))
        AssertValues({25, 20, -50, 0, 0}, afPerDay.Take(5).ToArray())
    End Sub

    <Fact>
    Public Sub CumulativeSeasonalityCompoundsEachYearsBarsOnly()
        ' Per day over 2025 and 2026: 62.5, -15, -15, -50. Not reset each year, 2026 goes on from
        ' 2025's last value: 1.625 x 0.85 x 0.85 x 1.625 ...
        Dim afSeasonality() As Single = Nothing
        Assert.True(moLib.Seasonality(YearEndBars(), 2025, 2026, False, True, afSeasonality))
        AssertValues({0, 62.5, 38.125, 17.406, 90.785, 62.167, 37.842, -31.079}, afSeasonality)
    End Sub

    <Fact>
    Public Sub MonthlySeasonalitySegmentEndsAtItsLastBar()
        ' December 2025, whose last trade date (Dec 31) is no bar, holds only its -50 of Dec 30
        Dim afSeasonality() As Single = Nothing
        Assert.True(moLib.Seasonality2(YearEndBars(), enuSeasonalityFloatingPeriod.fiftyDays, enuPeriodicity.DAY, 1, -1, #12/1/2025#, #12/31/2025#, True, False, afSeasonality))
        AssertValues({-50}, afSeasonality.Where(Function(f) f <> 0).ToArray())
    End Sub

    <Fact>
    Public Sub BetaIsTakenAgainstTheReferenceSymbolGiven()
        ' REF.csv beside the bar file, given as the reference symbol (a string parameter) in place of
        ' $SPX: the closes' returns are twice REF's (+100%, -50% against +50%, -25%), a beta of 2
        Dim sFolder As String = Path.Combine(Path.GetTempPath(), "BETA" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sFolder)
        StartTests.WriteBars(Path.Combine(sFolder, "REF.csv"), {8, 12, 9, 13.5, 10.125, 15.1875})
        Dim afBeta() As Single = Plotted(StartTests.RunIn(sFolder, "GartaRa.CBeta", {8, 16, 8, 16, 8, 16}, "2", "REF"), 6)(0)
        AssertValues({2, 2}, afBeta.Skip(4).ToArray())
    End Sub

    <Fact>
    Public Sub BetaRefusesAnEmptyReferenceSymbol()
        Assert.Equal("Please enter a valid reference symbol from the focus list to compare.",
                     Assert.Throws(Of ArgumentException)(Function() StartTests.RunOn("GartaRa.CBeta", {8, 16, 8, 16, 8, 16}, "2", "")).Message)
    End Sub

    <Fact>
    Public Sub VotedSignalsAreDrawnAtTheLowOfEachLongBarAndTheHighOfEachShortBar()
        ' A strategy voting MV2-C on swinging closes (High = Close + 1, Low = Close - 1): run with
        ' strategy= hands the indicator the signals that the strategy command prints, each at its own bar
        Dim afClose() As Single = StrategiesTests.Swings(120)
        Dim sStrategy As String = StrategiesTests.NewStrategy(StrategiesTests.Setting("Systems1", StrategiesTests.Setting("MV2-C", StrategiesTests.Setting("Enabled", True, "Optimize", False))), "NSVotingEngine.CBlockStops", "NSVotingEngine.CBlockClassicOTVoting", "NSVotingEngine.CBlockSystemTesting")
        Try
            Dim asSignals()() As String = StrategiesTests.RunStrategies(afClose, sStrategy).Select(Function(s) s.Split(" "c)).Where(Function(a) a.Length = 3 AndAlso (a(2) = "LONG" OrElse a(2) = "SHORT")).ToArray()
            Assert.Contains(asSignals, Function(a) a(2) = "SHORT")
            Assert.Equal(asSignals.Select(Function(a) String.Format("{0} PlotPriceSignals {1} {2} at {3}", a(0), a(1), If(a(2) = "LONG", "Long", "Short"), afClose(CInt(a(0))) + If(a(2) = "LONG", -1, 1))),
                         StartTests.RunOn("GartaRa.CVotedSignalsInd", afClose, "strategy=" & sStrategy))
        Finally
            PelviLix.modUtilityMain.goVote = Nothing
        End Try
    End Sub

End Class
