' Keeps a tree of symbol-list folders in memory, backed by a Jet system database and an optional
' per-profile database, which are reached through ADO and DAO handles created on first use.
' Initialize must run first. It resets the timeframes, migrates the list backup version, resolves
' the system database path, opens the connections, checks the required tables, reads the version,
' loads the lists and the criteria library, and rebuilds the SQL of list "1". InitializeProfile
' relies on that state: it swaps in a profile database and reapplies the per-profile analyzed
' flags. Analysis walks every folder's lists, compiling and evaluating each one and stamping its
' data date into the Lists table. The add methods insert database rows before adding objects to
' the in-memory collections.
#Region " Imports "

Imports System.IO

Imports PelviLix
Imports CallaRo
Imports PelviLix.modUtility
Imports PelviLix.modStringsNET
Imports PelviLix.modNumericsNET
Imports PelviLix.modUtilityMain
Imports PelviLix.modDBUtils
Imports CallaRo.modLocalize
Imports CallaRo.modConstants
Imports enuListType = CallaRo.IOmniScansList.enuListType

#End Region

<ComClass("944CE979-EFCF-47D4-BAAA-A3DA12FB9634", "6897E71F-F7D7-4478-93A3-65C0D54C5E9B", "DB0FAA86-CB56-44DD-A5C5-277DB38FBF40")> _
Partial Public Class CSymbolListManager
#Region " Constants "

    Public Const MYSYMBOLS_LIST_ID_START As Integer = -1000000
    ''' <summary>
    ''' The fixed My Symbols list and its folder both use the text "0". IDs are strings throughout,
    ''' so lookups compare text.
    ''' </summary>
    Public Const MYSYMBOLS_LIST_ID As String = "0"
    Public Const MYSYMBOLS_LIST_NAME As String = "My Symbols"

    Public Const MYSYMBOLS_FOLDER_ID = "0"
    Public Const MYSYMBOLS_FOLDER_NAME As String = "My Symbols Lists"

    ''' <summary>
    ''' These non-numeric folder IDs belong to folders that CreateMyCustomGroupsFolder and
    ''' CreateOmniVestFolder build in memory only.
    ''' </summary>
    Public Const MYGROUPS_FOLDER_ID As String = "MYGROUPS"
    Public Const MYGROUPS_FOLDER_NAME As String = "My Custom Groups"

    Public Const OMNIVEST_FOLDER_ID As String = "OMNIVEST_ID"
    Public Const OMNIVEST_FOLDER_NAME As String = "OmniVest"

    Public Const PAIRTRADER_FOLDER_NAME As String = "PairTrader"

    Public Const SUMMARY_FOLDER_ID As String = "2"

    Public Const ETF_FOLDER_ID As String = "7"
    Public Const ALL_ETF_LIST_ID As String = "10305"
    Public Const FIRST_ETF_FAMILY_LIST_ID As Integer = 100001

    ''' <summary>
    ''' List "1" gets special handling: AnalyzeList never evaluates it, SetListsAnalyzedFlag never
    ''' clears its flag, and UpdateAllAnalyzedList rewrites its SQL.
    ''' </summary>
    Public Const ALL_ANALYZED_LIST_ID As String = "1"
    ''' <summary>
    ''' This list ID shares the text "2" with SUMMARY_FOLDER_ID, because list IDs and folder IDs are
    ''' compared separately.
    ''' </summary>
    Public Const POSITIONS_LIST_ID As String = "2"

    Private Const BACKUP_LISTS_FILENAME_V1 As String = "OmniScanListBackup.osb"
    Private Const BACKUP_LISTS_FILENAME_MANUAL As String = "OmniScanListBackup_Manual.osb"
    Private Const BACKUP_LISTS_FILENAME_AUTO As String = "OmniScanListBackup_Auto.osb"
    Private Const OT_BACKUP_LISTS_FILENAME_V1 As String = "OmniScanListBackup.osb"
    Private Const OT_BACKUP_LISTS_FILENAME_MANUAL As String = "OmniScanListBackup_Manual.osb"
    Private Const OT_BACKUP_LISTS_FILENAME_AUTO As String = "OmniScanListBackup_Auto.osb"

    Private Const MAX_ACCESS_FIELDS As Integer = 255

    Private Const TABLE_LOCKED_ERROR As Integer = -534447384
    Private Const TOO_MANY_FIELDS_ERROR As Integer = -68092944

#End Region

