' Stores trade orders per symbol as serialized COrderData blobs in a per-strategy table of a DAO
' results database, reloads them into an in-memory buffer and computes trade statistics from that
' buffer. A caller first attaches the database, through the constructor or SetResultsDatabase. It
' then selects the table with Initialize or InitializeDB and makes a symbol current in the symbol
' manager before saving, because SaveOrderData keys the row by that manager's SymbolIndex.
' ConvertOrders turns strategy orders into records classified as back test, forward test or
' simulation, and LoadOrders fills maoOrderData for one periodicity and compression. Each
' statistic calls a FilterOrderData overload, which clones the buffer and narrows it by symbol,
' test period or date range, direction and advisor level, while shared helpers derive cash profit,
' open quantities per step and price extremes from trade plans.
Imports System.Text.RegularExpressions
Imports CallaRo.PseudoAttributes
Imports CallaRo
Imports PelviLix
Imports PrilaVikStoreAPI


'HANDLES ALL ORDER DATA IN RESULTS DATABASE.
<ComClass("EA65796E-48BE-4783-91F3-95C61CC9F032", "2D6E6192-56BA-4E3D-A9A0-DCE8CD621C54", "7913DE47-6D1E-4F1B-834C-FA89E91286D7")>
Public Class COrders


    ''' <summary>
    ''' Name of the scratch table that GetSymbols passes to the symbol manager. Dispose drops this
    ''' table from the results database, and that includes the Dispose of the temporary instance
    ''' made by DeleteAllOrders, because it shares the same database.
    ''' </summary>
    Private Const SYMBOLS_FILTER_TABLE As String = "_SymbolsFilter"
    Private Const RESULTS_DB_EXT As String = ".otr"
    Private Const PROFILE_DB_EXT As String = ".otp"
    Private Const RESULTS_FOLDER As String = "\Results\"
    Private Const PROFILE_FOLDER As String = "\Profiles\"
    ''' <summary>
    ''' Prefix joined to the strategy name and passed through SafeTableName to form the per-strategy
    ''' orders table. An empty strategy name becomes "All Strategies" before the prefix is added.
    ''' </summary>
    Private Const TABLE_NAME_BASE As String = "Orders_"
    Public Const ANALYZED_SYMBOLS_TABLE As String = "_AnalyzedSymbols"
    Public Const SIMULATION_SYMBOLS_TABLE As String = "_SimulationSymbols"
    ''' <summary>
    ''' Block size in bytes used when streaming a serialized COrderData into the OrderData field
    ''' with AppendChunk. A 40000-byte blob goes in as pieces of 16384, 16384 and 7232 bytes.
    ''' </summary>
    Private Const CHUNK_SIZE As Integer = 16384

    ''' <summary>
    ''' Results database shared with the symbol and condition managers. It is Nothing until
    ''' SetResultsDatabase runs, and most database methods return early while it is Nothing.
    ''' </summary>
    Private moDBResults As dao.Database
    ''' <summary>
    ''' Maps symbol, country, exchange, type, periodicity and compression to the SymbolIndex key.
    ''' Its current symbol decides which row SaveOrderData writes and which row LoadOrdersForSymbol
    ''' reads, so it must be set before those calls.
    ''' </summary>
    Private moSymbolMgr As CResultSymbolMgr
    ''' <summary>
    ''' Passed to COrderData.ToBinary and FromBinary, so blobs are written and read back against the
    ''' same manager bound to this database.
    ''' </summary>
    Private moConditionMgr As CConditionManager
    ''' <summary>
    ''' Current orders table, set by InitializeDB or ChangeOrdersTable. Every load, save, delete and
    ''' cleanup that names a table reads it, and FilterDynamicScansOrdersInternal overwrites it per
    ''' strategy.
    ''' </summary>
    Private msTableName As String
    ''' <summary>
    ''' Copy of the analysis settings taken in Initialize. NumberOfYearsInTestPeriod reads its
    ''' back-test and forward-test lengths from here.
    ''' </summary>
    Private mtSettings As TypeAnalyzeSettings
    ''' <summary>
    ''' When True, FilterByBackTest returns its input unchanged, so period-based statistics then
    ''' include orders of every test period.
    ''' </summary>
    Private mbBTFilterDisabled As Boolean
    ''' <summary>
    ''' In-memory buffer holding one COrderData per symbol row. LoadOrders, LoadOrdersForSymbol,
    ''' AddOrderData or the OrderData property fill it, and every statistic works on filtered clones
    ''' of it.
    ''' </summary>
    Private maoOrderData() As COrderData
    ''' <summary>
    ''' Minimum advisor value applied by FilterOrderData when no explicit advisor level is
    ''' requested. A value of zero or less turns that default filtering off.
    ''' </summary>
    Private mnAdvisorCutoff As Integer

    ''' <summary>
    ''' Builds the instance around an open results database; the symbol and condition managers are
    ''' created from it at once.
    ''' </summary>
    Public Sub New(ByVal oDBResults As dao.Database)
        SetResultsDatabase(oDBResults)
    End Sub

    ''' <summary>
    ''' Leaves the database and both managers as Nothing. SetResultsDatabase attaches them later,
    ''' and until then the database methods that check moDBResults return early.
    ''' </summary>
    Public Sub New()
        moDBResults = Nothing
        moSymbolMgr = Nothing
        moConditionMgr = Nothing
    End Sub

    ''' <summary>
    ''' Replaces the database and creates fresh symbol and condition managers bound to it, so symbol
    ''' indexes and stored blobs refer to the same database.
    ''' </summary>
    Public Sub SetResultsDatabase(ByVal oDBResults As dao.Database)
        moDBResults = oDBResults
        moSymbolMgr = New CResultSymbolMgr(oDBResults)
        moConditionMgr = New CConditionManager(oDBResults)
    End Sub

    ''' <summary>
    ''' Releases the symbol manager, drops the symbols filter scratch table from the database and
    ''' clears the order buffer. Afterwards the database reference is Nothing, so loads and saves
    ''' return early.
    ''' </summary>
    Public Sub Dispose()
        If Not moSymbolMgr Is Nothing Then
            moSymbolMgr.Dispose()
            moSymbolMgr = Nothing
        End If
        If Not moDBResults Is Nothing Then
            DAODeleteTable(moDBResults, SYMBOLS_FILTER_TABLE)
            moDBResults = Nothing
        End If
        Erase maoOrderData
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Exposes the scratch table name so other code can refer to the same table that GetSymbols
    ''' passes to the symbol manager and Dispose drops.
    ''' </summary>
    Public Shared Function SymbolFilterTable() As String
        Return SYMBOLS_FILTER_TABLE
    End Function

    ''' <summary>
    ''' For each leg of a trade plan, takes the first plan entry's price times quantity, sums these
    ''' and returns the absolute total. For legs whose first entries are 10 x 100 and 2 x -50, the
    ''' result is |1000 - 100| = 900. An empty or Nothing plan gives 0.
    ''' </summary>
    Public Shared Function ProfitPctDivisor(ByVal aoOrderTradePlan() As COrderTradePlan) As Single
        Dim nCount As Integer
        Dim fDivisor As Single = 0.0F


        ' Grouping by leg ID yields legs in ascending ID order, with each leg's entries in their
        ' original order, so index 0 is that leg's first listed entry.
        Dim oSortedListOfOrderTradePlans As SortedList(Of Short, COrderTradePlan()) = GetOrderTradplanGroupedByLegID(aoOrderTradePlan)
        If oSortedListOfOrderTradePlans Is Nothing OrElse oSortedListOfOrderTradePlans.Count = 0 Then Return fDivisor
        For nCount = 0 To oSortedListOfOrderTradePlans.Count - 1
            aoOrderTradePlan = oSortedListOfOrderTradePlans.Values(nCount)
            fDivisor += aoOrderTradePlan(0).fPrice * aoOrderTradePlan(0).fQuantity
        Next nCount

        Return Math.Abs(fDivisor)
    End Function

    ''' <summary>
    ''' Default advisor cutoff that the FilterOrderData overloads fall back on when no explicit
    ''' advisor filter is requested.
    ''' </summary>
    Friend Property AdvisorCutoff() As Integer
        Get
            Return mnAdvisorCutoff
        End Get
        Set(ByVal Value As Integer)
            mnAdvisorCutoff = Value
        End Set
    End Property

    ''' <summary>
    ''' Stores the settings, selects or creates the strategy's orders table and makes the given
    ''' symbol current. A following SaveOrders then writes to that symbol's row.
    ''' </summary>
    Public Sub Initialize( _
     ByVal sStrategyName As String, _
     ByVal sSymbol As String, _
     ByVal sCountry As String, _
     ByVal sExchange As String, _
     ByVal nSymbolType As enuSymbolType, _
     ByVal nPeriodicity As enuPeriodicity, _
     ByVal nCompression As Short, _
     ByRef tSettings As TypeAnalyzeSettings, _
     ByVal sList As String)
        mtSettings = tSettings
        Call InitializeDB(sStrategyName, sList)
        moSymbolMgr.SetSymbolInfo(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression)
    End Sub

    ''' <summary>
    ''' Same as the other overload but keeps the symbol manager's current symbol. This suits loading
    ''' or deleting whole tables, where no single symbol is needed.
    ''' </summary>
    Public Sub Initialize( _
     ByVal sStrategyName As String, _
     ByRef tSettings As TypeAnalyzeSettings, _
     ByVal sList As String)
        mtSettings = tSettings
        Call InitializeDB(sStrategyName, sList)
    End Sub

    ''' <summary>
    ''' Picks the table named by the "Orders_" prefix plus the strategy name, or "All Strategies"
    ''' when the name is empty, after SafeTableName. It creates the table when missing and returns
    ''' False only when no database is attached.
    ''' </summary>
    Public Function InitializeDB(ByVal sStrategyName As String, ByVal sActiveList As String) As Boolean
        If moDBResults Is Nothing Then Return False
        If sStrategyName Is Nothing OrElse sStrategyName.Length = 0 Then
            sStrategyName = "All Strategies"
        End If
        msTableName = SafeTableName(TABLE_NAME_BASE & sStrategyName)
        ' TableExists scans the TableDefs collection, which can be stale after tables are created
        ' or dropped through SQL. Refreshing makes such tables visible before the check.
        moDBResults.TableDefs.Refresh()
        If Not TableExists(moDBResults, msTableName) Then
            CreateOrdersTable(msTableName)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Converts and stores in one step, with the test intervals derived from the data provider. The
    ''' row written is the symbol manager's current SymbolIndex, not one looked up from oDP.
    ''' </summary>
    Public Sub SaveOrders( _
     ByVal oDP As CNSDPBase, _
     ByVal aoOrders() As COrderStrategy, _
     ByVal tStats As TSTATS, _
     ByVal tSettings As TypeAnalyzeSettings, _
     ByVal bSaveUpToRightEdge As Boolean)
        Dim tOrderData As New COrderData()
        tOrderData = ConvertOrders(oDP, aoOrders, tStats, tSettings, bSaveUpToRightEdge)
        Call SaveOrderData(tOrderData)
    End Sub

    ''' <summary>
    ''' The explicit symbol fields only go into the blob. The database row is still chosen by the
    ''' symbol manager's current symbol, so SetSymbolInfo or the first Initialize overload must have
    ''' been called for the same symbol.
    ''' </summary>
    Public Sub SaveOrders( _
     ByVal oDP As CNSDPBase, _
     ByVal sSymbol As String, _
     ByVal sCountry As String, _
     ByVal sExchange As String, _
     ByVal nSymbolType As enuSymbolType, _
     ByVal oProfitData As IProfitData, _
     ByVal nBTBegin As Integer, _
     ByVal nBTLen As Integer, _
     ByVal nFTBegin As Integer, _
     ByVal nFTLen As Integer, _
     ByVal aoOrders() As COrderStrategy, _
     ByVal tStats As TSTATS, _
     ByVal tSettings As TypeAnalyzeSettings, _
     ByVal bSaveUpToRightEdge As Boolean)
        Dim tOrderData As New COrderData()
        ' psuedo look-ahead bias
        tOrderData = ConvertOrders(oDP, sSymbol, sCountry, sExchange, nSymbolType, oProfitData, nBTBegin, nBTLen, nFTBegin, nFTLen, aoOrders, tStats, tSettings, bSaveUpToRightEdge)

        Call SaveOrderData(tOrderData)
    End Sub

    ''' <summary>
    ''' Asks CStrategyBlockUtils for the back-test and forward-test starts and lengths from the data
    ''' provider and settings. It then forwards to the full overload with the provider's own symbol
    ''' identity and profit data.
    ''' </summary>
    Public Function ConvertOrders( _
     ByVal oDP As CNSDPBase, _
     ByVal aoOrders() As COrderStrategy, _
     ByVal tStats As TSTATS, _
     ByVal tSettings As TypeAnalyzeSettings, _
     ByVal bSaveUpToRightEdge As Boolean) As COrderData
        Dim nBTBegin, nFTBegin, nBTLen, nFTLen As Integer
        CStrategyBlockUtils.GetOptimizationIntervals(oDP, tSettings, nBTBegin, nBTLen, nFTBegin, nFTLen)

        ' psuedo look-ahead bias
        Return Me.ConvertOrders(oDP, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, _
                                oDP.ProfitData, nBTBegin, nBTLen, nFTBegin, nFTLen, aoOrders, tStats, _
                                tSettings, bSaveUpToRightEdge)
    End Function
            
    ''' <summary>
    ''' Turns strategy orders into a COrderData whose records are classified as back test, forward
    ''' test or simulation. An order is kept only when it has an entry execution, has an exit
    ''' execution (unless saving up to the right edge) and has an exit record not before its entry
    ''' record. With no input orders, an empty COrderData with aoOrders still Nothing is returned,
    ''' and SaveOrderData ignores it.
    ''' </summary>
    Public Function ConvertOrders( _
                ByVal oDP As CNSDPBase, _
                ByVal sSymbol As String, _
                ByVal sCountry As String, _
                ByVal sExchange As String, _
                ByVal nSymbolType As enuSymbolType, _
                ByVal oProfitData As IProfitData, _
                ByVal nBTBegin As Integer, _
                ByVal nBTLen As Integer, _
                ByVal nFTBegin As Integer, _
                ByVal nFTLen As Integer, _
                ByVal aoOrders() As COrderStrategy, _
                ByVal tStats As TSTATS, _
                ByVal tSettings As TypeAnalyzeSettings, _
                ByVal bSaveUpToRightEdge As Boolean) As COrderData
        Dim nCount As Integer
        Dim oOrderCurrent As COrderStrategy
        Dim nValid As Integer
        Dim oOptionContract As IOptionContract = Nothing

        Dim tOrderData As New COrderData()
        ' These variables are used in case dynamic scanlists are enabled.
        ' The purpose is to filter out incoming orders for symbols which are 
        ' not there on the respective dates.
        '
        Dim dicDynamicScanSymbolsByDate As Dictionary(Of Date, HashSet(Of String)) = Nothing
        Dim setDynamicScanSymbols As HashSet(Of String) = Nothing


        Dim nSaveFTBegin As Integer = nFTBegin 'START-SIMULATION-RELATED CODE
        Dim nSaveFTLeg As Integer = nFTLen 'END-SIMULATION-RELATED CODE

        ' Validate data.
        If aoOrders IsNot Nothing AndAlso _
         aoOrders.Length > 0 Then   'Save to database.
            ' Header fields from the profit data and statistics are copied once per symbol;
            ' oProfitData is dereferenced here, so it has to be set whenever orders exist.
            tOrderData = New COrderData()

            tOrderData.sSymbol = sSymbol
            tOrderData.sCountry = sCountry
            tOrderData.sExchange = sExchange
            tOrderData.nSymbolType = nSymbolType
            tOrderData.nCurrencyIndicator = oProfitData.CurrencyIndicator
            tOrderData.dPriceFactor = oProfitData.PriceFactor
            tOrderData.nNumBarsPerYear = tStats.BarsPerYear
            tOrderData.tBTStats = tStats
            ' The stored lengths drive TotalPeriodLength later, and nBTLength also sets the
            ' back-test boundary in the checks below.
            tOrderData.nBTLength = nBTLen
            tOrderData.nFTLength = nFTLen

            ' Remove Simulation Records ("System Saver Fix").
            If bSaveUpToRightEdge = True Then nFTBegin = nBTBegin + nBTLen : nFTLen = 10000000

            ' When saving up to the right edge, the forward window now starts on the bar after the
            ' back test. Classification below measures its end with the widened nFTLen, while
            ' tOrderData.nFTLength keeps the nFTLen passed in.
            If tSettings.bDynamicScans Then dicDynamicScanSymbolsByDate = tSettings.colDynamicScansSymbols

            ' Save results to output database.
            ReDim tOrderData.aoOrders(aoOrders.Length - 1)
            ' The output array starts at the input size, and nValid counts accepted records. A
            ' rejected order leaves its slot to be overwritten by the next accepted one.
            For nCount = 0 To aoOrders.Length - 1
                oOrderCurrent = aoOrders(nCount)

                ' When saving up to the right edge, the last order in the input array is not
                ' stored.
                If bSaveUpToRightEdge AndAlso nCount = aoOrders.Length - 1 Then Continue For

                ' If we run Dynamic Scans, we have no trades for that scan for any other
                ' strategy than WizardAdvisor - whose record states the signals.
                ' For all other strategies, we do not have trades for Dynamic Scans, because
                ' in the analysis, we only run WizardAdvisor. Therefore, we only process entries
                ' for the symbols and dates for which WIZARDADVISOR produced a buy signal.
                '
                If tSettings.bDynamicScans Then
                    ' Signal entry dates are matched by calendar day. Orders are dropped when
                    ' their day has no symbol set, or when that day's set lacks this symbol.
                    If Not dicDynamicScanSymbolsByDate.TryGetValue(oOrderCurrent.dSigEntryDate.Date, setDynamicScanSymbols) Then
                        ' the WIZARDADVISOR signal date does not exist in the DynamicScanSymbols list
                        ' this should NOT happen
                        Continue For
                    Else
                        If Not setDynamicScanSymbols.Contains(sSymbol) Then
                            Continue For
                        End If
                    End If
                End If

                ' The slot is created before the checks. If the order is then rejected, nValid
                ' does not advance, and the same slot is reused.
                tOrderData.aoOrders(nValid) = New COrderRecord()

                ' A zero entry execution means the order never entered. A zero exit execution is
                ' accepted only when saving up to the right edge, where trades still open are
                ' kept.
                If oOrderCurrent.nEntryExecution <> 0 AndAlso (bSaveUpToRightEdge OrElse Not oOrderCurrent.nExitExecution = 0) Then

                    ' Is this order not closed yet?
                    If oOrderCurrent.nExitRec >= oOrderCurrent.nEntryRec Then
                        If PelviLix.modUtilityMain.goGlobals.AutoTesting Then
                            ' During automated testing, orders that straddle the last back-test
                            ' bar are dropped. With nBTBegin 100 and a length of 500, the last bar
                            ' is 599, so an order entering at 590 and exiting at 610 is skipped.
                            If oOrderCurrent.nEntryRec <= nBTBegin + tOrderData.nBTLength - 1 AndAlso oOrderCurrent.nExitRec >= nBTBegin + tOrderData.nBTLength - 1 Then
                                Continue For
                            End If
                        End If

                        ' Define test period.
                        If oOrderCurrent.nEntryRec >= nBTBegin AndAlso oOrderCurrent.nEntryRec <= nBTBegin + tOrderData.nBTLength - 1 Then
                            ' With nBTBegin 100, length 500, nFTBegin 600 and nFTLen 200, entry
                            ' 350 is BACKTEST, entry 650 is FORWARDTEST, and entry 850 falls in
                            ' neither window, so it becomes SIMULATION. When saving up to the
                            ' right edge, the forward window spans 10000000 bars, so later entries
                            ' count as forward test.
                            tOrderData.aoOrders(nValid).nTestPeriod = enuTestPeriod.BACKTEST
                        ElseIf oOrderCurrent.nEntryRec >= nFTBegin And oOrderCurrent.nEntryRec <= nFTBegin + nFTLen - 1 Then
                            tOrderData.aoOrders(nValid).nTestPeriod = enuTestPeriod.FORWARDTEST
                        Else
                            tOrderData.aoOrders(nValid).nTestPeriod = enuTestPeriod.SIMULATION
                        End If

                        ' Optimal Alpha is calculated using the high of the highest SidewaysVotes and the low of 
                        ' lowest SidewaysVotes.  If the CNSDPBase object is passed, access this data from
                        ' the high and low buffers in order to improve performance.
                        ' In the options case the options' prices must be used rather than those of the underlying.
                        If Not oDP Is Nothing Then
                            ' With a data provider, the extremes and all four dates come from the
                            ' provider's buffers at the order's record indexes. Those indexes must
                            ' therefore be valid for oDP.
                            tOrderData.aoOrders(nValid).fHighestHigh = HighestHigh(oOrderCurrent, oDP)
                            tOrderData.aoOrders(nValid).fLowestLow = LowestLow(oOrderCurrent, oDP)
                            tOrderData.aoOrders(nValid).dEntryDate = oDP.Date(oOrderCurrent.nEntryRec)
                            tOrderData.aoOrders(nValid).dSigEntryDate = oDP.Date(oOrderCurrent.nSigEntryRec)
                            tOrderData.aoOrders(nValid).dExitDate = oDP.Date(oOrderCurrent.nExitRec)
                            tOrderData.aoOrders(nValid).dSigExitDate = oDP.Date(oOrderCurrent.nSigExitRec)
                        Else
                            ' Without a provider, the order's own stored extremes are used. Entry
                            ' and exit dates come from the first and last trade plan entries when
                            ' a plan exists, and from the order's own dates otherwise.
                            tOrderData.aoOrders(nValid).fHighestHigh = oOrderCurrent.fHighestHigh
                            tOrderData.aoOrders(nValid).fLowestLow = oOrderCurrent.fLowestLow
                            'Flow to populate new Entry and Exit date
                            If oOrderCurrent.aoOrderTradePlan Is Nothing OrElse oOrderCurrent.aoOrderTradePlan.Length = 0 Then
                                tOrderData.aoOrders(nValid).dEntryDate = oOrderCurrent.dEntryDate
                                tOrderData.aoOrders(nValid).dExitDate = oOrderCurrent.dExitDate
                            Else
                                tOrderData.aoOrders(nValid).dEntryDate = oOrderCurrent.aoOrderTradePlan(0).dDate
                                tOrderData.aoOrders(nValid).dExitDate = oOrderCurrent.aoOrderTradePlan(oOrderCurrent.aoOrderTradePlan.Length - 1).dDate
                            End If
                            tOrderData.aoOrders(nValid).dSigEntryDate = oOrderCurrent.dSigEntryDate
                            tOrderData.aoOrders(nValid).dSigExitDate = oOrderCurrent.dSigExitDate
                        End If


                        ' Margin, values, direction and advisor value are copied unchanged.
                        ' FilterByAdvisor and the WDD, Efficiency and UnrealizedGain helpers rely
                        ' on these fields later.
                        tOrderData.aoOrders(nValid).dMargin = oOrderCurrent.fMargin
                        tOrderData.aoOrders(nValid).fEntryValue = oOrderCurrent.fEntryValue
                        tOrderData.aoOrders(nValid).fExitValue = oOrderCurrent.fExitValue
                        tOrderData.aoOrders(nValid).bLong = oOrderCurrent.bLong
                        tOrderData.aoOrders(nValid).nADV = oOrderCurrent.nADV

                        If Not oOrderCurrent.aoOrderTradePlan Is Nothing Then
                            ' The trade plan array is rebuilt entry by entry. Its length is
                            ' recorded in nNumOrderTradePlan alongside it.
                            ReDim tOrderData.aoOrders(nValid).aoOrderTradePlan(oOrderCurrent.aoOrderTradePlan.Length - 1)
                            tOrderData.aoOrders(nValid).nNumOrderTradePlan = oOrderCurrent.aoOrderTradePlan.Length
                            For nIndex As Integer = 0 To oOrderCurrent.aoOrderTradePlan.Length - 1
                                tOrderData.aoOrders(nValid).aoOrderTradePlan(nIndex) = oOrderCurrent.aoOrderTradePlan(nIndex)
                            Next nIndex
                        End If

                        tOrderData.aoOrders(nValid).sSource = oOrderCurrent.sSource

                        ' Only orders that reach this point count toward the final array size.
                        nValid += 1
                    End If
                End If
            Next nCount

            ' Create regarding, if we processed Dynamic Scans, fewer than were analyzed.
            If tOrderData.aoOrders.Length <> nValid Then ReDim Preserve tOrderData.aoOrders(nValid - 1)
        End If

        ' The array has been trimmed to nValid just above. When every order was rejected, aoOrders
        ' is a zero-length array rather than Nothing.
        Return tOrderData
    End Function

    ''' <summary>
    ''' Loads every row of the current table whose symbol entry matches the periodicity and
    ''' compression. Each blob is deserialized into maoOrderData in recordset order, replacing the
    ''' previous buffer.
    ''' </summary>
    Public Sub LoadOrders(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
        Dim oRS As dao.Recordset
        Dim nRS As Integer
        Dim sSymbolTable As String
        Dim sSQL As String


        If moDBResults Is Nothing Then Exit Sub

        ' Init buffer.
        Erase maoOrderData

        ' Load all orders for this strategy.

        sSymbolTable = "[" & SQLFixup(moSymbolMgr.TableName) & "]"

        ' The subquery picks SymbolIndex values from the symbol manager's table for this
        ' periodicity and compression. The outer query returns the OrderData blobs stored under
        ' those keys.
        sSQL = "Select [" & msTableName & "].[OrderData] " _
         & "From [" & msTableName & "] " _
         & "Where [" & msTableName & "].[SymbolIndex] In (" _
         & "Select " & sSymbolTable & ".[SymbolIndex] " _
         & "From " & sSymbolTable & " " _
         & "Where " & sSymbolTable & ".[Periodicity] = " & CInt(nPeriodicity) _
         & " AND " & sSymbolTable & ".[Compression] = " & nCompression & ")"

        oRS = moDBResults.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)
        Try
            If Not oRS.EOF Then
                ' A DAO dynaset reports RecordCount only for rows already visited. Moving to the
                ' last row and back makes the count exact before the buffer is sized.
                oRS.MoveLast()
                oRS.MoveFirst()
            End If
            ' An empty recordset gives RecordCount 0 and so a zero-length buffer. Callers
            ' therefore see an empty array here, not Nothing.
            ReDim maoOrderData(oRS.RecordCount - 1)
            Do Until oRS.EOF
                ' If more rows arrive than were counted, the buffer grows by 1000 slots. The trim
                ' after the loop removes any unused slots.
                If nRS >= maoOrderData.Length Then ReDim Preserve maoOrderData(nRS + 1000)
                maoOrderData(nRS) = GetOrderData(oRS.Fields("OrderData"))
                nRS += 1
                oRS.MoveNext()
            Loop

            If maoOrderData.Length <> nRS Then ReDim Preserve maoOrderData(nRS - 1)
        Finally
            ' The recordset is closed even when deserializing a blob throws.
            oRS.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Makes the given symbol current in the symbol manager and loads its row. SymbolIndex is the
    ''' table's primary key, so at most one blob exists; with no matching row, maoOrderData stays
    ''' Nothing after the Erase.
    ''' </summary>
    Public Sub LoadOrdersForSymbol(ByVal sSymbol As String, ByVal sCountry As String, _
     ByVal sExchange As String, _
     ByVal nSymbolType As enuSymbolType, _
     ByVal nPeriodicity As enuPeriodicity, _
     ByVal nCompression As Short)
        Dim oRS As dao.Recordset
        Dim sSQL As String


        If moDBResults Is Nothing Then Exit Sub

        ' Init buffer.
        Erase maoOrderData

        ' Load orders for this strategy.
        Call moSymbolMgr.SetSymbolInfo(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression)

        sSQL = "Select [OrderData] " _
         & "From [" & msTableName & "] " _
         & "Where [SymbolIndex] = " & moSymbolMgr.SymbolIndex

        oRS = moDBResults.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)
        Try
            If Not oRS.EOF Then
                ReDim maoOrderData(0)
                maoOrderData(0) = GetOrderData(oRS.Fields("OrderData"))
            End If
        Finally
            oRS.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Appends one COrderData to the buffer, growing it by one slot per call. A Nothing buffer
    ''' becomes a single-element array.
    ''' </summary>
    Public Sub AddOrderData(ByVal tOrderData As COrderData)
        If maoOrderData Is Nothing OrElse maoOrderData.Length < 0 Then
            ReDim maoOrderData(0)
        Else
            ' VB array bounds are inclusive, so ReDim Preserve to the old length adds exactly one
            ' slot at the end.
            ReDim Preserve maoOrderData(maoOrderData.Length)
        End If

        ' Add data.
        maoOrderData(maoOrderData.Length - 1) = tOrderData
    End Sub

    ''' <summary>
    ''' Works through a separate instance on the same database, so this instance's current table and
    ''' buffer stay as they are. Disposing the helper also drops the shared symbols filter table.
    ''' </summary>
    Public Sub DeleteAllOrders(ByVal sProfileName As String, ByVal sStrategyName As String)
        Dim oOrders As New COrders(moDBResults)
        oOrders.Initialize(sStrategyName, New TypeAnalyzeSettings, String.Empty)
        Call oOrders.DeleteAllOrders()
        oOrders.Dispose()
    End Sub

    ''' <summary>
    ''' Drops the current strategy table entirely. Nothing happens when no table is chosen or no
    ''' database is attached.
    ''' </summary>
    Public Sub DeleteAllOrders()
        If msTableName Is Nothing OrElse msTableName.Length = 0 Then Exit Sub
        If moDBResults Is Nothing Then Exit Sub
        moDBResults.TableDefs.Refresh()
        If TableExists(moDBResults, msTableName) Then
            moDBResults.Execute("DROP TABLE [" & msTableName & "]")
        End If
    End Sub

    ''' <summary>
    ''' Deletes rows of the current table whose symbol entry has this symbol, country and type,
    ''' joining the two tables on SymbolIndex. Every periodicity, compression and exchange of that
    ''' symbol is removed.
    ''' </summary>
    Public Sub DeleteSymbolOrders(ByVal sSymbol As String, ByVal sCountry As String, _
     ByVal nSymbolType As enuSymbolType)
        Dim sSQL As String
        Dim sSymbolTable As String


        If msTableName Is Nothing OrElse msTableName.Length = 0 Then Exit Sub
        If moDBResults Is Nothing Then Exit Sub

        sSymbolTable = "[" & SQLFixup(moSymbolMgr.TableName) & "]"
        sSQL = "Delete [" & SQLFixup(msTableName) & "].* " _
         & "From [" & SQLFixup(msTableName) & "] " _
         & "Inner Join " & sSymbolTable _
         & " On [" & SQLFixup(msTableName) & "].[SymbolIndex] = " & sSymbolTable & ".[SymbolIndex] " _
         & "Where " & sSymbolTable & ".[Symbol] = '" & SQLFixup(sSymbol) & "' " _
         & "AND       " & sSymbolTable & ".[Country] = '" & SQLFixup(sCountry) & "' " _
         & "AND       " & sSymbolTable & ".[SymbolType] = " & CInt(nSymbolType)
        moDBResults.Execute(sSQL)
    End Sub

    ''' <summary>
    ''' Forwards to the symbol manager and does nothing when none exists.
    ''' </summary>
    Public Sub DeleteSymbolsNotInFL(ByVal sProfileDBPath As String)
        If moSymbolMgr Is Nothing Then Exit Sub
        moSymbolMgr.DeleteSymbolsNotInFL(sProfileDBPath)
    End Sub

    ''' <summary>
    ''' Forwards the filter-based symbol cleanup to the symbol manager and does nothing when none
    ''' exists.
    ''' </summary>
    Public Sub DeleteSymbolsByFilter(ByVal sProfilePath As String, ByVal sOmniDataDBPath As String, ByVal sKeepFilter As String, ByVal bStaticList As Boolean)
        If moSymbolMgr Is Nothing Then Exit Sub
        moSymbolMgr.DeleteSymbolsByFilter(sProfilePath, sOmniDataDBPath, sKeepFilter, bStaticList)
    End Sub

    ''' <summary>
    ''' Deletes orphaned rows, meaning rows whose SymbolIndex has no entry in the symbol table,
    ''' found by a left join with a NULL match. An empty name means the current table, and a missing
    ''' table ends the call.
    ''' </summary>
    Public Sub CleanupTable(ByVal sTableName As String)
        ' Validate.
        If sTableName.Length = 0 Then sTableName = msTableName
        If Not DAOTableExists(moDBResults, sTableName) Then Exit Sub

        ' Remove orphaned data.
        Dim sSQL As String
        Dim sSymbolTable As String

        sSymbolTable = "[" & SQLFixup(moSymbolMgr.TableName) & "]"
        sSQL = "DELETE [" & SQLFixup(sTableName) & "].* " & _
         "FROM [" & SQLFixup(sTableName) & "] " & _
         "LEFT JOIN " & sSymbolTable & " " & _
         "ON [" & sTableName & "].[SymbolIndex]=" & _
         sSymbolTable & ".[SymbolIndex] " & _
         "WHERE " & sSymbolTable & ".[SymbolIndex] IS NULL"
        moDBResults.Execute(sSQL)
    End Sub


    'Dump orders from desired strategy to CSV file over a specified period of time
    Public Sub DumpTrades( _
                ByVal sStrategy As String, _
                ByVal nPeriodicity As enuPeriodicity, _
                ByVal nCompression As Short, _
                ByVal dStartDate As Date, _
                ByVal dEndDate As Date, _
                ByVal sFile As String, _
                ByVal sList As String)
        ' Appends to a CSV file the chosen strategy's orders whose entry dates fall from
        ' dStartDate to dEndDate inclusive. The instance is re-pointed at that strategy's table
        ' and its buffer replaced by a full load. The header row is written only when the file did
        ' not exist yet, and the last column holds nADV. An empty strategy name does nothing.
        Dim nCount As Integer
        Dim swDump As System.IO.StreamWriter
        Dim sLine As String
        Dim bWriteHeaders As Boolean
        Dim tOrderData As COrderData

        'Need to pass the strategy and the periodicty to initialize orders which in-turn will initialize database
        If sStrategy.Length > 0 Then
            Initialize(sStrategy, New TypeAnalyzeSettings, sList)
            'Load orders for the entire database
            LoadOrders(nPeriodicity, nCompression)

            ' Validate.
            If maoOrderData IsNot Nothing AndAlso maoOrderData.Length > 0 Then
                bWriteHeaders = Not FileExists(sFile)
                ' Append mode with ReadWrite sharing lets repeated dumps add to the same file
                ' while other readers have it open. AutoFlush writes each line as it is produced.
                swDump = New System.IO.StreamWriter(New System.IO.FileStream(sFile, IO.FileMode.Append, IO.FileAccess.Write, IO.FileShare.ReadWrite))
                swDump.AutoFlush = True
                If bWriteHeaders Then swDump.WriteLine("Symbol, Entry Date, Exit Date, Entry Price, Exit Price, Score")

                ' Write out each symbol's orders one at a time.
                For Each tOrderData In maoOrderData
                    ' Check if symbol has orders.
                    If Not tOrderData.aoOrders Is Nothing Then
                        With tOrderData
                            For nCount = 0 To .aoOrders.Length - 1
                                If .aoOrders(nCount).dEntryDate >= dStartDate AndAlso _
                                        .aoOrders(nCount).dEntryDate <= dEndDate Then

                                    'Prepare line to write to file
                                    sLine = .sSymbol & ", " & .aoOrders(nCount).dEntryDate & ", " & .aoOrders(nCount).dExitDate & ", " & _
                                                    .aoOrders(nCount).EntryValue & ", " & .aoOrders(nCount).ExitValue & ", " & _
                                                    .aoOrders(nCount).nADV

                                    'Write line to CSV file
                                    swDump.WriteLine(sLine)
                                End If
                            Next nCount
                        End With
                    End If
                Next tOrderData
                swDump.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same table selection as InitializeDB but without a return value: default name, refresh, then
    ''' create if missing.
    ''' </summary>
    Public Sub ChangeOrdersTable(ByVal sStrategyName As String)
        If moDBResults Is Nothing Then Exit Sub
        If sStrategyName Is Nothing OrElse sStrategyName.Length = 0 Then
            sStrategyName = "All Strategies"
        End If
        msTableName = SafeTableName(TABLE_NAME_BASE & sStrategyName)
        moDBResults.TableDefs.Refresh()
        If Not TableExists(moDBResults, msTableName) Then
            CreateOrdersTable(msTableName)
        End If
    End Sub

    ''' <summary>
    ''' Returns filtered clones of the buffer, so the filters, which rewrite aoOrders arrays in
    ''' place, act on the clones. Filters run in the order symbol, test period, direction, then
    ''' advisor, and an explicit advisor level takes precedence over the instance cutoff. An empty
    ''' or Nothing buffer returns Nothing.
    ''' </summary>
    Public Function FilterOrderData(ByVal sSymbol As String, _
     ByVal nTestPeriod As enuTestPeriod, _
     ByVal nOrderType As enuTradeTypes, _
     ByVal bAdvisorFilter As Boolean, _
     ByVal nAdvisorLevel As Integer) As COrderData()
        Dim aoOrderDataBuffer() As COrderData
        Dim nCount As Integer


        ' Validate.
        If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then Return Nothing

        ' Remove references to original data.
        ReDim aoOrderDataBuffer(maoOrderData.Length - 1)
        For nCount = 0 To maoOrderData.Length - 1
            aoOrderDataBuffer(nCount) = maoOrderData(nCount).Clone()
        Next nCount

        ' Filter data.
        aoOrderDataBuffer = FilterBySymbol(sSymbol, aoOrderDataBuffer)
        ' FilterBySymbol removes whole entries, while the later filters only shorten each entry's
        ' orders. An entry with no orders left therefore still appears in the result.
        aoOrderDataBuffer = FilterByBackTest(nTestPeriod, aoOrderDataBuffer)
        aoOrderDataBuffer = FilterByOrderType(nOrderType, aoOrderDataBuffer)
        If bAdvisorFilter Then
            aoOrderDataBuffer = FilterByAdvisor(nAdvisorLevel, aoOrderDataBuffer)
        ElseIf mnAdvisorCutoff > 0 Then
            aoOrderDataBuffer = FilterByAdvisor(mnAdvisorCutoff, aoOrderDataBuffer)
        End If

        ' Return value.
        Return aoOrderDataBuffer
    End Function

    ''' <summary>
    ''' Date-range variant, where FilterByDateRange replaces the test-period filter. bSimulation
    ''' limits matching to entry dates and excludes single-element trade plans.
    ''' </summary>
    Public Function FilterOrderData(ByVal sSymbol As String, _
     ByVal dMinDate As Date, _
     ByVal dMaxDate As Date, _
     ByVal nOrderType As enuTradeTypes, _
     ByVal bAdvisorFilter As Boolean, _
     ByVal nAdvisorLevel As Integer, _
     ByVal bSimulation As Boolean) As COrderData()
        Dim aoOrderDataBuffer() As COrderData
        Dim nCount As Integer


        ' Validate.
        If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then Return Nothing

        ' Remove references to original data.
        ReDim aoOrderDataBuffer(maoOrderData.Length - 1)
        For nCount = 0 To maoOrderData.Length - 1
            aoOrderDataBuffer(nCount) = maoOrderData(nCount).Clone()
        Next nCount

        ' Filter data.
        aoOrderDataBuffer = FilterBySymbol(sSymbol, aoOrderDataBuffer)
        aoOrderDataBuffer = FilterByDateRange(dMinDate, dMaxDate, bSimulation, aoOrderDataBuffer)
        aoOrderDataBuffer = FilterByOrderType(nOrderType, aoOrderDataBuffer)
        If bAdvisorFilter Then
            aoOrderDataBuffer = FilterByAdvisor(nAdvisorLevel, aoOrderDataBuffer)
        ElseIf mnAdvisorCutoff > 0 Then
            aoOrderDataBuffer = FilterByAdvisor(mnAdvisorCutoff, aoOrderDataBuffer)
        End If

        ' Return value.
        Return aoOrderDataBuffer
    End Function

    ' Begin Life of Strategy UniqueFunctions
    Public Function FilterOrderData(ByVal dMinDate As Date, _
     ByVal dMaxDate As Date, _
     ByVal nOrderType As enuTradeTypes, _
     ByVal bSimulation As Boolean) As COrderData()
        ' Covers all symbols, filtering by date range and direction only. The advisor filter
        ' applies only through the instance cutoff.
        Dim aoOrderDataBuffer() As COrderData
        Dim nCount As Integer


        ' Validate.
        If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then Return Nothing

        ' Remove references to original data.
        ReDim aoOrderDataBuffer(maoOrderData.Length - 1)
        For nCount = 0 To maoOrderData.Length - 1
            aoOrderDataBuffer(nCount) = maoOrderData(nCount).Clone()
        Next nCount

        ' Filter data.
        aoOrderDataBuffer = FilterByDateRange(dMinDate, dMaxDate, bSimulation, aoOrderDataBuffer)
        aoOrderDataBuffer = FilterByOrderType(nOrderType, aoOrderDataBuffer)
        If mnAdvisorCutoff > 0 Then
            aoOrderDataBuffer = FilterByAdvisor(mnAdvisorCutoff, aoOrderDataBuffer)
        End If

        ' Return value.
        Return aoOrderDataBuffer
    End Function
    ' End Life of Strategy UniqueFunctions

    Public Property BTFilterDisabled() As Boolean
        Get
            Return mbBTFilterDisabled
        End Get
        Set(ByVal Value As Boolean)
            mbBTFilterDisabled = Value
        End Set
    End Property

    ''' <summary>
    ''' Exposes the buffer array itself. Callers that change its entries change what later
    ''' statistics see.
    ''' </summary>
    Public Property OrderData() As COrderData()
        Get
            Return maoOrderData
        End Get
        Set(ByVal Value As COrderData())
            maoOrderData = Value
        End Set
    End Property

    'Formats the strategy list filter to include all symbols but the formatting string.
    Public Function FormatListFilter(ByVal sFilter As String) As String
        ' If the filter contains {p}, remove it.
        If sFilter.IndexOf("{p}", 0, StringComparison.CurrentCultureIgnoreCase) >= 0 Then
            ' The check ignores case but Replace does not, so the whole filter is lower-cased
            ' first to catch any spelling of the token. As a result, a filter holding the token
            ' comes back entirely in lower case.
            sFilter = sFilter.ToLower.Replace("{p}", "")
        End If

        Return sFilter
    End Function

    ''' <summary>
    ''' Builds the SQL filter for the list being analyzed. It returns "" without a profile, when
    ''' OmniScan is off, or when the list filter is invalid. For the primary list "1", it ORs the
    ''' analyzed static lists, scan lists and open positions, and wraps a non-empty result in
    ''' parentheses: static A, scan B and positions C give "(A OR (B) OR (C))". bStaticList reports
    ''' whether scan lists contributed.
    ''' </summary>
    Public Function GetProfileFilter(ByVal dbProfile As dao.Database, ByVal oProfileIni As INSINI, ByVal nWhatList As enuScanList, ByVal bOmniScan As Boolean, ByRef sListID As String, ByRef bStaticList As Boolean, ByRef iOmniScan As IOmniScans) As String
        ' Retrieve list filter.
        Dim sFilter As String
        Dim bProfileFilterValid As Boolean

        sFilter = ""
        If goProfile Is Nothing Then
            Return sFilter
        End If

        ' If we are analyzing symbols from the Scan Lists, get the filter for the correct Scan List.
        If Not bOmniScan Then
            Return sFilter
        End If

        ' The primary list maps to ID "1". Active lists read their ID from the profile ini,
        ' defaulting to "0". OmniScans leave the caller's sListID as it was.
        Select Case nWhatList
            Case enuScanList.SCAN_PRIMARY_LIST
                sListID = "1"
            Case enuScanList.SCAN_LAST_ACTIVE_LIST, enuScanList.SCAN_ACTIVE_LIST
                sListID = oProfileIni.LoadString("OmniScans", "ActiveList", "0")
            Case enuScanList.SCAN_OMNI_SCANS
        End Select


        ' Retrieve requested list(s) filter.
        If nWhatList = enuScanList.SCAN_OMNI_SCANS Then
            bStaticList = True
            sFilter = "" ' there's no general OmniScans filter
        Else
            ' For lists other than OmniScans, the filter and the static flag come from the
            ' OmniScans object, using the ID chosen above.
            sFilter = iOmniScan.GetListFilter(sListID, True, bStaticList, bProfileFilterValid)
            ' If filter is invalid, ignore requested list(s) and return empty list.
            If Not bProfileFilterValid Then Return ""

            If sListID = "1" Then
                ' If the primary trade list is explicitly requested and OmniScans are on,
                ' add together the Scan Lists and the static lists that have been analyzed 
                Dim sFilterScan As String
                Dim sFilterPositions As String
                ' For the primary list, the filter from GetListFilter is replaced by the union
                ' built here.
                sFilter = iOmniScan.GetStaticListsAnalyzedSQL(dbProfile)
                sFilterScan = iOmniScan.GetScanListsAnalyzedSQL(dbProfile)
                If Len(sFilterScan) > 0 Then
                    sFilter = sFilter & " OR (" & sFilterScan & ")"
                    ' Any analyzed scan list makes the combined list dynamic. Without one, the
                    ' list is reported as static.
                    bStaticList = False
                Else
                    ' If there are NO scan lists to be analyzed, then treat the profile list as static
                    bStaticList = True
                End If
                ' Add open positions
                sFilterPositions = iOmniScan.GetPositionsAnalyzedSQL()
                If Len(sFilterPositions) > 0 Then
                    sFilter = sFilter & " OR (" & sFilterPositions & ")"
                End If


            End If
        End If

        If sFilter <> "" Then
            sFilter = "(" & sFilter & ")"
        End If

        ' Return value.
        Return sFilter
    End Function

    ''' <summary>
    ''' Re-filters the stored orders of each strategy and period against the DynamicScanSymbols rows
    ''' for one scan, covering all dates when bForceAll is set or only from dStartDate otherwise.
    ''' Each strategy-period pair gets an equal share of the progress bar, so two strategies and
    ''' three periods give 1/6 each. With no rows and bForceAll, the current table is dropped.
    ''' </summary>
    Public Sub FilterDynamicScansOrders(ByVal dbProfile As dao.Database, _
                                        ByVal sScanId As String, _
                                        ByVal dStartDate As Date, _
                                        ByVal bForceAll As Boolean, _
                                        ByRef asStrategies() As String, _
                                        ByRef aoPeriods() As CPeriod)
        goProcess.ProcessMajor = TL("Finalyzing Dynamic Scans analysis...")
        If goGlobals.gdbProfile Is Nothing OrElse goProfile Is Nothing Then
            goProcess.ProcessMajor = TL("Error: Can't finalyze Dynamic Scans analysis - profile not set.")
            Return
        End If
        Dim rsDynamicSymbols As dao.Recordset
        ' Dates go into the Jet SQL literal in US format between # signs, which is how Jet reads
        ' date literals.
        If bForceAll Then rsDynamicSymbols = dbProfile.OpenRecordset("SELECT [Date],[Symbol] FROM [DynamicScanSymbols] WHERE [List]='" & SQLFixup(sScanId) & "'") _
        Else rsDynamicSymbols = dbProfile.OpenRecordset("SELECT [Date],[Symbol] FROM [DynamicScanSymbols] WHERE [List]='" & SQLFixup(sScanId) & "' AND [Date] >=#" & DateFormatToUS(dStartDate.Date) & "#")
        Try
            If rsDynamicSymbols.EOF Then
                ' DeleteAllOrders acts on whichever table this instance selected last.
                If bForceAll Then Call DeleteAllOrders()
                goProcess.ProcessMajor = TL("Dynamic Scans analysis completed.")
                Return
            End If
            ' A daily trade period supplies the trading calendar that the internal pass uses
            ' through NextTradeDate.
            Dim oTPBackTest As INSTradePeriodPC = goTradePeriodMgr.DefaultTP(enuPeriodicity.DailykEODIntraday, 1)
            Using oProgress As New frmProgress()
                oProgress.StartPosition = FormStartPosition.CenterScreen
                oProgress.Initialize( _
                             0, _
                              100, _
                              New IntPtr(goMainWindow.Handle), _
                              TL("Finalizing dynamic scan analysis..."), _
                              True _
                            )
                oProgress.Show()

                For Each sStrategy As String In asStrategies
                    For Each tPeriod As CPeriod In aoPeriods
                        ' Exit For leaves only the inner loop. After a cancel, each remaining
                        ' strategy hits this test first and skips all its periods.
                        If oProgress.ProcessCanceled Then Exit For
                        FilterDynamicScansOrdersInternal(rsDynamicSymbols, sScanId, sStrategy, tPeriod, oTPBackTest, oProgress, (1 / (asStrategies.Length * aoPeriods.Length)))
                    Next
                Next
                goProcess.ProcessMajor = TL("Dynamic scans analysis %1.", If(oProgress.ProcessCanceled, "canceled", "completed"))
                oProgress.Close()
            End Using
        Finally
            rsDynamicSymbols.Close()
        End Try
    End Sub

    ' Counterpart of the VB6 subroutine "ProcessResults" in frmOptimization.
    ' Makes sure, the current pOrders object (= maoOrderData) only contains orders of correct entry dates.

    Private Sub FilterDynamicScansOrdersInternal(ByVal rsDynamicSymbols As dao.Recordset, _
                           ByVal sScanId As String, _
                           ByVal sStrategy As String, _
                           ByVal oPeriod As CPeriod, _
                           ByVal oTPBackTest As INSTradePeriodPC, _
                           ByVal oProgressForm As frmProgress, _
                           ByVal dProcessSlice As Double)


        ' Points the instance at this strategy's table and loads the period's orders, overwriting
        ' msTableName and maoOrderData. For each symbol, it then keeps only orders whose
        ' NextTradeDate from the entry day appears in the scan rows for that symbol. A symbol with
        ' nothing left has its row deleted; any other symbol is saved back.
        InitializeDB(sStrategy, sScanId)
        LoadOrders(oPeriod.Periodicity, oPeriod.Compression)
        ' A zero-length load means the table has no rows for this period, so there is nothing to
        ' filter.
        If maoOrderData.Length = 0 Then Return
        oProgressForm.Message = TL("Running dynamic scan analysis for %1 / %2", sScanId, oPeriod.ShortDescriptionTL)
        Dim tOrders(), tOrder As COrderRecord
        Dim nCount As Integer
        Dim dSigBTDate As DateTime
        Dim nCurrentProgress As Integer = oProgressForm.CurrentProgress
        Dim tData As COrderData
        ' Data contains all the orders per symbol in the database
        For nIndex As Integer = 0 To maoOrderData.Length - 1
            tData = maoOrderData(nIndex)
            ' There is a single order for this symbol. determine whether it should be included
            ' for this scan and date.
            ReDim tOrders(tData.aoOrders.Length - 1)
            nCount = 0
            For Each tOrder In tData.aoOrders
                ' Obtain the trade date on which the order was actually placed
                dSigBTDate = oTPBackTest.NextTradeDate(tOrder.dEntryDate.Date)

                ' Find the trading date in the list of signals in the dynamic scan list.
                ' If the date is found, add the order to the list of orders which must be returned.
                rsDynamicSymbols.MoveFirst()
                ' Each order costs one FindFirst over the recordset, with the symbol quoted
                ' through SQLFixup and the date in US format.
                rsDynamicSymbols.FindFirst(String.Format("Symbol='{0}' AND [Date]=#{1}#", SQLFixup(tData.sSymbol), DateFormatToUS(dSigBTDate.Date)))
                If Not rsDynamicSymbols.NoMatch Then
                    tOrders(nCount) = tOrder
                    nCount += 1
                End If
            Next
            ' When no order matched, ReDim Preserve to -1 leaves a zero-length array.
            ReDim Preserve tOrders(nCount - 1)
            tData.aoOrders = tOrders
            ' Setting the symbol info makes SymbolIndex point at this symbol's row before the
            ' delete or the save.
            moSymbolMgr.SetSymbolInfo(tData.sSymbol, tData.sCountry, tData.sExchange, tData.nSymbolType, oPeriod.Periodicity, oPeriod.Compression)
            If nCount = 0 Then
                ' The delete runs as a temporary parameterized QueryDef, so the index is passed as
                ' a Long parameter rather than spliced into the SQL.
                Dim oQueryDef As dao.QueryDef = moDBResults.CreateQueryDef("", "PARAMETERS [parSymbolIndex] Long; Delete From [" & SQLFixup(msTableName) & "] Where [SymbolIndex] = [parSymbolIndex]")
                oQueryDef.Parameters("parSymbolIndex").Value = moSymbolMgr.SymbolIndex
                oQueryDef.Execute()
            Else
                SaveOrderData(tData)
            End If
            ' Progress adds this pass's share, scaled by how far through the symbols it is.
            ' Starting at 20 with a 1/6 share, halfway through gives 20 + CInt(100 x 1/6 x 0.5) =
            ' 28.
            oProgressForm.UpdateProgress(nCurrentProgress + CInt(100 * dProcessSlice * (nIndex / maoOrderData.Length)))
            ' DoEvents lets the form repaint and register a cancel click, which is checked right
            ' after.
            System.Windows.Forms.Application.DoEvents()
            If oProgressForm.ProcessCanceled Then Return
        Next
    End Sub


    ' Calculate the Standard Deviation of all trades (in percent) 
    ' for given symbol, testperiod and trade type.
    ' Returns 0. if n<2.
    '
    Public Function StandardDeviation(ByVal sSymbol As String, _
     ByVal nTestPeriod As enuTestPeriod, _
     ByVal nOrderType As enuTradeTypes) As Single
        ' Validate.
        If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then
            Exit Function
        End If

        ' Filter data.
        Dim aoOrderData() As COrderData
        ' Computes the sample standard deviation of per-trade percentage profits, with n - 1 as
        ' the divisor. For profits 2, 4 and 6, the mean is 4, the squared deviations sum to 8, and
        ' sqrt(8 / 2) = 2. The count and mean come from NumberofTrades and AverageNetProfitPct,
        ' which filter the buffer again with the same arguments.
        aoOrderData = FilterOrderData( _
                            sSymbol, _
                            nTestPeriod, _
                            nOrderType, _
                            False, _
                            0)

        Dim nOrders As Integer
        Dim fAverageProfit As Single
        Dim tOrderData As COrderData
        Dim tOrder As COrderRecord
        Dim fVarianceSum As Double
        Dim fStandarddeviation As Single

        ' Validate data.
        If Not aoOrderData Is Nothing Then
            nOrders = NumberofTrades(sSymbol, nTestPeriod, nOrderType)
            If nOrders < 2 Then
                StandardDeviation = 0
                Exit Function
            End If
            fAverageProfit = AverageNetProfitPct(sSymbol, nTestPeriod, nOrderType)
            For Each tOrderData In aoOrderData
                For Each tOrder In tOrderData.aoOrders
                    ' Get the percentage of profit/loss.
                    fVarianceSum +=
                        ((tOrder.PctNetProfit(tOrderData.sSymbol, tOrderData.sCountry,
                                              tOrderData.sExchange, tOrderData.nSymbolType,
                                              tOrderData.dPriceFactor) - fAverageProfit) ^ 2)
                Next tOrder
            Next tOrderData
        End If
        ' Get the standard deviation.
        fStandarddeviation = Math.Sqrt(fVarianceSum / (nOrders - 1))
        StandardDeviation = fStandarddeviation
    End Function


    ' Calculate the Kurtosis of all trades (in percent) 
    ' for given symbol, testperiod and trade type.
    ' For large values of n (> 25) it becomes increasingly closer to the normal distribution.
    'The kurtosis of normal distribution is 3. Quantities having a lower kurtosis
    'describe a flatter process, those with a higher kurtosis a more peaked process
    'Returns 0. if n<4.
    '
    Public Function Kurtosis(ByVal sSymbol As String, _
     ByVal nTestPeriod As enuTestPeriod, _
     ByVal nOrderType As enuTradeTypes) As Double
        ' Validate.
        If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then _
         Exit Function

        ' Filter data.
        Dim aoOrderData() As COrderData
        ' Sample excess kurtosis: n(n+1)/((n-1)(n-2)(n-3)) times the sum of fourth-power
        ' deviations divided by s^4, minus 3(n-1)^2/((n-2)(n-3)), with s taken from
        ' StandardDeviation. For n = 4, the factors are 20/6 and 13.5. This is the excess form,
        ' whose value for a normal sample is about 0.
        aoOrderData = FilterOrderData( _
         sSymbol, _
         nTestPeriod, _
         nOrderType, _
         False, _
         0)

        Dim nOrders As Integer
        Dim fAverageProfit As Single
        Dim tOrderData As COrderData
        Dim tOrder As COrderRecord
        Dim dVarianceSum As Double
        Dim dStandarddeviation As Double
        Dim dKurtosis As Double

        ' Validate data.
        If Not aoOrderData Is Nothing Then
            nOrders = NumberofTrades(sSymbol, nTestPeriod, nOrderType)
            If nOrders < 4 Then
                Kurtosis = 0
                Exit Function
            End If
            fAverageProfit = AverageNetProfitPct(sSymbol, nTestPeriod, nOrderType)
            For Each tOrderData In aoOrderData
                For Each tOrder In tOrderData.aoOrders
                    ' Get the percentage of profit/loss.
                    dVarianceSum += _
                     (((tOrder.PctNetProfit( _
                     tOrderData.sSymbol, tOrderData.sCountry, _
                     tOrderData.sExchange, tOrderData.nSymbolType, _
                     tOrderData.dPriceFactor) - fAverageProfit) ^ 4))
                Next tOrder
            Next tOrderData
        End If
        ' Get the standard deviation.
        dStandarddeviation = StandardDeviation(sSymbol, nTestPeriod, nOrderType) ^ 4
        ' Get Kurtosis.
        dKurtosis = dVarianceSum * nOrders * (nOrders + 1) / (dStandarddeviation * (nOrders - 1) * (nOrders - 2) * (nOrders - 3)) - (3 * (nOrders - 1) ^ 2) / ((nOrders - 2) * (nOrders - 3))
        Kurtosis = dKurtosis
    End Function

    ''' <summary>
    ''' Counts orders of the given direction over all symbols and test periods. No symbol, period or
    ''' advisor filter is applied.
    ''' </summary>
    Public Function NumOrders(ByVal nOrderType As enuTradeTypes) As Integer
        Dim aoOrderData() As COrderData
        Dim tOrderData As COrderData
        Dim nOrders As Integer
        Dim nCount As Integer


        ' Validate.
        If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then _
         Return 0

        ' The copy has one more slot than the buffer. That trailing slot stays Nothing, and the
        ' counting loop skips Nothing entries.
        ReDim aoOrderData(maoOrderData.Length)
        For nCount = 0 To maoOrderData.Length - 1
            aoOrderData(nCount) = maoOrderData(nCount).Clone
        Next nCount

        aoOrderData = FilterByOrderType(nOrderType, aoOrderData)

        ' Get count.
        If Not aoOrderData Is Nothing Then
            For Each tOrderData In aoOrderData
                If Not tOrderData Is Nothing Then
                    nOrders = nOrders + tOrderData.aoOrders.Length
                End If
            Next tOrderData
        End If
        Return nOrders
    End Function

    ''' <summary>
    ''' Delegates to the symbol manager, passing the current table and the scratch filter table
    ''' name.
    ''' </summary>
    Public Function GetSymbols(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String()
        If moDBResults Is Nothing Then Return Nothing
        Return moSymbolMgr.GetOrderSymbols(nPeriodicity, nCompression, msTableName, SYMBOLS_FILTER_TABLE)
    End Function

    ''' <summary>
    ''' Counts symbol entries that pass the symbol filter. The period and direction filters shorten
    ''' the orders but keep the entries, so a symbol with no matching orders is still counted.
    ''' </summary>
    Public Function UniqueSymbolCount(ByVal sSymbol As String, _
     ByVal nTestPeriod As enuTestPeriod, _
     ByVal nOrderType As enuTradeTypes) As Integer
        Dim nSymbolCount As Integer

        ' Validate.
        If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then
            Return 0
        End If

        ' Filter data.
        Dim aoOrderData() As COrderData
        aoOrderData = FilterOrderData( _
         sSymbol, _
         nTestPeriod, _
         nOrderType, _
         False, _
         0)

        ' Get count.
        If Not aoOrderData Is Nothing Then
            nSymbolCount = aoOrderData.Length
        Else
            nSymbolCount = 0
        End If
        Return nSymbolCount
    End Function

    ''' <summary>
    ''' Direction filtering keeps entries, so this returns the bars-per-year value of the first
    ''' loaded entry. An empty buffer gives 0.
    ''' </summary>
    Public Function BarsPerYear(ByVal nOrderType As enuTradeTypes) As Integer
        ' Validate.
        If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then
            Return 0
        End If

        ' Filter data.
        Dim aoOrderData() As COrderData
        Dim nCount As Integer

        ReDim aoOrderData(maoOrderData.Length)
        For nCount = 0 To maoOrderData.Length - 1
            aoOrderData(nCount) = maoOrderData(nCount).Clone
        Next nCount

        aoOrderData = FilterByOrderType(nOrderType, aoOrderData)

        ' Get value.
        If Not aoOrderData Is Nothing AndAlso aoOrderData.Length > 0 Then
            Return aoOrderData(0).nNumBarsPerYear
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Total number of orders left after symbol, test-period and direction filtering; 0 for an
    ''' empty buffer.
    ''' </summary>
    Public Function NumberofTrades(ByVal sSymbol As String, ByVal nTestPeriod As enuTestPeriod, ByVal nOrderType As enuTradeTypes) As Integer
        Dim nOrders As Integer
        Dim aoOrderData() As COrderData
        Dim tOrderData As COrderData


        ' Validate.
        If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then _
         Return 0

        ' Filter data.
        aoOrderData = FilterOrderData( _
         sSymbol, _
         nTestPeriod, _
         nOrderType, _
         False, _
         0)

        ' Get count.
        If Not aoOrderData Is Nothing Then
            For Each tOrderData In aoOrderData
                If Not tOrderData.aoOrders Is Nothing Then _
                 nOrders += tOrderData.aoOrders.Length
            Next tOrderData
        End If
        Return nOrders
    End Function

    ' BackDate integration. This function is not used anywhere in the VB6 version
    ' It was introduced instead of "NumberofTrades(sSymbol, nTestPeriod, nOrderType)".
    Public Function NumberofTrades(ByVal sSymbol As String, ByVal dMinDate As Date, ByVal dMaxDate As Date, _
     ByVal nOrderType As enuTradeTypes, ByVal bAdvisorFilter As Boolean, ByVal nAdvisorLevel As Integer, ByVal bSimulation As Boolean) As Integer
        ' Date-range count that also applies the advisor and simulation options of the matching
        ' FilterOrderData overload.
        Dim nOrders As Integer
        Dim atOrderData() As COrderData
        Dim tOrderData As COrderData


        ' Validate.
        If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then Return 0

        ' Filter data.
        atOrderData = FilterOrderData(sSymbol, dMinDate, dMaxDate, nOrderType, bAdvisorFilter, nAdvisorLevel, bSimulation)

        ' Get count.
        If Not atOrderData Is Nothing Then
            For Each tOrderData In atOrderData
                If Not tOrderData.aoOrders Is Nothing Then nOrders += tOrderData.aoOrders.Length
            Next tOrderData
        End If
        Return nOrders
    End Function

    ''' <summary>
    ''' Sums COrderData.BarsInTrade over the filtered symbol entries that still hold an orders
    ''' array.
    ''' </summary>
    Public Function NumberOfBarsInTrade(ByVal sSymbol As String, _
     ByVal nTestPeriod As enuTestPeriod, ByVal nOrderType As enuTradeTypes) As Integer
        Dim nBarsInTrade As Integer
        Dim aoOrderData() As COrderData
        Dim tOrderData As COrderData


        ' Validate.
        If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then
            Exit Function
        End If

        ' Filter data.
        aoOrderData = FilterOrderData( _
         sSymbol, _
         nTestPeriod, _
         nOrderType, _
         False, _
         0)

        ' Get count.
        If Not aoOrderData Is Nothing Then
            For Each tOrderData In aoOrderData
                If Not tOrderData.aoOrders Is Nothing Then
                    nBarsInTrade += tOrderData.BarsInTrade()
                End If
            Next tOrderData
        End If
        Return nBarsInTrade
    End Function

    ''' <summary>
    ''' Converts the configured lengths to years: 504 back-test bars at 252 bars per year span 2.0
    ''' years. Any period value other than back test or forward test adds both lengths.
    ''' </summary>
    Public Function NumberOfYearsInTestPeriod(ByVal nTestPeriod As enuTestPeriod, ByVal nNumBarsPerYear As Integer) As Single
        If nTestPeriod = enuTestPeriod.BACKTEST Then 'Back test.
            Return mtSettings.nLenBT / nNumBarsPerYear
        ElseIf nTestPeriod = enuTestPeriod.FORWARDTEST Then 'Forward test.
            Return mtSettings.nLenFT / nNumBarsPerYear
        Else 'Whole database
            Return (mtSettings.nLenFT + mtSettings.nLenBT) / nNumBarsPerYear
        End If
    End Function

    ''' <summary>
    ''' Counts trades whose net, commission-deducted cash result from CalculateProfit is positive.
    ''' An order without a trade plan gets 0 from CalculateProfit and is not counted.
    ''' </summary>
    Public Function ProfitableTrades(ByVal sSymbol As String, _
     ByVal nTestPeriod As enuTestPeriod, ByVal nOrderType As enuTradeTypes) As Integer
        Dim nTrades As Integer
        Dim aoOrderData() As COrderData
        Dim tOrderData As COrderData
        Dim tOrder As COrderRecord


        ' Validate.
        If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then
            Exit Function
        End If

        ' Filter data.
        aoOrderData = FilterOrderData( _
         sSymbol, _
         nTestPeriod, _
         nOrderType, _
         False, _
         0)

        If Not aoOrderData Is Nothing Then
            For Each tOrderData In aoOrderData
                If Not tOrderData.aoOrders Is Nothing Then
                    For Each tOrder In tOrderData.aoOrders
                        ' Get profit for this order.
                        If COrders.CalculateProfit(tOrder.aoOrderTradePlan, tOrderData.nSymbolType, tOrderData.dPriceFactor, True, True) > 0.0 Then nTrades += 1
                    Next tOrder
                End If
            Next tOrderData
        End If
        Return nTrades
    End Function

    ''' <summary>
    ''' Hit rate as a percentage: 3 profitable trades out of 8 give 37.5. No trades give 0.
    ''' </summary>
    Public Function AverageHitRate(ByVal sSymbol As String, _
     ByVal nTestPeriod As enuTestPeriod, _
     ByVal nOrderType As enuTradeTypes) As Single
        Dim nNumProfit As Integer
        Dim nTotal As Integer
        Dim fAverage As Single


        ' Validate.
        If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then
            Exit Function
        End If

        ' Get total count.
        nTotal = NumberofTrades(sSymbol, nTestPeriod, nOrderType)

        ' Get profitable count.
        nNumProfit = ProfitableTrades(sSymbol, nTestPeriod, nOrderType)

        ' Get average.
        If nTotal > 0 Then fAverage = nNumProfit / nTotal
        Return fAverage * 100.0
    End Function

    ''' <summary>
    ''' Mean of PctNetProfit over the filtered orders; 0 when none remain.
    ''' </summary>
    Public Function AverageNetProfitPct(ByVal sSymbol As String, _
     ByVal nTestPeriod As enuTestPeriod, _
     ByVal nOrderType As enuTradeTypes) As Single
        Dim fTotalPct As Single
        Dim fAverage As Single
        Dim nNumTrades As Integer
        Dim aoOrderData() As COrderData
        Dim tOrderData As COrderData
        Dim tOrder As COrderRecord


        ' Validate.
        If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then
            Exit Function
        End If

        ' Filter data.
        aoOrderData = FilterOrderData( _
         sSymbol, _
         nTestPeriod, _
         nOrderType, _
         False, _
         0)

        If Not aoOrderData Is Nothing Then
            For Each tOrderData In aoOrderData
                If Not tOrderData.aoOrders Is Nothing Then
                    For Each tOrder In tOrderData.aoOrders
                        ' Get the percentage of profit/loss.
                        fTotalPct += tOrder.PctNetProfit( _
                         tOrderData.sSymbol, tOrderData.sCountry, _
                         tOrderData.sExchange, tOrderData.nSymbolType, _
                         tOrderData.dPriceFactor)
                        nNumTrades += 1
                    Next tOrder
                End If
            Next tOrderData

            ' Get average.
            If nNumTrades > 0 Then fAverage = fTotalPct / nNumTrades
        End If
        Return fAverage
    End Function

    ''' <summary>
    ''' Divides the summed percentage profit by the number of distinct symbols, not by the number of
    ''' trades. Two symbols whose trades sum to 6 and 4 give 10 / 2 = 5. Entries without orders add
    ''' no symbol.
    ''' </summary>
    Public Function AverageNetProfitPctSymbol(ByVal sSymbol As String, _
     ByVal nTestPeriod As enuTestPeriod, _
     ByVal nOrderType As enuTradeTypes) As Single
        Dim fTotalPct As Single
        Dim fAverage As Single
        Dim slUniqueSymbols As Specialized.StringCollection
        Dim aoOrderData() As COrderData
        Dim tOrderData As COrderData
        Dim tOrder As COrderRecord


        ' Validate.
        If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then
            Exit Function
        End If

        ' Filter data.
        aoOrderData = FilterOrderData( _
         sSymbol, _
         nTestPeriod, _
         nOrderType, _
         False, _
         0)

        If Not aoOrderData Is Nothing Then

            'Need a unique count of symbols
            slUniqueSymbols = New Specialized.StringCollection

            For Each tOrderData In aoOrderData
                If Not tOrderData.aoOrders Is Nothing AndAlso tOrderData.aoOrders.Length > 0 Then
                    For Each tOrder In tOrderData.aoOrders
                        ' Get the percentage of profit/loss.
                        fTotalPct += tOrder.PctNetProfit( _
                         tOrderData.sSymbol, tOrderData.sCountry, _
                         tOrderData.sExchange, tOrderData.nSymbolType, _
                         tOrderData.dPriceFactor)
                    Next tOrder

                    If slUniqueSymbols.Contains(tOrderData.sSymbol) = False Then slUniqueSymbols.Add(tOrderData.sSymbol)
                End If
            Next tOrderData

            ' Get average.
            If slUniqueSymbols.Count > 0 Then fAverage = fTotalPct / slUniqueSymbols.Count
        End If
        Return fAverage
    End Function


    ''' <summary>
    ''' Mean of NetProfit in currency terms over the filtered orders; 0 when none remain.
    ''' </summary>
    Public Function AverageNetProfit(ByVal sSymbol As String, _
     ByVal nTestPeriod As enuTestPeriod, _
     ByVal nOrderType As enuTradeTypes) As Single
        Dim fTotalAmt As Single
        Dim fAverage As Single
        Dim nNumTrades As Integer
        Dim aoOrderData() As COrderData
        Dim tOrderData As COrderData
        Dim tOrder As COrderRecord


        ' Validate.
        If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then
            Exit Function
        End If

        ' Filter data.
        aoOrderData = FilterOrderData( _
         sSymbol, _
         nTestPeriod, _
         nOrderType, _
         False, _
         0)

        If Not aoOrderData Is Nothing Then
            For Each tOrderData In aoOrderData
                If Not tOrderData.aoOrders Is Nothing Then
                    For Each tOrder In tOrderData.aoOrders
                        ' Get net profit.
                        fTotalAmt += tOrder.NetProfit(tOrderData.nSymbolType, tOrderData.dPriceFactor)
                        nNumTrades += 1
                    Next tOrder
                End If
            Next tOrderData

            ' Get average.
            If nNumTrades > 0 Then fAverage = fTotalAmt / nNumTrades
        End If
        Return fAverage
    End Function

    ''' <summary>
    ''' Mean bars in trade. The integer total is divided in floating point, so 7 bars over 2 trades
    ''' give 3.5.
    ''' </summary>
    Public Function AverageTradeLength(ByVal sSymbol As String, _
     ByVal nTestPeriod As enuTestPeriod, _
     ByVal nOrderType As enuTradeTypes) As Single
        Dim aoOrderData() As COrderData
        Dim tOrderData As COrderData
        Dim tOrder As COrderRecord
        Dim nTotalTrades As Integer
        Dim fAverage As Single
        Dim nNumTrades As Integer


        ' Validate.
        If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then
            Exit Function
        End If

        ' Filter data.
        aoOrderData = FilterOrderData( _
         sSymbol, _
         nTestPeriod, _
         nOrderType, _
         False, _
         0)

        If Not aoOrderData Is Nothing Then
            For Each tOrderData In aoOrderData
                If Not tOrderData.aoOrders Is Nothing Then
                    For Each tOrder In tOrderData.aoOrders
                        nTotalTrades += tOrder.BarsInTrade()
                        nNumTrades += 1
                    Next tOrder
                End If
            Next tOrderData

            ' Get average.
            If nNumTrades > 0 Then fAverage = nTotalTrades / nNumTrades
        End If
        Return fAverage
    End Function

    ''' <summary>
    ''' Averages APR with each trade weighted by its bars in trade. APRs of 10 over 5 bars and 20
    ''' over 15 bars give (50 + 300) / 20 = 17.5. A zero total weight leaves 0.
    ''' </summary>
    Public Function AverageAPR(ByVal sSymbol As String, _
     ByVal nTestPeriod As enuTestPeriod, _
     ByVal nOrderType As enuTradeTypes) As Single
        Dim aoOrderData() As COrderData
        Dim tOrderData As COrderData
        Dim tOrder As COrderRecord
        Dim dAPRWeighted As Single
        Dim nTotalWeight As Integer
        Dim nTradeLen As Integer
        Dim fAverage As Single


        ' Validate.
        If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then
            Exit Function
        End If

        ' Filter data.
        aoOrderData = FilterOrderData( _
         sSymbol, _
         nTestPeriod, _
         nOrderType, _
         False, _
         0)

        If Not aoOrderData Is Nothing Then

            For Each tOrderData In aoOrderData
                If Not tOrderData.aoOrders Is Nothing Then
                    For Each tOrder In tOrderData.aoOrders
                        ' Apply weighting to value.
                        nTradeLen = tOrder.BarsInTrade()
                        dAPRWeighted += tOrder.APR( _
                         tOrderData.nNumBarsPerYear, tOrderData.sSymbol, tOrderData.sCountry, tOrderData.sExchange, tOrderData.nSymbolType, tOrderData.dPriceFactor) * nTradeLen
                        nTotalWeight += nTradeLen
                    Next tOrder
                End If
            Next tOrderData

            ' Get average.
            If nTotalWeight <> 0 Then fAverage = dAPRWeighted / nTotalWeight
        End If
        Return fAverage
    End Function

    ''' <summary>
    ''' Annualizes the geometric mean growth per trade by raising it to bars per year over average
    ''' exposure, then passes the result to MakePercent. A mean of 1.01 with 252 bars per year and
    ''' an exposure of 10 gives 1.01^25.2, about 1.285. Zero exposure returns 0.
    ''' </summary>
    Public Function EPR(ByVal sSymbol As String, _
     ByVal nTestPeriod As enuTestPeriod, _
     ByVal nOrderType As enuTradeTypes) As Single
        Dim fEPR As Single
        Dim fExposure As Single
        Dim fAvgNetProfit As Single

        ' Validate.
        If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then
            Exit Function
        End If

        ' Get exposure.
        fExposure = AverageExposure(sSymbol, nTestPeriod, nOrderType)

        If fExposure = 0.0F Then Return 0.0F

        ' Based on equally weighted compounding.
        fAvgNetProfit = GeometryMean(sSymbol, nTestPeriod, nOrderType)

        fEPR = fAvgNetProfit ^ (BarsPerYear(nOrderType) / fExposure)
        Return MakePercent(fEPR)
    End Function

    ''' <summary>
    ''' Works like EPR, except the exponent divides bars per year by the average trade length in
    ''' bars instead of the exposure. A zero length returns 0.
    ''' </summary>
    Public Function LPR(ByVal sSymbol As String, ByVal nTestPeriod As enuTestPeriod, ByVal nOrderType As enuTradeTypes) As Single
        Dim fLPR As Single
        Dim fTotalLen As Single
        Dim fAvgNetProfit As Single


        ' Validate.
        If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then
            Return 0.0
        End If

        ' Get exposure.
        fTotalLen = AverageTradeLength(sSymbol, nTestPeriod, nOrderType)
        If fTotalLen = 0.0F Then _
         Return 0.0F

        ' Based on equally weighted compounding.
        fAvgNetProfit = GeometryMean(sSymbol, nTestPeriod, nOrderType)
        fLPR = fAvgNetProfit ^ (BarsPerYear(nOrderType) / fTotalLen)
        Return MakePercent(fLPR)
    End Function

    ''' <summary>
    ''' Works like EPR but uses the best geometric mean from the alpha scan in GeometryMeanF. The
    ''' chosen alpha is discarded here.
    ''' </summary>
    Public Function EPROptimal(ByVal sSymbol As String, _
     ByVal nTestPeriod As enuTestPeriod, _
     ByVal nOrderType As enuTradeTypes) As Single
        Dim fEPR As Single
        Dim fExposure As Single
        Dim fAvgNetProfit As Single
        Dim dBestAlpha As Single

        ' Validate.
        If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then
            Return 0.0
        End If

        ' Get exposure.
        fExposure = AverageExposure(sSymbol, nTestPeriod, nOrderType)
        If fExposure = 0.0F Then _
         Return 0.0F

        ' Get EPR using optimal geometric mean.
        fAvgNetProfit = GeometryMeanF(sSymbol, nTestPeriod, nOrderType, dBestAlpha)
        fEPR = fAvgNetProfit ^ (BarsPerYear(nOrderType) / fExposure)
        Return MakePercent(fEPR)
    End Function

    ''' <summary>
    ''' Works like LPR but uses the geometric mean chosen by the alpha scan.
    ''' </summary>
    Public Function LPROptimal(ByVal sSymbol As String, _
     ByVal nTestPeriod As enuTestPeriod, _
     ByVal nOrderType As enuTradeTypes) As Single
        Dim fEPR As Single
        Dim fAverageLen As Single
        Dim fAvgNetProfit As Single
        Dim dBestAlpha As Single

        ' Validate.
        If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then
            Return 0.0
        End If

        ' Get average length of trade.
        fAverageLen = AverageTradeLength(sSymbol, nTestPeriod, nOrderType)
        If fAverageLen = 0.0F Then _
         Return 0.0F

        ' Get LPR using optimal geometric mean.
        fAvgNetProfit = GeometryMeanF(sSymbol, nTestPeriod, nOrderType, dBestAlpha)
        fEPR = fAvgNetProfit ^ (BarsPerYear(nOrderType) / fAverageLen)
        Return MakePercent(fEPR)
    End Function

    ''' <summary>
    ''' Returns the alpha that maximized the geometric mean over the scan from 0 to 10 in steps of
    ''' 0.05.
    ''' </summary>
    Public Function OptimalAlpha(ByVal sSymbol As String, _
     ByVal nTestPeriod As enuTestPeriod, _
     ByVal nOrderType As enuTradeTypes) As Single
        Dim dBestAlpha As Single


        ' Validate.
        If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then
            Return 0.0
        End If

        ' Get optimal geometric mean.
        GeometryMeanF(sSymbol, nTestPeriod, nOrderType, dBestAlpha)
        Return dBestAlpha
    End Function

    ''' <summary>
    ''' Date-range variant. It filters with simulation handling on, so single-element plans are
    ''' dropped and only entry dates count.
    ''' </summary>
    Public Function OptimalAlpha(ByVal sSymbol As String, _
     ByVal dMinDate As Date, _
     ByVal dMaxDate As Date, _
     ByVal nOrderType As enuTradeTypes) As Single
        Dim dBestAlpha As Single


        ' Validate.
        If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then
            Return 0.0
        End If

        ' Get optimal geometric mean.
        GeometryMeanF(sSymbol, dMinDate, dMaxDate, nOrderType, dBestAlpha)
        Return dBestAlpha
    End Function

    ''' <summary>
    ''' Sums PctNetProfitSimple and scales the total to a year by the total bars in trade. A sum of
    ''' 12 at 252 bars per year over 60 trade bars gives 12 x 252 / 60 = 50.4. No trade bars give 0.
    ''' </summary>
    Public Function AverageAPROffProfitPct( _
     ByVal sSymbol As String, _
     ByVal nTestPeriod As enuTestPeriod, _
     ByVal nOrderType As enuTradeTypes) As Single
        Dim aoOrderData() As COrderData
        Dim tOrderData As COrderData
        Dim tOrder As COrderRecord
        Dim dTotaProfitPct As Single
        Dim dAPROffProfitPct As Single
        Dim nTotalTradeBars As Integer
        Dim nBarsPerYear As Integer


        ' Validate.
        If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then
            Exit Function
        End If

        nBarsPerYear = BarsPerYear(nOrderType)
        nTotalTradeBars = TotalTradeLength(sSymbol, nTestPeriod, nOrderType)

        If nTotalTradeBars > 0 Then

            ' Filter data.
            aoOrderData = FilterOrderData( _
             sSymbol, _
             nTestPeriod, _
             nOrderType, _
             False, _
             0)

            If Not aoOrderData Is Nothing Then

                For Each tOrderData In aoOrderData
                    If Not tOrderData.aoOrders Is Nothing Then
                        For Each tOrder In tOrderData.aoOrders
                            dTotaProfitPct += tOrder.PctNetProfitSimple(tOrderData, nBarsPerYear)
                        Next tOrder
                    End If
                Next tOrderData

                dAPROffProfitPct = dTotaProfitPct * nBarsPerYear / nTotalTradeBars
            End If
        End If
        Return dAPROffProfitPct
    End Function

    ''' <summary>
    ''' Largest BarsInTrade among the filtered orders; 0 when none remain.
    ''' </summary>
    Public Function LongestTrade(ByVal sSymbol As String, _
     ByVal nTestPeriod As enuTestPeriod, _
     ByVal nOrderType As enuTradeTypes) As Integer
        Dim aoOrderData() As COrderData
        Dim tOrderData As COrderData
        Dim tOrder As COrderRecord
        Dim nLongestTrade As Integer


        ' Validate.
        If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then
            Exit Function
        End If

        ' Filter data.
        aoOrderData = FilterOrderData( _
         sSymbol, _
         nTestPeriod, _
         nOrderType, _
         False, _
         0)

        If Not aoOrderData Is Nothing Then
            For Each tOrderData In aoOrderData
                If Not tOrderData.aoOrders Is Nothing Then
                    For Each tOrder In tOrderData.aoOrders
                        If nLongestTrade < tOrder.BarsInTrade Then _
                         nLongestTrade = tOrder.BarsInTrade
                    Next tOrder
                End If
            Next tOrderData
        End If
        Return nLongestTrade
    End Function

    ''' <summary>
    ''' The minimum starts from the longest trade, so any shorter trade replaces it. With no orders,
    ''' both values are 0.
    ''' </summary>
    Public Function ShortestTrade(ByVal sSymbol As String, ByVal nTestPeriod As enuTestPeriod, _
     ByVal nOrderType As enuTradeTypes) As Integer
        Dim aoOrderData() As COrderData
        Dim tOrderData As COrderData
        Dim tOrder As COrderRecord
        Dim nShortestTrade As Integer


        ' Validate.
        If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then
            Exit Function
        End If

        ' Filter data.
        nShortestTrade = LongestTrade(sSymbol, nTestPeriod, nOrderType)
        aoOrderData = FilterOrderData( _
         sSymbol, _
         nTestPeriod, _
         nOrderType, _
         False, _
         0)

        If Not aoOrderData Is Nothing Then
            For Each tOrderData In aoOrderData
                If Not tOrderData.aoOrders Is Nothing Then
                    For Each tOrder In tOrderData.aoOrders
                        If nShortestTrade > tOrder.BarsInTrade Then _
                         nShortestTrade = tOrder.BarsInTrade
                    Next tOrder
                End If
            Next tOrderData
        End If
        Return nShortestTrade
    End Function

    ''' <summary>
    ''' Adds each filtered entry's back-test, forward-test or combined stored length once per entry.
    ''' Entries whose orders were all filtered out are included.
    ''' </summary>
    Public Function TotalPeriodLength(ByVal sSymbol As String, ByVal nTestPeriod As enuTestPeriod, _
     ByVal nOrderType As enuTradeTypes) As Integer
        Dim nLength As Integer
        Dim aoOrderData() As COrderData
        Dim tOrderData As COrderData


        ' Validate.
        If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then _
         Exit Function

        ' Filter data.
        aoOrderData = FilterOrderData( _
         sSymbol, _
         nTestPeriod, _
         nOrderType, _
         False, _
         0)

        ' Get period length.
        If Not aoOrderData Is Nothing Then
            For Each tOrderData In aoOrderData
                If nTestPeriod = enuTestPeriod.BACKTEST Then
                    nLength += tOrderData.nBTLength
                ElseIf nTestPeriod = enuTestPeriod.FORWARDTEST Then
                    nLength += tOrderData.nFTLength
                Else
                    nLength += (tOrderData.nFTLength + tOrderData.nBTLength)
                End If
            Next tOrderData
        End If
        Return nLength
    End Function

    ''' <summary>
    ''' Sum of BarsInTrade over the filtered orders; PercentInTrade and AverageAPROffProfitPct build
    ''' on it.
    ''' </summary>
    Public Function TotalTradeLength(ByVal sSymbol As String, _
     ByVal nTestPeriod As enuTestPeriod, _
     ByVal nOrderType As enuTradeTypes) As Integer
        Dim nTradeLength As Integer
        Dim aoOrderData() As COrderData
        Dim tOrderData As COrderData
        Dim tOrder As COrderRecord


        ' Validate.
        If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then
            Exit Function
        End If

        ' Filter data.
        aoOrderData = FilterOrderData( _
         sSymbol, _
         nTestPeriod, _
         nOrderType, _
         False, _
         0)

        ' Get length.
        If Not aoOrderData Is Nothing Then
            For Each tOrderData In aoOrderData
                If Not tOrderData.aoOrders Is Nothing Then
                    For Each tOrder In tOrderData.aoOrders
                        nTradeLength += tOrder.BarsInTrade()
                    Next tOrder
                End If
            Next tOrderData
        End If
        Return nTradeLength
    End Function

    ''' <summary>
    ''' Mean of the positive percentage profits only. Losing and flat trades are left out of both
    ''' the sum and the count.
    ''' </summary>
    Public Function AverageProfitNotLoss( _
     ByVal sSymbol As String, _
     ByVal nTestPeriod As enuTestPeriod, _
     ByVal nOrderType As enuTradeTypes) As Single
        ' Average Profit Not Loss
        Dim fTotalPct As Single
        Dim fAverage As Single
        Dim nNumTrades As Integer
        Dim aoOrderData() As COrderData
        Dim tOrderData As COrderData
        Dim tOrder As COrderRecord
        Dim fCurrentPct As Single


        ' Validate.
        If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then
            Exit Function
        End If

        ' Filter data.
        aoOrderData = FilterOrderData( _
         sSymbol, _
         nTestPeriod, _
         nOrderType, _
         False, _
         0)

        If Not aoOrderData Is Nothing Then
            For Each tOrderData In aoOrderData
                If Not tOrderData.aoOrders Is Nothing Then
                    For Each tOrder In tOrderData.aoOrders
                        ' Get the percentage of profit/loss.
                        fCurrentPct = tOrder.PctNetProfit( _
                         tOrderData.sSymbol, tOrderData.sCountry, _
                         tOrderData.sExchange, tOrderData.nSymbolType, _
                         tOrderData.dPriceFactor)

                        If fCurrentPct > 0 Then
                            fTotalPct += fCurrentPct
                            nNumTrades += 1
                        End If
                    Next tOrder
                End If
            Next tOrderData

            ' Get average.
            If nNumTrades > 0 Then fAverage = fTotalPct / nNumTrades
        End If
        Return fAverage
    End Function

    ''' <summary>
    ''' Largest positive percentage profit; 0 when no trade gained.
    ''' </summary>
    Public Function HighestProfit(ByVal sSymbol As String, _
     ByVal nTestPeriod As enuTestPeriod, _
     ByVal nOrderType As enuTradeTypes) As Single
        Dim aoOrderData() As COrderData
        Dim tOrderData As COrderData
        Dim tOrder As COrderRecord
        Dim fHighestProfit As Single
        Dim fCurrentPct As Single


        ' Validate.
        If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then
            Exit Function
        End If

        ' Filter data.
        aoOrderData = FilterOrderData( _
         sSymbol, _
         nTestPeriod, _
         nOrderType, _
         False, _
         0)

        If Not aoOrderData Is Nothing Then
            For Each tOrderData In aoOrderData
                If Not tOrderData.aoOrders Is Nothing Then
                    For Each tOrder In tOrderData.aoOrders
                        ' Get the percentage of profit/loss.
                        fCurrentPct = tOrder.PctNetProfit( _
                         tOrderData.sSymbol, tOrderData.sCountry, _
                         tOrderData.sExchange, tOrderData.nSymbolType, _
                         tOrderData.dPriceFactor)

                        If fCurrentPct > 0 Then
                            If fHighestProfit < fCurrentPct Then _
                             fHighestProfit = fCurrentPct
                        End If
                    Next tOrder
                End If
            Next tOrderData
        End If
        Return fHighestProfit
    End Function

    ''' <summary>
    ''' Starts from the highest profit and lowers it to the smallest positive profit. Profits of 3,
    ''' 8 and -2 return 3, and 0 comes back when no trade gained.
    ''' </summary>
    Public Function LowestProfit(ByVal sSymbol As String, ByVal nTestPeriod As enuTestPeriod, _
     ByVal nOrderType As enuTradeTypes) As Single
        Dim fLowestProfit As Single


        ' Validate.
        If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then
            Exit Function
        End If

        ' Get highest.
        Dim aoOrderData() As COrderData
        Dim tOrderData As COrderData
        Dim tOrder As COrderRecord
        Dim fCurrentPct As Single

        fLowestProfit = HighestProfit(sSymbol, nTestPeriod, nOrderType)
        aoOrderData = FilterOrderData( _
         sSymbol, _
         nTestPeriod, _
         nOrderType, _
         False, _
         0)

        If Not aoOrderData Is Nothing Then
            For Each tOrderData In aoOrderData
                If Not tOrderData.aoOrders Is Nothing Then
                    For Each tOrder In tOrderData.aoOrders
                        ' Get the percentage of profit/loss.
                        fCurrentPct = tOrder.PctNetProfit( _
                         tOrderData.sSymbol, tOrderData.sCountry, _
                         tOrderData.sExchange, tOrderData.nSymbolType, _
                         tOrderData.dPriceFactor)

                        If fCurrentPct > 0 Then
                            If fCurrentPct < fLowestProfit Then _
                             fLowestProfit = fCurrentPct
                        End If
                    Next tOrder
                End If
            Next tOrderData
        End If
        Return fLowestProfit
    End Function

    ''' <summary>
    ''' Longest run of trades with positive net profit, in entry-array order. The run counter is not
    ''' reset between symbol entries, so a streak can continue from one symbol into the next. A flat
    ''' trade ends a run.
    ''' </summary>
    Public Function ConsecutiveWins(ByVal sSymbol As String, _
     ByVal nTestPeriod As enuTestPeriod, _
     ByVal nOrderType As enuTradeTypes) As Integer
        Dim nConsWins As Integer
        Dim aoOrderData() As COrderData
        Dim tOrderData As COrderData
        Dim tOrder As COrderRecord
        Dim nConsWinsCurrent As Integer


        ' Validate.
        If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then
            Exit Function
        End If

        ' Filter data.
        aoOrderData = FilterOrderData( _
         sSymbol, _
         nTestPeriod, _
         nOrderType, _
         False, _
         0)

        If Not aoOrderData Is Nothing Then
            For Each tOrderData In aoOrderData
                If Not tOrderData.aoOrders Is Nothing Then
                    For Each tOrder In tOrderData.aoOrders
                        If tOrder.NetProfit(tOrderData.nSymbolType, tOrderData.dPriceFactor) > 0 Then
                            nConsWinsCurrent += 1
                            If nConsWinsCurrent > nConsWins Then _
                             nConsWins = nConsWinsCurrent
                        Else
                            nConsWinsCurrent = 0
                        End If
                    Next tOrder
                End If
            Next tOrderData
        End If
        Return nConsWins
    End Function

    ''' <summary>
    ''' Mean of the negative percentage profits, returned as a negative number; 0 when no trade
    ''' lost.
    ''' </summary>
    Public Function AverageLoss(ByVal sSymbol As String, _
     ByVal nTestPeriod As enuTestPeriod, _
     ByVal nOrderType As enuTradeTypes) As Single
        Dim fTotalPct As Single
        Dim fAverage As Single
        Dim nNumTrades As Integer
        Dim aoOrderData() As COrderData
        Dim tOrderData As COrderData
        Dim tOrder As COrderRecord
        Dim fCurrentPct As Single


        ' Validate.
        If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then
            Exit Function
        End If

        ' Filter data.
        aoOrderData = FilterOrderData( _
         sSymbol, _
         nTestPeriod, _
         nOrderType, _
         False, _
         0)

        If Not aoOrderData Is Nothing Then
            For Each tOrderData In aoOrderData
                If Not tOrderData.aoOrders Is Nothing Then
                    For Each tOrder In tOrderData.aoOrders
                        ' Get the percentage of profit/loss.
                        fCurrentPct = tOrder.PctNetProfit( _
                         tOrderData.sSymbol, tOrderData.sCountry, _
                         tOrderData.sExchange, tOrderData.nSymbolType, _
                         tOrderData.dPriceFactor)

                        If fCurrentPct < 0 Then
                            fTotalPct += fCurrentPct
                            nNumTrades += 1
                        End If
                    Next tOrder
                End If
            Next tOrderData

            ' Get average.
            If nNumTrades > 0 Then fAverage = fTotalPct / nNumTrades
        End If
        Return fAverage
    End Function

    ''' <summary>
    ''' Most negative percentage profit; 0 when no trade lost.
    ''' </summary>
    Public Function HighestLoss(ByVal sSymbol As String, _
     ByVal nTestPeriod As enuTestPeriod, _
     ByVal nOrderType As enuTradeTypes) As Single
        Dim aoOrderData() As COrderData
        Dim tOrderData As COrderData
        Dim tOrder As COrderRecord
        Dim fHighestLoss As Single
        Dim fCurrentPct As Single


        ' Validate.
        If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then
            Exit Function
        End If

        ' Filter data.
        aoOrderData = FilterOrderData( _
         sSymbol, _
         nTestPeriod, _
         nOrderType, _
         False, _
         0)

        If Not aoOrderData Is Nothing Then
            For Each tOrderData In aoOrderData
                If Not tOrderData.aoOrders Is Nothing Then
                    For Each tOrder In tOrderData.aoOrders
                        ' Get the percentage of profit/loss.
                        fCurrentPct = tOrder.PctNetProfit( _
                         tOrderData.sSymbol, tOrderData.sCountry, _
                         tOrderData.sExchange, tOrderData.nSymbolType, _
                         tOrderData.dPriceFactor)

                        If fCurrentPct < 0 Then
                            If fCurrentPct < fHighestLoss Then _
                             fHighestLoss = fCurrentPct
                        End If
                    Next tOrder
                End If
            Next tOrderData
        End If
        Return fHighestLoss
    End Function

    ''' <summary>
    ''' Starts at the worst loss and moves toward the negative value nearest zero. Losses of -5, -2
    ''' and -8 give -8 as the worst loss and -2 here.
    ''' </summary>
    Public Function LowestLoss(ByVal sSymbol As String, _
     ByVal nTestPeriod As enuTestPeriod, _
     ByVal nOrderType As enuTradeTypes) As Single
        Dim fLowestLoss As Single


        ' Validate.
        If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then
            Exit Function
        End If

        ' Get highest.
        Dim aoOrderData() As COrderData
        Dim tOrderData As COrderData
        Dim tOrder As COrderRecord
        Dim fCurrentPct As Single


        fLowestLoss = HighestLoss(sSymbol, nTestPeriod, nOrderType)
        aoOrderData = FilterOrderData( _
         sSymbol, _
         nTestPeriod, _
         nOrderType, _
         False, _
         0)

        If Not aoOrderData Is Nothing Then
            For Each tOrderData In aoOrderData
                If Not tOrderData.aoOrders Is Nothing Then
                    For Each tOrder In tOrderData.aoOrders
                        ' Get the percentage of profit/loss.
                        fCurrentPct = tOrder.PctNetProfit( _
                         tOrderData.sSymbol, tOrderData.sCountry, _
                         tOrderData.sExchange, tOrderData.nSymbolType, _
                         tOrderData.dPriceFactor)

                        If fCurrentPct < 0 Then
                            If fCurrentPct > fLowestLoss Then _
                             fLowestLoss = fCurrentPct
                        End If
                    Next tOrder
                End If
            Next tOrderData
        End If
        Return fLowestLoss
    End Function

    ''' <summary>
    ''' Longest run of trades with negative net profit, counted the same way as ConsecutiveWins.
    ''' </summary>
    Public Function ConsecutiveLosses(ByVal sSymbol As String, _
     ByVal nTestPeriod As enuTestPeriod, _
     ByVal nOrderType As enuTradeTypes) As Integer
        Dim nConsPerds As Integer
        Dim aoOrderData() As COrderData
        Dim tOrderData As COrderData
        Dim tOrder As COrderRecord
        Dim nConsPerdsCurrent As Integer


        ' Validate.
        If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then
            Exit Function
        End If

        ' Filter data.
        aoOrderData = FilterOrderData( _
         sSymbol, _
         nTestPeriod, _
         nOrderType, _
         False, _
         0)

        If Not aoOrderData Is Nothing Then
            For Each tOrderData In aoOrderData
                If Not tOrderData.aoOrders Is Nothing Then
                    For Each tOrder In tOrderData.aoOrders
                        If tOrder.NetProfit(tOrderData.nSymbolType, tOrderData.dPriceFactor) < 0 Then
                            nConsPerdsCurrent += 1
                            If nConsPerdsCurrent > nConsPerds Then _
                             nConsPerds = nConsPerdsCurrent
                        Else
                            nConsPerdsCurrent = 0
                        End If
                    Next tOrder
                End If
            Next tOrderData
        End If
        Return nConsPerds
    End Function

    ''' <summary>
    ''' Mean of per-order WDD over the filtered orders; 0 when none remain.
    ''' </summary>
    Public Function AverageWDD(ByVal sSymbol As String, _
     ByVal nTestPeriod As enuTestPeriod, _
     ByVal nOrderType As enuTradeTypes) As Single
        Dim fTotalPct As Single
        Dim nNumTrades As Integer
        Dim aoOrderData() As COrderData
        Dim tOrderData As COrderData
        Dim tOrder As COrderRecord
        Dim fCurrentPct As Single
        Dim fAverage As Single

        ' Validate.
        If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then
            Exit Function
        End If

        ' Filter data.
        aoOrderData = FilterOrderData( _
         sSymbol, _
         nTestPeriod, _
         nOrderType, _
         False, _
         0)

        If Not aoOrderData Is Nothing Then
            For Each tOrderData In aoOrderData
                If Not tOrderData.aoOrders Is Nothing Then
                    For Each tOrder In tOrderData.aoOrders
                        ' Get the percentage of profit/loss.
                        fCurrentPct = tOrder.WDD()
                        fTotalPct += fCurrentPct
                        nNumTrades += 1
                    Next tOrder
                End If
            Next tOrderData

            ' Get average.
            If nNumTrades > 0 Then fAverage = fTotalPct / nNumTrades
        End If
        Return fAverage
    End Function

    ''' <summary>
    ''' Largest WDD among the filtered orders, starting from 0.
    ''' </summary>
    Public Function WorstWDD(ByVal sSymbol As String, _
     ByVal nTestPeriod As enuTestPeriod, _
     ByVal nOrderType As enuTradeTypes) As Single
        Dim aoOrderData() As COrderData
        Dim tOrderData As COrderData
        Dim tOrder As COrderRecord
        Dim fWorstWDD As Single
        Dim fCurrentPct As Single


        ' Validate.
        If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then
            Exit Function
        End If

        ' Filter data.
        aoOrderData = FilterOrderData( _
         sSymbol, _
         nTestPeriod, _
         nOrderType, _
         False, _
         0)

        If Not aoOrderData Is Nothing Then
            For Each tOrderData In aoOrderData
                If Not tOrderData.aoOrders Is Nothing Then
                    For Each tOrder In tOrderData.aoOrders
                        ' Get the percentage of profit/loss.
                        fCurrentPct = tOrder.WDD
                        If fCurrentPct > fWorstWDD Then _
                         fWorstWDD = fCurrentPct
                    Next tOrder
                End If
            Next tOrderData
        End If
        Return fWorstWDD
    End Function

    ''' <summary>
    ''' Share of the period spent in trades, as a percentage: 60 trade bars over 240 period bars
    ''' give 25. It checks the database rather than the buffer, and a zero period gives 0.
    ''' </summary>
    Public Function PercentInTrade( _
     ByVal sSymbol As String, _
     ByVal nTestPeriod As enuTestPeriod, _
     ByVal nOrderType As enuTradeTypes) As Single
        Dim nTotalPeriod, nTotalTradeLen As Integer
        Dim fPercent As Single


        ' Validate.
        If moDBResults Is Nothing Then
            Exit Function
        End If

        ' Get period length.
        nTotalPeriod = TotalPeriodLength(sSymbol, nTestPeriod, nOrderType)

        ' Get trade length.
        nTotalTradeLen = TotalTradeLength(sSymbol, nTestPeriod, nOrderType)

        ' Get percent.
        If nTotalPeriod > 0 Then fPercent = nTotalTradeLen / nTotalPeriod * 100.0
        Return fPercent
    End Function

    ''' <summary>
    ''' Largest UnrealizedGain among the filtered orders, starting from 0.
    ''' </summary>
    Public Function LargestUnrealGain(ByVal sSymbol As String, _
     ByVal nTestPeriod As enuTestPeriod, _
     ByVal nOrderType As enuTradeTypes) As Single
        Dim aoOrderData() As COrderData
        Dim tOrderData As COrderData
        Dim tOrder As COrderRecord
        Dim fHighestUnreal As Single
        Dim fCurrentAmt As Single


        ' Validate.
        If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then
            Exit Function
        End If

        ' Filter data.
        aoOrderData = FilterOrderData( _
         sSymbol, _
         nTestPeriod, _
         nOrderType, _
         False, _
         0)

        If Not aoOrderData Is Nothing Then
            For Each tOrderData In aoOrderData
                If Not tOrderData.aoOrders Is Nothing Then
                    For Each tOrder In tOrderData.aoOrders
                        ' Get the percentage of profit/loss.
                        fCurrentAmt = tOrder.UnrealizedGain()

                        If fCurrentAmt > fHighestUnreal Then _
                         fHighestUnreal = fCurrentAmt
                    Next tOrder
                End If
            Next tOrderData
        End If
        Return fHighestUnreal
    End Function

    ''' <summary>
    ''' Mean Efficiency over the filtered orders; 0 when none remain.
    ''' </summary>
    Public Function AverageEfficiency(ByVal sSymbol As String, _
     ByVal nTestPeriod As enuTestPeriod, _
     ByVal nOrderType As enuTradeTypes) As Single
        Dim fTotalPct As Single
        Dim nNumTrades As Integer
        Dim aoOrderData() As COrderData
        Dim tOrderData As COrderData
        Dim tOrder As COrderRecord
        Dim fCurrentPct As Single
        Dim fAverage As Single

        ' Validate.
        If maoOrderData Is Nothing OrElse maoOrderData.Length <= 0 Then
            Exit Function
        End If

        ' Filter data.
        aoOrderData = FilterOrderData( _
         sSymbol, _
         nTestPeriod, _
         nOrderType, _
         False, _
         0)

        If Not aoOrderData Is Nothing Then
            For Each tOrderData In aoOrderData
                If Not tOrderData.aoOrders Is Nothing Then
                    For Each tOrder In tOrderData.aoOrders
                        ' Get the percentage of profit/loss.
                        fCurrentPct = tOrder.Efficiency()
                        fTotalPct += fCurrentPct
                        nNumTrades += 1
                    Next tOrder
                End If
            Next tOrderData

            ' Get average.
            If nNumTrades > 0 Then fAverage = fTotalPct / nNumTrades
        End If
        Return fAverage
    End Function

    ''' <summary>
    ''' Keeps entries whose symbol matches. A value containing "|" is read as a pipe-delimited list
    ''' and matched as a whole token, so "|AB|CD|" keeps AB but not ABC. Otherwise the comparison is
    ''' exact and case-sensitive. An empty or Nothing sSymbol returns the input unchanged, and no
    ''' match gives a zero-length array.
    ''' </summary>
    Private Function FilterBySymbol(ByVal sSymbol As String, _
     ByVal aoOrderData() As COrderData) As COrderData()
        Dim aoOutput() As COrderData = Nothing
        Dim nOutput As Integer
        Dim tOrderData As COrderData


        ' Validate.
        If aoOrderData Is Nothing Then Return Nothing

        ' Check for no filtering requested.
        If sSymbol Is Nothing OrElse sSymbol.Length = 0 Then
            Return aoOrderData
        End If

        ' Filter data by symbol.
        Dim blUseListFilter As Boolean
        Dim bMatch As Boolean

        'Check if the filter is using a Symbols Filter List
        blUseListFilter = sSymbol.Contains("|")

        ' Bound -1 creates a zero-length array. The first match grows it by 1000 slots, and the
        ' final trim shrinks it to nOutput.
        ReDim aoOutput(-1)
        For Each tOrderData In aoOrderData
            If Not tOrderData Is Nothing Then
                'Determine if the multi-symbol filter requested matches the current symbol
                If blUseListFilter = True Then
                    'if a Symbol Filter List is being used determine if the Symbol is in the List
                    'Look only for whole words.  Ex: SPY ~= SPYG, SPY = |SPY|
                    bMatch = sSymbol.Contains("|" & tOrderData.sSymbol & "|")
                Else
                    'No Symbol Filter List was specified; compare with the single symbol requested.
                    bMatch = String.Compare(tOrderData.sSymbol, sSymbol) = 0
                End If

                'Check if the symbol being analyzed here matches the criteria of the Symbol Filter Request.
                If bMatch Then
                    ' Allocate more room if necessary.
                    If nOutput >= aoOutput.Length Then ReDim Preserve aoOutput(nOutput + 1000)

                    ' Add to buffer.
                    aoOutput(nOutput) = tOrderData
                    nOutput += 1
                End If
            End If
        Next tOrderData

        ' Shorten array if necessary.
        If aoOutput.Length <> nOutput Then ReDim Preserve aoOutput(nOutput - 1)
        Return aoOutput
    End Function

    ''' <summary>
    ''' Within each entry, keeps only orders whose nTestPeriod matches. Each order is first cloned
    ''' into a scratch array so the entry's own array can be rewritten in place. Orders whose trade
    ''' plan has exactly one element are dropped for every period. Entries survive even when all
    ''' their orders go, leaving zero-length arrays.
    ''' </summary>
    Private Function FilterByBackTest(ByVal nTestPeriod As enuTestPeriod, _
     ByVal aoOrderData() As COrderData) As COrderData()
        Dim aoOrders() As COrderRecord
        Dim tOrder As COrderRecord
        Dim nCount As Integer
        Dim nIndex As Integer

        ' Validate.
        If aoOrderData Is Nothing Then Return Nothing

        If mbBTFilterDisabled Then Return aoOrderData

        ' Filter data by test period.
        For nCount = 0 To aoOrderData.Length - 1
            If Not aoOrderData(nCount) Is Nothing AndAlso _
             Not aoOrderData(nCount).aoOrders Is Nothing AndAlso _
             aoOrderData(nCount).aoOrders.Length > 0 Then
                ' Create a copy of the order records for this symbol.
                ReDim aoOrders(aoOrderData(nCount).aoOrders.Length - 1)

                For nIndex = 0 To aoOrderData(nCount).aoOrders.Length - 1
                    If Not aoOrderData(nCount).aoOrders(nIndex) Is Nothing Then
                        aoOrders(nIndex) = aoOrderData(nCount).aoOrders(nIndex).Clone()
                    End If
                Next nIndex

                ' Filter based on test period.
                nIndex = 0
                For Each tOrder In aoOrders
                    If tOrder.aoOrderTradePlan IsNot Nothing AndAlso tOrder.aoOrderTradePlan.Length = 1 Then Continue For 'Exclude simulation-only orders from all counts except number of simulation orders.
                    If tOrder.nTestPeriod = nTestPeriod Then
                        aoOrderData(nCount).aoOrders(nIndex) = tOrder
                        nIndex += 1
                    End If
                Next tOrder

                ' Shorten array if necessary.
                If aoOrderData(nCount).aoOrders.Length <> nIndex Then ReDim Preserve aoOrderData(nCount).aoOrders(nIndex - 1)
            End If
        Next nCount
        Return aoOrderData
    End Function

    ''' <summary>
    ''' Keeps orders whose entry date falls in the inclusive window. Without bSimulation, an order
    ''' whose exit date falls in the window is kept as well. For a window from day 10 to day 20, a
    ''' trade entering on day 5 and exiting on day 12 is kept only when bSimulation is False. With
    ''' bSimulation, single-element trade plans are also removed.
    ''' </summary>
    Private Function FilterByDateRange(ByVal dMinDate As Date, _
     ByVal dMaxDate As Date, _
     ByVal bSimulation As Boolean, _
     ByVal aoOrderData() As COrderData) As COrderData()
        Dim aoOrders() As COrderRecord
        Dim tOrder As COrderRecord
        Dim nCount As Integer
        Dim nIndex As Integer


        ' Validate.
        If aoOrderData Is Nothing Then Return Nothing

        ' Filter data by test period.
        For nCount = 0 To aoOrderData.Length - 1
            If Not aoOrderData(nCount) Is Nothing AndAlso _
             Not aoOrderData(nCount).aoOrders Is Nothing AndAlso _
             aoOrderData(nCount).aoOrders.Length > 0 Then

                ' Create a copy of the order records for this symbol.
                ReDim aoOrders(aoOrderData(nCount).aoOrders.Length - 1)

                For nIndex = 0 To aoOrderData(nCount).aoOrders.Length - 1
                    If Not aoOrderData(nCount).aoOrders(nIndex) Is Nothing Then
                        aoOrders(nIndex) = aoOrderData(nCount).aoOrders(nIndex).Clone()
                    End If
                Next nIndex

                ' Filter based on test period.
                nIndex = 0
                For Each tOrder In aoOrders
                    If bSimulation AndAlso tOrder.aoOrderTradePlan IsNot Nothing AndAlso _
                     tOrder.aoOrderTradePlan.Length = 1 Then Continue For 'Exclude simulation-only orders from all counts except number of simulation orders.

                    If (tOrder.dEntryDate >= dMinDate) And (tOrder.dEntryDate <= dMaxDate) Then
                        aoOrderData(nCount).aoOrders(nIndex) = tOrder
                        nIndex += 1

                    ElseIf (Not bSimulation) AndAlso _
                        tOrder.dExitDate >= dMinDate AndAlso _
                        tOrder.dExitDate <= dMaxDate Then
                        aoOrderData(nCount).aoOrders(nIndex) = tOrder
                        nIndex += 1
                    End If
                Next tOrder

                ' Shorten array if necessary.
                If aoOrderData(nCount).aoOrders.Length <> nIndex Then _
                          ReDim Preserve aoOrderData(nCount).aoOrders(nIndex - 1)
            End If
        Next nCount
        Return aoOrderData
    End Function

    ''' <summary>
    ''' BOTH passes everything through. Otherwise an order stays when IsLong agrees with the
    ''' request, so any type other than LONG keeps the non-long orders.
    ''' </summary>
    Private Function FilterByOrderType(ByVal nOrderType As enuTradeTypes, ByVal aoOrderData() As COrderData) As COrderData()
        Dim aoOrders() As COrderRecord
        Dim tOrder As COrderRecord
        Dim nCount, nIndex As Integer


        ' Validate.
        If aoOrderData Is Nothing Then Return Nothing

        ' Filter data by order type.
        If nOrderType <> enuTradeTypes.BOTH Then
            For nCount = 0 To aoOrderData.Length - 1
                If Not aoOrderData(nCount) Is Nothing AndAlso _
                 Not aoOrderData(nCount).aoOrders Is Nothing AndAlso _
                 aoOrderData(nCount).aoOrders.Length > 0 Then

                    ' Create a copy of the order records for this symbol.
                    ReDim aoOrders(aoOrderData(nCount).aoOrders.Length - 1)
                    For nIndex = 0 To aoOrderData(nCount).aoOrders.Length - 1
                        If Not aoOrderData(nCount).aoOrders(nIndex) Is Nothing Then
                            aoOrders(nIndex) = aoOrderData(nCount).aoOrders(nIndex).Clone()
                        End If
                    Next nIndex

                    ' Return only those orders with this type.
                    nIndex = 0
                    For Each tOrder In aoOrders
                        If tOrder.IsLong = (nOrderType = enuTradeTypes.LONG) Then
                            aoOrderData(nCount).aoOrders(nIndex) = tOrder
                            nIndex += 1
                        End If
                    Next tOrder

                    ' Shorten array if necessary.
                    If aoOrderData(nCount).aoOrders.Length <> nIndex Then _
                     ReDim Preserve aoOrderData(nCount).aoOrders(nIndex - 1)
                End If
            Next nCount
        End If
        Return aoOrderData
    End Function


    ''' <summary>
    ''' Keeps orders whose nADV is at least the level, so a level of 70 keeps 70 and 85 but drops
    ''' 69. Level 0 returns the data unchanged.
    ''' </summary>
    Private Function FilterByAdvisor(ByVal nAdvisorLevel As Integer, ByVal aoOrderData() As COrderData) As COrderData()
        Dim aoOrders() As COrderRecord
        Dim tOrder As COrderRecord
        Dim nCount, nIndex As Integer


        ' Validate.
        If aoOrderData Is Nothing Then Return Nothing
        If nAdvisorLevel = 0 Then Return aoOrderData

        ' Filter data by order type.
        For nCount = 0 To aoOrderData.Length - 1
            If Not aoOrderData(nCount) Is Nothing AndAlso Not aoOrderData(nCount).aoOrders Is Nothing AndAlso (aoOrderData(nCount).aoOrders.Length > 0) Then

                ' Create a copy of the order records for this symbol.
                ReDim aoOrders(aoOrderData(nCount).aoOrders.Length - 1)
                For nIndex = 0 To aoOrderData(nCount).aoOrders.Length - 1
                    If Not aoOrderData(nCount).aoOrders(nIndex) Is Nothing Then
                        aoOrders(nIndex) = aoOrderData(nCount).aoOrders(nIndex).Clone()
                    End If
                Next nIndex

                ' Return only those orders with this type.
                nIndex = 0
                For Each tOrder In aoOrders
                    'Filters everything by what's higher/lower than the Advisor's cutoff level.
                    If tOrder.nADV >= nAdvisorLevel Then
                        aoOrderData(nCount).aoOrders(nIndex) = tOrder
                        nIndex += 1
                    End If
                Next tOrder

                ' Shorten array if necessary.
                If aoOrderData(nCount).aoOrders.Length <> nIndex Then _
                 ReDim Preserve aoOrderData(nCount).aoOrders(nIndex - 1)
            End If
        Next nCount
        Return aoOrderData
    End Function

    ''' <summary>
    ''' Reads the whole OrderData blob with one GetChunk of FieldSize bytes and deserializes it
    ''' through the condition manager. A null field returns Nothing, which then sits in the buffer
    ''' as a Nothing entry.
    ''' </summary>
    Private Function GetOrderData(ByVal oDataField As dao.Field) As COrderData
        Dim oStream As System.IO.MemoryStream
        Dim oReader As System.IO.BinaryReader
        Dim tOrderData As New COrderData()
        Dim nLen As Integer
        Dim abData() As Byte = Nothing


        ' Validate.
        If IsDBNull(CType(oDataField, dao._Field).Value) Or CType(oDataField, dao._Field).Value Is Nothing Then Return Nothing

        nLen = CType(oDataField, dao._Field).FieldSize
        abData = CType(oDataField, dao._Field).GetChunk(0, nLen)

        oStream = New System.IO.MemoryStream(CType(abData, Byte()))
        oReader = New System.IO.BinaryReader(oStream)
        Call tOrderData.FromBinary(oReader, moConditionMgr)
        oReader.Close()
        Return tOrderData
    End Function

    ''' <summary>
    ''' Inserts or updates the current symbol's row. With no row for SymbolIndex, it adds one and
    ''' sets the key; otherwise it edits the existing row, so repeated saves replace that symbol's
    ''' blob. When the data holds no orders, nothing is written and any existing row stays as it
    ''' was.
    ''' </summary>
    Private Sub SaveOrderData(ByVal tOrderData As COrderData)
        Dim oRS As dao.Recordset
        Dim sSQL As String


        ' Validate.
        If tOrderData.aoOrders Is Nothing OrElse tOrderData.aoOrders.Length <= 0 Then
            Exit Sub
        End If

        ' Open a record for this order.
        sSQL = "Select * From [" & SQLFixup(msTableName) & "] " _
         & "Where [SymbolIndex] = " & moSymbolMgr.SymbolIndex
        oRS = moDBResults.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)
        Try
            ' Check for update.
            If oRS.EOF Then
                ' A new row needs its primary key set before Update, and the key is taken from the
                ' symbol manager's current symbol.
                oRS.AddNew()
                oRS.Fields("SymbolIndex").Value = moSymbolMgr.SymbolIndex
            Else
                oRS.Edit()
            End If

            ' Save data.
            Call SaveOrderDataToBinary(tOrderData, oRS.Fields("OrderData"))

            ' Save record.
            oRS.Update(, False)
        Finally
            oRS.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Serializes to memory, clears the field, then appends CHUNK_SIZE pieces, with the last piece
    ''' cut to the remainder. Position drives the loop, so each byte is written exactly once.
    ''' </summary>
    Private Sub SaveOrderDataToBinary(ByVal tOrderData As COrderData, ByVal oField As dao.Field)
        Dim oStream As System.IO.MemoryStream
        Dim oWriter As System.IO.BinaryWriter
        Dim nLen As Integer = CHUNK_SIZE
        Dim abData() As Byte


        ' Validate.
        If tOrderData.aoOrders Is Nothing OrElse _
         tOrderData.aoOrders.Length = 0 Then Exit Sub

        oStream = New System.IO.MemoryStream()
        oWriter = New System.IO.BinaryWriter(oStream)
        Call tOrderData.ToBinary(oWriter, moConditionMgr)
        oStream.Position = 0
        ' Clearing the field first makes AppendChunk build a new value, instead of extending the
        ' old blob on an edited row.
        CType(oField, dao._Field).Value = Nothing
        Do Until oStream.Position >= oStream.Length
            ' Allocate room for the next chunk.
            If oStream.Position + nLen > oStream.Length Then nLen = oStream.Length - oStream.Position
            ReDim abData(nLen - 1)

            ' Read the next chunk.
            oStream.Read(abData, 0, nLen)
            CType(oField, dao._Field).AppendChunk(abData)
        Loop
        oStream.Close()
    End Sub

    ''' <summary>
    ''' Creates one row per SymbolIndex, the primary key, with the serialized COrderData in an IMAGE
    ''' column. The name is used as given, so callers pass one already built with SafeTableName.
    ''' </summary>
    Private Sub CreateOrdersTable(ByVal sTableName As String)
        Dim sSQL As String

        ' Get a new strategy database.
        sSQL = "CREATE TABLE [" & sTableName & "] (" _
         & "[SymbolIndex]  INT NOT NULL, " _
         & " [OrderData]    IMAGE, " _
         & " Primary Key ([SymbolIndex]))"
        moDBResults.Execute(sSQL)
    End Sub

    ''' <summary>
    ''' Scans TableDefs by name, ignoring case, and returns False when no table matches. Callers
    ''' refresh the collection before calling.
    ''' </summary>
    Private Shared Function TableExists(ByVal oDB As dao.Database, ByVal sTableName As String) As Boolean
        Dim nTable As Integer

        For nTable = 0 To oDB.TableDefs.Count - 1
            If StrComp(CType(oDB.TableDefs(nTable), dao.TableDef).Name, _
             sTableName, CompareMethod.Text) = 0 Then
                Return True
            End If
        Next nTable
    End Function

    ' Calculates the net profit/loss in terms of $s from a trade.
    Public Shared Function CalculateProfit( _
     ByVal aoOrderTradePlan() As COrderTradePlan, ByVal nMainSymbolType As enuSymbolType, _
     ByVal dMainPriceFactor As Double, _
     ByVal bNet As Boolean, ByVal bWeighted As Boolean) As Single
        ' Sums the cash flow of every trade plan entry as -quantity x price x factor. Buying 100
        ' at 10 gives -1000 and selling -100 at 12 gives +1200, a profit of 200. Main-symbol
        ' entries use the given type and factor, while other entries use their own symbol's.
        ' Futures use each entry's own dPriceFactor. With bNet, the summed commissions are
        ' subtracted at the end.
        Dim dTotal, dCurrent As Double
        Dim nSymbolTypeT As enuSymbolType
        Dim dPriceFactorT As Double
        Dim nCount As Integer
        Dim tOrderTradePlan As COrderTradePlan
        Dim fCommissions As Single = 0.0F
        Dim dExchangeRate As Double

        ' Validate.
        If aoOrderTradePlan Is Nothing OrElse _
        aoOrderTradePlan.Length <= 0 Then Return 0.0F

        For nCount = 0 To aoOrderTradePlan.Length - 1
            tOrderTradePlan = aoOrderTradePlan(nCount)

            ' Determine if this is a primary or secondary symbol.
            If tOrderTradePlan.bMainSymbol Then
                nSymbolTypeT = nMainSymbolType
                dPriceFactorT = dMainPriceFactor
            Else
                nSymbolTypeT = tOrderTradePlan.oTradeOnSymbolX.nSymbolType
                dPriceFactorT = tOrderTradePlan.oTradeOnSymbolX.dblPriceFactor
                If tOrderTradePlan.oTradeOnSymbolX.nSymbolType = enuSymbolType.TSFund Then
                End If
            End If

            ' Get commissions.
            If bNet Then fCommissions += tOrderTradePlan.fCommissions

            ' Buy and sell with appropriate multipliers.
            If nSymbolTypeT = enuSymbolType.Futures Then
                ' If the type is futures symbol then multiply price with Price factor and quantity
                dCurrent = -tOrderTradePlan.fQuantity * tOrderTradePlan.fPrice * tOrderTradePlan.dPriceFactor
            Else
                dCurrent = -tOrderTradePlan.fQuantity * tOrderTradePlan.fPrice * dPriceFactorT
            End If

            ' Get exchange rate of current trade
            dExchangeRate = aoOrderTradePlan(nCount).fExchangeRate

            ' Add in profit/loss.
            dTotal += dCurrent
        Next nCount

        ' Reset P/L based on QutoeCurrence
        If aoOrderTradePlan(0).nSymbolType = enuSymbolType.Forex Then
            ' For a Forex plan whose first symbol falls into these currency-indicator cases
            ' against USD, the total is divided by the exchange rate of the last entry read in the
            ' loop.
            Select Case ForexGlobalCurrencyIndicator(aoOrderTradePlan(0).sSymbol, "USD")
                Case enuGlobalCurrencyIndicator.DefaultCurrentPrimarySymbol, enuGlobalCurrencyIndicator.OtherCurrentPrimarySymbol
                    dTotal /= dExchangeRate
            End Select
        End If

        ' Remove commissions.
        dTotal -= fCommissions
        Return dTotal
    End Function

    ' Calculates the biggest amount that was invested (based on long positions).
    Public Shared Function LargestInvestment(ByVal aoOrderTradePlan() As COrderTradePlan, ByVal bWeighted As Boolean) As Single
        ' Returns, over all steps, the largest sum of absolute open quantities across legs; open
        ' quantities of 100 and -50 at a step give 150. Only quantities count, not prices. A
        ' Nothing plan returns 1, and with bWeighted the result is at least 1.
        Dim fInvestment As Single = 0.0F
        Dim fLargestInv As Single
        Dim nCount As Integer
        Dim afQuantity()() As Single = Nothing 'Multiply this by appropriate price and price factor.


        ' Validate.
        If aoOrderTradePlan Is Nothing Then Return 1.0F

        ' Calculate total value exposed to market.
        If bWeighted Then fLargestInv = 1
        GetClosableQuantityForEachLegPerStep(aoOrderTradePlan, afQuantity)

        For nCount = 0 To afQuantity.GetLength(0) - 1
            fInvestment = 0.0F
            If Not afQuantity(nCount) Is Nothing Then
                For nIndex As Integer = 0 To afQuantity(nCount).Length - 1
                    'a long position.  so negative quantity means you're long 
                    fInvestment += System.Math.Abs(afQuantity(nCount)(nIndex))
                Next nIndex
            End If
            ' Compute largest.
            If fLargestInv < fInvestment Then fLargestInv = fInvestment
        Next nCount
        Return fLargestInv
    End Function

    ' Return the net quantity of securities which are still held open, for each step.
    Public Shared Sub GetClosableQuantityForEachLegPerStep(ByVal aoOrderTradePlan() As COrderTradePlan, ByRef anQuantity()() As Single)
        ' Builds a steps by legs table of running quantities. A row is created at the first entry
        ' of its step, with one zero cell per leg. Each entry then adds its own quantity plus the
        ' previous step's value for its leg. Leg IDs index the row directly, so they must run from
        ' 0 to the leg count minus 1. Leg 0 buying 100 at step 0 and selling -40 at step 1 gives
        ' rows [100] and [60].
        Dim oSortedListOfOrderTradePlans As SortedList(Of Short, COrderTradePlan())
        Dim nStep As Integer
        Dim nTotalSteps As Integer
        Dim nIndex As Integer
        Dim nLegID As Integer


        'Clear previous results.
        anQuantity = Nothing

        If aoOrderTradePlan Is Nothing Then Exit Sub
        oSortedListOfOrderTradePlans = GetOrderTradplanGroupedByLegID(aoOrderTradePlan)

        ' Total steps is the highest nStep plus one, so step numbers index the rows directly.
        ' Steps without entries stay Nothing.
        nTotalSteps = GetTotalSteps(aoOrderTradePlan)
        ReDim anQuantity(nTotalSteps - 1)

        For nIndex = 0 To aoOrderTradePlan.Length - 1
            If aoOrderTradePlan(nIndex) Is Nothing Then Continue For

            nStep = aoOrderTradePlan(nIndex).nStep
            nLegID = aoOrderTradePlan(nIndex).nLegID

            If Not anQuantity(nStep) Is Nothing Then 'If the row is already allocated
                'code to find the cumulative till the step
                If (nStep > 0) AndAlso anQuantity(nStep - 1) IsNot Nothing Then
                    anQuantity(nStep)(nLegID) += anQuantity(nStep - 1)(nLegID)
                End If
                anQuantity(nStep)(nLegID) += aoOrderTradePlan(nIndex).fQuantity
            Else
                anQuantity(nStep) = New Single(oSortedListOfOrderTradePlans.Count - 1) {} 'for adding the new row and setting as zero.

                'code to find the cumulative till the step
                If (nStep > 0) AndAlso anQuantity(nStep - 1) IsNot Nothing Then
                    anQuantity(nStep)(nLegID) += anQuantity(nStep - 1)(nLegID)
                End If

                anQuantity(nStep)(nLegID) += aoOrderTradePlan(nIndex).fQuantity

            End If
        Next nIndex
    End Sub

    ' Return the net quantity of securities which are still held open as of nAtStep.
    Public Shared Sub GetClosableQuantityForEachLegAtStep(ByVal aoOrderTradePlan() As COrderTradePlan, ByVal nAtStep As Integer, ByRef afQuantity() As Single)
        ' Same running totals, but entries after nAtStep are ignored and only row nAtStep is
        ' returned. afQuantity stays Nothing when that row was never created.
        Dim oSortedListOfOrderTradePlans As SortedList(Of Short, COrderTradePlan())
        Dim nTotalSteps As Integer
        Dim nStep As Integer
        Dim nLegID As Integer
        Dim nIndex As Integer
        Dim afQuantityt()() As Single = Nothing 'Quantities per step; only the row at nAtStep is returned.


        'Clear previous results.
        afQuantity = Nothing


        If aoOrderTradePlan Is Nothing Then Exit Sub
        oSortedListOfOrderTradePlans = GetOrderTradplanGroupedByLegID(aoOrderTradePlan)

        nTotalSteps = GetTotalSteps(aoOrderTradePlan)
        ReDim afQuantityt(nTotalSteps - 1)

        For nIndex = 0 To aoOrderTradePlan.Length - 1
            If aoOrderTradePlan(nIndex) Is Nothing Then Continue For

            nStep = aoOrderTradePlan(nIndex).nStep
            nLegID = aoOrderTradePlan(nIndex).nLegID
            If nStep > nAtStep Then Continue For

            If Not afQuantityt(nStep) Is Nothing Then 'If the row is already allocated
                'code to find the cumulative till the step
                If (nStep > 0) Then
                    afQuantityt(nStep)(nLegID) += afQuantityt(nStep - 1)(nLegID)
                End If
                afQuantityt(nStep)(nLegID) += aoOrderTradePlan(nIndex).fQuantity
            Else
                afQuantityt(nStep) = New Single(oSortedListOfOrderTradePlans.Count - 1) {} 'for adding the new row and setting as zero.
                'code to find the cumulative till the step
                If nStep > 0 Then
                    afQuantityt(nStep)(nLegID) += afQuantityt(nStep - 1)(nLegID)
                End If

                afQuantityt(nStep)(nLegID) += aoOrderTradePlan(nIndex).fQuantity
            End If
        Next nIndex

        ' Return last row
        If afQuantityt IsNot Nothing Then
            If afQuantityt.Length >= nAtStep + 1 Then
                afQuantity = afQuantityt(nAtStep)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Highest nStep plus one, ignoring Nothing entries: steps 0, 1 and 2 give 3.
    ''' </summary>
    Private Shared Function GetTotalSteps(ByVal aoOrderTradeplan() As COrderTradePlan) As Integer
        Dim nCount As Integer
        Dim nTotalSteps As Integer = 0
        For nCount = 0 To aoOrderTradeplan.Length - 1
            If aoOrderTradeplan(nCount) IsNot Nothing Then
                If aoOrderTradeplan(nCount).nStep > nTotalSteps Then nTotalSteps = aoOrderTradeplan(nCount).nStep
            End If
        Next
        Return nTotalSteps + 1
    End Function

    ''' <summary>
    ''' Without a trade plan, the order's stored net or gross percentage is divided by 100 to give a
    ''' fraction. With a plan, the plan-based overload computes it.
    ''' </summary>
    Public Shared Function CalculateProfitPercent(ByVal oOrder As COrderStrategy, _
     ByVal sSymbol As String, _
     ByVal sCountry As String, _
     ByVal sExchange As String, _
     ByVal nSymbolType As enuSymbolType, _
     ByVal dPriceFactor As Double, _
     ByVal dMargin As Double, _
     ByVal bNet As Boolean) As Single
        ' New Profit % calculation, based on scale in/out and options 
        ' trade plan and Net/Gross is set.  
        ' HAVE TO DECIDE ABOUT THE ORDER OF TRADEPLAN FOR OPTIONS.

        ' Calculate depending on the trade plan.

        If oOrder.aoOrderTradePlan Is Nothing OrElse oOrder.aoOrderTradePlan.Length <= 0 Then
            If bNet Then
                Return oOrder.fProfitPctNet / 100.0F
            Else
                Return oOrder.fProfitPctGross / 100.0F
            End If

        Else
            Return COrders.CalculateProfitPercent(oOrder.aoOrderTradePlan, _
             sSymbol, sCountry, sExchange, nSymbolType, dPriceFactor, dMargin, bNet)
        End If
    End Function

    ' Calculate the net or gross profit percentage from a list of TradePlan records.
    ' Important: the calculation in VB6 is weighted by total investment per step, this
    ' was not coutned into account here, because this overload of CalculateProfitPercent
    ' is only used by Dynamic Scans, where the multi-step strategies are never used.
    ' The sub-function COrders.CalculateProfit is called weighted.

    Public Shared Function CalculateProfitPercent(ByVal aoOrderTradePlan() As COrderTradePlan, _
     ByVal sSymbol As String, _
     ByVal sCountry As String, _
     ByVal sExchange As String, _
     ByVal nSymbolType As enuSymbolType, _
     ByVal dPriceFactor As Double, _
     ByVal dMargin As Double, _
     ByVal bNet As Boolean) As Single
        ' Returns a fraction of the margin, not a percentage. The margin comes from
        ' CTradeStats.Margin with a factor of 1.0 and the given symbol identity.
        Dim fPct As Single
        Dim fTotalTrans As Single


        ' Validate.
        If aoOrderTradePlan Is Nothing OrElse aoOrderTradePlan.Length <= 0 Then
            Return 0
        End If

        ' Get largest amount of money exposed to market.
        fTotalTrans = CTradeStats.Margin(aoOrderTradePlan, 1.0F, sSymbol, sCountry, sExchange)
        If fTotalTrans = 0.0F Then Return 0.0F


        ' Get the weight, which is quantity of the first trade.
        If aoOrderTradePlan(0).fQuantity = 0.0F Then Return 0.0F

        ' Compute the percentage based on the ratio of Profit/Loss:Total Invested.
        ' The margin counts every share, so profit over margin is the fraction gained: a profit
        ' of 200 on a margin of 1000 gives 0.2. A zero margin or zero first quantity returns 0.
        fPct = CalculateProfit(aoOrderTradePlan, nSymbolType, dPriceFactor, bNet, True) 'weighted by investmemt
        Return fPct / fTotalTrans
    End Function

    ''' <summary>
    ''' Uses the same stored-percentage fallback as CalculateProfitPercent and otherwise forwards to
    ''' the unweighted plan overload.
    ''' </summary>
    Public Shared Function CalculateProfitPercentUnWeighted(ByVal oOrder As COrderStrategy, _
     ByVal sSymbol As String, _
     ByVal sCountry As String, _
     ByVal sExchange As String, _
     ByVal nSymbolType As enuSymbolType, _
     ByVal dPriceFactor As Double, _
     ByVal dMargin As Double, _
     ByVal bNet As Boolean) As Single
        ' New Profit % calculation, based on scale in/out and options 
        ' trade plan and Net/Gross is set.  
        ' HAVE TO DECIDE ABOUT THE ORDER OF TRADEPLAN FOR OPTIONS.

        ' Calculate depending on the trade plan.

        If oOrder.aoOrderTradePlan Is Nothing OrElse oOrder.aoOrderTradePlan.Length <= 0 Then
            If bNet Then
                Return oOrder.fProfitPctNet / 100.0F
            Else
                Return oOrder.fProfitPctGross / 100.0F
            End If

        Else
            Return COrders.CalculateProfitPercentUnWeighted(oOrder.aoOrderTradePlan, _
             sSymbol, sCountry, sExchange, nSymbolType, dPriceFactor, dMargin, bNet)
        End If
    End Function

    ' Calculate the Net P/L of Weighted so it can be fed into EPR
    Public Shared Function CalculateProfitPercentUnWeighted(ByVal aoOrderTradePlan() As COrderTradePlan, _
     ByVal sSymbol As String, _
     ByVal sCountry As String, _
     ByVal sExchange As String, _
     ByVal nSymbolType As enuSymbolType, _
     ByVal dPriceFactor As Double, _
     ByVal dMargin As Double, _
     ByVal bNet As Boolean) As Single
        ' Same computation as the weighted overload, except CalculateProfit is called with
        ' bWeighted False.
        Dim fPct As Single
        Dim fTotalTrans As Single


        ' Validate.
        If aoOrderTradePlan Is Nothing OrElse aoOrderTradePlan.Length <= 0 Then
            Return 0
        End If

        ' Get largest amount of money exposed to market.
        fTotalTrans = CTradeStats.Margin(aoOrderTradePlan, 1.0F, sSymbol, sCountry, sExchange)

        If fTotalTrans = 0.0F Then Return 0.0F

        ' Get the weight, which is quantity of the first trade.
        If aoOrderTradePlan(0).fQuantity = 0.0F Then Return 0.0F

        ' Compute the percentage based on the ratio of Profit/Loss:Total Invested.
        ' Calculates unweighted.
        fPct = CalculateProfit(aoOrderTradePlan, nSymbolType, dPriceFactor, bNet, False)
        Return fPct / fTotalTrans
    End Function

    ' Optimal Alpha is calculated using the high of the highest highest price and the low of 
    ' lowest lowest signals.  Access this data from
    ' the high and low buffers in order to improve performance.
    Public Shared Function HighestHigh(ByVal oOrder As COrderStrategy, ByVal oDP As CNSDPBase) As Single
        ' Finds the highest combined value over the bars from entry to exit. Without a trade plan,
        ' it is the provider's highest high. With a plan, each bar's value is the sum over legs of
        ' the first entry's quantity times the bar high. The main symbol's high comes from the
        ' provider, and other legs use a historical option contract from the provider's option
        ' data.
        Dim nIndex As Integer
        Dim fMaxHigh As Single
        Dim fNextHigh As Single
        Dim oOptionContract As IOptionContract = Nothing


        Dim oSortedListOfOrderTradePlans As SortedList(Of Short, COrderTradePlan) = GetSecurityByLegID(oOrder)
        If oSortedListOfOrderTradePlans Is Nothing Then
            fMaxHigh = oDP.High(oOrder.nEntryRec)
            For nIndex = oOrder.nEntryRec + 1 To oOrder.nExitRec
                If oDP.High(nIndex) > fMaxHigh Then fMaxHigh = oDP.High(nIndex)
            Next nIndex
        Else
            fMaxHigh = 0
            For nIndex = oOrder.nEntryRec To oOrder.nExitRec
                fNextHigh = 0
                For nLegID As Integer = 0 To oSortedListOfOrderTradePlans.Count - 1
                    If oSortedListOfOrderTradePlans.Values(nLegID).bMainSymbol Then
                        fNextHigh += oDP.High(nIndex) * oSortedListOfOrderTradePlans.Values(nLegID).fQuantity
                    Else
                        If oOptionContract Is Nothing AndAlso Not oDP.OptionData Is Nothing Then
                            oOptionContract = oDP.OptionData.GetHistOptionContract(oSortedListOfOrderTradePlans.Values(nLegID).oTradeOnSymbolX.sSymbol)
                        End If
                        If Not oOptionContract Is Nothing Then
                            fNextHigh += oOptionContract.HistHigh(oDP, nIndex) * oSortedListOfOrderTradePlans.Values(nLegID).fQuantity
                        End If
                    End If
                Next nLegID
                If fMaxHigh < fNextHigh Then fMaxHigh = fNextHigh
            Next nIndex
        End If
        Return fMaxHigh
    End Function

    ''' <summary>
    ''' Returns one representative trade plan entry per leg, the first met for each leg ID, sorted
    ''' by leg ID. Nothing comes back when the order has no plan.
    ''' </summary>
    Private Shared Function GetSecurityByLegID(ByVal oOrder As COrderStrategy) As SortedList(Of Short, COrderTradePlan)
        Dim oSortedListOfOrderTradePlans As New SortedList(Of Short, COrderTradePlan)
        Dim nIndex As Integer
        If oOrder.aoOrderTradePlan Is Nothing OrElse oOrder.aoOrderTradePlan.Length = 0 Then Return Nothing
        Dim tOrderTradePlan As COrderTradePlan
        For nIndex = 0 To oOrder.aoOrderTradePlan.Length - 1
            tOrderTradePlan = oOrder.aoOrderTradePlan(nIndex)
            If Not oSortedListOfOrderTradePlans.ContainsKey(tOrderTradePlan.nLegID) Then
                oSortedListOfOrderTradePlans.Add(tOrderTradePlan.nLegID, oOrder.aoOrderTradePlan(nIndex))
            End If
            tOrderTradePlan = Nothing
        Next
        Return oSortedListOfOrderTradePlans
    End Function

    ''' <summary>
    ''' Same as the COrderStrategy overload, but reads the trade plan of a stored COrderRecord.
    ''' </summary>
    Friend Shared Function GetSecurityByLegID(ByVal oOrder As COrderRecord) As SortedList(Of Short, COrderTradePlan)
        Dim oSortedListOfOrderTradePlans As New SortedList(Of Short, COrderTradePlan)
        Dim nIndex As Integer
        If oOrder.aoOrderTradePlan Is Nothing OrElse oOrder.aoOrderTradePlan.Length = 0 Then Return Nothing
        Dim tOrderTradePlan As COrderTradePlan
        For nIndex = 0 To oOrder.aoOrderTradePlan.Length - 1
            tOrderTradePlan = oOrder.aoOrderTradePlan(nIndex)
            If Not oSortedListOfOrderTradePlans.ContainsKey(tOrderTradePlan.nLegID) Then
                oSortedListOfOrderTradePlans.Add(tOrderTradePlan.nLegID, oOrder.aoOrderTradePlan(nIndex))
            End If
            tOrderTradePlan = Nothing
        Next
        Return oSortedListOfOrderTradePlans
    End Function

    ''' <summary>
    ''' Groups all non-Nothing plan entries by leg ID, in ascending key order, keeping each leg's
    ''' entries in their original order. An empty or Nothing input returns Nothing.
    ''' </summary>
    Private Shared Function GetOrderTradplanGroupedByLegID(ByVal aoOrderTradeplan() As COrderTradePlan) As SortedList(Of Short, COrderTradePlan())
        Dim oSortedListOfArrayList As New SortedList(Of Short, ArrayList)
        Dim oSortedListOfOrderTradePlans As New SortedList(Of Short, COrderTradePlan())
        Dim nItem As Integer
        If aoOrderTradeplan Is Nothing OrElse aoOrderTradeplan.Length = 0 Then Return Nothing

        For nItem = 0 To aoOrderTradeplan.Length - 1
            If aoOrderTradeplan(nItem) Is Nothing Then Continue For
            If oSortedListOfArrayList.ContainsKey(aoOrderTradeplan(nItem).nLegID) Then
                Dim oArrayList As ArrayList = oSortedListOfArrayList(aoOrderTradeplan(nItem).nLegID)
                oArrayList.Add(aoOrderTradeplan(nItem))
            Else
                Dim oArrayList As New ArrayList
                oArrayList.Add(aoOrderTradeplan(nItem))
                oSortedListOfArrayList.Add(aoOrderTradeplan(nItem).nLegID, oArrayList)
            End If
        Next

        For nItem = 0 To oSortedListOfArrayList.Count - 1
            Dim aoLegTradePlans(oSortedListOfArrayList.Values(nItem).Count - 1) As COrderTradePlan
            ' ToArray with the element type produces a typed array, which replaces the one sized
            ' on the line above.
            aoLegTradePlans = oSortedListOfArrayList.Values(nItem).ToArray(GetType(COrderTradePlan))
            oSortedListOfOrderTradePlans.Add(oSortedListOfArrayList.Keys(nItem), aoLegTradePlans)
        Next

        Return oSortedListOfOrderTradePlans
    End Function


    ' Optimal Alpha is calculated using the highest highest price and the lowest lowest signals.  If possible, access
    ' this data instead from the high and low buffers in order to improve performance.
    Public Shared Function LowestLow(ByVal oOrder As COrderStrategy, ByVal oDP As CNSDPBase) As Single
        ' Mirror of HighestHigh. Without a plan, it returns the provider's lowest low. With a
        ' plan, it returns the lowest per-bar sum of leg quantity times bar low. The search starts
        ' at Single.MaxValue, so the first bar always replaces it.
        Dim nIndex As Integer
        Dim fMinLow As Single
        Dim oOptionContract As IOptionContract = Nothing
        Dim fNextLow As Single

        Dim oSortedListOfOrderTradePlans As SortedList(Of Short, COrderTradePlan) = GetSecurityByLegID(oOrder)
        If oSortedListOfOrderTradePlans Is Nothing Then
            fMinLow = oDP.Low(oOrder.nEntryRec)
            For nIndex = oOrder.nEntryRec + 1 To oOrder.nExitRec
                If oDP.Low(nIndex) < fMinLow Then fMinLow = oDP.Low(nIndex)
            Next nIndex
        Else
            fMinLow = Single.MaxValue
            For nIndex = oOrder.nEntryRec To oOrder.nExitRec
                fNextLow = 0
                For nLegID As Integer = 0 To oSortedListOfOrderTradePlans.Count - 1
                    If oSortedListOfOrderTradePlans.Values(nLegID).bMainSymbol Then
                        fNextLow += oDP.Low(nIndex) * oSortedListOfOrderTradePlans.Values(nLegID).fQuantity
                    Else
                        If oOptionContract Is Nothing AndAlso Not oDP.OptionData Is Nothing Then
                            oOptionContract = oDP.OptionData.GetHistOptionContract(oSortedListOfOrderTradePlans.Values(nLegID).oTradeOnSymbolX.sSymbol)
                        End If
                        If Not oOptionContract Is Nothing Then
                            fNextLow += oOptionContract.HistLow(oDP, nIndex) * oSortedListOfOrderTradePlans.Values(nLegID).fQuantity
                        End If
                    End If
                Next nLegID
                If fMinLow > fNextLow Then fMinLow = fNextLow
            Next nIndex
        End If
        Return fMinLow
    End Function


    ''' <summary>
    ''' Worst move against the entry, as a percentage. A long entered at 50 with a lowest low of 45
    ''' gives (50 - 45) / 50 = 10. A short entered at 50 with a highest high of 54 gives 8. No
    ''' adverse move, or a non-positive entry value, gives 0.
    ''' </summary>
    Friend Shared Function WDD(ByVal tOrder As COrderRecord, ByVal fHighestHigh As Single, ByVal fLowestLow As Single) As Single
        Dim fCurrentPct As Single

        ' Validate.
        If tOrder.EntryValue <= 0 Then Return 0.0

        ' Calculate the currently exposed $s and check if it is a new worst WDD.
        If tOrder.IsLong Then
            If tOrder.EntryValue - fLowestLow > 0 Then _
             fCurrentPct = (tOrder.EntryValue - fLowestLow) / tOrder.EntryValue
        Else
            If fHighestHigh - tOrder.EntryValue > 0 Then _
             fCurrentPct = Math.Abs((tOrder.EntryValue - fHighestHigh) / tOrder.EntryValue)
        End If

        ' Return final value.
        Return fCurrentPct * 100.0
    End Function

    ''' <summary>
    ''' Captured move over the full high-low range, as a percentage. Entry 50, exit 56, high 60 and
    ''' low 48 give 6 / 12 = 50. The absolute value is taken, so losing trades also score positive.
    ''' Equal high and low give 0.
    ''' </summary>
    Friend Shared Function Efficiency(ByVal tOrder As COrderRecord, ByVal fHighestHigh As Single, ByVal fLowestLow As Single) As Single
        Dim fEfficiency As Single

        'Return 0 if the highest high equals the lowest low
        If fHighestHigh = fLowestLow Then Return 0.0F

        'Calculate the efficiency ratio
        If tOrder.IsLong Then
            fEfficiency = Math.Abs((tOrder.ExitValue - tOrder.EntryValue) / (fHighestHigh - fLowestLow))
        Else
            fEfficiency = Math.Abs((tOrder.EntryValue - tOrder.ExitValue) / (fHighestHigh - fLowestLow))
        End If

        ' Return final value.
        Return fEfficiency * 100.0
    End Function

    'Function used to Calculate largest unrealized gain with current exit strategy
    Friend Shared Function UnrealizedGain(ByVal tOrder As COrderRecord, ByVal fHighestHigh As Single, ByVal fLowestLow As Single) As Single
        ' Peak gain the trade reached beyond what it realized, relative to the entry. A long
        ' entered at 50 and exited at 55, with a highest high of 60, gives (60 - 50) / 50 = 20.
        ' When the realized gain is not below the peak gain, 0 is returned.
        Dim fCurrentPct As Single

        ' Validate.
        If tOrder.EntryValue <= 0 Then Return 0.0F

        ' Calculate the currently exposed unrealized gain and capture the largest.
        If tOrder.IsLong Then
            If tOrder.ExitValue - tOrder.EntryValue < fHighestHigh - tOrder.EntryValue Then _
             fCurrentPct = (fHighestHigh - tOrder.EntryValue) / tOrder.EntryValue
        Else
            If tOrder.EntryValue - tOrder.ExitValue < tOrder.EntryValue - fLowestLow Then _
             fCurrentPct = (tOrder.EntryValue - fLowestLow) / tOrder.EntryValue
        End If

        ' Return final value.
        Return fCurrentPct * 100.0
    End Function

    ''' <summary>
    ''' Per leg, adds the first entry's price x quantity into fEntryPrice and the last entry's into
    ''' fExitPrice, keeping the sign of the quantity. One leg bought 100 at 10 and sold -100 at 12
    ''' gives 1000 and -1200. Both are 0 without a plan.
    ''' </summary>
    Public Shared Sub CalcEntryExitPriceForWholePosition(ByVal oOrderStrategy As COrderStrategy, _
     ByRef fEntryPrice As Single, _
     ByRef fExitPrice As Single)
        Dim oSortedListOfOrderTradePlans As SortedList(Of Short, COrderTradePlan()) = GetOrderTradplanGroupedByLegID(oOrderStrategy.aoOrderTradePlan)
        fEntryPrice = 0.0
        fExitPrice = 0.0
        If oSortedListOfOrderTradePlans Is Nothing OrElse oSortedListOfOrderTradePlans.Count = 0 Then Exit Sub

        Dim aoOrderTradePlan() As COrderTradePlan
        Dim nLegID As Integer
        For nLegID = 0 To oSortedListOfOrderTradePlans.Count - 1
            aoOrderTradePlan = oSortedListOfOrderTradePlans.Values(nLegID)
            fEntryPrice += aoOrderTradePlan(0).fPrice * aoOrderTradePlan(0).fQuantity
            fExitPrice += aoOrderTradePlan(aoOrderTradePlan.Length - 1).fPrice * aoOrderTradePlan(aoOrderTradePlan.Length - 1).fQuantity
        Next nLegID
    End Sub

    ' This function was added to Display Option in Entry and Exit corectly.
    Private Shared Function GetOrderTradeplanIndexByStepAndLegId(ByVal aoOrderTradeplan() As COrderTradePlan, ByVal nStep As Integer, ByVal nLegID As Integer) As Integer
        ' Linear search for the first entry with this leg and step; -1 when none matches.
        Dim nIndex As Integer
        For nIndex = 0 To aoOrderTradeplan.Length - 1
            If aoOrderTradeplan(nIndex).nLegID = nLegID AndAlso _
              aoOrderTradeplan(nIndex).nStep = nStep Then Return nIndex
        Next
        Return -1
    End Function


    ' Calculate the geometric mean of the returns.
    Private Function GeometryMean( _
     ByVal sSymbol As String, _
     ByVal nTestPeriod As enuTestPeriod, _
     ByVal nOrderType As enuTradeTypes) As Single
        ' Collects per-trade profits as fractions (percent / 100) and returns their geometric mean
        ' with factor 1. No orders give 0.
        Dim aoOrderData() As COrderData
        Dim tOrderData As COrderData
        Dim tOrder As COrderRecord
        Dim afData() As Single
        Dim nIndex As Integer


        ' Validate.
        If maoOrderData Is Nothing Then
            Exit Function
        End If

        ' Filter based on input.
        aoOrderData = FilterOrderData( _
         sSymbol, _
         nTestPeriod, _
         nOrderType, _
         False, _
         0)

        ' Accumulate profit data.
        ReDim afData(-1)
        If Not aoOrderData Is Nothing Then
            For Each tOrderData In aoOrderData
                If Not tOrderData.aoOrders Is Nothing Then
                    For Each tOrder In tOrderData.aoOrders
                        ' Get profit in percentage units.
                        If nIndex >= afData.Length Then ReDim Preserve afData(nIndex + 1000)
                        afData(nIndex) = tOrder.PctNetProfit( _
                         tOrderData.sSymbol, tOrderData.sCountry, _
                         tOrderData.sExchange, tOrderData.nSymbolType, _
                         tOrderData.dPriceFactor) / 100.0F
                        nIndex += 1
                    Next tOrder
                End If
            Next tOrderData
        End If
        ' Only the first nIndex values are passed on, so the spare slots left by growing in blocks
        ' of 1000 are ignored.
        Return GeometryMean(afData, nIndex, 1.0F)
    End Function


    ''' <summary>
    ''' Filters by symbol, test period and direction, then hands the orders to the alpha scan.
    ''' </summary>
    Private Function GeometryMeanF( _
     ByVal sSymbol As String, _
     ByVal nTestPeriod As enuTestPeriod, _
     ByVal nOrderType As enuTradeTypes, _
     ByRef fBestAlpha As Single) As Single
        Dim aoOrderData() As COrderData


        ' Validate.
        If maoOrderData Is Nothing Then
            Return 0.0
        End If

        ' Filter based on input.
        aoOrderData = FilterOrderData( _
         sSymbol, _
         nTestPeriod, _
         nOrderType, _
         False, _
         0)

        Return GeometryMeanF(aoOrderData, fBestAlpha)
    End Function

    Private Function GeometryMeanF( _
     ByVal sSymbol As String, _
     ByVal dMinDate As Date, _
     ByVal dMaxDate As Date, _
     ByVal nOrderType As enuTradeTypes, _
     ByRef fBestAlpha As Single) As Single
        ' Filters by date range with simulation handling on, then runs the alpha scan.
        Dim aoOrderData() As COrderData


        ' Validate.
        If maoOrderData Is Nothing Then
            Return 0.0
        End If

        ' Filter based on input.
        aoOrderData = FilterOrderData( _
         sSymbol, _
         dMinDate, _
         dMaxDate, _
         nOrderType, _
         False, _
         0, _
         True)

        Return GeometryMeanF(aoOrderData, fBestAlpha)
    End Function

    ''' <summary>
    ''' Tries alphas from 0 to 10 in 201 steps of 0.05, keeping the one with the largest geometric
    ''' mean of 1 + alpha x return. Alpha 0 gives exactly 1, so the result is at least 1 and
    ''' fBestAlpha is set to at least 0. Only a strictly larger mean moves to a bigger alpha, so
    ''' ties keep the smaller one. No orders return 0 and leave fBestAlpha unchanged.
    ''' </summary>
    Private Function GeometryMeanF(ByVal aoOrderData() As COrderData, ByRef fBestAlpha As Single) As Single
        Dim tOrderData As COrderData
        Dim tOrder As COrderRecord
        Dim afData() As Single
        Dim nIndex As Integer
        Dim nCount As Integer
        Dim fAlpha As Single
        Dim fMean As Single
        Dim fBestMean As Single


        ' Accumulate profit data.
        ReDim afData(-1)
        If Not aoOrderData Is Nothing Then
            For Each tOrderData In aoOrderData
                If Not tOrderData.aoOrders Is Nothing Then
                    For Each tOrder In tOrderData.aoOrders
                        ' Get profit in percentage units.
                        If nCount >= afData.Length Then ReDim Preserve afData(nCount + 1000)
                        afData(nCount) = tOrder.PctNetProfit( _
                         tOrderData.sSymbol, tOrderData.sCountry, _
                         tOrderData.sExchange, tOrderData.nSymbolType, _
                         tOrderData.dPriceFactor) / 100.0F
                        nCount += 1
                    Next tOrder
                End If
            Next tOrderData
        End If

        If nCount = 0 Then Return 0.0
        ReDim Preserve afData(nCount - 1)

        ' Get the best geometric mean over fractions from 0 to 10 in steps of 0.05.
        For nIndex = 0 To 200
            fAlpha = nIndex / 20.0F
            fMean = GeometryMean(afData, nCount, fAlpha)
            If fMean > fBestMean Then
                fBestMean = fMean
                fBestAlpha = fAlpha
            End If
        Next nIndex

        ' Return the best geometric mean.
        Return fBestMean
    End Function

    ' Calculate the geometric mean of the returns.
    Private Function GeometryMean( _
     ByVal afData() As Single, _
     ByVal nNumValues As Integer, _
     ByVal fFactor As Single) As Single
        ' Multiplies 1 + factor x return across trades and takes the nth root. Returns of 0.10 and
        ' -0.05 with factor 1 give sqrt(1.1 x 0.95), about 1.0223; with factor 2 they give
        ' sqrt(1.2 x 0.9), about 1.0392. A running product below zero is set to 0 and the loop
        ' stops.
        Dim fGeometryMean As Single
        Dim nIndex As Integer

        ' Track the gains in account equity based on compounding.
        If nNumValues = 0 Then
            Return 0
        End If

        fGeometryMean = 1
        For nIndex = 0 To nNumValues - 1
            fGeometryMean *= (1 + (fFactor * afData(nIndex)))
            If fGeometryMean < 0.0F Then
                fGeometryMean = 0.0F
                Exit For
            End If
        Next nIndex
        Return fGeometryMean ^ (1 / nNumValues)
    End Function

    Private Function AverageExposure( _
     ByVal sSymbol As String, _
     ByVal nTestPeriod As enuTestPeriod, _
     ByVal nOrderType As enuTradeTypes) As Single
        ' Mean of per-order Exposure over the filtered orders, with 0 when none remain. EPR and
        ' EPROptimal divide bars per year by this value.
        Dim fAverageExposure As Single
        Dim fTotalExposure As Single
        Dim aoOrderData() As COrderData
        Dim tOrderData As COrderData
        Dim tOrder As COrderRecord
        Dim nOrderCount As Integer


        ' Validate.
        If maoOrderData Is Nothing Then
            Exit Function
        End If

        ' Filter based on input.
        aoOrderData = FilterOrderData( _
         sSymbol, _
         nTestPeriod, _
         nOrderType, _
         False, _
         0)

        ' Accumulate exposure values.
        If Not aoOrderData Is Nothing Then
            For Each tOrderData In aoOrderData
                If Not tOrderData.aoOrders Is Nothing Then
                    For Each tOrder In tOrderData.aoOrders
                        fTotalExposure += tOrder.Exposure()
                        nOrderCount += 1
                    Next tOrder
                End If
            Next tOrderData
        End If

        ' Avoid division by zero.
        If nOrderCount = 0 Then
            fAverageExposure = 0.0
        Else
            fAverageExposure = fTotalExposure / nOrderCount
        End If
        Return fAverageExposure
    End Function

End Class
