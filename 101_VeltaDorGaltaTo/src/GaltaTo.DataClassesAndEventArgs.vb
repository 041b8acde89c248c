' Implements part of a SOAP client for one web service. Each operation in the class can be called
' in three ways: as a blocking call through Invoke, as a Begin/End pair over BeginInvoke and
' EndInvoke, or as an event-based Async overload. The Async overload routes completion through a
' cached delegate to a private handler, and that handler raises the matching Completed event. For
' operations that return values, the raw result array goes to an AsyncCompletedEventArgs subclass
' whose properties read fixed slots of that array, throwing first if the call failed or was
' cancelled. Two serializable classes carry structured values exchanged with the service as XML.
' Completion handlers build nothing when no listener is attached to their event.
Imports System.ComponentModel
Imports System.Web
Imports System.Web.Services


Partial Public Class GaltaTo
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

    ''' <summary>
    ''' Completion callback for the LogStopApp InvokeAsync call. LogStopAppCompletedEvent is the
    ''' hidden backing delegate Visual Basic creates for the LogStopAppCompleted event, and it is
    ''' Nothing when no handler is attached, so the cast and the new event args are skipped. Only
    ''' the error, the cancellation flag and the user state are forwarded, because the operation
    ''' returns nothing.
    ''' </summary>
    Private Sub OnLogStopAppOperationCompleted(ByVal arg As Object)
        If (Not (Me.LogStopAppCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent LogStopAppCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub

    ''' <summary>
    ''' Maps the method to a document/literal SOAP operation with wrapped parameters, using the SOAP
    ''' action and namespaces given in the attribute. In wrapped style the parameter names become
    ''' element names in the request, so renaming a parameter changes the XML the service receives.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/LogAppActivity", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
    Public Sub LogAppActivity(ByVal sSiteKey As String, ByVal nCustNum As Integer, ByVal sProduct As String, ByVal sProductVersion As String, ByVal sActionId As String, ByVal sActionDesc As String)
        ' Blocks until the response arrives. The array must list the arguments in the same count
        ' and order as the method's parameters, because Invoke matches them by position to the
        ' method named by the string. The returned array is discarded because the operation has no
        ' outputs.
        Me.Invoke("LogAppActivity", New Object() {sSiteKey, nCustNum, sProduct, sProductVersion, sActionId, sActionDesc})
    End Sub

    ''' <summary>
    ''' Sends the same request without blocking; callback runs when the request completes. The
    ''' caller must pass the returned IAsyncResult to EndLogAppActivity to finish the call and see
    ''' any fault.
    ''' </summary>
    Public Function BeginLogAppActivity(ByVal sSiteKey As String, ByVal nCustNum As Integer, ByVal sProduct As String, ByVal sProductVersion As String, ByVal sActionId As String, ByVal sActionDesc As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("LogAppActivity", New Object() {sSiteKey, nCustNum, sProduct, sProductVersion, sActionId, sActionDesc}, callback, asyncState)
    End Function

    ''' <summary>
    ''' Waits for the call started by BeginLogAppActivity if it is still running, and rethrows any
    ''' exception that call produced.
    ''' </summary>
    Public Sub EndLogAppActivity(ByVal asyncResult As System.IAsyncResult)
        Me.EndInvoke(asyncResult)
    End Sub

    ''' <summary>
    ''' Passes Nothing as user state, so calls made through this overload cannot be told apart in
    ''' LogAppActivityCompleted.
    ''' </summary>
    Public Overloads Sub LogAppActivityAsync(ByVal sSiteKey As String, ByVal nCustNum As Integer, ByVal sProduct As String, ByVal sProductVersion As String, ByVal sActionId As String, ByVal sActionDesc As String)
        Me.LogAppActivityAsync(sSiteKey, nCustNum, sProduct, sProductVersion, sActionId, sActionDesc, Nothing)
    End Sub

    Public Overloads Sub LogAppActivityAsync(ByVal sSiteKey As String, ByVal nCustNum As Integer, ByVal sProduct As String, ByVal sProductVersion As String, ByVal sActionId As String, ByVal sActionDesc As String, ByVal userState As Object)
        ' The completion delegate is created on first use and kept in a field, so later calls
        ' reuse the same delegate instead of allocating a new one.
        If (Me.LogAppActivityOperationCompleted Is Nothing) Then
            Me.LogAppActivityOperationCompleted = AddressOf Me.OnLogAppActivityOperationCompleted
        End If
        ' Queues the request. When it finishes, the protocol calls
        ' OnLogAppActivityOperationCompleted with an InvokeCompletedEventArgs that carries
        ' userState, any error and the cancellation flag.
        Me.InvokeAsync("LogAppActivity", New Object() {sSiteKey, nCustNum, sProduct, sProductVersion, sActionId, sActionDesc}, Me.LogAppActivityOperationCompleted, userState)
    End Sub

    Private Sub OnLogAppActivityOperationCompleted(ByVal arg As Object)
        ' Same pattern as the LogStopApp handler: nothing is built unless a
        ' LogAppActivityCompleted handler is attached. A plain AsyncCompletedEventArgs is enough
        ' because the operation returns nothing.
        If (Not (Me.LogAppActivityCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent LogAppActivityCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub

    ''' <summary>
    ''' Same SOAP mapping as LogAppActivity, for an operation that takes a site key, customer
    ''' number, product and license key and returns nothing.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/SetLicenseKeyOwner", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
    Public Sub SetLicenseKeyOwner(ByVal sSiteKey As String, ByVal nCustNum As Integer, ByVal sProduct As String, ByVal sLicenseKey As String)
        ' Argument order must match the four parameters exactly; Invoke does not match them by
        ' name.
        Me.Invoke("SetLicenseKeyOwner", New Object() {sSiteKey, nCustNum, sProduct, sLicenseKey})
    End Sub

    ''' <summary>
    ''' Non-blocking form; each call must be paired with one EndSetLicenseKeyOwner on the returned
    ''' IAsyncResult.
    ''' </summary>
    Public Function BeginSetLicenseKeyOwner(ByVal sSiteKey As String, ByVal nCustNum As Integer, ByVal sProduct As String, ByVal sLicenseKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("SetLicenseKeyOwner", New Object() {sSiteKey, nCustNum, sProduct, sLicenseKey}, callback, asyncState)
    End Function

    ''' <summary>
    ''' Rethrows any SOAP fault or transport error from the call begun by BeginSetLicenseKeyOwner.
    ''' </summary>
    Public Sub EndSetLicenseKeyOwner(ByVal asyncResult As System.IAsyncResult)
        Me.EndInvoke(asyncResult)
    End Sub

    ''' <summary>
    ''' Forwards with Nothing as user state.
    ''' </summary>
    Public Overloads Sub SetLicenseKeyOwnerAsync(ByVal sSiteKey As String, ByVal nCustNum As Integer, ByVal sProduct As String, ByVal sLicenseKey As String)
        Me.SetLicenseKeyOwnerAsync(sSiteKey, nCustNum, sProduct, sLicenseKey, Nothing)
    End Sub

    Public Overloads Sub SetLicenseKeyOwnerAsync(ByVal sSiteKey As String, ByVal nCustNum As Integer, ByVal sProduct As String, ByVal sLicenseKey As String, ByVal userState As Object)
        ' Lazily caches the completion delegate, as the other Async overloads do.
        If (Me.SetLicenseKeyOwnerOperationCompleted Is Nothing) Then
            Me.SetLicenseKeyOwnerOperationCompleted = AddressOf Me.OnSetLicenseKeyOwnerOperationCompleted
        End If
        ' Completion is reported through OnSetLicenseKeyOwnerOperationCompleted, which raises
        ' SetLicenseKeyOwnerCompleted only if a handler is attached.
        Me.InvokeAsync("SetLicenseKeyOwner", New Object() {sSiteKey, nCustNum, sProduct, sLicenseKey}, Me.SetLicenseKeyOwnerOperationCompleted, userState)
    End Sub

    Private Sub OnSetLicenseKeyOwnerOperationCompleted(ByVal arg As Object)
        ' A plain AsyncCompletedEventArgs is raised here, so handlers can inspect only Error,
        ' Cancelled and UserState.
        If (Not (Me.SetLicenseKeyOwnerCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent SetLicenseKeyOwnerCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub

    ''' <summary>
    ''' Unlike the two operations above, this one returns a value, so the response array is read.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/GetLicenseKeyOwner", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
    Public Function GetLicenseKeyOwner(ByVal sSiteKey As String, ByVal sProduct As String, ByVal sLicenseKey As String) As Integer
        ' Invoke returns the response's return value first, followed by any out parameters. This
        ' operation declares none, so only slot 0 is used.
        Dim results() As Object = Me.Invoke("GetLicenseKeyOwner", New Object() {sSiteKey, sProduct, sLicenseKey})
        ' CType unboxes the Integer. A first slot that is not convertible to Integer would throw
        ' InvalidCastException here.
        Return CType(results(0), Integer)
    End Function

    ''' <summary>
    ''' Carries the same three arguments as the blocking call; the result is read later by
    ''' EndGetLicenseKeyOwner.
    ''' </summary>
    Public Function BeginGetLicenseKeyOwner(ByVal sSiteKey As String, ByVal sProduct As String, ByVal sLicenseKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("GetLicenseKeyOwner", New Object() {sSiteKey, sProduct, sLicenseKey}, callback, asyncState)
    End Function

    Public Function EndGetLicenseKeyOwner(ByVal asyncResult As System.IAsyncResult) As Integer
        ' EndInvoke rethrows a fault before any slot is read, so the cast below runs only on a
        ' completed response.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0), Integer)
    End Function

    Public Overloads Sub GetLicenseKeyOwnerAsync(ByVal sSiteKey As String, ByVal sProduct As String, ByVal sLicenseKey As String)
        ' Forwards with Nothing as user state.
        Me.GetLicenseKeyOwnerAsync(sSiteKey, sProduct, sLicenseKey, Nothing)
    End Sub

    Public Overloads Sub GetLicenseKeyOwnerAsync(ByVal sSiteKey As String, ByVal sProduct As String, ByVal sLicenseKey As String, ByVal userState As Object)
        ' Lazily caches the completion delegate so repeated calls share it.
        If (Me.GetLicenseKeyOwnerOperationCompleted Is Nothing) Then
            Me.GetLicenseKeyOwnerOperationCompleted = AddressOf Me.OnGetLicenseKeyOwnerOperationCompleted
        End If
        Me.InvokeAsync("GetLicenseKeyOwner", New Object() {sSiteKey, sProduct, sLicenseKey}, Me.GetLicenseKeyOwnerOperationCompleted, userState)
    End Sub

    Private Sub OnGetLicenseKeyOwnerOperationCompleted(ByVal arg As Object)
        ' Skips all work when no GetLicenseKeyOwnerCompleted handler is attached.
        If (Not (Me.GetLicenseKeyOwnerCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Passes the whole Results array to GetLicenseKeyOwnerCompletedEventArgs, because this
            ' operation has a return value that a plain AsyncCompletedEventArgs could not carry.
            RaiseEvent GetLicenseKeyOwnerCompleted(Me, New GetLicenseKeyOwnerCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub

    ''' <summary>
    ''' Shadows the base method only to forward to it. The base method cancels a pending InvokeAsync
    ''' call that was started with the same userState object, and that call's completion then
    ''' reports Cancelled.
    ''' </summary>
    Public Shadows Sub CancelAsync(ByVal userState As Object)
        MyBase.CancelAsync(userState)
    End Sub

    ''' <summary>
    ''' Reports whether url names a localhost server on a non-privileged port. It returns True only
    ''' when the host equals localhost, compared without regard to case, and the port is 1024 or
    ''' higher. For example, a localhost http URL on port 8080 gives True. The same URL with no port
    ''' uses the http default of 80 and gives False.
    ''' </summary>
    Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
        If ((url Is Nothing) _
                    OrElse (url Is String.Empty)) Then
            ' Returns False for a Nothing url before the Uri constructor runs, because that
            ' constructor throws on Nothing.
            Return False
        End If
        ' A non-empty string that is not an absolute URI makes this constructor throw
        ' UriFormatException, which propagates to the caller.
        Dim wsUri As System.Uri = New System.Uri(url)
        ' Port is the explicit port if one is given, otherwise the scheme's default. For example,
        ' https with no port gives 443, which fails the test.
        If ((wsUri.Port >= 1024) _
                    AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
            Return True
        End If
        Return False
    End Function
End Class

''' <summary>
''' Serializable pair of an Integer identifier and a name, exchanged with the service as XML in the
''' service namespace. XmlSerializer uses the implicit public parameterless constructor and maps
''' each public property to an element of the same name.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3752.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1")>  _
Public Class CStrategyName

    ''' <summary>
    ''' Backing field for StrategyID; it defaults to 0 until set, while strategyNameField stays
    ''' Nothing until assigned.
    ''' </summary>
    Private strategyIDField As Integer

    Private strategyNameField As String

    ''' <summary>
    ''' Plain wrapper with no validation, so any Integer, including 0 or a negative value, is
    ''' accepted and serialized.
    ''' </summary>
    Public Property StrategyID() As Integer
        Get
            Return Me.strategyIDField
        End Get
        Set
            Me.strategyIDField = value
        End Set
    End Property

    Public Property StrategyName() As String
        Get
            Return Me.strategyNameField
        End Get
        Set
            Me.strategyNameField = value
        End Set
    End Property
End Class

''' <summary>
''' Serializable record of one position as exchanged with the service. It holds strategy, broker,
''' account and instrument identifiers, entry and exit dates and prices, quantities, and
''' profit-and-loss figures. Every property is a plain wrapper over its backing field with no
''' validation. Values such as negative quantities, or an exit date before the entry date, are kept
''' exactly as given.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3752.0"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1")>  _
Public Class ETPosition

    Private strategyIDField As Integer

    Private brokerNameField As String

    Private accountNameField As String

    Private symbolField As String

    ''' <summary>
    ''' Stored as a raw 16-bit code; no mapping to named values happens in this class.
    ''' </summary>
    Private symbolTypeField As Short

    Private countryField As String

    Private exchangeField As String

    ''' <summary>
    ''' Another raw 16-bit code, stored unchanged.
    ''' </summary>
    Private fundingStyleField As Short

    ''' <summary>
    ''' Date is a value type, so an unset entry or exit date holds Date.MinValue rather than Nothing
    ''' and is still written when serialized.
    ''' </summary>
    Private entryDateField As Date

    Private exitDateField As Date

    ''' <summary>
    ''' Prices, equity and profit-and-loss use Double, unlike the quantities, which use Single.
    ''' </summary>
    Private entryPriceField As Double

    Private exitPriceField As Double

    Private entryEquityField As Double

    ''' <summary>
    ''' Quantities use Single, so whole numbers above 16777216 can lose precision. For example,
    ''' 16777217 is stored as 16777216.
    ''' </summary>
    Private closeableQuantityField As Single

    Private pendingBuyQuantityField As Single

    Private pendingSellQuantityField As Single

    Private lastExecutionPriceField As Double

    Private currentPLField As Double

    ''' <summary>
    ''' Defaults to 0, so an unset realized figure cannot be told apart from a true zero.
    ''' </summary>
    Private realizedPLField As Double

    Public Property StrategyID() As Integer
        Get
            Return Me.strategyIDField
        End Get
        Set
            Me.strategyIDField = value
        End Set
    End Property

    Public Property BrokerName() As String
        Get
            Return Me.brokerNameField
        End Get
        Set
            Me.brokerNameField = value
        End Set
    End Property

    Public Property AccountName() As String
        Get
            Return Me.accountNameField
        End Get
        Set
            Me.accountNameField = value
        End Set
    End Property

    Public Property Symbol() As String
        Get
            Return Me.symbolField
        End Get
        Set
            Me.symbolField = value
        End Set
    End Property

    Public Property SymbolType() As Short
        Get
            Return Me.symbolTypeField
        End Get
        Set
            Me.symbolTypeField = value
        End Set
    End Property

    Public Property Country() As String
        Get
            Return Me.countryField
        End Get
        Set
            Me.countryField = value
        End Set
    End Property

    Public Property Exchange() As String
        Get
            Return Me.exchangeField
        End Get
        Set
            Me.exchangeField = value
        End Set
    End Property

    Public Property FundingStyle() As Short
        Get
            Return Me.fundingStyleField
        End Get
        Set
            Me.fundingStyleField = value
        End Set
    End Property

    Public Property EntryDate() As Date
        Get
            Return Me.entryDateField
        End Get
        Set
            Me.entryDateField = value
        End Set
    End Property

    Public Property ExitDate() As Date
        Get
            Return Me.exitDateField
        End Get
        Set
            Me.exitDateField = value
        End Set
    End Property

    Public Property EntryPrice() As Double
        Get
            Return Me.entryPriceField
        End Get
        Set
            Me.entryPriceField = value
        End Set
    End Property

    Public Property ExitPrice() As Double
        Get
            Return Me.exitPriceField
        End Get
        Set
            Me.exitPriceField = value
        End Set
    End Property

    Public Property EntryEquity() As Double
        Get
            Return Me.entryEquityField
        End Get
        Set
            Me.entryEquityField = value
        End Set
    End Property

    Public Property CloseableQuantity() As Single
        Get
            Return Me.closeableQuantityField
        End Get
        Set
            Me.closeableQuantityField = value
        End Set
    End Property

    Public Property PendingBuyQuantity() As Single
        Get
            Return Me.pendingBuyQuantityField
        End Get
        Set
            Me.pendingBuyQuantityField = value
        End Set
    End Property

    Public Property PendingSellQuantity() As Single
        Get
            Return Me.pendingSellQuantityField
        End Get
        Set
            Me.pendingSellQuantityField = value
        End Set
    End Property

    Public Property LastExecutionPrice() As Double
        Get
            Return Me.lastExecutionPriceField
        End Get
        Set
            Me.lastExecutionPriceField = value
        End Set
    End Property

    Public Property CurrentPL() As Double
        Get
            Return Me.currentPLField
        End Get
        Set
            Me.currentPLField = value
        End Set
    End Property

    Public Property RealizedPL() As Double
        Get
            Return Me.realizedPLField
        End Get
        Set
            Me.realizedPLField = value
        End Set
    End Property
End Class

''' <summary>
''' Event data for the CheckRegCodes completion. Slot 0 holds the Boolean return value and slot 1
''' holds a Boolean array. The array follows the return value because Invoke places out values after
''' it.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class CheckRegCodesCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs

    ''' <summary>
    ''' Each getter checks for errors before indexing this array, because a failed or cancelled call
    ''' may carry no usable values.
    ''' </summary>
    Private results() As Object

    ''' <summary>
    ''' Friend, so only code in this assembly can build it. The base constructor stores the error,
    ''' cancellation flag and user state.
    ''' </summary>
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub

    Public ReadOnly Property Result() As Boolean
        Get
            ' Throws TargetInvocationException wrapping Error when the call failed, or
            ' InvalidOperationException when it was cancelled. A handler therefore never reads a
            ' value from an unsuccessful call.
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),Boolean)
        End Get
    End Property

    Public ReadOnly Property abValid() As Boolean()
        Get
            Me.RaiseExceptionIfNecessary
            ' The cast hands back the array object held in the results, not a copy, so a handler
            ' that modifies its elements changes what later reads see.
            Return CType(Me.results(1),Boolean())
        End Get
    End Property
End Class

''' <summary>
''' Same layout as CheckRegCodesCompletedEventArgs: a Boolean return in slot 0 and a Boolean array
''' in slot 1.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class CheckCDKeysCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs

    Private results() As Object

    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub

    Public ReadOnly Property Result() As Boolean
        Get
            ' Reading Result on a failed call throws rather than returning False.
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),Boolean)
        End Get
    End Property

    Public ReadOnly Property abValid() As Boolean()
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(1),Boolean())
        End Get
    End Property
End Class

''' <summary>
''' Exposes only the Boolean return value from slot 0.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class DoSubscriptionCheckCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs

    Private results() As Object

    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub

    Public ReadOnly Property Result() As Boolean
        Get
            Me.RaiseExceptionIfNecessary
            ' The error check comes first, so a cancelled check surfaces as an exception, not as
            ' False.
            Return CType(Me.results(0),Boolean)
        End Get
    End Property
End Class

''' <summary>
''' Boolean-only event data; reading Result after a failure throws instead of yielding a default.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class HasBrokerageAgreementCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs

    Private results() As Object

    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub

    Public ReadOnly Property Result() As Boolean
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),Boolean)
        End Get
    End Property
End Class

''' <summary>
''' Same single-slot Boolean layout as HasBrokerageAgreementCompletedEventArgs.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class HasTorbeToAgreementCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs

    Private results() As Object

    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub

    Public ReadOnly Property Result() As Boolean
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),Boolean)
        End Get
    End Property
End Class

''' <summary>
''' The result is an Integer count in slot 0. On error the getter throws rather than reporting 0, so
''' a zero always comes from a successful response.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class NewMessageCountCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs

    Private results() As Object

    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub

    Public ReadOnly Property Result() As Integer
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),Integer)
        End Get
    End Property