#Region " Class Variables "

    ''' <summary>
    ''' AnalyzeAllLists iterates this field directly rather than through Folders, so the folder tree
    ''' must already be populated when it runs.
    ''' </summary>
    Private moSymbolListFolders As CSymbolListFolderCollection

    Private moCriteriaLibrary As CCriteriaRuleLibrary

    ''' <summary>
    ''' Created by DBSystemLists, opened by OpenDatabaseObjects and closed and cleared by
    ''' ReleaseDatabaseObjects.
    ''' </summary>
    Private moDBSystemLists As CADOConnection

    ''' <summary>
    ''' DBProfileLists creates and opens this connection in one step, whereas the system connection
    ''' is opened separately.
    ''' </summary>
    Private goDBProfileLists As CADOConnection
    ''' <summary>
    ''' A second handle, through DAO, to the same system database file. It serves direct Execute
    ''' updates such as SetListLastCalculated.
    ''' </summary>
    Private moDAOSystemLists As DAO.Database

    ''' <summary>
    ''' These table names feed the INSERT statements. SetListLastCalculated writes to [Lists] by
    ''' literal, so changing the name here does not change that update.
    ''' </summary>
    Private msSQLSymbolListTable As String = "Lists"
    Private msSQLSymbolFolderTable As String = "Folders"
    Private msSQLSymbolsTable As String = "Symbols"
    Private msSQLSymbolListTableBackup As String = "ListsBackup"
    Private msSQLSymbolFolderTableBackup As String = "FoldersBackup"

    Private msProfileListTable As String = "OmniScanLists"

    Private msSystemDatabase As String
    ''' <summary>
    ''' Stays empty until InitializeProfile stores a path. OpenDatabaseObjects and
    ''' AddNewSymbolListToDB test its length to tell whether a profile is open.
    ''' </summary>
    Private msUserDatabase As String

    Private msVersion As String
    ''' <summary>
    ''' Set only at the very end of a successful Initialize. InitializeProfile refuses to run while
    ''' it is False.
    ''' </summary>
    Private mbIsInitialized As Boolean
    Private mbETFDataReady As Boolean

    ''' <summary>
    ''' Profile lists recordset. OpenDatabaseObjects treats Nothing as "profile not opened yet", and
    ''' SetListsAnalyzedFlag walks it.
    ''' </summary>
    Private mrsProfileLists As DAO.Recordset

    ''' <summary>
    ''' Counter for My Symbols list IDs. AddMySymbolsList decrements it before use, so from its
    ''' default of 0 the IDs issued are -1, -2 and so on.
    ''' </summary>
    Private mnLastMySymbolsId As Integer

    Private mbTooManyFieldDefinedErrorDisplayed As Boolean

#End Region

#Region " Properties "

    ''' <summary>
    ''' Reset status error display variables
    ''' </summary>
    Public Sub ResetErrors()
        mbTooManyFieldDefinedErrorDisplayed = False
    End Sub


    ''' <summary>
    ''' Top level symbol list folders
    ''' </summary>
    Public Property Folders() As CSymbolListFolderCollection
        Get
            ' Creates an empty collection on demand, so callers never receive Nothing. A setter
            ' that stores Nothing is undone by the next Get.
            If Me.moSymbolListFolders Is Nothing Then Me.moSymbolListFolders = New CSymbolListFolderCollection
            Return Me.moSymbolListFolders
        End Get
        Set(ByVal Value As CSymbolListFolderCollection)
            Me.moSymbolListFolders = Value
        End Set
    End Property

    Public ReadOnly Property IsInitialized() As Boolean
        Get
            Return Me.mbIsInitialized
        End Get
    End Property


    ''' <summary>
    ''' Does the ETF category table exist?
    ''' </summary>
    Public ReadOnly Property ETFDataReady() As Boolean
        Get
            Return Me.mbETFDataReady
        End Get
    End Property


    ''' <summary>
    ''' Active database
    ''' </summary>
    Public ReadOnly Property DBSystemLists() As CADOConnection
        Get
            ' The connection is created here but not opened; OpenDatabaseObjects opens it. It
            ' binds msSystemDatabase as read now, so after a path change ReleaseDatabaseObjects
            ' must clear it first.
            If Me.moDBSystemLists Is Nothing Then
                ' Jet 4.0 provider with Mode=Share Deny None, so other connections, including the
                ' DAO handle below, can open the same file at the same time.
                Me.moDBSystemLists = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msSystemDatabase)
            End If
            Return Me.moDBSystemLists
        End Get
    End Property

    Public ReadOnly Property DBProfileLists() As CADOConnection
        Get
            ' Cached after first access, so it keeps the profile path current at that moment for
            ' as long as the field stays set.
            If goDBProfileLists Is Nothing Then
                goDBProfileLists = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msUserDatabase)
                goDBProfileLists.Open()
            End If
            Return goDBProfileLists
        End Get
    End Property

    <CLSCompliant(False)> _
    Public ReadOnly Property DAOSystemLists() As DAO.Database
        Get
            If moDAOSystemLists Is Nothing Then
                ' DAO OpenDatabase with False opens the file in shared rather than exclusive mode,
                ' alongside the ADO connection.
                moDAOSystemLists = goDBEngine().OpenDatabase(msSystemDatabase, False)
            End If
            Return moDAOSystemLists
        End Get
    End Property


    Public ReadOnly Property Timeframes() As IList(Of CPeriod)
        Get
            ' A SortedList returns its values in key order. Here each CPeriod is both key and
            ' value, so the periods come back sorted.
            Return Me.mcolTimeframes.Values
        End Get
    End Property

#End Region

