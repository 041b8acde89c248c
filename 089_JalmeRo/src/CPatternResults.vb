' Stores and retrieves pattern-match results and per-pattern analysis statistics for a symbol. The
' MemoryDatabase flag decides where they live: in an in-process cache keyed by
' CResultSymbolMgr.MakeKey strings, or in the goDBResults DAO database. In database mode the six
' symbol fields map to a SymbolIndex through the SymbolInfo table, and the whole result array for
' that index is one binary blob in PatternResults, written and read through the TypePatternResult
' ToBinary and FromBinary routines. The field mnSymbolIndex carries that index between calls:
' public methods set it through GetSymbolIndex before GetResults(key) or DeleteStat read it, and
' GetStatInfo's database path uses whatever an earlier call left there. In memory mode results
' stay in the cache until SaveMemoryResults writes each cached entry to the database, and turning
' MemoryDatabase off empties the cache, so the flush has to come first.
Imports CallaRo
Imports PelviLix
Imports PrilaVikStoreAPI
Imports EvmeRen

''' <summary>
''' Each instance has its own cache and its own current symbol index, while every database path goes
''' through goDBResults.
''' </summary>
Friend Class CPatternResults

#Region "Storage Constants"
    ''' <summary>
    ''' Table holding one row per SymbolIndex, with the symbol's entire result array in the
    ''' PatternData blob field.
    ''' </summary>
    Private Const PATTERNS_TABLE As String = "PatternResults"
    ''' <summary>
    ''' Index on PatternResults used by Seek with the single SymbolIndex key in SaveMemoryResults
    ''' and DeleteResultsByPattern.
    ''' </summary>
    Private Const PATTERNS_INDEX As String = "PK_SymbolIndex"
    ''' <summary>
    ''' Largest number of bytes appended to the blob per AppendChunk call in the database
    ''' SaveResults; only the final chunk can be shorter.
    ''' </summary>
    Private Const CHUNK_SIZE As Integer = 16384
    Public Const ANALYSIS_TABLE As String = "PatternAnalysis"
    ''' <summary>
    ''' Suffix appended to a table name to form the index name that Seek uses, e.g.
    ''' PatternAnalysis_SEEK_RESULTS, which is sought on SymbolIndex and pattern name, or
    ''' SymbolInfo_SEEK_RESULTS, which is sought on the six symbol fields.
    ''' </summary>
    Public Const INDEX_NAME_SEEK As String = "_SEEK_RESULTS"
    Private Const DB_EXT As String = ".otd"
    Private Const RESULTS_FOLDER As String = "\Results\"
    ''' <summary>
    ''' Suffixes appended to ANALYSIS_TABLE to name the stored insert and delete queries for
    ''' analysis statistics, e.g. PatternAnalysis_INSERT_STAT.
    ''' </summary>
    Private Const QUERYDEF_INSERT As String = "_INSERT_STAT"
    Private Const QUERYDEF_DELETE As String = "_DELETE_STATS"

    ''' <summary>
    ''' Suffix appended to SYMBOL_INFO_TABLE to name the stored query that InsertSymbolInfo
    ''' executes.
    ''' </summary>
    Private Const QUERYDEF_INSERT_SYM As String = "_INSERT_SYMBOL"
    Private Const QUERYDEF_DELETE_SYM As String = "_DELETE_SYMBOL"
    ''' <summary>
    ''' Table that maps the six symbol fields to a SymbolIndex; it is also joined in the
    ''' cross-symbol query and in the delete-by-symbol statements.
    ''' </summary>
    Private Const SYMBOL_INFO_TABLE As String = "SymbolInfo"

    Private Const QUERYDEF_DELETE_PC As String = "_DELETE_SYMBOL_PC"

    ''' <summary>
    ''' When True, results and statistics are held only in moCache until SaveMemoryResults runs;
    ''' when False, the methods read and write goDBResults directly.
    ''' </summary>
    Private mbMemoryDatabase As Boolean = False
    Private mnNumPatterns As Integer
    ''' <summary>
    ''' Index of the symbol most recently resolved by GetSymbolIndex: -1 in memory mode, 0 when no
    ''' database is open or no row could be found. Database reads in GetResults(key), DeleteStat and
    ''' GetStatInfo use this value instead of their own arguments.
    ''' </summary>
    Private mnSymbolIndex As Integer
    ''' <summary>
    ''' Cache of CPatternResult objects keyed by MakeKey strings; every access in this class is
    ''' wrapped in SyncLock on the cache object itself.
    ''' </summary>
    Private moCache As New CDataCache(1000)

#End Region

#Region "Constructors/Destructors"
    Friend Sub New()

    End Sub

    ''' <summary>
    ''' Only suppresses finalization; no recordsets or cache entries are released here.
    ''' </summary>
    Public Sub Dispose()
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#Region "Public Properties"
    ''' <summary>
    ''' Setting this steers the database reads in GetResults(key), DeleteStat and GetStatInfo, which
    ''' all use the stored index rather than a key.
    ''' </summary>
    Public Property SymbolIndex() As Integer
        Get
            SymbolIndex = mnSymbolIndex
        End Get
        Set(ByVal Value As Integer)
            mnSymbolIndex = Value
        End Set
    End Property

    Public Property MemoryDatabase() As Boolean
        Get
            MemoryDatabase = mbMemoryDatabase
        End Get
        Set(ByVal Value As Boolean)
            mbMemoryDatabase = Value
            ' Switching to database mode discards every cached entry, so SaveMemoryResults has to
            ' run before this if the cached results are to be kept.
            If Not mbMemoryDatabase Then moCache.Reset()
        End Set
    End Property

    ''' <summary>
    ''' Passed to each new CPatternResult that the memory-mode paths create in the cache.
    ''' </summary>
    Public Property NumPatterns() As Integer
        Get
            NumPatterns = mnNumPatterns
        End Get
        Set(ByVal Value As Integer)
            mnNumPatterns = Value
        End Set
    End Property
#End Region

