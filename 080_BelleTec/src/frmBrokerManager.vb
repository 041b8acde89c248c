' Hosts the portfolio window that shows one broker's accounts, orders, positions, cash
' transactions and equity curve in tab pages, each filled by an embedded control. Two flows pass
' through it. User actions raised by those controls are re-raised as this form's own events, some
' only after a Yes/No confirmation. Broker notifications arriving through the account, order and
' position notify interfaces are pushed down into the matching control. Initialize must run before
' the form is shown, since it creates the account map, stores the parent handle used on Load and
' removes tab pages this broker does not use. Closing only hides the window until Shutdown saves
' control and window state and sets the flag that lets the close complete.
Option Strict On
Option Explicit On

Imports CallaRo

''' <summary>
''' Acts as the single point between the hosting code and the tab controls: the host subscribes to
''' the events below and calls the public methods and interface members to push data in.
''' </summary>
Public Class frmBrokerManager
    Inherits CallaRo.frmBase
    Implements CallaRo.IAccountEventsNotify, CallaRo.IOrderEventsNotify, CallaRo.IPositionEventsNotify

    ''' <summary>
    ''' Account requests carry only the account name; the form raises them and leaves the actual
    ''' work to subscribers.
    ''' </summary>
    Public Event OnAccountAdd()
    Public Event OnAccountImport(sAccountName As String)
    Public Event OnAccountChanged(sAccountName As String)
    Public Event OnAccountUpdate(sAccountName As String)
    Public Event OnAccountRemove(sAccountName As String)

    ''' <summary>
    ''' Transaction events identify a row by account name plus transaction number, where number 0 is
    ''' the opening-balance transaction.
    ''' </summary>
    Public Event OnTransactionAdd(sAccountName As String)
    Public Event OnTransactionDelete(sAccountName As String, nTransactionNumber As Integer)
    Public Event OnTransactionEdit(sAccountName As String, nTransactionNumber As Integer)

    Public Event OnCalculateEquity(sAccountName As String)

    Public Event OnCancelAllOrdersByAcct(sAccountName As String)
    Public Event OnCancelOrder(sOrderNumber As String)
    Public Event OnEditOrder(sOrderNumber As String)
    Public Event OnPlaceOrder(sAccountName As String)

    Public Event OnDeleteOrder(sOrderNumber As String)

    ''' <summary>
    ''' bHistorical tells subscribers whether the request came from the open-positions list or the
    ''' history list, since both controls share one handler for each of these events.
    ''' </summary>
    Public Event OnOpenPosition(sAccountName As String, bHistorical As Boolean)
    Public Event OnEditPosition(oPosition As IPosition, bHistorical As Boolean)
    Public Event OnCloseAllPositions()
    Public Event OnCloseAllPositionsByAcct(sAccountName As String)
    Public Event OnClosePosition(sAccountName As String, sManagerID As String, sSymbol As String, sCountry As String, sExchange As String, nSymbolType As CallaRo.enuSymbolType)

    Public Event OnHistoricalPositionAdded(oPosition As IPosition)
    Public Event OnPositionUpdated(oPosition As IPosition, bHistorical As Boolean)
    ''' <summary>
    ''' bConfirm is passed through unchanged from the position control that raised the removal.
    ''' </summary>
    Public Event OnPositionRemoved(oPosition As IPosition, bHistorical As Boolean, bConfirm As Boolean)

    ''' <summary>
    ''' Raised only after option symbols have been reduced to their underlying stock symbol, see
    ''' Event_OnChartSymbol.
    ''' </summary>
    Public Event OnChartSymbol(sAccountName As String, sSymbol As String, sCountry As String, sExchange As String, nSymbolType As CallaRo.enuSymbolType)


    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Created with the form and declared WithEvents so the Handles clauses below wire their
    ''' events; InitializeNSComponents sizes each one from a designer placeholder label.
    ''' </summary>
    Private WithEvents ctlOpenOrders As New ctlOpenOrders
    Private WithEvents ctlHistOrders As New ctlHistOrders
    Private WithEvents ctlOpenPositions As New ctlOpenPositions
    Private WithEvents ctlAccounts As New ctlAccounts
    Private WithEvents ctlHistPositions As New ctlHistPositions
    Private WithEvents ctlCashTransactions As New ctlCashTransactions
    Private WithEvents ctlEquityCurve As New ctlEquityCurve


    ''' <summary>
    ''' Maps account name to account number, created by Initialize. Its key order matches the combo
    ''' box item order, both sorted with the default string comparer, so a combo index can be used
    ''' directly as an index into Keys.
    ''' </summary>
    Private mcolAccounts As SortedList(Of String, String)
    Private mbHookInstalled As Boolean
    Private mbShutdown As Boolean
    ''' <summary>
    ''' Set while accounts are loaded in bulk so cmbAccount_SelectedIndexChanged does not raise
    ''' OnAccountChanged for every intermediate selection.
    ''' </summary>
    Private mbAccountChangedProgramatically As Boolean

    Private msAccountHandle As String
    Private msOrderHandle As String
    Private msPositionHandle As String
    ''' <summary>
    ''' Parent window handle supplied by Initialize and applied in the Load handler.
    ''' </summary>
    Private mnParentHandle As Integer

    ''' <summary>
    ''' Sets captions and tab tooltips; the history-positions tab caption is not set here because
    ''' Initialize chooses it from the broker type.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Portfolio")
        fraAccount.Text = TL("Account")
        lblAccount.Text = TL("Name:")
        lblNumber.Text = TL("Number:")

        tpOpenOrderInfo.Text = TL("Open Orders")
        tpHistOrderInfo.Text = TL("Order History")
        tpOpenPositionInfo.Text = TL("Open Positions")
        tpAccountInfo.Text = TL("Account")
        tpCashTransInfo.Text = TL("Cash Transactions")
        cmdClose.Text = TL("&Close")

        ttControlTips.SetToolTip(Me.tpOpenOrderInfo, TL("Open Order information for Dalriza Brokerage."))
        ttControlTips.SetToolTip(Me.tpHistOrderInfo, TL("Historical Order information for Dalriza Brokerage."))
        ttControlTips.SetToolTip(Me.tpOpenPositionInfo, TL("Open Position information for Dalriza Brokerage."))
        ttControlTips.SetToolTip(Me.tpHistPositionInfo, TL("Historical Position information for Dalriza Brokerage."))
        ttControlTips.SetToolTip(Me.tpAccountInfo, TL("Account information for Dalriza Brokerage."))
        ttControlTips.SetToolTip(Me.tpCashTransInfo, TL("Cash Transaction information for Dalriza Brokerage."))

    End Sub

    ''' <summary>
    ''' Each embedded control takes its size and place from a placeholder label laid out in the
    ''' designer.
    ''' </summary>
    Protected Overrides Sub InitializeNSComponents()
        ctlOpenOrders.SetControlSize(lblctlOpenOrders)
        ctlHistOrders.SetControlSize(lblctlHistOrders)
        ctlOpenPositions.SetControlSize(lblctlOpenPositions)
        ctlHistPositions.SetControlSize(lblctlHistPositions)
        ctlAccounts.SetControlSize(lblctlAccounts)
        ctlCashTransactions.SetControlSize(lblctlCashTransactions)
        ctlEquityCurve.SetControlSize(lblctlEquityCurve)
    End Sub

    ''' <summary>
    ''' Parents the window and restores its saved position from the INI table in the brokerage
    ''' database; the INI object is disposed as soon as the position is applied.
    ''' </summary>
    Private Sub frmBrokerManager_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim oIni As New PelviLix.CIni(QuariRex.CDBUtils.BrokerageDBPath, QuariRex.CDBUtils.INITableName)

        ' mnParentHandle is only set by Initialize, so if Load ran before it the handle passed
        ' here would be 0.
        QuariRex.CFormUtils.SetParentWindow(mnParentHandle, Me.Handle.ToInt32)

        Call oIni.RestoreFormPosition(Me, Me.Location, Me.Size)
        oIni.Dispose()

    End Sub

    Private Sub frmBrokerManager_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Until Shutdown sets mbShutdown, closing the window (title bar or Close button) only
        ' hides it, so the form and its controls keep their data and keep receiving notifications.
        If mbShutdown = False Then
            Me.Hide()
            e.Cancel = True
        End If
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        ' Goes through the Closing handler, so outside of Shutdown this just hides the form.
        MyBase.Close()
    End Sub

    Private Sub cmbAccount_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAccount.SelectedIndexChanged
        Dim sAccountName As String

        ' Bulk loading in AccountsAdded sets this flag; selections made by that code must not look
        ' like a user choice.
        If mbAccountChangedProgramatically = True Then
            Exit Sub
        End If

        ' SelectedIndex is -1 when nothing is selected or after the item list has been cleared,
        ' and the upper bound guards against the combo and map briefly differing in size.
        If cmbAccount.SelectedIndex >= 0 AndAlso cmbAccount.SelectedIndex < mcolAccounts.Count Then
            ' Example: accounts "Beta" and "Alpha" are stored and listed as "Alpha", "Beta", so
            ' index 1 maps to "Beta".
            sAccountName = mcolAccounts.Keys(cmbAccount.SelectedIndex)

            RaiseEvent OnAccountChanged(sAccountName)

            lblNumberValue.Text = mcolAccounts.Item(sAccountName)
            ' The caption is cleared when the account has no number, so an empty number leaves
            ' both labels blank.
            lblNumber.Text = CStr(IIf(mcolAccounts.Item(sAccountName) <> "", "Number:", ""))

            ' The equity tab is removed by Initialize for non-paper brokers, so equity is only
            ' recalculated when that page still exists; Finally restores the cursor even if a
            ' subscriber throws.
            If Me.tabBrokerAreas.Contains(Me.tpEquityCurveInfo) = True Then
                goMouse.Busy()

                Try
                    RaiseEvent OnCalculateEquity(sAccountName)
                Finally
                    goMouse.Done()
                End Try
            End If
        End If

    End Sub

    Private Sub ctlAccounts_OnAccountAdd() Handles ctlAccounts.OnAccountAdd
        RaiseEvent OnAccountAdd()
    End Sub

    Private Sub ctlAccounts_OnAccountEdit(ByVal sAccountName As String) Handles ctlAccounts.OnAccountEdit
        RaiseEvent OnAccountUpdate(sAccountName)
    End Sub

    ''' <summary>
    ''' Removal is raised only on an explicit Yes; No drops the request.
    ''' </summary>
    Private Sub ctlAccounts_OnAccountRemove(ByVal sAccountName As String) Handles ctlAccounts.OnAccountRemove
        Dim eResult As MsgBoxResult

        eResult = MsgBox(TL("Are you sure you want to remove account: '%1'?", sAccountName), MsgBoxStyle.YesNo, TL("Confirm Account Removal"))

        If eResult = MsgBoxResult.Yes Then
            RaiseEvent OnAccountRemove(sAccountName)
        End If
    End Sub

    Private Sub ctlAccounts_OnAccountImport(ByVal sAccountName As String) Handles ctlAccounts.OnAccountImport
        RaiseEvent OnAccountImport(sAccountName)
    End Sub

    Private Sub ctlCashTransactions_OnTransactionAdd(ByVal sAccountName As String) Handles ctlCashTransactions.OnTransactionAdd
        RaiseEvent OnTransactionAdd(sAccountName)
    End Sub

    Private Sub ctlCashTransactions_OnTransactionDelete(ByVal sAccountName As String, ByVal nTransactionNumber As Integer) Handles ctlCashTransactions.OnTransactionDelete
        Dim eResult As MsgBoxResult

        ' Transaction number 0 defines the opening balance and is refused before any confirmation
        ' is asked.
        If nTransactionNumber = 0 Then
            MsgBox(TL("You cannot delete the transaction defining the opening balance on the account."), MsgBoxStyle.OkOnly, TL("Transaction Cancellation Denied"))
            Exit Sub
        End If
        eResult = MsgBox(TL("Are you sure you want to delete the selected transaction?"), MsgBoxStyle.YesNo, TL("Confirm Transaction Cancellation"))

        If eResult = MsgBoxResult.Yes Then
            RaiseEvent OnTransactionDelete(sAccountName, nTransactionNumber)
        End If
    End Sub

    Private Sub ctlCashTransactions_OnTransactionEdit(ByVal sAccountName As String, ByVal nTransactionNumber As Integer) Handles ctlCashTransactions.OnTransactionEdit
        RaiseEvent OnTransactionEdit(sAccountName, nTransactionNumber)
    End Sub

    ''' <summary>
    ''' Cancelling all orders of an account is raised only after the user confirms.
    ''' </summary>
    Private Sub ctlOpenOrders_OnCancelAllOrdersByAcct(ByVal sAccountName As String) Handles ctlOpenOrders.OnCancelAllOrdersByAcct
        Dim eResult As MsgBoxResult

        eResult = MsgBox(TL("Are you sure you want to cancel all orders under account: '%1'?", sAccountName), MsgBoxStyle.YesNo, TL("Confirm Order Cancellation"))

        If eResult = MsgBoxResult.Yes Then
            RaiseEvent OnCancelAllOrdersByAcct(sAccountName)
        End If
    End Sub

    ''' <summary>
    ''' A single order cancel is confirmed before it is raised; edits, placements and history
    ''' deletes below are passed through without asking.
    ''' </summary>
    Private Sub ctlOpenOrders_OnCancelOrder(ByVal sOrderNumber As String) Handles ctlOpenOrders.OnCancelOrder
        Dim eResult As MsgBoxResult

        eResult = MsgBox(TL("Are you sure you want to cancel the selected order?"), MsgBoxStyle.YesNo, TL("Confirm Order Cancellation"))

        If eResult = MsgBoxResult.Yes Then
            RaiseEvent OnCancelOrder(sOrderNumber)
        End If
    End Sub

    Private Sub ctlHistOrders_OnDeleteOrder(ByVal sOrderNumber As String) Handles ctlHistOrders.OnDeleteOrder
        RaiseEvent OnDeleteOrder(sOrderNumber)
    End Sub

    Private Sub ctlOpenOrders_OnEditOrder(ByVal sOrderNumber As String) Handles ctlOpenOrders.OnEditOrder
        RaiseEvent OnEditOrder(sOrderNumber)
    End Sub

    Private Sub ctlOpenOrders_OnPlaceOrder(ByVal sAccountName As String) Handles ctlOpenOrders.OnPlaceOrder
        RaiseEvent OnPlaceOrder(sAccountName)
    End Sub

    ''' <summary>
    ''' Closing every open position, across all accounts, is confirmed before it is raised.
    ''' </summary>
    Private Sub ctlOpenPositions_OnCloseAllPositions() Handles ctlOpenPositions.OnCloseAllPositions
        Dim eResult As MsgBoxResult

        eResult = MsgBox(TL("Are you sure you want to close all open positions?"), MsgBoxStyle.YesNo, TL("Confirm Position Closure"))

        If eResult = MsgBoxResult.Yes Then
            RaiseEvent OnCloseAllPositions()
        End If
    End Sub

    ''' <summary>
    ''' Per-account close is confirmed; a single-position close below is passed through without a
    ''' prompt.
    ''' </summary>
    Private Sub ctlOpenPositions_OnCloseAllPositionsByAcct(ByVal sAccountName As String) Handles ctlOpenPositions.OnCloseAllPositionsByAcct
        Dim eResult As MsgBoxResult

        eResult = MsgBox(TL("Are you sure you want to close all positions under account: '%1'?", sAccountName), MsgBoxStyle.YesNo, TL("Confirm Position Closure"))

        If eResult = MsgBoxResult.Yes Then
            RaiseEvent OnCloseAllPositionsByAcct(sAccountName)
        End If
    End Sub

    Private Sub ctlOpenPositions_OnClosePosition(ByVal sAccountName As String, ByVal sManagerID As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As CallaRo.enuSymbolType) Handles ctlOpenPositions.OnClosePosition
        RaiseEvent OnClosePosition(sAccountName, sManagerID, sSymbol, sCountry, sExchange, nSymbolType)
    End Sub

    ''' <summary>
    ''' One handler serves both position controls; bHistorical carries which list the request came
    ''' from.
    ''' </summary>
    Private Sub ctlPositions_OnOpenPosition(ByVal sAccountName As String, ByVal bHistorical As Boolean) Handles ctlOpenPositions.OnOpenPosition, ctlHistPositions.OnOpenPosition
        RaiseEvent OnOpenPosition(sAccountName, bHistorical)
    End Sub

    Private Sub ctlPositions_OnEditPosition(ByVal oPosition As IPosition, ByVal bHistorical As Boolean) Handles ctlOpenPositions.OnEditPosition, ctlHistPositions.OnEditPosition
        RaiseEvent OnEditPosition(oPosition, bHistorical)
    End Sub

    Private Sub ctlPositions_OnPositionRemoved(ByVal oPosition As IPosition, ByVal bHistorical As Boolean, bConfirm As Boolean) Handles ctlOpenPositions.OnPositionRemoved, ctlHistPositions.OnPositionRemoved
        RaiseEvent OnPositionRemoved(oPosition, bHistorical, bConfirm)
    End Sub

    ''' <summary>
    ''' Both position controls route updates here, distinguished only by bHistorical.
    ''' </summary>
    Private Sub ctlPositions_OnHistoricalPositionUpdated(ByVal oPosition As IPosition, ByVal bHistorical As Boolean) Handles ctlOpenPositions.OnPositionUpdated, ctlHistPositions.OnPositionUpdated
        RaiseEvent OnPositionUpdated(oPosition, bHistorical)
    End Sub

    ''' <summary>
    ''' Shared by all four order and position lists so charting requests take one path.
    ''' </summary>
    Private Sub Event_OnChartSymbol(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) Handles ctlOpenPositions.OnChartSymbol, ctlOpenOrders.OnChartSymbol, ctlHistPositions.OnChartSymbol, ctlHistOrders.OnChartSymbol
        ' Options are charted by their underlying: the text before the first space becomes the
        ' symbol and the type becomes stock. Example: "XYZ 123" becomes "XYZ" with secStock.
        If nSymbolType = enuSymbolType.secOption Then
            ' An option symbol without a space has no underlying part to extract, so nothing is
            ' raised and the cursor is not changed.
            If sSymbol.Contains(" ") = False Then
                Exit Sub
            End If
            sSymbol = sSymbol.Substring(0, sSymbol.IndexOf(" "c))
            nSymbolType = enuSymbolType.secStock
        End If

        ' The busy cursor covers the subscriber's work, and Finally resets it even if that work
        ' throws.
        goMouse.Busy()

        Try
            RaiseEvent OnChartSymbol(sAccountName, sSymbol, sCountry, sExchange, nSymbolType)
        Finally
            goMouse.Done()
        End Try
    End Sub

    Private Sub tabBrokerAreas_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabBrokerAreas.SelectedIndexChanged
        ' Selecting the equity tab recalculates equity for the account in the combo box, if one is
        ' selected; selecting the history tab moves focus into that list.
        If tabBrokerAreas.SelectedTab Is tpEquityCurveInfo AndAlso cmbAccount.SelectedIndex >= 0 Then 'open the equity curve tab
            ' Combo items are the account names themselves, so the item text is the account name.
            Dim sAccountName As String = cmbAccount.SelectedItem.ToString

            goMouse.Busy()

            Try
                RaiseEvent OnCalculateEquity(sAccountName)
            Finally
                goMouse.Done()
            End Try
        ElseIf tabBrokerAreas.SelectedIndex = 4 Then 'open the hist positions
            ctlHistPositions.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Must be called before the form is first shown: it creates the account map, stores the parent
    ''' handle, sets up every list control and removes tab pages this broker does not support.
    ''' </summary>
    Public Sub Initialize(ByVal bVirtualBroker As Boolean, ByVal bTranscend As Boolean, ByVal bGXIB As Boolean, ByVal bTradeKing As Boolean, ByVal oBroker As IBrokerClient, ByVal oTradePlanManager As ITradePlanManager, ByVal oOTUtility As IOTUtility, ByVal nParentHandle As Integer)
        ' One INI object is shared by the control setup calls and the form position restore, then
        ' disposed at the end of this method.
        Dim oIni As New PelviLix.CIni(QuariRex.CDBUtils.BrokerageDBPath, QuariRex.CDBUtils.INITableName)

        ' A fresh map and a cleared combo drop any accounts from a previous Initialize, keeping
        ' the two in step.
        mcolAccounts = New SortedList(Of String, String)
        mnParentHandle = nParentHandle

        ' Virtual brokers have no account numbers, so the number labels are hidden.
        lblNumber.Visible = Not bVirtualBroker
        lblNumberValue.Visible = Not bVirtualBroker

        cmbAccount.Items.Clear()

        ' ctlAccounts receives the broker type flags instead of the INI object; only the
        ' open-positions control gets the broker and trade plan services.
        ctlAccounts.Initialize(bVirtualBroker, bTranscend, bGXIB, bTradeKing)
        ctlOpenOrders.Initialize(oIni, bVirtualBroker)
        ctlHistOrders.Initialize(oIni, bVirtualBroker)
        ctlCashTransactions.Initialize(oIni, bVirtualBroker)
        ctlOpenPositions.Initialize(oIni, oBroker, oTradePlanManager, oOTUtility, bVirtualBroker)
        ctlHistPositions.Initialize(oIni, bVirtualBroker)

        Call oIni.RestoreFormPosition(Me, Me.Location, Me.Size)
        oIni.Dispose()

        If bTranscend = True Then
            tpHistPositionInfo.Text = TL("Closed Positions")
        Else
            tpHistPositionInfo.Text = TL("Position History")
        End If
        ' The equity curve tab is kept only for paper-based brokers;
        ' cmbAccount_SelectedIndexChanged checks for its presence before recalculating.
        If oBroker.PaperBased = False Then
            tabBrokerAreas.TabPages.Remove(tpEquityCurveInfo)
        End If
        ' Cash transactions are not shown for virtual brokers or when bTranscend is set.
        If bVirtualBroker = True OrElse bTranscend = True Then
            tabBrokerAreas.TabPages.Remove(tpCashTransInfo)
        End If
    End Sub

    ''' <summary>
    ''' Saves state before setting mbShutdown; only with the flag set does the Closing handler let
    ''' Close destroy the form.
    ''' </summary>
    Public Sub Shutdown()
        Call Terminate()

        mbShutdown = True

        MyBase.Close()
    End Sub

    ''' <summary>
    ''' Each Show method selects its tab first so the window appears already on that page.
    ''' </summary>
    Public Sub ShowAccountInfo()
        tabBrokerAreas.SelectedTab = tpAccountInfo
        Me.Show()
    End Sub

    Public Sub ShowPositionInfo()
        tabBrokerAreas.SelectedTab = tpOpenPositionInfo
        Me.Show()
    End Sub

    Public Sub ShowOrderInfo()
        tabBrokerAreas.SelectedTab = tpOpenOrderInfo
        Me.Show()
    End Sub

    ''' <summary>
    ''' Shows a broker message to the user as an information box.
    ''' </summary>
    Public Sub ShowError(ByVal sError As String)
        MsgBox(sError, MsgBoxStyle.Information, TL("Portfolio Message"))
    End Sub

    ''' <summary>
    ''' Lets each list control save its settings into one shared INI object, then stores the window
    ''' position; the accounts and equity controls are not given the INI here.
    ''' </summary>
    Private Sub Terminate()
        Dim oIni As New PelviLix.CIni(QuariRex.CDBUtils.BrokerageDBPath, QuariRex.CDBUtils.INITableName)

        Call ctlOpenOrders.Terminate(oIni)
        Call ctlHistOrders.Terminate(oIni)
        Call ctlOpenPositions.Terminate(oIni)
        Call ctlHistPositions.Terminate(oIni)
        Call ctlCashTransactions.Terminate(oIni)
        Call oIni.SaveFormPosition(Me)
        oIni.Dispose()

    End Sub


#Region "account interface"
    ''' <summary>
    ''' Loads a whole account collection, then applies its default account, if any, as the current
    ''' selection.
    ''' </summary>
    Public Sub AccountsAdded(ByVal colAccounts As IAccountCollection)
        Dim oAccount As IAccount

        ' Suppresses OnAccountChanged while AccountAdded rebuilds the combo once per account;
        ' Finally clears the flag even if an add throws.
        mbAccountChangedProgramatically = True
        Try
            For Each oAccount In colAccounts.Accounts
                Call AccountAdded(oAccount)
            Next
        Finally
            mbAccountChangedProgramatically = False
        End Try

        ' With the flag cleared, the selection made inside AccountDefaultChanged runs the combo
        ' handler, which raises OnAccountChanged once for the default account.
        If colAccounts.DefaultAccount Is Nothing = False Then
            Call AccountDefaultChanged(colAccounts.DefaultAccount)
            cmbAccount.SelectedIndex = mcolAccounts.IndexOfKey(colAccounts.DefaultAccount.AccountName)
        End If
    End Sub

    ''' <summary>
    ''' Adds one account to the map and rebuilds the combo list from the sorted names.
    ''' </summary>
    Public Sub AccountAdded(ByVal oAccount As IAccount) Implements IAccountEventsNotify.AccountAdded
        Dim colAccounts As List(Of String)

        colAccounts = New List(Of String)

        ' A name already present is not added again, so the first account number stored for that
        ' name is kept.
        If mcolAccounts.ContainsKey(oAccount.AccountName) = False Then
            Call mcolAccounts.Add(oAccount.AccountName, oAccount.AccountNumber)
        End If

        ' The combo is rebuilt from the map keys sorted with the same default comparer, keeping
        ' combo index equal to map index; clearing the items also drops the current selection.
        colAccounts.AddRange(mcolAccounts.Keys)
        colAccounts.Sort()

        cmbAccount.Items.Clear()
        cmbAccount.Items.AddRange(colAccounts.ToArray)

        ' Deleting is allowed only while more than one account exists, so the last account cannot
        ' be removed through ctlAccounts.
        Call ctlAccounts.EnableDelete(mcolAccounts.Count > 1)

        ' Refreshes the account details and number labels if this account is the one ctlAccounts
        ' is showing.
        Call AccountUpdated(oAccount)
    End Sub

    ''' <summary>
    ''' Switches every tab control to the given account, then moves the combo to its name; IndexOf
    ''' returns -1 for a missing name, which clears the selection.
    ''' </summary>
    Private Sub AccountDefaultChanged(ByVal oAccount As IAccount) Implements IAccountEventsNotify.AccountDefaultChanged
        Call ctlAccounts.ChangeAccount(oAccount)
        Call ctlCashTransactions.ChangeAccount(oAccount)
        Call ctlHistOrders.ChangeAccount(oAccount)
        Call ctlHistPositions.ChangeAccount(oAccount)
        Call ctlOpenOrders.ChangeAccount(oAccount)
        Call ctlOpenPositions.ChangeAccount(oAccount)
        Call ctlEquityCurve.ChangeAccount(oAccount)

        cmbAccount.SelectedIndex = cmbAccount.Items.IndexOf(oAccount.AccountName)
    End Sub

    ''' <summary>
    ''' Drops the account from the map and combo, keeps the previous selection when that account
    ''' still exists, and purges its rows from every list control.
    ''' </summary>
    Private Sub CallaRo_IAccountEventsNotify_AccountRemoved(ByVal oAccount As IAccount) Implements IAccountEventsNotify.AccountRemoved
        Dim colAccounts As List(Of String)
        Dim sAccountName As String

        colAccounts = New List(Of String)
        If mcolAccounts.ContainsKey(oAccount.AccountName) = True Then
            Call mcolAccounts.Remove(oAccount.AccountName)
        End If

        ' Read before the combo is cleared, since clearing resets the selection.
        sAccountName = TryCast(cmbAccount.SelectedItem, String)

        colAccounts.AddRange(mcolAccounts.Keys)
        colAccounts.Sort()

        cmbAccount.Items.Clear()
        cmbAccount.Items.AddRange(colAccounts.ToArray)

        ' If the removed account was the one selected, or nothing was selected, the first
        ' remaining account is selected; with no accounts left, nothing is selected.
        If cmbAccount.Items.Count > 0 Then
            If sAccountName Is Nothing OrElse sAccountName.Length <= 0 OrElse mcolAccounts.ContainsKey(sAccountName) = False Then
                cmbAccount.SelectedIndex = 0
            Else
                cmbAccount.SelectedItem = sAccountName
            End If
        End If

        Call ctlAccounts.EnableDelete(mcolAccounts.Count > 1)

        ' Labels are refreshed only if ctlAccounts still shows the removed account, as
        ' AccountUpdated compares names first.
        Call AccountUpdated(oAccount)

        Call ctlAccounts.EnableDelete(mcolAccounts.Count > 1)
        ' Rows belonging to the removed account are removed from every list that holds
        ' account-specific data.
        Call ctlOpenOrders.RemoveByAccount(oAccount.AccountName)
        Call ctlHistOrders.RemoveByAccount(oAccount.AccountName)
        Call ctlOpenPositions.RemoveByAccount(oAccount.AccountName)
        Call ctlHistPositions.RemoveByAccount(oAccount.AccountName)
        Call ctlCashTransactions.RemoveByAccount(oAccount.AccountName)
    End Sub

    ''' <summary>
    ''' Applies an account update only when it matches the account shown in ctlAccounts, compared
    ''' without regard to case, so "alpha" matches "Alpha".
    ''' </summary>
    Private Sub AccountUpdated(ByVal oAccount As IAccount) Implements IAccountEventsNotify.AccountUpdated
        If StrComp(ctlAccounts.AccountName, oAccount.AccountName, CompareMethod.Text) = 0 Then
            Call ctlAccounts.UpdateAccount(oAccount)
            Call ctlCashTransactions.UpdateAccount(oAccount)

            ' An empty account number blanks both labels instead of showing a caption with no
            ' value.
            If oAccount.AccountNumber.Length > 0 Then
                lblNumber.Text = "Number:"
                lblNumberValue.Text = oAccount.AccountNumber
            Else
                lblNumber.Text = ""
                lblNumberValue.Text = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' Switches all seven tab controls to the account without touching the combo box selection,
    ''' unlike AccountDefaultChanged.
    ''' </summary>
    Public Sub AccountChanged(ByVal oAccount As IAccount) Implements IAccountEventsNotify.AccountChanged
        Call ctlAccounts.ChangeAccount(oAccount)
        Call ctlCashTransactions.ChangeAccount(oAccount)
        Call ctlOpenOrders.ChangeAccount(oAccount)
        Call ctlHistOrders.ChangeAccount(oAccount)
        Call ctlOpenPositions.ChangeAccount(oAccount)
        Call ctlHistPositions.ChangeAccount(oAccount)
        Call ctlEquityCurve.ChangeAccount(oAccount)
    End Sub

    ''' <summary>
    ''' Only the equity control reacts; recalculation itself is requested through OnCalculateEquity.
    ''' </summary>
    Public Sub EquityCurveUpdated(ByVal oAccount As IAccount) Implements IAccountEventsNotify.EquityCurveUpdated
        Call ctlEquityCurve.UpdateEquityCurve(oAccount)
    End Sub

    ''' <summary>
    ''' All three notify interfaces report the form's Name.
    ''' </summary>
    Private ReadOnly Property IAccountEventsNotify_Name As String Implements IAccountEventsNotify.Name
        Get
            Return MyBase.Name
        End Get
    End Property
