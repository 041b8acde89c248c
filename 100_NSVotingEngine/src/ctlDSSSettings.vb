Imports CallaRo.modLocalize
Imports PelviLix
Imports PelviLix.modAppUtils
Imports PelviLix.modUtilityMain
Imports PelviLix.modUtility
Imports PelviLix.modDBUtils
Imports CallaRo

''' <summary>
''' Exposes the control to COM. Changing these identifiers breaks existing COM clients.
''' </summary>
<ComClass("662C8D3B-87CA-4DF7-BAB6-E005CA5C1199", "742D225A-C35C-4581-94AE-663384A074F2", "11CB132A-7200-4E0E-9237-95EA9ABDB555")>
<System.Security.SecuritySafeCritical()>
<System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")>
Public Class ctlDSSSettings
    Inherits CallaRo.ctlVB6UserControlBase

#Region "Public interface"

    ''' <summary>
    ''' Redeclared so that the member is public on this class and part of its COM interface; the
    ''' same applies to SetPosition and Visible.
    ''' </summary>
    Public Overloads Sub Dispose()
        MyBase.Dispose()
    End Sub

    Public Property IsDirty As Boolean
        Get
            Return mbIsDirty
        End Get
        Set(value As Boolean)
            mbIsDirty = value
        End Set
    End Property

    Public Sub Initialize(hWndParent As IntPtr)

        MyBase.Initialize(hWndParent)

        'Load from disk
        CDSSSignalRankManager.Instance.Load(UserAppPath & "\DSS\SignalRanks")
        ' The managers are loaded before the grids are filled, because both grids list their
        ' entries.
        CDSSMarketFilterManager.Instance.Load(UserAppPath & "\DSS\MarketBalance")

        'Fill settings UI with current values
        Me.chkCountInTradeSignals.Checked = goProfile.DSSSettings.CountInTradeSignals
        ' Setting Checked raises CheckedChanged when the value changes, which runs UpdateUI and
        ' raises ActivateDSSChanged before the grids are built.
        Me.chkActivateDSS.Checked = goProfile.DSSSettings.DSSActivated

        ' The CGrid wrapper must exist before the grid is loaded, because AddSignalRankRow selects
        ' rows through it.
        Me.moGridSignalRanks = New CGrid(Me.tdbSignalRanks, CGrid.enuMultiSelect.flxMultiSelectSimple, False)

        'Load grid with current value
        LoadSignalRanksGrid()

        Me.moGridMarketFilters = New CGrid(Me.tdbMarketFilters, CGrid.enuMultiSelect.flxMultiSelectSimple, False)
        LoadMarketFiltersGrid(0, String.Empty)

        ' Runs last so that the button states and the activation check reflect the loaded grids.
        UpdateUI()
    End Sub

    ''' <summary>
    ''' Copies the UI values into the profile, sets the dirty flag on any change, and always saves
    ''' the profile. The flag is never cleared here; callers reset it through IsDirty.
    ''' </summary>
    Public Sub SaveSettings()

        'Read back value from UI
        If Not goProfile.DSSSettings.DSSActivated = Me.chkActivateDSS.Checked Then
            mbIsDirty = True
            goProfile.DSSSettings.DSSActivated = Me.chkActivateDSS.Checked
        End If

        If Not goProfile.DSSSettings.CountInTradeSignals = Me.chkCountInTradeSignals.Checked Then
            mbIsDirty = True
            goProfile.DSSSettings.CountInTradeSignals = Me.chkCountInTradeSignals.Checked
        End If

        'Save grids
        Using oView As New DataView(mdtSignalRanks)

            oView.RowFilter = "[USE] = True"

            If oView.Count > 0 Then
                ' Only the first ticked row is read; BeforeColUpdate keeps at most one ranking
                ' ticked.
                If goProfile.DSSSettings.SignalRank <> CType(oView(0)("Name"), String) Then
                    mbIsDirty = True
                    goProfile.DSSSettings.SignalRank = CType(oView(0)("Name"), String)
                End If
            Else
                ' With no ranking ticked, the flag is combined with whether the profile still
                ' names a ranking; the stored name is left as it is.
                mbIsDirty = mbIsDirty Or goProfile.DSSSettings.SignalRank <> String.Empty
            End If

        End Using

        ' SaveMarketFilters runs even when the flag is already true, because it also writes
        ' priorities and the list of ticked filters to the profile.
        mbIsDirty = mbIsDirty Or SaveMarketFilters()

        'Save profile settings
        goProfile.SaveDSSSettings()

    End Sub

    Private Function SaveMarketFilters() As Boolean

        Dim bIsDirty As Boolean
        ' Every row gets the next number, ticked or not, so the stored priorities become 1..n in
        ' display order. Example: three rows shown get 1, 2 and 3.
        Dim nNextPriority As Integer = 1
        Dim oActiveMarketFilters As New List(Of String)
        For Each drv As DataRowView In mdvMarketFilters
            If CType(drv("Use"), Boolean) Then
                oActiveMarketFilters.Add(CType(drv("Name"), String))
            End If

            'Keep the filters in order of priority but put unused filters at the end
            goProfile.DSSSettings.SetMarketFilterPriority(CType(drv("Name"), String), nNextPriority)
            nNextPriority += 1
        Next

        ' The comparison depends on order, so reordering ticked filters marks the settings dirty.
        ' A priority change among unticked filters alone does not.
        If Not oActiveMarketFilters.Count = goProfile.DSSSettings.MarketFilters.Count Then
            bIsDirty = True
        Else
            For nIndex = 0 To oActiveMarketFilters.Count - 1
                If Not oActiveMarketFilters(nIndex) = goProfile.DSSSettings.MarketFilters(nIndex) Then
                    bIsDirty = True
                    Exit For
                End If
            Next
        End If

        'Save the actual list of market filters to disk
        goProfile.DSSSettings.SetMarketFilters(oActiveMarketFilters)

        ' The result is true only when the list of ticked filters differs from the profile in
        ' count or order.
        SaveMarketFilters = bIsDirty

    End Function

    ''' <summary>
    ''' Passes only when one Signal Rank is ticked. sInputErrors is set only when validation fails.
    ''' </summary>
    Public Function ValidateInput(ByRef sInputErrors As String) As Boolean

        Using oView As New DataView(mdtSignalRanks)

            oView.RowFilter = "[USE] = True"

            If oView.Count = 0 Then
                sInputErrors = TL("You must select a default Signal Rank before running DSS.")
                ValidateInput = False
                Exit Function
            End If

        End Using

        ValidateInput = True

    End Function

    Public Overloads Sub SetPosition(ByVal nLeft As Integer, ByVal nTop As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer)
        MyBase.SetPosition(nLeft, nTop, nWidth, nHeight)
    End Sub

    Public Overloads Property Visible As Boolean
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal pbValue As Boolean)
            MyBase.Visible = pbValue
        End Set
    End Property

    Public Event RunAnalysisNow()

    Public Event ActivateDSSChanged(ByVal bActivate As Boolean)

