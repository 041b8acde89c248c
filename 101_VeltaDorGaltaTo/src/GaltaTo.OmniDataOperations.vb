' Client-side proxy calls for a remote SOAP service: omni-data settings and corrections, an
' earnings calendar, and strategy and account operations keyed by a Dalriza ID and password.
' Operations come in three call styles that all funnel into the base SoapHttpClientProtocol: a
' blocking call through Invoke, a Begin/End pair over IAsyncResult, and an event-based Async form
' that raises a Completed event. Every style packs the arguments into an Object array in
' declaration order and reads replies from a results array whose slot 0 is the return value and
' later slots are the ByRef parameters in order. The Async forms share one lazily created
' completion delegate per operation, held in a field of this class.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


Partial Public Class GaltaTo
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    ''' <summary>
    ''' Document/literal wrapped style puts each parameter as a child element, named after the
    ''' parameter, inside a wrapper element named after the operation, so renaming or reordering
    ''' parameters here changes the message the server receives.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/GetOmniDataSettingsV2", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function GetOmniDataSettingsV2(ByVal nCustNum As Integer, ByRef asItems() As String, ByRef asValues() As String, ByVal sKey As String) As Integer
        ' Invoke finds this method's SOAP metadata by the name string, so the string must match
        ' the method name exactly; the Begin and Async forms pass the same string to reuse this
        ' method's attribute.
        Dim results() As Object = Me.Invoke("GetOmniDataSettingsV2", New Object() {nCustNum, asItems, asValues, sKey})
        ' The caller's arrays are replaced by the deserialized reply arrays, not filled in;
        ' whatever was passed in only travels in the request.
        asItems = CType(results(1),String())
        asValues = CType(results(2),String())
        ' With Option Strict Off, CType of a Nothing slot to a value type gives its default, so a
        ' missing return element reads as 0 here.
        Return CType(results(0),Integer)
    End Function
    
    ''' <summary>
    ''' The in-out arrays are taken ByVal because the reply only reaches the caller through
    ''' EndGetOmniDataSettingsV2; the values passed here are just sent in the request.
    ''' </summary>
    Public Function BeginGetOmniDataSettingsV2(ByVal nCustNum As Integer, ByVal asItems() As String, ByVal asValues() As String, ByVal sKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("GetOmniDataSettingsV2", New Object() {nCustNum, asItems, asValues, sKey}, callback, asyncState)
    End Function
    
    ''' <summary>
    ''' asyncResult must be the object returned by the matching Begin call; EndInvoke waits for the
    ''' reply if it has not arrived and throws any fault or transport error the call met.
    ''' </summary>
    Public Function EndGetOmniDataSettingsV2(ByVal asyncResult As System.IAsyncResult, ByRef asItems() As String, ByRef asValues() As String) As Integer
        ' The slot layout matches the blocking call, so results(1) is asItems and results(2) is
        ' asValues.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        asItems = CType(results(1),String())
        asValues = CType(results(2),String())
        Return CType(results(0),Integer)
    End Function
    
    ''' <summary>
    ''' Passing Nothing as userState lets several of these calls be outstanding at once without a
    ''' key to tell them apart.
    ''' </summary>
    Public Overloads Sub GetOmniDataSettingsV2Async(ByVal nCustNum As Integer, ByVal asItems() As String, ByVal asValues() As String, ByVal sKey As String)
        Me.GetOmniDataSettingsV2Async(nCustNum, asItems, asValues, sKey, Nothing)
    End Sub
    
    ''' <summary>
    ''' A non-Nothing userState keys the pending call in the base class, so it must not already be
    ''' in use by another pending call and can later be passed to CancelAsync.
    ''' </summary>
    Public Overloads Sub GetOmniDataSettingsV2Async(ByVal nCustNum As Integer, ByVal asItems() As String, ByVal asValues() As String, ByVal sKey As String, ByVal userState As Object)
        ' The completion delegate is created on first use and then reused by later calls instead
        ' of allocating one per call.
        If (Me.GetOmniDataSettingsV2OperationCompleted Is Nothing) Then
            Me.GetOmniDataSettingsV2OperationCompleted = AddressOf Me.OnGetOmniDataSettingsV2OperationCompleted
        End If
        ' InvokeAsync returns at once; when the reply arrives the delegate runs through the
        ' synchronization context that was current at this call, so handlers of the Completed
        ' event can touch UI objects created on that thread.
        Me.InvokeAsync("GetOmniDataSettingsV2", New Object() {nCustNum, asItems, asValues, sKey}, Me.GetOmniDataSettingsV2OperationCompleted, userState)
    End Sub
    
    ''' <summary>
    ''' arg is the InvokeCompletedEventArgs built by the base class; it carries the raw results
    ''' array, any error, the cancelled flag and the userState given to the Async call.
    ''' </summary>
    Private Sub OnGetOmniDataSettingsV2OperationCompleted(ByVal arg As Object)
        ' GetOmniDataSettingsV2CompletedEvent is the backing delegate of the event; when nothing
        ' has subscribed the reply is dropped without any cast or allocation.
        If (Not (Me.GetOmniDataSettingsV2CompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' The whole results array is handed on, so the event args see the same slot layout as
            ' the blocking call, with the return value in slot 0.
            RaiseEvent GetOmniDataSettingsV2Completed(Me, New GetOmniDataSettingsV2CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Unlike GetOmniDataSettingsV2 there is no nCustNum here; sKey is still sent as the last
    ''' element.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/GetOmniDataCorrections", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function GetOmniDataCorrections(ByVal dSinceDate As Date, ByRef dMostRecentPostedDate As Date, ByRef asCountry() As String, ByRef asExchange() As String, ByRef anSymbolType() As Short, ByRef asSymbol() As String, ByRef anPeriodicity() As Short, ByRef anCompression() As Short, ByVal sKey As String) As Integer
        ' dMostRecentPostedDate is sent in the request as well as read back, so its starting value
        ' goes to the server before being overwritten.
        Dim results() As Object = Me.Invoke("GetOmniDataCorrections", New Object() {dSinceDate, dMostRecentPostedDate, asCountry, asExchange, anSymbolType, asSymbol, anPeriodicity, anCompression, sKey})
        ' Slots follow the ByRef order: 1 is dMostRecentPostedDate, 2 to 7 are asCountry,
        ' asExchange, anSymbolType, asSymbol, anPeriodicity and anCompression; dSinceDate and sKey
        ' are in-only and take no slot.
        dMostRecentPostedDate = CType(results(1),Date)
        asCountry = CType(results(2),String())
        asExchange = CType(results(3),String())
        ' anSymbolType, anPeriodicity and anCompression come back as Short arrays; CType only
        ' succeeds if the reply array really is Short(), so changing these declared types breaks
        ' the cast.
        anSymbolType = CType(results(4),Short())
        asSymbol = CType(results(5),String())
        anPeriodicity = CType(results(6),Short())
        anCompression = CType(results(7),Short())
        Return CType(results(0),Integer)
    End Function
    
    ''' <summary>
    ''' Begin takes every in-out parameter ByVal and only sends it; the updated values come back
    ''' through EndGetOmniDataCorrections.
    ''' </summary>
    Public Function BeginGetOmniDataCorrections(ByVal dSinceDate As Date, ByVal dMostRecentPostedDate As Date, ByVal asCountry() As String, ByVal asExchange() As String, ByVal anSymbolType() As Short, ByVal asSymbol() As String, ByVal anPeriodicity() As Short, ByVal anCompression() As Short, ByVal sKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("GetOmniDataCorrections", New Object() {dSinceDate, dMostRecentPostedDate, asCountry, asExchange, anSymbolType, asSymbol, anPeriodicity, anCompression, sKey}, callback, asyncState)
    End Function
    
    ''' <summary>
    ''' dSinceDate and sKey are absent here because they are in-only and have no slot in the reply.
    ''' </summary>
    Public Function EndGetOmniDataCorrections(ByVal asyncResult As System.IAsyncResult, ByRef dMostRecentPostedDate As Date, ByRef asCountry() As String, ByRef asExchange() As String, ByRef anSymbolType() As Short, ByRef asSymbol() As String, ByRef anPeriodicity() As Short, ByRef anCompression() As Short) As Integer
        Dim results() As Object = Me.EndInvoke(asyncResult)
        dMostRecentPostedDate = CType(results(1),Date)
        asCountry = CType(results(2),String())
        asExchange = CType(results(3),String())
        anSymbolType = CType(results(4),Short())
        asSymbol = CType(results(5),String())
        anPeriodicity = CType(results(6),Short())
        anCompression = CType(results(7),Short())
        Return CType(results(0),Integer)
    End Function
    
    Public Overloads Sub GetOmniDataCorrectionsAsync(ByVal dSinceDate As Date, ByVal dMostRecentPostedDate As Date, ByVal asCountry() As String, ByVal asExchange() As String, ByVal anSymbolType() As Short, ByVal asSymbol() As String, ByVal anPeriodicity() As Short, ByVal anCompression() As Short, ByVal sKey As String)
        Me.GetOmniDataCorrectionsAsync(dSinceDate, dMostRecentPostedDate, asCountry, asExchange, anSymbolType, asSymbol, anPeriodicity, anCompression, sKey, Nothing)
    End Sub
    
    ''' <summary>
    ''' Same lazily created delegate and userState rules as the GetOmniDataSettingsV2 Async form.
    ''' </summary>
    Public Overloads Sub GetOmniDataCorrectionsAsync(ByVal dSinceDate As Date, ByVal dMostRecentPostedDate As Date, ByVal asCountry() As String, ByVal asExchange() As String, ByVal anSymbolType() As Short, ByVal asSymbol() As String, ByVal anPeriodicity() As Short, ByVal anCompression() As Short, ByVal sKey As String, ByVal userState As Object)
        If (Me.GetOmniDataCorrectionsOperationCompleted Is Nothing) Then
            Me.GetOmniDataCorrectionsOperationCompleted = AddressOf Me.OnGetOmniDataCorrectionsOperationCompleted
        End If
        Me.InvokeAsync("GetOmniDataCorrections", New Object() {dSinceDate, dMostRecentPostedDate, asCountry, asExchange, anSymbolType, asSymbol, anPeriodicity, anCompression, sKey}, Me.GetOmniDataCorrectionsOperationCompleted, userState)
    End Sub
    
    Private Sub OnGetOmniDataCorrectionsOperationCompleted(ByVal arg As Object)
        ' Raising only when a subscriber exists means a call made with no handler still completes
        ' on the wire, but its results are lost.
        If (Not (Me.GetOmniDataCorrectionsCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent GetOmniDataCorrectionsCompleted(Me, New GetOmniDataCorrectionsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Here nCustNum and sKey come first and dSinceDate third, unlike the other operations that put
    ''' sKey last; the order matters because it fixes the element order in the request.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/GetEarningsCalendar", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function GetEarningsCalendar(ByVal nCustNum As Integer, ByVal sKey As String, ByVal dSinceDate As Date, ByRef asSymbol() As String, ByRef adDatePosted() As Date, ByRef adExpectedReportDate() As Date, ByRef afConsensusEstimate() As Single, ByRef dLastPostDate As Date, ByRef sErrorMsg As String) As Boolean
        ' sErrorMsg and dLastPostDate are sent as well as returned, so whatever the caller holds
        ' in them goes out in the request.
        Dim results() As Object = Me.Invoke("GetEarningsCalendar", New Object() {nCustNum, sKey, dSinceDate, asSymbol, adDatePosted, adExpectedReportDate, afConsensusEstimate, dLastPostDate, sErrorMsg})
        ' Reply slots: 1 asSymbol, 2 adDatePosted, 3 adExpectedReportDate, 4 afConsensusEstimate,
        ' 5 dLastPostDate, 6 sErrorMsg; nCustNum, sKey and dSinceDate take no slot.
        asSymbol = CType(results(1),String())
        adDatePosted = CType(results(2),Date())
        adExpectedReportDate = CType(results(3),Date())
        afConsensusEstimate = CType(results(4),Single())
        dLastPostDate = CType(results(5),Date)
        sErrorMsg = CType(results(6),String)
        ' The Boolean return and sErrorMsg are separate reply elements, so a caller has to read
        ' both.
        Return CType(results(0),Boolean)
    End Function
    
    Public Function BeginGetEarningsCalendar(ByVal nCustNum As Integer, ByVal sKey As String, ByVal dSinceDate As Date, ByVal asSymbol() As String, ByVal adDatePosted() As Date, ByVal adExpectedReportDate() As Date, ByVal afConsensusEstimate() As Single, ByVal dLastPostDate As Date, ByVal sErrorMsg As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("GetEarningsCalendar", New Object() {nCustNum, sKey, dSinceDate, asSymbol, adDatePosted, adExpectedReportDate, afConsensusEstimate, dLastPostDate, sErrorMsg}, callback, asyncState)
    End Function
    
    ''' <summary>
    ''' Only the six returned parameters appear here; the three in-only ones were fixed at Begin
    ''' time.
    ''' </summary>
    Public Function EndGetEarningsCalendar(ByVal asyncResult As System.IAsyncResult, ByRef asSymbol() As String, ByRef adDatePosted() As Date, ByRef adExpectedReportDate() As Date, ByRef afConsensusEstimate() As Single, ByRef dLastPostDate As Date, ByRef sErrorMsg As String) As Boolean
        Dim results() As Object = Me.EndInvoke(asyncResult)
        asSymbol = CType(results(1),String())
        adDatePosted = CType(results(2),Date())
        adExpectedReportDate = CType(results(3),Date())
        afConsensusEstimate = CType(results(4),Single())
        dLastPostDate = CType(results(5),Date)
        sErrorMsg = CType(results(6),String)
        Return CType(results(0),Boolean)
    End Function
    
    Public Overloads Sub GetEarningsCalendarAsync(ByVal nCustNum As Integer, ByVal sKey As String, ByVal dSinceDate As Date, ByVal asSymbol() As String, ByVal adDatePosted() As Date, ByVal adExpectedReportDate() As Date, ByVal afConsensusEstimate() As Single, ByVal dLastPostDate As Date, ByVal sErrorMsg As String)
        Me.GetEarningsCalendarAsync(nCustNum, sKey, dSinceDate, asSymbol, adDatePosted, adExpectedReportDate, afConsensusEstimate, dLastPostDate, sErrorMsg, Nothing)
    End Sub
    
    ''' <summary>
    ''' The nine request values are copied into a fresh Object array per call, so changing the
    ''' caller's variables after this returns does not alter the request already queued.
    ''' </summary>
    Public Overloads Sub GetEarningsCalendarAsync(ByVal nCustNum As Integer, ByVal sKey As String, ByVal dSinceDate As Date, ByVal asSymbol() As String, ByVal adDatePosted() As Date, ByVal adExpectedReportDate() As Date, ByVal afConsensusEstimate() As Single, ByVal dLastPostDate As Date, ByVal sErrorMsg As String, ByVal userState As Object)
        If (Me.GetEarningsCalendarOperationCompleted Is Nothing) Then
            Me.GetEarningsCalendarOperationCompleted = AddressOf Me.OnGetEarningsCalendarOperationCompleted
        End If
        Me.InvokeAsync("GetEarningsCalendar", New Object() {nCustNum, sKey, dSinceDate, asSymbol, adDatePosted, adExpectedReportDate, afConsensusEstimate, dLastPostDate, sErrorMsg}, Me.GetEarningsCalendarOperationCompleted, userState)
    End Sub
    
    Private Sub OnGetEarningsCalendarOperationCompleted(ByVal arg As Object)
        ' Casting arg to InvokeCompletedEventArgs only happens once a subscriber exists.
        If (Not (Me.GetEarningsCalendarCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent GetEarningsCalendarCompleted(Me, New GetEarningsCalendarCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Credentials travel as plain parameters of each strategy and account call rather than as
    ''' headers set on the proxy.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/EliteTraderNewStrategy", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function EliteTraderNewStrategy(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sStrategyName As String, ByRef sError As String) As Boolean
        ' results holds 2 entries, the Boolean and sError. sDalrizaID, sDalrizaPW and
        ' sStrategyName are in-only and are not returned.
        Dim results() As Object = Me.Invoke("EliteTraderNewStrategy", New Object() {sDalrizaID, sDalrizaPW, sStrategyName, sError})
        ' results(1) is sError because sError is the only ByRef parameter; a Nothing reply element
        ' leaves sError as Nothing.
        sError = CType(results(1),String)
        Return CType(results(0),Boolean)
    End Function
    
    Public Function BeginEliteTraderNewStrategy(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sStrategyName As String, ByVal sError As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("EliteTraderNewStrategy", New Object() {sDalrizaID, sDalrizaPW, sStrategyName, sError}, callback, asyncState)
    End Function
    
    ''' <summary>
    ''' Only sError is returned, so the End form needs nothing besides the IAsyncResult and that one
    ''' parameter.
    ''' </summary>
    Public Function EndEliteTraderNewStrategy(ByVal asyncResult As System.IAsyncResult, ByRef sError As String) As Boolean
        Dim results() As Object = Me.EndInvoke(asyncResult)
        sError = CType(results(1),String)
        Return CType(results(0),Boolean)
    End Function
    
    Public Overloads Sub EliteTraderNewStrategyAsync(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sStrategyName As String, ByVal sError As String)
        Me.EliteTraderNewStrategyAsync(sDalrizaID, sDalrizaPW, sStrategyName, sError, Nothing)
    End Sub
    
    Public Overloads Sub EliteTraderNewStrategyAsync(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sStrategyName As String, ByVal sError As String, ByVal userState As Object)
        If (Me.EliteTraderNewStrategyOperationCompleted Is Nothing) Then
            Me.EliteTraderNewStrategyOperationCompleted = AddressOf Me.OnEliteTraderNewStrategyOperationCompleted
        End If
        ' The four values are sent in the same order as the blocking call, with sError going out
        ' in the request as well.
        Me.InvokeAsync("EliteTraderNewStrategy", New Object() {sDalrizaID, sDalrizaPW, sStrategyName, sError}, Me.EliteTraderNewStrategyOperationCompleted, userState)
    End Sub
    
    Private Sub OnEliteTraderNewStrategyOperationCompleted(ByVal arg As Object)
        If (Not (Me.EliteTraderNewStrategyCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent EliteTraderNewStrategyCompleted(Me, New EliteTraderNewStrategyCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/EliteTraderGetStrategyNames", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function EliteTraderGetStrategyNames(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByRef nStrategyCount As Integer, ByRef lStrategyIDs() As Integer, ByRef lStrategyNames() As String, ByRef sError As String) As Boolean
        ' nStrategyCount is sent in the request and then replaced by the server's value, along
        ' with both arrays.
        Dim results() As Object = Me.Invoke("EliteTraderGetStrategyNames", New Object() {sDalrizaID, sDalrizaPW, nStrategyCount, lStrategyIDs, lStrategyNames, sError})
        ' Reply slots: 1 nStrategyCount, 2 lStrategyIDs, 3 lStrategyNames, 4 sError; the ID and
        ' password take no slot.
        nStrategyCount = CType(results(1),Integer)
        ' The count and the two arrays are separate reply elements, so nothing here checks that
        ' nStrategyCount equals either array's length.
        lStrategyIDs = CType(results(2),Integer())
        lStrategyNames = CType(results(3),String())
        sError = CType(results(4),String)
        Return CType(results(0),Boolean)
    End Function
    
    Public Function BeginEliteTraderGetStrategyNames(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyCount As Integer, ByVal lStrategyIDs() As Integer, ByVal lStrategyNames() As String, ByVal sError As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("EliteTraderGetStrategyNames", New Object() {sDalrizaID, sDalrizaPW, nStrategyCount, lStrategyIDs, lStrategyNames, sError}, callback, asyncState)
    End Function
    
    ''' <summary>
    ''' The layout matches the blocking form, so slot 1 is the count and slots 2 and 3 are the
    ''' arrays.
    ''' </summary>
    Public Function EndEliteTraderGetStrategyNames(ByVal asyncResult As System.IAsyncResult, ByRef nStrategyCount As Integer, ByRef lStrategyIDs() As Integer, ByRef lStrategyNames() As String, ByRef sError As String) As Boolean
        Dim results() As Object = Me.EndInvoke(asyncResult)
        nStrategyCount = CType(results(1),Integer)
        lStrategyIDs = CType(results(2),Integer())
        lStrategyNames = CType(results(3),String())
        sError = CType(results(4),String)
        Return CType(results(0),Boolean)
    End Function
    
    Public Overloads Sub EliteTraderGetStrategyNamesAsync(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyCount As Integer, ByVal lStrategyIDs() As Integer, ByVal lStrategyNames() As String, ByVal sError As String)
        Me.EliteTraderGetStrategyNamesAsync(sDalrizaID, sDalrizaPW, nStrategyCount, lStrategyIDs, lStrategyNames, sError, Nothing)
    End Sub
    
    Public Overloads Sub EliteTraderGetStrategyNamesAsync(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyCount As Integer, ByVal lStrategyIDs() As Integer, ByVal lStrategyNames() As String, ByVal sError As String, ByVal userState As Object)
        If (Me.EliteTraderGetStrategyNamesOperationCompleted Is Nothing) Then
            Me.EliteTraderGetStrategyNamesOperationCompleted = AddressOf Me.OnEliteTraderGetStrategyNamesOperationCompleted
        End If
        ' Same pattern as the other Async forms: the delegate is built once, then InvokeAsync
        ' queues the call under userState.
        Me.InvokeAsync("EliteTraderGetStrategyNames", New Object() {sDalrizaID, sDalrizaPW, nStrategyCount, lStrategyIDs, lStrategyNames, sError}, Me.EliteTraderGetStrategyNamesOperationCompleted, userState)
    End Sub
    
    Private Sub OnEliteTraderGetStrategyNamesOperationCompleted(ByVal arg As Object)
        If (Not (Me.EliteTraderGetStrategyNamesCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent EliteTraderGetStrategyNamesCompleted(Me, New EliteTraderGetStrategyNamesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' lStrategies is an array of CStrategyName, so the XML serializer must be able to build that
    ''' type from the reply.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/EliteTraderGetStrategies", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function EliteTraderGetStrategies(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByRef lStrategies() As CStrategyName, ByRef sError As String) As Boolean
        Dim results() As Object = Me.Invoke("EliteTraderGetStrategies", New Object() {sDalrizaID, sDalrizaPW, lStrategies, sError})
        ' The serializer builds new CStrategyName objects; any objects passed in are sent and then
        ' dropped from the caller's variable.
        lStrategies = CType(results(1),CStrategyName())
        sError = CType(results(2),String)
        Return CType(results(0),Boolean)
    End Function
    
    Public Function BeginEliteTraderGetStrategies(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal lStrategies() As CStrategyName, ByVal sError As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("EliteTraderGetStrategies", New Object() {sDalrizaID, sDalrizaPW, lStrategies, sError}, callback, asyncState)
    End Function
    
    ''' <summary>
    ''' Slot 1 is lStrategies and slot 2 is sError, the same as the blocking form.
    ''' </summary>
    Public Function EndEliteTraderGetStrategies(ByVal asyncResult As System.IAsyncResult, ByRef lStrategies() As CStrategyName, ByRef sError As String) As Boolean
        Dim results() As Object = Me.EndInvoke(asyncResult)
        lStrategies = CType(results(1),CStrategyName())
        sError = CType(results(2),String)
        Return CType(results(0),Boolean)
    End Function
    
    Public Overloads Sub EliteTraderGetStrategiesAsync(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal lStrategies() As CStrategyName, ByVal sError As String)
        Me.EliteTraderGetStrategiesAsync(sDalrizaID, sDalrizaPW, lStrategies, sError, Nothing)
    End Sub
    
    Public Overloads Sub EliteTraderGetStrategiesAsync(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal lStrategies() As CStrategyName, ByVal sError As String, ByVal userState As Object)
        If (Me.EliteTraderGetStrategiesOperationCompleted Is Nothing) Then
            Me.EliteTraderGetStrategiesOperationCompleted = AddressOf Me.OnEliteTraderGetStrategiesOperationCompleted
        End If
        ' The CStrategyName array given here is serialized into the request as it stands at this
        ' call.
        Me.InvokeAsync("EliteTraderGetStrategies", New Object() {sDalrizaID, sDalrizaPW, lStrategies, sError}, Me.EliteTraderGetStrategiesOperationCompleted, userState)
    End Sub
    
    Private Sub OnEliteTraderGetStrategiesOperationCompleted(ByVal arg As Object)
        If (Not (Me.EliteTraderGetStrategiesCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent EliteTraderGetStrategiesCompleted(Me, New EliteTraderGetStrategiesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' nStrategyID and sNewStrategyName are in-only, so this operation reports back through the
    ''' Boolean and sError alone.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/EliteTraderRenameStrategy", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function EliteTraderRenameStrategy(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal sNewStrategyName As String, ByRef sError As String) As Boolean
        ' nStrategyID goes out as an Integer element between the password and the new name; moving
        ' it changes the request element order.
        Dim results() As Object = Me.Invoke("EliteTraderRenameStrategy", New Object() {sDalrizaID, sDalrizaPW, nStrategyID, sNewStrategyName, sError})
        sError = CType(results(1),String)
        Return CType(results(0),Boolean)
    End Function
    
    Public Function BeginEliteTraderRenameStrategy(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal sNewStrategyName As String, ByVal sError As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("EliteTraderRenameStrategy", New Object() {sDalrizaID, sDalrizaPW, nStrategyID, sNewStrategyName, sError}, callback, asyncState)
    End Function
    
    ''' <summary>
    ''' As with EliteTraderNewStrategy, sError is the only returned parameter and sits in slot 1.
    ''' </summary>
    Public Function EndEliteTraderRenameStrategy(ByVal asyncResult As System.IAsyncResult, ByRef sError As String) As Boolean
        Dim results() As Object = Me.EndInvoke(asyncResult)
        sError = CType(results(1),String)
        Return CType(results(0),Boolean)
    End Function
    
    Public Overloads Sub EliteTraderRenameStrategyAsync(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal sNewStrategyName As String, ByVal sError As String)
        Me.EliteTraderRenameStrategyAsync(sDalrizaID, sDalrizaPW, nStrategyID, sNewStrategyName, sError, Nothing)
    End Sub
    
    Public Overloads Sub EliteTraderRenameStrategyAsync(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal sNewStrategyName As String, ByVal sError As String, ByVal userState As Object)
        If (Me.EliteTraderRenameStrategyOperationCompleted Is Nothing) Then
            Me.EliteTraderRenameStrategyOperationCompleted = AddressOf Me.OnEliteTraderRenameStrategyOperationCompleted
        End If
        ' The rename request is sent with the same five values and order as the blocking call.
        Me.InvokeAsync("EliteTraderRenameStrategy", New Object() {sDalrizaID, sDalrizaPW, nStrategyID, sNewStrategyName, sError}, Me.EliteTraderRenameStrategyOperationCompleted, userState)
    End Sub
    
    Private Sub OnEliteTraderRenameStrategyOperationCompleted(ByVal arg As Object)
        If (Not (Me.EliteTraderRenameStrategyCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent EliteTraderRenameStrategyCompleted(Me, New EliteTraderRenameStrategyCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' The six Double amounts are in-only values; none of them is read back.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/EliteTraderSaveAccount", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function EliteTraderSaveAccount(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sBroker As String, ByVal sAccountName As String, ByVal nCurrentCash As Double, ByVal nCurrentBuyingPower As Double, ByVal nCurrentEquity As Double, ByVal nMargin As Double, ByVal nLongPositionsValue As Double, ByVal nShortPositionsValue As Double, ByRef sError As String) As Boolean
        ' The reply carries only the Boolean in slot 0 and sError in slot 1; the account figures
        ' are never echoed back.
        Dim results() As Object = Me.Invoke("EliteTraderSaveAccount", New Object() {sDalrizaID, sDalrizaPW, sBroker, sAccountName, nCurrentCash, nCurrentBuyingPower, nCurrentEquity, nMargin, nLongPositionsValue, nShortPositionsValue, sError})
        sError = CType(results(1),String)
        Return CType(results(0),Boolean)
    End Function
    
    Public Function BeginEliteTraderSaveAccount(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sBroker As String, ByVal sAccountName As String, ByVal nCurrentCash As Double, ByVal nCurrentBuyingPower As Double, ByVal nCurrentEquity As Double, ByVal nMargin As Double, ByVal nLongPositionsValue As Double, ByVal nShortPositionsValue As Double, ByVal sError As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("EliteTraderSaveAccount", New Object() {sDalrizaID, sDalrizaPW, sBroker, sAccountName, nCurrentCash, nCurrentBuyingPower, nCurrentEquity, nMargin, nLongPositionsValue, nShortPositionsValue, sError}, callback, asyncState)
    End Function
    
    ''' <summary>
    ''' Only sError comes back, so this End form matches EndEliteTraderRenameStrategy in shape.
    ''' </summary>
    Public Function EndEliteTraderSaveAccount(ByVal asyncResult As System.IAsyncResult, ByRef sError As String) As Boolean
        Dim results() As Object = Me.EndInvoke(asyncResult)
        sError = CType(results(1),String)
        Return CType(results(0),Boolean)
    End Function
    
    Public Overloads Sub EliteTraderSaveAccountAsync(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sBroker As String, ByVal sAccountName As String, ByVal nCurrentCash As Double, ByVal nCurrentBuyingPower As Double, ByVal nCurrentEquity As Double, ByVal nMargin As Double, ByVal nLongPositionsValue As Double, ByVal nShortPositionsValue As Double, ByVal sError As String)
        Me.EliteTraderSaveAccountAsync(sDalrizaID, sDalrizaPW, sBroker, sAccountName, nCurrentCash, nCurrentBuyingPower, nCurrentEquity, nMargin, nLongPositionsValue, nShortPositionsValue, sError, Nothing)
    End Sub
    
    Public Overloads Sub EliteTraderSaveAccountAsync(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sBroker As String, ByVal sAccountName As String, ByVal nCurrentCash As Double, ByVal nCurrentBuyingPower As Double, ByVal nCurrentEquity As Double, ByVal nMargin As Double, ByVal nLongPositionsValue As Double, ByVal nShortPositionsValue As Double, ByVal sError As String, ByVal userState As Object)
        If (Me.EliteTraderSaveAccountOperationCompleted Is Nothing) Then
            Me.EliteTraderSaveAccountOperationCompleted = AddressOf Me.OnEliteTraderSaveAccountOperationCompleted
        End If
        ' The eleven request values are packed in declaration order; sError goes out in the
        ' request like the other in-out strings.
        Me.InvokeAsync("EliteTraderSaveAccount", New Object() {sDalrizaID, sDalrizaPW, sBroker, sAccountName, nCurrentCash, nCurrentBuyingPower, nCurrentEquity, nMargin, nLongPositionsValue, nShortPositionsValue, sError}, Me.EliteTraderSaveAccountOperationCompleted, userState)
    End Sub
    
End Class
