''' <summary>
''' Provides the money arithmetic for broker code: forex commissions, margin-based investment, open
''' profit and loss for margin and stock holdings, and rounding to a tick size. The forex profit
''' variants look up symbol info and a data provider, set its exchange rate for a date and price,
''' and divide the raw difference by that rate. Every profit and loss variant adds or computes its
''' value and then rounds it to 0.01 through RoundPrice. The module also holds stop-name strings and
''' two date constants.
''' </summary>
Public Module modBrokerSDK

	Public Const BrokerClient_Interface_GUID As String = "AE934F81-2FA0-4308-AAE8-97FA8AF53B97"

	''' <summary>
	''' Commission is Spread * Pip * PriceFactor, kept as is for the counter currency, divided by
	''' the entry value for the base currency, and divided by the exchange rate otherwise; e.g. 2 *
	''' 0.0001 * 100000 = 20, or 16 for base with entry 1.25.
	''' </summary>
	Public Function CalculateForexCommissions(oProfitData As IProfitData, ByVal fEntryValue As Single) As Double

		If oProfitData.CurrencyIndicator = enuGlobalCurrencyIndicator.enuGlobalCurrencyCounter Then
			CalculateForexCommissions = oProfitData.Spread * oProfitData.Pip * oProfitData.PriceFactor
		ElseIf oProfitData.CurrencyIndicator = enuGlobalCurrencyIndicator.enuGlobalCurrencyBase Then
			CalculateForexCommissions = oProfitData.Spread * oProfitData.Pip * oProfitData.PriceFactor / fEntryValue
		Else
			CalculateForexCommissions = oProfitData.Spread * oProfitData.Pip * oProfitData.PriceFactor / oProfitData.ExchangeRate
		End If

	End Function

	''' <summary>
	''' E.g. quantity 2 at margin 500 gives 1000.
	''' </summary>
	Public Function CalcMarginBasedInvestment(ByVal fQuantity As Single, ByVal dMargin As Double) As Double
		CalcMarginBasedInvestment = dMargin * fQuantity
	End Function

	''' <summary>
	''' For forex, the exchange rate is set from the last transaction's date and dClose. Without
	''' symbol info or transactions the price term stays 0 and only the margin is returned.
	''' Otherwise, e.g. entry 100, close 105, price factor 50, quantity 2 and margin 1000 give 500 +
	''' 2000 = 2500.
	''' </summary>
	Public Function CalcMarginBasedOpenPL(ByVal oPosition As IPosition, _
											ByVal dClose As Double, _
											ByVal fQuantity As Single, _
											ByVal oOTUtility As IOTUtility, _
											ByVal oDataManager As IDataManager) As Double

		Dim dProfit As Double
		Dim oSymbolInfo As LandeBex
		If oPosition.SymbolType = enuSymbolType.enuSymbolTypeForex Then
			Call oOTUtility.GetSymbolInfo(oPosition.Symbol, oPosition.Country, oSymbolInfo)
			' Both operands of And are evaluated, so NumTransactions is read even when no symbol
			' info was found.
			If oSymbolInfo IsNot Nothing And oPosition.NumTransactions > 0 Then
				Dim oDP As CNSDPBase = oDataManager.GetDP(oSymbolInfo.Symbol, oSymbolInfo.Country, oSymbolInfo.Exchange, oSymbolInfo.SymbolType, oPosition.Periodicity, oPosition.Compression)
				oDP.ProfitData.SetExchangeRate(oPosition.Transactions(oPosition.NumTransactions - 1).dTransDate, dClose)
				dProfit = (dClose - oPosition.EntryPrice) / oDP.ProfitData.ExchangeRate * oDP.ProfitData.PriceFactor * fQuantity
			End If
		Else
			dProfit = (dClose - oPosition.EntryPrice) * oPosition.PriceFactor * fQuantity
		End If
		dProfit += CalcMarginBasedInvestment(fQuantity, oPosition.Margin)
		CalcMarginBasedOpenPL = RoundPrice(dProfit, 0.01)

	End Function

	''' <summary>
	''' Measures from dEntry to the order's execution price, the opposite way round from the
	''' position variant, and sets the exchange rate at the execution date; there is no transaction
	''' check here.
	''' </summary>
	Public Function CalcMarginBasedOpenPL(ByVal oOrder As IOrder, _
										ByVal dEntry As Double, _
										ByVal fQuantity As Single, _
										ByVal oOTUtility As IOTUtility, _
										ByVal oDataManager As IDataManager) As Double

		Dim dProfit As Double
		Dim oSymbolInfo As LandeBex
		If oOrder.SymbolType = enuSymbolType.enuSymbolTypeForex Then
			Call oOTUtility.GetSymbolInfo(oOrder.Symbol, oOrder.Country, oSymbolInfo)
			If oSymbolInfo IsNot Nothing Then
				Dim oDP As CNSDPBase = oDataManager.GetDP(oSymbolInfo.Symbol, oSymbolInfo.Country, oSymbolInfo.Exchange, oSymbolInfo.SymbolType, oOrder.Periodicity, oOrder.Compression)
				oDP.ProfitData.SetExchangeRate(oOrder.ExecutionDate, dEntry)
				dProfit = (oOrder.ExecutionPrice - dEntry) / oDP.ProfitData.ExchangeRate * oDP.ProfitData.PriceFactor * fQuantity
			End If
		Else
			dProfit = (oOrder.ExecutionPrice - dEntry) * oOrder.PriceFactor * fQuantity
		End If
		dProfit += CalcMarginBasedInvestment(fQuantity, oOrder.Margin)
		CalcMarginBasedOpenPL = RoundPrice(dProfit, 0.01)

	End Function

	''' <summary>
	''' Applies no forex conversion, whatever the symbol type.
	''' </summary>
	Public Function CalcMarginBasedOpenPL(ByVal oPosition As IPosition, _
									ByVal dClose As Double, _
									ByVal fQuantity As Single) As Double

		Dim dProfit As Double
		dProfit = (dClose - oPosition.EntryPrice) * oPosition.PriceFactor * fQuantity
		dProfit += CalcMarginBasedInvestment(fQuantity, oPosition.Margin)
		CalcMarginBasedOpenPL = RoundPrice(dProfit, 0.01)

	End Function

	Public Function CalcMarginBasedOpenPL(ByVal dEntryPrice As Double, ByVal dMargin As Double, ByVal dPriceFactor As Double, _
									ByVal dClose As Double, _
									ByVal fQuantity As Single) As Double

		Dim dProfit As Double
		dProfit = (dClose - dEntryPrice) * dPriceFactor * fQuantity
		dProfit += CalcMarginBasedInvestment(fQuantity, dMargin)
		CalcMarginBasedOpenPL = RoundPrice(dProfit, 0.01)

	End Function


	''' <summary>
	''' Returns the quantity's value at dClose, e.g. 10 * 12.345 = 123.45 after rounding.
	''' </summary>
	Public Function CalcStocksOpenPL(ByVal fQuantity As Single, _
									ByVal dClose As Double) As Double

		CalcStocksOpenPL = RoundPrice(fQuantity * dClose, 0.01)

	End Function

	''' <summary>
	''' Price difference times quantity, e.g. 10 * (12.50 - 12.00) = 5.
	''' </summary>
	Public Function CalcStocksOpenPL(ByVal fQuantity As Single, _
									ByVal dEntryPrice As Double, _
									ByVal dClose As Double) As Double

		CalcStocksOpenPL = RoundPrice(fQuantity * (dClose - dEntryPrice), 0.01)

	End Function

	''' <summary>
	''' Rounds to the nearest whole number of ticks. A level of 0 or a tick of 0 or less returns the
	''' input unchanged, and a tick count too big for a Long returns the input as well.
	''' </summary>
	Public Function RoundPrice(ByVal dLevel As Double, ByVal dTickSize As Double) As Double

		Try
			If dLevel = 0 Then
				RoundPrice = dLevel
				Exit Function
			End If
			If dTickSize <= 0 Then
				RoundPrice = dLevel
				Exit Function
			End If
			' Counts the characters after "." in the tick's string form, e.g. 0.25 gives 2; with
			' no "." the whole string is counted, so a tick of 5 gives 1.
			Dim nDecimals As Integer = dTickSize.ToString.Substring(dTickSize.ToString.IndexOf(".") + 1).Length
			' CLng rounds halves to even, e.g. 10.37 / 0.25 = 41.48 gives 41 ticks, so the result
			' is 10.25, while 40.5 ticks would round to 40.
			Dim lNumTicks As Long = CLng(dLevel / dTickSize)
			RoundPrice = Math.Round(lNumTicks * dTickSize, nDecimals)
		Catch ex As OverflowException
			RoundPrice = dLevel
		End Try

	End Function

	''' <summary>
	''' Drops anything below whole seconds; the new Date has Kind Unspecified.
	''' </summary>
	Function CleanDate(dDate As Date) As Date
		Return New Date(dDate.Year, dDate.Month, dDate.Day, dDate.Hour, dDate.Minute, dDate.Second)

	End Function

	Public Const STOP_FIXED_LOSS As String = "Fixed Loss Stop"
	Public Const STOP_FIXED_PROFIT As String = "Fixed Profit Stop"
	Public Const STOP_POSITION_FIXED_LOSS As String = "Position Fixed Loss Stop"
	Public Const STOP_POSITION_FIXED_PROFIT As String = "Position Fixed Profit Stop"
	Public Const STOP_TRAILING_PROFIT As String = "Simple Trailing Profit Stop"
	Public Const STOP_POSITION_TRAILING_PROFIT As String = "Simple Position Trailing Profit Stop"
	Public Const STOP_FIXED_BELOW_PRICE As String = "Below Price Stop"
	Public Const STOP_FIXED_ABOVE_PRICE As String = "Above Price Stop"
	Public Const STOP_UP_TRAILING As String = "Up Trailing Stop"
	Public Const STOP_DOWN_TRAILING As String = "Down Trailing Stop"
	Public Const STOP_POSITION_TRAILING_PROFIT_FULL As String = "Position Trailing Profit Stop"
	Public Const STOP_POSITION_EXPIRATION As String = "Position Expiration Exit"
	Public Const STOP_N_BAR As String = "N-Bar"
	Public Const STOP_TRADE_SESSION_BOUNDARY As String = "Trade Session Boundary Stop"

	'Default compatibility to VB5
	Public Const DATE_INVALID As Date = Nothing
	''' <summary>
	''' DATE_INVALID above is Nothing, which for Date is Date.MinValue (1 January of year 1,
	''' midnight).
	''' </summary>
	Public Const DATE_EARLIEST As Date = #1/2/1970#

End Module
