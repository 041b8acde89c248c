' Client-side proxy methods that call a SOAP web service over HTTP, with each remote operation
' offered three ways: a blocking call, a Begin/End pair built on IAsyncResult, and an event-based
' Async call whose result arrives through a Completed event. Every path passes its arguments as an
' Object array in parameter order and gets back an Object array whose element 0 is the return
' value and whose later elements hold any ByRef parameters. The event-based path stores one
' callback delegate per operation, hands it to InvokeAsync, and that callback wraps the base
' class's InvokeCompletedEventArgs in an operation-specific args type before raising the event. A
' Begin call yields its result only when the matching End is called with the IAsyncResult it
' returned.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


Partial Public Class GaltaTo
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    ''' <summary>
    ''' For each Public Event, VB creates a hidden backing field named after the event with an Event
    ''' suffix, which is the kind of field the completion callbacks below test for Nothing before
    ''' raising an event.
    ''' </summary>
    Public Event GADeleteInputStatsExCompleted As GADeleteInputStatsExCompletedEventHandler
    
    Public Event GASaveInputStatsCompleted As GASaveInputStatsCompletedEventHandler
    
    Public Event GASaveInputStatsExCompleted As GASaveInputStatsExCompletedEventHandler
    
    Public Event GAGetInputsCompleted As GAGetInputsCompletedEventHandler
    
    Public Event GAGetInputsExCompleted As GAGetInputsExCompletedEventHandler
    
    Public Event CreateNewCustomerRecordCompleted As CreateNewCustomerRecordCompletedEventHandler
    
    Public Event GetProductVersionCompleted As GetProductVersionCompletedEventHandler
    
    Public Event GetAppSettingCompleted As GetAppSettingCompletedEventHandler
    
    Public Event GetNorverixStrategyVersionsCompleted As GetNorverixStrategyVersionsCompletedEventHandler
    
    Public Event LogStartAppCompleted As LogStartAppCompletedEventHandler
    
    Public Event LogStopAppCompleted As LogStopAppCompletedEventHandler
    
    Public Event LogAppActivityCompleted As LogAppActivityCompletedEventHandler
    
    Public Event SetLicenseKeyOwnerCompleted As SetLicenseKeyOwnerCompletedEventHandler
    
    Public Event GetLicenseKeyOwnerCompleted As GetLicenseKeyOwnerCompletedEventHandler
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/CheckRegCodes", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function CheckRegCodes(ByVal asRegCodes() As String, ByVal lCustNum As Integer, ByVal lComputerID As Integer, ByRef abValid() As Boolean, ByVal sSiteKey As String) As Boolean
        ' Invoke serializes the array in order as the wrapped request body and blocks until the
        ' response arrives; abValid is sent in the request as well as read back from the response.
        Dim results() As Object = Me.Invoke("CheckRegCodes", New Object() {asRegCodes, lCustNum, lComputerID, abValid, sSiteKey})
        ' results(1) is the first ByRef parameter in the response, so the caller's abValid array
        ' is replaced rather than filled in place; a service that returns no array leaves the
        ' caller holding Nothing.
        abValid = CType(results(1),Boolean())
        ' results(0) is the operation's return value, unboxed to Boolean; any SOAP fault is thrown
        ' from Invoke before this point.
        Return CType(results(0),Boolean)
    End Function
    
    '''<remarks/>
    Public Function BeginCheckRegCodes(ByVal asRegCodes() As String, ByVal lCustNum As Integer, ByVal lComputerID As Integer, ByVal abValid() As Boolean, ByVal sSiteKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' abValid is ByVal here, so the updated array is never written back by this call; the
        ' caller gets it only through EndCheckRegCodes.
        Return Me.BeginInvoke("CheckRegCodes", New Object() {asRegCodes, lCustNum, lComputerID, abValid, sSiteKey}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndCheckRegCodes(ByVal asyncResult As System.IAsyncResult, ByRef abValid() As Boolean) As Boolean
        ' EndInvoke blocks if the call started by BeginCheckRegCodes has not finished yet, and
        ' rethrows any exception from that call.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        ' The response layout matches the blocking call, so index 1 again carries the returned
        ' abValid array.
        abValid = CType(results(1),Boolean())
        Return CType(results(0),Boolean)
    End Function
    
    '''<remarks/>
    Public Overloads Sub CheckRegCodesAsync(ByVal asRegCodes() As String, ByVal lCustNum As Integer, ByVal lComputerID As Integer, ByVal abValid() As Boolean, ByVal sSiteKey As String)
        ' Passing Nothing as userState means the Completed event args will carry no caller token
        ' to tell overlapping calls apart.
        Me.CheckRegCodesAsync(asRegCodes, lCustNum, lComputerID, abValid, sSiteKey, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub CheckRegCodesAsync(ByVal asRegCodes() As String, ByVal lCustNum As Integer, ByVal lComputerID As Integer, ByVal abValid() As Boolean, ByVal sSiteKey As String, ByVal userState As Object)
        ' The delegate is created on the first call and then reused, so repeated calls do not
        ' allocate a new callback each time.
        If (Me.CheckRegCodesOperationCompleted Is Nothing) Then
            Me.CheckRegCodesOperationCompleted = AddressOf Me.OnCheckRegCodesOperationCompleted
        End If
        ' InvokeAsync returns at once; userState is handed back unchanged in the Completed event
        ' args so a handler can match a result to its request.
        Me.InvokeAsync("CheckRegCodes", New Object() {asRegCodes, lCustNum, lComputerID, abValid, sSiteKey}, Me.CheckRegCodesOperationCompleted, userState)
    End Sub
    
    ''' <summary>
    ''' Runs when InvokeAsync finishes, whether it succeeded, failed or was cancelled; arg is the
    ''' base class's InvokeCompletedEventArgs passed as Object.
    ''' </summary>
    Private Sub OnCheckRegCodesOperationCompleted(ByVal arg As Object)
        ' When no handler is attached the completion is dropped silently, including any error,
        ' because no args object is built and nothing is raised.
        If (Not (Me.CheckRegCodesCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Results, Error, Cancelled and UserState are copied as they are, so a handler must
            ' check Error and Cancelled before using the result.
            RaiseEvent CheckRegCodesCompleted(Me, New CheckRegCodesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/CheckCDKeys", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function CheckCDKeys(ByVal asCDKeys() As String, ByVal lComputerID As Integer, ByRef abValid() As Boolean, ByVal sSiteKey As String) As Boolean
        ' Same request shape as CheckRegCodes without the customer number: the keys, computer ID,
        ' the abValid array and the site key, in that order.
        Dim results() As Object = Me.Invoke("CheckCDKeys", New Object() {asCDKeys, lComputerID, abValid, sSiteKey})
        ' As with CheckRegCodes, the response's array at index 1 replaces the caller's abValid
        ' reference.
        abValid = CType(results(1),Boolean())
        Return CType(results(0),Boolean)
    End Function
    
    '''<remarks/>
    Public Function BeginCheckCDKeys(ByVal asCDKeys() As String, ByVal lComputerID As Integer, ByVal abValid() As Boolean, ByVal sSiteKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' abValid is only sent here; the returned array is available solely through
        ' EndCheckCDKeys.
        Return Me.BeginInvoke("CheckCDKeys", New Object() {asCDKeys, lComputerID, abValid, sSiteKey}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndCheckCDKeys(ByVal asyncResult As System.IAsyncResult, ByRef abValid() As Boolean) As Boolean
        Dim results() As Object = Me.EndInvoke(asyncResult)
        ' Index 1 holds the returned abValid array, the same layout as the blocking CheckCDKeys.
        abValid = CType(results(1),Boolean())
        Return CType(results(0),Boolean)
    End Function
    
    '''<remarks/>
    Public Overloads Sub CheckCDKeysAsync(ByVal asCDKeys() As String, ByVal lComputerID As Integer, ByVal abValid() As Boolean, ByVal sSiteKey As String)
        Me.CheckCDKeysAsync(asCDKeys, lComputerID, abValid, sSiteKey, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub CheckCDKeysAsync(ByVal asCDKeys() As String, ByVal lComputerID As Integer, ByVal abValid() As Boolean, ByVal sSiteKey As String, ByVal userState As Object)
        ' Created on first use and reused for every later CheckCDKeysAsync call on this instance.
        If (Me.CheckCDKeysOperationCompleted Is Nothing) Then
            Me.CheckCDKeysOperationCompleted = AddressOf Me.OnCheckCDKeysOperationCompleted
        End If
        Me.InvokeAsync("CheckCDKeys", New Object() {asCDKeys, lComputerID, abValid, sSiteKey}, Me.CheckCDKeysOperationCompleted, userState)
    End Sub
    
    Private Sub OnCheckCDKeysOperationCompleted(ByVal arg As Object)
        ' The backing field is Nothing when no CheckCDKeysCompleted handler is attached, in which
        ' case the completion is ignored.
        If (Not (Me.CheckCDKeysCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent CheckCDKeysCompleted(Me, New CheckCDKeysCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/DoSubscriptionCheck", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function DoSubscriptionCheck(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sCDKey As String, ByVal sKey As String) As Boolean
        ' The ID, password and both keys travel as plain parameters in the request body; no ByRef
        ' parameters exist, so only results(0) is read.
        Dim results() As Object = Me.Invoke("DoSubscriptionCheck", New Object() {sDalrizaID, sDalrizaPW, sCDKey, sKey})
        Return CType(results(0),Boolean)
    End Function
    
    '''<remarks/>
    Public Function BeginDoSubscriptionCheck(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sCDKey As String, ByVal sKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("DoSubscriptionCheck", New Object() {sDalrizaID, sDalrizaPW, sCDKey, sKey}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndDoSubscriptionCheck(ByVal asyncResult As System.IAsyncResult) As Boolean
        ' EndInvoke waits for the call started by BeginDoSubscriptionCheck and rethrows any
        ' failure from it.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),Boolean)
    End Function
    
    '''<remarks/>
    Public Overloads Sub DoSubscriptionCheckAsync(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sCDKey As String, ByVal sKey As String)
        ' Forwards with a userState of Nothing, so completions of overlapping calls cannot be told
        ' apart by their state.
        Me.DoSubscriptionCheckAsync(sDalrizaID, sDalrizaPW, sCDKey, sKey, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub DoSubscriptionCheckAsync(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sCDKey As String, ByVal sKey As String, ByVal userState As Object)
        ' The callback delegate is built once and kept for later DoSubscriptionCheckAsync calls.
        If (Me.DoSubscriptionCheckOperationCompleted Is Nothing) Then
            Me.DoSubscriptionCheckOperationCompleted = AddressOf Me.OnDoSubscriptionCheckOperationCompleted
        End If
        Me.InvokeAsync("DoSubscriptionCheck", New Object() {sDalrizaID, sDalrizaPW, sCDKey, sKey}, Me.DoSubscriptionCheckOperationCompleted, userState)
    End Sub
    
    Private Sub OnDoSubscriptionCheckOperationCompleted(ByVal arg As Object)
        ' The result is raised only when a DoSubscriptionCheckCompleted handler exists; otherwise
        ' it is discarded.
        If (Not (Me.DoSubscriptionCheckCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent DoSubscriptionCheckCompleted(Me, New DoSubscriptionCheckCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/HasBrokerageAgreement", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function HasBrokerageAgreement(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sSiteKey As String) As Boolean
        ' Three string arguments go out in order and only the Boolean return at index 0 comes
        ' back.
        Dim results() As Object = Me.Invoke("HasBrokerageAgreement", New Object() {sDalrizaID, sDalrizaPW, sSiteKey})
        Return CType(results(0),Boolean)
    End Function
    
    '''<remarks/>
    Public Function BeginHasBrokerageAgreement(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sSiteKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("HasBrokerageAgreement", New Object() {sDalrizaID, sDalrizaPW, sSiteKey}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndHasBrokerageAgreement(ByVal asyncResult As System.IAsyncResult) As Boolean
        ' Blocks until the call started by BeginHasBrokerageAgreement completes, then unboxes the
        ' single return value.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),Boolean)
    End Function
    
    '''<remarks/>
    Public Overloads Sub HasBrokerageAgreementAsync(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sSiteKey As String)
        Me.HasBrokerageAgreementAsync(sDalrizaID, sDalrizaPW, sSiteKey, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub HasBrokerageAgreementAsync(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sSiteKey As String, ByVal userState As Object)
        ' Lazily set on the first HasBrokerageAgreementAsync call, after which the same delegate
        ' serves every later call.
        If (Me.HasBrokerageAgreementOperationCompleted Is Nothing) Then
            Me.HasBrokerageAgreementOperationCompleted = AddressOf Me.OnHasBrokerageAgreementOperationCompleted
        End If
        Me.InvokeAsync("HasBrokerageAgreement", New Object() {sDalrizaID, sDalrizaPW, sSiteKey}, Me.HasBrokerageAgreementOperationCompleted, userState)
    End Sub
    
    Private Sub OnHasBrokerageAgreementOperationCompleted(ByVal arg As Object)
        ' The completion is raised only when a HasBrokerageAgreementCompleted handler is attached;
        ' otherwise the result and any error are dropped.
        If (Not (Me.HasBrokerageAgreementCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' The base class's result array, error, cancel flag and userState are handed unchanged
            ' to the operation-specific args type.
            RaiseEvent HasBrokerageAgreementCompleted(Me, New HasBrokerageAgreementCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
End Class
