' Shows a trading summary in five read-only grids: pending trade-plan orders, open orders,
' executed orders, open positions and closed positions. Each list has a DataTable that defines its
' columns, a DataView over that table bound to a grid, and a PelviLix.CGrid wrapper. Initialize
' must run first: it builds the tables and views, restores grid layouts from the ini object, binds
' the views and loads the three lists passed in. UpdateTradePlan and UpdatePosition later clear
' and refill the pending-orders and open-positions tables. The grid event handlers read back
' through the same views to turn order codes into text and colour P/L cells, and Terminate writes
' the layouts back.
Option Explicit On

Imports CallaRo
Imports PelviLix
Imports PelviLix.modUtility
Imports PelviLix.modUtilityMain

Public Class ctlTradeSummary
    Inherits ctlBase

#Region "Member Variables"
    ''' <summary>
    ''' One table per grid. The Load routines clear and refill these tables rather than replacing
    ''' them, so the views and grid bindings made once in Initialize stay attached.
    ''' </summary>
    Private mdtPendingOrders As DataTable
    Private mdtOpenOrders As DataTable
    Private mdtExecutedOrders As DataTable
    Private mdtOpenPositions As DataTable
    Private mdtClosedPositions As DataTable

    ''' <summary>
    ''' Views over the tables above, each created once in its Init...Data routine. The grids bind to
    ''' these views, and the event handlers treat a grid row number as an index into the matching
    ''' view.
    ''' </summary>
    Private mdvPendingOrders As DataView
    Private mdvOpenOrders As DataView
    Private mdvExecutedOrders As DataView
    Private mdvOpenPositions As DataView
    Private mdvClosedPositions As DataView

    ''' <summary>
    ''' Wrappers built in the Init...Grid routines. WithEvents lets this control handle their
    ''' events, such as SelectionChanged on the pending-orders wrapper.
    ''' </summary>
    Private WithEvents moGridPendingOrders As PelviLix.CGrid
    Private WithEvents moGridOpenOrders As PelviLix.CGrid
    Private WithEvents moGridExecutedOrders As PelviLix.CGrid
    Private WithEvents moGridOpenPositions As PelviLix.CGrid
    Private WithEvents moGridClosedPositions As PelviLix.CGrid

    Private moOrderSupport As CallaRo.IOrderSupport
    ''' <summary>
    ''' Data provider stored by Initialize. It supplies the symbols for stock and spread rows and
    ''' the record range and prices used to work out pending-order prices.
    ''' </summary>
    Private moDP As CNSDPBase

    Private mnCurrentStep As Integer
    Private mnCurrentCondition As Integer

    ''' <summary>
    ''' Both are passed to CTradePlanUtils.GetConditionLevel when the level of each eligible
    ''' condition is worked out.
    ''' </summary>
    Private moIndicatorLib As CIndicatorLibBase
    Private maoPositions() As CPositionInfo

#End Region

#Region "Translation"

    Protected Overrides Sub TranslateForm()

    End Sub

#End Region

#Region "Grid format"

    ''' <summary>
    ''' Replaces the numeric OrderAction and OrderType codes with readable text. The grid raises
    ''' this for the columns whose NumberFormat is "FormatText Event", and e.Row indexes
    ''' mdvPendingOrders, so rows outside the view are left untouched.
    ''' </summary>
    Private Sub tdbPendingOrders_FormatText(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FormatTextEventArgs) Handles tdbSummaryPendingOrders.FormatText
        Dim sDataField As String
        Dim nActionCode As IOrder.enuOrderAction
        Dim nOrderType As IOrder.enuOrderType

        sDataField = e.Column.DataField

        If e.Row < 0 Or e.Row >= mdvPendingOrders.Count() Then
            Exit Sub
        End If

        ' Matching uses the bound data field name, ignoring case. The display captions, such as
        ' "Order Action", are different strings.
        If StrComp(sDataField, "OrderAction", vbTextCompare) = 0 Then

            ' The column holds a Short. Assigning it to the enum variable lets COrderUtils map it
            ' to its text.
            nActionCode = mdvPendingOrders.Item(e.Row).Item(sDataField)
            e.Value = COrderUtils.OrderActionToString(nActionCode)

        ElseIf StrComp(sDataField, "OrderType", vbTextCompare) = 0 Then

            nOrderType = mdvPendingOrders.Item(e.Row).Item(sDataField)
            e.Value = COrderUtils.OrderTypeToString(nOrderType)

        End If


    End Sub

    ''' <summary>
    ''' Same conversion as the pending-orders handler, but it reads from mdvOpenOrders.
    ''' </summary>
    Private Sub tdbOpenOrders_FormatText(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FormatTextEventArgs) Handles tdbSummaryOpenOrders.FormatText
        Dim sDataField As String
        Dim nActionCode As IOrder.enuOrderAction
        Dim nOrderType As IOrder.enuOrderType

        sDataField = e.Column.DataField

        If e.Row < 0 Or e.Row >= mdvOpenOrders.Count() Then
            Exit Sub
        End If

        If StrComp(sDataField, "OrderAction", vbTextCompare) = 0 Then

            nActionCode = mdvOpenOrders.Item(e.Row).Item(sDataField)
            e.Value = COrderUtils.OrderActionToString(nActionCode)

        ElseIf StrComp(sDataField, "OrderType", vbTextCompare) = 0 Then

            nOrderType = mdvOpenOrders.Item(e.Row).Item(sDataField)
            e.Value = COrderUtils.OrderTypeToString(nOrderType)

        End If


    End Sub

    ''' <summary>
    ''' Same conversion as the pending-orders handler, but it reads from mdvExecutedOrders.
    ''' </summary>
    Private Sub tdbExecutedOrders_FormatText(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FormatTextEventArgs) Handles tdbSummaryExecutedOrders.FormatText
        Dim sDataField As String
        Dim nActionCode As IOrder.enuOrderAction
        Dim nOrderType As IOrder.enuOrderType

        sDataField = e.Column.DataField

        If e.Row < 0 Or e.Row >= mdvExecutedOrders.Count() Then
            Exit Sub
        End If

        If StrComp(sDataField, "OrderAction", vbTextCompare) = 0 Then

            nActionCode = mdvExecutedOrders.Item(e.Row).Item(sDataField)
            e.Value = COrderUtils.OrderActionToString(nActionCode)

        ElseIf StrComp(sDataField, "OrderType", vbTextCompare) = 0 Then

            nOrderType = mdvExecutedOrders.Item(e.Row).Item(sDataField)
            e.Value = COrderUtils.OrderTypeToString(nOrderType)

        End If


    End Sub

    ''' <summary>
    ''' Colours the Current P/L cell green when positive, red when negative and black when zero.
    ''' InitOpenPositionsGrid turns on FetchStyle only for that column, and the field check below
    ''' limits the colouring to CurrentPL.
    ''' </summary>
    Private Sub tdbSummaryOpenPositions_FetchCellStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchCellStyleEventArgs) Handles tdbSummaryOpenPositions.FetchCellStyle

        Dim sDataField As String
        Dim dValue As Double

        sDataField = e.Column.DataColumn.DataField

        If e.Row < 0 Or e.Row >= mdvOpenPositions.Count() Then
            Exit Sub
        End If

        ' CompareTo is case-sensitive, unlike the StrComp matching in the FormatText handlers.
        If sDataField.CompareTo("CurrentPL") = 0 Then
            ' Rounding to two places comes before the sign test. For example, 0.004 rounds to 0
            ' and shows black, while -0.006 rounds to -0.01 and shows red.
            dValue = Math.Round(CDbl(mdvOpenPositions.Item(e.Row).Item(sDataField)), 2)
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
    ''' Same colouring as for open positions, applied to the Realized P/L column that
    ''' InitClosedPositionsGrid enables with FetchStyle.
    ''' </summary>
    Private Sub tdbSummaryClosedPositions_FetchCellStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchCellStyleEventArgs) Handles tdbSummaryClosedPositions.FetchCellStyle
        Dim sDataField As String
        Dim dValue As Double

        sDataField = e.Column.DataColumn.DataField

        If e.Row < 0 Or e.Row >= mdvClosedPositions.Count() Then
            Exit Sub
        End If

        If sDataField.CompareTo("RealizedPL") = 0 Then

            ' With 0.004 the value rounds to 0 and the cell is black; with 12.345 it rounds to
            ' 12.35 (or 12.34 under banker's rounding of the stored double) and is green either
            ' way.
            dValue = Math.Round(CDbl(mdvClosedPositions.Item(e.Row).Item(sDataField)), 2)
            If dValue > 0 Then
                e.CellStyle.ForeColor = Color.Green
            ElseIf dValue < 0 Then
                e.CellStyle.ForeColor = Color.Red
            Else
                e.CellStyle.ForeColor = Color.Black
            End If

        End If

    End Sub

