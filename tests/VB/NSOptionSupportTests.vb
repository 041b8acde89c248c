Imports CallaRo
Imports Xunit

' 029_NSOptionSupport: the position stops, which the strategy engine asks for the exit of a trade
' plan with its legs (CalculateExit with the positions; the start hands one leg, a share of the
' bar file's symbol), and the up trailing stop, which the start runs. Daily bars of closes
' one point apart (High = Close + 1, Low = Close - 1); the legs are stock of the bar file's symbol
' (or a call on it) bought or sold at the entry close of bar 10.
Public Class NSOptionSupportTests

    ' Closes: nFlat bars at 100, then each leg one point a bar up (positive) or down (negative)
    Private Shared Function Walk(ByVal nFlat As Integer, ByVal ParamArray anLegs() As Integer) As Single()
        Dim afClose As New List(Of Single)(Enumerable.Repeat(100.0F, nFlat))
        For Each nLeg As Integer In anLegs
            For n As Integer = 1 To Math.Abs(nLeg)
                afClose.Add(afClose.Last() + Math.Sign(nLeg))
            Next
        Next
        Return afClose.ToArray()
    End Function

    ' 101 on bar 10, up to 108 on bar 17, down to 93
    Private Shared ReadOnly mafRise() As Single = Walk(10, 8, -16)

    ' A leg of the bar file's stock: the quantity (signed), the entry price and the quote
    Private Shared Function Stock(ByVal oDP As CDP, ByVal fQuantity As Single, ByVal fEntry As Single, Optional ByVal fQuote As Single = 100) As CPositionInfo
        Return New CPositionInfo(Nothing, False) With {.Symbol = oDP.Symbol, .SymbolType = enuSymbolType.enuSymbolTypeStock, .Quantity = fQuantity, .EntryPrice = fEntry, .Bid = fQuote, .Ask = fQuote}
    End Function

    ' The stop made as the start makes it, with these parameters in its unit (percent of the margin)
    Private Shared Function MakeStop(ByVal sClass As String, ByVal ParamArray afParams() As Single) As CStopBase
        StartTests.FindPlugins()
        Dim oStop As CStopBase = CType(Start.modStart.CreateObject("NSOptionSupport." & sClass), CStopBase)
        For n As Integer = 0 To afParams.Length - 1
            oStop.ParameterValue(n) = afParams(n)
        Next
        Return oStop
    End Function

    ' The exit scan from entry up to each bar, as the start prints a stop's: "bar level" (the loss
    ' level, or the profit level), the last one "bar level exit" where the stop exits
    Private Shared Function Scan(ByVal oStop As CStopBase, ByVal oDP As CDP, ByVal bLong As Boolean, ByVal nEntry As Integer, ByVal ParamArray aoLegs() As CPositionInfo) As String()
        Dim asLines As New List(Of String)
        For nBar As Integer = nEntry To oDP.NumRec - 1
            Dim tExit As New INorriVo.TypeExitInfo With {.nExitBar = nBar}
            oStop.CalculateExit(bLong, oDP, New GartaRa.CIndicatorLib, nEntry, oDP.Close(nEntry), False, Nothing, Nothing, aoLegs, tExit)
            Dim fLevel As Single = If(tExit.fCurrentLossLevel <> 0, tExit.fCurrentLossLevel, tExit.fCurrentProfitLevel)
            asLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0} {1}{2}", tExit.nExitBar, fLevel, If(tExit.nSigExit <> 0, " exit", "")))
            If tExit.nSigExit <> 0 Then Exit For
        Next
        Return asLines.ToArray()
    End Function

    ' The first line, each line where the level moves, and the last
    Private Shared Function Steps(ByVal asLines() As String) As String()
        Return asLines.Where(Function(s, n) n = 0 OrElse n = asLines.Length - 1 OrElse s.Split(" "c)(1) <> asLines(n - 1).Split(" "c)(1)).ToArray()
    End Function

    <Fact>
    Public Sub PositionFixedStopsStandOffTheEntryValue()
        Dim oDP As CDP = StartTests.LoadBars(mafRise)
        ' A share bought at 101: 5% of its margin (101) is 5.05 of value, so the loss level is
        ' 95.95, which the low of bar 29 reaches, and the profit level 106.05, reached on bar 15
        Assert.Equal({"10 95.95", "29 95.95 exit"}, Steps(Scan(MakeStop("CStops_PositionFixedLoss", 5), oDP, True, 10, Stock(oDP, 1, 101))))
        Assert.Equal({"10 106.05", "15 106.05 exit"}, Steps(Scan(MakeStop("CStops_PositionFixedProfit", 5), oDP, True, 10, Stock(oDP, 1, 101))))
        ' A share sold short at 99 loses value as the price rises: 103.95, reached on bar 28
        oDP = StartTests.LoadBars(mafRise.Select(Function(f) 200 - f).ToArray())
        Assert.Equal({"10 103.95", "28 103.95 exit"}, Steps(Scan(MakeStop("CStops_PositionFixedLoss", 5), oDP, False, 10, Stock(oDP, -1, 99))))
        ' From the start, which hands a share of the bar file's symbol bought at the entry close
        Dim asLines() As String = StartTests.RunOn("NSOptionSupport.CStops_PositionFixedLoss", mafRise, "5", "entry=10")
        Assert.Equal({"10 2024-01-11 95.95", "29 2024-01-30 95.95 exit"}, {asLines.First(), asLines.Last()})
    End Sub

    <Fact>
    Public Sub PositionTrailingStopsTrailTheGreatestValue()
        ' Up 2, back 5, up 8, down: a cushion of 1% (1.01) under the greatest value (close) so far,
        ' a bar later. The simple stop trails from entry and the dip's low of 101 on bar 13 meets
        ' 101.99; the other waits for its threshold of 4% (105.04, the high of bar 20) and exits
        ' on the low of bar 24 (106) under 106.99
        Dim oDP As CDP = StartTests.LoadBars(Walk(10, 3, -3, 8, -8))
        Assert.Equal({"10 99.99", "12 100.99", "13 101.99 exit"}, Steps(Scan(MakeStop("CStops_SimplePositionTrailingProfit", 1), oDP, True, 10, Stock(oDP, 1, 101))))
        Assert.Equal("24 106.99 exit", Scan(MakeStop("CStops_PositionTrailingProfit", 4, 1), oDP, True, 10, Stock(oDP, 1, 101)).Last())
    End Sub

    <Fact>
    Public Sub UpTrailingTrailsTheCloseOfALong()
        ' 2 points under the entry close (101), then under each close a bar later (bars the close
        ' decides): the low of bar 18 meets the 106 that the close of 108 left. A short is trailed
        ' as a long
        Dim asLines() As String = StartTests.RunOn("NSOptionSupport.CStops_UpTrailing", Walk(10, 8, -8), "2", "entry=10").Select(Function(s) s.Remove(s.IndexOf(" "c), 11)).ToArray()
        Assert.Equal({"10 99", "12 100", "13 101"}, Steps(asLines).Take(3))
        Assert.Equal("18 106 exit", asLines.Last())
        Assert.Equal("18 2024-01-19 106 exit", StartTests.RunOn("NSOptionSupport.CStops_UpTrailing", Walk(10, 8, -8), "2", "entry=10", "short").Last())
    End Sub

    <Fact>
    Public Sub FixedLossOnTheLastBarTakesTheQuote()
        ' The rise never comes down to 95.95: on the last bar the quote decides, as the margin at the
        ' bid against the margin at entry less the offset
        Dim oDP As CDP = StartTests.LoadBars(Walk(10, 8))
        Assert.Equal("17 95.95 exit", Scan(MakeStop("CStops_PositionFixedLoss", 5), oDP, True, 10, Stock(oDP, 1, 101, 95)).Last())
        Assert.Equal("17 95.95", Scan(MakeStop("CStops_PositionFixedLoss", 5), oDP, True, 10, Stock(oDP, 1, 101, 100)).Last())
    End Sub

    <Fact>
    Public Sub PositionsEndAtTheirOptionsExpiration()
        ' A call at 80 bought for 21 (no option data: valued at what it is worth in the money, its
        ' margin the price paid): half its value (10.5) is lost at 90.5, which the fall reaches on
        ' bar 34; expiring on bar 20, the position ends there with no exit from the stop
        Dim oDP As CDP = StartTests.LoadBars(Walk(10, 8, -20))
        Dim oCall As New CPositionInfo(Nothing, False) With {.Symbol = oDP.Symbol, .SymbolType = enuSymbolType.enuSymbolTypeOption, .Quantity = 1, .EntryPrice = 21,
            .Contract = New COption With {.Call = True, .StrikePrice = 80, .ExpirationDate = #3/1/2024#}}
        Assert.Equal("34 90.5 exit", Scan(MakeStop("CStops_PositionFixedLoss", 50), oDP, True, 10, oCall).Last())
        oCall.Contract.ExpirationDate = #1/21/2024#
        Assert.Equal("37 90.5", Scan(MakeStop("CStops_PositionFixedLoss", 50), oDP, True, 10, oCall).Last())
    End Sub

End Class
