' Shows historical positions in a master grid, with each position's transactions in a child grid.
' Both grids are bound to DataViews over two in-memory DataTables. Initialize must run first: it
' builds the tables and views, restores the saved sort order, binds the grids and captures their
' scroll bars. Terminate saves the layout and sort, then releases everything. The host loads rows
' through AddHistPositions and keeps them current through AddHistPosition, UpdateHistPosition,
' RemoveHistPosition and RemoveByAccount. Rows are matched on eight key columns, and selecting a
' position filters the transaction view to the same key. The buttons, menu and double-click only
' raise events carrying a position built from the selected row; they never change the tables
' themselves.
Imports CallaRo

Imports PelviLix
Imports PelviLix.CGrid
Imports PelviLix.modDBUtils
Imports PelviLix.COrderUtils
Imports PelviLix.modOptionsUtils

Imports QuariRex
Imports C1.Win.C1TrueDBGrid

Partial Friend Class ctlHistPositions
    Inherits ctlBase

#Region "Member Variables"

    'Historical Positions Control INI File Sections
    Private Const INI_SECTION_SETTINGS As String = "HistPositions Control Settings"

    'Historical Positions Control INI File Items
    Private Const INI_ITEM_HIST_POSITIONS_SORT As String = "HistPositions Sort"
    ''' <summary>
    ''' INI key for the transaction grid's sort text. Initialize falls back to "[Transaction Date]
    ''' Asc" when the key is absent.
    ''' </summary>
    Private Const INI_ITEM_HIST_TRANSACTIONS_SORT As String = "HistPositions Transactions Sort"

    'Positions Control DataTable Names
    Private Const POSITIONS_TABLE As String = "Positions"
    Private Const TRANSACTIONS_TABLE As String = "Transactions"

    'Table of holdings in Dataset
    Private mdtPositions As DataTable
    ''' <summary>
    ''' Holds the transactions of every loaded position in one table. Each row repeats its
    ''' position's key columns (account, symbol, country, exchange, symbol type, entry date, exit
    ''' date, ManagerID), so one position's rows can be found with a RowFilter.
    ''' </summary>
    Private mdtTransactions As DataTable

    'Historical Positions DataView Object
    Private mdvPositions As DataView
    ''' <summary>
    ''' Source of the child grid. Its RowFilter is rewritten by ChangeAccount (account only) and by
    ''' the positions SelectionChanged handler (full position key). Its Sort is saved in Terminate.
    ''' </summary>
    Private mdvTransactions As DataView

    'Grid object
    Private WithEvents moGridPositions As CGrid
    ''' <summary>
    ''' Wrappers created in InitializeGrids with single-row selection. The positions wrapper's
    ''' SelectionChanged event drives the transaction filter.
    ''' </summary>
    Private WithEvents moGridTransactions As CGrid

    'Scroll Bar objects
    Private WithEvents moPHScrollBar As HScrollBar
    ''' <summary>
    ''' These four scroll bars are not created here. Initialize takes them from the first two child
    ''' controls of each grid, so they are Nothing until Initialize has run.
    ''' </summary>
    Private WithEvents moPVScrollBar As VScrollBar
    ''' <summary>
    ''' Transaction grid's horizontal bar, taken from Controls(1) of the transaction grid.
    ''' </summary>
    Private WithEvents moTHScrollBar As HScrollBar
    ''' <summary>
    ''' Transaction grid's vertical bar. Its last position is restored after transactions are
    ''' deleted or inserted.
    ''' </summary>
    Private WithEvents moTVScrollBar As VScrollBar

    'Custom sort object
    Private moCustomSort As CCustomSort

    'Account Name
    Private msAccountName As String

    'Virtual Broker
    Private mbVirtualBroker As Boolean

    'Scroll Bar Values
    Private mnPVScrollValue As Integer
    ''' <summary>
    ''' The Scroll handlers record all four positions. Only the two vertical values (PV and TV) are
    ''' written back, inside the Finally blocks of the add, update and remove methods, so a row
    ''' change does not jump the grid back to the top.
    ''' </summary>
    Private mnPHScrollValue As Integer
    Private mnTVScrollValue As Integer
    Private mnTHScrollValue As Integer

#End Region

#Region "Events"

    ''' <summary>
    ''' Raised by the Insert button and menu item with the current account name. The account name
    ''' stays Nothing until ChangeAccount has run. True marks the request as historical.
    ''' </summary>
    Friend Event OnOpenPosition(ByVal sAccountName As String, ByVal bHistorical As Boolean)
    ''' <summary>
    ''' Carries a position holding only the eight key fields of the selected row.
    ''' </summary>
    Friend Event OnEditPosition(ByVal oPosition As IPosition, ByVal bHistorical As Boolean)
    ''' <summary>
    ''' Declared with the other position events, but no code here raises it.
    ''' </summary>
    Friend Event OnPositionUpdated(ByVal oPosition As IPosition, ByVal bHistorical As Boolean)
    ''' <summary>
    ''' Raised by the Delete button and menu item with bConfirm set to True. Rows leave the tables
    ''' only through RemoveHistPosition or RemoveByAccount.
    ''' </summary>
    Friend Event OnPositionRemoved(ByVal oPosition As IPosition, ByVal bHistorical As Boolean, ByVal bConfirm As Boolean)
    ''' <summary>
    ''' Raised on double-click with the symbol identity of the selected row.
    ''' </summary>
    Friend Event OnChartSymbol(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)