#Region " Initialization "

    Public Function Initialize(ByVal bAllowCleanUp As Boolean) As Boolean
        Const sPROC As String = "Initialize"
        Dim bException As Boolean
        ' Any of these tables missing from the system database makes Initialize fail.
        Dim sTables() As String = {"Folders", "Lists", "IndustryGroups", "FundamentalCriteria", "CriteriaLibrary"}

        ' Makes sure the user's My Symbols directory exists before anything reads from or writes
        ' to it.
        If Not Directory.Exists(UserAppPath() & "\My Symbols") Then
            Directory.CreateDirectory(UserAppPath() & "\My Symbols")
        End If

        ' Each call to Initialize starts with an empty timeframe set.
        Me.mcolTimeframes = New SortedList(Of CPeriod, CPeriod)

        ' The ini default "1" means a missing key also triggers the conversion. The version is
        ' saved as 2 only after the conversion succeeds, so a failed attempt is logged and retried
        ' on the next Initialize.
        If Integer.Parse(CIni.LoadStringFromIni(GetDalrizaIniFile(), "OmniScan", "ListsBackupVersion", "1")) = 1 Then
            Try
                ConvertListsBackupV1ToV2()
                CIni.SaveStringToIni(GetDalrizaIniFile(), "OmniScan", "ListsBackupVersion", "2")
            Catch ex As Exception
                Call modOTError.LogException(ex, True)
            End Try
        End If

        ' The profile name stays empty here, so OpenDatabaseObjects opens only the system handles.
        Me.msUserDatabase = "" 'We have not yet opened a profile database, so we do not yet know the profile database name
        Me.msSystemDatabase = CFileDatabase.GetSymbolsDatabaseName(gsRootPath, GlobalCountry(), CallaRo.enuSymbolType.SCANNABLE, CFileDatabase.enuDatabaseType.enuWorking)

        ' Opens the system ADO connection and the DAO handle that the table checks and list
        ' loading below depend on.
        Me.OpenDatabaseObjects()

        ' Every table is checked before any failure is acted on, so each missing table produces
        ' its own log entry.
        For i As Integer = 0 To sTables.Length - 1
            If Not Me.moDBSystemLists.TableExists(sTables(i)) Then
                modOTError.Log("{0}: Table does not exists. Upgrade to OmniScan with dbu files.", Me.msSQLSymbolFolderTable)
                bException = True
            End If
        Next
        ' On failure the handles are released and mbIsInitialized stays False, so
        ' InitializeProfile will also refuse to run.
        If bException Then
            modOTError.Log("OmniScan not installed or database is corrupted.")
            Terminate()
            Return False
        End If

        Me.msVersion = CStr(Me.DBSystemLists.ExecuteScalar("SELECT Number FROM Version"))

        ' A load failure also releases every handle before returning False.
        If Not LoadAllLists() Then
            Call Terminate()
            modOTError.Log("Initialize", "OmniScan: Load lists failed.")
            Return False
        End If

        ' Takes the shared criteria library instance, then fills it from the system database.
        Me.moCriteriaLibrary = CCriteriaRuleLibrary.GetInstance()
        CCriteriaRuleLibrary.LoadCriteriaLibrary(Me.DBSystemLists)

        ' Must follow LoadAllLists, because UpdateAllAnalyzedList dereferences list "1" without a
        ' Nothing check.
        UpdateAllAnalyzedList()

        ' ETFDataReady reflects only whether the Category table is present.
        Me.mbETFDataReady = Me.DBSystemLists.TableExists("Category")
        Me.mbIsInitialized = True

        Return True
    End Function

    Public Sub Terminate()
        ReleaseDatabaseObjects()
    End Sub

    Public Function InitializeProfile(ByVal sProfileDatabase As String) As Boolean
        Const sPROC As String = "InitializeProfile"

        If Not mbIsInitialized Then Return False

        ' Any previous profile is closed first. Even when the new path turns out empty, the old
        ' profile is gone and msUserDatabase is left empty.
        TerminateProfile()

        Me.msUserDatabase = sProfileDatabase
        If msUserDatabase.Length = 0 Then Return False

        ' The order matters. SetListsAnalyzedFlag walks the recordset opened by
        ' OpenProfileDatabase, and the SQL of list "1" is rebuilt only after the flags have been
        ' reapplied.
        OpenProfileDatabase()
        LoadProfileStaticLists()
        CleanupProfileLists()
        SetListsAnalyzedFlag()
        UpdateAllAnalyzedList()

        Return True
    End Function

    Public Sub TerminateProfile()
        CloseProfileDatabase()
    End Sub

    Public Sub ReleaseDatabaseObjects()
        ' Each handle is closed and set to Nothing, so the next property access or
        ' OpenDatabaseObjects call builds a fresh one. The profile database is closed as well.
        If Not moDAOSystemLists Is Nothing Then
            moDAOSystemLists.Close()
            moDAOSystemLists = Nothing
        End If
        If Not moDBSystemLists Is Nothing Then
            Me.moDBSystemLists.Close()
            Me.moDBSystemLists = Nothing
        End If
        CloseProfileDatabase()
    End Sub

    Public Sub OpenDatabaseObjects()
        ' Reopens the system connection if it was never created or is not currently open.
        ' DBSystemLists creates it when the field is Nothing.
        If Me.moDBSystemLists Is Nothing OrElse Me.moDBSystemLists.State <> ConnectionState.Open Then
            Me.DBSystemLists.Open()
        End If

        If moDAOSystemLists Is Nothing Then moDAOSystemLists = goDBEngine().OpenDatabase(msSystemDatabase, False)
        ' The profile is opened only when a profile path is known and its recordset has not been
        ' loaded yet.
        If msUserDatabase.Length <> 0 AndAlso mrsProfileLists Is Nothing Then
            OpenProfileDatabase()
        End If
    End Sub

    Public Function AddProfileListsTable() As Boolean
        Return False

    End Function