End Class

''' <summary>
''' Boolean-only event data for SetDataFeed, read from slot 0.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class SetDataFeedCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs

    Private results() As Object

    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub

    Public ReadOnly Property Result() As Boolean
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),Boolean)
        End Get
    End Property
End Class

''' <summary>
''' Boolean-only event data for SetTradeType, read from slot 0 after the error check.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class SetTradeTypeCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs

    Private results() As Object

    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub

    Public ReadOnly Property Result() As Boolean
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),Boolean)
        End Get
    End Property
End Class

''' <summary>
''' Boolean-only event data for SetOrderExecution.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class SetOrderExecutionCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs

    Private results() As Object

    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub

    Public ReadOnly Property Result() As Boolean
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),Boolean)
        End Get
    End Property
End Class

''' <summary>
''' Boolean-only event data for the by-product variant of SetOrderExecution.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class SetOrderExecutionByProductCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs

    Private results() As Object

    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub

    Public ReadOnly Property Result() As Boolean
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),Boolean)
        End Get
    End Property
End Class

''' <summary>
''' Same layout again, for the extended by-product variant.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class SetOrderExecutionByProductExCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs

    Private results() As Object

    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub

    Public ReadOnly Property Result() As Boolean
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),Boolean)
        End Get
    End Property
