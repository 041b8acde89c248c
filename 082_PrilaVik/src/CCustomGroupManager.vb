' Manages a folder of custom group files and the in-memory collection built from them. Initialize
' sets the folder, creates it if needed and creates the collection; it must run before any other
' call, because Load, Unload and the group operations all use mcolGroups. Most public members call
' LoadOnDemand, which loads every ".TXT" file in the folder into a CCustomGroup the first time it
' is needed. Default country and exchange sit in shared fields that CCustomGroup reads while
' parsing lines. Save also records the total symbol count in a List.info ini file in the folder.
Imports System.IO
Imports CallaRo
Imports PelviLix

<ComClass("105E9CE2-5949-4AFA-A98E-3ADFC22B6E7A", "1742AACE-5FA6-4A7C-997A-BC1534817DEA", "79D2EF45-2296-4D64-9686-33DDA5D94A00")> _
Public Class CCustomGroupManager

    '---------------------------------------------------------------------------
    Friend Const GROUP_EXTENSION As String = ".TXT"
    '---------------------------------------------------------------------------
    Friend msPath As String = ""
    '---------------------------------------------------------------------------
    Friend Shared msDefCountry As String
    ''' <summary>
    ''' These shared fields are common to all managers, and CCustomGroup.ParseSymbol reads them for
    ''' lines that lack a country or an exchange.
    ''' </summary>
    Friend Shared msDefExchange As String
    Friend Shared mnDefSymbolType As enuSymbolType
    '---------------------------------------------------------------------------
    Private mcolGroups As CCustomGroupCollection
    ''' <summary>
    ''' Load sets this flag and Unload clears it; LoadOnDemand relies on it to avoid reloading.
    ''' </summary>
    Private mbLoaded As Boolean
    '---------------------------------------------------------------------------
    Public Sub New()
        ' Every new manager resets the shared defaults, overwriting values that another manager
        ' set through its properties.
        msDefCountry = "US"
        msDefExchange = "NASDAQ"
        mnDefSymbolType = enuSymbolType.enuSymbolTypeStock
    End Sub
    '---------------------------------------------------------------------------
    Public Property DefaultCountry() As String
        Get
            Return msDefCountry
        End Get
        Set(ByVal Value As String)
            msDefCountry = Value
        End Set
    End Property
    '---------------------------------------------------------------------------
    Public Property DefaultExchange() As String
        Get
            Return msDefExchange
        End Get
        Set(ByVal Value As String)
            msDefExchange = Value
        End Set
    End Property
    '---------------------------------------------------------------------------
    Public Property DefaultSymbolType() As enuSymbolType
        Get
            Return mnDefSymbolType
        End Get
        Set(ByVal Value As enuSymbolType)
            mnDefSymbolType = Value
        End Set
    End Property
    '---------------------------------------------------------------------------
    ReadOnly Property Groups() As CCustomGroupCollection
        Get
            ' Reading Groups loads the folder on first access.
            LoadOnDemand()
            Return mcolGroups
        End Get
    End Property
    '---------------------------------------------------------------------------
    Public Sub Initialize(ByVal sPath As String)
        ' A fresh collection replaces any previous one, and the loaded flag is not touched here.
        mcolGroups = New CCustomGroupCollection
        'init path
        msPath = sPath
        If Not System.IO.Directory.Exists(sPath) Then
            System.IO.Directory.CreateDirectory(sPath)
        End If
        Return
    End Sub
    '---------------------------------------------------------------------------
    Public Sub Load()
        Dim oFileInfo As IO.DirectoryInfo
        Dim oFileList() As IO.FileInfo
        Dim oGroup As CCustomGroup

        'init unload
        Unload()
        '
        oFileInfo = New IO.DirectoryInfo(msPath)
        ' A missing folder leaves mbLoaded False, so the next LoadOnDemand tries again.
        If Not oFileInfo.Exists Then
            Exit Sub
        End If
        '
        oFileList = oFileInfo.GetFiles("*" & GROUP_EXTENSION)
        For i As Integer = 0 To oFileList.Length - 1
            ' The extension is checked again because a three-letter wildcard pattern in GetFiles
            ' can also match longer extensions that start with the same letters.
            If String.Compare(oFileList(i).Extension, GROUP_EXTENSION, True) = 0 Then
                oGroup = New CCustomGroup
                oGroup.Initialize(oFileList(i).FullName)
                oGroup.Load()
                ' Two files that parse to the same symbol make Add throw, which aborts Load with
                ' mbLoaded still False.
                mcolGroups.Add(oGroup)
            End If
        Next i
        mbLoaded = True
        Return
    End Sub
    '---------------------------------------------------------------------------
    Public Sub Save()
        Dim oGroup As CCustomGroup
        Dim lCount As Integer

        ' Every group file is rewritten, and the summed symbol count is stored in List.info.
        LoadOnDemand()
        For Each oGroup In mcolGroups.Values
            oGroup.Save()
            lCount += oGroup.Count
        Next
        WriteSymbolsCount(lCount)
    End Sub
    '---------------------------------------------------------------------------
    Public Sub Unload()
        mcolGroups.Clear()
        ' Clearing the flag makes the next member that calls LoadOnDemand reread the folder.
        mbLoaded = False
    End Sub
    '---------------------------------------------------------------------------
    Public Sub Refresh()
        Unload()
        Load()
    End Sub
    '---------------------------------------------------------------------------
    Public Function SymbolsCount() As Integer
        ' This counts only what is in memory and does not load first, so it returns 0 before the
        ' groups are loaded.
        Dim nCount As Integer = 0
        For Each oGroup As CCustomGroup In mcolGroups.Values
            nCount += oGroup.Count
        Next
        Return nCount
    End Function
    '---------------------------------------------------------------------------
    Public Sub UpdateSymbolsCount()
        WriteSymbolsCount(SymbolsCount)
    End Sub
    '---------------------------------------------------------------------------
    Public Function ReadSymbolsCount() As Integer
        Return ReadSymbolsCount(msPath)
    End Function
    '---------------------------------------------------------------------------
    Public Shared Function ReadSymbolsCount(ByVal sPath As String) As Integer
        Dim sSymbolCount As String
        ' The count is read from key "Count" in section "General" of List.info, with "0" as the
        ' fallback when the key is absent.
        sSymbolCount = CIni.LoadStringFromIni(sPath & "\List.info", "General", "Count", "0")
        Return StringToIntegerUS(sSymbolCount)
    End Function
    '---------------------------------------------------------------------------
    Private Sub WriteSymbolsCount(ByVal nCount As Integer)
        CIni.SaveStringToIni(msPath & "\List.info", "General", "Count", NumericToUS(nCount))
    End Sub
    '---------------------------------------------------------------------------
    Public Function AddGroup(ByVal sSymbol As String, ByVal sName As String) As CCustomGroup
        ' Loading first makes the duplicate check inside AddGroup see the groups on disk.
        LoadOnDemand()
        'create a new group
        Dim oGroup As New CCustomGroup
        oGroup.Initialize(msPath, sSymbol, sName)
        'add new group
        AddGroup(oGroup)
        Return oGroup
    End Function
    '---------------------------------------------------------------------------
    Public Sub AddGroup(ByVal oGroup As CCustomGroup)
        ' The duplicate check is case-insensitive on the symbol. The group is saved before it is
        ' added, so the file exists on disk, and a failed Save leaves the collection unchanged.
        If GroupExists(oGroup.Symbol) Then Throw New CException("Group already exists: " & oGroup.ToString())
        LoadOnDemand()
        'save new group file to disk
        oGroup.Save()
        'add new group
        mcolGroups.Add(oGroup)
    End Sub
    '---------------------------------------------------------------------------
    Public Sub RemoveGroup(ByVal sSymbol As String)
        LoadOnDemand()
        'check if group exists then delete it
        If mcolGroups.Contains(sSymbol) Then
            ' The group's file is deleted before its entry is dropped; removing a symbol that is
            ' absent does nothing.
            mcolGroups.Item(sSymbol).Delete()
        End If
        'delete group from collection
        mcolGroups.Remove(sSymbol)
    End Sub
    '---------------------------------------------------------------------------
    Public Sub RemoveAllGroups _
        ( _
            ByVal bDeleteFolder As Boolean _
        )

        ' Every file in the folder is deleted, not only the group files, so List.info goes too.
        ' The loaded flag is left as it was.
        Dim asFiles As String() = Directory.GetFiles(msPath, "*.*")
        For i As Integer = 0 To asFiles.Length - 1
            File.Delete(asFiles(i))
        Next
        mcolGroups.Clear()
        If bDeleteFolder Then
            ' The directory delete is non-recursive, so it succeeds only when the folder has no
            ' subfolders left.
            Directory.Delete(msPath)
        End If
        Return
    End Sub
    '---------------------------------------------------------------------------
    Public Sub RenameGroup(ByVal sSymbol As String, ByVal sNewName As String)
        LoadOnDemand()
        ' Renaming an unknown symbol is silently ignored.
        If mcolGroups.Contains(sSymbol) Then
            mcolGroups.Item(sSymbol).Rename(sNewName)
        End If
    End Sub
    '---------------------------------------------------------------------------
    Public Function CreateGroup() As CCustomGroup
        Dim anNothing As CNSSymbol() = Nothing
        ' This creates an empty group through the same dialog path, with zero symbols to copy.
        Return CreateGroup(anNothing, 0)
    End Function
    '---------------------------------------------------------------------------
    Public Function CreateGroup(ByRef aoSymbols() As CNSSymbol, ByVal nNumSymbols As Integer) As CCustomGroup
        Dim oSettings As frmCustomGroupSettings
        Dim oCustomGroup As CCustomGroup
        Dim i As Integer

        LoadOnDemand()

        'edit group settings
        oSettings = New frmCustomGroupSettings
        Try
            oSettings.Initialize(Me)
            ' A cancelled dialog returns Nothing and no group is created.
            If oSettings.ShowDialog <> System.Windows.Forms.DialogResult.OK Then
                oSettings.Close()
                Return Nothing
            End If
            'create a new group
            oCustomGroup = New CCustomGroup
            ' The symbol and name come from the settings form, which was initialized with this
            ' manager.
            oCustomGroup.Initialize(msPath, oSettings.GroupSymbol, oSettings.GroupName)
        Finally
            oSettings.Dispose()
        End Try

        'add symbols to the group
        For i = 0 To nNumSymbols - 1
            ' Symbols are added before AddGroup so that the first Save writes them; duplicate keys
            ' are skipped by AddSymbol.
            oCustomGroup.AddSymbol(aoSymbols(i))
        Next
        '
        AddGroup(oCustomGroup)
        Return oCustomGroup
    End Function
    '---------------------------------------------------------------------------
    Public Function DuplicateGroup(ByVal sSymbol As String) As CCustomGroup
        Dim aoSymbols() As CNSSymbol
        Dim oSourceGroup As CCustomGroup
        Dim oTargetGroup As CCustomGroup
        Dim oSettings As frmCustomGroupSettings

        LoadOnDemand()

        If Not GroupExists(sSymbol) Then Return Nothing

        'symbol has been checked
        oSourceGroup = Groups(sSymbol)
        'edit group settings
        oSettings = New frmCustomGroupSettings
        Try
            oSettings.Initialize(Me)
            ' A cancelled dialog returns Nothing, and the Finally block still disposes the form.
            If oSettings.ShowDialog <> System.Windows.Forms.DialogResult.OK Then
                Return Nothing
            End If
            'create a new group
            oTargetGroup = New CCustomGroup
            oTargetGroup.Initialize(msPath, oSettings.GroupSymbol, oSettings.GroupName)
            'get symbols
            oSourceGroup.GetSymbols(aoSymbols)
            'add symbols to the target group
            For Each oSymbol As CNSSymbol In aoSymbols
                ' The target group gets the source group's symbol objects, and AddGroup then saves
                ' them to the new group's file.
                oTargetGroup.AddSymbol(oSymbol)
            Next
            'save the group and add it to the collection
            AddGroup(oTargetGroup)
            Return oTargetGroup
        Finally
            oSettings.Dispose()
        End Try
    End Function
    '---------------------------------------------------------------------------
    Public Function GroupExists(ByVal sSymbol As String) As Boolean
        LoadOnDemand()
        ' An empty or null symbol reports False instead of throwing.
        Return mcolGroups.ContalandeBex(sSymbol)
    End Function
    '---------------------------------------------------------------------------
    Public Function GroupNameExists(ByVal sName As String) As Boolean
        LoadOnDemand()
        Return mcolGroups.ContainsName(sName)
    End Function
    '---------------------------------------------------------------------------
    Public Function ListExists(ByVal sPath As String, ByVal sName As String) As Boolean
        ' This checks for a subfolder under the given path, named through SymbolToFile, and is
        ' independent of msPath and of the loaded groups.
        Return DirectoryExists(sPath & "\" & _
                               CFileDatabase.SymbolToFile(sName))
    End Function
    '---------------------------------------------------------------------------
    Public Sub RenameList(ByVal sPath As String, ByVal sName As String, ByVal sNewName As String)

        If DirectoryExists(sPath & "\" & _
                           CFileDatabase.SymbolToFile(sName)) Then

            ' The folder is moved only when the source exists; both names go through SymbolToFile.
            IO.Directory.Move(sPath & "\" & _
                              CFileDatabase.SymbolToFile(sName), _
                              sPath & "\" & _
                              CFileDatabase.SymbolToFile(sNewName))
        End If
    End Sub
    '---------------------------------------------------------------------------
    Private Sub LoadOnDemand()
        ' Load runs only while the flag is False; it sets the flag only after the whole folder has
        ' been read successfully.
        If Not mbLoaded Then
            Me.Load()
        End If
    End Sub

End Class
