' Wraps SOAP calls to a remote web service as methods on a client proxy that inherits
' SoapHttpClientProtocol, so callers work with typed arguments and results instead of SOAP
' messages. Each remote operation is reachable in up to three ways: a blocking call through
' Invoke, a Begin/End pair built on BeginInvoke and EndInvoke, and an event-based XxxAsync call
' whose completion is routed through a private OnXxxOperationCompleted handler into a public
' XxxCompleted event. Every form packs its arguments into an object array whose order must match
' the method's parameter list, and unpacks the reply from an object array where index 0 holds the
' return value and later indexes hold ByRef outputs. The async forms share one lazily created
' callback delegate per operation, stored in an instance field and reused by later calls.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System

Imports VeltaDor.OptionUtility

Partial Public Class GaltaTo
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

    ''' <summary>
    ''' Completion handler for the error-logging operation; that operation returns no data, so only
    ''' the error, cancellation flag and caller's user state are forwarded, in a plain
    ''' AsyncCompletedEventArgs.
    ''' </summary>
    Private Sub OnLogAutoTradeErrorOperationCompleted(ByVal arg As Object)
        ' LogAutoTradeErrorCompletedEvent is the backing delegate field Visual Basic generates for
        ' the event; Not binds looser than Is, so this reads as "a handler is attached", and
        ' nothing is raised when nobody subscribed.
        If (Not (Me.LogAutoTradeErrorCompletedEvent) Is Nothing) Then
            ' The framework always passes an InvokeCompletedEventArgs to the callback registered
            ' with InvokeAsync, so this cast matches what InvokeAsync delivers.
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent LogAutoTradeErrorCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub

    ''' <summary>
    ''' The SoapDocumentMethod attribute fixes the SOAPAction and the request and response
    ''' namespaces; Literal use with Wrapped style makes the body one element named after the
    ''' operation, with one child per parameter.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/DowJonesAgreement" & _
        "Signed", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
    Public Function DowJonesAgreementSigned(ByVal nCustNum As Integer, ByVal sDalrizaId As String, ByVal bRT As Boolean, ByRef dCutoffDate As Date) As Boolean
        ' The string passed to Invoke must match this method's own name, because Invoke looks up
        ' the attribute and parameter metadata on the proxy method of that name; renaming one
        ' without the other breaks the call. A SOAP fault or transport failure surfaces here as an
        ' exception.
        Dim results() As Object = Me.Invoke("DowJonesAgreementSigned", New Object() {nCustNum, sDalrizaId, bRT, dCutoffDate})
        ' dCutoffDate is ByRef, so its incoming value is sent in the request and the server's
        ' value comes back at index 1, after the Boolean return at index 0; the caller's variable
        ' is overwritten with it.
        dCutoffDate = CType(results(1), Date)
        Return CType(results(0), Boolean)
    End Function

    ''' <summary>
    ''' Starts the same request without blocking; the cutoff date is only sent here, and its
    ''' returned value is read back in the matching End call.
    ''' </summary>
    Public Function BeginDowJonesAgreementSigned(ByVal nCustNum As Integer, ByVal sDalrizaId As String, ByVal bRT As Boolean, ByVal dCutoffDate As Date, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("DowJonesAgreementSigned", New Object() {nCustNum, sDalrizaId, bRT, dCutoffDate}, callback, asyncState)
    End Function

    ''' <summary>
    ''' EndInvoke waits for the call started by the Begin method if it has not yet finished and
    ''' rethrows any failure, then the reply is unpacked with the same index layout as the blocking
    ''' call.
    ''' </summary>
    Public Function EndDowJonesAgreementSigned(ByVal asyncResult As System.IAsyncResult, ByRef dCutoffDate As Date) As Boolean
        Dim results() As Object = Me.EndInvoke(asyncResult)
        dCutoffDate = CType(results(1), Date)
        Return CType(results(0), Boolean)
    End Function

    ''' <summary>
    ''' Convenience overload that forwards with Nothing as the user state, so completion handlers
    ''' cannot tell several such calls apart.
    ''' </summary>
    Public Overloads Sub DowJonesAgreementSignedAsync(ByVal nCustNum As Integer, ByVal sDalrizaId As String, ByVal bRT As Boolean, ByVal dCutoffDate As Date)
        Me.DowJonesAgreementSignedAsync(nCustNum, sDalrizaId, bRT, dCutoffDate, Nothing)
    End Sub

    ''' <summary>
    ''' Event-based form: the returned cutoff date and Boolean are not written back to any argument
    ''' but reach the caller through the DowJonesAgreementSignedCompleted event's arguments.
    ''' </summary>
    Public Overloads Sub DowJonesAgreementSignedAsync(ByVal nCustNum As Integer, ByVal sDalrizaId As String, ByVal bRT As Boolean, ByVal dCutoffDate As Date, ByVal userState As Object)
        ' The callback delegate is created once, on the first async call, and kept in a field;
        ' later calls reuse it rather than building a new delegate.
        If (Me.DowJonesAgreementSignedOperationCompleted Is Nothing) Then
            Me.DowJonesAgreementSignedOperationCompleted = AddressOf Me.OnDowJonesAgreementSignedOperationCompleted
        End If
        ' InvokeAsync returns at once and later runs the stored callback with the results; a
        ' non-Nothing userState must differ from the state of any call still pending, because it
        ' is what identifies that call.
        Me.InvokeAsync("DowJonesAgreementSigned", New Object() {nCustNum, sDalrizaId, bRT, dCutoffDate}, Me.DowJonesAgreementSignedOperationCompleted, userState)
    End Sub

    ''' <summary>
    ''' Turns the raw completion data into the typed event arguments for this operation, passing the
    ''' whole Results array so both the Boolean and the cutoff date stay available to the handler.
    ''' </summary>
    Private Sub OnDowJonesAgreementSignedOperationCompleted(ByVal arg As Object)
        If (Not (Me.DowJonesAgreementSignedCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent DowJonesAgreementSignedCompleted(Me, New DowJonesAgreementSignedCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub

    ''' <summary>
    ''' Symbol-list operation: three ByRef parameters carry the server's update time, the symbol
    ''' array and its count back to the caller alongside the Boolean result.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/GetDowJonesSymbols", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
    Public Function GetDowJonesSymbols(ByVal nCustNum As Integer, ByVal dLastClientUpdated As Date, ByRef dLastServerUpdated As Date, ByRef asSymnbols() As String, ByRef nNumSymbols As Integer) As Boolean
        ' The client's update time, the current server time, array and count are all sent, since
        ' ByRef parameters travel in both directions; the array may be Nothing on the way in.
        Dim results() As Object = Me.Invoke("GetDowJonesSymbols", New Object() {nCustNum, dLastClientUpdated, dLastServerUpdated, asSymnbols, nNumSymbols})
        ' Reply layout: index 0 is the Boolean, 1 the server update time, 2 the string array and 3
        ' the count, matching the order of the ByRef parameters. A reply shaped {True, t,
        ' {"A","B"}, 2} sets the date to t, the array to two entries and the count to 2.
        dLastServerUpdated = CType(results(1), Date)
        asSymnbols = CType(results(2), String())
        nNumSymbols = CType(results(3), Integer)
        Return CType(results(0), Boolean)
    End Function

    ''' <summary>
    ''' Begin form takes every value ByVal because outputs can only be collected once the call ends;
    ''' the same five values are sent as in the blocking call.
    ''' </summary>
    Public Function BeginGetDowJonesSymbols(ByVal nCustNum As Integer, ByVal dLastClientUpdated As Date, ByVal dLastServerUpdated As Date, ByVal asSymnbols() As String, ByVal nNumSymbols As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("GetDowJonesSymbols", New Object() {nCustNum, dLastClientUpdated, dLastServerUpdated, asSymnbols, nNumSymbols}, callback, asyncState)
    End Function

    ''' <summary>
    ''' Reads the three outputs back into the caller's variables in index order 1, 2, 3 and returns
    ''' index 0; any failure of the call is thrown here rather than from the Begin method.
    ''' </summary>
    Public Function EndGetDowJonesSymbols(ByVal asyncResult As System.IAsyncResult, ByRef dLastServerUpdated As Date, ByRef asSymnbols() As String, ByRef nNumSymbols As Integer) As Boolean
        Dim results() As Object = Me.EndInvoke(asyncResult)
        dLastServerUpdated = CType(results(1), Date)
        asSymnbols = CType(results(2), String())
        nNumSymbols = CType(results(3), Integer)
        Return CType(results(0), Boolean)
    End Function

    ''' <summary>
    ''' Forwards with Nothing as the user state.
    ''' </summary>
    Public Overloads Sub GetDowJonesSymbolsAsync(ByVal nCustNum As Integer, ByVal dLastClientUpdated As Date, ByVal dLastServerUpdated As Date, ByVal asSymnbols() As String, ByVal nNumSymbols As Integer)
        Me.GetDowJonesSymbolsAsync(nCustNum, dLastClientUpdated, dLastServerUpdated, asSymnbols, nNumSymbols, Nothing)
    End Sub

    ''' <summary>
    ''' Results of this event-based call arrive only through the GetDowJonesSymbolsCompleted event;
    ''' the array and count passed here are sent but not updated.
    ''' </summary>
    Public Overloads Sub GetDowJonesSymbolsAsync(ByVal nCustNum As Integer, ByVal dLastClientUpdated As Date, ByVal dLastServerUpdated As Date, ByVal asSymnbols() As String, ByVal nNumSymbols As Integer, ByVal userState As Object)
        ' Builds the completion delegate on first use only and stores it for every later call of
        ' this operation.
        If (Me.GetDowJonesSymbolsOperationCompleted Is Nothing) Then
            Me.GetDowJonesSymbolsOperationCompleted = AddressOf Me.OnGetDowJonesSymbolsOperationCompleted
        End If
        ' Argument order in the array must stay identical to the blocking and Begin forms, since
        ' each element is serialized to the parameter in the same position.
        Me.InvokeAsync("GetDowJonesSymbols", New Object() {nCustNum, dLastClientUpdated, dLastServerUpdated, asSymnbols, nNumSymbols}, Me.GetDowJonesSymbolsOperationCompleted, userState)
    End Sub

    ''' <summary>
    ''' Wraps the full Results array in the typed event arguments so a handler can reach the return
    ''' value and all three outputs.
    ''' </summary>
    Private Sub OnGetDowJonesSymbolsOperationCompleted(ByVal arg As Object)
        If (Not (Me.GetDowJonesSymbolsCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent GetDowJonesSymbolsCompleted(Me, New GetDowJonesSymbolsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub

    ''' <summary>
    ''' Creates a run record on the server from a profile, strategy, direction, time frame, target,
    ''' constraint thresholds, training window and sizing counts, and returns a single Integer
    ''' identifier.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/GACreateRunID", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
    Public Function GACreateRunID(ByVal nCustNum As Integer, ByVal sProfileName As String, ByVal sStrategy As String, ByVal bLong As Boolean, ByVal sTimeFrame As String, _
            ByVal sTarget As String, ByVal sTargetParam As String, ByVal nConstraint_Hits As Integer, ByVal fConstraint_PPT As Single, ByVal nConstraint_HR As Integer, ByVal dTrainingPeriodStart As Date, ByVal dTrainingPeriodEnd As Date, ByVal nNumSymbols As Integer, ByVal nNumIterations As Integer, ByVal nNumDataSamples As Integer, ByVal nNumRules As Integer) As Integer
        ' Sixteen values are sent in declaration order; the reply holds only the Integer return at
        ' index 0 because none of the parameters are ByRef.
        Dim results() As Object = Me.Invoke("GACreateRunID", New Object() {nCustNum, sProfileName, sStrategy, bLong, sTimeFrame, sTarget, sTargetParam, nConstraint_Hits, fConstraint_PPT, nConstraint_HR, dTrainingPeriodStart, dTrainingPeriodEnd, nNumSymbols, nNumIterations, nNumDataSamples, nNumRules})
        Return CType(results(0), Integer)
    End Function

    ''' <summary>
    ''' Non-blocking start of the same request; the identifier is obtained from the End method,
    ''' where any failure is also raised.
    ''' </summary>
    Public Function BeginGACreateRunID(ByVal nCustNum As Integer, ByVal sProfileName As String, ByVal sStrategy As String, ByVal bLong As Boolean, ByVal sTimeFrame As String, ByVal sTarget As String, ByVal sTargetParam As String, ByVal nConstraint_Hits As Integer, ByVal fConstraint_PPT As Single, ByVal nConstraint_HR As Integer, ByVal dTrainingPeriodStart As Date, ByVal dTrainingPeriodEnd As Date, ByVal nNumSymbols As Integer, ByVal nNumIterations As Integer, ByVal nNumDataSamples As Integer, ByVal nNumRules As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("GACreateRunID", New Object() {nCustNum, sProfileName, sStrategy, bLong, sTimeFrame, sTarget, sTargetParam, nConstraint_Hits, fConstraint_PPT, nConstraint_HR, dTrainingPeriodStart, dTrainingPeriodEnd, nNumSymbols, nNumIterations, nNumDataSamples, nNumRules}, callback, asyncState)
    End Function

    ''' <summary>
    ''' Blocks until the reply arrives if it has not yet, then returns the Integer at index 0.
    ''' </summary>
    Public Function EndGACreateRunID(ByVal asyncResult As System.IAsyncResult) As Integer
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0), Integer)
    End Function

    ''' <summary>
    ''' Forwards all sixteen values with Nothing as the user state.
    ''' </summary>
    Public Overloads Sub GACreateRunIDAsync(ByVal nCustNum As Integer, ByVal sProfileName As String, ByVal sStrategy As String, ByVal bLong As Boolean, ByVal sTimeFrame As String, _
            ByVal sTarget As String, ByVal sTargetParam As String, ByVal nConstraint_Hits As Integer, ByVal fConstraint_PPT As Single, ByVal nConstraint_HR As Integer, ByVal dTrainingPeriodStart As Date, ByVal dTrainingPeriodEnd As Date, ByVal nNumSymbols As Integer, ByVal nNumIterations As Integer, ByVal nNumDataSamples As Integer, ByVal nNumRules As Integer)
        Me.GACreateRunIDAsync(nCustNum, sProfileName, sStrategy, bLong, sTimeFrame, sTarget, sTargetParam, nConstraint_Hits, fConstraint_PPT, nConstraint_HR, dTrainingPeriodStart, dTrainingPeriodEnd, nNumSymbols, nNumIterations, nNumDataSamples, nNumRules, Nothing)
    End Sub

    ''' <summary>
    ''' Event-based form; the new identifier is delivered through the GACreateRunIDCompleted event
    ''' arguments rather than a return value.
    ''' </summary>
    Public Overloads Sub GACreateRunIDAsync(ByVal nCustNum As Integer, ByVal sProfileName As String, ByVal sStrategy As String, ByVal bLong As Boolean, ByVal sTimeFrame As String, _
            ByVal sTarget As String, ByVal sTargetParam As String, ByVal nConstraint_Hits As Integer, ByVal fConstraint_PPT As Single, ByVal nConstraint_HR As Integer, ByVal dTrainingPeriodStart As Date, ByVal dTrainingPeriodEnd As Date, ByVal nNumSymbols As Integer, ByVal nNumIterations As Integer, ByVal nNumDataSamples As Integer, ByVal nNumRules As Integer, ByVal userState As Object)
        ' Lazily creates and caches the callback delegate for this operation.
        If (Me.GACreateRunIDOperationCompleted Is Nothing) Then
            Me.GACreateRunIDOperationCompleted = AddressOf Me.OnGACreateRunIDOperationCompleted
        End If
        ' The array order must match the sixteen parameters exactly; swapping two values of the
        ' same type, such as the two dates, would still compile but send them to the wrong
        ' parameters.
        Me.InvokeAsync("GACreateRunID", New Object() {nCustNum, sProfileName, sStrategy, bLong, sTimeFrame, sTarget, sTargetParam, nConstraint_Hits, fConstraint_PPT, nConstraint_HR, dTrainingPeriodStart, dTrainingPeriodEnd, nNumSymbols, nNumIterations, nNumDataSamples, nNumRules}, Me.GACreateRunIDOperationCompleted, userState)
    End Sub

    ''' <summary>
    ''' Raises the completed event only when a handler is attached, passing the Results array so the
    ''' Integer identifier can be read from it.
    ''' </summary>
    Private Sub OnGACreateRunIDOperationCompleted(ByVal arg As Object)
        If (Not (Me.GACreateRunIDCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent GACreateRunIDCompleted(Me, New GACreateRunIDCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub

    ''' <summary>
    ''' Same request as GACreateRunID with an extra leading nTableID, sent as a separate remote
    ''' operation under its own SOAPAction.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/GACreateRunIDEx", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
    Public Function GACreateRunIDEx(ByVal nTableID As Integer, ByVal nCustNum As Integer, ByVal sProfileName As String, ByVal sStrategy As String, ByVal bLong As Boolean, ByVal sTimeFrame As String, _
            ByVal sTarget As String, ByVal sTargetParam As String, ByVal nConstraint_Hits As Integer, ByVal fConstraint_PPT As Single, ByVal nConstraint_HR As Integer, ByVal dTrainingPeriodStart As Date, ByVal dTrainingPeriodEnd As Date, ByVal nNumSymbols As Integer, ByVal nNumIterations As Integer, ByVal nNumDataSamples As Integer, ByVal nNumRules As Integer) As Integer
        ' nTableID is the first element, ahead of the customer number; the reply again carries
        ' only the Integer identifier at index 0.
        Dim results() As Object = Me.Invoke("GACreateRunIDEx", New Object() {nTableID, nCustNum, sProfileName, sStrategy, bLong, sTimeFrame, sTarget, sTargetParam, nConstraint_Hits, fConstraint_PPT, nConstraint_HR, dTrainingPeriodStart, dTrainingPeriodEnd, nNumSymbols, nNumIterations, nNumDataSamples, nNumRules})
        Return CType(results(0), Integer)
    End Function

    ''' <summary>
    ''' Starts the extended create request without blocking; its result and any error come from
    ''' EndGACreateRunIDEx.
    ''' </summary>
    Public Function BeginGACreateRunIDEx(ByVal nTableID As Integer, ByVal nCustNum As Integer, ByVal sProfileName As String, ByVal sStrategy As String, ByVal bLong As Boolean, ByVal sTimeFrame As String, ByVal sTarget As String, ByVal sTargetParam As String, ByVal nConstraint_Hits As Integer, ByVal fConstraint_PPT As Single, ByVal nConstraint_HR As Integer, ByVal dTrainingPeriodStart As Date, ByVal dTrainingPeriodEnd As Date, ByVal nNumSymbols As Integer, ByVal nNumIterations As Integer, ByVal nNumDataSamples As Integer, ByVal nNumRules As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("GACreateRunIDEx", New Object() {nTableID, nCustNum, sProfileName, sStrategy, bLong, sTimeFrame, sTarget, sTargetParam, nConstraint_Hits, fConstraint_PPT, nConstraint_HR, dTrainingPeriodStart, dTrainingPeriodEnd, nNumSymbols, nNumIterations, nNumDataSamples, nNumRules}, callback, asyncState)
    End Function

    ''' <summary>
    ''' Returns the identifier from index 0 of the finished call's reply.
    ''' </summary>
    Public Function EndGACreateRunIDEx(ByVal asyncResult As System.IAsyncResult) As Integer
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0), Integer)
    End Function

    ''' <summary>
    ''' Forwards the seventeen values with Nothing as the user state.
    ''' </summary>
    Public Overloads Sub GACreateRunIDExAsync(ByVal nTableID As Integer, ByVal nCustNum As Integer, ByVal sProfileName As String, ByVal sStrategy As String, ByVal bLong As Boolean, ByVal sTimeFrame As String, _
            ByVal sTarget As String, ByVal sTargetParam As String, ByVal nConstraint_Hits As Integer, ByVal fConstraint_PPT As Single, ByVal nConstraint_HR As Integer, ByVal dTrainingPeriodStart As Date, ByVal dTrainingPeriodEnd As Date, ByVal nNumSymbols As Integer, ByVal nNumIterations As Integer, ByVal nNumDataSamples As Integer, ByVal nNumRules As Integer)
        Me.GACreateRunIDExAsync(nTableID, nCustNum, sProfileName, sStrategy, bLong, sTimeFrame, sTarget, sTargetParam, nConstraint_Hits, fConstraint_PPT, nConstraint_HR, dTrainingPeriodStart, dTrainingPeriodEnd, nNumSymbols, nNumIterations, nNumDataSamples, nNumRules, Nothing)
    End Sub

    ''' <summary>
    ''' Event-based form of the extended create; the identifier arrives in GACreateRunIDExCompleted.
    ''' </summary>
    Public Overloads Sub GACreateRunIDExAsync(ByVal nTableID As Integer, ByVal nCustNum As Integer, ByVal sProfileName As String, ByVal sStrategy As String, ByVal bLong As Boolean, ByVal sTimeFrame As String, _
            ByVal sTarget As String, ByVal sTargetParam As String, ByVal nConstraint_Hits As Integer, ByVal fConstraint_PPT As Single, ByVal nConstraint_HR As Integer, ByVal dTrainingPeriodStart As Date, ByVal dTrainingPeriodEnd As Date, ByVal nNumSymbols As Integer, ByVal nNumIterations As Integer, ByVal nNumDataSamples As Integer, ByVal nNumRules As Integer, ByVal userState As Object)
        ' Delegate is built on the first async call of this operation and reused afterwards.
        If (Me.GACreateRunIDExOperationCompleted Is Nothing) Then
            Me.GACreateRunIDExOperationCompleted = AddressOf Me.OnGACreateRunIDExOperationCompleted
        End If
        ' Argument order must mirror the seventeen-parameter signature, with the table identifier
        ' first.
        Me.InvokeAsync("GACreateRunIDEx", New Object() {nTableID, nCustNum, sProfileName, sStrategy, bLong, sTimeFrame, sTarget, sTargetParam, nConstraint_Hits, fConstraint_PPT, nConstraint_HR, dTrainingPeriodStart, dTrainingPeriodEnd, nNumSymbols, nNumIterations, nNumDataSamples, nNumRules}, Me.GACreateRunIDExOperationCompleted, userState)
    End Sub

    ''' <summary>
    ''' Passes the Results array through so handlers can read the returned identifier.
    ''' </summary>
    Private Sub OnGACreateRunIDExOperationCompleted(ByVal arg As Object)
        If (Not (Me.GACreateRunIDExCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent GACreateRunIDExCompleted(Me, New GACreateRunIDExCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub

    ''' <summary>
    ''' Operation with no return value: it sends a run identifier and customer number and expects an
    ''' empty reply.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/GADeleteInputStats", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
    Public Sub GADeleteInputStats(ByVal nRunID As Integer, ByVal nCustNum As Integer)
        ' The result array from Invoke is discarded because the operation returns nothing;
        ' failures still arrive as exceptions from Invoke.
        Me.Invoke("GADeleteInputStats", New Object() {nRunID, nCustNum})
    End Sub

    ''' <summary>
    ''' Starts the delete request without blocking; completion and errors are observed through
    ''' EndGADeleteInputStats.
    ''' </summary>
    Public Function BeginGADeleteInputStats(ByVal nRunID As Integer, ByVal nCustNum As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("GADeleteInputStats", New Object() {nRunID, nCustNum}, callback, asyncState)
    End Function

    ''' <summary>
    ''' EndInvoke is still required even with no result, since it waits for completion and rethrows
    ''' any failure of the call.
    ''' </summary>
    Public Sub EndGADeleteInputStats(ByVal asyncResult As System.IAsyncResult)
        Me.EndInvoke(asyncResult)
    End Sub

    ''' <summary>
    ''' Forwards with Nothing as the user state.
    ''' </summary>
    Public Overloads Sub GADeleteInputStatsAsync(ByVal nRunID As Integer, ByVal nCustNum As Integer)
        Me.GADeleteInputStatsAsync(nRunID, nCustNum, Nothing)
    End Sub

    ''' <summary>
    ''' Event-based delete; completion is reported through the GADeleteInputStatsCompleted event.
    ''' </summary>
    Public Overloads Sub GADeleteInputStatsAsync(ByVal nRunID As Integer, ByVal nCustNum As Integer, ByVal userState As Object)
        ' Creates the callback delegate once and keeps it for later calls.
        If (Me.GADeleteInputStatsOperationCompleted Is Nothing) Then
            Me.GADeleteInputStatsOperationCompleted = AddressOf Me.OnGADeleteInputStatsOperationCompleted
        End If
        Me.InvokeAsync("GADeleteInputStats", New Object() {nRunID, nCustNum}, Me.GADeleteInputStatsOperationCompleted, userState)
    End Sub

    ''' <summary>
    ''' With no return value to forward, a plain AsyncCompletedEventArgs carries only the error,
    ''' cancellation flag and user state.
    ''' </summary>
    Private Sub OnGADeleteInputStatsOperationCompleted(ByVal arg As Object)
        If (Not (Me.GADeleteInputStatsCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent GADeleteInputStatsCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub

    ''' <summary>
    ''' Table-qualified variant of the delete, with nTableID sent before the run identifier and
    ''' customer number.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/GADeleteInputStatsEx", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
    Public Sub GADeleteInputStatsEx(ByVal nTableID As Integer, ByVal nRunID As Integer, ByVal nCustNum As Integer)
        ' Three values are sent in signature order and the empty reply is ignored.
        Me.Invoke("GADeleteInputStatsEx", New Object() {nTableID, nRunID, nCustNum})
    End Sub

    ''' <summary>
    ''' Non-blocking start of the table-qualified delete.
    ''' </summary>
    Public Function BeginGADeleteInputStatsEx(ByVal nTableID As Integer, ByVal nRunID As Integer, ByVal nCustNum As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("GADeleteInputStatsEx", New Object() {nTableID, nRunID, nCustNum}, callback, asyncState)
    End Function

    ''' <summary>
    ''' Waits for the delete to finish and surfaces any error; no value is returned.
    ''' </summary>
    Public Sub EndGADeleteInputStatsEx(ByVal asyncResult As System.IAsyncResult)
        Me.EndInvoke(asyncResult)
    End Sub

    ''' <summary>
    ''' Forwards with Nothing as the user state.
    ''' </summary>
    Public Overloads Sub GADeleteInputStatsExAsync(ByVal nTableID As Integer, ByVal nRunID As Integer, ByVal nCustNum As Integer)
        Me.GADeleteInputStatsExAsync(nTableID, nRunID, nCustNum, Nothing)
    End Sub

    ''' <summary>
    ''' Event-based form; completion arrives through the GADeleteInputStatsExCompleted event.
    ''' </summary>
    Public Overloads Sub GADeleteInputStatsExAsync(ByVal nTableID As Integer, ByVal nRunID As Integer, ByVal nCustNum As Integer, ByVal userState As Object)
        ' The delegate is built on first use and cached in its field.
        If (Me.GADeleteInputStatsExOperationCompleted Is Nothing) Then
            Me.GADeleteInputStatsExOperationCompleted = AddressOf Me.OnGADeleteInputStatsExOperationCompleted
        End If
        Me.InvokeAsync("GADeleteInputStatsEx", New Object() {nTableID, nRunID, nCustNum}, Me.GADeleteInputStatsExOperationCompleted, userState)
    End Sub

    ''' <summary>
    ''' Forwards error, cancellation and user state only, as the operation has no result.
    ''' </summary>
    Private Sub OnGADeleteInputStatsExOperationCompleted(ByVal arg As Object)
        If (Not (Me.GADeleteInputStatsExCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent GADeleteInputStatsExCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub

    ''' <summary>
    ''' Sends one row of per-input statistics for a run: input description, type, symbol, required
    ''' flag, condition, time frame, iteration and usage counts, and three pairs of fitness-change
    ''' and standard-deviation values as Doubles; nothing is returned.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/GASaveInputStats", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
    Public Sub GASaveInputStats(ByVal nRunID As Integer, ByVal bLong As Boolean, ByVal sInput As String, ByVal nInputType As Integer, ByVal sInputSymbol As String, ByVal bInputRequired As Boolean, _
            ByVal sInputCondition As String, ByVal sInputTimeFrame As String, ByVal nIterations As Integer, ByVal nUsed As Integer, ByVal nRemoved As Integer, ByVal dDeltaFitness_PPT As Double, ByVal dStdev_PPT As Double, ByVal dDeltaFitness_HR As Double, ByVal dStdev_HR As Double, ByVal dDeltaFitness_EC As Double, ByVal dStdev_EC As Double)
        ' Seventeen values go in declaration order; the six Double values must keep their pairing,
        ' each fitness change followed by its standard deviation, because position decides which
        ' parameter receives each value.
        Me.Invoke("GASaveInputStats", New Object() {nRunID, bLong, sInput, nInputType, sInputSymbol, bInputRequired, sInputCondition, sInputTimeFrame, nIterations, nUsed, nRemoved, dDeltaFitness_PPT, dStdev_PPT, dDeltaFitness_HR, dStdev_HR, dDeltaFitness_EC, dStdev_EC})
    End Sub

    ''' <summary>
    ''' Non-blocking start of the statistics save; completion and any failure are seen through
    ''' EndGASaveInputStats.
    ''' </summary>
    Public Function BeginGASaveInputStats(ByVal nRunID As Integer, ByVal bLong As Boolean, ByVal sInput As String, ByVal nInputType As Integer, ByVal sInputSymbol As String, ByVal bInputRequired As Boolean, _
            ByVal sInputCondition As String, ByVal sInputTimeFrame As String, ByVal nIterations As Integer, ByVal nUsed As Integer, ByVal nRemoved As Integer, _
            ByVal dDeltaFitness_PPT As Double, ByVal dStdev_PPT As Double, ByVal dDeltaFitness_HR As Double, ByVal dStdev_HR As Double, ByVal dDeltaFitness_EC As Double, ByVal dStdev_EC As Double, ByVal callback As System.AsyncCallback, _
            ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("GASaveInputStats", New Object() {nRunID, bLong, sInput, nInputType, sInputSymbol, bInputRequired, sInputCondition, sInputTimeFrame, nIterations, nUsed, nRemoved, dDeltaFitness_PPT, dStdev_PPT, dDeltaFitness_HR, dStdev_HR, dDeltaFitness_EC, dStdev_EC}, callback, asyncState)
    End Function

    ''' <summary>
    ''' Waits for the save to complete and rethrows any failure; the reply carries no data.
    ''' </summary>
    Public Sub EndGASaveInputStats(ByVal asyncResult As System.IAsyncResult)
        Me.EndInvoke(asyncResult)
    End Sub

    ''' <summary>
    ''' Forwards all seventeen values with Nothing as the user state.
    ''' </summary>
    Public Overloads Sub GASaveInputStatsAsync(ByVal nRunID As Integer, ByVal bLong As Boolean, ByVal sInput As String, ByVal nInputType As Integer, ByVal sInputSymbol As String, ByVal bInputRequired As Boolean, _
            ByVal sInputCondition As String, ByVal sInputTimeFrame As String, ByVal nIterations As Integer, ByVal nUsed As Integer, ByVal nRemoved As Integer, ByVal dDeltaFitness_PPT As Double, ByVal dStdev_PPT As Double, ByVal dDeltaFitness_HR As Double, ByVal dStdev_HR As Double, ByVal dDeltaFitness_EC As Double, ByVal dStdev_EC As Double)
        Me.GASaveInputStatsAsync(nRunID, bLong, sInput, nInputType, sInputSymbol, bInputRequired, sInputCondition, sInputTimeFrame, nIterations, nUsed, nRemoved, dDeltaFitness_PPT, dStdev_PPT, dDeltaFitness_HR, dStdev_HR, dDeltaFitness_EC, dStdev_EC, Nothing)
    End Sub

    ''' <summary>
    ''' Event-based save; completion is reported through GASaveInputStatsCompleted.
    ''' </summary>
    Public Overloads Sub GASaveInputStatsAsync(ByVal nRunID As Integer, ByVal bLong As Boolean, ByVal sInput As String, ByVal nInputType As Integer, ByVal sInputSymbol As String, ByVal bInputRequired As Boolean, _
            ByVal sInputCondition As String, ByVal sInputTimeFrame As String, ByVal nIterations As Integer, ByVal nUsed As Integer, ByVal nRemoved As Integer, ByVal dDeltaFitness_PPT As Double, ByVal dStdev_PPT As Double, ByVal dDeltaFitness_HR As Double, ByVal dStdev_HR As Double, ByVal dDeltaFitness_EC As Double, ByVal dStdev_EC As Double, ByVal userState As Object)
        ' Callback delegate is created once and reused by every later async save.
        If (Me.GASaveInputStatsOperationCompleted Is Nothing) Then
            Me.GASaveInputStatsOperationCompleted = AddressOf Me.OnGASaveInputStatsOperationCompleted
        End If
        ' The line continuation leaves the array in one piece; its order must match the blocking
        ' and Begin forms exactly.
        Me.InvokeAsync("GASaveInputStats", New Object() {nRunID, bLong, sInput, nInputType, sInputSymbol, bInputRequired, sInputCondition, sInputTimeFrame, nIterations, nUsed, nRemoved, _
                    dDeltaFitness_PPT, dStdev_PPT, dDeltaFitness_HR, dStdev_HR, dDeltaFitness_EC, dStdev_EC}, Me.GASaveInputStatsOperationCompleted, userState)
    End Sub

    ''' <summary>
    ''' The save returns nothing, so the event gets a plain AsyncCompletedEventArgs without a
    ''' Results array.
    ''' </summary>
    Private Sub OnGASaveInputStatsOperationCompleted(ByVal arg As Object)
        If (Not (Me.GASaveInputStatsCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent GASaveInputStatsCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub

    ''' <summary>
    ''' Table-qualified variant of the statistics save, sending nTableID first and the same
    ''' seventeen values after it.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/GASaveInputStatsEx", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
    Public Sub GASaveInputStatsEx(ByVal nTableID As Integer, ByVal nRunID As Integer, ByVal bLong As Boolean, ByVal sInput As String, ByVal nInputType As Integer, ByVal sInputSymbol As String, _
            ByVal bInputRequired As Boolean, ByVal sInputCondition As String, ByVal sInputTimeFrame As String, ByVal nIterations As Integer, ByVal nUsed As Integer, ByVal nRemoved As Integer, ByVal dDeltaFitness_PPT As Double, ByVal dStdev_PPT As Double, ByVal dDeltaFitness_HR As Double, ByVal dStdev_HR As Double, ByVal dDeltaFitness_EC As Double, ByVal dStdev_EC As Double)
        ' Eighteen values are sent with nTableID at index 0, so every other value sits one
        ' position later than in GASaveInputStats.
        Me.Invoke("GASaveInputStatsEx", New Object() {nTableID, nRunID, bLong, sInput, nInputType, sInputSymbol, bInputRequired, sInputCondition, sInputTimeFrame, nIterations, nUsed, nRemoved, dDeltaFitness_PPT, dStdev_PPT, dDeltaFitness_HR, dStdev_HR, dDeltaFitness_EC, dStdev_EC})
    End Sub

    ''' <summary>
    ''' Non-blocking start of the table-qualified save; finish it with EndGASaveInputStatsEx to
    ''' observe completion and errors.
    ''' </summary>
    Public Function BeginGASaveInputStatsEx(ByVal nTableID As Integer, ByVal nRunID As Integer, ByVal bLong As Boolean, ByVal sInput As String, ByVal nInputType As Integer, ByVal sInputSymbol As String, ByVal bInputRequired As Boolean, ByVal sInputCondition As String, ByVal sInputTimeFrame As String, ByVal nIterations As Integer, ByVal nUsed As Integer, ByVal nRemoved As Integer, ByVal dDeltaFitness_PPT As Double, ByVal dStdev_PPT As Double, ByVal dDeltaFitness_HR As Double, ByVal dStdev_HR As Double, ByVal dDeltaFitness_EC As Double, ByVal dStdev_EC As Double, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("GASaveInputStatsEx", New Object() {nTableID, nRunID, bLong, sInput, nInputType, sInputSymbol, bInputRequired, sInputCondition, sInputTimeFrame, nIterations, nUsed, nRemoved, dDeltaFitness_PPT, dStdev_PPT, dDeltaFitness_HR, dStdev_HR, dDeltaFitness_EC, dStdev_EC}, callback, asyncState)
    End Function

    ''' <summary>
    ''' Waits for the save and rethrows any failure; nothing is returned.
    ''' </summary>
    Public Sub EndGASaveInputStatsEx(ByVal asyncResult As System.IAsyncResult)
        Me.EndInvoke(asyncResult)
    End Sub

    ''' <summary>
    ''' Convenience overload for the event-based table-qualified save.
    ''' </summary>
    Public Overloads Sub GASaveInputStatsExAsync(ByVal nTableID As Integer, ByVal nRunID As Integer, ByVal bLong As Boolean, ByVal sInput As String, ByVal nInputType As Integer, ByVal sInputSymbol As String, ByVal bInputRequired As Boolean, ByVal sInputCondition As String, ByVal sInputTimeFrame As String, ByVal nIterations As Integer, ByVal nUsed As Integer, ByVal nRemoved As Integer, ByVal dDeltaFitness_PPT As Double, ByVal dStdev_PPT As Double, ByVal dDeltaFitness_HR As Double, ByVal dStdev_HR As Double, ByVal dDeltaFitness_EC As Double, ByVal dStdev_EC As Double)
        ' Forwards every value unchanged and adds Nothing as the user state, so completions of
        ' several such calls cannot be told apart by state.
        Me.GASaveInputStatsExAsync(nTableID, nRunID, bLong, sInput, nInputType, sInputSymbol, bInputRequired, sInputCondition, sInputTimeFrame, nIterations, nUsed, nRemoved, dDeltaFitness_PPT, dStdev_PPT, dDeltaFitness_HR, dStdev_HR, dDeltaFitness_EC, dStdev_EC, Nothing)
    End Sub

End Class
