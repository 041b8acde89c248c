Option Strict On
Option Explicit On 

Imports CallaRo

Public Module modCalculations
#Region "Margin Calculations"

    ''' <summary>
    ''' Calculate margin given one option contract (typically in the DAILY contract file), option date (day to be checked), numbers of options, price and underlying price
    ''' If oDP is a non periodic daily data source, will use oDP to find the rec on the DAILY contract and underlying data source
    ''' If oDP is NOT daily (monthly, 60-minute, etc) will find the DAILY data source: oDPDaily
    ''' For oDPDaily, will find the DAILY record based on date
    ''' Return the margin needed to take the position in dollars.
    ''' </summary>
    Public Function CalcOptionsMargin(ByVal oOption As IOption, ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal fQuantity As Single, ByVal dPrice As Double) As Double
        '1. Find the record in the DAILY data and underlying data for a daily contract
        Dim nDailyRec As Integer
        ' Stays Nothing until one of the branches below assigns it.
        Dim oDPDaily As CNSDPBase

        ' Only daily bars with compression 1 can be used directly; anything else must be mapped to
        ' a daily record by date.
        If oDP.Periodicity = enuPeriodicity.enuDaily AndAlso oDP.Compression = 1 Then
            oDPDaily = oDP
            nDailyRec = nRec
        Else
            oDPDaily = oDP.GetDP(enuDPConfirmation.enuClosedBar, enuPeriodicity.enuDaily, 1)
            ' An empty source has no record to map, so the margin is 0.
            If oDP.NumRec = 0 Then
                Return 0
            Else
                nDailyRec = oDPDaily.FindRecordByDate(oDP.Date(nRec))
                ' A negative result means no daily bar exists for that date, so the margin is 0.
                If nDailyRec < 0 Then
                    Return 0
                End If
            End If
        End If
        '2. Set up a position info object for GetPosition
        Dim oContract As IOptionContract = oDPDaily.OptionData.GetOptionContract(oOption.Symbol)

        ' Without a contract, nothing is assigned and the function returns 0.
        If oContract Is Nothing Then
        Else
            Dim oPosition As New CPositionInfo(oDPDaily, False)
            oPosition.Symbol = oOption.Symbol
            oPosition.Country = oDP.Country
            oPosition.Exchange = "CTradeplanManager.CreatePositionInfo: Unknown exchange"
            oPosition.SymbolType = enuSymbolType.enuOption
            oPosition.EntryPrice = CSng(dPrice)
            oPosition.Bid = oContract.Bid
            oPosition.Ask = oContract.Ask
            oPosition.Volume = oContract.Volume
            oPosition.Contract = oOption
            ' fQuantity counts contracts, each of 100 shares (as CPosition.TotalValue takes them).
            oPosition.Quantity = fQuantity * 100

            If dPrice <> 0 Then
                Dim oPositionList As New List(Of CPositionInfo)
                oPositionList.Add(oPosition)
                ' Example: quantity 100 at price 2.5 gives a value of 250.
                Dim fValueOfStock As Single = CSng(oPosition.Quantity * dPrice)
                Dim oList As List(Of CPositionInfo) = oPositionList
                Dim oDailyDP As CNSDPBase = oDPDaily
                Dim nRecDU As Integer = nDailyRec
                Dim fStockPriceDU As Single = oDP.Close(nRec)
                Dim bResetCumCommission As Boolean = True
                Dim fStockPriceAtEntry As Single = oPosition.StockPriceAtEntry
                Dim bErrorOccurred As Boolean = False
                PelviLix.modOptionsUtils.PositionValueToPrice(fValueOfStock, oList, oDailyDP, nRecDU, fStockPriceDU, bResetCumCommission, fStockPriceAtEntry, bErrorOccurred)
                ' Stores the value held in fStockPriceAtEntry after the call.
                oPosition.StockPriceAtEntry = fStockPriceAtEntry
            Else
                ' With no price, the close of the source bar stands in as the entry stock price.
                oPosition.StockPriceAtEntry = oDP.Close(nRec)
            End If


            '4. Invoke CTradeStats to calculate margin
            Dim oPositions As New List(Of CPositionInfo)
            oPositions.Add(oPosition)

            ' Margin is computed on a list holding only this one position.
            CalcOptionsMargin = PelviLix.CTradeStats.Margin(oPositions, 1)


        End If

    End Function


#End Region

End Module
