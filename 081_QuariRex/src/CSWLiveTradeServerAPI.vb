Imports System.ServiceModel
Imports CallaRo
Imports PelviLix
Imports SWLiveBase

Public Class CSWLiveTradeServerAPI
  Implements ISWLiveTradeServerClient, IDisposable
  Private Const THREAD_NAME_CONNECT As String = "Contoso : SignalWatch Live Trade Server Proxy Connection Thread"
  Private Const KEEP_ALIVE_INTERVAL As Int16 = 5 * 60 'Seconds.
  Private Const RECONNECT_INTERVAL As Int16 = 60 'Seconds.
  Private Const LOCK_TIMEOUT_CONNECTION As Int16 = 1000 'msecs.
  ''' <summary>
  ''' BASE_DATE stands for unset dates and is the floor for order trigger times.
  ''' </summary>
  Private Const BASE_DATE As Date = #1/1/1970#

  Private ReadOnly SWLIVE_PROTOCOL_VERSION As New Version("2009.4.62")
  Private moProxy As CSWLiveTradeServerChannel
  Private moThreadSynch As PelviLix.frmThreadSynch
  Private moTimeout As TimeSpan
  Private moEventTerminate As Threading.ManualResetEvent 'Set this to signal all events / threads that we should terminate.
  Private moConnectionLock As CNSLock
  Private msTradeSoftwareID As String
  Private msAddress As String
  Private msDalrizaId As String
  Private msPassword As String
  Private mbChannelFaulted As Boolean
  Private mbChannelClosed As Boolean

  'These variables are only used during the connect call.
  Private moProxyConnectEvent As System.Threading.AutoResetEvent
  'Connection related members.
  Private mbConnected As Boolean
  Public Delegate Sub del_ConnectionStatus(ByVal bConnected As Boolean)
  Private mdelConnectionStatus As del_ConnectionStatus

  'Members for keep alive handling.
  Private moKeepAliveThread As Threading.Thread
  Private moKeepAliveThreadEvent As Threading.ManualResetEvent 'Set this to signal our KeepAliveThread that it should terminate.

  'Members for connection monitoring handling.
  Private moConnectionThread As Threading.Thread
  Private moConnectionThreadEvent As Threading.ManualResetEvent 'Set this to signal our ConnectionThread that it should terminate.

  Private mbDebug As Boolean

  'We'll cache all the trades that we sent here to make sure that they haven't changed.
  Private mcolSentData As Dictionary(Of Long, ISWLiveTradePlan)

  Public Sub New(ByVal delConnectionStatus As del_ConnectionStatus, ByVal oThreadSynch As frmThreadSynch)
    moThreadSynch = oThreadSynch
    If mbDebug Then
      moTimeout = TimeSpan.FromSeconds(3600)
    Else
      moTimeout = TimeSpan.FromSeconds(30)
    End If
    moConnectionLock = New CNSLock("", "CSWLiveTraderServerAPI_ConnectionLock", LOCK_TIMEOUT_CONNECTION)
    moEventTerminate = New System.Threading.ManualResetEvent(False)
    mdelConnectionStatus = delConnectionStatus
    mcolSentData = New Dictionary(Of Long, ISWLiveTradePlan)
  End Sub

  ''' <summary>
  ''' Dispose only drops references. It neither stops the threads nor closes moProxy, so call
  ''' Disconnect first.
  ''' </summary>
  Public Sub Dispose() Implements System.IDisposable.Dispose
    mdelConnectionStatus = Nothing
    moThreadSynch = Nothing
    moTimeout = Nothing
    moProxy = Nothing
    moKeepAliveThread = Nothing
    moKeepAliveThreadEvent = Nothing
    moConnectionThread = Nothing
    moConnectionThreadEvent = Nothing
    moProxyConnectEvent = Nothing
    moEventTerminate = Nothing
    mcolSentData = Nothing
  End Sub

  Public ReadOnly Property Connected() As Boolean
    Get
      Return mbConnected
    End Get
  End Property

  Public Function Connect(ByVal sAddress As String, ByVal sDalrizaID As String, ByVal sPassword As String) As Boolean
    ' Returns without taking the lock, so a caller that sees True never waits on a connect in
    ' progress.
    If mbConnected Then Return True
    moConnectionLock.AcquireWriterLock()
    Try
      ' DisconnectInternal sets this event. Without the reset, WaitConnect and WaitForCompletion
      ' would return at once on every attempt made after a disconnect.
      moEventTerminate.Reset() 'we're only about to begin trying to log in.  Set our try to terminate event to false.
      Dim sMACAddress As String = goGlobals.Utility.GetMACAddress
      If sMACAddress IsNot Nothing AndAlso sMACAddress.Length > 0 Then
        ' This ID is sent at login and stamped on every trade plan, so it must be set before
        ' LoginInternal and TransmitTrade run.
        msTradeSoftwareID = sMACAddress & ":NS"
      Else
        Throw New Exception("The MAC Address could not be obtained.")
      End If

      msAddress = sAddress
      ' ConnectInternal creates moProxy, so it must come before LoginInternal. The stored ID and
      ' password only need to be set before LoginInternal reads them.
      ConnectInternal()
      msDalrizaId = sDalrizaID
      msPassword = sPassword


      LoginInternal()

      'If we've made it down here, then we're connected.  Create the keep alive thread to make sure that 
      'we stay that way.  Also, this needs to happen only once.
      moKeepAliveThreadEvent = New Threading.ManualResetEvent(False)
      ' A new keep-alive thread and event are made on every successful connect. DisconnectInternal
      ' joins and clears the previous ones.
      moKeepAliveThread = New Threading.Thread(AddressOf KeepAliveThread)
      moKeepAliveThread.Start()

      mbConnected = True
      ' The connection thread is started once and then survives reconnects. It calls Connect
      ' again, with the stored address and credentials, whenever mbConnected is False.
      If moConnectionThread Is Nothing Then
        moConnectionThreadEvent = New Threading.ManualResetEvent(False)
        moConnectionThread = New Threading.Thread(AddressOf ConnectionThread)
        moConnectionThread.Start()
      End If
      ' BeginInvoke posts the status change to the synch form's thread without waiting, so this
      ' method can be called from worker threads.
      moThreadSynch.ctlThreadSynchronization.BeginInvoke(mdelConnectionStatus, New Object() {mbConnected})

      Return mbConnected
    Catch ex As Exception
      Log("Error occurred while connecting to Elite trade server:")
      LogException(ex)
      ' A failed login or a connect timeout while no connection thread exists tears everything
      ' down. Otherwise only the channel is released, and once the connection thread exists, it
      ' retries after a 60-second sleep.
      If moConnectionThread Is Nothing AndAlso TypeOf ex Is CSWLiveException Then
        'We'll only disconnect if the connection thread isn't even started up.
        'If we reach here then we had a application error, not a connection error.
        Disconnect()
      Else
        DisconnectInternal(False, False)
      End If
      Return False
    Finally
      ' The connect event is closed on every path, so each attempt uses a fresh event from
      ' ConnectInternal.
      If moProxyConnectEvent IsNot Nothing Then
        moProxyConnectEvent.Close()
        moProxyConnectEvent = Nothing
      End If
      moConnectionLock.ReleaseWriterLock()
    End Try
  End Function

  Public Sub Disconnect()
    StopConnectionThread()
    DisconnectInternal(False, False)
  End Sub

  ''' <summary>
  ''' The arrays are filled in parallel: index i in each one describes the same trade. Returns the
  ''' trade count. Returns -1 on error and also when the server reports no trades, and in both cases
  ''' the arrays are left as passed in.
  ''' </summary>
  Public Function GetTrades(ByRef alTradePlanIDs() As Long, ByRef asBrokers() As String, ByRef asAccountNames() As String, ByRef asSymbols() As String, ByRef asCountry() As String,
                            ByRef asExchange() As String, ByRef anSymbolType() As enuSymbolType) As Integer
    Try
      Dim oResult As IAsyncResult = moProxy.Server.BeginGetTrades(Nothing, Nothing)
      WaitForCompletion(oResult)
      Dim oTradeResult As CTradesResult = moProxy.Server.EndGetTrades(oResult)
      If Not oTradeResult.Succeeded Then Throw New CSWLiveException(oTradeResult.Exception.Message)
      If oTradeResult.Trades IsNot Nothing AndAlso oTradeResult.Trades.Length > 0 Then
        'Initialize arrays so that they can accept the results.
        ReDim alTradePlanIDs(oTradeResult.Trades.Length - 1)
        ReDim asBrokers(oTradeResult.Trades.Length - 1)
        ReDim asAccountNames(oTradeResult.Trades.Length - 1)
        ReDim asSymbols(oTradeResult.Trades.Length - 1)
        ReDim asCountry(oTradeResult.Trades.Length - 1)
        ReDim asExchange(oTradeResult.Trades.Length - 1)
        ReDim anSymbolType(oTradeResult.Trades.Length - 1)

        For nIndex As Integer = 0 To oTradeResult.Trades.Length - 1
          alTradePlanIDs(nIndex) = oTradeResult.Trades(nIndex).TradePlanID
          asBrokers(nIndex) = oTradeResult.Trades(nIndex).Broker
          asAccountNames(nIndex) = oTradeResult.Trades(nIndex).AccountName
          asSymbols(nIndex) = oTradeResult.Trades(nIndex).Symbol
          asCountry(nIndex) = oTradeResult.Trades(nIndex).Country
          asExchange(nIndex) = oTradeResult.Trades(nIndex).Exchange
          anSymbolType(nIndex) = oTradeResult.Trades(nIndex).SymbolType
        Next
        Return oTradeResult.Trades.Length
      End If
    Catch ex As Exception
      Log("An error occurred while adding Trade Plan to the trade server:")
      LogException(ex)
    End Try
    Return -1
  End Function

  Public Function UpdateManagedAccounts(ByVal sBroker As String, ByVal listAccounts As List(Of String), ByVal listTradePlanIDs As List(Of Long)) As Boolean
    Try
      'The Elite servers hang indefinitely if the broker is Nothing, so set it to "".
      If sBroker Is Nothing Then sBroker = ""
      ' This call does not wait. True only means the request was started; the server's answer is
      ' just logged in UpdateManagedAccountsCallback.
      moProxy.Server.BeginUpdateManagedAccounts(sBroker, listAccounts, listTradePlanIDs,
                                                New AsyncCallback(AddressOf UpdateManagedAccountsCallback), Nothing)
      Return True
    Catch ex As Exception
      Log("Error occurred while beginning update of managed accounts to trade server:")
      LogException(ex)
      Return False
    End Try
  End Function


  ''' <summary>
  ''' Add is True for a new plan. Otherwise TradeID must hold the ID the server assigned when the
  ''' plan was added.
  ''' </summary>
  Public Class CTransmitArgs
    Public Broker As String
    Public AccountName As String
    Public AccountEquity As Double
    Public Symbol As String
    Public Country As String
    Public Exchange As String
    Public SymbolType As CallaRo.enuSymbolType
    Public Periodicity As enuPeriodicity
    Public Compression As Int16
    Public Position As IPosition
    Public EventOrder As IOrder
    Public AllOrders As List(Of IOrder)
    Public TradePlanState As ITradePlan.TypeTradePlanState
    Public TickSize As Double
    Public LastPrice As Double
    Public Add As Boolean
    Public TradeID As Long
  End Class

  Public Function TransmitTrade(ByVal oTransmitArgs As CTransmitArgs) As Boolean
    If Not IsValidEliteSymbolType(oTransmitArgs.SymbolType) Then
      Log("Only stocks and futures are supported on the Elite trade server at this time.")
      Return False
    End If

    ' An update needs a positive TradeID from an earlier add made over this connection.
    If Not oTransmitArgs.Add AndAlso Not oTransmitArgs.TradeID > 0 Then
      Log(TL("The trade plan for symbol '%1' was not started while connected to Elite trade server, ignoring.", oTransmitArgs.Symbol))
      Return False
    End If

    'Construct a summary of what we're will send after build it.
    Dim oTradePlanData As ISWLiveTradePlan = New CSWLiveTradePlan
    ' Adds leave ID unset, and the server assigns one in TransmitTradeDataInternal.
    If Not oTransmitArgs.Add Then
      oTradePlanData.ID = oTransmitArgs.TradeID
    End If
    oTradePlanData.TradeSoftwareID = msTradeSoftwareID
    oTradePlanData.Broker = oTransmitArgs.Broker
    oTradePlanData.AccountName = oTransmitArgs.AccountName
    ' Rounded to cents, e.g. 1234.567 becomes 1234.57.
    oTradePlanData.AccountEquity = Math.Round(oTransmitArgs.AccountEquity, 2)
    oTradePlanData.SymbolObject = New CSWLiveSymbol
    oTradePlanData.SymbolObject.Symbol = oTransmitArgs.Symbol
    oTradePlanData.SymbolObject.SymbolType = oTransmitArgs.SymbolType
    oTradePlanData.Periodicity = oTransmitArgs.Periodicity
    oTradePlanData.Compression = oTransmitArgs.Compression
    ' BASE_DATE stands for "no exit" unless a real exit date replaces it below.
    oTradePlanData.ExitDate = BASE_DATE

    If (oTransmitArgs.Position IsNot Nothing) Then
      oTradePlanData.SymbolObject.Margin = oTransmitArgs.Position.Margin
      oTradePlanData.SymbolObject.PriceFactor = oTransmitArgs.Position.PriceFactor
      oTradePlanData.EntryDate = oTransmitArgs.Position.EntryDate
      oTradePlanData.EntryPrice = COrderUtils.RoundPrice(oTransmitArgs.Position.EntryPrice, oTransmitArgs.TickSize)
      ' Exit dates within a month of BASE_DATE count as unset, so a zero date never reaches the
      ' server as an exit.
      If oTransmitArgs.Position.ExitDate > BASE_DATE.AddMonths(1) Then
        oTradePlanData.ExitDate = oTransmitArgs.Position.ExitDate
        oTradePlanData.ExitPrice = COrderUtils.RoundPrice(oTransmitArgs.Position.ExitPrice, oTransmitArgs.TickSize)
      End If
      oTradePlanData.AggregateQuantity = oTransmitArgs.Position.AggregateQuantity
      ' Each position transaction becomes one executed order. Its price is rounded to the tick
      ' size, and its commission and amount to 2 decimals.
      For nIndex As Integer = 0 To oTransmitArgs.Position.NumTransactions - 1
        Dim poTransaction As IPosition.TypePositionTransaction = oTransmitArgs.Position.Transaction(nIndex)
        oTradePlanData.AddExecutedOrder(poTransaction.sOrderNumber, poTransaction.dTransDate, poTransaction.nOrderAction,
                                        poTransaction.nOrderType, poTransaction.fQuantity,
                                        COrderUtils.RoundPrice(poTransaction.dPrice, oTransmitArgs.TickSize),
                                        Math.Round(poTransaction.dCommission, 2), Math.Round(poTransaction.dAmount, 2))
      Next
      ' This runs only after every executed order has been added.
      oTradePlanData.UpdateRealizedPL(oTransmitArgs.LastPrice)
    Else
      ' Without a position, EntryDate is the current time. Two such transmissions will almost
      ' always differ on EntryDate, so AlreadyTransmitted will not suppress them.
      oTradePlanData.EntryDate = Now
    End If
    oTradePlanData.LastOrderAbbreviation = "P"
    oTradePlanData.LastOrderPrice = COrderUtils.RoundPrice(oTransmitArgs.TradePlanState.fUnderlyerLevel, oTransmitArgs.TickSize)
    ' Open orders and conditions are sent only while the plan IsOpen. A closed plan carries just
    ' the summary and executed orders.
    If oTradePlanData.IsOpen Then
      If oTransmitArgs.AllOrders.Count > 0 Then
        For nIndex As Integer = 0 To oTransmitArgs.AllOrders.Count - 1
          Dim oOrder As IOrder = oTransmitArgs.AllOrders.Item(nIndex)
          ' The event order is skipped here, by a case-insensitive order-number match, so it is
          ' added exactly once below with its event state.
          If oTransmitArgs.EventOrder Is Nothing OrElse StrComp(oOrder.OrderNumber, oTransmitArgs.EventOrder.OrderNumber, Microsoft.VisualBasic.CompareMethod.Text) <> 0 Then
            ' This writes back to the caller's order object. The time-trigger flag passed below is
            ' True only for times strictly after BASE_DATE.
            If oOrder.OrderAtTime < BASE_DATE Then
              oOrder.OrderAtTime = BASE_DATE
            End If
            oTradePlanData.AddOpenOrder(oOrder.OrderNumber, oOrder.OrderDate, oOrder.OrderAction, oOrder.OrderType, oOrder.TimeInForce, oOrder.OrderEvent, oOrder.Quantity,
                                         COrderUtils.RoundPrice(oOrder.LimitPrice, oTransmitArgs.TickSize), COrderUtils.RoundPrice(oOrder.StopPrice, oTransmitArgs.TickSize),
                                         COrderUtils.RoundPrice(oOrder.TrailOffset, oTransmitArgs.TickSize), (oOrder.OrderAtTime > BASE_DATE), oOrder.OrderAtTime)
          End If
        Next
      End If
      With oTransmitArgs
        ' An event order whose event is Unknown is excluded by the loop above and also skipped
        ' here, so it is not sent at all.
        If .EventOrder IsNot Nothing AndAlso Not .EventOrder.OrderEvent = IOrder.enuOrderEvent.Unknown Then
          If .EventOrder.OrderAtTime < BASE_DATE Then
            .EventOrder.OrderAtTime = BASE_DATE
          End If
          oTradePlanData.AddOpenOrder(.EventOrder.OrderNumber, .EventOrder.OrderDate, .EventOrder.OrderAction, .EventOrder.OrderType, .EventOrder.TimeInForce, .EventOrder.OrderEvent, .EventOrder.Quantity,
                                          COrderUtils.RoundPrice(.EventOrder.LimitPrice, .TickSize), COrderUtils.RoundPrice(.EventOrder.StopPrice, .TickSize), COrderUtils.RoundPrice(.EventOrder.TrailOffset, .TickSize),
                                          (.EventOrder.OrderAtTime > BASE_DATE), .EventOrder.OrderAtTime)
        End If
      End With
      With oTransmitArgs.TradePlanState
        For nVIndex As Integer = 0 To .nNumVirtuals - 1
          ' A positive threshold is sent in place of the current level. The final argument is True
          ' only in this branch, and virtuals pass True before it.
          If .atVirtuals(nVIndex).fCurrentThreshold > 0 Then 'Add a threshold.
            oTradePlanData.AddCondition(.atVirtuals(nVIndex).sAbbreviation,
                                     COrderUtils.RoundPrice(.atVirtuals(nVIndex).fCurrentThreshold, oTransmitArgs.TickSize),
                                     .atVirtuals(nVIndex).bPriceBased,
                                     .atVirtuals(nVIndex).bLossType,
                                     .atVirtuals(nVIndex).bActive, True, True)
          Else
            oTradePlanData.AddCondition(.atVirtuals(nVIndex).sAbbreviation,
                                     COrderUtils.RoundPrice(.atVirtuals(nVIndex).fCurrentLevel, oTransmitArgs.TickSize),
                                     .atVirtuals(nVIndex).bPriceBased,
                                     .atVirtuals(nVIndex).bLossType,
                                     .atVirtuals(nVIndex).bActive, True, False)
          End If
        Next
        ' Trail orders use the stop level. For other orders a positive limit level wins
        ' over the stop level.
        For nOIndex As Integer = 0 To .nNumOrders - 1
          'In llBase, trailing orders are created with both limitlevel and stoplevel set to the price,
          ' but in order traders, they are only created with the stoplevel set.  We just always assign 
          ' to stoplevel, and the other funcitonality takes care of the rest.
          Dim dLevel As Single
          If Not .atOrders(nOIndex).nOrderType = IOrder.enuOrderType.Trail AndAlso .atOrders(nOIndex).fLimitLevel > 0 Then
            dLevel = .atOrders(nOIndex).fLimitLevel 'Limit orders.
          Else
            dLevel = .atOrders(nOIndex).fStopLevel 'Stop and trailing orders.
          End If
          oTradePlanData.AddCondition(.atOrders(nOIndex).sAbbreviation,
                                      dLevel,
                                      .atOrders(nOIndex).bPriceBased,
                                      COrderUtils.IsLimitOrder(.atOrders(nOIndex).nOrderType),
                                      .atOrders(nOIndex).bSubmitted, False, False)
        Next
      End With
    End If

    ' Only updates are checked against the cache, and adds are always sent. A cached entry
    ' suppresses the send when AlreadyTransmitted finds nothing changed.
    If Not oTransmitArgs.Add Then
      If mcolSentData.ContainsKey(oTransmitArgs.TradeID) Then
        Dim oOldTradePlanData As ISWLiveTradePlan = mcolSentData(oTransmitArgs.TradeID)
        'Check to see if the new data is the same as before.
        If AlreadyTransmitted(oTradePlanData, oOldTradePlanData) Then
          Return True 'We've already transmitted this data.
        End If
      End If
    End If

    Dim bReturn As Boolean = TransmitTradeDataInternal(oTradePlanData, oTransmitArgs.Add, oTransmitArgs.TradeID)
    ' The cache is written only when the send succeeded. After an add, TradeID has been
    ' updated through the ByRef parameter, so the entry is keyed by the server-assigned ID.
    If bReturn Then
      If mcolSentData.ContainsKey(oTransmitArgs.TradeID) Then
        mcolSentData(oTransmitArgs.TradeID) = oTradePlanData
      Else
        mcolSentData.Add(oTransmitArgs.TradeID, oTradePlanData)
      End If
    End If
    Return bReturn
  End Function

  ''' <summary>
  ''' This call does not wait, and it leaves mcolSentData alone. Use CleanTradeCache to drop the
  ''' plan's cached copy.
  ''' </summary>
  Public Function RecallTradePlan(ByVal lTradeID As Long) As Boolean
    Try
      moProxy.Server.BeginRecallTradePlan(lTradeID, New AsyncCallback(AddressOf RecallTradePlanCallback), Nothing)
      Return True
    Catch ex As Exception
      Log("An error occurred while beginning Trade Plan recall to trade server:")
      LogException(ex)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Entries otherwise stay for the life of this object. After removal, the next update for this ID
  ''' is always sent.
  ''' </summary>
  Public Sub CleanTradeCache(ByVal lTradeID As Long)
    If mcolSentData.ContainsKey(lTradeID) Then
      mcolSentData.Remove(lTradeID)
    End If
  End Sub

  ''' <summary>
  ''' Polls every 10 ms, pumping messages through goProcess between polls. Throws after moTimeout
  ''' (30 s, or 3600 s when mbDebug). It returns early, with the call unfinished, when goProcess is
  ''' Nothing or the terminate event is set, and the caller's End call then blocks until completion.
  ''' </summary>
  Private Sub WaitForCompletion(ByVal oResult As IAsyncResult)
    Dim dStartTime As DateTime = DateTime.Now
    Do Until oResult.IsCompleted
      If Now.Subtract(dStartTime) > moTimeout Then Throw New CSWLiveException("A timeout has occurred, please try action again later.")
      If goProcess Is Nothing Then Exit Sub
      goProcess.DoEvents(False)
      If moEventTerminate.WaitOne(10, True) Then Exit Sub
    Loop
  End Sub

  ''' <summary>
  ''' Returns True only when every compared field matches position by position, so reordered
  ''' conditions or orders count as a change. AccountEquity, broker, account, symbol, periodicity,
  ''' compression and realized P/L are not compared, so a change only in those is not resent.
  ''' </summary>
  Private Function AlreadyTransmitted(ByVal oToSendData As ISWLiveTradePlan, ByVal oPriorSendData As ISWLiveTradePlan) As Boolean
    'Compare for the summary information.
    If oToSendData.AggregateQuantity <> oPriorSendData.AggregateQuantity Then Return False
    If oToSendData.EntryDate <> oPriorSendData.EntryDate Then Return False
    If oToSendData.EntryPrice <> oPriorSendData.EntryPrice Then Return False
    If oToSendData.ExitDate <> oPriorSendData.ExitDate Then Return False
    If oToSendData.ExitPrice <> oPriorSendData.ExitPrice Then Return False
    If oToSendData.LastOrderPrice <> oPriorSendData.LastOrderPrice Then Return False

    'Check all the conditions.
    If oToSendData.NumConditions <> oPriorSendData.NumConditions Then Return False
    Dim nCIndex As Integer
    For nCIndex = 0 To oToSendData.NumConditions - 1
      ' CompareTo is called on the new data's values, so Abbreviation and the order numbers below
      ' must not be Nothing there.
      If oToSendData.Condition(nCIndex).Level.CompareTo(oPriorSendData.Condition(nCIndex).Level) <> 0 Then Return False
      If oToSendData.Condition(nCIndex).IsActive.CompareTo(oPriorSendData.Condition(nCIndex).IsActive) <> 0 Then Return False
      If oToSendData.Condition(nCIndex).Abbreviation.CompareTo(oPriorSendData.Condition(nCIndex).Abbreviation) <> 0 Then Return False
      If oToSendData.Condition(nCIndex).IsLossType.CompareTo(oPriorSendData.Condition(nCIndex).IsLossType) <> 0 Then Return False
      If oToSendData.Condition(nCIndex).IsPriceBased.CompareTo(oPriorSendData.Condition(nCIndex).IsPriceBased) <> 0 Then Return False
      If oToSendData.Condition(nCIndex).IsThreshold.CompareTo(oPriorSendData.Condition(nCIndex).IsThreshold) <> 0 Then Return False
      If oToSendData.Condition(nCIndex).IsVirtual.CompareTo(oPriorSendData.Condition(nCIndex).IsVirtual) <> 0 Then Return False
    Next

    'Check all of the open orders.
    If oToSendData.NumOpenOrders <> oPriorSendData.NumOpenOrders Then Return False
    For nIndex As Integer = 0 To oToSendData.NumOpenOrders - 1
      If oToSendData.OpenOrder(nIndex).OrderEvent.CompareTo(oPriorSendData.OpenOrder(nIndex).OrderEvent) <> 0 Then Return False
      If oToSendData.OpenOrder(nIndex).OrderStopPrice.CompareTo(oPriorSendData.OpenOrder(nIndex).OrderStopPrice) <> 0 Then Return False
      If oToSendData.OpenOrder(nIndex).OrderLimitPrice.CompareTo(oPriorSendData.OpenOrder(nIndex).OrderLimitPrice) <> 0 Then Return False
      If oToSendData.OpenOrder(nIndex).OrderQuantity.CompareTo(oPriorSendData.OpenOrder(nIndex).OrderQuantity) <> 0 Then Return False
      If oToSendData.OpenOrder(nIndex).OrderDate.CompareTo(oPriorSendData.OpenOrder(nIndex).OrderDate) <> 0 Then Return False
      If oToSendData.OpenOrder(nIndex).OrderNumber.CompareTo(oPriorSendData.OpenOrder(nIndex).OrderNumber) <> 0 Then Return False
      If oToSendData.OpenOrder(nIndex).OrderAction.CompareTo(oPriorSendData.OpenOrder(nIndex).OrderAction) <> 0 Then Return False
      If oToSendData.OpenOrder(nIndex).OrderType.CompareTo(oPriorSendData.OpenOrder(nIndex).OrderType) <> 0 Then Return False
      If oToSendData.OpenOrder(nIndex).OrderTIF.CompareTo(oPriorSendData.OpenOrder(nIndex).OrderTIF) <> 0 Then Return False
      If oToSendData.OpenOrder(nIndex).OrderTimeTrigger.CompareTo(oPriorSendData.OpenOrder(nIndex).OrderTimeTrigger) <> 0 Then Return False
      If oToSendData.OpenOrder(nIndex).OrderTrailOffset.CompareTo(oPriorSendData.OpenOrder(nIndex).OrderTrailOffset) <> 0 Then Return False
      If oToSendData.OpenOrder(nIndex).OrderTriggerTime.CompareTo(oPriorSendData.OpenOrder(nIndex).OrderTriggerTime) <> 0 Then Return False
    Next

    'Check all of the executed orders.
    If oToSendData.NumExecutedOrders <> oPriorSendData.NumExecutedOrders Then Return False
    For nIndex As Integer = 0 To oToSendData.NumExecutedOrders - 1
      If oToSendData.ExecutedOrder(nIndex).OrderDate.CompareTo(oPriorSendData.ExecutedOrder(nIndex).OrderDate) <> 0 Then Return False
      If oToSendData.ExecutedOrder(nIndex).OrderQuantity.CompareTo(oPriorSendData.ExecutedOrder(nIndex).OrderQuantity) <> 0 Then Return False
      If oToSendData.ExecutedOrder(nIndex).OrderTotal.CompareTo(oPriorSendData.ExecutedOrder(nIndex).OrderTotal) <> 0 Then Return False
      If oToSendData.ExecutedOrder(nIndex).OrderCommission.CompareTo(oPriorSendData.ExecutedOrder(nIndex).OrderCommission) <> 0 Then Return False
      If oToSendData.ExecutedOrder(nIndex).OrderAction.CompareTo(oPriorSendData.ExecutedOrder(nIndex).OrderAction) <> 0 Then Return False
      If oToSendData.ExecutedOrder(nIndex).OrderType.CompareTo(oPriorSendData.ExecutedOrder(nIndex).OrderType) <> 0 Then Return False
      If oToSendData.ExecutedOrder(nIndex).OrderExecutionPrice.CompareTo(oPriorSendData.ExecutedOrder(nIndex).OrderExecutionPrice) <> 0 Then Return False
      If oToSendData.ExecutedOrder(nIndex).OrderNumber.CompareTo(oPriorSendData.ExecutedOrder(nIndex).OrderNumber) <> 0 Then Return False
    Next
    Return True
  End Function

  ''' <summary>
  ''' Adds wait for the server, up to moTimeout, so the new ID can be returned through lTradeID.
  ''' Updates do not wait and return True once begun.
  ''' </summary>
  Private Function TransmitTradeDataInternal(ByVal oTradePlanData As ISWLiveTradePlan, ByVal bAdd As Boolean, ByRef lTradeID As Long) As Boolean
    'Actually execute the send based on just the information passed in.
    If bAdd Then
      Try
        Dim oResult As IAsyncResult = moProxy.Server.BeginAddTradePlan(oTradePlanData, Nothing, Nothing)
        WaitForCompletion(oResult)
        Dim oAddTradePlanResult As CAddTradePlanResult = moProxy.Server.EndAddTradePlan(oResult)
        If Not oAddTradePlanResult.Succeeded Then Throw New CSWLiveException(oAddTradePlanResult.Exception.Message)
        lTradeID = oAddTradePlanResult.TradePlanID
        Return True
      Catch ex As Exception
        Log("An error occurred while adding Trade Plan to the trade server:")
        LogException(ex)
      End Try
    Else

      Try
        moProxy.Server.BeginUpdateTradePlan(oTradePlanData, New AsyncCallback(AddressOf UpdateTradePlanCallback), Nothing)
        Return True
      Catch ex As Exception
        Log("An error occurred while beginning Trade Plan updated to the trade server:")
        LogException(ex)
      End Try
    End If
    Return False
  End Function

  Private Sub UpdateManagedAccountsCallback(ByVal oResult As IAsyncResult)
    Try
      Dim oCallResult As CSWLiveResult = moProxy.Server.EndUpdateManagedAccounts(oResult)
      If Not oCallResult.Succeeded Then Throw New CSWLiveException(oCallResult.Exception.Message)
    Catch ex As Exception
      Log("An error occurred while ending update of managed accounts to the trade server:")
      LogException(ex)
    End Try
  End Sub

  Private Sub UpdateTradePlanCallback(ByVal oResult As IAsyncResult)
    Try
      Dim oCallResult As CSWLiveResult = moProxy.Server.EndUpdateTradePlan(oResult)
      If Not oCallResult.Succeeded Then Throw New CSWLiveException(oCallResult.Exception.Message)
    Catch ex As Exception
      Log("An error occurred while ending Trade Plan update to the trade server:")
      LogException(ex)
    End Try
  End Sub

  Private Sub RecallTradePlanCallback(ByVal oResult As IAsyncResult)
    Try
      Dim oCallResult As CSWLiveResult = moProxy.Server.EndRecallTradePlan(oResult)
      If Not oCallResult.Succeeded Then Throw New CSWLiveException(oCallResult.Exception.Message)
    Catch ex As Exception
      Log("An error occurred while ending Trade Plan recall to the trade server:")
      LogException(ex)
    End Try
  End Sub

  '-------------------------------------------------------------------------
  ' Name:        DisconnectInternal
  ' Parameters:  bKeepAliveDisconnect - Flag that indicates whether the 
  '                                     thread calling 'DisconnectInternal'
  '                                     is the Keep Alive thread or NOT.
  ' Description: This procedure is used to disconnect from the server.
  ' Return:      Nothing
  '-------------------------------------------------------------------------
  Private Sub DisconnectInternal(ByVal bKeepAliveDisconnect As Boolean, ByVal bServerDisconnect As Boolean)
    ' Setting the terminate event breaks any WaitConnect or WaitForCompletion loop still polling
    ' on another thread.
    Try
      'Set the terminate worker thread.
      moEventTerminate.Set()

      'Destroy the Keep Alive Thread.
      If Not bKeepAliveDisconnect Then
        'Are we executing on the keep alive thread (set flag)!
        If moKeepAliveThread IsNot Nothing AndAlso
           (moKeepAliveThread.ThreadState = Threading.ThreadState.Running OrElse
            moKeepAliveThread.ThreadState = Threading.ThreadState.WaitSleepJoin) Then
          'Notify thread to terminate and wait for it to end!
          moKeepAliveThreadEvent.Set()
          ' A thread cannot join itself. That is why the keep-alive thread is stopped here only
          ' when it is not the caller.
          If Not moKeepAliveThread.Join(5000) Then
            Log("CSWLiveTradeServerAPI_KeepAliveThread couldn't be terminated gracefully. Aborting it...")
            moKeepAliveThread.Abort()
            Log("CSWLiveTradeServerAPI_KeepAliveThread aborted.")
          End If
          moKeepAliveThread = Nothing
          moKeepAliveThreadEvent = Nothing
        End If
      End If

      'Disconnect.
      If moProxy IsNot Nothing Then
        ' The handlers are removed first, so tearing down this channel does not set
        ' mbChannelClosed or mbChannelFaulted.
        RemoveHandler moProxy.InnerDuplexChannel.Closed, AddressOf InnerDuplexChannel_Closed
        RemoveHandler moProxy.InnerDuplexChannel.Faulted, AddressOf InnerDuplexChannel_Faulted
        'We'll only attempt a graceful disconnect if we are not running this
        'on the Keep Alive thread, we aren't in the process of handling a server
        'disconnect message, and if the state of the channel is open.
        If Not bKeepAliveDisconnect AndAlso Not bServerDisconnect AndAlso moProxy.State = ServiceModel.CommunicationState.Opened Then
          'Sends a disconnect message to the server and then releases the
          'client user reference so that the service instance may be garbage
          'collected.
          moProxy.Server.Disconnect()
        End If

        'Close the service interface.
        If moProxy.State <> ServiceModel.CommunicationState.Closed AndAlso moProxy.State <> ServiceModel.CommunicationState.Faulted Then
          'If everything is okay in a healthy state, then commence a graceful close
          ' of the channel.
          moProxy.Close()
        Else
          'Otherwise, just cancel the operation and put the channel in a closed
          ' state.
          moProxy.Abort()
        End If

        'Dispose the service interface.
        moProxy.InnerChannel.Dispose()
        moProxy = Nothing
      End If
    Catch ex As ServiceModel.CommunicationException
      Log("Error occurred while disconnecting from Elite trade server:")
      LogException(ex)
      If moProxy IsNot Nothing Then moProxy.Abort() : moProxy = Nothing
    End Try
    ' The status is reported as disconnected on every caught path, and ConnectionThread reconnects
    ' from here unless it has been stopped.
    mbConnected = False
    moThreadSynch.ctlThreadSynchronization.BeginInvoke(mdelConnectionStatus, New Object() {mbConnected})
  End Sub

  '-------------------------------------------------------------------------
  ' Name:        ConnectInternal
  ' Parameters:  None
  ' Description: This procedure will connect the client to the server.
  ' Return:      Nothing
  '-------------------------------------------------------------------------
  Private Sub ConnectInternal()
    ' Me is the callback object for the duplex channel, so server calls arrive on Disconnected and
    ' Heartbeat.
    Dim oContext As New InstanceContext(Me)

    'Set up the service interface proxy.
    moProxy = New CSWLiveTradeServerChannel(oContext, "SWLiveTradeServerTcp", msAddress)

    If mbDebug Then
      Dim oBinding As ServiceModel.Channels.CustomBinding = moProxy.Endpoint.Binding
      ' This assumes the first binding element is the reliable session, and the cast fails
      ' otherwise.
      Dim oSession As Channels.ReliableSessionBindingElement = oBinding.Elements.Item(0)
      oBinding.CloseTimeout = moTimeout
      oBinding.OpenTimeout = moTimeout
      oBinding.ReceiveTimeout = moTimeout
      oBinding.SendTimeout = moTimeout
      oSession.InactivityTimeout = moTimeout
    End If

    moProxyConnectEvent = New System.Threading.AutoResetEvent(False)

    'Open/connect the service chanel proxy. 
    Dim moProxyConnectThread As Threading.Thread = New System.Threading.Thread(AddressOf ProxyConnect)
    moProxyConnectThread.Name = THREAD_NAME_CONNECT
    moProxyConnectThread.Start()

    'Wait for the proxy connection to terminate.
    WaitConnect(moTimeout)

    'Did we connect to the server?
    If moProxy.State <> ServiceModel.CommunicationState.Opened Then
      Throw New CSWLiveException(TL("A connection could not be made to the %1 Server (%2)", "BrivaNo ", moProxy.Endpoint.Address.ToString))
    End If
    ' The flags are reset and the handlers attached only after the channel is confirmed open, so a
    ' stale flag cannot end the new keep-alive thread at once.
    mbChannelFaulted = False
    mbChannelClosed = False
    AddHandler moProxy.InnerDuplexChannel.Closed, AddressOf InnerDuplexChannel_Closed
    AddHandler moProxy.InnerDuplexChannel.Faulted, AddressOf InnerDuplexChannel_Faulted
  End Sub

  '-------------------------------------------------------------------------
  ' Name:        LoginInternal
  ' Parameters:  None
  ' Description: This procedure will login the client with the server.
  ' Return:      Nothing
  '-------------------------------------------------------------------------
  Private Sub LoginInternal()
    ' The credentials are encrypted with EncryptTripleDES before they are sent. The protocol
    ' version and trade software ID go with every login.
    Dim oResult As IAsyncResult = moProxy.Server.BeginLogin(EncryptTripleDES(msDalrizaId), EncryptTripleDES(msPassword),
                                                            "1.1.33.0", SWLIVE_PROTOCOL_VERSION.ToString, msTradeSoftwareID,
                                                            System.Environment.OSVersion.ToString, Nothing, Nothing)

    WaitForCompletion(oResult)

    'Clean up a the begin call and login.
    Dim oCallResult As CSWLiveResult = moProxy.Server.EndLogin(oResult)
    ' In Connect, this exception leads to a full disconnect when no connection thread exists yet.
    If Not oCallResult.Succeeded Then Throw New CSWLiveException(oCallResult.Exception.Message)
  End Sub

  ''' <summary>
  ''' On failure the event is never set, so WaitConnect waits out the full timeout.
  ''' </summary>
  Private Sub ProxyConnect()
    Try
      moProxy.Server.Connect()
      moProxyConnectEvent.Set()
    Catch ex As Exception
      Log("Error occurred while creating proxy for Elite trade server:")
      LogException(ex)
    End Try
  End Sub

  '-------------------------------------------------------------------------
  ' Name:        WaitConnect
  ' Parameters:  nTimeout - The time that we'll wait for the connection to 
  '                         be established.
  ' Description: This procedure will wait for the client to tell the thread
  '              that created it, that it's gotten the connect method and 
  '              that it's done.
  ' Return:      Nothing
  '-------------------------------------------------------------------------
  Private Sub WaitConnect(ByRef nTimeout As System.TimeSpan)
    ' Each pass waits about 20 ms, 10 for the connect event and 10 for the terminate event. It
    ' throws "Connect timeout." once nTimeout has passed.
    Dim dStartTime As Date = DateTime.Now
    Do
      If Now.Subtract(dStartTime) > nTimeout Then Throw New CSWLiveException(TL("Connect timeout."))
      If goProcess IsNot Nothing Then goProcess.DoEvents(False)
      If moProxyConnectEvent.WaitOne(10, True) Then Exit Do
      If moEventTerminate.WaitOne(10, True) Then Exit Sub
    Loop
  End Sub

  '-------------------------------------------------------------------------
  ' Name:        KeepAliveThread
  ' Parameters:  objState - State parameter passed to this procedure when
  '                         the thread was executed.
  ' Description: This procedure implements the keep alive thread.
  ' Return:      Nothing
  '-------------------------------------------------------------------------
  Private Sub KeepAliveThread(ByVal objState As Object)
    ' Wakes once per second. It sends ImAlive at most every KEEP_ALIVE_INTERVAL (300 s) while the
    ' channel is Opened. Opening and Closing states just loop, and a faulted or closed channel
    ' ends the thread with a disconnect.
    Dim sWhy As String
    Dim dLastKeepAlive As DateTime = Now

    Do
      Try
        'Check if we should terminate?
        If moKeepAliveThreadEvent.WaitOne(1000, True) Then Exit Sub

        'Check if proxy was destroyed?
        If moProxy Is Nothing Then Exit Sub

        'Is the channel faulted or closed.
        If mbChannelFaulted OrElse moProxy.State = ServiceModel.CommunicationState.Faulted Then
          'Abort the channel process.
          moProxy.Abort()
          sWhy = "SignalWatch Live Trade Server communication channel faulted."
        ElseIf mbChannelClosed OrElse moProxy.State = ServiceModel.CommunicationState.Closed Then
          sWhy = "SignalWatch Live Trade Server communication channel closed."
        ElseIf moProxy.State = ServiceModel.CommunicationState.Opened Then
          'Does the server need a keep alive?
          If DateDiff(DateInterval.Second, dLastKeepAlive, Now) < KEEP_ALIVE_INTERVAL Then Continue Do

          'Okay send the keep alive and wait for a response.
          dLastKeepAlive = Now
          Try
            moProxy.Server.ImAlive()
          Catch ex As Exception
            Log("Error occurred while sending keep alive to Elite trade server:")
            LogException(ex)
            'Gracelessly close down the channel.
            If moProxy IsNot Nothing Then moProxy.Abort()
            ' DisconnectInternal is called with True so it does not try to join this thread. It
            ' clears mbConnected, which lets ConnectionThread reconnect.
            KeepAliveDisconnect(TL("The connection has been lost to the server."))
            Exit Sub
          End Try
          Continue Do
        End If

        'Close the service interface.
        Log("Client disconnected - " & sWhy)
        moKeepAliveThread = Nothing
        KeepAliveDisconnect(TL("The connection has been lost to the server."))
        Exit Sub
      Catch ex As Threading.ThreadAbortException
        Log("KeepAliveThread aborted.")
      Catch ex As Exception
        Log("Error occurred in keep alive thread:")
        LogException(ex)
        'Gracelessly close down the channel.
        If moProxy IsNot Nothing Then moProxy.Abort()
        KeepAliveDisconnect(TL("The connection has been lost to the server."))
        Exit Sub
      End Try
    Loop
  End Sub

  '-------------------------------------------------------------------------
  ' Name:        KeepAliveDisconnect
  ' Parameters:  sReason - The reason why this is being done.
  ' Description: This procedure gracefully disconnects the client from the
  '              server on the keep alive thread.
  ' Return:      Nothing
  '-------------------------------------------------------------------------
  Private Sub KeepAliveDisconnect(ByVal sReason As String)
    'Gracefully logout the connection with the server.
    DisconnectInternal(True, False)
    Log("Keep Alive Thread disconnected from SignalWatch Live Trade Server: '{0}'.", sReason)
  End Sub

  '-------------------------------------------------------------------------
  ' Name:        ConnectionThread
  ' Parameters:  None
  ' Description: This procedure implements the connection thread.
  ' Return:      Nothing
  '-------------------------------------------------------------------------
  Private Sub ConnectionThread()
    'Enter the connection thread handling loop.
    Do
      'Check if we should terminate?
      If moConnectionThreadEvent.WaitOne(1000, True) Then Exit Sub

      'Check the connection?
      If Not mbConnected Then
        Try
          If Not Connect(msAddress, msDalrizaId, msPassword) Then Threading.Thread.Sleep(TimeSpan.FromSeconds(60))
        Catch ex As Exception
          LogException(ex)
        End Try
      End If
    Loop
  End Sub

  '-------------------------------------------------------------------------
  ' Name:        StopConnectionThread
  ' Parameters:  None
  ' Description: This procedure will stop the SignalWatch Live connection 
  '              thread.
  ' Return:      Nothing
  '-------------------------------------------------------------------------
  Private Sub StopConnectionThread()
    ' The thread is only signalled and joined while it is running or waiting. The event is cleared
    ' in every case.
    If moConnectionThread IsNot Nothing AndAlso
       (moConnectionThread.ThreadState = Threading.ThreadState.Running OrElse
        moConnectionThread.ThreadState = Threading.ThreadState.WaitSleepJoin) Then
      'Notify thread to terminate and wait for it to end!
      moConnectionThreadEvent.Set()
      If Not moConnectionThread.Join(5000) Then
        Log("SWLiveTradeServer_ConnectionThread couldn't be terminated gracefully. Aborting it...")
        moConnectionThread.Abort()
        Log("SWLiveTradeServer_ConnectionThread aborted.")
      End If
      moConnectionThread = Nothing
    End If
    moConnectionThreadEvent = Nothing
  End Sub

  Private Function IsValidEliteSymbolType(ByVal nSymbolType As enuSymbolType) As Boolean
    Return nSymbolType = enuSymbolType.Stock OrElse nSymbolType = enuSymbolType.Futures
  End Function

#Region " CSWLiveTradeServerAPI.ISWLiveTradeServerClient Implementation "
  ''' <summary>
  ''' A server-initiated disconnect stops the reconnect thread, so no automatic reconnect follows.
  ''' bServerDisconnect True skips sending Disconnect back to the server.
  ''' </summary>
  Private Sub Disconnected(ByVal sReason As String) Implements ISWLiveTradeServerClient.Disconnected
    StopConnectionThread()
    DisconnectInternal(False, True)
    Log("Disconnected from SignalWatch Live Trade Server: '{0}'.", sReason)
  End Sub

  ''' <summary>
  ''' Server heartbeats are ignored. Liveness is tracked only by the keep-alive thread.
  ''' </summary>
  Private Sub Heartbeat(ByVal dServerTime As Date) Implements ISWLiveTradeServerClient.Heartbeat

  End Sub

#End Region

#Region " Form Level Error Handling "

  ''' <summary>
  ''' Runs on a channel thread. The keep-alive thread reads this flag on its next one-second pass.
  ''' </summary>
  Public Sub InnerDuplexChannel_Faulted(ByVal sender As Object, ByVal e As System.EventArgs)
    mbChannelFaulted = True
  End Sub

  Public Sub InnerDuplexChannel_Closed(ByVal sender As Object, ByVal e As System.EventArgs)
    mbChannelClosed = True
  End Sub

#End Region

End Class
