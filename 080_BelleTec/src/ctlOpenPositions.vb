' Shows a trading account's open positions in three linked grids: an optional grouping grid, a
' positions grid and a transactions grid, each bound to a DataView over its own DataTable.
' Initialize must run first: it builds the tables and views, restores saved sorts and grid
' layouts, captures the grids' scroll bars and applies the display mode. ChangeAccount then sets
' the account filter, and Terminate saves settings and releases everything. Positions arrive
' through the add, update and remove methods, which edit the tables and then rebuild or retotal
' the grouping rows from the positions table. Selecting a row in one grid filters the grid below
' it, and user actions go out as events or as direct calls on the broker and trade plan manager.
Option Strict Off
Option Explicit On

Imports System.Globalization
Imports PelviLix
Imports PelviLix.modUtilityMain
Imports PelviLix.modDBUtils
Imports PelviLix.modOptionsUtils
Imports PelviLix.CTradeStats
Imports CallaRo
Imports PelviLix.COrderUtils
Imports QuariRex.CCustomSort

''' <summary>
''' Derives from ctlBase, whose TranslateForm is overridden below; all table, view and grid state
''' lives in the fields that follow and is usable only between Initialize and Terminate.
''' </summary>
Friend Class ctlOpenPositions
    Inherits ctlBase
#Region " Events "
    ''' <summary>
    ''' Raised by the Open Position button and its menu item with the current account name and False
    ''' for the historical flag.
    ''' </summary>
    Friend Event OnOpenPosition(ByVal sAccountName As String, ByVal bHistorical As Boolean)
    ''' <summary>
    ''' Carries a new position object filled from the selected grid row, not an object taken from
    ''' the broker.
    ''' </summary>
    Friend Event OnEditPosition(ByVal oPosition As IPosition, ByVal bHistorical As Boolean)
    ''' <summary>
    ''' Carries the five key fields of the selected position row plus its manager ID.
    ''' </summary>
    Friend Event OnClosePosition(ByVal sAccountName As String, ByVal sManagerID As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Friend Event OnCloseAllPositions()
    ''' <summary>
    ''' Raised from the context menu with the account last passed to ChangeAccount.
    ''' </summary>
    Friend Event OnCloseAllPositionsByAcct(ByVal sAccountName As String)
    Friend Event OnPositionUpdated(ByVal oPosition As IPosition, ByVal bHistorical As Boolean)
    Friend Event OnPositionRemoved(ByVal oPosition As IPosition, ByVal bHistorical As Boolean, ByVal bConfirm As Boolean)
    ''' <summary>
    ''' Raised on double-click with the selected row's key fields.
    ''' </summary>
    Friend Event OnChartSymbol(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
#End Region
#Region " Variables and Constants "
    ''' <summary>
    ''' INI section and keys under which Terminate saves the three view sorts; Initialize reads back
    ''' the positions and transactions keys.
    ''' </summary>
    Private Const INI_SECTION_SETTINGS As String = "OpenPositions Control Settings"
    Private Const INI_ITEM_OPEN_GROUPINGS_SORT As String = "OpenPositions Grouping Sort"
    Private Const INI_ITEM_OPEN_POSITIONS_SORT As String = "OpenPositions Sort"
    Private Const INI_ITEM_OPEN_TRANSACTIONS_SORT As String = "OpenPositions Transactions Sort"
    
    ''' <summary>
    ''' Table names; GROUPINGS_TABLE also names the grouping table's key column, which holds the
    ''' basket ID, throttle ID or underlier symbol depending on the display mode.
    ''' </summary>
    Private Const GROUPINGS_TABLE As String = "Grouping"
    Private Const POSITIONS_TABLE As String = "Positions"
    Private Const TRANSACTIONS_TABLE As String = "Transactions"

    ''' <summary>
    ''' CGrid wrappers around the three grids, created in InitializeGrids; their SelectionChanged
    ''' events drive the filtering from one grid to the next.
    ''' </summary>
    Private WithEvents moGridGrouping As CGrid
    Private WithEvents moGridPositions As CGrid
    Private WithEvents moGridTransactions As CGrid
    ''' <summary>
    ''' Scroll bars taken from the grids' child controls in Initialize so their Scroll events can
    ''' record positions.
    ''' </summary>
    Private WithEvents moPHScrollBar As HScrollBar
    Private WithEvents moPVScrollBar As VScrollBar
    Private WithEvents moTHScrollBar As HScrollBar
    Private WithEvents moTVScrollBar As VScrollBar

    Private moBroker As IBrokerClient
    Private moOTUtility As IOTUtility
    Private moTradePlanManager As ITradePlanManager
    ''' <summary>
    ''' Each table is wrapped by one view and the grids bind to the views, so a selected row index
    ''' refers to a view position under the current filter and sort, not to a table row.
    ''' </summary>
    Private mdtGrouping As DataTable
    Private mdvGrouping As DataView
    Private mdtPositions As DataTable
    Private mdvPositions As DataView
    Private mdtTransactions As DataTable
    Private mdvTransactions As DataView
    Private moCustomSort As QuariRex.CCustomSort
    ''' <summary>
    ''' Set by ChangeAccount and used in the account filters and in every close request.
    ''' </summary>
    Private msAccountName As String
    ''' <summary>
    ''' When set, opening and editing positions are hidden or disabled and the Fees column is shown.
    ''' </summary>
    Private mbVirtualBroker As Boolean
    ''' <summary>
    ''' Scroll positions recorded by the Scroll handlers; the positions and transactions vertical
    ''' values are written back after table edits so the grids do not jump.
    ''' </summary>
    Private mnGVScrollValue As Integer
    Private mnGHScrollValue As Integer
    Private mnPVScrollValue As Integer
    Private mnPHScrollValue As Integer
    Private mnTVScrollValue As Integer
    Private mnTHScrollValue As Integer
#End Region
#Region " Public Methods "
    ''' <summary>
    ''' InitializeComponent builds the designer controls; none of the tables, views or grid wrappers
    ''' exist until Initialize runs.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub
#End Region
#Region " Translation "
    ''' <summary>
    ''' Sets the button captions and the positions grid tooltip, each text passed through TL.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        cmdOpenPosition.Text = TL("&Open Position")
        cmdEditPosition.Text = TL("&Edit Position")
        cmdClosePosition.Text = TL("&Close Position")
        ttMain.SetToolTip(tdbOpenPositions, TL("Open Positions"))
    End Sub
#End Region
#Region " Control Events "
    ''' <summary>
    ''' Repaints the positions grid when this control becomes visible or hidden.
    ''' </summary>
    Private Sub ctlOpenPositions_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        tdbOpenPositions.Refresh()
    End Sub
#End Region
#Region " Button Events "
    Private Sub cmdOpenPosition_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOpenPosition.Click, mnuPositionsOpen.Click
        RaiseEvent OnOpenPosition(msAccountName, False)
    End Sub
    ''' <summary>
    ''' Rebuilds a position from the selected row of mdvPositions and hands it to OnEditPosition;
    ''' with no selection the user is asked to pick one.
    ''' </summary>
    Private Sub cmdEditPosition_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEditPosition.Click, mnuPositionsEdit.Click
        Dim oForm As frmNewPosition
        Dim oPosition As IPosition
        Dim nRow As Integer

        oForm = New frmNewPosition

        If tdbOpenPositions.SelectedRows.Count > 0 Then
            ' SelectedRows holds a view index, so the values read are those of the row shown under
            ' the current filter and sort.
            nRow = tdbOpenPositions.SelectedRows(0)
            oPosition = New QuariRex.CPosition
            oPosition.Symbol = mdvPositions(nRow).Item("Symbol")
            oPosition.Country = mdvPositions(nRow).Item("Country")
            oPosition.Exchange = mdvPositions(nRow).Item("Exchange")
            oPosition.SymbolType = CType(mdvPositions(nRow).Item("SymbolType"), enuSymbolType)
            oPosition.AccountName = mdvPositions(nRow).Item("Account Name")
            ' Entry Date is a DateTime column, so CDate only unboxes the stored value.
            oPosition.EntryDate = CDate(mdvPositions(nRow).Item("Entry Date"))
            oPosition.EntryPrice = mdvPositions(nRow).Item("Entry Price")
            oPosition.ManagerID = mdvPositions(nRow).Item("ManagerID")

            RaiseEvent OnEditPosition(oPosition, False)
        Else
            MsgBox(TL("Select a position to edit."), MsgBoxStyle.Information, TL("Edit Position"))
        End If
    End Sub
    ''' <summary>
    ''' Reads the key fields and manager ID of the selected row and raises OnClosePosition; the
    ''' control does not close anything itself.
    ''' </summary>
    Private Sub cmdClosePosition_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClosePosition.Click, mnuPositionsClose.Click
        Dim nRow As Integer
        Dim sAccountName As String
        Dim sSymbol As String
        Dim sCountry As String
        Dim sExchange As String
        Dim nSymbolType As enuSymbolType
        Dim sManagerID As String

        If tdbOpenPositions.SelectedRows.Count > 0 Then
            nRow = tdbOpenPositions.SelectedRows(0)

            sManagerID = mdvPositions(nRow).Item("ManagerID")
            sSymbol = mdvPositions(nRow).Item("Symbol")
            sAccountName = mdvPositions(nRow).Item("Account Name")
            sCountry = mdvPositions(nRow).Item("Country")
            sExchange = mdvPositions(nRow).Item("Exchange")
            ' SymbolType is stored as Int16 and becomes the enum through implicit conversion under
            ' Option Strict Off.
            nSymbolType = mdvPositions(nRow).Item("SymbolType")

            RaiseEvent OnClosePosition(sAccountName, sManagerID, sSymbol, sCountry, sExchange, nSymbolType)
        Else
            MsgBox(TL("Select a position to close."), MsgBoxStyle.Information, TL("Close Position"))
        End If
    End Sub
#End Region
#Region " Menu Events "
    ''' <summary>
    ''' This item is offered in the context menu only while Display All is checked and the view has
    ''' rows.
    ''' </summary>
    Private Sub mnuPositionsCloseAllByAcct_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPositionsCloseAllByAcct.Click
        RaiseEvent OnCloseAllPositionsByAcct(msAccountName)
    End Sub
    ''' <summary>
    ''' Closes the basket whose ID is the Grouping value of the single selected grouping row; zero
    ''' or several selected rows are refused with a message.
    ''' </summary>
    Private Sub mnuCloseBasket_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCloseBasket.Click
        Dim nRow As Integer
        Dim sBasketID As String

        If tdbOPGrouping.SelectedRows.Count <> 1 Then
            MsgBox(TL("Select one basket to close."), MsgBoxStyle.Information, TL("Close Basket"))
            Exit Sub
        End If

        nRow = tdbOPGrouping.SelectedRows(0)
        sBasketID = mdvGrouping(nRow).Item(GROUPINGS_TABLE)
        ' The first argument is False here and True in mnuCloseAllBaskets_Click, which passes a
        ' fixed label instead of an ID.
        moTradePlanManager.CloseBasket(False, sBasketID, msAccountName)
    End Sub

    Private Sub mnuCloseAllBaskets_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCloseAllBaskets.Click
        moTradePlanManager.CloseBasket(True, "All Baskets", msAccountName)
    End Sub

    ''' <summary>
    ''' Asks for confirmation, then asks the broker to close the whole position on the selected
    ''' row's underlier; when the call returns False, sMsg is shown as the error.
    ''' </summary>
    Private Sub mnuCloseOptionTrade_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCloseOptionTrade.Click
        Dim nRow As Integer
        Dim sMsg As String

        If tdbOPGrouping.SelectedRows.Count <> 1 Then
            MsgBox(TL("Select a position to close."), MsgBoxStyle.Information, TL("Close Option Position"))
            Exit Sub
        End If
        nRow = tdbOPGrouping.SelectedRows(0)

        ' The prompt inserts the underlier symbol in place of %1.
        If MsgBoxResult.Yes <> MsgBox(TL("Are you sure you want to close the positions for '%1'?", CStr(mdvGrouping(nRow).Item("UnderlierSymbol"))), MsgBoxStyle.YesNo, TL("Confirm Position Closure")) Then
            Exit Sub
        End If

        If Not moBroker.CloseEntirePosition(msAccountName, mdvGrouping(nRow).Item("UnderlierSymbol"), mdvGrouping(nRow).Item("UnderlierCountry"), mdvGrouping(nRow).Item("UnderlierExchange"), mdvGrouping(nRow).Item("UnderlierSymbolType"), False, sMsg) Then
            MsgBox(sMsg, MsgBoxStyle.OkOnly, "Error")
        End If

    End Sub

    ''' <summary>
    ''' Closes every underlier listed in the grouping view after one confirmation; each failure
    ''' shows its own message and the loop goes on to the next row.
    ''' </summary>
    Private Sub mnuCloseAllOptionTrades_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCloseAllOptionTrades.Click
        Dim sMsg As String = ""
        Dim sUnderlierList As String = ""
        Dim nRow As Integer

        ' Guards the Substring below: with no rows the list would be empty and trimming two
        ' characters from it would throw.
        If mdvGrouping.Count = 0 Then
            MsgBox("No symbols to close", MsgBoxStyle.OkOnly, "No symbols to close")
            Exit Sub
        End If

        For nRow = 0 To mdvGrouping.Count - 1
            sUnderlierList = sUnderlierList & mdvGrouping(nRow).Item("UnderlierSymbol") & ", "
        Next
        ' Drops the trailing separator, e.g. "ABC, XYZ, " becomes "ABC, XYZ".
        sUnderlierList = sUnderlierList.Substring(0, sUnderlierList.Length - 2)

        ' Only Yes proceeds; No and Cancel both exit.
        If MsgBoxResult.Yes <> MsgBox(TL("Are you sure you want to close all the positions for '%1'?", sUnderlierList), MsgBoxStyle.YesNoCancel, TL("Confirm Position Closure")) Then
            Exit Sub
        End If
        ' Walks mdvGrouping, so only the groups of the account set by ChangeAccount are closed, in
        ' the view's current order.
        For nRow = 0 To mdvGrouping.Count - 1
            If Not moBroker.CloseEntirePosition(msAccountName, mdvGrouping(nRow).Item("UnderlierSymbol"), mdvGrouping(nRow).Item("UnderlierCountry"), mdvGrouping(nRow).Item("UnderlierExchange"), mdvGrouping(nRow).Item("UnderlierSymbolType"), False, sMsg) Then
                MsgBox(sMsg, MsgBoxStyle.OkOnly, "Error")
            End If
        Next nRow
    End Sub
    ''' <summary>
    ''' Same single-selection rule as for baskets; the throttle ID comes from the Grouping column.
    ''' </summary>
    Private Sub mnuCloseThrottleTrade_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCloseThrottleTrade.Click
        Dim nRow As Integer
        Dim sThrottleID As String

        If tdbOPGrouping.SelectedRows.Count <> 1 Then
            MsgBox(TL("Select one throttle trade to close."), MsgBoxStyle.Information, TL("Close Throttle Trade"))
            Exit Sub
        End If

        nRow = tdbOPGrouping.SelectedRows(0)

        sThrottleID = mdvGrouping(nRow).Item(GROUPINGS_TABLE)
        moTradePlanManager.CloseThrottleTrades(False, sThrottleID, msAccountName)
    End Sub
    Private Sub mnuCloseAllThrottleTrades_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCloseAllThrottleTrades.Click
        ' True with an empty ID is the all-throttles form of the call.
        moTradePlanManager.CloseThrottleTrades(True, "", msAccountName)
    End Sub
