' Writes fundamentals, fundamentals history, subscriptions, industry groups, lists, folders and
' criteria to flat files, reads lists and criteria back as text, hands saved files to the symbols
' database, and loads bar history. Every Save method follows the same sequence: make sure the
' folder exists, copy any existing target to a temporary name, and open a StreamWriter on that
' temporary file. It then writes a header and the records, locks and deletes the target, closes
' the writer and renames the temporary file onto the target; the Finally block closes, cleans up
' and unlocks. UpdateFundamentalsUpdateTable drives the fundamentals path: it builds a server
' query, passes the rows to SaveFundamentals, then logs the file in FundamentalUpdates.
' LoadHistory overloads chain from symbol to file name to stream to an adjusted bar array, and
' then to a date-range slice.
Option Strict Off
Option Explicit On

Imports CallaRo.modLocalize
Imports PelviLix.modDBUtils
Imports PelviLix.modAppUtils
Imports PelviLix.COFLog
Imports System.Data.SqlClient
Imports PelviLix.CADOConnection
Imports CallaRo
Imports CallaRo.CMapStockInfo

Imports System.IO
Imports ICSharpCode.SharpZipLib
Imports ICSharpCode.SharpZipLib.Zip


Partial Public Class CFileDatabase
   Inherits COmniDatabase

   ''' <summary>
   ''' Builds the header as a version line, an optional table-info line, then one pipe-separated
   ''' line of name:type:size descriptors. For example, a String column Symbol with MaxLength 16 and
   ''' a Double column Close give "Operation:S:1|Symbol:S:16|Close:N:". Long and Double share N,
   ''' Integer and Int16 share I, and Single and Decimal share F.
   ''' </summary>
   Public Sub SaveDataTableHeader(ByVal bGenericFile As Boolean, ByVal sTableInfo As String, ByVal oWriter As StreamWriter, ByVal dccColumns As DataColumnCollection)
      Dim sHeader As String
      Dim dcColumn As DataColumn

      'Version
      oWriter.WriteLine("Version=" & IIf(bGenericFile, "2010.1", "2005.1"))

      ' The table info is written verbatim and only for generic files; SaveFundamentalsHistory,
      ' for example, passes "FundamentalsHistory,ForceInsert|PeriodEndDate:D,Symbol:S:16".
      If bGenericFile Then oWriter.WriteLine(sTableInfo)

      ' The header always starts with a one-character string Operation descriptor, which has no
      ' matching column in dccColumns.
      sHeader = "Operation:S:1|"

      For Each dcColumn In dccColumns
         sHeader += dcColumn.ColumnName
         Select Case True
           Case dcColumn.DataType.Equals(GetType(Boolean))
             sHeader += ":B:"
           Case dcColumn.DataType.Equals(GetType(DateTime))
             sHeader += ":D:"
           Case dcColumn.DataType.Equals(GetType(String))
             ' Only strings carry a size. A DataColumn with no length limit reports a MaxLength of
             ' -1, which gives "S:-1".
             sHeader += ":S:" + dcColumn.MaxLength.ToString
           Case dcColumn.DataType.Equals(GetType(Long))
             sHeader += ":N:"
           Case dcColumn.DataType.Equals(GetType(Integer))
             sHeader += ":I:"
           Case dcColumn.DataType.Equals(GetType(Int16))
             sHeader += ":I:"
           Case dcColumn.DataType.Equals(GetType(Single))
             sHeader += ":F:"
           Case dcColumn.DataType.Equals(GetType(Decimal))
             sHeader += ":F:"
           Case dcColumn.DataType.Equals(GetType(Double))
             sHeader += ":N:"
           Case dcColumn.DataType.Equals(GetType(DBNull))
             Throw New ApplicationException(TL("Data type not handled[%1]", dcColumn.DataType.ToString))
           ' Any other column type, for example Byte or Guid, throws before the header line is
           ' written, so no records follow it.
           Case Else
             Throw New ApplicationException(TL("Data type not handled[%1]", dcColumn.DataType.ToString))
         End Select
         sHeader += "|"
      Next
      ' Removes the trailing "|" added after the last column. With no columns, the header is just
      ' "Operation:S:1".
      sHeader = sHeader.Substring(0, sHeader.Length - 1)
      oWriter.WriteLine(sHeader)
   End Sub

   ''' <summary>
   ''' Writes one record per kept row. With bSaveAll set, it keeps every row and writes all columns
   ''' from index 0. Otherwise it keeps only the first row of each run of rows that share the
   ''' trimmed first-key value. Such a record starts with that key and then holds only the columns
   ''' after the key columns; for example, with 3 keys and 10 columns, the key is followed by
   ''' columns 3 through 9. The run logic depends on the rows arriving grouped by the first key.
   ''' </summary>
   Public Sub SaveInitialFundamentals(ByVal dtFunRows As DataTable, ByVal asKeys() As String, ByVal bSaveAll As Boolean, ByVal oWriter As StreamWriter)
      Dim sMGTicker As String = String.Empty
      Dim sTicker As String
      Dim sRecord As String
      Dim dr As DataRow
      Dim curIdx As Integer

      For Each dr In dtFunRows.Rows
         sRecord = String.Empty
         ' CStr on a DBNull key value throws InvalidCastException, so every row must have a
         ' non-null first key.
         sTicker = CStr(dr(asKeys(0))).Trim
         ' sMGTicker changes only when a record is written, so consecutive duplicates collapse to
         ' the first row. Because it starts empty, a row whose key trims to "" is skipped unless
         ' bSaveAll is set.
         If (bSaveAll OrElse sMGTicker.CompareTo(sTicker) <> 0) Then
            'IDnum:Datadate:MGTicker
            If Not bSaveAll Then SaveFundamentalsInfoField(sTicker, sRecord)
            For curIdx = If(bSaveAll, 0, asKeys.Length) To dtFunRows.Columns.Count - 1
               ' Only writable columns pass through CheckEmptyStringField before output; ReadOnly
               ' columns are written unchanged.
               If dtFunRows.Columns(curIdx).ReadOnly = False Then CheckEmptyStringField(dtFunRows.Columns(curIdx), dr(curIdx))
               SaveFundamentalsInfoField(dr(curIdx), sRecord)
            Next
            SaveFundamentalsRecord(oWriter, sRecord)
            sMGTicker = sTicker
         End If
      Next dr
   End Sub

   ''' <summary>
   ''' Writes every row and every column in ordinal order. It does no key de-duplication, adds no
   ''' key prefix and makes no empty-string check, which makes it the counterpart of the generic
   ''' history header.
   ''' </summary>
   Public Sub SaveDataTableRecords(ByVal dtTable As DataTable, ByVal oWriter As StreamWriter)
      Dim curIdx As Integer
      Dim sRecord As String
      Dim dr As DataRow

      For Each dr In dtTable.Rows
         sRecord = String.Empty
         For curIdx = 0 To dtTable.Columns.Count - 1
            SaveFundamentalsInfoField(dr(curIdx), sRecord)
         Next
         SaveFundamentalsRecord(oWriter, sRecord)
      Next dr
   End Sub

   ''' <summary>
   ''' Works on pairs of rows. When MGTICKER changes, the row is marked as the first of its ticker.
   ''' The next row with the same ticker is compared column by column with that first row, and the
   ''' flag is then cleared, so third and later rows of a ticker are ignored. For example, the order
   ''' AAA, AAA, BBB compares the two AAA rows and writes nothing for BBB, which has no second row.
   ''' </summary>
   Public Sub SaveChangedFundamentals_NotUsed(ByVal dtFunRows As DataTable, ByVal oWriter As StreamWriter, ByVal asForceColumnUpdate() As String, ByVal nForceSymbolType As enuSymbolType)
      Dim dr As DataRow
      Dim drPrevious As DataRow = Nothing
      Dim sPrevMGTicker As String = String.Empty
      Dim sMGTicker As String
      Dim bFoundNewestDataRow As Boolean = False
      Dim bCurrFundamentalsChanged As Boolean = False
      Dim sRecord As String
      Dim nColIdx As Integer
      Dim sColName As String
      Dim oNewValue As Object
      Dim oOldValue As Object
      Dim nCurrSymbolType As enuSymbolType

      For Each dr In dtFunRows.Rows
         sRecord = String.Empty
         sMGTicker = CStr(dr("MGTICKER"))
         nCurrSymbolType = IIf(IsMGSymbol(sMGTicker), enuSymbolType.enuTicker, enuSymbolType.enuMGStockNumber)
         ' Both operands of And are evaluated, but the result needs the ticker to match and a
         ' first row to be still pending.
         If sPrevMGTicker.CompareTo(sMGTicker) = 0 And bFoundNewestDataRow Then
            bCurrFundamentalsChanged = False
            bFoundNewestDataRow = False
            '#DateAdd:BeginSymbol:Symbol
            SaveFundamentalsInfoField(drPrevious(masFundamentalKey(0)), sRecord)
            ' Key columns are skipped, so comparison starts at the column after the last key in
            ' masFundamentalKey.
            For nColIdx = masFundamentalKey.Length To dtFunRows.Columns.Count - 1
               sColName = dtFunRows.Columns(nColIdx).ColumnName.ToUpper
               oNewValue = dr(nColIdx)
               oOldValue = drPrevious(nColIdx)
               ' Column names are upper-cased before the forced-column lookup, so the entries in
               ' asForceColumnUpdate must be upper case to match.
               If ForceUpdate(sColName, nCurrSymbolType, asForceColumnUpdate, nForceSymbolType) OrElse AreDifferentDBValues(oOldValue, oNewValue) Then
                  ' A NAME or EXCHANGE difference where drPrevious holds null is not counted and
                  ' falls through to an empty field. A change to any other column counts, even
                  ' from null.
                  If Not IsDBNull(oOldValue) OrElse Not (sColName = "NAME" OrElse sColName = "EXCHANGE") Then
                     bCurrFundamentalsChanged = True
                     ' drPrevious's value is converted from null to a column default and checked
                     ' before being written; its value, not dr's, is the one saved.
                     ConvertNullToDefaultValue(drPrevious(nColIdx), dtFunRows.Columns(nColIdx))
                     If dtFunRows.Columns(nColIdx).ReadOnly = False Then CheckEmptyStringField(dtFunRows.Columns(nColIdx), drPrevious(nColIdx))
                     SaveFundamentalsInfoField(drPrevious(nColIdx), sRecord)
                     ' Skips the empty-field separator below, because the field has already been
                     ' written.
                     Continue For
                  End If
               End If
               ' An unchanged column is written as an empty field, so field positions stay aligned
               ' with the header.
               sRecord += "|"
            Next nColIdx
            ' A pair with no changed column produces no record at all.
            If bCurrFundamentalsChanged Then SaveFundamentalsRecord(oWriter, sRecord)
         Else
            If sPrevMGTicker.CompareTo(sMGTicker) <> 0 Then
               bFoundNewestDataRow = True
            End If
         End If
         ' Updated on every row, so the "first row of ticker" test always compares against the row
         ' just before.
         sPrevMGTicker = CStr(dr("MGTICKER"))
         drPrevious = dr
      Next dr
   End Sub

   ''' <summary>
   ''' A nForceSymbolType of -1 matches any symbol type; otherwise the column is forced only when
   ''' the types are equal. Array.IndexOf is an exact, case-sensitive match, and it throws
   ''' ArgumentNullException if asForceColumnUpdate is Nothing once the type test passes.
   ''' </summary>
   Private Function ForceUpdate(ByVal sCurrFieldName As String, ByVal nCurrSymbolType As enuSymbolType, _
                        ByVal asForceColumnUpdate() As String, ByVal nForceSymbolType As enuSymbolType) As Boolean
      If nForceSymbolType = -1 OrElse _
                     nForceSymbolType = nCurrSymbolType Then
         Return Array.IndexOf(asForceColumnUpdate, sCurrFieldName) >= 0
      Else
         Return False
      End If
   End Function

   ''' <summary>
   ''' Reads the indicator names from FundamentalReferences and turns them into a column list. It
   ''' then selects fundamentals from the server, writes them through SaveFundamentals for US stock
   ''' numbers, and records the run in FundamentalUpdates.
   ''' </summary>
   Public Sub UpdateFundamentalsUpdateTable(ByVal dUpdateDate As Date, ByVal dLastUpdate As Date, ByVal bCompleteData As Boolean, ByVal oServerDB As CADOConnection, _
                        ByVal asForcedUpdateColumn() As String, ByVal nForceSymbolType As enuSymbolType)
      Const sCFundamentals = "Fundamentals"

      Dim sSQLCmd As String
      Dim sCriteria As String
      Dim sSQLInserCommand As String
      Dim dtFunRows As DataTable
      Dim sFileName As String
      Dim asFrom() As String = {"Fundamentals", ""}
      Dim sTableName As String = sCFundamentals
      Dim anFunColOrd() As Integer = {0}
      Dim sSQLSelect As String

      sSQLCmd = String.Format("SELECT [Dalriza Fundamental Indicator] FROM [FundamentalReferences] ")
      dtFunRows = oServerDB.GetDataTable(sSQLCmd, "FundamentalReferences")
      ' With no reference rows there is no column list, so it logs and returns without writing a
      ' file or an update row.
      If dtFunRows.Rows.Count = 0 Then
         LogMsg("UpdateFundamentalsUpdateTable", TL("No transaction records found for FundamentalReferences."))
         Exit Sub
      End If

      sSQLCmd = String.Empty
      ' BuildSQLColumnList fills sSQLCmd from column 0 of the reference rows together with
      ' masFundamentalKey; sSQLCmd is cleared first so nothing from the earlier query remains.
      BuildSQLColumnList(dtFunRows.Rows, anFunColOrd, masFundamentalKey, False, sSQLCmd)
      ' A complete run selects only rows posted on dUpdateDate. Index symbols, whose industry ID
      ' starts with IDX, are excluded in both modes.
      If bCompleteData Then
         ' CType of a Date to String uses the current culture's short date format, so the SQL
         ' literal depends on the machine's culture.
         sCriteria = "(DatePosted = '" & CType(dUpdateDate, String) & "')"
         sCriteria += " AND (MGStockNumberIndustryID NOT LIKE 'IDX%')"
         BuildOrderSelectQuery(asFrom, sSQLCmd, "", sCriteria, "MGTicker DESC", sSQLSelect)
      ElseIf dUpdateDate > dLastUpdate Then
         sCriteria = "(DatePosted = '" & CType(dUpdateDate, String) & "'" & _
                     " OR DatePosted = '" & CType(dLastUpdate, String) & "')"
         sCriteria += " AND (MGStockNumberIndustryID NOT LIKE 'IDX%')"
         BuildOrderSelectQuery(asFrom, sSQLCmd, "", sCriteria, "MGTicker DESC, DatePosted DESC", sSQLSelect)
      End If

      ' When neither branch applies (incremental mode with dUpdateDate not after dLastUpdate),
      ' sSQLSelect stays Nothing and nothing is written or inserted.
      If Not sSQLSelect Is Nothing Then
         dtFunRows = oServerDB.GetDataTable(sSQLSelect, sTableName)
         SaveFundamentals("US", enuSymbolType.enuMGStockNumber, dUpdateDate, dLastUpdate, dtFunRows, asForcedUpdateColumn, nForceSymbolType)
         dtFunRows.Dispose()

         ' Uses the same country, type and date as the SaveFundamentals call, so the logged name
         ' is the file just written.
         sFileName = GetFundamentalsFileName("US", enuSymbolType.enuMGStockNumber, dUpdateDate)
         sSQLInserCommand = String.Format("INSERT INTO [FundamentalUpdates] ([LastUpdate],[DatePosted],[FileName]) VALUES ('{0}','{1}','{2}')", _
                                          dLastUpdate, dUpdateDate, sFileName)
         ' A failed insert is only logged; the fundamentals file stays in place.
         If oServerDB.ExecuteNonQuery(sSQLInserCommand) < 1 Then
            LogMsg("UpdateFundamentalsUpdateTable", TL("INSERT INTO [FundamentalUpdates] failed"))
            Exit Sub
         End If
      End If
   End Sub

   ''' <summary>
   ''' Writes the plain (non-generic) fundamentals file for one date, keeping one row per first key.
   ''' </summary>
   Public Sub SaveFundamentals(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date, ByVal dLastDate As Date, ByVal dtFunRows As DataTable, _
                        ByVal asForceColumnUpdate() As String, ByVal nForceSymbolType As enuSymbolType)

      Dim sPath As String
      Dim sFileName As String
      Dim sTemporaryFilename As String

      sPath = GetFundamentalsPath(sCountry, nType)
      If Not DirectoryExists(sPath) Then
         MkDir(sPath)
      End If

      sFileName = GetFundamentalsFileName(sCountry, nType, dDate)
      sTemporaryFilename = sFileName & "TMP"

      'we do a copy to tmp file at start, so if we encounter load error (bad data) and abend during fix
      'and resubmit, we have source file to work with. In theory we could do a second resubmit and
      'need preserve the original data for that second action
      If System.IO.File.Exists(sFileName) Then
         ' No stale temporary file is deleted here, and File.Copy without overwrite throws
         ' IOException if one is left from an earlier run.
         File.Copy(sFileName, sTemporaryFilename)
      End If

      ' Opening with append False truncates the temporary file, so the new content replaces
      ' whatever was copied into it.
      Dim oWriter As New StreamWriter(sTemporaryFilename, False)
      ' AutoFlush sends every line to disk as it is written, so the temporary file is complete
      ' before the rename.
      oWriter.AutoFlush = True
      Try
         SaveFundamentalsHeader(False, "", masFundamentalKey, Nothing, oWriter, dtFunRows.Columns)
         SaveInitialFundamentals(dtFunRows, masFundamentalKey, False, oWriter)

         ' The order matters: lock the target exclusively, delete it, and close the writer so its
         ' handle is released before RenameFile moves the temporary file into place.
         LockFile(sFileName, IO.FileShare.None, LOCK_TIMEOUT)
         File.Delete(sFileName)
         If oWriter IsNot Nothing Then oWriter.Close()
         RenameFile(sTemporaryFilename, sFileName, 3)

      Finally
         ' Closing an already closed StreamWriter is harmless, so this also covers the
         ' early-exception path.
         If oWriter IsNot Nothing Then oWriter.Close()
         ' The temporary file is removed only when the target exists. If the rename fails after
         ' the delete, the temporary file holding the new data is left as the only copy.
         If System.IO.File.Exists(sTemporaryFilename) AndAlso System.IO.File.Exists(sFileName) Then
            File.Delete(sTemporaryFilename)
         End If
         ' Runs even when an exception occurred before LockFile.
         UnlockFile(sFileName)
      End Try
   End Sub

   ''' <summary>
   ''' Writes the generic history file: a fixed table-info line plus every row and column, with no
   ''' de-duplication.
   ''' </summary>
   Public Sub SaveFundamentalsHistory(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date, ByVal dLastDate As Date, ByVal dtFunRows As DataTable, _
                        ByVal nForceSymbolType As enuSymbolType)

      Dim sFolder As String
      Dim sFileName As String
      Dim sTemporaryFilename As String

      sFolder = GetFundamentalsPath(sCountry, nType)
      If Not DirectoryExists(sFolder) Then
         MkDir(sFolder)
      End If

      sFileName = GetFundamentalsHistoryFileName(sCountry, nType, dDate)
      sTemporaryFilename = sFileName & "TMP"
      ' Scenario: crash in middle of save, load of tmp file with existing FundamentalHistory
      If System.IO.File.Exists(sTemporaryFilename) Then
         File.Delete(sTemporaryFilename)
      End If

      'we do a copy to tmp file at start, so if we encounter load error (bad data) and abend during fix
      'and resubmit, we have source file to work with. In theory we could do a second resubmit and
      'need preserve the original data for that second action
      If System.IO.File.Exists(sFileName) Then
         File.Copy(sFileName, sTemporaryFilename)
      End If

      Dim oWriter As New StreamWriter(sTemporaryFilename, False)
      oWriter.AutoFlush = True
      Try
         SaveDataTableHeader(True, "FundamentalsHistory,ForceInsert|PeriodEndDate:D,Symbol:S:16", oWriter, dtFunRows.Columns)
         SaveDataTableRecords(dtFunRows, oWriter)
         LockFile(sFileName, IO.FileShare.None, LOCK_TIMEOUT)
         File.Delete(sFileName)
         If oWriter IsNot Nothing Then oWriter.Close()
         RenameFile(sTemporaryFilename, sFileName, 3)

      Finally
         If oWriter IsNot Nothing Then oWriter.Close()
         If System.IO.File.Exists(sTemporaryFilename) AndAlso System.IO.File.Exists(sFileName) Then
            File.Delete(sTemporaryFilename)
         End If
         UnlockFile(sFileName)
      End Try
   End Sub

   ''' <summary>
   ''' The caller supplies the output path; the subscription folder is computed only to make sure it
   ''' exists. The temporary name here adds ".TMP" with a dot, unlike the other Save methods.
   ''' </summary>
   Public Sub SaveSubscriptions(ByVal sOutputFile As String, ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal sSubscription As String, ByVal sTableInfo As String, _
                        ByVal asKeys() As String, ByVal asKeysTypes() As String, ByVal bGenericFile As Boolean, ByVal dDatePosted As Date, ByVal dtPSRows As DataTable)

      Dim sPath As String
      Dim sTemporaryFilename As String

      sPath = GetSubscriptionsPath(msRootPath, sCountry, nSymbolType, sSubscription)
      If Not DirectoryExists(sPath) Then
         MkDir(sPath)
      End If

      sTemporaryFilename = sOutputFile & ".TMP"
      If System.IO.File.Exists(sTemporaryFilename) Then
         File.Delete(sTemporaryFilename)
      End If
      If System.IO.File.Exists(sOutputFile) Then
         File.Copy(sOutputFile, sTemporaryFilename)
      End If

      Dim oWriter As New StreamWriter(sTemporaryFilename, False)
      oWriter.AutoFlush = True
      Try
         ' A caller that passes no keys gets masFundamentalKey, as SaveFundamentals uses.
         If asKeys Is Nothing Then asKeys = masFundamentalKey
         SaveFundamentalsHeader(bGenericFile, sTableInfo, asKeys, asKeysTypes, oWriter, dtPSRows.Columns)
         ' bGenericFile also acts as bSaveAll, so generic subscription files keep every row and
         ' column, while plain ones keep one row per first key.
         SaveInitialFundamentals(dtPSRows, asKeys, bGenericFile, oWriter)
         LockFile(sOutputFile, IO.FileShare.None, LOCK_TIMEOUT)
         File.Delete(sOutputFile)
         If oWriter IsNot Nothing Then oWriter.Close()
         RenameFile(sTemporaryFilename, sOutputFile, 3)

      Finally
         If oWriter IsNot Nothing Then oWriter.Close()
         If System.IO.File.Exists(sTemporaryFilename) AndAlso System.IO.File.Exists(sOutputFile) Then
            File.Delete(sTemporaryFilename)
         End If
         UnlockFile(sOutputFile)
      End Try
   End Sub

   ''' <summary>
   ''' Returns the ordinal just before DatePosted; for example, DatePosted at ordinal 5 gives 4, and
   ''' at ordinal 0 gives -1. If there is no DatePosted column, Item returns Nothing and reading
   ''' Ordinal throws.
   ''' </summary>
   Public Function GetLastClientFieldPosition(ByVal dccDataColumn As DataColumnCollection) As Integer
      Return dccDataColumn.Item("DatePosted").Ordinal - 1
   End Function

   Public Sub SaveIndustryGroups(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date, _
                        ByVal bInitDataSet As Boolean, ByVal dtDataRows As DataTable)
      Dim sPath As String
      Dim sFileName As String
      Dim sTemporaryFilename As String
      Dim nLastClientFieldPosition As Integer

      sPath = GetFundamentalsPath(sCountry, nType)
      If Not DirectoryExists(sPath) Then
         MkDir(sPath)
      End If

      ' Industry groups go to the fundamentals folder but under their own file name for the date.
      sFileName = GetIndustryGroupFileName(sCountry, nType, dDate)
      sTemporaryFilename = sFileName & "TMP"
      'we do a copy to tmp file at start, so can update original file directly. 'savechange' function works
      'against original record, changes and save differences 
      If System.IO.File.Exists(sFileName) Then
         File.Copy(sFileName, sTemporaryFilename)
      End If

      Dim oWriter As New StreamWriter(sTemporaryFilename, False)
      oWriter.AutoFlush = True
      Try
         nLastClientFieldPosition = GetLastClientFieldPosition(dtDataRows.Columns)
         SaveHeaderData(oWriter, nLastClientFieldPosition, dtDataRows.Columns)
         ' bInitDataSet picks a full dump; otherwise SaveChangedDataSet runs with no ordinal list.
         If bInitDataSet Then
            SaveInitialDataSet(dtDataRows, oWriter)
         Else
            SaveChangedDataSet(dtDataRows, oWriter, Nothing)
         End If

         LockFile(sFileName, IO.FileShare.None, LOCK_TIMEOUT)
         File.Delete(sFileName)
         If oWriter IsNot Nothing Then oWriter.Close()
         RenameFile(sTemporaryFilename, sFileName, 3)

      Finally
         If oWriter IsNot Nothing Then oWriter.Close()
         If System.IO.File.Exists(sTemporaryFilename) AndAlso System.IO.File.Exists(sFileName) Then
            File.Delete(sTemporaryFilename)
         End If
         UnlockFile(sFileName)
      End Try
   End Sub

   ''' <summary>
   ''' Resolves the file with GetFundamentalsFileName and then defers to the path overload.
   ''' </summary>
   Public Function UpdateIndustryGroupInfo(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date) As Boolean
      Dim sInfoFile As String

      sInfoFile = GetFundamentalsFileName(sCountry, nType, dDate)
      Return UpdateIndustryGroupInfo(sCountry, nType, sInfoFile)
   End Function

   ''' <summary>
   ''' Returns False only when the file is missing. It still returns True when no symbols database
   ''' is found and nothing is updated.
   ''' </summary>
   Public Function UpdateIndustryGroupInfo(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal sInfoFile As String) As Boolean
      Const sIGTable = "IndustryGroups"
      Const sIDColumn = "GroupID"
      Dim oSymDB As CClientDatabase

      If Not System.IO.File.Exists(sInfoFile) Then
         Return False
      End If

      oSymDB = GetSymbolsDatabase(sCountry, nType)
      If oSymDB IsNot Nothing Then
         oSymDB.UpdateIndustryGroupInfo(sInfoFile, sIGTable, sIDColumn)
      End If

      Return True
   End Function

   Public Function UpdateListsInfo(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date) As Boolean
      Dim sInfoFile As String

      sInfoFile = GetFundamentalsFileName(sCountry, nType, dDate)

      Return UpdateListsInfo(sCountry, nType, sInfoFile)
   End Function

   ''' <summary>
   ''' Same flow as UpdateIndustryGroupInfo, targeting the Lists table keyed by ListID.
   ''' </summary>
   Public Function UpdateListsInfo(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal sInfoFile As String) As Boolean
      Const sILTable = "Lists"
      Const sIDColumn = "ListID"
      Dim oSymDB As CClientDatabase

      If Not System.IO.File.Exists(sInfoFile) Then
         Return False
      End If

      oSymDB = GetSymbolsDatabase(sCountry, nType)
      If oSymDB IsNot Nothing Then
         oSymDB.UpdateListsInfo(sInfoFile, sILTable, sIDColumn)
      End If

      Return True
   End Function

   ''' <summary>
   ''' Returns the whole file as one string. It returns False with an empty string when the file is
   ''' missing, and also returns False when the file is empty. The log entry is tagged
   ''' "LoadFundamentals".
   ''' </summary>
   Public Function LoadFundamentalLists(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date, ByRef sFunListData As String) As Boolean
      Dim sFileName As String
      Dim oReader As StreamReader

      sFileName = GetFundamentalListsFileName(sCountry, nType, dDate)
      If Not System.IO.File.Exists(sFileName) Then
         sFunListData = String.Empty
         LogMsg("LoadFundamentals", " {0}: No FundamentalLists for this date.", sFileName)
         Return False
      End If

      oReader = New StreamReader(sFileName)
      Try
         sFunListData = oReader.ReadToEnd
      Finally
         oReader.Close()
      End Try

      Return (Not sFunListData Is Nothing AndAlso sFunListData.Length > 0)
   End Function

   ''' <summary>
   ''' Same save sequence as SaveIndustryGroups, but incremental saves pass anFunListsOrdinals on to
   ''' SaveChangedDataSet.
   ''' </summary>
   Public Sub SaveFundamentalLists(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date, _
                        ByVal bInitDataSet As Boolean, ByVal anFunListsOrdinals() As Integer, ByVal dtDataRows As DataTable)

      Dim sPath As String
      Dim sFileName As String
      Dim sTemporaryFilename As String
      Dim nLastClientFieldPosition As Integer

      sPath = GetFundamentalsPath(sCountry, nType)
      If Not DirectoryExists(sPath) Then
         MkDir(sPath)
      End If

      sFileName = GetFundamentalListsFileName(sCountry, nType, dDate)
      sTemporaryFilename = sFileName & "TMP"
      'we do a copy to tmp file at start, so can update original file directly. 'savechange' function works
      'against original record, changes and save differences 
      If System.IO.File.Exists(sFileName) Then
         File.Copy(sFileName, sTemporaryFilename)
      End If

      Dim oWriter As New StreamWriter(sTemporaryFilename, False)
      oWriter.AutoFlush = True
      Try
         nLastClientFieldPosition = GetLastClientFieldPosition(dtDataRows.Columns)
         SaveHeaderData(oWriter, nLastClientFieldPosition, dtDataRows.Columns)
         If bInitDataSet Then
            SaveInitialDataSet(dtDataRows, oWriter)
         Else
            SaveChangedDataSet(dtDataRows, oWriter, anFunListsOrdinals)
         End If

         LockFile(sFileName, IO.FileShare.None, LOCK_TIMEOUT)
         File.Delete(sFileName)
         If oWriter IsNot Nothing Then oWriter.Close()
         RenameFile(sTemporaryFilename, sFileName, 3)

      Finally
         If oWriter IsNot Nothing Then oWriter.Close()
         If System.IO.File.Exists(sTemporaryFilename) AndAlso System.IO.File.Exists(sFileName) Then
            File.Delete(sTemporaryFilename)
         End If
         UnlockFile(sFileName)
      End Try
   End Sub

   Public Function UpdateFoldersInfo(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date) As Boolean
      Dim sInfoFile As String

      sInfoFile = GetFundamentalsFileName(sCountry, nType, dDate)

      Return UpdateFoldersInfo(sCountry, nType, sInfoFile)
   End Function

   ''' <summary>
   ''' Same flow as UpdateListsInfo, targeting the Folders table keyed by FolderID.
   ''' </summary>
   Public Function UpdateFoldersInfo(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal sInfoFile As String) As Boolean
      Const sILTable = "Folders"
      Const sIDColumn = "FolderID"
      Dim oSymDB As CClientDatabase

      If Not System.IO.File.Exists(sInfoFile) Then
         Return False
      End If

      oSymDB = GetSymbolsDatabase(sCountry, nType)
      If oSymDB IsNot Nothing Then
         oSymDB.UpdateFoldersInfo(sInfoFile, sILTable, sIDColumn)
      End If

      Return True
   End Function

   ''' <summary>
   ''' Same as SaveFundamentalLists, but written under the folders file name.
   ''' </summary>
   Public Sub SaveFundamentalFolders(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date, _
                        ByVal bInitDataSet As Boolean, ByVal anFunListsOrdinals() As Integer, ByVal dtDataRows As DataTable)
      Dim sPath As String
      Dim sFileName As String
      Dim sTemporaryFilename As String
      Dim nLastClientFieldPosition As Integer

      sPath = GetFundamentalsPath(sCountry, nType)
      If Not DirectoryExists(sPath) Then
         MkDir(sPath)
      End If

      sFileName = GetFundamentalFoldersFileName(sCountry, nType, dDate)
      sTemporaryFilename = sFileName & "TMP"
      'we do a copy to tmp file at start, so can update original file directly. 'savechange' function works
      'against original record, changes and save differences 
      If System.IO.File.Exists(sFileName) Then
         File.Copy(sFileName, sTemporaryFilename)
      End If

      Dim oWriter As New StreamWriter(sTemporaryFilename, False)
      oWriter.AutoFlush = True
      Try
         nLastClientFieldPosition = GetLastClientFieldPosition(dtDataRows.Columns)
         SaveHeaderData(oWriter, nLastClientFieldPosition, dtDataRows.Columns)
         If bInitDataSet Then
            SaveInitialDataSet(dtDataRows, oWriter)
         Else
            SaveChangedDataSet(dtDataRows, oWriter, anFunListsOrdinals)
         End If

         LockFile(sFileName, IO.FileShare.None, LOCK_TIMEOUT)
         File.Delete(sFileName)
         If oWriter IsNot Nothing Then oWriter.Close()
         RenameFile(sTemporaryFilename, sFileName, 3)

      Finally
         If oWriter IsNot Nothing Then oWriter.Close()
         If System.IO.File.Exists(sTemporaryFilename) AndAlso System.IO.File.Exists(sFileName) Then
            File.Delete(sTemporaryFilename)
         End If
         UnlockFile(sFileName)
      End Try
   End Sub
   ''' <summary>
   ''' Same save sequence again, under the criteria file name with anFunCriteriaOrdinals.
   ''' </summary>
   Public Sub SaveFundamentalCriteria(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date, _
                   ByVal bInitDataSet As Boolean, ByVal anFunCriteriaOrdinals() As Integer, ByVal dtDataRows As DataTable)
      Dim sPath As String
      Dim sFileName As String
      Dim sTemporaryFilename As String
      Dim nLastClientFieldPosition As Integer

      sPath = GetFundamentalsPath(sCountry, nType)
      If Not DirectoryExists(sPath) Then
         MkDir(sPath)
      End If

      sFileName = GetFundamentalCriteriaFileName(sCountry, nType, dDate)
      sTemporaryFilename = sFileName & "TMP"
      'we do a copy to tmp file at start, so can update original file directly. 'savechange' function works
      'against original record, changes and save differences 
      If System.IO.File.Exists(sFileName) Then
         File.Copy(sFileName, sTemporaryFilename)
      End If

      Dim oWriter As New StreamWriter(sTemporaryFilename, False)
      oWriter.AutoFlush = True
      Try
         nLastClientFieldPosition = GetLastClientFieldPosition(dtDataRows.Columns)
         SaveHeaderData(oWriter, nLastClientFieldPosition, dtDataRows.Columns)
         If bInitDataSet Then
            SaveInitialDataSet(dtDataRows, oWriter)
         Else
            SaveChangedDataSet(dtDataRows, oWriter, anFunCriteriaOrdinals)
         End If

         LockFile(sFileName, IO.FileShare.None, LOCK_TIMEOUT)
         File.Delete(sFileName)
         If oWriter IsNot Nothing Then oWriter.Close()
         RenameFile(sTemporaryFilename, sFileName, 3)

      Finally
         If oWriter IsNot Nothing Then oWriter.Close()
         If System.IO.File.Exists(sTemporaryFilename) AndAlso System.IO.File.Exists(sFileName) Then
            File.Delete(sTemporaryFilename)
         End If
         UnlockFile(sFileName)
      End Try
   End Sub

   ''' <summary>
   ''' Resolves the file with GetFundamentalsFileName rather than the criteria file name before
   ''' deferring.
   ''' </summary>
   Public Function UpdateFundamentalCriteria(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date) As Boolean
      Dim sInfoFile As String

      sInfoFile = GetFundamentalsFileName(sCountry, nType, dDate)

      Return UpdateFundamentalCriteriaInformation(sCountry, nType, sInfoFile)
   End Function

   ''' <summary>
   ''' Updates the FundamentalCriteria table keyed by ShortName. It returns False only for a missing
   ''' file.
   ''' </summary>
   Public Function UpdateFundamentalCriteriaInformation(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal sInfoFile As String) As Boolean
      Const sFCTable = "FundamentalCriteria"
      Const sIDColumn = "ShortName"
      Dim oSymDB As CClientDatabase

      If Not System.IO.File.Exists(sInfoFile) Then
         Return False
      End If

      oSymDB = GetSymbolsDatabase(sCountry, nType)
      If oSymDB IsNot Nothing Then
         oSymDB.UpdateFundamentalCriteriaInfo(sInfoFile, sFCTable, sIDColumn)
      End If

      Return True
   End Function

   ''' <summary>
   ''' Mirrors LoadFundamentalLists for the criteria file, returning False when the file is missing
   ''' or empty.
   ''' </summary>
   Public Function LoadFundamentalCriteria(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date, ByRef sFunCriteriaData As String) As Boolean
      Dim sFileName As String
      Dim oReader As StreamReader

      sFileName = GetFundamentalCriteriaFileName(sCountry, nType, dDate)
      If Not System.IO.File.Exists(sFileName) Then
         sFunCriteriaData = String.Empty
         LogMsg("LoadFundamentalCriteria", " {0}: No Fundamental Criteria for this date.", sFileName)
         Return False
      End If

      oReader = New StreamReader(sFileName)
      Try
         sFunCriteriaData = oReader.ReadToEnd
      Finally
         oReader.Close()
      End Try

      Return (Not sFunCriteriaData Is Nothing AndAlso sFunCriteriaData.Length > 0)
   End Function

   Public Overloads Function LoadHistory(ByVal tSymbol As TypeSymbol, ByRef atBars() As TypeBar, ByRef nNumBars As Integer) As Boolean
      Dim sFileName As String

      sFileName = GetHistoryFileName(tSymbol)

      Return LoadHistory(tSymbol, sFileName, atBars, nNumBars)
   End Function

   ''' <summary>
   ''' The outputs are cleared first, so every False return leaves zero bars and an empty array.
   ''' </summary>
   Public Overloads Function LoadHistory(ByVal tSymbol As TypeSymbol, ByVal sFileName As String, ByRef atBars() As TypeBar, ByRef nNumBars As Integer) As Boolean
      Dim oStream As FileStream

      nNumBars = 0
      ReDim atBars(-1)
      If Not System.IO.File.Exists(sFileName) Then
         Return False
      End If

      oStream = OpenFile(sFileName, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read, False, LOCK_TIMEOUT)
      ' An empty file is closed here because it is still outside the Try block.
      If oStream.Length = 0 Then
         CloseFile(oStream, False)
         Return False
      End If
      Try
         ' Adjustments run only after a successful stream load, and splits are applied before
         ' dividends when both flags are set.
         If LoadHistory(oStream, tSymbol, sFileName, atBars, nNumBars) Then
            If mbSplitsAdjustment Then
               ApplySplits(tSymbol, atBars, nNumBars)
            End If
            If mbDividendAdjustment Then
               ApplyDividends(tSymbol, atBars, nNumBars)
            End If
            Return True
         Else
            Return False
         End If
      Finally
         CloseFile(oStream, False)
      End Try
   End Function

   ''' <summary>
   ''' Loads the full history and returns the bars from dStartDate through dEndDate. The binary
   ''' searches rely on the bars being ordered by ascending date and on TypeBar comparing against a
   ''' Date.
   ''' </summary>
   Public Overloads Function LoadHistory(ByVal tSymbol As TypeSymbol, ByVal dStartDate As Date, ByVal dEndDate As Date, _
                        ByRef atBars() As TypeBar, ByRef nNumBars As Integer) As Boolean
      Dim atLBars() As TypeBar
      Dim nLNumBars As Integer
      Dim nFirstBar As Integer
      Dim nLastBar As Integer

      If Not LoadHistory(tSymbol, atLBars, nLNumBars) Then
         Return False
      End If

      nFirstBar = Array.BinarySearch(atLBars, dStartDate)
      If nFirstBar < 0 Then
         ' A start date with no exact match takes the complement of the insertion point, which is
         ' the first bar after the date. For bars on days 1, 2, 3 and 5, a start of day 4 gives
         ' index 3.
         nFirstBar = Not (nFirstBar)
      End If

      nLastBar = Array.BinarySearch(atLBars, dEndDate)
      If nLastBar < 0 Then
         ' An end date with no exact match takes the insertion point minus one, which is the last
         ' bar before the date. With the same bars, an end of day 10 gives 4 - 1 = 3, so the range
         ' is one bar.
         nLastBar = (Not nLastBar) - 1
         If nLastBar >= nLNumBars Then
            ' Keeps the end within nLNumBars when the array holds more slots than counted bars.
            nLastBar = nLNumBars - 1
         End If
      End If

      ' A start date after the last bar gives nFirstBar = count and nLastBar = count - 1, so the
      ' count is 0 and the call returns False. A start after the end gives a count below 0.
      nNumBars = nLastBar - nFirstBar + 1
      If nNumBars <= 0 Then
         Return False
      End If

      ' When the range covers every bar, the loaded array is returned as is, without a copy.
      If nNumBars = nLNumBars Then
         atBars = atLBars
      Else
         ReDim atBars(nNumBars - 1)
         Array.Copy(atLBars, nFirstBar, atBars, 0, nNumBars)
      End If

      Return True
   End Function


End Class
