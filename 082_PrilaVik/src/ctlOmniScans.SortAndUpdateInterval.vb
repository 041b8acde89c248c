' Manages how a scans list is sorted and how often it refreshes. A sort criterion can come from
' three places: a fundamental field picked from a popup menu grouped by letter range, a formula
' typed into the embedded text editor, or the modal formula builder dialog. Each path writes the
' criterion into SelectedList and calls UpdateOmniScript, and most then go through
' SortCriteriaRuleUpdated, which analyzes the list, refreshes symbol counts, copies sort values
' into the Symbols table and raises ListRecalculated. The fundamental menu also serves as the
' lookup table for IsFundamentalField, so it must be built before typed text can be recognised as
' a field. The update-interval handlers store minutes times 60 plus seconds, and they do nothing
' while mbUISetFromCode is set. Tree expand/collapse state is saved to, and restored from, an ini
' section keyed by node text.
Imports System.ComponentModel
Imports enuListType = CallaRo.IOmniScansList.enuListType
Imports CallaRo.IOmniScansUserProfile
Imports PelviLix.modUtility
Imports CallaRo.modMain
Imports CallaRo.modLocalize
Imports CallaRo.CTechPlatform
Imports PelviLix.CIni
Imports PelviLix
Imports PrilaVik.modDataGlobal
Imports CallaRo
Imports PelviLix.CLogger

Imports daov2 = DAO

