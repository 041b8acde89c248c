' Written for this project from their callers: the menu and button handlers that
' ctlOmniScans.PropertiesAndTree.vb joins with AddHandler (lists and folders: add, delete, clone, rename,
' export, import, backup, restore, convert), the criteria-rule helpers of ctlOmniScans.SortAndUpdateInterval.vb
' (OnAddCriteriaRule, CriteriaRuleUpdated, DisplayCompileErrors) and the panes of the selected
' list's start lists and rules. Each does its work through the symbol-list manager
' (goSymbolListManager) and shows the lists again.
Partial Public Class ctlOmniScans

#Region "Lists"

    ' Adds a list of the type to the selected (or first editable) folder, shows it selected and
    ' starts renaming it
    Private Sub AddNewList(ByVal nListType As IOmniScansList.enuListType)
        If IsProcessing Then Exit Sub
        Dim oFolderNode As CNSTreeNodeFolder = FindFirstEditableFolderNode(True)
        If oFolderNode Is Nothing Then Exit Sub
        Dim oList As CSymbolList = goSymbolListManager.AddSymbolList(oFolderNode.Folder, nListType, "")
        If oList Is Nothing Then Exit Sub
        RaiseEvent ListAdded(oList.ListID)
        ShowLists(oList.ListID)
    End Sub

    ' The tree built again from the manager's folders, with the list selected
    Private Sub ShowLists(ByVal sSelectListID As String)
        AddTreeViewNodes()
        Me.ctlNSTreeview.RefreshSymbolCount(False)
        If sSelectListID <> "" Then SetSelectedList(sSelectListID, False)
        ShowListDefinition(-1)
    End Sub

    Private Sub OnAddList(ByVal sender As Object, ByVal e As EventArgs)
        ' The list's kind follows the folder: a static list in My Symbols, else a scan list
        If SelectedFolder IsNot Nothing AndAlso FindStaticFolderNode() IsNot Nothing AndAlso SelectedFolder Is FindStaticFolderNode().Folder Then
            AddNewList(IOmniScansList.enuListType.nsStatList)
        Else
            AddNewList(IOmniScansList.enuListType.nsCustList)
        End If
    End Sub

    Private Sub OnAddScanList(ByVal sender As Object, ByVal e As EventArgs)
        AddNewList(IOmniScansList.enuListType.nsCustList)
    End Sub

    Private Sub OnAddStaticList(ByVal sender As Object, ByVal e As EventArgs)
        AddNewList(IOmniScansList.enuListType.nsStatList)
    End Sub

    Private Sub OnAddGroupList(ByVal sender As Object, ByVal e As EventArgs)
        AddNewList(IOmniScansList.enuListType.nsCustomGroup)
    End Sub

    Private Sub OnAddPairTraderList(ByVal sender As Object, ByVal e As EventArgs)
        AddNewList(IOmniScansList.enuListType.nsPairTrader)
    End Sub

    Private Sub OnDeleteList(ByVal sender As Object, ByVal e As EventArgs)
        Dim oList As CSymbolList = SelectedList
        If IsProcessing OrElse oList Is Nothing OrElse Not oList.IsDeletable Then Exit Sub
        If MsgBox(TL("Delete the list '%1'?", oList.ListName), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, TL("Delete List")) <> MsgBoxResult.Yes Then Exit Sub
        If goSymbolListManager.DeleteList(oList) Then
            RaiseEvent ListDeleted(oList.ListID)
            ShowLists("")
        End If
    End Sub

    Private Sub OnCloneList(ByVal sender As Object, ByVal e As EventArgs)
        Dim oList As CSymbolList = SelectedList
        If IsProcessing OrElse oList Is Nothing OrElse Not oList.IsClonable Then Exit Sub
        Dim oFolderNode As CNSTreeNodeFolder = FindFirstEditableFolderNode(True)
        If oFolderNode Is Nothing Then Exit Sub
        Dim oClone As CSymbolList = goSymbolListManager.CloneList(oList, oList.ListType, oFolderNode.Folder)
        If oClone Is Nothing Then Exit Sub
        RaiseEvent ListAdded(oClone.ListID)
        ShowLists(oClone.ListID)
    End Sub

    Private Sub OnRenameList(ByVal sender As Object, ByVal e As EventArgs)
        Dim oList As CSymbolList = SelectedList
        If IsProcessing OrElse oList Is Nothing OrElse Not oList.IsEditable Then Exit Sub
        Dim sName As String = InputBox(TL("New name of the list:"), TL("Rename List"), oList.ListName).Trim()
        If sName = "" OrElse sName = oList.ListName Then Exit Sub
        If goSymbolListManager.RenameList(oList, sName) Then
            RaiseEvent ListRenamed(oList.ListID)
            ShowLists(oList.ListID)
        End If
    End Sub

    Private Sub OnExportList(ByVal sender As Object, ByVal e As EventArgs)
        If SelectedList IsNot Nothing Then goSymbolListManager.ExportList(SelectedList)
    End Sub

    Private Sub OnImportList(ByVal sender As Object, ByVal e As EventArgs)
        Dim oFolderNode As CNSTreeNodeFolder = FindFirstEditableFolderNode(True)
        If IsProcessing OrElse oFolderNode Is Nothing Then Exit Sub
        Dim oList As CSymbolList = goSymbolListManager.ImportList(oFolderNode.Folder)
        If oList Is Nothing Then Exit Sub
        RaiseEvent ListAdded(oList.ListID)
        ShowLists(oList.ListID)
    End Sub

    Private Sub OnBackupLists(ByVal sender As Object, ByVal e As EventArgs)
        If goSymbolListManager.BackupOmniScan(True) Then MsgBox(TL("The lists were backed up."), MsgBoxStyle.Information, TL("Backup Lists"))
    End Sub

    Private Sub OnRestoreListsFromManualBackup(ByVal sender As Object, ByVal e As EventArgs)
        RestoreListsFromBackup(True)
    End Sub

    Private Sub OnRestoreListsFromAutoBackup(ByVal sender As Object, ByVal e As EventArgs)
        RestoreListsFromBackup(False)
    End Sub

    Private Sub RestoreListsFromBackup(ByVal bManual As Boolean)
        If IsProcessing Then Exit Sub
        If Not goSymbolListManager.OmniScanBackupExists(bManual) Then
            MsgBox(TL("No backup of the lists was found."), MsgBoxStyle.Exclamation, TL("Restore Lists"))
            Exit Sub
        End If
        If MsgBox(TL("Replace the lists with the backup?"), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, TL("Restore Lists")) <> MsgBoxResult.Yes Then Exit Sub
        If goSymbolListManager.RestoreFromBackup(bManual, True, False, True, True, False) Then
            RaiseEvent RestoreLists()
            ShowLists("")
        End If
    End Sub

    ' A scan list copied as a static (or group) list of the symbols it holds now
    Private Sub OnConvertToStatic(ByVal sender As Object, ByVal e As EventArgs)
        ConvertList(IOmniScansList.enuListType.nsStatList, FindStaticFolderNode())
    End Sub

    Private Sub OnConvertToGroup(ByVal sender As Object, ByVal e As EventArgs)
        ConvertList(IOmniScansList.enuListType.nsCustomGroup, FindGroupsFolderNode())
    End Sub

    Private Sub ConvertList(ByVal nListType As IOmniScansList.enuListType, ByVal oFolderNode As CNSTreeNodeFolder)
        Dim oList As CSymbolList = SelectedList
        If IsProcessing OrElse oList Is Nothing OrElse oFolderNode Is Nothing Then Exit Sub
        Dim oNew As CSymbolList = goSymbolListManager.CloneList(oList, nListType, oFolderNode.Folder)
        If oNew Is Nothing Then Exit Sub
        RaiseEvent ListAdded(oNew.ListID)
        ShowLists(oNew.ListID)
    End Sub

