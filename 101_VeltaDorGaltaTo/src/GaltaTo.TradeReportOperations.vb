' Exposes each operation of one SOAP web service in three calling styles: a blocking method, a
' Begin/End pair around IAsyncResult, and an event-based Async form that reports through a
' Completed event. Every style hands the operation name and a positional argument array to the
' inherited SoapHttpClientProtocol. The protocol uses the attributed blocking method of that name
' to build a document/literal wrapped message. Replies come back as an object array with the
' return value first and any ByRef values after it, and each method casts those back to typed
' results. Each Async form keeps its callback delegate in a field filled on first use, and a
' private handler turns the library's completion data into the operation's own event arguments.
' Most operations return a Boolean; NewMessageCount returns an Integer, and GetCustInfo also fills
' three ByRef values.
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
    ''' The action URI and both namespaces must match what the service expects, or the request
    ''' is rejected or misrouted. The element names sent come from this method's parameter
    ''' names, so renaming sDalrizaID, sDalrizaPW or sSiteKey changes the message.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/HasTorbeToAgreement", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function HasTorbeToAgreement(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sSiteKey As String) As Boolean
        ' Invoke matches this array to the method's parameters by position, so the order must stay
        ' sDalrizaID, sDalrizaPW, sSiteKey. Swapping two strings still compiles but sends each
        ' value under the other's element name. The thread blocks until the reply is read, and a
        ' SOAP fault surfaces as a thrown SoapException.
        Dim results() As Object = Me.Invoke("HasTorbeToAgreement", New Object() {sDalrizaID, sDalrizaPW, sSiteKey})
        ' Index 0 holds the return value. CType here goes through VB's Object-to-Boolean
        ' conversion, so a Nothing in that slot would turn into False instead of throwing.
        Return CType(results(0),Boolean)
    End Function
    
    ''' <summary>
    ''' This reuses the metadata of HasTorbeToAgreement above. That method must keep its name
    ''' and attribute even if only the asynchronous forms are used. The callback may run on a
    ''' different thread from the caller.
    ''' </summary>
    Public Function BeginHasTorbeToAgreement(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sSiteKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Returns as soon as the request is started. The value is only reachable through
        ' EndHasTorbeToAgreement, so even with a Nothing callback the caller must keep the
        ' IAsyncResult and pass it there. asyncState comes back as IAsyncResult.AsyncState.
        Return Me.BeginInvoke("HasTorbeToAgreement", New Object() {sDalrizaID, sDalrizaPW, sSiteKey}, callback, asyncState)
    End Function
    
    ''' <summary>
    ''' Pass only the IAsyncResult returned by BeginHasTorbeToAgreement. Any error of the
    ''' call, including a SOAP fault, is thrown here rather than in Begin.
    ''' </summary>
    Public Function EndHasTorbeToAgreement(ByVal asyncResult As System.IAsyncResult) As Boolean
        ' EndInvoke waits if the call is still running, so calling it straight after Begin makes
        ' the pair behave like the blocking method.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),Boolean)
    End Function
    
    ''' <summary>
    ''' Starts the call with Nothing as userState, so a handler gets no token that tells this call
    ''' apart from others started the same way.
    ''' </summary>
    Public Overloads Sub HasTorbeToAgreementAsync(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sSiteKey As String)
        Me.HasTorbeToAgreementAsync(sDalrizaID, sDalrizaPW, sSiteKey, Nothing)
    End Sub
    
    ''' <summary>
    ''' userState is not sent to the service. It comes back unchanged as UserState in the Completed
    ''' event and is the token CancelAsync takes to cancel this call while it is pending.
    ''' </summary>
    Public Overloads Sub HasTorbeToAgreementAsync(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sSiteKey As String, ByVal userState As Object)
        ' The delegate is made on the first call and kept in the field, so later calls on this
        ' proxy reuse it instead of allocating a new one each time.
        If (Me.HasTorbeToAgreementOperationCompleted Is Nothing) Then
            ' The library calls this handler when the call ends, through the synchronization
            ' context that was current when InvokeAsync ran. A call started on a UI thread
            ' therefore reports back on that thread.
            Me.HasTorbeToAgreementOperationCompleted = AddressOf Me.OnHasTorbeToAgreementOperationCompleted
        End If
        ' Returns at once. Faults, transport errors and cancellation reach the caller as the Error
        ' and Cancelled values of HasTorbeToAgreementCompleted.
        Me.InvokeAsync("HasTorbeToAgreement", New Object() {sDalrizaID, sDalrizaPW, sSiteKey}, Me.HasTorbeToAgreementOperationCompleted, userState)
    End Sub
    
    ''' <summary>
    ''' The argument arrives typed as Object because the completion callback delegate takes a single
    ''' Object.
    ''' </summary>
    Private Sub OnHasTorbeToAgreementOperationCompleted(ByVal arg As Object)
        ' HasTorbeToAgreementCompletedEvent is the hidden field behind the event. Testing it
        ' skips building the event arguments when no handler is attached, and then the result
        ' of the call is dropped.
        If (Not (Me.HasTorbeToAgreementCompletedEvent) Is Nothing) Then
            ' The library passes its InvokeCompletedEventArgs here. Its Results array has the same
            ' layout as Invoke's return value, with the Boolean at index 0.
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' The whole Results array is forwarded together with Error, Cancelled and UserState.
            ' When Error is set or Cancelled is True the call produced no reply, so handlers check
            ' those before using the result.
            RaiseEvent HasTorbeToAgreementCompleted(Me, New HasTorbeToAgreementCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' This is the only operation here that returns an Integer. The request still uses the same
    ''' namespace as the others, so nCustNum, nMessageType and sSiteKey go out as child elements in
    ''' that namespace.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/NewMessageCount", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function NewMessageCount(ByVal nCustNum As Integer, ByVal nMessageType As Integer, ByVal sSiteKey As String) As Integer
        ' Both Integers are written as plain xs:int text, so what a given nMessageType value
        ' selects is decided entirely by the service.
        Dim results() As Object = Me.Invoke("NewMessageCount", New Object() {nCustNum, nMessageType, sSiteKey})
        ' VB's Object-to-Integer conversion would turn a Nothing into 0, which looks the same as a
        ' real count of zero.
        Return CType(results(0),Integer)
    End Function
    
    Public Function BeginNewMessageCount(ByVal nCustNum As Integer, ByVal nMessageType As Integer, ByVal sSiteKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' The name string must match the attributed NewMessageCount method, because the library
        ' reads the SOAP settings from that method, not from this one.
        Return Me.BeginInvoke("NewMessageCount", New Object() {nCustNum, nMessageType, sSiteKey}, callback, asyncState)
    End Function
    
    Public Function EndNewMessageCount(ByVal asyncResult As System.IAsyncResult) As Integer
        ' Any fault or network error of the call started by BeginNewMessageCount is thrown here
        ' rather than in Begin.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),Integer)
    End Function
    
    Public Overloads Sub NewMessageCountAsync(ByVal nCustNum As Integer, ByVal nMessageType As Integer, ByVal sSiteKey As String)
        Me.NewMessageCountAsync(nCustNum, nMessageType, sSiteKey, Nothing)
    End Sub
    
    ''' <summary>
    ''' The userState rules are the same as for HasTorbeToAgreementAsync.
    ''' </summary>
    Public Overloads Sub NewMessageCountAsync(ByVal nCustNum As Integer, ByVal nMessageType As Integer, ByVal sSiteKey As String, ByVal userState As Object)
        ' Each operation has its own callback field and handler. Pointing this field at another
        ' operation's handler would raise that operation's Completed event for this call.
        If (Me.NewMessageCountOperationCompleted Is Nothing) Then
            Me.NewMessageCountOperationCompleted = AddressOf Me.OnNewMessageCountOperationCompleted
        End If
        ' Arguments keep the blocking NewMessageCount's order, because the array is matched to
        ' that method's parameters by position.
        Me.InvokeAsync("NewMessageCount", New Object() {nCustNum, nMessageType, sSiteKey}, Me.NewMessageCountOperationCompleted, userState)
    End Sub
    
    Private Sub OnNewMessageCountOperationCompleted(ByVal arg As Object)
        ' Without a listener, no event arguments are built and the count is discarded.
        If (Not (Me.NewMessageCountCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent NewMessageCountCompleted(Me, New NewMessageCountCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' This operation's key parameter is named sKey, not sSiteKey, so the element sent for it is
    ''' named sKey.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/SetDataFeed", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function SetDataFeed(ByVal nCustNum As Integer, ByVal sData1 As String, ByVal sData2 As String, ByVal sKey As String) As Boolean
        ' sData1 and sData2 share a type, so the compiler does not check their order in this
        ' array. Swapping them sends sData1's text in the sData2 element.
        Dim results() As Object = Me.Invoke("SetDataFeed", New Object() {nCustNum, sData1, sData2, sKey})
        ' The Boolean is the service's answer. A fault throws instead of reaching this line, so
        ' False here means the service itself replied False.
        Return CType(results(0),Boolean)
    End Function
    
    Public Function BeginSetDataFeed(ByVal nCustNum As Integer, ByVal sData1 As String, ByVal sData2 As String, ByVal sKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Uses SetDataFeed's four arguments in its order. The callback and asyncState are kept by
        ' the library and are not part of the message.
        Return Me.BeginInvoke("SetDataFeed", New Object() {nCustNum, sData1, sData2, sKey}, callback, asyncState)
    End Function
    
    Public Function EndSetDataFeed(ByVal asyncResult As System.IAsyncResult) As Boolean
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),Boolean)
    End Function
    
    Public Overloads Sub SetDataFeedAsync(ByVal nCustNum As Integer, ByVal sData1 As String, ByVal sData2 As String, ByVal sKey As String)
        Me.SetDataFeedAsync(nCustNum, sData1, sData2, sKey, Nothing)
    End Sub
    
    Public Overloads Sub SetDataFeedAsync(ByVal nCustNum As Integer, ByVal sData1 As String, ByVal sData2 As String, ByVal sKey As String, ByVal userState As Object)
        ' Filled on first use only; after that every SetDataFeedAsync call on this proxy shares
        ' the same delegate.
        If (Me.SetDataFeedOperationCompleted Is Nothing) Then
            Me.SetDataFeedOperationCompleted = AddressOf Me.OnSetDataFeedOperationCompleted
        End If
        ' This array repeats SetDataFeed's parameter order. A change to that signature has to be
        ' mirrored here and in BeginSetDataFeed as well as in the blocking call.
        Me.InvokeAsync("SetDataFeed", New Object() {nCustNum, sData1, sData2, sKey}, Me.SetDataFeedOperationCompleted, userState)
    End Sub
    
    Private Sub OnSetDataFeedOperationCompleted(ByVal arg As Object)
        If (Not (Me.SetDataFeedCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' UserState is the value given to SetDataFeedAsync, so a handler can match each result
            ' to its request when several feeds are sent.
            RaiseEvent SetDataFeedCompleted(Me, New SetDataFeedCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' bAutomatic is sent as an xs:boolean, written as true or false text in the request.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/SetTradeType", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function SetTradeType(ByVal nCustNum As Integer, ByVal bAutomatic As Boolean, ByVal sKey As String) As Boolean
        Dim results() As Object = Me.Invoke("SetTradeType", New Object() {nCustNum, bAutomatic, sKey})
        ' True or False comes from the reply's result element. Transport or SOAP errors are thrown
        ' before this line runs.
        Return CType(results(0),Boolean)
    End Function
    
    Public Function BeginSetTradeType(ByVal nCustNum As Integer, ByVal bAutomatic As Boolean, ByVal sKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("SetTradeType", New Object() {nCustNum, bAutomatic, sKey}, callback, asyncState)
    End Function
    
    Public Function EndSetTradeType(ByVal asyncResult As System.IAsyncResult) As Boolean
        ' Waits for the call from BeginSetTradeType to finish, then unboxes its Boolean from index
        ' 0.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),Boolean)
    End Function
    
    Public Overloads Sub SetTradeTypeAsync(ByVal nCustNum As Integer, ByVal bAutomatic As Boolean, ByVal sKey As String)
        Me.SetTradeTypeAsync(nCustNum, bAutomatic, sKey, Nothing)
    End Sub
    
    Public Overloads Sub SetTradeTypeAsync(ByVal nCustNum As Integer, ByVal bAutomatic As Boolean, ByVal sKey As String, ByVal userState As Object)
        If (Me.SetTradeTypeOperationCompleted Is Nothing) Then
            Me.SetTradeTypeOperationCompleted = AddressOf Me.OnSetTradeTypeOperationCompleted
        End If
        Me.InvokeAsync("SetTradeType", New Object() {nCustNum, bAutomatic, sKey}, Me.SetTradeTypeOperationCompleted, userState)
    End Sub
    
    Private Sub OnSetTradeTypeOperationCompleted(ByVal arg As Object)
        ' This runs through the synchronization context captured when SetTradeTypeAsync was
        ' called. Without one, as in a console program, it runs on a thread-pool thread.
        If (Not (Me.SetTradeTypeCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent SetTradeTypeCompleted(Me, New SetTradeTypeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' dOrderDate is a Date written as an xs:dateTime. Its Kind decides whether a time zone offset
    ''' is sent, so a Local and an Unspecified value with the same clock time can reach the service
    ''' differently.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/SetOrderExecution", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function SetOrderExecution(ByVal dOrderDate As Date, ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sKey As String) As Boolean
        ' The Date comes first here, before nCustNum, while other operations in this class start
        ' with nCustNum. An argument array copied from one of them would put values in the wrong
        ' slots.
        Dim results() As Object = Me.Invoke("SetOrderExecution", New Object() {dOrderDate, nCustNum, sBroker, sKey})
        Return CType(results(0),Boolean)
    End Function
    
    Public Function BeginSetOrderExecution(ByVal dOrderDate As Date, ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Takes the same four arguments, Date first, plus the callback and state that only the
        ' library uses.
        Return Me.BeginInvoke("SetOrderExecution", New Object() {dOrderDate, nCustNum, sBroker, sKey}, callback, asyncState)
    End Function
    
    Public Function EndSetOrderExecution(ByVal asyncResult As System.IAsyncResult) As Boolean
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),Boolean)
    End Function
    
    Public Overloads Sub SetOrderExecutionAsync(ByVal dOrderDate As Date, ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sKey As String)
        Me.SetOrderExecutionAsync(dOrderDate, nCustNum, sBroker, sKey, Nothing)
    End Sub
    
    Public Overloads Sub SetOrderExecutionAsync(ByVal dOrderDate As Date, ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sKey As String, ByVal userState As Object)
        If (Me.SetOrderExecutionOperationCompleted Is Nothing) Then
            Me.SetOrderExecutionOperationCompleted = AddressOf Me.OnSetOrderExecutionOperationCompleted
        End If
        ' Arguments keep SetOrderExecution's order with the Date first; userState stays on the
        ' client.
        Me.InvokeAsync("SetOrderExecution", New Object() {dOrderDate, nCustNum, sBroker, sKey}, Me.SetOrderExecutionOperationCompleted, userState)
    End Sub
    
    Private Sub OnSetOrderExecutionOperationCompleted(ByVal arg As Object)
        If (Not (Me.SetOrderExecutionCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' The event carries the Boolean reply inside the Results array, alongside Error and
            ' Cancelled.
            RaiseEvent SetOrderExecutionCompleted(Me, New SetOrderExecutionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Adds sProduct after sBroker. It has its own action and request element, so the service sees
    ''' it as a call separate from SetOrderExecution, not as an overload.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/SetOrderExecutionByProduct", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function SetOrderExecutionByProduct(ByVal dOrderDate As Date, ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sProduct As String, ByVal sKey As String) As Boolean
        ' sBroker and sProduct are adjacent strings. Swapping them here sends the broker under the
        ' sProduct element and the product under sBroker.
        Dim results() As Object = Me.Invoke("SetOrderExecutionByProduct", New Object() {dOrderDate, nCustNum, sBroker, sProduct, sKey})
        Return CType(results(0),Boolean)
    End Function
    
    Public Function BeginSetOrderExecutionByProduct(ByVal dOrderDate As Date, ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sProduct As String, ByVal sKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' The same five values as the blocking form in the same order; only callback and
        ' asyncState are added.
        Return Me.BeginInvoke("SetOrderExecutionByProduct", New Object() {dOrderDate, nCustNum, sBroker, sProduct, sKey}, callback, asyncState)
    End Function
    
    Public Function EndSetOrderExecutionByProduct(ByVal asyncResult As System.IAsyncResult) As Boolean
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),Boolean)
    End Function
    
    Public Overloads Sub SetOrderExecutionByProductAsync(ByVal dOrderDate As Date, ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sProduct As String, ByVal sKey As String)
        Me.SetOrderExecutionByProductAsync(dOrderDate, nCustNum, sBroker, sProduct, sKey, Nothing)
    End Sub
    
    Public Overloads Sub SetOrderExecutionByProductAsync(ByVal dOrderDate As Date, ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sProduct As String, ByVal sKey As String, ByVal userState As Object)
        If (Me.SetOrderExecutionByProductOperationCompleted Is Nothing) Then
            Me.SetOrderExecutionByProductOperationCompleted = AddressOf Me.OnSetOrderExecutionByProductOperationCompleted
        End If
        ' The five values must match SetOrderExecutionByProduct's parameter order, since that
        ' method's attribute and parameter names shape the message.
        Me.InvokeAsync("SetOrderExecutionByProduct", New Object() {dOrderDate, nCustNum, sBroker, sProduct, sKey}, Me.SetOrderExecutionByProductOperationCompleted, userState)
    End Sub
    
    Private Sub OnSetOrderExecutionByProductOperationCompleted(ByVal arg As Object)
        If (Not (Me.SetOrderExecutionByProductCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent SetOrderExecutionByProductCompleted(Me, New SetOrderExecutionByProductCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Extends the by-product call with sAccount, placed between sProduct and sKey, under its own
    ''' action and request element.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/SetOrderExecutionByProductEx", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function SetOrderExecutionByProductEx(ByVal dOrderDate As Date, ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sProduct As String, ByVal sAccount As String, ByVal sKey As String) As Boolean
        ' Six values in signature order. The run of strings sBroker, sProduct, sAccount, sKey is
        ' where a misordering is easiest to miss.
        Dim results() As Object = Me.Invoke("SetOrderExecutionByProductEx", New Object() {dOrderDate, nCustNum, sBroker, sProduct, sAccount, sKey})
        Return CType(results(0),Boolean)
    End Function
    
    Public Function BeginSetOrderExecutionByProductEx(ByVal dOrderDate As Date, ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sProduct As String, ByVal sAccount As String, ByVal sKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("SetOrderExecutionByProductEx", New Object() {dOrderDate, nCustNum, sBroker, sProduct, sAccount, sKey}, callback, asyncState)
    End Function
    
    Public Function EndSetOrderExecutionByProductEx(ByVal asyncResult As System.IAsyncResult) As Boolean
        ' Throws any error of the call started by BeginSetOrderExecutionByProductEx.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),Boolean)
    End Function
    
    Public Overloads Sub SetOrderExecutionByProductExAsync(ByVal dOrderDate As Date, ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sProduct As String, ByVal sAccount As String, ByVal sKey As String)
        Me.SetOrderExecutionByProductExAsync(dOrderDate, nCustNum, sBroker, sProduct, sAccount, sKey, Nothing)
    End Sub
    
    Public Overloads Sub SetOrderExecutionByProductExAsync(ByVal dOrderDate As Date, ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sProduct As String, ByVal sAccount As String, ByVal sKey As String, ByVal userState As Object)
        If (Me.SetOrderExecutionByProductExOperationCompleted Is Nothing) Then
            Me.SetOrderExecutionByProductExOperationCompleted = AddressOf Me.OnSetOrderExecutionByProductExOperationCompleted
        End If
        ' The same six values as the blocking form; userState is held by the library and not sent.
        Me.InvokeAsync("SetOrderExecutionByProductEx", New Object() {dOrderDate, nCustNum, sBroker, sProduct, sAccount, sKey}, Me.SetOrderExecutionByProductExOperationCompleted, userState)
    End Sub
    
    Private Sub OnSetOrderExecutionByProductExOperationCompleted(ByVal arg As Object)
        If (Not (Me.SetOrderExecutionByProductExCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent SetOrderExecutionByProductExCompleted(Me, New SetOrderExecutionByProductExCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Each of the thirteen parameters becomes a child element of the wrapped request, in this
    ''' order. nSymbolType is a Short and goes out as xs:short, range -32768 to 32767. The two Dates
    ''' are sent as xs:dateTime and the three Doubles as xs:double.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/SavePosition", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function SavePosition(ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As Short, ByVal dEntryDate As Date, ByVal dExitDate As Date, ByVal dEntryPrice As Double, ByVal dExitPrice As Double, ByVal dRealizedPL As Double, ByVal sKey As String) As Boolean
        ' All thirteen values must appear in signature order. dEntryPrice, dExitPrice and
        ' dRealizedPL are all Doubles, so the compiler cannot catch a swap among them.
        Dim results() As Object = Me.Invoke("SavePosition", New Object() {nCustNum, sBroker, sAccountName, sSymbol, sCountry, sExchange, nSymbolType, dEntryDate, dExitDate, dEntryPrice, dExitPrice, dRealizedPL, sKey})
        Return CType(results(0),Boolean)
    End Function
    
    Public Function BeginSavePosition(ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As Short, ByVal dEntryDate As Date, ByVal dExitDate As Date, ByVal dEntryPrice As Double, ByVal dExitPrice As Double, ByVal dRealizedPL As Double, ByVal sKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Mirrors SavePosition's thirteen values exactly; a parameter added there must be added
        ' here and in both Async overloads too.
        Return Me.BeginInvoke("SavePosition", New Object() {nCustNum, sBroker, sAccountName, sSymbol, sCountry, sExchange, nSymbolType, dEntryDate, dExitDate, dEntryPrice, dExitPrice, dRealizedPL, sKey}, callback, asyncState)
    End Function
    
    Public Function EndSavePosition(ByVal asyncResult As System.IAsyncResult) As Boolean
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),Boolean)
    End Function
    
    Public Overloads Sub SavePositionAsync(ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As Short, ByVal dEntryDate As Date, ByVal dExitDate As Date, ByVal dEntryPrice As Double, ByVal dExitPrice As Double, ByVal dRealizedPL As Double, ByVal sKey As String)
        ' Passes Nothing as userState after the thirteen values.
        Me.SavePositionAsync(nCustNum, sBroker, sAccountName, sSymbol, sCountry, sExchange, nSymbolType, dEntryDate, dExitDate, dEntryPrice, dExitPrice, dRealizedPL, sKey, Nothing)
    End Sub
    
    Public Overloads Sub SavePositionAsync(ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As Short, ByVal dEntryDate As Date, ByVal dExitDate As Date, ByVal dEntryPrice As Double, ByVal dExitPrice As Double, ByVal dRealizedPL As Double, ByVal sKey As String, ByVal userState As Object)
        If (Me.SavePositionOperationCompleted Is Nothing) Then
            Me.SavePositionOperationCompleted = AddressOf Me.OnSavePositionOperationCompleted
        End If
        ' Same thirteen values as the blocking form, followed by the lazily created callback.
        Me.InvokeAsync("SavePosition", New Object() {nCustNum, sBroker, sAccountName, sSymbol, sCountry, sExchange, nSymbolType, dEntryDate, dExitDate, dEntryPrice, dExitPrice, dRealizedPL, sKey}, Me.SavePositionOperationCompleted, userState)
    End Sub
    
    Private Sub OnSavePositionOperationCompleted(ByVal arg As Object)
        If (Not (Me.SavePositionCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Results holds the Boolean at index 0; Error carries any fault from saving.
            RaiseEvent SavePositionCompleted(Me, New SavePositionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' fQuantity is a Single, so only about seven significant digits survive. For example,
    ''' 1234567.89 becomes 1234567.875 before it is sent. The price, commission and total are
    ''' Doubles and keep far more precision.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/SavePositionTransaction", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function SavePositionTransaction(ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As Short, ByVal dEntryDate As Date, ByVal dTransDate As Date, ByVal nOrderAction As Short, ByVal nOrderType As Short, ByVal fQuantity As Single, ByVal dPrice As Double, ByVal dCommission As Double, ByVal dTotalAmount As Double, ByVal sKey As String) As Boolean
        ' Order matters most here. nSymbolType, nOrderAction and nOrderType are all Shorts, and
        ' dPrice, dCommission and dTotalAmount are all Doubles, so swaps within either group
        ' compile and go out unnoticed.
        Dim results() As Object = Me.Invoke("SavePositionTransaction", New Object() {nCustNum, sBroker, sAccountName, sSymbol, sCountry, sExchange, nSymbolType, dEntryDate, dTransDate, nOrderAction, nOrderType, fQuantity, dPrice, dCommission, dTotalAmount, sKey})
        ' dTotalAmount is sent as given. Nothing here relates it to fQuantity, dPrice or
        ' dCommission.
        Return CType(results(0),Boolean)
    End Function
    
    Public Function BeginSavePositionTransaction(ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As Short, ByVal dEntryDate As Date, ByVal dTransDate As Date, ByVal nOrderAction As Short, ByVal nOrderType As Short, ByVal fQuantity As Single, ByVal dPrice As Double, ByVal dCommission As Double, ByVal dTotalAmount As Double, ByVal sKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' The sixteen values keep SavePositionTransaction's order, followed only by callback and
        ' asyncState.
        Return Me.BeginInvoke("SavePositionTransaction", New Object() {nCustNum, sBroker, sAccountName, sSymbol, sCountry, sExchange, nSymbolType, dEntryDate, dTransDate, nOrderAction, nOrderType, fQuantity, dPrice, dCommission, dTotalAmount, sKey}, callback, asyncState)
    End Function
    
    Public Function EndSavePositionTransaction(ByVal asyncResult As System.IAsyncResult) As Boolean
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),Boolean)
    End Function
    
    Public Overloads Sub SavePositionTransactionAsync(ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As Short, ByVal dEntryDate As Date, ByVal dTransDate As Date, ByVal nOrderAction As Short, ByVal nOrderType As Short, ByVal fQuantity As Single, ByVal dPrice As Double, ByVal dCommission As Double, ByVal dTotalAmount As Double, ByVal sKey As String)
        Me.SavePositionTransactionAsync(nCustNum, sBroker, sAccountName, sSymbol, sCountry, sExchange, nSymbolType, dEntryDate, dTransDate, nOrderAction, nOrderType, fQuantity, dPrice, dCommission, dTotalAmount, sKey, Nothing)
    End Sub
    
    Public Overloads Sub SavePositionTransactionAsync(ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As Short, ByVal dEntryDate As Date, ByVal dTransDate As Date, ByVal nOrderAction As Short, ByVal nOrderType As Short, ByVal fQuantity As Single, ByVal dPrice As Double, ByVal dCommission As Double, ByVal dTotalAmount As Double, ByVal sKey As String, ByVal userState As Object)
        If (Me.SavePositionTransactionOperationCompleted Is Nothing) Then
            Me.SavePositionTransactionOperationCompleted = AddressOf Me.OnSavePositionTransactionOperationCompleted
        End If
        ' The same sixteen values as the blocking form; any reordering there must be repeated
        ' here.
        Me.InvokeAsync("SavePositionTransaction", New Object() {nCustNum, sBroker, sAccountName, sSymbol, sCountry, sExchange, nSymbolType, dEntryDate, dTransDate, nOrderAction, nOrderType, fQuantity, dPrice, dCommission, dTotalAmount, sKey}, Me.SavePositionTransactionOperationCompleted, userState)
    End Sub
    
    Private Sub OnSavePositionTransactionOperationCompleted(ByVal arg As Object)
        If (Not (Me.SavePositionTransactionCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent SavePositionTransactionCompleted(Me, New SavePositionTransactionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' nCustNum, sName and asCDKeys are ByRef: their current values are sent in the request and
    ''' then replaced with the values from the reply. sKey is ByVal and is only sent.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/GetCustInfo", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function GetCustInfo(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByRef nCustNum As Integer, ByRef sName As String, ByRef asCDKeys() As String, ByVal sKey As String) As Boolean
        ' All six values go into the request, including the three ByRef ones, so whatever the
        ' caller holds in them is part of the message.
        Dim results() As Object = Me.Invoke("GetCustInfo", New Object() {sDalrizaID, sDalrizaPW, nCustNum, sName, asCDKeys, sKey})
        ' After the return value at index 0, the reply's ByRef values follow in parameter order:
        ' nCustNum at 1, sName at 2, asCDKeys at 3. For a reply of True, 42, a name and two keys,
        ' nCustNum becomes 42 and asCDKeys a two-element array.
        nCustNum = CType(results(1),Integer)
        sName = CType(results(2),String)
        ' CType on an array is a reference cast, so a Nothing here leaves asCDKeys as Nothing
        ' rather than an empty array. Callers check for Nothing before reading its Length.
        asCDKeys = CType(results(3),String())
        ' The Boolean is read after the ByRef values have been written, so the caller's variables
        ' hold the reply's values even when the result is False.
        Return CType(results(0),Boolean)
    End Function
    
    Public Function BeginGetCustInfo(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nCustNum As Integer, ByVal sName As String, ByVal asCDKeys() As String, ByVal sKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' The Begin form takes these three values ByVal because it cannot write back to them;
        ' their reply values are delivered only by EndGetCustInfo.
        Return Me.BeginInvoke("GetCustInfo", New Object() {sDalrizaID, sDalrizaPW, nCustNum, sName, asCDKeys, sKey}, callback, asyncState)
    End Function
    
    Public Function EndGetCustInfo(ByVal asyncResult As System.IAsyncResult, ByRef nCustNum As Integer, ByRef sName As String, ByRef asCDKeys() As String) As Boolean
        ' Reads indices 1 to 3 exactly as the blocking form does; both must change together if the
        ' parameter list changes.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        nCustNum = CType(results(1),Integer)
        sName = CType(results(2),String)
        asCDKeys = CType(results(3),String())
        Return CType(results(0),Boolean)
    End Function
    
    Public Overloads Sub GetCustInfoAsync(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nCustNum As Integer, ByVal sName As String, ByVal asCDKeys() As String, ByVal sKey As String)
        ' The caller's nCustNum, sName and asCDKeys are only sent. Their reply values reach the
        ' caller inside the Results array of GetCustInfoCompleted, not through these variables.
        Me.GetCustInfoAsync(sDalrizaID, sDalrizaPW, nCustNum, sName, asCDKeys, sKey, Nothing)
    End Sub
    
    Public Overloads Sub GetCustInfoAsync(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nCustNum As Integer, ByVal sName As String, ByVal asCDKeys() As String, ByVal sKey As String, ByVal userState As Object)
        If (Me.GetCustInfoOperationCompleted Is Nothing) Then
            Me.GetCustInfoOperationCompleted = AddressOf Me.OnGetCustInfoOperationCompleted
        End If
        Me.InvokeAsync("GetCustInfo", New Object() {sDalrizaID, sDalrizaPW, nCustNum, sName, asCDKeys, sKey}, Me.GetCustInfoOperationCompleted, userState)
    End Sub
    
    Private Sub OnGetCustInfoOperationCompleted(ByVal arg As Object)
        If (Not (Me.GetCustInfoCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Results holds the Boolean at index 0 and the three reply values at 1 to 3, the same
            ' layout EndGetCustInfo reads.
            RaiseEvent GetCustInfoCompleted(Me, New GetCustInfoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
End Class
