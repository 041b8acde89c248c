' Shows alerts in two grids, one for pending alerts and one for triggered alerts, and reports what
' the user does to the hosting form through events. Each grid is bound to a DataView over its own
' DataTable, and both tables share one schema keyed on AlertID. The host calls Initialize first,
' because it builds the tables, the views and the grid bindings. The host then feeds alerts
' through AddAlert, UpdateAlert and RemoveAlert, and it handles the add, edit, delete and
' double-click events. Terminate runs last: it saves the grid layout and sort order to the INI
' object and then releases the tables and views.
#Region "Imports..."
Imports PelviLix
Imports CallaRo
Imports CALMEVIA
Imports QuariRex
Imports C1.Win.C1TrueDBGrid
Imports System.Collections

#End Region

Friend Class ctlAlerts
    Inherits ctlBase

    'Transfer Event Parameters
    Friend Structure GridClickEventArgs
        ''' <summary>
        ''' These values are copied from the double-clicked row and carried to OnGridDoubleClick
        ''' handlers, so a host can open the matching symbol with its periodicity and compression.
        ''' </summary>
        Public ReadOnly sSymbol As String
        Public ReadOnly sCountry As String
        Public ReadOnly sExchange As String
        Public ReadOnly nSymbolType As enuSymbolType
        Public ReadOnly nPeriodicity As enuPeriodicity
        Public ReadOnly nCompression As Short
        ''' <summary>
        ''' Both double-click handlers build this from the same SelectedRows.Count &gt; 0 test that
        ''' guards the call, so it is True whenever the event is raised.
        ''' </summary>
        Public ReadOnly bValidClick As Boolean
#Region "GridClickEventArgs Constructor..."
        Friend Sub New(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String,
         ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity,
         ByVal nCompression As Short, ByVal bValidClick As Boolean)

            Me.sSymbol = sSymbol
            Me.sCountry = sCountry
            Me.sExchange = sExchange
            Me.nSymbolType = nSymbolType
            Me.nPeriodicity = nPeriodicity
            Me.nCompression = nCompression
            Me.bValidClick = bValidClick
        End Sub
#End Region
    End Structure

    '***********************************************************************************************
    '*  INI File Tokens
    '***********************************************************************************************
    Private Const INI_SECTION_SETTINGS As String = "HistPositions Control Settings"
    ''' <summary>
    ''' These are the keys under which each view's Sort expression is stored. They are read in
    ''' Initialize and written back in Terminate.
    ''' </summary>
    Private Const INI_ITEM_ACTIVE_ALERTS_SORT As String = "Active Alerts Sort"
    Private Const INI_ITEM_TRIG_ALERTS_SORT As String = "Triggered Alerts Sort"

    ''' <summary>
    ''' This is the display text for the Boolean Direction column. True maps to the "below" text and
    ''' False to the "above" text in GridFormatText.
    ''' </summary>
    Private Const DIRECTION_BELOW As String = "At or Below (<=)"
    Private Const DIRECTION_ABOVE As String = "At or Above (>=)"

    ''' <summary>
    ''' The control never changes alert data itself. Add, edit and delete only raise these events,
    ''' and the host is expected to call AddAlert, UpdateAlert or RemoveAlert in response.
    ''' </summary>
    Friend Event OnGridDoubleClick(ByVal sender As Object, ByVal e As GridClickEventArgs)
    Friend Event OnAddAlert()
    Friend Event OnEditAlert(ByVal nAlertID As Integer)
    Friend Event OnDeleteAlert(ByVal nAlertID As Integer)

    ''' <summary>
    ''' These are wrappers around the two TrueDBGrid controls. They are created in InitializeGrids
    ''' and handle selection behaviour; both are set to Nothing in Terminate.
    ''' </summary>
    Private WithEvents moGridActiveAlerts As CGrid
    Private WithEvents moGridTrigAlerts As CGrid

    ''' <summary>
    ''' Pending alerts go in the active table and every other status goes in the triggered table.
    ''' The triggered table also has a Time column.
    ''' </summary>
    Private mdtActiveAlerts As DataTable
    Private mdtTrigAlerts As DataTable

    ''' <summary>
    ''' The grids are bound to these views, not to the tables, so the row indices the grids report
    ''' are positions in the sorted view.
    ''' </summary>
    Private mdvActiveAlerts As dataView
    Private mdvTrigAlerts As dataView

