' Declares data-contract body classes for service messages: eight request bodies and two response
' bodies, the latter for the GetCustInfo and GetCustInfoEx exchanges. Each class is only a bag of
' public fields. The Order value on each data member fixes the element sequence in the message.
' EmitDefaultValue false drops a null string or array from the output, while numbers, dates and
' Booleans are always written. Each class has a parameterless constructor and a full constructor
' that chains to it and then copies every argument into the field of the same name, in Order
' sequence.
Option Strict On
Option Explicit On


Namespace GaltaTo
    
    ''' <summary>
    ''' The attribute set repeated on every class here makes the debugger step over its members and
    ''' hides the type from IntelliSense unless advanced members are shown. It also marks the class
    ''' as a data contract under one shared contract namespace. Friend keeps each body visible only
    ''' inside this assembly.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class SavePositionTransactionRequestBody
        
        ''' <summary>
        ''' Without EmitDefaultValue false, this Integer is always written, so an unset customer
        ''' number goes out as 0 rather than being left out.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)>  _
        Public nCustNum As Integer
        
        ''' <summary>
        ''' With EmitDefaultValue false, a Nothing value omits the element entirely, but an empty
        ''' string is not the default and is still written as an empty element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public sBroker As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public sAccountName As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public sSymbol As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public sCountry As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public sExchange As String
        
        ''' <summary>
        ''' The three Short members (symbol type, order action and order type) carry no meaning in
        ''' this code. Any Short value is accepted and written, including 0 when unset.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=6)>  _
        Public nSymbolType As Short
        
        ''' <summary>
        ''' A Date is a value type and is always emitted. If the caller never sets it, the message
        ''' carries Date.MinValue, midnight on 1 January of year 1.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=7)>  _
        Public dEntryDate As Date
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=8)>  _
        Public dTransDate As Date
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=9)>  _
        Public nOrderAction As Short
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=10)>  _
        Public nOrderType As Short
        
        ''' <summary>
        ''' Single keeps about seven significant digits. For example, a quantity of 16777217 is
        ''' stored as 16777216, so very large or very precise quantities lose their low digits
        ''' before they are sent.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=11)>  _
        Public fQuantity As Single
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=12)>  _
        Public dPrice As Double
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=13)>  _
        Public dCommission As Double
        
        ''' <summary>
        ''' Nothing in this class derives the total from price, quantity and commission. The
        ''' constructor stores whatever total it is given, unchecked against the other amounts.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=14)>  _
        Public dTotalAmount As Double
        
        ''' <summary>
        ''' In every request body in this file, sKey has the highest Order and is therefore the last
        ''' element written. Neither response body has one.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=15)>  _
        Public sKey As String
        
        ''' <summary>
        ''' The full constructor chains to this one with Me.New(), so any setup placed here also
        ''' runs for every field-by-field construction.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' The parameters follow the data members' Order 0 to 15 exactly. Each assignment needs the
        ''' Me. prefix, because the parameter of the same name shadows the field; without it, the
        ''' value would be assigned to the parameter itself and the field would keep its default.
        ''' </summary>
        Public Sub New(ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As Short, ByVal dEntryDate As Date, ByVal dTransDate As Date, ByVal nOrderAction As Short, ByVal nOrderType As Short, ByVal fQuantity As Single, ByVal dPrice As Double, ByVal dCommission As Double, ByVal dTotalAmount As Double, ByVal sKey As String)
            Me.New()
            Me.nCustNum = nCustNum
            Me.sBroker = sBroker
            Me.sAccountName = sAccountName
            Me.sSymbol = sSymbol
            Me.sCountry = sCountry
            Me.sExchange = sExchange
            Me.nSymbolType = nSymbolType
            Me.dEntryDate = dEntryDate
            Me.dTransDate = dTransDate
            Me.nOrderAction = nOrderAction
            Me.nOrderType = nOrderType
            Me.fQuantity = fQuantity
            Me.dPrice = dPrice
            Me.dCommission = dCommission
            Me.dTotalAmount = dTotalAmount
            Me.sKey = sKey
        End Sub
    End Class
    
    ''' <summary>
    ''' When only nCustNum is set, the serialized body holds just that one element, because the five
    ''' string and array members are Nothing and are skipped.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class GetCustInfoRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public sDalrizaID As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public sDalrizaPW As String
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=2)>  _
        Public nCustNum As Integer
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public sName As String
        
        ''' <summary>
        ''' asCDKeys is a reference-typed member, so Nothing omits it. An ArrayOfString with no
        ''' items is not Nothing and would still produce an element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public asCDKeys As ArrayOfString
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public sKey As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal nCustNum As Integer, ByVal sName As String, ByVal asCDKeys As ArrayOfString, ByVal sKey As String)
            Me.New()
            Me.sDalrizaID = sDalrizaID
            Me.sDalrizaPW = sDalrizaPW
            Me.nCustNum = nCustNum
            Me.sName = sName
            Me.asCDKeys = asCDKeys
            Me.sKey = sKey
        End Sub
    End Class
    
    ''' <summary>
    ''' The data contract serializer fills this reply body from the incoming message without calling
    ''' either constructor, so logic added to a constructor will not run on received responses.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class GetCustInfoResponseBody
        
        ''' <summary>
        ''' If the reply lacks this element, the field keeps False. A missing result and an explicit
        ''' false look the same to the caller.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)>  _
        Public GetCustInfoResult As Boolean
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=1)>  _
        Public nCustNum As Integer
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public sName As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public asCDKeys As ArrayOfString
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Arguments follow Order 0 to 3: the Boolean result, then the customer number, name and
        ''' key list.
        ''' </summary>
        Public Sub New(ByVal GetCustInfoResult As Boolean, ByVal nCustNum As Integer, ByVal sName As String, ByVal asCDKeys As ArrayOfString)
            Me.New()
            Me.GetCustInfoResult = GetCustInfoResult
            Me.nCustNum = nCustNum
            Me.sName = sName
            Me.asCDKeys = asCDKeys
        End Sub
    End Class
    
    ''' <summary>
    ''' Compared with GetCustInfoRequestBody, this body inserts sPassword and bGXTrader. That moves
    ''' sDalrizaPW from Order 1 to 4 and pushes sName, asCDKeys and sKey to 5, 6 and 7.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class GetCustInfoExRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public sDalrizaID As String
        
        ''' <summary>
        ''' sPassword and sDalrizaPW are separate elements at Order 1 and Order 4; the constructor
        ''' takes them in that same order, as its second and fifth arguments.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public sPassword As String
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=2)>  _
        Public nCustNum As Integer
        
        ''' <summary>
        ''' bGXTrader has no EmitDefaultValue setting, so False is written explicitly rather than
        ''' omitted.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
        Public bGXTrader As Boolean
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public sDalrizaPW As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public sName As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=6)>  _
        Public asCDKeys As ArrayOfString
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=7)>  _
        Public sKey As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' As with sPassword and sDalrizaPW, every other argument is placed at the position of its
        ''' field's Order. Swapping two String arguments at a call site would compile and silently
        ''' send each value under the other's element name.
        ''' </summary>
        Public Sub New(ByVal sDalrizaID As String, ByVal sPassword As String, ByVal nCustNum As Integer, ByVal bGXTrader As Boolean, ByVal sDalrizaPW As String, ByVal sName As String, ByVal asCDKeys As ArrayOfString, ByVal sKey As String)
            Me.New()
            Me.sDalrizaID = sDalrizaID
            Me.sPassword = sPassword
            Me.nCustNum = nCustNum
            Me.bGXTrader = bGXTrader
            Me.sDalrizaPW = sDalrizaPW
            Me.sName = sName
            Me.asCDKeys = asCDKeys
            Me.sKey = sKey
        End Sub
    End Class
    
    ''' <summary>
    ''' This reply body adds bGXTrader at Order 2 and sDalrizaPW at Order 3 to the shape of
    ''' GetCustInfoResponseBody, so sName and asCDKeys sit at 4 and 5 here instead of 2 and 3.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class GetCustInfoExResponseBody
        
        ''' <summary>
        ''' As in the plain response, a reply missing this element leaves the field False.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)>  _
        Public GetCustInfoExResult As Boolean
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=1)>  _
        Public nCustNum As Integer
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=2)>  _
        Public bGXTrader As Boolean
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public sDalrizaPW As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public sName As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public asCDKeys As ArrayOfString
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' The argument order mirrors Order 0 to 5, so the two leading Booleans must not be
        ''' swapped: the result comes first and bGXTrader third.
        ''' </summary>
        Public Sub New(ByVal GetCustInfoExResult As Boolean, ByVal nCustNum As Integer, ByVal bGXTrader As Boolean, ByVal sDalrizaPW As String, ByVal sName As String, ByVal asCDKeys As ArrayOfString)
            Me.New()
            Me.GetCustInfoExResult = GetCustInfoExResult
            Me.nCustNum = nCustNum
            Me.bGXTrader = bGXTrader
            Me.sDalrizaPW = sDalrizaPW
            Me.sName = sName
            Me.asCDKeys = asCDKeys
        End Sub
    End Class
    
    ''' <summary>
    ''' Every member here is a reference type with EmitDefaultValue false. A body built with the
    ''' parameterless constructor therefore serializes with no child elements at all.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class GetRegListRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public sDalrizaID As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public sDalrizaPW As String
        
        ''' <summary>
        ''' A Nothing item-code list is left out of the message. An ArrayOfInt instance with zero
        ''' codes is still written as an element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public anItemCodes As ArrayOfInt
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public sKey As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal anItemCodes As ArrayOfInt, ByVal sKey As String)
            Me.New()
            Me.sDalrizaID = sDalrizaID
            Me.sDalrizaPW = sDalrizaPW
            Me.anItemCodes = anItemCodes
            Me.sKey = sKey
        End Sub
    End Class
    
    ''' <summary>
    ''' The layout is the same as GetRegListRequestBody, except that a String named sBrokerageKey
    ''' takes Order 2 in place of the integer list.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class GetBrokerageKeyRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public sDalrizaID As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public sDalrizaPW As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public sBrokerageKey As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public sKey As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' The arguments run in Order sequence. Because all four are Strings, the compiler cannot
        ''' catch two of them being passed in the wrong positions.
        ''' </summary>
        Public Sub New(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sBrokerageKey As String, ByVal sKey As String)
            Me.New()
            Me.sDalrizaID = sDalrizaID
            Me.sDalrizaPW = sDalrizaPW
            Me.sBrokerageKey = sBrokerageKey
            Me.sKey = sKey
        End Sub
    End Class
    
    ''' <summary>
    ''' Only the two identification strings and sKey travel in this body, and each is skipped when
    ''' Nothing.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class CurrentClubMemberRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public sDalrizaID As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public sDalrizaPW As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public sKey As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' With three String parameters, argument position is the only thing that assigns each
        ''' value to its element.
        ''' </summary>
        Public Sub New(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sKey As String)
            Me.New()
            Me.sDalrizaID = sDalrizaID
            Me.sDalrizaPW = sDalrizaPW
            Me.sKey = sKey
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class NClubServerEnabledRequestBody
        
        ''' <summary>
        ''' Here nCustNum comes first and sDalrizaID second, unlike the customer-info requests where
        ''' the ID fields lead; the Order values, not the field layout of other bodies, decide the
        ''' wire sequence.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)>  _
        Public nCustNum As Integer
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public sDalrizaID As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public sKey As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' The arguments follow the Order values described on nCustNum: the integer comes first,
        ''' then the two strings.
        ''' </summary>
        Public Sub New(ByVal nCustNum As Integer, ByVal sDalrizaID As String, ByVal sKey As String)
            Me.New()
            Me.nCustNum = nCustNum
            Me.sDalrizaID = sDalrizaID
            Me.sKey = sKey
        End Sub
    End Class
    
    ''' <summary>
    ''' Sender and recipient each get an address-and-name pair at Orders 1 to 4, followed by subject
    ''' and body at 5 and 6.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class SendEmailRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)>  _
        Public nCustNum As Integer
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public sFrom As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public sFromName As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public sTo As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public sToName As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public sSubject As String
        
        ''' <summary>
        ''' A Nothing body omits the element entirely, while an empty string still sends an empty
        ''' element, so the two cases stay distinguishable in the message.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=6)>  _
        Public sBody As String
        
        ''' <summary>
        ''' Being a Boolean without EmitDefaultValue false, this flag is always written, with False
        ''' whenever the caller leaves it unset.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=7)>  _
        Public bHighPriority As Boolean
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=8)>  _
        Public sKey As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Nine arguments in Order sequence, six of them Strings in a row. Passing sTo where sFrom
        ''' belongs would compile unnoticed and reverse sender and recipient in the message.
        ''' </summary>
        Public Sub New(ByVal nCustNum As Integer, ByVal sFrom As String, ByVal sFromName As String, ByVal sTo As String, ByVal sToName As String, ByVal sSubject As String, ByVal sBody As String, ByVal bHighPriority As Boolean, ByVal sKey As String)
            Me.New()
            Me.nCustNum = nCustNum
            Me.sFrom = sFrom
            Me.sFromName = sFromName
            Me.sTo = sTo
            Me.sToName = sToName
            Me.sSubject = sSubject
            Me.sBody = sBody
            Me.bHighPriority = bHighPriority
            Me.sKey = sKey
        End Sub
    End Class
End Namespace