#End Region

    ''' <summary>
    ''' Only builds the designer controls. The grids have no data source until Initialize binds the
    ''' views.
    ''' </summary>
    Public Sub New()

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#Region "Public Methods"

    ''' <summary>
    ''' Sets the captions of the three buttons and the grid tooltip. Each text is passed through TL.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        cmdInsertPosition.Text = TL("&Insert Position")
        cmdEditPosition.Text = TL("&Edit Position")
        cmdDeletePosition.Text = TL("&Delete Position")
        ttMain.SetToolTip(tdbHistPositions, TL("Historical Positions"))
    End Sub

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' Runs on every visibility change, both show and hide, and forces a repaint of the master
    ''' grid, which also redraws its child grid.
    ''' </summary>
    Private Sub ctlHistPositions_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged

        'this is a work around for a c1truedbgrid bug. for some reason the child grid
        'doesn't repaint after switching back from live positions.
        tdbHistPositions.Refresh()

    End Sub

    ''' <summary>
    ''' Adds nothing itself. The host receives the account name and decides what to open.
    ''' </summary>
    Private Sub cmdInsertPosition_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdInsertPosition.Click, mnuPositionsAdd.Click

        RaiseEvent OnOpenPosition(msAccountName, True)

    End Sub

    ''' <summary>
    ''' SelectedRows(0) is used as an index into mdvPositions, the view the grid is bound to, so it
    ''' follows the current sort and filter. Only the key fields are copied; prices, P/L and memo
    ''' are left at their defaults on the new CPosition.
    ''' </summary>
    Private Sub cmdEditPosition_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEditPosition.Click, mnuPositionsEdit.Click

        Dim oPosition As IPosition
        Dim nSelectedRow As Int32
        Dim dvTransactions As New DataView(mdtTransactions)

        If tdbHistPositions.SelectedRows.Count > 0 Then

            nSelectedRow = tdbHistPositions.SelectedRows(0)

            oPosition = New CPosition
            oPosition.AccountName = CStr(mdvPositions(nSelectedRow)("Account Name"))
            oPosition.Symbol = CStr(mdvPositions(nSelectedRow)("Symbol"))
            oPosition.Country = CStr(mdvPositions(nSelectedRow)("Country"))
            oPosition.Exchange = CStr(mdvPositions(nSelectedRow)("Exchange"))
            ' SymbolType is stored as Int16 in the table and widened to Integer for the position.
            oPosition.SymbolType = CInt(mdvPositions(nSelectedRow)("SymbolType"))
            oPosition.EntryDate = CDate(mdvPositions(nSelectedRow)("Entry Date"))
            oPosition.ExitDate = CDate(mdvPositions(nSelectedRow)("Exit Date"))
            oPosition.ManagerID = CStr(mdvPositions(nSelectedRow)("ManagerID"))

            RaiseEvent OnEditPosition(oPosition, True)

        Else

            MsgBox(TL("Select a position to edit."), MsgBoxStyle.Information, TL("Edit Position"))

        End If

    End Sub

    ''' <summary>
    ''' Unlike Edit, this copies prices, realized P/L and memo as well as the key, so the receiver
    ''' gets a full description of the row. The table is not touched here.
    ''' </summary>
    Private Sub cmdDeletePosition_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDeletePosition.Click, mnuPositionsRemove.Click

        Dim oPosition As IPosition
        Dim nSelectedRow As Int32

        If tdbHistPositions.SelectedRows.Count > 0 Then

            nSelectedRow = tdbHistPositions.SelectedRows(0)

            oPosition = New CPosition
            oPosition.AccountName = CStr(mdvPositions(nSelectedRow)("Account Name"))
            oPosition.Symbol = CStr(mdvPositions(nSelectedRow)("Symbol"))
            oPosition.Country = CStr(mdvPositions(nSelectedRow)("Country"))
            oPosition.Exchange = CStr(mdvPositions(nSelectedRow)("Exchange"))
            oPosition.SymbolType = CInt(mdvPositions(nSelectedRow)("SymbolType"))
            oPosition.EntryDate = CDate(mdvPositions(nSelectedRow)("Entry Date"))
            oPosition.ExitDate = CDate(mdvPositions(nSelectedRow)("Exit Date"))
            oPosition.EntryPrice = CDbl(mdvPositions(nSelectedRow)("Entry Price"))
            oPosition.ExitPrice = CDbl(mdvPositions(nSelectedRow)("Exit Price"))
            oPosition.RealizedPL = CDbl(mdvPositions(nSelectedRow)("Realized P/L"))
            oPosition.ManagerID = CStr(mdvPositions(nSelectedRow)("ManagerID"))
            ' CStr here expects Memo to hold a value. An empty cell is DBNull in the DataTable.
            oPosition.Memo = CStr(mdvPositions(nSelectedRow)("Memo"))

            RaiseEvent OnPositionRemoved(oPosition, True, True)

        Else

            MsgBox(TL("Select a position to delete."), MsgBoxStyle.Information, TL("Delete Position"))

        End If

    End Sub

    ''' <summary>
    ''' Records the position the user scrolled to, so the add, update and remove methods can put the
    ''' bar back after a change.
    ''' </summary>
    Private Sub moPVScrollBar_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles moPVScrollBar.Scroll
        mnPVScrollValue = moPVScrollBar.Value
    End Sub

    Private Sub moPHScrollBar_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles moPHScrollBar.Scroll
        mnPHScrollValue = moPHScrollBar.Value
    End Sub

    Private Sub moTVScrollBar_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles moTVScrollBar.Scroll
        mnTVScrollValue = moTVScrollBar.Value
    End Sub

    Private Sub moTHScrollBar_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles moTHScrollBar.Scroll
        mnTHScrollValue = moTHScrollBar.Value
    End Sub

    ''' <summary>
    ''' Runs whenever the positions selection changes. It toggles Edit and Delete, then narrows the
    ''' child grid to the selected position's transactions.
    ''' </summary>
    Private Sub moGridPositions_SelectionChanged() Handles moGridPositions.SelectionChanged

        'Enable/disable delete and edit buttons
        cmdEditPosition.Enabled = (tdbHistPositions.SelectedRows.Count <> 0) And Not mbVirtualBroker
        ' Edit and Delete stay disabled in virtual broker mode no matter what is selected.
        cmdDeletePosition.Enabled = (tdbHistPositions.SelectedRows.Count <> 0) And Not mbVirtualBroker

        Dim nSelectedRow As Int32
        If tdbHistPositions.SelectedRows.Count > 0 Then

            nSelectedRow = tdbHistPositions.SelectedRows(0)

            ' The selection index can exceed the view after rows are deleted or the filter
            ' changes, so an out-of-range index leaves the previous transaction filter in place.
            If nSelectedRow >= 0 And nSelectedRow < mdvPositions.Count Then

                Dim oRow As DataRowView = mdvPositions(nSelectedRow)

                ' Replaces the account-only filter set by ChangeAccount with the full eight-column
                ' key. Dates use the round-trip "o" format in the table's Locale so the text
                ' compares equal to the DateTime column. SymbolType is numeric and so unquoted.
                ' RemoveHistPosition and RemoveByAccount later compare against this exact filter
                ' text.
                mdvTransactions.RowFilter = "[Account Name] = '" & SQLFixup(CStr(oRow("Account Name"))) & _
                    "' AND [Symbol] = '" & SQLFixup(CStr(oRow("Symbol"))) & _
                    "' AND [Country] = '" & SQLFixup(CStr(oRow("Country"))) & _
                    "' AND [Exchange] = '" & SQLFixup(CStr(oRow("Exchange"))) & _
                    "' AND [SymbolType] = " & CStr(CInt(oRow("SymbolType"))) & _
                    " AND [Entry Date] = '" & String.Format(mdtTransactions.Locale, "{0:o}", CDate(oRow("Entry Date"))) & _
                    "' AND [Exit Date] = '" & String.Format(mdtTransactions.Locale, "{0:o}", CDate(oRow("Exit Date"))) & _
                    "' AND [ManagerID] = '" & SQLFixup(CStr(oRow("ManagerID"))) & "'"

            End If

        End If

    End Sub

    ''' <summary>
    ''' In virtual broker mode there is no context menu at all. Otherwise a right-click shows Edit
    ''' and Remove only when a row is selected, while Add is always shown.
    ''' </summary>
    Private Sub tdbHistPositions_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tdbHistPositions.MouseUp

        If mbVirtualBroker Then Return

        If e.Button = Windows.Forms.MouseButtons.Right Then

            mnuPositionsEdit.Visible = tdbHistPositions.SelectedRows.Count > 0
            mnuPositionsRemove.Visible = tdbHistPositions.SelectedRows.Count > 0

            'First show the popup menu
            mnuPositions.Show(tdbHistPositions, New System.Drawing.Point(e.X, e.Y))

        End If

    End Sub

    ''' <summary>
    ''' The selection is an index into the view, so after a re-sort the same index would point at a
    ''' different position. Clearing it first avoids editing or deleting the wrong row.
    ''' </summary>
    Private Sub tdbHistPositions_HeadClick(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles tdbHistPositions.HeadClick

        'Deselect all rows before sorting the grid
        moGridPositions.SelectRow(-1)

        'Sort grid with column clicked
        mdvPositions.Sort = moCustomSort.GetSort(tdbHistPositions.Splits(0).DisplayColumns(e.ColIndex))
        ' The new sort text goes back to moCustomSort together with every display column, the same
        ' pairing Initialize uses after loading the saved sort.
        moCustomSort.SetSort(tdbHistPositions.Splits(0).DisplayColumns, mdvPositions.Sort)

    End Sub

    ''' <summary>
    ''' Same steps as the positions header click, applied to the child grid and its view.
    ''' </summary>
    Private Sub tdbHPTransactions_HeadClick(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles tdbHPTransactions.HeadClick

        'Deselect all rows before sorting the grid
        moGridTransactions.SelectRow(-1)

        'Sort grid with column clicked
        mdvTransactions.Sort = moCustomSort.GetSort(tdbHPTransactions.Splits(0).DisplayColumns(e.ColIndex))
        moCustomSort.SetSort(tdbHPTransactions.Splits(0).DisplayColumns, mdvTransactions.Sort)

    End Sub

    ''' <summary>
    ''' Called only for columns whose NumberFormat is "FormatText Event", which InitializeGrids sets
    ''' on Symbol, both dates and both prices. Any case not handled below leaves e.Value as the grid
    ''' produced it.
    ''' </summary>
    Private Sub tdbHistPositions_FormatText(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FormatTextEventArgs) Handles tdbHistPositions.FormatText

        Dim sDataField As String = e.Column.DataField
        Dim nSymbolType As enuSymbolType
        Dim dtDate As Date
        Dim dPrice As Double
        Dim sDescription As String

        ' Indexes outside mdvPositions are ignored, so a stale or new-row index cannot throw.
        If e.Row < 0 Or e.Row >= mdvPositions.Count Then Return

        If StrComp(sDataField, "Symbol", CompareMethod.Text) = 0 Then

            nSymbolType = CType(mdvPositions(e.Row)("SymbolType"), enuSymbolType)
            sDescription = CStr(mdvPositions(e.Row)(sDataField))

            If nSymbolType = enuSymbolType.OptionEquity Then

                ' Option symbols are shown as the short contract description from
                ' OptionContractDescriptionShort. Every other symbol type shows the raw text.
                e.Value = OptionContractDescriptionShort(sDescription, True, False)

            Else

                e.Value = sDescription

            End If

        ElseIf StrComp(sDataField, "Entry Date", CompareMethod.Text) = 0 Or StrComp(sDataField, "Exit Date", CompareMethod.Text) = 0 Then

            dtDate = CDate(mdvPositions(e.Row)(sDataField))

            ' Dates on or before the cutoff in the literal mean the position has no such date. The
            ' cell shows "No Entry" or "No Exit" instead of a date.
            If dtDate <= #1/1/1970# Then

                If StrComp(sDataField, "Entry Date", CompareMethod.Text) = 0 Then
                    e.Value = TL("No Entry")
                Else
                    e.Value = TL("No Exit")
                End If

            Else

                ' When the time part is exactly midnight, only the date is shown; a value with any
                ' hour, minute or second keeps the grid's own formatting. The Exit Date cell uses
                ' the same rule.
                If Hour(dtDate).CompareTo(0) = 0 And Minute(dtDate).CompareTo(0) = 0 And Second(dtDate).CompareTo(0) = 0 Then
                    e.Value = dtDate.Date
                End If

            End If

        ElseIf StrComp(sDataField, "Entry Price", CompareMethod.Text) = 0 Or StrComp(sDataField, "Exit Price", CompareMethod.Text) = 0 Then

            nSymbolType = CType(mdvPositions(e.Row)("SymbolType"), enuSymbolType)
            dPrice = CDbl(mdvPositions(e.Row)(sDataField))

            ' Futures and forex pass a finer step (0.00001) to RoundPrice than every other symbol
            ' type (0.0001).
            If nSymbolType = enuSymbolType.FutureEquity Or nSymbolType = enuSymbolType.Forex Then

                e.Value = RoundPrice(dPrice, 0.00001).ToString()

            Else

                e.Value = RoundPrice(dPrice, 0.0001).ToString()

            End If

        End If


    End Sub

    ''' <summary>
    ''' Called for Realized P/L only, the one positions column with FetchStyle enabled in
    ''' InitializeGrids.
    ''' </summary>
    Private Sub tdbHistPositions_FetchCellStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchCellStyleEventArgs) Handles tdbHistPositions.FetchCellStyle

        Dim sDataField As String = e.Column.DataColumn.DataField
        Dim dValue As Double

        If e.Row < 0 Or e.Row >= mdvPositions.Count Then Return

        If sDataField.CompareTo("Realized P/L") = 0 Then

            ' Rounding to cents happens before the sign test, so a residue such as -0.004 rounds
            ' to 0 and is shown in black, not red.
            dValue = Math.Round(CDbl(mdvPositions(e.Row)(sDataField)), 2)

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
    ''' Opens a chart for the double-clicked position through OnChartSymbol. The index is
    ''' bounds-checked against the view before any cell is read.
    ''' </summary>
    Private Sub tdbHistPositions_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tdbHistPositions.DoubleClick

        Dim nSelectedRow As Int32
        Dim sAccountName As String
        Dim sSymbol As String
        Dim sCountry As String
        Dim sExchange As String
        Dim nSymbolType As enuSymbolType

        If tdbHistPositions.SelectedRows.Count > 0 Then

            'Get current selected row in the grid
            nSelectedRow = tdbHistPositions.SelectedRows(0)
            If nSelectedRow < 0 Or nSelectedRow >= mdvPositions.Count Then Return

            sAccountName = CStr(mdvPositions(nSelectedRow)("Account Name"))
            sSymbol = CStr(mdvPositions(nSelectedRow)("Symbol"))
            sCountry = CStr(mdvPositions(nSelectedRow)("Country"))
            sExchange = CStr(mdvPositions(nSelectedRow)("Exchange"))
            nSymbolType = CType(mdvPositions(nSelectedRow)("SymbolType"), enuSymbolType)

            RaiseEvent OnChartSymbol(sAccountName, sSymbol, sCountry, sExchange, nSymbolType)

        End If

    End Sub

    ''' <summary>
    ''' Formats the transaction grid's coded columns. Order Action and Order Type are stored as
    ''' Int16 and turned into text by OrderActionToString and OrderTypeToString.
    ''' </summary>
    Private Sub tdbHPTransactions_FormatText(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FormatTextEventArgs) Handles tdbHPTransactions.FormatText

        Dim oCultureInfo As System.Globalization.CultureInfo
        Dim sDataField As String = e.Column.DataField
        Dim nOrderAction As IOrder.enuOrderAction
        Dim nOrderType As IOrder.enuOrderType
        Dim nSymbolType As enuSymbolType
        Dim dtDate As Date
        Dim dPrice As Double

        If e.Row < 0 Or e.Row >= mdvTransactions.Count Then Return

        If StrComp(sDataField, "Order Action", CompareMethod.Text) = 0 Then

            nOrderAction = CType(mdvTransactions(e.Row)(sDataField), IOrder.enuOrderAction)
            e.Value = OrderActionToString(nOrderAction)

        ElseIf StrComp(sDataField, "Order Type", CompareMethod.Text) = 0 Then

            ' e.Value is cleared first because the prefix and the order type are concatenated onto
            ' it. For example, a multi-leg row shows "Multi-Leg " followed by the type text.
            e.Value = ""
            nOrderType = CType(mdvTransactions(e.Row)(sDataField), IOrder.enuOrderType)
            If CBool(mdvTransactions(e.Row)("MultiLeg")) Then e.Value = "Multi-Leg "
            e.Value += OrderTypeToString(nOrderType)

        ElseIf StrComp(sDataField, "Transaction Date", CompareMethod.Text) = 0 Then

            dtDate = CDate(mdvTransactions(e.Row)(sDataField))

            ' Midnight transaction times show as a date only, the same rule used for position
            ' dates.
            If Hour(dtDate).CompareTo(0) = 0 And Minute(dtDate).CompareTo(0) = 0 And Second(dtDate).CompareTo(0) = 0 Then
                e.Value = dtDate.Date
            End If

        ElseIf StrComp(sDataField, "Price", CompareMethod.Text) = 0 Then

            nSymbolType = CType(mdvTransactions(e.Row)("SymbolType"), enuSymbolType)
            dPrice = CDbl(mdvTransactions(e.Row)(sDataField))

            ' Same price steps as the positions grid: 0.00001 for futures and forex, 0.0001
            ' otherwise.
            If nSymbolType = enuSymbolType.FutureEquity Or nSymbolType = enuSymbolType.Forex Then

                e.Value = RoundPrice(dPrice, 0.00001).ToString()

            Else

                e.Value = RoundPrice(dPrice, 0.0001).ToString()

            End If


        ElseIf StrComp(sDataField, "Fees", CompareMethod.Text) = 0 Then

            ' The "0.00###" pattern shows two to five decimals after the current culture's
            ' currency symbol. For example, 1.5 shows as the symbol plus "1.50", and 0.123456
            ' shows as the symbol plus "0.12346". Commission and Transaction Amount use the grid's
            ' "Currency" format instead.
            oCultureInfo = New System.Globalization.CultureInfo(System.Globalization.CultureInfo.CurrentCulture.Name)
            e.Value = String.Format("{0}{1}", oCultureInfo.NumberFormat.CurrencySymbol, Format(mdvTransactions(e.Row)(sDataField), "0.00###"))

        End If

    End Sub

    ''' <summary>
    ''' Row styles are fetched only for the transaction grid (FetchRowStyles is True there and False
    ''' for positions). Multi-leg rows get a yellow background.
    ''' </summary>
    Private Sub tdbHPTransactions_FetchRowStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchRowStyleEventArgs) Handles tdbHPTransactions.FetchRowStyle

        If e.Row < 0 Or e.Row >= mdvTransactions.Count Then Return

        If CBool(mdvTransactions(e.Row)("MultiLeg")) Then
            e.CellStyle.BackColor = System.Drawing.Color.Yellow
        End If

    End Sub

    ''' <summary>
    ''' Called for Transaction Amount only, the one transaction column with FetchStyle enabled.
    ''' </summary>
    Private Sub tdbHPTransactions_FetchCellStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchCellStyleEventArgs) Handles tdbHPTransactions.FetchCellStyle

        Dim sDataField As String = e.Column.DataColumn.DataField
        Dim dValue As Double

        If e.Row < 0 Or e.Row >= mdvTransactions.Count Then Return

        ' Both names are upper-cased, so the match ignores case.
        If sDataField.ToUpper.CompareTo("Transaction Amount".ToUpper) = 0 Then

            ' No rounding here, unlike Realized P/L, so an amount of -0.001 is still shown in red.
            dValue = CDbl(mdvTransactions(e.Row)(sDataField))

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
    ''' Adds 2 pixels per row, plus the caption, the horizontal bar and 8 pixels of margin. For
    ''' example, a caption of 20, three rows of height 16 and a 17-pixel bar give 20 + 54 + 17 + 8 =
    ''' 99.
    ''' </summary>
    Private Sub tdbHPTransactions_BindingContextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tdbHPTransactions.BindingContextChanged

        'even though autosize is pre-defined on the control,
        'if there are no records to currently display, it won't size
        'correctly so we do it explicitely plus we need to add the
        'the amount of vertical scroll bar to be able to exclude it
        'when necessary.. this is important since we change the visibility
        'of that scroll bar
        tdbHPTransactions.Height = tdbHPTransactions.CaptionHeight + (tdbHPTransactions.Splits(0).Rows.Count * (tdbHPTransactions.RowHeight + 2)) + tdbHPTransactions.Splits(0).HScrollBar.Height + 8

    End Sub

