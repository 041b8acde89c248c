' Shows a list of proposed trades in a C1 TrueDBGrid, lets the user tick which ones to send, sizes
' their quantities from the account's value, and raises events to submit the ticked trades or
' chart a symbol. Initialize must run first: it builds the DataTable, the DataView over it and the
' grid bound to that view. AddOrders fills the table and keeps the caller's trade list.
' UpdateLastPrices, UpdateQuantities, UseAllBP and ModifyPercentAllocation then rewrite the Qty
' and Net columns, and UpdateBPValue totals Net for the ticked rows. The basket-trader and
' close-trades flags decide which columns show, how direction is labelled and whether quantities
' are recomputed; Terminate saves the grid layout and releases the table and view.
Option Strict On
Option Explicit On
Imports CallaRo
Imports PelviLix

Partial Friend Class ctlThrottleOrders
    Friend Event OnSubmitOrders(ByVal colTrades As Collections.Generic.SortedList(Of String, TypeThrottleTrade), ByVal bCloseTrades As Boolean)
    Friend Event OnChartSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Private WithEvents moGridOrders As CGrid
    Private WithEvents moHScrollBar As HScrollBar
    Private WithEvents moVScrollBar As VScrollBar
    ''' <summary>
    ''' One row per displayed trade, keyed on Symbol, Country, Exchange and SymbolType. Most methods
    ''' loop over its Rows in table order.
    ''' </summary>
    Friend mdtOrders As DataTable
    ''' <summary>
    ''' The grid is bound to this view, so grid events give row numbers that must be read through
    ''' the view, not the table.
    ''' </summary>
    Private mdvOrders As DataView
    ''' <summary>
    ''' The list last passed to AddOrders. Submitting looks trades up here by key, and SetDirection
    ''' edits its entries in place.
    ''' </summary>
    Private mcolThrottleTrades As Collections.Generic.SortedList(Of String, TypeThrottleTrade)
    Private mnVScrollValue As Int32
    Private mnHScrollValue As Int32
    Private moDataManager As IDataManager
    Private msBroker As String
    Private msAccount As String
    ''' <summary>
    ''' Basket mode shows Name instead of Group, adds only rows whose trade is flagged, and zeroes
    ''' the quantity of unticked rows when sizing.
    ''' </summary>
    Private mbBasketTrader As Boolean
    ''' <summary>
    ''' Close mode keeps the shown quantities, takes prices and choke levels from the trade plan
    ''' manager, and swaps the Buy/Sell label.
    ''' </summary>
    Private mbCloseTrades As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub TranslateForm()
        cmdSubmitOrders.Text = TL("&Submit Orders")
    End Sub

    ''' <summary>
    ''' Builds a new list holding only the ticked rows that are found in mcolThrottleTrades, each
    ''' with its quantity taken from the grid, and raises OnSubmitOrders with it and the close flag.
    ''' </summary>
    Friend Sub cmdPlaceOrder_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSubmitOrders.Click
        Dim i As Int32
        Dim sKey As String
        Dim sSymbol As String
        Dim sCountry As String
        Dim sExchange As String
        Dim nSymbolType As enuSymbolType
        Dim colThrottleTrades As New Collections.Generic.SortedList(Of String, TypeThrottleTrade)
        Dim oThrottleTrade As TypeThrottleTrade

        For i = 0 To mdtOrders.Rows.Count - 1
            If CBool(mdtOrders.Rows(i).Item("Trade")) Then
                ' The grid shows the display form of the symbol, so it is turned back into the
                ' native form before the key is built, matching the keys in mcolThrottleTrades.
                sSymbol = goGlobals.NativeSymbol(CStr(mdtOrders.Rows(i).Item("Symbol")))
                sCountry = CStr(mdtOrders.Rows(i).Item("Country"))
                sExchange = CStr(mdtOrders.Rows(i).Item("Exchange"))
                nSymbolType = CType(mdtOrders.Rows(i).Item("SymbolType"), enuSymbolType)

                sKey = CTradePlanUtils.CreateKey(msBroker, msAccount, sSymbol, sCountry, sExchange, nSymbolType)
                ' A ticked row whose key is not in the stored list is left out of the submission
                ' without any message.
                If mcolThrottleTrades.ContainsKey(sKey) Then
                    oThrottleTrade = mcolThrottleTrades(sKey)
                    ' The grid quantity overwrites the trade's own quantity. AddOrders stored its
                    ' absolute value, so any sign of the original is not carried back here.
                    oThrottleTrade.nQuantity = CInt(mdtOrders.Rows(i).Item("Qty"))
                    colThrottleTrades.Add(sKey, oThrottleTrade)
                End If

            End If
        Next i

        RaiseEvent OnSubmitOrders(colThrottleTrades, mbCloseTrades)

    End Sub

    ''' <summary>
    ''' Fires on a grid selection change when a column after the first is current. Shift held charts
    ''' the row's group; otherwise the row's symbol is raised through OnChartSymbol.
    ''' </summary>
    Private Sub moGridOrders_SelectionChanged()
        Dim i As Int32
        Dim sSymbol As String
        Dim sCountry As String
        Dim sExchange As String
        Dim nSymbolType As enuSymbolType

        If tdbOrders.Col > 0 Then
            If tdbOrders.SelectedRows.Count > 0 Then
                i = tdbOrders.SelectedRows(0)
                If (i > -1) And (i < mdvOrders.Count) Then
                    If (Control.ModifierKeys And Keys.Shift) = Keys.Shift Then
                        goWorld.ChartGroup(CStr(mdvOrders(i).Item("Group")))
                        Return
                    End If

                    sSymbol = goGlobals.NativeSymbol(CStr(mdvOrders(i).Item("Symbol")))
                    sCountry = CStr(mdvOrders(i).Item("Country"))
                    sExchange = CStr(mdvOrders(i).Item("Exchange"))
                    nSymbolType = CType(mdvOrders(i).Item("SymbolType"), enuSymbolType)
                    RaiseEvent OnChartSymbol(sSymbol, sCountry, sExchange, nSymbolType)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Trade is the only unlocked column, so an edit there changes which Net values count toward
    ''' the required total.
    ''' </summary>
    Private Sub tdbOrders_AfterColUpdate(sender As Object, e As EventArgs) Handles tdbOrders.AfterColUpdate
        UpdateBPValue()
    End Sub

    ''' <summary>
    ''' Space toggles the Trade flag of the first selected row through the view. Unlike a cell edit,
    ''' this path does not recompute the total.
    ''' </summary>
    Private Sub tdbOrders_KeyPress(sender As Object, e As KeyPressEventArgs) Handles tdbOrders.KeyPress

        Dim i As Int32
        Dim bTrade As Boolean

        If e.KeyChar = Chr(Keys.Space) Then
            If tdbOrders.SelectedRows.Count > 0 Then
                i = tdbOrders.SelectedRows(0)
                If (i > -1) And (i < mdvOrders.Count) Then
                    bTrade = Not CBool(mdvOrders(i).Item("Trade"))
                    mdvOrders(i).Item("Trade") = bTrade
                    Me.Refresh()
                End If
            End If
        End If

    End Sub

    Private Sub tdbOrders_HeadClick(sender As Object, e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles tdbOrders.HeadClick
        moGridOrders.SelectRow(-1)
    End Sub

    ''' <summary>
    ''' Last and Net use the "FormatText Event" number format set in InitializeGrid, so the grid
    ''' asks here for their text. Net shows as currency, and Last is rounded with a step of 0.00001
    ''' for Forex and Tbill and 0.01 for everything else.
    ''' </summary>
    Private Sub tdbOpenOrders_FormatText(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FormatTextEventArgs) Handles tdbOrders.FormatText

        Dim sKey As String = e.Column.DataField
        Dim nSymbolType As enuSymbolType
        Dim dValue As Double

        ' The grid can ask for rows outside the view, such as the empty add row, so those are
        ' skipped.
        If (e.Row < 0) Or (e.Row >= mdvOrders.Count) Then
            Exit Sub
        End If

        If StrComp(sKey, "Net", CompareMethod.Text) = 0 Then
            dValue = CDbl(mdvOrders(e.Row).Item(sKey))
            e.Value = Format(dValue, "currency")
        ElseIf StrComp(sKey, "Last", CompareMethod.Text) = 0 Then
            nSymbolType = CType(mdvOrders(e.Row).Item("SymbolType"), enuSymbolType)
            dValue = CDbl(mdvOrders(e.Row).Item(sKey))
            If nSymbolType = enuSymbolType.Forex Or nSymbolType = enuSymbolType.Tbill Then
                e.Value = (COrderUtils.RoundPrice(dValue, 0.00001)).ToString
            Else
                e.Value = (COrderUtils.RoundPrice(dValue, 0.01)).ToString
            End If
        End If

    End Sub

    ''' <summary>
    ''' Only the D column has FetchStyle turned on in InitializeGrid. It shows green when the value
    ''' is Buy, compared without case, and red for anything else.
    ''' </summary>
    Private Sub tdbOpenOrders_FetchRowStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchCellStyleEventArgs) Handles tdbOrders.FetchCellStyle

        Dim sKey As String = e.Column.DataColumn.DataField
        Dim bBuy As Boolean

        If (e.Row < 0) Or (e.Row >= mdvOrders.Count) Then
            Exit Sub
        End If

        If StrComp(sKey, "D", CompareMethod.Text) = 0 Then
            bBuy = (StrComp(CStr(mdvOrders(e.Row).Item(sKey)), "Buy", CompareMethod.Text) = 0)
            If bBuy Then
                e.CellStyle.ForeColor = Color.Green
            Else
                e.CellStyle.ForeColor = Color.Red
            End If
        End If

    End Sub

    ''' <summary>
    ''' The positions are recorded from the grid's own scroll bars, which Initialize picks out of
    ''' the grid's child controls.
    ''' </summary>
    Private Sub moVScrollBar_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles moVScrollBar.Scroll
        mnVScrollValue = moVScrollBar.Value
    End Sub

    Private Sub moHScrollBar_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles moHScrollBar.Scroll
        mnHScrollValue = moHScrollBar.Value
    End Sub

    ''' <summary>
    ''' The flags are stored before InitializeGrid because column visibility reads them. The table
    ''' and view are created before the grid is bound to the view. The casts assume the grid's first
    ''' two child controls are its vertical and horizontal scroll bars.
    ''' </summary>
    Friend Sub Initialize(ByVal oINI As CIni, ByVal sBroker As String, ByVal sAccount As String, ByVal oDataManager As IDataManager, ByVal bBasketTrader As Boolean, ByVal bCloseTrades As Boolean)
        mbBasketTrader = bBasketTrader
        mbCloseTrades = bCloseTrades
        InitializeDataTable()
        mdvOrders = New DataView(mdtOrders)
        InitializeGrid(oINI)
        moVScrollBar = DirectCast(tdbOrders.Controls.Item(0), VScrollBar)
        moHScrollBar = DirectCast(tdbOrders.Controls.Item(1), HScrollBar)
        moDataManager = oDataManager
        msBroker = sBroker
        msAccount = sAccount
    End Sub

    ''' <summary>
    ''' The primary key rejects a second row with the same symbol, country, exchange and type, so
    ''' Rows.Add in AddOrders throws for such a duplicate.
    ''' </summary>
    Private Sub InitializeDataTable()
        Dim oColumns(3) As DataColumn

        mdtOrders = New DataTable("Orders")

        mdtOrders.Columns.Add("Trade", System.Type.GetType("System.Boolean"))
        mdtOrders.Columns.Add("D", System.Type.GetType("System.String"))
        mdtOrders.Columns.Add("Qty", System.Type.GetType("System.Single"))
        mdtOrders.Columns.Add("Symbol", System.Type.GetType("System.String"))
        mdtOrders.Columns.Add("Name", System.Type.GetType("System.String"))
        mdtOrders.Columns.Add("Group", System.Type.GetType("System.String"))
        mdtOrders.Columns.Add("Last", System.Type.GetType("System.Double"))
        mdtOrders.Columns.Add("Net", System.Type.GetType("System.Double"))
        mdtOrders.Columns.Add("Country", System.Type.GetType("System.String"))
        mdtOrders.Columns.Add("Exchange", System.Type.GetType("System.String"))
        mdtOrders.Columns.Add("SymbolType", System.Type.GetType("System.Int16"))
        mdtOrders.Columns.Add("Margin", System.Type.GetType("System.Double"))
        mdtOrders.Columns.Add("Choke Level", System.Type.GetType("System.Double"))

        oColumns(0) = mdtOrders.Columns.Item("Symbol")
        oColumns(1) = mdtOrders.Columns.Item("Country")
        oColumns(2) = mdtOrders.Columns.Item("Exchange")
        oColumns(3) = mdtOrders.Columns.Item("SymbolType")
        mdtOrders.PrimaryKey = oColumns

    End Sub

    Private Sub InitializeGrid(ByVal oINI As CIni)
        Dim i As Int32
        ' One default width per table column, in the order the columns are added in
        ' InitializeDataTable.
        Dim vDefaults() As Int32 = {38, 25, 55, 60, 225, 125, 55, 55, 10, 10, 10, 10, 40}

        CGrid.InitGrid(tdbOrders)
        CGrid.LoadGrid(oINI, tdbOrders, vDefaults)

        moGridOrders = New CGrid(tdbOrders, CGrid.enuMultiSelect.enuMultiSelectSimple, False)
        moGridOrders.PageOneRow = True
        AddHandler moGridOrders.SelectionChanged, AddressOf moGridOrders_SelectionChanged

        tdbOrders.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.NoMarquee
        tdbOrders.AllowColSelect = False
        tdbOrders.FetchRowStyles = True
        tdbOrders.AllowSort = False

        tdbOrders.Splits(0).AllowColMove = False

        ' This format makes the grid raise FormatText for these two columns, where their text is
        ' built by hand.
        tdbOrders.Splits.Item(0).DisplayColumns("Last").DataColumn.NumberFormat = "FormatText Event"
        tdbOrders.Splits.Item(0).DisplayColumns("Net").DataColumn.NumberFormat = "FormatText Event"

        tdbOrders.SetDataBinding(mdvOrders, "", True)

        ' D is hidden only for a basket trader that is opening trades. Name shows only in basket
        ' mode, and Group shows only outside it.
        Dim bVisible1 As Boolean = (mbBasketTrader = False) OrElse mbCloseTrades
        tdbOrders.Splits(0).DisplayColumns("D").Visible = bVisible1

        Dim bName As Boolean = mbBasketTrader
        tdbOrders.Splits(0).DisplayColumns("Name").Visible = bName
        Dim bGroup As Boolean = Not mbBasketTrader
        tdbOrders.Splits(0).DisplayColumns("Group").Visible = bGroup

        tdbOrders.Splits(0).DisplayColumns("Country").Visible = False
        tdbOrders.Splits(0).DisplayColumns("Exchange").Visible = False
        tdbOrders.Splits(0).DisplayColumns("SymbolType").Visible = False
        tdbOrders.Splits(0).DisplayColumns("Margin").Visible = False

        ' Choke Level is filled only by UpdateLastPrices in close mode outside basket mode, so it
        ' is shown only in that case and only to users with that authorization.
        Dim bVisible As Boolean = goSecurity.AuthorizedDalrizaInternal AndAlso Not mbBasketTrader AndAlso mbCloseTrades
        tdbOrders.Splits(0).DisplayColumns("Choke Level").Visible = bVisible

        tdbOrders.Splits.Item(0).DisplayColumns("D").FetchStyle = True

        ' Every column is locked except the one captioned Trade, so the tick box is the only thing
        ' the user can edit.
        For i = 0 To tdbOrders.Splits.Item(0).DisplayColumns.Count - 1
            tdbOrders.Splits.Item(0).DisplayColumns(i).Locked = (tdbOrders.Splits.Item(0).DisplayColumns(i).DataColumn.Caption <> "Trade")
        Next i

    End Sub

    ''' <summary>
    ''' nName is Static so the Name width saved when compacting survives until the display is
    ''' expanded again. Expanding before any compact call sets the width to 0. Expanding also shows
    ''' Name even when InitializeGrid hid it.
    ''' </summary>
    Public Sub CompactDisplay(ByVal bCompact As Boolean)
        Static nName As Int32

        lblBP.Visible = Not bCompact
        lblBPRequired.Visible = Not bCompact
        lblAccount.Visible = Not bCompact
        lblAccountSource.Visible = Not bCompact

        tdbOrders.Splits(0).DisplayColumns("Name").Visible = Not bCompact
        If bCompact Then
            nName = tdbOrders.Splits(0).DisplayColumns("Name").Width
        Else
            tdbOrders.Splits(0).DisplayColumns("Name").Width = nName
        End If

    End Sub

    ''' <summary>
    ''' The layout is saved while the grid still exists. After this, the table and view are Nothing,
    ''' so the other members that use them must not run.
    ''' </summary>
    Friend Sub Terminate(ByVal oINI As CIni)
        CGrid.SaveGrid(oINI, tdbOrders)
        mdtOrders.Dispose()
        mdvOrders.Dispose()
        mdtOrders = Nothing
        mdvOrders = Nothing
        moGridOrders = Nothing
    End Sub

    ''' <summary>
    ''' Sets the long flag on every stored trade. The loop walks a copy of the list because writing
    ''' an entry back into the list it enumerates would end the enumeration with an exception.
    ''' </summary>
    Public Sub SetDirection(ByVal bLong As Boolean)
        Dim sKey As String
        Dim oThrottleTrade As TypeThrottleTrade
        Dim colThrottleTrades As New Collections.Generic.SortedList(Of String, TypeThrottleTrade)(mcolThrottleTrades)

        For Each sKey In colThrottleTrades.Keys
            oThrottleTrade = mcolThrottleTrades(sKey)
            oThrottleTrade.bLong = bLong
            mcolThrottleTrades(sKey) = oThrottleTrade
        Next sKey

    End Sub

    ''' <summary>
    ''' Refreshes Last and Net for every row, then updates the total. It does nothing until a data
    ''' manager has been given to Initialize.
    ''' </summary>
    Friend Sub UpdateLastPrices()
        Dim i As Int32
        Dim oRow As DataRow
        Dim sSymbol As String
        Dim sCountry As String
        Dim sExchange As String
        Dim nSymbolType As enuSymbolType
        Dim nQty As Int32
        Dim dMargin As Double
        Dim dLast As Double
        Dim oDP As CNSDPBase
        Dim dPrice As Double
        Dim tradeThrottleTrades As Collections.Generic.SortedList(Of String, TypeThrottleTrade) = goBrokerManager.TradePlanManager.ThrottleTrades

        If moDataManager Is Nothing Then Exit Sub

        For i = 0 To mdtOrders.Rows.Count - 1
            oRow = mdtOrders.Rows(i)
            sSymbol = goGlobals.NativeSymbol(CStr(oRow.Item("Symbol")))
            sCountry = CStr(oRow.Item("Country"))
            sExchange = CStr(oRow.Item("Exchange"))
            nSymbolType = CType(oRow.Item("SymbolType"), enuSymbolType)
            nQty = CInt(oRow.Item("Qty"))
            dLast = 0

            ' In close mode the price comes from the first trade in the trade plan manager whose
            ' symbol, country, exchange and type all match the row. Outside basket mode, that
            ' trade's choke stop is copied too.
            If mbCloseTrades AndAlso tradeThrottleTrades IsNot Nothing AndAlso tradeThrottleTrades.Count > 0 Then
                Dim oThrottleTrade As TypeThrottleTrade

                For Each oThrottleTrade In tradeThrottleTrades.Values
                    If oThrottleTrade.oSymbol.sSymbol = sSymbol AndAlso oThrottleTrade.oSymbol.sCountry = sCountry AndAlso oThrottleTrade.oSymbol.sExchange = sExchange AndAlso oThrottleTrade.oSymbol.nSymbolType = nSymbolType Then
                        dLast = oThrottleTrade.dLastPrice

                        If Not mbBasketTrader Then
                            mdtOrders.Rows(i)("Choke Level") = oThrottleTrade.dChokeStop
                        End If

                        Exit For
                    End If
                Next
            Else
                ' Otherwise the price is the last bar from the data manager at the main
                ' periodicity and compression, used only when the series has records.
                oDP = moDataManager.GetDP(sSymbol, sCountry, sExchange, nSymbolType, goGlobals.MainPeriodicity, goGlobals.MainCompression)

                If ((oDP IsNot Nothing) AndAlso (oDP.NumRec > 0)) Then
                    Dim nDate As Int32
                    Dim dDate As Date

                    moDataManager.GetLastBarInfo(oDP, True, nDate, dDate, dPrice)
                    dLast = dPrice
                End If
                oDP = Nothing
            End If

            ' A price of 0 (not found or no data) leaves the row's Last and Net as they were. Net
            ' is |Qty × Last| for equities and |Qty × Margin| for futures with a positive margin;
            ' other types keep their Net.
            If dLast > 0.0# Then
                If (nSymbolType = enuSymbolType.Forex) Or (nSymbolType = enuSymbolType.Tbill) Then
                    mdtOrders.Rows(i).Item("Last") = COrderUtils.RoundPrice(dLast, 0.00001).ToString
                Else
                    mdtOrders.Rows(i).Item("Last") = COrderUtils.RoundPrice(dLast, 0.01).ToString
                End If
                If nSymbolType = enuSymbolType.Equity Then
                    mdtOrders.Rows(i).Item("Net") = System.Math.Abs(nQty * dLast)
                ElseIf nSymbolType = enuSymbolType.Future Then
                    dMargin = CDbl(oRow.Item("Margin"))
                    If dMargin > 0 Then
                        mdtOrders.Rows(i).Item("Net") = System.Math.Abs(nQty * dMargin)
                    End If
                End If
            End If
        Next i

        UpdateBPValue()

    End Sub

    ''' <summary>
    ''' Recomputes quantities from an investment method, except in close mode, where the existing
    ''' quantities are kept and only Net is refreshed.
    ''' </summary>
    Friend Sub UpdateQuantities(ByVal nMethod As ITradePlanManager.enuInvestmentMethod, ByVal fValue As Single, ByVal bTradeInIncrements As Boolean, ByVal nIncrements As Int32)
        Dim nNumTrades As Int32
        Dim fMoneyPerTrade As Single

        If mbCloseTrades = False Then
            nNumTrades = NumTrades()

            ' With AbsoluteMoney 10,000 and 4 ticked rows, each trade gets 2,500. PercentPerTrade
            ' divides the account share among the ticked rows, and PercentAccount gives each trade
            ' that share whole. With 0 ticked rows, the two split methods leave the money per
            ' trade at 0.
            Select Case nMethod
                Case ITradePlanManager.enuInvestmentMethod.AbsoluteMoney
                    If nNumTrades > 0 Then
                        fMoneyPerTrade = fValue / nNumTrades
                    End If
                Case ITradePlanManager.enuInvestmentMethod.PercentPerTrade
                    If nNumTrades > 0 Then
                        fMoneyPerTrade = CSng(AccountValue() * fValue / 100.0# / nNumTrades)
                    End If
                Case ITradePlanManager.enuInvestmentMethod.AbsoluteMoneyPerTrade
                    fMoneyPerTrade = fValue
                Case ITradePlanManager.enuInvestmentMethod.PercentAccount
                    fMoneyPerTrade = CSng(AccountValue() * fValue / 100.0#)
            End Select
        End If

        Dim i As Int32
        Dim dLast As Double
        Dim nSymbolType As enuSymbolType
        Dim nQty As Int32
        Dim dMargin As Double
        Dim bTrade As Boolean

        For i = 0 To mdtOrders.Rows.Count - 1
            dLast = CDbl(mdtOrders.Rows(i).Item("Last"))
            nSymbolType = CType(mdtOrders.Rows(i).Item("SymbolType"), enuSymbolType)

            bTrade = CBool(mdtOrders.Rows.Item(i)("Trade"))

            If dLast > 0.0# Then
                If nSymbolType = enuSymbolType.Equity Then
                    If mbBasketTrader And mbCloseTrades = False And bTrade = False Then
                        nQty = 0
                        mdtOrders.Rows.Item(i)("Qty") = 0
                    ElseIf mbCloseTrades Then
                        nQty = CInt(mdtOrders.Rows(i).Item("Qty"))
                    Else
                        ' For example, 2,500 at a last of 40 gives floor(62.5) = 62 shares.
                        nQty = CInt(Math.Floor(fMoneyPerTrade / dLast))

                        If (bTradeInIncrements AndAlso nIncrements > 0) Then
                            ' Dividing with / gives a Double that CInt rounds to the nearest whole
                            ' number, with halves going to the even one. With increments of 100,
                            ' 250 becomes 200 and 350 becomes 400.
                            nQty = (CInt(nQty / nIncrements)) * nIncrements
                        End If

                        mdtOrders.Rows(i).Item("Qty") = nQty
                    End If

                    mdtOrders.Rows(i).Item("Net") = System.Math.Abs(nQty * dLast)
                ElseIf nSymbolType = enuSymbolType.Future OrElse nSymbolType = enuSymbolType.Forex Then
                    dMargin = CDbl(mdtOrders.Rows.Item(i)("Margin"))

                    If dMargin > 0.0# Then
                        If mbBasketTrader And mbCloseTrades = False And bTrade = False Then
                            nQty = 0
                            mdtOrders.Rows.Item(i)("Qty") = 0
                        ElseIf mbCloseTrades Then
                            nQty = CInt(mdtOrders.Rows(i).Item("Qty"))
                        Else
                            nQty = CInt(Math.Floor(fMoneyPerTrade / dMargin))

                            If (bTradeInIncrements AndAlso nIncrements > 0) Then
                                nQty = (CInt(nQty / nIncrements)) * nIncrements
                            End If

                            mdtOrders.Rows(i).Item("Qty") = nQty
                        End If
                        mdtOrders.Rows(i).Item("Net") = System.Math.Abs(nQty * dMargin)
                    End If
                End If
            End If
        Next i

        Me.Refresh()

    End Sub

    ''' <summary>
    ''' Replaces every row with one per trade in the list. In basket mode only trades whose flag is
    ''' set are added, and they arrive ticked. Otherwise every trade is added and ticked.
    ''' </summary>
    Friend Sub AddOrders(ByVal colTrades As Collections.Generic.SortedList(Of String, TypeThrottleTrade))
        Dim oThrottleTrade As TypeThrottleTrade
        Dim oRow As DataRow
        Dim bIsSell As Boolean

        mdtOrders.Rows.Clear()
        For Each oThrottleTrade In colTrades.Values
            oRow = mdtOrders.NewRow
            oRow("Trade") = CBool(IIf(mbBasketTrader, oThrottleTrade.bTrade, True))

            ' Outside close mode a long trade shows Buy and a short trade shows Sell. In close
            ' mode the labels swap, so closing a long shows Sell.
            If oThrottleTrade.bLong Then
                bIsSell = Not mbCloseTrades
            Else
                bIsSell = mbCloseTrades
            End If
            oRow("D") = CStr(IIf(bIsSell, "Buy", "Sell"))
            oRow("Qty") = System.Math.Abs(oThrottleTrade.nQuantity)
            oRow("Symbol") = goGlobals.DisplaySymbol(oThrottleTrade.oSymbol.sSymbol)
            oRow("Group") = oThrottleTrade.oSymbol.sGroup
            oRow("Name") = oThrottleTrade.oSymbol.sName
            oRow("Last") = oThrottleTrade.dLastPrice
            oRow("Net") = oThrottleTrade.dFundsNeeded
            oRow("Country") = oThrottleTrade.oSymbol.sCountry
            oRow("Exchange") = oThrottleTrade.oSymbol.sExchange
            oRow("SymbolType") = oThrottleTrade.oSymbol.nSymbolType
            oRow("Margin") = oThrottleTrade.dMargin
            If (Not mbBasketTrader) OrElse oThrottleTrade.bTrade Then
                mdtOrders.Rows.Add(oRow)
            End If
        Next oThrottleTrade

        ' The list itself is kept, not the rows, so later submissions and SetDirection work on the
        ' caller's trades.
        mcolThrottleTrades = colTrades
        UpdateBPValue()
    End Sub

    ''' <summary>
    ''' Returns 0 if the broker manager, client, account collection or account is missing. Otherwise
    ''' it returns buying power plus the absolute long and short position values. For example,
    ''' 50,000 + 120,000 + |−30,000| = 200,000.
    ''' </summary>
    Private Function AccountValue() As Double
        If (goBrokerManager Is Nothing) OrElse (goBrokerManager.BrokerClients Is Nothing) Then Return 0.0#
        If goBrokerManager.BrokerClients.ContainsClient(msBroker) = False Then Return 0.0#
        Dim oBrokerClient As IBrokerClient = goBrokerManager.BrokerClients.Client(msBroker)
        If oBrokerClient Is Nothing OrElse oBrokerClient.AccountCollection Is Nothing Then Return 0.0#
        If oBrokerClient.AccountCollection.ContainsAccount(msAccount) = False Then Return 0.0#
        Dim oAccount As IAccount = oBrokerClient.AccountCollection.Account(msAccount)
        If oAccount Is Nothing Then Return 0.0#
        Return (oAccount.CurrentBP + Math.Abs(oAccount.LongPositionsValue) + Math.Abs(oAccount.ShortPositionsValue))
    End Function

    ''' <summary>
    ''' Sums Net over the ticked rows and shows it with its share of the account value. For example,
    ''' 15,000 of 200,000 shows as 7.5%. When the account value is 0 or below, the labels keep their
    ''' earlier text.
    ''' </summary>
    Private Sub UpdateBPValue()
        Dim i As Int32
        Dim dBP As Double
        Dim dTotalMoney As Double

        For i = 0 To mdtOrders.Rows.Count - 1
            If CBool(mdtOrders.Rows(i).Item("Trade")) Then
                dBP = dBP + CDbl(mdtOrders.Rows(i).Item("Net"))
            End If
        Next i

        dTotalMoney = AccountValue()
        If dTotalMoney <= 0.0# Then Exit Sub

        lblBP.Text = TL(CStr(IIf(mbCloseTrades, "Value: ", "Required BP: ")))
        lblBPRequired.Text = TL(Format(dBP, "currency") & " (" & CStr(Math.Round(((dBP / dTotalMoney) * 100.0#), 2)) & "%)")
        lblAccountSource.Text = TL(msAccount)
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Splits the remaining percent of buying power evenly over the ticked rows, sizes equities and
    ''' futures from it, and returns the per-trade percent.
    ''' </summary>
    Friend Function UseAllBP(ByVal fPercentBP As Single, ByVal bTradeInIncrements As Boolean, ByVal nIncrements As Int32, ByVal bAllowOddLots As Boolean) As Single
        Dim i As Int32
        Dim nNumTrades As Int32
        Dim fPercentBPPerTrade As Single
        Dim fMoneyPerTrade As Single
        Dim dLast As Double
        Dim nSymbolType As enuSymbolType
        Dim nQty As Int32
        Dim nNewQty As Int32
        Dim dMargin As Double
        Dim dTotalMoney As Double
        Dim dCurrentBP As Double

        dTotalMoney = AccountValue()
        If dTotalMoney > 0.0# Then
            dCurrentBP = goBrokerManager.BrokerClients.Client(msBroker).AccountCollection.Account(msAccount).CurrentBP
            ' The requested percent is reduced by the share of the account already held in
            ' positions. For example, an account value of 200,000 with 50,000 buying power is 75%
            ' in positions, so a request of 100 leaves 25. When positions already exceed the
            ' request, the result is 0.
            fPercentBP = CSng(Math.Max(0.0#, fPercentBP - ((dTotalMoney - dCurrentBP) / dTotalMoney * 100.0#)))
        End If

        nNumTrades = NumTrades()

        If nNumTrades > 0 Then
            ' The per-trade percent is floored to a whole number. For example, 25 over 3 trades
            ' gives 8, not 8.33.
            fPercentBPPerTrade = CSng(Math.Floor(fPercentBP / nNumTrades))
        End If

        fMoneyPerTrade = CSng(dTotalMoney * fPercentBP / 100.0#)

        For i = 0 To mdtOrders.Rows.Count - 1
            If CBool(mdtOrders.Rows.Item(i)("Trade")) Then
                dLast = CDbl(mdtOrders.Rows(i).Item("Last"))
                nSymbolType = CType(mdtOrders.Rows(i).Item("SymbolType"), enuSymbolType)

                If dLast > 0.0# Then
                    If nSymbolType = enuSymbolType.Equity Then
                        ' With 8%, an account value of 200,000 and a last of 50, the result is
                        ' floor(16,000 / 50) = 320 shares.
                        nQty = CInt(Math.Floor(fPercentBPPerTrade * dTotalMoney / 100.0# / dLast))
                        If bTradeInIncrements AndAlso nIncrements > 0 Then
                            nNewQty = (CInt(nQty / nIncrements)) * nIncrements
                            ' When odd lots are not allowed, the rounded quantity is taken even if
                            ' it is 0. Otherwise a rounding down to 0 keeps the unrounded quantity.
                            If Not bAllowOddLots Then
                                nQty = nNewQty
                            Else
                                If nNewQty <> 0 Then
                                    nQty = nNewQty
                                End If
                            End If
                        End If
                        mdtOrders.Rows(i).Item("Qty") = nQty
                        mdtOrders.Rows(i).Item("Net") = System.Math.Abs(nQty * dLast)
                    ElseIf nSymbolType = enuSymbolType.Future Then
                        dMargin = CDbl(mdtOrders.Rows(i).Item("Margin"))
                        If dMargin > 0.0# Then
                            ' Futures get no increment rounding and are sized from margin. Rows
                            ' with no positive margin keep their quantity.
                            nQty = CInt(Math.Floor(fPercentBPPerTrade * dTotalMoney / 100.0# / dMargin))
                            mdtOrders.Rows(i).Item("Qty") = nQty
                            mdtOrders.Rows(i).Item("Net") = System.Math.Abs(nQty * dMargin)
                        End If
                    End If
                End If
            End If
        Next i

        UpdateBPValue()
        Return fPercentBPPerTrade

    End Function

    ''' <summary>
    ''' Gives every row, ticked or not, the whole percent rather than a split. For example, 10% of
    ''' 200,000 at a last of 80 gives 250 shares. It returns that money amount, 20,000.
    ''' </summary>
    Friend Function ModifyPercentAllocation(ByVal fPercentBP As Single) As Single
        Dim i As Int32
        Dim dLast As Double
        Dim nSymbolType As enuSymbolType
        Dim nQty As Int32
        Dim dMargin As Double
        Dim dTotalMoney As Double
        Dim dMoney As Double

        dTotalMoney = AccountValue()

        dMoney = dTotalMoney * fPercentBP / 100.0#

        For i = 0 To mdtOrders.Rows.Count - 1
            dLast = CDbl(mdtOrders.Rows(i).Item("Last"))
            nSymbolType = CType(mdtOrders.Rows(i).Item("SymbolType"), enuSymbolType)

            If dLast > 0.0# Then
                If nSymbolType = enuSymbolType.Equity Then
                    nQty = CInt(Math.Floor(fPercentBP * dTotalMoney / 100.0# / dLast))
                    mdtOrders.Rows(i).Item("Qty") = nQty
                    mdtOrders.Rows(i).Item("Net") = System.Math.Abs(nQty * dLast)
                ElseIf nSymbolType = enuSymbolType.Future Then
                    dMargin = CDbl(mdtOrders.Rows(i).Item("Margin"))
                    If dMargin > 0.0# Then
                        nQty = CInt(Math.Floor(fPercentBP * dTotalMoney / 100.0# / dMargin))
                        mdtOrders.Rows(i).Item("Qty") = nQty
                        mdtOrders.Rows(i).Item("Net") = System.Math.Abs(nQty * dMargin)
                    End If
                End If
            End If
        Next i

        UpdateBPValue()
        Return CSng(dMoney)
    End Function

    ''' <summary>
    ''' Fills four parallel arrays with the identity of each ticked row, in table order, with
    ''' symbols in native form. With no ticked rows, ReDim to −1 leaves empty arrays.
    ''' </summary>
    Friend Sub GetTradesToClose(ByRef asSymbol() As String, ByRef asCountry() As String, ByRef asExchange() As String, ByRef anSymbolType() As enuSymbolType)
        Dim i As Int32
        Dim nCount As Int32

        nCount = NumTrades()

        ReDim asSymbol(nCount - 1)
        ReDim asCountry(nCount - 1)
        ReDim asExchange(nCount - 1)
        ReDim anSymbolType(nCount - 1)

        nCount = 0

        For i = 0 To mdtOrders.Rows.Count - 1
            If CBool(mdtOrders.Rows(i).Item("Trade")) Then
                asSymbol(nCount) = goGlobals.NativeSymbol(CStr(mdtOrders.Rows(i).Item("Symbol")))
                asCountry(nCount) = CStr(mdtOrders.Rows(i).Item("Country"))
                asExchange(nCount) = CStr(mdtOrders.Rows(i).Item("Exchange"))
                anSymbolType(nCount) = CType(mdtOrders.Rows(i).Item("SymbolType"), enuSymbolType)
                nCount = nCount + 1
            End If
        Next i

    End Sub

    ''' <summary>
    ''' Counts the ticked rows. UpdateQuantities, UseAllBP and GetTradesToClose all use this count
    ''' to split money or size arrays.
    ''' </summary>
    Private Function NumTrades() As Int32
        Dim i As Int32
        Dim nNumTrades As Int32

        For i = 0 To mdtOrders.Rows.Count - 1
            If CBool(mdtOrders.Rows(i).Item("Trade")) Then
                nNumTrades = nNumTrades + 1
            End If
        Next i

        Return CInt(nNumTrades)

    End Function

End Class
