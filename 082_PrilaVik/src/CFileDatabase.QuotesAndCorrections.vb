' Reads and writes per-day binary quote and correction files for a country and symbol type, and
' writes rows of fundamentals tables as pipe-delimited records. LoadData, SaveData and UpdateData
' choose a handler by file type. Loaders open the file with read sharing, copy all of its bytes
' into memory, close it, and parse from a MemoryStream, so the file is held only while its bytes
' are read. Single-record saves and updates open the file exclusively with OpenOrCreate, merge the
' new records into what is there, and write back through the same stream before closing it.
' Whole-list saves build the data in memory, write it to a temporary file, then swap that file in
' place of the target while the target is locked.
Imports System.IO
Imports System.Text
Imports CallaRo
Imports CallaRo.modOTError
Imports PelviLix.modAppUtils
Imports CallaRo.modLocalize
Imports CallaRo.modGlobals

Partial Public Class CFileDatabase
    Inherits COmniDatabase

#Region "Common"

#Region "Checks and Setup routines"

    ''' <summary>
    ''' Returns True only when the working symbols database file exists and, if bFromCD is set, the
    ''' "A" folder under the history path also exists and holds at least one ".his" file. For
    ''' example, a present working file with an empty "A" folder gives False. With bFromCD off, only
    ''' the working file is checked.
    ''' </summary>
    Public Shared Function IsDatabaseInstalled(ByVal sPath As String, ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bFromCD As Boolean) As Boolean
        Dim bIsDatabaseInstalled As Boolean

        Dim sFilename As String

        sFilename = GetSymbolsDatabaseName(sPath, sCountry, nSymbolType, enuDatabaseType.enuWorking)
        bIsDatabaseInstalled = System.IO.File.Exists(sFilename)

        If bIsDatabaseInstalled Then
            If bFromCD Then
                ' Check if History exist
                sFilename = GetHistoryPath(sPath, sCountry, nSymbolType) & "\A"
                ' sFilename now holds a folder path rather than a file path, so a missing folder
                ' ends the check before Dir is called.
                If Not Directory.Exists(sFilename) Then
                    bIsDatabaseInstalled = False
                Else
                    Dim sHistorySpaces As String
                    ' Dir returns the first matching name or an empty string, so only a non-empty
                    ' result proves that a history file is present.
                    sHistorySpaces = Dir(sFilename & "\*.his", FileAttribute.Normal)
                    bIsDatabaseInstalled = Not (sHistorySpaces Is Nothing OrElse sHistorySpaces.Length = 0)
                End If
            End If
        End If

        Return bIsDatabaseInstalled
    End Function

#End Region

