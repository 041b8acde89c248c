''' <summary>
''' Shows the shared criteria rule library in two list views, one per tab, lets the user add, edit,
''' delete, rename and duplicate rules, and raises InsertRuleClick with the chosen rule. Load splits
''' the library's rules by type into lvTechnical and lvFundamental and stores each rule object in
''' its item's Tag, so later handlers read rules back from the selection rather than from the
''' library. ActiveListView and SelectedRule follow the current tab, so every button, menu and
''' editor callback acts on the visible list. Technical rules are edited in a formula builder and
''' fundamental rules in a separate editor; both are created on first use, reused, and report saves
''' back through their events. Window position and the selected tab are read from the INI store on
''' load and written on close.
''' </summary>
Public Class frmCriteriaRuleLibrary
    Inherits CallaRo.frmBase

#Region "Private Consts"
    ''' <summary>
    ''' Section and key under which the selected tab index is persisted between sessions.
    ''' </summary>
    Private Const INI_SECTION As String = "CriteriaLibrary"
    Private Const INI_SELECTEDTAB As String = "SelectedTab"

    ''' <summary>
    ''' Tab indexes used by ActiveListView, cmdAdd and OnEditCriteriaRule; they must match the order
    ''' of the pages in tabMain.
    ''' </summary>
    Private Const TECHNICAL_TAB As Integer = 0
    Private Const FUNDAMENTAL_TAB As Integer = 1

#End Region

#Region "Private Members"
    ''' <summary>
    ''' Created lazily by AddTechnicalRule or EditTechnicalRule and reused afterwards; WithEvents
    ''' routes its Save and Save As events to the handlers below while it is shown modally.
    ''' </summary>
    Private WithEvents mfrmTechFormulaEditor As CALMEVIA.frmFormulaBuilder
    ''' <summary>
    ''' Created lazily on first add or edit of a fundamental rule and reused; its SavedRuleUpdated
    ''' and NewRuleSaved events update lvFundamental.
    ''' </summary>
    Private WithEvents mfrmFundamentalEditor As frmFundamentalRuleEditor
    ''' <summary>
    ''' Assigned in Load from CCriteriaRuleLibrary.GetInstance; every delete, rename, clone and
    ''' script update goes through it.
    ''' </summary>
    Private moCriteriaLibrary As CCriteriaRuleLibrary
    ''' <summary>
    ''' While True, the SelectedIndexChanged handlers skip refreshing buttons and the description
    ''' label.
    ''' </summary>
    Private mbLoadingRules As Boolean
#End Region

#Region "Events"

    ''' <summary>
    ''' Raised with the single selected rule by the Insert button and by double-clicking either
    ''' list; the form itself does nothing else with the rule.
    ''' </summary>
    Public Event InsertRuleClick(oCriteriaRule As CCriteriaRule)
#End Region

