' Turns logged trade entries into trade display rows, computes per-run trade statistics, builds a
' temporary data set, stores serialized results in DAO binary fields, and appends entries to a
' growing log. SaveEquityDetails records each event as a CEntryDetails in the run's aoEntryDetails
' array. AddRowToParentTable pairs the opening and closing entries of a trade through
' moSymInTrade, and it returns the symbol id that AddRowToChildTable uses to link detail rows.
' CalculateProfitRelated sets nNumberOfTrades and fAvgGainPercent, which
' CalculateStDevAndSharpeRatio reads, so it must run first. The drawdown, size and
' invested-percent routines work on the equity curve, the trade lists and moAllTrades.
Option Strict On
Option Explicit On

Imports System.Math
Imports System.Runtime.InteropServices
Imports CallaRo

Partial Public Class CEquity
	Implements IDisposable
	Implements IDPCache

#Region " constants "
	''' <summary>
	''' Largest slice, in bytes, passed to a single AppendChunk call by AppendBinaryData. For
	''' example, a 40000-byte stream is written as 16384, 16384 and 7232 bytes.
	''' </summary>
	Private Const CHUNK_SIZE As Integer = 16384
	''' <summary>
	''' Extra slots added when the entry log array is full. For example, writing record 10 into a
	''' 10-slot array resizes it to upper bound 25010.
	''' </summary>
	Private Const LOG_INC_SIZE As Integer = 25000

#End Region