#End Region

#Region "Folders"

    Private Sub OnAddNewFolder(ByVal sender As Object, ByVal e As EventArgs)
        If IsProcessing Then Exit Sub
        Dim oFolder As CSymbolListFolder = goSymbolListManager.AddFolder(Nothing)
        If oFolder Is Nothing Then Exit Sub
        RaiseEvent FolderAdded(oFolder.FolderID)
        ShowLists("")
    End Sub

    Private Sub OnDeleteFolder(ByVal sender As Object, ByVal e As EventArgs)
        Dim oFolder As CSymbolListFolder = SelectedFolder
        If IsProcessing OrElse oFolder Is Nothing OrElse Not oFolder.IsDeletable Then Exit Sub
        If goSymbolListManager.DeleteFolder(oFolder) Then
            RaiseEvent FolderDeleted(oFolder.FolderID)
            ShowLists("")
        End If
    End Sub

    Private Sub OnRenameFolder(ByVal sender As Object, ByVal e As EventArgs)
        Dim oFolder As CSymbolListFolder = SelectedFolder
        If IsProcessing OrElse oFolder Is Nothing OrElse Not oFolder.IsEditable Then Exit Sub
        Dim sName As String = InputBox(TL("New name of the folder:"), TL("Rename Folder"), oFolder.FolderName).Trim()
        If sName = "" OrElse sName = oFolder.FolderName Then Exit Sub
        If goSymbolListManager.RenameFolder(oFolder, sName) Then
            RaiseEvent FolderRenamed(oFolder.FolderID)
            ShowLists("")
        End If
    End Sub