#End Region

#Region "Signal Ranks"

    Private Sub btnAddSignalRank_Click(sender As Object, e As EventArgs) Handles btnAddSignalRank.Click

        Using frm As New frmDSSSignalRank
        frm.Text = TL("Add Signal Rank") 'Set dialog caption
        frm.SignalRankEdit = Nothing

        If frm.ShowDialog() <> DialogResult.OK Then Exit Sub

        Dim oSignalRank As CDSSSignalRank = frm.GetSignalRankFromUI()
        ' The file is saved first, then the ranking is registered and compiled so that later runs
        ' use it.
        oSignalRank.Save(CDSSSignalRankManager.Instance.GetSignalRankFileName(oSignalRank.Name))
        CDSSSignalRankManager.Instance.AddSignalRank(oSignalRank)
        CDSSSignalRankManager.Instance.Compile()
        AddSignalRankRow(oSignalRank, mdtSignalRanks.Rows.Count = 0)
        UpdateUI()
        End Using

    End Sub

    Private Sub btnEditSignlRank_Click(sender As Object, e As EventArgs) Handles btnEditSignalRank.Click

        Using frm As New frmDSSSignalRank

        'Set the currently selected signal rank
        'Individual settings
        If Me.tdbSignalRanks.SelectedRows.Count = 0 Then Exit Sub
        Dim nRow As Integer = Me.tdbSignalRanks.RowBookmark(Me.tdbSignalRanks.SelectedRows(0))
        Dim sName As String = Me.tdbSignalRanks.Columns("Name").CellText(nRow)
        Dim oSignalRank As CDSSSignalRank = Nothing
        If Not CDSSSignalRankManager.Instance.TryGetSignalRank(sName, oSignalRank) Then
            MsgBox(TL("Signal Rank Not Found"))
            Exit Sub
        End If

        frm.SignalRankEdit = oSignalRank

        'Add handler to temporarily rename the model that this item is edited for
        AddHandler frm.SignalRankSaveAs, AddressOf SignalRankSaveAs

        Try
            If Not frm.ShowDialog = DialogResult.OK Then Exit Sub
        Finally
            RemoveHandler frm.SignalRankSaveAs, AddressOf SignalRankSaveAs
        End Try

        'Saves GUI values to the selected signal rank object 
        frm.FillSignalRankFromUI(frm.SignalRankEdit)

        'Save the changes made to the edited signal rank object
        oSignalRank.Save(CDSSSignalRankManager.Instance.GetSignalRankFileName(frm.SignalRankEdit.Name))

        'Because you might have updated the criteria, their priority, etc..
        'We need to recompile
        CDSSSignalRankManager.Instance.Compile()

        UpdateUI()
        End Using

    End Sub

    Private Sub btnRemoveSignalRank_Click(sender As Object, e As EventArgs) Handles btnRemoveSignalRank.Click

        'Individual settings
        Dim nRow As Integer = Me.tdbSignalRanks.RowBookmark(Me.tdbSignalRanks.SelectedRows(0))
        Dim sName As String = Me.tdbSignalRanks.Columns("Name").CellText(nRow)

        ' The grid row is deleted first. The same index is then reselected, or the previous row
        ' when the last row was removed.
        Me.tdbSignalRanks.Delete(nRow)
        CDSSSignalRankManager.Instance.RemoveSignalRank(sName)

        'Ensure that there is always a selected row (if grid is not empty)
        If nRow < mdtSignalRanks.Rows.Count Then
            Me.moGridSignalRanks.SelectRow(nRow)
        Else
            Me.moGridSignalRanks.SelectRow(nRow - 1)
        End If

        UpdateUI()

    End Sub

