Option Strict Off
Option Explicit On

Imports System.Xml
Imports CallaRo
Imports PelviLix

Public Class COptionable
    Implements CallaRo.IOptionable
    ' * Member Variables *'
    Private msSymbol As String, msCountry As String, msExchange As String
    Private mbSupportOptions As Boolean
    ''' <summary>
    ''' Sticky flag. It becomes True when any contract that is added, updated or loaded reports
    ''' IsWeekly, and only ClearChain resets it.
    ''' </summary>
    Private mbHasWeeklyOptions As Boolean

    ''' <summary>
    ''' Daily modeled records that have to be in ascending date order, because every lookup calls
    ''' Array.BinarySearch with a Date. While loading, the array can be longer than mnNumRecords
    ''' until EndAddHistory trims it.
    ''' </summary>
    Private matHistory() As CallaRo.TypeOptionableHistoryRecord
    ''' <summary>
    ''' Number of valid entries at the front of matHistory. Between BeginAddHistory and
    ''' EndAddHistory it is less than matHistory.Length.
    ''' </summary>
    Private mnNumRecords As Integer
    ''' <summary>
    ''' Set only by EndAddHistory. VolumeSum, OpenInterestSum and ImpliedVolatilityUnderlier ask
    ''' COptionsDataManager to load history while this is False.
    ''' </summary>
    Private mbHistoryLoaded As Boolean
    Private ReadOnly moHistoryLock As New Object
    ''' <summary>
    ''' IV parameter sets for calls and puts. OptionPriceEx prefers them over the history record
    ''' whenever their VolSum is non-zero.
    ''' </summary>
    Private mtCallParams As TypeIVParamsDouble
    Private mtPutParams As TypeIVParamsDouble
    ''' <summary>
    ''' Live chains keyed by contract symbol, so their Values come out in key string order.
    ''' moCallChain also serves as the lock object for both chains and all their derived arrays and
    ''' caches.
    ''' </summary>
    Private moCallChain As SortedList(Of String, CallaRo.IOptionContract), moPutChain As SortedList(Of String, CallaRo.IOptionContract)
    ''' <summary>
    ''' When both values are non-zero, OptionPriceEx uses them in place of the caller's stock price
    ''' and the history record's rate.
    ''' </summary>
    Private mfUnderlyingPrice As Single, mfInterestRate As Single
    Private mdUpdated As Date, mdMostRecentQuoteTime As Date

    ''' <summary>
    ''' Snapshot arrays of the chain values, ordered by the comparer that was last applied. Sort
    ''' rebuilds a snapshot whenever its length no longer matches its chain's count.
    ''' </summary>
    Private moSortedCall() As CallaRo.IOptionContract, moSortedPut() As CallaRo.IOptionContract
    ''' <summary>
    ''' Sorted snapshots grouped by expiration date. Each is built once from the snapshot of the
    ''' moment and kept until ClearChain, so a later re-sort does not regroup it.
    ''' </summary>
    Private moSortedCallByDate As SortedList(Of Date, CallaRo.IOptionContract()), moSortedPutByDate As SortedList(Of Date, CallaRo.IOptionContract())

    ''' <summary>
    ''' Memo of GetContractsByInTheMoney results keyed by the text of the arguments. Results that
    ''' are Nothing are stored too.
    ''' </summary>
    Private mcolContracts As Dictionary(Of String, CallaRo.IOptionContract)
    Private mnSortField As CallaRo.IOptionable.enuSortingField = 0
    ''' <summary>
    ''' moComparer is the last comparer supplied from outside. mbResort marks the snapshot order as
    ''' stale, either because a snapshot was rebuilt or because the sort field changed.
    ''' </summary>
    Private moComparer As IComparer, mbResort As Boolean

    '=====historical=====
    'to hold all contracts that would need to be built for this option. (built from historical easy to read option symbol)
    Private moHistCallChain As SortedList(Of String, CallaRo.IOptionContract), moHistPutChain As SortedList(Of String, CallaRo.IOptionContract)  'list of option's call
    ''' <summary>
    ''' Date-strike sorted snapshots of the historical chains, rebuilt by SortHistorical.
    ''' </summary>
    Private moHistSortedCall() As CallaRo.IOptionContract, moHistSortedPut() As CallaRo.IOptionContract

    ' * New Updates *'
    Public Sub New(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String)
        msSymbol = sSymbol
        msCountry = sCountry
        msExchange = sExchange

        ' Starts with an empty array rather than Nothing, so Length checks and binary searches
        ' work before any history is loaded.
        ReDim matHistory(-1)
        ' The 100 is only an initial capacity hint; the list grows beyond it as contracts are
        ' added.
        moCallChain = New SortedList(Of String, CallaRo.IOptionContract)(100)
        moPutChain = New SortedList(Of String, CallaRo.IOptionContract)(100)

        moHistCallChain = New SortedList(Of String, CallaRo.IOptionContract)(100)
        moHistPutChain = New SortedList(Of String, CallaRo.IOptionContract)(100)
    End Sub
    Public Property SupportsOptions() As Boolean Implements CallaRo.IOptionable.SupportsOptions
        Get
            SupportsOptions = mbSupportOptions
        End Get
        Set(ByVal Value As Boolean)
            mbSupportOptions = Value
        End Set
    End Property
    Public ReadOnly Property HasWeeklyOptions() As Boolean Implements CallaRo.IOptionable.HasWeeklyOptions
        Get
            HasWeeklyOptions = mbHasWeeklyOptions
        End Get
    End Property
    ''' <summary>
    ''' Hands out the sorted snapshot only while it is in step with the chain. Otherwise it returns
    ''' the raw chain values in symbol-key order.
    ''' </summary>
    Public ReadOnly Property Chain(ByVal bCall As Boolean) As System.Collections.Generic.IList(Of CallaRo.IOptionContract) Implements CallaRo.IOptionable.Chain
        Get
            SyncLock moCallChain
                If bCall Then
                    ' A snapshot taken before contracts were added would miss entries, so a length
                    ' mismatch falls back to the live values.
                    If moSortedCall IsNot Nothing AndAlso moSortedCall.Length = moCallChain.Count Then
                        Return moSortedCall
                    Else
                        Return moCallChain.Values
                    End If
                Else
                    If moSortedCall IsNot Nothing AndAlso moSortedPut.Length = moPutChain.Count Then
                        Return moSortedPut
                    Else
                        Return moPutChain.Values
                    End If

                End If

            End SyncLock
        End Get

    End Property
    ''' <summary>
    ''' For each requested date, returns the call or put VolSum from the history record dated on or
    ''' before it. Dates before the first record, or an empty history, yield 0.
    ''' </summary>
    Public Function VolumeSum(ByVal bCall As Boolean, ByVal adDates() As Date) As Single() Implements CallaRo.IOptionable.VolumeSum
        Dim i As Integer, j As Integer
        Dim anVol() As Single

        ' History is loaded lazily and only when the options module is authorized. Otherwise the
        ' method works with whatever records are already present.
        If goSecurity.AuthorizedOptionsModule2() Then
            If Not mbHistoryLoaded Then
                COptionsDataManager.LoadOptionableHistory(Me)
            End If
        End If

        SyncLock moHistoryLock
            ' The result always has one slot per requested date, and every slot starts at 0.
            ReDim anVol(adDates.Length - 1)
            If mnNumRecords = 0 Then
                VolumeSum = anVol
                Exit Function
            End If

            For i = 0 To adDates.Length - 1
                ' When there is no exact match, BinarySearch returns the complement of the
                ' insertion point, so (Not j) - 1 is the last record before the date. Example with
                ' records for Jan 2, Jan 3 and Jan 6: Jan 5 gives Not 2, so j = 1 (Jan 3); Jan 1
                ' gives Not 0, so j = -1.
                j = Array.BinarySearch(Me.matHistory, adDates(i))
                If j < 0 Then j = (Not j) - 1
                ' The date falls before the first record, so there is nothing to carry forward.
                If j < 0 Then
                    anVol(i) = 0
                Else
                    If bCall Then
                        anVol(i) = matHistory(j).tParamsCalls.VolSum
                    Else
                        anVol(i) = matHistory(j).tParamsPuts.VolSum
                    End If
                End If
            Next i
        End SyncLock

        VolumeSum = anVol
    End Function
    ''' <summary>
    ''' Same on-or-before lookup and zero rules as VolumeSum, but it reads the OISum of the call or
    ''' put parameters.
    ''' </summary>
    Public Function OpenInterestSum(ByVal bCall As Boolean, ByVal adDates() As Date) As Single() Implements CallaRo.IOptionable.OpenInterestSum
        Dim i As Integer, j As Integer
        Dim afOpenInt() As Single

        If goSecurity.AuthorizedOptionsModule2() Then
            If Not mbHistoryLoaded Then
                COptionsDataManager.LoadOptionableHistory(Me)
            End If
        End If

        SyncLock moHistoryLock
            ReDim afOpenInt(adDates.Length - 1)
            If mnNumRecords = 0 Then
                OpenInterestSum = afOpenInt
                Exit Function
            End If

            For i = 0 To adDates.Length - 1
                j = Array.BinarySearch(Me.matHistory, adDates(i))
                If j < 0 Then j = (Not j) - 1
                If j < 0 Then
                    afOpenInt(i) = 0
                Else
                    If bCall Then
                        afOpenInt(i) = matHistory(j).tParamsCalls.OISum
                    Else
                        afOpenInt(i) = matHistory(j).tParamsPuts.OISum
                    End If
                End If
            Next i
        End SyncLock

        OpenInterestSum = afOpenInt
    End Function
    Public ReadOnly Property HistoryStartDate() As Date Implements CallaRo.IOptionable.HistoryStartDate
        Get
            SyncLock moHistoryLock
                ' Empty history reports Date.MinValue rather than a date.
                If mnNumRecords <= 0 Then
                    HistoryStartDate = Date.MinValue
                Else
                    HistoryStartDate = matHistory(0).Date
                End If
            End SyncLock
        End Get
    End Property
    Public Property SortField() As IOptionable.enuSortingField Implements CallaRo.IOptionable.SortField
        Get
            SortField = mnSortField
        End Get
        Set(ByVal value As IOptionable.enuSortingField)
            ' Setting the same value again keeps any pending resort.
            If mnSortField <> value Then mbResort = True
            mnSortField = value
        End Set
    End Property
    ''' <summary>
    ''' dDate = Date.MinValue asks for the newest record. Any other date takes the record on or
    ''' before it. Returns False, leaving tModeledData untouched, when no such record exists.
    ''' </summary>
    Public Function GetModeledDataRecord(ByVal dDate As Date, ByRef tModeledData As TypeOptionableHistoryRecord) As Boolean Implements IOptionable.GetModeledDataRecord
        Dim nRecIndex As Integer
        SyncLock moHistoryLock
            If dDate = Date.MinValue Then
                nRecIndex = Me.mnNumRecords - 1
            Else
                'find the coresponding index in price array by date.
                nRecIndex = Array.BinarySearch(Me.matHistory, dDate)
                If nRecIndex < 0 Then nRecIndex = (Not nRecIndex) - 1 'if doesn't match, use 1 before where the date should be.
            End If
            ' Empty history makes the MinValue case -1, and a date before the first record also
            ' gives -1. Both are rejected here.
            If nRecIndex < 0 OrElse nRecIndex >= mnNumRecords Then Return False

            'get stats
            tModeledData = matHistory(nRecIndex)
            GetModeledDataRecord = True
        End SyncLock
    End Function

    ''' <summary>
    ''' The index it returns is a position in the symbol-keyed chain, not in the sorted snapshot
    ''' returned by Chain.
    ''' </summary>
    Public Function GetIndexOf(ByVal fStrike As Single, ByVal dExpDate As Date, ByVal bCall As Boolean) As Integer Implements CallaRo.IOptionable.GetIndexOf

        SyncLock moCallChain
            If bCall Then
                Return GetIndexOfInChain(moCallChain, fStrike, dExpDate, bCall)
            Else
                Return GetIndexOfInChain(moPutChain, fStrike, dExpDate, bCall)
            End If
        End SyncLock
    End Function
    ''' <summary>
    ''' Linear scan. The strike must match exactly as a Single, and only the date parts of the
    ''' expirations are compared. Returns -1 when nothing matches.
    ''' </summary>
    Private Function GetIndexOfInChain(ByVal oChain As SortedList(Of String, CallaRo.IOptionContract), ByVal fStrike As Single, ByVal dExpDate As Date, ByVal bCall As Boolean) As Integer
        Dim oContract As CallaRo.IOptionContract

        If oChain Is Nothing Then Return -1

        For i As Integer = 0 To oChain.Count - 1
            oContract = oChain(oChain.Keys(i)) 'get the option contract at index i
            If oContract.Contract.StrikePrice = fStrike Then 'same strike
                If oContract.Contract.Call = bCall Then 'same Call or Put
                    If oContract.Contract.ExpirationDate.Date = dExpDate.Date Then 'same expiration
                        Return i
                    End If
                End If
            End If
            oContract = Nothing
        Next

        Return -1

    End Function

    ''' <summary>
    ''' Parses the symbol into side, underlier, expiry and strike, then fills a new contract with a
    ''' unit of 100 and marks it as not from the real chain. AddHistContract keeps any existing
    ''' entry with the same symbol, so the object returned here may not be the one stored. Returns
    ''' Nothing when parsing fails.
    ''' </summary>
    Public Function BuildHistContractFromOptionSymbol(ByVal sOptionSymbol As String) As CallaRo.IOptionContract Implements CallaRo.IOptionable.BuildHistContractFromOptionSymbol
        Dim oHistContract As New COptionContract
        'to parse the symbol
        Dim bCall As Boolean
        Dim sUnderlyerSymbol As String
        Dim dExpDate As Date
        Dim fStrike As Single

        If ParseOptionSymbol(sOptionSymbol, bCall, sUnderlyerSymbol, dExpDate, fStrike) Then
            'create contract
            With oHistContract.Contract
                .Call = bCall
                .Symbol = sOptionSymbol
                .StrikePrice = fStrike
                .ExpirationDate = dExpDate
                .UnderlyingSymbol = sUnderlyerSymbol
                .Unit = 100
                .IsFromRealChain = False
            End With
            'add to hist chain
            Call AddHistContract(oHistContract)

        Else
            oHistContract = Nothing
        End If

        BuildHistContractFromOptionSymbol = oHistContract
    End Function

    ''' <summary>
    ''' Memoizes GetContractsByInTheMoneyEx under the chain lock. The key omits bRightEdge and
    ''' bForceModeledData, so calls that differ only in those two arguments share one cached result.
    ''' </summary>
    Private Function IOptionable_GetContractsByInTheMoney(ByVal fAmount As Single, ByVal bITM As Boolean, ByVal nMoneyOffsetUnit As IOptionable.enuMoneyOffset, ByVal nOffsetToCurrentExpDate As Integer, ByVal nMonthIncrement As Integer, ByVal bCall As Boolean, _
                                   ByVal fStockPrice As Single, ByVal dDate As Date, ByVal sUnderlyerSymbol As String, ByVal bUseWeeklyOptions As Boolean, ByVal bRightEdge As Boolean, ByVal bForceModeledData As Boolean) As CallaRo.IOptionContract Implements CallaRo.IOptionable.GetContractsByInTheMoney
        Dim sbKey As New System.Text.StringBuilder(50)
        SyncLock moCallChain
            ' Bounds the cache at five entries per live contract. Example: 40 calls and 40 puts
            ' allow 400 entries, and the 401st drops the whole cache. With both chains empty, any
            ' non-empty cache is dropped on every call.
            If mcolContracts IsNot Nothing AndAlso mcolContracts.Count > 5 * (moPutChain.Count + moCallChain.Count) Then
                mcolContracts = Nothing
            End If
            ' Keys are compared ignoring case under the current culture.
            If mcolContracts Is Nothing Then mcolContracts = New Dictionary(Of String, CallaRo.IOptionContract)(StringComparer.CurrentCultureIgnoreCase)
            sbKey.Append(bCall)
            sbKey.Append("; ")
            sbKey.Append(nMonthIncrement)
            sbKey.Append("; ")
            sbKey.Append(bITM)
            sbKey.Append("; ")
            sbKey.Append(fAmount)
            sbKey.Append("; ")
            sbKey.Append(nMoneyOffsetUnit)
            sbKey.Append("; ")
            sbKey.Append(nOffsetToCurrentExpDate)
            sbKey.Append("; ")
            sbKey.Append(fStockPrice)
            sbKey.Append("; ")
            sbKey.Append(dDate)
            sbKey.Append("; ")
            ' Records whether the date is before today, so the same date maps to a different entry
            ' once the day has passed and the historical path applies.
            sbKey.Append(dDate.Date < Now.Date)
            sbKey.Append("; ")
            sbKey.Append(sUnderlyerSymbol)
            sbKey.Append("; ")
            sbKey.Append(bUseWeeklyOptions)
            Dim sKey As String = sbKey.ToString
            Dim oContract As CallaRo.IOptionContract = Nothing
            ' A cached Nothing is returned as well, so a failed lookup is not retried until the
            ' cache is cleared or reset.
            If mcolContracts.TryGetValue(sKey, oContract) Then Return oContract
            oContract = GetContractsByInTheMoneyEx(fAmount, bITM, nMoneyOffsetUnit, nOffsetToCurrentExpDate, nMonthIncrement, bCall, fStockPrice, dDate, sUnderlyerSymbol, bUseWeeklyOptions, bRightEdge, bForceModeledData)
            ' Add cannot collide, because TryGetValue has just missed while the same lock is held.
            mcolContracts.Add(sKey, oContract)
            Return oContract
        End SyncLock
    End Function

    ''' <summary>
    ''' Turns the moneyness request into an index shift nChange. It then either builds a modeled
    ''' historical contract, or picks one expiration group from the sorted live chain and steps
    ''' nChange places from the contract at or nearest the money.
    ''' </summary>
    Private Function GetContractsByInTheMoneyEx(ByVal fAmount As Single, ByVal bITM As Boolean, ByVal nMoneyOffsetUnit As IOptionable.enuMoneyOffset, ByVal nOffsetToCurrentExpDate As Integer, ByVal nMonthIncrement As Integer, ByVal bCall As Boolean,
                                               ByVal fStockPrice As Single, ByVal dDate As Date, ByVal sUnderlyerSymbol As String, ByVal bUseWeeklyOptions As Boolean, ByVal bRightEdge As Boolean, ByVal bForceModeledData As Boolean) As CallaRo.IOptionContract
        'Added consideration for classic sorting to oChain
        Dim oContract As CallaRo.IOptionContract, oChain() As CallaRo.IOptionContract
        Dim bExactMatch As Boolean, nChange As Integer
        Dim colOrderedContractsByExp As New List(Of CallaRo.IOptionContract)
        Dim colOrderedChainsByExp As SortedList(Of Date, CallaRo.IOptionContract()) 'hold all chains ordered by exp date, .key = expiration ate,.Values() = chain that having that expiration date
        Dim nIndex As Integer = 0

        ' Strike offsets shift by whole strikes: fAmount 2 gives nChange 2 when in the money and
        ' -2 when out of the money. CInt rounds any fraction.
        If nMoneyOffsetUnit = CallaRo.IOptionable.enuMoneyOffset.cOffsetInStrike Then
            nChange = CInt(TIIf(bITM, fAmount, -(fAmount)))
        ElseIf nMoneyOffsetUnit = CallaRo.IOptionable.enuMoneyOffset.cOffsetInPctVal OrElse nMoneyOffsetUnit = CallaRo.IOptionable.enuMoneyOffset.cOffsetInPct Then
            ' Percentage modes move the reference price by the rounded amount instead, then shift
            ' by one strike. Example: a call ITM with amount 5 at price 100 gets 95 and nChange 1;
            ' a put gets 105. Any other unit leaves the price alone and nChange at 0.
            fStockPrice += TIIf(bCall, -1, 1) * CInt(TIIf(bITM, fAmount, -(fAmount)))
            nChange = TIIf(bITM, 1, -1)
        End If
        'use most recent data if today and RT; deal with Sat Sun
        If bForceModeledData OrElse (dDate.Date < Now.Date OrElse goGlobals.Mode = CallaRo.enuMode.cHistorical OrElse goGlobals.Mode = CallaRo.enuMode.cTimeShift) Then
            'use historical model
            '=====historical=====
            oContract = New COptionContract

            ' The parentheses make VB pass a copy of the reference, so oContract here still points
            ' at the COptionContract created above whatever the callee does with its parameter.
            If BuildHistoricalContract(bCall, bITM, nOffsetToCurrentExpDate, nChange, nMonthIncrement, fStockPrice, dDate, sUnderlyerSymbol, (oContract)) Then
                ' Add to list of hist contracts
                Call AddHistContract(oContract)
                ' AddHistContract has already set this flag on the same object. It is set again
                ' before the contract is returned.
                oContract.Contract.IsFromRealChain = False
                GetContractsByInTheMoneyEx = oContract
            Else
                GetContractsByInTheMoneyEx = Nothing
            End If
        Else

            'use actual chains
            If HasChain = False Then GetContractsByInTheMoneyEx = Nothing : Exit Function
            ' The live path is taken only for the two sort fields that have comparers. For any
            ' other field GetComparer returns Nothing, and the grouped chains would be in key
            ' order.
            If Not (mnSortField = IOptionable.enuSortingField.SortStrikeThenBy OrElse mnSortField = IOptionable.enuSortingField.SortExpirationDateThenBy) Then GetContractsByInTheMoneyEx = Nothing : Exit Function


            ' The grouping is cached after its first build, so dDate only filters out expired
            ' groups on that first call.
            colOrderedChainsByExp = GetSortedChainGroupedByDate(bCall, dDate)

            If colOrderedChainsByExp Is Nothing OrElse colOrderedChainsByExp.Count = 0 Then
                GetContractsByInTheMoneyEx = Nothing
                Exit Function
            End If


            ' Right edge: skip expirations no more than nOffsetToCurrentExpDate days from today,
            ' optionally skip weekly groups, then count nMonthIncrement further expirations. Left
            ' edge: count from the earliest unexpired group.
            If bRightEdge Then
                'Find the expected expration date 
                Dim index As Integer = 0
                ' Example: an offset of 7 with expirations in 3, 10 and 17 days stops at index 1,
                ' the 10-day group.
                Do While index < colOrderedChainsByExp.Count AndAlso (colOrderedChainsByExp.Keys(index) - Now.Date).Days <= nOffsetToCurrentExpDate
                    index += 1
                Loop

                If Not bUseWeeklyOptions Then
                    ' Only leading weekly groups are skipped here. Whether a group is weekly is
                    ' judged by its first contract.
                    Do While index < colOrderedChainsByExp.Count AndAlso Not colOrderedChainsByExp.Values(index) Is Nothing AndAlso colOrderedChainsByExp.Values(index).Length > 0 AndAlso colOrderedChainsByExp.Values(index)(0).Contract.IsWeekly
                        index += 1
                    Loop
                End If

                ' Guards the direct indexing used in the weekly branch below.
                If (index + nMonthIncrement) >= colOrderedChainsByExp.Count Then
                    Return Nothing
                End If

                ' When weeklies are used, nMonthIncrement counts every expiration group, weekly or
                ' regular.
                If bUseWeeklyOptions Then
                    'construct the chain for that pos
                    If mnSortField = IOptionable.enuSortingField.SortExpirationDateThenBy AndAlso Not bCall Then
                        ' Puts under date-strike sorting are copied and reversed, so
                        ' FindBaseContractIndex scans them in the opposite strike order. Working
                        ' on a copy leaves the cached group untouched.
                        ReDim oChain(colOrderedChainsByExp.Values(index + nMonthIncrement).Length - 1)
                        Array.Copy(colOrderedChainsByExp.Values(index + nMonthIncrement), oChain, oChain.Length)
                        Array.Reverse(oChain)
                    Else
                        oChain = colOrderedChainsByExp.Values(index + nMonthIncrement)
                    End If
                Else 'weekly shifting
                    ' Walks forward until the number of regular groups exceeds nMonthIncrement,
                    ' and oChain ends as that group. Example with nMonthIncrement 1 over W, R, W,
                    ' R: it stops at the second R. If the groups run out first, oChain stays the
                    ' last group seen.
                    Dim nRegCount As Integer
                    Do While index < colOrderedChainsByExp.Count
                        'construct the chain for that pos
                        If mnSortField = IOptionable.enuSortingField.SortExpirationDateThenBy AndAlso Not bCall Then
                            ReDim oChain(colOrderedChainsByExp.Values(index).Length - 1)
                            Array.Copy(colOrderedChainsByExp.Values(index), oChain, oChain.Length)
                            Array.Reverse(oChain)
                        Else
                            oChain = colOrderedChainsByExp.Values(index)
                        End If
                        ' An empty or missing group ends the walk, and oChain is left as that
                        ' group.
                        If Not (oChain IsNot Nothing AndAlso oChain.Length > 0) Then Exit Do
                        If oChain(0).Contract.IsRegular Then
                            nRegCount += 1
                            If nRegCount > nMonthIncrement Then Exit Do
                        End If
                        index += 1
                        If oChain Is Nothing OrElse oChain.Length <= 0 Then Exit Do 'dont add holiday

                    Loop
                End If
            Else 'left edge
                ' The left edge indexes groups directly, with 0 being the earliest unexpired
                ' expiration.
                If nMonthIncrement >= colOrderedChainsByExp.Count Then
                    Return Nothing
                End If

                'construct the chain for that pos
                If mnSortField = IOptionable.enuSortingField.SortExpirationDateThenBy AndAlso Not bCall Then
                    ReDim oChain(colOrderedChainsByExp.Values(nMonthIncrement).Length - 1)
                    Array.Copy(colOrderedChainsByExp.Values(nMonthIncrement), oChain, oChain.Length)
                    Array.Reverse(oChain)
                Else
                    oChain = colOrderedChainsByExp.Values(nMonthIncrement)
                End If

            End If

            'Look thru the next expiration chain to find the strike
            Dim nBaseIndex As Integer = FindBaseContractIndex(oChain, bITM, fStockPrice, bExactMatch)
            ' A positive nChange moves to lower indexes. Example: base 5 with nChange 2 picks
            ' index 3. A base of -1, meaning no strike crossed the price, with nChange 0 is out of
            ' range and returns Nothing.
            If nBaseIndex - nChange < 0 OrElse nBaseIndex - nChange > (oChain.Length - 1) Then
                GetContractsByInTheMoneyEx = Nothing
            Else
                oContract = oChain(nBaseIndex - nChange)
                ' Resolves the picked symbol through GetOptionContract. That returns the chain
                ' entry only in back-test mode and Nothing in modes it doesn't handle.
                GetContractsByInTheMoneyEx = GetOptionContract(oContract.Contract.Symbol)
            End If
        End If

    End Function
    ''' <summary>
    ''' Lazily sorts with the sort-field comparer at price 0, then builds the grouping once and
    ''' caches it. dCurrentDate matters only when the grouping is built.
    ''' </summary>
    Public Function GetSortedChainGroupedByDate(ByVal bCall As Boolean, ByVal dCurrentDate As Date) As SortedList(Of Date, CallaRo.IOptionContract()) Implements CallaRo.IOptionable.GetSortedChainGroupedByDate
        SyncLock moCallChain
            If moSortedCall Is Nothing OrElse moSortedCall.Length = 0 Then
                Sort(0, Nothing, True)
            End If
            If bCall Then
                If moSortedCallByDate Is Nothing Then 'build it
                    moSortedCallByDate = GetSortedChainGroupedByDate(moSortedCall, dCurrentDate)
                End If
                Return moSortedCallByDate
            Else
                If moSortedPutByDate Is Nothing Then
                    moSortedPutByDate = GetSortedChainGroupedByDate(moSortedPut, dCurrentDate)
                End If
                Return moSortedPutByDate
            End If
        End SyncLock
    End Function

    '=====historical=====
    Public Function GetSortedHistChainGroupedByDate(ByVal bCall As Boolean, ByVal dNow As Date) As SortedList(Of Date, CallaRo.IOptionContract()) Implements CallaRo.IOptionable.GetSortedHistChainGroupedByDate
        SyncLock moHistCallChain
            If moHistSortedCall Is Nothing OrElse moHistSortedCall.Length = 0 Then
                SortHistorical()
            End If

            If bCall Then
                Return GetSortedChainGroupedByDate(moHistSortedCall, dNow)
            Else
                Return GetSortedChainGroupedByDate(moHistSortedPut, dNow)
            End If
        End SyncLock
    End Function


    Public Function GetOptionContract(ByVal sOptionContractSymbol As String) As CallaRo.IOptionContract Implements CallaRo.IOptionable.GetOptionContract
        ' Back-test mode reads the live chains. Historical and time-shift modes read or build
        ' historical contracts. Every other mode returns Nothing.
        If goGlobals.Mode = enuMode.cBackTest Then
            SyncLock moCallChain
                If moCallChain.ContainsKey(sOptionContractSymbol) Then Return moCallChain(sOptionContractSymbol)
                If moPutChain.ContainsKey(sOptionContractSymbol) Then Return moPutChain(sOptionContractSymbol)
            End SyncLock
        ElseIf goGlobals.Mode = enuMode.cTimeShift OrElse goGlobals.Mode = enuMode.cHistorical Then
            Return GetHistOptionContract(sOptionContractSymbol)
        End If
        Return Nothing
    End Function
    '=====historical=====
    'if not, construct it and add to hist chain. Then return it.
    Public Function GetHistOptionContract(ByVal sOptionContractSymbol As String) As CallaRo.IOptionContract Implements CallaRo.IOptionable.GetHistOptionContract
        'look for it in hist chain (for both calls and puts)
        Dim oContract As CallaRo.IOptionContract
        ' IsFromRealChain is forced to False on every hit, even for a stored object.
        SyncLock moHistCallChain
            'Return if in calllist
            If moHistCallChain IsNot Nothing AndAlso moHistCallChain.ContainsKey(sOptionContractSymbol) Then
                oContract = moHistCallChain(sOptionContractSymbol)
                oContract.Contract.IsFromRealChain = False
                Return oContract
            End If

            'OR return if in putlist
            If moHistPutChain IsNot Nothing AndAlso moHistPutChain.ContainsKey(sOptionContractSymbol) Then
                oContract = moHistPutChain(sOptionContractSymbol)
                oContract.Contract.IsFromRealChain = False
                Return oContract
            End If
        End SyncLock

        ' Runs outside the lock. AddHistContract takes the lock itself when it registers the new
        ' contract.
        Return BuildHistContractFromOptionSymbol(sOptionContractSymbol)
    End Function

    ''' <summary>
    ''' Estimates a price for the contract from up to two strikes on each side of it in the same
    ''' expiration group, fitted with CRegression and evaluated at its own strike. Long positions
    ''' use Ask and short positions use Bid, falling back to Last when the quote is 0. Returns 0
    ''' when the by-date caches are not built or the estimate is not positive.
    ''' </summary>
    Public Function GetFairValue(ByVal oContract As CallaRo.IOptionContract, ByVal bLong As Boolean) As Double Implements CallaRo.IOptionable.GetFairValue
        Dim oOption As IOption, oChain() As IOptionContract
        Dim nStart As Integer, nEnd As Integer
        Dim i As Integer, k As Integer

        oOption = oContract.Contract
        If oOption.Call Then
            If moSortedCallByDate Is Nothing OrElse Not moSortedCallByDate.ContainsKey(oOption.ExpirationDate) Then Return 0
            oChain = moSortedCallByDate(oOption.ExpirationDate)
        Else
            If moSortedPutByDate Is Nothing OrElse Not moSortedPutByDate.ContainsKey(oOption.ExpirationDate) Then Return 0
            oChain = moSortedPutByDate(oOption.ExpirationDate)
        End If

        ' If no strike matches, the For loop leaves i equal to oChain.Length, which the next line
        ' rejects.
        For i = 0 To oChain.Length - 1
            If oChain(i).Contract.StrikePrice = oOption.StrikePrice Then Exit For
        Next
        If i >= oChain.Length Then Return 0

        ' The window is clipped at the chain ends. Example: i = 5 in 10 strikes gives 3..7, four
        ' neighbours; i = 0 gives 0..2, which is too narrow.
        nEnd = Math.Min(i + 2, oChain.Length - 1)
        nStart = Math.Max(0, i - 2)

        ' At least three neighbours besides the target are required before a fit is attempted.
        If nEnd - nStart <= 2 Then Return 0

        Dim afstrike() As Single, afBid() As Single
        ' One slot per window strike other than the target's own.
        ReDim afstrike(nEnd - nStart - 1)
        ReDim afBid(nEnd - nStart - 1)

        For j As Integer = nStart To nEnd
            If oChain(j).Contract.StrikePrice = oOption.StrikePrice Then
                Continue For
            End If
            afstrike(k) = oChain(j).Contract.StrikePrice
            If bLong Then
                afBid(k) = oChain(j).Ask
            Else
                afBid(k) = oChain(j).Bid
            End If
            If afBid(k) = 0 Then
                afBid(k) = oChain(j).Last
            End If
            k += 1
        Next j

        Dim oEstimator As CRegression = New CRegression
        Call oEstimator.Initialize(afstrike, afBid, 2)
        Call oEstimator.CalculateRegression()
        Dim price As Double = oEstimator.Output(oOption.StrikePrice)
        If price <= 0.0# Then Return 0.0#
        oOption = Nothing

        Return price
    End Function
    Public Sub Sort(ByVal fStockPrice As Single, ByVal oComparer As IComparer, ByVal bForceSort As Boolean) Implements CallaRo.IOptionable.Sort
        Dim i As Integer
        Dim oContract As CallaRo.IOptionContract

        SyncLock moCallChain
            ' A snapshot rebuilt from the chain values comes out in key order, so it is flagged
            ' for re-sorting.
            If moSortedCall Is Nothing OrElse moSortedCall.Length = 0 OrElse moSortedCall.Length <> moCallChain.Count Then
                ReDim moSortedCall(moCallChain.Count - 1)
                i = 0
                For Each oContract In moCallChain.Values
                    moSortedCall(i) = oContract
                    i += 1
                Next
                mbResort = True
            End If

            If moSortedPut Is Nothing OrElse moSortedPut.Length = 0 OrElse moSortedPut.Length <> moPutChain.Count Then
                ReDim moSortedPut(moPutChain.Count - 1)
                i = 0
                For Each oContract In moPutChain.Values
                    moSortedPut(i) = oContract
                    i += 1
                Next
                mbResort = True
            End If
            If oComparer IsNot Nothing Then
                ' A supplied comparer is applied only when it differs from the last one, and that
                ' comparer then wins over the sort field.
                If moComparer Is Nothing OrElse Not moComparer.Equals(oComparer) Then 'if different comparer need to sort again
                    Array.Sort(moSortedCall, oComparer)
                    Array.Sort(moSortedPut, oComparer)
                    moComparer = oComparer
                    mbResort = False
                End If
                ' Leaves early whenever a comparer is supplied, so bForceSort has no effect in
                ' that case.
                Exit Sub
            ElseIf mbResort OrElse bForceSort Then 'build the comparer since we have a new SortField OR
                Dim oNewComparer As IComparer
                ' fStockPrice matters only to the strike comparer. If GetComparer returns Nothing,
                ' the arrays stay in key order and mbResort remains True.
                oNewComparer = GetComparer(fStockPrice)

                If oNewComparer IsNot Nothing Then
                    Array.Sort(moSortedCall, oNewComparer)
                    Array.Sort(moSortedPut, oNewComparer)
                    mbResort = False
                End If
            End If
        End SyncLock
    End Sub
    '=====historical=====
    Public Sub SortHistorical() Implements CallaRo.IOptionable.SortHistorical
        Dim i As Integer
        Dim oContract As CallaRo.IOptionContract
        Dim bResort As Boolean

        SyncLock moHistCallChain 'use moHistCallChain to SyncLock

            ' An empty historical chain leaves the previous snapshot in place. ClearHistChain has
            ' already set it to an empty array.
            If moHistCallChain.Count > 0 Then
                If moHistSortedCall Is Nothing OrElse moHistSortedCall.Length = 0 OrElse moHistSortedCall.Length <> moHistCallChain.Count Then
                    ReDim moHistSortedCall(moHistCallChain.Count - 1)
                    i = 0
                    For Each oContract In moHistCallChain.Values
                        moHistSortedCall(i) = oContract
                        i += 1
                    Next
                    bResort = True 'new added to chain so need to sort
                End If
            End If 'hist call chain count > 0

            If moHistPutChain.Count > 0 Then
                If moHistSortedPut Is Nothing OrElse moHistSortedPut.Length = 0 OrElse moHistSortedPut.Length <> moHistPutChain.Count Then
                    ReDim moHistSortedPut(moHistPutChain.Count - 1)
                    i = 0
                    For Each oContract In moHistPutChain.Values
                        moHistSortedPut(i) = oContract
                        i += 1
                    Next
                    bResort = True 'new added to chain so need to sort
                End If
            End If

            ' Historical snapshots are always ordered by date and strike, and only after one of
            ' them has been rebuilt.
            If bResort Then
                Dim oNewComparer As IComparer
                oNewComparer = New COptionContractDateStrikeComparer

                If oNewComparer IsNot Nothing Then
                    'sort HIST call
                    If moHistSortedCall IsNot Nothing AndAlso moHistSortedCall.Count > 0 Then Array.Sort(moHistSortedCall, oNewComparer)
                    If moHistSortedPut IsNot Nothing AndAlso moHistSortedPut.Count > 0 Then Array.Sort(moHistSortedPut, oNewComparer)
                End If

            End If

        End SyncLock

    End Sub

    ''' <summary>
    ''' Maps the sort field to a new comparer. Any other value gives Nothing, which leaves the
    ''' arrays unsorted.
    ''' </summary>
    Private Function GetComparer(ByVal fStock As Single) As IComparer

        Select Case mnSortField
            Case IOptionable.enuSortingField.SortExpirationDateThenBy
                GetComparer = New COptionContractDateStrikeComparer
            Case IOptionable.enuSortingField.SortStrikeThenBy
                GetComparer = New COptionContractITMComparer(fStock)
            Case Else
                GetComparer = Nothing
        End Select

    End Function


    ''' <summary>
    ''' Average of the call and put IVC values from the record on or before the date. Unlike
    ''' VolumeSum, it loads history without the authorization check. Empty history gives index -1
    ''' and so 0.
    ''' </summary>
    Public Function ImpliedVolatilityUnderlier(ByVal dOnDate As Date) As Single Implements CallaRo.IOptionable.ImpliedVolatilityUnderlier
        Dim nIndex As Integer
        SyncLock moHistoryLock
            If Not mbHistoryLoaded Then COptionsDataManager.LoadOptionableHistory(Me)

            nIndex = Array.BinarySearch(matHistory, dOnDate)
            If nIndex < 0 Then
                nIndex = (Not nIndex) - 1
                If nIndex < 0 Then
                    ImpliedVolatilityUnderlier = 0 ' No data, so can't calculate value.
                    Exit Function
                End If
            End If

            ImpliedVolatilityUnderlier = (matHistory(nIndex).tParamsCalls.IVC + matHistory(nIndex).tParamsPuts.IVC) / 2
        End SyncLock
    End Function


    ''' <summary>
    ''' Looks up the record on or before dOnDate and computes IV from that side's parameters. Days
    ''' are TotalDays converted to Integer, so any time-of-day parts count toward the rounding.
    ''' Non-positive days or empty history give 0.
    ''' </summary>
    Public Function ImpliedVolatility(ByVal dOnDate As Date, ByVal bCall As Boolean, ByVal fStrikePrice As Single, ByVal dExpirationDate As Date,
                                      ByVal fStockPrice As Single) As Single Implements CallaRo.IOptionable.ImpliedVolatility
        Dim nIndex As Integer, nDaysToExpiration As Integer

        If mnNumRecords = 0 Then Return 0

        nDaysToExpiration = dExpirationDate.Subtract(dOnDate).TotalDays

        If (nDaysToExpiration <= 0) Then
            Return 0
        End If

        SyncLock moHistoryLock
            nIndex = Array.BinarySearch(Me.matHistory, dOnDate)
            If nIndex < 0 Then
                nIndex = (Not nIndex) - 1
                If nIndex < 0 Then
                    ImpliedVolatility = 0 ' No data, so can't calculate value.
                    Exit Function
                End If
            End If

            Return ImpliedVolatility(bCall, fStrikePrice, nDaysToExpiration, fStockPrice, matHistory(nIndex))
        End SyncLock
    End Function

    ''' <summary>
    ''' Both dates are truncated to midnight first, so the day count is whole. The value uses the
    ''' record's IV and interest rate and is rounded to 4 decimals. A zero IV or a failed
    ''' calculation yields 0.
    ''' </summary>
    Public Function OptionPrice(ByVal dOnDate As Date, ByVal bCall As Boolean, ByVal fStrikePrice As Single, ByVal dExpirationDate As Date,
                                ByVal fStockPrice As Single) As Single Implements CallaRo.IOptionable.OptionPrice
        Dim nIndex As Integer, nDaysToExpiration As Integer, fImpliedVolatility As Single, fInterestRate As Single
        Dim fOptionPrice As Single


        dExpirationDate = dExpirationDate.Date
        dOnDate = dOnDate.Date

        nDaysToExpiration = dExpirationDate.Subtract(dOnDate).TotalDays

        If (nDaysToExpiration <= 0) Then
            Return 0
        End If

        SyncLock moHistoryLock
            nIndex = Array.BinarySearch(Me.matHistory, dOnDate)
            If nIndex < 0 Then
                nIndex = (Not nIndex) - 1
                If nIndex < 0 Then
                    OptionPrice = 0 ' No data, so can't calculate value.
                    Exit Function
                End If
            End If

            fImpliedVolatility = ImpliedVolatility(bCall, fStrikePrice, nDaysToExpiration, fStockPrice, matHistory(nIndex))
            fInterestRate = matHistory(nIndex).fInterestRate

            If fImpliedVolatility = 0 Then Return 0 ' No data, so can't calculate value.

            If Not CalculateOptionValue(bCall, fStockPrice, fStrikePrice, fInterestRate, fImpliedVolatility, nDaysToExpiration, fOptionPrice) Then Return 0

            Return Math.Round(fOptionPrice, 4)
        End SyncLock
    End Function
    ''' <summary>
    ''' Like OptionPrice, but it prefers the values set on this object. A non-zero underlying price
    ''' and rate replace the caller's price and the record's rate, and a stored call or put
    ''' parameter set with non-zero VolSum is priced in Double.
    ''' </summary>
    Public Function OptionPriceEx(ByVal dOnDate As Date, ByVal bCall As Boolean, ByVal fStrikePrice As Single, ByVal dExpirationDate As Date,
                                  ByVal fStockPrice As Single) As Single Implements CallaRo.IOptionable.OptionPriceEx
        Dim nIndex As Integer, nDaysToExpiration As Integer, fImpliedVolatility As Single, dblIVRaw As Double
        Dim fInterestRate As Single, dblVal As Double, tParams As TypeIVParamsDouble, fOptionPrice As Single


        dExpirationDate = dExpirationDate.Date
        dOnDate = dOnDate.Date

        nDaysToExpiration = dExpirationDate.Subtract(dOnDate).TotalDays

        If (nDaysToExpiration <= 0) Then
            Return 0
        End If

        SyncLock moHistoryLock
            ' Comparing a Single with Nothing compares it with 0, so both values have to be
            ' non-zero to be used.
            If mfUnderlyingPrice <> Nothing AndAlso mfInterestRate <> Nothing Then
                fStockPrice = mfUnderlyingPrice
                fInterestRate = mfInterestRate
            Else
                nIndex = Array.BinarySearch(Me.matHistory, dOnDate)
                If nIndex < 0 Then
                    nIndex = (Not nIndex) - 1
                    If nIndex < 0 Then
                        OptionPriceEx = 0 ' No data, so can't calculate value.
                        Exit Function
                    End If
                End If
                fInterestRate = matHistory(nIndex).fInterestRate
            End If

            Dim blnUseCallput As Boolean = False
            If bCall Then
                If mtCallParams.VolSum <> Nothing Then
                    tParams = mtCallParams
                    blnUseCallput = True
                End If
            Else
                If mtPutParams.VolSum <> Nothing Then
                    tParams = mtPutParams
                    blnUseCallput = True
                End If
            End If

            If blnUseCallput Then 'update call put VSTD etc

                ' fStockPrice may already have been replaced by the stored underlying price above.
                dblIVRaw = ImpliedVolatilityDouble(bCall, fStrikePrice, nDaysToExpiration, fStockPrice, tParams)
                If dblIVRaw = Nothing Then
                    Return 0
                End If

                If CalculateOptionValueDouble(bCall, fStockPrice, fStrikePrice, fInterestRate, dblIVRaw, nDaysToExpiration, dblVal) Then
                    Return Math.Round(dblVal, 4)
                Else
                    Return 0
                End If

            End If

            ' The record is searched again because the first branch may have skipped the lookup.
            ' fInterestRate keeps the stored rate when that branch was taken.
            nIndex = Array.BinarySearch(Me.matHistory, dOnDate)
            If nIndex < 0 Then nIndex = (Not nIndex) - 1
            If nIndex < 0 Then Return 0 ' No data, so can't calculate value.
            fImpliedVolatility = ImpliedVolatility(bCall, fStrikePrice, nDaysToExpiration, fStockPrice, matHistory(nIndex))

            If fImpliedVolatility = 0 Then Return 0 ' No data, so can't calculate value.

            If CalculateOptionValue(bCall, fStockPrice, fStrikePrice, fInterestRate, fImpliedVolatility, nDaysToExpiration, fOptionPrice) Then
                Return Math.Round(fOptionPrice, 4)
            Else
                Return 0
            End If
        End SyncLock

    End Function

    ''' <summary>
    ''' Passes the chosen side's five IV coefficients and average from one history record to
    ''' PelviLix.
    ''' </summary>
    Private Function ImpliedVolatility(ByVal bCall As Boolean, ByVal fStrikePrice As Single, ByVal nNumDaysToExp As Integer, ByVal fStockPrice As Single, ByVal tRec As CallaRo.TypeOptionableHistoryRecord) As Single

        If bCall Then
            ImpliedVolatility = PelviLix.ImpliedVolatility(bCall, fStrikePrice, nNumDaysToExp, fStockPrice, tRec.tParamsCalls.IVA, tRec.tParamsCalls.IVB, tRec.tParamsCalls.IVC, tRec.tParamsCalls.IVD, tRec.tParamsCalls.IVE, tRec.tParamsCalls.IVAvg)
        Else
            ImpliedVolatility = PelviLix.ImpliedVolatility(bCall, fStrikePrice, nNumDaysToExp, fStockPrice, tRec.tParamsPuts.IVA, tRec.tParamsPuts.IVB, tRec.tParamsPuts.IVC, tRec.tParamsPuts.IVD, tRec.tParamsPuts.IVE, tRec.tParamsPuts.IVAvg)
        End If
    End Function

    Private Function ImpliedVolatilityDouble(ByVal bCall As Boolean, ByVal fStrikePrice As Double, ByVal nNumDaysToExp As Integer, ByVal fStockPrice As Double, ByVal tParams As TypeIVParamsDouble) As Double
        Return PelviLix.ImpliedVolatilityDouble(bCall, fStrikePrice, nNumDaysToExp, fStockPrice, tParams.IVA, tParams.IVB, tParams.IVC, tParams.IVD, tParams.IVE, tParams.IVAvg)
    End Function

    ''' <summary>
    ''' Gives the interest rate and implied volatility for the record on or before the date. Returns
    ''' False, leaving both ByRef values unchanged, when history is empty, the expiry is not after
    ''' the date, or the date precedes all records.
    ''' </summary>
    Private Function IOptionable_GetOptionStats(ByVal dForDate As Date, ByVal bCall As Boolean, ByVal fStrikePrice As Single, ByVal dExpirationDate As Date, ByVal fStockPrice As Single,
                                   ByRef fInterestRate As Single, ByRef fImpliedVolatility As Single) As Boolean Implements CallaRo.IOptionable.GetOptionStats
        Dim nIndex As Integer, nDaysToExpiration As Integer

        If mnNumRecords = 0 Then Return False

        dExpirationDate = dExpirationDate.Date
        dForDate = dForDate.Date

        nDaysToExpiration = dExpirationDate.Subtract(dForDate).TotalDays

        If (nDaysToExpiration <= 0) Then
            Return False
        End If

        SyncLock moHistoryLock
            nIndex = Array.BinarySearch(Me.matHistory, dForDate)
            If nIndex < 0 Then
                nIndex = (Not nIndex) - 1
                If nIndex < 0 Then
                    IOptionable_GetOptionStats = False ' No data, so can't calculate value.
                    Exit Function
                End If
            End If

            fInterestRate = matHistory(nIndex).fInterestRate
            fImpliedVolatility = ImpliedVolatility(bCall, fStrikePrice, nDaysToExpiration, fStockPrice, matHistory(nIndex))
        End SyncLock

        IOptionable_GetOptionStats = True
    End Function
    '=====historical=====
    Public Sub LoadHistChain(ByVal oHistCall As SortedList(Of Date, CallaRo.IOption()), ByVal oHistPut As SortedList(Of Date, CallaRo.IOption())) Implements CallaRo.IOptionable.LoadHistChain
        ' The historical chain is replaced, not merged: it is cleared first, then every
        ' non-Nothing option is wrapped in a new COptionContract and registered.
        Dim oCurrentChain As IOption(), oContract As IOptionContract, i As Integer

        'clear hist chain
        ClearHistChain()

        'add hist call chain to memory for optionable
        For Each oCurrentChain In oHistCall.Values
            For i = 0 To oCurrentChain.Length - 1
                If oCurrentChain(i) IsNot Nothing Then
                    oContract = New COptionContract
                    oContract.Contract = oCurrentChain(i)
                    Call AddHistContract(oContract)
                End If
            Next
        Next

        'add hist put chain to memory for optionable
        For Each oCurrentChain In oHistPut.Values
            For i = 0 To oCurrentChain.Length - 1
                If oCurrentChain(i) IsNot Nothing Then
                    oContract = New COptionContract
                    oContract.Contract = oCurrentChain(i)
                    Call AddHistContract(oContract)
                End If
            Next
        Next

    End Sub
    Public ReadOnly Property Symbol() As String
        Get
            Symbol = msSymbol
        End Get
    End Property
    Public ReadOnly Property Country() As String
        Get
            Country = msCountry
        End Get
    End Property
    Public ReadOnly Property Exchange() As String
        Get
            Exchange = msExchange
        End Get
    End Property
    Public Property MostRecentQuoteTime() As Date Implements CallaRo.IOptionable.MostRecentQuoteTime
        Get
            MostRecentQuoteTime = mdMostRecentQuoteTime
        End Get
        Set(ByVal Value As Date)
            mdMostRecentQuoteTime = Value
        End Set
    End Property
    Public Property LastUpdated() As Date Implements CallaRo.IOptionable.LastUpdated
        Get
            LastUpdated = mdUpdated
        End Get
        Set(ByVal value As Date)
            mdUpdated = value
        End Set
    End Property

    ''' <summary>
    ''' The getter and setter both go through moHistoryLock, so OptionPriceEx never sees a
    ''' half-written parameter set.
    ''' </summary>
    Public Property CallParams() As TypeIVParamsDouble
        Get
            SyncLock moHistoryLock

                CallParams = mtCallParams

            End SyncLock
        End Get
        Set(ByVal value As TypeIVParamsDouble)
            SyncLock moHistoryLock

                mtCallParams = value

            End SyncLock
        End Set
    End Property

    Public Property PutParams() As TypeIVParamsDouble
        Get
            SyncLock moHistoryLock

                PutParams = mtPutParams

            End SyncLock
        End Get
        Set(ByVal value As TypeIVParamsDouble)
            SyncLock moHistoryLock

                mtPutParams = value

            End SyncLock
        End Set
    End Property

    ''' <summary>
    ''' Setting this and InterestRate to non-zero values changes what OptionPriceEx uses as inputs.
    ''' </summary>
    Public Property UnderlyingPrice() As Single
        Get
            UnderlyingPrice = mfUnderlyingPrice
        End Get
        Set(ByVal value As Single)
            mfUnderlyingPrice = value
        End Set
    End Property

    Public Property InterestRate() As Single
        Get
            InterestRate = mfInterestRate
        End Get
        Set(ByVal value As Single)
            mfInterestRate = value
        End Set
    End Property

    ''' <summary>
    ''' Empties both live chains and drops every structure derived from them, so the next Sort and
    ''' grouping rebuild from scratch.
    ''' </summary>
    Public Sub ClearChain()
        SyncLock moCallChain
            moCallChain.Clear()
            moPutChain.Clear()
            moSortedCall = Nothing
            moSortedPut = Nothing
            moSortedCallByDate = Nothing
            moSortedPutByDate = Nothing
            mcolContracts = Nothing
            mbHasWeeklyOptions = False
        End SyncLock
    End Sub
    '=====historical=====
    Public Sub ClearHistChain() Implements CallaRo.IOptionable.ClearHistChain
        SyncLock moHistCallChain
            moHistCallChain.Clear()
            ' Empty arrays rather than Nothing. GetSortedHistChainGroupedByDate treats a length of
            ' 0 as needing SortHistorical.
            moHistSortedCall = New CallaRo.IOptionContract(-1) {}

            moHistPutChain.Clear()
            moHistSortedPut = New CallaRo.IOptionContract(-1) {}
        End SyncLock
    End Sub

    Public Sub ClearTempCache(ByVal bForce As Boolean) Implements CallaRo.IOptionable.ClearTempCache
        ' Clears only when forced or when RefCount has dropped to zero or below. The memo
        ' dictionary is emptied but kept.
        If bForce OrElse RefCount <= 0 Then

            ClearHistChain()
            SyncLock moCallChain
                If mcolContracts IsNot Nothing Then
                    mcolContracts.Clear()

                End If
            End SyncLock
        End If
    End Sub
    ''' <summary>
    ''' SortedList.Add throws on a duplicate symbol. The snapshot is not touched here, but Sort
    ''' notices the count change; the by-date caches keep their old content.
    ''' </summary>
    Public Sub AddContract(ByVal oContract As CallaRo.IOptionContract)
        SyncLock moCallChain
            mbHasWeeklyOptions = mbHasWeeklyOptions OrElse oContract.Contract.IsWeekly()
            If oContract.Contract.Call Then
                moCallChain.Add(oContract.Contract.Symbol, oContract)
            Else
                moPutChain.Add(oContract.Contract.Symbol, oContract)
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' An unknown symbol is added as given. A known one keeps its existing object, and the new
    ''' quote fields are copied into it, which requires that object to be a COptionContract.
    ''' </summary>
    Public Sub UpdateContract(ByVal oUpdatedContract As CallaRo.IOptionContract)
        SyncLock moCallChain
            mbHasWeeklyOptions = mbHasWeeklyOptions OrElse oUpdatedContract.Contract.IsWeekly()
            Dim oContract As IOptionContract
            If oUpdatedContract.Contract.Call Then
                'update call array match strike and expirationdate
                If moCallChain.TryGetValue(oUpdatedContract.Contract.Symbol, oContract) = False Then
                    moCallChain.Add(oUpdatedContract.Contract.Symbol, oUpdatedContract)
                    Return
                End If
            Else 'put array
                If moPutChain.TryGetValue(oUpdatedContract.Contract.Symbol, oContract) = False Then
                    moPutChain.Add(oUpdatedContract.Contract.Symbol, oUpdatedContract)
                    Return
                End If
            End If

            DirectCast(oContract, COptionContract).SetData(oUpdatedContract.Contract.Unit, oUpdatedContract.Bid, oUpdatedContract.Ask, oUpdatedContract.Open, oUpdatedContract.High, oUpdatedContract.Low, oUpdatedContract.Last, oUpdatedContract.PrevClose, oUpdatedContract.Volume, oUpdatedContract.PrevClose, oUpdatedContract.OpenInterest, oUpdatedContract.IV, oUpdatedContract.Delta, oUpdatedContract.Gamma, oUpdatedContract.Theta, oUpdatedContract.Vega, oUpdatedContract.Date)

        End SyncLock
    End Sub

    ''' <summary>
    ''' Rejects options that expired more than seven days before now, or before OT_Now when
    ''' goGlobals is set. It also rejects symbols that fail to parse or whose underlier differs,
    ''' ignoring case, from this object's symbol once normalized by FixUnderlyingSymbol.
    ''' </summary>
    Public Function IsValidOption(ByVal oOption As IOption) As Boolean
        Dim sUnderlyerSymbol As String

        sUnderlyerSymbol = FixUnderlyingSymbol(Me.msSymbol)

        If goGlobals Is Nothing Then ' This can be the case when debugging. In this case, just check that the expiration date of 7 days from now
            If oOption.ExpirationDate < Now.AddDays(-7) Then ' Invalid not to include the current expiration date due to weekly options. 
                Return False
            End If
        Else
            If oOption.ExpirationDate < goGlobals.OT_Now.AddDays(-7) Then Return False
        End If

        Dim blnCall As Boolean = Nothing
        Dim dblExire As Date = Nothing
        Dim dblStrike As Single = Nothing
        Dim strSymbol As String = Nothing
        Dim strUndSymbol As String = Nothing

        strSymbol = oOption.Symbol

        Dim result As Boolean = ParseOptionSymbol(strSymbol, blnCall, strUndSymbol, dblExire, dblStrike)

        If result = False Then
            Return False
        Else
            If String.Compare(sUnderlyerSymbol, strUndSymbol, True) <> 0 Then
                Return False
            End If
        End If

        Return True

    End Function
    '=====historical=====
    Public Sub AddHistContract(ByVal oContract As CallaRo.IOptionContract)
        ' The first contract stored under a symbol is kept. The incoming object still gets
        ' IsFromRealChain set to False even when it is not stored.
        SyncLock moHistCallChain
            'create new if not exist, else update

            oContract.Contract.IsFromRealChain = False

            If oContract.Contract.Call Then
                If Not moHistCallChain.ContainsKey(oContract.Contract.Symbol) Then
                    moHistCallChain.Add(oContract.Contract.Symbol, oContract)
                End If
            Else
                If Not moHistPutChain.ContainsKey(oContract.Contract.Symbol) Then
                    moHistPutChain.Add(oContract.Contract.Symbol, oContract)
                End If
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Calls are searched before puts. On a miss, the result comes from the put lookup, which
    ''' leaves oContract as Nothing.
    ''' </summary>
    Public Function TryGetContract(ByVal sSymbol As String, ByRef oContract As CallaRo.IOptionContract) As Boolean
        SyncLock moCallChain
            If moCallChain.TryGetValue(sSymbol, oContract) = False Then Return moPutChain.TryGetValue(sSymbol, oContract)
            Return True
        End SyncLock
    End Function
    Public Sub BeginAddHistory()
        ' Restarts loading with room for 101 records, discarding any previous history.
        SyncLock moHistoryLock
            Me.mnNumRecords = 0
            ReDim matHistory(100)
        End SyncLock
    End Sub

    Public Sub AddHistoryRecord(ByVal tRecord As TypeOptionableHistoryRecord)
        SyncLock moHistoryLock
            ' Grows the array by 100 slots when it is full. Example: when the 101st record
            ' arrives, the array goes from 101 to 201 slots.
            If Me.mnNumRecords >= matHistory.Length Then
                ReDim Preserve matHistory(Me.mnNumRecords + 100)
            End If

            matHistory(Me.mnNumRecords) = tRecord
            Me.mnNumRecords += 1
        End SyncLock
    End Sub

    Public Sub EndAddHistory()
        SyncLock moHistoryLock
            ' Trims the array to exactly the records that were added. Zero records give an empty
            ' array, and history is still marked as loaded.
            ReDim Preserve matHistory(Me.mnNumRecords - 1)
            mbHistoryLoaded = True
        End SyncLock
    End Sub

    ''' <summary>
    ''' Starting a chain update discards the whole live chain and its caches. EndChainUpdate does
    ''' nothing.
    ''' </summary>
    Public Sub BeginChainUpdate()
        ClearChain()
    End Sub

    Public Sub EndChainUpdate()

    End Sub

    Public ReadOnly Property HasChain() As Boolean Implements CallaRo.IOptionable.HasChain
        Get
            SyncLock moCallChain
                ' A chain counts only when both sides have at least one contract.
                HasChain = (moPutChain.Count > 0 AndAlso moCallChain.Count > 0)
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' The destination gets the same contract objects, not copies. Its clearing happens before this
    ''' object's lock is taken.
    ''' </summary>
    Public Sub CopyChainTo(ByVal oDestination As COptionable)

        oDestination.ClearChain()

        SyncLock moCallChain
            For Each oContract As IOptionContract In moCallChain.Values
                oDestination.AddContract(oContract)
            Next
            For Each oContract As IOptionContract In moPutChain.Values
                oDestination.AddContract(oContract)
            Next
            oDestination.mdMostRecentQuoteTime = mdMostRecentQuoteTime
        End SyncLock
    End Sub

    ''' <summary>
    ''' Replays this history through the destination's Begin, Add and End sequence, so the
    ''' destination ends up marked as loaded.
    ''' </summary>
    Public Sub CopyHistoryTo(ByVal oDestination As COptionable)
        Dim i As Integer
        SyncLock moHistoryLock
            oDestination.BeginAddHistory()
            For i = 0 To matHistory.Length - 1
                oDestination.AddHistoryRecord(matHistory(i))
            Next
            oDestination.EndAddHistory()
        End SyncLock

    End Sub

    ''' <summary>
    ''' Expects oChain ordered by strike. An exact strike match returns that index and sets
    ''' bAtMoney. Otherwise it finds the first call strike above the price, or the first put strike
    ''' below it. In the money returns the index before that one, out of the money returns that
    ''' index, and -1 means no crossing.
    ''' </summary>
    Private Function FindBaseContractIndex(ByVal oChain() As CallaRo.IOptionContract, ByVal bITM As Boolean, ByVal fStockPrice As Single, ByRef bAtMoney As Boolean) As Integer
        Dim nBaseIndex As Integer = -1

        bAtMoney = False
        For i As Integer = 0 To oChain.Length - 1
            Dim oContract As CallaRo.IOptionContract = oChain(i)
            ' Example: call strikes 90, 95, 100, 105 with price 97. The first strike above 97 is
            ' 100 at i = 2, so in the money gives 1 (95) and out of the money gives 2 (100).
            If oContract.Contract.StrikePrice = fStockPrice Then
                bAtMoney = True ' We are at the edge for this combination, and the In the Money boolean does not matter.
                Return i
            ElseIf bITM Then
                If oContract.Contract.Call Then
                    If (fStockPrice - oContract.Contract.StrikePrice) < 0 Then
                        nBaseIndex = i - 1
                        Exit For
                    End If
                Else 'put
                    If (fStockPrice - oContract.Contract.StrikePrice) > 0 Then
                        nBaseIndex = i - 1
                        Exit For
                    End If
                End If
            Else 'OTM
                If oContract.Contract.Call Then
                    If (fStockPrice - oContract.Contract.StrikePrice) < 0 Then
                        nBaseIndex = i
                        Exit For
                    End If
                Else 'put
                    If (fStockPrice - oContract.Contract.StrikePrice) > 0 Then
                        nBaseIndex = i
                        Exit For
                    End If
                End If
            End If
            oContract = Nothing
        Next

        Return nBaseIndex
    End Function

    ''' <summary>
    ''' Groups the contracts by their full ExpirationDate value, keeping input order inside each
    ''' group and skipping those whose date is before dCurrentDate. Returns Nothing for empty input
    ''' or when everything has expired.
    ''' </summary>
    Private Function GetSortedChainGroupedByDate(ByVal oChain() As CallaRo.IOptionContract, ByVal dCurrentDate As Date) As SortedList(Of Date, CallaRo.IOptionContract())
        Dim colHelpHolder As New SortedList(Of Date, ArrayList)
        Dim colOrderedChainsByExp As New SortedList(Of Date, CallaRo.IOptionContract())
        Dim oContract As CallaRo.IOptionContract
        Dim oContractArray As ArrayList
        Dim i As Integer

        If oChain Is Nothing OrElse oChain.Length = 0 Then Return Nothing

        For i = 0 To oChain.Length - 1
            oContract = oChain(i)
            'if already expired dont put in.
            If oContract.Contract.ExpirationDate.Date >= dCurrentDate.Date Then
                ' Expirations on the same day but with different times form separate groups,
                ' because the key is the full DateTime.
                If colHelpHolder.ContainsKey(oContract.Contract.ExpirationDate) Then
                    'if the key collection contains the current expiration key then we add it to THAT array
                    oContractArray = colHelpHolder(oContract.Contract.ExpirationDate)
                    oContractArray.Add(oChain(i))
                Else
                    'else we create a new list, set current option in it, and add that NEW list!
                    oContractArray = New ArrayList
                    oContractArray.Add(oChain(i))
                    colHelpHolder.Add(oContract.Contract.ExpirationDate, oContractArray)
                End If
                oContract = Nothing
            End If
        Next

        If colHelpHolder.Count = 0 Then Return Nothing

        '' And finally iterate through the help sortedlist to create the returning SortedList(Of Date, CallaRo.IOptionContract())
        For i = 0 To colHelpHolder.Count - 1
            Dim oCurrentChainArray() As CallaRo.IOptionContract
            'convert the current arraylist to the type we need
            oCurrentChainArray = CType(colHelpHolder.Values(i).ToArray(GetType(CallaRo.IOptionContract)), CallaRo.IOptionContract())
            colOrderedChainsByExp.Add(colHelpHolder.Keys(i), oCurrentChainArray) 'add to our returning array
        Next

        Return colOrderedChainsByExp

    End Function

    ''' <summary>
    ''' Replaces the live chains with the file's contracts, skipping any that fail to load or fail
    ''' IsValidOption. A missing or empty file leaves the chains empty, and a file with no version
    ''' or a version below 3 is deleted. Exceptions are logged and not rethrown.
    ''' </summary>
    Public Sub Load(ByVal sFile As String)
        Dim oDoc As XmlDocument = New XmlDocument, nl As XmlNodeList, nNode, oContractNode As XmlNode
        Dim oOption As COptionContract, sVersion As String

        Try
            SyncLock moCallChain
                moPutChain.Clear()
                moCallChain.Clear()
                If IO.File.Exists(sFile) = False Then Exit Sub
                oDoc.Load(sFile)
                If oDoc.InnerXml.Length = 0 Then Exit Sub

                nNode = oDoc.SelectSingleNode("/Info")

                sVersion = GetXMLValue(nNode, "@Version")
                If sVersion.Length = 0 OrElse StringToIntegerUS(sVersion) < 3 Then
                    IO.File.Delete(sFile)
                    Exit Sub
                End If

                ' msSymbol is replaced from the file before the contracts are validated against
                ' it.
                msSymbol = GetXMLValue(nNode, "@Symbol")
                mdMostRecentQuoteTime = DateStringToUS(GetXMLValue(nNode, "@MostRecentQuoteTime"))
                mdUpdated = DateStringToUS(GetXMLValue(nNode, "@LastUpdated"))

                nl = oDoc.SelectNodes("/Info/Calls/Contract")

                For Each oContractNode In nl
                    oOption = New COptionContract
                    If oOption.Load(oContractNode, msSymbol) Then
                        If IsValidOption(oOption.Contract) Then
                            mbHasWeeklyOptions = mbHasWeeklyOptions OrElse oOption.Contract.IsWeekly
                            ' Add throws on a duplicate symbol in the file, and the Catch below
                            ' then ends the load with the chains partly filled.
                            moCallChain.Add(oOption.Contract.Symbol, oOption)
                        End If
                    End If
                Next

                nl = oDoc.SelectNodes("/Info/Puts/Contract")

                For Each oContractNode In nl
                    oOption = New COptionContract
                    If oOption.Load(oContractNode, msSymbol) Then
                        If IsValidOption(oOption.Contract) Then
                            mbHasWeeklyOptions = mbHasWeeklyOptions OrElse oOption.Contract.IsWeekly
                            moPutChain.Add(oOption.Contract.Symbol, oOption)
                        End If
                    End If
                Next

            End SyncLock

        Catch ex As Exception
            LogError(ex, Err.Number, Err.Description, True)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the chain as XML to a sibling file ending in "tmp", then replaces the target with it.
    ''' Nothing is written when the target file does not exist and the chain is empty on either
    ''' side.
    ''' </summary>
    Public Sub Save(ByVal sFile As String)
        Dim xml As XmlTextWriter, sTmpFile As String
        Dim bExists As Boolean

        bExists = IO.File.Exists(sFile)
        sTmpFile = sFile & "tmp"

        If bExists OrElse HasChain Then

            If System.IO.File.Exists(sTmpFile) Then System.IO.File.Delete(sTmpFile)

            xml = New XmlTextWriter(sTmpFile, System.Text.Encoding.UTF8)

            Try
                SyncLock moCallChain
                    With xml
                        .WriteStartDocument()
                        Call XMLNewLine(xml, 0)
                        .WriteStartElement("Info")
                        .WriteAttributeString("Symbol", msSymbol)
                        .WriteAttributeString("MostRecentQuoteTime", DateFormatToUS(mdMostRecentQuoteTime))
                        .WriteAttributeString("LastUpdated", DateFormatToUS(mdUpdated))
                        ' Version 3 is the lowest value Load accepts.
                        .WriteAttributeString("Version", NumericToUS(3))

                        'put calls in file
                        XMLNewLine(xml, 1)
                        .WriteStartElement("Calls")
                        For Each oContract As IOptionContract In moCallChain.Values
                            DirectCast(oContract, COptionContract).Save(xml)
                        Next
                        XMLNewLine(xml, 1)
                        .WriteEndElement() 'Calls

                        'put puts in file
                        Call XMLNewLine(xml, 1)
                        Call XMLNewLine(xml, 1)
                        .WriteStartElement("Puts")
                        For Each oContract As IOptionContract In moPutChain.Values
                            DirectCast(oContract, COptionContract).Save(xml)
                        Next
                        Call XMLNewLine(xml, 1)
                        .WriteEndElement() 'Puts

                        XMLNewLine(xml, 0)
                        .WriteEndElement() 'Info
                        .WriteEndDocument()
                    End With
                End SyncLock

                ' The old file is removed and the writer closed before the rename, because the
                ' rename cannot overwrite an existing target or move a file that is still open.
                If System.IO.File.Exists(sFile) Then System.IO.File.Delete(sFile)
                xml.Close()
                xml = Nothing
                Rename(sTmpFile, sFile)
            Catch ex As Exception
                LogError(ex, Err.Number, Err.Description, True)
            Finally
                ' Closes the writer if an exception was thrown before the normal close.
                If xml IsNot Nothing Then xml.Close()
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Drops a leading "$" and removes every dot, so "$SPX" becomes "SPX" and "BRK.B" becomes
    ''' "BRKB".
    ''' </summary>
    Private Function FixUnderlyingSymbol(ByVal sSymbol As String) As String

        If sSymbol.StartsWith("$") Then
            FixUnderlyingSymbol = sSymbol.Substring(1)
        Else
            FixUnderlyingSymbol = sSymbol
        End If

        If FixUnderlyingSymbol.Contains(".") Then
            FixUnderlyingSymbol = FixUnderlyingSymbol.Replace(".", "")
        End If

    End Function
    ''' <summary>
    ''' Only ClearTempCache reads this count. It decides whether the temporary caches may be cleared
    ''' without force.
    ''' </summary>
    Friend RefCount As Integer

End Class
