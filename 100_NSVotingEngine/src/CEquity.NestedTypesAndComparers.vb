' Supporting types for CEquity. They group market states under a name, hold orders per market
' state and date, and rank strategy runs and per-symbol statistic values. The comparers decide the
' order in which equity orders are processed. Both order comparers sort by order date first, then
' by the new-position and exit flags, and finally by trade-plan order index in descending order.
' The direction of the new-position flag depends on whether intraday money is reused.
' CEquityComparer also applies a configurable list of sort fields before the index, and
' CEquityOrdersCollection bundles orders that share one trade-plan order.
Option Strict On
Option Explicit On
Option Compare Binary

Imports System
Imports System.Collections
Imports System.Math
Imports CallaRo
Imports NSEditor
Imports PelviLix.modFile_IO
Imports PelviLix.modString
Imports PelviLix.modNumeric
Imports PelviLix.ErrorSystem
Imports PelviLix.CError
Imports PelviLix.Performance
Imports PelviLix.modStops
Imports NorriVo
Imports BraveLor
Imports BraveLor.CPositionManager_Alpha
Imports NSIndicators
Imports PrilaVikStoreAPI
Imports CALMEVIA
Imports NSNeuralNetworkSolver
Imports NSConsensusMatrixSolver
Imports DaldeVex

Imports CALMEVIA.CScannerReportVBA
Imports CALMEVIA.CPortSimReportVBA

