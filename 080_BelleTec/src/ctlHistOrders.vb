#Region "Imports"
Imports CallaRo

Imports PelviLix
Imports PelviLix.modUtilityMain
#End Region

''' <summary>
''' Panel listing the order history of one account at a time: the orders that were filled,
''' cancelled or rejected. Written for this project from frmBrokerManager's calls and Handles
''' clauses (no folder holds it), as its sibling ctlOpenOrders is built. Deleting and charting are
''' raised as events; this control only displays orders.
''' </summary>
Partial Friend Class ctlHistOrders
    Inherits CallaRo.ctlBase

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Const INI_SECTION_SETTINGS As String = "HistOrders Control Settings"
    Private Const INI_ITEM_HIST_ORDERS_SORT As String = "Hist Orders Sort"

    Friend Event OnDeleteOrder(ByVal sOrderNumber As String)
    Friend Event OnChartSymbol(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As CallaRo.enuSymbolType)

    Private WithEvents moGridHistOrders As PelviLix.CGrid

    Private mdtHistOrders As DataTable
    Private mdvHistOrders As DataView

    Private msAccountName As String
    Private mbVirtualBroker As Boolean

    Protected Overrides Sub TranslateForm()
        cmdDeleteOrder.Text = TL("&Delete Order")
        mnuOrdersDelete.Text = TL("Delete Order")
        ttMain.SetToolTip(Me.tdbHistOrders, TL("Order History"))
    End Sub

    Private Sub cmdDeleteOrder_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuOrdersDelete.Click, cmdDeleteOrder.Click
        If tdbHistOrders.SelectedRows.Count > 0 Then
            Dim nRow As Integer = tdbHistOrders.SelectedRows(0)
            If mdvHistOrders.Count > nRow Then
                RaiseEvent OnDeleteOrder(CStr(mdvHistOrders(nRow)("Order Number")))
            End If
        Else
            MsgBox(TL("Select an order to delete."), MsgBoxStyle.Information, TL("Delete Order"))
        End If
    End Sub

    Private Sub moGridHistOrders_SelectionChanged() Handles moGridHistOrders.SelectionChanged
        cmdDeleteOrder.Enabled = (tdbHistOrders.SelectedRows.Count <> 0) And Not mbVirtualBroker
    End Sub

    Private Sub tdbHistOrders_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tdbHistOrders.MouseUp
        If mbVirtualBroker Then Return
        If e.Button = MouseButtons.Right AndAlso tdbHistOrders.SelectedRows.Count > 0 Then
            mnuOrders.Show(tdbHistOrders, New Point(e.X, e.Y))
        End If
    End Sub

    Private Sub tdbHistOrders_HeadClick(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles tdbHistOrders.HeadClick
        moGridHistOrders.SelectRow(-1)
    End Sub

    Private Sub tdbHistOrders_FormatText(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FormatTextEventArgs) Handles tdbHistOrders.FormatText
        Dim sDataField As String = e.Column.DataField

        If e.Row < 0 Or e.Row >= mdvHistOrders.Count Then Exit Sub

        If StrComp(sDataField, "Order Event", CompareMethod.Text) = 0 Then
            e.Value = COrderUtils.OrderEventToString(CType(CInt(mdvHistOrders(e.Row)(sDataField)), CallaRo.IOrder.enuOrderEvent))
        ElseIf StrComp(sDataField, "Order Action", CompareMethod.Text) = 0 Then
            If CBool(mdvHistOrders(e.Row)("MultiLeg")) Then
                e.Value = "Multi-Leg"
            Else
                e.Value = COrderUtils.OrderActionToString(CType(CInt(mdvHistOrders(e.Row)(sDataField)), CallaRo.IOrder.enuOrderAction))
            End If
        ElseIf StrComp(sDataField, "Order Type", CompareMethod.Text) = 0 Then
            e.Value = COrderUtils.OrderTypeToString(CType(CInt(mdvHistOrders(e.Row)(sDataField)), CallaRo.IOrder.enuOrderType))
        End If
    End Sub

    Private Sub tdbHistOrders_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tdbHistOrders.DoubleClick
        If tdbHistOrders.SelectedRows.Count <= 0 Then Exit Sub

        Dim nRow As Integer = tdbHistOrders.SelectedRows(0)
        If nRow < 0 Or nRow >= mdvHistOrders.Count Then Exit Sub

        With mdvHistOrders(nRow)
            RaiseEvent OnChartSymbol(CStr(.Item("Account Name")), CStr(.Item("Symbol")), CStr(.Item("Country")), CStr(.Item("Exchange")), CType(.Item("SymbolType"), CallaRo.enuSymbolType))
        End With
    End Sub

    ''' <summary>
    ''' Must run before any other member: it creates the table and view and binds the grid.
    ''' </summary>
    Friend Sub Initialize(ByVal oINI As PelviLix.CIni, ByVal bVirtualBroker As Boolean)
        Dim anWidths() As Integer = {130, 130, 130, 65, 65, 65, 65, 120, 65, 65, 80, 95, 95, 120, 70, 0}

        mbVirtualBroker = bVirtualBroker

        mdtHistOrders = New DataTable("HistOrders")
        mdtHistOrders.Columns.Add("Account Name", GetType(String))
        mdtHistOrders.Columns.Add("Order Number", GetType(String))
        mdtHistOrders.Columns.Add("Order Token", GetType(String))
        mdtHistOrders.Columns.Add("Symbol", GetType(String))
        mdtHistOrders.Columns.Add("Country", GetType(String))
        mdtHistOrders.Columns.Add("Exchange", GetType(String))
        mdtHistOrders.Columns.Add("SymbolType", GetType(Short))
        mdtHistOrders.Columns.Add("Date", GetType(Date))
        mdtHistOrders.Columns.Add("Quantity", GetType(Single))
        mdtHistOrders.Columns.Add("Quantity Filled", GetType(Single))
        mdtHistOrders.Columns.Add("Order Action", GetType(Short))
        mdtHistOrders.Columns.Add("Order Type", GetType(Short))
        mdtHistOrders.Columns.Add("Order Event", GetType(Short))
        mdtHistOrders.Columns.Add("Execution Date", GetType(Date))
        mdtHistOrders.Columns.Add("Execution Price", GetType(Double))
        mdtHistOrders.Columns.Add("MultiLeg", GetType(Boolean))
        mdtHistOrders.PrimaryKey = New DataColumn() {mdtHistOrders.Columns("Order Token")}

        mdvHistOrders = New DataView(mdtHistOrders)
        mdvHistOrders.Sort = oINI.LoadData(INI_SECTION_SETTINGS, INI_ITEM_HIST_ORDERS_SORT, "[Date], [Order Number] Asc")

        PelviLix.CGrid.InitGrid(tdbHistOrders)
        PelviLix.CGrid.LoadGrid(oINI, tdbHistOrders, anWidths)
        moGridHistOrders = New PelviLix.CGrid(tdbHistOrders, PelviLix.CGrid.enuMultiSelect.SingleRowOnly, True)
        moGridHistOrders.PageOneRow = True

        tdbHistOrders.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.NoMarquee
        tdbHistOrders.AllowSort = False
        tdbHistOrders.SetDataBinding(mdvHistOrders, "", True)

        For Each sColumn As String In {"Account Name", "Order Number", "Order Token", "Country", "Exchange", "SymbolType", "MultiLeg"}
            tdbHistOrders.Splits(0).DisplayColumns(sColumn).Visible = False
        Next
        For Each sColumn As String In {"Order Action", "Order Type", "Order Event"}
            tdbHistOrders.Splits(0).DisplayColumns(sColumn).DataColumn.NumberFormat = "FormatText Event"
        Next

        ' Virtual brokers keep their own history: it is shown, not deleted, from here.
        cmdDeleteOrder.Visible = Not mbVirtualBroker
        cmdDeleteOrder.Enabled = False
        If mbVirtualBroker Then tdbHistOrders.Width = Width - 4
    End Sub

    ''' <summary>
    ''' Saves the grid layout and sort before the table is disposed.
    ''' </summary>
    Friend Sub Terminate(ByVal oINI As PelviLix.CIni)
        PelviLix.CGrid.SaveGrid(oINI, tdbHistOrders)
        oINI.SaveData(INI_SECTION_SETTINGS, INI_ITEM_HIST_ORDERS_SORT, mdvHistOrders.Sort)

        mdtHistOrders.Dispose()
        mdvHistOrders.Dispose()
        mdtHistOrders = Nothing
        mdvHistOrders = Nothing
        moGridHistOrders = Nothing
    End Sub

    Friend Sub AddHistOrders(ByVal colHistOrders As CallaRo.IOrderCollection)
        For Each oOrder As CallaRo.IOrder In colHistOrders.Orders
            AddHistOrder(oOrder)
        Next
    End Sub

    ''' <summary>
    ''' Adds the order, or replaces the row of the order with its token.
    ''' </summary>
    Friend Sub AddHistOrder(ByVal oOrder As CallaRo.IOrder)
        RemoveOrder(oOrder)

        Dim drOrder As DataRow = mdtHistOrders.NewRow
        drOrder("Account Name") = oOrder.AccountName
        drOrder("Order Number") = oOrder.OrderNumber
        drOrder("Order Token") = oOrder.Token
        drOrder("Symbol") = oOrder.Symbol
        drOrder("Country") = oOrder.Country
        drOrder("Exchange") = oOrder.Exchange
        drOrder("SymbolType") = oOrder.SymbolType
        drOrder("Date") = oOrder.OrderDate
        drOrder("Quantity") = oOrder.Quantity
        drOrder("Quantity Filled") = oOrder.QuantityFilled
        drOrder("Order Action") = oOrder.OrderAction
        drOrder("Order Type") = oOrder.OrderType
        drOrder("Order Event") = oOrder.OrderEvent
        drOrder("Execution Date") = oOrder.ExecutionDate
        drOrder("Execution Price") = oOrder.ExecutionPrice
        drOrder("MultiLeg") = oOrder.MultiLeg
        mdtHistOrders.Rows.Add(drOrder)
    End Sub

    Friend Sub RemoveOrder(ByVal oOrder As CallaRo.IOrder)
        Dim dvOrder As New DataView(mdtHistOrders)

        dvOrder.RowFilter = "[Order Token] = '" & SQLFixup(oOrder.Token) & "'"
        While dvOrder.Count > 0
            dvOrder.Delete(0)
        End While
        mdtHistOrders.AcceptChanges()
    End Sub

    Friend Sub RemoveByAccount(ByVal sAccountName As String)
        Dim dvOrders As New DataView(mdtHistOrders)

        dvOrders.RowFilter = "[Account Name] = '" & SQLFixup(sAccountName) & "'"
        While dvOrders.Count > 0
            dvOrders.Delete(0)
        End While
        mdtHistOrders.AcceptChanges()
    End Sub

    Friend Sub ChangeAccount(ByVal oAccount As CallaRo.IAccount)
        msAccountName = oAccount.AccountName
        mdvHistOrders.RowFilter = "[Account Name] = '" & SQLFixup(msAccountName) & "'"
        moGridHistOrders.SelectRow(-1)
    End Sub

End Class
