' Shows named formulas from a CNamedFormulaMgr in two list views, split by each formula's
' IsTechnical flag, and lets the user add, edit, duplicate, rename, delete or insert them.
' Initialize must run first: it picks a fresh or shared manager, loads the collection that matches
' the script type, and restores the window position and tab from an INI file that the Closing
' handler writes back. Technical rules are edited in a modal frmFormulaBuilder whose Save and
' SaveAs events return here. SaveAs parks a pending formula in moNamedFormulaSaveCandidate and
' opens a frmSaveAs dialog, whose save event adds or replaces the rule and compiles it.
' Fundamental add and edit are passed to the host as events, and button states and the description
' label are rebuilt from the selection in whichever list view the current tab shows.
Imports CallaRo
Imports PelviLix
Imports NSEditor

Public Class frmCriteriaLibrary
    Inherits CallaRo.frmBase

    Private Const INI_SECTION As String = "CriteriaLibrary"
    Private Const INI_SELECTEDTAB As String = "SelectedTab"
    ''' <summary>
    ''' Tab indices compared with tabMain.SelectedIndex. They assume the technical page comes first,
    ''' with the fundamental page appended after it by IncludeFundamentalTab.
    ''' </summary>
    Private Const TECHNICAL_TAB As Integer = 0
    Private Const FUNDAMENTAL_TAB As Integer = 1

    ''' <summary>
    ''' Owns the rule collections and does every add, edit, rename, delete, clone and compile.
    ''' Initialize sets it to a new instance or to the one returned by GetInstance.
    ''' </summary>
    Private moNamedFormulaMgr As CNamedFormulaMgr
    Private mbIncludeFundamentalTab As Boolean
    ''' <summary>
    ''' True while AddFromNamedFormulasColl fills the lists, so the SelectedIndexChanged handlers
    ''' skip the button and description refresh for each row added.
    ''' </summary>
    Private mbLoadingRules As Boolean
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below receive the dialog's SaveButtonClick.
    ''' </summary>
    Private WithEvents mfrmSaveToLibraryDlg As frmSaveAs
    ''' <summary>
    ''' Reused by EditTechnicalRule if it already exists, and replaced by AddTechnicalRule. Both
    ''' save handlers close it when they finish.
    ''' </summary>
    Private WithEvents mfrmTechFormulaEditor As frmFormulaBuilder
    Private mcolFundamentalRules As SortedList = New SortedList
    Private mbLongCondition As Boolean
    ''' <summary>
    ''' Built with an empty name by the SaveAs handlers and completed in
    ''' mfrmSaveToLibraryDlg_SaveButtonClick, which gives it the chosen name and stores it as the
    ''' Tag of the new row.
    ''' </summary>
    Private moNamedFormulaSaveCandidate As CNamedFormula
    ''' <summary>
    ''' Set in Initialize. It picks which manager collection is loaded, is passed to the manager's
    ''' edit, add, rename and clone calls, and sets the captions in HideInsertName.
    ''' </summary>
    Private mnVBAScriptType As enumVBAScriptType

    ''' <summary>
    ''' Raised by OnInsertRule after the form has been closed. bText tells the handler whether the
    ''' text button or the insert-rule button was used.
    ''' </summary>
    Event InsertButtonClick(sender As Object, e As NamedFormulaEventArgs, bText As Boolean)
    Event CancelButtonClick(sender As Object, e As EventArgs)
    Event EditFundamentalClick(sRulename As String)
    Event AddFundamentalClick(sender As Object, e As EventArgs)
    Event DeleteFundamentalRule(sRulename As String)
    Event RuleEdited(sender As Object, e As NamedFormulaEventArgs)
    Event RuleRenamed(sender As Object, e As NamedFormulaEventArgs)
    Event RuleDeleted(sender As Object, e As NamedFormulaEventArgs)
    Event RuleAdded(sender As Object, e As NamedFormulaEventArgs)

    ''' <summary>
    ''' Maps the selected tab to its list view and returns Nothing for any other index, such as -1.
    ''' Callers use the result directly, so they need a selected tab.
    ''' </summary>
    Private ReadOnly Property ActiveListView As ListView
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
    ''' The setter only adds or removes tabFundamental when its presence differs from the value, so
    ''' repeated calls with the same value change nothing. TabPages.Add appends the page at the end.
    ''' </summary>
    Public Property IncludeFundamentalTab As Boolean
        Get
            Return mbIncludeFundamentalTab
        End Get
        Set(value As Boolean)
            mbIncludeFundamentalTab = value
            If mbIncludeFundamentalTab Then
                If Not tabMain.TabPages.Contains(tabFundamental) Then
                    tabMain.TabPages.Add(tabFundamental)
                End If
            Else
                If tabMain.TabPages.Contains(tabFundamental) Then
                    tabMain.TabPages.Remove(tabFundamental)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns the Tag of the selected row only when exactly one row is selected. With none or
    ''' several it returns Nothing, so multi-selection callers must not depend on it.
    ''' </summary>
    Private ReadOnly Property SelectedRule As CNamedFormula
        Get
            If ActiveListView.SelectedIndices.Count = 1 Then
                Return ActiveListView.SelectedItems(0).Tag
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public Property LongCondition() As Boolean
        Get
            Return mbLongCondition
        End Get
        Set(ByVal value As Boolean)
            mbLongCondition = value
        End Set
    End Property

    ''' <summary>
    ''' Hides the insert-rule button and moves Cancel into its place. cmdInsertText gets a caption
    ''' for the script type. For market-state scripts both buttons shift 25 pixels left and the text
    ''' button widens to 100. Once the insert-rule button is hidden, OnInsertRule takes its text
    ''' path.
    ''' </summary>
    Public Sub HideInsertName()
        cmdInsertRule.Visible = False
        cmdCancel.Left = cmdInsertRule.Left

        Select Case mnVBAScriptType
            Case enumVBAScriptType.knMarketStateScript
                cmdInsertText.Text = "Add MarketState"
                cmdCancel.Left -= 25
                cmdInsertText.Left -= 25
                cmdInsertText.Width = 100
            Case enumVBAScriptType.knTradeFilteringScript
                cmdInsertText.Text = "Add Filter"
            Case enumVBAScriptType.knTradeRankingScript
                cmdInsertText.Text = "Add Ranker"
        End Select
    End Sub

    ''' <summary>
    ''' Grows the caller's array by one slot per selected row with ReDim Preserve, in SelectedItems
    ''' order. With three rows selected it ends with indices 0 to 2. With no selection the array is
    ''' left as the caller passed it.
    ''' </summary>
    Public Sub GetValues(ByRef aoNamedFormulas() As CNamedFormula)

        For nIndex As Integer = 0 To ActiveListView.SelectedIndices.Count - 1
            ReDim Preserve aoNamedFormulas(nIndex)
            aoNamedFormulas(nIndex) = ActiveListView.SelectedItems(nIndex).Tag
        Next

    End Sub

    ''' <summary>
    ''' The fundamental tab is set before the saved tab index is restored, so the range check below
    ''' sees the real page count.
    ''' </summary>
    Public Sub Initialize(bReset As Boolean, nVBAScriptType As enumVBAScriptType, bIncludeFundamentalTab As Boolean)
        Dim oIni As CIni = New CIni(UserAppPath() & "\\OT.otd", "INI")
        IncludeFundamentalTab = bIncludeFundamentalTab

        mnVBAScriptType = nVBAScriptType

        ' A reset gives this form its own new manager; otherwise it uses the instance from
        ' GetInstance. Either way Initialize(nVBAScriptType) runs before any collection is read.
        If bReset Then
            moNamedFormulaMgr = New CNamedFormulaMgr
        Else
            moNamedFormulaMgr = CNamedFormulaMgr.GetInstance()
        End If
        moNamedFormulaMgr.Initialize(nVBAScriptType)

        ' Only these four script types load rules; any other value leaves both lists empty.
        Select Case mnVBAScriptType
            Case CallaRo.enumVBAScriptType.knScript
                AddFromNamedFormulasColl(moNamedFormulaMgr.NamedFormulaCollection)
            Case CallaRo.enumVBAScriptType.knMarketStateScript
                AddFromNamedFormulasColl(moNamedFormulaMgr.NamedFormulaMarketStateCollection)
            Case CallaRo.enumVBAScriptType.knTradeFilteringScript
                AddFromNamedFormulasColl(moNamedFormulaMgr.NamedFormulaTradeFilteringCollection)
            Case CallaRo.enumVBAScriptType.knTradeRankingScript
                AddFromNamedFormulasColl(moNamedFormulaMgr.NamedFormulaTradeRankingCollection)
        End Select

        ' Handle form placement and dimensioning manually. Docking causes
        ' Form Designer to fail.
        oIni.RestoreFormPosition(Me, Me.Name, Me.Location, Me.Size)
        ' Defaults to 0 when nothing is stored. The index is applied only when the fundamental tab
        ' is included and the index is in range: with two pages a stored 1 is used, and a stored 5
        ' is ignored.
        Dim nSelectedTab As Integer = oIni.LoadData(INI_SECTION, INI_SELECTEDTAB, 0)
        If IncludeFundamentalTab Then
            If nSelectedTab < tabMain.TabPages.Count Then
                tabMain.SelectedIndex = nSelectedTab
            End If
        End If
        ' mbLoadingRules is False again here, so selecting the first row raises
        ' SelectedIndexChanged, which sets the buttons and the description.
        If Me.ActiveListView.Items.Count > 0 Then Me.ActiveListView.Items(0).Selected = True
        Me.ActiveListView.Focus()

        ' The Closing handler opens its own CIni to save state, so this one is disposed here.
        oIni.Dispose()

    End Sub

    ''' <summary>
    ''' Walks the SortedList by index, so rows appear in key order. Each formula goes to the
    ''' technical or fundamental list by IsTechnical and gets three subitems in column order:
    ''' display text, symbol and description. The Tag holds the formula object that SelectedRule,
    ''' GetValues and the delete code read back. Rows are appended, so callers that reload clear
    ''' both lists first.
    ''' </summary>
    Private Sub AddFromNamedFormulasColl(colNamedFormulas As SortedList)

        Dim oListItem As ListViewItem
        Dim oNamedFormula As CNamedFormula
        Dim nIndex As Integer

        mbLoadingRules = True

        For nIndex = 0 To colNamedFormulas.Count - 1
            oNamedFormula = DirectCast(colNamedFormulas.GetByIndex(nIndex), CNamedFormula)
            If oNamedFormula.IsTechnical Then
                oListItem = lvTechnical.Items.Add(oNamedFormula.FormulaName)
            Else
                oListItem = lvFundamental.Items.Add(oNamedFormula.FormulaName)
            End If
            oListItem.SubItems.Add(oNamedFormula.FormulaDisplayText)
            oListItem.SubItems.Add(oNamedFormula.Symbol)
            oListItem.SubItems.Add(oNamedFormula.Description)
            oListItem.Tag = oNamedFormula
        Next
        mbLoadingRules = False

    End Sub

    ''' <summary>
    ''' Called before a new or renamed row is selected, so that row becomes the only selection and
    ''' SelectedRule returns it.
    ''' </summary>
    Private Sub UnselectAllActiveListViewItems()
        Dim oListItem As ListViewItem

        For Each oListItem In ActiveListView.Items
            oListItem.Selected = False
        Next
    End Sub

    ''' <summary>
    ''' With nothing selected every action button is off. With one row, Edit and Rename need
    ''' IsEditable, Duplicate needs IsClonable, and both insert buttons are on. With several rows
    ''' only Delete can be on. Delete is enabled if at least one selected rule is deletable: for two
    ''' rows, one protected and one deletable, Delete is on.
    ''' </summary>
    Private Sub SetButtonProperties()
        Dim bSingleRuleSelected As Boolean = ActiveListView.SelectedIndices.Count = 1
        Dim bMultipleRulesSelected As Boolean = ActiveListView.SelectedIndices.Count > 1
        Dim nIndex As Integer
        Dim bCanBeDeleted As Boolean = False

        If ActiveListView.SelectedIndices.Count = 0 Then
            cmdEdit.Enabled = False
            cmdClone.Enabled = False 'isn't editable
            cmdRename.Enabled = False
            cmdInsertRule.Enabled = False
            cmdInsertText.Enabled = False

            cmdDelete.Enabled = False
        Else
            ' AndAlso stops before SelectedRule is read when several rows are selected, since
            ' SelectedRule is Nothing then.
            cmdEdit.Enabled = bSingleRuleSelected AndAlso SelectedRule.IsEditable
            cmdClone.Enabled = bSingleRuleSelected AndAlso SelectedRule.IsClonable
            cmdRename.Enabled = bSingleRuleSelected AndAlso SelectedRule.IsEditable
            cmdInsertRule.Enabled = bSingleRuleSelected
            cmdInsertText.Enabled = bSingleRuleSelected

            ' Always True in this branch. The loop stops at the first deletable rule.
            If bSingleRuleSelected Or bMultipleRulesSelected Then
                For nIndex = 0 To (ActiveListView.SelectedIndices.Count - 1)
                    If CType(ActiveListView.SelectedItems(nIndex).Tag, CNamedFormula).IsDeletable Then
                        bCanBeDeleted = True
                        Exit For
                    End If
                Next
            End If
            cmdDelete.Enabled = bCanBeDeleted
        End If
    End Sub

    ''' <summary>
    ''' Clears the label unless exactly one rule is selected, and shows a placeholder when that
    ''' rule's description is empty.
    ''' </summary>
    Private Sub SetDescription()
        Dim oNamedFormula As CNamedFormula
        oNamedFormula = SelectedRule
        If Not oNamedFormula Is Nothing Then
            If oNamedFormula.Description.Length > 0 Then
                lblDesc.Text = TL(SelectedRule.Description)
            Else
                lblDesc.Text = TL("No description available...")
            End If
        Else
            lblDesc.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' When the text button is used and the insert-rule button is hidden, the form closes with
    ''' DialogResult OK and raises the event with whatever SelectedRule returns, Nothing included.
    ''' Otherwise it acts only on a single selection. Either way the event is raised after Close.
    ''' </summary>
    Private Sub OnInsertRule(bText As Boolean)
        Dim oNamedFormula As CNamedFormula

        oNamedFormula = SelectedRule
        If bText And Not cmdInsertRule.Visible Then
            Me.DialogResult = DialogResult.OK
            Me.Close()
            RaiseEvent InsertButtonClick(Me, New NamedFormulaEventArgs(oNamedFormula), bText)
        Else
            If Not oNamedFormula Is Nothing Then
                Me.Hide()
                Me.Close()
                RaiseEvent InsertButtonClick(Me, New NamedFormulaEventArgs(oNamedFormula), bText)
            End If
        End If

    End Sub

    ''' <summary>
    ''' A new builder opens each time, with empty text and the Save As layout, so its
    ''' SaveAsButtonClick sends the formula to the save-to-library dialog. ShowDialog blocks until a
    ''' save handler closes the builder.
    ''' </summary>
    Public Sub AddTechnicalRule()

        mfrmTechFormulaEditor = New frmFormulaBuilder
        mfrmTechFormulaEditor.Initialize("Formula Builder", "", False)
        mfrmTechFormulaEditor.Description = ""
        mfrmTechFormulaEditor.ChangeToSaveUI("Save As...", "Select to save changes.")
        mfrmTechFormulaEditor.ShowSymbolButton = True
        mfrmTechFormulaEditor.ShowDialog()

    End Sub

    ''' <summary>
    ''' Needs exactly one selected rule, because every SelectedRule access below dereferences it.
    ''' OnEditCriteriaRule checks this first. The Save layout routes the builder's save to
    ''' mfrmTechFormulaEditor_SaveButtonClick.
    ''' </summary>
    Public Sub EditTechnicalRule()

        If mfrmTechFormulaEditor Is Nothing Then
            mfrmTechFormulaEditor = New frmFormulaBuilder
        End If
        mfrmTechFormulaEditor.Initialize("Formula Builder - " & SelectedRule.FormulaName, SelectedRule.FormulaText, False)
        mfrmTechFormulaEditor.Description = SelectedRule.Description
        mfrmTechFormulaEditor.Text = "Formula Builder - " & SelectedRule.FormulaName
        mfrmTechFormulaEditor.ChangeToSaveUI("Save", "Select to save changes.")
        mfrmTechFormulaEditor.ShowSymbolButton = True
        mfrmTechFormulaEditor.Symbol = SelectedRule.Symbol.Trim
        mfrmTechFormulaEditor.ShowDialog()

    End Sub

    Private Sub lvTechnical_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvTechnical.DoubleClick

        OnEditCriteriaRule()
    End Sub

    Private Sub lvTechnical_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvTechnical.SelectedIndexChanged

        If mbLoadingRules Then Exit Sub
        SetButtonProperties()
        SetDescription()
    End Sub

    ''' <summary>
    ''' The builder is modal, so the list selection cannot change while it is open, and SelectedRule
    ''' still points to the rule being edited. The formula object and its row are updated only after
    ''' the manager accepts the edit. The rule is then compiled.
    ''' </summary>
    Private Sub mfrmTechFormulaEditor_SaveButtonClick(ByVal sender As System.Object, ByVal e As FormulaBuilderEventArgs) Handles mfrmTechFormulaEditor.SaveButtonClick

        Dim oNamedFormula As CNamedFormula

        oNamedFormula = SelectedRule
        Dim bModified As Boolean = False
        goMouse.Busy()
        mfrmTechFormulaEditor.SkipMessageOnClose = True
        Dim sCompileErrors As String
        Dim sCompileErrorDesc As String

        If moNamedFormulaMgr.EditNamedFormula(oNamedFormula, e.FormulaText, e.Symbol, e.Description, mnVBAScriptType) Then
            oNamedFormula.FormulaText = e.FormulaText
            oNamedFormula.Symbol = e.Symbol
            oNamedFormula.Description = e.Description
            ' Subitems 1 to 3 are the text, symbol and description columns added by
            ' AddFromNamedFormulasColl.
            Me.ActiveListView.SelectedItems(0).SubItems(1).Text = oNamedFormula.FormulaDisplayText
            Me.ActiveListView.SelectedItems(0).SubItems(2).Text = oNamedFormula.Symbol
            Me.ActiveListView.SelectedItems(0).SubItems(3).Text = oNamedFormula.Description
            Me.ActiveListView.SelectedItems(0).Tag = oNamedFormula
            lblDesc.Text = oNamedFormula.Description
            If Not moNamedFormulaMgr.CompileNamedFormula(oNamedFormula.FormulaName, sCompileErrors, sCompileErrorDesc) Then
                ' The busy cursor is ended before any message box is shown.
                goMouse.Done()
                ' IIf evaluates both branches. Errors outside this formula get a heading and two
                ' trailing line breaks; with none the text becomes an empty string.
                sCompileErrorDesc = IIf(sCompileErrorDesc.Length > 0, "The following compile errors occured outside of the current" & vbCrLf & "formula, but will need to be fixed to successfully compile:" & vbCrLf & vbCrLf & sCompileErrorDesc & vbCrLf & vbCrLf, "")
                If (sCompileErrors.Length > 0) Then
                    Dim oResult As DialogResult
                    oResult = MessageBox.Show("The Criteria Rule had the following compile errors:" & vbCrLf & vbCrLf & sCompileErrors & vbCrLf & vbCrLf & sCompileErrorDesc & "Do you want to continue editing the current formula?", "Compile Error", MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
                    ' Yes leaves the builder open so the user can keep editing, and it is not
                    ' closed below.
                    If oResult = Windows.Forms.DialogResult.Yes Then Exit Sub
                Else
                    ' Only errors outside this formula were reported, so they are shown for
                    ' information and the save still completes.
                    MessageBox.Show(sCompileErrorDesc, "Compile Errors", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
        End If
        mfrmTechFormulaEditor.Close()
        goMouse.Done()
    End Sub

    ''' <summary>
    ''' Builds the pending formula with an empty name, always marked technical, and then opens the
    ''' name dialog. The dialog gets the manager's name pattern, a default name derived from
    ''' "NewCriteria", and all existing names. The save finishes in
    ''' mfrmSaveToLibraryDlg_SaveButtonClick.
    ''' </summary>
    Private Sub mfrmTechFormulaEditor_SaveAsButtonClick(ByVal sender As System.Object, ByVal e As FormulaBuilderEventArgs) Handles mfrmTechFormulaEditor.SaveAsButtonClick

        moNamedFormulaSaveCandidate = New CNamedFormula("", "", e.FormulaText, e.Description, e.Symbol)
        moNamedFormulaSaveCandidate.IsTechnical = True
        mfrmTechFormulaEditor.SkipMessageOnClose = True

        mfrmSaveToLibraryDlg = New frmSaveAs
        mfrmSaveToLibraryDlg.AddValidationSettings(moNamedFormulaMgr.ValidationPattern, "The new name must consist of one letter followed by alphanumeric characters or underscores.")
        Dim sDefaultName As String = moNamedFormulaMgr.GetDefaultName("NewCriteria")
        mfrmSaveToLibraryDlg.Initialize(sDefaultName, moNamedFormulaMgr.GetAllNames)
        mfrmSaveToLibraryDlg.ShowDialog()
    End Sub

    ''' <summary>
    ''' The host creates fundamental rules and can then call UpdateFundamentalFormulas to refresh
    ''' the lists.
    ''' </summary>
    Public Sub AddFundamentalRule()
        RaiseEvent AddFundamentalClick(Me, New EventArgs)

    End Sub

    ''' <summary>
    ''' Reads SelectedRule without a check, so a single selection must exist, as OnEditCriteriaRule
    ''' ensures.
    ''' </summary>
    Public Sub EditFundamentalRule()
        RaiseEvent EditFundamentalClick(SelectedRule.FormulaName)

    End Sub

    ''' <summary>
    ''' Reloads both lists from the manager, because AddFromNamedFormulasColl appends to both. It
    ''' then selects each fundamental row whose text matches sSelectedRule, using String.Compare
    ''' with no case option, so case matters. The selection raises SelectedIndexChanged, which
    ''' refreshes the buttons.
    ''' </summary>
    Public Sub UpdateFundamentalFormulas(ByVal sSelectedRule As String)

        Dim oListItem As ListViewItem

        lvFundamental.BeginUpdate()

        lvFundamental.Items.Clear()
        lvTechnical.Items.Clear()

        Select Case mnVBAScriptType
            Case CallaRo.enumVBAScriptType.knScript
                AddFromNamedFormulasColl(moNamedFormulaMgr.NamedFormulaCollection)
            Case CallaRo.enumVBAScriptType.knMarketStateScript
                AddFromNamedFormulasColl(moNamedFormulaMgr.NamedFormulaMarketStateCollection)
            Case CallaRo.enumVBAScriptType.knTradeFilteringScript
                AddFromNamedFormulasColl(moNamedFormulaMgr.NamedFormulaTradeFilteringCollection)
            Case CallaRo.enumVBAScriptType.knTradeRankingScript
                AddFromNamedFormulasColl(moNamedFormulaMgr.NamedFormulaTradeRankingCollection)
        End Select

        For Each oListItem In lvFundamental.Items
            If String.Compare(oListItem.Text, sSelectedRule) = 0 Then
                oListItem.Selected = True
                oListItem.EnsureVisible()
            End If
        Next

        lvFundamental.EndUpdate()

    End Sub

    Private Sub lvFundamental_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvFundamental.DoubleClick

        OnEditCriteriaRule()
    End Sub

    Private Sub lvFundamental_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvFundamental.SelectedIndexChanged

        If mbLoadingRules Then Exit Sub
        SetButtonProperties()
        SetDescription()
    End Sub

    ''' <summary>
    ''' Same flow as the builder's SaveAs handler but takes plain strings. It writes to
    ''' mfrmTechFormulaEditor, so that builder must already exist.
    ''' </summary>
    Private Sub FundamentalSaveAsButtonClick(ByVal sFormulaText As String, ByVal sDescription As String, ByVal sSymbol As String)


        moNamedFormulaSaveCandidate = New CNamedFormula("", "", sFormulaText, sDescription, sSymbol)
        moNamedFormulaSaveCandidate.IsTechnical = True
        mfrmTechFormulaEditor.SkipMessageOnClose = True

        mfrmSaveToLibraryDlg = New frmSaveAs
        mfrmSaveToLibraryDlg.AddValidationSettings(moNamedFormulaMgr.ValidationPattern, "The new name must consist of one letter followed by alphanumeric characters or underscores.")
        Dim sDefaultName As String = moNamedFormulaMgr.GetDefaultName("NewCriteria")
        mfrmSaveToLibraryDlg.Initialize(sDefaultName, moNamedFormulaMgr.GetAllNames)
        mfrmSaveToLibraryDlg.ShowDialog()

    End Sub

    ''' <summary>
    ''' Pairs with the restore in Initialize: it saves the window position and the current tab index
    ''' for the next Initialize.
    ''' </summary>
    Private Sub frmCriteriaRuleLibrary_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Dim oIni As New CIni(UserAppPath() & "\\OT.otd", "INI")

        ' Handle form placement and dimensioning manually. Docking causes
        ' Form Designer to fail.
        oIni.SaveFormPosition(Me, Me.Name)
        oIni.SaveData(INI_SECTION, INI_SELECTEDTAB, tabMain.SelectedIndex)
        oIni.Dispose()
    End Sub

#Region "Button Behavior"

    Private Sub cmdInsertRule_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdInsertRule.Click
        OnInsertRule(False)
    End Sub

    Private Sub cmdInsertText_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdInsertText.Click
        OnInsertRule(True)
    End Sub

    ''' <summary>
    ''' Setting DialogResult on a form shown modally closes it, which triggers the Closing handler
    ''' that saves state.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' SelectedRule is Nothing when no row or several rows are selected. In the second case the
    ''' first row is added to the existing selection. The buttons and description are refreshed
    ''' directly, since changing tabs may not change any selection.
    ''' </summary>
    Private Sub tabMain_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tabMain.SelectedIndexChanged
        If Me.SelectedRule Is Nothing Then
            If Me.ActiveListView.Items.Count > 0 Then Me.ActiveListView.Items(0).Selected = True
        End If
        Me.ActiveListView.Focus()
        SetButtonProperties()
        SetDescription()
    End Sub

    ''' <summary>
    ''' When bOverriding is set and the name exists, an editable rule is replaced after confirmation
    ''' and a protected one is refused. Otherwise reserved names are refused and the rule is added.
    ''' Technical saves are then compiled, and both dialogs close unless the user chooses to keep
    ''' editing.
    ''' </summary>
    Private Sub mfrmSaveToLibraryDlg_SaveButtonClick(ByVal sSelectedName As String, ByVal bOverriding As Boolean) Handles mfrmSaveToLibraryDlg.SaveButtonClick

        Dim oListItem As ListViewItem
        Dim oNamedFormula As CNamedFormula
        Dim oNamedFormulaSave As CNamedFormula = moNamedFormulaSaveCandidate
        Dim sCompileErrors As String
        Dim sCompileErrorDesc As String
        Dim sKeyword As String
        Dim oResult As DialogResult
        Dim bExistingRuleIsTechnical As Boolean

        ' bOverriding comes from the dialog; the lookup confirms the name is really in the
        ' manager.
        If bOverriding AndAlso moNamedFormulaMgr.GetNamedFormula(sSelectedName) IsNot Nothing Then 'Does the name already exist?
            If moNamedFormulaMgr.GetNamedFormula(sSelectedName).IsEditable Then 'Is the name not a function name?
                oResult = MessageBox.Show(TL(String.Format("The Criteria '{0}' already exists.", sSelectedName)) & vbCrLf &
                               TL("Do you want to replace the existing Criteria?"),
                               TL("Criteria Library"),
                               MessageBoxButtons.YesNo,
                               MessageBoxIcon.Warning)
                ' No keeps the name dialog open so another name can be chosen.
                If oResult = Windows.Forms.DialogResult.No Then
                    mfrmSaveToLibraryDlg.Focus()
                    Exit Sub
                Else
                    ' The next four branches cover each pairing of the pending rule's IsTechnical
                    ' flag with the existing rule's.
                    bExistingRuleIsTechnical = moNamedFormulaMgr.GetNamedFormula(sSelectedName).IsTechnical
                    'Technical rules 
                    If oNamedFormulaSave.IsTechnical AndAlso bExistingRuleIsTechnical Then
                        'Replace the formula body here...
                        moNamedFormulaMgr.EditNamedFormula(sSelectedName, oNamedFormulaSave.FormulaText, oNamedFormulaSave.Symbol, oNamedFormulaSave.Description, mnVBAScriptType)
                        ' Rows match the name case-insensitively and take the typed name's casing.
                        ' The pending formula gets the name before the rows are relabeled from it.
                        UnselectAllActiveListViewItems()
                        moNamedFormulaSaveCandidate.FormulaName = sSelectedName
                        For Each oListItem In Me.ActiveListView.Items
                            If String.Compare(oListItem.Text, sSelectedName, True) = 0 Then
                                oListItem.Text = oNamedFormulaSave.FormulaName
                                oListItem.SubItems(1).Text = oNamedFormulaSave.FormulaDisplayText
                                oListItem.Selected = True
                            End If
                        Next
                    ElseIf Not oNamedFormulaSave.IsTechnical AndAlso Not bExistingRuleIsTechnical Then
                        'Fundamental rules 
                        moNamedFormulaMgr.EditNamedFormula(sSelectedName, oNamedFormulaSave.FormulaText, oNamedFormulaSave.Symbol, oNamedFormulaSave.Description, enumVBAScriptType.knScript)
                        UnselectAllActiveListViewItems()
                        moNamedFormulaSaveCandidate.FormulaName = sSelectedName
                        For Each oListItem In Me.ActiveListView.Items
                            If String.Compare(oListItem.Text, sSelectedName, True) = 0 Then
                                oListItem.Text = oNamedFormulaSave.FormulaName
                                oListItem.SubItems(1).Text = oNamedFormulaSave.FormulaDisplayText
                                oListItem.Selected = True
                                oListItem.EnsureVisible()
                            End If
                        Next
                    ElseIf oNamedFormulaSave.IsTechnical = False AndAlso bExistingRuleIsTechnical Then
                        '1. We need to delete the newly created "Fundamental" rule from the namedFormulaColl and add it to the proper collection
                        '2. We need to move the item from the "technical" listview control to the fundamental list view control.
                        moNamedFormulaMgr.DeleteNamedFormula(sSelectedName)
                        If moNamedFormulaMgr.AddNamedFormula(sSelectedName, oNamedFormulaSave.FormulaText, oNamedFormulaSave.Description, oNamedFormulaSave.Symbol, mnVBAScriptType) Then
                            For Each oListItem In Me.lvTechnical.Items
                                If String.Compare(oListItem.Text, sSelectedName, True) = 0 Then
                                    oNamedFormula = oListItem.Tag
                                    oListItem.Remove()
                                End If
                            Next

                            UnselectAllActiveListViewItems()
                            moNamedFormulaSaveCandidate.FormulaName = sSelectedName
                            ' The fundamental list has only two titled columns, so the new row
                            ' carries only the name and the text.
                            oListItem = lvFundamental.Items.Add(sSelectedName)
                            oListItem.SubItems.Add(oNamedFormulaSave.FormulaDisplayText)
                            oListItem.Tag = moNamedFormulaSaveCandidate
                            oListItem.Selected = True
                            oListItem.EnsureVisible()

                        End If
                    ElseIf oNamedFormulaSave.IsTechnical = True AndAlso bExistingRuleIsTechnical = False Then
                        '1. We need to delete the newly created "technical" rule from the namedFormulaColl and add it to the proper collection
                        '2. We need to move the item from the "fundamental" listview control to the technical list view control.
                        moNamedFormulaMgr.DeleteNamedFormula(sSelectedName)
                        If moNamedFormulaMgr.AddNamedFormula(sSelectedName, oNamedFormulaSave.FormulaText, oNamedFormulaSave.Description, oNamedFormulaSave.Symbol, mnVBAScriptType) Then
                        For Each oListItem In Me.lvFundamental.Items
                            If String.Compare(oListItem.Text, sSelectedName, True) = 0 Then
                                oNamedFormula = oListItem.Tag
                                oListItem.Remove()
                            End If
                        Next
                        UnselectAllActiveListViewItems()
                        moNamedFormulaSaveCandidate.FormulaName = sSelectedName
                        oListItem = Me.ActiveListView.Items.Add(sSelectedName)
                        oListItem.SubItems.Add(oNamedFormulaSave.FormulaDisplayText)
                        oListItem.Tag = moNamedFormulaSaveCandidate
                        oListItem.Selected = True
                        oListItem.EnsureVisible()
                        End If
                    End If
                End If
            Else
                ' The existing rule is not editable, so it is protected: the save is refused and
                ' the dialog stays open.
                MessageBox.Show(TL(String.Format("The Criteria Rule '{0}' already exists.", sSelectedName)) & vbCrLf &
                                TL("The existing Criteria Rule is protected and cannot be replaced."),
                                TL("Criteria Library"),
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Warning)
                mfrmSaveToLibraryDlg.Focus()
                Exit Sub
            End If
        Else
            ' IsReservedName returns the conflicting source in sKeyword by reference, and that
            ' value is used in the message.
            If moNamedFormulaMgr.IsReservedName(sSelectedName, sKeyword) Then  'Is the name a reserved keyword?
                MessageBox.Show(TL(String.Format("The name '{0}' conflicts with a function name in '{1}'.", sSelectedName, sKeyword)) & vbCrLf &
                                TL("The function name is protected and cannot be replaced."),
                               TL("Criteria Library"),
                               MessageBoxButtons.OK,
                               MessageBoxIcon.Warning)
                mfrmSaveToLibraryDlg.Focus()
                Exit Sub
            Else
                ' A new rule gets all four columns, and its Tag is the pending formula, now named.
                If moNamedFormulaMgr.AddNamedFormula(sSelectedName, oNamedFormulaSave.FormulaText, oNamedFormulaSave.Description, oNamedFormulaSave.Symbol, mnVBAScriptType) Then
                    UnselectAllActiveListViewItems()
                    moNamedFormulaSaveCandidate.FormulaName = sSelectedName
                    oListItem = Me.ActiveListView.Items.Add(sSelectedName)
                    oListItem.SubItems.Add(oNamedFormulaSave.FormulaDisplayText)
                    oListItem.SubItems.Add(oNamedFormulaSave.Symbol)
                    oListItem.SubItems.Add(oNamedFormulaSave.Description)
                    oListItem.Tag = moNamedFormulaSaveCandidate
                    oListItem.Selected = True
                    oListItem.EnsureVisible()
                End If
            End If
        End If

        ' Only technical rules are compiled. The name comes from the pending formula, which was
        ' assigned in the successful branches above.
        If oNamedFormulaSave.IsTechnical Then
            If Not moNamedFormulaMgr.CompileNamedFormula(oNamedFormulaSave.FormulaName, sCompileErrors, sCompileErrorDesc) Then
                sCompileErrorDesc = IIf(sCompileErrorDesc.Length > 0, "The following compile errors occured outside of the current" & vbCrLf & "formula, but will need to be fixed to successfully compile:" & vbCrLf & vbCrLf & sCompileErrorDesc & vbCrLf & vbCrLf, "")
                If (sCompileErrors.Length > 0) Then
                    oResult = MessageBox.Show("The Criteria Rule had the following compile errors:" & vbCrLf & vbCrLf & sCompileErrors & vbCrLf & vbCrLf & sCompileErrorDesc & "Do you want to continue editing the formula?", "Compile Error", MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
                    ' The rule now exists under its name, so the builder switches to Save mode.
                    ' Its next save goes through mfrmTechFormulaEditor_SaveButtonClick, which
                    ' edits SelectedRule, the row just selected.
                    If oResult = Windows.Forms.DialogResult.Yes Then
                        mfrmSaveToLibraryDlg.Close()
                        mfrmTechFormulaEditor.Text = "Formula Builder - " & oNamedFormulaSave.FormulaName
                        mfrmTechFormulaEditor.ChangeToSaveUI("Save", "Select to save changes.")
                        mfrmTechFormulaEditor.Focus()
                        Exit Sub
                    End If
                Else
                    MessageBox.Show(sCompileErrorDesc, "Compile Errors", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
        End If
        ' Clears only the local reference. The field and the new row's Tag still point to the same
        ' object.
        oNamedFormulaSave = Nothing

        ' Closing the builder ends the ShowDialog call in AddTechnicalRule or EditTechnicalRule.
        mfrmSaveToLibraryDlg.Close()
        mfrmTechFormulaEditor.Close()

    End Sub

    Private Sub OnAddCriteriaRule()
        Select Case tabMain.SelectedIndex
            Case TECHNICAL_TAB
                AddTechnicalRule()
            Case FUNDAMENTAL_TAB
                AddFundamentalRule()
        End Select

    End Sub

    ''' <summary>
    ''' Only a single selection is accepted here. Both paths read SelectedRule, which
    ''' needs exactly one item.
    ''' </summary>
    Private Sub OnEditCriteriaRule()
        If ActiveListView.SelectedItems.Count <> 1 Then Exit Sub

        Select Case tabMain.SelectedIndex
            Case TECHNICAL_TAB
                EditTechnicalRule()
            Case FUNDAMENTAL_TAB
                EditFundamentalRule()
        End Select

    End Sub

    ''' <summary>
    ''' Asks first, with No as the default button. Protected rules are skipped and listed
    ''' afterwards. A row is removed only when the manager's delete returns True.
    ''' </summary>
    Private Sub OnDeleteCriteriaRule()
        Dim nIndex As Integer
        Dim sNotDeletable As String = ""
        Dim oNamedFormula As CNamedFormula

        If Not ActiveListView.SelectedItems.Count > 0 Then Exit Sub

        Dim defaultButton As MessageBoxDefaultButton = MessageBoxDefaultButton.Button2
        Dim oResult As DialogResult

        oResult = MessageBox.Show(TL("Are you sure you want to delete the selected Criteria Rules?"), Me.Text,
                    MessageBoxButtons.YesNo,
                    MessageBoxIcon.Information,
                    defaultButton)

        If oResult = Windows.Forms.DialogResult.Yes Then

            ' Runs backwards because removing a row shrinks SelectedItems. With three selected
            ' rows the indices go 2, 1, 0, so each index stays valid.
            For nIndex = ActiveListView.SelectedItems.Count - 1 To 0 Step -1
                oNamedFormula = ActiveListView.SelectedItems(nIndex).Tag
                If oNamedFormula.IsDeletable Then
                    If moNamedFormulaMgr.DeleteNamedFormula(oNamedFormula.FormulaName) Then ActiveListView.SelectedItems(nIndex).Remove()
                Else
                    sNotDeletable = sNotDeletable & oNamedFormula.FormulaName & vbCrLf
                End If
            Next

            If sNotDeletable.Length > 0 Then
                MessageBox.Show(TL("The following Criteria Rules are protected and are not able to be deleted:" & vbCrLf & vbCrLf & TL(sNotDeletable)), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Label editing is on only for this edit. The AfterLabelEdit handlers turn it off again so
    ''' normal clicks do not start a rename.
    ''' </summary>
    Private Sub OnRenameCriteriaRule()
        If Not ActiveListView.SelectedItems.Count > 0 Then Exit Sub

        ActiveListView.LabelEdit = True
        ActiveListView.SelectedItems(0).BeginEdit()
    End Sub

    ''' <summary>
    ''' The manager makes the copy and its name. The copy is added to the active list with all four
    ''' columns, made the only selection, and at once put into rename mode, so the rename applies to
    ''' the copy.
    ''' </summary>
    Private Sub OnCloneCriteriaRule()
        Dim oNamedFormula As CNamedFormula
        Dim oNamedFormulaClonned As CNamedFormula
        Dim oListItem As ListViewItem

        oNamedFormula = SelectedRule
        If Not oNamedFormula Is Nothing Then
            oNamedFormulaClonned = moNamedFormulaMgr.CloneNamedFormula(oNamedFormula, mnVBAScriptType)
            If Not oNamedFormulaClonned Is Nothing Then
                oListItem = ActiveListView.Items.Add(oNamedFormulaClonned.FormulaName)
                oListItem.SubItems.Add(oNamedFormulaClonned.FormulaDisplayText)
                oListItem.SubItems.Add(oNamedFormulaClonned.Symbol)
                oListItem.SubItems.Add(oNamedFormulaClonned.Description)
                oListItem.Tag = oNamedFormulaClonned
                UnselectAllActiveListViewItems()
                oListItem.Selected = True
                OnRenameCriteriaRule()
            End If
        End If
    End Sub

    ''' <summary>
    ''' e.Label is Nothing when the user cancels the edit. Setting CancelEdit reverts the row text
    ''' when SaveRenamedRule rejects the name.
    ''' </summary>
    Private Sub lvTechnical_AfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.LabelEditEventArgs) Handles lvTechnical.AfterLabelEdit

        If Not e.Label Is Nothing Then
            e.CancelEdit = Not SaveRenamedRule(e.Label)
        End If
        lvTechnical.LabelEdit = False
    End Sub

    Private Sub lvFundamental_AfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.LabelEditEventArgs) Handles lvFundamental.AfterLabelEdit
        If Not e.Label Is Nothing Then
            e.CancelEdit = Not SaveRenamedRule(e.Label)
        End If
        lvFundamental.LabelEdit = False
    End Sub

    ''' <summary>
    ''' Checks in order: unchanged name, blank name, name already in the manager, keyword in
    ''' CIDE.IsDalrizaKeyword, then the manager's rename. Returns True only after the manager has
    ''' renamed the rule. It also returns False when SelectedRule is Nothing, so the edit is
    ''' cancelled.
    ''' </summary>
    Private Function SaveRenamedRule(sNewName As String) As Boolean
        Dim oNamedFormula As CNamedFormula

        oNamedFormula = SelectedRule
        If Not oNamedFormula Is Nothing Then
            ' An unchanged name returns False so the edit is cancelled with no manager call and no
            ' message.
            If sNewName = oNamedFormula.FormulaName Then
                Return False
            ElseIf sNewName.Trim.Length = 0 Then
                MessageBox.Show(TL("The new name must consist of one or more alphanumeric characters."), TL("Criteria Rule Library"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            ElseIf moNamedFormulaMgr.NameExists(sNewName) Then
                MessageBox.Show(TL(String.Format("The name '{0}' already exists.  The new name must be unique.", sNewName)), TL("Criteria Rule Library"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            ElseIf CIDE.IsDalrizaKeyword(sNewName) Then
                MessageBox.Show(TL(String.Format("The name '{0}' is a reserved keyword in OmniLanguage", sNewName)), TL("Criteria Rule Library"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            ElseIf Not moNamedFormulaMgr.RenameNamedFormula(oNamedFormula.FormulaName, sNewName, mnVBAScriptType) Then
                MessageBox.Show(TL(String.Format("The Rename operation failed for unknown reasons.", sNewName)), TL("Criteria Rule Library"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If
            Return True
        End If
        Return False
    End Function

    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        OnAddCriteriaRule()
    End Sub

    Private Sub cmdEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEdit.Click
        OnEditCriteriaRule()
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        OnDeleteCriteriaRule()
    End Sub

    Private Sub cmdRename_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRename.Click
        OnRenameCriteriaRule()
    End Sub

    Private Sub cmdClone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClone.Click
        OnCloneCriteriaRule()
    End Sub

    ''' <summary>
    ''' Copies the button states at popup time, so the menu follows the same selection rules as
    ''' SetButtonProperties.
    ''' </summary>
    Private Sub mnuRuleContext_Popup(sender As Object, e As EventArgs) Handles mnuRuleContext.Popup
        mnuEditRule.Enabled = cmdEdit.Enabled
        mnuDeleteRule.Enabled = cmdDelete.Enabled
        mnuRenameRule.Enabled = cmdRename.Enabled
        mnuCloneRule.Enabled = cmdClone.Enabled
    End Sub

    Private Sub mnuEditRule_Click(sender As Object, e As EventArgs) Handles mnuEditRule.Click
        OnEditCriteriaRule()
    End Sub

    Private Sub mnuDeleteRule_Click(sender As Object, e As EventArgs) Handles mnuDeleteRule.Click
        OnDeleteCriteriaRule()
    End Sub

    Private Sub mnuRenameRule_Click(sender As Object, e As EventArgs) Handles mnuRenameRule.Click
        OnRenameCriteriaRule()
    End Sub

    Private Sub mnuCloneRule_Click(sender As Object, e As EventArgs) Handles mnuCloneRule.Click
        OnCloneCriteriaRule()
    End Sub


#End Region

    ''' <summary>
    ''' The fundamental list titles only its first two columns, matching the two-column rows it
    ''' receives. In this class cmdInsertText gets its caption only from HideInsertName.
    ''' </summary>
    Protected Overrides Sub TranslateForm()

        Me.Text = TL("Criteria Rule Library")
        grpCriteriaRules.Text = TL("Saved Criteria Rules")
        lblDescriptionTitle.Text = TL("Description:")
        cmdAdd.Text = TL("&New")
        cmdEdit.Text = TL("&Edit")
        cmdDelete.Text = TL("&Delete")
        cmdRename.Text = TL("&Rename")
        cmdClone.Text = TL("Du&plicate")
        cmdInsertRule.Text = TL("&Insert Rule")
        cmdCancel.Text = TL("&Close")

        tabTechnical.Text = TL("Technical Rules")
        tabFundamental.Text = TL("Fundamental Rules")
        lvTechnical.Columns(0).Text = TL("Criteria Name")
        lvTechnical.Columns(1).Text = TL("Criteria Text")
        lvTechnical.Columns(2).Text = TL("Symbol")
        lvTechnical.Columns(3).Text = TL("Description")

        lvFundamental.Columns(0).Text = TL("Criteria Name")
        lvFundamental.Columns(1).Text = TL("Criteria Text")

        ttCriteriaRulelibrary.SetToolTip(cmdAdd, TL("Add a new Criteria to the Library."))
        ttCriteriaRulelibrary.SetToolTip(cmdEdit, TL("Edit the selected Criteria."))
        ttCriteriaRulelibrary.SetToolTip(cmdDelete, TL("Delete the selected Criteria."))
        ttCriteriaRulelibrary.SetToolTip(cmdRename, TL("Rename the selected Criteria."))
        ttCriteriaRulelibrary.SetToolTip(cmdInsertRule, TL("Insert the selected Criteria."))
        ttCriteriaRulelibrary.SetToolTip(cmdCancel, TL("Close the Criteria Library form."))

    End Sub

End Class
