' Manages the folders, lists and criteria rules held in the Folders collection and in the symbol
' list database. It finds or recreates the special folders, and it adds, clones, moves, renames,
' deletes, exports and imports lists. Most changes build one SQL statement with String.Format and
' apply it through UpdateDBWithListInfo. Names and scripts go through SQLFixup before being placed
' in quoted literals, and timestamps go through DateFormatToUS inside # delimiters. Renames and
' the removal of an ordinary list change memory only after the update reports success, while
' MoveList changes memory first and undoes the move on failure. Rule edits change CriteriaRules in
' memory, and some of them persist the list's script through UpdateOmniScript.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports ICSharpCode.SharpZipLib.Zip
Imports CallaRo
Imports PelviLix

Partial Public Class CSymbolListManager

    ''' <summary>
    ''' Maps a list type to its starting name: symbol and scannable lists share "New List",
    ''' MySymbols uses MYSYMBOLS_LIST_NAME, group lists get "My Group", and any other type gets an
    ''' empty string.
    ''' </summary>
    Private Function GetDefaultListName(nListType As CallaRo.IOmniScansList.enuListType) As String
        Select Case nListType
            Case IOmniScansList.enuListType.SymbolList, IOmniScansList.enuListType.ScannableList
                Return "New List"
            Case IOmniScansList.enuListType.MySymbols
                Return MYSYMBOLS_LIST_NAME
            Case IOmniScansList.enuListType.GroupList
                Return "My Group"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Returns the folder whose ID is "0", creating it with CreateMySymbolsFolderAndList when none
    ''' is found; a Nothing collection falls back to Folders. If another folder already holds the
    ''' reserved name without that ID, it is first renamed to a free name from FindNewFolderName, so
    ''' the reserved name is released before creation.
    ''' </summary>
    Public Function GetMySymbolsFolder(colFolders As CSymbolListFolderCollection) As CSymbolListFolder
        ' With server scans on, callers always get Nothing and must check for it, unlike the two
        ' sibling folder getters below.
        If gbServerScans = True Then Return Nothing
        If colFolders Is Nothing Then colFolders = Folders
        Dim oFolder As CSymbolListFolder = FindFolderByID(colFolders, "0")
        If oFolder Is Nothing Then
            oFolder = FindFolderByName(colFolders, MYSYMBOLS_FOLDER_NAME)
            If oFolder IsNot Nothing Then
                RenameFolder(oFolder, FindNewFolderName(colFolders, MYSYMBOLS_FOLDER_NAME))
            End If
            oFolder = CreateMySymbolsFolderAndList()
        End If

        Return oFolder
    End Function

    ''' <summary>
    ''' Same find-or-create pattern as GetMySymbolsFolder, keyed on MYGROUPS_FOLDER_ID and
    ''' MYGROUPS_FOLDER_NAME, with no server-scans check.
    ''' </summary>
    Public Function GetMyGroupsFolder(colFolders As CSymbolListFolderCollection) As CSymbolListFolder
        If colFolders Is Nothing Then colFolders = Folders
        Dim oFolder As CSymbolListFolder = FindFolderByID(colFolders, MYGROUPS_FOLDER_ID)
        If oFolder Is Nothing Then
            oFolder = FindFolderByName(colFolders, MYGROUPS_FOLDER_NAME)
            If oFolder IsNot Nothing Then
                RenameFolder(oFolder, FindNewFolderName(colFolders, MYGROUPS_FOLDER_NAME))
            End If
            oFolder = CreateMyCustomGroupsFolder()
        End If

        Return oFolder
    End Function

    ''' <summary>
    ''' Same find-or-create pattern, keyed on OMNIVEST_FOLDER_ID and OMNIVEST_FOLDER_NAME, creating
    ''' the folder with CreateOmniVestFolder.
    ''' </summary>
    Public Function GetOmniVestFolder(colFolders As CSymbolListFolderCollection) As CSymbolListFolder
        If colFolders Is Nothing Then colFolders = Folders
        Dim oFolder As CSymbolListFolder = FindFolderByID(colFolders, OMNIVEST_FOLDER_ID)
        If oFolder Is Nothing Then
            oFolder = FindFolderByName(colFolders, OMNIVEST_FOLDER_NAME)
            If oFolder IsNot Nothing Then
                RenameFolder(oFolder, FindNewFolderName(colFolders, OMNIVEST_FOLDER_NAME))
            End If
            oFolder = CreateOmniVestFolder()
        End If

        Return oFolder
    End Function

    Public Function LoadMySymbolsLists(oStaticFolder As CSymbolListFolder) As Boolean
    End Function

    ''' <summary>
    ''' Strips every list except the one with ListID "0" from the My Symbols folder in memory only;
    ''' no SQL is issued.
    ''' </summary>
    Public Sub ClearMySymbolsFolder()
        Dim objList As CSymbolList

        ' GetMySymbolsFolder may create the folder here, and it returns Nothing when server scans
        ' are on, which the check below handles.
        Dim oFolder As CSymbolListFolder = GetMySymbolsFolder(Folders)
        If oFolder IsNot Nothing Then
            ' Lists to drop are gathered first and removed after the loop, so oFolder.Lists is
            ' never changed while For Each is walking it.
            Dim objRemove As New ArrayList
            For Each objList In oFolder.Lists
                If String.Compare(objList.ListID, "0") <> 0 Then
                    objRemove.Add(objList)

                End If
            Next

            For Each objList In objRemove
                oFolder.Lists.Remove(objList)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Inserts a row for a list that already exists in memory, copying its ID, folder, flags and
    ''' script, and returns True only when the insert, the user database check and the profile
    ''' update all pass.
    ''' </summary>
    Public Function AddListToDB(ByVal oSymbolList As CSymbolList) As Boolean
        Dim strSQL As String = ""
        Dim bUserDB As Boolean = True
        With oSymbolList
            ' ListID fills both ListID and ParentListID, and the name fills both ListName and
            ' Description. FolderLookupID, IsAlwaysAnalyzed and TotalCount are fixed at 0. Boolean
            ' properties are formatted by String.Format as True or False. Non-query lists store
            ' "0=1" as SQLText, a condition no row meets.
            strSQL = String.Format("INSERT INTO [{0}] " &
                                   "([ListID],[FolderID],[FolderLookupID],[ParentListID],[ListName],[Description],[IsEditable],[IsViewable],[IsDeletable],[IsAnalyzed],[IsAlwaysAnalyzed],[IsQueryBased],[BasedOn],[TotalCount],[Periodicity],[Compression],[LastEdited],[SQLText],[Script]) " &
                                   "VALUES ({1},{2},0,{1},'{3}','{3}',{10},{11},{12},{13},0,{4},'{5}',0,{6},{7},#{8}#,'{9}','{14}')", _
                                   msSQLSymbolListTable, _
                                   .ListID, _
                                   .FolderID, _
                                   SQLFixup(.ListName), _
                                   .IsQueryBased, _
                                   SQLFixup(.BasedOn), _
                                   CInt(.Periodicity), _
                                   .Compression, _
                                   DateFormatToUS(Now), _
                                   IIf(.IsQueryBased, SQLFixup(.SQLTextBasic), "0=1"), _
                                   .IsEditable, _
                                   .IsViewable, _
                                   .IsDeletable, _
                                   .IsAnalyzed, _
                                   SQLFixup(.Script))

            ' A list counts as having a user database only when msUserDatabase is non-empty.
            bUserDB = (msUserDatabase.Length > 0)

            ' The checks run left to right and stop at the first failure: the insert runs first,
            ' then the user database test, and only with a user database is the analyzed flag
            ' recorded through SetProfileListAnalyzed.
            If UpdateDBWithListInfo(strSQL, .ListType) = False OrElse bUserDB = False OrElse SetProfileListAnalyzed(.ListID, .IsAnalyzed) = False Then
                Return False
            End If

        End With

        Return True
    End Function

    ''' <summary>
    ''' Makes a copy of oSymbolList in oFolder under a name from FindNewListName and a fresh ID from
    ''' GetNewID. The copy is always editable, deletable, viewable and analyzed. After a successful
    ''' insert it copies the symbols and marks the copy analyzed in the profile. Returns the copy,
    ''' or Nothing when the insert fails.
    ''' </summary>
    Public Function CloneList(oSymbolList As CSymbolList, nNewListType As IOmniScansList.enuListType, oFolder As CSymbolListFolder) As CSymbolList
        Dim oNewList As New CSymbolList(FindNewListName(oSymbolList.ListName, True))
        Dim strSQL As String

        With oNewList
            .IsAnalyzed = True
            .IsAlwaysAnalyzed = False
            .IsEditable = True
            .IsDeletable = True
            .IsViewable = True
            .IsQueryBased = oSymbolList.IsQueryBased
            .BasedOn = oSymbolList.BasedOn
            .ListType = nNewListType
            .Count = oSymbolList.Count
            .Description = oSymbolList.Description
            .FolderID = oFolder.FolderID
            .Script = oSymbolList.Script
            .UpdateInterval = oSymbolList.UpdateInterval
            .UpdatePeriodically = oSymbolList.UpdatePeriodically
            ' The new ID is needed before SQLText is built. For example, an ID of 57 gives
            ' "[ScanId]=57", which selects the ScanSymbols rows that AddSymbolsToClonedList later
            ' writes under ID 57.
            .ListID = Convert.ToString(GetNewID(True, nNewListType))
            .SQLText = "[ScanId]=" & oNewList.ListID
            ' As in AddListToDB, a new list is its own parent.
            .ParentListID = .ListID

            ' The copied script is applied to the new list through LoadOmniScript before the list
            ' joins the folder.
            LoadOmniScript(.Script, oNewList, False)

            oFolder.Lists.AddList(oNewList)

            ' Unlike AddListToDB, the four permission and analyzed flags are the literal -1, and
            ' TotalCount takes the source Count. The insert below is applied with the source
            ' list's ListType, not nNewListType.
            strSQL = String.Format("INSERT INTO {0} " &
                       "([ListID],[FolderID],[FolderLookupID],[ParentListID],[ListName],[Description],[IsEditable],[IsViewable],[IsDeletable],[IsAnalyzed],[IsAlwaysAnalyzed],[IsQueryBased],[BasedOn],[TotalCount],[Periodicity],[Compression],[LastEdited],[SQLText],[Script]) " &
                       "VALUES ({1},{2},0,{1},'{3}','{3}',-1,-1,-1,-1,0,{4},'{5}',{6},{7},{8},#{9}#,'{10}','{11}')", _
                      msSQLSymbolListTable, _
                      .ListID, _
                      .FolderID, _
                      SQLFixup(.ListName), _
                          .IsQueryBased, _
                          SQLFixup(.BasedOn), _
                      .Count, _
                      CInt(.Periodicity), _
                      .Compression, _
                      DateFormatToUS(Now), _
                      IIf(.IsQueryBased, SQLFixup(.SQLTextBasic), "0=1"), _
                      SQLFixup(.Script))
        End With

        'Add the new List to the database
        If UpdateDBWithListInfo(strSQL, oSymbolList.ListType) Then
            'Clone the Symbols
            AddSymbolsToClonedList(oSymbolList, oNewList)

            ' Keeps the profile in step with the IsAnalyzed = True given to the copy above.
            SetProfileListAnalyzed(oNewList.ListID, True)
            Return oNewList
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Duplicates the source list's ScanSymbols and ScanSortValues rows under the clone's ID using
    ''' INSERT ... SELECT. These statements run directly on DAOSystemLists, not through
    ''' UpdateDBWithListInfo, so no success value comes back to CloneList. An OmniScan clone is
    ''' passed through ResetList first.
    ''' </summary>
    Private Sub AddSymbolsToClonedList(oOrigList As CSymbolList, oClonedList As CSymbolList)
        If oClonedList.IsOmniScan Then ResetList(oClonedList)
        ' Cloning list 12 into list 57 gives "SELECT 57 AS [ScanId], ... WHERE [ScanId]=12", so
        ' every symbol row of list 12 is written again under 57.
        Dim strSQL As String = String.Format("INSERT INTO [ScanSymbols] SELECT {0} AS [ScanId], [ScanSymbols].[Symbol], [ScanSymbols].[Country], [ScanSymbols].[SymbolType] FROM [ScanSymbols] WHERE [ScanId]={1}", _
                                             oClonedList.ListID, oOrigList.ListID)
        DAOSystemLists.Execute(strSQL)

        ' Same copy for ScanSortValues, whose key column is named ListId instead of ScanId.
        strSQL = String.Format("INSERT INTO [ScanSortValues] SELECT {0} AS [ListId], [ScanSortValues].[Symbol] FROM [ScanSortValues] WHERE [ListId]={1}", _
                               oClonedList.ListID, oOrigList.ListID)
        DAOSystemLists.Execute(strSQL)

    End Sub

    ''' <summary>
    ''' Moves a list between two folders found in Folders and records the new FolderID with a fresh
    ''' LastEdited. Returns False without changing anything when either folder ID is not found.
    ''' </summary>
    Public Function MoveList(oSymbolList As CSymbolList, sNewFolderID As String) As Boolean
        Dim strSQL As String
        strSQL = String.Format("UPDATE [{0}] SET [FolderID]={1}, [LastEdited]=#{2}# WHERE [ListID]={3}", _
                              msSQLSymbolListTable, SQLFixup(sNewFolderID), DateFormatToUS(Now), _
                                oSymbolList.ListID)

        Dim oOldFolder As CSymbolListFolder = FindFolderByID(Folders, oSymbolList.FolderID)
        Dim oNewFolder As CSymbolListFolder = FindFolderByID(Folders, sNewFolderID)
        If oOldFolder Is Nothing OrElse oNewFolder Is Nothing Then
            Return False
        Else
            ' Each Contains test makes its step harmless to repeat, so a list already in the
            ' target folder is not added twice.
            If oOldFolder.Lists.Contains(oSymbolList) Then oOldFolder.Lists.Remove(oSymbolList)
            If oNewFolder.Lists.Contains(oSymbolList) = False Then oNewFolder.Lists.AddList(oSymbolList)
        End If
        ' If the database update fails, the list goes back to its old folder in memory.

        If UpdateDBWithListInfo(strSQL, oSymbolList.ListType) Then
            ' The list's own FolderID changes only after the update succeeds, so during the
            ' database call it still names the old folder.
            oSymbolList.FolderID = sNewFolderID
            Return True
        Else
            If oNewFolder.Lists.Contains(oSymbolList) Then oNewFolder.Lists.Remove(oSymbolList)
            If oOldFolder.Lists.Contains(oSymbolList) = False Then oOldFolder.Lists.AddList(oSymbolList)
            Return False
        End If

    End Function

    ''' <summary>
    ''' The interactive form, which always asks the user before deleting.
    ''' </summary>
    Public Function DeleteFolder(oFolder As CSymbolListFolder) As Boolean
        Return DeleteFolder(oFolder, False)
    End Function

    ''' <summary>
    ''' Deletes a folder and all its lists, asking first unless bSilent is set. Returns False only
    ''' when the user answers No. Once deletion runs it returns True, and the folder leaves Folders
    ''' only if its own row delete succeeds.
    ''' </summary>
    Public Function DeleteFolder(oFolder As CSymbolListFolder, bSilent As Boolean) As Boolean
        Dim strSQL As String = ""
        Dim nMsgBoxResult As Microsoft.VisualBasic.MsgBoxResult
        Dim strListIDs As String = ""

        If bSilent = False Then
            If oFolder.Lists.Count > 0 Then
                ' The wording follows the count: one list reads "1 list that is contained", and
                ' three lists read "3 lists that are contained".
                nMsgBoxResult = NSMsgBox(String.Format("Deleting the folder '{0}' will delete the" & vbCrLf _
                                                      & "{1} list{2} that {3} contained in it.  Continue?", _
                                                      oFolder.FolderName, _
                                                      oFolder.Lists.Count.ToString, _
                                                      IIf(oFolder.Lists.Count > 1, "s", ""), _
                                                      IIf(oFolder.Lists.Count > 1, "are", "is")), _
                                         Microsoft.VisualBasic.MsgBoxStyle.YesNo Or Microsoft.VisualBasic.MsgBoxStyle.Question, "OmniScan Editor")

            Else
                ' An empty folder gets a shorter prompt with no list count.
                nMsgBoxResult = NSMsgBox("Are you sure you want to delete the folder '" & _
                                         oFolder.FolderName & "'?", _
                                         Microsoft.VisualBasic.MsgBoxStyle.YesNo Or Microsoft.VisualBasic.MsgBoxStyle.Question, "OmniScan Editor")
            End If
        End If

        ' In silent mode nMsgBoxResult is never set, and OrElse skips testing it.
        If bSilent = True OrElse nMsgBoxResult = Microsoft.VisualBasic.MsgBoxResult.Yes Then
            'Delete all the lists in the folder
            Dim objList As CSymbolList
            ' One statement removes every list row whose FolderID matches, and its result is not
            ' checked.
            strSQL = String.Format("DELETE FROM {0} WHERE [FolderID]={1}", _
                                   msSQLSymbolListTable, _
                                   oFolder.FolderID)
            UpdateDBWithListInfo(strSQL, IOmniScansList.enuListType.None)

            If oFolder.Lists.Count > 0 Then
                ' Each list is also handed to goTechnicalScans.DeleteList.
                For Each objList In oFolder.Lists
                    If strListIDs.Length > 0 Then strListIDs = strListIDs & ","
                    strListIDs = strListIDs & String.Format("'{0}'", objList.ListID)

                    goTechnicalScans.DeleteList(objList)
                Next
                ' Lists are cleared from memory whether or not the earlier row delete worked.
                oFolder.Lists.Clear()
            End If

            'Delete the folder
            strSQL = String.Format("DELETE FROM {0} WHERE [FolderID] = {1}", _
                                   msSQLSymbolFolderTable, _
                                   oFolder.FolderID)
            If UpdateDBWithListInfo(strSQL, IOmniScansList.enuListType.None) Then
                Folders.Remove(oFolder)
            End If

            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Removes the SymbolList-type lists from each folder with a negative ID, then deletes all
    ''' negative-ID folder rows with a single statement. Returns only that statement's result.
    ''' </summary>
    Public Function DeleteCustomFolders() As Boolean
        Dim strSQL As String
        Dim objFolder As CSymbolListFolder
        Dim objList As CSymbolList

        For Each objFolder In Folders
            ' FolderID is a string here. A negative value marks the folders treated as custom, the
            ' same test that ExportAllCustomLists uses.
            If CInt(objFolder.FolderID) < 0 Then
                ' Matches are collected first, because DeleteList removes from objFolder.Lists,
                ' the collection being enumerated.
                Dim objRemove As New ArrayList
                For Each objList In objFolder.Lists
                    If objList.ListType = IOmniScansList.enuListType.SymbolList Then
                        objRemove.Add(objList)
                    End If
                Next
                For Each objList In objRemove
                    ' The one-argument overload is used here, so the user is asked about each list
                    ' separately.
                    DeleteList(objList)
                Next
            End If
        Next

        strSQL = ""
        strSQL = String.Format("DELETE FROM {0} WHERE [FolderID] < 0", _
                               msSQLSymbolFolderTable)

        Return UpdateDBWithListInfo(strSQL, IOmniScansList.enuListType.None)

    End Function

    ''' <summary>
    ''' The interactive form, which always asks the user before deleting.
    ''' </summary>
    Public Function DeleteList(ByVal oSymbolList As CSymbolList) As Boolean
        Return DeleteList(oSymbolList, False)
    End Function

    ''' <summary>
    ''' Deletes one list after confirmation unless bSilent is set. Returns False when the list's
    ''' folder is not in Folders, when the user declines, or when the row delete fails.
    ''' </summary>
    Public Function DeleteList(ByVal oSymbolList As CSymbolList, ByVal bSilent As Boolean) As Boolean
        Dim oFolder As CSymbolListFolder = FindFolderByID(Folders, oSymbolList.FolderID)
        Dim strSQL As String
        Dim nMsgBoxResult As Microsoft.VisualBasic.MsgBoxResult

        If Not oFolder Is Nothing Then
            If bSilent = False Then
                nMsgBoxResult = NSMsgBox("Are you sure you want to delete the list named" & vbCrLf _
                               & "'" & oSymbolList.ListName & "'?", _
                          Microsoft.VisualBasic.MsgBoxStyle.YesNo Or Microsoft.VisualBasic.MsgBoxStyle.Question, "OmniScan List Manager")
            End If
            If bSilent = True OrElse nMsgBoxResult = MsgBoxResult.Yes Then
                ' Custom groups live in goGroupsManager, not in the list table, so they are
                ' removed there and from the folder without any SQL.
                If oSymbolList.IsCustomGroup Then
                    goGroupsManager.RemoveGroup(oSymbolList.ListID)
                    oFolder.Lists.Remove(oSymbolList)
                    Return True
                Else
                    ' OmniScan lists are reset and marked not analyzed in the profile before the
                    ' row delete, and these steps stay in place even if the delete then fails.
                    If oSymbolList.IsOmniScan Then
                        ResetList(oSymbolList)
                        SetProfileListAnalyzed(oSymbolList.ListID, False)
                    End If
                    strSQL = String.Format("DELETE FROM [{0}] WHERE [ListID]={1}", msSQLSymbolListTable, oSymbolList.ListID)
                    ' The list leaves goTechnicalScans and its folder only after its row is gone.
                    If UpdateDBWithListInfo(strSQL, oSymbolList.ListType) Then
                        goTechnicalScans.DeleteList(oSymbolList)
                        oFolder.Lists.Remove(oSymbolList)
                        Return True
                    End If
                End If
                Return False
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Deletes every list row with a negative ListID in one statement. Lists held in memory are
    ''' left untouched.
    ''' </summary>
    Public Function DeleteCustomLists() As Boolean
        Dim strSQL As String = ""
        strSQL = String.Format("DELETE FROM {0} WHERE [ListID] < 0", msSQLSymbolListTable)

        Return UpdateDBWithListInfo(strSQL, IOmniScansList.enuListType.None)

    End Function

    ''' <summary>
    ''' Builds a My Symbols list named "My " plus CFileDatabase.SymbolToFile of the source name. It
    ''' fills a group file under UserAppPath\My Symbols with the source symbols, grouped by
    ''' sub-group name, then registers the list with AddMySymbolsList. bAlreadyExists reports
    ''' whether a list of that name was found, and sNewListId receives the name, which serves as the
    ''' ID.
    ''' </summary>
    Public Function DuplicateMySymbolsList(ByVal oList As CSymbolList, ByRef bAlreadyExists As Boolean, ByRef sNewListId As String) As Boolean
        Dim sNewListName As String = "My " & CFileDatabase.SymbolToFile(oList.ListName)
        Dim oExistingList As CSymbolList = goSymbolListManager.FindListByName(sNewListName)
        bAlreadyExists = (oExistingList IsNot Nothing)
        If bAlreadyExists = True Then
            If MsgBox(modLocalize.TL("%1 list already exists. Would you like to overwrite it?", sNewListName), vbOKCancel Or vbAbortRetryIgnore Or vbQuestion, modLocalize.TL("List Already Exists")) <> vbYes Then
                Return False
            End If
        End If

        ' The group file is initialized, emptied with RemoveAllGroups and saved before any symbols
        ' are added, so an overwrite starts from an empty file and does not merge with old groups.
        Dim oSymbolGroupsManager As New CCustomGroupManager
        oSymbolGroupsManager.Initialize(UserAppPath & "\My Symbols\" & sNewListName)
        oSymbolGroupsManager.RemoveAllGroups(False)
        oSymbolGroupsManager.Save()

        Dim iMin As Integer
        Dim iMax As Integer
        ' Bounds come from the profile section "<ListName>_Settings". A list named Growth reads
        ' MinGroup and MaxGroup from "Growth_Settings", and both default to 0, which is also their
        ' value when there is no goProfileIni.
        If goProfileIni IsNot Nothing Then
            iMin = goProfileIni.LoadData(oList.ListName & "_Settings", "MinGroup", CInt(0))
            iMax = goProfileIni.LoadData(oList.ListName & "_Settings", "MaxGroup", CInt(0))
        End If

        Dim atSymbols() As tSymbol
        Dim nSymbolCount As Integer
        ' Fills atSymbols and nSymbolCount with the list's symbols for the iMin to iMax group
        ' range.
        oList.GetSymbolsMinMaxGroup(atSymbols, nSymbolCount, iMin, iMax)

        Dim i As Integer
        Dim sGroupName As String
        Dim oSymbol As CNSSymbol
        ' Each symbol goes into a group named after its sub-group, created on first use. A blank
        ' sub-group name goes to "Misc Group", so two symbols with no sub-group end up together
        ' there.
        For i = 0 To nSymbolCount - 1
            sGroupName = goFundamentalScans.GetSubGroupName(atSymbols(i).sSubGroup)
            If sGroupName.Length = 0 Then sGroupName = "Misc Group"
            If oSymbolGroupsManager.GroupExists(sGroupName) = False Then oSymbolGroupsManager.AddGroup(sGroupName, sGroupName)
            oSymbol = New CNSSymbol(atSymbols(i).sSymbol, atSymbols(i).sCountry, atSymbols(i).sExchange, atSymbols(i).nSymbolType)
            oSymbolGroupsManager.Groups(sGroupName).AddSymbol(oSymbol)
        Next
        oSymbolGroupsManager.Save()

        goSymbolListManager.AddMySymbolsList(sNewListName)
        sNewListId = sNewListName
        Return True
    End Function

    ''' <summary>
    ''' Records a list's analyzed flag in the profile and on the object, then calls
    ''' UpdateAllAnalyzedList. Returns False without doing anything when there is no user database.
    ''' Otherwise it returns True without checking the profile call.
    ''' </summary>
    Public Function UpdateAnalyzed(ByVal oSymbolList As CSymbolList, ByVal bIsAnalyzed As Boolean) As Boolean
        If msUserDatabase.Length = 0 Then
            Return False
        End If

        SetProfileListAnalyzed(oSymbolList.ListID, bIsAnalyzed)
        oSymbolList.IsAnalyzed = bIsAnalyzed

        UpdateAllAnalyzedList()
        Return True
    End Function

    Public Sub SaveAnalyzedLists()
    End Sub

    ''' <summary>
    ''' Renames a folder after checking the new name. A blank or whitespace-only name is rejected. A
    ''' name held by another folder is rejected, but a case-only change such as "Tech" to "TECH"
    ''' skips the uniqueness test, because bSame compares without case. FolderName changes only
    ''' after the UPDATE succeeds.
    ''' </summary>
    Public Function RenameFolder(ByVal oFolder As CSymbolListFolder, ByVal sNewName As String) As Boolean
        Dim strSQL As String
        Dim bSame As Boolean

        bSame = String.Compare(sNewName, oFolder.FolderName, True) = 0

        If sNewName.Trim.Length = 0 Then
            NSMsgBox("The OmniScan Folder name must contain one or more alphanumeric characters.", vbOKOnly, "OmniScan Folder Edit")
            Return False
        ElseIf bSame = False AndAlso FolderNameExists(Folders, sNewName) Then
            NSMsgBox(modLocalize.TL(String.Format("The folder name '{0}' has already been used." & "{1}{1}Please select a unique name.", sNewName, vbCrLf)), vbExclamation, "OmniScan")
            Return False
        Else
            strSQL = String.Format("UPDATE [{0}] SET [FolderName]='{1}' WHERE [FolderID]={2}", _
                                   msSQLSymbolFolderTable, _
                                   SQLFixup(sNewName), _
                                   oFolder.FolderID)
            If Not UpdateDBWithListInfo(strSQL, IOmniScansList.enuListType.None) Then
                Return False
            End If

            oFolder.FolderName = sNewName
            Return True
        End If
    End Function

    ''' <summary>
    ''' Renames a list using the same blank-name and uniqueness rules as RenameFolder. A custom
    ''' group must be unique among both group names and list names, is renamed through
    ''' goGroupsManager, and takes its ListName back from the group's DisplayName with no SQL.
    ''' </summary>
    Public Function RenameList(ByVal oSymbolList As CSymbolList, ByVal sNewName As String) As Boolean
        Dim strSQL As String
        Dim bSame As Boolean

        bSame = String.Compare(sNewName, oSymbolList.ListName, True) = 0

        If sNewName.Trim.Length = 0 Then
            NSMsgBox("The new name must contain one or more alphanumeric characters.", vbOKOnly, "OmniScan List Edit")
            Return False
        ElseIf oSymbolList.IsCustomGroup Then
            If goGroupsManager.GroupNameExists(sNewName) OrElse ListNameExists(sNewName) = True Then
                NSMsgBox(modLocalize.TL(String.Format("The Custom Group name '{0}' has already been used." & "{1}{1}Please select a unique name.", sNewName, vbCrLf)), vbExclamation, "Custom Group Edit")
                Return False
            Else
                goGroupsManager.Groups(oSymbolList.ListID).Rename(sNewName)
                oSymbolList.ListName = goGroupsManager.Groups(oSymbolList.ListID).DisplayName
                Return True
            End If
        ElseIf bSame = False AndAlso ListNameExists(sNewName) Then
            NSMsgBox(modLocalize.TL(String.Format("The list name '{0}' has already been used." & "{1}{1}Please select a unique name.", sNewName, vbCrLf)), vbExclamation, "OmniScan")
            Return False
        Else
            ' The placeholders are out of order on purpose: {3} holds the timestamp and {2} holds
            ' the list ID.
            strSQL = String.Format("UPDATE [{0}] SET [ListName]='{1}', [LastEdited]=#{3}#" & _
                                   "WHERE [ListID]={2}", _
                                   msSQLSymbolListTable, _
                                   SQLFixup(sNewName), _
                                   oSymbolList.ListID, _
                                   DateFormatToUS(Now))
            If Not UpdateDBWithListInfo(strSQL, oSymbolList.ListType) Then
                Return False
            End If

            oSymbolList.ListName = sNewName
            Return True
        End If
    End Function

    ''' <summary>
    ''' Puts the one list in a temporary collection so it can go through the same ExportSymbolLists
    ''' routine as several lists.
    ''' </summary>
    Public Function ExportList(ByVal oSymbolList As CSymbolList) As Boolean
        Dim oExportLists As CSymbolListCollection = New CSymbolListCollection
        oExportLists.AddList(oSymbolList)

        Dim bOK As Boolean = ExportSymbolLists(oExportLists, False)
        oExportLists = Nothing

        Return bOK
    End Function

    ''' <summary>
    ''' Backs up only negative-ID folders that are not custom-group, static or OmniVest folders.
    ''' When none qualify, BackupSymbolLists is never called and the result is False.
    ''' </summary>
    Public Function ExportAllCustomLists(bManual As Boolean) As Boolean
        Dim oBackupFolders As CSymbolListFolderCollection = New CSymbolListFolderCollection
        Dim oFolder As CSymbolListFolder
        Dim bOK As Boolean = False

        For Each oFolder In Folders
            If oFolder.IsCustomGroupFolder = False AndAlso oFolder.IsStaticFolder = False AndAlso oFolder.IsOmniVestFolder = False AndAlso CInt(oFolder.FolderID) < 0 Then
                oBackupFolders.AddFolder(oFolder)
            End If
        Next

        If oBackupFolders.Count > 0 Then
            bOK = BackupSymbolLists(oBackupFolders, bManual)
        End If
        oBackupFolders = Nothing
        oFolder = Nothing

        Return bOK
    End Function

    ''' <summary>
    ''' Passes straight through to ImportSymbolList with the target folder.
    ''' </summary>
    Public Function ImportList(ByVal oFolder As CSymbolListFolder) As CSymbolList
        Return ImportSymbolList(oFolder)
    End Function

    ''' <summary>
    ''' An empty sBasedOn matches any list, and the BasedOn comparison ignores case. For example,
    ''' bAnalyzedOnly True with sBasedOn "" gathers every analyzed list.
    ''' </summary>
    Public Function GetLists(ByVal bAnalyzedOnly As Boolean, ByVal sBasedOn As String) As CSymbolListCollection
        'Returns a collection of all lists matching the specified criteria (based on)
        Dim oLists As New CSymbolListCollection
        Dim oFolder As CSymbolListFolder
        Dim oList As CSymbolList

        For Each oFolder In Me.Folders
            For Each oList In oFolder.Lists
                If bAnalyzedOnly = False OrElse oList.IsAnalyzed = True Then
                    If sBasedOn = "" OrElse String.Compare(oList.BasedOn, sBasedOn, True) = 0 Then
                        oLists.AddList(oList)
                    End If
                End If
                ' Every list's GetLists is called with the same collection and filters, whether or
                ' not that list matched itself.
                oList.GetLists(oLists, bAnalyzedOnly, sBasedOn)
            Next
        Next

        Return oLists
    End Function

    ''' <summary>
    ''' Looks up the start list by ID across all folders, and returns False when the ID is not
    ''' found.
    ''' </summary>
    Public Function AddStartList(oSymbolList As CSymbolList, sSymbolListID As String) As Boolean
        Dim oStartList As CSymbolList = FindListByID(Folders, sSymbolListID)
        If oStartList IsNot Nothing Then
            Return AddStartList(oSymbolList, oStartList)
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Adds the start list in memory, then persists the script. The in-memory change stays even
    ''' when UpdateOmniScript fails.
    ''' </summary>
    Public Function AddStartList(ByVal oSymbolList As CSymbolList, oStartList As CSymbolList) As Boolean
        oSymbolList.AddStartList(oStartList)

        Return UpdateOmniScript(oSymbolList, False)
    End Function

    ''' <summary>
    ''' Looks up the start list by ID across all folders, and returns False when the ID is not
    ''' found.
    ''' </summary>
    Public Function DeleteStartList(oSymbolList As CSymbolList, sSymbolListID As String) As Boolean
        Dim oStartList As CSymbolList = FindListByID(Folders, sSymbolListID)
        If oStartList IsNot Nothing Then
            Return DeleteStartList(oSymbolList, oStartList)
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' The script is saved only when the list reports that it actually removed the start list.
    ''' </summary>
    Public Function DeleteStartList(oSymbolList As CSymbolList, oStartList As CSymbolList) As Boolean
        If oSymbolList.DeleteStartList(oStartList) = True Then
            Return UpdateOmniScript(oSymbolList, False)
        End If
        Return False
    End Function

    '----------------------------------------------------------------------------
    ' Rule Methods
    '----------------------------------------------------------------------------

    Public Function AddBlankRule(ByVal oSymbolList As CSymbolList) As CCriteriaRule
        ' The blank rule is only added in memory. No script is rebuilt or saved here, so the
        ' caller must do that later.
        Return oSymbolList.CriteriaRules.AddRule_Blank()
    End Function

    ''' <summary>
    ''' Appends the rule, rebuilds the script with CreateOmniScript, then persists it with
    ''' UpdateOmniScript. The ByRef argument is never reassigned.
    ''' </summary>
    Public Function AddRule(ByVal oSymbolList As CSymbolList, ByRef oCriteriaRule As CCriteriaRule) As Boolean
        oSymbolList.CriteriaRules.Add(oCriteriaRule)
        Call CreateOmniScript(oSymbolList, True)
        Return UpdateOmniScript(oSymbolList, False)
    End Function

    ''' <summary>
    ''' Removes the rule at nIndex, rebuilds and saves the script, and returns True on success.
    ''' </summary>
    Public Function DeleteRule(ByVal oSymbolList As CSymbolList, ByVal nIndex As Integer) As Boolean
        If oSymbolList.CriteriaRules.Count >= nIndex Then
            Dim ofRule As CCriteriaRule = oSymbolList.CriteriaRules.Item(nIndex)
            oSymbolList.CriteriaRules.RemoveAt(nIndex)
            Call CreateOmniScript(oSymbolList, True)

            If UpdateOmniScript(oSymbolList, False) Then
                Return True
            Else
                ' After a failed save the rule goes back to the same index, so the rule order in
                ' memory is as it was before.
                oSymbolList.CriteriaRules.Insert(nIndex, ofRule)
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Index 0 cannot move up. Otherwise the rule swaps with the one before it by removing and
    ''' reinserting it: rules A,B,C with nIndex 2 become A,C,B.
    ''' </summary>
    Public Function MoveRuleUp(ByVal oSymbolList As CSymbolList, ByVal nIndex As Integer) As Boolean
        If nIndex = 0 Then Return False

        If oSymbolList.CriteriaRules.Count >= nIndex Then
            Dim ofRule As CCriteriaRule = oSymbolList.CriteriaRules.Item(nIndex)
            oSymbolList.CriteriaRules.RemoveAt(nIndex)
            oSymbolList.CriteriaRules.Insert(nIndex - 1, ofRule)

            ' The new order is persisted with UpdateOmniScript, and the in-memory order stays even
            ' if that fails.
            Return UpdateOmniScript(oSymbolList, False)
        End If

        Return False
    End Function

    ''' <summary>
    ''' The last index cannot move down. Otherwise the rule swaps with the one after it: rules A,B,C
    ''' with nIndex 0 become B,A,C.
    ''' </summary>
    Public Function MoveRuleDown(ByVal oSymbolList As CSymbolList, ByVal nIndex As Integer) As Boolean
        If nIndex = oSymbolList.CriteriaRules.Count - 1 Then Return False

        If oSymbolList.CriteriaRules.Count >= nIndex Then
            Dim ofRule As CCriteriaRule = oSymbolList.CriteriaRules.Item(nIndex)
            oSymbolList.CriteriaRules.RemoveAt(nIndex)
            oSymbolList.CriteriaRules.Insert(nIndex + 1, ofRule)

            Return UpdateOmniScript(oSymbolList, False)
        End If

        Return False
    End Function

    ''' <summary>
    ''' Sets the text and type on the rule object and returns that same object. Nothing is written
    ''' to the database or script here.
    ''' </summary>
    Public Function UpdateRule_Text(ByVal oCriteriaRule As CCriteriaRule, ByVal enuRuleType As enuCriteriaRuleType, _
                               ByVal sRuleText As String) As CCriteriaRule


        oCriteriaRule.RuleText = sRuleText
        oCriteriaRule.CriteriaRuleType = enuRuleType

        Return oCriteriaRule

    End Function

    Public Function UpdateRule_Text(ByVal oSymbolList As CSymbolList, ByVal nRuleIndex As Integer, ByVal enuRuleType As enuCriteriaRuleType, _
                               ByVal sRuleText As String) As CCriteriaRule


        ' An index at or past Count returns Nothing instead of a rule.
        If nRuleIndex < oSymbolList.CriteriaRules.Count Then Return UpdateRule_Text(oSymbolList.CriteriaRules.Item(nRuleIndex), enuRuleType, sRuleText)
        Return Nothing

    End Function

    Public Function UpdateRule_Range(ByVal oSymbolList As CSymbolList, ByVal nRuleIndex As Integer, ByVal enuRuleType As enuCriteriaRuleType, ByVal sFieldShortName As String, _
                                ByVal sFieldDisplayName As String, ByVal decLowerValue As Decimal, ByVal decUpperValue As Decimal) As CCriteriaRule
        ' Within range, the rule is handed to the UpdateRule_Range overload that takes a
        ' CCriteriaRule; otherwise Nothing is returned.
        If nRuleIndex < oSymbolList.CriteriaRules.Count Then Return UpdateRule_Range(oSymbolList.CriteriaRules.Item(nRuleIndex), enuRuleType, sFieldShortName, sFieldDisplayName, decLowerValue, decUpperValue)
        Return Nothing
    End Function

End Class