#Region "ctlAlerts - Constructor..."
    Public Sub New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub
#End Region
#Region "TranslateForm..."
    Protected Overrides Sub TranslateForm()
        mnuAddAlert.Text = TL("Add Alert")
        mnuEditAlert.Text = TL("Edit Alert")
        mnuDeleteActiveAlert.Text = TL("Delete Alert")
        mnuDeleteTrigAlert.Text = TL("Delete Alert(s)")
    End Sub
#End Region

#Region "Header Click..."
    Private Sub tdbActiveAlerts_HeadClick(ByVal sender As Object, ByVal e As ColEventArgs) _
      Handles tdbActiveAlerts.HeadClick

        ' Passing -1 to SelectRow clears the selection on a header click, so after the grid
        ' re-sorts, no selection points at a row that has moved.
        moGridActiveAlerts.SelectRow(-1)
    End Sub
    Private Sub tdbTrigAlerts_HeadClick(ByVal sender As Object, ByVal e As ColEventArgs) _
      Handles tdbTrigAlerts.HeadClick

        moGridTrigAlerts.SelectRow(-1)
    End Sub
#End Region
#Region "Mouse Click..."
    Private Sub tdbActiveAlerts_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) _
     Handles tdbActiveAlerts.MouseUp

        ' The menu opens on any right-click, but Edit and Delete are hidden when nothing is
        ' selected, which leaves only Add Alert.
        If (e.Button = MouseButtons.Right) Then
            mnuEditAlert.Visible = (tdbActiveAlerts.SelectedRows.Count > 0)
            mnuDeleteActiveAlert.Visible = (tdbActiveAlerts.SelectedRows.Count > 0)
            mnuActiveAlerts.Show(Me.tdbActiveAlerts, New Drawing.Point(e.X, e.Y))
        End If
    End Sub
    Private Sub tdbTrigAlerts_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) _
     Handles tdbTrigAlerts.MouseUp

        ' An empty triggered list gets no menu at all, and a non-empty list shows the menu only
        ' when at least one row is selected.
        If (mdvTrigAlerts.Count = 0) Then Exit Sub

        If (e.Button = MouseButtons.Right) Then
            If (tdbTrigAlerts.SelectedRows.Count > 0) Then
                mnuTrigAlerts.Show(tdbTrigAlerts, New Drawing.Point(e.X, e.Y))
            End If
        End If
    End Sub