Partial Public Class ctlOmniScans
    Inherits CallaRo.ctlVB6UserControlBase

    ''' <summary>
    ''' The clicked item's text is the rule name used to look it up in the criteria library; sender
    ''' is converted to MenuItem without a check, so only menu items may be wired here.
    ''' </summary>
    Private Sub ClickLibraryItem(sender As Object, e As EventArgs)
        Dim oMenuItem As MenuItem = sender
        InsertLibraryRule(moCriteriaLibrary.GetRuleByName(oMenuItem.Text), False)
    End Sub

    ''' <summary>
    ''' Adds a blank rule row first and fills it with the library rule only if that add reported
    ''' success, so a refused add leaves the criteria unchanged.
    ''' </summary>
    Private Sub InsertLibraryRule(ByVal oCriteriaRule As CCriteriaRule, bText As Boolean)
        If OnAddCriteriaRule(enuCriteriaRuleType.enuBlank) Then
            CriteriaRuleUpdated(oCriteriaRule)
        End If
    End Sub

    ''' <summary>
    ''' Requires a selected list. The popup is placed at the button's Left and Bottom, which match
    ''' grpSortValue's client coordinates only while the button sits directly inside that group.
    ''' </summary>
    Private Sub cmdSortFundamental_Click(sender As Object, e As EventArgs)
        If SelectedList Is Nothing Then
            NSMsgBox("You must have a List selected before performing this action.", MsgBoxStyle.Exclamation, "OmniScan")
            Return
        End If
        Dim OnPopup As New Point(cmdSortFundamental.Left, cmdSortFundamental.Bottom)
        mnuSortFundamentals.Show(grpSortValue, OnPopup)
    End Sub

    ''' <summary>
    ''' Tag carries the field abbreviation that becomes the rule text, and Text carries the display
    ''' name. Sort values are copied into Symbols before ListRecalculated fires, so listeners see
    ''' the new order.
    ''' </summary>
    Private Sub ClickFundamentalSortItem(sender As Object, e As EventArgs)
        Dim oMenuItem As MenuItem = sender
        AddFundamentalSortCriteria(oMenuItem.Tag, oMenuItem.Text)
        SaveScanSortValues(SelectedList)
        RaiseEvent ListRecalculated(SelectedList.ListID)
    End Sub

    ''' <summary>
    ''' Builds a flat array of field menu items instead of the letter-grouped tree. The array starts
    ''' empty with upper bound -1, so the first ReDim Preserve gives bound 0 (one slot) and each
    ''' later match adds one more.
    ''' </summary>
    Private Function GetFundamentalFieldsMenuItems() As MenuItem()
        Dim cchildMenu As New ArrayList
        Dim ochildMenuItems As MenuItem() = New MenuItem() {}
        Dim omenuitem As MenuItem = Nothing
        Dim iCount As Integer
        Dim oFieldList As TypeOmniField() = Nothing


        ' GetFields fills oFieldList by reference and returns the count, so the loop runs zero
        ' times when there are no fields.
        For iCount = 0 To goFundamentalScans.GetFields(oFieldList) - 1
            ' Only numeric fields are offered. The ignore check uses the upper-cased name, so
            ' mcolIgnoreFundFields has to hold upper-case names to exclude anything.
            If oFieldList(iCount).IsNumeric AndAlso Not mcolIgnoreFundFields.Contains(oFieldList(iCount).sName.ToUpper) Then
                omenuitem = New MenuItem(oFieldList(iCount).sName)
                omenuitem.Tag = oFieldList(iCount).sAbbreviation
                'Create a child menu
                AddHandler omenuitem.Click, AddressOf ClickFundamentalSortItem
                ReDim Preserve ochildMenuItems(ochildMenuItems.GetUpperBound(0) + 1)
                ochildMenuItems(ochildMenuItems.GetUpperBound(0)) = omenuitem
            End If

        Next

        Return ochildMenuItems

    End Function

    ''' <summary>
    ''' Rebuilds the popup as five letter-range parents with the numeric, non-ignored fields
    ''' underneath. A field whose first letter fits no range is silently left out of the menu.
    ''' </summary>
    Private Sub InitializeFundamentalFieldsMenu()
        Dim cchildMenu As New ArrayList
        Dim ochildMenuItems As MenuItem() = New MenuItem() {}
        Dim omenuitem As MenuItem
        Dim omenuItem2 As MenuItem
        Dim iCount As Integer
        Dim oFieldList As TypeOmniField() = Nothing


        mnuSortFundamentals.MenuItems.Clear()
        ' The parent captions must keep the exact "X-Y" shape, because GetFundamentalParentMenu
        ' reads character 0 as the lower bound and character 2 as the upper bound.
        mnuSortFundamentals.MenuItems.Add("A-C")
        mnuSortFundamentals.MenuItems.Add("D-F")
        mnuSortFundamentals.MenuItems.Add("G-N")
        mnuSortFundamentals.MenuItems.Add("O-P")
        mnuSortFundamentals.MenuItems.Add("Q-Z")
        For Each omenuItem2 In mnuSortFundamentals.MenuItems
            omenuItem2.ShowShortcut = False
        Next

        For iCount = 0 To goFundamentalScans.GetFields(oFieldList) - 1
            If oFieldList(iCount).IsNumeric AndAlso Not mcolIgnoreFundFields.Contains(oFieldList(iCount).sName.ToUpper) Then
                ' The parent is chosen from the first letter in the name, so a leading digit or
                ' symbol is skipped over.
                omenuItem2 = GetFundamentalParentMenu(oFieldList(iCount).sName)
                If omenuItem2 IsNot Nothing Then
                    omenuitem = New MenuItem(oFieldList(iCount).sName)
                    omenuitem.Tag = oFieldList(iCount).sAbbreviation
                    AddHandler omenuitem.Click, AddressOf ClickFundamentalSortItem
                    omenuItem2.MenuItems.Add(omenuitem)
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Finds the first letter of sName and returns the range item whose bounds contain it, using
    ''' ordinal, case-sensitive Char comparison. For "52WeekHigh" the digits are skipped and 'W'
    ''' falls in "Q-Z". A lower-case first letter sorts above 'Z', and a name with no letter leaves
    ''' cStart at ChrW(0), below 'A'; both return Nothing.
    ''' </summary>
    Private Function GetFundamentalParentMenu(ByVal sName As String) As MenuItem
        Dim iStart, iEnd As Char, i As Integer
        Dim cStart As Char
        Dim omenu As MenuItem

        For i = 0 To sName.Length - 1
            If Char.IsLetter(sName(i)) Then
                cStart = sName(i)
                Exit For
            End If
        Next

        For Each omenu In mnuSortFundamentals.MenuItems
            iStart = omenu.Text(0)
            iEnd = omenu.Text(2)
            If cStart >= iStart AndAlso cStart <= iEnd Then
                Return omenu
            End If
        Next

        Return Nothing

    End Function


    ''' <summary>
    ''' Unchecks every top-level node except oExceptThisNode and recurses into each of them. The
    ''' children of the excepted top-level node are not visited here, so they keep their state.
    ''' </summary>
    Private Sub UncheckAllLists(ByVal oExceptThisNode As TreeNode)
        Dim oNode As TreeNode

        For Each oNode In ctlNSTreeview.Nodes
            ' Don't uncheck the checked node.
            If oNode IsNot oExceptThisNode Then
                DirectCast(oNode, CNSTreeNodeBase).CheckBoxState = enuCheckBoxState.enuUnchecked
                ctlNSTreeview.SetTreeNodeState(oNode, 1)
                UncheckAllNodes(oNode, oExceptThisNode)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Unlike the top level, this recursion descends into every child, including the excepted one.
    ''' The excepted node keeps its check state, but its descendants are still unchecked.
    ''' </summary>
    Private Sub UncheckAllNodes(ByVal oParent As TreeNode, ByVal oExceptThisNode As TreeNode)
        Dim oNode As TreeNode

        If Not (oParent.Nodes Is Nothing OrElse oParent.Nodes.Count = 0) Then
            For Each oNode In oParent.Nodes
                ' Don't uncheck the checked node.
                If oNode IsNot oExceptThisNode Then
                    DirectCast(oNode, CNSTreeNodeBase).CheckBoxState = enuCheckBoxState.enuUnchecked
                    ctlNSTreeview.SetTreeNodeState(oNode, 1)
                End If
                UncheckAllNodes(oNode, oExceptThisNode)
            Next
        End If
    End Sub

    ''' <summary>
    ''' While the editor has focus, the apply button carries an OK dialog result.
    ''' </summary>
    Private Sub txtSortCriteria_Enter(sender As Object, e As EventArgs)
        cmdApplySort.DialogResult = DialogResult.OK
    End Sub

    Private Sub txtSortCriteria_KeyDown(sender As Object, e As KeyEventArgs)

        ' Enter forces a full reapply even when nothing changed, and marks the key handled.
        If e.KeyCode = Keys.Enter Then
            e.Handled = True
            ApplySort(True)
        End If

    End Sub

    ''' <summary>
    ''' Leaving the editor applies with bForce False, so the list is rebuilt only if the text, the
    ''' order or the top count differ from what it already holds.
    ''' </summary>
    Private Sub txtSortCriteria_Leave(sender As Object, e As EventArgs)
        ApplySort(False)
    End Sub

    ''' <summary>
    ''' Searches the child items of the fundamental menu, so it always returns False until
    ''' InitializeFundamentalFieldsMenu has run. It matches either the display name or the
    ''' abbreviation without regard to case, and the first match wins. On success sField gets the
    ''' abbreviation and sFieldDisplay the name; on failure both are left untouched.
    ''' </summary>
    Private Function IsFundamentalField(ByVal sFieldName As String, ByRef sField As String, ByRef sFieldDisplay As String) As Boolean
        Dim omenuitem As MenuItem
        Dim omenuitemChild As MenuItem

        For Each omenuitem In mnuSortFundamentals.MenuItems
            For Each omenuitemChild In omenuitem.MenuItems
                ' Tag is an Object, so comparing it with a String relies on late-bound conversion.
                If String.Compare(sFieldName, omenuitemChild.Text, True) = 0 OrElse String.Compare(sFieldName, omenuitemChild.Tag, True) = 0 Then
                    sField = omenuitemChild.Tag
                    sFieldDisplay = omenuitemChild.Text
                    Return True
                End If
            Next
        Next

        Return False

    End Function

    ''' <summary>
    ''' Replaces the list's sort criterion with a fundamental rule and rewrites the script. The
    ''' editor then shows the display name, which IsFundamentalField maps back to the abbreviation
    ''' on the next ApplySort.
    ''' </summary>
    Private Sub AddFundamentalSortCriteria(ByVal sField As String, ByVal sDisplay As String)
        Dim oList As CSymbolList
        Dim oSortCriteria As CCriteriaRule

        oList = SelectedList
        oSortCriteria = New CCriteriaRule(sField, sDisplay)
        oList.SortCriteria = oSortCriteria
        goSymbolListManager.UpdateOmniScript(oList, False)
        txtSortCriteria.Text = sDisplay
    End Sub


    Private Sub cmdSortTechnical_Click(sender As Object, e As EventArgs) Handles cmdSortTechnical.Click
        Dim oList As CSymbolList
        Dim oHwnd As IntPtr

        oList = SelectedList
        If oList Is Nothing Then
            NSMsgBox("You must have a List selected before performing this action.", MsgBoxStyle.Exclamation, "OmniScan")
            Return
        End If

        ' Kept so the cancel handler can put back the criterion that was in place before the
        ' builder opened.
        msSortCriteriaBeforeEdit = txtSortCriteria.Text

        mfrmTechFormulaEditorSort = New CALMEVIA.frmFormulaBuilder()
        ' Server scans open the builder with timeframes, seeded from the list's criterion or
        ' defaulting to one daily period with the regular session. Otherwise the builder opens
        ' without timeframes.
        If gbServerScans Then
            If oList.SortCriteria Is Nothing Then
                mfrmTechFormulaEditorSort.InitializeWithTimeframes("MarketScans Formula Builder", "", True, moListTimeframes,
                                                                   New CPeriod(enuPeriodicity.enuTradingPeriodDaily, 1), False,
                                                                   enuTradingSession.enuTradingSession_RTH, Editor.Enums.UserType.Standard)
            Else
                mfrmTechFormulaEditorSort.InitializeWithTimeframes("MarketScans Formula Builder", "", True, moListTimeframes,
                                                                   oList.SortCriteria.Timeframe, oList.SortCriteria.UseCurrentSessionOnly,
                                                                   oList.SortCriteria.TradingSession, Editor.Enums.UserType.Standard)

            End If
        Else
            mfrmTechFormulaEditorSort.Initialize("OmniScan Formula Builder", "", False, False, Editor.Enums.UserType.Standard)
        End If

        With mfrmTechFormulaEditorSort
            .ChangeToRegularUI()
            .ShowSymbolButton = False
            .ShowSaveToLibraryButton = False
            If Not oList.SortCriteria Is Nothing Then
                Dim sField As String = Nothing
                Dim sFieldDisplay As String = Nothing

                ' A fundamental field abbreviation is not a formula, so in that case the builder
                ' starts empty on a daily timeframe rather than showing the field as formula text.
                If Not IsFundamentalField(oList.SortCriteria.RuleText, sField, sFieldDisplay) Then
                    .FormulaText = oList.SortCriteria.RuleText
                    .Description = oList.SortCriteria.Description
                    .Symbol = oList.SortCriteria.Symbol
                    ' A new CPeriod is built from the periodicity and compression, so the builder
                    ' does not get the list's own timeframe object.
                    .Timeframe = New CPeriod(oList.SortCriteria.Timeframe.Periodicity, oList.SortCriteria.Timeframe.Compression)
                Else
                    .Timeframe = New CPeriod(enuPeriodicity.enuTradingPeriodDaily, 1)
                    .FormulaText = ""
                    .Description = ""
                    .Symbol = ""
                End If
            Else
                .Timeframe = New CPeriod(enuPeriodicity.enuTradingPeriodDaily, 1)
                .FormulaText = ""
                .Description = ""
                .Symbol = ""
            End If

            .AddBuildingBlocks(moCriteriaLibrary.GetTechnicalBlocks)

            ' The global window handle points at the dialog only while it is open. Finally
            ' restores the previous handle even if ShowDialog throws.
            Try
                oHwnd = gnAppWindow
                gnAppWindow = mfrmTechFormulaEditorSort.Handle
                .ShowDialog(Me)
            Finally
                gnAppWindow = oHwnd
            End Try
        End With

        ' The builder is released as soon as the modal call returns, so the field is Nothing
        ' outside the dialog's lifetime.
        mfrmTechFormulaEditorSort.Dispose()
        mfrmTechFormulaEditorSort = Nothing
    End Sub

    ''' <summary>
    ''' The temporary list exists only to carry default sort settings into the UI through ShowSort.
    ''' The forced ApplySort then writes those UI values into the selected list.
    ''' </summary>
    Private Sub cmdReset_Click(sender As Object, e As EventArgs) Handles cmdReset.Click
        Dim oList As CSymbolList = New CSymbolList("TEMP")
        oList.SetDefaultSortProperties()

        ShowSort(oList)

        ApplySort(True)
    End Sub


    ''' <summary>
    ''' Repainting and pumping messages lets the cleared editor appear before the forced apply,
    ''' which may take a while because it analyzes the list.
    ''' </summary>
    Private Sub cmdClear_Click(sender As Object, e As EventArgs) Handles cmdClear.Click
        txtSortCriteria.Text = ""
        txtSortCriteria.Refresh()
        Application.DoEvents()
        ApplySort(True)
    End Sub

    Private Sub upDownUpdateIntervalMinutes_ValueChanged(sender As Object, e As EventArgs) Handles upDownUpdateIntervalMinutes.ValueChanged
    End Sub

    ''' <summary>
    ''' Runs only when the value differs from the stored one. Total seconds are minutes times 60
    ''' plus seconds; for example, 2 and 30 give 150. Only this path and the apply button raise
    ''' ListUpdateFrequencyChanged for interval edits.
    ''' </summary>
    Private Sub upDownUpdateIntervalMinutes_Leave(sender As Object, e As EventArgs) Handles upDownUpdateIntervalMinutes.Leave
        Dim oList As CSymbolList
        Dim iSeconds As Int32

        If Not mbUISetFromCode Then

            oList = SelectedList()
            If Not oList Is Nothing Then
                iSeconds = (upDownUpdateIntervalMinutes.Value * 60) + upDownUpdateIntervalSeconds1.Value
                If oList.UpdateInterval <> iSeconds Then
                    oList.UpdateInterval = iSeconds
                    goSymbolListManager.UpdateOmniScript(oList, False)
                    RaiseEvent ListUpdateFrequencyChanged(oList.ListID)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the interval and the script on every change of the seconds box, but raises no
    ''' frequency event; listeners hear of it through the minutes Leave handler or the apply button.
    ''' </summary>
    Private Sub upDownUpdateIntervalSeconds_ValueChanged(sender As Object, e As EventArgs) Handles upDownUpdateIntervalSeconds1.ValueChanged

        Dim oList As CSymbolList

        If Not mbUISetFromCode Then
            oList = SelectedList()
            If Not oList Is Nothing Then
                oList.UpdateInterval = (upDownUpdateIntervalMinutes.Value * 60) + upDownUpdateIntervalSeconds1.Value
                goSymbolListManager.UpdateOmniScript(oList, False)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Sets both the interval and the periodic flag from the controls and raises the event, but
    ''' does not call UpdateOmniScript.
    ''' </summary>
    Private Sub btnApplyUpdateFrequency_Click(sender As Object, e As EventArgs) Handles btnApplyUpdateFrequency.Click
        Dim oList As CSymbolList

        If Not mbUISetFromCode Then
            oList = SelectedList()
            If Not oList Is Nothing Then
                oList.UpdateInterval = (upDownUpdateIntervalMinutes.Value * 60) + upDownUpdateIntervalSeconds1.Value
                oList.UpdatePeriodically = optAutomaticListUpdate.Checked
                RaiseEvent ListUpdateFrequencyChanged(oList.ListID)
            End If
        End If

    End Sub

    Private Sub optDontUpdateAutomatically_CheckedChanged(sender As Object, e As EventArgs) Handles optDontUpdateAutomatically.CheckedChanged
        Dim oList As CSymbolList

        If Not mbUISetFromCode Then
            oList = SelectedList()
            If Not oList Is Nothing Then
                ' Equality means the list contradicts this option. For example, UpdatePeriodically
                ' True with "don't update" checked is flipped to False; otherwise nothing is
                ' written and no event fires.
                If oList.UpdatePeriodically = optDontUpdateAutomatically.Checked Then
                    oList.UpdatePeriodically = Not optDontUpdateAutomatically.Checked
                    goSymbolListManager.UpdateOmniScript(oList, False)
                    RaiseEvent ListUpdateFrequencyChanged(oList.ListID)
                End If
            End If
        End If

    End Sub
    Private Sub optAutomaticListUpdate_CheckedChanged(sender As Object, e As EventArgs) Handles optAutomaticListUpdate.CheckedChanged
        Dim oList As CSymbolList

        If Not mbUISetFromCode Then
            oList = SelectedList()
            If Not oList Is Nothing Then
                ' Mirrors the option above. It writes and notifies only when the list's periodic
                ' flag differs from this option.
                If oList.UpdatePeriodically <> optAutomaticListUpdate.Checked Then
                    oList.UpdatePeriodically = optAutomaticListUpdate.Checked
                    goSymbolListManager.UpdateOmniScript(oList, False)
                    RaiseEvent ListUpdateFrequencyChanged(oList.ListID)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' The section is cleared first, so nodes collapsed since the last save do not stay recorded.
    ''' The marker key is written last, which lets Restore tell a real save apart from an ini that
    ''' never had one.
    ''' </summary>
    Public Sub SaveNodeExpandedCollapsedStatus(ByVal oIni As CIni)

        oIni.DeleteSection("OmniScan_Expanded_Nodes")

        SaveNodeExpandedCollapsedStatus(ctlNSTreeview.Nodes, oIni)

        oIni.SaveData("OmniScan_Expanded_Nodes", "_Nodes_Saved_", True)

    End Sub

    ''' <summary>
    ''' Records each expanded node under its trimmed text, so nodes with equal text share one key.
    ''' It recurses into collapsed nodes too, so expanded children under a collapsed parent are
    ''' still recorded.
    ''' </summary>
    Private Sub SaveNodeExpandedCollapsedStatus(ByVal colNodes As TreeNodeCollection, ByVal oIni As CIni)
        Dim oTreeNode As TreeNode

        For Each oTreeNode In colNodes
            If oTreeNode.IsExpanded Then
                oIni.SaveData("OmniScan_Expanded_Nodes", oTreeNode.Text.TrimEnd(), True)
            End If
            If Not oTreeNode.Nodes Is Nothing Then
                SaveNodeExpandedCollapsedStatus(oTreeNode.Nodes, oIni)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Without the marker key, every lookup would be False and the whole tree would collapse, so
    ''' nothing is changed until a save has happened.
    ''' </summary>
    Public Sub RestoreExpandedCollapsedNodeStatus(ByVal oIni As CIni)


        If oIni.LoadData("OmniScan_Expanded_Nodes", "_Nodes_Saved_", False) Then
            RestoreExpandedCollapsedNodeStatus(ctlNSTreeview.Nodes, oIni)
        End If

    End Sub

    Private Sub RestoreExpandedCollapsedNodeStatus(ByVal colNodes As TreeNodeCollection, ByVal oIni As CIni)
        Dim oTreeNode As TreeNode

        For Each oTreeNode In colNodes
            If oIni.LoadData("OmniScan_Expanded_Nodes", oTreeNode.Text.TrimEnd(), False) Then
                oTreeNode.Expand()
            Else
                ' Collapse(True) leaves the children's own state alone; the recursion below then
                ' sets each child from its own key.
                oTreeNode.Collapse(True)
            End If
            If Not oTreeNode.Nodes Is Nothing Then
                RestoreExpandedCollapsedNodeStatus(oTreeNode.Nodes, oIni)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Rejects an empty formula. Otherwise the formula becomes both the rule text and the display
    ''' text. The message is shown when SortCriteriaRuleUpdated returns True, which is the
    ''' bIsOneShot value from AnalyzeList.
    ''' </summary>
    Private Sub mfrmTechFormulaEditorSort_ApplyButtonClick(sender As Object, e As CALMEVIA.FormulaBuilderEventArgs)

        If e.FormulaText.Trim.Length = 0 Then
            NSMsgBox(TL("The Technical Formula is empty.  The Criteria Rule could not be updated."), _
                MsgBoxStyle.OkOnly + MsgBoxStyle.Question, TL("OmniScan Criteria Rule Update"))
            Return
        End If

        SelectedList.SortCriteria = New CCriteriaRule(e.FormulaText, e.FormulaText, enuCriteriaRuleType.enuTechnicalFormula)
        If SortCriteriaRuleUpdated(SelectedList.SortCriteria, True) Then
            NSMsgBox("The sort criteria failed to compile.", MsgBoxStyle.Exclamation, "OmniScan Formula Builder")
        End If

    End Sub


    ''' <summary>
    ''' Restores the pre-edit criterion only if the editor text now differs from it, ignoring case.
    ''' A fundamental field goes back through AddFundamentalSortCriteria, and anything else is
    ''' rebuilt as a formula rule before the list is analyzed again.
    ''' </summary>
    Private Sub mfrmTechFormulaEditorSort_CancelButtonClick(sender As Object, e As CALMEVIA.FormulaBuilderEventArgs)
        Dim sField As String, sFieldDisplay As String

        sField = Nothing
        sFieldDisplay = Nothing

        If String.Compare(txtSortCriteria.Text, msSortCriteriaBeforeEdit, True) <> 0 Then
            If IsFundamentalField(msSortCriteriaBeforeEdit, sField, sFieldDisplay) Then
                AddFundamentalSortCriteria(sField, sFieldDisplay)
            Else
                SelectedList.SortCriteria = New CCriteriaRule(msSortCriteriaBeforeEdit, msSortCriteriaBeforeEdit, enuCriteriaRuleType.enuTechnicalFormula)
            End If

            If SortCriteriaRuleUpdated(SelectedList.SortCriteria, True) Then
                NSMsgBox("The sort criteria failed to compile.", MsgBoxStyle.Exclamation, "OmniScan Formula Builder")
            End If
        End If

    End Sub

    ''' <summary>
    ''' When SortCriteriaRuleUpdated returns True, answering Yes sets DialogResult to None so the
    ''' modal dialog stays open for more edits. Any other outcome closes it.
    ''' </summary>
    Private Sub mfrmTechFormulaEditorSort_OKButtonClick(sender As Object, e As CALMEVIA.FormulaBuilderEventArgs)

        If e.FormulaText.Trim.Length = 0 Then
            NSMsgBox(TL("The Technical Formula is empty.  The Criteria Rule could not be updated."),
                MsgBoxStyle.OkOnly + MsgBoxStyle.Question, TL("OmniScan Criteria Rule Update"))
            Return
        End If

        SelectedList.SortCriteria = New CCriteriaRule(e.FormulaText, e.FormulaText, enuCriteriaRuleType.enuTechnicalFormula)

        If SortCriteriaRuleUpdated(SelectedList.SortCriteria, True) Then
            If NSMsgBox("The sort criteria failed to compile. Would you like to make changes before closing the form?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "OmniScan Formula Builder") = MsgBoxResult.Yes Then
                mfrmTechFormulaEditorSort.DialogResult = DialogResult.None
            Else
                mfrmTechFormulaEditorSort.Close()
            End If
        Else
            mfrmTechFormulaEditorSort.Close()
        End If

    End Sub

    ''' <summary>
    ''' When the rule is blank, the criterion is cleared. Otherwise the rule is copied into the
    ''' list's criterion and the editor shows its name if it has one, or else its display text. The
    ''' script is rebuilt and reloaded before analysis for server scans and after it otherwise.
    ''' Compile errors are shown only when bDisplayErrors is set.
    ''' </summary>
    Private Function SortCriteriaRuleUpdated(ByVal oCriteriaRule As CCriteriaRule, ByVal bDisplayErrors As Boolean) As Boolean
        Dim bIsOneShot As Boolean, sErrorMsg As String = ""

        goMouse.Busy()
        Cursor.Current = Cursors.WaitCursor

        If oCriteriaRule.IsBlankRule Then
            SelectedList.SortCriteria = Nothing
        Else

            oCriteriaRule.CopyTo(SelectedList.SortCriteria, True)

            If oCriteriaRule.IsNamed Then
                txtSortCriteria.Text = oCriteriaRule.Name
            Else
                txtSortCriteria.Text = oCriteriaRule.RuleDisplayText
            End If

        End If

        If gbServerScans Then
            goSymbolListManager.UpdateOmniScript(SelectedList, False)
            goSymbolListManager.LoadOmniScript(SelectedList.Script, SelectedList, False)
        End If

        If Not goSymbolListManager.AnalyzeList(SelectedList, True, True, sErrorMsg, -1, True, False, bIsOneShot) Then
            If bDisplayErrors Then
                DisplayCompileErrors(sErrorMsg)
            End If
        End If

        ' A blank rule returns False straight after analysis, with no count refresh, no saved sort
        ' values and no ListRecalculated event; the busy cursor is still reset on this path.
        If oCriteriaRule.IsBlankRule Then
            goMouse.Done()
            Cursor.Current = Cursors.Default
            Return False
        Else

            If Not gbServerScans Then
                goSymbolListManager.UpdateOmniScript(SelectedList, False)
                goSymbolListManager.LoadOmniScript(SelectedList.Script, SelectedList, False)
            End If

            ctlNSTreeview.RefreshSymbolCount(False)

            ' Or-ing keeps the flag set once any user list has changed.
            mbUserListsChanged = mbUserListsChanged Or SelectedList.IsUserList

            SaveScanSortValues(SelectedList)
        End If

        RaiseEvent ListRecalculated(SelectedList.ListID)
        Cursor.Current = Cursors.Default
        goMouse.Done()

        Return bIsOneShot

    End Function

    ''' <summary>
    ''' Creates the editor only once and places it inside grpSortValue, using the label as its size
    ''' guide.
    ''' </summary>
    Private Sub AddEditorControl()
        If txtSortCriteria Is Nothing Then
            txtSortCriteria = New Editor.TextEditorControl(True, modAppUtils.AppPath, msLanguageDll, True, True)
            grpSortValue.Controls.Add(txtSortCriteria)
            InitializeEditorControl(txtSortCriteria, lblEditorSize)
            txtSortCriteria.Show()
        End If
    End Sub

    ''' <summary>
    ''' Bounds come from the label before the scroll margin is set, so the margin is half the
    ''' guide's size. For a width of 401, CInt rounds 200.5 to 200. ShowVRuler is set twice; the
    ''' later True is the one that holds.
    ''' </summary>
    Public Sub InitializeEditorControl(ByRef txtIDEControl As Editor.TextEditorControl, ByRef lblSizeGuide As Label)
        With txtIDEControl
            .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            .AllowDrop = True
            .BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            .IsIconBarVisible = False
            ResizeEditorControl(txtIDEControl, lblSizeGuide)
            .ShowVRuler = False
            .TabStop = False
            .TextEditorProperties.VerticalRulerRow = 599
            .ShowHRuler = False
            .ShowVRuler = True
            .Intellisense()
            .ShowLineNumbers = False
            .AutoScrollMargin = New Size(0, 0)
            .SetAutoScrollMargin(CInt(.Width / 2), CInt(.Height / 2))
        End With
    End Sub

    ''' <summary>
    ''' The label acts as a layout placeholder, and the editor copies its location and size. The
    ''' null check covers a label resize that fires before the editor exists.
    ''' </summary>
    Public Sub ResizeEditorControl(ByRef txtIDEControl As Editor.TextEditorControl, ByRef lblSizeGuide As Label)
        If txtIDEControl IsNot Nothing Then
            txtIDEControl.Location = lblSizeGuide.Location
            txtIDEControl.Size = lblSizeGuide.Size
        End If
    End Sub

    Private Sub lblEditorSize_Resize(sender As Object, e As EventArgs)
        ResizeEditorControl(txtSortCriteria, lblEditorSize)
    End Sub

    ''' <summary>
    ''' Index 0 means ascending and any other index means descending. Only the script is updated;
    ''' the list is not analyzed again here.
    ''' </summary>
    Private Sub cmbSortOrder_SelectedIndexChanged(sender As Object, e As EventArgs)
        If Not mbProgrammatic AndAlso SelectedList IsNot Nothing Then
            SelectedList.SortOrder = TIIf(cmbSortOrder.SelectedIndex = 0, "ASC", "DESC")
            goSymbolListManager.UpdateOmniScript(SelectedList, False)
        End If

    End Sub

    Private Sub numTopMembers_ValueChanged(sender As Object, e As EventArgs)

        If Not mbProgrammatic AndAlso SelectedList IsNot Nothing Then
            ' Changes made from code are ignored while mbProgrammatic is set. A user change
            ' updates the script without reanalysis.
            SelectedList.TopSymbolsCount = numTopMembers.Value
            goSymbolListManager.UpdateOmniScript(SelectedList, False)
        End If

    End Sub

    Private Sub cmdApplySort_Click(sender As Object, e As EventArgs) Handles cmdApplySort.Click
        ApplySort(True)
    End Sub

    ''' <summary>
    ''' Does nothing for static lists or results lists. A fundamental field is reduced to its
    ''' abbreviation so it can be compared with the stored rule text. Unless bForce is set, changes
    ''' that differ only by case, such as "Close" against "close", do not trigger a rebuild.
    ''' </summary>
    Private Sub ApplySort(ByVal bForce As Boolean)
        Dim oList As CSymbolList
        Dim sSort As String, sOrder As String
        Dim iTop As Integer
        Dim sField As String = Nothing
        Dim sFieldDisplay As String = Nothing

        oList = SelectedList
        If oList IsNot Nothing AndAlso Not oList.IsStatic AndAlso oList.ListType <> enuListType.lstResultsList Then

            If IsFundamentalField(txtSortCriteria.Text, sField, sFieldDisplay) Then
                sSort = sField
            Else
                sSort = txtSortCriteria.Text
            End If
            sOrder = TIIf(cmbSortOrder.SelectedIndex = 0, "ASC", "DESC")
            iTop = numTopMembers.Value
            If bForce OrElse oList.SortCriteria Is Nothing OrElse String.Compare(oList.SortCriteria.RuleText, sSort, True) <> 0 OrElse String.Compare(oList.SortOrder, sOrder, True) <> 0 OrElse oList.TopSymbolsCount <> iTop Then
                If IsFundamentalField(txtSortCriteria.Text, sField, sFieldDisplay) Then
                    AddFundamentalSortCriteria(sField, sFieldDisplay)
                Else
                    ' A typed formula is stored with empty display text.
                    oList.SortCriteria = New CCriteriaRule(txtSortCriteria.Text, "", enuCriteriaRuleType.enuTechnicalFormula)
                End If

                oList.SortOrder = sOrder
                oList.TopSymbolsCount = iTop
                goSymbolListManager.UpdateOmniScript(oList, False)
                ' The same True result as in the builder handlers triggers the failure message.
                If SortCriteriaRuleUpdated(oList.SortCriteria, True) Then
                    NSMsgBox("The sort criteria failed to compile.", MsgBoxStyle.Exclamation, "OmniScan Formula Builder")
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs only when the selected list has a sort criterion. It copies each symbol's value for
    ''' this list from ScanSortValues into Symbols.ScanSortValue through a DAO join, and
    ''' dbFailOnError makes a failed update raise an error instead of silently applying part of it.
    ''' </summary>
    Private Sub SaveScanSortValues(oList As CSymbolList)
        Dim sSQL As String

        If SelectedList.HasSortCriteria Then
            sSQL = "UPDATE Symbols " & _
                    "INNER JOIN ScanSortValues ON Symbols.Symbol = ScanSortValues.Symbol " & _
                    "SET Symbols.ScanSortValue=ScanSortValues.Value WHERE ScanSortValues.ListId=" & oList.ListID
            goSymbolListManager.DAOSystemLists.Execute(sSQL, daov2.RecordsetOptionEnum.dbFailOnError)
        End If

    End Sub

    Public Delegate Sub BeforeAddListEventHandler()
    Public Delegate Sub BeforeDeleteListEventHandler()
    Public Delegate Sub CopySymbolsToListEventHandler(ByVal sSourceListID As String, ByVal sDestListID As String)
End Class
