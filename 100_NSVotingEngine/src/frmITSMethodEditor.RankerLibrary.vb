Imports CallaRo

''' <summary>
''' The rest of the method editor's trade ranking page, in no folder of this part (written for this
''' project from its callers, as the page's filter counterparts are written): a sub-ranker's long or
''' short formula and sort order saved as they are edited, and the criteria library's menu and
''' dialog for a ranking formula. Nothing depends on which allocation ratio is selected.
''' </summary>
Partial Public Class frmITSMethodEditor

    ' The sub-ranker of the current market state and ranker rows, or Nothing
    Private Function CurrentSubRanker() As CITSSubRanker
        If moMethod Is Nothing Then Return Nothing ' the form is still being made (InitializeComponent sets the sort orders)
        Dim sName As String = CType(tdbMarketState.Columns("MarketState").CellValue(tdbMarketState.Row), String)
        Dim oMarketState As CITSMarketState = moMethod.GetMarketState(sName)
        If oMarketState Is Nothing OrElse oMarketState.Rankers.Count = 0 Then Return Nothing
        sName = CType(tdbRankers.Columns("Ranker").CellValue(tdbRankers.Row), String)
        Return oMarketState.Rankers(0).GetSubRanker(sName)
    End Function

    Private Sub SaveRankerCondition(ByVal bLong As Boolean)
        Dim oSubRanker As CITSSubRanker = CurrentSubRanker()
        If oSubRanker Is Nothing Then Exit Sub
        If bLong Then
            oSubRanker.LongsFormula = txtRankerLongCondition.Text
        Else
            oSubRanker.ShortsFormula = txtRankerShortCondition.Text
        End If
    End Sub

    Private Sub SaveRankerSort(ByVal bLong As Boolean)
        Dim oSubRanker As CITSSubRanker = CurrentSubRanker()
        If oSubRanker Is Nothing Then Exit Sub
        If bLong Then
            oSubRanker.LongsSortOrder = SortOrder(optSortLongsAscending, optSortLongsDescending)
        Else
            oSubRanker.ShortsSortOrder = SortOrder(optSortShortsAscending, optSortShortsDescending)
        End If
    End Sub

    Private Shared Function SortOrder(ByVal optAscending As RadioButton, ByVal optDescending As RadioButton) As CITSSubRanker.enuSortOrder
        If optAscending.Checked Then Return CITSSubRanker.enuSortOrder.enuAscending
        If optDescending.Checked Then Return CITSSubRanker.enuSortOrder.enuDescending
        Return CITSSubRanker.enuSortOrder.enuSmart
    End Function

    ''' <summary>The ranking criteria of the library as a menu; a click adds one to the formula</summary>
    Private Sub HandleRankerClickDropDown(ByVal bLong As Boolean)
        Dim oNFmgr As CALMEVIA.CNamedFormulaMgr = CALMEVIA.CNamedFormulaMgr.GetInstance
        Dim oMenuItem As MenuItem
        oNFmgr.Initialize(enumVBAScriptType.techRanker)

        Dim oFrmCollection As SortedList = oNFmgr.TechnicalFormulaCollection(enumVBAScriptType.techRanker)
        If Not oFrmCollection Is Nothing Then
            For i As Integer = 0 To oFrmCollection.Count - 1
                oMenuItem = mnuNamedFormulas.MenuItems.Add(CStr(oFrmCollection.GetKey(i)))
                AddHandler oMenuItem.Click, If(bLong, New EventHandler(AddressOf ClickRankerLibraryItemLong), New EventHandler(AddressOf ClickRankerLibraryItemShort))
            Next
        End If
        If mnuNamedFormulas.MenuItems.Count > 0 Then mnuNamedFormulas.MenuItems.Add("-")
        oMenuItem = mnuNamedFormulas.MenuItems.Add("Open Criteria Library...")
        AddHandler oMenuItem.Click, If(bLong, New EventHandler(AddressOf ctlRankerLibraryLong_Click), New EventHandler(AddressOf ctlRankerLibraryShort_Click))
        If bLong Then ctlRankerLibraryLong.ShowContextMenu() Else ctlRankerLibraryShort.ShowContextMenu()

        ' The menu is made again on each drop-down: its items (and their handlers) go
        mnuNamedFormulas.MenuItems.Clear()
    End Sub

    Private Sub ClickRankerLibraryItemLong(ByVal sender As Object, ByVal e As EventArgs)
        InsertRankerLibraryItem(CType(sender, MenuItem).Text, True)
    End Sub

    Private Sub ClickRankerLibraryItemShort(ByVal sender As Object, ByVal e As EventArgs)
        InsertRankerLibraryItem(CType(sender, MenuItem).Text, False)
    End Sub

    Private Sub InsertRankerLibraryItem(ByVal sName As String, ByVal bLong As Boolean)
        Dim oNamedFormula As CALMEVIA.CNamedFormula = CALMEVIA.CNamedFormulaMgr.GetInstance.GetNamedFormula(sName)
        If oNamedFormula IsNot Nothing Then InsertRankerLibraryRule(oNamedFormula.FormulaText, bLong)
    End Sub

    Private Sub ctlRankerLibraryLong_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ctlRankerLibraryLong.Click
        ShowRankerLibrary(True)
    End Sub

    Private Sub ctlRankerLibraryShort_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ctlRankerLibraryShort.Click
        ShowRankerLibrary(False)
    End Sub

    Private Sub ShowRankerLibrary(ByVal bLong As Boolean)
        Dim oFrm As New CALMEVIA.frmCriteriaLibrary
        AddHandler oFrm.InsertButtonClick, AddressOf InsertRankerLibraryRuleClick
        oFrm.Initialize(True, enumVBAScriptType.techRanker, False)
        oFrm.LongCondition = bLong
        oFrm.ShowDialog()
        RemoveHandler oFrm.InsertButtonClick, AddressOf InsertRankerLibraryRuleClick
    End Sub

    Private Sub InsertRankerLibraryRuleClick(ByVal sender As Object, ByVal e As CALMEVIA.NamedFormulaEventArgs, ByVal bText As Boolean)
        InsertRankerLibraryRule(CStr(IIf(bText, e.NamedFormula.FormulaText, e.NamedFormula.FormulaName.Trim & "()")), CType(sender, CALMEVIA.frmCriteriaLibrary).LongCondition)
    End Sub

    Private Sub InsertRankerLibraryRule(ByVal sRule As String, ByVal bLong As Boolean)
        If bLong Then
            txtRankerLongCondition.Text = txtRankerLongCondition.Text.Trim & " " & sRule
        Else
            txtRankerShortCondition.Text = txtRankerShortCondition.Text.Trim & " " & sRule
        End If
    End Sub

    Private Sub moGridAllocationParameters_SelectionChanged() Handles moGridAllocationParameters.SelectionChanged
    End Sub

End Class