End Class

''' <summary>
''' Boolean-only event data for SavePosition.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class SavePositionCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs

    Private results() As Object

    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub

    Public ReadOnly Property Result() As Boolean
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),Boolean)
        End Get
    End Property
End Class

''' <summary>
''' Boolean-only event data for SavePositionTransaction.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class SavePositionTransactionCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs

    Private results() As Object

    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub

    Public ReadOnly Property Result() As Boolean
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),Boolean)
        End Get
    End Property
End Class

''' <summary>
''' Four result slots: a Boolean return at 0, then an Integer, a String and a String array at 1 to
''' 3, in the order the getters read them. Every getter repeats the error check, so any one of them
''' throws on a failed call.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class GetCustInfoCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs

    Private results() As Object

    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub

    Public ReadOnly Property Result() As Boolean
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),Boolean)
        End Get
    End Property

    Public ReadOnly Property nCustNum() As Integer
        Get
            Me.RaiseExceptionIfNecessary
            ' Slot 1 follows the Boolean return, so it is the first out value of the operation.
            Return CType(Me.results(1),Integer)
        End Get
    End Property

    Public ReadOnly Property sName() As String
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(2),String)
        End Get
    End Property

    Public ReadOnly Property asCDKeys() As String()
        Get
            Me.RaiseExceptionIfNecessary
            ' The returned String array is the same object held in the results.
            Return CType(Me.results(3),String())
        End Get
    End Property