#End Region

#Region "Market Balance"

    Private Sub btnAddMarketFilter_Click(sender As Object, e As EventArgs) Handles btnAddMarketFilter.Click

        Using frm As New frmDSSMarketFilter
        frm.Text = TL("Add Market Balance") 'Set dialog caption
        frm.MarketFilterEdit = Nothing

        If frm.ShowDialog() <> DialogResult.OK Then Exit Sub

        Dim oMarketFilter As CDSSMarketFilter = frm.GetMarketFilterFromUI()
        oMarketFilter.Save(CDSSMarketFilterManager.Instance.GetMarketFilterFileName(oMarketFilter.Name))
        CDSSMarketFilterManager.Instance.AddMarketFilter(oMarketFilter)
        CDSSMarketFilterManager.Instance.Compile()

        ' The new filter is added ticked with a priority one above the highest ticked priority
        ' below the cutoff, or 0 when none is ticked. Example: ticked priorities 1 and 3 give 4.
        AddMarketFilterRow(oMarketFilter, GetNextMarketFilterPriority(), True)
        UpdateUI()
        End Using

    End Sub

    Private Sub btnEditMarketFilter_Click(sender As Object, e As EventArgs) Handles btnEditMarketFilter.Click

        Using frm As New frmDSSMarketFilter

        'Set the currently selected strategy strength filter
        'Individual settings
        Dim nRow As Integer = Me.tdbMarketFilters.RowBookmark(Me.tdbMarketFilters.SelectedRows(0))
        Dim sName As String = Me.tdbMarketFilters.Columns("Name").CellText(nRow)
        Dim oM As CDSSMarketFilter = Nothing
        If Not CDSSMarketFilterManager.Instance.TryGetMarketFilter(sName, oM) Then
            MsgBox(TL("Market Balance Not Found"))
            Exit Sub
        End If

        ' Save-as reloads the grid from the profile, so the current ticks and order are written to
        ' the profile first; otherwise unsaved changes in the grid would be lost.
        mbIsDirty = mbIsDirty Or SaveMarketFilters()

        frm.MarketFilterEdit = oM

        'Save the state of the use checkbox before the possible filter rename
        Dim bChecked As Boolean = CBool(Me.tdbMarketFilters.Columns("Use").CellValue(nRow))

        'Add handler to temporarily rename the model that this item is edited for
        AddHandler frm.MarketBalanceSaveAs, AddressOf MarketBalanceSaveAs

        Try
            If Not frm.ShowDialog = DialogResult.OK Then Exit Sub
        Finally
            RemoveHandler frm.MarketBalanceSaveAs, AddressOf MarketBalanceSaveAs
        End Try

        'Saves GUI values to the selected signal rank object 
        frm.FillMarketFilterFromUI(frm.MarketFilterEdit)

        ' Update our main filters since the original object and the temporary one are not the same object
        LoadMarketFiltersGrid(nRow, TIIf(bChecked, frm.MarketFilterEdit.Name, String.Empty))

        'Save the changes made to the edited signal rank object
        frm.MarketFilterEdit.Save(CDSSMarketFilterManager.Instance.GetMarketFilterFileName(frm.MarketFilterEdit.Name))

        'Because you might have updated the criteria, their priority, etc..
        'We need to recompile
        CDSSMarketFilterManager.Instance.Compile()
        UpdateUI()
        End Using

    End Sub

    ''' <summary>
    ''' Called by the edit dialog during save-as. Throws if the manager does not hold the new name
    ''' afterwards. Otherwise it reloads the grid, selecting row 0, and recompiles.
    ''' </summary>
    Public Sub MarketBalanceSaveAs(sOldName As String, sNewName As String)

        CDSSMarketFilterManager.Instance.MarketBalanceSaveAs(sOldName, sNewName)

        If Not CDSSMarketFilterManager.Instance.ContainsMarketFilter(sNewName) Then
            Throw New ApplicationException(TL("Failed to save market balance %1 as %2", sOldName, sNewName))
        End If

        'Load the newly saved one
        LoadMarketFiltersGrid(0, String.Empty)
        CDSSMarketFilterManager.Instance.Compile()

    End Sub
    ''' <summary>
    ''' Same contract as MarketBalanceSaveAs, for signal rankings.
    ''' </summary>
    Public Sub SignalRankSaveAs(sOldName As String, sNewName As String)

        CDSSSignalRankManager.Instance.SignalRankSaveAs(sOldName, sNewName)

        If Not CDSSSignalRankManager.Instance.ContainsSignalRank(sNewName) Then
            Throw New ApplicationException(TL("Failed to save signal rank %1 as %2", sOldName, sNewName))
        End If

        'Load the newly saved one
        LoadSignalRanksGrid()
        CDSSSignalRankManager.Instance.Compile()

    End Sub

    Private Sub btnRemoveMarketFilter_Click(sender As Object, e As EventArgs) Handles btnRemoveMarketFilter.Click

        'Individual settings
        Dim nRow As Integer = Me.tdbMarketFilters.RowBookmark(Me.tdbMarketFilters.SelectedRows(0))
        Dim sName As String = Me.tdbMarketFilters.Columns("Name").CellText(nRow)

        Me.tdbMarketFilters.Delete(nRow)
        CDSSMarketFilterManager.Instance.RemoveMarketFilter(sName)

        'Ensure that there is always a selected row (if grid is not empty)
        If nRow < mdtMarketFilters.Rows.Count Then
            Me.moGridMarketFilters.SelectRow(nRow)
        Else
            Me.moGridMarketFilters.SelectRow(nRow - 1)
        End If

        UpdateUI()

    End Sub

    Private Sub btnRenameFilter_Click(sender As Object, e As EventArgs)
        'This logic is handled by Edit, but this method is not removed so it's easy to get back if we want (although this sub still reflects the old logic)

        'Individual settings
        Dim sNewName As String

        sNewName = InputBox(TL("Enter the new market balance name:"), "Rename Market Balance")

        If sNewName = "" Then Exit Sub

        If Not frmDSSMarketFilter.IsValidMarketFilterName(sNewName) Then Exit Sub

        Dim nRow As Integer = Me.tdbMarketFilters.RowBookmark(Me.tdbMarketFilters.SelectedRows(0))

        CDSSMarketFilterManager.Instance.RenameMarketFilter(CType(mdtMarketFilters.Rows(nRow)(1), String), sNewName)
        mdtMarketFilters.Rows(nRow)(1) = sNewName

    End Sub

    Private Sub btnMoveUpDownFilter_Click(sender As Object, e As EventArgs) Handles btnMoveDownFilter.Click, btnMoveUpFilter.Click
        'Move the item up or down in the list depending on what the user clicked
        Dim nCurrentPriority As Integer
        Dim nCurrentOtherPriority As Integer
        Dim bMovedUp As Boolean

        ' nRow is the display index used to restore the selection; the bookmark locates the cells
        ' to read.
        Dim nRow As Integer = Me.tdbMarketFilters.SelectedRows(0)
        Dim nRowBookMark As Integer = Me.tdbMarketFilters.RowBookmark(nRow)
        'Get the row number for use in the program.
        nCurrentPriority = CType(Me.tdbMarketFilters.Columns("Priority").CellText(nRowBookMark), Integer)

        bMovedUp = (sender Is Me.btnMoveUpFilter)

        Dim oRowArray() As DataRow
        ' Rows are looked up by name, so filter names are expected to be unique; only the first
        ' match is swapped.
        oRowArray = mdtMarketFilters.Select("Name='" & Me.tdbMarketFilters.Columns("Name").CellText(nRowBookMark) & "'")
        If bMovedUp Then
            'Get the row above the current row
            Dim oOtherRowArray() As DataRow
            oOtherRowArray = mdtMarketFilters.Select("Name='" & Me.tdbMarketFilters.Columns("Name").CellText(nRowBookMark - 1) & "'")

            'Swap the priorities for the rows
            nCurrentOtherPriority = CType(oRowArray(0)("Priority"), Integer)
            oRowArray(0)("Priority") = oOtherRowArray(0)("Priority")
            oOtherRowArray(0)("Priority") = nCurrentOtherPriority

        Else
            'Get the row below the current row
            Dim oOtherRowArray() As DataRow
            oOtherRowArray = mdtMarketFilters.Select("Name='" & Me.tdbMarketFilters.Columns("Name").CellText(nRowBookMark + 1) & "'")
            'Swap the priorities for the rows
            nCurrentOtherPriority = CType(oRowArray(0)("Priority"), Integer)
            oRowArray(0)("Priority") = oOtherRowArray(0)("Priority")
            oOtherRowArray(0)("Priority") = nCurrentOtherPriority

        End If

        ' Commits the swapped values before the grid is redrawn.
        mdtMarketFilters.AcceptChanges()
        Me.tdbMarketFilters.Refresh()

        ' The selection follows the moved row.
        If nRow > 0 And bMovedUp Then
            Me.moGridMarketFilters.SelectRow(nRow - 1)
        End If
        If nRow < Me.tdbMarketFilters.Splits(0).Rows.Count And Not bMovedUp Then
            Me.moGridMarketFilters.SelectRow(nRow + 1)
        End If

        UpdateUI()

    End Sub

    ''' <summary>
    ''' The profile is saved before the event is raised, so the analysis reads the current settings.
    ''' No validation runs here.
    ''' </summary>
    Private Sub btnRunNow_Click(sender As Object, e As EventArgs) Handles btnRunNow.Click

        'Save the settings before analysis
        SaveSettings()

        'Trigger the event to run CIO
        RaiseEvent RunAnalysisNow()

    End Sub

    Private Sub chkActivateDSS_CheckedChanged(sender As Object, e As EventArgs) Handles chkActivateDSS.CheckedChanged

        ' Button states are updated before listeners react to the change.
        UpdateUI()

        'Trigger the event to change the defaults for the other controls
        RaiseEvent ActivateDSSChanged(Me.chkActivateDSS.Checked)

    End Sub

    Private Sub LoadSignalRanksGrid()

        ' The table is created once and only cleared on reload, so its columns and binding are
        ' reused.
        If mdtSignalRanks IsNot Nothing Then
            mdtSignalRanks.Clear()
        Else
            'Create the data table that the grid will be based on
            mdtSignalRanks = New DataTable
            mdtSignalRanks.Columns.Add("Use", System.Type.GetType("System.Boolean"))
            mdtSignalRanks.Columns.Add("Name", GetType(String))
        End If

        CGrid.InitGrid(Me.tdbSignalRanks)
        Me.tdbSignalRanks.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.NoMarquee
        Me.tdbSignalRanks.AllowColSelect = False
        ' The Use column is unlocked so that its checkbox can be edited directly.
        Me.tdbSignalRanks.Splits(0).DisplayColumns("Use").Locked = False

        'Fill grid with available cases
        For Each oSignalRank As CDSSSignalRank In CDSSSignalRankManager.Instance.SignalRanks
            ' The profile's ranking name is matched without regard to case.
            AddSignalRankRow(oSignalRank, (String.Compare(goProfile.DSSSettings.SignalRank, oSignalRank.Name, True) = 0))
        Next

        Me.tdbSignalRanks.SetDataBinding(mdtSignalRanks, "", True)

        If mdtSignalRanks.Rows.Count Then
            Me.moGridSignalRanks.SelectRow(0)
        End If

    End Sub

    Private Sub AddSignalRankRow(oSignalRank As CDSSSignalRank, bChecked As Boolean)

        Dim oRow As DataRow = mdtSignalRanks.NewRow()

        oRow(0) = bChecked
        oRow(1) = oSignalRank.Name

        mdtSignalRanks.Rows.Add(oRow)
        ' Each added row becomes the selection, so after a full load the last row is selected
        ' until row 0 is selected below.
        Me.moGridSignalRanks.SelectRow(mdtSignalRanks.Rows.Count - 1)

    End Sub

    Private WithEvents moGridSignalRanks As CGrid
    Private mdtSignalRanks As DataTable
    Private Sub moGridSignalRanks_SelectionChanged() Handles moGridSignalRanks.SelectionChanged

        Dim nRow As Integer
        Dim Split As C1.Win.C1TrueDBGrid.Split = Me.tdbSignalRanks.Splits(0)
        ' The selected index must be within the split's rows before Remove is enabled.
        If Me.tdbSignalRanks.SelectedRows.Count > 0 AndAlso Me.tdbSignalRanks.SelectedRows(0) < Me.tdbSignalRanks.Splits(0).Rows.Count Then
            nRow = Me.tdbSignalRanks.SelectedRows(0)
            Me.btnRemoveSignalRank.Enabled = True
        Else
            Me.btnRemoveSignalRank.Enabled = False
        End If

    End Sub

    Private Sub tdbSignalRanks_BeforeColUpdate(sender As Object, e As C1.Win.C1TrueDBGrid.BeforeColUpdateEventArgs) Handles tdbSignalRanks.BeforeColUpdate

        'Don't let more than one be checked at the same time
        If StrComp("USE", e.Column.DataColumn.DataField, CompareMethod.Text) = 0 Then
            'User has clicked on the check column
            Dim oView As New DataView(mdtSignalRanks)

            ' Every ticked row is unticked before the new value is committed. Ticking a box leaves
            ' exactly one ranking ticked; clicking the ticked box leaves none ticked.
            oView.RowFilter = "[USE] = True"

            If oView.Count > 0 Then
                For Each drv As DataRowView In oView
                    drv("USE") = False
                Next
            End If
        End If

    End Sub

    Private Sub tdbSignalRanks_AfterColUpdate(sender As Object, e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles tdbSignalRanks.AfterColUpdate
        'For the CheckBox to properly work without a double-click
        If StrComp("USE", e.Column.DataColumn.DataField, CompareMethod.Text) = 0 Then
            'Necessary to do an IMMEDIATE update otherwise checkbox needs 
            'double-click for change to take effect, same goes for rank
            Me.tdbSignalRanks.UpdateData()
        End If
    End Sub

    Private Sub btnRenameRank_Click(sender As Object, e As EventArgs)
        'This logic is handled by Edit, but this method is not removed so it's easy to get back if we want (although this sub still reflects the old logic)

        'Individual settings
        Dim sNewName As String

        sNewName = InputBox(TL("Enter the new signal rank name:"), "Rename Signal Rank")

        If sNewName = "" Then Exit Sub

        If Not frmDSSSignalRank.IsValidSignalRankName(sNewName) Then Exit Sub

        Dim nRow As Integer = Me.tdbSignalRanks.RowBookmark(Me.tdbSignalRanks.SelectedRows(0))

        CDSSSignalRankManager.Instance.RenameSignalRank(CType(mdtSignalRanks.Rows(nRow)(1), String), sNewName)
        mdtSignalRanks.Rows(nRow)(1) = sNewName

    End Sub

#End Region

#Region "Market Filters Column"
    Private WithEvents moGridMarketFilters As CGrid
    Private mdtMarketFilters As DataTable
    Private mdvMarketFilters As DataView

    Private Sub LoadMarketFiltersGrid(nSelectRow As Integer, sForceChecked As String)

        'Set up strategy strength filters
        Dim nPriority As Integer
        ' Filters with no stored priority get numbers from 1073741823 (Integer.MaxValue \ 2)
        ' upward, so they sort after every stored priority and keep the manager's order among
        ' themselves, without overflowing Integer.MaxValue.
        Dim nCurrentMax As Integer = Integer.MaxValue \ 2

        If mdtMarketFilters IsNot Nothing Then
            mdtMarketFilters.Clear()
        Else

            'Create the data table that the grid will be based on
            mdtMarketFilters = New DataTable
            mdtMarketFilters.Columns.Add("Use", System.Type.GetType("System.Boolean"))
            mdtMarketFilters.Columns.Add("Name", GetType(String))
            mdtMarketFilters.Columns.Add("Longs", GetType(Integer))
            mdtMarketFilters.Columns.Add("Shorts", GetType(Integer))
            mdtMarketFilters.Columns.Add("MinL%", GetType(Single))
            mdtMarketFilters.Columns.Add("MaxL%", GetType(Single))
            mdtMarketFilters.Columns.Add("Priority", GetType(Integer))

        End If

        CGrid.InitGrid(Me.tdbMarketFilters)
        Me.tdbMarketFilters.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.NoMarquee
        Me.tdbMarketFilters.AllowColSelect = False
        Me.tdbMarketFilters.Splits(0).DisplayColumns("Use").Locked = False
        Me.tdbMarketFilters.Splits(0).DisplayColumns("Priority").Visible = False
        Me.tdbMarketFilters.Columns("Priority").SortDirection = C1.Win.C1TrueDBGrid.SortDirEnum.Ascending


        'Fill grid with available cases
        For Each oMarketFilter As CDSSMarketFilter In CDSSMarketFilterManager.Instance.MarketFilters
            nPriority = goProfile.DSSSettings.GetMarketFilterPriority(oMarketFilter.Name)
            ' Integer.MaxValue marks a filter that has no stored priority in the profile. Example:
            ' two such filters get 1073741823 and 1073741824.
            If nPriority = Integer.MaxValue Then
                nPriority = nCurrentMax
                nCurrentMax += 1
            End If
            ' sForceChecked keeps the Use box ticked for the named filter even when the profile
            ' does not mark it enabled; the match ignores case.
            AddMarketFilterRow(oMarketFilter, nPriority, (String.Compare(oMarketFilter.Name, sForceChecked, True) = 0) OrElse goProfile.DSSSettings.MarketFilterEnabled(oMarketFilter.Name))
        Next

        ' The grid binds to this priority-sorted view, not to the table, so grid rows appear in
        ' priority order and SaveMarketFilters walks them in the same order.
        mdvMarketFilters = New DataView(mdtMarketFilters)
        mdvMarketFilters.Sort = "PRIORITY ASC"

        Me.tdbMarketFilters.SetDataBinding(mdvMarketFilters, "", True)

        If mdtMarketFilters.Rows.Count Then
            ' A selection index outside the rows falls back to row 0.
            If nSelectRow < mdtMarketFilters.Rows.Count Then
                Me.moGridMarketFilters.SelectRow(nSelectRow)
            Else
                Me.moGridMarketFilters.SelectRow(0)
            End If
        End If

    End Sub

    Private Sub AddMarketFilterRow(oMarketFilter As CDSSMarketFilter, nPriority As Integer, bChecked As Boolean)

        Dim oRow As DataRow = mdtMarketFilters.NewRow()

        oRow(0) = bChecked
        oRow(1) = oMarketFilter.Name
        oRow(2) = oMarketFilter.MaxLongs
        oRow(3) = oMarketFilter.MaxShorts
        oRow(4) = oMarketFilter.MinLongsPerc
        oRow(5) = oMarketFilter.MaxLongsPerc
        oRow(6) = nPriority

        mdtMarketFilters.Rows.Add(oRow)
        Me.moGridMarketFilters.SelectRow(mdtMarketFilters.Rows.Count - 1)

    End Sub

    Private Sub moGridMarketFilters_SelectionChanged() Handles moGridMarketFilters.SelectionChanged
        UpdateUI()
    End Sub

    Private Sub tdbMarketFilters_AfterColUpdate(sender As Object, e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles tdbMarketFilters.AfterColUpdate
        'For the CheckBox to properly work without a double-click
        If StrComp("USE", e.Column.DataColumn.DataField, CompareMethod.Text) = 0 Then
            'Necessary to do an IMMEDIATE update otherwise checkbox needs 
            'double-click for change to take effect, same goes for rank
            Me.tdbMarketFilters.UpdateData()
        End If
    End Sub

    ''' <summary>
    ''' Priorities at or above Integer.MaxValue \ 2 were assigned automatically and are left out.
    ''' </summary>
    Private Function GetNextMarketFilterPriority() As Integer

        Using oView As New DataView(mdtMarketFilters)

            'Priority unused means Integer.MaxValue so don't include it in this check
            oView.RowFilter = "[USE] = True AND Priority < " & NumericToUS(Integer.MaxValue \ 2)
            oView.Sort = "PRIORITY DESC"

            If oView.Count > 0 Then
                Return CInt(oView(0)("Priority")) + 1
            Else
                Return 0
            End If

        End Using

    End Function