#End Region

#Region "Grid events"
    ''' <summary>
    ''' Works out the trade-plan step of the first selected pending row. nRow is set to -1 when
    ''' nothing is selected, which makes the range check skip the view lookup.
    ''' </summary>
    Private Sub moGridPendingOrders_SelectionChanged() Handles moGridPendingOrders.SelectionChanged
        Dim nRow As Integer
        Dim nStep As Integer

        If tdbSummaryPendingOrders.SelectedRows.Count > 0 Then
            nRow = tdbSummaryPendingOrders.SelectedRows(0)
        Else
            nRow = -1
        End If

        If nRow >= 0 AndAlso nRow < mdvPendingOrders.Count() Then
            nStep = mdvPendingOrders.Item(nRow).Item("Step")
        End If

    End Sub

#End Region

#Region "Public Interface"

    ''' <summary>
    ''' The order of steps matters. Tables and views must exist before the grids bind to them, and
    ''' the grids are bound before the lists are loaded. Pending orders and open positions start
    ''' empty until UpdateTradePlan and UpdatePosition fill them. The three lists are walked with
    ''' For Each, so none of them may be Nothing.
    ''' </summary>
    Public Overloads Sub Initialize(ByVal oOrderSupport As IOrderSupport, _
                                    ByVal oIndicatorLib As CIndicatorLibBase, _
                                    ByVal oDP As CNSDPBase, _
                                    ByVal listOpenOrders As List(Of IOrder), _
                                    ByVal listExecutedOrders As List(Of IOrder), _
                                    ByVal listClosedPositions As List(Of IPosition), _
                                    ByVal oIni As PelviLix.CIni)

        Me.moOrderSupport = oOrderSupport
        Me.moIndicatorLib = oIndicatorLib
        Me.moDP = oDP

        ' build DataTable structures
        InitPendingOrdersData()
        InitOpenOrdersData()
        InitExecutedOrdersData()
        InitOpenPositionsData()
        InitClosedPositionsData()

        ' initialize grids
        InitPendingOrdersGrid(oIni)
        ' Each Init...Grid routine restores its layout from oIni with its own width array, then
        ' configures and binds its grid.
        InitOpenOrdersGrid(oIni)
        InitExecutedOrdersGrid(oIni)
        InitOpenPositionsGrid(oIni)
        InitClosedPositionsGrid(oIni)

        ' load Open Orders
        LoadOpenOrders(listOpenOrders)

        ' load Executed Orders
        LoadExecutedOrders(listExecutedOrders)

        ' load Closed Positions
        LoadClosedPositions(listClosedPositions)
    End Sub

    ''' <summary>
    ''' Writes the layout of each of the five grids to oIni. This pairs with the LoadGrid calls made
    ''' during Initialize.
    ''' </summary>
    Friend Overloads Sub Terminate(ByVal oIni As PelviLix.CIni)

        ' save Pending Orders grid
        PelviLix.CGrid.SaveGrid(oIni, tdbSummaryPendingOrders)

        ' save Open Orders grid
        PelviLix.CGrid.SaveGrid(oIni, tdbSummaryOpenOrders)

        ' save Executed Orders grid
        PelviLix.CGrid.SaveGrid(oIni, tdbSummaryExecutedOrders)

        ' save Open Positions grid
        PelviLix.CGrid.SaveGrid(oIni, tdbSummaryOpenPositions)

        ' save Closed Positions grid
        PelviLix.CGrid.SaveGrid(oIni, tdbSummaryClosedPositions)

    End Sub

    ''' <summary>
    ''' Rebuilds the pending-orders list from the plan's CurrentStep only.
    ''' </summary>
    Public Overloads Sub UpdateTradePlan(ByVal oTradePlan As ITradePlan, _
                               ByVal nSelectedStep As Integer, _
                               ByVal nSelectedCondition As Integer)


        LoadPendingTPOrders(oTradePlan)

    End Sub

    ''' <summary>
    ''' Refills the open-positions list. A Nothing manager leaves the grid empty, because the table
    ''' is cleared before that check.
    ''' </summary>
    Public Overloads Sub UpdatePosition(ByVal oPositionManager As IPositionManager)
        LoadOpenPositions(oPositionManager)
    End Sub


#End Region

#Region "Trade Plan Pending Orders List"

#Region "Data definition"

    ''' <summary>
    ''' Step, Condition and Order keep the indexes of the plan order, so a row can be traced back
    ''' into the trade plan. OrderAction and OrderType hold Short codes that the FormatText handler
    ''' shows as text.
    ''' </summary>
    Private Sub InitPendingOrdersData()
        mdtPendingOrders = New DataTable("PendingOrders")
        mdtPendingOrders.Columns.Add("Step", GetType(Integer))
        mdtPendingOrders.Columns.Add("Condition", GetType(Integer))
        mdtPendingOrders.Columns.Add("Order", GetType(Integer))
        mdtPendingOrders.Columns.Add("Symbol", GetType(String))
        mdtPendingOrders.Columns.Add("Quantity", GetType(Single))
        mdtPendingOrders.Columns.Add("OrderAction", GetType(Short))
        mdtPendingOrders.Columns.Add("OrderType", GetType(Short))
        mdtPendingOrders.Columns.Add("LimitPrice", GetType(Double))
        mdtPendingOrders.Columns.Add("StopPrice", GetType(Double))
        mdtPendingOrders.Columns.Add("LastExecution", GetType(Double))

        ' Created once here. Later loads only clear and add rows, which keeps this view and the
        ' grid binding.
        mdvPendingOrders = New DataView(mdtPendingOrders)

    End Sub