Partial Public Class CEquity
     Implements IDisposable, IDPCache


    Partial Private Class CMarketStateOrders
        ''' <summary>
        ''' Stores the references exactly as passed, so the two order lists and the trade lookup
        ''' stay shared with the caller. Changes made through either side are seen by both.
        ''' </summary>
        Public Sub New(ByVal oMarketState As CITSMarketState, _
                       ByVal listEntryOrders As List(Of CMarketStateEquityOrder), _
                       ByVal listExitOrders As List(Of CEquityOrder), _
                       ByVal colTradesByTradeId As SortedList(Of Integer, CEquityOrder()))
            MarketState = oMarketState
            EntryOrders = listEntryOrders
            ExitOrders = listExitOrders
            TradesByTradeId = colTradesByTradeId
        End Sub
    End Class

    ''' <summary>
    ''' A named set of market states for one date. Every name lookup below is case-insensitive and
    ''' acts on the first state whose name matches.
    ''' </summary>
    Private Class CMarketStatesGroup
        Public GroupName As String
        Public MarketStates As List(Of CITSMarketState)
        Public MarketDate As Date

        Public Sub New()
            ' The list is created here so that IsEmpty, Description and the lookups can be used
            ' right after construction without checking for Nothing.
            MarketStates = New List(Of CITSMarketState)
        End Sub

        Public ReadOnly Property IsEmpty() As Boolean
            Get
                Return (MarketStates.Count = 0)
            End Get
        End Property

        ''' <summary>
        ''' Joins the state names with commas and then cuts off the trailing comma, so states "A"
        ''' and "B" build "A,B," and return "A,B". An empty group returns "(None)" instead of an
        ''' empty string.
        ''' </summary>
        Public ReadOnly Property Description() As String
            Get
                Dim sDescription As String
                sDescription = String.Empty
                Dim oMarketState As CITSMarketState
                For Each oMarketState In MarketStates
                    sDescription &= oMarketState.Name & ","
                Next
                If sDescription <> String.Empty Then
                    sDescription = sDescription.Substring(0, sDescription.Length - 1)
                Else
                    sDescription = "(None)"
                End If
                Return sDescription
            End Get
        End Property

        ''' <summary>
        ''' Replaces the whole group with this one state, dropping any states it held before.
        ''' </summary>
        Public Sub SetMarketState(ByVal oMarketState As CITSMarketState)
            MarketStates.Clear()
            MarketStates.Add(oMarketState)
        End Sub

        Public Function GetMarketState(ByVal sName As String) As CITSMarketState
            For Each oMarketState As CITSMarketState In MarketStates
                If String.Compare(oMarketState.Name, sName, True) = 0 Then
                    Return oMarketState
                End If
            Next
            Return Nothing
        End Function

        Public Function ContainsMarketState(ByVal sName As String) As Boolean
            For Each oMarketState As CITSMarketState In MarketStates
                If String.Compare(oMarketState.Name, sName, True) = 0 Then
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Removes only the first case-insensitive match, so duplicate names leave later copies in
        ''' place. A name that is not found changes nothing.
        ''' </summary>
        Public Sub RemoveMarketState(ByVal sName As String)
            Dim nPos As Integer = -1
            For i As Integer = 0 To MarketStates.Count - 1
                If String.Compare(MarketStates.Item(i).Name, sName, True) = 0 Then
                    nPos = i
                    Exit For
                End If
            Next
            If nPos >= 0 Then MarketStates.RemoveAt(nPos)
        End Sub
    End Class

    ''' <summary>
    ''' Orders for one market state on one date. The orders dictionary uses current-culture
    ''' case-insensitive keys, so two keys that differ only in case refer to the same order.
    ''' </summary>
    Private Class CMarketStateOrdersForDate
        Public OrdersDate As Date
        Public MarketState As CITSMarketState
        Public Orders As Dictionary(Of String, CEquityOrder)
        Public TradesByTradeId As SortedList(Of Integer, CEquityOrder())
        Public Sub New(ByVal dOrdersDate As Date, _
                       ByVal oMarketState As CITSMarketState, _
                       ByVal oTradesByTradeId As SortedList(Of Integer, CEquityOrder()))
            OrdersDate = dOrdersDate
            MarketState = oMarketState
            TradesByTradeId = oTradesByTradeId
            Orders = New Dictionary(Of String, CEquityOrder)(System.StringComparer.CurrentCultureIgnoreCase)
        End Sub
    End Class

    ''' <summary>
    ''' Pairs a strategy with its run results so a list of runs can be sorted from best to worst
    ''' under the chosen optimization goal.
    ''' </summary>
    Private Class CStrategyRunInfo
        Implements IComparable
        Public Strategy As CITSMarketState.CStrategyRecord
        Public RunDetails As CEquityRunDetails
        Public RunStats As CEquityStatistics
        Public OptimizationGoal As enuOptimizationGoal

        Public Sub New(ByVal oStrategy As CITSMarketState.CStrategyRecord, _
                       ByVal oRunDetails As CEquityRunDetails, _
                       ByVal oRunStats As CEquityStatistics, _
                       ByVal nOptimizationGoal As enuOptimizationGoal)
            Strategy = oStrategy
            RunDetails = oRunDetails
            RunStats = oRunStats
            OptimizationGoal = nOptimizationGoal
        End Sub

        ''' <summary>
        ''' Asks BetterResults whether this run beats the other, and returns -1 if it does so the
        ''' better run sorts first. The method never returns 0, so two equally good runs each report
        ''' 1 against the other.
        ''' </summary>
        Public Function CompareTo(ByVal oObj As Object) As Integer Implements System.IComparable.CompareTo
            With CType(oObj, CStrategyRunInfo)
                If BetterResults(OptimizationGoal, RunDetails, RunStats, .RunDetails, .RunStats) Then
                    Return -1
                Else
                    Return 1
                End If
            End With
        End Function
    End Class

    ''' <summary>
    ''' One statistic value for a market state, strategy and symbol over a date range. Sorting uses
    ''' only the value and the three names; the dates and Selected do not affect the order.
    ''' </summary>
    Private Class CScalarStatInfo
        Implements IComparable

        Public MarketState As String
        Public Strategy As String
        Public Symbol As String
        Public StartDate As Date
        Public EndDate As Date
        Public StatValue As Single
        Public Selected As Boolean

        Public Sub New(ByVal dStartDate As Date, ByVal dEndDate As Date, _
                        ByVal sMarketState As String, _
                        ByVal sStrategy As String, _
                        ByVal sSymbol As String, _
                        ByVal fStatValue As Single)
            StartDate = dStartDate
            EndDate = dEndDate
            MarketState = sMarketState
            Strategy = sStrategy
            Symbol = sSymbol
            StatValue = fStatValue
        End Sub

        ''' <summary>
        ''' Compares the other value to this one, so values sort in descending order. For example,
        ''' this=3 and other=5 gives 5.CompareTo(3)=1, which places 5 before 3. Equal values fall
        ''' back to market state, then strategy, then symbol, each in ascending order.
        ''' </summary>
        Public Function CompareTo(ByVal oObj As Object) As Integer Implements System.IComparable.CompareTo
            Dim nVal As Integer
            nVal = CType(oObj, CScalarStatInfo).StatValue.CompareTo(StatValue)

            If nVal = 0 Then
                nVal = MarketState.CompareTo(CType(oObj, CScalarStatInfo).MarketState)
                If nVal = 0 Then
                    nVal = Strategy.CompareTo(CType(oObj, CScalarStatInfo).Strategy)
                    If nVal = 0 Then
                        Return Symbol.CompareTo(CType(oObj, CScalarStatInfo).Symbol)
                    End If
                End If
            End If
            Return nVal
        End Function
    End Class

    ''' <summary>
    ''' Running totals for one market state, strategy and symbol. The sums and counts start at zero
    ''' and are only filled in by code that uses this class.
    ''' </summary>
    Private Class CScalarSummary
        Public MarketState As String
        Public Strategy As String
        Public Symbol As String
        Public SumScore As Single
        Public NumScores As Integer
        Public SumUsedScore As Single
        Public NumUsedScores As Integer
        Public NumPairsUsed As Integer

        Public Sub New(ByVal sMarketState As String, ByVal sStrategy As String, ByVal sSymbol As String)
            MarketState = sMarketState
            Strategy = sStrategy
            Symbol = sSymbol
        End Sub
    End Class

    Private Enum enuOptimizationMetric
        enuMaxReturn = 0
        enuMaxAvgAnnROIDivAvgAnnMDD = 1
        enuMaxTotalReturnDivMDD = 2
    End Enum

    Public Delegate Sub DelegateUpdateChart(ByVal dBarDate As Date)

    Private Delegate Function _OptimizeDelegate(ByVal oListArgs As SortedList, ByVal afParams() As Single) As Boolean

