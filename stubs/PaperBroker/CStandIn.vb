' Stand-in written for this project (see modPaperBroker.vb): an object of one of 078's interfaces
' whose members named in its answers give those, while every other member gives its type's plain
' value ("" for a string, 0 or False, Nothing) and does nothing.

''' <summary>
''' An interface's stand-in: a transparent proxy of the interface that answers each call from its
''' answers (by member name; a property by its name) or with the plain value of the member's type.
''' </summary>
Public Class CStandIn
    Inherits System.Runtime.Remoting.Proxies.RealProxy

    Private ReadOnly moAnswers As IDictionary(Of String, Object)

    Private Sub New(ByVal oInterface As Type, ByVal oAnswers As IDictionary(Of String, Object))
        MyBase.New(oInterface)
        moAnswers = oAnswers
    End Sub

    Public Shared Function Create(Of T)(ByVal oAnswers As IDictionary(Of String, Object)) As T
        Return CType(New CStandIn(GetType(T), oAnswers).GetTransparentProxy(), T)
    End Function

    Public Overrides Function Invoke(ByVal oMessage As System.Runtime.Remoting.Messaging.IMessage) As System.Runtime.Remoting.Messaging.IMessage
        Dim oCall As System.Runtime.Remoting.Messaging.IMethodCallMessage = CType(oMessage, System.Runtime.Remoting.Messaging.IMethodCallMessage)
        Dim oMethod As Reflection.MethodInfo = CType(oCall.MethodBase, Reflection.MethodInfo)
        Dim oValue As Object = Nothing

        If Not moAnswers.TryGetValue(oMethod.Name.Replace("get_", ""), oValue) Then
            If oMethod.ReturnType Is GetType(String) Then
                oValue = ""
            ElseIf oMethod.ReturnType.IsValueType AndAlso oMethod.ReturnType IsNot GetType(Void) Then
                oValue = Activator.CreateInstance(oMethod.ReturnType)
            End If
        End If
        Return New System.Runtime.Remoting.Messaging.ReturnMessage(oValue, oCall.Args, oCall.ArgCount, oCall.LogicalCallContext, oCall)
    End Function

End Class