#End Region

#Region "Grid definition"

    ''' <summary>
    ''' InitGrid and LoadGrid run before the wrapper is built, and the view is bound last, after
    ''' every column setting is in place.
    ''' </summary>
    Private Sub InitPendingOrdersGrid(ByVal oIni As PelviLix.CIni)
        Dim anWidthCol() As Integer = New Integer() {115, 50, 73, 111, 100, 60} ' display widths


        PelviLix.CGrid.InitGrid(Me.tdbSummaryPendingOrders)

        PelviLix.CGrid.LoadGrid(oIni, Me.tdbSummaryPendingOrders, anWidthCol)

        ' The SelectionChanged handler on this wrapper reads only SelectedRows(0).
        moGridPendingOrders = New PelviLix.CGrid(Me.tdbSummaryPendingOrders, PelviLix.CGrid.enuMultiSelect.One, True)
        moGridPendingOrders.PageOneRow = True
        Me.tdbSummaryPendingOrders.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.NoMarquee
        Me.tdbSummaryPendingOrders.AllowColSelect = False
        ' "FormatText Event" makes the grid raise FormatText for these two columns. The lookup
        ' names must match the grid's column captions, not the DataTable field names.
        Me.tdbSummaryPendingOrders.Splits.Item(0).DisplayColumns("Order Action").DataColumn.NumberFormat = "FormatText Event"
        Me.tdbSummaryPendingOrders.Splits.Item(0).DisplayColumns("Order Type").DataColumn.NumberFormat = "FormatText Event"
        ' Sorting is turned off, so rows stay in the order the Load routine added them.
        Me.tdbSummaryPendingOrders.AllowSort() = False
        Me.tdbSummaryPendingOrders.SetDataBinding(mdvPendingOrders, "", True)

    End Sub