#Region " globals "

	''' <summary>
	''' Maps the symbol id of an open parent row to its "symbol-tradeID" key. An entry is added when
	''' a completed trade opens and is removed when its zero-share closing entry arrives.
	''' </summary>
	Private moSymInTrade As Hashtable

	''' <summary>
	''' Trades that CalculateSizes includes in addition to the array it is passed.
	''' </summary>
	Private moAllTrades As SortedList(Of Integer, CTradeInfo)

#End Region

#Region " initialization "

#End Region

#Region " trade tables "

	''' <summary>
	''' On the first entry for a symbol/trade key, it creates a row. The row goes into oTable if a
	''' trade with that entry date exists in aoTrades, and into dtOpen otherwise. Only oTable rows
	''' are registered in moSymInTrade. On a later entry for a registered key, only a zero-share
	''' entry does anything: it fills the exit columns and returns True. A non-zero entry returns
	''' False, and so does a failed key or row lookup. nSymbolId returns the id that child rows
	''' should carry.
	''' </summary>
	Private Function AddRowToParentTable(ByVal tEntry As CEntryDetails, ByVal aoTrades() As CTradeInfo, ByVal colTradeIDSort As SortedList(Of Integer, Integer), ByVal dEquityMargin As Double, ByVal oParameters As CEquityParameters, ByRef nLastTradeID As Integer, ByRef oTable As DataTable, ByRef nSymbolId As Integer, ByRef dtOpen As DataTable) As Boolean
		Dim oRow As DataRow
		Dim oTrade As CTradeInfo
		Dim sSymbol As String = tEntry.Symbol
		If tEntry.oTradeOnSymbolX IsNot Nothing Then sSymbol = tEntry.oTradeOnSymbolX.sSymbol
		' Separates repeated trades on one symbol, for example "ABC-7" and "ABC-9".
		Dim sKey As String = sSymbol & "-" & CStr(tEntry.nTradeID)
		Dim nKey As Integer
		Dim bResult, bFound As Boolean

		' ContainsValue scans every value, so the lookup is linear in the number of open trades.
		If Not moSymInTrade.ContainsValue(sKey) Then
			oTrade = GetTradeinfo(aoTrades, sSymbol, tEntry.TransDate, True, bFound)
			If bFound Then
				oRow = oTable.NewRow()
				' The row count before the Add becomes the id, giving 0, 1, 2… in insertion order
				' while rows are not deleted.
				oRow("SymbolId") = oTable.Rows.Count
				nSymbolId = oTable.Rows.Count
				bResult = True
				moSymInTrade.Add(nSymbolId, sKey)
			Else
				oRow = dtOpen.NewRow()
				oRow("SymbolId") = dtOpen.Rows.Count
				nSymbolId = dtOpen.Rows.Count
				bResult = True
			End If
		Else
			' A result of -1 means no id holds this key, and the method stops with False.
			nKey = GetKeyForSymbol(moSymInTrade, sKey)
			If nKey = -1 Then Return False
			nSymbolId = nKey
			bResult = (tEntry.Shares = 0)
			If bResult Then
				' The key is removed before the row check below, so it is gone even if that check
				' returns False.
				moSymInTrade.Remove(nKey)
				If Not (oTable.Select("SymbolID = " & CStr(nKey)).Length = 1) Then Return False
				oTrade = GetTradeinfo(aoTrades, sSymbol, tEntry.TransDate, False, bFound)
				oRow = oTable.Select("SymbolID = " & CStr(nKey))(0)
				' Dates are stored as text wrapped in "#" characters, not as Date values.
				oRow("ExitSigDate") = "#" & CStr(tEntry.SigDate) & "#"
				oRow("ExitDate") = "#" & CStr(tEntry.TransDate) & "#"
				oRow("ExitOrderType") = tEntry.OrderType
				oRow("ExitOrderEvent") = tEntry.OrderEvent
				oRow("ExitPrice") = tEntry.TransPrice
				oRow("GainLoss") = CDec(Math.Round(tEntry.NetProfit, 6))
				Dim dGainPercent As Double
				' The gain is net profit over margin times absolute entry shares, times 100 for
				' options, which matches SaveEquityDetails dividing option shares by 100. For
				' example, profit 500, margin 1 and 5 contracts give 500/(1*5*100) = 1.0.
				If tEntry.oTradeOnSymbolX IsNot Nothing AndAlso tEntry.oTradeOnSymbolX.nSymbolType = enuSymbolType.Options Then
					dGainPercent = tEntry.NetProfit / (oTrade.dMargin * Math.Abs(oTrade.dblEntryShares) * 100)
				Else
					' In this branch the nested If can only produce 1. For stock with
					' dEquityMargin > 0 the result is scaled: profit 200, margin 1 and 100 shares
					' give 0.02, and dEquityMargin 0.5 makes it 0.01.
					dGainPercent = tEntry.NetProfit / (oTrade.dMargin * Math.Abs(oTrade.dblEntryShares) * If(tEntry.oTradeOnSymbolX Is Nothing, 1, If(tEntry.oTradeOnSymbolX.nSymbolType = enuSymbolType.Options, 100, 1)))
					If tEntry.SymbolType = enuSymbolType.Stock AndAlso dEquityMargin > 0 Then dGainPercent *= dEquityMargin
				End If
				oRow("GainLossPercent") = CDec(Math.Round(dGainPercent, 6))
			End If
			Return bResult
		End If

		' Descriptive columns come from oTradeOnSymbolX when the trade is on another symbol, and
		' from the entry otherwise. Option symbols are shortened to a contract description.
		If tEntry.oTradeOnSymbolX Is Nothing Then
			If tEntry.SymbolType = enuSymbolType.Options Then
				oRow("Symbol") = PelviLix.modOptionsUtils.OptionContractDescriptionShort(tEntry.Symbol, True, False)
			Else
				oRow("Symbol") = tEntry.Symbol
			End If
			oRow("Country") = tEntry.Country
			oRow("Exchange") = tEntry.Exchange
			oRow("SymbolType") = tEntry.SymbolType
		Else
			If tEntry.oTradeOnSymbolX.nSymbolType = enuSymbolType.Options Then
				oRow("Symbol") = PelviLix.modOptionsUtils.OptionContractDescriptionShort(tEntry.oTradeOnSymbolX.sSymbol, True, False)
			Else
				oRow("Symbol") = tEntry.oTradeOnSymbolX.sSymbol
			End If
			oRow("Country") = tEntry.oTradeOnSymbolX.sCountry
			oRow("Exchange") = tEntry.oTradeOnSymbolX.sExchange
			oRow("SymbolType") = tEntry.oTradeOnSymbolX.nSymbolType
		End If

		' Trade ids are renumbered in order of first appearance. For example, ids 42, 57 and 42
		' with nLastTradeID starting at 1 become 1, 2 and 1.
		If Not colTradeIDSort.ContainsKey(tEntry.nTradeID) Then
			colTradeIDSort.Add(tEntry.nTradeID, nLastTradeID)
			nLastTradeID += 1
		End If

		oRow("TradeID") = colTradeIDSort(tEntry.nTradeID)
		oRow("Long") = tEntry.IsLong
		oRow("Quantity") = tEntry.Shares
		oRow("EntrySigDate") = "#" & CStr(tEntry.SigDate) & "#"
		' The entry date shown is DisplayDate, which SaveEquityDetails sets to TransDate when no
		' display date was given. Exit columns use TransDate.
		oRow("EntryDate") = "#" & CStr(tEntry.DisplayDate) & "#"
		oRow("EntryOrderType") = tEntry.OrderType
		oRow("EntryOrderEvent") = tEntry.OrderEvent
		oRow("EntryPrice") = tEntry.TransPrice
		oRow("CurrentEquity") = tEntry.CurrentEquity
		oRow("Strategy") = tEntry.sStrategy
		oRow("MarketState") = tEntry.MarketState
		oRow("Status") = If(tEntry.OrderEvent = IOrder.enuOrderEvent.Pending, "Pending", "In-Trade")

		' Margin is set only for rows going to oTable. It falls back to 1 when the trade id has no
		' orders. The leverage factor is fLeverage only in leverage mode and 1 otherwise.
		If bFound Then
			Dim aoOrders() As CEquityOrder = Nothing
			If Not tEntry.colTradesByTradeId.TryGetValue(tEntry.nTradeID, aoOrders) Then
				oRow("Margin") = 1
			Else
				oRow("Margin") = PelviLix.CTradeStats.Margin(aoOrders, CSng(IIf(oParameters.nLeverageMode = enuLeverageMode.Leverage, oParameters.fLeverage, 1)))
			End If
		End If

		If bFound Then
			oTable.Rows.Add(oRow)
		Else
			dtOpen.Rows.Add(oRow)
		End If

		Return bResult
	End Function

	''' <summary>
	''' Linear scan that returns the first trade whose symbol matches case-insensitively and whose
	''' entry or exit date, chosen by bUseEntryDate, equals dDate exactly, time included. It returns
	''' Nothing with bFound False when the array is Nothing or nothing matches.
	''' </summary>
	Private Function GetTradeinfo(ByVal aoTrades() As CTradeInfo, ByVal sSymbol As String, ByVal dDate As Date, ByVal bUseEntryDate As Boolean, ByRef bFound As Boolean) As CTradeInfo
		bFound = False
		If aoTrades Is Nothing Then
			Return Nothing
		Else
			Dim i As Integer
			For i = 0 To aoTrades.Length - 1
				If bUseEntryDate Then
					If aoTrades(i).sSymbol.ToUpper() = sSymbol.ToUpper() AndAlso aoTrades(i).dEntryDate = dDate Then
						bFound = True
						Return aoTrades(i)
					End If
				Else
					If aoTrades(i).sSymbol.ToUpper() = sSymbol.ToUpper() AndAlso aoTrades(i).dExitDate = dDate Then
						bFound = True
						Return aoTrades(i)
					End If
				End If
			Next
			Return Nothing
		End If
	End Function

	''' <summary>
	''' Adds one detail row per entry. Its ID is the current row count, and its SymbolId links it to
	''' the parent row id returned by AddRowToParentTable.
	''' </summary>
	Private Sub AddRowToChildTable(ByVal tEntry As CEntryDetails, ByRef oTable As DataTable, ByVal nSymID As Integer)
		Dim oRow As DataRow = oTable.NewRow()
		oRow("ID") = oTable.Rows.Count
		oRow("SymbolId") = nSymID
		oRow("Quantity") = tEntry.Shares
		oRow("EntryDate") = "#" & CStr(tEntry.TransDate) & "#"
		oRow("EntryPrice") = tEntry.TransPrice
		oRow("Action") = tEntry.Action
		oTable.Rows.Add(oRow)
	End Sub