#End Region
#Region "Grid FormatText..."
    Private Sub tdbActiveAlerts_FormatText(ByVal sender As Object, ByVal e As FormatTextEventArgs) _
     Handles tdbActiveAlerts.FormatText
        ' FormatText can fire for row numbers outside the view, so out-of-range rows are skipped
        ' before the view is indexed.
        If (e.Row < 0) Or (e.Row >= mdvActiveAlerts.Count) Then Exit Sub
        GridFormatText(sender, e, mdvActiveAlerts)
    End Sub
    Private Sub tdbTrigAlerts_FormatText(ByVal sender As Object, ByVal e As FormatTextEventArgs) _
     Handles tdbTrigAlerts.FormatText
        If (e.Row < 0) Or (e.Row >= mdvTrigAlerts.Count) Then Exit Sub
        GridFormatText(sender, e, mdvTrigAlerts)
    End Sub
    ''' <summary>
    ''' This handler is reached only for columns whose NumberFormat is "FormatText Event", which
    ''' InitializeGrids sets on Direction and Item. It replaces the stored numeric or Boolean value
    ''' with readable text for either grid.
    ''' </summary>
    Private Sub GridFormatText(ByVal sender As Object, ByVal e As FormatTextEventArgs, ByVal dvDataView As DataView)
        Dim sFieldName As String
        Dim bDirection As Boolean
        Dim nItem As IAlertManager.enuAlertType

        sFieldName = e.Column.DataField
        If (StrComp(sFieldName, "Direction", CompareMethod.Text) = 0) Then
            bDirection = dvDataView.Item(e.Row)(sFieldName)
            nItem = dvDataView.Item(e.Row)("Item")

            ' For alert types tied to positions, orders or WI changes, Direction has no meaning.
            ' For example, a PositionHit row with Direction True shows "Not Used" instead of "At
            ' or Below (<=)".
            Select Case nItem
                Case CallaRo.IAlertManager.enuAlertType.PositionHit,
                        CallaRo.IAlertManager.enuAlertType.WIChange,
                        CallaRo.IAlertManager.enuAlertType.OrderExecuted,
                        CallaRo.IAlertManager.enuAlertType.OrderRejected,
                        CallaRo.IAlertManager.enuAlertType.PositionExecuted,
                        CallaRo.IAlertManager.enuAlertType.PositionActionCompleted,
                        CallaRo.IAlertManager.enuAlertType.PositionEditCompleted
                    e.Value = TL("Not Used")

                Case Else
                    If (bDirection) Then
                        e.Value = TL(DIRECTION_BELOW)
                    Else
                        e.Value = TL(DIRECTION_ABOVE)
                    End If

            End Select

        ElseIf (StrComp(sFieldName, "Item", CompareMethod.Text) = 0) Then
            ' The column holds the alert type as an Int16, and its text comes from
            ' CAlertUtil.AlertTypeName.
            nItem = dvDataView.Item(e.Row)(sFieldName)
            e.Value = CAlertUtil.AlertTypeName(nItem)
        End If
    End Sub
#End Region
#Region "Grid Double Click..."
    Private Sub tdbActiveAlerts_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) _
     Handles tdbActiveAlerts.DoubleClick

        Dim nIndex As Integer

        If (Me.tdbActiveAlerts.SelectedRows.Count > 0) Then

            Dim sSymbol As String
            Dim sCountry As String
            Dim sExchange As String
            Dim nSymbolType As enuSymbolType
            Dim nPeriodicity As enuPeriodicity
            Dim nCompression As Short

            ' Only the first selected row is used. Its index addresses mdvActiveAlerts because the
            ' grid is bound to that view.
            nIndex = Me.tdbActiveAlerts.SelectedRows(0)

            sSymbol = CStr(mdvActiveAlerts(nIndex).Item("Symbol"))
            ' A row whose symbol equals CAlertUtil.AllSymbols is not a single instrument, so no
            ' double-click event is raised for it.
            If (sSymbol = CAlertUtil.AllSymbols) Then Exit Sub
            sCountry = CStr(mdvActiveAlerts(nIndex).Item("Country"))
            sExchange = CStr(mdvActiveAlerts(nIndex).Item("Exchange"))
            nSymbolType = CType(mdvActiveAlerts(nIndex).Item("SymbolType"), enuSymbolType)
            nPeriodicity = CType(mdvActiveAlerts(nIndex).Item("Periodicity"), enuPeriodicity)
            nCompression = CType(mdvActiveAlerts(nIndex).Item("Compression"), Int16)

            RaiseEvent OnGridDoubleClick(Me, New GridClickEventArgs(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, (Me.tdbActiveAlerts.SelectedRows.Count > 0)))
        End If
    End Sub
    Private Sub tdbTrigAlerts_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) _
     Handles tdbTrigAlerts.DoubleClick

        Dim nIndex As Integer
        If (Me.tdbTrigAlerts.SelectedRows.Count > 0) Then

            Dim sSymbol As String
            Dim sCountry As String
            Dim sExchange As String
            Dim nSymbolType As enuSymbolType
            Dim nPeriodicity As enuPeriodicity
            Dim nCompression As Short

            ' This follows the same rules as the pending grid: the first selected row, a
            ' view-relative index, and no event for an all-symbols alert.
            nIndex = tdbTrigAlerts.SelectedRows(0)

            sSymbol = CStr(mdvTrigAlerts(nIndex).Item("Symbol"))
            If (sSymbol = CAlertUtil.AllSymbols) Then Exit Sub
            sCountry = CStr(mdvTrigAlerts(nIndex).Item("Country"))
            sExchange = CStr(mdvTrigAlerts(nIndex).Item("Exchange"))
            nSymbolType = CType(mdvTrigAlerts(nIndex).Item("SymbolType"), enuSymbolType)
            nPeriodicity = CType(mdvTrigAlerts(nIndex).Item("Periodicity"), enuPeriodicity)
            nCompression = CType(mdvTrigAlerts(nIndex).Item("Compression"), Int16)

            RaiseEvent OnGridDoubleClick(Me, New GridClickEventArgs(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, (Me.tdbTrigAlerts.SelectedRows.Count > 0)))
        End If
    End Sub
#End Region
#Region "Alerts Context Popup Menu..."
    Private Sub mnuAddAlert_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
     Handles mnuAddAlert.Click
        RaiseEvent OnAddAlert()
    End Sub
    Private Sub mnuEditAlert_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
     Handles mnuEditAlert.Click

        Dim nIndex As Integer
        Dim nAlertID As Integer

        If (Me.tdbActiveAlerts.SelectedRows.Count > 0) Then
            nIndex = Me.tdbActiveAlerts.SelectedRows(0)
            ' The AlertID is taken from the view row at the selected position, so the host
            ' receives the key, not a position that a re-sort could change.
            nAlertID = CInt(mdvActiveAlerts.Item(nIndex).Item("AlertID"))
            RaiseEvent OnEditAlert(nAlertID)
        End If
    End Sub
    Private Sub mnuDeleteActiveAlert_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
     Handles mnuDeleteActiveAlert.Click

        Dim nIndex As Integer
        Dim nAlertID As Integer

        If (Me.tdbActiveAlerts.SelectedRows.Count > 0) Then
            nIndex = Me.tdbActiveAlerts.SelectedRows(0)
            ' The index is checked against the view count before it is read, so a stale selection
            ' after rows were removed raises nothing.
            If (nIndex < mdvActiveAlerts.Count) Then
                nAlertID = CInt(mdvActiveAlerts.Item(nIndex).Item("AlertID"))
                RaiseEvent OnDeleteAlert(nAlertID)
            End If
        End If
    End Sub
    ''' <summary>
    ''' The triggered grid allows extended multi-selection, so this handler can delete several
    ''' alerts in one action.
    ''' </summary>
    Private Sub mnuDeleteTrigAlert_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
     Handles mnuDeleteTrigAlert.Click

        Dim nAlertID As Integer
        Dim laAlerts As New ArrayList

        Dim anIndices() As Integer = Nothing
        Dim n As Integer

        ' The index array is grown one slot at a time. With no selection it stays Nothing, which
        ' the following test catches.
        For n = 0 To tdbTrigAlerts.SelectedRows.Count - 1
            ReDim Preserve anIndices(n)
            anIndices(n) = tdbTrigAlerts.SelectedRows(n)
        Next n

        If (anIndices IsNot Nothing) AndAlso (anIndices.Length > 0) Then
            'Sort by descending order
            Array.Reverse(anIndices)

            Dim i As Integer
            For Each i In anIndices
                ' Indices at or beyond the view count are skipped.
                If (i < mdvTrigAlerts.Count) Then
                    nAlertID = CInt(mdvTrigAlerts.Item(i).Item("AlertID"))
                    laAlerts.Add(nAlertID)
                End If
            Next i

            ' Events are raised only after every ID has been read. If a handler removes rows from
            ' mdvTrigAlerts, the view shrinks and shifts, but the lookups have already been done.
            For Each nAlertID In laAlerts
                RaiseEvent OnDeleteAlert(nAlertID)
            Next nAlertID

        End If
    End Sub
#End Region
#Region "Initialize..."
    ''' <summary>
    ''' This sequence has to run in order. The tables must exist before views are created over them,
    ''' and the views must exist before InitializeGrids binds the grids to them. The sort is applied
    ''' last, to the bound views.
    ''' </summary>
    Friend Sub Initialize(ByVal oINI As CIni)
        InitializeDataTables()
        mdvActiveAlerts = New DataView(mdtActiveAlerts)
        mdvTrigAlerts = New DataView(mdtTrigAlerts)

        InitializeGrids(oINI)

        mdvActiveAlerts.Sort = oINI.LoadData(INI_SECTION_SETTINGS, INI_ITEM_ACTIVE_ALERTS_SORT, "[Symbol] Asc")
        mdvTrigAlerts.Sort = oINI.LoadData(INI_SECTION_SETTINGS, INI_ITEM_TRIG_ALERTS_SORT, "[Time] Asc")
        ' If the INI returns an empty or missing sort, the defaults are restored: pending alerts
        ' sort by Symbol and triggered alerts by Time.
        If (mdvActiveAlerts.Sort Is Nothing) OrElse (mdvActiveAlerts.Sort.Length = 0) Then mdvActiveAlerts.Sort = "[Symbol] Asc"
        If (mdvTrigAlerts.Sort Is Nothing) OrElse (mdvTrigAlerts.Sort.Length = 0) Then mdvTrigAlerts.Sort = "[Time] Asc"
        CDBUtils.SetSort(mdvActiveAlerts.Sort, tdbActiveAlerts)
        CDBUtils.SetSort(mdvTrigAlerts.Sort, tdbTrigAlerts)

    End Sub