#End Region

#End Region

#Region "Open Orders List"
#Region "Data definition"

    ''' <summary>
    ''' Has the same price and code columns as the pending table but no plan indexes. It adds the
    ''' broker OrderNumber and the order's LastPrice.
    ''' </summary>
    Private Sub InitOpenOrdersData()

        mdtOpenOrders = New DataTable("OpenOrders")
        mdtOpenOrders.Columns.Add("OrderNumber", GetType(String))
        mdtOpenOrders.Columns.Add("Symbol", GetType(String))
        mdtOpenOrders.Columns.Add("Quantity", GetType(Single))
        mdtOpenOrders.Columns.Add("OrderAction", GetType(Short))
        mdtOpenOrders.Columns.Add("OrderType", GetType(Short))
        mdtOpenOrders.Columns.Add("LimitPrice", GetType(Double))
        mdtOpenOrders.Columns.Add("StopPrice", GetType(Double))
        mdtOpenOrders.Columns.Add("LastPrice", GetType(Double))

        mdvOpenOrders = New DataView(mdtOpenOrders)

    End Sub

#End Region
#Region "Grid definition"

    ''' <summary>
    ''' Same setup as the pending-orders grid, with its own width array and FormatText columns.
    ''' </summary>
    Private Sub InitOpenOrdersGrid(ByVal oIni As PelviLix.CIni)
        Dim anWidthCol() As Integer = New Integer() {115, 72, 71, 105, 80, 60} ' display widths

        PelviLix.CGrid.InitGrid(Me.tdbSummaryOpenOrders)

        PelviLix.CGrid.LoadGrid(oIni, Me.tdbSummaryOpenOrders, anWidthCol)

        moGridOpenOrders = New PelviLix.CGrid(Me.tdbSummaryOpenOrders, PelviLix.CGrid.enuMultiSelect.One, True)
        moGridOpenOrders.PageOneRow = True
        Me.tdbSummaryOpenOrders.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.NoMarquee
        Me.tdbSummaryOpenOrders.AllowColSelect = False
        Me.tdbSummaryOpenOrders.Splits.Item(0).DisplayColumns("Order Action").DataColumn.NumberFormat = "FormatText Event"
        Me.tdbSummaryOpenOrders.Splits.Item(0).DisplayColumns("Order Type").DataColumn.NumberFormat = "FormatText Event"
        Me.tdbSummaryOpenOrders.AllowSort() = False
        Me.tdbSummaryOpenOrders.SetDataBinding(mdvOpenOrders, "", True)

    End Sub
#End Region
#End Region

#Region "Executed Orders List"

#Region "Data definition"

    ''' <summary>
    ''' Same layout as the open-orders table, except that the last column holds the execution price.
    ''' </summary>
    Private Sub InitExecutedOrdersData()

        mdtExecutedOrders = New DataTable("ExecutedOrders")
        mdtExecutedOrders.Columns.Add("OrderNumber", GetType(String))
        mdtExecutedOrders.Columns.Add("Symbol", GetType(String))
        mdtExecutedOrders.Columns.Add("Quantity", GetType(Single))
        mdtExecutedOrders.Columns.Add("OrderAction", GetType(Short))
        mdtExecutedOrders.Columns.Add("OrderType", GetType(Short))
        mdtExecutedOrders.Columns.Add("LimitPrice", GetType(Double))
        mdtExecutedOrders.Columns.Add("StopPrice", GetType(Double))
        mdtExecutedOrders.Columns.Add("ExecutedPrice", GetType(Double))

        mdvExecutedOrders = New DataView(mdtExecutedOrders)

    End Sub

#End Region