#End Region

#Region " statistics "

	''' <summary>
	''' For each trade, it sums the profit of orders dated within [dStartDate, dEndDate] inclusive
	''' and skips trades with no order in range. The gain percent is that profit over the absolute
	''' investment of the last in-range order. dAvgProfit and dAvgLoss end up as averages of gain
	''' percent, not dollars. Win/loss streaks are counted after ordering trades by their last
	''' in-range date.
	''' </summary>
	Private Sub CalculateProfitRelated(ByVal oParameters As CEquityParameters, ByVal oEquity As CEquityRunDetails, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal colTradesByTradeId As SortedList(Of Integer, CEquityOrder()), ByRef oStat As CEquityStatistics)
		If colTradesByTradeId Is Nothing OrElse colTradesByTradeId.Count = 0 Then Return

		Dim dTotalProfit, dTotalLoss As Double
		Dim nConsecWins, nConsecLosses, nDays, nTotalDays, nTradeID As Integer
		Dim aoOrders() As CEquityOrder
		Dim oOrder As CEquityOrder
		Dim dTradeProfit As Double
		Dim dFirstDate, dLastDate As Date
		Dim dInvestment, dGainPercent, dSumGainPercent, dSumWinPercent, dSumLossPercent As Double
		Dim colResultsByDate As New SortedList(Of Date, Boolean)

		oEquity.nNumWinners = 0
		oEquity.nNumLosers = 0
		oEquity.dAvgProfit = 0
		oEquity.dAvgLoss = 0
		oEquity.dMaximumLoss = 0
		oStat.nMaxConsecutiveWins = 0
		oStat.nMaxConsecutiveLosses = 0
		oStat.fLargestWinPercent = 0
		oStat.fLargestLossPercent = 0

		Dim bWin, bInPeriod As Boolean

		For Each nTradeID In colTradesByTradeId.Keys
			aoOrders = colTradesByTradeId(nTradeID)
			dTradeProfit = 0
			' The start values are chosen so that the first in-range order replaces both dates.
			dFirstDate = Now
			dLastDate = #1/2/1970#
			bInPeriod = False
			For Each oOrder In aoOrders
				If oOrder.dDate < dStartDate OrElse oOrder.dDate > dEndDate Then Continue For
				bInPeriod = True
				dTradeProfit += oOrder.dProfit
				dInvestment = oOrder.fInvestment
				If dFirstDate > oOrder.dDate Then dFirstDate = oOrder.dDate
				If dLastDate < oOrder.dDate Then dLastDate = oOrder.dDate
			Next
			If Not bInPeriod Then Continue For

			nDays = dLastDate.Subtract(dFirstDate).Days
			' Removes two days per weekend spanned, so it counts weekdays. For example, Friday
			' (DayOfWeek 5) to Monday gives 3 - (5+3)\7*2 = 1, and the +1 below counts 2 days. A
			' same-day trade counts 1.
			nDays = nDays - (dFirstDate.DayOfWeek + nDays) \ 7 * 2
			nTotalDays += nDays + 1

			' A zero investment gives a gain of 0 rather than a division.
			If Not (dInvestment = 0) Then dGainPercent = dTradeProfit / Math.Abs(dInvestment) Else dGainPercent = 0
			dSumGainPercent += dGainPercent

			' A zero-profit trade counts as a winner.
			If dTradeProfit >= 0 Then
				dTotalProfit += dTradeProfit
				If dTradeProfit > oStat.dblLargestWin Then oStat.dblLargestWin = dTradeProfit
				oEquity.nNumWinners += 1
				dSumWinPercent += dGainPercent
				If oStat.fLargestWinPercent < dGainPercent Then oStat.fLargestWinPercent = CSng(dGainPercent)
			Else
				dTotalLoss += dTradeProfit
				If dTradeProfit < oStat.dblLargestLoss Then oStat.dblLargestLoss = dTradeProfit
				oEquity.nNumLosers += 1
				dSumLossPercent += dGainPercent
				If Math.Abs(dTradeProfit) > oEquity.dMaximumLoss Then oEquity.dMaximumLoss = Math.Abs(dTradeProfit)
				If oStat.fLargestLossOnEquity < Math.Abs(dTradeProfit / oEquity.dCurrentEquity) Then oStat.fLargestLossOnEquity = CSng(Math.Abs(dTradeProfit / oEquity.dCurrentEquity))
				' This holds the most negative gain until the final Abs turns it into a magnitude.
				If oStat.fLargestLossPercent > dGainPercent Then oStat.fLargestLossPercent = CSng(dGainPercent)
			End If

			' Trades closing at the same instant are shifted by 1 ms each so that none is dropped
			' and the order stays stable.
			Do While colResultsByDate.ContainsKey(dLastDate)
				dLastDate = dLastDate.AddMilliseconds(1)
			Loop
			colResultsByDate.Add(dLastDate, (dTradeProfit >= 0))
		Next

		' Streaks are read in date order. For example, W W L W W W gives 3 maximum wins and 1
		' maximum loss.
		For Each bWin In colResultsByDate.Values
			If bWin Then
				nConsecWins += 1
				nConsecLosses = 0
				If oStat.nMaxConsecutiveWins < nConsecWins Then oStat.nMaxConsecutiveWins = nConsecWins
			Else
				nConsecWins = 0
				nConsecLosses += 1
				If oStat.nMaxConsecutiveLosses < nConsecLosses Then oStat.nMaxConsecutiveLosses = nConsecLosses
			End If
		Next

		If oEquity.nNumWinners > 0 Then oEquity.dAvgProfit = dSumWinPercent / oEquity.nNumWinners
		If oEquity.nNumLosers > 0 Then oEquity.dAvgLoss = dSumLossPercent / oEquity.nNumLosers

		With oStat
			.nNumberOfTrades = oEquity.nNumLosers + oEquity.nNumWinners
			If .nNumberOfTrades <> 0 Then
				' Hit rate; for example, 6 winners out of 10 trades gives 0.6.
				.dblHR = CSng(oEquity.nNumWinners / .nNumberOfTrades)
				.fAvgDaysInTrade = CSng(nTotalDays / .nNumberOfTrades)
				.fAvgGainPercent = CSng(dSumGainPercent / .nNumberOfTrades)
			End If
			' For example, total profit 3000 and total loss -1500 give 2. With no losses the
			' profit factor is left unchanged.
			If Not (dTotalLoss = 0) Then .fProfitFactor = CSng(dTotalProfit / Math.Abs(dTotalLoss))
			If oEquity.nNumLosers <> 0 Then .dblAveLossDollar = Math.Abs(dTotalLoss) / oEquity.nNumLosers
			If oEquity.nNumWinners <> 0 Then .dblAvgWinDollar = dTotalProfit / oEquity.nNumWinners
		End With

		' Conversion to positive values is done last because the comparisons above depend on the
		' losses being negative.
		oStat.dblLargestLoss = Math.Abs(oStat.dblLargestLoss)
		oStat.fLargestLossPercent = Math.Abs(oStat.fLargestLossPercent)
	End Sub

	''' <summary>
	''' Needs fAvgGainPercent and nNumberOfTrades from CalculateProfitRelated. Unlike that method,
	''' it sums every order of a trade with no date filter. It uses the sample deviation (n-1), and
	''' the ratio is mean gain over deviation. For example, gains 0.1 and 0.3 with a mean of 0.2
	''' give sqrt(0.02/1) ≈ 0.141 and a ratio of ≈ 1.41.
	''' </summary>
	Private Sub CalculateStDevAndSharpeRatio(ByVal oParameters As CEquityParameters, ByVal colTradesByTradeId As SortedList(Of Integer, CEquityOrder()), ByRef oStat As CEquityStatistics)
		If colTradesByTradeId Is Nothing OrElse colTradesByTradeId.Count < 2 Then Return

		Dim dTradeProfit As Double
		Dim nTradeID As Integer
		Dim dInvestment, dSumSquares As Double
		Dim aoOrders() As CEquityOrder
		Dim oOrder As CEquityOrder

		For Each nTradeID In colTradesByTradeId.Keys
			aoOrders = colTradesByTradeId(nTradeID)
			dTradeProfit = 0
			For Each oOrder In aoOrders
				dInvestment = oOrder.fInvestment
				dTradeProfit += oOrder.dProfit
			Next
			' A trade with zero investment adds nothing to the sum of squares but is still counted
			' in nNumberOfTrades.
			If Not (dInvestment = 0) Then dSumSquares += (dTradeProfit / Math.Abs(dInvestment) - oStat.fAvgGainPercent) ^ 2
		Next

		If oStat.nNumberOfTrades > 1 Then
			oStat.fGainStandardDeviation = CSng(Math.Sqrt(dSumSquares / (oStat.nNumberOfTrades - 1)))
			If oStat.fGainStandardDeviation <> 0 AndAlso Not Double.IsNaN(oStat.fGainStandardDeviation) Then oStat.fSharpeRatioModified = oStat.fAvgGainPercent / oStat.fGainStandardDeviation
		End If
	End Sub

	''' <summary>
	''' The low starts at the first element, so the array must not be empty. The high starts from
	''' the value the caller passes in, because the ByRef argument is not reset here.
	''' </summary>
	Private Sub EquityHighLow(ByVal aEquity() As Single, ByRef dblEquityHigh As Double, ByRef dblEquityLow As Double)
		dblEquityLow = aEquity(0)
		Dim i As Integer
		For i = 0 To aEquity.Length - 1
			If aEquity(i) > dblEquityHigh Then
				dblEquityHigh = aEquity(i)
			ElseIf aEquity(i) < dblEquityLow Then
				dblEquityLow = aEquity(i)
			End If
		Next
	End Sub

	''' <summary>
	''' Walks the equity points dated within the range and assumes the dates ascend, since it stops
	''' at the first date past dEndDate. It tracks the running peak and the dollar and percent
	''' drawdown from it. The max-drawdown date uses &lt;=, so the latest of equal maxima wins. Each
	''' year change closes that year's ROI and maximum drawdown. Averages use the count of closed
	''' years for drawdown and the fractional trading years for ROI. Calmar is average yearly ROI
	''' over maximum percent drawdown.
	''' </summary>
	Private Sub CalculateMaxDrawDown(ByVal afEquity() As Single, ByVal adDates() As Date, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal oStat As CEquityStatistics)
		Dim i As Integer
		Dim dblMaxDDDollar As Double
		Dim fMaxDDPercent, fYearMaxDD, fSumYearlyDD, fSumYearlyROI, fYearStartEquity, fYears As Single
		Dim nYears As Integer
		Dim fDrawDown As Single
		Dim dblDDDollar As Double
		Dim fPeak As Single
		Dim dMaxDDDate As Date
		Dim nFirstIndex As Integer = -1
		' This defaults to the last index and is lowered to the point before the first date past
		' dEndDate.
		Dim nLastIndex As Integer = adDates.Length - 1

		dMaxDDDate = #1/2/1970#
		' The first year's starting equity comes from the first array element, even if it lies
		' before dStartDate.
		If afEquity.Length > 0 Then fYearStartEquity = afEquity(0)

		Dim oTP As INSTradePeriodPC

		For i = 0 To afEquity.Length - 1
			If adDates(i) < dStartDate Then
				Continue For
			End If
			If adDates(i) > dEndDate Then
				nLastIndex = i - 1
				Exit For
			End If
			If nFirstIndex < 0 Then nFirstIndex = i

			' The final point also closes a year. For example, with Dec 30, Dec 31 and Jan 2, the
			' year closes at Jan 2 using the Dec 31 equity against the year's starting equity.
			If i > 1 AndAlso (adDates(i).Year > adDates(i - 1).Year OrElse i = afEquity.Length - 1) Then
				If fYearStartEquity > 0 Then fSumYearlyROI += (afEquity(i - 1) - fYearStartEquity) / fYearStartEquity
				fSumYearlyDD += fYearMaxDD
				nYears += 1
				fYearMaxDD = 0
				fYearStartEquity = afEquity(i - 1)
			End If

			If fPeak < afEquity(i) Then fPeak = afEquity(i)
			dblDDDollar = fPeak - afEquity(i)
			If dblMaxDDDollar < dblDDDollar Then dblMaxDDDollar = dblDDDollar
			' For example, a peak of 1000 and equity of 900 give a 100 dollar drawdown and 0.1 as
			' the fraction.
			fDrawDown = (fPeak - afEquity(i)) / fPeak
			If fMaxDDPercent <= fDrawDown Then
				fMaxDDPercent = fDrawDown
				dMaxDDDate = adDates(i)
			End If
			If fYearMaxDD < fDrawDown Then fYearMaxDD = fDrawDown
		Next

		oStat.dblMaxDrawDownDollar = dblMaxDDDollar
		oStat.fMaxDrawDownPercent = fMaxDDPercent
		oStat.dMaxDrawDownDate = dMaxDDDate

		If nFirstIndex >= 0 And nLastIndex >= 0 Then
			oTP = PelviLix.modUtilityMain.goTradePeriodMgr.DefaultTP(enuPeriodicity.Daily, 1)
			' Years are trading bars between the first and last in-range dates divided by the bars
			' per year of the default daily period.
			fYears = CSng(oTP.NumTradeBarsBetween(adDates(nFirstIndex), adDates(nLastIndex)) / oTP.NumBarsPerYear)
			If nYears > 0 Then oStat.fAvgYearlyDrawdownPercent = fSumYearlyDD / nYears
			If fYears > 0 Then oStat.fAvgYealryROI = fSumYearlyROI / fYears
			If fMaxDDPercent > 0 Then oStat.fCalmarRatio = oStat.fAvgYealryROI / fMaxDDPercent
		End If
	End Sub

	''' <summary>
	''' Combines aoTrades and moAllTrades for the minimum and maximum absolute share and dollar
	''' sizes. Averages divide the combined sums by nNumPositionsOpened, not by the number of trades
	''' summed. With no trades anywhere, every value stays 0.
	''' </summary>
	Private Sub CalculateSizes(ByVal aoTrades() As CTradeInfo, ByVal oEquity As CEquityRunDetails, ByRef oStat As CEquityStatistics)
		Dim dblMaxShares, dblMinShares, dblSumShares, dblMaxDollar, dblMinDollar, dblSumDollar As Double
		Dim oTrade As CTradeInfo
		Dim bInitialized As Boolean
		Dim nLast, i As Integer

		If aoTrades IsNot Nothing AndAlso aoTrades.Length > 0 Then
			' Minimums are seeded from the first trade and maximums start at 0. The ElseIf is
			' therefore enough, because a value that raises the maximum cannot be below the seeded
			' minimum.
			dblMinShares = Math.Abs(aoTrades(0).dblTotalShares)
			dblMinDollar = Math.Abs(aoTrades(0).dblTotalInvest)
			bInitialized = True
			nLast = aoTrades.Length - 1
			For i = 0 To nLast
				dblSumShares += Math.Abs(aoTrades(i).dblTotalShares)
				dblSumDollar += Math.Abs(aoTrades(i).dblTotalInvest)
				If dblMaxShares < Math.Abs(aoTrades(i).dblTotalShares) Then
					dblMaxShares = Math.Abs(aoTrades(i).dblTotalShares)
				ElseIf dblMinShares > Math.Abs(aoTrades(i).dblTotalShares) Then
					dblMinShares = Math.Abs(aoTrades(i).dblTotalShares)
				End If
				If dblMaxDollar < Math.Abs(aoTrades(i).dblTotalInvest) Then
					dblMaxDollar = Math.Abs(aoTrades(i).dblTotalInvest)
				ElseIf dblMinDollar > Math.Abs(aoTrades(i).dblTotalInvest) Then
					dblMinDollar = Math.Abs(aoTrades(i).dblTotalInvest)
				End If
			Next
		End If

		If moAllTrades.Count > 0 Then
			For Each oTrade In moAllTrades.Values
				' The minimums are seeded here only when the array gave no trades.
				If Not bInitialized Then
					dblMinShares = Math.Abs(oTrade.dblTotalShares)
					dblMinDollar = Math.Abs(oTrade.dblTotalInvest)
					bInitialized = True
				End If
				dblSumShares += Math.Abs(oTrade.dblTotalShares)
				dblSumDollar += Math.Abs(oTrade.dblTotalInvest)
				If dblMaxShares < Math.Abs(oTrade.dblTotalShares) Then
					dblMaxShares = Math.Abs(oTrade.dblTotalShares)
				ElseIf dblMinShares > Math.Abs(oTrade.dblTotalShares) Then
					dblMinShares = Math.Abs(oTrade.dblTotalShares)
				End If
				If dblMaxDollar < Math.Abs(oTrade.dblTotalInvest) Then
					dblMaxDollar = Math.Abs(oTrade.dblTotalInvest)
				ElseIf dblMinDollar > Math.Abs(oTrade.dblTotalInvest) Then
					dblMinDollar = Math.Abs(oTrade.dblTotalInvest)
				End If
			Next
		End If

		With oStat
			.dblMinSizeShares = dblMinShares
			.dblMaxSizeShares = dblMaxShares
			If oEquity.nNumPositionsOpened <> 0 Then
				.dblAvgSizeShares = dblSumShares / oEquity.nNumPositionsOpened
				.dblAvgSizeDollar = dblSumDollar / oEquity.nNumPositionsOpened
			End If
			.dblMinSizeDollar = dblMinDollar
			.dblMaxSizeDollar = dblMaxDollar
		End With
	End Sub

	''' <summary>
	''' Each element is divided by the count before it is summed, and /100 turns percent into a
	''' fraction. For example, [50, 100] gives 25 + 50 = 75, then 0.75. An empty array returns 0.
	''' </summary>
	Private Function CalculateAvgInvestedPercent(ByVal oEquity As CEquityRunDetails) As Single
		Dim i As Integer
		Dim fAvg As Single
		For i = 0 To oEquity.afPercentInvested.Length - 1
			fAvg += oEquity.afPercentInvested(i) / oEquity.afPercentInvested.Length
		Next
		Return fAvg / 100
	End Function