End Class

''' <summary>
''' Non-generic order comparer. After the fixed date and flag keys, it applies the caller's ordered
''' list of sort fields, and only then the trade-plan index.
''' </summary>
Public Class CEquityComparer
    Implements IComparer
    ''' <summary>
    ''' Decides whether new-position orders sort after existing-position orders (True) or before
    ''' them (False).
    ''' </summary>
    Private mbReUseIntradayMoney As Boolean
    ''' <summary>
    ''' Sort fields are tried in array order, and the first field that tells two orders apart
    ''' decides the result. The array must not be Nothing because CompareOrders reads its Length.
    ''' </summary>
    Private matSort() As typePortSimCompareField

    Public Sub New(ByVal bReUseIntradayMoney As Boolean, ByVal atSort() As typePortSimCompareField)
        mbReUseIntradayMoney = bReUseIntradayMoney
        matSort = atSort
    End Sub

    ''' <summary>
    ''' This function compares two CEquityOrder objects. One thing tricky about this method is that it can't 
    ''' stand by itself. It must be called when no other orders are taking up money.
    ''' </summary>
    Public Function Compare(ByVal oX As Object, ByVal oY As Object) As Integer Implements IComparer.Compare
        Dim nReturn As Integer
        Dim oOrderX As CEquityOrder
        Dim oOrderY As CEquityOrder
        Dim nVal As Integer


        ' Arguments that are not both CEquityOrder skip every key and fall through to the
        ' function's default result of 0.
        If TypeOf (oX) Is CEquityOrder AndAlso TypeOf (oY) Is CEquityOrder Then
            oOrderX = CType(oX, CEquityOrder)
            oOrderY = CType(oY, CEquityOrder)

            ' An earlier order date always sorts first, regardless of any other key.
            nVal = Date.Compare(oOrderX.dDate, oOrderY.dDate)
            If nVal <> 0 Then Return nVal

            'This tricky comparison is the reason why the entire method can only be called
            'when no other orders are taking up money.  In this case, the artificial flatten
            'orders are given highest priority because of sorting by new position.
            If mbReUseIntradayMoney = True Then     'we use trade money based on the ORDER date
                ' Boolean False compares below True, so orders that do not open a new position
                ' come first here. Among orders with the same flag, non-exits come before exits.
                nVal = oOrderX.bNewPosition.CompareTo(oOrderY.bNewPosition)
                If nVal <> 0 Then Return nVal

                nVal = oOrderX.bExit.CompareTo(oOrderY.bExit)
                If nVal <> 0 Then Return nVal
            Else            'we always use trade money based on the EXECUTION date of the order
                ' The comparison is negated so new positions come first, e.g. X new and Y not
                ' gives True.CompareTo(False)=1, negated to -1. The exit flag still puts non-exits
                ' before exits.
                nVal = -1 * oOrderX.bNewPosition.CompareTo(oOrderY.bNewPosition)
                If nVal <> 0 Then Return nVal

                nVal = oOrderX.bExit.CompareTo(oOrderY.bExit)
                If nVal <> 0 Then Return nVal
            End If


            ' The configured fields are consulted only when the date and both flags are equal.
            nVal = CompareOrders(oOrderX, oOrderY)
            If nVal <> 0 Then Return nVal

            ' A higher trade-plan order index sorts first: index 3 against 1 gives 1, negated to
            ' -1. Orders equal on every key return 0.
            nVal = -1 * oOrderX.nTradeplanOrderIndex.CompareTo(oOrderY.nTradeplanOrderIndex)
            Return nVal
        Else     'not orders
        End If
    End Function  'compare


    ''' <summary>
    ''' Returns the first non-zero field result. An empty sort array, or orders equal on every
    ''' field, returns 0.
    ''' </summary>
    Public Function CompareOrders(ByVal oOrderX As CEquityOrder, ByVal oOrderY As CEquityOrder) As Integer
        Dim nVal As Integer
        Dim nSortField As Integer

        For nSortField = 0 To matSort.Length - 1
            nVal = CompareOrdersByType(oOrderX, oOrderY, matSort(nSortField).nField, matSort(nSortField).bAscending)
            If nVal <> 0 Then Return nVal
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Compares a single field and returns a negative, zero or positive result. Strings use
    ''' String.CompareTo, which is culture-sensitive. Field values not listed in the Select Case,
    ''' including enuNone, give 0 so the next configured field decides.
    ''' </summary>
    Public Function CompareOrdersByType(ByVal oOrderX As CEquityOrder, ByVal oOrderY As CEquityOrder, ByVal nCompareType As enuPortSimCompareField, ByVal bAscending As Boolean) As Integer
        Dim nVal As Integer
        Select Case nCompareType
            Case enuPortSimCompareField.enuNone
                nVal = 0
            Case enuPortSimCompareField.enuSymbol
                nVal = oOrderX.sSymbol.CompareTo(oOrderY.sSymbol)
            Case enuPortSimCompareField.enuExchange
                nVal = oOrderX.sExchange.CompareTo(oOrderY.sExchange)
            Case enuPortSimCompareField.enuStrategy
                nVal = oOrderX.sStrategy.CompareTo(oOrderY.sStrategy)
            Case enuPortSimCompareField.enuSignalDirection
                ' Negated so that longs come before shorts when sorting ascending: X long and Y
                ' short gives True.CompareTo(False)=1, returned as -1.
                nVal = -1 * oOrderX.bLong.CompareTo(oOrderY.bLong)

            Case enuPortSimCompareField.enuBTAPR
                nVal = oOrderX.tBTStats.btapr.CompareTo(oOrderY.tBTStats.btapr)
            Case enuPortSimCompareField.enuBTHitRate
                nVal = oOrderX.tBTStats.bthr.CompareTo(oOrderY.tBTStats.bthr)
            Case enuPortSimCompareField.enuADV
                nVal = oOrderX.nADV.CompareTo(oOrderY.nADV)
            Case enuPortSimCompareField.enuBTNetProfit
                nVal = oOrderX.tBTStats.btnp.CompareTo(oOrderY.tBTStats.btnp)
            Case enuPortSimCompareField.enuBTAvgProfitPerTrade
                nVal = oOrderX.tBTStats.fBTAvgPerTrade.CompareTo(oOrderY.tBTStats.fBTAvgPerTrade)
            Case enuPortSimCompareField.enuBTNumLongs
                nVal = oOrderX.tBTStats.btnl.CompareTo(oOrderY.tBTStats.btnl)
            Case enuPortSimCompareField.enuBTNumShorts
                nVal = oOrderX.tBTStats.btns.CompareTo(oOrderY.tBTStats.btns)
            Case enuPortSimCompareField.enuBTNumTrades
                nVal = oOrderX.tBTStats.btnt.CompareTo(oOrderY.tBTStats.btnt)
            Case enuPortSimCompareField.enuBTNumProfitableLongs
                nVal = oOrderX.tBTStats.btpl.CompareTo(oOrderY.tBTStats.btpl)
            Case enuPortSimCompareField.enuBTNumProfitableShorts
                nVal = oOrderX.tBTStats.btps.CompareTo(oOrderY.tBTStats.btps)
            Case enuPortSimCompareField.enuBTNumProfitableTrades
                nVal = oOrderX.tBTStats.btpt.CompareTo(oOrderY.tBTStats.btpt)
            Case enuPortSimCompareField.enuBTTotalDaysInTrade
                nVal = oOrderX.tBTStats.bttdays.CompareTo(oOrderY.tBTStats.bttdays)
        End Select
        ' A descending field flips the sign of every case, including the already negated
        ' signal-direction case, which then puts shorts first.
        If bAscending = False Then nVal = -1 * nVal
        Return nVal
    End Function

    ''' <summary>
    ''' Returns the localized display name of a sort field. enuNone gives an empty string and any
    ''' other unlisted value gives "?".
    ''' </summary>
    Public Shared Function PortSimCompareFieldToString(ByVal nField As enuPortSimCompareField) As String
        Select Case nField
            Case enuPortSimCompareField.enuNone : Return ""
            Case enuPortSimCompareField.enuADV : Return modLocalize.TL("Advisor")
            Case enuPortSimCompareField.enuBTAPR : Return modLocalize.TL("BT APR")
            Case enuPortSimCompareField.enuBTAvgProfitPerTrade : Return modLocalize.TL("BT Avg Profit/Trade")
            Case enuPortSimCompareField.enuBTHitRate : Return modLocalize.TL("BT Hitrate")
            Case enuPortSimCompareField.enuBTNetProfit : Return modLocalize.TL("BT Net Profit")
            Case enuPortSimCompareField.enuBTNumLongs : Return modLocalize.TL("BT Num Longs")
            Case enuPortSimCompareField.enuBTNumProfitableLongs : Return modLocalize.TL("BT Num Profitable Longs")
            Case enuPortSimCompareField.enuBTNumProfitableShorts : Return modLocalize.TL("BT Num Profitable Shorts")
            Case enuPortSimCompareField.enuBTNumProfitableTrades : Return modLocalize.TL("BT Num Profitable Trades")
            Case enuPortSimCompareField.enuBTNumShorts : Return modLocalize.TL("BT Num Shorts")
            Case enuPortSimCompareField.enuBTNumTrades : Return modLocalize.TL("BT Num Trades")
            Case enuPortSimCompareField.enuBTTotalDaysInTrade : Return modLocalize.TL("BT Total Days in Trade")
            Case enuPortSimCompareField.enuExchange : Return modLocalize.TL("Exchange")
            Case enuPortSimCompareField.enuSignalDirection : Return modLocalize.TL("Signal Direction")
            Case enuPortSimCompareField.enuStrategy : Return modLocalize.TL("Strategy")
            Case enuPortSimCompareField.enuSymbol : Return modLocalize.TL("Symbol")
            Case Else : Return "?"
        End Select
    End Function

    ''' <summary>
    ''' Scans every field from enuStart to enuEnd and compares the text with its localized name,
    ''' ignoring case. A match therefore depends on the current localization, and text that matches
    ''' nothing returns enuNone.
    ''' </summary>
    Public Shared Function StringToPortSimCompareField(ByVal sField As String) As enuPortSimCompareField
        Dim n As enuPortSimCompareField

        For n = enuPortSimCompareField.enuStart To enuPortSimCompareField.enuEnd
            If StrComp(sField, PortSimCompareFieldToString(n), CompareMethod.Text) = 0 Then Return n
        Next
        Return enuPortSimCompareField.enuNone
    End Function
