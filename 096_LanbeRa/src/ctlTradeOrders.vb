' Shows the orders of one condition of one step of a trade plan as a grid of generated labels in
' tlpOrders: a header row, one row per order with an (X) delete link, and a totals row when there
' are two or more orders. Live prices arrive through data-manager tick notifications.
' DisplayOrders and NoOrders rebuild the whole grid, while AddOrder, UpdateOrder and DeleteOrder
' patch it in place after the condition's order list has changed, so they rely on the mnStep and
' mnCondition left by the last DisplayOrders. Every cell is found again by its Name, a fixed
' prefix plus the order index, and every cell of an order row shares one CTag holding that index
' for clicks and highlighting. Clicks become OnSelectionChanged, OnAddOrder and OnDeleteOrder
' events; Initialize must run first because it stores the data manager that every display call
' registers with.
Imports CallaRo
Imports PelviLix
Imports PelviLix.CUtility
Imports PelviLix.modUtilityMain
Imports System.Globalization

''' <summary>
''' Implements IOTDataNotify so the data manager can push market data to this control; of the
''' notification methods only NotifyTick does any work, and the bar and change callbacks are empty.
''' </summary>
Public Class ctlTradeOrders
    Inherits CallaRo.ctlBase
    Implements IOTDataNotify

    ''' <summary>
    ''' Fifteen grid columns: columns 0 to 13 hold the order fields in the same order the header and
    ''' CreateOrderRow lay them out, and column 14 holds each row's (X) delete link, which has no
    ''' header cell.
    ''' </summary>
    Private Const ORDER_COL_COUNT As Short = 15

    ''' <summary>
    ''' Events for the host; StepIndex and ConditionIndex always carry mnStep and mnCondition as
    ''' they stand when the event is raised, and the two selection events pass -1 as NumOrders.
    ''' </summary>
    Public Event OnSelectionChanged(ctlSender As ctlTradeOrders, oArgs As CEventArgs)
    ''' <summary>
    ''' Raised by the Add Order link with OrderIndex -1 and NumOrders set to the raw
    ''' tlpOrders.RowCount, which counts the header row and, when shown, the totals or No Orders row
    ''' as well as the order rows.
    ''' </summary>
    Public Event OnAddOrder(ctlSender As ctlTradeOrders, oArgs As CEventArgs)
    ''' <summary>
    ''' Raised by an order row's (X) link; raising it does not change the grid, only DeleteOrder
    ''' removes the row.
    ''' </summary>
    Public Event OnDeleteOrder(ctlSender As ctlTradeOrders, oArgs As CEventArgs)

    ''' <summary>
    ''' Override of the base control's hook; only the Add Order link text is set here, because the
    ''' grid header texts are set with TL each time InitOrdersTable rebuilds the header row.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        lblAddOrder.Text = TL("Add Order")

    End Sub

    ''' <summary>
    ''' Data manager passed to Initialize; every display method registers with it through
    ''' InitDataNotify, so Initialize must run before DisplayOrders, AddOrder, UpdateOrder or
    ''' DeleteOrder.
    ''' </summary>
    Private moDataManager As IDataManager
    ''' <summary>
    ''' Step index currently shown, or -1 after Initialize, NoOrders or a DisplayOrders call with an
    ''' out-of-range step. AddOrder, UpdateOrder and DeleteOrder index oTradePlan.Steps with it
    ''' directly, so they need the valid value a prior DisplayOrders left.
    ''' </summary>
    Private mnStep As Integer
    ''' <summary>
    ''' Condition index currently shown, or -1 when none; the in-place methods index the step's
    ''' Conditions with it in the same way as mnStep.
    ''' </summary>
    Private mnCondition As Integer
    ''' <summary>
    ''' Order index of the highlighted row, or -1 for none. Nothing sets it before the first
    ''' SetSelection or ResetSelections, so it starts at the Integer default of 0 and
    ''' tlpOrders_CellPaint highlights the row tagged with order 0 until then.
    ''' </summary>
    Private mnSelectedOrder As Integer

    ''' <summary>
    ''' Multi-leg flags set only by the two-argument SetSelection and read only by NotifyTick, where
    ''' they decide which combined labels a tick rewrites.
    ''' </summary>
    Private mbMultiLegOrder As Boolean
    ''' <summary>
    ''' When True, NotifyTick leaves lblTotalNet alone in multi-leg mode, so the net cell keeps the
    ''' multi-leg order level that GetOrderTotals wrote.
    ''' </summary>
    Private mbMultiLegLimit As Boolean

    ''' <summary>
    ''' Payload shared by all three events. OrderIndex is -1 for OnAddOrder; NumOrders is -1 for the
    ''' selection events and a figure derived from tlpOrders.RowCount for the add and delete events.
    ''' </summary>
    Public Class CEventArgs
        Public StepIndex As Integer
        Public ConditionIndex As Integer
        Public OrderIndex As Integer
        Public NumOrders As Integer
        Public Sub New(nStepIndex As Integer, nConditionIndex As Integer, nOrderIndex As Integer, nNumOrders As Integer)
            StepIndex = nStepIndex
            ConditionIndex = nConditionIndex
            OrderIndex = nOrderIndex
            NumOrders = nNumOrders
        End Sub
    End Class

    ''' <summary>
    ''' Tag shared by all fifteen cells of one order row, so a click on any cell, or the row's
    ''' column-0 label consulted while painting, maps back to one order index. DeleteOrder replaces
    ''' it with a new instance when rows shift. Header, totals and No Orders labels carry no tag,
    ''' which is how the handlers tell them apart from order cells.
    ''' </summary>
    Private Class CTag
        Public OrderIndex As Integer
        ''' <summary>
        ''' Tested by tlpOrders_CellPaint together with the index; every tag this control creates
        ''' passes True.
        ''' </summary>
        Public CanHighlight As Boolean

        Public Sub New(nOrderIndex As Integer, bCanHighlight As Boolean)
            OrderIndex = nOrderIndex
            CanHighlight = bCanHighlight
        End Sub
    End Class

    ''' <summary>
    ''' Only raises OnAddOrder; the grid gains a row when AddOrder is called, not here.
    ''' </summary>
    Private Sub lblAddOrder_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lblAddOrder.LinkClicked
        RaiseEvent OnAddOrder(Me, New CEventArgs(mnStep, mnCondition, -1, tlpOrders.RowCount))
    End Sub

    ''' <summary>
    ''' Handles clicks that land on the table itself rather than on a label, such as the margins
    ''' between docked labels. The row is found from the click's Y by subtracting row heights in
    ''' turn: with heights 20, 18, 18 and Y 45, 45 is not below 20 so 25 remains, 25 is not below 18
    ''' so 7 remains, and 7 is below 18, giving row 2.
    ''' </summary>
    Private Sub tlpOrders_MouseDown(sender As Object, e As MouseEventArgs)
        'Detect which button was clicked in the table. 
        Dim s() As Integer
        Dim n As Integer
        Dim nRow As Integer
        Dim nTop As Integer
        Dim oCell As TableLayoutPanelCellPosition
        Dim ctlHit As Control
        Dim oTag As CTag
        Dim oTable As TableLayoutPanel

        ' Right and middle clicks are ignored so they never change the selection.
        If e.Button <> System.Windows.Forms.MouseButtons.Left Then Exit Sub

        oTable = TryCast(sender, TableLayoutPanel)
        If oTable IsNot Nothing Then
            nTop = e.Y
            ' Stays -1 when Y lies past the last row, which the nRow >= 1 test then rejects along
            ' with the header row 0.
            nRow = -1
            s = oTable.GetRowHeights()
            For n = 0 To s.Length - 1
                If nTop < s(n) Then
                    nRow = n
                    Exit For
                Else
                    nTop -= s(n)
                End If
            Next
            'nRow=0 is the header
            If nRow >= 1 Then
                oCell = oTable.GetCellPosition(oTable)
                ' Column 0 of a row below the header holds the order's Action label, the
                ' Totals/Combined label or the No Orders label; only the Action label carries a
                ' CTag.
                ctlHit = oTable.GetControlFromPosition(0, nRow)
                ' CType of a Nothing Tag gives Nothing, so clicks on the totals or No Orders rows
                ' fall through the check below without selecting anything.
                oTag = CType(ctlHit.Tag, CTag)
                If oTag IsNot Nothing Then
                    SetSelection(oTag.OrderIndex)
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Fills the background of each cell in the selected order's row with a light yellow; the order
    ''' labels have a transparent BackColor, so the fill shows behind their text. Each cell looks up
    ''' the column-0 control of its own row, so every cell in that row reaches the same answer and
    ''' the whole row lights up.
    ''' </summary>
    Private Sub tlpOrders_CellPaint(sender As Object, e As TableLayoutCellPaintEventArgs)
        Dim oTable As TableLayoutPanel = TryCast(sender, TableLayoutPanel)
        Dim ctl As Control
        ' A selection of -1 from ResetSelections skips all highlighting.
        If mnSelectedOrder >= 0 AndAlso oTable IsNot Nothing Then
            ctl = oTable.GetControlFromPosition(0, e.Row)
            If ctl IsNot Nothing AndAlso ctl.Tag IsNot Nothing Then
                With CType(ctl.Tag, CTag)
                    If .OrderIndex = mnSelectedOrder AndAlso .CanHighlight Then
                        e.Graphics.FillRectangle(Brushes.LightGoldenrodYellow, e.CellBounds)
                    End If
                End With
            End If
        End If

    End Sub

    ''' <summary>
    ''' Handles clicks on an order row's labels, which fill their cells with Dock Fill and so
    ''' receive the mouse before the table does. This handler is only attached to order labels, each
    ''' of which carries a CTag from CreateOrderRow or DeleteOrder, so the tag lookup below finds an
    ''' order index.
    ''' </summary>
    Private Sub lblOrders_MouseDown(sender As Object, e As MouseEventArgs)
        Dim ctl As Control
        Dim oTag As CTag
        Dim oTable As TableLayoutPanel

        ' Only the left button selects, matching tlpOrders_MouseDown.
        If e.Button <> System.Windows.Forms.MouseButtons.Left Then Exit Sub

        ctl = TryCast(sender, Control)
        If ctl IsNot Nothing Then
            ' The Parent check limits selection to labels that are still inside the table.
            oTable = TryCast(ctl.Parent, TableLayoutPanel)
            If oTable IsNot Nothing Then
                oTag = CType(ctl.Tag, CTag)
                SetSelection(oTag.OrderIndex)

            End If
        End If

    End Sub

    ''' <summary>
    ''' The NumOrders passed is RowCount minus 3: with a header row, a totals row and k order rows,
    ''' RowCount is k + 2, so the value is k - 1, the count left once this order goes. Example:
    ''' three orders give RowCount 5 and NumOrders 2.
    ''' </summary>
    Private Sub lblDeleteOrder_Click(sender As Object, e As EventArgs)
        Dim ctl As Control
        Dim oTag As CTag

        ' The sender is the row's LinkLabel, whose tag carries the row's order index.
        ctl = TryCast(sender, Control)
        If ctl IsNot Nothing Then
            oTag = CType(ctl.Tag, CTag)
            RaiseEvent OnDeleteOrder(Me, New CEventArgs(mnStep, mnCondition, oTag.OrderIndex, tlpOrders.RowCount - 3))
        End If
    End Sub


    ''' <summary>
    ''' Must run once before any display call. Step and condition start at -1, meaning nothing is
    ''' shown, and the control is registered with the data manager so NotifyTick starts receiving
    ''' ticks.
    ''' </summary>
    Public Sub Initialize(sFrameLabel As String, oDataMgr As IDataManager)
        'Initialize this control.

        fraOrders.Text = sFrameLabel
        moDataManager = oDataMgr
        mnStep = -1
        mnCondition = -1
        moDataManager.AddNotify(Me)
    End Sub

    ''' <summary>
    ''' Does nothing when Initialize was never called. Otherwise unregisters from the data manager
    ''' so no more ticks arrive, then detaches the grid's handlers and empties the grid through
    ''' CleanupOrdersTable.
    ''' </summary>
    Public Sub Terminate()
        'Terminate this control.

        If moDataManager Is Nothing Then Exit Sub
        moDataManager.RemoveNotify(Me)
        CleanupOrdersTable()
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from scratch for the given step and condition. Out-of-range indices are
    ''' accepted and produce the No Orders row instead of an error. The side, step start record,
    ''' last record, entry price and condition level are computed once and shared by every order row
    ''' and the totals row, so all rows are priced against the same bar.
    ''' </summary>
    Public Sub DisplayOrders(oTradePlan As ITradePlan, aoPositions() As CPositionInfo, oSymbol As LandeBex, oDP As CallaRo.CNSDPBase, oIndicatorLib As CIndicatorLibBase, nStep As Integer, nCondition As Integer)
        'Display the trade orders.

        Dim nRow As Integer
        Dim oStep As ITradeStep
        Dim oCondition As ITradeCondition
        Dim n As Integer
        Dim bLong As Boolean
        Dim dEntryPrice As Double
        Dim nStepStartRec As Integer
        Dim nEndRec As Integer
        Dim fVirtualLevel As Single

        ' Counts rows placed so far, header included; each CreateOrderRow and CreateTotalsRow call
        ' advances it through AddRow, so it still equals 1 afterwards only when no order row was
        ' added.
        nRow = 1

        'Get the data we want to watch.
        InitDataNotify(oTradePlan)
        With tlpOrders
            ' Layout is suspended while many labels are added and resumed in Finally, so an
            ' exception partway through still leaves the panel laying out.
            .SuspendLayout()
            Try
                'Initialize the table.
                InitOrdersTable()

                'Display the orders.
                If nStep >= 0 AndAlso nStep < oTradePlan.Steps.Count Then
                    oStep = oTradePlan.Steps(nStep)
                Else
                    oStep = Nothing
                End If
                If oStep IsNot Nothing Then
                    ' An invalid condition likewise leads to the No Orders row below.
                    If nCondition >= 0 AndAlso nCondition < oStep.Conditions.Count Then
                        oCondition = oStep.Conditions(nCondition)
                    Else
                        oCondition = Nothing
                    End If
                    If oCondition IsNot Nothing Then
                        'Get the trade entry signs for this condition: Long or short.
                        If oTradePlan.UnderlyerLegID() >= 0 Then
                            ' With an underlyer leg (leg id 0 or more), the side is long when that
                            ' leg's expected quantity for this step is zero or more; a plan
                            ' without one uses its LongSide flag.
                            bLong = oTradePlan.GetExpectedLegQuantity(oTradePlan.UnderlyerLegID(), nStep) >= 0.0!
                        Else
                            bLong = oTradePlan.LongSide
                        End If
                        'Get the step start record.
                        nStepStartRec = CTradePlanUtils.GetStepStartRec(oStep, oDP)
                        nEndRec = CTradePlanUtils.GetLastRec(oDP)
                        'Get the trade entry price.
                        dEntryPrice = oTradePlan.GetRecentOrderLevel(oTradePlan.UnderlyerLegID(), oDP, nEndRec)
                        'Get the entry condition level if it exists.
                        fVirtualLevel = CTradePlanUtils.GetConditionLevel(oCondition, aoPositions, oDP, oIndicatorLib, bLong, nStepStartRec, nEndRec, dEntryPrice)
                        ' Order index n becomes the suffix of the row's label names and the row
                        ' lands in table row n + 1, because the header occupies row 0.
                        For n = 0 To oCondition.Orders().Count - 1
                            CreateOrderRow(oTradePlan, oSymbol, oDP, nStep, nCondition, n, nStepStartRec, nEndRec, dEntryPrice, fVirtualLevel, nRow)
                        Next
                        ' A totals row is added only for two or more orders; AddOrder, UpdateOrder
                        ' and DeleteOrder detect it later through the lblTotal and lblTotalQuote
                        ' names.
                        If oCondition.Orders.Count > 1 Then
                            CreateTotalsRow(oCondition, oSymbol, oDP, oTradePlan.InitialQuantity, nStepStartRec, nEndRec, dEntryPrice, fVirtualLevel, nRow)
                        End If
                        ' Condition and step are recorded only after the rows are built, so the
                        ' in-place methods patch the same condition the grid shows.
                        mnCondition = nCondition
                    Else
                        mnCondition = -1
                    End If
                    mnStep = nStep
                Else
                    'Empty table.
                    mnStep = -1
                End If
                'Add an empty label if needed.
                If nRow <= 1 Then
                    AddRow(tlpOrders, nRow)
                    AddNoOrdersLabel(nRow)
                End If
            Finally
                .ResumeLayout()
            End Try

        End With
        ' Called after layout has resumed, when the table's Height reflects the new rows, so the
        ' control resizes and the Add Order link moves below the grid.
        AdjustLayout()

    End Sub

    ''' <summary>
    ''' Shows only the header and a No Orders row and clears step and condition, so AddOrder,
    ''' UpdateOrder and DeleteOrder have no valid indices until DisplayOrders runs again.
    ''' </summary>
    Public Sub NoOrders()
        'Display an empty table.

        Dim nRow As Integer = 1
        With tlpOrders
            .SuspendLayout()
            Try

                'Initialize the table.
                InitOrdersTable()

                'Add an "No orders" label if needed.
                If nRow <= 1 Then
                    AddRow(tlpOrders, nRow)
                    AddNoOrdersLabel(nRow)
                End If
            Finally
                .ResumeLayout()
            End Try
        End With
        ' Cleared after the rebuild so the event payloads and the Step and Condition properties
        ' report nothing shown.
        mnStep = -1
        mnCondition = -1
        AdjustLayout()
    End Sub

    ''' <summary>
    ''' Appends the row for an order already present at nTPOrderIndex in the displayed condition's
    ''' Orders and rebuilds the totals row, leaving existing order rows untouched. It indexes Steps
    ''' and Conditions with mnStep and mnCondition, so it needs a prior DisplayOrders with valid
    ''' indices.
    ''' </summary>
    Public Sub AddOrder(oTradePlan As ITradePlan, aoPositions() As CPositionInfo, oSymbol As LandeBex, oDP As CallaRo.CNSDPBase, oIndicatorLib As CIndicatorLibBase, nTPOrderIndex As Integer)
        'Add a new order to the table.

        Dim oStep As ITradeStep
        Dim oCondition As ITradeCondition
        Dim bLong As Boolean
        Dim lblSum As Label
        Dim lblQuoteSum As Label
        Dim lblCashSum As Label
        Dim dEntryPrice As Double
        Dim nStepStartRec As Integer
        Dim nEndRec As Integer
        Dim nRow As Integer
        Dim fVirtualLevel As Single

        'Get the data we want to watch.
        InitDataNotify(oTradePlan)
        'Display the orders.
        oStep = oTradePlan.Steps(mnStep)
        oCondition = oStep.Conditions(mnCondition)
        'Get the step start record.
        nStepStartRec = CTradePlanUtils.GetStepStartRec(oStep, oDP)
        nEndRec = CTradePlanUtils.GetLastRec(oDP)
        ' Entry price is the most recent order level for the underlyer leg at the last record, the
        ' same base DisplayOrders uses.
        dEntryPrice = oTradePlan.GetRecentOrderLevel(oTradePlan.UnderlyerLegID(), oDP, nEndRec)
        'Get the trade entry signs for this condition: Long or short.
        If oTradePlan.UnderlyerLegID() >= 0 Then
            bLong = oTradePlan.GetExpectedLegQuantity(oTradePlan.UnderlyerLegID(), mnStep) >= 0.0!
        Else
            bLong = oTradePlan.LongSide
        End If
        'Get the entry condition level if it exists.
        fVirtualLevel = CTradePlanUtils.GetConditionLevel(oCondition, aoPositions, oDP, oIndicatorLib, bLong, nStepStartRec, nEndRec, dEntryPrice)

        ' The totals row exists only when the grid already showed two or more orders; a name that
        ' is not present gives Nothing.
        lblSum = CType(tlpOrders.Controls("lblTotal"), Label)
        lblQuoteSum = CType(tlpOrders.Controls("lblTotalQuote"), Label)
        lblCashSum = CType(tlpOrders.Controls("lblTotalNet"), Label)

        With tlpOrders
            .SuspendLayout()
            Try

                'Remove the sum row if it exists.
                If lblSum IsNot Nothing Then
                    ' Only the Totals label and its two sum cells are removed here, before the new
                    ' order row takes the place the totals row held.
                    .Controls.Remove(lblSum)
                    .Controls.Remove(lblQuoteSum)
                    .Controls.Remove(lblCashSum)
                    ' Dropping one row leaves one row style too many, so styles are removed from
                    ' the front until the counts match; all of them are AutoSize, so which one
                    ' goes does not change the layout.
                    .RowCount -= 1
                    While .RowStyles.Count > .RowCount
                        .RowStyles.RemoveAt(0)
                    End While
                End If
                ' A count of 1 means the new order is the only one and the grid holds the header
                ' plus the No Orders row, so the grid is rebuilt with just the header before the
                ' first order row is placed.
                If oCondition.Orders().Count = 1 Then
                    InitOrdersTable()
                    nRow = 1
                Else
                    ' Otherwise the new row goes straight after the last row. Example: two orders
                    ' with totals give RowCount 4, then 3 once the totals row is dropped; nRow 3
                    ' makes AddRow place the new order in row 3 and the rebuilt totals in row 4.
                    nRow = .RowCount
                End If
                CreateOrderRow(oTradePlan, oSymbol, oDP, mnStep, mnCondition, nTPOrderIndex, nStepStartRec, nEndRec, dEntryPrice, fVirtualLevel, nRow)

                'Add a sum row if more than 1 order.
                If oCondition.Orders.Count > 1 Then
                    ' Rebuilt totals include the new order because GetOrderTotals walks the whole
                    ' Orders list.
                    CreateTotalsRow(oCondition, oSymbol, oDP, oTradePlan.InitialQuantity, nStepStartRec, nEndRec, dEntryPrice, fVirtualLevel, nRow)
                End If
                With oSymbol
                    ' Registers for the symbol passed in as well as the plan's symbol registered
                    ' through InitDataNotify.
                    moDataManager.Notify(.Symbol, .Country, .Exchange, .SymbolType, Me)
                End With
            Finally
                .ResumeLayout()
            End Try
        End With
        AdjustLayout()
    End Sub

    ''' <summary>
    ''' Recomputes one existing order row in place, and the totals row if it is shown, without
    ''' changing the grid's shape. Labels are found by name with the nTPOrderIndex suffix, which
    ''' must match the row's current name after any earlier deletion renamed rows.
    ''' </summary>
    Public Sub UpdateOrder(oTradePlan As ITradePlan, aoPositions() As CPositionInfo, oSymbol As LandeBex, oDP As CallaRo.CNSDPBase, oIndicatorLib As CIndicatorLibBase, nTPOrderIndex As Integer)
        Dim oStep As ITradeStep
        Dim oCondition As ITradeCondition
        Dim oTPOrder As ITradePlanOrder
        Dim bLong As Boolean
        Dim dEntryPrice As Double
        Dim nStepStartRec As Integer
        Dim nEndRec As Integer
        Dim fVirtualLevel As Single
        Dim lblAction As Label
        Dim lblQuantity As Label
        Dim lblOrderType As Label
        Dim lblSymbol As Label
        Dim lblLast As Label
        Dim lblBid As Label
        Dim lblAsk As Label
        Dim lblStop As Label
        Dim lblLimit As Label
        Dim lblRoute As Label
        Dim lblTIF As Label
        Dim lblQuote As Label
        Dim lblNet As Label
        Dim lblStatus As Label
        Dim lblSumQuote As Label
        Dim lblSumNet As Label
        Dim lblCombinedOrderType As Label
        Dim lblCombinedLast As Label
        Dim lblCombinedBid As Label
        Dim lblCombinedAsk As Label
        Dim lblCombinedLimitPrice As Label
        Dim lblCombinedOrderRoute As Label
        Dim lblCombinedOrderTIF As Label
        Dim lblCombinedOrderStatus As Label

        'Get the data we want to watch.
        InitDataNotify(oTradePlan)
        oStep = oTradePlan.Steps(mnStep)
        oCondition = oStep.Conditions(mnCondition)
        ' The order is read from the condition's current list, so the row shows its present
        ' offsets, quantity and status.
        oTPOrder = oCondition.Orders()(nTPOrderIndex)
        'Get the step start record.
        nStepStartRec = CTradePlanUtils.GetStepStartRec(oStep, oDP)
        nEndRec = CTradePlanUtils.GetLastRec(oDP)
        'Get the trade entry price.
        dEntryPrice = oTradePlan.GetRecentOrderLevel(oTradePlan.UnderlyerLegID(), oDP, nEndRec)

        ' Names follow CreateOrderRow's scheme; DeleteOrder renames rows when indices shift, so
        ' these keys stay in step with the condition's order list.
        lblAction = CType(tlpOrders.Controls(String.Format("lblOrderAction{0}", nTPOrderIndex)), Label)
        lblQuantity = CType(tlpOrders.Controls(String.Format("lblOrderQuantity{0}", nTPOrderIndex)), Label)
        lblOrderType = CType(tlpOrders.Controls(String.Format("lblOrderType{0}", nTPOrderIndex)), Label)
        lblSymbol = CType(tlpOrders.Controls(String.Format("lblOrderSymbol{0}", nTPOrderIndex)), Label)
        lblLast = CType(tlpOrders.Controls(String.Format("lblOrderLast{0}", nTPOrderIndex)), Label)
        lblBid = CType(tlpOrders.Controls(String.Format("lblOrderBid{0}", nTPOrderIndex)), Label)
        lblAsk = CType(tlpOrders.Controls(String.Format("lblOrderAsk{0}", nTPOrderIndex)), Label)
        lblStop = CType(tlpOrders.Controls(String.Format("lblOrderStop{0}", nTPOrderIndex)), Label)
        lblLimit = CType(tlpOrders.Controls(String.Format("lblOrderLimit{0}", nTPOrderIndex)), Label)
        lblRoute = CType(tlpOrders.Controls(String.Format("lblOrderRoute{0}", nTPOrderIndex)), Label)
        lblTIF = CType(tlpOrders.Controls(String.Format("lblOrderTIF{0}", nTPOrderIndex)), Label)
        lblQuote = CType(tlpOrders.Controls(String.Format("lblOrderQuote{0}", nTPOrderIndex)), Label)
        lblNet = CType(tlpOrders.Controls(String.Format("lblOrderNet{0}", nTPOrderIndex)), Label)
        lblStatus = CType(tlpOrders.Controls(String.Format("lblOrderStatus{0}", nTPOrderIndex)), Label)
        lblSumQuote = CType(tlpOrders.Controls("lblTotalQuote"), Label)
        lblSumNet = CType(tlpOrders.Controls("lblTotalNet"), Label)

        ' Combined cells exist only with the totals row; they are used only inside the lblSumQuote
        ' check below.
        lblCombinedOrderType = CType(tlpOrders.Controls("lblCombinedOrderType"), Label)
        lblCombinedLast = CType(tlpOrders.Controls("lblCombinedLast"), Label)
        lblCombinedBid = CType(tlpOrders.Controls("lblCombinedBid"), Label)
        lblCombinedAsk = CType(tlpOrders.Controls("lblCombinedAsk"), Label)
        lblCombinedLimitPrice = CType(tlpOrders.Controls("lblCombinedLimitPrice"), Label)
        lblCombinedOrderRoute = CType(tlpOrders.Controls("lblCombinedOrderRoute"), Label)
        lblCombinedOrderTIF = CType(tlpOrders.Controls("lblCombinedOrderTIF"), Label)
        lblCombinedOrderStatus = CType(tlpOrders.Controls("lblCombinedOrderStatus"), Label)

        'Get the trade entry signs for this condition: Long or short.
        If oTradePlan.UnderlyerLegID() >= 0 Then
            ' Side is derived exactly as in DisplayOrders so level-based prices match the rest of
            ' the grid.
            bLong = oTradePlan.GetExpectedLegQuantity(oTradePlan.UnderlyerLegID(), mnStep) >= 0.0!
        Else
            bLong = oTradePlan.LongSide
        End If
        'Get the entry condition level if it exists.
        fVirtualLevel = CTradePlanUtils.GetConditionLevel(oCondition, aoPositions, oDP, oIndicatorLib, bLong, nStepStartRec, nEndRec, dEntryPrice)
        ' The label Text properties are passed ByRef; VB copies each value GetOrderDetails assigns
        ' back into the property when the call returns, so this one call rewrites the whole row.
        GetOrderDetails(oTPOrder, oSymbol, oDP, oTradePlan.InitialQuantity, nStepStartRec, nEndRec, dEntryPrice, fVirtualLevel, oCondition.MultiLegOrder, lblAction.Text, lblQuantity.Text, lblOrderType.Text, lblSymbol.Text, lblLast.Text, lblBid.Text, lblAsk.Text, lblStop.Text, lblLimit.Text, lblRoute.Text, lblTIF.Text, lblQuote.Text, lblNet.Text, lblStatus.Text)

        ' lblTotalQuote exists only while the totals row is shown, so with a single order only the
        ' order row is refreshed.
        If lblSumQuote IsNot Nothing Then
            GetOrderTotals(oCondition, oSymbol, oDP, oTradePlan.InitialQuantity, nStepStartRec, nEndRec, dEntryPrice, fVirtualLevel, lblSumQuote.Text, lblSumNet.Text, lblCombinedOrderType.Text, lblCombinedLast.Text, lblCombinedBid.Text, lblCombinedAsk.Text, lblCombinedLimitPrice.Text, lblCombinedOrderRoute.Text, lblCombinedOrderTIF.Text, lblCombinedOrderStatus.Text)
        End If
    End Sub

    ''' <summary>
    ''' Removes the row of the order at nTPOrderIndex and shifts later rows up. The loop bound uses
    ''' the Orders count as it is now, so the order must already be gone from the condition: with
    ''' three orders and index 0 removed, the count is 2 and the loop moves suffixes 1 and 2 down to
    ''' 0 and 1.
    ''' </summary>
    Public Sub DeleteOrder(oTradePlan As ITradePlan, aoPositions() As CPositionInfo, oSymbol As LandeBex, oDP As CallaRo.CNSDPBase, oIndicatorLib As CIndicatorLibBase, nTPOrderIndex As Integer)
        Dim oStep As ITradeStep
        Dim oCondition As ITradeCondition
        Dim oTag As CTag
        Dim lblStatus As Label
        Dim lblQuantity As Label
        Dim lblOrderType As Label
        Dim lblSymbol As Label
        Dim lblLast As Label
        Dim lblBid As Label
        Dim lblAsk As Label
        Dim lblStop As Label
        Dim lblLimit As Label
        Dim lblRoute As Label
        Dim lblTIF As Label
        Dim lblQuote As Label
        Dim lblNet As Label
        Dim lblAction As Label
        Dim lblDelOrder As LinkLabel
        Dim lblSum As Label
        Dim lblSumQuote As Label
        Dim lblSumNet As Label
        Dim lblCombinedOrderType As Label
        Dim lblCombinedLast As Label
        Dim lblCombinedBid As Label
        Dim lblCombinedAsk As Label
        Dim lblLimitPrice As Label
        Dim lblOrderRoute As Label
        Dim lblOrderTIF As Label
        Dim lblOrderStatus As Label
        Dim bLong As Boolean
        Dim dEntryPrice As Double
        Dim nStepStartRec As Integer
        Dim nEndRec As Integer
        Dim fVirtualLevel As Single

        'Get the data we want to watch.
        InitDataNotify(oTradePlan)
        ' Step and condition come from the recorded indices, so this must follow a DisplayOrders
        ' for the same condition.
        oStep = oTradePlan.Steps(mnStep)
        oCondition = oStep.Conditions(mnCondition)


        'Remove the TPOrder from the table.  
        With tlpOrders
            .SuspendLayout()
            Try

                ' All fifteen cells of the deleted row and every totals cell are looked up by name
                ' before anything is removed.
                lblStatus = CType(.Controls(String.Format("lblOrderStatus{0}", nTPOrderIndex)), Label)
                lblQuantity = CType(.Controls(String.Format("lblOrderQuantity{0}", nTPOrderIndex)), Label)
                lblOrderType = CType(.Controls(String.Format("lblOrderType{0}", nTPOrderIndex)), Label)
                lblSymbol = CType(.Controls(String.Format("lblOrderSymbol{0}", nTPOrderIndex)), Label)
                lblLast = CType(.Controls(String.Format("lblOrderLast{0}", nTPOrderIndex)), Label)
                lblBid = CType(.Controls(String.Format("lblOrderBid{0}", nTPOrderIndex)), Label)
                lblAsk = CType(.Controls(String.Format("lblOrderAsk{0}", nTPOrderIndex)), Label)
                lblStop = CType(.Controls(String.Format("lblOrderStop{0}", nTPOrderIndex)), Label)
                lblLimit = CType(.Controls(String.Format("lblOrderLimit{0}", nTPOrderIndex)), Label)
                lblRoute = CType(.Controls(String.Format("lblOrderRoute{0}", nTPOrderIndex)), Label)
                lblTIF = CType(.Controls(String.Format("lblOrderTIF{0}", nTPOrderIndex)), Label)
                lblQuote = CType(.Controls(String.Format("lblOrderQuote{0}", nTPOrderIndex)), Label)
                lblNet = CType(.Controls(String.Format("lblOrderNet{0}", nTPOrderIndex)), Label)
                lblAction = CType(.Controls(String.Format("lblOrderAction{0}", nTPOrderIndex)), Label)
                lblDelOrder = CType(.Controls(String.Format("lblDeleteOrder{0}", nTPOrderIndex)), LinkLabel)
                lblSum = CType(.Controls("lblTotal"), Label)
                lblSumQuote = CType(.Controls("lblTotalQuote"), Label)
                lblSumNet = CType(.Controls("lblTotalNet"), Label)
                lblCombinedOrderType = CType(.Controls("lblCombinedORderType"), Label)
                lblCombinedLast = CType(.Controls("lblCombinedLast"), Label)
                lblCombinedBid = CType(.Controls("lblCombinedBid"), Label)
                lblCombinedAsk = CType(.Controls("lblCombinedAsk"), Label)
                lblLimitPrice = CType(.Controls("lblCombinedLimitPrice"), Label)
                lblOrderRoute = CType(.Controls("lblCombinedOrderRoute"), Label)
                lblOrderTIF = CType(.Controls("lblCombinedOrderTIF"), Label)
                lblOrderStatus = CType(.Controls("lblCombinedOrderStatus"), Label)

                ' Handlers are detached before removal so the removed labels keep no delegate
                ' pointing back at this control.
                RemoveHandler lblStatus.MouseDown, AddressOf lblOrders_MouseDown
                RemoveHandler lblQuantity.MouseDown, AddressOf lblOrders_MouseDown
                RemoveHandler lblOrderType.MouseDown, AddressOf lblOrders_MouseDown
                RemoveHandler lblSymbol.MouseDown, AddressOf lblOrders_MouseDown
                RemoveHandler lblLast.MouseDown, AddressOf lblOrders_MouseDown
                RemoveHandler lblBid.MouseDown, AddressOf lblOrders_MouseDown
                RemoveHandler lblAsk.MouseDown, AddressOf lblOrders_MouseDown
                RemoveHandler lblStop.MouseDown, AddressOf lblOrders_MouseDown
                RemoveHandler lblLimit.MouseDown, AddressOf lblOrders_MouseDown
                RemoveHandler lblRoute.MouseDown, AddressOf lblOrders_MouseDown
                RemoveHandler lblTIF.MouseDown, AddressOf lblOrders_MouseDown
                RemoveHandler lblQuote.MouseDown, AddressOf lblOrders_MouseDown
                RemoveHandler lblNet.MouseDown, AddressOf lblOrders_MouseDown
                RemoveHandler lblAction.MouseDown, AddressOf lblOrders_MouseDown
                RemoveHandler lblDelOrder.Click, AddressOf lblDeleteOrder_Click

                .Controls.Remove(lblStatus)
                .Controls.Remove(lblQuantity)
                .Controls.Remove(lblOrderType)
                .Controls.Remove(lblSymbol)
                .Controls.Remove(lblLast)
                .Controls.Remove(lblBid)
                .Controls.Remove(lblAsk)
                .Controls.Remove(lblStop)
                .Controls.Remove(lblLimit)
                .Controls.Remove(lblRoute)
                .Controls.Remove(lblTIF)
                .Controls.Remove(lblQuote)
                .Controls.Remove(lblNet)
                .Controls.Remove(lblAction)
                .Controls.Remove(lblDelOrder)

                'Change the order index of the remaining orders.
                For n = nTPOrderIndex To oCondition.Orders().Count - 1
                    ' Labels still carry their old suffix n + 1 at this point; the rename follows.
                    lblAction = CType(.Controls(String.Format("lblOrderAction{0}", n + 1)), Label)
                    lblQuantity = CType(.Controls(String.Format("lblOrderQuantity{0}", n + 1)), Label)
                    lblOrderType = CType(.Controls(String.Format("lblOrderType{0}", n + 1)), Label)
                    lblSymbol = CType(.Controls(String.Format("lblOrderSymbol{0}", n + 1)), Label)
                    lblLast = CType(.Controls(String.Format("lblOrderLast{0}", n + 1)), Label)
                    lblBid = CType(.Controls(String.Format("lblOrderBid{0}", n + 1)), Label)
                    lblAsk = CType(.Controls(String.Format("lblOrderAsk{0}", n + 1)), Label)
                    lblStop = CType(.Controls(String.Format("lblOrderStop{0}", n + 1)), Label)
                    lblLimit = CType(.Controls(String.Format("lblOrderLimit{0}", n + 1)), Label)
                    lblRoute = CType(.Controls(String.Format("lblOrderRoute{0}", n + 1)), Label)
                    lblTIF = CType(.Controls(String.Format("lblOrderTIF{0}", n + 1)), Label)
                    lblQuote = CType(.Controls(String.Format("lblOrderQuote{0}", n + 1)), Label)
                    lblNet = CType(.Controls(String.Format("lblOrderNet{0}", n + 1)), Label)
                    lblStatus = CType(.Controls(String.Format("lblOrderStatus{0}", n + 1)), Label)
                    lblDelOrder = CType(.Controls(String.Format("lblDeleteOrder{0}", n + 1)), LinkLabel)

                    lblAction.Name = String.Format("lblOrderAction{0}", n)
                    lblQuantity.Name = String.Format("lblOrderQuantity{0}", n)
                    lblOrderType.Name = String.Format("lblOrderType{0}", n)
                    lblSymbol.Name = String.Format("lblOrderSymbol{0}", n)
                    lblLast.Name = String.Format("lblOrderLast{0}", n)
                    lblBid.Name = String.Format("lblOrderBid{0}", n)
                    lblAsk.Name = String.Format("lblOrderAsk{0}", n)
                    lblStop.Name = String.Format("lblOrderStop{0}", n)
                    lblLimit.Name = String.Format("lblOrderLimit{0}", n)
                    lblRoute.Name = String.Format("lblOrderRoute{0}", n)
                    lblTIF.Name = String.Format("lblOrderTIF{0}", n)
                    lblQuote.Name = String.Format("lblOrderQuote{0}", n)
                    lblNet.Name = String.Format("lblOrderNet{0}", n)
                    lblStatus.Name = String.Format("lblOrderStatus{0}", n)
                    lblDelOrder.Name = String.Format("lblDeleteOrder{0}", n)
                    'Row index needs to be changed.
                    Dim oCell As TableLayoutPanelCellPosition = .GetCellPosition(lblAction)
                    .SetCellPosition(lblAction, New TableLayoutPanelCellPosition(0, oCell.Row - 1))
                    .SetCellPosition(lblQuantity, New TableLayoutPanelCellPosition(1, oCell.Row - 1))
                    .SetCellPosition(lblOrderType, New TableLayoutPanelCellPosition(2, oCell.Row - 1))
                    .SetCellPosition(lblSymbol, New TableLayoutPanelCellPosition(3, oCell.Row - 1))
                    .SetCellPosition(lblLast, New TableLayoutPanelCellPosition(4, oCell.Row - 1))
                    .SetCellPosition(lblBid, New TableLayoutPanelCellPosition(5, oCell.Row - 1))
                    .SetCellPosition(lblAsk, New TableLayoutPanelCellPosition(6, oCell.Row - 1))
                    .SetCellPosition(lblStop, New TableLayoutPanelCellPosition(7, oCell.Row - 1))
                    .SetCellPosition(lblLimit, New TableLayoutPanelCellPosition(8, oCell.Row - 1))
                    .SetCellPosition(lblRoute, New TableLayoutPanelCellPosition(9, oCell.Row - 1))
                    .SetCellPosition(lblTIF, New TableLayoutPanelCellPosition(10, oCell.Row - 1))
                    .SetCellPosition(lblQuote, New TableLayoutPanelCellPosition(11, oCell.Row - 1))
                    .SetCellPosition(lblNet, New TableLayoutPanelCellPosition(12, oCell.Row - 1))
                    .SetCellPosition(lblStatus, New TableLayoutPanelCellPosition(13, oCell.Row - 1))
                    .SetCellPosition(lblDelOrder, New TableLayoutPanelCellPosition(14, oCell.Row - 1))

                    ' One new tag shared by the whole row, replacing the old one that still held n
                    ' + 1.
                    oTag = New CTag(n, True)
                    lblAction.Tag = oTag
                    lblQuantity.Tag = oTag
                    lblOrderType.Tag = oTag
                    lblSymbol.Tag = oTag
                    lblLast.Tag = oTag
                    lblBid.Tag = oTag
                    lblAsk.Tag = oTag
                    lblStop.Tag = oTag
                    lblLimit.Tag = oTag
                    lblRoute.Tag = oTag
                    lblTIF.Tag = oTag
                    lblQuote.Tag = oTag
                    lblNet.Tag = oTag
                    lblStatus.Tag = oTag
                    lblDelOrder.Tag = oTag
                Next
                ' One table row fewer for the removed order; any totals row is repositioned below.
                .RowCount -= 1
                'If the last order was deleted then remove the combined row.
                If lblSum IsNot Nothing Then
                    ' A count of 1 or less means at most one order remains, which DisplayOrders
                    ' would show without a totals row, so every totals cell goes and RowCount
                    ' drops again.
                    If oCondition.Orders.Count <= 1 Then
                        .Controls.Remove(lblSum)
                        .Controls.Remove(lblSumQuote)
                        .Controls.Remove(lblSumNet)
                        .Controls.Remove(lblCombinedOrderType)
                        .Controls.Remove(lblCombinedLast)
                        .Controls.Remove(lblCombinedBid)
                        .Controls.Remove(lblCombinedAsk)
                        .Controls.Remove(lblLimitPrice)
                        .Controls.Remove(lblOrderRoute)
                        .Controls.Remove(lblOrderTIF)
                        .Controls.Remove(lblOrderStatus)
                        .RowCount -= 1
                    Else
                        ' Otherwise the totals row moves to the new last row. Example: three
                        ' orders with totals gave RowCount 5; after one deletion RowCount is 4 and
                        ' the totals go to row 3, below order rows 1 and 2.
                        .SetRow(lblSum, .RowCount - 1)
                        .SetRow(lblSumQuote, .RowCount - 1)
                        .SetRow(lblSumNet, .RowCount - 1)
                        .SetRow(lblCombinedOrderType, .RowCount - 1)
                        .SetRow(lblCombinedLast, .RowCount - 1)
                        .SetRow(lblCombinedBid, .RowCount - 1)
                        .SetRow(lblCombinedAsk, .RowCount - 1)
                        .SetRow(lblLimitPrice, .RowCount - 1)
                        .SetRow(lblOrderRoute, .RowCount - 1)
                        .SetRow(lblOrderTIF, .RowCount - 1)
                        .SetRow(lblOrderStatus, .RowCount - 1)
                        'Change the sum quote and net values.
                        nStepStartRec = CTradePlanUtils.GetStepStartRec(oStep, oDP)
                        nEndRec = CTradePlanUtils.GetLastRec(oDP)
                        'Get the trade entry price.
                        dEntryPrice = oTradePlan.GetRecentOrderLevel(oTradePlan.UnderlyerLegID(), oDP, nEndRec)
                        'Get the trade entry signs for this condition: Long or short.
                        If oTradePlan.UnderlyerLegID() >= 0 Then
                            bLong = oTradePlan.GetExpectedLegQuantity(oTradePlan.UnderlyerLegID(), mnStep) >= 0.0!
                        Else
                            bLong = oTradePlan.LongSide
                        End If
                        'Get the entry condition level if it exists.
                        fVirtualLevel = CTradePlanUtils.GetConditionLevel(oCondition, aoPositions, oDP, oIndicatorLib, bLong, nStepStartRec, nEndRec, dEntryPrice)
                        GetOrderTotals(oCondition, oSymbol, oDP, oTradePlan.InitialQuantity, nStepStartRec, nEndRec, dEntryPrice, fVirtualLevel, lblSumQuote.Text, lblSumNet.Text, lblCombinedOrderType.Text, lblCombinedLast.Text, lblCombinedBid.Text, lblCombinedAsk.Text, lblLimitPrice.Text, lblOrderRoute.Text, lblOrderTIF.Text, lblOrderStatus.Text)
                    End If
                End If

                ' Row styles are trimmed from the front to match RowCount; they are all AutoSize.
                While .RowStyles.Count > .RowCount
                    .RowStyles.RemoveAt(0)
                End While

                Dim nRow As Integer
                nRow = .RowCount
                'Add an empty label if needed.
                If nRow <= 1 Then
                    AddRow(tlpOrders, nRow)
                    AddNoOrdersLabel(nRow)
                End If
            Finally
                .ResumeLayout()
            End Try
        End With
        AdjustLayout()
    End Sub

    ''' <summary>
    ''' Hands back mnSelectedOrder through the ByRef argument; -1 means nothing is selected.
    ''' </summary>
    Friend Sub GetSelection(ByRef nOrderIndex As Integer)
        'Returns the current selection.

        nOrderIndex = mnSelectedOrder
    End Sub

    ''' <summary>
    ''' Refresh repaints at once, so tlpOrders_CellPaint moves the highlight before the host handles
    ''' the event. The event is raised even when the index is unchanged.
    ''' </summary>
    Public Sub SetSelection(nOrderIndex As Integer)
        'Set the current selection.  This highlights the row.

        mnSelectedOrder = nOrderIndex
        tlpOrders.Refresh()

        RaiseEvent OnSelectionChanged(Me, New CEventArgs(mnStep, mnCondition, nOrderIndex, -1))
    End Sub

    ''' <summary>
    ''' This overload keeps the selected order and only stores the multi-leg flags that decide how
    ''' NotifyTick fills the combined labels, then raises OnSelectionChanged with the current
    ''' selection.
    ''' </summary>
    Public Sub SetSelection(bMultiLeg As Boolean, bMultiLegLimit As Boolean)
        'Set the multi-leg state and refresh the table.

        mbMultiLegOrder = bMultiLeg
        mbMultiLegLimit = bMultiLegLimit

        tlpOrders.Refresh()

        RaiseEvent OnSelectionChanged(Me, New CEventArgs(mnStep, mnCondition, mnSelectedOrder, -1))
    End Sub

    ''' <summary>
    ''' Clears the highlight without raising OnSelectionChanged.
    ''' </summary>
    Public Sub ResetSelections()
        mnSelectedOrder = -1
        tlpOrders.Refresh()
    End Sub

    ''' <summary>
    ''' Height of the whole control: the table's top margin, top and height, plus the Add Order link
    ''' with its top and bottom margins placed below it.
    ''' </summary>
    Public Function ActualHeight() As Integer
        With tlpOrders
            Return CInt(.Margin.Top + .Top + .Height + lblAddOrder.Margin.Top + lblAddOrder.Height + lblAddOrder.Margin.Bottom)
        End With
    End Function

    ''' <summary>
    ''' Bracketed because Step is a VB keyword; -1 when nothing is shown.
    ''' </summary>
    Public ReadOnly Property [Step] As Integer
        Get
            Return mnStep
        End Get
    End Property

    Public ReadOnly Property Condition As Integer
        Get
            Return mnCondition
        End Get
    End Property

    ''' <summary>
    ''' Called at the start of each display method, so registration follows whichever plan is passed
    ''' in.
    ''' </summary>
    Private Sub InitDataNotify(oTradePlan As ITradePlan)
        'Get the data manager updates we want.
        With oTradePlan
            moDataManager.Notify(.Symbol, .Country, .Exchange, .SymbolType, Me)
        End With
    End Sub

    ''' <summary>
    ''' Clears the grid and builds row 0: fourteen AutoSize header labels in columns 0 to 13,
    ''' leaving column 14 for the delete links. It then reattaches the table's MouseDown and
    ''' CellPaint handlers, which CleanupOrdersTable detached, so repeated rebuilds keep a single
    ''' subscription each.
    ''' </summary>
    Private Sub InitOrdersTable()
        Dim lblOrderAction As Label = New Label
        Dim lblOrderQuantity As Label = New Label
        Dim lblOrderType As Label = New Label
        Dim lblOrderSymbol As Label = New Label
        Dim lblOrderLast As Label = New Label
        Dim lblOrderBid As Label = New Label
        Dim lblOrderAsk As Label = New Label
        Dim lblOrderStop As Label = New Label
        Dim lblOrderLimit As Label = New Label
        Dim lblOrderRoute As Label = New Label
        Dim lblOrderTIF As Label = New Label
        Dim lblOrderQuote As Label = New Label
        Dim lblOrderNet As Label = New Label
        Dim lblOrderStatus As Label = New Label
        Dim n As Integer
        Dim i As Integer
        ' Clean up the orders table.
        CleanupOrdersTable()

        ' One header row with one AutoSize style; AddRow grows RowCount and RowStyles together for
        ' every later row.
        tlpOrders.RowCount = 1
        tlpOrders.ColumnCount = ORDER_COL_COUNT
        For n = 0 To tlpOrders.RowCount - 1
            tlpOrders.RowStyles.Add(New System.Windows.Forms.RowStyle)
            tlpOrders.RowStyles(n).SizeType = System.Windows.Forms.SizeType.AutoSize
        Next
        For i = 0 To tlpOrders.ColumnCount - 1
            tlpOrders.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
            tlpOrders.ColumnStyles(i).SizeType = System.Windows.Forms.SizeType.AutoSize
        Next
        lblOrderAction.Name = "lblHeaderOrderAction"
        lblOrderQuantity.Name = "lblHeaderOrderQuantity"
        lblOrderType.Name = "lblHeaderOrderType"
        lblOrderSymbol.Name = "lblHeaderOrderSymbol"
        lblOrderLast.Name = "lblHeaderOrderLast"
        lblOrderBid.Name = "lblHeaderOrderBid"
        lblOrderAsk.Name = "lblHeaderOrderAsk"
        lblOrderStop.Name = "lblHeaderOrderStop"
        lblOrderLimit.Name = "lblHeaderOrderLimit"
        lblOrderRoute.Name = "lblHeaderOrderRoute"
        lblOrderTIF.Name = "lblHeaderOrderTIF"
        lblOrderQuote.Name = "lblHeaderOrderQuote"
        lblOrderNet.Name = "lblHeaderOrderNet"
        lblOrderStatus.Name = "lblHeaderOrderStatus"
        lblOrderAction.AutoSize = True
        lblOrderQuantity.AutoSize = True
        lblOrderType.AutoSize = True
        lblOrderSymbol.AutoSize = True
        lblOrderLast.AutoSize = True
        lblOrderBid.AutoSize = True
        lblOrderAsk.AutoSize = True
        lblOrderStop.AutoSize = True
        lblOrderLimit.AutoSize = True
        lblOrderRoute.AutoSize = True
        lblOrderTIF.AutoSize = True
        lblOrderQuote.AutoSize = True
        lblOrderNet.AutoSize = True
        lblOrderStatus.AutoSize = True
        ' Margins, alignment and docking match those CreateOrderRow gives the data labels, so
        ' header and data cells line up in each column.
        lblOrderAction.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        lblOrderQuantity.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        lblOrderType.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        lblOrderSymbol.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        lblOrderLast.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        lblOrderBid.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        lblOrderAsk.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        lblOrderStop.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        lblOrderLimit.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        lblOrderRoute.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        lblOrderTIF.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        lblOrderQuote.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        lblOrderNet.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        lblOrderStatus.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        lblOrderAction.TextAlign = ContentAlignment.MiddleLeft
        lblOrderQuantity.TextAlign = ContentAlignment.MiddleRight
        lblOrderType.TextAlign = ContentAlignment.MiddleLeft
        lblOrderSymbol.TextAlign = ContentAlignment.MiddleLeft
        lblOrderLast.TextAlign = ContentAlignment.MiddleRight
        lblOrderBid.TextAlign = ContentAlignment.MiddleRight
        lblOrderAsk.TextAlign = ContentAlignment.MiddleRight
        lblOrderStop.TextAlign = ContentAlignment.MiddleRight
        lblOrderLimit.TextAlign = ContentAlignment.MiddleRight
        lblOrderRoute.TextAlign = ContentAlignment.MiddleLeft
        lblOrderTIF.TextAlign = ContentAlignment.MiddleLeft
        lblOrderQuote.TextAlign = ContentAlignment.MiddleRight
        lblOrderNet.TextAlign = ContentAlignment.MiddleRight
        lblOrderStatus.TextAlign = ContentAlignment.MiddleLeft
        lblOrderAction.Dock = DockStyle.Fill
        lblOrderQuantity.Dock = DockStyle.Fill
        lblOrderType.Dock = DockStyle.Fill
        lblOrderSymbol.Dock = DockStyle.Fill
        lblOrderLast.Dock = DockStyle.Fill
        lblOrderBid.Dock = DockStyle.Fill
        lblOrderAsk.Dock = DockStyle.Fill
        lblOrderStop.Dock = DockStyle.Fill
        lblOrderLimit.Dock = DockStyle.Fill
        lblOrderRoute.Dock = DockStyle.Fill
        lblOrderTIF.Dock = DockStyle.Fill
        lblOrderQuote.Dock = DockStyle.Fill
        lblOrderNet.Dock = DockStyle.Fill
        lblOrderStatus.Dock = DockStyle.Fill
        lblOrderAction.Text = TL("Action")
        lblOrderQuantity.Text = TL("Quantity")
        lblOrderType.Text = TL("Order")
        lblOrderSymbol.Text = TL("Symbol")
        lblOrderLast.Text = TL("Last")
        lblOrderBid.Text = TL("Bid")
        lblOrderAsk.Text = TL("Ask")
        lblOrderStop.Text = TL("Stop Price")
        lblOrderLimit.Text = TL("Limit Price")
        lblOrderRoute.Text = TL("Route")
        lblOrderTIF.Text = TL("TIF")
        lblOrderQuote.Text = TL("Entry Target")
        lblOrderNet.Text = TL("Net")
        lblOrderStatus.Text = TL("Status")
        ' Header labels have no tag and no MouseDown handler, so clicking them selects nothing.
        tlpOrders.Controls.Add(lblOrderAction, 0, 0)
        tlpOrders.Controls.Add(lblOrderQuantity, 1, 0)
        tlpOrders.Controls.Add(lblOrderType, 2, 0)
        tlpOrders.Controls.Add(lblOrderSymbol, 3, 0)
        tlpOrders.Controls.Add(lblOrderLast, 4, 0)
        tlpOrders.Controls.Add(lblOrderBid, 5, 0)
        tlpOrders.Controls.Add(lblOrderAsk, 6, 0)
        tlpOrders.Controls.Add(lblOrderStop, 7, 0)
        tlpOrders.Controls.Add(lblOrderLimit, 8, 0)
        tlpOrders.Controls.Add(lblOrderRoute, 9, 0)
        tlpOrders.Controls.Add(lblOrderTIF, 10, 0)
        tlpOrders.Controls.Add(lblOrderQuote, 11, 0)
        tlpOrders.Controls.Add(lblOrderNet, 12, 0)
        tlpOrders.Controls.Add(lblOrderStatus, 13, 0)
        AddHandler tlpOrders.MouseDown, AddressOf tlpOrders_MouseDown
        AddHandler tlpOrders.CellPaint, AddressOf tlpOrders_CellPaint
        ' The hand cursor shows over the gaps between labels, where tlpOrders_MouseDown handles
        ' the click.
        tlpOrders.Cursor = Cursors.Hand
        tlpOrders.AutoSize = True
    End Sub

    ''' <summary>
    ''' Detaches every handler this control attached before clearing the grid, so removed labels do
    ''' not keep calling back. LinkLabel is tested first because it derives from Label, and a delete
    ''' link must lose its Click handler rather than MouseDown.
    ''' </summary>
    Private Sub CleanupOrdersTable()
        ' Clean up the orders table.
        For Each ctlChild As Control In tlpOrders.Controls
            If TypeOf ctlChild Is LinkLabel Then
                RemoveHandler ctlChild.Click, AddressOf lblDeleteOrder_Click
            ElseIf TypeOf ctlChild Is Label Then
                RemoveHandler ctlChild.MouseDown, AddressOf lblOrders_MouseDown
            End If
        Next
        RemoveHandler tlpOrders.MouseDown, AddressOf tlpOrders_MouseDown
        RemoveHandler tlpOrders.CellPaint, AddressOf tlpOrders_CellPaint
        ' Row styles, controls and RowCount are all reset, so InitOrdersTable starts from an empty
        ' table.
        tlpOrders.RowStyles.Clear()
        tlpOrders.Controls.Clear()
        tlpOrders.RowCount = 0
    End Sub

    ''' <summary>
    ''' Adds one order's row after the current last row and advances nRow through AddRow; the cells
    ''' then go into table row nRow - 1. Example: nRow 1 becomes 2 and the cells land in row 1. When
    ''' the condition is Nothing it returns before adding a row, leaving nRow unchanged.
    ''' </summary>
    Private Sub CreateOrderRow(oTradePlan As ITradePlan, oSymbol As LandeBex, oDP As CallaRo.CNSDPBase, nStep As Integer, nCondition As Integer, nOrder As Integer, nStepStartRec As Integer, nEndRec As Integer, dEntryPrice As Double, fVirtualLevel As Single, ByRef nRow As Integer)
        Dim lblOrderAction As Label = New Label
        Dim lblOrderQuantity As Label = New Label
        Dim lblOrderType As Label = New Label
        Dim lblOrderSymbol As Label = New Label
        Dim lblOrderLast As Label = New Label
        Dim lblOrderBid As Label = New Label
        Dim lblOrderAsk As Label = New Label
        Dim lblOrderStop As Label = New Label
        Dim lblOrderLimit As Label = New Label
        Dim lblOrderRoute As Label = New Label
        Dim lblOrderTIF As Label = New Label
        Dim lblOrderQuote As Label = New Label
        Dim lblOrderNet As Label = New Label
        Dim lblOrderStatus As Label = New Label
        Dim lblOrderdelete As LinkLabel = New LinkLabel
        ' One tag object for all fifteen cells, created with the order index so any cell maps back
        ' to the order.
        Dim oTag As New CTag(nOrder, True)
        Dim oTPOrder As ITradePlanOrder

        Dim oCondition As ITradeCondition = oTradePlan.Steps(nStep).Conditions(nCondition)
        If oCondition Is Nothing Then Exit Sub

        oTPOrder = oCondition.Orders()(nOrder)

        AddRow(tlpOrders, nRow)
        ' The nOrder suffix is the lookup key used later by UpdateOrder, DeleteOrder and
        ' NotifyTick.
        lblOrderAction.Name = String.Format("lblOrderAction{0}", nOrder)
        lblOrderQuantity.Name = String.Format("lblOrderQuantity{0}", nOrder)
        lblOrderType.Name = String.Format("lblOrderType{0}", nOrder)
        lblOrderSymbol.Name = String.Format("lblOrderSymbol{0}", nOrder)
        lblOrderLast.Name = String.Format("lblOrderLast{0}", nOrder)
        lblOrderBid.Name = String.Format("lblOrderBid{0}", nOrder)
        lblOrderAsk.Name = String.Format("lblOrderAsk{0}", nOrder)
        lblOrderStop.Name = String.Format("lblOrderStop{0}", nOrder)
        lblOrderLimit.Name = String.Format("lblOrderLimit{0}", nOrder)
        lblOrderRoute.Name = String.Format("lblOrderRoute{0}", nOrder)
        lblOrderTIF.Name = String.Format("lblOrderTIF{0}", nOrder)
        lblOrderQuote.Name = String.Format("lblOrderQuote{0}", nOrder)
        lblOrderNet.Name = String.Format("lblOrderNet{0}", nOrder)
        lblOrderStatus.Name = String.Format("lblOrderStatus{0}", nOrder)
        lblOrderdelete.Name = String.Format("lblDeleteOrder{0}", nOrder)
        lblOrderAction.Cursor = Cursors.Hand
        lblOrderQuantity.Cursor = Cursors.Hand
        lblOrderType.Cursor = Cursors.Hand
        lblOrderSymbol.Cursor = Cursors.Hand
        lblOrderLast.Cursor = Cursors.Hand
        lblOrderBid.Cursor = Cursors.Hand
        lblOrderAsk.Cursor = Cursors.Hand
        lblOrderStop.Cursor = Cursors.Hand
        lblOrderLimit.Cursor = Cursors.Hand
        lblOrderRoute.Cursor = Cursors.Hand
        lblOrderTIF.Cursor = Cursors.Hand
        lblOrderQuote.Cursor = Cursors.Hand
        lblOrderNet.Cursor = Cursors.Hand
        lblOrderStatus.Cursor = Cursors.Hand
        lblOrderdelete.Cursor = Cursors.Hand
        lblOrderAction.AutoSize = True
        lblOrderQuantity.AutoSize = True
        lblOrderType.AutoSize = True
        lblOrderSymbol.AutoSize = True
        lblOrderLast.AutoSize = True
        lblOrderBid.AutoSize = True
        lblOrderAsk.AutoSize = True
        lblOrderStop.AutoSize = True
        lblOrderLimit.AutoSize = True
        lblOrderRoute.AutoSize = True
        lblOrderTIF.AutoSize = True
        lblOrderQuote.AutoSize = True
        lblOrderNet.AutoSize = True
        lblOrderStatus.AutoSize = True
        lblOrderdelete.AutoSize = True
        lblOrderAction.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        lblOrderQuantity.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        lblOrderType.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        lblOrderSymbol.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        lblOrderLast.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        lblOrderBid.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        lblOrderAsk.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        lblOrderStop.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        lblOrderLimit.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        lblOrderRoute.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        lblOrderTIF.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        lblOrderQuote.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        lblOrderNet.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        lblOrderStatus.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        lblOrderdelete.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        lblOrderAction.TextAlign = ContentAlignment.MiddleLeft
        lblOrderQuantity.TextAlign = ContentAlignment.MiddleRight
        lblOrderType.TextAlign = ContentAlignment.MiddleLeft
        lblOrderSymbol.TextAlign = ContentAlignment.MiddleLeft
        lblOrderLast.TextAlign = ContentAlignment.MiddleRight
        lblOrderBid.TextAlign = ContentAlignment.MiddleRight
        lblOrderAsk.TextAlign = ContentAlignment.MiddleRight
        lblOrderStop.TextAlign = ContentAlignment.MiddleRight
        lblOrderLimit.TextAlign = ContentAlignment.MiddleRight
        lblOrderRoute.TextAlign = ContentAlignment.MiddleLeft
        lblOrderTIF.TextAlign = ContentAlignment.MiddleLeft
        lblOrderQuote.TextAlign = ContentAlignment.MiddleRight
        lblOrderNet.TextAlign = ContentAlignment.MiddleRight
        lblOrderStatus.TextAlign = ContentAlignment.MiddleLeft
        lblOrderdelete.TextAlign = ContentAlignment.MiddleLeft
        lblOrderAction.Dock = DockStyle.Fill
        lblOrderQuantity.Dock = DockStyle.Fill
        lblOrderType.Dock = DockStyle.Fill
        lblOrderSymbol.Dock = DockStyle.Fill
        lblOrderLast.Dock = DockStyle.Fill
        lblOrderBid.Dock = DockStyle.Fill
        lblOrderAsk.Dock = DockStyle.Fill
        lblOrderStop.Dock = DockStyle.Fill
        lblOrderLimit.Dock = DockStyle.Fill
        lblOrderRoute.Dock = DockStyle.Fill
        lblOrderTIF.Dock = DockStyle.Fill
        lblOrderQuote.Dock = DockStyle.Fill
        lblOrderNet.Dock = DockStyle.Fill
        lblOrderStatus.Dock = DockStyle.Fill
        ' The link docks Left rather than Fill, so its clickable area spans only its text.
        lblOrderdelete.Dock = DockStyle.Left
        ' Transparent backgrounds let the CellPaint highlight show through.
        lblOrderAction.BackColor = Color.Transparent
        lblOrderQuantity.BackColor = Color.Transparent
        lblOrderType.BackColor = Color.Transparent
        lblOrderSymbol.BackColor = Color.Transparent
        lblOrderLast.BackColor = Color.Transparent
        lblOrderBid.BackColor = Color.Transparent
        lblOrderAsk.BackColor = Color.Transparent
        lblOrderStop.BackColor = Color.Transparent
        lblOrderLimit.BackColor = Color.Transparent
        lblOrderRoute.BackColor = Color.Transparent
        lblOrderTIF.BackColor = Color.Transparent
        lblOrderQuote.BackColor = Color.Transparent
        lblOrderNet.BackColor = Color.Transparent
        lblOrderStatus.BackColor = Color.Transparent
        lblOrderdelete.BackColor = Color.Transparent
        lblOrderAction.Tag = oTag
        lblOrderQuantity.Tag = oTag
        lblOrderType.Tag = oTag
        lblOrderSymbol.Tag = oTag
        lblOrderLast.Tag = oTag
        lblOrderBid.Tag = oTag
        lblOrderAsk.Tag = oTag
        lblOrderStop.Tag = oTag
        lblOrderLimit.Tag = oTag
        lblOrderRoute.Tag = oTag
        lblOrderTIF.Tag = oTag
        lblOrderQuote.Tag = oTag
        lblOrderNet.Tag = oTag
        lblOrderStatus.Tag = oTag
        lblOrderdelete.Tag = oTag

        ' Every data label selects on mouse-down; the delete link uses Click instead, so pressing
        ' it does not also select the row.
        AddHandler lblOrderAction.MouseDown, AddressOf lblOrders_MouseDown
        AddHandler lblOrderQuantity.MouseDown, AddressOf lblOrders_MouseDown
        AddHandler lblOrderType.MouseDown, AddressOf lblOrders_MouseDown
        AddHandler lblOrderSymbol.MouseDown, AddressOf lblOrders_MouseDown
        AddHandler lblOrderLast.MouseDown, AddressOf lblOrders_MouseDown
        AddHandler lblOrderBid.MouseDown, AddressOf lblOrders_MouseDown
        AddHandler lblOrderAsk.MouseDown, AddressOf lblOrders_MouseDown
        AddHandler lblOrderStop.MouseDown, AddressOf lblOrders_MouseDown
        AddHandler lblOrderLimit.MouseDown, AddressOf lblOrders_MouseDown
        AddHandler lblOrderRoute.MouseDown, AddressOf lblOrders_MouseDown
        AddHandler lblOrderTIF.MouseDown, AddressOf lblOrders_MouseDown
        AddHandler lblOrderQuote.MouseDown, AddressOf lblOrders_MouseDown
        AddHandler lblOrderNet.MouseDown, AddressOf lblOrders_MouseDown
        AddHandler lblOrderStatus.MouseDown, AddressOf lblOrders_MouseDown
        AddHandler lblOrderdelete.Click, AddressOf lblDeleteOrder_Click
        ' The Text properties passed ByRef receive the computed strings when GetOrderDetails
        ' returns.
        GetOrderDetails(oTPOrder, oSymbol, oDP, oTradePlan.InitialQuantity, nStepStartRec, nEndRec, dEntryPrice, fVirtualLevel, oCondition.MultiLegOrder, lblOrderAction.Text, lblOrderQuantity.Text, lblOrderType.Text, lblOrderSymbol.Text, lblOrderLast.Text, lblOrderBid.Text, lblOrderAsk.Text, lblOrderStop.Text, lblOrderLimit.Text, lblOrderRoute.Text, lblOrderTIF.Text, lblOrderQuote.Text, lblOrderNet.Text, lblOrderStatus.Text)
        lblOrderdelete.LinkColor = Color.Red
        lblOrderdelete.Text = "(X)"
        ttMain.SetToolTip(lblOrderdelete, TL("Click this to delete the order."))

        ' Cells go into the row AddRow just created, one column per field in header order.
        tlpOrders.Controls.Add(lblOrderAction, 0, nRow - 1)
        tlpOrders.Controls.Add(lblOrderQuantity, 1, nRow - 1)
        tlpOrders.Controls.Add(lblOrderType, 2, nRow - 1)
        tlpOrders.Controls.Add(lblOrderSymbol, 3, nRow - 1)
        tlpOrders.Controls.Add(lblOrderLast, 4, nRow - 1)
        tlpOrders.Controls.Add(lblOrderBid, 5, nRow - 1)
        tlpOrders.Controls.Add(lblOrderAsk, 6, nRow - 1)
        tlpOrders.Controls.Add(lblOrderStop, 7, nRow - 1)
        tlpOrders.Controls.Add(lblOrderLimit, 8, nRow - 1)
        tlpOrders.Controls.Add(lblOrderRoute, 9, nRow - 1)
        tlpOrders.Controls.Add(lblOrderTIF, 10, nRow - 1)
        tlpOrders.Controls.Add(lblOrderQuote, 11, nRow - 1)
        tlpOrders.Controls.Add(lblOrderNet, 12, nRow - 1)
        tlpOrders.Controls.Add(lblOrderStatus, 13, nRow - 1)
        tlpOrders.Controls.Add(lblOrderdelete, 14, nRow - 1)

    End Sub

    ''' <summary>
    ''' Adds the totals row below the last order and advances nRow. Columns 1, 3, 7 and 14 stay
    ''' empty; the sums go into the quote and net columns and, for a multi-leg condition, the
    ''' combined type, prices, route, TIF and status go into their matching columns.
    ''' </summary>
    Private Sub CreateTotalsRow(oCondition As ITradeCondition, oSymbol As LandeBex, oDP As CallaRo.CNSDPBase, fInitialQuantity As Single, nStepStartRec As Integer, nEndRec As Integer, dEntryPrice As Double, fVirtualLevel As Single, ByRef nRow As Integer)
        Dim lblSum As Label = New Label
        Dim lblQuoteSum As Label = New Label
        Dim lblCashSum As Label = New Label
        Dim lblCombinedOrderType As Label = New Label
        Dim lblCombinedLast As Label = New Label
        Dim lblCombinedBid As Label = New Label
        Dim lblCombindeAsk As Label = New Label
        Dim lblCombindedLimitPrice As Label = New Label
        Dim lblCombinedOrderRoute As Label = New Label
        Dim lblCombinedOrderTIF As Label = New Label
        Dim lblCombindedOrderStatus As Label = New Label

        AddRow(tlpOrders, nRow)
        ' These fixed names are how AddOrder, UpdateOrder, DeleteOrder and NotifyTick find the
        ' totals row.
        lblSum.Name = "lblTotal"
        lblQuoteSum.Name = "lblTotalQuote"
        lblCashSum.Name = "lblTotalNet"
        lblCombinedOrderType.Name = "lblCombinedOrderType"
        lblCombinedLast.Name = "lblCombinedLast"
        lblCombinedBid.Name = "lblCombinedBid"
        lblCombindeAsk.Name = "lblCombinedAsk"
        lblCombindedLimitPrice.Name = "lblCombinedLimitPrice"
        lblCombinedOrderRoute.Name = "lblCombinedOrderRoute"
        lblCombinedOrderTIF.Name = "lblCombinedOrderTIF"
        lblCombindedOrderStatus.Name = "lblCombinedOrderStatus"
        lblSum.AutoSize = True
        lblQuoteSum.AutoSize = True
        lblCashSum.AutoSize = True
        lblCombinedOrderType.AutoSize = True
        lblCombinedLast.AutoSize = True
        lblCombinedBid.AutoSize = True
        lblCombindeAsk.AutoSize = True
        lblCombindedLimitPrice.AutoSize = True
        lblCombinedOrderRoute.AutoSize = True
        lblCombinedOrderTIF.AutoSize = True
        lblCombindedOrderStatus.AutoSize = True
        lblSum.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        lblQuoteSum.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        lblCashSum.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        lblCombinedOrderType.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        lblCombinedLast.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        lblCombinedBid.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        lblCombindeAsk.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        lblCombindedLimitPrice.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        lblCombinedOrderRoute.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        lblCombinedOrderTIF.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        lblCombindedOrderStatus.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        lblSum.TextAlign = ContentAlignment.MiddleLeft
        lblQuoteSum.TextAlign = ContentAlignment.MiddleRight
        lblCashSum.TextAlign = ContentAlignment.MiddleRight
        lblCombinedOrderType.TextAlign = ContentAlignment.MiddleLeft
        lblCombinedLast.TextAlign = ContentAlignment.MiddleRight
        lblCombinedBid.TextAlign = ContentAlignment.MiddleRight
        lblCombindeAsk.TextAlign = ContentAlignment.MiddleRight
        lblCombindedLimitPrice.TextAlign = ContentAlignment.MiddleRight
        lblCombinedOrderRoute.TextAlign = ContentAlignment.MiddleLeft
        lblCombinedOrderTIF.TextAlign = ContentAlignment.MiddleLeft
        lblCombindedOrderStatus.TextAlign = ContentAlignment.MiddleLeft
        lblSum.Dock = DockStyle.Fill
        lblQuoteSum.Dock = DockStyle.Fill
        lblCashSum.Dock = DockStyle.Fill
        lblCombinedOrderType.Dock = DockStyle.Fill
        lblCombinedLast.Dock = DockStyle.Fill
        lblCombinedBid.Dock = DockStyle.Fill
        lblCombindeAsk.Dock = DockStyle.Fill
        lblCombindedLimitPrice.Dock = DockStyle.Fill
        lblCombinedOrderRoute.Dock = DockStyle.Fill
        lblCombinedOrderTIF.Dock = DockStyle.Fill
        lblCombindedOrderStatus.Dock = DockStyle.Fill
        lblSum.BackColor = Color.Transparent
        lblQuoteSum.BackColor = Color.Transparent
        lblCashSum.BackColor = Color.Transparent
        lblCombinedOrderType.BackColor = Color.Transparent
        lblCombinedLast.BackColor = Color.Transparent
        lblCombinedBid.BackColor = Color.Transparent
        lblCombindeAsk.BackColor = Color.Transparent
        lblCombindedLimitPrice.BackColor = Color.Transparent
        lblCombinedOrderRoute.BackColor = Color.Transparent
        lblCombinedOrderTIF.BackColor = Color.Transparent
        lblCombindedOrderStatus.BackColor = Color.Transparent
        ' Multi-leg conditions label the row Combined, other conditions Totals.
        If oCondition.MultiLegOrder Then
            lblSum.Text = TL("Combined")
        Else
            lblSum.Text = TL("Totals")
        End If
        ' All combined strings are filled through ByRef Text properties in one call.
        GetOrderTotals(oCondition, oSymbol, oDP, fInitialQuantity, nStepStartRec, nEndRec, dEntryPrice, fVirtualLevel, lblQuoteSum.Text, lblCashSum.Text, lblCombinedOrderType.Text, lblCombinedLast.Text, lblCombinedBid.Text, lblCombindeAsk.Text, lblCombindedLimitPrice.Text, lblCombinedOrderRoute.Text, lblCombinedOrderTIF.Text, lblCombindedOrderStatus.Text)

        tlpOrders.Controls.Add(lblSum, 0, nRow - 1)
        tlpOrders.Controls.Add(lblCombinedOrderType, 2, nRow - 1)
        tlpOrders.Controls.Add(lblCombinedLast, 4, nRow - 1)
        tlpOrders.Controls.Add(lblCombinedBid, 5, nRow - 1)
        tlpOrders.Controls.Add(lblCombindeAsk, 6, nRow - 1)
        tlpOrders.Controls.Add(lblCombindedLimitPrice, 8, nRow - 1)
        tlpOrders.Controls.Add(lblCombinedOrderRoute, 9, nRow - 1)
        tlpOrders.Controls.Add(lblCombinedOrderTIF, 10, nRow - 1)
        tlpOrders.Controls.Add(lblQuoteSum, 11, nRow - 1)
        tlpOrders.Controls.Add(lblCashSum, 12, nRow - 1)
        tlpOrders.Controls.Add(lblCombindedOrderStatus, 13, nRow - 1)
    End Sub

    ''' <summary>
    ''' Walks every order of the condition, accumulating combined last, bid and ask and a cash
    ''' figure per order, then formats the results into the ByRef strings. A non-multi-leg condition
    ''' gets blank combined fields and only a net total.
    ''' </summary>
    Private Sub GetOrderTotals(oCondition As ITradeCondition, oSymbol As LandeBex, oDP As CallaRo.CNSDPBase, fInitialQuantity As Single, nStepStartRec As Integer, nEndRec As Integer, dEntryPrice As Double, fVirtualLevel As Single, ByRef sTotalQuote As String, ByRef sTotalNet As String, ByRef sOrderType As String, ByRef sLastPrice As String, ByRef sBid As String, ByRef sAsk As String, ByRef sLimitPrice As String, ByRef sOrderRoute As String, ByRef sOrderTIF As String, ByRef sOrderStatus As String)

        Dim oOrder As ITradePlanOrder
        Dim oOptionCode As IOption
        Dim oContract As IOptionContract
        Dim dStop As Double
        Dim dLimit As Double
        Dim dNet As Double
        Dim dQuote As Double
        Dim fQuantity As Single
        Dim dCash As Double
        Dim fCash As Single
        Dim fBid As Single
        Dim fAsk As Single
        Dim fLast As Single
        Dim bSells As Boolean
        Dim oCultureInfo As CultureInfo

        oCultureInfo = CultureInfo.CreateSpecificCulture("en-US")

        For n = 0 To oCondition.Orders().Count - 1

            ' Per-order values are reset each pass; fBid, fAsk, fLast, dNet and dQuote carry
            ' across passes as running sums.
            dCash = 0.0#
            fCash = 0.0!
            fQuantity = 0.0!

            oOrder = oCondition.Orders()(n)
            ' Sell and sell-short both count as sells when choosing bid or ask below.
            bSells = oOrder.OrderAction = IOrder.enuOrderAction.OrderSell Or oOrder.OrderAction = IOrder.enuOrderAction.OrderSellShort
            ' A stop price exists only for stop, stop-limit and trailing stop-limit orders. An
            ' offset given as a level name or level value uses the condition level rounded to the
            ' tick size; other units are turned into a price from the entry price by
            ' GetPriceFromOffset.
            If oOrder.OrderType = IOrder.enuOrderType.OrderStop Or oOrder.OrderType = IOrder.enuOrderType.OrderStopLimit Or oOrder.OrderType = IOrder.enuOrderType.OrderTrailingStopLimit Then
                With oOrder
                    If .StopOffsetUnit = IOrder.enuOffsetUnit.LevelName OrElse .StopOffsetUnit = IOrder.enuOffsetUnit.LevelValue Then
                        dStop = COrderUtils.RoundPrice(fVirtualLevel, oDP.TickSize)
                    Else
                        ' The stored offset is rounded to two decimals first, so 0.4999 is applied
                        ' as 0.5.
                        dStop = COrderUtils.GetPriceFromOffset(oDP, nStepStartRec, .ATRPeriods, CSng(Math.Round(.StopOffset, 2)), .StopOffsetDirection, .StopOffsetUnit, dEntryPrice, True)
                    End If
                End With
            Else
                dStop = 0.0#
            End If
            ' A limit price exists only for limit and stop-limit orders, chosen the same way as
            ' the stop.
            If oOrder.OrderType = IOrder.enuOrderType.OrderLimit Or oOrder.OrderType = IOrder.enuOrderType.OrderStopLimit Then
                With oOrder
                    If .LimitOffsetUnit = IOrder.enuOffsetUnit.LevelName OrElse oOrder.LimitOffsetUnit = IOrder.enuOffsetUnit.LevelValue Then
                        dLimit = COrderUtils.RoundPrice(fVirtualLevel, oDP.TickSize)
                    Else
                        dLimit = COrderUtils.GetPriceFromOffset(oDP, nStepStartRec, .ATRPeriods, CSng(Math.Round(.LimitOffset, 2)), .LimitOffsetDirection, .LimitOffsetUnit, dEntryPrice, True)
                    End If
                End With
            Else
                dLimit = 0.0#
            End If
            ' Options quantity is the order's percent of the plan's initial quantity, rounded by
            ' CInt to the nearest integer with ties to even, and negative for anything but buy or
            ' buy-to-cover. Example: 50 percent of 300 is 150, or -150 for a sell; 25 percent of
            ' 10 is 2.5, which CInt rounds to 2.
            If oOrder.OrderClass = IOrder.enuOrderClass.Options Or oOrder.OrderClass = IOrder.enuOrderClass.SyntheticOptions Then
                If oOrder.OrderAction = IOrder.enuOrderAction.OrderBuy Or oOrder.OrderAction = IOrder.enuOrderAction.OrderBuyToCover Then
                    fQuantity = CInt(oOrder.QuantityPercent / 100.0! * fInitialQuantity)
                Else
                    fQuantity = -CInt(oOrder.QuantityPercent / 100.0! * fInitialQuantity)
                End If
                ' The contract is resolved at the last record; without the contract code or its
                ' live data the order adds nothing to any sum.
                oOptionCode = oOrder.GetOptionContract(oDP, nEndRec)
                If oOptionCode IsNot Nothing Then
                    oContract = oDP.OptionData.GetOptionContract(oOptionCode.Symbol)
                    If oContract IsNot Nothing Then
                        ' Each leg adds its contract count times a price: a sell takes the ask
                        ' into the combined bid and the bid into the combined ask, a buy the
                        ' opposite. 500 with a unit of 100 counts as 5 contracts.
                        fBid += CInt(fQuantity / oOptionCode.Unit) * CSng(IIf(bSells, oContract.Ask, oContract.Bid))
                        fAsk += CInt(fQuantity / oOptionCode.Unit) * CSng(IIf(bSells, oContract.Bid, oContract.Ask))
                        fLast += CInt(fQuantity / oOptionCode.Unit) * oContract.Last
                        ' Price per unit: with no stop and no limit, a real-chain contract quoted
                        ' on the last bar's date uses the ask for buys and the bid for sells, and
                        ' anything else uses its historical close; otherwise a positive limit wins
                        ' over the stop.
                        If dStop = 0.0# AndAlso dLimit = 0.0# Then
                            If oOptionCode.IsFromRealChain AndAlso CDate(oContract.Date).Date = oDP.Date(nEndRec).Date Then
                                If oOrder.OrderAction = IOrder.enuOrderAction.OrderBuy Or oOrder.OrderAction = IOrder.enuOrderAction.OrderBuyToCover Then
                                    fCash = oContract.Ask
                                Else
                                    fCash = oContract.Bid
                                End If
                            Else
                                fCash = oContract.HistClose(oDP, nEndRec)
                            End If
                        ElseIf dLimit > 0.0# Then
                            fCash = CSng(dLimit)
                        Else
                            fCash = CSng(dStop)
                        End If
                        fCash = CSng(COrderUtils.RoundPrice(fCash, oDP.TickSize))
                        ' Cash is signed quantity times the tick-rounded price, to cents: -150 at
                        ' 1.25 gives -187.5.
                        dCash = Math.Round(fQuantity * fCash, 2)
                    End If
                End If
            Else
                If oOrder.OrderAction = IOrder.enuOrderAction.OrderBuy Or oOrder.OrderAction = IOrder.enuOrderAction.OrderBuyToCover Then
                    fQuantity = CInt(oOrder.QuantityPercent / 100.0! * fInitialQuantity)
                Else
                    fQuantity = -CInt(oOrder.QuantityPercent / 100.0! * fInitialQuantity)
                End If
                ' For non-options fLast sums quantity times the last close, and fBid and fAsk are
                ' set equal to that running sum rather than to market quotes.
                fLast += fQuantity * oDP.Close(nEndRec)
                fBid = fLast
                fAsk = fLast
                ' Price choice follows the options rule without the chain check: the rounded close
                ' when there is no stop or limit, else the limit if positive, else the stop.
                If dStop = 0.0# AndAlso dLimit = 0.0# Then
                    fCash = COrderUtils.RoundPrice(oDP.Close(nEndRec), oDP.TickSize)
                ElseIf dLimit > 0.0# Then
                    fCash = CSng(dLimit)
                Else
                    fCash = CSng(dStop)
                End If
                ' Futures, forex and continuous series use a margin-based figure from the symbol's
                ' margin; any other symbol type uses CalcStocksOpenPL with the chosen price.
                If oDP.SymbolType = enuSymbolType.Futures OrElse oDP.SymbolType = enuSymbolType.Forex OrElse oDP.SymbolType = enuSymbolType.Continuous Then
                    'Get the order margin.
                    dCash = modBrokerSDK.CalcMarginBasedInvestment(fQuantity, oSymbol.Margin)
                Else
                    dCash = modBrokerSDK.CalcStocksOpenPL(fQuantity, fCash)
                End If
            End If
            dNet += fCash * fQuantity
            ' dQuote collects the per-order cash figures and is what the net total shows below.
            dQuote += dCash
        Next
        ' The quote total is always blank. The net cell shows, in order of preference, the
        ' multi-leg limit level, the summed cash, or '-' when that sum is zero; the currency
        ' symbol is the en-US one whatever the user's culture.
        sTotalQuote = ""
        If oCondition.MultiLegOrder AndAlso oCondition.MultiLegOrderType = IOrder.enuOrderType.OrderLimit Then
            sTotalNet = oCultureInfo.NumberFormat.CurrencySymbol & FormatPrice(Math.Round(oCondition.MultiLegOrderLevel, 2))
        ElseIf Not dQuote = 0 Then
            sTotalNet = oCultureInfo.NumberFormat.CurrencySymbol & FormatPrice(Math.Round(dQuote, 2))
        Else
            sTotalNet = "-"
        End If
        If oCondition.MultiLegOrder Then
            ' Combined type, route and TIF come from the condition, not from any single order.
            sOrderType = COrderUtils.OrderTypeToString(oCondition.MultiLegOrderType)
            sLastPrice = FormatPrice(Math.Round(fLast, 2))
            sBid = FormatPrice(Math.Round(fBid, 2))
            sAsk = FormatPrice(Math.Round(fAsk, 2))
            If oCondition.MultiLegOrderType = IOrder.enuOrderType.OrderLimit Then
                sLimitPrice = FormatPrice(Math.Round(oCondition.MultiLegOrderLevel, 2))
            Else
                sLimitPrice = "-"
            End If
            sOrderRoute = COrderUtils.DefaultRoute
            sOrderTIF = COrderUtils.OrderTIFToString(oCondition.MultiLegOrderTIF)
            ' Status comes from oOrder, which after the loop holds the condition's last order.
            If oOrder.OrderFilled Then
                sOrderStatus = "Filled"
            ElseIf oOrder.OrderSubmitted Then
                sOrderStatus = "Submitted"
            Else
                sOrderStatus = "Pre-Submit"
            End If
        Else
            ' Outside multi-leg mode these cells stay blank, since each order row shows its own
            ' type, prices, route and status.
            sOrderType = ""
            sLastPrice = ""
            sBid = ""
            sAsk = ""
            sLimitPrice = ""
            sOrderRoute = ""
            sOrderTIF = ""
            sOrderStatus = ""
        End If
    End Sub

    ''' <summary>
    ''' Computes every display string for one order through ByRef parameters. In a multi-leg
    ''' condition the type, route, TIF and status cells, and the stop and limit cells that do not
    ''' apply, stay blank because the totals row shows the combined order; otherwise a missing price
    ''' shows '-'.
    ''' </summary>
    Private Sub GetOrderDetails(oTPOrder As ITradePlanOrder, oSymbol As LandeBex, oDP As CallaRo.CNSDPBase, fInitialQuantity As Single, nStepStartRec As Integer, nEndRec As Integer, dEntryPrice As Double, fVirtualLevel As Single, bMultiLegCondition As Boolean, ByRef sOrderAction As String, ByRef sOrderQuantity As String, ByRef sOrderType As String, ByRef sOrderSymbol As String, ByRef sLast As String, ByRef sBid As String, ByRef sAsk As String, ByRef sOrderStop As String, ByRef sOrderLimit As String, ByRef sOrderRoute As String, ByRef sOrderTIF As String, ByRef sOrderQuote As String, ByRef sOrderNet As String, ByRef sOrderStatus As String)

        Dim oOptionCode As IOption
        Dim oOption As IOptionContract
        Dim dLast As Double
        Dim dBid As Double
        Dim dAsk As Double
        Dim dQuote As Double
        Dim dStop As Double
        Dim dLimit As Double
        Dim dNet As Double
        Dim fQuantity As Single
        Dim dInvestment As Double
        Dim oCultureInfo As CultureInfo

        oCultureInfo = CultureInfo.CreateSpecificCulture("en-US")

        sOrderAction = COrderUtils.OrderActionToString(oTPOrder.OrderAction)

        If bMultiLegCondition Then
            sOrderType = ""
        Else
            sOrderType = COrderUtils.OrderTypeToString(oTPOrder.OrderType)
        End If
        ' The symbol shown is resolved at the last record, so an option order shows its contract
        ' symbol, which NotifyTick later matches against the option chain.
        sOrderSymbol = oTPOrder.OrderSymbol(nEndRec, oDP)
        ' Placeholders stay unless a price is found; LabelPrice later reads '-' as zero.
        sOrderQuote = "-"
        sOrderNet = "-"
        sLast = "-"
        sBid = "-"
        sAsk = "-"
        'Get the stop level.
        If COrderUtils.IsStopOrder(oTPOrder.OrderType) Then
            With oTPOrder
                If .StopOffsetUnit = IOrder.enuOffsetUnit.LevelName OrElse .StopOffsetUnit = IOrder.enuOffsetUnit.LevelValue Then
                    dStop = COrderUtils.RoundPrice(fVirtualLevel, oDP.TickSize)
                Else
                    dStop = COrderUtils.GetPriceFromOffset(oDP, nStepStartRec, .ATRPeriods, CSng(Math.Round(.StopOffset, 2)), .StopOffsetDirection, .StopOffsetUnit, dEntryPrice, True)
                End If
            End With
            sOrderStop = FormatPrice(dStop)
        Else
            If bMultiLegCondition Then
                sOrderStop = ""
            Else
                sOrderStop = "-"
            End If
        End If
        'Get the limit level.
        If COrderUtils.IsLimitOrder(oTPOrder.OrderType) Then
            With oTPOrder
                If .LimitOffsetUnit = IOrder.enuOffsetUnit.LevelName OrElse .LimitOffsetUnit = IOrder.enuOffsetUnit.LevelValue Then
                    dLimit = COrderUtils.RoundPrice(fVirtualLevel, oDP.TickSize)
                Else
                    dLimit = COrderUtils.GetPriceFromOffset(oDP, nStepStartRec, .ATRPeriods, CSng(Math.Round(.LimitOffset, 2)), .LimitOffsetDirection, .LimitOffsetUnit, dEntryPrice, True)
                End If
            End With
            sOrderLimit = FormatPrice(dLimit)
        Else
            If bMultiLegCondition Then
                sOrderLimit = ""
            Else
                sOrderLimit = "-"
            End If
        End If
        ' Quantity starts as signed units, the percent of the plan's initial quantity rounded by
        ' CInt, negative for anything but buy or buy-to-cover.
        If oTPOrder.OrderClass = IOrder.enuOrderClass.Options Or oTPOrder.OrderClass = IOrder.enuOrderClass.SyntheticOptions Then
            If oTPOrder.OrderAction = IOrder.enuOrderAction.OrderBuy Or oTPOrder.OrderAction = IOrder.enuOrderAction.OrderBuyToCover Then
                fQuantity = CInt(oTPOrder.QuantityPercent / 100.0! * fInitialQuantity)
            Else
                fQuantity = -CInt(oTPOrder.QuantityPercent / 100.0! * fInitialQuantity)
            End If
            oOptionCode = oTPOrder.GetOptionContract(oDP, nEndRec)
            If oOptionCode IsNot Nothing Then
                oOption = oDP.OptionData.GetOptionContract(oOptionCode.Symbol)
                If oOption IsNot Nothing Then
                    dBid = oOption.Bid
                    dAsk = oOption.Ask
                    dLast = oOption.Last
                    ' Quote choice: with no stop and no limit, a real-chain contract quoted on the
                    ' last bar's date uses the ask for buys and the bid for sells, else its
                    ' historical close; otherwise the limit if positive, else the stop.
                    If dStop = 0.0# AndAlso dLimit = 0.0# Then
                        If oOption.Contract.IsFromRealChain AndAlso CDate(oOption.Date).Date = oDP.Date(nEndRec).Date Then
                            If oTPOrder.OrderAction = IOrder.enuOrderAction.OrderBuy Or oTPOrder.OrderAction = IOrder.enuOrderAction.OrderBuyToCover Then
                                dQuote = dAsk
                            Else
                                dQuote = dBid
                            End If
                        Else
                            dQuote = oOption.HistClose(oDP, nEndRec)
                        End If
                    ElseIf dLimit > 0.0# Then
                        dQuote = dLimit
                    Else
                        dQuote = dStop
                    End If
                    dQuote = COrderUtils.RoundPrice(dQuote, oDP.TickSize)
                    ' Net is signed: a sell of 200 at a quote of 2.10 gives -420.00.
                    dNet = CSng(Math.Round(fQuantity * dQuote, 2))
                    sOrderQuote = dQuote.ToString
                    sOrderNet = oCultureInfo.NumberFormat.CurrencySymbol & FormatPrice(Math.Round(dNet, 2))
                End If
                ' After pricing, the quantity shown is in contracts: -300 with a Unit of 100 shows
                ' -3. When no contract code was found the divisor is 100.
                fQuantity = CInt(fQuantity / oOptionCode.Unit)
            Else
                fQuantity = CInt(fQuantity / 100.0!)
            End If
        Else
            If oTPOrder.OrderAction = IOrder.enuOrderAction.OrderBuy Or oTPOrder.OrderAction = IOrder.enuOrderAction.OrderBuyToCover Then
                fQuantity = CInt(oTPOrder.QuantityPercent / 100.0! * fInitialQuantity)
            Else
                fQuantity = -CInt(oTPOrder.QuantityPercent / 100.0! * fInitialQuantity)
            End If
            ' For non-options the last close stands for last, bid and ask alike.
            dLast = oDP.Close(nEndRec)
            dBid = dLast
            dAsk = dLast
            If dStop = 0.0# AndAlso dLimit = 0.0# Then
                dQuote = COrderUtils.RoundPrice(dLast, oDP.TickSize)
            ElseIf dLimit > 0.0# Then
                dQuote = dLimit
            Else
                dQuote = dStop
            End If
            sOrderQuote = FormatPrice(dQuote)
            ' Same split as GetOrderTotals: margin-based for futures, forex and continuous series,
            ' CalcStocksOpenPL at the quote otherwise.
            If oDP.SymbolType = enuSymbolType.Futures OrElse oDP.SymbolType = enuSymbolType.Forex OrElse oDP.SymbolType = enuSymbolType.Continuous Then
                'Get the order margin.
                dInvestment = modBrokerSDK.CalcMarginBasedInvestment(fQuantity, oSymbol.Margin)
            Else
                dInvestment = modBrokerSDK.CalcStocksOpenPL(fQuantity, dQuote)
            End If
            sOrderNet = oCultureInfo.NumberFormat.CurrencySymbol & FormatPrice(Math.Round(dInvestment, 2))
        End If
        ' The general format gives a plain integer such as -3, which NotifyTick reads back with
        ' CInt.
        sOrderQuantity = fQuantity.ToString(oCultureInfo.NumberFormat)

        ' Multi-leg rows leave route, TIF and status to the totals row.
        If bMultiLegCondition Then
            sOrderRoute = ""
            sOrderTIF = ""
            sOrderStatus = ""
        Else
            sOrderRoute = oTPOrder.OrderRoute
            sOrderTIF = COrderUtils.OrderTIFToString(oTPOrder.OrderTIF)
            ' Filled takes precedence over Submitted; an order that is neither shows Pre-Submit.
            If oTPOrder.OrderFilled Then
                sOrderStatus = "Filled"
            ElseIf oTPOrder.OrderSubmitted Then
                sOrderStatus = "Submitted"
            Else
                sOrderStatus = "Pre-Submit"
            End If
        End If
        ' Zero prices keep their '-' placeholder.
        If Not dBid = 0.0# Then sBid = FormatPrice(Math.Round(dBid, 2))
        If Not dAsk = 0.0# Then sAsk = FormatPrice(Math.Round(dAsk, 2))
        If Not dLast = 0.0# Then sLast = FormatPrice(Math.Round(dLast, 2))

    End Sub

    ''' <summary>
    ''' Fills row nRow - 1 across every column; it has no tag, so clicks on it select nothing.
    ''' </summary>
    Private Sub AddNoOrdersLabel(nRow As Integer)
        Dim lblNoOrders As Label = New Label

        'Label.
        lblNoOrders.AutoSize = True
        lblNoOrders.Name = "lblNoOrders"
        lblNoOrders.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        lblNoOrders.Dock = DockStyle.Fill
        lblNoOrders.TextAlign = ContentAlignment.TopCenter
        lblNoOrders.Text = TL("No Orders")
        tlpOrders.Controls.Add(lblNoOrders, 0, nRow - 1)
        tlpOrders.SetColumnSpan(lblNoOrders, tlpOrders.ColumnCount)

    End Sub

    ''' <summary>
    ''' Grows the table by one AutoSize row and advances the caller's nRow, which callers then use
    ''' as nRow - 1 for the new row's index. Example: nRow 3 becomes 4, RowCount becomes 4 and style
    ''' index 3 is set to AutoSize.
    ''' </summary>
    Private Sub AddRow(oTable As TableLayoutPanel, ByRef nRow As Integer)
        nRow += 1
        oTable.RowStyles.Add(New System.Windows.Forms.RowStyle)
        oTable.RowCount = nRow
        oTable.RowStyles(nRow - 1).SizeType = System.Windows.Forms.SizeType.AutoSize
    End Sub

    ''' <summary>
    ''' Resizes the control to fit the grid and keeps the Add Order link just below the table.
    ''' </summary>
    Private Sub AdjustLayout()
        Height = ActualHeight()
        lblAddOrder.Top = tlpOrders.Top + tlpOrders.Height + lblAddOrder.Margin.Top
    End Sub

