' Written for this project: the handlers of ctlOmniScans' menus, tree and panels that no file joined,
' from the names of the controls and the members the class has for them:
' the criteria rules of the selected list (add, edit, delete, move: the list saved and analysed
' again), its start lists, the list selected in the tree shown, the menus' items shown for the node
' they pop up on, the library's rules, moving a list, the tree's check boxes (a list analysed or
' not) and the panels' layout.
Partial Public Class ctlOmniScans

    ' The index of the selected rule of the list's rules, or -1
    Private ReadOnly Property SelectedRuleIndex() As Integer
        Get
            Return If(lvCriteriaRules.SelectedIndices.Count = 0, -1, lvCriteriaRules.SelectedIndices(0))
        End Get
    End Property

#Region "Criteria rules"

    Private Sub mnuAddTechFormulaRule_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuAddTechFormulaRule.Click
        If OnAddCriteriaRule(enuCriteriaRuleType.enuTechnicalFormula) Then EditRule(SelectedList.CriteriaRules.Count - 1)
    End Sub

    Private Sub mnuAddFundamentalRangeRule_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuAddFundamentalRangeRule.Click
        If OnAddCriteriaRule(enuCriteriaRuleType.enuFundamentalRangeBoth) Then EditRule(SelectedList.CriteriaRules.Count - 1)
    End Sub

    Private Sub mnuEditCriteriaRule_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuEditCriteriaRule.Click
        If SelectedRuleIndex >= 0 Then EditRule(SelectedRuleIndex)
    End Sub

    ' The selected rule (nIndex): a fundamental one in the fundamental rule editor, which hands on the
    ' rule at each of its updates, a technical one as a formula
    Private Sub EditRule(ByVal nIndex As Integer)
        Dim oRule As CCriteriaRule = SelectedList.CriteriaRules.Item(nIndex)
        If oRule.IsTechnicalRule OrElse oRule.CriteriaRuleTypeTemp = enuCriteriaRuleType.enuTechnicalFormula Then
            Dim sFormula As String = InputBox(TL("Technical formula of the rule:"), TL("Technical Criteria"), oRule.RuleText).Trim()
            If sFormula <> "" Then CriteriaRuleUpdated(goSymbolListManager.UpdateRule_Text(oRule, enuCriteriaRuleType.enuTechnicalFormula, sFormula))
        Else
            mfrmFundamentalEditor = New frmFundamentalRuleEditor
            mfrmFundamentalEditor.Initialize(oRule, False)
            mfrmFundamentalEditor.ShowDialog(Me)
            mfrmFundamentalEditor.Dispose()
            mfrmFundamentalEditor = Nothing
        End If
        ShowLists(SelectedList.ListID)
    End Sub

    Private Sub mfrmFundamentalEditor_UpdateCriteriaRule(ByRef oCriteriaRule As CCriteriaRule) Handles mfrmFundamentalEditor.UpdateCriteriaRule
        CriteriaRuleUpdated(oCriteriaRule)
    End Sub

    Private Sub mnuDeleteCriteriaRule_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuDeleteCriteriaRule.Click
        If SelectedList IsNot Nothing AndAlso SelectedRuleIndex >= 0 AndAlso goSymbolListManager.DeleteRule(SelectedList, SelectedRuleIndex) Then ListDefinitionUpdated(-1)
    End Sub

    Private Sub mnuMoveCriteriaRuleUp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuMoveCriteriaRuleUp.Click
        If SelectedList IsNot Nothing AndAlso SelectedRuleIndex > 0 AndAlso goSymbolListManager.MoveRuleUp(SelectedList, SelectedRuleIndex) Then ListDefinitionUpdated(SelectedRuleIndex - 1)
    End Sub

    Private Sub mnuMoveCriteriaRuleDown_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuMoveCriteriaRuleDown.Click
        If SelectedList IsNot Nothing AndAlso SelectedRuleIndex >= 0 AndAlso goSymbolListManager.MoveRuleDown(SelectedList, SelectedRuleIndex) Then ListDefinitionUpdated(SelectedRuleIndex + 1)
    End Sub

    Private Sub mnuCriteriaRules_Popup(ByVal sender As Object, ByVal e As EventArgs) Handles mnuCriteriaRules.Popup
        Dim bEditable As Boolean = SelectedList IsNot Nothing AndAlso SelectedList.IsEditable
        mnuAddTechFormulaRule.Enabled = bEditable
        mnuAddFundamentalRangeRule.Enabled = bEditable
        mnuEditCriteriaRule.Enabled = bEditable AndAlso SelectedRuleIndex >= 0
        mnuDeleteCriteriaRule.Enabled = mnuEditCriteriaRule.Enabled
        mnuMoveCriteriaRuleUp.Enabled = bEditable AndAlso SelectedRuleIndex > 0
        mnuMoveCriteriaRuleDown.Enabled = bEditable AndAlso SelectedRuleIndex >= 0 AndAlso SelectedRuleIndex < lvCriteriaRules.Items.Count - 1
    End Sub

    ' The library's technical rules, each inserted into the list when chosen
    Private Sub mnuLibrary_Popup(ByVal sender As Object, ByVal e As EventArgs) Handles mnuLibrary.Popup
        mnuLibrary.MenuItems.Clear()
        If moCriteriaLibrary Is Nothing Then Exit Sub
        For Each sName As String In moCriteriaLibrary.GetTechnicalBlocks().Keys
            mnuLibrary.MenuItems.Add(sName, AddressOf ClickLibraryItem).Enabled = SelectedList IsNot Nothing AndAlso SelectedList.IsEditable
        Next
    End Sub

