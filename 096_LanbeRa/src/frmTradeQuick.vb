' The form is a quick-trade window built around one trade plan. A host passes in the plan,
' position manager and data source through SetTradeInfo, the embedded ctlOrderQuick edits the
' plan's order, and Submit checks that order and raises OnSubmitOrder for the host to act on. The
' form registers with the data manager as an IOTDataNotify listener, so NotifyTick can show last,
' bid and ask prices for either the underlying symbol or a chosen option contract. A user close
' becomes a hide plus OnSessionClosed; only Shutdown sets the flag that lets the form really close
' and save its settings. Preferences are read from and written to the "Brokerage Options" section
' of the brokerage INI table.
Imports BelleTec
Imports QuariRex
Imports CallaRo
Imports PelviLix
Imports System.Globalization
Imports System.Threading

''' <summary>
''' Implements IOTDataNotify so the data manager it registers with in Initialize and SetTradeInfo
''' can call NotifyBars, NotifyChange and NotifyTick on it.
''' </summary>
Public Class frmTradeQuick
    Inherits CallaRo.frmBase
    Implements CallaRo.IOTDataNotify

    ''' <summary>
    ''' Raised when ctlOrderQuick reports a new symbol, and carries the account currently selected
    ''' in cmbAccounts.
    ''' </summary>
    Public Event OnSymbolChange(oSymbol As CallaRo.LandeBex, sAccount As String)
    ''' <summary>
    ''' Raised only from cmdSubmit_Click, after every check passes and any confirmation is accepted;
    ''' mbPlanProcessing is True while handlers run.
    ''' </summary>
    Public Event OnSubmitOrder(oDP As CallaRo.CNSDPBase)
    ''' <summary>
    ''' Raised when the user closes the form while Shutdown has not been called; the form is only
    ''' hidden, not destroyed.
    ''' </summary>
    Public Event OnSessionClosed()
    ''' <summary>
    ''' The ByRef nError and sError parameters let a handler hand a validation result back to the
    ''' code that raises the event.
    ''' </summary>
    Public Event OnValidateTradePlan(oTradePlan As CallaRo.ITradePlan, oOrderSupport As CallaRo.IOrderSupport, ByRef nError As CallaRo.ITradePlan.enuValidationError, ByRef sError As String)
    ''' <summary>
    ''' The enuTradeInterface value tells handlers which window the View menu item asked for, and
    ''' moDP goes with it.
    ''' </summary>
    Public Event OnViewTradeManager(nTradeInterface As modBrokerageUtility.enuTradeInterface, oDP As CNSDPBase)


    ''' <summary>
    ''' Supplies the main window handle in Load, chart refreshes, the indicator library for
    ''' confirmation, and the periodicity and compression used when no plan is loaded.
    ''' </summary>
    Private moOTUtility As CallaRo.IOTUtility
    Private moOrderSupport As CallaRo.IOrderSupport
    ''' <summary>
    ''' Stored from Initialize as passed.
    ''' </summary>
    Private mcolStops As SortedList
    ''' <summary>
    ''' Nothing means no symbol is loaded; Submit, GetValues, the SymbolMatch overloads and the
    ''' periodicity properties all check for this.
    ''' </summary>
    Private moTradePlan As CallaRo.ITradePlan
    Private moSymbol As LandeBex
    ''' <summary>
    ''' Data source for the loaded symbol; NotifyTick compares Key(moDP) against incoming ticks, and
    ''' option-chain prices are read from it.
    ''' </summary>
    Private moDP As CNSDPBase
    Private moPositionMgr As CallaRo.IPositionManager
    Private moDataMgr As CallaRo.IDataManager
    ''' <summary>
    ''' Set by the full SetTradeInfo overload and passed to ExtendPlan when the plan must be
    ''' extended.
    ''' </summary>
    Private moOption As CallaRo.IOption
    ''' <summary>
    ''' Set by SetTradeInfo(oOption); when not Nothing, NotifyTick shows this contract's chain
    ''' prices instead of the underlying's.
    ''' </summary>
    Private moOptionOrder As CallaRo.IOption
    ''' <summary>
    ''' When True, the Option Finder menu item stays disabled.
    ''' </summary>
    Private mbHasActiveTrade As Boolean
    ''' <summary>
    ''' mnStep and mnCondition record the step and condition the order control was last pointed at,
    ''' exposed through Step and Condition.
    ''' </summary>
    Private mnStep As Integer
    Private mnCondition As Integer
    ''' <summary>
    ''' Handed to ctlOrderQuick.SetOrder each time an order is loaded.
    ''' </summary>
    Private mnAdvisor As Integer
    ''' <summary>
    ''' The worker thread calls SetOptionsUI through this delegate with Me.Invoke, because controls
    ''' may only be touched on the thread that created them.
    ''' </summary>
    Private Delegate Sub SetOptionsUIDelegate(bOptionSupport As Boolean)
    Private moSetOptionsUIDelegate As SetOptionsUIDelegate
    'Flag for when form is setting the trade plan with null options. This prevents updates to the option chain without order resolution.
    Private mbPlanProcessing As Boolean
    'Flag for when app is going down
    Private mbShutdown As Boolean

    Protected Overrides Sub TranslateForm()
        'Set the caption
        Me.Text = TL("Quick Trade")
        'Translate controls
        lblAccount.Text = TL("Account:")
        cmdSubmit.Text = TL("&Submit")

        'Tooltips
        ttMain.SetToolTip(cmbAccounts, TL("Select the account for orders to be placed under."))
    End Sub

    ''' <summary>
    ''' Initialize must run before the form is shown, because this handler reads
    ''' moOTUtility.MainHandle. The handler restores saved placement and the keep-on-desktop choice,
    ''' then puts focus in the symbol box when no plan is loaded.
    ''' </summary>
    Private Sub frmTradeQuick_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Opened on the brokerage database INI table and disposed as soon as both values are
        ' restored.
        Dim oIni As New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)

        'Set the parent window of this window to the main window
        CFormUtils.SetParentWindow(moOTUtility.MainHandle, MyBase.Handle.ToInt32())

        'Get the "Keep on Desktop" option
        chkKeepOnDesktop.Checked = oIni.LoadData("Brokerage Options", "Keep On Desktop", chkKeepOnDesktop.Checked)

        'Restore the form location
        oIni.RestoreFormPosition(Me, MyBase.Location, MyBase.Size)

        'Cleanup
        oIni.Dispose()

        'Set focus to 1st control

        ctlOrderQuick.Focus()
        'Set focus to order quick
        If moTradePlan Is Nothing Then
            ' With a plan already loaded, focus stays on the order control instead of the symbol
            ' box.
            ctlOrderQuick.txtOrderSymbol.Focus()
        End If

        'Make sure form is visible
        MyBase.ShowInTaskbar = True
    End Sub

    ''' <summary>
    ''' Unless mbShutdown is set, the close is cancelled, so the same instance is kept and can be
    ''' shown again with its plan and data registration intact. Only a close that comes from
    ''' Shutdown saves settings and stops the positions control.
    ''' </summary>
    Private Sub frmTradeQuick_FormClosing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.FormClosing
        Dim oIni As CIni
        'Allow a close only if we are shuttingdown the DP
        e.Cancel = Not mbShutdown
        If e.Cancel Then
            'Hide Form
            Me.Hide()
            'First thing fire off the session closed event so we don't have to wait for form to fully close. This can help prevent the form from gaining focus accidently during this time.
            RaiseEvent OnSessionClosed()
        Else
            ' Save the form location for the next time
            oIni = New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)
            ' Saved with the same section and key that Load reads, so the choice survives
            ' restarts.
            oIni.SaveData("Brokerage Options", "Keep On Desktop", chkKeepOnDesktop.Checked)
            oIni.SaveFormPosition(Me, MyBase.Name)
            oIni.Dispose()

            ' The positions control is stopped only on a real close; SetTradeInfo stops and
            ' restarts it each time a plan is loaded.
            ctlTradePositions.Terminate()
        End If


    End Sub

    ''' <summary>
    ''' Pushes the newly chosen account into the plan, if any, and into the order control, then asks
    ''' the trade plan manager to recalculate the quick trade for moDP. The plan's AccountName is
    ''' set before UpdateQuickTrade so the recalculation sees the new account. A negative index,
    ''' meaning no selection, does nothing.
    ''' </summary>
    Private Sub cmbAccounts_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbAccounts.SelectedIndexChanged
        Dim sAccount As String
        Dim bHasTradePlan As Boolean

        If cmbAccounts.SelectedIndex >= 0 Then
            ' Items are the account-name strings added by InitAccounts.
            sAccount = cmbAccounts.Items(cmbAccounts.SelectedIndex)
            bHasTradePlan = moTradePlan IsNot Nothing
            If bHasTradePlan Then
                moTradePlan.AccountName = sAccount
            End If
            'Pass in the new account name to the order quick
            ctlOrderQuick.UpdateAccount(sAccount)
            If bHasTradePlan Then
                'Change the quick trador pnl to be calculating for the new account.
                goBrokerManager.TradePlanManager.UpdateQuickTrade(moDP)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Runs a chain of checks in order: a plan is loaded, the typed symbol matches the loaded one,
    ''' the order is not a stock order on an index, the plan quantity is above zero, and the order
    ''' validates. The first failure shows a message and nothing is submitted.
    ''' </summary>
    Private Sub cmdSubmit_Click(sender As Object, e As EventArgs) Handles cmdSubmit.Click
        Dim nError As ITradePlan.enuValidationError = ITradePlan.enuValidationError.ValidationErrNone
        Dim sError As String
        Dim oTPOrder As ITradePlanOrder

        If moTradePlan IsNot Nothing Then
            ' IsSymbolMatched guards against text typed in the symbol box but not yet loaded with
            ' Enter.
            If ctlOrderQuick.IsSymbolMatched Then

                'Validate all orders
                oTPOrder = moTradePlan.Steps(0).Conditions(0).Orders(0)

                ' The order checked is the first order of the first condition of step 0. For
                ' example, a Stock order class on an index symbol type is rejected, while an
                ' option order on that index passes this test.
                If Not (oTPOrder.OrderClass = IOrder.enuOrderClass.Stock AndAlso moDP.SymbolType = enuSymbolType.enuSymbolTypeIndex) Then
                    If moTradePlan.InitialQuantity > 0 Then
                        ' On failure, sError holds the text shown in the message box below.
                        If oTPOrder.ValidateOrder(0, 0, 1, sError) Then
                            'Check if we show trade confirm again
                            Dim oIni As New CIni(CDBUtils.BrokerageDBPath(), CDBUtils.INITableName())
                            ' Defaults to True, so the confirmation dialog appears unless the user
                            ' opted out.
                            Dim bUseTradeConfirm As Boolean = oIni.LoadData("Brokerage Options", "Use Trade Confirmation", True)

                            oIni.Dispose()

                            If bUseTradeConfirm Then
                                Dim Form As New frmTradeConfirm
                                Dim result As DialogResult
                                Dim bDontShowAgain As Boolean

                                ' The dialog is given the plan, the position information from
                                ' CTradePlanUtils as an array, the data source and the indicator
                                ' library.
                                Form.Initialize(moTradePlan, CTradePlanUtils.GetPositionInfo(moTradePlan, moDP).ToArray, moDP, moOTUtility.IndicatorLib)
                                result = Form.ShowDialog(Me)

                                ' Any result other than OK cancels the whole submit, so
                                ' OnSubmitOrder is not raised.
                                If result <> Windows.Forms.DialogResult.OK Then
                                    Form.Dispose()
                                    Return
                                Else
                                    Form.GetValues(bDontShowAgain)
                                    Form.Dispose()
                                    ' Ticking "don't show again" saves False under the key read
                                    ' above, and the settings dialog can turn it back on.
                                    If bDontShowAgain Then
                                        'Save setting for trade confirm
                                        oIni = New CIni(CDBUtils.BrokerageDBPath(), CDBUtils.INITableName())
                                        oIni.SaveData("Brokerage Options", "Use Trade Confirmation", False)
                                        oIni.Dispose()
                                    End If
                                End If
                            End If

                            CLogUtils.LogIt(String.Format("Quick Trade Submit click: {0}", moTradePlan.Symbol))

                            Me.DialogResult = DialogResult.OK

                            'Hide form
                            If Not chkKeepOnDesktop.Checked Then
                                ' The form is hidden before the event so it is out of the way
                                ' while handlers work. Close afterwards goes through FormClosing,
                                ' which, unless Shutdown was called, cancels, hides again and
                                ' raises OnSessionClosed.
                                Me.Hide()
                            End If

                            ' The flag stays True across the event, is readable through
                            ' PlanProcessing, and is cleared in Finally even when a handler
                            ' throws.
                            mbPlanProcessing = True
                            Try
                                RaiseEvent OnSubmitOrder(moDP)
                            Finally
                                mbPlanProcessing = False
                            End Try
                            If Not chkKeepOnDesktop.Checked Then
                                Me.Close()
                            End If

                            ' Runs only when submit proceeds and the form was not closed; moDP
                            ' must still be set here so the control can be reset to the same
                            ' symbol for another order.
                            ctlOrderQuick.Reset(moDP.Symbol, moDP.SymbolType)
                        Else
                            MsgBox(sError, MsgBoxStyle.Information, TL("Invalid Order"))
                        End If
                    Else
                        MsgBox(TL("You must have a quantity set before submitting this order."), MsgBoxStyle.Information, TL("Invalid Order"))
                    End If
                Else
                    MsgBox(TL("Orders directly on an index symbol are not supported."), MsgBoxStyle.Information, TL("Invalid Order"))
                End If
            Else
                MsgBox(TL("The symbol entered for the order does not match the symbol loaded, please hit the Enter key in the symbol textbox to load the symbol you desire."), MsgBoxStyle.Information, TL("Invalid Symbol"))
            End If
        Else
            MsgBox(TL("Please enter a valid symbol to trade."), MsgBoxStyle.Information, TL("Invalid Symbol"))
        End If
    End Sub

    ''' <summary>
    ''' The four View handlers are attached with AddHandler in CreateMainMenu because the menu is
    ''' built at run time; each passes a different enuTradeInterface value with the current data
    ''' source.
    ''' </summary>
    Private Sub mnuViewTradeManager_Click(sender As Object, e As EventArgs)
        RaiseEvent OnViewTradeManager(enuTradeInterface.TradeManager, moDP)
    End Sub

    Private Sub mnuViewTradePlan_Click(sender As Object, e As EventArgs)
        RaiseEvent OnViewTradeManager(enuTradeInterface.TradePlan, moDP)
    End Sub

    Private Sub mnuViewTradeLog_Click(sender As Object, e As EventArgs)
        RaiseEvent OnViewTradeManager(enuTradeInterface.TradeLog, moDP)
    End Sub

    Private Sub mnuViewOptionFinder_Click(sender As Object, e As EventArgs)
        RaiseEvent OnViewTradeManager(enuTradeInterface.OptionFinder, moDP)
    End Sub

    ''' <summary>
    ''' Loads five defaults, each with a fallback, asks order support which times in force Market
    ''' orders allow for the active symbol type, and shows the settings dialog. All five values are
    ''' saved back, enums as integers, only when the dialog returns OK.
    ''' </summary>
    Private Sub mnuSettings_Click(sender As Object, e As EventArgs)
        Dim oIni As New CIni(CDBUtils.BrokerageDBPath(), CDBUtils.INITableName())
        Dim Form As New frmTradeSettings
        Dim nTradeInterface As enuTradeInterface = oIni.LoadData("Brokerage Options", "Default Trade Interface", CInt(enuTradeInterface.QuickTrade))
        Dim nOrderType As IOrder.enuOrderType = oIni.LoadData("Brokerage Options", "Default Order Type", CInt(IOrder.enuOrderType.Day_Cancel_After))
        Dim nNewOrderType As IOrder.enuOrderType = oIni.LoadData("Brokerage Options", "Default Order Type When Clicking", CInt(IOrder.enuOrderType.Market))
        Dim nTimeInForce As IOrder.enuTimeInForce = oIni.LoadData("Brokerage Options", "Default Order TIF", CInt(IOrder.enuTimeInForce.tifGoodUntilCancel))
        Dim result As DialogResult
        Dim bUseTradeConfirm As Boolean = oIni.LoadData("Brokerage Options", "Use Trade Confirmation", True)

        Dim arrTIFs() As IOrder.enuTimeInForce
        Dim arrOrderActions() As IOrder.enuOrderAction = Nothing
        Dim arrValues() As String = Nothing
        Dim bReordered As Boolean = False

        ' The outputs are filled by reference; only arrTIFs is passed on to the dialog.
        moOrderSupport.GetOrderTypeSupport(enuSymbolType.enuSymbolTypeActive, IOrder.enuOrderType.Market, arrOrderActions, arrValues, arrTIFs, bReordered)

        Form.Initialize(nTradeInterface, nOrderType, nNewOrderType, arrTIFs, nTimeInForce, bUseTradeConfirm, moOrderSupport.PaperBased)
        result = Form.ShowDialog(Me)
        If result = Windows.Forms.DialogResult.OK Then
            Form.GetValues(nTradeInterface, nOrderType, nNewOrderType, nTimeInForce, bUseTradeConfirm)
            'Save data
            oIni.SaveData("Brokerage Options", "Default Trade Interface", CInt(nTradeInterface))
            oIni.SaveData("Brokerage Options", "Default Order Type", CInt(nOrderType))
            oIni.SaveData("Brokerage Options", "Default Order Type When Clicking", CInt(nNewOrderType))
            oIni.SaveData("Brokerage Options", "Default Order TIF", CInt(nTimeInForce))
            oIni.SaveData("Brokerage Options", "Use Trade Confirmation", bUseTradeConfirm)
        End If
        ' The dialog and the INI object are disposed on both the OK and the cancel path.
        Form.Dispose()
        oIni.Dispose()
    End Sub

    ''' <summary>
    ''' Turns a selected position into a closing order in the order control's TPOrder. For example,
    ''' a position of -3 option contracts with Unit 100 gives 300 units; with a plan InitialQuantity
    ''' of 600 the QuantityPercent is 50, and the action is Cover because the quantity is not above
    ''' zero.
    ''' </summary>
    Private Sub ctlTradePositions_OnPositionSelected(oPosition As IPosition) Handles ctlTradePositions.OnPositionSelected
        Dim oTPOrder As ITradePlanOrder
        oTPOrder = ctlOrderQuick.TPOrder

        If oPosition.OptionContract Is Nothing Then
            oTPOrder.OrderClass = IOrder.enuOrderClass.Stock
        Else
            ' A Clone of the position's contract is assigned, not the position's own instance.
            oTPOrder.OptionContract = oPosition.OptionContract.Clone
            ' Set option chain settings based on the first record
            Dim bOptionITM As Boolean
            Dim nOptionExpiration As Integer
            Dim nOptionOffsetAmount As Integer
            Dim bUseWeeklyOptions As Boolean

            ' GetGenericTradePlanSettings fills the four values from the contract and the last
            ' record of moDP; they are applied, with OptionRoll reset to 0, only when it returns
            ' True.
            If GetGenericTradePlanSettings(oTPOrder.OptionContract, moDP, CTradePlanUtils.GetLastRec(moDP), bOptionITM, nOptionExpiration, nOptionOffsetAmount, bUseWeeklyOptions) Then
                oTPOrder.OptionITM = bOptionITM
                oTPOrder.OptionRoll = 0
                oTPOrder.OptionExpiration = nOptionExpiration
                oTPOrder.OptionOffsetAmount = nOptionOffsetAmount
                oTPOrder.UseWeeklyOptions = bUseWeeklyOptions
            End If

            ' A call contract gives OptionCall; any other contract gives OptionPut.
            If oTPOrder.OptionContract.Call = True Then
                oTPOrder.OrderClass = IOrder.enuOrderClass.OptionCall
            Else
                oTPOrder.OrderClass = IOrder.enuOrderClass.OptionPut
            End If
          
        End If

        'Calculate quantity percent we should start with.
        Dim fQuantity As Single = Math.Abs(oPosition.AggregateQuantity)

        'Adjust quantity for options.
        If oTPOrder.OrderClass = IOrder.enuOrderClass.OptionPut OrElse oTPOrder.OrderClass = IOrder.enuOrderClass.OptionCall Then
            ' For options the position count is in contracts, so it is scaled to units by the
            ' contract's Unit, or by 100 when no contract is set; for example, 2 contracts with
            ' Unit 100 give 200.
            If oTPOrder.OptionContract IsNot Nothing Then
                fQuantity = fQuantity * oTPOrder.OptionContract.Unit
            Else
                fQuantity = fQuantity * 100.0F
            End If
        End If

        ' The plan's InitialQuantity is derived from the position only when the control is on step
        ' 0 and the plan has no positive quantity yet; otherwise the existing quantity is kept.
        If ctlOrderQuick.Step = 0 AndAlso moTradePlan.InitialQuantity <= 0.0F Then
            'If position quantity is larger than the size of the trade plan adjust the initial quantity of the trade plan so they are compatible.
            moTradePlan.InitialQuantity = moTradePlan.DetermineInitialQuantity(fQuantity)
        End If

        ' Guards the division; if the plan quantity is still 0, QuantityPercent is left as it was.
        If moTradePlan.InitialQuantity <> 0 Then
            oTPOrder.QuantityPercent = fQuantity / moTradePlan.InitialQuantity * 100
        End If

        ' A long position (positive) gets Sell; zero or negative gets Cover.
        If oPosition.AggregateQuantity > 0 Then
            oTPOrder.OrderAction = IOrder.enuOrderAction.Sell
        Else
            oTPOrder.OrderAction = IOrder.enuOrderAction.Cover
        End If

        'Refresh underlying orderquick control.
        ctlOrderQuick.RefreshOrderData()

    End Sub

    Private Sub ctlTradePositions_OnLayoutUpdate() Handles ctlTradePositions.OnLayoutUpdate
        AdjustLayout()
    End Sub

    ''' <summary>
    ''' Reads cmbAccounts.SelectedItem, so an account must be selected, which InitAccounts arranges.
    ''' </summary>
    Private Sub ctlOrderQuick_OnSymbolChange(oSymbol As LandeBex) Handles ctlOrderQuick.OnSymbolChange
        RaiseEvent OnSymbolChange(oSymbol, cmbAccounts.SelectedItem.ToString)
    End Sub

    ''' <summary>
    ''' Any edit in the order control refreshes the chart for moDP's symbol so the chart reflects
    ''' the order.
    ''' </summary>
    Private Sub ctlOrderQuick_OnOrderUpdated(ctlSender As ctlOrderQuick, oArgs As ctlOrderQuick.CEventArgs) Handles ctlOrderQuick.OnOrderUpdated
        With moDP
            moOTUtility.RefreshChart(.Symbol, .Country, .Exchange, .SymbolType)
        End With
    End Sub

    ''' <summary>
    ''' Forwards the chosen option to SetTradeInfo(oOption), which rebuilds the order the control
    ''' shows around it.
    ''' </summary>
    Private Sub ctlOrderQuick_OnSetTradeInfo(oOption As CallaRo.IOption) Handles ctlOrderQuick.OnSetTradeInfo
        SetTradeInfo(oOption)
    End Sub

    ''' <summary>
    ''' Must be called once before the form is shown. It stores the services, starts the order
    ''' control in symbol-only mode, fills accounts, builds the menu and sets the layout. It then
    ''' decides option availability, sets price-label visibility and registers the form for data
    ''' notifications.
    ''' </summary>
    Public Sub Initialize(oOTUtility As CallaRo.IOTUtility, oOrderSupport As CallaRo.IOrderSupport, sDefaultAccount As String, colStops As SortedList, oDataManager As CallaRo.IDataManager)
        Dim oIni As New CIni
        Dim args(3) As Object

        ' Created here so UpdateOptionChainThread always has a delegate to Invoke.
        moSetOptionsUIDelegate = AddressOf SetOptionsUI

        moOTUtility = oOTUtility
        moOrderSupport = oOrderSupport
        mcolStops = colStops
        moDataMgr = oDataManager

        'Initialize controls
        ctlOrderQuick.Initialize(moOTUtility, moOrderSupport, "", enuSymbolType.enuSymbolTypeActive, False)

        'Initialize accounts
        InitAccounts(moOrderSupport, sDefaultAccount)
        'Set the account initially to the one supplied
        ctlTradePositions.DisplayNoPositions()
        ' Stays in symbol-only mode until SetTradeInfo loads a plan.
        ctlOrderQuick.SymbolOnly()

        'No symbol is loaded
        lblSymbol.Text = TL("No Symbol - Enter Symbol Below")
        'Create the main menu
        CreateMainMenu()
        AdjustLayout()

        'Don't allow access to options modules if we aren't entitled. The underlying control handles that for the chain.
        If goGlobals.EntitledForOptions AndAlso moDP IsNot Nothing AndAlso moDP.SupportsOptions = False Then
            ' Arguments are packed in fixed positions 0 to 3, and UpdateOptionChainThread reads
            ' them back in that order.
            args(0) = moDP.Symbol
            args(1) = moDP.Country
            args(2) = moDP.Exchange
            args(3) = moDP.SymbolType
            ThreadPool.QueueUserWorkItem(AddressOf UpdateOptionChainThread, args)
        Else
            ' Without a background check, the option chain button simply follows entitlement.
            ctlOrderQuick.cmdOptionChain.Enabled = goGlobals.EntitledForOptions
        End If

        ' The six bid, ask and last labels are visible only when AuthorizedOptionsModule4 returns
        ' True.
        lblBid.Visible = goSecurity.AuthorizedOptionsModule4()
        lblBidValue.Visible = goSecurity.AuthorizedOptionsModule4()
        lblAsk.Visible = goSecurity.AuthorizedOptionsModule4
        lblAskValue.Visible = goSecurity.AuthorizedOptionsModule4()
        lblLast.Visible = goSecurity.AuthorizedOptionsModule4
        lblLastValue.Visible = goSecurity.AuthorizedOptionsModule4()
        ' Zeroing the cached prices makes the first tick with non-zero values count as a change in
        ' NotifyTick.
        mdLastPrice = 0
        mdAsk = 0
        mdBid = 0

        ' Registers this form as an IOTDataNotify listener so ticks reach NotifyTick.
        moDataMgr.AddNotify(Me)

    End Sub

    ''' <summary>
    ''' mbShutdown is set first so the Close below passes through FormClosing and saves settings; it
    ''' also stops the worker loop. Unregistering before closing keeps ticks from reaching a closing
    ''' form.
    ''' </summary>
    Public Sub Shutdown()
        mbShutdown = True
        If Not moDataMgr Is Nothing Then
            moDataMgr.RemoveNotify(Me)
        End If
        Me.Close()
    End Sub

    ''' <summary>
    ''' Clears the plan and data so every member that checks moTradePlan treats the form as empty;
    ''' Submit then reports that a valid symbol is needed.
    ''' </summary>
    Public Sub SymbolOnlyMode()
        moTradePlan = Nothing
        moDP = Nothing
        moSymbol = Nothing
        mnAdvisor = 0
        ' Set step and condition to 0
        mnStep = -1
        mnCondition = -1

        'Reset order to symbol
        ctlOrderQuick.ResetDisable(String.Empty, enuSymbolType.enuSymbolTypeActive)
        ctlOrderQuick.SymbolOnly()
        'No symbol is loaded
        lblSymbol.Text = TL("No Symbol - Enter Symbol Below")
        ' Focus is set on the container first, then on its symbol box.
        ctlOrderQuick.Focus()
        ctlOrderQuick.txtOrderSymbol.Focus()
    End Sub

    ''' <summary>
    ''' Loads a new plan. It clears the price labels, stores the plan, position manager, symbol,
    ''' option and flags, and subscribes the data manager to oDP's symbol. It then calls
    ''' SetTradeInfo(Nothing), which reads all these fields, so moDP must be assigned before that
    ''' call.
    ''' </summary>
    Public Sub SetTradeInfo(oTradePlan As CallaRo.ITradePlan, oPositionManager As CallaRo.IPositionManager, oSymbol As LandeBex, oDP As CNSDPBase, oOption As CallaRo.IOption, nAdvisor As Integer, bHasActiveTrade As Boolean)
        'reset price display for next display.
        lblLastValue.Text = ""
        lblBidValue.Text = ""
        lblAskValue.Text = ""

        moTradePlan = oTradePlan
        moPositionMgr = oPositionManager
        moSymbol = oSymbol
        If oDP IsNot Nothing Then
            With oDP
                ' Ties this listener to oDP's symbol, country, exchange and type.
                moDataMgr.Notify(.Symbol, .Country, .Exchange, .SymbolType, Me)
            End With
        End If

        moOption = oOption

        mnAdvisor = nAdvisor
        moDP = oDP
        mbHasActiveTrade = bHasActiveTrade

        ' Passing Nothing clears moOptionOrder, so prices show the underlying until an option is
        ' chosen.
        SetTradeInfo(Nothing)

        'Don't allow access to options modules if we aren't entitled. The underlying control handles that for the chain.
        If goGlobals.EntitledForOptions AndAlso moDP IsNot Nothing AndAlso moDP.SupportsOptions = False Then
            ' Same background optionability check as in Initialize, now for the newly loaded data
            ' source.
            Dim oParams(3) As Object
            oParams(0) = moDP.Symbol
            oParams(1) = moDP.Country
            oParams(2) = moDP.Exchange
            oParams(3) = moDP.SymbolType
            ThreadPool.QueueUserWorkItem(AddressOf UpdateOptionChainThread, oParams)

        Else
            ctlOrderQuick.cmdOptionChain.Enabled = goGlobals.EntitledForOptions
        End If
        ' Registers this form with the data manager again, after the plan is loaded.
        moDataMgr.AddNotify(Me)
    End Sub

    ''' <summary>
    ''' Needs moTradePlan, moDP and moSymbol set and an account selected. It finds a condition with
    ''' one order on the current step, or extends the plan and uses its last condition and last
    ''' order. It then restarts the positions control, points the order control at that order, and
    ''' updates the label, menus and chart.
    ''' </summary>
    Public Sub SetTradeInfo(oOption As IOption)
        Dim nStep As Integer
        Dim nCondition As Integer
        Dim nOrder As Integer
        Dim oStep As ITradeStep
        Dim oOptionMenu As MenuItem
        Dim oOptionFinder As MenuItem


        moTradePlan.AccountName = cmbAccounts.SelectedItem
        moOptionOrder = oOption
        'When clicking off chart or signal, only create one condition with one order on the first step.
        nStep = moTradePlan.CurrentStep
        ' HasOneOrderCondition returns the condition and order indices by reference when such a
        ' condition exists.
        oStep = moTradePlan.Steps(nStep)

        'When adding a non-chart condition we may need to extend the trade plan
        If Not oStep.HasOneOrderCondition(nCondition, nOrder) Then
            'Extend the plan if necessary.
            moTradePlan.ExtendPlan(moOrderSupport, moDP, True, moOption)

            'Make sure we use the last condition with single order to set the trade info.
            nCondition = moTradePlan.Steps(nStep).Conditions.count - 1
            ' For example, if extension leaves 2 conditions and the last has 1 order, nCondition
            ' is 1 and nOrder is 0.
            nOrder = moTradePlan.Steps(nStep).Conditions(nCondition).Orders.count - 1
        Else
            moTradePlan.ExtendPlan(moOrderSupport, moDP, False, Nothing)
        End If


        mnStep = nStep
        mnCondition = nCondition

        ' Stopped before being set up again so it restarts for the current account and for moDP's
        ' periodicity and compression.
        ctlTradePositions.Terminate()
        ctlTradePositions.Initialize(moDataMgr, cmbAccounts.SelectedItem.ToString, moDP.Periodicity, moDP.Compression)
        ctlTradePositions.DisplayPositions(moPositionMgr)
        ctlOrderQuick.SetOrder(moTradePlan, moSymbol, moDP, mnAdvisor, nStep, nCondition, nOrder)

        ' Game mode shows fixed text instead of the symbol.
        If goGlobals.Mode = enuMode.Game Then
            lblSymbol.Text = "SYM - Game Symbol"
        Else
            ' Builds "symbol - name"; in server game mode the display symbol is repeated in place
            ' of the name.
            lblSymbol.Text = $"{goGlobals.DisplaySymbol(moSymbol.Symbol)} - {If(goGlobals.ServerGameMode, goGlobals.DisplaySymbol(moSymbol.Symbol), moSymbol.Name)}"
        End If

        'Enable view menu
        'if we have an active trade disallow opening option finder.
        oOptionMenu = MyBase.Menu.MenuItems("mnuView")
        ' Looked up by the Names set in CreateMainMenu; Option Finder is added only when
        ' authorized, hence the check below.
        oOptionMenu.Enabled = True
        oOptionFinder = oOptionMenu.MenuItems("mnuViewOptionFinder")
        If oOptionFinder IsNot Nothing Then
            ' Enabled only when the period is not calculated or uses options periodicity, the data
            ' supports options, no trade is active, and the broker supports option symbols.
            oOptionFinder.Enabled = ((moDP.Period.Calculated = False OrElse moDP.Period.Periodicity = abs_enuPeriodicities.eOptions) AndAlso moDP.SupportsOptions = True AndAlso mbHasActiveTrade = False AndAlso moOrderSupport.SymbolTypeSupported(enuSymbolType.enuSymbolTypeOption))
        End If
        AdjustLayout()


        'Refresh chart so the options stuff is updated.
        With moDP
            moOTUtility.RefreshChart(.Symbol, .Country, .Exchange, .SymbolType)
        End With
    End Sub

    ''' <summary>
    ''' Reloads the order only when the control shows exactly that step, condition and order; any
    ''' other update is ignored.
    ''' </summary>
    Public Sub UpdateOrder(nStepIndex As Integer, nConditionIndex As Integer, nOrder As Integer)
        If ctlOrderQuick.Step = nStepIndex AndAlso ctlOrderQuick.Condition = nConditionIndex AndAlso ctlOrderQuick.Order = nOrder Then
            ctlOrderQuick.SetOrder(moTradePlan, moSymbol, moDP, mnAdvisor, ctlOrderQuick.Step, ctlOrderQuick.Condition, ctlOrderQuick.Order)
        End If
    End Sub

    ''' <summary>
    ''' An empty positions control gets a full display; after that, positions are updated in place.
    ''' </summary>
    Public Sub UpdatePosition(oPositionManager As IPositionManager, oDP As CNSDPBase)
        If ctlTradePositions.NumPositions <= 0 Then
            ctlTradePositions.DisplayPositions(oPositionManager)
        Else
            ctlTradePositions.UpdatePosition(oPositionManager)
        End If
        AdjustLayout()
    End Sub

    ''' <summary>
    ''' The ByRef outputs are left untouched when no plan is loaded; the order returned is a Clone
    ''' of the first order of the first condition of step 0.
    ''' </summary>
    Public Sub GetValues(ByRef sAccount As String, ByRef fQuantity As Single, ByRef oTPOrder As CallaRo.ITradePlanOrder)
        If moTradePlan IsNot Nothing Then
            sAccount = moTradePlan.AccountName
            oTPOrder = moTradePlan.Steps(0).Conditions(0).Orders(0).Clone
            fQuantity = moTradePlan.InitialQuantity
        End If
    End Sub

    ''' <summary>
    ''' Returns the same plan reference the form holds, or Nothing.
    ''' </summary>
    Public Sub GetValues(ByRef oTradePlan As ITradePlan)
        oTradePlan = moTradePlan
    End Sub

    ''' <summary>
    ''' Outputs stay untouched when no plan is loaded.
    ''' </summary>
    Public Sub GetSymbolPC(ByRef sSymbol As String, ByRef sCountry As String, ByRef sExchange As String, ByRef nSymbolType As enuSymbolType, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short)
        If moTradePlan IsNot Nothing Then
            With moTradePlan
                sSymbol = .Symbol
                sCountry = .Country
                sExchange = .Exchange
                nSymbolType = .SymbolType
                nPeriodicity = .Periodicity
                nCompression = .Compression
            End With
        End If
    End Sub

    ''' <summary>
    ''' False when no plan is loaded. Otherwise each of symbol, country, exchange and type must
    ''' CompareTo equal; for example, the same symbol on a different exchange gives False.
    ''' </summary>
    Public Function SymbolMatch(sSymbol As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType) As Boolean
        If moTradePlan Is Nothing Then
            Return False
        End If

        SymbolMatch = (moTradePlan.Symbol.CompareTo(sSymbol) = 0)
        SymbolMatch = SymbolMatch AndAlso (moTradePlan.Country.CompareTo(sCountry) = 0)
        SymbolMatch = SymbolMatch AndAlso (moTradePlan.Exchange.CompareTo(sExchange) = 0)
        SymbolMatch = SymbolMatch AndAlso (moTradePlan.SymbolType.CompareTo(nSymbolType) = 0)
    End Function

    ''' <summary>
    ''' These overloads return False for Nothing and otherwise compare the object's four symbol
    ''' fields through the main overload.
    ''' </summary>
    Public Function SymbolMatch(oTradePlan As CallaRo.ITradePlan) As Boolean
        If oTradePlan Is Nothing Then
            Return False
        End If

        With oTradePlan
            SymbolMatch = SymbolMatch(.Symbol, .Country, .Exchange, .SymbolType)
        End With
    End Function

    Public Function SymbolMatch(oPositionMgr As IPositionManager) As Boolean
        If oPositionMgr Is Nothing Then
            Return False
        End If

        With oPositionMgr
            SymbolMatch = SymbolMatch(.Symbol, .Country, .Exchange, .SymbolType)
        End With
    End Function

    Public Function SymbolMatch(oDP As CNSDPBase) As Boolean
        If oDP Is Nothing Then
            Return False
        End If

        With oDP
            SymbolMatch = SymbolMatch(.Symbol, .Country, .Exchange, .SymbolType)
        End With
    End Function

    ''' <summary>
    ''' Returns False for no data or no plan. Otherwise the symbol must match, and both periodicity
    ''' and compression must equal the plan's.
    ''' </summary>
    Public Function SymbolPCMatch(oRTData As IOTRTData, nPeriodicity As enuPeriodicity, nCompression As Short) As Boolean
        Dim bSymbolMatch As Boolean
        Dim bPCMatch As Boolean

        If oRTData Is Nothing Then
            Return False
        End If

        If moTradePlan Is Nothing Then
            Return False
        End If

        With oRTData
            bSymbolMatch = SymbolMatch(.Symbol, .Country, .Exchange, .SymbolType)

            If bSymbolMatch = True Then
                bPCMatch = moTradePlan.Periodicity = nPeriodicity AndAlso moTradePlan.Compression = nCompression
            End If
        End With

        If bSymbolMatch = False Then
            Return False
        Else
            Return bPCMatch
        End If
    End Function

    ''' <summary>
    ''' The setter stores the value in moDP and hands the same object to ctlOrderQuick so both work
    ''' on one data source.
    ''' </summary>
    Public WriteOnly Property DP As CNSDPBase
        Set(value As CNSDPBase)
            moDP = value
            ctlOrderQuick.DP = moDP
        End Set
    End Property

    Public ReadOnly Property SymbolObject As LandeBex
        Get
            Return moSymbol
        End Get
    End Property

    Public ReadOnly Property PlanProcessing As Boolean
        Get
            Return mbPlanProcessing
        End Get
    End Property

    ''' <summary>
    ''' Defaults to True when no plan is loaded.
    ''' </summary>
    Public ReadOnly Property IsLong As Boolean
        Get
            If moTradePlan IsNot Nothing Then
                Return moTradePlan.LongSide
            Else
                Return True
            End If
        End Get
    End Property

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
    ''' Periodicity and Compression read the plan when one is loaded, otherwise the current values
    ''' from moOTUtility; each discards the other output.
    ''' </summary>
    Public ReadOnly Property Periodicity As enuPeriodicity
        Get
            Dim nPeriodicity As enuPeriodicity
            Dim nCompression As Short

            If moTradePlan IsNot Nothing Then
                nPeriodicity = moTradePlan.Periodicity
            Else
                moOTUtility.GetCurrentPC(nPeriodicity, nCompression)
            End If

            Return nPeriodicity
        End Get
    End Property

    Public ReadOnly Property Compression As Short
        Get
            Dim nPeriodicity As enuPeriodicity
            Dim nCompression As Short

            If moTradePlan IsNot Nothing Then
                nCompression = moTradePlan.Compression
            Else
                moOTUtility.GetCurrentPC(nPeriodicity, nCompression)
            End If

            Return nCompression
        End Get
    End Property

    Public ReadOnly Property KeepOnDesktop As Boolean
        Get
            Return chkKeepOnDesktop.Checked
        End Get
    End Property

    ''' <summary>
    ''' Returns Market when the control has no order; otherwise it returns the saved "Default Order
    ''' Type When Clicking", not the order's own type.
    ''' </summary>
    Public ReadOnly Property SelectedOrderType As CallaRo.IOrder.enuOrderType
        Get
            If ctlOrderQuick Is Nothing OrElse ctlOrderQuick.TPOrder Is Nothing Then
                Return IOrder.enuOrderType.Market
            End If
            Using oIni As New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)
                Return oIni.LoadData("Brokerage Options", "Default Order Type When Clicking", CInt(IOrder.enuOrderType.Market))
            End Using

        End Get
    End Property

    ''' <summary>
    ''' Same pattern as SelectedOrderType, using the saved default time in force.
    ''' </summary>
    Public ReadOnly Property SelectedOrderTIF As CallaRo.IOrder.enuTimeInForce
        Get
            If ctlOrderQuick Is Nothing OrElse ctlOrderQuick.TPOrder Is Nothing Then
                Return IOrder.enuTimeInForce.tifGoodUntilCancel
            End If
            Using oIni As New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)
                Return oIni.LoadData("Brokerage Options", "Default Order TIF", CInt(IOrder.enuTimeInForce.tifGoodUntilCancel))
            End Using

        End Get
    End Property

    ''' <summary>
    ''' Built at run time. Names are set on View and Option Finder so SetTradeInfo can find them by
    ''' key. View starts disabled until a plan is loaded, and Option Finder gets its handler and
    ''' menu slot only when AuthorizedOptionsModule is True.
    ''' </summary>
    Private Sub CreateMainMenu()
        Dim TradeMainMenu As New MainMenu
        Dim mnuView As New MenuItem
        Dim mnuSettings As New MenuItem
        Dim mnuViewTradeManager As New MenuItem
        Dim mnuViewTradePlan As New MenuItem
        Dim mnuViewTradeLog As New MenuItem
        Dim mnuViewOptionFinder As New MenuItem

        mnuView.Name = "mnuView"
        mnuViewOptionFinder.Name = "mnuViewOptionFinder"

        'Setup text
        mnuView.Text = TL("View")
        mnuSettings.Text = TL("Settings")
        mnuViewTradeManager.Text = TL("Trade Manager")
        mnuViewTradePlan.Text = TL("Trade Plan")
        mnuViewTradeLog.Text = TL("Trade Log")
        mnuViewOptionFinder.Text = TL("Option Finder")

        'Disable UI until we have a valid symbol
        mnuView.Enabled = False
        mnuViewOptionFinder.Enabled = False

        AddHandler mnuSettings.Click, AddressOf mnuSettings_Click
        AddHandler mnuViewTradeManager.Click, AddressOf mnuViewTradeManager_Click
        AddHandler mnuViewTradePlan.Click, AddressOf mnuViewTradePlan_Click
        AddHandler mnuViewTradeLog.Click, AddressOf mnuViewTradeLog_Click

        If goSecurity.AuthorizedOptionsModule Then
            AddHandler mnuViewOptionFinder.Click, AddressOf mnuViewOptionFinder_Click
        End If

        mnuView.MenuItems.Add(mnuViewTradeManager)
        mnuView.MenuItems.Add(mnuViewTradePlan)
        mnuView.MenuItems.Add(mnuViewTradeLog)
        If goSecurity.AuthorizedOptionsModule Then
            mnuView.MenuItems.Add(mnuViewOptionFinder)
        End If
        TradeMainMenu.MenuItems.Add(mnuView)
        TradeMainMenu.MenuItems.Add(mnuSettings)

        MyBase.Menu = TradeMainMenu
    End Sub

    ''' <summary>
    ''' Account names are sorted before being added. The given default account is selected when
    ''' non-empty, otherwise the first entry. Either selection raises
    ''' cmbAccounts_SelectedIndexChanged, which with no plan yet only updates the order control.
    ''' </summary>
    Private Sub InitAccounts(oOrderSupport As IOrderSupport, sDefaultAccount As String)
        Dim colAccounts As New List(Of String)
        Dim sAccount As String

        If oOrderSupport.NumSupportedAccounts > 0 Then
            For nCt As Integer = 0 To oOrderSupport.NumSupportedAccounts - 1
                sAccount = oOrderSupport.GetAccountName(nCt)
                colAccounts.Add(sAccount)
            Next
        End If
        colAccounts.Sort()
        cmbAccounts.Items.AddRange(colAccounts.ToArray)
        If sDefaultAccount IsNot Nothing AndAlso sDefaultAccount.Length > 0 Then
            cmbAccounts.SelectedItem = sDefaultAccount
        Else
            cmbAccounts.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Stacks the order control below the positions control and the checkbox below the order
    ''' control, then sizes the form to fit. For example, Width 400 with client width 384 gives
    ''' nBorderWidth 16; Height 500 with client height 441 gives nBorderHeight 43.
    ''' </summary>
    Private Sub AdjustLayout()
        Dim nBorderWidth As Integer
        Dim nBorderHeight As Integer
        Dim nIdealWidth As Integer
        Dim nIdealHeight As Integer

        'Account for borders
        nBorderWidth = Me.Width - Me.ClientSize.Width
        ' The horizontal border total is subtracted so nBorderHeight holds the remaining vertical
        ' non-client height, such as the title and menu.
        nBorderHeight = Me.Height - Me.ClientSize.Height - nBorderWidth


        'Adjust width
        nIdealWidth = Me.Width - nBorderWidth
        ' The width is the largest of the current client width, the positions table's preferred
        ' width plus 10, and the order control's width.
        nIdealWidth = Math.Max(nIdealWidth, ctlTradePositions.tlpPositions.PreferredSize.Width + 10)
        nIdealWidth = Math.Max(nIdealWidth, ctlOrderQuick.Width)


        'Adjust Top
        ctlOrderQuick.Top = ctlTradePositions.Top + ctlTradePositions.Height + ctlTradePositions.Margin.Bottom + ctlOrderQuick.Margin.Top
        chkKeepOnDesktop.Top = ctlOrderQuick.Top + ctlOrderQuick.Height + chkKeepOnDesktop.Margin.Top

        'Determine ideal height
        nIdealHeight = nBorderHeight + chkKeepOnDesktop.Top + chkKeepOnDesktop.Height + chkKeepOnDesktop.Margin.Bottom + nBorderWidth

        'Adjust width for the order control margins
        nIdealWidth = nBorderWidth + ctlOrderQuick.Margin.Left + nIdealWidth + ctlOrderQuick.Margin.Right


        'Set width/height
        If Me.Height <> nIdealHeight OrElse Me.Width <> nIdealWidth Then
            ' Resized only when the size differs; the checkbox is placed again afterwards because
            ' the resize can move the controls.
            Me.Size = New Size(nIdealWidth, nIdealHeight)

            'Adjust Top
            chkKeepOnDesktop.Top = ctlOrderQuick.Top + ctlOrderQuick.Height + chkKeepOnDesktop.Margin.Top

            Me.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Runs on a thread-pool thread. It starts an async optionable update for the unpacked symbol
    ''' and polls every 100 ms until it completes or the form closes, shuts down or is disposed. If
    ''' the symbol then supports options, it marshals to the UI thread. Exceptions are logged, not
    ''' rethrown, since an unhandled exception on a pool thread ends the process.
    ''' </summary>
    Private Sub UpdateOptionChainThread(oParams As Object)
        Dim oArgs() As Object = DirectCast(oParams, Object())
        Dim sSymbol As String = oArgs(0)
        Dim sCountry As String = oArgs(1)
        Dim sExchange As String = oArgs(2)
        Dim nSymbolType As enuSymbolType = oArgs(3)

        Try
            'Add the symbol for options if option hasn't already been added
            Dim ar As IAsyncResult = goOptionsDataManager.BeginUpdateOptionable(sSymbol, sCountry, sExchange, nSymbolType, True, True, Nothing, Nothing)
            Do
                If mbClosed OrElse mbShutdown OrElse MyBase.IsDisposed Then
                    Exit Do
                End If

                If ar.IsCompleted Then
                    Exit Do
                End If
                Thread.Sleep(100)

            Loop

            ' Checked again after the loop so nothing is invoked on a form that is closing or
            ' gone, where Invoke would throw.
            If mbClosed OrElse mbShutdown OrElse MyBase.IsDisposed Then
                Exit Sub
            End If

            Dim oOptionable As IOptionable = goOptionsDataManager.LoadOptionable(sSymbol, sCountry, sExchange, nSymbolType)
            If oOptionable IsNot Nothing AndAlso oOptionable.SupportsOptions = True Then
                'Do we have access to option data.
                Me.Invoke(moSetOptionsUIDelegate, New Object() {True})
            End If

        Catch ex As Exception
            CallaRo.modOTError.Log("frmTradeQuick: Update options chain failed - " & ex.Message())
        End Try

    End Sub

    ''' <summary>
    ''' Runs on the UI thread through Invoke; refreshing the order data lets the control reflect
    ''' option availability.
    ''' </summary>
    Private Sub SetOptionsUI(bOptionSupport As Boolean)
        ctlOrderQuick.RefreshOrderData()
    End Sub

#Region " IOTDataNotify "

    ''' <summary>
    ''' Fixed name that identifies this listener to the data manager.
    ''' </summary>
    Private ReadOnly Property NotifyName As String Implements CallaRo.IOTDataNotify.Name
        Get
            Return "TradePlanEngine.frmTradeQuick"
        End Get
    End Property

    Private ReadOnly Property IsChart As Boolean Implements CallaRo.IOTDataNotify.IsChart
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Bar and change notifications are accepted with empty bodies; only NotifyTick updates the
    ''' form.
    ''' </summary>
    Public Sub NotifyBars(oRTData As CallaRo.IOTRTData, nPeriodicity As CallaRo.enuPeriodicity, nCompression As Short, nNumBars As Integer) Implements CallaRo.IOTDataNotify.NotifyBars

    End Sub

    Public Sub NotifyChange(oRTData As CallaRo.IOTRTData, nMessage As CallaRo.enuDataChangedType, nPeriodicity As CallaRo.enuPeriodicity, nCompression As Short) Implements CallaRo.IOTDataNotify.NotifyChange

    End Sub
    ''' <summary>
    ''' Last prices shown, compared in NotifyTick so labels are rewritten only when something
    ''' changes.
    ''' </summary>
    Private mdLastPrice As Double
    Private mdBid As Double
    Private mdAsk As Double
    ''' <summary>
    ''' Two modes. With an option order, the contract is looked up by symbol in moDP's option chain,
    ''' and the incoming tick's symbol is not checked. Otherwise, only ticks whose key matches moDP
    ''' are used. For example, cached last 12.50 and bid 12.47 with a tick of 12.50 and 12.48 counts
    ''' as a change, so all three labels are rewritten.
    ''' </summary>
    Public Sub NotifyTick(oRTData As CallaRo.IOTRTData, bTrade As Boolean, bLastTick As Boolean) Implements CallaRo.IOTDataNotify.NotifyTick
        Dim dLastPrice As Double
        Dim dAsk As Double
        Dim dBid As Double
        Dim bCanGetPrice As Boolean
        Dim bPriceChange As Boolean
        ' en-US is used only to supply the currency symbol put in front of each price.
        Dim oFormat As CultureInfo = CultureInfo.GetCultureInfo("en-US")
        Dim sKey As String = Me.Key(oRTData)

        If moOptionOrder IsNot Nothing AndAlso moDP IsNot Nothing Then
            For Each oContract As IOptionContract In moDP.OptionData.Chain(False)
                If String.Compare(moOptionOrder.Symbol, oContract.Contract.Symbol) = 0 Then
                    ' Chain prices are rounded to 2 decimals before comparison and display.
                    dLastPrice = Math.Round(oContract.Last, 2)
                    dAsk = Math.Round(oContract.Ask, 2)
                    dBid = Math.Round(oContract.Bid, 2)
                    bCanGetPrice = True
                    Exit For
                End If
            Next
            ' The chain is searched again with argument True only when the first search left the
            ' last price at 0, which includes a contract found with Last 0.
            If dLastPrice = 0 Then
                For Each oContract As IOptionContract In moDP.OptionData.Chain(True)
                    If String.Compare(moOptionOrder.Symbol, oContract.Contract.Symbol) = 0 Then
                        dLastPrice = Math.Round(oContract.Last, 2)
                        dAsk = Math.Round(oContract.Ask, 2)
                        dBid = Math.Round(oContract.Bid, 2)
                        bCanGetPrice = True
                        Exit For
                    End If
                Next
            End If
        Else
            If moDP IsNot Nothing Then
                ' Both Key overloads must build the same format for this comparison to match.
                If String.Compare(sKey, Me.Key(moDP)) = 0 Then
                    dLastPrice = oRTData.GetRTFieldDouble(CallaRo.enuField.Last)
                    dBid = oRTData.GetRTFieldDouble(CallaRo.enuField.Bid)
                    dAsk = oRTData.GetRTFieldDouble(CallaRo.enuField.Ask)
                    bCanGetPrice = True
                End If
            End If
        End If

        If bCanGetPrice Then
            ' Exact Double comparisons; any difference in last, ask or bid triggers a full label
            ' update.
            bPriceChange = (mdLastPrice.CompareTo(dLastPrice) <> 0 OrElse mdAsk.CompareTo(dAsk) <> 0 OrElse mdBid.CompareTo(dBid) <> 0)
            If bPriceChange Then
                lblLastValue.Text = $"{oFormat.NumberFormat.CurrencySymbol}{CUtility.FormatPrice(dLastPrice)}"
                lblBidValue.Text = $"{oFormat.NumberFormat.CurrencySymbol}{CUtility.FormatPrice(dBid)}"
                lblAskValue.Text = $"{oFormat.NumberFormat.CurrencySymbol}{CUtility.FormatPrice(dAsk)}"
                mdLastPrice = dLastPrice
                mdAsk = dAsk
                mdBid = dBid
            End If
        End If

    End Sub

    ''' <summary>
    ''' Builds "Symbol-Country-Exchange-Type" with the enum member name, such as
    ''' "XYZ-US-NAS-enuSymbolTypeIndex"; the overload below must keep the same format.
    ''' </summary>
    Private Function Key(oRTData As CallaRo.IOTRTData) As String
        Return oRTData.Symbol + "-" + oRTData.Country + "-" + oRTData.Exchange + "-" + oRTData.SymbolType.ToString()
    End Function
    Private Function Key(oDP As CallaRo.CNSDPBase) As String
        Return oDP.Symbol + "-" + oDP.Country + "-" + oDP.Exchange + "-" + oDP.SymbolType.ToString()
    End Function

#End Region

End Class