#Region "Grid definition"

    ''' <summary>
    ''' Same setup as the pending-orders grid, with seven widths instead of six.
    ''' </summary>
    Private Sub InitExecutedOrdersGrid(ByVal oIni As PelviLix.CIni)
        Dim anWidthCol() As Integer = New Integer() {115, 50, 74, 105, 80, 80, 60} ' display widths

        PelviLix.CGrid.InitGrid(Me.tdbSummaryExecutedOrders)

        PelviLix.CGrid.LoadGrid(oIni, Me.tdbSummaryExecutedOrders, anWidthCol)


        moGridExecutedOrders = New PelviLix.CGrid(Me.tdbSummaryExecutedOrders, PelviLix.CGrid.enuMultiSelect.One, True)
        moGridExecutedOrders.PageOneRow = True
        Me.tdbSummaryExecutedOrders.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.NoMarquee
        Me.tdbSummaryExecutedOrders.AllowColSelect = False
        Me.tdbSummaryExecutedOrders.Splits.Item(0).DisplayColumns("Order Action").DataColumn.NumberFormat = "FormatText Event"
        Me.tdbSummaryExecutedOrders.Splits.Item(0).DisplayColumns("Order Type").DataColumn.NumberFormat = "FormatText Event"
        Me.tdbSummaryExecutedOrders.AllowSort() = False
        Me.tdbSummaryExecutedOrders.SetDataBinding(mdvExecutedOrders, "", True)

    End Sub

#End Region

#End Region
#Region "Open Positions List"

#Region "Data definition"

    ''' <summary>
    ''' SymbolType is stored as the enum type itself rather than as a Short, unlike the order code
    ''' columns.
    ''' </summary>
    Private Sub InitOpenPositionsData()

        mdtOpenPositions = New DataTable("OpenPositions")
        mdtOpenPositions.Columns.Add("Symbol", GetType(String))
        mdtOpenPositions.Columns.Add("SymbolType", GetType(enuSymbolType))
        mdtOpenPositions.Columns.Add("EntryDate", GetType(Date))
        mdtOpenPositions.Columns.Add("EntryPrice", GetType(Double))
        mdtOpenPositions.Columns.Add("Quantity", GetType(Single))
        mdtOpenPositions.Columns.Add("CurrentPL", GetType(Double))

        mdvOpenPositions = New DataView(mdtOpenPositions)

    End Sub

#End Region
#Region "Grid definition"

    ''' <summary>
    ''' Same base setup as the order grids, but there are no FormatText columns.
    ''' </summary>
    Private Sub InitOpenPositionsGrid(ByVal oIni As PelviLix.CIni)
        Dim anWidthCol() As Integer = New Integer() {115, 140, 92, 73, 60} ' display widths

        PelviLix.CGrid.InitGrid(Me.tdbSummaryOpenPositions)

        PelviLix.CGrid.LoadGrid(oIni, Me.tdbSummaryOpenPositions, anWidthCol)

        moGridOpenPositions = New PelviLix.CGrid(Me.tdbSummaryOpenPositions, PelviLix.CGrid.enuMultiSelect.One, True)
        moGridOpenPositions.PageOneRow = True
        Me.tdbSummaryOpenPositions.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.NoMarquee
        Me.tdbSummaryOpenPositions.AllowColSelect = False
        Me.tdbSummaryOpenPositions.AllowSort() = False
        ' FetchStyle makes the grid raise FetchCellStyle for this column, which drives the P/L
        ' colouring.
        Me.tdbSummaryOpenPositions.Splits(0).DisplayColumns("Current P/L").FetchStyle = True
        Me.tdbSummaryOpenPositions.SetDataBinding(mdvOpenPositions, "", True)

    End Sub

#End Region

#End Region
#Region "Closed Positions List"

#Region "Data definition"

    ''' <summary>
    ''' Only exit-side data and realized P/L are kept; there is no quantity column, since every
    ''' listed position is flat.
    ''' </summary>
    Private Sub InitClosedPositionsData()

        mdtClosedPositions = New DataTable("ClosedPositions")
        mdtClosedPositions.Columns.Add("Symbol", GetType(String))
        mdtClosedPositions.Columns.Add("ExitDate", GetType(Date))
        mdtClosedPositions.Columns.Add("EntryPrice", GetType(Double))
        mdtClosedPositions.Columns.Add("ExitPrice", GetType(Double))
        mdtClosedPositions.Columns.Add("RealizedPL", GetType(Double))

        mdvClosedPositions = New DataView(mdtClosedPositions)

    End Sub

#End Region

#Region "Grid definition"

    Private Sub InitClosedPositionsGrid(ByVal oIni As PelviLix.CIni)
        Dim anWidthCol() As Integer = New Integer() {115, 142, 90, 103, 60} ' display widths

        PelviLix.CGrid.InitGrid(Me.tdbSummaryClosedPositions)

        PelviLix.CGrid.LoadGrid(oIni, Me.tdbSummaryClosedPositions, anWidthCol)


        moGridClosedPositions = New PelviLix.CGrid(Me.tdbSummaryClosedPositions, PelviLix.CGrid.enuMultiSelect.One, True)
        moGridClosedPositions.PageOneRow = True
        Me.tdbSummaryClosedPositions.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.NoMarquee
        Me.tdbSummaryClosedPositions.AllowColSelect = False
        Me.tdbSummaryClosedPositions.AllowSort() = False
        ' FetchStyle enables the colouring handler for the Realized P/L column.
        Me.tdbSummaryClosedPositions.Splits(0).DisplayColumns("Realized P/L").FetchStyle = True
        Me.tdbSummaryClosedPositions.SetDataBinding(mdvClosedPositions, "", True)

    End Sub

