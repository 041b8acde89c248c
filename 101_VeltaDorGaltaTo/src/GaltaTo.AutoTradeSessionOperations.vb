' Calls a SOAP web service for two kinds of work: counting and cleaning up a strategy's trade
' records, and logging the start, ping, stop, reset and errors of auto-trade sessions. Each remote
' operation comes in up to four forms that all name the same operation string. The first is a
' blocking call through Invoke. The second is a Begin/End pair built on IAsyncResult. The third is
' a pair of event-based Async overloads, which route completion through a lazily created delegate
' field to a private handler that raises a Completed event. Each form unpacks the reply array the
' same way: the return value is at index 0, followed by any ByRef parameters in declaration order.
' The only per-instance state these methods touch is the completion delegate fields and event
' backing fields.
Imports System
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


Partial Public Class GaltaTo
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    ''' <summary>
    ''' Finishes an asynchronous call. The IAsyncResult must come from a BeginInvoke for this same
    ''' operation name. EndInvoke blocks until the reply arrives, and it throws any SOAP fault or
    ''' transport error here rather than when the call was started.
    ''' </summary>
    Public Function EndEliteTraderStrategyHasNonSimulatedTrades(ByVal asyncResult As System.IAsyncResult) As Boolean
        Dim results() As Object = Me.EndInvoke(asyncResult)
        ' This operation has no ByRef parameters, so the reply holds only the Boolean return value
        ' at index 0.
        Return CType(results(0),Boolean)
    End Function
    
    ''' <summary>
    ''' Overload with no user state. A Nothing state leaves a Completed handler unable to tell this
    ''' call apart from others started the same way.
    ''' </summary>
    Public Overloads Sub EliteTraderStrategyHasNonSimulatedTradesAsync(ByVal nStrategyID As Integer)
        Me.EliteTraderStrategyHasNonSimulatedTradesAsync(nStrategyID, Nothing)
    End Sub
    
    ''' <summary>
    ''' userState is not sent to the server. It only travels back in the Completed event args, so
    ''' callers can match replies to concurrent requests.
    ''' </summary>
    Public Overloads Sub EliteTraderStrategyHasNonSimulatedTradesAsync(ByVal nStrategyID As Integer, ByVal userState As Object)
        ' The callback delegate is built on first use and kept in the field, so later calls reuse
        ' one instance instead of allocating a new delegate each time.
        If (Me.EliteTraderStrategyHasNonSimulatedTradesOperationCompleted Is Nothing) Then
            Me.EliteTraderStrategyHasNonSimulatedTradesOperationCompleted = AddressOf Me.OnEliteTraderStrategyHasNonSimulatedTradesOperationCompleted
        End If
        ' InvokeAsync returns at once. When the reply arrives, it calls the stored delegate
        ' through the synchronization context captured at start, so a caller on a UI thread gets
        ' the Completed event on that thread.
        Me.InvokeAsync("EliteTraderStrategyHasNonSimulatedTrades", New Object() {nStrategyID}, Me.EliteTraderStrategyHasNonSimulatedTradesOperationCompleted, userState)
    End Sub
    
    ''' <summary>
    ''' Converts the library's generic completion data into this operation's typed event.
    ''' </summary>
    Private Sub OnEliteTraderStrategyHasNonSimulatedTradesOperationCompleted(ByVal arg As Object)
        ' Reads as Not (field Is Nothing), because Is binds tighter than Not. The field is the
        ' event's backing field, so the cast and the args allocation are skipped when no handler
        ' is attached.
        If (Not (Me.EliteTraderStrategyHasNonSimulatedTradesCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' The raw Results array is passed through unchanged. The typed args class is what
            ' indexes into it, so it must use the same positions as the synchronous method.
            RaiseEvent EliteTraderStrategyHasNonSimulatedTradesCompleted(Me, New EliteTraderStrategyHasNonSimulatedTradesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Literal use with the Wrapped style serializes the parameters as child elements of one
    ''' wrapper element named after the operation. The action string is split over two lines but
    ''' joins into a single value, and the server dispatches on that value, so both pieces must stay
    ''' exactly as they are.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/EliteTraderStrategyTradeCountOfFundi"& _ 
        "ngStyle", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function EliteTraderStrategyTradeCountOfFundingStyle(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal nFundingStyle As Short, ByRef nTradeCount As Integer, ByRef sError As String) As Boolean
        ' Invoke looks up the operation by this string, which must equal this method's own name,
        ' so the Begin and Async forms pass the same string. nTradeCount and sError go into the
        ' request as well, because ByRef parameters travel both ways.
        Dim results() As Object = Me.Invoke("EliteTraderStrategyTradeCountOfFundingStyle", New Object() {sDalrizaID, sDalrizaPW, nStrategyID, nFundingStyle, nTradeCount, sError})
        ' The reply array is ordered as the return value followed by the ByRef parameters. For
        ' example, a reply of {True, 12, Nothing} sets nTradeCount to 12 and sError to Nothing,
        ' and the function returns True.
        nTradeCount = CType(results(1),Integer)
        sError = CType(results(2),String)
        Return CType(results(0),Boolean)
    End Function
    
    ''' <summary>
    ''' Here nTradeCount and sError are ByVal, so their values are only sent. The server's output
    ''' values can be read only through the End method's ByRef parameters.
    ''' </summary>
    Public Function BeginEliteTraderStrategyTradeCountOfFundingStyle(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal nFundingStyle As Short, ByVal nTradeCount As Integer, ByVal sError As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("EliteTraderStrategyTradeCountOfFundingStyle", New Object() {sDalrizaID, sDalrizaPW, nStrategyID, nFundingStyle, nTradeCount, sError}, callback, asyncState)
    End Function
    
    ''' <summary>
    ''' Uses the same index layout as the synchronous call: 0 for the Boolean, 1 for the count and 2
    ''' for the error text.
    ''' </summary>
    Public Function EndEliteTraderStrategyTradeCountOfFundingStyle(ByVal asyncResult As System.IAsyncResult, ByRef nTradeCount As Integer, ByRef sError As String) As Boolean
        Dim results() As Object = Me.EndInvoke(asyncResult)
        nTradeCount = CType(results(1),Integer)
        sError = CType(results(2),String)
        Return CType(results(0),Boolean)
    End Function
    
    ''' <summary>
    ''' The count and error arguments are only request values here. The outputs arrive in the
    ''' Completed event's args, which read them from the reply array.
    ''' </summary>
    Public Overloads Sub EliteTraderStrategyTradeCountOfFundingStyleAsync(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal nFundingStyle As Short, ByVal nTradeCount As Integer, ByVal sError As String)
        Me.EliteTraderStrategyTradeCountOfFundingStyleAsync(sDalrizaID, sDalrizaPW, nStrategyID, nFundingStyle, nTradeCount, sError, Nothing)
    End Sub
    
    ''' <summary>
    ''' Lazily binds the completion delegate, then queues the request with the same six values, in
    ''' the same order, as the synchronous call.
    ''' </summary>
    Public Overloads Sub EliteTraderStrategyTradeCountOfFundingStyleAsync(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal nFundingStyle As Short, ByVal nTradeCount As Integer, ByVal sError As String, ByVal userState As Object)
        If (Me.EliteTraderStrategyTradeCountOfFundingStyleOperationCompleted Is Nothing) Then
            Me.EliteTraderStrategyTradeCountOfFundingStyleOperationCompleted = AddressOf Me.OnEliteTraderStrategyTradeCountOfFundingStyleOperationCompleted
        End If
        Me.InvokeAsync("EliteTraderStrategyTradeCountOfFundingStyle", New Object() {sDalrizaID, sDalrizaPW, nStrategyID, nFundingStyle, nTradeCount, sError}, Me.EliteTraderStrategyTradeCountOfFundingStyleOperationCompleted, userState)
    End Sub
    
    ''' <summary>
    ''' Raises the typed Completed event only if a handler is attached. On a failure or
    ''' cancellation, the args still carry the Error and Cancelled flags.
    ''' </summary>
    Private Sub OnEliteTraderStrategyTradeCountOfFundingStyleOperationCompleted(ByVal arg As Object)
        If (Not (Me.EliteTraderStrategyTradeCountOfFundingStyleCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent EliteTraderStrategyTradeCountOfFundingStyleCompleted(Me, New EliteTraderStrategyTradeCountOfFundingStyleCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Has the same parameter list and reply layout as the funding-style count above. Only the
    ''' operation name and action string differ, so any edit to one should be mirrored in the other.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/EliteTraderStrategyTradeCountNotOfFund"& _ 
        "ingStyle", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function EliteTraderStrategyTradeCountNotOfFundingStyle(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal nFundingStyle As Short, ByRef nTradeCount As Integer, ByRef sError As String) As Boolean
        ' The request array order must match the parameter order of the method, because the values
        ' are serialized by position against that signature.
        Dim results() As Object = Me.Invoke("EliteTraderStrategyTradeCountNotOfFundingStyle", New Object() {sDalrizaID, sDalrizaPW, nStrategyID, nFundingStyle, nTradeCount, sError})
        ' Index 1 holds the server's trade count, which overwrites whatever value the caller
        ' passed in.
        nTradeCount = CType(results(1),Integer)
        sError = CType(results(2),String)
        Return CType(results(0),Boolean)
    End Function
    
    ''' <summary>
    ''' The output values passed here are only sent to the server. The results come back through the
    ''' matching End method.
    ''' </summary>
    Public Function BeginEliteTraderStrategyTradeCountNotOfFundingStyle(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal nFundingStyle As Short, ByVal nTradeCount As Integer, ByVal sError As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("EliteTraderStrategyTradeCountNotOfFundingStyle", New Object() {sDalrizaID, sDalrizaPW, nStrategyID, nFundingStyle, nTradeCount, sError}, callback, asyncState)
    End Function
    
    ''' <summary>
    ''' Unpacks the reply at indexes 0, 1 and 2, as the synchronous form does. Any fault is thrown
    ''' from EndInvoke before these casts run.
    ''' </summary>
    Public Function EndEliteTraderStrategyTradeCountNotOfFundingStyle(ByVal asyncResult As System.IAsyncResult, ByRef nTradeCount As Integer, ByRef sError As String) As Boolean
        Dim results() As Object = Me.EndInvoke(asyncResult)
        nTradeCount = CType(results(1),Integer)
        sError = CType(results(2),String)
        Return CType(results(0),Boolean)
    End Function
    
    ''' <summary>
    ''' Overload without user state, which forwards Nothing as the state.
    ''' </summary>
    Public Overloads Sub EliteTraderStrategyTradeCountNotOfFundingStyleAsync(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal nFundingStyle As Short, ByVal nTradeCount As Integer, ByVal sError As String)
        Me.EliteTraderStrategyTradeCountNotOfFundingStyleAsync(sDalrizaID, sDalrizaPW, nStrategyID, nFundingStyle, nTradeCount, sError, Nothing)
    End Sub
    
    ''' <summary>
    ''' Reuses the single stored delegate, then queues the request. The method returns before any
    ''' network work completes.
    ''' </summary>
    Public Overloads Sub EliteTraderStrategyTradeCountNotOfFundingStyleAsync(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal nFundingStyle As Short, ByVal nTradeCount As Integer, ByVal sError As String, ByVal userState As Object)
        If (Me.EliteTraderStrategyTradeCountNotOfFundingStyleOperationCompleted Is Nothing) Then
            Me.EliteTraderStrategyTradeCountNotOfFundingStyleOperationCompleted = AddressOf Me.OnEliteTraderStrategyTradeCountNotOfFundingStyleOperationCompleted
        End If
        Me.InvokeAsync("EliteTraderStrategyTradeCountNotOfFundingStyle", New Object() {sDalrizaID, sDalrizaPW, nStrategyID, nFundingStyle, nTradeCount, sError}, Me.EliteTraderStrategyTradeCountNotOfFundingStyleOperationCompleted, userState)
    End Sub
    
    ''' <summary>
    ''' Skips building the event args when no handler is attached. Otherwise it wraps the raw
    ''' Results array for the typed args.
    ''' </summary>
    Private Sub OnEliteTraderStrategyTradeCountNotOfFundingStyleOperationCompleted(ByVal arg As Object)
        If (Not (Me.EliteTraderStrategyTradeCountNotOfFundingStyleCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent EliteTraderStrategyTradeCountNotOfFundingStyleCompleted(Me, New EliteTraderStrategyTradeCountNotOfFundingStyleCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' There is no funding-style parameter, so the request has five entries. The two ByRef values
    ''' sit at request indexes 3 and 4 but at reply indexes 1 and 2.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/EliteTraderStrategyTotalTradeCount", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function EliteTraderStrategyTotalTradeCount(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByRef nTradeCount As Integer, ByRef sError As String) As Boolean
        ' nTradeCount and sError are sent along with the identifiers because they are ByRef, even
        ' though the caller only needs their returned values.
        Dim results() As Object = Me.Invoke("EliteTraderStrategyTotalTradeCount", New Object() {sDalrizaID, sDalrizaPW, nStrategyID, nTradeCount, sError})
        ' For example, a reply of {False, 0, "text"} sets nTradeCount to 0 and sError to that
        ' text, and the function returns False.
        nTradeCount = CType(results(1),Integer)
        sError = CType(results(2),String)
        Return CType(results(0),Boolean)
    End Function
    
    ''' <summary>
    ''' Takes the output values ByVal. They can be read back only through the End method.
    ''' </summary>
    Public Function BeginEliteTraderStrategyTotalTradeCount(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal nTradeCount As Integer, ByVal sError As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("EliteTraderStrategyTotalTradeCount", New Object() {sDalrizaID, sDalrizaPW, nStrategyID, nTradeCount, sError}, callback, asyncState)
    End Function
    
    ''' <summary>
    ''' The same IAsyncResult must be given back exactly once, after the Begin call for this
    ''' operation.
    ''' </summary>
    Public Function EndEliteTraderStrategyTotalTradeCount(ByVal asyncResult As System.IAsyncResult, ByRef nTradeCount As Integer, ByRef sError As String) As Boolean
        Dim results() As Object = Me.EndInvoke(asyncResult)
        nTradeCount = CType(results(1),Integer)
        sError = CType(results(2),String)
        Return CType(results(0),Boolean)
    End Function
    
    ''' <summary>
    ''' Overload without user state, which forwards Nothing.
    ''' </summary>
    Public Overloads Sub EliteTraderStrategyTotalTradeCountAsync(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal nTradeCount As Integer, ByVal sError As String)
        Me.EliteTraderStrategyTotalTradeCountAsync(sDalrizaID, sDalrizaPW, nStrategyID, nTradeCount, sError, Nothing)
    End Sub
    
    ''' <summary>
    ''' Binds the delegate on first use, then queues the five-value request.
    ''' </summary>
    Public Overloads Sub EliteTraderStrategyTotalTradeCountAsync(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal nTradeCount As Integer, ByVal sError As String, ByVal userState As Object)
        If (Me.EliteTraderStrategyTotalTradeCountOperationCompleted Is Nothing) Then
            Me.EliteTraderStrategyTotalTradeCountOperationCompleted = AddressOf Me.OnEliteTraderStrategyTotalTradeCountOperationCompleted
        End If
        Me.InvokeAsync("EliteTraderStrategyTotalTradeCount", New Object() {sDalrizaID, sDalrizaPW, nStrategyID, nTradeCount, sError}, Me.EliteTraderStrategyTotalTradeCountOperationCompleted, userState)
    End Sub
    
    ''' <summary>
    ''' Raises the typed Completed event built from the raw results, but only when a handler is
    ''' attached.
    ''' </summary>
    Private Sub OnEliteTraderStrategyTotalTradeCountOperationCompleted(ByVal arg As Object)
        If (Not (Me.EliteTraderStrategyTotalTradeCountCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent EliteTraderStrategyTotalTradeCountCompleted(Me, New EliteTraderStrategyTotalTradeCountCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Has only one ByRef parameter, so the reply is two elements long and sError is at index 1,
    ''' not 2.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/EliteTraderDeleteSimulationRecords", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function EliteTraderDeleteSimulationRecords(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByRef sError As String) As Boolean
        ' The request carries four values: the two identifiers, the strategy number and the
        ' caller's sError.
        Dim results() As Object = Me.Invoke("EliteTraderDeleteSimulationRecords", New Object() {sDalrizaID, sDalrizaPW, nStrategyID, sError})
        ' Reading index 2 here, as the trade-count methods do, would go past the end of the
        ' two-element reply.
        sError = CType(results(1),String)
        Return CType(results(0),Boolean)
    End Function
    
    ''' <summary>
    ''' sError is only sent here. The server's error text is returned through the End method.
    ''' </summary>
    Public Function BeginEliteTraderDeleteSimulationRecords(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal sError As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("EliteTraderDeleteSimulationRecords", New Object() {sDalrizaID, sDalrizaPW, nStrategyID, sError}, callback, asyncState)
    End Function
    
    ''' <summary>
    ''' Reads the reply at index 0 for the Boolean and index 1 for the error text, matching the
    ''' synchronous form.
    ''' </summary>
    Public Function EndEliteTraderDeleteSimulationRecords(ByVal asyncResult As System.IAsyncResult, ByRef sError As String) As Boolean
        Dim results() As Object = Me.EndInvoke(asyncResult)
        sError = CType(results(1),String)
        Return CType(results(0),Boolean)
    End Function
    
    ''' <summary>
    ''' Overload without user state, which forwards Nothing.
    ''' </summary>
    Public Overloads Sub EliteTraderDeleteSimulationRecordsAsync(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal sError As String)
        Me.EliteTraderDeleteSimulationRecordsAsync(sDalrizaID, sDalrizaPW, nStrategyID, sError, Nothing)
    End Sub
    
    ''' <summary>
    ''' Binds the completion delegate once, then queues the request without blocking.
    ''' </summary>
    Public Overloads Sub EliteTraderDeleteSimulationRecordsAsync(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal sError As String, ByVal userState As Object)
        If (Me.EliteTraderDeleteSimulationRecordsOperationCompleted Is Nothing) Then
            Me.EliteTraderDeleteSimulationRecordsOperationCompleted = AddressOf Me.OnEliteTraderDeleteSimulationRecordsOperationCompleted
        End If
        Me.InvokeAsync("EliteTraderDeleteSimulationRecords", New Object() {sDalrizaID, sDalrizaPW, nStrategyID, sError}, Me.EliteTraderDeleteSimulationRecordsOperationCompleted, userState)
    End Sub
    
    ''' <summary>
    ''' The typed args wrap the two-element Results array, so they must read the error text from
    ''' index 1.
    ''' </summary>
    Private Sub OnEliteTraderDeleteSimulationRecordsOperationCompleted(ByVal arg As Object)
        If (Not (Me.EliteTraderDeleteSimulationRecordsCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent EliteTraderDeleteSimulationRecordsCompleted(Me, New EliteTraderDeleteSimulationRecordsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Has no ByRef parameters, so the whole reply is a single string at index 0.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/LogStartAutoTradeSession", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function LogStartAutoTradeSession(ByVal nCustNum As Integer, ByVal sProduct As String, ByVal sProductVersion As String, ByVal sComputerId As String, ByVal sUserEmail As String, ByVal sBroker As String, ByVal sProfile As String, ByVal sMethod As String) As String
        ' The eight values are sent in the same order as the parameters, and serialization depends
        ' on that order.
        Dim results() As Object = Me.Invoke("LogStartAutoTradeSession", New Object() {nCustNum, sProduct, sProductVersion, sComputerId, sUserEmail, sBroker, sProfile, sMethod})
        Return CType(results(0),String)
    End Function
    
    ''' <summary>
    ''' Starts the same request without blocking. Its string result is read with the End method.
    ''' </summary>
    Public Function BeginLogStartAutoTradeSession(ByVal nCustNum As Integer, ByVal sProduct As String, ByVal sProductVersion As String, ByVal sComputerId As String, ByVal sUserEmail As String, ByVal sBroker As String, ByVal sProfile As String, ByVal sMethod As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("LogStartAutoTradeSession", New Object() {nCustNum, sProduct, sProductVersion, sComputerId, sUserEmail, sBroker, sProfile, sMethod}, callback, asyncState)
    End Function
    
    ''' <summary>
    ''' Returns the string from index 0. Any fault raised on the server is thrown from EndInvoke
    ''' instead.
    ''' </summary>
    Public Function EndLogStartAutoTradeSession(ByVal asyncResult As System.IAsyncResult) As String
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),String)
    End Function
    
    ''' <summary>
    ''' Overload without user state, which forwards Nothing.
    ''' </summary>
    Public Overloads Sub LogStartAutoTradeSessionAsync(ByVal nCustNum As Integer, ByVal sProduct As String, ByVal sProductVersion As String, ByVal sComputerId As String, ByVal sUserEmail As String, ByVal sBroker As String, ByVal sProfile As String, ByVal sMethod As String)
        Me.LogStartAutoTradeSessionAsync(nCustNum, sProduct, sProductVersion, sComputerId, sUserEmail, sBroker, sProfile, sMethod, Nothing)
    End Sub
    
    ''' <summary>
    ''' Binds the completion delegate once, then queues the eight-value request.
    ''' </summary>
    Public Overloads Sub LogStartAutoTradeSessionAsync(ByVal nCustNum As Integer, ByVal sProduct As String, ByVal sProductVersion As String, ByVal sComputerId As String, ByVal sUserEmail As String, ByVal sBroker As String, ByVal sProfile As String, ByVal sMethod As String, ByVal userState As Object)
        If (Me.LogStartAutoTradeSessionOperationCompleted Is Nothing) Then
            Me.LogStartAutoTradeSessionOperationCompleted = AddressOf Me.OnLogStartAutoTradeSessionOperationCompleted
        End If
        Me.InvokeAsync("LogStartAutoTradeSession", New Object() {nCustNum, sProduct, sProductVersion, sComputerId, sUserEmail, sBroker, sProfile, sMethod}, Me.LogStartAutoTradeSessionOperationCompleted, userState)
    End Sub
    
    ''' <summary>
    ''' Raises the typed event, whose args expose the string result taken from the Results array.
    ''' </summary>
    Private Sub OnLogStartAutoTradeSessionOperationCompleted(ByVal arg As Object)
        If (Not (Me.LogStartAutoTradeSessionCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent LogStartAutoTradeSessionCompleted(Me, New LogStartAutoTradeSessionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Declared as a Sub, so the reply has no return value to read. The call still blocks until the
    ''' server answers, and faults still throw, so the caller waits on the network even for a log
    ''' entry.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/LogStopAutoTradeSession", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Sub LogStopAutoTradeSession(ByVal sSessionId As String, ByVal nCustNum As Integer)
        ' The result array from Invoke is discarded because there is no return value and there are
        ' no ByRef parameters.
        Me.Invoke("LogStopAutoTradeSession", New Object() {sSessionId, nCustNum})
    End Sub
    
    ''' <summary>
    ''' Starts the call without blocking. The End method must still be called to learn whether it
    ''' failed.
    ''' </summary>
    Public Function BeginLogStopAutoTradeSession(ByVal sSessionId As String, ByVal nCustNum As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("LogStopAutoTradeSession", New Object() {sSessionId, nCustNum}, callback, asyncState)
    End Function
    
    ''' <summary>
    ''' Calling EndInvoke is the only place where a failure of a Begin-started call on this
    ''' operation surfaces as an exception.
    ''' </summary>
    Public Sub EndLogStopAutoTradeSession(ByVal asyncResult As System.IAsyncResult)
        Me.EndInvoke(asyncResult)
    End Sub
    
    ''' <summary>
    ''' Overload without user state, which forwards Nothing.
    ''' </summary>
    Public Overloads Sub LogStopAutoTradeSessionAsync(ByVal sSessionId As String, ByVal nCustNum As Integer)
        Me.LogStopAutoTradeSessionAsync(sSessionId, nCustNum, Nothing)
    End Sub
    
    ''' <summary>
    ''' Binds the completion delegate once, then queues the two-value request.
    ''' </summary>
    Public Overloads Sub LogStopAutoTradeSessionAsync(ByVal sSessionId As String, ByVal nCustNum As Integer, ByVal userState As Object)
        If (Me.LogStopAutoTradeSessionOperationCompleted Is Nothing) Then
            Me.LogStopAutoTradeSessionOperationCompleted = AddressOf Me.OnLogStopAutoTradeSessionOperationCompleted
        End If
        Me.InvokeAsync("LogStopAutoTradeSession", New Object() {sSessionId, nCustNum}, Me.LogStopAutoTradeSessionOperationCompleted, userState)
    End Sub
    
    ''' <summary>
    ''' The operation returns nothing, so the event uses the plain AsyncCompletedEventArgs. Handlers
    ''' see only Error, Cancelled and UserState.
    ''' </summary>
    Private Sub OnLogStopAutoTradeSessionOperationCompleted(ByVal arg As Object)
        If (Not (Me.LogStopAutoTradeSessionCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent LogStopAutoTradeSessionCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Has the same two-parameter shape as the stop call, and differs only in the operation name
    ''' and action string.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/LogPingAutoTradeSession", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Sub LogPingAutoTradeSession(ByVal sSessionId As String, ByVal nCustNum As Integer)
        ' Blocks until the server replies even though nothing is returned, and a fault is thrown
        ' to the caller.
        Me.Invoke("LogPingAutoTradeSession", New Object() {sSessionId, nCustNum})
    End Sub
    
    ''' <summary>
    ''' Non-blocking start. Failures are reported only when the End method is called.
    ''' </summary>
    Public Function BeginLogPingAutoTradeSession(ByVal sSessionId As String, ByVal nCustNum As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("LogPingAutoTradeSession", New Object() {sSessionId, nCustNum}, callback, asyncState)
    End Function
    
    ''' <summary>
    ''' Discards the empty reply, but still throws if the call failed.
    ''' </summary>
    Public Sub EndLogPingAutoTradeSession(ByVal asyncResult As System.IAsyncResult)
        Me.EndInvoke(asyncResult)
    End Sub
    
    ''' <summary>
    ''' Overload without user state, which forwards Nothing.
    ''' </summary>
    Public Overloads Sub LogPingAutoTradeSessionAsync(ByVal sSessionId As String, ByVal nCustNum As Integer)
        Me.LogPingAutoTradeSessionAsync(sSessionId, nCustNum, Nothing)
    End Sub
    
    ''' <summary>
    ''' Binds the completion delegate once, then queues the request.
    ''' </summary>
    Public Overloads Sub LogPingAutoTradeSessionAsync(ByVal sSessionId As String, ByVal nCustNum As Integer, ByVal userState As Object)
        If (Me.LogPingAutoTradeSessionOperationCompleted Is Nothing) Then
            Me.LogPingAutoTradeSessionOperationCompleted = AddressOf Me.OnLogPingAutoTradeSessionOperationCompleted
        End If
        Me.InvokeAsync("LogPingAutoTradeSession", New Object() {sSessionId, nCustNum}, Me.LogPingAutoTradeSessionOperationCompleted, userState)
    End Sub
    
    ''' <summary>
    ''' Raises an untyped completion event, since there are no results to carry.
    ''' </summary>
    Private Sub OnLogPingAutoTradeSessionOperationCompleted(ByVal arg As Object)
        If (Not (Me.LogPingAutoTradeSessionCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent LogPingAutoTradeSessionCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Takes only the customer number, product and computer strings, and no session string, so the
    ''' request has three values.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/ResetAllAutoTradeSessions", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Sub ResetAllAutoTradeSessions(ByVal nCustNum As Integer, ByVal sProduct As String, ByVal sComputerId As String)
        ' Returns nothing. The call still blocks, and server faults still throw.
        Me.Invoke("ResetAllAutoTradeSessions", New Object() {nCustNum, sProduct, sComputerId})
    End Sub
    
    ''' <summary>
    ''' Starts the reset without blocking. The outcome is known only after the End method is called.
    ''' </summary>
    Public Function BeginResetAllAutoTradeSessions(ByVal nCustNum As Integer, ByVal sProduct As String, ByVal sComputerId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("ResetAllAutoTradeSessions", New Object() {nCustNum, sProduct, sComputerId}, callback, asyncState)
    End Function
    
    ''' <summary>
    ''' Reports the outcome only by throwing. A normal return means the call completed without a
    ''' fault.
    ''' </summary>
    Public Sub EndResetAllAutoTradeSessions(ByVal asyncResult As System.IAsyncResult)
        Me.EndInvoke(asyncResult)
    End Sub
    
    ''' <summary>
    ''' Overload without user state, which forwards Nothing.
    ''' </summary>
    Public Overloads Sub ResetAllAutoTradeSessionsAsync(ByVal nCustNum As Integer, ByVal sProduct As String, ByVal sComputerId As String)
        Me.ResetAllAutoTradeSessionsAsync(nCustNum, sProduct, sComputerId, Nothing)
    End Sub
    
    ''' <summary>
    ''' Binds the completion delegate once, then queues the three-value request.
    ''' </summary>
    Public Overloads Sub ResetAllAutoTradeSessionsAsync(ByVal nCustNum As Integer, ByVal sProduct As String, ByVal sComputerId As String, ByVal userState As Object)
        If (Me.ResetAllAutoTradeSessionsOperationCompleted Is Nothing) Then
            Me.ResetAllAutoTradeSessionsOperationCompleted = AddressOf Me.OnResetAllAutoTradeSessionsOperationCompleted
        End If
        Me.InvokeAsync("ResetAllAutoTradeSessions", New Object() {nCustNum, sProduct, sComputerId}, Me.ResetAllAutoTradeSessionsOperationCompleted, userState)
    End Sub
    
    ''' <summary>
    ''' Raises the plain completion event with only the error, the cancel flag and the state.
    ''' </summary>
    Private Sub OnResetAllAutoTradeSessionsOperationCompleted(ByVal arg As Object)
        If (Not (Me.ResetAllAutoTradeSessionsCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent ResetAllAutoTradeSessionsCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' The widest request in this file, with nine values. Because it returns nothing and has no
    ''' ByRef parameters, the reply is not read.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/LogAutoTradeError", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Sub LogAutoTradeError(ByVal nCustNum As Integer, ByVal sProduct As String, ByVal sProductVersion As String, ByVal sBroker As String, ByVal sSymbol As String, ByVal sProfile As String, ByVal sMethod As String, ByVal sDescription As String, ByVal sDetails As String)
        ' The nine values must stay in parameter order, because serialization matches them by
        ' position to the method signature.
        Me.Invoke("LogAutoTradeError", New Object() {nCustNum, sProduct, sProductVersion, sBroker, sSymbol, sProfile, sMethod, sDescription, sDetails})
    End Sub
    
    ''' <summary>
    ''' Starts the error log without blocking. A failed send shows up only when the End method is
    ''' called.
    ''' </summary>
    Public Function BeginLogAutoTradeError(ByVal nCustNum As Integer, ByVal sProduct As String, ByVal sProductVersion As String, ByVal sBroker As String, ByVal sSymbol As String, ByVal sProfile As String, ByVal sMethod As String, ByVal sDescription As String, ByVal sDetails As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("LogAutoTradeError", New Object() {nCustNum, sProduct, sProductVersion, sBroker, sSymbol, sProfile, sMethod, sDescription, sDetails}, callback, asyncState)
    End Function
    
    ''' <summary>
    ''' Throws any fault from the logging call. Otherwise it returns with no data.
    ''' </summary>
    Public Sub EndLogAutoTradeError(ByVal asyncResult As System.IAsyncResult)
        Me.EndInvoke(asyncResult)
    End Sub
    
    ''' <summary>
    ''' Overload without user state, which forwards Nothing.
    ''' </summary>
    Public Overloads Sub LogAutoTradeErrorAsync(ByVal nCustNum As Integer, ByVal sProduct As String, ByVal sProductVersion As String, ByVal sBroker As String, ByVal sSymbol As String, ByVal sProfile As String, ByVal sMethod As String, ByVal sDescription As String, ByVal sDetails As String)
        Me.LogAutoTradeErrorAsync(nCustNum, sProduct, sProductVersion, sBroker, sSymbol, sProfile, sMethod, sDescription, sDetails, Nothing)
    End Sub
    
    ''' <summary>
    ''' The state travels only to the completion callback and is never sent to the server.
    ''' </summary>
    Public Overloads Sub LogAutoTradeErrorAsync(ByVal nCustNum As Integer, ByVal sProduct As String, ByVal sProductVersion As String, ByVal sBroker As String, ByVal sSymbol As String, ByVal sProfile As String, ByVal sMethod As String, ByVal sDescription As String, ByVal sDetails As String, ByVal userState As Object)
        ' The same lazily created, reused completion delegate pattern as every other Async
        ' overload here.
        If (Me.LogAutoTradeErrorOperationCompleted Is Nothing) Then
            Me.LogAutoTradeErrorOperationCompleted = AddressOf Me.OnLogAutoTradeErrorOperationCompleted
        End If
        ' Queues the request and returns immediately. Completion is reported through the stored
        ' delegate.
        Me.InvokeAsync("LogAutoTradeError", New Object() {nCustNum, sProduct, sProductVersion, sBroker, sSymbol, sProfile, sMethod, sDescription, sDetails}, Me.LogAutoTradeErrorOperationCompleted, userState)
    End Sub
    
End Class