#End Region

#Region "Start lists"

    Private Sub mnuAddStartList_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuAddStartList.Click
        Dim oList As CSymbolList = SelectedList
        If oList Is Nothing Then Exit Sub
        Using frm As New frmSelectSymbolList
            frm.Initialize(goSymbolListManager.Folders, oList)
            If frm.ShowDialog(Me) = DialogResult.OK AndAlso frm.SelectedList IsNot Nothing AndAlso goSymbolListManager.AddStartList(oList, frm.SelectedList) Then ListDefinitionUpdated(-1)
        End Using
    End Sub

    Private Sub mnuDeleteStartList_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuDeleteStartList.Click
        Dim oList As CSymbolList = SelectedList
        If oList Is Nothing OrElse lvStartLists.SelectedIndices.Count = 0 Then Exit Sub
        If goSymbolListManager.DeleteStartList(oList, oList.StartLists.Item(lvStartLists.SelectedIndices(0))) Then ListDefinitionUpdated(-1)
    End Sub

    Private Sub mnuStartLists_Popup(ByVal sender As Object, ByVal e As EventArgs) Handles mnuStartLists.Popup
        mnuAddStartList.Enabled = SelectedList IsNot Nothing AndAlso SelectedList.IsEditable
        mnuDeleteStartList.Enabled = mnuAddStartList.Enabled AndAlso lvStartLists.SelectedIndices.Count > 0
    End Sub

#End Region

#Region "Lists and folders"

    Private Sub mnuListMenu_Popup(ByVal sender As Object, ByVal e As EventArgs) Handles mnuListMenu.Popup
        If SelectedList IsNot Nothing Then SetListMenuProperties(SelectedList)
    End Sub

    Private Sub mnuFolderMenu_Popup(ByVal sender As Object, ByVal e As EventArgs) Handles mnuFolderMenu.Popup
        If SelectedFolder IsNot Nothing Then SetFolderMenuProperties(SelectedFolder)
    End Sub

    ' A right click on a list or a folder selects it and pops up its menu
    Private Sub moTreeView_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles moTreeView.MouseUp
        Dim oNode As TreeNode = If(e.Button = MouseButtons.Right, moTreeView.GetNodeAt(e.X, e.Y), Nothing)
        If oNode Is Nothing Then Exit Sub
        moTreeView.SelectedNode = oNode
        If TypeOf oNode Is CNSTreeNodeSymbolList Then mnuListMenu.Show(moTreeView, e.Location) Else If TypeOf oNode Is CNSTreeNodeFolder Then mnuFolderMenu.Show(moTreeView, e.Location)
    End Sub

    ' A list selected in the tree shows its start lists and rules
    Private Sub moTreeView_AfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles moTreeView.AfterSelect
        ShowListDefinition(-1)
    End Sub

    ' The editable folders the list can move to, after "New folder"
    Private Sub mnuList_MoveList_Popup(ByVal sender As Object, ByVal e As EventArgs) Handles mnuList_MoveList.Popup
        Do While mnuList_MoveList.MenuItems.Count > 2
            mnuList_MoveList.MenuItems.RemoveAt(2)
        Loop
        If SelectedList Is Nothing Then Exit Sub
        For Each oFolder As CSymbolListFolder In goSymbolListManager.Folders
            If oFolder.IsEditable AndAlso oFolder.FolderID <> SelectedList.FolderID Then
                Dim sFolderID As String = oFolder.FolderID
                mnuList_MoveList.MenuItems.Add(oFolder.FolderName, Sub(o, a) If goSymbolListManager.MoveList(SelectedList, sFolderID) Then ShowLists(SelectedList.ListID))
            End If
        Next
    End Sub

    Private Sub mnuList_MoveToNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuList_MoveToNew.Click
        If SelectedList IsNot Nothing Then MoveListToNewFolder()
    End Sub

    ' A list checked or unchecked in the tree is analysed or not
    Private Sub ctlNSTreeview_CheckBoxStateChange(ByVal oTreeNode As CNSTreeNodeSymbolList) Handles ctlNSTreeview.CheckBoxStateChange
        Dim bChecked As Boolean = oTreeNode.CheckBoxState = enuCheckBoxState.enuChecked
        goSymbolListManager.UpdateAnalyzed(oTreeNode.SymbolList, bChecked)
        RaiseEvent ListCheckStateChanged(oTreeNode.SymbolList.ListID, bChecked)
    End Sub

#End Region

#Region "Layout"

    ' The rules' list and the sort panel share the definition panel's width
    Private Sub pnlListDefinition_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles pnlListDefinition.Resize
        ' (the designer sizes the panel before it makes the columns)
        If lvCriteriaRules Is Nothing OrElse lvCriteriaRules.Columns.Count < 4 Then Exit Sub
        lvCriteriaRules.Columns(0).Width = Math.Max(50, lvCriteriaRules.ClientSize.Width - colSymbol.Width - colTimeframe.Width - colCount.Width)
    End Sub

    ' The tree fills the panel under its header
    Private Sub pnlTreeViewControls_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles pnlTreeViewControls.Resize
        If ctlNSTreeview IsNot Nothing Then ctlNSTreeview.Width = pnlTreeViewControls.ClientSize.Width - ctlNSTreeview.Left
    End Sub

#End Region

End Class