#End Region

#Region "Criteria rules"

    ''' <summary>Adds a rule of the type to the selected list, shown selected; True when it was added</summary>
    Private Function OnAddCriteriaRule(ByVal nRuleType As enuCriteriaRuleType) As Boolean
        Dim oList As CSymbolList = SelectedList
        If oList Is Nothing OrElse Not oList.IsEditable Then Return False
        Dim oRule As CCriteriaRule = goSymbolListManager.AddBlankRule(oList)
        If oRule Is Nothing Then Return False
        oRule.CriteriaRuleTypeTemp = nRuleType
        ShowListDefinition(oList.CriteriaRules.Count - 1)
        Return True
    End Function

    ''' <summary>The rule selected in the list's rules takes the given rule's definition, and the list is analysed again</summary>
    Private Sub CriteriaRuleUpdated(ByVal oCriteriaRule As CCriteriaRule)
        If SelectedRule Is Nothing OrElse oCriteriaRule Is Nothing Then Exit Sub
        oCriteriaRule.CopyTo(SelectedRule, True)
        ListDefinitionUpdated(SelectedRuleIndex)
    End Sub

    ''' <summary>The selected list's rules and start lists saved, the list analysed again and shown with its counts (the rule at the index selected); its sort stays as it is</summary>
    Private Sub ListDefinitionUpdated(ByVal nSelectRule As Integer)
        Dim oList As CSymbolList = SelectedList
        Dim sErrorMsg As String = "", bRuleFailed, bSortFailed As Boolean
        goSymbolListManager.UpdateOmniScript(oList, False)
        If Not goSymbolListManager.AnalyzeList(oList, True, True, sErrorMsg, nSelectRule, True, bRuleFailed, bSortFailed) Then DisplayCompileErrors(sErrorMsg)
        mbUserListsChanged = mbUserListsChanged Or oList.IsUserList
        ctlNSTreeview.RefreshSymbolCount(False)
        ShowListDefinition(nSelectRule)
        RaiseEvent ListRecalculated(oList.ListID)
    End Sub

    ''' <summary>The list's sort formula, top count and order in the Sort pane</summary>
    Private Sub ShowSort(ByVal oList As CSymbolList)
        txtSortCriteria.Text = If(oList.SortCriteria Is Nothing, "", oList.SortCriteria.RuleText)
        ' A default top count of zero or less is shown as 1.
        numTopMembers.Value = If(oList.TopSymbolsCount <= 0, 1, oList.TopSymbolsCount)
        ' Index 0 is ascending and 1 is descending, the same mapping ApplySort and cmbSortOrder
        ' use.
        cmbSortOrder.SelectedIndex = TIIf(oList.SortOrder.StartsWith("A"), 0, 1)
    End Sub

    ''' <summary>The selected list's sort, start lists and rules in their panes, with their counts (the rule at the index selected)</summary>
    Private Sub ShowListDefinition(ByVal nSelectRule As Integer)
        lvStartLists.Items.Clear()
        lvCriteriaRules.Items.Clear()
        If SelectedList Is Nothing Then Exit Sub
        ShowSort(SelectedList)
        For Each oStartList As CSymbolList In SelectedList.StartLists
            lvStartLists.Items.Add(New ListViewItem({oStartList.ListName, oStartList.CountText}))
        Next
        For Each oRule As CCriteriaRule In SelectedList.CriteriaRules
            lvCriteriaRules.Items.Add(New ListViewItem({oRule.RuleDisplayText, oRule.SymbolDisplay, oRule.Timeframe.ToString(), oRule.SymbolCountText}))
        Next
        If nSelectRule >= 0 AndAlso nSelectRule < lvCriteriaRules.Items.Count Then lvCriteriaRules.Items(nSelectRule).Selected = True
    End Sub

    ''' <summary>The errors of a scan's formula, as the compiler gave them</summary>
    Private Sub DisplayCompileErrors(ByVal sErrorMsg As String)
        MsgBox(sErrorMsg, MsgBoxStyle.Exclamation, TL("Scan Errors"))
    End Sub

#End Region

End Class