#End Region

#End Region

#Region "Trade Plan Pending Orders List"

    ''' <summary>
    ''' Lists the unsubmitted orders of the plan's current step. The record range runs from the
    ''' step's start record to the last record of moDP. The recent order level and the trade side
    ''' are worked out once and shared by every condition.
    ''' </summary>
    Private Sub LoadPendingTPOrders(ByVal oTradePlan As ITradePlan)
        Dim nStep, nCondition, nOrder As Integer
        Dim oStep As ITradeStep
        Dim oCondition As ITradeCondition
        Dim oOrder As ITradePlanOrder
        Dim bUseStopPrice As Boolean

        Dim nEndRec, nStartRec As Integer
        Dim dRecentOrdersLevel As Double
        Dim bLongSide As Boolean
        Dim fVirtualLevel As Single


        If oTradePlan Is Nothing Then
            Exit Sub
        End If

        ' Both early exits happen before Clear, so the grid keeps its previous rows. For example,
        ' with three steps and CurrentStep = 3, nothing changes.
        If oTradePlan.CurrentStep < 0 OrElse oTradePlan.CurrentStep >= oTradePlan.Steps.Count() Then
            Exit Sub
        End If

        mdtPendingOrders.Clear()

        oStep = oTradePlan.Steps.Item(oTradePlan.CurrentStep)

        nStartRec = CTradePlanUtils.GetStepStartRec(oStep, moDP)
        nEndRec = CTradePlanUtils.GetLastRec(moDP)

        ' This level, taken at the last record, is later passed to AddPendingOrder as the
        ' reference price for offsets and as the LastExecution value.
        dRecentOrdersLevel = oTradePlan.GetRecentOrderLevel(oTradePlan.UnderlyerLegID(), moDP, nEndRec)

        ' With an underlyer leg (ID 0 or more), the side comes from the sign of that leg's
        ' expected quantity at this step, so a quantity of 0 counts as long. Without one, the
        ' plan's LongSide flag decides.
        If oTradePlan.UnderlyerLegID() >= 0 Then
            bLongSide = oTradePlan.GetExpectedLegQuantity(oTradePlan.UnderlyerLegID(), oTradePlan.CurrentStep) >= 0
        Else
            bLongSide = oTradePlan.LongSide
        End If

        For nCondition = 0 To oStep.Conditions.Count() - 1

            oCondition = oStep.Conditions.Item(nCondition)

            ' Only CanBegin and CanAdd conditions produce pending rows; every other condition type
            ' is skipped.
            If oCondition.ConditionType = ITradeCondition.enuConditionType.enuCanBegin OrElse oCondition.ConditionType = ITradeCondition.enuConditionType.enuCanAdd Then

                ' Computed once per condition, before its orders are walked.
                fVirtualLevel = CTradePlanUtils.GetConditionLevel(oCondition, maoPositions, moDP, moIndicatorLib, bLongSide, nStartRec, nEndRec, dRecentOrdersLevel)

                For nOrder = 0 To oCondition.Orders.Count() - 1
                    oOrder = oCondition.Orders.Item(nOrder)

                    If Not oOrder.OrderSubmitted() Then
                        ' True for a stop order whose stop offset is in price units, or a limit
                        ' order whose limit offset is in price units.
                        bUseStopPrice = (COrderUtils.IsStopOrder(oOrder.OrderType()) AndAlso oOrder.StopOffsetUnit() = IOrder.enuOffsetUnit.ePriceValue) OrElse _
                                        (COrderUtils.IsLimitOrder(oOrder.OrderType()) AndAlso oOrder.LimitOffsetUnit() = IOrder.enuOffsetUnit.ePriceValue)

                        ' CanAdd orders are always listed. CanBegin orders are listed only when
                        ' bUseStopPrice holds. For example, a CanBegin stop order with an
                        ' ePriceValue stop offset is listed, but the same order with another
                        ' offset unit is not.
                        If oCondition.ConditionType() = ITradeCondition.enuConditionType.enuCanAdd OrElse bUseStopPrice Then
                            AddPendingOrder(oOrder, oTradePlan.InitialQuantity, oTradePlan.CurrentStep, nCondition, nOrder, nEndRec, dRecentOrdersLevel, fVirtualLevel)
                        End If
                    End If

                Next
            End If
        Next

    End Sub


    ''' <summary>
    ''' Builds one pending row. The quantity is the plan's initial quantity scaled by the order's
    ''' percentage and truncated toward zero by Fix. Prices come from COrderUtils.GetPriceFromOffset
    ''' at nEndRec relative to dEntryPrice, and 0 fills whichever price the order type does not use.
    ''' </summary>
    Private Sub AddPendingOrder(ByVal oTPOrder As ITradePlanOrder, _
                                ByVal fInitialQuantity As Single, _
                                ByVal nStep As Integer, _
                                ByVal nCondition As Integer, _
                                ByVal nOrder As Integer, _
                                ByVal nEndRec As Integer, _
                                ByVal dEntryPrice As Double, _
                                ByVal fVirtualLevel As Single)
        Dim row As DataRow
        Dim oOption As IOption

        row = mdtPendingOrders.NewRow()

        row.Item("Step") = nStep
        row.Item("Condition") = nCondition
        row.Item("Order") = nOrder

        With oTPOrder
            If .OrderClass = IOrder.enuOrderClass.eStockOrder Then
                ' When goGlobals.Mode is eSimulate, the fixed text "SYM" is shown instead of the
                ' provider's symbol; the spread legs do the same with their own text.
                row.Item("Symbol") = TIIf(goGlobals.Mode <> enuMode.eSimulate, moDP.Symbol, "SYM")
                ' Example: an initial quantity of 250 at 33 percent gives 82.5, which Fix
                ' truncates to 82.
                row.Item("Quantity") = Fix(fInitialQuantity * (.QuantityPercent / 100))
            ElseIf .OrderClass = IOrder.enuOrderClass.eSpreadLegA Then
                row.Item("Symbol") = TIIf(goGlobals.Mode <> enuMode.eSimulate, moDP.PairDP1.Symbol, "SPREAD LEG A")
                row.Item("Quantity") = Fix(fInitialQuantity * (.QuantityPercent / 100))
            ElseIf .OrderClass = IOrder.enuOrderClass.eSpreadLegB Then
                row.Item("Symbol") = TIIf(goGlobals.Mode <> enuMode.eSimulate, moDP.PairDP2.Symbol, "SPREAD LEG B")
                row.Item("Quantity") = Fix(fInitialQuantity * (.QuantityPercent / 100))
            Else     ' option order 
                ' Option orders resolve their contract from moDP at the last record. The quantity
                ' is then expressed in contracts by dividing by the contract unit.
                oOption = .GetOptionContract(moDP, nEndRec)
                If oOption IsNot Nothing Then
                    row.Item("Symbol") = modOptionsUtils.OptionContractDescriptionShort(oOption.Symbol, False, False)
                    ' Example: 1000 at 25 percent is 250, and with a unit of 100 that is 2.5,
                    ' which Fix truncates to 2.
                    row.Item("Quantity") = Fix(fInitialQuantity * (.QuantityPercent / 100) / oOption.Unit)
                Else
                    ' The contract could not be resolved, so the row is still added, with a zero
                    ' quantity.
                    row.Item("Symbol") = "UKN OPT"
                    row.Item("Quantity") = 0
                End If

            End If
            row.Item("OrderAction") = .OrderAction
            row.Item("OrderType") = .OrderType
            If COrderUtils.IsLimitOrder(.OrderType) Then
                ' Only limit-type orders get a computed limit price, and only stop-type orders get
                ' a computed stop price below.
                row.Item("LimitPrice") = COrderUtils.GetPriceFromOffset(moDP, nEndRec, .ATRPeriods(), .LimitOffset, .LimitOffsetDirection, .LimitOffsetUnit, dEntryPrice, True)
            Else
                row.Item("LimitPrice") = 0.0
            End If
            If COrderUtils.IsStopOrder(.OrderType) Then
                row.Item("StopPrice") = COrderUtils.GetPriceFromOffset(moDP, nEndRec, .ATRPeriods(), .StopOffset, .StopOffsetDirection, .StopOffsetUnit, dEntryPrice, True)
            Else
                row.Item("StopPrice") = 0.0
            End If
        End With
        ' The recent order level shared by the whole step is recorded here, and the same value
        ' appears on every row.
        row.Item("LastExecution") = dEntryPrice

        mdtPendingOrders.Rows.Add(row)
    End Sub


