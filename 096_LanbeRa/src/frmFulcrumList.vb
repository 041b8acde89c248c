' Shows fulcrum records in two grids, one for every state except Expired and one for Expired only,
' both filtered views over a single in-memory DataTable keyed by FulcrumID. Initialize must run
' before the form is shown: it builds the table, views, sort helpers and grid bindings, then loads
' the starting rows. After that the owner keeps the table current through AddFulcrum,
' UpdateFulcrum and RemoveFulcrum, and a row moves between the grids on its own when its State
' changes. User actions such as edit, delete, double-click and the activate toggle change no data
' here; they are raised as events for the owner to handle. Closing only hides the form until
' Shutdown sets its flag, saves settings and closes it for real.
Option Strict Off
Option Explicit On

Imports CallaRo
Imports C1.Win.C1TrueDBGrid
Imports QuariRex

Friend Class frmFulcrumList
    Inherits CallaRo.frmBase

    ''' <summary>
    ''' INI section and keys that hold each grid's DataView.Sort string between sessions; Initialize
    ''' reads them and Shutdown writes them.
    ''' </summary>
    Private Const INI_SECTION_SETTINGS As String = "Fulcrum List Settings"
    Private Const INI_ITEM_ACTIVE_FULCRUMS_SORT As String = "Active Fulcrums Sort"
    Private Const INI_ITEM_EXPIRED_FULCRUMS_SORT As String = "Expired Fulcrums Sort"

    ''' <summary>
    ''' The single backing table for both grids; its primary key is FulcrumID, so each fulcrum has
    ''' at most one row.
    ''' </summary>
    Private mdtFulcrums As DataTable
    ''' <summary>
    ''' Filtered to State &lt;&gt; Expired in Initialize; because the view re-filters live, a row
    ''' leaves it as soon as its State becomes Expired.
    ''' </summary>
    Private mdvActiveFulcrums As DataView
    Private mdvExpiredFulcrums As DataView
    ''' <summary>
    ''' Grid helper objects created in InitializeGrids; the HeadClick handlers use them to clear the
    ''' selection before a re-sort.
    ''' </summary>
    Private moGridActiveFulcrums As PelviLix.CGrid
    Private moGridExpiredFulcrums As PelviLix.CGrid
    ''' <summary>
    ''' Per-grid sort helpers: GetSort turns a clicked column into a sort expression, and SetSort is
    ''' given the column set plus the sort that is now applied.
    ''' </summary>
    Private moActiveFulcrumsSort As CCustomSort
    Private moExpiredFulcrumsSort As CCustomSort
    ''' <summary>
    ''' Set only by Shutdown; while False, the Closing handler cancels every close and hides the
    ''' form instead.
    ''' </summary>
    Private mbShutdown As Boolean
    ''' <summary>
    ''' Set at the end of the Load handler; Shutdown writes settings only when it is True, so a form
    ''' that was never shown saves nothing.
    ''' </summary>
    Private mbLoaded As Boolean
    ''' <summary>
    ''' Stored by Initialize and used by the Load handler, so Initialize has to run before the first
    ''' Show or the parent handle is still 0.
    ''' </summary>
    Private mnParentHandle As Integer

    ''' <summary>
    ''' The form performs no edits or deletions itself; each of these events hands the request to
    ''' its owner.
    ''' </summary>
    Friend Event OnGridDoubleClick(ByVal sender As Object, ByVal e As GridClickEventArgs)
    Friend Event OnEditFulcrum(ByVal nFulcrumID As Integer)
    Friend Event OnDeleteFulcrum(ByVal nFulcrumID As Integer)
    Friend Event OnDeleteAllFulcrums(ByVal bExpired As Boolean)
    Friend Event OnActivateFulcrums(ByVal bActive As Boolean)

    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Fulcrum / Trendline Trading Manager")
        cmdClose.Text = TL("Close")
    End Sub

    ''' <summary>
    ''' Also fires when Initialize or Load assigns Checked from the INI, if that assignment changes
    ''' the value, so the owner gets the stored setting at startup.
    ''' </summary>
    Private Sub chkActivate_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkActivate.CheckedChanged
        RaiseEvent OnActivateFulcrums(chkActivate.Checked)
    End Sub

    Private Sub frmFulcrumList_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim oIni As New PelviLix.CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)

        ' Reads the same Activate setting as Initialize; reading it here keeps the form correct if
        ' it is loaded again after settings change.
        chkActivate.Checked = oIni.LoadData("Settings", "Activate", True)

        'Restore Form Position
        oIni.RestoreFormPosition(Me, Me.Location, Me.Size)

        oIni.Dispose()
        oIni = Nothing

        ' Uses the handle saved by Initialize; the window handle is valid here because the form is
        ' loading.
        CFormUtils.SetParentWindow(mnParentHandle, Me.Handle.ToInt32)
        mbLoaded = True
    End Sub

    Private Sub frmFulcrumList_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        If mbShutdown = False Then
            'Never close - just hide me
            Me.Hide()
            ' Cancelling the close keeps the form, its table and its grids alive, so later Add,
            ' Update and Remove calls still have a target.
            e.Cancel = True
        End If
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        ' Passes through the Closing handler, so this button only hides the form unless Shutdown
        ' has already set mbShutdown.
        Me.Close()
    End Sub

    Private Sub tdbActiveFulcrums_HeadClick(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles tdbActiveFulcrums.HeadClick
        'Clear selecctions
        moGridActiveFulcrums.SelectRow(-1)

        'Set the sort order for the clicked column
        mdvActiveFulcrums.Sort = moActiveFulcrumsSort.GetSort(tdbActiveFulcrums.Splits(0).DisplayColumns(e.ColIndex))
        ' Reports the sort the view now uses back to the helper, the same call Initialize makes,
        ' so the next header click starts from the current order.
        moActiveFulcrumsSort.SetSort(tdbActiveFulcrums.Splits(0).DisplayColumns, mdvActiveFulcrums.Sort)
    End Sub

    Private Sub tdbExpiredFulcrums_HeadClick(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles tdbExpiredFulcrums.HeadClick
        'Clear selecctions
        moGridExpiredFulcrums.SelectRow(-1)

        'Set the sort order for the clicked column
        mdvExpiredFulcrums.Sort = moExpiredFulcrumsSort.GetSort(tdbExpiredFulcrums.Splits(0).DisplayColumns(e.ColIndex))
        moExpiredFulcrumsSort.SetSort(tdbExpiredFulcrums.Splits(0).DisplayColumns, mdvExpiredFulcrums.Sort)
    End Sub

    Private Sub tdbActiveFulcrums_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tdbActiveFulcrums.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' With no selection the menu still opens, but without Edit and Delete, so only actions
            ' that need no row remain available.
            mnuEditFulcrum.Visible = tdbActiveFulcrums.SelectedRows.Count > 0
            mnuDeleteActiveFulcrum.Visible = mnuEditFulcrum.Visible
            mnuActiveFulcrums.Show(tdbActiveFulcrums, New Point(e.X, e.Y))
        End If
    End Sub

    Private Sub tdbExpiredFulcrums_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tdbExpiredFulcrums.MouseUp
        ' The expired grid shows no menu at all when it is empty or has no selected row, unlike
        ' the active grid.
        If mdvExpiredFulcrums.Count = 0 Then Exit Sub

        If e.Button = Windows.Forms.MouseButtons.Right Then
            If tdbExpiredFulcrums.SelectedRows.Count > 0 Then
                mnuExpiredFulcrums.Show(tdbExpiredFulcrums, New Point(e.X, e.Y))
            End If
        End If
    End Sub

    Private Sub tdbActiveFulcrums_FormatText(ByVal sender As Object, ByVal e As FormatTextEventArgs) Handles tdbActiveFulcrums.FormatText
        ' The grid may ask to format a row index outside the view's current range, for example
        ' during a rebind; returning early avoids indexing past the view.
        If (e.Row < 0) Or e.Row >= mdvActiveFulcrums.Count Then Exit Sub

        GridFormatText(sender, e, mdvActiveFulcrums)
    End Sub

    Private Sub tdbExpiredFulcrums_FormatText(ByVal sender As Object, ByVal e As FormatTextEventArgs) Handles tdbExpiredFulcrums.FormatText
        If (e.Row < 0) Or e.Row >= mdvExpiredFulcrums.Count Then Exit Sub

        GridFormatText(sender, e, mdvExpiredFulcrums)
    End Sub

    ''' <summary>
    ''' Replaces the raw numeric cell text with translated labels. It runs only for columns whose
    ''' NumberFormat InitializeGrids set to "FormatText Event", and it matches on DataField without
    ''' regard to case, not on the display caption.
    ''' </summary>
    Private Sub GridFormatText(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FormatTextEventArgs, ByVal dvDataView As DataView)
        Dim sDataField As String = e.Column.DataField

        If StrComp(sDataField, "State", vbTextCompare) = 0 Then
            ' The stored Int16 is cast back to the state enum. A value that matches none of the
            ' five cases leaves e.Value unchanged, so the raw number is displayed.
            Select Case CType(dvDataView(e.Row)(sDataField), IFulcrum.enuFulcrumState)
                Case IFulcrum.enuFulcrumState.Active
                    e.Value = TL("Active")
                Case IFulcrum.enuFulcrumState.Armed
                    e.Value = TL("Armed")
                Case IFulcrum.enuFulcrumState.Expired
                    e.Value = TL("Expired")
                Case IFulcrum.enuFulcrumState.Fired
                    e.Value = TL("Fired")
                Case IFulcrum.enuFulcrumState.InTrade
                    e.Value = TL("In Trade")
            End Select
        ElseIf (StrComp(sDataField, "PeriodsRemaining", vbTextCompare) = 0) Or (StrComp(sDataField, "PeriodsActive", vbTextCompare) = 0) Then
            Dim bAlwaysActive As Boolean = CBool(dvDataView(e.Row)("AlwaysActive"))
            Dim nPeriods As Integer = CInt(dvDataView(e.Row)(sDataField))

            ' AlwaysActive overrides the count. For example, AlwaysActive False with
            ' PeriodsRemaining 5 shows "5", while AlwaysActive True shows "Indefinite" whatever
            ' the count is.
            If bAlwaysActive Then
                e.Value = TL("Indefinite")
            Else
                e.Value = nPeriods.ToString
            End If
        ElseIf (StrComp(sDataField, "OrderAction", vbTextCompare) = 0) Then
            Select Case CType(dvDataView(e.Row)("OrderAction"), IFulcrum.enuFulcrumTradeCondition)
                Case IFulcrum.enuFulcrumTradeCondition.LongOrShort
                    e.Value = TL("Long or Short")
                Case IFulcrum.enuFulcrumTradeCondition.Long
                    e.Value = TL("Long")
                Case IFulcrum.enuFulcrumTradeCondition.Short
                    e.Value = TL("Short")
                ' Unlike the State branch, an unmatched trade condition shows a translated
                ' "Unknown" instead of the raw number.
                Case Else
                    e.Value = TL("Unknown")
            End Select
        End If
    End Sub

    Private Sub tdbActiveFulcrums_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tdbActiveFulcrums.DoubleClick
        If tdbActiveFulcrums.SelectedRows.Count > 0 Then
            Dim nRowIndex As Integer
            Dim sSymbol As String
            Dim sCountry As String
            Dim sExchange As String
            Dim nSymbolType As CallaRo.enuSymbolType
            Dim nPeriodicity As CallaRo.enuPeriodicity
            Dim nCompression As Short

            ' Only the first selected row is used; the grids are created in single-select mode in
            ' InitializeGrids.
            nRowIndex = tdbActiveFulcrums.SelectedRows.Item(0)
            sSymbol = mdvActiveFulcrums.Item(nRowIndex)("Symbol")
            sCountry = mdvActiveFulcrums.Item(nRowIndex)("Country")
            sExchange = mdvActiveFulcrums.Item(nRowIndex)("Exchange")
            ' Option Strict Off lets these Object cells convert implicitly to String, Short and
            ' the enum types, so a DBNull or a mismatched value fails at run time at this point.
            nSymbolType = mdvActiveFulcrums.Item(nRowIndex)("SymbolType")
            nPeriodicity = mdvActiveFulcrums.Item(nRowIndex)("Periodicity")
            nCompression = mdvActiveFulcrums.Item(nRowIndex)("Compression")

            ' bValidClick is always True here because the event is raised only inside the
            ' SelectedRows.Count > 0 check.
            RaiseEvent OnGridDoubleClick(Me, New GridClickEventArgs(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, tdbActiveFulcrums.SelectedRows.Count > 0))
        End If
    End Sub

    Private Sub tdbExpiredFulcrums_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tdbExpiredFulcrums.DoubleClick
        If tdbExpiredFulcrums.SelectedRows.Count > 0 Then
            Dim nRowIndex As Integer
            Dim sSymbol As String
            Dim sCountry As String
            Dim sExchange As String
            Dim nSymbolType As CallaRo.enuSymbolType
            Dim nPeriodicity As CallaRo.enuPeriodicity
            Dim nCompression As Short

            nRowIndex = tdbExpiredFulcrums.SelectedRows.Item(0)
            sSymbol = mdvExpiredFulcrums.Item(nRowIndex)("Symbol")
            sCountry = mdvExpiredFulcrums.Item(nRowIndex)("Country")
            sExchange = mdvExpiredFulcrums.Item(nRowIndex)("Exchange")
            nSymbolType = mdvExpiredFulcrums.Item(nRowIndex)("SymbolType")
            nPeriodicity = mdvExpiredFulcrums.Item(nRowIndex)("Periodicity")
            nCompression = mdvExpiredFulcrums.Item(nRowIndex)("Compression")

            RaiseEvent OnGridDoubleClick(Me, New GridClickEventArgs(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, tdbExpiredFulcrums.SelectedRows.Count > 0))
        End If
    End Sub

    Private Sub mnuDeleteActiveFulcrum_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDeleteActiveFulcrum.Click
        Dim nRowIndex As Integer
        Dim nFulcrumID As Integer

        If tdbActiveFulcrums.SelectedRows.Count > 0 Then
            nRowIndex = tdbActiveFulcrums.SelectedRows.Item(0)
            nFulcrumID = mdvActiveFulcrums.Item(nRowIndex)("FulcrumID")
            ' The table is not changed here; the row stays in the grid until RemoveFulcrum is
            ' called with this ID.
            RaiseEvent OnDeleteFulcrum(nFulcrumID)
        Else
            MsgBox(TL("Select a fulcrum to delete."), MsgBoxStyle.Information, TL("Delete Fulcrum"))
        End If
    End Sub

    Private Sub mnuDeleteExipredFulcrum_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDeleteExipredFulcrum.Click
        Dim nRowIndex As Integer
        Dim nFulcrumID As Integer

        If tdbExpiredFulcrums.SelectedRows.Count > 0 Then
            nRowIndex = tdbExpiredFulcrums.SelectedRows.Item(0)
            ' Reads the ID from the expired view, since the selected index is a position in the
            ' grid that was clicked.
            nFulcrumID = mdvExpiredFulcrums.Item(nRowIndex)("FulcrumID")
            RaiseEvent OnDeleteFulcrum(nFulcrumID)
        Else
            MsgBox(TL("Select a fulcrum to delete."), MsgBoxStyle.Information, TL("Delete Fulcrum"))
        End If
    End Sub

    Private Sub mnuDeleteAllExipredFulcrum_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDeleteAllExipredFulcrum.Click
        ' RaiseEvent runs handlers synchronously, so the busy cursor covers all of the owner's
        ' deletion work before Done restores it.
        goMouse.Busy()
        RaiseEvent OnDeleteAllFulcrums(True)
        goMouse.Done()
    End Sub

    Private Sub mnuEditFulcrum_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEditFulcrum.Click
        Dim nRowIndex As Integer
        Dim nFulcrumID As Integer

        ' Edit is offered only from the active grid's menu; its visibility follows the selection
        ' in the MouseUp handler.
        If tdbActiveFulcrums.SelectedRows.Count > 0 Then
            nRowIndex = tdbActiveFulcrums.SelectedRows.Item(0)
            nFulcrumID = mdvActiveFulcrums.Item(nRowIndex)("FulcrumID")
            RaiseEvent OnEditFulcrum(nFulcrumID)
        Else
            MsgBox(TL("Select a fulcrum to edit."), MsgBoxStyle.Information, TL("Edit Fulcrum"))
        End If
    End Sub

    Private Sub mnuEditExpiredFulcrum_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEditExpiredFulcrum.Click
        Dim nRowIndex As Integer
        Dim nFulcrumID As Integer

        If tdbExpiredFulcrums.SelectedRows.Count > 0 Then
            nRowIndex = tdbExpiredFulcrums.SelectedRows.Item(0)
            nFulcrumID = mdvExpiredFulcrums.Item(nRowIndex)("FulcrumID")
            RaiseEvent OnEditFulcrum(nFulcrumID)
        Else
            MsgBox(TL("Select a fulcrum to edit."), MsgBoxStyle.Information, TL("Edit Fulcrum"))
        End If
    End Sub

    ''' <summary>
    ''' Order matters here: the table must exist before the views, the views before their sorts and
    ''' sort helpers, and the grids are bound to the views before any rows are added.
    ''' </summary>
    Friend Sub Initialize(ByVal colFulcrums As SortedList, ByVal nParentHandle As Integer)
        Dim oIni As New PelviLix.CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)
        mnParentHandle = nParentHandle
        ' Setting Checked here can raise OnActivateFulcrums before the form is loaded.
        chkActivate.Checked = oIni.LoadData("Settings", "Activate", True)

        'Initialize Grid Data
        InitializeDataTable()

        mdvActiveFulcrums = New DataView(mdtFulcrums)
        ' The enum is written into the filter as its integer value, producing an expression such
        ' as "[State] <> n" that compares against the Int16 State column.
        mdvActiveFulcrums.RowFilter = "[State] <> " & CInt(IFulcrum.enuFulcrumState.Expired)

        mdvExpiredFulcrums = New DataView(mdtFulcrums)
        mdvExpiredFulcrums.RowFilter = "[State] = " & CInt(IFulcrum.enuFulcrumState.Expired)

        ' Falls back to newest-first by activation date for active rows and by expiry date for
        ' expired rows when no sort was saved.
        mdvActiveFulcrums.Sort = oIni.LoadData(INI_SECTION_SETTINGS, INI_ITEM_ACTIVE_FULCRUMS_SORT, "[DateActivated] Desc")
        mdvExpiredFulcrums.Sort = oIni.LoadData(INI_SECTION_SETTINGS, INI_ITEM_EXPIRED_FULCRUMS_SORT, "[DateExpired] Desc")

        moActiveFulcrumsSort = New CCustomSort
        moExpiredFulcrumsSort = New CCustomSort
        moActiveFulcrumsSort.SetSort(tdbActiveFulcrums.Splits(0).DisplayColumns, mdvActiveFulcrums.Sort)
        moExpiredFulcrumsSort.SetSort(tdbExpiredFulcrums.Splits(0).DisplayColumns, mdvExpiredFulcrums.Sort)

        InitializeGrids(oIni)
        oIni.Dispose()
        oIni = Nothing

        'Add fulcrums to the grid
        Dim oFulcrum As IFulcrum
        ' Values come out in SortedList key order. Each goes through AddFulcrum, so a repeated
        ' FulcrumID updates the existing row instead of adding a second one.
        For Each oFulcrum In colFulcrums.Values
            AddFulcrum(oFulcrum)
        Next
    End Sub

    Friend Sub Shutdown()
        mbShutdown = True

        ' The sort helpers are released before saving; the saved sort strings are read from the
        ' views, not from the helpers.
        If moActiveFulcrumsSort IsNot Nothing Then moActiveFulcrumsSort.Dispose()
        If moExpiredFulcrumsSort IsNot Nothing Then moExpiredFulcrumsSort.Dispose()

        'Save Settings
        If mbLoaded Then
            Dim oIni As New PelviLix.CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)

            oIni.SaveData("Settings", "Activate", chkActivate.Checked)
            oIni.SaveData(INI_SECTION_SETTINGS, INI_ITEM_ACTIVE_FULCRUMS_SORT, mdvActiveFulcrums.Sort)
            oIni.SaveData(INI_SECTION_SETTINGS, INI_ITEM_EXPIRED_FULCRUMS_SORT, mdvExpiredFulcrums.Sort)

            'Save Fulcrum Data Grid
            PelviLix.CGrid.SaveGrid(oIni, tdbActiveFulcrums)
            PelviLix.CGrid.SaveGrid(oIni, tdbExpiredFulcrums)

            'Save form position
            oIni.SaveFormPosition(Me)
            oIni.Dispose()
            oIni = Nothing
        End If

        ' mbShutdown is now True, so the Closing handler lets this close go through.
        Me.Close()
    End Sub

    ''' <summary>
    ''' Inserts the fulcrum, or updates the existing row when its ID is already present. The check
    ''' is needed because adding a duplicate FulcrumID would break the table's primary key. A
    ''' Nothing argument is ignored.
    ''' </summary>
    Friend Sub AddFulcrum(ByVal oFulcrum As IFulcrum)
        Dim dvTemp As New DataView(mdtFulcrums)

        If oFulcrum Is Nothing Then Exit Sub

        ' A throwaway view filtered on the ID tests whether the row exists without disturbing the
        ' filters or sorts of the two bound views.
        dvTemp.RowFilter = "[FulcrumID] = " & oFulcrum.FulcrumID
        If dvTemp.Count > 0 Then
            UpdateFulcrum(oFulcrum)
        Else
            Dim dr As DataRow

            dr = mdtFulcrums.NewRow
            dr("FulcrumID") = oFulcrum.FulcrumID
            dr("AlwaysActive") = oFulcrum.AlwaysActive
            ' State alone decides which grid shows the new row, through the two view filters.
            dr("State") = oFulcrum.State
            dr("AccountName") = oFulcrum.AccountName
            dr("Symbol") = oFulcrum.Symbol
            dr("Country") = oFulcrum.Country
            dr("Exchange") = oFulcrum.Exchange
            dr("SymbolType") = oFulcrum.SymbolType
            dr("Periodicity") = oFulcrum.Periodicity
            dr("Compression") = oFulcrum.Compression
            dr("DateActivated") = oFulcrum.DateActivated
            dr("DateExpired") = oFulcrum.DateExpired
            dr("Quantity") = oFulcrum.InitialQuantity
            dr("OrderAction") = oFulcrum.TradeCondition
            dr("TradePlan") = oFulcrum.TradePlan
            dr("PeriodsActive") = oFulcrum.PeriodsActive
            dr("PeriodsRemaining") = oFulcrum.PeriodsRemaining
            dr("ReActivateCount") = oFulcrum.ReActivateCount
            mdtFulcrums.Rows.Add(dr)
        End If

        dvTemp.Dispose()
        dvTemp = Nothing
    End Sub

    Friend Sub RemoveFulcrum(ByVal nFulcrumID As Integer)
        Dim dvTemp As New DataView(mdtFulcrums)

        dvTemp.RowFilter = "[FulcrumID] = " & nFulcrumID
        If dvTemp.Count > 0 Then
            ' DataRowView.Delete removes an added row outright and marks any other row as deleted;
            ' either way it drops out of both views. An unknown ID does nothing.
            dvTemp.Item(0).Delete()
        End If

        dvTemp.Dispose()
        dvTemp = Nothing
    End Sub

    ''' <summary>
    ''' Overwrites every column except FulcrumID, which is the lookup key. An ID that is not in the
    ''' table is ignored, as is a Nothing argument.
    ''' </summary>
    Friend Sub UpdateFulcrum(ByVal oFulcrum As IFulcrum)
        Dim dvTemp As New DataView(mdtFulcrums)

        If oFulcrum Is Nothing Then Exit Sub

        dvTemp.RowFilter = "[FulcrumID] = " & oFulcrum.FulcrumID
        If dvTemp.Count > 0 Then
            ' BeginEdit holds the changes until EndEdit, so the views re-filter and re-sort once.
            ' A State change to Expired moves the row to the other grid at that point.
            dvTemp.Item(0).BeginEdit()
            dvTemp.Item(0)("AlwaysActive") = oFulcrum.AlwaysActive
            dvTemp.Item(0)("AccountName") = oFulcrum.AccountName
            dvTemp.Item(0)("Symbol") = oFulcrum.Symbol
            dvTemp.Item(0)("Country") = oFulcrum.Country
            dvTemp.Item(0)("Exchange") = oFulcrum.Exchange
            dvTemp.Item(0)("SymbolType") = oFulcrum.SymbolType
            dvTemp.Item(0)("Periodicity") = oFulcrum.Periodicity
            dvTemp.Item(0)("Compression") = oFulcrum.Compression
            dvTemp.Item(0)("DateActivated") = oFulcrum.DateActivated
            dvTemp.Item(0)("DateExpired") = oFulcrum.DateExpired
            dvTemp.Item(0)("Quantity") = oFulcrum.InitialQuantity
            dvTemp.Item(0)("OrderAction") = oFulcrum.TradeCondition
            dvTemp.Item(0)("State") = oFulcrum.State
            dvTemp.Item(0)("TradePlan") = oFulcrum.TradePlan
            dvTemp.Item(0)("PeriodsActive") = oFulcrum.PeriodsActive
            dvTemp.Item(0)("PeriodsRemaining") = oFulcrum.PeriodsRemaining
            dvTemp.Item(0)("ReActivateCount") = oFulcrum.ReActivateCount
            dvTemp.Item(0).EndEdit()
        End If

        dvTemp.Dispose()
        dvTemp = Nothing
    End Sub

    Friend Function ClearFulcrums() As Boolean
        ' Empties both grids at once, since both views read this table.
        mdtFulcrums.Clear()

    End Function

    Private Sub InitializeDataTable()
        Dim ptrColumnKeys(0) As DataColumn

        mdtFulcrums = New DataTable("Fulcrums")
        ' Enum-valued fields (State, SymbolType, Periodicity, OrderAction) are stored as Int16,
        ' which is why Initialize's filters and GridFormatText cast to and from integers.
        mdtFulcrums.Columns.Add("FulcrumID", Type.GetType("System.Int32"))
        mdtFulcrums.Columns.Add("State", Type.GetType("System.Int16"))
        mdtFulcrums.Columns.Add("AlwaysActive", Type.GetType("System.Boolean"))
        mdtFulcrums.Columns.Add("AccountName", Type.GetType("System.String"))
        mdtFulcrums.Columns.Add("Symbol", Type.GetType("System.String"))
        mdtFulcrums.Columns.Add("Country", Type.GetType("System.String"))
        mdtFulcrums.Columns.Add("Exchange", Type.GetType("System.String"))
        mdtFulcrums.Columns.Add("SymbolType", Type.GetType("System.Int16"))
        mdtFulcrums.Columns.Add("Periodicity", Type.GetType("System.Int16"))
        mdtFulcrums.Columns.Add("Compression", Type.GetType("System.Int16"))
        mdtFulcrums.Columns.Add("DateActivated", Type.GetType("System.DateTime"))
        mdtFulcrums.Columns.Add("DateExpired", Type.GetType("System.DateTime"))
        mdtFulcrums.Columns.Add("Quantity", Type.GetType("System.Single"))
        mdtFulcrums.Columns.Add("OrderAction", Type.GetType("System.Int16"))
        mdtFulcrums.Columns.Add("TradePlan", Type.GetType("System.String"))
        mdtFulcrums.Columns.Add("PeriodsActive", Type.GetType("System.Int32"))
        mdtFulcrums.Columns.Add("PeriodsRemaining", Type.GetType("System.Int32"))
        mdtFulcrums.Columns.Add("ReActivateCount", Type.GetType("System.Int32"))

        ptrColumnKeys(0) = mdtFulcrums.Columns("FulcrumID")
        ' Setting FulcrumID as the primary key makes the table reject a second row with the same
        ' ID.
        mdtFulcrums.PrimaryKey = ptrColumnKeys
    End Sub

    Private Sub InitializeGrids(ByVal oINI As PelviLix.CIni)
        ' Nine default column widths per grid, passed to LoadGrid along with the INI.
        Dim ptrDefActiveWidths() As Integer = {100, 50, 140, 50, 70, 50, 100, 110, 110}
        Dim ptrDefExpiredWidths() As Integer = {100, 50, 140, 50, 70, 140, 80, 100, 110}

        'Setup formatting for the fulcrums grid
        PelviLix.CGrid.InitGrid(tdbActiveFulcrums)
        PelviLix.CGrid.InitGrid(tdbExpiredFulcrums)

        'Load fulcrums grid
        PelviLix.CGrid.LoadGrid(oINI, tdbActiveFulcrums, ptrDefActiveWidths)
        PelviLix.CGrid.LoadGrid(oINI, tdbExpiredFulcrums, ptrDefExpiredWidths)

        moGridActiveFulcrums = New PelviLix.CGrid(tdbActiveFulcrums, PelviLix.CGrid.enuMultiSelect.SingleSelect, True)
        moGridExpiredFulcrums = New PelviLix.CGrid(tdbExpiredFulcrums, PelviLix.CGrid.enuMultiSelect.SingleSelect, True)

        moGridActiveFulcrums.PageOneRow = True
        moGridExpiredFulcrums.PageOneRow = True

        'Turn off marquee & col selection
        tdbActiveFulcrums.MarqueeStyle = MarqueeEnum.NoMarquee
        tdbExpiredFulcrums.MarqueeStyle = MarqueeEnum.NoMarquee
        tdbActiveFulcrums.AllowColSelect = False
        tdbExpiredFulcrums.AllowColSelect = False

        'Change the numeric format to "formatted event" for:
        '   1. Active Fulcrum State, Order Action and Periods Remaining
        '   2. Expired Fulcrum Periods Active and Order Action
        tdbActiveFulcrums.Splits(0).DisplayColumns("State").DataColumn.NumberFormat = "FormatText Event"
        tdbActiveFulcrums.Splits(0).DisplayColumns("Order Action").DataColumn.NumberFormat = "FormatText Event"
        tdbActiveFulcrums.Splits(0).DisplayColumns("Periods Remaining").DataColumn.NumberFormat = "FormatText Event"
        tdbExpiredFulcrums.Splits(0).DisplayColumns("Periods Active").DataColumn.NumberFormat = "FormatText Event"
        tdbExpiredFulcrums.Splits(0).DisplayColumns("Order Action").DataColumn.NumberFormat = "FormatText Event"

        ' Binding comes last, after formats and layout are set, so the grids first render the
        ' views with their filters and sorts already applied.
        tdbActiveFulcrums.SetDataBinding(mdvActiveFulcrums, "", True)
        tdbExpiredFulcrums.SetDataBinding(mdvExpiredFulcrums, "", True)
    End Sub

#Region "GridClickEventArgs"
    ''' <summary>
    ''' Carries the identity of the double-clicked row's symbol and chart settings to
    ''' OnGridDoubleClick handlers. bValidClick reports whether a row was selected.
    ''' </summary>
    Friend Structure GridClickEventArgs
        Public ReadOnly sSymbol As String
        Public ReadOnly sCountry As String
        Public ReadOnly sExchange As String
        Public ReadOnly nSymbolType As CallaRo.enuSymbolType
        Public ReadOnly nPeriodicity As CallaRo.enuPeriodicity
        Public ReadOnly nCompression As Short
        Public ReadOnly bValidClick As Boolean

        Friend Sub New(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As CallaRo.enuSymbolType, ByVal nPeriodicity As CallaRo.enuPeriodicity, ByVal nCompression As Short, ByVal bValidClick As Boolean)
            Me.sSymbol = sSymbol
            Me.sCountry = sCountry
            Me.sExchange = sExchange
            Me.nSymbolType = nSymbolType
            Me.nPeriodicity = nPeriodicity
            Me.nCompression = nCompression
            Me.bValidClick = bValidClick
        End Sub
    End Structure
#End Region

End Class
