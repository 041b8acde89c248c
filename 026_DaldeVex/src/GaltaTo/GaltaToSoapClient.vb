' Lets the rest of the program call a SOAP service through WCF as if its operations were ordinary
' methods. Nearly every operation appears twice: a hidden form that hands a whole request object
' to ClientBase.Channel, and a public form that builds that request from plain arguments, calls
' the hidden form through the GaltaToSoap interface, copies ByRef values back from the reply and
' returns its result field. Three operations without message wrappers pass their arguments
' straight to the channel instead. Every call on one instance goes through the one channel the
' base class holds, and each call blocks until a reply or a fault arrives.
Option Strict On
Option Explicit On

Imports System
Imports System.ServiceModel
Imports System.ServiceModel.Description

Namespace GaltaTo
    
    ''' <summary>
    ''' Client for the GaltaToSoap contract. Most operations come in two forms. The message
    ''' form takes and returns whole request and response objects and only forwards them to the
    ''' channel. The parameter form packs plain arguments into a request body, makes the call and
    ''' unpacks the reply. No argument is checked here before it is sent. The attributes mark the
    ''' class as tool-generated, so hand edits can be lost when the reference is regenerated, and
    ''' they make the debugger step over these methods rather than into them.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Friend Class GaltaToSoapClient
        Inherits System.ServiceModel.ClientBase(Of DaldeVex.GaltaTo.GaltaToSoap)
        Implements DaldeVex.GaltaTo.GaltaToSoap
        
        ''' <summary>
        ''' This reads the client endpoint for this contract from the application configuration. WCF
        ''' throws if no endpoint matches, or if several match and no name is given. The channel
        ''' opens on the first call. Once a call leaves the channel faulted, this instance cannot
        ''' make further calls and has to be aborted and replaced.
        ''' </summary>
        Public Sub New()
            ' The base keeps the channel factory and, later, the channel itself. This class
            ' declares no fields of its own, so each constructor only forwards its arguments, and
            ' all state that later calls depend on lives in ClientBase.
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' The name must match the name of a client endpoint element in the configuration.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            ' Passing "*" instead of a real name lets the base take the first client endpoint in
            ' configuration whose contract matches. That avoids the ambiguity error the
            ' parameterless constructor meets when several such endpoints exist.
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' The binding and behaviours come from the named endpoint, but calls go to remoteAddress
        ''' instead of the configured address. The string must be an absolute URI.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            ' Because the configured address is ignored, one endpoint entry can serve several
            ' servers that share a binding and behaviours. Only the URI string changes between
            ' them, so switching servers needs no configuration edit.
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' The address arrives already built. Unlike the string overload, it can therefore carry an
        ''' endpoint identity or address headers along with the URI, and the base uses them as
        ''' given.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' This needs no configuration entry; the binding and address come only from the arguments.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            ' The channel is not opened here. A binding that does not suit the service therefore
            ' shows up only when the first operation is called, not at construction, so a failing
            ' first call can point back to this choice.
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' The message form is hidden from IntelliSense and does nothing beyond handing the request
        ''' to the channel.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function CheckRegCodes(ByVal request As DaldeVex.GaltaTo.CheckRegCodesRequest) As DaldeVex.GaltaTo.CheckRegCodesResponse Implements DaldeVex.GaltaTo.GaltaToSoap.CheckRegCodes
            ' Channel is created by the base on first use and reused by later calls. On a client
            ' that has been closed or has faulted, this line throws instead of sending, typically
            ' ObjectDisposedException or CommunicationObjectFaultedException.
            Return MyBase.Channel.CheckRegCodes(request)
        End Function
        
        ''' <summary>
        ''' abValid is ByRef and goes both ways. Its current value is placed in the request, and it
        ''' is then replaced by the array in the reply. The same round trip applies to every ByRef
        ''' argument in this class.
        ''' </summary>
        Public Function CheckRegCodes(ByVal asRegCodes As DaldeVex.GaltaTo.ArrayOfString, ByVal lCustNum As Integer, ByVal lComputerID As Integer, ByRef abValid As DaldeVex.GaltaTo.ArrayOfBoolean, ByVal sSiteKey As String) As Boolean
            ' A new request object is built for every call, so no request state carries over from
            ' an earlier call on the same client, and each call describes itself completely.
            Dim inValue As DaldeVex.GaltaTo.CheckRegCodesRequest = New DaldeVex.GaltaTo.CheckRegCodesRequest()
            ' The body has to exist before any field is assigned. Without this line, the first
            ' assignment below would throw NullReferenceException. Every parameter form in this
            ' class repeats this step for the same reason.
            inValue.Body = New DaldeVex.GaltaTo.CheckRegCodesRequestBody()
            inValue.Body.asRegCodes = asRegCodes
            inValue.Body.lCustNum = lCustNum
            inValue.Body.lComputerID = lComputerID
            ' abValid's current contents go out with the request, even though the reply replaces
            ' them. A caller with nothing to send can pass Nothing, and Nothing is placed in the
            ' body unchanged.
            inValue.Body.abValid = abValid
            inValue.Body.sSiteKey = sSiteKey
            ' This calls through the interface, which lands in the message form above. Both forms
            ' therefore share one path to the channel, and a change made there affects every
            ' parameter-form call too.
            Dim retVal As DaldeVex.GaltaTo.CheckRegCodesResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).CheckRegCodes(inValue)
            ' The ByRef copy-back runs only after a reply has arrived. If the call throws, abValid
            ' keeps the value the caller passed in. The copy-back also runs whatever the Boolean
            ' result is, so a False reply still overwrites abValid.
            abValid = retVal.Body.abValid
            ' Only the result field decides the return value. Per-code outcomes are read from
            ' abValid, the one other reply field copied out. For example, a reply of False with a
            ' three-item abValid still hands those three items to the caller.
            Return retVal.Body.CheckRegCodesResult
        End Function
        
        ''' <summary>
        ''' The parameter-form overloads carry no Implements clause. A caller holding the client
        ''' typed as GaltaToSoap therefore reaches only this message form, never the plain-argument
        ''' overload below.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function CheckCDKeys(ByVal request As DaldeVex.GaltaTo.CheckCDKeysRequest) As DaldeVex.GaltaTo.CheckCDKeysResponse Implements DaldeVex.GaltaTo.GaltaToSoap.CheckCDKeys
            ' The response is returned untouched. Any values the reply carries stay inside it for
            ' the caller to read from Body, because no ByRef copy-back happens in this form.
            Return MyBase.Channel.CheckCDKeys(request)
        End Function
        
        ''' <summary>
        ''' abValid round-trips as it does in CheckRegCodes. This form takes no customer number.
        ''' </summary>
        Public Function CheckCDKeys(ByVal asCDKeys As DaldeVex.GaltaTo.ArrayOfString, ByVal lComputerID As Integer, ByRef abValid As DaldeVex.GaltaTo.ArrayOfBoolean, ByVal sSiteKey As String) As Boolean
            Dim inValue As DaldeVex.GaltaTo.CheckCDKeysRequest = New DaldeVex.GaltaTo.CheckCDKeysRequest()
            inValue.Body = New DaldeVex.GaltaTo.CheckCDKeysRequestBody()
            ' asCDKeys and abValid are sent as separate lists. Nothing here requires them to line
            ' up, so a caller that pairs them by index has to build them to match.
            inValue.Body.asCDKeys = asCDKeys
            inValue.Body.lComputerID = lComputerID
            inValue.Body.abValid = abValid
            inValue.Body.sSiteKey = sSiteKey
            ' The cast sends the call through interface dispatch to the message form. Calling the
            ' request overload on Me directly would reach the same method, because no other
            ' overload takes a CheckCDKeysRequest.
            Dim retVal As DaldeVex.GaltaTo.CheckCDKeysResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).CheckCDKeys(inValue)
            ' abValid now points at the reply's array. Any other variable still holding the old
            ' array keeps its old contents, because only the caller's reference is replaced and
            ' the old array is not modified here.
            abValid = retVal.Body.abValid
            Return retVal.Body.CheckCDKeysResult
        End Function
        
        ''' <summary>
        ''' Advanced keeps this form out of the default IntelliSense list. It is still public and
        ''' callable, and code that already holds a DoSubscriptionCheckRequest can pass it straight
        ''' in.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function DoSubscriptionCheck(ByVal request As DaldeVex.GaltaTo.DoSubscriptionCheckRequest) As DaldeVex.GaltaTo.DoSubscriptionCheckResponse Implements DaldeVex.GaltaTo.GaltaToSoap.DoSubscriptionCheck
            Return MyBase.Channel.DoSubscriptionCheck(request)
        End Function
        
        ''' <summary>
        ''' All four parameters are String, so an argument in the wrong position still compiles.
        ''' </summary>
        Public Function DoSubscriptionCheck(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sCDKey As String, ByVal sKey As String) As Boolean
            ' Four Strings go into a fresh body in parameter order. The body field names mirror
            ' the parameter names, so renaming a body field breaks the matching assignment at
            ' compile time rather than silently.
            Dim inValue As DaldeVex.GaltaTo.DoSubscriptionCheckRequest = New DaldeVex.GaltaTo.DoSubscriptionCheckRequest()
            inValue.Body = New DaldeVex.GaltaTo.DoSubscriptionCheckRequestBody()
            inValue.Body.sDalrizaID = sDalrizaID
            ' sDalrizaPW is put into the body exactly as the caller gives it. Nothing here encodes
            ' or transforms it, and how it travels depends only on the binding chosen at
            ' construction.
            inValue.Body.sDalrizaPW = sDalrizaPW
            inValue.Body.sCDKey = sCDKey
            inValue.Body.sKey = sKey
            Dim retVal As DaldeVex.GaltaTo.DoSubscriptionCheckResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).DoSubscriptionCheck(inValue)
            ' No argument is ByRef, so the Boolean result is the only thing the caller gets back.
            ' If the call throws, no result is read at all, and the exception reaches the caller
            ' in its place.
            Return retVal.Body.DoSubscriptionCheckResult
        End Function
        
        ''' <summary>
        ''' A caller building a HasBrokerageAgreementRequest by hand must also create its Body, as
        ''' the parameter form below does, before filling the fields.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function HasBrokerageAgreement(ByVal request As DaldeVex.GaltaTo.HasBrokerageAgreementRequest) As DaldeVex.GaltaTo.HasBrokerageAgreementResponse Implements DaldeVex.GaltaTo.GaltaToSoap.HasBrokerageAgreement
            Return MyBase.Channel.HasBrokerageAgreement(request)
        End Function
        
        ''' <summary>
        ''' This has the same parameter list as HasTorbeToAgreement, so calling the wrong one
        ''' compiles.
        ''' </summary>
        Public Function HasBrokerageAgreement(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sSiteKey As String) As Boolean
            Dim inValue As DaldeVex.GaltaTo.HasBrokerageAgreementRequest = New DaldeVex.GaltaTo.HasBrokerageAgreementRequest()
            inValue.Body = New DaldeVex.GaltaTo.HasBrokerageAgreementRequestBody()
            ' The same credential pair is sent by many calls in this class. Each call sends it
            ' afresh, because this client keeps no login state between calls.
            inValue.Body.sDalrizaID = sDalrizaID
            inValue.Body.sDalrizaPW = sDalrizaPW
            inValue.Body.sSiteKey = sSiteKey
            Dim retVal As DaldeVex.GaltaTo.HasBrokerageAgreementResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).HasBrokerageAgreement(inValue)
            ' The Boolean comes straight from the reply. This method adds no caching, so asking
            ' twice makes two full round trips to the service.
            Return retVal.Body.HasBrokerageAgreementResult
        End Function
        
        ''' <summary>
        ''' This form returns the whole response, so a caller reads the result and any other reply
        ''' fields from Body itself rather than through arguments.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function HasTorbeToAgreement(ByVal request As DaldeVex.GaltaTo.HasTorbeToAgreementRequest) As DaldeVex.GaltaTo.HasTorbeToAgreementResponse Implements DaldeVex.GaltaTo.GaltaToSoap.HasTorbeToAgreement
            Return MyBase.Channel.HasTorbeToAgreement(request)
        End Function
        
        ''' <summary>
        ''' Builds its request the same way as HasBrokerageAgreement and returns only the reply's
        ''' Boolean. The two share a parameter list but use different request types, so a change to
        ''' one's fields does not carry over to the other.
        ''' </summary>
        Public Function HasTorbeToAgreement(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sSiteKey As String) As Boolean
            Dim inValue As DaldeVex.GaltaTo.HasTorbeToAgreementRequest = New DaldeVex.GaltaTo.HasTorbeToAgreementRequest()
            inValue.Body = New DaldeVex.GaltaTo.HasTorbeToAgreementRequestBody()
            inValue.Body.sDalrizaID = sDalrizaID
            inValue.Body.sDalrizaPW = sDalrizaPW
            inValue.Body.sSiteKey = sSiteKey
            ' Dispatch through GaltaToSoap lands in the message form above, which forwards to the
            ' channel. A fault raised there propagates out of this method before the result is
            ' read.
            Dim retVal As DaldeVex.GaltaTo.HasTorbeToAgreementResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).HasTorbeToAgreement(inValue)
            Return retVal.Body.HasTorbeToAgreementResult
        End Function
        
        ''' <summary>
        ''' This form skips the unpacking below, so the Integer count is read from the response body
        ''' by whoever calls it.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function NewMessageCount(ByVal request As DaldeVex.GaltaTo.NewMessageCountRequest) As DaldeVex.GaltaTo.NewMessageCountResponse Implements DaldeVex.GaltaTo.GaltaToSoap.NewMessageCount
            Return MyBase.Channel.NewMessageCount(request)
        End Function
        
        ''' <summary>
        ''' nCustNum and nMessageType are both Integer, so swapping them compiles.
        ''' </summary>
        Public Function NewMessageCount(ByVal nCustNum As Integer, ByVal nMessageType As Integer, ByVal sSiteKey As String) As Integer
            Dim inValue As DaldeVex.GaltaTo.NewMessageCountRequest = New DaldeVex.GaltaTo.NewMessageCountRequest()
            inValue.Body = New DaldeVex.GaltaTo.NewMessageCountRequestBody()
            ' nCustNum and then nMessageType fill the body in that order. For example,
            ' NewMessageCount(5, 2, key) sends 5 as the customer number and 2 as the type, and the
            ' reverse call would send them swapped without error.
            inValue.Body.nCustNum = nCustNum
            inValue.Body.nMessageType = nMessageType
            inValue.Body.sSiteKey = sSiteKey
            Dim retVal As DaldeVex.GaltaTo.NewMessageCountResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).NewMessageCount(inValue)
            ' The count is handed back as the reply gives it. This method does not treat 0 or a
            ' negative number as a failure, so any such meaning is for the caller to decide.
            Return retVal.Body.NewMessageCountResult
        End Function
        
        ''' <summary>
        ''' Code holding a prepared SetDataFeedRequest can resend it here unchanged; the parameter
        ''' form below always builds a new one.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function SetDataFeed(ByVal request As DaldeVex.GaltaTo.SetDataFeedRequest) As DaldeVex.GaltaTo.SetDataFeedResponse Implements DaldeVex.GaltaTo.GaltaToSoap.SetDataFeed
            Return MyBase.Channel.SetDataFeed(request)
        End Function
        
        ''' <summary>
        ''' sData1, sData2 and sKey are adjacent Strings; a swap compiles.
        ''' </summary>
        Public Function SetDataFeed(ByVal nCustNum As Integer, ByVal sData1 As String, ByVal sData2 As String, ByVal sKey As String) As Boolean
            Dim inValue As DaldeVex.GaltaTo.SetDataFeedRequest = New DaldeVex.GaltaTo.SetDataFeedRequest()
            inValue.Body = New DaldeVex.GaltaTo.SetDataFeedRequestBody()
            ' nCustNum is the only typed anchor among these arguments. The three Strings after it
            ' are placed in sData1, sData2 and sKey strictly by position.
            inValue.Body.nCustNum = nCustNum
            inValue.Body.sData1 = sData1
            inValue.Body.sData2 = sData2
            inValue.Body.sKey = sKey
            Dim retVal As DaldeVex.GaltaTo.SetDataFeedResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).SetDataFeed(inValue)
            Return retVal.Body.SetDataFeedResult
        End Function
        
        ''' <summary>
        ''' Advanced hides this form from the default IntelliSense list. Callers normally use the
        ''' three-argument overload below, which builds the same request.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function SetTradeType(ByVal request As DaldeVex.GaltaTo.SetTradeTypeRequest) As DaldeVex.GaltaTo.SetTradeTypeResponse Implements DaldeVex.GaltaTo.GaltaToSoap.SetTradeType
            Return MyBase.Channel.SetTradeType(request)
        End Function
        
        ''' <summary>
        ''' Sends the customer number, the bAutomatic flag and sKey, and returns the reply's
        ''' Boolean. bAutomatic is placed in the body as given, so both True and False go out, and
        ''' no argument is copied back after the call.
        ''' </summary>
        Public Function SetTradeType(ByVal nCustNum As Integer, ByVal bAutomatic As Boolean, ByVal sKey As String) As Boolean
            Dim inValue As DaldeVex.GaltaTo.SetTradeTypeRequest = New DaldeVex.GaltaTo.SetTradeTypeRequest()
            inValue.Body = New DaldeVex.GaltaTo.SetTradeTypeRequestBody()
            inValue.Body.nCustNum = nCustNum
            inValue.Body.bAutomatic = bAutomatic
            inValue.Body.sKey = sKey
            Dim retVal As DaldeVex.GaltaTo.SetTradeTypeResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).SetTradeType(inValue)
            Return retVal.Body.SetTradeTypeResult
        End Function
        
        ''' <summary>
        ''' The response object returned here holds the Boolean in its body; the overload below
        ''' reads it out for the caller.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function SetOrderExecution(ByVal request As DaldeVex.GaltaTo.SetOrderExecutionRequest) As DaldeVex.GaltaTo.SetOrderExecutionResponse Implements DaldeVex.GaltaTo.GaltaToSoap.SetOrderExecution
            Return MyBase.Channel.SetOrderExecution(request)
        End Function
        
        ''' <summary>
        ''' sBroker and sKey are both String. dOrderDate is sent as given; a Date left unset is
        ''' Date.MinValue.
        ''' </summary>
        Public Function SetOrderExecution(ByVal dOrderDate As Date, ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sKey As String) As Boolean
            Dim inValue As DaldeVex.GaltaTo.SetOrderExecutionRequest = New DaldeVex.GaltaTo.SetOrderExecutionRequest()
            inValue.Body = New DaldeVex.GaltaTo.SetOrderExecutionRequestBody()
            ' The Date, including its Kind, is handed to the body as is. No conversion to or from
            ' UTC happens here, so callers should pass values of a consistent Kind across calls.
            inValue.Body.dOrderDate = dOrderDate
            inValue.Body.nCustNum = nCustNum
            ' sBroker precedes sKey. SetOrderExecutionByProduct and its Ex form keep this prefix
            ' and add fields just before sKey, so a call moved between them needs the extra
            ' Strings inserted before the key.
            inValue.Body.sBroker = sBroker
            inValue.Body.sKey = sKey
            Dim retVal As DaldeVex.GaltaTo.SetOrderExecutionResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).SetOrderExecution(inValue)
            Return retVal.Body.SetOrderExecutionResult
        End Function
        
        ''' <summary>
        ''' Like every message form here, this one does no packing or unpacking; the request must
        ''' already be complete when it arrives.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function SetOrderExecutionByProduct(ByVal request As DaldeVex.GaltaTo.SetOrderExecutionByProductRequest) As DaldeVex.GaltaTo.SetOrderExecutionByProductResponse Implements DaldeVex.GaltaTo.GaltaToSoap.SetOrderExecutionByProduct
            Return MyBase.Channel.SetOrderExecutionByProduct(request)
        End Function
        
        ''' <summary>
        ''' This is the same as SetOrderExecution, with sProduct added before sKey.
        ''' </summary>
        Public Function SetOrderExecutionByProduct(ByVal dOrderDate As Date, ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sProduct As String, ByVal sKey As String) As Boolean
            Dim inValue As DaldeVex.GaltaTo.SetOrderExecutionByProductRequest = New DaldeVex.GaltaTo.SetOrderExecutionByProductRequest()
            inValue.Body = New DaldeVex.GaltaTo.SetOrderExecutionByProductRequestBody()
            inValue.Body.dOrderDate = dOrderDate
            inValue.Body.nCustNum = nCustNum
            inValue.Body.sBroker = sBroker
            ' sProduct is the only field that differs from SetOrderExecution. It is sent as given,
            ' and Nothing or an empty String is not rejected here.
            inValue.Body.sProduct = sProduct
            inValue.Body.sKey = sKey
            Dim retVal As DaldeVex.GaltaTo.SetOrderExecutionByProductResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).SetOrderExecutionByProduct(inValue)
            Return retVal.Body.SetOrderExecutionByProductResult
        End Function
        
        ''' <summary>
        ''' The Ex request type differs from the non-Ex one, so a prepared
        ''' SetOrderExecutionByProductRequest cannot be passed here.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function SetOrderExecutionByProductEx(ByVal request As DaldeVex.GaltaTo.SetOrderExecutionByProductExRequest) As DaldeVex.GaltaTo.SetOrderExecutionByProductExResponse Implements DaldeVex.GaltaTo.GaltaToSoap.SetOrderExecutionByProductEx
            Return MyBase.Channel.SetOrderExecutionByProductEx(request)
        End Function
        
        ''' <summary>
        ''' This is the same as SetOrderExecutionByProduct, with sAccount added before sKey.
        ''' </summary>
        Public Function SetOrderExecutionByProductEx(ByVal dOrderDate As Date, ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sProduct As String, ByVal sAccount As String, ByVal sKey As String) As Boolean
            Dim inValue As DaldeVex.GaltaTo.SetOrderExecutionByProductExRequest = New DaldeVex.GaltaTo.SetOrderExecutionByProductExRequest()
            inValue.Body = New DaldeVex.GaltaTo.SetOrderExecutionByProductExRequestBody()
            inValue.Body.dOrderDate = dOrderDate
            inValue.Body.nCustNum = nCustNum
            inValue.Body.sBroker = sBroker
            inValue.Body.sProduct = sProduct
            ' sAccount sits between sProduct and sKey. Passing five Strings where six are expected
            ' fails to compile, but passing the account where the product belongs does not.
            inValue.Body.sAccount = sAccount
            inValue.Body.sKey = sKey
            Dim retVal As DaldeVex.GaltaTo.SetOrderExecutionByProductExResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).SetOrderExecutionByProductEx(inValue)
            Return retVal.Body.SetOrderExecutionByProductExResult
        End Function
        
        ''' <summary>
        ''' Code that already holds a SavePositionRequest, for example one kept from an earlier
        ''' call, can resend it here without unpacking its thirteen fields.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function SavePosition(ByVal request As DaldeVex.GaltaTo.SavePositionRequest) As DaldeVex.GaltaTo.SavePositionResponse Implements DaldeVex.GaltaTo.GaltaToSoap.SavePosition
            Return MyBase.Channel.SavePosition(request)
        End Function
        
        ''' <summary>
        ''' dEntryDate and dExitDate are adjacent, and so are dEntryPrice, dExitPrice and
        ''' dRealizedPL. A swap within either group compiles. nSymbolType is Short: an Integer needs
        ''' CShort under Option Strict, and CShort throws OverflowException outside -32768 to 32767.
        ''' </summary>
        Public Function SavePosition(ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As Short, ByVal dEntryDate As Date, ByVal dExitDate As Date, ByVal dEntryPrice As Double, ByVal dExitPrice As Double, ByVal dRealizedPL As Double, ByVal sKey As String) As Boolean
            Dim inValue As DaldeVex.GaltaTo.SavePositionRequest = New DaldeVex.GaltaTo.SavePositionRequest()
            inValue.Body = New DaldeVex.GaltaTo.SavePositionRequestBody()
            ' The thirteen fields are copied into the body one to one in parameter order. Nothing
            ' is computed here from them, so the body holds exactly what the caller passed.
            inValue.Body.nCustNum = nCustNum
            inValue.Body.sBroker = sBroker
            inValue.Body.sAccountName = sAccountName
            inValue.Body.sSymbol = sSymbol
            inValue.Body.sCountry = sCountry
            inValue.Body.sExchange = sExchange
            ' nSymbolType arrives already a Short, so any range problem surfaced earlier at the
            ' caller's conversion. For example, CShort(40000) throws OverflowException before this
            ' method is entered.
            inValue.Body.nSymbolType = nSymbolType
            ' The entry and exit dates are not compared here. An exit date earlier than the entry
            ' date, or one left at Date.MinValue, goes out unchanged.
            inValue.Body.dEntryDate = dEntryDate
            inValue.Body.dExitDate = dExitDate
            inValue.Body.dEntryPrice = dEntryPrice
            inValue.Body.dExitPrice = dExitPrice
            ' dRealizedPL is not derived from the prices. For example, an entry of 10.0 and an
            ' exit of 12.0 with a realized P&L of 0 are all sent as given.
            inValue.Body.dRealizedPL = dRealizedPL
            inValue.Body.sKey = sKey
            Dim retVal As DaldeVex.GaltaTo.SavePositionResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).SavePosition(inValue)
            ' The Boolean result is returned directly. No argument is ByRef, so the caller learns
            ' nothing else from the reply.
            Return retVal.Body.SavePositionResult
        End Function
        
        ''' <summary>
        ''' This form takes the request whole, so its sixteen fields can be filled by name on the
        ''' body rather than by position, which avoids the swapped-argument risk of the overload
        ''' below.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function SavePositionTransaction(ByVal request As DaldeVex.GaltaTo.SavePositionTransactionRequest) As DaldeVex.GaltaTo.SavePositionTransactionResponse Implements DaldeVex.GaltaTo.GaltaToSoap.SavePositionTransaction
            Return MyBase.Channel.SavePositionTransaction(request)
        End Function
        
        ''' <summary>
        ''' Here nOrderAction comes before nOrderType, which is the reverse of the
        ''' EliteTraderSaveOrder methods. Both are Short, so a swapped call still compiles.
        ''' fQuantity is a Single, which holds whole numbers exactly only up to 16777216; for
        ''' example, 16777217 is stored as 16777216. A Double needs CSng under Option Strict.
        ''' dTotalAmount is sent as given and is not worked out here from price, quantity or
        ''' commission.
        ''' </summary>
        Public Function SavePositionTransaction(ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As Short, ByVal dEntryDate As Date, ByVal dTransDate As Date, ByVal nOrderAction As Short, ByVal nOrderType As Short, ByVal fQuantity As Single, ByVal dPrice As Double, ByVal dCommission As Double, ByVal dTotalAmount As Double, ByVal sKey As String) As Boolean
            Dim inValue As DaldeVex.GaltaTo.SavePositionTransactionRequest = New DaldeVex.GaltaTo.SavePositionTransactionRequest()
            inValue.Body = New DaldeVex.GaltaTo.SavePositionTransactionRequestBody()
            inValue.Body.nCustNum = nCustNum
            inValue.Body.sBroker = sBroker
            inValue.Body.sAccountName = sAccountName
            inValue.Body.sSymbol = sSymbol
            inValue.Body.sCountry = sCountry
            inValue.Body.sExchange = sExchange
            inValue.Body.nSymbolType = nSymbolType
            inValue.Body.dEntryDate = dEntryDate
            ' dEntryDate and dTransDate are adjacent Dates, so a swap compiles. Neither is checked
            ' against the other here.
            inValue.Body.dTransDate = dTransDate
            inValue.Body.nOrderAction = nOrderAction
            inValue.Body.nOrderType = nOrderType
            ' The Single already holds the rounded value. For example, a quantity of 0.1 is stored
            ' as about 0.100000001, and that is what gets sent.
            inValue.Body.fQuantity = fQuantity
            inValue.Body.dPrice = dPrice
            ' dPrice, dCommission and dTotalAmount are three adjacent Doubles. Passing them in the
            ' wrong order compiles and sends each value into the wrong field.
            inValue.Body.dCommission = dCommission
            inValue.Body.dTotalAmount = dTotalAmount
            inValue.Body.sKey = sKey
            Dim retVal As DaldeVex.GaltaTo.SavePositionTransactionResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).SavePositionTransaction(inValue)
            Return retVal.Body.SavePositionTransactionResult
        End Function
        
        ''' <summary>
        ''' The response object gives the caller every reply field at once, which avoids the ByRef
        ''' round trip used by the overload below.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetCustInfo(ByVal request As DaldeVex.GaltaTo.GetCustInfoRequest) As DaldeVex.GaltaTo.GetCustInfoResponse Implements DaldeVex.GaltaTo.GaltaToSoap.GetCustInfo
            Return MyBase.Channel.GetCustInfo(request)
        End Function
        
        ''' <summary>
        ''' nCustNum and sName are ByRef, so their incoming values go out with the request before
        ''' being overwritten. The ByRef values are copied back even when GetCustInfoResult is
        ''' False.
        ''' </summary>
        Public Function GetCustInfo(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByRef nCustNum As Integer, ByRef sName As String, ByRef asCDKeys As DaldeVex.GaltaTo.ArrayOfString, ByVal sKey As String) As Boolean
            Dim inValue As DaldeVex.GaltaTo.GetCustInfoRequest = New DaldeVex.GaltaTo.GetCustInfoRequest()
            inValue.Body = New DaldeVex.GaltaTo.GetCustInfoRequestBody()
            inValue.Body.sDalrizaID = sDalrizaID
            inValue.Body.sDalrizaPW = sDalrizaPW
            ' nCustNum goes out with whatever the caller holds, 0 for a freshly declared Integer,
            ' and is overwritten below from the reply.
            inValue.Body.nCustNum = nCustNum
            inValue.Body.sName = sName
            ' asCDKeys is sent too, so a caller reusing an array from an earlier call sends its
            ' old contents along with the request.
            inValue.Body.asCDKeys = asCDKeys
            inValue.Body.sKey = sKey
            Dim retVal As DaldeVex.GaltaTo.GetCustInfoResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).GetCustInfo(inValue)
            nCustNum = retVal.Body.nCustNum
            sName = retVal.Body.sName
            ' asCDKeys is replaced by the reply's reference. This method does not substitute an
            ' empty list for Nothing, so check it before iterating.
            asCDKeys = retVal.Body.asCDKeys
            Return retVal.Body.GetCustInfoResult
        End Function
        
        ''' <summary>
        ''' Returns the GetCustInfoExResponse whole; its body holds the five reply fields that the
        ''' overload below copies into ByRef arguments.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetCustInfoEx(ByVal request As DaldeVex.GaltaTo.GetCustInfoExRequest) As DaldeVex.GaltaTo.GetCustInfoExResponse Implements DaldeVex.GaltaTo.GaltaToSoap.GetCustInfoEx
            Return MyBase.Channel.GetCustInfoEx(request)
        End Function
        
        ''' <summary>
        ''' sPassword is ByVal, but sDalrizaPW is ByRef: whatever it holds on entry is sent, and
        ''' then it is replaced by the reply's value. nCustNum, bGXTrader, sName and asCDKeys follow
        ''' the same round trip.
        ''' </summary>
        Public Function GetCustInfoEx(ByVal sDalrizaID As String, ByVal sPassword As String, ByRef nCustNum As Integer, ByRef bGXTrader As Boolean, ByRef sDalrizaPW As String, ByRef sName As String, ByRef asCDKeys As DaldeVex.GaltaTo.ArrayOfString, ByVal sKey As String) As Boolean
            Dim inValue As DaldeVex.GaltaTo.GetCustInfoExRequest = New DaldeVex.GaltaTo.GetCustInfoExRequest()
            inValue.Body = New DaldeVex.GaltaTo.GetCustInfoExRequestBody()
            inValue.Body.sDalrizaID = sDalrizaID
            inValue.Body.sPassword = sPassword
            inValue.Body.nCustNum = nCustNum
            ' bGXTrader is sent with the caller's current value, False for a fresh Boolean, and is
            ' overwritten from the reply below like the other ByRef values.
            inValue.Body.bGXTrader = bGXTrader
            inValue.Body.sDalrizaPW = sDalrizaPW
            inValue.Body.sName = sName
            inValue.Body.asCDKeys = asCDKeys
            inValue.Body.sKey = sKey
            Dim retVal As DaldeVex.GaltaTo.GetCustInfoExResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).GetCustInfoEx(inValue)
            ' Once the call returns, these five lines are plain reads from the reply body. If the
            ' call throws, none of the five ByRef arguments is touched, so they keep what the
            ' caller passed.
            nCustNum = retVal.Body.nCustNum
            bGXTrader = retVal.Body.bGXTrader
            sDalrizaPW = retVal.Body.sDalrizaPW
            sName = retVal.Body.sName
            asCDKeys = retVal.Body.asCDKeys
            Return retVal.Body.GetCustInfoExResult
        End Function
        
        ''' <summary>
        ''' The response body carries both the Integer result and the anItemCodes array; this form
        ''' leaves both inside it.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetRegList(ByVal request As DaldeVex.GaltaTo.GetRegListRequest) As DaldeVex.GaltaTo.GetRegListResponse Implements DaldeVex.GaltaTo.GaltaToSoap.GetRegList
            Return MyBase.Channel.GetRegList(request)
        End Function
        
        ''' <summary>
        ''' anItemCodes is sent and then replaced. The Integer result is returned independently of
        ''' it.
        ''' </summary>
        Public Function GetRegList(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByRef anItemCodes As DaldeVex.GaltaTo.ArrayOfInt, ByVal sKey As String) As Integer
            Dim inValue As DaldeVex.GaltaTo.GetRegListRequest = New DaldeVex.GaltaTo.GetRegListRequest()
            inValue.Body = New DaldeVex.GaltaTo.GetRegListRequestBody()
            inValue.Body.sDalrizaID = sDalrizaID
            inValue.Body.sDalrizaPW = sDalrizaPW
            ' anItemCodes goes out with its incoming contents. Passing Nothing places Nothing in
            ' the body.
            inValue.Body.anItemCodes = anItemCodes
            inValue.Body.sKey = sKey
            Dim retVal As DaldeVex.GaltaTo.GetRegListResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).GetRegList(inValue)
            anItemCodes = retVal.Body.anItemCodes
            ' The Integer result and the anItemCodes array are separate reply fields. For example,
            ' a result of 3 is not checked against the number of codes returned.
            Return retVal.Body.GetRegListResult
        End Function
        
        ''' <summary>
        ''' This form leaves the returned key inside the response body instead of writing it into a
        ''' caller's variable.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetBrokerageKey(ByVal request As DaldeVex.GaltaTo.GetBrokerageKeyRequest) As DaldeVex.GaltaTo.GetBrokerageKeyResponse Implements DaldeVex.GaltaTo.GaltaToSoap.GetBrokerageKey
            Return MyBase.Channel.GetBrokerageKey(request)
        End Function
        
        ''' <summary>
        ''' sBrokerageKey is ByRef: its incoming value is sent, and then it is replaced by the
        ''' reply's value, even when the result is False.
        ''' </summary>
        Public Function GetBrokerageKey(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByRef sBrokerageKey As String, ByVal sKey As String) As Boolean
            Dim inValue As DaldeVex.GaltaTo.GetBrokerageKeyRequest = New DaldeVex.GaltaTo.GetBrokerageKeyRequest()
            inValue.Body = New DaldeVex.GaltaTo.GetBrokerageKeyRequestBody()
            inValue.Body.sDalrizaID = sDalrizaID
            inValue.Body.sDalrizaPW = sDalrizaPW
            ' sBrokerageKey's incoming value is sent along. A caller that holds a key from an
            ' earlier call sends it back to the service before it is replaced.
            inValue.Body.sBrokerageKey = sBrokerageKey
            inValue.Body.sKey = sKey
            Dim retVal As DaldeVex.GaltaTo.GetBrokerageKeyResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).GetBrokerageKey(inValue)
            sBrokerageKey = retVal.Body.sBrokerageKey
            Return retVal.Body.GetBrokerageKeyResult
        End Function
        
        ''' <summary>
        ''' Code that already holds a CurrentClubMemberRequest can send it here; the overload below
        ''' always builds a new one.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function CurrentClubMember(ByVal request As DaldeVex.GaltaTo.CurrentClubMemberRequest) As DaldeVex.GaltaTo.CurrentClubMemberResponse Implements DaldeVex.GaltaTo.GaltaToSoap.CurrentClubMember
            Return MyBase.Channel.CurrentClubMember(request)
        End Function
        
        ''' <summary>
        ''' Sends the two credential Strings with sKey and returns the reply's Boolean. No argument
        ''' is ByRef, so nothing else comes back. All three parameters are String, so their order is
        ''' kept only by position.
        ''' </summary>
        Public Function CurrentClubMember(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sKey As String) As Boolean
            Dim inValue As DaldeVex.GaltaTo.CurrentClubMemberRequest = New DaldeVex.GaltaTo.CurrentClubMemberRequest()
            inValue.Body = New DaldeVex.GaltaTo.CurrentClubMemberRequestBody()
            inValue.Body.sDalrizaID = sDalrizaID
            inValue.Body.sDalrizaPW = sDalrizaPW
            inValue.Body.sKey = sKey
            Dim retVal As DaldeVex.GaltaTo.CurrentClubMemberResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).CurrentClubMember(inValue)
            Return retVal.Body.CurrentClubMemberResult
        End Function
        
        ''' <summary>
        ''' Returns the response whole, so a caller can read NClubServerEnabledResult from its body
        ''' directly.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function NClubServerEnabled(ByVal request As DaldeVex.GaltaTo.NClubServerEnabledRequest) As DaldeVex.GaltaTo.NClubServerEnabledResponse Implements DaldeVex.GaltaTo.GaltaToSoap.NClubServerEnabled
            Return MyBase.Channel.NClubServerEnabled(request)
        End Function
        
        ''' <summary>
        ''' nCustNum comes first here, ahead of sDalrizaID.
        ''' </summary>
        Public Function NClubServerEnabled(ByVal nCustNum As Integer, ByVal sDalrizaID As String, ByVal sKey As String) As Boolean
            Dim inValue As DaldeVex.GaltaTo.NClubServerEnabledRequest = New DaldeVex.GaltaTo.NClubServerEnabledRequest()
            inValue.Body = New DaldeVex.GaltaTo.NClubServerEnabledRequestBody()
            ' nCustNum and sDalrizaID are both sent. Neither is derived from the other here, and
            ' nothing checks that they agree.
            inValue.Body.nCustNum = nCustNum
            inValue.Body.sDalrizaID = sDalrizaID
            inValue.Body.sKey = sKey
            Dim retVal As DaldeVex.GaltaTo.NClubServerEnabledResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).NClubServerEnabled(inValue)
            Return retVal.Body.NClubServerEnabledResult
        End Function
        
        ''' <summary>
        ''' Advanced hides this form from the default IntelliSense list. It still sends whatever
        ''' SendEmailRequest it is given, with no field checks.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function SendEmail(ByVal request As DaldeVex.GaltaTo.SendEmailRequest) As DaldeVex.GaltaTo.SendEmailResponse Implements DaldeVex.GaltaTo.GaltaToSoap.SendEmail
            Return MyBase.Channel.SendEmail(request)
        End Function
        
        ''' <summary>
        ''' Six Strings in a row (from, from name, to, to name, subject, body) can be swapped
        ''' without a compile error.
        ''' </summary>
        Public Function SendEmail(ByVal nCustNum As Integer, ByVal sFrom As String, ByVal sFromName As String, ByVal sTo As String, ByVal sToName As String, ByVal sSubject As String, ByVal sBody As String, ByVal bHighPriority As Boolean, ByVal sKey As String) As Boolean
            Dim inValue As DaldeVex.GaltaTo.SendEmailRequest = New DaldeVex.GaltaTo.SendEmailRequest()
            inValue.Body = New DaldeVex.GaltaTo.SendEmailRequestBody()
            inValue.Body.nCustNum = nCustNum
            inValue.Body.sFrom = sFrom
            inValue.Body.sFromName = sFromName
            ' sFrom and sTo are not validated as addresses here. A malformed value reaches the
            ' service exactly as given.
            inValue.Body.sTo = sTo
            inValue.Body.sToName = sToName
            inValue.Body.sSubject = sSubject
            inValue.Body.sBody = sBody
            ' bHighPriority is the only non-String among the message fields, placed between sBody
            ' and sKey. A String misplaced into it fails to compile in a file with Option Strict
            ' On, while misplacing among the six Strings before it does not.
            inValue.Body.bHighPriority = bHighPriority
            inValue.Body.sKey = sKey
            Dim retVal As DaldeVex.GaltaTo.SendEmailResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).SendEmail(inValue)
            Return retVal.Body.SendEmailResult
        End Function
        
        ''' <summary>
        ''' Unlike the Sub overload below, this form returns the response object, so a caller that
        ''' wants to inspect the reply can use it.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function SetOmniDataStatus(ByVal request As DaldeVex.GaltaTo.SetOmniDataStatusRequest) As DaldeVex.GaltaTo.SetOmniDataStatusResponse Implements DaldeVex.GaltaTo.GaltaToSoap.SetOmniDataStatus
            Return MyBase.Channel.SetOmniDataStatus(request)
        End Function
        
        ''' <summary>
        ''' This is a Sub, so the reply is dropped after it arrives. The call still blocks until
        ''' then, and a failure still throws.
        ''' </summary>
        Public Sub SetOmniDataStatus(ByVal sServiceType As String, ByVal nStatus As Short, ByVal sDescription As String, ByVal sKey As String)
            Dim inValue As DaldeVex.GaltaTo.SetOmniDataStatusRequest = New DaldeVex.GaltaTo.SetOmniDataStatusRequest()
            inValue.Body = New DaldeVex.GaltaTo.SetOmniDataStatusRequestBody()
            inValue.Body.sServiceType = sServiceType
            ' nStatus is a Short. A caller converting an Integer such as 70000 with CShort gets
            ' OverflowException before reaching this line.
            inValue.Body.nStatus = nStatus
            inValue.Body.sDescription = sDescription
            inValue.Body.sKey = sKey
            ' A SOAP fault from the service surfaces here as FaultException, a transport failure
            ' as CommunicationException and a timeout as TimeoutException. Each leaves the Sub
            ' before it returns.
            Dim retVal As DaldeVex.GaltaTo.SetOmniDataStatusResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).SetOmniDataStatus(inValue)
        End Sub
        
        ''' <summary>
        ''' Takes a fully built LoginUserRequest, so its thirteen String fields can be set by name
        ''' on the body instead of by position.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function LoginUser(ByVal request As DaldeVex.GaltaTo.LoginUserRequest) As DaldeVex.GaltaTo.LoginUserResponse Implements DaldeVex.GaltaTo.GaltaToSoap.LoginUser
            Return MyBase.Channel.LoginUser(request)
        End Function
        
        ''' <summary>
        ''' All thirteen parameters are String, so an argument in the wrong position compiles. The
        ''' result is a Date, a value type, so it is never Nothing.
        ''' </summary>
        Public Function LoginUser(ByVal sProvider As String, ByVal sUserId As String, ByVal sServiceType As String, ByVal sProduct As String, ByVal sProductVersion As String, ByVal sAPIVersion As String, ByVal sOSVersion As String, ByVal sComputerId As String, ByVal sStreamServer As String, ByVal sHistoryServer As String, ByVal sCompositeServer As String, ByVal sMisc As String, ByVal sKey As String) As Date
            Dim inValue As DaldeVex.GaltaTo.LoginUserRequest = New DaldeVex.GaltaTo.LoginUserRequest()
            inValue.Body = New DaldeVex.GaltaTo.LoginUserRequestBody()
            ' Thirteen Strings fill the body strictly by position. Named arguments such as
            ' sComputerId:=value at the call site keep them straight.
            inValue.Body.sProvider = sProvider
            inValue.Body.sUserId = sUserId
            inValue.Body.sServiceType = sServiceType
            inValue.Body.sProduct = sProduct
            inValue.Body.sProductVersion = sProductVersion
            inValue.Body.sAPIVersion = sAPIVersion
            inValue.Body.sOSVersion = sOSVersion
            inValue.Body.sComputerId = sComputerId
            inValue.Body.sStreamServer = sStreamServer
            inValue.Body.sHistoryServer = sHistoryServer
            inValue.Body.sCompositeServer = sCompositeServer
            inValue.Body.sMisc = sMisc
            inValue.Body.sKey = sKey
            Dim retVal As DaldeVex.GaltaTo.LoginUserResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).LoginUser(inValue)
            ' If the reply body never sets this field, it holds the Date default, Date.MinValue.
            ' Compare against that before treating the result as a real time.
            Return retVal.Body.LoginUserResult
        End Function
        
        ''' <summary>
        ''' This form returns the response object even though the overload below discards it.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function LogoutUser(ByVal request As DaldeVex.GaltaTo.LogoutUserRequest) As DaldeVex.GaltaTo.LogoutUserResponse Implements DaldeVex.GaltaTo.GaltaToSoap.LogoutUser
            Return MyBase.Channel.LogoutUser(request)
        End Function
        
        ''' <summary>
        ''' The three ArrayOfShort arguments are sent as given and are not checked here against
        ''' nNumSymbols. Nothing comes back to the caller.
        ''' </summary>
        Public Sub LogoutUser(ByVal sProvider As String, ByVal sUserId As String, ByVal dLoginDate As Date, ByVal nNumSymbols As Integer, ByVal anSymbolTypes As DaldeVex.GaltaTo.ArrayOfShort, ByVal anPeriodicities As DaldeVex.GaltaTo.ArrayOfShort, ByVal anCompressions As DaldeVex.GaltaTo.ArrayOfShort, ByVal sKey As String)
            Dim inValue As DaldeVex.GaltaTo.LogoutUserRequest = New DaldeVex.GaltaTo.LogoutUserRequest()
            inValue.Body = New DaldeVex.GaltaTo.LogoutUserRequestBody()
            inValue.Body.sProvider = sProvider
            inValue.Body.sUserId = sUserId
            ' dLoginDate is sent as given. This class keeps no record of an earlier LoginUser call
            ' to fill it in, so the caller must supply it.
            inValue.Body.dLoginDate = dLoginDate
            ' nNumSymbols travels beside the arrays. For example, 3 with three arrays of two items
            ' each is sent exactly so.
            inValue.Body.nNumSymbols = nNumSymbols
            inValue.Body.anSymbolTypes = anSymbolTypes
            inValue.Body.anPeriodicities = anPeriodicities
            inValue.Body.anCompressions = anCompressions
            inValue.Body.sKey = sKey
            ' The reply is received before the Sub ends, so a failed logout throws here rather
            ' than being lost.
            Dim retVal As DaldeVex.GaltaTo.LogoutUserResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).LogoutUser(inValue)
        End Sub
        
        ''' <summary>
        ''' Both lists come back inside the response body here; nothing is copied into caller
        ''' variables.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetOmniDataSettings(ByVal request As DaldeVex.GaltaTo.GetOmniDataSettingsRequest) As DaldeVex.GaltaTo.GetOmniDataSettingsResponse Implements DaldeVex.GaltaTo.GaltaToSoap.GetOmniDataSettings
            Return MyBase.Channel.GetOmniDataSettings(request)
        End Function
        
        ''' <summary>
        ''' asItems and asValues are sent in and replaced as two separate lists. This method does
        ''' not compare their lengths. The Integer result is returned independently of them.
        ''' </summary>
        Public Function GetOmniDataSettings(ByRef asItems As DaldeVex.GaltaTo.ArrayOfString, ByRef asValues As DaldeVex.GaltaTo.ArrayOfString, ByVal sKey As String) As Integer
            Dim inValue As DaldeVex.GaltaTo.GetOmniDataSettingsRequest = New DaldeVex.GaltaTo.GetOmniDataSettingsRequest()
            inValue.Body = New DaldeVex.GaltaTo.GetOmniDataSettingsRequestBody()
            ' asItems and asValues both go out with their incoming contents. Passing Nothing for
            ' either places Nothing in the body.
            inValue.Body.asItems = asItems
            inValue.Body.asValues = asValues
            inValue.Body.sKey = sKey
            Dim retVal As DaldeVex.GaltaTo.GetOmniDataSettingsResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).GetOmniDataSettings(inValue)
            ' The two lists are replaced one after the other from the same reply. For example,
            ' five items and four values come back as given, so check both counts before pairing
            ' them by index.
            asItems = retVal.Body.asItems
            asValues = retVal.Body.asValues
            ' The Integer result is a separate reply field and is not compared here with either
            ' list's length.
            Return retVal.Body.GetOmniDataSettingsResult
        End Function
        
        ''' <summary>
        ''' The V2 request type differs from the plain one, so a GetOmniDataSettingsRequest cannot
        ''' be passed here.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetOmniDataSettingsV2(ByVal request As DaldeVex.GaltaTo.GetOmniDataSettingsV2Request) As DaldeVex.GaltaTo.GetOmniDataSettingsV2Response Implements DaldeVex.GaltaTo.GaltaToSoap.GetOmniDataSettingsV2
            Return MyBase.Channel.GetOmniDataSettingsV2(request)
        End Function
        
        ''' <summary>
        ''' This is the same as GetOmniDataSettings, with nCustNum sent first.
        ''' </summary>
        Public Function GetOmniDataSettingsV2(ByVal nCustNum As Integer, ByRef asItems As DaldeVex.GaltaTo.ArrayOfString, ByRef asValues As DaldeVex.GaltaTo.ArrayOfString, ByVal sKey As String) As Integer
            Dim inValue As DaldeVex.GaltaTo.GetOmniDataSettingsV2Request = New DaldeVex.GaltaTo.GetOmniDataSettingsV2Request()
            inValue.Body = New DaldeVex.GaltaTo.GetOmniDataSettingsV2RequestBody()
            inValue.Body.nCustNum = nCustNum
            inValue.Body.asItems = asItems
            inValue.Body.asValues = asValues
            inValue.Body.sKey = sKey
            Dim retVal As DaldeVex.GaltaTo.GetOmniDataSettingsV2Response = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).GetOmniDataSettingsV2(inValue)
            ' Each copy-back replaces the caller's reference outright. Arrays from an earlier call
            ' that the caller still holds elsewhere are left untouched.
            asItems = retVal.Body.asItems
            asValues = retVal.Body.asValues
            Return retVal.Body.GetOmniDataSettingsV2Result
        End Function
        
        ''' <summary>
        ''' All seven reply values stay inside the response body in this form; the overload below
        ''' spreads them across ByRef arguments.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetOmniDataCorrections(ByVal request As DaldeVex.GaltaTo.GetOmniDataCorrectionsRequest) As DaldeVex.GaltaTo.GetOmniDataCorrectionsResponse Implements DaldeVex.GaltaTo.GaltaToSoap.GetOmniDataCorrections
            Return MyBase.Channel.GetOmniDataCorrections(request)
        End Function
        
        ''' <summary>
        ''' dMostRecentPostedDate is sent in and replaced by the reply. A Date that was never set
        ''' holds Date.MinValue, and that value is what goes out. The six arrays come back as
        ''' separate lists, and this method does not compare their lengths.
        ''' </summary>
        Public Function GetOmniDataCorrections(ByVal dSinceDate As Date, ByRef dMostRecentPostedDate As Date, ByRef asCountry As DaldeVex.GaltaTo.ArrayOfString, ByRef asExchange As DaldeVex.GaltaTo.ArrayOfString, ByRef anSymbolType As DaldeVex.GaltaTo.ArrayOfShort, ByRef asSymbol As DaldeVex.GaltaTo.ArrayOfString, ByRef anPeriodicity As DaldeVex.GaltaTo.ArrayOfShort, ByRef anCompression As DaldeVex.GaltaTo.ArrayOfShort, ByVal sKey As String) As Integer
            Dim inValue As DaldeVex.GaltaTo.GetOmniDataCorrectionsRequest = New DaldeVex.GaltaTo.GetOmniDataCorrectionsRequest()
            inValue.Body = New DaldeVex.GaltaTo.GetOmniDataCorrectionsRequestBody()
            ' dSinceDate is ByVal and only sent. dMostRecentPostedDate on the next line is the one
            ' that comes back.
            inValue.Body.dSinceDate = dSinceDate
            inValue.Body.dMostRecentPostedDate = dMostRecentPostedDate
            inValue.Body.asCountry = asCountry
            inValue.Body.asExchange = asExchange
            inValue.Body.anSymbolType = anSymbolType
            inValue.Body.asSymbol = asSymbol
            inValue.Body.anPeriodicity = anPeriodicity
            inValue.Body.anCompression = anCompression
            inValue.Body.sKey = sKey
            ' After this call returns, the seven copy-backs below are plain reads from the reply
            ' body. If the call throws, every ByRef argument keeps what the caller passed in.
            Dim retVal As DaldeVex.GaltaTo.GetOmniDataCorrectionsResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).GetOmniDataCorrections(inValue)
            dMostRecentPostedDate = retVal.Body.dMostRecentPostedDate
            asCountry = retVal.Body.asCountry
            asExchange = retVal.Body.asExchange
            anSymbolType = retVal.Body.anSymbolType
            asSymbol = retVal.Body.asSymbol
            anPeriodicity = retVal.Body.anPeriodicity
            anCompression = retVal.Body.anCompression
            ' The Integer result is returned separately from the six arrays. For example, a result
            ' of 2 with arrays of four items each goes back to the caller unchanged.
            Return retVal.Body.GetOmniDataCorrectionsResult
        End Function
        
        ''' <summary>
        ''' Returns the response object with its four arrays, dates and error text still inside the
        ''' body.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetEarningsCalendar(ByVal request As DaldeVex.GaltaTo.GetEarningsCalendarRequest) As DaldeVex.GaltaTo.GetEarningsCalendarResponse Implements DaldeVex.GaltaTo.GaltaToSoap.GetEarningsCalendar
            Return MyBase.Channel.GetEarningsCalendar(request)
        End Function
        
        ''' <summary>
        ''' Here sKey is the second argument rather than the last. The four arrays, dLastPostDate
        ''' and sErrorMsg are all sent in and replaced, even when the result is False.
        ''' </summary>
        Public Function GetEarningsCalendar(ByVal nCustNum As Integer, ByVal sKey As String, ByVal dSinceDate As Date, ByRef asSymbol As DaldeVex.GaltaTo.ArrayOfString, ByRef adDatePosted As DaldeVex.GaltaTo.ArrayOfDateTime, ByRef adExpectedReportDate As DaldeVex.GaltaTo.ArrayOfDateTime, ByRef afConsensusEstimate As DaldeVex.GaltaTo.ArrayOfFloat, ByRef dLastPostDate As Date, ByRef sErrorMsg As String) As Boolean
            Dim inValue As DaldeVex.GaltaTo.GetEarningsCalendarRequest = New DaldeVex.GaltaTo.GetEarningsCalendarRequest()
            inValue.Body = New DaldeVex.GaltaTo.GetEarningsCalendarRequestBody()
            inValue.Body.nCustNum = nCustNum
            ' sKey fills the body's sKey field just as it does elsewhere. Only its parameter
            ' position differs from most calls in this class.
            inValue.Body.sKey = sKey
            inValue.Body.dSinceDate = dSinceDate
            inValue.Body.asSymbol = asSymbol
            inValue.Body.adDatePosted = adDatePosted
            inValue.Body.adExpectedReportDate = adExpectedReportDate
            ' afConsensusEstimate is an ArrayOfFloat. It and the other three arrays are copied
            ' back separately below, and their lengths are not compared here.
            inValue.Body.afConsensusEstimate = afConsensusEstimate
            inValue.Body.dLastPostDate = dLastPostDate
            inValue.Body.sErrorMsg = sErrorMsg
            Dim retVal As DaldeVex.GaltaTo.GetEarningsCalendarResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).GetEarningsCalendar(inValue)
            asSymbol = retVal.Body.asSymbol
            adDatePosted = retVal.Body.adDatePosted
            adExpectedReportDate = retVal.Body.adExpectedReportDate
            afConsensusEstimate = retVal.Body.afConsensusEstimate
            dLastPostDate = retVal.Body.dLastPostDate
            ' sErrorMsg is replaced from the reply like the arrays. A caller reusing the variable
            ' sees the reply's text, even when that is Nothing or empty.
            sErrorMsg = retVal.Body.sErrorMsg
            Return retVal.Body.GetEarningsCalendarResult
        End Function
        
        ''' <summary>
        ''' Takes the EliteTraderNewStrategyRequest whole; its sError field is read from the
        ''' response body by the caller rather than copied back.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EliteTraderNewStrategy(ByVal request As DaldeVex.GaltaTo.EliteTraderNewStrategyRequest) As DaldeVex.GaltaTo.EliteTraderNewStrategyResponse Implements DaldeVex.GaltaTo.GaltaToSoap.EliteTraderNewStrategy
            Return MyBase.Channel.EliteTraderNewStrategy(request)
        End Function
        
        ''' <summary>
        ''' sError is sent in and replaced after the reply, whatever the Boolean result.
        ''' </summary>
        Public Function EliteTraderNewStrategy(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sStrategyName As String, ByRef sError As String) As Boolean
            Dim inValue As DaldeVex.GaltaTo.EliteTraderNewStrategyRequest = New DaldeVex.GaltaTo.EliteTraderNewStrategyRequest()
            inValue.Body = New DaldeVex.GaltaTo.EliteTraderNewStrategyRequestBody()
            inValue.Body.sDalrizaID = sDalrizaID
            inValue.Body.sDalrizaPW = sDalrizaPW
            inValue.Body.sStrategyName = sStrategyName
            ' sError goes out with its incoming text. Clearing the variable before the call keeps
            ' an old message from an earlier call out of the request.
            inValue.Body.sError = sError
            Dim retVal As DaldeVex.GaltaTo.EliteTraderNewStrategyResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).EliteTraderNewStrategy(inValue)
            sError = retVal.Body.sError
            ' The Boolean result and sError are independent reply fields. This method does not set
            ' sError itself when the result is False.
            Return retVal.Body.EliteTraderNewStrategyResult
        End Function
        
        ''' <summary>
        ''' The count, both arrays and the error text all stay inside the response body in this
        ''' form.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EliteTraderGetStrategyNames(ByVal request As DaldeVex.GaltaTo.EliteTraderGetStrategyNamesRequest) As DaldeVex.GaltaTo.EliteTraderGetStrategyNamesResponse Implements DaldeVex.GaltaTo.GaltaToSoap.EliteTraderGetStrategyNames
            Return MyBase.Channel.EliteTraderGetStrategyNames(request)
        End Function
        
        ''' <summary>
        ''' nStrategyCount comes back separately from lStrategyIDs and lStrategyNames. Nothing here
        ''' checks it against either array's length.
        ''' </summary>
        Public Function EliteTraderGetStrategyNames(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByRef nStrategyCount As Integer, ByRef lStrategyIDs As DaldeVex.GaltaTo.ArrayOfInt, ByRef lStrategyNames As DaldeVex.GaltaTo.ArrayOfString, ByRef sError As String) As Boolean
            Dim inValue As DaldeVex.GaltaTo.EliteTraderGetStrategyNamesRequest = New DaldeVex.GaltaTo.EliteTraderGetStrategyNamesRequest()
            inValue.Body = New DaldeVex.GaltaTo.EliteTraderGetStrategyNamesRequestBody()
            inValue.Body.sDalrizaID = sDalrizaID
            inValue.Body.sDalrizaPW = sDalrizaPW
            ' nStrategyCount's incoming value is sent. A caller that reuses the variable from an
            ' earlier call sends that old count before it is replaced.
            inValue.Body.nStrategyCount = nStrategyCount
            inValue.Body.lStrategyIDs = lStrategyIDs
            inValue.Body.lStrategyNames = lStrategyNames
            inValue.Body.sError = sError
            Dim retVal As DaldeVex.GaltaTo.EliteTraderGetStrategyNamesResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).EliteTraderGetStrategyNames(inValue)
            nStrategyCount = retVal.Body.nStrategyCount
            ' lStrategyIDs and lStrategyNames are replaced separately. For example, a count of 3
            ' with two IDs and three names reaches the caller as is.
            lStrategyIDs = retVal.Body.lStrategyIDs
            lStrategyNames = retVal.Body.lStrategyNames
            sError = retVal.Body.sError
            Return retVal.Body.EliteTraderGetStrategyNamesResult
        End Function
        
        ''' <summary>
        ''' Returns the response object; its lStrategies array is a plain array of CStrategyName.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EliteTraderGetStrategies(ByVal request As DaldeVex.GaltaTo.EliteTraderGetStrategiesRequest) As DaldeVex.GaltaTo.EliteTraderGetStrategiesResponse Implements DaldeVex.GaltaTo.GaltaToSoap.EliteTraderGetStrategies
            Return MyBase.Channel.EliteTraderGetStrategies(request)
        End Function
        
        ''' <summary>
        ''' lStrategies is a plain array passed ByRef. Its incoming contents are sent, and then the
        ''' reference is replaced by the array in the reply.
        ''' </summary>
        Public Function EliteTraderGetStrategies(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByRef lStrategies() As DaldeVex.GaltaTo.CStrategyName, ByRef sError As String) As Boolean
            Dim inValue As DaldeVex.GaltaTo.EliteTraderGetStrategiesRequest = New DaldeVex.GaltaTo.EliteTraderGetStrategiesRequest()
            inValue.Body = New DaldeVex.GaltaTo.EliteTraderGetStrategiesRequestBody()
            inValue.Body.sDalrizaID = sDalrizaID
            inValue.Body.sDalrizaPW = sDalrizaPW
            ' The array reference is placed in the body as is, so its elements are shared with the
            ' caller until the request is serialised. The reply's array then replaces the caller's
            ' reference.
            inValue.Body.lStrategies = lStrategies
            inValue.Body.sError = sError
            Dim retVal As DaldeVex.GaltaTo.EliteTraderGetStrategiesResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).EliteTraderGetStrategies(inValue)
            lStrategies = retVal.Body.lStrategies
            sError = retVal.Body.sError
            Return retVal.Body.EliteTraderGetStrategiesResult
        End Function
        
        ''' <summary>
        ''' Code holding a prepared EliteTraderRenameStrategyRequest can resend it here without
        ''' going through the overload below.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EliteTraderRenameStrategy(ByVal request As DaldeVex.GaltaTo.EliteTraderRenameStrategyRequest) As DaldeVex.GaltaTo.EliteTraderRenameStrategyResponse Implements DaldeVex.GaltaTo.GaltaToSoap.EliteTraderRenameStrategy
            Return MyBase.Channel.EliteTraderRenameStrategy(request)
        End Function
        
        ''' <summary>
        ''' nStrategyID is ByVal. Only sError is copied back.
        ''' </summary>
        Public Function EliteTraderRenameStrategy(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal sNewStrategyName As String, ByRef sError As String) As Boolean
            Dim inValue As DaldeVex.GaltaTo.EliteTraderRenameStrategyRequest = New DaldeVex.GaltaTo.EliteTraderRenameStrategyRequest()
            inValue.Body = New DaldeVex.GaltaTo.EliteTraderRenameStrategyRequestBody()
            inValue.Body.sDalrizaID = sDalrizaID
            inValue.Body.sDalrizaPW = sDalrizaPW
            ' nStrategyID and sNewStrategyName are sent as given. An empty name or an id of 0 is
            ' not rejected here.
            inValue.Body.nStrategyID = nStrategyID
            inValue.Body.sNewStrategyName = sNewStrategyName
            inValue.Body.sError = sError
            Dim retVal As DaldeVex.GaltaTo.EliteTraderRenameStrategyResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).EliteTraderRenameStrategy(inValue)
            sError = retVal.Body.sError
            Return retVal.Body.EliteTraderRenameStrategyResult
        End Function
        
        ''' <summary>
        ''' Takes the request whole, so the six Doubles can be set by name on its body instead of by
        ''' position.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EliteTraderSaveAccount(ByVal request As DaldeVex.GaltaTo.EliteTraderSaveAccountRequest) As DaldeVex.GaltaTo.EliteTraderSaveAccountResponse Implements DaldeVex.GaltaTo.GaltaToSoap.EliteTraderSaveAccount
            Return MyBase.Channel.EliteTraderSaveAccount(request)
        End Function
        
        ''' <summary>
        ''' Six Doubles follow one another: cash, buying power, equity, margin, long value, short
        ''' value. A swap compiles.
        ''' </summary>
        Public Function EliteTraderSaveAccount(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sBroker As String, ByVal sAccountName As String, ByVal nCurrentCash As Double, ByVal nCurrentBuyingPower As Double, ByVal nCurrentEquity As Double, ByVal nMargin As Double, ByVal nLongPositionsValue As Double, ByVal nShortPositionsValue As Double, ByRef sError As String) As Boolean
            Dim inValue As DaldeVex.GaltaTo.EliteTraderSaveAccountRequest = New DaldeVex.GaltaTo.EliteTraderSaveAccountRequest()
            inValue.Body = New DaldeVex.GaltaTo.EliteTraderSaveAccountRequestBody()
            inValue.Body.sDalrizaID = sDalrizaID
            inValue.Body.sDalrizaPW = sDalrizaPW
            inValue.Body.sBroker = sBroker
            inValue.Body.sAccountName = sAccountName
            ' The six Doubles fill the body in parameter order. For example, cash 1000, buying
            ' power 2000 and equity 1500 are sent as given and not checked against one another.
            inValue.Body.nCurrentCash = nCurrentCash
            inValue.Body.nCurrentBuyingPower = nCurrentBuyingPower
            inValue.Body.nCurrentEquity = nCurrentEquity
            inValue.Body.nMargin = nMargin
            inValue.Body.nLongPositionsValue = nLongPositionsValue
            inValue.Body.nShortPositionsValue = nShortPositionsValue
            inValue.Body.sError = sError
            Dim retVal As DaldeVex.GaltaTo.EliteTraderSaveAccountResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).EliteTraderSaveAccount(inValue)
            ' Only sError is read back before the result. The Doubles are ByVal, so the caller's
            ' values cannot change.
            sError = retVal.Body.sError
            Return retVal.Body.EliteTraderSaveAccountResult
        End Function
        
        ''' <summary>
        ''' With twenty-two fields, building this request by hand and setting fields by name on its
        ''' body avoids positional mix-ups in the overload below.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EliteTraderSavePosition(ByVal request As DaldeVex.GaltaTo.EliteTraderSavePositionRequest) As DaldeVex.GaltaTo.EliteTraderSavePositionResponse Implements DaldeVex.GaltaTo.GaltaToSoap.EliteTraderSavePosition
            Return MyBase.Channel.EliteTraderSavePosition(request)
        End Function
        
        ''' <summary>
        ''' nCloseableQuantity, nPendingBuyQuantity and nPendingSellQuantity are Single despite
        ''' their prefix, so a value above 16777216 may lose its last digits. The price, equity and
        ''' P&amp;L arguments are Doubles. Seven of them follow one another with the three Singles
        ''' in between, and a swap among the Doubles compiles silently.
        ''' </summary>
        Public Function EliteTraderSavePosition(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal sBrokerName As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal nSymbolType As Short, ByVal sCountry As String, ByVal sExchange As String, ByVal nFundingStyle As Short, ByVal dEntryDate As Date, ByVal dExitDate As Date, ByVal nEntryPrice As Double, ByVal nExitPrice As Double, ByVal nEntryEquity As Double, ByVal nCloseableQuantity As Single, ByVal nPendingBuyQuantity As Single, ByVal nPendingSellQuantity As Single, ByVal nLastExecutionPrice As Double, ByVal nCurrentPL As Double, ByVal nRealizedPL As Double, ByRef sError As String) As Boolean
            Dim inValue As DaldeVex.GaltaTo.EliteTraderSavePositionRequest = New DaldeVex.GaltaTo.EliteTraderSavePositionRequest()
            inValue.Body = New DaldeVex.GaltaTo.EliteTraderSavePositionRequestBody()
            inValue.Body.sDalrizaID = sDalrizaID
            inValue.Body.sDalrizaPW = sDalrizaPW
            ' nStrategyID follows the credentials, as in the other EliteTrader save calls. The
            ' broker String is named sBrokerName here but sBroker in EliteTraderSaveOrder; both
            ' are plain Strings placed by position.
            inValue.Body.nStrategyID = nStrategyID
            inValue.Body.sBrokerName = sBrokerName
            inValue.Body.sAccountName = sAccountName
            inValue.Body.sSymbol = sSymbol
            inValue.Body.nSymbolType = nSymbolType
            inValue.Body.sCountry = sCountry
            inValue.Body.sExchange = sExchange
            inValue.Body.nFundingStyle = nFundingStyle
            inValue.Body.dEntryDate = dEntryDate
            inValue.Body.dExitDate = dExitDate
            inValue.Body.nEntryPrice = nEntryPrice
            inValue.Body.nExitPrice = nExitPrice
            inValue.Body.nEntryEquity = nEntryEquity
            ' For example, a pending quantity of 0.1 is held as about 0.100000001, so quantities
            ' read back from the service may not compare equal to the Doubles they came from.
            inValue.Body.nCloseableQuantity = nCloseableQuantity
            inValue.Body.nPendingBuyQuantity = nPendingBuyQuantity
            inValue.Body.nPendingSellQuantity = nPendingSellQuantity
            inValue.Body.nLastExecutionPrice = nLastExecutionPrice
            inValue.Body.nCurrentPL = nCurrentPL
            ' nRealizedPL is sent as given and is not derived from nEntryPrice, nExitPrice or the
            ' quantities.
            inValue.Body.nRealizedPL = nRealizedPL
            inValue.Body.sError = sError
            Dim retVal As DaldeVex.GaltaTo.EliteTraderSavePositionResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).EliteTraderSavePosition(inValue)
            sError = retVal.Body.sError
            Return retVal.Body.EliteTraderSavePositionResult
        End Function
        
        ''' <summary>
        ''' Advanced hides this form from the default IntelliSense list. Code holding a built
        ''' request can still call it directly.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EliteTraderSaveOrder(ByVal request As DaldeVex.GaltaTo.EliteTraderSaveOrderRequest) As DaldeVex.GaltaTo.EliteTraderSaveOrderResponse Implements DaldeVex.GaltaTo.GaltaToSoap.EliteTraderSaveOrder
            Return MyBase.Channel.EliteTraderSaveOrder(request)
        End Function
        
        ''' <summary>
        ''' Five Short codes sit side by side (nOrderType, nOrderAction, nTimeInForce,
        ''' nFundingStyle, nOrderEvent), and so do four Doubles (nLimitPrice, nStopPrice,
        ''' nTrailOffset, nCommission). A swap within either group compiles, so named arguments keep
        ''' them straight. nQuantity is a Single despite its prefix and has the same precision limit
        ''' as other Single quantities. sError round-trips like the other ByRef arguments.
        ''' </summary>
        Public Function EliteTraderSaveOrder(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal sBroker As String, ByVal sAccountName As String, ByVal sOrderNumber As String, ByVal sSymbol As String, ByVal nSymbolType As Short, ByVal sCountry As String, ByVal sExchange As String, ByVal dOrderDate As Date, ByVal nOrderType As Short, ByVal nOrderAction As Short, ByVal nTimeInForce As Short, ByVal nFundingStyle As Short, ByVal nOrderEvent As Short, ByVal nQuantity As Single, ByVal nLimitPrice As Double, ByVal nStopPrice As Double, ByVal nTrailOffset As Double, ByVal nCommission As Double, ByVal dExecutionDate As Date, ByVal nExecutionPrice As Double, ByVal sMessage As String, ByRef sError As String) As Boolean
            Dim inValue As DaldeVex.GaltaTo.EliteTraderSaveOrderRequest = New DaldeVex.GaltaTo.EliteTraderSaveOrderRequest()
            inValue.Body = New DaldeVex.GaltaTo.EliteTraderSaveOrderRequestBody()
            inValue.Body.sDalrizaID = sDalrizaID
            inValue.Body.sDalrizaPW = sDalrizaPW
            inValue.Body.nStrategyID = nStrategyID
            inValue.Body.sBroker = sBroker
            inValue.Body.sAccountName = sAccountName
            inValue.Body.sOrderNumber = sOrderNumber
            inValue.Body.sSymbol = sSymbol
            inValue.Body.nSymbolType = nSymbolType
            inValue.Body.sCountry = sCountry
            inValue.Body.sExchange = sExchange
            ' dOrderDate is sent as given, and dExecutionDate further down is not checked against
            ' it. Either one left unset is Date.MinValue.
            inValue.Body.dOrderDate = dOrderDate
            inValue.Body.nOrderType = nOrderType
            inValue.Body.nOrderAction = nOrderAction
            inValue.Body.nTimeInForce = nTimeInForce
            inValue.Body.nFundingStyle = nFundingStyle
            inValue.Body.nOrderEvent = nOrderEvent
            ' The conversion from Double at the call site decides the value sent. For example,
            ' CSng(2.5) is exact, while CSng(0.1) becomes about 0.100000001.
            inValue.Body.nQuantity = nQuantity
            inValue.Body.nLimitPrice = nLimitPrice
            inValue.Body.nStopPrice = nStopPrice
            inValue.Body.nTrailOffset = nTrailOffset
            inValue.Body.nCommission = nCommission
            inValue.Body.dExecutionDate = dExecutionDate
            inValue.Body.nExecutionPrice = nExecutionPrice
            ' sMessage is the last input before sError and is sent as given. sError comes back
            ' from the reply below.
            inValue.Body.sMessage = sMessage
            inValue.Body.sError = sError
            Dim retVal As DaldeVex.GaltaTo.EliteTraderSaveOrderResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).EliteTraderSaveOrder(inValue)
            sError = retVal.Body.sError
            Return retVal.Body.EliteTraderSaveOrderResult
        End Function
        
        ''' <summary>
        ''' The 2 request type is distinct from EliteTraderSaveOrderRequest, so requests built for
        ''' one cannot be sent through the other.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EliteTraderSaveOrder2(ByVal request As DaldeVex.GaltaTo.EliteTraderSaveOrder2Request) As DaldeVex.GaltaTo.EliteTraderSaveOrder2Response Implements DaldeVex.GaltaTo.GaltaToSoap.EliteTraderSaveOrder2
            Return MyBase.Channel.EliteTraderSaveOrder2(request)
        End Function
        
        ''' <summary>
        ''' This has the same list as EliteTraderSaveOrder, with nEquity added between sExchange and
        ''' dOrderDate. A call moved over from that method needs the extra argument in that
        ''' position.
        ''' </summary>
        Public Function EliteTraderSaveOrder2(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal sBroker As String, ByVal sAccountName As String, ByVal sOrderNumber As String, ByVal sSymbol As String, ByVal nSymbolType As Short, ByVal sCountry As String, ByVal sExchange As String, ByVal nEquity As Double, ByVal dOrderDate As Date, ByVal nOrderType As Short, ByVal nOrderAction As Short, ByVal nTimeInForce As Short, ByVal nFundingStyle As Short, ByVal nOrderEvent As Short, ByVal nQuantity As Single, ByVal nLimitPrice As Double, ByVal nStopPrice As Double, ByVal nTrailOffset As Double, ByVal nCommission As Double, ByVal dExecutionDate As Date, ByVal nExecutionPrice As Double, ByVal sMessage As String, ByRef sError As String) As Boolean
            Dim inValue As DaldeVex.GaltaTo.EliteTraderSaveOrder2Request = New DaldeVex.GaltaTo.EliteTraderSaveOrder2Request()
            inValue.Body = New DaldeVex.GaltaTo.EliteTraderSaveOrder2RequestBody()
            inValue.Body.sDalrizaID = sDalrizaID
            inValue.Body.sDalrizaPW = sDalrizaPW
            inValue.Body.nStrategyID = nStrategyID
            inValue.Body.sBroker = sBroker
            inValue.Body.sAccountName = sAccountName
            inValue.Body.sOrderNumber = sOrderNumber
            inValue.Body.sSymbol = sSymbol
            inValue.Body.nSymbolType = nSymbolType
            inValue.Body.sCountry = sCountry
            inValue.Body.sExchange = sExchange
            ' nEquity is the one added field. A call carried over from EliteTraderSaveOrder
            ' without it fails to compile, both on argument count and because a Date cannot be
            ' passed as nEquity.
            inValue.Body.nEquity = nEquity
            inValue.Body.dOrderDate = dOrderDate
            inValue.Body.nOrderType = nOrderType
            inValue.Body.nOrderAction = nOrderAction
            inValue.Body.nTimeInForce = nTimeInForce
            inValue.Body.nFundingStyle = nFundingStyle
            inValue.Body.nOrderEvent = nOrderEvent
            inValue.Body.nQuantity = nQuantity
            inValue.Body.nLimitPrice = nLimitPrice
            inValue.Body.nStopPrice = nStopPrice
            inValue.Body.nTrailOffset = nTrailOffset
            inValue.Body.nCommission = nCommission
            inValue.Body.dExecutionDate = dExecutionDate
            inValue.Body.nExecutionPrice = nExecutionPrice
            inValue.Body.sMessage = sMessage
            inValue.Body.sError = sError
            Dim retVal As DaldeVex.GaltaTo.EliteTraderSaveOrder2Response = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).EliteTraderSaveOrder2(inValue)
            sError = retVal.Body.sError
            Return retVal.Body.EliteTraderSaveOrder2Result
        End Function
        
        ''' <summary>
        ''' Takes an EliteTraderSaveOrder3Request, a type distinct from the two earlier SaveOrder
        ''' requests.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EliteTraderSaveOrder3(ByVal request As DaldeVex.GaltaTo.EliteTraderSaveOrder3Request) As DaldeVex.GaltaTo.EliteTraderSaveOrder3Response Implements DaldeVex.GaltaTo.GaltaToSoap.EliteTraderSaveOrder3
            Return MyBase.Channel.EliteTraderSaveOrder3(request)
        End Function
        
        ''' <summary>
        ''' This has the same list as EliteTraderSaveOrder2, with bInPosition added before nEquity.
        ''' </summary>
        Public Function EliteTraderSaveOrder3(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal sBroker As String, ByVal sAccountName As String, ByVal sOrderNumber As String, ByVal sSymbol As String, ByVal nSymbolType As Short, ByVal sCountry As String, ByVal sExchange As String, ByVal bInPosition As Boolean, ByVal nEquity As Double, ByVal dOrderDate As Date, ByVal nOrderType As Short, ByVal nOrderAction As Short, ByVal nTimeInForce As Short, ByVal nFundingStyle As Short, ByVal nOrderEvent As Short, ByVal nQuantity As Single, ByVal nLimitPrice As Double, ByVal nStopPrice As Double, ByVal nTrailOffset As Double, ByVal nCommission As Double, ByVal dExecutionDate As Date, ByVal nExecutionPrice As Double, ByVal sMessage As String, ByRef sError As String) As Boolean
            Dim inValue As DaldeVex.GaltaTo.EliteTraderSaveOrder3Request = New DaldeVex.GaltaTo.EliteTraderSaveOrder3Request()
            inValue.Body = New DaldeVex.GaltaTo.EliteTraderSaveOrder3RequestBody()
            inValue.Body.sDalrizaID = sDalrizaID
            inValue.Body.sDalrizaPW = sDalrizaPW
            inValue.Body.nStrategyID = nStrategyID
            inValue.Body.sBroker = sBroker
            inValue.Body.sAccountName = sAccountName
            inValue.Body.sOrderNumber = sOrderNumber
            inValue.Body.sSymbol = sSymbol
            inValue.Body.nSymbolType = nSymbolType
            inValue.Body.sCountry = sCountry
            inValue.Body.sExchange = sExchange
            ' bInPosition is a Boolean placed before nEquity. In a file with Option Strict On, a
            ' Double passed here does not convert implicitly, so a misplaced Double fails to
            ' compile.
            inValue.Body.bInPosition = bInPosition
            inValue.Body.nEquity = nEquity
            inValue.Body.dOrderDate = dOrderDate
            inValue.Body.nOrderType = nOrderType
            inValue.Body.nOrderAction = nOrderAction
            inValue.Body.nTimeInForce = nTimeInForce
            inValue.Body.nFundingStyle = nFundingStyle
            inValue.Body.nOrderEvent = nOrderEvent
            inValue.Body.nQuantity = nQuantity
            inValue.Body.nLimitPrice = nLimitPrice
            inValue.Body.nStopPrice = nStopPrice
            inValue.Body.nTrailOffset = nTrailOffset
            inValue.Body.nCommission = nCommission
            inValue.Body.dExecutionDate = dExecutionDate
            inValue.Body.nExecutionPrice = nExecutionPrice
            inValue.Body.sMessage = sMessage
            inValue.Body.sError = sError
            Dim retVal As DaldeVex.GaltaTo.EliteTraderSaveOrder3Response = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).EliteTraderSaveOrder3(inValue)
            sError = retVal.Body.sError
            Return retVal.Body.EliteTraderSaveOrder3Result
        End Function
        
        ''' <summary>
        ''' This form returns the response object with lAbandonedPositions and sError inside its
        ''' body.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EliteTraderVerifyOpenPositions(ByVal request As DaldeVex.GaltaTo.EliteTraderVerifyOpenPositionsRequest) As DaldeVex.GaltaTo.EliteTraderVerifyOpenPositionsResponse Implements DaldeVex.GaltaTo.GaltaToSoap.EliteTraderVerifyOpenPositions
            Return MyBase.Channel.EliteTraderVerifyOpenPositions(request)
        End Function
        
        ''' <summary>
        ''' lOTPositions is sent only. lAbandonedPositions is sent and then replaced by the reply.
        ''' Both are plain ETPosition arrays.
        ''' </summary>
        Public Function EliteTraderVerifyOpenPositions(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal sBroker As String, ByVal sAccountName As String, ByVal lOTPositions() As DaldeVex.GaltaTo.ETPosition, ByRef lAbandonedPositions() As DaldeVex.GaltaTo.ETPosition, ByRef sError As String) As Boolean
            Dim inValue As DaldeVex.GaltaTo.EliteTraderVerifyOpenPositionsRequest = New DaldeVex.GaltaTo.EliteTraderVerifyOpenPositionsRequest()
            inValue.Body = New DaldeVex.GaltaTo.EliteTraderVerifyOpenPositionsRequestBody()
            inValue.Body.sDalrizaID = sDalrizaID
            inValue.Body.sDalrizaPW = sDalrizaPW
            inValue.Body.nStrategyID = nStrategyID
            inValue.Body.sBroker = sBroker
            inValue.Body.sAccountName = sAccountName
            ' lOTPositions is ByVal and only sent. The reply is not read for it, so the caller's
            ' array reference is never replaced.
            inValue.Body.lOTPositions = lOTPositions
            inValue.Body.lAbandonedPositions = lAbandonedPositions
            inValue.Body.sError = sError
            Dim retVal As DaldeVex.GaltaTo.EliteTraderVerifyOpenPositionsResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).EliteTraderVerifyOpenPositions(inValue)
            ' lAbandonedPositions is replaced by the reply's array. If the caller passed the same
            ' array for both parameters, only this variable is reassigned, and the other keeps
            ' pointing at the original.
            lAbandonedPositions = retVal.Body.lAbandonedPositions
            sError = retVal.Body.sError
            Return retVal.Body.EliteTraderVerifyOpenPositionsResult
        End Function
        
        ''' <summary>
        ''' Unlike the other EliteTrader calls, this one has no message wrapper and takes no
        ''' credentials, only the strategy id, which goes straight to the channel.
        ''' </summary>
        Public Function EliteTraderStrategyHasNonSimulatedTrades(ByVal nStrategyID As Integer) As Boolean Implements DaldeVex.GaltaTo.GaltaToSoap.EliteTraderStrategyHasNonSimulatedTrades
            ' The Integer is passed to the channel unchanged. No request object is built, so the
            ' ByRef copy-back used elsewhere in this class does not apply.
            Return MyBase.Channel.EliteTraderStrategyHasNonSimulatedTrades(nStrategyID)
        End Function
        
        ''' <summary>
        ''' Hidden like the other message forms. The overload below is the one most callers see, and
        ''' it sends its request back into this method.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EliteTraderStrategyTradeCountOfFundingStyle(ByVal request As DaldeVex.GaltaTo.EliteTraderStrategyTradeCountOfFundingStyleRequest) As DaldeVex.GaltaTo.EliteTraderStrategyTradeCountOfFundingStyleResponse Implements DaldeVex.GaltaTo.GaltaToSoap.EliteTraderStrategyTradeCountOfFundingStyle
            Return MyBase.Channel.EliteTraderStrategyTradeCountOfFundingStyle(request)
        End Function
        
        ''' <summary>
        ''' This has exactly the same parameter list as
        ''' EliteTraderStrategyTradeCountNotOfFundingStyle, so calling the wrong one compiles.
        ''' nTradeCount is sent in and replaced by the reply, even when the result is False.
        ''' </summary>
        Public Function EliteTraderStrategyTradeCountOfFundingStyle(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal nFundingStyle As Short, ByRef nTradeCount As Integer, ByRef sError As String) As Boolean
            Dim inValue As DaldeVex.GaltaTo.EliteTraderStrategyTradeCountOfFundingStyleRequest = New DaldeVex.GaltaTo.EliteTraderStrategyTradeCountOfFundingStyleRequest()
            inValue.Body = New DaldeVex.GaltaTo.EliteTraderStrategyTradeCountOfFundingStyleRequestBody()
            inValue.Body.sDalrizaID = sDalrizaID
            inValue.Body.sDalrizaPW = sDalrizaPW
            inValue.Body.nStrategyID = nStrategyID
            ' nFundingStyle is a Short sent as given. For example, CShort(1) and CShort(-1) both
            ' go out, and this method gives neither any special meaning.
            inValue.Body.nFundingStyle = nFundingStyle
            inValue.Body.nTradeCount = nTradeCount
            inValue.Body.sError = sError
            Dim retVal As DaldeVex.GaltaTo.EliteTraderStrategyTradeCountOfFundingStyleResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).EliteTraderStrategyTradeCountOfFundingStyle(inValue)
            ' nTradeCount is replaced from the reply before the result is read. A caller who
            ' passed 0 in gets whatever count the reply holds.
            nTradeCount = retVal.Body.nTradeCount
            sError = retVal.Body.sError
            Return retVal.Body.EliteTraderStrategyTradeCountOfFundingStyleResult
        End Function
        
        ''' <summary>
        ''' Forwards to a different operation from the OfFundingStyle variant. Choosing between the
        ''' two changes only the request type and the operation reached.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EliteTraderStrategyTradeCountNotOfFundingStyle(ByVal request As DaldeVex.GaltaTo.EliteTraderStrategyTradeCountNotOfFundingStyleRequest) As DaldeVex.GaltaTo.EliteTraderStrategyTradeCountNotOfFundingStyleResponse Implements DaldeVex.GaltaTo.GaltaToSoap.EliteTraderStrategyTradeCountNotOfFundingStyle
            Return MyBase.Channel.EliteTraderStrategyTradeCountNotOfFundingStyle(request)
        End Function
        
        ''' <summary>
        ''' The parameter list is identical to EliteTraderStrategyTradeCountOfFundingStyle; the two
        ''' differ only in the operation called.
        ''' </summary>
        Public Function EliteTraderStrategyTradeCountNotOfFundingStyle(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal nFundingStyle As Short, ByRef nTradeCount As Integer, ByRef sError As String) As Boolean
            Dim inValue As DaldeVex.GaltaTo.EliteTraderStrategyTradeCountNotOfFundingStyleRequest = New DaldeVex.GaltaTo.EliteTraderStrategyTradeCountNotOfFundingStyleRequest()
            inValue.Body = New DaldeVex.GaltaTo.EliteTraderStrategyTradeCountNotOfFundingStyleRequestBody()
            inValue.Body.sDalrizaID = sDalrizaID
            inValue.Body.sDalrizaPW = sDalrizaPW
            inValue.Body.nStrategyID = nStrategyID
            ' The body is filled in the same order as the OfFundingStyle variant. Only the request
            ' type differs, and that is what routes the call to the other operation.
            inValue.Body.nFundingStyle = nFundingStyle
            inValue.Body.nTradeCount = nTradeCount
            inValue.Body.sError = sError
            Dim retVal As DaldeVex.GaltaTo.EliteTraderStrategyTradeCountNotOfFundingStyleResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).EliteTraderStrategyTradeCountNotOfFundingStyle(inValue)
            nTradeCount = retVal.Body.nTradeCount
            sError = retVal.Body.sError
            Return retVal.Body.EliteTraderStrategyTradeCountNotOfFundingStyleResult
        End Function
        
        ''' <summary>
        ''' Returns the response whole; its body holds nTradeCount, sError and the Boolean result.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EliteTraderStrategyTotalTradeCount(ByVal request As DaldeVex.GaltaTo.EliteTraderStrategyTotalTradeCountRequest) As DaldeVex.GaltaTo.EliteTraderStrategyTotalTradeCountResponse Implements DaldeVex.GaltaTo.GaltaToSoap.EliteTraderStrategyTotalTradeCount
            Return MyBase.Channel.EliteTraderStrategyTotalTradeCount(request)
        End Function
        
        ''' <summary>
        ''' nTradeCount and sError are sent in and replaced after the reply.
        ''' </summary>
        Public Function EliteTraderStrategyTotalTradeCount(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByRef nTradeCount As Integer, ByRef sError As String) As Boolean
            Dim inValue As DaldeVex.GaltaTo.EliteTraderStrategyTotalTradeCountRequest = New DaldeVex.GaltaTo.EliteTraderStrategyTotalTradeCountRequest()
            inValue.Body = New DaldeVex.GaltaTo.EliteTraderStrategyTotalTradeCountRequestBody()
            inValue.Body.sDalrizaID = sDalrizaID
            inValue.Body.sDalrizaPW = sDalrizaPW
            inValue.Body.nStrategyID = nStrategyID
            ' nTradeCount's incoming value goes out. There is no nFundingStyle here, which is what
            ' separates this call from the two FundingStyle counts above.
            inValue.Body.nTradeCount = nTradeCount
            inValue.Body.sError = sError
            Dim retVal As DaldeVex.GaltaTo.EliteTraderStrategyTotalTradeCountResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).EliteTraderStrategyTotalTradeCount(inValue)
            nTradeCount = retVal.Body.nTradeCount
            sError = retVal.Body.sError
            Return retVal.Body.EliteTraderStrategyTotalTradeCountResult
        End Function
        
        ''' <summary>
        ''' Code holding a prepared EliteTraderDeleteSimulationRecordsRequest can send it here
        ''' without building a new one.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function EliteTraderDeleteSimulationRecords(ByVal request As DaldeVex.GaltaTo.EliteTraderDeleteSimulationRecordsRequest) As DaldeVex.GaltaTo.EliteTraderDeleteSimulationRecordsResponse Implements DaldeVex.GaltaTo.GaltaToSoap.EliteTraderDeleteSimulationRecords
            Return MyBase.Channel.EliteTraderDeleteSimulationRecords(request)
        End Function
        
        ''' <summary>
        ''' Only sError is copied back. The Boolean result is the reply's own.
        ''' </summary>
        Public Function EliteTraderDeleteSimulationRecords(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByRef sError As String) As Boolean
            Dim inValue As DaldeVex.GaltaTo.EliteTraderDeleteSimulationRecordsRequest = New DaldeVex.GaltaTo.EliteTraderDeleteSimulationRecordsRequest()
            inValue.Body = New DaldeVex.GaltaTo.EliteTraderDeleteSimulationRecordsRequestBody()
            inValue.Body.sDalrizaID = sDalrizaID
            inValue.Body.sDalrizaPW = sDalrizaPW
            inValue.Body.nStrategyID = nStrategyID
            ' sError's incoming text is sent, and the reply's text replaces it on the line after
            ' the call.
            inValue.Body.sError = sError
            Dim retVal As DaldeVex.GaltaTo.EliteTraderDeleteSimulationRecordsResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).EliteTraderDeleteSimulationRecords(inValue)
            sError = retVal.Body.sError
            Return retVal.Body.EliteTraderDeleteSimulationRecordsResult
        End Function
        
        ''' <summary>
        ''' This form returns the response object; its body holds the String result that the
        ''' overload below returns.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function LogStartAutoTradeSession(ByVal request As DaldeVex.GaltaTo.LogStartAutoTradeSessionRequest) As DaldeVex.GaltaTo.LogStartAutoTradeSessionResponse Implements DaldeVex.GaltaTo.GaltaToSoap.LogStartAutoTradeSession
            Return MyBase.Channel.LogStartAutoTradeSession(request)
        End Function
        
        ''' <summary>
        ''' Unlike most calls here, this takes no key argument. It returns the String the service
        ''' gives.
        ''' </summary>
        Public Function LogStartAutoTradeSession(ByVal nCustNum As Integer, ByVal sProduct As String, ByVal sProductVersion As String, ByVal sComputerId As String, ByVal sUserEmail As String, ByVal sBroker As String, ByVal sProfile As String, ByVal sMethod As String) As String
            Dim inValue As DaldeVex.GaltaTo.LogStartAutoTradeSessionRequest = New DaldeVex.GaltaTo.LogStartAutoTradeSessionRequest()
            inValue.Body = New DaldeVex.GaltaTo.LogStartAutoTradeSessionRequestBody()
            inValue.Body.nCustNum = nCustNum
            inValue.Body.sProduct = sProduct
            inValue.Body.sProductVersion = sProductVersion
            inValue.Body.sComputerId = sComputerId
            ' sUserEmail is one of seven Strings after nCustNum and is placed by position. No
            ' format check is made here.
            inValue.Body.sUserEmail = sUserEmail
            inValue.Body.sBroker = sBroker
            inValue.Body.sProfile = sProfile
            inValue.Body.sMethod = sMethod
            Dim retVal As DaldeVex.GaltaTo.LogStartAutoTradeSessionResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).LogStartAutoTradeSession(inValue)
            ' The String is returned unchanged. Nothing or an empty String from the reply is not
            ' turned into an error here.
            Return retVal.Body.LogStartAutoTradeSessionResult
        End Function
        
        ''' <summary>
        ''' Unlike the Sub overload below, this form hands the response back to its caller.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function LogStopAutoTradeSession(ByVal request As DaldeVex.GaltaTo.LogStopAutoTradeSessionRequest) As DaldeVex.GaltaTo.LogStopAutoTradeSessionResponse Implements DaldeVex.GaltaTo.GaltaToSoap.LogStopAutoTradeSession
            Return MyBase.Channel.LogStopAutoTradeSession(request)
        End Function
        
        ''' <summary>
        ''' sSessionId comes before nCustNum. The reply is dropped, but the call still waits for it
        ''' and throws on failure.
        ''' </summary>
        Public Sub LogStopAutoTradeSession(ByVal sSessionId As String, ByVal nCustNum As Integer)
            Dim inValue As DaldeVex.GaltaTo.LogStopAutoTradeSessionRequest = New DaldeVex.GaltaTo.LogStopAutoTradeSessionRequest()
            inValue.Body = New DaldeVex.GaltaTo.LogStopAutoTradeSessionRequestBody()
            ' sSessionId is sent as given. This class stores no session value between calls, so
            ' the caller must keep it.
            inValue.Body.sSessionId = sSessionId
            inValue.Body.nCustNum = nCustNum
            ' The reply is read but not returned. A fault or timeout still throws here.
            Dim retVal As DaldeVex.GaltaTo.LogStopAutoTradeSessionResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).LogStopAutoTradeSession(inValue)
        End Sub
        
        ''' <summary>
        ''' Returns the response object, though the overload below drops it.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function LogPingAutoTradeSession(ByVal request As DaldeVex.GaltaTo.LogPingAutoTradeSessionRequest) As DaldeVex.GaltaTo.LogPingAutoTradeSessionResponse Implements DaldeVex.GaltaTo.GaltaToSoap.LogPingAutoTradeSession
            Return MyBase.Channel.LogPingAutoTradeSession(request)
        End Function
        
        ''' <summary>
        ''' The argument order is the same as LogStopAutoTradeSession. The reply is dropped after it
        ''' arrives.
        ''' </summary>
        Public Sub LogPingAutoTradeSession(ByVal sSessionId As String, ByVal nCustNum As Integer)
            Dim inValue As DaldeVex.GaltaTo.LogPingAutoTradeSessionRequest = New DaldeVex.GaltaTo.LogPingAutoTradeSessionRequest()
            inValue.Body = New DaldeVex.GaltaTo.LogPingAutoTradeSessionRequestBody()
            inValue.Body.sSessionId = sSessionId
            inValue.Body.nCustNum = nCustNum
            ' Each ping is a full blocking round trip on the client's channel, so calling it from
            ' a UI thread holds that thread until the reply arrives.
            Dim retVal As DaldeVex.GaltaTo.LogPingAutoTradeSessionResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).LogPingAutoTradeSession(inValue)
        End Sub
        
        ''' <summary>
        ''' Code holding a built ResetAllAutoTradeSessionsRequest can send it through this form.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function ResetAllAutoTradeSessions(ByVal request As DaldeVex.GaltaTo.ResetAllAutoTradeSessionsRequest) As DaldeVex.GaltaTo.ResetAllAutoTradeSessionsResponse Implements DaldeVex.GaltaTo.GaltaToSoap.ResetAllAutoTradeSessions
            Return MyBase.Channel.ResetAllAutoTradeSessions(request)
        End Function
        
        ''' <summary>
        ''' The reply is dropped, but the call still waits for it and throws on failure.
        ''' </summary>
        Public Sub ResetAllAutoTradeSessions(ByVal nCustNum As Integer, ByVal sProduct As String, ByVal sComputerId As String)
            Dim inValue As DaldeVex.GaltaTo.ResetAllAutoTradeSessionsRequest = New DaldeVex.GaltaTo.ResetAllAutoTradeSessionsRequest()
            inValue.Body = New DaldeVex.GaltaTo.ResetAllAutoTradeSessionsRequestBody()
            ' nCustNum, sProduct and sComputerId are sent as given. Any selection the service
            ' makes from them happens there, not here.
            inValue.Body.nCustNum = nCustNum
            inValue.Body.sProduct = sProduct
            inValue.Body.sComputerId = sComputerId
            ' The Sub waits for the reply here, so a fault reaches the caller as an exception.
            Dim retVal As DaldeVex.GaltaTo.ResetAllAutoTradeSessionsResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).ResetAllAutoTradeSessions(inValue)
        End Sub
        
        ''' <summary>
        ''' This form returns the response object, which the Sub overload below discards.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function LogAutoTradeError(ByVal request As DaldeVex.GaltaTo.LogAutoTradeErrorRequest) As DaldeVex.GaltaTo.LogAutoTradeErrorResponse Implements DaldeVex.GaltaTo.GaltaToSoap.LogAutoTradeError
            Return MyBase.Channel.LogAutoTradeError(request)
        End Function
        
        ''' <summary>
        ''' Eight String arguments follow nCustNum, and any two can be swapped without a compile
        ''' error.
        ''' </summary>
        Public Sub LogAutoTradeError(ByVal nCustNum As Integer, ByVal sProduct As String, ByVal sProductVersion As String, ByVal sBroker As String, ByVal sSymbol As String, ByVal sProfile As String, ByVal sMethod As String, ByVal sDescription As String, ByVal sDetails As String)
            Dim inValue As DaldeVex.GaltaTo.LogAutoTradeErrorRequest = New DaldeVex.GaltaTo.LogAutoTradeErrorRequest()
            inValue.Body = New DaldeVex.GaltaTo.LogAutoTradeErrorRequestBody()
            ' The nine fields are copied into the body one to one in parameter order. A long
            ' sDetails text is sent as is, with no trimming or length limit applied here.
            inValue.Body.nCustNum = nCustNum
            inValue.Body.sProduct = sProduct
            inValue.Body.sProductVersion = sProductVersion
            inValue.Body.sBroker = sBroker
            inValue.Body.sSymbol = sSymbol
            inValue.Body.sProfile = sProfile
            inValue.Body.sMethod = sMethod
            inValue.Body.sDescription = sDescription
            inValue.Body.sDetails = sDetails
            ' If this call itself fails, it throws. A caller logging an error from inside an
            ' exception handler should catch that, or the new exception replaces the one being
            ' handled.
            Dim retVal As DaldeVex.GaltaTo.LogAutoTradeErrorResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).LogAutoTradeError(inValue)
        End Sub
        
        ''' <summary>
        ''' Returns the response whole, with dCutoffDate and the Boolean result inside its body.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function DowJonesAgreementSigned(ByVal request As DaldeVex.GaltaTo.DowJonesAgreementSignedRequest) As DaldeVex.GaltaTo.DowJonesAgreementSignedResponse Implements DaldeVex.GaltaTo.GaltaToSoap.DowJonesAgreementSigned
            Return MyBase.Channel.DowJonesAgreementSigned(request)
        End Function
        
        ''' <summary>
        ''' dCutoffDate is sent in and then replaced by the reply. This call takes no key argument.
        ''' </summary>
        Public Function DowJonesAgreementSigned(ByVal nCustNum As Integer, ByVal sDalrizaId As String, ByVal bRT As Boolean, ByRef dCutoffDate As Date) As Boolean
            Dim inValue As DaldeVex.GaltaTo.DowJonesAgreementSignedRequest = New DaldeVex.GaltaTo.DowJonesAgreementSignedRequest()
            inValue.Body = New DaldeVex.GaltaTo.DowJonesAgreementSignedRequestBody()
            inValue.Body.nCustNum = nCustNum
            inValue.Body.sDalrizaId = sDalrizaId
            ' bRT is sent as given. It is the only Boolean and sits between the id String and the
            ' ByRef Date.
            inValue.Body.bRT = bRT
            inValue.Body.dCutoffDate = dCutoffDate
            Dim retVal As DaldeVex.GaltaTo.DowJonesAgreementSignedResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).DowJonesAgreementSigned(inValue)
            ' dCutoffDate is overwritten from the reply before the result is read, so the caller
            ' sees the reply's Date even when the Boolean is False.
            dCutoffDate = retVal.Body.dCutoffDate
            Return retVal.Body.DowJonesAgreementSignedResult
        End Function
        
        ''' <summary>
        ''' The response body holds the server date, the symbol array and the count; this form
        ''' leaves all three inside it.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetDowJonesSymbols(ByVal request As DaldeVex.GaltaTo.GetDowJonesSymbolsRequest) As DaldeVex.GaltaTo.GetDowJonesSymbolsResponse Implements DaldeVex.GaltaTo.GaltaToSoap.GetDowJonesSymbols
            Return MyBase.Channel.GetDowJonesSymbols(request)
        End Function
        
        ''' <summary>
        ''' dLastClientUpdated is sent as given, while dLastServerUpdated is sent and then replaced.
        ''' nNumSymbols comes back separately from the array and is not checked here against its
        ''' length.
        ''' </summary>
        Public Function GetDowJonesSymbols(ByVal nCustNum As Integer, ByVal dLastClientUpdated As Date, ByRef dLastServerUpdated As Date, ByRef asSymnbols As DaldeVex.GaltaTo.ArrayOfString, ByRef nNumSymbols As Integer) As Boolean
            Dim inValue As DaldeVex.GaltaTo.GetDowJonesSymbolsRequest = New DaldeVex.GaltaTo.GetDowJonesSymbolsRequest()
            inValue.Body = New DaldeVex.GaltaTo.GetDowJonesSymbolsRequestBody()
            inValue.Body.nCustNum = nCustNum
            inValue.Body.dLastClientUpdated = dLastClientUpdated
            inValue.Body.dLastServerUpdated = dLastServerUpdated
            ' asSymnbols goes out with its current contents and is replaced below. For example, a
            ' caller reusing last call's list sends it back to the service.
            inValue.Body.asSymnbols = asSymnbols
            inValue.Body.nNumSymbols = nNumSymbols
            Dim retVal As DaldeVex.GaltaTo.GetDowJonesSymbolsResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).GetDowJonesSymbols(inValue)
            dLastServerUpdated = retVal.Body.dLastServerUpdated
            asSymnbols = retVal.Body.asSymnbols
            ' nNumSymbols is replaced last. For example, a count of 10 with an array of 8 items is
            ' handed to the caller as given.
            nNumSymbols = retVal.Body.nNumSymbols
            Return retVal.Body.GetDowJonesSymbolsResult
        End Function
        
        ''' <summary>
        ''' Takes the request whole, so its sixteen fields can be set by name on the body rather
        ''' than by position.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GACreateRunID(ByVal request As DaldeVex.GaltaTo.GACreateRunIDRequest) As DaldeVex.GaltaTo.GACreateRunIDResponse Implements DaldeVex.GaltaTo.GaltaToSoap.GACreateRunID
            Return MyBase.Channel.GACreateRunID(request)
        End Function
        
        ''' <summary>
        ''' Under Option Strict an Integer widens to Single on its own, so an Integer passed for
        ''' fConstraint_PPT compiles, but a Double needs CSng. The four trailing Integers (symbols,
        ''' iterations, data samples, rules) can be swapped without a compile error.
        ''' </summary>
        Public Function GACreateRunID(ByVal nCustNum As Integer, ByVal sProfileName As String, ByVal sStrategy As String, ByVal bLong As Boolean, ByVal sTimeFrame As String, ByVal sTarget As String, ByVal sTargetParam As String, ByVal nConstraint_Hits As Integer, ByVal fConstraint_PPT As Single, ByVal nConstraint_HR As Integer, ByVal dTrainingPeriodStart As Date, ByVal dTrainingPeriodEnd As Date, ByVal nNumSymbols As Integer, ByVal nNumIterations As Integer, ByVal nNumDataSamples As Integer, ByVal nNumRules As Integer) As Integer
            Dim inValue As DaldeVex.GaltaTo.GACreateRunIDRequest = New DaldeVex.GaltaTo.GACreateRunIDRequest()
            inValue.Body = New DaldeVex.GaltaTo.GACreateRunIDRequestBody()
            inValue.Body.nCustNum = nCustNum
            inValue.Body.sProfileName = sProfileName
            inValue.Body.sStrategy = sStrategy
            ' bLong is the only Boolean. The Strings on either side of it, sProfileName and
            ' sStrategy before and sTimeFrame, sTarget and sTargetParam after, are each placed by
            ' position.
            inValue.Body.bLong = bLong
            inValue.Body.sTimeFrame = sTimeFrame
            inValue.Body.sTarget = sTarget
            inValue.Body.sTargetParam = sTargetParam
            inValue.Body.nConstraint_Hits = nConstraint_Hits
            ' fConstraint_PPT is a Single in the body. For example, an Integer 16777217 passed
            ' here widens silently and is sent as 16777216.
            inValue.Body.fConstraint_PPT = fConstraint_PPT
            inValue.Body.nConstraint_HR = nConstraint_HR
            ' dTrainingPeriodStart and dTrainingPeriodEnd are not compared here. An end earlier
            ' than the start goes out unchanged.
            inValue.Body.dTrainingPeriodStart = dTrainingPeriodStart
            inValue.Body.dTrainingPeriodEnd = dTrainingPeriodEnd
            inValue.Body.nNumSymbols = nNumSymbols
            inValue.Body.nNumIterations = nNumIterations
            inValue.Body.nNumDataSamples = nNumDataSamples
            inValue.Body.nNumRules = nNumRules
            Dim retVal As DaldeVex.GaltaTo.GACreateRunIDResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).GACreateRunID(inValue)
            ' The Integer result is returned as the reply gives it. This method does not treat 0
            ' or a negative value as a failure.
            Return retVal.Body.GACreateRunIDResult
        End Function
        
        ''' <summary>
        ''' The Ex request type is distinct from GACreateRunIDRequest, so requests built for one
        ''' cannot be sent through the other.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GACreateRunIDEx(ByVal request As DaldeVex.GaltaTo.GACreateRunIDExRequest) As DaldeVex.GaltaTo.GACreateRunIDExResponse Implements DaldeVex.GaltaTo.GaltaToSoap.GACreateRunIDEx
            Return MyBase.Channel.GACreateRunIDEx(request)
        End Function
        
        ''' <summary>
        ''' This is the same order as GACreateRunID, with nTableID added in front. nTableID and
        ''' nCustNum are both Integer, so a swap compiles.
        ''' </summary>
        Public Function GACreateRunIDEx(ByVal nTableID As Integer, ByVal nCustNum As Integer, ByVal sProfileName As String, ByVal sStrategy As String, ByVal bLong As Boolean, ByVal sTimeFrame As String, ByVal sTarget As String, ByVal sTargetParam As String, ByVal nConstraint_Hits As Integer, ByVal fConstraint_PPT As Single, ByVal nConstraint_HR As Integer, ByVal dTrainingPeriodStart As Date, ByVal dTrainingPeriodEnd As Date, ByVal nNumSymbols As Integer, ByVal nNumIterations As Integer, ByVal nNumDataSamples As Integer, ByVal nNumRules As Integer) As Integer
            Dim inValue As DaldeVex.GaltaTo.GACreateRunIDExRequest = New DaldeVex.GaltaTo.GACreateRunIDExRequest()
            inValue.Body = New DaldeVex.GaltaTo.GACreateRunIDExRequestBody()
            ' nTableID is set first. Apart from that field, the body is filled exactly as
            ' GACreateRunID fills its own.
            inValue.Body.nTableID = nTableID
            inValue.Body.nCustNum = nCustNum
            inValue.Body.sProfileName = sProfileName
            inValue.Body.sStrategy = sStrategy
            inValue.Body.bLong = bLong
            inValue.Body.sTimeFrame = sTimeFrame
            inValue.Body.sTarget = sTarget
            inValue.Body.sTargetParam = sTargetParam
            inValue.Body.nConstraint_Hits = nConstraint_Hits
            inValue.Body.fConstraint_PPT = fConstraint_PPT
            inValue.Body.nConstraint_HR = nConstraint_HR
            inValue.Body.dTrainingPeriodStart = dTrainingPeriodStart
            inValue.Body.dTrainingPeriodEnd = dTrainingPeriodEnd
            inValue.Body.nNumSymbols = nNumSymbols
            inValue.Body.nNumIterations = nNumIterations
            inValue.Body.nNumDataSamples = nNumDataSamples
            inValue.Body.nNumRules = nNumRules
            Dim retVal As DaldeVex.GaltaTo.GACreateRunIDExResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).GACreateRunIDEx(inValue)
            Return retVal.Body.GACreateRunIDExResult
        End Function
        
        ''' <summary>
        ''' This has no message wrapper; the arguments go straight to the channel. nRunID and
        ''' nCustNum are both Integer, so swapping them compiles.
        ''' </summary>
        Public Sub GADeleteInputStats(ByVal nRunID As Integer, ByVal nCustNum As Integer) Implements DaldeVex.GaltaTo.GaltaToSoap.GADeleteInputStats
            ' nRunID and nCustNum are handed to the channel in that order. WCF builds the message
            ' from the contract, so there is no body object to fill and nothing to copy back.
            MyBase.Channel.GADeleteInputStats(nRunID, nCustNum)
        End Sub
        
        ''' <summary>
        ''' nTableID, nRunID and nCustNum are three Integers in a row, and a swap compiles. This is
        ''' the only form of the call.
        ''' </summary>
        Public Sub GADeleteInputStatsEx(ByVal nTableID As Integer, ByVal nRunID As Integer, ByVal nCustNum As Integer) Implements DaldeVex.GaltaTo.GaltaToSoap.GADeleteInputStatsEx
            ' The three Integers go to the channel in the order nTableID, nRunID, nCustNum. For
            ' example, GADeleteInputStatsEx(2, 7, 5) sends table 2, run 7 and customer 5.
            MyBase.Channel.GADeleteInputStatsEx(nTableID, nRunID, nCustNum)
        End Sub
        
        ''' <summary>
        ''' Returns the response object, which the Sub overload below discards after it arrives.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GASaveInputStats(ByVal request As DaldeVex.GaltaTo.GASaveInputStatsRequest) As DaldeVex.GaltaTo.GASaveInputStatsResponse Implements DaldeVex.GaltaTo.GaltaToSoap.GASaveInputStats
            Return MyBase.Channel.GASaveInputStats(request)
        End Function
        
        ''' <summary>
        ''' The three Integer counts come first, then six Doubles in a fixed order: PPT, HR, EC,
        ''' each as a delta and then a stdev. A swap among the Doubles compiles. Nothing comes back
        ''' to the caller, but the call still waits for the reply and throws on failure.
        ''' </summary>
        Public Sub GASaveInputStats(ByVal nRunID As Integer, ByVal bLong As Boolean, ByVal sInput As String, ByVal nInputType As Integer, ByVal sInputSymbol As String, ByVal bInputRequired As Boolean, ByVal sInputCondition As String, ByVal sInputTimeFrame As String, ByVal nIterations As Integer, ByVal nUsed As Integer, ByVal nRemoved As Integer, ByVal dDeltaFitness_PPT As Double, ByVal dStdev_PPT As Double, ByVal dDeltaFitness_HR As Double, ByVal dStdev_HR As Double, ByVal dDeltaFitness_EC As Double, ByVal dStdev_EC As Double)
            Dim inValue As DaldeVex.GaltaTo.GASaveInputStatsRequest = New DaldeVex.GaltaTo.GASaveInputStatsRequest()
            inValue.Body = New DaldeVex.GaltaTo.GASaveInputStatsRequestBody()
            inValue.Body.nRunID = nRunID
            inValue.Body.bLong = bLong
            inValue.Body.sInput = sInput
            ' nInputType is an Integer between two Strings, so a String passed there fails to
            ' compile in a file with Option Strict On.
            inValue.Body.nInputType = nInputType
            inValue.Body.sInputSymbol = sInputSymbol
            inValue.Body.bInputRequired = bInputRequired
            inValue.Body.sInputCondition = sInputCondition
            inValue.Body.sInputTimeFrame = sInputTimeFrame
            inValue.Body.nIterations = nIterations
            inValue.Body.nUsed = nUsed
            ' nIterations, nUsed and nRemoved are not checked against each other. For example, 10
            ' iterations with 8 used and 5 removed go out as given.
            inValue.Body.nRemoved = nRemoved
            ' No Double is checked for NaN or infinity here. For example, a standard deviation
            ' computed from zero samples as 0/0 gives NaN and is sent as is.
            inValue.Body.dDeltaFitness_PPT = dDeltaFitness_PPT
            inValue.Body.dStdev_PPT = dStdev_PPT
            inValue.Body.dDeltaFitness_HR = dDeltaFitness_HR
            inValue.Body.dStdev_HR = dStdev_HR
            inValue.Body.dDeltaFitness_EC = dDeltaFitness_EC
            inValue.Body.dStdev_EC = dStdev_EC
            Dim retVal As DaldeVex.GaltaTo.GASaveInputStatsResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).GASaveInputStats(inValue)
        End Sub
        
        ''' <summary>
        ''' The Ex request adds nTableID, so a GASaveInputStatsRequest cannot be passed here.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GASaveInputStatsEx(ByVal request As DaldeVex.GaltaTo.GASaveInputStatsExRequest) As DaldeVex.GaltaTo.GASaveInputStatsExResponse Implements DaldeVex.GaltaTo.GaltaToSoap.GASaveInputStatsEx
            Return MyBase.Channel.GASaveInputStatsEx(request)
        End Function
        
        ''' <summary>
        ''' This is the same as GASaveInputStats, with nTableID added in front.
        ''' </summary>
        Public Sub GASaveInputStatsEx(ByVal nTableID As Integer, ByVal nRunID As Integer, ByVal bLong As Boolean, ByVal sInput As String, ByVal nInputType As Integer, ByVal sInputSymbol As String, ByVal bInputRequired As Boolean, ByVal sInputCondition As String, ByVal sInputTimeFrame As String, ByVal nIterations As Integer, ByVal nUsed As Integer, ByVal nRemoved As Integer, ByVal dDeltaFitness_PPT As Double, ByVal dStdev_PPT As Double, ByVal dDeltaFitness_HR As Double, ByVal dStdev_HR As Double, ByVal dDeltaFitness_EC As Double, ByVal dStdev_EC As Double)
            Dim inValue As DaldeVex.GaltaTo.GASaveInputStatsExRequest = New DaldeVex.GaltaTo.GASaveInputStatsExRequest()
            inValue.Body = New DaldeVex.GaltaTo.GASaveInputStatsExRequestBody()
            inValue.Body.nTableID = nTableID
            inValue.Body.nRunID = nRunID
            inValue.Body.bLong = bLong
            inValue.Body.sInput = sInput
            inValue.Body.nInputType = nInputType
            inValue.Body.sInputSymbol = sInputSymbol
            inValue.Body.bInputRequired = bInputRequired
            inValue.Body.sInputCondition = sInputCondition
            inValue.Body.sInputTimeFrame = sInputTimeFrame
            inValue.Body.nIterations = nIterations
            inValue.Body.nUsed = nUsed
            inValue.Body.nRemoved = nRemoved
            inValue.Body.dDeltaFitness_PPT = dDeltaFitness_PPT
            inValue.Body.dStdev_PPT = dStdev_PPT
            inValue.Body.dDeltaFitness_HR = dDeltaFitness_HR
            inValue.Body.dStdev_HR = dStdev_HR
            inValue.Body.dDeltaFitness_EC = dDeltaFitness_EC
            inValue.Body.dStdev_EC = dStdev_EC
            ' The Sub waits for this reply, so a fault here reaches the caller as an exception.
            Dim retVal As DaldeVex.GaltaTo.GASaveInputStatsExResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).GASaveInputStatsEx(inValue)
        End Sub
        
        ''' <summary>
        ''' All eleven arrays and the Integer result stay inside the response body in this form.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GAGetInputs(ByVal request As DaldeVex.GaltaTo.GAGetInputsRequest) As DaldeVex.GaltaTo.GAGetInputsResponse Implements DaldeVex.GaltaTo.GaltaToSoap.GAGetInputs
            Return MyBase.Channel.GAGetInputs(request)
        End Function
        
        ''' <summary>
        ''' Eleven ByRef arrays are sent in and replaced. Each is copied back on its own, and their
        ''' lengths are not compared here, so check them before indexing across them. The Integer
        ''' result is returned separately from the arrays.
        ''' </summary>
        Public Function GAGetInputs(ByVal nMaxInputs As Integer, ByVal bLong As Boolean, ByVal sHashStartAfter As String, ByRef asInputs As DaldeVex.GaltaTo.ArrayOfString, ByRef asSymbols As DaldeVex.GaltaTo.ArrayOfString, ByRef asConditions As DaldeVex.GaltaTo.ArrayOfString, ByRef anInputType As DaldeVex.GaltaTo.ArrayOfInt, ByRef asHash As DaldeVex.GaltaTo.ArrayOfString, ByRef afRankPPT As DaldeVex.GaltaTo.ArrayOfFloat, ByRef anNumRunsPPT As DaldeVex.GaltaTo.ArrayOfInt, ByRef afRankHR As DaldeVex.GaltaTo.ArrayOfFloat, ByRef anNumRunsHR As DaldeVex.GaltaTo.ArrayOfInt, ByRef afRankEC As DaldeVex.GaltaTo.ArrayOfFloat, ByRef anNumRunsEC As DaldeVex.GaltaTo.ArrayOfInt) As Integer
            Dim inValue As DaldeVex.GaltaTo.GAGetInputsRequest = New DaldeVex.GaltaTo.GAGetInputsRequest()
            inValue.Body = New DaldeVex.GaltaTo.GAGetInputsRequestBody()
            ' nMaxInputs and sHashStartAfter go out as given. This method makes a single request,
            ' and any repeat with a different sHashStartAfter is left to the caller.
            inValue.Body.nMaxInputs = nMaxInputs
            inValue.Body.bLong = bLong
            inValue.Body.sHashStartAfter = sHashStartAfter
            ' The eleven ByRef arrays go out with their current contents. Passing Nothing for any
            ' of them places Nothing in the body.
            inValue.Body.asInputs = asInputs
            inValue.Body.asSymbols = asSymbols
            inValue.Body.asConditions = asConditions
            inValue.Body.anInputType = anInputType
            inValue.Body.asHash = asHash
            inValue.Body.afRankPPT = afRankPPT
            inValue.Body.anNumRunsPPT = anNumRunsPPT
            inValue.Body.afRankHR = afRankHR
            inValue.Body.anNumRunsHR = anNumRunsHR
            inValue.Body.afRankEC = afRankEC
            inValue.Body.anNumRunsEC = anNumRunsEC
            Dim retVal As DaldeVex.GaltaTo.GAGetInputsResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).GAGetInputs(inValue)
            ' The copy-backs run in the same order as the sends above. If the call throws, none of
            ' the eleven arrays is touched.
            asInputs = retVal.Body.asInputs
            asSymbols = retVal.Body.asSymbols
            asConditions = retVal.Body.asConditions
            anInputType = retVal.Body.anInputType
            asHash = retVal.Body.asHash
            afRankPPT = retVal.Body.afRankPPT
            anNumRunsPPT = retVal.Body.anNumRunsPPT
            afRankHR = retVal.Body.afRankHR
            anNumRunsHR = retVal.Body.anNumRunsHR
            afRankEC = retVal.Body.afRankEC
            anNumRunsEC = retVal.Body.anNumRunsEC
            ' The Integer result is returned separately. For example, a result of 4 does not mean
            ' each array holds 4 items, since nothing here compares them.
            Return retVal.Body.GAGetInputsResult
        End Function
        
        ''' <summary>
        ''' Takes the Ex request, which adds nTableID to the GAGetInputs fields.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GAGetInputsEx(ByVal request As DaldeVex.GaltaTo.GAGetInputsExRequest) As DaldeVex.GaltaTo.GAGetInputsExResponse Implements DaldeVex.GaltaTo.GaltaToSoap.GAGetInputsEx
            Return MyBase.Channel.GAGetInputsEx(request)
        End Function
        
        ''' <summary>
        ''' This is the same as GAGetInputs, with nTableID added in front.
        ''' </summary>
        Public Function GAGetInputsEx(ByVal nTableID As Integer, ByVal nMaxInputs As Integer, ByVal bLong As Boolean, ByVal sHashStartAfter As String, ByRef asInputs As DaldeVex.GaltaTo.ArrayOfString, ByRef asSymbols As DaldeVex.GaltaTo.ArrayOfString, ByRef asConditions As DaldeVex.GaltaTo.ArrayOfString, ByRef anInputType As DaldeVex.GaltaTo.ArrayOfInt, ByRef asHash As DaldeVex.GaltaTo.ArrayOfString, ByRef afRankPPT As DaldeVex.GaltaTo.ArrayOfFloat, ByRef anNumRunsPPT As DaldeVex.GaltaTo.ArrayOfInt, ByRef afRankHR As DaldeVex.GaltaTo.ArrayOfFloat, ByRef anNumRunsHR As DaldeVex.GaltaTo.ArrayOfInt, ByRef afRankEC As DaldeVex.GaltaTo.ArrayOfFloat, ByRef anNumRunsEC As DaldeVex.GaltaTo.ArrayOfInt) As Integer
            Dim inValue As DaldeVex.GaltaTo.GAGetInputsExRequest = New DaldeVex.GaltaTo.GAGetInputsExRequest()
            inValue.Body = New DaldeVex.GaltaTo.GAGetInputsExRequestBody()
            ' nTableID is the only field set here that GAGetInputs does not set. The eleven arrays
            ' are sent and copied back the same way.
            inValue.Body.nTableID = nTableID
            inValue.Body.nMaxInputs = nMaxInputs
            inValue.Body.bLong = bLong
            inValue.Body.sHashStartAfter = sHashStartAfter
            inValue.Body.asInputs = asInputs
            inValue.Body.asSymbols = asSymbols
            inValue.Body.asConditions = asConditions
            inValue.Body.anInputType = anInputType
            inValue.Body.asHash = asHash
            inValue.Body.afRankPPT = afRankPPT
            inValue.Body.anNumRunsPPT = anNumRunsPPT
            inValue.Body.afRankHR = afRankHR
            inValue.Body.anNumRunsHR = anNumRunsHR
            inValue.Body.afRankEC = afRankEC
            inValue.Body.anNumRunsEC = anNumRunsEC
            Dim retVal As DaldeVex.GaltaTo.GAGetInputsExResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).GAGetInputsEx(inValue)
            ' As in GAGetInputs, each array is reassigned from the reply on its own line, and a
            ' thrown call leaves all of them as the caller passed them.
            asInputs = retVal.Body.asInputs
            asSymbols = retVal.Body.asSymbols
            asConditions = retVal.Body.asConditions
            anInputType = retVal.Body.anInputType
            asHash = retVal.Body.asHash
            afRankPPT = retVal.Body.afRankPPT
            anNumRunsPPT = retVal.Body.anNumRunsPPT
            afRankHR = retVal.Body.afRankHR
            anNumRunsHR = retVal.Body.anNumRunsHR
            afRankEC = retVal.Body.afRankEC
            anNumRunsEC = retVal.Body.anNumRunsEC
            Return retVal.Body.GAGetInputsExResult
        End Function
        
        ''' <summary>
        ''' Takes the request whole, so its twenty fields can be set by name on the body instead of
        ''' by position.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GASaveHighQualityRuleEx(ByVal request As DaldeVex.GaltaTo.GASaveHighQualityRuleExRequest) As DaldeVex.GaltaTo.GASaveHighQualityRuleExResponse Implements DaldeVex.GaltaTo.GaltaToSoap.GASaveHighQualityRuleEx
            Return MyBase.Channel.GASaveHighQualityRuleEx(request)
        End Function
        
        ''' <summary>
        ''' fHR, fPPT, fAvgBarsInTrade, fUniqueness and fEC are five Singles in a row, so a Double
        ''' needs CSng under Option Strict and a swap among them compiles. The Integer result is
        ''' returned as the reply gives it.
        ''' </summary>
        Public Function GASaveHighQualityRuleEx(ByVal nCustNum As Integer, ByVal sRuleXML As String, ByVal sGenes As String, ByVal bLong As Boolean, ByVal sProfileName As String, ByVal sStrategyName As String, ByVal sFitness As String, ByVal sTimeFrame As String, ByVal nNumDataSamples As Integer, ByVal nNumSymbols As Integer, ByVal nNumDataValidation As Integer, ByVal dTrainingPeriodStart As Date, ByVal dTrainingPeriodEnd As Date, ByVal nHits As Integer, ByVal fHR As Single, ByVal fPPT As Single, ByVal fAvgBarsInTrade As Single, ByVal fUniqueness As Single, ByVal fEC As Single, ByVal nNumActiveGenes As Integer) As Integer
            Dim inValue As DaldeVex.GaltaTo.GASaveHighQualityRuleExRequest = New DaldeVex.GaltaTo.GASaveHighQualityRuleExRequest()
            inValue.Body = New DaldeVex.GaltaTo.GASaveHighQualityRuleExRequestBody()
            inValue.Body.nCustNum = nCustNum
            ' sRuleXML is placed in the body as a plain String. No XML parsing happens here, and
            ' the SOAP serialiser escapes characters such as < inside it rather than sending them
            ' as markup.
            inValue.Body.sRuleXML = sRuleXML
            inValue.Body.sGenes = sGenes
            inValue.Body.bLong = bLong
            inValue.Body.sProfileName = sProfileName
            inValue.Body.sStrategyName = sStrategyName
            inValue.Body.sFitness = sFitness
            inValue.Body.sTimeFrame = sTimeFrame
            inValue.Body.nNumDataSamples = nNumDataSamples
            inValue.Body.nNumSymbols = nNumSymbols
            inValue.Body.nNumDataValidation = nNumDataValidation
            inValue.Body.dTrainingPeriodStart = dTrainingPeriodStart
            inValue.Body.dTrainingPeriodEnd = dTrainingPeriodEnd
            ' nHits and the five Singles after it are not checked against one another. For
            ' example, an nHits of 0 with an fHR of 0.75 is sent as given.
            inValue.Body.nHits = nHits
            ' Each Single holds about seven significant digits. For example, 0.123456789 computed
            ' as a Double arrives as about 0.1234568 after CSng.
            inValue.Body.fHR = fHR
            inValue.Body.fPPT = fPPT
            inValue.Body.fAvgBarsInTrade = fAvgBarsInTrade
            inValue.Body.fUniqueness = fUniqueness
            inValue.Body.fEC = fEC
            inValue.Body.nNumActiveGenes = nNumActiveGenes
            Dim retVal As DaldeVex.GaltaTo.GASaveHighQualityRuleExResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).GASaveHighQualityRuleEx(inValue)
            Return retVal.Body.GASaveHighQualityRuleExResult
        End Function
        
        ''' <summary>
        ''' Code holding a prepared CreateNewCustomerRecordRequest can send it here directly.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function CreateNewCustomerRecord(ByVal request As DaldeVex.GaltaTo.CreateNewCustomerRecordRequest) As DaldeVex.GaltaTo.CreateNewCustomerRecordResponse Implements DaldeVex.GaltaTo.GaltaToSoap.CreateNewCustomerRecord
            Return MyBase.Channel.CreateNewCustomerRecord(request)
        End Function
        
        ''' <summary>
        ''' All four parameters are String, so the order has to be kept by hand.
        ''' </summary>
        Public Function CreateNewCustomerRecord(ByVal sSiteKey As String, ByVal sProduct As String, ByVal sUserId As String, ByVal sEmail As String) As Integer
            Dim inValue As DaldeVex.GaltaTo.CreateNewCustomerRecordRequest = New DaldeVex.GaltaTo.CreateNewCustomerRecordRequest()
            inValue.Body = New DaldeVex.GaltaTo.CreateNewCustomerRecordRequestBody()
            ' sSiteKey comes first here, where most calls put their key last. sEmail is sent
            ' without any format check.
            inValue.Body.sSiteKey = sSiteKey
            inValue.Body.sProduct = sProduct
            inValue.Body.sUserId = sUserId
            inValue.Body.sEmail = sEmail
            Dim retVal As DaldeVex.GaltaTo.CreateNewCustomerRecordResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).CreateNewCustomerRecord(inValue)
            ' The Integer result is returned as the reply gives it. This method adds no check for
            ' a zero or negative value.
            Return retVal.Body.CreateNewCustomerRecordResult
        End Function
        
        ''' <summary>
        ''' Returns the response object, with the build number, both flags and the String result
        ''' inside its body.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetProductVersion(ByVal request As DaldeVex.GaltaTo.GetProductVersionRequest) As DaldeVex.GaltaTo.GetProductVersionResponse Implements DaldeVex.GaltaTo.GaltaToSoap.GetProductVersion
            Return MyBase.Channel.GetProductVersion(request)
        End Function
        
        ''' <summary>
        ''' sBuildNumber, bSkipUpdateForNow and bAutomaticUpdates are sent with their current values
        ''' and replaced by the reply. The String result is returned separately from them.
        ''' </summary>
        Public Function GetProductVersion(ByVal sSiteKey As String, ByVal nCustNum As Integer, ByVal sProduct As String, ByVal sReleaseType As String, ByRef sBuildNumber As String, ByRef bSkipUpdateForNow As Boolean, ByRef bAutomaticUpdates As Boolean) As String
            Dim inValue As DaldeVex.GaltaTo.GetProductVersionRequest = New DaldeVex.GaltaTo.GetProductVersionRequest()
            inValue.Body = New DaldeVex.GaltaTo.GetProductVersionRequestBody()
            inValue.Body.sSiteKey = sSiteKey
            inValue.Body.nCustNum = nCustNum
            inValue.Body.sProduct = sProduct
            inValue.Body.sReleaseType = sReleaseType
            ' The three ByRef values go out with their current contents. For example, a caller
            ' passing True for bSkipUpdateForNow sends True and then sees whatever the reply
            ' holds.
            inValue.Body.sBuildNumber = sBuildNumber
            inValue.Body.bSkipUpdateForNow = bSkipUpdateForNow
            inValue.Body.bAutomaticUpdates = bAutomaticUpdates
            Dim retVal As DaldeVex.GaltaTo.GetProductVersionResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).GetProductVersion(inValue)
            sBuildNumber = retVal.Body.sBuildNumber
            bSkipUpdateForNow = retVal.Body.bSkipUpdateForNow
            bAutomaticUpdates = retVal.Body.bAutomaticUpdates
            ' The String result is independent of sBuildNumber. The two can differ, and nothing
            ' here reconciles them.
            Return retVal.Body.GetProductVersionResult
        End Function
        
        ''' <summary>
        ''' Advanced hides this form from the default IntelliSense list. The overload below builds
        ''' the same request from six arguments.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetAppSetting(ByVal request As DaldeVex.GaltaTo.GetAppSettingRequest) As DaldeVex.GaltaTo.GetAppSettingResponse Implements DaldeVex.GaltaTo.GaltaToSoap.GetAppSetting
            Return MyBase.Channel.GetAppSetting(request)
        End Function
        
        ''' <summary>
        ''' sDefault is sent to the service. The result is only what the reply holds, and this
        ''' method never falls back to sDefault on its own.
        ''' </summary>
        Public Function GetAppSetting(ByVal sSiteKey As String, ByVal nCustNum As Integer, ByVal sApplication As String, ByVal sSection As String, ByVal sItem As String, ByVal sDefault As String) As String
            Dim inValue As DaldeVex.GaltaTo.GetAppSettingRequest = New DaldeVex.GaltaTo.GetAppSettingRequest()
            inValue.Body = New DaldeVex.GaltaTo.GetAppSettingRequestBody()
            inValue.Body.sSiteKey = sSiteKey
            inValue.Body.nCustNum = nCustNum
            ' sApplication, sSection, sItem and sDefault are four adjacent Strings, so passing
            ' them in the wrong order compiles.
            inValue.Body.sApplication = sApplication
            inValue.Body.sSection = sSection
            inValue.Body.sItem = sItem
            inValue.Body.sDefault = sDefault
            Dim retVal As DaldeVex.GaltaTo.GetAppSettingResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).GetAppSetting(inValue)
            ' Nothing or an empty String from the reply is returned as is. A caller that wants
            ' sDefault in that case has to substitute it itself.
            Return retVal.Body.GetAppSettingResult
        End Function
        
        ''' <summary>
        ''' The three arrays stay inside the response body here; the overload below copies them into
        ''' ByRef arguments.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetNorverixStrategyVersions(ByVal request As DaldeVex.GaltaTo.GetNorverixStrategyVersionsRequest) As DaldeVex.GaltaTo.GetNorverixStrategyVersionsResponse Implements DaldeVex.GaltaTo.GaltaToSoap.GetNorverixStrategyVersions
            Return MyBase.Channel.GetNorverixStrategyVersions(request)
        End Function
        
        ''' <summary>
        ''' All three ByRef arrays are sent in and replaced. Their lengths are not compared here.
        ''' </summary>
        Public Function GetNorverixStrategyVersions(ByVal sSiteKey As String, ByVal nCustNum As Integer, ByVal nClientVersion As Integer, ByRef asVersions As DaldeVex.GaltaTo.ArrayOfString, ByRef adVersionsDate As DaldeVex.GaltaTo.ArrayOfDateTime, ByRef abVersionsOverwrite As DaldeVex.GaltaTo.ArrayOfBoolean) As Integer
            Dim inValue As DaldeVex.GaltaTo.GetNorverixStrategyVersionsRequest = New DaldeVex.GaltaTo.GetNorverixStrategyVersionsRequest()
            inValue.Body = New DaldeVex.GaltaTo.GetNorverixStrategyVersionsRequestBody()
            inValue.Body.sSiteKey = sSiteKey
            inValue.Body.nCustNum = nCustNum
            ' nClientVersion is an Integer right after nCustNum, so swapping the two compiles.
            inValue.Body.nClientVersion = nClientVersion
            inValue.Body.asVersions = asVersions
            inValue.Body.adVersionsDate = adVersionsDate
            inValue.Body.abVersionsOverwrite = abVersionsOverwrite
            Dim retVal As DaldeVex.GaltaTo.GetNorverixStrategyVersionsResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).GetNorverixStrategyVersions(inValue)
            ' Each array is replaced separately. For example, three versions with two dates come
            ' back as given, so check counts before pairing by index.
            asVersions = retVal.Body.asVersions
            adVersionsDate = retVal.Body.adVersionsDate
            abVersionsOverwrite = retVal.Body.abVersionsOverwrite
            Return retVal.Body.GetNorverixStrategyVersionsResult
        End Function
        
        ''' <summary>
        ''' Returns the response object; its body holds the String that the overload below returns.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function LogStartApp(ByVal request As DaldeVex.GaltaTo.LogStartAppRequest) As DaldeVex.GaltaTo.LogStartAppResponse Implements DaldeVex.GaltaTo.GaltaToSoap.LogStartApp
            Return MyBase.Channel.LogStartApp(request)
        End Function
        
        ''' <summary>
        ''' The String result is returned as the service gives it.
        ''' </summary>
        Public Function LogStartApp(ByVal sSiteKey As String, ByVal nCustNum As Integer, ByVal sProduct As String, ByVal sProductVersion As String, ByVal sClient As String) As String
            Dim inValue As DaldeVex.GaltaTo.LogStartAppRequest = New DaldeVex.GaltaTo.LogStartAppRequest()
            inValue.Body = New DaldeVex.GaltaTo.LogStartAppRequestBody()
            inValue.Body.sSiteKey = sSiteKey
            inValue.Body.nCustNum = nCustNum
            inValue.Body.sProduct = sProduct
            inValue.Body.sProductVersion = sProductVersion
            ' sClient is the third String in a row after sProduct and sProductVersion, and each is
            ' placed by position.
            inValue.Body.sClient = sClient
            Dim retVal As DaldeVex.GaltaTo.LogStartAppResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).LogStartApp(inValue)
            Return retVal.Body.LogStartAppResult
        End Function
        
        ''' <summary>
        ''' This form hands the response back, unlike the Sub overload below.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function LogStopApp(ByVal request As DaldeVex.GaltaTo.LogStopAppRequest) As DaldeVex.GaltaTo.LogStopAppResponse Implements DaldeVex.GaltaTo.GaltaToSoap.LogStopApp
            Return MyBase.Channel.LogStopApp(request)
        End Function
        
        ''' <summary>
        ''' sSiteKey and sSessionId are both String, so swapping them compiles. The reply is
        ''' dropped.
        ''' </summary>
        Public Sub LogStopApp(ByVal sSiteKey As String, ByVal sSessionId As String)
            Dim inValue As DaldeVex.GaltaTo.LogStopAppRequest = New DaldeVex.GaltaTo.LogStopAppRequest()
            inValue.Body = New DaldeVex.GaltaTo.LogStopAppRequestBody()
            inValue.Body.sSiteKey = sSiteKey
            inValue.Body.sSessionId = sSessionId
            ' The call blocks until the reply arrives even though nothing is returned, so a slow
            ' service delays the caller here.
            Dim retVal As DaldeVex.GaltaTo.LogStopAppResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).LogStopApp(inValue)
        End Sub
        
        ''' <summary>
        ''' Code holding a prepared LogAppActivityRequest can send it here without building a new
        ''' one.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function LogAppActivity(ByVal request As DaldeVex.GaltaTo.LogAppActivityRequest) As DaldeVex.GaltaTo.LogAppActivityResponse Implements DaldeVex.GaltaTo.GaltaToSoap.LogAppActivity
            Return MyBase.Channel.LogAppActivity(request)
        End Function
        
        ''' <summary>
        ''' sActionId and sActionDesc are adjacent Strings. The reply is dropped after it arrives.
        ''' </summary>
        Public Sub LogAppActivity(ByVal sSiteKey As String, ByVal nCustNum As Integer, ByVal sProduct As String, ByVal sProductVersion As String, ByVal sActionId As String, ByVal sActionDesc As String)
            Dim inValue As DaldeVex.GaltaTo.LogAppActivityRequest = New DaldeVex.GaltaTo.LogAppActivityRequest()
            inValue.Body = New DaldeVex.GaltaTo.LogAppActivityRequestBody()
            inValue.Body.sSiteKey = sSiteKey
            inValue.Body.nCustNum = nCustNum
            inValue.Body.sProduct = sProduct
            inValue.Body.sProductVersion = sProductVersion
            inValue.Body.sActionId = sActionId
            inValue.Body.sActionDesc = sActionDesc
            ' A fault or timeout from the service still throws here, after the request has been
            ' sent.
            Dim retVal As DaldeVex.GaltaTo.LogAppActivityResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).LogAppActivity(inValue)
        End Sub
        
        ''' <summary>
        ''' Returns the response object, which the Sub overload below discards.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function SetLicenseKeyOwner(ByVal request As DaldeVex.GaltaTo.SetLicenseKeyOwnerRequest) As DaldeVex.GaltaTo.SetLicenseKeyOwnerResponse Implements DaldeVex.GaltaTo.GaltaToSoap.SetLicenseKeyOwner
            Return MyBase.Channel.SetLicenseKeyOwner(request)
        End Function
        
        ''' <summary>
        ''' sProduct and sLicenseKey are adjacent Strings. Nothing comes back, but failures still
        ''' throw.
        ''' </summary>
        Public Sub SetLicenseKeyOwner(ByVal sSiteKey As String, ByVal nCustNum As Integer, ByVal sProduct As String, ByVal sLicenseKey As String)
            Dim inValue As DaldeVex.GaltaTo.SetLicenseKeyOwnerRequest = New DaldeVex.GaltaTo.SetLicenseKeyOwnerRequest()
            inValue.Body = New DaldeVex.GaltaTo.SetLicenseKeyOwnerRequestBody()
            inValue.Body.sSiteKey = sSiteKey
            inValue.Body.nCustNum = nCustNum
            inValue.Body.sProduct = sProduct
            ' sLicenseKey is sent as given. No trimming or format check happens here.
            inValue.Body.sLicenseKey = sLicenseKey
            Dim retVal As DaldeVex.GaltaTo.SetLicenseKeyOwnerResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).SetLicenseKeyOwner(inValue)
        End Sub
        
        ''' <summary>
        ''' The Integer result stays inside the response body in this form.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetLicenseKeyOwner(ByVal request As DaldeVex.GaltaTo.GetLicenseKeyOwnerRequest) As DaldeVex.GaltaTo.GetLicenseKeyOwnerResponse Implements DaldeVex.GaltaTo.GaltaToSoap.GetLicenseKeyOwner
            Return MyBase.Channel.GetLicenseKeyOwner(request)
        End Function
        
        ''' <summary>
        ''' The Integer result is returned as the service gives it.
        ''' </summary>
        Public Function GetLicenseKeyOwner(ByVal sSiteKey As String, ByVal sProduct As String, ByVal sLicenseKey As String) As Integer
            Dim inValue As DaldeVex.GaltaTo.GetLicenseKeyOwnerRequest = New DaldeVex.GaltaTo.GetLicenseKeyOwnerRequest()
            inValue.Body = New DaldeVex.GaltaTo.GetLicenseKeyOwnerRequestBody()
            ' sSiteKey, sProduct and sLicenseKey are three Strings in a row, so their order is
            ' kept only by position.
            inValue.Body.sSiteKey = sSiteKey
            inValue.Body.sProduct = sProduct
            inValue.Body.sLicenseKey = sLicenseKey
            Dim retVal As DaldeVex.GaltaTo.GetLicenseKeyOwnerResponse = CType(Me,DaldeVex.GaltaTo.GaltaToSoap).GetLicenseKeyOwner(inValue)
            ' A zero or negative value from the reply is not treated as a failure here; its
            ' meaning is left to the caller.
            Return retVal.Body.GetLicenseKeyOwnerResult
        End Function
    End Class
End Namespace
