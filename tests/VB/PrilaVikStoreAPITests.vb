Imports System.IO
Imports CallaRo
Imports PrilaVikStoreAPI
Imports Xunit

' 005_PrilaVikStoreAPI: the strategy blocks' results store, as 100's strategy manager uses it (a CResultsMgr
' on the results database, a CResult per strategy and symbol from GetResult, the deletes of its cleanup).
Public Class PrilaVikStoreAPITests

    Private Shared ReadOnly mdDay As Date = #1/2/2024#

    Private Shared Function NewDatabase(ByVal sName As String) As String
        Return Path.Combine(Path.GetTempPath(), sName & Guid.NewGuid().ToString("N") & ".otr")
    End Function

    ' A row of the results table, written through the table's own insert query
    Private Shared Sub InsertRow(ByVal oDB As dao.Database, ByVal sUniqueID As String, ByVal sSymbol As String, ByVal fData As Single)
        Dim oQueryDef As dao.QueryDef = oDB.QueryDefs("Results_S1_INSERT_RESULTS")
        oQueryDef.Parameters("parUniqueID").Value = sUniqueID
        oQueryDef.Parameters("parSymbol").Value = sSymbol
        oQueryDef.Parameters("parCountry").Value = "US"
        oQueryDef.Parameters("parExchange").Value = "NASDAQ"
        oQueryDef.Parameters("parSymbolType").Value = enuSymbolType.enuSymbolTypeStock
        oQueryDef.Parameters("parPeriodicity").Value = enuPeriodicity.Daily
        oQueryDef.Parameters("parCompression").Value = 1
        oQueryDef.Parameters("parDate").Value = mdDay
        oQueryDef.Parameters("parItem").Value = "RSI"
        oQueryDef.Parameters("parItemNr").Value = 0
        oQueryDef.Parameters("parData").Value = fData
        oQueryDef.Execute(dao.RecordsetOptionEnum.dbFailOnError)
    End Sub

    Private Shared Function Symbols(ByVal oDB As dao.Database) As String()
        Dim oRS As dao.Recordset = oDB.OpenRecordset("SELECT [UniqueID], [Symbol] FROM [Results_S1] ORDER BY [UniqueID], [Symbol]", dao.RecordsetTypeEnum.dbOpenSnapshot)
        Dim oSymbols As New List(Of String)
        Do Until oRS.EOF
            oSymbols.Add(oRS.Fields("UniqueID").Value & ":" & oRS.Fields("Symbol").Value)
            oRS.MoveNext()
        Loop
        oRS.Close()
        Return oSymbols.ToArray()
    End Function

    <Fact>
    Public Sub ResultsAreSavedAndLoadedPerKey()
        Dim sPath As String = NewDatabase("Results")
        Dim oMgr As New CResultsMgr(sPath, "S1", PelviLix.modUtility.goDBEngine().CreateDatabase(sPath, ""))
        Dim oResult As CVotingResultBase = oMgr.GetResult("U1", "MSFT", "US", "NASDAQ", enuSymbolType.enuSymbolTypeStock)
        Dim fValue As Single, bValue As Boolean, dValue As Date, afValues() As Single = Nothing

        oResult.SaveFloat(enuPeriodicity.Daily, 1, mdDay, "RSI", 55.5F)
        oResult.SaveBoolean(enuPeriodicity.Daily, 1, mdDay, "Long", True)
        oResult.SaveDate(enuPeriodicity.Daily, 1, mdDay, "Entry", #1/3/2024#)
        oResult.SaveFloatArray(enuPeriodicity.Daily, 1, mdDay, "Bands", New Single() {1, 2, 3})
        oResult.SaveBinary(enuPeriodicity.Daily, 1, mdDay, "Blob", New Byte() {7, 8})
        oResult.SaveFloat(enuPeriodicity.Daily, 1, mdDay, "RSI", 60.25F)

        Assert.True(oResult.LoadFloat(enuPeriodicity.Daily, 1, mdDay, "RSI", fValue))
        Assert.Equal(60.25F, fValue)
        Assert.True(oResult.LoadBoolean(enuPeriodicity.Daily, 1, mdDay, "Long", bValue))
        Assert.True(bValue)
        Assert.True(oResult.LoadDate(enuPeriodicity.Daily, 1, mdDay, "Entry", dValue))
        Assert.Equal(#1/3/2024#, dValue)
        Assert.Equal(3, oResult.LoadFloatArray(enuPeriodicity.Daily, 1, mdDay, "Bands", afValues))
        Assert.Equal(New Single() {1, 2, 3}, afValues)
        Assert.Equal(New Byte() {7, 8}, oResult.LoadBinary(enuPeriodicity.Daily, 1, mdDay, "Blob"))
        ' Another day, bar size, item, unique ID or symbol is another key
        Assert.False(oResult.LoadFloat(enuPeriodicity.Daily, 1, #1/3/2024#, "RSI", fValue))
        Assert.False(oResult.LoadFloat(enuPeriodicity.Weekly, 1, mdDay, "RSI", fValue))
        Assert.False(oResult.LoadFloat(enuPeriodicity.Daily, 1, mdDay, "MACD", fValue))
        Assert.False(oMgr.GetResult("U2", "MSFT", "US", "NASDAQ", enuSymbolType.enuSymbolTypeStock).LoadFloat(enuPeriodicity.Daily, 1, mdDay, "RSI", fValue))
        ' The other symbol's result, from this one, shares the store
        oResult.GetResult("U1", "IBM", "US", "NYSE", enuSymbolType.enuSymbolTypeStock).SaveFloat(enuPeriodicity.Daily, 1, mdDay, "RSI", 40)
        Assert.True(oMgr.GetResult("U1", "IBM", "US", "NYSE", enuSymbolType.enuSymbolTypeStock).LoadFloat(enuPeriodicity.Daily, 1, mdDay, "RSI", fValue))
        Assert.Equal(40.0F, fValue)
        oResult.DeleteItem(enuPeriodicity.Daily, 1, mdDay, "RSI")
        Assert.False(oResult.LoadFloat(enuPeriodicity.Daily, 1, mdDay, "RSI", fValue))
    End Sub

    <Fact>
    Public Sub TheResultsTableAndItsQueriesAreMadeAndAResultDeletesItsRows()
        Dim sPath As String = NewDatabase("Results")
        Dim oDB As dao.Database = PelviLix.modUtility.goDBEngine().CreateDatabase(sPath, "")
        Dim oMgr As New CResultsMgr(sPath, "S1", oDB)
        Dim asIndexes As New List(Of String)

        For Each oIndex As dao.Index In oDB.TableDefs("Results_S1").Indexes
            asIndexes.Add(oIndex.Name)
        Next
        Assert.Superset(New HashSet(Of String) From {"Results_S1_SEEK_RESULTS", "Results_S1_UPDATE_RESULTS", "Results_S1_DELETE_SYMBOL_RESULTS"}, New HashSet(Of String)(asIndexes))
        InsertRow(oDB, "U1", "MSFT", 1)
        InsertRow(oDB, "U1", "IBM", 2)
        InsertRow(oDB, "U2", "MSFT", 3)
        ' A second manager on the same database keeps the table and makes its queries again
        oMgr = New CResultsMgr(sPath, "S1", oDB)
        Assert.Equal(4, oDB.QueryDefs.Count)
        Assert.Equal(3, oDB.TableDefs("Results_S1").RecordCount)

        oMgr.GetResult("U1", "MSFT", "US", "NASDAQ", enuSymbolType.enuSymbolTypeStock).DeleteAll()
        Assert.Equal({"U1:IBM", "U2:MSFT"}, Symbols(oDB))
        ' and one item, by its own delete
        oMgr.GetResult("U2", "MSFT", "US", "NASDAQ", enuSymbolType.enuSymbolTypeStock).DeleteItem(enuPeriodicity.Daily, 1, mdDay, "RSI")
        Assert.Equal({"U1:IBM"}, Symbols(oDB))
        oDB.Close()
    End Sub

    <Fact>
    Public Sub ResultsAreDeletedBySymbolAndAll()
        Dim sPath As String = NewDatabase("Results")
        Dim oDB As dao.Database = PelviLix.modUtility.goDBEngine().CreateDatabase(sPath, "")
        Dim oMgr As New CResultsMgr(sPath, "S1", oDB)
        Dim oResult As CVotingResultBase = oMgr.GetResult("U1", "IBM", "US", "NASDAQ", enuSymbolType.enuSymbolTypeStock)
        Dim fValue As Single

        InsertRow(oDB, "U1", "MSFT", 1)
        InsertRow(oDB, "U2", "MSFT", 2)
        InsertRow(oDB, "U1", "IBM", 3)
        oResult.SaveFloat(enuPeriodicity.Daily, 1, mdDay, "RSI", 1)
        oMgr.DeleteSymbolResults("MSFT", "US", "NASDAQ", enuSymbolType.enuSymbolTypeStock)
        Assert.Equal({"U1:IBM"}, Symbols(oDB))
        ' and the store's values are gone with them
        Assert.False(oResult.LoadFloat(enuPeriodicity.Daily, 1, mdDay, "RSI", fValue))

        oDB.Close()
        CResultsMgr.DeleteAllResults(sPath, "S1")
        oDB = PelviLix.modUtility.goDBEngine().OpenDatabase(sPath)
        Assert.False(PelviLix.modDBUtils.DAOTableExists(oDB, "Results_S1"))
        oDB.Close()
    End Sub

    <Fact>
    Public Sub ResultsOfSymbolsOffTheFocusListOrTheFilterAreDeleted()
        Dim sProfile As String = NewDatabase("Profile")
        Dim oProfile As dao.Database = PelviLix.modUtility.goDBEngine().CreateDatabase(sProfile, "")
        oProfile.Execute("CREATE TABLE [FocusList] ([Symbol] TEXT(255))")
        oProfile.Execute("INSERT INTO [FocusList] ([Symbol]) VALUES ('MSFT')")
        oProfile.Execute("INSERT INTO [FocusList] ([Symbol]) VALUES ('IBM')")
        oProfile.Close()
        Dim sPath As String = NewDatabase("Results")
        Dim oDB As dao.Database = PelviLix.modUtility.goDBEngine().CreateDatabase(sPath, "")
        Dim oMgr As New CResultsMgr(sPath, "S1", oDB)

        InsertRow(oDB, "U1", "MSFT", 1)
        InsertRow(oDB, "U1", "IBM", 2)
        InsertRow(oDB, "U1", "AAPL", 3)
        oMgr.DeleteResultsNotInFL(sProfile, "")
        Assert.Equal({"U1:IBM", "U1:MSFT"}, Symbols(oDB))
        ' The focus list as a static list, with a filter that keeps MSFT alone
        oMgr.DeleteResultsByFilter(sProfile, "", "", "[FocusList].[Symbol] = 'MSFT'", True)
        Assert.Equal({"U1:MSFT"}, Symbols(oDB))
        ' The linked lists are gone again
        Assert.False(PelviLix.modDBUtils.DAOTableExists(oDB, "FocusList"))
        oDB.Close()
    End Sub

End Class
