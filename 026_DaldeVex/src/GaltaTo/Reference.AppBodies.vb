' Defines the serializable message bodies that a service client exchanges with a remote service.
' Each class is a plain data holder, and its public fields become the child elements of one
' request or response body. The data contract serializer writes and reads the fields in the
' sequence set by each Order value. It omits null strings and arrays wherever EmitDefaultValue is
' False, and it always writes the integer and Boolean fields. Some fields are named in both a
' request and its matching response, such as the build number, the update flags and the version
' arrays; these carry a value to the service and bring the service's value back. None of the
' classes holds logic or shared state, so the rules to keep are the field names, types and order
' that make up the wire format.
Namespace GaltaTo
    
    ''' <summary>
    ''' The attributes make the debugger step over these members, hide the type from ordinary editor
    ''' completion, and bind it to a fixed XML namespace. That namespace and the field names must
    ''' match what the service expects, so changing either one breaks the exchange.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class GetProductVersionRequestBody
        
        ''' <summary>
        ''' With EmitDefaultValue False, a Nothing key produces no element at all rather than an
        ''' explicit nil element, so the service sees the member as absent.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=0, EmitDefaultValue:=false)>  _
        Public sSiteKey As String
        
        ''' <summary>
        ''' Value-type members have no EmitDefaultValue setting, so a customer number of 0 is still
        ''' written as 0, and the service cannot tell an unset number from a real zero.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=1)>  _
        Public nCustNum As Integer
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=2, EmitDefaultValue:=false)>  _
        Public sProduct As String
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=3, EmitDefaultValue:=false)>  _
        Public sReleaseType As String
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=4, EmitDefaultValue:=false)>  _
        Public sBuildNumber As String
        
        ''' <summary>
        ''' Each Boolean is always serialized, so False goes on the wire just as True does.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=5)>  _
        Public bSkipUpdateForNow As Boolean
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=6)>  _
        Public bAutomaticUpdates As Boolean
        
        ''' <summary>
        ''' The parameterless constructor leaves every field at its default (Nothing, 0 or False),
        ''' so callers who use it must assign the fields themselves before sending.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Copies each argument into the field of the same name, and the parameter order follows
        ''' the Order values. For example, the arguments "K", 7, "P", Nothing, "B", True, False send
        ''' sSiteKey K, nCustNum 7 and sProduct P, then no sReleaseType element, then sBuildNumber B
        ''' and the two flags.
        ''' </summary>
        Public Sub New(ByVal sSiteKey As String, ByVal nCustNum As Integer, ByVal sProduct As String, ByVal sReleaseType As String, ByVal sBuildNumber As String, ByVal bSkipUpdateForNow As Boolean, ByVal bAutomaticUpdates As Boolean)
            MyBase.New
            Me.sSiteKey = sSiteKey
            Me.nCustNum = nCustNum
            Me.sProduct = sProduct
            Me.sReleaseType = sReleaseType
            Me.sBuildNumber = sBuildNumber
            Me.bSkipUpdateForNow = bSkipUpdateForNow
            Me.bAutomaticUpdates = bAutomaticUpdates
        End Sub
    End Class
    
    ''' <summary>
    ''' Holds what the version lookup returns: the result string plus sBuildNumber and the two
    ''' update flags. Those three share their names with the request fields, so the reply brings
    ''' back the service's values for them.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class GetProductVersionResponseBody
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=0, EmitDefaultValue:=false)>  _
        Public GetProductVersionResult As String
        
        ''' <summary>
        ''' This member and the result are skipped when Nothing, so a reply lacking either element
        ''' leaves the field Nothing on the client, and code reading them must allow for that.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=1, EmitDefaultValue:=false)>  _
        Public sBuildNumber As String
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=2)>  _
        Public bSkipUpdateForNow As Boolean
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
        Public bAutomaticUpdates As Boolean
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal GetProductVersionResult As String, ByVal sBuildNumber As String, ByVal bSkipUpdateForNow As Boolean, ByVal bAutomaticUpdates As Boolean)
            MyBase.New
            Me.GetProductVersionResult = GetProductVersionResult
            Me.sBuildNumber = sBuildNumber
            Me.bSkipUpdateForNow = bSkipUpdateForNow
            Me.bAutomaticUpdates = bAutomaticUpdates
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class GetNorverixStrategyVersionsRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=0, EmitDefaultValue:=false)>  _
        Public sSiteKey As String
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=1)>  _
        Public nCustNum As Integer
        
        ''' <summary>
        ''' Unlike the array members, this integer is always sent, so a client version of 0 is
        ''' transmitted explicitly.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=2)>  _
        Public nClientVersion As Integer
        
        ''' <summary>
        ''' Each of the three array members is omitted when Nothing, so the receiver gets no element
        ''' rather than an empty list, and code that expects a list must check for Nothing first.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=3, EmitDefaultValue:=false)>  _
        Public asVersions As ArrayOfString
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=4, EmitDefaultValue:=false)>  _
        Public adVersionsDate As ArrayOfDateTime
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=5, EmitDefaultValue:=false)>  _
        Public abVersionsOverwrite As ArrayOfBoolean
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal sSiteKey As String, ByVal nCustNum As Integer, ByVal nClientVersion As Integer, ByVal asVersions As ArrayOfString, ByVal adVersionsDate As ArrayOfDateTime, ByVal abVersionsOverwrite As ArrayOfBoolean)
            MyBase.New
            Me.sSiteKey = sSiteKey
            Me.nCustNum = nCustNum
            Me.nClientVersion = nClientVersion
            Me.asVersions = asVersions
            Me.adVersionsDate = adVersionsDate
            Me.abVersionsOverwrite = abVersionsOverwrite
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class GetNorverixStrategyVersionsResponseBody
        
        ''' <summary>
        ''' The integer result is always written, so a reply normally carries it, and a missing
        ''' element would read as 0.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)>  _
        Public GetNorverixStrategyVersionsResult As Integer
        
        ''' <summary>
        ''' The same three arrays appear in the request body, so the client sends its lists and
        ''' receives the service's lists under the same names and positions.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=1, EmitDefaultValue:=false)>  _
        Public asVersions As ArrayOfString
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=2, EmitDefaultValue:=false)>  _
        Public adVersionsDate As ArrayOfDateTime
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=3, EmitDefaultValue:=false)>  _
        Public abVersionsOverwrite As ArrayOfBoolean
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Fills the result and the three arrays in the order of their Order values; any array
        ''' passed as Nothing is left out of the serialized reply.
        ''' </summary>
        Public Sub New(ByVal GetNorverixStrategyVersionsResult As Integer, ByVal asVersions As ArrayOfString, ByVal adVersionsDate As ArrayOfDateTime, ByVal abVersionsOverwrite As ArrayOfBoolean)
            MyBase.New
            Me.GetNorverixStrategyVersionsResult = GetNorverixStrategyVersionsResult
            Me.asVersions = asVersions
            Me.adVersionsDate = adVersionsDate
            Me.abVersionsOverwrite = abVersionsOverwrite
        End Sub
    End Class
    
    ''' <summary>
    ''' Body for a start-of-use log call, carrying the site key, customer number, product, product
    ''' version and client text, written in that sequence.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class LogStartAppRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=0, EmitDefaultValue:=false)>  _
        Public sSiteKey As String
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=1)>  _
        Public nCustNum As Integer
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=2, EmitDefaultValue:=false)>  _
        Public sProduct As String
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=3, EmitDefaultValue:=false)>  _
        Public sProductVersion As String
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=4, EmitDefaultValue:=false)>  _
        Public sClient As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal sSiteKey As String, ByVal nCustNum As Integer, ByVal sProduct As String, ByVal sProductVersion As String, ByVal sClient As String)
            MyBase.New
            Me.sSiteKey = sSiteKey
            Me.nCustNum = nCustNum
            Me.sProduct = sProduct
            Me.sProductVersion = sProductVersion
            Me.sClient = sClient
        End Sub
    End Class
    
    ''' <summary>
    ''' Carries only the site key and a session identifier, and both are skipped when Nothing, so a
    ''' body built with the parameterless constructor serializes with no child elements.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class LogStopAppRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=0, EmitDefaultValue:=false)>  _
        Public sSiteKey As String
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=1, EmitDefaultValue:=false)>  _
        Public sSessionId As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal sSiteKey As String, ByVal sSessionId As String)
            MyBase.New
            Me.sSiteKey = sSiteKey
            Me.sSessionId = sSessionId
        End Sub
    End Class
    
    ''' <summary>
    ''' Keeps the same first four members, in the same order, as LogStartAppRequestBody, followed by
    ''' an action identifier and description.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class LogAppActivityRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=0, EmitDefaultValue:=false)>  _
        Public sSiteKey As String
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=1)>  _
        Public nCustNum As Integer
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=2, EmitDefaultValue:=false)>  _
        Public sProduct As String
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=3, EmitDefaultValue:=false)>  _
        Public sProductVersion As String
        
        ''' <summary>
        ''' Both action strings are skipped when Nothing, so an activity entry can be sent with only
        ''' an identifier or only a description.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=4, EmitDefaultValue:=false)>  _
        Public sActionId As String
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=5, EmitDefaultValue:=false)>  _
        Public sActionDesc As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal sSiteKey As String, ByVal nCustNum As Integer, ByVal sProduct As String, ByVal sProductVersion As String, ByVal sActionId As String, ByVal sActionDesc As String)
            MyBase.New
            Me.sSiteKey = sSiteKey
            Me.nCustNum = nCustNum
            Me.sProduct = sProduct
            Me.sProductVersion = sProductVersion
            Me.sActionId = sActionId
            Me.sActionDesc = sActionDesc
        End Sub
    End Class
    
    ''' <summary>
    ''' Sends a license key together with the site key, customer number and product it belongs to;
    ''' nCustNum is the only member that is always present.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class SetLicenseKeyOwnerRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=0, EmitDefaultValue:=false)>  _
        Public sSiteKey As String
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=1)>  _
        Public nCustNum As Integer
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=2, EmitDefaultValue:=false)>  _
        Public sProduct As String
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=3, EmitDefaultValue:=false)>  _
        Public sLicenseKey As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal sSiteKey As String, ByVal nCustNum As Integer, ByVal sProduct As String, ByVal sLicenseKey As String)
            MyBase.New
            Me.sSiteKey = sSiteKey
            Me.nCustNum = nCustNum
            Me.sProduct = sProduct
            Me.sLicenseKey = sLicenseKey
        End Sub
    End Class
    
    ''' <summary>
    ''' Unlike the setter body, this one has no customer number, so its license key sits at Order 2.
    ''' Reordering or adding a member here changes the element sequence on the wire.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class GetLicenseKeyOwnerRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=0, EmitDefaultValue:=false)>  _
        Public sSiteKey As String
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=1, EmitDefaultValue:=false)>  _
        Public sProduct As String
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=2, EmitDefaultValue:=false)>  _
        Public sLicenseKey As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Assigns the three strings in their Order sequence; any left as Nothing is omitted from
        ''' the message.
        ''' </summary>
        Public Sub New(ByVal sSiteKey As String, ByVal sProduct As String, ByVal sLicenseKey As String)
            MyBase.New
            Me.sSiteKey = sSiteKey
            Me.sProduct = sProduct
            Me.sLicenseKey = sLicenseKey
        End Sub
    End Class
    
End Namespace
