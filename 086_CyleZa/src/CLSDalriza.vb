' Stores and retrieves price bar series (date, open, high, low, close, volume and open interest
' arrays) for each symbol, country, exchange, symbol type, periodicity and compression. Each
' series is one row of the SymbolData table in a Jet database, packed into a single DataBlock blob
' and reached through ICyleZa. Initialize picks the database file for the profile mode and runs
' CheckVersion over ADO to create or upgrade the schema. It then opens a DAO table recordset on
' the PrimaryKey index, which LoadData and SaveData Seek on. SaveData merges incoming bars with
' the stored ones through SearchStartDate, ProcessDataArrays and CombineData, trims the oldest
' bars with CutArrays and writes the blob back. The shared mbSymDataLock flag makes LoadData,
' SaveData, Refresh and DeleteAllData log and refuse if called while another of them holds it;
' each releases the flag in a Finally block.
Option Strict Off
Option Explicit On

Imports CallaRo
Imports PelviLix.modGeneral
Imports PelviLix.modUtility
Imports PelviLix.modStringUtils
Imports PelviLix.modDBUtils
Imports System.IO
Imports PelviLix.modAppUtils

<ComClass("E25BA84D-8D4B-4868-985E-7B5F6C503F20", "C0B9AAD9-FE0B-4EAB-BFD1-D72AC97B650E")>
Partial Public Class CLSDalriza
    Implements ICyleZa

    Private Sub ICyleZa_Initialize() Implements ICyleZa.Initialize
    End Sub

    ''' <summary>
    ''' Opens, or reuses, the database for nProfileMode and returns False after logging if any step
    ''' throws. LoadData, SaveData, DeleteSymbol and DeleteAllData call it first, so callers do not
    ''' have to call it themselves.
    ''' </summary>
    Public Function Initialize(ByVal nProfileMode As enuProfileMode) As Boolean
        Dim sPath As String
        ' Both test flags build the folder from the first two characters of AppPath (the drive
        ' part) plus a fixed test subfolder; otherwise the configured data folder is used.
        If gbAutoTesting Or gbTestCLSDalriza Then
            If gbTestCLSDalriza Then
                sPath = PelviLix.modAppUtils.AppPath.Substring(0, 2) & "/TestData/LoadSaveTest/"
            Else
                sPath = PelviLix.modAppUtils.AppPath.Substring(0, 2) & "/TestData/OverFlowTest/"
            End If
        Else
            ' Where the program set no data folder, the user's folder, as the other readers do
            sPath = If(String.IsNullOrEmpty(gsPath), UserAppPath, gsPath)
        End If

        Try
            Dim sFile As String

            ' Nested IIf picks the file name: the test file for enuTest, the end-of-day file for
            ' enuEndOfDay, and the standard file for every other mode.
            sFile = IIf(nProfileMode = enuProfileMode.enuTest, SYMDATAMDB_TEST,
                        IIf(nProfileMode = enuProfileMode.enuEndOfDay, SYMDATAMDB_EOD, SYMDATAMDB))

            ' An open database is kept when the requested file name matches the current one,
            ' ignoring case, so repeated calls from LoadData or SaveData return here without
            ' reopening anything.
            If mbInitialized Then
                If String.Compare(sFile, msSymDataDBPath, True) = 0 Then
                    Return True
                Else
                    ' A different profile file closes the current recordset and database before
                    ' the new name is recorded and opened below.
                    ICyleZa_Terminate()
                    msSymDataDBPath = sFile
                End If
            Else
                msSymDataDBPath = sFile
            End If
            ' In test runs the attributes of the standard data file are reset to normal before
            ' use, whichever profile file was chosen.
            If gbAutoTesting Or gbTestCLSDalriza Then SetAttr(sPath & SYMDATAMDB, vbNormal)
            ' If the file exists, check to make sure it has the correct version, otherwise rename it with a .old in the file name and add the current one with the version table. 
            CheckVersion(sPath, msSymDataDBPath)

            ' Open the data source, the symbol table, and the table index.
            mdbSymData = goDBEngine.OpenDatabase(sPath & msSymDataDBPath)
            ' A table-type recordset is needed because Seek works only on table recordsets with an
            ' index set; LoadData and SaveData both rely on this.
            mrsSymData = mdbSymData.OpenRecordset("SymbolData", dao.RecordsetTypeEnum.dbOpenTable)
            mrsSymData.Index = "PrimaryKey"

            ' Set only after the database and recordset have both opened; if an earlier step
            ' throws, the flag is not set here.
            mbInitialized = True

            Return True
        Catch ex As Exception
            LogError(ex, Err.Number, ex.Message, False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Clears the initialized flag first, so the next Initialize reopens the file even if closing
    ''' below fails.
    ''' </summary>
    Private Sub ICyleZa_Terminate() Implements ICyleZa.Terminate
        mbInitialized = False

        ' Only logs; the lock flag is left as it is, and the owning call's Finally block still
        ' clears it.
        If mbSymDataLock Then Log("LoadSave for RT data terminated while the database is locked!")
        ' The recordset is closed before its database, and both references are cleared so the
        ' Nothing checks here and in Refresh work on a later call.
        If mrsSymData IsNot Nothing Then
            mrsSymData.Close()
            mrsSymData = Nothing
        End If
        If mdbSymData IsNot Nothing Then
            mdbSymData.Close()
            mdbSymData = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Closes and reopens the table recordset and sets PrimaryKey again, so later Seeks use a fresh
    ''' recordset. It does nothing when no recordset is open, and only logs when the lock is held.
    ''' </summary>
    Private Sub ICyleZa_Refresh(ByVal nSymbolType As enuSymbolType) Implements ICyleZa.Refresh
        If mbSymDataLock Then
            Log("LoadSave Refresh for RT data called while the database is locked! Refresh not performed.")
        Else
            ' Taking the lock keeps LoadData, SaveData and DeleteAllData from running while the
            ' recordset is being replaced; Finally releases it even if reopening throws.
            mbSymDataLock = True
            Try
                If mrsSymData IsNot Nothing Then
                    mrsSymData.Close()
                    mrsSymData = mdbSymData.OpenRecordset("SymbolData", dao.RecordsetTypeEnum.dbOpenTable)
                    mrsSymData.Index = "PrimaryKey"
                End If
            Finally
                mbSymDataLock = False
            End Try
        End If
    End Sub

    Private Sub Class_Terminate_Renamed()
        ICyleZa_Terminate()
    End Sub

    ''' <summary>
    ''' Reports this source under the NATIVEDATASOURCE vendor name.
    ''' </summary>
    Public ReadOnly Property ICyleZa_VendorName() As String Implements ICyleZa.VendorName
        Get
            ICyleZa_VendorName = NATIVEDATASOURCE
        End Get
    End Property

    Public Function GetOtherFormat(ByVal sFormatName As String) As ICyleZa Implements ICyleZa.GetOtherFormat
        Return Nothing
    End Function

    Private ReadOnly Property ICyleZa_ReadOnly() As Boolean Implements ICyleZa.ReadOnly
        Get
            Return False
        End Get
    End Property

    Private ReadOnly Property ICyleZa_DirectoryBased() As Boolean Implements ICyleZa.DirectoryBased
        Get
            Return False
        End Get
    End Property

    Private ReadOnly Property ICyleZa_IsInstalled(ByVal nSymbolType As enuSymbolType, ByVal bFuzzyAnswer As Boolean) As Boolean Implements ICyleZa.IsInstalled
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Returns only the database file name held in msSymDataDBPath; every argument is ignored.
    ''' </summary>
    Private ReadOnly Property ICyleZa_FullPath(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sPath As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String Implements ICyleZa.FullPath
        Get
            Return msSymDataDBPath
        End Get
    End Property

    Public Property SymDataDBPath() As String
        Get
            SymDataDBPath = msSymDataDBPath
        End Get
        Set(ByVal Value As String)
            ' Removes every occurrence of AppPath from the value, matched without regard to case,
            ' before storing it.
            msSymDataDBPath = Replace(Value, AppPath, "",,, vbTextCompare)
        End Set
    End Property

    Private Function ICyleZa_ValidPath(ByVal sPath As String) As Boolean Implements ICyleZa.ValidPath
        Dim bRetVal As Boolean
        bRetVal = False
        Return bRetVal
    End Function

    Private Sub ICyleZa_GetCountries(ByRef nNumCountries As Short, ByRef asCountries() As String) Implements ICyleZa.GetCountries
        nNumCountries = 0
    End Sub

    Private Sub ICyleZa_GetLists(ByVal nType As enuSymbolType, ByRef lNumLists As Integer, ByRef asLists() As String) Implements ICyleZa.GetLists
        lNumLists = 0
    End Sub

    Private Sub ICyleZa_GetSymbols(ByVal sList As String, ByRef lNumSymbols As Integer, ByRef nNumFields As Short, ByRef asCaption() As String, ByRef anType() As enuFieldType, ByRef avInfo(,) As Object) Implements ICyleZa.GetSymbols
        lNumSymbols = 0
        nNumFields = 0
    End Sub

    Private Function ICyleZa_GetSymbolInfo(ByVal sPath As String, ByVal sSymbol As String, ByRef tSymbolInfo As TypeSymbolInfo) As Boolean Implements ICyleZa.GetSymbolInfo

    End Function
    ''' <summary>
    ''' Symbols are stored under the caller's own symbol, so no translation takes place.
    ''' </summary>
    Private Function ICyleZa_VendorSymbol(ByVal sOTSymbol As String,
                                              ByVal sCountry As String,
                                              ByVal sOTExchange As String,
                                              ByVal nSymbolType As enuSymbolType) As String Implements ICyleZa.VendorSymbol
        Return sOTSymbol
    End Function

    ''' <summary>
    ''' Finds the record for the six key fields and unpacks its blob into the ByRef arrays,
    ''' returning the bar count. It returns 0 when the lock is held, no record matches, the blob is
    ''' missing or an error is caught. When the stored TimeZone differs from the system zone, the
    ''' dates are converted and the series is saved again.
    ''' </summary>
    Private Function ICyleZa_LoadData(ByVal sSymbol As String,
                                          ByVal sCountry As String,
                                          ByVal sExchange As String,
                                          ByVal nSymbolType As enuSymbolType,
                                          ByVal sPath As String,
                                          ByVal nProfileMode As enuProfileMode,
                                          ByVal lMaxNumRec As Integer,
                                          ByVal dMarketDate As Date,
                                          ByVal nPeriodicity As enuPeriodicity,
                                          ByVal nCompression As Short,
                                          ByRef adDate() As Date,
                                          ByRef afOpen() As Single,
                                          ByRef afHigh() As Single,
                                          ByRef afLow() As Single,
                                          ByRef afClose() As Single,
                                          ByRef afVolume() As Single,
                                          ByRef afOpenInt() As Single,
                                          ByRef dLastUpdated As Date,
                                          ByRef dStartDateRequested As Date) As Integer Implements ICyleZa.LoadData

        Dim nNumRec As Integer
        Dim oDatablock As Object
        Dim bExists As Boolean

        If mbSymDataLock Then
            Log("LoadSave LoadData for RT data called while the database is locked! LoadData not performed.")
            Return 0
        Else

            ' Exit Function inside the Try still runs the Finally block, so the lock is always
            ' released on the early-exit paths below.
            mbSymDataLock = True
            Try

                Call Initialize(nProfileMode)
                With mrsSymData
                    ' The Seek arguments follow the field order of the PrimaryKey index: symbol,
                    ' country, exchange, symbol type, periodicity and compression.
                    .Index = "PrimaryKey"

                    'Find the record that matches the data we're looking for
                    .Seek("=",
                          sSymbol,
                          sCountry,
                          sExchange,
                          nSymbolType,
                          nPeriodicity,
                          nCompression)
                    ' Exit the function if we didn't find a record.

                    If .NoMatch Then Exit Function

                    ' Marks that a record was found, so the Catch block below deletes that record
                    ' only for the two listed error numbers.
                    bExists = True
                    ' Get the data from the datablock.
                    oDatablock = .Fields("DataBlock").Value
                    ' A field that is Nothing or DBNull means an empty series; the function
                    ' returns the default 0.
                    If IsNothing(oDatablock) Then Exit Function
                    If TypeOf oDatablock Is DBNull Then Exit Function

                    ' The wrapper empties the caller's arrays before unpacking, so after this call
                    ' they hold only the stored bars.
                    nNumRec = ConvertBlobToArrayWrapper(oDatablock, adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt)

                    If nNumRec > 0 Then
                        ' Missing dates fall back to a fixed sentinel date, the same one the
                        ' version 5 and 6 upgrades write into existing rows.
                        dStartDateRequested = ScreenForNull(.Fields("StartDateRequested").Value, #1/1/1900#)
                        dLastUpdated = ScreenForNull(.Fields("LastUpdated").Value, #1/1/1900#)

                        ' A TimeZone of 0 means no zone was recorded and no conversion is made; a
                        ' non-zero zone that differs from the system zone triggers conversion of
                        ' every date.
                        If CInt(.Fields("TimeZone").Value) <> 0 And CInt(.Fields("TimeZone").Value) <> goTZMgr.SystemTimeZone Then
                            For nRecIndex As Integer = 0 To nNumRec - 1
                                adDate(nRecIndex) = goTZMgr.ConvertDate(adDate(nRecIndex), .Fields("TimeZone").Value, enuNSTimeZone.EST, True)
                            Next

                            ' SaveData refuses to run while the lock is set, so the lock is
                            ' released first to let the converted series be written back in place.
                            mbSymDataLock = False
                            ' The arrays are saved with nNumRec as both the count and the bar
                            ' limit. SaveData stamps the record with the system time zone, so the
                            ' next LoadData of this record skips the conversion while that zone
                            ' stays the same.
                            ICyleZa_SaveData(sSymbol, sCountry, sExchange, nSymbolType, sSymbol, sPath, nProfileMode, nPeriodicity, nCompression, False, nNumRec, adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt, nNumRec, dStartDateRequested)

                        End If
                    End If
                End With

                Return nNumRec

            Catch ex As Exception
                ' For these two error numbers on a record that was found, the error is logged and
                ' the current record is deleted, so a later SaveData creates it afresh. Other
                ' errors are only logged.
                If bExists And (Err.Number = 3197 Or Err.Number = 3343) Then
                    Log("ICyleZa_LoadData error for " & sSymbol & "," & sCountry & "," & sExchange & "," & CStr(nSymbolType) & ", PC=" & CStr(nPeriodicity) & "/" & CStr(nCompression) & ". Err=" & Err.Number & ", " & Err.Description)
                    Err.Clear()
                    mrsSymData.Delete()
                Else
                    LogError(ex, Err.Number, ex.Message, False)
                End If
            Finally
                mbSymDataLock = False
            End Try
        End If
    End Function

    ''' <summary>
    ''' Builds one DELETE over SymbolData in which each argument either narrows the match or, at its
    ''' wildcard value, is left out. Wildcards are "*" for country, exchange and symbol, -1 for
    ''' symbol type, -100 for periodicity and zero or less for compression.
    ''' </summary>
    Private Sub ICyleZa_DeleteSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sPath As String, ByVal nProfileMode As enuProfileMode, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bRefresh As Boolean) Implements ICyleZa.DeleteSymbol

        Dim sSQL As String
        Dim sWhere As String

        sWhere = ""
        ' Unlike LoadData and SaveData, this method does not take mbSymDataLock; Refresh below
        ' takes it only when bRefresh is set.
        Call Initialize(nProfileMode)

        ' Every condition ends in " AND ", five characters, which are cut off below. For example,
        ' symbol "ABC" with all other arguments as wildcards gives DELETE FROM SymbolData WHERE
        ' [Symbol]='ABC'. With every argument a wildcard, no WHERE clause is added and all rows
        ' are deleted.
        sSQL = "DELETE FROM SymbolData"
        'build the where clause according to what is passed in
        If sCountry <> "*" Then sWhere &= "[Country]='" & SQLFixup(sCountry) & "' AND "
        ' String values pass through SQLFixup before being placed between single quotes; numeric
        ' values are written with CStr.
        If sExchange <> "*" Then sWhere &= "[Exchange]='" & SQLFixup(sExchange) & "' AND "
        If nSymbolType <> -1 Then sWhere &= "[SymbolType]=" & CStr(nSymbolType) & " AND "
        If sSymbol <> "*" Then sWhere &= "[Symbol]='" & SQLFixup(sSymbol) & "' AND "
        If nPeriodicity <> -100 Then sWhere &= "[Periodicity]=" & CStr(nPeriodicity) & " AND "
        If nCompression > 0 Then sWhere &= "[Compression]=" & CStr(nCompression) & " AND "
        ' if we built a where clause chop off the last 5 chars and attach it to the sSQL
        If sWhere.Length <> 0 Then sSQL &= " WHERE " & sWhere.Substring(0, sWhere.Length - 5)

        ' Rows are deleted with SQL on the database rather than through mrsSymData, which is why
        ' the recordset may be reopened next.
        mdbSymData.Execute(sSQL)
        If bRefresh Then ICyleZa_Refresh(nSymbolType)
    End Sub

    ''' <summary>
    ''' Deletes every row under the lock, then reopens the table recordset and its PrimaryKey index
    ''' so that later Seeks use a fresh recordset.
    ''' </summary>
    Private Sub ICyleZa_DeleteAllData(ByVal nProfileMode As enuProfileMode) Implements ICyleZa.DeleteAllData
        Dim sSQL As String

        If mbSymDataLock Then
            Log("LoadSave DeleteAllData for RT data called while the database is locked! DeleteAllData not performed.")
        Else
            mbSymDataLock = True
            Try
                Call Initialize(nProfileMode)
                sSQL = "DELETE FROM [SymbolData]"
                mdbSymData.Execute(sSQL)
                mrsSymData.Close()
                mrsSymData = mdbSymData.OpenRecordset("SymbolData", dao.RecordsetTypeEnum.dbOpenTable)
                mrsSymData.Index = "PrimaryKey"
            Finally
                mbSymDataLock = False
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Merges the incoming bars with any stored series for the key, keeps at most nBarsToSave of
    ''' the most recent ones and writes them back as a blob with start, end, update and request
    ''' dates. It returns the bar count kept, or 0 when locked, when an existing record is cleared,
    ''' or on a caught error. bAppend and sName are not read; merge mode is decided by
    ''' ProcessDataArrays from the dates alone.
    ''' </summary>
    Function ICyleZa_SaveData(ByVal sSymbol As String,
                                  ByVal sCountry As String,
                                  ByVal sExchange As String,
                                  ByVal nSymbolType As enuSymbolType,
                                  ByVal sName As String,
                                  ByVal sPath As String,
                                  ByVal nProfileMode As enuProfileMode,
                                  ByVal nPeriodicity As enuPeriodicity,
                                  ByVal nCompression As Short,
                                  ByVal bAppend As Boolean,
                                  ByVal lNumRec As Integer,
                                  ByRef adDate() As Date,
                                  ByRef afOpen() As Single,
                                  ByRef afHigh() As Single,
                                  ByRef afLow() As Single,
                                  ByRef afClose() As Single,
                                  ByRef afVolume() As Single,
                                  ByRef afOpenInt() As Single,
                                  ByVal nBarsToSave As Integer,
                                  ByVal dStartDateRequested As Date) As Integer Implements ICyleZa.SaveData

        Dim oDatablock As Object
        Dim nNumRec As Integer
        Dim dStartDate, dEndDate As Date
        Dim bExists As Boolean
        Dim adTempDate() As Date
        Dim afTempHigh() As Single
        Dim afTempLow() As Single
        Dim afTempOpen() As Single
        Dim afTempClose() As Single
        Dim afTempVolume() As Single
        Dim afTempOpenInt() As Single
        Dim sAlert As String

        ' LoadData releases the lock itself before calling here for its time zone re-save, so this
        ' refusal applies to nested or overlapping calls.
        If mbSymDataLock Then
            Log("LoadSave SaveData for RT data called while the database is locked: " _
                        & sSymbol & "," & sCountry & "," & sExchange & "," & CStr(nSymbolType) & ", PC=" & CStr(nPeriodicity) & "/" & CStr(nCompression))

            Return 0
        Else
            mbSymDataLock = True
            Try

                Call Initialize(nProfileMode)
                oDatablock = Nothing
                With mrsSymData
                    mrsSymData.Index = "PrimaryKey"
                    ' Same six-field PrimaryKey Seek as LoadData; its result decides between
                    ' adding a new record and editing the existing one.
                    .Seek("=", sSymbol, sCountry, sExchange,
                          nSymbolType, nPeriodicity, nCompression)


                    ' For a new record the key fields are filled in and bExists ends False, so no
                    ' stored blob is read and the incoming arrays are used unchanged.
                    If .NoMatch Then
                        'Since there was no existing record, create a new one
                        mrsSymData.AddNew()
                        bExists = True
                        .Fields("Symbol").Value = sSymbol
                        .Fields("Country").Value = sCountry
                        .Fields("Exchange").Value = sExchange
                        .Fields("SymbolType").Value = nSymbolType
                        .Fields("Periodicity").Value = nPeriodicity
                        .Fields("Compression").Value = nCompression
                        'Set this flag for error checking and reporting later on.
                        bExists = False
                    Else

                        ' For an existing record with no incoming bars, the stored blob is cleared
                        ' and committed, and the method returns 0 at once.
                        .Edit()
                        ' if there are no bars in the arrays then just re-save what comes in. Otherwise we need to
                        ' combine with the existing data array.
                        If lNumRec <= 0 Then
                            .Fields("DataBlock").Value = Nothing
                            .Update(dao.UpdateCriteriaEnum.dbCriteriaUpdate)
                            Return 0
                        End If

                        bExists = True

                    End If

                    ' In CLSDalriza test mode, 500 generated bars stand in for the stored data so
                    ' that the merge and trim paths can be exercised.
                    If gbTestCLSDalriza Then
                        nNumRec = GenerateExistingData(adTempDate,
                                                       afTempOpen,
                                                       afTempHigh,
                                                       afTempLow,
                                                       afTempClose,
                                                       afTempVolume,
                                                       afTempOpenInt)
                    ElseIf bExists Then
                        nNumRec = ConvertBlobToArrayWrapper(.Fields("DataBlock").Value,
                                                            adTempDate,
                                                            afTempOpen,
                                                            afTempHigh,
                                                            afTempLow,
                                                            afTempClose,
                                                            afTempVolume,
                                                            afTempOpenInt)
                    Else
                        nNumRec = 0
                    End If

                    ' Merging is only needed when stored bars exist; otherwise the temporary
                    ' arrays simply point at the caller's arrays.
                    If nNumRec > 0 Then
                        nNumRec = ProcessDataArrays(nBarsToSave,
                                                    adTempDate,
                                                    afTempOpen,
                                                    afTempHigh,
                                                    afTempLow,
                                                    afTempClose,
                                                    afTempVolume,
                                                    afTempOpenInt,
                                                    nNumRec,
                                                    adDate,
                                                    afOpen,
                                                    afHigh,
                                                    afLow,
                                                    afClose,
                                                    afVolume,
                                                    afOpenInt,
                                                    lNumRec)
                    Else
                        ' Arrays are reference types, so these assignments share the caller's
                        ' arrays instead of copying them. Later in-place steps such as the
                        ' Array.Copy calls in CutArrays therefore also change the caller's
                        ' contents.
                        adTempDate = adDate
                        afTempHigh = afHigh
                        afTempLow = afLow
                        afTempOpen = afOpen
                        afTempClose = afClose
                        afTempVolume = afVolume
                        afTempOpenInt = afOpenInt
                        nNumRec = lNumRec
                    End If

                    ' The record is stamped with the current system zone; LoadData compares
                    ' against this value to decide whether to convert dates.
                    .Fields("TimeZone").Value = goTZMgr.SystemTimeZone

                    ' Only the newest nBarsToSave bars are kept. For example, 7 merged bars with a
                    ' limit of 5 keep bars 2 through 6.
                    If nNumRec > nBarsToSave Then
                        CutArrays(nBarsToSave,
                                  adTempDate,
                                  afTempOpen,
                                  afTempHigh,
                                  afTempLow,
                                  afTempClose,
                                  afTempVolume,
                                  afTempOpenInt,
                                  nNumRec)
                        nNumRec = nBarsToSave
                    End If

                    ' the ability to convert an array to a blob will return the number of records converted
                    ' and store the arrays in a blob to be saved below
                    lNumRec = ConvertArrayToBlobWrapper(oDatablock,
                                                        nNumRec,
                                                        adTempDate,
                                                        afTempOpen,
                                                        afTempHigh,
                                                        afTempLow,
                                                        afTempClose,
                                                        afTempVolume,
                                                        afTempOpenInt)
                    ' lNumRec now holds the count the blob conversion reports, which can be
                    ' smaller than nNumRec if it dropped records. A count of zero or less stores
                    ' no blob, and both start and end dates become the current time.
                    If lNumRec <= 0 Then
                        oDatablock = Nothing
                        dStartDate = Now
                        dEndDate = Now
                    Else
                        ' Start and end dates come from the first and last converted bars, so they
                        ' rely on the arrays being in ascending date order.
                        dStartDate = adTempDate(0)
                        dEndDate = adTempDate(lNumRec - 1)
                        ' With more than two bars, test mode checks every adjacent pair and
                        ' throws, listing each out-of-order pair. Normal mode checks only the last
                        ' two dates and just logs an alert.
                        If lNumRec > 2 Then

                            If gbTestCLSDalriza Then
                                If Not CheckData(adTempDate,
                                             afTempOpen,
                                             afTempHigh,
                                             afTempLow,
                                             afTempClose,
                                             afTempVolume,
                                             afTempOpenInt,
                                             nNumRec,
                                             sAlert) Then Throw New ApplicationException(String.Format("{0};{1};{2};{3} - Data errors: {4}", sSymbol, sExchange, nPeriodicity, nCompression, sAlert))

                            Else
                                If adTempDate(lNumRec - 2) > adTempDate(lNumRec - 1) Then
                                    sAlert = String.Format("{0};{1};{2};{3} - Data arrays not in asscending order: {4}->{5}",
                                                           sSymbol,
                                                           sExchange,
                                                           nPeriodicity,
                                                           nCompression,
                                                           adTempDate(lNumRec - 2),
                                                           adTempDate(lNumRec - 1))
                                    Log(sAlert)
                                End If
                            End If
                        End If
                    End If
                    .Fields("StartDate").Value = dStartDate
                    .Fields("EndDate").Value = dEndDate

                    'a blob of 500,000 bytes can save about 30,000 bars
                    If Not oDatablock Is Nothing Then
                        ' When an existing record's new blob is larger than 500,000 bytes, the old
                        ' blob is first cleared and committed, and the record is reopened for
                        ' editing before the new blob is written.
                        If bExists AndAlso CType(oDatablock, Byte()).Length > 500000 Then
                            .Fields("DataBlock").Value = Nothing
                            .Update()
                            .Edit()
                        End If
                    End If

                    ' Nothing is written here when the conversion produced no records, which
                    ' leaves the stored series empty.
                    .Fields("DataBlock").Value = oDatablock
                    .Fields("LastUpdated").Value = Now
                    .Fields("StartDateRequested").Value = dStartDateRequested

                    ' Writes the added or edited record. A new record's key fields take part in
                    ' the primary key, so a duplicate key would raise an error and be caught
                    ' below.
                    .Update(dao.UpdateCriteriaEnum.dbCriteriaUpdate)

                End With

                Return nNumRec

            Catch ex As Exception
                ' Same recovery as LoadData: for the two listed error numbers on an existing
                ' record, the error is logged and the record is deleted; any other error is logged
                ' and 0 is returned.
                If bExists And (Err.Number = 3197 Or Err.Number = 3343) Then
                    Log("CLSDalriza.SaveData error for " & sSymbol & "," & sCountry & "," & sExchange & "," & CStr(nSymbolType) & ", PC=" & CStr(nPeriodicity) & "/" & CStr(nCompression) & ". Err=" & Err.Number & ", " & Err.Description)
                    Err.Clear()
                    mrsSymData.Delete()
                Else
                    LogError(ex, Err.Number, ex.Message, False)
                End If
            Finally
                mbSymDataLock = False
            End Try
        End If
    End Function

    ''' <summary>
    ''' Returns 0 and leaves the arrays untouched when the blob is Nothing. Otherwise it empties all
    ''' seven arrays to zero length and returns the count ConvertBlobToArray unpacks into them.
    ''' </summary>
    Private Function ConvertBlobToArrayWrapper(ByRef oBlob As Object,
                                               ByRef adDate() As Date,
                                               ByRef afOpen() As Single,
                                               ByRef afHigh() As Single,
                                               ByRef afLow() As Single,
                                               ByRef afClose() As Single,
                                               ByRef afVolume() As Single,
                                               ByRef afOpenInt() As Single) As Integer
        If IsNothing(oBlob) Then
            Return 0
        Else
            ' ReDim to -1 creates empty arrays, so no bars from an earlier series can remain in
            ' the caller's arrays.
            ReDim adDate(-1)
            ReDim afHigh(-1)
            ReDim afLow(-1)
            ReDim afOpen(-1)
            ReDim afClose(-1)
            ReDim afVolume(-1)
            ReDim afOpenInt(-1)
            Return ConvertBlobToArray(oBlob,
                                      adDate,
                                      afOpen,
                                      afHigh,
                                      afLow,
                                      afClose,
                                      afVolume,
                                      afOpenInt)
        End If
    End Function

    ''' <summary>
    ''' Passes the typed arrays to ConvertArrayToBlob as Object variables, then assigns whatever
    ''' that call leaves in them back to the ByRef arrays. It returns the number of records packed
    ''' into oBlob.
    ''' </summary>
    Private Function ConvertArrayToBlobWrapper(ByRef oBlob As Object,
                                               ByVal lNumRec As Integer,
                                               ByRef adDate() As Date,
                                               ByRef afOpen() As Single,
                                               ByRef afHigh() As Single,
                                               ByRef afLow() As Single,
                                               ByRef afClose() As Single,
                                               ByRef afVolume() As Single,
                                               ByRef afOpenInt() As Single) As Integer
        ' Assigning the variable to a new Object because the function will modify the array.
        ' If an array of a type other than object is passed in when an Object array is expected, the
        ' calling array will be changed. The lNumRec will be changed if there were records with the
        ' same date as the last record and we choose to cut the file and resave, OR, there were records
        ' with larger dates then the last record. They would be taken out and the lNumRec will be less than
        ' the array size.

        Dim adNewDate As Object = New Object
        Dim afNewHigh As Object = New Object
        Dim afNewLow As Object = New Object
        Dim afNewOpen As Object = New Object
        Dim afNewClose As Object = New Object
        Dim afNewVolume As Object = New Object
        Dim afNewOpenInt As Object = New Object

        ' These assignments only copy references, so the Object locals start out pointing at the
        ' caller's arrays.
        adNewDate = adDate
        afNewHigh = afHigh
        afNewLow = afLow
        afNewOpen = afOpen
        afNewClose = afClose
        afNewVolume = afVolume
        afNewOpenInt = afOpenInt

        ConvertArrayToBlobWrapper = ConvertArrayToBlob(oBlob,
                                                       lNumRec,
                                                       adNewDate,
                                                       afNewOpen,
                                                       afNewHigh,
                                                       afNewLow,
                                                       afNewClose,
                                                       afNewVolume,
                                                       afNewOpenInt)

        ' Reassigning the ByRef parameters lets SaveData see any arrays ConvertArrayToBlob
        ' replaced, together with the count it returned.
        adDate = adNewDate
        afHigh = afNewHigh
        afLow = afNewLow
        afOpen = afNewOpen
        afClose = afNewClose
        afVolume = afNewVolume
        afOpenInt = afNewOpenInt

    End Function


    ''' <summary>
    ''' Decides how incoming bars fit into the stored ones, from where the first incoming date falls
    ''' in the stored dates. It either replaces the stored arrays with the incoming ones, or
    ''' overwrites the tail from a matching point, or appends after the last stored bar. The result
    ''' stays in the adExist arrays, and the merged count is returned.
    ''' </summary>
    Private Function ProcessDataArrays(ByVal nBarsToSave As Integer,
                                       ByRef adExistDate() As Date,
                                       ByRef afExistOpen() As Single,
                                       ByRef afExistHigh() As Single,
                                       ByRef afExistLow() As Single,
                                       ByRef afExistClose() As Single,
                                       ByRef afExistVolume() As Single,
                                       ByRef afExistOpenInt() As Single,
                                       ByVal nExistNumRec As Integer,
                                       ByRef adDate() As Date,
                                       ByRef afOpen() As Single,
                                       ByRef afHigh() As Single,
                                       ByRef afLow() As Single,
                                       ByRef afClose() As Single,
                                       ByRef afVolume() As Single,
                                       ByRef afOpenInt() As Single,
                                       ByVal nNumRec As Integer) As Integer
        ' Code to combine or replace existing data with new data. Will check to see if we repeated
        ' data from the existing data into the temp array (only append mode will want to do this). 
        ' If there are more records than needed by the chartsize, cut the oldest information off the end.

        Dim nRecordNumber As Integer

        ' SearchStartDate returns True when the first incoming date is inside the stored range.
        ' When it returns False it sets -1 if the date is after every stored date, or -9999 if it
        ' is before the first one.
        If SearchStartDate(adExistDate,
                           nExistNumRec,
                           adDate(0),
                           nRecordNumber) Then
            ' Both series start on the same date. When both also hold exactly nBarsToSave bars
            ' with the same last date, the incoming arrays are taken whole instead of merged bar
            ' by bar.
            If nRecordNumber = 0 And adExistDate(0) = adDate(0) Then
                ' if the date arrays are the same size and last dates match then just save the incoming arrays
                If nExistNumRec = nBarsToSave And
                    nNumRec = nBarsToSave _
                    AndAlso adExistDate(nBarsToSave - 1) = adDate(nBarsToSave - 1) Then
                    adExistDate = adDate
                    afExistHigh = afHigh
                    afExistLow = afLow
                    afExistOpen = afOpen
                    afExistClose = afClose
                    afExistVolume = afVolume
                    afExistOpenInt = afOpenInt
                    Return nNumRec
                Else
                    ' Overwrites the stored bars from the matching position onward with the
                    ' incoming ones; here that position is 0, so the result is the incoming
                    ' series.
                    Return CombineData(False,
                                       adExistDate,
                                       afExistOpen,
                                       afExistHigh,
                                       afExistLow,
                                       afExistClose,
                                       afExistVolume,
                                       afExistOpenInt,
                                       nExistNumRec,
                                       adDate,
                                       afOpen,
                                       afHigh,
                                       afLow,
                                       afClose,
                                       afVolume,
                                       afOpenInt,
                                       nNumRec,
                                       nRecordNumber)
                End If
            Else
                ' The incoming start date is inside the stored range, so stored bars before
                ' nRecordNumber are kept and everything from there on comes from the incoming
                ' arrays.
                Return CombineData(False,
                                       adExistDate,
                                       afExistOpen,
                                       afExistHigh,
                                       afExistLow,
                                       afExistClose,
                                       afExistVolume,
                                       afExistOpenInt,
                                       nExistNumRec,
                                       adDate,
                                       afOpen,
                                       afHigh,
                                       afLow,
                                       afClose,
                                       afVolume,
                                       afOpenInt,
                                       nNumRec,
                                       nRecordNumber)
            End If
        Else
            ' -1 means every incoming bar is later than the stored ones, so CombineData appends
            ' them after the last stored bar.
            If nRecordNumber = -1 Then
                Return CombineData(True,
                                   adExistDate,
                                   afExistOpen,
                                   afExistHigh,
                                   afExistLow,
                                   afExistClose,
                                   afExistVolume,
                                   afExistOpenInt,
                                   nExistNumRec,
                                   adDate,
                                   afOpen,
                                   afHigh,
                                   afLow,
                                   afClose,
                                   afVolume,
                                   afOpenInt,
                                   nNumRec,
                                   nRecordNumber)
            Else
                ' -9999 means the incoming series starts before the stored one, so the incoming
                ' arrays replace the stored ones completely.
                If nRecordNumber = -9999 Then
                    adExistDate = adDate
                    afExistHigh = afHigh
                    afExistLow = afLow
                    afExistOpen = afOpen
                    afExistClose = afClose
                    afExistVolume = afVolume
                    afExistOpenInt = afOpenInt
                    Return nNumRec
                Else
                    Return 0
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Sets nRecordNumber to the position where incoming data should begin, and returns whether
    ''' that position is inside the stored range. The dates must be in ascending order for the
    ''' binary search. The search covers the whole array, with nLength used only to test the result.
    ''' </summary>
    Private Function SearchStartDate(ByRef adDate() As Date, ByVal nLength As Integer, ByVal dStartDate As Date, ByRef nRecordNumber As Integer) As Boolean
        ' Search to find the spot in the blob where we will start the new data from.
        ' Do not check the lenght for the search. the BinarySearch function could return a -1 which 
        ' indicates to start the combine at the first spot in the array.

        Dim nIndex As Integer

        'first check to see if our start date is greater than the first date in the array.
        'If so, then return -9999, to indicate to the calling function to switch the arrays
        If adDate(0) > dStartDate Then
            ' A start before the first stored date is reported as -9999 without searching.
            SearchStartDate = False
            nRecordNumber = -9999
            Exit Function
        End If

        'now do the search
        nIndex = Array.BinarySearch(adDate, dStartDate)

        ' Array.BinarySearch returns the index of a matching date, or the bitwise complement of
        ' the index of the first larger date. With stored dates D0..D4 and nLength 5: a start
        ' equal to D2 gives 2 (True); a start between D2 and D3 gives Not 3 = -4, which is turned
        ' back into 3 (True); a start after D4 gives Not 5, and 5 is not below 5, so the result is
        ' False with -1.
        If nIndex >= 0 Then
            'found it but be careful, there could be TWO days with the same date.
            SearchStartDate = True
            ' With duplicate dates the binary search may return any of the equal entries, not
            ' necessarily the first one.
            nRecordNumber = nIndex
        ElseIf (Not nIndex) < nLength Then
            'inside the stored range-nRecordNumber will be the first stored date greater than the start date
            SearchStartDate = True
            'return the one's complement of nRecordNumber
            nRecordNumber = Not nIndex
        Else
            SearchStartDate = False
            nRecordNumber = -1
        End If
    End Function

    ''' <summary>
    ''' Copies the new bars into the old arrays, starting at nRecordNumber, or after the last old
    ''' bar when appending. It grows the old arrays to hold them and returns the resulting length.
    ''' </summary>
    Private Function CombineData(ByVal bAppend As Boolean, ByRef adOldDate() As Date, ByRef afOldOpen() As Single, ByRef afOldHigh() As Single, ByRef afOldLow() As Single, ByRef afOldClose() As Single, ByRef afOldVolume() As Single, ByRef afOldOpenInt() As Single, ByVal nOldNumRec As Integer, ByRef adNewDate() As Date, ByRef afNewOpen() As Single, ByRef afNewHigh() As Single, ByRef afNewLow() As Single, ByRef afNewClose() As Single, ByRef afNewVolume() As Single, ByRef afNewOpenInt() As Single, ByVal nNewNumRec As Integer, ByVal nRecordNumber As Integer) As Integer
        '-----------------------------------------------------------------------------------------
        'Purpose: Combines an existing DataBlock with incoming DataBlock.
        'Renamed CombineBlobs and changed order of parameters to be in line with functions in other 
        'Data Load modules
        '-----------------------------------------------------------------------------------------   
        Dim nNewLoopIndex As Integer
        ' nNewLoopIndex is not assigned before the loop, so it starts at 0 and reads the new
        ' arrays from their first bar.
        Dim nOldLoopIndex As Integer
        Dim nNewArraySize As Integer

        'If repeated data is passed in for the existing last date, then subtract out just the first point
        'and adding in the second point's length. If we passed more information than was in the existing blob
        'then nRecordNumber will be 1 more than the length, so add that to the length of the new array. BUT,
        'if we are appending, just put the number of records at the end of the old data as the beginning of 
        'where to start filling in the new. This is just a safety because nRecordNumber shouldn't return as -1
        'when it's on an append operation.

        If nRecordNumber >= 0 Then
            ' Old bars before nRecordNumber are kept. For example, 5 old bars, nRecordNumber 3 and
            ' 4 new bars give 3 + 4 = 7, with positions 3 through 6 taken from new bars 0 through
            ' 3.
            nNewArraySize = nRecordNumber + nNewNumRec
        Else
            ' A negative nRecordNumber (the -1 append case) keeps every old bar. For example, 5
            ' old bars and 4 new bars give 9, with positions 5 through 8 filled from the new
            ' arrays.
            nNewArraySize = nOldNumRec + nNewNumRec
        End If
        ' When appending, writing starts right after the old data no matter what nRecordNumber is.
        If bAppend Then
            nOldLoopIndex = nOldNumRec
        Else
            nOldLoopIndex = nRecordNumber
        End If

        'Size up the array
        ReDim Preserve adOldDate(nNewArraySize - 1)
        ' ReDim Preserve keeps the old values up to the new size and drops any entries beyond it,
        ' so old bars past the overwrite point are removed.
        ReDim Preserve afOldOpen(nNewArraySize - 1)
        ReDim Preserve afOldHigh(nNewArraySize - 1)
        ReDim Preserve afOldLow(nNewArraySize - 1)
        ReDim Preserve afOldClose(nNewArraySize - 1)
        ReDim Preserve afOldVolume(nNewArraySize - 1)
        ReDim Preserve afOldOpenInt(nNewArraySize - 1)

        ' The loop variable continues from the start position set above and runs to the last slot,
        ' taking one new bar for each position.
        For nOldLoopIndex = nOldLoopIndex To nNewArraySize - 1
            adOldDate(nOldLoopIndex) = adNewDate(nNewLoopIndex)
            afOldOpen(nOldLoopIndex) = afNewOpen(nNewLoopIndex)
            afOldHigh(nOldLoopIndex) = afNewHigh(nNewLoopIndex)
            afOldLow(nOldLoopIndex) = afNewLow(nNewLoopIndex)
            afOldClose(nOldLoopIndex) = afNewClose(nNewLoopIndex)
            afOldVolume(nOldLoopIndex) = afNewVolume(nNewLoopIndex)
            afOldOpenInt(nOldLoopIndex) = afNewOpenInt(nNewLoopIndex)
            nNewLoopIndex += 1
        Next
        Return nNewArraySize
    End Function

    ''' <summary>
    ''' Keeps the last nBarsToSave of nNumRec bars by moving them to the front and shrinking every
    ''' array to that length. The caller has to ensure nNumRec is larger than nBarsToSave.
    ''' </summary>
    Private Sub CutArrays(ByVal nBarsToSave As Integer, ByRef adDate() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single, ByVal nNumRec As Integer)
        ' Take off the least recent records until we match the nBarsToSave in the chartsize
        ' if there are more than we can save.

        Array.Copy(adDate, nNumRec - nBarsToSave, adDate, 0, nBarsToSave)
        ' Array.Copy handles a source and destination that overlap in the same array as though it
        ' copied through a temporary buffer, so the shifted bars are not overwritten before they
        ' are read.
        Array.Copy(afOpen, nNumRec - nBarsToSave, afOpen, 0, nBarsToSave)
        Array.Copy(afHigh, nNumRec - nBarsToSave, afHigh, 0, nBarsToSave)
        Array.Copy(afLow, nNumRec - nBarsToSave, afLow, 0, nBarsToSave)
        Array.Copy(afClose, nNumRec - nBarsToSave, afClose, 0, nBarsToSave)
        Array.Copy(afVolume, nNumRec - nBarsToSave, afVolume, 0, nBarsToSave)
        Array.Copy(afOpenInt, nNumRec - nBarsToSave, afOpenInt, 0, nBarsToSave)
        ' After the shift, the front holds the newest bars, and ReDim Preserve drops the now-stale
        ' tail.
        ReDim Preserve adDate(nBarsToSave - 1)
        ReDim Preserve afOpen(nBarsToSave - 1)
        ReDim Preserve afHigh(nBarsToSave - 1)
        ReDim Preserve afLow(nBarsToSave - 1)
        ReDim Preserve afClose(nBarsToSave - 1)
        ReDim Preserve afVolume(nBarsToSave - 1)
        ReDim Preserve afOpenInt(nBarsToSave - 1)
    End Sub

    ''' <summary>
    ''' Builds the 500-bar series that test mode uses in place of stored data. Every price, volume
    ''' and open interest field equals its index, the dates are one day apart from a fixed tick
    ''' value, and it returns the array length, 500.
    ''' </summary>
    Private Function GenerateExistingData(ByRef adExistDate() As Date, ByRef afExistOpen() As Single,
                                          ByRef afExistHigh() As Single, ByRef afExistLow() As Single,
                                          ByRef afExistClose() As Single, ByRef afExistVolume() As Single,
                                          ByRef afExistOpenInt() As Single) As Integer

        ReDim afExistOpen(499)
        ReDim afExistHigh(499)
        ReDim afExistLow(499)
        ReDim afExistClose(499)
        ReDim afExistVolume(499)
        ReDim afExistOpenInt(499)
        ReDim adExistDate(499)

        For i As Integer = 0 To 499
            afExistOpen(i) = i
            afExistHigh(i) = i
            afExistLow(i) = i
            afExistClose(i) = i
            afExistVolume(i) = i
            afExistOpenInt(i) = i
        Next
        ' The first date comes from a fixed tick count; each later bar adds one day to the one
        ' before it, so the dates are strictly ascending.
        adExistDate(0) = New Date(632401344000000000)
        For i As Integer = 1 To 499
            adExistDate(i) = adExistDate(i - 1).AddDays(1)
        Next
        Return adExistDate.GetLength(0)
    End Function

    ''' <summary>
    ''' Checks that the first nNumRec dates never decrease, and returns True when they do not. Each
    ''' decrease is added to sErrors as "earlier-&gt;later," for the error message SaveData throws
    ''' in test mode.
    ''' </summary>
    Private Function CheckData(ByRef adDate() As Date, ByRef afOpen() As Single,
                                        ByRef afHigh() As Single, ByRef afLow() As Single,
                                        ByRef afClose() As Single, ByRef afVolume() As Single,
                                        ByRef afOpenInt() As Single, ByVal nNumRec As Integer,
                                        ByRef sErrors As String) As Boolean

        sErrors = ""

        ' Each adjacent pair is compared. For example, dates D1, D3, D2 give one entry, "D3->D2,".
        ' Equal neighbouring dates pass.
        For i As Integer = 1 To nNumRec - 1

            If adDate(i - 1) > adDate(i) Then
                sErrors &= String.Format("{0}->{1},", adDate(i - 1), adDate(i))
            End If
        Next

        Return sErrors.Length = 0
    End Function


    '*****************************************************************************************************
    '
    '                   SCHEMA VERSION SECTION
    '
    '******************************************************************************************************
    Private Sub CheckVersion(sDatabasePath As String, sDatabaseName As String)


        ' Opens the database file over ADO with the Jet OLE DB provider and brings its schema to
        ' the current version before Initialize opens it with DAO. A missing file, or one without
        ' a Version table, is replaced by the replacement file from the same folder; the upgrade
        ' steps then run in order.
        Dim oDB As New ADODB.Connection
        Dim rsVersion As New ADODB.Recordset
        Dim sDBName As String = sDatabasePath & sDatabaseName
        Dim bMissingVersionTable As Boolean
        Dim sConnection As String =
            "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sDBName

        ' A client-side cursor is used on this connection for the static Version recordset opened
        ' below.
        oDB.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' check for the existence of the file. if no file then set flag to create it
        If Dir(sDBName) = "" Then
            ' A file that does not exist is handled the same way as an outdated one: the
            ' replacement file is copied in under the expected name.
            bMissingVersionTable = True
        Else
            oDB.Open(sConnection)
            bMissingVersionTable = Not TableExists(oDB, "Version")
        End If

        If bMissingVersionTable Then
            ' The connection must be closed before the file is copied over, and opened again
            ' afterwards.
            If oDB.State = ADODB.ObjectStateEnum.adStateOpen Then oDB.Close()
            Log(msSymDataDBPath & " is outdated. Attempting to replace with newer version.")
            ' An existing outdated file is first copied to the same name with "old" appended
            ' directly, with no separator, before the replacement is copied over it.
            If Dir(sDBName) <> "" Then
                FileCopy(sDBName, sDatabasePath & sDatabaseName & "old")
            End If
            FileCopy(sDatabasePath & SYMDATAMDBREPLACEMENT, sDBName)

            oDB.Open(sConnection)
        End If

        ' Only the first row of Version is read and updated; the pessimistic lock lets each step
        ' write its new number back at once.
        rsVersion.Open("SELECT * FROM Version", oDB, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockPessimistic)
        ' if we are trying to open a datafile version that is less than what is expected then convert it
        ' we can use a if then on versions because they are in the form "YYYY.MM.DD" for file comparisons
        If CStr(rsVersion.Fields("Number").Value) = VERSION_1 Then
            ' Each upgrade step rereads the number that the previous step wrote, so a version 1
            ' file goes through every step in a single call.
            ConvertDatabaseVersion1to2(oDB)
            rsVersion.Fields("Number").Value = VERSION_2
            rsVersion.Update()
        End If
        ' Version 2 files gain the TimeZone column that LoadData uses to decide on date
        ' conversion.
        If CStr(rsVersion.Fields("Number").Value) = VERSION_2 Then
            ConvertDatabaseVersion2to3(oDB)
            rsVersion.Fields("Number").Value = VERSION_3
            rsVersion.Update()
        End If
        ' Going from version 3 to 4 only empties the table; no schema change is made.
        If CStr(rsVersion.Fields("Number").Value) = VERSION_3 Then
            DeleteAllRecords(oDB)
            rsVersion.Fields("Number").Value = VERSION_4
            rsVersion.Update()
        End If
        ' Version 4 files gain the LastUpdated column.
        If CStr(rsVersion.Fields("Number").Value) = VERSION_4 Then
            ConvertDatabaseVersion4to5(oDB)
            rsVersion.Fields("Number").Value = VERSION_5
            rsVersion.Update()
        End If
        ' Version 5 files are emptied and gain the StartDateRequested column, then the final
        ' version string is written.
        If CStr(rsVersion.Fields("Number").Value) = VERSION_5 Then
            DeleteAllRecords(oDB)
            ConvertDatabaseVersion5to6(oDB)
            rsVersion.Fields("Number").Value = "2014.9.12"
            rsVersion.Update()
        End If

        ' Both ADO objects are closed before Initialize opens the same file through DAO.
        rsVersion.Close()
        oDB.Close()

    End Sub

    ''' <summary>
    ''' Removes every row whose periodicity differs from the end-of-day value.
    ''' </summary>
    Private Sub ConvertDatabaseVersion1to2(db As ADODB.Connection)
        Dim sSQL As String
        ' We no longer save anything but the EOD prices for dalriza, but want to 
        ' save those daily prices for daily, weekly and monthly. So, this version we
        ' delete all the records that are not EOD.

        sSQL = "DELETE FROM SymbolData WHERE Periodicity <> " & Format(enuPeriodicity.eEndOfDay)
        db.Execute(sSQL)
    End Sub

    ''' <summary>
    ''' Adds an integer TimeZone column, with EST as its default, if it is not already there. It
    ''' then sets every row to the system zone when a time zone manager exists.
    ''' </summary>
    Private Sub ConvertDatabaseVersion2to3(db As ADODB.Connection)
        Dim sSQL As String

        If Not FieldExists(db, "SymbolData", "TimeZone") Then
            AddField(db, "SymbolData", "TimeZone", ADODB.DataTypeEnum.adInteger,
                     False, False, enuNSTimeZone.EST, "Timezone the data was saved")
        End If

        ' Without a time zone manager the update is skipped and rows keep whatever value the
        ' column was given when it was added.
        If goTZMgr IsNot Nothing Then
            sSQL = "UPDATE SymbolData SET TimeZone = " & Format(goTZMgr.SystemTimeZone)
            db.Execute(sSQL)
        End If
    End Sub

    ''' <summary>
    ''' Adds a LastUpdated date column if missing, then sets every row to the same fallback date
    ''' LoadData uses for a missing value.
    ''' </summary>
    Private Sub ConvertDatabaseVersion4to5(db As ADODB.Connection)
        Dim sSQL As String

        If Not FieldExists(db, "SymbolData", "LastUpdated") Then
            AddField(db, "SymbolData", "LastUpdated", ADODB.DataTypeEnum.adDate,
                     False, False, #1/1/1900#, "Date/time the record was last updated")
        End If
        ' DateFormatToUS formats the date for the #-delimited literal in the SQL.
        sSQL = "UPDATE [SymbolData] SET [LastUpdated] = #" & DateFormatToUS(#1/1/1900#) & "#"
        db.Execute(sSQL)


    End Sub

    ''' <summary>
    ''' Adds the StartDateRequested date column if missing, then sets every row to the same fallback
    ''' date LoadData uses for a missing value.
    ''' </summary>
    Private Sub ConvertDatabaseVersion5to6(db As ADODB.Connection)
        Dim sSQL As String

        ' add the startdaterequested and add only the data we have no that  matches the 
        ' startdaterequested

        If Not FieldExists(db, "SymbolData", "StartDateRequested") Then
            AddField(db, "SymbolData", "StartDateRequested", ADODB.DataTypeEnum.adDate,
                     False, False, #1/1/1900#, "Start date/time we requested the provider for the data we actually got.")
        End If
        sSQL = "UPDATE [SymbolData] SET [StartDateRequested] = #" & DateFormatToUS(#1/1/1900#) & "#"
        db.Execute(sSQL)

    End Sub

    ''' <summary>
    ''' Deletes every SymbolData row over the open ADO connection; it is used by the upgrade steps
    ''' that drop all stored series.
    ''' </summary>
    Private Sub DeleteAllRecords(db As ADODB.Connection)
        Dim sSQL As String

        sSQL = "DELETE FROM [SymbolData]"
        db.Execute(sSQL)
    End Sub

End Class