#End Region

#Region " temporary data set "

	''' <summary>
	''' Builds one table per entry of mcolMethods, named after that method. aoBestEquity is read by
	''' the same index, so it needs at least as many elements.
	''' </summary>
	Private Function CreateTempDataSet(ByVal aoBestEquity() As CEquityRunDetails) As DataSet
		Dim oDataSet As New DataSet()
		Dim oTable As DataTable
		Dim i As Integer
		For i = 0 To mcolMethods.Count - 1
			oTable = New DataTable(mcolMethods(i).Name)
			oDataSet.Tables.Add(oTable)
			CreateTable(oTable)
			InitTable(aoBestEquity(i), oTable)
		Next
		Return oDataSet
	End Function

	''' <summary>
	''' Writes one row per logged entry, with the array index as the primary-key ID. Unlike the
	''' trade tables, EntryDate is stored as a Date here.
	''' </summary>
	Private Sub InitTable(ByVal oEquity As CEquityRunDetails, ByRef oTable As DataTable)
		Dim oRow As DataRow
		Dim aoEntries() As CEntryDetails = oEquity.aoEntryDetails
		If aoEntries Is Nothing OrElse aoEntries.Length = 0 Then Return
		Dim i As Integer
		For i = 0 To aoEntries.Length - 1
			With aoEntries(i)
				oRow = oTable.NewRow()
				oRow("ID") = i
				oRow("EntryDate") = .TransDate
				oRow("EntryPrice") = .TransPrice
				oRow("Symbol") = .Symbol
				oRow("Country") = .Country
				oRow("Exchange") = .Exchange
				oRow("SymbolType") = .SymbolType
				oRow("Action") = .Action
				oRow("Long") = .IsLong
				oRow("Shares") = .Shares
				oRow("Investment") = .Investment
				oRow("TransAmount") = .TransAmount
				oRow("Commissions") = .Commissions
				oRow("Profit") = .Profit
				oRow("CurrentCash") = .CurrentCash
				oRow("CurrentEquity") = .CurrentEquity
				oRow("OpenPositions") = .OpenPositions
				oRow("BuyingPower") = .CurrentBP
				oRow("Margin") = .Margin
				oRow("NetProfit") = .NetProfit
				oTable.Rows.Add(oRow)
			End With
		Next
	End Sub

	''' <summary>
	''' Shares is an Integer column, so fractional share values are converted when they are
	''' assigned.
	''' </summary>
	Private Sub CreateTable(ByRef oTable As DataTable)
		oTable.Columns.Add("ID", GetType(Integer))
		oTable.Columns.Add("EntryDate", GetType(Date))
		oTable.Columns.Add("EntryPrice", GetType(Single))
		oTable.Columns.Add("Symbol", GetType(String))
		oTable.Columns.Add("Country", GetType(String))
		oTable.Columns.Add("Exchange", GetType(String))
		oTable.Columns.Add("SymbolType", GetType(Integer))
		oTable.Columns.Add("Action", GetType(String))
		oTable.Columns.Add("Long", GetType(Boolean))
		oTable.Columns.Add("Shares", GetType(Integer))
		oTable.Columns.Add("Investment", GetType(Double))
		oTable.Columns.Add("TransAmount", GetType(Double))
		oTable.Columns.Add("Commissions", GetType(Single))
		oTable.Columns.Add("Profit", GetType(Double))
		oTable.Columns.Add("NetProfit", GetType(Double))
		oTable.Columns.Add("CurrentCash", GetType(Double))
		oTable.Columns.Add("CurrentEquity", GetType(Double))
		oTable.Columns.Add("OpenPositions", GetType(Integer))
		oTable.Columns.Add("BuyingPower", GetType(Double))
		oTable.Columns.Add("Margin", GetType(Double))
		oTable.PrimaryKey = New DataColumn() {oTable.Columns("ID")}
	End Sub