#Region "Universal geters and stetters"

    ''' <summary>
    ''' These existence checks only build the path and test for the file. The Load methods call them
    ''' first, so a missing file returns early instead of failing in OpenFile.
    ''' </summary>
    Public Function QuotesExists(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date) As Boolean
        Return FileExists(GetQuotesFileName(sCountry, nType, dDate))
    End Function

    Public Function CorrectionsExists(ByVal sCountry As String, ByVal nType As enuSymbolType, _
                            ByVal bCacheCorr As Boolean, ByVal dDate As Date) As Boolean
        Return FileExists(GetCorrectionsFileName(sCountry, nType, bCacheCorr, dDate))
    End Function

    Public Function HistoryExists(ByVal tSymbol As TypeSymbol) As Boolean
        Return FileExists(GetHistoryFileName(tSymbol))
    End Function

    Public Function SplitsExists(ByVal sCountry As String, ByVal nType As enuSymbolType, _
                            ByVal dDate As Date, ByVal bArchive As Boolean, ByVal bDividends As Boolean) As Boolean
        Return FileExists(GetSplitsFileName(sCountry, nType, dDate, bArchive, bDividends))
    End Function

    ''' <summary>
    ''' Corrections and cache corrections both go to LoadCorrections and differ only in bCacheCorr.
    ''' Splits and dividends both go to LoadSplits and differ only in its dividends flag. bArchive
    ''' reaches only the splits and dividends loaders. File types kept elsewhere log a message,
    ''' leave oData untouched and still return True. A value outside the enumeration throws.
    ''' </summary>
    Public Function LoadData(ByVal nFileType As modPrilaVikStorage.enuFileType, ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date, ByVal bArchive As Boolean, _
        ByRef bTimeStamps As Boolean, ByRef oData As SortedList) As Boolean
        ' returns: Data for the file was loaded or not

        Dim bOk As Boolean

        Select Case nFileType
            Case modPrilaVikStorage.enuFileType.enuQuote
                bOk = LoadQuotes(sCountry, nType, dDate, bTimeStamps, oData)
            Case modPrilaVikStorage.enuFileType.enuCorrections
                bOk = LoadCorrections(sCountry, nType, False, dDate, bTimeStamps, oData)
            Case modPrilaVikStorage.enuFileType.enuCacheCorrections
                bOk = LoadCorrections(sCountry, nType, True, dDate, bTimeStamps, oData)
            Case modPrilaVikStorage.enuFileType.enuSplits
                bOk = LoadSplits(sCountry, nType, dDate, bArchive, False, bTimeStamps, oData)
            Case modPrilaVikStorage.enuFileType.enuDividends
                bOk = LoadSplits(sCountry, nType, dDate, bArchive, True, bTimeStamps, oData)
            Case modPrilaVikStorage.enuFileType.enuFundamental
                bOk = LoadFundamentals(sCountry, nType, dDate, bTimeStamps, oData)
            Case modPrilaVikStorage.enuFileType.enuDatabaseUpdate
                ' True is returned even though nothing is read, so a caller that stops on False
                ' continues past these types.
                Log(TL("DatabaseUpgrade is not loaded from Client DB"))
                bOk = True
            Case modPrilaVikStorage.enuFileType.enuFunCriteria
                Log(TL("FunCriteria is not loaded from Client DB"))
                bOk = True
            Case modPrilaVikStorage.enuFileType.enuFunIndustryGroup
                Log(TL("FundamentalGroup data not loaded from Client DB"))
                bOk = True
            Case modPrilaVikStorage.enuFileType.enuFunFolders
                Log(TL("Fundamental Folder data not loaded from Client DB"))
                bOk = True
            Case modPrilaVikStorage.enuFileType.enuFunLists
                Log(TL("FundamentalList data not loaded from Client DB"))
                bOk = True
            Case modPrilaVikStorage.enuFileType.enuGroupTrader
                Log(TL("GroupTrader data not binary, included into client DB database"))
                bOk = True
            Case Else
                Throw New ApplicationException("Invalid file type: " & nFileType)
        End Select
        Return bOk
    End Function

    ''' <summary>
    ''' Matches LoadData's dispatch, except that fundamentals are only logged here, while LoadData
    ''' does load them. Every save that is done replaces the whole file with oNewData. A file type
    ''' outside the enumeration throws.
    ''' </summary>
    Public Sub SaveData(ByVal nFileType As modPrilaVikStorage.enuFileType, ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date, ByVal bArchive As Boolean, _
        ByRef bTimeStamps As Boolean, ByRef oNewData As SortedList)
        Select Case nFileType
            Case modPrilaVikStorage.enuFileType.enuQuote
                SaveQuotes(sCountry, nType, dDate, bTimeStamps, oNewData)
            Case modPrilaVikStorage.enuFileType.enuCorrections
                SaveCorrections(sCountry, nType, False, dDate, bTimeStamps, oNewData)
            Case modPrilaVikStorage.enuFileType.enuCacheCorrections
                SaveCorrections(sCountry, nType, True, dDate, bTimeStamps, oNewData)
            Case modPrilaVikStorage.enuFileType.enuSplits
                SaveSplits(sCountry, nType, dDate, bArchive, False, bTimeStamps, oNewData)
            Case modPrilaVikStorage.enuFileType.enuDividends
                SaveSplits(sCountry, nType, dDate, bArchive, True, bTimeStamps, oNewData)
            Case modPrilaVikStorage.enuFileType.enuDatabaseUpdate
                Log(TL("DatabaseSave not Saved from Client DB"))
            Case modPrilaVikStorage.enuFileType.enuFunCriteria
                Log(TL("FundamentalCriteria not Saved from Client DB"))
            Case modPrilaVikStorage.enuFileType.enuFunIndustryGroup
                Log(TL("Fundamental IndustryGroup data not Saved from Client DB"))
            Case modPrilaVikStorage.enuFileType.enuFunFolders
                Log(TL("Fundamental Folder data not Saved from Client DB"))
            Case modPrilaVikStorage.enuFileType.enuFunLists
                Log(TL("FundamentalList data not Saved from Client DB"))
            Case modPrilaVikStorage.enuFileType.enuFundamental
                Log(TL("Fundamentals data not Saved from Client DB"))
            Case modPrilaVikStorage.enuFileType.enuGroupTrader
                Log(TL("Group trader data not saved as binary, it is included into client DB"))
            Case Else
                Throw New ApplicationException("Invalid file type: " & nFileType)
        End Select
    End Sub

    ''' <summary>
    ''' Same dispatch as SaveData, but the quote, correction and split handlers merge oNewData into
    ''' the existing file instead of replacing it.
    ''' </summary>
    Public Sub UpdateData(ByVal nFileType As modPrilaVikStorage.enuFileType, ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date, ByVal bArchive As Boolean, _
        ByRef bTimeStamps As Boolean, ByRef oNewData As SortedList)
        Select Case nFileType
            Case modPrilaVikStorage.enuFileType.enuQuote
                UpdateQuotes(sCountry, nType, dDate, bTimeStamps, oNewData)
            Case modPrilaVikStorage.enuFileType.enuCorrections
                UpdateCorrections(sCountry, nType, False, dDate, bTimeStamps, oNewData)
            Case modPrilaVikStorage.enuFileType.enuCacheCorrections
                UpdateCorrections(sCountry, nType, True, dDate, bTimeStamps, oNewData)
            Case modPrilaVikStorage.enuFileType.enuSplits
                UpdateSplits(sCountry, nType, dDate, bArchive, False, bTimeStamps, oNewData)
            Case modPrilaVikStorage.enuFileType.enuDividends
                UpdateSplits(sCountry, nType, dDate, bArchive, True, bTimeStamps, oNewData)
            Case modPrilaVikStorage.enuFileType.enuDatabaseUpdate
                Log(TL("DatabaseUpdate not updated from Client DB"))
            Case modPrilaVikStorage.enuFileType.enuFunCriteria
                Log(TL("FundamentalCriteria not updated from Client DB"))
            Case modPrilaVikStorage.enuFileType.enuFunIndustryGroup
                Log(TL("Fundamental IndustryGroup data not updated from Client DB"))
            Case modPrilaVikStorage.enuFileType.enuFunFolders
                Log(TL("Fundamental Folder data not updated from Client DB"))
            Case modPrilaVikStorage.enuFileType.enuFunLists
                Log(TL("FundamentalList data not updated from Client DB"))
            Case modPrilaVikStorage.enuFileType.enuFundamental
                Log(TL("Fundamentals data not updated from Client DB"))
            Case modPrilaVikStorage.enuFileType.enuGroupTrader
                Log(TL("Group trader data not updated as binary, it is included in the Client DB"))
            Case Else
                Throw New ApplicationException("Invalid file type: " & nFileType)
        End Select
    End Sub
    ''' <summary>
    ''' Saves Fundamentals , Folders, Groups, Criteria, Lists from Client Database to serverDatabase
    ''' </summary>
    ''' <param name="dtDataRows">datatable with values from ClientDatabase by TypeDataStorage</param>
    ''' <param name="oWriter">Serverside filewriter</param>
    ''' <remarks></remarks>
    Public Sub SaveInitialDataSet(ByVal dtDataRows As DataTable, _
                                    ByVal oWriter As StreamWriter)

        ' nLastClientFieldPosition caps which columns are written. With 10 columns and a last
        ' position of 6, only columns 0 to 6 of each row are passed on, and the rest are dropped.
        Dim nLastClientFieldPosition As Integer
        Dim nCount As Integer

        Dim dataRow As DataRow
        Dim sDataString As String

        'Get column position of last not-null database field
        nLastClientFieldPosition = GetLastClientFieldPosition(dtDataRows.Columns)

        ' Each row produces exactly one record for SaveDataRecord. The string is reset per row, so
        ' no field carries over from the previous row.
        For Each dataRow In dtDataRows.Rows
            sDataString = String.Empty


            For nCount = 0 To dtDataRows.Columns.Count - 1
                ' The loop still visits every column, but anything past the last client field is
                ' skipped, so trailing server-only columns never reach the record.
                If nCount <= nLastClientFieldPosition Then
                    SaveFundamentalsInfoField(dataRow.Item(nCount), sDataString)
                End If
            Next

            'Write datarecord into csv file
            SaveDataRecord(oWriter, sDataString)
        Next
    End Sub

    ''' <summary>
    ''' Updates datarecords in FundamentalDB file
    ''' </summary>
    ''' <param name="dtDataRows">ClientDatabase datarows for particular table</param>
    ''' <param name="oWriter">ServerSide streamwriter</param>
    ''' <param name="anSortedColumns"> Array of sorted ColumnPositions in datatable, without not to export columns </param>

    Public Sub SaveChangedDataSet(ByVal dtDataRows As DataTable, _
                         ByVal oWriter As StreamWriter, _
                         ByVal anSortedColumns As Integer())
        ' nAddedDelimiters counts the column positions already covered in the record. It rises by
        ' one for each padding "|" and for each written field. anSortedColumns must be in
        ' ascending order, because padding only moves forward. A smaller index that comes after a
        ' larger one gets no padding, and the count then runs ahead of the real column.
        Dim nCount As Integer
        Dim nAddedDelimiters As Integer
        Dim nServerColumnCount As Integer
        Dim nCorrectedColumnPosition As Integer

        Dim dataRow As DataRow
        Dim sDataString As String

        ' This is the highest column index, not the column count, so the trailing loop stops one
        ' position short of it.
        nServerColumnCount = dtDataRows.Columns.Count - 1

        ' Example with 6 columns and anSortedColumns {0, 2, 3}: column 0 needs no padding and the
        ' count becomes 1. Column 2 adds one "|", and the count goes 2 then 3. Column 3 raises it
        ' to 4. The trailing loop then runs once (4 to 4) and adds a final "|".
        For Each dataRow In dtDataRows.Rows

            sDataString = String.Empty
            nAddedDelimiters = 0

            For nCorrectedColumnPosition = 0 To anSortedColumns.Length - 1

                'if column should not be exported - skip
                Do While nAddedDelimiters < anSortedColumns(nCorrectedColumnPosition)
                    sDataString &= "|"
                    nAddedDelimiters += 1  'increment them 
                Loop

                SaveFundamentalsInfoField(dataRow.Item(anSortedColumns(nCorrectedColumnPosition)), sDataString)

                nAddedDelimiters += 1  'increment them 
            Next

            ' Pads the positions after the last exported column. With an empty anSortedColumns,
            ' this alone adds nServerColumnCount delimiters.
            For nCount = nAddedDelimiters To nServerColumnCount - 1
                sDataString &= "|"
            Next

            'Update datarecord into dbf file
            UpdateDataRecord(oWriter, sDataString)

        Next
    End Sub

#End Region

#Region "Quotes"

    ''' <summary>
    ''' Loads the whole day's quote file for the symbol's country and type, then picks the symbol
    ''' out of it. SortedList.Item gives Nothing for a missing key, so an unknown symbol returns
    ''' False rather than throwing. When the file is missing, oQuote is cleared as well.
    ''' </summary>
    Public Function LoadQuote(ByVal dDate As Date, ByVal tSymbol As TypeSymbol, ByRef oQuote As CSymbolQuote) As Boolean
        Dim bOk As Boolean

        Dim listQuotes As SortedList

        Dim bTimeStamps As Boolean = False

        If Not LoadQuotes(tSymbol.sCountry, tSymbol.nType, dDate, bTimeStamps, listQuotes) Then
            oQuote = Nothing
            bOk = False
        Else
            oQuote = CType(listQuotes.Item(tSymbol.sSymbol), CSymbolQuote)
            If oQuote Is Nothing Then
                bOk = False
            Else
                bOk = True
            End If
        End If

        Return bOk
    End Function

    ''' <summary>
    ''' Replaces or adds a single symbol's quote in that day's file. The file stays locked
    ''' exclusively from the read through the rewrite, so no other writer can slip in between
    ''' loading and saving. An existing file keeps its own timestamp setting, which the stream
    ''' loader passes back through bTimeStamps. A new file is written with timestamps on.
    ''' </summary>
    Public Sub SaveQuote(ByVal dDate As Date, ByVal oQuote As CSymbolQuote)
        Dim fs As FileStream
        Dim nPriceType As modPrilaVikStorage.enuPriceType

        Dim listQuotes As SortedList

        Dim bTimeStamps As Boolean

        Dim sFile As String = GetQuotesFileName(oQuote.tSymbol.sCountry, oQuote.tSymbol.nType, dDate)
        'Create and/or lock for reading and writing
        fs = OpenFile(sFile, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.None, mbFileLocking, LOCK_TIMEOUT)
        nPriceType = modPrilaVikStorage.SymbolTypeToPriceType(oQuote.tSymbol.nType)

        Try
            If fs.Length > 0 Then
                Dim aData() As Byte
                ' The whole file is read at once, and CInt throws an overflow for a length above
                ' Integer.MaxValue.
                ReDim aData(CInt(fs.Length) - 1)
                fs.Read(aData, 0, aData.Length)
                Dim ms As MemoryStream = New MemoryStream(aData)
                Try
                    LoadQuotes(ms, sFile, oQuote.tSymbol.sCountry, oQuote.tSymbol.nType, bTimeStamps, listQuotes)
                Finally
                    ms.Close()
                    ms = Nothing
                End Try

                ' SortedList.Add throws on a duplicate key, so the old entry has to be removed
                ' first.
                If listQuotes.Contains(oQuote.tSymbol.sSymbol) Then
                    listQuotes.Remove(oQuote.tSymbol.sSymbol)
                End If
            Else
                ' A zero length here means OpenOrCreate has just made the file, so the list starts
                ' with room for the one quote.
                bTimeStamps = True
                listQuotes = New SortedList(1)
            End If

            listQuotes.Add(oQuote.tSymbol.sSymbol, oQuote)

            ' Writes back through the still-open locked stream rather than by file name, so the
            ' exclusive lock covers the write as well.
            SaveQuotes(fs, nPriceType, bTimeStamps, listQuotes)
        Finally
            ' Releases the lock taken by OpenFile, even when parsing or writing threw.
            CloseFile(fs, mbFileLocking)
            fs = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' A missing file gives an empty, non-Nothing list and False, so callers can use listQuotes
    ''' without a null check. The file is closed before parsing, so the lock is held only while its
    ''' bytes are copied. The result and bTimeStamps come from the stream overload.
    ''' </summary>
    Public Overloads Function LoadQuotes(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date, ByRef bTimeStamps As Boolean, ByRef listQuotes As SortedList) As Boolean
        Dim aData() As Byte

        If Not QuotesExists(sCountry, nType, dDate) Then
            listQuotes = New SortedList
            Return False
        End If

        Dim sFile As String = GetQuotesFileName(sCountry, nType, dDate)
        Dim fs As FileStream
        fs = OpenFile(sFile, FileMode.Open, FileAccess.Read, FileShare.Read, mbFileLocking, LOCK_TIMEOUT)
        Try
            ReDim aData(CInt(fs.Length) - 1)
            fs.Read(aData, 0, aData.Length)
        Finally
            CloseFile(fs, mbFileLocking)
            fs = Nothing
        End Try

        Dim ms As MemoryStream
        ms = New MemoryStream(aData)
        aData = Nothing
        Try
            Return LoadQuotes(ms, sFile, sCountry, nType, bTimeStamps, listQuotes)
        Finally
            ms.Close()
            ms = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Replaces the whole quote file with listQuotes. It first creates the quotes folder if needed,
    ''' then builds the data in memory and swaps it in through a temporary file, so a failed write
    ''' never leaves a half-written target.
    ''' </summary>
    Public Overloads Sub SaveQuotes(ByVal sCountry As String, ByVal nType As enuSymbolType, _
                ByVal dDate As Date, ByVal bTimeStamps As Boolean, ByVal listQuotes As SortedList)
        Dim sPath As String = GetQuotesPath(sCountry, nType)
        If Not DirectoryExists(sPath) Then MkDir(sPath)


        Dim sFilenameTemp As String
        Dim sFilename As String
        Dim nPriceType As modPrilaVikStorage.enuPriceType

        nPriceType = modPrilaVikStorage.SymbolTypeToPriceType(nType)
        ' Starting capacity is 4 bytes over TypeQuote.Size for each quote. For example, 100 quotes
        ' with a size of 20 give 2400 bytes, and timestamps add 100 × 8 for 3200. This only sizes
        ' the MemoryStream at the start, because it grows if the estimate is short.
        Dim nBufferLen As Integer = listQuotes.Count * (TypeQuote.Size(nPriceType) + 4)
        'Timestamps
        If bTimeStamps Then
            ' Len of a Double is 8, so this adds room for one 8-byte timestamp per quote.
            nBufferLen += listQuotes.Count * Len(CType(0, Double))
        End If

        Dim ms As MemoryStream = New MemoryStream(nBufferLen)
        'Create dbf file data in memory
        SaveQuotes(ms, modPrilaVikStorage.SymbolTypeToPriceType(nType), bTimeStamps, listQuotes)

        sFilename = GetQuotesFileName(sCountry, nType, dDate)
        ' The temporary file sits in the same folder, with "TMP" added right after the target's
        ' full name.
        sFilenameTemp = sFilename & "TMP"

        Dim fs As FileStream
        fs = New FileStream(sFilenameTemp, FileMode.Create, FileAccess.Write)
        Try
            ' GetBuffer can be longer than the data it holds, so only ms.Length bytes are written.
            fs.Write(ms.GetBuffer, 0, CInt(ms.Length))
            ' The target is locked before it is deleted, so no other reader holds it open between
            ' the delete and the rename.
            LockFile(sFilename, FileShare.None, LOCK_TIMEOUT)
            File.Delete(sFilename)
            ' The temporary file must be closed before it can be renamed. The second Close in
            ' Finally then does nothing, since a FileStream can be closed more than once.
            fs.Close()
            RenameFile(sFilenameTemp, sFilename, 3)
        Finally
            fs.Close()
            ' A leftover temp file is removed only while the target still exists, so the new data
            ' is kept when the target was deleted but the rename did not complete. The lock on the
            ' target is released in every case.
            If File.Exists(sFilenameTemp) AndAlso File.Exists(sFilename) Then File.Delete(sFilenameTemp)
            UnlockFile(sFilename)
            ms.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Overwrites sFile directly: FileMode.Create truncates it, and no temporary file or lock is
    ''' used. The buffer estimate matches the by-country overload.
    ''' </summary>
    Public Overloads Sub SaveQuotes(ByVal sFile As String, ByVal nPriceType As modPrilaVikStorage.enuPriceType, ByVal bTimeStamps As Boolean, ByVal listQuotes As SortedList)

        Dim nBufferLen As Integer = listQuotes.Count * (TypeQuote.Size(nPriceType) + 4)
        'Timestamps
        If bTimeStamps Then
            nBufferLen += listQuotes.Count * Len(CType(0, Double))
        End If

        Dim ms As MemoryStream = New MemoryStream(nBufferLen)
        'Create file data in memory
        SaveQuotes(ms, nPriceType, bTimeStamps, listQuotes)

        'Save it to the disk
        Dim fs As FileStream
        fs = New FileStream(sFile, FileMode.Create, FileAccess.Write)
        Try
            fs.Write(ms.GetBuffer, 0, CInt(ms.Length))
        Catch ee As Exception
            Throw ee
        Finally
            fs.Close()
            ms.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Merges newQuotes into the day's file under an exclusive lock. bPoolTimeStamps starts as the
    ''' caller's flag and is replaced by the file's own flag when an existing file is parsed. The
    ''' merged list is then written in the file's format. An empty or new file keeps the caller's
    ''' flag.
    ''' </summary>
    Public Overloads Sub UpdateQuotes(ByVal sCountry As String, ByVal nType As enuSymbolType, _
                ByVal dDate As Date, ByVal bTimeStamps As Boolean, ByVal newQuotes As SortedList)
        Dim listQuotes As SortedList

        Dim sFile As String = GetQuotesFileName(sCountry, nType, dDate)
        'Create and/or lock for reading and writing
        Dim fs As FileStream = OpenFile(sFile, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.None, mbFileLocking, LOCK_TIMEOUT)

        Dim nPriceType As modPrilaVikStorage.enuPriceType = modPrilaVikStorage.SymbolTypeToPriceType(nType)
        Try
            Dim bPoolTimeStamps As Boolean = bTimeStamps

            If fs.Length > 0 Then
                Dim aData() As Byte
                ReDim aData(CInt(fs.Length) - 1)
                fs.Read(aData, 0, aData.Length)

                Dim ms As MemoryStream = New MemoryStream(aData)

                Try
                    If LoadQuotes(ms, sFile, sCountry, nType, bPoolTimeStamps, listQuotes) Then
                        ' Applies only when the file stores timestamps and the incoming data does
                        ' not, so incoming quotes are given a posting date before they are merged.
                        If bPoolTimeStamps And Not bTimeStamps Then
                            For Each quote As CSymbolQuote In newQuotes.Values
                                ' A quote whose dDatePosted was never set holds Date's default
                                ' value, which is before the 1900 cutoff, so it takes dDate with
                                ' its time part removed. Quotes that already carry a later posting
                                ' date are left alone.
                                If quote.dDatePosted <= #1/1/1900# Then quote.dDatePosted = dDate.Date
                            Next
                        End If
                    End If
                Finally
                    ms.Close()
                    ms = Nothing
                End Try
            Else
                listQuotes = New SortedList
            End If

            ' This overload merges newQuotes into listQuotes in memory. The save below writes the
            ' merged list back through the locked stream.
            UpdateQuotes(newQuotes, listQuotes, bPoolTimeStamps)

            SaveQuotes(fs, nPriceType, bPoolTimeStamps, listQuotes)
        Finally
            CloseFile(fs, mbFileLocking)
            fs = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Reads only the header to learn whether the file stores timestamps. A missing file gives
    ''' False. A version above 2 throws, because the header is then not trusted.
    ''' </summary>
    Public Function QuotesTimeStamps(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date) As Boolean
        If Not QuotesExists(sCountry, nType, dDate) Then Return False

        Dim sFile As String = GetQuotesFileName(sCountry, nType, dDate)
        Dim fs As FileStream = OpenFile(sFile, FileMode.Open, FileAccess.Read, FileShare.Read, mbFileLocking, LOCK_TIMEOUT)
        Dim br As BinaryReader = New BinaryReader(fs, Encoding.ASCII)

        Try
            Dim tHeader As New TypeQuotesHeader
            tHeader.FromBinary(br)

            ' Check version
            If tHeader.nVersion > 2 Then
                Throw New ApplicationException(sFile & ": Invalid file version (" & tHeader.nVersion & "). Possible corrupted file.")
            End If

            Return tHeader.bTimeStamps
        Finally
            CloseFile(fs, mbFileLocking)
            fs = Nothing
            br.Close()
            br = Nothing
        End Try
    End Function