End Class

''' <summary>
''' Generic order comparer that uses the same date, flag and trade-plan-index keys as
''' CEquityComparer, but has no configurable fields. Each deciding result is reduced to -1 or 2, and
''' callers that test only the sign treat 2 as "after".
''' </summary>
Public Class CEquityComparerEx
    Implements IComparer(Of CEquityOrder)
    Private mbReUseIntradayMoney As Boolean

    Public Sub New(ByVal bReUseIntradayMoney As Boolean)
        mbReUseIntradayMoney = bReUseIntradayMoney
    End Sub

    Public Function Compare(ByVal oOrderX As CallaRo.CEquityOrder, ByVal oOrderY As CallaRo.CEquityOrder) As Integer Implements System.Collections.Generic.IComparer(Of CallaRo.CEquityOrder).Compare
        Dim nVal As Integer

        nVal = Date.Compare(oOrderX.dDate, oOrderY.dDate)
        ' A negative date difference maps to -1 and a positive one to 2, so only the sign of the
        ' date comparison is kept.
        If nVal <> 0 Then Return If(nVal < 0, -1, 2)

        'This tricky comparison is the reason why the entire method can only be called
        'when no other orders are taking up money.  In this case, the artificial flatten
        'orders are given highest priority because of sorting by new position.
        If mbReUseIntradayMoney = True Then     'we use trade money based on the ORDER date
            nVal = oOrderX.bNewPosition.CompareTo(oOrderY.bNewPosition)
            If nVal <> 0 Then Return If(nVal < 0, -1, 2)

            nVal = oOrderX.bExit.CompareTo(oOrderY.bExit)
            If nVal <> 0 Then Return If(nVal < 0, -1, 2)
        Else            'we always use trade money based on the EXECUTION date of the order
            nVal = -1 * oOrderX.bNewPosition.CompareTo(oOrderY.bNewPosition)
            If nVal <> 0 Then Return If(nVal < 0, -1, 2)

            nVal = oOrderX.bExit.CompareTo(oOrderY.bExit)
            If nVal <> 0 Then Return If(nVal < 0, -1, 2)
        End If

        ' A higher trade-plan index sorts first, as in CEquityComparer.
        nVal = -1 * oOrderX.nTradeplanOrderIndex.CompareTo(oOrderY.nTradeplanOrderIndex)
        If nVal <> 0 Then Return If(nVal < 0, -1, 2)

        ' When every key is equal the result is 1, so this comparer never reports two orders as
        ' equal.
        Return 1
    End Function
End Class

' This is just a collection of a bunch of orders against the same trade plan order.
Public Class CEquityOrdersCollection
    Public NewPosition As Boolean
    Public Pending As Boolean
    Public OrderDate As Date
    Public OrderExit As Boolean
    Public TradePlanOrderIndex As Integer
    Public Orders As List(Of CEquityOrder)
    ''' <summary>
    ''' The grouping keys are copied from the first order only. Orders added to Orders later do not
    ''' update NewPosition, Pending, OrderDate, OrderExit or TradePlanOrderIndex.
    ''' </summary>
    Public Sub New(ByVal oOrder As CEquityOrder)
        NewPosition = oOrder.bNewPosition
        Pending = oOrder.bPendingSignal
        OrderDate = oOrder.dDate
        OrderExit = oOrder.bExit
        TradePlanOrderIndex = oOrder.nTradeplanOrderIndex
        Orders = New List(Of CEquityOrder)
        Orders.Add(oOrder)
    End Sub
End Class
