' Defines the request bodies that carry arguments to a remote service operation, one class per
' operation, each serialized by DataContractSerializer under one shared contract namespace. A
' caller fills a body through its full constructor or by setting public fields, and the serializer
' writes each field as an element in ascending Order value. String fields use EmitDefaultValue
' false, so a string left as Nothing produces no element. Integer, Boolean, Short, Double and Date
' fields lack that setting, so they are always written, including zero, False or the minimum date.
' Every class is Partial, so other parts may add members that also join the contract.
Imports System.Runtime.Serialization

Namespace GaltaTo
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Friend Class HasTorbeToAgreementRequestBody
        
        ''' <summary>
        ''' Order 0 makes this the first element in the body. Because of EmitDefaultValue false, a
        ''' Nothing value produces no element, so the receiving side sees the member as absent
        ''' rather than empty.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public sDalrizaID As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public sDalrizaPW As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public sSiteKey As String
        
        ''' <summary>
        ''' Leaves every field at its default. For this class all three members are strings, so
        ''' serializing a body built this way writes no member elements at all.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Each parameter shadows the field of the same name, so the Me qualifier is what makes
        ''' each assignment reach the field instead of the parameter.
        ''' </summary>
        Public Sub New(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sSiteKey As String)
            MyBase.New
            Me.sDalrizaID = sDalrizaID
            Me.sDalrizaPW = sDalrizaPW
            Me.sSiteKey = sSiteKey
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Friend Class NewMessageCountRequestBody
        
        ''' <summary>
        ''' No EmitDefaultValue setting is given, so the default of true applies and the value is
        ''' always written. A customer number of 0 is therefore sent as an explicit 0 element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)>  _
        Public nCustNum As Integer
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=1)>  _
        Public nMessageType As Integer
        
        ''' <summary>
        ''' Unlike the two integers above, this member disappears from the body when it is Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public sSiteKey As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' For example, New(0, 0, Nothing) serializes an nCustNum element holding 0 and an
        ''' nMessageType element holding 0, with no sSiteKey element after them.
        ''' </summary>
        Public Sub New(ByVal nCustNum As Integer, ByVal nMessageType As Integer, ByVal sSiteKey As String)
            MyBase.New
            Me.nCustNum = nCustNum
            Me.nMessageType = nMessageType
            Me.sSiteKey = sSiteKey
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Friend Class SetDataFeedRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)>  _
        Public nCustNum As Integer
        
        ''' <summary>
        ''' sData1 and sData2 are each dropped independently when Nothing, so a body may carry one
        ''' without the other.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public sData1 As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public sData2 As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public sKey As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal nCustNum As Integer, ByVal sData1 As String, ByVal sData2 As String, ByVal sKey As String)
            MyBase.New
            Me.nCustNum = nCustNum
            Me.sData1 = sData1
            Me.sData2 = sData2
            Me.sKey = sKey
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Friend Class SetTradeTypeRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)>  _
        Public nCustNum As Integer
        
        ''' <summary>
        ''' A Boolean has no absent state here: False is sent as an explicit element, the same as an
        ''' unset field.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=1)>  _
        Public bAutomatic As Boolean
        
        ''' <summary>
        ''' The key sits last at Order 2. Moving it would change the element sequence the service
        ''' expects.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public sKey As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal nCustNum As Integer, ByVal bAutomatic As Boolean, ByVal sKey As String)
            MyBase.New
            Me.nCustNum = nCustNum
            Me.bAutomatic = bAutomatic
            Me.sKey = sKey
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Friend Class SetOrderExecutionRequestBody
        
        ''' <summary>
        ''' Date is a value type and is always emitted. A body built with the parameterless
        ''' constructor therefore sends Date.MinValue, not a missing element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)>  _
        Public dOrderDate As Date
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=1)>  _
        Public nCustNum As Integer
        
        ''' <summary>
        ''' The broker string is omitted when Nothing, while the date and customer number before it
        ''' are always present.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public sBroker As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public sKey As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal dOrderDate As Date, ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sKey As String)
            MyBase.New
            Me.dOrderDate = dOrderDate
            Me.nCustNum = nCustNum
            Me.sBroker = sBroker
            Me.sKey = sKey
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Friend Class SetOrderExecutionByProductRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)>  _
        Public dOrderDate As Date
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=1)>  _
        Public nCustNum As Integer
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public sBroker As String
        
        ''' <summary>
        ''' Inserting sProduct at Order 3 pushes the key to Order 4. Every other member keeps the
        ''' position it has in the shorter execution body above.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public sProduct As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public sKey As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal dOrderDate As Date, ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sProduct As String, ByVal sKey As String)
            MyBase.New
            Me.dOrderDate = dOrderDate
            Me.nCustNum = nCustNum
            Me.sBroker = sBroker
            Me.sProduct = sProduct
            Me.sKey = sKey
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Friend Class SetOrderExecutionByProductExRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)>  _
        Public dOrderDate As Date
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=1)>  _
        Public nCustNum As Integer
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public sBroker As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public sProduct As String
        
        ''' <summary>
        ''' sAccount adds one more Order slot, so the key moves to 5. The first four members line up
        ''' with the by-product body.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public sAccount As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public sKey As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Parameters follow the same sequence as the Order values, so positional callers fill the
        ''' fields in wire order.
        ''' </summary>
        Public Sub New(ByVal dOrderDate As Date, ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sProduct As String, ByVal sAccount As String, ByVal sKey As String)
            MyBase.New
            Me.dOrderDate = dOrderDate
            Me.nCustNum = nCustNum
            Me.sBroker = sBroker
            Me.sProduct = sProduct
            Me.sAccount = sAccount
            Me.sKey = sKey
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/GaltaTo/Service1"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Friend Class SavePositionRequestBody
        
        ''' <summary>
        ''' Of the thirteen members, the integer, Short, both Dates and all three Doubles are always
        ''' written. The six strings are written only when set.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)>  _
        Public nCustNum As Integer
        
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
        ''' A Short field is written as a Short. The service contract must accept that numeric
        ''' width.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=6)>  _
        Public nSymbolType As Short
        
        ''' <summary>
        ''' Both entry and exit dates are sent even when unset, as Date.MinValue. The body has no
        ''' way to signal that an exit date is absent.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=7)>  _
        Public dEntryDate As Date
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=8)>  _
        Public dExitDate As Date
        
        ''' <summary>
        ''' Each of the three Double members is always emitted, so 0.0 is indistinguishable on the
        ''' wire from a price or profit that was never assigned.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=9)>  _
        Public dEntryPrice As Double
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=10)>  _
        Public dExitPrice As Double
        
        ''' <summary>
        ''' The body carries dRealizedPL as its own value next to the two prices, and no code here
        ''' derives one from the others. The caller must supply all three consistently.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=11)>  _
        Public dRealizedPL As Double
        
        ''' <summary>
        ''' The key is the final element at Order 12, after all the position data.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=12)>  _
        Public sKey As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Arguments map one to one onto fields in Order sequence from 0 to 12. Passing Nothing for
        ''' any string drops that element from the serialized body.
        ''' </summary>
        Public Sub New(ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As Short, ByVal dEntryDate As Date, ByVal dExitDate As Date, ByVal dEntryPrice As Double, ByVal dExitPrice As Double, ByVal dRealizedPL As Double, ByVal sKey As String)
            MyBase.New
            Me.nCustNum = nCustNum
            Me.sBroker = sBroker
            Me.sAccountName = sAccountName
            Me.sSymbol = sSymbol
            Me.sCountry = sCountry
            Me.sExchange = sExchange
            Me.nSymbolType = nSymbolType
            Me.dEntryDate = dEntryDate
            Me.dExitDate = dExitDate
            Me.dEntryPrice = dEntryPrice
            Me.dExitPrice = dExitPrice
            Me.dRealizedPL = dRealizedPL
            Me.sKey = sKey
        End Sub
    End Class
    
End Namespace