#End Region

#Region " Folders "

    '''<summary>Create the top level folder and fixed list</summary>
    Public Shared Function CreateMySymbolsFolderAndList() As CSymbolListFolder
        Const sPROC As String = "CreateMySymbolsFolderAndList"

        Dim oList As CSymbolList
        Dim oFolder As CSymbolListFolder

        ' Elsewhere in this class the constructor's second argument is a folder ID; here the list
        ' and folder IDs are both "0", and ListID is assigned explicitly. The method is Shared and
        ' uses no instance state.
        oList = New CSymbolList(MYSYMBOLS_LIST_NAME, MYSYMBOLS_LIST_ID)
        oList.ListID = MYSYMBOLS_LIST_ID
        oList.SetDefaultProperties(enuListType.Top)
        oList.IsAlwaysAnalyzed = True
        oList.IsDeletable = False
        oList.IsEditable = False
        oList.FolderLookupID = MYSYMBOLS_FOLDER_ID
        ' With no global profile loaded, the list carries an empty profile name.
        oList.Profile = If(goProfile Is Nothing, String.Empty, goProfile.Name)

        ' The folder is built in memory only and flagged so that users cannot edit, delete or view
        ' it.
        oFolder = New CSymbolListFolder(MYSYMBOLS_FOLDER_NAME) With {.FolderID = MYSYMBOLS_FOLDER_ID, .IsDeletable = False, .IsEditable = False, .IsViewable = False}
        oFolder.Lists.AddList(oList)

        Return oFolder
    End Function

    Public Function AddMySymbolsList(ByVal sListName As String) As CSymbolList
        Const sPROC As String = "AddMySymbol"
        Dim oList As CSymbolList

        ' A list with the same name is returned as is instead of creating a duplicate. The new
        ' list gets no database row here.
        oList = FindListByName(sListName)
        If oList IsNot Nothing Then Return oList

        oList = New CSymbolList(sListName, MYSYMBOLS_FOLDER_ID)
        ' Decrements before use: starting from -3, the new list's ListID and FolderLookupID both
        ' become "-4".
        mnLastMySymbolsId -= 1
        oList.ListID = mnLastMySymbolsId.ToString
        oList.FolderLookupID = oList.ListID
        oList.SetDefaultProperties(enuListType.Top)
        oList.IsDeletable = True
        oList.IsAlwaysAnalyzed = True
        oList.IsEditable = False
        ' Requires the My Symbols folder ("0") to be in Folders; otherwise the CType result is
        ' Nothing and AddList throws.
        CType( _
            FindFolderByID(Nothing, MYSYMBOLS_FOLDER_ID), CSymbolListFolder).Lists.AddList(oList)

        Return oList
    End Function

    ''' <summary>
    ''' Unlike AddFolder, this folder is not written to the database.
    ''' </summary>
    Public Function CreateMyCustomGroupsFolder() As CSymbolListFolder
        Return New CSymbolListFolder(MYGROUPS_FOLDER_NAME) With {.FolderID = MYGROUPS_FOLDER_ID, .IsDeletable = False, .IsEditable = False, .IsViewable = False}
    End Function

    Public Function CreateOmniVestFolder() As CSymbolListFolder
        Return New CSymbolListFolder(OMNIVEST_FOLDER_NAME) With {.FolderID = OMNIVEST_FOLDER_ID, .IsDeletable = False, .IsEditable = False, .IsViewable = False}
    End Function

#End Region