#End Region
#Region "InitializeDataTables..."
    Private Sub InitializeDataTables()
        ' This one-element array is needed because DataTable.PrimaryKey takes an array of columns,
        ' even though the key here is only AlertID.
        Dim daCols(0) As DataColumn

        mdtActiveAlerts = New DataTable("ActiveAlerts")
        mdtActiveAlerts.Columns.Add("AlertID", Type.GetType("System.Int32"))
        mdtActiveAlerts.Columns.Add("Symbol", Type.GetType("System.String"))
        mdtActiveAlerts.Columns.Add("Country", Type.GetType("System.String"))
        mdtActiveAlerts.Columns.Add("Exchange", Type.GetType("System.String"))
        mdtActiveAlerts.Columns.Add("SymbolType", Type.GetType("System.Int16"))
        mdtActiveAlerts.Columns.Add("Periodicity", GetType(enuPeriodicity))
        mdtActiveAlerts.Columns.Add("Compression", GetType(Int16))
        mdtActiveAlerts.Columns.Add("Item", Type.GetType("System.Int16"))
        mdtActiveAlerts.Columns.Add("Direction", Type.GetType("System.Boolean"))
        mdtActiveAlerts.Columns.Add("Trigger", Type.GetType("System.Single"))
        mdtActiveAlerts.Columns.Add("Value", Type.GetType("System.Single"))
        mdtActiveAlerts.Columns.Add("Long Indicator", Type.GetType("System.String"))
        mdtActiveAlerts.Columns.Add("Short Indicator", Type.GetType("System.String"))
        daCols(0) = mdtActiveAlerts.Columns("AlertID")
        mdtActiveAlerts.PrimaryKey = daCols

        ' Clone copies the columns and the AlertID primary key but no rows. The triggered table
        ' therefore matches the active schema, with Time added after it.
        mdtTrigAlerts = mdtActiveAlerts.Clone()
        mdtTrigAlerts.Columns.Add("Time", Type.GetType("System.DateTime"))
    End Sub
