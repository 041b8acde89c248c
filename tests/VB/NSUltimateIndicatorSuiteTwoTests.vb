Imports Xunit

' 044_NSUltimateIndicatorSuiteTwo: Coppock, Derivative oscillator, linear regression forecast and
' oscillator, and the systems on the first three.
Public Class NSUltimateIndicatorSuiteTwoTests

    ' A wave of period 38 bars
    Private Shared ReadOnly mafWave() As Single = NSDalnoTiaTests.Closes(60, Function(n) 100 + 10 * Math.Sin(n / 6))
    ' A straight rise of 1 a bar
    Private Shared ReadOnly mafLine() As Single = NSDalnoTiaTests.Closes(12, Function(n) 100 + n)

    Private Shared Function Lines(ByVal sProgID As String, ByVal afClose() As Single, ByVal ParamArray asParams() As String) As List(Of Dictionary(Of Integer, Single))
        Return NSDalnoTiaTests.PlotLines(StartTests.RunOn(sProgID, afClose, asParams))
    End Function

    <Fact>
    Public Sub CoppockIsTheWeightedAverageOfTheTwoRatesOfChange()
        ' Growth of 1% a bar: ROC(14) + ROC(11) = 26.514 on every bar from 14; the 10-bar weighted
        ' average starts at bar 10 (the sums of bars 10 to 13 are 0), so it reaches it on bar 23
        ' and has 45/55 of it on bar 19 (closes to the cent: one decimal)
        Dim fSum As Double = (1.01 ^ 14 - 1) * 100 + (1.01 ^ 11 - 1) * 100
        Dim oCOP As Dictionary(Of Integer, Single) = Lines("NSUltimateIndicatorSuiteTwo.CIndicatorCoppock", NSDalnoTiaTests.Closes(30, Function(n) 100 * 1.01 ^ n))(0)
        Assert.Equal(fSum * 45 / 55, oCOP(19), 1)
        Assert.All(Enumerable.Range(23, 7), Sub(n) Assert.Equal(fSum, oCOP(n), 1))
    End Sub

    <Fact>
    Public Sub DerivativeIsZeroWhereTheSmoothedRSIIsFlat()
        ' A steady rise keeps the RSI (4) at 100, so both EMAs (3, 2) and the SMA (3) are 100 and
        ' their difference 0, on the warm-up bars too (no no-value marker left in)
        Dim oDER As Dictionary(Of Integer, Single) = Lines("NSUltimateIndicatorSuiteTwo.CIndicatorDerivative", mafLine, "4", "3", "2", "3")(0)
        Assert.All(oDER.Values, Sub(f) Assert.Equal(0.0F, f))
        ' RSI 4 from bar 4, EMAs 2 and 2 from bars 5 and 6, its SMA 5 from bar 10: 0 until then
        oDER = Lines("NSUltimateIndicatorSuiteTwo.CIndicatorDerivative", mafWave, "4", "2", "2", "5")(0)
        Assert.All(Enumerable.Range(0, 10), Sub(n) Assert.Equal(0.0F, oDER(n)))
        Assert.NotEqual(0.0F, oDER(10))
    End Sub

    <Fact>
    Public Sub LinearRegressionForecastAndBandsOnAStraightLine()
        ' SMA 3 lags the line by 1, regression 5 fits it exactly with slope 1, the forecast 2 bars
        ' ahead is Close + 1; bands 1 standard deviation (sqrt 2 for 5 steps of 1) around it
        Dim oLines As List(Of Dictionary(Of Integer, Single)) = Lines("NSUltimateIndicatorSuiteTwo.CIndicatorLinearRegressionForecast", mafLine, "3", "5", "2", "1")
        For n As Integer = 7 To 11
            Assert.Equal(mafLine(n) + 1 + Math.Sqrt(2), oLines(0)(n), 3)
            Assert.Equal(mafLine(n) + 1 - Math.Sqrt(2), oLines(1)(n), 3)
            Assert.Equal(mafLine(n) + 1, oLines(2)(n), 3)
        Next
    End Sub

    <Fact>
    Public Sub LinearRegressionOscillatorIsTheDistanceInDeviations()
        ' The close is 1 above the regression of its 3-bar SMA, one deviation is sqrt 2
        Dim oLRO As Dictionary(Of Integer, Single) = Lines("NSUltimateIndicatorSuiteTwo.CIndicatorLinearRegressionOscillator", mafLine, "3", "5")(0)
        Assert.All(Enumerable.Range(7, 5), Sub(n) Assert.Equal(1 / Math.Sqrt(2), oLRO(n), 4))
    End Sub

    <Fact>
    Public Sub CoppockSystemTradesTheZeroCrossings()
        ' ROC 4 and 3, WMA 3: the curve crosses zero on bars 12 (down), 31 (up) and 50 (down); its
        ' first value (bar 5, after the average's warm-up) is no crossing
        Assert.Equal({"12 2024-01-13 Short", "31 2024-02-01 Long", "50 2024-02-20 Short"}, StartTests.RunOn("NSUltimateIndicatorSuiteTwo.CSystemCoppock", mafWave, "4", "3", "3"))
    End Sub

    <Fact>
    Public Sub DerivativeSystemTradesTheZeroCrossings()
        Assert.Equal({"29 2024-01-30 Long", "48 2024-02-18 Short"}, StartTests.RunOn("NSUltimateIndicatorSuiteTwo.CSystemDerivative", mafWave, "4", "3", "2", "3"))
    End Sub

    <Fact>
    Public Sub SystemsAskedForRecentBarsSignalOnlyThere()
        ' Signals from bar 40 on: the last crossing of each system above, not the earlier ones again
        Dim oDP As CallaRo.CDP = StartTests.LoadBars(mafWave)
        For Each oCase As Tuple(Of CallaRo.CSystemBase, Single(), Integer) In {
                Tuple.Create(Of CallaRo.CSystemBase, Single(), Integer)(New NSUltimateIndicatorSuiteTwo.CSystemCoppock, {4, 3, 3}, 50),
                Tuple.Create(Of CallaRo.CSystemBase, Single(), Integer)(New NSUltimateIndicatorSuiteTwo.CSystemDerivative, {4, 3, 2, 3}, 48)}
            For n As Integer = 0 To oCase.Item2.Length - 1
                oCase.Item1.ParameterValue(CShort(n)) = oCase.Item2(n)
            Next
            Dim oSignals As New PelviLix.CSignals
            oCase.Item1.CreateSignals(40, oDP.NumRec - 1, oDP, oSignals, New GartaRa.CIndicatorLib)
            Assert.Equal({oCase.Item3}, oSignals.ArrRecordNumbers.Take(oSignals.NumberOfSignals))
        Next
    End Sub

    <Fact>
    Public Sub ForecastSystemSellsAboveTheUpperBandAndBuysBelowTheLower()
        ' The line, a jump to 117 on bar 12 (high above the upper band), back to 113 on bar 13 (low
        ' below the lower band), up again, and a drop to 108 on bar 19
        Dim afClose() As Single = mafLine.Concat({117.0F, 113, 114, 115, 116, 117, 118, 108}).ToArray()
        Assert.Equal({"12 2024-01-13 Short", "13 2024-01-14 Long", "16 2024-01-17 Short", "17 2024-01-18 Short", "19 2024-01-20 Long"},
                     StartTests.RunOn("NSUltimateIndicatorSuiteTwo.CSystemLinearRegressionForecast", afClose, "3", "5", "2", "1").Distinct())
    End Sub

End Class