#Region " Static Lists "

    Public Function CopySymbolsToStaticList(ByVal oSourceList As CSymbolList, ByVal oDestList As CSymbolList) As Boolean
    End Function

    Friend Function GetStaticListSymbols(ByVal oList As CSymbolList, ByVal bTopMembersOnly As Boolean, ByRef atSymbols() As TypeSymbol, ByRef nNumSymbols As Integer) As Boolean
    End Function

    <CLSCompliant(False)> _
    Public Sub GetSymbolsDAO(ByVal oDBDAO As DAO.Database, ByVal nType As CallaRo.enuSymbolType, ByVal sFilter As String, ByRef atSymbols() As TypeSymbol, ByRef nNumSymbols As Integer)
        Dim sSQL As String
        Dim oRS As DAO.Recordset

        ' The outputs are reset first, so a failure before the loop leaves the caller with an
        ' empty array and a count of zero.
        nNumSymbols = 0
        ReDim atSymbols(-1)

        If nType = CallaRo.enuSymbolType.SCANNABLE Then
            ' For scannable symbols, a LEFT JOIN to ScanSymbols adds both sets of group codes.
            ' Symbols with no ScanSymbols row still appear, with those columns Null.
            sSQL = "SELECT Symbols.Symbol, Symbols.Country, Symbols.Type, Symbols.Exchange, MGSECT, MG_IG2, MG_IG3, ZGSector, ZGGroup, ZGSubGroup " &
                    " FROM [Symbols] LEFT JOIN [ScanSymbols] ss ON Symbols.Symbol=ss.Symbol AND Symbols.Country=ss.Country AND Symbols.Type=ss.SymbolType " &
                    "WHERE (" & sFilter & ") AND (Status='A')"
        Else
            sSQL = "SELECT Symbol, Country, Type, Exchange FROM [Symbols] " &
                    "WHERE (" & sFilter & ") AND (Status='A')"
        End If

        oRS = oDBDAO.OpenRecordset(sSQL, _
                                   DAO.RecordsetTypeEnum.dbOpenForwardOnly, _
                                   DAO.RecordsetOptionEnum.dbReadOnly)
        Try
            ' The initial size comes from RecordCount, which for a DAO forward-only recordset may
            ' be below the final row count, so the loop grows the array in steps of 2048. Example:
            ' RecordCount 1 with 5000 rows grows the array to 2050, then 4099, then 6148, and the
            ' final trim leaves 5000.
            ReDim atSymbols(oRS.RecordCount - 1)
            With oRS

                Do While Not .EOF
                    If nNumSymbols >= atSymbols.Length Then
                        ReDim Preserve atSymbols(nNumSymbols + 2048)
                    End If

                    atSymbols(nNumSymbols).sSymbol = CStr(.Fields("Symbol").Value)
                    atSymbols(nNumSymbols).sCountry = CStr(.Fields("Country").Value)
                    atSymbols(nNumSymbols).nType = CType(.Fields("Type").Value, CallaRo.enuSymbolType)
                    ' A Null exchange becomes an empty string; the name is always left blank.
                    atSymbols(nNumSymbols).sExchange = CStr(modDBUtils.ScreenForNull(.Fields("Exchange").Value, ""))
                    atSymbols(nNumSymbols).sName = ""
                    ' Only scannable queries select the group columns. Other symbol types keep
                    ' their sector, group and subgroup fields unset.
                    If nType = CallaRo.enuSymbolType.SCANNABLE Then
                        ' The flag on goGlobals chooses which code set to read. A non-empty code
                        ' gets the prefix "ZG" or "MG" (for example "12" becomes "ZG12") so the
                        ' two schemes stay distinct; empty codes stay empty.
                        If goGlobals.ZacksGroupData = True Then
                            atSymbols(nNumSymbols).sSector = CStr(modDBUtils.ScreenForNull(.Fields("ZGSector").Value, ""))
                            If atSymbols(nNumSymbols).sSector.Length > 0 Then atSymbols(nNumSymbols).sSector = "ZG" & atSymbols(nNumSymbols).sSector
                            atSymbols(nNumSymbols).sGroup = CStr(modDBUtils.ScreenForNull(.Fields("ZGGroup").Value, ""))
                            If atSymbols(nNumSymbols).sGroup.Length > 0 Then atSymbols(nNumSymbols).sGroup = "ZG" & atSymbols(nNumSymbols).sGroup

                            atSymbols(nNumSymbols).sSubGroup = CStr(modDBUtils.ScreenForNull(.Fields("ZGSubgroup").Value, ""))
                            If atSymbols(nNumSymbols).sSubGroup.Length > 0 Then atSymbols(nNumSymbols).sSubGroup = "ZG" & atSymbols(nNumSymbols).sSubGroup
                        Else
                            atSymbols(nNumSymbols).sSector = CStr(modDBUtils.ScreenForNull(.Fields("MGSECT").Value, ""))
                            If atSymbols(nNumSymbols).sSector.Length > 0 Then atSymbols(nNumSymbols).sSector = "MG" & atSymbols(nNumSymbols).sSector
                            atSymbols(nNumSymbols).sGroup = CStr(modDBUtils.ScreenForNull(.Fields("MG_IG2").Value, ""))
                            If atSymbols(nNumSymbols).sGroup.Length > 0 Then atSymbols(nNumSymbols).sGroup = "MG" & atSymbols(nNumSymbols).sGroup

                            atSymbols(nNumSymbols).sSubGroup = CStr(modDBUtils.ScreenForNull(.Fields("MG_IG3").Value, ""))
                            If atSymbols(nNumSymbols).sSubGroup.Length > 0 Then atSymbols(nNumSymbols).sSubGroup = "MG" & atSymbols(nNumSymbols).sSubGroup
                        End If
                    End If
                    nNumSymbols += 1
                    .MoveNext()
                Loop
            End With
        Finally
            ' The recordset is closed even when reading a field throws.
            oRS.Close()
        End Try

        ' Trims the spare capacity left by the block growth. With zero rows both lengths are 0 and
        ' the array is left as it is.
        If atSymbols.Length <> nNumSymbols Then
            ReDim Preserve atSymbols(nNumSymbols - 1)
        End If
    End Sub