End Class

''' <summary>
''' Holds six slots. Compared with GetCustInfoCompletedEventArgs, a Boolean and a String are
''' inserted at 2 and 3, which moves sName from slot 2 to 4 and asCDKeys from slot 3 to 5.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class GetCustInfoExCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs

    Private results() As Object

    ''' <summary>
    ''' The array must hold six entries: the result, nCustNum, bGXTrader, sDalrizaPW, sName and
    ''' asCDKeys, in that order. The indices differ from GetCustInfo, so the two classes cannot
    ''' share code.
    ''' </summary>
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub

    Public ReadOnly Property Result() As Boolean
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),Boolean)
        End Get
    End Property

    Public ReadOnly Property nCustNum() As Integer
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(1),Integer)
        End Get
    End Property

    Public ReadOnly Property bGXTrader() As Boolean
        Get
            Me.RaiseExceptionIfNecessary
            ' Slot 2 is the first slot whose content differs from GetCustInfoCompletedEventArgs.
            Return CType(Me.results(2),Boolean)
        End Get
    End Property

    Public ReadOnly Property sDalrizaPW() As String
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(3),String)
        End Get
    End Property

    Public ReadOnly Property sName() As String
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(4),String)
        End Get
    End Property

    Public ReadOnly Property asCDKeys() As String()
        Get
            Me.RaiseExceptionIfNecessary
            ' Last slot, index 5. Adding an output to the operation would shift slots only if the
            ' new output came before this one.
            Return CType(Me.results(5),String())
        End Get
    End Property