#End Region

#Region "Corrections"

    ''' <summary>
    ''' Same lookup as LoadQuote, but when the file is missing, oCorrection is not cleared and keeps
    ''' whatever the caller passed in. bCacheCorr chooses between the cache and normal corrections
    ''' file.
    ''' </summary>
    Public Function LoadCorrection(ByVal dDate As Date, ByVal tSymbol As TypeSymbol, ByVal bCacheCorr As Boolean, ByRef oCorrection As CSymbolCorrection) As Boolean
        Dim bOk As Boolean

        Dim listCorrections As SortedList

        Dim bTimeStamps As Boolean = False
        If Not LoadCorrections(tSymbol.sCountry, tSymbol.nType, bCacheCorr, dDate, bTimeStamps, listCorrections) Then
            bOk = False
        Else
            oCorrection = CType(listCorrections.Item(tSymbol.sSymbol), CSymbolCorrection)
            bOk = oCorrection IsNot Nothing
        End If

        Return bOk
    End Function

    ''' <summary>
    ''' Corrections version of SaveQuote. The file is locked exclusively from the read through the
    ''' rewrite, an existing symbol entry is removed before the new one is added, and a new file is
    ''' written with timestamps on.
    ''' </summary>
    Public Sub SaveCorrection(ByVal dDate As Date, ByVal bCacheCorr As Boolean, ByVal oCorrection As CSymbolCorrection)
        Dim fs As FileStream
        Dim nPriceType As modPrilaVikStorage.enuPriceType

        Dim listCorrections As SortedList

        Dim bTimeStamps As Boolean

        Dim sFile As String = GetCorrectionsFileName(oCorrection.tSymbol.sCountry, oCorrection.tSymbol.nType, bCacheCorr, dDate)
        'Create and/or lock for reading and writing
        fs = OpenFile(sFile, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.None, mbFileLocking, LOCK_TIMEOUT)
        nPriceType = modPrilaVikStorage.SymbolTypeToPriceType(oCorrection.tSymbol.nType)
        Try
            If fs.Length > 0 Then
                Dim aData() As Byte
                ReDim aData(CInt(fs.Length) - 1)
                fs.Read(aData, 0, aData.Length)
                Dim ms As MemoryStream = New MemoryStream(aData)
                Try
                    LoadCorrections(ms, sFile, oCorrection.tSymbol.sCountry, oCorrection.tSymbol.nType, bTimeStamps, listCorrections)
                Finally
                    ms.Close()
                    ms = Nothing
                End Try

                If listCorrections.Contains(oCorrection.tSymbol.sSymbol) Then
                    listCorrections.Remove(oCorrection.tSymbol.sSymbol)
                End If
            Else
                bTimeStamps = True
                listCorrections = New SortedList(1)
            End If

            listCorrections.Add(oCorrection.tSymbol.sSymbol, oCorrection)

            SaveCorrections(fs, nPriceType, bTimeStamps, listCorrections)
        Finally
            CloseFile(fs, mbFileLocking)
            fs = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' A missing file gives an empty list and False. Otherwise, the bytes are copied under a shared
    ''' lock and parsed after the file is closed, and bTimeStamps reports the format stored in the
    ''' file.
    ''' </summary>
    Public Overloads Function LoadCorrections(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal bCacheCorr As Boolean, ByVal dDate As Date, ByRef bTimeStamps As Boolean, ByRef listCorrections As SortedList) As Boolean
        If Not CorrectionsExists(sCountry, nType, bCacheCorr, dDate) Then
            listCorrections = New SortedList
            Return False
        End If

        Dim aData() As Byte
        Dim sFile As String = GetCorrectionsFileName(sCountry, nType, bCacheCorr, dDate)
        Dim fs As FileStream
        fs = OpenFile(sFile, FileMode.Open, FileAccess.Read, FileShare.Read, mbFileLocking, LOCK_TIMEOUT)
        Try
            ReDim aData(CInt(fs.Length) - 1)
            fs.Read(aData, 0, aData.Length)
        Finally
            CloseFile(fs, mbFileLocking)
            fs = Nothing
        End Try

        Dim ms As MemoryStream
        ms = New MemoryStream(aData)

        Try
            Return LoadCorrections(ms, sFile, sCountry, nType, bTimeStamps, listCorrections)
        Finally
            ms.Close()
            ms = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Replaces the whole corrections file through a temporary file and a locked delete-and-rename,
    ''' in the same way as SaveQuotes. The estimate here gets its timestamp room only from
    ''' TypeCorrection.Size, which is given bTimeStamps.
    ''' </summary>
    Public Overloads Sub SaveCorrections(ByVal sCountry As String, ByVal nType As enuSymbolType, _
                ByVal bCacheCorr As Boolean, ByVal dDate As Date, ByVal bTimeStamps As Boolean, ByVal listCorrections As SortedList)
        Dim sPath As String = GetCorrectionsPath(sCountry, nType)
        If Not DirectoryExists(sPath) Then MkDir(sPath)

        Dim sFilenameTemp As String
        Dim sFilename As String

        Dim nPriceType As modPrilaVikStorage.enuPriceType = modPrilaVikStorage.SymbolTypeToPriceType(nType)

        ' Starting capacity is the header plus 8 bytes over TypeCorrection.Size for each symbol.
        ' The MemoryStream grows if this is short.
        Dim ms As MemoryStream = New MemoryStream(TypeCorrectionsHeader.Size + listCorrections.Count * (TypeCorrection.Size(nPriceType, bTimeStamps) + 8))
        'Create dbf file data in memory
        SaveCorrections(ms, modPrilaVikStorage.SymbolTypeToPriceType(nType), bTimeStamps, listCorrections)

        sFilename = GetCorrectionsFileName(sCountry, nType, bCacheCorr, dDate)
        sFilenameTemp = sFilename & "TMP"

        Dim fs As FileStream
        fs = New FileStream(sFilenameTemp, FileMode.Create, FileAccess.Write)
        Try
            fs.Write(ms.GetBuffer, 0, CInt(ms.Length))
            LockFile(sFilename, FileShare.None, LOCK_TIMEOUT)
            File.Delete(sFilename)
            fs.Close()
            RenameFile(sFilenameTemp, sFilename, 3)
        Finally
            fs.Close()
            ' A leftover temporary file is deleted only while the target exists, so the new data
            ' survives when the delete succeeded but the rename did not.
            If File.Exists(sFilenameTemp) AndAlso File.Exists(sFilename) Then File.Delete(sFilenameTemp)
            UnlockFile(sFilename)
            ms.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Overwrites sFile in place without a temporary file or lock. This estimate adds another 8
    ''' bytes per symbol when timestamps are on, on top of the size already passed bTimeStamps.
    ''' </summary>
    Public Overloads Sub SaveCorrections(ByVal sFile As String, ByVal nPriceType As modPrilaVikStorage.enuPriceType, ByVal bTimeStamps As Boolean, ByVal listCorrections As SortedList)
        Dim nBufferLen As Integer = TypeCorrectionsHeader.Size + listCorrections.Count * (TypeCorrection.Size(nPriceType, bTimeStamps) + 8)
        'Timestamps
        If bTimeStamps Then
            nBufferLen += listCorrections.Count * Len(CType(0, Double))
        End If

        Dim ms As MemoryStream = New MemoryStream(nBufferLen)

        'Create file data in memory
        SaveCorrections(ms, nPriceType, bTimeStamps, listCorrections)

        'Save it to the disk
        Dim fs As FileStream
        fs = New FileStream(sFile, FileMode.Create, FileAccess.Write)
        Try
            fs.Write(ms.GetBuffer, 0, CInt(ms.Length))
        Catch ee As Exception
            Throw ee
        Finally
            fs.Close()
            ms.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Merges newCorrections into the day's corrections file under an exclusive lock. When an
    ''' existing file parses, bTimeStamps is switched to the file's flag, so the file keeps its
    ''' stored format. The file is rewritten only when the merge reports a change, so an update that
    ''' changes nothing leaves it untouched.
    ''' </summary>
    Public Overloads Sub UpdateCorrections(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal bCacheCorr As Boolean, ByVal dDate As Date, ByVal bTimeStamps As Boolean, ByVal newCorrections As SortedList)
        Dim listCorrections As SortedList
        Dim bPoolTimeStamps As Boolean

        Dim sFile As String = GetCorrectionsFileName(sCountry, nType, bCacheCorr, dDate)
        'Create and/or lock for reading and writing
        Dim fs As FileStream = OpenFile(sFile, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.None, mbFileLocking, LOCK_TIMEOUT)

        Dim nPriceType As modPrilaVikStorage.enuPriceType = modPrilaVikStorage.SymbolTypeToPriceType(nType)
        Try
            If fs.Length > 0 Then
                Dim aData() As Byte
                ReDim aData(CInt(fs.Length) - 1)
                fs.Read(aData, 0, aData.Length)

                Dim ms As MemoryStream = New MemoryStream(aData)

                Try
                    If LoadCorrections(ms, sFile, sCountry, nType, bPoolTimeStamps, listCorrections) Then
                        ' Each correction record holds nNumCorrections entries, and every entry
                        ' whose posting date is at or before the 1900 cutoff takes dDate's date
                        ' part. A record with zero entries is skipped.
                        If bPoolTimeStamps And Not bTimeStamps Then
                            For Each Corr As CSymbolCorrection In newCorrections.Values
                                For i As Integer = 0 To Corr.nNumCorrections - 1
                                    If Corr.atCorrections(i).dDatePosted <= #1/1/1900# Then
                                        Corr.atCorrections(i).dDatePosted = dDate.Date
                                    End If
                                Next
                            Next
                        End If
                        ' bTimeStamps is a ByVal copy, so this changes only the format used by the
                        ' save below, not the caller's variable.
                        bTimeStamps = bPoolTimeStamps
                    End If
                Finally
                    ms.Close()
                    ms = Nothing
                End Try
            Else
                listCorrections = New SortedList
            End If

            ' Passes False and the current time to the merge. Its Boolean result decides whether
            ' the file is written at all.
            If UpdateCorrections(newCorrections, listCorrections, False, Now()) Then
                SaveCorrections(fs, nPriceType, bTimeStamps, listCorrections)
            End If
        Finally
            CloseFile(fs, mbFileLocking)
            fs = Nothing
        End Try
    End Sub

#End Region

#End Region

#Region "Constants"
    ''' <summary>
    ''' Used by every OpenFile and LockFile call in this class part when waiting for a lock.
    ''' </summary>
    Public Const LOCK_TIMEOUT As Integer = 15000
#End Region

#Region "Variables"
#End Region

End Class
