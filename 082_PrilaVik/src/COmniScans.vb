Option Explicit On

Imports System.IO
Imports System.Windows.Forms
Imports CallaRo
Imports PelviLix
Imports CALMEVIA

''' <summary>
''' COM-visible class. Its class, interface and event GUIDs identify it to COM clients, so changing
''' them breaks existing registrations.
''' </summary>
<ComClass("6CC841BE-0487-4C6E-ABD0-33285165BB0A", "4CF50886-B7D9-427B-B476-0F4FC1B701AD", "50EC926B-586F-49F4-8D8C-3EB938C27977")> _
Public Class COmniScans
    Implements CallaRo.IOmniScans

    Private mfrmStatus As frmBatchDownload
    Private mfrmGTSettings As frmGroupTraderSettings
    Private mbInitialized As Boolean
    Private mbIsCorrupted As Boolean
    ''' <summary>
    ''' Set by the status form's cancel callback and read by the history file through
    ''' ProcessIsCancelled.
    ''' </summary>
    Private mbUserAbort As Boolean
    Private moFundamentalsCache As CFundamentalDataCache = New CFundamentalDataCache

    Public Sub Initialize(ByVal sProfileDatabase As String, ByVal nSymbolType As CallaRo.enuSymbolType, ByVal bMaintenance As Boolean) Implements CallaRo.IOmniScans.Initialize
        ' Tears down any earlier initialization first, so calling Initialize again starts from a
        ' clean state.
        Terminate()
        gsProfileDatabase = sProfileDatabase

        'verify OmniData database name and renaming for another location.
        ' If the OSD file exists there (or don't exist in both locations).
        gsCountry = "US"
        gnSymbolType = nSymbolType
        Dim osdOSC As CClientDatabase
        Dim sOldOSD As String = gsRootPath & "\" & gsCountry & "\~" & SymbolTypeToList(nSymbolType) & ".osd"
        Dim sNewOSD As String = gsRootPath & "\" & gsCountry & "\_" & SymbolTypeToList(nSymbolType) & ".osd"
        ' Moves the "~" database to the "_" name only when the "_" file does not exist yet. A
        ' rename failure is logged, and initialization continues.
        If Not System.IO.File.Exists(sNewOSD) AndAlso System.IO.File.Exists(sOldOSD) Then
            Try
                RenameFile(sOldOSD, sNewOSD, 3)
            Catch ex As Exception
                LogError(ex, Err.Number, Err.Description, False)
            End Try
        End If
        ' Application database and executables.
        InitializeDataGlobals(bMaintenance, False)
        gbOmniScanInstalled = IsInstalled
        If gbOmniScanInstalled Then
            ' If we have OmniData or the database is corrupted.
            If String.Compare(GlobalCountry, "US", True) = 0 Then
                osdOSC = goDBCD.GetSymbolsDatabase("US", nSymbolType)
                ' A freshly installed original database is entitled without a check. Otherwise
                ' pending INI entitlement overrides are applied first, so the check reads their
                ' result.
                If osdOSC.IsOriginalDatabase Then
                    gbOmniScanEntitled = True
                Else
                    ChangeEntitlementsSettings()
                    gbOmniScanEntitled = osdOSC.IsEntitledForOmniScan(GetOmniScanProductName)
                End If
                Dim bIsUpdateNeeded As Boolean = False
                Dim dLastUpdated As Date
                'update the fundamental history table if it ever changed
                Using oIniFile As New CIni(AppPath() & "\Database\Stocks.otd", "Ini")
                    dLastUpdated = oIniFile.LoadData("DBInfo", "FundamentalsHistoryLastUpdated", #1/1/1900#)
                    ' The history table is copied from Stocks.otd only when the date stamped in
                    ' its INI section is newer than the date recorded in the client database. The
                    ' new date is stored only after the copy succeeds.
                    If dLastUpdated > osdOSC.FundamentalsHistoryLastUpdated Then bIsUpdateNeeded = True
                End Using
                If bIsUpdateNeeded Then
                    goMouse.Busy()
                    Try
                        goProcess.ProcessMajor = TL("Importing fundamentals history...")
                        osdOSC.CopyTableFromExternalDB("FundamentalsHistory", AppPath() & "\Database\Stocks.otd")
                        osdOSC.FundamentalsHistoryLastUpdated = dLastUpdated
                        goProcess.ProcessMajor = TL("Fundamentals history sucessfully imported.")
                    Finally
                        goMouse.Done()
                    End Try
                End If
                bIsUpdateNeeded = False
                Using oIniFile As New CIni(AppPath() & "\Database\Stocks.otd", "Ini")
                    dLastUpdated = CDate(oIniFile.LoadData("ZacksRanking", "LastUpdated", #1/1/1900#))
                    If dLastUpdated > osdOSC.SubscriptionLastUpdated("ZacksRanking") Then bIsUpdateNeeded = True
                End Using
                If bIsUpdateNeeded Then
                    goMouse.Busy()
                    Try
                        osdOSC.CopyTableFromExternalDB("ZacksRanking", AppPath() & "\Database\Stocks.otd")
                        osdOSC.SubscriptionLastUpdated("ZacksRanking") = dLastUpdated
                    Finally
                        goMouse.Done()
                    End Try
                End If
            Else
                osdOSC = goDBCD.GetSymbolsDatabase(GlobalCountry, nSymbolType)
                If osdOSC Is Nothing Then
                    gbOmniScanInstalled = False
                End If
                gbOmniScanEntitled = gbOmniScanInstalled
            End If
            ' The corrupted flag is set before InitializeOmniScans and cleared only when it
            ' succeeds. A failure or exception leaves the database reported as corrupted.
            mbIsCorrupted = True
            If InitializeOmniScans(nSymbolType, True, True, bMaintenance) Then
                mbIsCorrupted = False

                If osdOSC.IsOriginalDatabase Then
                    If goDBCD.IsDatabaseInstalled(gsCountry, nSymbolType, True) AndAlso Not osdOSC.OmniScansListsRestored Then
                        If goSymbolListManager.OmniScanBackupExists(False) Then
                            Try
                                Dim bot As MsgBoxResult
                                ' Automated test runs answer Yes without showing a dialog, so they
                                ' never block on user input.
                                If goGlobals.AutoTesting Or CIni.LoadStringBooleanFromIni(gsDalrizaINI, "Internal", "AutoTest", False) Then
                                    bot = MsgBoxResult.Yes
                                Else
                                    bot = MsgBox(TL("Would you like to restore your OmniScans lists from the automatic backup?"), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, TL("OmniScans Lists Restore"))
                                End If
                                If bot = MsgBoxResult.Yes Then
                                    goSymbolListManager.RestoreFromBackup(False, True, False, True, True, False)
                                End If
                            Finally
                                ' Marked restored in Finally, so the prompt is offered only once
                                ' per database, even if the user declines or the restore throws.
                                osdOSC.OmniScansListsRestored = True
                            End Try
                        End If
                    End If
                End If
            Else
                gbOmniScanInstalled = False
                gbOmniScanEntitled = False
                ' On failure the fundamentals date is reset to the 1/1/1900 sentinel, and both
                ' flags are cleared.
                goDBCD.FundamentalsDate("US", enuSymbolType.Stock) = #1/1/1900#
            End If
        Else
            gbOmniScanEntitled = False
        End If
        ' Saved scans are imported only when the US stock database is installed.
        If gbOmniScanInstalled AndAlso CFileDatabase.IsDatabaseInstalled(gsRootPath, "US", enuSymbolType.Stock, True) Then
            ImportScansFromImportFolder(AppPath() & "\ScanImports")
        End If
        mbInitialized = True
    End Sub

    Private Sub ImportScansFromImportFolder(ByVal sPath As String)
        Try
            If Not Directory.Exists(sPath) Then
                Return
            End If
            Dim oFolder As CSymbolListFolder = goSymbolListManager.FindFolderByID(Nothing, "-1")
            Dim asFiles() As String = Directory.GetFiles(sPath)
            If asFiles Is Nothing OrElse asFiles.Length = 0 Then
                Return
            End If
            For Each sFile As String In asFiles
                Try
                    If goSymbolListManager.ImportScanFromFile(oFolder, sFile, False) Is Nothing Then
                        Log("Failed to import the OmniScan from " & sFile)
                    End If
                Catch ex As Exception
                    LogError(ex, Err.Number, Err.Description, True)
                Finally
                    ' Each file is deleted whether the import succeeded, returned Nothing or
                    ' threw, so a failed file is not retried on the next start.
                    File.Delete(sFile)
                End Try
            Next
        Catch ex As Exception
            LogError(ex, Err.Number, Err.Description, True)
        End Try
    End Sub

    Public Sub Terminate()
        If mbInitialized Then
            TerminateOmniScans()
        End If
    End Sub

    Public Sub ReloadOmniVestLists()
        If goSymbolListManager IsNot Nothing Then
            goSymbolListManager.LoadOmniVest(Nothing)
        End If
    End Sub

    Public Function UpdateLists(ByVal nSymbolType As CallaRo.enuSymbolType, ByVal bTechnical As Boolean, ByVal bFundamental As Boolean, _
                        ByVal bSelectedOnly As Boolean) As Boolean
        If Not gbOmniScanEntitled Then
            Return False
        End If

        ' The abort flag is cleared before the status form opens, so a cancel from a previous run
        ' does not stop this one.
        mbUserAbort = False
        mfrmStatus = New frmBatchDownload

        Try
            SetParent(mfrmStatus.Handle, gnAppWindow)
            mfrmStatus.Initialize(TL("OmniScan Update"), AddressOf AbortListsUpdate)
            CenterWindow(mfrmStatus.Handle, gnAppWindow, True)
            MoveToLeftOfFL(gnFLAppWindow, mfrmStatus.Handle)
            mfrmStatus.Show()
            mfrmStatus.Refresh()

            mfrmStatus.SetStatusMessage(TL("Updating OmniScan Lists..."))
            mfrmStatus.SetProgressFile(0)
            goOneHistoryFile.InitializeStatus(AddressOf OnFileStatus, AddressOf OnFileProgress, AddressOf ProcessIsCancelled, AddressOf EnableCancel)
            ' The overall bar is 5 after setup and 10 after the technical scans are initialized.
            ' Analysis then adds up to 90, so a full run ends at 100.
            mfrmStatus.SetProgressOverall(5)

            'get technical ranks populated (floats)
            If Not goTechnicalScans.IsInitialized Then
                goTechnicalScans.Initialize(True)
            End If
            mfrmStatus.SetProgressOverall(10)

            ' Analyze the lists.
            Dim bResult As Boolean = AnalyzeSymbolLists(nSymbolType, bSelectedOnly, False, bTechnical, bFundamental, True, Nothing, 90, mfrmStatus)
            If gctlOmniScans IsNot Nothing Then
                gctlOmniScans.Reload()
            End If
            Return bResult
        Finally
            ' The form is always closed and cleared. The file-status callbacks check for Nothing,
            ' so later calls from the history file do nothing.
            mfrmStatus.Terminate()
            mfrmStatus = Nothing
        End Try
    End Function

    Public Function FieldsLastUpdated() As Date
        ' Always reports the current time, not a stored date.
        Return Now
    End Function

    Public Function GetFields(ByRef atFields() As TypeOmniField) As Integer
        Return goFundamentalScans.GetFields(atFields)
    End Function

    <CLSCompliant(False)> _
    Public Function GetScanListsAnalyzedSQL(ByVal dbProfile As dao.Database) As String _
        Implements CallaRo.IOmniScans.GetScanListsAnalyzedSQL
        ' Before Initialize completes these SQL getters return an empty string, not a query.
        If Not mbInitialized Then
            Return ""
        Else
            Return goSymbolListManager.GetScanListsAnalyzedSQL(dbProfile)
        End If
    End Function

    <CLSCompliant(False)> _
    Public Function GetStaticListsAnalyzedSQL(ByVal dbProfile As dao.Database) As String _
        Implements CallaRo.IOmniScans.GetStaticListsAnalyzedSQL
        If Not mbInitialized Then
            Return ""
        Else
            Return goSymbolListManager.GetStaticListsAnalyzedSQL()
        End If
    End Function

    <CLSCompliant(False)> _
    Public Function GetCustomGroupsAnalyzedSQL(ByVal dbProfile As dao.Database) As String
        If Not mbInitialized Then
            Return ""
        Else
            Return goSymbolListManager.GetCustomGroupsAnalyzedSQL()
        End If
    End Function

    Public Function GetPositionsAnalyzedSQL() As String Implements CallaRo.IOmniScans.GetPositionsAnalyzedSQL
        If Not mbInitialized Then
            Return ""
        Else
            Return goSymbolListManager.GetPositionsListsAnalyzedSQL()
        End If
    End Function

    Public Function ListIdFromListName(ByVal sListName As String) As String Implements CallaRo.IOmniScans.ListIdFromListName
        If goSymbolListManager Is Nothing Then
            Return String.Empty
        End If
        Dim oList As CSymbolList = goSymbolListManager.FindListByName(sListName)
        If oList Is Nothing Then
            Return String.Empty
        End If
        Return oList.ListID
    End Function

    Public Function GetLists(ByVal bAnalyzedOnly As Boolean) As CSymbolListFolderCollection
        If goSymbolListManager Is Nothing Then
            Return Nothing
        End If
        ' Analyzed-only returns new folder copies, so callers cannot change the manager's folders
        ' through them. Otherwise the manager's own collection is returned.
        If bAnalyzedOnly Then  ' Only return analyzed lists.
            Dim oFolders As New CSymbolListFolderCollection
            For Each oFolder As CSymbolListFolder In goSymbolListManager.Folders
                If oFolder.IsAnalyzed Then
                    Dim oCopy As New CSymbolListFolder(oFolder.FolderName)
                    oFolder.CopyTo(oCopy, bAnalyzedOnly)
                    oFolders.AddFolder(oCopy)
                End If
            Next
            Return oFolders
        Else
            Return goSymbolListManager.Folders
        End If
    End Function

    Public Function GetOmniScansLists(ByVal bSelectedOnly As Boolean) As System.Collections.Generic.List(Of IOmniScansList) _
        Implements IOmniScans.GetOmniScansLists
        Dim oFolders As CSymbolListFolderCollection = GetLists(bSelectedOnly)
        Dim oResultList As New System.Collections.Generic.List(Of IOmniScansList)
        For Each oFolder As CSymbolListFolder In oFolders
            For Each oList As CSymbolList In oFolder.Lists
                oResultList.Add(oList)
            Next
        Next
        Return oResultList
    End Function

    Public Function GetListsReferences(ByVal bAnalyzeOnly As Boolean, ByVal sBasedOn As String) As CSymbolListCollection
        Return goSymbolListManager.GetLists(bAnalyzeOnly, sBasedOn)
    End Function

    Public Function GetFolder(ByVal sFolderId As String, ByVal bAnalyzedOnly As Boolean) As CSymbolListFolder
        Dim oFolder As CSymbolListFolder = goSymbolListManager.FindFolderByID(Nothing, sFolderId)
        If oFolder Is Nothing Then
            Return Nothing
        End If
        Dim oCopy As New CSymbolListFolder(oFolder.FolderName)
        oFolder.CopyTo(oCopy, bAnalyzedOnly)
        Return oCopy
    End Function

    Public Function GetList(ByVal sListId As String, ByVal bAnalyzedOnly As Boolean) As CSymbolList
        ' Returns a copy. Use GetListReference for the manager's own instance.
        Dim oList As CSymbolList = goSymbolListManager.FindListByID(Nothing, sListId)
        If oList Is Nothing Then
            Return Nothing
        End If
        Dim oCopy As New CSymbolList(oList.ListName, oList.FolderID)
        oList.CopyTo(oCopy, bAnalyzedOnly)
        Return oCopy
    End Function

    Public Function FindListByName(ByVal sListId As String) As CSymbolList
        Return goSymbolListManager.FindListByName(sListId)
    End Function

    Public Function ConvertOmniScanListToEditableList(ByVal sListId As String, ByRef sNewListId As String) As Boolean
        Dim oList As CSymbolList = GetList(sListId, False)
        If oList Is Nothing Then
            System.Windows.Forms.MessageBox.Show(TL("OmniScan list not found."), TL("List Not Found"), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
            Return False
        End If
        ' Static lists are already editable, so they are refused. Other lists are duplicated, and
        ' the new ID comes back through sNewListId.
        If oList.ListType = IOmniScansList.enuListType.eStatic Then
            Windows.Forms.MessageBox.Show(TL("This OmniScan list is already an editable list."), TL("Already an Editable List"), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
            Return False
        End If
        Return goSymbolListManager.DuplicateMySymbolsList(oList, False, sNewListId)
    End Function

    Public Function GetListReference(ByVal sListId As String, ByVal bAnalyzedOnly As Boolean) As CSymbolList
        Dim oList As CSymbolList = goSymbolListManager.FindListByID(Nothing, sListId)
        If oList Is Nothing Then
            Return Nothing
        End If
        Return oList
    End Function

    Public Function GetListSymbols(ByVal sListId As String, ByRef atSymbols() As TypeSymbol, ByRef nNumSymbols As Integer) As Boolean
        Dim oList As CSymbolList = goSymbolListManager.FindListByID(Nothing, sListId)
        If oList Is Nothing Then
            Return False
        End If
        Return oList.GetSymbols(atSymbols, nNumSymbols, True)
    End Function

    Public Function GetListSymbolsEx(ByVal sListId As String, ByRef atSymbols() As tSymbol, ByRef nNumSymbols As Integer) As Boolean
        Dim oList As CSymbolList = goSymbolListManager.FindListByID(Nothing, sListId)
        Dim atSymbolsEx() As TypeSymbol

        If oList Is Nothing Then
            Return False
        End If
        If Not oList.GetSymbols(atSymbolsEx, nNumSymbols, True) Then
            Return False
        End If
        ' With zero symbols this creates an empty array, not Nothing.
        ReDim atSymbols(nNumSymbols - 1)
        For nSymbol As Integer = 0 To nNumSymbols - 1
            atSymbols(nSymbol).sSymbol = atSymbolsEx(nSymbol).sSymbol
            atSymbols(nSymbol).sCountry = atSymbolsEx(nSymbol).sCountry
            atSymbols(nSymbol).sExchange = atSymbolsEx(nSymbol).sExchange
            atSymbols(nSymbol).nSymbolType = atSymbolsEx(nSymbol).nType
            atSymbols(nSymbol).sSector = atSymbolsEx(nSymbol).sSector
            atSymbols(nSymbol).sGroup = atSymbolsEx(nSymbol).sGroup
            atSymbols(nSymbol).sSubGroup = atSymbolsEx(nSymbol).sSubGroup
        Next
        Return True
    End Function

    Public Function GetSubGroups(ByRef anSubGroupIDs() As Integer, ByRef anSubGroupNames() As String) As Integer
        If goFundamentalScans Is Nothing Then Return 0
        Return goFundamentalScans.GetSubGroups(anSubGroupIDs, anSubGroupNames)
    End Function

    Public Function GetGroups(ByRef anGroupIDs() As Integer, ByRef anGroupNames() As String) As Integer
        If goFundamentalScans Is Nothing Then Return 0
        Return goFundamentalScans.GetGroups(anGroupIDs, anGroupNames)
    End Function

    Public Function GetSectors(ByRef anSectorIDs() As Integer, ByRef anSectorNames() As String) As Integer
        If goFundamentalScans Is Nothing Then Return 0
        Return goFundamentalScans.GetSectors(anSectorIDs, anSectorNames)
    End Function

    ''' <summary>
    ''' Retrieves the lists of ETF family ids and names for the current OmniScan.
    ''' </summary>
    ''' <returns>Number of families returned or 0 in case of error.</returns>
    Public Function GetETFFamilies(ByRef anIDs() As Integer, ByRef asNames() As String) As Integer Implements CallaRo.IOmniScans.GetETFFamilies
        If goFundamentalScans Is Nothing Then Return 0
        Return goFundamentalScans.GetETFFamilies(anIDs, asNames)
    End Function

    ''' <summary>
    ''' Retrieves the lists of ETF category ids and names for the current OmniScan.
    ''' </summary>
    ''' <returns>Number of categories returned or 0 in case of error.</returns>
    Public Function GetETFCategories(ByRef anIDs() As Integer, ByRef asNames() As String) As Integer Implements CallaRo.IOmniScans.GetETFCategories
        If goFundamentalScans Is Nothing Then Return 0
        Return goFundamentalScans.GetETFCategories(anIDs, asNames)
    End Function

    Public Function IsFolderAnalyzed(ByVal sFolderId As String) As Boolean
        Dim oFolder As CSymbolListFolder = goSymbolListManager.FindFolderByID(Nothing, sFolderId)
        If oFolder Is Nothing Then
            Return False
        End If
        Return oFolder.IsAnalyzed
    End Function

    Public Function IsListAnalyzed(ByVal sListId As String) As Boolean
        Dim oList As CSymbolList = goSymbolListManager.FindListByID(Nothing, sListId)
        If oList Is Nothing Then
            Return False
        End If
        ' A list counts as analyzed when any child list is analyzed, even if the list itself is
        ' not.
        Return oList.IsAnalyzed Or oList.IsAnyChildAnalyzed
    End Function

    ''' <summary>
    ''' Returns the flag indicating if OmniScans is initialized.
    ''' </summary>
    Public ReadOnly Property IsInitialized() As Boolean Implements CallaRo.IOmniScans.IsInitialized
        Get
            Return mbInitialized
        End Get
    End Property

    ''' <summary>
    ''' Returns the flag to test that OmniScan Software is installed and that
    ''' data download subscriptions were purchased.
    ''' </summary>
    Public ReadOnly Property IsEntitledForOmniScans() As Boolean
        Get
            Return gbOmniScanEntitled
        End Get
    End Property

    ''' <summary>
    ''' Returns the date when entitlement check was last made.
    ''' </summary>
    Public ReadOnly Property LastEntitledDate() As Date
        Get
            If goDBCD Is Nothing Then
                ' 1/1/1900 is the sentinel for "no date", used throughout this class.
                Return #1/1/1900#
            End If
            Return goDBCD.LastOmniScanEntitledDate(gsCountry, gnSymbolType)
        End Get
    End Property

    ''' <summary>
    ''' Returns GMT time the stocks quotes were last updated.
    ''' </summary>
    Public Function QuotesLastUpdated(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Date _
       
        If goDBCD Is Nothing Then
            Return #1/1/1900#
        End If
        Return goDBCD.LastUpdatedDate(sCountry, nSymbolType)
    End Function

    ''' <summary>
    ''' Returns flag showing if OMNIScan is installed.
    ''' </summary>
    Public ReadOnly Property IsInstalled() As Boolean
        Get
            If goDBCD Is Nothing Then
                Return False
            End If
            Dim oClientDB As CClientDatabase
            oClientDB = goDBCD.GetSymbolsDatabase(gsCountry, gnSymbolType)
            If oClientDB Is Nothing Then
                Return False
            End If
            Return IsInstalled(oClientDB)
        End Get
    End Property

    Friend Shared ReadOnly Property IsInstalled(ByVal oDB As CClientDatabase) As Boolean
        Get
            Dim sVersion As String = oDB.Settings.LoadData("OmniScan", "Version", "")
            'we need to verify that the version is OKor different install from a beta.
            If sVersion.Length = 0 Then Return False
            ' System.Version throws on a malformed version string. Versions are compared component
            ' by component against the minimum, so "1.10" is newer than "1.9".
            Dim oVersion As New System.Version(sVersion)
            Return oVersion >= modCommDataFeed.OMNISCAN_VERSION_1
        End Get
    End Property

    Public ReadOnly Property ETFDataReady() As Boolean Implements CallaRo.IOmniScans.ETFDataReady
        Get
            If goSymbolListManager Is Nothing Then
                Return False
            End If
            Return goSymbolListManager.ETFDataReady
        End Get
    End Property

    Public Overloads Shared Function GetOmniScanStatus(ByVal oDB As CClientDatabase) As enuOmniScanStatus
        ' The order matters: an original database reports JustInstalled before any entitlement
        ' check is made.
        If Not IsInstalled(oDB) Then
            Return enuOmniScanStatus.enuNotInstalled
        ElseIf oDB.IsOriginalDatabase Then
            Return enuOmniScanStatus.enuJustInstalled
        ElseIf Not oDB.IsEntitledForOmniScan(GetOmniScanProductName) Then
            Return enuOmniScanStatus.enuNotEntitled
        Else
            Return enuOmniScanStatus.enuOK
        End If
    End Function

    Friend Overloads Shared Sub ChangeEntitlementsSettings()
        Const OMNISCAN As String = "OmniScan"
        Dim sVersion As String = GetOmniScanProductName()
        ' Integer.MinValue marks a missing key, so only an explicit value changes entitlement:
        ' nonzero grants it, and 0 revokes it.
        Dim nParam As Integer = LoadIntFromIni(gsDalrizaINI, OMNISCAN, sVersion, Integer.MinValue)
        If nParam = Integer.MinValue Then
            ' We don't need to get new entitlements.
            Return
        End If
        Dim oDB As CClientDatabase = goDBCD.GetSymbolsDatabase(gsCountry, gnSymbolType)
        If oDB Is Nothing Then
            Return
        End If
        oDB.IsEntitledForOmniScan(sVersion) = (nParam <> 0)
        Dim dLastEntitlementsGranted As Date = oDB.FundamentalsDate
        ' 1/1/1900 means no fundamentals date is recorded, so the last history date is used as the
        ' entitlement date instead.
        If dLastEntitlementsGranted = #1/1/1900# Then
            dLastEntitlementsGranted = oDB.LastHistDate
        End If
        oDB.LastOmniScanEntitledDate = dLastEntitlementsGranted
        ' The key is cleared after it is applied, so the override does not take effect again on a
        ' later start.
        SaveStringToIni(gsDalrizaINI, OMNISCAN, sVersion, Nothing)
    End Sub

    ''' <summary>
    ''' Flag indicating that DB is corrupted.
    ''' </summary>
    Public ReadOnly Property IsCorrupted() As Boolean
        Get
            Return mbIsCorrupted
        End Get
    End Property

    Public Function DatabasePath(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As String
        Return goDBCD.GetSymbolsDatabaseName(sCountry, nSymbolType)
    End Function

    Public Function GetComponentSymbols(ByVal oComponentSymbol As CNSSymbol, ByRef aoSymbols() As CNSSymbol, ByRef sFilter As String) As Integer
        InitializeDataGlobals(False, False)
        Dim osdSyD As CClientDatabase = goDBCD.GetSymbolsDatabase(oComponentSymbol.Country, oComponentSymbol.SymbolType)
        If osdSyD Is Nothing Then
            Return 0
        End If
        Dim tInfo As TypeHistoryInfo
        If Not osdSyD.GetSymbolInfo(oComponentSymbol.Symbol, tInfo) Then
            Return 0
        End If
        sFilter = GetComponentFilter(tInfo.tSymbol)
        If sFilter.Length = 0 Then
            Return 0
        End If
        Dim sSQL As String
        ' Weight exists only in the parent/ETF join with SymbolStats. Plain groups select a
        ' constant 0, so both queries return the same column set for the reader below.
        If goSecurity.AuthorizedGroupTrader3 AndAlso (tInfo.tSymbol.nClass And enuSymbolClass.Parent) <> 0 Then   ' Authorized to select ETFs - include Weight.
            sSQL = String.Format("SELECT [Symbols].[Symbol] As [Symbol], [Country], [Exchange], [Type], [Weight], [SymbolStats].[GCorr] AS [GCorr], [SymbolStats].[GBeta] AS [GBeta], [SymbolStats].[GRelStr] AS [GRelStr] FROM [Symbols] INNER JOIN [SymbolStats] ON [Symbols].[Symbol] = [SymbolStats].[Symbol] WHERE {0}", sFilter)
        Else   ' Member of a regular group - no "weight" in the statistic groups.
            sSQL = String.Format("SELECT [Symbol], [Country], [Exchange], [Type], 0 As [Weight], [GCorr], [GBeta], [GRelStr] FROM [Symbols] WHERE {0}", sFilter)
        End If
        Dim osdrOsc As System.Data.OleDb.OleDbDataReader = osdSyD.GetDataReaderEx(sSQL)
        Dim nNumSymbols As Integer
        ReDim aoSymbols(-1)
        Try
            While osdrOsc.Read
                ' The array grows 33 slots at a time: the first row sizes it to 33, and row 34
                ' sizes it to 66. It can end up longer than the count, so callers must use the
                ' return value, not aoSymbols.Length.
                If nNumSymbols >= aoSymbols.Length Then
                    ReDim Preserve aoSymbols(nNumSymbols + 32)
                End If
                aoSymbols(nNumSymbols) = New CNSSymbol
                aoSymbols(nNumSymbols).Initialize(CStr(osdrOsc("Symbol")), CStr(osdrOsc("Country")), CStr(osdrOsc("Exchange")), CType(osdrOsc("Type"), enuSymbolType))
                aoSymbols(nNumSymbols).Weight = If(IsDBNull(osdrOsc("Weight")), 0, CSng(osdrOsc("Weight")))
                aoSymbols(nNumSymbols).GCorr = If(IsDBNull(osdrOsc("GCorr")), 0, CSng(osdrOsc("GCorr")))
                aoSymbols(nNumSymbols).GBeta = If(IsDBNull(osdrOsc("GBeta")), 0, CSng(osdrOsc("GBeta")))
                aoSymbols(nNumSymbols).GRelStr = If(IsDBNull(osdrOsc("GRelStr")), 0, CSng(osdrOsc("GRelStr")))
                nNumSymbols += 1
            End While
        Finally
            osdrOsc.Close()
        End Try
        Return nNumSymbols
    End Function

    Public Function GetComponentFilter(ByVal sSymbol As String, ByVal sCountry As String, _
        ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As String
        InitializeDataGlobals(False, False)
        Dim osdSyD As CClientDatabase = goDBCD.GetSymbolsDatabase(sCountry, nSymbolType)
        If osdSyD Is Nothing Then
            Return ""
        End If
        Dim tInfo As TypeHistoryInfo
        If Not osdSyD.GetSymbolInfo(sSymbol, tInfo) Then
            Return ""
        End If
        Return GetComponentFilter(tInfo.tSymbol)
    End Function

    Public Function SymbolClass(ByVal sClass As String) As enuSymbolClass
        Return TypeSymbol.SymbolClassEnum(sClass)
    End Function

    Public Function IsGroupSymbolClass(ByVal sClass As String) As Boolean
        If goSecurity.AuthorizedGroupTrader3 Then
            Return (TypeSymbol.SymbolClassEnum(sClass) And (enuSymbolClass.Group Or enuSymbolClass.Parent)) <> 0
        Else
            Return (TypeSymbol.SymbolClassEnum(sClass) And enuSymbolClass.Group) <> 0
        End If
    End Function

    Public Function IsGroupSymbol(ByVal sSymbol As String, ByVal sCountry As String, _
        ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
        ByRef nSymbolClass As enuSymbolClass) As Boolean
        InitializeDataGlobals(False, False)
        ' Stays Stock when the symbol is not found.
        nSymbolClass = enuSymbolClass.Stock
        Dim tInfo As TypeHistoryInfo
        If Not goDBCD.GetSymbolInfo(sCountry, sSymbol, tInfo) Then
            Return False
        End If
        nSymbolClass = tInfo.tSymbol.nClass
        ' Status-group symbols always count as groups. Parent symbols count only with the
        ' GroupTrader3 authorization.
        If tInfo.tSymbol.nType = enuSymbolType.Statgroup Then
            nSymbolClass = nSymbolClass Or enuSymbolClass.Group
        End If
        If goSecurity.AuthorizedGroupTrader3 Then
            Return (nSymbolClass And (enuSymbolClass.Group Or enuSymbolClass.Parent)) <> 0
        Else
            Return (nSymbolClass And enuSymbolClass.Group) <> 0
        End If
    End Function

    Private Function GetComponentFilter(ByVal tSymbol As TypeSymbol) As String
        Dim sFilter As String = ""
        If tSymbol.nType = enuSymbolType.Statgroup Then
            ' Status-group symbols are decoded by position. For "ZG" the three-digit sector, group
            ' and subgroup codes sit at offsets 2, 5 and 8, so "ZG001002" gives "[ZGSector]=1 AND
            ' [ZGGroup]=2". CInt throws if a code is not numeric.
            Select Case tSymbol.sSymbol.Substring(0, 2).ToUpper
                Case "ZG"
                    If tSymbol.sSymbol.Length > 4 Then
                        sFilter = "[ZGSector]=" & CInt(tSymbol.sSymbol.Substring(2, 3))
                    End If
                    If tSymbol.sSymbol.Length > 7 Then
                        sFilter = sFilter & " AND [ZGGroup]=" & CInt(tSymbol.sSymbol.Substring(5, 3))
                    End If
                    If tSymbol.sSymbol.Length > 10 Then
                        sFilter = sFilter & " AND [ZGSubGroup]=" & CInt(tSymbol.sSymbol.Substring(8, 3))
                    End If
                Case "MG"
                    ' For "MG" the length alone picks the level: 5 uses a three-digit code, 4 a
                    ' two-digit code and 3 a single sector digit. Any other length gives no
                    ' filter.
                    Select Case tSymbol.sSymbol.Length
                        'the new MG works with three-digit IG3 code
                        Case 5
                            sFilter = "[MG_IG3]=" & tSymbol.sSymbol.Substring(2, 3)
                        Case 4
                            sFilter = "[MG_IG2]=" & tSymbol.sSymbol.Substring(2, 2)
                        Case 3
                            sFilter = "[MGSECT]=" & tSymbol.sSymbol.Substring(2, 1)
                    End Select
            End Select
        Else
            If (tSymbol.nClass And enuSymbolClass.Parent) <> 0 Then
                If goSecurity.AuthorizedGroupTrader3 Then
                    sFilter = "[ParentSymbol]='" & SQLFixup(tSymbol.sSymbol) & "'"
                End If
            ElseIf (tSymbol.nClass And enuSymbolClass.Group) <> 0 Then
                ' The tildes on both sides of the symbol keep one member symbol from matching a
                ' longer one that starts with the same letters.
                sFilter = "[MemberOf] LIKE '*~" & SQLFixup(tSymbol.sSymbol) & "~*'"
            End If
        End If
        ' Parentheses let callers combine the filter with other conditions. Only rows with Status
        ' 'A' are counted as components. An empty result means the symbol is not a group, and
        ' callers return no components.
        If sFilter.Length Then
            sFilter = "(" & sFilter & " AND [Status] = 'A')"
        End If
        Return sFilter
    End Function

    ''' <summary>
    ''' File end date.
    ''' </summary>
    Public Function CacheFileEndDate() As Date
        If goOneHistoryFile Is Nothing Then Return #1/1/1900#
        Return goOneHistoryFile.EndDate()
    End Function

    Public Sub SetCacheFileNumBars(ByVal nNumBars As Integer)
        ' Saved to the INI first, so the setting is kept even when no history file object exists.
        CIni.SaveStringToIni(gsDalrizaINI, "OmniScan", "NumBarsCached", Format(nNumBars))
        If goOneHistoryFile IsNot Nothing Then
            goOneHistoryFile.MaxNumBars = nNumBars
        End If
    End Sub

    Public Sub BackupCacheFile()
        If goOneHistoryFile IsNot Nothing Then
            goOneHistoryFile.BackupCacheFile()
        End If
    End Sub

    Public Sub RestoreCacheFile()
        If goOneHistoryFile IsNot Nothing Then
            goOneHistoryFile.RestoreCacheFile()
        End If
    End Sub

    Public Sub ReleaseCacheFileMemory(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType)
        If goOneHistoryFile IsNot Nothing Then
            goOneHistoryFile.Unload()
            ' The garbage collection is forced after unloading, so the cache memory is reclaimed
            ' now and not at some later collection.
            ForceGC()
        End If
    End Sub

    Public Function GetListFilter(ByVal sListID As String, ByVal bAnalyzedOnly As Boolean, ByRef bStaticList As Boolean, ByRef bListExists As Boolean) As String Implements CallaRo.IOmniScans.GetListFilter
        Dim oList As CSymbolList = GetList(sListID, bAnalyzedOnly)
        If oList Is Nothing Then
            bListExists = False
            Return Nothing
        End If
        bListExists = True
        ' Custom groups, static lists and OmniVest lists return their full SQL and are flagged
        ' static. Other lists return the active SQL. When the list is missing, bStaticList is left
        ' unchanged.
        If oList.IsCustomGroup Or oList.IsStatic Or oList.IsOmniVest Then
            bStaticList = True
            Return oList.SQLText
        Else
            bStaticList = False
            Return oList.SQLTextActive
        End If
    End Function

    Friend Sub ResetFundamentalsCache()
        If moFundamentalsCache IsNot Nothing Then
            moFundamentalsCache.Reset()
        End If
    End Sub

    Public Function GetFundamentalsSingle(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nFundamental As enuFundamentalHistoricalField, ByVal adDates() As Date, ByVal nNumRec As Integer) As Single() Implements CallaRo.IOmniScans.GetFundamentalsSingle

        If goDBCD Is Nothing OrElse Not goDBCD.IsDatabaseInstalled(sCountry, nSymbolType, False) Then
            ' With no database or no dates, a zero-filled array of nNumRec values is returned.
            ' nNumRec 0 gives an empty array.
            ReDim GetFundamentalsSingle(nNumRec - 1)
            Return GetFundamentalsSingle
        End If
        Dim oClientDB As CClientDatabase = goDBCD.GetSymbolsDatabase(sCountry, nSymbolType)
        If oClientDB Is Nothing Then
            ReDim GetFundamentalsSingle(nNumRec - 1)
            Return GetFundamentalsSingle
        End If
        If adDates Is Nothing OrElse adDates.Length = 0 Then
            ReDim GetFundamentalsSingle(nNumRec - 1)
            Return GetFundamentalsSingle
        End If

        'get last update if we need it
        Dim sField As String = GetFundamentalFieldString(nFundamental)
        Dim dLastUpdated As Date
        ' Rank fields are stamped with the ranking subscription date. All other fields use the
        ' fundamentals history date, so each kind expires on its own import.
        If nFundamental = enuFundamentalHistoricalField.ZacksRank OrElse nFundamental = enuFundamentalHistoricalField.IndustryRank Then
            dLastUpdated = goDBCD.SubscriptionLastUpdated(sCountry, nSymbolType, "ZacksRanking")
        Else
            dLastUpdated = goDBCD.FundamentalsHistoryLastUpdated(sCountry, nSymbolType)
        End If

        'check the cache function here, compare file update date to cache date
        Dim dCacheDate As Date
        ' Exchange is not part of the cache key. Entries are per symbol, country, type and field.
        Dim afValues() As Single = moFundamentalsCache.GetDataArraySingle(sSymbol, sCountry, "", nSymbolType, sField, adDates, nNumRec, dCacheDate)
        ' The cache is trusted only while its stamp equals the source's last-updated date exactly.
        ' Any new import makes the next call reread the database and re-stamp the entry.
        If dLastUpdated = dCacheDate Then
            Return afValues
        End If

        'must be a special cases to handle
        If nFundamental = enuFundamentalHistoricalField.EarningsDate OrElse nFundamental = enuFundamentalHistoricalField.EarningsDateBefore OrElse nFundamental = enuFundamentalHistoricalField.FinancialDaystoEarnings Then

            'special case for earnings dates
            Dim adValues() As Date = oClientDB.GetFundamentalsTypeDate(sSymbol, sField, adDates)

            'initialize data set storage
            ReDim afValues(adValues.Length - 1)

            'this pulls in the date and actually calculates the number of days left in the most
            Dim nChainID As Integer = 0
            For nIndex As Integer = 0 To adDates.Length - 1

                'on first pass deals with earnings dates that are before the comparison date
                If adValues(nChainID) <= #1/1/1900# Then
                    afValues(nIndex) = Single.MinValue
                    nChainID += 1
                    Continue For
                End If

                'on subsequent passes past all continuous dates that are bigger as well
                If adDates(nIndex) > adValues(nChainID) Then
                    nChainID = nIndex
                    afValues(nIndex) = CInt(DateDiff(DateInterval.Day, adDates(nIndex), adValues(nChainID)))
                Else
                    afValues(nIndex) = CInt(DateDiff(DateInterval.Day, adDates(nIndex), adValues(nChainID)))
                End If
            Next
        Else
            afValues = oClientDB.GetFundamentalsTypeSingle(sSymbol, nFundamental, sField, adDates)
        End If

        moFundamentalsCache.AddDataArraySingle(sSymbol, sCountry, "", nSymbolType, sField, adDates, nNumRec, afValues, dLastUpdated)
        Return afValues
    End Function

    Public Function GetFundamentalsDate(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nFundamental As enuFundamentalHistoricalField, ByVal adDates() As Date, ByVal nNumRec As Integer) As Date() Implements CallaRo.IOmniScans.GetFundamentalsDate

        'make sure we have a database
        If goDBCD Is Nothing OrElse Not goDBCD.IsDatabaseInstalled(sCountry, nSymbolType, False) Then
            ReDim GetFundamentalsDate(nNumRec - 1)
            Return GetFundamentalsDate
        End If

        'get database
        Dim oClientDB As CClientDatabase = goDBCD.GetSymbolsDatabase(sCountry, nSymbolType)
        If oClientDB Is Nothing Then
            ReDim GetFundamentalsDate(nNumRec - 1)
            Return GetFundamentalsDate
        End If

        'get metadata for the function
        Dim dLastUpdated As Date

        'zacks data is updated offline and only saved to the deposit file when all is complete
        'therefore it will always come from the file system not the deposit
        dLastUpdated = goDBCD.FundamentalsHistoryLastUpdated(sCountry, nSymbolType)

        Dim sField As String = GetFundamentalFieldString(nFundamental)

        'check the cache function here, compare file update date to cache date
        Dim dCacheDate As Date
        Dim adValues() As Date = moFundamentalsCache.GetDataArrayDate(sSymbol, sCountry, "", nSymbolType, sField, adDates, nNumRec, dCacheDate)
        ' Both checks are required: a missing array or a stale stamp forces a read from the
        ' database.
        If adValues IsNot Nothing And dLastUpdated = dCacheDate Then
            Return adValues
        End If

        'get the values for the specfic field
        adValues = oClientDB.GetFundamentalsTypeDate(sSymbol, sField, adDates)

        moFundamentalsCache.AddDataArrayDate(sSymbol, sCountry, "", nSymbolType, sField, adDates, nNumRec, adValues, dLastUpdated)
        Return adValues
    End Function

    Private Function GetFundamentalFieldString(ByVal nFundamentalField As enuFundamentalHistoricalField) As String

        Select Case nFundamentalField
            Case enuFundamentalHistoricalField.EPS
                Return "EPS"
            Case enuFundamentalHistoricalField.NetIncome
                Return "NETINC"
            Case enuFundamentalHistoricalField.OperatingIncome
                Return "OPINC"
            Case enuFundamentalHistoricalField.CashOnHand
                Return "CASHEQ"
            Case enuFundamentalHistoricalField.CashFlow
                Return "CASHFLW"
            Case enuFundamentalHistoricalField.CashFlowPerShare
                Return "CASHOP"
            Case enuFundamentalHistoricalField.DebtToEquity
                Return "DEBTEQ"
            Case enuFundamentalHistoricalField.EBIT12
                Return "EBIT"
            Case enuFundamentalHistoricalField.EBITDA12
                Return "EBITDA"
            Case enuFundamentalHistoricalField.GrossMargin12
                Return "GMRG"
            Case enuFundamentalHistoricalField.LTMProfitMargin
                Return "LTMPMRG"
            ' The earnings variants and the days to earnings read the same column and share one
            ' cache entry under that field name.
            Case enuFundamentalHistoricalField.EarningsDate, enuFundamentalHistoricalField.EarningsDateBefore, enuFundamentalHistoricalField.FinancialDaystoEarnings
                Return "EarningsDate"
            Case enuFundamentalHistoricalField.EarningsEstimate
                Return "EarningsEstimate"
            Case enuFundamentalHistoricalField.ZacksRank
                Return "ZacksRank"
            Case enuFundamentalHistoricalField.IndustryRank
                Return "IndustryRank"
            Case Else
                ' Unmapped fields throw, so a new enum member needs a column name here before it
                ' can be queried.
                Throw New System.ApplicationException("Field " & nFundamentalField & " not supported.")
        End Select
    End Function

    Public Function GetZacksRanking(ByVal sSymbol As String, _
        ByVal sCountry As String, ByVal sExchange As String, _
        ByVal nSymbolType As enuSymbolType) As Single Implements CallaRo.IOmniScans.GetZacksRanking

        Const sFieldName As String = "ZacksRank"

        'only stocks and ETFs have ZRank
        If nSymbolType <> enuSymbolType.Stock Then Return 0

        'make sure we have a database
        If goDBCD Is Nothing OrElse Not goDBCD.IsDatabaseInstalled(sCountry, nSymbolType, False) Then
            Return 0
        End If

        'get database
        Dim oClientDB As CClientDatabase = goDBCD.GetSymbolsDatabase(sCountry, nSymbolType)
        If oClientDB Is Nothing Then
            Return 0
        End If

        'get last update if we need it
        Dim dLastUpdated As Date = goDBCD.SubscriptionLastUpdated(sCountry, nSymbolType, sFieldName)

        'get history data array
        'get current date
        Dim dDate As Date = Now.Date
        Dim nActiveZacks As Integer = 60  ' In the last 60 days.
        Dim adDateArray(nActiveZacks - 1) As Date
        adDateArray(nActiveZacks - 1) = dDate
        ' Builds 60 consecutive days ending today: index 0 is today minus 59, and index 59 is
        ' today, whose value is returned.
        For nDay As Integer = 0 To nActiveZacks - 2
            adDateArray(nDay) = adDateArray(nActiveZacks - 1).AddDays(nDay - nActiveZacks + 1)
        Next

        'check the cache function here, compare file update date to cache date
        Dim dCacheDate As Date
        Dim afValues() As Single = moFundamentalsCache.GetDataArraySingle(sSymbol, sCountry, "", nSymbolType, sFieldName, adDateArray, nActiveZacks, dCacheDate)
        If dLastUpdated = dCacheDate Then
            Return afValues(nActiveZacks - 1)
        End If

        afValues = oClientDB.GetFundamentalsTypeSingle(sSymbol, enuFundamentalHistoricalField.ZacksRank, sFieldName, adDateArray)

        moFundamentalsCache.AddDataArraySingle(sSymbol, sCountry, "", nSymbolType, sFieldName, adDateArray, nActiveZacks, afValues, dLastUpdated)

        Return afValues(nActiveZacks - 1)
    End Function

    Public Function GetZacksIndustryRanking(ByVal sSymbol As String, _
        ByVal sCountry As String, ByVal sExchange As String, _
        ByVal nSymbolType As enuSymbolType) As Single _
        Implements CallaRo.IOmniScans.GetZacksIndustryRanking

        Const sFieldName As String = "IndustryRank"

        'only stocks and ETFs have ZRank
        If nSymbolType <> enuSymbolType.Stock Then Return 0

        'make sure we have a database
        If goDBCD Is Nothing OrElse Not goDBCD.IsDatabaseInstalled(sCountry, nSymbolType, False) Then
            Return 0
        End If

        'get database
        Dim oClientDB As CClientDatabase = goDBCD.GetSymbolsDatabase(sCountry, nSymbolType)
        If oClientDB Is Nothing Then
            Return 0
        End If

        'get last update if we need it
        Dim dLastUpdated As Date = goDBCD.SubscriptionLastUpdated(sCountry, nSymbolType, sFieldName)

        'get history data array
        'get current date
        Dim dDate As Date = Now.Date
        Dim nActiveZacks As Integer = 60  ' Somtimes Zacks file is updated in days.
        Dim adDateArray(nActiveZacks - 1) As Date
        adDateArray(nActiveZacks - 1) = dDate
        For nDay As Integer = 0 To nActiveZacks - 2
            adDateArray(nDay) = adDateArray(nActiveZacks - 1).AddDays(nDay - nActiveZacks + 1)
        Next

        'check the cache function here, compare file update date to cache date
        Dim dCacheDate As Date
        Dim afValues() As Single = moFundamentalsCache.GetDataArraySingle(sSymbol, sCountry, "", nSymbolType, sFieldName, adDateArray, nActiveZacks, dCacheDate)
        If dLastUpdated = dCacheDate Then
            Return afValues(nActiveZacks - 1)
        End If

        afValues = oClientDB.GetFundamentalsTypeSingle(sSymbol, enuFundamentalHistoricalField.IndustryRank, sFieldName, adDateArray)

        moFundamentalsCache.AddDataArraySingle(sSymbol, sCountry, "", nSymbolType, sFieldName, adDateArray, nActiveZacks, afValues, dLastUpdated)

        Return afValues(nActiveZacks - 1)
    End Function

    Public Function GetInputSymbol(ByVal sInitialSymbol As String, ByRef sInputSymbol As String) As Boolean
        Dim oFrm As New frmSymbolsInput(sInitialSymbol)
        Try
            If oFrm.ShowDialog = Windows.Forms.DialogResult.OK Then
                sInputSymbol = oFrm.Symbol
                ' The integer length converts to Boolean: a symbol that is blank after trimming
                ' returns False, even after OK, although sInputSymbol is still set.
                Return sInputSymbol.Trim.Length
            End If
        Finally
            oFrm.Close()
            oFrm.Dispose()
        End Try
        Return False
    End Function

    Public Function Correlation(ByVal oChildDP As INSDP, ByVal oParentDP As INSDP, ByVal nCorrPeriods As Integer, _
                                ByVal nEMAPeriods As Integer, ByVal nSecantPeriods As Integer) As Single
        Dim afChildClose() As Single
        Dim afParentClose() As Single
        If Not GetAlignedArrays(oChildDP, oParentDP, afChildClose, afParentClose) Then
            Return 0
        End If
        Return modGroupCalculations.Correlation(afChildClose, afParentClose, nCorrPeriods, nEMAPeriods, nSecantPeriods)
    End Function

    Public Function Beta(ByVal oChildDP As INSDP, ByVal oParentDP As INSDP, _
        ByVal nCorrelationPeriods As Integer) As Single

        Dim afChildClose() As Single
        Dim afParentClose() As Single
        If Not GetAlignedArrays(oChildDP, oParentDP, afChildClose, afParentClose) Then
            Return 0
        End If
        Return modGroupCalculations.GroupBeta(afChildClose, afParentClose, nCorrelationPeriods)
    End Function

    Public Function RelativeStrength(ByVal oChildDP As INSDP, ByVal oParentDP As INSDP, _
        ByVal nPeriods As Integer) As Single

        Dim afChildClose() As Single
        Dim afParentClose() As Single
        If Not GetAlignedArrays(oChildDP, oParentDP, afChildClose, afParentClose) Then
            Return 0
        End If
        Return modGroupCalculations.GroupRelativeStrength(afChildClose, afParentClose, nPeriods)
    End Function

    Public Function CalculateCompositeDP(ByVal oGroupDP As INSDP, ByVal nNumMembers As Integer, _
        ByRef aoMembersDP() As INSDP, ByRef adSharesOut() As Double) As Boolean

        Dim aoSymbols(nNumMembers - 1) As TypeSymbol
        Dim anNumRecords(nNumMembers - 1) As Integer
        Dim aadDates(nNumMembers - 1)() As Date
        Dim aafOpen(nNumMembers - 1)() As Single
        Dim aafHigh(nNumMembers - 1)() As Single
        Dim aafLow(nNumMembers - 1)() As Single
        Dim aafClose(nNumMembers - 1)() As Single
        Dim aafVolume(nNumMembers - 1)() As Single
        Dim aafOpenInt(nNumMembers - 1)() As Single
        Dim nNumSymbols As Integer
        For nSymbol As Integer = 0 To nNumMembers - 1
            ' Members with no bars are dropped. The rest are packed into the first nNumSymbols
            ' slots, and only that count is passed on.
            If aoMembersDP(nSymbol).NumRec > 0 Then
                aoSymbols(nNumSymbols) = New TypeSymbol(aoMembersDP(nSymbol).Symbol, aoMembersDP(nSymbol).Country, aoMembersDP(nSymbol).Exchange, aoMembersDP(nSymbol).SymbolType)
                aadDates(nNumSymbols) = aoMembersDP(nSymbol).ArrDate
                aafOpen(nNumSymbols) = aoMembersDP(nSymbol).ArrOpen
                aafHigh(nNumSymbols) = aoMembersDP(nSymbol).ArrHigh
                aafLow(nNumSymbols) = aoMembersDP(nSymbol).ArrLow
                aafClose(nNumSymbols) = aoMembersDP(nSymbol).ArrClose
                aafVolume(nNumSymbols) = aoMembersDP(nSymbol).ArrVolume
                aafOpenInt(nNumSymbols) = aoMembersDP(nSymbol).ArrOpenInt
                anNumRecords(nNumSymbols) = aoMembersDP(nSymbol).NumRec
                nNumSymbols += 1
            End If
        Next
        ' No member with data means no composite, and the group's prices are left unchanged.
        If nNumSymbols = 0 Then Return False
        Dim atGroupBars() As TypeBar
        Dim nNumGroupBars As Integer
        nNumGroupBars = CalculateGroupComposite(New TypeSymbol(oGroupDP.Symbol, oGroupDP.Country, oGroupDP.Exchange, oGroupDP.SymbolType), nNumSymbols, aoSymbols, aadDates, aafOpen, aafHigh, aafLow, aafClose, aafVolume, aafOpenInt, anNumRecords, adSharesOut, Nothing, atGroupBars)
        Dim adDates() As Date
        Dim afOpen() As Single
        Dim afHigh() As Single
        Dim afLow() As Single
        Dim afClose() As Single
        Dim afVolume() As Single
        Dim afOpenInt() As Single
        ConvertBarsToArrays(atGroupBars, nNumGroupBars, adDates, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt)
        ' The group data provider must be a COTDPBase, or CType throws InvalidCastException.
        CType(oGroupDP, COTDPBase).SetPriceArr(nNumGroupBars, afOpen, afHigh, afLow, afClose, afVolume, adDates, afOpenInt)
        Return nNumGroupBars > 0
    End Function

    Public Function GetFieldDouble(ByRef tSymbol As CallaRo.tSymbol, ByVal sField As String, ByRef dValue As Double) As Boolean
        InitializeDataGlobals(False, False)
        Dim tOTSymbol As New TypeSymbol
        tOTSymbol.FromOTSymbol(tSymbol)
        Return goDBCD.GetFieldDouble(tOTSymbol, sField, dValue)
    End Function

    Private Function GetAlignedArrays(ByVal oChildDP As INSDP, ByVal oParentDP As INSDP, _
        ByRef afChildClose() As Single, ByRef afParentClose() As Single) As Boolean

        ' An empty series on either side makes Correlation, Beta and RelativeStrength return 0.
        If oChildDP.NumRec = 0 Or oParentDP.NumRec = 0 Then
            Return False
        End If
        Dim atChildBars(oChildDP.NumRec - 1) As TypeBar
        Dim nBar As Integer
        For nBar = 0 To oChildDP.NumRec - 1
            atChildBars(nBar).dDate = oChildDP.Date(nBar)
            atChildBars(nBar).tQuote.SetQuote(oChildDP.Open(nBar), oChildDP.High(nBar), oChildDP.Low(nBar), oChildDP.Close(nBar), oChildDP.Volume(nBar))
        Next
        Dim atParentBars(oParentDP.NumRec - 1) As TypeBar
        For nBar = 0 To oParentDP.NumRec - 1
            atParentBars(nBar).dDate = oParentDP.Date(nBar)
            atParentBars(nBar).tQuote.SetQuote(oParentDP.Open(nBar), oParentDP.High(nBar), oParentDP.Low(nBar), oParentDP.Close(nBar), oParentDP.Volume(nBar))
        Next
        ' Child and parent bars are passed separately so GetClose can line up the closes by date
        ' before any statistic is computed.
        Return modGroupCalculations.GetClose(atChildBars, atParentBars, afChildClose, afParentClose)
    End Function

    ''' <summary>
    ''' Returns True if at least one list was analyzed successfully. Lists that fail are logged, and
    ''' the loop goes on to the next one.
    ''' </summary>
    Friend Shared Function AnalyzeSymbolLists(ByVal nSymbolType As enuSymbolType, ByVal bSelectedOnly As Boolean, _
        ByVal bCountsUpdate As Boolean, ByVal bTechnical As Boolean, ByVal bFundamental As Boolean, _
        ByVal bForce As Boolean, ByVal colFieldsUpdated As System.Collections.Specialized.StringCollection, _
        ByVal dOverallPercent As Double, ByVal frmStatus As frmBatchDownload) As Boolean

        Dim alLists As New ArrayList
        If bTechnical And Not goOneHistoryFile.Exists() Then
            goOneHistoryFile.Create()
        End If

        Dim sListsType As String = SymbolTypeToList(nSymbolType)

        frmStatus.SetStatusMessage(TL("%1: Updating lists...", sListsType))
        frmStatus.SetProgressFile(0)
        Dim nStartTime As Long = Now.Ticks
        Dim nStartOverall As Integer = frmStatus.ProgressOverall
        Dim oSymbolLists As CSymbolListCollection

        '  Analyze lists.
        oSymbolLists = goSymbolListManager.GetLists(bSelectedOnly AndAlso Not bCountsUpdate, "")
        For nIndex As Integer = 0 To oSymbolLists.Count - 1
            ' Lists in folder "7" are never updated. Folder "5" lists are skipped on a
            ' selected-only counts update unless they are already analyzed.
            If oSymbolLists(nIndex).FolderID <> "7" Then   ' No Inactive updates.
                If Not bCountsUpdate OrElse oSymbolLists(nIndex).FolderID <> "5" OrElse _
                    Not bSelectedOnly OrElse oSymbolLists(nIndex).IsAnalyzed() Then
                    If (oSymbolLists(nIndex).BasedOn = "F" And bFundamental) Or _
                       ((oSymbolLists(nIndex).BasedOn = "D" Or oSymbolLists(nIndex).BasedOn = "M") And bTechnical) Then
                        ' A missing or empty field collection means every list of the requested
                        ' kind is updated. Otherwise only lists that use one of the changed fields
                        ' are updated.
                        If colFieldsUpdated Is Nothing OrElse colFieldsUpdated.Count = 0 OrElse _
                            oSymbolLists(nIndex).ContainsAnyField(colFieldsUpdated) Then
                            alLists.Add(oSymbolLists(nIndex))
                        End If
                    End If
                End If
            End If
        Next

        Dim bRetumed As Boolean = False
        For nIndex As Integer = 0 To alLists.Count - 1
            ' Pumps messages so that clicks on the status form's Cancel button are seen.
            ' Cancelling returns whether any list had already been analyzed successfully.
            Application.DoEvents()
            ' Cancellation here is read from the form. mbUserAbort only feeds the history file's
            ' cancel callback.
            If frmStatus.Cancelled Then
                Log("{0}: Updating lists cancelled.", sListsType)
                Return bRetumed
            End If
            Dim oList As CSymbolList = CType(alLists.Item(nIndex), CSymbolList)
            Log("{0}: Updating list {1}...", sListsType, oList.ListName)
            frmStatus.SetStatusMessageMinor(TL("Updating %1...", oList.ListName))
            Dim sErrors As String
            If goSymbolListManager.AnalyzeList(oList, bForce, True, False, sErrors) Then
                bRetumed = True
            Else
                Log("{0}, {1}: {2}", sListsType, oList.ListName, sErrors)
            End If

            frmStatus.SetProgressFile(CInt(100 * nIndex / alLists.Count))
            ' Progress uses the index before the current list is counted. With 4 lists, a start of
            ' 10 and 90 percent, index 2 reports 55. The total reaches 10 + 90 only after the loop
            ' ends.
            frmStatus.SetProgressOverall(nStartOverall + CInt(dOverallPercent * nIndex / alLists.Count))
            System.Threading.Thread.Sleep(1)
        Next

        TraceTiming(nStartTime, "Updating " & oSymbolLists.Count & " lists took ")
        frmStatus.SetProgressOverall(nStartOverall + CInt(dOverallPercent))
        frmStatus.SetStatusMessage(TL("%1: Updating lists completed.", sListsType))

        Return bRetumed
    End Function

    Friend Sub AbortListsUpdate(ByVal bFormClosed As Boolean)
        mbUserAbort = True
    End Sub

    Public Function AnalyzeList(ByVal oSymbolList As CSymbolList, ByVal bForce As Boolean, ByRef sErrors As String) As Boolean
        If goSymbolListManager Is Nothing Then
            Return False
        End If
        Return goSymbolListManager.AnalyzeList(oSymbolList, bForce, True, False, sErrors)
    End Function

    Public Function GetLastEdited(ByVal sScanId As String) As Date Implements CallaRo.IOmniScans.GetLastEdited
        Dim oList As CSymbolList = GetList(sScanId, False)
        If oList Is Nothing Then
            Return Date.MinValue
        End If
        Return oList.LastEdited
    End Function

    Public Sub RunScanDynamically(ByVal sScanId As String, ByVal dStartDate As Date, ByVal dEndDate As Date, _
        ByVal bFullRun As Boolean, ByVal bCustomDates As Boolean, ByVal bCountsOnly As Boolean, _
        ByRef dActualStartDate As Date) Implements CallaRo.IOmniScans.RunScanDynamically
    End Sub

    Public Sub UpdateDataAndSubscriptions(ByVal nParentWindow As Integer)
        Dim tSymbolTypes() As enuSymbolType = New enuSymbolType() {enuSymbolType.Stock}
        ' A separate instance runs the list update, so its status form and abort flag do not touch
        ' this object's own state.
        Dim oOmniScans As New COmniScans

        Dim oBatchDownload As CBatchDownload = CType(goOmniDataBatchDownload, CBatchDownload)
        Dim bWasOmniData As Boolean = goOmniDataBatchDownload.IsOmniDataCurrentFeed

        If oBatchDownload.InDataUpdate() Then
            MessageBox.Show(TL("There is already an OmniData update in progress."), TL("Another Update In Progress"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        Dim nSavedParent As IntPtr = gnAppWindow
        gnAppWindow = New IntPtr(nParentWindow)
        ' The window handle and the OmniData feed flag are swapped for this run. Finally restores
        ' both, even on the early Exit Sub.
        oBatchDownload.SetOmniDataCurrentFeedFlag(True)
        Try

            ' Downloading subscriptions.
            If Not goOmniDataBatchDownload.DownloadBatch(nParentWindow, False, tSymbolTypes, tSymbolTypes.Length, True, String.Empty, True, True, False, Nothing, Nothing) Then Exit Sub

            ' Downloading data.
            goOmniDataBatchDownload.DownloadBatch(nParentWindow, False, tSymbolTypes, tSymbolTypes.Length, False, String.Empty, True, True, False, Nothing, Nothing)

            ' Now update the lists which may have references to fundamentals.
            oOmniScans.UpdateLists(enuSymbolType.Stock, True, False, True)
        Finally
            oBatchDownload.SetOmniDataCurrentFeedFlag(bWasOmniData)
            gnAppWindow = nSavedParent
        End Try
    End Sub

    Public Property SubscriptionsLastUpdatedLocalTime(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Date _
       
        Get
            Return goDBCD.SubscriptionsLastUpdatedLocalTime(sCountry, nSymbolType)
        End Get
        Set(ByVal dSubscriptionsLastUpdated As Date)
            goDBCD.SubscriptionsLastUpdatedLocalTime(sCountry, nSymbolType) = dSubscriptionsLastUpdated
        End Set
    End Property

    ''' <summary>
    ''' This and the next two callbacks can fire when no update form is open, so each one checks
    ''' mfrmStatus first.
    ''' </summary>
    Private Sub OnFileStatus(ByVal sMessage As String)
        If mfrmStatus IsNot Nothing Then
            mfrmStatus.SetStatusMessageMinor(sMessage)
        End If
    End Sub

    Private Sub OnFileProgress(ByVal nProgress As Integer)
        If mfrmStatus IsNot Nothing Then
            mfrmStatus.SetProgressFile(nProgress)
        End If
    End Sub

    Private Function ProcessIsCancelled() As Boolean
        Return mbUserAbort
    End Function

    Private Sub EnableCancel(ByVal bEnable As Boolean)
        If mfrmStatus IsNot Nothing Then
            mfrmStatus.SetCancelable(bEnable)
        End If
    End Sub

    Public Function DoGroupTraderSettings(ByVal bModal As Boolean, ByRef asField() As String, ByRef asCaption() As String, ByVal nNumFields As Integer, ByRef tGroupSettings As TypeGroupTraderSettings, ByRef tETFSettings As TypeGroupTraderSettings) As Boolean
        Dim frmGTSettings As New frmGroupTraderSettings
        frmGTSettings.Initialize(asField, asCaption, nNumFields, tGroupSettings, tETFSettings)
        ' Modal: settings are copied back only on OK, and the form is always disposed. Modeless:
        ' the form is kept in mfrmGTSettings, and the ByRef settings change only through
        ' CloseGroupTraderSettings.
        If bModal Then
            Try
                mfrmGTSettings = Nothing
                Dim dr As DialogResult = frmGTSettings.ShowDialog
                If dr = Windows.Forms.DialogResult.OK Then
                    frmGTSettings.GetSettings(tGroupSettings, tETFSettings)
                End If
                Return dr = Windows.Forms.DialogResult.OK
            Finally
                frmGTSettings.Dispose()
            End Try
        Else
            mfrmGTSettings = frmGTSettings
            frmGTSettings.Show()
            Return True
        End If
    End Function

    Public Sub CloseGroupTraderSettings(ByVal bSaveSettings As Boolean, ByRef tGroupSettings As TypeGroupTraderSettings, ByRef tETFSettings As TypeGroupTraderSettings)
        ' Does nothing when no modeless settings form is open.
        If mfrmGTSettings IsNot Nothing Then
            If bSaveSettings Then
                mfrmGTSettings.GetSettings(tGroupSettings, tETFSettings)
            End If
            mfrmGTSettings.Close()
            mfrmGTSettings.Dispose()
            mfrmGTSettings = Nothing
        End If
    End Sub

End Class
