' Keeps an in-memory set of symbol-list folders built from the MarketScans export directory, where
' each subdirectory becomes a folder and each "name#id" file becomes a list, plus a copied
' MySymbols folder. Initialize must run first: it resolves the export path, creates the dictionary
' and its reader/writer lock, loads the lists and, when MarketScans is installed, starts a timer.
' On each tick the timer rebuilds the whole set under a system-wide named mutex and swaps it in.
' It then diffs old against new by list ID and raises list and symbol added/removed events after
' releasing the lock. Callers read copies through GetList, GetLists and the COM array methods, and
' Terminate stops the timer and empties the set.
Imports System.IO
Imports System.Threading
Imports CallaRo
Imports PelviLix.modAppUtils
Imports PelviLix

<ComClass("5F37C517-3177-4237-8AC5-676357C74540", "6B8938E4-ED95-4AB1-BE43-47846035DC5A", "1BFD5E81-7509-4B6F-8651-5F05F8EC5394")>
Public Class CMarketScansManager
    Implements CallaRo.IMarketScans

    ''' <summary>
    ''' Milliseconds allowed for every folder-lock acquisition and for timer disposal; a lock
    ''' timeout throws ApplicationException, while a timer-disposal timeout is only logged.
    ''' </summary>
    Private Const LOCK_TIMEOUT As Integer = 5000

    ''' <summary>
    ''' Folder type stored in the manager's dictionary; the parameterless constructor gives an empty
    ''' name and serves as the CopyTo target for the MySymbols copy.
    ''' </summary>
    Public Class CMarketScansFolder
        Inherits CSymbolListFolder

        Public Sub New()
            MyBase.New(String.Empty)
        End Sub

        ''' <summary>
        ''' LoadMarketScansLists passes the export subdirectory name as both the name and the ID.
        ''' </summary>
        Public Sub New(sFolderName As String, sFolderId As String)
            MyBase.New(sFolderName)
            FolderID = sFolderId
        End Sub

    End Class


    Public Class CMarketScansList
        Inherits CSymbolList
        Public Property LastUpdated As Date

        Public Sub New(sFolderId As String, sListName As String, sListId As String)
            ' The base constructor takes the name before the folder ID, the reverse of this
            ' constructor's parameter order.
            MyBase.New(sListName, sFolderId)
            ListID = sListId
            SetDefaultProperties(CallaRo.IOmniScansList.enuListType.nslSymbolList)
        End Sub

        ''' <summary>
        ''' Reads one symbol per line, trims it and skips blank lines, then records the file's write
        ''' time; an open failure propagates, and the Finally releases the file even when
        ''' AddStaticSymbol throws.
        ''' </summary>
        Public Sub LoadSymbols(sFile As String)
            Dim oReader As StreamReader
            Dim sSymbol As String

            oReader = New StreamReader(sFile)
            Try
                Do Until oReader.EndOfStream
                    sSymbol = oReader.ReadLine.Trim
                    If sSymbol <> String.Empty Then AddStaticSymbol(sSymbol)
                Loop
            Finally
                If oReader IsNot Nothing Then CType(oReader, IDisposable).Dispose()
            End Try
            LastUpdated = File.GetLastWriteTime(sFile)
        End Sub

    End Class


    'local variable(s) to hold property value(s)
    Private msExportPath As String
    ''' <summary>
    ''' Keyed by FolderID; UpdateMarketScansLists replaces the whole dictionary instead of editing
    ''' it, so folders and lists obtained earlier still belong to the old set.
    ''' </summary>
    Private mcolFolders As Dictionary(Of String, CMarketScansFolder)
    ''' <summary>
    ''' Created with NoRecursion, so a thread that already holds it and calls another locking member
    ''' such as FindListByID gets LockRecursionException; every member takes it in write mode, even
    ''' for reads.
    ''' </summary>
    Private moFoldersLock As ReaderWriterLockSlim
    Private moUpdateTimer As Threading.Timer
    ''' <summary>
    ''' Read from Debug.ini; when set, each symbol-level difference found by UpdateMarketScansLists
    ''' is logged.
    ''' </summary>
    Private mbDebugMarketScansSync As Boolean

    ''' <summary>
    ''' Raised on a timer pool thread by UpdateMarketScansLists, or on the caller's thread through
    ''' the ThreadSync methods.
    ''' </summary>
    Public Event SymbolAdded(sSymbol As String, sListId As String, sListName As String)

    Public Event SymbolRemoved(sSymbol As String, sListId As String, sListName As String)

    Public Event ListAdded(sListName As String, sListId As String)

    Public Event ListRemoved(sListName As String, sListId As String)

    ''' <summary>
    ''' Initialize data manager.
    ''' </summary>
    ''' <remarks>Loads up the current MarketScans lists</remarks>
    Public Sub Initialize()
        Dim sEXEPath As String

        ' An empty registry result means MarketScans is not installed; the export path stays
        ' empty, and loading and updating then do nothing.
        sEXEPath = GetEXEPathFromRegistry("MARKETSCANS")
        If sEXEPath = String.Empty Then
            msExportPath = String.Empty
        Else
            msExportPath = sEXEPath & "\AutoExportScans\"
        End If
        mcolFolders = New Dictionary(Of String, CMarketScansFolder)
        moFoldersLock = New ReaderWriterLockSlim(LockRecursionPolicy.NoRecursion)
        mbDebugMarketScansSync = CIni.LoadStringBooleanFromIni(UserAppPath & "\Debug.ini", "General", "DebugMarketScansSync", False)
        ' The first load happens before the timer exists, so no tick can race with it.
        LoadMarketScansLists()

        If MarketScansInstalled() Then
            ' The first tick comes after 5 ms and then every 2 ms on pool threads;
            ' UpdateMarketScansListsTimer drops a tick while a previous one is still running.
            moUpdateTimer = New Threading.Timer(New TimerCallback(AddressOf UpdateMarketScansListsTimer), Nothing, 5, 2)
        End If
    End Sub

    ''' <summary>
    ''' Terminates the data manager.
    ''' Windows shutdown etc.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Terminate()

        ' dispose lists update timer
        If moUpdateTimer IsNot Nothing Then
            ' DisposeTimer gets LOCK_TIMEOUT to finish; on failure the timeout is logged and the
            ' reference is dropped anyway.
            If Not DisposeTimer("", moUpdateTimer, LOCK_TIMEOUT) Then
                Log("MarketScans Manager: dispose lists update timer timeout.")
            End If
            moUpdateTimer = Nothing
        End If

        ' Needs Initialize to have run, since the lock is created there.
        If Not moFoldersLock.TryEnterWriteLock(LOCK_TIMEOUT) Then Throw New ApplicationException("Folders/lists syncronization lock timeout")
        Try
            mcolFolders.Clear()
        Finally
            moFoldersLock.ExitWriteLock()
        End Try
    End Sub

    ''' <summary>
    ''' Determines if MarketScans is installed.
    ''' </summary>
    ''' <returns>True if MarketScans is installed.</returns>
    ''' <remarks></remarks>
    Public Function MarketScansInstalled() As Boolean Implements IMarketScans.IsInstalled
        ' Looks up the registry on each call rather than caching the result.
        Return (GetEXEPathFromRegistry("MARKETSCANS") <> String.Empty)
    End Function

    ''' <summary>
    ''' Determines if MarketScans is currently running
    ''' </summary>
    ''' <returns>True if MarketScans is running</returns>
    ''' <remarks></remarks>
    Public Function MarketScansRunning() As Boolean Implements IMarketScans.IsRunning
        Return New CUtility().ProcessIsRunningNET("MARKETSCANS")
    End Function

    ''' <summary>
    ''' Returns a MarketScans list by id.
    ''' List is in single thread.
    ''' </summary>
    ''' <param name="sListId">List id</param>
    ''' <param name="bAnalyzedOnly">If True, only return analyzed symbols.</param>
    ''' <returns>Symbol list</returns>
    ''' <remarks></remarks>
    Public Function GetList(sListId As String, bAnalyzedOnly As Boolean) As CSymbolList
        Dim oList As CSymbolList
        Dim oListCopy As CSymbolList

        ' FindListByID takes and releases the lock itself, so the copy below is made after the
        ' lock is released.
        oList = FindListByID(sListId)
        If oList Is Nothing Then Return Nothing

        ' The caller receives a new CSymbolList filled by CopyTo rather than the stored list
        ' object.
        oListCopy = New CSymbolList(oList.ListName, oList.FolderID)
        oList.CopyTo(oListCopy, bAnalyzedOnly)
        Return oListCopy
    End Function

    ''' <summary>
    ''' Returns OmniScans symbol lists structure (MarketScans symbol lists should be invisible according to
    ''' client requirements)
    ''' List is in single thread.
    ''' </summary>
    ''' <param name="bAnalyzedOnly">Only return analyzed symbols</param>
    ''' <returns>OmniScans symbol lists structure</returns>
    ''' <remarks></remarks>
    Public Function GetLists(bAnalyzedOnly As Boolean) As CSymbolListFolderCollection
        Dim oFolder As CMarketScansFolder
        Dim oList As CSymbolList
        Dim oFolderCopy As CSymbolListFolder
        Dim colListsCopy As CSymbolListFolderCollection

        ' Returns Nothing when not installed; GetListsEx treats that as zero lists.
        If Not MarketScansInstalled() Then Return Nothing

        If Not moFoldersLock.TryEnterWriteLock(LOCK_TIMEOUT) Then Throw New ApplicationException("Folders/lists syncronization lock timeout")
        Try
            colListsCopy = New CSymbolListFolderCollection()
            ' Folders come in dictionary order, with MySymbols first after a load; copies carry
            ' only the folder name, not the ID.
            For Each oFolder In mcolFolders.Values
                oFolderCopy = New CSymbolListFolder(oFolder.FolderName)
                oFolder.CopyTo(oFolderCopy, bAnalyzedOnly)
                colListsCopy.AddFolder(oFolderCopy)
            Next
        Finally
            moFoldersLock.ExitWriteLock()
        End Try

        Return colListsCopy
    End Function

    ''' <summary>
    ''' Loads symbol lists from MarketScans Export folder (AutoExportScans)
    ''' </summary>
    ''' <remarks>As MarketScans AutoExportScans only produces analyzed symbols
    ''' all symbol lists are considered "Analyzed"</remarks>
    Private Sub LoadMarketScansLists()

        If Not moFoldersLock.TryEnterWriteLock(LOCK_TIMEOUT) Then Throw New ApplicationException("Folders/lists syncronization lock timeout")
        Try
            ' Clears and refills the live dictionary in place, unlike UpdateMarketScansLists,
            ' which builds a new one and swaps it in.
            mcolFolders.Clear()
            LoadMarketScansLists(mcolFolders)
        Finally
            moFoldersLock.ExitWriteLock()
        End Try
    End Sub

    ''' <summary>
    ''' Loads symbol lists from MarketScans Export folder (AutoExportScans)
    ''' </summary>
    ''' <param name="colFolders">Dictionary to be filled in</param>
    ''' <remarks>As MarketScans AutoExportScans only produces analyzed symbols
    ''' all symbol lists are considered "Analyzed"</remarks>
    Private Sub LoadMarketScansLists(colFolders As Dictionary(Of String, CMarketScansFolder))
        Dim sExportFolder As String
        Dim oFolder As CMarketScansFolder
        Dim oList As CMarketScansList
        Dim sFiles() As String
        Dim nDevider As Integer
        Dim sListFile As String
        Dim sListName As String

        If Not MarketScansInstalled() Then Exit Sub

        ' MySymbols is added first; an export subdirectory whose name equals its FolderID makes
        ' the later Dictionary.Add throw ArgumentException.
        CreateMySymbolsFolderAndList(colFolders)

        If msExportPath <> String.Empty Then

            If Directory.Exists(msExportPath) Then
                For Each sExportFolder In Directory.GetDirectories(msExportPath)
                    oFolder = New CMarketScansFolder(Path.GetFileName(sExportFolder), Path.GetFileName(sExportFolder))

                    For Each sListFile In Directory.GetFiles(sExportFolder)
                        sListName = Path.GetFileNameWithoutExtension(sListFile)
                        ' The split is at the last "#": "Gappers#123.txt" gives name "Gappers" and
                        ' ID "123", and "A#B#7" gives name "A#B" and ID "7". Files with no "#", or
                        ' with "#" first as in "#5", are skipped.
                        nDevider = sListName.LastIndexOf("#")
                        If nDevider > 0 Then
                            oList = New CMarketScansList(oFolder.FolderID, sListName.Substring(0, nDevider), sListName.Substring(nDevider + 1))
                            oList.LoadSymbols(sListFile)
                            ' The export only contains analyzed symbols, so every loaded list is
                            ' marked analyzed.
                            oList.IsAnalyzed = True
                            oFolder.AddList(oList)
                        End If
                    Next

                    colFolders.Add(oFolder.FolderID, oFolder)
                Next
            End If

        End If
    End Sub

    ''' <summary>
    ''' Updates MarketScans symbol lists and fires global/list add/change events.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateMarketScansLists()
        Dim sExportPath As String
        Dim oFolder As CMarketScansFolder
        Dim oList As CSymbolList
        Dim sFiles() As String
        Dim nDevider As Integer
        Dim sListFile As String
        Dim sListName As String
        Dim colOldFolders As Dictionary(Of String, CMarketScansFolder)
        Dim colNewFolders As Dictionary(Of String, CMarketScansFolder)
        Dim colOldLists As Dictionary(Of String, CSymbolList)
        Dim oOldList As CSymbolList
        Dim colNewLists As Dictionary(Of String, CSymbolList)
        Dim oNewList As CSymbolList
        Dim sSymbol As String
        Dim oMutex As Mutex

        ' Without an export directory there is nothing to rebuild and no events are raised.
        If msExportPath = String.Empty OrElse Not Directory.Exists(msExportPath) Then Return

        If Not moFoldersLock.TryEnterWriteLock(LOCK_TIMEOUT) Then Throw New ApplicationException("Folders/lists syncronization lock timeout")
        Try
            ' create folders dictionary copy
            colOldFolders = New Dictionary(Of String, CMarketScansFolder)(mcolFolders.Count)
            ' create lists dictionary copy
            colOldLists = New Dictionary(Of String, CSymbolList)((mcolFolders.Count + 1) * 50)  ' rough estimate
            ' Snapshots references to the current folders and lists before the swap, because the
            ' diff below needs the old contents.
            For Each oFolder In mcolFolders.Values
                colOldFolders.Add(oFolder.FolderID, oFolder)
                For Each oList In oFolder.Lists
                    ' Two lists sharing a ListID keep only the last one seen for the diff.
                    colOldLists(oList.ListID) = oList
                Next
            Next
            ' create new folders dictionary
            colNewFolders = New Dictionary(Of String, CMarketScansFolder)(mcolFolders.Count)
            ' load new folders
            oMutex = New Mutex(False, "MarketScansAutoSync")
            ' The named mutex is system-wide and the wait is up to 10 s; on timeout the dictionary
            ' is left unchanged and no events fire. The Return still runs the outer Finally, which
            ' releases the folder lock.
            If Not oMutex.WaitOne(10000) Then
                Log("MarketScans manager -> update MarketScans lists: mutex wait timeout.")
                oMutex.Dispose()
                Return
            End If
            Try
                ' The load fills a fresh dictionary; if it throws, mcolFolders keeps the old set
                ' and the exception reaches the timer's retry loop.
                LoadMarketScansLists(colNewFolders)
                mcolFolders = colNewFolders
            Finally
                oMutex.ReleaseMutex()
                oMutex.Dispose()
            End Try
            ' create lists dictionary copy
            colNewLists = New Dictionary(Of String, CSymbolList)((colNewFolders.Count + 1) * 50)  ' rough estimate
            For Each oFolder In colNewFolders.Values
                For Each oList In oFolder.Lists
                    ' A duplicate ListID keeps only the last list seen for the diff.
                    colNewLists(oList.ListID) = oList
                Next
            Next
        Finally
            ' Events below are raised only after this release, so handlers can call FindListByID
            ' or GetList without a recursion exception.
            moFoldersLock.ExitWriteLock()
        End Try

        ' find new and updated lists
        For Each oNewList In colNewLists.Values
            ' find only newly added lists
            If Not colOldLists.ContainsKey(oNewList.ListID) Then
                ' Matching is by ID only, so a renamed export file that keeps its ID raises no
                ' list event.
                RaiseEvent ListAdded(oNewList.ListName, oNewList.ListID)
            End If
        Next

        ' find deleted lists
        For Each oOldList In colOldLists.Values
            ' A list whose ID changed is reported as removed plus added, with no symbol-level
            ' events.
            If Not colNewLists.ContainsKey(oOldList.ListID) Then
                RaiseEvent ListRemoved(oOldList.ListName, oOldList.ListID)
            End If
        Next

        ' find new and deleted symbols
        For Each oNewList In colNewLists.Values
            ' Symbol diffs run only for IDs present in both sets; for example, old {A,B} and new
            ' {B,C} raise SymbolAdded for C and SymbolRemoved for A.
            If colOldLists.TryGetValue(oNewList.ListID, oOldList) Then
                ' check for new symbols
                For Each sSymbol In oNewList.StaticSymbols
                    If Not oOldList.StaticSymbols.Contains(sSymbol) Then
                        If mbDebugMarketScansSync Then
                            Log("MarketScansManager: {0} symbol added to {1}.", sSymbol, oNewList.ListName)
                        End If
                        RaiseEvent SymbolAdded(sSymbol, oNewList.ListID, oNewList.ListName)
                    End If
                Next
                ' check for deleted symbols
                For Each sSymbol In oOldList.StaticSymbols
                    If Not oNewList.StaticSymbols.Contains(sSymbol) Then
                        If mbDebugMarketScansSync Then
                            Log("MarketScansManager: {0} symbol removed from {1}.", sSymbol, oNewList.ListName)
                        End If
                        ' The removal carries the old list's ID and name.
                        RaiseEvent SymbolRemoved(sSymbol, oOldList.ListID, oOldList.ListName)
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Set while a timer tick is running, so overlapping ticks return at once.
    ''' </summary>
    Private mbUpdating As Boolean

    Private Sub UpdateMarketScansListsTimer(oState As Object)
        If mbUpdating Then Return
        mbUpdating = True
        Try
            If msExportPath <> String.Empty AndAlso Directory.Exists(msExportPath) Then
                ' Up to three attempts with a 1 s pause between them; the third failure is
                ' rethrown to the outer Catch, which logs it, so no exception leaves the timer
                ' callback.
                For i As Integer = 1 To 3
                    Try
                        UpdateMarketScansLists()
                        Exit For
                    Catch
                        If i = 3 Then Throw
                        Thread.Sleep(1000)
                    End Try
                Next
            End If
        Catch oEx As Exception
            LogException(oEx, False)
        Finally
            mbUpdating = False
        End Try
    End Sub

    ''' <summary>
    ''' The ThreadSync members raise the matching event on the caller's thread with the given
    ''' values; the list variants take the ID first, while the events take the name first.
    ''' </summary>
    Public Sub SymbolAddedThreadSync(sSymbol As String, sListId As String, sListName As String)
        RaiseEvent SymbolAdded(sSymbol, sListId, sListName)
    End Sub

    Public Sub SymbolRemovedThreadSync(sSymbol As String, sListId As String, sListName As String)
        RaiseEvent SymbolRemoved(sSymbol, sListId, sListName)
    End Sub

    Public Sub ListAddedThreadSync(sListId As String, sListName As String)
        RaiseEvent ListAdded(sListName, sListId)
    End Sub

    Public Sub ListRemovedThreadSync(sListId As String, sListName As String)
        RaiseEvent ListRemoved(sListName, sListId)
    End Sub

    ''' <summary>
    ''' Find list in MarketScans symbol lists dictionary
    ''' </summary>
    ''' <param name="sListId">List Id.</param>
    ''' <returns>Symbol list object</returns>
    ''' <remarks></remarks>
    Public Function FindListByID(sListID As String) As CSymbolList
        Dim oFolder As CMarketScansFolder
        Dim oList As CSymbolList
        Dim oSubList As CSymbolList

        ' Null or empty IDs return Nothing without taking the lock.
        If sListID Is Nothing OrElse sListID = String.Empty Then Return Nothing

        ' When IsMGSymbol accepts the ID, its first two characters are dropped before matching.
        If IsMGSymbol(sListID) Then
            sListID = sListID.Substring(2)
        End If

        If Not moFoldersLock.TryEnterWriteLock(LOCK_TIMEOUT) Then Throw New ApplicationException("MarketScansManager.FindListByID: Folders/lists syncronization lock timeout")
        Try
            For Each oFolder In mcolFolders.Values
                For Each oList In oFolder.Lists
                    ' Checks each top-level list, then its nested lists through the list's own
                    ' FindListByID; the first match in dictionary order wins, and the stored list
                    ' itself is returned. Returning inside Try still runs the Finally.
                    If oList.ListID = sListID Then Return oList
                    oSubList = oList.FindListByID(sListID)
                    If oSubList IsNot Nothing Then Return oSubList
                Next
            Next
        Finally
            moFoldersLock.ExitWriteLock()
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Builds the MySymbols folder through CSymbolListManager and copies it, with all symbols and
    ''' not only analyzed ones, into a CMarketScansFolder keyed by the copy's FolderID.
    ''' </summary>
    Private Sub CreateMySymbolsFolderAndList(colFolders As Dictionary(Of String, CMarketScansFolder))
        Dim oOriginalMySymbolsFolder As CSymbolListFolder
        Dim oNewMySymbolsFolder As CMarketScansFolder

        ' load mysymbols list
        oOriginalMySymbolsFolder = CSymbolListManager.CreateMySymbolsFolderAndList()
        oNewMySymbolsFolder = New CMarketScansFolder

        oOriginalMySymbolsFolder.CopyTo(oNewMySymbolsFolder, False)
        colFolders.Add(oNewMySymbolsFolder.FolderID, oNewMySymbolsFolder)
    End Sub

    ''' <summary>
    ''' Flattens only the top-level lists of every folder into two parallel arrays and returns their
    ''' count. The arrays start with 21 slots and are trimmed to exactly nCount at the end; zero
    ''' lists give empty arrays through ReDim Preserve (-1).
    ''' </summary>
    Public Function GetListsEx(ByRef asListsNames() As String, ByRef asListsIds() As String) As Integer Implements IMarketScans.GetLists
        Dim colLists As CSymbolListFolderCollection
        Dim oSymbolListFolder As CSymbolListFolder
        Dim nCount As Integer

        colLists = GetLists(False)

        nCount = 0
        asListsNames = New String(20) {}
        asListsIds = New String(20) {}
        If colLists IsNot Nothing Then
            For Each oSymbolListFolder In colLists
                For Each oSymbolList As CSymbolList In oSymbolListFolder.Lists
                    ' Growth example: with 21 slots filled, nCount = 21 equals Length, so the
                    ' upper bound becomes 31 and the Length 32.
                    If nCount >= asListsNames.Length Then
                        ReDim Preserve asListsNames(nCount + 10)
                        ReDim Preserve asListsIds(nCount + 10)
                    End If
                    asListsNames(nCount) = oSymbolList.ListName
                    asListsIds(nCount) = oSymbolList.ListID
                    nCount += 1
                Next
            Next
        End If
        ReDim Preserve asListsNames(nCount - 1)
        ReDim Preserve asListsIds(nCount - 1)

        Return nCount
    End Function

    ''' <summary>
    ''' Fills atSymbols from a copy of the list, in StaticSymbols enumeration order, and returns the
    ''' count; a missing or empty list yields an empty array and 0.
    ''' </summary>
    Public Function GetListSymbols(sListId As String, ByRef atSymbols() As tSymbol) As Integer Implements IMarketScans.GetListSymbols
        Dim oSymbolList As CSymbolList
        Dim sSymbol As String

        oSymbolList = GetList(sListId, False)
        If oSymbolList Is Nothing OrElse oSymbolList.StaticSymbols.Count = 0 Then
            ReDim atSymbols(-1)
            Return 0
        End If

        ReDim atSymbols(oSymbolList.StaticSymbols.Count - 1)
        For i As Integer = 0 To oSymbolList.StaticSymbols.Count - 1
            sSymbol = oSymbolList.StaticSymbols.ElementAtOrDefault(i)

            ' The country is always "US".
            atSymbols(i).sCountry = "US"
            ' "MSFT" + Tab + "NYSE" splits at the first tab into symbol "MSFT" and exchange
            ' "NYSE"; a symbol without a tab gets exchange "NASDAQ".
            If sSymbol.Contains(vbTab) Then
                ' this is a composite symbol (SYM + \t + EXCHG)
                atSymbols(i).sSymbol = sSymbol.Substring(0, sSymbol.IndexOf(vbTab))
                atSymbols(i).sExchange = sSymbol.Substring(sSymbol.IndexOf(vbTab) + 1)
            Else
                atSymbols(i).sSymbol = sSymbol
                atSymbols(i).sExchange = "NASDAQ"
            End If
        Next

        Return oSymbolList.StaticSymbols.Count
    End Function

End Class