#Region "Properties"
    ''' <summary>
    ''' Maps the selected tab to its list view; any index other than the two tab constants yields
    ''' Nothing, and callers dereference the result without checking.
    ''' </summary>
    Private ReadOnly Property ActiveListView As System.Windows.Forms.ListView
        Get
            Select Case tabMain.SelectedIndex
                Case TECHNICAL_TAB
                    Return lvTechnical
                Case FUNDAMENTAL_TAB
                    Return lvFundamental
                Case Else
                    Return Nothing
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Returns the rule only when exactly one item is selected; with zero or several selected it
    ''' returns Nothing, which is how callers detect an ambiguous selection.
    ''' </summary>
    Private ReadOnly Property SelectedRule As CCriteriaRule
        Get
            If Me.ActiveListView.SelectedIndices.Count = 1 Then
                Return Me.ActiveListView.SelectedItems.Item(0).Tag
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Runs every caption, column header and tooltip through TL; both list views are expected to
    ''' already have columns 0 and 1.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        Me.Text = CallaRo.modLocalize.TL("Criteria Rule Library")
        Me.grpCriteriaRules.Text = CallaRo.modLocalize.TL("Saved Criteria Rules")
        Me.lblDescriptionTitle.Text = CallaRo.modLocalize.TL("Description:")
        Me.cmdAdd.Text = CallaRo.modLocalize.TL("&Add")
        Me.cmdEdit.Text = CallaRo.modLocalize.TL("&Edit")
        Me.cmdDelete.Text = CallaRo.modLocalize.TL("&Delete")
        Me.cmdRename.Text = CallaRo.modLocalize.TL("&Rename")
        Me.cmdClone.Text = CallaRo.modLocalize.TL("Du&plicate")
        Me.cmdInsertRule.Text = CallaRo.modLocalize.TL("&Insert Rule")
        Me.cmdCancel.Text = CallaRo.modLocalize.TL("&Close")
        Me.tabTechnical.Text = CallaRo.modLocalize.TL("Technical Rules")
        Me.tabFundamental.Text = CallaRo.modLocalize.TL("Fundamental Rules")

        Me.lvTechnical.Columns.Item(0).Text = CallaRo.modLocalize.TL("Criteria Name")
        Me.lvTechnical.Columns.Item(1).Text = CallaRo.modLocalize.TL("Criteria Text")
        Me.lvFundamental.Columns.Item(0).Text = CallaRo.modLocalize.TL("Criteria Name")
        Me.lvFundamental.Columns.Item(1).Text = CallaRo.modLocalize.TL("Criteria Text")

        Me.ttCriteriaRulelibrary.SetToolTip(Me.cmdAdd, CallaRo.modLocalize.TL("Add a new Criteria to the Library."))
        Me.ttCriteriaRulelibrary.SetToolTip(Me.cmdEdit, CallaRo.modLocalize.TL("Edit the selected Criteria."))
        Me.ttCriteriaRulelibrary.SetToolTip(Me.cmdDelete, CallaRo.modLocalize.TL("Delete the selected Criteria."))
        Me.ttCriteriaRulelibrary.SetToolTip(Me.cmdRename, CallaRo.modLocalize.TL("Rename the selected Criteria."))
        Me.ttCriteriaRulelibrary.SetToolTip(Me.cmdInsertRule, CallaRo.modLocalize.TL("Insert the selected Criteria."))
        Me.ttCriteriaRulelibrary.SetToolTip(Me.cmdCancel, CallaRo.modLocalize.TL("Close the Criteria Library form."))
    End Sub
#End Region

#Region "Initialization"
    ''' <summary>
    ''' Builds both lists from the library, then restores the saved tab and selects the first item
    ''' so buttons and description start in a consistent state.
    ''' </summary>
    Private Sub frmCriteriaRuleLibrary_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim oCriteriaRule As CCriteriaRule
        Dim oListView As ListView
        Dim oListItem As ListViewItem

        ' get last screen dimensions
        Dim goIni As New PelviLix.CIni(PelviLix.modAppUtils.UserAppPath() & "\OT.otd", "INI")
        ' Position and size are kept in the per-user OT.otd file, in the same store that holds the
        ' tab index.
        goIni.RestoreFormPosition(Me, Me.Name, Me.Location, Me.Size)

        ' Falls back to TECHNICAL_TAB when no tab index has been saved.
        Dim nSelectedTab As Integer = goIni.LoadData(INI_SECTION, INI_SELECTEDTAB, TECHNICAL_TAB)

        Me.moCriteriaLibrary = CCriteriaRuleLibrary.GetInstance

        ' Each rule lands in exactly one list; the item text is the rule name and the second
        ' column is its display text.
        For Each oCriteriaRule In Me.moCriteriaLibrary
            If oCriteriaRule.IsTechnicalRule Then
                oListView = Me.lvTechnical
            ElseIf oCriteriaRule.IsFundamentalRule Then
                oListView = Me.lvFundamental
            Else
                ' Rules that are neither technical nor fundamental are shown under the technical
                ' tab.
                oListView = Me.lvTechnical  ' set to technical if we cannot figure out what this is
            End If
            oListItem = oListView.Items.Add(oCriteriaRule.Name)
            If oCriteriaRule.IsViewable Then
                oListItem.SubItems.Add(oCriteriaRule.RuleDisplayText)
            Else
                ' Rules that cannot be viewed still get a second column so SubItems(1) exists for
                ' later updates.
                oListItem.SubItems.Add("Not Viewable")
            End If
            ' The Tag is the link back to the rule object; SelectedRule, delete and button state
            ' all read it.
            oListItem.Tag = oCriteriaRule
        Next

        ' A saved index beyond the number of tab pages is ignored and the designer's default tab
        ' stays active.
        If nSelectedTab < Me.tabMain.TabPages.Count Then
            Me.tabMain.SelectedIndex = nSelectedTab
        End If

        If Me.ActiveListView.Items.Count > 0 Then
            ' Selecting the first item fires SelectedIndexChanged, which enables the buttons and
            ' fills the description label.
            Me.ActiveListView.Items.Item(0).Selected = True
        End If
        Me.ActiveListView.Focus()

        ' The INI object is disposed here and recreated in Closing rather than kept for the form's
        ' lifetime.
        goIni.Dispose()
        goIni = Nothing
    End Sub

    Private Sub frmCriteriaRuleLibrary_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' save size and position
        Dim goIni As New PelviLix.CIni(PelviLix.modAppUtils.UserAppPath() & "\OT.otd", "INI")
        goIni.SaveFormPosition(Me, Me.Name)

        ' Stores the tab the user left on so the next Load reopens it.
        goIni.SaveData(INI_SECTION, INI_SELECTEDTAB, Me.tabMain.SelectedIndex)

        goIni.Dispose()
        goIni = Nothing
    End Sub
#End Region

#Region "Control Events"
    Private Sub cmdInsertRule_Click(sender As Object, e As EventArgs) Handles cmdInsertRule.Click
        Dim oCriteriaRule As CCriteriaRule

        oCriteriaRule = Me.SelectedRule
        ' Nothing happens when zero or several rules are selected.
        If oCriteriaRule Is Nothing Then Exit Sub
        RaiseEvent InsertRuleClick(oCriteriaRule)
    End Sub

    Private Sub lvTechnical_DoubleClick(sender As Object, e As EventArgs) Handles lvTechnical.DoubleClick
        Dim oCriteriaRule As CCriteriaRule

        oCriteriaRule = Me.SelectedRule
        If oCriteriaRule Is Nothing Then Exit Sub
        RaiseEvent InsertRuleClick(oCriteriaRule)
    End Sub

    Private Sub lvFundamental_DoubleClick(sender As Object, e As EventArgs) Handles lvFundamental.DoubleClick
        Dim oCriteriaRule As CCriteriaRule

        oCriteriaRule = Me.SelectedRule
        If oCriteriaRule Is Nothing Then Exit Sub
        RaiseEvent InsertRuleClick(oCriteriaRule)
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        ' On a modal form, setting DialogResult closes it.
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub cmdAdd_Click(sender As Object, e As EventArgs) Handles cmdAdd.Click
        Select Case Me.tabMain.SelectedIndex
            Case TECHNICAL_TAB
                Me.AddTechnicalRule()
            Case FUNDAMENTAL_TAB
                Me.AddFundamentalRule()
        End Select
    End Sub

    ''' <summary>
    ''' Called when an existing fundamental rule is saved; it writes into the currently selected
    ''' item, so the selection must still be the rule that was opened in the editor.
    ''' </summary>
    Private Sub mfrmFundamentalEditor_SaveClick(ByRef oCriteriaRule As CCriteriaRule) Handles mfrmFundamentalEditor.SavedRuleUpdated
        ' update existing fundamental rule in list-view
        ' rebuild display text and save to ini file
        Me.ActiveListView.SelectedItems.Item(0).SubItems(1).Text = oCriteriaRule.RuleDisplayText
        Me.ActiveListView.SelectedItems.Item(0).Tag = oCriteriaRule
        ' The raw description is shown here, whereas SetDescription passes it through TL.
        Me.lblDesc.Text = oCriteriaRule.Description
    End Sub

    ''' <summary>
    ''' Saves an edited technical rule in one of three ways: nothing when formula and description
    ''' are both unchanged, UpdateScript when only the description changed, and UpdateRule when the
    ''' formula changed.
    ''' </summary>
    Private Sub mfrmTechFormulaEditor_SaveButtonClick(sender As Object, e As CALMEVIA.FormulaBuilderEventArgs) Handles mfrmTechFormulaEditor.SaveButtonClick
        Dim oSelectedRule As CCriteriaRule
        Dim bScriptOnly As Boolean = False

        ' update selected rule to current text, description and DetailsText
        CallaRo.modMain.goMouse.Busy()
        oSelectedRule = Me.SelectedRule
        ' Assumes exactly one rule is selected, as EditTechnicalRule requires; Nothing here would
        ' fail on the first member access.
        With oSelectedRule
            ' first update text and descritption either if text or desc changed
            If (String.Compare(.RuleText, e.FormulaText) = 0) Then
                bScriptOnly = True
            Else
                .RuleText = e.FormulaText
                .SQLText = e.FormulaText
            End If

            ' Update Decription.
            If (String.Compare(.Description, e.Description) = 0) Then
                ' Neither formula nor description changed: the busy cursor is cleared and the
                ' handler returns before SkipMessageOnClose is set or anything is saved.
                If bScriptOnly Then
                    CallaRo.modMain.goMouse.Done()
                    Exit Sub
                End If
            Else
                .Description = e.Description
            End If
        End With

        ' Set before saving so the builder closes without its own prompt.
        Me.mfrmTechFormulaEditor.SkipMessageOnClose = True
        ' display updates in calling form and listview
        Me.ActiveListView.SelectedItems.Item(0).SubItems(1).Text = oSelectedRule.RuleDisplayText
        Me.ActiveListView.SelectedItems.Item(0).Tag = oSelectedRule
        Me.lblDesc.Text = oSelectedRule.Description

        ' save rule changes and close editor form
        If bScriptOnly Then
            ' Due to the phasing out of the DETAIL field in the ScriptsCriteria Table,
            ' SQLText is now being saved both on the script table and on the CriteriaRule, but
            ' there is no way to differentiate if the script name changed... therefore
            ' since this is much faster in cases where the rules are not required to change
            ' we added a check above and call a UpdateScript method, with only two parameters
            ' intead of the whole criteria rule which is needed for the script name changed
            ' scenario... Perf improvements.
            moCriteriaLibrary.UpdateScript(oSelectedRule.Name(), oSelectedRule.Description)
        Else
            ' Example: formula "A" becomes "B" with the same description; bScriptOnly stays False,
            ' so the whole rule is passed to UpdateRule under its name.
            moCriteriaLibrary.UpdateRule(oSelectedRule.Name(), oSelectedRule)
        End If
        CallaRo.modMain.goMouse.Done()
    End Sub

    ''' <summary>
    ''' Handles Save As from the formula builder: it builds a new technical rule from the editor's
    ''' text, lets frmSaveToLibrary name it, and then brings both lists into line with the result.
    ''' </summary>
    Private Sub mfrmTechFormulaEditor_SaveAsButtonClick(sender As Object, e As CALMEVIA.FormulaBuilderEventArgs) Handles mfrmTechFormulaEditor.SaveAsButtonClick
        Dim frmSaveAs As frmSaveToLibrary
        Dim oSelectedRule As CCriteriaRule
        Dim oListItem As ListViewItem = Nothing
        Dim bRuleUpdated As Boolean
        Dim bCloseEditor As Boolean = True

        ' Starts with an empty name and text; the rule's name comes from the Save As dialog.
        oSelectedRule = New CCriteriaRule("", "", enuCriteriaRuleType.enuTechnicalFormula)
        frmSaveAs = New frmSaveToLibrary
        CallaRo.modMain.goMouse.Busy()
        With oSelectedRule
            .RuleText = e.FormulaText
            .SQLText = e.FormulaText
            .Description = e.Description
        End With
        frmSaveAs.Initialize(oSelectedRule)
        If frmSaveAs.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' save changes and close the editor form.
            ' Get the newly saved rule from the save as dialog
            oSelectedRule = frmSaveAs.CurrentCriteriaRule
            ' Check if rule exist on the fundamental criteria ... if so delete it otherwise just ignore the error
            For Each oListItem In Me.lvFundamental.Items
                If String.Compare(oListItem.Text, oSelectedRule.Name) = 0 Then
                    oListItem.Remove()
                End If
            Next
            ' Check if rule exist on the technical criteria ... if so Update it otherwise just ignore the error
            For Each oListItem In Me.lvTechnical.Items
                If String.Compare(oListItem.Text, oSelectedRule.Name) = 0 Then
                    oListItem.SubItems(1).Text = oSelectedRule.RuleDisplayText
                    bRuleUpdated = True
                    Exit For
                End If
            Next
            ' When the loop runs to the end, oListItem is left holding the last item visited, so
            ' bRuleUpdated is the real test of whether a match was found; with no match a new item
            ' is added to the active list.
            If (Not bRuleUpdated) OrElse (oListItem Is Nothing) Then
                ' We must remove properly this object otherwise is messing with the safe delete access
                ' and it throws an exception... Removing the ListViewItem item before adding it fixes the issue.
                oListItem = Me.ActiveListView.Items.Add(oSelectedRule.Name)
            End If

            ' This runs for both a matched item and a new one; for a new item it creates the
            ' display text column that the rest of the form reads as SubItems(1).
            oListItem.SubItems.Add(oSelectedRule.RuleDisplayText)
            oListItem.Tag = oSelectedRule

            ' Clears the old selection so the saved rule ends up as the only selected item and
            ' SelectedRule resolves to it.
            Me.UnselectAllActiveListViewItems()

            oListItem.Selected = True

            ' close editor form
            Me.mfrmTechFormulaEditor.SkipMessageOnClose = True
            frmSaveAs.Dispose()
            ' The dialog is disposed and the builder is closed only after the list has been
            ' updated.
            Me.mfrmTechFormulaEditor.Close()
        Else
            ' User Cancel ... Change the focus back to the formula builder
            frmSaveAs.Dispose()
            ' On cancel nothing is saved and the builder stays open for more editing.
            Me.mfrmTechFormulaEditor.Focus()
        End If
        CallaRo.modMain.goMouse.Done()
    End Sub

    ''' <summary>
    ''' Mirror of the Save As path for fundamental rules: technical items with the same name are
    ''' removed, a matching fundamental item is updated, and otherwise a new item is added to
    ''' lvFundamental.
    ''' </summary>
    Private Sub mfrmFundamentalEditor_NewRuleSaved(ByRef oCriteriaRule As CCriteriaRule) Handles mfrmFundamentalEditor.NewRuleSaved
        Dim oListItem As ListViewItem = Nothing
        Dim bRuleUpdated As Boolean

        ' save new rule to library and add to listview.
        ' Check if rule exist on the Technical criteria ... if so delete it otherwise just ignore the error
        For Each oListItem In Me.lvTechnical.Items
            If String.Compare(oListItem.Text, oCriteriaRule.Name) = 0 Then
                oListItem.Remove()
            End If
        Next
        ' Check if rule exist on the fundamental criteria ... if so Update it otherwise just ignore the error
        For Each oListItem In Me.lvFundamental.Items
            If String.Compare(oListItem.Text, oCriteriaRule.Name) = 0 Then
                oListItem.SubItems.Item(1).Text = oCriteriaRule.RuleDisplayText
                bRuleUpdated = True
                Exit For
            End If
        Next
        ' As in the technical path, oListItem holds the last visited item after a full loop, so
        ' bRuleUpdated decides whether a new item is added.
        If (Not bRuleUpdated) OrElse (oListItem Is Nothing) Then
            ' We must remove properly this object otherwise is messing with the safe delete access
            ' and it throws an exception... Removing the ListViewItem item before adding it fixes the issue.
            oListItem = Me.lvFundamental.Items.Add(oCriteriaRule.Name)
        End If

        oListItem.SubItems.Add(oCriteriaRule.RuleDisplayText)
        oListItem.Tag = oCriteriaRule

        ' This clears the active list, which is the fundamental list while its tab is shown, so
        ' the saved rule ends up selected alone.
        Me.UnselectAllActiveListViewItems()

        oListItem.Selected = True
    End Sub

    ''' <summary>
    ''' Opens the builder with an empty formula and description; the button is relabelled Save
    ''' As..., since a new rule has no name yet.
    ''' </summary>
    Public Sub AddTechnicalRule()

        If Me.mfrmTechFormulaEditor Is Nothing Then
            Me.mfrmTechFormulaEditor = New CALMEVIA.frmFormulaBuilder
        End If

        Me.mfrmTechFormulaEditor.Initialize("OmniScan Formula Builder", "", False)
        Me.mfrmTechFormulaEditor.Description = ""
        Me.mfrmTechFormulaEditor.ChangeToSaveUI("Save As...", "Select to save changes.")

        ' Modal: the builder's save events are handled in this form while the call blocks.
        Me.mfrmTechFormulaEditor.ShowDialog()
    End Sub

    ''' <summary>
    ''' Requires exactly one selected rule; SelectedRule is used without a Nothing check, and
    ''' cmdEdit is enabled only for a single selection.
    ''' </summary>
    Public Sub EditTechnicalRule()

        If Me.mfrmTechFormulaEditor Is Nothing Then
            Me.mfrmTechFormulaEditor = New CALMEVIA.frmFormulaBuilder
        End If

        Me.mfrmTechFormulaEditor.Initialize("OmniScan Formula Builder", Me.SelectedRule.RuleText, False)
        Me.mfrmTechFormulaEditor.Description = Me.SelectedRule.Description
        ' The button is labelled Save here, in contrast with Save As... in AddTechnicalRule.
        Me.mfrmTechFormulaEditor.ChangeToSaveUI("Save", "Select to save changes.")
        Me.mfrmTechFormulaEditor.ShowDialog()
    End Sub

    Public Sub AddFundamentalRule()
        If Me.mfrmFundamentalEditor Is Nothing Then
            Me.mfrmFundamentalEditor = New frmFundamentalRuleEditor
        End If

        ' A new rule with an empty name is passed, and the editor's NewRuleSaved event adds it to
        ' the list once it is saved.
        Me.mfrmFundamentalEditor.Initialize(New CCriteriaRule(""), True)
        Me.mfrmFundamentalEditor.ShowDialog()
    End Sub

    Public Sub EditFundamentalRule()
        If Me.mfrmFundamentalEditor Is Nothing Then
            Me.mfrmFundamentalEditor = New frmFundamentalRuleEditor
        End If

        ' The selected rule is passed with no Nothing check, so a single selection is required
        ' here as well.
        Me.mfrmFundamentalEditor.Initialize(Me.SelectedRule, True)
        Me.mfrmFundamentalEditor.ShowDialog()
    End Sub

    ''' <summary>
    ''' Only the active list is cleared; selections on the hidden tab are left unchanged.
    ''' </summary>
    Private Sub UnselectAllActiveListViewItems()
        For Each oListItem As ListViewItem In ActiveListView.Items
            oListItem.Selected = False
        Next
    End Sub
    Private Sub lvTechnical_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lvTechnical.SelectedIndexChanged
        If Not Me.mbLoadingRules Then
            Me.SetButtonProperties()
            Me.SetDescription()
        End If
    End Sub

    Private Sub lvFundamental_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lvFundamental.SelectedIndexChanged
        If Not Me.mbLoadingRules Then
            Me.SetButtonProperties()
            Me.SetDescription()
        End If
    End Sub

    Private Sub SetButtonProperties()
        ' Counts come from the active list only, so switching tabs must call this again, as
        ' tabMain_SelectedIndexChanged does.
        Dim bSingleItemSelected As Boolean = (Me.ActiveListView.SelectedIndices.Count = 1)
        Dim bMultipleItemsSelected As Boolean = (Me.ActiveListView.SelectedIndices.Count > 1)
        Dim nIndex As Integer
        Dim bCriteriaDeletable As Boolean = False

        ' AndAlso matters here: SelectedRule is Nothing unless exactly one item is selected, so
        ' the rule's flags are read only in that case.
        Me.cmdEdit.Enabled = bSingleItemSelected AndAlso Me.SelectedRule.IsEditable
        Me.cmdClone.Enabled = bSingleItemSelected AndAlso Me.SelectedRule.IsClonable
        Me.cmdRename.Enabled = bSingleItemSelected AndAlso Me.SelectedRule.IsEditable
        Me.cmdInsertRule.Enabled = bSingleItemSelected

        'delete button enabled if any selected item is deletable
        If bSingleItemSelected Or bMultipleItemsSelected Then
            For nIndex = 0 To Me.ActiveListView.SelectedIndices.Count - 1

                If CType(Me.ActiveListView.SelectedItems.Item(nIndex).Tag, CCriteriaRule).IsDeletable Then
                    bCriteriaDeletable = True
                    Exit For
                End If
            Next nIndex

        End If
        Me.cmdDelete.Enabled = bCriteriaDeletable
    End Sub

    ''' <summary>
    ''' Shows the single selected rule's description through TL, a placeholder when the description
    ''' is empty, and clears the label when zero or several rules are selected.
    ''' </summary>
    Private Sub SetDescription()
        Dim oRule As CCriteriaRule = Me.SelectedRule
        If oRule IsNot Nothing Then
            If (oRule.Description.Length > 0) Then
                Me.lblDesc.Text = CallaRo.modLocalize.TL(Me.SelectedRule.Description)
            Else
                Me.lblDesc.Text = CallaRo.modLocalize.TL("No description available...")
            End If
        Else
            Me.lblDesc.Text = ""
        End If
    End Sub

    Private Sub tabMain_SelectedIndexChanged(sender As Object, e As EventArgs) Handles tabMain.SelectedIndexChanged
        ' SelectedRule is also Nothing when several items are selected; in that case item 0 is
        ' added to the existing selection rather than replacing it.
        If Me.SelectedRule Is Nothing Then
            If Me.ActiveListView.Items.Count > 0 Then
                Me.ActiveListView.Items.Item(0).Selected = True
            End If
        End If
        Me.ActiveListView.Focus()
        ' Buttons and description are refreshed for the new list even when its selection did not
        ' change.
        Me.SetButtonProperties()
        Me.SetDescription()

    End Sub

    Private Sub OnEditCriteriaRule()
        Select Case Me.tabMain.SelectedIndex
            Case TECHNICAL_TAB
                Me.EditTechnicalRule()
            Case FUNDAMENTAL_TAB
                Me.EditFundamentalRule()
        End Select
    End Sub

    ''' <summary>
    ''' Deletes each selected rule that is deletable after a Yes/No confirmation whose default
    ''' button is No, then lists the protected rules that were skipped.
    ''' </summary>
    Private Sub OnDeleteCriteriaRule()
        Dim nDeleteIndex As Integer
        Dim oRuleToDelete As CCriteriaRule
        Dim sProtectedRules As String = ""

        If MessageBox.Show(CallaRo.modLocalize.TL("Note: Deleting a Criteria Rule from the Criteria Library does not remove the rule" & vbNewLine &
                                   "from OmniScan lists that use the rule." & vbNewLine & vbNewLine &
                                   "The deleted criteria rules in current OmniScan lists will only lose their naming," & vbNewLine &
                                   "however the underlying calculation will remain intact.") & vbNewLine & vbNewLine &
                                   CallaRo.modLocalize.TL("Are you sure you want to delete the selected Criteria Rules?"), CallaRo.modLocalize.TL("OmniScan Criteria Library"),
                                   MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
            ' The loop runs backwards because removing an item shifts the later indexes in
            ' SelectedItems.
            For nDeleteIndex = Me.ActiveListView.SelectedItems.Count - 1 To 0 Step -1
                oRuleToDelete = CType(Me.ActiveListView.SelectedItems.Item(nDeleteIndex).Tag, CCriteriaRule)
                ' If the rule is not deletable it is collected and reported after the loop
                If oRuleToDelete.IsDeletable Then
                    ' The list item is removed only when the library reports a successful delete;
                    ' a failed delete leaves the item in place without a message.
                    If Me.moCriteriaLibrary.DeleteRule(oRuleToDelete.Name) Then
                        Me.ActiveListView.SelectedItems.Item(nDeleteIndex).Remove()
                    End If
                Else
                    ' Example: with A protected and B deletable both selected, B is removed and A
                    ' appears in the warning that follows.
                    sProtectedRules = sProtectedRules & oRuleToDelete.Name & vbNewLine
                End If
            Next nDeleteIndex

            If sProtectedRules.Length > 0 Then
                MessageBox.Show(CallaRo.modLocalize.TL("The following Criteria Rules are protected and are not able to be deleted:" & vbNewLine &
                                               vbNewLine & CallaRo.modLocalize.TL(sProtectedRules)), CallaRo.modLocalize.TL("OmniScan Criteria Library"),
                                   MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End If
    End Sub

    Private Sub OnRenameCriteriaRule()
        ' Label editing is switched on only for this rename; the AfterLabelEdit handlers switch it
        ' off again.
        Me.ActiveListView.LabelEdit = True
        Me.ActiveListView.SelectedItems.Item(0).BeginEdit()
    End Sub

    ''' <summary>
    ''' Duplicates the single selected rule through the library and adds the copy to the active list
    ''' as the only selected item.
    ''' </summary>
    Private Sub OnCloneCriteriaRule()
        Dim sNewName As String = Nothing
        Dim oRule As CCriteriaRule = Me.SelectedRule
        If oRule Is Nothing Then Exit Sub
        ' The code relies on CloneRule to set sNewName to the copy's name, which is then used for
        ' the lookup and the item text.
        If Me.moCriteriaLibrary.CloneRule(sNewName, oRule) Then
            Dim oNewRule As CCriteriaRule = Me.moCriteriaLibrary.FindRuleByName(sNewName)
            Dim oListItem As ListViewItem = ActiveListView.Items.Add(sNewName)
            oListItem.SubItems.Add(oNewRule.RuleDisplayText)
            oListItem.Tag = oNewRule
            Me.UnselectAllActiveListViewItems()
            oListItem.Selected = True
        End If
    End Sub

    Private Sub lvTechnical_AfterLabelEdit(sender As Object, e As LabelEditEventArgs) Handles lvTechnical.AfterLabelEdit
        ' e.Label is Nothing when the edit ends without a new label; in that case nothing is
        ' saved, but label editing is still switched off.
        If e.Label IsNot Nothing Then
            ' A False result cancels the edit, so the item's text returns to the old name.
            e.CancelEdit = Not Me.SaveRenamedRule(e.Label)
        End If
        Me.lvTechnical.LabelEdit = False
    End Sub

    Private Sub lvFundamental_AfterLabelEdit(sender As Object, e As LabelEditEventArgs) Handles lvFundamental.AfterLabelEdit
        If e.Label IsNot Nothing Then
            e.CancelEdit = Not Me.SaveRenamedRule(e.Label)
        End If
        Me.lvFundamental.LabelEdit = False
    End Sub

    ''' <summary>
    ''' Returns True only when the library renames the rule. An unchanged name, a blank or
    ''' whitespace-only name, or a name already in use returns False, with a warning for the last
    ''' two.
    ''' </summary>
    Private Function SaveRenamedRule(sNewName As String) As Boolean
        Dim oRuleToRename As CCriteriaRule = Me.SelectedRule
        If oRuleToRename IsNot Nothing Then
            If sNewName = oRuleToRename.Name Then
                ' No change ... reset back the current OT Editor script name. and CancelEdit.
                Return False
            End If
            ' Trim means a name made only of spaces counts as empty.
            If sNewName.Trim.Length = 0 Then
                ' AlphaNumeric required by the APEngine for variable names.
                MessageBox.Show(CallaRo.modLocalize.TL("The new name must consist of one or more alphanumeric characters."),
                                   CallaRo.modLocalize.TL("Criteria Rule Library"),
                                   MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False

            ElseIf Me.moCriteriaLibrary.RuleNameExists(sNewName) Then
                MessageBox.Show(CallaRo.modLocalize.TL(String.Format("The name '{0}' already exists.  The new name must be unique.", sNewName)),
                                   CallaRo.modLocalize.TL("Criteria Rule Library"),
                                   MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False

            Else
                Return Me.moCriteriaLibrary.RenameRule(oRuleToRename.Name, sNewName)
            End If
        End If
        Return False
    End Function

#End Region

#Region "Context Menu Events"
    Private Sub cmdEdit_Click(sender As Object, e As EventArgs) Handles cmdEdit.Click
        Me.OnEditCriteriaRule()
    End Sub

    Private Sub cmdDelete_Click(sender As Object, e As EventArgs) Handles cmdDelete.Click
        Me.OnDeleteCriteriaRule()
    End Sub

    Private Sub cmdRename_Click(sender As Object, e As EventArgs) Handles cmdRename.Click
        Me.OnRenameCriteriaRule()
    End Sub

    Private Sub cmdClone_Click(sender As Object, e As EventArgs) Handles cmdClone.Click
        Me.OnCloneCriteriaRule()
    End Sub

    ''' <summary>
    ''' The menu items copy the button states, which SetButtonProperties keeps current, so the menu
    ''' and the buttons always agree.
    ''' </summary>
    Private Sub mnuRuleContext_Popup(sender As Object, e As EventArgs) Handles mnuRuleContext.Popup
        Me.mnuEditRule.Enabled = Me.cmdEdit.Enabled
        Me.mnuDeleteRule.Enabled = Me.cmdDelete.Enabled
        Me.mnuRenameRule.Enabled = Me.cmdRename.Enabled
        Me.mnuCloneRule.Enabled = Me.cmdClone.Enabled
    End Sub

    Private Sub mnuEditRule_Click(sender As Object, e As EventArgs) Handles mnuEditRule.Click
        Me.OnEditCriteriaRule()
    End Sub

    Private Sub mnuDeleteRule_Click(sender As Object, e As EventArgs) Handles mnuDeleteRule.Click
        Me.OnDeleteCriteriaRule()
    End Sub

    Private Sub mnuRenameRule_Click(sender As Object, e As EventArgs) Handles mnuRenameRule.Click
        Me.OnRenameCriteriaRule()
    End Sub

    Private Sub mnuCloneRule_Click(sender As Object, e As EventArgs) Handles mnuCloneRule.Click
        Me.OnCloneCriteriaRule()
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim spFormulaLib As New CALMEVIA.frmCriteriaLibrary
        ' SortedList keeps its entries ordered by key; the initial capacity of 3 grows on the
        ' fourth Add, and adding a key twice would throw.
        Dim aLibrary As New SortedList(3)

        aLibrary.Add("My EPS", New CALMEVIA.CNamedFormula("My EPS", "EPS 5.00 To 10.00", "The EPS between 5 and 10.", False, False, False, False))
        aLibrary.Add("My Beta", New CALMEVIA.CNamedFormula("My Beta", "Beta(36M) 5.00 To 10.00", "The Beta between 5 and 10.", True, True, True, False))
        aLibrary.Add("My Sales", New CALMEVIA.CNamedFormula("My Sales", "Sales 5000.00 To 10000.00", "The Sales between 5000 and 10000.", True, True, True, False))
        aLibrary.Add("My ROA", New CALMEVIA.CNamedFormula("My ROA", "ROA 25.00 To 210.00", "The ROA between 25 and 210.", True, True, True, False))

        spFormulaLib.Initialize(False, CallaRo.enumVBAScriptType.enuOmniTools, True)

        spFormulaLib.ShowDialog()
    End Sub

#End Region

End Class