#End Region '#Region "account interface"


#Region "orders interface"
    ''' <summary>
    ''' Bulk loaders used by the host to fill the open and historical order lists.
    ''' </summary>
    Public Sub OpenOrdersAdded(ByVal colOpenOrders As IOrderCollection)
        Call ctlOpenOrders.AddOpenOrders(colOpenOrders)
    End Sub

    Public Sub HistOrdersAdded(ByVal colHistOrders As IOrderCollection)
        Call ctlHistOrders.AddHistOrders(colHistOrders)
    End Sub

    Private ReadOnly Property IOrderEventsNotify_Name As String Implements IOrderEventsNotify.Name
        Get
            Return MyBase.Name
        End Get
    End Property

    ''' <summary>
    ''' An acknowledged order is added as a new open-order row.
    ''' </summary>
    Private Sub IOrderEventsNotify_OrderAcknowledged(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderAcknowledged
        Call ctlOpenOrders.AddOpenOrder(oOrder)
    End Sub

    Private Sub IOrderEventsNotify_OrderExecuting(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderExecuting
    End Sub

    ''' <summary>
    ''' Execution, replace results and submission all refresh the order's existing row in the
    ''' open-orders list.
    ''' </summary>
    Private Sub IOrderEventsNotify_OrderExecuted(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderExecuted
        Call ctlOpenOrders.UpdateOpenOrder(oOrder)
    End Sub


    Private Sub IOrderEventsNotify_OrderReplacePlaced(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderReplacePlaced
        Call ctlOpenOrders.UpdateOpenOrder(oOrder)
    End Sub

    Private Sub IOrderEventsNotify_OrderReplaceRejected(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderReplaceRejected
        Call ctlOpenOrders.UpdateOpenOrder(oOrder)
    End Sub

    ''' <summary>
    ''' Public counterpart to OrderAcknowledged, letting the host add a placed order directly to the
    ''' open-orders list.
    ''' </summary>
    Public Sub OrderPlaced(ByVal oOrder As IOrder)
        Call ctlOpenOrders.AddOpenOrder(oOrder)
    End Sub

    ''' <summary>
    ''' Removal from history goes to the history list, while OrderRemoved below affects only the
    ''' open-orders list.
    ''' </summary>
    Public Sub OrderHistoryRemoved(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderHistoryRemoved
        Call ctlHistOrders.RemoveOrder(oOrder)
    End Sub

    Private Sub IOrderEventsNotify_OrderRemoved(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderRemoved
        Call ctlOpenOrders.RemoveOpenOrder(oOrder)
    End Sub

    Private Sub IOrderEventsNotify_OrderSubmitted(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderSubmitted
        Call ctlOpenOrders.UpdateOpenOrder(oOrder)
    End Sub

    Private Sub IOrderEventsNotify_OrderSubmissionError(ByVal oOrder As IOrder, ByVal sError As String) Implements IOrderEventsNotify.OrderSubmissionError
    End Sub

    Private Sub IOrderEventsNotify_OrderHistoryAdded(ByVal oOrder As IOrder) Implements IOrderEventsNotify.OrderHistoryAdded
        Call ctlHistOrders.AddHistOrder(oOrder)
    End Sub
#End Region

#Region "position interface"
    ''' <summary>
    ''' Bulk loaders used by the host to fill the open and historical position lists.
    ''' </summary>
    Public Sub OpenPositionsAdded(ByVal colOpenPositions As IPositionCollection)
        Call ctlOpenPositions.AddOpenPositions(colOpenPositions)
    End Sub

    Public Sub HistPositionsAdded(ByVal colHistPositions As IPositionHistCollection)
        Call ctlHistPositions.AddHistPositions(colHistPositions)
    End Sub

    ''' <summary>
    ''' Open-position notifications go to the open list; the history notifications below go to the
    ''' history list.
    ''' </summary>
    Private Sub IPositionEventsNotify_PositionAdded(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionAdded
        Call ctlOpenPositions.AddOpenPosition(oPosition)
    End Sub

    Private Sub IPositionEventsNotify_PositionRemoved(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionRemoved
        Call ctlOpenPositions.RemoveOpenPosition(oPosition)
    End Sub

    Private Sub IPositionEventsNotify_PositionUpdated(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionUpdated
        Call ctlOpenPositions.UpdateOpenPosition(oPosition)
    End Sub

    ''' <summary>
    ''' Profit and loss changes use the same refresh as any other position update.
    ''' </summary>
    Private Sub IPositionEventsNotify_PositionUpdatedPL(ByVal oPosition As IPosition) Implements IPositionEventsNotify.PositionUpdatedPL
        Call ctlOpenPositions.UpdateOpenPosition(oPosition)
    End Sub

    ''' <summary>
    ''' History additions, removals and updates go only to the historical positions list.
    ''' </summary>
    Private Sub IPositionEventsNotify_PositionHistoryAdded(oPosition As CallaRo.IPosition) Implements CallaRo.IPositionEventsNotify.PositionHistoryAdded
        Call ctlHistPositions.AddHistPosition(oPosition)
    End Sub

    Private Sub IPositionEventsNotify_PositionHistoryRemoved(oPosition As CallaRo.IPosition) Implements CallaRo.IPositionEventsNotify.PositionHistoryRemoved
        Call ctlHistPositions.RemoveHistPosition(oPosition)
    End Sub

    Private Sub IPositionEventsNotify_PositionHistoryUpdated(oPosition As CallaRo.IPosition) Implements CallaRo.IPositionEventsNotify.PositionHistoryUpdated
        Call ctlHistPositions.UpdateHistPosition(oPosition)
    End Sub

    Private ReadOnly Property IPositionEventsNotify_Name As String Implements IPositionEventsNotify.Name
        Get
            Return MyBase.Name
        End Get
    End Property

#End Region

End Class
