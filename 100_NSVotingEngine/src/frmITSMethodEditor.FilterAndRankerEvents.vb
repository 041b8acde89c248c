' Event handlers for the method editor form that edit the filter and ranker rules of the market
' state picked in tdbMarketState. Each handler turns the selected grid row into a name and
' resolves it with moMethod.GetMarketState. It then goes to either a filter or the sub-rankers of
' the market state's first ranker. After a structural edit, the market state's parameter list is
' rebuilt, then the method's, and Initialize refreshes the grids. The flag
' mbRankerSelectionChanging is shared state: while it is set, the text and sort-option handlers do
' not write back. Formula-builder and criteria-library dialogs are wired with AddHandler before
' they are shown and unwired afterwards.
Imports CallaRo, Editor.Enums
Imports C1.Win.C1TrueDBGrid

Partial Public Class frmITSMethodEditor
    Inherits CallaRo.frmBase

#Region "Class Level Variables"
#End Region

#Region " Controls "
#End Region

#Region " Filter Formula Builder "
    ''' <summary>
    ''' Prepares a formula builder to edit one side of a filter. The LongCondition flag set here is
    ''' how the dialog later reports which side it was opened for.
    ''' </summary>
    Private Sub InitializeFilterFormulaBuilder(ByVal oFrm As CALMEVIA.frmFormulaBuilder, ByVal sFilterName As String, ByVal sFormula As String, ByVal bLong As Boolean)

        ' TL fills the %1 placeholder with the filter name to build the dialog title. For example,
        ' a filter named "Trend" gives the title "Edit Filter : Trend".
        oFrm.Initialize(TL("Edit Filter : %1", sFilterName), UserType.utITSFilter)
        oFrm.ShowSaveToLibraryButton = False
        oFrm.SetApplyButton = False
        oFrm.ShowSymbolButton = False
        ' Both branches load the same formula text, so bLong only decides the LongCondition flag
        ' carried by the dialog.
        If bLong Then
            oFrm.FormulaText = sFormula
            oFrm.LongCondition = True
        Else
            oFrm.FormulaText = sFormula
            oFrm.LongCondition = False
        End If
        ' The handlers are attached per dialog instance, so TerminateFilterFormulaBuilder must
        ' detach these same three before the form is closed.
        AddHandler oFrm.ApplyButtonClick, AddressOf frmFilterFormulaBuilder_ApplyButtonClicked
        AddHandler oFrm.CancelButtonClick, AddressOf frmFilterFormulaBuilder_CancelButtonClicked
        AddHandler oFrm.OKButtonClick, AddressOf frmFilterFormulaBuilder_OKButtonClicked
    End Sub

    ''' <summary>
    ''' Detaches the three button handlers before closing, so the closed builder no longer holds
    ''' delegates into this form.
    ''' </summary>
    Private Sub TerminateFilterFormulaBuilder(ByVal oFrm As CALMEVIA.frmFormulaBuilder)

        RemoveHandler oFrm.ApplyButtonClick, AddressOf frmFilterFormulaBuilder_ApplyButtonClicked
        RemoveHandler oFrm.CancelButtonClick, AddressOf frmFilterFormulaBuilder_CancelButtonClicked
        RemoveHandler oFrm.OKButtonClick, AddressOf frmFilterFormulaBuilder_OKButtonClicked
        oFrm.Close()
    End Sub

#End Region

