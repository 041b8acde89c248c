' Shows the open orders of one account in a master grid, with the legs of a multi-leg order in a
' child grid, and turns user actions into events for the host to handle. The host calls Initialize
' first. Initialize builds two DataTables, wraps them in DataViews, binds the grids and captures
' the grid's scroll bars. AddOpenOrders, AddOpenOrder, UpdateOpenOrder, RemoveOpenOrder and
' RemoveByAccount then keep both tables in step with the order source. ChangeAccount filters both
' views to one account, and selecting a row narrows the legs view to that order. Terminate saves
' the grid layouts and releases the tables, so it must be the last call.
#Region "Imports"
Imports CallaRo
Imports CallaRo.ISymbol

Imports PelviLix
Imports PelviLix.modUtilityMain


#End Region

''' <summary>
''' The tables hold orders for every account that has been added. Only the views are filtered, so
''' switching accounts never reloads data.
''' </summary>
Friend Class ctlOpenOrders
    Inherits CallaRo.ctlBase

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Const INI_SECTION_SETTINGS As String = "OpenOrders Control Settings"

    Private Const INI_ITEM_OPEN_ORDERS_SORT As String = "Open Orders Sort"

    ''' <summary>
    ''' OLE color values passed through ColorTranslator.FromOle when rows are styled. STOP_COLOR is
    ''' shared by sell and cover rows, and BUY_COLOR colors buy rows.
    ''' </summary>
    Private Const STOP_COLOR As Integer = &HCF8F11
    Private Const BUY_COLOR As Integer = &H80FF80

    ''' <summary>
    ''' The control never cancels, edits or places orders itself. It only reports the order number
    ''' or account name, and the host decides what to do.
    ''' </summary>
    Friend Event OnCancelOrder(ByVal sOrderNumber As String)
    Friend Event OnEditOrder(ByVal sOrderNumber As String)
    Friend Event OnPlaceOrder(ByVal sAccountName As String)
    Friend Event OnCancelAllOrdersByAcct(ByVal sAccountName As String)
    Friend Event OnChartSymbol(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As CallaRo.enuSymbolType)

    ''' <summary>
    ''' Created in InitializeGrid. Because they are declared WithEvents, the SelectionChanged
    ''' handler below starts firing only after that assignment.
    ''' </summary>
    Private WithEvents moGridOpenOrders As PelviLix.CGrid
    Private WithEvents moGridOrderLegs As PelviLix.CGrid
    ''' <summary>
    ''' These are the master grid's own child controls, captured at the end of Initialize. Add,
    ''' update and remove use them to put the vertical position back after the bound view changes.
    ''' </summary>
    Private WithEvents moHScrollBar As System.Windows.Forms.HScrollBar
    Private WithEvents moVScrollBar As System.Windows.Forms.VScrollBar

    ''' <summary>
    ''' The tables own the rows. The views add the account filter from ChangeAccount, the date sort,
    ''' and the per-order filter on legs that SelectionChanged sets.
    ''' </summary>
    Private mdtOpenOrders As DataTable
    Private mdvOpenOrders As DataView
    Private mdtOrderLegs As DataTable
    Private mdvOrderLegs As DataView

    ''' <summary>
    ''' Set only by ChangeAccount. It stays Nothing until then, and that Nothing would be passed
    ''' with OnPlaceOrder and OnCancelAllOrdersByAcct.
    ''' </summary>
    Private msAccountName As String

    ''' <summary>
    ''' When True, the edit button is hidden and the edit menu item is never shown.
    ''' </summary>
    Private mbLiveBroker As Boolean

    ''' <summary>
    ''' Written only by the Scroll handlers. Only the vertical value is ever restored.
    ''' </summary>
    Private mnVScrollValue As Integer
    Private mnHScrollValue As Integer

    Protected Overrides Sub TranslateForm()
        cmdPlaceOrder.Text = TL("&Place Order")
        cmdEditOrder.Text = TL("&Edit Order")
        cmdCancelOrder.Text = TL("&Cancel Order")

        ttMain.SetToolTip(Me.tdbOpenOrders, TL("Open Orders"))
    End Sub

    ''' <summary>
    ''' SelectedRows(0) is a row index into mdvOpenOrders, the view the grid is bound to, so it is
    ''' checked against the view count. An out-of-range index does nothing and shows no message.
    ''' </summary>
    Private Sub cmdCancelOrder_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuOrdersCancel.Click, cmdCancelOrder.Click
        If tdbOpenOrders.SelectedRows.Count > 0 Then
            Dim nRow As Integer = tdbOpenOrders.SelectedRows(0)
            If mdvOpenOrders.Count > nRow Then
                Dim sOrderNumber As String = mdvOpenOrders(nRow)("Order Number")
                RaiseEvent OnCancelOrder(sOrderNumber)
            End If

        Else
            MsgBox(TL("Select an order to cancel."), MsgBoxStyle.Information, TL("Cancel Order"))
        End If
    End Sub

    ''' <summary>
    ''' Raises the event with the current account, not the selected row's account, so it works with
    ''' nothing selected.
    ''' </summary>
    Private Sub cmdPlaceOrder_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuOrdersPlace.Click, cmdPlaceOrder.Click
        RaiseEvent OnPlaceOrder(msAccountName)
    End Sub

    ''' <summary>
    ''' Edits are refused for accounts that the broker manager reports as traded into Elite. Other
    ''' accounts raise OnEditOrder with the row's order number.
    ''' </summary>
    Private Sub cmdEditOrder_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuOrdersEdit.Click, cmdEditOrder.Click
        If tdbOpenOrders.SelectedRows.Count > 0 Then
            Dim nRow As Integer = tdbOpenOrders.SelectedRows(0)
            If nRow < 0 Or nRow >= mdvOpenOrders.Count Then
                Exit Sub
            End If

            'cancel/replace elite trades are the only live trades that can be edited
            Dim sOrderNumber As String = mdvOpenOrders(nRow)("Order Number")
            ' The check uses the selected row's own account, not msAccountName. The message then
            ' depends on whether the order's event is eoLive.
            If goBrokerManager.AccountTradedIntoElite(mdvOpenOrders(nRow)("Account Name")) Then
                Dim nOrderEvent As CallaRo.IOrder.enuOrderEvent = CType(mdvOpenOrders(nRow)("Order Event"), Integer)
                If nOrderEvent = CallaRo.IOrder.enuOrderEvent.eoLive Then
                    MessageBox.Show(TL("Live orders that have been sent to Elite can't be edited." & vbNewLine & "You you wish to change the order, cancel this order and place a new order."), TL("Can't Edit Elite Order"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Else
                    MessageBox.Show(TL("Orders that have been sent to Elite can't be edited."), TL("Can't Edit Elite Order"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
                Exit Sub
            End If

            RaiseEvent OnEditOrder(sOrderNumber)
        Else
            MsgBox(TL("Select an order to edit."), MsgBoxStyle.Information, TL("Edit Order"))
        End If
    End Sub

    ''' <summary>
    ''' Passes the current account, not the selected row's, matching the menu item that is shown
    ''' whenever the view has any rows.
    ''' </summary>
    Private Sub mnuOrdersCancelAllByAcct_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuOrdersCancelAllByAcct.Click
        RaiseEvent OnCancelAllOrdersByAcct(msAccountName)
    End Sub

    ''' <summary>
    ''' The clipboard is cleared before the order number is stored as plain string data.
    ''' </summary>
    Private Sub mnuCopyOrderNumber_Click(sender As Object, e As System.EventArgs) Handles mnuCopyOrderNumber.Click
        If tdbOpenOrders.SelectedRows.Count > 0 Then
            Dim nRow As Integer = tdbOpenOrders.SelectedRows(0)
            If nRow < 0 Or nRow >= mdvOpenOrders.Count Then
                Exit Sub
            End If
            Dim sOrderNumber As String = mdvOpenOrders(nRow)("Order Number")

            Clipboard.Clear()
            Clipboard.SetData(DataFormats.StringFormat, sOrderNumber)
        Else
            MsgBox(TL("Select an order to copy order number to clipboard."), MsgBoxStyle.Information, TL("Edit Order"))
        End If
    End Sub

    ''' <summary>
    ''' Edit is enabled only with a selection and a non-live broker, and cancel is enabled with any
    ''' selection. With no valid row, the legs filter keeps its previous value.
    ''' </summary>
    Private Sub moGridOpenOrders_SelectionChanged() Handles moGridOpenOrders.SelectionChanged
        cmdEditOrder.Enabled = ((tdbOpenOrders.SelectedRows.Count <> 0) And (mbLiveBroker = False))
        cmdCancelOrder.Enabled = (tdbOpenOrders.SelectedRows.Count <> 0)

        If tdbOpenOrders.SelectedRows.Count <= 0 Then
            Exit Sub
        End If

        Dim nRow As Integer = tdbOpenOrders.SelectedRows(0)
        If nRow < 0 Or nRow >= mdvOpenOrders.Count Then
            Exit Sub
        End If

        Dim drOpenOrder As DataRowView = mdvOpenOrders(nRow)
        ' This filter string must match the ones built in RemoveOpenOrder and AddOrderLegs
        ' character for character. RemoveOpenOrder compares the strings to decide whether the
        ' displayed legs belong to the order being removed.
        mdvOrderLegs.RowFilter = "[Account Name] = '" & SQLFixup(drOpenOrder("Account Name")) & "' AND [Order Token] = '" & SQLFixup(drOpenOrder("Order Token")) & "'"
    End Sub

    ''' <summary>
    ''' Menu item visibility is recomputed on every right click. Cancel-all and the separator depend
    ''' on the view having rows, not on a selection.
    ''' </summary>
    Private Sub tdbOpenOrders_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tdbOpenOrders.MouseUp
        If e.Button = MouseButtons.Right Then
            mnuOrdersCancel.Visible = (tdbOpenOrders.SelectedRows.Count > 0)
            mnuOrdersEdit.Visible = ((tdbOpenOrders.SelectedRows.Count > 0) And (mbLiveBroker = False))
            mnuCopyOrderNumber.Visible = (tdbOpenOrders.SelectedRows.Count > 0)
            mnuSeparator.Visible = (mdvOpenOrders.Count <> 0)
            mnuOrdersCancelAllByAcct.Visible = (mdvOpenOrders.Count <> 0)
            mnuOrders.Show(tdbOpenOrders, New Point(e.X, e.Y))
        End If
    End Sub

    ''' <summary>
    ''' Sorting by header is disabled in InitializeGrid, so a header click only clears the selection
    ''' through SelectRow(-1).
    ''' </summary>
    Private Sub tdbOpenOrders_HeadClick(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles tdbOpenOrders.HeadClick
        moGridOpenOrders.SelectRow(-1)
    End Sub

    ''' <summary>
    ''' Runs for each row because FetchRowStyles is set. A multi-leg row is yellow whatever its
    ''' action. Other rows are colored by action, and any action not listed keeps the default style.
    ''' </summary>
    Private Sub tdbOpenOrders_FetchRowStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchRowStyleEventArgs) Handles tdbOpenOrders.FetchRowStyle
        If e.Row < 0 Or e.Row >= mdvOpenOrders.Count Then
            Exit Sub
        End If
        If mdvOpenOrders(e.Row)("MultiLeg") Then
            e.CellStyle.BackColor = Color.Yellow
            Exit Sub
        End If

        ' The column is stored as Int16, and the assignment converts it back to the enum for the
        ' Select Case.
        Dim nOrderAction As CallaRo.IOrder.enuOrderAction = mdvOpenOrders(e.Row)("Order Action")

        Select Case nOrderAction
            Case CallaRo.IOrder.enuOrderAction.eoaBuy
                e.CellStyle.BackColor = ColorTranslator.FromOle(BUY_COLOR)
            Case CallaRo.IOrder.enuOrderAction.eoaSell
                e.CellStyle.BackColor = ColorTranslator.FromOle(STOP_COLOR)
            Case CallaRo.IOrder.enuOrderAction.eoaCover
                e.CellStyle.BackColor = ColorTranslator.FromOle(STOP_COLOR)
            Case CallaRo.IOrder.enuOrderAction.eoaShort
                e.CellStyle.BackColor = Color.Tomato
        End Select
    End Sub

    ''' <summary>
    ''' Styles the legs the same way as the master rows, but without the multi-leg check, since legs
    ''' carry no MultiLeg column.
    ''' </summary>
    Private Sub tdbOpenOrdersLegs_FetchRowStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchRowStyleEventArgs) Handles tdbOpenOrdersLegs.FetchRowStyle
        If e.Row < 0 Or e.Row >= mdvOrderLegs.Count Then
            Exit Sub
        End If

        Dim nOrderAction As CallaRo.IOrder.enuOrderAction = mdvOrderLegs(e.Row)("Order Action")

        Select Case nOrderAction
            Case CallaRo.IOrder.enuOrderAction.eoaBuy
                e.CellStyle.BackColor = ColorTranslator.FromOle(BUY_COLOR)
            Case CallaRo.IOrder.enuOrderAction.eoaSell
                e.CellStyle.BackColor = ColorTranslator.FromOle(STOP_COLOR)
            Case CallaRo.IOrder.enuOrderAction.eoaCover
                e.CellStyle.BackColor = ColorTranslator.FromOle(STOP_COLOR)
            Case CallaRo.IOrder.enuOrderAction.eoaShort
                e.CellStyle.BackColor = Color.Tomato
        End Select
    End Sub


    ''' <summary>
    ''' Called only for the columns whose NumberFormat was set to "FormatText Event" in
    ''' InitializeGrid. Enum columns stored as Int16 are turned into text through COrderUtils.
    ''' </summary>
    Private Sub tdbOpenOrders_FormatText(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FormatTextEventArgs) Handles tdbOpenOrders.FormatText
        Dim sDataField As String = e.Column.DataField

        If e.Row < 0 Or e.Row >= mdvOpenOrders.Count Then
            Exit Sub
        End If

        If StrComp(sDataField, "Order Event", CompareMethod.Text) = 0 Then
            Dim nOrderEvent As CallaRo.IOrder.enuOrderEvent = CType(mdvOpenOrders(e.Row)(sDataField), Integer)
            e.Value = COrderUtils.OrderEventToString(nOrderEvent)

        ElseIf StrComp(sDataField, "Order TIF", CompareMethod.Text) = 0 Then
            Dim nTimeInForce As CallaRo.IOrder.enuTimeInForce = CType(mdvOpenOrders(e.Row)(sDataField), Integer)
            e.Value = COrderUtils.OrderTIFToString(nTimeInForce)

        ElseIf StrComp(sDataField, "Order Action", CompareMethod.Text) = 0 Then
            ' Multi-leg orders show a fixed label in place of their single action value.
            If mdvOpenOrders(e.Row)("MultiLeg") Then
                e.Value = "Multi-Leg"
            Else
                Dim nOrderAction As CallaRo.IOrder.enuOrderAction = CType(mdvOpenOrders(e.Row)(sDataField), Integer)
                e.Value = COrderUtils.OrderActionToString(nOrderAction)
            End If

        ElseIf StrComp(sDataField, "Order Type", CompareMethod.Text) = 0 Then
            Dim nOrderType As CallaRo.IOrder.enuOrderType = CType(mdvOpenOrders(e.Row)(sDataField), Integer)
            e.Value = COrderUtils.OrderTypeToString(nOrderType)

        ElseIf StrComp(sDataField, "Date", CompareMethod.Text) = 0 Then
            ' A date whose hour, minute and second are all zero is shown as its date part only.
            ' For example, midnight of a day shows without a time, while 09:30 keeps the grid's
            ' default text.
            Dim dDate As Date = mdvOpenOrders(e.Row)(sDataField)
            If (Hour(dDate).CompareTo(0) = 0) And (Minute(dDate).CompareTo(0) = 0) And (Second(dDate).CompareTo(0) = 0) Then
                e.Value = dDate.Date
            End If

        ElseIf StrComp(sDataField, "Last Price", CompareMethod.Text) = 0 Or StrComp(sDataField, "Limit Price", CompareMethod.Text) = 0 Or StrComp(sDataField, "Stop Price", CompareMethod.Text) = 0 Then
            ' enuTicket and enuFrax prices are rounded with a step of 0.00001, and all other
            ' symbol types with 0.0001. This applies alike to last, limit and stop prices.
            Dim nSymbolType As CallaRo.enuSymbolType = mdvOpenOrders(e.Row)("SymbolType")
            Dim dPrice As Double = mdvOpenOrders(e.Row)(sDataField)
            If nSymbolType = CallaRo.enuSymbolType.enuTicket Or nSymbolType = CallaRo.enuSymbolType.enuFrax Then
                'these prices are less than a dollar so more decimal places
                e.Value = COrderUtils.RoundPrice(dPrice, 0.00001).ToString
            Else
                e.Value = COrderUtils.RoundPrice(dPrice, 0.0001).ToString
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only two leg columns are routed to this event, so only action and last price are converted
    ''' here. The price step rule is the same as in the master grid.
    ''' </summary>
    Private Sub tdbOpenOrdersLegs_FormatText(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FormatTextEventArgs) Handles tdbOpenOrdersLegs.FormatText
        Dim sDataField As String = e.Column.DataField

        If e.Row < 0 Or e.Row >= mdvOrderLegs.Count Then
            Exit Sub
        End If

        If StrComp(sDataField, "Order Action", CompareMethod.Text) = 0 Then
            Dim nOrderAction As CallaRo.IOrder.enuOrderAction = CType(mdvOrderLegs(e.Row)(sDataField), Integer)
            e.Value = COrderUtils.OrderActionToString(nOrderAction)

        ElseIf StrComp(sDataField, "Last Price", CompareMethod.Text) = 0 Then
            Dim nSymbolType As CallaRo.enuSymbolType = mdvOrderLegs(e.Row)("SymbolType")
            Dim dPrice As Double = mdvOrderLegs(e.Row)(sDataField)
            If nSymbolType = CallaRo.enuSymbolType.enuTicket Or nSymbolType = CallaRo.enuSymbolType.enuFrax Then
                'these prices are less than a dollar so more decimal places
                e.Value = COrderUtils.RoundPrice(dPrice, 0.00001).ToString
            Else
                e.Value = COrderUtils.RoundPrice(dPrice, 0.0001).ToString
            End If
        End If
    End Sub

    ''' <summary>
    ''' Raises OnChartSymbol using the selected row's account, symbol, country, exchange and symbol
    ''' type. Nothing is raised without a valid selection.
    ''' </summary>
    Private Sub tdbOpenOrders_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tdbOpenOrders.DoubleClick
        If tdbOpenOrders.SelectedRows.Count <= 0 Then
            Exit Sub
        End If

        Dim nRow As Integer = tdbOpenOrders.SelectedRows(0)
        If nRow < 0 Or nRow >= mdvOpenOrders.Count Then
            Exit Sub
        End If

        Dim sAccountName As String = mdvOpenOrders(nRow)("Account Name")
        Dim sSymbol As String = mdvOpenOrders(nRow)("Symbol")
        Dim sCountry As String = mdvOpenOrders(nRow)("Country")
        Dim sExchange As String = mdvOpenOrders(nRow)("Exchange")
        Dim nSymbolType As CallaRo.enuSymbolType = mdvOpenOrders(nRow)("SymbolType")
        RaiseEvent OnChartSymbol(sAccountName, sSymbol, sCountry, sExchange, nSymbolType)
    End Sub

    ''' <summary>
    ''' Records the position the user chose so that later row changes can restore it.
    ''' </summary>
    Private Sub moVScrollBar_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles moVScrollBar.Scroll
        mnVScrollValue = moVScrollBar.Value
    End Sub

    Private Sub moHScrollBar_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles moHScrollBar.Scroll
        mnHScrollValue = moHScrollBar.Value
    End Sub

    ''' <summary>
    ''' The order matters here. The tables and views must exist before InitializeGrid binds the
    ''' grids to them. The scroll bars are taken from the grid's controls only after the grid has
    ''' been set up.
    ''' </summary>
    Friend Sub Initialize(ByVal oINI As PelviLix.CIni, ByVal bLiveBroker As Boolean)
        mbLiveBroker = bLiveBroker

        InitializeDataTable()

        mdvOpenOrders = New DataView(mdtOpenOrders)
        ' Orders are sorted by date, then by order number. Because AllowSort is False, this is the
        ' only sort, and grid row indexes map straight onto this view.
        mdvOpenOrders.Sort = "[Date], [Order Number] Asc"

        mdvOrderLegs = New DataView(mdtOrderLegs)

        InitializeGrid(oINI)

        ' Runs before any row can be selected. Whether the button is visible therefore follows the
        ' broker type only, and later selection changes only enable or disable it.
        cmdEditOrder.Visible = (mbLiveBroker = False)

        ' move cancel order button where edit order button was when edit order button is hidden.
        If mbLiveBroker Then
            ' Moves cancel into the place of the hidden edit button.
            cmdCancelOrder.Location = cmdEditOrder.Location
        End If

        ' Sets the initial enabled state. Afterwards SelectionChanged keeps it current.
        cmdCancelOrder.Enabled = (tdbOpenOrders.SelectedRows.Count <> 0)

        ' The first two child controls of the grid are taken as its vertical and horizontal scroll
        ' bars.
        moVScrollBar = tdbOpenOrders.Controls.Item(0)
        moHScrollBar = tdbOpenOrders.Controls.Item(1)
    End Sub

    ''' <summary>
    ''' Enum values are stored as Int16 and converted back when formatting and styling. Order Token
    ''' is the open orders key, so adding a second row with a token already in the table throws
    ''' ConstraintException.
    ''' </summary>
    Private Sub InitializeDataTable()
        Dim oColumns(0) As DataColumn

        mdtOpenOrders = New DataTable("OpenOrders")
        mdtOpenOrders.Columns.Add("Account Name", System.Type.GetType("System.String"))
        mdtOpenOrders.Columns.Add("Order Number", System.Type.GetType("System.String"))
        mdtOpenOrders.Columns.Add("Order Token", System.Type.GetType("System.String"))
        mdtOpenOrders.Columns.Add("Symbol", System.Type.GetType("System.String"))
        mdtOpenOrders.Columns.Add("Country", System.Type.GetType("System.String"))
        mdtOpenOrders.Columns.Add("Exchange", System.Type.GetType("System.String"))
        mdtOpenOrders.Columns.Add("SymbolType", System.Type.GetType("System.Int16"))
        mdtOpenOrders.Columns.Add("Date", System.Type.GetType("System.DateTime"))
        mdtOpenOrders.Columns.Add("Quantity", System.Type.GetType("System.Single"))
        mdtOpenOrders.Columns.Add("Order Action", System.Type.GetType("System.Int16"))
        mdtOpenOrders.Columns.Add("Order Type", System.Type.GetType("System.Int16"))
        mdtOpenOrders.Columns.Add("Order Event", System.Type.GetType("System.Int16"))
        mdtOpenOrders.Columns.Add("Order TIF", System.Type.GetType("System.Int16"))
        mdtOpenOrders.Columns.Add("Last Price", System.Type.GetType("System.Double"))
        mdtOpenOrders.Columns.Add("Limit Price", System.Type.GetType("System.Double"))
        mdtOpenOrders.Columns.Add("Stop Price", System.Type.GetType("System.Double"))
        mdtOpenOrders.Columns.Add("MultiLeg", System.Type.GetType("System.Boolean"))

        oColumns(0) = mdtOpenOrders.Columns("Order Token")
        mdtOpenOrders.PrimaryKey = oColumns

        mdtOrderLegs = New DataTable("OrderLegs")
        mdtOrderLegs.Columns.Add("Account Name", System.Type.GetType("System.String"))
        mdtOrderLegs.Columns.Add("Order Token", System.Type.GetType("System.String"))
        mdtOrderLegs.Columns.Add("Symbol", System.Type.GetType("System.String"))
        mdtOrderLegs.Columns.Add("SymbolType", System.Type.GetType("System.Int16"))
        mdtOrderLegs.Columns.Add("Quantity", System.Type.GetType("System.Single"))
        mdtOrderLegs.Columns.Add("Order Action", System.Type.GetType("System.Int16"))
        mdtOrderLegs.Columns.Add("Last Price", System.Type.GetType("System.Double"))

        ' Legs are keyed by token plus symbol. Two legs of one order with the same symbol cannot
        ' both be stored.
        ReDim oColumns(1)
        oColumns(0) = mdtOrderLegs.Columns("Order Token")
        oColumns(1) = mdtOrderLegs.Columns("Symbol")
        mdtOrderLegs.PrimaryKey = oColumns
    End Sub

    ''' <summary>
    ''' Both grids get widths and saved layout from the INI through LoadGrid. They are then locked
    ''' against column selection, column moving and sorting.
    ''' </summary>
    Private Sub InitializeGrid(ByVal oINI As PelviLix.CIni)
        Dim anWidths(17) As Integer
        Dim anLegWidths(6) As Integer

        anWidths(0) = 130
        anWidths(1) = 130
        anWidths(2) = 130
        anWidths(3) = 65
        anWidths(4) = 65
        anWidths(5) = 65
        anWidths(6) = 65
        anWidths(7) = 65
        anWidths(8) = 65
        anWidths(9) = 120
        anWidths(10) = 80
        anWidths(11) = 95
        anWidths(12) = 95
        anWidths(13) = 70
        anWidths(14) = 70
        anWidths(15) = 70
        anWidths(16) = 70
        anWidths(17) = 0

        anLegWidths(0) = 130
        anLegWidths(1) = 130
        anLegWidths(2) = 130
        anLegWidths(3) = 65
        anLegWidths(4) = 65
        anLegWidths(5) = 80
        anLegWidths(6) = 80

        PelviLix.CGrid.InitGrid(tdbOpenOrders)
        PelviLix.CGrid.InitGrid(tdbOpenOrdersLegs)

        PelviLix.CGrid.LoadGrid(oINI, tdbOpenOrders, anWidths)
        PelviLix.CGrid.LoadGrid(oINI, tdbOpenOrdersLegs, anLegWidths)

        moGridOpenOrders = New PelviLix.CGrid(tdbOpenOrders, PelviLix.CGrid.enuMultiSelect.None, True)
        moGridOrderLegs = New PelviLix.CGrid(tdbOpenOrdersLegs, PelviLix.CGrid.enuMultiSelect.None, True)

        moGridOpenOrders.PageOneRow = True
        moGridOrderLegs.PageOneRow = True

        tdbOpenOrders.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.NoMarquee
        tdbOpenOrdersLegs.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.NoMarquee

        tdbOpenOrders.AllowColSelect = False
        tdbOpenOrdersLegs.AllowColSelect = False

        ' Hidden columns still hold the values the handlers read, such as account, exchange,
        ' symbol type and the multi-leg flag.
        tdbOpenOrders.Splits(0).DisplayColumns("Account Name").Visible = False
        tdbOpenOrders.Splits(0).DisplayColumns("Order Number").Visible = False
        tdbOpenOrders.Splits(0).DisplayColumns("Country").Visible = False
        tdbOpenOrders.Splits(0).DisplayColumns("Exchange").Visible = False
        tdbOpenOrders.Splits(0).DisplayColumns("SymbolType").Visible = False
        tdbOpenOrders.Splits(0).DisplayColumns("MultiLeg").Visible = False

        tdbOpenOrdersLegs.Splits(0).DisplayColumns("Account Name").Visible = False
        tdbOpenOrdersLegs.Splits(0).DisplayColumns("Order Token").Visible = False
        tdbOpenOrdersLegs.Splits(0).DisplayColumns("SymbolType").Visible = False

        tdbOpenOrders.Splits(0).AllowColMove = False
        tdbOpenOrdersLegs.Splits(0).AllowColMove = False

        ' Setting this NumberFormat makes the grid raise FormatText for these columns, which is
        ' what routes them to the handlers above.
        tdbOpenOrders.Splits(0).DisplayColumns("Order Action").DataColumn.NumberFormat = "FormatText Event"
        tdbOpenOrders.Splits(0).DisplayColumns("Order Type").DataColumn.NumberFormat = "FormatText Event"
        tdbOpenOrders.Splits(0).DisplayColumns("Order Event").DataColumn.NumberFormat = "FormatText Event"
        tdbOpenOrders.Splits(0).DisplayColumns("Order TIF").DataColumn.NumberFormat = "FormatText Event"
        tdbOpenOrders.Splits(0).DisplayColumns("Last Price").DataColumn.NumberFormat = "FormatText Event"
        tdbOpenOrders.Splits(0).DisplayColumns("Limit Price").DataColumn.NumberFormat = "FormatText Event"
        tdbOpenOrders.Splits(0).DisplayColumns("Stop Price").DataColumn.NumberFormat = "FormatText Event"

        tdbOpenOrdersLegs.Splits(0).DisplayColumns("Order Action").DataColumn.NumberFormat = "FormatText Event"
        tdbOpenOrdersLegs.Splits(0).DisplayColumns("Last Price").DataColumn.NumberFormat = "FormatText Event"

        tdbOpenOrders.FetchRowStyles = True
        tdbOpenOrdersLegs.FetchRowStyles = True

        tdbOpenOrders.AllowSort = False
        tdbOpenOrdersLegs.AllowSort = False

        ' The legs grid becomes the master's child grid. RemoveOpenOrder later checks its Visible
        ' state and collapses it.
        tdbOpenOrders.SetDataBinding(mdvOpenOrders, "", True)
        tdbOpenOrders.ChildGrid = Me.tdbOpenOrdersLegs
        tdbOpenOrdersLegs.SetDataBinding(mdvOrderLegs, "", True)
    End Sub

    ''' <summary>
    ''' Saves both layouts to the INI before releasing the tables and views. Any later call to the
    ''' add, update or remove methods would find Nothing.
    ''' </summary>
    Friend Sub Terminate(ByVal oINI As PelviLix.CIni)
        PelviLix.CGrid.SaveGrid(oINI, tdbOpenOrders)
        PelviLix.CGrid.SaveGrid(oINI, tdbOpenOrdersLegs)

        mdtOpenOrders.Dispose()
        mdvOpenOrders.Dispose()

        mdtOrderLegs.Dispose()
        mdvOrderLegs.Dispose()

        mdtOpenOrders = Nothing
        mdvOpenOrders = Nothing
        moGridOpenOrders = Nothing

        mdtOrderLegs = Nothing
        mdvOrderLegs = Nothing
        moGridOrderLegs = Nothing
    End Sub

    ''' <summary>
    ''' Bulk load that neither clears existing rows nor removes duplicates first. A token already
    ''' present makes Rows.Add throw. Legs are added for every entry in MultiLegs, whatever the
    ''' MultiLeg flag, and no scroll position is restored.
    ''' </summary>
    Friend Sub AddOpenOrders(ByVal colOpenOrders As CallaRo.IOrderCollection)
        For Each oOrder As CallaRo.IOrder In colOpenOrders.Orders
            Dim drOpenOrder As DataRow = mdtOpenOrders.NewRow
            drOpenOrder("Account Name") = oOrder.AccountName
            drOpenOrder("Order Number") = oOrder.OrderNumber
            drOpenOrder("Order Token") = oOrder.Token
            drOpenOrder("Symbol") = oOrder.Symbol
            drOpenOrder("Country") = oOrder.Country
            drOpenOrder("Exchange") = oOrder.Exchange
            drOpenOrder("SymbolType") = oOrder.SymbolType
            drOpenOrder("Date") = oOrder.OrderDate
            drOpenOrder("Order Action") = oOrder.OrderAction
            drOpenOrder("Order Type") = oOrder.OrderType
            drOpenOrder("Order Event") = oOrder.OrderEvent
            drOpenOrder("Order TIF") = oOrder.TimeInForce
            drOpenOrder("Quantity") = oOrder.Quantity
            drOpenOrder("Last Price") = oOrder.LastPrice
            drOpenOrder("Limit Price") = oOrder.LimitPrice
            drOpenOrder("Stop Price") = oOrder.StopPrice
            drOpenOrder("MultiLeg") = oOrder.MultiLeg
            mdtOpenOrders.Rows.Add(drOpenOrder)

            For Each oMultiLeg As CallaRo.IMultiLeg In oOrder.MultiLegs
                Dim drOrderLeg As DataRow = mdtOrderLegs.NewRow
                drOrderLeg("Account Name") = oOrder.AccountName
                drOrderLeg("Order Token") = oOrder.Token
                drOrderLeg("Symbol") = oMultiLeg.Symbol
                drOrderLeg("SymbolType") = oMultiLeg.SymbolType
                drOrderLeg("Order Action") = oMultiLeg.OrderAction
                drOrderLeg("Quantity") = oMultiLeg.Quantity
                drOrderLeg("Last Price") = oMultiLeg.LastPrice
                mdtOrderLegs.Rows.Add(drOrderLeg)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Removes any row with the same token first, so re-adding an order replaces it instead of
    ''' violating the primary key. Then the row is added and its legs are rebuilt.
    ''' </summary>
    Friend Sub AddOpenOrder(ByVal oOrder As CallaRo.IOrder)
        RemoveOpenOrder(oOrder)

        Dim drOpenOrder As DataRow = mdtOpenOrders.NewRow
        drOpenOrder("Account Name") = oOrder.AccountName
        drOpenOrder("Order Number") = oOrder.OrderNumber
        drOpenOrder("Order Token") = oOrder.Token
        drOpenOrder("Symbol") = oOrder.Symbol
        drOpenOrder("Country") = oOrder.Country
        drOpenOrder("Exchange") = oOrder.Exchange
        drOpenOrder("SymbolType") = oOrder.SymbolType
        drOpenOrder("Date") = oOrder.OrderDate
        drOpenOrder("Order Action") = oOrder.OrderAction
        drOpenOrder("Order Type") = oOrder.OrderType
        drOpenOrder("Order Event") = oOrder.OrderEvent
        drOpenOrder("Order TIF") = oOrder.TimeInForce
        drOpenOrder("Quantity") = oOrder.Quantity
        drOpenOrder("Last Price") = oOrder.LastPrice
        drOpenOrder("Limit Price") = oOrder.LimitPrice
        drOpenOrder("Stop Price") = oOrder.StopPrice
        drOpenOrder("MultiLeg") = oOrder.MultiLeg

        ' Layout is suspended around the change. Finally makes sure the scroll value is restored
        ' and layout resumed even if Rows.Add throws.
        tdbOpenOrders.SuspendLayout()
        Try
            mdtOpenOrders.Rows.Add(drOpenOrder)
        Finally
            ' The saved value is applied only when it lies within the scroll bar's current range,
            ' since the range may have changed with the row count.
            If mnVScrollValue >= moVScrollBar.Minimum AndAlso mnVScrollValue <= moVScrollBar.Maximum Then
                moVScrollBar.Value = mnVScrollValue
            End If

            tdbOpenOrders.ResumeLayout()
        End Try

        AddOrderLegs(oOrder)
    End Sub

    ''' <summary>
    ''' Finds the row by token through a private view, so the display filter does not hide it. An
    ''' unknown token is ignored rather than added. Account, symbol, country, exchange and symbol
    ''' type are left unchanged.
    ''' </summary>
    Friend Sub UpdateOpenOrder(ByVal oOrder As CallaRo.IOrder)
        Dim dvOpenOrder As New DataView(mdtOpenOrders)
        dvOpenOrder.RowFilter = "[Order Token] = '" & SQLFixup(oOrder.Token) & "'"

        If dvOpenOrder.Count > 0 Then
            tdbOpenOrders.SuspendLayout()
            Try
                dvOpenOrder(0)("Date") = oOrder.OrderDate
                dvOpenOrder(0)("Order Number") = oOrder.OrderNumber
                dvOpenOrder(0)("Order Action") = oOrder.OrderAction
                dvOpenOrder(0)("Order Type") = oOrder.OrderType
                dvOpenOrder(0)("Order Event") = oOrder.OrderEvent
                dvOpenOrder(0)("Order TIF") = oOrder.TimeInForce
                dvOpenOrder(0)("Quantity") = oOrder.Quantity
                dvOpenOrder(0)("Last Price") = oOrder.LastPrice
                dvOpenOrder(0)("Limit Price") = oOrder.LimitPrice
                dvOpenOrder(0)("Stop Price") = oOrder.StopPrice
                dvOpenOrder(0)("MultiLeg") = oOrder.MultiLeg
            Finally
                If mnVScrollValue >= moVScrollBar.Minimum AndAlso mnVScrollValue <= moVScrollBar.Maximum Then
                    moVScrollBar.Value = mnVScrollValue
                End If

                tdbOpenOrders.ResumeLayout()
            End Try

            ' Legs are rebuilt after every update, so a change in the order's MultiLeg flag or leg
            ' list is reflected.
            AddOrderLegs(oOrder)
        End If
    End Sub

    ''' <summary>
    ''' The order row is found by token alone, while legs are matched by account and token. The
    ''' child grid is collapsed first if it is showing this order's legs.
    ''' </summary>
    Friend Sub RemoveOpenOrder(ByVal oOrder As CallaRo.IOrder)
        Dim dvOpenOrder As New DataView(mdtOpenOrders)
        Dim dvOrderLegs As New DataView(mdtOrderLegs)

        dvOpenOrder.RowFilter = "[Order Token] = '" & SQLFixup(oOrder.Token) & "'"
        dvOrderLegs.RowFilter = "[Account Name] = '" & SQLFixup(oOrder.AccountName) & "' AND [Order Token] = '" & SQLFixup(oOrder.Token) & "'"

        If tdbOpenOrders.ChildGrid.Visible Then
            'collapse legs grid if showing the legs displayed belong to this order.
            If StrComp(mdvOrderLegs.RowFilter, dvOrderLegs.RowFilter, CompareMethod.Text) = 0 Then
                tdbOpenOrders.CollapseChild()
            End If
        End If

        If dvOpenOrder.Count > 0 Then
            tdbOpenOrders.SuspendLayout()

            Try
                If dvOpenOrder.Count > 0 Then
                    dvOpenOrder.Delete(0)
                End If

                ' AcceptChanges commits the deletion so the row leaves the table instead of
                ' staying as a Deleted row.
                mdtOpenOrders.AcceptChanges()
            Finally
                If mnVScrollValue >= moVScrollBar.Minimum AndAlso mnVScrollValue <= moVScrollBar.Maximum Then
                    moVScrollBar.Value = mnVScrollValue
                End If

                tdbOpenOrders.ResumeLayout()
            End Try
        End If

        If dvOrderLegs.Count > 0 Then
            tdbOpenOrdersLegs.SuspendLayout()
            Try
                ' Each Delete drops the row out of the filtered view, so index 0 always points to
                ' the next remaining match until Count reaches zero.
                While dvOrderLegs.Count > 0
                    dvOrderLegs.Delete(0)
                End While
            Finally
                tdbOpenOrdersLegs.ResumeLayout()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Used to clear every order of an account. The same account filter string works for legs
    ''' because both tables have an Account Name column.
    ''' </summary>
    Friend Sub RemoveByAccount(ByVal sAccountName As String)
        Dim dvOpenOrders As New DataView(mdtOpenOrders)
        Dim dvOrderLegs As New DataView(mdtOrderLegs)

        dvOpenOrders.RowFilter = "[Account Name] = '" & SQLFixup(sAccountName) & "'"
        dvOrderLegs.RowFilter = dvOpenOrders.RowFilter

        If dvOpenOrders.Count > 0 Then
            tdbOpenOrders.SuspendLayout()

            Try
                While dvOpenOrders.Count > 0
                    dvOpenOrders.Delete(0)
                End While

                mdtOpenOrders.AcceptChanges()
            Finally
                If mnVScrollValue >= moVScrollBar.Minimum AndAlso mnVScrollValue <= moVScrollBar.Maximum Then
                    moVScrollBar.Value = mnVScrollValue
                End If

                tdbOpenOrders.ResumeLayout()
            End Try
        End If

        If dvOrderLegs.Count > 0 Then
            tdbOpenOrdersLegs.SuspendLayout()
            Try
                While dvOrderLegs.Count > 0
                    dvOrderLegs.Delete(0)
                End While
            Finally
                tdbOpenOrdersLegs.ResumeLayout()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Replaces all legs of one order: the existing rows for its account and token are deleted
    ''' first. New legs are added only when MultiLeg is True, so an order that is no longer
    ''' multi-leg ends with none.
    ''' </summary>
    Private Sub AddOrderLegs(ByVal oOrder As CallaRo.IOrder)
        Dim dvOrderLegs As New DataView(mdtOrderLegs)
        dvOrderLegs.RowFilter = "[Account Name] = '" & SQLFixup(oOrder.AccountName) & "' AND [Order Token] = '" & SQLFixup(oOrder.Token) & "'"

        If dvOrderLegs.Count > 0 Then
            tdbOpenOrdersLegs.SuspendLayout()
            Try
                While dvOrderLegs.Count > 0
                    dvOrderLegs.Delete(0)
                End While
            Finally
                tdbOpenOrdersLegs.ResumeLayout()
            End Try
        End If

        If oOrder.MultiLeg Then
            tdbOpenOrdersLegs.SuspendLayout()
            Try
                For Each oMultiLeg As CallaRo.IMultiLeg In oOrder.MultiLegs
                    Dim drOrderLeg As DataRow = mdtOrderLegs.NewRow
                    drOrderLeg("Account Name") = oOrder.AccountName
                    drOrderLeg("Order Token") = oOrder.Token
                    drOrderLeg("Symbol") = oMultiLeg.Symbol
                    drOrderLeg("SymbolType") = oMultiLeg.SymbolType
                    drOrderLeg("Order Action") = oMultiLeg.OrderAction
                    drOrderLeg("Quantity") = oMultiLeg.Quantity
                    drOrderLeg("Last Price") = oMultiLeg.LastPrice
                    mdtOrderLegs.Rows.Add(drOrderLeg)
                Next
            Finally
                tdbOpenOrdersLegs.ResumeLayout()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Both views are narrowed to the new account. This replaces the legs filter that the per-order
    ''' selection had set, so the legs view holds all of the account's legs until a row is selected
    ''' again.
    ''' </summary>
    Friend Sub ChangeAccount(ByVal oAccount As CallaRo.IAccount)
        msAccountName = oAccount.AccountName

        mdvOpenOrders.RowFilter = "[Account Name] = '" & SQLFixup(msAccountName) & "'"
        mdvOrderLegs.RowFilter = "[Account Name] = '" & SQLFixup(msAccountName) & "'"

        moGridOpenOrders.SelectRow(-1)
    End Sub

End Class
