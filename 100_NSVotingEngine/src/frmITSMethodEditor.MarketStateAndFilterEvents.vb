Imports C1.Win.C1Chart
Imports C1.Win.C1TrueDBGrid
Imports CallaRo
Imports PelviLix
Imports PelviLix.modLibrary
Imports CALMEVIA
Imports NSVotingEngine.CITSMarketState
Imports Editor

Partial Public Class frmITSMethodEditor
    Inherits CallaRo.frmBase

#Region "Form Variables"

#End Region

#Region "Market State Formula Editing"

    Private Sub cmdEditMarketState_Click(sender As Object, e As EventArgs) _
            Handles cmdEditMarketState.Click

        Dim oFrm As frmFormulaBuilder
        Dim nIndex As Integer
        Dim sMarketStateName As String

        'Create a new instance of the Formula Builder
        oFrm = New frmFormulaBuilder()

        ' Get the market state name of the selected row
        nIndex = tdbMarketState.Row
        sMarketStateName = tdbMarketState.Columns("MarketState").CellValue(nIndex)

        Call InitializeMarketStateFormulaBuilder(oFrm, sMarketStateName, _
            txtMarketStateCondition.Text, txtMarketStateSymbol.Text)
        ' The dialog is modal. Its results arrive through the OK handler.
        oFrm.ShowDialog()
        oFrm.Dispose()
        oFrm = Nothing
    End Sub

    ''' <summary>
    ''' The Apply button is hidden for this builder, and this handler takes no action.
    ''' </summary>
    Sub frmMarketStateFormulaBuilder_ApplyButtonClicked(ByVal sender As Object, ByVal e As CALMEVIA.FormulaBuilderEventArgs)
    End Sub

    Sub frmMarketStateFormulaBuilder_CancelButtonClicked(ByVal sender As Object, ByVal e As CALMEVIA.FormulaBuilderEventArgs)
        Call TerminateMarketStateFormulaBuilder(CType(sender, frmFormulaBuilder))
    End Sub

    ''' <summary>
    ''' OK copies both the condition and the symbol into the text boxes, then detaches the handlers
    ''' and closes the builder.
    ''' </summary>
    Sub frmMarketStateFormulaBuilder_OKButtonClicked(ByVal sender As Object, ByVal e As CALMEVIA.FormulaBuilderEventArgs)
        txtMarketStateCondition.Text = e.FormulaText
        txtMarketStateSymbol.Text = e.Symbol
        Call TerminateMarketStateFormulaBuilder(CType(sender, frmFormulaBuilder))
    End Sub

    Private Sub InitializeMarketStateFormulaBuilder(ByVal oFrm As frmFormulaBuilder, ByVal sMarketStateName As String, _
        ByVal sFormula As String, ByVal sSymbol As String)
        With oFrm
            .Initialize(TL("Edit MarketState : %1", sMarketStateName), Editor.Enums.UserType.Indicators)

            ' Do no show the Save To Library & Apply button
            .ShowSaveToLibraryButton = False
            ' With Apply hidden, only OK and Cancel reach this form, and each detaches the
            ' handlers and closes the builder.
            .SetApplyButton = False

            ' Show the symbol button
            .ShowSymbolButton = True

            ' Set the symbol
            .Symbol = sSymbol

            ' Set the rule
            .FormulaText = sFormula

            ' Set to a filter condition to show Long/Short Condition options
            .LongCondition = True

            ' Add Apply, Cancel, and OK button click event handler
            AddHandler .ApplyButtonClick, New frmFormulaBuilder.ApplyButtonClickEventHandler(AddressOf frmMarketStateFormulaBuilder_ApplyButtonClicked)
            AddHandler .CancelButtonClick, New frmFormulaBuilder.CancelButtonClickEventHandler(AddressOf frmMarketStateFormulaBuilder_CancelButtonClicked)
            AddHandler .OKButtonClick, New frmFormulaBuilder.OKButtonClickEventHandler(AddressOf frmMarketStateFormulaBuilder_OKButtonClicked)
        End With
    End Sub

    ''' <summary>
    ''' RemoveHandler with a new delegate for the same method and target removes the delegate added
    ''' in InitializeMarketStateFormulaBuilder, because delegates compare equal by target and
    ''' method.
    ''' </summary>
    Private Sub TerminateMarketStateFormulaBuilder(ByVal oFrm As frmFormulaBuilder)
        ' Remove Apply, Cancel, and OK button click event handler
        RemoveHandler oFrm.ApplyButtonClick, New frmFormulaBuilder.ApplyButtonClickEventHandler(AddressOf frmMarketStateFormulaBuilder_ApplyButtonClicked)
        RemoveHandler oFrm.CancelButtonClick, New frmFormulaBuilder.CancelButtonClickEventHandler(AddressOf frmMarketStateFormulaBuilder_CancelButtonClicked)
        RemoveHandler oFrm.OKButtonClick, New frmFormulaBuilder.OKButtonClickEventHandler(AddressOf frmMarketStateFormulaBuilder_OKButtonClicked)

        ' Closing the builder ends its ShowDialog, and control returns to
        ' cmdEditMarketState_Click.
        oFrm.Close()
    End Sub

    Private Sub ctlMarketStateLibrary_DropdownClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlMarketStateLibrary.DropdownClick
        Call HandleMarketStateClickDropDown()
    End Sub

    ''' <summary>
    ''' The library menu is rebuilt each time it drops down. Once ShowContextMenu returns, the
    ''' handlers are detached and the items cleared, so handlers do not accumulate across openings.
    ''' </summary>
    Private Sub HandleMarketStateClickDropDown()
        Dim nIndex As Integer
        Dim oMenuItem As MenuItem
        Dim oCNamedFormulaMgr As CNamedFormulaMgr

        oCNamedFormulaMgr = CNamedFormulaMgr.GetInstance()
        oCNamedFormulaMgr.Initialize(enumVBAScriptType.StateCriteria)

        'Build the dropdown list
        Dim oTechFormulas As SortedList = oCNamedFormulaMgr.TechnicalFormulaCollection(enumVBAScriptType.StateCriteria)

        'Populate the dropdown menu with the state criteria library
        If Not oTechFormulas Is Nothing Then
            For nIndex = 0 To oTechFormulas.Count - 1
                oMenuItem = mnuNamedFormulas.MenuItems.Add(CStr(oTechFormulas.GetKey(nIndex)))
                AddHandler oMenuItem.Click, AddressOf ClickMarketStateLibraryItem
            Next
        End If

        'Add a line break and then add the trading filter library command
        If mnuNamedFormulas.MenuItems.Count > 0 Then
            ' The separator is added only when library items exist. An empty library shows only
            ' the command to open the criteria library.
            mnuNamedFormulas.MenuItems.Add("-")
        End If

        oMenuItem = mnuNamedFormulas.MenuItems.Add("Open Criteria Library...")
        AddHandler oMenuItem.Click, AddressOf ctlMarketStateLibrary_Click

        ' Show the context menu
        ctlMarketStateLibrary.ShowContextMenu()

        ' Make sure to remove the event handler
        For nIndex = 0 To mnuNamedFormulas.MenuItems.Count - 3
            oMenuItem = mnuNamedFormulas.MenuItems(nIndex)
            RemoveHandler oMenuItem.Click, AddressOf ClickMarketStateLibraryItem
        Next
        'remove the handler for the last item in the menu
        RemoveHandler mnuNamedFormulas.MenuItems(mnuNamedFormulas.MenuItems.Count - 1).Click, AddressOf ctlMarketStateLibrary_Click

        'Clear the forms dropdown menu
        mnuNamedFormulas.MenuItems.Clear()
    End Sub

    Private Sub ClickMarketStateLibraryItem(ByVal sender As Object, ByVal e As EventArgs)
        Dim mnuItem As MenuItem
        Dim sSymbol As String
        Dim oNamedFormula As CNamedFormula = Nothing

        'Get the item that was clicked
        mnuItem = CType(sender, MenuItem)

        'Get the selected formula
        oNamedFormula = CNamedFormulaMgr.GetInstance.GetNamedFormula(mnuItem.Text)
        If Not oNamedFormula Is Nothing Then
            sSymbol = oNamedFormula.Symbol
        End If

        'Populate the market state condition with the selected formula
        InsertMarketStateLibraryRule(oNamedFormula.FormulaText, sSymbol, True)
    End Sub

    Private Sub ctlMarketStateLibrary_Click(sender As Object, e As EventArgs) _
            Handles ctlMarketStateLibrary.Click
        Dim oFrm As frmCriteriaLibrary

        'Form object
        oFrm = New frmCriteriaLibrary()

        'Set the insert button handler
        AddHandler oFrm.InsertButtonClick, AddressOf InsertMarketStateLibraryRuleClick

        'Set initialization properites
        oFrm.Initialize(True, enumVBAScriptType.StateCriteria, False) 'True means show only state criteria library

        'Set it to look like a long/short condition
        oFrm.LongCondition = True

        'remove the insert name textbox
        oFrm.HideInsertName()

        'Show the criteria library
        oFrm.ShowDialog()

        'Remove the insert button handler
        RemoveHandler oFrm.InsertButtonClick, AddressOf InsertMarketStateLibraryRuleClick
    End Sub

    'bText indicates if the text or call should be inserted
    Private Sub InsertMarketStateLibraryRuleClick(ByVal sender As Object, ByVal e As CALMEVIA.NamedFormulaEventArgs, ByVal bText As Boolean)
        ' IIf evaluates both branches, so FormulaText and FormulaName are both read whichever one
        ' is inserted. When bText is False a call is inserted instead: a FormulaName of " Trend "
        ' becomes "Trend()".
        InsertMarketStateLibraryRule(CType(IIf(bText, e.NamedFormula.FormulaText, e.NamedFormula.FormulaName.Trim & "()"), String), e.NamedFormula.Symbol, CType(sender, frmCriteriaLibrary).LongCondition)
    End Sub

    Private Sub InsertMarketStateLibraryRule(ByVal sRule As String, ByVal sSymbol As String, ByVal bLong As Boolean)
        ' The rule is appended to the existing condition after a space, not substituted for it. "A
        ' > 1" plus "B()" gives "A > 1 B()", and an empty box gives " B()". The symbol is replaced
        ' outright.
        txtMarketStateCondition.Text = txtMarketStateCondition.Text.Trim & " " & sRule
        txtMarketStateSymbol.Text = sSymbol.Trim
    End Sub


    ''' <summary>
    ''' Adds one market state for each chosen state criteria formula, skipping duplicates and
    ''' invalid names, then reselects by name.
    ''' </summary>
    Private Sub cmdMarketStateAdd_Click(sender As Object, e As EventArgs) _
            Handles cmdMarketStateAdd.Click

        Dim sName As String
        Dim oMS As CITSMarketState
        Dim oFrm As frmITSAddMarketState
        Dim naFormulas() As CALMEVIA.CNamedFormula
        Dim bAppendName As Boolean
        Dim nIndex As Integer
        Dim oAS As CallaRo.CSimulationMethodBase
        Dim nFoundIndex As Integer

        oFrm = New frmITSAddMarketState
        oFrm.Initialize(enumVBAScriptType.StateCriteria)
        If oFrm.ShowDialog <> DialogResult.OK Then
            Exit Sub
        End If

        oFrm.GetValues(naFormulas, bAppendName)

        ' Clone the Allocation Method from the first MS
        oAS = moMethod.MarketStates(0).AllocationMethod.Clone(True)

        ' Iterate thru all the selected MS formulas
        For nIndex = 0 To naFormulas.Length - 1
            ' Get the MS name (formula name)
            sName = naFormulas(nIndex).FormulaName

            ' Check if ITS MS already exists
            If moMethod.GetMarketState(sName) Is Nothing Then

                ' Validate the market state name
                If Not CALMEVIA.CIDE.IsValidNETName(sName) AndAlso CType(IIf(sName.StartsWith("_"), Not CALMEVIA.CIDE.IsValidNETName(sName.Substring(1)), True), Boolean) Then
                    MessageBox.Show("'" & sName & "' is not a valid MarketState name. The name should start with a letter or '_',  and only letters, digits and '_' are allowed.")
                Else
                    ' Create a new ITS MS
                    oMS = New CITSMarketState(sName, moMethod, oAS)
                    oMS.Formula = naFormulas(nIndex).FormulaText
                    oMS.Symbol = naFormulas(nIndex).Symbol

                    ' Add the new MS
                    moMethod.AddMarketState(oMS)
                End If
            Else
                MsgBox("MarketState '" & sName & "' already exists!",,)
            End If
        Next

        ' Rebind the marketstate grid
        Call Initialize(tdbMarketState.SelectedRows(0))

        ' Select the added market state
        For nRowIndex As Integer = 0 To mdtMarketState.Rows.Count - 1
            If StrComp(tdbMarketState.Columns("MarketState").CellValue(nRowIndex), sName, CompareMethod.Text) = 0 Then
                nFoundIndex = nRowIndex
                Exit For
            End If
        Next
        moGridMarketState.ClearRowSelections()
        moGridMarketState.SelectRow(nFoundIndex)
        moGridMarketState.MoveSelectedRowIntoView(nFoundIndex)
    End Sub

    Private Sub cmdMarketStateDelete_Click(sender As Object, e As EventArgs) _
            Handles cmdMarketstateDelete.Click
        Dim nIndex As Integer
        Dim sName As String

        ' Deletion needs exactly one selected row. The row count check refuses to remove the last
        ' market state, because adding a state clones MarketStates(0).
        If tdbMarketState.SelectedRows.Count <> 1 Then Exit Sub

        If Not tdbMarketState.RowCount > 1 Then Exit Sub

        nIndex = tdbMarketState.SelectedRows(0)
        sName = tdbMarketState.Columns("MarketState").CellValue(nIndex)

        moMethod.DeleteMarketState(sName)

        ' Rebind the grid
        Call Initialize(0)
    End Sub

    Private Sub cmdMarketStateMoveDown_Click(sender As Object, e As EventArgs) _
            Handles cmdMarketStateMoveDown.Click

        Dim oMarketState As CITSMarketState
        Dim nIndex As Integer
        Dim sMarketStateName As String
        Dim nFoundIndex As Integer
        Dim nRowFoundIndex As Integer
        Dim nSourceIndex As Integer = -1

        ' Make sure one row is selected
        If tdbMarketState.SelectedRows.Count <> 1 Then Exit Sub

        ' Make sure there's more than 1 row
        If Not tdbMarketState.RowCount > 1 Then Exit Sub

        ' Get the selected marketstate
        nIndex = tdbMarketState.SelectedRows(0)
        sMarketStateName = tdbMarketState.Columns("MarketState").CellValue(nIndex)

        ' Look for the marketstate object in method
        For nFoundIndex = 0 To moMethod.MarketStates.Count - 1
            ' The list position is found by a case-insensitive name match rather than taken from
            ' the grid row index.
            If StrComp(moMethod.MarketStates.Item(nFoundIndex).Name, sMarketStateName, CompareMethod.Text) = 0 Then
                nSourceIndex = nFoundIndex
                Exit For
            End If
        Next
        If nSourceIndex < 0 Then
            Exit Sub
        End If

        ' Make sure we can move down
        If nSourceIndex = moMethod.MarketStates.Count - 1 Then Exit Sub

        ' Disable the selection changed
        mbDisableMarketStateSelectionChanged = True

        ' The Finally block clears mbDisableMarketStateSelectionChanged even if the reorder or the
        ' rebinding throws.
        Try
            ' Move down by Removing & Inserting the MS
            oMarketState = moMethod.MarketStates.Item(nSourceIndex)
            ' Moving down means removing the state and inserting it one place later. For [A, B,
            ' C], moving A gives [B, C] and then [B, A, C].
            moMethod.MarketStates.RemoveAt(nSourceIndex)
            moMethod.MarketStates.Insert(nSourceIndex + 1, oMarketState)

            ' Rebind the marketstate grid
            Call Initialize(tdbMarketState.SelectedRows(0))

            ' Select the moved market state
            For nRowIndex As Integer = 0 To mdtMarketState.Rows.Count - 1
                If StrComp(tdbMarketState.Columns("MarketState").CellValue(nRowIndex), sMarketStateName, CompareMethod.Text) = 0 Then
                    nRowFoundIndex = nRowIndex
                    Exit For
                End If
            Next

            moGridMarketState.ClearRowSelections()
            moGridMarketState.SelectRow(nRowFoundIndex)
            moGridMarketState.MoveSelectedRowIntoView(nRowFoundIndex)
        Finally
            ' Enable the selection changed
            mbDisableMarketStateSelectionChanged = False
        End Try
    End Sub

    Private Sub cmdMarketStateMoveUp_Click(sender As Object, e As EventArgs) _
            Handles cmdMarketstateMoveUp.Click

        Dim oMarketState As CITSMarketState
        Dim nIndex As Integer
        Dim sMarketStateName As String
        Dim nFoundIndex As Integer
        Dim nRowFoundIndex As Integer
        Dim nSourceIndex As Integer = -1

        ' Make sure one row is selected
        If tdbMarketState.SelectedRows.Count <> 1 Then Exit Sub

        ' Make sure there's more than 1 row
        If Not tdbMarketState.RowCount > 1 Then Exit Sub

        ' Get the selected marketstate
        nIndex = tdbMarketState.SelectedRows(0)
        sMarketStateName = tdbMarketState.Columns("MarketState").CellValue(nIndex)

        ' Look for the marketstate object in method
        For nFoundIndex = 0 To moMethod.MarketStates.Count - 1
            If StrComp(moMethod.MarketStates.Item(nFoundIndex).Name, sMarketStateName, CompareMethod.Text) = 0 Then
                nSourceIndex = nFoundIndex
                Exit For
            End If
        Next
        If nSourceIndex < 0 Then
            Exit Sub
        End If

        ' Make sure we can move up
        If nSourceIndex = 0 Then Exit Sub

        ' Disable the selection changed
        mbDisableMarketStateSelectionChanged = True

        Try
            ' Move up by Removing & Inserting the MS
            oMarketState = moMethod.MarketStates.Item(nSourceIndex)
            ' Moving up means removing the state and inserting it one place earlier. For [A, B,
            ' C], moving C gives [A, B] and then [A, C, B].
            moMethod.MarketStates.RemoveAt(nSourceIndex)
            moMethod.MarketStates.Insert(nSourceIndex - 1, oMarketState)

            ' Rebind the marketstate grid
            Call Initialize(tdbMarketState.SelectedRows(0))

            ' Select the moved market state
            For nRowIndex As Integer = 0 To mdtMarketState.Rows.Count - 1
                If StrComp(tdbMarketState.Columns("MarketState").CellValue(nRowIndex), sMarketStateName, CompareMethod.Text) = 0 Then
                    nRowFoundIndex = nRowIndex
                    Exit For
                End If
            Next
            moGridMarketState.ClearRowSelections()
            moGridMarketState.SelectRow(nRowFoundIndex)
            moGridMarketState.MoveSelectedRowIntoView(nRowFoundIndex)
        Finally
            ' Enable the selection changed
            mbDisableMarketStateSelectionChanged = False
        End Try
    End Sub

    Private Sub optOptimizationExhaustive_CheckedChanged(sender As Object, e As EventArgs) _
            Handles optOptimizationExhaustive.CheckedChanged

        ' The settings of a newly selected state are loaded into the option buttons under this
        ' flag, so they are not written back. The handler does not test whether its button became
        ' checked or unchecked; the stored method is whichever handler runs last.
        If mbMarketStateSelectionChanging Then Exit Sub

        SaveMarketStateOptimizationMethod(enuITSOptimizationMethod.enuExhaustive)
    End Sub

    Private Sub optOptimizationIncremental_CheckedChanged(sender As Object, e As EventArgs) _
            Handles optOptimizationIncremental.CheckedChanged

        If mbMarketStateSelectionChanging Then Exit Sub

        SaveMarketStateOptimizationMethod(enuITSOptimizationMethod.enuIncremental)
    End Sub

    Private Sub optOptimizationBisection_CheckedChanged(sender As Object, e As EventArgs) _
            Handles optOptimizationBisection.CheckedChanged

        If mbMarketStateSelectionChanging Then Exit Sub

        SaveMarketStateOptimizationMethod(enuITSOptimizationMethod.enuBisection)
    End Sub

    Private Sub SaveMarketStateOptimizationMethod(ByVal nOptimizationMethod As enuITSOptimizationMethod)
        Dim nIndex As Integer
        Dim sMarketState As String
        Dim oMarketState As CITSMarketState

        ' The current row, not SelectedRows, identifies the state that receives the value.
        nIndex = tdbMarketState.Row
        sMarketState = CStr(tdbMarketState.Columns("MarketState").CellValue(nIndex))
        oMarketState = moMethod.GetMarketState(sMarketState)
        oMarketState.OptimizationMethod = nOptimizationMethod
    End Sub

    Private Sub numConvergencePerc_ValueChanged(sender As Object, e As EventArgs) _
       Handles numConvergencePerc.ValueChanged

        Dim nIndex As Integer
        Dim sMarketState As String
        Dim oMarketState As CITSMarketState

        ' Ignore during selection changing
        If mbMarketStateSelectionChanging Then Exit Sub

        ' Get the market state
        nIndex = tdbMarketState.Row
        sMarketState = CStr(tdbMarketState.Columns("MarketState").CellValue(nIndex))
        oMarketState = moMethod.GetMarketState(sMarketState)
        ' The control shows a percentage and the state stores a fraction, so 5 becomes 0.05.
        oMarketState.BisectionConvergencePerc = CDec(numConvergencePerc.Value / 100)
    End Sub

    Private Sub UpdateUserSymbols()

        Dim nIndex As Integer
        Dim sMarketState As String
        Dim oMarketState As CITSMarketState
        Dim oDict As New System.Collections.Generic.Dictionary(Of String, CITSMarketState.CUserSymbol)
        Dim oItem As CITSMarketState.CUserSymbol

        ' Ignore during selection changing
        If mbMarketStateSelectionChanging Then Exit Sub

        ' Copy from the dataset to the dictionary
        For nIndex = 0 To mdtSymbols.Rows.Count - 1
            ' The rows are keyed by Symbol, so a repeated symbol in mdtSymbols makes
            ' Dictionary.Add throw ArgumentException.
            oItem = New CITSMarketState.CUserSymbol(CStr(mdtSymbols.Rows(nIndex).Item("Symbol")), CBool(mdtSymbols.Rows(nIndex).Item("Exclusive")))
            oDict.Add(oItem.Symbol, oItem)
        Next

        ' Get the market state
        nIndex = tdbMarketState.Row
        sMarketState = CStr(tdbMarketState.Columns("MarketState").CellValue(nIndex))
        oMarketState = moMethod.GetMarketState(sMarketState)

        ' Set the user symbols
        oMarketState.UserSymbols = oDict
    End Sub

    ''' <summary>
    ''' Adds filters to the single selected market state from the chosen trade filter formulas.
    ''' </summary>
    Private Sub cmdFilterAdd_Click(sender As Object, e As EventArgs) _
            Handles cmdFilterAdd.Click

        Dim oFrm As frmITSAddMarketState
        Dim oMarketState As CITSMarketState
        Dim sMarketState As String
        Dim nIndex As Integer
        Dim naFormula As CNamedFormula()
        Dim bAppendName As Boolean
        Dim oFilter As CITSFilter
        Dim sFilter As String
        Dim nFoundIndex As Integer

        oFrm = New frmITSAddMarketState

        ' Make sure a single MS is selected
        If tdbMarketState.SelectedRows.Count <> 1 Then Exit Sub

        oFrm.Initialize(enumVBAScriptType.TradeFilter)
        If oFrm.ShowDialog <> DialogResult.OK Then Exit Sub

        'Get the user selected state filter
        oFrm.GetValues(naFormula, bAppendName)

        ' Get the selected marketstate
        nIndex = tdbMarketState.SelectedRows(0)
        sMarketState = tdbMarketState.Columns("MarketState").CellValue(nIndex)
        oMarketState = moMethod.GetMarketState(sMarketState)

        ' Iterate thru all the selected filter formulas
        For nIndex = 0 To naFormula.Length - 1
            ' Get the filter name (formula name)
            If bAppendName Then
                ' With bAppendName set, underscores become spaces, so "Moving_Average" becomes
                ' "Moving Average". The duplicate check uses the converted name.
                sFilter = Replace(naFormula(nIndex).FormulaName, "_", " ")
            Else
                sFilter = naFormula(nIndex).FormulaName
            End If

            ' Check if custom filter already exists
            If oMarketState.GetFilter(sFilter) Is Nothing Then
                ' Create a new custom filter
                oFilter = New CITSFilter(sFilter, moMethod.Name)
                oFilter.Enabled = True
                oFilter.LongsFormula = naFormula(nIndex).FormulaText

                ' Add the new filter
                oMarketState.Filters.Add(oFilter)

                ' Update notifies
                oMarketState.RebuildParametersList()
                oMarketState.Method.BuildParametersList()

            Else
                MsgBox("Filter '" & sFilter & "' already exists!",,)
            End If
        Next

        ' Rebind the marketstate grid
        Call Initialize(tdbMarketState.SelectedRows(0))

        ' Select the added filter
        nFoundIndex = mdvFilter.Find(sFilter)
        If nFoundIndex < 0 Then Exit Sub
        moGridFilter.ClearRowSelections()
        moGridFilter.SelectRow(nFoundIndex)
        moGridFilter.MoveSelectedRowIntoView(nFoundIndex)
    End Sub

    Private Sub cmdFilterDelete_Click(sender As Object, e As EventArgs) _
        Handles cmdFilterDelete.Click

        Dim nIndex As Integer
        Dim sMarketState As String
        Dim oMarketState As CITSMarketState
        Dim sFilter As String
        Dim oFilter As CITSFilter

        ' Make sure a marketstate is selected
        If tdbMarketState.SelectedRows.Count <> 1 Then Exit Sub

        ' Get the selected marketstate
        nIndex = tdbMarketState.SelectedRows(0)
        sMarketState = tdbMarketState.Columns("MarketState").CellValue(nIndex)

        oMarketState = moMethod.GetMarketState(sMarketState)

        ' Get the selected filter
        nIndex = tdbFilters.SelectedRows(0)
        sFilter = tdbFilters.Columns("Filter").CellValue(nIndex)

        oFilter = oMarketState.GetFilter(sFilter)

        ' Remove the filter
        oMarketState.Filters.Remove(oFilter)

        ' Update ITS
        oMarketState.RebuildParametersList()
        oMarketState.Method.BuildParametersList()

        ' Rebind the trading system grid (filter delete button will disable)
        Call Initialize(tdbMarketState.SelectedRows(0))
    End Sub

    Private Sub cmdFilterAddParam_Click(sender As Object, e As EventArgs) _
            Handles cmdFilterAddParam.Click

        Dim sParameterName As String
        Dim sMarketState As String
        Dim oMarketState As CITSMarketState
        Dim nIndex As Integer
        Dim sFilter As String
        Dim nFoundIndex As Integer
        Dim oFilter As CITSFilter

        ' Make sure a market state is selected
        If tdbMarketState.SelectedRows.Count <> 1 Then Exit Sub

        ' Prompt for the parameter name to add
        sParameterName = InputBox("Enter the new parameter name", "Add Parameter", "")
        ' InputBox returns an empty string on Cancel, so both Cancel and a blank entry leave
        ' without changes.
        If sParameterName.Trim.Length = 0 Then Exit Sub
        ' Unlike market state names, a parameter name gets no special allowance for a leading
        ' underscore.
        If Not CALMEVIA.CIDE.IsValidNETName(sParameterName) Then
            MessageBox.Show("The name you entered for this parameter is not valid. The name should start with a letter or '_',  and only letters, digits and '_' are allowed.")
            Exit Sub
        End If

        ' Get the selected marketstate
        nIndex = tdbMarketState.SelectedRows(0)
        sMarketState = tdbMarketState.Columns("MarketState").CellValue(nIndex)
        oMarketState = moMethod.GetMarketState(sMarketState)

        ' Get the selected filter
        nIndex = tdbFilters.SelectedRows(0)
        sFilter = tdbFilters.Columns("Filter").CellValue(nIndex)
        oFilter = oMarketState.GetFilter(sFilter)

        ' Make sure parameter doesn't already exist
        If oFilter.FindParam(sParameterName) >= 0 Then
            MsgBox("Parameter '" & sParameterName & "' already exists!",,)
            Exit Sub
        End If

        ' Add the new parameter
        oFilter.AddParam(sParameterName)

        ' Update ITS
        oMarketState.RebuildParametersList()
        oMarketState.Method.BuildParametersList()

        ' Rebind the trading system grid (delete param button will disable and the param list will be rebinded)
        Call Initialize(tdbMarketState.SelectedRows(0))

        ' Select the appropriate filter
        moGridFilter.ClearRowSelections()
        moGridFilter.SelectRow(nIndex)
        moGridFilter.MoveSelectedRowIntoView(nIndex)

        ' Select the added parameter
        nFoundIndex = mdvFilterParameters.Find(sParameterName)
        moGridFilterParameters.ClearRowSelections()
        moGridFilterParameters.SelectRow(nFoundIndex)
        moGridFilterParameters.MoveSelectedRowIntoView(nFoundIndex)
    End Sub

    Private Sub cmdFilterDeleteParam_Click(sender As Object, e As EventArgs) _
            Handles cmdFilterDeleteParam.Click

        Dim nIndex As Integer
        Dim sMarketState As String
        Dim oMarketState As CITSMarketState
        Dim sFilter As String
        Dim oFilter As CITSFilter
        Dim sParam As String
        Dim nParam As Integer

        ' Make sure a market state is selected
        If tdbMarketState.SelectedRows.Count <> 1 Then Exit Sub

        ' Make sure a filter is selected
        If tdbFilters.SelectedRows.Count <> 1 Then Exit Sub

        ' Make sure a parameter is selected
        If mdtFilterParameters.Rows.Count = 0 Then Exit Sub

        ' Get the selected marketstate
        nIndex = tdbMarketState.SelectedRows(0)
        sMarketState = tdbMarketState.Columns("MarketState").CellValue(nIndex)
        oMarketState = moMethod.GetMarketState(sMarketState)

        ' Get the selected filter
        nIndex = tdbFilters.SelectedRows(0)
        sFilter = tdbFilters.Columns("Filter").CellValue(nIndex)
        oFilter = oMarketState.GetFilter(sFilter)

        ' Get the selected param
        sParam = tdbFilterParameters.Columns("Parameter").CellValue(tdbFilterParameters.SelectedRows(0))
        nParam = oFilter.FindParam(sParam)

        ' Delete the parameter
        oFilter.DeleteParam(nParam)

        ' Update ITS
        oMarketState.RebuildParametersList()
        oMarketState.Method.BuildParametersList()

        ' Rebind the trading system grid (Delete parameters button will disable, param list will be rebinded)
        Call Initialize(tdbMarketState.SelectedRows(0))

        ' Select the appropriate filter
        moGridFilter.ClearRowSelections()
        moGridFilter.SelectRow(nIndex)
        moGridFilter.MoveSelectedRowIntoView(nIndex)

    End Sub

    ''' <summary>
    ''' Enables the filter controls only when exactly one filter is selected, then loads that
    ''' filter's conditions and parameters.
    ''' </summary>
    Private Sub moGridFilter_SelectionChanged() _
            Handles moGridFilter.SelectionChanged

        Dim nIndex As Integer
        Dim sMarketState As String
        Dim oMarketState As CITSMarketState
        Dim sFilter As String
        Dim oFilter As CITSFilter

        ' Make sure one MS is selected
        If tdbMarketState.SelectedRows.Count <> 1 Then Exit Sub

        ' Get the selected MS
        nIndex = tdbMarketState.SelectedRows(0)
        sMarketState = tdbMarketState.Columns("MarketState").CellValue(nIndex)
        oMarketState = moMethod.GetMarketState(sMarketState)

        ' Get the selected filter
        If tdbFilters.SelectedRows.Count = 1 Then
            nIndex = tdbFilters.SelectedRows(0)
            sFilter = tdbFilters.Columns("Filter").CellValue(nIndex)
            oFilter = oMarketState.GetFilter(sFilter)
        Else
            oFilter = Nothing
        End If

        ' Enable the Delete Button if there is a selection
        cmdFilterDelete.Enabled = Not oFilter Is Nothing
        cmdFilterEditLong.Enabled = Not oFilter Is Nothing
        cmdFilterEditShort.Enabled = Not oFilter Is Nothing
        ctlFilterLibraryLong.Enabled = Not oFilter Is Nothing
        ctlFilterLibraryShort.Enabled = Not oFilter Is Nothing
        cmdFilterAddParam.Enabled = Not oFilter Is Nothing
        txtFilterLongCondition.Enabled = Not oFilter Is Nothing
        txtFilterShortCondition.Enabled = Not oFilter Is Nothing
        lblLongCondition.Enabled = Not oFilter Is Nothing
        lblShortCondition.Enabled = Not oFilter Is Nothing

        ' Update the long and short condition textboxes
        mbFilterSelectionChanging = True
        txtFilterLongCondition.Text = If(oFilter Is Nothing, "", oFilter.LongsFormula)
        txtFilterShortCondition.Text = If(oFilter Is Nothing, "", oFilter.ShortsFormula)
        mbFilterSelectionChanging = False

        ' Load parameters, create dataview, bind
        mdtFilterParameters = LoadFilterParameterData(oFilter)
        mdvFilterParameters = New DataView(mdtFilterParameters)
        mdvFilterParameters.Sort = "ParameterName"
        tdbFilterParameters.SetDataBinding(mdvFilterParameters, "", True)

        ' Select the first row of the parameter grid
        Call moGridFilterParameters.SelectRow(0)
        moGridFilterParameters_SelectionChanged()
    End Sub

    Private Sub moGridFilterParameters_SelectionChanged() _
            Handles moGridFilterParameters.SelectionChanged

        ' Disable the delete param button if no selection
        cmdFilterDeleteParam.Enabled = tdbFilterParameters.SelectedRows.Count = 1
    End Sub

    Private Sub tdbFilters_AfterColUpdate(sender As Object, e As ColEventArgs) _
            Handles tdbFilters.AfterColUpdate

        Dim nIndex As Integer
        Dim sMarketState As String
        Dim oMarketState As CITSMarketState
        Dim sFilter As String
        Dim oFilter As CITSFilter

        ' Get the selected marketstate
        nIndex = tdbMarketState.Row
        sMarketState = CStr(tdbMarketState.Columns("MarketState").CellValue(nIndex))
        oMarketState = moMethod.GetMarketState(sMarketState)

        ' Get the selected Filter
        nIndex = tdbFilters.Row
        sFilter = CStr(tdbFilters.Columns("Filter").CellValue(nIndex))
        oFilter = oMarketState.GetFilter(sFilter)

        ' Enabled and Optimize are both written from the row, whichever column the user changed.
        oFilter.Enabled = CBool(tdbFilters.Columns("Enabled").CellValue(nIndex))
        oFilter.Optimize = CBool(tdbFilters.Columns("Optimize").CellValue(nIndex))
    End Sub

    ''' <summary>
    ''' Writes the edited parameter row into the matching filter parameter and into the method's
    ''' market state parameters.
    ''' </summary>
    Private Sub tdbFiltersParameters_AfterColUpdate(sender As Object, e As ColEventArgs) _
            Handles tdbFilterParameters.AfterColUpdate

        Dim nIndex As Integer
        Dim sMarketState As String
        Dim oMarketState As CITSMarketState
        Dim sFilter As String
        Dim oFilter As CITSFilter
        Dim sParamName As String
        Dim nParamIndex As Integer

        ' Get the selected marketstate
        nIndex = tdbMarketState.Row
        sMarketState = CStr(tdbMarketState.Columns("MarketState").CellValue(nIndex))
        oMarketState = moMethod.GetMarketState(sMarketState)

        ' Get the selected Filter
        nIndex = tdbFilters.Row
        sFilter = CStr(tdbFilters.Columns("Filter").CellValue(nIndex))
        oFilter = oMarketState.GetFilter(sFilter)

        ' Get the selected parameter
        nIndex = tdbFilterParameters.Row
        sParamName = CStr(tdbFilterParameters.Columns("ParameterName").CellValue(nIndex))

        ' Get the parameter index
        For nParamIndex = 0 To oFilter.NumParameters - 1

            If oFilter.ParameterName(nParamIndex) = sParamName Then
                oFilter.ParameterOptimize(nParamIndex) = CBool(tdbFilterParameters.Columns("Optimize").CellValue(nIndex))
                oFilter.ParameterMinValue(nParamIndex) = CSng(tdbFilterParameters.Columns("Min").CellValue(nIndex))
                oFilter.ParameterMaxValue(nParamIndex) = CSng(tdbFilterParameters.Columns("Max").CellValue(nIndex))
                oFilter.ParameterIncValue(nParamIndex) = CSng(tdbFilterParameters.Columns("Increment").CellValue(nIndex))
                oFilter.ParameterFixedValue(nParamIndex) = CSng(tdbFilterParameters.Columns("Default").CellValue(nIndex))
                Exit For
            End If
        Next

        ' Update the MS
        moMethod.SetMarketStateParameterValues(sMarketState, oFilter.Name & "-" & sParamName, _
            CBool(tdbFilterParameters.Columns("Optimize").CellValue(nIndex)), _
            CSng(tdbFilterParameters.Columns("Min").CellValue(nIndex)), _
            CSng(tdbFilterParameters.Columns("Max").CellValue(nIndex)), _
            CSng(tdbFilterParameters.Columns("Increment").CellValue(nIndex)), _
            CSng(tdbFilterParameters.Columns("Default").CellValue(nIndex)))
    End Sub

    Private Sub txtFilterLongCondition_TextChanged(sender As Object, e As EventArgs) _
            Handles txtFilterLongCondition.TextChanged

        If mbFilterSelectionChanging Then Exit Sub
        SaveFilterCondition(True)
    End Sub

    Private Sub txtFilterShortCondition_TextChanged(sender As Object, e As EventArgs) _
            Handles txtFilterShortCondition.TextChanged

        If mbFilterSelectionChanging Then Exit Sub
        SaveFilterCondition(False)
    End Sub

    Private Sub cmdFilterEditLong_Click(sender As Object, e As EventArgs) _
            Handles cmdFilterEditLong.Click

        Dim oFrm As frmFormulaBuilder
        Dim nIndex As Integer
        Dim sFilterName As String

        'Create a new instance of the Formula Builder
        oFrm = New frmFormulaBuilder()

        ' Get the filter name of the selected row
        nIndex = tdbFilters.Row
        sFilterName = tdbFilters.Columns("Filter").CellValue(nIndex)

        Call InitializeFilterFormulaBuilder(oFrm, sFilterName, txtFilterLongCondition.Text, True)
        oFrm.ShowDialog()
        oFrm.Dispose()
        oFrm = Nothing
    End Sub

    Private Sub cmdFilterEditShort_Click(sender As Object, e As EventArgs) _
            Handles cmdFilterEditShort.Click

        Dim oFrm As frmFormulaBuilder
        Dim nIndex As Integer
        Dim sFilterName As String

        'Create a new instance of the Formula Builder
        oFrm = New frmFormulaBuilder()

        ' Get the filter name of the selected row
        nIndex = tdbFilters.Row
        sFilterName = tdbFilters.Columns("Filter").CellValue(nIndex)

        Call InitializeFilterFormulaBuilder(oFrm, sFilterName, txtFilterShortCondition.Text, False)
        oFrm.ShowDialog()
        oFrm.Dispose()
        oFrm = Nothing
    End Sub

    Sub frmFilterFormulaBuilder_ApplyButtonClicked(ByVal sender As Object, ByVal e As CALMEVIA.FormulaBuilderEventArgs)
    End Sub

    Sub frmFilterFormulaBuilder_CancelButtonClicked(ByVal sender As Object, ByVal e As CALMEVIA.FormulaBuilderEventArgs)
        Call TerminateFilterFormulaBuilder(CType(sender, frmFormulaBuilder))
    End Sub

    Sub frmFilterFormulaBuilder_OKButtonClicked(ByVal sender As Object, ByVal e As CALMEVIA.FormulaBuilderEventArgs)
        ' The builder's LongCondition decides which condition box receives the text.
        If CType(sender, frmFormulaBuilder).LongCondition Then
            ' Writing the text box raises TextChanged, which saves the condition to the selected
            ' filter through SaveFilterCondition.
            txtFilterLongCondition.Text = e.FormulaText
        Else
            txtFilterShortCondition.Text = e.FormulaText
        End If
        Call TerminateFilterFormulaBuilder(CType(sender, frmFormulaBuilder))
    End Sub

#End Region


End Class