#End Region
#Region "InitializeGrids..."
    Private Sub InitializeGrids(ByVal oINI As CIni)
        ' These width lists are passed to CGrid.LoadGrid. The triggered list has one more entry
        ' than the active list, matching the extra Time column.
        Dim nColSizesActive() As Integer = {65, 75, 100, 70, 80, 80, 80}
        Dim nColSizesTrig() As Integer = {65, 75, 100, 70, 40, 80, 80, 80}

        CGrid.InitGrid(tdbActiveAlerts)
        CGrid.InitGrid(tdbTrigAlerts)

        CGrid.LoadGrid(oINI, tdbActiveAlerts, nColSizesActive)
        CGrid.LoadGrid(oINI, tdbTrigAlerts, nColSizesTrig)

        ' The pending grid uses simple multi-select and the triggered grid uses extended
        ' multi-select, which allows the bulk delete in mnuDeleteTrigAlert_Click.
        moGridActiveAlerts = New CGrid(tdbActiveAlerts, CGrid.enuMultiSelect.flxMultiSelectSimple, True)
        moGridTrigAlerts = New CGrid(tdbTrigAlerts, CGrid.enuMultiSelect.flxMultiSelectExtended, True)
        moGridActiveAlerts.PageOneRow = True
        moGridTrigAlerts.PageOneRow = True

        tdbActiveAlerts.MarqueeStyle = MarqueeEnum.NoMarquee
        tdbTrigAlerts.MarqueeStyle = MarqueeEnum.NoMarquee
        tdbActiveAlerts.AllowColSelect = False
        tdbTrigAlerts.AllowColSelect = False
        ' In the TrueDBGrid library, the "FormatText Event" number format sends these columns
        ' through the FormatText handlers above, so Direction and Item are shown as text.
        tdbActiveAlerts.Splits(0).DisplayColumns("Direction").DataColumn.NumberFormat = "FormatText Event"
        tdbTrigAlerts.Splits(0).DisplayColumns("Direction").DataColumn.NumberFormat = "FormatText Event"
        tdbActiveAlerts.Splits(0).DisplayColumns("Item").DataColumn.NumberFormat = "FormatText Event"
        tdbTrigAlerts.Splits(0).DisplayColumns("Item").DataColumn.NumberFormat = "FormatText Event"
        tdbActiveAlerts.FetchRowStyles = True
        tdbTrigAlerts.FetchRowStyles = True
        tdbActiveAlerts.Splits(0).Caption = TL("Pending Alerts")
        tdbTrigAlerts.Splits(0).Caption = TL("Triggered Alerts")

        ' Binding comes last, after the columns have been configured and the views exist.
        tdbActiveAlerts.SetDataBinding(mdvActiveAlerts, "", True)
        tdbTrigAlerts.SetDataBinding(mdvTrigAlerts, "", True)
    End Sub
