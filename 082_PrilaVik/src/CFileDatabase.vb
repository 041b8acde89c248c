' A file-based market database that lays out per-country folders for each symbol type, opens one
' client symbols database per type, and exposes their stored dates and flags. Call a constructor
' first to choose the symbol types, then one Initialize overload, optionally InitializeStatus,
' then the properties, and Terminate last. The share overload of Initialize can map a network
' drive first and then hands over to the path overload; Terminate removes that mapping. Most
' instance properties forward to the client database returned by GetSymbolsDatabase. The Shared
' overloads read and write the .OTD ini file directly, so they work without an initialized
' instance.
Option Strict Off
Option Explicit On

Imports System.Threading
Imports System.IO
Imports System.Windows.Forms
Imports CallaRo
Imports PelviLix
Imports NSEditor
Imports NSIndicators
Imports DorteZo

Partial Public Class CFileDatabase : Inherits COmniDatabase

    ''' <summary>
    ''' ANSI Win32 profile read: copies the value of sItem in sSection into the preallocated
    ''' lpReturnedString buffer, up to nSize characters, and returns the count copied, or sDefault
    ''' when the key is absent.
    ''' </summary>
    Private Declare Function GPPS Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal sSection As String, ByVal sItem As String, ByVal sDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' ANSI Win32 profile write of a string value; the overload below differs only in taking the
    ''' value as Integer.
    ''' </summary>
    Private Declare Function WPPS Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal sSection As String, ByVal sItem As String, ByVal sValue As String, ByVal sFileName As String) As Integer
    Private Declare Function WPPS Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal sSection As String, ByVal sItem As String, ByVal nValue As Integer, ByVal sFileName As String) As Integer

    ''' <summary>
    ''' Windows reserved device names, which cannot be used as file names.
    ''' </summary>
    Private Shared masInvalidFileName() As String = New String() {"NUL", "LPT?", "COM?", "PRN", "AUX", "CON"}

    Public Shared SHARE_SEPARATOR As Char = CChar("|")
    Public Shared MACHINE_SEPARATOR As Char = CChar(":")

    ''' <summary>
    ''' Key column names for fundamentals records.
    ''' </summary>
    Private Shared masFundamentalKey() As String = New String() {"MGTICKER", "DatePosted"}

    ''' <summary>
    ''' Index-aligned with masFundamentalHistoryKeyType: the key at index i pairs with the type code
    ''' at the same index.
    ''' </summary>
    Private Shared masFundamentalHistoryKey() As String = New String() {"PeriodEndDate", "Symbol"}
    Private Shared masFundamentalHistoryKeyType() As String = New String() {"S", "D"}

    ''' <summary>
    ''' Always ends with a backslash once Initialize has run, because the Shared date properties and
    ''' the path helpers append to it directly.
    ''' </summary>
    Private msRootPath As String
    ''' <summary>
    ''' Holds the drive that the share overload of Initialize mapped, or "" when no drive was
    ''' mapped; Terminate unmaps it only when it is non-empty.
    ''' </summary>
    Private msMapDrive As String
    Private mbFileLocking As Boolean
    Private mbSplitsAdjustment As Boolean
    Private mbDividendAdjustment As Boolean
    Private mnFundsGroups As modGeneral.enuFundsGroups
    ''' <summary>
    ''' Index-aligned with madbSymbols: madbSymbols(i) is the client database for manAllTypes(i).
    ''' </summary>
    Private manAllTypes() As enuSymbolType


    ''' <summary>
    ''' A slot stays Nothing when Initialize ran without a client database or when no database file
    ''' or template could be found, so every loop over it checks for Nothing.
    ''' </summary>
    Private madbSymbols() As CClientDatabase
    Private moListCachedTypes As SortedList = New SortedList

    ''' <summary>
    ''' Restricts this instance to a single symbol type, so every later loop handles just one slot.
    ''' </summary>
    Sub New(ByVal nSymbolType As enuSymbolType)
        MyBase.New()

        ReDim manAllTypes(0)
        manAllTypes(0) = nSymbolType

        ReDim madbSymbols(manAllTypes.Length - 1)
        msMapDrive = ""
        mbFileLocking = True
        mnFundsGroups = modGeneral.enuFundsGroups.All
    End Sub

    ''' <summary>
    ''' Covers five default symbol types; gr_Funds is not among them.
    ''' </summary>
    Sub New()
        MyBase.New()

        ReDim manAllTypes(4)
        manAllTypes(0) = enuSymbolType.gr_NYSE
        manAllTypes(1) = enuSymbolType.gr_NASDAQ
        manAllTypes(2) = enuSymbolType.gr_Indices
        manAllTypes(3) = enuSymbolType.gr_CBOE
        manAllTypes(4) = enuSymbolType.gr_Benchmarks

        ReDim madbSymbols(manAllTypes.Length - 1)
        msMapDrive = ""
        mbFileLocking = True
        mnFundsGroups = modGeneral.enuFundsGroups.All
    End Sub

    'Initializes the Dataengine without loading objects
    Overloads Sub Initialize(ByVal sRootPath As String, ByVal sCountry As String, ByVal bClientDatabase As Boolean, ByVal bFileLocking As Boolean, ByVal bSymbolObjects As Boolean, ByVal bSplitsAdjustment As Boolean, ByVal bDividendAdjustment As Boolean)
        ' Opens the client databases right away, because bDeferOpenObjects is passed as False.
        Initialize(sRootPath, sCountry, bClientDatabase, bFileLocking, bSymbolObjects, bSplitsAdjustment, bDividendAdjustment, False)
    End Sub

    'Initializes the Dataengine without loading objects
    Overloads Sub Initialize(ByVal sRootPath As String, ByVal sCountry As String, ByVal bClientDatabase As Boolean, ByVal bFileLocking As Boolean, ByVal bSymbolObjects As Boolean, ByVal bSplitsAdjustment As Boolean, ByVal bDividendAdjustment As Boolean, ByVal bDeferOpenObjects As Boolean)
        Dim i As Integer
        Dim sPath As String
        Dim sFileName As String
        Dim sOldFileName As String
        Dim bUnknownType As Boolean

        mbFileLocking = bFileLocking
        mbSplitsAdjustment = bSplitsAdjustment
        mbDividendAdjustment = bDividendAdjustment

        msRootPath = sRootPath
        ' Appends a trailing backslash, e.g. "C:\Data" becomes "C:\Data\", so that later
        ' concatenations form valid paths.
        If msRootPath.Chars(msRootPath.Length - 1) <> "\"c Then
            msRootPath = msRootPath & "\"
        End If

        If Not DirectoryExists(msRootPath) Then
            MkDir(msRootPath)
        End If

        For i = 0 To manAllTypes.Length - 1
            ' True for every type except Indices, Funds and Benchmarks, e.g. NYSE, NASDAQ and
            ' CBOE. It decides whether the existing database is compacted and is handed to each
            ' CClientDatabase.
            bUnknownType = (manAllTypes(i) <> enuSymbolType.gr_Indices) AndAlso (manAllTypes(i) <> enuSymbolType.gr_Funds) AndAlso (manAllTypes(i) <> enuSymbolType.gr_Benchmarks)

            ' Each type gets its own quotes and history folders under the country. They are
            ' created on demand, and with locking on they are unlocked at startup.
            sPath = GetQuotesPath(sCountry, manAllTypes(i))
            If Not DirectoryExists(sPath) Then
                MkDir(sPath)
            End If

            If mbFileLocking Then
                UnlockAllFiles(sPath)
            End If

            sPath = GetHistoryPath(sCountry, manAllTypes(i))

            If Not DirectoryExists(sPath) Then
                MkDir(sPath)
            End If
            If mbFileLocking Then
                UnlockAllFiles(sPath)
            End If

            If mbFileLocking Then
                UnlockAllFiles(sPath)
            End If

            If bClientDatabase Then
                ' Migration step: when the enuOriginal file is missing but an enuOriginalV1 file
                ' exists, it is copied into place. A failure is only logged, so startup continues.
                sOldFileName = GetSymbolsDatabaseName(msRootPath, sCountry, manAllTypes(i), enuDatabaseType.enuOriginal)
                If Not FileExists(sOldFileName) Then
                    sFileName = GetSymbolsDatabaseName(msRootPath, sCountry, manAllTypes(i), enuDatabaseType.enuOriginalV1)
                    If File.Exists(sFileName) Then
                        Try
                            File.Copy(sFileName, sOldFileName)
                            ' SetAttributes replaces every attribute with Archive alone, which
                            ' clears a read-only flag carried over by the copy.
                            File.SetAttributes(sOldFileName, FileAttributes.Archive)
                        Catch ex As Exception
                            LogError(ex, Err.Number, Err.Description, True)
                        End Try
                    End If
                End If

                ' The working database for this country and type. If it is missing, it is seeded
                ' from an underscore-prefixed template beside the application. Without that
                ' template the slot stays Nothing and only a log entry is written.
                sFileName = GetSymbolsDatabaseName(sCountry, manAllTypes(i))
                If Not FileExists(sFileName) Then
                    sOldFileName = AppPath() & "\" & "_" & GetSymbolsDatabaseName(manAllTypes(i))
                    If FileExists(sOldFileName) Then
                        ' Not inside a Try, so a copy failure here leaves Initialize and ends the
                        ' loop for the remaining types.
                        File.Copy(sOldFileName, sFileName)
                        File.SetAttributes(sFileName, FileAttributes.Archive)
                        madbSymbols(i) = New CClientDatabase(sCountry, manAllTypes(i), sFileName, bUnknownType)
                    Else
                        LogMsg("CFileDatabase.Initialize", "Symbols database not available for {0}", SymbolTypeToList(manAllTypes(i)))
                    End If
                Else
                    'Compact the database
                    If bUnknownType Then
                        ' Only the non-Index, non-Fund, non-Benchmark databases are compacted
                        ' before they are opened.
                        PelviLix.modDBUtils.CompactDatabase(sFileName, "Ini")
                    End If
                    ' bDeferOpenObjects is passed so the objects can load in the background;
                    ' OpenObjectsFinished reports when they are done.
                    madbSymbols(i) = New CClientDatabase(sCountry, manAllTypes(i), sFileName, bUnknownType, bDeferOpenObjects)
                End If
            End If

            If bSplitsAdjustment Then
                ' Split and dividend data load per type, regardless of whether a client database
                ' was opened.
                LoadSplitFiles(sCountry, manAllTypes(i))
            End If

            If bDividendAdjustment Then
                LoadDividendFiles(sCountry, manAllTypes(i))
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Returns True once every loaded database reports mbDeferLoadDone. Empty slots are skipped, so
    ''' an instance with no databases reports True.
    ''' </summary>
    Public Function OpenObjectsFinished() As Boolean
        Dim i As Integer

        For i = 0 To manAllTypes.Length - 1
            If madbSymbols(i) IsNot Nothing Then
                If Not madbSymbols(i).mbDeferLoadDone Then
                    Return False
                End If
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Polls every 10 ms for at most 15 seconds from the call, pumping Windows messages between
    ''' checks. It returns either way, so the caller cannot tell completion from timeout.
    ''' </summary>
    Friend Sub WaitOpenObjectsFinished()
        Dim dTimeout As DateTime = Now()
        While (Not OpenObjectsFinished()) AndAlso dTimeout.AddSeconds(15) > Now
            Application.DoEvents()
            Thread.Sleep(10)
        End While
    End Sub

    'Initializes the Dataengine without loading objects
    Overloads Sub Initialize(ByVal sCountry As String, ByVal sShare As String, ByVal sDrive As String, ByVal sUser As String, ByVal sPassword As String, ByVal bSymbolInfo As Boolean, ByVal bFileLocking As Boolean, ByVal bSplitsAdjustment As Boolean, ByVal bDividendAdjustment As Boolean)
        Dim sCmd As String
        Dim sPath As String
        Dim oProcess As Process

        ' A share starting with a backslash is treated as a UNC path and mapped to sDrive. Any
        ' other value is used directly as the root path.
        If sShare.Chars(0) = "\" Then
            ' NET USE /PERSISTENT:NO makes the following mapping last only for the current logon
            ' session.
            sCmd = "USE /PERSISTENT:NO"
            oProcess = Process.Start("NET.EXE", sCmd)
            oProcess.WaitForExit()

            ' A non-zero NET exit code aborts initialization with a configuration error.
            If oProcess.ExitCode <> 0 Then Throw New CPriviNix(enuGardaRix.enuConfigError, String.Format("Couldn't set PERSISTENT setting. NET process exit code={0}", oProcess.ExitCode))

            ' If sDrive is already reachable, no new mapping is made, but msMapDrive is still set,
            ' so Terminate will unmap it.
            If Not DirectoryExists(sDrive) Then
                ' For example, with sDrive "Z:" the command becomes "USE Z: <share> <password>
                ' /USER:<user>" and the root path becomes "Z:\".
                sCmd = String.Format("USE {0} {1} {2} /USER:{3}", sDrive, sShare, sPassword, sUser)
                oProcess = Process.Start("NET.EXE", sCmd)
                oProcess.WaitForExit()

                If oProcess.ExitCode <> 0 Then Throw New CPriviNix(enuGardaRix.enuConfigError, String.Format("Couldn't map the database drive. NET process exit code={0}", oProcess.ExitCode))
            End If

            sPath = sDrive & "\"
            msMapDrive = sDrive
        Else
            sPath = sShare
            msMapDrive = ""
        End If

        ' bSymbolInfo becomes the bClientDatabase flag, and bSymbolObjects is always passed as
        ' True.
        Initialize(sPath, sCountry, bSymbolInfo, bFileLocking, True, bSplitsAdjustment, bDividendAdjustment)
    End Sub

    ''' <summary>
    ''' Hands the status, progress and cancel delegates to each loaded client database.
    ''' </summary>
    Sub InitializeStatus(ByVal delStatus As DelegateStatus, ByVal delProgress As DelegateProgress, ByVal delIsCancelled As DelegateIsCancelled)
        Dim i As Integer

        For i = 0 To manAllTypes.Length - 1
            If madbSymbols(i) IsNot Nothing Then madbSymbols(i).InitializeStatus(delStatus, delProgress, delIsCancelled)
        Next
    End Sub

    'Terminates the database object
    Sub Terminate()
        Dim i As Integer
        Dim sCmd As String
        Dim oProcess As Process

        ' Waits for background opens before disposing, so disposal does not start while a deferred
        ' load is still running, unless the 15-second wait lapses.
        WaitOpenObjectsFinished()

        For i = 0 To manAllTypes.Length - 1
            If madbSymbols(i) IsNot Nothing Then
                madbSymbols(i).Dispose()
                madbSymbols(i) = Nothing
            End If
        Next

        ' Unmapping failures are only logged, so Terminate never throws because of the network
        ' drive.
        If msMapDrive.Length Then
            sCmd = String.Format("USE {0} /DELETE", msMapDrive)
            oProcess = Process.Start("NET.EXE", sCmd)
            oProcess.WaitForExit()

            If oProcess.ExitCode <> 0 Then
                LogMsg("CFileDatabase.Terminate", "Failed to delete the map drive. NET process exit code={0}.", oProcess.ExitCode)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Write-only: nothing shown here reads mnFundsGroups back.
    ''' </summary>
    WriteOnly Property FundsGroups() As modGeneral.enuFundsGroups
        Set(ByVal Value As modGeneral.enuFundsGroups)
            mnFundsGroups = Value
        End Set
    End Property

    ReadOnly Property RootPath() As String
        Get
            Return msRootPath
        End Get
    End Property

    ''' <summary>
    ''' Returns the internal array itself, so a caller that changes its elements changes this
    ''' instance's type list.
    ''' </summary>
    ReadOnly Property SymbolTypes() As enuSymbolType()
        Get
            Return manAllTypes
        End Get
    End Property

    ''' <summary>
    ''' This and the other instance date properties delegate to the client database for the country
    ''' and type, and do not check for a missing database.
    ''' </summary>
    Property LastHistDate(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As DateTime
        Get
            Return GetSymbolsDatabase(sCountry, nSymbolType).LastHistDate
        End Get
        Set(ByVal dLastHistDate As DateTime)
            GetSymbolsDatabase(sCountry, nSymbolType).LastHistDate = dLastHistDate
        End Set
    End Property

    Shared Property LastHistDate(ByVal sRootPath As String, ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As DateTime
        Get
            Dim sPath As String
            Dim ciniVar As CIni

            ' For example, root "C:\Data\" and country "US" give "C:\Data\US\" followed by the
            ' type's path name and ".OTD"; sRootPath must already end with a backslash.
            sPath = sRootPath & sCountry & "\" & SymbolTypeToPath(nSymbolType) & ".OTD"
            ' 1900-01-01 is returned both when the file is missing and when the key is absent, so
            ' callers cannot tell the two cases apart.
            If Not File.Exists(sPath) Then Return New DateTime(1900, 1, 1)

            ciniVar = New CIni(sPath, "Ini")
            ' Assigning to the property name sets the getter's return value; the CIni is disposed
            ' afterwards.
            LastHistDate = ciniVar.LoadData("DBInfo", "LastHistDate", New DateTime(1900, 1, 1))
            ciniVar.Dispose()
        End Get
        Set(ByVal dLastHistDate As DateTime)
            Dim sPath As String
            Dim ciniVar As CIni

            sPath = sRootPath & sCountry & "\" & SymbolTypeToPath(nSymbolType) & ".OTD"
            ' The setter never creates the .OTD file; when it is missing, the value is silently
            ' dropped.
            If File.Exists(sPath) Then
                ciniVar = New CIni(sPath, "Ini")
                ciniVar.SaveData("DBInfo", "LastHistDate", dLastHistDate)
                ciniVar.Dispose()
            End If
        End Set
    End Property

    Property LastCompleteDate(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As DateTime
        Get
            Return GetSymbolsDatabase(sCountry, nSymbolType).LastCompleteDate
        End Get
        Set(ByVal dLastCompleteDate As DateTime)
            GetSymbolsDatabase(sCountry, nSymbolType).LastCompleteDate = dLastCompleteDate
        End Set
    End Property

    Shared Property LastCompleteDate(ByVal sRootPath As String, ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As DateTime
        Get
            Dim sPath As String
            Dim ciniVar As CIni

            sPath = sRootPath & sCountry & "\" & SymbolTypeToPath(nSymbolType) & ".OTD"
            If Not File.Exists(sPath) Then Return New DateTime(1900, 1, 1)

            ciniVar = New CIni(sPath, "Ini")
            LastCompleteDate = ciniVar.LoadData("DBInfo", "LastCompleteDate", New DateTime(1900, 1, 1))
            ' A stored value equal to the 1900-01-01 default falls back to the Shared
            ' LastHistDate, so a never-written complete date reads as the last history date.
            If LastCompleteDate = New DateTime(1900, 1, 1) Then
                ' Opens a second CIni on the same file while the first one is still open.
                LastCompleteDate = LastHistDate(sRootPath, sCountry, nSymbolType)
            End If
            ciniVar.Dispose()
        End Get
        Set(ByVal dLastCompleteDate As DateTime)
            Dim sPath As String
            Dim ciniVar As CIni

            sPath = sRootPath & sCountry & "\" & SymbolTypeToPath(nSymbolType) & ".OTD"
            If File.Exists(sPath) Then
                ciniVar = New CIni(sPath, "Ini")
                ciniVar.SaveData("DBInfo", "LastCompleteDate", dLastCompleteDate)
                ciniVar.Dispose()
            End If
        End Set
    End Property

    Property FundamentalsDate(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As DateTime
        Get
            Return GetSymbolsDatabase(sCountry, nSymbolType).FundamentalsDate
        End Get
        Set(ByVal dFundamentalsDate As DateTime)
            GetSymbolsDatabase(sCountry, nSymbolType).FundamentalsDate = dFundamentalsDate
        End Set
    End Property

    Shared Property FundamentalsDate(ByVal sRootPath As String, ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As DateTime
        Get
            Dim sPath As String
            Dim ciniVar As CIni

            sPath = sRootPath & sCountry & "\" & SymbolTypeToPath(nSymbolType) & ".OTD"
            If Not File.Exists(sPath) Then Return New DateTime(1900, 1, 1)

            ciniVar = New CIni(sPath, "Ini")
            ' Stored under the key "LastFundamentalCompleteDate", which is not the property name.
            ' It falls back to LastHistDate in the same way as LastCompleteDate.
            FundamentalsDate = ciniVar.LoadData("DBInfo", "LastFundamentalCompleteDate", New DateTime(1900, 1, 1))
            If FundamentalsDate = New DateTime(1900, 1, 1) Then
                FundamentalsDate = LastHistDate(sRootPath, sCountry, nSymbolType)
            End If
            ciniVar.Dispose()
        End Get
        Set(ByVal dFundamentalsDate As DateTime)
            Dim sPath As String
            Dim ciniVar As CIni

            sPath = sRootPath & sCountry & "\" & SymbolTypeToPath(nSymbolType) & ".OTD"
            If File.Exists(sPath) Then
                ciniVar = New CIni(sPath, "Ini")
                ' Written under the same key the getter reads, so the round trip holds.
                ciniVar.SaveData("DBInfo", "LastFundamentalCompleteDate", dFundamentalsDate)
                ciniVar.Dispose()
            End If
        End Set
    End Property

    Property FundamentalsLastUpdated(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As DateTime
        Get
            Return GetSymbolsDatabase(sCountry, nSymbolType).FundamentalsLastUpdated
        End Get
        Set(ByVal dFundamentalsLastUpdated As DateTime)
            GetSymbolsDatabase(sCountry, nSymbolType).FundamentalsLastUpdated = dFundamentalsLastUpdated
        End Set
    End Property

    Property FundamentalsHistoryLastUpdated(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As DateTime
        Get
            Return GetSymbolsDatabase(sCountry, nSymbolType).FundamentalsHistoryLastUpdated
        End Get
        Set(ByVal Value As DateTime)
            GetSymbolsDatabase(sCountry, nSymbolType).FundamentalsHistoryLastUpdated = Value
        End Set
    End Property

    ''' <summary>
    ''' bData selects which of the two subscription dates kept by the client database is read or
    ''' written.
    ''' </summary>
    Property SubscriptionsDate(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bData As Boolean) As DateTime
        Get
            Return GetSymbolsDatabase(sCountry, nSymbolType).SubscriptionsDate(bData)
        End Get
        Set(ByVal dSubscriptionsDate As DateTime)
            GetSymbolsDatabase(sCountry, nSymbolType).SubscriptionsDate(bData) = dSubscriptionsDate
        End Set
    End Property

    Property SubscriptionsLastUpdated(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bData As Boolean) As DateTime
        Get
            Return GetSymbolsDatabase(sCountry, nSymbolType).SubscriptionsLastUpdated(bData)
        End Get
        Set(ByVal dSubscriptionsLastUpdated As DateTime)
            GetSymbolsDatabase(sCountry, nSymbolType).SubscriptionsLastUpdated(bData) = dSubscriptionsLastUpdated
        End Set
    End Property

    Property SubscriptionsLastUpdatedLocalTime(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As DateTime
        Get
            Return GetSymbolsDatabase(sCountry, nSymbolType).SubscriptionsLastUpdatedLocalTime
        End Get
        Set(ByVal dSubscriptionsLastUpdated As DateTime)
            GetSymbolsDatabase(sCountry, nSymbolType).SubscriptionsLastUpdatedLocalTime = dSubscriptionsLastUpdated
        End Set
    End Property

    ''' <summary>
    ''' Per-subscription variant keyed by the sSubscription name instead of the bData flag.
    ''' </summary>
    Property SubscriptionDate(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal sSubscription As String) As DateTime
        Get
            Return GetSymbolsDatabase(sCountry, nSymbolType).SubscriptionDate(sSubscription)
        End Get
        Set(ByVal dSubscriptionsDate As DateTime)
            GetSymbolsDatabase(sCountry, nSymbolType).SubscriptionDate(sSubscription) = dSubscriptionsDate
        End Set
    End Property

    Property SubscriptionLastUpdated(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal sSubscription As String) As DateTime
        Get
            Return GetSymbolsDatabase(sCountry, nSymbolType).SubscriptionLastUpdated(sSubscription)
        End Get
        Set(ByVal dSubscriptionsLastUpdated As DateTime)
            GetSymbolsDatabase(sCountry, nSymbolType).SubscriptionLastUpdated(sSubscription) = dSubscriptionsLastUpdated
        End Set
    End Property

    Property LastOmniScanEntitledDate(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As DateTime
        Get
            Dim dbToUse As CClientDatabase

            dbToUse = GetSymbolsDatabase(sCountry, nSymbolType)

            ' The getter returns 1900-01-01 when no database exists for the country and type, but
            ' the setter has no such check.
            If dbToUse Is Nothing Then Return New DateTime(1900, 1, 1)
            Return dbToUse.LastOmniScanEntitledDate
        End Get
        Set(ByVal dLastOmniScanEntitledDate As DateTime)
            GetSymbolsDatabase(sCountry, nSymbolType).LastOmniScanEntitledDate = dLastOmniScanEntitledDate
        End Set
    End Property

    'Indicates if the user is entitled for a product
    Property IsEntitledForOmniScan(ByVal sProduct As String, ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Boolean
        Get
            Dim dbToUse As CClientDatabase

            ' Not entitled when no database exists for the country and type.
            dbToUse = GetSymbolsDatabase(sCountry, nSymbolType)
            If dbToUse Is Nothing Then Return False
            Return dbToUse.IsEntitledForOmniScan(sProduct)
        End Get
        Set(ByVal bEntitled As Boolean)
            GetSymbolsDatabase(sCountry, nSymbolType).IsEntitledForOmniScan(sProduct) = bEntitled
        End Set
    End Property

    Property LastUpdatedDate(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As DateTime
        Get
            Return GetSymbolsDatabase(sCountry, nSymbolType).LastUpdatedDate
        End Get
        Set(ByVal dLastUpdatedDate As DateTime)
            GetSymbolsDatabase(sCountry, nSymbolType).LastUpdatedDate = dLastUpdatedDate
        End Set
    End Property

    Shared Property LastUpdatedDate(ByVal sRootPath As String, ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As DateTime
        Get
            Dim sPath As String
            Dim ciniVar As CIni

            sPath = sRootPath & sCountry & "\" & SymbolTypeToPath(nSymbolType) & ".OTD"
            If Not File.Exists(sPath) Then Return New DateTime(1900, 1, 1)

            ciniVar = New CIni(sPath, "Ini")
            ' Same fallback rule as LastCompleteDate: the 1900-01-01 default is replaced by the
            ' Shared LastHistDate.
            LastUpdatedDate = ciniVar.LoadData("DBInfo", "LastUpdatedDate", New DateTime(1900, 1, 1))
            If LastUpdatedDate = New DateTime(1900, 1, 1) Then
                LastUpdatedDate = LastHistDate(sRootPath, sCountry, nSymbolType)
            End If
            ciniVar.Dispose()
        End Get
        Set(ByVal dLastUpdatedDate As DateTime)
            Dim sPath As String
            Dim ciniVar As CIni

            sPath = sRootPath & sCountry & "\" & SymbolTypeToPath(nSymbolType) & ".OTD"
            If File.Exists(sPath) Then
                ciniVar = New CIni(sPath, "Ini")
                ciniVar.SaveData("DBInfo", "LastUpdatedDate", dLastUpdatedDate)
                ciniVar.Dispose()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the same SubscriptionsLastUpdated(bData) value as the
    ''' SubscriptionsLastUpdated property, so both names reach one stored value.
    ''' </summary>
    Property SubscriptionsLastUpdatedDate(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bData As Boolean) As DateTime
        Get
            Return GetSymbolsDatabase(sCountry, nSymbolType).SubscriptionsLastUpdated(bData)
        End Get
        Set(ByVal dLastUpdatedDate As DateTime)
            GetSymbolsDatabase(sCountry, nSymbolType).SubscriptionsLastUpdated(bData) = dLastUpdatedDate
        End Set
    End Property

    Property LastHistUpdateDate(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As DateTime
        Get
            LastHistUpdateDate = GetSymbolsDatabase(sCountry, nSymbolType).LastHistUpdateDate
        End Get
        Set(ByVal dLastHistUpdateDate As DateTime)
            GetSymbolsDatabase(sCountry, nSymbolType).LastHistUpdateDate = dLastHistUpdateDate
        End Set
    End Property

    Function IsDatabaseSetForPartialBatchDownload(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Boolean
        Dim dbToUse As CClientDatabase

        dbToUse = GetSymbolsDatabase(sCountry, nSymbolType)

        ' Reports False when no database exists rather than failing.
        If dbToUse Is Nothing Then Return False
        Return dbToUse.IsSetForPartialBatchDownload
    End Function

    Property JustSetForPartialBatchDownload(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Boolean
        Get
            Dim dbToUse As CClientDatabase

            dbToUse = GetSymbolsDatabase(sCountry, nSymbolType)

            If dbToUse Is Nothing Then Return False
            Return dbToUse.JustSetForPartialDownload
        End Get
        Set(ByVal value As Boolean)
            Dim dbToUse As CClientDatabase

            dbToUse = GetSymbolsDatabase(sCountry, nSymbolType)
            ' Setting the value does nothing when no database exists for the country and type.
            If dbToUse IsNot Nothing Then dbToUse.JustSetForPartialDownload = value
        End Set
    End Property

    Sub CompactDatabase(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType)
        Dim i As Integer
        Dim sFileName As String

        ' Waits first so compaction does not run under a background load.
        WaitOpenObjectsFinished()

        For i = 0 To manAllTypes.Length - 1
            ' Handles only the first slot whose type matches and which holds a database; if no
            ' slot matches, nothing happens.
            If manAllTypes(i) = nSymbolType Then
                If madbSymbols(i) IsNot Nothing Then
                    ' Disposing releases the database file so DBCompact can rewrite it.
                    madbSymbols(i).Dispose()

                    sFileName = GetSymbolsDatabaseName(sCountry, manAllTypes(i))

                    Try
                        PelviLix.modDBUtils.DBCompact(sFileName)
                    Finally
                        ' Reopens in Finally, so the object stays usable even when compaction
                        ' throws; the exception still reaches the caller.
                        madbSymbols(i).Open()
                    End Try
                    Exit For
                End If
            End If
        Next i
    End Sub

    Function IsDatabaseInstalled(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bFromCD As Boolean) As Boolean
        ' Uses msRootPath, so the answer is meaningful only after Initialize has set the root.
        Return IsDatabaseInstalled(msRootPath, sCountry, nSymbolType, bFromCD)
    End Function
End Class