#Region "Misc Methods"
    ''' <summary>
    ''' Empties the cache only while in memory mode; in database mode the call does nothing.
    ''' </summary>
    Public Sub ResetCache()
        If mbMemoryDatabase Then moCache.Reset()
    End Sub
#End Region

#Region "Public Results Methods"

    ''' <summary>
    ''' Returns one symbol's results whose pattern name equals sPatternName ignoring case, sorted
    ''' with CResultsComparer, or Nothing when none match. Both the key and mnSymbolIndex are set
    ''' first, because GetResults reads the cache by key in memory mode and the database by
    ''' mnSymbolIndex otherwise.
    ''' </summary>
    Public Function LoadResults(ByVal sPatternName As String, ByVal oDP As CNSDPBase) As CPatternBase.TypePatternResult()
        Dim atResults() As CPatternBase.TypePatternResult = Nothing
        Dim tResult As CPatternBase.TypePatternResult
        Dim atTmp() As CPatternBase.TypePatternResult
        Dim nCount As Integer
        Dim sKey As String

        sKey = CResultSymbolMgr.MakeKey(oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, oDP.Periodicity, oDP.Compression)
        mnSymbolIndex = GetSymbolIndex(oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, oDP.Periodicity, oDP.Compression)

        atTmp = GetResults(sKey)
        If atTmp IsNot Nothing AndAlso atTmp.Length > 0 Then
            For Each tResult In atTmp
                If StrComp(tResult.sPatternName, sPatternName, CompareMethod.Text) = 0 Then
                    ' The output array grows by one element per match, so its length always equals
                    ' nCount.
                    ReDim Preserve atResults(nCount)
                    atResults(nCount) = tResult
                    nCount += 1
                End If
            Next tResult
        End If

        ' Sort the results
        If atResults IsNot Nothing AndAlso atResults.Length > 0 Then Array.Sort(atResults, New CResultsComparer)

        Return atResults

    End Function

    ''' <summary>
    ''' Searches every symbol stored for one periodicity and compression, collecting results with
    ''' the given description, type and minimum strength. Matches come back through the parallel
    ''' ByRef arrays, one element per matching result, and the return value is their count.
    ''' arrResults is replaced with the per-symbol CPatternResult objects that were scanned.
    ''' </summary>
    Public Function LoadResults(ByVal sPatternDesc As String, ByVal nStrength As enuPatternPower, ByVal nPatternType As CPatternBase.enuPatternType, _
                                ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
                                ByRef asSymbol() As String, ByRef asCountry() As String, ByRef asExchange() As String, ByRef anSymbolType() As enuSymbolType, _
                                ByRef adStartDate() As Date, ByRef adEndDate() As Date, ByRef asKeys() As String, ByRef arrResults As ArrayList) As Integer

        ' In database mode the rows come from PatternResults joined with SymbolInfo and filtered
        ' on periodicity and compression. Each blob is decoded and wrapped in a CPatternResult
        ' with index -1, and rows whose blob decodes to nothing are skipped.
        Dim rsPatternResults As DAO.Recordset
        Dim atPatternResults() As CPatternBase.TypePatternResult
        Dim oPatternResult As CPatternResult
        Dim sSQL As String

        ' Create a new arraylist
        arrResults = New ArrayList(100)

        ' Memory mode filters the cached entries directly, because each cached object carries its
        ' own periodicity and compression and no SymbolInfo lookup is needed.
        If mbMemoryDatabase Then

            SyncLock moCache
                For Each oPatternResult In moCache.CacheData
                    If oPatternResult.Periodicity = nPeriodicity And oPatternResult.Compression = nCompression Then _
                            arrResults.Add(oPatternResult)
                Next oPatternResult
            End SyncLock

        Else
            ' Assemble a SQL statement
            sSQL = "SELECT [SymbolInfo].[Symbol], [SymbolInfo].[Country],        [SymbolInfo].[Exchange], [SymbolInfo].[SymbolType],        " & _
                   "[PatternResults].[PatternData] FROM [PatternResults] Inner Join [SymbolInfo] On [PatternResults].[SymbolIndex] =            " & _
                   "[SymbolInfo].[SymbolIndex] Where [SymbolInfo].[Periodicity] = " & CStr(nPeriodicity) & " AND       " & _
                   "[SymbolInfo].[Compression] = " & nCompression

            ' Create a recordset
            rsPatternResults = goDBResults.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)

            ' Loop through the recordset, adding symbol data
            Do While Not rsPatternResults.EOF

                ' Get the results
                atPatternResults = GetResults(rsPatternResults.Fields("PatternData"))

                ' Make sure we got something before adding
                If atPatternResults IsNot Nothing AndAlso atPatternResults.Length > 0 Then _
                    arrResults.Add(New CPatternResult(-1, CStr(rsPatternResults.Fields("Symbol").Value), CStr(rsPatternResults.Fields("Country").Value), _
                    CStr(rsPatternResults.Fields("Exchange").Value), CType(CInt(rsPatternResults.Fields("SymbolType").Value), enuSymbolType), nPeriodicity, nCompression, atPatternResults, 0))

                ' Increment
                rsPatternResults.MoveNext()
            Loop

            ' Close the recordset
            rsPatternResults.Close()
        End If

        ' The private overload applies the description, type and strength filter to the collected
        ' symbols and fills the ByRef arrays.
        Return LoadResults(arrResults, sPatternDesc, nStrength, nPatternType, asSymbol, asCountry, asExchange, anSymbolType, adStartDate, adEndDate, asKeys)

    End Function

    ''' <summary>
    ''' Returns one symbol's results whose end date lies within dStartDate to dEndDate inclusive and
    ''' whose strength is at least nStrength, sorted, or Nothing. Only the end date is tested, so a
    ''' result that starts before dStartDate but ends inside the range is kept.
    ''' </summary>
    Public Function LoadResults(ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal nStrength As enuPatternPower, _
                                ByVal oDP As CNSDPBase) As CPatternBase.TypePatternResult()

        Dim atResults() As CPatternBase.TypePatternResult = Nothing
        Dim tResult As CPatternBase.TypePatternResult
        Dim atTmp() As CPatternBase.TypePatternResult
        Dim nCount As Integer
        Dim sKey As String

        sKey = CResultSymbolMgr.MakeKey(oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, oDP.Periodicity, oDP.Compression)
        mnSymbolIndex = GetSymbolIndex(oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, oDP.Periodicity, oDP.Compression)

        atTmp = GetResults(sKey)
        If atTmp IsNot Nothing AndAlso atTmp.Length > 0 Then
            For Each tResult In atTmp
                ' Non-short-circuit And evaluates all three comparisons for every result; a result
                ' ending exactly on dEndDate passes.
                If tResult.dEndDate >= dStartDate And tResult.dEndDate <= dEndDate And tResult.nStrength >= nStrength Then
                    ReDim Preserve atResults(nCount)
                    atResults(nCount) = tResult
                    nCount += 1
                End If
            Next tResult
        End If

        ' Sort the results
        If atResults IsNot Nothing AndAlso atResults.Length > 0 Then Array.Sort(atResults, New CResultsComparer)

        Return atResults
    End Function

    ''' <summary>
    ''' Returns one symbol's results for a named pattern within an end-date range. The symbol is
    ''' identified by explicit fields rather than a data object.
    ''' </summary>
    Public Function LoadResults(ByVal sPatternName As String, ByVal bCustom As Boolean, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal nStrength As enuPatternPower, _
                                ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, _
                                ByVal nCompression As Short) As CPatternBase.TypePatternResult()

        Dim atSeekResults() As CPatternBase.TypePatternResult = Nothing
        Dim atResults() As CPatternBase.TypePatternResult
        Dim tResult As CPatternBase.TypePatternResult
        Dim nIndex As Integer, nCount As Integer
        Dim sKey As String

        sKey = CResultSymbolMgr.MakeKey(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression)
        mnSymbolIndex = GetSymbolIndex(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression)

        atResults = GetResults(sKey)

        If atResults IsNot Nothing AndAlso atResults.Length > 0 Then
            For nIndex = 0 To atResults.Length - 1
                tResult = atResults(nIndex)
                ' The name test ignores case. The strength test is bypassed when bCustom is set or
                ' when the result's match type is MATCH_CUSTOM or MATCH_MODEL, so a weak result is
                ' returned in those cases and dropped otherwise.
                If StrComp(tResult.sPatternName, sPatternName, CompareMethod.Text) = 0 And _
                (tResult.dEndDate >= dStartDate And tResult.dEndDate <= dEndDate) And _
                (bCustom Or tResult.nStrength >= nStrength Or tResult.nType = modEnumerations.enuPatternMatchType.MATCH_CUSTOM Or tResult.nType = modEnumerations.enuPatternMatchType.MATCH_MODEL) Then
                    ReDim Preserve atSeekResults(nCount)
                    atSeekResults(nCount) = tResult
                    nCount += 1
                End If
            Next nIndex
        End If

        ' Sort the results
        If atSeekResults IsNot Nothing AndAlso atSeekResults.Length > 0 Then Array.Sort(atSeekResults, New CResultsComparer)
        ' Return
        Return atSeekResults

    End Function

    '************************************************************************************
    'Assumptions:
    ' 1. We can assume all results are stored as blobs in the database
    '************************************************************************************
    Public Sub SaveMemoryResults()

        ' Writes every cached CPatternResult to the database. Its result array becomes the
        ' PatternData blob of the row for its SymbolIndex, and each of its statistics becomes a
        ' row in PatternAnalysis. Existing rows are edited and missing ones added, so repeated
        ' flushes overwrite rather than duplicate. Nothing happens outside memory mode.
        Dim rsPatterns As DAO.Recordset
        Dim rsSymbolStatistics As DAO.Recordset
        Dim dOutStream As System.IO.MemoryStream = Nothing
        Dim dOutBin As System.IO.BinaryWriter
        Dim oResult As CPatternResult
        Dim oStat As CPatternStatistic

        ' Do we have a memory database
        If Not mbMemoryDatabase Then Exit Sub

        ' Create a recordset of patterns
        rsPatterns = goDBResults.OpenRecordset(PATTERNS_TABLE, dao.RecordsetTypeEnum.dbOpenTable)
        ' Seek on a table-type recordset needs an index set first; this one takes SymbolIndex
        ' alone.
        rsPatterns.Index = PATTERNS_INDEX
        ' Create a recordset of symbol statistics
        rsSymbolStatistics = goDBResults.OpenRecordset(ANALYSIS_TABLE, dao.RecordsetTypeEnum.dbOpenTable)
        ' This index takes SymbolIndex and then pattern name, matching the two-value Seek in the
        ' statistics loop.
        rsSymbolStatistics.Index = ANALYSIS_TABLE & INDEX_NAME_SEEK


        ' Lock the cache 
        SyncLock moCache

            ' Loop through the symbols that we want to save
            For Each oResult In moCache.CacheData

                ' Seek this record
                ' The stored index is looked up in the database, so memory mode is set aside for the lookup
                mbMemoryDatabase = False
                ' The Finally restores memory mode even if the lookup throws. A symbol not yet in
                ' SymbolInfo is inserted by GetSymbolIndex here, so each cached entry ends up with
                ' a real index.
                Try
                    mnSymbolIndex = GetSymbolIndex(oResult.Symbol, oResult.Country, oResult.Exchange, oResult.SymbolType, oResult.Periodicity, oResult.Compression)
                Finally
                    mbMemoryDatabase = True
                End Try
                ' Seek sets NoMatch, which decides below whether a new row is added or the
                ' existing one is edited.
                rsPatterns.Seek("=", mnSymbolIndex)

                ' Does it exist
                If rsPatterns.NoMatch Then
                    ' A new row needs its SymbolIndex filled in before Update; an edited row
                    ' already has one.
                    rsPatterns.AddNew()
                    rsPatterns.Fields("SymbolIndex").Value = mnSymbolIndex
                Else
                    rsPatterns.Edit()
                End If

                ' Put the binary stream on
                dOutStream = New System.IO.MemoryStream
                ' A fresh stream for each cached entry keeps one symbol's bytes out of another
                ' symbol's blob.
                dOutBin = New System.IO.BinaryWriter(dOutStream)

                ' Save the symbol statistics
                SaveResults(oResult.Results, dOutBin)

                ' Set the field
                rsPatterns.Fields("PatternData").Value = dOutStream.GetBuffer

                ' Save everything
                rsPatterns.Update()

                ' Close the binary writer
                dOutBin.Close()

                ' Now save the seperate statistics tables
                For Each oStat In oResult.Statistics
                    ' Each statistic is upserted by SymbolIndex and pattern name, so a pattern
                    ' already recorded for this symbol gets its two dates overwritten.
                    rsSymbolStatistics.Seek("=", mnSymbolIndex, oStat.PatternName)
                    If rsSymbolStatistics.NoMatch Then
                        rsSymbolStatistics.AddNew()
                        rsSymbolStatistics.Fields("SymbolIndex").Value = mnSymbolIndex
                        rsSymbolStatistics.Fields("PatternName").Value = oStat.PatternName
                    Else
                        rsSymbolStatistics.Edit()
                    End If
                    rsSymbolStatistics.Fields("LastBarDate").Value = oStat.LastBarDate
                    rsSymbolStatistics.Fields("LastAnalyzed").Value = oStat.LastAnalyzed
                    rsSymbolStatistics.Update()
                Next oStat


            Next oResult

        End SyncLock


        ' Close the data output stream
        If dOutStream IsNot Nothing Then dOutStream.Close()

        ' Close the recordsets
        rsSymbolStatistics.Close()
        rsPatterns.Close()

        ' All done

    End Sub

    '************************************************************************************
    'Assumptions:
    ' 1. We can assume all results are stored as blobs in the database
    '************************************************************************************
    Public Function SaveResults(ByVal atResults() As CPatternBase.TypePatternResult, ByVal sSymbol As String, ByVal sCountry As String, _
                    ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean

        ' Stores one symbol's complete result array, replacing whatever was stored before. Returns
        ' True once stored. It returns False, the function's default, when atResults or sSymbol is
        ' Nothing or empty, and then writes nothing.
        Dim rsPatternResults As DAO.Recordset
        Dim sSQL As String
        Dim tResult As CPatternBase.TypePatternResult
        Dim abyData() As Byte
        ' Starts at CHUNK_SIZE and is lowered only for the final, shorter chunk.
        Dim nCurrChunk As Integer = CHUNK_SIZE
        Dim dOutstream As System.IO.MemoryStream
        Dim dOutBin As System.IO.BinaryWriter
        Dim sKey As String
        Dim oResults As CPatternResult

        ' Do we have valid results at all
        If atResults Is Nothing OrElse atResults.Length = 0 Then

            ' Do we have a valid key
        ElseIf sSymbol Is Nothing OrElse sSymbol.Length = 0 Then

            ' Save the results
        Else

            ' Calculate the symbol index and also make a key
            sKey = CResultSymbolMgr.MakeKey(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression)
            ' In memory mode this yields -1, which is the index recorded in a newly cached
            ' CPatternResult.
            mnSymbolIndex = GetSymbolIndex(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression)

            ' Determine how to store this data
            If mbMemoryDatabase Then
                ' An existing cache entry keeps its statistics and only has its result array
                ' replaced; a missing entry is created with mnNumPatterns.
                SyncLock moCache
                    ' Get the item
                    oResults = moCache.GetItem(sKey)
                    ' Insert if appropriate
                    If oResults Is Nothing Then
                        oResults = New CPatternResult(mnSymbolIndex, sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, atResults, mnNumPatterns)
                        moCache.AddItem(sKey, oResults)
                    Else
                        oResults.Results = atResults
                    End If
                End SyncLock

                ' Return Success
                Return True

            Else

                ' Assemble a SQL statement
                sSQL = "Select * From [" & SQLFixup(PATTERNS_TABLE) & "] Where [SymbolIndex] = " & CStr(mnSymbolIndex)

                ' Create a recordset
                rsPatternResults = goDBResults.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)

                ' Do we have it
                If rsPatternResults.EOF Then
                    ' With no row yet for this SymbolIndex, a new one is added with the index set;
                    ' otherwise the existing row is edited.
                    rsPatternResults.AddNew()
                    rsPatternResults.Fields("SymbolIndex").Value = mnSymbolIndex
                Else
                    ' The blob field is cleared right after AddNew or Edit, so the appended chunks
                    ' form the new blob instead of extending the old one.
                    rsPatternResults.Edit()
                End If

                ' Now stream the data into memory
                rsPatternResults.Fields("PatternData").Value = Nothing

                ' Put the binary stream on
                dOutstream = New System.IO.MemoryStream
                ' Each result is initialized and serialized in turn, and the stream's capacity is
                ' raised by that record's Size before it is written.
                dOutBin = New System.IO.BinaryWriter(dOutstream)

                ' Save the symbol statistics
                For Each tResult In atResults
                    ' Initialize the results
                    tResult.InitializeBinaryWrite()
                    ' Increase the size
                    dOutstream.Capacity += tResult.Size
                    ' Write the data
                    tResult.ToBinary(dOutBin)
                Next tResult

                ' Reset to the beginning
                dOutstream.Position = 0

                ' Save the data in chunks
                Do Until dOutstream.Position >= dOutstream.Length
                    ' Make sure we aren't trying to write too much data
                    If dOutstream.Position + nCurrChunk > dOutstream.Length Then nCurrChunk = CInt(dOutstream.Length - dOutstream.Position)
                    ' Worked example: a 40000-byte stream is appended as 16384, 16384 and then
                    ' 7232 bytes, the last size set by the check above. The loop ends when
                    ' Position reaches Length.
                    ReDim abyData(nCurrChunk - 1)
                    dOutstream.Read(abyData, 0, nCurrChunk)
                    ' Save the data
                    rsPatternResults.Fields("PatternData").AppendChunk(abyData)
                Loop

                ' Save the record set
                rsPatternResults.Update()

                ' Close everything
                dOutstream.Close()
                rsPatternResults.Close()
                Return True
            End If

        End If
    End Function

    ''' <summary>
    ''' Deletes the PatternResults rows of every SymbolInfo entry matching symbol, country, exchange
    ''' and type. Periodicity and compression are not in the filter, so all of them are removed.
    ''' Returns False when no database is open; in memory mode it returns True without touching the
    ''' cache.
    ''' </summary>
    Public Function DeleteResultsBySymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean

        Dim sSQL As String
        Dim sTable As String

        ' Do we have a valid database
        If goDBResults Is Nothing Then Return False

        If mbMemoryDatabase Then Return True

        ' The table name and string values pass through SQLFixup before being concatenated into
        ' the statement.
        sTable = "[" & SQLFixup(SYMBOL_INFO_TABLE) & "]"

        sSQL = "Delete [" & SQLFixup(PATTERNS_TABLE) & "].* From [" & SQLFixup(PATTERNS_TABLE) & "] Inner Join " & _
            sTable & " On [" & SQLFixup(PATTERNS_TABLE) & "].[SymbolIndex] = " & sTable & ".[SymbolIndex] Where " & _
            sTable & ".[Symbol] = '" & SQLFixup(sSymbol) & "' AND       " & _
                  sTable & ".[Country] = '" & SQLFixup(sCountry) & "' AND       " & _
                  sTable & ".[Exchange] = '" & SQLFixup(sExchange) & "' AND       " & _
                  sTable & ".[SymbolType] = " & CStr(nSymbolType)

        ' Execute the pattern deletion
        goDBResults.Execute(sSQL)

        Return True

    End Function

    ''' <summary>
    ''' Removes every result whose pattern name equals sPatternName, ignoring case, from one
    ''' symbol's stored array. If other results remain, they are written back through SaveResults.
    ''' If none remain, the cache entry's results are set to Nothing or the database row is deleted.
    ''' When nothing was stored for the symbol nothing changes, and True is returned in every case.
    ''' </summary>
    Public Function DeleteResultsByPattern(ByVal sPatternName As String, ByVal oDP As CNSDPBase) As Boolean

        Dim tResult As CPatternBase.TypePatternResult
        Dim atTmp() As CPatternBase.TypePatternResult
        Dim atResults() As CPatternBase.TypePatternResult = Nothing
        Dim nIndex As Integer
        Dim sKey As String

        ' Get a key
        sKey = CResultSymbolMgr.MakeKey(oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, oDP.Periodicity, oDP.Compression)

        ' Calculate the symbol index
        mnSymbolIndex = GetSymbolIndex(oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, oDP.Periodicity, oDP.Compression)

        ' Get all the results
        atTmp = GetResults(sKey)

        ' Make up a new resultset which leaves the found pattern out
        If atTmp IsNot Nothing AndAlso atTmp.Length > 0 Then
            For Each tResult In atTmp
                If StrComp(tResult.sPatternName, sPatternName, CompareMethod.Text) <> 0 Then
                    ' nIndex counts the kept results, so the rebuilt array ends with exactly that
                    ' many elements.
                    ReDim Preserve atResults(nIndex)
                    atResults(nIndex) = tResult
                    nIndex += 1
                End If
            Next tResult

            ' Save the results
            If atResults Is Nothing Then
                ' Memory mode keeps the cache entry, and with it the entry's statistics, and only
                ' drops its results.
                If mbMemoryDatabase Then
                    Dim oResults As CPatternResult
                    SyncLock moCache
                        oResults = moCache.GetItem(sKey)
                        If oResults IsNot Nothing Then oResults.Results = Nothing
                    End SyncLock
                Else
                    ' The symbol's row is sought on its index, as SaveMemoryResults seeks it
                    Dim rsPatterns As DAO.Recordset = goDBResults.OpenRecordset(PATTERNS_TABLE, dao.RecordsetTypeEnum.dbOpenTable)
                    rsPatterns.Index = PATTERNS_INDEX
                    rsPatterns.Seek("=", mnSymbolIndex)
                    ' NoMatch is checked first because Delete needs a current row.
                    If Not rsPatterns.NoMatch Then rsPatterns.Delete()
                    rsPatterns.Close()
                End If
            Else
                ' SaveResults resolves the symbol index again and replaces the whole blob with the
                ' reduced array.
                SaveResults(atResults, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, oDP.Periodicity, oDP.Compression)
            End If

        End If

        ' Return Success
        Return True
    End Function

    ''' <summary>
    ''' Records when a pattern was last run for a symbol. The bMemoryDatabase argument picks the
    ''' store, not the class flag. The index is resolved first under the class flag, so it is -1
    ''' whenever the class is in memory mode. In the cache, a missing entry is created with no
    ''' results before the statistic is added. In the database, any row for this index and pattern
    ''' is deleted and a new one is inserted through the stored queries.
    ''' </summary>
    Public Sub SaveAnalysisStats(ByVal sPatternName As String, ByVal dLastBarDate As Date, ByVal dLastAnalyzed As Date, _
                                ByVal bMemoryDatabase As Boolean, ByVal oDP As CNSDPBase)

        Dim oQueryDef As DAO.QueryDef
        Dim oNewDP As CNSDPBase = Nothing
        Dim oResult As CPatternResult
        Dim sKey As String

        ' Get the stat
        mnSymbolIndex = GetSymbolIndex(oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, oDP.Periodicity, oDP.Compression)

        If bMemoryDatabase Then

            ' Cache the key
            sKey = CResultSymbolMgr.MakeKey(oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, oDP.Periodicity, oDP.Compression)

            ' Get the result and insert if appropriate
            SyncLock moCache
                oResult = moCache.GetItem(sKey)
                If oResult Is Nothing Then
                    oResult = New CPatternResult(mnSymbolIndex, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, oDP.Periodicity, oDP.Compression, Nothing, mnNumPatterns)
                    moCache.AddItem(sKey, oResult)
                End If
            End SyncLock
            ' Now save the data to the results
            oResult.SaveAnalysisStats(sPatternName, dLastBarDate, dLastAnalyzed)
        Else
            ' Do we have a valid database
            If goDBResults Is Nothing Then Exit Sub

            ' Delete existing results
            DeleteStat(sPatternName)

            ' See if we already have a query definition
            oQueryDef = goDBResults.QueryDefs(ANALYSIS_TABLE & QUERYDEF_INSERT)

            ' Set the parameters
            oQueryDef.Parameters("parSymbolIndex").Value = mnSymbolIndex
            ' The stored insert query takes four named parameters, and all of them are set before
            ' Execute.
            oQueryDef.Parameters("parPatternName").Value = sPatternName
            oQueryDef.Parameters("parLastBarDate").Value = dLastBarDate
            oQueryDef.Parameters("parLastAnalyzed").Value = dLastAnalyzed

            ' Execute the query
            oQueryDef.Execute()

        End If

    End Sub

    ''' <summary>
    ''' Deletes PatternAnalysis rows for every SymbolInfo entry matching symbol, country, exchange
    ''' and type, whatever their periodicity and compression. It has no memory-mode check, so it
    ''' runs against the database whenever one is open.
    ''' </summary>
    Public Function DeleteSymbolStat(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean

        Dim sSQL As String
        Dim sTable As String

        ' Do we have a valid database
        If goDBResults Is Nothing Then Return False

        sTable = "[" & SQLFixup(SYMBOL_INFO_TABLE) & "]"

        sSQL = "Delete [" & SQLFixup(ANALYSIS_TABLE) & "].* From [" & SQLFixup(ANALYSIS_TABLE) & "] Inner Join " & _
            sTable & " On [" & SQLFixup(ANALYSIS_TABLE) & "].[SymbolIndex] = " & sTable & ".[SymbolIndex] Where " & _
            sTable & ".[Symbol] = '" & SQLFixup(sSymbol) & "' AND       " & _
                  sTable & ".[Country] = '" & SQLFixup(sCountry) & "' AND       " & _
                  sTable & ".[Exchange] = '" & SQLFixup(sExchange) & "' AND       " & _
                  sTable & ".[SymbolType] = " & CStr(nSymbolType)


        ' Execute the statistic deletion
        goDBResults.Execute(sSQL)

        Return True
    End Function

    ''' <summary>
    ''' Runs the stored delete query for the pattern under mnSymbolIndex, so the caller has to set
    ''' that field first, as SaveAnalysisStats does.
    ''' </summary>
    Private Function DeleteStat(ByVal sPatternName As String) As Boolean

        Dim rsIncremental As DAO.Recordset
        Dim sSQL As String
        Dim oQueryDef As DAO.QueryDef

        ' Do we have a valid database
        If goDBResults Is Nothing Then Return False

        ' Get a query definition
        oQueryDef = goDBResults.QueryDefs(ANALYSIS_TABLE & QUERYDEF_DELETE)
        ' Set the parameters
        oQueryDef.Parameters("parSymbolIndex").Value = mnSymbolIndex
        oQueryDef.Parameters("parPatternName").Value = sPatternName
        ' Execute the query
        oQueryDef.Execute()

        Return True

    End Function

    ''' <summary>
    ''' Looks up when a pattern was last analysed and when its last bar fell. Memory mode finds the
    ''' entry by sSymbolKey. Database mode ignores the key and seeks on mnSymbolIndex, which an
    ''' earlier call for the same symbol must have set. Returns False when nothing is found or no
    ''' database is open, leaving the ByRef dates as they were.
    ''' </summary>
    Public Function GetStatInfo(ByVal sPatternName As String, ByRef dLastBarDate As Date, ByRef dLastAnalyzed As Date, _
                                ByVal bMemoryDatabase As Boolean, ByVal sSymbolKey As String) As Boolean

        If bMemoryDatabase Then

            Dim oResult As CPatternResult

            ' Only the cache lookup is locked; the entry's own GetStatInfo runs outside the lock.
            SyncLock moCache
                oResult = moCache.GetItem(sSymbolKey)
            End SyncLock
            If oResult Is Nothing Then
                Return False
            Else
                Return oResult.GetStatInfo(sPatternName, dLastBarDate, dLastAnalyzed)
            End If

        Else
            Dim rsStatistics As DAO.Recordset
            Dim bRetVal As Boolean

            ' Do we have a valid database
            If goDBResults Is Nothing Then Exit Function

            ' Create a recordset
            rsStatistics = goDBResults.OpenRecordset(ANALYSIS_TABLE, dao.RecordsetTypeEnum.dbOpenTable)
            rsStatistics.Index = ANALYSIS_TABLE & INDEX_NAME_SEEK
            ' Job Symbol and PattenDesignId
            rsStatistics.Seek("=", mnSymbolIndex, sPatternName)
            ' See if we succeeded
            bRetVal = Not rsStatistics.NoMatch
            ' Were we succesful
            If bRetVal Then
                dLastBarDate = CDate(rsStatistics.Fields("LastBarDate").Value)
                dLastAnalyzed = CDate(rsStatistics.Fields("LastAnalyzed").Value)
            End If
            ' Close the recordset
            rsStatistics.Close()
            ' Return our success state
            Return bRetVal

        End If

    End Function

    ''' <summary>
    ''' Returns the decoded result array for a symbol. Memory mode returns the cached entry's array
    ''' itself, or Nothing for an unknown key. Database mode ignores sKey, selects the blob for
    ''' mnSymbolIndex, and returns Nothing when there is no row or the blob is empty.
    ''' </summary>
    Friend Function GetResults(ByVal sKey As String) As CPatternBase.TypePatternResult()
        Dim sSQL As String
        Dim rsPatternResults As DAO.Recordset
        Dim oResult As CPatternResult
        Dim atResults() As CPatternBase.TypePatternResult = Nothing

        If mbMemoryDatabase Then
            SyncLock moCache
                oResult = moCache.GetItem(sKey)
            End SyncLock
            If oResult IsNot Nothing Then
                Return oResult.Results
            Else
                Return Nothing
            End If
        Else
            ' Assemble a SQL statement
            sSQL = "SELECT [PatternData] FROM [PatternResults] Where [SymbolIndex] = " & CStr(mnSymbolIndex)

            ' Create a recordset
            rsPatternResults = goDBResults.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)

            ' Actually do we have anything
            If Not rsPatternResults.EOF Then atResults = GetResults(rsPatternResults.Fields("PatternData"))

            ' Close the recordset
            rsPatternResults.Close()

            ' Return
            Return atResults
        End If

    End Function

    ''' <summary>
    ''' Reads the entire blob with one GetChunk call from offset 0 for FieldSize bytes; a Null or
    ''' zero-length field yields Nothing.
    ''' </summary>
    Private Function GetResults(ByVal oDataField As DAO.Field) As CPatternBase.TypePatternResult()

        Dim abyData() As Byte = Nothing
        Dim nDataLen As Integer

        ' First determine the length of the blob field
        If IsDBNull(oDataField.Value) OrElse oDataField.Value Is Nothing Then Return Nothing

        ' Do we have anything
        If oDataField.FieldSize = 0 Then Return Nothing
        ' Get the size
        nDataLen = oDataField.FieldSize

        ' Reserve room for it
        abyData = CType(oDataField.GetChunk(0, nDataLen), Byte())

        Return GetResults(abyData)

    End Function

    ''' <summary>
    ''' Decodes consecutive TypePatternResult records until the stream is exhausted. Each FromBinary
    ''' call has to consume exactly one record for the next read to start at the right place.
    ''' </summary>
    Private Function GetResults(ByVal abyData() As Byte) As CPatternBase.TypePatternResult()

        Dim dInStream As System.IO.MemoryStream
        Dim dInBin As System.IO.BinaryReader
        Dim atResults() As CPatternBase.TypePatternResult
        Dim tResults As CPatternBase.TypePatternResult
        Dim nSize As Integer
        Dim nCurr As Integer

        ' Do we have anything
        If abyData Is Nothing OrElse abyData.Length = 0 Then Return Nothing

        ' Open up a memory stream
        dInStream = New System.IO.MemoryStream(abyData)
        dInBin = New System.IO.BinaryReader(dInStream)

        ' Make up the array of results
        ' assume model size
        nSize = (abyData.Length \ 70) + 1
        ' The starting length estimates one record per 70 bytes plus one, so a 700-byte blob
        ' starts with 11 slots.
        ReDim atResults(nSize - 1)

        ' Read all the records
        Do Until dInStream.Position >= dInStream.Length

            ' Get the results
            tResults = New CPatternBase.TypePatternResult
            tResults.FromBinary(dInBin)

            ' Re-dimension the array if necessary
            If nCurr >= nSize Then
                nSize += 16
                ReDim Preserve atResults(nSize - 1)
            End If

            ' Assign the results
            ReDim Preserve atResults(nCurr)
            ' The array is resized to nCurr + 1 elements just before this assignment, so after
            ' each record it holds exactly the records read so far.
            atResults(nCurr) = tResults

            ' Increment
            nCurr += 1
        Loop

        ' Reduce the size if necessary
        If nCurr <> nSize Then ReDim Preserve atResults(nCurr - 1)

        ' Closing the reader also closes the underlying memory stream.
        dInBin.Close()

        Return atResults

    End Function

    ''' <summary>
    ''' Maps the six symbol fields to their SymbolIndex. If no row exists, it inserts one through
    ''' InsertSymbolInfo and seeks again. Returns -1 in memory mode, 0 when no database is open or
    ''' the second seek also fails, and the stored index otherwise. The Seek values follow the order
    ''' of the fields in the SymbolInfo seek index.
    ''' </summary>
    Public Function GetSymbolIndex(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                    ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer

        Dim rsSymbolInfo As DAO.Recordset
        Dim nSymbolIndex As Integer


        ' Do we have a valid database
        If goDBResults Is Nothing Then Exit Function

        ' First lookup the index in the symbol table
        If mbMemoryDatabase Then
            Return -1
        Else
            ' Create the symbol info recordset
            rsSymbolInfo = goDBResults.OpenRecordset(SYMBOL_INFO_TABLE, dao.RecordsetTypeEnum.dbOpenTable)
            rsSymbolInfo.Index = SYMBOL_INFO_TABLE & INDEX_NAME_SEEK

            ' Seek the symbol
            rsSymbolInfo.Seek("=", sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression)

            ' If we found a symbol then return it
            If Not rsSymbolInfo.NoMatch Then
                nSymbolIndex = CInt(rsSymbolInfo.Fields("SymbolIndex").Value)
            Else
                ' Try to add the symbol
                InsertSymbolInfo(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression)

                ' Now retrieve the symbol
                rsSymbolInfo.Seek("=", sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression)

                ' If we found a symbol then return it
                If Not rsSymbolInfo.NoMatch Then nSymbolIndex = CInt(rsSymbolInfo.Fields("SymbolIndex").Value)

            End If

            ' Close the recordset
            rsSymbolInfo.Close()

            Return nSymbolIndex

        End If

    End Function

    ''' <summary>
    ''' Runs the stored SymbolInfo insert query with the six symbol fields. Returns True after
    ''' executing, or False in memory mode, where nothing is inserted.
    ''' </summary>
    Private Function InsertSymbolInfo(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                                      ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean

        Dim oQueryDef As DAO.QueryDef

        ' Memory databases have no symbol table
        If mbMemoryDatabase Then
        Else


            ' Get a query definition
            oQueryDef = goDBResults.QueryDefs(SYMBOL_INFO_TABLE & QUERYDEF_INSERT_SYM)

            ' Set the parameters
            oQueryDef.Parameters("parSymbol").Value = sSymbol
            oQueryDef.Parameters("parCountry").Value = sCountry
            oQueryDef.Parameters("parExchange").Value = sExchange
            oQueryDef.Parameters("parSymbolType").Value = nSymbolType
            oQueryDef.Parameters("parPeriodicity").Value = nPeriodicity
            oQueryDef.Parameters("parCompression").Value = nCompression

            ' Execute the query
            oQueryDef.Execute()

            Return True
        End If
    End Function

    ''' <summary>
    ''' Scans each collected CPatternResult and appends one element to each ByRef array for every
    ''' result that meets three tests: its description matches sPatternDesc ignoring case, its type
    ''' equals nPatternType, and its strength is at least nStrength. Element i of every array
    ''' describes the same match, and one symbol can contribute several. Returns the number of
    ''' matches.
    ''' </summary>
    Private Function LoadResults(ByRef arrResults As ArrayList, ByVal sPatternDesc As String, ByVal nStrength As enuPatternPower, _
                                 ByVal nPatternType As CPatternBase.enuPatternType, ByRef asSymbol() As String, ByRef asCountry() As String, _
                                 ByRef asExchange() As String, ByRef anSymbolType() As enuSymbolType, ByRef adStartDate() As Date, _
                                 ByRef adEndDate() As Date, ByRef asKeys() As String) As Integer

        Dim oResults As CPatternResult
        Dim oResult As CPatternBase.TypePatternResult
        Dim nCount As Integer

        For Each oResults In arrResults
            If Not oResults.Results Is Nothing AndAlso oResults.Results.Length > 0 Then
                ' Loop through the results verify matches
                For Each oResult In oResults.Results
                    If StrComp(oResult.sDescription, sPatternDesc, CompareMethod.Text) = 0 And _
                        oResult.nType = nPatternType And oResult.nStrength >= nStrength Then
                        ' All seven arrays are resized together to nCount + 1 with Preserve, so
                        ' earlier entries survive each append and the arrays stay the same length.
                        ReDim Preserve asSymbol(nCount), asCountry(nCount), asExchange(nCount), anSymbolType(nCount), _
                            adStartDate(nCount), adEndDate(nCount), asKeys(nCount)
                        asSymbol(nCount) = oResults.Symbol
                        asCountry(nCount) = oResults.Country
                        asExchange(nCount) = oResults.Exchange
                        anSymbolType(nCount) = oResults.SymbolType
                        adStartDate(nCount) = oResult.dStartDate
                        adEndDate(nCount) = oResult.dEndDate
                        asKeys(nCount) = oResult.sPatternKey
                        nCount += 1
                    End If
                Next oResult
            End If
        Next oResults

        Return nCount

    End Function

    ''' <summary>
    ''' Appends the serialized results to the writer's stream, which must be a MemoryStream or the
    ''' cast fails. Returns True after writing. It returns False, the default, for a Nothing or
    ''' empty array and writes nothing.
    ''' </summary>
    Public Function SaveResults(ByVal atResults() As CPatternBase.TypePatternResult, ByVal oBin As System.IO.BinaryWriter) As Boolean

        Dim tResult As CPatternBase.TypePatternResult
        Dim dOutStream As System.IO.MemoryStream

        ' Do we have valid results at all
        If atResults Is Nothing OrElse atResults.Length = 0 Then
        Else
            ' Get the stream
            dOutStream = CType(oBin.BaseStream, System.IO.MemoryStream)
            ' Save the symbol statistics
            For Each tResult In atResults
                ' Initialize the results
                tResult.InitializeBinaryWrite()
                ' Increase the size
                dOutStream.Capacity += tResult.Size
                ' Write the data
                tResult.ToBinary(oBin)
            Next tResult
            Return True
        End If

    End Function

#End Region

#Region "Report Methods"

    ''' <summary>
    ''' Aggregated figures for one pattern and one term. GenerateReport uses mnNumPatterns to skip
    ''' empty entries and rounds the four Double figures to two decimal places.
    ''' </summary>
    Friend Structure TypePatternTermStatResults
        Friend mnNumPatterns As Integer
        Friend mfPPT As Double
        Friend mfHR As Double
        Friend mnTotBIT As Double
        Friend mfAPR As Double
        Friend mfWDD As Double
    End Structure

    ''' <summary>
    ''' Pairs the statistics with a term; GenerateReport walks arrays of these by position and does
    ''' not read mnTerm.
    ''' </summary>
    Friend Structure TypePatternStatResults
        Friend mtStats As TypePatternTermStatResults
        Friend mnTerm As enuTerm
    End Structure

    ''' <summary>
    ''' Builds a one-table DataSet and hands it to CPatternReport, adding a row for each enabled
    ''' pattern, and for each term where applicable, that has at least one match. Custom patterns
    ''' are looked up by their custom name and report only the first array entry, labelled Custom.
    ''' Other patterns are looked up per sub-pattern name and report every term entry with a
    ''' non-zero count.
    ''' </summary>
    Friend Shared Sub GenerateReport(ByVal atPatterns() As CPatternSettings, ByVal colPatternStatResults As SortedList(Of String, TypePatternStatResults()))

        Dim oPatternReportBLL As New EvmeRen.CPatternReport
        Dim oCurr As CPatternSettings
        Dim oCurrText As CSubPatternSettings
        Dim atResults() As TypePatternStatResults
        Dim nTerm As Integer
        Dim sTerm As String
        Dim sPatternName As String
        Dim sTableName As String = "Table"

        ' Create a data set
        Dim oDS As New DataSet
        ' Columns are added in the same order in which the row arrays below supply their values.
        oDS.Tables.Add(sTableName)
        oDS.Tables(sTableName).Columns.Add("Pattern")
        oDS.Tables(sTableName).Columns.Add("Term")
        oDS.Tables(sTableName).Columns.Add("Number of Patterns")
        oDS.Tables(sTableName).Columns.Add("Average Profit")
        oDS.Tables(sTableName).Columns.Add("Hit Rate")
        oDS.Tables(sTableName).Columns.Add("Average APR")
        oDS.Tables(sTableName).Columns.Add("Average WDD")

        goMouse.Busy()
        ' Loop through the patterns
        For Each oCurr In atPatterns
            With oCurr
                If .bEnabled Then
                    If .bCustom Then
                        ' A pattern with no entry in colPatternStatResults adds no row.
                        If colPatternStatResults.ContainsKey(oCurr.Pattern.CustomName) Then
                            'Add a row to the datatable
                            atResults = colPatternStatResults.Item(oCurr.Pattern.CustomName)
                            ' Custom patterns report only position 0 of their array.
                            If atResults(0).mtStats.mnNumPatterns > 0 Then
                                sTerm = "Custom"
                                sPatternName = oCurr.Pattern.CustomName
                                oDS.Tables(sTableName).Rows.Add(New Object() {sPatternName, sTerm, atResults(0).mtStats.mnNumPatterns, _
                                                                              Math.Round(atResults(0).mtStats.mfPPT, 2), Math.Round(atResults(0).mtStats.mfHR, 2), _
                                                                              Math.Round(atResults(0).mtStats.mfAPR, 2), Math.Round(atResults(0).mtStats.mfWDD, 2)})

                            End If
                        End If
                    Else
                        ' run for all terms
                        'Now need to go through each subpattern
                        For Each oCurrText In .colSubPatterns.Values
                            If colPatternStatResults.ContainsKey(oCurrText.Name) Then
                                'Add a row to the datatable
                                atResults = colPatternStatResults.Item(oCurrText.Name)
                                For nTerm = 0 To atResults.Length - 1
                                    If atResults(nTerm).mtStats.mnNumPatterns > 0 Then
                                        ' The array position is lowered by one before being
                                        ' converted to a term label.
                                        sTerm = TermToString(nTerm - 1)
                                        sPatternName = oCurr.Pattern.Name & " - " & oCurrText.Name
                                        'If the table contains a custom name, use that instead
                                        If oCurr.Pattern.CustomName IsNot Nothing AndAlso oCurr.Pattern.CustomName.Length > 0 Then
                                            sPatternName = oCurr.Pattern.CustomName
                                        End If

                                        oDS.Tables(sTableName).Rows.Add(New Object() {sPatternName, sTerm, atResults(nTerm).mtStats.mnNumPatterns, _
                                                                                      Math.Round(atResults(nTerm).mtStats.mfPPT, 2), Math.Round(atResults(nTerm).mtStats.mfHR, 2), _
                                                                                      Math.Round(atResults(nTerm).mtStats.mfAPR, 2), Math.Round(atResults(nTerm).mtStats.mfWDD, 2)})

                                        ' For a pattern that does not use terms, only position 0's
                                        ' row is written, and only when that position has a
                                        ' non-zero count. An empty position 0 lets the loop go on
                                        ' to later positions.
                                        If nTerm = 0 AndAlso Not .Pattern.UsesTerm Then
                                            ' Only add one row if this pattern does not use term
                                            Exit For
                                        End If
                                    End If

                                Next

                            End If
                        Next

                    End If
                End If

            End With
        Next
        ' The DataSet is passed to the report component before its GenerateReport call and is
        ' disposed only after that call returns.
        oPatternReportBLL.Initialize(oDS)
        oPatternReportBLL.GenerateReport(False)
        oDS.Dispose()
        goMouse.Done()

    End Sub

    ''' <summary>
    ''' Converts a term value to its display label; any value outside the four handled cases returns
    ''' Nothing.
    ''' </summary>
    Friend Shared Function TermToString(ByVal nTerm As Integer) As String

        Select Case nTerm
            Case enuTerm.ALL_TERMS
                Return "All"
            Case enuTerm.SHORT_TERM
                Return "Short"
            Case enuTerm.MEDIUM_TERM
                Return "Medium"
            Case enuTerm.LONG_TERM
                Return "Long"
        End Select
    End Function


#End Region

End Class
