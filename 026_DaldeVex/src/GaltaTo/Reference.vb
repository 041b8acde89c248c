' Defines the request bodies for four service operations (CheckRegCodes, CheckCDKeys,
' DoSubscriptionCheck and HasBrokerageAgreement) that the data contract serializer writes into the
' outgoing message. Each class holds only public fields and two constructors. Both kinds of field
' attribute shape the serialized output. The Order values fix the element sequence.
' EmitDefaultValue:=false drops a field whose value is Nothing instead of writing it as nil. All
' four classes share one contract namespace, so their elements must match what the service expects
' under that namespace.
Imports System.Runtime.Serialization

Namespace GaltaTo
    
    ''' <summary>
    ''' Request body for CheckRegCodes, with the customer and computer numbers alongside the code
    ''' list.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class CheckRegCodesRequestBody
        
        ''' <summary>
        ''' Order:=0 puts this element first; because EmitDefaultValue is false, a Nothing list
        ''' produces no element at all.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public asRegCodes As ArrayOfString
        
        ''' <summary>
        ''' This Integer has no EmitDefaultValue setting, so it is always serialized, and a value of
        ''' 0 is still sent as 0.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=1)>  _
        Public lCustNum As Integer
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=2)>  _
        Public lComputerID As Integer
        
        ''' <summary>
        ''' abValid is part of the request itself, so whatever the caller assigns here is sent; left
        ''' as Nothing, the element is omitted.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public abValid As ArrayOfBoolean
        
        ''' <summary>
        ''' Only Nothing is dropped, because it is the default for String; an empty string is still
        ''' emitted as an empty element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public sSiteKey As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Parameters follow the same sequence as the Order values 0 to 4, so positional callers
        ''' fill fields in wire order.
        ''' </summary>
        Public Sub New(ByVal asRegCodes As ArrayOfString, ByVal lCustNum As Integer, ByVal lComputerID As Integer, ByVal abValid As ArrayOfBoolean, ByVal sSiteKey As String)
            MyBase.New
            Me.asRegCodes = asRegCodes
            Me.lCustNum = lCustNum
            Me.lComputerID = lComputerID
            Me.abValid = abValid
            Me.sSiteKey = sSiteKey
        End Sub
    End Class
    
    '''<summary>
    '''Requerimientos de mensaje para el método de operación CheckCDKeys.
    '''</summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class CheckCDKeysRequestBody
        
        ''' <summary>
        ''' Same layout as the registration request without the customer number, so the Order values
        ''' shift down by one.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public asCDKeys As ArrayOfString
        
        ''' <summary>
        ''' Always serialized as an Integer, including 0.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=1)>  _
        Public lComputerID As Integer
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public abValid As ArrayOfBoolean
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public sSiteKey As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Parameter order matches Order 0 to 3.
        ''' </summary>
        Public Sub New(ByVal asCDKeys As ArrayOfString, ByVal lComputerID As Integer, ByVal abValid As ArrayOfBoolean, ByVal sSiteKey As String)
            MyBase.New
            Me.asCDKeys = asCDKeys
            Me.lComputerID = lComputerID
            Me.abValid = abValid
            Me.sSiteKey = sSiteKey
        End Sub
    End Class
    
    '''<summary>
    '''Requerimientos de mensaje para el método de operación DoSubscriptionCheck.
    '''</summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class DoSubscriptionCheckRequestBody
        
        ''' <summary>
        ''' Every field here is a String with EmitDefaultValue false, so any field left as Nothing
        ''' is dropped from the message while the others still go out.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public sDalrizaID As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public sDalrizaPW As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public sCDKey As String
        
        ''' <summary>
        ''' sKey is last at Order:=3, after sCDKey.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public sKey As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Arguments map one-to-one onto the four fields in their serialized order.
        ''' </summary>
        Public Sub New(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sCDKey As String, ByVal sKey As String)
            MyBase.New
            Me.sDalrizaID = sDalrizaID
            Me.sDalrizaPW = sDalrizaPW
            Me.sCDKey = sCDKey
            Me.sKey = sKey
        End Sub
    End Class
    
    '''<summary>
    '''Requerimientos de mensaje para el método de operación HasBrokerageAgreement.
    '''</summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Namespace:="http://tempuri.org/GaltaTo/Service1")>  _
    Friend Class HasBrokerageAgreementRequestBody
        
        ''' <summary>
        ''' Shares its first two fields and their Order positions with the subscription request, but
        ''' takes sSiteKey third instead of a key pair.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public sDalrizaID As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public sDalrizaPW As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public sSiteKey As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Same positional mapping as the other constructors: Order 0, 1, 2.
        ''' </summary>
        Public Sub New(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sSiteKey As String)
            MyBase.New
            Me.sDalrizaID = sDalrizaID
            Me.sDalrizaPW = sDalrizaPW
            Me.sSiteKey = sSiteKey
        End Sub
    End Class
    
End Namespace
