' Shows symbol lists grouped into folders in a tree and keeps the tree, the criteria-rule list
' view and the context menus in step with the selection. The folder and list nodes are built from
' goSymbolListManager, filtered by the timeframe fields that SetTimeframeFilter stores. Lists are
' found, selected or checked by ID or by name through depth-first recursion into nested lists
' under each top-level folder node. Other helpers find or create the folder node that new lists go
' into, wire the menu and button handlers in add/remove pairs, and set menu visibility from the
' selected list or folder. Before mbIsInitialized is set, the public entry points only record
' state or do nothing.
Option Strict Off
Option Explicit On

Imports CallaRo
Imports NSDefinitions
Imports NSIndicators
Imports PelviLix

Partial Public Class ctlOmniScans
	Inherits CallaRo.ctlVB6UserControlBase

	''' <summary>
	''' SetTimeframeFilter, SetSelectedList, SetSelectedListByName and CheckList all check this flag
	''' before touching the tree.
	''' </summary>
	Public ReadOnly Property IsInitialized() As Boolean
		Get
			Return mbIsInitialized
		End Get
	End Property

	''' <summary>
	''' The setter replaces the reference that every Me.ctlNSTreeview call in this class uses
	''' afterwards.
	''' </summary>
	Public Property NSTreeviewCtrl() As ctlNSTreeview
		Get
			Return ctlNSTreeview
		End Get
		Set(ByVal newValue As ctlNSTreeview)
			ctlNSTreeview = newValue
		End Set
	End Property


	''' <summary>
	''' Gives Nothing when no node is selected or the selected node is a folder, so callers can use
	''' Is Nothing to tell a list selection from anything else.
	''' </summary>
	Public ReadOnly Property SelectedList() As CSymbolList
		Get
			If (Not moTreeView Is Nothing) AndAlso (Not moTreeView.SelectedNode Is Nothing) AndAlso (TypeOf moTreeView.SelectedNode Is CNSTreeNodeSymbolList) Then
				Return CType(moTreeView.SelectedNode, CNSTreeNodeSymbolList).SymbolList
			Else
				Return Nothing
			End If
		End Get
	End Property

	''' <summary>
	''' Returns String.Empty instead of Nothing, so callers can compare the name without a null
	''' check.
	''' </summary>
	Public ReadOnly Property SelectedListName() As String
		Get
			If SelectedList Is Nothing Then
				Return String.Empty
			Else
				Return SelectedList.ListName
			End If
		End Get
	End Property


	''' <summary>
	''' Unlike SelectedList, this does not test moTreeView for Nothing first, so it needs the tree
	''' to exist.
	''' </summary>
	Private ReadOnly Property SelectedFolder() As CSymbolListFolder
		Get
			If Not moTreeView.SelectedNode Is Nothing AndAlso TypeOf moTreeView.SelectedNode Is CNSTreeNodeFolder Then
				Return CType(moTreeView.SelectedNode, CNSTreeNodeFolder).Folder
			Else
				Return Nothing
			End If
		End Get
	End Property

	''' <summary>
	''' Maps exactly one selected row of lvCriteriaRules to the rule at the same index. For example,
	''' with 3 rules and row 3 selected, 3 &lt; 3 fails and the result is Nothing; selecting zero
	''' rows or several rows also gives Nothing.
	''' </summary>
	Private ReadOnly Property SelectedRule() As CCriteriaRule
		Get
			If (Not SelectedList Is Nothing) AndAlso (Me.lvCriteriaRules.SelectedIndices.Count = 1) AndAlso (Me.lvCriteriaRules.SelectedIndices(0) < SelectedList.CriteriaRules.Count) Then
				Return SelectedList.CriteriaRules(Me.lvCriteriaRules.SelectedIndices(0))
			Else
				Return Nothing
			End If
		End Get
	End Property

	''' <summary>
	''' An index at or past the end gives "" rather than an exception; a negative index is not
	''' guarded.
	''' </summary>
	Private ReadOnly Property FundamentalFields(ByVal nIndex As Integer) As String
		Get
			If nIndex < masFundamentalFields.Count Then
				Return Convert.ToString(masFundamentalFields(nIndex))
			Else
				Return ""
			End If
		End Get
	End Property


	''' <summary>
	''' MoveListToNewFolder sets this around its node surgery and exits at once if it is already
	''' set.
	''' </summary>
	Private Property IsProcessing() As Boolean
		Get
			Return mbIsProcessing
		End Get
		Set(ByVal Value As Boolean)
			mbIsProcessing = Value
		End Set
	End Property


	''' <summary>
	''' The folder rebuild clears all nodes, so symbol counts are refreshed afterwards with True.
	''' </summary>
	Friend Sub InitializeSymbolLists()

		AddTreeViewNodes()
		Me.ctlNSTreeview.RefreshSymbolCount(True)

	End Sub

    ''' <summary>
    ''' Before initialization, only the filter and the timeframe are stored, and the tree is built
    ''' from them later. After initialization, the tree is rebuilt unless the call repeats
    ''' enuSpecific with the same strict flag and a timeframe whose CompareTo gives 0; any other
    ''' filter value, or a Nothing timeframe on either side, always forces a rebuild.
    ''' </summary>
    Public Sub SetTimeframeFilter(ByVal nFilter As enuTimeframeFilter, ByVal oTimeframe As CPeriod, ByVal bStrictTimeframeFilter As Boolean)

        If Not IsInitialized Then
            mnTimeframeFilter = nFilter
            moSelectedTimeframe = oTimeframe
            Exit Sub
        End If

        If (mnTimeframeFilter <> nFilter) OrElse (mbStrictTimeframeFilter <> bStrictTimeframeFilter) OrElse (mnTimeframeFilter <> enuTimeframeFilter.enuSpecific) OrElse (moSelectedTimeframe Is Nothing) OrElse (oTimeframe Is Nothing) OrElse (moSelectedTimeframe.CompareTo(oTimeframe) <> 0) Then

            mnTimeframeFilter = nFilter
            mbStrictTimeframeFilter = bStrictTimeframeFilter
            moSelectedTimeframe = oTimeframe

            ' The control is hidden while it is rebuilt, and the Finally block shows it again even
            ' if InitializeSymbolLists throws.
            Me.ctlNSTreeview.Visible = False

            Try
                Me.ctlNSTreeview.LoadingTreeview = True
                InitializeSymbolLists()
                Me.ctlNSTreeview.LoadingTreeview = False
            Finally
                Me.ctlNSTreeview.Visible = True
            End Try
        End If

    End Sub

	''' <summary>
	''' Only top-level folder nodes are searched, and the loop stops at the first match, which is
	''' then selected and given focus. When nothing matches, the selection is left as it was, apart
	''' from the optional reset.
	''' </summary>
	Public Sub SetSelectedList(ByVal sSymbolListID As String, ByVal bResetView As Boolean)
		If mbSuspendSetSelectedList OrElse (Not IsInitialized) Then Exit Sub

		If bResetView Then
			Me.ctlNSTreeview.ResetTreeview()
		End If
		For Each oFolderNode As TreeNode In moTreeView.Nodes
			If TypeOf oFolderNode Is CNSTreeNodeFolder Then
				If FindSymbolListNode(oFolderNode.Nodes, sSymbolListID) Then
					MyBase.Focus()
					Exit For
				End If
			End If
		Next
	End Sub

	''' <summary>
	''' Works like SetSelectedList, but it always resets the view first and matches by list name
	''' instead of ID.
	''' </summary>
	Public Sub SetSelectedListByName(ByVal sSymbolListName As String)
		If mbSuspendSetSelectedList OrElse (Not IsInitialized) Then Exit Sub

		Me.ctlNSTreeview.ResetTreeview()
		For Each oFolderNode As TreeNode In moTreeView.Nodes
			If TypeOf oFolderNode Is CNSTreeNodeFolder Then
				If FindSymbolListNodeByName(oFolderNode.Nodes, sSymbolListName) Then
					MyBase.Focus()
					Exit For
				End If
			End If
		Next
	End Sub

	''' <summary>
	''' Changes the analyzed flag and the checkbox of the matching list; selection and focus are
	''' left alone.
	''' </summary>
	Public Sub CheckList(ByVal sSymbolListID As String, ByVal bCheck As Boolean)
		If mbSuspendSetSelectedList OrElse (Not IsInitialized) Then Exit Sub

		For Each oFolderNode As TreeNode In moTreeView.Nodes
			If TypeOf oFolderNode Is CNSTreeNodeFolder Then
				If CheckSymbolListNode(oFolderNode.Nodes, sSymbolListID, bCheck) Then
					Exit For
				End If
			End If
		Next

	End Sub

	''' <summary>
	''' Depth-first search that goes into a list node's children only when its model has sub-lists.
	''' On a match it sets the model's IsAnalyzed, the node's Checked and CheckBoxState, and the
	''' drawn state in the tree control, then returns True so every outer loop stops.
	''' </summary>
	Private Function CheckSymbolListNode(ByVal oTreeNodes As TreeNodeCollection, ByVal sSymbolListID As String, ByVal bCheck As Boolean) As Boolean

		For Each oNode As TreeNode In oTreeNodes
			If TypeOf oNode Is CNSTreeNodeSymbolList Then
				Dim oNodeList As CNSTreeNodeSymbolList = CType(oNode, CNSTreeNodeSymbolList)
				If oNodeList.SymbolList.ListID = sSymbolListID Then
					oNodeList.SymbolList.IsAnalyzed = bCheck
					oNodeList.Checked = bCheck
					oNodeList.CheckBoxState = DirectCast(IIf(bCheck, enuCheckBoxState.enuChecked, enuCheckBoxState.enuUnchecked), enuCheckBoxState)
					oNode.Checked = bCheck
					Me.ctlNSTreeview.SetTreeNodeState(oNode, DirectCast(IIf(bCheck, enuCheckBoxState.enuChecked, enuCheckBoxState.enuUnchecked), enuCheckBoxState))
					Return True
				ElseIf oNodeList.SymbolList.Lists.Count > 0 Then
					If CheckSymbolListNode(oNode.Nodes, sSymbolListID, bCheck) Then
						Return True
					End If
				End If
			End If
		Next

		Return False

	End Function

	''' <summary>
	''' The first ID match in tree order is selected and its symbol count refreshed inside the
	''' recursion. Child nodes that are not list nodes are skipped and not searched into.
	''' </summary>
	Private Function FindSymbolListNode(ByVal oTreeNodes As TreeNodeCollection, ByVal sSymbolListID As String) As Boolean
		Dim oNodeList As CNSTreeNodeSymbolList

		For Each oNode As TreeNode In oTreeNodes
			If TypeOf oNode Is CNSTreeNodeSymbolList Then
				oNodeList = CType(oNode, CNSTreeNodeSymbolList)
				If oNodeList.SymbolList.ListID = sSymbolListID Then
					moTreeView.SelectedNode = oNodeList
					Me.ctlNSTreeview.RefreshSelectedSymbolCount(False, True)
					Return True
				Else
					If oNodeList.SymbolList.Lists.Count > 0 Then
						If FindSymbolListNode(oNode.Nodes, sSymbolListID) Then
							Return True
						End If
					End If
				End If
			End If
		Next

		oNodeList = Nothing

		Return False

	End Function

	''' <summary>
	''' String.Compare with ignoreCase True, so "tech" matches "Tech"; when names repeat, the first
	''' one in tree order wins.
	''' </summary>
	Private Function FindSymbolListNodeByName(ByVal oTreeNodes As TreeNodeCollection, ByVal sSymbolListName As String) As Boolean
		Dim oNodeList As CNSTreeNodeSymbolList

		For Each oNode As TreeNode In oTreeNodes
			If TypeOf oNode Is CNSTreeNodeSymbolList Then
				oNodeList = CType(oNode, CNSTreeNodeSymbolList)
				If String.Compare(oNodeList.SymbolList.ListName, sSymbolListName, True) = 0 Then
					moTreeView.SelectedNode = oNodeList
					Me.ctlNSTreeview.RefreshSelectedSymbolCount(False, True)
					Return True
				Else
					If oNodeList.SymbolList.Lists.Count > 0 Then
						If FindSymbolListNodeByName(oNode.Nodes, sSymbolListName) Then
							Return True
						End If
					End If
				End If
			End If
		Next

		oNodeList = Nothing

		Return False

	End Function

	''' <summary>
	''' Polls the text box until its upper-cased text stays the same for 50 checks in a row, 5 ms
	''' apart, which is about 250 ms of no change. Any change resets the count to 0. DoEvents lets
	''' pending keystrokes reach the box during the wait. Empty text ends the wait at once, and the
	''' settled text is returned through sSearchString.
	''' </summary>
	Private Sub WaitForStringToStopChanging(ByRef sSearchString As String, ByVal txtTargetTextBox As TextBox)

		Dim nLoopCount As Integer


		nLoopCount = 0
		While nLoopCount < 50
			System.Threading.Thread.Sleep(5)
			System.Windows.Forms.Application.DoEvents()
			If sSearchString <> txtTargetTextBox.Text.ToUpper Then
				sSearchString = txtTargetTextBox.Text.ToUpper
				nLoopCount = 0
			Else
				nLoopCount = nLoopCount + 1
			End If

			If sSearchString.Length = 0 Then Exit While

		End While

	End Sub

    ''' <summary>
    ''' Returns True with bIsList False for a selected static or OmniVest folder. When a list is
    ''' selected, it sets bIsList True and returns that list's IsStatic. When neither a folder nor a
    ''' list is selected, it returns False and leaves bIsList unchanged.
    ''' </summary>
    Private Function IsSelectedNodeStatic(ByRef bIsList As Boolean) As Boolean
        Dim oFolder As CSymbolListFolder = SelectedFolder
        Dim oStaticFolder As CSymbolListFolder = goSymbolListManager.GetMySymbolsFolder(Nothing)

        If oFolder IsNot Nothing Then
            If oFolder.IsStaticFolder OrElse oFolder.IsOmniVestFolder Then
                bIsList = False
                Return True
            End If
        ElseIf SelectedList IsNot Nothing Then
            bIsList = True
            Return SelectedList.IsStatic
        End If

        Return False
    End Function

	''' <summary>
	''' When the selection is static, the result is the selected folder node, or the parent of the
	''' selected list, which must then be a folder. Otherwise it searches the top-level nodes for
	''' the My Symbols folder by CompareTo and, if that is missing, creates it at index 0. The For
	''' Each casts every top-level node to CNSTreeNodeFolder, so the root must hold only folders.
	''' </summary>
	Private Function FindStaticFolderNode() As CNSTreeNodeFolder
		Dim oFolder As CSymbolListFolder = goSymbolListManager.GetMySymbolsFolder(Nothing)
		Dim oFolderNode As CNSTreeNodeFolder = Nothing
		Dim bIsList As Boolean

        If IsSelectedNodeStatic(bIsList) Then
            If bIsList Then
                Return CType(moTreeView.SelectedNode.Parent, CNSTreeNodeFolder)
            Else
                Return CType(moTreeView.SelectedNode, CNSTreeNodeFolder)
            End If
        ElseIf oFolderNode Is Nothing Then
            For Each oFolderNode In moTreeView.Nodes
                If oFolderNode.Folder.CompareTo(oFolder) = 0 Then
                    Return oFolderNode
                End If
            Next
            Return AddTreeNode_Folder(moTreeView.Nodes, oFolder, 0, 0)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Same logic as FindStaticFolderNode, except the fallback folder comes from GetMyGroupsFolder.
    ''' </summary>
    Private Function FindGroupsFolderNode() As CNSTreeNodeFolder
        Dim oFolder As CSymbolListFolder = goSymbolListManager.GetMyGroupsFolder(Nothing)
        Dim oFolderNode As CNSTreeNodeFolder = Nothing
        Dim bIsList As Boolean

        If IsSelectedNodeStatic(bIsList) Then
            If bIsList Then
                Return CType(moTreeView.SelectedNode.Parent, CNSTreeNodeFolder)
            Else
                Return CType(moTreeView.SelectedNode, CNSTreeNodeFolder)
            End If
        ElseIf oFolderNode Is Nothing Then
            For Each oFolderNode In moTreeView.Nodes
                If oFolderNode.Folder.CompareTo(oFolder) = 0 Then
                    Return oFolderNode
                End If
            Next
            Return AddTreeNode_Folder(moTreeView.Nodes, oFolder, 0, 0)
        End If

        Return Nothing
    End Function

	''' <summary>
	''' Folder choice, in order: the selected folder or the folder of the selected list (only when
	''' asked for and editable), then the first editable folder in manager order, then a new folder.
	''' A new folder is placed at the top of the tree and announced with FolderAdded.
	''' </summary>
	Private Function FindFirstEditableFolderNode(ByVal bUseSelectedFolderFirst As Boolean) As CNSTreeNodeFolder
		Dim oSymbolListFolder As CSymbolListFolder = Nothing
		Dim oFolderNode As CNSTreeNodeFolder = Nothing

		If bUseSelectedFolderFirst Then
			If Not SelectedFolder Is Nothing Then
				oSymbolListFolder = SelectedFolder
			ElseIf Not SelectedList Is Nothing Then
				oSymbolListFolder = goSymbolListManager.FindFolderByID(Nothing, SelectedList.FolderID)
			End If
		End If

		If (oSymbolListFolder Is Nothing) OrElse (Not oSymbolListFolder.IsEditable) Then
			For nIndex As Integer = 0 To goSymbolListManager.Folders.Count - 1
				If goSymbolListManager.Folders(nIndex).IsEditable Then
					oSymbolListFolder = goSymbolListManager.Folders(nIndex)
					Exit For
				End If
			Next
			If (oSymbolListFolder Is Nothing) OrElse (Not oSymbolListFolder.IsEditable) Then
				oSymbolListFolder = goSymbolListManager.AddFolder(Nothing)
				oFolderNode = AddTreeNode_Folder(moTreeView.Nodes, oSymbolListFolder, 0, 0)
				RaiseEvent FolderAdded(oSymbolListFolder.FolderID)
				Return oFolderNode
			End If
		End If

		' A chosen folder that has no node in the tree, for example one hidden by the timeframe
		' filter, makes the function return Nothing.
		If oFolderNode Is Nothing Then
			For Each oFolderNode In moTreeView.Nodes
				If oFolderNode.Folder.FolderID = oSymbolListFolder.FolderID Then
					Return oFolderNode
				End If
			Next
		End If

		Return Nothing
	End Function

	''' <summary>
	''' Saves the lists' analyzed (checked) state, then refreshes counts with False, unlike the True
	''' used after a rebuild.
	''' </summary>
	Public Sub OnFormHide()
		Me.ctlNSTreeview.Focus()
		goSymbolListManager.SaveAnalyzedLists()
		Me.ctlNSTreeview.RefreshSymbolCount(False)
	End Sub

	Private Sub AddTreeViewNodes()
		'Always add in the Folders
		AddFolderNodes(goSymbolListManager.Folders)

	End Sub

	''' <summary>
	''' All nodes are cleared, so the whole tree is rebuilt on every call. A placeholder folder is
	''' added first and removed at the end.
	''' </summary>
	Private Sub AddFolderNodes(ByVal oFolderColl As CSymbolListFolderCollection)
		Dim oFolderNode As CNSTreeNodeFolder
		Dim oDummyNode As CNSTreeNodeFolder

		Me.ctlNSTreeview.Nodes.Clear()

		oDummyNode = AddTreeNode_Folder(Me.ctlNSTreeview.Nodes, New CSymbolListFolder("Dummy"), 0, -1)

		For Each oSymbolListFolder As CSymbolListFolder In oFolderColl
			' Folders flagged IsAlwaysAnalyzed never get a node. Other folders appear if they
			' contain the timeframe or if their FolderID parses to a negative number; for example
			' "-1" always appears. An ID that is not numeric makes Long.Parse throw.
			If oSymbolListFolder.IsAlwaysAnalyzed = False Then

				If oSymbolListFolder.ContainsTimeframe(mnTimeframeFilter, moSelectedTimeframe, False) OrElse (Long.Parse(oSymbolListFolder.FolderID) < 0) Then

					' Passing -1 appends, so folders keep manager order, and each one is expanded
					' as it is added.
					oFolderNode = AddTreeNode_Folder(Me.ctlNSTreeview.Nodes, oSymbolListFolder, 0, -1)
					If oSymbolListFolder.Lists.Count > 0 Then
						AddListNodes(oFolderNode, oSymbolListFolder.Lists)
					End If
					oFolderNode.Expand()

				End If
			End If
		Next

		Me.ctlNSTreeview.Nodes.Remove(oDummyNode)
	End Sub

	''' <summary>
	''' Recursive. A list outside the timeframe is left out together with all of its sub-lists. Each
	''' static list that is shown raises UpdateSymbolCount. Always-analyzed lists get a locked
	''' checkbox; others are checked or unchecked from IsAnalyzed.
	''' </summary>
	Private Sub AddListNodes(ByVal ParentNode As TreeNode, ByVal oListColl As CSymbolListCollection)

		Dim oNewNode As CNSTreeNodeSymbolList
		Dim eCheckBoxState As enuCheckBoxState
		Dim nImageIndex As Integer

		For Each SymbolList As CSymbolList In oListColl
            If SymbolList.ContainsTimeframe(mnTimeframeFilter, moSelectedTimeframe, False) Then
                If SymbolList.IsStatic Then RaiseEvent UpdateSymbolCount(SymbolList.ListID)
                nImageIndex = IIf(SymbolList.HasChildren, enuIconIndex.enuLISTFOLDER, enuIconIndex.enuLIST)
                If SymbolList.IsAlwaysAnalyzed Then
                    eCheckBoxState = enuCheckBoxState.enuLocked
                Else
                    eCheckBoxState = CType(IIf(SymbolList.IsAnalyzed, enuCheckBoxState.enuChecked, enuCheckBoxState.enuUnchecked), enuCheckBoxState)
                End If

                oNewNode = AddTreeNode_List(ParentNode.Nodes, SymbolList, nImageIndex, eCheckBoxState)
                If SymbolList.Lists.Count > 0 Then
                    AddListNodes(oNewNode, SymbolList.Lists)
                End If
                ' This must come after AddTreeNode_List, because SetChildTreeNodeProperties reads
                ' the node's TreeView font and that needs the node attached to a tree.
                SetChildTreeNodeProperties(oNewNode)

                ' Runs once per list that is shown, so other UI events can be handled in the
                ' middle of a rebuild.
                System.Windows.Forms.Application.DoEvents()
            End If
        Next

    End Sub

	''' <summary>
	''' Always appends, and both image indexes get the same value so the icon does not change on
	''' selection.
	''' </summary>
	Private Function AddTreeNode_List(ByVal colNodes As TreeNodeCollection, ByVal oSymbolList As CSymbolList, ByVal nImageIndex As Integer, ByVal eCheckBoxState As enuCheckBoxState) As CNSTreeNodeSymbolList
		Dim oNewNode As CNSTreeNodeSymbolList

		oNewNode = New CNSTreeNodeSymbolList(oSymbolList)
		oNewNode.ImageIndex = nImageIndex
		oNewNode.SelectedImageIndex = nImageIndex
		colNodes.Add(oNewNode)
		oNewNode.CheckBoxState = eCheckBoxState
		Me.ctlNSTreeview.SetTreeNodeState(oNewNode, eCheckBoxState)
		Return oNewNode
	End Function

	''' <summary>
	''' A non-negative nInsertIndex inserts at that position (0 puts the folder at the top); a
	''' negative one appends. OmniVest folders get a locked checkbox and all others none, and the
	''' state passed to SetTreeNodeState is 0 whatever CheckBoxState was set to.
	''' </summary>
	Private Function AddTreeNode_Folder(ByVal colNodes As TreeNodeCollection, ByVal oFolder As CSymbolListFolder, ByVal nImageIndex As Integer, ByVal nInsertIndex As Integer) As CNSTreeNodeFolder
		Dim oFolderNode As CNSTreeNodeFolder

		oFolderNode = New CNSTreeNodeFolder(oFolder)
		oFolderNode.ImageIndex = nImageIndex
		oFolderNode.SelectedImageIndex = nImageIndex
		If nInsertIndex >= 0 Then
			colNodes.Insert(nInsertIndex, oFolderNode)
		Else
			colNodes.Add(oFolderNode)
		End If

		If oFolder.IsOmniVestFolder Then
			oFolderNode.CheckBoxState = enuCheckBoxState.enuLocked
		Else
			oFolderNode.CheckBoxState = enuCheckBoxState.enuNone
		End If
		Me.ctlNSTreeview.SetTreeNodeState(oFolderNode, 0)
		Return oFolderNode
	End Function
	''' <summary>
	''' Throws if the node has not yet been added to a TreeView, because the font is taken from
	''' nodCurrent.TreeView.
	''' </summary>
	Public Sub SetChildTreeNodeProperties(ByRef nodCurrent As TreeNode)
		nodCurrent.NodeFont = New Font(nodCurrent.TreeView.Font, System.Drawing.FontStyle.Regular)
	End Sub
	''' <summary>
	''' Walks only the root collection, so list nodes nested below it are not reformatted.
	''' </summary>
	Public Sub FormatNodeProperties()
		For Each nodCurrent As TreeNode In moTreeView.Nodes
			If TypeOf nodCurrent Is CNSTreeNodeSymbolList Then
				nodCurrent.NodeFont = New Font(nodCurrent.TreeView.Font, System.Drawing.FontStyle.Regular)
			End If
		Next

	End Sub

	''' <summary>
	''' Must be balanced by RemoveListNodeEventHandlers; calling AddHandler twice for the same event
	''' makes the handler run twice per click.
	''' </summary>
	Private Sub AddListMenuEventHandlers()
		AddHandler Me.mnulist_AddPairTrader.Click, AddressOf Me.OnAddPairTraderList
		AddHandler mnuList_AddScanList.Click, AddressOf Me.OnAddScanList
		AddHandler mnuList_AddStaticList.Click, AddressOf Me.OnAddStaticList
		AddHandler mnuList_AddGroup.Click, AddressOf Me.OnAddGroupList
		AddHandler mnuList_DeleteList.Click, AddressOf Me.OnDeleteList
		AddHandler mnuList_CloneList.Click, AddressOf Me.OnCloneList
		AddHandler mnuList_RenameList.Click, AddressOf Me.OnRenameList
		AddHandler mnuList_Export.Click, AddressOf Me.OnExportList
		AddHandler mnuList_Import.Click, AddressOf Me.OnImportList
		AddHandler mnuList_BackupLists.Click, AddressOf Me.OnBackupLists
		AddHandler mnuList_RestoreListsManual.Click, AddressOf Me.OnRestoreListsFromManualBackup
		AddHandler mnuList_RestoreListsAuto.Click, AddressOf Me.OnRestoreListsFromAutoBackup
		AddHandler mnuList_ConvertToStatic.Click, AddressOf Me.OnConvertToStatic
		AddHandler mnuList_ConvertToGroup.Click, AddressOf Me.OnConvertToGroup
	End Sub

	Private Sub RemoveListNodeEventHandlers()
		RemoveHandler Me.mnulist_AddPairTrader.Click, AddressOf Me.OnAddPairTraderList
		RemoveHandler mnuList_AddScanList.Click, AddressOf Me.OnAddScanList
		RemoveHandler mnuList_AddStaticList.Click, AddressOf Me.OnAddStaticList
		RemoveHandler mnuList_AddGroup.Click, AddressOf Me.OnAddGroupList
		RemoveHandler mnuList_DeleteList.Click, AddressOf Me.OnDeleteList
		RemoveHandler mnuList_CloneList.Click, AddressOf Me.OnCloneList
		RemoveHandler mnuList_RenameList.Click, AddressOf Me.OnRenameList
		RemoveHandler mnuList_Export.Click, AddressOf Me.OnExportList
		RemoveHandler mnuList_Import.Click, AddressOf Me.OnImportList
        RemoveHandler mnuList_BackupLists.Click, AddressOf Me.OnBackupLists
        RemoveHandler mnuList_RestoreListsAuto.Click, AddressOf Me.OnRestoreListsFromAutoBackup
        RemoveHandler mnuList_RestoreListsManual.Click, AddressOf Me.OnRestoreListsFromManualBackup
		RemoveHandler mnuList_ConvertToStatic.Click, AddressOf Me.OnConvertToStatic
		RemoveHandler mnuList_ConvertToGroup.Click, AddressOf Me.OnConvertToGroup
	End Sub

	''' <summary>
	''' The New, Delete and Clone buttons share handlers with the matching menu items.
	''' </summary>
	Private Sub AddOtherEventHandlers()
		AddHandler cmdNewList.Click, AddressOf Me.OnAddList
		AddHandler cmdDeleteList.Click, AddressOf Me.OnDeleteList
		AddHandler cmdCloneList.Click, AddressOf Me.OnCloneList
	End Sub

	Private Sub RemoveOtherEventHandlers()
		RemoveHandler cmdNewList.Click, AddressOf Me.OnAddList
		RemoveHandler cmdDeleteList.Click, AddressOf Me.OnDeleteList
		RemoveHandler cmdCloneList.Click, AddressOf Me.OnCloneList
	End Sub

	''' <summary>
	''' The folder menu's add-list and backup items route to the same handlers as the list menu.
	''' </summary>
	Private Sub AddFolderMenuEventHandlers()
		AddHandler mnuFolder_NewFolder.Click, AddressOf Me.OnAddNewFolder
		AddHandler mnuFolder_DeleteFolder.Click, AddressOf Me.OnDeleteFolder
		AddHandler mnuFolder_RenameFolder.Click, AddressOf Me.OnRenameFolder
		AddHandler mnuFolder_AddScanList.Click, AddressOf Me.OnAddScanList
		AddHandler mnuFolder_AddPairTrader.Click, AddressOf Me.OnAddPairTraderList
		AddHandler mnuFolder_AddStaticList.Click, AddressOf Me.OnAddStaticList
		AddHandler mnuFolder_AddGroupList.Click, AddressOf Me.OnAddGroupList
		AddHandler mnuFolder_BackupLists.Click, AddressOf Me.OnBackupLists
        AddHandler mnuFolder_RestoreListsAuto.Click, AddressOf Me.OnRestoreListsFromAutoBackup
        AddHandler mnuFolder_RestoreListsManual.Click, AddressOf Me.OnRestoreListsFromManualBackup
	End Sub

	Private Sub RemoveFolderMenuEventHandlers()
		RemoveHandler mnuFolder_NewFolder.Click, AddressOf Me.OnAddNewFolder
        RemoveHandler mnuFolder_DeleteFolder.Click, AddressOf Me.OnDeleteFolder
		RemoveHandler mnuFolder_RenameFolder.Click, AddressOf Me.OnRenameFolder
		RemoveHandler mnuFolder_AddScanList.Click, AddressOf Me.OnAddScanList
		RemoveHandler mnuFolder_AddPairTrader.Click, AddressOf Me.OnAddPairTraderList
		RemoveHandler mnuFolder_AddStaticList.Click, AddressOf Me.OnAddStaticList
		RemoveHandler mnuFolder_AddGroupList.Click, AddressOf Me.OnAddGroupList
		RemoveHandler mnuFolder_BackupLists.Click, AddressOf Me.OnBackupLists
        RemoveHandler mnuFolder_RestoreListsAuto.Click, AddressOf Me.OnRestoreListsFromAutoBackup
        RemoveHandler mnuFolder_RestoreListsManual.Click, AddressOf Me.OnRestoreListsFromManualBackup
	End Sub

	''' <summary>
	''' Visibility follows the kind of list, and enabled state follows folder and list flags and
	''' goSecurity. When the list's folder cannot be found, no menu item is changed. The function
	''' returns True in every case.
	''' </summary>
	Private Function SetListMenuProperties(ByVal oSymbolList As CSymbolList) As Boolean
		Dim bOmniScanList As Boolean
		Dim bUserList As Boolean
		Dim bStaticList As Boolean
		Dim bCustomGroupList As Boolean
		Dim oFolder As CSymbolListFolder

		bOmniScanList = oSymbolList.IsOmniScan
		' Move items are shown only for user lists that are also OmniScan lists.
		bUserList = bOmniScanList AndAlso oSymbolList.IsUserList
		bStaticList = oSymbolList.IsStatic
		bCustomGroupList = oSymbolList.IsCustomGroup
		oFolder = goSymbolListManager.FindFolderByID(Nothing, oSymbolList.FolderID)
		If oFolder IsNot Nothing Then
			Me.mnuList_AddGroup.Visible = bCustomGroupList
			Me.mnuList_AddGroup.Enabled = Me.mnuList_AddGroup.Visible AndAlso goSecurity.AuthorizedGroupTrader
			Me.mnuList_AddStaticList.Visible = bStaticList
			Me.mnuList_AddStaticList.Enabled = True
			Me.mnuList_AddScanList.Visible = bOmniScanList
			Me.mnuList_AddScanList.Enabled = oFolder.IsEditable
			Me.mnulist_AddPairTrader.Visible = oFolder.IsPairTraderFolder
			Me.mnulist_AddPairTrader.Enabled = oFolder.IsPairTraderFolder AndAlso goSecurity.AuthorizedPairTrader

			Me.mnuList_SaveAsSeparator.Visible = False
			Me.mnuList_SaveSymbolsAs.Visible = False
			Me.mnuList_MoveList.Visible = bUserList
			Me.mnuList_MoveSeparator.Visible = bUserList

			Me.mnuList_ImportSeparator.Visible = bOmniScanList
			Me.mnuList_Import.Visible = bOmniScanList
			Me.mnuList_Export.Visible = bOmniScanList
			Me.mnuList_Import.Enabled = oFolder.IsEditable
			Me.mnuList_Export.Enabled = oSymbolList.IsEditable
			Me.mnuList_DeleteList.Enabled = oSymbolList.IsDeletable
			Me.mnuList_RenameList.Enabled = oSymbolList.IsEditable
			Me.mnuList_CloneList.Enabled = oSymbolList.IsClonable
		End If

		Return True
	End Function

	''' <summary>
	''' Pair-trader folders can never be deleted or renamed, whatever IsEditable says. Add Scan List
	''' needs a folder that is both editable and a user folder. Returns True in every case.
	''' </summary>
	Private Function SetFolderMenuProperties(ByVal oFolder As CSymbolListFolder) As Boolean

		Me.mnuFolder_NewFolder.Enabled = True

		If oFolder.IsPairTraderFolder Then
			Me.mnuFolder_DeleteFolder.Enabled = False
			Me.mnuFolder_RenameFolder.Enabled = False
		Else
			Me.mnuFolder_DeleteFolder.Enabled = oFolder.IsEditable
			Me.mnuFolder_RenameFolder.Enabled = oFolder.IsEditable
		End If

		Me.mnuFolder_AddGroupList.Visible = oFolder.IsCustomGroupFolder
		Me.mnuFolder_AddGroupList.Enabled = goSecurity.AuthorizedGroupTrader

		Me.mnuFolder_AddScanList.Visible = oFolder.IsOmniScanFolder
		Me.mnuFolder_AddScanList.Enabled = oFolder.IsEditable AndAlso oFolder.IsUserFolder
		Me.mnuFolder_AddPairTrader.Visible = oFolder.IsPairTraderFolder
		Me.mnuFolder_AddPairTrader.Enabled = oFolder.IsPairTraderFolder AndAlso goSecurity.AuthorizedPairTrader
		Me.mnuFolder_AddStaticList.Visible = oFolder.IsStaticFolder
		Me.mnuFolder_AddStaticList.Enabled = True

		Return True
	End Function


	''' <summary>
	''' Tree nodes are changed only after the manager's MoveList succeeds. The selected node must be
	''' a list node, because of the CType cast.
	''' </summary>
	Private Sub MoveListToNewFolder()

		Dim oNewFolder As CSymbolListFolder
		Dim oNewFolderNode As TreeNode
		Dim oListNode As CNSTreeNodeSymbolList

		If IsProcessing Then Exit Sub

		oListNode = CType(moTreeView.SelectedNode, CNSTreeNodeSymbolList)
		oNewFolder = goSymbolListManager.AddFolder(Nothing)
		If Not oNewFolder Is Nothing Then
			If goSymbolListManager.MoveList(SelectedList, oNewFolder.FolderID) Then
				Me.IsProcessing = True
				' BeginUpdate and EndUpdate around the changes suppress redraws while the nodes
				' move.
				moTreeView.BeginUpdate()
				oNewFolderNode = AddTreeNode_Folder(moTreeView.Nodes, oNewFolder, 0, 0)
				' The node is detached before it is added under the new folder, because a WinForms
				' TreeNode can belong to only one collection at a time.
				oListNode.Remove()
				oNewFolderNode.Nodes.Add(oListNode)
				oNewFolderNode.Expand()
				RaiseEvent FolderAdded(oNewFolder.FolderID)
				moTreeView.SelectedNode = oNewFolderNode
				Me.ctlNSTreeview.RefreshSymbolCount(True)
				Me.ctlNSTreeview.EnsureSelectedNodeVisible(0)
				moTreeView.EndUpdate()
				Me.IsProcessing = False
				' After the move, the rename handler opens for the newly created folder, which is
				' now the selected node.
				OnRenameFolder(Nothing, Nothing)
			End If
		End If
	End Sub

End Class