#End Region

#Region " results database "

	''' <summary>
	''' Deletes every row of Simulation_Results through moDBResults.
	''' </summary>
	Private Sub ClearEquityResults(ByVal aoCalc() As CCalculationsBase)
		Dim sSQL As String = "Delete From [Simulation_Results]"
		moDBResults.Execute(sSQL)
	End Sub

	''' <summary>
	''' Serializes into memory, then copies the bytes into the DAO field in chunks. Closing the
	''' writer after the copy also releases the stream.
	''' </summary>
	Private Sub EquityResultToBinary(ByVal oEquityResult As CEquityRunDetails, ByVal oField As dao.Field)
		Dim oStream As New IO.MemoryStream()
		Dim oWriter As New IO.BinaryWriter(oStream)
		oEquityResult.ToBinary(oWriter)
		AppendBinaryData(oStream, oField)
		oWriter.Close()
	End Sub

	Private Sub EquityStatsToBinary(ByVal oEquityStats As CEquityStatistics, ByVal oField As dao.Field)
		Dim oStream As New IO.MemoryStream()
		Dim oWriter As New IO.BinaryWriter(oStream)
		oEquityStats.ToBinary(oWriter)
		AppendBinaryData(oStream, oField)
		oWriter.Close()
	End Sub

	''' <summary>
	''' Reads the whole field, FieldSize bytes, in one GetChunk call and wraps the bytes in a reader
	''' positioned at the start. It returns Nothing for a null field. The caller owns the returned
	''' reader.
	''' </summary>
	<CLSCompliant(False)>
	Public Shared Function ReadBinaryData(ByVal oField As dao.Field) As IO.BinaryReader
		Dim oStream As IO.MemoryStream
		Dim oReader As IO.BinaryReader
		Dim nSize As Integer
		Dim abData() As Byte = Nothing
		If Convert.IsDBNull(oField.Value) Or oField.Value Is Nothing Then
			Return Nothing
		Else
			nSize = oField.FieldSize
			abData = CType(oField.GetChunk(0, nSize), Byte())
			oStream = New IO.MemoryStream(abData)
			oReader = New IO.BinaryReader(oStream)
			Return oReader
		End If
	End Function

	''' <summary>
	''' Streams the whole buffer into the field from its start, in CHUNK_SIZE slices.
	''' </summary>
	<CLSCompliant(False)>
	Public Shared Sub AppendBinaryData(ByVal oStream As IO.MemoryStream, ByVal oField As dao.Field)
		Dim abBuffer() As Byte
		Dim nSize As Integer = CHUNK_SIZE
		' The writer leaves the position at the end, so without this rewind nothing would be
		' appended.
		oStream.Position = 0
		While oStream.Position < oStream.Length
			' The last slice shrinks to the remaining bytes. For example, 7232 bytes are left
			' after two full chunks of a 40000-byte stream.
			If oStream.Position + nSize > oStream.Length Then nSize = CInt(oStream.Length - oStream.Position)
			ReDim abBuffer(nSize - 1)
			oStream.Read(abBuffer, 0, nSize)
			oField.AppendChunk(abBuffer)
		End While
	End Sub

#End Region

#Region " equity log "

	''' <summary>
	''' Builds a log entry that records the run's cash, equity and open positions as they are at the
	''' moment of the call. It stores the entry at nLogRecord and advances the counter. Option
	''' quantities are divided by 100 and truncated toward zero, so 250 becomes 2 and -250 becomes
	''' -2. Every entry holds a reference to the same colTradesByTradeId list.
	''' </summary>
	Private Function SaveEquityDetails(ByVal sMarketState As String, ByVal dCurDate As Date, ByVal nTradeID As Integer, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sBaseSymbol As String, ByVal nBaseSymbolType As enuSymbolType, ByVal oTradeOnSymbolX As CSymbolX, ByVal sStrategy As String, ByVal dSigDate As Date, ByVal dTransDate As Date, ByVal dDisplayDate As Date, ByVal sAction As String, ByVal nOrderType As IOrder.enuOrderType, ByVal bPendingSignal As Boolean, ByVal bLong As Boolean, ByVal dShares As Double, ByVal dPrice As Single, ByVal dLastStockPrice As Single, ByVal dExchangeRate As Double, ByVal dPriceFactor As Double, ByVal dMargin As Double, ByVal bUsedForProtection As Boolean, ByVal dInvestment As Double, ByVal dPercOfBP As Double, ByVal dTransaction As Double, ByVal dCommissions As Double, ByVal dProfit As Double, ByVal dNetProfit As Double, ByVal dCurrentValue As Double, ByVal colTradesByTradeId As SortedList(Of Integer, CEquityOrder()), ByRef nLogRecord As Integer, ByRef oEquityDetails As CEquityRunDetails) As CEntryDetails
		Dim oEntry As New CEntryDetails()
		oEntry.MarketState = sMarketState
		oEntry.nTradeID = nTradeID
		oEntry.CurDate = dCurDate
		oEntry.TransDate = dTransDate
		oEntry.Symbol = sSymbol
		oEntry.Country = sCountry
		oEntry.Exchange = sExchange
		oEntry.SymbolType = nSymbolType
		oEntry.BaseSymbol = sBaseSymbol
		oEntry.BaseSymbolType = nBaseSymbolType
		If oTradeOnSymbolX IsNot Nothing Then
			oEntry.oTradeOnSymbolX = oTradeOnSymbolX.Clone()
			If oTradeOnSymbolX.nSymbolType = enuSymbolType.Options Then dShares = Fix(dShares / 100)
		End If
		oEntry.sStrategy = sStrategy
		oEntry.SigDate = dSigDate
		' Date.MinValue marks a missing display date, and the transaction date is used in its
		' place.
		If dDisplayDate = Date.MinValue Then
			oEntry.DisplayDate = dTransDate
		Else
			oEntry.DisplayDate = dDisplayDate
		End If
		oEntry.Action = sAction
		oEntry.OrderType = nOrderType
		oEntry.OrderEvent = If(bPendingSignal, IOrder.enuOrderEvent.Pending, IOrder.enuOrderEvent.Filled)
		oEntry.IsLong = bLong
		oEntry.Shares = dShares
		oEntry.TransPrice = dPrice
		oEntry.LastStockPrice = dLastStockPrice
		oEntry.ExchangeRate = dExchangeRate
		oEntry.PriceFactor = dPriceFactor
		oEntry.Margin = dMargin
		oEntry.UsedForProtection = bUsedForProtection
		oEntry.Investment = dInvestment
		oEntry.TransAmount = dTransaction
		oEntry.Commissions = dCommissions
		oEntry.Profit = dProfit
		oEntry.NetProfit = dNetProfit
		oEntry.PercOfBP = dPercOfBP
		oEntry.CurrentCash = oEquityDetails.dCurrentCash
		oEntry.CurrentEquity = oEquityDetails.dCurrentEquity
		oEntry.CurrentValue = dCurrentValue
		oEntry.OpenPositions = oEquityDetails.nNumOpenPositions
		oEntry.colTradesByTradeId = colTradesByTradeId
		' The array grows only when the next slot is past its end, adding LOG_INC_SIZE slots so
		' that a resize is rare.
		If Not (nLogRecord < oEquityDetails.aoEntryDetails.Length) Then
			ReDim Preserve oEquityDetails.aoEntryDetails(nLogRecord + LOG_INC_SIZE)
		End If
		oEquityDetails.aoEntryDetails(nLogRecord) = oEntry
		nLogRecord += 1
		Return oEntry
	End Function

#End Region

End Class
