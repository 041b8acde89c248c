' Client-side SOAP calls to a remote service, built on SoapHttpClientProtocol. Each call packs its
' arguments into an Object array in the order the remote operation declares them and sends it
' under an operation-name string. It then unpacks the reply array: slot 0 holds the return value
' and the later slots hold the ByRef values in declaration order. Most operations come in three
' forms that share that name string: a blocking Invoke, a Begin/End pair over IAsyncResult, and an
' event-based Async form. The Async form creates its completion delegate once and routes replies
' through a private handler that raises the matching Completed event.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


Partial Public Class GaltaTo
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    '''<remarks/>
    Public Overloads Sub GASaveInputStatsExAsync(ByVal nTableID As Integer, ByVal nRunID As Integer, ByVal bLong As Boolean, ByVal sInput As String, ByVal nInputType As Integer, ByVal sInputSymbol As String, ByVal bInputRequired As Boolean, ByVal sInputCondition As String, ByVal sInputTimeFrame As String, ByVal nIterations As Integer, ByVal nUsed As Integer, ByVal nRemoved As Integer, ByVal dDeltaFitness_PPT As Double, ByVal dStdev_PPT As Double, ByVal dDeltaFitness_HR As Double, ByVal dStdev_HR As Double, ByVal dDeltaFitness_EC As Double, ByVal dStdev_EC As Double, ByVal userState As Object)
        ' The delegate is created only on the first event-based call and then kept in the field,
        ' so every later GASaveInputStatsExAsync call reuses the same callback.
        If (Me.GASaveInputStatsExOperationCompleted Is Nothing) Then
            Me.GASaveInputStatsExOperationCompleted = AddressOf Me.OnGASaveInputStatsExOperationCompleted
        End If
        ' The eighteen values must stay in the remote operation's parameter order, because the
        ' array is positional. InvokeAsync returns without waiting, and a fault does not throw
        ' here: it arrives later as the Error of the completion arguments. userState travels with
        ' the request and comes back unchanged as UserState in the Completed event.
        Me.InvokeAsync("GASaveInputStatsEx", New Object() {nTableID, nRunID, bLong, sInput, nInputType, sInputSymbol, bInputRequired, sInputCondition, sInputTimeFrame, nIterations, nUsed, nRemoved, dDeltaFitness_PPT, dStdev_PPT, dDeltaFitness_HR, dStdev_HR, dDeltaFitness_EC, dStdev_EC}, Me.GASaveInputStatsExOperationCompleted, userState)
    End Sub
    
    ''' <summary>
    ''' Runs when a call started by GASaveInputStatsExAsync finishes. It raises the event with plain
    ''' AsyncCompletedEventArgs, which carry only the error, the cancellation flag and the caller's
    ''' state, so any reply values are not passed on.
    ''' </summary>
    Private Sub OnGASaveInputStatsExOperationCompleted(ByVal arg As Object)
        ' The event's compiler-generated backing field is Nothing while no handler is attached. In
        ' that case the completion is dropped without building any event arguments.
        If (Not (Me.GASaveInputStatsExCompletedEvent) Is Nothing) Then
            ' arg is the InvokeCompletedEventArgs that the base class hands to the callback given
            ' to InvokeAsync, so the cast holds as long as this handler is wired only through that
            ' call.
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent GASaveInputStatsExCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/GAGetInputs", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function GAGetInputs(ByVal nMaxInputs As Integer, ByVal bLong As Boolean, ByVal sHashStartAfter As String, ByRef asInputs() As String, ByRef asSymbols() As String, ByRef asConditions() As String, ByRef anInputType() As Integer, ByRef asHash() As String, ByRef afRankPPT() As Single, ByRef anNumRunsPPT() As Integer, ByRef afRankHR() As Single, ByRef anNumRunsHR() As Integer, ByRef afRankEC() As Single, ByRef anNumRunsEC() As Integer) As Integer
        ' All fourteen parameters go into the request, including the ByRef arrays, which the
        ' wrapped literal binding sends as input and reads back as output. The reply array starts
        ' with the Integer result in slot 0, followed by the eleven ByRef arrays in declaration
        ' order. The three ByVal inputs are not echoed and take no slots. If the service faults,
        ' Invoke throws and none of the caller's ByRef variables is touched.
        Dim results() As Object = Me.Invoke("GAGetInputs", New Object() {nMaxInputs, bLong, sHashStartAfter, asInputs, asSymbols, asConditions, anInputType, asHash, afRankPPT, anNumRunsPPT, afRankHR, anNumRunsHR, afRankEC, anNumRunsEC})
        ' Each assignment replaces the caller's variable with the array the server returned, not a
        ' merge with what was passed in. A slot of another type makes the cast throw, and a
        ' Nothing slot leaves the variable Nothing.
        asInputs = CType(results(1),String())
        asSymbols = CType(results(2),String())
        asConditions = CType(results(3),String())
        anInputType = CType(results(4),Integer())
        asHash = CType(results(5),String())
        afRankPPT = CType(results(6),Single())
        anNumRunsPPT = CType(results(7),Integer())
        afRankHR = CType(results(8),Single())
        anNumRunsHR = CType(results(9),Integer())
        afRankEC = CType(results(10),Single())
        anNumRunsEC = CType(results(11),Integer())
        ' Slot 0 carries the Integer produced by the remote operation itself.
        Return CType(results(0),Integer)
    End Function
    
    '''<remarks/>
    Public Function BeginGAGetInputs(ByVal nMaxInputs As Integer, ByVal bLong As Boolean, ByVal sHashStartAfter As String, ByVal asInputs() As String, ByVal asSymbols() As String, ByVal asConditions() As String, ByVal anInputType() As Integer, ByVal asHash() As String, ByVal afRankPPT() As Single, ByVal anNumRunsPPT() As Integer, ByVal afRankHR() As Single, ByVal anNumRunsHR() As Integer, ByVal afRankEC() As Single, ByVal anNumRunsEC() As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Starts the same request without blocking. The arrays are ByVal here because their
        ' returned replacements can only be collected by EndGAGetInputs. callback runs once the
        ' reply arrives, and asyncState is exposed as the AsyncState of the returned IAsyncResult.
        Return Me.BeginInvoke("GAGetInputs", New Object() {nMaxInputs, bLong, sHashStartAfter, asInputs, asSymbols, asConditions, anInputType, asHash, afRankPPT, anNumRunsPPT, afRankHR, anNumRunsHR, afRankEC, anNumRunsEC}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndGAGetInputs(ByVal asyncResult As System.IAsyncResult, ByRef asInputs() As String, ByRef asSymbols() As String, ByRef asConditions() As String, ByRef anInputType() As Integer, ByRef asHash() As String, ByRef afRankPPT() As Single, ByRef anNumRunsPPT() As Integer, ByRef afRankHR() As Single, ByRef anNumRunsHR() As Integer, ByRef afRankEC() As Single, ByRef anNumRunsEC() As Integer) As Integer
        ' Blocks until the call begun by BeginGAGetInputs completes and rethrows any fault it
        ' produced. It needs the IAsyncResult from that Begin call, and it maps the slots exactly
        ' as the blocking version does.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        asInputs = CType(results(1),String())
        asSymbols = CType(results(2),String())
        asConditions = CType(results(3),String())
        anInputType = CType(results(4),Integer())
        asHash = CType(results(5),String())
        afRankPPT = CType(results(6),Single())
        anNumRunsPPT = CType(results(7),Integer())
        afRankHR = CType(results(8),Single())
        anNumRunsHR = CType(results(9),Integer())
        afRankEC = CType(results(10),Single())
        anNumRunsEC = CType(results(11),Integer())
        ' The Integer result from slot 0 is returned only after all eleven output arrays have been
        ' assigned, so a cast failure on any of them prevents the return.
        Return CType(results(0),Integer)
    End Function
    
    '''<remarks/>
    Public Overloads Sub GAGetInputsAsync(ByVal nMaxInputs As Integer, ByVal bLong As Boolean, ByVal sHashStartAfter As String, ByVal asInputs() As String, ByVal asSymbols() As String, ByVal asConditions() As String, ByVal anInputType() As Integer, ByVal asHash() As String, ByVal afRankPPT() As Single, ByVal anNumRunsPPT() As Integer, ByVal afRankHR() As Single, ByVal anNumRunsHR() As Integer, ByVal afRankEC() As Single, ByVal anNumRunsEC() As Integer)
        ' Passes Nothing as userState, so the Completed event reports Nothing for UserState and
        ' cannot tell overlapping calls apart.
        Me.GAGetInputsAsync(nMaxInputs, bLong, sHashStartAfter, asInputs, asSymbols, asConditions, anInputType, asHash, afRankPPT, anNumRunsPPT, afRankHR, anNumRunsHR, afRankEC, anNumRunsEC, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub GAGetInputsAsync(ByVal nMaxInputs As Integer, ByVal bLong As Boolean, ByVal sHashStartAfter As String, ByVal asInputs() As String, ByVal asSymbols() As String, ByVal asConditions() As String, ByVal anInputType() As Integer, ByVal asHash() As String, ByVal afRankPPT() As Single, ByVal anNumRunsPPT() As Integer, ByVal afRankHR() As Single, ByVal anNumRunsHR() As Integer, ByVal afRankEC() As Single, ByVal anNumRunsEC() As Integer, ByVal userState As Object)
        ' Same one-time delegate setup as the other Async forms; all GAGetInputsAsync calls share
        ' this callback.
        If (Me.GAGetInputsOperationCompleted Is Nothing) Then
            Me.GAGetInputsOperationCompleted = AddressOf Me.OnGAGetInputsOperationCompleted
        End If
        ' The ByVal arrays are still serialized into the request. Their returned replacements
        ' reach the caller only through the Results given to GAGetInputsCompletedEventArgs, never
        ' through these parameters.
        Me.InvokeAsync("GAGetInputs", New Object() {nMaxInputs, bLong, sHashStartAfter, asInputs, asSymbols, asConditions, anInputType, asHash, afRankPPT, anNumRunsPPT, afRankHR, anNumRunsHR, afRankEC, anNumRunsEC}, Me.GAGetInputsOperationCompleted, userState)
    End Sub
    
    Private Sub OnGAGetInputsOperationCompleted(ByVal arg As Object)
        If (Not (Me.GAGetInputsCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Unlike the GASaveInputStatsEx handler, this one passes invokeArgs.Results on. The
            ' whole reply, with the Integer in slot 0 and the eleven arrays after it, reaches the
            ' event argument object.
            RaiseEvent GAGetInputsCompleted(Me, New GAGetInputsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/GAGetInputsEx", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function GAGetInputsEx(ByVal nTableID As Integer, ByVal nMaxInputs As Integer, ByVal bLong As Boolean, ByVal sHashStartAfter As String, ByRef asInputs() As String, ByRef asSymbols() As String, ByRef asConditions() As String, ByRef anInputType() As Integer, ByRef asHash() As String, ByRef afRankPPT() As Single, ByRef anNumRunsPPT() As Integer, ByRef afRankHR() As Single, ByRef anNumRunsHR() As Integer, ByRef afRankEC() As Single, ByRef anNumRunsEC() As Integer) As Integer
        ' Same exchange as GAGetInputs with nTableID put first, so the request array grows from
        ' fourteen to fifteen elements. The reply layout does not shift, because nTableID is an
        ' input only: results(1) is still asInputs and results(11) is still anNumRunsEC.
        Dim results() As Object = Me.Invoke("GAGetInputsEx", New Object() {nTableID, nMaxInputs, bLong, sHashStartAfter, asInputs, asSymbols, asConditions, anInputType, asHash, afRankPPT, anNumRunsPPT, afRankHR, anNumRunsHR, afRankEC, anNumRunsEC})
        asInputs = CType(results(1),String())
        asSymbols = CType(results(2),String())
        asConditions = CType(results(3),String())
        anInputType = CType(results(4),Integer())
        asHash = CType(results(5),String())
        afRankPPT = CType(results(6),Single())
        anNumRunsPPT = CType(results(7),Integer())
        afRankHR = CType(results(8),Single())
        anNumRunsHR = CType(results(9),Integer())
        afRankEC = CType(results(10),Single())
        anNumRunsEC = CType(results(11),Integer())
        ' Slot 0 again holds the Integer returned by the service.
        Return CType(results(0),Integer)
    End Function
    
    '''<remarks/>
    Public Function BeginGAGetInputsEx(ByVal nTableID As Integer, ByVal nMaxInputs As Integer, ByVal bLong As Boolean, ByVal sHashStartAfter As String, ByVal asInputs() As String, ByVal asSymbols() As String, ByVal asConditions() As String, ByVal anInputType() As Integer, ByVal asHash() As String, ByVal afRankPPT() As Single, ByVal anNumRunsPPT() As Integer, ByVal afRankHR() As Single, ByVal anNumRunsHR() As Integer, ByVal afRankEC() As Single, ByVal anNumRunsEC() As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' nTableID must lead the array here as well, or every later argument would bind to the
        ' wrong remote parameter.
        Return Me.BeginInvoke("GAGetInputsEx", New Object() {nTableID, nMaxInputs, bLong, sHashStartAfter, asInputs, asSymbols, asConditions, anInputType, asHash, afRankPPT, anNumRunsPPT, afRankHR, anNumRunsHR, afRankEC, anNumRunsEC}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndGAGetInputsEx(ByVal asyncResult As System.IAsyncResult, ByRef asInputs() As String, ByRef asSymbols() As String, ByRef asConditions() As String, ByRef anInputType() As Integer, ByRef asHash() As String, ByRef afRankPPT() As Single, ByRef anNumRunsPPT() As Integer, ByRef afRankHR() As Single, ByRef anNumRunsHR() As Integer, ByRef afRankEC() As Single, ByRef anNumRunsEC() As Integer) As Integer
        ' Must receive the IAsyncResult from BeginGAGetInputsEx. Passing one from a different
        ' Begin call would decode a reply whose slots need not match this layout.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        asInputs = CType(results(1),String())
        asSymbols = CType(results(2),String())
        asConditions = CType(results(3),String())
        anInputType = CType(results(4),Integer())
        asHash = CType(results(5),String())
        afRankPPT = CType(results(6),Single())
        anNumRunsPPT = CType(results(7),Integer())
        afRankHR = CType(results(8),Single())
        anNumRunsHR = CType(results(9),Integer())
        afRankEC = CType(results(10),Single())
        anNumRunsEC = CType(results(11),Integer())
        Return CType(results(0),Integer)
    End Function
    
    '''<remarks/>
    Public Overloads Sub GAGetInputsExAsync(ByVal nTableID As Integer, ByVal nMaxInputs As Integer, ByVal bLong As Boolean, ByVal sHashStartAfter As String, ByVal asInputs() As String, ByVal asSymbols() As String, ByVal asConditions() As String, ByVal anInputType() As Integer, ByVal asHash() As String, ByVal afRankPPT() As Single, ByVal anNumRunsPPT() As Integer, ByVal afRankHR() As Single, ByVal anNumRunsHR() As Integer, ByVal afRankEC() As Single, ByVal anNumRunsEC() As Integer)
        ' Delegates with a Nothing userState, which is what the Completed event will report back.
        Me.GAGetInputsExAsync(nTableID, nMaxInputs, bLong, sHashStartAfter, asInputs, asSymbols, asConditions, anInputType, asHash, afRankPPT, anNumRunsPPT, afRankHR, anNumRunsHR, afRankEC, anNumRunsEC, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub GAGetInputsExAsync(ByVal nTableID As Integer, ByVal nMaxInputs As Integer, ByVal bLong As Boolean, ByVal sHashStartAfter As String, ByVal asInputs() As String, ByVal asSymbols() As String, ByVal asConditions() As String, ByVal anInputType() As Integer, ByVal asHash() As String, ByVal afRankPPT() As Single, ByVal anNumRunsPPT() As Integer, ByVal afRankHR() As Single, ByVal anNumRunsHR() As Integer, ByVal afRankEC() As Single, ByVal anNumRunsEC() As Integer, ByVal userState As Object)
        ' Built lazily on first use and reused by every later GAGetInputsExAsync call.
        If (Me.GAGetInputsExOperationCompleted Is Nothing) Then
            Me.GAGetInputsExOperationCompleted = AddressOf Me.OnGAGetInputsExOperationCompleted
        End If
        ' Completion arrives through OnGAGetInputsExOperationCompleted, and the returned arrays
        ' reach the caller only through the event arguments.
        Me.InvokeAsync("GAGetInputsEx", New Object() {nTableID, nMaxInputs, bLong, sHashStartAfter, asInputs, asSymbols, asConditions, anInputType, asHash, afRankPPT, anNumRunsPPT, afRankHR, anNumRunsHR, afRankEC, anNumRunsEC}, Me.GAGetInputsExOperationCompleted, userState)
    End Sub
    
    Private Sub OnGAGetInputsExOperationCompleted(ByVal arg As Object)
        If (Not (Me.GAGetInputsExCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Forwards the full reply array, with slots laid out as in GAGetInputsEx, together
            ' with the error, cancellation flag and userState.
            RaiseEvent GAGetInputsExCompleted(Me, New GAGetInputsExCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/CreateNewCustomerRecord", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function CreateNewCustomerRecord(ByVal sSiteKey As String, ByVal sProduct As String, ByVal sUserId As String, ByVal sEmail As String) As Integer
        ' Four string inputs and no ByRef values, so the reply array has a single slot holding the
        ' Integer the service returns.
        Dim results() As Object = Me.Invoke("CreateNewCustomerRecord", New Object() {sSiteKey, sProduct, sUserId, sEmail})
        Return CType(results(0),Integer)
    End Function
    
    '''<remarks/>
    Public Function BeginCreateNewCustomerRecord(ByVal sSiteKey As String, ByVal sProduct As String, ByVal sUserId As String, ByVal sEmail As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Request order sSiteKey, sProduct, sUserId, sEmail must match the remote signature, since
        ' the array is positional.
        Return Me.BeginInvoke("CreateNewCustomerRecord", New Object() {sSiteKey, sProduct, sUserId, sEmail}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndCreateNewCustomerRecord(ByVal asyncResult As System.IAsyncResult) As Integer
        ' EndInvoke blocks until the reply arrives and rethrows any fault. Slot 0 is the only
        ' value to read.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),Integer)
    End Function
    
    '''<remarks/>
    Public Overloads Sub CreateNewCustomerRecordAsync(ByVal sSiteKey As String, ByVal sProduct As String, ByVal sUserId As String, ByVal sEmail As String)
        ' A Nothing userState is reported back unchanged as UserState in the Completed event.
        Me.CreateNewCustomerRecordAsync(sSiteKey, sProduct, sUserId, sEmail, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub CreateNewCustomerRecordAsync(ByVal sSiteKey As String, ByVal sProduct As String, ByVal sUserId As String, ByVal sEmail As String, ByVal userState As Object)
        ' The callback delegate is created on the first event-based call and shared by all later
        ' ones.
        If (Me.CreateNewCustomerRecordOperationCompleted Is Nothing) Then
            Me.CreateNewCustomerRecordOperationCompleted = AddressOf Me.OnCreateNewCustomerRecordOperationCompleted
        End If
        ' userState comes back with the result. Cancelled is set only when the call is cancelled
        ' through the base class's CancelAsync using this same userState.
        Me.InvokeAsync("CreateNewCustomerRecord", New Object() {sSiteKey, sProduct, sUserId, sEmail}, Me.CreateNewCustomerRecordOperationCompleted, userState)
    End Sub
    
    Private Sub OnCreateNewCustomerRecordOperationCompleted(ByVal arg As Object)
        If (Not (Me.CreateNewCustomerRecordCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Passes the one-slot reply on to CreateNewCustomerRecordCompletedEventArgs along with
            ' the error, cancellation flag and state.
            RaiseEvent CreateNewCustomerRecordCompleted(Me, New CreateNewCustomerRecordCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/GetProductVersion", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function GetProductVersion(ByVal sSiteKey As String, ByVal nCustNum As Integer, ByVal sProduct As String, ByVal sReleaseType As String, ByRef sBuildNumber As String, ByRef bSkipUpdateForNow As Boolean, ByRef bAutomaticUpdates As Boolean) As String
        ' The three ByRef scalars are sent with their current values and read back from slots 1 to
        ' 3, after the String result in slot 0. For a reply of {v, b, True, False}, the call
        ' returns v, sets sBuildNumber to b, bSkipUpdateForNow to True and bAutomaticUpdates to
        ' False.
        Dim results() As Object = Me.Invoke("GetProductVersion", New Object() {sSiteKey, nCustNum, sProduct, sReleaseType, sBuildNumber, bSkipUpdateForNow, bAutomaticUpdates})
        sBuildNumber = CType(results(1),String)
        ' Each Boolean is converted from the boxed reply value, overwriting whatever the caller
        ' passed in.
        bSkipUpdateForNow = CType(results(2),Boolean)
        bAutomaticUpdates = CType(results(3),Boolean)
        Return CType(results(0),String)
    End Function
    
    '''<remarks/>
    Public Function BeginGetProductVersion(ByVal sSiteKey As String, ByVal nCustNum As Integer, ByVal sProduct As String, ByVal sReleaseType As String, ByVal sBuildNumber As String, ByVal bSkipUpdateForNow As Boolean, ByVal bAutomaticUpdates As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' The current values of the three output scalars are serialized into the request, but
        ' their new values can only be read through EndGetProductVersion.
        Return Me.BeginInvoke("GetProductVersion", New Object() {sSiteKey, nCustNum, sProduct, sReleaseType, sBuildNumber, bSkipUpdateForNow, bAutomaticUpdates}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndGetProductVersion(ByVal asyncResult As System.IAsyncResult, ByRef sBuildNumber As String, ByRef bSkipUpdateForNow As Boolean, ByRef bAutomaticUpdates As Boolean) As String
        ' Same slot mapping as GetProductVersion. EndInvoke must receive the result from
        ' BeginGetProductVersion, and it rethrows any fault before any ByRef argument is assigned.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        sBuildNumber = CType(results(1),String)
        bSkipUpdateForNow = CType(results(2),Boolean)
        bAutomaticUpdates = CType(results(3),Boolean)
        Return CType(results(0),String)
    End Function
    
    '''<remarks/>
    Public Overloads Sub GetProductVersionAsync(ByVal sSiteKey As String, ByVal nCustNum As Integer, ByVal sProduct As String, ByVal sReleaseType As String, ByVal sBuildNumber As String, ByVal bSkipUpdateForNow As Boolean, ByVal bAutomaticUpdates As Boolean)
        ' Forwards with a Nothing userState.
        Me.GetProductVersionAsync(sSiteKey, nCustNum, sProduct, sReleaseType, sBuildNumber, bSkipUpdateForNow, bAutomaticUpdates, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub GetProductVersionAsync(ByVal sSiteKey As String, ByVal nCustNum As Integer, ByVal sProduct As String, ByVal sReleaseType As String, ByVal sBuildNumber As String, ByVal bSkipUpdateForNow As Boolean, ByVal bAutomaticUpdates As Boolean, ByVal userState As Object)
        ' Lazily creates the shared completion delegate, as the other Async forms do.
        If (Me.GetProductVersionOperationCompleted Is Nothing) Then
            Me.GetProductVersionOperationCompleted = AddressOf Me.OnGetProductVersionOperationCompleted
        End If
        ' Outputs from this call come back only inside GetProductVersionCompletedEventArgs. The
        ' scalar parameters here are input copies.
        Me.InvokeAsync("GetProductVersion", New Object() {sSiteKey, nCustNum, sProduct, sReleaseType, sBuildNumber, bSkipUpdateForNow, bAutomaticUpdates}, Me.GetProductVersionOperationCompleted, userState)
    End Sub
    
    Private Sub OnGetProductVersionOperationCompleted(ByVal arg As Object)
        If (Not (Me.GetProductVersionCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Hands the four-slot reply (String result plus three outputs) to the event argument
            ' object.
            RaiseEvent GetProductVersionCompleted(Me, New GetProductVersionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/GetAppSetting", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function GetAppSetting(ByVal sSiteKey As String, ByVal nCustNum As Integer, ByVal sApplication As String, ByVal sSection As String, ByVal sItem As String, ByVal sDefault As String) As String
        ' sDefault is sent to the service like any other input. This code does no local fallback,
        ' so the returned String is whatever the reply holds in slot 0.
        Dim results() As Object = Me.Invoke("GetAppSetting", New Object() {sSiteKey, nCustNum, sApplication, sSection, sItem, sDefault})
        Return CType(results(0),String)
    End Function
    
    '''<remarks/>
    Public Function BeginGetAppSetting(ByVal sSiteKey As String, ByVal nCustNum As Integer, ByVal sApplication As String, ByVal sSection As String, ByVal sItem As String, ByVal sDefault As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Arguments must keep the remote order, because binding is by position.
        Return Me.BeginInvoke("GetAppSetting", New Object() {sSiteKey, nCustNum, sApplication, sSection, sItem, sDefault}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndGetAppSetting(ByVal asyncResult As System.IAsyncResult) As String
        ' Rethrows any fault from the call begun by BeginGetAppSetting, then returns slot 0.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),String)
    End Function
    
    '''<remarks/>
    Public Overloads Sub GetAppSettingAsync(ByVal sSiteKey As String, ByVal nCustNum As Integer, ByVal sApplication As String, ByVal sSection As String, ByVal sItem As String, ByVal sDefault As String)
        ' Forwards with a Nothing userState.
        Me.GetAppSettingAsync(sSiteKey, nCustNum, sApplication, sSection, sItem, sDefault, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub GetAppSettingAsync(ByVal sSiteKey As String, ByVal nCustNum As Integer, ByVal sApplication As String, ByVal sSection As String, ByVal sItem As String, ByVal sDefault As String, ByVal userState As Object)
        ' The callback is created once and reused by every GetAppSettingAsync call.
        If (Me.GetAppSettingOperationCompleted Is Nothing) Then
            Me.GetAppSettingOperationCompleted = AddressOf Me.OnGetAppSettingOperationCompleted
        End If
        ' The reply, or its fault, is delivered later to OnGetAppSettingOperationCompleted.
        Me.InvokeAsync("GetAppSetting", New Object() {sSiteKey, nCustNum, sApplication, sSection, sItem, sDefault}, Me.GetAppSettingOperationCompleted, userState)
    End Sub
    
    Private Sub OnGetAppSettingOperationCompleted(ByVal arg As Object)
        If (Not (Me.GetAppSettingCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Wraps the one-slot reply for subscribers of GetAppSettingCompleted.
            RaiseEvent GetAppSettingCompleted(Me, New GetAppSettingCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/GetNorverixStrategyVersions", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function GetNorverixStrategyVersions(ByVal sSiteKey As String, ByVal nCustNum As Integer, ByVal nClientVersion As Integer, ByRef asVersions() As String, ByRef adVersionsDate() As Date, ByRef abVersionsOverwrite() As Boolean) As Integer
        ' The Integer result sits in slot 0, with the String, Date and Boolean arrays in slots 1
        ' to 3. Each array is replaced separately and no length check is made, so code that reads
        ' them by a shared index must compare their lengths itself.
        Dim results() As Object = Me.Invoke("GetNorverixStrategyVersions", New Object() {sSiteKey, nCustNum, nClientVersion, asVersions, adVersionsDate, abVersionsOverwrite})
        asVersions = CType(results(1),String())
        adVersionsDate = CType(results(2),Date())
        abVersionsOverwrite = CType(results(3),Boolean())
        Return CType(results(0),Integer)
    End Function
    
    '''<remarks/>
    Public Function BeginGetNorverixStrategyVersions(ByVal sSiteKey As String, ByVal nCustNum As Integer, ByVal nClientVersion As Integer, ByVal asVersions() As String, ByVal adVersionsDate() As Date, ByVal abVersionsOverwrite() As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Sends the three arrays as inputs. Their replacements must be collected through
        ' EndGetNorverixStrategyVersions with the returned IAsyncResult.
        Return Me.BeginInvoke("GetNorverixStrategyVersions", New Object() {sSiteKey, nCustNum, nClientVersion, asVersions, adVersionsDate, abVersionsOverwrite}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndGetNorverixStrategyVersions(ByVal asyncResult As System.IAsyncResult, ByRef asVersions() As String, ByRef adVersionsDate() As Date, ByRef abVersionsOverwrite() As Boolean) As Integer
        ' Slots are read exactly as in GetNorverixStrategyVersions: the count at 0, then names,
        ' dates and flags.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        asVersions = CType(results(1),String())
        adVersionsDate = CType(results(2),Date())
        abVersionsOverwrite = CType(results(3),Boolean())
        Return CType(results(0),Integer)
    End Function
    
    '''<remarks/>
    Public Overloads Sub GetNorverixStrategyVersionsAsync(ByVal sSiteKey As String, ByVal nCustNum As Integer, ByVal nClientVersion As Integer, ByVal asVersions() As String, ByVal adVersionsDate() As Date, ByVal abVersionsOverwrite() As Boolean)
        ' Forwards with a Nothing userState.
        Me.GetNorverixStrategyVersionsAsync(sSiteKey, nCustNum, nClientVersion, asVersions, adVersionsDate, abVersionsOverwrite, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub GetNorverixStrategyVersionsAsync(ByVal sSiteKey As String, ByVal nCustNum As Integer, ByVal nClientVersion As Integer, ByVal asVersions() As String, ByVal adVersionsDate() As Date, ByVal abVersionsOverwrite() As Boolean, ByVal userState As Object)
        ' One-time creation of the shared completion delegate.
        If (Me.GetNorverixStrategyVersionsOperationCompleted Is Nothing) Then
            Me.GetNorverixStrategyVersionsOperationCompleted = AddressOf Me.OnGetNorverixStrategyVersionsOperationCompleted
        End If
        ' Completion runs through OnGetNorverixStrategyVersionsOperationCompleted, and the ByVal
        ' arrays here are never updated.
        Me.InvokeAsync("GetNorverixStrategyVersions", New Object() {sSiteKey, nCustNum, nClientVersion, asVersions, adVersionsDate, abVersionsOverwrite}, Me.GetNorverixStrategyVersionsOperationCompleted, userState)
    End Sub
    
    Private Sub OnGetNorverixStrategyVersionsOperationCompleted(ByVal arg As Object)
        If (Not (Me.GetNorverixStrategyVersionsCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Passes the four-slot reply on so the event arguments can expose the count and the
            ' three arrays.
            RaiseEvent GetNorverixStrategyVersionsCompleted(Me, New GetNorverixStrategyVersionsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/LogStartApp", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function LogStartApp(ByVal sSiteKey As String, ByVal nCustNum As Integer, ByVal sProduct As String, ByVal sProductVersion As String, ByVal sClient As String) As String
        ' Five inputs and no ByRef values; the reply's single slot holds the String result.
        Dim results() As Object = Me.Invoke("LogStartApp", New Object() {sSiteKey, nCustNum, sProduct, sProductVersion, sClient})
        Return CType(results(0),String)
    End Function
    
    '''<remarks/>
    Public Function BeginLogStartApp(ByVal sSiteKey As String, ByVal nCustNum As Integer, ByVal sProduct As String, ByVal sProductVersion As String, ByVal sClient As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' The call completes asynchronously. Its String result is read through EndLogStartApp.
        Return Me.BeginInvoke("LogStartApp", New Object() {sSiteKey, nCustNum, sProduct, sProductVersion, sClient}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndLogStartApp(ByVal asyncResult As System.IAsyncResult) As String
        ' Blocks on the IAsyncResult from BeginLogStartApp, rethrows any fault, then returns slot
        ' 0.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),String)
    End Function
    
    '''<remarks/>
    Public Overloads Sub LogStartAppAsync(ByVal sSiteKey As String, ByVal nCustNum As Integer, ByVal sProduct As String, ByVal sProductVersion As String, ByVal sClient As String)
        ' Forwards with a Nothing userState.
        Me.LogStartAppAsync(sSiteKey, nCustNum, sProduct, sProductVersion, sClient, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub LogStartAppAsync(ByVal sSiteKey As String, ByVal nCustNum As Integer, ByVal sProduct As String, ByVal sProductVersion As String, ByVal sClient As String, ByVal userState As Object)
        ' The callback is created once and shared by later LogStartAppAsync calls.
        If (Me.LogStartAppOperationCompleted Is Nothing) Then
            Me.LogStartAppOperationCompleted = AddressOf Me.OnLogStartAppOperationCompleted
        End If
        ' The String result reaches the caller only through LogStartAppCompletedEventArgs.
        Me.InvokeAsync("LogStartApp", New Object() {sSiteKey, nCustNum, sProduct, sProductVersion, sClient}, Me.LogStartAppOperationCompleted, userState)
    End Sub
    
    Private Sub OnLogStartAppOperationCompleted(ByVal arg As Object)
        If (Not (Me.LogStartAppCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Wraps the reply so subscribers can read the String result together with the error
            ' and state.
            RaiseEvent LogStartAppCompleted(Me, New LogStartAppCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/LogStopApp", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Sub LogStopApp(ByVal sSiteKey As String, ByVal sSessionId As String)
        ' A Sub operation. Invoke still waits for the reply and throws on a fault, but the
        ' returned array is discarded because there is no return value or ByRef parameter.
        Me.Invoke("LogStopApp", New Object() {sSiteKey, sSessionId})
    End Sub
    
    '''<remarks/>
    Public Function BeginLogStopApp(ByVal sSiteKey As String, ByVal sSessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Starts the call without blocking. Only EndLogStopApp reveals whether it failed.
        Return Me.BeginInvoke("LogStopApp", New Object() {sSiteKey, sSessionId}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Sub EndLogStopApp(ByVal asyncResult As System.IAsyncResult)
        ' EndInvoke is still needed to finish the call begun by BeginLogStopApp and to rethrow any
        ' fault, even though there is no value to read.
        Me.EndInvoke(asyncResult)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub LogStopAppAsync(ByVal sSiteKey As String, ByVal sSessionId As String)
        ' Forwards with a Nothing userState.
        Me.LogStopAppAsync(sSiteKey, sSessionId, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub LogStopAppAsync(ByVal sSiteKey As String, ByVal sSessionId As String, ByVal userState As Object)
        ' Lazily assigns the completion delegate so that every LogStopAppAsync call reuses it.
        If (Me.LogStopAppOperationCompleted Is Nothing) Then
            Me.LogStopAppOperationCompleted = AddressOf Me.OnLogStopAppOperationCompleted
        End If
        ' Only two string inputs are sent, and completion is routed through
        ' OnLogStopAppOperationCompleted.
        Me.InvokeAsync("LogStopApp", New Object() {sSiteKey, sSessionId}, Me.LogStopAppOperationCompleted, userState)
    End Sub
    
End Class
