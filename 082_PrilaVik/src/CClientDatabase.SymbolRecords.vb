' Written for this project from the callers in CFileDatabase, CBatchDownload, COmniScans,
' CSymbolList and modDataGlobal: the symbols database's members that no file held. The symbols
' are the table [Symbols] (Symbol, Country, Type, Exchange, Name, Status, StartDate, EndDate, the
' last bar Open/High/Low/Close/Volume, PrevClose ...), the files the server is asked for
' [FileRequests], the symbols whose cached data was found corrupted [SymbolCorrupted], the symbols
' of a partial download [DownloadedSymbols]; fundamentals history and rankings are the tables
' [FundamentalsHistory] and [ZacksRanking] (Symbol, Date and one column a field).
Imports System.Data.OleDb
Imports System.IO

Partial Public Class CClientDatabase

    Private mbThreadUpdate As Boolean

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseDatabases()
    End Sub

#Region "Opening"

    ' The version of the database (DBInfo, as DatabaseVersion reads it) is kept as it is: the
    ' schema changes come from the server's packages (UpdateDatabaseDefinition)
    Private Sub CheckVersion()
        moDBVersion = New Version(moIni.LoadData("DBInfo", "DatabaseVersion", moVersion_27.ToString()))
        moOSVersion = New Version(moIni.LoadData("DBInfo", "OmniScanVersion", moOSVersion_1.ToString()))
    End Sub

    ''' <summary>Loads the symbols table into memory (SymbolsTable); bDatabases also opens the databases again</summary>
    Public Sub OpenObjects(ByVal bDatabases As Boolean)
        If bDatabases AndAlso moDB Is Nothing Then OpenDatabases()
        mbObjectsReleased = False
        If mbSymbols AndAlso moDB IsNot Nothing AndAlso moDB.TableExists("Symbols") Then
            mdtSymbols = moDB.GetDataTable("SELECT * FROM [Symbols] ORDER BY Symbol", "Symbols")
            mdtSymbols.PrimaryKey = New DataColumn() {mdtSymbols.Columns("Symbol")}
        End If
    End Sub

    ''' <summary>Frees the symbols table (and the databases) while another program updates the file</summary>
    Public Sub ReleaseObjects(ByVal bDatabases As Boolean)
        WaitOpenObjectsFinished()
        mbObjectsReleased = True
        If mdtSymbols IsNot Nothing Then mdtSymbols.Dispose()
        mdtSymbols = Nothing
        If bDatabases Then CloseDatabases()
    End Sub

    ''' <summary>Waits for a deferred load of the symbols table (OpenObjectsDeferred)</summary>
    Public Sub WaitOpenObjectsFinished()
        Do While Not mbDeferLoadDone
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    ' Whether the symbols table is in memory (loading it where it is not)
    Private Function CheckSymbolObjects() As Boolean
        WaitOpenObjectsFinished()
        If mdtSymbols Is Nothing AndAlso Not mbObjectsReleased Then OpenObjects(False)
        Return mdtSymbols IsNot Nothing
    End Function

    Public Sub Refresh(ByVal bForce As Boolean)
        If bForce OrElse mdtSymbols Is Nothing Then OpenObjects(False)
    End Sub

    ''' <summary>Many symbols are updated together (a download's history): the table is reloaded once, at the end</summary>
    Public Sub BeginThreadUpdate()
        mbThreadUpdate = True
    End Sub

    Public Sub EndThreadUpdate()
        mbThreadUpdate = False
        Refresh(True)
    End Sub

#End Region

#Region "Symbols"

    ' Runs a command with its values as parameters (bound by position)
    Private Function ExecuteParams(ByVal sSQL As String, ByVal ParamArray aoValues() As Object) As Integer
        Using oCmd As New OleDbCommand(sSQL, moDB.Connection)
            For Each oValue As Object In aoValues
                oCmd.Parameters.AddWithValue("?", If(oValue, DBNull.Value))
            Next
            Return oCmd.ExecuteNonQuery()
        End Using
    End Function

    Private Function GetRow(ByVal sSymbol As String) As DataRow
        If Not CheckSymbolObjects() Then Return Nothing
        Return mdtSymbols.Rows.Find(sSymbol)
    End Function

    Public Function Contains(ByVal sSymbol As String) As Boolean
        Return GetRow(sSymbol) IsNot Nothing
    End Function

    ''' <summary>The symbol's history info as the symbols table holds it (the table in memory)</summary>
    Public Function GetSymbolInfo(ByVal sSymbol As String, ByRef tInfo As TypeHistoryInfo) As Boolean
        Return RowToInfo(GetRow(sSymbol), tInfo)
    End Function

    ''' <summary>The symbol's history info read from the database file itself</summary>
    Public Function GetSymbolInfoDirect(ByVal sSymbol As String, ByRef tInfo As TypeHistoryInfo) As Boolean
        Using oCmd As New OleDbCommand("SELECT * FROM [Symbols] WHERE Symbol = ?", moDB.Connection)
            oCmd.Parameters.AddWithValue("?", sSymbol)
            Dim dt As New DataTable
            dt.Load(oCmd.ExecuteReader())
            Return RowToInfo(If(dt.Rows.Count > 0, dt.Rows(0), Nothing), tInfo)
        End Using
    End Function

    Private Function RowToInfo(ByVal oRow As DataRow, ByRef tInfo As TypeHistoryInfo) As Boolean
        If oRow Is Nothing Then Return False
        tInfo.tSymbol = New TypeSymbol(CStr(oRow("Symbol")), CStr(ScreenForNull(oRow("Country"), msCountry)), CStr(ScreenForNull(oRow("Exchange"), "")), CType(ScreenForNull(oRow("Type"), mnType), enuSymbolType))
        tInfo.tSymbol.sName = CStr(ScreenForNull(oRow("Name"), ""))
        tInfo.dStartDate = CDate(ScreenForNull(oRow("StartDate"), INVALID_DATE))
        tInfo.dEndDate = CDate(ScreenForNull(oRow("EndDate"), INVALID_DATE))
        tInfo.tLastBar.SetQuote(CSng(ScreenForNull(oRow("Open"), 0.0)), CSng(ScreenForNull(oRow("High"), 0.0)), CSng(ScreenForNull(oRow("Low"), 0.0)), CSng(ScreenForNull(oRow("Close"), 0.0)), CSng(ScreenForNull(oRow("Volume"), 0.0)))
        tInfo.fPrevClose = CSng(ScreenForNull(oRow("PrevClose"), 0.0))
        ' The sector, group and subgroup ids as GetSymbols reads them: Zacks' or Morningstar's, by the globals' choice
        Dim asColumns() As String = If(goGlobals.ZacksGroupData, {"ZGSector", "ZGGroup", "ZGSubGroup"}, {"MGSECT", "MG_IG2", "MG_IG3"})
        Dim asIDs() As String = asColumns.Select(Function(s) If(CInt(ScreenForNull(oRow(s), 0)) > 0, asColumns(0).Substring(0, 2) & CInt(oRow(s)), "")).ToArray()
        tInfo.sSector = asIDs(0) : tInfo.sGroup = asIDs(1) : tInfo.sSubGroup = asIDs(2)
        Return True
    End Function

    ''' <summary>Adds a symbol that the table lacks (an active symbol of this database's type)</summary>
    Public Function CheckAddSymbol(ByVal tSymbol As TypeSymbol, ByVal bRefresh As Boolean, ByVal nClass As Integer) As Boolean
        If Contains(tSymbol.sSymbol) Then Return False
        ExecuteParams("INSERT INTO [Symbols] (Symbol, Country, Type, Exchange, Name, Status) VALUES (?, ?, ?, ?, ?, 'A')",
                      tSymbol.sSymbol, If(tSymbol.sCountry, msCountry), CShort(If(tSymbol.nType = 0, mnType, tSymbol.nType)), If(tSymbol.sExchange, ""), If(tSymbol.sName, ""))
        If bRefresh OrElse Not mbThreadUpdate Then Refresh(True)
        Return True
    End Function

    Public Sub DeleteSymbol(ByVal tSymbol As TypeSymbol)
        ExecuteParams("DELETE FROM [Symbols] WHERE Symbol = ?", tSymbol.sSymbol)
        Refresh(True)
    End Sub

    ''' <summary>The symbol's dates and last bar after its history was saved</summary>
    Public Function SetHistoryInfo(ByVal sSymbol As String, ByVal tInfo As TypeHistoryInfo, ByVal bRefresh As Boolean) As Boolean
        Dim n As Integer
        If tInfo.dStartDate > INVALID_DATE Then
            n = ExecuteParams("UPDATE [Symbols] SET StartDate = ?, EndDate = ?, [Open] = ?, High = ?, Low = ?, [Close] = ?, Volume = ?, PrevClose = ? WHERE Symbol = ?",
                              tInfo.dStartDate, tInfo.dEndDate, tInfo.tLastBar.fOpen, tInfo.tLastBar.fHigh, tInfo.tLastBar.fLow, tInfo.tLastBar.fClose, tInfo.tLastBar.fVolume, tInfo.fPrevClose, sSymbol)
        Else
            n = ExecuteParams("UPDATE [Symbols] SET EndDate = ?, [Open] = ?, High = ?, Low = ?, [Close] = ?, Volume = ?, PrevClose = ? WHERE Symbol = ?",
                              tInfo.dEndDate, tInfo.tLastBar.fOpen, tInfo.tLastBar.fHigh, tInfo.tLastBar.fLow, tInfo.tLastBar.fClose, tInfo.tLastBar.fVolume, tInfo.fPrevClose, sSymbol)
        End If
        If bRefresh Then Refresh(True) Else UpdateRow(sSymbol)
        Return n > 0
    End Function

    Public Sub SetHistoryInfo(ByVal asSymbols() As String, ByVal nNumSymbols As Integer, ByVal atInfo() As TypeHistoryInfo)
        For n As Integer = 0 To nNumSymbols - 1
            SetHistoryInfo(asSymbols(n), atInfo(n), False)
        Next
    End Sub

    ''' <summary>The symbol's name, exchange and history info</summary>
    Public Sub SetSymbolInfo(ByVal sSymbol As String, ByVal tInfo As TypeHistoryInfo, ByVal bRefresh As Boolean)
        ExecuteParams("UPDATE [Symbols] SET Name = ?, Exchange = ? WHERE Symbol = ?", If(tInfo.tSymbol.sName, ""), If(tInfo.tSymbol.sExchange, ""), sSymbol)
        SetHistoryInfo(sSymbol, tInfo, bRefresh)
    End Sub

    Public Sub SetSymbolInfo(ByVal asSymbols() As String, ByVal nNumSymbols As Integer, ByVal atInfo() As TypeHistoryInfo)
        For n As Integer = 0 To nNumSymbols - 1
            SetSymbolInfo(asSymbols(n), atInfo(n), False)
        Next
    End Sub

    Public Sub SetHistoryStartDate(ByVal sSymbol As String, ByVal dStartDate As Date, ByVal bRefresh As Boolean)
        ExecuteParams("UPDATE [Symbols] SET StartDate = ? WHERE Symbol = ?", dStartDate, sSymbol)
        If bRefresh Then Refresh(True) Else UpdateRow(sSymbol)
    End Sub

    ' The row in memory takes the file's values again
    Private Sub UpdateRow(ByVal sSymbol As String)
        If mbThreadUpdate OrElse mdtSymbols Is Nothing Then Return
        Using oCmd As New OleDbCommand("SELECT * FROM [Symbols] WHERE Symbol = ?", moDB.Connection)
            oCmd.Parameters.AddWithValue("?", sSymbol)
            Dim dt As New DataTable
            dt.Load(oCmd.ExecuteReader())
            If dt.Rows.Count > 0 Then mdtSymbols.LoadDataRow(dt.Rows(0).ItemArray, True)
        End Using
    End Sub

    ''' <summary>A numeric field of the symbol's row</summary>
    Public Function GetFieldDouble(ByVal tSymbol As TypeSymbol, ByVal sField As String, ByRef dValue As Double) As Boolean
        Dim oRow As DataRow = GetRow(tSymbol.sSymbol)
        If oRow Is Nothing OrElse Not oRow.Table.Columns.Contains(sField) OrElse IsDBNull(oRow(sField)) Then Return False
        dValue = CDbl(oRow(sField))
        Return True
    End Function

    ''' <summary>A symbol of a partial batch download, to be brought up to date from the files just downloaded</summary>
    Public Sub AddDownloadedSymbol(ByVal sSymbol As String, ByVal dFirst As Date, ByVal dLast As Date)
        If ExecuteParams("UPDATE [DownloadedSymbols] SET LastDownload = ? WHERE Symbol = ?", dLast, sSymbol) = 0 Then
            ExecuteParams("INSERT INTO [DownloadedSymbols] (Symbol, FirstDownload, LastDownload) VALUES (?, ?, ?)", sSymbol, dFirst, dLast)
        End If
    End Sub

#End Region

#Region "File requests and corrupted data"

    Public Sub AddFileRequest(ByVal nFileType As modPrilaVikStorage.enuFileType, ByVal sFileName As String, ByVal sReason As String)
        ExecuteParams("INSERT INTO [FileRequests] (DateRecorded, FileName, FileType, Reason) VALUES (?, ?, ?, ?)", Now, sFileName, CInt(nFileType), sReason)
    End Sub

    Public Function GetFileRequests(ByRef adDateRecorded() As DateTime, ByRef asFileNames() As String, ByRef anFileTypes() As modPrilaVikStorage.enuFileType, ByRef asReasons() As String) As Integer
        Dim dt As DataTable = moDB.GetDataTable("SELECT * FROM [FileRequests] ORDER BY DateRecorded", "FileRequests")
        ReDim adDateRecorded(dt.Rows.Count - 1) : ReDim asFileNames(dt.Rows.Count - 1) : ReDim anFileTypes(dt.Rows.Count - 1) : ReDim asReasons(dt.Rows.Count - 1)
        For n As Integer = 0 To dt.Rows.Count - 1
            adDateRecorded(n) = CDate(dt.Rows(n)("DateRecorded"))
            asFileNames(n) = CStr(dt.Rows(n)("FileName"))
            anFileTypes(n) = CType(dt.Rows(n)("FileType"), modPrilaVikStorage.enuFileType)
            asReasons(n) = CStr(ScreenForNull(dt.Rows(n)("Reason"), ""))
        Next
        Return dt.Rows.Count
    End Function

    Public Function GetFileRequests(ByVal nFileType As modPrilaVikStorage.enuFileType, ByRef adDateRecorded() As DateTime, ByRef asFileNames() As String, ByRef asReasons() As String) As Integer
        Dim anFileTypes() As modPrilaVikStorage.enuFileType = Nothing
        Dim adAll() As DateTime = Nothing, asAll() As String = Nothing, asAllReasons() As String = Nothing
        GetFileRequests(adAll, asAll, anFileTypes, asAllReasons)
        Dim an As Integer() = Enumerable.Range(0, anFileTypes.Length).Where(Function(n) anFileTypes(n) = nFileType).ToArray()
        adDateRecorded = an.Select(Function(n) adAll(n)).ToArray()
        asFileNames = an.Select(Function(n) asAll(n)).ToArray()
        asReasons = an.Select(Function(n) asAllReasons(n)).ToArray()
        Return an.Length
    End Function

    Public Sub DeleteFileRequests()
        ExecuteParams("DELETE FROM [FileRequests]")
    End Sub

    Public Sub DeleteFileRequests(ByVal nFileType As modPrilaVikStorage.enuFileType)
        ExecuteParams("DELETE FROM [FileRequests] WHERE FileType = ?", CInt(nFileType))
    End Sub

    ''' <summary>The requests for the symbol's history file</summary>
    Public Sub DeleteFileRequest(ByVal tSymbol As TypeSymbol)
        ExecuteParams("DELETE FROM [FileRequests] WHERE FileName = ?", tSymbol.sSymbol)
    End Sub

    Public Sub SetSymbolCacheCorrupted(ByVal tSymbol As TypeSymbol, ByVal nCorrupted As modPrilaVikStorage.enuCorruptedData, ByVal sDescription As String)
        DeleteSymbolCorruptedRecord(tSymbol)
        ExecuteParams("INSERT INTO [SymbolCorrupted] (DateRecorded, Symbol, Country, Exchange, Type, Corrupted, Description) VALUES (?, ?, ?, ?, ?, ?, ?)",
                      Now, tSymbol.sSymbol, If(tSymbol.sCountry, msCountry), If(tSymbol.sExchange, ""), CShort(tSymbol.nType), CInt(nCorrupted), sDescription)
    End Sub

    Public Function GetSymbolCorruptedRecords(ByRef adDateRecorded() As DateTime, ByRef atSymbol() As TypeSymbol, ByRef anCorruptedFlag() As modPrilaVikStorage.enuCorruptedData, ByRef asDescription() As String) As Integer
        Dim dt As DataTable = moDB.GetDataTable("SELECT * FROM [SymbolCorrupted] ORDER BY DateRecorded", "SymbolCorrupted")
        ReDim adDateRecorded(dt.Rows.Count - 1) : ReDim atSymbol(dt.Rows.Count - 1) : ReDim anCorruptedFlag(dt.Rows.Count - 1) : ReDim asDescription(dt.Rows.Count - 1)
        For n As Integer = 0 To dt.Rows.Count - 1
            With dt.Rows(n)
                adDateRecorded(n) = CDate(.Item("DateRecorded"))
                atSymbol(n) = New TypeSymbol(CStr(.Item("Symbol")), CStr(.Item("Country")), CStr(ScreenForNull(.Item("Exchange"), "")), CType(.Item("Type"), enuSymbolType))
                anCorruptedFlag(n) = CType(.Item("Corrupted"), modPrilaVikStorage.enuCorruptedData)
                asDescription(n) = CStr(ScreenForNull(.Item("Description"), ""))
            End With
        Next
        Return dt.Rows.Count
    End Function

    Public Sub DeleteSymbolCorruptedRecords()
        ExecuteParams("DELETE FROM [SymbolCorrupted]")
    End Sub

    Public Sub DeleteSymbolCorruptedRecord(ByVal tSymbol As TypeSymbol)
        ExecuteParams("DELETE FROM [SymbolCorrupted] WHERE Symbol = ?", tSymbol.sSymbol)
    End Sub

#End Region

#Region "Fundamentals"

    ''' <summary>
    ''' The field's values of the symbol at each date: the value of the latest row on or before the
    ''' date (the rankings in [ZacksRanking], every other field in [FundamentalsHistory]); Single.MinValue
    ''' (no value, as the earnings dates have it) before the first row
    ''' </summary>
    Public Function GetFundamentalsTypeSingle(ByVal sSymbol As String, ByVal nField As enuFundamentalHistoricalField, ByVal sFieldName As String, ByVal adDates() As Date) As Single()
        Dim aoValues() As Object = GetFundamentalsValues(sSymbol, If(nField = enuFundamentalHistoricalField.ZacksRank OrElse nField = enuFundamentalHistoricalField.IndustryRank, "ZacksRanking", "FundamentalsHistory"), sFieldName, adDates)
        Return aoValues.Select(Function(o) If(o Is Nothing OrElse IsDBNull(o), Single.MinValue, CSng(o))).ToArray()
    End Function

    Public Function GetFundamentalsTypeDate(ByVal sSymbol As String, ByVal sFieldName As String, ByVal adDates() As Date) As Date()
        Dim aoValues() As Object = GetFundamentalsValues(sSymbol, "FundamentalsHistory", sFieldName, adDates)
        Return aoValues.Select(Function(o) If(o Is Nothing OrElse IsDBNull(o), Date.MinValue, CDate(o))).ToArray()
    End Function

    Private Function GetFundamentalsValues(ByVal sSymbol As String, ByVal sTable As String, ByVal sFieldName As String, ByVal adDates() As Date) As Object()
        Dim aoValues(adDates.Length - 1) As Object
        If Not moDB.TableExists(sTable) OrElse Not moDB.FieldExists(sTable, sFieldName) Then Return aoValues
        Using oCmd As New OleDbCommand(String.Format("SELECT [Date], [{0}] FROM [{1}] WHERE Symbol = ? ORDER BY [Date]", sFieldName, sTable), moDB.Connection)
            oCmd.Parameters.AddWithValue("?", sSymbol)
            Dim dt As New DataTable
            dt.Load(oCmd.ExecuteReader())
            Dim nRow As Integer = -1
            For n As Integer = 0 To adDates.Length - 1
                Do While nRow + 1 < dt.Rows.Count AndAlso CDate(dt.Rows(nRow + 1)(0)) <= adDates(n)
                    nRow += 1
                Loop
                If nRow >= 0 Then aoValues(n) = dt.Rows(nRow)(1)
            Next
        End Using
        Return aoValues
    End Function

    ''' <summary>A table of another database (the one that ships in the app's Database folder) copied into this one</summary>
    Public Sub CopyTableFromExternalDB(ByVal sTable As String, ByVal sExternalDB As String)
        If Not File.Exists(sExternalDB) Then Return
        If moDB.TableExists(sTable) Then moDB.ExecuteNonQuery("DROP TABLE [" & sTable & "]")
        moDB.CopyTable(sExternalDB, sTable, sTable)
    End Sub

#End Region

#Region "The server's packages"

    ''' <summary>A database-definition script (DBU_SCRIPT_HEADER, one operation a line) applied to the database</summary>
    Public Function UpdateDatabaseDefinition(ByVal sInfoFile As String, ByVal bCheckOnly As Boolean) As Boolean
        Dim sScript As String = File.ReadAllText(sInfoFile)
        If Not sScript.StartsWith(DBU_SCRIPT_HEADER) Then Throw New ApplicationException("Invalid database definition file " & sInfoFile)
        Using oReader As New StringReader(sScript.Substring(DBU_SCRIPT_HEADER.Length).TrimStart(ControlChars.Cr, ControlChars.Lf))
            Return moDB.UpdateDatabaseDef(oReader, macLineSeps(0), bCheckOnly)
        End Using
    End Function

    ''' <summary>SQL commands, one a line, run on the database</summary>
    Public Sub ProcessSQLCommands(ByVal sSQLFile As String)
        For Each sSQL As String In File.ReadAllLines(sSQLFile)
            If sSQL.Trim() <> "" Then moDB.ExecuteNonQuery(sSQL)
        Next
        Refresh(True)
    End Sub

    ' The fields given for the symbols (the update file's format, as UpdateTableDataDAO reads it)
    Public Sub UpdateTableDataGeneric(ByVal sUpdateFile As String, ByRef colFieldsUpdated As System.Collections.Specialized.StringCollection)
        UpdateTableDataDAO(sUpdateFile, "Symbols", False, colFieldsUpdated)
        Refresh(True)
    End Sub

    Public Sub UpdateTableDataGenericDAO(ByVal sUpdateFile As String, ByRef colFieldsUpdated As System.Collections.Specialized.StringCollection)
        UpdateTableDataGeneric(sUpdateFile, colFieldsUpdated)
    End Sub

    ''' <summary>
    ''' The symbols of the server's symbol-info file (the update file's format: A adds a symbol, U
    ''' updates it, D marks it deleted, R renames it to the symbol of its third field)
    ''' </summary>
    Public Sub UpdateSymbolInfo(ByVal sInfoFile As String, ByVal dUpdateDate As Date, ByVal bRemoveProcessedCommand As Boolean, ByRef atRenameRecs As TypeRenameRec(), ByRef nNumRenameRecs As Integer)
        Dim asLines() As String = File.ReadAllLines(sInfoFile)
        ReDim Preserve atRenameRecs(nNumRenameRecs + asLines.Length)
        For n As Integer = 2 To asLines.Length - 1
            Dim asField() As String = asLines(n).Split(macLineSeps)
            If asField.Length < 2 Then Continue For
            Dim sSymbol As String = asField(1).Trim()
            Select Case asField(0).Trim().ToUpper()
                Case "A"
                    CheckAddSymbol(New TypeSymbol(sSymbol, msCountry, If(asField.Length > 2, asField(2).Trim(), ""), mnType), False, 0)
                Case "D"
                    ExecuteParams("UPDATE [Symbols] SET Status = 'D' WHERE Symbol = ?", sSymbol)
                Case "R"
                    If asField.Length > 2 Then
                        ExecuteParams("UPDATE [Symbols] SET Symbol = ? WHERE Symbol = ?", asField(2).Trim(), sSymbol)
                        atRenameRecs(nNumRenameRecs).tOldSym = New TypeSymbol(sSymbol, msCountry, "", mnType)
                        atRenameRecs(nNumRenameRecs).tNewSym = New TypeSymbol(asField(2).Trim(), msCountry, "", mnType)
                        atRenameRecs(nNumRenameRecs).dRenameDate = dUpdateDate
                        nNumRenameRecs += 1
                    End If
            End Select
        Next
        ReDim Preserve atRenameRecs(nNumRenameRecs - 1)
        UpdateTableDataGeneric(sInfoFile, New System.Collections.Specialized.StringCollection)
        If bRemoveProcessedCommand Then File.Delete(sInfoFile)
    End Sub

    Public Sub UpdateIndustryGroupInfo(ByVal sInfoFile As String, ByVal sTable As String, ByVal sIDColumn As String)
        UpdateTableFromFile(sInfoFile, sTable, sIDColumn)
    End Sub

    Public Sub UpdateListsInfo(ByVal sInfoFile As String, ByVal sTable As String, ByVal sIDColumn As String)
        UpdateTableFromFile(sInfoFile, sTable, sIDColumn)
    End Sub

    Public Sub UpdateFoldersInfo(ByVal sInfoFile As String, ByVal sTable As String, ByVal sIDColumn As String)
        UpdateTableFromFile(sInfoFile, sTable, sIDColumn)
    End Sub

    Public Sub UpdateFundamentalCriteriaInfo(ByVal sInfoFile As String, ByVal sTable As String, ByVal sIDColumn As String)
        UpdateTableFromFile(sInfoFile, sTable, sIDColumn)
    End Sub

    ' The rows of a table from a file of the update format: a version line, a header
    ' "Operation|ID|Field:Type|...", then "A|id|values..." (add), "U|id|values..." (update), "D|id" (delete)
    Private Sub UpdateTableFromFile(ByVal sInfoFile As String, ByVal sTable As String, ByVal sIDColumn As String)
        Dim asLines() As String = File.ReadAllLines(sInfoFile)
        If asLines.Length < 2 Then Return
        Dim asHeader() As String = asLines(1).Split(macLineSeps)
        Dim asNames As String() = asHeader.Skip(2).Select(Function(s) s.Split(macFieldSeps)(0)).ToArray()
        For n As Integer = 2 To asLines.Length - 1
            Dim asField() As String = asLines(n).Split(macLineSeps)
            If asField.Length < 2 Then Continue For
            Dim aoValues As Object() = asField.Skip(2).Take(asNames.Length).Select(Function(s) CObj(s.Trim().Trim(ControlChars.Quote))).ToArray()
            Select Case asField(0).Trim().ToUpper()
                Case "D"
                    ExecuteParams(String.Format("DELETE FROM [{0}] WHERE [{1}] = ?", sTable, sIDColumn), asField(1).Trim())
                Case "U"
                    ExecuteParams(String.Format("UPDATE [{0}] SET {1} WHERE [{2}] = ?", sTable, String.Join(", ", asNames.Take(aoValues.Length).Select(Function(s) "[" & s & "] = ?")), sIDColumn), aoValues.Concat({asField(1).Trim()}).ToArray())
                Case "A"
                    ExecuteParams(String.Format("INSERT INTO [{0}] ([{1}], {2}) VALUES (?{3})", sTable, sIDColumn, String.Join(", ", asNames.Take(aoValues.Length).Select(Function(s) "[" & s & "]")), String.Concat(aoValues.Select(Function(o) ", ?"))), {CObj(asField(1).Trim())}.Concat(aoValues).ToArray())
            End Select
        Next
    End Sub

    ' The given fields emptied in every row before the update file fills them again
    Private Sub ResetFieldValues(ByVal oDB As dao.Database, ByVal sTable As String, ByVal asFieldNames() As String, ByVal nFirst As Integer, ByVal nCount As Integer)
        For n As Integer = nFirst To nFirst + nCount - 1
            oDB.Execute(String.Format("UPDATE [{0}] SET [{1}] = NULL", sTable, asFieldNames(n)))
        Next
    End Sub

#End Region

End Class