#End Region

    Private Sub UpdateUI()

        Dim nRow As Integer
        Dim Split As C1.Win.C1TrueDBGrid.Split = Me.tdbMarketFilters.Splits(0)
        If Me.tdbMarketFilters.SelectedRows.Count > 0 AndAlso Me.tdbMarketFilters.SelectedRows(0) < Me.tdbMarketFilters.Splits(0).Rows.Count Then
            nRow = Me.tdbMarketFilters.SelectedRows(0)
            Me.btnEditMarketFilter.Enabled = True
            Me.btnRemoveMarketFilter.Enabled = True
            Me.btnMoveUpFilter.Enabled = nRow > 0
            Me.btnMoveDownFilter.Enabled = nRow < Split.Rows.Count - 1
        Else
            Me.btnEditMarketFilter.Enabled = False
            Me.btnRemoveMarketFilter.Enabled = False
            Me.btnMoveUpFilter.Enabled = False
            Me.btnMoveDownFilter.Enabled = False
        End If

        Me.btnAddMarketFilter.Enabled = True

        ' This runs after the button states are set, so an inactive feature disables every control
        ' except the checkbox and title. Disabling a group box disables its buttons too.
        For Each oControl As Control In MyBase.Controls
            If oControl Is Me.chkActivateDSS OrElse oControl Is Me.lblDSSTitle Then Continue For
            oControl.Enabled = Me.chkActivateDSS.Checked
        Next

    End Sub

    Private mbIsDirty As Boolean

End Class
