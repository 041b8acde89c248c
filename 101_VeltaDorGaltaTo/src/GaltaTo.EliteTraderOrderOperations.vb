' Client-side SOAP proxy members that send trading-account, position and order data to a remote
' service. Most operations come in three forms: a blocking call, a Begin/End pair built on
' IAsyncResult, and an event-based Async pair that reports through a Completed event. Each call
' packs its arguments, in declaration order, into an Object array. The base SoapHttpClientProtocol
' serializes that array into a wrapped, literal SOAP message named by the method attribute.
' Replies come back as an Object array with the return value first and the ByRef values after it.
' Each Async operation lazily creates one callback field, which turns the library's completion
' data into the matching Completed event.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


Partial Public Class GaltaTo
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    ''' <summary>
    ''' Expects arg to be the InvokeCompletedEventArgs that InvokeAsync hands to its completion
    ''' callback. Any other object makes the CType below throw InvalidCastException.
    ''' </summary>
    Private Sub OnEliteTraderSaveAccountOperationCompleted(ByVal arg As Object)
        ' EliteTraderSaveAccountCompletedEvent is the delegate VB keeps behind the
        ' EliteTraderSaveAccountCompleted event. When no handler is attached it is Nothing, and no
        ' event arguments are built at all.
        If (Not (Me.EliteTraderSaveAccountCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Results, Error, Cancelled and UserState pass through unchanged. A handler therefore
            ' sees the caller's userState, and on failure it finds the exception in Error instead
            ' of having it thrown.
            RaiseEvent EliteTraderSaveAccountCompleted(Me, New EliteTraderSaveAccountCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/EliteTraderSavePosition", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function EliteTraderSavePosition(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal sBrokerName As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal nSymbolType As Short, ByVal sCountry As String, ByVal sExchange As String, ByVal nFundingStyle As Short, ByVal dEntryDate As Date, ByVal dExitDate As Date, ByVal nEntryPrice As Double, ByVal nExitPrice As Double, ByVal nEntryEquity As Double, ByVal nCloseableQuantity As Single, ByVal nPendingBuyQuantity As Single, ByVal nPendingSellQuantity As Single, ByVal nLastExecutionPrice As Double, ByVal nCurrentPL As Double, ByVal nRealizedPL As Double, ByRef sError As String) As <System.Xml.Serialization.XmlElementAttribute("EliteTraderSavePositionResult")> Boolean
        ' Invoke blocks until the reply arrives. It throws on a server fault (SoapException) or on
        ' a transport failure, so sError is updated only when the call returns normally. The 22
        ' values must stay in the order the server operation declares. sError is sent too, because
        ' a ByRef parameter travels in both directions.
        Dim results() As Object = Me.Invoke("EliteTraderSavePosition", New Object() {sDalrizaID, sDalrizaPW, nStrategyID, sBrokerName, sAccountName, sSymbol, nSymbolType, sCountry, sExchange, nFundingStyle, dEntryDate, dExitDate, nEntryPrice, nExitPrice, nEntryEquity, nCloseableQuantity, nPendingBuyQuantity, nPendingSellQuantity, nLastExecutionPrice, nCurrentPL, nRealizedPL, sError})
        ' The reply array holds the return value at index 0, followed by each ByRef parameter in
        ' declaration order. sError is the only ByRef here, so it sits at index 1.
        sError = CType(results(1),String)
        ' CType unboxes the Boolean result. Under VB conversion rules, a Nothing element would
        ' convert to False rather than throw.
        Return CType(results(0),Boolean)
    End Function
    
    '''<remarks/>
    Public Function BeginEliteTraderSavePosition(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal sBrokerName As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal nSymbolType As Short, ByVal sCountry As String, ByVal sExchange As String, ByVal nFundingStyle As Short, ByVal dEntryDate As Date, ByVal dExitDate As Date, ByVal nEntryPrice As Double, ByVal nExitPrice As Double, ByVal nEntryEquity As Double, ByVal nCloseableQuantity As Single, ByVal nPendingBuyQuantity As Single, ByVal nPendingSellQuantity As Single, ByVal nLastExecutionPrice As Double, ByVal nCurrentPL As Double, ByVal nRealizedPL As Double, ByVal sError As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Starts the same request without blocking and returns the IAsyncResult that
        ' EndEliteTraderSavePosition needs. sError is ByVal here because its returned text can
        ' only be read at the End call.
        Return Me.BeginInvoke("EliteTraderSavePosition", New Object() {sDalrizaID, sDalrizaPW, nStrategyID, sBrokerName, sAccountName, sSymbol, nSymbolType, sCountry, sExchange, nFundingStyle, dEntryDate, dExitDate, nEntryPrice, nExitPrice, nEntryEquity, nCloseableQuantity, nPendingBuyQuantity, nPendingSellQuantity, nLastExecutionPrice, nCurrentPL, nRealizedPL, sError}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndEliteTraderSavePosition(ByVal asyncResult As System.IAsyncResult, ByRef sError As String) As Boolean
        ' EndInvoke waits if the request is still running and rethrows any failure from it. Errors
        ' from a Begin/End call therefore surface here, not in Begin.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        ' Same layout as the blocking call: index 0 is the Boolean result and index 1 the returned
        ' error text.
        sError = CType(results(1),String)
        Return CType(results(0),Boolean)
    End Function
    
    '''<remarks/>
    Public Overloads Sub EliteTraderSavePositionAsync(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal sBrokerName As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal nSymbolType As Short, ByVal sCountry As String, ByVal sExchange As String, ByVal nFundingStyle As Short, ByVal dEntryDate As Date, ByVal dExitDate As Date, ByVal nEntryPrice As Double, ByVal nExitPrice As Double, ByVal nEntryEquity As Double, ByVal nCloseableQuantity As Single, ByVal nPendingBuyQuantity As Single, ByVal nPendingSellQuantity As Single, ByVal nLastExecutionPrice As Double, ByVal nCurrentPL As Double, ByVal nRealizedPL As Double, ByVal sError As String)
        ' Forwards with a Nothing userState. Without a distinct userState, a Completed handler
        ' cannot tell several outstanding SavePosition calls apart.
        Me.EliteTraderSavePositionAsync(sDalrizaID, sDalrizaPW, nStrategyID, sBrokerName, sAccountName, sSymbol, nSymbolType, sCountry, sExchange, nFundingStyle, dEntryDate, dExitDate, nEntryPrice, nExitPrice, nEntryEquity, nCloseableQuantity, nPendingBuyQuantity, nPendingSellQuantity, nLastExecutionPrice, nCurrentPL, nRealizedPL, sError, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub EliteTraderSavePositionAsync(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal sBrokerName As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal nSymbolType As Short, ByVal sCountry As String, ByVal sExchange As String, ByVal nFundingStyle As Short, ByVal dEntryDate As Date, ByVal dExitDate As Date, ByVal nEntryPrice As Double, ByVal nExitPrice As Double, ByVal nEntryEquity As Double, ByVal nCloseableQuantity As Single, ByVal nPendingBuyQuantity As Single, ByVal nPendingSellQuantity As Single, ByVal nLastExecutionPrice As Double, ByVal nCurrentPL As Double, ByVal nRealizedPL As Double, ByVal sError As String, ByVal userState As Object)
        ' The callback delegate is created once, on first use, and kept in the field. Later calls
        ' reuse it instead of allocating a new delegate each time.
        If (Me.EliteTraderSavePositionOperationCompleted Is Nothing) Then
            Me.EliteTraderSavePositionOperationCompleted = AddressOf Me.OnEliteTraderSavePositionOperationCompleted
        End If
        ' InvokeAsync returns at once. When the reply or an error arrives, the stored callback
        ' receives the results array in the same order Invoke returns it. The callback is posted
        ' to the synchronization context that was current when this method ran, so in a UI
        ' application the Completed event fires on the UI thread.
        Me.InvokeAsync("EliteTraderSavePosition", New Object() {sDalrizaID, sDalrizaPW, nStrategyID, sBrokerName, sAccountName, sSymbol, nSymbolType, sCountry, sExchange, nFundingStyle, dEntryDate, dExitDate, nEntryPrice, nExitPrice, nEntryEquity, nCloseableQuantity, nPendingBuyQuantity, nPendingSellQuantity, nLastExecutionPrice, nCurrentPL, nRealizedPL, sError}, Me.EliteTraderSavePositionOperationCompleted, userState)
    End Sub
    
    ''' <summary>
    ''' Runs once per finished EliteTraderSavePositionAsync call and wraps the library's completion
    ''' data in EliteTraderSavePositionCompletedEventArgs.
    ''' </summary>
    Private Sub OnEliteTraderSavePositionOperationCompleted(ByVal arg As Object)
        ' With no subscriber, the completion is dropped silently, including any error. Attach a
        ' handler to EliteTraderSavePositionCompleted before calling the Async method if failures
        ' must be seen.
        If (Not (Me.EliteTraderSavePositionCompletedEvent) Is Nothing) Then
            ' The cast holds because InvokeAsync was given this method as its callback and always
            ' passes an InvokeCompletedEventArgs.
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Cancelled and Error come straight from the library. The event args object receives
            ' the raw Results array, which is laid out as boolean result at index 0 and sError at
            ' index 1.
            RaiseEvent EliteTraderSavePositionCompleted(Me, New EliteTraderSavePositionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/EliteTraderSaveOrder", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function EliteTraderSaveOrder(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal sBroker As String, ByVal sAccountName As String, ByVal sOrderNumber As String, ByVal sSymbol As String, ByVal nSymbolType As Short, ByVal sCountry As String, ByVal sExchange As String, ByVal dOrderDate As Date, ByVal nOrderType As Short, ByVal nOrderAction As Short, ByVal nTimeInForce As Short, ByVal nFundingStyle As Short, ByVal nOrderEvent As Short, ByVal nQuantity As Single, ByVal nLimitPrice As Double, ByVal nStopPrice As Double, ByVal nTrailOffset As Double, ByVal nCommission As Double, ByVal dExecutionDate As Date, ByVal nExecutionPrice As Double, ByVal sMessage As String, ByRef sError As String) As <System.Xml.Serialization.XmlElementAttribute("EliteTraderSaveOrderResult")> Boolean
        ' Twenty-five values go out. The two Date arguments are value types: an unset date is
        ' Date.MinValue and is sent as a real value, not left out. nQuantity is a Single, good to
        ' about seven significant digits, so 16777217 would reach the server as 16777216.
        Dim results() As Object = Me.Invoke("EliteTraderSaveOrder", New Object() {sDalrizaID, sDalrizaPW, nStrategyID, sBroker, sAccountName, sOrderNumber, sSymbol, nSymbolType, sCountry, sExchange, dOrderDate, nOrderType, nOrderAction, nTimeInForce, nFundingStyle, nOrderEvent, nQuantity, nLimitPrice, nStopPrice, nTrailOffset, nCommission, dExecutionDate, nExecutionPrice, sMessage, sError})
        ' Only sError is ByRef, so the reply has two elements and the error text is at index 1.
        sError = CType(results(1),String)
        ' The Boolean at index 0 is the operation's result. nOrderType, nOrderAction,
        ' nTimeInForce, nFundingStyle and nOrderEvent were sent as raw Short codes with no range
        ' check here.
        Return CType(results(0),Boolean)
    End Function
    
    '''<remarks/>
    Public Function BeginEliteTraderSaveOrder(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal sBroker As String, ByVal sAccountName As String, ByVal sOrderNumber As String, ByVal sSymbol As String, ByVal nSymbolType As Short, ByVal sCountry As String, ByVal sExchange As String, ByVal dOrderDate As Date, ByVal nOrderType As Short, ByVal nOrderAction As Short, ByVal nTimeInForce As Short, ByVal nFundingStyle As Short, ByVal nOrderEvent As Short, ByVal nQuantity As Single, ByVal nLimitPrice As Double, ByVal nStopPrice As Double, ByVal nTrailOffset As Double, ByVal nCommission As Double, ByVal dExecutionDate As Date, ByVal nExecutionPrice As Double, ByVal sMessage As String, ByVal sError As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Same array as the blocking EliteTraderSaveOrder. Any change to the parameter order must
        ' be made in all four places that build this array.
        Return Me.BeginInvoke("EliteTraderSaveOrder", New Object() {sDalrizaID, sDalrizaPW, nStrategyID, sBroker, sAccountName, sOrderNumber, sSymbol, nSymbolType, sCountry, sExchange, dOrderDate, nOrderType, nOrderAction, nTimeInForce, nFundingStyle, nOrderEvent, nQuantity, nLimitPrice, nStopPrice, nTrailOffset, nCommission, dExecutionDate, nExecutionPrice, sMessage, sError}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndEliteTraderSaveOrder(ByVal asyncResult As System.IAsyncResult, ByRef sError As String) As Boolean
        ' Blocks until the Begin call finishes and rethrows its exception, if any, before any
        ' result is read.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        ' Reads the error text from index 1 into the caller's variable, replacing whatever was
        ' there.
        sError = CType(results(1),String)
        ' Index 0 holds the service's Boolean reply.
        Return CType(results(0),Boolean)
    End Function
    
    '''<remarks/>
    Public Overloads Sub EliteTraderSaveOrderAsync(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal sBroker As String, ByVal sAccountName As String, ByVal sOrderNumber As String, ByVal sSymbol As String, ByVal nSymbolType As Short, ByVal sCountry As String, ByVal sExchange As String, ByVal dOrderDate As Date, ByVal nOrderType As Short, ByVal nOrderAction As Short, ByVal nTimeInForce As Short, ByVal nFundingStyle As Short, ByVal nOrderEvent As Short, ByVal nQuantity As Single, ByVal nLimitPrice As Double, ByVal nStopPrice As Double, ByVal nTrailOffset As Double, ByVal nCommission As Double, ByVal dExecutionDate As Date, ByVal nExecutionPrice As Double, ByVal sMessage As String, ByVal sError As String)
        ' Overload without userState. It delegates to the full overload so that callback setup
        ' lives in one place.
        Me.EliteTraderSaveOrderAsync(sDalrizaID, sDalrizaPW, nStrategyID, sBroker, sAccountName, sOrderNumber, sSymbol, nSymbolType, sCountry, sExchange, dOrderDate, nOrderType, nOrderAction, nTimeInForce, nFundingStyle, nOrderEvent, nQuantity, nLimitPrice, nStopPrice, nTrailOffset, nCommission, dExecutionDate, nExecutionPrice, sMessage, sError, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub EliteTraderSaveOrderAsync(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal sBroker As String, ByVal sAccountName As String, ByVal sOrderNumber As String, ByVal sSymbol As String, ByVal nSymbolType As Short, ByVal sCountry As String, ByVal sExchange As String, ByVal dOrderDate As Date, ByVal nOrderType As Short, ByVal nOrderAction As Short, ByVal nTimeInForce As Short, ByVal nFundingStyle As Short, ByVal nOrderEvent As Short, ByVal nQuantity As Single, ByVal nLimitPrice As Double, ByVal nStopPrice As Double, ByVal nTrailOffset As Double, ByVal nCommission As Double, ByVal dExecutionDate As Date, ByVal nExecutionPrice As Double, ByVal sMessage As String, ByVal sError As String, ByVal userState As Object)
        ' The first Async call for this operation stores the delegate. Every later call, whatever
        ' its userState, completes through the same method.
        If (Me.EliteTraderSaveOrderOperationCompleted Is Nothing) Then
            Me.EliteTraderSaveOrderOperationCompleted = AddressOf Me.OnEliteTraderSaveOrderOperationCompleted
        End If
        ' Returns immediately. A failure to reach the server is not thrown here; it appears later
        ' in the Completed event's Error.
        Me.InvokeAsync("EliteTraderSaveOrder", New Object() {sDalrizaID, sDalrizaPW, nStrategyID, sBroker, sAccountName, sOrderNumber, sSymbol, nSymbolType, sCountry, sExchange, dOrderDate, nOrderType, nOrderAction, nTimeInForce, nFundingStyle, nOrderEvent, nQuantity, nLimitPrice, nStopPrice, nTrailOffset, nCommission, dExecutionDate, nExecutionPrice, sMessage, sError}, Me.EliteTraderSaveOrderOperationCompleted, userState)
    End Sub
    
    ''' <summary>
    ''' Completion path for EliteTraderSaveOrderAsync. It does nothing unless
    ''' EliteTraderSaveOrderCompleted has a handler.
    ''' </summary>
    Private Sub OnEliteTraderSaveOrderOperationCompleted(ByVal arg As Object)
        ' Testing the event's delegate avoids creating an args object that nobody would read.
        If (Not (Me.EliteTraderSaveOrderCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Hands the raw Results array to EliteTraderSaveOrderCompletedEventArgs, which carries
            ' them to the handler.
            RaiseEvent EliteTraderSaveOrderCompleted(Me, New EliteTraderSaveOrderCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/EliteTraderSaveOrder2", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function EliteTraderSaveOrder2(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal sBroker As String, ByVal sAccountName As String, ByVal sOrderNumber As String, ByVal sSymbol As String, ByVal nSymbolType As Short, ByVal sCountry As String, ByVal sExchange As String, ByVal nEquity As Double, ByVal dOrderDate As Date, ByVal nOrderType As Short, ByVal nOrderAction As Short, ByVal nTimeInForce As Short, ByVal nFundingStyle As Short, ByVal nOrderEvent As Short, ByVal nQuantity As Single, ByVal nLimitPrice As Double, ByVal nStopPrice As Double, ByVal nTrailOffset As Double, ByVal nCommission As Double, ByVal dExecutionDate As Date, ByVal nExecutionPrice As Double, ByVal sMessage As String, ByRef sError As String) As <System.Xml.Serialization.XmlElementAttribute("EliteTraderSaveOrder2Result")> Boolean
        ' Differs from EliteTraderSaveOrder only by nEquity, inserted after sExchange. That shifts
        ' every later element by one, 26 in all, and the array must match the signature exactly
        ' because the server reads the elements in this order.
        Dim results() As Object = Me.Invoke("EliteTraderSaveOrder2", New Object() {sDalrizaID, sDalrizaPW, nStrategyID, sBroker, sAccountName, sOrderNumber, sSymbol, nSymbolType, sCountry, sExchange, nEquity, dOrderDate, nOrderType, nOrderAction, nTimeInForce, nFundingStyle, nOrderEvent, nQuantity, nLimitPrice, nStopPrice, nTrailOffset, nCommission, dExecutionDate, nExecutionPrice, sMessage, sError})
        ' Adding nEquity changed only the request; with sError still the sole ByRef value, the
        ' reply keeps the error text at index 1.
        sError = CType(results(1),String)
        ' Returns the service's Boolean. When a fault occurs, Invoke has already thrown and this
        ' line is never reached.
        Return CType(results(0),Boolean)
    End Function
    
    '''<remarks/>
    Public Function BeginEliteTraderSaveOrder2(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal sBroker As String, ByVal sAccountName As String, ByVal sOrderNumber As String, ByVal sSymbol As String, ByVal nSymbolType As Short, ByVal sCountry As String, ByVal sExchange As String, ByVal nEquity As Double, ByVal dOrderDate As Date, ByVal nOrderType As Short, ByVal nOrderAction As Short, ByVal nTimeInForce As Short, ByVal nFundingStyle As Short, ByVal nOrderEvent As Short, ByVal nQuantity As Single, ByVal nLimitPrice As Double, ByVal nStopPrice As Double, ByVal nTrailOffset As Double, ByVal nCommission As Double, ByVal dExecutionDate As Date, ByVal nExecutionPrice As Double, ByVal sMessage As String, ByVal sError As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Builds the same 26-element array as the blocking form, so a mismatch between the two
        ' would send different requests for the same call.
        Return Me.BeginInvoke("EliteTraderSaveOrder2", New Object() {sDalrizaID, sDalrizaPW, nStrategyID, sBroker, sAccountName, sOrderNumber, sSymbol, nSymbolType, sCountry, sExchange, nEquity, dOrderDate, nOrderType, nOrderAction, nTimeInForce, nFundingStyle, nOrderEvent, nQuantity, nLimitPrice, nStopPrice, nTrailOffset, nCommission, dExecutionDate, nExecutionPrice, sMessage, sError}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndEliteTraderSaveOrder2(ByVal asyncResult As System.IAsyncResult, ByRef sError As String) As Boolean
        ' Must receive the IAsyncResult from BeginEliteTraderSaveOrder2. The library ties each
        ' result to its own request.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        ' Error text, returned ByRef as in the blocking form.
        sError = CType(results(1),String)
        ' Boolean result at index 0.
        Return CType(results(0),Boolean)
    End Function
    
    '''<remarks/>
    Public Overloads Sub EliteTraderSaveOrder2Async(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal sBroker As String, ByVal sAccountName As String, ByVal sOrderNumber As String, ByVal sSymbol As String, ByVal nSymbolType As Short, ByVal sCountry As String, ByVal sExchange As String, ByVal nEquity As Double, ByVal dOrderDate As Date, ByVal nOrderType As Short, ByVal nOrderAction As Short, ByVal nTimeInForce As Short, ByVal nFundingStyle As Short, ByVal nOrderEvent As Short, ByVal nQuantity As Single, ByVal nLimitPrice As Double, ByVal nStopPrice As Double, ByVal nTrailOffset As Double, ByVal nCommission As Double, ByVal dExecutionDate As Date, ByVal nExecutionPrice As Double, ByVal sMessage As String, ByVal sError As String)
        ' Passes Nothing as userState, so the Completed handler's UserState is Nothing for calls
        ' made through this overload.
        Me.EliteTraderSaveOrder2Async(sDalrizaID, sDalrizaPW, nStrategyID, sBroker, sAccountName, sOrderNumber, sSymbol, nSymbolType, sCountry, sExchange, nEquity, dOrderDate, nOrderType, nOrderAction, nTimeInForce, nFundingStyle, nOrderEvent, nQuantity, nLimitPrice, nStopPrice, nTrailOffset, nCommission, dExecutionDate, nExecutionPrice, sMessage, sError, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub EliteTraderSaveOrder2Async(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal sBroker As String, ByVal sAccountName As String, ByVal sOrderNumber As String, ByVal sSymbol As String, ByVal nSymbolType As Short, ByVal sCountry As String, ByVal sExchange As String, ByVal nEquity As Double, ByVal dOrderDate As Date, ByVal nOrderType As Short, ByVal nOrderAction As Short, ByVal nTimeInForce As Short, ByVal nFundingStyle As Short, ByVal nOrderEvent As Short, ByVal nQuantity As Single, ByVal nLimitPrice As Double, ByVal nStopPrice As Double, ByVal nTrailOffset As Double, ByVal nCommission As Double, ByVal dExecutionDate As Date, ByVal nExecutionPrice As Double, ByVal sMessage As String, ByVal sError As String, ByVal userState As Object)
        ' The delegate is created lazily and kept for the life of the proxy instance.
        If (Me.EliteTraderSaveOrder2OperationCompleted Is Nothing) Then
            Me.EliteTraderSaveOrder2OperationCompleted = AddressOf Me.OnEliteTraderSaveOrder2OperationCompleted
        End If
        ' The userState given here comes back unchanged in the Completed event. A unique value per
        ' call lets a handler match replies to requests.
        Me.InvokeAsync("EliteTraderSaveOrder2", New Object() {sDalrizaID, sDalrizaPW, nStrategyID, sBroker, sAccountName, sOrderNumber, sSymbol, nSymbolType, sCountry, sExchange, nEquity, dOrderDate, nOrderType, nOrderAction, nTimeInForce, nFundingStyle, nOrderEvent, nQuantity, nLimitPrice, nStopPrice, nTrailOffset, nCommission, dExecutionDate, nExecutionPrice, sMessage, sError}, Me.EliteTraderSaveOrder2OperationCompleted, userState)
    End Sub
    
    ''' <summary>
    ''' Completion path for EliteTraderSaveOrder2Async.
    ''' </summary>
    Private Sub OnEliteTraderSaveOrder2OperationCompleted(ByVal arg As Object)
        ' Skips all work when EliteTraderSaveOrder2Completed has no subscribers.
        If (Not (Me.EliteTraderSaveOrder2CompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Wraps the four completion values for the EliteTraderSaveOrder2Completed handler.
            RaiseEvent EliteTraderSaveOrder2Completed(Me, New EliteTraderSaveOrder2CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/EliteTraderSaveOrder3", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function EliteTraderSaveOrder3(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal sBroker As String, ByVal sAccountName As String, ByVal sOrderNumber As String, ByVal sSymbol As String, ByVal nSymbolType As Short, ByVal sCountry As String, ByVal sExchange As String, ByVal bInPosition As Boolean, ByVal nEquity As Double, ByVal dOrderDate As Date, ByVal nOrderType As Short, ByVal nOrderAction As Short, ByVal nTimeInForce As Short, ByVal nFundingStyle As Short, ByVal nOrderEvent As Short, ByVal nQuantity As Single, ByVal nLimitPrice As Double, ByVal nStopPrice As Double, ByVal nTrailOffset As Double, ByVal nCommission As Double, ByVal dExecutionDate As Date, ByVal nExecutionPrice As Double, ByVal sMessage As String, ByRef sError As String) As <System.Xml.Serialization.XmlElementAttribute("EliteTraderSaveOrder3Result")> Boolean
        ' Adds bInPosition ahead of nEquity, for 27 elements. It is a Boolean, so it is always
        ' sent as true or false, never absent.
        Dim results() As Object = Me.Invoke("EliteTraderSaveOrder3", New Object() {sDalrizaID, sDalrizaPW, nStrategyID, sBroker, sAccountName, sOrderNumber, sSymbol, nSymbolType, sCountry, sExchange, bInPosition, nEquity, dOrderDate, nOrderType, nOrderAction, nTimeInForce, nFundingStyle, nOrderEvent, nQuantity, nLimitPrice, nStopPrice, nTrailOffset, nCommission, dExecutionDate, nExecutionPrice, sMessage, sError})
        ' The reply layout is the same as the other save calls: the result at index 0 and sError
        ' at index 1.
        sError = CType(results(1),String)
        ' Unboxes the Boolean result.
        Return CType(results(0),Boolean)
    End Function
    
    '''<remarks/>
    Public Function BeginEliteTraderSaveOrder3(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal sBroker As String, ByVal sAccountName As String, ByVal sOrderNumber As String, ByVal sSymbol As String, ByVal nSymbolType As Short, ByVal sCountry As String, ByVal sExchange As String, ByVal bInPosition As Boolean, ByVal nEquity As Double, ByVal dOrderDate As Date, ByVal nOrderType As Short, ByVal nOrderAction As Short, ByVal nTimeInForce As Short, ByVal nFundingStyle As Short, ByVal nOrderEvent As Short, ByVal nQuantity As Single, ByVal nLimitPrice As Double, ByVal nStopPrice As Double, ByVal nTrailOffset As Double, ByVal nCommission As Double, ByVal dExecutionDate As Date, ByVal nExecutionPrice As Double, ByVal sMessage As String, ByVal sError As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Non-blocking form of EliteTraderSaveOrder3. The callback, if any, runs when the reply is
        ' ready, and asyncState is returned as IAsyncResult.AsyncState.
        Return Me.BeginInvoke("EliteTraderSaveOrder3", New Object() {sDalrizaID, sDalrizaPW, nStrategyID, sBroker, sAccountName, sOrderNumber, sSymbol, nSymbolType, sCountry, sExchange, bInPosition, nEquity, dOrderDate, nOrderType, nOrderAction, nTimeInForce, nFundingStyle, nOrderEvent, nQuantity, nLimitPrice, nStopPrice, nTrailOffset, nCommission, dExecutionDate, nExecutionPrice, sMessage, sError}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndEliteTraderSaveOrder3(ByVal asyncResult As System.IAsyncResult, ByRef sError As String) As Boolean
        ' Collects the finished call. Exceptions from the request are raised here.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        ' Error text at index 1.
        sError = CType(results(1),String)
        ' Boolean result at index 0.
        Return CType(results(0),Boolean)
    End Function
    
    '''<remarks/>
    Public Overloads Sub EliteTraderSaveOrder3Async(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal sBroker As String, ByVal sAccountName As String, ByVal sOrderNumber As String, ByVal sSymbol As String, ByVal nSymbolType As Short, ByVal sCountry As String, ByVal sExchange As String, ByVal bInPosition As Boolean, ByVal nEquity As Double, ByVal dOrderDate As Date, ByVal nOrderType As Short, ByVal nOrderAction As Short, ByVal nTimeInForce As Short, ByVal nFundingStyle As Short, ByVal nOrderEvent As Short, ByVal nQuantity As Single, ByVal nLimitPrice As Double, ByVal nStopPrice As Double, ByVal nTrailOffset As Double, ByVal nCommission As Double, ByVal dExecutionDate As Date, ByVal nExecutionPrice As Double, ByVal sMessage As String, ByVal sError As String)
        ' Forwards with a Nothing userState to the full overload.
        Me.EliteTraderSaveOrder3Async(sDalrizaID, sDalrizaPW, nStrategyID, sBroker, sAccountName, sOrderNumber, sSymbol, nSymbolType, sCountry, sExchange, bInPosition, nEquity, dOrderDate, nOrderType, nOrderAction, nTimeInForce, nFundingStyle, nOrderEvent, nQuantity, nLimitPrice, nStopPrice, nTrailOffset, nCommission, dExecutionDate, nExecutionPrice, sMessage, sError, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub EliteTraderSaveOrder3Async(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal sBroker As String, ByVal sAccountName As String, ByVal sOrderNumber As String, ByVal sSymbol As String, ByVal nSymbolType As Short, ByVal sCountry As String, ByVal sExchange As String, ByVal bInPosition As Boolean, ByVal nEquity As Double, ByVal dOrderDate As Date, ByVal nOrderType As Short, ByVal nOrderAction As Short, ByVal nTimeInForce As Short, ByVal nFundingStyle As Short, ByVal nOrderEvent As Short, ByVal nQuantity As Single, ByVal nLimitPrice As Double, ByVal nStopPrice As Double, ByVal nTrailOffset As Double, ByVal nCommission As Double, ByVal dExecutionDate As Date, ByVal nExecutionPrice As Double, ByVal sMessage As String, ByVal sError As String, ByVal userState As Object)
        ' Sets the callback field only once, on the first Async call.
        If (Me.EliteTraderSaveOrder3OperationCompleted Is Nothing) Then
            Me.EliteTraderSaveOrder3OperationCompleted = AddressOf Me.OnEliteTraderSaveOrder3OperationCompleted
        End If
        ' Starts the request in the background. The result reaches EliteTraderSaveOrder3Completed
        ' through OnEliteTraderSaveOrder3OperationCompleted.
        Me.InvokeAsync("EliteTraderSaveOrder3", New Object() {sDalrizaID, sDalrizaPW, nStrategyID, sBroker, sAccountName, sOrderNumber, sSymbol, nSymbolType, sCountry, sExchange, bInPosition, nEquity, dOrderDate, nOrderType, nOrderAction, nTimeInForce, nFundingStyle, nOrderEvent, nQuantity, nLimitPrice, nStopPrice, nTrailOffset, nCommission, dExecutionDate, nExecutionPrice, sMessage, sError}, Me.EliteTraderSaveOrder3OperationCompleted, userState)
    End Sub
    
    ''' <summary>
    ''' Completion path for EliteTraderSaveOrder3Async.
    ''' </summary>
    Private Sub OnEliteTraderSaveOrder3OperationCompleted(ByVal arg As Object)
        ' When no handler is attached, the completion and any error are discarded.
        If (Not (Me.EliteTraderSaveOrder3CompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Passes the library's Results, Error, Cancelled flag and userState to the handler
            ' unchanged.
            RaiseEvent EliteTraderSaveOrder3Completed(Me, New EliteTraderSaveOrder3CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/EliteTraderVerifyOpenPositions", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function EliteTraderVerifyOpenPositions(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal sBroker As String, ByVal sAccountName As String, ByVal lOTPositions() As ETPosition, ByRef lAbandonedPositions() As ETPosition, ByRef sError As String) As <System.Xml.Serialization.XmlElementAttribute("EliteTraderVerifyOpenPositionsResult")> Boolean
        ' Both the caller's lOTPositions array and the current contents of the ByRef
        ' lAbandonedPositions are serialized into the request, because ByRef arrays travel in both
        ' directions.
        Dim results() As Object = Me.Invoke("EliteTraderVerifyOpenPositions", New Object() {sDalrizaID, sDalrizaPW, nStrategyID, sBroker, sAccountName, lOTPositions, lAbandonedPositions, sError})
        ' With two ByRef parameters the reply has three elements: 0 is the Boolean, 1 is the
        ' abandoned positions (declared before sError), and 2 is the error text. Swapping indexes
        ' 1 and 2 would make CType throw InvalidCastException.
        lAbandonedPositions = CType(results(1),ETPosition())
        ' The error text moves to index 2 because lAbandonedPositions comes first among the ByRef
        ' parameters.
        sError = CType(results(2),String)
        ' The result is read last; by then both ByRef values have already been replaced.
        Return CType(results(0),Boolean)
    End Function
    
    '''<remarks/>
    Public Function BeginEliteTraderVerifyOpenPositions(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal sBroker As String, ByVal sAccountName As String, ByVal lOTPositions() As ETPosition, ByVal lAbandonedPositions() As ETPosition, ByVal sError As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Like the other Begin methods, it takes the ByRef parameters ByVal and returns them only
        ' from the End call.
        Return Me.BeginInvoke("EliteTraderVerifyOpenPositions", New Object() {sDalrizaID, sDalrizaPW, nStrategyID, sBroker, sAccountName, lOTPositions, lAbandonedPositions, sError}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndEliteTraderVerifyOpenPositions(ByVal asyncResult As System.IAsyncResult, ByRef lAbandonedPositions() As ETPosition, ByRef sError As String) As Boolean
        ' Waits for and finishes the Begin call, rethrowing any failure.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        ' Replaces the caller's array reference with the one from the reply at index 1.
        lAbandonedPositions = CType(results(1),ETPosition())
        ' Error text at index 2, matching the blocking form.
        sError = CType(results(2),String)
        ' Boolean result at index 0.
        Return CType(results(0),Boolean)
    End Function
    
    '''<remarks/>
    Public Overloads Sub EliteTraderVerifyOpenPositionsAsync(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal sBroker As String, ByVal sAccountName As String, ByVal lOTPositions() As ETPosition, ByVal lAbandonedPositions() As ETPosition, ByVal sError As String)
        ' Forwards with a Nothing userState.
        Me.EliteTraderVerifyOpenPositionsAsync(sDalrizaID, sDalrizaPW, nStrategyID, sBroker, sAccountName, lOTPositions, lAbandonedPositions, sError, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub EliteTraderVerifyOpenPositionsAsync(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal sBroker As String, ByVal sAccountName As String, ByVal lOTPositions() As ETPosition, ByVal lAbandonedPositions() As ETPosition, ByVal sError As String, ByVal userState As Object)
        ' Creates the callback delegate on the first Async call and reuses it afterwards.
        If (Me.EliteTraderVerifyOpenPositionsOperationCompleted Is Nothing) Then
            Me.EliteTraderVerifyOpenPositionsOperationCompleted = AddressOf Me.OnEliteTraderVerifyOpenPositionsOperationCompleted
        End If
        ' The handler receives a Results array with the three-element layout of the blocking call.
        Me.InvokeAsync("EliteTraderVerifyOpenPositions", New Object() {sDalrizaID, sDalrizaPW, nStrategyID, sBroker, sAccountName, lOTPositions, lAbandonedPositions, sError}, Me.EliteTraderVerifyOpenPositionsOperationCompleted, userState)
    End Sub
    
    ''' <summary>
    ''' Completion path for EliteTraderVerifyOpenPositionsAsync.
    ''' </summary>
    Private Sub OnEliteTraderVerifyOpenPositionsOperationCompleted(ByVal arg As Object)
        ' No handler means no args object and no report of errors.
        If (Not (Me.EliteTraderVerifyOpenPositionsCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Forwards the completion data to the EliteTraderVerifyOpenPositionsCompleted
            ' handlers.
            RaiseEvent EliteTraderVerifyOpenPositionsCompleted(Me, New EliteTraderVerifyOpenPositionsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/EliteTraderStrategyHasNonSimulatedTrades", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function EliteTraderStrategyHasNonSimulatedTrades(ByVal nStrategyID As Integer) As <System.Xml.Serialization.XmlElementAttribute("EliteTraderStrategyHasNonSimulatedTradesResult")> Boolean
        ' Unlike the other operations here, it sends only nStrategyID, with no
        ' sDalrizaID/sDalrizaPW pair and no sError. The reply array therefore carries just the
        ' Boolean at index 0.
        Dim results() As Object = Me.Invoke("EliteTraderStrategyHasNonSimulatedTrades", New Object() {nStrategyID})
        ' Index 0 is the only element. A fault has already been thrown by Invoke before this line.
        Return CType(results(0),Boolean)
    End Function
    
    '''<remarks/>
    Public Function BeginEliteTraderStrategyHasNonSimulatedTrades(ByVal nStrategyID As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Starts the one-argument request in the background. The returned IAsyncResult is what
        ' EndInvoke takes to collect the Boolean at index 0.
        Return Me.BeginInvoke("EliteTraderStrategyHasNonSimulatedTrades", New Object() {nStrategyID}, callback, asyncState)
    End Function
End Class
