' Defines the message bodies exchanged with a remote service. Each class is a data contract whose
' public fields DataContractSerializer writes as XML elements in one shared contract namespace.
' Callers fill a request body, usually through the constructor that takes every field, and read
' results from the matching response body, whose integer Result field comes first. Element order
' follows each field's Order value, and element names are the field names, so both must stay in
' step with the peer's contract. Every request body carries an sKey string; no response body does.
Option Strict On
Option Explicit On


Namespace GaltaTo

    ''' <summary>
    ''' The debugger steps over this type, and IntelliSense may hide it as Advanced. The
    ''' DataContract namespace must equal the one the service uses, or the peer will not match any
    ''' of the elements.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class SetOmniDataStatusRequestBody

        ''' <summary>
        ''' With EmitDefaultValue false, a Nothing string is left out of the XML entirely, and a
        ''' reader then leaves the field as Nothing. An empty string is still written, as an empty
        ''' element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public sServiceType As String

        ''' <summary>
        ''' This Short has no EmitDefaultValue setting, so it is always written, and a status of 0
        ''' goes out as an explicit 0 element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=1)>  _
        Public nStatus As Short

        ''' <summary>
        ''' Order 2 places this element after nStatus. If Order values are changed, the element
        ''' sequence changes, and a peer expecting the old sequence may not read the moved elements.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public sDescription As String

        ''' <summary>
        ''' sKey has the last Order here, so it is written after all the status fields.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public sKey As String

        ''' <summary>
        ''' This leaves every field at its default: Nothing for the strings and 0 for nStatus.
        ''' Callers must then set the fields one by one before sending.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' The parameters share the field names, so the Me qualifier is what sends each value to
        ''' the field rather than back to the parameter itself.
        ''' </summary>
        Public Sub New(ByVal sServiceType As String, ByVal nStatus As Short, ByVal sDescription As String, ByVal sKey As String)
            MyBase.New
            Me.sServiceType = sServiceType
            Me.nStatus = nStatus
            Me.sDescription = sDescription
            Me.sKey = sKey
        End Sub
    End Class

    ''' <summary>
    ''' The login request is made only of strings, all with EmitDefaultValue false. A body with only
    ''' sUserId set therefore serializes to a single sUserId element.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class LoginUserRequestBody

        ''' <summary>
        ''' Order 0 makes sProvider the first element written. The constructor also takes it first,
        ''' matching the wire order.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public sProvider As String

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public sUserId As String

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public sServiceType As String

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public sProduct As String

        ''' <summary>
        ''' The product, API and OS version strings are sent as free text. This class does no
        ''' parsing or checking on them.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public sProductVersion As String

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public sAPIVersion As String

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=6)>  _
        Public sOSVersion As String

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=7)>  _
        Public sComputerId As String

        ''' <summary>
        ''' The three server fields at Orders 8 to 10 are plain strings. What they must contain is
        ''' decided by the peer, not by this class.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=8)>  _
        Public sStreamServer As String

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=9)>  _
        Public sHistoryServer As String

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=10)>  _
        Public sCompositeServer As String

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=11)>  _
        Public sMisc As String

        ''' <summary>
        ''' sKey has Order 12, the highest here, so it closes the element sequence after sMisc.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=12)>  _
        Public sKey As String

        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' There are thirteen positional String parameters of the same type, so swapping two
        ''' arguments still compiles but sends the values under the wrong element names. Check the
        ''' argument order against the field Order values.
        ''' </summary>
        Public Sub New(ByVal sProvider As String, ByVal sUserId As String, ByVal sServiceType As String, ByVal sProduct As String, ByVal sProductVersion As String, ByVal sAPIVersion As String, ByVal sOSVersion As String, ByVal sComputerId As String, ByVal sStreamServer As String, ByVal sHistoryServer As String, ByVal sCompositeServer As String, ByVal sMisc As String, ByVal sKey As String)
            MyBase.New
            Me.sProvider = sProvider
            Me.sUserId = sUserId
            Me.sServiceType = sServiceType
            Me.sProduct = sProduct
            Me.sProductVersion = sProductVersion
            Me.sAPIVersion = sAPIVersion
            Me.sOSVersion = sOSVersion
            Me.sComputerId = sComputerId
            Me.sStreamServer = sStreamServer
            Me.sHistoryServer = sHistoryServer
            Me.sCompositeServer = sCompositeServer
            Me.sMisc = sMisc
            Me.sKey = sKey
        End Sub
    End Class

    ''' <summary>
    ''' The logout request mixes strings with value-type fields. So unlike the login body, an
    ''' otherwise empty instance still writes the dLoginDate and nNumSymbols elements.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class LogoutUserRequestBody

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public sProvider As String

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public sUserId As String

        ''' <summary>
        ''' Date has no Nothing state, so if this field is never assigned it is written as
        ''' Date.MinValue rather than left out.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=2)>  _
        Public dLoginDate As Date

        ''' <summary>
        ''' nNumSymbols is an independent Integer. Nothing in this class ties it to the lengths of
        ''' the three arrays that follow, so the caller must keep them consistent if the peer
        ''' expects that.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
        Public nNumSymbols As Integer

        ''' <summary>
        ''' The three ArrayOfShort fields at Orders 4 to 6 are each omitted from the XML when
        ''' Nothing. They are written in the order symbol types, periodicities, compressions.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public anSymbolTypes As ArrayOfShort

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public anPeriodicities As ArrayOfShort

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=6)>  _
        Public anCompressions As ArrayOfShort

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=7)>  _
        Public sKey As String

        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' The arrays are stored exactly as passed, so a Nothing argument results in that element
        ''' being omitted.
        ''' </summary>
        Public Sub New(ByVal sProvider As String, ByVal sUserId As String, ByVal dLoginDate As Date, ByVal nNumSymbols As Integer, ByVal anSymbolTypes As ArrayOfShort, ByVal anPeriodicities As ArrayOfShort, ByVal anCompressions As ArrayOfShort, ByVal sKey As String)
            MyBase.New
            Me.sProvider = sProvider
            Me.sUserId = sUserId
            Me.dLoginDate = dLoginDate
            Me.nNumSymbols = nNumSymbols
            Me.anSymbolTypes = anSymbolTypes
            Me.anPeriodicities = anPeriodicities
            Me.anCompressions = anCompressions
            Me.sKey = sKey
        End Sub
    End Class

    ''' <summary>
    ''' The request sends parallel item and value lists plus sKey. The same two field names come
    ''' back in the response body below.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class GetOmniDataSettingsRequestBody

        ''' <summary>
        ''' asItems and asValues are separate fields, and no code here checks that they have
        ''' matching lengths.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public asItems As ArrayOfString

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public asValues As ArrayOfString

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public sKey As String

        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Passing Nothing for either list drops that element from the request, because both lists
        ''' use EmitDefaultValue false.
        ''' </summary>
        Public Sub New(ByVal asItems As ArrayOfString, ByVal asValues As ArrayOfString, ByVal sKey As String)
            MyBase.New
            Me.asItems = asItems
            Me.asValues = asValues
            Me.sKey = sKey
        End Sub
    End Class

    ''' <summary>
    ''' The response returns an integer result code first, then the item and value lists. When the
    ''' peer omits either list, the matching field stays Nothing after reading.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class GetOmniDataSettingsResponseBody

        ''' <summary>
        ''' With no EmitDefaultValue setting, the result code is always present. A body read without
        ''' it would hold 0.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)>  _
        Public GetOmniDataSettingsResult As Integer

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public asItems As ArrayOfString

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public asValues As ArrayOfString

        Public Sub New()
            MyBase.New
        End Sub

        Public Sub New(ByVal GetOmniDataSettingsResult As Integer, ByVal asItems As ArrayOfString, ByVal asValues As ArrayOfString)
            MyBase.New
            Me.GetOmniDataSettingsResult = GetOmniDataSettingsResult
            Me.asItems = asItems
            Me.asValues = asValues
        End Sub
    End Class

    ''' <summary>
    ''' This body matches the settings request above with an nCustNum Integer added at Order 0. That
    ''' pushes asItems, asValues and sKey to Orders 1 to 3.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class GetOmniDataSettingsV2RequestBody

        ''' <summary>
        ''' nCustNum is always written, even when it is 0, because it is an Integer with no
        ''' EmitDefaultValue setting.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)>  _
        Public nCustNum As Integer

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public asItems As ArrayOfString

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public asValues As ArrayOfString

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public sKey As String

        Public Sub New()
            MyBase.New
        End Sub

        Public Sub New(ByVal nCustNum As Integer, ByVal asItems As ArrayOfString, ByVal asValues As ArrayOfString, ByVal sKey As String)
            MyBase.New
            Me.nCustNum = nCustNum
            Me.asItems = asItems
            Me.asValues = asValues
            Me.sKey = sKey
        End Sub
    End Class

    ''' <summary>
    ''' This response has the same layout as GetOmniDataSettingsResponseBody. Only the name of the
    ''' result field differs, and that name is also the element name on the wire.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class GetOmniDataSettingsV2ResponseBody

        ''' <summary>
        ''' The result element is named GetOmniDataSettingsV2Result, so renaming this field would
        ''' break matching with the peer's reply.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)>  _
        Public GetOmniDataSettingsV2Result As Integer

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public asItems As ArrayOfString

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public asValues As ArrayOfString

        Public Sub New()
            MyBase.New
        End Sub

        Public Sub New(ByVal GetOmniDataSettingsV2Result As Integer, ByVal asItems As ArrayOfString, ByVal asValues As ArrayOfString)
            MyBase.New
            Me.GetOmniDataSettingsV2Result = GetOmniDataSettingsV2Result
            Me.asItems = asItems
            Me.asValues = asValues
        End Sub
    End Class

    ''' <summary>
    ''' The corrections request sends two Dates followed by six filter lists and sKey. Each list is
    ''' omitted when Nothing, while both Dates are always written.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class GetOmniDataCorrectionsRequestBody

        ''' <summary>
        ''' If dSinceDate is left unassigned it goes out as Date.MinValue rather than being omitted.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)>  _
        Public dSinceDate As Date

        ''' <summary>
        ''' dMostRecentPostedDate also appears in the response body. A caller can pass the returned
        ''' value back into the next request.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=1)>  _
        Public dMostRecentPostedDate As Date

        ''' <summary>
        ''' The six filter lists keep the fixed order country, exchange, symbol type, symbol,
        ''' periodicity, compression, at Orders 2 to 7.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public asCountry As ArrayOfString

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public asExchange As ArrayOfString

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public anSymbolType As ArrayOfShort

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public asSymbol As ArrayOfString

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=6)>  _
        Public anPeriodicity As ArrayOfShort

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=7)>  _
        Public anCompression As ArrayOfShort

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=8)>  _
        Public sKey As String

        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' The nine parameters follow the field Order exactly, so each argument position matches
        ''' its wire position.
        ''' </summary>
        Public Sub New(ByVal dSinceDate As Date, ByVal dMostRecentPostedDate As Date, ByVal asCountry As ArrayOfString, ByVal asExchange As ArrayOfString, ByVal anSymbolType As ArrayOfShort, ByVal asSymbol As ArrayOfString, ByVal anPeriodicity As ArrayOfShort, ByVal anCompression As ArrayOfShort, ByVal sKey As String)
            MyBase.New
            Me.dSinceDate = dSinceDate
            Me.dMostRecentPostedDate = dMostRecentPostedDate
            Me.asCountry = asCountry
            Me.asExchange = asExchange
            Me.anSymbolType = anSymbolType
            Me.asSymbol = asSymbol
            Me.anPeriodicity = anPeriodicity
            Me.anCompression = anCompression
            Me.sKey = sKey
        End Sub
    End Class

    ''' <summary>
    ''' The corrections response echoes the filter-list fields of the request under the same names
    ''' and Orders, shifted by one. They come after the result code and dMostRecentPostedDate.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class GetOmniDataCorrectionsResponseBody

        ''' <summary>
        ''' The result code at Order 0 is always serialized, so a reply that lacks it reads as 0.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)>  _
        Public GetOmniDataCorrectionsResult As Integer

        ''' <summary>
        ''' This is always written because it is a Date. It holds Date.MinValue when the sender
        ''' never set it.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=1)>  _
        Public dMostRecentPostedDate As Date

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public asCountry As ArrayOfString

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public asExchange As ArrayOfString

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public anSymbolType As ArrayOfShort

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public asSymbol As ArrayOfString

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=6)>  _
        Public anPeriodicity As ArrayOfShort

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=7)>  _
        Public anCompression As ArrayOfShort

        Public Sub New()
            MyBase.New
        End Sub

        Public Sub New(ByVal GetOmniDataCorrectionsResult As Integer, ByVal dMostRecentPostedDate As Date, ByVal asCountry As ArrayOfString, ByVal asExchange As ArrayOfString, ByVal anSymbolType As ArrayOfShort, ByVal asSymbol As ArrayOfString, ByVal anPeriodicity As ArrayOfShort, ByVal anCompression As ArrayOfShort)
            MyBase.New
            Me.GetOmniDataCorrectionsResult = GetOmniDataCorrectionsResult
            Me.dMostRecentPostedDate = dMostRecentPostedDate
            Me.asCountry = asCountry
            Me.asExchange = asExchange
            Me.anSymbolType = anSymbolType
            Me.asSymbol = asSymbol
            Me.anPeriodicity = anPeriodicity
            Me.anCompression = anCompression
        End Sub
    End Class

    ''' <summary>
    ''' The earnings-calendar request serializes all nine fields, including the symbol, date,
    ''' estimate, last-post and error-message fields, whenever they are set. Any of its array and
    ''' string fields left as Nothing are omitted.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class GetEarningsCalendarRequestBody

        ''' <summary>
        ''' Here sKey follows nCustNum at Order 1 instead of coming last as in the other request
        ''' bodies, so its position on the wire differs.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)>  _
        Public nCustNum As Integer

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public sKey As String

        ''' <summary>
        ''' dSinceDate is written even when unset, as Date.MinValue.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=2)>  _
        Public dSinceDate As Date

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public asSymbol As ArrayOfString

        ''' <summary>
        ''' adDatePosted, adExpectedReportDate and afConsensusEstimate are separate arrays at Orders
        ''' 4 to 6. This class does not enforce any relationship between their lengths and asSymbol.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public adDatePosted As ArrayOfDateTime

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public adExpectedReportDate As ArrayOfDateTime

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=6)>  _
        Public afConsensusEstimate As ArrayOfFloat

        ''' <summary>
        ''' dLastPostDate has no EmitDefaultValue setting, so it is always serialized, just like
        ''' dSinceDate.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=7)>  _
        Public dLastPostDate As Date

        ''' <summary>
        ''' A Nothing sErrorMsg is omitted from the XML, while an empty string is still sent as an
        ''' element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=8)>  _
        Public sErrorMsg As String

        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' The parameter order follows Orders 0 to 8, including sKey in second place. Callers used
        ''' to sKey coming last in the other bodies must take care to pass it second here.
        ''' </summary>
        Public Sub New(ByVal nCustNum As Integer, ByVal sKey As String, ByVal dSinceDate As Date, ByVal asSymbol As ArrayOfString, ByVal adDatePosted As ArrayOfDateTime, ByVal adExpectedReportDate As ArrayOfDateTime, ByVal afConsensusEstimate As ArrayOfFloat, ByVal dLastPostDate As Date, ByVal sErrorMsg As String)
            MyBase.New
            Me.nCustNum = nCustNum
            Me.sKey = sKey
            Me.dSinceDate = dSinceDate
            Me.asSymbol = asSymbol
            Me.adDatePosted = adDatePosted
            Me.adExpectedReportDate = adExpectedReportDate
            Me.afConsensusEstimate = afConsensusEstimate
            Me.dLastPostDate = dLastPostDate
            Me.sErrorMsg = sErrorMsg
        End Sub
    End Class
End Namespace