#End Region

#Region "Terminate..."
    ''' <summary>
    ''' Layout and sort are saved before anything is disposed, because the sort strings are read
    ''' from the live views. After this runs, every field is Nothing, and no other member of the
    ''' control may be called.
    ''' </summary>
    Friend Sub Terminate(ByVal oINI As CIni)
        CGrid.SaveGrid(oINI, tdbActiveAlerts)
        CGrid.SaveGrid(oINI, tdbTrigAlerts)

        oINI.SaveData(INI_SECTION_SETTINGS, INI_ITEM_ACTIVE_ALERTS_SORT, mdvActiveAlerts.Sort)
        oINI.SaveData(INI_SECTION_SETTINGS, INI_ITEM_TRIG_ALERTS_SORT, mdvTrigAlerts.Sort)

        mdtActiveAlerts.Dispose()
        mdtTrigAlerts.Dispose()
        mdvActiveAlerts.Dispose()
        mdvTrigAlerts.Dispose()
        mdtActiveAlerts = Nothing
        mdtTrigAlerts = Nothing
        mdvActiveAlerts = Nothing
        mdvTrigAlerts = Nothing
        moGridActiveAlerts = Nothing
        moGridTrigAlerts = Nothing
    End Sub
#End Region

#Region "AddAlert..."
    ''' <summary>
    ''' Any existing row with the same AlertID is removed from both tables first. This keeps the
    ''' primary key unique and moves an alert whose status has changed out of its old table.
    ''' </summary>
    Friend Sub AddAlert(ByVal oAlert As IAlert)

        Dim row As DataRow

        RemoveAlert(oAlert.AlertID)
        ' Only a Pending status goes to the active table. Every other status goes to the triggered
        ' table.
        If (oAlert.Status = IAlertManager.enuAlertStatus.Pending) Then
            row = mdtActiveAlerts.NewRow
        Else
            row = mdtTrigAlerts.NewRow
        End If

        row.Item("AlertID") = oAlert.AlertID
        row.Item("Symbol") = oAlert.Symbol
        row.Item("Country") = oAlert.Country
        row.Item("Exchange") = oAlert.Exchange
        row.Item("SymbolType") = oAlert.SymbolType
        row.Item("Periodicity") = oAlert.Periodicity
        row.Item("Compression") = oAlert.Compression
        row.Item("Item") = oAlert.RTField
        row.Item("Direction") = oAlert.DirectionBelow
        row.Item("Trigger") = oAlert.Limit
        row.Item("Value") = oAlert.RTValueHit
        row.Item("Long Indicator") = oAlert.LongIndicator
        row.Item("Short Indicator") = oAlert.ShortIndicator

        If (oAlert.Status = IAlertManager.enuAlertStatus.Pending) Then
            mdtActiveAlerts.Rows.Add(row)
        Else
            ' Time is set only in this branch because only the triggered table has that column.
            row.Item("Time") = oAlert.DateHit
            mdtTrigAlerts.Rows.Add(row)
        End If
    End Sub
#End Region
#Region "UpdateAlert..."
    Friend Sub UpdateAlert(ByVal oAlert As IAlert)

        ' AddAlert calls RemoveAlert again, so the row is removed twice. The second removal finds
        ' nothing and deletes nothing.
        RemoveAlert(oAlert.AlertID)
        AddAlert(oAlert)
        ' Both grids are asked to update their row selections, because the alert may have moved
        ' from one grid to the other.
        moGridActiveAlerts.UpdateRowSelections(True)
        moGridTrigAlerts.UpdateRowSelections(True)
    End Sub
#End Region
#Region "RemoveAlert..."
    ''' <summary>
    ''' Temporary views are used so the row can be found without changing the bound views' sort or
    ''' filter. Because AlertID is the primary key, each table holds at most one match. For example,
    ''' an ID of 42 gives the filter "[AlertID] = 42", and the single matching row is deleted
    ''' through the view from whichever table has it.
    ''' </summary>
    Friend Sub RemoveAlert(ByVal nAlertID As Integer)

        Dim dvActive As New DataView(mdtActiveAlerts)
        Dim dvTrig As New DataView(mdtTrigAlerts)

        dvActive.RowFilter = "[AlertID] = " & nAlertID
        ' Both tables share the AlertID column, so the same filter string works on the triggered
        ' view.
        dvTrig.RowFilter = dvActive.RowFilter

        If (dvActive.Count > 0) Then dvActive.Delete(0)
        If (dvTrig.Count > 0) Then dvTrig.Delete(0)

        ' Only the temporary views are disposed. The rows they deleted were removed from the
        ' underlying tables.
        dvActive.Dispose()
        dvTrig.Dispose()
    End Sub
#End Region

End Class