#Region " Filters "

    ''' <summary>
    ''' The drop-down arrow of the long-side library control lists the named filter formulas as a
    ''' menu. A plain click instead opens the full criteria library.
    ''' </summary>
    Private Sub ctlFilterLibraryLong_DropdownClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlFilterLibraryLong.DropdownClick

        HandleFilterClickDropDown(True)

    End Sub

    Private Sub ctlFilterLibraryShort_DropdownClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlFilterLibraryShort.DropdownClick

        HandleFilterClickDropDown(False)

    End Sub

    ''' <summary>
    ''' Builds mnuNamedFormulas afresh on each drop-down: one item per named filter formula, an
    ''' optional separator, then "Open Criteria Library...". It shows the menu on the chosen
    ''' control, then unhooks every handler and clears the menu, so the next drop-down starts from
    ''' an empty menu.
    ''' </summary>
    Private Sub HandleFilterClickDropDown(ByVal bLong As Boolean)

        Dim oNFmgr As CALMEVIA.CNamedFormulaMgr
        Dim i As Int32
        Dim oMenuItem As MenuItem

        ' The formula manager is obtained with GetInstance and re-initialized for filter scripts
        ' on every drop-down, so the menu lists the formulas held at that moment.
        oNFmgr = CALMEVIA.CNamedFormulaMgr.GetInstance
        oNFmgr.Initialize(enumVBAScriptType.techFilter)

        ' The collection is keyed by formula name. Those keys become the menu captions, which is
        ' why the item click handlers look the formula up by menu text.
        Dim oFrmCollection As SortedList = oNFmgr.TechnicalFormulaCollection(enumVBAScriptType.techFilter)
        If Not oFrmCollection Is Nothing Then
            For i = 0 To oFrmCollection.Count - 1
                oMenuItem = mnuNamedFormulas.MenuItems.Add(CStr(oFrmCollection.GetKey(i)))
                If bLong Then
                    AddHandler oMenuItem.Click, AddressOf ClickFilterLibraryItemLong
                Else
                    AddHandler oMenuItem.Click, AddressOf ClickFilterLibraryItemShort
                End If
            Next
        End If
        ' The separator is only added when at least one formula item exists. With no formulas the
        ' menu holds just the library entry.
        If mnuNamedFormulas.MenuItems.Count > 0 Then mnuNamedFormulas.MenuItems.Add("-")
        oMenuItem = mnuNamedFormulas.MenuItems.Add("Open Criteria Library...")
        If bLong Then
            AddHandler oMenuItem.Click, AddressOf ctlFilterLibraryLong_Click
            ctlFilterLibraryLong.ShowContextMenu()
        Else
            AddHandler oMenuItem.Click, AddressOf ctlFilterLibraryShort_Click
            ctlFilterLibraryShort.ShowContextMenu()
        End If

        ' Stops two short of the end to skip the separator and the library entry, leaving only
        ' formula items. With 3 formulas the menu has 5 items and the loop runs over indexes 0 to
        ' 2. With no formulas there is 1 item, so the loop from 0 to -2 never runs.
        For i = 0 To mnuNamedFormulas.MenuItems.Count - 3
            oMenuItem = mnuNamedFormulas.MenuItems.Item(i)
            If bLong Then
                RemoveHandler oMenuItem.Click, AddressOf ClickFilterLibraryItemLong
            Else
                RemoveHandler oMenuItem.Click, AddressOf ClickFilterLibraryItemShort
            End If
        Next

        ' The last item is always the "Open Criteria Library..." entry added above, whatever the
        ' formula count.
        If bLong Then
            RemoveHandler mnuNamedFormulas.MenuItems.Item(mnuNamedFormulas.MenuItems.Count - 1).Click, AddressOf ctlFilterLibraryLong_Click
        Else
            RemoveHandler mnuNamedFormulas.MenuItems.Item(mnuNamedFormulas.MenuItems.Count - 1).Click, AddressOf ctlFilterLibraryShort_Click
        End If

        ' Clearing the menu after the handlers are detached keeps the item count right for the
        ' next build, which relies on the menu starting empty at the separator check.
        mnuNamedFormulas.MenuItems.Clear()
    End Sub

    ''' <summary>
    ''' Inserts the chosen named formula's full text into the long filter condition. If the manager
    ''' finds no formula under the menu caption, nothing is inserted.
    ''' </summary>
    Private Sub ClickFilterLibraryItemLong(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim oMenuItem As MenuItem
        Dim oNamedFormula As CALMEVIA.CNamedFormula = Nothing

        oMenuItem = CType(sender, MenuItem)
        oNamedFormula = CALMEVIA.CNamedFormulaMgr.GetInstance.GetNamedFormula(oMenuItem.Text)
        If Not oNamedFormula Is Nothing Then
            InsertFilterLibraryRule(oNamedFormula.FormulaText, True)
        End If
    End Sub

    ''' <summary>
    ''' Counterpart of the long-side handler that appends to the short filter condition instead.
    ''' </summary>
    Private Sub ClickFilterLibraryItemShort(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim oMenuItem As MenuItem
        Dim oNamedFormula As CALMEVIA.CNamedFormula = Nothing

        oMenuItem = CType(sender, MenuItem)
        oNamedFormula = CALMEVIA.CNamedFormulaMgr.GetInstance.GetNamedFormula(oMenuItem.Text)
        If Not oNamedFormula Is Nothing Then
            InsertFilterLibraryRule(oNamedFormula.FormulaText, False)
        End If
    End Sub

    ''' <summary>
    ''' Opens the criteria library as a modal dialog for the long side, with the insert-name option
    ''' hidden. The insert handler is detached once ShowDialog returns.
    ''' </summary>
    Private Sub ctlFilterLibraryLong_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctlFilterLibraryLong.Click
        Dim oFrm As New CALMEVIA.frmCriteriaLibrary
        AddHandler oFrm.InsertButtonClick, AddressOf InsertFilterLibraryRuleClick
        oFrm.Initialize(True, enumVBAScriptType.techFilter, False)
        ' InsertFilterLibraryRuleClick reads LongCondition from the sending dialog to decide which
        ' text box receives the rule.
        oFrm.LongCondition = True
        oFrm.HideInsertName()
        oFrm.ShowDialog()
        RemoveHandler oFrm.InsertButtonClick, AddressOf InsertFilterLibraryRuleClick
    End Sub

    ''' <summary>
    ''' Short-side twin of the long library dialog, except that HideInsertName is not called here.
    ''' </summary>
    Private Sub ctlFilterLibraryShort_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctlFilterLibraryShort.Click
        Dim oFrm As New CALMEVIA.frmCriteriaLibrary
        AddHandler oFrm.InsertButtonClick, AddressOf InsertFilterLibraryRuleClick
        oFrm.Initialize(True, enumVBAScriptType.techFilter, False)
        oFrm.LongCondition = False
        oFrm.ShowDialog()
        RemoveHandler oFrm.InsertButtonClick, AddressOf InsertFilterLibraryRuleClick
    End Sub

    ''' <summary>
    ''' When bText is set, it inserts the formula's full text. Otherwise it inserts a call to the
    ''' formula by its trimmed name, so a name " Momentum " becomes "Momentum()". IIf evaluates both
    ''' branches before choosing one.
    ''' </summary>
    Private Sub InsertFilterLibraryRuleClick(ByVal sender As Object, ByVal e As CALMEVIA.NamedFormulaEventArgs, ByVal bText As Boolean)

        InsertFilterLibraryRule(CStr(IIf(bText, e.NamedFormula.FormulaText, e.NamedFormula.FormulaName.Trim & "()")), CType(sender, CALMEVIA.frmCriteriaLibrary).LongCondition)
    End Sub

    ''' <summary>
    ''' Appends a rule to the end of the chosen condition box, separated by one space, after
    ''' trimming the existing text. For example, "A &gt; 1 " plus "B()" gives "A &gt; 1 B()". An
    ''' empty box gives " B()".
    ''' </summary>
    Private Sub InsertFilterLibraryRule(ByVal sRule As String, ByVal bLong As Boolean)

        If bLong Then
            txtFilterLongCondition.Text = txtFilterLongCondition.Text.Trim & " " & sRule
        Else
            txtFilterShortCondition.Text = txtFilterShortCondition.Text.Trim & " " & sRule
        End If
    End Sub

    ''' <summary>
    ''' Copies one side of the filter condition text into the filter currently under the cursor. It
    ''' locates the market state and the filter through each grid's current Row rather than its
    ''' selected rows. It stops quietly if either name no longer resolves.
    ''' </summary>
    Private Sub SaveFilterCondition(ByVal bLong As Boolean)

        Dim oMarketState As CITSMarketState
        Dim oFilter As CITSFilter
        Dim i As Integer
        Dim sName As String

        i = tdbMarketState.Row
        sName = CType(tdbMarketState.Columns("MarketState").CellValue(i), String)
        oMarketState = moMethod.GetMarketState(sName)
        If oMarketState Is Nothing Then Exit Sub

        i = tdbFilters.Row
        sName = CType(tdbFilters.Columns("Filter").CellValue(i), String)
        oFilter = oMarketState.GetFilter(sName)
        If oFilter Is Nothing Then Exit Sub

        If bLong Then
            oFilter.LongsFormula = txtFilterLongCondition.Text
        Else
            oFilter.ShortsFormula = txtFilterShortCondition.Text
        End If

    End Sub
#End Region

#Region " Rankers "

    ''' <summary>
    ''' Adds one sub-ranker per formula returned by the add dialog to the first ranker of the single
    ''' selected market state. It then refreshes the form and selects the last processed name in the
    ''' ranker grid.
    ''' </summary>
    Private Sub cmdSubRankerAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRankerAdd.Click

        Dim oFrm As New frmITSAddMarketState
        Dim iUpdate As Integer
        Dim oMarketState As CITSMarketState

        ' Exactly one market state must be selected, because the new sub-rankers are attached to
        ' SelectedRows(0).
        If tdbMarketState.SelectedRows.Count <> 1 Then Exit Sub

        oFrm.Initialize(enumVBAScriptType.techRanker)
        If oFrm.ShowDialog <> System.Windows.Forms.DialogResult.OK Then Exit Sub
        Dim oFormulas() As CALMEVIA.CNamedFormula = Nothing
        Dim bFromLib As Boolean
        ' GetValues fills the formula array and reports whether the formulas came from the
        ' library. That flag changes how each sub-ranker is named below.
        oFrm.GetValues(oFormulas, bFromLib)

        iUpdate = tdbMarketState.SelectedRows(0)
        Dim sName As String = CType(tdbMarketState.Columns("MarketState").CellValue(iUpdate), String)
        oMarketState = moMethod.GetMarketState(sName)

        Dim sSubRankerName As String = Nothing, oSubRanker As CITSSubRanker, i As Integer
        For i = 0 To oFormulas.Length - 1
            If bFromLib Then
                ' Library formula names use underscores, which become spaces here. For example,
                ' "Rate_Of_Change" becomes "Rate Of Change". Other names are only trimmed.
                sSubRankerName = Replace(oFormulas(i).FormulaName, "_", " ")
            Else
                sSubRankerName = oFormulas(i).FormulaName.Trim
            End If
            ' Names already present in the first ranker are reported and skipped, so a repeated
            ' name never replaces an existing sub-ranker.
            If (oMarketState.Rankers(0).GetSubRanker(sSubRankerName) Is Nothing) Then
                oSubRanker = New CITSSubRanker(sSubRankerName, moMethod.Name)
                oSubRanker.Enabled = True
                oSubRanker.LongsFormula = oFormulas(i).FormulaText
                ' The formula's Description chooses the long-side sort order: "Descending" in any
                ' letter case gives descending, and anything else, including an empty description,
                ' gives ascending. The short-side order is not set here.
                If String.Compare(oFormulas(i).Description, "Descending", True) = 0 Then
                    oSubRanker.LongsSortOrder = CITSSubRanker.enuSortOrder.enuDescending
                Else
                    oSubRanker.LongsSortOrder = CITSSubRanker.enuSortOrder.enuAscending
                End If
                oMarketState.Rankers(0).AddSubRanker(oSubRanker)
                ' The market state's parameter list is rebuilt before the method's after each
                ' addition. The same order follows every structural ranker edit in this file.
                oMarketState.RebuildParametersList()
                oMarketState.Method.BuildParametersList()
            Else
                MsgBox("Ranker '" & sSubRankerName & "' already exists!")
            End If
        Next
        Initialize(tdbMarketState.SelectedRows(0))
        ' sSubRankerName still holds the last name from the loop, even when that name was a
        ' duplicate. If the refreshed ranker view does not contain it, the selection is left
        ' alone.
        iUpdate = mdvRanker.Find(sSubRankerName)
        If iUpdate < 0 Then Exit Sub
        moGridRanker.ClearRowSelections()
        moGridRanker.SelectRow(iUpdate)
        moGridRanker.MoveSelectedRowIntoView(iUpdate)

    End Sub

    ''' <summary>
    ''' Removes the sub-ranker picked in tdbRankers from the selected market state's first ranker,
    ''' rebuilds both parameter lists and refreshes the form. It exits if the name does not resolve.
    ''' </summary>
    Private Sub cmdSubRankerDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRankerDelete.Click

        Dim oSubRanker As CITSSubRanker
        Dim oMarketState As CITSMarketState
        Dim i As Integer
        Dim sName As String

        If tdbMarketState.SelectedRows.Count <> 1 Then Exit Sub

        i = tdbMarketState.SelectedRows(0)
        sName = CType(tdbMarketState.Columns("MarketState").CellValue(i), String)
        oMarketState = moMethod.GetMarketState(sName)

        i = tdbRankers.SelectedRows(0)
        sName = CType(tdbRankers.Columns("Ranker").CellValue(i), String)
        oSubRanker = oMarketState.Rankers(0).GetSubRanker(sName)
        If oSubRanker Is Nothing Then Exit Sub

        oMarketState.Rankers(0).RemoveSubRanker(oSubRanker)
        oMarketState.RebuildParametersList()
        oMarketState.Method.BuildParametersList()
        Me.Initialize(tdbMarketState.SelectedRows(0))

    End Sub


    ''' <summary>
    ''' Asks for a new parameter name and adds it to the selected sub-ranker. After the refresh it
    ''' reselects the ranker row and the new parameter row.
    ''' </summary>
    Private Sub cmdRankerAddParameter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRankerAddParameter.Click

        Dim oSubRanker As CITSSubRanker
        Dim oMarketState As CITSMarketState
        Dim sName As String
        Dim sSubRanker As String
        Dim iUpdate As Integer
        Dim sNewName As String

        If tdbMarketState.SelectedRows.Count <> 1 Then Exit Sub

        sNewName = InputBox("Enter the new parameter name", "Add Parameter")
        ' InputBox returns an empty string when cancelled, so this check covers both cancel and a
        ' blank entry.
        If sNewName.Trim.Length = 0 Then Exit Sub

        ' The name must pass CIDE.IsValidNETName. For example, "_len2" passes and "2len" fails, as
        ' the message explains.
        If CALMEVIA.CIDE.IsValidNETName(sNewName) = False Then
            MessageBox.Show("The name you entered for this parameter is not valid. The name should start with a letter or '_', " & _
                            " and only letters, digits and '_' are allowed.")
            Exit Sub
        End If

        iUpdate = tdbMarketState.SelectedRows(0)
        sName = CType(tdbMarketState.Columns("MarketState").CellValue(iUpdate), String)
        oMarketState = moMethod.GetMarketState(sName)

        iUpdate = tdbRankers.SelectedRows(0)
        sSubRanker = CType(tdbRankers.Columns("Ranker").CellValue(iUpdate), String)
        oSubRanker = oMarketState.Rankers(0).GetSubRanker(sSubRanker)
        If oSubRanker Is Nothing Then Exit Sub

        ' FindParam returns a non-negative index for a name the sub-ranker already has, so
        ' duplicates are rejected before AddParam.
        If oSubRanker.FindParam(sNewName) >= 0 Then
            MsgBox("Parameter '" & sNewName & "' already exists!")
            Exit Sub
        End If

        oSubRanker.AddParam(sNewName)
        oMarketState.RebuildParametersList()
        oMarketState.Method.BuildParametersList()
        ' iUpdate still holds the ranker grid row read above. After Initialize it restores the
        ' ranker selection by that position, then finds the new parameter by name in the sorted
        ' parameter view.
        Me.Initialize(tdbMarketState.SelectedRows(0))
        moGridRanker.ClearRowSelections()
        moGridRanker.SelectRow(iUpdate)
        moGridRanker.MoveSelectedRowIntoView(iUpdate)
        iUpdate = mdvRankerParameters.Find(sNewName)
        moGridRankerParameters.ClearRowSelections()
        moGridRankerParameters.SelectRow(iUpdate)
        moGridRankerParameters.MoveSelectedRowIntoView(iUpdate)

    End Sub

    ''' <summary>
    ''' Deletes the parameter selected in tdbRankerParameters from the selected sub-ranker. It needs
    ''' exactly one market state and one ranker selected and at least one parameter row.
    ''' </summary>
    Private Sub cmdRankerParameterDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRankerParameterDelete.Click

        Dim oSubRanker As CITSSubRanker
        Dim oMarketState As CITSMarketState
        Dim sName As String
        Dim sSubRanker As String
        Dim sParameterName As String
        Dim iUpdate As Integer, iDelete As Integer

        If tdbMarketState.SelectedRows.Count <> 1 Then Exit Sub
        If tdbRankers.SelectedRows.Count <> 1 Then Exit Sub
        If mdtRankerParameters.Rows.Count = 0 Then Exit Sub

        iUpdate = tdbMarketState.SelectedRows(0)
        sName = CType(tdbMarketState.Columns("MarketState").CellValue(iUpdate), String)
        oMarketState = moMethod.GetMarketState(sName)

        iUpdate = tdbRankers.SelectedRows(0)
        sSubRanker = CType(tdbRankers.Columns("Ranker").CellValue(iUpdate), String)
        oSubRanker = oMarketState.Rankers(0).GetSubRanker(sSubRanker)
        If oSubRanker Is Nothing Then Exit Sub

        sParameterName = CType(tdbRankerParameters.Columns("Parameter").CellValue(tdbRankerParameters.SelectedRows(0)), String)
        ' The grid row is mapped back to the sub-ranker's own parameter index by name, because the
        ' grid view is sorted by name and need not match the sub-ranker's order.
        iDelete = oSubRanker.FindParam(sParameterName)
        oSubRanker.DeleteParam(iDelete)
        oMarketState.RebuildParametersList()
        oMarketState.Method.BuildParametersList()
        ' After the refresh only the ranker row is reselected, by its previous position. The
        ' parameter grid keeps whatever selection the ranker selection handler gives it.
        Me.Initialize(tdbMarketState.SelectedRows(0))
        moGridRanker.ClearRowSelections()
        moGridRanker.SelectRow(iUpdate)
        moGridRanker.MoveSelectedRowIntoView(iUpdate)

    End Sub

    ''' <summary>
    ''' Syncs the ranker detail panel with the grid selection. It enables or disables the editors
    ''' and buttons, fills the condition texts and sort options from the selected sub-ranker, and
    ''' rebinds the parameter grid.
    ''' </summary>
    Private Sub moGridRanker_SelectionChanged() Handles moGridRanker.SelectionChanged

        Dim oSubRanker As CITSSubRanker
        Dim oMarketState As CITSMarketState
        Dim sName As String
        Dim iIndex As Integer

        ' Here set the Delete and Edit buttons enabled/disabled:

        If tdbMarketState.SelectedRows.Count <> 1 Then
            ' In this early exit the ranker command buttons keep their previous enabled state;
            ' only the condition editors and sort options are disabled.
            txtRankerLongCondition.Enabled = False
            txtRankerShortCondition.Enabled = False
            lblRankingLong.Enabled = False
            lblRankingShort.Enabled = False
            optSortLongsAscending.Enabled = False
            optSortLongsDescending.Enabled = False
            optSortLongsSmart.Enabled = False
            optSortShortsAscending.Enabled = False
            optSortShortsDescending.Enabled = False
            optSortShortsSmart.Enabled = False
            Exit Sub
        End If

        Dim sSubRankerName As String

        iIndex = tdbMarketState.SelectedRows(0)
        sName = CType(tdbMarketState.Columns("MarketState").CellValue(iIndex), String)
        oMarketState = moMethod.GetMarketState(sName)

        ' Without exactly one selected ranker row, oSubRanker stays Nothing, and every control
        ' that follows is disabled or emptied.
        If tdbRankers.SelectedRows.Count = 1 Then
            iIndex = tdbRankers.SelectedRows(0)
            sSubRankerName = CType(tdbRankers.Columns("Ranker").CellValue(iIndex), String)
            oSubRanker = oMarketState.Rankers(0).GetSubRanker(sSubRankerName)
        Else
            oSubRanker = Nothing
        End If

        cmdRankerDelete.Enabled = (Not oSubRanker Is Nothing)
        cmdRankerEditLong.Enabled = (Not oSubRanker Is Nothing)
        cmdRankerEditShort.Enabled = (Not oSubRanker Is Nothing)
        ctlRankerLibraryLong.Enabled = (Not oSubRanker Is Nothing)
        ctlRankerLibraryShort.Enabled = (Not oSubRanker Is Nothing)
        cmdRankerAddParameter.Enabled = (Not oSubRanker Is Nothing)

        ' The flag stays set while the text boxes and options are filled. This stops their
        ' TextChanged and CheckedChanged handlers from writing the loaded values straight back
        ' into the sub-ranker.
        mbRankerSelectionChanging = True
        If Not oSubRanker Is Nothing Then
            txtRankerLongCondition.Enabled = True
            txtRankerShortCondition.Enabled = True
            lblRankingLong.Enabled = True
            lblRankingShort.Enabled = True
            optSortLongsAscending.Enabled = True
            optSortLongsDescending.Enabled = True
            optSortLongsSmart.Enabled = True
            optSortShortsAscending.Enabled = True
            optSortShortsDescending.Enabled = True
            optSortShortsSmart.Enabled = True
            txtRankerLongCondition.Text = oSubRanker.LongsFormula
            txtRankerShortCondition.Text = oSubRanker.ShortsFormula
            ' Each option is set by comparing it with the stored order, so exactly one option per
            ' side ends up checked for any of the three known orders.
            optSortLongsAscending.Checked = (oSubRanker.LongsSortOrder = CITSSubRanker.enuSortOrder.enuAscending)
            optSortLongsDescending.Checked = (oSubRanker.LongsSortOrder = CITSSubRanker.enuSortOrder.enuDescending)
            optSortLongsSmart.Checked = (oSubRanker.LongsSortOrder = CITSSubRanker.enuSortOrder.enuSmart)
            optSortShortsAscending.Checked = (oSubRanker.ShortsSortOrder = CITSSubRanker.enuSortOrder.enuAscending)
            optSortShortsDescending.Checked = (oSubRanker.ShortsSortOrder = CITSSubRanker.enuSortOrder.enuDescending)
            optSortShortsSmart.Checked = (oSubRanker.ShortsSortOrder = CITSSubRanker.enuSortOrder.enuSmart)
        Else
            txtRankerLongCondition.Enabled = False
            txtRankerShortCondition.Enabled = False
            lblRankingLong.Enabled = False
            lblRankingShort.Enabled = False
            optSortLongsAscending.Enabled = False
            optSortLongsDescending.Enabled = False
            optSortLongsSmart.Enabled = False
            optSortShortsAscending.Enabled = False
            optSortShortsDescending.Enabled = False
            optSortShortsSmart.Enabled = False
            txtRankerLongCondition.Text = ""
            txtRankerShortCondition.Text = ""
        End If
        mbRankerSelectionChanging = False

        ' Here load the parameters:
        mdtRankerParameters = LoadRankerParameterData(oSubRanker)
        ' The parameter grid is bound to a view sorted by ParameterName. The add and delete
        ' handlers rely on that sort when they find rows by name.
        mdvRankerParameters = New DataView(mdtRankerParameters)
        mdvRankerParameters.Sort = "ParameterName"
        tdbRankerParameters.SetDataBinding(mdvRankerParameters, "", True)
        ' Row 0 is selected and the parameter selection handler is called directly, so the
        ' parameter delete button is refreshed even when the grid raises no event.
        moGridRankerParameters.SelectRow(0)
        moGridRankerParameters_SelectionChanged()

        fraRankingConditions.Enabled = True

    End Sub

    Private Sub moGridRankerParameters_SelectionChanged() Handles moGridRankerParameters.SelectionChanged

        ' The delete button is enabled only while exactly one parameter row is selected.
        cmdRankerParameterDelete.Enabled = (tdbRankerParameters.SelectedRows.Count = 1)

    End Sub

    ''' <summary>
    ''' Writes edits from the ranker grid row back to the model. It sets the enabled state on the
    ''' first ranker and, only while the row is enabled, also the sub-ranker's optimize, range and
    ''' default values. The method's parameter named after the sub-ranker's weight is updated
    ''' whether or not the row is enabled.
    ''' </summary>
    Private Sub tdbRankers_AfterColUpdate(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles tdbRankers.AfterColUpdate

        Dim oMarketState As CITSMarketState
        Dim oSubRanker As CITSSubRanker
        Dim sName As String
        Dim iRow As Integer

        iRow = tdbMarketState.Row
        sName = CType(tdbMarketState.Columns("MarketState").CellValue(iRow), String)
        oMarketState = moMethod.GetMarketState(sName)
        iRow = tdbRankers.Row
        sName = CType(tdbRankers.Columns("Ranker").CellValue(iRow), String)
        oSubRanker = oMarketState.Rankers(0).GetSubRanker(sName)
        If oSubRanker Is Nothing Then Exit Sub

        ' The Enabled cell is read after the edit, so unchecking it disables the sub-ranker and
        ' skips the parameter update below.
        oMarketState.Rankers(0).EnableSubRanker(oSubRanker.Name, CType(tdbRankers.Columns("Enabled").CellValue(iRow), Boolean))
        If CType(tdbRankers.Columns("Enabled").CellValue(iRow), Boolean) = True Then
            oMarketState.Rankers(0).SetSubRankerParameters( _
                oSubRanker, _
                CType(tdbRankers.Columns("Optimize").CellValue(iRow), Boolean), _
                CType(tdbRankers.Columns("Min").CellValue(iRow), Single), _
                CType(tdbRankers.Columns("Max").CellValue(iRow), Single), _
                CType(tdbRankers.Columns("Increment").CellValue(iRow), Single), _
                CType(tdbRankers.Columns("Default").CellValue(iRow), Single) _
                )
        End If
        ' The method-level parameter key is the sub-ranker name plus "_Weight". For example, a
        ' sub-ranker "Volume" updates "Volume_Weight".
        oMarketState.Method.SetMarketStateParameterValues( _
            oMarketState.Name, CStr(oSubRanker.Name & "_Weight"), _
            CType(tdbRankers.Columns("Optimize").CellValue(iRow), Boolean), _
            CType(tdbRankers.Columns("Min").CellValue(iRow), Single), _
            CType(tdbRankers.Columns("Max").CellValue(iRow), Single), _
            CType(tdbRankers.Columns("Increment").CellValue(iRow), Single), _
            CType(tdbRankers.Columns("Default").CellValue(iRow), Single) _
            )
    End Sub

    ''' <summary>
    ''' Writes an edited parameter grid row into the matching sub-ranker parameter, then into the
    ''' method. The method key is the sub-ranker name, a hyphen and the parameter name.
    ''' </summary>
    Private Sub tdbRankerParameters_AfterColUpdate(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles tdbRankerParameters.AfterColUpdate

        Dim oMarketState As CITSMarketState
        Dim oSubRanker As CITSSubRanker
        Dim sName As String
        Dim sSubRankerName As String
        Dim sParameterName As String
        Dim i As Integer, iRow As Integer

        iRow = tdbMarketState.Row
        sName = CType(tdbMarketState.Columns("MarketState").CellValue(iRow), String)
        oMarketState = moMethod.GetMarketState(sName)

        iRow = tdbRankers.Row
        sSubRankerName = CType(tdbRankers.Columns("Ranker").CellValue(iRow), String)
        oSubRanker = oMarketState.Rankers(0).GetSubRanker(sSubRankerName)
        If oSubRanker Is Nothing Then Exit Sub

        iRow = tdbRankerParameters.Row
        sParameterName = CType(tdbRankerParameters.Columns("ParameterName").CellValue(iRow), String)
        ' The search is by exact name and stops at the first match. If no parameter matches, the
        ' sub-ranker is left unchanged, but the method call below still runs.
        For i = 0 To oSubRanker.NumParameters - 1
            If oSubRanker.ParameterName(i) = sParameterName Then
                oSubRanker.ParameterOptimize(i) = CType(tdbRankerParameters.Columns("Optimize").CellValue(iRow), Boolean)
                oSubRanker.ParameterMinValue(i) = CType(tdbRankerParameters.Columns("Min").CellValue(iRow), Single)
                oSubRanker.ParameterMaxValue(i) = CType(tdbRankerParameters.Columns("Max").CellValue(iRow), Single)
                oSubRanker.ParameterIncValue(i) = CType(tdbRankerParameters.Columns("Increment").CellValue(iRow), Single)
                oSubRanker.ParameterFixedValue(i) = CType(tdbRankerParameters.Columns("Default").CellValue(iRow), Single)
                Exit For
            End If
        Next
        ' The key joins the sub-ranker and parameter names with a hyphen. For example, "Volume"
        ' and "Period" give "Volume-Period".
        moMethod.SetMarketStateParameterValues( _
            sName, CStr(oSubRanker.Name & "-" & sParameterName), _
            CType(tdbRankerParameters.Columns("Optimize").CellValue(iRow), Boolean), _
            CType(tdbRankerParameters.Columns("Min").CellValue(iRow), Single), _
            CType(tdbRankerParameters.Columns("Max").CellValue(iRow), Single), _
            CType(tdbRankerParameters.Columns("Increment").CellValue(iRow), Single), _
            CType(tdbRankerParameters.Columns("Default").CellValue(iRow), Single) _
            )
    End Sub

    ''' <summary>
    ''' Typing saves the long ranker condition straight away, unless the selection handler is
    ''' filling the box.
    ''' </summary>
    Private Sub txtRankerLongCondition_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRankerLongCondition.TextChanged

        If mbRankerSelectionChanging = True Then Exit Sub
        SaveRankerCondition(True)

    End Sub

    Private Sub txtRankerShortCondition_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRankerShortCondition.TextChanged

        If mbRankerSelectionChanging = True Then Exit Sub
        SaveRankerCondition(False)

    End Sub

    ''' <summary>
    ''' Opens a modal formula builder on the current long condition of the ranker under the cursor.
    ''' OK writes the result back through the text box, whose TextChanged handler then saves it.
    ''' </summary>
    Private Sub cmdRankerEditLong_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRankerEditLong.Click

        Dim oFrm As New CALMEVIA.frmFormulaBuilder
        Dim i As Integer
        Dim sName As String

        i = tdbRankers.Row
        sName = CType(tdbRankers.Columns("Ranker").CellValue(i), String)
        InitializeRankerFormulaBuilder(oFrm, sName, txtRankerLongCondition.Text, True)
        oFrm.ShowDialog()
        ' The builder is disposed here after ShowDialog returns, whether it was closed through
        ' Cancel, through OK or directly.
        oFrm.Dispose()
        oFrm = Nothing

    End Sub

    Private Sub cmdRankerEditShort_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRankerEditShort.Click

        Dim oFrm As New CALMEVIA.frmFormulaBuilder
        Dim i As Integer
        Dim sName As String

        i = tdbRankers.Row
        sName = CType(tdbRankers.Columns("Ranker").CellValue(i), String)
        InitializeRankerFormulaBuilder(oFrm, sName, txtRankerShortCondition.Text, False)
        oFrm.ShowDialog()
        oFrm.Dispose()
        oFrm = Nothing

    End Sub

    ''' <summary>
    ''' Checking a different option also unchecks its partner, so one switch can call SaveRankerSort
    ''' twice, once from each option's handler. No handler for the smart option is wired here.
    ''' </summary>
    Private Sub optSortLongsAscending_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optSortLongsAscending.CheckedChanged

        If mbRankerSelectionChanging = True Then Exit Sub
        SaveRankerSort(True)

    End Sub

    Private Sub optSortLongsDescending_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optSortLongsDescending.CheckedChanged

        If mbRankerSelectionChanging = True Then Exit Sub
        SaveRankerSort(True)

    End Sub

    Private Sub optSortShortsAscending_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optSortShortsAscending.CheckedChanged

        If mbRankerSelectionChanging = True Then Exit Sub
        SaveRankerSort(False)

    End Sub

    Private Sub optSortShortsDescending_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optSortShortsDescending.CheckedChanged

        If mbRankerSelectionChanging = True Then Exit Sub
        SaveRankerSort(False)

    End Sub

    ''' <summary>
    ''' Apply has no effect for rankers; only OK writes a formula back.
    ''' </summary>
    Sub frmRankerFormulaBuilder_ApplyButtonClicked(ByVal sender As Object, ByVal e As CALMEVIA.FormulaBuilderEventArgs)

    End Sub

    Sub frmRankerFormulaBuilder_CancelButtonClicked(ByVal sender As Object, ByVal e As CALMEVIA.FormulaBuilderEventArgs)

        TerminateRankerFormulaBuilder(CType(sender, CALMEVIA.frmFormulaBuilder))
    End Sub

    ''' <summary>
    ''' The builder's LongCondition flag, set when it was opened, decides which condition box gets
    ''' the formula. Setting that text fires TextChanged, which saves it to the sub-ranker because
    ''' the selection flag is clear at that point.
    ''' </summary>
    Sub frmRankerFormulaBuilder_OKButtonClicked(ByVal sender As Object, ByVal e As CALMEVIA.FormulaBuilderEventArgs)

        If CType(sender, CALMEVIA.frmFormulaBuilder).LongCondition = True Then
            txtRankerLongCondition.Text = e.FormulaText
        Else
            txtRankerShortCondition.Text = e.FormulaText
        End If
        TerminateRankerFormulaBuilder(CType(sender, CALMEVIA.frmFormulaBuilder))
    End Sub

    ''' <summary>
    ''' Ranker counterpart of InitializeFilterFormulaBuilder: the title comes from TL with the
    ''' ranker name, and the ranker button handlers are attached. TerminateRankerFormulaBuilder must
    ''' detach these same handlers.
    ''' </summary>
    Private Sub InitializeRankerFormulaBuilder(ByVal oFrm As CALMEVIA.frmFormulaBuilder, ByVal sRankerName As String, ByVal sFormula As String, ByVal bLong As Boolean)

        oFrm.Initialize(TL("Edit Ranker : %1", sRankerName), UserType.utITSRanker)
        oFrm.ShowSaveToLibraryButton = False
        oFrm.SetApplyButton = False
        oFrm.ShowSymbolButton = False
        If bLong Then
            oFrm.FormulaText = sFormula
            oFrm.LongCondition = True
        Else
            oFrm.FormulaText = sFormula
            oFrm.LongCondition = False
        End If
        AddHandler oFrm.ApplyButtonClick, AddressOf frmRankerFormulaBuilder_ApplyButtonClicked
        AddHandler oFrm.CancelButtonClick, AddressOf frmRankerFormulaBuilder_CancelButtonClicked
        AddHandler oFrm.OKButtonClick, AddressOf frmRankerFormulaBuilder_OKButtonClicked
    End Sub

    ''' <summary>
    ''' Detaches the ranker builder handlers before closing the form, matching
    ''' InitializeRankerFormulaBuilder.
    ''' </summary>
    Private Sub TerminateRankerFormulaBuilder(ByVal oFrm As CALMEVIA.frmFormulaBuilder)

        RemoveHandler oFrm.ApplyButtonClick, AddressOf frmRankerFormulaBuilder_ApplyButtonClicked
        RemoveHandler oFrm.CancelButtonClick, AddressOf frmRankerFormulaBuilder_CancelButtonClicked
        RemoveHandler oFrm.OKButtonClick, AddressOf frmRankerFormulaBuilder_OKButtonClicked
        oFrm.Close()
    End Sub
#End Region

#Region " Libraries "
    ''' <summary>
    ''' The drop-down arrow of the ranker library controls passes the side to
    ''' HandleRankerClickDropDown: True for long and False for short.
    ''' </summary>
    Private Sub ctlRankerLibraryLong_DropdownClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlRankerLibraryLong.DropdownClick
        HandleRankerClickDropDown(True)
    End Sub

    Private Sub ctlRankerLibraryShort_DropdownClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlRankerLibraryShort.DropdownClick
        HandleRankerClickDropDown(False)
    End Sub

#End Region

End Class