#Region "IOTDataNotify Interface Implementation"
    ''' <summary>
    ''' Fixed name this listener reports to the data manager.
    ''' </summary>
    Private ReadOnly Property NotifyName() As String Implements IOTDataNotify.Name
        Get
            Return "TradePlanEngine.ctlTradeOrders"
        End Get
    End Property

    ''' <summary>
    ''' Reports that this listener is not a chart.
    ''' </summary>
    Private ReadOnly Property IsChart() As Boolean Implements IOTDataNotify.IsChart
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Bar and change notifications are ignored; only NotifyTick updates the grid.
    ''' </summary>
    Public Sub NotifyBars(oRTData As IOTRTData, nPeriodicity As enuPeriodicity, nCompression As Short, nNumBars As Integer) Implements IOTDataNotify.NotifyBars
    End Sub

    Public Sub NotifyChange(oRTData As IOTRTData, nMessage As enuDataChangedType, nPeriodicity As enuPeriodicity, nCompression As Short) Implements IOTDataNotify.NotifyChange
    End Sub

    ''' <summary>
    ''' Updates last, bid and ask on each order row whose symbol matches the ticking instrument,
    ''' either the instrument itself or a contract in its option chain, then rebuilds the combined
    ''' figures from every row's displayed prices. Rows for other symbols keep their shown prices
    ''' but still feed the combined sums.
    ''' </summary>
    Public Sub NotifyTick(oRTData As IOTRTData, bTrade As Boolean, bLastTick As Boolean) Implements IOTDataNotify.NotifyTick
        Dim sKey As String
        Dim dLast As Double
        Dim dAsk As Double
        Dim dBid As Double
        Dim dNet As Double
        Dim dLimitPrice As Double = 0.0#
        Dim dBuy As Double = 0.0#
        Dim dQuote As Double = 0.0#
        Dim fQuantity As Single
        Dim dMtm As Double
        Dim nRow As Integer
        Dim sSymbol As String
        Dim bFound As Boolean
        Dim bRowChanged As Boolean
        Dim bChanged As Boolean = False
        Dim oCultureInfo As CultureInfo
        Dim oDP As CNSDPBase
        Dim oLabelSymbol As Label
        Dim oOption As IOptionContract

        oCultureInfo = CultureInfo.CreateSpecificCulture("en-US")

        With tlpOrders
            .Refresh()
            .SuspendLayout()
            Try
                ' Exit Sub inside Try still runs Finally, so layout is resumed on these early
                ' exits.
                If .RowCount = 0 Then Exit Sub
                If .Controls.Count = 0 Then Exit Sub

                ' Identity key of the tick; a row is updated only when the data series taken from
                ' the tick has the same key.
                sKey = Key(oRTData)
                ' nRow here is the order index used as the name suffix, not the table row. The
                ' loop runs to RowCount - 2, one past the last order when a totals row is shown;
                ' suffixes with no label are skipped by the Nothing check.
                For nRow = 0 To .RowCount - 2
                    'Find if this row is for the symbol.
                    oLabelSymbol = .Controls(String.Format("lblOrderSymbol{0}", nRow))
                    If oLabelSymbol IsNot Nothing Then
                        sSymbol = oLabelSymbol.Text
                        dLast = 0.0#
                        dBid = 0.0#
                        dAsk = 0.0#
                        bFound = False
                        ' The series at the main periodicity and compression supplies the symbol,
                        ' option chain, symbol type and margin used below.
                        oDP = oRTData.Dp(goGlobals.MainPeriodicity, goGlobals.MainCompression)

                        If oDP IsNot Nothing Then
                            If sKey = Key(oDP) Then
                                ' A row whose symbol is the instrument itself takes the tick's
                                ' real-time fields.
                                If sSymbol = oDP.Symbol Then
                                    dLast = oRTData.GetRTFieldDouble(enuField.Last)
                                    dBid = oRTData.GetRTFieldDouble(enuField.Bid)
                                    dAsk = oRTData.GetRTFieldDouble(enuField.Ask)
                                    bFound = True
                                Else
                                    ' Otherwise the option chain is searched by contract symbol,
                                    ' first with False and then with True, stopping at the first
                                    ' match; its prices are rounded to cents.
                                    For Each oOption In oDP.OptionData.Chain(False)
                                        If sSymbol = oOption.Contract.Symbol Then
                                            dLast = Math.Round(oOption.Last, 2)
                                            dAsk = Math.Round(oOption.Ask, 2)
                                            dBid = Math.Round(oOption.Bid, 2)
                                            bFound = True
                                            Exit For
                                        End If
                                    Next
                                    If Not bFound Then
                                        For Each oOption In oDP.OptionData.Chain(True)
                                            If sSymbol = oOption.Contract.Symbol Then
                                                dLast = Math.Round(oOption.Last, 2)
                                                dAsk = Math.Round(oOption.Ask, 2)
                                                dBid = Math.Round(oOption.Bid, 2)
                                                bFound = True
                                                Exit For
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                        End If

                        If bFound Then
                            ' True when any of the three shown texts differs from the new
                            ' formatted price: Not (last and bid unchanged) OrElse ask changed.
                            bRowChanged = Not (CType(.Controls(String.Format("lblOrderLast{0}", nRow)), Label).Text.CompareTo(FormatPrice(dLast).ToString) = 0 AndAlso CType(.Controls(String.Format("lblOrderBid{0}", nRow)), Label).Text.CompareTo(FormatPrice(dBid).ToString) = 0) OrElse CType(.Controls(String.Format("lblOrderAsk{0}", nRow)), Label).Text.CompareTo(FormatPrice(dAsk).ToString) <> 0
                            bChanged = bChanged OrElse bRowChanged
                            'Update the row.
                            If bRowChanged Then
                                CType(.Controls(String.Format("lblOrderLast{0}", nRow)), Label).Text = FormatPrice(Math.Round(dLast, 2))
                                CType(.Controls(String.Format("lblOrderBid{0}", nRow)), Label).Text = FormatPrice(Math.Round(dBid, 2))
                                CType(.Controls(String.Format("lblOrderAsk{0}", nRow)), Label).Text = FormatPrice(Math.Round(dAsk, 2))
                            End If
                        End If
                        'Read back the displayed prices and quantity.
                        dLast = LabelPrice(CType(.Controls(String.Format("lblOrderLast{0}", nRow)), Label).Text)
                        dBid = LabelPrice(CType(.Controls(String.Format("lblOrderBid{0}", nRow)), Label).Text)
                        dAsk = LabelPrice(CType(.Controls(String.Format("lblOrderAsk{0}", nRow)), Label).Text)
                        ' The quantity cell holds contracts for options and units otherwise.
                        fQuantity = CInt(CType(.Controls(String.Format("lblOrderQuantity{0}", nRow)), Label).Text)
                        'Accumulate the combined bid, ask and last values.
                        dLimitPrice += fQuantity * IIf(fQuantity > 0.0!, dBid, dAsk)
                        dQuote += fQuantity * IIf(fQuantity > 0.0!, dAsk, dBid)
                        dBuy += fQuantity * dLast
                        'Calculate the market value: value of being short/long a position.
                        If oDP IsNot Nothing AndAlso (oDP.SymbolType = enuSymbolType.Futures OrElse oDP.SymbolType = enuSymbolType.Forex OrElse oDP.SymbolType = enuSymbolType.Continuous) Then
                            dMtm = modBrokerSDK.CalcMarginBasedInvestment(fQuantity, oDP.ProfitData.Margin)
                        Else
                            dMtm = modBrokerSDK.CalcStocksOpenPL(fQuantity, CSng(IIf(fQuantity > 0.0!, dAsk, dBid)))
                        End If
                        ' The net cell is rewritten only for rows matching this tick; dNet still
                        ' sums all rows.
                        If bFound Then
                            CType(.Controls(String.Format("lblOrderNet{0}", nRow)), Label).Text = oCultureInfo.NumberFormat.CurrencySymbol & FormatPrice(Math.Round(dMtm, 2))
                        End If
                        dNet += dMtm
                    End If
                Next
                'If new data was retrieved, then rewrite to the screen.
                If bChanged Then
                    'Set the label for the order type.
                    If mbMultiLegOrder Then
                        CType(.Controls("lblCombinedLast"), Label).Text = FormatPrice(Math.Round(dBuy, 2))
                        CType(.Controls("lblCombinedBid"), Label).Text = FormatPrice(Math.Round(dLimitPrice, 2))
                        CType(.Controls("lblCombinedAsk"), Label).Text = FormatPrice(Math.Round(dQuote, 2))
                        If Not mbMultiLegLimit Then CType(.Controls("lblTotalNet"), Label).Text = oCultureInfo.NumberFormat.CurrencySymbol & FormatPrice(Math.Round(dNet, 2))
                    Else
                        ' Outside multi-leg mode only the net total is refreshed, and only when a
                        ' totals row exists.
                        If Not .Controls("lblTotalNet") Is Nothing Then
                            'If there are two strategies and one sets to zero, the data does not refresh until the multileg button is selected.
                            'Adding this line just to refresh it anyway.
                            CType(.Controls("lblTotalNet"), Label).Text = oCultureInfo.NumberFormat.CurrencySymbol & FormatPrice(Math.Round(dNet, 2))
                        End If
                    End If
                End If
            Catch ex As Exception

            Finally
                .ResumeLayout()
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Joins symbol, country, exchange and symbol type with '-', so two sources match only when all
    ''' four agree.
    ''' </summary>
    Private Function Key(oRTData As IOTRTData) As String
        Return oRTData.Symbol & "-" & oRTData.Country & "-" & oRTData.Exchange & "-" & oRTData.SymbolType.ToString
    End Function

    ''' <summary>
    ''' Same key built from a data series, compared against the tick's key.
    ''' </summary>
    Private Function Key(oDP As CNSDPBase) As String
        Return oDP.Symbol & "-" & oDP.Country & "-" & oDP.Exchange & "-" & oDP.SymbolType.ToString
    End Function

    ''' <summary>
    ''' Reads a displayed price. The "-" placeholder stands for a zero price.
    ''' </summary>
    Private Function LabelPrice(sText As String) As Double
        ' Any other non-numeric text also reads as zero, so such a cell adds nothing to the
        ' combined sums.
        If IsNumeric(sText) Then Return CDbl(sText)
        Return 0.0#
    End Function

#End Region


End Class
