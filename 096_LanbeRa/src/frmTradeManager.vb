' Runs a trading window for one symbol that switches between four areas: quick trade manager,
' trade plan editor, trade log summary and option finder. Initialize must run before ShowUI. Both
' share one working plan in moTradePlan, which SetPlanInControls pushes into whichever area
' control is showing. moStartPlan is a clone taken when the form is shown or the plan is replaced,
' and FormClosing compares against it to detect unsaved edits. Option chain refreshes run off the
' UI thread (thread-pool work item, then timer-started async updates) and are marshalled back with
' Invoke, while mbClosing and moUpdatingOptionableComplete coordinate them with closing. Option
' Compare Text makes the file's = and Like string tests case-insensitive.
Option Compare Text

Imports CallaRo
Imports CallaRo.CNSBChartX
Imports PelviLix
Imports PelviLix.CLogUtils
Imports PelviLix.modUtilityMain
Imports QuariRex
Imports QuariRex.modBrokerageUtility
Imports QuariRex.CFormUtils
Imports QuariRex.CDBUtils
Imports System.Threading
''' <summary>
''' Child controls report user actions through Handles methods here. This form reports back to its
''' owner only through its events, so loading templates, applying positions and validating plans are
''' all done by whoever handles them.
''' </summary>
Public Class frmTradeManager

    Inherits CallaRo.frmBase

#Region " Member Variables "

    ''' <summary>
    ''' DoResize uses this as the outer form height when the expanded trade plan area is shown.
    ''' </summary>
    Private Const HEIGHT_EXPANDED As Short = 850                                '##ALERT: This needs to match ctlTradePlan.Height - Refer to modAppGlobals.HEIGHT_EXPANDED for explanation.

    ''' <summary>
    ''' The same instance is handed to every child control in Initialize and is also used here to
    ''' refresh, add and delete charts.
    ''' </summary>
    Private moOTUtility As CallaRo.IOTUtility                                  'Will need to pass this down to 1) Add condition 2) Add stop 3) Set limit
    Private moDP As CallaRo.CNSDPBase
    Private moSymbol As CallaRo.LandeBex
    ''' <summary>
    ''' Working plan shown by every area. UpdateTradePlan replaces it wholesale, and the Symbol,
    ''' Country, Exchange and similar properties read and write straight through it, so they need
    ''' Initialize to have run first.
    ''' </summary>
    Private moTradePlan As CallaRo.ITradePlan
    ''' <summary>
    ''' Set only when the plan passed to Initialize is flagged CustomPlan; choosing the "Custom"
    ''' template reloads this plan through UpdateTradePlan.
    ''' </summary>
    Private moCustomPlan As CallaRo.ITradePlan
    ''' <summary>
    ''' Snapshot clone taken in ShowUI and UpdateTradePlan; FormClosing uses CompareTo against it to
    ''' decide whether to ask about discarding changes.
    ''' </summary>
    Private moStartPlan As ITradePlan
    Private moOrderSupport As CallaRo.IOrderSupport
    ''' <summary>
    ''' Passed to Clone and to the plan editor so cloned or edited plans can resolve their stops.
    ''' </summary>
    Private mcolStops As SortedList                                             'Will need to pass this down to 1) Add stop 2) Set limit

    ''' <summary>
    ''' Passed ByRef with OnLoadTemplate so the owner's handler can change it. When it is False and
    ''' the plan is not "Custom", a long/short switch reloads the template instead of flipping the
    ''' plan in place.
    ''' </summary>
    Private mbCopyLongPlan As Boolean

    ''' <summary>
    ''' Set by SubmitPlan just before Close so FormClosing skips the discard-changes prompt.
    ''' </summary>
    Private mbPlanSubmitted As Boolean
    ''' <summary>
    ''' Set only by Shutdown. While it is False, every close the prompt allows is cancelled and
    ''' turned into a hide. Async chain completions also check it and stop.
    ''' </summary>
    Private mbShutdown As Boolean

    'Since the spread ratio setting is at the Trade Manager level now,
    'we need to cache it since we create a new copy of the plan when the
    'symbol loads new data and the change event is no longer received
    Private mfSpreadRatio As Single

    ''' <summary>
    ''' Design width of pnlTradePlan, captured in Initialize before any resize; DoResize uses it as
    ''' the client width of the expanded plan, summary and finder areas.
    ''' </summary>
    Private mnTPEditorWidth As Integer
    ''' <summary>
    ''' Which area is in front. It starts as enuUnknown so the first ShowTradeArea call is not
    ''' skipped by its same-area check, and selection and update calls are routed by it.
    ''' </summary>
    Private mnTradeArea As enuArea
    Private mbIsExpanded As Boolean
    ''' <summary>
    ''' Set at the end of ShowUI. Until then GetValues returns nothing and the quantity, spread and
    ''' direction handlers ignore events raised while controls are being filled.
    ''' </summary>
    Private mbShown As Boolean

    ''' <summary>
    ''' Created once in Initialize so worker threads can pass them to Invoke.
    ''' </summary>
    Private moUpdateChainDelegate As UpdateChainDelegate
    Private moSetOptionsUIDelegate As SetOptionsUIDelegate

    ''' <summary>
    ''' Quote time of the last chain received. UpdateChain overwrites it before comparing dates, so
    ''' the 24-hour test uses the newest quote.
    ''' </summary>
    Private mdChainLastUpdated As Date
    ''' <summary>
    ''' Call and put counts from the previous chain. They start at 0, so the first chain that has
    ''' any contracts always causes a full finder refresh.
    ''' </summary>
    Private mnPrevNumCalls As Integer, mnPrevNumPuts As Integer
    ''' <summary>
    ''' Written under SyncLock(Me) in FormClosing and read by the timer, the completion callback and
    ''' the polling loop, which stop work once it is set.
    ''' </summary>
    Private mbClosing As Boolean
    ''' <summary>
    ''' Signalled while no chain update is in flight. The timer Reset()s it before each update and
    ''' UpdateChainComplete Set()s it, so FormClosing can wait for an active request.
    ''' </summary>
    Private moUpdatingOptionableComplete As System.Threading.ManualResetEvent

    ''' <summary>
    ''' Signatures must match SetOptionsUI and UpdateChain, the targets bound in Initialize.
    ''' </summary>
    Private Delegate Sub SetOptionsUIDelegate(ByVal bOptionSupport As Boolean, ByVal oTradePlanMgr As CallaRo.ITradePlanManager, ByVal oGraph As CallaRo.IOTGraph)
    Private Delegate Sub UpdateChainDelegate(ByVal oDP As CallaRo.CNSDPBase)

    ''' <summary>
    ''' enuUnknown is only held between Initialize and the first ShowTradeArea; the other four map
    ''' to the four option buttons.
    ''' </summary>
    Private Enum enuArea As Integer
        enuUnknown = 0
        enuAreaTradeManager = 1
        enuAreaTradePlan = 2
        enuAreaOptionFinder = 3
        enuAreaTradeSummary = 4
    End Enum

#End Region

#Region " Event Declarations "

    Public Event OnCloneTradePlan(ByVal oSourcePlan As CallaRo.ITradePlan, ByRef oClone As CallaRo.ITradePlan)
    ''' <summary>
    ''' Both the plan and bApplied are ByRef, so a handler may swap in a different plan. Initialize
    ''' reads bApplied back; UpdateTradePlan passes Nothing and ignores it.
    ''' </summary>
    Public Event OnPositionCheck(ByVal oDP As CallaRo.CNSDPBase, ByRef oTradePlan As CallaRo.ITradePlan, ByRef bApplied As Boolean)
    ''' <summary>
    ''' The handler receives the template name, profile, side and last close, and may rewrite
    ''' bCopyLongPlan; callers pass mbCopyLongPlan so the new value lands in the field.
    ''' </summary>
    Public Event OnLoadTemplate(ByVal sTemplate As String, ByVal sProfile As String, ByVal bLong As Boolean, ByVal dLastClose As Double, ByRef bCopyLongPlan As Boolean)
    Public Event OnSubmitPlan()
    Public Event OnSessionClosed()
    ''' <summary>
    ''' SubmitPlan presets nError to enuNoError, so any other value a handler returns blocks
    ''' submission and sError is shown.
    ''' </summary>
    Public Event OnValidateTradePlan(ByVal oTradePlan As CallaRo.ITradePlan, ByVal oOrderSupport As CallaRo.IOrderSupport, ByRef nError As CallaRo.ITradePlan.enuValidationError, ByRef sError As String)
    Public Event OnViewQuickTrade(ByVal oDP As CallaRo.CNSDPBase)


#End Region

