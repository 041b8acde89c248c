' Defines the data contracts for the bodies of several service messages: logging an auto-trade
' error, recording a signed agreement, exchanging a symbol list, creating a GA run ID with or
' without a table ID, and saving per-input statistics for a run. Each class is a plain holder of
' public fields, and the DataContractSerializer reads and writes those fields in the element order
' given by each DataMember Order value. A caller fills a body through its full constructor, or
' through the empty one and then field by field, and hands it to the serializer. None of the
' classes validate, share state or call one another, so the order of calls is up to the caller.
' The only links between them are the repeated field names, such as nCustNum, bLong and
' nNumSymbols, and the symbol request and response bodies, which carry three fields of the same
' name and type.
Option Strict On
Option Explicit On

Imports System
Imports System.Runtime.Serialization

Namespace GaltaTo
    
    ''' <summary>
    ''' Body for logging an auto-trade error: one Integer followed by eight strings, written in that
    ''' order. Friend limits the class to this assembly, and DebuggerStepThrough makes the debugger
    ''' step over its constructors.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class LogAutoTradeErrorRequestBody
        
        ''' <summary>
        ''' Has no EmitDefaultValue:=false, so it is always written; an unset value goes out as 0,
        ''' and the receiver can't tell that apart from a real 0.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)>  _
        Public nCustNum As Integer
        
        ''' <summary>
        ''' EmitDefaultValue:=false on this and every other String member here means a Nothing value
        ''' is left out of the message, so the receiver sees the element as missing rather than
        ''' present and empty.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public sProduct As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public sProductVersion As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public sBroker As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public sSymbol As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public sProfile As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=6)>  _
        Public sMethod As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=7)>  _
        Public sDescription As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=8)>  _
        Public sDetails As String
        
        ''' <summary>
        ''' Leaves every field at its type default (0 and Nothing). DataContractSerializer doesn't
        ''' call this or any other constructor when it deserializes, so nothing placed in a
        ''' constructor would run for incoming messages.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Every parameter has the same name as a field, so the Me. prefix is what makes each
        ''' assignment reach the field; without it the parameter would be assigned to itself and the
        ''' field would stay at its default. The parameters are taken in the same order as the Order
        ''' values.
        ''' </summary>
        Public Sub New(ByVal nCustNum As Integer, ByVal sProduct As String, ByVal sProductVersion As String, ByVal sBroker As String, ByVal sSymbol As String, ByVal sProfile As String, ByVal sMethod As String, ByVal sDescription As String, ByVal sDetails As String)
            MyBase.New
            Me.nCustNum = nCustNum
            Me.sProduct = sProduct
            Me.sProductVersion = sProductVersion
            Me.sBroker = sBroker
            Me.sSymbol = sSymbol
            Me.sProfile = sProfile
            Me.sMethod = sMethod
            Me.sDescription = sDescription
            Me.sDetails = sDetails
        End Sub
    End Class
    
    ''' <summary>
    ''' Body for recording a signed agreement: customer number, sDalrizaId, a Boolean flag and a
    ''' cutoff Date. Only sDalrizaId can be left out of the message; the value-type members are
    ''' always written.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class DowJonesAgreementSignedRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)>  _
        Public nCustNum As Integer
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public sDalrizaId As String
        
        ''' <summary>
        ''' Boolean with no EmitDefaultValue setting, so False is written explicitly rather than
        ''' left out.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=2)>  _
        Public bRT As Boolean
        
        ''' <summary>
        ''' A Date that was never assigned holds Nothing, which for Date is its minimum value, and
        ''' that value is still serialized. The receiver gets a real-looking date rather than a
        ''' missing element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
        Public dCutoffDate As Date
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal nCustNum As Integer, ByVal sDalrizaId As String, ByVal bRT As Boolean, ByVal dCutoffDate As Date)
            MyBase.New
            Me.nCustNum = nCustNum
            Me.sDalrizaId = sDalrizaId
            Me.bRT = bRT
            Me.dCutoffDate = dCutoffDate
        End Sub
    End Class
    
    ''' <summary>
    ''' Request body for fetching the symbol list. It carries the caller's two Date markers, its
    ''' current list and a count, in Order 0 to 4.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class GetDowJonesSymbolsRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)>  _
        Public nCustNum As Integer
        
        ''' <summary>
        ''' Both Date members are always written. Leaving one unset sends the Date default, not an
        ''' absent element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=1)>  _
        Public dLastClientUpdated As Date
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=2)>  _
        Public dLastServerUpdated As Date
        
        ''' <summary>
        ''' Left out of the message when Nothing, so a caller with no list yet can send the request
        ''' without one. The field name is spelled asSymnbols, and it must stay that way to match
        ''' the response body and the callers that use it.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public asSymnbols As ArrayOfString
        
        ''' <summary>
        ''' Always written, even as 0. Nothing in this class checks this count against asSymnbols,
        ''' so the caller has to keep the two in step.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=4)>  _
        Public nNumSymbols As Integer
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal nCustNum As Integer, ByVal dLastClientUpdated As Date, ByVal dLastServerUpdated As Date, ByVal asSymnbols As ArrayOfString, ByVal nNumSymbols As Integer)
            MyBase.New
            Me.nCustNum = nCustNum
            Me.dLastClientUpdated = dLastClientUpdated
            Me.dLastServerUpdated = dLastServerUpdated
            Me.asSymnbols = asSymnbols
            Me.nNumSymbols = nNumSymbols
        End Sub
    End Class
    
    ''' <summary>
    ''' Response body for the symbol fetch. Apart from the Boolean result, its fields repeat the
    ''' names and types of the last three request fields, which lets a caller copy them straight
    ''' back into its own state.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class GetDowJonesSymbolsResponseBody
        
        ''' <summary>
        ''' At Order 0, the result flag comes before the data. False is still written, because
        ''' value-type members here don't use EmitDefaultValue:=false.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)>  _
        Public GetDowJonesSymbolsResult As Boolean
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=1)>  _
        Public dLastServerUpdated As Date
        
        ''' <summary>
        ''' As in the request, a Nothing list is left out, so after deserialization this field can
        ''' be Nothing even when the result flag is True; callers should test it before use.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public asSymnbols As ArrayOfString
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
        Public nNumSymbols As Integer
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' The parameter order follows the Order values: the result, then the server Date, the list
        ''' and the count.
        ''' </summary>
        Public Sub New(ByVal GetDowJonesSymbolsResult As Boolean, ByVal dLastServerUpdated As Date, ByVal asSymnbols As ArrayOfString, ByVal nNumSymbols As Integer)
            MyBase.New
            Me.GetDowJonesSymbolsResult = GetDowJonesSymbolsResult
            Me.dLastServerUpdated = dLastServerUpdated
            Me.asSymnbols = asSymnbols
            Me.nNumSymbols = nNumSymbols
        End Sub
    End Class
    
    ''' <summary>
    ''' Request body for creating a GA run: customer and profile, strategy settings, three
    ''' constraint values, a training period and four Integer sizes, in sixteen members numbered
    ''' Order 0 to 15.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class GACreateRunIDRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)>  _
        Public nCustNum As Integer
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public sProfileName As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public sStrategy As String
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
        Public bLong As Boolean
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public sTimeFrame As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public sTarget As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=6)>  _
        Public sTargetParam As String
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=7)>  _
        Public nConstraint_Hits As Integer
        
        ''' <summary>
        ''' The only Single in this file. It keeps about seven significant digits, so a Double
        ''' passed in through the constructor must be narrowed explicitly under Option Strict.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=8)>  _
        Public fConstraint_PPT As Single
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=9)>  _
        Public nConstraint_HR As Integer
        
        ''' <summary>
        ''' Start and end are stored as given. Nothing here checks that the start falls before the
        ''' end, or that either one was set.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=10)>  _
        Public dTrainingPeriodStart As Date
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=11)>  _
        Public dTrainingPeriodEnd As Date
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=12)>  _
        Public nNumSymbols As Integer
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=13)>  _
        Public nNumIterations As Integer
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=14)>  _
        Public nNumDataSamples As Integer
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=15)>  _
        Public nNumRules As Integer
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Several Integer parameters sit side by side (nConstraint_HR and the four counts at the
        ''' end), so passing them in the wrong order still compiles and silently swaps values on the
        ''' wire.
        ''' </summary>
        Public Sub New(ByVal nCustNum As Integer, ByVal sProfileName As String, ByVal sStrategy As String, ByVal bLong As Boolean, ByVal sTimeFrame As String, ByVal sTarget As String, ByVal sTargetParam As String, ByVal nConstraint_Hits As Integer, ByVal fConstraint_PPT As Single, ByVal nConstraint_HR As Integer, ByVal dTrainingPeriodStart As Date, ByVal dTrainingPeriodEnd As Date, ByVal nNumSymbols As Integer, ByVal nNumIterations As Integer, ByVal nNumDataSamples As Integer, ByVal nNumRules As Integer)
            MyBase.New
            Me.nCustNum = nCustNum
            Me.sProfileName = sProfileName
            Me.sStrategy = sStrategy
            Me.bLong = bLong
            Me.sTimeFrame = sTimeFrame
            Me.sTarget = sTarget
            Me.sTargetParam = sTargetParam
            Me.nConstraint_Hits = nConstraint_Hits
            Me.fConstraint_PPT = fConstraint_PPT
            Me.nConstraint_HR = nConstraint_HR
            Me.dTrainingPeriodStart = dTrainingPeriodStart
            Me.dTrainingPeriodEnd = dTrainingPeriodEnd
            Me.nNumSymbols = nNumSymbols
            Me.nNumIterations = nNumIterations
            Me.nNumDataSamples = nNumDataSamples
            Me.nNumRules = nNumRules
        End Sub
    End Class
    
    ''' <summary>
    ''' Same members as GACreateRunIDRequestBody, with nTableID added in front. The two classes are
    ''' separate types, so a body of one can't be passed where the other is expected.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class GACreateRunIDExRequestBody
        
        ''' <summary>
        ''' Taking Order 0 shifts every later member up by one. For example, sProfileName is Order 1
        ''' in the plain body and Order 2 here, so element positions can't be shared between the two
        ''' contracts.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)>  _
        Public nTableID As Integer
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=1)>  _
        Public nCustNum As Integer
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public sProfileName As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public sStrategy As String
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=4)>  _
        Public bLong As Boolean
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public sTimeFrame As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=6)>  _
        Public sTarget As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=7)>  _
        Public sTargetParam As String
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=8)>  _
        Public nConstraint_Hits As Integer
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=9)>  _
        Public fConstraint_PPT As Single
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=10)>  _
        Public nConstraint_HR As Integer
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=11)>  _
        Public dTrainingPeriodStart As Date
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=12)>  _
        Public dTrainingPeriodEnd As Date
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=13)>  _
        Public nNumSymbols As Integer
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=14)>  _
        Public nNumIterations As Integer
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=15)>  _
        Public nNumDataSamples As Integer
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=16)>  _
        Public nNumRules As Integer
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' The argument list is the plain body's with nTableID in front. nTableID and nCustNum are
        ''' adjacent Integers, so swapping them compiles without any warning.
        ''' </summary>
        Public Sub New(ByVal nTableID As Integer, ByVal nCustNum As Integer, ByVal sProfileName As String, ByVal sStrategy As String, ByVal bLong As Boolean, ByVal sTimeFrame As String, ByVal sTarget As String, ByVal sTargetParam As String, ByVal nConstraint_Hits As Integer, ByVal fConstraint_PPT As Single, ByVal nConstraint_HR As Integer, ByVal dTrainingPeriodStart As Date, ByVal dTrainingPeriodEnd As Date, ByVal nNumSymbols As Integer, ByVal nNumIterations As Integer, ByVal nNumDataSamples As Integer, ByVal nNumRules As Integer)
            MyBase.New
            Me.nTableID = nTableID
            Me.nCustNum = nCustNum
            Me.sProfileName = sProfileName
            Me.sStrategy = sStrategy
            Me.bLong = bLong
            Me.sTimeFrame = sTimeFrame
            Me.sTarget = sTarget
            Me.sTargetParam = sTargetParam
            Me.nConstraint_Hits = nConstraint_Hits
            Me.fConstraint_PPT = fConstraint_PPT
            Me.nConstraint_HR = nConstraint_HR
            Me.dTrainingPeriodStart = dTrainingPeriodStart
            Me.dTrainingPeriodEnd = dTrainingPeriodEnd
            Me.nNumSymbols = nNumSymbols
            Me.nNumIterations = nNumIterations
            Me.nNumDataSamples = nNumDataSamples
            Me.nNumRules = nNumRules
        End Sub
    End Class
    
    ''' <summary>
    ''' Body for saving one input's statistics for a run. Strings describing the input sit among
    ''' Integer counters, followed by three pairs of Double values, each pair a delta fitness and a
    ''' standard deviation.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class GASaveInputStatsRequestBody
        
        ''' <summary>
        ''' Always written, so an unset run ID goes out as 0. Nothing here checks it against any run
        ''' created through the GACreateRunID bodies.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)>  _
        Public nRunID As Integer
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=1)>  _
        Public bLong As Boolean
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public sInput As String
        
        ''' <summary>
        ''' Plain Integer, sent as whatever value the caller supplies; this class defines no range
        ''' or named values for it.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
        Public nInputType As Integer
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public sInputSymbol As String
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=5)>  _
        Public bInputRequired As Boolean
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=6)>  _
        Public sInputCondition As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=7)>  _
        Public sInputTimeFrame As String
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=8)>  _
        Public nIterations As Integer
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=9)>  _
        Public nUsed As Integer
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=10)>  _
        Public nRemoved As Integer
        
        ''' <summary>
        ''' The six Doubles run in pairs, PPT, then HR, then EC, at Orders 11 to 16. Each is always
        ''' written, and NaN or infinity pass through without any check here.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=11)>  _
        Public dDeltaFitness_PPT As Double
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=12)>  _
        Public dStdev_PPT As Double
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=13)>  _
        Public dDeltaFitness_HR As Double
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=14)>  _
        Public dStdev_HR As Double
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=15)>  _
        Public dDeltaFitness_EC As Double
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=16)>  _
        Public dStdev_EC As Double
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Seventeen positional parameters that follow the Order values. The six Doubles at the end
        ''' share one type, so a swapped pair compiles unnoticed.
        ''' </summary>
        Public Sub New(ByVal nRunID As Integer, ByVal bLong As Boolean, ByVal sInput As String, ByVal nInputType As Integer, ByVal sInputSymbol As String, ByVal bInputRequired As Boolean, ByVal sInputCondition As String, ByVal sInputTimeFrame As String, ByVal nIterations As Integer, ByVal nUsed As Integer, ByVal nRemoved As Integer, ByVal dDeltaFitness_PPT As Double, ByVal dStdev_PPT As Double, ByVal dDeltaFitness_HR As Double, ByVal dStdev_HR As Double, ByVal dDeltaFitness_EC As Double, ByVal dStdev_EC As Double)
            MyBase.New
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
End Namespace