#End Region

#Region "Open Orders List"

    ''' <summary>
    ''' Replaces all open-order rows with one row per order, in list order. Option orders show a
    ''' short contract description, or "UKN OPT" when the contract is missing. Other symbols show
    ''' "SYM" in simulate mode.
    ''' </summary>
    Private Sub LoadOpenOrders(ByVal listOpenOrders As List(Of IOrder))
        Dim oOrder As IOrder
        Dim oRow As DataRow

        mdtOpenOrders.Clear()
        For Each oOrder In listOpenOrders
            oRow = mdtOpenOrders.NewRow()

            With oOrder
                oRow.Item("OrderNumber") = .OrderNumber

                If .SymbolType <> enuSymbolType.eOption Then
                    oRow.Item("Symbol") = TIIf(goGlobals.Mode <> enuMode.eSimulate, .Symbol, "SYM")
                Else
                    If .OptionContract IsNot Nothing Then
                        oRow.Item("Symbol") = modOptionsUtils.OptionContractDescriptionShort(.OptionContract.Symbol, False, False)
                    Else
                        oRow.Item("Symbol") = "UKN OPT"
                    End If
                End If
                oRow.Item("Quantity") = .Quantity
                oRow.Item("OrderAction") = .OrderAction
                oRow.Item("OrderType") = .OrderType
                oRow.Item("LimitPrice") = .LimitPrice
                oRow.Item("StopPrice") = .StopPrice
                oRow.Item("LastPrice") = .LastPrice
            End With
            mdtOpenOrders.Rows.Add(oRow)

        Next

    End Sub

#End Region

#Region "Executed Orders List"

    ''' <summary>
    ''' Works the same way as LoadOpenOrders, but the order's ExecutionPrice goes into the
    ''' ExecutedPrice column instead of a last price.
    ''' </summary>
    Private Sub LoadExecutedOrders(ByVal listExecutedOrders As List(Of IOrder))
        Dim oOrder As IOrder
        Dim oRow As DataRow

        mdtExecutedOrders.Clear()
        For Each oOrder In listExecutedOrders
            oRow = mdtExecutedOrders.NewRow()

            With oOrder
                oRow.Item("OrderNumber") = .OrderNumber
                If .SymbolType <> enuSymbolType.eOption Then
                    oRow.Item("Symbol") = TIIf(goGlobals.Mode <> enuMode.eSimulate, .Symbol, "SYM")
                Else
                    If .OptionContract IsNot Nothing Then
                        oRow.Item("Symbol") = modOptionsUtils.OptionContractDescriptionShort(.OptionContract.Symbol, False, False)
                    Else
                        oRow.Item("Symbol") = "UKN OPT"
                    End If
                End If
                oRow.Item("Quantity") = .Quantity
                oRow.Item("OrderAction") = .OrderAction
                oRow.Item("OrderType") = .OrderType
                oRow.Item("LimitPrice") = .LimitPrice
                oRow.Item("StopPrice") = .StopPrice
                oRow.Item("ExecutedPrice") = .ExecutionPrice
            End With
            mdtExecutedOrders.Rows.Add(oRow)

        Next

    End Sub

#End Region

#Region "Open Positions List"

    ''' <summary>
    ''' Clears first, so a Nothing manager or a manager with only flat positions leaves the grid
    ''' empty.
    ''' </summary>
    Private Sub LoadOpenPositions(ByVal oPositionManager As IPositionManager)
        Dim oPosition As IPosition
        Dim oRow As DataRow

        mdtOpenPositions.Clear()

        If oPositionManager IsNot Nothing Then
            For Each oPosition In oPositionManager.Positions

                ' Any non-zero aggregate quantity is listed, so short positions with negative
                ' quantities appear as well.
                If oPosition.AggregateQuantity <> 0 Then
                    oRow = mdtOpenPositions.NewRow()

                    With oPosition

                        If .SymbolType <> enuSymbolType.eOption Then
                            oRow.Item("Symbol") = TIIf(goGlobals.Mode <> enuMode.eSimulate, .Symbol, "SYM")
                        Else
                            If .OptionContract IsNot Nothing Then
                                oRow.Item("Symbol") = modOptionsUtils.OptionContractDescriptionShort(.OptionContract.Symbol, False, False)
                            Else
                                oRow.Item("Symbol") = "UKN OPT"
                            End If
                        End If

                        oRow.Item("SymbolType") = .SymbolType
                        oRow.Item("EntryDate") = .EntryDate
                        oRow.Item("EntryPrice") = .EntryPrice
                        oRow.Item("Quantity") = .AggregateQuantity
                        ' P/L is rounded with a 0.01 step before it is stored. The FetchCellStyle
                        ' handler then picks the colour from the stored value.
                        oRow.Item("CurrentPL") = COrderUtils.RoundPrice(.CurrentPL, 0.01)
                    End With
                    mdtOpenPositions.Rows.Add(oRow)
                End If
            Next
        End If

    End Sub

#End Region

#Region "Closed Positions List"

    ''' <summary>
    ''' Lists the closed positions from the given list. Each one must be flat, must have at least
    ''' one transaction and must have a positive exit price.
    ''' </summary>
    Private Sub LoadClosedPositions(ByVal listClosedPositions As List(Of IPosition))
        Dim oPosition As IPosition
        Dim oRow As DataRow

        mdtClosedPositions.Clear()

        For Each oPosition In listClosedPositions
            ' A flat position with no transactions, or one whose exit price is 0, is left out. For
            ' example, a position with quantity 0, two transactions and exit price 0 is skipped.
            If oPosition.AggregateQuantity = 0 AndAlso oPosition.NumTransactions > 0 AndAlso oPosition.ExitPrice > 0 Then
                oRow = mdtClosedPositions.NewRow()

                With oPosition
                    If .SymbolType <> enuSymbolType.eOption Then
                        oRow.Item("Symbol") = TIIf(goGlobals.Mode <> enuMode.eSimulate, .Symbol, "SYM")
                    Else
                        If .OptionContract IsNot Nothing Then
                            oRow.Item("Symbol") = modOptionsUtils.OptionContractDescriptionShort(.OptionContract.Symbol, False, False)
                        Else
                            oRow.Item("Symbol") = "UKN OPT"
                        End If
                    End If
                    oRow.Item("ExitDate") = .ExitDate
                    oRow.Item("EntryPrice") = .EntryPrice
                    oRow.Item("ExitPrice") = .ExitPrice
                    ' Realized P/L is rounded with the same 0.01 step used for open positions.
                    oRow.Item("RealizedPL") = COrderUtils.RoundPrice(.RealizedPL, 0.01)
                End With
                mdtClosedPositions.Rows.Add(oRow)
            End If
        Next

    End Sub

#End Region

End Class