#End Region

#Region " Analysis "

    Friend Function AnalyzeAllLists(ByVal bMarkedAnalyzeOnly As Boolean, ByVal bCustomOnly As Boolean, ByVal progressForm As frmBatchDownload) As Boolean
        Const sPROC As String = "AnalyzeAllLists"
        Dim nTotalListsToAnalyze As Integer
        Dim fProgressOverall As Single
        Dim fExtraProgressForEachList As Single

        Dim oList As CSymbolList
        Dim oFolder As CSymbolListFolder

        ' The counting pass runs only when a progress form is given. It applies the same filters
        ' as the work loop, so the remaining progress is split evenly across the lists actually
        ' analyzed.
        If progressForm IsNot Nothing Then
            For Each oFolder In Me.moSymbolListFolders
                For Each oList In oFolder.Lists
                    If bMarkedAnalyzeOnly AndAlso Not oList.IsAnalyzed Then Continue For
                    If bCustomOnly AndAlso oList.ListType <> enuListType.Custom Then Continue For
                    nTotalListsToAnalyze += 1
                Next
            Next

            ' Only with a progress form does an empty selection return False early, which also
            ' skips the final refresh. Without a form the method returns True even when no list
            ' matched.
            If nTotalListsToAnalyze = 0 Then Return False
            fProgressOverall = progressForm.ProgressOverall

            ' Example: with overall progress at 40 and 12 lists, each list adds 5 points, ending
            ' at 100.
            fExtraProgressForEachList = CSng((100 - progressForm.ProgressOverall) / nTotalListsToAnalyze)
        End If

        For Each oFolder In Me.moSymbolListFolders
            For Each oList In oFolder.Lists
                If bMarkedAnalyzeOnly AndAlso Not oList.IsAnalyzed Then Continue For
                If bCustomOnly AndAlso oList.ListType <> enuListType.Custom Then Continue For
                SetStatusMessage(progressForm, TL("Calculating %1 list...", oList.ListName))

                ' Forced and compiled, without per-list progress. The error text goes into a
                ' temporary created for the literal argument and is not kept.
                AnalyzeList(oList, True, True, False, "")

                If progressForm IsNot Nothing Then
                    fProgressOverall += fExtraProgressForEachList
                    ' The total is accumulated as a Single and rounded only for display, so
                    ' fractional steps such as 60/7 per list are not lost.
                    SetProgressOverall(progressForm, CInt(fProgressOverall))
                End If


            Next
        Next

        ' Rebuilds the SQL of list "1" once more after every list has run.
        UpdateAllAnalyzedList()

        Return True
    End Function

    Public Function AnalyzeList(ByVal oSymbolList As CSymbolList, _
                                ByVal bForce As Boolean, _
                                ByVal bCompile As Boolean, _
                                ByVal bShowProgress As Boolean, _
                                ByRef sErrors As String) As Boolean

        Dim bDummy As Boolean
        ' Forwards with rule index -1 and passes a literal for the ByRef current-rule flag, so
        ' that outcome and the sort-rule outcome are both dropped.
        Return AnalyzeList(oSymbolList, bForce, bCompile, sErrors, -1, bShowProgress, False, bDummy)

    End Function

    Public Function AnalyzeList(ByVal oSymbolList As CSymbolList, _
                                ByVal bForce As Boolean, _
                                ByVal bCompile As Boolean, _
                                ByRef sErrors As String, _
                                ByVal nCurrentRuleIndex As Integer, _
                                ByVal bShowProgress As Boolean, _
                                ByRef bCurrentRuleFailed As Boolean, _
                                ByRef bSortRuleFailed As Boolean) As Boolean

        Const sPROC As String = "AnalyzeList"
        Dim dLatestLastUpdate As Date
        Dim bResult As Boolean

        ' The latest data date for scannable symbols of the global country; it decides staleness
        ' and is stamped on the list.
        dLatestLastUpdate = goDBCD.LastUpdatedDate(ModDataGlobal.GlobalCountry, CallaRo.enuSymbolType.SCANNABLE)
        ' When not forced, a list whose LastCalculated compares equal to or later than the latest
        ' data date is skipped, and True is returned without compiling.
        If Not bForce AndAlso CompareDates(oSymbolList.LastCalculated, dLatestLastUpdate) >= 0 Then Return True

        If bCompile Then
            ' The value returned is the compile result; without compilation it is True.
            bResult = oSymbolList.Compile(sErrors, nCurrentRuleIndex, bCurrentRuleFailed, bSortRuleFailed)
        Else
            bResult = True
        End If
        ' Actually perform the analysis.

        If oSymbolList.ListID <> ALL_ANALYZED_LIST_ID Then 'Do not analyze if this is the all analyzed list
            ' List "1" skips evaluation and date stamping entirely, because its content comes from
            ' the SQL that UpdateAllAnalyzedList builds.
            oSymbolList.Evaluate(bShowProgress)
            ' Stamps the data date rather than the current time, so later non-forced calls skip
            ' this list until newer data arrives.
            SetListLastCalculated(oSymbolList, dLatestLastUpdate)
            UpdateOmniScript(oSymbolList, True)
            ' Only analyzed lists trigger a rebuild of the SQL of list "1", so each analyzed list
            ' in AnalyzeAllLists causes one rebuild.
            If oSymbolList.IsAnalyzed Then UpdateAllAnalyzedList()
        End If

        Return bResult
    End Function

