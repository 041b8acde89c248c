Imports Xunit

' 071_ValdeDor's systems and the GA and NN indicators that read a strategy's blocks (100), run from
' the start on bars the test makes.
Public Class ValdeDorTests

    <Fact>
    Public Sub FireLongsBuysEveryBar()
        Assert.Equal({"0 2024-01-01 Long", "1 2024-01-02 Long", "2 2024-01-03 Long"}, RunOnBars("ValdeDor.CSystemFRL", Daily("100,101,99,100", "100,101,99,100", "100,101,99,100")))
    End Sub

    <Fact>
    Public Sub BlockTradesABodyOfMostOfTheRangeAndOverTheAverageBody()
        ' Bodies of 0.2 in ranges of 1, then a rise of 1.9 in 2.1 (over the five bodies' average
        ' 0.54) and a fall of 2 in 2.2
        Dim asBars As IEnumerable(Of String) = Daily("100,100.5,99.5,100.2", "100,100.5,99.5,100.2", "100,100.5,99.5,100.2", "100,100.5,99.5,100.2", "100,100.5,99.5,100.2", "100,102,99.9,101.9", "101.9,102,99.8,99.9")
        Assert.Equal({"5 2024-01-06 Long", "6 2024-01-07 Short"}, RunOnBars("ValdeDor.CSystemBLOK", asBars))
        ' Asked for bars 5 and 6 only, the average still takes the bodies before them
        Assert.Equal({"5 Long", "6 Short"}, SignalsIn("ValdeDor.CSystemBLOK", LoadBars(asBars), 5, 6))
    End Sub

    <Fact>
    Public Sub WickTradesALongLowerOrUpperWick()
        ' A lower wick of 3 under a body of 1 that closes near the high, then its mirror; a plain bar between
        Assert.Equal({"0 2024-01-01 Long", "2 2024-01-03 Short"}, RunOnBars("ValdeDor.CSystemWIKS", Daily("10,11.2,7,11", "10,11,9,10.5", "11,14,9.8,10")))
        ' A doji's lower wick (0.8) under 5 times its upper wick (0.2): no buy at a wick multiplier of 5
        Assert.Empty(RunOnBars("ValdeDor.CSystemWIKS", Daily("10,10.2,9.2,10"), "5", "0.25"))
    End Sub

    ' The bars as the start loads them
    Private Shared Function LoadBars(ByVal asBars As IEnumerable(Of String)) As CallaRo.CDP
        StartTests.FindPlugins()
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "P" & Guid.NewGuid().ToString("N") & ".csv")
        IO.File.WriteAllLines(sFile, asBars.Select(Function(s) s & ",1000"))
        Dim oDP As CallaRo.CDP = New Start.CBarFileDPMgr(IO.Path.GetTempPath()).LoadBarFile(sFile)
        IO.File.Delete(sFile)
        Return oDP
    End Function

    ' The signals a system adds when the platform asks it for the bars nStart to nEnd only
    Friend Shared Function SignalsIn(ByVal sProgID As String, ByVal oDP As CallaRo.CDP, ByVal nStart As Integer, ByVal nEnd As Integer, ByVal ParamArray afParams() As Single) As String()
        StartTests.FindPlugins()
        Dim oSystem As CallaRo.CSystemBase = CType(Start.modStart.CreateObject(sProgID), CallaRo.CSystemBase)
        For n As Integer = 0 To afParams.Length - 1
            oSystem.ParameterValue(n) = afParams(n)
        Next
        Dim oSignals As New PelviLix.CSignals
        CType(oSystem, CallaRo.IOTSystem).CreateSignals(nStart, nEnd, oDP, oSignals, New GartaRa.CIndicatorLib)
        Return Enumerable.Range(0, oSignals.NumberOfSignals).Select(Function(n) oSignals.ArrRecordNumbers(n) & " " & ChartPlot.CChartPlot.SignalName(oSignals.ArrSignals(n))).ToArray()
    End Function

    <Fact>
    Public Sub BlockIndicatorsRefuseAStrategyThatIsNotThere()
        ' GA Rules, GA Value and NN Score read a trained block of a strategy file (UserAppPath\Strategies)
        For Each sProgID As String In {"ValdeDor.CIndicatorGARules", "ValdeDor.CIndicatorGAValue", "ValdeDor.CIndicatorNNScore"}
            Dim oError As ArgumentException = Assert.Throws(Of ArgumentException)(Function() RunOnBars(sProgID, Daily("100,101,99,100", "100,101,99,100")))
            Assert.Equal("Invalid Strategy name.", oError.Message)
        Next
    End Sub

End Class