#End Region
#Region " Grid Events "
    ''' <summary>
    ''' All four display choices route to SetGrouping, which reads every Checked flag itself, so it
    ''' does not matter which choice raised the event.
    ''' </summary>
    Private Sub optDisplayAll_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optDisplayAll.CheckedChanged
        SetGrouping()
    End Sub

    Private Sub optDisplayOptions_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optDisplayOptions.CheckedChanged
        SetGrouping()
    End Sub

    Private Sub optDisplayBasket_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optDisplayBasket.CheckedChanged
        SetGrouping()
    End Sub

    Private Sub optDisplayThrottle_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optDisplayThrottle.CheckedChanged
        SetGrouping()
    End Sub

    ''' <summary>
    ''' Keeps the single-row grouping menu items in step with the selection and narrows the
    ''' positions view to the selected group.
    ''' </summary>
    Private Sub moGridGrouping_SelectionChanged() Handles moGridGrouping.SelectionChanged
        Dim oRow As DataRowView

        ' The three close items need exactly one selected group.
        mnuCloseOptionTrade.Enabled = (tdbOPGrouping.SelectedRows.Count = 1)
        mnuCloseBasket.Enabled = (tdbOPGrouping.SelectedRows.Count = 1)
        mnuCloseThrottleTrade.Enabled = (tdbOPGrouping.SelectedRows.Count = 1)

        Dim sGroupField As String
        Dim nRow As Integer

        If tdbOPGrouping.SelectedRows.Count <= 0 Then Exit Sub
        sGroupField = GetGroupField()
        ' In Display All mode there is no group column, so the positions filter is left as it is.
        If sGroupField.Length = 0 Then Exit Sub

        nRow = tdbOPGrouping.SelectedRows(0)
        ' Guards against an index left over after the grouping view has been rebuilt or
        ' refiltered.
        If nRow < 0 Or nRow >= mdvGrouping.Count Then Exit Sub

        oRow = mdvGrouping(nRow)
        ' Filters positions by account and by the mode's group column, e.g. in options mode the
        ' second clause reads [UnderlierSymbol] = 'XYZ'; both values pass through SQLFixup before
        ' being quoted.
        mdvPositions.RowFilter = "[Account Name] = '" & SQLFixup(oRow.Item("Account Name")) & "' AND [" & sGroupField & "] = '" & SQLFixup(oRow.Item(GROUPINGS_TABLE)) & "'"
    End Sub

    ''' <summary>
    ''' Enables the buttons and filters the transactions view to the selected position's five key
    ''' columns.
    ''' </summary>
    Private Sub moGridPositions_SelectionChanged() Handles moGridPositions.SelectionChanged
        Dim oRow As DataRowView
        Dim nRow As Integer

        ' Editing is blocked for a virtual broker; closing is not.
        cmdEditPosition.Enabled = (tdbOpenPositions.SelectedRows.Count <> 0 And Not mbVirtualBroker)
        cmdClosePosition.Enabled = (tdbOpenPositions.SelectedRows.Count <> 0)

        If tdbOpenPositions.SelectedRows.Count <= 0 Then Exit Sub
        nRow = tdbOpenPositions.SelectedRows(0)
        If nRow < 0 Or nRow >= mdvPositions.Count Then Exit Sub

        oRow = mdvPositions(nRow)
        ' SymbolType is an Int16 column, so it is compared unquoted as a number, e.g. [SymbolType]
        ' = 2. RemoveOpenPosition builds a string of the same shape to tell whether this child
        ' view shows the position it removes.
        mdvTransactions.RowFilter = "[Account Name] = '" & SQLFixup(oRow.Item("Account Name")) & "' AND [Symbol] = '" & SQLFixup(oRow.Item("Symbol")) & "' AND [Country] = '" & SQLFixup(oRow.Item("Country")) & "' AND [Exchange] = '" & SQLFixup(oRow.Item("Exchange")) & "' AND [SymbolType] = " & CStr(CInt(oRow.Item("SymbolType")))
    End Sub

    ''' <summary>
    ''' When a grid is hidden its selection is cleared and pushed to the grid, so a hidden grid
    ''' cannot keep driving a child filter or menu state.
    ''' </summary>
    Private Sub tdbOPGrouping_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tdbOPGrouping.VisibleChanged
        If Not moGridGrouping Is Nothing Then
            If Not tdbOPGrouping.Visible Then
                moGridGrouping.ClearRowSelections()
                moGridGrouping.UpdateRowSelections(True)
            End If
        End If
    End Sub

    Private Sub tdbOpenPositions_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tdbOpenPositions.VisibleChanged
        If Not moGridPositions Is Nothing Then
            If Not tdbOpenPositions.Visible Then
                moGridPositions.ClearRowSelections()
                moGridPositions.UpdateRowSelections(True)
            End If
        End If
    End Sub
    ''' <summary>
    ''' The grouping menu opens on right-click only while a group is selected, at the click point in
    ''' grid coordinates.
    ''' </summary>
    Private Sub tdbOPGrouping_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tdbOPGrouping.MouseUp
        If tdbOPGrouping.SelectedRows.Count = 0 Then Exit Sub

        If e.Button = Windows.Forms.MouseButtons.Right Then
            mnuGrouping.Show(tdbOPGrouping, New System.Drawing.Point(e.X, e.Y))
        End If
    End Sub

    ''' <summary>
    ''' Menu items are shown or hidden at each right-click because the selection, broker type and
    ''' display mode can all change between clicks.
    ''' </summary>
    Private Sub tdbOpenPositions_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tdbOpenPositions.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            mnuPositionsOpen.Visible = Not mbVirtualBroker
            mnuPositionsClose.Visible = (tdbOpenPositions.SelectedRows.Count > 0)
            mnuPositionsEdit.Visible = (tdbOpenPositions.SelectedRows.Count > 0 And Not mbVirtualBroker)
            ' Close-all-by-account and its separator need rows and Display All, where the view
            ' holds only the current account.
            mnuSeparator.Visible = (mdvPositions.Count <> 0 AndAlso optDisplayAll.Checked)
            mnuPositionsCloseAllByAcct.Visible = (mdvPositions.Count <> 0 AndAlso optDisplayAll.Checked)

            mnuPositions.Show(tdbOpenPositions, New System.Drawing.Point(e.X, e.Y))
        End If
    End Sub

    ''' <summary>
    ''' Clears the selection first because row indexes refer to view positions and the new sort
    ''' would put the selected index on a different row; CCustomSort turns the clicked column into a
    ''' sort string and SetSort is then given the result.
    ''' </summary>
    Private Sub tdbOPGrouping_HeadClick(ByVal sender As System.Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles tdbOPGrouping.HeadClick
        moGridGrouping.SelectRow(-1)
        mdvGrouping.Sort = moCustomSort.GetSort(tdbOPGrouping.Splits(0).DisplayColumns(e.ColIndex))
        moCustomSort.SetSort(tdbOPGrouping.Splits(0).DisplayColumns, mdvGrouping.Sort)
    End Sub
    ''' <summary>
    ''' Same as the grouping header click, for the positions view; the resulting sort is what
    ''' Terminate saves.
    ''' </summary>
    Private Sub tdbOpenPositions_HeadClick(ByVal sender As System.Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles tdbOpenPositions.HeadClick
        moGridPositions.SelectRow(-1)
        mdvPositions.Sort = moCustomSort.GetSort(tdbOpenPositions.Splits(0).DisplayColumns(e.ColIndex))
        moCustomSort.SetSort(tdbOpenPositions.Splits(0).DisplayColumns, mdvPositions.Sort)
    End Sub
    ''' <summary>
    ''' Formats Entry Date, the only grouping column set to "FormatText Event" in InitializeGrids.
    ''' </summary>
    Private Sub tdbOPGrouping_FormatText(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FormatTextEventArgs) Handles tdbOPGrouping.FormatText
        Dim dDate As Date

        If e.Row < 0 Or e.Row >= mdvGrouping.Count Then Exit Sub

        If StrComp(e.Column.DataField, "Entry Date", CompareMethod.Text) = 0 Then
            ' Convert the Data
            dDate = CDate(mdvGrouping(e.Row).Item(e.Column.DataField))
            ' A value on or before the cutoff date in the code is shown as Pending; a time of
            ' exactly midnight shows the date alone; any other value keeps the grid's own
            ' formatting.
            If dDate <= #1/1/1970# Then
                e.Value = TL("Pending")
            ElseIf Hour(dDate).CompareTo(0) = 0 And Minute(dDate).CompareTo(0) = 0 And Second(dDate).CompareTo(0) = 0 Then
                e.Value = dDate.Date
            End If
        End If
    End Sub

    ''' <summary>
    ''' Paints multi-leg transactions yellow; it fires because InitializeGrids turns FetchRowStyles
    ''' on for the transactions grid only.
    ''' </summary>
    Private Sub tdbHPTransactions_FetchRowStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchRowStyleEventArgs) Handles tdbOPTransactions.FetchRowStyle
        If e.Row < 0 Or e.Row >= mdvTransactions.Count Then Exit Sub
        If CType(mdvTransactions(e.Row).Item("MultiLeg"), Boolean) Then
            e.CellStyle.BackColor = Color.Yellow
        End If
    End Sub

    ''' <summary>
    ''' Handles the positions columns marked "FormatText Event": Symbol, Entry Date, Entry Price and
    ''' Last Price.
    ''' </summary>
    Private Sub tdbOpenPositions_FormatText(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FormatTextEventArgs) Handles tdbOpenPositions.FormatText
        Dim sDataField As String
        Dim dDate As Date
        Dim nSymbolType As enuSymbolType
        Dim dPrice As Double

        sDataField = e.Column.DataField

        If e.Row < 0 Or e.Row >= mdvPositions.Count Then Exit Sub

        If StrComp(sDataField, "Symbol", CompareMethod.Text) = 0 Then
            ' Convert the Data
            nSymbolType = CType(mdvPositions(e.Row).Item("SymbolType"), enuSymbolType)
            Dim stgOptionTicker As String = CStr(mdvPositions(e.Row).Item(sDataField))
            ' Option tickers are replaced by a short contract description; other symbols show as
            ' stored.
            If nSymbolType = enuSymbolType.Option Then
                e.Value = modOptionsUtils.OptionContractDescriptionShort(stgOptionTicker, True, False)
            Else
                e.Value = stgOptionTicker
            End If
        ElseIf StrComp(sDataField, "Entry Date", CompareMethod.Text) = 0 Then
            ' Convert the Data
            dDate = CDate(mdvPositions(e.Row).Item(sDataField))
            ' Same Pending and midnight rules as in the grouping grid.
            If dDate <= #1/1/1970# Then
                e.Value = TL("Pending")
            ElseIf Hour(dDate).CompareTo(0) = 0 And Minute(dDate).CompareTo(0) = 0 And Second(dDate).CompareTo(0) = 0 Then
                e.Value = dDate.Date
            End If
        ElseIf StrComp(sDataField, "Last Price", CompareMethod.Text) = 0 Or StrComp(sDataField, "Entry Price", CompareMethod.Text) = 0 Then
            ' Convert the Data
            nSymbolType = CType(mdvPositions(e.Row).Item("SymbolType"), enuSymbolType)
            dPrice = CDbl(mdvPositions(e.Row).Item(sDataField))

            ' Currency pairs and cross rates go through RoundPrice with a step of 0.00001,
            ' everything else with 0.0001, and the result is shown as text.
            If nSymbolType = enuSymbolType.CurrencyCrossRate Or nSymbolType = enuSymbolType.CurrencyPair Then
                e.Value = RoundPrice(dPrice, 0.00001).ToString
            Else
                e.Value = RoundPrice(dPrice, 0.0001).ToString
            End If
        End If
    End Sub

    ''' <summary>
    ''' Colours P/L cells by sign after rounding to two places, so e.g. -0.004 rounds to 0 and shows
    ''' black rather than red; only the two P/L columns have FetchStyle turned on.
    ''' </summary>
    Private Sub tdbOPGrouping_FetchCellStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchCellStyleEventArgs) Handles tdbOPGrouping.FetchCellStyle
        Dim sDataField As String
        Dim dValue As Double

        sDataField = e.Column.DataColumn.DataField

        If e.Row < 0 Or e.Row >= mdvGrouping.Count Then Exit Sub

        If sDataField.CompareTo("CurrentPLDollar") = 0 OrElse _
            sDataField.CompareTo("CurrentPLPercent") = 0 Then
            dValue = Math.Round(CDbl(mdvGrouping(e.Row).Item(sDataField)), 2)
            If dValue > 0 Then
                e.CellStyle.ForeColor = Color.Green
            ElseIf dValue < 0 Then
                e.CellStyle.ForeColor = Color.Red
            Else
                e.CellStyle.ForeColor = Color.Black
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same colouring rule as the grouping grid, for the positions grid.
    ''' </summary>
    Private Sub tdbOpenPositions_FetchCellStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchCellStyleEventArgs) Handles tdbOpenPositions.FetchCellStyle
        Dim sDataField As String
        Dim dValue As Double

        sDataField = e.Column.DataColumn.DataField

        If e.Row < 0 Or e.Row >= mdvPositions.Count Then Exit Sub

        If sDataField.CompareTo("CurrentPLDollar") = 0 OrElse _
            sDataField.CompareTo("CurrentPLPercent") = 0 Then
            dValue = Math.Round(CDbl(mdvPositions(e.Row).Item(sDataField)), 2)
            If dValue > 0 Then
                e.CellStyle.ForeColor = Color.Green
            ElseIf dValue < 0 Then
                e.CellStyle.ForeColor = Color.Red
            Else
                e.CellStyle.ForeColor = Color.Black
            End If
        End If
    End Sub
    ''' <summary>
    ''' Double-click asks for a chart of the selected position, after checking the index against the
    ''' view's bounds.
    ''' </summary>
    Private Sub tdbOpenPositions_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tdbOpenPositions.DoubleClick
        Dim nRow As Integer
        Dim sAccountName As String
        Dim sSymbol As String
        Dim sCountry As String
        Dim sExchange As String
        Dim nSymbolType As enuSymbolType

        If tdbOpenPositions.SelectedRows.Count > 0 Then
            nRow = CInt(tdbOpenPositions.SelectedRows(0))
            If nRow < 0 Or nRow >= mdvPositions.Count Then Exit Sub

            sAccountName = mdvPositions(nRow).Item("Account Name")
            sSymbol = mdvPositions(nRow).Item("Symbol")
            sCountry = mdvPositions(nRow).Item("Country")
            sExchange = mdvPositions(nRow).Item("Exchange")
            nSymbolType = CType(mdvPositions(nRow).Item("SymbolType"), enuSymbolType)

            RaiseEvent OnChartSymbol(sAccountName, sSymbol, sCountry, sExchange, nSymbolType)
        End If
    End Sub

    ''' <summary>
    ''' Turns stored codes into text for the transactions grid: order action and type through
    ''' COrderUtils, plus date, price and fee formatting.
    ''' </summary>
    Private Sub tdbOPTransactions_FormatText(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FormatTextEventArgs) Handles tdbOPTransactions.FormatText
        Dim sDataField As String
        Dim nOrderAction As IOrder.enuOrderAction
        Dim nOrderType As IOrder.enuOrderType
        Dim nSymbolType As enuSymbolType
        Dim dDate As Date
        Dim dPrice As Double
        Dim nCulture As CultureInfo

        sDataField = e.Column.DataField

        If e.Row < 0 Or e.Row >= mdvTransactions.Count Then Exit Sub

        If StrComp(sDataField, "Order Action", CompareMethod.Text) = 0 Then
            ' Convert the Data
            nOrderAction = CType(mdvTransactions(e.Row).Item(sDataField), IOrder.enuOrderAction)
            e.Value = PelviLix.COrderUtils.OrderActionToString(nOrderAction)
        ElseIf StrComp(sDataField, "Order Type", CompareMethod.Text) = 0 Then
            ' Convert the Data
            e.Value = ""

            nOrderType = CType(mdvTransactions(e.Row).Item(sDataField), IOrder.enuOrderType)
            ' e.Value was set to an empty string just above so the += below appends text, e.g. a
            ' multi-leg order shows "Multi-Leg " followed by the type text.
            If CType(mdvTransactions(e.Row).Item("MultiLeg"), Boolean) Then
                e.Value = "Multi-Leg "
            End If
            e.Value += PelviLix.COrderUtils.OrderTypeToString(nOrderType)
        ElseIf StrComp(sDataField, "Transaction Date", CompareMethod.Text) = 0 Then
            ' Convert the Data
            dDate = CDate(mdvTransactions(e.Row).Item(sDataField))
            ' Midnight times show the date only; there is no Pending case for transactions.
            If Hour(dDate).CompareTo(0) = 0 And Minute(dDate).CompareTo(0) = 0 And Second(dDate).CompareTo(0) = 0 Then
                e.Value = dDate.Date
            End If
        ElseIf StrComp(sDataField, "Price", CompareMethod.Text) = 0 Then
            ' Convert the Data
            nSymbolType = CType(mdvTransactions(e.Row).Item("SymbolType"), enuSymbolType)
            dPrice = CDbl(mdvTransactions(e.Row).Item(sDataField))
            If nSymbolType = enuSymbolType.CurrencyCrossRate Or nSymbolType = enuSymbolType.CurrencyPair Then
                e.Value = RoundPrice(dPrice, 0.00001).ToString
            Else
                e.Value = RoundPrice(dPrice, 0.0001).ToString
            End If
        ElseIf StrComp(sDataField, "Fees", CompareMethod.Text) = 0 Then
            ' The current culture's currency symbol is prefixed to the amount; "0.00###" keeps two
            ' to five decimals, e.g. 1.5 shows as 1.50 and 1.234567 as 1.23457.
            nCulture = New CultureInfo(CultureInfo.CurrentCulture.Name)
            e.Value = String.Format("{0}{1}", nCulture.NumberFormat.CurrencySymbol, Format(mdvTransactions(e.Row).Item(sDataField), "0.00###"))
        End If
    End Sub

    ''' <summary>
    ''' Colours Transaction Amount by sign without the rounding used for P/L columns; the column
    ''' name test ignores case.
    ''' </summary>
    Private Sub tdbOPTransactions_FetchCellStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchCellStyleEventArgs) Handles tdbOPTransactions.FetchCellStyle
        Dim sDataField As String
        Dim dValue As Double

        sDataField = e.Column.DataColumn.DataField

        If e.Row < 0 Or e.Row >= mdvTransactions.Count Then Exit Sub

        If sDataField.ToUpper.CompareTo("Transaction Amount".ToUpper) = 0 Then
            dValue = CDbl(mdvTransactions(e.Row).Item(sDataField))
            If dValue > 0 Then
                e.CellStyle.ForeColor = Color.Green
            ElseIf dValue < 0 Then
                e.CellStyle.ForeColor = Color.Red
            Else
                e.CellStyle.ForeColor = Color.Black
            End If
        End If

    End Sub

    ''' <summary>
    ''' Sizes the transactions grid to fit its rows: caption, plus rows times (row height + 2), plus
    ''' the horizontal scroll bar, plus 8; e.g. caption 20, three rows of 18 and a scroll bar of 17
    ''' give 20 + 60 + 17 + 8 = 105.
    ''' </summary>
    Private Sub tdbOPTransactions_BindingContextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tdbOPTransactions.BindingContextChanged
        Me.tdbOPTransactions.Height = tdbOPTransactions.CaptionHeight + (tdbOPTransactions.Splits(0).Rows.Count * (tdbOPTransactions.RowHeight + 2)) + tdbOPTransactions.Splits(0).HScrollBar.Height + 8
    End Sub

    ''' <summary>
    ''' Records the positions grid's vertical scroll position so table edits can restore it.
    ''' </summary>
    Private Sub moPVScrollBar_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles moPVScrollBar.Scroll
        mnPVScrollValue = moPVScrollBar.Value
    End Sub

    Private Sub moPHScrollBar_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles moPHScrollBar.Scroll
        mnPHScrollValue = moPHScrollBar.Value
    End Sub
    Private Sub moTVScrollBar_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles moTVScrollBar.Scroll
        mnTVScrollValue = moTVScrollBar.Value
    End Sub

    Private Sub moTHScrollBar_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles moTHScrollBar.Scroll
        mnTHScrollValue = moTHScrollBar.Value
    End Sub

#End Region

#Region " Friend Methods "

    ''' <summary>
    ''' Must run before any other Friend method: it stores the collaborators, builds tables and
    ''' views, restores sorts and grid layouts, and only then applies the display mode.
    ''' </summary>
    Friend Sub Initialize(ByVal oINI As CIni, ByVal oBroker As IBrokerClient, ByVal oTradePlanManager As ITradePlanManager, ByVal oOTUtility As IOTUtility, ByVal bVirtualBroker As Boolean)
        moTradePlanManager = oTradePlanManager
        ' Only All and Options remain visible as display choices.
        optDisplayBasket.Visible = False
        optDisplayThrottle.Visible = False

        moOTUtility = oOTUtility

        moBroker = oBroker
        mbVirtualBroker = bVirtualBroker
        ' Tables come first because each DataView wraps an existing table and InitializeGrids
        ' binds the grids to the views.
        InitializeDataTables()
        mdvGrouping = New DataView(mdtGrouping)
        mdvPositions = New DataView(mdtPositions)
        mdvTransactions = New DataView(mdtTransactions)

        moCustomSort = New QuariRex.CCustomSort

        Dim sTemp As String = oINI.LoadData(INI_SECTION_SETTINGS, INI_ITEM_OPEN_POSITIONS_SORT, "")
        ' The saved positions sort is applied only when it is exactly a column name, e.g.
        ' "Symbol"; any other string, including one with a direction suffix, leaves the view
        ' unsorted.
        If mdtPositions.Columns.Contains(sTemp) Then mdvPositions.Sort = sTemp
        ' Transactions default to ascending by date when nothing was saved.
        mdvTransactions.Sort = oINI.LoadData(INI_SECTION_SETTINGS, INI_ITEM_OPEN_TRANSACTIONS_SORT, "[Transaction Date] Asc")

        ' Passes the restored sorts to CCustomSort together with each grid's display columns.
        moCustomSort.SetSort(tdbOpenPositions.Splits(0).DisplayColumns, mdvPositions.Sort)
        moCustomSort.SetSort(tdbOPTransactions.Splits(0).DisplayColumns, mdvTransactions.Sort)

        InitializeGrids(oINI)

        cmdOpenPosition.Enabled = Not mbVirtualBroker
        cmdOpenPosition.Visible = cmdOpenPosition.Enabled
        ' No row can be selected yet, so Edit and Close start disabled; for a virtual broker the
        ' Close button takes the Open button's place.
        cmdEditPosition.Enabled = (tdbOpenPositions.SelectedRows.Count <> 0 And Not mbVirtualBroker)
        cmdEditPosition.Visible = Not mbVirtualBroker
        cmdClosePosition.Enabled = (tdbOpenPositions.SelectedRows.Count <> 0)
        If mbVirtualBroker Then cmdClosePosition.Location = cmdOpenPosition.Location

        ' Relies on each grid holding its vertical scroll bar as child control 0 and its
        ' horizontal one as 1; the casts throw if that order differs.
        moPVScrollBar = CType(tdbOpenPositions.Controls.Item(0), VScrollBar)
        moPHScrollBar = CType(tdbOpenPositions.Controls.Item(1), HScrollBar)
        moTVScrollBar = CType(tdbOPTransactions.Controls.Item(0), VScrollBar)
        moTHScrollBar = CType(tdbOPTransactions.Controls.Item(1), HScrollBar)

        ' Runs last because it filters mdvPositions and sizes the grids, which needs the views and
        ' grids set up above.
        SetGrouping()
    End Sub

    ''' <summary>
    ''' Builds the three tables; the column names here are the strings every filter, formatter and
    ''' grouping step refers to, so renaming one means changing all of them.
    ''' </summary>
    Private Sub InitializeDataTables()
        Dim oCol As DataColumn
        ' Two slots for the grouping key; the ReDim below grows the array to five for positions.
        Dim oPrimaryKeys(1) As DataColumn

        ' Setup the Data Table
        mdtGrouping = New DataTable(GROUPINGS_TABLE)

        oCol = mdtGrouping.Columns.Add("Account Name", Type.GetType("System.String"))
        oCol = mdtGrouping.Columns.Add(GROUPINGS_TABLE, Type.GetType("System.String"))
        oCol = mdtGrouping.Columns.Add("Entry Date", Type.GetType("System.DateTime"))
        oCol = mdtGrouping.Columns.Add("Num Longs", Type.GetType("System.Int16"))
        oCol = mdtGrouping.Columns.Add("Num Shorts", Type.GetType("System.Int16"))
        oCol = mdtGrouping.Columns.Add("Shares Long", Type.GetType("System.Int32"))
        oCol = mdtGrouping.Columns.Add("Shares Short", Type.GetType("System.Int32"))
        oCol = mdtGrouping.Columns.Add("Value Longs", Type.GetType("System.Double"))
        oCol = mdtGrouping.Columns.Add("Value Shorts", Type.GetType("System.Double"))
        oCol = mdtGrouping.Columns.Add("CurrentPLDollar", Type.GetType("System.Double"))
        oCol = mdtGrouping.Columns.Add("CurrentPLPercent", Type.GetType("System.Double"))
        oCol = mdtGrouping.Columns.Add("UnderlierSymbol", Type.GetType("System.String"))
        oCol = mdtGrouping.Columns.Add("UnderlierCountry", Type.GetType("System.String"))
        oCol = mdtGrouping.Columns.Add("UnderlierExchange", Type.GetType("System.String"))
        oCol = mdtGrouping.Columns.Add("UnderlierSymbolType", Type.GetType("System.Int16"))

        ' One row per account and group value, so AddGrouping checks before adding: a duplicate
        ' key would make Rows.Add throw.
        oPrimaryKeys(0) = mdtGrouping.Columns("Account Name")
        oPrimaryKeys(1) = mdtGrouping.Columns(GROUPINGS_TABLE)
        mdtGrouping.PrimaryKey = oPrimaryKeys

        ' Setup the Data Table
        mdtPositions = New DataTable(POSITIONS_TABLE)

        oCol = mdtPositions.Columns.Add("Account Name", Type.GetType("System.String"))
        oCol = mdtPositions.Columns.Add("Symbol", Type.GetType("System.String"))
        oCol = mdtPositions.Columns.Add("Country", Type.GetType("System.String"))
        oCol = mdtPositions.Columns.Add("Exchange", Type.GetType("System.String"))
        oCol = mdtPositions.Columns.Add("SymbolType", Type.GetType("System.Int16"))
        oCol = mdtPositions.Columns.Add("Entry Date", Type.GetType("System.DateTime"))
        oCol = mdtPositions.Columns.Add("Entry Price", Type.GetType("System.Double"))
        oCol = mdtPositions.Columns.Add("Quantity", Type.GetType("System.Single"))
        oCol = mdtPositions.Columns.Add("Last Price", Type.GetType("System.Double"))
        oCol = mdtPositions.Columns.Add("CurrentPLDollar", Type.GetType("System.Double"))
        oCol = mdtPositions.Columns.Add("CurrentPLPercent", Type.GetType("System.Double"))
        oCol = mdtPositions.Columns.Add("Investment", Type.GetType("System.Double"))
        oCol = mdtPositions.Columns.Add("ManagerID", Type.GetType("System.String"))
        oCol = mdtPositions.Columns.Add("Memo", Type.GetType("System.String"))
        oCol = mdtPositions.Columns.Add("Source", Type.GetType("System.String"))
        oCol = mdtPositions.Columns.Add("IsOption", Type.GetType("System.Boolean"))
        oCol = mdtPositions.Columns.Add("IsBasket", Type.GetType("System.Boolean"))
        oCol = mdtPositions.Columns.Add("IsThrottle", Type.GetType("System.Boolean"))
        oCol = mdtPositions.Columns.Add("UnderlierSymbol", Type.GetType("System.String"))
        oCol = mdtPositions.Columns.Add("UnderlierCountry", Type.GetType("System.String"))
        oCol = mdtPositions.Columns.Add("UnderlierExchange", Type.GetType("System.String"))
        oCol = mdtPositions.Columns.Add("UnderlierSymbolType", Type.GetType("System.Int16"))
        oCol = mdtPositions.Columns.Add("Basket", Type.GetType("System.String"))
        oCol = mdtPositions.Columns.Add("Throttle", Type.GetType("System.String"))

        ' Positions are unique per account, symbol, country, exchange and symbol type; a second
        ' Rows.Add with the same five values throws a ConstraintException, which is why
        ' AddOpenPosition removes first.
        ReDim oPrimaryKeys(4)
        oPrimaryKeys(0) = mdtPositions.Columns("Account Name")
        oPrimaryKeys(1) = mdtPositions.Columns("Symbol")
        oPrimaryKeys(2) = mdtPositions.Columns("Country")
        oPrimaryKeys(3) = mdtPositions.Columns("Exchange")
        oPrimaryKeys(4) = mdtPositions.Columns("SymbolType")
        mdtPositions.PrimaryKey = oPrimaryKeys

        ' Setup the Data Table
        mdtTransactions = New DataTable(TRANSACTIONS_TABLE)

        ' Transactions have no key, so duplicates are possible; AddTransactions deletes a
        ' position's rows before adding them again.
        oCol = mdtTransactions.Columns.Add("Account Name", Type.GetType("System.String"))
        oCol = mdtTransactions.Columns.Add("Symbol", Type.GetType("System.String"))
        oCol = mdtTransactions.Columns.Add("Country", Type.GetType("System.String"))
        oCol = mdtTransactions.Columns.Add("Exchange", Type.GetType("System.String"))
        oCol = mdtTransactions.Columns.Add("SymbolType", Type.GetType("System.Int16"))
        oCol = mdtTransactions.Columns.Add("Entry Date", Type.GetType("System.DateTime"))
        oCol = mdtTransactions.Columns.Add("Exit Date", Type.GetType("System.DateTime"))
        oCol = mdtTransactions.Columns.Add("Transaction Date", Type.GetType("System.DateTime"))
        oCol = mdtTransactions.Columns.Add("Order Action", Type.GetType("System.Int16"))
        oCol = mdtTransactions.Columns.Add("Order Type", Type.GetType("System.Int16"))
        oCol = mdtTransactions.Columns.Add("Quantity", Type.GetType("System.Single"))
        oCol = mdtTransactions.Columns.Add("Price", Type.GetType("System.Double"))
        oCol = mdtTransactions.Columns.Add("Commission", Type.GetType("System.Double"))
        oCol = mdtTransactions.Columns.Add("Fees", Type.GetType("System.Double"))
        oCol = mdtTransactions.Columns.Add("Transaction Amount", Type.GetType("System.Double"))
        oCol = mdtTransactions.Columns.Add("MultiLeg", Type.GetType("System.Boolean"))

    End Sub

    ''' <summary>
    ''' Sets up the three grids, binds them to the views and chains them as parent and child:
    ''' grouping over positions over transactions.
    ''' </summary>
    Private Sub InitializeGrids(ByVal oINI As CIni)
        ' Default column widths handed to CGrid.LoadGrid, one array per grid.
        Dim nColWidthsGrouping() As Integer = New Integer() {100, 200, 60, 60, 60, 60, 60, 60, 60, 60, 60}
        Dim nColWidthsPositions() As Integer = New Integer() {130, 130, 100, 130, 100, 100, 100, 100, 100, 100}
        Dim nColWidthsTransactions() As Integer = New Integer() {120, 80, 100, 50, 60, 70, 70, 90, 0}

        ' Initialize the Grids
        CGrid.InitGrid(tdbOPGrouping)
        CGrid.InitGrid(tdbOpenPositions)
        CGrid.InitGrid(tdbOPTransactions)

        CGrid.LoadGrid(oINI, tdbOPGrouping, nColWidthsGrouping)
        CGrid.LoadGrid(oINI, tdbOpenPositions, nColWidthsPositions)
        CGrid.LoadGrid(oINI, tdbOPTransactions, nColWidthsTransactions)

        ' The CGrid wrappers are created after LoadGrid; their SelectionChanged events feed the
        ' handlers above.
        moGridGrouping = New CGrid(tdbOPGrouping, CGrid.enuMultiSelect.SimpleSelect, True)
        moGridPositions = New CGrid(tdbOpenPositions, CGrid.enuMultiSelect.SimpleSelect, True)
        moGridTransactions = New CGrid(tdbOPTransactions, CGrid.enuMultiSelect.SimpleSelect, True)

        moGridGrouping.PageOneRow = True
        moGridPositions.PageOneRow = True
        moGridTransactions.PageOneRow = True

        tdbOPGrouping.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.NoMarquee
        tdbOpenPositions.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.NoMarquee
        tdbOPTransactions.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.NoMarquee

        tdbOPGrouping.AllowColSelect = False
        tdbOpenPositions.AllowColSelect = False
        tdbOPTransactions.AllowColSelect = False

        ' Setup teh Grouping Grid
        tdbOPGrouping.Splits(0).DisplayColumns("Account Name").Visible = False

        tdbOpenPositions.Splits(0).DisplayColumns("Account Name").Visible = False
        ' Memo shows only for a real broker, Fees only for a virtual one, and MultiLeg stays
        ' hidden while still used for the row colour and the Order Type text.
        tdbOpenPositions.Splits(0).DisplayColumns("Memo").Visible = Not mbVirtualBroker
        tdbOpenPositions.Splits(0).DisplayColumns("Source").Visible = goGlobals.DalrizaInternal
        tdbOPTransactions.Splits(0).DisplayColumns("Fees").Visible = mbVirtualBroker
        tdbOPTransactions.Splits(0).DisplayColumns("MultiLeg").Visible = False

        ' Applied after LoadGrid so a narrower saved width cannot shrink the key columns below 72.
        If tdbOPGrouping.Splits(0).DisplayColumns(GROUPINGS_TABLE).Width < 72 Then tdbOPGrouping.Splits(0).DisplayColumns(GROUPINGS_TABLE).Width = 72

        If tdbOpenPositions.Splits(0).DisplayColumns("Symbol").Width < 72 Then tdbOpenPositions.Splits(0).DisplayColumns("Symbol").Width = 72

        ' "FormatText Event" routes display through the FormatText handlers above; the other
        ' columns use the grid's Currency or Percent formats.
        tdbOPGrouping.Splits(0).DisplayColumns("Entry Date").DataColumn.NumberFormat = "FormatText Event"
        tdbOPGrouping.Splits(0).DisplayColumns("CurrentPLDollar").DataColumn.NumberFormat = "Currency"
        tdbOPGrouping.Splits(0).DisplayColumns("CurrentPLPercent").DataColumn.NumberFormat = "Percent"
        tdbOPGrouping.Splits(0).DisplayColumns("Value Longs").DataColumn.NumberFormat = "Currency"
        tdbOPGrouping.Splits(0).DisplayColumns("Value Shorts").DataColumn.NumberFormat = "Currency"

        tdbOpenPositions.Splits(0).DisplayColumns("Symbol").DataColumn.NumberFormat = "FormatText Event"
        tdbOpenPositions.Splits(0).DisplayColumns("Entry Date").DataColumn.NumberFormat = "FormatText Event"
        tdbOpenPositions.Splits(0).DisplayColumns("Entry Price").DataColumn.NumberFormat = "FormatText Event"
        tdbOpenPositions.Splits(0).DisplayColumns("Last Price").DataColumn.NumberFormat = "FormatText Event"
        tdbOpenPositions.Splits(0).DisplayColumns("CurrentPLDollar").DataColumn.NumberFormat = "Currency"
        tdbOpenPositions.Splits(0).DisplayColumns("CurrentPLPercent").DataColumn.NumberFormat = "Percent"

        tdbOPTransactions.Splits(0).DisplayColumns("Order Action").DataColumn.NumberFormat = "FormatText Event"
        tdbOPTransactions.Splits(0).DisplayColumns("Order Type").DataColumn.NumberFormat = "FormatText Event"
        tdbOPTransactions.Splits(0).DisplayColumns("Price").DataColumn.NumberFormat = "FormatText Event"
        tdbOPTransactions.Splits(0).DisplayColumns("Commission").DataColumn.NumberFormat = "Currency"
        tdbOPTransactions.Splits(0).DisplayColumns("Fees").DataColumn.NumberFormat = "FormatText Event"
        tdbOPTransactions.Splits(0).DisplayColumns("Transaction Amount").DataColumn.NumberFormat = "Currency"

        ' FetchCellStyle fires only for columns with FetchStyle on, here the P/L and transaction
        ' amount columns that are coloured by sign.
        tdbOPGrouping.Splits(0).DisplayColumns("CurrentPLDollar").FetchStyle = True
        tdbOPGrouping.Splits(0).DisplayColumns("CurrentPLPercent").FetchStyle = True
        tdbOpenPositions.Splits(0).DisplayColumns("CurrentPLDollar").FetchStyle = True
        tdbOpenPositions.Splits(0).DisplayColumns("CurrentPLPercent").FetchStyle = True
        tdbOPTransactions.Splits(0).DisplayColumns("Transaction Amount").FetchStyle = True

        tdbOPGrouping.FetchRowStyles = False
        tdbOpenPositions.FetchRowStyles = False
        tdbOPTransactions.FetchRowStyles = True

        ' Each grid is bound before it is named as its parent's child; SetGrouping later unhooks
        ' the grouping grid's child in Display All mode.
        tdbOPGrouping.SetDataBinding(mdvGrouping, "", True)
        tdbOPGrouping.ChildGrid = tdbOpenPositions
        tdbOpenPositions.SetDataBinding(mdvPositions, "", True)
        tdbOpenPositions.ChildGrid = tdbOPTransactions
        tdbOPTransactions.SetDataBinding(mdvTransactions, "", True)
    End Sub

    ''' <summary>
    ''' Switches the layout between the flat positions grid and the grouping grid with positions as
    ''' its child, then clears the positions selection.
    ''' </summary>
    Private Sub SetGrouping()
        ' Expanded child grids are collapsed first so no child view stays open over the new
        ' layout.
        If Not tdbOPGrouping.ChildGrid Is Nothing AndAlso tdbOPGrouping.ChildGrid.Visible Then tdbOPGrouping.CollapseChild()
        If Not tdbOpenPositions.ChildGrid Is Nothing AndAlso tdbOpenPositions.ChildGrid.Visible Then tdbOpenPositions.CollapseChild()
        If optDisplayAll.Checked Then
            tdbOPGrouping.ChildGrid = Nothing
            tdbOPGrouping.Visible = False
            tdbOpenPositions.Visible = True

            ' Fills the area below the filter frame up to the Close button; e.g. frame bottom 40,
            ' button left 600 and height 400 give a grid at (5, 45) sized 590 by 350.
            tdbOpenPositions.Location = New System.Drawing.Point(5, fraFilter.Bottom + 5)
            tdbOpenPositions.Size = New System.Drawing.Size(cmdClosePosition.Left - 10, Me.Height - tdbOpenPositions.Top - 5)
            If Not mdvPositions Is Nothing Then
                ' mdvPositions is Nothing until Initialize has built it.
                mdvPositions.RowFilter = "[Account Name] = '" & SQLFixup(msAccountName) & "'"
            End If
        Else
            ' Only the close items for the active mode are offered in the grouping menu.
            mnuCloseOptionTrade.Visible = optDisplayOptions.Checked
            mnuCloseAllOptionTrades.Visible = optDisplayOptions.Checked
            mnuCloseBasket.Visible = optDisplayBasket.Checked
            mnuCloseAllBaskets.Visible = optDisplayBasket.Checked
            mnuGroupingSeparator.Visible = (optDisplayOptions.Checked OrElse optDisplayBasket.Checked OrElse optDisplayThrottle.Checked)
            mnuCloseThrottleTrade.Visible = optDisplayThrottle.Checked

            tdbOPGrouping.ChildGrid = tdbOpenPositions
            tdbOPGrouping.Visible = True

            tdbOPGrouping.Location = New System.Drawing.Point(5, fraFilter.Bottom + 5)
            tdbOPGrouping.Size = New System.Drawing.Size(cmdClosePosition.Left - 10, Me.Height - tdbOPGrouping.Top - 5)

            ' Rebuilds the group rows for the newly chosen mode.
            UpdateGrouping()
        End If

        If Not moGridPositions Is Nothing Then
            moGridPositions.ClearRowSelections()
            moGridPositions.UpdateRowSelections(True)
        End If
    End Sub

    ''' <summary>
    ''' Saves grid layouts and the three view sorts, then disposes and clears the tables, views and
    ''' helpers; the other Friend methods dereference these fields, so none may be called
    ''' afterwards.
    ''' </summary>
    Friend Sub Terminate(ByVal oINI As CIni)
        CGrid.SaveGrid(oINI, tdbOPGrouping)
        CGrid.SaveGrid(oINI, tdbOpenPositions)
        CGrid.SaveGrid(oINI, tdbOPTransactions)
        oINI.SaveData(INI_SECTION_SETTINGS, INI_ITEM_OPEN_GROUPINGS_SORT, mdvGrouping.Sort)
        oINI.SaveData(INI_SECTION_SETTINGS, INI_ITEM_OPEN_POSITIONS_SORT, mdvPositions.Sort)
        oINI.SaveData(INI_SECTION_SETTINGS, INI_ITEM_OPEN_TRANSACTIONS_SORT, mdvTransactions.Sort)
        ' Delete the DataTables
        mdtGrouping.Dispose()
        mdvGrouping.Dispose()
        mdtPositions.Dispose()
        mdvPositions.Dispose()
        mdtTransactions.Dispose()
        mdvTransactions.Dispose()

        moCustomSort.Dispose()

        mdtGrouping = Nothing
        mdvGrouping = Nothing
        mdtPositions = Nothing
        mdvPositions = Nothing
        mdtTransactions = Nothing
        mdvTransactions = Nothing
        moCustomSort = Nothing

        moGridGrouping = Nothing
        moGridPositions = Nothing
        moGridTransactions = Nothing

        moTradePlanManager = Nothing
        moOTUtility = Nothing
    End Sub

    ''' <summary>
    ''' Bulk load: walks each position manager's positions, skips those with zero closeable
    ''' quantity, and adds one positions row plus one transactions row per transaction.
    ''' </summary>
    Friend Sub AddOpenPositions(ByVal colOpenPositions As IPositionCollection)
        Dim oPosMgr As IPositionManager
        Dim oPos As IPosition
        Dim oRowPos As DataRow
        Dim oRowTrans As DataRow

        ' No existing rows are removed here; a position whose key is already in the table makes
        ' Rows.Add throw, so this suits an empty or cleared table.
        For Each oPosMgr In colOpenPositions.Positions
            For Each oPos In oPosMgr.Positions
                If oPos.CloseableQuantity <> 0 Then
                    oRowPos = mdtPositions.NewRow
                    oRowPos.Item("Account Name") = oPos.AccountName
                    oRowPos.Item("Symbol") = oPos.Symbol
                    oRowPos.Item("Country") = oPos.Country
                    oRowPos.Item("Exchange") = oPos.Exchange
                    oRowPos.Item("SymbolType") = oPos.SymbolType
                    oRowPos.Item("Entry Date") = oPos.EntryDate
                    ' Entry Price holds AvgEntryPrice of the position rather than a single stored
                    ' price.
                    oRowPos.Item("Entry Price") = AvgEntryPrice(oPos)
                    oRowPos.Item("IsBasket") = moTradePlanManager.IsBasketTrade(moBroker.Broker, oPos)
                    oRowPos.Item("IsThrottle") = moTradePlanManager.IsThrottleTrade(moBroker.Broker, oPos)
                    oRowPos.Item("Quantity") = oPos.AggregateQuantity
                    oRowPos.Item("Last Price") = oPos.LastPrice
                    oRowPos.Item("CurrentPLDollar") = oPos.CurrentPL
                    oRowPos.Item("Investment") = oPos.Investment
                    oRowPos.Item("CurrentPLPercent") = oPos.CurrentPLPercent
                    ' A Nothing manager ID is stored as an empty string so the edit and close
                    ' handlers read a string.
                    oRowPos.Item("ManagerID") = If(oPos.ManagerID Is Nothing, String.Empty, oPos.ManagerID)
                    oRowPos.Item("Memo") = oPos.Memo

                    Dim oTradePlan As ITradePlan

                    ' Source starts as N/A, may take the manager's Grouping, and unless it then
                    ' starts with AUTOTRADE in any case, is replaced by the active trade plan's
                    ' source on the underlier when that source is non-empty; e.g. grouping
                    ' "Income" with plan source "Manual" gives "Manual", while grouping "AutoTrade
                    ' 1" is kept.
                    oRowPos.Item("Source") = "N/A"
                    If Not goBrokerManager.DefaultBroker Is Nothing Then
                        oTradePlan = goBrokerManager.DefaultBroker.TradePlanManager.ActiveTradePlan(oPos.AccountName, oPos.Symbol, oPos.Country, oPos.Exchange, oPos.SymbolType)

                        'Ok, Check for grouping before taking the tradeplan.source
                        If oPosMgr.Grouping <> String.Empty Then oRowPos.Item("Source") = oPosMgr.Grouping

                        If Not goBrokerManager.DefaultBroker Is Nothing Then
                            If Not CStr(oRowPos.Item("Source")).ToUpper.StartsWith("AUTOTRADE") Then
                                oTradePlan = goBrokerManager.DefaultBroker.TradePlanManager.ActiveTradePlan(oPos.AccountName, oPos.UnderlyerSymbol, oPos.UnderlyerCountry, oPos.UnderlyerExchange, oPos.UnderlyerSymbolType)
                                ' NOTE: The reason for this is that clients might want the Source to be the grouping and any trades that are
                                ' placed to be linked to the grouping, but we do not want them showing up as sources. So in this case, we want
                                ' if we placed the trade to show up as AutoTrade, but if we entered it manually, we want it to show up as the
                                ' grouping entered in the portfolio manager.
                                If Not oTradePlan Is Nothing AndAlso oTradePlan.Source <> String.Empty Then oRowPos.Item("Source") = oTradePlan.Source

                            End If
                        End If
                    End If

                    ' IsOption is computed before this row is added, so IsOptionPosition counts
                    ' only rows already in the table.
                    oRowPos.Item("IsOption") = IsOptionPosition(oPos)
                    oRowPos.Item("UnderlierSymbol") = oPos.UnderlyerSymbol
                    oRowPos.Item("UnderlierCountry") = oPos.UnderlyerCountry
                    oRowPos.Item("UnderlierExchange") = oPos.UnderlyerExchange
                    oRowPos.Item("UnderlierSymbolType") = oPos.UnderlyerSymbolType
                    ' Basket and Throttle hold the IDs used as group keys in basket and throttle
                    ' modes.
                    oRowPos.Item("Basket") = GetBasketID(oPos)
                    oRowPos.Item("Throttle") = GetThrottleID(oPos)
                    mdtPositions.Rows.Add(oRowPos)

                    ' Each transaction row repeats the position's five key values, which is what
                    ' the transactions filters match on.
                    For Each oTrans As IPosition.TypePositionTransaction In oPos.Transactions
                        oRowTrans = mdtTransactions.NewRow
                        oRowTrans.Item("Account Name") = oPos.AccountName
                        oRowTrans.Item("Symbol") = oPos.Symbol
                        oRowTrans.Item("Country") = oPos.Country
                        oRowTrans.Item("Exchange") = oPos.Exchange
                        oRowTrans.Item("SymbolType") = oPos.SymbolType
                        oRowTrans.Item("Entry Date") = oPos.EntryDate
                        oRowTrans.Item("Exit Date") = oPos.ExitDate
                        oRowTrans.Item("Transaction Date") = oTrans.dTransDate
                        oRowTrans.Item("Order Action") = oTrans.nOrderAction
                        oRowTrans.Item("Order Type") = oTrans.nOrderType
                        oRowTrans.Item("Quantity") = oTrans.fQuantity
                        oRowTrans.Item("Price") = oTrans.dPrice
                        oRowTrans.Item("Commission") = oTrans.dCommission
                        oRowTrans.Item("Fees") = oTrans.dFees
                        oRowTrans.Item("Transaction Amount") = oTrans.dAmount
                        oRowTrans.Item("MultiLeg") = oTrans.bMultiLeg
                        mdtTransactions.Rows.Add(oRowTrans)
                    Next oTrans
                End If
            Next oPos
        Next oPosMgr
        ' Groups are rebuilt from the full table, then totalled.
        UpdateGrouping()
        UpdateGroupedFields()
    End Sub

    ''' <summary>
    ''' Adds or replaces one position: rows with its key are removed first so the insert cannot
    ''' collide, then its transactions and the groups are refreshed.
    ''' </summary>
    Friend Sub AddOpenPosition(ByVal oPosition As IPosition)
        Dim oRowPos As DataRow

        RemoveOpenPosition(oPosition)
        oRowPos = mdtPositions.NewRow
        oRowPos.Item("Account Name") = oPosition.AccountName
        oRowPos.Item("Symbol") = oPosition.Symbol
        oRowPos.Item("Country") = oPosition.Country
        oRowPos.Item("Exchange") = oPosition.Exchange
        oRowPos.Item("SymbolType") = oPosition.SymbolType
        oRowPos.Item("Entry Date") = oPosition.EntryDate
        oRowPos.Item("Entry Price") = AvgEntryPrice(oPosition)
        oRowPos.Item("IsBasket") = moTradePlanManager.IsBasketTrade(moBroker.Broker, oPosition)
        oRowPos.Item("IsThrottle") = moTradePlanManager.IsThrottleTrade(moBroker.Broker, oPosition)
        oRowPos.Item("Quantity") = oPosition.AggregateQuantity
        oRowPos.Item("Last Price") = oPosition.LastPrice
        oRowPos.Item("CurrentPLDollar") = oPosition.CurrentPL
        oRowPos.Item("Investment") = oPosition.Investment
        oRowPos.Item("CurrentPLPercent") = oPosition.CurrentPLPercent
        oRowPos.Item("ManagerID") = If(oPosition.ManagerID Is Nothing, String.Empty, oPosition.ManagerID)
        oRowPos.Item("Memo") = oPosition.Memo
        ' Source is resolved as in AddOpenPositions, but the grouping is looked up by manager ID
        ' in the default broker's open position collection.
        oRowPos.Item("Source") = "N/A"
        If Not goBrokerManager.DefaultBroker Is Nothing Then
            Dim oPosMgr = goBrokerManager.DefaultBroker.OpenPositionCollection.Position(oPosition.ManagerID)
            If Not oPosMgr Is Nothing Then
                'Ok, Check for grouping before taking the tradeplan.source
                If oPosMgr.Grouping <> String.Empty Then oRowPos.Item("Source") = oPosMgr.Grouping
            End If
        End If
        If Not goBrokerManager.DefaultBroker Is Nothing Then
            If Not CStr(oRowPos.Item("Source")).ToUpper.StartsWith("AUTOTRADE") Then
                Dim oTradePlan As ITradePlan
                oTradePlan = goBrokerManager.DefaultBroker.TradePlanManager.ActiveTradePlan(oPosition.AccountName, oPosition.UnderlyerSymbol, oPosition.UnderlyerCountry, oPosition.UnderlyerExchange, oPosition.UnderlyerSymbolType)

                ' NOTE: The reason for this is that clients might want the Source to be the grouping and any trades that are
                ' placed to be linked to the grouping, but we do not want them showing up as sources. So in this case, we want
                ' if we placed the trade to show up as AutoTrade, but if we entered it manually, we want it to show up as the
                ' grouping entered in the portfolio manager.
                If Not oTradePlan Is Nothing AndAlso oTradePlan.Source <> String.Empty Then oRowPos.Item("Source") = oTradePlan.Source
            End If
        End If

        oRowPos.Item("IsOption") = IsOptionPosition(oPosition)
        oRowPos.Item("UnderlierSymbol") = oPosition.UnderlyerSymbol
        oRowPos.Item("UnderlierCountry") = oPosition.UnderlyerCountry
        oRowPos.Item("UnderlierExchange") = oPosition.UnderlyerExchange
        oRowPos.Item("UnderlierSymbolType") = oPosition.UnderlyerSymbolType
        oRowPos.Item("Basket") = GetBasketID(oPosition)
        oRowPos.Item("Throttle") = GetThrottleID(oPosition)


        Dim bExpanded As Boolean
        Me.tdbOpenPositions.SuspendLayout()
        ' The Finally puts back the recorded vertical scroll position, only when it lies within
        ' the bar's range since ScrollBar.Value throws outside it, and reopens the transactions
        ' child if it was open before the insert.
        Try
            ' tdbOpenPositions.ChildGrid is set once in InitializeGrids and never cleared, so it
            ' is not Nothing here.
            bExpanded = tdbOpenPositions.ChildGrid.Visible
            mdtPositions.Rows.Add(oRowPos)
        Finally
            If Me.mnPVScrollValue >= moPVScrollBar.Minimum AndAlso Me.mnPVScrollValue <= moPVScrollBar.Maximum Then
                moPVScrollBar.Value = Me.mnPVScrollValue
            End If
            If bExpanded Then
                tdbOpenPositions.ExpandChild()
            End If
            Me.tdbOpenPositions.ResumeLayout()
        End Try

        ' Transactions are replaced after the position row, and groups rebuilt last so they see
        ' the new row.
        AddTransactions(oPosition)
        UpdateGrouping()
        UpdateGroupedFields()
    End Sub

    ''' <summary>
    ''' Refreshes the changeable fields of an existing row in place; the key columns, flags,
    ''' underlier, group IDs and manager ID are left as they are, and a position not in the table is
    ''' ignored.
    ''' </summary>
    Friend Sub UpdateOpenPosition(ByVal oPosition As IPosition)
        Dim oFindPos As DataView
        Dim bExpanded As Boolean

        oFindPos = New DataView(mdtPositions)
        oFindPos.RowFilter = "[Account Name] = '" & SQLFixup(oPosition.AccountName) & "' AND [Symbol] = '" & SQLFixup(oPosition.Symbol) & "' AND [Country] = '" & SQLFixup(oPosition.Country) & "' AND [Exchange] = '" & SQLFixup(oPosition.Exchange) & "' AND [SymbolType] = '" & CStr(oPosition.SymbolType) & "'"

        If oFindPos.Count > 0 Then
            Me.tdbOpenPositions.SuspendLayout()
            Try
                bExpanded = tdbOpenPositions.ChildGrid.Visible

                ' Editing through oFindPos changes the underlying row, so mdvPositions and the
                ' grid see the new values.
                oFindPos(0).Item("Entry Date") = oPosition.EntryDate
                oFindPos(0).Item("Entry Price") = AvgEntryPrice(oPosition)
                oFindPos(0).Item("Quantity") = oPosition.AggregateQuantity
                oFindPos(0).Item("Last Price") = oPosition.LastPrice
                oFindPos(0).Item("CurrentPLDollar") = oPosition.CurrentPL
                oFindPos(0).Item("Investment") = oPosition.Investment
                oFindPos(0).Item("CurrentPLPercent") = oPosition.CurrentPLPercent
                oFindPos(0).Item("Memo") = oPosition.Memo
                oFindPos(0).Item("Source") = "N/A"
                If Not goBrokerManager.DefaultBroker Is Nothing Then
                    Dim oPosMgr = goBrokerManager.DefaultBroker.OpenPositionCollection.Position(oPosition.ManagerID)
                    If Not oPosMgr Is Nothing Then
                        'Ok, Check for grouping before taking the tradeplan.source
                        If oPosMgr.Grouping <> String.Empty Then oFindPos(0).Item("Source") = oPosMgr.Grouping
                    End If
                End If
                If Not goBrokerManager.DefaultBroker Is Nothing Then
                    If Not CStr(oFindPos(0).Item("Source")).ToUpper.StartsWith("AUTOTRADE") Then
                        Dim oTradePlan As ITradePlan
                        oTradePlan = goBrokerManager.DefaultBroker.TradePlanManager.ActiveTradePlan(oPosition.AccountName, oPosition.UnderlyerSymbol, oPosition.UnderlyerCountry, oPosition.UnderlyerExchange, oPosition.UnderlyerSymbolType)

                        ' NOTE: The reason for this is that clients might want the Source to be the grouping and any trades that are
                        ' placed to be linked to the grouping, but we do not want them showing up as sources. So in this case, we want
                        ' if we placed the trade to show up as AutoTrade, but if we entered it manually, we want it to show up as the
                        ' grouping entered in the portfolio manager.
                        If Not oTradePlan Is Nothing AndAlso oTradePlan.Source <> String.Empty Then oFindPos(0).Item("Source") = oTradePlan.Source
                    End If
                End If
            Finally
                If Me.mnPVScrollValue >= moPVScrollBar.Minimum AndAlso Me.mnPVScrollValue <= moPVScrollBar.Maximum Then
                    moPVScrollBar.Value = Me.mnPVScrollValue
                End If
                If bExpanded Then
                    tdbOpenPositions.ExpandChild()
                End If
                Me.tdbOpenPositions.ResumeLayout()
            End Try
            ' Transactions are replaced and totals recomputed; group membership is not rebuilt
            ' because no group key column is changed above.
            AddTransactions(oPosition)
            UpdateGroupedFields()
        End If
    End Sub

    ''' <summary>
    ''' Deletes a position's row and its transactions, restores scroll positions and rebuilds the
    ''' groups; a position that is not present only triggers the rebuild.
    ''' </summary>
    Friend Sub RemoveOpenPosition(ByVal oPosition As IPosition)
        Dim oFindPos As DataView
        Dim oFindTrans As DataView

        oFindPos = New DataView(mdtPositions)
        oFindTrans = New DataView(mdtTransactions)
        oFindPos.RowFilter = "[Account Name] = '" & SQLFixup(oPosition.AccountName) & "' AND [Symbol] = '" & SQLFixup(oPosition.Symbol) & "' AND [Country] = '" & SQLFixup(oPosition.Country) & "' AND [Exchange] = '" & SQLFixup(oPosition.Exchange) & "' AND [SymbolType] = " & CStr(oPosition.SymbolType)
        ' Transactions use the same five key column names, so the positions filter is reused
        ' unchanged.
        oFindTrans.RowFilter = oFindPos.RowFilter
        ' If the open transactions child shows exactly this position, it is collapsed before its
        ' rows disappear.
        If Me.tdbOpenPositions.ChildGrid.Visible AndAlso StrComp(Me.mdvTransactions.RowFilter, oFindTrans.RowFilter, CompareMethod.Text) = 0 Then
            Me.tdbOpenPositions.CollapseChild()
        End If

        If oFindPos.Count > 0 Then
            Me.tdbOpenPositions.SuspendLayout()
            Try
                ' Each Delete drops the row out of the filtered view, so the loop keeps deleting
                ' index 0 until the count reaches zero.
                While oFindPos.Count > 0
                    oFindPos.Delete(0)
                End While
            Finally
                If Me.mnPVScrollValue >= moPVScrollBar.Minimum AndAlso Me.mnPVScrollValue <= moPVScrollBar.Maximum Then
                    moPVScrollBar.Value = Me.mnPVScrollValue
                End If
                Me.tdbOpenPositions.ResumeLayout()
            End Try
        End If
        If oFindTrans.Count > 0 Then
            Me.tdbOPTransactions.SuspendLayout()
            Try
                While oFindTrans.Count > 0
                    oFindTrans.Delete(0)
                End While
            Finally
                If Me.mnTVScrollValue >= moTVScrollBar.Minimum AndAlso Me.mnTVScrollValue <= moTVScrollBar.Maximum Then
                    moTVScrollBar.Value = Me.mnTVScrollValue
                End If
                Me.tdbOPTransactions.ResumeLayout()
            End Try
        End If
        UpdateGrouping()
    End Sub

    ''' <summary>
    ''' Removes every position and transaction of one account, the same way RemoveOpenPosition does
    ''' for one key.
    ''' </summary>
    Friend Sub RemoveByAccount(ByVal sAccountName As String)
        Dim oFindPos As DataView
        Dim oFindTrans As DataView

        oFindPos = New DataView(mdtPositions)
        oFindTrans = New DataView(mdtTransactions)
        oFindPos.RowFilter = "[Account Name] = '" & SQLFixup(sAccountName) & "'"
        oFindTrans.RowFilter = oFindPos.RowFilter

        ' The transactions filter begins with the account clause, so a containment test tells
        ' whether the open child belongs to this account.
        If Me.tdbOpenPositions.ChildGrid.Visible AndAlso InStr(Me.mdvTransactions.RowFilter, oFindPos.RowFilter, CompareMethod.Text) > 0 Then
            Me.tdbOpenPositions.CollapseChild()
        End If

        If oFindPos.Count > 0 Then
            Me.tdbOpenPositions.SuspendLayout()
            Try
                While oFindPos.Count > 0
                    oFindPos.Delete(0)
                End While
            Finally
                If Me.mnPVScrollValue >= moPVScrollBar.Minimum AndAlso Me.mnPVScrollValue <= moPVScrollBar.Maximum Then
                    moPVScrollBar.Value = Me.mnPVScrollValue
                End If
                Me.tdbOpenPositions.ResumeLayout()
            End Try
        End If
        If oFindTrans.Count > 0 Then
            Me.tdbOPTransactions.SuspendLayout()
            Try
                While oFindTrans.Count > 0
                    oFindTrans.Delete(0)
                End While
            Finally
                If Me.mnTVScrollValue >= moTVScrollBar.Minimum AndAlso Me.mnTVScrollValue <= moTVScrollBar.Maximum Then
                    moTVScrollBar.Value = Me.mnTVScrollValue
                End If
                Me.tdbOPTransactions.ResumeLayout()
            End Try
        End If
        ' Groups are rebuilt so the account's groups disappear with its positions.
        UpdateGrouping()
    End Sub


#End Region
#Region " Private Methods "
    ''' <summary>
    ''' Replaces a position's transaction rows: old rows with its key are deleted, then one row per
    ''' entry in oPosition.Transactions is added, with the scroll position restored after each
    ''' phase.
    ''' </summary>
    Private Sub AddTransactions(ByVal oPosition As IPosition)
        Dim oFindTrans As DataView
        Dim oRowTrans As DataRow

        oFindTrans = New DataView(mdtTransactions)
        oFindTrans.RowFilter = "[Account Name] = '" & SQLFixup(oPosition.AccountName) & "' AND [Symbol] = '" & SQLFixup(oPosition.Symbol) & "' AND [Country] = '" & SQLFixup(oPosition.Country) & "' AND [Exchange] = '" & SQLFixup(oPosition.Exchange) & "' AND [SymbolType] = '" & CStr(oPosition.SymbolType) & "'"
        If oFindTrans.Count > 0 Then
            Me.tdbOPTransactions.SuspendLayout()
            Try
                While oFindTrans.Count > 0
                    oFindTrans.Delete(0)
                End While
            Finally
                If Me.mnTVScrollValue >= moTVScrollBar.Minimum AndAlso Me.mnTVScrollValue <= moTVScrollBar.Maximum Then
                    moTVScrollBar.Value = Me.mnTVScrollValue
                End If
                Me.tdbOPTransactions.ResumeLayout()
            End Try
        End If

        ' A position with no transactions leaves its transaction rows empty after the deletion
        ' above.
        If oPosition.NumTransactions > 0 Then
            Me.tdbOPTransactions.SuspendLayout()
            Try
                For Each oTrans As IPosition.TypePositionTransaction In oPosition.Transactions
                    oRowTrans = mdtTransactions.NewRow
                    oRowTrans.Item("Account Name") = oPosition.AccountName
                    oRowTrans.Item("Symbol") = oPosition.Symbol
                    oRowTrans.Item("Country") = oPosition.Country
                    oRowTrans.Item("Exchange") = oPosition.Exchange
                    oRowTrans.Item("SymbolType") = oPosition.SymbolType
                    oRowTrans.Item("Entry Date") = oPosition.EntryDate
                    oRowTrans.Item("Exit Date") = oPosition.ExitDate
                    oRowTrans.Item("Transaction Date") = oTrans.dTransDate
                    oRowTrans.Item("Order Action") = oTrans.nOrderAction
                    oRowTrans.Item("Order Type") = oTrans.nOrderType
                    oRowTrans.Item("Quantity") = oTrans.fQuantity
                    oRowTrans.Item("Price") = oTrans.dPrice
                    oRowTrans.Item("Commission") = oTrans.dCommission
                    oRowTrans.Item("Fees") = oTrans.dFees
                    oRowTrans.Item("Transaction Amount") = oTrans.dAmount
                    oRowTrans.Item("MultiLeg") = oTrans.bMultiLeg
                    mdtTransactions.Rows.Add(oRowTrans)
                Next oTrans
            Finally
                If Me.mnTVScrollValue >= moTVScrollBar.Minimum AndAlso Me.mnTVScrollValue <= moTVScrollBar.Maximum Then
                    moTVScrollBar.Value = Me.mnTVScrollValue
                End If
                Me.tdbOPTransactions.ResumeLayout()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Adds a group row for a position's own group value under the current mode.
    ''' </summary>
    Private Sub AddGrouping(ByVal oPosition As IPosition)
        AddGrouping(oPosition.AccountName, GetGroup(oPosition), oPosition.UnderlyerSymbol, oPosition.UnderlyerCountry, oPosition.UnderlyerExchange, oPosition.UnderlyerSymbolType)
    End Sub
    Private Sub AddGrouping(ByVal sAccountName As String, ByVal sGrouping As String, ByVal sUnderlierSymbol As String, ByVal sUnderlierCountry As String, ByVal sUnderlierExchange As String, ByVal sUnderlierSymbolType As enuSymbolType)
        Dim oFind As DataView
        Dim oRow As DataRow

        oFind = New DataView(mdtGrouping)
        ' An empty group value, e.g. a position with no basket ID in basket mode, forms no group.
        If sGrouping.Length = 0 Then Exit Sub

        oFind.RowFilter = "[Account Name] = '" & SQLFixup(sAccountName) & "' AND [Grouping] = '" & SQLFixup(sGrouping) & "'"

        ' An existing group is left as it is; totals are set later by UpdateGroupedFields.
        If oFind.Count = 0 Then
            oRow = mdtGrouping.NewRow
            oRow.Item("Account Name") = sAccountName
            oRow.Item(GROUPINGS_TABLE) = sGrouping
            ' Entry Date starts at Now so the minimum taken in UpdateGroupedFields can only move
            ' it earlier.
            oRow.Item("Entry Date") = Now
            oRow.Item("Num Longs") = 0
            oRow.Item("Num Shorts") = 0
            oRow.Item("Shares Long") = 0
            oRow.Item("Shares Short") = 0
            oRow.Item("Value Longs") = 0
            oRow.Item("Value Shorts") = 0
            oRow.Item("CurrentPLDollar") = 0
            oRow.Item("CurrentPLPercent") = 0
            oRow.Item("UnderlierSymbol") = sUnderlierSymbol
            oRow.Item("UnderlierCountry") = sUnderlierCountry
            oRow.Item("UnderlierExchange") = sUnderlierExchange
            oRow.Item("UnderlierSymbolType") = sUnderlierSymbolType
            mdtGrouping.Rows.Add(oRow)
        End If

    End Sub
    ''' <summary>
    ''' Clears the grouping table and rebuilds it from every positions row, across all accounts,
    ''' flagged for the current mode, then totals the groups.
    ''' </summary>
    Private Sub UpdateGrouping()
        Dim sGroupField As String
        Dim bAddThisRow As Boolean

        Me.tdbOPGrouping.SuspendLayout()
        Try
            ' Rows.Remove takes each row out of the table at once, so the count falls to zero.
            While mdtGrouping.Rows.Count > 0
                mdtGrouping.Rows.Remove(mdtGrouping.Rows(0))
            End While

            sGroupField = GetGroupField()
            ' In Display All mode the table stays empty; Exit Sub still runs the Finally and
            ' resumes layout.
            If sGroupField.Length = 0 Then Exit Sub

            For nRow As Integer = 0 To mdtPositions.Rows.Count - 1

                ' Select Case True takes the first checked option; e.g. in options mode a row is
                ' added when its IsOption flag is True.
                Select Case True
                    Case optDisplayOptions.Checked
                        bAddThisRow = mdtPositions.Rows(nRow).Item("IsOption")
                    Case optDisplayBasket.Checked
                        bAddThisRow = mdtPositions.Rows(nRow).Item("IsBasket")
                    Case optDisplayThrottle.Checked
                        bAddThisRow = mdtPositions.Rows(nRow).Item("IsThrottle")
                    Case Else
                        bAddThisRow = False
                End Select
                If bAddThisRow Then
                    AddGrouping(mdtPositions.Rows(nRow).Item("Account Name"), _
                                mdtPositions.Rows(nRow).Item(sGroupField), _
                                mdtPositions.Rows(nRow).Item("UnderlierSymbol"), _
                                mdtPositions.Rows(nRow).Item("UnderlierCountry"), _
                                mdtPositions.Rows(nRow).Item("UnderlierExchange"), _
                                mdtPositions.Rows(nRow).Item("UnderlierSymbolType"))
                End If
            Next nRow

            UpdateGroupedFields()
        Finally
            Me.tdbOPGrouping.ResumeLayout()
        End Try
    End Sub

    ''' <summary>
    ''' Recomputes every group's totals from scratch over the whole positions table.
    ''' </summary>
    Private Sub UpdateGroupedFields()
        Dim sGroupField As String
        Dim sGrouping As String
        Dim oFind As DataView
        Dim nRow As Integer
        Dim dEntryDate As Date
        ' Running sum of absolute investment per grouping row, used as the denominator of the
        ' group's percent.
        Dim oTotalCost As New Dictionary(Of DataRow, Double)

        oFind = New DataView(mdtGrouping)
        Try
            For nRow = 0 To oFind.Count - 1
                ' Totals are reset first so repeated calls do not accumulate.
                oFind(nRow).Item("Entry Date") = Now
                oFind(nRow).Item("CurrentPLDollar") = 0
                oFind(nRow).Item("CurrentPLPercent") = 0
                oFind(nRow).Item("Num Longs") = 0
                oFind(nRow).Item("Shares Long") = 0
                oFind(nRow).Item("Value Longs") = 0
                oFind(nRow).Item("Num Shorts") = 0
                oFind(nRow).Item("Shares Short") = 0
                oFind(nRow).Item("Value Shorts") = 0
            Next nRow

            sGroupField = GetGroupField()
            If sGroupField.Length = 0 Then Exit Sub

            For nRow = 0 To mdtPositions.Rows.Count - 1
                ' Matching is by account and group value alone, so a position not flagged for the
                ' mode still adds to a group whose key it shares.
                sGrouping = mdtPositions.Rows(nRow).Item(sGroupField)
                oFind.RowFilter = "[Account Name] = '" & SQLFixup(mdtPositions.Rows(nRow).Item("Account Name")) & "' AND [Grouping] = '" & SQLFixup(sGrouping) & "'"
                If oFind.Count > 0 Then
                    oFind(0).Item("CurrentPLDollar") = CDbl(oFind(0).Item("CurrentPLDollar")) + CDbl(mdtPositions.Rows(nRow).Item("CurrentPLDollar"))
                    ' Each group's percent is its own P/L over its own positions' cost.
                    oTotalCost(oFind(0).Row) = If(oTotalCost.ContainsKey(oFind(0).Row), oTotalCost(oFind(0).Row), 0) + Math.Abs(CDbl(mdtPositions.Rows(nRow).Item("Investment")))
                    ' e.g. positions with P/L 50 and 25 and investments 1000 and -500 give a cost
                    ' of 1500 and a percent of 75 / 1500 = 0.05; a zero cost leaves the percent at
                    ' 0.
                    If oTotalCost(oFind(0).Row) <> 0 Then oFind(0).Item("CurrentPLPercent") = CDbl(oFind(0).Item("CurrentPLDollar")) / oTotalCost(oFind(0).Row)

                    ' Quantity is Single and CLng rounds it, so a quantity of 0.4 rounds to 0 and
                    ' counts as neither long nor short; e.g. 100 at a last price of 10 adds one
                    ' long, 100 shares and 1000 in value.
                    If CLng(mdtPositions.Rows(nRow).Item("Quantity")) > 0 Then
                        oFind(0).Item("Num Longs") = CDbl(oFind(0).Item("Num Longs")) + 1
                        oFind(0).Item("Shares Long") = CDbl(oFind(0).Item("Shares Long")) + CLng(mdtPositions.Rows(nRow).Item("Quantity"))
                        ' Last Price is narrowed to Single by CSng before the multiplication.
                        oFind(0).Item("Value Longs") = CDbl(oFind(0).Item("Value Longs")) + CSng(mdtPositions.Rows(nRow).Item("Last Price")) * CLng(mdtPositions.Rows(nRow).Item("Quantity"))
                    ElseIf CLng(mdtPositions.Rows(nRow).Item("Quantity")) < 0 Then
                        oFind(0).Item("Num Shorts") = CDbl(oFind(0).Item("Num Shorts")) + 1
                        ' Shorts are stored as positive share counts and values, e.g. -50 at 10
                        ' adds 50 shares and 500.
                        oFind(0).Item("Shares Short") = CDbl(oFind(0).Item("Shares Short")) + Math.Abs(CLng(mdtPositions.Rows(nRow).Item("Quantity")))
                        oFind(0).Item("Value Shorts") = CDbl(oFind(0).Item("Value Shorts")) + CSng(mdtPositions.Rows(nRow).Item("Last Price")) * Math.Abs(CLng(mdtPositions.Rows(nRow).Item("Quantity")))
                    End If

                    dEntryDate = CDate(mdtPositions.Rows(nRow).Item("Entry Date"))
                    ' The group shows the earliest entry date among its positions.
                    If dEntryDate < CDate(oFind(0).Item("Entry Date")) Then oFind(0).Item("Entry Date") = dEntryDate
                End If
            Next nRow
        Finally
            If oFind Is Nothing = False Then oFind.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Maps the display mode to the positions column that holds the group key; an empty string
    ''' means no grouping and makes the grouping steps exit early.
    ''' </summary>
    Private Function GetGroupField() As String
        Select Case True
            Case optDisplayAll.Checked
                Return ""
            Case optDisplayOptions.Checked
                Return "UnderlierSymbol"
            Case optDisplayBasket.Checked
                Return "Basket"
            Case optDisplayThrottle.Checked
                Return "Throttle"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Same mapping as GetGroupField, but returns the position's own value for that key.
    ''' </summary>
    Private Function GetGroup(ByVal oPosition As IPosition) As String
        Select Case True
            Case optDisplayAll.Checked
                Return ""
            Case optDisplayOptions.Checked
                Return oPosition.UnderlyerSymbol
            Case optDisplayBasket.Checked
                Return GetBasketID(oPosition)
            Case optDisplayThrottle.Checked
                Return GetThrottleID(oPosition)
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Basket and throttle IDs come from the trade plan manager for the current broker.
    ''' </summary>
    Private Function GetBasketID(ByVal oPosition As IPosition) As String
        Return moTradePlanManager.GetBasketID(moBroker.Broker, oPosition)
    End Function

    Private Function GetThrottleID(ByVal oPosition As IPosition) As String
        Return moTradePlanManager.GetThrottleID(moBroker.Broker, oPosition)
    End Function

    ''' <summary>
    ''' Options count directly; any other symbol counts when the table already holds more than one
    ''' row for the same account and underlier, e.g. a stock whose underlier already has two option
    ''' rows.
    ''' </summary>
    Private Function IsOptionPosition(ByVal oPosition As IPosition) As Boolean
        If oPosition.SymbolType = enuSymbolType.Option Then
            Return True
        Else
            Using oFind As New DataView(mdtPositions)
                oFind.RowFilter = "[Account Name] = '" & SQLFixup(oPosition.AccountName) & "' AND [UnderlierSymbol]='" & SQLFixup(oPosition.UnderlyerSymbol) & "'"
                Return (oFind.Count > 1)
            End Using
        End If
    End Function

#End Region

#Region " Friend Methods "
    ''' <summary>
    ''' Switches the grouping and positions views to the given account and clears both selections;
    ''' it must follow Initialize, which creates the views and grid wrappers.
    ''' </summary>
    Friend Sub ChangeAccount(ByVal oAccount As IAccount)
        msAccountName = oAccount.AccountName
        mdvGrouping.RowFilter = "[Account Name] = '" & SQLFixup(msAccountName) & "'"
        mdvPositions.RowFilter = "[Account Name] = '" & SQLFixup(msAccountName) & "'"
        moGridPositions.SelectRow(-1)
        moGridGrouping.SelectRow(-1)
    End Sub
#End Region

End Class