#End Region

#Region " All Analyzed List "

    ''' <summary>
    ''' Requires list "1" to be present in Folders, because the FindListByID result is used without
    ''' a Nothing check.
    ''' </summary>
    Public Sub UpdateAllAnalyzedList()
        'The ID for the all analyzed list is 1
        'The aaSQL is always the SQL of the list with ID 1
        'The name and ID of this list should never change, to ensure that it is alwasys the same
        'across the watch lists, lists, search, and scan tabs.

        FindListByID(Me.Folders, ALL_ANALYZED_LIST_ID).SQLText = GetScanListsAnalyzedSQL()
    End Sub

    ''' <summary>
    ''' Clears the analyzed flag of the lists, then sets it again for the lists
    ''' marked as analyzed in the profile lists recordset.
    ''' </summary>
    Public Sub SetListsAnalyzedFlag()
        Dim oList As CSymbolList
        Dim colLists As CSymbolListCollection

        colLists = GetLists(True, "")
        For Each oList In colLists
            ' List "1" and always-analyzed lists keep their flags; every other list starts cleared
            ' before the profile rows are applied.
            If oList.ListID <> ALL_ANALYZED_LIST_ID AndAlso Not oList.IsAlwaysAnalyzed Then oList.IsAnalyzed = False
        Next

        ' BOF and EOF both True means no profile rows, so every other list stays unanalyzed. The
        ' recordset must already be open, which InitializeProfile ensures.
        If mrsProfileLists.BOF And mrsProfileLists.EOF Then Return

        ' Rewinds first, because earlier use may have left the shared recordset at any position.
        mrsProfileLists.MoveFirst()
        While Not mrsProfileLists.EOF
            If CBool(mrsProfileLists.Fields("IsAnalyzed").Value) Then
                oList = FindListByID(Me.Folders, CStr(mrsProfileLists.Fields("ListId").Value))
                ' Profile rows whose ListId has no list in the current tree are ignored.
                If oList IsNot Nothing Then
                    oList.IsAnalyzed = True
                End If
            End If
            mrsProfileLists.MoveNext()
        End While
    End Sub

#End Region

#Region " Symbol List Folders "

    Public Sub SetListLastCalculated(ByVal oList As CSymbolList, _
                          ByVal dLastCalculated As Date)

        ' An unchanged date causes no database write.
        If oList.LastCalculated = dLastCalculated Then Return

        oList.LastCalculated = dLastCalculated

        ' The date is written as US-formatted text into LastCalculated2. ListId is placed
        ' unquoted, so the ID text must form a numeric literal.
        Me.DAOSystemLists.Execute(String.Format("UPDATE [Lists] SET [LastCalculated2]='{0}' WHERE [ListId]={1}", DateFormatToUS(dLastCalculated), oList.ListID))

    End Sub
#End Region

