Imports Xunit

' 012_NSNSP35: the NSP-35 rules and its position sizing
Public Class NSNSP35Tests

    <Fact>
    Public Sub LongOnAPullbackInAStrongRise()
        ' 220 bars up 0.5% a bar, then down 2% a bar closing at the low: from the second bar down
        ' the close is more than 1.5% under the close 5 bars back, at the bottom of its bar and of
        ' the 5-bar range, over 10% above its 200-bar EMA, after a 50-bar rise of over 10% on a
        ' Money Flow Index over 60
        Dim oRows As New List(Of Single())
        Dim fClose As Single = 100
        For n As Integer = 0 To 223
            Dim fOpen As Single = fClose
            fClose *= If(n < 220, 1.005F, 0.98F)
            oRows.Add({fOpen, Math.Max(fOpen, fClose) * 1.002F, If(n < 220, Math.Min(fOpen, fClose) * 0.998F, fClose), fClose, 1000})
        Next
        Assert.Equal({"221 2024-08-09 Long", "222 2024-08-10 Long", "223 2024-08-11 Long"}, RunRows("NSNSP35.CNSP35System", oRows))
        ' Before the 200-bar warm-up nothing
        Assert.Empty(RunRows("NSNSP35.CNSP35System", oRows.Skip(30)))
    End Sub

    <Fact>
    Public Sub FixedPercentUntilTheBarHoldsItsPositions()
        StartTests.FindPlugins()
        Dim oMethod As CallaRo.CSimulationMethodBase = CType(Start.modStart.CreateObject("NSNSP35.CSimulationMaxPositionsPerBar"), CallaRo.CSimulationMethodBase)
        Dim aoOrders() As CallaRo.CEquityOrder = Enumerable.Range(0, 6).Select(Function(n) New CallaRo.CEquityOrder With {.dDate = #1/2/2024#.AddDays(If(n < 2, -1, 0))}).ToArray()
        Dim oRun As New CallaRo.CEquityRunDetails With {.dCurrentDate = #1/2/2024#, .dCurrentEquity = 50000}
        ' 10% of the equity while fewer than 4 orders came before, or the 4th before is of another day
        oRun.nEquityIndex = 3
        Assert.Equal(5000, oMethod.CalculateInvestment(Nothing, Nothing, oRun, Nothing, 0, aoOrders))
        oRun.nEquityIndex = 5
        Assert.Equal(5000, oMethod.CalculateInvestment(Nothing, Nothing, oRun, Nothing, 0, aoOrders))
        ' Nothing for a 5th order on the same bar
        oRun.nEquityIndex = 6
        ReDim Preserve aoOrders(6)
        aoOrders(6) = New CallaRo.CEquityOrder With {.dDate = #1/2/2024#}
        Assert.Equal(0, oMethod.CalculateInvestment(Nothing, Nothing, oRun, Nothing, 0, aoOrders))
    End Sub

End Class
