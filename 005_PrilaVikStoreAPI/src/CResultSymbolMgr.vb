Imports PelviLix.modDBUtils
Imports CallaRo

''' <summary>
''' The symbols of a results database: one row per symbol, country, exchange, type, periodicity
''' and compression, numbered by SymbolIndex, which the strategies' order tables (093's COrders)
''' key their rows on. The class was in no folder of the project and is written for this project
''' from its callers (093 COrders, 089 CPatternResults and CPatternManager); its deletes follow
''' CResultsMgr's.
''' </summary>
Public Class CResultSymbolMgr

    Private Const SYMBOLS_TABLE As String = "ResultSymbols"
    Private Const INDEX_NAME_SEEK As String = "_SEEK_SYMBOLS"

    Private moDBResults As dao.Database
    Private mnSymbolIndex As Integer
    Private mcolSymbolIndexes As New Hashtable

    Public Sub New(ByVal oDBResults As dao.Database)
        moDBResults = oDBResults
        If moDBResults Is Nothing Then Exit Sub
        If Not DAOTableExists(moDBResults, SYMBOLS_TABLE) Then
            moDBResults.Execute("CREATE TABLE [" & SYMBOLS_TABLE & "] (" & _
                                "[SymbolIndex] COUNTER, [Symbol] TEXT(255) NOT NULL, [Country] TEXT(255) NOT NULL, " & _
                                "[Exchange] TEXT(255) NOT NULL, [SymbolType] INT NOT NULL, [Periodicity] INT NOT NULL, " & _
                                "[Compression] INT NOT NULL, Primary Key ([SymbolIndex]))")
            moDBResults.Execute("CREATE UNIQUE INDEX [" & SYMBOLS_TABLE & INDEX_NAME_SEEK & "] ON [" & SYMBOLS_TABLE & "] " & _
                                "([Symbol], [Country], [Exchange], [SymbolType], [Periodicity], [Compression])")
        End If
    End Sub

    Public Sub Dispose()
        moDBResults = Nothing
        mcolSymbolIndexes.Clear()
    End Sub

    ''' <summary>
    ''' For example "MSFT", "US", "NASDAQ", type 1, periodicity 2 and compression 1 give
    ''' "MSFT;US;NASDAQ;1;2;1".
    ''' </summary>
    Public Shared Function MakeKey(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String
        Return sSymbol & ";" & sCountry & ";" & sExchange & ";" & CInt(nSymbolType) & ";" & CInt(nPeriodicity) & ";" & nCompression
    End Function

    Public ReadOnly Property TableName() As String
        Get
            Return SYMBOLS_TABLE
        End Get
    End Property

    ''' <summary>
    ''' The index of the symbol that SetSymbolInfo chose last.
    ''' </summary>
    Public ReadOnly Property SymbolIndex() As Integer
        Get
            Return mnSymbolIndex
        End Get
    End Property

    ''' <summary>
    ''' Chooses the symbol, adding its row where the table lacks it.
    ''' </summary>
    Public Sub SetSymbolInfo(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
        Dim sKey As String = MakeKey(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression)
        Dim rsSymbols As dao.Recordset

        If mcolSymbolIndexes.ContainsKey(sKey) Then
            mnSymbolIndex = CInt(mcolSymbolIndexes(sKey))
            Exit Sub
        End If
        rsSymbols = moDBResults.OpenRecordset(SYMBOLS_TABLE, dao.RecordsetTypeEnum.dbOpenTable)
        Try
            rsSymbols.Index = SYMBOLS_TABLE & INDEX_NAME_SEEK
            rsSymbols.Seek("=", sSymbol, sCountry, sExchange, CInt(nSymbolType), CInt(nPeriodicity), nCompression)
            If rsSymbols.NoMatch Then
                rsSymbols.AddNew()
                rsSymbols.Fields("Symbol").Value = sSymbol
                rsSymbols.Fields("Country").Value = sCountry
                rsSymbols.Fields("Exchange").Value = sExchange
                rsSymbols.Fields("SymbolType").Value = CInt(nSymbolType)
                rsSymbols.Fields("Periodicity").Value = CInt(nPeriodicity)
                rsSymbols.Fields("Compression").Value = nCompression
                rsSymbols.Update()
                rsSymbols.Bookmark = rsSymbols.LastModified
            End If
            mnSymbolIndex = CInt(rsSymbols.Fields("SymbolIndex").Value)
        Finally
            rsSymbols.Close()
        End Try
        mcolSymbolIndexes(sKey) = mnSymbolIndex
    End Sub

    ''' <summary>
    ''' The symbols, in order, that have a row in sOrdersTable at this periodicity and compression;
    ''' where the database holds the table sFilterTable, only the symbols it lists.
    ''' </summary>
    Public Function GetOrderSymbols(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sOrdersTable As String, ByVal sFilterTable As String) As String()
        Dim oQueryDef As dao.QueryDef
        Dim rsSymbols As dao.Recordset
        Dim colSymbols As New List(Of String)
        Dim sSQL As String

        sSQL = "PARAMETERS [parPeriodicity] Int, [parCompression] Int; " & _
               "SELECT DISTINCT [" & SYMBOLS_TABLE & "].[Symbol] FROM [" & SYMBOLS_TABLE & "] " & _
               "INNER JOIN [" & sOrdersTable & "] ON [" & SYMBOLS_TABLE & "].[SymbolIndex] = [" & sOrdersTable & "].[SymbolIndex] " & _
               "WHERE [" & SYMBOLS_TABLE & "].[Periodicity] = [parPeriodicity] AND [" & SYMBOLS_TABLE & "].[Compression] = [parCompression]"
        If DAOTableExists(moDBResults, sFilterTable) Then
            sSQL = sSQL & " AND [" & SYMBOLS_TABLE & "].[Symbol] IN (SELECT [Symbol] FROM [" & sFilterTable & "])"
        End If
        oQueryDef = moDBResults.CreateQueryDef("", sSQL & " ORDER BY [" & SYMBOLS_TABLE & "].[Symbol]")
        oQueryDef.Parameters("parPeriodicity").Value = CInt(nPeriodicity)
        oQueryDef.Parameters("parCompression").Value = nCompression
        rsSymbols = oQueryDef.OpenRecordset(dao.RecordsetTypeEnum.dbOpenSnapshot)
        Try
            Do Until rsSymbols.EOF
                colSymbols.Add(CStr(rsSymbols.Fields("Symbol").Value))
                rsSymbols.MoveNext()
            Loop
        Finally
            rsSymbols.Close()
        End Try
        Return colSymbols.ToArray()
    End Function

    ''' <summary>
    ''' Deletes the symbols that the profile's FocusList lacks (their orders are left without a
    ''' symbol, which COrders.CleanupTable removes).
    ''' </summary>
    Public Sub DeleteSymbolsNotInFL(ByVal sProfileDBPath As String)
        Dim bCreatedLinkedTable As Boolean

        If Not DAOTableExists(moDBResults, "FocusList") Then
            Call DAOCreateLinkedTable(moDBResults, "FocusList", "FocusList", sProfileDBPath)
            bCreatedLinkedTable = True
        End If
        moDBResults.Execute("DELETE [" & SYMBOLS_TABLE & "].* FROM [" & SYMBOLS_TABLE & "] " & _
                            "LEFT JOIN [FocusList] ON [" & SYMBOLS_TABLE & "].[Symbol] = [FocusList].[Symbol] " & _
                            "WHERE [FocusList].[Symbol] IS NULL")
        If bCreatedLinkedTable Then Call DAODeleteTable(moDBResults, "FocusList")
        mcolSymbolIndexes.Clear()
    End Sub

    ''' <summary>
    ''' Deletes the symbols that the profile's FocusList (a static list) or the data's Symbols table
    ''' lacks, or that sKeepFilter does not keep.
    ''' </summary>
    Public Sub DeleteSymbolsByFilter(ByVal sProfilePath As String, ByVal sOmniDataDBPath As String, ByVal sKeepFilter As String, ByVal bStaticList As Boolean)
        Dim bCreatedLinkedTable As Boolean
        Dim sSourceTable As String = IIf(bStaticList, "FocusList", "Symbols")

        If Not DAOTableExists(moDBResults, sSourceTable) Then
            Call DAOCreateLinkedTable(moDBResults, sSourceTable, sSourceTable, IIf(bStaticList, sProfilePath, sOmniDataDBPath))
            bCreatedLinkedTable = True
        End If
        moDBResults.Execute("DELETE [" & SYMBOLS_TABLE & "].* FROM [" & SYMBOLS_TABLE & "] " & _
                            "LEFT JOIN [" & sSourceTable & "] ON [" & SYMBOLS_TABLE & "].[Symbol] = [" & sSourceTable & "].[Symbol] " & _
                            "WHERE NOT (" & sKeepFilter & ") OR [" & sSourceTable & "].[Symbol] IS NULL")
        If bCreatedLinkedTable Then Call DAODeleteTable(moDBResults, sSourceTable)
        mcolSymbolIndexes.Clear()
    End Sub

End Class