#Region " Folder and List Save/Recovery "

    Public Function AddFolder(ByVal colFolders As CSymbolListFolderCollection) As CSymbolListFolder
        Const sPROC As String = "AddFolder"
        ' Passing Nothing adds the folder at the top level (see the private overload). The new
        ' folder gets a fresh name and ID and is editable, deletable and viewable.
        Return AddFolder(colFolders, _
                         FindNewFolderName(colFolders, ""), _
                         Convert.ToString(GetNewID(False, enuListType.Custom)), True, True, True)
    End Function

    Private Function AddFolder(ByVal colFolders As CSymbolListFolderCollection, _
                               ByVal sFolderName As String, _
                               ByVal sFolderID As String, _
                               ByVal bIsEditable As Boolean, _
                               ByVal bIsDeletable As Boolean, _
                               ByVal bIsViewable As Boolean) As CSymbolListFolder

        Const sPROC As String = "AddFolder"

        Dim oFolder As CSymbolListFolder

        If colFolders Is Nothing Then colFolders = Me.Folders

        oFolder = New CSymbolListFolder(sFolderName)
        oFolder.FolderID = sFolderID
        oFolder.IsEditable = bIsEditable
        oFolder.IsDeletable = bIsDeletable
        oFolder.IsViewable = bIsViewable

        ' The database row comes first. Only after it succeeds is the folder added to the
        ' collection, and the object the collection returns is handed back. On failure the result
        ' is Nothing and nothing is added.
        If AddFolderToDB(oFolder) Then
            oFolder = colFolders.AddFolder(oFolder)
            Return oFolder
        End If

        Return Nothing
    End Function

    Public Function AddFolderToDB(ByVal oFolder As CSymbolListFolder) As Boolean
        Const sPROC As String = "AddFolderToDB"
        Dim sSQL As String

        ' The folder name is SQL-escaped and used for both FolderName and Description. The
        ' booleans are formatted as True/False, which Jet reads as boolean literals.
        sSQL = _
            String.Format("INSERT INTO {0} ([FolderID],[FolderName],[IsEditable],[IsViewable],[IsDeletable],[Description]) " & _
                          "VALUES ({1},'{2}',{3},{4},{5},'{2}')", _
                          Me.msSQLSymbolFolderTable, oFolder.FolderID, modDBUtils.SQLFixup(oFolder.FolderName), oFolder.IsEditable, oFolder.IsViewable, oFolder.IsDeletable)

        ' Always passes the System list type, whatever the folder holds.
        If UpdateDBWithListInfo(sSQL, enuListType.System) Then
            Return True
        End If

        Return False
    End Function

    Public Function AddNewSymbolListToDB(ByVal oSymbolList As CSymbolList) As Boolean
        Dim sSQL As String = ""

        ' ListID also fills ParentListID. FolderLookupID and TotalCount start at 0, and the name
        ' doubles as Description. Flags go through CInt, so True is written as -1. LastEdited is a
        ' Jet #date# literal in US format. Lists that are not query-based store "0=1", a condition
        ' no row satisfies.
        sSQL = _
            String.Format("INSERT INTO [{0}] " & _
                          "([ListID]," & _
                          "[FolderID]," & _
                          "[FolderLookupID]," & _
                          "[ParentListID]," & _
                          "[ListName]," & _
                          "[Description]," & _
                          "[IsEditable]," & _
                          "[IsViewable]," & _
                          "[IsDeletable]," & _
                          "[IsAnalyzed]," & _
                          "[IsAlwaysAnalyzed]," & _
                          "[IsQueryBased]," & _
                          "[BasedOn]," & _
                          "[TotalCount]," & _
                          "[Periodicity]," & _
                          "[Compression]," & _
                          "[LastEdited]," & _
                          "[SQLText]) " & _
                          "VALUES ({1},{2},0,{1},'{3}','{3}',{4},{5},{6},{7},{8},{9},'{10}',0,{11},{12},#{13}#,'{14}')", _
                          Me.msSQLSymbolListTable, oSymbolList.ListID, _
                          oSymbolList.FolderID, _
                          modDBUtils.SQLFixup(oSymbolList.ListName), _
                          CInt(oSymbolList.IsEditable), _
                          CInt(oSymbolList.IsViewable), _
                          CInt(oSymbolList.IsDeletable), _
                          CInt(oSymbolList.IsAnalyzed), _
                          CInt(oSymbolList.IsAlwaysAnalyzed), _
                          oSymbolList.IsQueryBased, _
                          modDBUtils.SQLFixup(oSymbolList.BasedOn), _
                          CInt(oSymbolList.Periodicity), _
                          oSymbolList.Compression, _
                          modDBUtils.DateFormatToUS(Now), _
                          If(oSymbolList.IsQueryBased, modDBUtils.SQLFixup(oSymbolList.SQLTextBasic), "0=1") _
                          )

        If Not UpdateDBWithListInfo(sSQL, oSymbolList.ListType) Then
            Return False
        End If

        ' The profile analyzed flag is written only outside server scans and while a profile is
        ' open. If it fails, False is returned even though the list row has already been inserted.
        If Not gbServerScans AndAlso msUserDatabase.Length <> 0 Then
            If Not SetProfileListAnalyzed(oSymbolList.ListID, oSymbolList.IsAnalyzed) Then Return False
        End If

        Return True
    End Function

    Public Function AddSymbolList(ByVal oFolder As CSymbolListFolder, _
                                  ByVal nListType As enuListType, _
                                  ByVal sListId As String) As CSymbolList
        Const sPROC As String = "AddSymbolList"
        Dim oSymbolList As CSymbolList
        ' The default name is looked up before the folder check, so it is computed even when the
        ' method returns Nothing.
        Dim sNameDefault As String = GetDefaultListName(nListType)

        If oFolder Is Nothing Then
            Return Nothing
        End If

        'We fist build the list with a temp ID, so that we can add to the DB

        oSymbolList = New CSymbolList(FindNewListName(sNameDefault, False), oFolder.FolderID)
        ' Snapshots reuse the caller's sListId; every other type gets a fresh ID from GetNewID.
        If nListType = enuListType.SnapShot Then
            'We want to use the sListId of the original sector list as the ID for the snapshot,
            'so that the symbol history coresponds to the symbol history of the original list
            oSymbolList.ListID = sListId
        Else
            oSymbolList.ListID = Convert.ToString(GetNewID(True, nListType))
        End If
        oSymbolList.SetDefaultProperties(nListType)

        ' Snapshots get no database row here. For other types the insert must succeed before the
        ' list joins the folder; otherwise Nothing is returned and the folder is left unchanged.
        If nListType <> enuListType.SnapShot AndAlso Not AddNewSymbolListToDB(oSymbolList) Then
            Return Nothing
        End If


        oFolder.Lists.AddList(oSymbolList)
        Return oSymbolList
    End Function
#End Region


End Class
