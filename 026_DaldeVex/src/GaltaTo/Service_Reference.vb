' Defines the message bodies exchanged for five service operations: GASaveInputStatsEx,
' GAGetInputs, GAGetInputsEx, GASaveHighQualityRuleEx and CreateNewCustomerRecord, with one
' request and one response class for each. Each body is a plain holder of public fields that the
' DataContractSerializer turns into XML elements. Each field's name becomes its element name, and
' its Order value fixes where the element appears, so renaming or renumbering a field changes the
' wire format. Each class can be built empty and filled field by field, or built through a full
' constructor whose parameters follow the declared Order. Option Strict rejects implicit
' narrowing, so arguments to those constructors must already have the declared types.
Option Strict On
Option Explicit On


Namespace GaltaTo
    
    ''' <summary>
    ''' Request body for GASaveInputStatsEx. DebuggerStepThrough makes the debugger step over its
    ''' constructors. EditorBrowsable Advanced keeps it out of default member lists. Because it is
    ''' Friend, only this assembly can use it.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class GASaveInputStatsExRequestBody

        Inherits Object

        ''' <summary>
        ''' Order 0 puts this element first. Value-type members here do not set
        ''' EmitDefaultValue:=false, so they are always written: an unset ID goes out as 0 rather
        ''' than being left out.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)>  _
        Public nTableID As Integer

        <System.Runtime.Serialization.DataMemberAttribute(Order:=1)>  _
        Public nRunID As Integer

        ''' <summary>
        ''' A False value is still serialized, because in this class only the String members
        ''' suppress their defaults.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=2)>  _
        Public bLong As Boolean

        ''' <summary>
        ''' With EmitDefaultValue:=false, the element is dropped entirely when the field is Nothing.
        ''' The receiver therefore sees the value as absent, not as an explicit null element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public sInput As String

        <System.Runtime.Serialization.DataMemberAttribute(Order:=4)>  _
        Public nInputType As Integer

        ''' <summary>
        ''' Follows the same omission rule as sInput: when it is Nothing it is not written at all,
        ''' and the elements around it keep their Order positions.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public sInputSymbol As String

        <System.Runtime.Serialization.DataMemberAttribute(Order:=6)>  _
        Public bInputRequired As Boolean

        ''' <summary>
        ''' The condition and time-frame strings at Orders 7 and 8 are both left out when Nothing,
        ''' so a body that sets neither goes straight from bInputRequired to nIterations on the
        ''' wire.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=7)>  _
        Public sInputCondition As String

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=8)>  _
        Public sInputTimeFrame As String

        ''' <summary>
        ''' nIterations, nUsed and nRemoved are plain Integers at Orders 9 to 11. They are written
        ''' even when zero.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=9)>  _
        Public nIterations As Integer

        <System.Runtime.Serialization.DataMemberAttribute(Order:=10)>  _
        Public nUsed As Integer

        <System.Runtime.Serialization.DataMemberAttribute(Order:=11)>  _
        Public nRemoved As Integer

        ''' <summary>
        ''' The six Double statistics at Orders 12 to 17 come in pairs: a delta-fitness value and
        ''' then a standard deviation, for each of the PPT, HR and EC suffixes. All six are written
        ''' even when 0.0.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=12)>  _
        Public dDeltaFitness_PPT As Double

        <System.Runtime.Serialization.DataMemberAttribute(Order:=13)>  _
        Public dStdev_PPT As Double

        <System.Runtime.Serialization.DataMemberAttribute(Order:=14)>  _
        Public dDeltaFitness_HR As Double

        <System.Runtime.Serialization.DataMemberAttribute(Order:=15)>  _
        Public dStdev_HR As Double

        <System.Runtime.Serialization.DataMemberAttribute(Order:=16)>  _
        Public dDeltaFitness_EC As Double

        <System.Runtime.Serialization.DataMemberAttribute(Order:=17)>  _
        Public dStdev_EC As Double

        ''' <summary>
        ''' Leaves every field at its default: 0, False or Nothing. A body sent without further
        ''' assignment therefore emits all numeric and Boolean elements but none of the string ones.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Parameters follow the declared Order exactly, so the positional arguments arrive in wire
        ''' order. Swapping two arguments of the same type, such as two Double statistics, compiles
        ''' without complaint but sends the wrong values.
        ''' </summary>
        Public Sub New(ByVal nTableID As Integer, ByVal nRunID As Integer, ByVal bLong As Boolean, ByVal sInput As String, ByVal nInputType As Integer, ByVal sInputSymbol As String, ByVal bInputRequired As Boolean, ByVal sInputCondition As String, ByVal sInputTimeFrame As String, ByVal nIterations As Integer, ByVal nUsed As Integer, ByVal nRemoved As Integer, ByVal dDeltaFitness_PPT As Double, ByVal dStdev_PPT As Double, ByVal dDeltaFitness_HR As Double, ByVal dStdev_HR As Double, ByVal dDeltaFitness_EC As Double, ByVal dStdev_EC As Double)
            MyBase.New()
            Me.nTableID = nTableID
            Me.nRunID = nRunID
            Me.bLong = bLong
            Me.sInput = sInput
            Me.nInputType = nInputType
            Me.sInputSymbol = sInputSymbol
            Me.bInputRequired = bInputRequired
            Me.sInputCondition = sInputCondition
            Me.sInputTimeFrame = sInputTimeFrame
            Me.nIterations = nIterations
            Me.nUsed = nUsed
            Me.nRemoved = nRemoved
            Me.dDeltaFitness_PPT = dDeltaFitness_PPT
            Me.dStdev_PPT = dStdev_PPT
            Me.dDeltaFitness_HR = dDeltaFitness_HR
            Me.dStdev_HR = dStdev_HR
            Me.dDeltaFitness_EC = dDeltaFitness_EC
            Me.dStdev_EC = dStdev_EC
        End Sub
    End Class

    ''' <summary>
    ''' Response body for GASaveInputStatsEx. It has no data members, so it serializes as an empty
    ''' element. Unlike its siblings, its DataContract names no Namespace, so the serializer uses a
    ''' default derived from the CLR namespace. Adding a Namespace here would change the element
    ''' name the two sides must agree on.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute()>  _
    Friend Class GASaveInputStatsExResponseBody

        Inherits Object

        Public Sub New()
            MyBase.New()
        End Sub
    End Class

    ''' <summary>
    ''' Request body for GAGetInputs. Three scalar parameters come first, followed by eleven arrays
    ''' at Orders 3 to 13. These arrays have the same names and relative order as the arrays in
    ''' GAGetInputsResponseBody.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class GAGetInputsRequestBody

        Inherits Object

        ''' <summary>
        ''' Written even when 0, since Integer members here keep the default EmitDefaultValue.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)>  _
        Public nMaxInputs As Integer

        <System.Runtime.Serialization.DataMemberAttribute(Order:=1)>  _
        Public bLong As Boolean

        ''' <summary>
        ''' Left out of the request when Nothing, so the receiver can tell an unset value from any
        ''' value that was actually set.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public sHashStartAfter As String

        ''' <summary>
        ''' This field and every array after it set EmitDefaultValue:=false. An array left as
        ''' Nothing is omitted, while any non-Nothing array is written whatever it contains.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public asInputs As ArrayOfString

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public asSymbols As ArrayOfString

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public asConditions As ArrayOfString

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=6)>  _
        Public anInputType As ArrayOfInt

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=7)>  _
        Public asHash As ArrayOfString

        ''' <summary>
        ''' From here the members come in pairs, a Float array followed by an Int array, for PPT,
        ''' then HR, then EC, at adjacent Orders 8 through 13.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=8)>  _
        Public afRankPPT As ArrayOfFloat

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=9)>  _
        Public anNumRunsPPT As ArrayOfInt

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=10)>  _
        Public afRankHR As ArrayOfFloat

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=11)>  _
        Public anNumRunsHR As ArrayOfInt

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=12)>  _
        Public afRankEC As ArrayOfFloat

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=13)>  _
        Public anNumRunsEC As ArrayOfInt

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Assigns the fields in declared Order. A caller that needs only the scalar parameters can
        ''' pass Nothing for all eleven arrays and still get a valid body, in which those elements
        ''' are simply absent.
        ''' </summary>
        Public Sub New(ByVal nMaxInputs As Integer, ByVal bLong As Boolean, ByVal sHashStartAfter As String, ByVal asInputs As ArrayOfString, ByVal asSymbols As ArrayOfString, ByVal asConditions As ArrayOfString, ByVal anInputType As ArrayOfInt, ByVal asHash As ArrayOfString, ByVal afRankPPT As ArrayOfFloat, ByVal anNumRunsPPT As ArrayOfInt, ByVal afRankHR As ArrayOfFloat, ByVal anNumRunsHR As ArrayOfInt, ByVal afRankEC As ArrayOfFloat, ByVal anNumRunsEC As ArrayOfInt)
            MyBase.New()
            Me.nMaxInputs = nMaxInputs
            Me.bLong = bLong
            Me.sHashStartAfter = sHashStartAfter
            Me.asInputs = asInputs
            Me.asSymbols = asSymbols
            Me.asConditions = asConditions
            Me.anInputType = anInputType
            Me.asHash = asHash
            Me.afRankPPT = afRankPPT
            Me.anNumRunsPPT = anNumRunsPPT
            Me.afRankHR = afRankHR
            Me.anNumRunsHR = anNumRunsHR
            Me.afRankEC = afRankEC
            Me.anNumRunsEC = anNumRunsEC
        End Sub
    End Class

    ''' <summary>
    ''' Response to GAGetInputs. An Integer result at Order 0 is followed by the same eleven arrays
    ''' as the request. Each array sits two positions earlier than in the request, because
    ''' nMaxInputs, bLong and sHashStartAfter do not appear here. For example, asInputs is Order 3
    ''' in the request but Order 1 here, and asHash is 7 there but 5 here.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class GAGetInputsResponseBody

        Inherits Object

        ''' <summary>
        ''' Always present in the XML. A response carrying 0 therefore looks the same on the wire as
        ''' one in which the field was never set.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)>  _
        Public GAGetInputsResult As Integer

        ''' <summary>
        ''' When the sender omits an array, the field stays Nothing after deserialization. Code
        ''' reading the response must allow for Nothing in any of these eleven fields.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public asInputs As ArrayOfString

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public asSymbols As ArrayOfString

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public asConditions As ArrayOfString

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public anInputType As ArrayOfInt

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public asHash As ArrayOfString

        ''' <summary>
        ''' As in the request, each suffix gets a Float array followed by an Int array, at Orders 6
        ''' and 7 for PPT, 8 and 9 for HR, and 10 and 11 for EC.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=6)>  _
        Public afRankPPT As ArrayOfFloat

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=7)>  _
        Public anNumRunsPPT As ArrayOfInt

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=8)>  _
        Public afRankHR As ArrayOfFloat

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=9)>  _
        Public anNumRunsHR As ArrayOfInt

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=10)>  _
        Public afRankEC As ArrayOfFloat

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=11)>  _
        Public anNumRunsEC As ArrayOfInt

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' The argument order matches the member Order, 0 through 11, so the result comes first and
        ''' then the arrays in wire order.
        ''' </summary>
        Public Sub New(ByVal GAGetInputsResult As Integer, ByVal asInputs As ArrayOfString, ByVal asSymbols As ArrayOfString, ByVal asConditions As ArrayOfString, ByVal anInputType As ArrayOfInt, ByVal asHash As ArrayOfString, ByVal afRankPPT As ArrayOfFloat, ByVal anNumRunsPPT As ArrayOfInt, ByVal afRankHR As ArrayOfFloat, ByVal anNumRunsHR As ArrayOfInt, ByVal afRankEC As ArrayOfFloat, ByVal anNumRunsEC As ArrayOfInt)
            MyBase.New()
            Me.GAGetInputsResult = GAGetInputsResult
            Me.asInputs = asInputs
            Me.asSymbols = asSymbols
            Me.asConditions = asConditions
            Me.anInputType = anInputType
            Me.asHash = asHash
            Me.afRankPPT = afRankPPT
            Me.anNumRunsPPT = anNumRunsPPT
            Me.afRankHR = afRankHR
            Me.anNumRunsHR = anNumRunsHR
            Me.afRankEC = afRankEC
            Me.anNumRunsEC = anNumRunsEC
        End Sub
    End Class

    ''' <summary>
    ''' Same layout as GAGetInputsRequestBody, except that nTableID is inserted at Order 0. That
    ''' moves every other member one position later, for example nMaxInputs from 0 to 1 and asInputs
    ''' from 3 to 4. With only nMaxInputs = 10 and bLong = True set, the XML holds nTableID (0),
    ''' nMaxInputs (10) and bLong (True) and nothing else.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class GAGetInputsExRequestBody

        Inherits Object

        ''' <summary>
        ''' Always written, since it is a value type without EmitDefaultValue:=false. A table ID of
        ''' 0 is therefore sent explicitly rather than being omitted.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)>  _
        Public nTableID As Integer

        <System.Runtime.Serialization.DataMemberAttribute(Order:=1)>  _
        Public nMaxInputs As Integer

        <System.Runtime.Serialization.DataMemberAttribute(Order:=2)>  _
        Public bLong As Boolean

        ''' <summary>
        ''' As in the non-Ex request, this element is left out when Nothing, here at Order 3 instead
        ''' of 2.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public sHashStartAfter As String

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public asInputs As ArrayOfString

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public asSymbols As ArrayOfString

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=6)>  _
        Public asConditions As ArrayOfString

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=7)>  _
        Public anInputType As ArrayOfInt

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=8)>  _
        Public asHash As ArrayOfString

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=9)>  _
        Public afRankPPT As ArrayOfFloat

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=10)>  _
        Public anNumRunsPPT As ArrayOfInt

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=11)>  _
        Public afRankHR As ArrayOfFloat

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=12)>  _
        Public anNumRunsHR As ArrayOfInt

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=13)>  _
        Public afRankEC As ArrayOfFloat

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=14)>  _
        Public anNumRunsEC As ArrayOfInt

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' The table ID is the first parameter. Code switching from GAGetInputsRequestBody must add
        ''' it at the front; the remaining arguments keep their relative order.
        ''' </summary>
        Public Sub New(ByVal nTableID As Integer, ByVal nMaxInputs As Integer, ByVal bLong As Boolean, ByVal sHashStartAfter As String, ByVal asInputs As ArrayOfString, ByVal asSymbols As ArrayOfString, ByVal asConditions As ArrayOfString, ByVal anInputType As ArrayOfInt, ByVal asHash As ArrayOfString, ByVal afRankPPT As ArrayOfFloat, ByVal anNumRunsPPT As ArrayOfInt, ByVal afRankHR As ArrayOfFloat, ByVal anNumRunsHR As ArrayOfInt, ByVal afRankEC As ArrayOfFloat, ByVal anNumRunsEC As ArrayOfInt)
            MyBase.New()
            Me.nTableID = nTableID
            Me.nMaxInputs = nMaxInputs
            Me.bLong = bLong
            Me.sHashStartAfter = sHashStartAfter
            Me.asInputs = asInputs
            Me.asSymbols = asSymbols
            Me.asConditions = asConditions
            Me.anInputType = anInputType
            Me.asHash = asHash
            Me.afRankPPT = afRankPPT
            Me.anNumRunsPPT = anNumRunsPPT
            Me.afRankHR = afRankHR
            Me.anNumRunsHR = anNumRunsHR
            Me.afRankEC = afRankEC
            Me.anNumRunsEC = anNumRunsEC
        End Sub
    End Class

    ''' <summary>
    ''' Matches GAGetInputsResponseBody member for member, with the same eleven arrays at Orders 1
    ''' to 11. Only the result field's name differs. Because that name is also the element name, the
    ''' two response types cannot be used in place of each other.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class GAGetInputsExResponseBody

        Inherits Object

        ''' <summary>
        ''' Always emitted, including when 0.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)>  _
        Public GAGetInputsExResult As Integer

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public asInputs As ArrayOfString

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public asSymbols As ArrayOfString

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public asConditions As ArrayOfString

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public anInputType As ArrayOfInt

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public asHash As ArrayOfString

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=6)>  _
        Public afRankPPT As ArrayOfFloat

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=7)>  _
        Public anNumRunsPPT As ArrayOfInt

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=8)>  _
        Public afRankHR As ArrayOfFloat

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=9)>  _
        Public anNumRunsHR As ArrayOfInt

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=10)>  _
        Public afRankEC As ArrayOfFloat

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=11)>  _
        Public anNumRunsEC As ArrayOfInt

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Assigns the result and the eleven arrays in the same order as the non-Ex response
        ''' constructor, so call sites differ only in the class name.
        ''' </summary>
        Public Sub New(ByVal GAGetInputsExResult As Integer, ByVal asInputs As ArrayOfString, ByVal asSymbols As ArrayOfString, ByVal asConditions As ArrayOfString, ByVal anInputType As ArrayOfInt, ByVal asHash As ArrayOfString, ByVal afRankPPT As ArrayOfFloat, ByVal anNumRunsPPT As ArrayOfInt, ByVal afRankHR As ArrayOfFloat, ByVal anNumRunsHR As ArrayOfInt, ByVal afRankEC As ArrayOfFloat, ByVal anNumRunsEC As ArrayOfInt)
            MyBase.New()
            Me.GAGetInputsExResult = GAGetInputsExResult
            Me.asInputs = asInputs
            Me.asSymbols = asSymbols
            Me.asConditions = asConditions
            Me.anInputType = anInputType
            Me.asHash = asHash
            Me.afRankPPT = afRankPPT
            Me.anNumRunsPPT = anNumRunsPPT
            Me.afRankHR = afRankHR
            Me.anNumRunsHR = anNumRunsHR
            Me.afRankEC = afRankEC
            Me.anNumRunsEC = anNumRunsEC
        End Sub
    End Class

    ''' <summary>
    ''' Request body for GASaveHighQualityRuleEx, with twenty members at Orders 0 to 19. It mixes
    ''' strings, counts, two Dates and five Single metrics. Only the five String members can be left
    ''' out, when they are Nothing; every numeric, Boolean and Date member is always written.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class GASaveHighQualityRuleExRequestBody

        Inherits Object

        ''' <summary>
        ''' Always written as an Integer, so an unset value goes out as 0.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)>  _
        Public nCustNum As Integer

        ''' <summary>
        ''' Sent as a single string element. The serializer escapes any markup it contains, so the
        ''' XML travels as escaped text rather than as nested elements.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public sRuleXML As String

        ''' <summary>
        ''' Left out when Nothing, like the four other String members in this class.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public sGenes As String

        <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
        Public bLong As Boolean

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public sProfileName As String

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public sStrategyName As String

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=6)>  _
        Public sFitness As String

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=7)>  _
        Public sTimeFrame As String

        ''' <summary>
        ''' nNumDataSamples, nNumSymbols and nNumDataValidation at Orders 8 to 10 are sent as given.
        ''' Nothing here checks their range or how they relate to each other.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=8)>  _
        Public nNumDataSamples As Integer

        <System.Runtime.Serialization.DataMemberAttribute(Order:=9)>  _
        Public nNumSymbols As Integer

        <System.Runtime.Serialization.DataMemberAttribute(Order:=10)>  _
        Public nNumDataValidation As Integer

        ''' <summary>
        ''' Date is a value type, so an unset start is still written, as the default Date value,
        ''' rather than being omitted.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=11)>  _
        Public dTrainingPeriodStart As Date

        ''' <summary>
        ''' The class does not check that this value comes after dTrainingPeriodStart; both are
        ''' serialized exactly as assigned.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=12)>  _
        Public dTrainingPeriodEnd As Date

        <System.Runtime.Serialization.DataMemberAttribute(Order:=13)>  _
        Public nHits As Integer

        ''' <summary>
        ''' The five metrics from Order 14 to 18 are Single. Under Option Strict, a Double must be
        ''' narrowed explicitly before it is passed, for example CSng(0.625) for fHR.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=14)>  _
        Public fHR As Single

        <System.Runtime.Serialization.DataMemberAttribute(Order:=15)>  _
        Public fPPT As Single

        <System.Runtime.Serialization.DataMemberAttribute(Order:=16)>  _
        Public fAvgBarsInTrade As Single

        <System.Runtime.Serialization.DataMemberAttribute(Order:=17)>  _
        Public fUniqueness As Single

        <System.Runtime.Serialization.DataMemberAttribute(Order:=18)>  _
        Public fEC As Single

        <System.Runtime.Serialization.DataMemberAttribute(Order:=19)>  _
        Public nNumActiveGenes As Integer

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Parameters follow Order 0 to 19. The two Date arguments sit between the integer counts
        ''' and the Single metrics, and the final nNumActiveGenes is an Integer after five Singles.
        ''' </summary>
        Public Sub New(ByVal nCustNum As Integer, ByVal sRuleXML As String, ByVal sGenes As String, ByVal bLong As Boolean, ByVal sProfileName As String, ByVal sStrategyName As String, ByVal sFitness As String, ByVal sTimeFrame As String, ByVal nNumDataSamples As Integer, ByVal nNumSymbols As Integer, ByVal nNumDataValidation As Integer, ByVal dTrainingPeriodStart As Date, ByVal dTrainingPeriodEnd As Date, ByVal nHits As Integer, ByVal fHR As Single, ByVal fPPT As Single, ByVal fAvgBarsInTrade As Single, ByVal fUniqueness As Single, ByVal fEC As Single, ByVal nNumActiveGenes As Integer)
            MyBase.New()
            Me.nCustNum = nCustNum
            Me.sRuleXML = sRuleXML
            Me.sGenes = sGenes
            Me.bLong = bLong
            Me.sProfileName = sProfileName
            Me.sStrategyName = sStrategyName
            Me.sFitness = sFitness
            Me.sTimeFrame = sTimeFrame
            Me.nNumDataSamples = nNumDataSamples
            Me.nNumSymbols = nNumSymbols
            Me.nNumDataValidation = nNumDataValidation
            Me.dTrainingPeriodStart = dTrainingPeriodStart
            Me.dTrainingPeriodEnd = dTrainingPeriodEnd
            Me.nHits = nHits
            Me.fHR = fHR
            Me.fPPT = fPPT
            Me.fAvgBarsInTrade = fAvgBarsInTrade
            Me.fUniqueness = fUniqueness
            Me.fEC = fEC
            Me.nNumActiveGenes = nNumActiveGenes
        End Sub
    End Class

    ''' <summary>
    ''' Response to GASaveHighQualityRuleEx, carrying a single Integer at Order 0 that is always
    ''' emitted, even when 0.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class GASaveHighQualityRuleExResponseBody

        Inherits Object

        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)>  _
        Public GASaveHighQualityRuleExResult As Integer

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal GASaveHighQualityRuleExResult As Integer)
            MyBase.New()
            Me.GASaveHighQualityRuleExResult = GASaveHighQualityRuleExResult
        End Sub
    End Class

    ''' <summary>
    ''' Request body for CreateNewCustomerRecord. All four members are Strings with
    ''' EmitDefaultValue:=false. A body built with the parameterless constructor and sent unchanged
    ''' therefore has no child elements at all.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class CreateNewCustomerRecordRequestBody

        Inherits Object

        ''' <summary>
        ''' Sent as plain element text in the message body, and left out when Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public sSiteKey As String

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public sProduct As String

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public sUserId As String

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public sEmail As String

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Assigns the four strings positionally. Because they share one type, swapping two
        ''' arguments, such as user ID and email, compiles without complaint.
        ''' </summary>
        Public Sub New(ByVal sSiteKey As String, ByVal sProduct As String, ByVal sUserId As String, ByVal sEmail As String)
            MyBase.New()
            Me.sSiteKey = sSiteKey
            Me.sProduct = sProduct
            Me.sUserId = sUserId
            Me.sEmail = sEmail
        End Sub
    End Class

    ''' <summary>
    ''' Response to CreateNewCustomerRecord, holding one Integer result at Order 0 that is always
    ''' written.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class CreateNewCustomerRecordResponseBody

        Inherits Object

        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)>  _
        Public CreateNewCustomerRecordResult As Integer

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Sets the only data member. A response built with the parameterless constructor carries 0
        ''' instead.
        ''' </summary>
        Public Sub New(ByVal CreateNewCustomerRecordResult As Integer)
            MyBase.New()
            Me.CreateNewCustomerRecordResult = CreateNewCustomerRecordResult
        End Sub
    End Class

End Namespace
