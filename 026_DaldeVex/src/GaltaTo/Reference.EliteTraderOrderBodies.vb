' Five message-body classes hold the fields exchanged with a remote service for three order-saving
' operations and an open-position check; each class maps its public fields to XML elements through
' the data-contract attributes. A caller fills a body through its full constructor or field by
' field, and the serializer writes the fields in ascending Order value, so element order comes
' from those numbers and not from field position. The three save bodies share one field sequence,
' and each later variant inserts members near position 10, which shifts every following Order
' value. All five classes use one data-contract namespace, which has to stay the same for the
' service to match the elements. Option Strict Off here permits implicit narrowing conversions and
' late binding, while Option Explicit On still requires every variable to be declared.
Option Strict Off
Option Explicit On

Imports System
Imports System.Diagnostics
Imports System.Runtime.Serialization
Imports System.ServiceModel
Imports System.Xml.Serialization


Namespace GaltaTo
    
    ''' <summary>
    ''' Request body for the first save-order call, with 25 members numbered Order 0 to 24. The
    ''' string members are marked EmitDefaultValue False, so a string left as Nothing is left out of
    ''' the message entirely. Every numeric, Date and Boolean member is always written, even when it
    ''' still holds its default value. DebuggerStepThrough makes the debugger step over this class's
    ''' constructors, and EditorBrowsable Advanced can hide the type from IntelliSense listings.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class EliteTraderSaveOrderRequestBody
        
        ''' <summary>
        ''' Order 0 puts this element first in the body; changing any Order value here changes the
        ''' element sequence the service receives.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
        Public sDalrizaID As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
        Public sDalrizaPW As String
        
        ''' <summary>
        ''' An Integer member with no EmitDefaultValue setting, so a body that never sets it still
        ''' sends 0 rather than omitting the element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=2)>  _
        Public nStrategyID As Integer
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=3)>  _
        Public sBroker As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)>  _
        Public sAccountName As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=5)>  _
        Public sOrderNumber As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=6)>  _
        Public sSymbol As String
        
        ''' <summary>
        ''' This and the other Short code members carry their raw numeric values; nothing in this
        ''' class checks them against a range.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=7)>  _
        Public nSymbolType As Short
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=8)>  _
        Public sCountry As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=9)>  _
        Public sExchange As String
        
        ''' <summary>
        ''' A Date member that is always emitted, so an unset value goes out as the Date default of
        ''' January 1 of year 1 rather than being omitted.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=10)>  _
        Public dOrderDate As Date
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=11)>  _
        Public nOrderType As Short
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=12)>  _
        Public nOrderAction As Short
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=13)>  _
        Public nTimeInForce As Short
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=14)>  _
        Public nFundingStyle As Short
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=15)>  _
        Public nOrderEvent As Short
        
        ''' <summary>
        ''' Single keeps only about seven significant digits, so a quantity such as 12345678 can be
        ''' rounded when it is stored here, while the price members use Double.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=16)>  _
        Public nQuantity As Single
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=17)>  _
        Public nLimitPrice As Double
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=18)>  _
        Public nStopPrice As Double
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=19)>  _
        Public nTrailOffset As Double
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=20)>  _
        Public nCommission As Double
        
        ''' <summary>
        ''' Like dOrderDate, this member is written even when no execution has been set, so the
        ''' receiver sees the Date default rather than a missing element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=21)>  _
        Public dExecutionDate As Date
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=22)>  _
        Public nExecutionPrice As Double
        
        ''' <summary>
        ''' The two trailing strings are the last elements of the body; left as Nothing, they are
        ''' omitted from the message.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=23)>  _
        Public sMessage As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=24)>  _
        Public sError As String
        
        ''' <summary>
        ''' Parameterless constructor that leaves every field at its default, for callers that fill
        ''' the fields one by one. The data-contract serializer does not run constructors when it
        ''' reads a message, so field values on a received object come only from the message.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Copies each argument into the field of the same name, in the same order as the Order
        ''' numbering. Because the parameters shadow the fields, each assignment needs Me to target
        ''' the field.
        ''' </summary>
        Public Sub New(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal sBroker As String, ByVal sAccountName As String, ByVal sOrderNumber As String, ByVal sSymbol As String, ByVal nSymbolType As Short, ByVal sCountry As String, ByVal sExchange As String, ByVal dOrderDate As Date, ByVal nOrderType As Short, ByVal nOrderAction As Short, ByVal nTimeInForce As Short, ByVal nFundingStyle As Short, ByVal nOrderEvent As Short, ByVal nQuantity As Single, ByVal nLimitPrice As Double, ByVal nStopPrice As Double, ByVal nTrailOffset As Double, ByVal nCommission As Double, ByVal dExecutionDate As Date, ByVal nExecutionPrice As Double, ByVal sMessage As String, ByVal sError As String)
            MyBase.New
            Me.sDalrizaID = sDalrizaID
            Me.sDalrizaPW = sDalrizaPW
            Me.nStrategyID = nStrategyID
            Me.sBroker = sBroker
            Me.sAccountName = sAccountName
            Me.sOrderNumber = sOrderNumber
            Me.sSymbol = sSymbol
            Me.nSymbolType = nSymbolType
            Me.sCountry = sCountry
            Me.sExchange = sExchange
            Me.dOrderDate = dOrderDate
            Me.nOrderType = nOrderType
            Me.nOrderAction = nOrderAction
            Me.nTimeInForce = nTimeInForce
            Me.nFundingStyle = nFundingStyle
            Me.nOrderEvent = nOrderEvent
            Me.nQuantity = nQuantity
            Me.nLimitPrice = nLimitPrice
            Me.nStopPrice = nStopPrice
            Me.nTrailOffset = nTrailOffset
            Me.nCommission = nCommission
            Me.dExecutionDate = dExecutionDate
            Me.nExecutionPrice = nExecutionPrice
            Me.sMessage = sMessage
            Me.sError = sError
        End Sub
    End Class
    
    ''' <summary>
    ''' Second save-order request body, identical to the first except that it inserts nEquity at
    ''' Order 10. That insertion moves every later member up by one, so sError goes from 24 to 25.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class EliteTraderSaveOrder2RequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
        Public sDalrizaID As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
        Public sDalrizaPW As String
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=2)>  _
        Public nStrategyID As Integer
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=3)>  _
        Public sBroker As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)>  _
        Public sAccountName As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=5)>  _
        Public sOrderNumber As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=6)>  _
        Public sSymbol As String
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=7)>  _
        Public nSymbolType As Short
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=8)>  _
        Public sCountry As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=9)>  _
        Public sExchange As String
        
        ''' <summary>
        ''' The inserted Double, placed at Order 10 between sExchange and dOrderDate. As a value
        ''' type with no EmitDefaultValue setting, it is sent as 0.0 when unset.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=10)>  _
        Public nEquity As Double
        
        ''' <summary>
        ''' From here on each Order value is one higher than the matching member in
        ''' EliteTraderSaveOrderRequestBody. For example, dOrderDate is 11 here and 10 there.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=11)>  _
        Public dOrderDate As Date
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=12)>  _
        Public nOrderType As Short
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=13)>  _
        Public nOrderAction As Short
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=14)>  _
        Public nTimeInForce As Short
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=15)>  _
        Public nFundingStyle As Short
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=16)>  _
        Public nOrderEvent As Short
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=17)>  _
        Public nQuantity As Single
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=18)>  _
        Public nLimitPrice As Double
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=19)>  _
        Public nStopPrice As Double
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=20)>  _
        Public nTrailOffset As Double
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=21)>  _
        Public nCommission As Double
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=22)>  _
        Public dExecutionDate As Date
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=23)>  _
        Public nExecutionPrice As Double
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=24)>  _
        Public sMessage As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=25)>  _
        Public sError As String
        
        ''' <summary>
        ''' Leaves all 26 fields at their defaults, including nEquity at 0.0.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Takes nEquity as its eleventh argument, between sExchange and dOrderDate. A call written
        ''' for the first body's 25-argument constructor therefore does not line up with this one.
        ''' </summary>
        Public Sub New(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal sBroker As String, ByVal sAccountName As String, ByVal sOrderNumber As String, ByVal sSymbol As String, ByVal nSymbolType As Short, ByVal sCountry As String, ByVal sExchange As String, ByVal nEquity As Double, ByVal dOrderDate As Date, ByVal nOrderType As Short, ByVal nOrderAction As Short, ByVal nTimeInForce As Short, ByVal nFundingStyle As Short, ByVal nOrderEvent As Short, ByVal nQuantity As Single, ByVal nLimitPrice As Double, ByVal nStopPrice As Double, ByVal nTrailOffset As Double, ByVal nCommission As Double, ByVal dExecutionDate As Date, ByVal nExecutionPrice As Double, ByVal sMessage As String, ByVal sError As String)
            MyBase.New
            Me.sDalrizaID = sDalrizaID
            Me.sDalrizaPW = sDalrizaPW
            Me.nStrategyID = nStrategyID
            Me.sBroker = sBroker
            Me.sAccountName = sAccountName
            Me.sOrderNumber = sOrderNumber
            Me.sSymbol = sSymbol
            Me.nSymbolType = nSymbolType
            Me.sCountry = sCountry
            Me.sExchange = sExchange
            Me.nEquity = nEquity
            Me.dOrderDate = dOrderDate
            Me.nOrderType = nOrderType
            Me.nOrderAction = nOrderAction
            Me.nTimeInForce = nTimeInForce
            Me.nFundingStyle = nFundingStyle
            Me.nOrderEvent = nOrderEvent
            Me.nQuantity = nQuantity
            Me.nLimitPrice = nLimitPrice
            Me.nStopPrice = nStopPrice
            Me.nTrailOffset = nTrailOffset
            Me.nCommission = nCommission
            Me.dExecutionDate = dExecutionDate
            Me.nExecutionPrice = nExecutionPrice
            Me.sMessage = sMessage
            Me.sError = sError
        End Sub
    End Class
    
    ''' <summary>
    ''' Third save-order request body. It inserts bInPosition at Order 10 and moves nEquity to Order
    ''' 11. Compared with the first body, every member from dOrderDate onward is two places higher,
    ''' so sError sits at 26.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class EliteTraderSaveOrder3RequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
        Public sDalrizaID As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
        Public sDalrizaPW As String
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=2)>  _
        Public nStrategyID As Integer
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=3)>  _
        Public sBroker As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)>  _
        Public sAccountName As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=5)>  _
        Public sOrderNumber As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=6)>  _
        Public sSymbol As String
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=7)>  _
        Public nSymbolType As Short
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=8)>  _
        Public sCountry As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=9)>  _
        Public sExchange As String
        
        ''' <summary>
        ''' A Boolean with no EmitDefaultValue setting, so false is always written rather than
        ''' omitted.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=10)>  _
        Public bInPosition As Boolean
        
        ''' <summary>
        ''' Order 11 here against 10 in EliteTraderSaveOrder2RequestBody, which shows how the same
        ''' field name can sit at different positions across the three save bodies.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=11)>  _
        Public nEquity As Double
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=12)>  _
        Public dOrderDate As Date
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=13)>  _
        Public nOrderType As Short
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=14)>  _
        Public nOrderAction As Short
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=15)>  _
        Public nTimeInForce As Short
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=16)>  _
        Public nFundingStyle As Short
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=17)>  _
        Public nOrderEvent As Short
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=18)>  _
        Public nQuantity As Single
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=19)>  _
        Public nLimitPrice As Double
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=20)>  _
        Public nStopPrice As Double
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=21)>  _
        Public nTrailOffset As Double
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=22)>  _
        Public nCommission As Double
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=23)>  _
        Public dExecutionDate As Date
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=24)>  _
        Public nExecutionPrice As Double
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=25)>  _
        Public sMessage As String
        
        ''' <summary>
        ''' Last of the 27 members. If a member is added before it, every Order after the insertion
        ''' point has to be renumbered so that the values stay unique and ascending.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=26)>  _
        Public sError As String
        
        ''' <summary>
        ''' Leaves all 27 fields at their defaults, so bInPosition starts as false and is still sent
        ''' as false.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' The argument order follows the Order values, so bInPosition and nEquity come straight
        ''' after sExchange. Each argument is copied into the field of the same name.
        ''' </summary>
        Public Sub New(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal sBroker As String, ByVal sAccountName As String, ByVal sOrderNumber As String, ByVal sSymbol As String, ByVal nSymbolType As Short, ByVal sCountry As String, ByVal sExchange As String, ByVal bInPosition As Boolean, ByVal nEquity As Double, ByVal dOrderDate As Date, ByVal nOrderType As Short, ByVal nOrderAction As Short, ByVal nTimeInForce As Short, ByVal nFundingStyle As Short, ByVal nOrderEvent As Short, ByVal nQuantity As Single, ByVal nLimitPrice As Double, ByVal nStopPrice As Double, ByVal nTrailOffset As Double, ByVal nCommission As Double, ByVal dExecutionDate As Date, ByVal nExecutionPrice As Double, ByVal sMessage As String, ByVal sError As String)
            MyBase.New
            Me.sDalrizaID = sDalrizaID
            Me.sDalrizaPW = sDalrizaPW
            Me.nStrategyID = nStrategyID
            Me.sBroker = sBroker
            Me.sAccountName = sAccountName
            Me.sOrderNumber = sOrderNumber
            Me.sSymbol = sSymbol
            Me.nSymbolType = nSymbolType
            Me.sCountry = sCountry
            Me.sExchange = sExchange
            Me.bInPosition = bInPosition
            Me.nEquity = nEquity
            Me.dOrderDate = dOrderDate
            Me.nOrderType = nOrderType
            Me.nOrderAction = nOrderAction
            Me.nTimeInForce = nTimeInForce
            Me.nFundingStyle = nFundingStyle
            Me.nOrderEvent = nOrderEvent
            Me.nQuantity = nQuantity
            Me.nLimitPrice = nLimitPrice
            Me.nStopPrice = nStopPrice
            Me.nTrailOffset = nTrailOffset
            Me.nCommission = nCommission
            Me.dExecutionDate = dExecutionDate
            Me.nExecutionPrice = nExecutionPrice
            Me.sMessage = sMessage
            Me.sError = sError
        End Sub
    End Class
    
    ''' <summary>
    ''' Request body for the open-position check. It carries the same five identifying members as
    ''' the save bodies at Orders 0 to 4. After those come two ETPosition arrays and sError.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class EliteTraderVerifyOpenPositionsRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
        Public sDalrizaID As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
        Public sDalrizaPW As String
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=2)>  _
        Public nStrategyID As Integer
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=3)>  _
        Public sBroker As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)>  _
        Public sAccountName As String
        
        ''' <summary>
        ''' An array member with EmitDefaultValue False, so a Nothing array is left out of the
        ''' message. An allocated but empty array is still written, as an element with no items.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=5)>  _
        Public lOTPositions() As DaldeVex.GaltaTo.ETPosition
        
        ''' <summary>
        ''' Named the same as the array in EliteTraderVerifyOpenPositionsResponseBody, so positions
        ''' with this name can travel in both directions.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=6)>  _
        Public lAbandonedPositions() As DaldeVex.GaltaTo.ETPosition
        
        ''' <summary>
        ''' sError sits at Order 7 here, not at the end of a longer order record as in the save
        ''' bodies.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=7)>  _
        Public sError As String
        
        ''' <summary>
        ''' Leaves both arrays as Nothing, so neither appears in the message unless it is assigned.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' The arrays are assigned by reference, so the body holds the caller's array objects.
        ''' Changing an element after construction also changes what the body serializes.
        ''' </summary>
        Public Sub New(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nStrategyID As Integer, ByVal sBroker As String, ByVal sAccountName As String, ByVal lOTPositions() As DaldeVex.GaltaTo.ETPosition, ByVal lAbandonedPositions() As DaldeVex.GaltaTo.ETPosition, ByVal sError As String)
            MyBase.New
            Me.sDalrizaID = sDalrizaID
            Me.sDalrizaPW = sDalrizaPW
            Me.nStrategyID = nStrategyID
            Me.sBroker = sBroker
            Me.sAccountName = sAccountName
            Me.lOTPositions = lOTPositions
            Me.lAbandonedPositions = lAbandonedPositions
            Me.sError = sError
        End Sub
    End Class
    
    ''' <summary>
    ''' Response body for the open-position check. It returns a Boolean result followed by an
    ''' abandoned-position array and an error string, so the caller reads the outcome from these
    ''' three members after the call.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class EliteTraderVerifyOpenPositionsResponseBody
        
        ''' <summary>
        ''' A Boolean with no EmitDefaultValue setting, so it is always written. A result of false
        ''' is therefore sent explicitly and can still be told apart from a missing member.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)>  _
        Public EliteTraderVerifyOpenPositionsResult As Boolean
        
        ''' <summary>
        ''' Omitted when Nothing, so after a call this field can still be Nothing, and a reader has
        ''' to check it before indexing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
        Public lAbandonedPositions() As DaldeVex.GaltaTo.ETPosition
        
        ''' <summary>
        ''' Omitted from the message when Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
        Public sError As String
        
        ''' <summary>
        ''' Leaves the result false and both reference members as Nothing.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Copies the three values in Order sequence, and the array is stored by reference, as in
        ''' the request body.
        ''' </summary>
        Public Sub New(ByVal EliteTraderVerifyOpenPositionsResult As Boolean, ByVal lAbandonedPositions() As DaldeVex.GaltaTo.ETPosition, ByVal sError As String)
            MyBase.New
            Me.EliteTraderVerifyOpenPositionsResult = EliteTraderVerifyOpenPositionsResult
            Me.lAbandonedPositions = lAbandonedPositions
            Me.sError = sError
        End Sub
    End Class
    
End Namespace