End Class

''' <summary>
''' An Integer return in slot 0 and an Integer array in slot 1, both read only after the error
''' check.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class GetRegListCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs

    Private results() As Object

    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub

    Public ReadOnly Property Result() As Integer
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),Integer)
        End Get
    End Property

    Public ReadOnly Property anItemCodes() As Integer()
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(1),Integer())
        End Get
    End Property
End Class

''' <summary>
''' A Boolean return in slot 0 and a String in slot 1. Reading either one after a failed call
''' throws.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class GetBrokerageKeyCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs

    Private results() As Object

    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub

    Public ReadOnly Property Result() As Boolean
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),Boolean)
        End Get
    End Property

    Public ReadOnly Property sBrokerageKey() As String
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(1),String)
        End Get
    End Property
End Class

''' <summary>
''' Boolean-only event data read from slot 0.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class CurrentClubMemberCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs

    Private results() As Object

    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub

    Public ReadOnly Property Result() As Boolean
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),Boolean)
        End Get
    End Property
End Class

''' <summary>
''' Boolean-only event data read from slot 0; a cancelled call throws InvalidOperationException on
''' read.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class NClubServerEnabledCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs

    Private results() As Object

    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub

    Public ReadOnly Property Result() As Boolean
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),Boolean)
        End Get
    End Property
End Class

''' <summary>
''' Boolean-only event data for SendEmail. A False result comes only from a completed response,
''' never from an error.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class SendEmailCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs

    Private results() As Object

    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub

    Public ReadOnly Property Result() As Boolean
        Get
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),Boolean)
        End Get
    End Property
End Class