#End Region

#Region "Friend Subs/Functions"

    ''' <summary>
    ''' Must run before any other Friend method, because they all use the tables, views, grid
    ''' wrappers or scroll bars created here. mbVirtualBroker is set first because InitializeGrids
    ''' reads it to decide which columns to show.
    ''' </summary>
    Friend Overloads Sub Initialize(ByVal oINI As CIni, ByVal bVirtualBroker As Boolean)

        mbVirtualBroker = bVirtualBroker

        'Initialize dataset
        InitializeDataTables()

        'Setup dataview
        mdvPositions = New DataView(mdtPositions)
        mdvTransactions = New DataView(mdtTransactions)

        ' Setup custom sort utility instance
        moCustomSort = New CCustomSort()

        'Load column info
        mdvPositions.Sort = oINI.LoadData(INI_SECTION_SETTINGS, INI_ITEM_HIST_POSITIONS_SORT, "")
        ' The positions sort defaults to empty text, meaning unsorted. Both sorts are applied to
        ' the views before SetSort and before the grids are bound.
        mdvTransactions.Sort = oINI.LoadData(INI_SECTION_SETTINGS, INI_ITEM_HIST_TRANSACTIONS_SORT, "[Transaction Date] Asc")

        moCustomSort.SetSort(tdbHistPositions.Splits(0).DisplayColumns, mdvPositions.Sort)
        moCustomSort.SetSort(tdbHPTransactions.Splits(0).DisplayColumns, mdvTransactions.Sort)

        'Initialize both historical positions and transactions grids
        InitializeGrids(oINI)

        'Enable/disable delete and edit buttons
        cmdInsertPosition.Enabled = Not mbVirtualBroker
        cmdEditPosition.Enabled = (tdbHistPositions.SelectedRows.Count <> 0) And Not mbVirtualBroker
        cmdDeletePosition.Enabled = (tdbHistPositions.SelectedRows.Count <> 0) And Not mbVirtualBroker
        cmdInsertPosition.Visible = Not mbVirtualBroker
        cmdEditPosition.Visible = Not mbVirtualBroker
        cmdDeletePosition.Visible = Not mbVirtualBroker

        ' The casts assume the grid's first child control is its vertical bar and the second its
        ' horizontal bar. Any other order throws an InvalidCastException here.
        moPVScrollBar = CType(tdbHistPositions.Controls(0), VScrollBar)
        moPHScrollBar = CType(tdbHistPositions.Controls(1), HScrollBar)

        moTVScrollBar = CType(tdbHPTransactions.Controls(0), VScrollBar)
        moTHScrollBar = CType(tdbHPTransactions.Controls(1), HScrollBar)

        ' With the buttons hidden in virtual broker mode, the positions grid is widened to nearly
        ' the full control width.
        If bVirtualBroker Then tdbHistPositions.Width = Width - 4

    End Sub

    ''' <summary>
    ''' Creates both tables. Positions get an eight-column primary key, so Rows.Add throws a
    ''' ConstraintException on a duplicate key. Transactions have no key, so duplicates are allowed;
    ''' this is why AddTransactions deletes before it inserts.
    ''' </summary>
    Private Sub InitializeDataTables()

        ' Upper bound 7 gives eight elements, one for each key column set below.
        Dim aryPrimaryKey(7) As DataColumn

        mdtPositions = New DataTable(POSITIONS_TABLE)
        mdtPositions.Columns.Add("Account Name", Type.GetType("System.String"))
        mdtPositions.Columns.Add("Symbol", Type.GetType("System.String"))
        mdtPositions.Columns.Add("Country", Type.GetType("System.String"))
        mdtPositions.Columns.Add("Exchange", Type.GetType("System.String"))
        mdtPositions.Columns.Add("SymbolType", Type.GetType("System.Int16"))
        mdtPositions.Columns.Add("Quantity", Type.GetType("System.Single"))
        mdtPositions.Columns.Add("Entry Date", Type.GetType("System.DateTime"))
        mdtPositions.Columns.Add("Exit Date", Type.GetType("System.DateTime"))
        mdtPositions.Columns.Add("Entry Price", Type.GetType("System.Double"))
        mdtPositions.Columns.Add("Exit Price", Type.GetType("System.Double"))
        mdtPositions.Columns.Add("Realized P/L", Type.GetType("System.Double"))
        mdtPositions.Columns.Add("ManagerID", Type.GetType("System.String"))
        mdtPositions.Columns.Add("Memo", Type.GetType("System.String"))

        aryPrimaryKey(0) = mdtPositions.Columns("Account Name")
        aryPrimaryKey(1) = mdtPositions.Columns("Symbol")
        aryPrimaryKey(2) = mdtPositions.Columns("Country")
        aryPrimaryKey(3) = mdtPositions.Columns("Exchange")
        aryPrimaryKey(4) = mdtPositions.Columns("SymbolType")
        aryPrimaryKey(5) = mdtPositions.Columns("Entry Date")
        aryPrimaryKey(6) = mdtPositions.Columns("Exit Date")
        aryPrimaryKey(7) = mdtPositions.Columns("ManagerID")

        ' This key is what AddHistPositions relies on to reject a repeated position, since it adds
        ' rows without checking first.
        mdtPositions.PrimaryKey = aryPrimaryKey

        mdtTransactions = New DataTable(TRANSACTIONS_TABLE)
        mdtTransactions.Columns.Add("Account Name", Type.GetType("System.String"))
        mdtTransactions.Columns.Add("Symbol", Type.GetType("System.String"))
        mdtTransactions.Columns.Add("Country", Type.GetType("System.String"))
        mdtTransactions.Columns.Add("Exchange", Type.GetType("System.String"))
        mdtTransactions.Columns.Add("SymbolType", Type.GetType("System.Int16"))
        mdtTransactions.Columns.Add("Entry Date", Type.GetType("System.DateTime"))
        mdtTransactions.Columns.Add("Exit Date", Type.GetType("System.DateTime"))
        mdtTransactions.Columns.Add("Transaction Date", Type.GetType("System.DateTime"))
        mdtTransactions.Columns.Add("Order Action", Type.GetType("System.Int16"))
        mdtTransactions.Columns.Add("Order Type", Type.GetType("System.Int16"))
        mdtTransactions.Columns.Add("Quantity", Type.GetType("System.Single"))
        mdtTransactions.Columns.Add("Price", Type.GetType("System.Double"))
        mdtTransactions.Columns.Add("Commission", Type.GetType("System.Double"))
        mdtTransactions.Columns.Add("Fees", Type.GetType("System.Double"))
        mdtTransactions.Columns.Add("Transaction Amount", Type.GetType("System.Double"))
        mdtTransactions.Columns.Add("ManagerID", Type.GetType("System.String"))
        mdtTransactions.Columns.Add("MultiLeg", Type.GetType("System.Boolean"))

    End Sub

    ''' <summary>
    ''' Sets up both grids: layout, column widths, selection mode, visibility and formats. It binds
    ''' the views last, after all column settings are in place.
    ''' </summary>
    Private Sub InitializeGrids(ByVal oINI As CIni)

        ' Width lists for the positions and transaction columns, handed to LoadGrid with the INI.
        Dim lngPositionColWidths() As Integer = {130, 130, 70, 80, 130, 130, 70, 70, 65, 50}
        Dim lngTransactionColWidths() As Integer = {120, 80, 100, 50, 60, 70, 70, 90, 0, 0}

        InitGrid(tdbHistPositions)            'set grid layout for consistency across controls/forms
        InitGrid(tdbHPTransactions)

        LoadGrid(oINI, tdbHistPositions, lngPositionColWidths)
        LoadGrid(oINI, tdbHPTransactions, lngTransactionColWidths)

        ' Single-row selection means SelectedRows(0) is the only selected row everywhere in this
        ' control.
        moGridPositions = New CGrid(tdbHistPositions, CGrid.enuMultiSelect.SingleRowOnly, True)
        moGridTransactions = New CGrid(tdbHPTransactions, CGrid.enuMultiSelect.SingleRowOnly, True)

        moGridPositions.PageOneRow = True
        moGridTransactions.PageOneRow = True

        tdbHistPositions.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.NoMarquee
        tdbHPTransactions.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.NoMarquee

        'b/c we use this property to get the highlight in the row.. we can't select an individual column
        tdbHistPositions.AllowColSelect = False
        tdbHPTransactions.AllowColSelect = False

        tdbHistPositions.Splits(0).DisplayColumns("Account Name").Visible = False
        ' Memo is hidden in virtual broker mode, while Fees is shown only in that mode.
        tdbHistPositions.Splits(0).DisplayColumns("Memo").Visible = Not mbVirtualBroker
        tdbHPTransactions.Splits(0).DisplayColumns("Fees").Visible = mbVirtualBroker
        tdbHPTransactions.Splits(0).DisplayColumns("ManagerID").Visible = False
        tdbHPTransactions.Splits(0).DisplayColumns("MultiLeg").Visible = False

        'Set symbol width to 90
        If tdbHistPositions.Splits(0).DisplayColumns("Symbol").Width < 90 Then
            tdbHistPositions.Splits(0).DisplayColumns("Symbol").Width = 90
        End If

        'Setup C1TrueDBGrid number formats
        tdbHistPositions.Splits(0).DisplayColumns("Symbol").DataColumn.NumberFormat = "FormatText Event"
        tdbHistPositions.Splits(0).DisplayColumns("Entry Date").DataColumn.NumberFormat = "FormatText Event"
        tdbHistPositions.Splits(0).DisplayColumns("Exit Date").DataColumn.NumberFormat = "FormatText Event"
        tdbHistPositions.Splits(0).DisplayColumns("Entry Price").DataColumn.NumberFormat = "FormatText Event"
        tdbHistPositions.Splits(0).DisplayColumns("Exit Price").DataColumn.NumberFormat = "FormatText Event"
        tdbHistPositions.Splits(0).DisplayColumns("Realized P/L").DataColumn.NumberFormat = "Currency"
        tdbHPTransactions.Splits(0).DisplayColumns("Order Action").DataColumn.NumberFormat = "FormatText Event"
        tdbHPTransactions.Splits(0).DisplayColumns("Order Type").DataColumn.NumberFormat = "FormatText Event"
        tdbHPTransactions.Splits(0).DisplayColumns("Price").DataColumn.NumberFormat = "FormatText Event"
        tdbHPTransactions.Splits(0).DisplayColumns("Commission").DataColumn.NumberFormat = "Currency"
        tdbHPTransactions.Splits(0).DisplayColumns("Fees").DataColumn.NumberFormat = "FormatText Event"
        tdbHPTransactions.Splits(0).DisplayColumns("Transaction Amount").DataColumn.NumberFormat = "Currency"

        'Setup style property for color coding columns
        tdbHistPositions.Splits(0).DisplayColumns("Realized P/L").FetchStyle = True
        tdbHPTransactions.Splits(0).DisplayColumns("Transaction Amount").FetchStyle = True

        tdbHistPositions.FetchRowStyles = False
        tdbHPTransactions.FetchRowStyles = True

        ' The master is bound first, then the transaction grid is attached as its child, then the
        ' child is bound to the transaction view that SelectionChanged filters.
        tdbHistPositions.SetDataBinding(mdvPositions, "", True)
        tdbHistPositions.ChildGrid = tdbHPTransactions
        tdbHPTransactions.SetDataBinding(mdvTransactions, "", True)

    End Sub

    ''' <summary>
    ''' Saves the grid layouts and both sort strings while the views still exist, then disposes and
    ''' clears the fields. Any later call to another Friend method would hit Nothing fields.
    ''' </summary>
    Friend Sub Terminate(ByVal oINI As CIni)

        SaveGrid(oINI, tdbHistPositions)
        SaveGrid(oINI, tdbHPTransactions)

        oINI.SaveData(INI_SECTION_SETTINGS, INI_ITEM_HIST_POSITIONS_SORT, mdvPositions.Sort)
        oINI.SaveData(INI_SECTION_SETTINGS, INI_ITEM_HIST_TRANSACTIONS_SORT, mdvTransactions.Sort)

        'Destroy dataviews
        mdtPositions.Dispose()
        mdvPositions.Dispose()
        mdtTransactions.Dispose()
        mdvTransactions.Dispose()
        moCustomSort.Dispose()

        mdtPositions = Nothing
        mdvPositions = Nothing
        mdtTransactions = Nothing
        mdvTransactions = Nothing
        moCustomSort = Nothing

        'Destroy grid objects
        moGridPositions = Nothing
        moGridTransactions = Nothing

    End Sub

    ''' <summary>
    ''' When the account name is unchanged, nothing happens and the current per-position transaction
    ''' filter stays.
    ''' </summary>
    Friend Sub ChangeAccount(ByVal oAccount As IAccount)

        'If same account do nothing
        If msAccountName = oAccount.AccountName Then Return

        msAccountName = oAccount.AccountName
        ' Both views get the same account-only filter. This discards any per-position transaction
        ' filter that SelectionChanged had set.
        mdvTransactions.RowFilter = "[Account Name] = '" & SQLFixup(msAccountName) & "'"
        mdvPositions.RowFilter = mdvTransactions.RowFilter

        ' Clears the selection, since its index referred to the old account's rows.
        moGridPositions.SelectRow(-1)

    End Sub

    ''' <summary>
    ''' Bulk load with no existence check, no layout suspension and no scroll restore. A position
    ''' whose key is already in the table makes Rows.Add throw a ConstraintException.
    ''' </summary>
    Friend Sub AddHistPositions(ByVal colHistPositions As IPositionHistCollection)

        'Positions
        Dim oPositionManager As IPositionManager
        Dim oPosition As IPosition
        Dim oPositionRow As DataRow
        Dim oTransactionRow As DataRow
        Dim oTransaction As IPosition.TypePositionTransaction

        For Each oPositionManager In colHistPositions.Positions

            For Each oPosition In oPositionManager.Positions

                oPositionRow = mdtPositions.NewRow
                oPositionRow("Account Name") = oPosition.AccountName
                oPositionRow("Symbol") = oPosition.Symbol
                oPositionRow("Country") = oPosition.Country
                oPositionRow("Exchange") = oPosition.Exchange
                oPositionRow("SymbolType") = oPosition.SymbolType
                ' Quantity is the peak running quantity computed by DetermineMaxQuantity, not a
                ' single transaction's quantity.
                oPositionRow("Quantity") = DetermineMaxQuantity(oPosition)
                oPositionRow("Entry Date") = oPosition.EntryDate
                oPositionRow("Exit Date") = oPosition.ExitDate
                oPositionRow("Entry Price") = oPosition.EntryPrice
                oPositionRow("Exit Price") = oPosition.ExitPrice
                oPositionRow("Realized P/L") = oPosition.RealizedPL
                oPositionRow("ManagerID") = oPosition.ManagerID
                oPositionRow("Memo") = oPosition.Memo
                mdtPositions.Rows.Add(oPositionRow)

                'Positions Transactions
                For Each oTransaction In oPosition.Transactions

                    ' Each transaction row copies the position's key columns, so the position
                    ' filters in SelectionChanged and AddTransactions can find it.
                    oTransactionRow = mdtTransactions.NewRow
                    oTransactionRow("Account Name") = oPosition.AccountName
                    oTransactionRow("Symbol") = oPosition.Symbol
                    oTransactionRow("Country") = oPosition.Country
                    oTransactionRow("Exchange") = oPosition.Exchange
                    oTransactionRow("SymbolType") = oPosition.SymbolType
                    oTransactionRow("Entry Date") = oPosition.EntryDate
                    oTransactionRow("Exit Date") = oPosition.ExitDate
                    oTransactionRow("Transaction Date") = oTransaction.dTransDate
                    oTransactionRow("Order Action") = oTransaction.nOrderAction
                    oTransactionRow("Order Type") = oTransaction.nOrderType
                    oTransactionRow("Quantity") = oTransaction.fQuantity
                    oTransactionRow("Price") = oTransaction.dPrice
                    oTransactionRow("Commission") = oTransaction.dCommission
                    oTransactionRow("Fees") = oTransaction.dFees
                    oTransactionRow("Transaction Amount") = oTransaction.dAmount
                    oTransactionRow("ManagerID") = oPosition.ManagerID
                    oTransactionRow("MultiLeg") = oTransaction.bMultiLeg
                    mdtTransactions.Rows.Add(oTransactionRow)

                Next

            Next

        Next

    End Sub

    ''' <summary>
    ''' Adds one position only when no row with the same eight key values exists. If one exists,
    ''' nothing changes, not even its transactions.
    ''' </summary>
    Friend Sub AddHistPosition(ByVal oPosition As IPosition)

        Dim oPositionRow As DataRow
        Dim dvPosition As New DataView(mdtPositions)
        Dim bChildGridVisible As Boolean

        dvPosition.RowFilter = "[Account Name] = '" & SQLFixup(oPosition.AccountName) & _
            "' AND [Symbol] = '" & SQLFixup(oPosition.Symbol) & _
            "' AND [Country] = '" & SQLFixup(oPosition.Country) & _
            "' AND [Exchange] = '" & SQLFixup(oPosition.Exchange) & _
            "' AND [SymbolType] = " & CStr(oPosition.SymbolType) & _
            " AND [Entry Date] = '" & String.Format(mdtPositions.Locale, "{0:o}", oPosition.EntryDate) & _
            "' AND [Exit Date] = '" & String.Format(mdtPositions.Locale, "{0:o}", oPosition.ExitDate) & _
            "' AND [ManagerID] = '" & SQLFixup(oPosition.ManagerID) & "'"

        If dvPosition.Count = 0 Then

            oPositionRow = mdtPositions.NewRow
            oPositionRow("Account Name") = oPosition.AccountName
            oPositionRow("Symbol") = oPosition.Symbol
            oPositionRow("Country") = oPosition.Country
            oPositionRow("Exchange") = oPosition.Exchange
            oPositionRow("SymbolType") = oPosition.SymbolType
            oPositionRow("Quantity") = DetermineMaxQuantity(oPosition)
            oPositionRow("Entry Date") = oPosition.EntryDate
            oPositionRow("Exit Date") = oPosition.ExitDate
            oPositionRow("Entry Price") = oPosition.EntryPrice
            oPositionRow("Exit Price") = oPosition.ExitPrice
            oPositionRow("Realized P/L") = oPosition.RealizedPL
            oPositionRow("ManagerID") = oPosition.ManagerID
            oPositionRow("Memo") = oPosition.Memo

            'Add Position to datatable
            tdbHistPositions.SuspendLayout()
            Try
                ' Records whether the child grid was open before the add, so it can be expanded
                ' again afterwards.
                bChildGridVisible = tdbHistPositions.ChildGrid.Visible
                mdtPositions.Rows.Add(oPositionRow)
            Finally
                ' The saved vertical position is restored only when it still lies within the bar's
                ' Minimum and Maximum. Because this is in Finally, it runs even if Rows.Add
                ' throws.
                If mnPVScrollValue >= moPVScrollBar.Minimum Then
                    If mnPVScrollValue <= moPVScrollBar.Maximum Then
                        moPVScrollBar.Value = mnPVScrollValue
                    End If
                End If
                If bChildGridVisible Then tdbHistPositions.ExpandChild()
                tdbHistPositions.ResumeLayout()
            End Try
            ' Runs only after the position row is in place. It replaces any transactions already
            ' stored under this key.
            AddTransactions(oPosition)

        End If

    End Sub

    ''' <summary>
    ''' Updates the non-key columns of an existing position row, then replaces its transactions. A
    ''' position with no matching row is ignored.
    ''' </summary>
    Friend Sub UpdateHistPosition(ByVal oPosition As IPosition)

        Dim dvPosition As New DataView(mdtPositions)
        Dim oPositionRow As DataRowView
        Dim bChildGridVisible As Boolean

        ' The filter includes ManagerID, so dvPosition(0) is this manager's row. Entry Date
        ' and Exit Date are written back with the same values they were matched on.
        dvPosition.RowFilter = "[Account Name] = '" & SQLFixup(oPosition.AccountName) & _
            "' AND [Symbol] = '" & SQLFixup(oPosition.Symbol) & _
            "' AND [Country] = '" & SQLFixup(oPosition.Country) & _
            "' AND [Exchange] = '" & SQLFixup(oPosition.Exchange) & _
            "' AND [SymbolType] = " & CStr(oPosition.SymbolType) & _
            " AND [Entry Date] = '" & String.Format(mdtPositions.Locale, "{0:o}", oPosition.EntryDate) & _
            "' AND [Exit Date] = '" & String.Format(mdtPositions.Locale, "{0:o}", oPosition.ExitDate) & _
            "' AND [ManagerID] = '" & SQLFixup(oPosition.ManagerID) & "'"

        If dvPosition.Count > 0 Then

            oPositionRow = dvPosition(0)

            'Update Position to datatable
            tdbHistPositions.SuspendLayout()
            Try
                bChildGridVisible = tdbHistPositions.ChildGrid.Visible
                ' Changes are made through the DataRowView of the filtered view. The view holds
                ' one row at most, because the filter covers the whole primary key.
                oPositionRow("Quantity") = DetermineMaxQuantity(oPosition)
                oPositionRow("Entry Date") = oPosition.EntryDate
                oPositionRow("Exit Date") = oPosition.ExitDate
                oPositionRow("Entry Price") = oPosition.EntryPrice
                oPositionRow("Exit Price") = oPosition.ExitPrice
                oPositionRow("Realized P/L") = oPosition.RealizedPL
                oPositionRow("Memo") = oPosition.Memo
            Finally
                If mnPVScrollValue >= moPVScrollBar.Minimum Then
                    If mnPVScrollValue <= moPVScrollBar.Maximum Then
                        moPVScrollBar.Value = mnPVScrollValue
                    End If
                End If
                If bChildGridVisible Then tdbHistPositions.ExpandChild()
                tdbHistPositions.ResumeLayout()
            End Try
            ' Re-inserts the transactions so the child grid reflects the updated position.
            AddTransactions(oPosition)

        Else
        End If

    End Sub

    ''' <summary>
    ''' Deletes a position and its transactions. Entry or exit dates on or before the cutoff are
    ''' left out of both filters. For example, a position with no entry date removes every row that
    ''' matches the other key columns, whatever its entry date.
    ''' </summary>
    Friend Sub RemoveHistPosition(ByVal oPosition As IPosition)

        Dim dvPositions As New DataView(mdtPositions)
        Dim dvTransactions As New DataView(mdtTransactions)

        dvPositions.RowFilter = "[Account Name] = '" & SQLFixup(oPosition.AccountName) & _
            "' AND [Symbol] = '" & SQLFixup(oPosition.Symbol) & _
            "' AND [Country] = '" & SQLFixup(oPosition.Country) & _
            "' AND [Exchange] = '" & SQLFixup(oPosition.Exchange) & _
            "' AND [SymbolType] = " & CStr(oPosition.SymbolType) & _
            " " & IIf(oPosition.EntryDate > #1/1/1970#, "AND [Entry Date] = '" & String.Format(mdtPositions.Locale, "{0:o}", oPosition.EntryDate) & "' ", "").ToString() & _
            IIf(oPosition.ExitDate > #1/1/1970#, "AND [Exit Date] = '" & String.Format(mdtPositions.Locale, "{0:o}", oPosition.ExitDate) & "'", "").ToString & _
            " AND [ManagerID] = '" & SQLFixup(oPosition.ManagerID) & "'"

        dvTransactions.RowFilter = "[Account Name] = '" & SQLFixup(oPosition.AccountName) & _
        "' AND [Symbol] = '" & SQLFixup(oPosition.Symbol) & _
        "' AND [Country] = '" & SQLFixup(oPosition.Country) & _
        "' AND [Exchange] = '" & SQLFixup(oPosition.Exchange) & _
        "' AND [SymbolType] = " & CStr(oPosition.SymbolType) & _
        " " & IIf(oPosition.EntryDate > #1/1/1970#, "AND [Entry Date] = '" & String.Format(mdtTransactions.Locale, "{0:o}", oPosition.EntryDate) & "' ", "").ToString() & _
        IIf(oPosition.ExitDate > #1/1/1970#, "AND [Exit Date] = '" & String.Format(mdtTransactions.Locale, "{0:o}", oPosition.ExitDate) & "'", "").ToString & _
        " AND [ManagerID] = '" & SQLFixup(oPosition.ManagerID) & "'"

        'turn off child grid
        If tdbHistPositions.ChildGrid.Visible = True Then
            ' The child grid is collapsed only when it is showing this exact position. The
            ' SelectionChanged filter text matches this one character for character, ignoring
            ' case, when both dates are after the cutoff.
            If StrComp(mdvTransactions.RowFilter, dvTransactions.RowFilter, CompareMethod.Text) = 0 Then
                tdbHistPositions.CollapseChild()
            End If
        End If

        If dvPositions.Count > 0 Then

            tdbHistPositions.SuspendLayout()
            Try
                ' Each Delete drops the row from the filtered view, so Count shrinks and index 0
                ' is always the next matching row.
                Do While dvPositions.Count > 0
                    dvPositions.Delete(0)
                Loop
            Finally
                If mnPVScrollValue >= moPVScrollBar.Minimum Then
                    If mnPVScrollValue <= moPVScrollBar.Maximum Then
                        moPVScrollBar.Value = mnPVScrollValue
                    End If
                End If
                tdbHistPositions.ResumeLayout()
            End Try

        Else
        End If

        ' Transactions are deleted separately, because the tables are not linked by any relation
        ' here.
        If dvTransactions.Count > 0 Then

            tdbHPTransactions.SuspendLayout()
            Try
                Do While dvTransactions.Count > 0
                    dvTransactions.Delete(0)
                Loop
            Finally
                If mnTVScrollValue >= moTVScrollBar.Minimum Then
                    If mnTVScrollValue <= moTVScrollBar.Maximum Then
                        moTVScrollBar.Value = mnTVScrollValue
                    End If
                End If
                tdbHPTransactions.ResumeLayout()
            End Try

        Else
        End If

    End Sub

    ''' <summary>
    ''' Removes every position and transaction of one account. It uses the same account-only filter
    ''' text that ChangeAccount builds.
    ''' </summary>
    Friend Sub RemoveByAccount(ByVal sAccountName As String)

        Dim dvPositions As New DataView(mdtPositions)
        Dim dvTransactions As New DataView(mdtTransactions)

        'Prepare filter for delete operation
        dvPositions.RowFilter = "[Account Name] = '" & SQLFixup(sAccountName) & "'"
        dvTransactions.RowFilter = dvPositions.RowFilter

        'turn off child grid
        If tdbHistPositions.ChildGrid.Visible = True Then
            ' InStr finds the account clause both when the child grid shows the whole account
            ' (identical text) and when it shows one of that account's positions, because the
            ' SelectionChanged filter starts with the same clause.
            If InStr(mdvTransactions.RowFilter, dvPositions.RowFilter, CompareMethod.Text) > 0 Then
                tdbHistPositions.CollapseChild()
            End If
        End If

        'If any exists then delete it
        If dvPositions.Count > 0 Then

            tdbHistPositions.SuspendLayout()
            Try
                ' Deletes from the front until the filtered view is empty; the same
                ' shrinking-Count pattern as RemoveHistPosition.
                Do While dvPositions.Count > 0
                    dvPositions.Delete(0)
                Loop
            Finally
                If mnPVScrollValue >= moPVScrollBar.Minimum Then
                    If mnPVScrollValue <= moPVScrollBar.Maximum Then
                        moPVScrollBar.Value = mnPVScrollValue
                    End If
                End If
                tdbHistPositions.ResumeLayout()
            End Try

        End If

        If dvTransactions.Count > 0 Then

            tdbHPTransactions.SuspendLayout()
            Try
                Do While dvTransactions.Count > 0
                    dvTransactions.Delete(0)
                Loop
            Finally
                If mnTVScrollValue >= moTVScrollBar.Minimum Then
                    If mnTVScrollValue <= moTVScrollBar.Maximum Then
                        moTVScrollBar.Value = mnTVScrollValue
                    End If
                End If
                tdbHPTransactions.ResumeLayout()
            End Try

        End If

    End Sub

#End Region

#Region "Private Subs/Functions"

    ''' <summary>
    ''' Replaces one position's stored transactions with its current list. Calling it twice for the
    ''' same position leaves a single copy of each transaction.
    ''' </summary>
    Private Sub AddTransactions(ByVal oPosition As IPosition)

        Dim dvTransactions As New DataView(mdtTransactions)
        Dim oTransactionRow As DataRow
        Dim oTransaction As IPosition.TypePositionTransaction

        ' This filter includes ManagerID, so it matches only this manager's transactions for the
        ' symbol and dates. All of them are deleted before this position's transactions
        ' are re-inserted.
        dvTransactions.RowFilter = "[Account Name] = '" & SQLFixup(oPosition.AccountName) & _
            "' AND [Symbol] = '" & SQLFixup(oPosition.Symbol) & _
            "' AND [Country] = '" & SQLFixup(oPosition.Country) & _
            "' AND [Exchange] = '" & SQLFixup(oPosition.Exchange) & _
            "' AND [SymbolType] = " & CStr(oPosition.SymbolType) & _
            " AND [Entry Date] = '" & String.Format(mdtTransactions.Locale, "{0:o}", oPosition.EntryDate) & _
            "' AND [Exit Date] = '" & String.Format(mdtTransactions.Locale, "{0:o}", oPosition.ExitDate) & _
            "' AND [ManagerID] = '" & SQLFixup(oPosition.ManagerID) & "'"

        If dvTransactions.Count > 0 Then

            tdbHPTransactions.SuspendLayout()
            Try
                Do While dvTransactions.Count > 0
                    dvTransactions.Delete(0)
                Loop
            Finally
                If mnTVScrollValue >= moTVScrollBar.Minimum Then
                    If mnTVScrollValue <= moTVScrollBar.Maximum Then
                        moTVScrollBar.Value = mnTVScrollValue
                    End If
                End If
                tdbHPTransactions.ResumeLayout()
            End Try

        End If

        'Insert position transactions
        If oPosition.NumTransactions > 0 Then

            tdbHPTransactions.SuspendLayout()
            Try
                For Each oTransaction In oPosition.Transactions

                    oTransactionRow = mdtTransactions.NewRow
                    ' The new rows take their key from oPosition, so they match the filter
                    ' SelectionChanged builds for the same position row.
                    oTransactionRow("Account Name") = oPosition.AccountName
                    oTransactionRow("Symbol") = oPosition.Symbol
                    oTransactionRow("Country") = oPosition.Country
                    oTransactionRow("Exchange") = oPosition.Exchange
                    oTransactionRow("SymbolType") = oPosition.SymbolType
                    oTransactionRow("Entry Date") = oPosition.EntryDate
                    oTransactionRow("Exit Date") = oPosition.ExitDate
                    oTransactionRow("Transaction Date") = oTransaction.dTransDate
                    oTransactionRow("Order Action") = oTransaction.nOrderAction
                    oTransactionRow("Order Type") = oTransaction.nOrderType
                    oTransactionRow("Quantity") = oTransaction.fQuantity
                    oTransactionRow("Price") = oTransaction.dPrice
                    oTransactionRow("Commission") = oTransaction.dCommission
                    oTransactionRow("Fees") = oTransaction.dFees
                    oTransactionRow("Transaction Amount") = oTransaction.dAmount
                    oTransactionRow("ManagerID") = oPosition.ManagerID
                    oTransactionRow("MultiLeg") = oTransaction.bMultiLeg
                    mdtTransactions.Rows.Add(oTransactionRow)

                Next
            Finally
                ' The vertical position is restored a second time after the inserts, since the row
                ' count changed again.
                If mnTVScrollValue >= moTVScrollBar.Minimum Then
                    If mnTVScrollValue <= moTVScrollBar.Maximum Then
                        moTVScrollBar.Value = mnTVScrollValue
                    End If
                End If
                tdbHPTransactions.ResumeLayout()
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Sums the transaction quantities in list order and keeps the running total with the largest
    ''' magnitude, sign included. It stops at the first point where the total returns to zero. For
    ''' example, +100, +50, -150, +30 gives running totals 100, 150, 0 and returns 150, ignoring the
    ''' +30. -10, -5, +15 returns -15. No transactions returns 0.
    ''' </summary>
    Private Function DetermineMaxQuantity(ByVal oPosition As IPosition) As Single
        Dim nIndex As Integer
        Dim fLegQuantity As Single = 0.0
        Dim fMaxDeltaQuantity As Single = 0.0

        For nIndex = 0 To oPosition.NumTransactions - 1
            fLegQuantity += oPosition.Transactions(nIndex).fQuantity
            ' Comparing absolute values lets a short position's larger negative total win while
            ' keeping its negative sign.
            If System.Math.Abs(fLegQuantity) > System.Math.Abs(fMaxDeltaQuantity) Then fMaxDeltaQuantity = fLegQuantity
            ' A zero running total ends the scan, so transactions after the position first goes
            ' flat do not affect the result.
            If fLegQuantity = 0 Then Exit For
        Next

        DetermineMaxQuantity = fMaxDeltaQuantity

    End Function

#End Region

End Class
