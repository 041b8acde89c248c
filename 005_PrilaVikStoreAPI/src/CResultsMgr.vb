' Keeps one results table per strategy in a DAO database that the caller supplies: the table is
' named from RESULTS_PREFIX and SafeTableName of the strategy, and it is built with a ten-column
' primary key and three named indexes. Initialize must run first, because it creates the cache,
' creates or re-creates the table, and rebuilds four parameterised stored queries that other code
' fetches through the default QueryDef property. The delete methods remove rows either by symbol
' or by joining the table to a FocusList or Symbols table that is linked in for the call and
' dropped afterwards. GetResult returns a CResult bound to this manager and the table name, and
' the shared binary helpers store strings behind a one-byte length.
Imports PelviLix.modUtility
Imports PelviLix.modDBUtils
Imports CallaRo

<ComClass("CCD9395E-C16C-4E89-AF4F-7FBC547A102E", "446AE58F-21C1-4844-8AF6-594CC18F581A")> _
Public Class CResultsMgr

    ''' <summary>
    ''' Every table name in this class is this prefix followed by SafeTableName of the strategy, so
    ''' each strategy gets its own table.
    ''' </summary>
    Private Const RESULTS_PREFIX As String = "Results_"
    ''' <summary>
    ''' The query suffixes are appended to the table name, so each strategy's table has its own four
    ''' queries in the shared database.
    ''' </summary>
    Private Const QUERYDEF_INSERT_NAME As String = "_INSERT_RESULTS"
    Private Const QUERYDEF_UPDATE_NAME As String = "_UPDATE_RESULTS"
    Private Const QUERYDEF_DELETE_ALL_NAME As String = "_DELETE_ALL_RESULTS"
    Private Const QUERYDEF_DELETE_ITEM_NAME As String = "_DELETE_ITEM_RESULTS"
    ''' <summary>
    ''' The index suffixes are also prefixed with the table name; INDEX_NAME_UPDATE has the same
    ''' text as QUERYDEF_UPDATE_NAME, but indexes belong to a TableDef and queries to the database,
    ''' so the names live in different collections.
    ''' </summary>
    Private Const INDEX_NAME_SEEK As String = "_SEEK_RESULTS"
    Private Const INDEX_NAME_UPDATE As String = "_UPDATE_RESULTS"
    Private Const INDEX_NAME_SYMBOL_DELETE As String = "_DELETE_SYMBOL_RESULTS"

    ''' <summary>
    ''' The database is supplied by the caller, and this class never closes it.
    ''' </summary>
    Private moDBResults As dao.Database
    Private msResultsPath As String
    Private msStrategy As String
    ''' <summary>
    ''' This is created only in Initialize, so it stays Nothing after the parameterless constructor
    ''' until Initialize runs.
    ''' </summary>
    Private moCache As CDataCache

    ''' <summary>
    ''' COM creation needs a public parameterless constructor; a caller using it must then call
    ''' Initialize before any other member.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub


    Public Sub New(ByVal sResultsPath As String, ByVal sStrategy As String, ByVal oDBResults As dao.Database)
        MyBase.New()

        Initialize(sResultsPath, sStrategy, oDBResults)
    End Sub

    ''' <summary>
    ''' Only the cache reference is dropped; the database passed to Initialize stays open.
    ''' </summary>
    Public Sub Dispose()
        moCache = Nothing
        GC.SuppressFinalize(Me)
    End Sub

    Friend ReadOnly Property Cache() As CDataCache
        Get

            Cache = moCache

        End Get
    End Property

    ''' <summary>
    ''' Initialize must have run first, since moCache is only assigned there.
    ''' </summary>
    Public Sub ResetCache()
        moCache.Reset()
    End Sub

    Public Sub Initialize(ByVal sResultsPath As String, ByVal sStrategy As String, ByVal oDBResults As dao.Database)
        Dim sTableName As String
        ' A fresh cache is made on each call, so calling Initialize again drops everything that
        ' was cached.
        moCache = New CDataCache(4000)

        moDBResults = oDBResults
        msResultsPath = sResultsPath
        msStrategy = sStrategy

        ' The strategy's results table with its indexes (made again where it lost them) and its queries
        If moDBResults Is Nothing Then Exit Sub
        ' If the table exists but lacks any of its three indexes, the whole table is dropped, data
        ' included, and the next line rebuilds it; the drop must come before that existence check.
        sTableName = RESULTS_PREFIX & SafeTableName(msStrategy)
        If DAOTableExists(moDBResults, sTableName) AndAlso Not IndexesExist(sTableName) Then DeleteAllResults()
        If Not DAOTableExists(moDBResults, sTableName) Then CreateResultsTable(sTableName)
        ' The queries are rebuilt on every Initialize, even when the table already existed.
        SetupQueryDefs(sTableName)
    End Sub

    Public ReadOnly Property ResultsPath() As String
        Get
            ResultsPath = msResultsPath
        End Get
    End Property

    ''' <summary>
    ''' Deletes result rows whose Symbol is not in FocusList; an empty table name falls back to this
    ''' strategy's table.
    ''' </summary>
    Public Sub DeleteResultsNotInFL(ByVal sProfilePath As String, ByVal sResultsTable As String)
        Dim sSQL As String
        Dim bCreatedLinkedTable As Boolean

        If sResultsTable.Length = 0 Then sResultsTable = RESULTS_PREFIX & SafeTableName(msStrategy)

        ' The table collection is refreshed so that the existence checks below see the database's
        ' current tables.
        moDBResults.TableDefs.Refresh()

        If Not DAOTableExists(moDBResults, sResultsTable) Then Exit Sub

        ' An existing FocusList table is used as it is and kept; only a link created here is
        ' removed at the end.
        If Not DAOTableExists(moDBResults, "FocusList") Then
            Call DAOCreateLinkedTable(moDBResults, "FocusList", "FocusList", sProfilePath)
            bCreatedLinkedTable = True
        End If

        ' With the LEFT JOIN, a result row finds no FocusList match exactly when FocusList.Symbol
        ' is NULL, so only rows for symbols missing from the list are deleted.
        sSQL = "DELETE [" & sResultsTable & "].* " & _
               "FROM [" & sResultsTable & "] " & _
               "LEFT JOIN [FocusList] " & _
               "ON [" & sResultsTable & "].[Symbol] = [FocusList].[Symbol] " & _
               "WHERE [FocusList].[Symbol] IS NULL"

        moDBResults.Execute(sSQL)

        If bCreatedLinkedTable Then
            Call DAODeleteTable(moDBResults, "FocusList")
        End If
    End Sub

    ''' <summary>
    ''' Deletes rows that fail sKeepFilter or whose symbol is absent from the source table;
    ''' sKeepFilter is inserted as raw SQL and may name columns of either table.
    ''' </summary>
    Public Sub DeleteResultsByFilter(ByVal sProfilePath As String, ByVal sOmniDataDBPath As String, ByVal sResultsTable As String, ByVal sKeepFilter As String, ByVal bStaticList As Boolean)
        Dim sSQL As String
        Dim bCreatedLinkedTable As Boolean

        Dim sConnect As String
        Dim sSourceTable As String

        If sResultsTable.Length = 0 Then sResultsTable = RESULTS_PREFIX & SafeTableName(msStrategy)

        moDBResults.TableDefs.Refresh()

        If Not DAOTableExists(moDBResults, sResultsTable) Then Exit Sub

        ' With bStaticList True the link is FocusList from sProfilePath; with False it is Symbols
        ' from sOmniDataDBPath.
        sConnect = IIf(bStaticList = True, sProfilePath, sOmniDataDBPath)
        sSourceTable = IIf(bStaticList = True, "FocusList", "Symbols")

        If Not DAOTableExists(moDBResults, sSourceTable) Then
            Call DAOCreateLinkedTable(moDBResults, sSourceTable, sSourceTable, sConnect)
            bCreatedLinkedTable = True
        End If

        ' Unmatched rows also make source-table columns NULL in the filter, but the IS NULL branch
        ' removes those rows whatever the filter yields.
        sSQL = "DELETE [" & sResultsTable & "].* " & _
               "FROM [" & sResultsTable & "] " & _
               "LEFT JOIN [" & sSourceTable & "] " & _
               "ON [" & sResultsTable & "].[Symbol] = [" & sSourceTable & "].[Symbol] " & _
               "WHERE " & _
               "NOT (" & sKeepFilter & ") OR " & _
               "[" & sSourceTable & "].[Symbol] IS NULL"

        moDBResults.Execute(sSQL)

        If bCreatedLinkedTable Then
            Call DAODeleteTable(moDBResults, sSourceTable)
        End If
    End Sub

    ''' <summary>
    ''' Removes this symbol's rows for every UniqueID, date and item; the WHERE columns are the ones
    ''' covered by the symbol-delete index.
    ''' </summary>
    Public Sub DeleteSymbolResults(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
        Dim sSQL As String
        Dim sTableName As String

        sTableName = RESULTS_PREFIX & SafeTableName(msStrategy)

        'build the SQL DELETE string
        sSQL = "DELETE FROM [" & sTableName & "] " & _
               "WHERE [Symbol]='" & SQLFixup(sSymbol) & "' " & _
               "AND [Country]='" & SQLFixup(sCountry) & "' " & _
               "AND [Exchange]='" & SQLFixup(sExchange) & "' " & _
               "AND [SymbolType]=" & CInt(nSymbolType)

        ' Cached entries could still describe the deleted rows, so the cache is reset after the
        ' delete.
        moDBResults.Execute(sSQL)

        moCache.Reset()
    End Sub

    ''' <summary>
    ''' Works without an instance by opening the database at sResultsPath itself; it does not touch
    ''' any instance's cache or queries.
    ''' </summary>
    Public Shared Sub DeleteAllResults(ByVal sResultsPath As String, ByVal sStrategy As String)
        Dim sTableName As String
        Dim oDBResults As dao.Database

        sTableName = RESULTS_PREFIX & SafeTableName(sStrategy)

        oDBResults = goDBEngine.OpenDatabase(sResultsPath)

        Try
            If DAOTableExists(oDBResults, sTableName) Then

                oDBResults.Execute("DROP TABLE [" & sTableName & "]")

            End If
        Finally
            ' Finally closes the database even when the DROP fails.
            oDBResults.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Used by Initialize when the indexes are incomplete; it drops the table rather than emptying
    ''' it, so the table must be created again afterwards.
    ''' </summary>
    Private Sub DeleteAllResults()
        Dim sSQL As String
        Dim sTableName As String

        sTableName = RESULTS_PREFIX & SafeTableName(msStrategy)

        If DAOTableExists(moDBResults, sTableName) Then

            sSQL = "DROP TABLE [" & sTableName & "]"

            moDBResults.Execute(sSQL)

        End If

        moCache.Reset()
    End Sub

    Private Sub CreateResultsTable(ByVal sTableName As String)
        Dim sSQL As String

        ' The primary key spans all ten identifying columns, so one DataSingle value is stored per
        ' UniqueID, symbol, periodicity, compression, date, item and item number.
        sSQL = "CREATE TABLE [" & sTableName & "] " & _
                    "([UniqueID]         TEXT(255) NOT NULL, " & _
                    "[Symbol]            TEXT(255) NOT NULL, " & _
                    "[Country]           TEXT(255) NOT NULL, " & _
                    "[Exchange]          TEXT(255) NOT NULL, " & _
                    "[SymbolType]        INT NOT NULL, " & _
                    "[Periodicity]       INT NOT NULL, " & _
                    "[Compression]       INT NOT NULL, " & _
                    "[Date]              DATE, " & _
                    "[Item]              TEXT(255) NOT NULL, " & _
                    "[ItemNr]            INT NOT NULL, " & _
                    "[DataSingle]        SINGLE, " & _
                    "[DataDate]          DATE, " & _
                    "[DataBlob]          IMAGE, " & _
                    "Primary Key ([UniqueID], [Symbol], [Country], [Exchange], [SymbolType], [Periodicity], [Compression], [Date], [Item], [ItemNr]))"


        moDBResults.Execute(sSQL)

        'create a DAO index on the table
        sSQL = "Create Index [" & sTableName & INDEX_NAME_SEEK & "] " & _
                   "ON [" & sTableName & "] " & _
                   "([UniqueID], " & _
                   "[Symbol], " & _
                   "[Country], " & _
                   "[Exchange], " & _
                   "[SymbolType], " & _
                   "[Periodicity], " & _
                   "[Compression], " & _
                   "[Date], " & _
                   "[Item], " & _
                   "[ItemNr]);"

        ' This index covers the primary-key columns in the same order.
        moDBResults.Execute(sSQL)

        'the table name is prefixed to the index name, so the index name does not conflict with another index
        sSQL = "Create Index [" & sTableName & INDEX_NAME_UPDATE & "] " & _
                   "ON [" & sTableName & "] " & _
                   "([Periodicity], " & _
                   "[Compression], " & _
                   "[Date], " & _
                   "[Item], " & _
                   "[ItemNr]);"

        moDBResults.Execute(sSQL)

        ' This index matches the four columns that DeleteSymbolResults filters on.
        sSQL = "Create Index [" & sTableName & INDEX_NAME_SYMBOL_DELETE & "] " & _
               "ON [" & sTableName & "] " & _
               "([Symbol], " & _
               "[Country], " & _
               "[Exchange], " & _
               "[SymbolType]);"

        moDBResults.Execute(sSQL)

    End Sub

    ''' <summary>
    ''' No database access happens here; the CResult gets this manager, the strategy's table name
    ''' and a recordset variable that is still Nothing.
    ''' </summary>
    Public Function GetResult(ByVal sUniqueID As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As CVotingResultBase
        Dim oResult As CResult

        Dim rsTemp As dao.Recordset = Nothing
        Dim sTableName As String

        sTableName = RESULTS_PREFIX & SafeTableName(msStrategy)

        oResult = New CResult(Me, sUniqueID, sSymbol, sCountry, sExchange, nSymbolType, sTableName, rsTemp)

        Return oResult

    End Function

    ''' <summary>
    ''' Returns True only when all three named indexes are found, comparing names without regard to
    ''' case.
    ''' </summary>
    Private Function IndexesExist(ByVal sTableName As String) As Boolean
        Dim i As Integer
        Dim nCount As Integer

        For i = 0 To moDBResults.TableDefs(sTableName).Indexes.Count - 1

            If StrComp(moDBResults.TableDefs(sTableName).Indexes(i).Name, sTableName & INDEX_NAME_SEEK, vbTextCompare) = 0 Or
                StrComp(moDBResults.TableDefs(sTableName).Indexes(i).Name, sTableName & INDEX_NAME_UPDATE, vbTextCompare) = 0 Or
                StrComp(moDBResults.TableDefs(sTableName).Indexes(i).Name, sTableName & INDEX_NAME_SYMBOL_DELETE, vbTextCompare) = 0 Then

                nCount = nCount + 1

            End If

            ' The loop stops early once all three names have been counted.
            If nCount = 3 Then Exit For

        Next i

        If nCount = 3 Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Drops any existing copies of the four queries and creates them again from the current table
    ''' name; lStep records how far it got for the error log.
    ''' </summary>
    Private Sub SetupQueryDefs(ByVal sTableName As String)
        Dim i As Integer
        Dim sUpdate As String
        Dim sDelete As String
        Dim sDeleteItem As String
        Dim sInsert As String
        Dim lStep As Integer

        On Error GoTo PROC_ERR

        lStep = 1

        ' i advances only when nothing is deleted, because a deletion shifts later queries down
        ' into position i.
        Do While i < moDBResults.QueryDefs.Count
            If StrComp(moDBResults.QueryDefs(i).Name, sTableName & QUERYDEF_UPDATE_NAME, vbTextCompare) = 0 _
                    Or StrComp(moDBResults.QueryDefs(i).Name, sTableName & QUERYDEF_INSERT_NAME, vbTextCompare) = 0 _
                    Or StrComp(moDBResults.QueryDefs(i).Name, sTableName & QUERYDEF_DELETE_ALL_NAME, vbTextCompare) = 0 _
                    Or StrComp(moDBResults.QueryDefs(i).Name, sTableName & QUERYDEF_DELETE_ITEM_NAME, vbTextCompare) = 0 _
                    Then

                moDBResults.QueryDefs.Delete(moDBResults.QueryDefs(i).Name)
            Else
                i = i + 1
            End If
        Loop

        lStep = 2
        ' Update changes DataSingle on the single row whose ten key fields all match the
        ' parameters.
        sUpdate = "Parameters [parUniqueID] Text, [parSymbol] Text, [parCountry] Text, [parExchange] Text, [parSymbolType] Int, [parPeriodicity] Int, [parCompression] Int, [parDate] Date, [parItem] Text, [parItemNr] Int, [parData] Single; " & _
                "Update [" & sTableName & "] " & _
                "Set [DataSingle] = [parData] " & _
                "Where " & _
                    "[UniqueID] = [parUniqueID] " & _
                    "And " & _
                    "[Symbol] = [parSymbol] " & _
                    "AND " & _
                    "[Country] = [parCountry] " & _
                    "AND " & _
                    "[Exchange] = [parExchange] " & _
                    "AND " & _
                    "[SymbolType] = [parSymbolType] " & _
                    "AND " & _
                    "[Periodicity] = [parPeriodicity] " & _
                    "AND " & _
                    "[Compression] = [parCompression] " & _
                    "AND " & _
                    "[Date] = [parDate] " & _
                    "AND " & _
                    "[Item] = [parItem] " & _
                    "AND " & _
                    "[ItemNr] = [parItemNr];"

        lStep = 3
        ' Insert writes the ten key fields plus DataSingle; DataDate and DataBlob are left empty.
        sInsert = "Parameters [parUniqueID] Text, [parSymbol] Text, [parCountry] Text, [parExchange] Text, [parSymbolType] Int, [parPeriodicity] Int, [parCompression] Int, [parDate] Date, [parItem] Text, [parItemNr] Int, [parData] Single; " & _
               "Insert Into [" & sTableName & "] " & _
               "(" & _
               "[UniqueID], " & _
               "[Symbol], " & _
               "[Country], " & _
               "[Exchange], " & _
               "[SymbolType], " & _
               "[Periodicity], " & _
               "[Compression], " & _
               "[Date], " & _
               "[Item], " & _
               "[ItemNr], " & _
               "[DataSingle]" & _
               ") " & _
               "Values(" & _
               "[parUniqueID], " & _
               "[parSymbol], " & _
               "[parCountry], " & _
               "[parExchange], " & _
               "[parSymbolType], " & _
               "[parPeriodicity], " & _
               "[parCompression], " & _
               "[parDate], " & _
               "[parItem], " & _
               "[parItemNr], " & _
               "[parData]);"

        lStep = 4
        ' This query deletes every row for one UniqueID and symbol, across all periodicities,
        ' dates and items.
        sDelete = "Parameters [parUniqueID] Text, [parSymbol] Text, [parCountry] Text, [parExchange] Text, [parSymbolType] Int; " & _
                "Delete From [" & sTableName & "] " & _
                "Where " & _
                "[UniqueID] = [parUniqueID] " & _
                "And " & _
                "[Symbol] = [parSymbol] " & _
                "AND " & _
                "[Country] = [parCountry] " & _
                "AND " & _
                "[Exchange] = [parExchange] " & _
                "AND " & _
                "[SymbolType] = [parSymbolType];"

        lStep = 5
        ' Periodicity, Compression and Date are declared as parameters, but the WHERE filters only
        ' up to Item, so rows of that item are deleted for every periodicity, compression and
        ' date.
        sDeleteItem = "Parameters [parUniqueID] Text, [parSymbol] Text, [parCountry] Text, [parExchange] Text, [parSymbolType] Int, [parPeriodicity] Int, [parCompression] Int, [parDate] Date, [parItem] Text; " & _
            "Delete From [" & sTableName & "] " & _
            "Where " & _
            "[UniqueID] = [parUniqueID] " & _
            "And " & _
            "[Symbol] = [parSymbol] " & _
            "AND " & _
            "[Country] = [parCountry] " & _
            "AND " & _
            "[Exchange] = [parExchange] " & _
            "AND " & _
            "[SymbolType] = [parSymbolType] " & _
            "AND " & _
            "[Item] = [parItem];"

        lStep = 6
        moDBResults.CreateQueryDef(sTableName & QUERYDEF_UPDATE_NAME, sUpdate)

        lStep = 7
        moDBResults.CreateQueryDef(sTableName & QUERYDEF_INSERT_NAME, sInsert)

        lStep = 8
        moDBResults.CreateQueryDef(sTableName & QUERYDEF_DELETE_ALL_NAME, sDelete)

        lStep = 9
        moDBResults.CreateQueryDef(sTableName & QUERYDEF_DELETE_ITEM_NAME, sDeleteItem)

        lStep = 10
        Exit Sub

' Errors are logged and the sub returns without raising them, so Initialize carries on even if
' some queries were not created; steps 6 to 9 show which CreateQueryDef failed.
PROC_ERR:

        Log("CResultsMgr SetUpQueryDefs" & lStep)
        Log("CResultsMgr SetUpQueryDefs sTableName" & sTableName)
        ' After the delete loop i can equal Count, so the name is read only when i still indexes a
        ' query.
        If i < moDBResults.QueryDefs.Count Then Log("CResultsMgr SetUpQueryDefs QueryDef Name" & moDBResults.QueryDefs(i).Name)
        Log("CResultsMgr SetUpQueryDefs " & moDBResults.Name)
        Log("CResultsMgr SetUpQueryDefs " & i)

    End Sub

    ''' <summary>
    ''' As the default property, a query can be fetched by indexing the manager with the table name
    ''' and a suffix, as in oMgr(sTableName &amp; "_INSERT_RESULTS").
    ''' </summary>
    Default Friend ReadOnly Property QueryDef(ByVal sName As String) As dao.QueryDef
        Get
            QueryDef = moDBResults.QueryDefs.Item(sName)
        End Get
    End Property

    'converts the given string to binary value.
    Public Shared Sub StringToBinary(ByVal sString As String, ByVal oBin As System.IO.BinaryWriter)
        ' Nothing is written as an empty string, that is, a single zero byte; a string longer than
        ' 255 characters makes CByte raise OverflowException before anything is written.
        sString = IIf(IsNothing(sString), "", sString)
        Dim nLen As Byte = CByte(sString.Length)
        ' For "ABC" this writes the byte 3 and then the three characters in the writer's encoding,
        ' so the prefix counts characters, not bytes.
        oBin.Write(nLen)
        oBin.Write(sString.ToCharArray())
    End Sub

    Public Shared Function StringFromBinary(ByVal oBin As System.IO.BinaryReader) As String
        ' The prefix is read as a character count, which matches StringToBinary when the reader
        ' uses the same encoding as the writer.
        Dim nLen As Byte = oBin.ReadByte()
        StringFromBinary = New String(oBin.ReadChars(CInt(nLen)))
    End Function


End Class
