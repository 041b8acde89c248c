Imports System.IO
Imports CallaRo
Imports Xunit

' 039_NSOptionSupportTwo: the theoretical price, per bar, of an at-the-money call (put) expiring a
' number of calendar days after the bar, from the data profile's option data.
Public Class NSOptionSupportTwoTests

    ' Option data that prices an option as the days to expiration, plus the strike / 1000 (and
    ' minus for a put), so that the test reads back what the indicator asked for
    Private Class CDaysOptions
        Implements IOptionable

        Public Function OptionPrice(dOnDate As Date, bCall As Boolean, fStrikePrice As Single, dExpirationDate As Date, fStockPrice As Single) As Single Implements IOptionable.OptionPrice
            Assert.Equal(fStockPrice, fStrikePrice)
            Return CSng(If(bCall, 1, -1) * ((dExpirationDate - dOnDate).TotalDays + fStrikePrice / 1000))
        End Function

        ' Not read by the indicators
    Public Property SupportsOptions As Boolean Implements IOptionable.SupportsOptions
    Public Default ReadOnly Property Chain(bCall As Boolean) As IList(Of IOptionContract) Implements IOptionable.Chain
        Get
            Return Nothing
        End Get
    End Property
    Public Property SortField As IOptionable.enuSortingField Implements IOptionable.SortField
    Public Property LastUpdated As Date Implements IOptionable.LastUpdated
    Public Property MostRecentQuoteTime As Date Implements IOptionable.MostRecentQuoteTime
    Public ReadOnly Property HasChain As Boolean Implements IOptionable.HasChain
    Public ReadOnly Property HasWeeklyOptions As Boolean Implements IOptionable.HasWeeklyOptions
    Public ReadOnly Property HistoryStartDate As Date Implements IOptionable.HistoryStartDate
    Public Function VolumeSum(bCall As Boolean, adDates() As Date) As Single() Implements IOptionable.VolumeSum
        Return Nothing
    End Function
    Public Function OpenInterestSum(bCall As Boolean, adDates() As Date) As Single() Implements IOptionable.OpenInterestSum
        Return Nothing
    End Function
    Public Function GetOptionStats(dForDate As Date, bCall As Boolean, fStrikePrice As Single, dExpirationDate As Date, fStockPrice As Single, ByRef fInterestRate As Single, ByRef fImpliedVolatility As Single) As Boolean Implements IOptionable.GetOptionStats
        Return Nothing
    End Function
    Public Function ImpliedVolatilityUnderlier(dOnDate As Date) As Single Implements IOptionable.ImpliedVolatilityUnderlier
        Return Nothing
    End Function
    Public Function ImpliedVolatility(dOnDate As Date, bCall As Boolean, fStrikePrice As Single, dExpirationDate As Date, fStockPrice As Single) As Single Implements IOptionable.ImpliedVolatility
        Return Nothing
    End Function
    Public Function OptionPriceEx(dOnDate As Date, bCall As Boolean, fStrikePrice As Single, dExpirationDate As Date, fStockPrice As Single) As Single Implements IOptionable.OptionPriceEx
        Return Nothing
    End Function
    Public Sub LoadHistChain(oCallList As SortedList(Of Date, IOption()), oPutList As SortedList(Of Date, IOption())) Implements IOptionable.LoadHistChain
    End Sub
    Public Sub Sort(fStockPrice As Single, oComparer As System.Collections.IComparer, bForceSort As Boolean) Implements IOptionable.Sort
    End Sub
    Public Sub SortHistorical() Implements IOptionable.SortHistorical
    End Sub
    Public Sub ClearHistChain() Implements IOptionable.ClearHistChain
    End Sub
    Public Sub ClearTempCache(bForce As Boolean) Implements IOptionable.ClearTempCache
    End Sub
    Public Function GetIndexOf(fStrike As Single, dExpDate As Date, bCall As Boolean) As Integer Implements IOptionable.GetIndexOf
        Return Nothing
    End Function
    Public Function GetOptionContract(sOptionSymbol As String) As IOptionContract Implements IOptionable.GetOptionContract
        Return Nothing
    End Function
    Public Function GetHistOptionContract(sOptionSymbol As String) As IOptionContract Implements IOptionable.GetHistOptionContract
        Return Nothing
    End Function
    Public Function BuildHistContractFromOptionSymbol(sOptionSymbol As String) As IOptionContract Implements IOptionable.BuildHistContractFromOptionSymbol
        Return Nothing
    End Function
    Public Function GetContractsByInTheMoney(fAmount As Single, bITM As Boolean, nMoneyOffset As IOptionable.enuMoneyOffset, nOffsetToCurrentExpDate As Integer, nMonthIncrement As Integer, bCall As Boolean, fStockPrice As Single, dDate As Date, sUnderlyerSymbol As String, bUseWeeklyOptions As Boolean, bRightEdge As Boolean, bForceModeledData As Boolean) As IOptionContract Implements IOptionable.GetContractsByInTheMoney
        Return Nothing
    End Function
    Public Function GetSortedChainGroupedByDate(bCall As Boolean, dCurrentDate As Date) As SortedList(Of Date, IOptionContract()) Implements IOptionable.GetSortedChainGroupedByDate
        Return Nothing
    End Function
    Public Function GetSortedHistChainGroupedByDate(bCall As Boolean, dCurrentDate As Date) As SortedList(Of Date, IOptionContract()) Implements IOptionable.GetSortedHistChainGroupedByDate
        Return Nothing
    End Function
    Public Function GetFairValue(oContract As IOptionContract, bLong As Boolean) As Double Implements IOptionable.GetFairValue
        Return Nothing
    End Function
    Public Function GetModeledDataRecord(dDate As Date, ByRef tModeledData As TypeOptionableHistoryRecord) As Boolean Implements IOptionable.GetModeledDataRecord
        Return Nothing
    End Function
    End Class

    ' Runs the indicator the way the start does, on a data profile that has option data
    Private Shared Function Plot(ByVal sProgID As String, ByVal afClose() As Single, ByVal oOptions As IOptionable, ByVal ParamArray asParams() As String) As StringWriter
        StartTests.FindPlugins()
        If oOptions Is Nothing Then
            Dim oOut As New StringWriter
            Start.modStart.Run(sProgID, StartTests.BarFile(afClose), asParams, oOut)
            Return oOut
        End If
        Dim oIndicator As CIndicatorBase = CType(Start.modStart.CreateObject(sProgID), CIndicatorBase)
        For n As Integer = 0 To asParams.Length - 1
            oIndicator.ParameterValue(n) = CSng(asParams(n))
        Next
        Dim oDP As CDP = New Start.CBarFileDPMgr(Path.GetTempPath()).LoadBarFile(StartTests.BarFile(afClose))
        oDP.OptionData = oOptions
        Dim oPlot As New ChartPlot.CChartPlot
        oIndicator.Plot(oDP, New GartaRa.CIndicatorLib, oPlot, Nothing)
        Dim oText As New StringWriter
        For Each oLine As ChartPlot.CChartPlot.CLine In oPlot.Lines
            oText.WriteLine(String.Join(" ", oLine.Values.Select(Function(o) o.Value.ToString(Globalization.CultureInfo.InvariantCulture))))
        Next
        Return oText
    End Function

    <Fact>
    Public Sub TheoreticalCallIsAnAtTheMoneyCallExpiringDaysLater()
        ' 7 days: each bar's call is struck at its close and expires 7 calendar days on
        Assert.Equal("7.1 7.2 7.3" & Environment.NewLine, Plot("NSOptionSupportTwo.CTheoreticalCall", {100, 200, 300}, New CDaysOptions, "7").ToString())
    End Sub

    <Fact>
    Public Sub TheoreticalPutIsAnAtTheMoneyPutExpiringDaysLater()
        Assert.Equal("-10.1 -10.2" & Environment.NewLine, Plot("NSOptionSupportTwo.CTheoreticalPut", {100, 200}, New CDaysOptions, "10").ToString())
    End Sub

    <Fact>
    Public Sub NothingIsDrawnWithoutOptionData()
        ' The start's bar files carry no option data
        Assert.Equal("", Plot("NSOptionSupportTwo.CTheoreticalCall", {100, 200}, Nothing).ToString())
    End Sub

End Class
