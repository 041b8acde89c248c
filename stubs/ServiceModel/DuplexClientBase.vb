' Stand-in for WCF's System.ServiceModel.DuplexClientBase(Of T) under Mono, written for this project.
' Mono's duplex client channel (System.ServiceModel.MonoInternal.DuplexClientRuntimeChannel) waits,
' in every Close and Dispose, on two events of its callback receive loop that nothing ever sets, so
' each Close or Dispose ends in a TimeoutException after the close timeout. This class is that
' DuplexClientBase, with the constructors 081's channels call; under Mono it gives the channel it
' creates two events that are always set, so that its Close and Dispose return once the session is
' closed. Compiled into 081 (no namespace of its own: the part's root namespace), where the channels'
' "Inherits DuplexClientBase(Of ...)" finds it before System.ServiceModel's.
Public Class DuplexClientBase(Of TChannel As Class)
    Inherits System.ServiceModel.DuplexClientBase(Of TChannel)

    Protected Sub New(ByVal callbackInstance As System.ServiceModel.InstanceContext)
        MyBase.New(callbackInstance)
        SetMonoCloseWaits()
    End Sub

    Protected Sub New(ByVal callbackInstance As System.ServiceModel.InstanceContext, ByVal endpointConfigurationName As String)
        MyBase.New(callbackInstance, endpointConfigurationName)
        SetMonoCloseWaits()
    End Sub

    Protected Sub New(ByVal callbackInstance As System.ServiceModel.InstanceContext, ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
        MyBase.New(callbackInstance, endpointConfigurationName, remoteAddress)
        SetMonoCloseWaits()
    End Sub

    Protected Sub New(ByVal callbackInstance As System.ServiceModel.InstanceContext, ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
        MyBase.New(callbackInstance, endpointConfigurationName, remoteAddress)
        SetMonoCloseWaits()
    End Sub

    Protected Sub New(ByVal callbackInstance As System.ServiceModel.InstanceContext, ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
        MyBase.New(callbackInstance, binding, remoteAddress)
        SetMonoCloseWaits()
    End Sub

    Private Sub SetMonoCloseWaits()
        If Type.GetType("Mono.Runtime") Is Nothing Then Exit Sub
        Const FLAGS As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        Dim oProxy As Object = Runtime.Remoting.RemotingServices.GetRealProxy(InnerChannel)
        Dim oChannel As Object = oProxy.GetType().GetField("channel", FLAGS).GetValue(oProxy)
        For Each sField As String In New String() {"loop_handle", "finish_handle"}
            Dim oEvent As New Threading.AutoResetEvent(False)
            oEvent.SafeWaitHandle = New Threading.ManualResetEvent(True).SafeWaitHandle
            oChannel.GetType().GetField(sField, FLAGS).SetValue(oChannel, oEvent)
        Next
    End Sub
End Class