#Region " Constructor "

    ''' <summary>
    ''' Double-buffered user painting is enabled before the designer builds the child controls.
    ''' </summary>
    Public Sub New()
        SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.DoubleBuffer, True)
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Sets the captions of the window and the four area option buttons.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        Text = TL("Trade Manager")
        optTradeManager.Text = TL("Trade Manager")
        optTradePlan.Text = TL("Trade Plan")
        optTradeSummary.Text = TL("Trade Log")
        optOptionFinder.Text = TL("Option Finder")
    End Sub

#End Region

#Region " Public Properties "

    ''' <summary>
    ''' Pushes a new source into the order-info and trade controls and into every open frmAllocation
    ''' owned by this form. The plan, option finder and chain timer are left as they were.
    ''' </summary>
    Public WriteOnly Property DP() As CallaRo.CNSDPBase
        Set(ByVal oDP As CallaRo.CNSDPBase)
            Dim oAlloc As frmAllocation
            moDP = oDP
            ctlGlobalOrderInfo.DP = moDP

            'Do this on 'property set' so if changeable options are being used on the plan, they will estimate on current price
            ctlTrade.DP = moDP

            ' Only owned forms that are a frmAllocation are updated; other owned forms are skipped.
            For Each oOwned As Form In OwnedForms()
                If TypeOf oOwned Is frmAllocation Then
                    oAlloc = CType(oOwned, frmAllocation)
                    oAlloc.DP = moDP
                End If
            Next oOwned

        End Set
    End Property

    Public ReadOnly Property SymbolObject() As CallaRo.LandeBex
        Get
            Return moSymbol
        End Get
    End Property

    Public ReadOnly Property PlanSubmitted() As Boolean
        Get
            Return mbPlanSubmitted
        End Get
    End Property

    ''' <summary>
    ''' Pass-throughs to moTradePlan; the read-only Periodicity, Compression and IsLong below work
    ''' the same way.
    ''' </summary>
    Public Property Symbol() As String
        Get
            Return moTradePlan.Symbol
        End Get
        Set(ByVal Value As String)
            moTradePlan.Symbol = Value
        End Set
    End Property

    Public Property Country() As String
        Get
            Return moTradePlan.Country
        End Get
        Set(ByVal sCountry As String)
            moTradePlan.Country = sCountry
        End Set
    End Property

    Public Property Exchange() As String
        Get
            Return moTradePlan.Exchange
        End Get
        Set(ByVal Value As String)
            moTradePlan.Exchange = Value
        End Set
    End Property

    Public Property SymbolType() As CallaRo.enuSymbolType
        Get
            Return moTradePlan.SymbolType
        End Get
        Set(ByVal nSymbolType As CallaRo.enuSymbolType)
            moTradePlan.SymbolType = nSymbolType
        End Set
    End Property
    Public ReadOnly Property Periodicity() As CallaRo.enuPeriodicity
        Get
            Return moTradePlan.Periodicity
        End Get
    End Property

    Public ReadOnly Property Compression() As Short
        Get
            Return moTradePlan.Compression
        End Get
    End Property
    Public ReadOnly Property IsLong() As Boolean
        Get
            Return moTradePlan.LongSide
        End Get
    End Property
    Public ReadOnly Property CopyLongPlan() As Boolean
        Get
            Return mbCopyLongPlan
        End Get
    End Property

    ''' <summary>
    ''' True while the option finder area is in front, which is also when GetValues returns the
    ''' finder's plan and FormClosing may refuse to close.
    ''' </summary>
    Public ReadOnly Property OnOptionFinder() As Boolean
        Get
            Return mnTradeArea = enuArea.enuAreaOptionFinder
        End Get
    End Property

    Public ReadOnly Property IsExpanded() As Boolean
        Get
            Return mbIsExpanded
        End Get
    End Property

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Wires the form to its collaborators. Fields are stored first; OnPositionCheck can then
    ''' replace the plan before the spread ratio is applied and before any child control receives
    ''' it. Each child control is initialised from one shared settings object. Option support is
    ''' decided last: either the finder UI is enabled at once, or a background request is queued
    ''' that enables it later. The menu is built at the end.
    ''' </summary>
    Friend Sub Initialize(ByVal oTradePlanManager As CallaRo.ITradePlanManager, ByVal listTemplates As List(Of String),
                          ByVal oTradePlan As CallaRo.ITradePlan, ByVal oPositionMgr As CallaRo.IPositionManager,
                          ByVal oSymbol As CallaRo.LandeBex, ByVal oDataManager As CallaRo.IDataManager,
                          ByVal oDP As CallaRo.CNSDPBase, ByVal oGraph As CallaRo.IOTGraph, ByVal oOTUtility As CallaRo.IOTUtility, ByVal oOrderSupport As CallaRo.IOrderSupport,
                          ByVal colStops As SortedList, ByVal listOpenOrders As List(Of CallaRo.IOrder), ByVal listExecutedOrders As List(Of CallaRo.IOrder),
                          ByVal listClosedPositions As List(Of CallaRo.IPosition), ByVal nAdvisor As Integer)

        Dim oIni As CIni
        Dim nLastRec As Integer
        Dim bCheckPosition As Boolean

        ' One settings object serves every child Initialize call below and is disposed only after
        ' the last of them.
        oIni = New CIni(BrokerageDBPath(), INITableName())
        nLastRec = CTradePlanUtils.GetLastRec(oDP)

        moOTUtility = oOTUtility

        mcolStops = colStops
        moTradePlan = oTradePlan


        moOrderSupport = oOrderSupport
        moDP = oDP
        moSymbol = oSymbol

        ' Read before any ExpandCollapse or DoResize call can change the panel width.
        mnTPEditorWidth = pnlTradePlan.Width

        ' Forces the first ShowTradeArea call (from ShowUI's option buttons) to do its work
        ' instead of returning early.
        mnTradeArea = enuArea.enuUnknown

        moUpdateChainDelegate = AddressOf UpdateChain
        moSetOptionsUIDelegate = AddressOf SetOptionsUI

        ' Only a plan flagged as custom is remembered, so later "Custom" selections reload this
        ' object.
        If moTradePlan.CustomPlan Then
            moCustomPlan = moTradePlan
        End If

        'Check if we should apply a position to the plan
        RaiseEvent OnPositionCheck(moDP, moTradePlan, bCheckPosition)

        ' The ratio is PairWeight2 at the last record, rounded to 2 places and made positive:
        ' -1.2345 becomes -1.23 and then 1.23. For other symbol types mfSpreadRatio stays 0 and is
        ' still passed to UpdateTradePlan and the order-info control.
        If moDP.SymbolType = enuSymbolType.RatioSpread OrElse
           moDP.SymbolType = enuSymbolType.Spread Then
            'Use absolute value of the pairweight to show positive values
            mfSpreadRatio = Math.Abs(CSng(Math.Round(moDP.PairWeight2(CTradePlanUtils.GetLastRec(moDP)), 2)))
            moTradePlan.ApplySpreadRatio(mfSpreadRatio)
        End If

        ctlTrade.Initialize(oPositionMgr, moSymbol, oDataManager, oDP, moOTUtility, oOrderSupport, colStops, oIni, nAdvisor)

        ' The started flag sent to the template picker is True only when the plan has started and
        ' no position was applied by OnPositionCheck.
        ctlTradePlanSource.Initialize(listTemplates, moTradePlan.TradePlanBase, moTradePlan.Started And Not bCheckPosition, moDP.SupportsOptions)
        ctlGlobalOrderInfo.Initialize(moDP, moSymbol, oOrderSupport, oOrderSupport.Broker, moOTUtility.ProfileName, mfSpreadRatio, nAdvisor, False)
        ctlTradePlanEditor.Initialize(oOrderSupport, moOTUtility, mcolStops, oIni, moDP.Close(nLastRec), "", Nothing)

        ctlTradeSummary.Initialize(oOrderSupport, moOTUtility.IndicatorLib(),
                                   moDP, listOpenOrders, listExecutedOrders, listClosedPositions, oIni)

        ctlTradeSummary.UpdatePosition(oPositionMgr)

        Dim bSupportsOptions As Boolean
        ' Options are usable only when either options module is authorised, the period is not
        ' calculated (except 15-second intraday), and the order support accepts option symbols.
        bSupportsOptions = (goSecurity.AuthorizedOptionsModule() OrElse goSecurity.AuthorizedOptionsModule2()) AndAlso
            (Not oDP.Period.Calculated OrElse oDP.Period.Periodicity = CallaRo.enuPeriodicity.Intraday15Second) AndAlso
            moOrderSupport.SymbolTypeSupported(CallaRo.enuSymbolType.Option)

        ' The finder button starts disabled even when visible; only SetOptionsUI enables it, once
        ' option data is confirmed.
        optOptionFinder.Enabled = False
        optOptionFinder.Visible = goSecurity.AuthorizedOptionsModule() OrElse goSecurity.AuthorizedOptionsModule2()

        ' If moDP already has option data the UI is set up now. Otherwise, for entitled users, a
        ' pool thread fetches it and calls SetOptionsUI later. When not entitled, the finder stays
        ' disabled.
        If bSupportsOptions Then
            If Not oDP.SupportsOptions Then
                If goGlobals.EntitledForOptions Then
                    'This triggers a DP refresh for options data if data exists
                    Dim oParams() As Object = {oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, oTradePlanManager, oGraph}
                    ThreadPool.QueueUserWorkItem(AddressOf UpdateOptionChainThread, oParams)
                End If
            Else
                SetOptionsUI(True, oTradePlanManager, oGraph)
            End If
        End If

        '##DEACTIVATEOPTFINDER3 - Without the second options module, the last option finder area is removed
        If Not goSecurity.AuthorizedOptionsModule2 Then
            ' Removes whichever tab is last, so the finder must have at least one tab page or
            ' RemoveAt(-1) throws.
            ctlOptionFinder.tabOptionAreas.TabPages.RemoveAt(ctlOptionFinder.tabOptionAreas.TabPages.Count - 1)
        End If

        oIni.Dispose()

        ' The View menu built here is disabled for spread symbol types.
        CreateMainMenu(oDP.SymbolType)

    End Sub

    ''' <summary>
    ''' This thread updates the symbol data locally without
    ''' updating the DP data.  In the future this could also
    ''' be used to update the charts and powersearch without
    ''' forcing a symbol change.
    ''' </summary>
    ''' <param name="oParams"></param>
    ''' <remarks></remarks>
    Private Sub UpdateOptionChainThread(ByVal oParams As Object)

        ' Runs on a thread-pool thread. It starts the options update, polls it every 100 ms while
        ' the form stays open, then loads the result. If the symbol supports options, SetOptionsUI
        ' runs on the UI thread through Invoke. Any exception is only logged, which leaves the
        ' finder disabled.
        Dim oArgs = CType(oParams, Object())
        Dim sSymbol As String = CType(oArgs(0), String)
        Dim sCountry As String = CType(oArgs(1), String)
        Dim sExchange As String = CType(oArgs(2), String)
        Dim nSymbolType As enuSymbolType = DirectCast(oArgs(3), enuSymbolType)
        Dim oTradePlanManager As ITradePlanManager = CType(oArgs(4), ITradePlanManager)
        Dim oGraph As IOTGraph = CType(oArgs(5), IOTGraph)

        Try
            ' No callback is supplied; completion is detected by polling IsCompleted below.
            Dim oBeginResult As IAsyncResult = goOptionsDataManager.BeginUpdateOptionable(sSymbol, sCountry, sExchange, nSymbolType, True, True, Nothing, Nothing)

            ' The loop also ends when the form closes or is disposed; the check after it then
            ' skips loading, so no Invoke targets a closing form.
            Do While Not (mbClosed OrElse mbClosing) AndAlso Not IsDisposed
                If oBeginResult.IsCompleted Then Exit Do
                System.Threading.Thread.Sleep(100)
            Loop

            If Not (mbClosed OrElse mbClosing) AndAlso Not IsDisposed Then
                Dim oOptionable As IOptionable
                oOptionable = goOptionsDataManager.LoadOptionable(sSymbol, sCountry, sExchange, nSymbolType)
                If oOptionable IsNot Nothing AndAlso oOptionable.SupportsOptions Then
                    ' Invoke runs SetOptionsUI on the UI thread and blocks this worker until it
                    ' returns.
                    Invoke(moSetOptionsUIDelegate, True, oTradePlanManager, oGraph)
                End If
            End If
        Catch ex As Exception
            ' Failures are not shown to the user; the finder button simply stays disabled.
            modOTError.Log("frmTradeManager: Update options chain failed - " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' With option support it initialises the finder with the working plan, fills the quick order
    ''' option list and, unless lab mode has begun, starts the chain refresh timer. With
    ''' bOptionSupport False only the enable rule at the end has effect.
    ''' </summary>
    Private Sub SetOptionsUI(ByVal bOptionSupport As Boolean, ByVal oTradePlanManager As ITradePlanManager, ByVal oGraph As IOTGraph)

        If bOptionSupport Then
            ctlOptionFinder.Initialize(oTradePlanManager, moOTUtility, moDP, oGraph, "", 100, moTradePlan, moOrderSupport)

            If Not goGlobals.LabModeBegin Then
                ' Created already signalled so FormClosing does not wait when no tick has started
                ' an update yet.
                moUpdatingOptionableComplete = New System.Threading.ManualResetEvent(True)
                ' The setting is in seconds: a value of 30 gives a 30000 ms timer interval.
                tmrUpdateChain.Interval = goGlobals.OptionChainUpdateInterval * 1000             'Seconds to milliseconds
                tmrUpdateChain.Enabled = True
                mdChainLastUpdated = moDP.OptionData.MostRecentQuoteTime
            End If

            'This populates the options data options drop down
            ctlTrade.ctlOrderQuick.RefreshOrderData()

        End If

        ' The finder is enabled only with option support, and then either the plan has not started
        ' or the second options module is authorised.
        optOptionFinder.Enabled = bOptionSupport AndAlso (Not moTradePlan.Started OrElse goSecurity.AuthorizedOptionsModule2)  '##DEACTIVATEOPTFINDER3

    End Sub

    ''' <summary>
    ''' Each tick starts one asynchronous chain update for moDP and returns. UpdateChainComplete
    ''' finishes it later and signals the wait handle, so closing can tell whether a request is
    ''' still running.
    ''' </summary>
    Private Sub tmrUpdateChain_Tick(sender As Object, e As EventArgs) Handles tmrUpdateChain.Tick

        SyncLock (Me)
            If mbClosing = True Then
                Exit Sub
            End If
        End SyncLock

        ' re-enterable thread.  only fire one of these at a time.
        Static bSync As Boolean
        ' bSync is shared by all ticks through Static; a tick arriving while another is still
        ' inside this method returns at once.
        If bSync = True Then
            Exit Sub
        End If

        bSync = True

        Try
            ' Both checks leave through Finally, so bSync is still cleared.
            If moUpdatingOptionableComplete Is Nothing Then Exit Try
            If goOptionsDataManager Is Nothing Then Exit Try

            ' Marks an update as in flight; it is set again in UpdateChainComplete's Finally.
            moUpdatingOptionableComplete.Reset()

            ' moDP is passed as the async state and comes back as oResult.AsyncState, which
            ' UpdateChain then reads.
            goOptionsDataManager.BeginUpdateOptionable(moDP.Symbol, moDP.Country, moDP.Exchange, enuSymbolType.Unknown, True, False, moDP,
                                                   AddressOf UpdateChainComplete)

        Finally
            bSync = False
        End Try

    End Sub

    ''' <summary>
    ''' May run off the UI thread. It ends the async call, stops if the form is closing or shut
    ''' down, otherwise runs UpdateChain on the UI thread. The Exit Sub inside Try still runs
    ''' Finally, so the wait handle is signalled on every path through the Try block.
    ''' </summary>
    Private Sub UpdateChainComplete(ByVal oResult As CallaRo.CUpdateOptionableAsyncResult)

        goOptionsDataManager.EndUpdateOptionable(oResult)
        Try

            Dim oDP As CallaRo.CNSDPBase = CType(oResult.AsyncState, CallaRo.CNSDPBase)
            Dim bInvokeRequired As Boolean = Me.InvokeRequired

            ' The flags are read under the same lock FormClosing uses to set mbClosing, so once
            ' closing has begun no new Invoke is attempted.
            SyncLock (Me)
                If mbClosing OrElse mbShutdown Then
                    Exit Sub
                End If
            End SyncLock

            If bInvokeRequired Then
                ' Invoke is synchronous, so Finally signals only after UpdateChain has finished on
                ' the UI thread.
                Me.Invoke(moUpdateChainDelegate, New Object() {oDP})
            Else
                UpdateChain(oDP)
            End If
        Catch ex As ObjectDisposedException
            modOTError.Log("frmTrademanager.UpdateChainComplete 'Object Disposed' error: " & ex.Message)
        Finally
            ' Releases a FormClosing call that may be waiting up to 30 seconds for this update.
            moUpdatingOptionableComplete.Set()
        End Try

    End Sub

    ''' <summary>
    ''' Skips work unless both the call and put chains exist. It then chooses a full finder refresh,
    ''' RefreshChain(False), or a light one, RefreshChain(True), and finally updates position values
    ''' from the new prices.
    ''' </summary>
    Private Sub UpdateChain(ByVal oDP As CallaRo.CNSDPBase)

        If moDP Is Nothing OrElse moDP.OptionData Is Nothing OrElse
                        moDP.OptionData.Chain(True) Is Nothing OrElse
                        moDP.OptionData.Chain(False) Is Nothing Then Exit Sub

        mdChainLastUpdated = oDP.OptionData.MostRecentQuoteTime

        ' A full refresh happens when the newest quote is from an earlier calendar day or either
        ' count changed. For example, 40 calls and 38 puts before and 42 calls now gives a full
        ' refresh and stores 42 and 38. Same-day quotes with unchanged counts get the light
        ' refresh.
        Dim nNewNumCalls As Integer = moDP.OptionData.Chain(True).Count
        Dim nNewNumPuts As Integer = moDP.OptionData.Chain(False).Count

        'roll up pricing every 24 hours.
        If Now.Date.Subtract(mdChainLastUpdated.Date).TotalDays >= 1 OrElse nNewNumCalls <> mnPrevNumCalls OrElse nNewNumPuts <> mnPrevNumPuts Then
            mnPrevNumCalls = nNewNumCalls
            mnPrevNumPuts = nNewNumPuts
            ctlOptionFinder.RefreshChain(False)
        Else
            ctlOptionFinder.RefreshChain(True)
        End If

        ' update this so users immediately see their current positions with the updated option chain price data
        ctlTrade.ctlTradePositions.UpdatePositionsFromChain(oDP)

    End Sub

    ''' <summary>
    ''' Checking an option button fires its CheckedChanged handler, which switches mnTradeArea
    ''' before the selections below are applied. The clone is taken after those adjustments, so
    ''' FormClosing measures edits from the moment the form appears.
    ''' </summary>
    Public Sub ShowUI(ByVal nTradeInterface As QuariRex.modBrokerageUtility.enuTradeInterface,
                       ByVal bEditingStop As Boolean, ByVal nSelectedStep As Integer, ByVal nSelectedCondition As Integer)

        ' Both the quick and the full trade manager interfaces use the trade manager area.
        optTradeManager.Checked = (nTradeInterface = enuTradeInterface.QuickInterface OrElse nTradeInterface = enuTradeInterface.TradeManagerInterface)
        optTradePlan.Checked = (nTradeInterface = enuTradeInterface.TradePlanInterface)
        optTradeSummary.Checked = (nTradeInterface = enuTradeInterface.TradeSummaryInterface)
        optOptionFinder.Checked = (nTradeInterface = enuTradeInterface.OptionFinder)

        ' Every interface except QuickInterface opens expanded.
        ExpandCollapse(nTradeInterface <> enuTradeInterface.QuickInterface OrElse nTradeInterface = enuTradeInterface.OptionFinder)

        SetSelections(nSelectedStep, nSelectedCondition)

        ' A started plan opened in the trade manager area, when not editing a stop, gets a new
        ' order at its current step. The condition index is clamped from negative to 0 before
        ' selecting it.
        If bEditingStop = False AndAlso moTradePlan.Started AndAlso mnTradeArea = enuArea.enuAreaTradeManager Then
            ctlTrade.AddOrder(moTradePlan.CurrentStep, -1)

            If nSelectedCondition < 0 Then
                nSelectedCondition = 0
            End If

            ctlTrade.SetSelections(nSelectedStep, nSelectedCondition, 0)
        End If

        ' Baseline used by FormClosing's unsaved-change test.
        moStartPlan = moTradePlan.Clone(mcolStops, moOTUtility)

        ' On the first Show, frmTradeManager_Load restores the saved position.
        Show()

        If nTradeInterface = enuTradeInterface.OptionFinder Then
            ' A finder configured to auto-run starts searching immediately; otherwise its UI stays
            ' disabled until the user acts.
            If ctlOptionFinder.AutoRun Then ctlOptionFinder.RunFinder(True, ctlOptionFinder.Direction) Else ctlOptionFinder.EnableFinderUI(False)
        End If

        ' Set after Show so events raised while the controls are first shown are ignored by the
        ' order-info handlers.
        mbShown = True

        With moDP
            moOTUtility.RefreshChart(.Symbol, .Country, .Exchange, .SymbolType)
        End With

    End Sub

    ''' <summary>
    ''' The flag must be set before Close so FormClosing performs a real close without prompting
    ''' instead of hiding.
    ''' </summary>
    Public Sub Shutdown()
        mbShutdown = True
        Close()
    End Sub

    ''' <summary>
    ''' Only the trade manager and trade plan areas keep step and condition selections; the other
    ''' areas ignore this call.
    ''' </summary>
    Public Sub SetSelections(ByVal nSelectedStep As Integer, ByVal nSelectedCondition As Integer)
        If mnTradeArea = enuArea.enuAreaTradeManager Then
            ctlTrade.SetSelections(nSelectedStep, nSelectedCondition, 0)
        Else
            If mnTradeArea = enuArea.enuAreaTradePlan Then
                ctlTradePlanEditor.SetSelections(nSelectedStep, nSelectedCondition)
            End If
        End If
    End Sub

    ''' <summary>
    ''' A hidden form ignores position updates.
    ''' </summary>
    Public Sub UpdatePosition(ByVal oPositionManager As CallaRo.IPositionManager)
        If Visible = False Then
            Exit Sub
        End If

        ctlTrade.UpdatePosition(oPositionManager)
    End Sub

    ''' <summary>
    ''' This global function updates the main trade manager's trade plan
    ''' with the plan passed in from an option finder trade.
    ''' </summary>
    ''' <param name="oTradePlan"></param>
    ''' <param name="bCopyLongPlan"></param>
    ''' <param name="bCheckPosition"></param>
    ''' <remarks>This is a copy of refresh link on the trade manager form
    '''          with support for updating the main trade plan with the
    '''          plan from the option finder instead of the other way around
    ''' </remarks>
    Public Sub UpdateTradePlan(ByVal oTradePlan As CallaRo.ITradePlan, ByVal bCopyLongPlan As Boolean, ByVal bCheckPosition As Boolean, ByVal bOptionFinder As Boolean)

        ' Adopts a plan from a template, the custom plan or the option finder. It keeps the
        ' current plan's identity fields, adjusts quantity, may let the owner apply a position,
        ' re-snapshots, re-applies the spread ratio, clamps the old selections to the new plan and
        ' shows it in the current area.
        Dim nCurStep As Integer, nCurCondition As Integer
        Dim oCurStep As CallaRo.ITradeStep
        Dim bLocked As Boolean


        ' Selections are read from the old plan before it is replaced; negative results mean
        ' nothing is selected and become 0.
        GetCurrentSelections(nCurStep, nCurCondition, bLocked)
        If nCurStep < 0 Then
            nCurStep = 0
        End If

        If nCurCondition < 0 Then
            nCurCondition = 0
        End If

        mbCopyLongPlan = bCopyLongPlan

        ' retain original trade plan options, symbol, etc. 
        oTradePlan.AccountName = moTradePlan.AccountName
        ' The incoming plan inherits account, quantity, symbol, market, period and exchange from
        ' the current one, so loading a template or finder plan never changes what is traded.
        oTradePlan.InitialQuantity = moTradePlan.InitialQuantity
        oTradePlan.Symbol = moTradePlan.Symbol
        oTradePlan.Country = moTradePlan.Country
        oTradePlan.Exchange = moTradePlan.Exchange
        oTradePlan.SymbolType = moTradePlan.SymbolType
        oTradePlan.Periodicity = moTradePlan.Periodicity
        oTradePlan.Compression = moTradePlan.Compression
        oTradePlan.TPExchange = moTradePlan.TPExchange

        'for option finder trades, we set the initial quantity to 100 in the trade manager explicitly
        If bOptionFinder Then
            ' Finder plans always start from 100, which the option-order rounding below keeps at
            ' 100.
            oTradePlan.InitialQuantity = 100
        End If

        ' for option trade managers, the quantity field represents number of contracts.
        If oTradePlan.HasOptionOrders Then
            ' The quantity is rounded to a whole multiple of 100. For 250: 0.01 × 250 is 2.5, CInt
            ' rounds to even giving 2, 2 / 0.01 is about 200, and Fix gives 200. A quantity of 40
            ' becomes 0.
            oTradePlan.InitialQuantity = Fix((CInt(0.01F * oTradePlan.InitialQuantity) / 0.01F))
        End If

        If bCheckPosition = True Then
            ' The handler may replace oTradePlan through the ByRef argument; whether a position
            ' was applied is discarded.
            RaiseEvent OnPositionCheck(moDP, oTradePlan, Nothing)
        End If

        ' Re-snapshotting makes the close prompt compare against the adopted plan, not the one it
        ' replaced.
        moTradePlan = oTradePlan

        moStartPlan = moTradePlan.Clone(mcolStops, moOTUtility)
        ' mfSpreadRatio is 0 unless Initialize found a spread symbol or the user changed the
        ' ratio.
        moTradePlan.ApplySpreadRatio(mfSpreadRatio)

        ' make sure these selections are valid.
        Do While nCurStep >= moTradePlan.Steps.Count
            nCurStep -= 1
        Loop
        ' The loop above walks the step back until it exists: with 3 steps and old step 5 it ends
        ' at 2. An empty plan leaves -1 and the condition is not clamped. The condition is clamped
        ' the same way within the chosen step.
        If nCurStep >= 0 Then
            oCurStep = moTradePlan.Steps(nCurStep)
            Do While nCurCondition >= oCurStep.Conditions.Count
                nCurCondition -= 1
            Loop
        End If

        ' Only the area currently in front is updated; in the finder area nothing is pushed here.
        SetPlanInControls(moTradePlan, mnTradeArea, nCurStep, nCurCondition)

        With moDP
            moOTUtility.RefreshChart(.Symbol, .Country, .Exchange, .SymbolType)
        End With

    End Sub

    ' overloaded functions for passing information between the option finder form and the expanded user interface form
    Public Sub GetSymbolPC(ByRef sSymbol As String, ByRef sCountry As String, ByRef sExchange As String,
       ByRef nSymbolType As enuSymbolType, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short)

        ' Returns the working plan's identity and period through the ByRef arguments.
        With moTradePlan
            sSymbol = .Symbol
            sCountry = .Country
            sExchange = .Exchange
            nSymbolType = .SymbolType
            nPeriodicity = .Periodicity
            nCompression = .Compression
        End With

    End Sub

    ' updates for the case where we have changed symbols in the popup expanded form.
    Public Function SymbolMatch(ByVal sSymbol As String, ByVal sCountry As String,
                                ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean

        ' Answers whether a symbol belongs to this window. For a plan built from a pair template,
        ' each field may match either leg of the pair independently, so the symbol can match leg 1
        ' while the country matches leg 2. Otherwise all four fields must equal the working
        ' plan's. String CompareTo is case-sensitive whatever Option Compare Text says.
        Dim bMatch As Boolean
        Dim bPairTrade As Boolean

        ' When the caller itself names a spread, the comparison is made directly against the plan
        ' rather than against its legs.
        Select Case nSymbolType
            Case enuSymbolType.RatioSpread, enuSymbolType.Spread
                bPairTrade = False
            Case Else
                ' make sure to accept this as a match in charting if we are viewing a data symbol
                bPairTrade = moTradePlan.TemplateTarget = CallaRo.ITradePlanTemplate.enuTemplateTarget.enuPairTemplates
        End Select


        If bPairTrade Then
            bMatch = (moDP.PairDP1.Symbol.CompareTo(sSymbol) = 0) OrElse (moDP.PairDP2.Symbol.CompareTo(sSymbol) = 0)
            bMatch = bMatch AndAlso (moDP.PairDP1.Country.CompareTo(sCountry) = 0 OrElse moDP.PairDP2.Country.CompareTo(sCountry) = 0)
            bMatch = bMatch AndAlso (moDP.PairDP1.Exchange.CompareTo(sExchange) = 0 OrElse moDP.PairDP2.Exchange.CompareTo(sExchange) = 0)
            bMatch = bMatch AndAlso (moDP.PairDP1.SymbolType.CompareTo(nSymbolType) = 0 OrElse moDP.PairDP2.SymbolType.CompareTo(nSymbolType) = 0)
        Else
            bMatch = moTradePlan.Symbol.CompareTo(sSymbol) = 0
            bMatch = bMatch AndAlso moTradePlan.Country.CompareTo(sCountry) = 0
            bMatch = bMatch AndAlso moTradePlan.Exchange.CompareTo(sExchange) = 0
            bMatch = bMatch AndAlso moTradePlan.SymbolType.CompareTo(nSymbolType) = 0
        End If

        Return bMatch

    End Function

    ''' <summary>
    ''' The object overloads return False for Nothing and otherwise compare the object's symbol,
    ''' country, exchange and type with the field overload.
    ''' </summary>
    Public Function SymbolMatch(ByVal oTradePlan As CallaRo.ITradePlan) As Boolean

        If oTradePlan Is Nothing Then
            Return False
        Else
            With oTradePlan
                Return SymbolMatch(.Symbol, .Country, .Exchange, .SymbolType)
            End With
        End If

    End Function

    Public Function SymbolMatch(ByVal oPositionMgr As CallaRo.IPositionManager) As Boolean

        If oPositionMgr Is Nothing Then
            Return False
        Else
            With oPositionMgr
                Return SymbolMatch(.Symbol, .Country, .Exchange, .SymbolType)
            End With
        End If

    End Function

    Public Function SymbolMatch(ByVal oDP As CallaRo.CNSDPBase) As Boolean

        If oDP Is Nothing Then
            Return False
        Else
            With oDP
                Return SymbolMatch(.Symbol, .Country, .Exchange, .SymbolType)
            End With
        End If

    End Function

    ''' <summary>
    ''' Adds a period test to SymbolMatch: the working plan's periodicity and compression must also
    ''' equal the arguments.
    ''' </summary>
    Public Function SymbolPCMatch(ByVal oRTData As IOTRTData,
             ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean

        Dim bMatch As Boolean
        Dim bPeriodMatch As Boolean

        If oRTData Is Nothing Then
            Return False
        Else
            With oRTData
                bMatch = SymbolMatch(.Symbol, .Country, .Exchange, .SymbolType)
                If bMatch Then
                    bPeriodMatch = (moTradePlan.Periodicity = nPeriodicity) AndAlso
                                        (moTradePlan.Compression = nCompression)
                End If
            End With

            Return bMatch AndAlso bPeriodMatch

        End If

    End Function

    ' product manager template handlers.
    Public Sub AddTemplate(ByVal oTemplate As CallaRo.ITradePlanTemplate)
        ' Only the template's name is passed to the picker.
        ctlTradePlanSource.AddTemplate(oTemplate.TemplateName)
    End Sub

    Public Sub RemoveTemplate(ByVal nTarget As CallaRo.ITradePlanTemplate.enuTemplateTarget, ByVal sName As String)
        ctlTradePlanSource.RemoveTemplate(sName)
    End Sub

    Public Sub UpdateTemplateList(ByVal listTemplates As List(Of String))
        ctlTradePlanSource.UpdateTemplateList(listTemplates)
    End Sub

    ''' <summary>
    ''' Reads step and condition selections from whichever area keeps them. The finder and summary
    ''' areas report 0 and 0 and leave bLocked as the caller passed it; the trade control's multiple
    ''' value is discarded.
    ''' </summary>
    Public Sub GetCurrentSelections(ByRef nCurrentStep As Integer,
                     ByRef nCurrentCondition As Integer, ByRef bLocked As Boolean)
        Dim nMultiple As Integer

        If mnTradeArea = enuArea.enuAreaTradeManager Then
            ctlTrade.GetSelections(nCurrentStep, nCurrentCondition, nMultiple)
            bLocked = False
        ElseIf Me.mnTradeArea = enuArea.enuAreaTradePlan Then
            Me.ctlTradePlanEditor.GetCurrentSelections(nCurrentStep, nCurrentCondition, bLocked)
        Else
            nCurrentStep = 0
            nCurrentCondition = 0
        End If

    End Sub

    ''' <summary>
    ''' Pushes the working plan into both the trade control and the editor whatever area is showing,
    ''' keeping the current selections.
    ''' </summary>
    Public Sub RefreshPlanView()
        Dim nCurStep As Integer, nCurCondition As Integer
        Dim bLocked As Boolean

        GetCurrentSelections(nCurStep, nCurCondition, bLocked)
        ctlTrade.UpdateTradePlan(moTradePlan, nCurStep, nCurCondition)
        ctlTradePlanEditor.EditTradePlan(moTradePlan, nCurStep, nCurCondition, False, bLocked, False)

    End Sub

    ''' <summary>
    ''' Refreshes the condition in the active area's control, then in every open frmEditCondition
    ''' owned by this form that is editing the same step and condition.
    ''' </summary>
    Public Sub UpdateCondition(ByVal nStepIndex As Integer, ByVal nConditionIndex As Integer)


        If mnTradeArea = enuArea.enuAreaTradeManager Then
            ctlTrade.UpdateCondition(nStepIndex, nConditionIndex)
        ElseIf mnTradeArea = enuArea.enuAreaTradePlan Then
            ctlTradePlanEditor.UpdateCondition(nStepIndex, nConditionIndex)
        End If

        Dim oEditCondition As frmEditCondition
        ' Other owned form types in the loop are skipped.
        For Each oForm As Form In OwnedForms
            ' Only owned forms that are a frmEditCondition are checked; other owned forms are skipped.
            If TypeOf oForm Is frmEditCondition Then
                oEditCondition = CType(oForm, frmEditCondition)
                If oEditCondition.Step = nStepIndex AndAlso
                           oEditCondition.Condition = nConditionIndex Then
                    oEditCondition.RefreshData()
                End If
            End If
        Next oForm

    End Sub

    Public Sub UpdateOrder(ByVal nStepIndex As Integer, ByVal nConditionIndex As Integer, ByVal nOrder As Integer)

        If mnTradeArea = enuArea.enuAreaTradeManager Then
            ctlTrade.UpdateOrder(nStepIndex, nConditionIndex, nOrder)
        ElseIf Me.mnTradeArea = enuArea.enuAreaTradePlan Then
            ctlTradePlanEditor.UpdateOrder(nStepIndex, nConditionIndex, nOrder)
        End If

    End Sub

    ''' <summary>
    ''' Before ShowUI has finished, both ByRef arguments are left as the caller passed them. In the
    ''' finder area the finder's own candidate plan is returned instead of the working plan.
    ''' </summary>
    Public Sub GetValues(ByRef oTradePlan As CallaRo.ITradePlan, ByRef bOptionFinder As Boolean)

        If Not mbShown Then
            Exit Sub
        End If

        If mnTradeArea = enuArea.enuAreaOptionFinder Then
            oTradePlan = ctlOptionFinder.GetPlan(False)
        Else
            oTradePlan = moTradePlan
        End If

        bOptionFinder = (mnTradeArea = enuArea.enuAreaOptionFinder)

    End Sub

#End Region

#Region " Event Handlers "

    ''' <summary>
    ''' Parents the window to the main application handle, then restores the saved position and size
    ''' from settings.
    ''' </summary>
    Private Sub frmTradeManager_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim oIni As CIni

        oIni = New CIni(BrokerageDBPath(), INITableName())

        SetParentWindow(moOTUtility.MainHandle(), Handle.ToInt32)

        ' make sure we restore called method AFTER setting the proper window handle
        oIni.RestoreFormPosition(Me, Location, Size)
        oIni.Dispose()

        ' Set after restoring the position so the taskbar button reflects the final window.
        ShowInTaskbar = True

    End Sub

    ''' <summary>
    ''' Order of checks: a running finder search blocks closing; unsaved edits ask for confirmation;
    ''' then, unless Shutdown was called, the close is cancelled and the form only hides. Either way
    ''' the chain timer stops and any in-flight chain request is waited on. A real close saves each
    ''' control's preferences and the window position.
    ''' </summary>
    Private Sub frmTradeManager_FormClosing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.FormClosing

        ' Closing is refused while the option finder area is searching, except during Shutdown.
        e.Cancel = (Not mbShutdown AndAlso mnTradeArea = enuArea.enuAreaOptionFinder AndAlso ctlOptionFinder.RunningFinder)

        If e.Cancel Then
            Exit Sub
        End If

        Dim oIni As CIni
        Dim nAnswer As MsgBoxResult

        ' if started, we can cancel, which is done by reversing the created trade plan.
        If mbShutdown = False AndAlso mbPlanSubmitted = False AndAlso moTradePlan.CompareTo(moStartPlan, False) <> 0 Then
            ' Only Yes continues; No and Cancel both keep the form open with its edits.
            nAnswer = MsgBox(
              TL("Are you sure you want to cancel your changes?"),
              MsgBoxStyle.YesNoCancel, TL("Cancel Changes?"))
            e.Cancel = (nAnswer <> MsgBoxResult.Yes)

            If e.Cancel Then
                Exit Sub
            End If
        End If

        ' don't respond to closing event if it happened from the main window closing.
        e.Cancel = (mbShutdown = False)

        ' if closing is allowed, we are officially closing.  get rid of the windows.
        tmrUpdateChain.Enabled = False

        ' mbClosing is set before the wait below so a completion arriving now exits before calling
        ' Invoke, which would need the UI thread this handler is holding.
        SyncLock (Me)
            mbClosing = True
        End SyncLock

        'the reason for this is because of how expensive options data manager is
        'and the fact that we may be in the middle of a getoptionchain5.aspx call serverside. 

        If Not moUpdatingOptionableComplete Is Nothing AndAlso Not moUpdatingOptionableComplete.WaitOne(0, True) Then
            ' Blocks the UI thread for up to 30 seconds when a chain update is still in flight,
            ' then continues regardless.
            moUpdatingOptionableComplete.WaitOne(30000)
        End If

        ' e.Cancel is True here for every close except Shutdown, so the form hides and tells the
        ' owner the session ended; the hidden form keeps its plan and controls.
        If e.Cancel Then
            Me.Hide()
            RaiseEvent OnSessionClosed()
        Else

            ' reset user preferences to ini.
            oIni = New CIni(BrokerageDBPath(), INITableName())

            ' Each area control saves its own preferences into the shared settings object before
            ' the form position is stored.
            ctlTrade.Terminate(oIni)
            ctlTradePlanEditor.Terminate(oIni)
            ctlTradeSummary.Terminate(oIni)
            ctlOptionFinder.Terminate(oIni)

            ' retain form rectangles.
            oIni.SaveFormPosition(Me)
            oIni.Dispose()

        End If

    End Sub

    ''' <summary>
    ''' Each option button's handler switches the area and highlights itself when checked and
    ''' restores the default colour when unchecked. This one leaves the expanded state unchanged;
    ''' the other three always expand.
    ''' </summary>
    Private Sub optTradeManager_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optTradeManager.CheckedChanged

        If optTradeManager.Checked Then
            ShowTradeArea(enuArea.enuAreaTradeManager)
            optTradeManager.BackColor = Color.LightGoldenrodYellow
        Else
            optTradeManager.BackColor = SystemColors.Control
        End If

    End Sub

    Private Sub optTradePlan_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optTradePlan.CheckedChanged

        If optTradePlan.Checked Then
            ShowTradeArea(enuArea.enuAreaTradePlan)
            ExpandCollapse(True)
            optTradePlan.BackColor = Color.LightGoldenrodYellow
        Else
            optTradePlan.BackColor = SystemColors.Control
        End If

    End Sub

    Private Sub optOptionFinder_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optOptionFinder.CheckedChanged

        If optOptionFinder.Checked Then
            ShowTradeArea(enuArea.enuAreaOptionFinder)
            ExpandCollapse(True)
            optOptionFinder.BackColor = Color.LightGoldenrodYellow
        Else
            optOptionFinder.BackColor = SystemColors.Control
        End If

    End Sub

    Private Sub optTradeSummary_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optTradeSummary.CheckedChanged

        If optTradeSummary.Checked Then
            ShowTradeArea(enuArea.enuAreaTradeSummary)
            ExpandCollapse(True)
            optTradeSummary.BackColor = Color.LightGoldenrodYellow
        Else
            optTradeSummary.BackColor = SystemColors.Control
        End If

    End Sub

    ''' <summary>
    ''' Wired to the Quick Trade menu item by AddHandler in CreateMainMenu.
    ''' </summary>
    Private Sub mnuViewQuickTrade_Click(ByVal sender As System.Object, ByVal e As EventArgs)
        RaiseEvent OnViewQuickTrade(moDP)
    End Sub

    ''' <summary>
    ''' Loads five brokerage preferences with defaults, asks the order support which time-in-force
    ''' values an equity limit order allows, shows the settings dialog, and writes all five back
    ''' only when the user presses OK.
    ''' </summary>
    Private Sub mnuSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim oIni As CIni
        Dim oForm As frmTradeSettings
        Dim nTradeInterface As modBrokerageUtility.enuTradeInterface
        Dim nOrderType As CallaRo.IOrder.enuOrderType
        Dim nQuickOrderType As CallaRo.IOrder.enuOrderType
        Dim nOrderTIF As CallaRo.IOrder.enuTimeInForce
        Dim bUseTradeConfirm As Boolean
        Dim nOrderTIFs() As CallaRo.IOrder.enuTimeInForce
        Dim nResult As System.Windows.Forms.DialogResult

        oIni = New CIni(BrokerageDBPath(), INITableName())

        oForm = New frmTradeSettings

        nTradeInterface = CType(oIni.LoadData("Brokerage Options", "Default Trade Interface", 1), modBrokerageUtility.enuTradeInterface)
        nOrderType = CType(oIni.LoadData("Brokerage Options", "Default Order Type", 25),
                                             CallaRo.IOrder.enuOrderType)
        nQuickOrderType = CType(oIni.LoadData("Brokerage Options", "Default Order Type When Clicking", 11),
                                             CallaRo.IOrder.enuOrderType)
        nOrderTIF = CType(oIni.LoadData("Brokerage Options", "Default Order TIF", 4),
                                          CallaRo.IOrder.enuTimeInForce)
        bUseTradeConfirm = oIni.LoadData("Brokerage Options", "Use Trade Confirmation", True)


        ' nOrderTIFs is filled through the ByRef argument; the other outputs are not wanted.
        moOrderSupport.GetOrderTypeSupport(CallaRo.enuSymbolType.Equity, CallaRo.IOrder.enuOrderType.Limit,
                                       Nothing, Nothing, nOrderTIFs, Nothing)

        oForm.Initialize(nTradeInterface, nOrderType, nQuickOrderType, nOrderTIFs, nOrderTIF, bUseTradeConfirm, moOrderSupport.PaperBased)

        nResult = oForm.ShowDialog(Me)

        If nResult = System.Windows.Forms.DialogResult.OK Then

            ' grab values from the user
            oForm.GetValues(nTradeInterface, nOrderType, nQuickOrderType, nOrderTIF, bUseTradeConfirm)
            ' and save them to the ini file.
            oIni.SaveData("Brokerage Options", "Default Trade Interface", nTradeInterface)
            oIni.SaveData("Brokerage Options", "Default Order Type", nOrderType)
            oIni.SaveData("Brokerage Options", "Default Order Type When Clicking", nQuickOrderType)
            oIni.SaveData("Brokerage Options", "Default Order TIF", nOrderTIF)
            oIni.SaveData("Brokerage Options", "Use Trade Confirmation", bUseTradeConfirm)

        End If

        oForm.Dispose()
        oIni.Dispose()

    End Sub

    ''' <summary>
    ''' The trade control's cancel, submit, collapse and expand requests map directly onto this
    ''' form's methods.
    ''' </summary>
    Private Sub ctlTrade_OnCancel() Handles ctlTrade.OnCancel
        CancelPlan()
    End Sub

    Private Sub ctlTrade_OnSubmit() Handles ctlTrade.OnSubmit
        SubmitPlan()
    End Sub

    Private Sub ctlTrade_OnCollapse() Handles ctlTrade.OnCollapse
        ExpandCollapse(False)
    End Sub

    Private Sub ctlTrade_OnExpand() Handles ctlTrade.OnExpand
        ExpandCollapse(True)
    End Sub

    ''' <summary>
    ''' Resizes only when the trade control's content size differs from its current bounds, keeping
    ''' the expanded state.
    ''' </summary>
    Private Sub ctlTrade_LayoutPerformed() Handles ctlTrade.OnLayoutPerformed
        If ctlTrade.ActualHeight() <> ctlTrade.Height OrElse Not ctlTrade.ActualWidth() = ctlTrade.Width Then
            DoResize(mbIsExpanded)
        End If
    End Sub

    ''' <summary>
    ''' Quantity, spread ratio and direction changes are applied only after the form is shown and
    ''' only in the trade plan area, then the editor is redrawn with the current selections.
    ''' </summary>
    Private Sub ctlGlobalOrderInfo_OnQuantityChanged(ByVal fQuantity As Single) Handles ctlGlobalOrderInfo.OnQuantityChanged

        If Not mbShown OrElse mnTradeArea <> enuArea.enuAreaTradePlan Then
            Exit Sub
        End If

        moTradePlan.InitialQuantity = fQuantity

        Dim bLocked As Boolean
        Dim nCurStep As Integer, nCurCondition As Integer
        GetCurrentSelections(nCurStep, nCurCondition, bLocked)
        ctlTradePlanEditor.EditTradePlan(moTradePlan, nCurStep, nCurCondition, False, bLocked, False)

    End Sub

    ''' <summary>
    ''' The ratio is cached so UpdateTradePlan re-applies it to plans loaded later.
    ''' </summary>
    Private Sub ctlGlobalOrderInfo_OnSpreadRatioChanged(ByVal fSpreadRatio As Single) Handles ctlGlobalOrderInfo.OnSpreadRatioChanged

        If Not mbShown OrElse mnTradeArea <> enuArea.enuAreaTradePlan Then
            Exit Sub
        End If

        mfSpreadRatio = fSpreadRatio
        moTradePlan.ApplySpreadRatio(mfSpreadRatio)

        Dim nCurStep As Integer, nCurCondition As Integer
        Dim bLocked As Boolean
        GetCurrentSelections(nCurStep, nCurCondition, bLocked)
        ctlTradePlanEditor.EditTradePlan(moTradePlan, nCurStep, nCurCondition, False, bLocked, False)

    End Sub

    ''' <summary>
    ''' Switches the plan between long and short. Without a last record there is no close price, so
    ''' nothing happens. A template-based plan is reloaded from its template for the new side by the
    ''' owner; a custom plan, or one marked to copy the long plan, is flipped in place with Buy or
    ''' SellShort orders.
    ''' </summary>
    Private Sub ctlGlobalOrderInfo_OnTradeChanged(ByVal bLong As Boolean, ByVal bEither As Boolean) Handles ctlGlobalOrderInfo.OnTradeChanged

        If Not mbShown OrElse mnTradeArea <> enuArea.enuAreaTradePlan Then
            Exit Sub
        End If

        Dim nCurStep As Integer, nCurCondition As Integer
        Dim bLocked As Boolean
        Dim nLastRec As Integer = CTradePlanUtils.GetLastRec(moDP)

        If nLastRec < 0 Then
            Exit Sub
        End If

        GetCurrentSelections(nCurStep, nCurCondition, bLocked)

        ' StrComp with CompareMethod.Text treats "custom" in any letter case as the custom plan.
        If Not mbCopyLongPlan AndAlso StrComp(moTradePlan.TradePlanBase, "Custom", CompareMethod.Text) <> 0 Then
            RaiseEvent OnLoadTemplate(ctlTradePlanSource.SelectedTemplate, moOTUtility.ProfileName, bLong, moDP.Close(nLastRec), mbCopyLongPlan)
        Else
            If bLong Then
                moTradePlan.SetPlanDirection(CallaRo.IOrder.enuOrderAction.Buy)
            Else
                moTradePlan.SetPlanDirection(CallaRo.IOrder.enuOrderAction.SellShort)
            End If
            moTradePlan.LongSide = bLong
        End If

        ctlTradePlanEditor.EditTradePlan(moTradePlan, nCurStep, nCurCondition, False, bLocked, False)

    End Sub

    Private Sub ctlGlobalOrderInfo_OnCancelPlan() Handles ctlGlobalOrderInfo.OnCancelPlan
        CancelPlan()
    End Sub

    Private Sub ctlGlobalOrderInfo_OnSubmitPlan() Handles ctlGlobalOrderInfo.OnSubmitPlan
        SubmitPlan()
    End Sub

    ''' <summary>
    ''' Choosing "Custom" reloads the remembered custom plan with a position check. Any other
    ''' template is loaded by the owner using the current side and last close, which requires at
    ''' least one record.
    ''' </summary>
    Private Sub ctlTradePlanSource_OnLoadTemplate(ByVal sTemplate As String) Handles ctlTradePlanSource.OnLoadTemplate

        If StrComp(sTemplate, "Custom", CompareMethod.Text) = 0 Then
            UpdateTradePlan(moCustomPlan, mbCopyLongPlan, True, False)
        Else
            Dim nLastRec As Integer = CTradePlanUtils.GetLastRec(moDP)
            If nLastRec < 0 Then
                Exit Sub
            End If
            RaiseEvent OnLoadTemplate(sTemplate, moOTUtility.ProfileName, moTradePlan.LongSide, moDP.Close(nLastRec), mbCopyLongPlan)
        End If

    End Sub

    ''' <summary>
    ''' Chart refreshes requested by the editor are ignored while the form is hidden.
    ''' </summary>
    Private Sub ctlTradePlanEditor_OnRefreshChart() Handles ctlTradePlanEditor.OnRefreshChart

        If Not Visible Then
            Exit Sub
        End If

        With moTradePlan
            moOTUtility.RefreshChart(.Symbol, .Country, .Exchange, .SymbolType)
        End With

    End Sub

    Private Sub ctlOptionFinder_OnCancel() Handles ctlOptionFinder.OnCancel
        CancelPlan()
    End Sub

    ''' <summary>
    ''' The finder's plan is extended against the order support and moDP, adopted as a finder plan
    ''' (quantity 100), and shown by checking the trade manager button. UpdateTradePlan runs while
    ''' the finder area is still current and pushes nothing; the button's CheckedChanged then calls
    ''' ShowTradeArea, which shows the plan.
    ''' </summary>
    Private Sub ctlOptionFinder_OnTrade(ByVal oTradePlan As CallaRo.ITradePlan, ByVal bCopyLong As Boolean) Handles ctlOptionFinder.OnTrade
        oTradePlan.ExtendPlan(moOrderSupport, moDP, False, Nothing)
        UpdateTradePlan(oTradePlan, bCopyLong, True, True)
        optTradeManager.Checked = True
    End Sub

    ''' <summary>
    ''' Same path as OnTrade without ExtendPlan, ending in the trade plan editor.
    ''' </summary>
    Private Sub ctlOptionFinder_OnTradePlan(ByVal oTradePlan As CallaRo.ITradePlan, ByVal bCopyLong As Boolean) Handles ctlOptionFinder.OnTradePlan
        UpdateTradePlan(oTradePlan, bCopyLong, True, True)
        optTradePlan.Checked = True
    End Sub

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Builds the View (Quick Trade) and Settings menus at run time, so their handlers are attached
    ''' with AddHandler rather than Handles.
    ''' </summary>
    Private Sub CreateMainMenu(ByVal nSymbolType As CallaRo.enuSymbolType)

        Dim moMainMenu As New MainMenu
        Dim mnuView As New MenuItem
        Dim mnuSettings As New MenuItem
        Dim mnuViewQuickOrder As New MenuItem

        mnuView.Text = TL("View")
        mnuSettings.Text = TL("Settings")
        mnuViewQuickOrder.Text = TL("Quick Trade")

        AddHandler mnuSettings.Click, AddressOf mnuSettings_Click
        AddHandler mnuViewQuickOrder.Click, AddressOf mnuViewQuickTrade_Click

        mnuView.MenuItems.Add(mnuViewQuickOrder)

        ' Quick Trade is unavailable for spread and ratio spread symbols by disabling the whole
        ' View menu.
        If nSymbolType = enuSymbolType.Spread OrElse nSymbolType = enuSymbolType.RatioSpread Then
            mnuView.Enabled = False
        End If

        moMainMenu.MenuItems.Add(mnuView)
        moMainMenu.MenuItems.Add(mnuSettings)

        Menu = moMainMenu

    End Sub

    ''' <summary>
    ''' DoResize gets the new state as an argument, because mbIsExpanded still holds the old one
    ''' until the last line.
    ''' </summary>
    Private Sub ExpandCollapse(ByVal bExpand As Boolean)

        ctlTrade.SetExpandCollapse(bExpand)
        DoResize(bExpand)
        mbIsExpanded = bExpand

    End Sub

    ''' <summary>
    ''' Sets the outer form size. Collapsed, or the trade manager area expanded, it fits the trade
    ''' control's actual content. The plan, summary and finder areas use fixed heights of 850, 425
    ''' and 850 and the captured editor width, with 60 extra pixels for the finder.
    ''' </summary>
    Private Sub DoResize(ByVal bIsExpanded As Boolean)

        Dim nClientBorderWidth As Integer, nClientBorderHeight As Integer
        Dim nWidth As Integer
        Dim nClientWidth As Integer, nClientHeight As Integer

        ' Border width is the outer width minus the client width. The non-client height excludes
        ' one border width: Height 900, client 850 and border 16 give 34.
        nClientBorderWidth = Width - ClientSize.Width
        nClientBorderHeight = Height - ClientSize.Height - nClientBorderWidth

        ' Width example: border 16, trade margins 3 and 3, content width 600 gives 16 + 3 + 600 +
        ' 3 - 3 = 619.
        If bIsExpanded Then
            Select Case mnTradeArea
                Case enuArea.enuAreaTradeManager
                    nClientWidth = ctlTrade.ActualWidth()
                    nClientHeight = nClientBorderHeight + ctlTrade.Top + ctlTrade.ActualHeight() + ctlTrade.Margin.Bottom + nClientBorderWidth
                Case enuArea.enuAreaTradePlan
                    nClientWidth = mnTPEditorWidth
                    nClientHeight = HEIGHT_EXPANDED
                Case enuArea.enuAreaTradeSummary
                    nClientWidth = mnTPEditorWidth
                    nClientHeight = 425
                Case enuArea.enuAreaOptionFinder
                    nClientWidth = mnTPEditorWidth + 60
                    nClientHeight = 850
                Case Else
                    nClientWidth = mnTPEditorWidth
            End Select

            nWidth = nClientBorderWidth + ctlTrade.Margin.Left + nClientWidth + ctlTrade.Margin.Right - 3
        Else
            nClientHeight = nClientBorderHeight + ctlTrade.Top + ctlTrade.ActualHeight() + ctlTrade.Margin.Bottom + nClientBorderWidth
            nWidth = nClientBorderWidth + ctlTrade.Margin.Left + ctlTrade.ActualWidth() + ctlTrade.Margin.Right - 3
        End If

        ' The size is reset and repainted only when it differs, avoiding redundant layout passes
        ' on every trade control layout event.
        If (Height <> nClientHeight) OrElse Not Width = nWidth Then
            Size = New System.Drawing.Size(nWidth, nClientHeight)
            Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Shows the plan in the control for the given area. In the plan area the editor is locked when
    ''' the selected step already has a filled order, and the order-info control and template picker
    ''' follow the plan. The finder area receives nothing.
    ''' </summary>
    Private Sub SetPlanInControls(ByVal oTradePlan As CallaRo.ITradePlan, ByVal nTradeArea As enuArea,
                    ByVal nSelectedStep As Integer, ByVal nSelectedCondition As Integer)
        Dim oCurStep As CallaRo.ITradeStep

        Select Case nTradeArea
            Case enuArea.enuAreaTradeManager
                ctlTrade.UpdateTradePlan(oTradePlan, nSelectedStep, nSelectedCondition)
            Case enuArea.enuAreaTradePlan
                ' nSelectedStep must index an existing step; Item is not range-checked here.
                oCurStep = oTradePlan.Steps().Item(nSelectedStep)
                Dim bLocked As Boolean = oCurStep.HasFilledOrder()

                ctlGlobalOrderInfo.TradePlan = oTradePlan

                ctlTradePlanEditor.EditTradePlan(oTradePlan, nSelectedStep, nSelectedCondition, False, bLocked, False)
                ctlTradePlanSource.SelectTemplateByName(oTradePlan.TradePlanBase)

            Case enuArea.enuAreaTradeSummary
                ctlTradeSummary.UpdateTradePlan(oTradePlan, nSelectedStep, nSelectedCondition)
            Case Else
                ' do nothing.
        End Select

    End Sub

    ''' <summary>
    ''' Switches the front area. Entering the finder first makes sure an option chain exists; if it
    ''' cannot be downloaded the user is told and the area stays unchanged. It then keeps the
    ''' finder's graph in step with the application's graph list, shows the plan in the new area's
    ''' control, brings that control to the front and resizes. The busy cursor is always cleared in
    ''' Finally.
    ''' </summary>
    Private Sub ShowTradeArea(ByVal nTradeArea As enuArea)

        ' avoid closing and re-launching the same window.
        If mnTradeArea = nTradeArea Then
            Exit Sub
        End If

        ' goMouse may be Nothing, so both Busy and Done are guarded.
        If goMouse IsNot Nothing Then
            goMouse.Busy()
        End If

        Dim oFinderGraph As CallaRo.IOTGraph
        Dim sError As String

        Try
            ' we need to retain these lines in case the option finder was initially
            ' shown at startup and not through clicking on the option finder button.
            If nTradeArea = enuArea.enuAreaOptionFinder AndAlso Not moDP.OptionData.HasChain Then
                ' On a failed download the Exit Sub happens before mnTradeArea changes, so the
                ' previous area stays current and a later click retries.
                If CTradePlanUtils.UpdateOptionsData(moDP.Symbol, moDP.Country, moDP.Exchange, moDP.SymbolType, True, False, sError) Then
                    ctlOptionFinder.InitOptionChain()
                Else
                    MsgBox(TL("Options data could not be updated for '%1', please try again later.", moDP.Symbol), MsgBoxStyle.Information, TL("Options Download Failure"))
                    Exit Sub
                End If
            End If

            ' Assigned only after the chain check succeeds.
            mnTradeArea = nTradeArea

            ' Read before the branches so the graph can be saved or dropped when leaving the
            ' finder.
            oFinderGraph = ctlOptionFinder.Graph

            ' retain the newly modified option graph indicators.
            ' otherwise, make sure to remove the duplicated UI indicator from the regular application UI.
            If nTradeArea <> enuArea.enuAreaOptionFinder Then
                ' Leaving for any non-finder area: a graph with a non-zero tag has its settings
                ' read and is deleted from the application's graph list; a graph with no tag or a
                ' zero tag is simply detached from the finder.
                If Not oFinderGraph Is Nothing AndAlso
                    Not oFinderGraph.GetTag Is Nothing AndAlso CInt(oFinderGraph.GetTag()) <> 0 Then

                    oFinderGraph.GetSettings()
                    With moDP
                        moOTUtility.DeleteGraph(.Symbol, .Country, .Exchange, .SymbolType, .Periodicity, .Compression, oFinderGraph)
                    End With
                Else        ' remove graph without saving it.
                    ctlOptionFinder.Graph = Nothing
                End If
            Else
                ' Entering the finder: its graph is added to the application only if no graph with
                ' the same symbol, period, type and tag is already registered, preventing
                ' duplicates.
                If Not oFinderGraph Is Nothing Then
                    With moDP
                        If moOTUtility.GetGraph(.Symbol, .Country, .Exchange, .SymbolType, .Periodicity, .Compression, oFinderGraph.Type, CInt(oFinderGraph.GetTag())) Is Nothing Then
                            moOTUtility.AddGraph(.Symbol, .Country, .Exchange, .SymbolType, .Periodicity, .Compression, oFinderGraph)
                        End If

                    End With
                End If
            End If

            ' Child index 0 puts the chosen control at the front of the z-order, above the other
            ' area controls.
            Select Case mnTradeArea
                Case enuArea.enuAreaTradeManager
                    SetPlanInControls(moTradePlan, nTradeArea, moTradePlan.CurrentStep, 0)
                    Controls.SetChildIndex(ctlTrade, 0)
                Case enuArea.enuAreaTradePlan
                    SetPlanInControls(moTradePlan, nTradeArea, moTradePlan.CurrentStep, 0)
                    Controls.SetChildIndex(pnlTradePlan, 0)
                Case enuArea.enuAreaOptionFinder
                    ' When switching after the form is visible, the finder waits for the user to
                    ' run it. At first show ShowUI decides through AutoRun instead.
                    If mbShown Then
                        ctlOptionFinder.EnableFinderUI(False)
                    End If
                    Controls.SetChildIndex(ctlOptionFinder, 0)
                Case enuArea.enuAreaTradeSummary
                    SetPlanInControls(moTradePlan, nTradeArea, moTradePlan.CurrentStep, 0)
                    Me.Controls.SetChildIndex(Me.ctlTradeSummary, 0)
            End Select

            ' Uses the existing expanded state; the option button handlers call ExpandCollapse
            ' afterwards when they expand.
            DoResize(mbIsExpanded)

            If nTradeArea = enuArea.enuAreaOptionFinder Then
                With moDP
                    moOTUtility.RefreshChart(moDP.Symbol, moDP.Country, moDP.Exchange, moDP.SymbolType)
                End With
            End If

        Finally
            If goMouse IsNot Nothing Then
                goMouse.Done()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Close still goes through FormClosing, so unsaved edits can still prompt and an ordinary
    ''' close only hides the form.
    ''' </summary>
    Private Sub CancelPlan()
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    ''' <summary>
    ''' Cleans the plan and has the owner validate it. If confirmation is enabled and there are
    ''' orders to send, the confirm dialog must return OK, and its "don't ask" choice turns
    ''' confirmation off for later submits. A valid plan then hides, is marked submitted, raises
    ''' OnSubmitPlan and closes; an invalid one shows the owner's message and stays open.
    ''' </summary>
    Private Sub SubmitPlan()

        Dim nError As CallaRo.ITradePlan.enuValidationError
        Dim oIni As CIni, oForm As frmTradeConfirm
        Dim nDialogResult As System.Windows.Forms.DialogResult
        Dim bUseTradeConfirm As Boolean, bDontAsk As Boolean
        Dim sError As String

        ' Preset so a validation handler that sets nothing lets the plan through.
        nError = ITradePlan.enuValidationError.enuNoError
        moTradePlan.Clean()
        RaiseEvent OnValidateTradePlan(moTradePlan, moOrderSupport, nError, sError)
        If nError = CallaRo.ITradePlan.enuValidationError.enuNoError Then
            ' Plans with no orders to submit skip confirmation but still follow the submit path
            ' below.
            If moTradePlan.HasOrdersToSubmit Then
                oIni = New CIni(BrokerageDBPath(), INITableName())
                bUseTradeConfirm = oIni.LoadData("Brokerage Options", "Use Trade Confirmation", True)
                oIni.Dispose()

                If bUseTradeConfirm Then
                    oForm = New frmTradeConfirm()
                    oForm.Initialize(moTradePlan, CTradePlanUtils.GetPositionInfo(moTradePlan, moDP).ToArray(), moDP, moOTUtility.IndicatorLib)
                    nDialogResult = oForm.ShowDialog(Me)

                    If nDialogResult = Windows.Forms.DialogResult.OK Then
                        oForm.GetValues(bDontAsk)
                        oForm.Dispose()

                        ' Unchecking future confirmation is stored immediately, so the next
                        ' SubmitPlan reads False and skips the dialog.
                        If bDontAsk Then
                            oIni = New CIni(BrokerageDBPath, INITableName())
                            oIni.SaveData("Brokerage Options", "Use Trade Confirmation", False)
                            oIni.Dispose()
                        End If
                    Else
                        'Trade Confirm Cancel
                        oForm.Dispose()
                        Exit Sub
                    End If
                End If

            End If

            LogIt(String.Format("Trade Manager Submit click: {0}", moTradePlan.Symbol), enuLogFrequency.enuDaily)

            ' mbPlanSubmitted is set before Close so FormClosing does not ask about discarding
            ' changes.
            DialogResult = Windows.Forms.DialogResult.OK
            Hide()

            mbPlanSubmitted = True
            RaiseEvent OnSubmitPlan()
            Close()
        Else
            ' The form stays open with the plan unchanged so the user can correct it.
            MsgBox(sError, MsgBoxStyle.Information, TL("Invalid Trade Plan"))
        End If

    End Sub

#End Region

End Class
